Imports System.ComponentModel

Public Class LogForm

    Protected m_sLogFilename As String = Nothing
    Protected m_bAutoSave As Boolean = False

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' With bAutoSave, the log is written to sLogFilename on close instead of through the Save
    ''' button.
    ''' </summary>
    Public Sub New(ByVal sLogFilename As String, ByVal bAutoSave As Boolean)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialisation code after the InitializeComponent() call
        m_sLogFilename = sLogFilename
        m_bAutoSave = bAutoSave
    End Sub

    Private Sub LogForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        logRichTextBox.BackColor = Color.Azure
        If m_bAutoSave Then
            saveLogButton.Visible = False
        End If

    End Sub

    Private Sub LogForm_Layout(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LayoutEventArgs) Handles MyBase.Layout

        Dim h, w, hMargin, wMargin, wButtons As Integer

        wMargin = 5
        wButtons = 64
        h = 23
        hMargin = 16

        ' With the designer's 494x330 client area the box is 484x292 at (5,5), and the buttons sit
        ' at y=302.
        logRichTextBox.SetBounds(wMargin, wMargin, Me.ClientSize.Width - wMargin * 2, Me.ClientSize.Height - wMargin * 3 - h, BoundsSpecified.All)


        If m_bAutoSave Then
            ' The Save button is hidden in auto-save mode, so only Close is centred (x=215 at
            ' width 494).
            closeButton.SetBounds(CInt((Me.ClientSize.Width - wButtons) / 2), Me.ClientSize.Height - h - wMargin, wButtons, h, BoundsSpecified.All)
        Else
            ' At width 494, Save sits at x=175 and Close at x=255, leaving a 16-pixel gap centred
            ' on the form.
            saveLogButton.SetBounds(CInt((Me.ClientSize.Width - hMargin) / 2 - wButtons), Me.ClientSize.Height - h - wMargin, wButtons, h, BoundsSpecified.All)
            closeButton.SetBounds(CInt((Me.ClientSize.Width + hMargin) / 2), Me.ClientSize.Height - h - wMargin, wButtons, h, BoundsSpecified.All)
        End If

    End Sub

    Private Sub saveFileDlgButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles saveLogButton.Click

        Dim saveFileDlg As New SaveFileDialog

        saveFileDlg.Title = "Save Log As"
        saveFileDlg.DefaultExt = "*.rtf"
        saveFileDlg.Filter = "RTF Files|*.rtf|txt files (*.txt)|*.txt"
        saveFileDlg.FileName = m_sLogFilename

        If saveFileDlg.ShowDialog = System.Windows.Forms.DialogResult.OK And saveFileDlg.FileName.Length > 0 Then

            m_sLogFilename = saveFileDlg.FileName
            ' ".rtf" in any case keeps formatting; every other extension, including .txt, saves as
            ' plain text.
            If String.Compare(m_sLogFilename.Substring(m_sLogFilename.Length - 4), ".rTf", True) = 0 Then
                logRichTextBox.SaveFile(m_sLogFilename, RichTextBoxStreamType.RichNoOleObjs)
            Else
                logRichTextBox.SaveFile(m_sLogFilename, RichTextBoxStreamType.PlainText)
            End If

        End If

    End Sub

    Private Sub LogForm_Closing(ByVal sender As Object, ByVal e As CancelEventArgs) Handles MyBase.Closing

        ' Needs the constructor's filename, at least four characters long.
        If m_bAutoSave Then

            If String.Compare(m_sLogFilename.Substring(m_sLogFilename.Length - 4), ".rTf", True) = 0 Then
                logRichTextBox.SaveFile(m_sLogFilename, RichTextBoxStreamType.RichNoOleObjs)
            Else
                logRichTextBox.SaveFile(m_sLogFilename, RichTextBoxStreamType.PlainText)
            End If

        End If

    End Sub

    Public Sub AppendRtf(ByRef sRtfIn As String)

        Dim sHead As String = "{\rtf1\ansi"
        ' Entry 0 is empty (auto colour), so \cf1 is black, \cf2 blue, \cf6 red and \cf16 pale in
        ' the caller's RTF.
        sHead &= "{\colortbl;"                  'NB, this has a 0-based index, and 1-based reference
        sHead &= "\red0\green0\blue0;"          'black (doesn't seem to be reproduced visibly by RichTextBox_s
        sHead &= "\red0\green0\blue255;"        'blue
        sHead &= "\red0\green255\blue255;"      'cyan
        sHead &= "\red0\green255\blue0;"        'green
        sHead &= "\red255\green0\blue255;"      'magenta
        sHead &= "\red255\green0\blue0;"        'red
        sHead &= "\red255\green255\blue0;"      'yellow
        sHead &= "\red255\green255\blue255;"    'white (doesn't seem to be reproduced visibly by RichTextBox_s
        sHead &= "\red0\green0\blue128;"        'dark blue
        sHead &= "\red0\green128\blue128;"      'dark cyan
        sHead &= "\red0\green128\blue0;"        'dark green
        sHead &= "\red128\green0\blue128;"      'dark magenta
        sHead &= "\red128\green0\blue0;"        'dark red
        sHead &= "\red128\green128\blue0;"      'dark yellow
        sHead &= "\red128\green128\blue128;"    'gray
        sHead &= "\red192\green192\blue192;"    'pale
        sHead &= "}\cf0 "                       'NB, this has a 0-based index, and 1-based reference

        ' Rtf.Length counts markup, so it is never shorter than the text, and the caret lands at
        ' the end of the log.
        logRichTextBox.SelectionStart = logRichTextBox.Rtf.Length
        ' The closing brace balances the "{\rtf1" group opened by the header.
        logRichTextBox.SelectedRtf = sHead & sRtfIn & "}"
        ' Mono keeps the last paragraph mark of an insert as a line feed inside the line, which is
        ' neither shown nor saved as a break: once the log ends with one, the box is read back in.
        If logRichTextBox.Text.EndsWith(vbLf) Then logRichTextBox.Rtf = logRichTextBox.Rtf
        logRichTextBox.Refresh()
        logRichTextBox.ScrollToCaret()
        logRichTextBox.Invalidate()

    End Sub

    Private Sub Button_Help_Click(ByVal sender As Object, ByVal e As EventArgs)

        Dim sHelpFile As String = Me.GetType().Assembly.Location
        sHelpFile = sHelpFile.Substring(0, sHelpFile.LastIndexOfAny("\/".ToCharArray()))
        sHelpFile &= "\gsa.chm"
        System.Windows.Forms.Help.ShowHelp(Me, sHelpFile, "gsa.chm::/gsrevit_recommendedpractice.html")

    End Sub

    Private Sub logRichTextBox_LinkClicked(ByVal sender As Object, ByVal e As LinkClickedEventArgs) Handles logRichTextBox.LinkClicked

        ' The clicked link's text is ignored; every link opens the same support mail.
        Dim p As Process = Process.Start("mailto:support@vendor.example?subject=Pellenex%20GSA%208.2:%20GsRevit")

    End Sub

End Class
