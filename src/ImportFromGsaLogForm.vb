' Imports a GSA model into the active Revit document and writes a running RTF log of each step
' into the form's text box. The import runs once, on the form's first activation. DoImport drives
' a fixed sequence: registering sections, mapping existing levels, optionally creating levels from
' grid planes, creating grid lines, then columns, then framing. Geometry is shifted by a shared
' Origin, and lengths are converted with the GsaComUtil unit factor. Each created Revit object's
' UniqueId is written back to the GSA file as a sid, and the file is saved and closed at the end.
Imports Autodesk.Revit
Imports Autodesk.Revit.DB
Imports System.IO
Imports Pellenex.Gsa.DotNetHelpers
Imports Pellenex.Gsa.GsRevit.RevitUtil

Public Class ImportFromGsaLogForm
    Inherits LogForm

    ''' <summary>
    ''' Holds the ids of vertical columns created in the column pass, with their GSA orientation
    ''' angle. RotateElement applies these angles only after the document has been regenerated.
    ''' </summary>
    Private m_ToBeRotated As Dictionary(Of Autodesk.Revit.DB.ElementId, Double)
    Private m_dataBuffer As ImportFromGsa = Nothing
    Private m_gsaObj As GsaComUtil = Nothing
    Private m_sGsaFileName As String = ""
    Private m_revitObj As Autodesk.Revit.UI.UIApplication = Nothing
    ''' <summary>
    ''' Maps a GSA section or property number to its Revit family type mapping. Every entity's
    ''' section is resolved through this map, and entities whose number is missing are skipped.
    ''' </summary>
    Private m_DescMap As SortedList(Of Integer, SymbolSection)
    ''' <summary>
    ''' Maps level elevation to level UniqueId, covering both existing levels and levels created
    ''' here. It is ordered by ElevationComparer and is passed to the column and framing creators so
    ''' they can pick host levels.
    ''' </summary>
    Private m_mapLevels As Generic.SortedList(Of Double, String)
    ''' <summary>
    ''' List of entity numbers to import. When the list arrives empty, the first ImportElems call
    ''' fills it with every existing entity, so the framing pass reuses the same list.
    ''' </summary>
    Public m_listEntities As List(Of Integer)
    ''' <summary>
    ''' Offset added to every imported point, whether level elevation, grid line or node. It is the
    ''' project base point when aligning, and zero otherwise.
    ''' </summary>
    Private Origin As XYZ = Nothing
    Private m_bSync As Boolean
    ''' <summary>
    ''' Set on first activation so that a later re-activation of the form never starts a second
    ''' import.
    ''' </summary>
    Private m_bDone As Boolean
    ''' <summary>
    ''' Selects the GSA entity kind that is read and written: "MEMBER" for the design layer and "EL"
    ''' for the analysis layer. ImportExplicitElement temporarily switches it to "EL".
    ''' </summary>
    Private m_sEnt As String
    Private m_sBeamKey As String
    Private m_bUseGridPlanes As Boolean
    Private m_nGrdPlanes As Integer
    ''' <summary>
    ''' Each of these four counters guards one-time creation of a shared parameter group, which
    ''' happens the first time an object of that kind is created.
    ''' </summary>
    Private GridPlaneCount As Integer
    Private GridLineCount As Integer
    Private FramCount As Integer
    Private ColCount As Integer
    Private m_framingTypeChoice As FramingType = FramingType.HorizontalBeam_NonHorizontalBrace

    Public Sub New(ByRef dataBuffer As ImportFromGsa, _
                   ByRef gsaObj As GsaComUtil, _
                   ByRef descMap As SortedList(Of Integer, SymbolSection), _
                   ByRef listEnts As List(Of Integer))
        MyBase.New(dataBuffer.m_sLogFileName, True)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        m_ToBeRotated = New Dictionary(Of Autodesk.Revit.DB.ElementId, Double)
        m_dataBuffer = dataBuffer
        m_revitObj = dataBuffer.m_revitObj

        m_gsaObj = gsaObj
        m_DescMap = descMap
        m_listEntities = listEnts
        m_mapLevels = New SortedList(Of Double, String)(ElevationComparer())
        m_sGsaFileName = dataBuffer.m_sGsaFileName
        m_bUseGridPlanes = dataBuffer.m_UseGridPlanes
        m_framingTypeChoice = dataBuffer.m_framingTypeChoice

        m_bSync = False
        m_bDone = False
        m_sEnt = "MEMBER"
        m_sBeamKey = "MEMBER"
        m_nGrdPlanes = 0

        ' Without the design layer, elements are imported instead of members, so sids and entity
        ' lookups use the element keys.
        If (dataBuffer.m_UseDesignLayer = False) Then
            m_sEnt = "EL"
            m_sBeamKey = "EL_BEAM"

        End If

        GridPlaneCount = 0
        GridLineCount = 0
        FramCount = 0
        ColCount = 0

    End Sub


    Private Sub ImportFromGsaLogForm_Activated(sender As Object, e As System.EventArgs) _
        Handles Me.Activated
        ' The guard is set before the import runs, so the Activated events fired while DoImport
        ' shows dialogs or the cursor cannot re-enter it.
        If (m_bDone = False) Then
            m_bDone = True

            ' The log buttons stay disabled until DoImport returns, because the log is incomplete
            ' until then.
            Me.saveLogButton.Enabled = False
            Me.closeButton.Enabled = False

            DoImport()

            Me.saveLogButton.Enabled = True
            Me.closeButton.Enabled = True
        End If
    End Sub


    Private Sub DoImport()
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor

        Dim sRtfName As String
        Dim sRtfGsaFileName As String
        Dim listPts As IList(Of XYZ)

        ' An existing log file is loaded so that this run is appended after a separator rather
        ' than overwriting earlier runs.
        If File.Exists(m_sLogFilename) Then
            Me.logRichTextBox.LoadFile(m_sLogFilename)

            AppendRtf("________________________________________________________________________\par\par")
        End If

        AppendRtf("\b Started\b0  " + DateTime.Now.ToString() + "    - running " +
            Me.GetType().Assembly.GetName().Name + " " +
            Me.GetType().Assembly.GetName().Version.ToString() + "\par")

        ' Backslashes are doubled because a single backslash starts an RTF control word and would
        ' corrupt the path in the log.
        sRtfGsaFileName = Me.m_dataBuffer.m_sGsaFileName.Replace("\", "\\")
        AppendRtf("\b Importing from \b0" + sRtfGsaFileName)

        ' Origin must be set before levels, grids and elements are created, since each of them
        ' adds it to its coordinates.
        If m_dataBuffer.m_bAlign Then
            listPts = GetProjectBasePoint(m_revitObj)
            Origin = New XYZ(listPts(0).X, listPts(0).Y, listPts(0).Z)
        Else
            Origin = New XYZ(0, 0, 0)
        End If

        ' The highest grid plane number is read here because CreateLevels iterates from 1 to it.
        m_nGrdPlanes = m_gsaObj.HighestGridPlane
        ProgressBar_elem.Visible = True

        WriteModelSid()
        ' Unit conversion factors are assigned before any step that uses m_cfLength or
        ' ChangeUnits.
        m_gsaObj.AssignUnitsCF()

        ListFamilySymbols()
        ' Existing levels are mapped before CreateLevels, so that LevelUniqueName can detect name
        ' clashes and the element creators can host on pre-existing levels.
        MapExistingLevels()

        If (m_bUseGridPlanes) Then
            AppendRtf("\par Creating Levels from GSA grid planes... \par")
            CreateLevels()
        Else
            AppendRtf("\par Using Revit Levels \par")
        End If

        AppendRtf("Done")

        AppendRtf("\par Importing GridLines... \par")
        ImportGridLines()
        AppendRtf("Done")

        AppendRtf("\par Importing Columns... \par")
        ' Columns are created first, then the document is regenerated so the new instances have
        ' valid geometry before RotateElement changes their orientation. Framing follows
        ' afterwards.
        ImportElems(True)
        m_revitObj.ActiveUIDocument.Document.Regenerate()

        RotateElement()
        AppendRtf("Done")
        AppendRtf("\par Importing Framings... \par")
        ImportElems(False)
        AppendRtf("Done")

        sRtfName = m_sLogFilename.Replace("\", "\\")

        AppendRtf("\par \par A copy of the log has been stored in " + sRtfName + "\par")
        AppendRtf("\par \cf2 After clicking the 'Close' button, you may be warned against Revit Model errors. \par Please choose 'Unjoin Elements' in such an event \cf0")

        AppendRtf("\par Support:      mailto:support@vendor.example")
        AppendRtf("\par")
        AppendRtf("\par")

        AppendRtf("\b Completed\b0  " + DateTime.Now.ToString() + "\par")
        ProgressBar_elem.Visible = False

        m_gsaObj.LogFeatureUsage("REVIT_IMP")

        ' The sids written during the import are persisted by saving the GSA file before it is
        ' closed.
        m_gsaObj.GsaSaveFile("")
        m_gsaObj.GsaCloseFile()

    End Sub

    ''' <summary>
    ''' Applies the stored angles to vertical columns, adding 90 degrees to each. For example, a GSA
    ''' angle of 30 is passed as 120 to UpdateVerticalColumnOrientation. The progress bar steps
    ''' against whatever maximum the last ImportElems set.
    ''' </summary>
    Private Sub RotateElement()
        Dim element As Autodesk.Revit.DB.Element
        Dim fi As Autodesk.Revit.DB.FamilyInstance
        Dim angle As Double


        For Each item As KeyValuePair(Of Autodesk.Revit.DB.ElementId, Double) In m_ToBeRotated
            ProgressBar_elem.PerformStep()
            element = m_revitObj.ActiveUIDocument.Document.GetElement(item.Key)
            ' Only FamilyInstance ids are added to m_ToBeRotated, so the cast holds for every
            ' entry.
            fi = CType(element, Autodesk.Revit.DB.FamilyInstance)
            angle = item.Value + 90

            UpdateVerticalColumnOrientation(fi, angle, m_revitObj)
        Next

    End Sub
    ''' <summary>
    ''' Builds a nested brace string such as {RVT:{filename:&lt;full path&gt;}{action:import}} and
    ''' stores it as the model sid. When elements are imported, {layer:analysis} is added before the
    ''' closing brace.
    ''' </summary>
    Private Sub WriteModelSid()
        Dim sSid As String
        Dim sPath As String
        sSid = ""
        sPath = Path.GetFullPath(m_sGsaFileName)
        sSid &= "{RVT:"
        sSid &= "{filename:" & sPath & "}"
        sSid &= "{action:import}"
        If (m_sEnt.Equals("EL")) Then
            sSid &= "{layer:analysis}"
        End If
        sSid &= "}"

        m_gsaObj.SetModelSid(sSid)
    End Sub
    ''' <summary>
    ''' Logs how each GSA section maps to a Revit family type, and writes each section's sid with
    ''' its mapped uid and usage. A section counts as a warning when its symbol is
    ''' "&lt;Unmapped&gt;" or its usage is Disabled.
    ''' </summary>
    Private Sub ListFamilySymbols()
        Dim bAnyWarnings As Boolean
        Dim iGsaSect As Integer
        Dim sw As SymbolSection

        bAnyWarnings = False

        ProgressBar_elem.Maximum = m_DescMap.Count

        AppendRtf("\par \par\b Sections \b0 \par")

        For Each iGsaSect In m_DescMap.Keys

            ProgressBar_elem.PerformStep()

            sw = m_DescMap.Item(iGsaSect)

            m_gsaObj.SetSectionSid(iGsaSect, sw.uid, sw.Usage, False, False)

            If (String.Equals("<Unmapped>", sw.SymbolName) Or (GsaComUtil.SectionUsage.Disabled = sw.Usage)) Then
                bAnyWarnings = True
                ' An empty TypeName means there is no mapping entry at all. A non-empty one means
                ' the mapped type could not be loaded.
                If (String.IsNullOrEmpty(sw.TypeName)) Then
                    AppendRtf("\cf6 GSA section " + iGsaSect.ToString() + " Name :- '" + sw.GsaSecName + " Description :- '" + sw.GsaDesc + " not mapped in mapping.db3 .\cf0 \par")
                Else
                    AppendRtf("\cf6 GSA section " + iGsaSect.ToString() + " Name :- '" + sw.GsaSecName + " Description :- '" + sw.GsaDesc + "' mapped to " + sw.TypeName + ", but not found in library path .\cf0 \par")
                End If
            Else
                AppendRtf("GSA section " + iGsaSect.ToString() + " Name:- '" + sw.GsaSecName + " Description:- '" + sw.GsaDesc + "' translated to " + sw.SymbolName + ".\par")
            End If

        Next

        ' The bar is reset so that the next step starts counting from zero.
        ProgressBar_elem.Value = 0
        If (bAnyWarnings) Then
            AppendRtf("\cf6 If a GSA Section has an eqvt. Family Type as '<Unmapped>', then elements referring to that section will not be translated \cf0 \par")
        End If

    End Sub

    ''' <summary>
    ''' Records every level already in the document, keyed by elevation. When two levels share an
    ''' elevation, the one enumerated later overwrites the earlier entry.
    ''' </summary>
    Private Sub MapExistingLevels()
        'Build table of pre-existing levels
        Dim levelCollector As New DB.FilteredElementCollector(m_revitObj.ActiveUIDocument.Document)
        levelCollector.OfClass(GetType(DB.Level))

        Dim ite As IEnumerator(Of Autodesk.Revit.DB.Element) = levelCollector.GetEnumerator()
        ite.Reset()
        While ite.MoveNext()
            If TypeOf ite.Current Is Autodesk.Revit.DB.Level Then
                Dim revitLevel As Autodesk.Revit.DB.Level = ite.Current
                If revitLevel IsNot Nothing Then
                    m_mapLevels.Item(revitLevel.Elevation) = revitLevel.UniqueId
                End If
            End If
        End While
    End Sub

    ''' <summary>
    ''' Creates one Revit level for each grid plane that GridPlane reports as existing, numbers 1 to
    ''' m_nGrdPlanes. Each elevation is converted to Revit units and shifted by Origin.Z.
    ''' </summary>
    Private Sub CreateLevels()
        Dim nGridPlanes As Integer = m_nGrdPlanes
        Dim i As Integer
        ProgressBar_elem.Maximum = nGridPlanes

        GridPlaneCount = 0

        For i = 1 To nGridPlanes
            ProgressBar_elem.PerformStep()
            Dim name As String = ""
            Dim elevation As Double = 0
            If (m_gsaObj.GridPlane(i, name, elevation)) Then

                ' The converted value is rounded to 4 places before the shift. For example, an
                ' elevation of 3 with a factor of 2.5 gives 7.5, plus Origin.Z.
                elevation = System.Math.Round(elevation * m_gsaObj.m_cfLength, 4) + Origin.Z

                Try

                    Dim level As Autodesk.Revit.DB.Level = _
                        m_revitObj.ActiveUIDocument.Document.Create.NewLevel(elevation)
                    Dim uniqueName As String = LevelUniqueName(name, i)
                    level.Name = uniqueName
                    ' The level's UniqueId is stored as the grid plane's sid, and the
                    ' GSA_Grid_Plane parameter holds the plane number, linking the two models both
                    ' ways.
                    m_gsaObj.SetSid("GRID_PLANE", i, level.UniqueId)

                    If (level IsNot Nothing) Then
                        If (GridPlaneCount < 1) Then
                            CreateSharedParameterGridPlane(m_revitObj)
                            GridPlaneCount = GridPlaneCount + 1
                        End If
                        SetParameter(level, GSAParameter.GSA_Grid_Plane, i)
                    End If
                    AppendRtf("GSA Grid Plane '" + name + "' imported \par")
                    ' Created levels join the map, so later planes see their names in
                    ' LevelUniqueName, and the elements can use them as hosts.
                    m_mapLevels.Item(elevation) = level.UniqueId

                Catch ex As Exception
                    AppendRtf("\cf6 Error creating Level from Grid Plane " + i.ToString() + "\cf0 \par")
                End Try
            End If
        Next

        ProgressBar_elem.Value = 0

    End Sub

    ''' <summary>
    ''' Builds a level name from the grid plane name, or "Grid Plane n" when the name is empty. Each
    ''' level in m_mapLevels is then compared in elevation order against the current result. For
    ''' example, "L1" becomes "Copy of L1" on a match, and if a later level is named "Copy of L1" it
    ''' becomes "Copy of Copy of L1".
    ''' </summary>
    Private Function LevelUniqueName(ByVal gridName As String, _
                                     ByVal gridRef As Integer) As String
        Dim result As String
        If String.IsNullOrEmpty(gridName) Then
            result = "Grid Plane " + gridRef.ToString()
        Else
            result = gridName
        End If

        For Each levelUid As String In m_mapLevels.Values
            Dim level As Autodesk.Revit.DB.Level = _
              m_revitObj.ActiveUIDocument.Document.GetElement(levelUid)
            If String.Equals(level.Name, result) Then
                ' level with same name exists
                result = "Copy of " + level.Name
            End If
        Next

        Return result

    End Function

    ''' <summary>
    ''' Creates Revit grids for every existing GSA grid line whose stored sid does not match an
    ''' existing Revit grid's UniqueId, so repeated imports do not duplicate grids.
    ''' </summary>
    Private Sub ImportGridLines()
        Dim strGridName As String = ""
        Dim i As Integer
        Dim iMaxGrid As Integer = m_gsaObj.HighestGridLine()
        Dim gridMap As New SortedList(Of Integer, String)
        Dim sGuid As String
        GridLineCount = 0

        For i = 1 To iMaxGrid
            If m_gsaObj.GridLineExists(i) Then
                sGuid = m_gsaObj.GridLineSid(i)
                If (Not GridLineExistInRevit(sGuid)) Then
                    CreateGrid(i)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Scans every Grid in the document and returns True on the first one whose UniqueId equals
    ''' uid. Each call performs a full scan.
    ''' </summary>
    Private Function GridLineExistInRevit(ByRef uid As String) As Boolean
        Dim collector As New DB.FilteredElementCollector(m_dataBuffer.m_revitObj.ActiveUIDocument.Document)

        collector.OfClass(GetType(Autodesk.Revit.DB.Grid))
        Dim ite As IEnumerator = collector.GetEnumerator()
        Dim bOk As Boolean = ite.MoveNext()
        Dim thaGrid As Autodesk.Revit.DB.Grid

        While (bOk)
            If (TypeOf (ite.Current) Is Autodesk.Revit.DB.Grid) Then
                thaGrid = CType(ite.Current, Autodesk.Revit.DB.Grid)

                If (uid.Equals(thaGrid.UniqueId)) Then
                    Return True
                End If
            End If

            bOk = ite.MoveNext()
        End While

        Return False

    End Function


    ''' <summary>
    ''' Reads one GSA grid line and creates a straight or arc Revit grid for it. The grid's UniqueId
    ''' is then stored as the line's sid, and its GSA number is stored in the GSA_Grid_Line
    ''' parameter.
    ''' </summary>
    Private Function CreateGrid(ByRef iGrid As Integer) As Boolean

        Dim bOk As Boolean
        Dim bIsArc As Boolean
        Dim sLabel As String
        Dim sDesc As String
        Dim x As Double
        Dim y As Double
        Dim dLen As Double
        Dim dMajor As Double
        Dim dMinor As Double

        sLabel = ""
        sDesc = ""
        bIsArc = False
        x = 0.0
        y = 0.0
        dLen = 0.0
        dMajor = 0.0
        dMinor = 0.0

        bOk = m_gsaObj.GridLine(iGrid, sLabel, bIsArc, sDesc, x, y, dLen, dMajor, dMinor)

        If (bOk = False) Then
            Return False
        End If

        ' GridLine supplies angles in degrees, and they are converted to radians for the creators.
        ' For example, 90 becomes about 1.5708.
        dMinor = dMinor * (Math.PI / 180.0)
        dMajor = dMajor * (Math.PI / 180.0)

        Dim newGridLine As Autodesk.Revit.DB.Grid = Nothing
        If (bIsArc) Then
            Dim x1, y1 As Double
            ' Origin is divided by the length factor because CreateGridLine_Arc takes GSA units.
            ' With x=10, Origin.X=5 and a factor of 2, x1 is 12.5.
            x1 = x + Origin.X / m_gsaObj.m_cfLength
            y1 = y + Origin.Y / m_gsaObj.m_cfLength
            newGridLine = CreateGridLine_Arc(x1, y1, dMajor, dMinor, dLen, m_revitObj, m_gsaObj)
        Else
            Dim x1, y1 As Double
            ' CreateGridLine_Line receives x and then y, each shifted by the origin in GSA
            ' length, because it scales both by m_cfLength.
            x1 = x + Origin.X / m_gsaObj.m_cfLength
            y1 = y + Origin.Y / m_gsaObj.m_cfLength
            newGridLine = CreateGridLine_Line(x1, y1, dLen, dMajor, m_revitObj, m_gsaObj)
        End If

        If (newGridLine IsNot Nothing) Then
            ' A grid of that name may exist already: the new grid keeps the name Revit gave it.
            Try
                newGridLine.Name = sLabel
            Catch ex As Exception
            End Try

            AppendRtf("Imported GSA Grid Line " + sLabel + " as  Grid " + newGridLine.Name + "\par")
            m_gsaObj.SetSid("GRID_LINE", iGrid, newGridLine.UniqueId)


            If (GridLineCount < 1) Then
                CreateSharedParameterGridLine(m_revitObj)
                GridLineCount = GridLineCount + 1
            End If
            SetParameter(newGridLine, GSAParameter.GSA_Grid_Line, iGrid)
        End If

    End Function

    ''' <summary>
    ''' Runs one pass over the entity list, creating columns when bCol is True and framing
    ''' otherwise. In element mode, only elements for which ElemIsSection holds are imported.
    ''' Exceptions are logged per entity and the loop goes on.
    ''' </summary>
    Private Sub ImportElems(bCol As Boolean)
        Dim sRevitName As String = ""
        Dim sGsaName As String = ""

        If (m_listEntities.Count = 0) Then
            Dim maxElem As Integer = m_gsaObj.HighestEnt(m_sEnt)
            Dim iElem As Integer = 0
            For iElem = 1 To maxElem
                If (m_gsaObj.EntExists(m_sEnt, iElem)) Then
                    m_listEntities.Add(iElem)
                End If
            Next
        End If

        ' The per-kind counters are reset for each pass, so shared parameter creation is attempted
        ' once per pass.
        ColCount = 0
        FramCount = 0
        ProgressBar_elem.Maximum = m_listEntities.Count
        For Each elem As Integer In m_listEntities
            ProgressBar_elem.PerformStep()
            Try

                If ("MEMBER" = m_sEnt) Then
                    ImportGsaEntity(elem, bCol)
                ElseIf (m_gsaObj.ElemIsSection(elem)) Then
                    ImportGsaEntity(elem, bCol)
                End If
            Catch ex As Exception
                AppendRtf("\cf6 Unusual Error in importing Member/Element " & elem.ToString() & "\par")
            End Try
        Next
        ProgressBar_elem.Value = 0

    End Sub


    ''' <summary>
    ''' Imports the child elements of an explicit member. m_sEnt and SelType are switched to the
    ''' elements for the loop, so ImportGsaEntity reads each child with Elem1d, tests its own axis
    ''' and writes its ID under EL. Every failure is caught inside the loop, so the restore below is
    ''' always reached.
    ''' </summary>
    Private Sub ImportExplicitElement(iElem As Integer, bCol As Boolean, Optional iParentProp As Integer = -1)
        ' The member's child elements are visited by index 0 to e-1, and none are visited when e
        ' is zero.
        Dim e As Integer = m_gsaObj.NumElementInMember(iElem)

        'a.)	These are made up of elements (1D or 2D), normally with sec prop = 0 in GSA. Care must be taken when importing these.
        'b.)	Member is exploded into elements, a gsa member will typically becomes many gsa elements
        'c.)	These may be imported when all elements would have showed up as API errors.
        Dim sSave As String
        sSave = m_sEnt
        If (sSave.Equals("MEMBER")) Then
            m_sEnt = "EL"
            m_gsaObj.SelType = GsaComUtil.EntType.EntTypeElement
        End If

        For k As Integer = 0 To e - 1
            Dim elemRef As Integer = m_gsaObj.ElementNumber(iElem, k)

            Try
                If (m_gsaObj.EntExists(m_sEnt, elemRef)) Then
                    ImportGsaEntity(elemRef, bCol, True, iElem, iParentProp)
                End If
            Catch ex As Exception
                AppendRtf("\cf6 Error importing Explicit member " & iElem.ToString() & "\par")

            End Try
        Next

        m_sEnt = sSave
        If (sSave.Equals("MEMBER")) Then
            m_gsaObj.SelType = GsaComUtil.EntType.EntTypeMember
        End If
    End Sub

    ''' <summary>
    ''' Reads one GSA member or 1D element, converts its end nodes and offsets to Revit units, and
    ''' resolves its family type through m_DescMap. It then creates a column or framing instance,
    ''' depending on the section usage and the pass. Mark, releases, sid, GSA id and section details
    ''' are written to the new instance.
    ''' </summary>
    Private Sub ImportGsaEntity(iElem As Integer, _
                                bCol As Boolean, _
                                Optional IsExplict As Boolean = False, _
                                Optional iActualMemberIndex As Integer = 0, _
                                Optional iParentProp As Integer = -1)

        ' Get all the GSA Element data:
        Dim startOffset As Double() = {0, 0, 0}
        Dim endOffset As Double() = {0, 0, 0}
        Dim bIsCurve As Boolean = False
        Dim vecArray As Double()
        Dim name As String = ""
        Dim angle As Double = 0

        Dim iProp As Integer = 1
        Dim mark As String = ""
        Dim iSec As Integer = 0
        Dim startRelease As String = ""
        Dim endRelease As String = ""
        Dim refText As String = ""
        Dim GsaMemberType As GsaComUtil.MembType = CType(-1, GsaComUtil.MembType)
        Dim GsaMemberMaterialType As GsaComUtil.MembMat = CType(-1, GsaComUtil.MembMat)
        Dim nodeList As New List(Of Integer)
        Dim thick As Double = 0.0
        If (m_sEnt = "MEMBER") Then
            m_gsaObj.Member(iElem, name, iProp, mark, nodeList, thick, iSec, angle, startRelease, endRelease, startOffset, endOffset, GsaMemberType, GsaMemberMaterialType)
        Else
            ' Elements have no name or member type, so name stays empty and GsaMemberType stays at
            ' -1 for the checks below.
            m_gsaObj.Elem1d(iElem, iProp, mark, nodeList, iSec, angle, startRelease, endRelease, startOffset, endOffset, refText)
        End If
        If (m_gsaObj.IsCurve(GsaMemberType)) Then
            bIsCurve = True
        End If
        If (m_gsaObj.IsExplicit(GsaMemberType)) Then
            ' iProp is passed as the parent property, so the member's children take the member's
            ' section.
            ImportExplicitElement(iElem, bCol, iProp)
            Exit Sub
        End If
        If (m_dataBuffer.m_bIncludeDummy) And (refText.Equals("DUMMY")) Then
            Exit Sub
        End If
        ' Fewer than two nodes cannot define a line, so nothing is created.
        If (nodeList.Count < 2) Then
            Exit Sub
        End If

        Try
            m_gsaObj.ChangeUnits(startOffset)
            m_gsaObj.ChangeUnits(endOffset)

            ' Create the Revit Beam/Column
            Dim pStartOffset As XYZ = New XYZ(startOffset(0), startOffset(1), startOffset(2))
            Dim pEndOffset As XYZ = New XYZ(endOffset(0), endOffset(1), endOffset(2))

            Dim CurveXValue As Double = 0
            Dim CurveYValue As Double = 0
            Dim CurveZValue As Double = 0
            Dim StX As Double = 0
            Dim StY As Double = 0
            Dim StZ As Double = 0
            Dim EndX As Double = 0
            Dim EndY As Double = 0
            Dim EndZ As Double = 0


            ' Only the first two nodes are used as the end points. ExtractNodeCoor returns
            ' coordinates that ChangeUnits converts in place.
            vecArray = m_gsaObj.ExtractNodeCoor(nodeList.Item(0).ToString())
            m_gsaObj.ChangeUnits(vecArray)

            Dim vpt0 As XYZ = New XYZ(vecArray(0), vecArray(1), vecArray(2))
            vecArray = m_gsaObj.ExtractNodeCoor(nodeList.Item(1).ToString())
            m_gsaObj.ChangeUnits(vecArray)

            Dim vpt1 As XYZ = New XYZ(vecArray(0), vecArray(1), vecArray(2))
            Dim vMidPt As XYZ = Nothing

            If (bIsCurve) Then
                ' For curved members, the intermediate node gives the third point of the arc.
                ' Straight members pass a zero point that is not read as geometry.
                vecArray = m_gsaObj.ExtractInterMediateNodeCoorOnCurve(iElem.ToString(), True)
                m_gsaObj.ChangeUnits(vecArray)
                vMidPt = New XYZ(vecArray(0), vecArray(1), vecArray(2))

            Else
                vMidPt = New XYZ(0.0, 0.0, 0.0)
            End If

            'Get the section:-

            Dim sw As SymbolSection = Nothing

            ' Children of an explicit member use the parent's property. Everything else uses its
            ' own iProp. An entity whose section is not in m_DescMap is skipped without a log line.
            If iParentProp > 0 Then
                If Not m_DescMap.TryGetValue(iParentProp, sw) Then
                    Return
                End If
            ElseIf Not m_DescMap.TryGetValue(iProp, sw) Then
                Return
            End If

            If sw Is Nothing OrElse String.IsNullOrEmpty(sw.uid) Then
                Return
            End If

            Dim elem As Autodesk.Revit.DB.Element = m_revitObj.ActiveUIDocument.Document.GetElement(sw.uid)
            If elem Is Nothing OrElse Not TypeOf elem Is Autodesk.Revit.DB.FamilySymbol Then
                Return
            End If

            Dim fs As Autodesk.Revit.DB.FamilySymbol = elem
            Dim fi As Autodesk.Revit.DB.FamilyInstance = Nothing

            ' The section usage decides the Revit category, and bCol makes each kind be created
            ' only in its own pass.
            If GsaComUtil.SectionUsage.Column = sw.Usage Then ' column type?
                If bCol.Equals(False) Then
                    Return
                End If

                If (m_gsaObj.IsVertical(iElem, -1)) Then
                    ' The lower end is always passed first. With equal Z, vpt1 goes first. The end
                    ' offsets and releases follow their ends; a reversed member that is not placed
                    ' by a point gets the opposite angle, as it turns about the reversed axis.
                    If (vpt1.Z > vpt0.Z) Then
                        fi = CreateFamilyInstance_Column(True, m_revitObj, fs, m_mapLevels, _
                                                         vpt0 + Origin, vpt1 + Origin, angle, _
                                                         m_dataBuffer.m_bNoOffset, _
                                                         pStartOffset, pEndOffset, bIsCurve, vMidPt + Origin)
                    Else
                        fi = CreateFamilyInstance_Column(True, m_revitObj, fs, m_mapLevels, _
                                                         vpt1 + Origin, vpt0 + Origin, angle, _
                                                         m_dataBuffer.m_bNoOffset, _
                                                         pEndOffset, pStartOffset, bIsCurve, vMidPt + Origin)
                    End If
                    If m_gsaObj.IsVertical(iElem, -1) Then
                        ' Only vertically created columns are queued for rotation, with the
                        ' unnegated angle.
                        m_ToBeRotated.Add(fi.Id, angle)
                    End If
                Else
                    If (vpt1.Z > vpt0.Z) Then
                        fi = CreateFamilyInstance_Column(m_gsaObj.IsVertical(iElem, -1), m_revitObj, _
                                                         fs, m_mapLevels, _
                                                         vpt0 + Origin, vpt1 + Origin, angle, _
                                                         m_dataBuffer.m_bNoOffset, _
                                                         pStartOffset, pEndOffset, bIsCurve, vMidPt + Origin)

                    Else
                        fi = CreateFamilyInstance_Column(m_gsaObj.IsVertical(iElem, -1), m_revitObj, _
                                                         fs, m_mapLevels, _
                                                         vpt1 + Origin, vpt0 + Origin, -angle, _
                                                         m_dataBuffer.m_bNoOffset, _
                                                         pEndOffset, pStartOffset, bIsCurve, vMidPt + Origin)
                    End If
                End If

                If (fi IsNot Nothing) Then
                    ' The column shared parameters are created only before the first column of the
                    ' pass. The True argument marks element mode.
                    If (ColCount < 1) Then
                        If ("MEMBER" = m_sEnt) Then
                            CreateSharedParameterColumn(m_revitObj, False)
                        Else
                            CreateSharedParameterColumn(m_revitObj, True)
                        End If
                        ColCount = ColCount + 1
                    End If
                End If
            ElseIf GsaComUtil.SectionUsage.Framing = sw.Usage Then 'beam type?
                If bCol.Equals(True) Then
                    Return
                End If
                Dim st As Autodesk.Revit.DB.Structure.StructuralType = StructureType(iElem)

                ' The lower end goes first, so with vpt0.Z=3 and vpt1.Z=0, vpt1 becomes the start,
                ' the offsets swap, and an angle of 15 is passed as -15. Equal Z also takes the
                ' reversed branch.
                If (vpt1.Z > vpt0.Z) Then
                    fi = CreateFamilyInstance_Framing(m_revitObj, fs, st, m_mapLevels, vpt0 + Origin, vpt1 + Origin, angle, _
                                                      m_dataBuffer.m_bNoOffset, pStartOffset, pEndOffset, bIsCurve, vMidPt + Origin)
                Else
                    fi = CreateFamilyInstance_Framing(m_revitObj, fs, st, m_mapLevels, vpt1 + Origin, vpt0 + Origin, -angle, _
                                                      m_dataBuffer.m_bNoOffset, pEndOffset, pStartOffset, bIsCurve, vMidPt + Origin)
                End If

                If (fi IsNot Nothing) Then
                    If (FramCount < 1) Then
                        If ("MEMBER" = m_sEnt) Then
                            CreateSharedParameterFraming(m_revitObj, False)
                        Else
                            CreateSharedParameterFraming(m_revitObj, True)
                        End If

                        FramCount = FramCount + 1
                    End If
                End If
            ElseIf GsaComUtil.SectionUsage.Disabled = sw.Usage Then
                ' Disabled sections create nothing. The entity is only logged.
                AppendRtf("\cf6 Member/element " & iElem.ToString() & " will not be imported because Section " & sw.GsaSecNum & " is referred by vertical and non-vertical entities.\cf0 \par")
            End If

            If (fi IsNot Nothing) Then
                Dim par As Autodesk.Revit.DB.Parameter = fi.Parameter(Autodesk.Revit.DB.BuiltInParameter.ALL_MODEL_MARK)

                If (par IsNot Nothing) Then
                    ' The model mark receives the member name, which is empty for elements.
                    par.[Set](name)
                End If

                ' Releases are swapped under the same Z test as the placement, so that each
                ' release stays with its physical end.
                If (vpt1.Z > vpt0.Z) Then
                    ImportRelease(fi, startRelease, endRelease)
                Else
                    ImportRelease(fi, endRelease, startRelease)
                End If

                ' The instance UniqueId is written back under the current entity key, so the same
                ' member or element can be matched on a later sync.
                m_gsaObj.SetSid(m_sEnt, iElem, fi.UniqueId)
                SetGSAIDToMemberAndElement(fi, iElem.ToString(), False)

                SetSectionDetailTosharedParameter(fi, sw, False)

                If (IsExplict) Then
                    SetExplicit(fi, iActualMemberIndex)
                End If

            End If

        Catch ex As Exception
            AppendRtf("\cf6 Error importing Member/Element " & iElem.ToString() & "\par")

        End Try

    End Sub
    ''' <summary>
    ''' Classifies a line from its end points: vertical, level within a Z tolerance of 0.0001, or
    ''' inclined. It returns the category chosen in the matching option string. The option strings
    ''' are checked with a substring test for "Columns" or "Beams".
    ''' </summary>
    Private Function StructureType(ByRef pStart As XYZ, ByRef pEnd As XYZ) As Autodesk.Revit.DB.Structure.StructuralType
        Dim [st] As Autodesk.Revit.DB.Structure.StructuralType = Autodesk.Revit.DB.Structure.StructuralType.Brace

        If (RevitUtil.IsVertical(pStart, pEnd)) Then
            If m_dataBuffer.m_strV.Contains("Columns") Then
                [st] = Autodesk.Revit.DB.Structure.StructuralType.Column
            Else
                [st] = Autodesk.Revit.DB.Structure.StructuralType.Brace
            End If
        ElseIf Utils.IsApproxEqual(pStart.Z, pEnd.Z, 0.0001) Then
            If m_dataBuffer.m_strH.Contains("Beams") Then
                [st] = Autodesk.Revit.DB.Structure.StructuralType.Beam
            Else
                [st] = Autodesk.Revit.DB.Structure.StructuralType.Brace
            End If

        Else
            ' An inclined line whose option names neither category keeps the Brace default.
            If m_dataBuffer.m_strI.Contains("Columns") Then
                [st] = Autodesk.Revit.DB.Structure.StructuralType.Column
            ElseIf m_dataBuffer.m_strI.Contains("Beams") Then
                [st] = Autodesk.Revit.DB.Structure.StructuralType.Beam
            End If
        End If

        Return [st]
    End Function

    ''' <summary>
    ''' Performs the same classification as the point overload, but asks GsaComUtil whether entity
    ''' iElem is vertical or horizontal. Vertical is tested first, then horizontal, and anything
    ''' else is treated as inclined.
    ''' </summary>
    Private Function StructureType(iElem As Integer) As Autodesk.Revit.DB.Structure.StructuralType
        Dim [st] As Autodesk.Revit.DB.Structure.StructuralType = Autodesk.Revit.DB.Structure.StructuralType.Brace

        If (m_gsaObj.IsVertical(iElem, -1)) Then
            If (m_dataBuffer.m_strV.Contains("Columns")) Then
                [st] = Autodesk.Revit.DB.Structure.StructuralType.Column
            Else
                [st] = Autodesk.Revit.DB.Structure.StructuralType.Brace
            End If
        ElseIf m_gsaObj.IsHorizontal(iElem, -1) Then
            If (m_dataBuffer.m_strH.Contains("Beams")) Then
                [st] = Autodesk.Revit.DB.Structure.StructuralType.Beam
            Else
                [st] = Autodesk.Revit.DB.Structure.StructuralType.Brace
            End If
        Else
            If (m_dataBuffer.m_strI.Contains("Columns")) Then
                [st] = Autodesk.Revit.DB.Structure.StructuralType.Column
            ElseIf (m_dataBuffer.m_strI.Contains("Beams")) Then
                [st] = Autodesk.Revit.DB.Structure.StructuralType.Beam
            End If

        End If
        Return [st]
    End Function

End Class
