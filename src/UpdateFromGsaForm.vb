' Collects settings for an update from a GSA file into the UpdateFromGsa buffer passed to the
' constructor. The checkbox handlers write their flags to the buffer as soon as they change. The
' file name, member-type flag and m_bDo are written only when OK passes tolerance validation. The
' tolerance value and units stay in this form's public fields rather than the buffer, so the
' caller reads them from the form after it closes.
Imports Pellenex.Gsa.DotNetHelpers
Imports System.IO
Public Class UpdateFromGsaForm

#Region "Properties"

  '' Tolerance for point comparison
  Public m_TolCoorComparison As Double = 0.0
  Public m_sTolUnits As String = ""

#End Region

  Private m_dataBuffer As UpdateFromGsa = Nothing
  Public Sub New(ByVal dataBuffer As UpdateFromGsa)

    ' This call is required by the Windows Form Designer.
    Me.InitializeComponent()

    ' Add any initialization after the InitializeComponent() call.
    m_dataBuffer = dataBuffer
    ' Each combo starts on its first item, so each must have at least one item in the designer.
    Me.cbVer.SelectedIndex = 0
    Me.cbHoz.SelectedIndex = 0
    Me.cbInc.SelectedIndex = 0
  End Sub

  Private Sub gsaFilenameTextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles gsaFilenameTextBox.TextChanged
    ' The log file name follows the typed GSA path, with its extension changed to rtf by
    ' Utils.ChangeFileExt; the text "*" leaves the log name unchanged.
    If (gsaFilenameTextBox.Text <> "*") Then
      m_dataBuffer.m_sLogFileName = Utils.ChangeFileExt(gsaFilenameTextBox.Text, "rtf")
    End If
  End Sub

  Private Sub gsaFileDlgButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles gsaFileDlgButton.Click
    Dim dlg As New OpenFileDialog()

    dlg.Title = "Open GSA file"
    dlg.DefaultExt = "*.gwb"
    dlg.Filter = "GSA Files (*.gwb)|*.gwb"
    dlg.FileName = gsaFilenameTextBox.Text

    ' Show open file dialog box
    If dlg.ShowDialog() = DialogResult.OK And dlg.FileName.Length > 0 Then
      ' Setting Text raises TextChanged, which also updates the log file name.
      gsaFilenameTextBox.Text = dlg.FileName
      ' These groups are enabled only by choosing a file here, not by typing a path.
      GroupBox_VerticalElems.Enabled = True
      GroupBox_Tol.Enabled = True
    End If
  End Sub


  Private Sub okButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles okButton.Click

    ' If validation fails, the form stays open and m_bDo keeps its earlier value, so the caller
    ' can tell a cancelled dialog from a confirmed one.
    Me.Validate()
    Dim issTol As Boolean = ValidateTolerance()
    If Not issTol Then
      Return ''end here
    End If
    m_dataBuffer.m_bDo = True
    m_dataBuffer.m_sGsaFileName = gsaFilenameTextBox.Text
    If chkMemberType.Checked Then
      m_dataBuffer.m_bMemberType = True
    Else
      m_dataBuffer.m_bMemberType = False
    End If
    Me.Close()
  End Sub

#Region "Validate"

  ''' <summary>
  ''' Validates the user's input for tolerances
  ''' </summary>
  ''' <returns>Boolean indicated success or failure. True if 
  ''' the input string (from TextBox_Tolerance)
  ''' can be converted to a Double that is greater or equal to 0.</returns>
  ''' <remarks></remarks>
  Private Function ValidateTolerance() As Boolean
    ' Tolerance for point comparison
    Dim sTol As String = TextBox_Tolerance.Text
    ' TryParse writes straight into the public field and uses the current culture; on failure the
    ' field is left at 0.
    If Not Double.TryParse(sTol, m_TolCoorComparison) Then
      MessageBox.Show("Tolerance is not a valid number")
      TextBox_Tolerance.SelectAll()
      Return False
    End If

    ' Zero is accepted; for example, "-0.5" parses but is rejected here.
    If (m_TolCoorComparison < 0) Then
      MessageBox.Show("Tolerance is negative")
      TextBox_Tolerance.SelectAll()
      Return False
    End If

    ' Units are checked only after the number passes, and the text box is not reselected for this
    ' error.
    If String.IsNullOrEmpty(ComboBox_ToleraceUnits.Text) Then
      MessageBox.Show("Please select units for the comparison tolerance")
      Return False
    Else
      m_sTolUnits = ComboBox_ToleraceUnits.Text
    End If
    Return True
  End Function

#End Region

  Private Sub Button_help_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_help.Click
    Dim path As String = Me.GetType().Assembly.Location
    ' Cuts the path at the last slash or backslash, leaving the assembly's folder, so the help
    ' file must sit beside the assembly.
    path = path.Substring(0, path.LastIndexOfAny("\/".ToCharArray()))
    path += "\gsa.chm"
    Help.ShowHelp(Me, path, "gsa.chm::/gsrevit_updatefromgsa.html")
  End Sub

  Private Sub UpdateFromGsaForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    ComboBox_ToleraceUnits.SelectedIndex = 0 ''assume mm
  End Sub

  Private Sub chkMemberType_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkMemberType.CheckedChanged
    ' The warning label follows the checkbox only once the group is enabled; a change made earlier
    ' is not shown until the box is toggled again.
    If GroupBox_VerticalElems.Enabled Then
      If chkMemberType.Checked Then
        lblwarning.Enabled = True
      Else
        lblwarning.Enabled = False
      End If
    End If
  End Sub

  Private Sub chkMismatchID_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkMismatchID.CheckedChanged
    ' Checkbox events can fire inside InitializeComponent, before m_dataBuffer is assigned, so the
    ' buffer is touched only once it exists.
    If m_dataBuffer IsNot Nothing Then
      If (chkMismatchID.Checked.Equals(True)) Then
        m_dataBuffer.m_MapUsingSharedParam = True
      Else
        m_dataBuffer.m_MapUsingSharedParam = False
      End If
    End If
  End Sub

  Private Sub chkuid_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkuid.CheckedChanged
    If m_dataBuffer IsNot Nothing Then
      If chkuid.Checked.Equals(True) Then
        m_dataBuffer.m_bDelete = True
      Else
        m_dataBuffer.m_bDelete = False
      End If
    End If
  End Sub

  Private Sub chkOffset_CheckedChanged(sender As Object, e As EventArgs) Handles chkOffset.CheckedChanged
    If m_dataBuffer IsNot Nothing Then
      If chkOffset.Checked Then
        ' The flag is inverted: a checked box means offsets are kept, so m_bNoOffset is False.
        m_dataBuffer.m_bNoOffset = False
      Else
        m_dataBuffer.m_bNoOffset = True
      End If
    End If
  End Sub

  Private Sub chkAlign_CheckedChanged(sender As Object, e As EventArgs) Handles chkAlign.CheckedChanged
    If m_dataBuffer IsNot Nothing Then
      If chkAlign.Checked Then
        m_dataBuffer.m_bAlign = True
      Else
        m_dataBuffer.m_bAlign = False
      End If
    End If

  End Sub

End Class
