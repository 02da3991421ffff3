' Collects options for a GSA export into the shared ExportToGsa buffer and lets the user edit two
' mapping tables, columns and framing. The tables are held in MappingsDataSet and stored in a
' database file at m_gsaObj.MappingPath. Options reach the buffer as each radio button or check
' box changes, and all at once when OK passes its file checks; m_bDo is set True only on that
' path. Grid edits are written to the database on row position changes, on Delete in the framing
' grid, after a paste or CSV import through a BackgroundWorker, and at closing. For the import
' path, UpdateFraming or UpdateColumn disables the controls, and bw_RunWorkerCompleted re-enables
' them and shows bImportOk.
Imports System.IO

Public Class ExportToGsaForm

    ''' <summary>
    ''' The buffer is kept and filled in place, so the caller reads the chosen options from the same
    ''' ExportToGsa object after the form closes.
    ''' </summary>
    Sub New(ByVal dataBuffer As ExportToGsa)
        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        m_dataBuffer = (dataBuffer)
        ' m_gsaObj supplies MappingPath, which the Load handler, the reload methods and
        ' UpdateMappingDB all read.
        m_gsaObj = (New DotNetHelpers.GsaComUtil())

        Dim bExist As Boolean = (RevitUtil.IsGSASharedParameterExist(dataBuffer.m_revitObj))
        ' The description and name radio buttons only make sense when the GSA shared parameter
        ' exists in the model, so without it they are disabled and their flags in the buffer stay
        ' as they are.
        If Not bExist Then
            rbDescParameter.Enabled = False
            rbNameParameter.Enabled = False
        Else
            rbDescParameter.Enabled = True
            rbNameParameter.Enabled = True
        End If

        lblcolumnImport.ForeColor = Color.Green
        lblImortFraming.ForeColor = Color.Green

    End Sub   'New

    ''' <summary>
    ''' Public, so code outside the form can reach the same GsaComUtil and its mapping path.
    ''' </summary>
    Public m_gsaObj As DotNetHelpers.GsaComUtil

    Private m_dataBuffer As ExportToGsa = Nothing

    Private Sub gsaFilenameTextBox_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles gsaFilenameTextBox.TextChanged

        ' When the typed file already exists, syncing with it becomes available and is ticked by
        ' default. This means okButton_Click only asks about overwriting if the user unticks it.
        syncGsaCheckBox.Enabled = File.Exists(gsaFilenameTextBox.Text)
        syncGsaCheckBox.Checked = syncGsaCheckBox.Enabled

        ' A text of "*" leaves the log file name and the clear-log box as they were.
        If gsaFilenameTextBox.Text <> "*" Then
            m_dataBuffer.m_sLogFileName = (DotNetHelpers.Utils.ChangeFileExt(gsaFilenameTextBox.Text, "rtf"))
            ' Clearing the log only makes sense when a log file is already present.
            clearLogCheckBox.Enabled = (File.Exists(m_dataBuffer.m_sLogFileName))
        End If

    End Sub   'gsaFilenameTextBox_TextChanged

    Private Sub gsaFileDlgButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles gsaFileDlgButton.Click

        Dim fileSaveDlg As New SaveFileDialog()
        fileSaveDlg.Title = ("Save GSA data As")
        fileSaveDlg.DefaultExt = ("*.gwb")
        fileSaveDlg.Filter = ("GSA Files (*.gwb)|*.gwb")
        fileSaveDlg.FileName = (gsaFilenameTextBox.Text)

        ' The dialog's own overwrite prompt is the only check here; the choice is confirmed again
        ' in okButton_Click.
        If fileSaveDlg.ShowDialog = DialogResult.OK And Not (fileSaveDlg.FileName.Length < 1) Then
            gsaFilenameTextBox.Text = (fileSaveDlg.FileName)
        End If

    End Sub   'gsaFileDlgButton_Click
    ''' <summary>
    ''' Returns False only when removing empty rows or reading the mapping path throws. Each adapter
    ''' Update has its own Try, so a failed column save does not stop the framing save, and neither
    ''' failure changes the result.
    ''' </summary>
    Private Function UpdateMappingDB() As Boolean
        Try
            ' Remove  last grid view row if it is ampty 
            Call RemoveRowWithEmptyColumn()
            If Not String.IsNullOrEmpty(m_gsaObj.MappingPath) Then

                Try
                    GsRvt_ColumnsTableAdapter.Update(MappingsDataSet.GsRvt_Columns)
                Catch ex As Exception


                End Try

                Try
                    GsRvt_FramingTableAdapter.Update(MappingsDataSet.GsRvt_Framing)
                Catch ex As Exception

                End Try
            End If
        Catch ex As Exception
            Return False
        End Try

        Return True

    End Function


    ''' <summary>
    ''' Ending the edits first commits values still being typed into the cells and the bound lists,
    ''' so the checks below see them.
    ''' </summary>
    Private Sub RemoveRowWithEmptyColumn()
        grdColumn.EndEdit()
        grdFraming.EndEdit()
        BindingContext(grdColumn.DataSource).EndCurrentEdit()
        BindingContext(grdFraming.DataSource).EndCurrentEdit()
        ' Remove  last grid view row if it is ampty 

        'check framing grid
        '

        Dim rCountF As Integer = grdFraming.RowCount
        ' The loop stops before the last row, which is the grid's placeholder for a new row.
        Dim [iF] As Integer = 0
        While [iF] < rCountF - 1
            ' A row is removed when any of its first three cells holds a value whose text is
            ' empty. A bound null arrives as DBNull, whose ToString is empty, so it counts as
            ' empty too; a cell with Nothing does not.
            If grdFraming.Rows([iF]).Cells(0).Value IsNot Nothing Then
                If grdFraming.Rows([iF]).Cells(0).Value.ToString.Equals("") Then
                    GoTo RemoveExtraRawF
                End If

            End If
            If grdFraming.Rows([iF]).Cells(1).Value IsNot Nothing Then
                If grdFraming.Rows([iF]).Cells(1).Value.ToString.Equals("") Then
                    GoTo RemoveExtraRawF
                End If

            End If
            If grdFraming.Rows([iF]).Cells(2).Value IsNot Nothing Then
                If grdFraming.Rows([iF]).Cells(2).Value.ToString.Equals("") Then
                    GoTo RemoveExtraRawF
                End If

            End If

            GoTo NorVaribleF

