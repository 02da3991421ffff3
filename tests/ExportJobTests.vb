Imports Autodesk.Revit.UI

''' <summary>The export job, run from the host start with its dialogs answered.</summary>
Public Class ExportJobTests

    ''' <summary>A fresh copy of the test model in a folder of its own.</summary>
    Public Shared Function CopyModel(Optional ByVal name As String = "model.rvt") As String
        ' Each call gets its own folder under the temp path, named with a dashless GUID, so no two
        ' tests share files; the export writes its .gwb and .rtf beside the model, so they land in
        ' this folder too.
        Dim dir As String = Path.Combine(Path.GetTempPath(), "gsrevit-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        ' The copy is always named model.rvt, whatever source was asked for, so the paths that
        ' ChangeExtension derives from it are always model.gwb and model.rtf in the same folder.
        Dim target As String = Path.Combine(dir, "model.rvt")
        ' The source is read from the data folder next to the test assembly; File.Copy throws if
        ' it is missing, so the test fails before anything runs.
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", name), target)
        Return target
    End Function

    ''' <summary>
    ''' Runs the export with the options set by the action, answering ExportMappingForm with mapping
    ''' when it is given, with the elements of selection selected, and returns the GSA file's lines.
    ''' </summary>
    Public Shared Function Export(ByVal model As String, Optional ByVal options As Action(Of Form) = Nothing,
                                  Optional ByVal mapping As Action(Of Form) = Nothing, Optional ByVal selection As String() = Nothing) As String()
        ' Steps run in queue order: the options dialog, then the mapping form only when an action
        ' is given, then the log window; if an unexpected window opens, the queue head never
        ' matches and HostScript fails the run after its timeout.
        Dim script As HostScript = New HostScript().
            Answer("Export to Pellenex GSA", Sub(f)
                                                 ' The checkbox is cleared before the caller's action
                                                 ' runs, so the action can still turn it back on; OK
                                                 ' is clicked only after both have set their options.
                                                 HostScript.Find(Of CheckBox)(f, "openGsaSessionCheckBox").Checked = False
                                                 If options IsNot Nothing Then options(f)
                                                 HostScript.Find(Of Button)(f, "okButton").PerformClick()
                                             End Sub)
        If mapping IsNot Nothing Then script.Answer("ExportMappingForm", mapping)
        ' No library list is passed, so Run substitutes an empty one; the selection strings go
        ' through unchanged.
        Dim res As Result = script.CloseLog("Export to Pellenex GSA - Log").Run("ExportToGsa", model, Nothing, selection)
        ' This is checked before the file is read, so a failed command reports its Result instead
        ' of a missing-file error.
        Assert.Equal(Result.Succeeded, res)
        ' ReadAllLines returns a snapshot, so an array read before a later sync run still holds
        ' the first run's lines.
        Return File.ReadAllLines(Path.ChangeExtension(model, "gwb"))
    End Function

    ''' <summary>Exports mapping sections by the description shared parameter; the action answers ExportMappingForm.</summary>
    Private Shared Function ExportByDesc(ByVal model As String, ByVal sync As Boolean, ByVal mapping As Action(Of DataGridView),
                                         Optional ByVal button As String = "btnOK") As String()
        ' The first action answers the options dialog and the second answers ExportMappingForm;
        ' the tests expect that form to open once the description parameter is chosen, and Run
        ' fails if the step is never reached.
        Return Export(model, Sub(f)
                                 HostScript.Find(Of CheckBox)(f, "syncGsaCheckBox").Checked = sync
                                 HostScript.Find(Of RadioButton)(f, "rbDescParameter").Checked = True
                             End Sub,
                      Sub(f)
                          ' The grid is edited before the button is pressed, so pressing btnCancel
                          ' instead of btnOK tests that those edits are dropped.
                          mapping(HostScript.Find(Of DataGridView)(f, "grdExportMapping"))
                          HostScript.Find(Of Button)(f, button).PerformClick()
                      End Sub)
    End Function

    ''' <summary>
    ''' Matching the kind plus a comma means a kind whose name is a prefix of another kind's name is
    ''' not counted with it.
    ''' </summary>
    Private Shared Function Count(ByVal lines As String(), ByVal record As String) As Integer
        Return lines.Count(Function(l) l.StartsWith(record & ","))
    End Function

    ''' <summary>The fields of the record of that kind whose SID (last field) ends with the text.</summary>
    Private Shared Function Rec(ByVal lines As String(), ByVal record As String, ByVal sidEnd As String) As String()
        ' Single throws when no record or more than one record matches, so every call also asserts
        ' that the SID suffix picks out exactly one record; field 0 is the record kind.
        Return lines.Single(Function(l) l.StartsWith(record & ",") AndAlso l.EndsWith(sidEnd)).Split(","c)
    End Function

    ''' <summary>The fields of the record of that kind and number, Nothing when there is none.</summary>
    Private Shared Function RecNum(ByVal lines As String(), ByVal record As String, ByVal num As String) As String()
        ' The number is enclosed in commas, so "2" does not match record 23; SingleOrDefault still
        ' throws if two records share the number.
        Dim l As String = lines.SingleOrDefault(Function(x) x.StartsWith(record & "," & num & ","))
        Return If(l Is Nothing, Nothing, l.Split(","c))
    End Function

    Private Shared Sub Edit(ByVal model As String, ByVal find As String, ByVal replacement As String)
        Dim t As String = File.ReadAllText(model)
        ' A find text that is not in the model fails the test here instead of silently leaving the
        ' model unchanged; Replace then changes every occurrence.
        Assert.Contains(find, t)
        File.WriteAllText(model, t.Replace(find, replacement))
    End Sub

    ''' <summary>The test model with the GSA section description shared parameter; the beam carries a description.</summary>
    Private Shared Function DescModel() As String
        Dim model As String = CopyModel()
        ' g ends two characters short, and each binding line below completes it with its own
        ' suffix, giving four distinct GUIDs: two bound to framing and two to columns.
        Dim g As String = "Binding Guid=7223ee6b-dae5-4332-86e9-5aadc00e0a"
        Edit(model, "Document Units=Metric", "Document Units=Metric" & vbLf &
             g & "35 Name=""GSA Section Description"" Type=Text Visible=1 Modifiable=1 Categories=OST_StructuralFraming" & vbLf &
             g & "37 Name=""GSA Section UniqueID"" Type=Text Visible=0 Modifiable=1 Categories=OST_StructuralFraming" & vbLf &
             g & "40 Name=""GSA Section Description"" Type=Text Visible=1 Modifiable=1 Categories=OST_StructuralColumns" & vbLf &
             g & "42 Name=""GSA Section UniqueID"" Type=Text Visible=0 Modifiable=1 Categories=OST_StructuralColumns")
        ' The beam marked B1 gets a value for the parameter whose GUID ends 35, which is the
        ' framing description bound above; with only B1 carrying one, the brace keeps its ordinary
        ' section.
        Edit(model, "P:ALL_MODEL_MARK=B1", "P:ALL_MODEL_MARK=B1 P:7223ee6b-dae5-4332-86e9-5aadc00e0a35=""CAT UB UB406x178x54""")
        Return model
    End Function

    <Fact>
    Public Sub ExportWritesTheModelAndTheLog()
        Dim model As String = CopyModel()
        Dim gwb As String() = Export(model)
        Assert.Equal(2, Count(gwb, "GRID_PLANE"))
        Assert.Equal(3, Count(gwb, "GRID_LINE"))
        Assert.Equal(4, Count(gwb, "MEMB"))
        Assert.Equal(3, Count(gwb, "PROP_SEC"))
        Assert.Equal(2, Count(gwb, "MAT"))
        Assert.Equal(2, Count(gwb, "AREA"))
        Dim log As String = File.ReadAllText(Path.ChangeExtension(model, "rtf"))
        ' The first run's report is checked here; after the sync run the same text must still be
        ' present, in RTF form.
        Assert.Contains("Number of new Elements = 4", log)

        ' Sync after changing the beam's type: everything is matched by its SID and only the beam changes.
        Edit(model, "Symbol=12 Structural=Beam", "Symbol=14 Structural=Beam")
        ' Only the second run syncs; since records are matched by SID, each kind must keep the
        ' same count as in the first run.
        Dim again As String() = Export(model, Sub(f) HostScript.Find(Of CheckBox)(f, "syncGsaCheckBox").Checked = True)
        For Each kind As String In {"NODE", "GRID_PLANE", "GRID_LINE", "MEMB", "PROP_SEC", "MAT", "LINE", "AREA"}
            Assert.Equal(Count(gwb, kind), Count(again, kind))
        Next
        ' Field 3 of a MEMB record holds its section number (other tests look it up as a PROP_SEC
        ' number), so the changed type shows as section 3 on the beam.
        Assert.Equal("3", Rec(again, "MEMB", "016")(3))
        log = File.ReadAllText(Path.ChangeExtension(model, "rtf"))
        ' The first run's report, read back into the log, keeps its line breaks.
        Assert.Matches("Number of new Elements = 4\s*\\par", log)
        ' Cutting the log at the sync report keeps the list checks below from matching the first
        ' run's text, which the log still contains.
        log = log.Substring(log.IndexOf("Sync with"))
        Assert.Contains("List of modified Grid Planes: None", log)
        Assert.Contains("List of modified Grid Lines: None", log)
        ' RTF can put whitespace and \par between list items, so either is allowed around the
        ' member number 3.
        Assert.Matches("List of modified members/elements:(\s|\\par)*3 (\s|\\par)*List of members", log)
    End Sub

    <Fact>
    Public Sub SelectionOnlyExportsTheSelectedMembersAndTheirNodes()
        Dim model As String = CopyModel()
        ' One id is passed in short numeric form and the other in GUID form; only the two members
        ' they pick should be exported.
        Dim gwb As String() = Export(model, Sub(f) HostScript.Find(Of RadioButton)(f, "selectedEntitiesRadioButton").Checked = True, Nothing, {"22", "00000000-0000-0000-0000-000000000017"})
        ' The last three characters of each MEMB line end its SID; the expected order is 016 then
        ' 017.
        Assert.Equal({"016", "017"}, gwb.Where(Function(l) l.StartsWith("MEMB,")).Select(Function(l) l.Substring(l.Length - 3)))
        Assert.Equal(3, Count(gwb, "NODE"))
        ' No area is selected, so no AREA record may be written.
        Assert.Equal(0, Count(gwb, "AREA"))
    End Sub

    <Fact>
    Public Sub GridLinesKeepTheirSizeAndArcsRunTheirWay()
        Dim model As String = CopyModel()
        ' D: 7.494 m at 30.43°; E: radius 5.3 m, anticlockwise from 270° through 0° to 90°.
        Edit(model, "BasePoint Id=6", "Grid Id=50 Name=D Curve=Line(0,-10,0)(21.2,2.455,0)" & vbLf &
             "Grid Id=51 Name=E Curve=Arc(65.62,-17.388,0)(65.62,17.388,0)(83.008,0,0)" & vbLf & "BasePoint Id=6")
        Dim gwb As String() = Export(model)
        Dim d As String() = Rec(gwb, "GRID_LINE", "032")
        ' D runs 21.2 ft by 12.455 ft, so its length is sqrt(449.44 + 155.127) ≈ 24.588 ft, times
        ' 0.3048 ≈ 7.4944 m; atan(12.455 / 21.2) ≈ 30.43°.
        Assert.Equal(7.4944, Double.Parse(d(6)), 3)
        Assert.Equal(30.434, Double.Parse(d(7)), 2)
        ' The import builds an arc through the mean of its angles: for E that is 0°, for C 90°.
        Dim e As String() = Rec(gwb, "GRID_LINE", "033")
        ' The three points put E's centre at (65.62, 0); its radius of 17.388 ft times 0.3048 is
        ' about 5.2999 m.
        Assert.Equal(5.2999, Double.Parse(e(6)), 3)
        Assert.Equal(270.0, Double.Parse(e(7)), 3)
        ' The start is 270° and the mean of the two angles must be 360°, so the end field is 450°;
        ' the arc runs anticlockwise past 360° instead of wrapping back to 90°.
        Assert.Equal(360.0, (Double.Parse(e(7)) + Double.Parse(e(8))) / 2, 3)
        ' Grid C comes from the unedited test model; its angles must average 90°.
        Dim c As String() = Rec(gwb, "GRID_LINE", "005")
        Assert.Equal(90.0, (Double.Parse(c(7)) + Double.Parse(c(8))) / 2, 3)
    End Sub

    <Fact>
    Public Sub AreasGetTheirOwn2dProperty()
        Dim model As String = CopyModel()
        ' The floor type's UniqueId now sorts after the wall type's, while the floor is still met first.
        Edit(model, "FloorType Id=30", "FloorType Id=34")
        ' Every "Type=30" reference now points at the renamed floor type, so the floor still has a
        ' type; the two areas must then get distinct 2D properties.
        Edit(model, "Type=30", "Type=34")
        Dim gwb As String() = Export(model)
        ' Field 2 of an AREA record is the number of its PROP_2D, and field 3 of that property
        ' holds its kind.
        Assert.Equal("SLAB", RecNum(gwb, "PROP_2D", Rec(gwb, "AREA", "01f")(2))(3))
        Assert.Equal("WALL", RecNum(gwb, "PROP_2D", Rec(gwb, "AREA", "021")(2))(3))
    End Sub

    <Fact>
    Public Sub SectionNumberEditedInTheMappingFormReachesTheMembers()
        Dim model As String = DescModel()
        Dim gwb As String() = ExportByDesc(model, False, AddressOf BeamToSection3)
        Assert.Equal("3", Rec(gwb, "MEMB", "016")(3))
        For Each m As String In gwb.Where(Function(l) l.StartsWith("MEMB,"))
            ' Every member's section number must name an existing PROP_SEC, so no edit may leave a
            ' member pointing at a section that was never written.
            Assert.NotNull(RecNum(gwb, "PROP_SEC", m.Split(","c)(3)))
        Next
    End Sub

    Private Shared Sub BeamToSection3(ByVal g As DataGridView)
        ' Single makes the test fail unless exactly one grid row shows section 2; cells are
        ' compared as strings through CStr.
        g.Rows.Cast(Of DataGridViewRow)().Single(Function(r) CStr(r.Cells(0).Value) = "2").Cells(1).Value = "3"
    End Sub

    <Fact>
    Public Sub MappingFormCancelDropsTheEdits()
        Dim gwb As String() = ExportByDesc(DescModel(), False, AddressOf BeamToSection3, "btnCancel")
        Assert.Equal("2", Rec(gwb, "MEMB", "016")(3))
        ' Cancel keeps the beam on section 2 and adds no section, so the count stays at the first
        ' test's three.
        Assert.Equal(3, Count(gwb, "PROP_SEC"))
    End Sub

    <Fact>
    Public Sub MappingFormOkKeepsEachSectionWhenNumbersHaveGaps()
        Dim model As String = DescModel()
        ' The empty action changes no row, so this first run just saves the mappings and writes
        ' the file.
        ExportByDesc(model, False, Sub(g)
                                   End Sub)
        ' Section 2 is deleted in GSA; on sync the beam's section gets a new number.
        Dim gsa As String = Path.ChangeExtension(model, "gwb")
        ' Only section 2's record is removed; the next run syncs against the edited file.
        File.WriteAllLines(gsa, File.ReadAllLines(gsa).Where(Function(l) Not l.StartsWith("PROP_SEC,2,")))
        Dim gwb As String() = ExportByDesc(model, True, Sub(g)
                                                            End Sub)
        Dim brace As String = Rec(gwb, "MEMB", "017")(3)
        Dim beam As String = Rec(gwb, "MEMB", "016")(3)
        Assert.NotEqual(brace, beam)
        ' The brace's section keeps its SID suffix, while the beam's is the new section, whose
        ' last field holds the UB description.
        Assert.EndsWith("00e", RecNum(gwb, "PROP_SEC", brace).Last())
        Assert.Contains("UB", RecNum(gwb, "PROP_SEC", beam).Last())
    End Sub

    <Fact>
    Public Sub CurvedBeamOnTheAnalysisLayerSyncsSegmentBySegment()
        Dim model As String = CopyModel()
        Edit(model, "FloorType Id=30", "FamilyInstance Id=24 Symbol=12 Structural=Beam Level=2 Curve=Arc(0,32.81,13.1234)(32.81,32.81,13.1234)(16.405,49.215,13.1234)" & vbLf & "FloorType Id=30")
        Dim analysis As Action(Of Form) = Sub(f) HostScript.Find(Of RadioButton)(f, "elementsLayerRadioButton").Checked = True
        Dim gwb As String() = Export(model, analysis)
        ' The added beam's EL records are picked by their SID suffix; an arc must be split into
        ' more than two straight elements.
        Dim arc As String() = gwb.Where(Function(l) l.StartsWith("EL,") AndAlso l.EndsWith("018")).ToArray()
        Assert.True(arc.Length > 2)
        ' Field 3 of an EL record is its node list, separated by spaces; each segment of the arc
        ' must have exactly two nodes.
        Assert.All(arc, Sub(l) Assert.Equal(2, l.Split(","c)(3).Split(" "c).Length))
        Dim again As String() = Export(model, Sub(f)
                                                  analysis(f)
                                                  HostScript.Find(Of CheckBox)(f, "syncGsaCheckBox").Checked = True
                                              End Sub)
        ' The sync run must reproduce every EL line exactly, and the log must report no modified
        ' elements.
        Assert.Equal(gwb.Where(Function(l) l.StartsWith("EL,")), again.Where(Function(l) l.StartsWith("EL,")))
        Assert.Contains("List of modified members/elements: None", File.ReadAllText(Path.ChangeExtension(model, "rtf")))
    End Sub

    <Fact>
    Public Sub ExplicitSectionAreaIsInSectionUnits()
        Dim model As String = CopyModel()
        ' The new family has no recognised section, only a material and the area parameter A, so
        ' the exporter must write an explicit section from A.
        Edit(model, "FloorType Id=30", "Family Id=54 Name=Odd Category=OST_StructuralFraming" & vbLf &
             "FamilySymbol Id=55 Family=54 Name=Whatever P:STRUCTURAL_MATERIAL_PARAM=8 P:A=0.1" & vbLf &
             "FamilyInstance Id=58 Symbol=55 Structural=Beam Level=2 Curve=Line(0,20,13.1234)(32.81,20,13.1234)" & vbLf & "FloorType Id=30")
        Dim sec As String() = Rec(Export(model), "PROP_SEC", "037")
        ' Field 4 holds the section kind and field 9 its area.
        Assert.Equal("EXP", sec(4))
        ' 0.1 ft² is 9290.304 mm².
        Assert.Equal(9290.304, Double.Parse(sec(9)), 2)
    End Sub
End Class
