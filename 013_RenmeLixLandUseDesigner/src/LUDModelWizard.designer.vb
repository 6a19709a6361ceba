Partial Class LUDModelWizard
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(LUDModelWizard))
        Me.tooltipProperties = New System.Windows.Forms.ToolTip(Me.components)
        Me.TextTimer = New System.Windows.Forms.Timer(Me.components)
        Me.wzdLUDModelProperties = New ActiproSoftware.Wizard.Wizard()
        Me.btnNext = New System.Windows.Forms.Button()
        Me.btnBack = New System.Windows.Forms.Button()
        Me.pctIcon = New System.Windows.Forms.PictureBox()
        Me.btnHelp = New System.Windows.Forms.Button()
        Me.wpgNewLUDModel = New ActiproSoftware.Wizard.WizardPage()
        Me.pnlCreateFromOptions = New System.Windows.Forms.Panel()
        Me.pnlFromFile = New System.Windows.Forms.Panel()
        Me.lblFileModelName = New System.Windows.Forms.Label()
        Me.btnGetFileModel = New System.Windows.Forms.Button()
        Me.pnlFromTemplate = New System.Windows.Forms.Panel()
        Me.lblTemplate = New System.Windows.Forms.Label()
        Me.cboTemplate = New System.Windows.Forms.ComboBox()
        Me.pnlFromExistingLUModel = New System.Windows.Forms.Panel()
        Me.lblExistingLUModel = New System.Windows.Forms.Label()
        Me.lblExistingLUModelLayer = New System.Windows.Forms.Label()
        Me.cboExistingLUModelLayer = New System.Windows.Forms.ComboBox()
        Me.cboExistingLUModel = New System.Windows.Forms.ComboBox()
        Me.pnlFromExistingSketchStyle = New System.Windows.Forms.Panel()
        Me.lblExistingSketchStyle = New System.Windows.Forms.Label()
        Me.lblExistingSketchStyleLayer = New System.Windows.Forms.Label()
        Me.cboExistingSketchStyleLayer = New System.Windows.Forms.ComboBox()
        Me.cboExistingSketchStyle = New System.Windows.Forms.ComboBox()
        Me.rdoFromFile = New System.Windows.Forms.RadioButton()
        Me.rdoFromTemplate = New System.Windows.Forms.RadioButton()
        Me.rdoFromExistingLUModel = New System.Windows.Forms.RadioButton()
        Me.rdoFromExistingSketchStyle = New System.Windows.Forms.RadioButton()
        Me.pnlCreateMode = New System.Windows.Forms.Panel()
        Me.rdoCreateLUModelFrom = New System.Windows.Forms.RadioButton()
        Me.rdoCreateEmptyLUModel = New System.Windows.Forms.RadioButton()
        Me.wpgSelectModel = New ActiproSoftware.Wizard.WizardPage()
        Me.lstvwLUModels = New System.Windows.Forms.ListView()
        Me.colLUModel = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.wpgLUDModelProps = New ActiproSoftware.Wizard.WizardPage()
        Me.tabctrlSettings = New System.Windows.Forms.TabControl()
        Me.tpgBaseProps = New System.Windows.Forms.TabPage()
        Me.lblLUModelSourceValue = New System.Windows.Forms.Label()
        Me.lblLUModelSource = New System.Windows.Forms.Label()
        Me.lblLUModelDescription = New System.Windows.Forms.Label()
        Me.txtbxLUModelDescription = New System.Windows.Forms.TextBox()
        Me.lblLUModelName = New System.Windows.Forms.Label()
        Me.txtbxLUModelName = New System.Windows.Forms.TextBox()
        Me.tpgPerFeature = New System.Windows.Forms.TabPage()
        Me.lnkNewAttributePerFeature = New System.Windows.Forms.LinkLabel()
        Me.dgPerFeatureValues = New RenmeLix.LandUseDesigner.LUDataGrid()
        Me.tsModelPerFeature = New System.Windows.Forms.ToolStrip()
        Me.tsbtnNewAttribute = New System.Windows.Forms.ToolStripButton()
        Me.tsbtnDeletePerF = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbtnFeature2HH = New System.Windows.Forms.ToolStripButton()
        Me.tsbtnFeature2CA = New System.Windows.Forms.ToolStripButton()
        Me.tsbtnFeature2EE = New System.Windows.Forms.ToolStripButton()
        Me.tpgUsage = New System.Windows.Forms.TabPage()
        Me.pnlSpecifyDensity = New System.Windows.Forms.Panel()
        Me.alertDUPerArea = New System.Windows.Forms.PictureBox()
        Me.alertFAR = New System.Windows.Forms.PictureBox()
        Me.alertSpacePerEE = New System.Windows.Forms.PictureBox()
        Me.lblSpacePerEmployee_Units = New System.Windows.Forms.Label()
        Me.cboSpacePerEE_Units = New System.Windows.Forms.ComboBox()
        Me.cboSpacePerEE = New System.Windows.Forms.ComboBox()
        Me.lblSpacePerEmployee = New System.Windows.Forms.Label()
        Me.cboDUPerArea = New System.Windows.Forms.ComboBox()
        Me.lblFAR = New System.Windows.Forms.Label()
        Me.cboFAR = New System.Windows.Forms.ComboBox()
        Me.lblDUPerArea_Units = New System.Windows.Forms.Label()
        Me.cboDUPerArea_Units = New System.Windows.Forms.ComboBox()
        Me.lblDUPerArea_Per = New System.Windows.Forms.Label()
        Me.lblDUPerArea_Number = New System.Windows.Forms.Label()
        Me.lblDUPerArea = New System.Windows.Forms.Label()
        Me.pnlSpecifyCount = New System.Windows.Forms.Panel()
        Me.alertDUPerFeature = New System.Windows.Forms.PictureBox()
        Me.alertCommArea = New System.Windows.Forms.PictureBox()
        Me.alertEEPerFeature = New System.Windows.Forms.PictureBox()
        Me.cboEEPerFeature = New System.Windows.Forms.ComboBox()
        Me.lblEEPerFeature = New System.Windows.Forms.Label()
        Me.lblCommArea_Units = New System.Windows.Forms.Label()
        Me.cboCommArea_Units = New System.Windows.Forms.ComboBox()
        Me.cboCommArea = New System.Windows.Forms.ComboBox()
        Me.lblCommArea = New System.Windows.Forms.Label()
        Me.lblDUPerFeature = New System.Windows.Forms.Label()
        Me.cboDUPerFeature = New System.Windows.Forms.ComboBox()
        Me.lblAllModelsInLayer = New System.Windows.Forms.Label()
        Me.alertLegend = New System.Windows.Forms.PictureBox()
        Me.rdoSpecifyCount = New System.Windows.Forms.RadioButton()
        Me.rdoSpecifyDensity = New System.Windows.Forms.RadioButton()
        Me.lblSpecifyUsage = New System.Windows.Forms.Label()
        Me.tpgPerHousehold = New System.Windows.Forms.TabPage()
        Me.lnkNewAttributePerDU = New System.Windows.Forms.LinkLabel()
        Me.tsModelPerHH = New System.Windows.Forms.ToolStrip()
        Me.tsbtnNewPerHHAttribute = New System.Windows.Forms.ToolStripButton()
        Me.tsbtnDeletePerHH = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbtnHH2Feature = New System.Windows.Forms.ToolStripButton()
        Me.tsbtnHH2CA = New System.Windows.Forms.ToolStripButton()
        Me.tsbtnHH2EE = New System.Windows.Forms.ToolStripButton()
        Me.dgPerHHValues = New RenmeLix.LandUseDesigner.LUDataGrid()
        Me.tpgPerArea = New System.Windows.Forms.TabPage()
        Me.lnkNewAttributePerCA = New System.Windows.Forms.LinkLabel()
        Me.tsModelPerCA = New System.Windows.Forms.ToolStrip()
        Me.tsbtnNewPerCAAttribute = New System.Windows.Forms.ToolStripButton()
        Me.tsbtnDeletePerCA = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.tslblCAUnits = New System.Windows.Forms.ToolStripLabel()
        Me.tscboCAUnits = New System.Windows.Forms.ToolStripComboBox()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbtnCA2Feature = New System.Windows.Forms.ToolStripButton()
        Me.tsbtnCA2HH = New System.Windows.Forms.ToolStripButton()
        Me.tsbtnCA2EE = New System.Windows.Forms.ToolStripButton()
        Me.dgPerAreaValues = New RenmeLix.LandUseDesigner.LUDataGrid()
        Me.tpgPerEmployee = New System.Windows.Forms.TabPage()
        Me.lnkNewAttributePerEE = New System.Windows.Forms.LinkLabel()
        Me.tsModelPerEE = New System.Windows.Forms.ToolStrip()
        Me.tsbtnNewPerEEAttribute = New System.Windows.Forms.ToolStripButton()
        Me.tsbtnDeletePerEE = New System.Windows.Forms.ToolStripButton()
        Me.ToolStripSeparator13 = New System.Windows.Forms.ToolStripSeparator()
        Me.tsbtnEE2Feature = New System.Windows.Forms.ToolStripButton()
        Me.tsbtnEE2HH = New System.Windows.Forms.ToolStripButton()
        Me.tsbtnEE2CA = New System.Windows.Forms.ToolStripButton()
        Me.dgPerEEValues = New RenmeLix.LandUseDesigner.LUDataGrid()
        Me.mnuModelItem = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.miMoveToPerFeature = New System.Windows.Forms.ToolStripMenuItem()
        Me.miMoveToPerDU = New System.Windows.Forms.ToolStripMenuItem()
        Me.miMoveToPerCA = New System.Windows.Forms.ToolStripMenuItem()
        Me.miMoveToPerEE = New System.Windows.Forms.ToolStripMenuItem()
        Me.wzdLUDModelProperties.SuspendLayout()
        CType(Me.pctIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.wpgNewLUDModel.SuspendLayout()
        Me.pnlCreateFromOptions.SuspendLayout()
        Me.pnlFromFile.SuspendLayout()
        Me.pnlFromTemplate.SuspendLayout()
        Me.pnlFromExistingLUModel.SuspendLayout()
        Me.pnlFromExistingSketchStyle.SuspendLayout()
        Me.pnlCreateMode.SuspendLayout()
        Me.wpgSelectModel.SuspendLayout()
        Me.wpgLUDModelProps.SuspendLayout()
        Me.tabctrlSettings.SuspendLayout()
        Me.tpgBaseProps.SuspendLayout()
        Me.tpgPerFeature.SuspendLayout()
        CType(Me.dgPerFeatureValues, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tsModelPerFeature.SuspendLayout()
        Me.tpgUsage.SuspendLayout()
        Me.pnlSpecifyDensity.SuspendLayout()
        CType(Me.alertDUPerArea, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.alertFAR, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.alertSpacePerEE, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlSpecifyCount.SuspendLayout()
        CType(Me.alertDUPerFeature, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.alertCommArea, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.alertEEPerFeature, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.alertLegend, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpgPerHousehold.SuspendLayout()
        Me.tsModelPerHH.SuspendLayout()
        CType(Me.dgPerHHValues, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpgPerArea.SuspendLayout()
        Me.tsModelPerCA.SuspendLayout()
        CType(Me.dgPerAreaValues, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpgPerEmployee.SuspendLayout()
        Me.tsModelPerEE.SuspendLayout()
        CType(Me.dgPerEEValues, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.mnuModelItem.SuspendLayout()
        Me.SuspendLayout()
        '
        'wzdLUDModelProperties
        '
        Me.wzdLUDModelProperties.BackButtonBackColor = System.Drawing.SystemColors.Control
        Me.wzdLUDModelProperties.ButtonFlatStyle = System.Windows.Forms.FlatStyle.System
        Me.wzdLUDModelProperties.CancelButtonBackColor = System.Drawing.SystemColors.Control
        Me.wzdLUDModelProperties.CancelButtonTabIndex = 2
        Me.wzdLUDModelProperties.CausesValidation = False
        Me.wzdLUDModelProperties.Controls.Add(Me.btnNext)
        Me.wzdLUDModelProperties.Controls.Add(Me.btnBack)
        Me.wzdLUDModelProperties.Controls.Add(Me.pctIcon)
        Me.wzdLUDModelProperties.Controls.Add(Me.btnHelp)
        Me.wzdLUDModelProperties.Controls.Add(Me.wpgNewLUDModel)
        Me.wzdLUDModelProperties.Controls.Add(Me.wpgSelectModel)
        Me.wzdLUDModelProperties.Controls.Add(Me.wpgLUDModelProps)
        Me.wzdLUDModelProperties.Dock = System.Windows.Forms.DockStyle.Fill
        Me.wzdLUDModelProperties.FinishButtonBackColor = System.Drawing.SystemColors.Control
        Me.wzdLUDModelProperties.FinishButtonTabIndex = 1
        Me.wzdLUDModelProperties.HeaderImage = CType(resources.GetObject("wzdLUDModelProperties.HeaderImage"), System.Drawing.Image)
        Me.wzdLUDModelProperties.HelpButtonBackColor = System.Drawing.SystemColors.Control
        Me.wzdLUDModelProperties.HelpButtonTabIndex = 100
        Me.wzdLUDModelProperties.HelpButtonTabStop = False
        Me.wzdLUDModelProperties.Location = New System.Drawing.Point(0, 0)
        Me.wzdLUDModelProperties.Margin = New System.Windows.Forms.Padding(1)
        Me.wzdLUDModelProperties.Name = "wzdLUDModelProperties"
        Me.wzdLUDModelProperties.NextButtonBackColor = System.Drawing.SystemColors.Control
        Me.wzdLUDModelProperties.NextButtonTabIndex = 0
        Me.wzdLUDModelProperties.PageCaptionColor = System.Drawing.Color.Black
        Me.wzdLUDModelProperties.PageCaptionFont = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.wzdLUDModelProperties.PageCaptionOffset = 45
        Me.wzdLUDModelProperties.PageDescriptionColor = System.Drawing.Color.Black
        Me.wzdLUDModelProperties.PageDescriptionOffset = 54
        Me.wzdLUDModelProperties.Pages.AddRange(New ActiproSoftware.Wizard.WizardPage() {Me.wpgNewLUDModel, Me.wpgSelectModel, Me.wpgLUDModelProps})
        Me.wzdLUDModelProperties.Size = New System.Drawing.Size(593, 505)
        Me.wzdLUDModelProperties.TabIndex = 3
        '
        'btnNext
        '
        Me.btnNext.Location = New System.Drawing.Point(349, 475)
        Me.btnNext.Name = "btnNext"
        Me.btnNext.Size = New System.Drawing.Size(73, 23)
        Me.btnNext.TabIndex = 0
        Me.btnNext.Text = "Next >"
        Me.btnNext.UseVisualStyleBackColor = True
        '
        'btnBack
        '
        Me.btnBack.Location = New System.Drawing.Point(273, 475)
        Me.btnBack.Margin = New System.Windows.Forms.Padding(3, 3, 0, 3)
        Me.btnBack.Name = "btnBack"
        Me.btnBack.Size = New System.Drawing.Size(73, 23)
        Me.btnBack.TabIndex = 5
        Me.btnBack.Text = "< Back"
        Me.btnBack.UseVisualStyleBackColor = True
        '
        'pctIcon
        '
        Me.pctIcon.BackColor = System.Drawing.Color.Transparent
        Me.pctIcon.Image = CType(resources.GetObject("pctIcon.Image"), System.Drawing.Image)
        Me.pctIcon.InitialImage = CType(resources.GetObject("pctIcon.InitialImage"), System.Drawing.Image)
        Me.pctIcon.Location = New System.Drawing.Point(3, 3)
        Me.pctIcon.Name = "pctIcon"
        Me.pctIcon.Size = New System.Drawing.Size(32, 32)
        Me.pctIcon.TabIndex = 50
        Me.pctIcon.TabStop = False
        '
        'btnHelp
        '
        Me.btnHelp.BackColor = System.Drawing.SystemColors.Control
        Me.btnHelp.Image = CType(resources.GetObject("btnHelp.Image"), System.Drawing.Image)
        Me.btnHelp.Location = New System.Drawing.Point(7, 472)
        Me.btnHelp.Name = "btnHelp"
        Me.btnHelp.Size = New System.Drawing.Size(28, 28)
        Me.btnHelp.TabIndex = 4
        Me.btnHelp.UseVisualStyleBackColor = False
        '
        'wpgNewLUDModel
        '
        Me.wpgNewLUDModel.BackButtonVisible = False
        Me.wpgNewLUDModel.Controls.Add(Me.pnlCreateFromOptions)
        Me.wpgNewLUDModel.Controls.Add(Me.pnlCreateMode)
        Me.wpgNewLUDModel.FinishButtonVisible = False
        Me.wpgNewLUDModel.HelpButtonVisible = False
        Me.wpgNewLUDModel.Location = New System.Drawing.Point(17, 76)
        Me.wpgNewLUDModel.Name = "wpgNewLUDModel"
        Me.wpgNewLUDModel.PageCaption = "Welcome to the Land-Use Model Properties Wizard"
        Me.wpgNewLUDModel.PageDescription = "How would you like to start your model"
        Me.wpgNewLUDModel.PageTitleBarText = "Welcome to the Land Use Model Properties Wizard"
        Me.wpgNewLUDModel.Size = New System.Drawing.Size(559, 374)
        Me.wpgNewLUDModel.TabIndex = 3
        '
        'pnlCreateFromOptions
        '
        Me.pnlCreateFromOptions.Controls.Add(Me.pnlFromFile)
        Me.pnlCreateFromOptions.Controls.Add(Me.pnlFromTemplate)
        Me.pnlCreateFromOptions.Controls.Add(Me.pnlFromExistingLUModel)
        Me.pnlCreateFromOptions.Controls.Add(Me.pnlFromExistingSketchStyle)
        Me.pnlCreateFromOptions.Controls.Add(Me.rdoFromFile)
        Me.pnlCreateFromOptions.Controls.Add(Me.rdoFromTemplate)
        Me.pnlCreateFromOptions.Controls.Add(Me.rdoFromExistingLUModel)
        Me.pnlCreateFromOptions.Controls.Add(Me.rdoFromExistingSketchStyle)
        Me.pnlCreateFromOptions.Enabled = False
        Me.pnlCreateFromOptions.Location = New System.Drawing.Point(108, 64)
        Me.pnlCreateFromOptions.Name = "pnlCreateFromOptions"
        Me.pnlCreateFromOptions.Size = New System.Drawing.Size(448, 310)
        Me.pnlCreateFromOptions.TabIndex = 0
        '
        'pnlFromFile
        '
        Me.pnlFromFile.Controls.Add(Me.lblFileModelName)
        Me.pnlFromFile.Controls.Add(Me.btnGetFileModel)
        Me.pnlFromFile.Enabled = False
        Me.pnlFromFile.Location = New System.Drawing.Point(27, 257)
        Me.pnlFromFile.Name = "pnlFromFile"
        Me.pnlFromFile.Size = New System.Drawing.Size(252, 50)
        Me.pnlFromFile.TabIndex = 7
        '
        'lblFileModelName
        '
        Me.lblFileModelName.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblFileModelName.Location = New System.Drawing.Point(3, 3)
        Me.lblFileModelName.Margin = New System.Windows.Forms.Padding(3, 0, 3, 3)
        Me.lblFileModelName.Name = "lblFileModelName"
        Me.lblFileModelName.Size = New System.Drawing.Size(217, 44)
        Me.lblFileModelName.TabIndex = 100
        '
        'btnGetFileModel
        '
        Me.btnGetFileModel.AutoSize = True
        Me.btnGetFileModel.BackColor = System.Drawing.SystemColors.Control
        Me.btnGetFileModel.Image = CType(resources.GetObject("btnGetFileModel.Image"), System.Drawing.Image)
        Me.btnGetFileModel.Location = New System.Drawing.Point(226, 3)
        Me.btnGetFileModel.Name = "btnGetFileModel"
        Me.btnGetFileModel.Size = New System.Drawing.Size(23, 22)
        Me.btnGetFileModel.TabIndex = 0
        Me.btnGetFileModel.UseVisualStyleBackColor = False
        '
        'pnlFromTemplate
        '
        Me.pnlFromTemplate.Controls.Add(Me.lblTemplate)
        Me.pnlFromTemplate.Controls.Add(Me.cboTemplate)
        Me.pnlFromTemplate.Enabled = False
        Me.pnlFromTemplate.Location = New System.Drawing.Point(27, 30)
        Me.pnlFromTemplate.Name = "pnlFromTemplate"
        Me.pnlFromTemplate.Size = New System.Drawing.Size(252, 28)
        Me.pnlFromTemplate.TabIndex = 1
        '
        'lblTemplate
        '
        Me.lblTemplate.Location = New System.Drawing.Point(3, 6)
        Me.lblTemplate.Name = "lblTemplate"
        Me.lblTemplate.Size = New System.Drawing.Size(100, 19)
        Me.lblTemplate.TabIndex = 100
        Me.lblTemplate.Text = "Land-Use Model"
        '
        'cboTemplate
        '
        Me.cboTemplate.FormattingEnabled = True
        Me.cboTemplate.Location = New System.Drawing.Point(109, 3)
        Me.cboTemplate.Name = "cboTemplate"
        Me.cboTemplate.Size = New System.Drawing.Size(140, 21)
        Me.cboTemplate.Sorted = True
        Me.cboTemplate.TabIndex = 0
        '
        'pnlFromExistingLUModel
        '
        Me.pnlFromExistingLUModel.Controls.Add(Me.lblExistingLUModel)
        Me.pnlFromExistingLUModel.Controls.Add(Me.lblExistingLUModelLayer)
        Me.pnlFromExistingLUModel.Controls.Add(Me.cboExistingLUModelLayer)
        Me.pnlFromExistingLUModel.Controls.Add(Me.cboExistingLUModel)
        Me.pnlFromExistingLUModel.Enabled = False
        Me.pnlFromExistingLUModel.Location = New System.Drawing.Point(27, 87)
        Me.pnlFromExistingLUModel.Name = "pnlFromExistingLUModel"
        Me.pnlFromExistingLUModel.Size = New System.Drawing.Size(252, 56)
        Me.pnlFromExistingLUModel.TabIndex = 3
        '
        'lblExistingLUModel
        '
        Me.lblExistingLUModel.Location = New System.Drawing.Point(3, 33)
        Me.lblExistingLUModel.Name = "lblExistingLUModel"
        Me.lblExistingLUModel.Size = New System.Drawing.Size(100, 18)
        Me.lblExistingLUModel.TabIndex = 100
        Me.lblExistingLUModel.Text = "Land-Use Model"
        '
        'lblExistingLUModelLayer
        '
        Me.lblExistingLUModelLayer.Location = New System.Drawing.Point(3, 6)
        Me.lblExistingLUModelLayer.Name = "lblExistingLUModelLayer"
        Me.lblExistingLUModelLayer.Size = New System.Drawing.Size(100, 18)
        Me.lblExistingLUModelLayer.TabIndex = 100
        Me.lblExistingLUModelLayer.Text = "Layer"
        '
        'cboExistingLUModelLayer
        '
        Me.cboExistingLUModelLayer.FormattingEnabled = True
        Me.cboExistingLUModelLayer.Location = New System.Drawing.Point(109, 3)
        Me.cboExistingLUModelLayer.Name = "cboExistingLUModelLayer"
        Me.cboExistingLUModelLayer.Size = New System.Drawing.Size(140, 21)
        Me.cboExistingLUModelLayer.Sorted = True
        Me.cboExistingLUModelLayer.TabIndex = 15
        '
        'cboExistingLUModel
        '
        Me.cboExistingLUModel.FormattingEnabled = True
        Me.cboExistingLUModel.Location = New System.Drawing.Point(109, 30)
        Me.cboExistingLUModel.Name = "cboExistingLUModel"
        Me.cboExistingLUModel.Size = New System.Drawing.Size(140, 21)
        Me.cboExistingLUModel.Sorted = True
        Me.cboExistingLUModel.TabIndex = 14
        '
        'pnlFromExistingSketchStyle
        '
        Me.pnlFromExistingSketchStyle.Controls.Add(Me.lblExistingSketchStyle)
        Me.pnlFromExistingSketchStyle.Controls.Add(Me.lblExistingSketchStyleLayer)
        Me.pnlFromExistingSketchStyle.Controls.Add(Me.cboExistingSketchStyleLayer)
        Me.pnlFromExistingSketchStyle.Controls.Add(Me.cboExistingSketchStyle)
        Me.pnlFromExistingSketchStyle.Enabled = False
        Me.pnlFromExistingSketchStyle.Location = New System.Drawing.Point(27, 172)
        Me.pnlFromExistingSketchStyle.Name = "pnlFromExistingSketchStyle"
        Me.pnlFromExistingSketchStyle.Size = New System.Drawing.Size(252, 56)
        Me.pnlFromExistingSketchStyle.TabIndex = 5
        '
        'lblExistingSketchStyle
        '
        Me.lblExistingSketchStyle.Location = New System.Drawing.Point(3, 33)
        Me.lblExistingSketchStyle.Name = "lblExistingSketchStyle"
        Me.lblExistingSketchStyle.Size = New System.Drawing.Size(100, 18)
        Me.lblExistingSketchStyle.TabIndex = 100
        Me.lblExistingSketchStyle.Text = "Sketch Style"
        '
        'lblExistingSketchStyleLayer
        '
        Me.lblExistingSketchStyleLayer.Location = New System.Drawing.Point(3, 6)
        Me.lblExistingSketchStyleLayer.Name = "lblExistingSketchStyleLayer"
        Me.lblExistingSketchStyleLayer.Size = New System.Drawing.Size(100, 18)
        Me.lblExistingSketchStyleLayer.TabIndex = 100
        Me.lblExistingSketchStyleLayer.Text = "Layer"
        '
        'cboExistingSketchStyleLayer
        '
        Me.cboExistingSketchStyleLayer.FormattingEnabled = True
        Me.cboExistingSketchStyleLayer.Location = New System.Drawing.Point(109, 3)
        Me.cboExistingSketchStyleLayer.Name = "cboExistingSketchStyleLayer"
        Me.cboExistingSketchStyleLayer.Size = New System.Drawing.Size(140, 21)
        Me.cboExistingSketchStyleLayer.Sorted = True
        Me.cboExistingSketchStyleLayer.TabIndex = 15
        '
        'cboExistingSketchStyle
        '
        Me.cboExistingSketchStyle.FormattingEnabled = True
        Me.cboExistingSketchStyle.Location = New System.Drawing.Point(109, 30)
        Me.cboExistingSketchStyle.Name = "cboExistingSketchStyle"
        Me.cboExistingSketchStyle.Size = New System.Drawing.Size(140, 21)
        Me.cboExistingSketchStyle.Sorted = True
        Me.cboExistingSketchStyle.TabIndex = 14
        '
        'rdoFromFile
        '
        Me.rdoFromFile.AutoSize = True
        Me.rdoFromFile.Location = New System.Drawing.Point(17, 234)
        Me.rdoFromFile.Name = "rdoFromFile"
        Me.rdoFromFile.Size = New System.Drawing.Size(120, 17)
        Me.rdoFromFile.TabIndex = 6
        Me.rdoFromFile.Text = "a file on your system"
        Me.rdoFromFile.UseVisualStyleBackColor = True
        '
        'rdoFromTemplate
        '
        Me.rdoFromTemplate.AutoSize = True
        Me.rdoFromTemplate.Checked = True
        Me.rdoFromTemplate.Location = New System.Drawing.Point(17, 7)
        Me.rdoFromTemplate.Name = "rdoFromTemplate"
        Me.rdoFromTemplate.Size = New System.Drawing.Size(161, 17)
        Me.rdoFromTemplate.TabIndex = 0
        Me.rdoFromTemplate.TabStop = True
        Me.rdoFromTemplate.Text = "a pre-defined land-use model"
        Me.rdoFromTemplate.UseVisualStyleBackColor = True
        '
        'rdoFromExistingLUModel
        '
        Me.rdoFromExistingLUModel.AutoSize = True
        Me.rdoFromExistingLUModel.Location = New System.Drawing.Point(17, 64)
        Me.rdoFromExistingLUModel.Name = "rdoFromExistingLUModel"
        Me.rdoFromExistingLUModel.Size = New System.Drawing.Size(219, 17)
        Me.rdoFromExistingLUModel.TabIndex = 2
        Me.rdoFromExistingLUModel.Text = "an existing land-use model in this analysis"
        Me.rdoFromExistingLUModel.UseVisualStyleBackColor = True
        '
        'rdoFromExistingSketchStyle
        '
        Me.rdoFromExistingSketchStyle.AutoSize = True
        Me.rdoFromExistingSketchStyle.Location = New System.Drawing.Point(17, 149)
        Me.rdoFromExistingSketchStyle.Name = "rdoFromExistingSketchStyle"
        Me.rdoFromExistingSketchStyle.Size = New System.Drawing.Size(204, 17)
        Me.rdoFromExistingSketchStyle.TabIndex = 4
        Me.rdoFromExistingSketchStyle.Text = "an existing sketch style in this analysis"
        Me.rdoFromExistingSketchStyle.UseVisualStyleBackColor = True
        '
        'pnlCreateMode
        '
        Me.pnlCreateMode.Controls.Add(Me.rdoCreateLUModelFrom)
        Me.pnlCreateMode.Controls.Add(Me.rdoCreateEmptyLUModel)
        Me.pnlCreateMode.Location = New System.Drawing.Point(108, 14)
        Me.pnlCreateMode.Name = "pnlCreateMode"
        Me.pnlCreateMode.Size = New System.Drawing.Size(448, 51)
        Me.pnlCreateMode.TabIndex = 0
        '
        'rdoCreateLUModelFrom
        '
        Me.rdoCreateLUModelFrom.AutoSize = True
        Me.rdoCreateLUModelFrom.BackColor = System.Drawing.Color.Transparent
        Me.rdoCreateLUModelFrom.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rdoCreateLUModelFrom.Location = New System.Drawing.Point(3, 27)
        Me.rdoCreateLUModelFrom.Name = "rdoCreateLUModelFrom"
        Me.rdoCreateLUModelFrom.Size = New System.Drawing.Size(229, 17)
        Me.rdoCreateLUModelFrom.TabIndex = 1
        Me.rdoCreateLUModelFrom.Text = "Create a new land use model from..."
        Me.rdoCreateLUModelFrom.UseVisualStyleBackColor = False
        '
        'rdoCreateEmptyLUModel
        '
        Me.rdoCreateEmptyLUModel.AutoSize = True
        Me.rdoCreateEmptyLUModel.BackColor = System.Drawing.Color.Transparent
        Me.rdoCreateEmptyLUModel.Checked = True
        Me.rdoCreateEmptyLUModel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.rdoCreateEmptyLUModel.Location = New System.Drawing.Point(3, 4)
        Me.rdoCreateEmptyLUModel.Name = "rdoCreateEmptyLUModel"
        Me.rdoCreateEmptyLUModel.Size = New System.Drawing.Size(253, 17)
        Me.rdoCreateEmptyLUModel.TabIndex = 0
        Me.rdoCreateEmptyLUModel.TabStop = True
        Me.rdoCreateEmptyLUModel.Text = "Create a completely new land-use model"
        Me.rdoCreateEmptyLUModel.UseVisualStyleBackColor = False
        '
        'wpgSelectModel
        '
        Me.wpgSelectModel.BackButtonEnabled = CType(1, ActiproSoftware.Wizard.WizardButtonEnabledDefault)
        Me.wpgSelectModel.BackButtonVisible = False
        Me.wpgSelectModel.Controls.Add(Me.lstvwLUModels)
        Me.wpgSelectModel.FinishButtonEnabled = CType(1, ActiproSoftware.Wizard.WizardButtonEnabledDefault)
        Me.wpgSelectModel.FinishButtonVisible = False
        Me.wpgSelectModel.HelpButtonEnabled = CType(1, ActiproSoftware.Wizard.WizardButtonEnabledDefault)
        Me.wpgSelectModel.HelpButtonVisible = False
        Me.wpgSelectModel.Location = New System.Drawing.Point(17, 76)
        Me.wpgSelectModel.Name = "wpgSelectModel"
        Me.wpgSelectModel.NextButtonEnabled = CType(1, ActiproSoftware.Wizard.WizardButtonEnabledDefault)
        Me.wpgSelectModel.PageCaption = "Select a Land-Use Model"
        Me.wpgSelectModel.PageDescription = "Select the file land-use model you will use to start this model."
        Me.wpgSelectModel.PageTitleBarText = My.Resources.strings.title_tpgPerHousehold_Description
        Me.wpgSelectModel.Size = New System.Drawing.Size(559, 374)
        Me.wpgSelectModel.TabIndex = 3
        '
        'lstvwLUModels
        '
        Me.lstvwLUModels.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstvwLUModels.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colLUModel})
        Me.lstvwLUModels.FullRowSelect = True
        Me.lstvwLUModels.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lstvwLUModels.HideSelection = False
        Me.lstvwLUModels.Location = New System.Drawing.Point(137, 68)
        Me.lstvwLUModels.MultiSelect = False
        Me.lstvwLUModels.Name = "lstvwLUModels"
        Me.lstvwLUModels.Size = New System.Drawing.Size(284, 200)
        Me.lstvwLUModels.TabIndex = 0
        Me.lstvwLUModels.UseCompatibleStateImageBehavior = False
        Me.lstvwLUModels.View = System.Windows.Forms.View.Details
        '
        'colLUModel
        '
        Me.colLUModel.Text = "Land-Use Model"
        Me.colLUModel.Width = 257
        '
        'wpgLUDModelProps
        '
        Me.wpgLUDModelProps.BackButtonEnabled = CType(1, ActiproSoftware.Wizard.WizardButtonEnabledDefault)
        Me.wpgLUDModelProps.BackButtonVisible = False
        Me.wpgLUDModelProps.Controls.Add(Me.tabctrlSettings)
        Me.wpgLUDModelProps.FinishButtonEnabled = CType(0, ActiproSoftware.Wizard.WizardButtonEnabledDefault)
        Me.wpgLUDModelProps.HelpButtonEnabled = CType(1, ActiproSoftware.Wizard.WizardButtonEnabledDefault)
        Me.wpgLUDModelProps.HelpButtonVisible = False
        Me.wpgLUDModelProps.Location = New System.Drawing.Point(17, 76)
        Me.wpgLUDModelProps.Name = "wpgLUDModelProps"
        Me.wpgLUDModelProps.NextButtonEnabled = CType(1, ActiproSoftware.Wizard.WizardButtonEnabledDefault)
        Me.wpgLUDModelProps.NextButtonVisible = False
        Me.wpgLUDModelProps.PageCaption = "Properties of Land Use Model [enter model] in Layer [enter layer]"
        Me.wpgLUDModelProps.PageDescription = "To enter usage values, type in numbers or select from the available dropdown lis" & _
    "ts."
        Me.wpgLUDModelProps.PageTitleBarText = "Properties of Land Use Model [enter model] in layer [enter layer]"
        Me.wpgLUDModelProps.Size = New System.Drawing.Size(559, 374)
        Me.wpgLUDModelProps.TabIndex = 3
        '
        'tabctrlSettings
        '
        Me.tabctrlSettings.Controls.Add(Me.tpgBaseProps)
        Me.tabctrlSettings.Controls.Add(Me.tpgPerFeature)
        Me.tabctrlSettings.Controls.Add(Me.tpgUsage)
        Me.tabctrlSettings.Controls.Add(Me.tpgPerHousehold)
        Me.tabctrlSettings.Controls.Add(Me.tpgPerArea)
        Me.tabctrlSettings.Controls.Add(Me.tpgPerEmployee)
        Me.tabctrlSettings.Dock = System.Windows.Forms.DockStyle.Fill
        Me.tabctrlSettings.Location = New System.Drawing.Point(0, 0)
        Me.tabctrlSettings.Name = "tabctrlSettings"
        Me.tabctrlSettings.SelectedIndex = 0
        Me.tabctrlSettings.Size = New System.Drawing.Size(559, 374)
        Me.tabctrlSettings.TabIndex = 0
        '
        'tpgBaseProps
        '
        Me.tpgBaseProps.Controls.Add(Me.lblLUModelSourceValue)
        Me.tpgBaseProps.Controls.Add(Me.lblLUModelSource)
        Me.tpgBaseProps.Controls.Add(Me.lblLUModelDescription)
        Me.tpgBaseProps.Controls.Add(Me.txtbxLUModelDescription)
        Me.tpgBaseProps.Controls.Add(Me.lblLUModelName)
        Me.tpgBaseProps.Controls.Add(Me.txtbxLUModelName)
        Me.tpgBaseProps.Location = New System.Drawing.Point(4, 22)
        Me.tpgBaseProps.Name = "tpgBaseProps"
        Me.tpgBaseProps.Size = New System.Drawing.Size(551, 348)
        Me.tpgBaseProps.TabIndex = 5
        Me.tpgBaseProps.Text = "Properties"
        Me.tpgBaseProps.UseVisualStyleBackColor = True
        '
        'lblLUModelSourceValue
        '
        Me.lblLUModelSourceValue.Location = New System.Drawing.Point(144, 240)
        Me.lblLUModelSourceValue.Name = "lblLUModelSourceValue"
        Me.lblLUModelSourceValue.Size = New System.Drawing.Size(348, 23)
        Me.lblLUModelSourceValue.TabIndex = 10
        '
        'lblLUModelSource
        '
        Me.lblLUModelSource.Location = New System.Drawing.Point(55, 240)
        Me.lblLUModelSource.Name = "lblLUModelSource"
        Me.lblLUModelSource.Size = New System.Drawing.Size(83, 27)
        Me.lblLUModelSource.TabIndex = 100
        Me.lblLUModelSource.Text = "Template"
        '
        'lblLUModelDescription
        '
        Me.lblLUModelDescription.Location = New System.Drawing.Point(55, 80)
        Me.lblLUModelDescription.Name = "lblLUModelDescription"
        Me.lblLUModelDescription.Size = New System.Drawing.Size(83, 28)
        Me.lblLUModelDescription.TabIndex = 100
        Me.lblLUModelDescription.Text = "Description"
        '
        'txtbxLUModelDescription
        '
        Me.txtbxLUModelDescription.Location = New System.Drawing.Point(144, 77)
        Me.txtbxLUModelDescription.Multiline = True
        Me.txtbxLUModelDescription.Name = "txtbxLUModelDescription"
        Me.txtbxLUModelDescription.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtbxLUModelDescription.Size = New System.Drawing.Size(348, 128)
        Me.txtbxLUModelDescription.TabIndex = 1
        '
        'lblLUModelName
        '
        Me.lblLUModelName.Location = New System.Drawing.Point(55, 31)
        Me.lblLUModelName.Name = "lblLUModelName"
        Me.lblLUModelName.Size = New System.Drawing.Size(83, 27)
        Me.lblLUModelName.TabIndex = 100
        Me.lblLUModelName.Text = "Name"
        '
        'txtbxLUModelName
        '
        Me.txtbxLUModelName.Location = New System.Drawing.Point(144, 28)
        Me.txtbxLUModelName.MaxLength = 32
        Me.txtbxLUModelName.Name = "txtbxLUModelName"
        Me.txtbxLUModelName.Size = New System.Drawing.Size(348, 20)
        Me.txtbxLUModelName.TabIndex = 0
        '
        'tpgPerFeature
        '
        Me.tpgPerFeature.Controls.Add(Me.lnkNewAttributePerFeature)
        Me.tpgPerFeature.Controls.Add(Me.dgPerFeatureValues)
        Me.tpgPerFeature.Controls.Add(Me.tsModelPerFeature)
        Me.tpgPerFeature.Location = New System.Drawing.Point(4, 22)
        Me.tpgPerFeature.Name = "tpgPerFeature"
        Me.tpgPerFeature.Padding = New System.Windows.Forms.Padding(3)
        Me.tpgPerFeature.Size = New System.Drawing.Size(551, 348)
        Me.tpgPerFeature.TabIndex = 0
        Me.tpgPerFeature.Text = "Per Feature"
        Me.tpgPerFeature.UseVisualStyleBackColor = True
        '
        'lnkNewAttributePerFeature
        '
        Me.lnkNewAttributePerFeature.AutoSize = True
        Me.lnkNewAttributePerFeature.Location = New System.Drawing.Point(400, 7)
        Me.lnkNewAttributePerFeature.Name = "lnkNewAttributePerFeature"
        Me.lnkNewAttributePerFeature.Size = New System.Drawing.Size(145, 13)
        Me.lnkNewAttributePerFeature.TabIndex = 2
        Me.lnkNewAttributePerFeature.TabStop = True
        Me.lnkNewAttributePerFeature.Text = "About creating new attributes"
        '
        'dgPerFeatureValues
        '
        Me.dgPerFeatureValues.AllowSorting = False
        Me.dgPerFeatureValues.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgPerFeatureValues.CaptionVisible = False
        Me.dgPerFeatureValues.DataMember = My.Resources.strings.title_tpgPerHousehold_Description
        Me.dgPerFeatureValues.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgPerFeatureValues.Location = New System.Drawing.Point(0, 26)
        Me.dgPerFeatureValues.Margin = New System.Windows.Forms.Padding(0)
        Me.dgPerFeatureValues.Name = "dgPerFeatureValues"
        Me.dgPerFeatureValues.RowHeadersVisible = False
        Me.dgPerFeatureValues.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.dgPerFeatureValues.Size = New System.Drawing.Size(551, 322)
        Me.dgPerFeatureValues.TabIndex = 1
        '
        'tsModelPerFeature
        '
        Me.tsModelPerFeature.BackColor = System.Drawing.Color.Transparent
        Me.tsModelPerFeature.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tsModelPerFeature.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbtnNewAttribute, Me.tsbtnDeletePerF, Me.ToolStripSeparator2, Me.tsbtnFeature2HH, Me.tsbtnFeature2CA, Me.tsbtnFeature2EE})
        Me.tsModelPerFeature.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.Flow
        Me.tsModelPerFeature.Location = New System.Drawing.Point(3, 3)
        Me.tsModelPerFeature.Name = "tsModelPerFeature"
        Me.tsModelPerFeature.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.tsModelPerFeature.Size = New System.Drawing.Size(545, 23)
        Me.tsModelPerFeature.TabIndex = 0
        '
        'tsbtnNewAttribute
        '
        Me.tsbtnNewAttribute.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbtnNewAttribute.Image = CType(resources.GetObject("tsbtnNewAttribute.Image"), System.Drawing.Image)
        Me.tsbtnNewAttribute.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbtnNewAttribute.Name = "tsbtnNewAttribute"
        Me.tsbtnNewAttribute.Size = New System.Drawing.Size(23, 20)
        Me.tsbtnNewAttribute.Text = "Create New Attribute"
        '
        'tsbtnDeletePerF
        '
        Me.tsbtnDeletePerF.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbtnDeletePerF.Image = CType(resources.GetObject("tsbtnDeletePerF.Image"), System.Drawing.Image)
        Me.tsbtnDeletePerF.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbtnDeletePerF.Name = "tsbtnDeletePerF"
        Me.tsbtnDeletePerF.Size = New System.Drawing.Size(23, 20)
        Me.tsbtnDeletePerF.Text = "Delete Attribute(s)"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        Me.ToolStripSeparator2.Size = New System.Drawing.Size(6, 23)
        '
        'tsbtnFeature2HH
        '
        Me.tsbtnFeature2HH.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbtnFeature2HH.Image = CType(resources.GetObject("tsbtnFeature2HH.Image"), System.Drawing.Image)
        Me.tsbtnFeature2HH.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbtnFeature2HH.Name = "tsbtnFeature2HH"
        Me.tsbtnFeature2HH.Size = New System.Drawing.Size(23, 20)
        '
        'tsbtnFeature2CA
        '
        Me.tsbtnFeature2CA.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbtnFeature2CA.Image = CType(resources.GetObject("tsbtnFeature2CA.Image"), System.Drawing.Image)
        Me.tsbtnFeature2CA.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbtnFeature2CA.Name = "tsbtnFeature2CA"
        Me.tsbtnFeature2CA.Size = New System.Drawing.Size(23, 20)
        '
        'tsbtnFeature2EE
        '
        Me.tsbtnFeature2EE.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbtnFeature2EE.Image = CType(resources.GetObject("tsbtnFeature2EE.Image"), System.Drawing.Image)
        Me.tsbtnFeature2EE.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbtnFeature2EE.Name = "tsbtnFeature2EE"
        Me.tsbtnFeature2EE.Size = New System.Drawing.Size(23, 20)
        '
        'tpgUsage
        '
        Me.tpgUsage.BackColor = System.Drawing.Color.Transparent
        Me.tpgUsage.Controls.Add(Me.pnlSpecifyDensity)
        Me.tpgUsage.Controls.Add(Me.pnlSpecifyCount)
        Me.tpgUsage.Controls.Add(Me.lblAllModelsInLayer)
        Me.tpgUsage.Controls.Add(Me.alertLegend)
        Me.tpgUsage.Controls.Add(Me.rdoSpecifyCount)
        Me.tpgUsage.Controls.Add(Me.rdoSpecifyDensity)
        Me.tpgUsage.Controls.Add(Me.lblSpecifyUsage)
        Me.tpgUsage.Cursor = System.Windows.Forms.Cursors.Default
        Me.tpgUsage.Location = New System.Drawing.Point(4, 22)
        Me.tpgUsage.Name = "tpgUsage"
        Me.tpgUsage.Padding = New System.Windows.Forms.Padding(3)
        Me.tpgUsage.Size = New System.Drawing.Size(551, 348)
        Me.tpgUsage.TabIndex = 4
        Me.tpgUsage.Text = "Building Info"
        Me.tpgUsage.UseVisualStyleBackColor = True
        '
        'pnlSpecifyDensity
        '
        Me.pnlSpecifyDensity.Controls.Add(Me.alertDUPerArea)
        Me.pnlSpecifyDensity.Controls.Add(Me.alertFAR)
        Me.pnlSpecifyDensity.Controls.Add(Me.alertSpacePerEE)
        Me.pnlSpecifyDensity.Controls.Add(Me.lblSpacePerEmployee_Units)
        Me.pnlSpecifyDensity.Controls.Add(Me.cboSpacePerEE_Units)
        Me.pnlSpecifyDensity.Controls.Add(Me.cboSpacePerEE)
        Me.pnlSpecifyDensity.Controls.Add(Me.lblSpacePerEmployee)
        Me.pnlSpecifyDensity.Controls.Add(Me.cboDUPerArea)
        Me.pnlSpecifyDensity.Controls.Add(Me.lblFAR)
        Me.pnlSpecifyDensity.Controls.Add(Me.cboFAR)
        Me.pnlSpecifyDensity.Controls.Add(Me.lblDUPerArea_Units)
        Me.pnlSpecifyDensity.Controls.Add(Me.cboDUPerArea_Units)
        Me.pnlSpecifyDensity.Controls.Add(Me.lblDUPerArea_Per)
        Me.pnlSpecifyDensity.Controls.Add(Me.lblDUPerArea_Number)
        Me.pnlSpecifyDensity.Controls.Add(Me.lblDUPerArea)
        Me.pnlSpecifyDensity.Location = New System.Drawing.Point(60, 63)
        Me.pnlSpecifyDensity.Name = "pnlSpecifyDensity"
        Me.pnlSpecifyDensity.Size = New System.Drawing.Size(527, 191)
        Me.pnlSpecifyDensity.TabIndex = 2
        '
        'alertDUPerArea
        '
        Me.alertDUPerArea.Image = CType(resources.GetObject("alertDUPerArea.Image"), System.Drawing.Image)
        Me.alertDUPerArea.Location = New System.Drawing.Point(7, 29)
        Me.alertDUPerArea.Name = "alertDUPerArea"
        Me.alertDUPerArea.Size = New System.Drawing.Size(16, 16)
        Me.alertDUPerArea.TabIndex = 102
        Me.alertDUPerArea.TabStop = False
        Me.alertDUPerArea.Visible = False
        '
        'alertFAR
        '
        Me.alertFAR.Image = CType(resources.GetObject("alertFAR.Image"), System.Drawing.Image)
        Me.alertFAR.Location = New System.Drawing.Point(7, 93)
        Me.alertFAR.Name = "alertFAR"
        Me.alertFAR.Size = New System.Drawing.Size(16, 16)
        Me.alertFAR.TabIndex = 102
        Me.alertFAR.TabStop = False
        Me.alertFAR.Visible = False
        '
        'alertSpacePerEE
        '
        Me.alertSpacePerEE.Image = CType(resources.GetObject("alertSpacePerEE.Image"), System.Drawing.Image)
        Me.alertSpacePerEE.Location = New System.Drawing.Point(7, 152)
        Me.alertSpacePerEE.Name = "alertSpacePerEE"
        Me.alertSpacePerEE.Size = New System.Drawing.Size(16, 16)
        Me.alertSpacePerEE.TabIndex = 102
        Me.alertSpacePerEE.TabStop = False
        Me.alertSpacePerEE.Visible = False
        '
        'lblSpacePerEmployee_Units
        '
        Me.lblSpacePerEmployee_Units.AutoSize = True
        Me.lblSpacePerEmployee_Units.Location = New System.Drawing.Point(446, 149)
        Me.lblSpacePerEmployee_Units.Margin = New System.Windows.Forms.Padding(3, 0, 3, 1)
        Me.lblSpacePerEmployee_Units.Name = "lblSpacePerEmployee_Units"
        Me.lblSpacePerEmployee_Units.Size = New System.Drawing.Size(53, 13)
        Me.lblSpacePerEmployee_Units.TabIndex = 100
        Me.lblSpacePerEmployee_Units.Text = "area units"
        Me.lblSpacePerEmployee_Units.UseMnemonic = False
        '
        'cboSpacePerEE_Units
        '
        Me.cboSpacePerEE_Units.Location = New System.Drawing.Point(333, 146)
        Me.cboSpacePerEE_Units.Name = "cboSpacePerEE_Units"
        Me.cboSpacePerEE_Units.Size = New System.Drawing.Size(109, 21)
        Me.cboSpacePerEE_Units.Sorted = True
        Me.cboSpacePerEE_Units.TabIndex = 4
        '
        'cboSpacePerEE
        '
        Me.cboSpacePerEE.Location = New System.Drawing.Point(168, 146)
        Me.cboSpacePerEE.Name = "cboSpacePerEE"
        Me.cboSpacePerEE.Size = New System.Drawing.Size(148, 21)
        Me.cboSpacePerEE.Sorted = True
        Me.cboSpacePerEE.TabIndex = 3
        '
        'lblSpacePerEmployee
        '
        Me.lblSpacePerEmployee.Location = New System.Drawing.Point(29, 149)
        Me.lblSpacePerEmployee.Name = "lblSpacePerEmployee"
        Me.lblSpacePerEmployee.Size = New System.Drawing.Size(130, 29)
        Me.lblSpacePerEmployee.TabIndex = 100
        Me.lblSpacePerEmployee.Text = "Commercial Space per Employee"
        '
        'cboDUPerArea
        '
        Me.cboDUPerArea.Location = New System.Drawing.Point(168, 26)
        Me.cboDUPerArea.Name = "cboDUPerArea"
        Me.cboDUPerArea.Size = New System.Drawing.Size(148, 21)
        Me.cboDUPerArea.Sorted = True
        Me.cboDUPerArea.TabIndex = 0
        '
        'lblFAR
        '
        Me.lblFAR.Location = New System.Drawing.Point(29, 93)
        Me.lblFAR.Name = "lblFAR"
        Me.lblFAR.Size = New System.Drawing.Size(130, 39)
        Me.lblFAR.TabIndex = 100
        Me.lblFAR.Text = "Commercial Floor Area ratio"
        '
        'cboFAR
        '
        Me.cboFAR.Location = New System.Drawing.Point(170, 88)
        Me.cboFAR.Name = "cboFAR"
        Me.cboFAR.Size = New System.Drawing.Size(148, 21)
        Me.cboFAR.Sorted = True
        Me.cboFAR.TabIndex = 2
        '
        'lblDUPerArea_Units
        '
        Me.lblDUPerArea_Units.AutoSize = True
        Me.lblDUPerArea_Units.Location = New System.Drawing.Point(376, 9)
        Me.lblDUPerArea_Units.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.lblDUPerArea_Units.Name = "lblDUPerArea_Units"
        Me.lblDUPerArea_Units.Size = New System.Drawing.Size(48, 13)
        Me.lblDUPerArea_Units.TabIndex = 100
        Me.lblDUPerArea_Units.Text = "unit area"
        Me.lblDUPerArea_Units.UseMnemonic = False
        '
        'cboDUPerArea_Units
        '
        Me.cboDUPerArea_Units.Location = New System.Drawing.Point(349, 26)
        Me.cboDUPerArea_Units.Name = "cboDUPerArea_Units"
        Me.cboDUPerArea_Units.Size = New System.Drawing.Size(109, 21)
        Me.cboDUPerArea_Units.Sorted = True
        Me.cboDUPerArea_Units.TabIndex = 1
        '
        'lblDUPerArea_Per
        '
        Me.lblDUPerArea_Per.AutoSize = True
        Me.lblDUPerArea_Per.Location = New System.Drawing.Point(321, 29)
        Me.lblDUPerArea_Per.Name = "lblDUPerArea_Per"
        Me.lblDUPerArea_Per.Size = New System.Drawing.Size(22, 13)
        Me.lblDUPerArea_Per.TabIndex = 100
        Me.lblDUPerArea_Per.Text = "per"
        Me.lblDUPerArea_Per.UseMnemonic = False
        '
        'lblDUPerArea_Number
        '
        Me.lblDUPerArea_Number.AutoSize = True
        Me.lblDUPerArea_Number.Location = New System.Drawing.Point(219, 9)
        Me.lblDUPerArea_Number.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.lblDUPerArea_Number.Name = "lblDUPerArea_Number"
        Me.lblDUPerArea_Number.Size = New System.Drawing.Size(42, 13)
        Me.lblDUPerArea_Number.TabIndex = 100
        Me.lblDUPerArea_Number.Text = "number"
        '
        'lblDUPerArea
        '
        Me.lblDUPerArea.Location = New System.Drawing.Point(29, 29)
        Me.lblDUPerArea.Name = "lblDUPerArea"
        Me.lblDUPerArea.Size = New System.Drawing.Size(146, 18)
        Me.lblDUPerArea.TabIndex = 100
        Me.lblDUPerArea.Text = _sFN_DU1
        '
        'pnlSpecifyCount
        '
        Me.pnlSpecifyCount.Controls.Add(Me.alertDUPerFeature)
        Me.pnlSpecifyCount.Controls.Add(Me.alertCommArea)
        Me.pnlSpecifyCount.Controls.Add(Me.alertEEPerFeature)
        Me.pnlSpecifyCount.Controls.Add(Me.cboEEPerFeature)
        Me.pnlSpecifyCount.Controls.Add(Me.lblEEPerFeature)
        Me.pnlSpecifyCount.Controls.Add(Me.lblCommArea_Units)
        Me.pnlSpecifyCount.Controls.Add(Me.cboCommArea_Units)
        Me.pnlSpecifyCount.Controls.Add(Me.cboCommArea)
        Me.pnlSpecifyCount.Controls.Add(Me.lblCommArea)
        Me.pnlSpecifyCount.Controls.Add(Me.lblDUPerFeature)
        Me.pnlSpecifyCount.Controls.Add(Me.cboDUPerFeature)
        Me.pnlSpecifyCount.Location = New System.Drawing.Point(18, 88)
        Me.pnlSpecifyCount.Name = "pnlSpecifyCount"
        Me.pnlSpecifyCount.Size = New System.Drawing.Size(527, 191)
        Me.pnlSpecifyCount.TabIndex = 2
        '
        'alertDUPerFeature
        '
        Me.alertDUPerFeature.Image = CType(resources.GetObject("alertDUPerFeature.Image"), System.Drawing.Image)
        Me.alertDUPerFeature.Location = New System.Drawing.Point(8, 27)
        Me.alertDUPerFeature.Name = "alertDUPerFeature"
        Me.alertDUPerFeature.Size = New System.Drawing.Size(16, 16)
        Me.alertDUPerFeature.TabIndex = 105
        Me.alertDUPerFeature.TabStop = False
        Me.alertDUPerFeature.Visible = False
        '
        'alertCommArea
        '
        Me.alertCommArea.Image = CType(resources.GetObject("alertCommArea.Image"), System.Drawing.Image)
        Me.alertCommArea.Location = New System.Drawing.Point(8, 91)
        Me.alertCommArea.Name = "alertCommArea"
        Me.alertCommArea.Size = New System.Drawing.Size(16, 16)
        Me.alertCommArea.TabIndex = 104
        Me.alertCommArea.TabStop = False
        Me.alertCommArea.Visible = False
        '
        'alertEEPerFeature
        '
        Me.alertEEPerFeature.Image = CType(resources.GetObject("alertEEPerFeature.Image"), System.Drawing.Image)
        Me.alertEEPerFeature.Location = New System.Drawing.Point(8, 150)
        Me.alertEEPerFeature.Name = "alertEEPerFeature"
        Me.alertEEPerFeature.Size = New System.Drawing.Size(16, 16)
        Me.alertEEPerFeature.TabIndex = 103
        Me.alertEEPerFeature.TabStop = False
        Me.alertEEPerFeature.Visible = False
        '
        'cboEEPerFeature
        '
        Me.cboEEPerFeature.Location = New System.Drawing.Point(183, 146)
        Me.cboEEPerFeature.Name = "cboEEPerFeature"
        Me.cboEEPerFeature.Size = New System.Drawing.Size(148, 21)
        Me.cboEEPerFeature.Sorted = True
        Me.cboEEPerFeature.TabIndex = 3
        '
        'lblEEPerFeature
        '
        Me.lblEEPerFeature.Location = New System.Drawing.Point(30, 149)
        Me.lblEEPerFeature.Margin = New System.Windows.Forms.Padding(3, 3, 3, 0)
        Me.lblEEPerFeature.Name = "lblEEPerFeature"
        Me.lblEEPerFeature.Size = New System.Drawing.Size(150, 18)
        Me.lblEEPerFeature.TabIndex = 100
        Me.lblEEPerFeature.Text = "Employees per feature"
        '
        'lblCommArea_Units
        '
        Me.lblCommArea_Units.AutoSize = True
        Me.lblCommArea_Units.Location = New System.Drawing.Point(458, 91)
        Me.lblCommArea_Units.Margin = New System.Windows.Forms.Padding(3, 3, 3, 1)
        Me.lblCommArea_Units.Name = "lblCommArea_Units"
        Me.lblCommArea_Units.Size = New System.Drawing.Size(53, 13)
        Me.lblCommArea_Units.TabIndex = 100
        Me.lblCommArea_Units.Text = "area units"
        Me.lblCommArea_Units.UseMnemonic = False
        '
        'cboCommArea_Units
        '
        Me.cboCommArea_Units.Location = New System.Drawing.Point(343, 88)
        Me.cboCommArea_Units.Name = "cboCommArea_Units"
        Me.cboCommArea_Units.Size = New System.Drawing.Size(109, 21)
        Me.cboCommArea_Units.Sorted = True
        Me.cboCommArea_Units.TabIndex = 2
        '
        'cboCommArea
        '
        Me.cboCommArea.Location = New System.Drawing.Point(183, 88)
        Me.cboCommArea.Name = "cboCommArea"
        Me.cboCommArea.Size = New System.Drawing.Size(148, 21)
        Me.cboCommArea.Sorted = True
        Me.cboCommArea.TabIndex = 1
        '
        'lblCommArea
        '
        Me.lblCommArea.Location = New System.Drawing.Point(30, 91)
        Me.lblCommArea.Margin = New System.Windows.Forms.Padding(3, 0, 3, 3)
        Me.lblCommArea.Name = "lblCommArea"
        Me.lblCommArea.Size = New System.Drawing.Size(146, 27)
        Me.lblCommArea.TabIndex = 100
        Me.lblCommArea.Text = "Commercial Floor Area per feature"
        '
        'lblDUPerFeature
        '
        Me.lblDUPerFeature.Location = New System.Drawing.Point(30, 29)
        Me.lblDUPerFeature.Name = "lblDUPerFeature"
        Me.lblDUPerFeature.Size = New System.Drawing.Size(146, 29)
        Me.lblDUPerFeature.TabIndex = 100
        Me.lblDUPerFeature.Text = "Dwelling Units per feature"
        '
        'cboDUPerFeature
        '
        Me.cboDUPerFeature.Location = New System.Drawing.Point(183, 29)
        Me.cboDUPerFeature.Name = "cboDUPerFeature"
        Me.cboDUPerFeature.Size = New System.Drawing.Size(148, 21)
        Me.cboDUPerFeature.Sorted = True
        Me.cboDUPerFeature.TabIndex = 0
        '
        'lblAllModelsInLayer
        '
        Me.lblAllModelsInLayer.AutoSize = True
        Me.lblAllModelsInLayer.Location = New System.Drawing.Point(39, 301)
        Me.lblAllModelsInLayer.Name = "lblAllModelsInLayer"
        Me.lblAllModelsInLayer.Size = New System.Drawing.Size(193, 13)
        Me.lblAllModelsInLayer.TabIndex = 102
        Me.lblAllModelsInLayer.Text = "Value applies to all models on this layer."
        Me.lblAllModelsInLayer.Visible = False
        '
        'alertLegend
        '
        Me.alertLegend.Image = CType(resources.GetObject("alertLegend.Image"), System.Drawing.Image)
        Me.alertLegend.Location = New System.Drawing.Point(18, 299)
        Me.alertLegend.Name = "alertLegend"
        Me.alertLegend.Size = New System.Drawing.Size(16, 16)
        Me.alertLegend.TabIndex = 101
        Me.alertLegend.TabStop = False
        Me.alertLegend.Visible = False
        '
        'rdoSpecifyCount
        '
        Me.rdoSpecifyCount.Location = New System.Drawing.Point(272, 36)
        Me.rdoSpecifyCount.Name = "rdoSpecifyCount"
        Me.rdoSpecifyCount.Size = New System.Drawing.Size(64, 17)
        Me.rdoSpecifyCount.TabIndex = 1
        Me.rdoSpecifyCount.Text = "Count"
        Me.rdoSpecifyCount.UseVisualStyleBackColor = True
        '
        'rdoSpecifyDensity
        '
        Me.rdoSpecifyDensity.Checked = True
        Me.rdoSpecifyDensity.Location = New System.Drawing.Point(195, 36)
        Me.rdoSpecifyDensity.Name = "rdoSpecifyDensity"
        Me.rdoSpecifyDensity.Size = New System.Drawing.Size(71, 17)
        Me.rdoSpecifyDensity.TabIndex = 0
        Me.rdoSpecifyDensity.TabStop = True
        Me.rdoSpecifyDensity.Text = "Density"
        Me.rdoSpecifyDensity.UseVisualStyleBackColor = True
        '
        'lblSpecifyUsage
        '
        Me.lblSpecifyUsage.AutoSize = True
        Me.lblSpecifyUsage.Location = New System.Drawing.Point(15, 38)
        Me.lblSpecifyUsage.Name = "lblSpecifyUsage"
        Me.lblSpecifyUsage.Size = New System.Drawing.Size(146, 13)
        Me.lblSpecifyUsage.TabIndex = 100
        Me.lblSpecifyUsage.Text = "Specify building quantities by:"
        '
        'tpgPerHousehold
        '
        Me.tpgPerHousehold.Controls.Add(Me.lnkNewAttributePerDU)
        Me.tpgPerHousehold.Controls.Add(Me.tsModelPerHH)
        Me.tpgPerHousehold.Controls.Add(Me.dgPerHHValues)
        Me.tpgPerHousehold.Location = New System.Drawing.Point(4, 22)
        Me.tpgPerHousehold.Name = "tpgPerHousehold"
        Me.tpgPerHousehold.Padding = New System.Windows.Forms.Padding(3)
        Me.tpgPerHousehold.Size = New System.Drawing.Size(551, 348)
        Me.tpgPerHousehold.TabIndex = 1
        Me.tpgPerHousehold.Text = "Per Dwelling Unit"
        Me.tpgPerHousehold.UseVisualStyleBackColor = True
        '
        'lnkNewAttributePerDU
        '
        Me.lnkNewAttributePerDU.AutoSize = True
        Me.lnkNewAttributePerDU.Location = New System.Drawing.Point(400, 7)
        Me.lnkNewAttributePerDU.Name = "lnkNewAttributePerDU"
        Me.lnkNewAttributePerDU.Size = New System.Drawing.Size(145, 13)
        Me.lnkNewAttributePerDU.TabIndex = 3
        Me.lnkNewAttributePerDU.TabStop = True
        Me.lnkNewAttributePerDU.Text = "About creating new attributes"
        '
        'tsModelPerHH
        '
        Me.tsModelPerHH.BackColor = System.Drawing.Color.Transparent
        Me.tsModelPerHH.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tsModelPerHH.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbtnNewPerHHAttribute, Me.tsbtnDeletePerHH, Me.ToolStripSeparator1, Me.tsbtnHH2Feature, Me.tsbtnHH2CA, Me.tsbtnHH2EE})
        Me.tsModelPerHH.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.Flow
        Me.tsModelPerHH.Location = New System.Drawing.Point(3, 3)
        Me.tsModelPerHH.Name = "tsModelPerHH"
        Me.tsModelPerHH.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.tsModelPerHH.Size = New System.Drawing.Size(545, 23)
        Me.tsModelPerHH.TabIndex = 0
        '
        'tsbtnNewPerHHAttribute
        '
        Me.tsbtnNewPerHHAttribute.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbtnNewPerHHAttribute.Image = CType(resources.GetObject("tsbtnNewPerHHAttribute.Image"), System.Drawing.Image)
        Me.tsbtnNewPerHHAttribute.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbtnNewPerHHAttribute.Name = "tsbtnNewPerHHAttribute"
        Me.tsbtnNewPerHHAttribute.Size = New System.Drawing.Size(23, 20)
        Me.tsbtnNewPerHHAttribute.Text = "Create New Attribute"
        '
        'tsbtnDeletePerHH
        '
        Me.tsbtnDeletePerHH.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbtnDeletePerHH.Image = CType(resources.GetObject("tsbtnDeletePerHH.Image"), System.Drawing.Image)
        Me.tsbtnDeletePerHH.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbtnDeletePerHH.Name = "tsbtnDeletePerHH"
        Me.tsbtnDeletePerHH.Size = New System.Drawing.Size(23, 20)
        Me.tsbtnDeletePerHH.Text = "Delete Attribute(s)"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(6, 23)
        '
        'tsbtnHH2Feature
        '
        Me.tsbtnHH2Feature.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbtnHH2Feature.Image = CType(resources.GetObject("tsbtnHH2Feature.Image"), System.Drawing.Image)
        Me.tsbtnHH2Feature.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbtnHH2Feature.Name = "tsbtnHH2Feature"
        Me.tsbtnHH2Feature.Size = New System.Drawing.Size(23, 20)
        '
        'tsbtnHH2CA
        '
        Me.tsbtnHH2CA.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbtnHH2CA.Image = CType(resources.GetObject("tsbtnHH2CA.Image"), System.Drawing.Image)
        Me.tsbtnHH2CA.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbtnHH2CA.Name = "tsbtnHH2CA"
        Me.tsbtnHH2CA.Size = New System.Drawing.Size(23, 20)
        '
        'tsbtnHH2EE
        '
        Me.tsbtnHH2EE.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbtnHH2EE.Image = CType(resources.GetObject("tsbtnHH2EE.Image"), System.Drawing.Image)
        Me.tsbtnHH2EE.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbtnHH2EE.Name = "tsbtnHH2EE"
        Me.tsbtnHH2EE.Size = New System.Drawing.Size(23, 20)
        '
        'dgPerHHValues
        '
        Me.dgPerHHValues.AllowSorting = False
        Me.dgPerHHValues.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgPerHHValues.CaptionVisible = False
        Me.dgPerHHValues.DataMember = My.Resources.strings.title_tpgPerHousehold_Description
        Me.dgPerHHValues.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgPerHHValues.Location = New System.Drawing.Point(0, 26)
        Me.dgPerHHValues.Margin = New System.Windows.Forms.Padding(0)
        Me.dgPerHHValues.Name = "dgPerHHValues"
        Me.dgPerHHValues.RowHeadersVisible = False
        Me.dgPerHHValues.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.dgPerHHValues.Size = New System.Drawing.Size(551, 322)
        Me.dgPerHHValues.TabIndex = 1
        '
        'tpgPerArea
        '
        Me.tpgPerArea.Controls.Add(Me.lnkNewAttributePerCA)
        Me.tpgPerArea.Controls.Add(Me.tsModelPerCA)
        Me.tpgPerArea.Controls.Add(Me.dgPerAreaValues)
        Me.tpgPerArea.Location = New System.Drawing.Point(4, 22)
        Me.tpgPerArea.Name = "tpgPerArea"
        Me.tpgPerArea.Padding = New System.Windows.Forms.Padding(3)
        Me.tpgPerArea.Size = New System.Drawing.Size(551, 348)
        Me.tpgPerArea.TabIndex = 2
        Me.tpgPerArea.Text = "Per Commercial Area"
        Me.tpgPerArea.UseVisualStyleBackColor = True
        '
        'lnkNewAttributePerCA
        '
        Me.lnkNewAttributePerCA.AutoSize = True
        Me.lnkNewAttributePerCA.Location = New System.Drawing.Point(400, 7)
        Me.lnkNewAttributePerCA.Name = "lnkNewAttributePerCA"
        Me.lnkNewAttributePerCA.Size = New System.Drawing.Size(145, 13)
        Me.lnkNewAttributePerCA.TabIndex = 4
        Me.lnkNewAttributePerCA.TabStop = True
        Me.lnkNewAttributePerCA.Text = "About creating new attributes"
        '
        'tsModelPerCA
        '
        Me.tsModelPerCA.BackColor = System.Drawing.Color.Transparent
        Me.tsModelPerCA.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tsModelPerCA.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbtnNewPerCAAttribute, Me.tsbtnDeletePerCA, Me.ToolStripSeparator3, Me.tslblCAUnits, Me.tscboCAUnits, Me.ToolStripSeparator4, Me.tsbtnCA2Feature, Me.tsbtnCA2HH, Me.tsbtnCA2EE})
        Me.tsModelPerCA.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.Flow
        Me.tsModelPerCA.Location = New System.Drawing.Point(3, 3)
        Me.tsModelPerCA.Name = "tsModelPerCA"
        Me.tsModelPerCA.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.tsModelPerCA.Size = New System.Drawing.Size(545, 23)
        Me.tsModelPerCA.TabIndex = 0
        '
        'tsbtnNewPerCAAttribute
        '
        Me.tsbtnNewPerCAAttribute.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbtnNewPerCAAttribute.Image = CType(resources.GetObject("tsbtnNewPerCAAttribute.Image"), System.Drawing.Image)
        Me.tsbtnNewPerCAAttribute.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbtnNewPerCAAttribute.Name = "tsbtnNewPerCAAttribute"
        Me.tsbtnNewPerCAAttribute.Size = New System.Drawing.Size(23, 20)
        Me.tsbtnNewPerCAAttribute.Text = "Create New Attribute"
        '
        'tsbtnDeletePerCA
        '
        Me.tsbtnDeletePerCA.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbtnDeletePerCA.Image = CType(resources.GetObject("tsbtnDeletePerCA.Image"), System.Drawing.Image)
        Me.tsbtnDeletePerCA.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbtnDeletePerCA.Name = "tsbtnDeletePerCA"
        Me.tsbtnDeletePerCA.Size = New System.Drawing.Size(23, 20)
        Me.tsbtnDeletePerCA.Text = "Delete Attribute(s)"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        Me.ToolStripSeparator3.Size = New System.Drawing.Size(6, 23)
        '
        'tslblCAUnits
        '
        Me.tslblCAUnits.Margin = New System.Windows.Forms.Padding(0, 4, 0, 2)
        Me.tslblCAUnits.Name = "tslblCAUnits"
        Me.tslblCAUnits.Size = New System.Drawing.Size(64, 15)
        Me.tslblCAUnits.Text = "Area Units:"
        '
        'tscboCAUnits
        '
        Me.tscboCAUnits.Name = "tscboCAUnits"
        Me.tscboCAUnits.Size = New System.Drawing.Size(121, 23)
        Me.tscboCAUnits.Sorted = True
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        Me.ToolStripSeparator4.Size = New System.Drawing.Size(6, 23)
        '
        'tsbtnCA2Feature
        '
        Me.tsbtnCA2Feature.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbtnCA2Feature.Image = CType(resources.GetObject("tsbtnCA2Feature.Image"), System.Drawing.Image)
        Me.tsbtnCA2Feature.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbtnCA2Feature.Name = "tsbtnCA2Feature"
        Me.tsbtnCA2Feature.Size = New System.Drawing.Size(23, 20)
        '
        'tsbtnCA2HH
        '
        Me.tsbtnCA2HH.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbtnCA2HH.Image = CType(resources.GetObject("tsbtnCA2HH.Image"), System.Drawing.Image)
        Me.tsbtnCA2HH.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbtnCA2HH.Name = "tsbtnCA2HH"
        Me.tsbtnCA2HH.Size = New System.Drawing.Size(23, 20)
        '
        'tsbtnCA2EE
        '
        Me.tsbtnCA2EE.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbtnCA2EE.Image = CType(resources.GetObject("tsbtnCA2EE.Image"), System.Drawing.Image)
        Me.tsbtnCA2EE.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbtnCA2EE.Name = "tsbtnCA2EE"
        Me.tsbtnCA2EE.Size = New System.Drawing.Size(23, 20)
        '
        'dgPerAreaValues
        '
        Me.dgPerAreaValues.AllowSorting = False
        Me.dgPerAreaValues.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgPerAreaValues.CaptionVisible = False
        Me.dgPerAreaValues.DataMember = My.Resources.strings.title_tpgPerHousehold_Description
        Me.dgPerAreaValues.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgPerAreaValues.Location = New System.Drawing.Point(0, 26)
        Me.dgPerAreaValues.Margin = New System.Windows.Forms.Padding(0)
        Me.dgPerAreaValues.Name = "dgPerAreaValues"
        Me.dgPerAreaValues.RowHeadersVisible = False
        Me.dgPerAreaValues.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.dgPerAreaValues.Size = New System.Drawing.Size(551, 322)
        Me.dgPerAreaValues.TabIndex = 1
        '
        'tpgPerEmployee
        '
        Me.tpgPerEmployee.Controls.Add(Me.lnkNewAttributePerEE)
        Me.tpgPerEmployee.Controls.Add(Me.tsModelPerEE)
        Me.tpgPerEmployee.Controls.Add(Me.dgPerEEValues)
        Me.tpgPerEmployee.Location = New System.Drawing.Point(4, 22)
        Me.tpgPerEmployee.Name = "tpgPerEmployee"
        Me.tpgPerEmployee.Padding = New System.Windows.Forms.Padding(3)
        Me.tpgPerEmployee.Size = New System.Drawing.Size(551, 348)
        Me.tpgPerEmployee.TabIndex = 6
        Me.tpgPerEmployee.Text = "Per Employee"
        Me.tpgPerEmployee.UseVisualStyleBackColor = True
        '
        'lnkNewAttributePerEE
        '
        Me.lnkNewAttributePerEE.AutoSize = True
        Me.lnkNewAttributePerEE.Location = New System.Drawing.Point(400, 7)
        Me.lnkNewAttributePerEE.Name = "lnkNewAttributePerEE"
        Me.lnkNewAttributePerEE.Size = New System.Drawing.Size(145, 13)
        Me.lnkNewAttributePerEE.TabIndex = 5
        Me.lnkNewAttributePerEE.TabStop = True
        Me.lnkNewAttributePerEE.Text = "About creating new attributes"
        '
        'tsModelPerEE
        '
        Me.tsModelPerEE.BackColor = System.Drawing.Color.Transparent
        Me.tsModelPerEE.GripStyle = System.Windows.Forms.ToolStripGripStyle.Hidden
        Me.tsModelPerEE.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.tsbtnNewPerEEAttribute, Me.tsbtnDeletePerEE, Me.ToolStripSeparator13, Me.tsbtnEE2Feature, Me.tsbtnEE2HH, Me.tsbtnEE2CA})
        Me.tsModelPerEE.LayoutStyle = System.Windows.Forms.ToolStripLayoutStyle.Flow
        Me.tsModelPerEE.Location = New System.Drawing.Point(3, 3)
        Me.tsModelPerEE.Name = "tsModelPerEE"
        Me.tsModelPerEE.RenderMode = System.Windows.Forms.ToolStripRenderMode.System
        Me.tsModelPerEE.Size = New System.Drawing.Size(545, 23)
        Me.tsModelPerEE.TabIndex = 0
        '
        'tsbtnNewPerEEAttribute
        '
        Me.tsbtnNewPerEEAttribute.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbtnNewPerEEAttribute.Image = CType(resources.GetObject("tsbtnNewPerEEAttribute.Image"), System.Drawing.Image)
        Me.tsbtnNewPerEEAttribute.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbtnNewPerEEAttribute.Name = "tsbtnNewPerEEAttribute"
        Me.tsbtnNewPerEEAttribute.Size = New System.Drawing.Size(23, 20)
        Me.tsbtnNewPerEEAttribute.Text = "Create New Attribute"
        '
        'tsbtnDeletePerEE
        '
        Me.tsbtnDeletePerEE.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbtnDeletePerEE.Image = CType(resources.GetObject("tsbtnDeletePerEE.Image"), System.Drawing.Image)
        Me.tsbtnDeletePerEE.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbtnDeletePerEE.Name = "tsbtnDeletePerEE"
        Me.tsbtnDeletePerEE.Size = New System.Drawing.Size(23, 20)
        Me.tsbtnDeletePerEE.Text = "Delete Attribute(s)"
        '
        'ToolStripSeparator13
        '
        Me.ToolStripSeparator13.Name = "ToolStripSeparator13"
        Me.ToolStripSeparator13.Size = New System.Drawing.Size(6, 23)
        '
        'tsbtnEE2Feature
        '
        Me.tsbtnEE2Feature.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbtnEE2Feature.Image = CType(resources.GetObject("tsbtnEE2Feature.Image"), System.Drawing.Image)
        Me.tsbtnEE2Feature.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbtnEE2Feature.Name = "tsbtnEE2Feature"
        Me.tsbtnEE2Feature.Size = New System.Drawing.Size(23, 20)
        '
        'tsbtnEE2HH
        '
        Me.tsbtnEE2HH.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbtnEE2HH.Image = CType(resources.GetObject("tsbtnEE2HH.Image"), System.Drawing.Image)
        Me.tsbtnEE2HH.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbtnEE2HH.Name = "tsbtnEE2HH"
        Me.tsbtnEE2HH.Size = New System.Drawing.Size(23, 20)
        '
        'tsbtnEE2CA
        '
        Me.tsbtnEE2CA.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbtnEE2CA.Image = CType(resources.GetObject("tsbtnEE2CA.Image"), System.Drawing.Image)
        Me.tsbtnEE2CA.ImageTransparentColor = System.Drawing.Color.Magenta
        Me.tsbtnEE2CA.Name = "tsbtnEE2CA"
        Me.tsbtnEE2CA.Size = New System.Drawing.Size(23, 20)
        '
        'dgPerEEValues
        '
        Me.dgPerEEValues.AllowSorting = False
        Me.dgPerEEValues.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgPerEEValues.CaptionVisible = False
        Me.dgPerEEValues.DataMember = My.Resources.strings.title_tpgPerHousehold_Description
        Me.dgPerEEValues.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.dgPerEEValues.Location = New System.Drawing.Point(0, 26)
        Me.dgPerEEValues.Margin = New System.Windows.Forms.Padding(0)
        Me.dgPerEEValues.Name = "dgPerEEValues"
        Me.dgPerEEValues.RowHeadersVisible = False
        Me.dgPerEEValues.SelectionBackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.dgPerEEValues.Size = New System.Drawing.Size(551, 322)
        Me.dgPerEEValues.TabIndex = 1
        '
        'mnuModelItem
        '
        Me.mnuModelItem.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.miMoveToPerFeature, Me.miMoveToPerDU, Me.miMoveToPerCA, Me.miMoveToPerEE})
        Me.mnuModelItem.Name = "mnuModelItem"
        Me.mnuModelItem.Size = New System.Drawing.Size(316, 92)
        '
        'miMoveToPerFeature
        '
        Me.miMoveToPerFeature.Name = "miMoveToPerFeature"
        Me.miMoveToPerFeature.Size = New System.Drawing.Size(315, 22)
        Me.miMoveToPerFeature.Text = "Move item to ""Per Feature Settings"""
        '
        'miMoveToPerDU
        '
        Me.miMoveToPerDU.Name = "miMoveToPerDU"
        Me.miMoveToPerDU.Size = New System.Drawing.Size(315, 22)
        Me.miMoveToPerDU.Text = "Move item to ""Per Dwelling Unit Settings"""
        '
        'miMoveToPerCA
        '
        Me.miMoveToPerCA.Name = "miMoveToPerCA"
        Me.miMoveToPerCA.Size = New System.Drawing.Size(315, 22)
        Me.miMoveToPerCA.Text = "Move item to ""Per Commercial Area Settings"""
        '
        'miMoveToPerEE
        '
        Me.miMoveToPerEE.Name = "miMoveToPerEE"
        Me.miMoveToPerEE.Size = New System.Drawing.Size(315, 22)
        Me.miMoveToPerEE.Text = "Move item to ""Per Employee Settings"""
        '
        'LUDModelWizard
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.AutoSize = True
        Me.BackColor = System.Drawing.Color.WhiteSmoke
        Me.ClientSize = New System.Drawing.Size(593, 505)
        Me.Controls.Add(Me.wzdLUDModelProperties)
        Me.ForeColor = System.Drawing.Color.Black
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "LUDModelWizard"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Land-Use Model Properties"
        Me.wzdLUDModelProperties.ResumeLayout(False)
        Me.wzdLUDModelProperties.PerformLayout()
        CType(Me.pctIcon, System.ComponentModel.ISupportInitialize).EndInit()
        Me.wpgNewLUDModel.ResumeLayout(False)
        Me.pnlCreateFromOptions.ResumeLayout(False)
        Me.pnlCreateFromOptions.PerformLayout()
        Me.pnlFromFile.ResumeLayout(False)
        Me.pnlFromFile.PerformLayout()
        Me.pnlFromTemplate.ResumeLayout(False)
        Me.pnlFromExistingLUModel.ResumeLayout(False)
        Me.pnlFromExistingSketchStyle.ResumeLayout(False)
        Me.pnlCreateMode.ResumeLayout(False)
        Me.pnlCreateMode.PerformLayout()
        Me.wpgSelectModel.ResumeLayout(False)
        Me.wpgLUDModelProps.ResumeLayout(False)
        Me.tabctrlSettings.ResumeLayout(False)
        Me.tpgBaseProps.ResumeLayout(False)
        Me.tpgBaseProps.PerformLayout()
        Me.tpgPerFeature.ResumeLayout(False)
        Me.tpgPerFeature.PerformLayout()
        CType(Me.dgPerFeatureValues, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tsModelPerFeature.ResumeLayout(False)
        Me.tsModelPerFeature.PerformLayout()
        Me.tpgUsage.ResumeLayout(False)
        Me.tpgUsage.PerformLayout()
        Me.pnlSpecifyDensity.ResumeLayout(False)
        Me.pnlSpecifyDensity.PerformLayout()
        CType(Me.alertDUPerArea, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.alertFAR, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.alertSpacePerEE, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlSpecifyCount.ResumeLayout(False)
        Me.pnlSpecifyCount.PerformLayout()
        CType(Me.alertDUPerFeature, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.alertCommArea, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.alertEEPerFeature, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.alertLegend, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpgPerHousehold.ResumeLayout(False)
        Me.tpgPerHousehold.PerformLayout()
        Me.tsModelPerHH.ResumeLayout(False)
        Me.tsModelPerHH.PerformLayout()
        CType(Me.dgPerHHValues, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpgPerArea.ResumeLayout(False)
        Me.tpgPerArea.PerformLayout()
        Me.tsModelPerCA.ResumeLayout(False)
        Me.tsModelPerCA.PerformLayout()
        CType(Me.dgPerAreaValues, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpgPerEmployee.ResumeLayout(False)
        Me.tpgPerEmployee.PerformLayout()
        Me.tsModelPerEE.ResumeLayout(False)
        Me.tsModelPerEE.PerformLayout()
        CType(Me.dgPerEEValues, System.ComponentModel.ISupportInitialize).EndInit()
        Me.mnuModelItem.ResumeLayout(False)
        Me.ResumeLayout(False)
        ' The handlers of the pieces of this class, as the designer joins them.
        AddHandler Me.wzdLUDModelProperties.CancelButtonClick, AddressOf Me.wzdLUDModelProperties_CancelButtonClick
        AddHandler Me.wzdLUDModelProperties.FinishButtonClick, AddressOf Me.wzdLUDModelProperties_FinishButtonClick
        AddHandler Me.wzdLUDModelProperties.AfterPageSelect, AddressOf Me.wzdLUDModelProperties_AfterPageSelect
        AddHandler Me.wpgNewLUDModel.NextButtonClick, AddressOf Me.wpgNewLUDModel_NextButtonClick
        AddHandler Me.wpgSelectModel.NextButtonClick, AddressOf Me.wpgSelectModel_NextButtonClick
        AddHandler Me.btnHelp.Click, AddressOf Me.btnHelp_Click
        AddHandler Me.btnBack.Click, AddressOf Me.btnBack_Click
        AddHandler Me.btnNext.Click, AddressOf Me.btnNext_Click
        AddHandler Me.tabctrlSettings.SelectedIndexChanged, AddressOf Me.tabctrlSettings_SelectedIndexChanged
        AddHandler Me.btnGetFileModel.Click, AddressOf Me.btnGetFileModel_Click
        AddHandler Me.cboExistingLUModelLayer.SelectedIndexChanged, AddressOf Me.cboExistingLUModelLayer_SelectedIndexChanged
        AddHandler Me.cboExistingSketchStyleLayer.SelectedIndexChanged, AddressOf Me.cboExistingSketchStyleLayer_SelectedIndexChanged
        AddHandler Me.rdoCreateLUModelFrom.CheckedChanged, AddressOf Me.CreateMode_CheckedChanged
        AddHandler Me.rdoCreateEmptyLUModel.CheckedChanged, AddressOf Me.CreateMode_CheckedChanged
        AddHandler Me.rdoFromFile.CheckedChanged, AddressOf Me.CreateFromMode_CheckedChanged
        AddHandler Me.rdoFromTemplate.CheckedChanged, AddressOf Me.CreateFromMode_CheckedChanged
        AddHandler Me.rdoFromExistingLUModel.CheckedChanged, AddressOf Me.CreateFromMode_CheckedChanged
        AddHandler Me.rdoFromExistingSketchStyle.CheckedChanged, AddressOf Me.CreateFromMode_CheckedChanged
        AddHandler Me.lstvwLUModels.SelectedIndexChanged, AddressOf Me.lstvwLUModels_SelectedIndexChanged
        AddHandler Me.txtbxLUModelName.Leave, AddressOf Me.txtbxLUModelName_Leave
        AddHandler Me.rdoSpecifyDensity.CheckedChanged, AddressOf Me.ChangeUsageInput
        AddHandler Me.rdoSpecifyCount.CheckedChanged, AddressOf Me.ChangeUsageInput
        AddHandler Me.cboCommArea_Units.SelectedIndexChanged, AddressOf Me.cboCommArea_Units_SelectedIndexChanged
        AddHandler Me.cboDUPerArea.SelectedIndexChanged, AddressOf Me.cboDUPerArea_SelectedIndexChanged
        AddHandler Me.cboSpacePerEE.SelectedIndexChanged, AddressOf Me.cboSpacePerEE_SelectedIndexChanged
        AddHandler Me.cboDUPerArea.TextChanged, AddressOf Me.LUModelComboEdit
        AddHandler Me.cboFAR.TextChanged, AddressOf Me.LUModelComboEdit
        AddHandler Me.cboSpacePerEE.TextChanged, AddressOf Me.LUModelComboEdit
        AddHandler Me.cboDUPerFeature.TextChanged, AddressOf Me.LUModelComboEdit
        AddHandler Me.cboCommArea.TextChanged, AddressOf Me.LUModelComboEdit
        AddHandler Me.cboEEPerFeature.TextChanged, AddressOf Me.cboEEPerFeature_TextChanged
        AddHandler Me.cboDUPerArea.Leave, AddressOf Me.LUModelComboLeave
        AddHandler Me.cboFAR.Leave, AddressOf Me.LUModelComboLeave
        AddHandler Me.cboSpacePerEE.Leave, AddressOf Me.LUModelComboLeave
        AddHandler Me.cboDUPerFeature.Leave, AddressOf Me.LUModelComboLeave
        AddHandler Me.cboCommArea.Leave, AddressOf Me.LUModelComboLeave
        AddHandler Me.cboEEPerFeature.Leave, AddressOf Me.LUModelComboLeave
        AddHandler Me.tscboCAUnits.SelectedIndexChanged, AddressOf Me.tscboCAUnits_SelectedIndexChanged
        AddHandler Me.lnkNewAttributePerFeature.LinkClicked, AddressOf Me.lnkNewAttributeClicked
        AddHandler Me.lnkNewAttributePerDU.LinkClicked, AddressOf Me.lnkNewAttributeClicked
        AddHandler Me.lnkNewAttributePerCA.LinkClicked, AddressOf Me.lnkNewAttributeClicked
        AddHandler Me.lnkNewAttributePerEE.LinkClicked, AddressOf Me.lnkNewAttributeClicked
        AddHandler Me.tsbtnNewAttribute.Click, AddressOf Me.NewAttribute_Click
        AddHandler Me.tsbtnNewPerHHAttribute.Click, AddressOf Me.NewAttribute_Click
        AddHandler Me.tsbtnNewPerCAAttribute.Click, AddressOf Me.NewAttribute_Click
        AddHandler Me.tsbtnNewPerEEAttribute.Click, AddressOf Me.NewAttribute_Click
        AddHandler Me.tsbtnDeletePerF.Click, AddressOf Me.DeleteModelItem_Click
        AddHandler Me.tsbtnDeletePerHH.Click, AddressOf Me.DeleteModelItem_Click
        AddHandler Me.tsbtnDeletePerCA.Click, AddressOf Me.DeleteModelItem_Click
        AddHandler Me.tsbtnDeletePerEE.Click, AddressOf Me.DeleteModelItem_Click
        AddHandler Me.dgPerFeatureValues.Click, AddressOf Me.ItemDataGrid_Click
        AddHandler Me.dgPerFeatureValues.CurrentCellChanged, AddressOf Me.ItemDataGrid_CurrentCellChanged
        AddHandler Me.dgPerFeatureValues.Leave, AddressOf Me.ItemDataGrid_Leave
        AddHandler Me.dgPerFeatureValues.MouseMove, AddressOf Me.ItemDataGrid_MouseMove
        AddHandler Me.dgPerFeatureValues.MouseUp, AddressOf Me.ItemDataGrid_MouseUp
        AddHandler Me.dgPerHHValues.Click, AddressOf Me.ItemDataGrid_Click
        AddHandler Me.dgPerHHValues.CurrentCellChanged, AddressOf Me.ItemDataGrid_CurrentCellChanged
        AddHandler Me.dgPerHHValues.Leave, AddressOf Me.ItemDataGrid_Leave
        AddHandler Me.dgPerHHValues.MouseMove, AddressOf Me.ItemDataGrid_MouseMove
        AddHandler Me.dgPerHHValues.MouseUp, AddressOf Me.ItemDataGrid_MouseUp
        AddHandler Me.dgPerAreaValues.Click, AddressOf Me.ItemDataGrid_Click
        AddHandler Me.dgPerAreaValues.CurrentCellChanged, AddressOf Me.ItemDataGrid_CurrentCellChanged
        AddHandler Me.dgPerAreaValues.Leave, AddressOf Me.ItemDataGrid_Leave
        AddHandler Me.dgPerAreaValues.MouseMove, AddressOf Me.ItemDataGrid_MouseMove
        AddHandler Me.dgPerAreaValues.MouseUp, AddressOf Me.ItemDataGrid_MouseUp
        AddHandler Me.dgPerEEValues.Click, AddressOf Me.ItemDataGrid_Click
        AddHandler Me.dgPerEEValues.CurrentCellChanged, AddressOf Me.ItemDataGrid_CurrentCellChanged
        AddHandler Me.dgPerEEValues.Leave, AddressOf Me.ItemDataGrid_Leave
        AddHandler Me.dgPerEEValues.MouseMove, AddressOf Me.ItemDataGrid_MouseMove
        AddHandler Me.dgPerEEValues.MouseUp, AddressOf Me.ItemDataGrid_MouseUp
        AddHandler Me.tsbtnFeature2HH.Click, AddressOf Me.miMoveToPerDU_Click
        AddHandler Me.tsbtnFeature2HH.MouseEnter, AddressOf Me.MoveButton_MouseEnter
        AddHandler Me.tsbtnFeature2HH.MouseLeave, AddressOf Me.MoveButton_MouseLeave
        AddHandler Me.tsbtnFeature2CA.Click, AddressOf Me.miMoveToCommArea_Click
        AddHandler Me.tsbtnFeature2CA.MouseEnter, AddressOf Me.MoveButton_MouseEnter
        AddHandler Me.tsbtnFeature2CA.MouseLeave, AddressOf Me.MoveButton_MouseLeave
        AddHandler Me.tsbtnFeature2EE.Click, AddressOf Me.miMoveToPerEE_Click
        AddHandler Me.tsbtnFeature2EE.MouseEnter, AddressOf Me.MoveButton_MouseEnter
        AddHandler Me.tsbtnFeature2EE.MouseLeave, AddressOf Me.MoveButton_MouseLeave
        AddHandler Me.tsbtnHH2Feature.Click, AddressOf Me.miMoveToPerFeature_Click
        AddHandler Me.tsbtnHH2Feature.MouseEnter, AddressOf Me.MoveButton_MouseEnter
        AddHandler Me.tsbtnHH2Feature.MouseLeave, AddressOf Me.MoveButton_MouseLeave
        AddHandler Me.tsbtnHH2CA.Click, AddressOf Me.miMoveToCommArea_Click
        AddHandler Me.tsbtnHH2CA.MouseEnter, AddressOf Me.MoveButton_MouseEnter
        AddHandler Me.tsbtnHH2CA.MouseLeave, AddressOf Me.MoveButton_MouseLeave
        AddHandler Me.tsbtnHH2EE.Click, AddressOf Me.miMoveToPerEE_Click
        AddHandler Me.tsbtnHH2EE.MouseEnter, AddressOf Me.MoveButton_MouseEnter
        AddHandler Me.tsbtnHH2EE.MouseLeave, AddressOf Me.MoveButton_MouseLeave
        AddHandler Me.tsbtnCA2Feature.Click, AddressOf Me.miMoveToPerFeature_Click
        AddHandler Me.tsbtnCA2Feature.MouseEnter, AddressOf Me.MoveButton_MouseEnter
        AddHandler Me.tsbtnCA2Feature.MouseLeave, AddressOf Me.MoveButton_MouseLeave
        AddHandler Me.tsbtnCA2HH.Click, AddressOf Me.miMoveToPerDU_Click
        AddHandler Me.tsbtnCA2HH.MouseEnter, AddressOf Me.MoveButton_MouseEnter
        AddHandler Me.tsbtnCA2HH.MouseLeave, AddressOf Me.MoveButton_MouseLeave
        AddHandler Me.tsbtnCA2EE.Click, AddressOf Me.miMoveToPerEE_Click
        AddHandler Me.tsbtnCA2EE.MouseEnter, AddressOf Me.MoveButton_MouseEnter
        AddHandler Me.tsbtnCA2EE.MouseLeave, AddressOf Me.MoveButton_MouseLeave
        AddHandler Me.tsbtnEE2Feature.Click, AddressOf Me.miMoveToPerFeature_Click
        AddHandler Me.tsbtnEE2Feature.MouseEnter, AddressOf Me.MoveButton_MouseEnter
        AddHandler Me.tsbtnEE2Feature.MouseLeave, AddressOf Me.MoveButton_MouseLeave
        AddHandler Me.tsbtnEE2HH.Click, AddressOf Me.miMoveToPerDU_Click
        AddHandler Me.tsbtnEE2HH.MouseEnter, AddressOf Me.MoveButton_MouseEnter
        AddHandler Me.tsbtnEE2HH.MouseLeave, AddressOf Me.MoveButton_MouseLeave
        AddHandler Me.tsbtnEE2CA.Click, AddressOf Me.miMoveToCommArea_Click
        AddHandler Me.tsbtnEE2CA.MouseEnter, AddressOf Me.MoveButton_MouseEnter
        AddHandler Me.tsbtnEE2CA.MouseLeave, AddressOf Me.MoveButton_MouseLeave
        AddHandler Me.miMoveToPerFeature.Click, AddressOf Me.miMoveToPerFeature_Click
        AddHandler Me.miMoveToPerDU.Click, AddressOf Me.miMoveToPerDU_Click
        AddHandler Me.miMoveToPerCA.Click, AddressOf Me.miMoveToCommArea_Click
        AddHandler Me.miMoveToPerEE.Click, AddressOf Me.miMoveToPerEE_Click

    End Sub

End Class
