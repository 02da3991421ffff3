Partial Class ExportToGsaForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    Friend WithEvents quitButton As System.Windows.Forms.Button
    Friend WithEvents openGsaSessionCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents okButton As System.Windows.Forms.Button
    Friend WithEvents gsaFilenameLabel As System.Windows.Forms.Label
    Friend WithEvents gsaFilenameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents gsaFileDlgButton As System.Windows.Forms.Button
    Friend WithEvents syncGsaCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents gsaFileGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents layerGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents entitiesGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents sectionsGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents allSectionsRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents refedSectionsRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents selectedEntitiesRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents allEntitiesRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents elementsLayerRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents membersLayerRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents Button_Help As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents rbDescParameter As System.Windows.Forms.RadioButton
    Friend WithEvents rbNameParameter As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton1 As System.Windows.Forms.RadioButton
    Friend WithEvents grpOffset As System.Windows.Forms.GroupBox
    Friend WithEvents chkOffset As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents btnDown As System.Windows.Forms.Button
    Friend WithEvents btnUp As System.Windows.Forms.Button
    Friend WithEvents lstExportOption As System.Windows.Forms.ListBox
    Friend WithEvents ChkShared As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents lblMapping As System.Windows.Forms.Label
    Friend WithEvents lblrowwarnings As System.Windows.Forms.Label
    Friend WithEvents grdColumn As System.Windows.Forms.DataGridView
    Friend WithEvents grdFraming As System.Windows.Forms.DataGridView
    Friend WithEvents MappingsDataSet As Pellenex.Gsa.GsRevit.mappingsDataSet
    Friend WithEvents GsRvtColumnsBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents GsRvt_ColumnsTableAdapter As Pellenex.Gsa.GsRevit.mappingsDataSetTableAdapters.GsRvt_ColumnsTableAdapter
    Friend WithEvents GsRvtFramingBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents GsRvt_FramingTableAdapter As Pellenex.Gsa.GsRevit.mappingsDataSetTableAdapters.GsRvt_FramingTableAdapter
    Friend WithEvents GSASectionDescriptionDataGridViewTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents RevitFamilyTypeDataGridViewTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents RevitFamilyDataGridViewTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents GSASectionDescriptionDataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents RevitFamilyTypeDataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents RevitFamilyDataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents btnCsv_framing As System.Windows.Forms.Button
    Friend WithEvents btnCsv_column As System.Windows.Forms.Button
    Friend WithEvents btnExport As System.Windows.Forms.Button
    Friend WithEvents btnExportCol As System.Windows.Forms.Button
    Friend WithEvents grpLoad As System.Windows.Forms.GroupBox
    Friend WithEvents chkLine As System.Windows.Forms.CheckBox
    Friend WithEvents chkArea As System.Windows.Forms.CheckBox
    Friend WithEvents lblImortFraming As System.Windows.Forms.Label
    Friend WithEvents lblcolumnImport As System.Windows.Forms.Label
    Friend WithEvents clearLogCheckBox As System.Windows.Forms.CheckBox

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ExportToGsaForm))
        Me.gsaFileGroupBox = New System.Windows.Forms.GroupBox()
        Me.gsaFilenameLabel = New System.Windows.Forms.Label()
        Me.gsaFilenameTextBox = New System.Windows.Forms.TextBox()
        Me.gsaFileDlgButton = New System.Windows.Forms.Button()
        Me.syncGsaCheckBox = New System.Windows.Forms.CheckBox()
        Me.entitiesGroupBox = New System.Windows.Forms.GroupBox()
        Me.selectedEntitiesRadioButton = New System.Windows.Forms.RadioButton()
        Me.allEntitiesRadioButton = New System.Windows.Forms.RadioButton()
        Me.openGsaSessionCheckBox = New System.Windows.Forms.CheckBox()
        Me.okButton = New System.Windows.Forms.Button()
        Me.quitButton = New System.Windows.Forms.Button()
        Me.layerGroupBox = New System.Windows.Forms.GroupBox()
        Me.elementsLayerRadioButton = New System.Windows.Forms.RadioButton()
        Me.membersLayerRadioButton = New System.Windows.Forms.RadioButton()
        Me.sectionsGroupBox = New System.Windows.Forms.GroupBox()
        Me.refedSectionsRadioButton = New System.Windows.Forms.RadioButton()
        Me.allSectionsRadioButton = New System.Windows.Forms.RadioButton()
        Me.clearLogCheckBox = New System.Windows.Forms.CheckBox()
        Me.Button_Help = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.RadioButton1 = New System.Windows.Forms.RadioButton()
        Me.rbDescParameter = New System.Windows.Forms.RadioButton()
        Me.rbNameParameter = New System.Windows.Forms.RadioButton()
        Me.grpOffset = New System.Windows.Forms.GroupBox()
        Me.chkOffset = New System.Windows.Forms.CheckBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.btnDown = New System.Windows.Forms.Button()
        Me.btnUp = New System.Windows.Forms.Button()
        Me.lstExportOption = New System.Windows.Forms.ListBox()
        Me.ChkShared = New System.Windows.Forms.CheckBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.lblImortFraming = New System.Windows.Forms.Label()
        Me.lblcolumnImport = New System.Windows.Forms.Label()
        Me.btnExport = New System.Windows.Forms.Button()
        Me.btnExportCol = New System.Windows.Forms.Button()
        Me.btnCsv_framing = New System.Windows.Forms.Button()
        Me.btnCsv_column = New System.Windows.Forms.Button()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.lblMapping = New System.Windows.Forms.Label()
        Me.lblrowwarnings = New System.Windows.Forms.Label()
        Me.grdColumn = New System.Windows.Forms.DataGridView()
        Me.GSASectionDescriptionDataGridViewTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.RevitFamilyTypeDataGridViewTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.RevitFamilyDataGridViewTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.GsRvtColumnsBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.MappingsDataSet = New Pellenex.Gsa.GsRevit.mappingsDataSet()
        Me.grdFraming = New System.Windows.Forms.DataGridView()
        Me.GSASectionDescriptionDataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.RevitFamilyTypeDataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.RevitFamilyDataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.GsRvtFramingBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.GsRvt_ColumnsTableAdapter = New Pellenex.Gsa.GsRevit.mappingsDataSetTableAdapters.GsRvt_ColumnsTableAdapter()
        Me.GsRvt_FramingTableAdapter = New Pellenex.Gsa.GsRevit.mappingsDataSetTableAdapters.GsRvt_FramingTableAdapter()
        Me.grpLoad = New System.Windows.Forms.GroupBox()
        Me.chkLine = New System.Windows.Forms.CheckBox()
        Me.chkArea = New System.Windows.Forms.CheckBox()
        Me.gsaFileGroupBox.SuspendLayout()
        Me.entitiesGroupBox.SuspendLayout()
        Me.layerGroupBox.SuspendLayout()
        Me.sectionsGroupBox.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.grpOffset.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        CType(Me.grdColumn, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GsRvtColumnsBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MappingsDataSet, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grdFraming, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GsRvtFramingBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpLoad.SuspendLayout()
        Me.SuspendLayout()
        '
        'gsaFileGroupBox
        '
        Me.gsaFileGroupBox.Controls.Add(Me.gsaFilenameLabel)
        Me.gsaFileGroupBox.Controls.Add(Me.gsaFilenameTextBox)
        Me.gsaFileGroupBox.Controls.Add(Me.gsaFileDlgButton)
        Me.gsaFileGroupBox.Controls.Add(Me.syncGsaCheckBox)
        Me.gsaFileGroupBox.Location = New System.Drawing.Point(12, 1)
        Me.gsaFileGroupBox.Name = "gsaFileGroupBox"
        Me.gsaFileGroupBox.Size = New System.Drawing.Size(774, 82)
        Me.gsaFileGroupBox.TabIndex = 2
        Me.gsaFileGroupBox.TabStop = False
        Me.gsaFileGroupBox.Text = "GSA file"
        '
        'gsaFilenameLabel
        '
        Me.gsaFilenameLabel.Location = New System.Drawing.Point(10, 21)
        Me.gsaFilenameLabel.Name = "gsaFilenameLabel"
        Me.gsaFilenameLabel.Size = New System.Drawing.Size(67, 18)
        Me.gsaFilenameLabel.TabIndex = 0
        Me.gsaFilenameLabel.Text = "Filename"
        '
        'gsaFilenameTextBox
        '
        Me.gsaFilenameTextBox.Location = New System.Drawing.Point(77, 18)
        Me.gsaFilenameTextBox.Name = "gsaFilenameTextBox"
        Me.gsaFilenameTextBox.Size = New System.Drawing.Size(529, 22)
        Me.gsaFilenameTextBox.TabIndex = 1
        Me.gsaFilenameTextBox.Text = "*"
        '
        'gsaFileDlgButton
        '
        Me.gsaFileDlgButton.Location = New System.Drawing.Point(628, 16)
        Me.gsaFileDlgButton.Name = "gsaFileDlgButton"
        Me.gsaFileDlgButton.Size = New System.Drawing.Size(28, 27)
        Me.gsaFileDlgButton.TabIndex = 2
        Me.gsaFileDlgButton.Text = "..."
        '
        'syncGsaCheckBox
        '
        Me.syncGsaCheckBox.Location = New System.Drawing.Point(10, 45)
        Me.syncGsaCheckBox.Name = "syncGsaCheckBox"
        Me.syncGsaCheckBox.Size = New System.Drawing.Size(345, 28)
        Me.syncGsaCheckBox.TabIndex = 3
        Me.syncGsaCheckBox.Text = "Synchronise existing GSA file with Revit model"
        '
        'entitiesGroupBox
        '
        Me.entitiesGroupBox.Controls.Add(Me.selectedEntitiesRadioButton)
        Me.entitiesGroupBox.Controls.Add(Me.allEntitiesRadioButton)
        Me.entitiesGroupBox.Location = New System.Drawing.Point(338, 89)
        Me.entitiesGroupBox.Name = "entitiesGroupBox"
        Me.entitiesGroupBox.Size = New System.Drawing.Size(170, 74)
        Me.entitiesGroupBox.TabIndex = 4
        Me.entitiesGroupBox.TabStop = False
        Me.entitiesGroupBox.Text = "Entities"
        '
        'selectedEntitiesRadioButton
        '
        Me.selectedEntitiesRadioButton.AutoSize = True
        Me.selectedEntitiesRadioButton.Location = New System.Drawing.Point(10, 44)
        Me.selectedEntitiesRadioButton.Name = "selectedEntitiesRadioButton"
        Me.selectedEntitiesRadioButton.Size = New System.Drawing.Size(159, 21)
        Me.selectedEntitiesRadioButton.TabIndex = 1
        Me.selectedEntitiesRadioButton.Text = "Export selection only"
        '
        'allEntitiesRadioButton
        '
        Me.allEntitiesRadioButton.AutoSize = True
        Me.allEntitiesRadioButton.Checked = True
        Me.allEntitiesRadioButton.Location = New System.Drawing.Point(11, 17)
        Me.allEntitiesRadioButton.Name = "allEntitiesRadioButton"
        Me.allEntitiesRadioButton.Size = New System.Drawing.Size(136, 21)
        Me.allEntitiesRadioButton.TabIndex = 0
        Me.allEntitiesRadioButton.TabStop = True
        Me.allEntitiesRadioButton.Text = "Export all entities"
        '
        'openGsaSessionCheckBox
        '
        Me.openGsaSessionCheckBox.Location = New System.Drawing.Point(379, 707)
        Me.openGsaSessionCheckBox.Name = "openGsaSessionCheckBox"
        Me.openGsaSessionCheckBox.Size = New System.Drawing.Size(144, 28)
        Me.openGsaSessionCheckBox.TabIndex = 7
        Me.openGsaSessionCheckBox.Text = "Open GSA session"
        '
        'okButton
        '
        Me.okButton.Location = New System.Drawing.Point(479, 738)
        Me.okButton.Name = "okButton"
        Me.okButton.Size = New System.Drawing.Size(90, 27)
        Me.okButton.TabIndex = 0
        Me.okButton.Text = "OK"
        '
        'quitButton
        '
        Me.quitButton.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.quitButton.Location = New System.Drawing.Point(578, 738)
        Me.quitButton.Name = "quitButton"
        Me.quitButton.Size = New System.Drawing.Size(90, 27)
        Me.quitButton.TabIndex = 1
        Me.quitButton.Text = "Cancel"
        '
        'layerGroupBox
        '
        Me.layerGroupBox.Controls.Add(Me.elementsLayerRadioButton)
        Me.layerGroupBox.Controls.Add(Me.membersLayerRadioButton)
        Me.layerGroupBox.Location = New System.Drawing.Point(12, 89)
        Me.layerGroupBox.Name = "layerGroupBox"
        Me.layerGroupBox.Size = New System.Drawing.Size(314, 74)
        Me.layerGroupBox.TabIndex = 3
        Me.layerGroupBox.TabStop = False
        Me.layerGroupBox.Text = "GSA layer"
        '
        'elementsLayerRadioButton
        '
        Me.elementsLayerRadioButton.AutoSize = True
        Me.elementsLayerRadioButton.Location = New System.Drawing.Point(10, 44)
        Me.elementsLayerRadioButton.Name = "elementsLayerRadioButton"
        Me.elementsLayerRadioButton.Size = New System.Drawing.Size(309, 21)
        Me.elementsLayerRadioButton.TabIndex = 1
        Me.elementsLayerRadioButton.Text = "Export to GSA analysis layer (elements only)"
        '
        'membersLayerRadioButton
        '
        Me.membersLayerRadioButton.AutoSize = True
        Me.membersLayerRadioButton.Checked = True
        Me.membersLayerRadioButton.Location = New System.Drawing.Point(10, 17)
        Me.membersLayerRadioButton.Name = "membersLayerRadioButton"
        Me.membersLayerRadioButton.Size = New System.Drawing.Size(303, 21)
        Me.membersLayerRadioButton.TabIndex = 0
        Me.membersLayerRadioButton.TabStop = True
        Me.membersLayerRadioButton.Text = "Export to GSA design layer (recommended)"
        '
        'sectionsGroupBox
        '
        Me.sectionsGroupBox.Controls.Add(Me.refedSectionsRadioButton)
        Me.sectionsGroupBox.Controls.Add(Me.allSectionsRadioButton)
        Me.sectionsGroupBox.Location = New System.Drawing.Point(520, 89)
        Me.sectionsGroupBox.Name = "sectionsGroupBox"
        Me.sectionsGroupBox.Size = New System.Drawing.Size(266, 74)
        Me.sectionsGroupBox.TabIndex = 5
        Me.sectionsGroupBox.TabStop = False
        Me.sectionsGroupBox.Text = "Properties and materials"
        '
        'refedSectionsRadioButton
        '
        Me.refedSectionsRadioButton.AutoSize = True
        Me.refedSectionsRadioButton.Location = New System.Drawing.Point(10, 44)
        Me.refedSectionsRadioButton.Name = "refedSectionsRadioButton"
        Me.refedSectionsRadioButton.Size = New System.Drawing.Size(176, 21)
        Me.refedSectionsRadioButton.TabIndex = 1
        Me.refedSectionsRadioButton.Text = "Export only referenced "
        '
        'allSectionsRadioButton
        '
        Me.allSectionsRadioButton.AutoSize = True
        Me.allSectionsRadioButton.Checked = True
        Me.allSectionsRadioButton.Location = New System.Drawing.Point(10, 17)
        Me.allSectionsRadioButton.Name = "allSectionsRadioButton"
        Me.allSectionsRadioButton.Size = New System.Drawing.Size(244, 21)
        Me.allSectionsRadioButton.TabIndex = 0
        Me.allSectionsRadioButton.TabStop = True
        Me.allSectionsRadioButton.Text = "Export all properties and materials"
        '
        'clearLogCheckBox
        '
        Me.clearLogCheckBox.Location = New System.Drawing.Point(591, 707)
        Me.clearLogCheckBox.Name = "clearLogCheckBox"
        Me.clearLogCheckBox.Size = New System.Drawing.Size(173, 28)
        Me.clearLogCheckBox.TabIndex = 8
        Me.clearLogCheckBox.Text = "Clear log before starting"
        '
        'Button_Help
        '
        Me.Button_Help.Location = New System.Drawing.Point(677, 738)
        Me.Button_Help.Name = "Button_Help"
        Me.Button_Help.Size = New System.Drawing.Size(90, 27)
        Me.Button_Help.TabIndex = 9
        Me.Button_Help.Text = "Help"
        Me.Button_Help.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.RadioButton1)
        Me.GroupBox1.Controls.Add(Me.rbDescParameter)
        Me.GroupBox1.Controls.Add(Me.rbNameParameter)
        Me.GroupBox1.Location = New System.Drawing.Point(12, 212)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(496, 86)
        Me.GroupBox1.TabIndex = 10
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Section mapping"
        '
        'RadioButton1
        '
        Me.RadioButton1.AutoSize = True
        Me.RadioButton1.Checked = True
        Me.RadioButton1.Location = New System.Drawing.Point(10, 18)
        Me.RadioButton1.Name = "RadioButton1"
        Me.RadioButton1.Size = New System.Drawing.Size(166, 21)
        Me.RadioButton1.TabIndex = 2
        Me.RadioButton1.TabStop = True
        Me.RadioButton1.Text = "Revit family symbol ID"
        Me.RadioButton1.UseVisualStyleBackColor = True
        '
        'rbDescParameter
        '
        Me.rbDescParameter.AutoSize = True
        Me.rbDescParameter.Location = New System.Drawing.Point(10, 59)
        Me.rbDescParameter.Name = "rbDescParameter"
        Me.rbDescParameter.Size = New System.Drawing.Size(352, 21)
        Me.rbDescParameter.TabIndex = 1
        Me.rbDescParameter.Text = "GSA Section Description shared parameter in Revit"
        Me.rbDescParameter.UseVisualStyleBackColor = True
        '
        'rbNameParameter
        '
        Me.rbNameParameter.AutoSize = True
        Me.rbNameParameter.Location = New System.Drawing.Point(10, 38)
        Me.rbNameParameter.Name = "rbNameParameter"
        Me.rbNameParameter.Size = New System.Drawing.Size(318, 21)
        Me.rbNameParameter.TabIndex = 0
        Me.rbNameParameter.Text = "GSA Section Name shared parameter in Revit"
        Me.rbNameParameter.UseVisualStyleBackColor = True
        '
        'grpOffset
        '
        Me.grpOffset.Controls.Add(Me.chkOffset)
        Me.grpOffset.Location = New System.Drawing.Point(12, 165)
        Me.grpOffset.Name = "grpOffset"
        Me.grpOffset.Size = New System.Drawing.Size(496, 45)
        Me.grpOffset.TabIndex = 11
        Me.grpOffset.TabStop = False
        Me.grpOffset.Text = "Offset"
        '
        'chkOffset
        '
        Me.chkOffset.AutoSize = True
        Me.chkOffset.Location = New System.Drawing.Point(10, 20)
        Me.chkOffset.Name = "chkOffset"
        Me.chkOffset.Size = New System.Drawing.Size(419, 21)
        Me.chkOffset.TabIndex = 0
        Me.chkOffset.Text = "Export Revit analytical offsets to GSA member/element offsets"
        Me.chkOffset.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.btnDown)
        Me.GroupBox2.Controls.Add(Me.btnUp)
        Me.GroupBox2.Controls.Add(Me.lstExportOption)
        Me.GroupBox2.Location = New System.Drawing.Point(521, 163)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(265, 135)
        Me.GroupBox2.TabIndex = 15
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Mapping priority"
        '
        'btnDown
        '
        Me.btnDown.Location = New System.Drawing.Point(157, 53)
        Me.btnDown.Name = "btnDown"
        Me.btnDown.Size = New System.Drawing.Size(87, 27)
        Me.btnDown.TabIndex = 17
        Me.btnDown.Text = "Move Down"
        '
        'btnUp
        '
        Me.btnUp.Location = New System.Drawing.Point(157, 20)
        Me.btnUp.Name = "btnUp"
        Me.btnUp.Size = New System.Drawing.Size(87, 26)
        Me.btnUp.TabIndex = 16
        Me.btnUp.Text = "Move Up"
        '
        'lstExportOption
        '
        Me.lstExportOption.FormattingEnabled = True
        Me.lstExportOption.ItemHeight = 16
        Me.lstExportOption.Items.AddRange(New Object() {"Mapping Database", "Type Name", "Type Mark", "Type Comments", "Type Description", "GSA Shared Parameter"})
        Me.lstExportOption.Location = New System.Drawing.Point(12, 20)
        Me.lstExportOption.Name = "lstExportOption"
        Me.lstExportOption.Size = New System.Drawing.Size(142, 68)
        Me.lstExportOption.TabIndex = 15
        '
        'ChkShared
        '
        Me.ChkShared.Location = New System.Drawing.Point(13, 707)
        Me.ChkShared.Name = "ChkShared"
        Me.ChkShared.Size = New System.Drawing.Size(298, 28)
        Me.ChkShared.TabIndex = 16
        Me.ChkShared.Text = "Create Shared Parameter in Revit"
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.lblImortFraming)
        Me.GroupBox3.Controls.Add(Me.lblcolumnImport)
        Me.GroupBox3.Controls.Add(Me.btnExport)
        Me.GroupBox3.Controls.Add(Me.btnExportCol)
        Me.GroupBox3.Controls.Add(Me.btnCsv_framing)
        Me.GroupBox3.Controls.Add(Me.btnCsv_column)
        Me.GroupBox3.Controls.Add(Me.Label6)
        Me.GroupBox3.Controls.Add(Me.Label5)
        Me.GroupBox3.Controls.Add(Me.lblMapping)
        Me.GroupBox3.Controls.Add(Me.lblrowwarnings)
        Me.GroupBox3.Controls.Add(Me.grdColumn)
        Me.GroupBox3.Controls.Add(Me.grdFraming)
        Me.GroupBox3.Location = New System.Drawing.Point(12, 353)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(774, 351)
        Me.GroupBox3.TabIndex = 28
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Mappings database"
        '
        'lblImortFraming
        '
        Me.lblImortFraming.AutoSize = True
        Me.lblImortFraming.Location = New System.Drawing.Point(320, 325)
        Me.lblImortFraming.Name = "lblImortFraming"
        Me.lblImortFraming.Size = New System.Drawing.Size(142, 17)
        Me.lblImortFraming.TabIndex = 36
        Me.lblImortFraming.Text = "Import in progress....."
        '
        'lblcolumnImport
        '
        Me.lblcolumnImport.AutoSize = True
        Me.lblcolumnImport.Location = New System.Drawing.Point(320, 174)
        Me.lblcolumnImport.Name = "lblcolumnImport"
        Me.lblcolumnImport.Size = New System.Drawing.Size(142, 17)
        Me.lblcolumnImport.TabIndex = 35
        Me.lblcolumnImport.Text = "Import in progress....."
        '
        'btnExport
        '
        Me.btnExport.Location = New System.Drawing.Point(583, 320)
        Me.btnExport.Name = "btnExport"
        Me.btnExport.Size = New System.Drawing.Size(86, 26)
        Me.btnExport.TabIndex = 34
        Me.btnExport.Text = "Export..."
        '
        'btnExportCol
        '
        Me.btnExportCol.Location = New System.Drawing.Point(583, 168)
        Me.btnExportCol.Name = "btnExportCol"
        Me.btnExportCol.Size = New System.Drawing.Size(86, 27)
        Me.btnExportCol.TabIndex = 33
        Me.btnExportCol.Text = "Export..."
        '
        'btnCsv_framing
        '
        Me.btnCsv_framing.Location = New System.Drawing.Point(677, 320)
        Me.btnCsv_framing.Name = "btnCsv_framing"
        Me.btnCsv_framing.Size = New System.Drawing.Size(86, 26)
        Me.btnCsv_framing.TabIndex = 32
        Me.btnCsv_framing.Text = "Import..."
        '
        'btnCsv_column
        '
        Me.btnCsv_column.Location = New System.Drawing.Point(677, 168)
        Me.btnCsv_column.Name = "btnCsv_column"
        Me.btnCsv_column.Size = New System.Drawing.Size(86, 27)
        Me.btnCsv_column.TabIndex = 31
        Me.btnCsv_column.Text = "Import..."
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(20, 30)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(155, 17)
        Me.Label6.TabIndex = 30
        Me.Label6.Text = "Column mappings table"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(20, 180)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(159, 17)
        Me.Label5.TabIndex = 29
        Me.Label5.Text = "Framing mappings table"
        '
        'lblMapping
        '
        Me.lblMapping.AutoSize = True
        Me.lblMapping.Location = New System.Drawing.Point(172, 17)
        Me.lblMapping.Name = "lblMapping"
        Me.lblMapping.Size = New System.Drawing.Size(144, 17)
        Me.lblMapping.TabIndex = 28
        Me.lblMapping.Text = "Mappings file location"
        '
        'lblrowwarnings
        '
        Me.lblrowwarnings.AutoSize = True
        Me.lblrowwarnings.ForeColor = System.Drawing.Color.Red
        Me.lblrowwarnings.Location = New System.Drawing.Point(17, 327)
        Me.lblrowwarnings.Name = "lblrowwarnings"
        Me.lblrowwarnings.Size = New System.Drawing.Size(563, 17)
        Me.lblrowwarnings.TabIndex = 25
        Me.lblrowwarnings.Text = "Warning: All columns should have a value, otherwise the related row will not be u" & _
            "pdated."
        Me.lblrowwarnings.Visible = False
        '
        'grdColumn
        '
        Me.grdColumn.AutoGenerateColumns = False
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.grdColumn.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.grdColumn.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grdColumn.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.GSASectionDescriptionDataGridViewTextBoxColumn, Me.RevitFamilyTypeDataGridViewTextBoxColumn, Me.RevitFamilyDataGridViewTextBoxColumn})
        Me.grdColumn.DataSource = Me.GsRvtColumnsBindingSource
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.grdColumn.DefaultCellStyle = DataGridViewCellStyle2
        Me.grdColumn.Location = New System.Drawing.Point(20, 50)
        Me.grdColumn.Name = "grdColumn"
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.grdColumn.RowHeadersDefaultCellStyle = DataGridViewCellStyle3
        Me.grdColumn.Size = New System.Drawing.Size(742, 115)
        Me.grdColumn.TabIndex = 3
        '
        'GSASectionDescriptionDataGridViewTextBoxColumn
        '
        Me.GSASectionDescriptionDataGridViewTextBoxColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.GSASectionDescriptionDataGridViewTextBoxColumn.DataPropertyName = "GSA_Section_Description"
        Me.GSASectionDescriptionDataGridViewTextBoxColumn.HeaderText = "GSA_Section_Description"
        Me.GSASectionDescriptionDataGridViewTextBoxColumn.Name = "GSASectionDescriptionDataGridViewTextBoxColumn"
        '
        'RevitFamilyTypeDataGridViewTextBoxColumn
        '
        Me.RevitFamilyTypeDataGridViewTextBoxColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.RevitFamilyTypeDataGridViewTextBoxColumn.DataPropertyName = "Revit_Family_Type"
        Me.RevitFamilyTypeDataGridViewTextBoxColumn.HeaderText = "Revit_Family_Type"
        Me.RevitFamilyTypeDataGridViewTextBoxColumn.Name = "RevitFamilyTypeDataGridViewTextBoxColumn"
        '
        'RevitFamilyDataGridViewTextBoxColumn
        '
        Me.RevitFamilyDataGridViewTextBoxColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.RevitFamilyDataGridViewTextBoxColumn.DataPropertyName = "Revit_Family"
        Me.RevitFamilyDataGridViewTextBoxColumn.HeaderText = "Revit_Family"
        Me.RevitFamilyDataGridViewTextBoxColumn.Name = "RevitFamilyDataGridViewTextBoxColumn"
        '
        'GsRvtColumnsBindingSource
        '
        Me.GsRvtColumnsBindingSource.DataMember = "GsRvt_Columns"
        Me.GsRvtColumnsBindingSource.DataSource = Me.MappingsDataSet
        '
        'MappingsDataSet
        '
        Me.MappingsDataSet.DataSetName = "mappingsDataSet"
        Me.MappingsDataSet.EnforceConstraints = False
        Me.MappingsDataSet.SchemaSerializationMode = System.Data.SchemaSerializationMode.IncludeSchema
        '
        'grdFraming
        '
        Me.grdFraming.AutoGenerateColumns = False
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.grdFraming.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle4
        Me.grdFraming.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grdFraming.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.GSASectionDescriptionDataGridViewTextBoxColumn1, Me.RevitFamilyTypeDataGridViewTextBoxColumn1, Me.RevitFamilyDataGridViewTextBoxColumn1})
        Me.grdFraming.DataSource = Me.GsRvtFramingBindingSource
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle5.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle5.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle5.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle5.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle5.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.grdFraming.DefaultCellStyle = DataGridViewCellStyle5
        Me.grdFraming.Location = New System.Drawing.Point(20, 201)
        Me.grdFraming.Name = "grdFraming"
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle6.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle6.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle6.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle6.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle6.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.grdFraming.RowHeadersDefaultCellStyle = DataGridViewCellStyle6
        Me.grdFraming.Size = New System.Drawing.Size(742, 115)
        Me.grdFraming.TabIndex = 1
        '
        'GSASectionDescriptionDataGridViewTextBoxColumn1
        '
        Me.GSASectionDescriptionDataGridViewTextBoxColumn1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.GSASectionDescriptionDataGridViewTextBoxColumn1.DataPropertyName = "GSA_Section_Description"
        Me.GSASectionDescriptionDataGridViewTextBoxColumn1.HeaderText = "GSA_Section_Description"
        Me.GSASectionDescriptionDataGridViewTextBoxColumn1.Name = "GSASectionDescriptionDataGridViewTextBoxColumn1"
        '
        'RevitFamilyTypeDataGridViewTextBoxColumn1
        '
        Me.RevitFamilyTypeDataGridViewTextBoxColumn1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.RevitFamilyTypeDataGridViewTextBoxColumn1.DataPropertyName = "Revit_Family_Type"
        Me.RevitFamilyTypeDataGridViewTextBoxColumn1.HeaderText = "Revit_Family_Type"
        Me.RevitFamilyTypeDataGridViewTextBoxColumn1.Name = "RevitFamilyTypeDataGridViewTextBoxColumn1"
        '
        'RevitFamilyDataGridViewTextBoxColumn1
        '
        Me.RevitFamilyDataGridViewTextBoxColumn1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.RevitFamilyDataGridViewTextBoxColumn1.DataPropertyName = "Revit_Family"
        Me.RevitFamilyDataGridViewTextBoxColumn1.HeaderText = "Revit_Family"
        Me.RevitFamilyDataGridViewTextBoxColumn1.Name = "RevitFamilyDataGridViewTextBoxColumn1"
        '
        'GsRvtFramingBindingSource
        '
        Me.GsRvtFramingBindingSource.DataMember = "GsRvt_Framing"
        Me.GsRvtFramingBindingSource.DataSource = Me.MappingsDataSet
        '
        'GsRvt_ColumnsTableAdapter
        '
        Me.GsRvt_ColumnsTableAdapter.ClearBeforeFill = True
        '
        'GsRvt_FramingTableAdapter
        '
        Me.GsRvt_FramingTableAdapter.ClearBeforeFill = True
        '
        'grpLoad
        '
        Me.grpLoad.Controls.Add(Me.chkLine)
        Me.grpLoad.Controls.Add(Me.chkArea)
        Me.grpLoad.Location = New System.Drawing.Point(12, 300)
        Me.grpLoad.Name = "grpLoad"
        Me.grpLoad.Size = New System.Drawing.Size(774, 50)
        Me.grpLoad.TabIndex = 29
        Me.grpLoad.TabStop = False
        Me.grpLoad.Text = "Loads"
        '
        'chkLine
        '
        Me.chkLine.AutoSize = True
        Me.chkLine.Location = New System.Drawing.Point(432, 20)
        Me.chkLine.Name = "chkLine"
        Me.chkLine.Size = New System.Drawing.Size(259, 21)
        Me.chkLine.TabIndex = 1
        Me.chkLine.Text = "Export Revit line loads as GSA lines "
        Me.chkLine.UseVisualStyleBackColor = True
        '
        'chkArea
        '
        Me.chkArea.AutoSize = True
        Me.chkArea.Location = New System.Drawing.Point(10, 20)
        Me.chkArea.Name = "chkArea"
        Me.chkArea.Size = New System.Drawing.Size(347, 21)
        Me.chkArea.TabIndex = 0
        Me.chkArea.Text = "Export edge lines of Revit area loads as GSA lines"
        Me.chkArea.UseVisualStyleBackColor = True
        '
        'ExportToGsaForm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 15)
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.ClientSize = New System.Drawing.Size(798, 776)
        Me.Controls.Add(Me.grpLoad)
        Me.Controls.Add(Me.GroupBox3)
        Me.Controls.Add(Me.ChkShared)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.grpOffset)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Button_Help)
        Me.Controls.Add(Me.clearLogCheckBox)
        Me.Controls.Add(Me.sectionsGroupBox)
        Me.Controls.Add(Me.layerGroupBox)
        Me.Controls.Add(Me.openGsaSessionCheckBox)
        Me.Controls.Add(Me.entitiesGroupBox)
        Me.Controls.Add(Me.gsaFileGroupBox)
        Me.Controls.Add(Me.okButton)
        Me.Controls.Add(Me.quitButton)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ExportToGsaForm"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Export to Pellenex GSA"
        Me.gsaFileGroupBox.ResumeLayout(False)
        Me.gsaFileGroupBox.PerformLayout()
        Me.entitiesGroupBox.ResumeLayout(False)
        Me.entitiesGroupBox.PerformLayout()
        Me.layerGroupBox.ResumeLayout(False)
        Me.layerGroupBox.PerformLayout()
        Me.sectionsGroupBox.ResumeLayout(False)
        Me.sectionsGroupBox.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.grpOffset.ResumeLayout(False)
        Me.grpOffset.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        CType(Me.grdColumn, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GsRvtColumnsBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MappingsDataSet, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grdFraming, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GsRvtFramingBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpLoad.ResumeLayout(False)
        Me.grpLoad.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

End Class
