Imports System.Data.SQLite
Imports System.Globalization
Imports Autodesk.Revit.UI

''' <summary>The update job: a model exported to GSA, the GSA file edited by hand, then UpdateFromGsa.</summary>
Public Class UpdateJobTests

    ''' <summary>A model exported with shared parameters, and a library folder with the UB family.</summary>
    Private Shared Function ExportedModel() As String
        ' Each test gets its own copied model, because the export, the hand edits and the update
        ' all change files in that model's folder; the export runs first so that the GSA file next
        ' to the model (same name, .gwb extension) exists for EditGsa to change.
        Dim model As String = ExportJobTests.CopyModel()
        ExportJobTests.Export(model, Sub(f) HostScript.Find(Of CheckBox)(f, "ChkShared").Checked = True)
        ' The lib folder beside the model is the one Update passes to the UpdateFromGsa run;
        ' File.Copy does not overwrite, so a second call for the same model would throw because
        ' UB.rfa is already there.
        Dim libDir As String = Path.Combine(Path.GetDirectoryName(model), "lib")
        Directory.CreateDirectory(libDir)
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", "UB.rfa"), Path.Combine(libDir, "UB.rfa"))
        Return model
    End Function

    ''' <summary>Replaces the GSA record that starts with the key ("MEMB,3,") by the edit of its fields, or drops it.</summary>
    Private Shared Sub EditGsa(ByVal model As String, ByVal key As String, ByVal edit As Func(Of String(), String))
        ' The whole file is read, changed line by line and written back, so edits for different
        ' keys can follow one another on the same model.
        Dim gwb As String = Path.ChangeExtension(model, "gwb")
        Dim lines As New List(Of String)
        For Each l As String In File.ReadAllLines(gwb)
            ' Every line starting with the key is edited, not only the first; the trailing comma
            ' in keys such as "MEMB,3," keeps "MEMB,30," from matching. An edit may return several
            ' records joined by vbLf, which lands in the file as extra lines and is read back as
            ' separate records next time.
            If l.StartsWith(key) Then l = edit(l.Split(","c))
            ' An edit that returns Nothing drops the record, as the test removing GRID_PLANE,2
            ' does.
            If l IsNot Nothing Then lines.Add(l)
        Next
        File.WriteAllLines(gwb, lines)
    End Sub

    ''' <summary>
    ''' Field indexes count from the record kind at 0, so SetField(3, "4") turns "MEMB,3,,2,…" into
    ''' "MEMB,3,,4,…"; Split keeps empty and trailing fields, so the join gives back every other
    ''' field unchanged.
    ''' </summary>
    Private Shared Function SetField(ByVal i As Integer, ByVal value As String) As Func(Of String(), String)
        Return Function(f)
                   f(i) = value
                   Return String.Join(",", f)
               End Function
    End Function

    ''' <summary>Runs the update with the options set by the action, mapping new sections by best guess.</summary>
    Private Shared Function Update(ByVal model As String, Optional ByVal options As Action(Of Form) = Nothing, Optional ByVal mapping As Boolean = True) As String
        ' All answers are registered before Run and are given as each dialog opens; the tolerance
        ' is set before the options action, so an action could still change it.
        Dim script As New HostScript()
        script.Answer("Warning", Sub(f) f.AcceptButton.PerformClick()).
            Answer("Update from Pellenex GSA", Sub(f)
                                                   HostScript.Find(Of TextBox)(f, "TextBox_Tolerance").Text = "10"
                                                   If options IsNot Nothing Then options(f)
                                                   HostScript.Find(Of Button)(f, "okButton").PerformClick()
                                               End Sub)
        ' Tests that add no new section pass False and register no wizard answers; with True, best
        ' guess fills the mappings, Next leads to the mapped sections page and Finish closes it.
        If mapping Then
            script.Answer("Import from Pellenex GSA : Mappings", Sub(f)
                                                                     HostScript.Find(Of Button)(f, "btnBestGuess").PerformClick()
                                                                     WizardButton(f, "Next >").PerformClick()
                                                                 End Sub).
                Answer("Import from Pellenex GSA : Mapped Sections", Sub(f) WizardButton(f, "Finish").PerformClick())
        End If
        ' The log window is closed by the script, and the returned text is the .rtf file beside
        ' the model, which tests search for log lines.
        Dim res As Result = script.CloseLog("Update from Pellenex GSA - Log").
            Run("UpdateFromGsa", model, {Path.Combine(Path.GetDirectoryName(model), "lib")})
        Assert.Equal(Result.Succeeded, res)
        Return File.ReadAllText(Path.ChangeExtension(model, "rtf"))
    End Function

    Private Shared Function WizardButton(ByVal f As Form, ByVal text As String) As Button
        ' Only a visible button is taken, as several wizard pages can hold buttons with the same
        ' text; among those, the first in depth-first order wins.
        Return AllControls(f).OfType(Of Button)().First(Function(b) b.Text = text AndAlso b.Visible)
    End Function

    Private Shared Iterator Function AllControls(ByVal c As Control) As IEnumerable(Of Control)
        ' Pre-order walk: each control is yielded before its descendants, so a whole form tree is
        ' covered.
        For Each child As Control In c.Controls
            Yield child
            For Each d As Control In AllControls(child)
                Yield d
            Next
        Next
    End Function

    ''' <summary>The model file's record of the kind with the id.</summary>
    Private Shared Function Record(ByVal model As String, ByVal kind As String, ByVal id As Integer) As String
        ' The space after the id keeps Id=2 from matching Id=21; a missing record gives Nothing,
        ' which Assert.Null relies on.
        Return File.ReadAllLines(model).FirstOrDefault(Function(l) l.StartsWith(kind & " Id=" & id & " "))
    End Function

    ''' <summary>The number in the record's field.</summary>
    Private Shared Function Number(ByVal record As String, ByVal key As String) As Double
        ' The optional "(" lets the pattern read the first coordinate of a point or vector:
        ' "Offset0=(0,0,0.328…" gives 0, "Elevation=14.76" gives 14.76. Without a match the group
        ' is empty and Double.Parse throws.
        Dim m As Text.RegularExpressions.Match = Text.RegularExpressions.Regex.Match(record, " " & key & "=\(?([-0-9.E+]+)")
        Return Double.Parse(m.Groups(1).Value, CultureInfo.InvariantCulture)
    End Function

    ''' <summary>Removes the mapping rows for the descriptions, so that best guess adds them again.</summary>
    Private Shared Sub ClearMapping(ParamArray descs As String())
        Dim db As String = New Pellenex.Gsa.DotNetHelpers.GsaComUtil().MappingPath
        ' Rows go from both tables because a description may be mapped as framing or as a column;
        ' the description is a parameter, the table names come only from this fixed list.
        Using cn As New SQLiteConnection("data source= " & db)
            cn.Open()
            For Each d As String In descs
                For Each t As String In {"GsRvt_Framing", "GsRvt_Columns"}
                    Using cmd As New SQLiteCommand("DELETE FROM " & t & " WHERE GSA_Section_Description=@d", cn)
                        cmd.Parameters.AddWithValue("@d", d)
                        cmd.ExecuteNonQuery()
                    End Using
                Next
            Next
        End Using
    End Sub

    <Fact>
    Public Sub UpdateFollowsTheGsaFile()
        Dim model As String = ExportedModel()
        ' With the UB356 mapping gone, the new section must be mapped again by the wizard's best
        ' guess.
        ClearMapping("CAT UB UB356x171x45")
        ' Both ends of the member on nodes 3 and 4 move to x = 11 while keeping their heights.
        EditGsa(model, "NODE,3,", Function(f) "NODE,3,11,0,0,0")
        EditGsa(model, "NODE,4,", Function(f) "NODE,4,11,0,4.00001341120366,0")
        ' The new section record is added right after PROP_SEC,3, and MEMB,3 is then switched to
        ' it through field 3.
        EditGsa(model, "PROP_SEC,3,", Function(f) String.Join(",", f) & vbLf & "PROP_SEC,4,UB356,2,CAT UB UB356x171x45,BEAM,,ROLLED,0,0,")
        EditGsa(model, "MEMB,3,", SetField(3, "4"))
        ' Member 4 is replaced by a new member 5, so the update both deletes one member and
        ' imports another.
        EditGsa(model, "MEMB,4,", Function(f) "MEMB,5,,2,BEAM,STEEL,2 6,0,0,FFFFFF,FFFFFF,0 0 0,0 0 0,0,")
        EditGsa(model, "GRID_PLANE,2,", SetField(4, "4.5"))
        EditGsa(model, "GRID_LINE,2,", SetField(4, "11"))
        EditGsa(model, "MAT,2,", SetField(4, "200000000000"))
        Dim log As String = Update(model)

        ' Metres to feet: 11 m is 11 / 0.3048 = 36.089 ft, checked to three decimals.
        Dim ft As Double = 1 / 0.3048
        Assert.Equal(11 * ft, Number(Record(model, "FamilyInstance", 21), "Point"), 3)
        Assert.Contains("Symbol=", Record(model, "FamilyInstance", 22))
        Dim ub356 As String = File.ReadAllLines(model).First(Function(l) l.StartsWith("FamilySymbol") AndAlso l.Contains("Name=UB356x171x45"))
        Assert.Contains("Symbol=" & Number(ub356, "Id") & " ", Record(model, "FamilyInstance", 22))
        Assert.Null(Record(model, "FamilyInstance", 23))
        Assert.Equal(4.5 * ft, Number(Record(model, "Level", 2), "Elevation"), 3)
        ' The first six characters of 36.0892… are "36.089", enough to find the moved grid line's
        ' start.
        Assert.Contains("Line(" & (11 * ft).ToString(CultureInfo.InvariantCulture).Substring(0, 6), Record(model, "Grid", 4))
        ' E of 2e11 becomes 2e11 × 0.3048 = 6.096e10 in Revit units, the middle of the range.
        Assert.InRange(Number(Record(model, "PropertySetElement", 7), "E"), 60959000000.0, 60961000000.0)
        Assert.Equal(1, File.ReadAllLines(model).Count(Function(l) l.StartsWith("FamilyInstance") AndAlso l.Contains("(0,32.81")))
        Assert.Contains("Imported 1 new framing members", log)
        Assert.Contains("List of deleted elements/members that caused the Revit objects to be updated:  4", log)
    End Sub

    <Fact>
    Public Sub OffsetsActWhenTicked()
        Dim model As String = ExportedModel()
        For Each key As String In {"MEMB,3,", "MEMB,1,"}
            ' Fields 11 and 12 hold the two end offsets; a 0.1 m and 0.2 m shift in z become 0.328
            ' ft and 0.656 ft.
            EditGsa(model, key, Function(f)
                                    f(11) = "0 0 0.1"
                                    f(12) = "0 0 0.2"
                                    Return String.Join(",", f)
                                End Function)
        Next
        Update(model, Sub(f) HostScript.Find(Of CheckBox)(f, "chkOffset").Checked = True, False)
        ' A column's offsets are converted to Revit units as a beam's are.
        For Each id As Integer In {22, 20}
            Dim member As String = Record(model, "FamilyInstance", id)
            Assert.Contains("Offset0=(0,0,0.328", member)
            Assert.Contains("Offset1=(0,0,0.656", member)
        Next
    End Sub

    <Fact>
    Public Sub AlignmentMovesNewMembersByTheBasePoint()
        Dim model As String = ExportedModel()
        ' Moving the base point east by 10 makes the aligned import shift new members by 10 in x.
        File.WriteAllLines(model, File.ReadAllLines(model).Select(Function(l) If(l.StartsWith("BasePoint"), l.Replace("East=0", "East=10"), l)))
        EditGsa(model, "MEMB,4,", Function(f) "MEMB,5,,2,BEAM,STEEL,2 6,0,0,FFFFFF,FFFFFF,0 0 0,0 0 0,0,")
        Update(model, Sub(f) HostScript.Find(Of CheckBox)(f, "chkAlign").Checked = True, False)
        ' 13.12 ft is 4 m, so the new member keeps its GSA height while x starts at 10.
        Assert.Contains("Curve=Line(10,0,13.12", File.ReadAllLines(model).Last(Function(l) l.StartsWith("FamilyInstance")))
    End Sub

    <Fact>
    Public Sub MaterialValuesAreReadFromTheirSlotsInRevitUnits()
        Dim model As String = ExportedModel()
        EditGsa(model, "MAT,2,", Function(f)
                                     f(4) = "200000000000"
                                     ' Field 4 is E and field 9 the yield strength; Fy 275e6 ×
                                     ' 0.3048 = 8.382e7, inside the asserted range.
                                     f(9) = "275000000"
                                     Return String.Join(",", f)
                                 End Function)
        Update(model, Nothing, False)
        Dim steel As String = Record(model, "PropertySetElement", 7)
        Assert.InRange(Number(steel, "Fy"), 83819000.0, 83821000.0)
        Assert.InRange(Number(steel, "G"), 24618000000.0, 24619000000.0)
        ' Density 7850 × 0.3048³ = 222.29, which this range holds.
        Assert.InRange(Number(steel, "Density"), 222.2, 222.4)
        ' 10058400000 / 0.3048 = 3.3e10, so the second material's E passes through the same
        ' conversion.
        Assert.InRange(Number(Record(model, "PropertySetElement", 9), "E"), 10058399000.0, 10058401000.0)
    End Sub

    <Fact>
    Public Sub AnUnchangedArcGridStaysAndAMovedGridIsLogged()
        Dim model As String = ExportedModel()
        EditGsa(model, "GRID_LINE,2,", SetField(4, "11"))
        Dim log As String = Update(model, Nothing, False)
        Assert.Contains("Curve=Arc(0,32.81,0)(32.81,32.81,0)", Record(model, "Grid", 5))
        Assert.Contains("Grid B has been updated", log)
    End Sub

    <Fact>
    Public Sub AMovedColumnIsCounted()
        Dim model As String = ExportedModel()
        EditGsa(model, "NODE,3,", Function(f) "NODE,3,11,0,0,0")
        EditGsa(model, "NODE,4,", Function(f) "NODE,4,11,0,4.00001341120366,0")
        Dim log As String = Update(model, Nothing, False)
        Assert.Contains("Number of Revit columns updated: 1", log)
    End Sub

    <Fact>
    Public Sub ANewGridPlaneNamedAsALevelGetsAUniqueName()
        Dim model As String = ExportedModel()
        ' Elevation 8 m gives 8 / 0.3048 = 26.25 ft, shown as 26.24… in the model; the name clash
        ' with Level 1 yields "Copy of Level 1".
        EditGsa(model, "GRID_PLANE,2,", Function(f) String.Join(",", f) & vbLf & "GRID_PLANE,3,Level 1,0,8,All,MULTI,0,0,0.01524,")
        Dim log As String = Update(model, Nothing, False)
        Assert.Contains("Name=""Copy of Level 1"" Elevation=26.24", File.ReadAllText(model))
        Assert.DoesNotContain("Error creating Level", log)
    End Sub

    <Fact>
    Public Sub MembersDeletedWithTheirLevelAreImportedAgain()
        Dim model As String = ExportedModel()
        ' Dropping the grid plane removes Level 2, and the member that stood on it has to be
        ' imported again.
        EditGsa(model, "GRID_PLANE,2,", Function(f) Nothing)
        Dim log As String = Update(model, Nothing, False)
        Assert.Null(Record(model, "Level", 2))
        Assert.Contains("Imported 1 new framing members", log)
        ' The last field of a member record carries the Revit UniqueId, so the re-imported
        ' instance is found by it.
        Dim beam As String = File.ReadAllLines(Path.ChangeExtension(model, "gwb")).First(Function(l) l.StartsWith("MEMB,3,"))
        Assert.NotNull(File.ReadAllLines(model).FirstOrDefault(Function(l) l.StartsWith("FamilyInstance") AndAlso l.Contains("UniqueId=" & beam.Split(","c).Last() & " ")))
    End Sub
    <Fact>
    Public Sub ANewHorizontalMemberFollowsTheHorizontalChoice()
        Dim model As String = ExportedModel()
        EditGsa(model, "MEMB,4,", Function(f) String.Join(",", f) & vbLf & "MEMB,5,,2,BEAM,STEEL,2 6,0,0,FFFFFF,FFFFFF,0 0 0,0 0 0,0,")
        ' Index 1 of the horizontal choice makes the new horizontal member a brace.
        Update(model, Sub(f) HostScript.Find(Of ComboBox)(f, "cbHoz").SelectedIndex = 1, False)
        Assert.Contains("Structural=Brace", File.ReadAllLines(model).Last(Function(l) l.StartsWith("FamilyInstance")))
    End Sub
    <Fact>
    Public Sub ANewSectionOfAColumnAndABeamFinishesTheMapping()
        Dim model As String = ExportedModel()
        EditGsa(model, "PROP_SEC,3,", Function(f) String.Join(",", f) & vbLf & "PROP_SEC,4,UB356,2,CAT UB UB356x171x45,BEAM,,ROLLED,0,0,")
        EditGsa(model, "MEMB,2,", SetField(3, "4"))
        EditGsa(model, "MEMB,3,", SetField(3, "4"))
        Dim log As String = Update(model)
        Assert.Contains("Symbol=16 ", Record(model, "FamilyInstance", 21))
        Assert.Contains("Completed", log)
    End Sub
    <Fact>
    Public Sub ExplicitMembersAreFoundAgainOnTheNextUpdate()
        Dim model As String = ExportedModel()
        ' An explicit member made of two EL records, which the update turns into Revit instances.
        EditGsa(model, "MEMB,4,", Function(f) String.Join(",", f) & vbLf & "MEMB,5,,2,EXPLICIT,STEEL,1 2" & vbLf & "EL,1,2,6 5" & vbLf & "EL,2,2,5 4")
        Update(model, Nothing, False)
        Dim count As Integer = File.ReadAllLines(model).Count(Function(l) l.StartsWith("FamilyInstance"))
        Assert.Equal(6, count)
        Assert.Contains("Structural=Beam", File.ReadAllLines(model).Last(Function(l) l.StartsWith("FamilyInstance")))
        ' A second update must match the explicit member to what the first one created and add
        ' nothing.
        Update(model, Nothing, False)
        Assert.Equal(count, File.ReadAllLines(model).Count(Function(l) l.StartsWith("FamilyInstance")))
        ' An element deleted in Revit is imported again as the beam it was.
        Dim last As String = File.ReadAllLines(model).Last(Function(l) l.StartsWith("FamilyInstance"))
        ' Removing the last instance stands for a deletion in Revit; the next update brings it
        ' back as a beam.
        File.WriteAllLines(model, File.ReadAllLines(model).Where(Function(l) l <> last))
        Update(model, Nothing, False)
        Assert.Contains("Structural=Beam", File.ReadAllLines(model).Last(Function(l) l.StartsWith("FamilyInstance")))
    End Sub
    <Fact>
    Public Sub TheOrientationFromGsaReplacesTheBeamsAngle()
        Dim model As String = ExportedModel()
        ' A bend angle of 0.2 on instance 22 must be overwritten by the GSA orientation.
        File.WriteAllLines(model, File.ReadAllLines(model).Select(Function(l) If(l.StartsWith("FamilyInstance Id=22 "), l & " P:STRUCTURAL_BEND_DIR_ANGLE=0.2", l)))
        ' Field 8 is the orientation angle in degrees; 30° is π/6 ≈ 0.5236 rad, checked to four
        ' decimals.
        EditGsa(model, "MEMB,3,", SetField(8, "30"))
        Update(model, Nothing, False)
        Assert.Equal(Math.PI / 6, Number(Record(model, "FamilyInstance", 22), "P:STRUCTURAL_BEND_DIR_ANGLE"), 4)
    End Sub
    <Fact>
    Public Sub AlignedMembersLevelsAndGridsStayOnTheNextUpdate()
        Dim model As String = ExportedModel()
        File.WriteAllLines(model, File.ReadAllLines(model).Select(Function(l) If(l.StartsWith("BasePoint"), l.Replace("East=0", "East=10"), l)))
        EditGsa(model, "MEMB,4,", Function(f) String.Join(",", f) & vbLf & "MEMB,5,,2,BEAM,STEEL,2 6,0,0,FFFFFF,FFFFFF,0 0 0,0 0 0,0,")
        Update(model, Sub(f) HostScript.Find(Of CheckBox)(f, "chkAlign").Checked = True, False)
        ' A second aligned update must not shift again: the member and grid stay at x = 10, not
        ' 20.
        Update(model, Sub(f) HostScript.Find(Of CheckBox)(f, "chkAlign").Checked = True, False)
        Assert.Contains("Curve=Line(10,0,13.12", File.ReadAllLines(model).Last(Function(l) l.StartsWith("FamilyInstance")))
        Assert.Contains("Curve=Line(10,", Record(model, "Grid", 3))
    End Sub

    <Fact>
    Public Sub CancelledSectionMappingKeepsTheSectionSid()
        ' The CHS type and its brace deleted in Revit: the update asks for a type for the CHS section.
        Dim model As String = ExportedModel()
        ' Without the CHS type the update has to ask for a mapping, which the test then cancels.
        File.WriteAllLines(model, File.ReadAllLines(model).Where(Function(l) Not l.StartsWith("FamilySymbol Id=14 ") AndAlso Not l.StartsWith("FamilyInstance Id=23 ")))
        Dim res As Result = New HostScript().Answer("Warning", Sub(f) f.AcceptButton.PerformClick()).
            Answer("Update from Pellenex GSA", Sub(f)
                                                   HostScript.Find(Of TextBox)(f, "TextBox_Tolerance").Text = "10"
                                                   HostScript.Find(Of Button)(f, "okButton").PerformClick()
                                               End Sub).
            Answer("Import from Pellenex GSA : Mappings", Sub(f) WizardButton(f, "Cancel").PerformClick()).
            CloseLog("Update from Pellenex GSA - Log").Run("UpdateFromGsa", model, {Path.Combine(Path.GetDirectoryName(model), "lib")})
        Assert.Equal(Result.Succeeded, res)
        ' After the cancel, the PROP_SEC,3 record must still end with this sid.
        Assert.EndsWith(",00000000-0000-0000-0000-00000000000e", File.ReadAllLines(Path.ChangeExtension(model, "gwb")).First(Function(l) l.StartsWith("PROP_SEC,3,")))
    End Sub
End Class
