<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ExportMappingForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.grdExportMapping = New System.Windows.Forms.DataGridView()
        Me.grdSecRef = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.grdColGsaSecRef = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.grdColName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.grdDesc = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.grdUsage = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnHelp = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        CType(Me.grdExportMapping, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'grdExportMapping
        '
        Me.grdExportMapping.AllowUserToAddRows = False
        Me.grdExportMapping.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grdExportMapping.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grdExportMapping.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.grdSecRef, Me.grdColGsaSecRef, Me.grdColName, Me.grdDesc, Me.grdUsage})
        Me.grdExportMapping.Location = New System.Drawing.Point(12, 26)
        Me.grdExportMapping.Name = "grdExportMapping"
        Me.grdExportMapping.Size = New System.Drawing.Size(684, 217)
        Me.grdExportMapping.TabIndex = 0
        '
        'grdSecRef
        '
        Me.grdSecRef.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.ColumnHeader
        Me.grdSecRef.HeaderText = "Revit Sec Ref"
        Me.grdSecRef.Name = "grdSecRef"
        Me.grdSecRef.ReadOnly = True
        Me.grdSecRef.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.grdSecRef.Width = 99
        '
        'grdColGsaSecRef
        '
        Me.grdColGsaSecRef.HeaderText = "GSA Sec Ref"
        Me.grdColGsaSecRef.Name = "grdColGsaSecRef"
        '
        'grdColName
        '
        Me.grdColName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.grdColName.HeaderText = "Name"
        Me.grdColName.Name = "grdColName"
        '
        'grdDesc
        '
        Me.grdDesc.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.grdDesc.HeaderText = "GsaDescription"
        Me.grdDesc.Name = "grdDesc"
        '
        'grdUsage
        '
        Me.grdUsage.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.ColumnHeader
        Me.grdUsage.HeaderText = "Usage"
        Me.grdUsage.Name = "grdUsage"
        Me.grdUsage.ReadOnly = True
        Me.grdUsage.Width = 63
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(458, 247)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(75, 23)
        Me.btnOK.TabIndex = 1
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnHelp
        '
        Me.btnHelp.Location = New System.Drawing.Point(620, 247)
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.Size = New System.Drawing.Size(75, 23)
        Me.btnHelp.TabIndex = 2
        Me.btnHelp.Text = "Help"
        Me.btnHelp.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(539, 247)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.TabIndex = 3
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(13, 7)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(367, 13)
        Me.Label1.TabIndex = 4
        Me.Label1.Text = "List of section retrive from GSA section description shared parameter in Revit"
        '
        'ExportMappingForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(708, 274)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.btnCancel)
        Me.Controls.Add(Me.btnHelp)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.grdExportMapping)
        Me.Name = "ExportMappingForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "ExportMappingForm"
        CType(Me.grdExportMapping, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents grdExportMapping As System.Windows.Forms.DataGridView
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnHelp As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents grdSecRef As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents grdColGsaSecRef As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents grdColName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents grdDesc As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents grdUsage As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Label1 As System.Windows.Forms.Label
End Class
