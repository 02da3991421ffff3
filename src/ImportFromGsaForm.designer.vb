<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ImportFromGsaForm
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ImportFromGsaForm))
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle5 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle8 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle9 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle10 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle11 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.Label_Legend = New System.Windows.Forms.Label()
        Me.BackgroundWorker1 = New System.ComponentModel.BackgroundWorker()
        Me.WizardControl1 = New WizardBase.WizardControl()
        Me.StartStep1 = New WizardBase.StartStep()
        Me.chkAlign = New System.Windows.Forms.CheckBox()
        Me.chkOffset = New System.Windows.Forms.CheckBox()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.lblLookingUnmapped = New System.Windows.Forms.Label()
        Me.Label_ImportFromFile = New System.Windows.Forms.Label()
        Me.gsaFileDlgButton = New System.Windows.Forms.Button()
        Me.gsaFilenameTextBox = New System.Windows.Forms.TextBox()
        Me.gsaFilenameLabel = New System.Windows.Forms.Label()
        Me.GroupBox_Levels = New System.Windows.Forms.GroupBox()
        Me.RadioButton_UseLevels = New System.Windows.Forms.RadioButton()
        Me.RadioButton_UseGridPlane = New System.Windows.Forms.RadioButton()
        Me.GroupBox_lists = New System.Windows.Forms.GroupBox()
        Me.chkdummy = New System.Windows.Forms.CheckBox()
        Me.ComboBox_GSALists = New System.Windows.Forms.ComboBox()
        Me.RadioButton_GSAList = New System.Windows.Forms.RadioButton()
        Me.RadioButton_AllEntities = New System.Windows.Forms.RadioButton()
        Me.GroupBox_ImportFrom = New System.Windows.Forms.GroupBox()
        Me.Label_WarningAnalysisLayer = New System.Windows.Forms.Label()
        Me.RadioButton_AnalLayer = New System.Windows.Forms.RadioButton()
        Me.RadioButton_DesLayer = New System.Windows.Forms.RadioButton()
        Me.GroupBox_VerticalMembers = New System.Windows.Forms.GroupBox()
        Me.cbHoz = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cbInc = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cbVer = New System.Windows.Forms.ComboBox()
        Me.lblVert = New System.Windows.Forms.Label()
        Me.lblwarning = New System.Windows.Forms.Label()
        Me.chkMemberType = New System.Windows.Forms.CheckBox()
        Me.IntermediateStep1 = New WizardBase.IntermediateStep()
        Me.btnExportUnmapped = New System.Windows.Forms.Button()
        Me.btnExport = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.grdMissing = New System.Windows.Forms.DataGridView()
        Me.colGSASecDesc = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colFamilyType = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colUsage = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.btnAddmissing = New System.Windows.Forms.Button()
        Me.btnBestGuess = New System.Windows.Forms.Button()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.rbOverRide = New System.Windows.Forms.RadioButton()
        Me.rbPreLoaded = New System.Windows.Forms.RadioButton()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.lblImortFraming = New System.Windows.Forms.Label()
        Me.btnImportFram = New System.Windows.Forms.Button()
        Me.lblcolumnImport = New System.Windows.Forms.Label()
        Me.btnImportCol = New System.Windows.Forms.Button()
        Me.btnExportCol = New System.Windows.Forms.Button()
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
        Me.btnUpdate = New System.Windows.Forms.Button()
        Me.Label_ProgressMessage = New System.Windows.Forms.Label()
        Me.ProgressBar_SectionMapping = New System.Windows.Forms.ProgressBar()
        Me.FinishStep1 = New WizardBase.FinishStep()
        Me.Label_MapSections = New System.Windows.Forms.Label()
        Me.LabelLegend = New System.Windows.Forms.Label()
        Me.sectionGrid = New System.Windows.Forms.DataGridView()
        Me.sectionNumber = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.sectionName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.sectionDesc = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.typeName = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.Usage = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.GsRvt_ColumnsTableAdapter = New Pellenex.Gsa.GsRevit.mappingsDataSetTableAdapters.GsRvt_ColumnsTableAdapter()
        Me.GsRvt_FramingTableAdapter = New Pellenex.Gsa.GsRevit.mappingsDataSetTableAdapters.GsRvt_FramingTableAdapter()
        Me.StartStep1.SuspendLayout()
        Me.GroupBox_Levels.SuspendLayout()
        Me.GroupBox_lists.SuspendLayout()
        Me.GroupBox_ImportFrom.SuspendLayout()
        Me.GroupBox_VerticalMembers.SuspendLayout()
        Me.IntermediateStep1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        CType(Me.grdMissing, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        CType(Me.grdColumn, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GsRvtColumnsBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.MappingsDataSet, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.grdFraming, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.GsRvtFramingBindingSource, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.FinishStep1.SuspendLayout()
        CType(Me.sectionGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label_Legend
        '
        Me.Label_Legend.Location = New System.Drawing.Point(0, 0)
        Me.Label_Legend.Name = "Label_Legend"
        Me.Label_Legend.Size = New System.Drawing.Size(100, 23)
        Me.Label_Legend.TabIndex = 0
        '
        'WizardControl1
        '
        Me.WizardControl1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.WizardControl1.BackButtonEnabled = False
        Me.WizardControl1.BackButtonVisible = True
        Me.WizardControl1.CancelButtonEnabled = True
        Me.WizardControl1.CancelButtonVisible = True
        Me.WizardControl1.EulaButtonEnabled = False
        Me.WizardControl1.EulaButtonText = "eula"
        Me.WizardControl1.EulaButtonVisible = False
        Me.WizardControl1.HelpButtonEnabled = True
        Me.WizardControl1.HelpButtonVisible = True
        Me.WizardControl1.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.WizardControl1.Location = New System.Drawing.Point(10, 1)
        Me.WizardControl1.Name = "WizardControl1"
        Me.WizardControl1.NextButtonEnabled = True
        Me.WizardControl1.NextButtonVisible = True
        Me.WizardControl1.Size = New System.Drawing.Size(1221, 803)
        Me.WizardControl1.WizardSteps.AddRange(New WizardBase.WizardStep() {Me.StartStep1, Me.IntermediateStep1, Me.FinishStep1})
        '
        'StartStep1
        '
        Me.StartStep1.AutoScroll = True
        Me.StartStep1.BackColor = System.Drawing.SystemColors.Control
        Me.StartStep1.Controls.Add(Me.chkAlign)
        Me.StartStep1.Controls.Add(Me.chkOffset)
        Me.StartStep1.Controls.Add(Me.ProgressBar1)
        Me.StartStep1.Controls.Add(Me.lblLookingUnmapped)
        Me.StartStep1.Controls.Add(Me.Label_ImportFromFile)
        Me.StartStep1.Controls.Add(Me.gsaFileDlgButton)
        Me.StartStep1.Controls.Add(Me.gsaFilenameTextBox)
        Me.StartStep1.Controls.Add(Me.gsaFilenameLabel)
        Me.StartStep1.Controls.Add(Me.GroupBox_Levels)
        Me.StartStep1.Controls.Add(Me.GroupBox_lists)
        Me.StartStep1.Controls.Add(Me.GroupBox_ImportFrom)
        Me.StartStep1.Controls.Add(Me.GroupBox_VerticalMembers)
        Me.StartStep1.Icon = Nothing
        Me.StartStep1.Name = "StartStep1"
        Me.StartStep1.Subtitle = ""
        Me.StartStep1.Title = ""
        '
        'chkAlign
        '
        Me.chkAlign.AutoSize = True
        Me.chkAlign.Location = New System.Drawing.Point(57, 293)
        Me.chkAlign.Name = "chkAlign"
        Me.chkAlign.Size = New System.Drawing.Size(822, 21)
        Me.chkAlign.TabIndex = 16
        Me.chkAlign.Text = "Align imported model such that the GSA global origin is located at the Revit Project Base Point (else at the Revit Survey Point)"
        Me.chkAlign.UseVisualStyleBackColor = True
        '
        'chkOffset
        '
        Me.chkOffset.AutoSize = True
        Me.chkOffset.Location = New System.Drawing.Point(57, 324)
        Me.chkOffset.Name = "chkOffset"
        Me.chkOffset.Size = New System.Drawing.Size(581, 21)
        Me.chkOffset.TabIndex = 15
        Me.chkOffset.Text = "Import GSA member/element offsets to Revit analytical offsets (else ignore GSA offsets)"
        Me.chkOffset.UseVisualStyleBackColor = True
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(57, 707)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(446, 16)
        Me.ProgressBar1.Step = 1
        Me.ProgressBar1.TabIndex = 14
        Me.ProgressBar1.Visible = False
        '
        'lblLookingUnmapped
        '
        Me.lblLookingUnmapped.AutoSize = True
        Me.lblLookingUnmapped.Location = New System.Drawing.Point(528, 708)
        Me.lblLookingUnmapped.Name = "lblLookingUnmapped"
        Me.lblLookingUnmapped.Size = New System.Drawing.Size(81, 17)
        Me.lblLookingUnmapped.TabIndex = 13
        Me.lblLookingUnmapped.Text = "<Message>"
        Me.lblLookingUnmapped.Visible = False
        '
        'Label_ImportFromFile
        '
        Me.Label_ImportFromFile.AutoSize = True
        Me.Label_ImportFromFile.Location = New System.Drawing.Point(57, 9)
        Me.Label_ImportFromFile.Name = "Label_ImportFromFile"
        Me.Label_ImportFromFile.Size = New System.Drawing.Size(134, 17)
        Me.Label_ImportFromFile.TabIndex = 11
        Me.Label_ImportFromFile.Text = "Import from GSA file"
        '
        'gsaFileDlgButton
        '
        Me.gsaFileDlgButton.Location = New System.Drawing.Point(1136, 31)
        Me.gsaFileDlgButton.Name = "gsaFileDlgButton"
        Me.gsaFileDlgButton.Size = New System.Drawing.Size(29, 26)
        Me.gsaFileDlgButton.TabIndex = 4
        Me.gsaFileDlgButton.Text = "..."
        '
        'gsaFilenameTextBox
        '
        Me.gsaFilenameTextBox.Cursor = System.Windows.Forms.Cursors.Arrow
        Me.gsaFilenameTextBox.Location = New System.Drawing.Point(128, 35)
        Me.gsaFilenameTextBox.Name = "gsaFilenameTextBox"
        Me.gsaFilenameTextBox.Size = New System.Drawing.Size(991, 22)
        Me.gsaFilenameTextBox.TabIndex = 4
        Me.gsaFilenameTextBox.Text = "*"
        '
        'gsaFilenameLabel
        '
        Me.gsaFilenameLabel.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gsaFilenameLabel.AutoSize = True
        Me.gsaFilenameLabel.Location = New System.Drawing.Point(57, 37)
        Me.gsaFilenameLabel.Name = "gsaFilenameLabel"
        Me.gsaFilenameLabel.Size = New System.Drawing.Size(65, 17)
        Me.gsaFilenameLabel.TabIndex = 1
        Me.gsaFilenameLabel.Text = "Filename"
        '
        'GroupBox_Levels
        '
        Me.GroupBox_Levels.Controls.Add(Me.RadioButton_UseLevels)
        Me.GroupBox_Levels.Controls.Add(Me.RadioButton_UseGridPlane)
        Me.GroupBox_Levels.Enabled = False
        Me.GroupBox_Levels.Location = New System.Drawing.Point(57, 355)
        Me.GroupBox_Levels.Name = "GroupBox_Levels"
        Me.GroupBox_Levels.Size = New System.Drawing.Size(1108, 83)
        Me.GroupBox_Levels.TabIndex = 6
        Me.GroupBox_Levels.TabStop = False
        Me.GroupBox_Levels.Text = "Levels"
        '
        'RadioButton_UseLevels
        '
        Me.RadioButton_UseLevels.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.RadioButton_UseLevels.AutoSize = True
        Me.RadioButton_UseLevels.Location = New System.Drawing.Point(474, 29)
        Me.RadioButton_UseLevels.Name = "RadioButton_UseLevels"
        Me.RadioButton_UseLevels.Size = New System.Drawing.Size(145, 21)
        Me.RadioButton_UseLevels.TabIndex = 1
        Me.RadioButton_UseLevels.Text = "Use existing levels"
        Me.RadioButton_UseLevels.UseVisualStyleBackColor = True
        '
        'RadioButton_UseGridPlane
        '
        Me.RadioButton_UseGridPlane.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.RadioButton_UseGridPlane.AutoSize = True
        Me.RadioButton_UseGridPlane.Checked = True
        Me.RadioButton_UseGridPlane.Enabled = False
        Me.RadioButton_UseGridPlane.Location = New System.Drawing.Point(22, 29)
        Me.RadioButton_UseGridPlane.Name = "RadioButton_UseGridPlane"
        Me.RadioButton_UseGridPlane.Size = New System.Drawing.Size(161, 21)
        Me.RadioButton_UseGridPlane.TabIndex = 0
        Me.RadioButton_UseGridPlane.TabStop = True
        Me.RadioButton_UseGridPlane.Text = "Use GSA grid planes"
        Me.RadioButton_UseGridPlane.UseVisualStyleBackColor = True
        '
        'GroupBox_lists
        '
        Me.GroupBox_lists.Controls.Add(Me.chkdummy)
        Me.GroupBox_lists.Controls.Add(Me.ComboBox_GSALists)
        Me.GroupBox_lists.Controls.Add(Me.RadioButton_GSAList)
        Me.GroupBox_lists.Controls.Add(Me.RadioButton_AllEntities)
        Me.GroupBox_lists.Enabled = False
        Me.GroupBox_lists.Location = New System.Drawing.Point(57, 171)
        Me.GroupBox_lists.Name = "GroupBox_lists"
        Me.GroupBox_lists.Size = New System.Drawing.Size(1108, 111)
        Me.GroupBox_lists.TabIndex = 7
        Me.GroupBox_lists.TabStop = False
        Me.GroupBox_lists.Text = "Importing members/elements..."
        '
        'chkdummy
        '
        Me.chkdummy.AutoSize = True
        Me.chkdummy.Enabled = False
        Me.chkdummy.Location = New System.Drawing.Point(72, 77)
        Me.chkdummy.Name = "chkdummy"
        Me.chkdummy.Size = New System.Drawing.Size(189, 21)
        Me.chkdummy.TabIndex = 3
        Me.chkdummy.Text = "Exclude dummy elements"
        Me.chkdummy.UseVisualStyleBackColor = True
        '
        'ComboBox_GSALists
        '
        Me.ComboBox_GSALists.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ComboBox_GSALists.Enabled = False
        Me.ComboBox_GSALists.FormattingEnabled = True
        Me.ComboBox_GSALists.Location = New System.Drawing.Point(277, 46)
        Me.ComboBox_GSALists.Name = "ComboBox_GSALists"
        Me.ComboBox_GSALists.Size = New System.Drawing.Size(795, 24)
        Me.ComboBox_GSALists.TabIndex = 2
        '
        'RadioButton_GSAList
        '
        Me.RadioButton_GSAList.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.RadioButton_GSAList.AutoSize = True
        Me.RadioButton_GSAList.Location = New System.Drawing.Point(22, 47)
        Me.RadioButton_GSAList.Name = "RadioButton_GSAList"
        Me.RadioButton_GSAList.Size = New System.Drawing.Size(154, 21)
        Me.RadioButton_GSAList.TabIndex = 1
        Me.RadioButton_GSAList.Text = "Import from GSA list"
        Me.RadioButton_GSAList.UseVisualStyleBackColor = True
        '
        'RadioButton_AllEntities
        '
        Me.RadioButton_AllEntities.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.RadioButton_AllEntities.AutoSize = True
        Me.RadioButton_AllEntities.Checked = True
        Me.RadioButton_AllEntities.Location = New System.Drawing.Point(22, 23)
        Me.RadioButton_AllEntities.Name = "RadioButton_AllEntities"
        Me.RadioButton_AllEntities.Size = New System.Drawing.Size(135, 21)
        Me.RadioButton_AllEntities.TabIndex = 0
        Me.RadioButton_AllEntities.TabStop = True
        Me.RadioButton_AllEntities.Text = "Import all entities"
        Me.RadioButton_AllEntities.UseVisualStyleBackColor = True
        '
        'GroupBox_ImportFrom
        '
        Me.GroupBox_ImportFrom.Controls.Add(Me.Label_WarningAnalysisLayer)
        Me.GroupBox_ImportFrom.Controls.Add(Me.RadioButton_AnalLayer)
        Me.GroupBox_ImportFrom.Controls.Add(Me.RadioButton_DesLayer)
        Me.GroupBox_ImportFrom.Enabled = False
        Me.GroupBox_ImportFrom.Location = New System.Drawing.Point(57, 73)
        Me.GroupBox_ImportFrom.Name = "GroupBox_ImportFrom"
        Me.GroupBox_ImportFrom.Size = New System.Drawing.Size(1108, 86)
        Me.GroupBox_ImportFrom.TabIndex = 5
        Me.GroupBox_ImportFrom.TabStop = False
        Me.GroupBox_ImportFrom.Text = "Import from"
        '
        'Label_WarningAnalysisLayer
        '
        Me.Label_WarningAnalysisLayer.AutoSize = True
        Me.Label_WarningAnalysisLayer.Location = New System.Drawing.Point(24, 55)
        Me.Label_WarningAnalysisLayer.Name = "Label_WarningAnalysisLayer"
        Me.Label_WarningAnalysisLayer.Size = New System.Drawing.Size(461, 17)
        Me.Label_WarningAnalysisLayer.TabIndex = 2
        Me.Label_WarningAnalysisLayer.Text = "Warning: The GSA design layer is best suited for coordination with BIM. "
        '
        'RadioButton_AnalLayer
        '
        Me.RadioButton_AnalLayer.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.RadioButton_AnalLayer.AutoSize = True
        Me.RadioButton_AnalLayer.Location = New System.Drawing.Point(311, 27)
        Me.RadioButton_AnalLayer.Name = "RadioButton_AnalLayer"
        Me.RadioButton_AnalLayer.Size = New System.Drawing.Size(116, 21)
        Me.RadioButton_AnalLayer.TabIndex = 1
        Me.RadioButton_AnalLayer.Text = "Analysis layer"
        Me.RadioButton_AnalLayer.UseVisualStyleBackColor = True
        '
        'RadioButton_DesLayer
        '
        Me.RadioButton_DesLayer.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.RadioButton_DesLayer.AutoSize = True
        Me.RadioButton_DesLayer.Checked = True
        Me.RadioButton_DesLayer.Location = New System.Drawing.Point(22, 27)
        Me.RadioButton_DesLayer.Name = "RadioButton_DesLayer"
        Me.RadioButton_DesLayer.Size = New System.Drawing.Size(108, 21)
        Me.RadioButton_DesLayer.TabIndex = 0
        Me.RadioButton_DesLayer.TabStop = True
        Me.RadioButton_DesLayer.Text = "Design layer"
        Me.RadioButton_DesLayer.UseVisualStyleBackColor = True
        '
        'GroupBox_VerticalMembers
        '
        Me.GroupBox_VerticalMembers.Controls.Add(Me.cbHoz)
        Me.GroupBox_VerticalMembers.Controls.Add(Me.Label2)
        Me.GroupBox_VerticalMembers.Controls.Add(Me.cbInc)
        Me.GroupBox_VerticalMembers.Controls.Add(Me.Label1)
        Me.GroupBox_VerticalMembers.Controls.Add(Me.cbVer)
        Me.GroupBox_VerticalMembers.Controls.Add(Me.lblVert)
        Me.GroupBox_VerticalMembers.Controls.Add(Me.lblwarning)
        Me.GroupBox_VerticalMembers.Controls.Add(Me.chkMemberType)
        Me.GroupBox_VerticalMembers.Enabled = False
        Me.GroupBox_VerticalMembers.Location = New System.Drawing.Point(57, 450)
        Me.GroupBox_VerticalMembers.Name = "GroupBox_VerticalMembers"
        Me.GroupBox_VerticalMembers.Size = New System.Drawing.Size(1108, 238)
        Me.GroupBox_VerticalMembers.TabIndex = 9
        Me.GroupBox_VerticalMembers.TabStop = False
        Me.GroupBox_VerticalMembers.Text = "Coordination of members/elements"
        '
        'cbHoz
        '
        Me.cbHoz.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbHoz.FormattingEnabled = True
        Me.cbHoz.Items.AddRange(New Object() {"Revit Beams", "Revit Braces"})
        Me.cbHoz.Location = New System.Drawing.Point(277, 114)
        Me.cbHoz.Name = "cbHoz"
        Me.cbHoz.Size = New System.Drawing.Size(144, 24)
        Me.cbHoz.TabIndex = 9
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(22, 119)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(228, 17)
        Me.Label2.TabIndex = 8
        Me.Label2.Text = "Horizontal GSA members/elements"
        '
        'cbInc
        '
        Me.cbInc.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbInc.FormattingEnabled = True
        Me.cbInc.Items.AddRange(New Object() {"Revit Beams", "Revit Braces", "Revit Columns"})
        Me.cbInc.Location = New System.Drawing.Point(277, 68)
        Me.cbInc.Name = "cbInc"
        Me.cbInc.Size = New System.Drawing.Size(144, 24)
        Me.cbInc.TabIndex = 7
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(22, 73)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(212, 17)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "Inclined GSA members/elements"
        '
        'cbVer
        '
        Me.cbVer.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbVer.FormattingEnabled = True
        Me.cbVer.ImeMode = System.Windows.Forms.ImeMode.NoControl
        Me.cbVer.Items.AddRange(New Object() {"Revit Columns", "Revit Braces"})
        Me.cbVer.Location = New System.Drawing.Point(277, 22)
        Me.cbVer.Name = "cbVer"
        Me.cbVer.Size = New System.Drawing.Size(144, 24)
        Me.cbVer.TabIndex = 5
        '
        'lblVert
        '
        Me.lblVert.AutoSize = True
        Me.lblVert.Location = New System.Drawing.Point(22, 27)
        Me.lblVert.Name = "lblVert"
        Me.lblVert.Size = New System.Drawing.Size(211, 17)
        Me.lblVert.TabIndex = 4
        Me.lblVert.Text = "Vertical GSA members/elements"
        '
        'lblwarning
        '
        Me.lblwarning.AutoSize = True
        Me.lblwarning.Location = New System.Drawing.Point(54, 182)
        Me.lblwarning.Name = "lblwarning"
        Me.lblwarning.Size = New System.Drawing.Size(911, 51)
        Me.lblwarning.TabIndex = 3
        Me.lblwarning.Text = resources.GetString("lblwarning.Text")
        '
        'chkMemberType
        '
        Me.chkMemberType.AutoSize = True
        Me.chkMemberType.Location = New System.Drawing.Point(22, 159)
        Me.chkMemberType.Name = "chkMemberType"
        Me.chkMemberType.Size = New System.Drawing.Size(371, 21)
        Me.chkMemberType.TabIndex = 2
        Me.chkMemberType.Text = "Determine Revit element type from GSA member type."
        Me.chkMemberType.UseVisualStyleBackColor = True
        '
        'IntermediateStep1
        '
        Me.IntermediateStep1.AutoScroll = True
        Me.IntermediateStep1.Controls.Add(Me.btnExportUnmapped)
        Me.IntermediateStep1.Controls.Add(Me.btnExport)
        Me.IntermediateStep1.Controls.Add(Me.GroupBox1)
        Me.IntermediateStep1.Controls.Add(Me.GroupBox3)
        Me.IntermediateStep1.Controls.Add(Me.GroupBox2)
        Me.IntermediateStep1.Controls.Add(Me.btnUpdate)
        Me.IntermediateStep1.Controls.Add(Me.Label_ProgressMessage)
        Me.IntermediateStep1.Controls.Add(Me.ProgressBar_SectionMapping)
        Me.IntermediateStep1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.IntermediateStep1.Name = "IntermediateStep1"
        Me.IntermediateStep1.Subtitle = ""
        Me.IntermediateStep1.Title = ""
        '
        'btnExportUnmapped
        '
        Me.btnExportUnmapped.Location = New System.Drawing.Point(1131, 608)
        Me.btnExportUnmapped.Name = "btnExportUnmapped"
        Me.btnExportUnmapped.Size = New System.Drawing.Size(60, 25)
        Me.btnExportUnmapped.TabIndex = 32
        Me.btnExportUnmapped.Text = "Export"
        Me.btnExportUnmapped.UseVisualStyleBackColor = True
        '
        'btnExport
        '
        Me.btnExport.Location = New System.Drawing.Point(1065, 414)
        Me.btnExport.Name = "btnExport"
        Me.btnExport.Size = New System.Drawing.Size(60, 25)
        Me.btnExport.TabIndex = 30
        Me.btnExport.Text = "Export"
        Me.btnExport.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.btnAddmissing)
        Me.GroupBox1.Controls.Add(Me.btnBestGuess)
        Me.GroupBox1.Controls.Add(Me.grdMissing)
        Me.GroupBox1.Location = New System.Drawing.Point(22, 458)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(1179, 146)
        Me.GroupBox1.TabIndex = 22
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "GSA model section not mapped to Revit"
        '
        'grdMissing
        '
        Me.grdMissing.AllowUserToAddRows = False
        Me.grdMissing.AllowUserToDeleteRows = False
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.grdMissing.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.grdMissing.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colGSASecDesc, Me.colFamilyType, Me.colUsage})
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.grdMissing.DefaultCellStyle = DataGridViewCellStyle2
        Me.grdMissing.Location = New System.Drawing.Point(8, 18)
        Me.grdMissing.Name = "grdMissing"
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.grdMissing.RowHeadersDefaultCellStyle = DataGridViewCellStyle3
        Me.grdMissing.Size = New System.Drawing.Size(1162, 122)
        Me.grdMissing.TabIndex = 0
        '
        'colGSASecDesc
        '
        Me.colGSASecDesc.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colGSASecDesc.FillWeight = 134.7716!
        Me.colGSASecDesc.HeaderText = "GSA model sections missing from mappings database"
        Me.colGSASecDesc.Name = "colGSASecDesc"
        '
        'colFamilyType
        '
        Me.colFamilyType.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colFamilyType.FillWeight = 134.7716!
        Me.colFamilyType.HeaderText = "Suggested match (Family Type : Family)"
        Me.colFamilyType.Name = "colFamilyType"
        '
        'colUsage
        '
        Me.colUsage.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colUsage.FillWeight = 30.45685!
        Me.colUsage.HeaderText = "Usage"
        Me.colUsage.Name = "colUsage"
        '
        'btnAddmissing
        '
        Me.btnAddmissing.Location = New System.Drawing.Point(742, 99)
        Me.btnAddmissing.Name = "btnAddmissing"
        Me.btnAddmissing.Size = New System.Drawing.Size(207, 25)
        Me.btnAddmissing.TabIndex = 29
        Me.btnAddmissing.Text = "Add missing sections to mapping table"
        Me.btnAddmissing.UseVisualStyleBackColor = True
        Me.btnAddmissing.Visible = False
        '
        'btnBestGuess
        '
        Me.btnBestGuess.Location = New System.Drawing.Point(706, 117)
        Me.btnBestGuess.Name = "btnBestGuess"
        Me.btnBestGuess.Size = New System.Drawing.Size(243, 25)
        Me.btnBestGuess.TabIndex = 28
        Me.btnBestGuess.Text = "Add suggested match to the mappings table"
        Me.btnBestGuess.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.Label4)
        Me.GroupBox3.Controls.Add(Me.rbOverRide)
        Me.GroupBox3.Controls.Add(Me.rbPreLoaded)
        Me.GroupBox3.Location = New System.Drawing.Point(22, 628)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(1181, 75)
        Me.GroupBox3.TabIndex = 21
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Mappings option"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(8, 19)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(998, 17)
        Me.Label4.TabIndex = 2
        Me.Label4.Text = "Where there is a conflict between a family type that is loaded in the Revit model and a family type in the Family Library as mapped by the mappings database:"
        '
        'rbOverRide
        '
        Me.rbOverRide.AutoSize = True
        Me.rbOverRide.Location = New System.Drawing.Point(420, 44)
        Me.rbOverRide.Name = "rbOverRide"
        Me.rbOverRide.Size = New System.Drawing.Size(431, 21)
        Me.rbOverRide.TabIndex = 1
        Me.rbOverRide.TabStop = True
        Me.rbOverRide.Text = "Update the Revit model with the family type in the Family Library"
        Me.rbOverRide.UseMnemonic = False
        Me.rbOverRide.UseVisualStyleBackColor = True
        '
        'rbPreLoaded
        '
        Me.rbPreLoaded.AutoSize = True
        Me.rbPreLoaded.Location = New System.Drawing.Point(11, 44)
        Me.rbPreLoaded.Name = "rbPreLoaded"
        Me.rbPreLoaded.Size = New System.Drawing.Size(406, 21)
        Me.rbPreLoaded.TabIndex = 0
        Me.rbPreLoaded.TabStop = True
        Me.rbPreLoaded.Text = "Use the family type that is already loaded in the Revit model"
        Me.rbPreLoaded.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.lblImortFraming)
        Me.GroupBox2.Controls.Add(Me.btnImportFram)
        Me.GroupBox2.Controls.Add(Me.lblcolumnImport)
        Me.GroupBox2.Controls.Add(Me.btnImportCol)
        Me.GroupBox2.Controls.Add(Me.btnExportCol)
        Me.GroupBox2.Controls.Add(Me.Label6)
        Me.GroupBox2.Controls.Add(Me.Label5)
        Me.GroupBox2.Controls.Add(Me.lblMapping)
        Me.GroupBox2.Controls.Add(Me.lblrowwarnings)
        Me.GroupBox2.Controls.Add(Me.grdColumn)
        Me.GroupBox2.Controls.Add(Me.grdFraming)
        Me.GroupBox2.Location = New System.Drawing.Point(22, 5)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(1179, 445)
        Me.GroupBox2.TabIndex = 18
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Mappings database"
        '
        'lblImortFraming
        '
        Me.lblImortFraming.AutoSize = True
        Me.lblImortFraming.Location = New System.Drawing.Point(865, 413)
        Me.lblImortFraming.Name = "lblImortFraming"
        Me.lblImortFraming.Size = New System.Drawing.Size(142, 17)
        Me.lblImortFraming.TabIndex = 37
        Me.lblImortFraming.Text = "Import in progress....."
        '
        'btnImportFram
        '
        Me.btnImportFram.Location = New System.Drawing.Point(1109, 410)
        Me.btnImportFram.Name = "btnImportFram"
        Me.btnImportFram.Size = New System.Drawing.Size(60, 25)
        Me.btnImportFram.TabIndex = 31
        Me.btnImportFram.Text = "Import"
        Me.btnImportFram.UseVisualStyleBackColor = True
        '
        'lblcolumnImport
        '
        Me.lblcolumnImport.AutoSize = True
        Me.lblcolumnImport.Location = New System.Drawing.Point(862, 215)
        Me.lblcolumnImport.Name = "lblcolumnImport"
        Me.lblcolumnImport.Size = New System.Drawing.Size(142, 17)
        Me.lblcolumnImport.TabIndex = 36
        Me.lblcolumnImport.Text = "Import in progress....."
        '
        'btnImportCol
        '
        Me.btnImportCol.Location = New System.Drawing.Point(1110, 210)
        Me.btnImportCol.Name = "btnImportCol"
        Me.btnImportCol.Size = New System.Drawing.Size(60, 25)
        Me.btnImportCol.TabIndex = 33
        Me.btnImportCol.Text = "Import"
        Me.btnImportCol.UseVisualStyleBackColor = True
        '
        'btnExportCol
        '
        Me.btnExportCol.Location = New System.Drawing.Point(1040, 210)
        Me.btnExportCol.Name = "btnExportCol"
        Me.btnExportCol.Size = New System.Drawing.Size(60, 25)
        Me.btnExportCol.TabIndex = 32
        Me.btnExportCol.Text = "Export"
        Me.btnExportCol.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(11, 26)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(155, 17)
        Me.Label6.TabIndex = 30
        Me.Label6.Text = "Column mappings table"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(11, 223)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(159, 17)
        Me.Label5.TabIndex = 29
        Me.Label5.Text = "Framing mappings table"
        '
        'lblMapping
        '
        Me.lblMapping.AutoSize = True
        Me.lblMapping.Location = New System.Drawing.Point(165, 14)
        Me.lblMapping.Name = "lblMapping"
        Me.lblMapping.Size = New System.Drawing.Size(144, 17)
        Me.lblMapping.TabIndex = 28
        Me.lblMapping.Text = "Mappings file location"
        '
        'lblrowwarnings
        '
        Me.lblrowwarnings.AutoSize = True
        Me.lblrowwarnings.ForeColor = System.Drawing.Color.Red
        Me.lblrowwarnings.Location = New System.Drawing.Point(11, 410)
        Me.lblrowwarnings.Name = "lblrowwarnings"
        Me.lblrowwarnings.Size = New System.Drawing.Size(618, 17)
        Me.lblrowwarnings.TabIndex = 25
        Me.lblrowwarnings.Text = "Warning: All columns should have a value, otherwise the related row will be deleted upon update."
        Me.lblrowwarnings.Visible = False
        '
        'grdColumn
        '
        Me.grdColumn.AutoGenerateColumns = False
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.grdColumn.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle4
        Me.grdColumn.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grdColumn.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.GSASectionDescriptionDataGridViewTextBoxColumn, Me.RevitFamilyTypeDataGridViewTextBoxColumn, Me.RevitFamilyDataGridViewTextBoxColumn})
        Me.grdColumn.DataSource = Me.GsRvtColumnsBindingSource
        DataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle5.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle5.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle5.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle5.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle5.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle5.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.grdColumn.DefaultCellStyle = DataGridViewCellStyle5
        Me.grdColumn.Location = New System.Drawing.Point(14, 46)
        Me.grdColumn.Name = "grdColumn"
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle6.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle6.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle6.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle6.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle6.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.grdColumn.RowHeadersDefaultCellStyle = DataGridViewCellStyle6
        Me.grdColumn.Size = New System.Drawing.Size(1156, 159)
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
        DataGridViewCellStyle7.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle7.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle7.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle7.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle7.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle7.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.grdFraming.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle7
        Me.grdFraming.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.grdFraming.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.GSASectionDescriptionDataGridViewTextBoxColumn1, Me.RevitFamilyTypeDataGridViewTextBoxColumn1, Me.RevitFamilyDataGridViewTextBoxColumn1})
        Me.grdFraming.DataSource = Me.GsRvtFramingBindingSource
        DataGridViewCellStyle8.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle8.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle8.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle8.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle8.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle8.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle8.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.grdFraming.DefaultCellStyle = DataGridViewCellStyle8
        Me.grdFraming.Location = New System.Drawing.Point(13, 245)
        Me.grdFraming.Name = "grdFraming"
        DataGridViewCellStyle9.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle9.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle9.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle9.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle9.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle9.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle9.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.grdFraming.RowHeadersDefaultCellStyle = DataGridViewCellStyle9
        Me.grdFraming.Size = New System.Drawing.Size(1157, 159)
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
        'btnUpdate
        '
        Me.btnUpdate.Location = New System.Drawing.Point(1033, 473)
        Me.btnUpdate.Name = "btnUpdate"
        Me.btnUpdate.Size = New System.Drawing.Size(159, 31)
        Me.btnUpdate.TabIndex = 27
        Me.btnUpdate.Text = "Update mapping database"
        Me.btnUpdate.UseVisualStyleBackColor = True
        Me.btnUpdate.Visible = False
        '
        'Label_ProgressMessage
        '
        Me.Label_ProgressMessage.AutoSize = True
        Me.Label_ProgressMessage.Location = New System.Drawing.Point(428, 717)
        Me.Label_ProgressMessage.Name = "Label_ProgressMessage"
        Me.Label_ProgressMessage.Size = New System.Drawing.Size(121, 17)
        Me.Label_ProgressMessage.TabIndex = 14
        Me.Label_ProgressMessage.Text = "<ProgressStatus>"
        Me.Label_ProgressMessage.Visible = False
        '
        'ProgressBar_SectionMapping
        '
        Me.ProgressBar_SectionMapping.BackColor = System.Drawing.SystemColors.Control
        Me.ProgressBar_SectionMapping.Location = New System.Drawing.Point(22, 717)
        Me.ProgressBar_SectionMapping.Name = "ProgressBar_SectionMapping"
        Me.ProgressBar_SectionMapping.Size = New System.Drawing.Size(382, 13)
        Me.ProgressBar_SectionMapping.Step = 1
        Me.ProgressBar_SectionMapping.TabIndex = 13
        Me.ProgressBar_SectionMapping.UseWaitCursor = True
        Me.ProgressBar_SectionMapping.Visible = False
        '
        'FinishStep1
        '
        Me.FinishStep1.AutoScroll = True
        Me.FinishStep1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.FinishStep1.Controls.Add(Me.Label_MapSections)
        Me.FinishStep1.Controls.Add(Me.LabelLegend)
        Me.FinishStep1.Controls.Add(Me.sectionGrid)
        Me.FinishStep1.Name = "FinishStep1"
        '
        'Label_MapSections
        '
        Me.Label_MapSections.AutoSize = True
        Me.Label_MapSections.Location = New System.Drawing.Point(8, 7)
        Me.Label_MapSections.Name = "Label_MapSections"
        Me.Label_MapSections.Size = New System.Drawing.Size(265, 17)
        Me.Label_MapSections.TabIndex = 3
        Me.Label_MapSections.Text = "Map GSA Sections to Revit Family Types"
        '
        'LabelLegend
        '
        Me.LabelLegend.Location = New System.Drawing.Point(10, 651)
        Me.LabelLegend.Name = "LabelLegend"
        Me.LabelLegend.Size = New System.Drawing.Size(1208, 85)
        Me.LabelLegend.TabIndex = 2
        Me.LabelLegend.Text = resources.GetString("LabelLegend.Text")
        '
        'sectionGrid
        '
        Me.sectionGrid.AllowUserToAddRows = False
        Me.sectionGrid.AllowUserToDeleteRows = False
        Me.sectionGrid.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.AllCells
        Me.sectionGrid.AutoSizeRowsMode = System.Windows.Forms.DataGridViewAutoSizeRowsMode.AllCells
        DataGridViewCellStyle10.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle10.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle10.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle10.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle10.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle10.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle10.WrapMode = System.Windows.Forms.DataGridViewTriState.[True]
        Me.sectionGrid.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle10
        Me.sectionGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.sectionGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.sectionNumber, Me.sectionName, Me.sectionDesc, Me.typeName, Me.Usage})
        DataGridViewCellStyle11.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle11.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle11.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle11.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle11.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle11.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle11.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.sectionGrid.DefaultCellStyle = DataGridViewCellStyle11
        Me.sectionGrid.Location = New System.Drawing.Point(10, 28)
        Me.sectionGrid.Name = "sectionGrid"
        Me.sectionGrid.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.sectionGrid.Size = New System.Drawing.Size(1208, 612)
        Me.sectionGrid.TabIndex = 0
        '
        'sectionNumber
        '
        Me.sectionNumber.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.ColumnHeader
        Me.sectionNumber.HeaderText = "Section No."
        Me.sectionNumber.Name = "sectionNumber"
        Me.sectionNumber.ToolTipText = "Click here to sort based on section number"
        '
        'sectionName
        '
        Me.sectionName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.sectionName.HeaderText = "GSA Section Name"
        Me.sectionName.Name = "sectionName"
        Me.sectionName.ToolTipText = "Click here to sort based on section name"
        '
        'sectionDesc
        '
        Me.sectionDesc.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.sectionDesc.HeaderText = "GSA Section Description"
        Me.sectionDesc.MinimumWidth = 50
        Me.sectionDesc.Name = "sectionDesc"
        Me.sectionDesc.ToolTipText = "Click here to sort based on section description"
        '
        'typeName
        '
        Me.typeName.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.typeName.HeaderText = "Revit Family Type"
        Me.typeName.MinimumWidth = 250
        Me.typeName.Name = "typeName"
        Me.typeName.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic
        Me.typeName.ToolTipText = "Click here to sort based on Revit family type"
        '
        'Usage
        '
        Me.Usage.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.ColumnHeader
        Me.Usage.HeaderText = "Structural Type/Usage"
        Me.Usage.MinimumWidth = 50
        Me.Usage.Name = "Usage"
        Me.Usage.ReadOnly = True
        Me.Usage.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.Usage.ToolTipText = "Click here to sort based on structural type"
        '
        'GsRvt_ColumnsTableAdapter
        '
        Me.GsRvt_ColumnsTableAdapter.ClearBeforeFill = True
        '
        'GsRvt_FramingTableAdapter
        '
        Me.GsRvt_FramingTableAdapter.ClearBeforeFill = True
        '
        'ImportFromGsaForm
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(6, 15)
        Me.AutoScroll = True
        Me.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.ClientSize = New System.Drawing.Size(1246, 805)
        Me.Controls.Add(Me.WizardControl1)
        Me.Cursor = System.Windows.Forms.Cursors.Arrow
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(834, 558)
        Me.Name = "ImportFromGsaForm"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Import from Pellenex GSA : Settings"
        Me.StartStep1.ResumeLayout(False)
        Me.StartStep1.PerformLayout()
        Me.GroupBox_Levels.ResumeLayout(False)
        Me.GroupBox_Levels.PerformLayout()
        Me.GroupBox_lists.ResumeLayout(False)
        Me.GroupBox_lists.PerformLayout()
        Me.GroupBox_ImportFrom.ResumeLayout(False)
        Me.GroupBox_ImportFrom.PerformLayout()
        Me.GroupBox_VerticalMembers.ResumeLayout(False)
        Me.GroupBox_VerticalMembers.PerformLayout()
        Me.IntermediateStep1.ResumeLayout(False)
        Me.IntermediateStep1.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        CType(Me.grdMissing, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        CType(Me.grdColumn, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GsRvtColumnsBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.MappingsDataSet, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.grdFraming, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.GsRvtFramingBindingSource, System.ComponentModel.ISupportInitialize).EndInit()
        Me.FinishStep1.ResumeLayout(False)
        Me.FinishStep1.PerformLayout()
        CType(Me.sectionGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents GroupBox_ImportFrom As System.Windows.Forms.GroupBox
    Friend WithEvents RadioButton_AnalLayer As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton_DesLayer As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox_Levels As System.Windows.Forms.GroupBox
    Friend WithEvents RadioButton_UseLevels As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton_UseGridPlane As System.Windows.Forms.RadioButton
    Friend WithEvents ComboBox_GSALists As System.Windows.Forms.ComboBox
    Friend WithEvents RadioButton_GSAList As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton_AllEntities As System.Windows.Forms.RadioButton
    Friend WithEvents WizardControl1 As WizardBase.WizardControl
    Friend WithEvents StartStep1 As WizardBase.StartStep
    Friend WithEvents Label_Legend As System.Windows.Forms.Label
    Friend WithEvents FinishStep1 As WizardBase.FinishStep
    Friend WithEvents sectionGrid As System.Windows.Forms.DataGridView
    Friend WithEvents LabelLegend As System.Windows.Forms.Label
    Friend WithEvents Label_MapSections As System.Windows.Forms.Label
    Friend WithEvents Label_WarningAnalysisLayer As System.Windows.Forms.Label
    Friend WithEvents Label_ImportFromFile As System.Windows.Forms.Label
    Friend WithEvents gsaFileDlgButton As System.Windows.Forms.Button
    Friend WithEvents gsaFilenameTextBox As System.Windows.Forms.TextBox
    Friend WithEvents gsaFilenameLabel As System.Windows.Forms.Label
    Friend WithEvents GroupBox_VerticalMembers As System.Windows.Forms.GroupBox
    Friend WithEvents chkdummy As System.Windows.Forms.CheckBox
    Friend WithEvents IntermediateStep1 As WizardBase.IntermediateStep
    Friend WithEvents grdFraming As System.Windows.Forms.DataGridView
    Friend WithEvents MappingsDataSet As Pellenex.Gsa.GsRevit.mappingsDataSet
    Friend WithEvents GsRvtColumnsBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents GsRvt_ColumnsTableAdapter As Pellenex.Gsa.GsRevit.mappingsDataSetTableAdapters.GsRvt_ColumnsTableAdapter
    Friend WithEvents GsRvtFramingBindingSource As System.Windows.Forms.BindingSource
    Friend WithEvents GsRvt_FramingTableAdapter As Pellenex.Gsa.GsRevit.mappingsDataSetTableAdapters.GsRvt_FramingTableAdapter
    Friend WithEvents Label_ProgressMessage As System.Windows.Forms.Label
    Friend WithEvents ProgressBar_SectionMapping As System.Windows.Forms.ProgressBar
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents GSASectionDescriptionDataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents RevitFamilyTypeDataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents RevitFamilyDataGridViewTextBoxColumn1 As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents rbOverRide As System.Windows.Forms.RadioButton
    Friend WithEvents rbPreLoaded As System.Windows.Forms.RadioButton
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents grdColumn As System.Windows.Forms.DataGridView
    Friend WithEvents GSASectionDescriptionDataGridViewTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents RevitFamilyTypeDataGridViewTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents RevitFamilyDataGridViewTextBoxColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents btnAddmissing As System.Windows.Forms.Button
    Friend WithEvents btnBestGuess As System.Windows.Forms.Button
    Friend WithEvents grdMissing As System.Windows.Forms.DataGridView
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents lblMapping As System.Windows.Forms.Label
    Friend WithEvents btnUpdate As System.Windows.Forms.Button
    Friend WithEvents lblrowwarnings As System.Windows.Forms.Label
    Friend WithEvents lblLookingUnmapped As System.Windows.Forms.Label
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents BackgroundWorker1 As System.ComponentModel.BackgroundWorker
    Friend WithEvents cbInc As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cbVer As System.Windows.Forms.ComboBox
    Friend WithEvents lblVert As System.Windows.Forms.Label
    Friend WithEvents cbHoz As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents lblwarning As System.Windows.Forms.Label
    Friend WithEvents chkMemberType As System.Windows.Forms.CheckBox
    Private WithEvents GroupBox_lists As System.Windows.Forms.GroupBox
    Friend WithEvents chkAlign As System.Windows.Forms.CheckBox
    Friend WithEvents chkOffset As System.Windows.Forms.CheckBox
    Friend WithEvents btnImportFram As System.Windows.Forms.Button
    Friend WithEvents btnExport As System.Windows.Forms.Button
    Friend WithEvents btnImportCol As System.Windows.Forms.Button
    Friend WithEvents btnExportCol As System.Windows.Forms.Button
    Friend WithEvents btnExportUnmapped As System.Windows.Forms.Button
    Friend WithEvents lblcolumnImport As System.Windows.Forms.Label
    Friend WithEvents lblImortFraming As System.Windows.Forms.Label
    Friend WithEvents colGSASecDesc As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colFamilyType As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colUsage As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents sectionNumber As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents sectionName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents sectionDesc As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents typeName As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents Usage As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
