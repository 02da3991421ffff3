Partial Class UpdateFromGsaForm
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

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents quitButton As System.Windows.Forms.Button
    Friend WithEvents gsaFileGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents gsaFilenameLabel As System.Windows.Forms.Label
    Friend WithEvents gsaFilenameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents gsaFileDlgButton As System.Windows.Forms.Button
    Friend WithEvents Button_help As System.Windows.Forms.Button
    Friend WithEvents GroupBox_Tol As System.Windows.Forms.GroupBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents ComboBox_ToleraceUnits As System.Windows.Forms.ComboBox
    Friend WithEvents TextBox_Tolerance As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox_VerticalElems As System.Windows.Forms.GroupBox
    Friend WithEvents chkMemberType As System.Windows.Forms.CheckBox
    Friend WithEvents lblwarning As System.Windows.Forms.Label
    Friend WithEvents chkMismatchID As System.Windows.Forms.CheckBox
    Friend WithEvents cbHoz As ComboBox
    Friend WithEvents Label2 As Label
    Friend WithEvents cbInc As ComboBox
    Friend WithEvents Label3 As Label
    Friend WithEvents cbVer As ComboBox
    Friend WithEvents lblVert As Label
    Friend WithEvents chkuid As CheckBox
    Friend WithEvents chkAlign As CheckBox
    Friend WithEvents chkOffset As CheckBox
    Friend WithEvents okButton As Button

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
      Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(UpdateFromGsaForm))
      Me.okButton = New System.Windows.Forms.Button()
      Me.quitButton = New System.Windows.Forms.Button()
      Me.gsaFileGroupBox = New System.Windows.Forms.GroupBox()
      Me.gsaFilenameLabel = New System.Windows.Forms.Label()
      Me.gsaFilenameTextBox = New System.Windows.Forms.TextBox()
      Me.gsaFileDlgButton = New System.Windows.Forms.Button()
      Me.Button_help = New System.Windows.Forms.Button()
      Me.GroupBox_Tol = New System.Windows.Forms.GroupBox()
      Me.ComboBox_ToleraceUnits = New System.Windows.Forms.ComboBox()
      Me.TextBox_Tolerance = New System.Windows.Forms.TextBox()
      Me.Label1 = New System.Windows.Forms.Label()
      Me.GroupBox_VerticalElems = New System.Windows.Forms.GroupBox()
      Me.chkuid = New System.Windows.Forms.CheckBox()
      Me.cbHoz = New System.Windows.Forms.ComboBox()
      Me.chkMismatchID = New System.Windows.Forms.CheckBox()
      Me.Label2 = New System.Windows.Forms.Label()
      Me.cbInc = New System.Windows.Forms.ComboBox()
      Me.Label3 = New System.Windows.Forms.Label()
      Me.cbVer = New System.Windows.Forms.ComboBox()
      Me.lblVert = New System.Windows.Forms.Label()
      Me.lblwarning = New System.Windows.Forms.Label()
      Me.chkMemberType = New System.Windows.Forms.CheckBox()
      Me.chkAlign = New System.Windows.Forms.CheckBox()
      Me.chkOffset = New System.Windows.Forms.CheckBox()
      Me.gsaFileGroupBox.SuspendLayout()
      Me.GroupBox_Tol.SuspendLayout()
      Me.GroupBox_VerticalElems.SuspendLayout()
      Me.SuspendLayout()
      '
      'okButton
      '
      Me.okButton.Location = New System.Drawing.Point(589, 505)
      Me.okButton.Name = "okButton"
      Me.okButton.Size = New System.Drawing.Size(90, 27)
      Me.okButton.TabIndex = 5
      Me.okButton.Text = "OK"
      '
      'quitButton
      '
      Me.quitButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
      Me.quitButton.Location = New System.Drawing.Point(689, 505)
      Me.quitButton.Name = "quitButton"
      Me.quitButton.Size = New System.Drawing.Size(90, 27)
      Me.quitButton.TabIndex = 6
      Me.quitButton.Text = "Cancel"
      '
      'gsaFileGroupBox
      '
      Me.gsaFileGroupBox.Controls.Add(Me.gsaFilenameLabel)
      Me.gsaFileGroupBox.Controls.Add(Me.gsaFilenameTextBox)
      Me.gsaFileGroupBox.Controls.Add(Me.gsaFileDlgButton)
      Me.gsaFileGroupBox.Location = New System.Drawing.Point(7, 9)
      Me.gsaFileGroupBox.Name = "gsaFileGroupBox"
      Me.gsaFileGroupBox.Size = New System.Drawing.Size(874, 74)
      Me.gsaFileGroupBox.TabIndex = 7
      Me.gsaFileGroupBox.TabStop = False
      Me.gsaFileGroupBox.Text = "GSA File"
      '
      'gsaFilenameLabel
      '
      Me.gsaFilenameLabel.Location = New System.Drawing.Point(12, 30)
      Me.gsaFilenameLabel.Name = "gsaFilenameLabel"
      Me.gsaFilenameLabel.Size = New System.Drawing.Size(67, 18)
      Me.gsaFilenameLabel.TabIndex = 0
      Me.gsaFilenameLabel.Text = "Filename"
      '
      'gsaFilenameTextBox
      '
      Me.gsaFilenameTextBox.Location = New System.Drawing.Point(77, 28)
      Me.gsaFilenameTextBox.Name = "gsaFilenameTextBox"
      Me.gsaFilenameTextBox.Size = New System.Drawing.Size(717, 22)
      Me.gsaFilenameTextBox.TabIndex = 1
      Me.gsaFilenameTextBox.Text = "*"
      '
      'gsaFileDlgButton
      '
      Me.gsaFileDlgButton.Location = New System.Drawing.Point(802, 25)
      Me.gsaFileDlgButton.Name = "gsaFileDlgButton"
      Me.gsaFileDlgButton.Size = New System.Drawing.Size(28, 27)
      Me.gsaFileDlgButton.TabIndex = 2
      Me.gsaFileDlgButton.Text = "..."
      '
      'Button_help
      '
      Me.Button_help.Location = New System.Drawing.Point(788, 505)
      Me.Button_help.Name = "Button_help"
      Me.Button_help.Size = New System.Drawing.Size(90, 27)
      Me.Button_help.TabIndex = 8
      Me.Button_help.Text = "Help"
      Me.Button_help.UseVisualStyleBackColor = True
      '
      'GroupBox_Tol
      '
      Me.GroupBox_Tol.Controls.Add(Me.ComboBox_ToleraceUnits)
      Me.GroupBox_Tol.Controls.Add(Me.TextBox_Tolerance)
      Me.GroupBox_Tol.Controls.Add(Me.Label1)
      Me.GroupBox_Tol.Location = New System.Drawing.Point(7, 98)
      Me.GroupBox_Tol.Name = "GroupBox_Tol"
      Me.GroupBox_Tol.Size = New System.Drawing.Size(874, 60)
      Me.GroupBox_Tol.TabIndex = 9
      Me.GroupBox_Tol.TabStop = False
      Me.GroupBox_Tol.Text = "Tolerance"
      '
      'ComboBox_ToleraceUnits
      '
      Me.ComboBox_ToleraceUnits.FormattingEnabled = True
      Me.ComboBox_ToleraceUnits.Items.AddRange(New Object() {"mm"})
      Me.ComboBox_ToleraceUnits.Location = New System.Drawing.Point(440, 24)
      Me.ComboBox_ToleraceUnits.Name = "ComboBox_ToleraceUnits"
      Me.ComboBox_ToleraceUnits.Size = New System.Drawing.Size(56, 24)
      Me.ComboBox_ToleraceUnits.TabIndex = 2
      '
      'TextBox_Tolerance
      '
      Me.TextBox_Tolerance.Location = New System.Drawing.Point(366, 24)
      Me.TextBox_Tolerance.Name = "TextBox_Tolerance"
      Me.TextBox_Tolerance.Size = New System.Drawing.Size(66, 22)
      Me.TextBox_Tolerance.TabIndex = 1
      Me.TextBox_Tolerance.Text = "10"
      '
      'Label1
      '
      Me.Label1.AutoSize = True
      Me.Label1.Location = New System.Drawing.Point(12, 28)
      Me.Label1.Name = "Label1"
      Me.Label1.Size = New System.Drawing.Size(241, 17)
      Me.Label1.TabIndex = 0
      Me.Label1.Text = "Tolerance for comparing coordinates"
      '
      'GroupBox_VerticalElems
      '
      Me.GroupBox_VerticalElems.Controls.Add(Me.chkuid)
      Me.GroupBox_VerticalElems.Controls.Add(Me.cbHoz)
      Me.GroupBox_VerticalElems.Controls.Add(Me.chkMismatchID)
      Me.GroupBox_VerticalElems.Controls.Add(Me.Label2)
      Me.GroupBox_VerticalElems.Controls.Add(Me.cbInc)
      Me.GroupBox_VerticalElems.Controls.Add(Me.Label3)
      Me.GroupBox_VerticalElems.Controls.Add(Me.cbVer)
      Me.GroupBox_VerticalElems.Controls.Add(Me.lblVert)
      Me.GroupBox_VerticalElems.Controls.Add(Me.lblwarning)
      Me.GroupBox_VerticalElems.Controls.Add(Me.chkMemberType)
      Me.GroupBox_VerticalElems.Location = New System.Drawing.Point(7, 242)
      Me.GroupBox_VerticalElems.Name = "GroupBox_VerticalElems"
      Me.GroupBox_VerticalElems.Size = New System.Drawing.Size(874, 252)
      Me.GroupBox_VerticalElems.TabIndex = 10
      Me.GroupBox_VerticalElems.TabStop = False
      Me.GroupBox_VerticalElems.Text = "Coordination of members/elements"
      '
      'chkuid
      '
      Me.chkuid.AutoSize = True
      Me.chkuid.Checked = True
      Me.chkuid.CheckState = System.Windows.Forms.CheckState.Checked
      Me.chkuid.Location = New System.Drawing.Point(12, 190)
      Me.chkuid.Name = "chkuid"
      Me.chkuid.Size = New System.Drawing.Size(416, 21)
      Me.chkuid.TabIndex = 12
      Me.chkuid.Text = "Delete Revit entities where there is no matching GSA entities."
      Me.chkuid.TextImageRelation = System.Windows.Forms.TextImageRelation.ImageAboveText
      Me.chkuid.UseVisualStyleBackColor = True
      '
      'cbHoz
      '
      Me.cbHoz.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
      Me.cbHoz.FormattingEnabled = True
      Me.cbHoz.Items.AddRange(New Object() {"Revit Beams", "Revit Braces"})
      Me.cbHoz.Location = New System.Drawing.Point(286, 95)
      Me.cbHoz.Name = "cbHoz"
      Me.cbHoz.Size = New System.Drawing.Size(144, 24)
      Me.cbHoz.TabIndex = 15
      '
      'chkMismatchID
      '
      Me.chkMismatchID.AutoSize = True
      Me.chkMismatchID.Checked = True
      Me.chkMismatchID.CheckState = System.Windows.Forms.CheckState.Checked
      Me.chkMismatchID.Location = New System.Drawing.Point(12, 218)
      Me.chkMismatchID.Name = "chkMismatchID"
      Me.chkMismatchID.Size = New System.Drawing.Size(728, 21)
      Me.chkMismatchID.TabIndex = 11
      Me.chkMismatchID.Text = "Map Revit entities using the 'GSA entities id shared parameter' where there is no " & _
    "mapping by 'unique ID' : 'SID'."
      Me.chkMismatchID.UseVisualStyleBackColor = True
      '
      'Label2
      '
      Me.Label2.AutoSize = True
      Me.Label2.Location = New System.Drawing.Point(12, 99)
      Me.Label2.Name = "Label2"
      Me.Label2.Size = New System.Drawing.Size(228, 17)
      Me.Label2.TabIndex = 14
      Me.Label2.Text = "Horizontal GSA members/elements"
      '
      'cbInc
      '
      Me.cbInc.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
      Me.cbInc.FormattingEnabled = True
      Me.cbInc.Items.AddRange(New Object() {"Revit Beams", "Revit Braces", "Revit Columns"})
      Me.cbInc.Location = New System.Drawing.Point(286, 60)
      Me.cbInc.Name = "cbInc"
      Me.cbInc.Size = New System.Drawing.Size(144, 24)
      Me.cbInc.TabIndex = 13
      '
      'Label3
      '
      Me.Label3.AutoSize = True
      Me.Label3.Location = New System.Drawing.Point(12, 65)
      Me.Label3.Name = "Label3"
      Me.Label3.Size = New System.Drawing.Size(212, 17)
      Me.Label3.TabIndex = 12
      Me.Label3.Text = "Inclined GSA members/elements"
      '
      'cbVer
      '
      Me.cbVer.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
      Me.cbVer.FormattingEnabled = True
      Me.cbVer.Items.AddRange(New Object() {"Revit Columns", "Revit Braces"})
      Me.cbVer.Location = New System.Drawing.Point(286, 25)
      Me.cbVer.Name = "cbVer"
      Me.cbVer.Size = New System.Drawing.Size(144, 24)
      Me.cbVer.TabIndex = 11
      '
      'lblVert
      '
      Me.lblVert.AutoSize = True
      Me.lblVert.Location = New System.Drawing.Point(12, 30)
      Me.lblVert.Name = "lblVert"
      Me.lblVert.Size = New System.Drawing.Size(211, 17)
      Me.lblVert.TabIndex = 10
      Me.lblVert.Text = "Vertical GSA members/elements"
      '
      'lblwarning
      '
      Me.lblwarning.AutoSize = True
      Me.lblwarning.Enabled = False
      Me.lblwarning.Location = New System.Drawing.Point(46, 156)
      Me.lblwarning.Name = "lblwarning"
      Me.lblwarning.Size = New System.Drawing.Size(810, 34)
      Me.lblwarning.TabIndex = 5
      Me.lblwarning.Text = resources.GetString("lblwarning.Text")
      '
      'chkMemberType
      '
      Me.chkMemberType.AutoSize = True
      Me.chkMemberType.Location = New System.Drawing.Point(12, 133)
      Me.chkMemberType.Name = "chkMemberType"
      Me.chkMemberType.Size = New System.Drawing.Size(367, 21)
      Me.chkMemberType.TabIndex = 4
      Me.chkMemberType.Text = "Determine Revit element type from GSA member type"
      Me.chkMemberType.UseVisualStyleBackColor = True
      '
      'chkAlign
      '
      Me.chkAlign.AutoSize = True
      Me.chkAlign.Location = New System.Drawing.Point(7, 173)
      Me.chkAlign.Name = "chkAlign"
      Me.chkAlign.Size = New System.Drawing.Size(311, 21)
      Me.chkAlign.TabIndex = 12
      Me.chkAlign.Text = "Align imported model from project base point"
      Me.chkAlign.UseVisualStyleBackColor = True
      '
      'chkOffset
      '
      Me.chkOffset.AutoSize = True
      Me.chkOffset.Location = New System.Drawing.Point(7, 208)
      Me.chkOffset.Name = "chkOffset"
      Me.chkOffset.Size = New System.Drawing.Size(787, 21)
      Me.chkOffset.TabIndex = 11
      Me.chkOffset.Text = "imported model such that the GSA global origin is located at the Revit Project Bas" & _
    "e Point (else at the Revit Survey Point)"
      Me.chkOffset.UseVisualStyleBackColor = True
      '
      'UpdateFromGsaForm
      '
      Me.AutoScaleBaseSize = New System.Drawing.Size(6, 15)
      Me.ClientSize = New System.Drawing.Size(889, 558)
      Me.Controls.Add(Me.chkAlign)
      Me.Controls.Add(Me.chkOffset)
      Me.Controls.Add(Me.GroupBox_VerticalElems)
      Me.Controls.Add(Me.GroupBox_Tol)
      Me.Controls.Add(Me.Button_help)
      Me.Controls.Add(Me.gsaFileGroupBox)
      Me.Controls.Add(Me.okButton)
      Me.Controls.Add(Me.quitButton)
      Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
      Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
      Me.MaximizeBox = False
      Me.MinimizeBox = False
      Me.Name = "UpdateFromGsaForm"
      Me.ShowInTaskbar = False
      Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
      Me.Text = "Update from Pellenex GSA"
      Me.gsaFileGroupBox.ResumeLayout(False)
      Me.gsaFileGroupBox.PerformLayout()
      Me.GroupBox_Tol.ResumeLayout(False)
      Me.GroupBox_Tol.PerformLayout()
      Me.GroupBox_VerticalElems.ResumeLayout(False)
      Me.GroupBox_VerticalElems.PerformLayout()
      Me.ResumeLayout(False)
      Me.PerformLayout()

    End Sub

End Class
