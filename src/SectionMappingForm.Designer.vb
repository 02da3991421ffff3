<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class SectionMappingForm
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(SectionMappingForm))
        Me.WizardControl1 = New WizardBase.WizardControl()
        Me.StartStep1 = New WizardBase.StartStep()
        Me.btnExportMissing = New System.Windows.Forms.Button()
        Me.btnAddmissing = New System.Windows.Forms.Button()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.grdMissing = New System.Windows.Forms.DataGridView()
        Me.colGSASecDesc = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colFamilyType = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colUsage = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.btnBestGuess = New System.Windows.Forms.Button()
        Me.GroupBox6 = New System.Windows.Forms.GroupBox()
        Me.rbOverRide = New System.Windows.Forms.RadioButton()
        Me.rbPreLoaded = New System.Windows.Forms.RadioButton()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.ProgressBar_SectionMapping = New System.Windows.Forms.ProgressBar()
        Me.btnUpdate = New System.Windows.Forms.Button()
        Me.Label_ProgressMessage = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.lblImortFraming = New System.Windows.Forms.Label()
        Me.lblcolumnImport = New System.Windows.Forms.Label()
        Me.btnExportCol = New System.Windows.Forms.Button()
        Me.btnImportCol = New System.Windows.Forms.Button()
        Me.btnExportFram = New System.Windows.Forms.Button()
        Me.btnImportFram = New System.Windows.Forms.Button()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.lblMapping = New System.Windows.Forms.Label()
        Me.lblrowwarnings = New System.Windows.Forms.Label()
        Me.grdFraming = New System.Windows.Forms.DataGridView()
        Me.GSASectionDescriptionDataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.RevitFamilyTypeDataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.RevitFamilyDataGridViewTextBoxColumn1 = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.GsRvtFramingBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.MappingsDataSet = New Pellenex.Gsa.GsRevit.mappingsDataSet()
        Me.grdColumn = New System.Windows.Forms.DataGridView()
        Me.GSASectionDescriptionDataGridViewTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.RevitFamilyTypeDataGridViewTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.RevitFamilyDataGridViewTextBoxColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.GsRvtColumnsBindingSource = New System.Windows.Forms.BindingSource(Me.components)
        Me.FinishStep1 = New WizardBase.FinishStep()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.sectionGrid = New System.Windows.Forms.DataGridView()
        Me.sectionNumber = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.sectionName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.sectionDesc = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.typeName = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.Usage = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.Label_Legend = New System.Windows.Forms.Label()
        Me.GsRvt_ColumnsTableAdapter = New Pellenex.Gsa.GsRevit.mappingsDataSetTableAdapters.GsRvt_ColumnsTableAdapter()
        Me.GsRvt_FramingTableAdapter = New Pellenex.Gsa.GsRevit.mappingsDataSetTableAdapters.GsRvt_FramingTableAdapter()
        Me.StartStep1.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        CType(Me.grdMissing, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox6.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        CType(Me.grdFraming, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GsRvtFramingBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MappingsDataSet, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grdColumn, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GsRvtColumnsBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.FinishStep1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        CType(Me.sectionGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'WizardControl1
        '
        Me.WizardControl1.BackButtonEnabled = True
        Me.WizardControl1.BackButtonVisible = True
        Me.WizardControl1.CancelButtonEnabled = True
        Me.WizardControl1.CancelButtonVisible = True
        Me.WizardControl1.EulaButtonEnabled = False
        Me.WizardControl1.EulaButtonText = "eula"
        Me.WizardControl1.EulaButtonVisible = False
        Me.WizardControl1.HelpButtonEnabled = True
        Me.WizardControl1.HelpButtonVisible = True
        Me.WizardControl1.Location = New System.Drawing.Point(15, 15)
        Me.WizardControl1.Margin = New System.Windows.Forms.Padding(4)
        Me.WizardControl1.Name = "WizardControl1"
        Me.WizardControl1.NextButtonEnabled = True
        Me.WizardControl1.NextButtonVisible = True
        Me.WizardControl1.Size = New System.Drawing.Size(1371, 839)
        Me.WizardControl1.WizardSteps.AddRange(New WizardBase.WizardStep() {Me.StartStep1, Me.FinishStep1})
        '
        'StartStep1
        '
        Me.StartStep1.AutoScroll = True
        Me.StartStep1.BackColor = System.Drawing.SystemColors.Control
        Me.StartStep1.Controls.Add(Me.btnExportMissing)
        Me.StartStep1.Controls.Add(Me.btnAddmissing)
        Me.StartStep1.Controls.Add(Me.GroupBox4)
        Me.StartStep1.Controls.Add(Me.btnBestGuess)
        Me.StartStep1.Controls.Add(Me.GroupBox6)
        Me.StartStep1.Controls.Add(Me.ProgressBar_SectionMapping)
        Me.StartStep1.Controls.Add(Me.btnUpdate)
        Me.StartStep1.Controls.Add(Me.Label_ProgressMessage)
        Me.StartStep1.Controls.Add(Me.GroupBox2)
        Me.StartStep1.Icon = Nothing
        Me.StartStep1.Name = "StartStep1"
        '
        'btnExportMissing
        '
        Me.btnExportMissing.Location = New System.Drawing.Point(681, 647)
        Me.btnExportMissing.Margin = New System.Windows.Forms.Padding(4)
        Me.btnExportMissing.Name = "btnExportMissing"
        Me.btnExportMissing.Size = New System.Drawing.Size(77, 28)
        Me.btnExportMissing.TabIndex = 41
        Me.btnExportMissing.Text = "Export"
        Me.btnExportMissing.UseVisualStyleBackColor = True
        Me.btnExportMissing.Visible = False
        '
        'btnAddmissing
        '
        Me.btnAddmissing.Location = New System.Drawing.Point(767, 647)
        Me.btnAddmissing.Margin = New System.Windows.Forms.Padding(4)
        Me.btnAddmissing.Name = "btnAddmissing"
        Me.btnAddmissing.Size = New System.Drawing.Size(292, 28)
        Me.btnAddmissing.TabIndex = 29
        Me.btnAddmissing.Text = "Add missing sections to mapping table"
        Me.btnAddmissing.UseVisualStyleBackColor = True
        Me.btnAddmissing.Visible = False
        '
        'GroupBox4
        '
        Me.GroupBox4.Controls.Add(Me.grdMissing)
        Me.GroupBox4.Location = New System.Drawing.Point(9, 489)
        Me.GroupBox4.Margin = New System.Windows.Forms.Padding(4)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Padding = New System.Windows.Forms.Padding(4)
        Me.GroupBox4.Size = New System.Drawing.Size(1357, 153)
        Me.GroupBox4.TabIndex = 36
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "GSA model section not mapped to Revit "
        '
        'grdMissing
        '
        Me.grdMissing.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colGSASecDesc, Me.colFamilyType, Me.colUsage})
        Me.grdMissing.Location = New System.Drawing.Point(15, 18)
        Me.grdMissing.Margin = New System.Windows.Forms.Padding(4)
        Me.grdMissing.Name = "grdMissing"
        Me.grdMissing.Size = New System.Drawing.Size(1335, 127)
        Me.grdMissing.TabIndex = 0
        '
        'colGSASecDesc
        '
        Me.colGSASecDesc.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.DisplayedCells
        Me.colGSASecDesc.HeaderText = "GSA model sections missing from mappings database"
        Me.colGSASecDesc.Name = "colGSASecDesc"
        Me.colGSASecDesc.Width = 371
        '
        'colFamilyType
        '
        Me.colFamilyType.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colFamilyType.HeaderText = "Suggested match (Family Type : Family)"
        Me.colFamilyType.Name = "colFamilyType"
        '
        'colUsage
        '
        Me.colUsage.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.ColumnHeader
        Me.colUsage.HeaderText = "Usage"
        Me.colUsage.Name = "colUsage"
        Me.colUsage.Width = 74
        '
        'btnBestGuess
        '
        Me.btnBestGuess.Location = New System.Drawing.Point(1080, 646)
        Me.btnBestGuess.Margin = New System.Windows.Forms.Padding(4)
        Me.btnBestGuess.Name = "btnBestGuess"
        Me.btnBestGuess.Size = New System.Drawing.Size(285, 28)
        Me.btnBestGuess.TabIndex = 28
        Me.btnBestGuess.Text = "Add suggested match to mappings table"
        Me.btnBestGuess.UseVisualStyleBackColor = True
        '
        'GroupBox6
        '
        Me.GroupBox6.Controls.Add(Me.rbOverRide)
        Me.GroupBox6.Controls.Add(Me.rbPreLoaded)
        Me.GroupBox6.Controls.Add(Me.Label4)
        Me.GroupBox6.Location = New System.Drawing.Point(9, 671)
        Me.GroupBox6.Margin = New System.Windows.Forms.Padding(4)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.Padding = New System.Windows.Forms.Padding(4)
        Me.GroupBox6.Size = New System.Drawing.Size(1357, 85)
        Me.GroupBox6.TabIndex = 32
        Me.GroupBox6.TabStop = False
        Me.GroupBox6.Text = "Mappings option"
        '
        'rbOverRide
        '
        Me.rbOverRide.AutoSize = True
        Me.rbOverRide.Location = New System.Drawing.Point(565, 48)
        Me.rbOverRide.Margin = New System.Windows.Forms.Padding(4)
        Me.rbOverRide.Name = "rbOverRide"
        Me.rbOverRide.Size = New System.Drawing.Size(431, 21)
        Me.rbOverRide.TabIndex = 5
        Me.rbOverRide.TabStop = True
        Me.rbOverRide.Text = "Update the Revit model with the family type in the Family Library"
        Me.rbOverRide.UseMnemonic = False
        Me.rbOverRide.UseVisualStyleBackColor = True
        '
        'rbPreLoaded
        '
        Me.rbPreLoaded.AutoSize = True
        Me.rbPreLoaded.Location = New System.Drawing.Point(15, 48)
        Me.rbPreLoaded.Margin = New System.Windows.Forms.Padding(4)
        Me.rbPreLoaded.Name = "rbPreLoaded"
        Me.rbPreLoaded.Size = New System.Drawing.Size(406, 21)
        Me.rbPreLoaded.TabIndex = 4
        Me.rbPreLoaded.TabStop = True
        Me.rbPreLoaded.Text = "Use the family type that is already loaded in the Revit model"
        Me.rbPreLoaded.UseVisualStyleBackColor = True
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(11, 25)
        Me.Label4.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(998, 17)
        Me.Label4.TabIndex = 3
        Me.Label4.Text = "Where there is a conflict between a family type that is loaded in the Revit model" & _
    " and a family type in the Family Library as mapped by the mappings database:"
        '
        'ProgressBar_SectionMapping
        '
        Me.ProgressBar_SectionMapping.BackColor = System.Drawing.SystemColors.Control
        Me.ProgressBar_SectionMapping.Location = New System.Drawing.Point(9, 768)
        Me.ProgressBar_SectionMapping.Margin = New System.Windows.Forms.Padding(4)
        Me.ProgressBar_SectionMapping.Minimum = 1
        Me.ProgressBar_SectionMapping.Name = "ProgressBar_SectionMapping"
        Me.ProgressBar_SectionMapping.Size = New System.Drawing.Size(668, 18)
        Me.ProgressBar_SectionMapping.Step = 1
        Me.ProgressBar_SectionMapping.TabIndex = 31
        Me.ProgressBar_SectionMapping.Value = 1
        '
        'btnUpdate
        '
        Me.btnUpdate.Location = New System.Drawing.Point(1155, 457)
        Me.btnUpdate.Margin = New System.Windows.Forms.Padding(4)
        Me.btnUpdate.Name = "btnUpdate"
        Me.btnUpdate.Size = New System.Drawing.Size(212, 31)
        Me.btnUpdate.TabIndex = 35
        Me.btnUpdate.Text = "Update mapping database"
        Me.btnUpdate.UseVisualStyleBackColor = True
        Me.btnUpdate.Visible = False
        '
        'Label_ProgressMessage
        '
        Me.Label_ProgressMessage.AutoSize = True
        Me.Label_ProgressMessage.Location = New System.Drawing.Point(709, 768)
        Me.Label_ProgressMessage.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label_ProgressMessage.Name = "Label_ProgressMessage"
        Me.Label_ProgressMessage.Size = New System.Drawing.Size(121, 17)
        Me.Label_ProgressMessage.TabIndex = 26
        Me.Label_ProgressMessage.Text = "<ProgressStatus>"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.lblImortFraming)
        Me.GroupBox2.Controls.Add(Me.lblcolumnImport)
        Me.GroupBox2.Controls.Add(Me.btnExportCol)
        Me.GroupBox2.Controls.Add(Me.btnImportCol)
        Me.GroupBox2.Controls.Add(Me.btnExportFram)
        Me.GroupBox2.Controls.Add(Me.btnImportFram)
        Me.GroupBox2.Controls.Add(Me.Label5)
        Me.GroupBox2.Controls.Add(Me.Label6)
        Me.GroupBox2.Controls.Add(Me.lblMapping)
        Me.GroupBox2.Controls.Add(Me.lblrowwarnings)
        Me.GroupBox2.Controls.Add(Me.grdFraming)
        Me.GroupBox2.Controls.Add(Me.grdColumn)
        Me.GroupBox2.Location = New System.Drawing.Point(9, 5)
        Me.GroupBox2.Margin = New System.Windows.Forms.Padding(4)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Padding = New System.Windows.Forms.Padding(4)
        Me.GroupBox2.Size = New System.Drawing.Size(1357, 449)
        Me.GroupBox2.TabIndex = 2
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Column mappings"
        '
        'lblImortFraming
        '
        Me.lblImortFraming.AutoSize = True
        Me.lblImortFraming.Location = New System.Drawing.Point(956, 420)
        Me.lblImortFraming.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblImortFraming.Name = "lblImortFraming"
        Me.lblImortFraming.Size = New System.Drawing.Size(142, 17)
        Me.lblImortFraming.TabIndex = 42
        Me.lblImortFraming.Text = "Import in progress....."
        '
        'lblcolumnImport
        '
        Me.lblcolumnImport.AutoSize = True
        Me.lblcolumnImport.Location = New System.Drawing.Point(956, 225)
        Me.lblcolumnImport.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblcolumnImport.Name = "lblcolumnImport"
        Me.lblcolumnImport.Size = New System.Drawing.Size(142, 17)
        Me.lblcolumnImport.TabIndex = 43
        Me.lblcolumnImport.Text = "Import in progress....."
        '
        'btnExportCol
        '
        Me.btnExportCol.Location = New System.Drawing.Point(1188, 214)
        Me.btnExportCol.Margin = New System.Windows.Forms.Padding(4)
        Me.btnExportCol.Name = "btnExportCol"
        Me.btnExportCol.Size = New System.Drawing.Size(77, 31)
        Me.btnExportCol.TabIndex = 42
        Me.btnExportCol.Text = "Export"
        Me.btnExportCol.UseVisualStyleBackColor = True
        Me.btnExportCol.Visible = False
        '
        'btnImportCol
        '
        Me.btnImportCol.Location = New System.Drawing.Point(1272, 214)
        Me.btnImportCol.Margin = New System.Windows.Forms.Padding(4)
        Me.btnImportCol.Name = "btnImportCol"
        Me.btnImportCol.Size = New System.Drawing.Size(77, 31)
        Me.btnImportCol.TabIndex = 41
        Me.btnImportCol.Text = "Import"
        Me.btnImportCol.UseVisualStyleBackColor = True
        Me.btnImportCol.Visible = False
        '
        'btnExportFram
        '
        Me.btnExportFram.Location = New System.Drawing.Point(1189, 410)
        Me.btnExportFram.Margin = New System.Windows.Forms.Padding(4)
        Me.btnExportFram.Name = "btnExportFram"
        Me.btnExportFram.Size = New System.Drawing.Size(77, 31)
        Me.btnExportFram.TabIndex = 40
        Me.btnExportFram.Text = "Export"
        Me.btnExportFram.UseVisualStyleBackColor = True
        Me.btnExportFram.Visible = False
        '
        'btnImportFram
        '
        Me.btnImportFram.Location = New System.Drawing.Point(1273, 410)
        Me.btnImportFram.Margin = New System.Windows.Forms.Padding(4)
        Me.btnImportFram.Name = "btnImportFram"
        Me.btnImportFram.Size = New System.Drawing.Size(77, 31)
        Me.btnImportFram.TabIndex = 39
        Me.btnImportFram.Text = "Import"
        Me.btnImportFram.UseVisualStyleBackColor = True
        Me.btnImportFram.Visible = False
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(11, 225)
        Me.Label5.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(159, 17)
        Me.Label5.TabIndex = 38
        Me.Label5.Text = "Framing mappings table"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(5, 31)
        Me.Label6.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(155, 17)
        Me.Label6.TabIndex = 37
        Me.Label6.Text = "Column mappings table"
        '
        'lblMapping
        '
        Me.lblMapping.AutoSize = True
        Me.lblMapping.Location = New System.Drawing.Point(237, 20)
        Me.lblMapping.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblMapping.Name = "lblMapping"
        Me.lblMapping.Size = New System.Drawing.Size(207, 17)
        Me.lblMapping.TabIndex = 36
        Me.lblMapping.Text = "Mappings database file location"
        '
        'lblrowwarnings
        '
        Me.lblrowwarnings.AutoSize = True
        Me.lblrowwarnings.ForeColor = System.Drawing.Color.Red
        Me.lblrowwarnings.Location = New System.Drawing.Point(11, 414)
        Me.lblrowwarnings.Margin = New System.Windows.Forms.Padding(4, 0, 4, 0)
        Me.lblrowwarnings.Name = "lblrowwarnings"
        Me.lblrowwarnings.Size = New System.Drawing.Size(614, 17)
        Me.lblrowwarnings.TabIndex = 29
        Me.lblrowwarnings.Text = "Warning: All columns should have a value, otherwise the related row will be delet" & _
    "ed upon update"
        Me.lblrowwarnings.Visible = False
        '
        'grdFraming
        '
        Me.grdFraming.AutoGenerateColumns = False
        Me.grdFraming.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grdFraming.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.GSASectionDescriptionDataGridViewTextBoxColumn1, Me.RevitFamilyTypeDataGridViewTextBoxColumn1, Me.RevitFamilyDataGridViewTextBoxColumn1})
        Me.grdFraming.DataSource = Me.GsRvtFramingBindingSource
        Me.grdFraming.Location = New System.Drawing.Point(9, 249)
        Me.grdFraming.Margin = New System.Windows.Forms.Padding(4)
        Me.grdFraming.Name = "grdFraming"
        Me.grdFraming.Size = New System.Drawing.Size(1340, 158)
        Me.grdFraming.TabIndex = 2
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
        'MappingsDataSet
        '
        Me.MappingsDataSet.DataSetName = "mappingsDataSet"
        Me.MappingsDataSet.EnforceConstraints = False
        Me.MappingsDataSet.SchemaSerializationMode = System.Data.SchemaSerializationMode.IncludeSchema
        '
        'grdColumn
        '
        Me.grdColumn.AutoGenerateColumns = False
        Me.grdColumn.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grdColumn.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.GSASectionDescriptionDataGridViewTextBoxColumn, Me.RevitFamilyTypeDataGridViewTextBoxColumn, Me.RevitFamilyDataGridViewTextBoxColumn})
        Me.grdColumn.DataSource = Me.GsRvtColumnsBindingSource
        Me.grdColumn.Location = New System.Drawing.Point(9, 53)
        Me.grdColumn.Margin = New System.Windows.Forms.Padding(4)
        Me.grdColumn.Name = "grdColumn"
        Me.grdColumn.Size = New System.Drawing.Size(1340, 158)
        Me.grdColumn.TabIndex = 1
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
        'FinishStep1
        '
        Me.FinishStep1.AutoScroll = True
        Me.FinishStep1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.FinishStep1.Controls.Add(Me.Label3)
        Me.FinishStep1.Controls.Add(Me.Label2)
        Me.FinishStep1.Controls.Add(Me.GroupBox1)
        Me.FinishStep1.Controls.Add(Me.Label_Legend)
        Me.FinishStep1.Name = "FinishStep1"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(8, 711)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(523, 68)
        Me.Label3.TabIndex = 12
        Me.Label3.Text = resources.GetString("Label3.Text")
        '
        'Label2
        '
        Me.Label2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(3, 10825)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(523, 68)
        Me.Label2.TabIndex = 11
        Me.Label2.Text = resources.GetString("Label2.Text")
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.sectionGrid)
        Me.GroupBox1.Location = New System.Drawing.Point(11, 0)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(1319, 708)
        Me.GroupBox1.TabIndex = 10
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "The following sections were added in the GSA model after the last export"
        '
        'sectionGrid
        '
        Me.sectionGrid.AllowUserToAddRows = False
        Me.sectionGrid.AllowUserToDeleteRows = False
        Me.sectionGrid.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.sectionGrid.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        Me.sectionGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.sectionGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.sectionNumber, Me.sectionName, Me.sectionDesc, Me.typeName, Me.Usage})
        Me.sectionGrid.Location = New System.Drawing.Point(9, 26)
        Me.sectionGrid.Name = "sectionGrid"
        Me.sectionGrid.Size = New System.Drawing.Size(1292, 667)
        Me.sectionGrid.TabIndex = 3
        '
        'sectionNumber
        '
        Me.sectionNumber.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.ColumnHeader
        Me.sectionNumber.HeaderText = "Section No."
        Me.sectionNumber.Name = "sectionNumber"
        Me.sectionNumber.ReadOnly = True
        Me.sectionNumber.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.sectionNumber.ToolTipText = "GSA Section property number"
        Me.sectionNumber.Width = 78
        '
        'sectionName
        '
        Me.sectionName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.sectionName.HeaderText = "GSA Section Name"
        Me.sectionName.Name = "sectionName"
        Me.sectionName.ReadOnly = True
        Me.sectionName.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'sectionDesc
        '
        Me.sectionDesc.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.sectionDesc.HeaderText = "GSA Section Description"
        Me.sectionDesc.MinimumWidth = 50
        Me.sectionDesc.Name = "sectionDesc"
        Me.sectionDesc.ReadOnly = True
        Me.sectionDesc.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.sectionDesc.ToolTipText = "Section Description in GSA"
        '
        'typeName
        '
        Me.typeName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.typeName.HeaderText = "Revit Family type"
        Me.typeName.MinimumWidth = 250
        Me.typeName.Name = "typeName"
        Me.typeName.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.typeName.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.typeName.ToolTipText = "Revit family type name"
        '
        'Usage
        '
        Me.Usage.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.ColumnHeader
        Me.Usage.HeaderText = "Structural type/usage"
        Me.Usage.MinimumWidth = 50
        Me.Usage.Name = "Usage"
        Me.Usage.ReadOnly = True
        Me.Usage.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.Usage.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.Usage.ToolTipText = "Usage of the section in GSA"
        Me.Usage.Width = 134
        '
        'Label_Legend
        '
        Me.Label_Legend.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.Label_Legend.AutoSize = True
        Me.Label_Legend.Location = New System.Drawing.Point(12, 13592)
        Me.Label_Legend.Name = "Label_Legend"
        Me.Label_Legend.Size = New System.Drawing.Size(523, 68)
        Me.Label_Legend.TabIndex = 9
        Me.Label_Legend.Text = resources.GetString("Label_Legend.Text")
        '
        'GsRvt_ColumnsTableAdapter
        '
        Me.GsRvt_ColumnsTableAdapter.ClearBeforeFill = True
        '
        'GsRvt_FramingTableAdapter
        '
        Me.GsRvt_FramingTableAdapter.ClearBeforeFill = True
        '
        'SectionMappingForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(8.0!, 16.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoScroll = True
        Me.ClientSize = New System.Drawing.Size(1401, 848)
        Me.Controls.Add(Me.WizardControl1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Margin = New System.Windows.Forms.Padding(4)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "SectionMappingForm"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Map GSA Sections to Revit Families..."
        Me.StartStep1.ResumeLayout(False)
        Me.StartStep1.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        CType(Me.grdMissing, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox6.ResumeLayout(False)
        Me.GroupBox6.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        CType(Me.grdFraming, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GsRvtFramingBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MappingsDataSet, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grdColumn, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GsRvtColumnsBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.FinishStep1.ResumeLayout(False)
        Me.FinishStep1.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        CType(Me.sectionGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents WizardControl1 As WizardBase.WizardControl
    Friend WithEvents StartStep1 As WizardBase.StartStep
    Friend WithEvents FinishStep1 As WizardBase.FinishStep
    Friend WithEvents Label_Legend As System.Windows.Forms.Label
    Friend WithEvents grdFraming As System.Windows.Forms.DataGridView
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents grdColumn As System.Windows.Forms.DataGridView
    Friend WithEvents MappingsDataSet As Pellenex.Gsa.GsRevit.mappingsDataSet
    Friend WithEvents GsRvtColumnsBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents GsRvt_ColumnsTableAdapter As Pellenex.Gsa.GsRevit.mappingsDataSetTableAdapters.GsRvt_ColumnsTableAdapter
    Friend WithEvents GsRvtFramingBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents GsRvt_FramingTableAdapter As Pellenex.Gsa.GsRevit.mappingsDataSetTableAdapters.GsRvt_FramingTableAdapter
    Friend WithEvents Label_ProgressMessage As System.Windows.Forms.Label
    Friend WithEvents GSASectionDescriptionDataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents RevitFamilyTypeDataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents RevitFamilyDataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents GSASectionDescriptionDataGridViewTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents RevitFamilyTypeDataGridViewTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents RevitFamilyDataGridViewTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents sectionGrid As System.Windows.Forms.DataGridView
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents ProgressBar_SectionMapping As System.Windows.Forms.ProgressBar
    Friend WithEvents GroupBox6 As System.Windows.Forms.GroupBox
    Friend WithEvents btnUpdate As System.Windows.Forms.Button
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents btnAddmissing As System.Windows.Forms.Button
    Friend WithEvents btnBestGuess As System.Windows.Forms.Button
    Friend WithEvents grdMissing As System.Windows.Forms.DataGridView
    Friend WithEvents lblMapping As System.Windows.Forms.Label
    Friend WithEvents lblrowwarnings As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents rbOverRide As System.Windows.Forms.RadioButton
    Friend WithEvents rbPreLoaded As System.Windows.Forms.RadioButton
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents colGSASecDesc As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colFamilyType As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colUsage As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents btnExportFram As System.Windows.Forms.Button
    Friend WithEvents btnImportFram As System.Windows.Forms.Button
    Friend WithEvents btnExportCol As System.Windows.Forms.Button
    Friend WithEvents btnImportCol As System.Windows.Forms.Button
    Friend WithEvents btnExportMissing As System.Windows.Forms.Button
    Friend WithEvents lblcolumnImport As System.Windows.Forms.Label
    Friend WithEvents lblImortFraming As System.Windows.Forms.Label
    Friend WithEvents sectionNumber As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents sectionName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents sectionDesc As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents typeName As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents Usage As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
