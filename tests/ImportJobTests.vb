Imports Autodesk.Revit.UI

''' <summary>The import job, run from the host start with its dialogs answered.</summary>
Public Class ImportJobTests

    ''' <summary>The wizard's options, set on its first step.</summary>
    Public Class Options
        Public Analysis As Boolean
        Public List As Boolean
        Public ExcludeDummy As Boolean
        Public ExistingLevels As Boolean
        Public Align As Boolean
        Public Offsets As Boolean
        Public Inclined As String = "Revit Braces"
    End Class

    ''' <summary>A folder with the empty host model, the GSA file (plus extra lines) and the family library.</summary>
    Public Shared Function CopyData(Optional ByVal extraGsa As String = "", Optional ByVal model As String = "import.rvt") As String
        Dim data As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data")
        Dim dir As String = Path.Combine(Path.GetTempPath(), "gsrevit-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(dir, "lib"))
        File.Copy(Path.Combine(data, model), Path.Combine(dir, "model.rvt"))
        File.WriteAllText(Path.Combine(dir, "model.gwb"), File.ReadAllText(Path.Combine(data, "import.gwb")) & extraGsa)
        For Each rfa As String In Directory.GetFiles(Path.Combine(data, "lib"))
            File.Copy(rfa, Path.Combine(dir, "lib", Path.GetFileName(rfa)))
        Next
        Return Path.Combine(dir, "model.rvt")
    End Function

    ''' <summary>The first button (in z-order) whose text is the given one.</summary>
    Public Shared Function FindButton(ByVal c As Control, ByVal text As String) As Button
        For Each child As Control In c.Controls
            If TypeOf child Is Button AndAlso child.Text.Replace("&", "") = text Then Return CType(child, Button)
            Dim b As Button = FindButton(child, text)
            If b IsNot Nothing Then Return b
        Next
        Return Nothing
    End Function

    ''' <summary>The table behind a mapping grid.</summary>
    Public Shared Function Table(ByVal f As Form, ByVal grid As String) As DataTable
        Return CType(CType(HostScript.Find(Of DataGridView)(f, grid).DataSource, BindingSource).List, DataView).Table
    End Function

    ''' <summary>Empties the mapping database through the wizard's own tables.</summary>
    Private Shared Sub ClearMappings(ByVal f As Form)
        For Each grid As String In {"grdFraming", "grdColumn"}
            For Each r As DataRow In Table(f, grid).Rows.Cast(Of DataRow)().ToList()
                r.Delete()
            Next
        Next
    End Sub

    ''' <summary>
    ''' Runs the import on the model with the library beside it: answers the warning, sets the
    ''' options, lets mapping act on the mappings step (after the mapping database is emptied) and
    ''' finish on the last step, answers a warning about unmapped sections with No, closes the log.
    ''' </summary>
    Public Shared Function Import(ByVal model As String, ByVal o As Options, Optional ByVal mapping As Action(Of Form) = Nothing,
                                  Optional ByVal finish As Action(Of Form) = Nothing) As Result
        Dim dir As String = Path.GetDirectoryName(model)
        Dim script As HostScript = New HostScript().
            Answer("Warning", Sub(f) FindButton(f, "Yes").PerformClick()).
            Answer("Import from Pellenex GSA : Settings", Sub(f)
                                                              HostScript.Find(Of TextBox)(f, "gsaFilenameTextBox").Text = Path.Combine(dir, "model.gwb")
                                                              HostScript.Find(Of RadioButton)(f, If(o.Analysis, "RadioButton_AnalLayer", "RadioButton_DesLayer")).Checked = True
                                                              HostScript.Find(Of RadioButton)(f, If(o.List, "RadioButton_GSAList", "RadioButton_AllEntities")).Checked = True
                                                              HostScript.Find(Of CheckBox)(f, "chkdummy").Checked = o.ExcludeDummy
                                                              HostScript.Find(Of RadioButton)(f, If(o.ExistingLevels, "RadioButton_UseLevels", "RadioButton_UseGridPlane")).Checked = True
                                                              HostScript.Find(Of CheckBox)(f, "chkAlign").Checked = o.Align
                                                              HostScript.Find(Of CheckBox)(f, "chkOffset").Checked = o.Offsets
                                                              HostScript.Find(Of ComboBox)(f, "cbInc").SelectedItem = o.Inclined
                                                              FindButton(f, "Next >").PerformClick()
                                                          End Sub).
            Answer("Import from Pellenex GSA : Mappings", Sub(f)
                                                              ClearMappings(f)
                                                              If mapping IsNot Nothing Then mapping(f)
                                                              FindButton(f, "Next >").PerformClick()
                                                          End Sub).
            Answer("Import from Pellenex GSA : Mapped Sections", Sub(f)
                                                                     If finish IsNot Nothing Then finish(f)
                                                                     FindButton(f, "Finish").PerformClick()
                                                                 End Sub)
        Return script.CloseLog("Pellenex Log").Run("ImportFromGsa", model, New List(Of String) From {Path.Combine(dir, "lib")})
    End Function

    ''' <summary>The model file's records of a kind.</summary>
    Public Shared Function Records(ByVal model As String, ByVal kind As String) As String()
        Return File.ReadAllLines(model).Where(Function(l) l.StartsWith(kind & " ")).ToArray()
    End Function

    ''' <summary>The field's value in a model record ("" when absent).</summary>
    Public Shared Function Field(ByVal record As String, ByVal key As String) As String
        Dim m As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(record, "(?:^| )" & System.Text.RegularExpressions.Regex.Escape(key) & "=(""[^""]*""|\S*)")
        Return If(m.Success, m.Groups(1).Value.Trim(""""c), "")
    End Function

    ''' <summary>The instance marked with the GSA name.</summary>
    Public Shared Function Instance(ByVal model As String, ByVal mark As String) As String
        Return Records(model, "FamilyInstance").Single(Function(r) Field(r, "P:ALL_MODEL_MARK") = mark)
    End Function

    <Fact>
    Public Sub ImportBuildsLevelsGridsMembersAndWritesSids()
        Dim model As String = CopyData()
        Dim res As Result = Import(model, New Options(),
            Sub(f)
                ' The beam's section is mapped by the suggested match, the brace's by filling in its row.
                FindButton(f, "Add suggested match to the mappings table").PerformClick()
                Dim row As DataRow = Table(f, "grdFraming").Rows.Find("STD%CHS(mm)%168%8")
                row(1) = "CHS168x8"
                row(2) = "CHS"
            End Sub)
        Assert.Equal(Result.Succeeded, res)
        Assert.Equal({"Level 1", "Ground", "First", "Roof"}, Records(model, "Level").Select(Function(r) Field(r, "Name")))
        Assert.Equal({"A", "B", "C"}, Records(model, "Grid").Select(Function(r) Field(r, "Name")))
        Assert.StartsWith("Arc(", Field(Records(model, "Grid")(2), "Curve"))
        Dim types As Dictionary(Of String, String) = Records(model, "FamilySymbol").ToDictionary(Function(r) Field(r, "Id"), Function(r) Field(r, "Name"))
        Assert.Equal("Col400", types(Field(Instance(model, "C1"), "Symbol")))
        Assert.Equal("UB305x165x40", types(Field(Instance(model, "B1"), "Symbol")))
        Assert.Equal("CHS168x8", types(Field(Instance(model, "BR1"), "Symbol")))
        Assert.Equal("Column", Field(Instance(model, "C2"), "Structural"))
        Assert.Equal("Point=(32.808398950131227,0,0)", "Point=" & Field(Instance(model, "C2"), "Point"))
        Assert.Equal("Brace", Field(Instance(model, "BR1"), "Structural"))
        Dim gwb As String() = File.ReadAllLines(Path.ChangeExtension(model, "gwb"))
        Dim uids As String() = File.ReadAllLines(model).Select(Function(l) Field(l, "UniqueId")).ToArray()
        For Each rec As String In gwb.Where(Function(l) l.StartsWith("MEMB,") OrElse l.StartsWith("GRID_"))
            Assert.Contains(rec.Split(","c).Last(), uids)
        Next
        Assert.Contains("translated to CHS>CHS168x8", File.ReadAllText(Path.ChangeExtension(model, "rtf")))
    End Sub
End Class
