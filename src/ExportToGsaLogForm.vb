Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Structure
Imports Pellenex.Gsa.DotNetHelpers

Partial Public Class ExportToGsaLogForm


#Region "Members variables"

	''' <summary>
	''' Precision used for rounding and comparison of lengths coordinates
	''' </summary>
	''' <remarks></remarks>
	Private Const RoundPrecision As Integer = 6

	''' <summary>
	''' This is the node merge tolerance passed to NodeAt, and also the tolerance in degrees
	''' when comparing grid line angles.
	''' </summary>
	Private Const CoincidenceTol As Double = 0.01
	''' <summary>
	''' Feet per metre; dividing a Revit length by it gives metres, for example 10 / 3.280839 =
	''' 3.048.
	''' </summary>
	Private Const ConvertSItoRevit_Length As Double = 3.280839
	''' <summary>
	''' Convert Length from revit unit to GSA units for sections (in/mm)
	''' </summary>
	''' <remarks></remarks>
	Private m_cfLenSections As Double
	''' <summary>
	''' Convert Length from revit unit to GSA units ( in/m )
	''' </summary>
	''' <remarks></remarks>
	Private m_cfLenLarge As Double
	Private m_dataBuffer As ExportToGsa
	Private m_gsaObj As GsaComUtil
	''' <summary>
	''' "MEMBER" for the design layer and "EL" for the analysis layer; this names the GSA entity
	''' type used by every entity lookup.
	''' </summary>
	Private m_sEnt As String
	Private m_bDone As Boolean

	Private m_units As GsaComUtil.Units
	Private m_line As SortedList(Of XYZ, XYZ)
	Private m_allElements As ElementSet
	Private m_selection As ElementSet
	Private m_listElementsInExplicit As SortedList(Of FamilyInstance, Integer)
	''' <summary>
	''' Maps GSA entity number to SID; it is filled only when syncing, and ElementNum searches
	''' it by SID.
	''' </summary>
	Private m_listElements As SortedList(Of Integer, String)
	''' <summary>
	''' Maps level UniqueId to grid plane number.
	''' </summary>
	Private m_mapLevels As SortedList(Of String, Integer)
	''' <summary>
	''' Maps section number to its section record; new sections are numbered above the highest
	''' in the file.
	''' </summary>
	Private m_SectionMap As SortedList(Of Integer, SymbolSection)

	''' <summary>
	''' Map used for 1D Members when match section using shared parameter.
	''' </summary>
	''' <remarks></remarks>
	Private m_SymbolUidToSecNum As SortedList(Of String, Integer)

	''' <summary>
	''' Map used for 1D Members. when match section using Revit Type Name.
	''' </summary>
	''' <remarks>
	''' type Name is not uniquely identify a family symbol so Use the Section Name as the Key.
	''' </remarks>
	Private m_SymbolNameToSecNum As SortedList(Of String, Integer)

	''' <summary>
	''' Map used for 1D Members. when match section using Revit Type Comment.
	''' </summary>
	''' <remarks>
	''' type Comment is not uniquely identify a family symbol so Use the Section Name as the Key.
	''' </remarks>
	Private m_SymbolDescToSecNum As SortedList(Of String, Integer)


	Private m_list2dSymbols As SortedList(Of String, Symbol2dProp)
	''' <summary>
	''' Maps material number to a material id that is resolved as a Revit UniqueId on export.
	''' </summary>
	Private m_listMaterials As SortedList(Of Integer, String)
	''' <summary>
	''' Holds the distinct positive section references found on framing and columns.
	''' </summary>
	Private m_ListSectionRef As List(Of Integer)
	Private m_sSectionDim As String
	Private m_sModified As String
	Private m_sBadTransRls As String
	Private m_sBadRotRls As String
	Private m_sBadProjPlane As String
	Private m_bBadArea As Boolean
	Private m_sLinesNoArea As String
	''' <summary>
	''' Counts the GsaNodeAt calls made with the grid flag.
	''' </summary>
	Private m_nGrdNodes As Integer
	Private m_sGlobalSid As String
	Private m_nRvtObjs As Integer

	''' <summary>
	''' This is set from the export options. When it is on together with m_bDescMap, the
	''' name-based key wins because it is applied last.
	''' </summary>
	Private m_bNameMap As Boolean
	Private m_bDescMap As Boolean

	Private strParam As String


