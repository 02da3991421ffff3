<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LogForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents closeButton As System.Windows.Forms.Button
    Friend WithEvents logRichTextBox As System.Windows.Forms.RichTextBox
    Friend WithEvents ProgressBar_elem As System.Windows.Forms.ProgressBar
    Friend WithEvents saveLogButton As System.Windows.Forms.Button

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(LogForm))
        Me.closeButton = New System.Windows.Forms.Button
        Me.logRichTextBox = New System.Windows.Forms.RichTextBox
        Me.saveLogButton = New System.Windows.Forms.Button
        Me.ProgressBar_elem = New System.Windows.Forms.ProgressBar
        Me.SuspendLayout()
        '
        'closeButton
        '
        Me.closeButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.closeButton.Location = New System.Drawing.Point(253, 304)
        Me.closeButton.Name = "closeButton"
        Me.closeButton.Size = New System.Drawing.Size(64, 23)
        Me.closeButton.TabIndex = 1
        Me.closeButton.Text = "Close"
        '
        'logRichTextBox
        '
        Me.logRichTextBox.Location = New System.Drawing.Point(8, 8)
        Me.logRichTextBox.Name = "logRichTextBox"
        Me.logRichTextBox.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.ForcedBoth
        Me.logRichTextBox.Size = New System.Drawing.Size(476, 288)
        Me.logRichTextBox.TabIndex = 2
        Me.logRichTextBox.Text = ""
        Me.logRichTextBox.WordWrap = False
        '
        'saveLogButton
        '
        Me.saveLogButton.Location = New System.Drawing.Point(175, 304)
        Me.saveLogButton.Name = "saveLogButton"
        Me.saveLogButton.Size = New System.Drawing.Size(64, 23)
        Me.saveLogButton.TabIndex = 3
        Me.saveLogButton.Text = "Save Log"
        '
        'ProgressBar_elem
        '
        Me.ProgressBar_elem.Location = New System.Drawing.Point(8, 310)
        Me.ProgressBar_elem.Name = "ProgressBar_elem"
        Me.ProgressBar_elem.Size = New System.Drawing.Size(123, 10)
        Me.ProgressBar_elem.Step = 1
        Me.ProgressBar_elem.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.ProgressBar_elem.TabIndex = 4
        Me.ProgressBar_elem.Visible = False
        '
        'LogForm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(494, 330)
        Me.Controls.Add(Me.ProgressBar_elem)
        Me.Controls.Add(Me.saveLogButton)
        Me.Controls.Add(Me.closeButton)
        Me.Controls.Add(Me.logRichTextBox)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "LogForm"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Pellenex Log"
        Me.ResumeLayout(False)

    End Sub
End Class