RemoveExtraRawF:
            ' The index is not advanced after a removal, because the next row shifts into this
            ' position. For example, with rows (A,B,C), ("",x,y) and the new row, RowCount is 3:
            ' row 0 is kept, row 1 is removed, rCountF drops to 2 and the loop ends.
            grdFraming.Rows.RemoveAt([iF])
            rCountF = rCountF - 1
            Continue While

NorVaribleF:        [iF] = [iF] + 1
        End While
        grdFraming.Update()
        grdFraming.Refresh()
        '


        '******************************************



        '******************************************

        Dim rCount As Integer = grdColumn.RowCount
        ' The same sweep as for the framing grid, applied to the column grid.
        Dim i As Integer = 0
        While i < rCount - 1
            If grdColumn.Rows(i).Cells(0).Value IsNot Nothing Then
                If grdColumn.Rows(i).Cells(0).Value.ToString.Equals("") Then
                    GoTo RemoveExtraRaw
                End If

            End If
            If grdColumn.Rows(i).Cells(1).Value IsNot Nothing Then
                If grdColumn.Rows(i).Cells(1).Value.ToString.Equals("") Then
                    GoTo RemoveExtraRaw
                End If

            End If
            If grdColumn.Rows(i).Cells(2).Value IsNot Nothing Then
                If grdColumn.Rows(i).Cells(2).Value.ToString.Equals("") Then
                    GoTo RemoveExtraRaw
                End If

            End If

            GoTo NorVarible

RemoveExtraRaw:
            grdColumn.Rows.RemoveAt(i)
            rCount = rCount - 1
            Continue While

