Imports System.Data.SQLite
Imports Autodesk.Revit.UI

''' <summary>The import job, run from the host start with its dialogs answered.</summary>
Public Class ImportJobTests

    ''' <summary>The wizard's options, set on its first step.</summary>
    Public Class Options
        ''' <summary>
        ''' Each Boolean picks one of a pair of radio buttons in Import (or sets one checkbox);
        ''' False, the default, picks the second button of each pair.
        ''' </summary>
        Public Analysis As Boolean
        Public List As Boolean
        Public ExcludeDummy As Boolean
        Public ExistingLevels As Boolean
        Public Align As Boolean
        Public Offsets As Boolean
        ''' <summary>
        ''' The text must match an item of the cbInc combo box, since Import sets it as the
        ''' SelectedItem.
        ''' </summary>
        Public Inclined As String = "Revit Braces"
    End Class

    ''' <summary>A folder with the empty host model, the GSA file (plus extra lines) and the family library.</summary>
    Public Shared Function CopyData(Optional ByVal extraGsa As String = "", Optional ByVal model As String = "import.rvt") As String
        ' Test data is read from the data folder next to the test assembly.
        Dim data As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data")
        Dim dir As String = Path.Combine(Path.GetTempPath(), "gsrevit-" & Guid.NewGuid().ToString("N"))
        ' Creating lib also creates the folder itself; Import later passes this lib folder to the
        ' command as its only library.
        Directory.CreateDirectory(Path.Combine(dir, "lib"))
        File.Copy(Path.Combine(data, model), Path.Combine(dir, "model.rvt"))
        ' The extra lines are appended directly to import.gwb's text, so each caller ends every
        ' extra record with vbLf.
        File.WriteAllText(Path.Combine(dir, "model.gwb"), File.ReadAllText(Path.Combine(data, "import.gwb")) & extraGsa)
        For Each rfa As String In Directory.GetFiles(Path.Combine(data, "lib"))
            File.Copy(rfa, Path.Combine(dir, "lib", Path.GetFileName(rfa)))
        Next
        ' The model, the .gwb and the library always sit together, which is the layout Import
        ' relies on when it derives the paths from the model's folder.
        Return Path.Combine(dir, "model.rvt")
    End Function

    ''' <summary>The first button (in z-order) whose text is the given one.</summary>
    Public Shared Function FindButton(ByVal c As Control, ByVal text As String) As Button
        For Each child As Control In c.Controls
            ' WinForms marks mnemonics with "&", so "&Next >" still matches "Next >"; each child
            ' is tested before its descendants, depth first.
            If TypeOf child Is Button AndAlso child.Text.Replace("&", "") = text Then Return CType(child, Button)
            Dim b As Button = FindButton(child, text)
            If b IsNot Nothing Then Return b
        Next
        Return Nothing
    End Function

    ''' <summary>The table behind a mapping grid.</summary>
    Public Shared Function Table(ByVal f As Form, ByVal grid As String) As DataTable
        ' The grid's DataSource must be a BindingSource over a DataView, or a cast throws; the
        ' underlying table is returned, so edits made to it show in the grid.
        Return CType(CType(HostScript.Find(Of DataGridView)(f, grid).DataSource, BindingSource).List, DataView).Table
    End Function

    ''' <summary>Empties the mapping database through the wizard's own tables.</summary>
    Private Shared Sub ClearMappings(ByVal f As Form)
        For Each grid As String In {"grdFraming", "grdColumn"}
            ' ToList copies the rows first, because deleting a newly added row removes it from the
            ' collection and would break the enumeration.
            For Each r As DataRow In Table(f, grid).Rows.Cast(Of DataRow)().ToList()
                r.Delete()
            Next
        Next
    End Sub

    ''' <summary>
    ''' Runs the import on the model with the library beside it: answers the warning, sets the
    ''' options, lets mapping act on the mappings step (after the mapping database is emptied) and
    ''' finish on the last step, answers the question about unmapped sections when asked to, closes the log.
    ''' With dialogs, the mappings step is left to the steps that dialogs adds (one of them clicks Next).
    ''' </summary>
    Public Shared Function Import(ByVal model As String, ByVal o As Options, Optional ByVal mapping As Action(Of Form) = Nothing,
                                  Optional ByVal finish As Action(Of Form) = Nothing, Optional ByVal unmappedAnswer As String = Nothing,
                                  Optional ByVal dialogs As Action(Of HostScript) = Nothing) As Result
        ' The .gwb and lib paths are derived from this folder, matching the layout CopyData
        ' builds.
        Dim dir As String = Path.GetDirectoryName(model)
        ' Steps are queued in the order the windows appear: warning, settings, mappings, any steps
        ' from dialogs, mapped sections, the unmapped question and the log.
        Dim script As HostScript = New HostScript().
            Answer("Warning", Sub(f) FindButton(f, "Yes").PerformClick()).
            Answer("Import from Pellenex GSA : Settings", Sub(f)
                                                              ' The file box is set explicitly, so the wizard
                                                              ' reads the copied model.gwb.
                                                              HostScript.Find(Of TextBox)(f, "gsaFilenameTextBox").Text = Path.Combine(dir, "model.gwb")
                                                              HostScript.Find(Of RadioButton)(f, If(o.Analysis, "RadioButton_AnalLayer", "RadioButton_DesLayer")).Checked = True
                                                              HostScript.Find(Of RadioButton)(f, If(o.List, "RadioButton_GSAList", "RadioButton_AllEntities")).Checked = True
                                                              HostScript.Find(Of CheckBox)(f, "chkdummy").Checked = o.ExcludeDummy
                                                              HostScript.Find(Of RadioButton)(f, If(o.ExistingLevels, "RadioButton_UseLevels", "RadioButton_UseGridPlane")).Checked = True
                                                              HostScript.Find(Of CheckBox)(f, "chkAlign").Checked = o.Align
                                                              HostScript.Find(Of CheckBox)(f, "chkOffset").Checked = o.Offsets
                                                              ' cbInc is set to the Inclined text before Next is
                                                              ' pressed, so all settings are in place when the
                                                              ' page closes.
                                                              HostScript.Find(Of ComboBox)(f, "cbInc").SelectedItem = o.Inclined
                                                              FindButton(f, "Next >").PerformClick()
                                                          End Sub).
            Answer("Import from Pellenex GSA : Mappings", Sub(f)
                                                              ' The mappings are emptied first, so each test
                                                              ' starts from a known table whatever earlier runs
                                                              ' saved.
                                                              ClearMappings(f)
                                                              If mapping IsNot Nothing Then mapping(f)
                                                              ' With dialogs, Next is left to a later queued step,
                                                              ' such as a second answer to this page once a file
                                                              ' import has finished.
                                                              If dialogs Is Nothing Then FindButton(f, "Next >").PerformClick()
                                                          End Sub)
        ' The dialogs' steps are queued after the mappings page and before the last page, where
        ' the windows they answer appear.
        If dialogs IsNot Nothing Then dialogs(script)
        script.Answer("Import from Pellenex GSA : Mapped Sections", Sub(f)
                                                                     If finish IsNot Nothing Then finish(f)
                                                                     ' Clicked once this step is done, so that the next step can answer its question.
                                                                     f.BeginInvoke(New Action(Sub() FindButton(f, "Finish").PerformClick()))
                                                                 End Sub)
        ' The answer is the button's text, found through FindButton.
        If unmappedAnswer IsNot Nothing Then script.Answer("Some sections are not mapped", Sub(f) FindButton(f, unmappedAnswer).PerformClick())
        Return script.CloseLog("Pellenex Log").Run("ImportFromGsa", model, New List(Of String) From {Path.Combine(dir, "lib")})
    End Function

    ''' <summary>The model file's records of a kind.</summary>
    Public Shared Function Records(ByVal model As String, ByVal kind As String) As String()
        ' The model file holds one record per line, starting with its kind and a space.
        Return File.ReadAllLines(model).Where(Function(l) l.StartsWith(kind & " ")).ToArray()
    End Function

    ''' <summary>The field's value in a model record ("" when absent).</summary>
    Public Shared Function Field(ByVal record As String, ByVal key As String) As String
        ' The key must start the record or follow a space, and its value is either quoted, with no
        ' quote inside, or a run of non-spaces; e.g. P:X="CAT UB" yields CAT UB once the quotes
        ' are trimmed.
        Dim m As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(record, "(?:^| )" & System.Text.RegularExpressions.Regex.Escape(key) & "=(""[^""]*""|\S*)")
        Return If(m.Success, m.Groups(1).Value.Trim(""""c), "")
    End Function

    ''' <summary>The instance marked with the GSA name.</summary>
    Public Shared Function Instance(ByVal model As String, ByVal mark As String) As String
        ' Single makes each mark name exactly one instance.
        Return Records(model, "FamilyInstance").Single(Function(r) Field(r, "P:ALL_MODEL_MARK") = mark)
    End Function

    <Fact>
    Public Sub ImportBuildsLevelsGridsMembersAndWritesSids()
        Dim model As String = CopyData()
        Dim res As Result = Import(model, New Options(),
            Sub(f)
                ' The beam's section is mapped by the suggested match (a button a user can reach,
                ' not hidden behind the grid of missing sections), the brace's by filling in its row.
                Dim button As Button = FindButton(f, "Add suggested match to the mappings table")
                ' GetChildAtPoint at the button's centre must return the button itself, which
                ' fails if a sibling control covers it.
                Assert.Same(button, button.Parent.GetChildAtPoint(New Drawing.Point(button.Left + button.Width \ 2, button.Top + button.Height \ 2)))
                button.PerformClick()
                ' The rows added to the emptied table show in its grid.
                Assert.Equal(2, HostScript.Find(Of DataGridView)(f, "grdFraming").Rows.Cast(Of DataGridViewRow)().Count(Function(r) Not r.IsNewRow))
                ' Rows.Find searches the primary key, so the table is keyed by the section
                ' description.
                Dim row As DataRow = Table(f, "grdFraming").Rows.Find("STD%CHS(mm)%168%8")
                row(1) = "CHS168x8"
                row(2) = "CHS"
            End Sub)
        Assert.Equal(Result.Succeeded, res)
        ' Levels are compared in file order, starting with the Level 1 the empty model already
        ' had.
        Assert.Equal({"Level 1", "Ground", "First", "Roof"}, Records(model, "Level").Select(Function(r) Field(r, "Name")))
        Assert.Equal({"A", "B", "C"}, Records(model, "Grid").Select(Function(r) Field(r, "Name")))
        Assert.StartsWith("Arc(", Field(Records(model, "Grid")(2), "Curve"))
        ' The map goes from type Id to type name; ToDictionary throws if two types share an Id.
        Dim types As Dictionary(Of String, String) = Records(model, "FamilySymbol").ToDictionary(Function(r) Field(r, "Id"), Function(r) Field(r, "Name"))
        Assert.Equal("Col400", types(Field(Instance(model, "C1"), "Symbol")))
        Assert.Equal("UB305x165x40", types(Field(Instance(model, "B1"), "Symbol")))
        Assert.Equal("CHS168x8", types(Field(Instance(model, "BR1"), "Symbol")))
        Assert.Equal("Column", Field(Instance(model, "C2"), "Structural"))
        ' 10 m is 10 / 0.3048 ≈ 32.808398950131227 ft; the whole text is compared, so the number's
        ' formatting must match exactly.
        Assert.Equal("Point=(32.808398950131227,0,0)", "Point=" & Field(Instance(model, "C2"), "Point"))
        Assert.Equal("Brace", Field(Instance(model, "BR1"), "Structural"))
        Dim gwb As String() = File.ReadAllLines(Path.ChangeExtension(model, "gwb"))
        Dim uids As String() = File.ReadAllLines(model).Select(Function(l) Field(l, "UniqueId")).ToArray()
        For Each rec As String In gwb.Where(Function(l) l.StartsWith("MEMB,") OrElse l.StartsWith("GRID_"))
            ' The last field of each MEMB and GRID_ record is its SID, which must be a UniqueId
            ' written into the model.
            Assert.Contains(rec.Split(","c).Last(), uids)
        Next
        Assert.Contains("translated to CHS>CHS168x8", File.ReadAllText(Path.ChangeExtension(model, "rtf")))
    End Sub

    <Fact>
    Public Sub SuggestedMatchInASortedGridUpdatesTheRowOfItsSection()
        Dim kept As String = ""
        Dim res As Result = Import(CopyData(), New Options(),
            Sub(f)
                Dim t As DataTable = Table(f, "grdFraming")
                ' The three values fill the description, type and family columns, in the order of
                ' the CSV header used in the test below.
                t.Rows.Add("STD%CHS(mm)%168%8", "old", "old")
                t.Rows.Add("ZZ", "tz", "fz")
                Dim g As DataGridView = HostScript.Find(Of DataGridView)(f, "grdFraming")
                ' Descending order puts ZZ above the CHS row, so a match written to a row by its
                ' grid position would land on ZZ.
                g.Sort(g.Columns(0), System.ComponentModel.ListSortDirection.Descending)
                FindButton(f, "Add suggested match to the mappings table").PerformClick()
                ' This is captured inside the step because the table is gone once the wizard
                ' closes.
                kept = String.Join("|", t.Rows.Find("ZZ").ItemArray)
                Dim row As DataRow = t.Rows.Find("STD%CHS(mm)%168%8")
                row(1) = "CHS168x8"
                row(2) = "CHS"
            End Sub)
        Assert.Equal(Result.Succeeded, res)
        Assert.Equal("ZZ|tz|fz", kept)
    End Sub

    <Fact>
    Public Sub FramingCsvImportReportsOnTheFramingLabel()
        Dim model As String = CopyData()
        Dim csv As String = Path.Combine(Path.GetDirectoryName(model), "framing.csv")
        File.WriteAllText(csv, "GSA_Section_Description,Revit_Family_Type,Revit_Family" & vbLf & "STD%CHS(mm)%168%8,CHS168x8,CHS" & vbLf)
        Dim shown As String = ""
        Dim res As Result = Import(model, New Options(), Sub(f) MappingJobTests.Click(f, "btnImportFram"), dialogs:=
            Sub(script)
                ' These steps answer the warning and the file dialog that the import button opens,
                ' then the mappings page again once the import has finished.
                script.Answer("Warning", Sub(f) MappingJobTests.Click(f, "OK")).
                    Answer("Open File Dialog", Sub(f) MappingJobTests.FileName(f, csv, "Open")).
                    Answer("Import from Pellenex GSA : Mappings", Sub(f)
                                                                      ' Waiting for the button to be enabled again lets
                                                                      ' the CSV import finish before the label is read.
                                                                      HostScript.WaitUntilEnabled(f, "btnImportFram")
                                                                      Dim label As Label = HostScript.Find(Of Label)(f, "lblImortFraming")
                                                                      ' The Boolean turns into "True" or "False" when
                                                                      ' concatenated, so the result records both
                                                                      ' visibility and text.
                                                                      shown = label.Visible & " " & label.Text
                                                                      FindButton(f, "Next >").PerformClick()
                                                                  End Sub)
            End Sub)
        Assert.Equal(Result.Succeeded, res)
        Assert.Equal("True Succesfully imported", shown)
    End Sub

    <Fact>
    Public Sub FailedSaveOfTheMappingsOnNextIsReported()
        ' Another session has written the description since the wizard read the database.
        Dim desc As String = "Taken " & Guid.NewGuid().ToString("N")
        Dim res As Result = Import(CopyData(), New Options(),
            Sub(f)
                Using cn As New SQLiteConnection("Data Source=" & New Pellenex.Gsa.DotNetHelpers.GsaComUtil().MappingPath)
                    cn.Open()
                    ' The value goes in as a parameter, and the row is committed outside the
                    ' wizard before it saves anything.
                    Using cmd As New SQLiteCommand("INSERT INTO GsRvt_Columns VALUES (@desc, 't', 'f')", cn)
                        cmd.Parameters.AddWithValue("@desc", desc)
                        cmd.ExecuteNonQuery()
                    End Using
                End Using
                ' The same description is added to the wizard's column table, so saving on Next
                ' meets a row that already exists.
                Table(f, "grdColumn").Rows.Add(desc, "t", "f")
                ' Next is posted through BeginInvoke, so this step returns and is dequeued before
                ' the save's warning window needs its own step.
                f.BeginInvoke(New Action(Sub() FindButton(f, "Next >").PerformClick()))
            End Sub, dialogs:=Sub(script) script.Answer("Update warnings", Sub(f) FindButton(f, "OK").PerformClick()))
        Assert.Equal(Result.Succeeded, res)
    End Sub

    <Fact>
    Public Sub ListOptionWithNoListOfTheLayerDoesNotStopFinish()
        ' The file's lists are all of elements, so the member layer offers none.
        Dim model As String = CopyData("LIST,1,Frame,ELEMENT,1 4" & vbLf)
        Assert.Equal(Result.Succeeded, Import(model, New Options With {.List = True}))
        Assert.Equal(6, Records(model, "FamilyInstance").Length)
    End Sub

    <Fact>
    Public Sub ReversedMemberKeepsOffsetsReleasesAndOrientationAtItsEnds()
        ' B1 runs from node 4 (x = 10 m, offset 0.1 m, fixed) to node 2 (x = 0, offset 0.2 m,
        ' released in MY and MZ); Revit gets it from x = 0.
        Dim model As String = CopyData()
        Assert.Equal(Result.Succeeded, Import(model, New Options With {.Offsets = True}))
        Dim b1 As String = Instance(model, "B1")
        Assert.StartsWith("Line(0,0,", Field(b1, "Curve"))
        ' Offsets are stored in feet, so 0.2 m is 0.2 / 0.3048 ≈ 0.656 ft; the third coordinate of
        ' Offset0, the end at x = 0, must carry it.
        Assert.Equal(0.2 / 0.3048, Double.Parse(Field(b1, "Offset0").Trim("("c, ")"c).Split(","c)(2)), 6)
        Assert.Equal(0.1 / 0.3048, Double.Parse(Field(b1, "Offset1").Trim("("c, ")"c).Split(","c)(2)), 6)
        ' The releases follow the member's ends, so after the reversal the released end is the
        ' start.
        Assert.Equal("1", Field(b1, "A:STRUCTURAL_START_RELEASE_ROTATION_Y"))
        Assert.Equal("1", Field(b1, "A:STRUCTURAL_START_RELEASE_ROTATION_Z"))
        Assert.NotEqual("1", Field(b1, "A:STRUCTURAL_END_RELEASE_ROTATION_Z"))
        ' The orientation is compared in radians: -15° is -15π/180 ≈ -0.2618.
        Assert.Equal(-15 * Math.PI / 180, Double.Parse(Field(b1, "P:STRUCTURAL_BEND_DIR_ANGLE")), 6)
    End Sub

    <Fact>
    Public Sub ExplicitMemberChildIsTestedOnItsOwnAxis()
        ' The child element is vertical while member 5 (the number it shares) is inclined.
        Dim model As String = CopyData("NODE,7,10,0,8" & vbLf & "EL,5,1,4 7" & vbLf & "MEMB,7,E1,1,EXPLICIT,STEEL,5" & vbLf)
        Assert.Equal(Result.Succeeded, Import(model, New Options()))
        ' The child is found at x ≈ 32.8 ft (10 m) on a level other than C2's.
        Dim child As String = Records(model, "FamilyInstance").Single(Function(r) Field(r, "Point").StartsWith("(32.8") AndAlso Field(r, "Level") <> Field(Instance(model, "C2"), "Level"))
        Assert.Equal("Column", Field(child, "Structural"))
        ' The EL record's last field must now be the child instance's UniqueId.
        Assert.EndsWith("," & Field(child, "UniqueId"), File.ReadAllLines(Path.ChangeExtension(model, "gwb")).Single(Function(l) l.StartsWith("EL,5,")))
    End Sub

    <Fact>
    Public Sub AlignedGridsMeetTheMembersAtTheBasePoint()
        Dim model As String = CopyData()
        ' The appended base point sits at East 10, North 5, Elevation 2 in the model's
        ' coordinates.
        File.AppendAllText(model, "BasePoint Id=2 East=10 North=5 Elevation=2" & vbLf)
        Assert.Equal(Result.Succeeded, Import(model, New Options With {.Align = True}))
        Assert.StartsWith("Line(10,5,0)", Field(Records(model, "Grid")(0), "Curve"))
        ' With Align on, C1 lands at the base point, including its elevation of 2.
        Assert.Equal("(10,5,2)", Field(Instance(model, "C1"), "Point"))
    End Sub

    <Fact>
    Public Sub TakenGridNameDoesNotStopTheImport()
        Dim model As String = CopyData()
        ' A grid named A already exists, so the imported A has to be placed anyway: three imported
        ' grids plus this one make four.
        File.AppendAllText(model, "Grid Id=3 Name=A Curve=Line(0,-5,0)(0,40,0)" & vbLf)
        Assert.Equal(Result.Succeeded, Import(model, New Options()))
        Assert.Equal(4, Records(model, "Grid").Length)
        Assert.Equal(6, Records(model, "FamilyInstance").Length)
        Assert.Contains("Imported GSA Grid Line A as  Grid ", File.ReadAllText(Path.ChangeExtension(model, "rtf")))
    End Sub

    <Fact>
    Public Sub SectionOfColumnsAndBeamsDoesNotStopFinish()
        ' Section 4 is used by a vertical and a level member, so it is Disabled.
        Dim model As String = CopyData("PROP_SEC,4,Both,1,STD%R(mm)%200%200" & vbLf & "MEMB,7,D1,4,COLUMN,STEEL,3 4" & vbLf & "MEMB,8,D2,4,BEAM,STEEL,1 3" & vbLf)
        Assert.Equal(Result.Succeeded, Import(model, New Options()))
        Assert.Equal(6, Records(model, "FamilyInstance").Length)
        Assert.DoesNotContain(Records(model, "FamilyInstance"), Function(r) Field(r, "P:ALL_MODEL_MARK").StartsWith("D"))
    End Sub
End Class
