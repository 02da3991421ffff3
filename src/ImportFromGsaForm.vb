' Wizard form that opens a GSA model, lets the user edit the section-to-family mapping database,
' and maps each GSA section to a Revit framing or column type. Choosing a file enables the
' settings page. m_iCount tracks the page: the first Next fills the mapping tables and the
' unmapped-section grid, and the second saves those edits, reads the sections into m_descMap,
' lists loaded Revit types, loads or builds families and fills the section grid. Finish writes the
' grid choices back into m_descMap and the chosen list's entities into m_listEntities. Tables
' imported from CSV are saved by a BackgroundWorker while the mapping page is locked.
Imports System.ComponentModel
Imports System.Threading
Imports Autodesk.Revit

Public Class ImportFromGsaForm
    ''' <summary>
    ''' Result of the last background table save. It is set True at the start of each worker run and
    ''' False if the write throws, and bw_RunWorkerCompleted reads it to choose the label text and
    ''' colour.
    ''' </summary>
    Public bImportOk As Boolean
    ''' <summary>
    ''' Which table the current background save belongs to, set by EnableDisableImport. True sends
    ''' the result to the framing label and False to the column label.
    ''' </summary>
    Public bImportFraming As Boolean
    ''' <summary>
    ''' Worker of the most recent CSV-import save. UpdateFraming and UpdateColumn each replace it
    ''' with a new instance, and the DoWork handlers read its cancellation flag.
    ''' </summary>
    Private bw As System.ComponentModel.BackgroundWorker
    ''' <summary>
    ''' Wrapper around the opened GSA model. Every query on sections, lists, entities, units and the
    ''' mapping database path goes through it.
    ''' </summary>
    Public m_gsaObj As Pellenex.Gsa.DotNetHelpers.GsaComUtil
    ''' <summary>
    ''' Calling object that receives the chosen file name, the log file name and the offset and
    ''' alignment options.
    ''' </summary>
    Public m_ImportFromGsa As ImportFromGsa
    ''' <summary>
    ''' Revit application, left Nothing by the constructor. It must be assigned before a file is
    ''' chosen, because the path handler reads the active document's display units through it.
    ''' </summary>
    Public m_revitObj As Autodesk.Revit.UI.UIApplication
    ''' <summary>
    ''' Loaded framing types. The key is the type's map key (a UniqueId, or the key left by a load
    ''' call in LoadSymbolsFromSections) and the value is the display text "Family&gt;Type". The
    ''' values fill the section grid dropdowns, and FinishButton_Click looks a chosen text up here
    ''' to recover its key.
    ''' </summary>
    Public m_listLoadedFramingSymbols As SortedList(Of String, String)
    ''' <summary>
    ''' Same shape as the framing list, for structural column types.
    ''' </summary>
    Public m_listLoadedColumnSymbols As SortedList(Of String, String)
    ''' <summary>
    ''' Section data keyed by GSA section number. SortedList keeps the keys ascending, and the loops
    ''' that index Keys by position rely on that order.
    ''' </summary>
    Public m_descMap As New SortedList(Of Integer, SymbolSection)
    ''' <summary>
    ''' GSA list name to list number. Two lists with the same name leave only the higher number,
    ''' because ReadGsaLists writes them in ascending order.
    ''' </summary>
    Public m_listGSALists As SortedList(Of String, Integer)
    ''' <summary>
    ''' Entity numbers of the list chosen on Finish. It stays empty unless the list option is
    ''' selected.
    ''' </summary>
    Public m_listEntities As List(Of Integer)
    Public m_bSync As Boolean
    ''' <summary>
    ''' Wizard page counter: 0 is settings, 1 the mapping tables and 2 the section grid. Next adds
    ''' one and Back subtracts one, and the Next handler does page work only when the counter
    ''' reaches 1 or 2.
    ''' </summary>
    Public m_iCount As Integer
    ''' <summary>
    ''' Mirrors the radio buttons: True whenever rbPreLoaded is not checked. It is passed to
    ''' RevitUtil.LoadFamilySymbol for each section.
    ''' </summary>
    Public m_bOverRide As Boolean
    ''' <summary>
    ''' Row counts of the two mapping grids when they were last filled or saved through btnUpdate. A
    ''' different count on Cancel triggers the save prompt.
    ''' </summary>
    Public m_iColMapCount As Integer
    Public m_iFramingMapCount As Integer


    ''' <summary>
    ''' Builds the form with empty collections and default choices. The caller must set m_revitObj
    ''' afterwards. Next stays disabled until a file that exists has been opened and EnableControls
    ''' has run.
    ''' </summary>
    Public Sub New(ByRef callingClass As ImportFromGsa)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' One wrapper is created per form. The model itself is opened only when a path is chosen.
        m_gsaObj = New Pellenex.Gsa.DotNetHelpers.GsaComUtil()
        m_ImportFromGsa = callingClass
        m_revitObj = Nothing
        m_listLoadedFramingSymbols = New SortedList(Of String, String)
        m_listLoadedColumnSymbols = New SortedList(Of String, String)
        m_descMap = New SortedList(Of Integer, SymbolSection)
        m_listGSALists = New SortedList(Of String, Integer)
        m_listEntities = New List(Of Integer)
        m_bSync = False
        m_bOverRide = False

        ' rbPreLoaded is checked after the override button is cleared, so its handler leaves
        ' m_bOverRide False, the same value set above.
        rbOverRide.Checked = False
        rbPreLoaded.Checked = True

        ' Index 0 selects the first designer item of each box. The texts of cbVer and cbInc are
        ' later passed to the section usage tests in LoadDBAndMap and LoadSymbolsFromSections.
        cbVer.SelectedIndex = 0
        cbHoz.SelectedIndex = 0
        cbInc.SelectedIndex = 0
        lblcolumnImport.ForeColor = System.Drawing.Color.Green
        lblImortFraming.ForeColor = System.Drawing.Color.Green
        lblcolumnImport.Visible = False
        lblImortFraming.Visible = False
        ' Next stays off until a readable file has been opened; EnableControls turns it on.
        Me.WizardControl1.NextButtonEnabled = False
    End Sub

    ''' <summary>
    ''' The dialog only sets the text box. The file is opened by the TextChanged handler, which this
    ''' assignment raises.
    ''' </summary>
    Private Sub gsaFileDlgButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles gsaFileDlgButton.Click
        Dim ofd As OpenFileDialog = New OpenFileDialog
        ofd.Title = "Open GSA file"
        ofd.DefaultExt = "*.gwb"
        ofd.Filter = "GSA Files (*.gwb)|*.gwb"

        If ofd.ShowDialog() = Windows.Forms.DialogResult.OK Then
            gsaFilenameTextBox.Text = ofd.FileName
        End If
    End Sub

    ''' <summary>
    ''' Runs on every edit of the path box, so typing reaches the open call only once the text names
    ''' an existing file. The handler then opens the model, stores the model and log names on the
    ''' caller, sets units and enables the settings controls.
    ''' </summary>
    Private Sub gsaFilenameTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles gsaFilenameTextBox.TextChanged
        If (System.IO.File.Exists(Me.gsaFilenameTextBox.Text) = False) Then
            Return
        End If

        Me.Cursor = Cursors.WaitCursor

        ' save the path and open the file
        Dim sGsaFile As String = Me.gsaFilenameTextBox.Text
        Me.Cursor = Cursors.WaitCursor
        ' All later section, list, grid plane and entity queries read the file opened here.
        m_gsaObj.GsaOpenFile(sGsaFile)

        m_ImportFromGsa.m_sGsaFileName = sGsaFile
        ' The log file name is the model path with its extension changed to rtf.
        m_ImportFromGsa.m_sLogFileName = DotNetHelpers.Utils.ChangeFileExt(sGsaFile, "rtf")

        Me.GroupBox_ImportFrom.Enabled = True
        ' check active units, if ft use m
        If m_revitObj.ActiveUIDocument.Document.DisplayUnitSystem = DB.DisplayUnit.IMPERIAL Then
            ' Imperial display units in the active Revit document select feet for the wrapper; any
            ' other unit system gives metres.
            m_gsaObj.RevitUnits = DotNetHelpers.GsaComUtil.Units.GsaUnitFt
        Else
            m_gsaObj.RevitUnits = DotNetHelpers.GsaComUtil.Units.GsaUnitM
        End If

        ' EnableControls reads the file's grid planes and lists, so it must follow GsaOpenFile.
        Me.EnableControls()
        ' Each layer option is offered only if the file has entities of that kind: members for the
        ' design layer, elements for the analysis layer.
        Me.RadioButton_DesLayer.Enabled = Me.IsMemberList()
        Me.RadioButton_AnalLayer.Enabled = Me.IsAnalysisList()

        ' The design layer is preferred when members exist. Otherwise the analysis button is
        ' checked even if it was just disabled. Checking either button raises
        ' RadioButton_DesLayer_CheckedChanged.
        If Me.IsMemberList() Then
            Me.RadioButton_DesLayer.Checked = True
        Else
            Me.RadioButton_AnalLayer.Checked = True
        End If

        Me.Refresh()

        Me.Cursor = Cursors.Arrow
    End Sub

    ''' <summary>
    ''' Enables the level, list and vertical member groups once a file is open, reads the file's
    ''' lists and turns on Next.
    ''' </summary>
    Private Sub EnableControls()
        ' At present all we need to do is...
        Me.GroupBox_Levels.Enabled = True
        ' With no more than one grid plane the level option is forced. With more, the grid plane
        ' option is only made available, not selected.
        Dim gridPlanePresent As Boolean = GridPlanesPresent()
        If gridPlanePresent = False Then
            Me.RadioButton_UseLevels.Checked = True
            Me.RadioButton_UseGridPlane.Checked = False
        Else
            Me.RadioButton_UseGridPlane.Enabled = True
        End If

        ' Lists are read before their group is enabled, so the list handlers find m_listGSALists
        ' filled for this file.
        ReadGsaLists()
        Me.GroupBox_lists.Enabled = True
        Me.GroupBox_VerticalMembers.Enabled = True

        Me.WizardControl1.NextButtonEnabled = True
        Me.WizardControl1.NextButtonEnabled = True
    End Sub

    ''' <summary>
    ''' Scans section numbers from 1 to the highest in the file and stores each existing section
    ''' that has a description in m_descMap, keyed by its number. For example, a highest number of 5
    ''' with sections 2 and 4 described gives keys 2 and 4 and two progress steps.
    ''' </summary>
    Private Function GetSectionDetails() As Integer

        Dim i, iHighestSection As Integer
        Dim revitFamilyName, typeName, kMapKey, desc As String

        iHighestSection = m_gsaObj.HighestSection()
        ' A file with no sections leaves m_descMap untouched and the progress bar hidden.
        If 0 = iHighestSection Then
            Return 0
        End If

        Me.ProgressBar_SectionMapping.Visible = True
        ' The range is twice the highest section number because this loop steps once per stored
        ' section and LoadSymbolsFromSections steps once per m_descMap entry. For example, 5
        ' sections give a maximum of 10, and at most 10 steps are taken.
        Me.ProgressBar_SectionMapping.Maximum = 2 * iHighestSection
        Me.Label_ProgressMessage.Text = "Reading Sections.This may take several minutes..."
        Me.Label_ProgressMessage.Visible = True
        Me.Refresh()

        ' These strings are reset once and then passed to Section for every section number.
        revitFamilyName = ""
        typeName = ""
        kMapKey = ""
        desc = ""
        Dim iGsaSecNum As Integer = 0
        For i = 1 To iHighestSection
            With m_gsaObj
                ' AndAlso means Section is only asked about numbers that exist.
                If (.SectionExists(i) AndAlso .Section(i, revitFamilyName, kMapKey, iGsaSecNum, desc)) Then
                    ' Sections without a description are not added, so they take no part in the
                    ' mapping or the grid.
                    If (String.IsNullOrEmpty(desc)) Then
                        Continue For
                    End If
                    Me.ProgressBar_SectionMapping.PerformStep()
                    ' if found then add id, mapKey and revitSymbol to list
                    Dim revitSymbol As SymbolSection = New SymbolSection(revitFamilyName, desc)
                    ' The map key read from the file is normalised with FormatMapKey before it is
                    ' stored. Writing by key i replaces any entry from an earlier visit to this
                    ' page instead of adding a second one.
                    revitSymbol.GsaSecNum = i
                    revitSymbol.uid = RevitUtil.FormatMapKey(kMapKey)
                    m_descMap(i) = revitSymbol
                End If
            End With
        Next
    End Function

    ''' <summary>
    ''' Collects every loaded family type in the structural framing and structural column categories
    ''' of the active document into the two loaded-symbol lists, keyed by UniqueId.
    ''' </summary>
    Private Sub ListLoadedSymbols()
        Me.Label_ProgressMessage.Text = "Enumerating Families.This may take several minutes..."
        Me.Refresh()

        Dim filter1 As New DB.ElementCategoryFilter(DB.BuiltInCategory.OST_StructuralFraming)
        Dim filter2 As New DB.ElementCategoryFilter(DB.BuiltInCategory.OST_StructuralColumns)
        ' The OR filter lets one collector pass cover both categories.
        Dim filter As New DB.LogicalOrFilter(filter2, filter1)
        Dim coll As New DB.FilteredElementCollector(m_revitObj.ActiveUIDocument.Document)
        coll.WherePasses(filter)

        Dim fiter As IEnumerator(Of DB.Element) = coll.GetEnumerator()
        fiter.Reset()
        While fiter.MoveNext()
            ' The collector also returns placed instances; only types (FamilySymbol) are kept.
            If (TypeOf fiter.Current Is DB.FamilySymbol) Then
                Dim symbol As DB.FamilySymbol = CType(fiter.Current, DB.FamilySymbol)
                If Not (symbol Is Nothing) Then
                    ' Types without a category, or whose category has an empty name, are skipped
                    ' before the category comparison.
                    If (symbol.Category Is Nothing) Then
                        Continue While
                    End If
                    If (String.IsNullOrEmpty(symbol.Category.Name)) Then
                        Continue While
                    End If
                    ' The display text joins family and type names with ">". For example, family
                    ' Beam with type B1 gives "Beam>B1", the text FinishButton_Click later matches
                    ' against the dropdown choice.
                    Dim symbName As String = symbol.Family.Name & ">" & symbol.Name
                    Dim uid As String = symbol.UniqueId
                    ' Assigning by key means a later pass replaces entries instead of duplicating
                    ' them.
                    If (RevitUtil.AreCategorySame(DB.BuiltInCategory.OST_StructuralFraming, m_revitObj, symbol.Category)) Then
                        m_listLoadedFramingSymbols(uid) = symbName
                    ElseIf (RevitUtil.AreCategorySame(DB.BuiltInCategory.OST_StructuralColumns, m_revitObj, symbol.Category)) Then
                        m_listLoadedColumnSymbols(uid) = symbName
                    End If
                End If
            End If
        End While
    End Sub

    ''' <summary>
    ''' For each section in m_descMap, in ascending number order, works out its usage from the
    ''' chosen layer and options, then tries to find or load a Revit type for it. It tries the
    ''' section name first and then the description, and if only a family file is found it builds a
    ''' type from the section's dimensions. Results go back into m_descMap as SymbolName and uid,
    ''' and successful column or beam types are added to the loaded lists for the grid dropdowns.
    ''' </summary>
    Private Sub LoadSymbolsFromSections()

        Dim bFound, bReadDim As Boolean
        Dim sMapKey, sSymbName, filePath As String
        Dim dimList As SortedList

        Dim mapList As New Dictionary(Of String, String)
        Dim count As Integer
        Dim total As Integer
        total = m_descMap.Count
        count = 0
        Me.Label_ProgressMessage.Text = "Mapping Sections to Families.This may take several minutes..."
        Dim entity As String = ""

        Me.Refresh()
        ' The layer choice sets both the wrapper's selection type and the entity keyword passed to
        ' SectionUsageType.
        If Me.RadioButton_DesLayer.Checked Then
            m_gsaObj.SelType = Pellenex.Gsa.DotNetHelpers.GsaComUtil.EntType.EntTypeMember
            entity = "MEMBER"
        Else
            m_gsaObj.SelType = Pellenex.Gsa.DotNetHelpers.GsaComUtil.EntType.EntTypeElement
            entity = "EL"
        End If
        ' Writing m_descMap under an existing key does not change the key order, so indexing Keys
        ' by position stays valid for the whole loop.
        For count = 0 To total - 1
            Me.ProgressBar_SectionMapping.PerformStep()
            Dim gsaSecNume As Integer = m_descMap.Keys(count)
            Dim symbSection As SymbolSection = m_descMap(gsaSecNume)
            ' Usage depends on how the chosen layer's entities use the section, on the texts of
            ' cbVer and cbInc and on the member type box. Changing those settings and returning to
            ' this page can therefore change the result.
            Dim secUsage As DotNetHelpers.GsaComUtil.SectionUsage = m_gsaObj.SectionUsageType(entity, gsaSecNume, Me.cbVer.GetItemText(Me.cbVer.SelectedItem), Me.cbInc.GetItemText(Me.cbInc.SelectedItem), Me.chkMemberType.Checked)
            symbSection.Usage = secUsage
            ' Unknown and brace sections get the usage name as their symbol text and no Revit
            ' lookup. FinishButton_Click skips them.
            If (DotNetHelpers.GsaComUtil.SectionUsage.SECT_USE_UNKNOWN = secUsage) Then
                symbSection.SymbolName = DotNetHelpers.GsaComUtil.SectionUsage.SECT_USE_UNKNOWN.ToString()
                m_descMap(gsaSecNume) = symbSection
                Continue For
            End If

            If (DotNetHelpers.GsaComUtil.SectionUsage.SECT_USE_BRACE = secUsage) Then
                symbSection.SymbolName = DotNetHelpers.GsaComUtil.SectionUsage.SECT_USE_BRACE.ToString()
                m_descMap(gsaSecNume) = symbSection
                Continue For
            End If

            Dim gsaSecDescription As String = symbSection.GsaDesc
            sSymbName = ""
            filePath = ""
            bFound = True
            bReadDim = False
            sMapKey = symbSection.uid
            If (Not bReadDim OrElse String.IsNullOrEmpty(sSymbName)) Then
                ' The map key read from the file is cleared here. An empty key after the load
                ' calls below is treated as unmapped.
                sMapKey = ""

                ' The first attempt uses the GSA section name. filePath and bFound are passed in
                ' and tested afterwards.
                sSymbName = RevitUtil.NameToRevit(symbSection.GsaSecName, secUsage, m_gsaObj, filePath, bFound)
                If (String.IsNullOrEmpty(sSymbName)) Then
                    ' Revit can reuse RevitFamilyTypes and also Families
                    ' so only use vanilla SectionDescriptions for these cases
                    sSymbName = m_gsaObj.SectionToRevitFamily(gsaSecDescription, secUsage, filePath, bFound)  ' try using common section names
                End If

                ' The family file name adds ".rfa" to filePath, and filePath itself is also passed
                ' on unchanged.
                Dim filename As String = filePath + ".rfa"
                ' bFound selects loading an existing type by name. Otherwise, if a family file was
                ' located, the section's dimensions are read and a type named after the GSA
                ' section is built in that family.
                If (bFound) Then
                    symbSection.TypeName = sSymbName
                    bReadDim = RevitUtil.LoadFamilySymbol(m_revitObj, sSymbName, filename, filePath, sMapKey, secUsage, m_bOverRide)
                ElseIf (False = String.IsNullOrEmpty(filePath)) Then
                    ' We must have found the file OK but found no symbol matching our type name
                    dimList = New SortedList
                    If (m_gsaObj.SectionDimensions(gsaSecDescription, dimList)) Then
                        sSymbName = symbSection.GsaSecName
                        bReadDim = RevitUtil.LoadFamily(m_revitObj, filename, sSymbName, dimList, sMapKey)
                    End If
                End If
            End If

            ' A failed load, or an empty key even after a successful load, marks the section
            ' "<Unmapped>". FinishButton_Click tests for exactly this text.
            If ((Not bReadDim) Or (True = String.IsNullOrEmpty(sMapKey))) Then
                ' Symbol-section mapping not found in internal database or in revit model
                symbSection.SymbolName = "<Unmapped>"
                symbSection.uid = sMapKey
                m_descMap(gsaSecNume) = symbSection
            Else
                ' Only column and beam usages are added to a loaded list. Other usages keep their
                ' mapping but add no dropdown entry.
                If (DotNetHelpers.GsaComUtil.SectionUsage.SECT_USE_COLUMN = secUsage) Then
                    m_listLoadedColumnSymbols(sMapKey) = sSymbName
                ElseIf (DotNetHelpers.GsaComUtil.SectionUsage.SECT_USE_BEAM = secUsage) Then
                    m_listLoadedFramingSymbols(sMapKey) = sSymbName
                End If

                symbSection.SymbolName = sSymbName
                symbSection.uid = sMapKey
                m_descMap(gsaSecNume) = symbSection
            End If
        Next
    End Sub

    ''' <summary>
    ''' Rebuilds the section grid with one row per m_descMap entry: number, name, description, a
    ''' dropdown of candidate Revit types, and the usage text.
    ''' </summary>
    Private Sub PopulateGrid()
        Dim grd As DataGridView = Me.sectionGrid
        ' Clearing first means each visit to the page rebuilds the rows without duplicates.
        grd.Rows.Clear()

        For i = 0 To m_descMap.Count - 1 Step 1
            Dim iGsaSecNum As Integer = m_descMap.Keys(i)
            Dim symbSection As SymbolSection = m_descMap(iGsaSecNum)
            Dim rowNumber As Integer = grd.Rows.Add()

            ' row number and key for the section
            Dim c1 As DataGridViewTextBoxCell = grd(0, rowNumber)
            Dim c2 As DataGridViewTextBoxCell = grd(1, rowNumber)
            Dim c3 As DataGridViewTextBoxCell = grd(2, rowNumber)
            ' c4 is the dropdown cell. Its limit of fifteen visible items is also the count above
            ' which ComboBox_DropDown adds scroll bar width.
            Dim c4 As DataGridViewComboBoxCell = grd(3, rowNumber)
            Dim c5 As DataGridViewTextBoxCell = grd(4, rowNumber)

            ' Set a max on the number of items shown in the dropdown list.
            c4.MaxDropDownItems = 15

            c1.Value = iGsaSecNum

            c2.Value = symbSection.GsaSecName
            c3.Value = symbSection.GsaDesc

            ' Underscores become spaces for display; for example SECT_USE_BEAM shows as "SECT USE
            ' BEAM".
            c5.Value = symbSection.Usage.ToString().Replace("_", " ")

            ' The current mapping is always the first item, so setting Value to it below matches
            ' an entry. This is also how "<Unmapped>" and the brace or unknown usage names appear.
            c4.Items.Add(symbSection.SymbolName)  ' Add defaults

            ' Beams are offered the loaded framing types and columns the loaded column types.
            ' Other usages get only their current text.
            If (DotNetHelpers.GsaComUtil.SectionUsage.SECT_USE_BEAM = symbSection.Usage) Then
                For Each sSymb As String In m_listLoadedFramingSymbols.Values
                    c4.Items.Add(sSymb)
                Next
            ElseIf (DotNetHelpers.GsaComUtil.SectionUsage.SECT_USE_COLUMN = symbSection.Usage) Then
                For Each sSymb As String In m_listLoadedColumnSymbols.Values
                    c4.Items.Add(sSymb)
                Next
            End If

            c4.Value = symbSection.SymbolName

            sectionGrid.Update()
        Next

        ' FinishButton_Click reads the section number from each row, so this sort does not change
        ' which section a row maps.
        grd.Sort(grd.Columns(0), System.ComponentModel.ListSortDirection.Ascending)
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Builds m_listGSALists from each existing list number from 1 to the highest. Gaps in the
    ''' numbering are skipped.
    ''' </summary>
    Private Sub ReadGsaLists()
        ' List all the GSA lists
        m_listGSALists.Clear()
        Dim iListMax As Integer = m_gsaObj.HighestList()
        For iList = 1 To iListMax
            If (Not m_gsaObj.ListExists(iList)) Then
                Continue For
            End If

            ' Keyed by name, so two lists with the same name leave only the later, higher number.
            m_listGSALists(m_gsaObj.ListName(iList)) = iList
        Next
    End Sub

    ''' <summary>
    ''' True only when the highest grid plane number parses to more than 1; Nothing, a non-number or
    ''' 1 all give False. For example "3" gives True and "1" gives False.
    ''' </summary>
    Private Function GridPlanesPresent() As Boolean
        Dim found As Boolean
        Dim numberOfGridPlanes As Integer

        Dim highestGP As Object = m_gsaObj.HighestGridPlane()

        If highestGP Is Nothing Then
            found = False
        Else
            numberOfGridPlanes = 0
            ' A failed parse leaves numberOfGridPlanes at 0, which falls into the False branch.
            Int32.TryParse(highestGP.ToString(), numberOfGridPlanes)

            If numberOfGridPlanes > 1 Then
                found = True
            Else
                found = False
            End If
        End If

        Return found
    End Function

    Private Sub ImportFromGsaForm_Activated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Activated
    End Sub

    ''' <summary>
    ''' Enables the list combo only in list mode and when the file has at least one list. A change
    ''' of Enabled raises ComboBox_GSALists_EnabledChanged, which fills the combo.
    ''' </summary>
    Private Sub RadioButton_GSAList_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton_GSAList.CheckedChanged
        Me.Validate()

        If ((Me.RadioButton_GSAList.Checked) And (m_listGSALists.Count > 0)) Then
            ComboBox_GSALists.Enabled = True
        Else
            ComboBox_GSALists.Enabled = False
        End If

        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Handles both layer buttons, so one switch can run it twice. Each run reads only the current
    ''' state, so a second run repeats the first. The analysis layer shows its warning and allows
    ''' dummy members; the design layer hides the warning and blocks them.
    ''' </summary>
    Private Sub RadioButton_DesLayer_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButton_AnalLayer.CheckedChanged, RadioButton_DesLayer.CheckedChanged

        Me.Validate()
        ' The dummy member box is cleared on every layer change, so it must be ticked again after
        ' switching.
        Me.chkdummy.Checked = False
        If (Me.RadioButton_AnalLayer.Checked) Then
            ' We are about to import from Analysis layer
            Me.Label_WarningAnalysisLayer.Visible = True
            ' Enable ability to import dummy members
            Me.chkdummy.Enabled = True

            ' Combo availability follows the same rule as in the list radio handler.
            If ((Me.RadioButton_GSAList.Checked) And (m_listGSALists.Count > 0)) Then
                ComboBox_GSALists.Enabled = True
            Else
                ComboBox_GSALists.Enabled = False
            End If
        Else

            ' We are about to import from Design layer
            ' Don't want this warning here
            Me.Label_WarningAnalysisLayer.Visible = False
            ' Disable ability to import dummy members
            Me.chkdummy.Enabled = False
        End If

        ' Also set the list of GsaLists according to the selection
        If ((Me.ComboBox_GSALists.Enabled) And (Me.RadioButton_GSAList.Checked)) Then
            ' Refilling here keeps the combo in step with the layer, since only lists of the
            ' matching type are added.
            Me.PopulateListComboBox()
        End If
    End Sub

    ''' <summary>
    ''' Fills the combo when it becomes enabled in list mode. PopulateListComboBox may disable the
    ''' combo and raise this handler again, but the Enabled test then stops any further fill.
    ''' </summary>
    Private Sub ComboBox_GSALists_EnabledChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBox_GSALists.EnabledChanged
        Me.Validate()
        ' Also set the list of GsaLists according to the selection
        If ((Me.RadioButton_GSAList.Checked) And (Me.ComboBox_GSALists.Enabled)) Then
            Me.PopulateListComboBox()
        End If
    End Sub

    ''' <summary>
    ''' True when the file has at least one member, judged by the highest member number.
    ''' </summary>
    Private Function IsMemberList() As Boolean
        Dim num As Integer = 0
        num = m_gsaObj.HighestEnt("MEMBER")
        If num > 0 Then
            Return True
        End If

        Return False
    End Function
    ''' <summary>
    ''' Same test for analysis elements, judged by the highest element number.
    ''' </summary>
    Private Function IsAnalysisList() As Boolean
        Dim num As Integer = 0
        num = m_gsaObj.HighestEnt("EL")
        If num > 0 Then
            Return True
        End If

        Return False
    End Function

    ''' <summary>
    ''' Refills the list combo with the names of lists whose type matches the layer: member lists
    ''' for the design layer, element lists otherwise. Names come out in sorted order because
    ''' m_listGSALists is sorted by name.
    ''' </summary>
    Private Sub PopulateListComboBox()
        ' Clear the list
        Dim col As ComboBox.ObjectCollection = ComboBox_GSALists.Items


        col.Clear()

        ' fill the list
        Me.ComboBox_GSALists.BeginUpdate()
        For Each keyValue As KeyValuePair(Of String, Integer) In Me.m_listGSALists
            Dim name As String = keyValue.Key
            Dim id As Integer = keyValue.Value
            ' only add names that are of the appropriate type

            If Me.RadioButton_DesLayer.Checked And m_gsaObj.ListTypeIsMember(id) Then
                col.Add(m_gsaObj.ListName(id))
            ElseIf (Not Me.RadioButton_DesLayer.Checked) And m_gsaObj.ListTypeIsElement(id) Then
                col.Add(m_gsaObj.ListName(id))
            End If
        Next
        ' After the fill the first name is preselected. With no names the combo is disabled, so
        ' Finish reads no name and uses list number 0.
        Me.ComboBox_GSALists.EndUpdate()
        ' enable what's required
        If col.Count > 0 Then
            Me.ComboBox_GSALists.SelectedIndex = 0
        Else
            Me.ComboBox_GSALists.Enabled = False
        End If
        Me.Update()
    End Sub

    ''' <summary>
    ''' Cancel offers to save mapping edits, then closes the GSA model and the form without setting
    ''' the dialog result to OK.
    ''' </summary>
    Private Sub quitButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WizardControl1.CancelButtonClick
        ' Mapping edits not yet saved are offered for saving before the wizard closes.
        If CorrectUpdateMappingDBWarnings() Then UpdateMappingDB()
        ' The model is closed on every Cancel, whether or not the save was accepted or succeeded.
        m_gsaObj.GsaCloseFile()
        Me.Close()
    End Sub

    ''' <summary>
    ''' The help file is looked for beside the add-in assembly. The path is cut at its last slash or
    ''' backslash and "\gsa.chm" is appended, so D:\tools\addin.dll gives D:\tools\gsa.chm, and then
    ''' the import topic is opened.
    ''' </summary>
    Private Sub Button_Help_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WizardControl1.HelpButtonClick
        Dim chm As String = Me.GetType().Assembly.Location
        chm = chm.Substring(0, chm.LastIndexOfAny("\/".ToCharArray()))
        chm += "\gsa.chm"

        Help.ShowHelp(Me, chm, "gsa.chm::/gsrevit_importfromgsa.html")
    End Sub

    ''' <summary>
    ''' Moves the wizard forward. The first Next loads the mapping tables and the unmapped sections;
    ''' the second saves edits and builds the section mapping. Later presses only refresh the
    ''' warning label.
    ''' </summary>
    Private Sub NextButtonClicked(ByVal sender As System.Object, ByVal tArgs As WizardBase.GenericCancelEventArgs(Of WizardBase.WizardControl)) Handles WizardControl1.NextButtonClick
        ' The empty-cell warning is refreshed on every Next, before any page work.
        lblrowwarnings.Visible = CheckEMptyColumn()
        Me.Refresh()

        m_iCount += 1
        Me.Cursor = Cursors.WaitCursor
        ' Reaching 1 again after Back reloads the tables and rebuilds the unmapped list.
        If (m_iCount.Equals(1)) Then

            LoadDBAndMap()
        End If


        ' Grid edits are saved first, so any lookup below that reads the mapping database sees
        ' them. The order matters: sections fill m_descMap, loaded types fill the lists, the
        ' mapping reads both, and the grid shows the result.
        If (m_iCount.Equals(2)) Then

            UpdateMappingDB()

            Me.ProgressBar_SectionMapping.Visible = True
            GetSectionDetails()

            Me.ListLoadedSymbols()

            Me.LoadSymbolsFromSections()

            Me.PopulateGrid()
            Me.Text = "Import from Pellenex GSA : Mapped Sections"
            Me.ProgressBar_SectionMapping.Visible = False
        End If

        Me.Cursor = Cursors.Default
    End Sub

    ''' <summary>
    ''' Asks whether to save when either mapping grid's row count differs from the count recorded at
    ''' load or at the last Update. Edits that leave both counts unchanged raise no prompt. Returns
    ''' True only when the user answers Yes.
    ''' </summary>
    Private Function CorrectUpdateMappingDBWarnings() As Boolean
        Dim dlgResult As DialogResult = DialogResult.No
        If Not m_iColMapCount.Equals(grdColumn.Rows.Count) Or Not m_iFramingMapCount.Equals(grdFraming.Rows.Count) Then
            Dim strWarng As String = ""
            If Not m_iColMapCount.Equals(grdColumn.Rows.Count) Or Not m_iFramingMapCount.Equals(grdFraming.Rows.Count) Then
                strWarng = "-It seems you have made changes in to mapping table but have not updated it.Would you like to do it now?"
            End If

            dlgResult = MessageBox.Show(strWarng, "Update warnings", MessageBoxButtons.YesNo, MessageBoxIcon.Warning)
        End If
        If dlgResult.Equals(DialogResult.No) Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Removes rows with a blank cell, then writes both tables to the database when a mapping path
    ''' is known. Any exception is reported and gives False. The column table is written before the
    ''' framing table, so a failure in the second leaves the first already written.
    ''' </summary>
    Private Function UpdateMappingDB() As Boolean
        Try
            RemoveRowWithEmptyColumn()
            If Not String.IsNullOrEmpty(m_gsaObj.MappingPath) Then
                GsRvt_ColumnsTableAdapter.Update(Me.MappingsDataSet.GsRvt_Columns)
                GsRvt_FramingTableAdapter.Update(Me.MappingsDataSet.GsRvt_Framing)
            End If

        Catch ex As Exception
            MessageBox.Show("The mapping database was not updated: " & ex.Message, "Update warnings")
            Return False
        End Try

        Return True
    End Function

    ''' <summary>
    ''' Removes grid rows whose first, second or third cell holds empty text. A cell that is Nothing
    ''' is kept, while a DBNull value counts as empty because its text is "". The loop stops one
    ''' short of RowCount, so the last grid row is not examined.
    ''' </summary>
    Private Sub RemoveRowWithEmptyColumn()

        ' Deleting empty rows from both table. First end edit so current user input is captured.
        Me.grdColumn.EndEdit()
        ' Both grids and their binding managers must finish editing first, or a value still being
        ' typed would not be seen by the checks below.
        Me.grdFraming.EndEdit()
        BindingContext(grdColumn.DataSource).EndCurrentEdit()
        BindingContext(grdFraming.DataSource).EndCurrentEdit()

        Dim iCount As Integer = 0
        Dim iRowCount As Integer = grdFraming.RowCount
        While (iCount < iRowCount - 1)
            ' After a removal the index stays the same and the count drops, so the row that moved
            ' up into this position is checked next.
            If ((Me.grdFraming.Rows(iCount).Cells(0).Value IsNot Nothing) AndAlso (Me.grdFraming.Rows(iCount).Cells(0).Value.ToString().Equals("") = True)) Then
                grdFraming.Rows.RemoveAt(iCount)
                iRowCount -= 1
                Continue While
            ElseIf ((Me.grdFraming.Rows(iCount).Cells(1).Value IsNot Nothing) AndAlso (Me.grdFraming.Rows(iCount).Cells(1).Value.ToString().Equals("") = True)) Then
                grdFraming.Rows.RemoveAt(iCount)
                iRowCount -= 1
                Continue While
            ElseIf ((Me.grdFraming.Rows(iCount).Cells(2).Value IsNot Nothing) AndAlso (Me.grdFraming.Rows(iCount).Cells(2).Value.ToString().Equals("") = True)) Then
                grdFraming.Rows.RemoveAt(iCount)
                iRowCount -= 1
                Continue While
            End If
            iCount += 1
        End While
        grdFraming.Update()
        grdFraming.Refresh()

        iRowCount = grdColumn.RowCount
        iCount = 0
        While (iCount < iRowCount - 1)
            If ((Me.grdColumn.Rows(iCount).Cells(0).Value IsNot Nothing) AndAlso (Me.grdColumn.Rows(iCount).Cells(0).Value.ToString().Equals("") = True)) Then
                grdColumn.Rows.RemoveAt(iCount)
                iRowCount -= 1
                Continue While
            ElseIf ((Me.grdColumn.Rows(iCount).Cells(1).Value IsNot Nothing) AndAlso (Me.grdColumn.Rows(iCount).Cells(1).Value.ToString().Equals("") = True)) Then
                grdColumn.Rows.RemoveAt(iCount)
                iRowCount -= 1
                Continue While
            ElseIf ((Me.grdColumn.Rows(iCount).Cells(2).Value IsNot Nothing) AndAlso (Me.grdColumn.Rows(iCount).Cells(2).Value.ToString().Equals("") = True)) Then
                grdColumn.Rows.RemoveAt(iCount)
                iRowCount -= 1
                Continue While
            End If
            iCount += 1
        End While
        grdColumn.Update()
        grdColumn.Refresh()
    End Sub

    ''' <summary>
    ''' Fills the read-only unmapped grid from the dictionary values. For example
    ''' "UB203@Beam@Frame@F1" shows description UB203, usage Beam and family type "Frame : F1". Each
    ''' value must split into at least four parts. The " : " joint is what btnBestGuess_Click later
    ''' splits on.
    ''' </summary>
    Private Sub PopulateUnMappedSection(ByRef dict As Dictionary(Of String, String))
        Me.grdMissing.Rows.Clear()
        Dim iCount As Integer = 0
        ' Each value holds description@usage@family name@family type name
        For Each item As KeyValuePair(Of String, String) In dict
            Dim s As String() = item.Value.Split(New Char() {"@"c})
            Me.grdMissing.Rows.Add()
            Me.grdMissing.Rows(iCount).Cells(colGSASecDesc.Name).Value = s(0)
            Me.grdMissing.Rows(iCount).Cells(colFamilyType.Name).Value = s(2) & " : " & s(3)
            Me.grdMissing.Rows(iCount).Cells(colUsage.Name).Value = s(1)
            Me.grdMissing.Rows(iCount).ReadOnly = True
            iCount += 1
        Next

    End Sub

    ''' <summary>
    ''' Copies each row's dropdown choice back into m_descMap, recovers the uid of a chosen loaded
    ''' type, reads the chosen list's entities, warns about unmapped sections, and closes with OK
    ''' unless the user goes back to map them.
    ''' </summary>
    Private Sub FinishButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles WizardControl1.FinishButtonClick
        Me.Validate()

        ' Check whether we have any mappings with no corresponding
        ' Revit FamilyType (<Unmapped>)
        ' If so, warn the user, he may want to find a suitable mapping
        ' before importing
        Dim unmappedSections As Boolean = False

        For row = 0 To m_descMap.Count - 1
            ' The section number comes from column 0 of the row, so the grid's order does not
            ' matter. Rows whose number is not in the map are skipped.
            Dim gsaSecNum As Integer = Me.sectionGrid(0, row).Value

            Dim symbSection As SymbolSection = Nothing
            If m_descMap.TryGetValue(gsaSecNum, symbSection) = False Then
                Continue For
            End If

            ' Brace, unknown and disabled sections keep their stored values and are not counted as
            ' unmapped.
            If ((DotNetHelpers.GsaComUtil.SectionUsage.SECT_USE_BRACE = symbSection.Usage) Or (DotNetHelpers.GsaComUtil.SectionUsage.SECT_USE_UNKNOWN = symbSection.Usage) Or (DotNetHelpers.GsaComUtil.SectionUsage.Disabled = symbSection.Usage)) Then
                Continue For
            End If

            symbSection.SymbolName = Me.sectionGrid(3, row).Value
            If String.Equals(symbSection.SymbolName, "<Unmapped>") Then
                unmappedSections = True
                ' An empty uid marks the section as having no Revit type.
                symbSection.uid = ""
            End If
            ' Check to see if the new symbol is pre-loaded, if so set uid
            ' First find the list to look in
            Dim listOfLoaded As SortedList(Of String, String) = Nothing
            If DotNetHelpers.GsaComUtil.SectionUsage.SECT_USE_COLUMN = symbSection.Usage Then
                listOfLoaded = m_listLoadedColumnSymbols
            ElseIf DotNetHelpers.GsaComUtil.SectionUsage.SECT_USE_BEAM = symbSection.Usage Then
                listOfLoaded = m_listLoadedFramingSymbols
            End If

            ' Only the first key that carries this display name is used. Two loaded types with the
            ' same "Family>Type" text therefore resolve to the same uid. Names not found in the
            ' list keep their earlier uid; "<Unmapped>" has none.
            If listOfLoaded.ContainsValue(symbSection.SymbolName) Then
                symbSection.uid = RevitUtil.FormatMapKey(listOfLoaded.Keys(listOfLoaded.IndexOfValue(symbSection.SymbolName)))
                symbSection.newlyImported = True
            End If

            m_descMap(gsaSecNum) = symbSection
        Next row

        ' Combo items come from ListName, the same text used as keys in m_listGSALists. A name
        ' that is not found, or no name when the file has no list of the layer, leaves the list
        ' number at 0.
        If (RadioButton_GSAList.Checked) Then
            Dim gsaListName As String = Me.ComboBox_GSALists.SelectedItem
            Dim intListNo As Integer
            If gsaListName IsNot Nothing Then m_listGSALists.TryGetValue(gsaListName, intListNo)
            m_listEntities = m_gsaObj.ListItemsInList(intListNo)
        End If

        ' Yes leaves the form open on the section page so the user can map them; No continues and
        ' closes with OK.
        If (unmappedSections) Then
            Dim warningMsg As String = "Members referring to sections mapped as <Unmapped> will not be imported." & vbCr & "Do you want to map them now?"
            Dim res As DialogResult = MessageBox.Show(warningMsg, "Some sections are not mapped...", System.Windows.Forms.MessageBoxButtons.YesNo)
            If DialogResult.Yes = res Then
                Return
            End If
        End If

        ' set the dialog result
        Me.DialogResult = DialogResult.OK
        Me.Close()

    End Sub

    ''' <summary>
    ''' When the file label becomes visible, the analysis warning, the progress text and the section
    ''' progress bar are reset.
    ''' </summary>
    Private Sub Label_ImportFromFile_VisibleChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Label_ImportFromFile.VisibleChanged
        If (Label_ImportFromFile.Visible = True) Then
            Me.Label_WarningAnalysisLayer.Visible = False
            Me.Label_ProgressMessage.Visible = False
            Me.ProgressBar_SectionMapping.Value = 0
        End If
    End Sub

    ''' <summary>
    ''' The range 0 to 3 goes with the three PerformStep calls in LoadDBAndMap.
    ''' </summary>
    Private Sub ImportFromGsaForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.ProgressBar1.Minimum = 0
        Me.ProgressBar1.Maximum = 3
    End Sub

    ''' <summary>
    ''' Back keeps m_iCount in step with the page, so returning to page 1 and pressing Next reloads
    ''' it. Titles are set here for pages 0 and 1; page 2's title is set by Next.
    ''' </summary>
    Private Sub WizardControl1_BackButtonClick(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles WizardControl1.BackButtonClick
        m_iCount -= 1

        Me.ProgressBar_SectionMapping.Value = 0

        If (m_iCount.Equals(0)) Then
            Me.Text = "Import from Pellenex GSA : Settings"
        End If
        If (m_iCount.Equals(1)) Then

            Me.Text = "Import from Pellenex GSA : Mappings"
        End If
        Me.ProgressBar1.Value = 0

    End Sub

    ''' <summary>
    ''' Prints the error and removes the row only when its first cell holds empty text; other rows
    ''' stay in place.
    ''' </summary>
    Private Sub grdFraming_DataError(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles grdFraming.DataError
        Debug.Print(e.Exception.Message)
        Dim row As Integer = e.RowIndex
        If (Me.grdFraming.Rows(row).Cells(0).Value IsNot Nothing) AndAlso (Me.grdFraming.Rows(row).Cells(0).Value.ToString().Equals("") = True) Then
            grdFraming.Rows.RemoveAt(row)
        End If
    End Sub

    Private Sub grdColumn_DataError(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles grdColumn.DataError
        Debug.Print(e.Exception.Message)
        Dim row As Integer = e.RowIndex

        If (Me.grdColumn.Rows(row).Cells(0).Value IsNot Nothing) AndAlso (Me.grdColumn.Rows(row).Cells(0).Value.ToString().Equals("") = True) Then
            grdColumn.Rows.RemoveAt(row)
        End If
    End Sub

    ''' <summary>
    ''' True as soon as any row in either mapping grid has a blank cell, with the column grid
    ''' checked first.
    ''' </summary>
    Public Function CheckEMptyColumn() As Boolean
        ' This will check whether any row in table has empty column
        For iRow As Integer = 0 To grdColumn.Rows.Count - 1
            If CheckEMptyColumn(iRow, True).Equals(True) Then
                Return True
            End If
        Next
        For iRow As Integer = 0 To grdFraming.Rows.Count - 1
            If CheckEMptyColumn(iRow, False).Equals(True) Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Checks one row of the column grid (bColumnTable True) or of the framing grid for a first,
    ''' second or third cell whose text is empty. Cells that are Nothing do not count, the same rule
    ''' RemoveRowWithEmptyColumn uses.
    ''' </summary>
    Public Function CheckEMptyColumn(ByRef row As Integer, ByRef bColumnTable As Boolean) As Boolean
        Dim iCount As Integer = row
        If bColumnTable.Equals(True) Then
            If (Me.grdColumn.Rows(iCount).Cells(0).Value IsNot Nothing) AndAlso (Me.grdColumn.Rows(iCount).Cells(0).Value.ToString().Equals("") = True) Then
                Return True
            ElseIf (Me.grdColumn.Rows(iCount).Cells(1).Value IsNot Nothing) AndAlso (Me.grdColumn.Rows(iCount).Cells(1).Value.ToString().Equals("") = True) Then
                Return True
            ElseIf (Me.grdColumn.Rows(iCount).Cells(2).Value IsNot Nothing) AndAlso (Me.grdColumn.Rows(iCount).Cells(2).Value.ToString().Equals("") = True) Then
                Return True
            End If
        Else
            If (Me.grdFraming.Rows(iCount).Cells(0).Value IsNot Nothing) AndAlso (Me.grdFraming.Rows(iCount).Cells(0).Value.ToString().Equals("") = True) Then
                Return True
            ElseIf (Me.grdFraming.Rows(iCount).Cells(1).Value IsNot Nothing) AndAlso (Me.grdFraming.Rows(iCount).Cells(1).Value.ToString().Equals("") = True) Then
                Return True
            ElseIf (Me.grdFraming.Rows(iCount).Cells(2).Value IsNot Nothing) AndAlso (Me.grdFraming.Rows(iCount).Cells(2).Value.ToString().Equals("") = True) Then
                Return True
            End If
        End If
        Return False
    End Function

    ' This will Show warning about empty column as soon as user leave the row
    Private Sub grdColumn_RowLeave(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdColumn.RowLeave
        ' The edit is committed first so the check sees the value just typed. The warning is
        ' hidden and shown again from this row alone, so leaving a complete row hides a warning
        ' raised by another row.
        grdColumn.EndEdit()
        If grdColumn.DataSource IsNot Nothing Then BindingContext(grdColumn.DataSource).EndCurrentEdit()
        lblrowwarnings.Visible = False
        If CheckEMptyColumn(e.RowIndex, True).Equals(True) Then
            lblrowwarnings.Visible = True
        End If
    End Sub
    ' This will Show warning about empty column as soon as user leave the row
    Private Sub grdFraming_RowLeave(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdFraming.RowLeave
        grdFraming.EndEdit()
        If grdFraming.DataSource IsNot Nothing Then BindingContext(grdFraming.DataSource).EndCurrentEdit()
        lblrowwarnings.Visible = False
        If CheckEMptyColumn(e.RowIndex, False).Equals(True) Then
            lblrowwarnings.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Both radio handlers derive m_bOverRide from rbPreLoaded alone, so either event gives the
    ''' same value.
    ''' </summary>
    Private Sub rbPreLoaded_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbPreLoaded.CheckedChanged
        If Me.rbPreLoaded.Checked Then
            m_bOverRide = False
        Else
            m_bOverRide = True
        End If
    End Sub

    Private Sub rbOverRide_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbOverRide.CheckedChanged
        If Me.rbPreLoaded.Checked Then
            m_bOverRide = False
        Else
            m_bOverRide = True
        End If
    End Sub

    Private Sub btnAddmissing_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAddmissing.MouseHover
        ' Static keeps one tooltip per handler across hovers. It is created in the form's
        ' components container, which disposes it with the form.
        Static toolTip1 As New ToolTip(Me.components)
        toolTip1.SetToolTip(btnAddmissing, "This will add missing section in mapping table.")
    End Sub

    Private Sub btnBestGuess_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBestGuess.MouseHover
        Static toolTip1 As New ToolTip(Me.components)
        toolTip1.SetToolTip(btnBestGuess, "This will add missing section in mapping table with best match of Revit family.")
    End Sub

    ''' <summary>
    ''' Fills page 1. It connects both table adapters to the mapping database file when that file
    ''' exists, lists sections without a mapping, fills the unmapped grid and records the row counts
    ''' used by the Cancel prompt.
    ''' </summary>
    Private Sub LoadDBAndMap()
        Me.lblLookingUnmapped.Visible = True
        Me.ProgressBar1.Visible = True
        Me.lblLookingUnmapped.Text = "Loading database..."
        Me.Refresh()

        Dim total As Integer = 0
        Dim entity As String = ""
        Dim dict As Dictionary(Of String, String)

        If Me.RadioButton_DesLayer.Checked Then
            m_gsaObj.SelType = Pellenex.Gsa.DotNetHelpers.GsaComUtil.EntType.EntTypeMember
            entity = "MEMBER"
        Else
            m_gsaObj.SelType = Pellenex.Gsa.DotNetHelpers.GsaComUtil.EntType.EntTypeElement
            entity = "EL"
        End If

        Me.ProgressBar1.PerformStep()
        ' Each one-second pause runs on the UI thread, so this method blocks the form for at least
        ' three seconds.
        Thread.Sleep(1000)
        ' Without the database file the grids are disabled and the tables are not filled, but the
        ' unmapped list is still built.
        If (Not System.IO.File.Exists(m_gsaObj.MappingPath)) Then
            Me.grdColumn.Enabled = False
            Me.grdFraming.Enabled = False

            Me.lblMapping.Text = ("No mapping database found")
        Else
            ' The connection string is "data source= " followed by the path the wrapper reports.
            Me.GsRvt_FramingTableAdapter.Connection.ConnectionString = ("data source= " + m_gsaObj.MappingPath())
            Me.GsRvt_ColumnsTableAdapter.Connection.ConnectionString = ("data source= " + m_gsaObj.MappingPath())
            Me.GsRvt_FramingTableAdapter.Fill(Me.MappingsDataSet.GsRvt_Framing)
            Me.GsRvt_ColumnsTableAdapter.Fill(Me.MappingsDataSet.GsRvt_Columns)
            Me.lblMapping.Text = ("Mappings database file location:  " + m_gsaObj.MappingPath())
        End If


        Me.lblLookingUnmapped.Text = "Looking for unmapped sections..."
        Me.ProgressBar1.PerformStep()
        Me.Refresh()
        Thread.Sleep(1000)

        ' Create a list of un-mapped sections.
        dict = New Dictionary(Of String, String)()

        ' The usage inputs are the same as in LoadSymbolsFromSections: the same entity keyword,
        ' member type box and cbVer and cbInc texts.
        RevitUtil.ListofUnmappedSection(m_gsaObj, entity, chkMemberType.Checked, cbVer.GetItemText(cbVer.SelectedItem), cbInc.GetItemText(cbInc.SelectedItem), dict)

        Me.lblLookingUnmapped.Text = "Loading information..."
        Me.ProgressBar1.PerformStep()
        Me.Refresh()
        Thread.Sleep(1000)

        PopulateUnMappedSection(dict)
        ' Baseline for CorrectUpdateMappingDBWarnings, taken after the tables and the unmapped
        ' grid are filled.
        m_iColMapCount = grdColumn.Rows.Count
        m_iFramingMapCount = grdFraming.Rows.Count
        Me.Text = ("Import from Pellenex GSA : Mappings")
        Me.lblLookingUnmapped.Visible = False
    End Sub

    ''' <summary>
    ''' Copies each unmapped description into the column table (usage text "Column") or the framing
    ''' table (any other usage), with family and type left blank for the user to fill. An existing
    ''' row with the same description is reused and its family and type are cleared.
    ''' </summary>
    Private Sub btnAddmissing_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAddmissing.Click
        Dim iCount As Integer = 0
        For iCount = 0 To grdMissing.Rows.Count - 1
            Dim direcRowNum As Integer
            Dim directColumnRow As DataRow
            If ((Me.grdMissing.Rows(iCount).Cells(colGSASecDesc.Name).Value IsNot Nothing) AndAlso (Me.grdMissing.Rows(iCount).Cells(colUsage.Name).Value IsNot Nothing)) Then

                ' Equals on the cell value compares the text exactly, case included.
                If (Me.grdMissing.Rows(iCount).Cells(colUsage.Name).Value.Equals("Column")) Then
                    ' Returns the last grid row whose first cell matches, or -1 when none does.
                    direcRowNum = FindExistingGSADescription(grdColumn, Me.grdMissing.Rows(iCount).Cells(colGSASecDesc.Name).Value.ToString())
                    If (direcRowNum > -1) Then
                        ' The row is the one the grid shows at that index, whatever the grid's sort.
                        directColumnRow = CType(grdColumn.Rows(direcRowNum).DataBoundItem, DataRowView).Row
                        directColumnRow(0) = Me.grdMissing.Rows(iCount).Cells(colGSASecDesc.Name).Value
                        directColumnRow(1) = ""
                        directColumnRow(2) = ""
                    Else
                        Dim newRow As DataRow = MappingsDataSet.GsRvt_Columns.NewRow
                        newRow(0) = Me.grdMissing.Rows(iCount).Cells(colGSASecDesc.Name).Value
                        newRow(1) = ""
                        newRow(2) = ""
                        ' The new row goes at the end of the table. Its blank family and type make
                        ' CheckEMptyColumn true, so the warning label shows below.
                        MappingsDataSet.GsRvt_Columns.Rows.InsertAt(newRow, MappingsDataSet.GsRvt_Columns.Rows.Count)
                    End If
                Else
                    direcRowNum = FindExistingGSADescription(grdFraming, Me.grdMissing.Rows(iCount).Cells(colGSASecDesc.Name).Value.ToString())
                    If (direcRowNum > -1) Then
                        directColumnRow = CType(grdFraming.Rows(direcRowNum).DataBoundItem, DataRowView).Row
                        directColumnRow(0) = Me.grdMissing.Rows(iCount).Cells(colGSASecDesc.Name).Value
                        directColumnRow(1) = ""
                        directColumnRow(2) = ""
                    Else
                        Dim newRow As DataRow = MappingsDataSet.GsRvt_Framing.NewRow
                        newRow(0) = Me.grdMissing.Rows(iCount).Cells(colGSASecDesc.Name).Value
                        newRow(1) = ""
                        newRow(2) = ""
                        MappingsDataSet.GsRvt_Framing.Rows.InsertAt(newRow, MappingsDataSet.GsRvt_Framing.Rows.Count)
                    End If

                End If
            End If
        Next

        ' Ensure it's in the grid
        grdColumn.EndEdit()
        grdFraming.EndEdit()

        lblrowwarnings.Visible = CheckEMptyColumn()
    End Sub

    ''' <summary>
    ''' Works like btnAddmissing_Click but fills family and type from the unmapped grid's suggestion
    ''' instead of leaving them blank. Existing rows with the same description are overwritten with
    ''' the suggestion.
    ''' </summary>
    Private Sub btnBestGuess_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnBestGuess.Click
        Dim iCount As Integer = 0
        Dim s As String() = Nothing
        For iCount = 0 To grdMissing.Rows.Count - 1
            Dim direcRowNum As Integer
            Dim directColumnRow As DataRow
            If ((Me.grdMissing.Rows(iCount).Cells(colGSASecDesc.Name).Value IsNot Nothing) AndAlso (Me.grdMissing.Rows(iCount).Cells(colUsage.Name).Value IsNot Nothing)) Then
                ' The family type text is split at every colon and the first two parts are
                ' trimmed. For example "Frame : F1" gives "Frame" and "F1".
                s = Me.grdMissing.Rows(iCount).Cells(colFamilyType.Name).Value.ToString().Split(New Char() {":"c})

                If (Me.grdMissing.Rows(iCount).Cells(colUsage.Name).Value.Equals("Column")) Then
                    direcRowNum = FindExistingGSADescription(grdColumn, Me.grdMissing.Rows(iCount).Cells(colGSASecDesc.Name).Value.ToString())
                    If (direcRowNum > -1) Then
                        directColumnRow = CType(grdColumn.Rows(direcRowNum).DataBoundItem, DataRowView).Row
                        directColumnRow(0) = Me.grdMissing.Rows(iCount).Cells(colGSASecDesc.Name).Value
                        directColumnRow(1) = s(0).Trim()
                        directColumnRow(2) = s(1).Trim()
                    Else
                        Dim newRow As DataRow = MappingsDataSet.GsRvt_Columns.NewRow
                        newRow(0) = Me.grdMissing.Rows(iCount).Cells(colGSASecDesc.Name).Value
                        newRow(1) = s(0).Trim()
                        newRow(2) = s(1).Trim()
                        MappingsDataSet.GsRvt_Columns.Rows.InsertAt(newRow, MappingsDataSet.GsRvt_Columns.Rows.Count)
                    End If
                Else
                    direcRowNum = FindExistingGSADescription(grdFraming, Me.grdMissing.Rows(iCount).Cells(colGSASecDesc.Name).Value.ToString())
                    If (direcRowNum > -1) Then
                        directColumnRow = CType(grdFraming.Rows(direcRowNum).DataBoundItem, DataRowView).Row
                        directColumnRow(0) = Me.grdMissing.Rows(iCount).Cells(colGSASecDesc.Name).Value
                        directColumnRow(1) = s(0).Trim()
                        directColumnRow(2) = s(1).Trim()
                    Else
                        Dim newRow As DataRow = MappingsDataSet.GsRvt_Framing.NewRow
                        newRow(0) = Me.grdMissing.Rows(iCount).Cells(colGSASecDesc.Name).Value
                        newRow(1) = s(0).Trim()
                        newRow(2) = s(1).Trim()
                        MappingsDataSet.GsRvt_Framing.Rows.InsertAt(newRow, MappingsDataSet.GsRvt_Framing.Rows.Count)
                    End If
                End If

            End If
        Next
        ' Ensure it's in the grid
        grdColumn.EndEdit()
        grdFraming.EndEdit()

        lblrowwarnings.Visible = CheckEMptyColumn()
    End Sub

    ''' <summary>
    ''' Scans column 0 for a value equal to desc. The scan continues after a hit, so the last
    ''' matching row wins; -1 means no match.
    ''' </summary>
    Private Function FindExistingGSADescription(ByRef grdView As DataGridView, ByRef desc As String) As Integer
        Dim iCount As Integer = 0
        Dim iRowNum As Integer = -1
        For iCount = 0 To grdView.Rows.Count - 1
            If grdView.Rows(iCount).Cells(0).Value IsNot Nothing Then
                If grdView.Rows(iCount).Cells(0).Value.Equals(desc) Then
                    iRowNum = iCount
                End If
            End If
        Next
        Return iRowNum
    End Function

    Private Sub btnUpdate_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnUpdate.MouseHover
        Static toolTip1 As New ToolTip(Me.components)
        toolTip1.SetToolTip(btnUpdate, "Update the changes made in Framing and column mapping table.")
    End Sub

    ''' <summary>
    ''' The new baseline is recorded before the save, so Cancel stops prompting for these rows even
    ''' if the save then fails.
    ''' </summary>
    Private Sub btnUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdate.Click
        m_iColMapCount = grdColumn.Rows.Count
        m_iFramingMapCount = grdFraming.Rows.Count
        UpdateMappingDB()
    End Sub

    ''' <summary>
    ''' Only acts when a calling object exists; the flag set on it is the inverse of the box.
    ''' </summary>
    Private Sub chkOffset_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkOffset.CheckedChanged
        If Not m_ImportFromGsa Is Nothing Then
            If (Me.chkOffset.Checked) Then
                'Import member/element offsets to Revit analytical offsets
                m_ImportFromGsa.m_bNoOffset = False
            Else
                ' Ignore member/element offsets
                m_ImportFromGsa.m_bNoOffset = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Copies the box state to m_bAlign on the calling object, when there is one.
    ''' </summary>
    Private Sub chkAlign_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkAlign.CheckedChanged
        If Not m_ImportFromGsa Is Nothing Then
            If (Me.chkAlign.Checked) Then
                ' Yes we need to align the GSA model
                m_ImportFromGsa.m_bAlign = True
            Else
                m_ImportFromGsa.m_bAlign = False
            End If
        End If
    End Sub


    ''' <summary>
    ''' Refills the framing table from the mapping database, setting the connection string from the
    ''' current path each time.
    ''' </summary>
    Public Sub framingSource()
        Me.GsRvt_FramingTableAdapter.Connection.ConnectionString = ("data source= " + m_gsaObj.MappingPath())
        Me.GsRvt_FramingTableAdapter.Fill(Me.MappingsDataSet.GsRvt_Framing)

    End Sub
    ''' <summary>
    ''' Column counterpart of framingSource.
    ''' </summary>
    Public Sub ColumnSource()
        Me.GsRvt_ColumnsTableAdapter.Connection.ConnectionString = ("data source= " + m_gsaObj.MappingPath())
        Me.GsRvt_ColumnsTableAdapter.Fill(Me.MappingsDataSet.GsRvt_Columns)

    End Sub
    ''' <summary>
    ''' After confirmation, imports a CSV into the framing table. On success the table is saved by a
    ''' background worker; otherwise it is refilled from the database. Any exception is shown in a
    ''' message box.
    ''' </summary>
    Private Sub btnImportFram_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnImportFram.Click
        Try
            Dim result As DialogResult = MessageBox.Show("This will update database and can not be changed. So take backup of database before import.", "Warning", MessageBoxButtons.OKCancel)
            If (result.Equals(DialogResult.OK)) Then
                If (RevitUtil.ImportCSV(Me.MappingsDataSet.GsRvt_Framing, Me.grdFraming)).Equals(True) Then
                    UpdateFraming()
                Else
                    framingSource()
                End If

            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub

    Private Sub btnExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExport.Click
        RevitUtil.ExportCSV(Me.grdFraming)
    End Sub

    Private Sub btnExportCol_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExportCol.Click
        RevitUtil.ExportCSV(Me.grdColumn)
    End Sub

    ''' <summary>
    ''' Chooses which label reports the result. With bBefore True it locks the mapping page for a
    ''' save, and with False it unlocks it. The label colours are reset to green only when locking.
    ''' </summary>
    Private Sub EnableDisableImport(ByVal bBefore As Boolean, ByVal bFramin As Boolean)
        If (bFramin.Equals(True)) Then
            bImportFraming = True
            lblImortFraming.Visible = True
            lblcolumnImport.Visible = False
        Else
            bImportFraming = False
            lblImortFraming.Visible = False
            lblcolumnImport.Visible = True
        End If
        ' While a background save runs, the mapping step is locked: wizard navigation, grids, update,
        ' import and export. Because the import buttons are disabled, no second worker can replace
        ' bw while the first is using it.
        If bBefore.Equals(True) Then
            Me.btnImportFram.Enabled = False
            Me.btnExport.Enabled = False
            Me.btnExportUnmapped.Enabled = False
            WizardControl1.NextButtonEnabled = False
            WizardControl1.BackButtonEnabled = False
            Me.btnBestGuess.Enabled = False
            Me.grdColumn.Enabled = False
            Me.grdFraming.Enabled = False
            Me.btnImportCol.Enabled = False
            Me.btnExportCol.Enabled = False
            Me.btnUpdate.Enabled = False
            lblImortFraming.ForeColor = System.Drawing.Color.Green
            lblcolumnImport.ForeColor = System.Drawing.Color.Green

        Else
            WizardControl1.NextButtonEnabled = True
            WizardControl1.BackButtonEnabled = True
            Me.btnBestGuess.Enabled = True
            Me.btnImportFram.Enabled = True
            Me.btnExport.Enabled = True
            Me.grdColumn.Enabled = True
            Me.grdFraming.Enabled = True
            Me.btnExportUnmapped.Enabled = True
            Me.btnImportCol.Enabled = True
            Me.btnExportCol.Enabled = True
            Me.btnUpdate.Enabled = True

        End If

    End Sub
    ''' <summary>
    ''' Column counterpart of btnImportFram_Click, without the surrounding exception handler.
    ''' </summary>
    Private Sub btnImportCol_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnImportCol.Click
        Dim result As DialogResult = MessageBox.Show("This will update database and can not be changed. So take backup of database before import.", "Warning", MessageBoxButtons.OKCancel)
        If (result.Equals(DialogResult.OK)) Then
            If (RevitUtil.ImportCSV(Me.MappingsDataSet.GsRvt_Columns, Me.grdColumn)).Equals(True) Then
                UpdateColumn()
            Else
                ColumnSource()
            End If

        End If
    End Sub


    ''' <summary>
    ''' Locks the page and starts a new worker. Its DoWork saves the framing table, and its
    ''' completion handler reports the result and unlocks the page. If setup throws, the page is
    ''' unlocked at once.
    ''' </summary>
    Private Sub UpdateFraming()
        Try
            EnableDisableImport(True, True)
            bw = New System.ComponentModel.BackgroundWorker()

            WizardControl1.NextButtonEnabled = False
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            bw.WorkerSupportsCancellation = True
            bw.WorkerReportsProgress = True
            AddHandler bw.DoWork, New System.ComponentModel.DoWorkEventHandler(AddressOf bw_DoWorkFraming)
            AddHandler bw.RunWorkerCompleted, New System.ComponentModel.RunWorkerCompletedEventHandler(AddressOf bw_RunWorkerCompleted)
            bw.RunWorkerAsync()

        Catch ex As Exception
            EnableDisableImport(False, True)
        End Try

    End Sub

    ''' <summary>
    ''' Runs after either worker finishes. bImportFraming chooses the label and bImportOk the
    ''' message and colour, then the page is unlocked for the same table.
    ''' </summary>
    Private Sub bw_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

        If bImportFraming.Equals(True) Then
            If bImportOk.Equals(True) Then
                lblImortFraming.Text = "Succesfully imported"
                lblImortFraming.ForeColor = System.Drawing.Color.Green

            Else
                lblImortFraming.Text = "Import failed"
                lblImortFraming.ForeColor = System.Drawing.Color.Red
            End If

            EnableDisableImport(False, True)
        Else
            If bImportOk.Equals(True) Then
                lblcolumnImport.ForeColor = System.Drawing.Color.Green
                lblcolumnImport.Text = "Succesfully imported"
            Else
                lblcolumnImport.Text = "Import failed"
                lblcolumnImport.ForeColor = System.Drawing.Color.Red
            End If

            EnableDisableImport(False, False)

        End If
    End Sub
    ''' <summary>
    ''' Resets bImportOk, then saves the framing table through Invoke, which blocks the worker until
    ''' the write is done. Any exception from the update marks the save as failed.
    ''' </summary>
    Private Sub bw_DoWorkFraming(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
        Dim worker As System.ComponentModel.BackgroundWorker = CType(sender, System.ComponentModel.BackgroundWorker)
        bImportOk = True
        If (bw.CancellationPending = True) Then
            e.Cancel = True
        Else
            ' Perform a time consuming operation and report progress.
            Try
                ' The table is bound to the grid, so it is written on the UI thread while the worker waits.
                Me.Invoke(New MethodInvoker(Sub() GsRvt_FramingTableAdapter.Update(Me.MappingsDataSet.GsRvt_Framing)))
            Catch ex As Exception
                bImportOk = False
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Column counterpart of UpdateFraming, wiring bw_DoWorkColumn to the same completion handler.
    ''' </summary>
    Private Sub UpdateColumn()
        Try
            EnableDisableImport(True, False)
            bw = New System.ComponentModel.BackgroundWorker()
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            bw.WorkerSupportsCancellation = True
            bw.WorkerReportsProgress = True
            AddHandler bw.DoWork, New System.ComponentModel.DoWorkEventHandler(AddressOf bw_DoWorkColumn)
            AddHandler bw.RunWorkerCompleted, New System.ComponentModel.RunWorkerCompletedEventHandler(AddressOf bw_RunWorkerCompleted)
            bw.RunWorkerAsync()


        Catch ex As Exception
            EnableDisableImport(False, False)
        End Try
    End Sub

    Private Sub bw_DoWorkColumn(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)

        Dim worker As System.ComponentModel.BackgroundWorker = CType(sender, System.ComponentModel.BackgroundWorker)
        bImportOk = True
        If (bw.CancellationPending = True) Then
            e.Cancel = True
        Else
            ' Perform a time consuming operation and report progress.
            Try
                ' As for the framing table, the bound table is written on the UI thread.
                Me.Invoke(New MethodInvoker(Sub() GsRvt_ColumnsTableAdapter.Update(Me.MappingsDataSet.GsRvt_Columns)))
            Catch ex As Exception
                bImportOk = False
            End Try
        End If
    End Sub

    Private Sub btnExportUnmapped_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnExportUnmapped.Click
        RevitUtil.ExportCSV(Me.grdMissing)
    End Sub

    ''' <summary>
    ''' Saves the framing table each time the binding position moves, so edits reach the database as
    ''' the user moves between rows. Errors are swallowed, and changed rows that were not written
    ''' keep their changed state for a later Update.
    ''' </summary>
    Private Sub GsRvtFramingBindingSource_PositionChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GsRvtFramingBindingSource.PositionChanged
        Try
            GsRvt_FramingTableAdapter.Update(Me.MappingsDataSet.GsRvt_Framing)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Same per-row save for the column table, also ignoring errors.
    ''' </summary>
    Private Sub GsRvtColumnsBindingSource_PositionChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GsRvtColumnsBindingSource.PositionChanged
        Try
            GsRvt_ColumnsTableAdapter.Update(Me.MappingsDataSet.GsRvt_Columns)

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Refuses to leave a framing row that is partly filled. A row with all three cells empty
    ''' passes, a filled first cell needs the other two, and an empty first cell with anything else
    ''' filled is refused. For example "UB203", "", "F1" shows the message, and e.Cancel keeps the
    ''' focus in the row.
    ''' </summary>
    Private Sub grdFraming_RowValidating(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles grdFraming.RowValidating
        Dim firstcell As String = ""
        If Not grdFraming.Rows(e.RowIndex).Cells(0).Value Is Nothing Then
            firstcell = grdFraming.Rows(e.RowIndex).Cells(0).Value.ToString
        End If
        Dim secndcell As String = ""
        If Not grdFraming.Rows(e.RowIndex).Cells(1).Value Is Nothing Then
            secndcell = grdFraming.Rows(e.RowIndex).Cells(1).Value.ToString
        End If
        Dim bcell As String = ""
        If Not grdFraming.Rows(e.RowIndex).Cells(2).Value Is Nothing Then
            bcell = grdFraming.Rows(e.RowIndex).Cells(2).Value.ToString
        End If

        If (String.IsNullOrEmpty(firstcell).Equals(True) AndAlso String.IsNullOrEmpty(secndcell).Equals(True) AndAlso String.IsNullOrEmpty(bcell).Equals(True)) Then
        ElseIf Not String.IsNullOrEmpty(firstcell).Equals(True) Then
            If String.IsNullOrEmpty(secndcell).Equals(True) Then
                MessageBox.Show("some column field in row is empty which is not allowed.")
                e.Cancel = True
            ElseIf String.IsNullOrEmpty(bcell).Equals(True) Then
                MessageBox.Show("some column field in row is empty which is not allowed.")
                e.Cancel = True
            End If
        Else
            MessageBox.Show("some column field in row is empty which is not allowed.")
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Same rules as the framing grid, applied to the column grid.
    ''' </summary>
    Private Sub grdColumn_RowValidating(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles grdColumn.RowValidating
        Dim firstcell As String = ""
        If Not grdColumn.Rows(e.RowIndex).Cells(0).Value Is Nothing Then
            firstcell = grdColumn.Rows(e.RowIndex).Cells(0).Value.ToString
        End If
        Dim secndcell As String = ""
        If Not grdColumn.Rows(e.RowIndex).Cells(1).Value Is Nothing Then
            secndcell = grdColumn.Rows(e.RowIndex).Cells(1).Value.ToString
        End If
        Dim bcell As String = ""
        If Not grdColumn.Rows(e.RowIndex).Cells(2).Value Is Nothing Then
            bcell = grdColumn.Rows(e.RowIndex).Cells(2).Value.ToString
        End If

        If (String.IsNullOrEmpty(firstcell).Equals(True) AndAlso String.IsNullOrEmpty(secndcell).Equals(True) AndAlso String.IsNullOrEmpty(bcell).Equals(True)) Then
        ElseIf Not String.IsNullOrEmpty(firstcell).Equals(True) Then
            If String.IsNullOrEmpty(secndcell).Equals(True) Then
                MessageBox.Show("some column field in row is empty which is not allowed.")
                e.Cancel = True
            ElseIf String.IsNullOrEmpty(bcell).Equals(True) Then
                MessageBox.Show("some column field in row is empty which is not allowed.")
                e.Cancel = True
            End If
        Else
            MessageBox.Show("some column field in row is empty which is not allowed.")
            e.Cancel = True
        End If
    End Sub


    ''' <summary>
    ''' The grid reuses its editing ComboBox across cells, so the handler is removed before it is
    ''' added, which keeps exactly one subscription.
    ''' </summary>
    Private Sub sectionGrid_EditingControlShowing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles sectionGrid.EditingControlShowing
        ' Reference the ComboBox Column.
        Dim comboBox As ComboBox = TryCast(e.Control, ComboBox)

        ' If it exists remove the existing DropDown event
        ' Add the DropDown event.
        If comboBox IsNot Nothing Then
            RemoveHandler comboBox.DropDown, AddressOf ComboBox_DropDown
            AddHandler comboBox.DropDown, AddressOf ComboBox_DropDown
        End If
    End Sub


    ''' <summary>
    ''' Widens the dropdown to fit the longest item. It starts from the current width, measures each
    ''' item with the combo's font, adds the scroll bar width when the items exceed
    ''' MaxDropDownItems, and keeps the largest result. For example, 20 items with the limit of 15
    ''' add the scroll bar width to every measure.
    ''' </summary>
    Private Sub ComboBox_DropDown(ByVal sender As Object, ByVal e As EventArgs)
        Dim comboBox As ComboBox = CType(sender, ComboBox)
        Dim width As Integer = comboBox.DropDownWidth
        Dim g As Graphics = comboBox.CreateGraphics()
        Dim f As Font = comboBox.Font
        Dim vertScrollBarWidth As Integer = If(comboBox.Items.Count > comboBox.MaxDropDownItems, System.Windows.Forms.SystemInformation.VerticalScrollBarWidth, 0)

        Dim newWidth As Integer
        For Each s As String In DirectCast(sender, ComboBox).Items
            newWidth = CInt(g.MeasureString(s, f).Width) + vertScrollBarWidth
            If width < newWidth Then
                width = newWidth
            End If
        Next
        g.Dispose()

        comboBox.DropDownWidth = width
        ' The same width is copied to typeName's DropDownWidth.
        Me.typeName.DropDownWidth = width
    End Sub
End Class