NorVarible:       i = i + 1
        End While
        grdColumn.Update()
        grdColumn.Refresh()

        '******************************************


    End Sub
    ''' <summary>
    ''' Any failed check returns and leaves the form open, with m_bDo and the other options in the
    ''' buffer unchanged.
    ''' </summary>
    Private Sub okButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles okButton.Click

        ' check if gsaFilename is Read-only or Hidden
        If File.Exists(gsaFilenameTextBox.Text) Then
            Dim sTest As String = gsaFilenameTextBox.Text
            If (File.GetAttributes(sTest) And FileAttributes.ReadOnly) = FileAttributes.ReadOnly Then
                MessageBox.Show(String.Format("File {0} is {1}", sTest, "READ-ONLY"), "Read-Only GSA file")
                Return
            End If
            If (File.GetAttributes(sTest) And FileAttributes.Hidden) = FileAttributes.Hidden Then
                MessageBox.Show(String.Format("File {0} is {1}", sTest, "HIDDEN"), "Hidden GSA file")
                Return
            End If
        End If
        ' check if LogfileName is Read-only or Hidden
        If File.Exists(m_dataBuffer.m_sLogFileName) Then
            Dim sTest As String = m_dataBuffer.m_sLogFileName
            If (File.GetAttributes(sTest) And FileAttributes.ReadOnly) = FileAttributes.ReadOnly Then
                MessageBox.Show(String.Format("File {0} is {1}", sTest, "READ-ONLY"), "Read-Only Log file")
                Return
            End If
            If (File.GetAttributes(sTest) And FileAttributes.Hidden) = FileAttributes.Hidden Then
                MessageBox.Show(String.Format("File {0} is {1}", sTest, "HIDDEN"), "Hidden Log file")
                Return
            End If
        End If
        ' The overwrite warning appears only for an existing file when syncing is off; cancelling
        ' keeps the form open.
        If File.Exists(gsaFilenameTextBox.Text) Then
            Dim bSync As Boolean = syncGsaCheckBox.Checked
            If Not bSync Then
                Dim sMessage As String = ("The existing GSA data file will be overwritten.")
                Dim i As DialogResult = MessageBox.Show(sMessage, "GSA file already exists", MessageBoxButtons.OKCancel)
                If (i = DialogResult.Cancel) Then
                    Return
                End If
            End If
        End If

        ' If the log cannot be deleted, the reason goes to the console and the form stays open, so
        ' the export does not start with an old log.
        If clearLogCheckBox.Checked And (File.Exists(m_dataBuffer.m_sLogFileName)) Then
            Try
                File.Delete(m_dataBuffer.m_sLogFileName)
            Catch ex As Exception
                Console.WriteLine("Delete {0} failed: {1}", m_dataBuffer.m_sLogFileName, ex.ToString())
                Return
            End Try

        End If

        ' These values are copied only here, after all checks pass. The radio button and check box
        ' handlers below instead write their flags as soon as they change.
        Me.m_dataBuffer.m_bDo = True
        Me.m_dataBuffer.m_bExportElem = (elementsLayerRadioButton.Checked)
        Me.m_dataBuffer.m_bExportSel = (selectedEntitiesRadioButton.Checked)
        Me.m_dataBuffer.m_bExportAllSec = (allSectionsRadioButton.Checked)
        Me.m_dataBuffer.m_bOpenGsa = (openGsaSessionCheckBox.Checked)
        Me.m_dataBuffer.m_sGsaFileName = (gsaFilenameTextBox.Text)
        Me.m_dataBuffer.m_bSyncExisting = (syncGsaCheckBox.Checked)
        ' Closing raises FormClosing, which saves the mapping grids before the form goes away.
        Me.Close()

    End Sub

    Private Sub ExportToGsaForm_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        ' Edits of the mapping grids, such as rows deleted from the column grid, are saved.
        UpdateMappingDB()
    End Sub

    Private Sub Button_Help_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Help.Click
        Dim helpfile As String = Me.GetType().Assembly.Location
        ' Cuts the path back to the assembly's folder. For example, "C:\bin\addin.dll" becomes
        ' "C:\bin", and the help file is then "C:\bin\gsa.chm".
        helpfile = helpfile.Substring(0, (helpfile.LastIndexOfAny("\/".ToCharArray())))
        helpfile = helpfile + "\gsa.chm"

        Help.ShowHelp(Me, helpfile, "gsa.chm::/gsrevit_exporttogsa.html")
    End Sub

    Private Sub rbDescParameter_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbDescParameter.CheckedChanged
        ' CheckedChanged can fire while InitializeComponent sets initial values, before the
        ' constructor assigns m_dataBuffer; the Nothing check skips those calls. The same guard
        ' appears in the other option handlers.
        If Not m_dataBuffer Is Nothing Then
            If rbDescParameter.Checked Then
                m_dataBuffer.m_bGsaSectionFromDescSharedParameter = True
            Else
                m_dataBuffer.m_bGsaSectionFromDescSharedParameter = False
            End If
        End If

    End Sub

    Private Sub rbNameParameter_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbNameParameter.CheckedChanged
        If Not m_dataBuffer Is Nothing Then
            If rbNameParameter.Checked Then
                m_dataBuffer.m_bGsaSectionFromNameSharedParameter = True
            Else
                m_dataBuffer.m_bGsaSectionFromNameSharedParameter = False
            End If
        End If

    End Sub

    Private Sub chkOffset_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkOffset.CheckedChanged
        If Not m_dataBuffer Is Nothing Then
            ' The flag is the inverse of the box: ticking chkOffset sets m_bNoOffset to False.
            If chkOffset.Checked Then
                m_dataBuffer.m_bNoOffset = False
            Else
                m_dataBuffer.m_bNoOffset = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' direction is -1 to move the selected item up one place, or +1 to move it down.
    ''' </summary>
    Public Sub MoveItem(ByVal direction As Integer)
        ' Checking selected item
        If lstExportOption.SelectedItem Is Nothing OrElse lstExportOption.SelectedIndex < 0 Then
            Return ' No selected item - nothing to do
        End If

        ' Calculate new index using move direction
        Dim newIndex As Integer = lstExportOption.SelectedIndex + direction

        ' Checking bounds of the range
        If newIndex < 0 OrElse newIndex >= lstExportOption.Items.Count Then
            ' A move past either end changes nothing in the list; it only disables the button for
            ' that direction.
            If direction < 0 Then
                If newIndex < 0 Then
                    btnUp.Enabled = False  ' Already at top
                Else
                    btnUp.Enabled = True
                End If
            End If
            If direction > 0 Then
                If newIndex.Equals(lstExportOption.Items.Count) Then
                    btnDown.Enabled = False   ' Already at bottom
                Else
                    btnDown.Enabled = True
                End If
            End If
            Return
        End If

        ' Removing removable element
        Dim selected As Object = lstExportOption.SelectedItem
        ' Removing the item clears the selection, and SetSelected then restores it at the new
        ' index. That change also raises lstExportOption_SelectedIndexChanged, which sets both
        ' buttons again.
        lstExportOption.Items.Remove(selected)

        ' Insert it in new position
        lstExportOption.Items.Insert(newIndex, selected)

        ' Restore selection
        lstExportOption.SetSelected(newIndex, True)

        ' For example, moving the item at index 2 of 5 down gives newIndex 3. That is not the last
        ' index, 4, so btnDown stays enabled; a further move to index 4 disables it.
        If direction < 0 Then
            If newIndex.Equals(0) Then
                btnUp.Enabled = False  ' Already at top
            Else
                btnUp.Enabled = True
            End If
        End If
        If direction > 0 Then
            If newIndex.Equals(lstExportOption.Items.Count - 1) Then
                btnDown.Enabled = False  ' Already at bottom
            Else
                btnDown.Enabled = True
            End If
        End If
    End Sub
    Private Sub btnUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUp.Click
        ' Any move up leaves room below, and any move down leaves room above, so the opposite
        ' button is enabled before the move.
        Me.btnDown.Enabled = True
        MoveItem(-1)
    End Sub

    Private Sub btnDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDown.Click
        Me.btnUp.Enabled = True
        MoveItem(+1)
    End Sub

    Public i_comboindex As Integer = 1 '0-mapping db, 1-type name, 2 type mark

    Public Sub framingSource()

        ' Reloads the framing table from the database file. This is used after a failed paste or
        ' CSV import, so the grid shows the stored rows again.
        GsRvt_FramingTableAdapter.Connection.ConnectionString = "data source= " & m_gsaObj.MappingPath
        GsRvt_FramingTableAdapter.Fill(MappingsDataSet.GsRvt_Framing)
    End Sub
    Public Sub ColumnSource()
        GsRvt_ColumnsTableAdapter.Connection.ConnectionString = "data source= " & m_gsaObj.MappingPath

        GsRvt_ColumnsTableAdapter.Fill(MappingsDataSet.GsRvt_Columns)
    End Sub

    Private Sub ExportToGsaForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load


        ' Without a database file, both grids are disabled, so no mapping edits can be made or
        ' saved.
        If File.Exists(m_gsaObj.MappingPath) Then
            GsRvt_FramingTableAdapter.Connection.ConnectionString = "data source= " & m_gsaObj.MappingPath
            GsRvt_ColumnsTableAdapter.Connection.ConnectionString = "data source= " & m_gsaObj.MappingPath
            GsRvt_FramingTableAdapter.Fill(MappingsDataSet.GsRvt_Framing)
            GsRvt_ColumnsTableAdapter.Fill(MappingsDataSet.GsRvt_Columns)
            lblMapping.Text = "Mappings database file location:  " & m_gsaObj.MappingPath
        Else

            grdColumn.Enabled = False
            grdFraming.Enabled = False
            lblMapping.Text = "No mapping database found"
        End If

        ' Selecting the first item puts the list in a known state, with Up disabled because
        ' nothing is above it.
        lstExportOption.SetSelected(0, True)
        Me.btnUp.Enabled = False
        ' The import status labels stay hidden until EnableDisableImport shows the one for the
        ' table being imported.
        lblImortFraming.Visible = False
        lblcolumnImport.Visible = False
    End Sub

    Private Sub lstExportOption_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstExportOption.SelectedIndexChanged


        If lstExportOption.SelectedIndex > 0 Then
            btnUp.Enabled = True
        Else
            btnUp.Enabled = False
        End If

        If lstExportOption.SelectedIndex < lstExportOption.Items.Count - 1 Then
            btnDown.Enabled = True
        Else
            btnDown.Enabled = False
        End If
    End Sub

    ' Under Mono the grid's EndEdit leaves a typed row pending in the list it is bound to, where a
    ' later click cancels it: the row is ended there when the user leaves it.
    Private Sub grdMapping_RowLeave(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdColumn.RowLeave, grdFraming.RowLeave
        Dim grid As DataGridView = CType(sender, DataGridView)
        ' The current row of the bound list is committed, so BindingSource position changes and
        ' later Updates include it.
        If grid.DataSource IsNot Nothing Then BindingContext(grid.DataSource).EndCurrentEdit()
    End Sub

    Private Sub grdFraming_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles grdFraming.KeyDown
        ' Ctrl+C copies the selected framing cells through RevitUtil.CopyClipboard.
        If e.Control AndAlso e.KeyCode = Keys.C Then
            RevitUtil.CopyClipboard(grdFraming)


        End If
        ' AndAlso binds tighter than OrElse, so the last term matches any Delete press, with or
        ' without modifiers.
        If e.Control AndAlso e.KeyCode = Keys.Delete OrElse e.Shift AndAlso e.KeyCode = Keys.Delete OrElse e.KeyCode = Keys.Delete Then
            RevitUtil.DeleteRecord(grdFraming, MappingsDataSet.GsRvt_Framing)
            Try
                ' The deletion is written to the database at once, and any error is shown to the
                ' user.
                GsRvt_FramingTableAdapter.Update(MappingsDataSet.GsRvt_Framing)
            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try

        End If


        ' Ctrl+Insert, Shift+Insert and Ctrl+V all paste into the framing grid.
        If e.Control AndAlso e.KeyCode = Keys.Insert OrElse e.Shift AndAlso e.KeyCode = Keys.Insert OrElse (e.Control AndAlso e.KeyCode = Keys.V) Then

            Try
                ' A successful paste is written by the background worker in UpdateFraming;
                ' otherwise the table is reloaded from the database.
                Select Case RevitUtil.PasteClipboard(grdFraming, MappingsDataSet.GsRvt_Framing)
                    Case True
                        Call UpdateFraming()

                    Case Else
                        framingSource()
                        Return

                End Select

            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try

        End If
    End Sub

    Private Sub grdColumn_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles grdColumn.KeyDown

        If e.Control AndAlso e.KeyCode = Keys.C Then
            RevitUtil.CopyClipboard(grdColumn)


        End If
        ' Unlike the framing grid, the deleted column record is only removed from the dataset
        ' here. It reaches the database through a later Update, such as on a position change or at
        ' closing.
        If e.Control AndAlso e.KeyCode = Keys.Delete OrElse e.Shift AndAlso e.KeyCode = Keys.Delete OrElse e.KeyCode = Keys.Delete Then
            RevitUtil.DeleteRecord(grdColumn, MappingsDataSet.GsRvt_Columns)

        End If

        If e.Control AndAlso e.KeyCode = Keys.Insert OrElse e.Shift AndAlso e.KeyCode = Keys.Insert OrElse (e.Control AndAlso e.KeyCode = Keys.V) Then

            Try
                ' As for framing, a successful paste is saved through UpdateColumn, and a failed
                ' one reloads the column table.
                Select Case RevitUtil.PasteClipboard(grdColumn, MappingsDataSet.GsRvt_Columns)
                    Case True
                        Call UpdateColumn()

                    Case Else

                        ColumnSource()
                        Return

                End Select

            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try

        End If

    End Sub

    Private Sub chkArea_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkArea.CheckedChanged
        If Not m_dataBuffer Is Nothing Then

            If chkArea.Checked.Equals(True) Then

                m_dataBuffer.m_bRevitArea = True
            Else
                m_dataBuffer.m_bRevitArea = False
            End If
        End If

    End Sub

    Private Sub chkLine_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkLine.CheckedChanged
        If Not m_dataBuffer Is Nothing Then
            If chkLine.Checked.Equals(True) Then
                m_dataBuffer.m_bRevitLine = True
            Else
                m_dataBuffer.m_bRevitLine = False
            End If
        End If

    End Sub

    ''' <summary>
    ''' bBefore True locks the form while an import is written; False unlocks it. bFramin records
    ''' which table is being imported in bImportFraming, which bw_RunWorkerCompleted reads, and
    ''' shows only that table's status label.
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
            btnCsv_framing.Enabled = False
            btnExport.Enabled = False
            ' okButton is not re-enabled in the False branch; bw_RunWorkerCompleted enables it
            ' separately.
            okButton.Enabled = False
            quitButton.Enabled = False
            btnCsv_column.Enabled = False
            btnExportCol.Enabled = False

            grdColumn.Enabled = False
            grdFraming.Enabled = False
            ' Both labels are reset to green for the new import. bw_RunWorkerCompleted turns one
            ' red if the write fails.
            lblImortFraming.ForeColor = Color.Green
            lblcolumnImport.ForeColor = Color.Green
        Else
            btnCsv_framing.Enabled = True
            btnExport.Enabled = True
            quitButton.Enabled = True
            btnCsv_column.Enabled = True
            btnExportCol.Enabled = True
            grdColumn.Enabled = True
            grdFraming.Enabled = True


        End If
    End Sub

    Private Sub btnCsv_column_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCsv_column.Click
        Dim dResult As System.Windows.Forms.DialogResult
        dResult = MessageBox.Show("This will update database and can not be changed. So take backup of database before import.", "Warning", MessageBoxButtons.OKCancel)

        If dResult.Equals(DialogResult.OK) Then
            ' The column import has no Try, so an exception from ImportCSV or the reload is not
            ' caught here.
            Select Case RevitUtil.ImportCSV(MappingsDataSet.GsRvt_Columns, grdColumn)

                Case True
                    Call UpdateColumn()

                Case Else
                    ColumnSource()

            End Select
        End If
    End Sub

    Private Sub btnCsv_framing_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCsv_framing.Click
        Dim dResult As System.Windows.Forms.DialogResult
        Try
            dResult = MessageBox.Show("This will update database and can not be changed. So take backup of database before import.", "Warning", MessageBoxButtons.OKCancel)

            If dResult.Equals(DialogResult.OK) Then
                ' The button is disabled before the import. It is enabled again by
                ' bw_RunWorkerCompleted when the import returns True, else here.
                btnCsv_framing.Enabled = False
                Select Case RevitUtil.ImportCSV(MappingsDataSet.GsRvt_Framing, grdFraming)

                    Case True
                        Call UpdateFraming()
                    Case Else
                        framingSource()
                        btnCsv_framing.Enabled = True

                End Select
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message)
            btnCsv_framing.Enabled = True

        End Try
    End Sub

    Private Sub btnExport_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnExport.Click
        RevitUtil.ExportCSV(grdFraming)

    End Sub

    Private Sub btnExportCol_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnExportCol.Click
        RevitUtil.ExportCSV(grdColumn)

    End Sub

    ''' <summary>
    ''' Each UpdateFraming or UpdateColumn call replaces this worker. The DoWork handlers read
    ''' CancellationPending through this field, so they check the worker from the latest start.
    ''' </summary>
    Dim bw As System.ComponentModel.BackgroundWorker

    Private Sub UpdateFraming()
        Try

            ' The framing label is shown and the form is locked before the worker starts, so no
            ' other import or OK can run while the table is written.
            EnableDisableImport(True, True)
            bw = New System.ComponentModel.BackgroundWorker
            Cursor.Current = Cursors.WaitCursor
            bw.WorkerSupportsCancellation = True
            bw.WorkerReportsProgress = True
            AddHandler bw.DoWork, AddressOf bw_DoWorkFraming
            AddHandler bw.RunWorkerCompleted, AddressOf bw_RunWorkerCompleted
            bw.RunWorkerAsync()

        Catch ex As Exception
            ' If the worker cannot be started, the controls are unlocked again, since no
            ' completion event will come to do it.
            EnableDisableImport(False, True)

        End Try


    End Sub

    ''' <summary>
    ''' Runs on the UI thread after either DoWork handler. It unlocks the form and reports bImportOk
    ''' on the label of the table named by bImportFraming.
    ''' </summary>
    Private Sub bw_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs)
        Cursor.Current = Cursors.Default
        okButton.Enabled = True
        EnableDisableImport(False, bImportFraming)
        If bImportFraming.Equals(True) Then
            If bImportOk.Equals(True) Then
                lblImortFraming.Text = "Succesfully imported"
                lblImortFraming.ForeColor = Color.Green
            Else
                lblImortFraming.Text = "Import failed"

                lblImortFraming.ForeColor = Color.Red
            End If
        Else
            If bImportOk.Equals(True) Then

                lblcolumnImport.ForeColor = Color.Green
                lblcolumnImport.Text = "Succesfully imported"

            Else
                lblcolumnImport.Text = "Import failed"

                lblcolumnImport.ForeColor = Color.Red
            End If

        End If

    End Sub

    ''' <summary>
    ''' Set by EnableDisableImport: True while a framing import is running, False for a column
    ''' import.
    ''' </summary>
    Public bImportFraming As Boolean

    ''' <summary>
    ''' Set True at the start of each DoWork handler and False if the table Update throws.
    ''' </summary>
    Public bImportOk As Boolean
    ''' <summary>
    ''' Runs on a worker thread. The table is bound to the grid, so its Update runs on the UI thread
    ''' while the worker waits. Any Update exception is recorded in bImportOk rather than raised.
    ''' </summary>
    Private Sub bw_DoWorkFraming(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)

        bImportOk = True
        ' If cancellation was requested before the work starts, the table is not written, and
        ' bImportOk stays True.
        If bw.CancellationPending Then
            e.Cancel = True
            Exit Sub
        Else

            Try

                Me.Invoke(New MethodInvoker(Sub() GsRvt_FramingTableAdapter.Update(MappingsDataSet.GsRvt_Framing)))
            Catch ex As Exception

                bImportOk = False
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Same sequence as UpdateFraming, but for the column table, with the column label shown.
    ''' </summary>
    Private Sub UpdateColumn()
        Try

            EnableDisableImport(True, False)
            bw = New System.ComponentModel.BackgroundWorker
            Cursor.Current = Cursors.WaitCursor
            bw.WorkerSupportsCancellation = True
            bw.WorkerReportsProgress = True
            AddHandler bw.DoWork, AddressOf bw_DoWorkColumn
            AddHandler bw.RunWorkerCompleted, AddressOf bw_RunWorkerCompleted
            bw.RunWorkerAsync()


        Catch ex As Exception
            EnableDisableImport(False, False)

        End Try

    End Sub

    Private Sub bw_DoWorkColumn(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
        bImportOk = True
        ' Same cancellation check as in bw_DoWorkFraming.
        If bw.CancellationPending Then
            e.Cancel = True
            Exit Sub
        Else

            Try
                ' As for the framing table, the bound table is written on the UI thread.
                Me.Invoke(New MethodInvoker(Sub() GsRvt_ColumnsTableAdapter.Update(MappingsDataSet.GsRvt_Columns)))


            Catch ex As Exception
                bImportOk = False
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Each move of the current framing row writes all pending framing changes to the database.
    ''' Errors are ignored here, so the user can keep moving through rows.
    ''' </summary>
    Private Sub GsRvtFramingBindingSource_PositionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles GsRvtFramingBindingSource.PositionChanged
        Try
            GsRvt_FramingTableAdapter.Update(MappingsDataSet.GsRvt_Framing)

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Same as for framing: a row move in the column grid writes pending column changes, ignoring
    ''' errors.
    ''' </summary>
    Private Sub GsRvtColumnsBindingSource_PositionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles GsRvtColumnsBindingSource.PositionChanged
        Try
            GsRvt_ColumnsTableAdapter.Update(MappingsDataSet.GsRvt_Columns)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' A row is accepted when its first three cells are all empty, as with an untouched new row, or
    ''' all filled. For example, a="W10", b="" and c="x" shows the message and cancels, which keeps
    ''' the user on that row.
    ''' </summary>
    Private Sub grdFraming_RowValidating(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles grdFraming.RowValidating

        Dim a As String = ""
        If grdFraming.Rows(e.RowIndex).Cells(0).Value IsNot Nothing Then
            a = grdFraming.Rows(e.RowIndex).Cells(0).Value.ToString()
        End If
        Dim b As String = ""
        If grdFraming.Rows(e.RowIndex).Cells(1).Value IsNot Nothing Then
            b = grdFraming.Rows(e.RowIndex).Cells(1).Value.ToString()
        End If
        Dim c As String = ""
        If grdFraming.Rows(e.RowIndex).Cells(2).Value IsNot Nothing Then
            c = grdFraming.Rows(e.RowIndex).Cells(2).Value.ToString()
        End If

        If String.IsNullOrEmpty(a).Equals(True) AndAlso (String.IsNullOrEmpty(b).Equals(True) AndAlso String.IsNullOrEmpty(c).Equals(True)) Then
            Return
        End If
        If String.IsNullOrEmpty(a).Equals(True) OrElse (String.IsNullOrEmpty(b).Equals(True) OrElse String.IsNullOrEmpty(c).Equals(True)) Then
            MessageBox.Show("some column field in row is empty which is not allowed.")
            e.Cancel = True
            Return
        End If


    End Sub

    ''' <summary>
    ''' Same rule as grdFraming_RowValidating, applied to the column grid.
    ''' </summary>
    Private Sub grdColumn_RowValidating(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellCancelEventArgs) Handles grdColumn.RowValidating
        Dim a As String = ""
        If grdColumn.Rows(e.RowIndex).Cells(0).Value IsNot Nothing Then
            a = grdColumn.Rows(e.RowIndex).Cells(0).Value.ToString()
        End If
        Dim b As String = ""
        If grdColumn.Rows(e.RowIndex).Cells(1).Value IsNot Nothing Then
            b = grdColumn.Rows(e.RowIndex).Cells(1).Value.ToString()
        End If
        Dim c As String = ""
        If grdColumn.Rows(e.RowIndex).Cells(2).Value IsNot Nothing Then
            c = grdColumn.Rows(e.RowIndex).Cells(2).Value.ToString()
        End If

        If String.IsNullOrEmpty(a).Equals(True) AndAlso (String.IsNullOrEmpty(b).Equals(True) AndAlso String.IsNullOrEmpty(c).Equals(True)) Then
            Return
        End If
        If String.IsNullOrEmpty(a).Equals(True) OrElse (String.IsNullOrEmpty(b).Equals(True) OrElse String.IsNullOrEmpty(c).Equals(True)) Then
            MessageBox.Show("some column field in row is empty which is not allowed.")
            e.Cancel = True
            Return
        End If

    End Sub
End Class
