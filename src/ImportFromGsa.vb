Imports System.Windows.Forms

Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.Attributes

''' <summary>
''' With automatic transaction mode, Revit wraps Execute in a transaction, commits it on Succeeded
''' and rolls it back on Cancelled.
''' </summary>
<Transaction(TransactionMode.Automatic)> _
<Regeneration(RegenerationOption.Automatic)> _
<Journaling(JournalingMode.NoCommandData)> _
Public Class ImportFromGsa
   Implements IExternalCommand

    Public m_sGsaFileName As String = ""            'Actual gsa file with path to be opened
                                                    'Can be new file from import from rvt/ifc/ or same file selected
    Public m_sLogFileName As String = ""            ' log File for warnings after data processing
    Public m_revitObj As UIApplication = Nothing

    Public m_UseDesignLayer As Boolean = True       ' Use Design Layer or analytical model
    Public m_bNoOffset As Boolean = True            ' Fixed to true for now
    Public m_UseGridPlanes As Boolean = True        ' Use Grid Planes or levels calculated from analytical data
    Public m_framingTypeChoice As FramingType       ' Determines how framing properties & orientations are evaluated

    ' Default choice of attributes to use as "Views"
    Public m_strV As String                         ' Vertical attribute
    Public m_strI As String                         ' Incremental attribute
    Public m_strH As String                         ' Horizontal attribute
    Public m_bMemberType As Boolean                 ' Flag to determine to import Member segments or not

    Public m_bIncludeDummy As Boolean               ' Flag determine whether convert dummy results or not
    Public m_bAlign As Boolean = False

    ''' <summary>
    ''' The main Execute method (inherited from IExternalCommand) must be overridden, 
    ''' it is the entry into a Revit command
    ''' </summary>
    ''' <param name="commandData"></param>
    ''' <param name="message"></param>
    ''' <param name="elements"></param>
    ''' <returns></returns>
    Public Function Execute(ByVal commandData As ExternalCommandData, _
         ByRef message As String, ByVal elements As ElementSet) As Result _
             Implements IExternalCommand.Execute
        m_revitObj = commandData.Application

        Dim bWarningDlgResult As DialogResult
        ' The warning comes before the options dialog, so answering No leaves both the GSA file
        ' and the model untouched.
        bWarningDlgResult = MessageBox.Show("This operation will modify the GSA file to write synchronisation data. Do you wish to continue?", "Warning", MessageBoxButtons.YesNo)
        If DialogResult.No = bWarningDlgResult Then
            Return Result.Cancelled
        End If

        Dim importFromGsaForm As ImportFromGsaForm = New ImportFromGsaForm(Me)

        importFromGsaForm.m_revitObj = m_revitObj
        importFromGsaForm.ShowDialog()

        ' Closing the dialog any other way than OK, including the window's close button, cancels
        ' the command.
        If DialogResult.OK <> importFromGsaForm.DialogResult Then
            importFromGsaForm.Dispose()
            Return Result.Cancelled
        End If

        ' The options are read after the dialog closes, because a form shown with ShowDialog is
        ' hidden rather than disposed, so its controls still hold the user's choices.
        Me.m_UseDesignLayer = importFromGsaForm.RadioButton_DesLayer.Checked

        m_strV = importFromGsaForm.cbVer.GetItemText(importFromGsaForm.cbVer.SelectedItem)
        m_strH = importFromGsaForm.cbHoz.GetItemText(importFromGsaForm.cbHoz.SelectedItem)
        m_strI = importFromGsaForm.cbInc.GetItemText(importFromGsaForm.cbInc.SelectedItem)
        m_bIncludeDummy = importFromGsaForm.chkdummy.Checked
        m_UseGridPlanes = importFromGsaForm.RadioButton_UseGridPlane.Checked

        ' The fields above must be set before this line, because the log form receives Me and runs
        ' the import.
        Dim importFromGsaLogForm As ImportFromGsaLogForm = New ImportFromGsaLogForm(Me, importFromGsaForm.m_gsaObj,
                                                                             importFromGsaForm.m_descMap,
                                                                             importFromGsaForm.m_listEntities)
        importFromGsaLogForm.ShowDialog()
        importFromGsaLogForm.Dispose()
        importFromGsaForm.Dispose()

        ' Succeeded lets Revit commit whatever the import changed.
        Return Result.Succeeded
    End Function ' Execute
End Class
