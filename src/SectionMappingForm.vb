' Runs a two-step wizard that maps imported sections to Revit family symbols. The first step shows
' the column and framing mapping tables, which table adapters fill from the database file at
' m_gsaObj.MappingPath. It also lists sections that have no mapping in grdMissing, and lets the
' user add or guess entries, save them, or exchange the tables with CSV files. Next saves the
' tables, collects the structural framing and column symbols already in the active document, loads
' a symbol for each section in m_newSections and fills sectionGrid with a choice list per section.
' Finish writes the chosen names and unique ids back into m_newSections, which the caller reads
' through GetUserMapping after the dialog returns OK.
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.IO
Imports System.Threading
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports Pellenex.Gsa.DotNetHelpers.GsaComUtil

''' <summary>
''' Holds the state both wizard steps share. ListLoadedSymbols must fill the loaded-symbol lists
''' before LoadSymbolsFromSections and PopulateGrid run, and m_newSections is both the input and the
''' result.
''' </summary>
Public Class SectionMappingForm

   ''' <summary>
   ''' Row counts of grdColumn and grdFraming, taken after the tables load and after each Update
   ''' click. CorrectUpdateMappingDBWarnings compares them with the current counts to detect rows
   ''' that were added or removed but not saved.
   ''' </summary>
   Public m_iColMapCount As Int32
   Public m_iFramingMapCount As Int32
   ''' <summary>
   ''' The background import workers set bImportOk, and bw_RunWorkerCompleted reads it to choose the
   ''' success or failure text. bImportFraming tells that handler which table's label to update.
   ''' </summary>
   Public bImportOk As Boolean
   Public bImportFraming As Boolean

   ''' <summary>
   ''' Supplies m_bMemberType, m_strV and m_strI, which are passed unchanged to the unmapped-section
   ''' query and to the per-section usage lookup.
   ''' </summary>
   Private m_dataBuffer As UpdateFromGsa = Nothing
   Private m_revitObj As UIApplication = Nothing
   Private m_gsaObj As New DotNetHelpers.GsaComUtil
   ''' <summary>
   ''' Keyed by symbol unique id, with the display name as the value, so one name under two ids
   ''' gives two entries. ListLoadedSymbols fills it and LoadSymbolsFromSections extends it.
   ''' </summary>
   Private m_listLoadedFramingSymbols As SortedList(Of String, String)
   Private m_listLoadedColumnSymbols As SortedList(Of String, String)
   ''' <summary>
   ''' Maps section id to section data. The constructor replaces this instance with the caller's
   ''' list, and SortedList is a reference type, so every update made here is also visible to the
   ''' caller.
   ''' </summary>
   Private m_newSections As New SortedList(Of Int32, SymbolSection)
   Private m_ElOrMe As String
   ''' <summary>
   ''' A new worker is created for each CSV import, and the DoWork handlers read its
   ''' CancellationPending.
   ''' </summary>
   Dim bw As BackgroundWorker 'For background process- Windows form

   ''' <summary>
   ''' Leaves m_dataBuffer and m_revitObj as Nothing. The Load handler reads m_dataBuffer, so a form
   ''' that is shown must be built with the other constructor.
   ''' </summary>
   Public Sub New()
      InitializeComponent()
   End Sub
   ''' <summary>
   ''' Creates empty symbol lists for this form and keeps references to the caller's section list
   ''' and helpers. Nothing is read from them until the form loads.
   ''' </summary>
   Public Sub New(ByRef newSections As SortedList(Of Int32, SymbolSection),
                  ByVal revitObj As UIApplication,
                  ByVal gsaObj As DotNetHelpers.GsaComUtil,
                  ByVal dataBuffer As UpdateFromGsa,
                  ByVal ElOrMe As String)

      InitializeComponent()
      m_listLoadedFramingSymbols = New SortedList(Of String, String)
      m_listLoadedColumnSymbols = New SortedList(Of String, String)
      m_newSections = newSections
      m_dataBuffer = dataBuffer
      m_revitObj = revitObj
      m_gsaObj = gsaObj
      m_ElOrMe = ElOrMe
   End Sub

   ''' <summary>
   ''' Prepares the first wizard step. It binds both mapping tables to the database file when the
   ''' file exists, fills the list of unmapped sections and records the starting row counts.
   ''' </summary>
   Private Sub SectionMappingForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

      'OAS-472 New issues with mapping sections and unclear status updates
      'OAS-410 Save results from Revit to csv
      lblMapping.Enabled = False
      ' With no database file, both mapping grids are disabled and their tables stay unfilled, but
      ' the rest of this handler still runs.
      If (File.Exists(m_gsaObj.MappingPath) = True) Then
         ' Both adapters point at the same file. The connection string is set before Fill because
         ' Fill opens the connection with it.
         GsRvt_FramingTableAdapter.Connection.ConnectionString = "data source= " & m_gsaObj.MappingPath
         GsRvt_ColumnsTableAdapter.Connection.ConnectionString = "data source= " & m_gsaObj.MappingPath
         GsRvt_FramingTableAdapter.Fill(Me.MappingsDataSet.GsRvt_Framing)
         GsRvt_ColumnsTableAdapter.Fill(Me.MappingsDataSet.GsRvt_Columns)
         'OAS-410 Save results from Revit to csv
         lblMapping.Text = "Mapping databse file location:- " & m_gsaObj.MappingPath
      Else
         grdColumn.Enabled = False
         grdFraming.Enabled = False
      End If

      Me.Text = "Import from Pellenex GSA : Mappings"

      ' ListofUnmappedSection fills aList. Only its values are read, each an '@'-separated tag
      ' that PopulateUnMappedSection parses.
      Dim aList As New Dictionary(Of String, String)

      RevitUtil.ListofUnmappedSection(m_gsaObj, m_ElOrMe, m_dataBuffer.m_bMemberType, m_dataBuffer.m_strV, m_dataBuffer.m_strI, aList)
      PopulateUnMappedSection(aList)
      ' These counts are taken after Fill, so the baselines match what the database held when the
      ' form opened.
      m_iColMapCount = grdColumn.Rows.Count
      m_iFramingMapCount = grdFraming.Rows.Count

      ProgressBar_SectionMapping.Visible = False
      Label_ProgressMessage.Visible = False
      ' Allows one progress step per section in LoadSymbolsFromSections plus the final step in the
      ' Next handler. With 3 sections the maximum is 4.
      ProgressBar_SectionMapping.Maximum = m_newSections.Count + 1

      Refresh()

   End Sub
   ''' <summary>
   ''' Splits each value on '@' and needs at least four parts. Part 0 is the description, part 1 the
   ''' usage, and parts 2 and 3 are joined with ':' as the family type. For example, "A@Column@B@C"
   ''' gives description A, usage Column and family type B:C, which btnBestGuess_Click later splits
   ''' again on ':'. A value with fewer parts throws an index error.
   ''' </summary>
   Private Sub PopulateUnMappedSection(ByRef dict As Dictionary(Of String, String))
      '<GSA_Section_Description()  <GSA_Section_Name>@<Usage>@<Section_Family_type>:<Section_Family>
      grdMissing.Rows.Clear()
      Dim kv As KeyValuePair(Of String, String)
      Dim i As Integer = 0
      For Each kv In dict
         Dim sTag As String() = kv.Value.Split("@"c)
         ' The grid is cleared first, so i always equals the index of the row just added.
         grdMissing.Rows.Add()
         grdMissing.Rows(i).Cells(colGSASecDesc.Name).Value = sTag(0)
         grdMissing.Rows(i).Cells(colFamilyType.Name).Value = sTag(2) & ":" & sTag(3)
         grdMissing.Rows(i).Cells(colUsage.Name).Value = sTag(1)
         i = i + 1
      Next kv

   End Sub


   ''' <summary>
   ''' Returns True only when a row count differs from its baseline and the user agrees to save. It
   ''' returns False when the counts match or the user answers No. Only changes in row count are
   ''' detected; edits that keep the count equal are not.
   ''' </summary>
   Private Function CorrectUpdateMappingDBWarnings() As Boolean

      ' Starts as No, so that when no change is detected the function returns False without
      ' showing a message.
      Dim dlgres As DialogResult = DialogResult.No
      If (m_iColMapCount.Equals(grdColumn.Rows.Count) = False) OrElse (m_iFramingMapCount.Equals(grdFraming.Rows.Count) = False) Then

         Dim sMessage As String = ""
         If (m_iColMapCount.Equals(grdColumn.Rows.Count) = False) OrElse (m_iFramingMapCount.Equals(grdFraming.Rows.Count) = False) Then
            sMessage = "Change made in mapping table has not been updated.Would you like to do it now?"
         End If
         dlgres = MessageBox.Show(sMessage, "Update warnings", MessageBoxButtons.YesNo, MessageBoxIcon.Warning)
      End If

      If dlgres.Equals(DialogResult.No) Then
         Return False
      End If

      Return True
   End Function


   ''' <summary>
   ''' Any exception during the save is shown and returns False. When MappingPath is empty, rows are still pruned
   ''' from the grids but nothing is written.
   ''' </summary>
   Private Function UpdateMappingDB() As Boolean

      Try

         ' Pruning comes first, so rows with an empty required cell leave the bound tables before
         ' the adapters write them.
         RemoveRowWithEmptyColumn()
         If (String.IsNullOrEmpty(m_gsaObj.MappingPath) = False) Then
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
   ''' Commits any pending cell edit, then removes every framing and column row in which one of the
   ''' first three cells holds an empty string. A removal does not advance i. For example, rows [ok,
   ''' empty, ok, last] give count 4: row 1 is removed (count 3), the old row 2 is then checked at
   ''' index 1, and the loop ends without examining the last row.
   ''' </summary>
   Private Sub RemoveRowWithEmptyColumn()

      grdColumn.EndEdit()
      grdFraming.EndEdit()
      ' EndCurrentEdit pushes a typed but uncommitted value into the data source, so the value is
      ' judged as it will be stored.
      BindingContext(grdColumn.DataSource).EndCurrentEdit()
      BindingContext(grdFraming.DataSource).EndCurrentEdit()
      Dim i As Integer = 0
      Dim count As Integer = Me.grdFraming.RowCount

      While i < count - 1
         ' A cell counts as empty only when its value is not Nothing and converts to "". A DBNull
         ' value converts to "" and counts; a Nothing value does not. Matching rows fall through
         ' to RemoveAt, and all other rows advance i.
         If (grdFraming.Rows(i).Cells.Item(0).Value IsNot Nothing) AndAlso grdFraming.Rows(i).Cells.Item(0).Value.ToString.Equals("") Then

         ElseIf (grdFraming.Rows(i).Cells.Item(1).Value IsNot Nothing) AndAlso grdFraming.Rows(i).Cells.Item(1).Value.ToString.Equals("") Then

         ElseIf (grdFraming.Rows(i).Cells.Item(2).Value IsNot Nothing) AndAlso grdFraming.Rows(i).Cells.Item(2).Value.ToString.Equals("") Then

         Else
            i = i + 1
            Continue While
         End If
         grdFraming.Rows.RemoveAt(i)
         count -= 1

      End While

      grdFraming.Update()
      grdFraming.Refresh()

      ' Applies the same pass and the same rules to the column grid.
      i = 0
      count = Me.grdColumn.RowCount
      While i < count - 1
         If (grdColumn.Rows(i).Cells.Item(0).Value IsNot Nothing) AndAlso grdColumn.Rows(i).Cells.Item(0).Value.ToString.Equals("") Then

         ElseIf (grdColumn.Rows(i).Cells.Item(1).Value IsNot Nothing) AndAlso grdColumn.Rows(i).Cells.Item(1).Value.ToString.Equals("") Then

         ElseIf (grdColumn.Rows(i).Cells.Item(2).Value IsNot Nothing) AndAlso grdColumn.Rows(i).Cells.Item(2).Value.ToString.Equals("") Then

         Else
            i = i + 1
            Continue While
         End If
         grdColumn.Rows.RemoveAt(i)
         count -= 1

      End While
      grdColumn.Update()
      grdColumn.Refresh()
   End Sub
   ''' <summary>
   ''' Fills m_listLoadedFramingSymbols and m_listLoadedColumnSymbols with every family symbol of
   ''' the structural framing and column categories in the active document. Keys are unique ids, so
   ''' running it again, as a second Next does, overwrites entries instead of duplicating them.
   ''' </summary>
   Private Sub ListLoadedSymbols()
      'Given the symbols, create the relevant types in Revit
      Label_ProgressMessage.Text = "Enumerating Families.This may take several minutes..."
      ' Refresh repaints the form so the message shows before the long enumeration blocks the UI
      ' thread.
      Refresh()
      'Get a list of all framing and column symbol already loaded in revit project
      Dim filteredElementCollectorFraming As FilteredElementCollector
      Dim catFilterColumn As ElementCategoryFilter
      Dim catFilterFraming As ElementCategoryFilter = New ElementCategoryFilter(BuiltInCategory.OST_StructuralFraming)
      catFilterColumn = New ElementCategoryFilter(BuiltInCategory.OST_StructuralColumns)

      'OAS-967 - Short solution for Revit 16
      '
      'When enumerating elements filtered by category, not every element is a FamilySymbol (some are FamilyInstances).
      'Casting every element to FamilySymbol gives Nothing for those, and accessing it fails; the enumerator can also
      'keep returning the same element, which causes an infinite loop.
      '
      'The solution is to enumerate all the elements and check what each element is before casting it.

      Dim categoryFilter As LogicalOrFilter = New LogicalOrFilter(catFilterColumn, catFilterFraming)

      ' One collector covers both categories. The TypeOf test below skips instances, and each
      ' symbol is sorted into a list by its own category.
      filteredElementCollectorFraming = New FilteredElementCollector(m_revitObj.ActiveUIDocument.Document)
      filteredElementCollectorFraming.WherePasses(categoryFilter)

      Dim enumFamilies As IEnumerator(Of Element)

      enumFamilies = filteredElementCollectorFraming.GetEnumerator()
      enumFamilies.Reset()

      While enumFamilies.MoveNext()
         If TypeOf enumFamilies.Current Is FamilySymbol Then

            Dim sKeyName As String
            Dim sKeyValue As String
            Dim fs As FamilySymbol = CType(enumFamilies.Current, FamilySymbol)
            If fs IsNot Nothing Then
               ' A symbol with no category, or with an empty category name, is skipped and joins
               ' neither list.
               If fs.Category Is Nothing Then
                  Continue While
               End If
               If String.IsNullOrEmpty(fs.Category.Name) Then
                  Continue While
               End If
               ' For example, family F with type T gives the name "F>T". PopulateGrid shows these
               ' names, and the Finish handler maps a chosen name back to its id.
               sKeyName = fs.Family.Name & ">" & fs.Name
               sKeyValue = fs.UniqueId

               ' A symbol that matches neither category is left out of both lists.
               If RevitUtil.AreCategorySame(BuiltInCategory.OST_StructuralFraming, m_revitObj, fs.Category) Then
                  m_listLoadedFramingSymbols(sKeyValue) = sKeyName
               ElseIf RevitUtil.AreCategorySame(BuiltInCategory.OST_StructuralColumns, m_revitObj, fs.Category) Then
                  m_listLoadedColumnSymbols(sKeyValue) = sKeyName
               End If

            End If

         End If
      End While

   End Sub

   ''' <summary>
   ''' Builds one sectionGrid row per section: id, source name, description, a combo of symbol
   ''' names, and the usage with underscores shown as spaces. The combo's first item is the
   ''' section's current SymbolName, such as "&lt;Unmapped&gt;", "Area" or "Other". It is followed
   ''' by every loaded symbol name of the same usage; Area and Other sections get only their own
   ''' name.
   ''' </summary>
   Private Sub PopulateGrid()
      sectionGrid.Rows.Clear()
      Dim grid As DataGridView = sectionGrid

      Dim newSectionsNum As Integer
      Dim newSection As SymbolSection
      ' Keys are read by index, which follows the SortedList key order.
      For newSectionsNum = 0 To m_newSections.Count - 1
         Dim id As Integer = m_newSections.Keys(newSectionsNum)
         newSection = m_newSections(id)
         Dim row As Integer = grid.Rows.Add()

         Dim cell0, cell1, cell2, cell4 As DataGridViewTextBoxCell
         Dim cell3 As DataGridViewComboBoxCell

         cell0 = CType(grid(0, row), DataGridViewTextBoxCell)
         cell1 = CType(grid(1, row), DataGridViewTextBoxCell)
         cell2 = CType(grid(2, row), DataGridViewTextBoxCell)
         cell3 = CType(grid(3, row), DataGridViewComboBoxCell)
         cell4 = CType(grid(4, row), DataGridViewTextBoxCell)

         ' ComboBox_DropDown compares the item count with this limit to decide whether to add room
         ' for a scroll bar.
         cell3.MaxDropDownItems = 99

         cell0.Value = id
         cell1.Value = newSection.GsaSecName
         cell2.Value = newSection.GsaDesc
         cell4.Value = newSection.Usage.ToString.Replace("_", " ")

         cell3.Items.Add(newSection.SymbolName)

         If newSection.Usage = SectionUsage.Framing Then
            For Each sym As String In m_listLoadedFramingSymbols.Values
               cell3.Items.Add(sym)
            Next
         ElseIf newSection.Usage = SectionUsage.Column Then
            For Each sym As String In m_listLoadedColumnSymbols.Values
               cell3.Items.Add(sym)
            Next
         End If

         ' Selecting the first item keeps the current mapping unless the user picks another
         ' symbol.
         cell3.Value = newSection.SymbolName

         sectionGrid.Update()
      Next
      ' Column 0 holds Integer ids, so the sort is numeric. The Finish handler reads the id from
      ' each row, so this order does not affect the result.
      sectionGrid.Sort(grid.Columns(0), System.ComponentModel.ListSortDirection.Ascending)

      Refresh()
   End Sub

   ''' <summary>
   ''' Returns the same list instance the caller passed in, as updated by LoadSymbolsFromSections
   ''' and by the Finish handler.
   ''' </summary>
   Public Function GetUserMapping() As SortedList(Of Int32, SymbolSection)
      Return m_newSections
   End Function

   ''' <summary>
   ''' Writes the user's choices back into m_newSections and closes with OK. Validate first commits
   ''' the value of a combo that is still being edited.
   ''' </summary>
   Private Sub WizardControl1_FinishButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles WizardControl1.FinishButtonClick
      Me.Validate()

      Dim iNewSec As Integer
      For iNewSec = 0 To m_newSections.Count - 1
         ' Rows are matched to sections by the id in column 0, not by row position.
         Dim secId As Integer = CInt(sectionGrid(0, iNewSec).Value)
         Dim secData As SymbolSection = m_newSections(secId)
         ' Area and Other sections keep the names that LoadSymbolsFromSections set.
         If Not (SectionUsage.Area = secData.Usage OrElse SectionUsage.Other = secData.Usage) Then
            secData.SymbolName = CStr(sectionGrid(3, iNewSec).Value)
            ' A usage other than Column or Framing keeps this empty list, so no id is found for
            ' it.
            Dim SymList As New SortedList(Of String, String)
            If SectionUsage.Column = secData.Usage Then
               SymList = m_listLoadedColumnSymbols
            ElseIf SectionUsage.Framing = secData.Usage Then
               SymList = m_listLoadedFramingSymbols
            End If
            ' A name that is not in the list, such as "<Unmapped>", updates SymbolName but leaves
            ' RevitSymboluid and newlyImported unchanged. When two ids share a name, IndexOfValue
            ' returns the first in key order. For example, choosing "F>T" stored under id u1 sets
            ' RevitSymboluid to RevitUtil.FormatMapKey("u1").
            If SymList.ContainsValue(secData.SymbolName) Then
               secData.RevitSymboluid = RevitUtil.FormatMapKey(SymList.Keys(SymList.IndexOfValue(secData.SymbolName)))
               'OAS-393 To update mapping database
               secData.newlyImported = True
            End If
            m_newSections(secId) = secData
         End If
      Next

      DialogResult = DialogResult.OK
      Close()
   End Sub
   ''' <summary>
   ''' A data error on a row whose first cell holds a value that converts to "" removes that row.
   ''' Because the event is handled, the grid's default error dialog is not shown for any data error
   ''' on this grid.
   ''' </summary>
   Private Sub grdColumn_DataError(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles grdColumn.DataError
      Dim rowlog As Integer = e.RowIndex
      If (grdColumn.Rows(rowlog).Cells.Item(0).Value IsNot Nothing) AndAlso grdColumn.Rows(rowlog).Cells.Item(0).Value.ToString.Equals("") Then
         grdColumn.Rows.RemoveAt(rowlog)
      End If
   End Sub
   Private Sub grdFraming_DataError(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles grdFraming.DataError
      Dim rowlog As Integer = e.RowIndex
      If (grdFraming.Rows(rowlog).Cells.Item(0).Value IsNot Nothing) AndAlso grdFraming.Rows(rowlog).Cells.Item(0).Value.ToString.Equals("") Then
         grdFraming.Rows.RemoveAt(rowlog)
      End If
   End Sub
   ''' <summary>
   ''' Commits the row's edits, then shows the shared warning label only if the row just left has an
   ''' empty cell, as judged by CheckEMptyColumn. Leaving a complete row therefore also hides a
   ''' warning raised by the other grid.
   ''' </summary>
   Private Sub grdColumn_RowLeave(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdColumn.RowLeave
      'show warning for empty column 
      grdColumn.EndEdit()
      If grdColumn.DataSource IsNot Nothing Then BindingContext(grdColumn.DataSource).EndCurrentEdit()
      lblrowwarnings.Visible = False
      Dim rowIndex As Integer = e.RowIndex
      Dim bColumnTable As Boolean = True
      If CheckEMptyColumn(rowIndex, bColumnTable).Equals(True) Then
         lblrowwarnings.Visible = True
      End If
   End Sub
   Private Sub grdFraming_RowLeave(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdFraming.RowLeave
      'show warning for empty column 
      grdFraming.EndEdit()
      If grdFraming.DataSource IsNot Nothing Then BindingContext(grdFraming.DataSource).EndCurrentEdit()
      lblrowwarnings.Visible = False
      Dim rowIndex As Integer = e.RowIndex
      Dim bColumnTable As Boolean = False
      If CheckEMptyColumn(rowIndex, bColumnTable).Equals(True) Then
         lblrowwarnings.Visible = True
      End If
   End Sub
   ''' <summary>
   ''' For each section, asks m_gsaObj for its usage. For Column and Framing sections it then loads
   ''' a Revit symbol and records its name and unique id. Successful loads are added to the matching
   ''' loaded-symbol list, and failures leave the section as "&lt;Unmapped&gt;". The loop goes by
   ''' index rather than For Each, because assigning to an existing key while For Each enumerates a
   ''' SortedList ends the loop with an InvalidOperationException.
   ''' </summary>
   Private Sub LoadSymbolsFromSections()
      Dim newSectionsNum As Integer = 0
      For newSectionsNum = 0 To m_newSections.Count - 1

         ' The step is taken before any Continue For, so skipped sections still advance the bar.
         ProgressBar_SectionMapping.PerformStep()

         Dim id As Integer = m_newSections.Keys(newSectionsNum)
         Dim newSection As SymbolSection = m_newSections(id)

         'OAS-981 Preloaded families: framing versus columns
         'OAS-831_RC updating a basic column.sdb file
         'Validate section
         Dim secUsage As SectionUsage = m_gsaObj.SectionUsageType(m_ElOrMe, id, m_dataBuffer.m_strV, m_dataBuffer.m_strI, m_dataBuffer.m_bMemberType)

         ' The usage is stored on the section before branching, so PopulateGrid and the Finish
         ' handler see it for every section.
         newSection.Usage = secUsage
         ' Area and Other sections get their usage name as the symbol name, and no symbol is
         ' loaded for them.
         If (SectionUsage.Area = secUsage) Then
            newSection.SymbolName = SectionUsage.Area.ToString()
            m_newSections(id) = newSection
            Continue For
         ElseIf (SectionUsage.Other = secUsage) Then
            newSection.SymbolName = SectionUsage.Other.ToString()
            m_newSections(id) = newSection
            Continue For
         End If


         Dim sGsaSecDsc As String = newSection.GsaDesc
         Dim sRevitSymbol As String = ""
         Dim sFamily As String = ""
         Dim bIsStand As Boolean = True

         ' bIsExist and sSymbolUid start empty for each section. A non-standard section with no
         ' family, or with dimensions that cannot be read, keeps them empty and is marked unmapped
         ' below.
         Dim bIsExist As Boolean = False
         Dim sSymbolUid As String = ""
         If ((bIsExist = False) Or (String.IsNullOrEmpty(sRevitSymbol))) Then
            ' The name lookup runs first, and the description-based lookup is used only when it
            ' returns an empty name. Both receive sFamily and bIsStand, which choose the load path
            ' below.
            sRevitSymbol = RevitUtil.NameToRevit(newSection.GsaSecName, secUsage, m_gsaObj, sFamily, bIsStand)
            Dim bEmpty As Boolean = String.IsNullOrEmpty(sRevitSymbol)
            If (bEmpty.Equals(True)) Then
               sRevitSymbol = m_gsaObj.SectionToRevitFamily(sGsaSecDsc, secUsage, sFamily, bIsStand)
            End If

            ' The family file name is sFamily with ".rfa" appended; for example "UC" gives
            ' "UC.rfa".
            Dim sRevitFamilyName As String = (sFamily & ".rfa")
            ' Standard sections load a named symbol. Other sections load only when sFamily is set
            ' and the section dimensions can be read, and the new symbol takes the GSA section
            ' name.
            If (bIsStand) Then
               bEmpty = False
               bIsExist = RevitUtil.LoadFamilySymbol(m_revitObj, sRevitSymbol, sRevitFamilyName, sFamily, sSymbolUid, secUsage, bEmpty)
            Else
               If (Not String.IsNullOrEmpty(sFamily)) Then
                  Dim dimensions As SortedList = New SortedList()
                  If (m_gsaObj.SectionDimensions(sGsaSecDsc, dimensions)) Then
                     sRevitSymbol = newSection.GsaSecName
                     bIsExist = RevitUtil.LoadFamily(m_revitObj, sRevitFamilyName, sRevitSymbol, dimensions, sSymbolUid)
                  End If
               End If
            End If
         End If

         ' A failed load, or no symbol uid returned, marks the section "<Unmapped>" and keeps it
         ' out of the loaded-symbol lists.
         If (Not bIsExist Or String.IsNullOrEmpty(sSymbolUid)) Then
            newSection.SymbolName = "<Unmapped>"
            newSection.RevitSymboluid = sSymbolUid
            m_newSections(id) = newSection
            Continue For
         End If
         ' Only sections that loaded a symbol reach this point. Adding the uid and name makes the
         ' symbol selectable in PopulateGrid for every other section of the same usage. The stored
         ' value is sRevitSymbol as the load path produced it, not the "Family>Symbol" form that
         ' ListLoadedSymbols builds.
         If SectionUsage.Column = secUsage Then
            m_listLoadedColumnSymbols(sSymbolUid) = sRevitSymbol
         ElseIf SectionUsage.Framing = secUsage Then
            m_listLoadedFramingSymbols(sSymbolUid) = sRevitSymbol
         End If

         newSection.SymbolName = sRevitSymbol
         newSection.RevitSymboluid = sSymbolUid
         m_newSections(id) = newSection

      Next
   End Sub
   ''' <summary>
   ''' Checks every row of both grids, the last row included, with the column grid first. Returns
   ''' True at the first row in which CheckEMptyColumn finds an empty cell.
   ''' </summary>
   Public Function CheckEMptyColumn() As Boolean
      Dim i As Integer = 0
      For i = 0 To grdColumn.Rows.Count - 1
         If (CheckEMptyColumn(i, True).Equals(True)) Then
            Return True
         End If
      Next

      For i = 0 To grdFraming.Rows.Count - 1
         If (CheckEMptyColumn(i, False).Equals(True)) Then
            Return True
         End If
      Next
      Return False
   End Function
   ''' <summary>
   ''' Checks the first three cells of one row of grdColumn when bColumnTable is True, otherwise of
   ''' grdFraming. A cell is empty only when its value is not Nothing and converts to "". So ("A",
   ''' "", "C") returns True, while a row whose cells are all Nothing returns False. The row index
   ''' must be valid for the chosen grid.
   ''' </summary>
   Public Function CheckEMptyColumn(ByRef row As Integer, ByRef bColumnTable As Boolean) As Boolean
      Dim i As Integer = row
      If (bColumnTable.Equals(True)) Then
         If (grdColumn.Rows(i).Cells.Item(0).Value IsNot Nothing) AndAlso grdColumn.Rows(i).Cells.Item(0).Value.ToString.Equals("") Then
            Return True
         ElseIf (grdColumn.Rows(i).Cells.Item(1).Value IsNot Nothing) AndAlso grdColumn.Rows(i).Cells.Item(1).Value.ToString.Equals("") Then
            Return True
         ElseIf (grdColumn.Rows(i).Cells.Item(2).Value IsNot Nothing) AndAlso grdColumn.Rows(i).Cells.Item(2).Value.ToString.Equals("") Then
            Return True
         End If
      Else
         If (grdFraming.Rows(i).Cells.Item(0).Value IsNot Nothing) AndAlso grdFraming.Rows(i).Cells.Item(0).Value.ToString.Equals("") Then
            Return True
         ElseIf (grdFraming.Rows(i).Cells.Item(1).Value IsNot Nothing) AndAlso grdFraming.Rows(i).Cells.Item(1).Value.ToString.Equals("") Then
            Return True
         ElseIf (grdFraming.Rows(i).Cells.Item(2).Value IsNot Nothing) AndAlso grdFraming.Rows(i).Cells.Item(2).Value.ToString.Equals("") Then
            Return True
         End If
      End If
      Return False
   End Function
   ''' <summary>
   ''' Returns the index of the last row whose first cell equals desc, or -1 when no row does. The
   ''' comparison is Object.Equals, so it is case-sensitive and DBNull cells never match.
   ''' </summary>
   Private Function FindExistingGSADescription(ByRef grdView As DataGridView, ByRef desc As String) As Int32
      Dim i As Integer = 0
      Dim rowNUm As Integer = -1
      For i = 0 To grdView.Rows.Count - 1

         If ((grdView.Rows(i).Cells(0).Value IsNot Nothing) AndAlso grdView.Rows(i).Cells(0).Value.Equals(desc)) Then
            rowNUm = i
         End If
      Next
      Return rowNUm
   End Function
   ''' <summary>
   ''' Adds every missing section to the mapping table for its usage, with empty Revit columns for
   ''' the user to fill. A usage of exactly "Column" goes to the column table, and any other usage
   ''' goes to the framing table. An existing entry with the same description has both Revit columns
   ''' reset to "".
   ''' </summary>
   Private Sub btnAddmissing_Click(sender As Object, e As System.EventArgs) Handles btnAddmissing.Click

      Dim i As Integer = 0
      For i = 0 To grdMissing.Rows.Count - 1
         If (grdMissing.Rows(i).Cells(colGSASecDesc.Name).Value IsNot Nothing) AndAlso grdMissing.Rows(i).Cells(colUsage.Name).Value IsNot Nothing Then
            If grdMissing.Rows(i).Cells(colUsage.Name).Value.Equals("Column") Then
               Dim columnRow As Int32 = FindExistingGSADescription(grdColumn, grdMissing.Rows(i).Cells(colGSASecDesc.Name).Value.ToString)

               If (columnRow > -1) Then
                  ' The grid row index from FindExistingGSADescription is used directly as the row
                  ' index in the bound DataTable.
                  Dim rowtoUpdate As Data.DataRow = MappingsDataSet.GsRvt_Columns.Rows(columnRow)
                  rowtoUpdate(0) = grdMissing.Rows(i).Cells(colGSASecDesc.Name).Value
                  rowtoUpdate(1) = ""
                  rowtoUpdate(2) = ""
                  Continue For
               Else
                  Dim newRow As DataRow
                  newRow = MappingsDataSet.GsRvt_Columns.NewRow()
                  newRow(0) = grdMissing.Rows(i).Cells(colGSASecDesc.Name).Value
                  newRow(1) = ""
                  newRow(2) = ""
                  ' Inserting at Rows.Count appends the row to the end of the table, and the bound
                  ' grid then shows it.
                  MappingsDataSet.GsRvt_Columns.Rows.InsertAt(newRow, MappingsDataSet.GsRvt_Columns.Rows.Count)
               End If

            Else
               Dim framingRow As Int32 = FindExistingGSADescription(grdFraming, grdMissing.Rows(i).Cells(colGSASecDesc.Name).Value.ToString)
               If (framingRow > -1) Then
                  Dim rowtoUpdate As Data.DataRow = MappingsDataSet.GsRvt_Framing.Rows(framingRow)
                  rowtoUpdate(0) = grdMissing.Rows(i).Cells(colGSASecDesc.Name).Value
                  rowtoUpdate(1) = ""
                  rowtoUpdate(2) = ""

                  Continue For
               Else

                  Dim newRow As DataRow
                  newRow = MappingsDataSet.GsRvt_Framing.NewRow()
                  newRow(0) = grdMissing.Rows(i).Cells(colGSASecDesc.Name).Value
                  newRow(1) = ""
                  newRow(2) = ""

                  MappingsDataSet.GsRvt_Framing.Rows.InsertAt(newRow, MappingsDataSet.GsRvt_Framing.Rows.Count)
               End If
            End If
         End If
      Next
      grdColumn.EndEdit()
      grdFraming.EndEdit()
      ' The new "" cells count as empty, so after any addition the warning shows until they are
      ' filled. If they stay empty, UpdateMappingDB prunes those rows before saving.
      lblrowwarnings.Visible = CheckEMptyColumn()
   End Sub
   ''' <summary>
   ''' Works like btnAddmissing_Click, but fills the two Revit columns from the family type shown in
   ''' grdMissing, split on ':' and trimmed. For example, "B : C" writes "B" and "C". Parts after a
   ''' second ':' are ignored, and a type without ':' throws an index error.
   ''' </summary>
   Private Sub btnBestGuess_Click(sender As Object, e As System.EventArgs) Handles btnBestGuess.Click

      Dim i As Integer = 0
      Dim result As String() = Nothing
      For i = 0 To grdMissing.Rows.Count - 1
         If (grdMissing.Rows(i).Cells(colGSASecDesc.Name).Value IsNot Nothing) AndAlso grdMissing.Rows(i).Cells(colUsage.Name).Value IsNot Nothing Then
            Dim s As String = grdMissing.Rows(i).Cells(colFamilyType.Name).Value.ToString()
            result = s.Split(":"c)

            If (grdMissing.Rows(i).Cells(colUsage.Name).Value.Equals("Column") = True) Then
               Dim columnRow As Int32 = FindExistingGSADescription(grdColumn, grdMissing.Rows(i).Cells(colGSASecDesc.Name).Value.ToString)

               If (columnRow > -1) Then
                  Dim rowtoUpdate As Data.DataRow = MappingsDataSet.GsRvt_Columns.Rows(columnRow)
                  rowtoUpdate(0) = grdMissing.Rows(i).Cells(colGSASecDesc.Name).Value
                  rowtoUpdate(1) = result(0).Trim
                  rowtoUpdate(2) = result(1).Trim
                  Continue For
               Else
                  Dim newRow As DataRow
                  newRow = MappingsDataSet.GsRvt_Columns.NewRow()
                  newRow(0) = grdMissing.Rows(i).Cells(colGSASecDesc.Name).Value
                  newRow(1) = result(0).Trim
                  newRow(2) = result(1).Trim
                  MappingsDataSet.GsRvt_Columns.Rows.InsertAt(newRow, MappingsDataSet.GsRvt_Columns.Rows.Count)

               End If

            Else
               Dim framingRow As Int32 = FindExistingGSADescription(grdFraming, grdMissing.Rows(i).Cells(colGSASecDesc.Name).Value.ToString)
               If (framingRow > -1) Then
                  Dim rowtoUpdate As Data.DataRow = MappingsDataSet.GsRvt_Framing.Rows(framingRow)
                  rowtoUpdate(0) = grdMissing.Rows(i).Cells(colGSASecDesc.Name).Value
                  rowtoUpdate(1) = result(0).Trim
                  rowtoUpdate(2) = result(1).Trim
                  Continue For
               Else
                  Dim newRow As DataRow
                  newRow = MappingsDataSet.GsRvt_Framing.NewRow()
                  newRow(0) = grdMissing.Rows(i).Cells(colGSASecDesc.Name).Value
                  newRow(1) = result(0).Trim
                  newRow(2) = result(1).Trim
                  MappingsDataSet.GsRvt_Framing.Rows.InsertAt(newRow, MappingsDataSet.GsRvt_Framing.Rows.Count)

               End If
            End If
         End If
      Next
      grdColumn.EndEdit()
      grdFraming.EndEdit()
      lblrowwarnings.Visible = CheckEMptyColumn()
   End Sub
   Private Sub btnAddmissing_MouseHover(ByVal sender As Object, ByVal e As EventArgs) Handles btnAddmissing.MouseHover
      ' Static keeps one ToolTip per handler and form, created on the first hover. Adding it to
      ' components ties its disposal to the form's.
      Static toolTip1 As New ToolTip(Me.components)
      toolTip1.SetToolTip(Me.btnAddmissing, "This will add missing section in mapping table.")
   End Sub

   Private Sub btnBestGuess_MouseHover(ByVal sender As Object, ByVal e As EventArgs) Handles btnBestGuess.MouseHover
      Static toolTip1 As New ToolTip(Me.components)
      toolTip1.SetToolTip(Me.btnBestGuess, "This will add missing section in mapping table with best match of Revit family.")
   End Sub

   ''' <summary>
   ''' The baselines are reset before the save, so CorrectUpdateMappingDBWarnings sees no pending
   ''' change whatever UpdateMappingDB returns.
   ''' </summary>
   Private Sub btnUpdate_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnUpdate.Click
      m_iColMapCount = grdColumn.Rows.Count
      m_iFramingMapCount = grdFraming.Rows.Count
      UpdateMappingDB()
   End Sub
   Private Sub btnUpdate_MouseHover(ByVal sender As Object, ByVal e As EventArgs) Handles btnUpdate.MouseHover
      Static toolTip1 As New ToolTip(Me.components)
      toolTip1.SetToolTip(Me.btnUpdate, "Update the changes made in Framing and column mapping table.")
   End Sub

   ''' <summary>
   ''' Returns the form title and the progress controls to their first-step state.
   ''' </summary>
   Private Sub WizardControl1_BackButtonClick(sender As System.Object, e As System.ComponentModel.CancelEventArgs) Handles WizardControl1.BackButtonClick
      ProgressBar_SectionMapping.Visible = False
      Label_ProgressMessage.Visible = False
      Me.Text = "Import from Pellenex GSA : Mappings"
   End Sub

   Private Sub WizardControl1_CancelButtonClick(sender As System.Object, e As System.EventArgs) Handles WizardControl1.CancelButtonClick
      DialogResult = DialogResult.Cancel
      Close()
   End Sub

   ''' <summary>
   ''' Runs the whole second step on the UI thread: it saves the mapping tables, collects the loaded
   ''' symbols, loads a symbol per section and fills sectionGrid. The order matters because
   ''' LoadSymbolsFromSections and PopulateGrid both read the lists that ListLoadedSymbols fills,
   ''' and PopulateGrid shows the names that LoadSymbolsFromSections sets.
   ''' </summary>
   Private Sub WizardControl1_NextButtonClicked(sender As Object, tArgs As WizardBase.GenericCancelEventArgs(Of WizardBase.WizardControl)) Handles WizardControl1.NextButtonClick

      lblrowwarnings.Visible = CheckEMptyColumn()

      Me.Cursor = Cursors.WaitCursor
      Refresh()
      ' The tables are saved, and rows with empty cells pruned, before any symbol is loaded.
      UpdateMappingDB()
      ProgressBar_SectionMapping.Visible = True
      Label_ProgressMessage.Visible = True
      Label_ProgressMessage.Text = "Mapping Sections.This may take several minutes..."
      Label_ProgressMessage.Visible = True
      ListLoadedSymbols()

      'map sections and add region
      LoadSymbolsFromSections()

      ' This is the last progress step. The short sleep keeps the full bar visible before the grid
      ' is rebuilt.
      ProgressBar_SectionMapping.PerformStep()
      ProgressBar_SectionMapping.Update()
      Thread.Sleep(300)

      'Populate grid
      PopulateGrid()

      'Display new sections for user to map
      Me.Text = "Import from Pellenex GSA : Mapped Sections"
      Me.Cursor = Cursors.Default
   End Sub

   ''' <summary>
   ''' Refills the framing table from the database file. btnImportFram_Click calls it when a CSV
   ''' import does not succeed.
   ''' </summary>
   Public Sub framingSource()
      GsRvt_FramingTableAdapter.Connection.ConnectionString = "data source= " & m_gsaObj.MappingPath
      GsRvt_FramingTableAdapter.Fill(Me.MappingsDataSet.GsRvt_Framing)
   End Sub

   Public Sub ColumnSource()
      GsRvt_ColumnsTableAdapter.Connection.ConnectionString = "data source= " & m_gsaObj.MappingPath
      GsRvt_ColumnsTableAdapter.Fill(Me.MappingsDataSet.GsRvt_Columns)
   End Sub

   ' OAS-410 Save results from Revit to csv
   Private Sub btnImportFram_Click(sender As Object, e As System.EventArgs) Handles btnImportFram.Click

      ' After the user confirms, imports a CSV into the framing table and grid. On success the
      ' table is written to the database in the background; otherwise the table is refilled from
      ' the file. Any exception is shown in a message box.
      Try
         Dim dlgRes As DialogResult = MessageBox.Show("This will update database and can not be changed." +
                                                    " So take backup of database before import.",
                                                    "Warning",
                                                    MessageBoxButtons.OKCancel)

         If dlgRes.Equals(DialogResult.OK) Then
            Dim framingTable As System.Data.DataTable = MappingsDataSet.GsRvt_Framing
            Dim bResult As Boolean = RevitUtil.ImportCSV(framingTable, grdFraming)
            If bResult.Equals(True) Then
               UpdateFraming()
            Else
               framingSource()
            End If
         End If
      Catch ex As Exception
         MessageBox.Show(ex.Message)
      End Try
   End Sub
   Private Sub btnExport_Click(sender As Object, e As System.EventArgs) Handles btnExportFram.Click
      RevitUtil.ExportCSV(grdFraming)
   End Sub
   Private Sub btnExportCol_Click(sender As Object, e As System.EventArgs) Handles btnExportCol.Click
      RevitUtil.ExportCSV(grdColumn)
   End Sub

   ''' <summary>
   ''' bFramin picks which table the import concerns: it sets bImportFraming, which
   ''' bw_RunWorkerCompleted reads later, and shows only that table's status label. When bBefore is
   ''' True, it disables the grids, navigation and import/export buttons while the write runs and
   ''' colours both labels green. When bBefore is False, it enables them again.
   ''' </summary>
   Private Sub EnableDisableImport(ByVal bBefore As Boolean, ByVal bFramin As Boolean)
      If bFramin.Equals(True) Then
         bImportFraming = True
         lblImortFraming.Visible = True
         lblcolumnImport.Visible = False
      Else
         bImportFraming = False
         lblImortFraming.Visible = False
         lblcolumnImport.Visible = True
      End If

      If bBefore.Equals(True) Then
         btnImportFram.Enabled = False
         btnExportFram.Enabled = False
         btnExportMissing.Enabled = False
         WizardControl1.NextButtonEnabled = False
         WizardControl1.BackButtonEnabled = False
         btnBestGuess.Enabled = False
         grdColumn.Enabled = False
         grdFraming.Enabled = False
         btnImportCol.Enabled = False
         btnExportCol.Enabled = False
         lblImortFraming.ForeColor = System.Drawing.Color.Green
         lblcolumnImport.ForeColor = System.Drawing.Color.Green

      Else
         WizardControl1.NextButtonEnabled = True
         WizardControl1.BackButtonEnabled = True
         btnBestGuess.Enabled = True
         btnImportFram.Enabled = True
         btnExportFram.Enabled = True
         grdColumn.Enabled = True
         grdFraming.Enabled = True
         btnExportMissing.Enabled = True
         btnImportCol.Enabled = True
         btnExportCol.Enabled = True
      End If
   End Sub
   ''' <summary>
   ''' Column-table counterpart of btnImportFram_Click, without its exception handler.
   ''' </summary>
   Private Sub btnImportCol_Click(sender As Object, e As System.EventArgs) Handles btnImportCol.Click

      Dim dlgRes As DialogResult = MessageBox.Show("This will update database and can not be changed." +
                                                   " So take backup of database before import.",
                                                   "Warning",
                                                   MessageBoxButtons.OKCancel)
      If dlgRes.Equals(DialogResult.OK) Then
         Dim columnTable As System.Data.DataTable = MappingsDataSet.GsRvt_Columns
         Dim bResult As Boolean = RevitUtil.ImportCSV(columnTable, grdColumn)
         If bResult.Equals(True) Then
            UpdateColumn()
         Else
            ColumnSource()
         End If
      End If

   End Sub

   ''' <summary>
   ''' Disables the controls, then starts the framing write on a new BackgroundWorker. The handlers
   ''' are attached to each new instance, so each import's completion is handled once. If starting
   ''' the worker throws, the controls are enabled again.
   ''' </summary>
   Private Sub UpdateFraming()
      'OAS-447 Warning message to user when it tries to import                                                        
      Try
         EnableDisableImport(True, True)
         bw = New BackgroundWorker
         WizardControl1.NextButtonEnabled = False
         System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
         bw.WorkerSupportsCancellation = True
         bw.WorkerReportsProgress = True
         AddHandler bw.DoWork, AddressOf bw_DoWorkFraming
         AddHandler bw.RunWorkerCompleted, AddressOf bw_RunWorkerCompleted
         bw.RunWorkerAsync()

      Catch ex As Exception
         EnableDisableImport(False, True)
      End Try
   End Sub

   ' this event is called when the background worker is completed
   Private Sub bw_RunWorkerCompleted(ByVal sender As Object,
   ByVal e As RunWorkerCompletedEventArgs)

      ' RunWorkerCompleted is raised on the thread that started the worker, here the UI thread, so
      ' the labels and controls can be changed directly.
      System.Windows.Forms.Cursor.Current = Cursors.Default
      ' EnableDisableImport set bImportFraming when the import started, and the DoWork handler
      ' that just finished set bImportOk.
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

   ' this event is called when the worker is starting
   Private Sub bw_DoWorkFraming(ByVal sender As Object,
   ByVal e As DoWorkEventArgs)

      Dim worker As BackgroundWorker =
      CType(sender, BackgroundWorker)
      ' The write is assumed to succeed unless it throws. Invoke passes an exception from the
      ' delegate back to this thread, where it is caught.
      bImportOk = True
      If (bw.CancellationPending = True) Then
         e.Cancel = True
      Else
         Try
            ' The table is bound to the grid, so it is written on the UI thread while the worker waits.
            Me.Invoke(New MethodInvoker(Sub() GsRvt_FramingTableAdapter.Update(Me.MappingsDataSet.GsRvt_Framing)))
         Catch ex As Exception
            bImportOk = False
         End Try
      End If
   End Sub

   ''' <summary>
   ''' Column-table counterpart of UpdateFraming. Both share bw_RunWorkerCompleted, which tells them
   ''' apart by bImportFraming.
   ''' </summary>
   Private Sub UpdateColumn()
      'OAS-447 Warning message to user when it tries to import                                                        
      Try
         EnableDisableImport(True, False)
         bw = New BackgroundWorker
         System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
         bw.WorkerSupportsCancellation = True
         bw.WorkerReportsProgress = True
         AddHandler bw.DoWork, AddressOf bw_DoWorkColumn
         AddHandler bw.RunWorkerCompleted, AddressOf bw_RunWorkerCompleted
         bw.RunWorkerAsync()
      Catch ex As Exception
         EnableDisableImport(False, False)
      End Try
   End Sub
   ' this event is called when the worker is starting
   Private Sub bw_DoWorkColumn(ByVal sender As Object,
   ByVal e As DoWorkEventArgs)

      Dim worker As BackgroundWorker =
      CType(sender, BackgroundWorker)
      ' Handles the success flag the same way as bw_DoWorkFraming.
      bImportOk = True
      If (bw.CancellationPending = True) Then
         e.Cancel = True
      Else
         Try
            ' As for the framing table, the bound table is written on the UI thread.
            Me.Invoke(New MethodInvoker(Sub() GsRvt_ColumnsTableAdapter.Update(Me.MappingsDataSet.GsRvt_Columns)))
         Catch ex As Exception
            bImportOk = False
         End Try
      End If
   End Sub


   Private Sub btnExportUnmapped_Click(ByVal sender As Object, e As System.EventArgs) Handles btnExportMissing.Click
      RevitUtil.ExportCSV(grdMissing)
   End Sub

   ''' <summary>
   ''' Each move to another row writes the whole framing table to the database, so edits are saved
   ''' as the user navigates. Any exception is discarded and navigation continues.
   ''' </summary>
   Private Sub GsRvtFramingBindingSource_PositionChanged(sender As Object, e As System.EventArgs) Handles GsRvtFramingBindingSource.PositionChanged
      'OAS-473
      Try
         GsRvt_FramingTableAdapter.Update(Me.MappingsDataSet.GsRvt_Framing)
      Catch ex As Exception

      End Try
   End Sub
   ''' <summary>
   ''' Applies the same per-move save to the column table.
   ''' </summary>
   Private Sub GsRvtColumnsBindingSource_PositionChanged(sender As System.Object, e As System.EventArgs) Handles GsRvtColumnsBindingSource.PositionChanged
      'OAS-473
      Try
         GsRvt_ColumnsTableAdapter.Update(Me.MappingsDataSet.GsRvt_Columns)
      Catch ex As Exception

      End Try
   End Sub
   ''' <summary>
   ''' Cancels leaving a framing row that has some, but not all, of its first three cells empty, and
   ''' allows a fully blank row. Here a Nothing value counts as empty, unlike in CheckEMptyColumn.
   ''' For example, ("A", Nothing, "C") is refused and (Nothing, Nothing, Nothing) is allowed.
   ''' </summary>
   Private Sub grdFraming_RowValidating(ByVal sender As Object, ByVal e As DataGridViewCellCancelEventArgs) Handles grdFraming.RowValidating
      'OAS-658 Mapping database creator should not allow empty column
      Dim firstColumnValue As String = ""
      If (grdFraming.Rows(e.RowIndex).Cells.Item(0).Value IsNot Nothing) Then
         firstColumnValue = grdFraming.Rows(e.RowIndex).Cells.Item(0).Value.ToString
      End If
      Dim secondColumnValue As String = ""
      If (grdFraming.Rows(e.RowIndex).Cells.Item(1).Value IsNot Nothing) Then
         secondColumnValue = grdFraming.Rows(e.RowIndex).Cells.Item(1).Value.ToString
      End If
      Dim thirdColumnValue As String = ""
      If (grdFraming.Rows(e.RowIndex).Cells.Item(2).Value IsNot Nothing) Then
         thirdColumnValue = grdFraming.Rows(e.RowIndex).Cells.Item(2).Value.ToString
      End If

      ' All column values are empty
      If (String.IsNullOrEmpty(firstColumnValue).Equals(True)) AndAlso (String.IsNullOrEmpty(secondColumnValue).Equals(True)) AndAlso (String.IsNullOrEmpty(thirdColumnValue).Equals(True)) Then
         Return
      End If

      If (String.IsNullOrEmpty(firstColumnValue).Equals(True) OrElse String.IsNullOrEmpty(secondColumnValue).Equals(True) OrElse String.IsNullOrEmpty(thirdColumnValue).Equals(True)) Then
         MessageBox.Show("some column field in row is empty which is not allowed.")
         e.Cancel = True
      End If

   End Sub
   ''' <summary>
   ''' Applies the same rule to the column grid.
   ''' </summary>
   Private Sub grdColumn_RowValidating(ByVal sender As Object, ByVal e As DataGridViewCellCancelEventArgs) Handles grdColumn.RowValidating
      'OAS-658 Mapping database creator should not allow empty column
      Dim firstColumnValue As String = ""
      If (grdColumn.Rows(e.RowIndex).Cells.Item(0).Value IsNot Nothing) Then
         firstColumnValue = grdColumn.Rows(e.RowIndex).Cells.Item(0).Value.ToString
      End If
      Dim secondColumnValue As String = ""
      If (grdColumn.Rows(e.RowIndex).Cells.Item(1).Value IsNot Nothing) Then
         secondColumnValue = grdColumn.Rows(e.RowIndex).Cells.Item(1).Value.ToString
      End If
      Dim thirdColumnValue As String = ""
      If (grdColumn.Rows(e.RowIndex).Cells.Item(2).Value IsNot Nothing) Then
         thirdColumnValue = grdColumn.Rows(e.RowIndex).Cells.Item(2).Value.ToString
      End If

      ' All column values are empty
      If (String.IsNullOrEmpty(firstColumnValue).Equals(True)) AndAlso (String.IsNullOrEmpty(secondColumnValue).Equals(True)) AndAlso (String.IsNullOrEmpty(thirdColumnValue).Equals(True)) Then
         Return
      End If

      If (String.IsNullOrEmpty(firstColumnValue).Equals(True) OrElse String.IsNullOrEmpty(secondColumnValue).Equals(True) OrElse String.IsNullOrEmpty(thirdColumnValue).Equals(True)) Then
         MessageBox.Show("some column field in row is empty which is not allowed.")
         e.Cancel = True
      End If
   End Sub

   Private Sub sectionGrid_EditingControlShowing(sender As Object, e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles sectionGrid.EditingControlShowing
      Dim comboBox As System.Windows.Forms.ComboBox = TryCast(e.Control, System.Windows.Forms.ComboBox)

      If comboBox IsNot Nothing Then
         ' Remove an existing event-handler, if present, to avoid 
         ' adding multiple handlers when the editing control is reused.
         RemoveHandler comboBox.DropDown, AddressOf ComboBox_DropDown
         ' Add the event handler. 
         AddHandler comboBox.DropDown, AddressOf ComboBox_DropDown
      End If
   End Sub
   ' Specifies the dimensions of the drop-down based on 
   ' the widest entry in the list and the presence of a scroll-bar. 
   Private Sub ComboBox_DropDown(sender As Object, e As EventArgs)
      Dim senderComboBox As System.Windows.Forms.ComboBox = DirectCast(sender, System.Windows.Forms.ComboBox)
      Dim dropWidth As Integer = senderComboBox.DropDownWidth
      Dim g As Graphics = senderComboBox.CreateGraphics()
      Dim comboFont As System.Drawing.Font = senderComboBox.Font
      Dim vertScrollBarWidth As Integer
      ' Room for a scroll bar is added only when the list holds more items than it shows at once,
      ' for example 120 items against a limit of 99.
      If senderComboBox.Items.Count > senderComboBox.MaxDropDownItems Then
         vertScrollBarWidth =
             SystemInformation.VerticalScrollBarWidth
      Else
         vertScrollBarWidth = 0
      End If

      Dim newWidth As Integer

      ' The width only grows. With a starting width of 150, items measuring 120 and 180 pixels,
      ' and a 17-pixel scroll bar, the result is 197.
      For Each s As String In DirectCast(sender, System.Windows.Forms.ComboBox).Items
         newWidth = CInt(g.MeasureString(s, comboFont).Width) +
                    vertScrollBarWidth
         If dropWidth < newWidth Then
            dropWidth = newWidth
         End If
      Next
      g.Dispose()
      senderComboBox.DropDownWidth = dropWidth
      ' The width is copied to typeName as well as to this editing control.
      typeName.DropDownWidth = dropWidth
   End Sub
End Class