#End Region

	''' <summary>
	''' Instantiate form and read in existing gsa file (if present), then append results to it ready for export.
	''' </summary>
	''' <param name="sLogFilename">Full path to log file </param>
	''' <param name="bAutoSave">Automatically save log file at end of export</param>
	''' <remarks></remarks>
	Public Sub New(dataBuffer As ExportToGsa, sLogFilename As String, bAutoSave As Boolean, ByRef gsaObj As GsaComUtil)
		MyBase.New(sLogFilename, bAutoSave)
		'
		' Required for Windows Form Designer support
		'
		InitializeComponent()
		m_line = New SortedList(Of XYZ, XYZ)

		m_dataBuffer = dataBuffer

		' Millimetres per foot; SetExportUnits replaces it with 12 for imperial.
		m_cfLenSections = 304.8

		' Metres per foot; for example, a level at 10 ft becomes 3.048. SetExportUnits
		' replaces it with 1 for imperial.
		m_cfLenLarge = 0.3048

		m_gsaObj = gsaObj
		m_sEnt = "MEMBER"
		m_bDone = False
		m_bDescMap = dataBuffer.m_bGsaSectionFromDescSharedParameter
		m_bNameMap = dataBuffer.m_bGsaSectionFromNameSharedParameter
		m_allElements = New ElementSet()
		m_selection = New ElementSet()
		m_listElementsInExplicit = New SortedList(Of FamilyInstance, Integer)
		m_listElements = New SortedList(Of Integer, String)
		m_mapLevels = New SortedList(Of String, Integer)
		m_SectionMap = New SortedList(Of Integer, SymbolSection)
		m_SymbolUidToSecNum = New SortedList(Of String, Integer)
		m_SymbolNameToSecNum = New SortedList(Of String, Integer)
		m_SymbolDescToSecNum = New SortedList(Of String, Integer)

		m_list2dSymbols = New SortedList(Of String, Symbol2dProp)
		m_listMaterials = New SortedList(Of Integer, String)
		m_ListSectionRef = New List(Of Integer)
		m_sSectionDim = ""
		m_sModified = ""
		m_sBadTransRls = ""
		m_sBadRotRls = ""
		m_sBadProjPlane = ""
		m_sLinesNoArea = ""
		m_nGrdNodes = 0
		' This opens the model SID; GsaExport appends the option blocks and closes it.
		m_sGlobalSid = "{RVT:"
		' This starts at 1 and grows with each collected element, so the progress maximum is
		' never 0.
		m_nRvtObjs = 1
		strParam = ""

	End Sub

	''' <summary>
	''' Export Revit model objects to a GSA File.
	''' At the time of writing the exported object are: Floor Plates, members and elements
	''' </summary>
	''' <remarks>
	''' Exportable objects: 
	''' * 1D Structural Framing(Beam and Brace) and Structural Column types
	''' * 2D Floor/ Structural foundations and Wall
	''' * Loads (Point, Line and Area Load)
	''' * Grid Planes and Grids
	''' * Sections and Materials
	''' Revit 1D element have a local coordinate system with section property in either Y or Z direction.
	''' GSA have only the Z axis as the minor axis. GSA framing element assume the section property is always
	''' orientated in Z direction (like columns) and a Beta angle to rotate the section. 
	''' </remarks>
	Private Sub GsaExport()

		Dim i As Integer, nHiSecRef As Integer '<--- Count increment
		Dim nHiSect As Integer, nHiMat As Integer '<--- Return from HighestMaterial & HighestSection
		Dim sOut As String, sFileName As String

		System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
		Me.ProgressBar_elem.Visible = True


		' Display/save log file
		If System.IO.File.Exists(m_sLogFilename) Then
			Me.logRichTextBox.LoadFile(m_sLogFilename)
			Me.AppendRtf("________________________________________________________________________\par\par")
		End If
		Me.AppendRtf("\b Started\b0  " & System.DateTime.Now.ToString() & "    - running " & Me.GetType().Assembly.GetName().Name & " " & Me.GetType().Assembly.GetName().Version.ToString() & "\par")

		' The model SID is built as nested braces: "{RVT:" from the constructor, then a
		' filename block, then one block each for layer, entities, sections, units and
		' sid_type, and finally the outer closing brace. For example:
		' "{RVT:{filename:model.gsa}{layer:design}{entities:all}{sections:referenced}{units:metric}{sid_type:uniqueid}}".
		m_sGlobalSid = m_sGlobalSid & "{filename:" & m_dataBuffer.m_sGsaFileName


		' This closes only the filename block. The outer "{RVT:" stays open until every option
		' block has been appended.
		m_sGlobalSid = m_sGlobalSid & "}"

		' Backslashes start control words in RTF, so the path is doubled for display only. The
		' original name is still used to open and save the file.
		sFileName = m_dataBuffer.m_sGsaFileName.Replace("\", "\\")

		If m_dataBuffer.m_bCreateSharedParameter = True Then
			RevitUtil.CreateSharedParameter(m_dataBuffer.m_revitObj, m_dataBuffer.m_bExportElem)
		End If

		If m_dataBuffer.m_bSyncExisting Then
			Me.AppendRtf("\b Sync with\b0  " & sFileName)
		Else
			Me.AppendRtf("\b Export to\b0  " & sFileName)
		End If

		If m_dataBuffer.m_bExportElem Then
			Me.AppendRtf(" - ANALYSIS LAYER\par")
			' The analysis layer writes elements ("EL") instead of members. Every HighestEnt,
			' EntExists and EntSid call reads m_sEnt, so it must be set before MapElements
			' runs.
			m_sEnt = "EL"
			m_sGlobalSid = m_sGlobalSid & "{layer:analysis}"
		Else
			Me.AppendRtf(" - DESIGN LAYER\par")
			m_sGlobalSid = m_sGlobalSid & "{layer:design}"
		End If

		sOut = ""
		If m_dataBuffer.m_bExportSel Then
			sOut = sOut & "Current selection"
			m_sGlobalSid = m_sGlobalSid & "{entities:selection}"
		Else
			sOut = sOut & "Whole model"
			m_sGlobalSid = m_sGlobalSid & "{entities:all}"
		End If
		sOut = sOut & " | "
		If m_dataBuffer.m_bExportAllSec Then
			sOut = sOut & "All sections and materials"
			m_sGlobalSid = m_sGlobalSid & "{sections:all}"
		Else
			sOut = sOut & "Referenced sections and materials"
			m_sGlobalSid = m_sGlobalSid & "{sections:referenced}"
		End If
		sOut = sOut & " | "
		If DisplayUnit.IMPERIAL = m_dataBuffer.m_revitObj.ActiveUIDocument.Document.DisplayUnitSystem Then
			sOut = sOut & "Imperial"
			m_sGlobalSid = m_sGlobalSid & "{units:imperial}"
		Else
			sOut = sOut & "Metric"
			m_sGlobalSid = m_sGlobalSid & "{units:metric}"
		End If

		m_sGlobalSid = m_sGlobalSid & "{sid_type:uniqueid}"

		Me.AppendRtf(sOut + "\par")

		' This closes the outer "{RVT:" brace. It must come after the last option block and
		' before SetModelSid.
		m_sGlobalSid = m_sGlobalSid & "}"

		' Sync opens the earlier file so existing objects can be matched by SID and updated in
		' place; otherwise a fresh model is started and every object is new.
		If m_dataBuffer.m_bSyncExisting Then
			m_gsaObj.GsaOpenFile(m_dataBuffer.m_sGsaFileName)
		Else
			m_gsaObj.GsaNewFile()
		End If

		m_gsaObj.SetModelSid(m_sGlobalSid)
		' This sets the length factors for the active display system. It must run before any
		' level, grid or coordinate is scaled.
		SetExportUnits()

		' Order matters here. SetSelection fills m_allElements and m_selection, MapElements
		' and MapProperties read them, and the element export below looks up the section
		' numbers that MapProperties reserves.
		SetSelection()
		MapElements()
		MapProperties()
		' Sections mapped by the description shared parameter are shown for review; OK writes the
		' edited numbers, names and descriptions into m_SectionMap.
		If m_bDescMap Then
			Dim mapForm As New ExportMappingForm(m_SectionMap, m_allElements, m_bDescMap)
			mapForm.ShowDialog()
			mapForm.Dispose()
		End If

		Me.AppendRtf(("\par"))
		Me.AppendRtf(("\b Grid Planes\b0 \par"))

		' m_sModified is reset for each object kind so each "modified" list holds only that
		' kind's numbers.
		m_sModified = ""
		' New objects are counted as the rise in the highest number, so objects updated in
		' place are not counted.
		i = m_gsaObj.HighestGridPlane()
		ExportGridPlanesToGsa()
		i = m_gsaObj.HighestGridPlane() - i
		Me.AppendRtf("Number of new Grid Planes = " + i.ToString + "\par")
		If m_dataBuffer.m_bSyncExisting Then
			Me.AppendRtf(("List of modified Grid Planes:"))
			If m_sModified <> "" Then
				Me.AppendRtf(("\par"))
				Me.AppendRtf((m_sModified & "\par"))
			Else
				Me.AppendRtf((" None\par"))
			End If
		End If

		Me.AppendRtf(("\par"))
		Me.AppendRtf(("\b Gridlines\b0 \par"))

		m_sModified = ""
		i = m_gsaObj.HighestGridLine()
		ExportGridLinesToGsa()
		i = m_gsaObj.HighestGridLine() - i
		Me.AppendRtf("Number of new Grid Lines = " + i.ToString + "\par")
		If m_dataBuffer.m_bSyncExisting Then
			Me.AppendRtf(("List of modified Grid Lines:"))
			If m_sModified <> "" Then
				Me.AppendRtf(("\par"))
				Me.AppendRtf((m_sModified & "\par"))
			Else
				Me.AppendRtf((" None\par"))
			End If
		End If

		Me.AppendRtf(("\par"))
		Me.AppendRtf(("\b Nodes\b0  and \b Elements\b0 \par"))

		m_sModified = ""
		m_sBadTransRls = ""
		m_sBadRotRls = ""
		m_sBadProjPlane = ""

		Dim nHiNode As Integer, nHiElem As Integer, nHiLine As Integer, nHiArea As Integer '<--- Count increment
		nHiNode = m_gsaObj.HighestNode()
		nHiElem = m_gsaObj.HighestEnt(m_sEnt)

		nHiLine = m_gsaObj.HighestLine()
		nHiArea = m_gsaObj.HighestArea()
		ExportElementsToGsa()

		nHiNode = m_gsaObj.HighestNode() - nHiNode
		nHiElem = m_gsaObj.HighestEnt(m_sEnt) - nHiElem
		nHiLine = m_gsaObj.HighestLine() - nHiLine
		nHiArea = m_gsaObj.HighestArea() - nHiArea


		Me.AppendRtf(("Number of new Nodes = " + nHiNode.ToString + " (" + m_nGrdNodes.ToString + " Grid Nodes) \par"))
		Me.AppendRtf(("Number of new Elements = " + nHiElem.ToString + "\par"))


		If m_dataBuffer.m_bSyncExisting Then
			Me.AppendRtf(("List of modified members/elements:"))
			If m_sModified <> "" Then
				Me.AppendRtf(("\par"))
				Me.AppendRtf((m_sModified & "\par"))
			Else
				Me.AppendRtf((" None\par"))
			End If
		End If

		If m_sBadProjPlane <> "" Then
			Me.AppendRtf(("List of members/elements for which the \cf2 Analytical Projection Plane was not handled\cf0 :\par"))
			Me.AppendRtf((m_sBadProjPlane & "\par"))
		End If

		Me.AppendRtf(("\par"))
		Me.AppendRtf(("\b Geometric Entities:\b0 \par"))
		Me.AppendRtf(("Number of Lines generated = " + nHiLine.ToString() + "\par"))
		Me.AppendRtf(("Number of Areas generated = " + nHiArea.ToString() + "\par"))

		Me.AppendRtf(("\par"))
		Me.AppendRtf(("\b Sections\b0\par"))

		m_sModified = ""
		nHiSect = m_gsaObj.HighestSection()
		' This runs after the elements were exported. The elements already carry the section
		' numbers reserved in MapProperties, and the section records are written or updated
		' under those same numbers here.
		ExportSectionsToGsa()

		' This must follow ExportSectionsToGsa, which stores the final description and name in
		' each SymbolSection; those values are then copied into the Revit shared parameter.
		AssignValueToRevitSharedParameter()
		nHiSecRef = m_gsaObj.HighestSection() - nHiSect
		' List the number of sections created
		Me.AppendRtf(("Number of new Sections = " + nHiSecRef.ToString + "\par"))

		If m_dataBuffer.m_bSyncExisting Then
			Me.AppendRtf(("List of modified Sections:"))
			If m_sModified <> "" Then
				Me.AppendRtf(("\par"))
				Me.AppendRtf((m_sModified & "\par"))
			Else
				Me.AppendRtf((" None\par"))
			End If
		End If

		Me.AppendRtf(("\par"))
		Me.AppendRtf(("\b 2D Element properties\b0\par"))
		nHiSecRef = m_gsaObj.HighestProp2d()
		Export2dPropsToGsa()
		nHiSecRef = m_gsaObj.HighestProp2d() - nHiSecRef
		' List the number of sections created
		Me.AppendRtf(("Number of new Properties = " + nHiSecRef.ToString + "\par"))

		Dim dispUnit As DisplayUnit = m_dataBuffer.m_revitObj.ActiveUIDocument.Document.DisplayUnitSystem

		Me.AppendRtf(("\par"))
		Me.AppendRtf(("\b Materials\b0\par"))
		m_sModified = ""
		nHiMat = m_gsaObj.HighestMaterial()
		' Materials come last because the sections already refer to the material numbers
		' reserved in MapProperties.
		ExportMaterialsToGsa()
		nHiMat = m_gsaObj.HighestMaterial() - nHiMat
		' List the number of materials/db added
		Me.AppendRtf(("Number of new Materials = " + nHiMat.ToString + "\par"))

		If m_dataBuffer.m_bSyncExisting Then
			Me.AppendRtf(("List of modified Materials:"))
			If m_sModified <> "" Then
				Me.AppendRtf(("\par"))
				Me.AppendRtf((m_sModified & "\par"))
			Else
				Me.AppendRtf((" None\par"))
			End If
		End If
		' The model units are reapplied before saving, after the material export switched to
		' its temporary unit set.
		SetExportUnits()
		m_gsaObj.LogFeatureUsage("REVIT_EXP")
		m_gsaObj.GsaSaveFile(m_dataBuffer.m_sGsaFileName)

		m_gsaObj.GsaCloseFile()

		Me.AppendRtf(("\par Support       mailto:support@vendor.example"))
		Me.AppendRtf(("\par"))
		Me.AppendRtf(("\b Completed\b0  " + System.DateTime.Now.ToString() + "\par"))

		Me.ProgressBar_elem.Visible = False

		If m_dataBuffer.m_bOpenGsa Then
			' UseShellExecute opens the saved file with the application associated with its
			' extension, and ErrorDialog shows the shell's error if there is none.
			Dim psi As New System.Diagnostics.ProcessStartInfo(m_dataBuffer.m_sGsaFileName)
			psi.WindowStyle = ProcessWindowStyle.Normal
			psi.UseShellExecute = True
			psi.ErrorDialog = True
			System.Diagnostics.Process.Start(psi)
		End If

		System.Windows.Forms.Cursor.Current = Cursors.Default

	End Sub

	''' <summary>
	''' Map Revit Measurement to GSA Length Section unit
	''' </summary>
	''' <remarks></remarks>
	Private Sub SetExportUnits()
		' Imperial keeps large lengths in Revit's internal feet (factor 1) and sections in
		' inches (12 per foot). Metric keeps the constructor's 0.3048 m and 304.8 mm per foot,
		' because this branch does not change them.
		If DisplayUnit.IMPERIAL = m_dataBuffer.m_revitObj.ActiveUIDocument.Document.DisplayUnitSystem Then
			m_units = GsaComUtil.Units.UI_Inches
			m_cfLenSections = 12

			m_cfLenLarge = 1

			m_sSectionDim = "(in)"
			m_gsaObj.SetGsaModelUnits(GsaComUtil.Units.UI_Inches)
		Else
			m_units = GsaComUtil.Units.UI_Millimetres
			m_sSectionDim = "(mm)"
			m_gsaObj.SetGsaModelUnits(GsaComUtil.Units.UI_Millimetres)
		End If
	End Sub

	Private Sub SetSelection()
		Dim elementFilter1, elementFilter2, elementFilter3 As ElementFilter
		Dim logicFilter As LogicalOrFilter
		Dim ColOfElements As FilteredElementCollector
		Dim ele As AreaLoad
		Dim eleLine As LineLoad

		'Exportable element can be either 1D or 2D element or Load on a Structural Element
		elementFilter1 = New ElementClassFilter(GetType(HostObject))
		elementFilter2 = New ElementClassFilter(GetType(FamilyInstance))
		elementFilter3 = New ElementClassFilter(GetType(LoadBase))

		Dim selectionFilter As IList(Of ElementFilter) = New List(Of ElementFilter)()
		selectionFilter.Add(elementFilter1)
		selectionFilter.Add(elementFilter2)
		selectionFilter.Add(elementFilter3)

		' A LogicalOrFilter represents the union of the results from the filters 
		logicFilter = New LogicalOrFilter(selectionFilter)

		' Gather all the exportable element or selected (if any) element in the document
		ColOfElements = New FilteredElementCollector(m_dataBuffer.m_revitObj.ActiveUIDocument.Document)
		ColOfElements.WherePasses(logicFilter)

		Dim iter As IEnumerator
		iter = ColOfElements.GetElementIterator

		' The collector is walked twice: first to size the progress bar, then to collect.
		iter.Reset()
		While iter.MoveNext
			m_nRvtObjs += 1
		End While
		ProgressBar_elem.Maximum = m_nRvtObjs

		iter.Reset()
		While iter.MoveNext
			ProgressBar_elem.PerformStep()
			If TypeOf (iter.Current) Is AreaLoad Then
				ele = CType(iter.Current, AreaLoad)
				m_allElements.Insert(ele)
			End If

			If TypeOf (iter.Current) Is LineLoad Then
				eleLine = CType(iter.Current, LineLoad)
				m_allElements.Insert(eleLine)
			End If

			If TypeOf (iter.Current) Is FamilyInstance Then
				Dim fi2 As FamilyInstance = CType(iter.Current, FamilyInstance)
				' Only framing, braces and columns are kept, and each positive section
				' reference is listed once.
				If StructuralType.Beam = fi2.StructuralType Or StructuralType.Column = fi2.StructuralType Or StructuralType.Brace = fi2.StructuralType Then
					' Collect all the Beam and Column Revit element in the document 
					m_allElements.Insert(fi2)

					'Collect all the Structure Section in the document
					Dim ID As Integer = RevitUtil.FindGSASectionRefrence(fi2)
					Dim bIsListSecRef As Boolean = m_ListSectionRef.Contains(ID)

					If bIsListSecRef.Equals(False) Then
						If (ID > 0) Then
							' The list used to export all the Structure Section used in the document
							m_ListSectionRef.Add(ID)
						End If
					End If
				End If
			ElseIf TypeOf (iter.Current) Is Floor Then
				Dim fi3 As Floor = CType(iter.Current, Floor)
				If fi3.Category Is Nothing Then
					Continue While
				ElseIf fi3.Parameter(BuiltInParameter.FLOOR_PARAM_IS_STRUCTURAL).AsInteger() = 1 Then
					m_allElements.Insert(fi3)
				End If
			ElseIf TypeOf (iter.Current) Is Wall Then
				Dim fi4 As Wall = CType(iter.Current, Wall)
				If fi4.Category Is Nothing Then
					Continue While
				ElseIf fi4.GetAnalyticalModel Is Nothing Then
					Continue While
				ElseIf 0 <> fi4.StructuralUsage Then
					If WallKind.Stacked = fi4.WallType.Kind Then
						Continue While
					Else
						m_allElements.Insert(fi4)
					End If
				End If
			End If
		End While
		ProgressBar_elem.Value = 0

		' Gathering the element or if it is the selection.
		Dim curSelect As New ElementSet()
		For Each eleid As ElementId In m_dataBuffer.m_revitObj.ActiveUIDocument.Selection.GetElementIds()
			curSelect.Insert(m_dataBuffer.m_revitObj.ActiveUIDocument.Document.GetElement(eleid))
		Next

		' Gather all the selected element.
		If m_dataBuffer.m_bExportSel And (Not curSelect.IsEmpty) Then
			m_selection = curSelect
		Else
			m_selection = m_allElements
		End If

	End Sub

	Private Sub MapElements()
		' Only a synced file has entities to match. For a new file the map stays empty and
		' ElementNum returns 0.
		If m_dataBuffer.m_bSyncExisting = False Then Return

		Dim nHiEnt As Integer, i As Integer
		Dim sUID As String

		' Create a list of existing GSA Element IDs
		nHiEnt = m_gsaObj.HighestEnt(m_sEnt)
		ProgressBar_elem.Maximum = nHiEnt
		' Entity numbers can have gaps, so each number up to the highest is tested.
		For i = 1 To nHiEnt
			ProgressBar_elem.PerformStep()
			If m_gsaObj.EntExists(m_sEnt, i) Then
				sUID = m_gsaObj.EntSid(m_sEnt, i)
				If (m_listElements.ContainsKey(i).Equals(False)) Then
					m_listElements.Add(i, sUID)
				End If
			End If
		Next
		ProgressBar_elem.Value = 0
	End Sub

	''' <summary>
	''' Find the GSA Object ID given the Element Unique ID
	''' </summary>
	''' <param name="uid"></param>
	''' <returns>GSA Object ID</returns>
	''' <remarks></remarks>
	Private Function ElementNum(uid As String) As Integer
		Dim key As Integer

		' IndexOfValue scans in key order, so if two entities share a SID, the lowest number
		' is returned.
		key = m_listElements.IndexOfValue(uid)
		If key >= 0 Then
			Return m_listElements.Keys.Item(key)
		End If

		' 0 means there is no existing entity, and Export1dElement then creates a new one.
		Return 0
	End Function

	''' <summary>
	''' Mapping of existing GSA Object for the property to be export
	''' </summary>
	''' <remarks></remarks>
	Private Sub MapProperties()
		Dim nFirstSecRef As Integer, nFirstMat As Integer, sText As String, sKeyUsage As String '<--- Counter variables
		Dim iElements As ElementSet '<-- collection of element either selection or all Revit model element.
		m_SectionMap.Clear()

		' Build index of UIDs for sections, loads and materials
		nFirstSecRef = m_gsaObj.HighestSection()
		nFirstMat = m_gsaObj.HighestMaterial()

		sText = ""
		sKeyUsage = ""

		If m_dataBuffer.m_bSyncExisting Then

			Dim sName As String = "", sID As String = "", sDesc As String = "", sMatId As String = ""
			Dim i As Integer, nMat As Integer, nSect As Integer
			Dim usage As GsaComUtil.SectionUsage = Nothing, sMat As String = ""
			Dim SymSec As SymbolSection


			' Create a list of existing GSA Section IDs
			nSect = nFirstSecRef
			nMat = nFirstMat
			Dim sDummy As String = ""
			For i = 1 To nSect

				' Section
				If m_gsaObj.SectionExists(i) Then

					m_gsaObj.Section(i, sName, sID, usage, nMat, sDesc, sDummy)

					' Sections without a SID or description cannot be matched to a Revit type
					' and are left untouched.
					If String.IsNullOrEmpty(sID) Then
						Continue For
					End If

					If (String.IsNullOrEmpty(sDesc)) Then
						Continue For
					End If

					sKeyUsage = RevitUtil.KeyForMap(usage)

					SymSec = New SymbolSection()

					SymSec.GsaSecNum = i
					SymSec.GsaDesc = sDesc
					SymSec.Usage = usage
					SymSec.GsaSecName = sName
					' These key rules must match MapKeyValue. The SID is the default key,
					' usage plus description is used when mapping by description, and usage
					' plus name when mapping by name. The name key is applied last, so it wins
					' when both options are on.
					SymSec.uid = RevitUtil.FormatMapKey(sID)

					If (m_bDescMap) Then
						SymSec.uid = RevitUtil.FormatMapKey(sKeyUsage + sDesc)
					End If

					If m_bNameMap Then
						SymSec.uid = RevitUtil.FormatMapKey(sKeyUsage + sName)
					End If

					' Item() overwrites, so if two existing sections give the same key, the
					' higher section number wins.
					m_SymbolUidToSecNum.Item(SymSec.uid) = i

					If m_gsaObj.MaterialExists(nMat) Then
						sMat = m_gsaObj.MaterialSid(nMat)
						If (Not String.IsNullOrEmpty(sMat)) Then
							SymSec.RvtMatID = sMat
						End If
					End If

					m_SectionMap.Item(i) = SymSec
				End If
			Next

			' Materials with an empty SID are not mapped and cannot be reused for a Revit
			' material.
			For nMat = 1 To nFirstMat
				If m_gsaObj.MaterialExists(nMat) Then
					sMatId = m_gsaObj.MaterialSid(nMat)
					If (Not String.IsNullOrEmpty(sMatId)) Then
						m_listMaterials.Add(nMat, sMatId)
					End If
				End If
			Next
		End If

		Dim i2d As Integer
		' Counter variables
		' Ensure that the starting point of adding new section
		nFirstSecRef = m_gsaObj.HighestSection() + 1
		nFirstMat = m_gsaObj.HighestMaterial() + 1
		i2d = m_gsaObj.HighestProp2d() + 1


		sText = ""
		' With all sections, every collected type gets a number even if it is not selected;
		' otherwise only the types in the selection do.
		If m_dataBuffer.m_bExportAllSec Then
			iElements = m_allElements
		Else
			iElements = m_selection
		End If

		ProgressBar_elem.Maximum = iElements.Size

		For Each el As Element In iElements
			ProgressBar_elem.PerformStep()

			If TypeOf el Is FamilyInstance Then
				Dim fi1 As FamilyInstance = TryCast(el, FamilyInstance)
				If (RevitUtil.IsFraming(fi1) OrElse RevitUtil.IsColumn(fi1)) Then
					Dim tUid = fi1.Symbol.UniqueId

					Dim newSec As New SymbolSection()
					newSec.GsaSecName = RevitUtil.FindGSASectionName(fi1)
					newSec.GsaDesc = RevitUtil.FindGSASectionDesc(fi1)
					newSec.GsaSecNum = nFirstSecRef

					newSec.uid = RevitUtil.FormatMapKey(tUid)
					' RevitSymboluid always keeps the type UniqueId. ExportSectionsToGsa uses
					' it to find the FamilySymbol even when the map key is a description or
					' name.
					newSec.RevitSymboluid = RevitUtil.FormatMapKey(tUid)

					sKeyUsage = RevitUtil.KeyForMap(fi1)
					' The description or name replaces the type UniqueId as the key only when
					' the shared parameter is non-empty. The element export builds its key the
					' same way through MapKeyValue.
					If m_bDescMap AndAlso (Not String.IsNullOrEmpty(newSec.GsaDesc)) Then
						newSec.uid = RevitUtil.FormatMapKey(sKeyUsage + newSec.GsaDesc)
						tUid = newSec.uid
					End If

					If (m_bNameMap AndAlso (Not String.IsNullOrEmpty(newSec.GsaSecName))) Then
						newSec.uid = RevitUtil.FormatMapKey(sKeyUsage + newSec.GsaSecName)
						tUid = newSec.uid
					End If

					Dim revitCat = fi1.Symbol.Category
					If (RevitUtil.AreCategorySame(BuiltInCategory.OST_StructuralFraming, m_dataBuffer.m_revitObj, revitCat)) Then
						newSec.Usage = GsaComUtil.SectionUsage.Framing
					ElseIf (RevitUtil.AreCategorySame(BuiltInCategory.OST_StructuralColumns, m_dataBuffer.m_revitObj, revitCat)) Then
						newSec.Usage = GsaComUtil.SectionUsage.Columns
					End If

					' If this throws, the section keeps no material id, so no material is
					' queued and MaterialNum returns 0 for it.
					Try
						newSec.RvtMatID = RevitUtil.MaterialId(fi1, m_dataBuffer.m_revitObj)
					Catch ex As Exception
					End Try


					' A key already known, from the file or from an earlier instance of the
					' same type, keeps its section number. A description or name missing on
					' the Revit side is taken from the file record.
					If (m_SymbolUidToSecNum.ContainsKey(tUid)) Then
						Dim nkey As Integer = -1
						m_SymbolUidToSecNum.TryGetValue(tUid, nkey)

						If (nkey <> -1) Then
							Dim oldSec As SymbolSection = Nothing
							m_SectionMap.TryGetValue(nkey, oldSec)
							If (oldSec IsNot Nothing) Then
								If newSec.GsaDesc Is Nothing Then
									newSec.GsaDesc = oldSec.GsaDesc
								End If

								If newSec.GsaSecName Is Nothing Then
									newSec.GsaSecName = oldSec.GsaSecName
								End If
							End If
							' The record is replaced rather than merged, so RevitSymboluid,
							' usage and material now come from the Revit type.
							m_SectionMap.Remove(nkey)
							newSec.GsaSecNum = nkey
							m_SectionMap.Item(nkey) = newSec
						End If
					Else
						' This is the first time this key is seen: it takes the next free
						' section number and queues its material only once.
						m_SymbolUidToSecNum.Item(tUid) = nFirstSecRef
						m_SectionMap.Item(nFirstSecRef) = newSec

						If (Not String.IsNullOrEmpty(newSec.RvtMatID)) AndAlso (Not m_listMaterials.ContainsValue(newSec.RvtMatID)) Then

							' Numbers for new materials also start above the file's highest.
							m_listMaterials.Add(nFirstMat, newSec.RvtMatID)
							nFirstMat += 1
						End If
						nFirstSecRef += 1
					End If
				End If
			ElseIf TypeOf el Is Floor Then
				Dim fi3 As Floor = TryCast(el, Floor)
				Dim fl As FloorType = fi3.FloorType
				Dim sID As String = fl.UniqueId
				' There is one 2D property per floor or wall type, keyed by the type UniqueId.
				' ExportFloor_WallToGsa looks up the property for its areas by the same key.
				If m_list2dSymbols.ContainsKey(sID) Then
					Continue For
				Else
					Dim symProp As New Symbol2dProp()
					If symProp.GsaPropNum = 0 Then
						symProp.GsaPropNum = i2d
						i2d += 1
					End If
					symProp.symbol = fl
					m_list2dSymbols.Item(sID) = symProp
				End If
			ElseIf TypeOf el Is Wall Then
				Dim fi4 As Wall = TryCast(el, Wall)
				Dim wType As WallType = fi4.WallType
				Dim sID As String = wType.UniqueId
				If m_list2dSymbols.ContainsKey(sID) Then
					Continue For
				Else
					Dim symProp As New Symbol2dProp()
					If symProp.GsaPropNum = 0 Then
						symProp.GsaPropNum = i2d
						i2d += 1
					End If
					symProp.symbol = wType
					m_list2dSymbols.Item(sID) = symProp
				End If
			End If
		Next
		ProgressBar_elem.Value = 0
	End Sub

	''' <summary>
	''' Find the GSA Object Section Property ID given the Element Unique ID
	''' </summary>
	''' <param name="symsec"></param>
	''' <returns>GSA Object ID</returns>
	''' <remarks></remarks>
	Private Function SectionNum(symsec As SymbolSection) As Integer
		Return symsec.GsaSecNum
	End Function

	''' <summary>
	''' Find the GSA Object Material ID given the Element Unique ID
	''' </summary>
	''' <param name="uid"></param>
	''' <returns>GSA Object ID</returns>
	''' <remarks></remarks>
	Private Function MaterialNum(uid As String) As Integer
		Dim key As Integer
		MaterialNum = 0

		' This returns 0 when the id is empty or unknown.
		key = m_listMaterials.IndexOfValue(uid)
		If key >= 0 Then
			MaterialNum = m_listMaterials.Keys.Item(key)
		End If
	End Function

	''' <summary>
	''' Revit level used as Gsa grid plane
	''' </summary>
	Private Sub ExportGridPlanesToGsa()
		Dim ColOfLevels As FilteredElementCollector
		Dim ienum As IEnumerator
		' Create a list of existing GSA Grid Plane Axis with their corresponding Sids.
		Dim listGridPlanes As New SortedList(Of Integer, String)
		Dim bValid As Boolean
		Dim i As Integer, iGPA As Integer
		Dim pSid As String, hSid As String
		Dim bExport As Boolean
		Dim fGrdPlanValue, fGrdPlanElev, fGrdPlanTol As Double
		Dim nGrdPlanType, iGrid, nGrdPlanAxis, key As Integer
		Dim lvl As Level
		Dim sMsg, f_sSid, sGrdPlanElev, sGrdPlanName, sCalcMethod, sUID As String
		Dim fGsaElev As Double
		Dim nGsaType As Integer

		If m_dataBuffer.m_bSyncExisting Then
			pSid = ""
			' Create a list of existing GSA Grid Planes
			iGPA = m_gsaObj.HighestGridPlane()
			For i = 1 To iGPA
				' Only planes with a SID can be matched to a level.
				If m_gsaObj.GridPlaneExists(i) Then
					hSid = m_gsaObj.GridPlaneSid(i)
					If (Not String.IsNullOrEmpty(hSid)) Then
						listGridPlanes.Add(i, hSid)
					End If
				End If
			Next
		End If

		ProgressBar_elem.Maximum = m_nRvtObjs

		ColOfLevels = New FilteredElementCollector(m_dataBuffer.m_revitObj.ActiveUIDocument.Document)
		ColOfLevels.OfClass(GetType(Level))

		' first object in collector
		ienum = ColOfLevels.GetEnumerator

		bValid = ienum.MoveNext
		Do Until bValid = False
			ProgressBar_elem.PerformStep()
			If TypeOf (ienum.Current) Is Level Then
				lvl = CType(ienum.Current, Level)
				sUID = lvl.UniqueId
				iGrid = 0 ' Set the Grid Plane Axis to zero (default).

				sGrdPlanName = "Revit Level '" & lvl.Name & "'"
				f_sSid = "{RVT:" + sUID + "}"
				nGrdPlanType = 0

				' The elevation is scaled to output length; for example, 10 ft gives 3.048 in
				' metric and 10 in imperial.
				fGrdPlanElev = lvl.Elevation * m_cfLenLarge

				sGrdPlanElev = "All"
				sCalcMethod = "MULTI"
				fGrdPlanValue = 0.0
				nGrdPlanAxis = 0
				' The 0.05 tolerance is scaled the same way; for example, 0.01524 in metric.
				fGrdPlanTol = 0.05 * m_cfLenLarge
				bExport = True
				sMsg = "translated to"

				' Determine whether GSA grid plane for level already exists
				key = listGridPlanes.IndexOfValue(sUID)
				If key >= 0 Then
					iGrid = listGridPlanes.Keys.Item(key)

					m_gsaObj.GridPlane(iGrid, sGrdPlanName, nGsaType, fGsaElev, sGrdPlanElev, sCalcMethod, fGrdPlanValue, nGrdPlanAxis, fGrdPlanTol)

					' Only type and elevation (to 0.0001) are compared, so renaming a level
					' alone does not cause an update.
					If nGrdPlanType <> nGsaType _
						Or Not Utils.IsApproxEqual(fGrdPlanElev, fGsaElev, 0.0001) Then
						sMsg = "updated"
						m_sModified = m_sModified & iGrid.ToString & " "
					Else
						bExport = False
					End If
				End If

				If bExport Then
					' iGrid 0 asks for a new plane; an existing number updates that plane.
					iGrid = m_gsaObj.SetGridPlane(f_sSid, iGrid, sGrdPlanName, nGrdPlanType, fGrdPlanElev, sGrdPlanElev, sCalcMethod, fGrdPlanValue, nGrdPlanAxis, fGrdPlanTol)
					Me.AppendRtf("Level '" & lvl.Name & "' - " & sMsg & " GSA grid plane " & iGrid.ToString() & "\par")

					RevitUtil.SetParameter(lvl, RevitUtil.GSAParameter.GSA_Grid_Plane, iGrid)
				End If

				' Assign Revit level/ grid plane the Unique ID of the element that was just translated
				m_mapLevels.Item(sUID) = iGrid
			End If

			bValid = ienum.MoveNext
		Loop

		ProgressBar_elem.Value = 0
	End Sub

	''' <summary>
	''' Revit Grid Line is exported to GSA Grid Line
	''' </summary>
	Private Sub ExportGridLinesToGsa()
		Dim ColOfGrids As FilteredElementCollector
		Dim ienum As IEnumerator
		Dim srt As New SortedList(Of Integer, String)
		Dim bValid As Boolean
		Dim iLine As Integer, iGrdLineAxis As Integer
		Dim pSid As String, hSid As String
		Dim bIsArc, bExport As Boolean
		Dim ele_curve As Curve
		Dim gridElem As Grid
		Dim key As Integer
		Dim f_radius As Double
		Dim sMsg, sGrdLineName As String
		Dim gridOrigin, gridPosition As UV
		Dim gridStartAngle, gridEndAngle As Double
		Dim sGrdLineUID As String
		Dim ele_line As Line
		Dim ele_arc As Arc
		Dim f_startingAngle, f_endAngle As Double
		Dim bGsaArc As Boolean
		Dim dGsaU, dGsaV, dGsaRadius As Double
		Dim sGsaName, sGsaUID As String
		Dim dGsaStartAngle, dGsaEndAngle As Double
		Dim bOk As Boolean

		If m_dataBuffer.m_bSyncExisting Then
			pSid = ""
			' Create a list of existing GSA Grid Lines
			iGrdLineAxis = m_gsaObj.HighestGridLine()
			For iLine = 1 To iGrdLineAxis
				If m_gsaObj.GridLineExists(iLine) Then
					hSid = m_gsaObj.GridLineSid(iLine)
					If (Not String.IsNullOrEmpty(hSid)) Then
						srt.Add(iLine, hSid)
					End If
				End If
			Next
		End If
		ColOfGrids = New FilteredElementCollector(m_dataBuffer.m_revitObj.ActiveUIDocument.Document)
		ColOfGrids.OfClass(GetType(Grid))

		' first object in collector
		ienum = ColOfGrids.GetEnumerator

		bValid = ienum.MoveNext
		Do Until bValid = False
			If TypeOf (ienum.Current) Is Grid Then

				gridElem = CType(ienum.Current, Grid)

				sGrdLineName = gridElem.Name
				sGrdLineUID = gridElem.UniqueId

				ele_curve = gridElem.Curve
				f_radius = 0.0
				gridStartAngle = 0.0
				gridEndAngle = 0.0
				bIsArc = False


				If TypeOf (ele_curve) Is Line Then

					ele_line = CType(ele_curve, Line)

					f_radius = RevitUtil.VectorRTheta(ele_line.GetEndPoint(0), ele_line.GetEndPoint(1), gridStartAngle)

					gridPosition = New UV(ele_line.GetEndPoint(0).X, ele_line.GetEndPoint(0).Y)

				Else
					bIsArc = True
					ele_arc = CType(ele_curve, Arc)

					f_startingAngle = RevitUtil.VectorRTheta(ele_arc.Center, ele_arc.GetEndPoint(0), gridStartAngle)
					f_endAngle = RevitUtil.VectorRTheta(ele_arc.Center, ele_arc.GetEndPoint(1), gridEndAngle)
					' theta2 runs on from theta1 the way the arc turns (anticlockwise about an upward
					' normal), so that the mean of the two angles lies on the arc.
					If ele_arc.Normal.Z > 0 AndAlso gridEndAngle < gridStartAngle Then gridEndAngle += 2 * Math.PI
					If ele_arc.Normal.Z < 0 AndAlso gridEndAngle > gridStartAngle Then gridEndAngle -= 2 * Math.PI

					f_radius = ele_arc.Radius

					gridPosition = New UV(ele_arc.Center.X, ele_arc.Center.Y)

				End If

				' This is the default number for a new grid line; it is replaced by the
				' existing number when the grid UniqueId is found.
				iLine = m_gsaObj.HighestGridLine() + 1
				' The radius or length, the origin and the angles (in degrees) are rounded to
				' RoundPrecision decimals before comparing.
				f_radius = Math.Round(f_radius * m_cfLenLarge, RoundPrecision)
				gridOrigin = New UV(Math.Round(gridPosition.U * m_cfLenLarge, RoundPrecision), Math.Round(gridPosition.V * m_cfLenLarge, RoundPrecision))
				gridStartAngle = Math.Round(gridStartAngle * 180.0 / Math.PI, RoundPrecision)
				gridEndAngle = Math.Round(gridEndAngle * 180.0 / Math.PI, RoundPrecision)

				' Unique Id of this element will be used as the GSA grid axis SID
				' Determine whether GSA grid axis already exists for this element
				bExport = True
				sMsg = "translated to"

				key = srt.IndexOfValue(sGrdLineUID)
				If key >= 0 Then
					iLine = srt.Keys.Item(key)

					sGsaName = ""
					sGsaUID = ""
					m_gsaObj.GridLine(iLine, sGsaName, bGsaArc, sGsaUID, dGsaU, dGsaV, dGsaRadius, dGsaStartAngle, dGsaEndAngle)

					' Any change in name, type, origin, radius or angles rewrites the line.
					If sGrdLineName <> sGsaName _
						Or bIsArc <> bGsaArc _
						Or Not Utils.IsApproxEqual(gridOrigin.U, dGsaU, 0.001) _
						Or Not Utils.IsApproxEqual(gridOrigin.V, dGsaV, 0.001) _
						Or Not Utils.IsApproxEqual(f_radius, dGsaRadius, 0.001) _
						Or Not Utils.IsApproxEqual(gridStartAngle, dGsaStartAngle, CoincidenceTol) _
						Or Not Utils.IsApproxEqual(gridEndAngle, dGsaEndAngle, CoincidenceTol) Then
						sMsg = "updated"
						m_sModified = m_sModified & iLine.ToString & " "
					Else
						bExport = False
					End If
				End If

				If bExport Then
					' The grid UniqueId is written as the SID that the lookup above matches on
					' the next sync.
					bOk = m_gsaObj.SetGridLine(iLine, sGrdLineName, bIsArc, sGrdLineUID, gridOrigin.U, gridOrigin.V, f_radius, gridStartAngle, gridEndAngle)
					Me.AppendRtf("GridLine '" + gridElem.Name + "' - " + sMsg + " GSA grid line " & sGrdLineName & "\par")
					RevitUtil.SetParameter(gridElem, RevitUtil.GSAParameter.GSA_Grid_Line, iLine)
				End If

			End If

			bValid = ienum.MoveNext
		Loop
	End Sub

	Private Sub ExportExplicitElementToGsa(listElementsInExplicit As SortedList(Of FamilyInstance, Integer))
		Dim entType As String = m_sEnt
		Select Case (entType)
			Case "MEMBER"
				m_sEnt = "EL"
			Case Else
		End Select
		Try
			Dim preList1 As SortedList(Of Integer, List(Of FamilyInstance)) = New SortedList(Of Integer, List(Of FamilyInstance))()
			If listElementsInExplicit.Count > 0 Then
				For Each node In listElementsInExplicit
					Dim sameElements As List(Of FamilyInstance) = New List(Of FamilyInstance)()
					For Each node1 In listElementsInExplicit
						If node1.Value = node.Value Then
							sameElements.Add(node1.Key)
						End If
					Next
					preList1.Add(node.Value, sameElements)
				Next
			End If
			If preList1.Count > 0 Then
				For Each node In preList1
					For Each fi As FamilyInstance In node.Value
						If StructuralType.Beam = fi.StructuralType OrElse StructuralType.Brace = fi.StructuralType Then
							ExportBeamToGsa(fi)
						Else
							ExportColumnToGsa(fi)
						End If
					Next
				Next
			End If
		Catch ex As Exception

		End Try
		m_sEnt = entType
	End Sub

	''' <summary>
	''' special case of export. An element is created as place holder for an explicit member
	''' </summary>
	''' <param name="i">index of the element</param>
	''' <returns>True when found an Element,False otherwise</returns>
	''' <remarks></remarks>
	Private Function ElementExist(i As Integer) As Boolean
		Dim entType As String = m_sEnt

		'to be all consistent we need to change name
		'member is the equivalent of element1D member
		'Elem is the equivalent of element2D member
		Select Case entType
			Case "MEMBER"
				m_sEnt = "EL"
			Case Else
				Exit Select
		End Select
		If (m_gsaObj.EntExists(m_sEnt, i)) Then
			m_sEnt = entType
			Return True
		Else
			m_sEnt = entType
			Return False
		End If
	End Function

	''' <summary>
	''' Export all Revit model object to GSA file
	''' </summary>
	''' <remarks></remarks>
	Private Sub ExportElementsToGsa()

		''Clean analysis layer
		m_gsaObj.DeleteResults("AREA", 1, m_gsaObj.HighestArea())

		Dim bSingle As Boolean = m_selection.Size = 1
		Dim allvalid As Boolean = True

		ProgressBar_elem.Maximum = m_selection.Size
		For Each el As Element In m_selection
			ProgressBar_elem.PerformStep()
			If TypeOf el Is FamilyInstance Then
				Dim fc As FamilyInstance = TryCast(el, FamilyInstance)
				If fc IsNot Nothing Then
					Dim entex As String = ""
					If RevitUtil.IsFraming(fc) OrElse RevitUtil.IsColumn(fc) Then

						Dim bsync As Boolean, bIsExplicit As Boolean

						bsync = m_dataBuffer.m_bSyncExisting
						bIsExplicit = RevitUtil.IsExplicit(fc, entex)

						If True = bIsExplicit Then
							If bsync Then
								Dim i As Integer = -1
								' TryParse yields 0 when entex is not a number, so the
								' explicit check then runs on 0.
								Integer.TryParse(entex, i)

								If (-1 < i) Then
									' In sync, an instance already linked to an explicit
									' entity in the file is skipped so that entity is not
									' overwritten.
									If (m_gsaObj.IsExplicit(i)) Then
										Continue For
									End If
								End If
							End If
						End If

					End If

					If RevitUtil.IsFraming(fc) Then
						ExportBeamToGsa(fc)
					ElseIf RevitUtil.IsColumn(fc) Then
						ExportColumnToGsa(fc)
					End If
				End If
			ElseIf TypeOf el Is Floor OrElse TypeOf el Is Wall Then
				ExportFloor_WallToGsa(TryCast(el, HostObject))
			ElseIf TypeOf el Is AreaLoad OrElse TypeOf el Is LineLoad Then
				Export_Load(el)
			Else
				' A lone non-structural selection is reported at once; with several, one
				' summary line follows the loop.
				If bSingle Then
					Me.AppendRtf("\cf6 Single selection is not a Structural Column/Structural Framing/Wall/Floor. \cf0 \par")
				Else
					allvalid = False
				End If
			End If

		Next

		If Not allvalid Then Me.AppendRtf("\cf6 Some elements of selection are not Structural Column/Structural Framing/Wall/Floor. \cf0 \par")

	End Sub

	''' <summary>
	''' Export Structure Framing and Brace with ID,Section Property and Orientation angle
	''' </summary>
	''' <param name="familyComponent">Revit Framing Element</param>
	''' <remarks></remarks>
	Private Sub ExportBeamToGsa(ByRef familyComponent As FamilyInstance)
		Dim IEnumListFamComp As IList(Of IList(Of XYZ))
		Dim ICollCurvedListFamComp As IList(Of IList(Of XYZ))
		Dim IEnumListFamComp_Arc As IList(Of IList(Of XYZ))

		Dim bNoLocationPoint As Boolean
		Dim bIsCurvedElement, bTranRel As Boolean, bProjectPlanHandle As Boolean
		Dim orientationAngle As Double
		Dim point_1(2), point_2(2) As Double
		Dim xyzStartPoint As XYZ, xyzEndPoint As XYZ
		Dim parBeam As Autodesk.Revit.DB.Parameter

		' GSA Section Property is assign to the Revit element
		Dim sPosition As String = "??"

		Dim strMemDescription As String = ""

		bIsCurvedElement = False
		bTranRel = False
		bProjectPlanHandle = False

		IEnumListFamComp = Nothing
		ICollCurvedListFamComp = Nothing
		IEnumListFamComp_Arc = Nothing

		xyzStartPoint = New XYZ(0.0, 0.0, 0.0)
		xyzEndPoint = New XYZ(0.0, 0.0, 0.0)
		bNoLocationPoint = False
		Dim strStartREnd As String = ""
		Dim strEndREnd As String = ""

		' As for columns, only a beam with an analytical model is exported.
		If (familyComponent.GetAnalyticalModel Is Nothing) Then
			Return
		End If

		RevitUtil.GetPhysicalCoor(familyComponent, m_dataBuffer.m_bNoOffset, xyzStartPoint, xyzEndPoint, IEnumListFamComp, IEnumListFamComp_Arc, ICollCurvedListFamComp, m_dataBuffer.m_bExportElem)

		' Instances whose point lists fail the minimum-point check are reported and produce no
		' nodes.
		If (RevitUtil.CheckMinPoint(IEnumListFamComp, IEnumListFamComp_Arc, ICollCurvedListFamComp) = False) Then
			Me.AppendRtf("\cf6 Curved is not well defined for " & familyComponent.Name & " with Element ID " & familyComponent.Id.IntegerValue.ToString + " not exported.\par")
			Return
		End If

		' These are passed as the start and end offsets, scaled by the large-length factor;
		' for example, 10 ft becomes 3.048 in metric.
		point_1 = New Double() {xyzStartPoint.X * m_cfLenLarge, xyzStartPoint.Y * m_cfLenLarge, xyzStartPoint.Z * m_cfLenLarge}
		point_2 = New Double() {xyzEndPoint.X * m_cfLenLarge, xyzEndPoint.Y * m_cfLenLarge, xyzEndPoint.Z * m_cfLenLarge}

		' The releases build two six-letter codes: translations X, Y, Z, then rotations X, Y,
		' Z, with 'P' when released and 'F' otherwise. For example, a start released in
		' rotation only gives "FFFPPP".
		parBeam = familyComponent.GetAnalyticalModel.Parameter(BuiltInParameter.STRUCTURAL_START_RELEASE_TRANSLATION)
		If (Not parBeam Is Nothing) AndAlso parBeam.AsInteger() <> 0 Then
			' Any translation release sets this flag, which is passed as bTranRel and lists
			' the member numbers in m_sBadTransRls.
			bTranRel = True
			strStartREnd = strStartREnd & "P"
		Else
			strStartREnd = strStartREnd & "F"
		End If

		parBeam = familyComponent.GetAnalyticalModel.Parameter(BuiltInParameter.STRUCTURAL_START_RELEASE_TRANSLATION_Y)
		If (Not parBeam Is Nothing) AndAlso parBeam.AsInteger() <> 0 Then
			bTranRel = True
			strStartREnd = strStartREnd & "P"
		Else
			strStartREnd = strStartREnd & "F"
		End If

		parBeam = familyComponent.GetAnalyticalModel.Parameter(BuiltInParameter.STRUCTURAL_START_RELEASE_TRANSLATION_Z)
		If (Not parBeam Is Nothing) AndAlso parBeam.AsInteger() <> 0 Then
			bTranRel = True
			strStartREnd = strStartREnd & "P"
		Else
			strStartREnd = strStartREnd & "F"
		End If

		parBeam = familyComponent.GetAnalyticalModel.Parameter(BuiltInParameter.STRUCTURAL_START_RELEASE_ROTATION)
		If (Not parBeam Is Nothing) AndAlso parBeam.AsInteger() <> 0 Then
			strStartREnd = strStartREnd & "P"
		Else
			strStartREnd = strStartREnd & "F"
		End If

		parBeam = familyComponent.GetAnalyticalModel.Parameter(BuiltInParameter.STRUCTURAL_START_RELEASE_ROTATION_Y)
		If (Not parBeam Is Nothing) AndAlso parBeam.AsInteger() <> 0 Then
			strStartREnd = strStartREnd & "P"
		Else
			strStartREnd = strStartREnd & "F"
		End If

		parBeam = familyComponent.GetAnalyticalModel.Parameter(BuiltInParameter.STRUCTURAL_START_RELEASE_ROTATION_Z)
		If (Not parBeam Is Nothing) AndAlso parBeam.AsInteger() <> 0 Then
			strStartREnd = strStartREnd & "P"
		Else
			strStartREnd = strStartREnd & "F"
		End If

		'End Release
		parBeam = familyComponent.GetAnalyticalModel.Parameter(BuiltInParameter.STRUCTURAL_END_RELEASE_TRANSLATION)
		If (Not parBeam Is Nothing) AndAlso parBeam.AsInteger() <> 0 Then
			bTranRel = True
			strEndREnd = strEndREnd & "P"
		Else
			strEndREnd = strEndREnd & "F"
		End If

		parBeam = familyComponent.GetAnalyticalModel.Parameter(BuiltInParameter.STRUCTURAL_END_RELEASE_TRANSLATION_Y)
		If (Not parBeam Is Nothing) AndAlso parBeam.AsInteger() <> 0 Then
			bTranRel = True
			strEndREnd = strEndREnd & "P"
		Else
			strEndREnd = strEndREnd & "F"
		End If

		parBeam = familyComponent.GetAnalyticalModel.Parameter(BuiltInParameter.STRUCTURAL_END_RELEASE_TRANSLATION_Z)
		If (Not parBeam Is Nothing) AndAlso parBeam.AsInteger() <> 0 Then
			bTranRel = True
			strEndREnd = strEndREnd & "P"
		Else
			strEndREnd = strEndREnd & "F"
		End If

		parBeam = familyComponent.GetAnalyticalModel.Parameter(BuiltInParameter.STRUCTURAL_END_RELEASE_ROTATION)
		If (Not parBeam Is Nothing) AndAlso parBeam.AsInteger() <> 0 Then
			strEndREnd = strEndREnd & "P"
		Else
			strEndREnd = strEndREnd & "F"
		End If

		parBeam = familyComponent.GetAnalyticalModel.Parameter(BuiltInParameter.STRUCTURAL_END_RELEASE_ROTATION_Y)
		If (Not parBeam Is Nothing) AndAlso parBeam.AsInteger() <> 0 Then
			strEndREnd = strEndREnd & "P"
		Else
			strEndREnd = strEndREnd & "F"
		End If

		parBeam = familyComponent.GetAnalyticalModel.Parameter(BuiltInParameter.STRUCTURAL_END_RELEASE_ROTATION_Z)
		If (Not parBeam Is Nothing) AndAlso parBeam.AsInteger() <> 0 Then
			strEndREnd = strEndREnd & "P"
		Else
			strEndREnd = strEndREnd & "F"
		End If

		' Get the angle of the 1D component rotation about point_1.
		orientationAngle = RevitUtil.OrientationAngle(familyComponent)

		' On a key miss iSection stays 0, no section record is found, and the beam is reported
		' and not exported.
		Dim strTypeKeySymbol As String = MapKeyValue(familyComponent)

		Dim iSection As Integer = 0
		Dim symSec As SymbolSection = Nothing

		m_SymbolUidToSecNum.TryGetValue(strTypeKeySymbol, iSection)

		m_SectionMap.TryGetValue(iSection, symSec)

		If (symSec IsNot Nothing) Then
			' The number edited in ExportMappingForm is the one the section is written under.
			iSection = SectionNum(symSec)
			Dim sElemestUId As String
			Dim mat As GsaComUtil.MembMat

			sElemestUId = familyComponent.UniqueId
			mat = GsaComUtil.MembMat.None

			' The material type is written only for design-layer members; analysis elements
			' keep None.
			If Not m_dataBuffer.m_bExportElem Then
				Select Case familyComponent.StructuralMaterialType
					Case StructuralMaterialType.Concrete, StructuralMaterialType.PrecastConcrete
						mat = GsaComUtil.MembMat.Concrete
					Case StructuralMaterialType.Steel
						mat = GsaComUtil.MembMat.Steel
					Case Else
						mat = GsaComUtil.MembMat.None
				End Select
			End If
			parBeam = familyComponent.Parameter(BuiltInParameter.STRUCTURAL_FRAME_MATERIAL_PARAM)

			If Not parBeam Is Nothing Then
				strMemDescription = RevitUtil.ParameterValueString(parBeam)
			End If

			If (ICollCurvedListFamComp.Count > 0) Then
				' Each point group gets its own "+"-joined list of GSA numbers, which is
				' written back to the Revit instance after that group.
				strParam = ""
				For Each listOfPoints In ICollCurvedListFamComp
					If (RevitUtil.CheckMinPoint(listOfPoints, False)) Then
						ExportElement_1D(familyComponent, listOfPoints, iSection, sElemestUId, strMemDescription, orientationAngle, strStartREnd, strEndREnd, point_1, point_2, bTranRel, bProjectPlanHandle, GsaComUtil.MembType.Beam, mat)
					End If
				Next
				RevitUtil.SetGSAIDToMemberAndElement(familyComponent, strParam.Trim(), True)
			End If

			If (IEnumListFamComp.Count > 0) Then
				strParam = ""
				For Each listOfPoints In IEnumListFamComp
					If (RevitUtil.CheckMinPoint(listOfPoints, False)) Then
						ExportElement_1D(familyComponent, listOfPoints, iSection, sElemestUId, strMemDescription, orientationAngle, strStartREnd, strEndREnd, point_1, point_2, bTranRel, bProjectPlanHandle, GsaComUtil.MembType.Beam, mat)
					End If
				Next
				RevitUtil.SetGSAIDToMemberAndElement(familyComponent, strParam.Trim(), True)
			End If

			If (IEnumListFamComp_Arc.Count > 0) Then
				strParam = ""
				For Each listOfPoints In IEnumListFamComp_Arc
					If (RevitUtil.CheckMinPoint(listOfPoints, True)) Then
						ExportElement_1D_Arc(familyComponent, listOfPoints, iSection, sElemestUId, strMemDescription, orientationAngle, strStartREnd, strEndREnd, point_1, point_2, bTranRel, bProjectPlanHandle, GsaComUtil.MembType.Arc, mat)
					End If
				Next
				RevitUtil.SetGSAIDToMemberAndElement(familyComponent, strParam.Trim(), True)
			End If

		ElseIf (m_bDescMap) Then
			Me.AppendRtf("\cf6 Option to map GSA section using section description shared parameter, but description is nothing. " & familyComponent.Name & " at " & sPosition & " - not exported\cf0 \par")
		Else
			Me.AppendRtf("\cf6  Option to map GSA section using section name shared parameter, but name is nothing " & familyComponent.Name & " at " & sPosition & " - not exported\cf0 \par")
		End If

	End Sub

	''' <summary>
	''' Export Column with ID, Section Properties, name and orientation
	''' </summary>
	''' <param name="familyComponent">the revit elt</param>
	''' <remarks></remarks>
	Private Sub ExportColumnToGsa(ByRef familyComponent As FamilyInstance)
		Try
			Dim strMemCategory As String = ""
			Dim sLevelName As String = "??"
			Dim structModel As AnalyticalModel
			'bCheckOnTopOfGlobalZ is set true if the first cross section is on top of first
			'bCheckOnBottomofGlobalZ is when last cross section is on top of second
			Dim bCheckOnTopOfGlobalZ As Boolean, bCheckOnBottomofGlobalZ As Boolean
			'bTranRel is set true when a translation release is found
			Dim bTranRel As Boolean
			' This is filled through the sixth argument of GetPhysicalCoor, the same position
			' as the beam's curved list; listOfImportantPoint and ICollCollListOfPoints_Arc
			' match the beam's straight and arc lists.
			Dim ienumCollectionOfPoints As IList(Of IList(Of XYZ))
			Dim listOfImportantPoint As IList(Of IList(Of XYZ))
			Dim ICollCollListOfPoints_Arc As IList(Of IList(Of XYZ))
			'the values of point 1 and point 2 are important to calculate the Z vector in GSA
			' point 1 and point 2 is the point of the offset of a given element
			' The orientation angle is measure in degree
			Dim parColumn As Autodesk.Revit.DB.Parameter
			Dim orientationAngle As Double
			Dim point_1, point_2 As Double()
			Dim xyzStartPoint, xyzEndPoint As XYZ
			Dim parRelease As Autodesk.Revit.DB.Parameter
			Dim mepOpt As Options
			Dim lvl As Level
			Dim strMemDescription As String = ""
			Dim bStartRel As String = ""
			Dim bEndRel As String = ""

			' Initialisation of the variable
			sLevelName = "??"
			bCheckOnTopOfGlobalZ = False
			bCheckOnBottomofGlobalZ = False
			bTranRel = False
			ienumCollectionOfPoints = Nothing
			ICollCollListOfPoints_Arc = Nothing
			orientationAngle = 0.0

			listOfImportantPoint = Nothing
			xyzStartPoint = New XYZ(0.0, 0.0, 0.0)
			xyzEndPoint = New XYZ(0.0, 0.0, 0.0)
			structModel = familyComponent.GetAnalyticalModel

			' Only export the column when it has an analytical model
			If (structModel Is Nothing) Then
				Return
			End If

			mepOpt = m_dataBuffer.m_revitObj.Application.Create.NewGeometryOptions()

			' Get the coordinates of the start point and the endpoint of the column
			' The z value of the start point is assume to be the top of the column while the end point is assume to be at the 
			'bottom of the column
			RevitUtil.GetPhysicalCoor(familyComponent, m_dataBuffer.m_bNoOffset, xyzStartPoint, xyzEndPoint, listOfImportantPoint, ICollCollListOfPoints_Arc, ienumCollectionOfPoints, m_dataBuffer.m_bExportElem)

			point_1 = New Double() {xyzStartPoint.X * m_cfLenLarge, xyzStartPoint.Y * m_cfLenLarge, xyzStartPoint.Z * m_cfLenLarge}

			point_2 = New Double() {xyzEndPoint.X * m_cfLenLarge, xyzEndPoint.Y * m_cfLenLarge, xyzEndPoint.Z * m_cfLenLarge}
			If (RevitUtil.CheckMinPoint(listOfImportantPoint, ICollCollListOfPoints_Arc, ienumCollectionOfPoints) = False) Then 'its a curve column ?
				'The column is probably along an arc and has its path defines with more than two column
				Try
					lvl = CType(familyComponent.Document.GetElement(familyComponent.LevelId), Level)
					sLevelName = lvl.Name
				Catch
				End Try

				Me.AppendRtf("\cf6 Unexpected number of points for column " + familyComponent.Name + " at " + sLevelName + " - not exported\cf0 \par")
				Return
			End If

			orientationAngle = 0.0

			'2D rotation of the FamilyInstance along the z-axis to rotate like it should (0,0,1)
			Dim tmePosn As Location = familyComponent.Location

			' Columns placed neither by a point nor by a curve are reported once per point
			' group and skipped.
			If (TypeOf (tmePosn) IsNot LocationPoint AndAlso TypeOf (tmePosn) IsNot LocationCurve) Then
				If (listOfImportantPoint.Count > 0) Then
					For Each listOfPoints In listOfImportantPoint
						sLevelName = RevitUtil.PointString(listOfPoints(0))
						Me.AppendRtf("\cf6 Location Point not found for column at '" + sLevelName + "' - not exported\cf0 \par")
					Next
				End If
				Return
			End If

			orientationAngle = RevitUtil.OrientationAngle(familyComponent)

			' Determine whether column is vertical by checking the release parameters
			bCheckOnTopOfGlobalZ = True

			' just check on z
			parColumn = familyComponent.GetAnalyticalModel.Parameter(BuiltInParameter.STRUCTURAL_COLUMN_TOP_RELEASE_TRANSLATION_Z)
			' A Z translation release at the top or bottom clears the flag that is passed as
			' bProjectPlanHandle, so the column's numbers are listed under the projection
			' plane message.
			If (Not parColumn Is Nothing) AndAlso (parColumn.AsElementId().IntegerValue <> -1) Then
				bCheckOnTopOfGlobalZ = False
			End If

			' Bottom Release (just check on z)
			parColumn = familyComponent.GetAnalyticalModel.Parameter(BuiltInParameter.STRUCTURAL_COLUMN_BOTTOM_RELEASE_TRANSLATION_Z)
			If (Not parColumn Is Nothing) AndAlso (parColumn.AsElementId().IntegerValue <> -1) Then
				bCheckOnTopOfGlobalZ = False
			End If

			' Actual Pinned/Fixed Flag Comes from Start Release Parameters
			parRelease = familyComponent.GetAnalyticalModel.Parameter(BuiltInParameter.STRUCTURAL_START_RELEASE_TRANSLATION)
			' These use the same P/F codes as beams, and any translation release lists the
			' column in m_sBadTransRls.
			If (Not parRelease Is Nothing) AndAlso (parRelease.AsInteger() <> 0) Then
				bTranRel = True
				bStartRel = bStartRel & "P"
			Else
				bStartRel = bStartRel & "F"
			End If

			parRelease = familyComponent.GetAnalyticalModel.Parameter(BuiltInParameter.STRUCTURAL_START_RELEASE_TRANSLATION_Y)
			If (Not parRelease Is Nothing) AndAlso (parRelease.AsInteger() <> 0) Then
				bTranRel = True
				bStartRel = bStartRel & "P"
			Else
				bStartRel = bStartRel & "F"
			End If

			parRelease = familyComponent.GetAnalyticalModel.Parameter(BuiltInParameter.STRUCTURAL_START_RELEASE_TRANSLATION_Z)
			If (Not parRelease Is Nothing) AndAlso (parRelease.AsInteger() <> 0) Then
				bTranRel = True
				bStartRel = bStartRel & "P"
			Else
				bStartRel = bStartRel & "F"
			End If

			parRelease = familyComponent.GetAnalyticalModel.Parameter(BuiltInParameter.STRUCTURAL_START_RELEASE_ROTATION)
			If (Not parRelease Is Nothing) AndAlso (parRelease.AsInteger() <> 0) Then
				bStartRel = bStartRel & "P"
			Else
				bStartRel = bStartRel & "F"
			End If

			parRelease = familyComponent.GetAnalyticalModel.Parameter(BuiltInParameter.STRUCTURAL_START_RELEASE_ROTATION_Y)
			If (Not parRelease Is Nothing) AndAlso (parRelease.AsInteger() <> 0) Then
				bStartRel = bStartRel & "P"
			Else
				bStartRel = bStartRel & "F"
			End If

			parRelease = familyComponent.GetAnalyticalModel.Parameter(BuiltInParameter.STRUCTURAL_START_RELEASE_ROTATION_Z)
			If (Not parRelease Is Nothing) AndAlso (parRelease.AsInteger() <> 0) Then
				bStartRel = bStartRel & "P"
			Else
				bStartRel = bStartRel & "F"
			End If

			parRelease = familyComponent.GetAnalyticalModel.Parameter(BuiltInParameter.STRUCTURAL_END_RELEASE_TRANSLATION)
			If (Not parRelease Is Nothing) AndAlso (parRelease.AsInteger() <> 0) Then
				bTranRel = True
				bEndRel = bEndRel & "P"
			Else
				bEndRel = bEndRel & "F"
			End If

			parRelease = familyComponent.GetAnalyticalModel.Parameter(BuiltInParameter.STRUCTURAL_END_RELEASE_TRANSLATION_Y)
			If (Not parRelease Is Nothing) AndAlso (parRelease.AsInteger() <> 0) Then
				bTranRel = True
				bEndRel = bEndRel & "P"
			Else
				bEndRel = bEndRel & "F"
			End If

			parRelease = familyComponent.GetAnalyticalModel.Parameter(BuiltInParameter.STRUCTURAL_END_RELEASE_TRANSLATION_Z)
			If (Not parRelease Is Nothing) AndAlso (parRelease.AsInteger() <> 0) Then
				bTranRel = True
				bEndRel = bEndRel & "P"
			Else
				bEndRel = bEndRel & "F"
			End If

			parRelease = familyComponent.GetAnalyticalModel.Parameter(BuiltInParameter.STRUCTURAL_END_RELEASE_ROTATION)
			If (Not parRelease Is Nothing) AndAlso (parRelease.AsInteger() <> 0) Then
				bEndRel = bEndRel & "P"
			Else
				bEndRel = bEndRel & "F"
			End If

			parRelease = familyComponent.GetAnalyticalModel.Parameter(BuiltInParameter.STRUCTURAL_END_RELEASE_ROTATION_Y)
			If (Not parRelease Is Nothing) AndAlso (parRelease.AsInteger() <> 0) Then
				bEndRel = bEndRel & "P"
			Else
				bEndRel = bEndRel & "F"
			End If

			parRelease = familyComponent.GetAnalyticalModel.Parameter(BuiltInParameter.STRUCTURAL_END_RELEASE_ROTATION_Z)
			If (Not parRelease Is Nothing) AndAlso (parRelease.AsInteger() <> 0) Then
				bEndRel = bEndRel & "P"
			Else
				bEndRel = bEndRel & "F"
			End If

			Dim strTypeKeySymbol As String = MapKeyValue(familyComponent)

			Dim iSection As Integer = 0
			Dim symSec As SymbolSection = Nothing

			m_SymbolUidToSecNum.TryGetValue(strTypeKeySymbol, iSection)

			m_SectionMap.TryGetValue(iSection, symSec)

			If (symSec IsNot Nothing) Then
				iSection = SectionNum(symSec)
				Dim sComKey As String = ""
				sComKey = familyComponent.UniqueId
				Dim mat As GsaComUtil.MembMat
				mat = GsaComUtil.MembMat.None

				If Not m_dataBuffer.m_bExportElem Then
					Select Case familyComponent.StructuralMaterialType
						Case StructuralMaterialType.Concrete, StructuralMaterialType.PrecastConcrete
							mat = GsaComUtil.MembMat.Concrete
						Case StructuralMaterialType.Steel
							mat = GsaComUtil.MembMat.Steel
						Case Else
							mat = GsaComUtil.MembMat.None
					End Select
				End If
				parColumn = familyComponent.Parameter(BuiltInParameter.STRUCTURAL_FRAME_MATERIAL_PARAM)

				If parColumn IsNot Nothing Then
					strMemDescription = RevitUtil.ParameterValueString(parColumn)
				End If
				If (ienumCollectionOfPoints.Count > 0) Then
					strParam = ""
					For Each listOfPoints In ienumCollectionOfPoints
						If (RevitUtil.CheckMinPoint(listOfPoints, False)) Then
							ExportElement_1D(familyComponent, listOfPoints, iSection, sComKey, strMemDescription, orientationAngle, bStartRel, bEndRel, point_1, point_2, bTranRel, bCheckOnTopOfGlobalZ, GsaComUtil.MembType.Column_1D, mat)
						End If
					Next
					RevitUtil.SetGSAIDToMemberAndElement(familyComponent, strParam.Trim(), True)
				End If

				If (listOfImportantPoint.Count > 0) Then
					strParam = ""
					For Each listOfPoints In listOfImportantPoint
						If (RevitUtil.CheckMinPoint(listOfPoints, False)) Then
							ExportElement_1D(familyComponent, listOfPoints, iSection, sComKey, strMemDescription, orientationAngle, bStartRel, bEndRel, point_1, point_2, bTranRel, bCheckOnTopOfGlobalZ, GsaComUtil.MembType.Column_1D, mat)
						End If
					Next
					RevitUtil.SetGSAIDToMemberAndElement(familyComponent, strParam.Trim(), True)
				End If

				If (ICollCollListOfPoints_Arc.Count > 0) Then
					strParam = ""
					For Each listOfPoints In ICollCollListOfPoints_Arc
						If (RevitUtil.CheckMinPoint(listOfPoints, True)) Then
							ExportElement_1D_Arc(familyComponent, listOfPoints, iSection, sComKey, strMemDescription, orientationAngle, bStartRel, bEndRel, point_1, point_2, bTranRel, bCheckOnTopOfGlobalZ, GsaComUtil.MembType.Column_1D, mat)
						End If
					Next
					RevitUtil.SetGSAIDToMemberAndElement(familyComponent, strParam.Trim(), True)
				End If

			ElseIf (m_bDescMap) Then
				Me.AppendRtf("\cf6 Option to map GSA section using section description shared parameter, but description is nothing. " + familyComponent.Name + " at " + sLevelName + " - not exported\cf0 \par")
			Else
				Me.AppendRtf("\cf6  Option to map GSA section using section name shared parameter, but name is nothing " + familyComponent.Name + " at " + sLevelName + " - not exported\cf0 \par")
			End If
		Catch ex As Exception
			Me.AppendRtf("\cf6 Column " + familyComponent.Name + " with Element ID " + familyComponent.Id.IntegerValue.ToString + " - not exported\cf0 \par")
		End Try

	End Sub

	''' <summary>
	''' Export Load to GSA
	''' </summary>
	''' <param name="e">Element representing the Load in Revit</param>
	Private Sub Export_Load(ByRef e As Element)

		If TypeOf e Is AreaLoad AndAlso m_dataBuffer.m_bRevitArea Then
			Dim ele As AreaLoad = DirectCast(e, AreaLoad)
			' Only the boundary geometry is written. Each Line or Arc of each loop becomes a
			' GSA line whose nodes are set as grid nodes of grid 0. Other curve kinds are
			' skipped, and no load value is set here.
			For Iloop As Integer = 0 To ele.NumLoops - 1

				For Ipt As Integer = 0 To ele.NumCurves(Iloop) - 1

					Dim ele_curve As Curve = ele.Curve(Iloop, Ipt)
					If TypeOf ele_curve Is Line Then

						Dim ele_line As Line = CType(ele_curve, Line)
						ExportLineToGsa(ele_line, 0)

					ElseIf TypeOf ele_curve Is Arc Then

						Dim ele_arc As Arc = CType(ele_curve, Arc)

						ExportArcToGsa(ele_arc, 0)

					End If
				Next
			Next

		End If

		'LoadLine
		If TypeOf e Is LineLoad AndAlso m_dataBuffer.m_bRevitLine Then
			Dim ele As LineLoad = DirectCast(e, LineLoad)

			Dim dStartPt As XYZ = New XYZ(ele.StartPoint.X, ele.StartPoint.Y, ele.StartPoint.Z)
			Dim dEndPt As XYZ = New XYZ(ele.EndPoint.X, ele.EndPoint.Y, ele.EndPoint.Z)

			' Create a new line
			Dim ele_line As Line = Line.CreateBound(dStartPt, dEndPt)

			ExportLineToGsa(ele_line, 0)
		End If

	End Sub

	Private Sub ExportFloor_WallToGsa(ByRef e As HostObject)

		Dim myCurveList As IList(Of Curve) = Nothing
		Dim iGrid As Integer

		Dim listGsaPt As ArrayList
		Dim listLn As ArrayList
		'
		Dim sId As String = ""
		iGrid = 0
		Dim symProp2d As Symbol2dProp


		If TypeOf e Is Floor Then
			Dim fcomp As Floor = DirectCast(e, Floor)
			Dim aModel As AnalyticalModel = fcomp.GetAnalyticalModel()
			sId = fcomp.FloorType.UniqueId

			' Elements without an analytical model export nothing.
			If Not TypeOf aModel Is AnalyticalModel Then Return
			myCurveList = aModel.GetCurves(AnalyticalCurveType.ActiveCurves)
		ElseIf TypeOf e Is Wall Then
			Dim fcomp As Wall = DirectCast(e, Wall)
			Dim aModel As AnalyticalModel = fcomp.GetAnalyticalModel()
			sId = fcomp.WallType.UniqueId

			If Not TypeOf aModel Is AnalyticalModel Then Return
			myCurveList = aModel.GetCurves(AnalyticalCurveType.ActiveCurves)
		End If


		If myCurveList Is Nothing Then Return

		listLn = New ArrayList()

		For Each model_curve As Curve In myCurveList
			Dim nLine As Integer = 0

			If TypeOf model_curve Is Line Then

				Dim ele_line As Line = DirectCast(model_curve, Line)

				' iGrid is 0 and is passed as the grid argument, so every node of
				' the outline is set as a grid node of grid 0.
				nLine = ExportLineToGsa(ele_line, iGrid)

			ElseIf TypeOf model_curve Is Arc Then

				Dim ele_arc As Arc = DirectCast(model_curve, Arc)

				nLine = ExportArcToGsa(ele_arc, iGrid)

			Else

				' Other curves add their own segment lines to listLn directly. A curve shorter
				' than one segment adds none.
				ExportCurveToGsa(model_curve, iGrid, listLn)

			End If

			If (nLine > 0) Then
				listLn.Add(nLine)
			End If

		Next

		listGsaPt = CreateAreaFromLines(listLn)

		' The elevation is logged in Revit's internal units, unscaled.
		If listGsaPt.Count < 1 Then
			Dim lvl As Level
			lvl = CType(e.Document.GetElement(e.LevelId), Level)
			Me.AppendRtf(("\par Could not create area for wall/slab at elevation ") & lvl.Elevation.ToString)
			Me.AppendRtf(("\par Some of these lines may not welded into areas : ") & m_sLinesNoArea)
			' These are reset so the next wall or slab reports only its own lines.
			m_bBadArea = False
			m_sLinesNoArea = ""
		End If

		' Areas are created only for types collected in MapProperties; the lines and nodes
		' above are still written for other types.
		symProp2d = Nothing
		' no need to continue the process
		If m_list2dSymbols.TryGetValue(sId, symProp2d) = False Then Return


		For Each listLns As ArrayList In listGsaPt
			If (listLns Is Nothing) Then
				Continue For
			End If
			' Each closed loop becomes one area carrying the type's reserved property number
			' and the element UniqueId.
			Dim nArea As Integer = m_gsaObj.SetArea(listLns, symProp2d.GsaPropNum, e.UniqueId)
		Next

	End Sub

	''' <summary>
	''' Create the areas bounded by the given lines
	''' </summary>
	''' <param name="lines"></param>
	''' <returns></returns>
	''' <remarks>
	''' Mimick SetArea functionality and allow import without doing gsa file read-write back and fro
	''' </remarks>
	Private Function CreateAreaFromLines(ByRef lines As ArrayList) As ArrayList
		Dim oCreatedAreas As ArrayList = New ArrayList()
		Dim m_listOfArea As ArrayList = New ArrayList()
		Dim bCreateAreaFromLines As Boolean

		Dim iLineAndNode As List(Of String) = New List(Of String)()

		' Each line becomes a string "line+start+end", for example "12+4+7". All the helpers
		' below split on "+".
		ListOfLinesAndTheirNode(lines, iLineAndNode)

		' List of node - and each node is the begin of a possible area
		' shared by at least three (3) line
		' area can have only one border area shared by two line at a each node
		Dim listTempNodeAndLine As List(Of String) = New List(Of String)()
		For Each currentLine As String In iLineAndNode
			listTempNodeAndLine.Add(currentLine)
		Next

		' Determine which line share a node
		Dim iEachLineAndNode As Dictionary(Of String, List(Of String)) = LineMeetingAtNode(listTempNodeAndLine)
		Dim possibleArea As ArrayList
		For Each iEach As KeyValuePair(Of String, List(Of String)) In iEachLineAndNode
			possibleArea = New ArrayList()
			Dim oList As List(Of String) = iEach.Value
			Dim nodeName As String = iEach.Key
			' remove the line already tested
			For Each strLine As String In oList
				' Each line at the shared node is removed in turn, forcing the trace to go the
				' other ways, and areas that still touch the node become candidates. The line
				' is put back afterwards.
				listTempNodeAndLine.Remove(strLine)
				oCreatedAreas.Clear()
				bCreateAreaFromLines = CreateAreasFromLines(lines, oCreatedAreas, listTempNodeAndLine)

				For Each possible As ArrayList In oCreatedAreas
					Dim iline As Integer
					For Each iline In possible
						Dim bFound = LineContainNode(iLineAndNode, iline, nodeName)
						If bFound.Equals(True) Then
							possibleArea.Add(possible)
							Exit For
						End If
					Next
				Next
				listTempNodeAndLine.Add(strLine)
			Next

			' With several candidates, the one with the fewest lines is kept (the earliest on
			' a tie) and its lines are dropped from later tracing. A single candidate is not
			' recorded here and is left for the final trace.
			If possibleArea.Count > 1 Then


				Dim smallArea As ArrayList = Nothing
				Dim otherArea As ArrayList = Nothing
				For i As Integer = 0 To possibleArea.Count - 1

					If i.Equals(0) Then
						smallArea = TryCast(possibleArea(i), ArrayList)
					Else
						otherArea = TryCast(possibleArea(i), ArrayList)
						If otherArea.Count < smallArea.Count Then
							smallArea = otherArea
						End If
					End If
				Next

				If smallArea IsNot Nothing Then
					For Each lnString As Integer In smallArea
						Dim strline As String = GetLineString(iLineAndNode, lnString)
						iLineAndNode.Remove(strline)
					Next
					m_listOfArea.Add(smallArea)
				End If
			End If
		Next

		' The remaining lines are traced as a whole, and the areas kept at shared nodes are
		' appended after those results.
		bCreateAreaFromLines = CreateAreasFromLines(lines, oCreatedAreas, iLineAndNode)

		For Each area As ArrayList In m_listOfArea
			oCreatedAreas.Add(area)
		Next

		Return oCreatedAreas
	End Function

	Private Function LineContainNode(ByRef lines As List(Of String), ByRef lineNumber As Integer, ByRef Node As String) As Boolean
		For Each iString As String In lines
			Dim arrString As String() = iString.Split(New Char() {"+"c})

			Dim startNode As String = arrString(1)
			Dim endNode As String = arrString(2)
			Dim line1 As String = arrString(0)
			If lineNumber.ToString().Equals(line1) Then
				If startNode.Equals(Node) OrElse endNode.Equals(Node) Then
					Return True
				End If
			End If
		Next

		Return False
	End Function

	Private Function GetLineString(ByRef lines As List(Of String), ByRef lineNumber As Integer) As String
		For Each iString As String In lines
			Dim arrString As String() = iString.Split(New Char() {"+"c})

			Dim startNode As String = arrString(1)
			Dim endNode As String = arrString(2)
			Dim line1 As String = arrString(0)
			If lineNumber.ToString().Equals(line1) Then
				Return iString
			End If
		Next

		Return ""
	End Function

	''' <summary>
	''' This returns the first other line, in list order, that touches the node, and removes it
	''' from the list so a trace uses each line once.
	''' </summary>
	Private Function FindNode(ByRef lineList As List(Of String), ByRef strNode As String, ByRef strLineOut As String) As Boolean
		For Each iString As String In lineList
			Dim arrString As String() = iString.Split(New Char() {"+"c})
			If arrString(0).Equals(strLineOut) Then
				Continue For
			End If

			Dim startNode As String = arrString(1)
			Dim endNode As String = arrString(2)
			If startNode.Equals(strNode) Then
				strLineOut = iString
				lineList.Remove(iString)
				Return True
			ElseIf endNode.Equals(strNode) Then
				lineList.Remove(iString)
				strLineOut = iString
				Return True
			Else
				Continue For
			End If
		Next

		Return False

	End Function

	''' <summary>
	''' This walks from line to line, starting at the start line's end node and always
	''' continuing from the far node, until it returns to the start node. For example, "1+1+2",
	''' "2+2+3" and "3+3+1" give the area {1, 2, 3}.
	''' </summary>
	Private Function ListOfLineMakingPossibleArea(ByRef strStartLine As String, ByRef listUpdated As List(Of String), ByRef Possiblearea As ArrayList) As Boolean
		Dim stLine As String = Nothing
		Dim EndLine As Integer
		Dim strLineOut As String = Nothing
		Dim strEndNode As String = Nothing
		Dim strCurrentNode As String = Nothing
		Dim strStartNode As String = Nothing
		Dim arrString As String()
		Dim startNode As String = Nothing
		Dim Area As ArrayList = New ArrayList()

		stLine = strStartLine

		arrString = stLine.Split(New Char() {"+"c})
		strLineOut = arrString(0)
		startNode = arrString(1)
		strCurrentNode = arrString(2)
		' A non-numeric line field ends the trace with no area.
		If Integer.TryParse(arrString(0).Trim(), EndLine) = False Then
			Area.Clear()
			Return False
		End If

		Area.Add(EndLine)
		listUpdated.Remove(strStartLine)
		' find the next line shared by current
		While FindNode(listUpdated, strCurrentNode, strLineOut)
			arrString = strLineOut.Split(New Char() {"+"c})
			If Integer.TryParse(arrString(0).Trim(), EndLine) = False Then
				Return False
			End If

			Area.Add(EndLine)
			strStartNode = arrString(1)
			strEndNode = arrString(2)
			If strCurrentNode.Equals(strStartNode) Then
				strCurrentNode = strEndNode
			Else
				strCurrentNode = strStartNode
			End If

			If strCurrentNode.Equals(startNode) Then
				Exit While
			End If
		End While

		' The path counts as an area only if its last line touches the start node.
		If startNode.Equals(strStartNode) OrElse startNode.Equals(strEndNode) Then
			' Area found
			Possiblearea.Add(Area)
			Return True
		Else
			' the current path didn't make an area - Clear the area
			Area.Clear()
			Return False
		End If
	End Function

	Private Sub ListOfLinesAndTheirNode(ByRef lines As ArrayList, ByRef iLineAndNode As List(Of String))
		iLineAndNode.Clear()

		For Each iLn As Integer In lines

			Dim startNode As Integer = 0
			Dim endNode As Integer = 0
			m_gsaObj.Line(iLn, startNode, endNode)

			Dim lineWithNode As String = iLn.ToString() & "+" + startNode.ToString() & "+" & endNode.ToString()
			iLineAndNode.Add(lineWithNode)
		Next
	End Sub

	Private Function LineMeetingAtNode(ByRef lines As List(Of String)) As Dictionary(Of String, List(Of String))
		Dim iEachLineAndNode As Dictionary(Of String, List(Of String)) = New Dictionary(Of String, List(Of String))()
		Dim strNodes As List(Of String) = New List(Of String)()

		For Each lns As String In lines
			Dim strlines As String() = lns.Split(New Char() {"+"c})
			' Line node
			If strlines.Length >= 3 Then
				Dim strStartNode As String, strEndNode As String
				strStartNode = strlines(1)
				strEndNode = strlines(2)
				If ((Not strNodes.Contains(strStartNode))) Then
					strNodes.Add(strStartNode)
				End If
				If ((Not strNodes.Contains(strEndNode))) Then
					strNodes.Add(strEndNode)
				End If

			End If
		Next

		For Each oString As String In strNodes
			Dim oTempList As List(Of String) = New List(Of String)()

			'search all of the line for this node
			For Each lns As String In lines
				Dim strlines As String() = lns.Split(New Char() {"+"c})
				Dim strStartNode As String = strlines(1)


				Dim strEndNode As String = strlines(2)
				If strStartNode.Equals(oString) OrElse strEndNode.Equals(oString) Then
					oTempList.Add(lns)
				End If
			Next

			' Only nodes shared by more than two lines are kept.
			If oTempList.Count > 2 Then
				iEachLineAndNode.Add(oString, oTempList)
			End If
		Next


		Return iEachLineAndNode
	End Function


	''' <summary>
	''' This works on a copy so the caller's list is left unchanged. A failed trace restores the
	''' full copy before the next start line.
	''' </summary>
	Private Function CreateAreasFromLines(ByRef lines As ArrayList, ByRef Possiblearea As ArrayList, ByRef LineandNode As List(Of String)) As Boolean
		Dim bFound As Boolean, iPass As Integer = 1
		Dim iLineAndNode As List(Of String) = New List(Of String)()

		For Each lns As String In LineandNode
			iLineAndNode.Add(lns)
		Next

		For Each strLineandNode As String In LineandNode


			If (Not iLineAndNode.Contains(strLineandNode)) Then
				Continue For
			End If

			bFound = ListOfLineMakingPossibleArea(strLineandNode, iLineAndNode, Possiblearea)

			If bFound.Equals(True) Then
				' Fewer than three lines cannot close another area.
				If iLineAndNode.Count <= 2 Then
					Exit For
				Else
					iPass += 1
					' iPass limits the number of areas one call can find to the number of
					' lines.
					If (iPass <= lines.Count) Then
						Continue For
					Else
						Exit For
					End If
				End If

			Else
				iLineAndNode.Clear()
				For Each lns As String In LineandNode
					iLineAndNode.Add(lns)
				Next
			End If
		Next
		' current line is not part of an Area - will be reprocessed

		If Possiblearea.Count > 0 Then
			Return True
		Else
			Return False
		End If
	End Function

	Private Function CreateAreasFromLines(ByRef lines As ArrayList) As ArrayList
		Dim listGsaLn As New SortedList(Of Integer, List(Of Integer))(lines.Count)
		For Each prt As Integer In lines
			' Obtained Start and End node of the Current Line
			Dim start_node, end_node As Integer
			start_node = 0
			end_node = 0

			Dim lstStrNode, lstEndNode As List(Of Integer)
			lstStrNode = Nothing
			lstEndNode = Nothing

			' Gather start and end node of the line
			' Then the line part of the list of the SortedList.
			m_gsaObj.Line(prt, start_node, end_node)

			If (listGsaLn.ContainsKey(start_node)) Then
				lstStrNode = listGsaLn(start_node)
			Else
				lstStrNode = New List(Of Integer)()
			End If
			lstStrNode.Add(prt)
			lstStrNode.Sort()

			If (listGsaLn.ContainsKey(end_node)) Then
				lstEndNode = listGsaLn(end_node)
			Else
				lstEndNode = New List(Of Integer)()
			End If
			lstEndNode.Add(prt)
			lstEndNode.Sort()

			listGsaLn(start_node) = lstStrNode
			listGsaLn(end_node) = lstEndNode
		Next

		' -- Build Closed Area to Avoid exploding the Model in mesh or opened area
		' -- Assume that the user know how to build is Revit Model.
		' -- Next verification is in case of opened shape
		Dim oPossibleArea As ArrayList = New ArrayList()
		For Each prt As Integer In lines

			Dim alreadyCreated As Boolean = False
			For Each lst As ArrayList In oPossibleArea
				If (lst.Contains(prt)) Then
					alreadyCreated = True
					Exit For
				End If
			Next

			If (alreadyCreated) Then Continue For

			' Determine 
			Dim start_node, end_node As Integer
			start_node = 0
			end_node = 0

			m_gsaObj.Line(prt, start_node, end_node)

			Dim oLoop As ArrayList = New ArrayList()
			Dim nRecursions As Integer = 1
			Dim bStarted As Boolean = RecurseForLoops(start_node, lines, listGsaLn, prt, oLoop, nRecursions)
			If (bStarted) Then
				oPossibleArea.Add(oLoop)
			End If
		Next

		Return oPossibleArea
	End Function

	''' <summary>
	''' Follow the lines from node to node until the loop closes on the first node
	''' </summary>
	Private Function RecurseForLoops(iNodeFirst As Integer, ByRef lines As ArrayList, ByRef nodeLines As SortedList(Of Integer, List(Of Integer)), the_line As Integer, ByRef possiblearea As ArrayList, ByRef numRecursions As Integer) As Boolean
		numRecursions += 1

		If 0 = the_line Or numRecursions > lines.Count * 10 Then
			m_bBadArea = True
			For Each iLn As Integer In possiblearea
				m_sLinesNoArea = m_sLinesNoArea & " " & iLn.ToString() & " "
			Next
			Return False
		End If

		Dim lstNodeLines As List(Of Integer) = Nothing
		Dim start_node As Integer = 0
		Dim end_node As Integer = 0
		m_gsaObj.Line(the_line, start_node, end_node)

		If Not possiblearea.Contains(the_line) Then
			possiblearea.Add(the_line)
		End If

		If iNodeFirst = end_node Then
			Return True
		End If

		lstNodeLines = nodeLines(end_node)
		If lstNodeLines Is Nothing Or lstNodeLines.Count < 2 Then
			Return False
		End If

		Dim nextLine As Integer = 0
		If 2 = lstNodeLines.Count Then
			Dim line0 As Integer = lstNodeLines(0)
			Dim line1 As Integer = lstNodeLines(1)
			If line0 <> the_line Then
				nextLine = line0
			Else
				nextLine = line1
			End If
		Else
			Dim dMinDiff As Double = 0.0
			Dim dDiff, dSlopeThis, dSlopeOther As Double
			For Each iLn As Integer In lstNodeLines
				dSlopeThis = SlopeOfLine(the_line)
				If iLn = the_line Then
					Continue For
				End If
				dSlopeOther = SlopeOfLine(iLn)
				dDiff = dSlopeOther - dSlopeThis
				If dDiff < dMinDiff Then
					dMinDiff = dDiff
					nextLine = iLn
				End If
			Next
		End If

		Return RecurseForLoops(iNodeFirst, lines, nodeLines, nextLine, possiblearea, numRecursions)
	End Function

	Public Function SlopeOfLine(ByRef line As Integer) As Double
		Dim dSlope As Double
		Dim bFound As Boolean
		Dim ptEnd As XYZ
		Dim start_node As Integer, end_node As Integer

		bFound = m_gsaObj.Line(line, start_node, end_node)
		If Not bFound Then
			Return 0.0
		End If

		Dim ptStart As XYZ
		Dim dX As Double = 0.0
		Dim dY As Double = 0.0
		Dim dZ As Double = 0.0
		m_gsaObj.ExtractNodeCoor(start_node.ToString(), dX, dY, dZ)
		ptStart = New XYZ(dX, dY, dZ)
		m_gsaObj.ExtractNodeCoor(end_node.ToString(), dX, dY, dZ)
		ptEnd = New XYZ(dX, dY, dZ)

		dSlope = 0.0
		Return dSlope
	End Function

	Private Function ExportLineToGsa(lineToExport As Line, iGrid As Integer, Optional bAddLine As Boolean = False) As Integer
		Dim nLine, nStart, nEnd As Integer
		Dim pt As XYZ = lineToExport.GetEndPoint(0)
		nStart = GsaNodeAt(pt, True, iGrid)
		pt = lineToExport.GetEndPoint(1)
		nEnd = GsaNodeAt(pt, True, iGrid)

		If bAddLine.Equals(True) Then
			m_line.Add(lineToExport.GetEndPoint(0), lineToExport.GetEndPoint(1))
		End If

		nLine = m_gsaObj.SetLine(nStart, nEnd, 0, 0.0)
		Return nLine
	End Function

	Private Function ExportArcToGsa(arcToExport As Arc, iGrid As Integer, Optional bAddLine As Boolean = False) As Integer
		Dim tessPoints As IList(Of XYZ)
		Dim nLine, nMid, nStart, nEnd, nMidNode, nPoints As Integer
		Dim ptMid As XYZ
		Dim i As Integer
		Dim pt1, pt2 As XYZ

		Dim pt As XYZ = arcToExport.GetEndPoint(0)
		nStart = GsaNodeAt(pt, True, iGrid)
		pt = arcToExport.GetEndPoint(1)
		nEnd = GsaNodeAt(pt, True, iGrid)

		tessPoints = arcToExport.Tessellate()
		If bAddLine.Equals(True) Then
			For i = 0 To tessPoints.Count - 2
				pt1 = tessPoints(i)
				pt2 = tessPoints(i + 1)
				m_line.Add(pt1, pt2)
			Next
		End If

		nPoints = tessPoints.Count
		' An empty tessellation writes no line and returns 0, which ExportFloor_WallToGsa does
		' not add to its list.
		If 0 = nPoints Then
			Return 0
		End If

		' Middle point of the arc is used as the third node of the line
		nMid = 1
		' nMid is 1-based. With 7 tessellation points, Round(3.5) = 4 picks index 3, the
		' middle point. With two or fewer points, the start point is used.
		If nPoints > 2 Then
			nMid = CInt(Math.Round(nPoints / 2))
		End If

		ptMid = tessPoints(nMid - 1)
		nMidNode = GsaNodeAt(ptMid, True, iGrid)
		nLine = m_gsaObj.SetLine(nStart, nEnd, nMidNode, 0.0)
		Return nLine
	End Function

	Private Function ExportCurveToGsa(curveToExport As Curve, iGrid As Integer, ByRef lines As ArrayList, Optional bAddLine As Boolean = False) As Boolean
		Dim nStep As Integer
		Dim dLength As Double = curveToExport.Length
		' There is one segment per 3.28 Revit units of length, rounded down. For example, a 20
		' ft curve gives 6 segments, while a curve shorter than 3.28 gives none and returns
		' False.
		Dim nSegments As Integer = CInt(Math.Floor(dLength / 3.28))

		If 0 = nSegments Then
			Return False
		End If

		Dim tessPoints As IList(Of XYZ) = curveToExport.Tessellate()
		Dim nLine, i, nStart, nEnd As Integer
		Dim pt1, pt2 As XYZ
		Dim nSegLine, iSeg, iIndex, nA, nB As Integer
		Dim ptA, ptB As XYZ

		' When there are too few tessellation points for the segment count, every span between
		' points becomes a line instead.
		If tessPoints.Count < nSegments Then
			For i = 0 To tessPoints.Count - 2
				pt1 = tessPoints(i)
				pt2 = tessPoints(i + 1)
				If bAddLine.Equals(True) Then
					m_line.Add(pt1, pt2)
				End If
				nStart = GsaNodeAt(pt1, True, iGrid)
				nEnd = GsaNodeAt(pt2, True, iGrid)
				nLine = m_gsaObj.SetLine(nStart, nEnd, 0, 0.0)
				lines.Add(nLine)
			Next
			Return True
		End If

		' Segments start every nStep points, and the last one always ends at the final point.
		' For example, 25 points and 6 segments give a step of 4 and the spans 0–4, 4–8, …
		' 20–24.
		nStep = CInt(Math.Floor(tessPoints.Count / nSegments))
		For iSeg = 0 To nSegments - 1
			iIndex = iSeg * nStep
			ptA = tessPoints(iIndex)
			If iSeg < nSegments - 1 Then
				ptB = tessPoints(iIndex + nStep)
			Else
				ptB = tessPoints(tessPoints.Count - 1)
			End If
			nA = GsaNodeAt(ptA, True, iGrid)
			nB = GsaNodeAt(ptB, True, iGrid)
			nSegLine = m_gsaObj.SetLine(nA, nB, 0, 0.0)
			lines.Add(nSegLine)
			If bAddLine.Equals(True) Then
				m_line.Add(ptA, ptB)
			End If
		Next

		Return True
	End Function

	''' <summary>
	''' Add or update a 1D member or element in the GSA model
	''' </summary>
	''' <returns>GSA member/element number</returns>
	Private Function Export1dElement(iProp As Integer, sID As String, sName As String, iTopoList As List(Of Integer), dRadius As Double, iOrNode As Integer, dBeta As Double, sRelease0 As String, sRelease1 As String, ByRef dOffset0 As Double(), ByRef dOffset1 As Double(), Optional mem_type As GsaComUtil.MembType = GsaComUtil.MembType.None, Optional mem_mat As GsaComUtil.MembMat = GsaComUtil.MembMat.None) As Integer
		Dim bExport As Boolean = True
		Dim iElem As Integer = 0
		Dim dGsaBeta As Double
		Dim dGsaOffset0, dGsaOffset1 As Double()
		Dim iGsaOrNode As Integer, iGsaProp As Integer

		If m_dataBuffer.m_bSyncExisting Then
			' The entity is found by its Revit UniqueId SID. A result of 0 means there is
			' none, and a new one is created.
			iElem = ElementNum(sID)
			If 0 <> iElem Then
				' Each entity is matched once, so the segments of one Revit element take the
				' successive entities that carry its SID.
				m_listElements.Remove(iElem)
				Dim iGsaTopo As List(Of Integer)
				Dim gsaMat As GsaComUtil.MembMat
				Dim dGsaRadius As Double = 0.0
				iGsaTopo = New List(Of Integer)
				Dim sGsaDummy, sGsaSid As String
				Dim sGsaRelease0 As String = "FFF"
				Dim sGsaRelease1 As String = "FFF"
				sGsaDummy = ""
				sGsaSid = ""
				Dim gsaType As GsaComUtil.MembType
				dGsaOffset0 = New Double() {0.0, 0.0, 0.0}
				dGsaOffset1 = New Double() {0.0, 0.0, 0.0}
				gsaType = GsaComUtil.MembType.None
				gsaMat = GsaComUtil.MembMat.None

				' The existing record is read from the same layer it will be written to.
				If m_dataBuffer.m_bExportElem Then
					m_gsaObj.Elem1d(iElem, iGsaProp, sGsaSid, iGsaTopo, iGsaOrNode, dGsaBeta, sGsaRelease0, sGsaRelease1, dGsaOffset0, dGsaOffset1, sGsaDummy)
				Else
					m_gsaObj.Member(iElem, sName, iGsaProp, sGsaSid, iGsaTopo, dGsaRadius, iGsaOrNode, dGsaBeta, sGsaRelease0, sGsaRelease1, dGsaOffset0, dGsaOffset1, gsaType, gsaMat)
				End If

				' A different topology, or any difference in property, radius,
				' orientation node, beta (to 0.0001), releases or offsets, rewrites the entity
				' under its existing number. The file's releases are upper-cased, so "fff"
				' matches "FFF".
				If Not RevitUtil.CompareList(iTopoList, iGsaTopo) _
					Or iProp <> iGsaProp _
					Or dRadius <> dGsaRadius _
					Or iOrNode <> iGsaOrNode _
					Or Not Utils.IsApproxEqual(dBeta, dGsaBeta, 0.0001) _
					Or sRelease0 <> sGsaRelease0.ToUpper() _
					Or sRelease1 <> sGsaRelease1.ToUpper() _
					Or Not Utils.IsApproxEqual(dOffset0(0), dGsaOffset0(0), 0.0001) _
					Or Not Utils.IsApproxEqual(dOffset0(1), dGsaOffset0(1), 0.0001) _
					Or Not Utils.IsApproxEqual(dOffset0(2), dGsaOffset0(2), 0.0001) _
					Or Not Utils.IsApproxEqual(dOffset1(0), dGsaOffset1(0), 0.0001) _
					Or Not Utils.IsApproxEqual(dOffset1(1), dGsaOffset1(1), 0.0001) _
					Or Not Utils.IsApproxEqual(dOffset1(2), dGsaOffset1(2), 0.0001) Then
					m_sModified = m_sModified & iElem.ToString() & " "
					If m_dataBuffer.m_bExportElem Then
						' The entity is blanked before being set again under the same number.
						m_gsaObj.BlankElement(iElem)
					Else
						m_gsaObj.BlankMember(iElem)
					End If
				Else
					' Unchanged entities are not written and keep their number, which is still
					' returned for the Revit parameter.
					bExport = False
				End If
			End If
		End If

		If bExport Then
			If m_dataBuffer.m_bExportElem Then
				iElem = m_gsaObj.SetElem1d(iElem, iProp, sID, iTopoList, iOrNode, dBeta, sRelease0, sRelease1, dOffset0, dOffset1)
			Else
				iElem = m_gsaObj.SetMember(iElem, sName, iProp, sID, iTopoList, dRadius, iOrNode, dBeta, sRelease0, sRelease1, dOffset0, dOffset1, mem_type, mem_mat)
			End If
		End If

		Return iElem
	End Function

	''' <summary>
	''' Add 1D element (Beam and Column) to the GSA model
	''' </summary>
	''' <param name="familyComponent">Revit component</param>
	''' <param name="arrayPoints">X, Y ,Z for the point to export</param>
	''' <param name="iProp">Section property flag</param>
	''' <param name="sID"> Element unique ID</param>
	''' <param name="sName">Name of the element</param>
	''' <param name="dBeta">element orientation</param>
	''' <param name="sRelease0">Element start release</param>
	''' <param name="sRelease1">Element end release</param>
	''' <param name="dOffset0">Element start offset</param>
	''' <param name="dOffset1">Element end offset</param>
	''' <param name="bTranRel">Boolean for translation release</param>
	''' <param name="bProjectPlanHandle">Boolean for Analytical Projection  Plane</param>
	''' <param name="mem_type">(Optional) specifies member as beam or column</param>
	''' <param name="mem_mat">(Optional) specifies member as steel, concrete etc</param>
	Private Sub ExportElement_1D(ByRef familyComponent As FamilyInstance, ByRef arrayPoints As IList(Of XYZ), iProp As Integer, sID As String, sName As String, dBeta As Double, sRelease0 As String, sRelease1 As String, ByRef dOffset0 As Double(), ByRef dOffset1 As Double(), ByRef bTranRel As Boolean, ByRef bProjectPlanHandle As Boolean, Optional mem_type As GsaComUtil.MembType = GsaComUtil.MembType.None, Optional mem_mat As GsaComUtil.MembMat = GsaComUtil.MembMat.None)

		Dim dRadius As Double
		Dim iOrNode, memNo As Integer
		'select if we export to a member or to an element
		iOrNode = 0
		memNo = 0

		' Assume that the member or element do export is straight
		dRadius = 0.0

		Dim strMemDescription As [String] = ""
		'Export all the points of listOfPoints excepted the last one.
		For ct As Integer = 0 To arrayPoints.Count - 2
			Dim iTopoList As New List(Of Integer)
			' Obtained the point of the beam
			Dim points As XYZ = arrayPoints(ct)
			' GsaNodeAt is called without the grid flag, so these nodes are not grid nodes.
			iTopoList.Add(GsaNodeAt(points))
			points = arrayPoints(ct + 1)
			iTopoList.Add(GsaNodeAt(points))
			If (m_dataBuffer.m_bExportElem) Then
				memNo = Export1dElement(iProp, sID, sName, iTopoList, dRadius, iOrNode, dBeta, sRelease0, sRelease1, dOffset0, dOffset1)
			Else
				memNo = Export1dElement(iProp, sID, sName, iTopoList, dRadius, iOrNode, dBeta, sRelease0, sRelease1, dOffset0, dOffset1, mem_type, mem_mat)
			End If

			' Numbers are joined with "+", for example "15+16+17", and the caller writes them
			' to the instance.
			If (String.IsNullOrEmpty(strParam).Equals(True)) Then
				strParam = strParam & memNo.ToString()
			Else
				strParam = strParam & "+" & memNo.ToString()
			End If

			If (bTranRel) Then
				m_sBadTransRls = m_sBadTransRls & (memNo.ToString()) & " "
			End If

			If (bProjectPlanHandle = False) Then
				m_sBadProjPlane = m_sBadProjPlane & (memNo.ToString()) & " "
			End If
		Next

	End Sub

	''' <summary>
	''' add 1D arc to GSA model
	''' </summary>
	''' <param name="familyComponent">Revit component</param>
	''' <param name="arrayPoints">X, Y, Z for the points to export</param>
	''' <param name="iProp">Section propoerty flag</param>
	''' <param name="sID"> Element Unique ID</param>
	''' <param name="sName">Name of the element</param>
	''' <param name="dBeta">Element orientation</param>
	''' <param name="sRelease0">Element start release</param>
	''' <param name="sRelease1">Element end release</param>
	''' <param name="dOffset0">Element start offset</param>
	''' <param name="dOffset1">Element end offset</param>
	''' <param name="bTranRel">Boolean for translation release</param>
	''' <param name="bProjectPlanHandle"></param>
	''' <param name="mem_type">(Optional) specifies member as beam or column</param>
	''' <param name="mem_mat">(Optional) specifies member as either steel, concrete etc</param>
	Private Sub ExportElement_1D_Arc(ByRef familyComponent As FamilyInstance, ByRef arrayPoints As IList(Of XYZ), iProp As Integer, sID As String, sName As String, dBeta As Double, sRelease0 As String, sRelease1 As String, ByRef dOffset0 As Double(), ByRef dOffset1 As Double(), ByRef bTranRel As Boolean, ByRef bProjectPlanHandle As Boolean, Optional mem_type As GsaComUtil.MembType = GsaComUtil.MembType.None, Optional mem_mat As GsaComUtil.MembMat = GsaComUtil.MembMat.None)

		Dim dRadius As Double
		Dim iOrNode, memNo As Integer

		'select if we export to a member or to an element
		iOrNode = 0
		memNo = 0
		Dim iTopoList As New List(Of Integer)

		' Calculate of the Radius of the Arc.

		dRadius = 0.0

		If (m_dataBuffer.m_bExportElem) Then

			' On the analysis layer, the last point is the orientation node and is not part of
			' the topology.
			Dim geometPt As XYZ = arrayPoints(arrayPoints.Count - 1)

			' Obtained the point of the Arc end, middle and the middle again for cirlce
			iOrNode = GsaNodeAt(geometPt)

			For i1 As Integer = 0 To arrayPoints.Count - 3
				iTopoList = New List(Of Integer)
				' Obtained the point of the beam
				Dim iPt As XYZ = arrayPoints(i1)
				iTopoList.Add(GsaNodeAt(iPt))
				geometPt = arrayPoints(i1 + 1)
				iTopoList.Add(GsaNodeAt(geometPt))
				memNo = Export1dElement(iProp, sID, sName, iTopoList, dRadius, iOrNode, dBeta, sRelease0, sRelease1, dOffset0, dOffset1, mem_type, mem_mat)
				If (String.IsNullOrEmpty(strParam).Equals(True)) Then
					strParam = strParam & memNo.ToString()
				Else
					strParam = strParam & "+" & memNo.ToString()
				End If
			Next

			If (bTranRel) Then
				m_sBadTransRls = m_sBadTransRls & (memNo.ToString()) & " "
			End If

			If (bProjectPlanHandle = False) Then
				m_sBadProjPlane = m_sBadProjPlane & (memNo.ToString()) & " "
			End If

		Else

			Dim geometPt As XYZ = RevitUtil.GetArcPoint(arrayPoints)(0)

			' Obtained the point of the Arc end, middle and the middle again for cirlce
			iTopoList.Add(GsaNodeAt(geometPt))

			Dim geometPt2 As XYZ = RevitUtil.GetArcPoint(arrayPoints)(2)


			iTopoList.Add(GsaNodeAt(geometPt2))
			' An Arc member uses GetArcPoint index 1 as both the third topology node and the
			' orientation node, with radius 0.
			If (mem_type.Equals(GsaComUtil.MembType.Arc)) Then
				Dim geometPt1 As XYZ = RevitUtil.GetArcPoint(arrayPoints)(1)

				iOrNode = GsaNodeAt(geometPt1)
				Dim geometPt3 As XYZ = geometPt1
				iTopoList.Add(GsaNodeAt(geometPt3))
				dRadius = 0.0

			Else
				Dim geometPt1 As XYZ = arrayPoints(arrayPoints.Count - 1)

				' Obtained the point of the Arc end, middle and the middle again for cirlce
				iOrNode = GsaNodeAt(geometPt1)
				Dim geometPt3 As XYZ = geometPt1
				iTopoList.Add(GsaNodeAt(geometPt3))
				' The radius is the distance from the first topology point to the last array
				' point, divided by feet per metre, so it is always in metres; for example,
				' 16.4042 ft gives 5.0.
				dRadius = Math.Sqrt(Math.Pow(geometPt1.X - geometPt.X, 2) + Math.Pow(geometPt1.Y - geometPt.Y, 2) + Math.Pow(geometPt1.Z - geometPt.Z, 2)) / ConvertSItoRevit_Length
			End If

			memNo = Export1dElement(iProp, sID, sName, iTopoList, dRadius, iOrNode, dBeta, sRelease0, sRelease1, dOffset0, dOffset1, mem_type, mem_mat)
			If (String.IsNullOrEmpty(strParam).Equals(True)) Then
				strParam = strParam & memNo.ToString()
			Else
				strParam = strParam & "+" & memNo.ToString()
			End If
			If (bTranRel) Then
				m_sBadTransRls = m_sBadTransRls & (memNo.ToString()) & " "
			End If


			If bProjectPlanHandle = False Then
				m_sBadProjPlane = m_sBadProjPlane + memNo.ToString() + " "
			End If
		End If

	End Sub

	''' <summary>
	''' Assign GSA Section description to Revit element section property map shared parameter
	''' </summary>
	Private Sub AssignValueToRevitSharedParameter()
		Dim pEle As Element
		Dim pFm As FamilyInstance
		Dim sect As SymbolSection
		Dim iSect As Integer
		Dim skey As String

		' Only instances in m_selection are written back, using the same key as the export.
		For Each pEle In m_selection
			ProgressBar_elem.PerformStep()
			If TypeOf pEle Is FamilyInstance Then
				pFm = TryCast(pEle, FamilyInstance)
				If pFm IsNot Nothing Then
					If (StructuralType.Beam = pFm.StructuralType OrElse StructuralType.Column = pFm.StructuralType OrElse StructuralType.Brace = pFm.StructuralType) Then
						skey = MapKeyValue(pFm)

						' Assume that the key is not existing
						iSect = 0
						m_SymbolUidToSecNum.TryGetValue(skey, iSect)

						sect = Nothing
						m_SectionMap.TryGetValue(iSect, sect)

						If (sect IsNot Nothing) Then
							RevitUtil.SetSectionDetailTosharedParameter(pFm, sect, True)
						End If
					End If
				End If
			End If
		Next pEle
	End Sub

	Private Sub ExportSectionsToGsa()
		Dim i As Integer
		Dim nSect, nMat, nGsaMat As Integer
		Dim sName As String, sDesc As String, sComponent As String, sParamValue As String
		Dim sMat As String, sNote As String, sMsg As String, sPara As String
		Dim dim1 As Double, dArea, dPanelWidth, dLength, dThickness, dFlangeWidth, dOffset As Double
		Dim param As Autodesk.Revit.DB.Parameter
		Dim symbol As FamilySymbol
		Dim symsect As SymbolSection

		Dim bExportSection As Boolean
		Dim bExpSect As Boolean = False
		Dim bLibExp As Boolean = False

		ProgressBar_elem.Maximum = m_SectionMap.Count + m_nRvtObjs
		For i = 0 To m_SectionMap.Count - 1

			ProgressBar_elem.PerformStep()
			Dim iKey As Integer = m_SectionMap.Keys.Item(i)

			symsect = Nothing

			m_SectionMap.TryGetValue(iKey, symsect)

			If (symsect Is Nothing) Then
				Continue For
			End If


			Dim sUID As String = symsect.RevitSymboluid

			Dim usage As GsaComUtil.SectionUsage = symsect.Usage

			' Sections known only from the file have no Revit type id and are left as they
			' are.
			If (String.IsNullOrEmpty(sUID)) Then
				Continue For
			End If

			symbol = Nothing
			' GetElement with a string resolves a UniqueId.
			symbol = CType(m_dataBuffer.m_revitObj.ActiveUIDocument.Document.GetElement(sUID), FamilySymbol)
			If (symbol Is Nothing) Then
				Continue For
			End If

			sComponent = symbol.Category.Name & "-" + symbol.Family.Name + " " + symbol.Name

			sParamValue = ""
			sNote = ""
			nSect = symsect.GsaSecNum
			sName = ""
			nMat = MaterialNum(symsect.RvtMatID)
			sDesc = ""

			sMat = "ROLLED"

			dim1 = 0.0
			dArea = 0.0
			dPanelWidth = 0.0
			dLength = 0.0
			dThickness = 0.0
			dFlangeWidth = 0.0
			dOffset = 0.0

			bExportSection = True

			sMsg = "translated to"
			' The RTF colour code for the log line is \cf2 when the section is built from
			' dimensions and \cf6 for explicit sections.
			sPara = "\cf0 "
			bLibExp = False

			' Sources are tried in the user's priority order, and the first non-empty
			' description wins. Entries not listed here are ignored.
			For Each sItem As String In m_dataBuffer.m_Priority
				' Sesction property export follow the priority write by the user on the XML file.
				' First try by using the GSA mapping file.
				If sItem.Equals("Mapping Database") Then
					sDesc = m_gsaObj.RevitFamilyToSection(symbol.Name, symbol.Family.Name, usage)
					If (String.IsNullOrEmpty(sDesc) = False) Then Exit For
				End If

				' Try to obtained the value as Revit Parameter Type Name.
				If sItem.Equals("Type Name") Then
					param = symbol.Parameter(RevitUtil.SecBuilInParameter("Name"))

					' Check the parameter to see if it can provide any usefull information to try to match.
					If Not param Is Nothing Then
						sParamValue = RevitUtil.ParameterValueString(param)

						If Not sParamValue Is Nothing Or sParamValue <> "" Then
							sDesc = m_gsaObj.MatchDescription(sParamValue, GsaComUtil.SectionMatch_Flags.Match_CheckName)
							If (String.IsNullOrEmpty(sDesc) = False) Then
								Exit For
							End If
						End If
					End If
				End If

				' Revit type parameter Type Mark.
				If sItem.Equals("Type Mark") Then
					param = symbol.Parameter(RevitUtil.SecBuilInParameter("Marks"))

					' Check the parameter to see if it can provide any usefull information to try to match.
					If Not param Is Nothing Then
						sParamValue = RevitUtil.ParameterValueString(param)

						If Not sParamValue Is Nothing Or sParamValue <> "" Then
							sDesc = m_gsaObj.MatchDescription(sParamValue, GsaComUtil.SectionMatch_Flags.Match_CheckName)
							If (String.IsNullOrEmpty(sDesc) = False) Then
								Exit For
							End If
						End If
					End If
				End If

				' Revit type parameter Type Comments.
				If sItem.Equals("Type Comments") Then
					param = symbol.Parameter(RevitUtil.SecBuilInParameter("Comment"))

					' Check the parameter to see if it can provide any usefull information to try to match.
					If Not param Is Nothing Then
						sParamValue = RevitUtil.ParameterValueString(param)
						If Not sParamValue Is Nothing Or sParamValue <> "" Then
							sDesc = m_gsaObj.MatchDescription(sParamValue, GsaComUtil.SectionMatch_Flags.Match_CheckName)
							If (String.IsNullOrEmpty(sDesc) = False) Then
								Exit For
							End If
						End If
					End If
				End If

				' Revit type parameter Type Description.
				If sItem.Equals("Type Description") Then
					param = symbol.Parameter(RevitUtil.SecBuilInParameter("Description"))

					' Check the parameter to see if it can provide any usefull information to try to match.
					If Not param Is Nothing Then

						sParamValue = RevitUtil.ParameterValueString(param)
						If Not sParamValue Is Nothing Or sParamValue <> "" Then
							sDesc = m_gsaObj.MatchDescription(sParamValue, GsaComUtil.SectionMatch_Flags.Match_CheckName)
							If (String.IsNullOrEmpty(sDesc) = False) Then
								Exit For
							End If
						End If

					End If
				End If

				If sItem.Equals("GSA Shared Parameter") Then
					If (Not String.IsNullOrEmpty(symsect.GsaDesc)) Then

						sDesc = m_gsaObj.MatchDescription(symsect.GsaDesc, GsaComUtil.SectionMatch_Flags.Match_CheckName)

						If (Not String.IsNullOrEmpty(sDesc)) Then
							Exit For
						End If
					End If
				End If

			Next


			' If no source matched, the type name itself is tried.
			If (String.IsNullOrEmpty(sDesc)) Then
				sDesc = m_gsaObj.MatchDescription(symbol.Name, GsaComUtil.SectionMatch_Flags.Match_CheckName)
			End If


			If (String.IsNullOrEmpty(sDesc)) Then
				param = RevitUtil.ParameterFromName("Drop Panel Width", symbol.Parameters.ForwardIterator)

				If Not param Is Nothing Then
					dPanelWidth = param.AsDouble() * m_cfLenSections
				End If

				param = RevitUtil.ParameterFromName("Drop Panel Length", symbol.Parameters.ForwardIterator)
				If Not param Is Nothing Then
					dLength = param.AsDouble() * m_cfLenSections
				End If

				' For dimension of the object to exported.
				' Section of GSA will be Consistent with Revit Family symbol STD Family.
				' Precast Concrete Channel Section - CHT
				' Precast Concrete I-Beam - IT
				' Precast Concrete Rectangular beam - R
				param = RevitUtil.ParameterFromName("Ht", symbol.Parameters.ForwardIterator)
				If Not param Is Nothing Then
					dThickness = param.AsDouble() * m_cfLenSections
				End If

				' "h" is read after "Ht" and overrides it when both exist.
				param = RevitUtil.ParameterFromName("h", symbol.Parameters.ForwardIterator)
				If Not param Is Nothing Then
					dThickness = param.AsDouble() * m_cfLenSections
				End If

				param = RevitUtil.ParameterFromName("b", symbol.Parameters.ForwardIterator)
				If Not param Is Nothing Then
					dFlangeWidth = param.AsDouble() * m_cfLenSections
				End If

				param = RevitUtil.ParameterFromName("t", symbol.Parameters.ForwardIterator)
				If Not param Is Nothing Then
					dOffset = param.AsDouble() * m_cfLenSections
				End If

				' The templates are in section units; for example, "STD%R(mm)%600%300" for h =
				' 600 and b = 300. The '%' separators become spaces before writing.
				If dThickness > 0.0 And dFlangeWidth > 0.0 And dOffset > 0.0 Then
					' Instance Level
					sParamValue = "STD%RHS" & m_sSectionDim & "%" + dThickness.ToString() + "%" + dFlangeWidth.ToString() + "%" + dOffset.ToString() + "%" + dOffset.ToString()
					sDesc = m_gsaObj.MatchDescription(sParamValue, GsaComUtil.SectionMatch_Flags.Match_CheckDesc)
					sPara = "\cf2 "
				ElseIf dThickness > 0.0 And dFlangeWidth > 0.0 Then
					' Instance Level
					sParamValue = "STD%R" & m_sSectionDim & "%" + dThickness.ToString() + "%" + dFlangeWidth.ToString()
					sDesc = m_gsaObj.MatchDescription(sParamValue, GsaComUtil.SectionMatch_Flags.Match_CheckDesc)
					sPara = "\cf2 "
				ElseIf dFlangeWidth > 0.0 And dThickness <= 0.0 And dOffset <= 0.0 Then
					' Type Level
					If dPanelWidth <= 0.0 And dLength <= 0.0 Then
						sParamValue = "STD%C" & m_sSectionDim & "%" + dFlangeWidth.ToString()

						sDesc = m_gsaObj.MatchDescription(sParamValue, GsaComUtil.SectionMatch_Flags.Match_CheckDesc)
						sPara = "\cf2 "
					End If
				End If
			End If

			' Express section dimension. 

			If String.IsNullOrEmpty(sDesc) Then
				' As a last resort, an explicit section is written with only the area "A",
				' converted to section units squared.
				sDesc = "EXP"
				param = RevitUtil.ParameterFromName("A", symbol.Parameters.ForwardIterator)
				If Not param Is Nothing Then
					dArea = param.AsDouble() * m_cfLenSections * m_cfLenSections
				End If

				sPara = "\cf6 "
				bLibExp = True
			End If

			If String.IsNullOrEmpty(symsect.GsaSecName) Then
				sName = "Revit Prop '" + sComponent + "'"
			Else
				sName = symsect.GsaSecName
			End If

			sNote = symsect.uid
			' Spaces replace '%' on both sides so the descriptions compare the same way.
			sDesc = sDesc.Replace("%", " ")

			If m_gsaObj.SectionExists(nSect) Then
				' Compare the existing section with the Revit info.
				Dim sGsaDesc As String = "", sGsaSid As String = ""

				m_gsaObj.Section(nSect, sName, sGsaSid, nGsaMat, sGsaDesc)

				sGsaDesc = sGsaDesc.Replace("%", " ")
				' Only the material number and description are compared, so a name change
				' alone does not update the section.
				If nMat <> nGsaMat Or sDesc <> sGsaDesc Then
					sMsg = "updated"
					m_sModified = m_sModified & (nSect.ToString()) & " "
				Else
					bExportSection = False
				End If

			End If

			If bExportSection Then

				' These are stored back so AssignValueToRevitSharedParameter writes the final
				' description and name.
				symsect.GsaDesc = sDesc

				symsect.GsaSecName = sName

				nSect = m_gsaObj.SetSection(nSect, sName, sNote, symsect.Usage, nMat, sDesc, sMat, dim1, dArea, m_bNameMap, m_bDescMap)
				If bLibExp = True Then
					Me.AppendRtf(sPara + "'" + sComponent + "' - equivalent GSA section not found\cf0  - " + sMsg + " 'Explicit' section (Area only)\par")
					bExpSect = True
				Else
					Me.AppendRtf(sPara + "'" + sComponent + "' - " + sMsg + " GSA section " & nSect.ToString() & " '" & sDesc & "'\cf0 \par")
				End If

			End If

			m_SectionMap.Item(iKey) = symsect

		Next

		ProgressBar_elem.Value = 0

		If bExpSect Then
			Me.AppendRtf("\cf2 Note that the GSA section description may be entered in the family symbol 'Type Comments' field;\cf0 \par")
			Me.AppendRtf("\cf2 'Pellenex Revit families' can provide better section translation between Revit and GSA. \cf0 \par")
		End If

	End Sub

	''' <summary>
	''' Decode the symbol description.
	''' </summary>
	''' <param name="symbol"></param>
	''' <returns></returns>
	''' <remarks></remarks>
	Private Function DecodeSymbolSTD(ByRef symbol As FamilySymbol) As [String]
		Dim parSectionType As Autodesk.Revit.DB.Parameter = Nothing
		parSectionType = RevitUtil.ParameterFromName("GsaShape", symbol.Parameters.ForwardIterator)

		Dim strDesc As String = ""
		If parSectionType Is Nothing Then
			Return strDesc
		End If

		Dim sectionType As String = parSectionType.AsString()

		Select Case sectionType
			Case "GI", "I"

				strDesc = GetDescSTD_I(symbol)
			Case "CH"
				strDesc = GetDescSTD_CH_RHS(symbol, False)
			Case "CHS"

				strDesc = GetDescSTD_CHS(symbol)
			Case "RHS"

				strDesc = GetDescSTD_CH_RHS(symbol, True)
			Case "R"
				strDesc = GetDescSTD_R(symbol)
		End Select

		Return strDesc
	End Function

	''' <summary>
	''' Return the key of the section map for the given Revit element
	''' </summary>
	''' <param name="familyComponent">Revit Element</param>
	''' <returns>Key made of the section usage and the GSA section description or name, or the symbol unique id</returns>
	Public Function MapKeyValue(ByRef familyComponent As FamilyInstance) As String
		Dim symbolLabel As String = ""
		' This must give the same key that MapProperties built for the same instance. Any
		' change to the key rules there has to be mirrored here, or lookups miss and the
		' instance is not exported.
		Dim key As String = RevitUtil.KeyForMap(familyComponent)
		symbolLabel = familyComponent.Symbol.UniqueId

		If (m_bDescMap) Then
			Dim str As String = RevitUtil.FindGSASectionDesc(familyComponent)
			If (Not String.IsNullOrEmpty(str)) Then
				symbolLabel = RevitUtil.FormatMapKey(key + str)
			End If
		End If

		If m_bNameMap Then
			Dim str As String = RevitUtil.FindGSASectionName(familyComponent)
			If (Not String.IsNullOrEmpty(str)) Then
				symbolLabel = RevitUtil.FormatMapKey(key + str)
			End If
		End If

		Return symbolLabel

	End Function

	'Get the description for an I section
	Private Function GetDescSTD_I(ByRef symbol As FamilySymbol) As String
		Dim strOutPut As String = ""
		Dim param As Autodesk.Revit.DB.Parameter = Nothing
		Dim dD, dWTtop, dWTbot, dTT, dTB, dT As Double

		dD = 0.0
		dWTtop = 0.0
		dWTbot = 0.0
		dTT = 0.0
		dTB = 0.0
		dT = 0.0

		param = RevitUtil.ParameterFromName("D", symbol.Parameters.ForwardIterator)
		If Not param Is Nothing Then
			dD = Math.Round(param.AsDouble() * m_cfLenSections, 4)
		End If

		param = RevitUtil.ParameterFromName("Wt", symbol.Parameters.ForwardIterator)
		If Not param Is Nothing Then
			dWTtop = Math.Round(param.AsDouble() * m_cfLenSections, 4)
		End If

		param = RevitUtil.ParameterFromName("Wb", symbol.Parameters.ForwardIterator)
		If Not param Is Nothing Then
			dWTbot = Math.Round(param.AsDouble() * m_cfLenSections, 4)
		End If

		param = RevitUtil.ParameterFromName("Tt", symbol.Parameters.ForwardIterator)
		If Not param Is Nothing Then
			dTT = Math.Round(param.AsDouble() * m_cfLenSections, 4)
		End If

		param = RevitUtil.ParameterFromName("Tb", symbol.Parameters.ForwardIterator)
		If Not param Is Nothing Then
			dTB = Math.Round(param.AsDouble() * m_cfLenSections, 4)
		End If

		param = RevitUtil.ParameterFromName("t", symbol.Parameters.ForwardIterator)
		If Not param Is Nothing Then
			dT = Math.Round(param.AsDouble() * m_cfLenSections, 4)
		End If

		strOutPut = String.Format("STD%GI%{0:g}%{1:g}%{2:g}%{3:g}%{4:g}%{5:g}", dD, dWTtop, dWTbot, dTT, dTB, dT)


		Return strOutPut
	End Function

	''' <summary>
	''' Provide the GSA Description used for Section. 
	''' D, W, t, T for channel or rectangular hollow section
	''' </summary>
	''' <param name="symbol"></param>
	''' <returns>String of the STD CH or RHS symbol</returns>
	Private Function GetDescSTD_CH_RHS(ByRef symbol As FamilySymbol, isRHS As Boolean) As String
		Dim strOutPut As [String] = ""
		Dim param As Autodesk.Revit.DB.Parameter = Nothing
		Dim D, W, tWeb, tFlange As Double

		D = 0.0
		tFlange = 0.0
		tWeb = 0.0
		W = 0.0

		param = RevitUtil.ParameterFromName("D", symbol.Parameters.ForwardIterator)
		If Not param Is Nothing Then
			D = Math.Round(param.AsDouble() * m_cfLenSections, 4)
		End If

		param = RevitUtil.ParameterFromName("W", symbol.Parameters.ForwardIterator)
		If Not param Is Nothing Then
			W = Math.Round(param.AsDouble() * m_cfLenSections, 4)
		End If

		param = RevitUtil.ParameterFromName("t", symbol.Parameters.ForwardIterator)
		If Not param Is Nothing Then
			tWeb = Math.Round(param.AsDouble() * m_cfLenSections, 4)
		End If

		param = RevitUtil.ParameterFromName("T", symbol.Parameters.ForwardIterator)
		If Not param Is Nothing Then
			tFlange = Math.Round(param.AsDouble() * m_cfLenSections, 4)
		End If

		If (isRHS) Then
			strOutPut = String.Format("STD%RHS%{0:g}%{1:g}%{2:g}%{3:g}", D, W, tWeb, tFlange)
		Else
			strOutPut = String.Format("STD%CH%{0:g}%{1:g}%{2:g}%{3:g}", D, W, tWeb, tFlange)
		End If

		Return strOutPut

	End Function

	''' <summary>
	''' Retrun only the outside diameter (D) and the thickness (T)
	''' </summary>
	''' <param name="symbol"></param>
	''' <returns>STD CHS symbol</returns>
	Private Function GetDescSTD_CHS(ByRef symbol As FamilySymbol) As String
		Dim strOutPut As [String] = ""
		Dim param As Autodesk.Revit.DB.Parameter = Nothing
		Dim D, T As Double

		D = 0.0
		T = 0.0

		param = RevitUtil.ParameterFromName("D", symbol.Parameters.ForwardIterator)
		If Not param Is Nothing Then
			D = Math.Round(param.AsDouble() * m_cfLenSections, 4)
		End If

		param = RevitUtil.ParameterFromName("T", symbol.Parameters.ForwardIterator)
		If Not param Is Nothing Then
			T = Math.Round(param.AsDouble() * m_cfLenSections, 4)
		End If

		strOutPut = String.Format("STD%CHS%{0:g}%{1:g}", D, T)

		Return strOutPut
	End Function

	''' <summary>
	''' Retrun only the depth (D) and the thickness (T)
	''' </summary>
	''' <param name="symbol"></param>
	''' <returns>STD R symbol</returns>
	Private Function GetDescSTD_R(ByRef symbol As FamilySymbol) As String
		Dim strOutPut As [String] = ""
		Dim param As Autodesk.Revit.DB.Parameter = Nothing
		Dim D, t As Double

		D = 0.0
		t = 0.0

		param = RevitUtil.ParameterFromName("D", symbol.Parameters.ForwardIterator)
		If Not param Is Nothing Then
			D = Math.Round(param.AsDouble() * m_cfLenSections, 4)
		End If

		param = RevitUtil.ParameterFromName("T", symbol.Parameters.ForwardIterator)
		If Not param Is Nothing Then
			t = Math.Round(param.AsDouble() * m_cfLenSections, 4)
		End If

		strOutPut = [String].Format("STD%R%{0:g}%{1:g}", D, t)

		Return strOutPut
	End Function


	''' <summary>
	''' Export the Revit floor and wall types as GSA 2D element properties.
	''' The thickness of the type is used as the property thickness.
	''' </summary>
	Private Sub Export2dPropsToGsa()
		Dim dThick As Double
		Dim eType As GsaComUtil.ElemType
		Dim nPropId As Integer
		Dim sComponentKey As String
		Dim symProp As Symbol2dProp

		' The properties are written in the order of the numbers MapProperties reserved for the areas.
		For Each symProp In m_list2dSymbols.Values.OrderBy(Function(p) p.GsaPropNum)
			' Types that are neither floor nor wall keep a thickness of 1.0 and the Slab type.
			dThick = 1.0
			eType = GsaComUtil.ElemType.Slab
			sComponentKey = "Revit Type -"

			If TypeOf symProp.symbol Is FloorType Then
				Dim flType As FloorType = CType(symProp.symbol, FloorType)
				' The thickness is in output length units; for example, 0.656 ft becomes 0.2 m
				' in metric.
				dThick = flType.Parameter(BuiltInParameter.FLOOR_ATTR_DEFAULT_THICKNESS_PARAM).AsDouble() * m_cfLenLarge
				eType = GsaComUtil.ElemType.Slab
				sComponentKey = sComponentKey & "Floors - "
			ElseIf TypeOf symProp.symbol Is WallType Then
				Dim wType As WallType = CType(symProp.symbol, WallType)
				dThick = wType.Parameter(BuiltInParameter.WALL_ATTR_WIDTH_PARAM).AsDouble() * m_cfLenLarge
				eType = GsaComUtil.ElemType.Wall
				sComponentKey = sComponentKey & "Walls - "
			End If

			sComponentKey = sComponentKey & symProp.symbol.Name
			nPropId = m_gsaObj.Set2dProp(sComponentKey, dThick, eType)

			Me.AppendRtf(sComponentKey & " exported to 2d Property " & nPropId.ToString() & "\par")
		Next
	End Sub

	''' <summary>
	''' Export Revit material database to GSA materials
	''' </summary>
	Private Sub ExportMaterialsToGsa()
		Dim i, nMat As Integer
		Dim strGsaUnit(8) As String
		Dim revitMat As Material
		Dim materialShearModulus, materialPoisson, materialYoungModulus, materialDensity As Double
		Dim materialThermalCoeff, materialStrengthFc, materialStrengthFy As Double
		Dim materialDampingRatio, materialMinYieldStrength, materialMinTensileStrength As Double
		Dim gsaYoungModulus, gsaPoisson, gsaShearModulus, gsaDensity As Double
		Dim gsaThermalCoeff, gsaStrengthFy, gsaStrengthFc, gsaDampingRatio As Double

		Dim sMatUid As String, sRevitMatName As String
		Dim sMatName As String, sMatType As String

		' Stress,accel - (N, m, kg, s, Celcius,N/m^2,m/s^2)
		strGsaUnit(0) = "UNIT_DATA,FORCE,N"
		strGsaUnit(1) = "UNIT_DATA,LENGTH,m"
		strGsaUnit(2) = "UNIT_DATA,DISP,m"
		strGsaUnit(3) = "UNIT_DATA,SECTION,m"
		strGsaUnit(4) = "UNIT_DATA,MASS,Rvt_mass,1"
		strGsaUnit(5) = "UNIT_DATA,TIME,s"
		strGsaUnit(6) = "UNIT_DATA,TEMP,°C"
		strGsaUnit(7) = "UNIT_DATA,STRESS,Rvt_strs,0.3048"
		strGsaUnit(8) = "UNIT_DATA,ACCEL,m/s²"
		' Material values go in under this temporary unit set. SetGsaModelUnits at the end
		' restores the model units, so that call must stay after the loop.
		m_gsaObj.SetGsaTemporaryUnitsMaterial(strGsaUnit)

		ProgressBar_elem.Maximum = m_listMaterials.Count + m_nRvtObjs

		For i = 0 To m_listMaterials.Count - 1
			ProgressBar_elem.PerformStep()

			sMatUid = m_listMaterials.Values.Item(i)

			If (String.IsNullOrEmpty(sMatUid)) Then
				Continue For
			End If

			' The stored value is resolved as a Revit UniqueId through GetElement.
			revitMat = CType(m_dataBuffer.m_revitObj.ActiveUIDocument.Document.GetElement(sMatUid), Material)
			If (revitMat Is Nothing) Then
				Continue For
			End If
			nMat = m_listMaterials.Keys.Item(i)
			sRevitMatName = revitMat.Name
			sMatName = sRevitMatName
			sMatType = "MT_UNDEF"

			materialYoungModulus = 0.0
			materialPoisson = 0.0
			materialShearModulus = 0.0
			materialDensity = 0.0
			materialThermalCoeff = 0.0
			materialStrengthFy = 0.0
			materialStrengthFc = 0.0
			materialMinYieldStrength = 0.0
			materialMinTensileStrength = 0.0
			materialDampingRatio = 0.0

			' bExport becomes True only after an isotropic structural asset has been read, so
			' materials without one are never written.
			Dim bExport As Boolean = False
			Dim bAccept As Boolean = True
			Dim sMsg As String = "translated to"
			Dim AssetID As ElementId = revitMat.StructuralAssetId
			If AssetID <> ElementId.InvalidElementId Then
				Dim pE As Autodesk.Revit.DB.PropertySetElement = TryCast(m_dataBuffer.m_revitObj.ActiveUIDocument.Document.GetElement(AssetID), Autodesk.Revit.DB.PropertySetElement)

				If Not pE Is Nothing Then
					Dim SAsset As StructuralAsset = pE.GetStructuralAsset()

					' Non-isotropic materials are reported as not translated.
					If (SAsset.Behavior = StructuralBehavior.Isotropic) Then
						Dim uni As Units = m_dataBuffer.m_revitObj.ActiveUIDocument.Document.GetUnits()
						Dim sac As StructuralAssetClass = SAsset.StructuralAssetClass

						materialPoisson = SAsset.PoissonRatio.X
						materialYoungModulus = SAsset.YoungModulus.X
						materialThermalCoeff = SAsset.ThermalExpansionCoefficient.X
						materialDensity = SAsset.Density * 35.31
						materialShearModulus = SAsset.ShearModulus.X
						' The ratio becomes a percentage; for example, 0.05 becomes 5.
						materialDampingRatio = SAsset.DampingRatio * 100
						materialStrengthFy = 0.0
						materialStrengthFc = 0.0

						If sac = Autodesk.Revit.DB.StructuralAssetClass.Metal Then
							' Metals supply minimum yield and tensile strength; concrete uses
							' its compression strength for both.
							materialStrengthFy = SAsset.MinimumYieldStress
							materialStrengthFc = SAsset.MinimumTensileStrength
							sMatType = "MT_STEEL"
						ElseIf sac = Autodesk.Revit.DB.StructuralAssetClass.Concrete Then
							materialStrengthFy = SAsset.ConcreteCompression
							materialStrengthFc = SAsset.ConcreteCompression
							sMatType = "MT_CONCRETE"
						End If
						bExport = True
					Else
						' Material is not isotropic
						bAccept = False
					End If
				End If

			End If

			'Can export most of the data
			If (bAccept) Then

				If (m_gsaObj.MaterialExists(nMat)) Then
					Dim strDn As String = ""
					Dim strCod As String = ""

					m_gsaObj.Material(nMat, sMatName, strDn, strCod, gsaYoungModulus, gsaPoisson, gsaShearModulus, gsaDensity, gsaThermalCoeff, gsaStrengthFy, gsaStrengthFc, materialMinYieldStrength, materialMinTensileStrength, gsaDampingRatio)

					' Values are compared to 0.0001. Strengths are not compared, so a strength
					' change alone does not update the material.
					If sMatType <> strDn _
					Or Not Utils.IsApproxEqual(materialYoungModulus, gsaYoungModulus, 0.0001) _
					Or Not Utils.IsApproxEqual(materialPoisson, gsaPoisson, 0.0001) _
					Or Not Utils.IsApproxEqual(materialDensity, gsaDensity, 0.0001) _
					Or Not Utils.IsApproxEqual(materialThermalCoeff, gsaThermalCoeff, 0.0001) _
					Or Not Utils.IsApproxEqual(materialShearModulus, gsaShearModulus, 0.0001) _
					Or Not Utils.IsApproxEqual(materialDampingRatio, gsaDampingRatio, 0.0001) Then
						sMsg = "updated"
						m_sModified = m_sModified & (nMat.ToString()) & " "
					Else
						bExport = False
					End If
				End If
				If (bExport) Then
					nMat = m_gsaObj.SetMaterial(nMat, sMatName, sMatUid, sMatType, materialYoungModulus, materialPoisson, materialShearModulus, materialDensity, materialThermalCoeff, materialStrengthFy, materialStrengthFc, materialMinYieldStrength, materialMinTensileStrength, materialDampingRatio)
					Me.AppendRtf("'" + sRevitMatName + "' - " + sMsg + " GSA material " & (nMat.ToString() & "\par"))
				End If

			Else
				Me.AppendRtf("\cf6 '" & sRevitMatName & "' not translated\cf0 \par")
			End If
		Next

		m_gsaObj.SetGsaModelUnits(m_units)
	End Sub

	''' <summary>
	''' Add Revit node object to GSA. 
	''' If the node is a grid node the bGrid flag must be set to true
	''' </summary>
	''' <param name="point">Node coordinates</param>
	''' <param name="bIsGrdNode">Flag for grid node</param>
	''' <param name="iGrid">Grid Line ID </param>
	''' <remarks></remarks>
	Private Function GsaNodeAt(ByRef point As XYZ, Optional bIsGrdNode As Boolean = False, Optional iGrid As Integer = 0) As Integer
		Dim iNode As Integer = 0
		Dim dX, dY, dZ As Double

		' Coordinates always go to NodeAt in metres, whatever the display units; for example,
		' 10 ft becomes 3.048.
		dX = point.X / ConvertSItoRevit_Length
		dY = point.Y / ConvertSItoRevit_Length
		dZ = point.Z / ConvertSItoRevit_Length

		' CoincidenceTol is passed so that nearby points can resolve to the same node.
		iNode = m_gsaObj.NodeAt(dX, dY, dZ, CoincidenceTol)

		If bIsGrdNode Then
			m_gsaObj.SetGridNode(iNode, iGrid)
			' This counts calls, so a node reached twice is counted twice in the grid-node
			' figure in the log.
			m_nGrdNodes += 1
		End If
		Return iNode
	End Function

	Private Sub ExportToGsaLogForm_Activated(sender As Object, e As System.EventArgs) Handles Me.Activated
		' Activated fires every time the form regains focus, so this flag makes the export run
		' only once.
		If (m_bDone = False) Then

			m_bDone = True
			' The buttons are disabled so the log cannot be saved and the form cannot be
			' closed while the export runs.
			saveLogButton.Enabled = False
			closeButton.Enabled = False
			' A failed export still closes the GSA file and leaves the log usable.
			Try
				GsaExport()
			Catch ex As Exception
				m_gsaObj.GsaCloseFile()
				Throw
			Finally
				saveLogButton.Enabled = True
				closeButton.Enabled = True
			End Try
		End If
	End Sub

End Class
