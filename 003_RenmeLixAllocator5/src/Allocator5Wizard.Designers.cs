/*
 * Builds the fifteen wizard pages, their controls and event wiring, with layout suspended until
 * all are set.
 */
using System;
using System.Drawing;
using System.Windows.Forms;
using ActiproSoftware.Wizard;

namespace RenmeLix.Allocator5
{
    public partial class Allocator5Wizard
    {
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(RenmeLix.Allocator5.Allocator5Wizard));
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle1 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle2 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle3 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle4 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle5 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle6 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle7 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle8 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle9 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle10 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle11 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle12 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle13 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle14 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle15 = new System.Windows.Forms.DataGridViewCellStyle();
            this.wzdAllocator5 = new Wizard();
            this.btnSetupOnly = new System.Windows.Forms.Button();
            this.btnRunDelete = new System.Windows.Forms.Button();
            this.btnSave = new System.Windows.Forms.Button();
            this.btnHelp = new System.Windows.Forms.Button();
            this.pctAllocator5Logo = new System.Windows.Forms.PictureBox();
            this.wzdWelcomePage = new WizardPage();
            this.groupBox6 = new System.Windows.Forms.GroupBox();
            this.lstSubregionNames = new System.Windows.Forms.ListBox();
            this.chkReallocate = new System.Windows.Forms.CheckBox();
            this.grpBoxSubregions = new System.Windows.Forms.GroupBox();
            this.rdNoSubregions = new System.Windows.Forms.RadioButton();
            this.rdUseSubregions = new System.Windows.Forms.RadioButton();
            this.grpBoxLandUses = new System.Windows.Forms.GroupBox();
            this.rdNotLuSpecific = new System.Windows.Forms.RadioButton();
            this.rdLuSpecific = new System.Windows.Forms.RadioButton();
            this.cmbSubregionAttribute = new System.Windows.Forms.ComboBox();
            this.lnkSubregions = new System.Windows.Forms.LinkLabel();
            this.label4 = new System.Windows.Forms.Label();
            this.label1 = new System.Windows.Forms.Label();
            this.lblSubregionAttributes = new System.Windows.Forms.Label();
            this.label3 = new System.Windows.Forms.Label();
            this.lnkAllocatorOptions = new System.Windows.Forms.LinkLabel();
            this.chkVirtualParcels = new System.Windows.Forms.CheckBox();
            this.label2 = new System.Windows.Forms.Label();
            this.cmbAllocationLayers = new System.Windows.Forms.ComboBox();
            this.grpBoxTableSetup = new System.Windows.Forms.GroupBox();
            this.rdNoTables = new System.Windows.Forms.RadioButton();
            this.rdUseTables = new System.Windows.Forms.RadioButton();
            this.label6 = new System.Windows.Forms.Label();
            this.label5 = new System.Windows.Forms.Label();
            this.wzdCapacityPage = new WizardPage();
            this.label9 = new System.Windows.Forms.Label();
            this.lnkCapacityAttributes1 = new System.Windows.Forms.LinkLabel();
            this.cmbCapacityAttribute = new System.Windows.Forms.ComboBox();
            this.label8 = new System.Windows.Forms.Label();
            this.wzdCapacityLuSubregionsPage = new WizardPage();
            this.lnkLargeFeatsCompete = new System.Windows.Forms.LinkLabel();
            this.chkLargeFeatsCompete = new System.Windows.Forms.CheckBox();
            this.dgCapacityAttributes = new System.Windows.Forms.DataGridView();
            this.CapTableLandUsesColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.CapTableCapacityAttributeColumn = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.lnkCapacityAttributes2 = new System.Windows.Forms.LinkLabel();
            this.label54 = new System.Windows.Forms.Label();
            this.wzdTableSetupPage = new WizardPage();
            this.chkAllocatorAssignsLandUses = new System.Windows.Forms.CheckBox();
            this.cmbRandomnessFactor = new System.Windows.Forms.ComboBox();
            this.label46 = new System.Windows.Forms.Label();
            this.label45 = new System.Windows.Forms.Label();
            this.cmbAggregationTable = new System.Windows.Forms.ComboBox();
            this.cmbGrowthTable = new System.Windows.Forms.ComboBox();
            this.cmbDesirabilityTable = new System.Windows.Forms.ComboBox();
            this.cmbCapacityTable = new System.Windows.Forms.ComboBox();
            this.cmbLandUseTable = new System.Windows.Forms.ComboBox();
            this.chkAggregateLUsTables = new System.Windows.Forms.CheckBox();
            this.label18 = new System.Windows.Forms.Label();
            this.label17 = new System.Windows.Forms.Label();
            this.label16 = new System.Windows.Forms.Label();
            this.label15 = new System.Windows.Forms.Label();
            this.label14 = new System.Windows.Forms.Label();
            this.label13 = new System.Windows.Forms.Label();
            this.label12 = new System.Windows.Forms.Label();
            this.label11 = new System.Windows.Forms.Label();
            this.lnkTableFormats1 = new System.Windows.Forms.LinkLabel();
            this.label10 = new System.Windows.Forms.Label();
            this.wzdDesirabilityPage = new WizardPage();
            this.lnkDesirabilityAttributes = new System.Windows.Forms.LinkLabel();
            this.groupBox10 = new System.Windows.Forms.GroupBox();
            this.label42 = new System.Windows.Forms.Label();
            this.label41 = new System.Windows.Forms.Label();
            this.lnkRandomness = new System.Windows.Forms.LinkLabel();
            this.lnkStrictDes = new System.Windows.Forms.LinkLabel();
            this.label40 = new System.Windows.Forms.Label();
            this.label39 = new System.Windows.Forms.Label();
            this.label38 = new System.Windows.Forms.Label();
            this.trkRandomness = new System.Windows.Forms.TrackBar();
            this.label37 = new System.Windows.Forms.Label();
            this.cmbDesirabilityAttribute = new System.Windows.Forms.ComboBox();
            this.pctDesInfo = new System.Windows.Forms.PictureBox();
            this.label36 = new System.Windows.Forms.Label();
            this.label35 = new System.Windows.Forms.Label();
            this.wzdDesirabilityLuSubregionsPage = new WizardPage();
            this.dgDesirabilityAttributes = new System.Windows.Forms.DataGridView();
            this.DesTableLandUsesColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.DesTableDesAttributeColumn = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.lnkDesAttrLuSubs = new System.Windows.Forms.LinkLabel();
            this.groupBox12 = new System.Windows.Forms.GroupBox();
            this.label56 = new System.Windows.Forms.Label();
            this.label55 = new System.Windows.Forms.Label();
            this.lnkRandScenariosLuSubs = new System.Windows.Forms.LinkLabel();
            this.lnkRandLuSubs = new System.Windows.Forms.LinkLabel();
            this.label57 = new System.Windows.Forms.Label();
            this.label58 = new System.Windows.Forms.Label();
            this.label59 = new System.Windows.Forms.Label();
            this.trkRandomnessLuSubs = new System.Windows.Forms.TrackBar();
            this.label60 = new System.Windows.Forms.Label();
            this.wzdLandUsePage = new WizardPage();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.rdLandUsesAssigned = new System.Windows.Forms.RadioButton();
            this.rdAllocatorAssignsLandUses = new System.Windows.Forms.RadioButton();
            this.dgLandUses = new System.Windows.Forms.DataGridView();
            this.LandUseColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.IncludeLuColumn = new System.Windows.Forms.DataGridViewCheckBoxColumn();
            this.ShortCodeColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.cmbAssignedLandUsesAttribute = new System.Windows.Forms.ComboBox();
            this.cmbContainingTable = new System.Windows.Forms.ComboBox();
            this.cmbLandUseAttribute = new System.Windows.Forms.ComboBox();
            this.lblAssignedLandUses = new System.Windows.Forms.Label();
            this.lblContainingTable = new System.Windows.Forms.Label();
            this.lblLandUseAttribute = new System.Windows.Forms.Label();
            this.lnkAssignLandUses = new System.Windows.Forms.LinkLabel();
            this.label20 = new System.Windows.Forms.Label();
            this.label19 = new System.Windows.Forms.Label();
            this.wzdGrowthAmountPage = new WizardPage();
            this.lnkDivideGrowth = new System.Windows.Forms.LinkLabel();
            this.cmbGrowthAmount = new System.Windows.Forms.ComboBox();
            this.label44 = new System.Windows.Forms.Label();
            this.label43 = new System.Windows.Forms.Label();
            this.wzdGrowthSubregionsPage = new WizardPage();
            this.cmbGrowthTableGrowthAttribute = new System.Windows.Forms.ComboBox();
            this.cmbGrowthTableSubregionAttribute = new System.Windows.Forms.ComboBox();
            this.cmbSubregionGrowthTable = new System.Windows.Forms.ComboBox();
            this.label50 = new System.Windows.Forms.Label();
            this.label49 = new System.Windows.Forms.Label();
            this.label48 = new System.Windows.Forms.Label();
            this.lnkRequiredTableFormat = new System.Windows.Forms.LinkLabel();
            this.label47 = new System.Windows.Forms.Label();
            this.wzdGrowthLandUsesPage = new WizardPage();
            this.dgGrowthLandUses = new System.Windows.Forms.DataGridView();
            this.LandUsesColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.GrowthAmountColumn = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.TargetTypeColumn = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.groupBox11 = new System.Windows.Forms.GroupBox();
            this.rdDifferentAmounts = new System.Windows.Forms.RadioButton();
            this.rdAggregateGrowth = new System.Windows.Forms.RadioButton();
            this.cmbCommercial = new System.Windows.Forms.ComboBox();
            this.cmbResidential = new System.Windows.Forms.ComboBox();
            this.lblCommercial = new System.Windows.Forms.Label();
            this.lblResidential = new System.Windows.Forms.Label();
            this.label53 = new System.Windows.Forms.Label();
            this.label52 = new System.Windows.Forms.Label();
            this.label51 = new System.Windows.Forms.Label();
            this.wzdGrowthLuSubregionsPage = new WizardPage();
            this.chkAggregateLuSubs = new System.Windows.Forms.CheckBox();
            this.dgGrowthLuSubregions = new System.Windows.Forms.DataGridView();
            this.GrowthTableLandUsesColumn = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.GrowthTableGrowthAmountColumn = new System.Windows.Forms.DataGridViewComboBoxColumn();
            this.lnkTableFormats = new System.Windows.Forms.LinkLabel();
            this.label66 = new System.Windows.Forms.Label();
            this.label65 = new System.Windows.Forms.Label();
            this.label64 = new System.Windows.Forms.Label();
            this.label63 = new System.Windows.Forms.Label();
            this.cmbSubregionAttributeLuSubs = new System.Windows.Forms.ComboBox();
            this.cmbGrowthTableLuSubs = new System.Windows.Forms.ComboBox();
            this.label61 = new System.Windows.Forms.Label();
            this.label62 = new System.Windows.Forms.Label();
            this.wzdCyclesPage = new WizardPage();
            this.groupBox3 = new System.Windows.Forms.GroupBox();
            this.rdUpdateDesirability = new System.Windows.Forms.RadioButton();
            this.rdUpdateRandomizedScore = new System.Windows.Forms.RadioButton();
            this.rdNoUpdateDesirability = new System.Windows.Forms.RadioButton();
            this.lblUpdateDesScore = new System.Windows.Forms.Label();
            this.grpCycleGroup = new System.Windows.Forms.GroupBox();
            this.label28 = new System.Windows.Forms.Label();
            this.label27 = new System.Windows.Forms.Label();
            this.label26 = new System.Windows.Forms.Label();
            this.rdFiveCycles = new System.Windows.Forms.RadioButton();
            this.rdFourCycles = new System.Windows.Forms.RadioButton();
            this.rdThreeCycles = new System.Windows.Forms.RadioButton();
            this.rdTwoCycles = new System.Windows.Forms.RadioButton();
            this.rdOneCycle = new System.Windows.Forms.RadioButton();
            this.lblCyclesXLus = new System.Windows.Forms.Label();
            this.label25 = new System.Windows.Forms.Label();
            this.wzdResultsPage = new WizardPage();
            this.lnkResultsAttributes = new System.Windows.Forms.LinkLabel();
            this.groupBox5 = new System.Windows.Forms.GroupBox();
            this.lnkResultsUpdates = new System.Windows.Forms.LinkLabel();
            this.lblClassificationAttributes = new System.Windows.Forms.Label();
            this.cmbClassificationAttribute = new System.Windows.Forms.ComboBox();
            this.chkSummarizeResults = new System.Windows.Forms.CheckBox();
            this.chkAutoUpdate = new System.Windows.Forms.CheckBox();
            this.groupBox4 = new System.Windows.Forms.GroupBox();
            this.txtAllocator5Components = new System.Windows.Forms.TextBox();
            this.label30 = new System.Windows.Forms.Label();
            this.wzdSetUpOnlyFinish = new WizardPage();
            this.lnkSetupComponents = new System.Windows.Forms.LinkLabel();
            this.groupBox7 = new System.Windows.Forms.GroupBox();
            this.rdRunSetup = new System.Windows.Forms.RadioButton();
            this.label68 = new System.Windows.Forms.Label();
            this.wzdFinishPage = new WizardPage();
            this.grpScenarios = new System.Windows.Forms.GroupBox();
            this.rdAllScenarios = new System.Windows.Forms.RadioButton();
            this.rdActiveScenario = new System.Windows.Forms.RadioButton();
            this.lnkRunType = new System.Windows.Forms.LinkLabel();
            this.grpDelete = new System.Windows.Forms.GroupBox();
            this.rdDelete = new System.Windows.Forms.RadioButton();
            this.label32 = new System.Windows.Forms.Label();
            this.grpRun = new System.Windows.Forms.GroupBox();
            this.lblSetupOnly = new System.Windows.Forms.Label();
            this.rdSetupOnly = new System.Windows.Forms.RadioButton();
            this.rdRunIncrement = new System.Windows.Forms.RadioButton();
            this.rdRunOverwrite = new System.Windows.Forms.RadioButton();
            this.lblRunIncrementDesc = new System.Windows.Forms.Label();
            this.lblOverwrite = new System.Windows.Forms.Label();
            this.pctBreadcrumbs = new System.Windows.Forms.PictureBox();
            this.dataGridViewTextBoxColumn1 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.dataGridViewTextBoxColumn2 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.dataGridViewCheckBoxColumn1 = new System.Windows.Forms.DataGridViewCheckBoxColumn();
            this.dataGridViewTextBoxColumn3 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.dataGridViewTextBoxColumn4 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.dataGridViewTextBoxColumn5 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.dataGridViewTextBoxColumn6 = new System.Windows.Forms.DataGridViewTextBoxColumn();
            this.wzdAllocator5.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pctAllocator5Logo)).BeginInit();
            this.wzdWelcomePage.SuspendLayout();
            this.groupBox6.SuspendLayout();
            this.grpBoxSubregions.SuspendLayout();
            this.grpBoxLandUses.SuspendLayout();
            this.grpBoxTableSetup.SuspendLayout();
            this.wzdCapacityPage.SuspendLayout();
            this.wzdCapacityLuSubregionsPage.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgCapacityAttributes)).BeginInit();
            this.wzdTableSetupPage.SuspendLayout();
            this.wzdDesirabilityPage.SuspendLayout();
            this.groupBox10.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.trkRandomness)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.pctDesInfo)).BeginInit();
            this.wzdDesirabilityLuSubregionsPage.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgDesirabilityAttributes)).BeginInit();
            this.groupBox12.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.trkRandomnessLuSubs)).BeginInit();
            this.wzdLandUsePage.SuspendLayout();
            this.groupBox1.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgLandUses)).BeginInit();
            this.wzdGrowthAmountPage.SuspendLayout();
            this.wzdGrowthSubregionsPage.SuspendLayout();
            this.wzdGrowthLandUsesPage.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgGrowthLandUses)).BeginInit();
            this.groupBox11.SuspendLayout();
            this.wzdGrowthLuSubregionsPage.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgGrowthLuSubregions)).BeginInit();
            this.wzdCyclesPage.SuspendLayout();
            this.groupBox3.SuspendLayout();
            this.grpCycleGroup.SuspendLayout();
            this.wzdResultsPage.SuspendLayout();
            this.groupBox5.SuspendLayout();
            this.groupBox4.SuspendLayout();
            this.wzdSetUpOnlyFinish.SuspendLayout();
            this.groupBox7.SuspendLayout();
            this.wzdFinishPage.SuspendLayout();
            this.grpScenarios.SuspendLayout();
            this.grpDelete.SuspendLayout();
            this.grpRun.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pctBreadcrumbs)).BeginInit();
            this.SuspendLayout();
            // 
            // wzdAllocator5
            // 
            this.wzdAllocator5.BackButtonBackColor = System.Drawing.SystemColors.Control;
            this.wzdAllocator5.ButtonFlatStyle = System.Windows.Forms.FlatStyle.System;
            this.wzdAllocator5.CancelButtonBackColor = System.Drawing.SystemColors.Control;
            this.wzdAllocator5.CausesValidation = false;
            this.wzdAllocator5.Controls.Add(this.btnSetupOnly);
            this.wzdAllocator5.Controls.Add(this.btnRunDelete);
            this.wzdAllocator5.Controls.Add(this.btnSave);
            this.wzdAllocator5.Controls.Add(this.btnHelp);
            this.wzdAllocator5.Controls.Add(this.pctAllocator5Logo);
            this.wzdAllocator5.Controls.Add(this.wzdWelcomePage);
            this.wzdAllocator5.Controls.Add(this.wzdCapacityPage);
            this.wzdAllocator5.Controls.Add(this.wzdCapacityLuSubregionsPage);
            this.wzdAllocator5.Controls.Add(this.wzdTableSetupPage);
            this.wzdAllocator5.Controls.Add(this.wzdDesirabilityPage);
            this.wzdAllocator5.Controls.Add(this.wzdDesirabilityLuSubregionsPage);
            this.wzdAllocator5.Controls.Add(this.wzdLandUsePage);
            this.wzdAllocator5.Controls.Add(this.wzdGrowthAmountPage);
            this.wzdAllocator5.Controls.Add(this.wzdGrowthSubregionsPage);
            this.wzdAllocator5.Controls.Add(this.wzdGrowthLandUsesPage);
            this.wzdAllocator5.Controls.Add(this.wzdGrowthLuSubregionsPage);
            this.wzdAllocator5.Controls.Add(this.wzdCyclesPage);
            this.wzdAllocator5.Controls.Add(this.wzdResultsPage);
            this.wzdAllocator5.Controls.Add(this.wzdSetUpOnlyFinish);
            this.wzdAllocator5.Controls.Add(this.wzdFinishPage);
            this.wzdAllocator5.FinishButtonBackColor = System.Drawing.SystemColors.Control;
            this.wzdAllocator5.FormAcceptButton = WizardAcceptButtonDefault.Finish;
            this.wzdAllocator5.HeaderBackColor = System.Drawing.SystemColors.Control;
            this.wzdAllocator5.HeaderImage = ((System.Drawing.Image)(resources.GetObject("wzdAllocator5.HeaderImage")));
            this.wzdAllocator5.HelpButtonBackColor = System.Drawing.SystemColors.Control;
            this.wzdAllocator5.Location = new System.Drawing.Point(12, 72);
            this.wzdAllocator5.Name = "wzdAllocator5";
            this.wzdAllocator5.NextButtonBackColor = System.Drawing.SystemColors.Control;
            this.wzdAllocator5.PageCaptionFont = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.wzdAllocator5.Pages.AddRange(new ActiproSoftware.Wizard.WizardPage[] {
            this.wzdWelcomePage,
            this.wzdCapacityPage,
            this.wzdCapacityLuSubregionsPage,
            this.wzdTableSetupPage,
            this.wzdDesirabilityPage,
            this.wzdDesirabilityLuSubregionsPage,
            this.wzdLandUsePage,
            this.wzdGrowthAmountPage,
            this.wzdGrowthSubregionsPage,
            this.wzdGrowthLandUsesPage,
            this.wzdGrowthLuSubregionsPage,
            this.wzdCyclesPage,
            this.wzdResultsPage,
            this.wzdSetUpOnlyFinish,
            this.wzdFinishPage});
            this.wzdAllocator5.Size = new System.Drawing.Size(744, 409);
            this.wzdAllocator5.TabIndex = 0;
            this.wzdAllocator5.AfterPageSelect += new System.EventHandler(this.wzdAllocator5_AfterPageSelect);
            this.wzdAllocator5.BackButtonClick += new ActiproSoftware.Wizard.WizardPageCancelEventHandler(this.wzdAllocator5_BackButtonClick);
            this.wzdAllocator5.BeforePageSelect += new ActiproSoftware.Wizard.WizardPageCancelEventHandler(this.wzdAllocator5_BeforePageSelect);
            this.wzdAllocator5.CancelButtonClick += new System.EventHandler(this.wzdAllocator5_CancelButtonClick);
            this.wzdAllocator5.FinishButtonClick += new System.EventHandler(this.wzdAllocator5_FinishButtonClick);
            this.wzdAllocator5.NextButtonClick += new ActiproSoftware.Wizard.WizardPageCancelEventHandler(this.wzdAllocator5_NextButtonClick);
            // 
            // btnSetupOnly
            // 
            this.btnSetupOnly.Enabled = false;
            this.btnSetupOnly.Location = new System.Drawing.Point(308, 377);
            this.btnSetupOnly.Name = "btnSetupOnly";
            this.btnSetupOnly.Size = new System.Drawing.Size(87, 23);
            this.btnSetupOnly.TabIndex = 4;
            this.btnSetupOnly.Text = "Set Up Only";
            this.btnSetupOnly.UseVisualStyleBackColor = true;
            this.btnSetupOnly.Visible = false;
            this.btnSetupOnly.Click += new System.EventHandler(this.btnSetupOnly_Click);
            // 
            // btnRunDelete
            // 
            this.btnRunDelete.Enabled = false;
            this.btnRunDelete.Location = new System.Drawing.Point(181, 377);
            this.btnRunDelete.Name = "btnRunDelete";
            this.btnRunDelete.Size = new System.Drawing.Size(87, 23);
            this.btnRunDelete.TabIndex = 3;
            this.btnRunDelete.Text = "Run / Delete";
            this.btnRunDelete.UseVisualStyleBackColor = true;
            this.btnRunDelete.Click += new System.EventHandler(this.btnRunDelete_Click);
            // 
            // btnSave
            // 
            this.btnSave.Location = new System.Drawing.Point(88, 377);
            this.btnSave.Name = "btnSave";
            this.btnSave.Size = new System.Drawing.Size(87, 23);
            this.btnSave.TabIndex = 2;
            this.btnSave.Text = "Save and Exit";
            this.btnSave.UseVisualStyleBackColor = true;
            this.btnSave.Click += new System.EventHandler(this.btnSave_Click);
            // 
            // btnHelp
            // 
            this.btnHelp.Image = ((System.Drawing.Image)(resources.GetObject("btnHelp.Image")));
            this.btnHelp.Location = new System.Drawing.Point(21, 373);
            this.btnHelp.Name = "btnHelp";
            this.btnHelp.Size = new System.Drawing.Size(37, 32);
            this.btnHelp.TabIndex = 1;
            this.btnHelp.UseVisualStyleBackColor = true;
            this.btnHelp.Click += new System.EventHandler(this.btnHelp_Click);
            // 
            // pctAllocator5Logo
            // 
            this.pctAllocator5Logo.BackColor = System.Drawing.SystemColors.Control;
            this.pctAllocator5Logo.ErrorImage = ((System.Drawing.Image)(resources.GetObject("pctAllocator5Logo.ErrorImage")));
            this.pctAllocator5Logo.Image = ((System.Drawing.Image)(resources.GetObject("pctAllocator5Logo.Image")));
            this.pctAllocator5Logo.InitialImage = ((System.Drawing.Image)(resources.GetObject("pctAllocator5Logo.InitialImage")));
            this.pctAllocator5Logo.Location = new System.Drawing.Point(11, 3);
            this.pctAllocator5Logo.Name = "pctAllocator5Logo";
            this.pctAllocator5Logo.Size = new System.Drawing.Size(47, 50);
            this.pctAllocator5Logo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage;
            this.pctAllocator5Logo.TabIndex = 24;
            this.pctAllocator5Logo.TabStop = false;
            this.pctAllocator5Logo.Visible = false;
            // 
            // wzdWelcomePage
            // 
            this.wzdWelcomePage.Controls.Add(this.groupBox6);
            this.wzdWelcomePage.Controls.Add(this.grpBoxTableSetup);
            this.wzdWelcomePage.Controls.Add(this.label6);
            this.wzdWelcomePage.Controls.Add(this.label5);
            this.wzdWelcomePage.HelpButtonVisible = false;
            this.wzdWelcomePage.Location = new System.Drawing.Point(17, 76);
            this.wzdWelcomePage.Name = "wzdWelcomePage";
            this.wzdWelcomePage.PageCaption = "Welcome to the Allocator Wizard";
            this.wzdWelcomePage.PageDescription = "This wizard allocates growth to geographic areas based on desirability and capacit" +
    "y";
            this.wzdWelcomePage.Size = new System.Drawing.Size(710, 278);
            this.wzdWelcomePage.TabIndex = 0;
            // 
            // groupBox6
            // 
            this.groupBox6.Controls.Add(this.lstSubregionNames);
            this.groupBox6.Controls.Add(this.chkReallocate);
            this.groupBox6.Controls.Add(this.grpBoxSubregions);
            this.groupBox6.Controls.Add(this.grpBoxLandUses);
            this.groupBox6.Controls.Add(this.cmbSubregionAttribute);
            this.groupBox6.Controls.Add(this.lnkSubregions);
            this.groupBox6.Controls.Add(this.label4);
            this.groupBox6.Controls.Add(this.label1);
            this.groupBox6.Controls.Add(this.lblSubregionAttributes);
            this.groupBox6.Controls.Add(this.label3);
            this.groupBox6.Controls.Add(this.lnkAllocatorOptions);
            this.groupBox6.Controls.Add(this.chkVirtualParcels);
            this.groupBox6.Controls.Add(this.label2);
            this.groupBox6.Controls.Add(this.cmbAllocationLayers);
            this.groupBox6.Location = new System.Drawing.Point(18, 3);
            this.groupBox6.Name = "groupBox6";
            this.groupBox6.Size = new System.Drawing.Size(673, 254);
            this.groupBox6.TabIndex = 0;
            this.groupBox6.TabStop = false;
            this.groupBox6.Text = "Options";
            // 
            // lstSubregionNames
            // 
            this.lstSubregionNames.BackColor = System.Drawing.SystemColors.ControlLight;
            this.lstSubregionNames.Enabled = false;
            this.lstSubregionNames.FormattingEnabled = true;
            this.lstSubregionNames.Location = new System.Drawing.Point(462, 194);
            this.lstSubregionNames.Name = "lstSubregionNames";
            this.lstSubregionNames.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended;
            this.lstSubregionNames.Size = new System.Drawing.Size(202, 56);
            this.lstSubregionNames.TabIndex = 32;
            // 
            // chkReallocate
            // 
            this.chkReallocate.AutoSize = true;
            this.chkReallocate.Enabled = false;
            this.chkReallocate.Location = new System.Drawing.Point(11, 216);
            this.chkReallocate.Name = "chkReallocate";
            this.chkReallocate.Size = new System.Drawing.Size(189, 17);
            this.chkReallocate.TabIndex = 31;
            this.chkReallocate.Text = "Re-allocate to a specific subregion";
            this.chkReallocate.UseVisualStyleBackColor = true;
            this.chkReallocate.Click += new System.EventHandler(this.chkReallocate_Click);
            // 
            // grpBoxSubregions
            // 
            this.grpBoxSubregions.Controls.Add(this.rdNoSubregions);
            this.grpBoxSubregions.Controls.Add(this.rdUseSubregions);
            this.grpBoxSubregions.Location = new System.Drawing.Point(10, 160);
            this.grpBoxSubregions.Name = "grpBoxSubregions";
            this.grpBoxSubregions.Size = new System.Drawing.Size(328, 29);
            this.grpBoxSubregions.TabIndex = 4;
            this.grpBoxSubregions.TabStop = false;
            // 
            // rdNoSubregions
            // 
            this.rdNoSubregions.AutoSize = true;
            this.rdNoSubregions.Location = new System.Drawing.Point(6, 9);
            this.rdNoSubregions.Name = "rdNoSubregions";
            this.rdNoSubregions.Size = new System.Drawing.Size(131, 17);
            this.rdNoSubregions.TabIndex = 0;
            this.rdNoSubregions.Text = "Do not use subregions";
            this.rdNoSubregions.UseVisualStyleBackColor = true;
            // 
            // rdUseSubregions
            // 
            this.rdUseSubregions.AutoSize = true;
            this.rdUseSubregions.Location = new System.Drawing.Point(210, 8);
            this.rdUseSubregions.Name = "rdUseSubregions";
            this.rdUseSubregions.Size = new System.Drawing.Size(98, 17);
            this.rdUseSubregions.TabIndex = 1;
            this.rdUseSubregions.Text = "Use subregions";
            this.rdUseSubregions.UseVisualStyleBackColor = true;
            this.rdUseSubregions.CheckedChanged += new System.EventHandler(this.rdUseSubregions_CheckedChanged);
            // 
            // grpBoxLandUses
            // 
            this.grpBoxLandUses.Controls.Add(this.rdNotLuSpecific);
            this.grpBoxLandUses.Controls.Add(this.rdLuSpecific);
            this.grpBoxLandUses.Location = new System.Drawing.Point(11, 101);
            this.grpBoxLandUses.Name = "grpBoxLandUses";
            this.grpBoxLandUses.Size = new System.Drawing.Size(421, 30);
            this.grpBoxLandUses.TabIndex = 3;
            this.grpBoxLandUses.TabStop = false;
            // 
            // rdNotLuSpecific
            // 
            this.rdNotLuSpecific.AutoSize = true;
            this.rdNotLuSpecific.Location = new System.Drawing.Point(6, 7);
            this.rdNotLuSpecific.Name = "rdNotLuSpecific";
            this.rdNotLuSpecific.Size = new System.Drawing.Size(197, 17);
            this.rdNotLuSpecific.TabIndex = 0;
            this.rdNotLuSpecific.Text = "My allocation is not land use specific";
            this.rdNotLuSpecific.UseVisualStyleBackColor = true;
            this.rdNotLuSpecific.CheckedChanged += new System.EventHandler(this.rdNotLuSpecific_CheckedChanged);
            // 
            // rdLuSpecific
            // 
            this.rdLuSpecific.AutoSize = true;
            this.rdLuSpecific.Location = new System.Drawing.Point(218, 7);
            this.rdLuSpecific.Name = "rdLuSpecific";
            this.rdLuSpecific.Size = new System.Drawing.Size(179, 17);
            this.rdLuSpecific.TabIndex = 1;
            this.rdLuSpecific.Text = "My allocation is land use specific";
            this.rdLuSpecific.UseVisualStyleBackColor = true;
            // 
            // cmbSubregionAttribute
            // 
            this.cmbSubregionAttribute.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbSubregionAttribute.Enabled = false;
            this.cmbSubregionAttribute.FormattingEnabled = true;
            this.cmbSubregionAttribute.Location = new System.Drawing.Point(462, 167);
            this.cmbSubregionAttribute.Name = "cmbSubregionAttribute";
            this.cmbSubregionAttribute.Size = new System.Drawing.Size(202, 21);
            this.cmbSubregionAttribute.TabIndex = 6;
            this.cmbSubregionAttribute.SelectedIndexChanged += new System.EventHandler(this.cmbSubregionAttributes_SelectedIndexChanged);
            // 
            // lnkSubregions
            // 
            this.lnkSubregions.AutoSize = true;
            this.lnkSubregions.Location = new System.Drawing.Point(97, 141);
            this.lnkSubregions.Name = "lnkSubregions";
            this.lnkSubregions.Size = new System.Drawing.Size(111, 13);
            this.lnkSubregions.TabIndex = 5;
            this.lnkSubregions.TabStop = true;
            this.lnkSubregions.Text = "What are subregions?";
            this.lnkSubregions.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.lnkSubregions_LinkClicked);
            // 
            // label4
            // 
            this.label4.AutoSize = true;
            this.label4.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label4.Location = new System.Drawing.Point(7, 141);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(70, 13);
            this.label4.TabIndex = 27;
            this.label4.Text = "Subregions";
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label1.Location = new System.Drawing.Point(8, 34);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(98, 13);
            this.label1.TabIndex = 22;
            this.label1.Text = "Allocation Layer";
            // 
            // lblSubregionAttributes
            // 
            this.lblSubregionAttributes.AutoSize = true;
            this.lblSubregionAttributes.Enabled = false;
            this.lblSubregionAttributes.Location = new System.Drawing.Point(477, 131);
            this.lblSubregionAttributes.Name = "lblSubregionAttributes";
            this.lblSubregionAttributes.Size = new System.Drawing.Size(176, 26);
            this.lblSubregionAttributes.TabIndex = 30;
            this.lblSubregionAttributes.Text = "Attribute in the Allocation Layer \r\ngiving  subregion names or numbers";
            // 
            // label3
            // 
            this.label3.AutoSize = true;
            this.label3.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label3.Location = new System.Drawing.Point(7, 82);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(67, 13);
            this.label3.TabIndex = 26;
            this.label3.Text = "Land Uses";
            // 
            // lnkAllocatorOptions
            // 
            this.lnkAllocatorOptions.AutoSize = true;
            this.lnkAllocatorOptions.Location = new System.Drawing.Point(511, 11);
            this.lnkAllocatorOptions.Name = "lnkAllocatorOptions";
            this.lnkAllocatorOptions.Size = new System.Drawing.Size(154, 13);
            this.lnkAllocatorOptions.TabIndex = 1;
            this.lnkAllocatorOptions.TabStop = true;
            this.lnkAllocatorOptions.Text = "What options should I choose?";
            this.lnkAllocatorOptions.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.lnkAllocatorOptions_LinkClicked);
            // 
            // chkVirtualParcels
            // 
            this.chkVirtualParcels.AutoSize = true;
            this.chkVirtualParcels.Location = new System.Drawing.Point(10, 58);
            this.chkVirtualParcels.Name = "chkVirtualParcels";
            this.chkVirtualParcels.Size = new System.Drawing.Size(401, 17);
            this.chkVirtualParcels.TabIndex = 2;
            this.chkVirtualParcels.Text = "My allocation layer has large features that support multiple land uses (e.g. TAZs" +
    ")";
            this.chkVirtualParcels.UseVisualStyleBackColor = true;
            this.chkVirtualParcels.CheckedChanged += new System.EventHandler(this.chkVirtualParcels_CheckedChanged);
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Location = new System.Drawing.Point(163, 34);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(239, 13);
            this.label2.TabIndex = 23;
            this.label2.Text = "Select the layer to which growth will be allocated.";
            // 
            // cmbAllocationLayers
            // 
            this.cmbAllocationLayers.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbAllocationLayers.DropDownWidth = 202;
            this.cmbAllocationLayers.FormattingEnabled = true;
            this.cmbAllocationLayers.Location = new System.Drawing.Point(463, 31);
            this.cmbAllocationLayers.Name = "cmbAllocationLayers";
            this.cmbAllocationLayers.Size = new System.Drawing.Size(202, 21);
            this.cmbAllocationLayers.TabIndex = 0;
            this.cmbAllocationLayers.SelectedIndexChanged += new System.EventHandler(this.cmbAllocationLayers_SelectedIndexChanged);
            // 
            // grpBoxTableSetup
            // 
            this.grpBoxTableSetup.Controls.Add(this.rdNoTables);
            this.grpBoxTableSetup.Controls.Add(this.rdUseTables);
            this.grpBoxTableSetup.Location = new System.Drawing.Point(480, 247);
            this.grpBoxTableSetup.Name = "grpBoxTableSetup";
            this.grpBoxTableSetup.Size = new System.Drawing.Size(125, 30);
            this.grpBoxTableSetup.TabIndex = 21;
            this.grpBoxTableSetup.TabStop = false;
            this.grpBoxTableSetup.Visible = false;
            // 
            // rdNoTables
            // 
            this.rdNoTables.AutoSize = true;
            this.rdNoTables.Location = new System.Drawing.Point(6, 11);
            this.rdNoTables.Name = "rdNoTables";
            this.rdNoTables.Size = new System.Drawing.Size(39, 17);
            this.rdNoTables.TabIndex = 0;
            this.rdNoTables.Text = "No";
            this.rdNoTables.UseVisualStyleBackColor = true;
            this.rdNoTables.Visible = false;
            // 
            // rdUseTables
            // 
            this.rdUseTables.AutoSize = true;
            this.rdUseTables.Location = new System.Drawing.Point(72, 11);
            this.rdUseTables.Name = "rdUseTables";
            this.rdUseTables.Size = new System.Drawing.Size(43, 17);
            this.rdUseTables.TabIndex = 1;
            this.rdUseTables.Text = "Yes";
            this.rdUseTables.UseVisualStyleBackColor = true;
            this.rdUseTables.Visible = false;
            this.rdUseTables.CheckedChanged += new System.EventHandler(this.rdUseTables_CheckedChanged);
            // 
            // label6
            // 
            this.label6.AutoSize = true;
            this.label6.Location = new System.Drawing.Point(242, 260);
            this.label6.Name = "label6";
            this.label6.Size = new System.Drawing.Size(180, 13);
            this.label6.TabIndex = 1;
            this.label6.Text = "Do you want to use tables for setup?";
            this.label6.Visible = false;
            // 
            // label5
            // 
            this.label5.AutoSize = true;
            this.label5.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label5.Location = new System.Drawing.Point(24, 260);
            this.label5.Name = "label5";
            this.label5.Size = new System.Drawing.Size(143, 13);
            this.label5.TabIndex = 13;
            this.label5.Text = "Table setup (Advanced)";
            this.label5.Visible = false;
            // 
            // wzdCapacityPage
            // 
            this.wzdCapacityPage.Controls.Add(this.label9);
            this.wzdCapacityPage.Controls.Add(this.lnkCapacityAttributes1);
            this.wzdCapacityPage.Controls.Add(this.cmbCapacityAttribute);
            this.wzdCapacityPage.Controls.Add(this.label8);
            this.wzdCapacityPage.HelpButtonVisible = false;
            this.wzdCapacityPage.Location = new System.Drawing.Point(17, 76);
            this.wzdCapacityPage.Name = "wzdCapacityPage";
            this.wzdCapacityPage.PageCaption = "Capacity";
            this.wzdCapacityPage.PageDescription = "Provide information about the development capacity of your land.";
            this.wzdCapacityPage.Size = new System.Drawing.Size(710, 278);
            this.wzdCapacityPage.TabIndex = 18;
            // 
            // label9
            // 
            this.label9.AutoSize = true;
            this.label9.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label9.Location = new System.Drawing.Point(338, 92);
            this.label9.Name = "label9";
            this.label9.Size = new System.Drawing.Size(112, 13);
            this.label9.TabIndex = 3;
            this.label9.Text = "Capacity Attribute:";
            // 
            // lnkCapacityAttributes1
            // 
            this.lnkCapacityAttributes1.AutoSize = true;
            this.lnkCapacityAttributes1.Location = new System.Drawing.Point(511, 6);
            this.lnkCapacityAttributes1.Name = "lnkCapacityAttributes1";
            this.lnkCapacityAttributes1.Size = new System.Drawing.Size(178, 13);
            this.lnkCapacityAttributes1.TabIndex = 2;
            this.lnkCapacityAttributes1.TabStop = true;
            this.lnkCapacityAttributes1.Text = "How do I create capacity attributes?";
            this.lnkCapacityAttributes1.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.lnkCapacityAttributes1_LinkClicked);
            // 
            // cmbCapacityAttribute
            // 
            this.cmbCapacityAttribute.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbCapacityAttribute.FormattingEnabled = true;
            this.cmbCapacityAttribute.Location = new System.Drawing.Point(455, 89);
            this.cmbCapacityAttribute.Name = "cmbCapacityAttribute";
            this.cmbCapacityAttribute.Size = new System.Drawing.Size(220, 21);
            this.cmbCapacityAttribute.TabIndex = 1;
            // 
            // label8
            // 
            this.label8.AutoSize = true;
            this.label8.Location = new System.Drawing.Point(3, 34);
            this.label8.Name = "label8";
            this.label8.Size = new System.Drawing.Size(444, 13);
            this.label8.TabIndex = 0;
            this.label8.Text = "Specify the name of the attribute in your Allocation Layer that gives its developm" +
    "ent capacity.";
            // 
            // wzdCapacityLuSubregionsPage
            // 
            this.wzdCapacityLuSubregionsPage.Controls.Add(this.lnkLargeFeatsCompete);
            this.wzdCapacityLuSubregionsPage.Controls.Add(this.chkLargeFeatsCompete);
            this.wzdCapacityLuSubregionsPage.Controls.Add(this.dgCapacityAttributes);
            this.wzdCapacityLuSubregionsPage.Controls.Add(this.lnkCapacityAttributes2);
            this.wzdCapacityLuSubregionsPage.Controls.Add(this.label54);
            this.wzdCapacityLuSubregionsPage.HelpButtonVisible = false;
            this.wzdCapacityLuSubregionsPage.Location = new System.Drawing.Point(17, 76);
            this.wzdCapacityLuSubregionsPage.Name = "wzdCapacityLuSubregionsPage";
            this.wzdCapacityLuSubregionsPage.PageCaption = "Capacity";
            this.wzdCapacityLuSubregionsPage.PageDescription = "Provide information about the development capacity of your land.";
            this.wzdCapacityLuSubregionsPage.Size = new System.Drawing.Size(710, 278);
            this.wzdCapacityLuSubregionsPage.TabIndex = 0;
            // 
            // lnkLargeFeatsCompete
            // 
            this.lnkLargeFeatsCompete.AutoSize = true;
            this.lnkLargeFeatsCompete.Location = new System.Drawing.Point(512, 256);
            this.lnkLargeFeatsCompete.Name = "lnkLargeFeatsCompete";
            this.lnkLargeFeatsCompete.Size = new System.Drawing.Size(85, 13);
            this.lnkLargeFeatsCompete.TabIndex = 4;
            this.lnkLargeFeatsCompete.TabStop = true;
            this.lnkLargeFeatsCompete.Text = "Does this apply?";
            this.lnkLargeFeatsCompete.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.lnkLargeFeatsCompete_LinkClicked);
            // 
            // chkLargeFeatsCompete
            // 
            this.chkLargeFeatsCompete.AutoSize = true;
            this.chkLargeFeatsCompete.Location = new System.Drawing.Point(17, 255);
            this.chkLargeFeatsCompete.Name = "chkLargeFeatsCompete";
            this.chkLargeFeatsCompete.Size = new System.Drawing.Size(463, 17);
            this.chkLargeFeatsCompete.TabIndex = 3;
            this.chkLargeFeatsCompete.Text = "Capacity is based on use of features\' entire buildable area, and land uses compet" +
    "e for space.";
            this.chkLargeFeatsCompete.UseVisualStyleBackColor = true;
            // 
            // dgCapacityAttributes
            // 
            this.dgCapacityAttributes.AllowUserToAddRows = false;
            this.dgCapacityAttributes.AllowUserToDeleteRows = false;
            this.dgCapacityAttributes.AllowUserToResizeRows = false;
            dataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText;
            dataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dgCapacityAttributes.ColumnHeadersDefaultCellStyle = dataGridViewCellStyle1;
            this.dgCapacityAttributes.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgCapacityAttributes.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.CapTableLandUsesColumn,
            this.CapTableCapacityAttributeColumn});
            dataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window;
            dataGridViewCellStyle2.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText;
            dataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
            this.dgCapacityAttributes.DefaultCellStyle = dataGridViewCellStyle2;
            this.dgCapacityAttributes.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter;
            this.dgCapacityAttributes.Location = new System.Drawing.Point(17, 69);
            this.dgCapacityAttributes.Name = "dgCapacityAttributes";
            dataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle3.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText;
            dataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dgCapacityAttributes.RowHeadersDefaultCellStyle = dataGridViewCellStyle3;
            this.dgCapacityAttributes.RowHeadersVisible = false;
            this.dgCapacityAttributes.Size = new System.Drawing.Size(467, 175);
            this.dgCapacityAttributes.TabIndex = 1;
            this.dgCapacityAttributes.EditingControlShowing += new System.Windows.Forms.DataGridViewEditingControlShowingEventHandler(this.dgCapacityAttributes_EditingControlShowing);
            // 
            // CapTableLandUsesColumn
            // 
            this.CapTableLandUsesColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.CapTableLandUsesColumn.HeaderText = "Land Uses";
            this.CapTableLandUsesColumn.Name = "CapTableLandUsesColumn";
            this.CapTableLandUsesColumn.ReadOnly = true;
            // 
            // CapTableCapacityAttributeColumn
            // 
            this.CapTableCapacityAttributeColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.CapTableCapacityAttributeColumn.DisplayStyle = System.Windows.Forms.DataGridViewComboBoxDisplayStyle.ComboBox;
            this.CapTableCapacityAttributeColumn.HeaderText = "Capacity Attribute";
            this.CapTableCapacityAttributeColumn.Name = "CapTableCapacityAttributeColumn";
            this.CapTableCapacityAttributeColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            // 
            // lnkCapacityAttributes2
            // 
            this.lnkCapacityAttributes2.AutoSize = true;
            this.lnkCapacityAttributes2.Location = new System.Drawing.Point(512, 13);
            this.lnkCapacityAttributes2.Name = "lnkCapacityAttributes2";
            this.lnkCapacityAttributes2.Size = new System.Drawing.Size(178, 13);
            this.lnkCapacityAttributes2.TabIndex = 2;
            this.lnkCapacityAttributes2.TabStop = true;
            this.lnkCapacityAttributes2.Text = "How do I create capacity attributes?";
            this.lnkCapacityAttributes2.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.lnkCapacityAttributes2_LinkClicked);
            // 
            // label54
            // 
            this.label54.AutoSize = true;
            this.label54.Location = new System.Drawing.Point(14, 43);
            this.label54.Name = "label54";
            this.label54.Size = new System.Drawing.Size(470, 13);
            this.label54.TabIndex = 0;
            this.label54.Text = "Specify the name of the attributes in your Allocation Layer that give the capacit" +
    "y for each land use.";
            // 
            // wzdTableSetupPage
            // 
            this.wzdTableSetupPage.Controls.Add(this.chkAllocatorAssignsLandUses);
            this.wzdTableSetupPage.Controls.Add(this.cmbRandomnessFactor);
            this.wzdTableSetupPage.Controls.Add(this.label46);
            this.wzdTableSetupPage.Controls.Add(this.label45);
            this.wzdTableSetupPage.Controls.Add(this.cmbAggregationTable);
            this.wzdTableSetupPage.Controls.Add(this.cmbGrowthTable);
            this.wzdTableSetupPage.Controls.Add(this.cmbDesirabilityTable);
            this.wzdTableSetupPage.Controls.Add(this.cmbCapacityTable);
            this.wzdTableSetupPage.Controls.Add(this.cmbLandUseTable);
            this.wzdTableSetupPage.Controls.Add(this.chkAggregateLUsTables);
            this.wzdTableSetupPage.Controls.Add(this.label18);
            this.wzdTableSetupPage.Controls.Add(this.label17);
            this.wzdTableSetupPage.Controls.Add(this.label16);
            this.wzdTableSetupPage.Controls.Add(this.label15);
            this.wzdTableSetupPage.Controls.Add(this.label14);
            this.wzdTableSetupPage.Controls.Add(this.label13);
            this.wzdTableSetupPage.Controls.Add(this.label12);
            this.wzdTableSetupPage.Controls.Add(this.label11);
            this.wzdTableSetupPage.Controls.Add(this.lnkTableFormats1);
            this.wzdTableSetupPage.Controls.Add(this.label10);
            this.wzdTableSetupPage.HelpButtonVisible = false;
            this.wzdTableSetupPage.Location = new System.Drawing.Point(17, 76);
            this.wzdTableSetupPage.Name = "wzdTableSetupPage";
            this.wzdTableSetupPage.PageCaption = "Table Setup (Advanced)";
            this.wzdTableSetupPage.PageDescription = "Instead of using the regular wizard you can point to tables you have set up to con" +
    "rol most parameters.";
            this.wzdTableSetupPage.Size = new System.Drawing.Size(710, 278);
            this.wzdTableSetupPage.TabIndex = 19;
            // 
            // chkAllocatorAssignsLandUses
            // 
            this.chkAllocatorAssignsLandUses.AutoSize = true;
            this.chkAllocatorAssignsLandUses.Enabled = false;
            this.chkAllocatorAssignsLandUses.Location = new System.Drawing.Point(164, 85);
            this.chkAllocatorAssignsLandUses.Name = "chkAllocatorAssignsLandUses";
            this.chkAllocatorAssignsLandUses.Size = new System.Drawing.Size(173, 17);
            this.chkAllocatorAssignsLandUses.TabIndex = 1;
            this.chkAllocatorAssignsLandUses.Text = "Let Allocator Assign Land Uses";
            this.chkAllocatorAssignsLandUses.UseVisualStyleBackColor = true;
            this.chkAllocatorAssignsLandUses.CheckedChanged += new System.EventHandler(this.chkAllocatorAssignsLandUses_CheckedChanged);
            // 
            // cmbRandomnessFactor
            // 
            this.cmbRandomnessFactor.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbRandomnessFactor.DropDownWidth = 220;
            this.cmbRandomnessFactor.FormattingEnabled = true;
            this.cmbRandomnessFactor.Location = new System.Drawing.Point(537, 184);
            this.cmbRandomnessFactor.Name = "cmbRandomnessFactor";
            this.cmbRandomnessFactor.Size = new System.Drawing.Size(170, 21);
            this.cmbRandomnessFactor.TabIndex = 4;
            // 
            // label46
            // 
            this.label46.AutoSize = true;
            this.label46.Location = new System.Drawing.Point(141, 187);
            this.label46.Name = "label46";
            this.label46.Size = new System.Drawing.Size(366, 13);
            this.label46.TabIndex = 17;
            this.label46.Text = "Provides a factor to adjust desirability between strict order and random order.";
            // 
            // label45
            // 
            this.label45.AutoSize = true;
            this.label45.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label45.Location = new System.Drawing.Point(16, 187);
            this.label45.Name = "label45";
            this.label45.Size = new System.Drawing.Size(119, 13);
            this.label45.TabIndex = 16;
            this.label45.Text = "Randomness Factor";
            // 
            // cmbAggregationTable
            // 
            this.cmbAggregationTable.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbAggregationTable.DropDownWidth = 220;
            this.cmbAggregationTable.Enabled = false;
            this.cmbAggregationTable.FormattingEnabled = true;
            this.cmbAggregationTable.Location = new System.Drawing.Point(537, 249);
            this.cmbAggregationTable.Name = "cmbAggregationTable";
            this.cmbAggregationTable.Size = new System.Drawing.Size(170, 21);
            this.cmbAggregationTable.TabIndex = 6;
            // 
            // cmbGrowthTable
            // 
            this.cmbGrowthTable.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbGrowthTable.DropDownWidth = 220;
            this.cmbGrowthTable.FormattingEnabled = true;
            this.cmbGrowthTable.Location = new System.Drawing.Point(537, 217);
            this.cmbGrowthTable.Name = "cmbGrowthTable";
            this.cmbGrowthTable.Size = new System.Drawing.Size(170, 21);
            this.cmbGrowthTable.TabIndex = 5;
            // 
            // cmbDesirabilityTable
            // 
            this.cmbDesirabilityTable.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbDesirabilityTable.DropDownWidth = 220;
            this.cmbDesirabilityTable.FormattingEnabled = true;
            this.cmbDesirabilityTable.Location = new System.Drawing.Point(537, 150);
            this.cmbDesirabilityTable.Name = "cmbDesirabilityTable";
            this.cmbDesirabilityTable.Size = new System.Drawing.Size(170, 21);
            this.cmbDesirabilityTable.TabIndex = 3;
            // 
            // cmbCapacityTable
            // 
            this.cmbCapacityTable.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbCapacityTable.DropDownWidth = 220;
            this.cmbCapacityTable.FormattingEnabled = true;
            this.cmbCapacityTable.Location = new System.Drawing.Point(537, 116);
            this.cmbCapacityTable.Name = "cmbCapacityTable";
            this.cmbCapacityTable.Size = new System.Drawing.Size(170, 21);
            this.cmbCapacityTable.TabIndex = 2;
            // 
            // cmbLandUseTable
            // 
            this.cmbLandUseTable.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbLandUseTable.DropDownWidth = 220;
            this.cmbLandUseTable.FormattingEnabled = true;
            this.cmbLandUseTable.Location = new System.Drawing.Point(537, 54);
            this.cmbLandUseTable.Name = "cmbLandUseTable";
            this.cmbLandUseTable.Size = new System.Drawing.Size(170, 21);
            this.cmbLandUseTable.TabIndex = 0;
            // 
            // chkAggregateLUsTables
            // 
            this.chkAggregateLUsTables.AutoSize = true;
            this.chkAggregateLUsTables.Location = new System.Drawing.Point(164, 249);
            this.chkAggregateLUsTables.Name = "chkAggregateLUsTables";
            this.chkAggregateLUsTables.Size = new System.Drawing.Size(251, 17);
            this.chkAggregateLUsTables.TabIndex = 7;
            this.chkAggregateLUsTables.Text = "Aggregated residential and commercial amounts";
            this.chkAggregateLUsTables.UseVisualStyleBackColor = true;
            this.chkAggregateLUsTables.CheckedChanged += new System.EventHandler(this.chkAggregateLUs_CheckedChanged);
            // 
            // label18
            // 
            this.label18.AutoSize = true;
            this.label18.Location = new System.Drawing.Point(141, 217);
            this.label18.Name = "label18";
            this.label18.Size = new System.Drawing.Size(355, 13);
            this.label18.TabIndex = 9;
            this.label18.Text = "Provides growth amounts for each target type (e.g. land use or subregion).";
            // 
            // label17
            // 
            this.label17.AutoSize = true;
            this.label17.Location = new System.Drawing.Point(141, 150);
            this.label17.Name = "label17";
            this.label17.Size = new System.Drawing.Size(339, 13);
            this.label17.TabIndex = 8;
            this.label17.Text = "Provides information about the desirability field(s) in the allocation layer.";
            // 
            // label16
            // 
            this.label16.AutoSize = true;
            this.label16.Location = new System.Drawing.Point(141, 116);
            this.label16.Name = "label16";
            this.label16.Size = new System.Drawing.Size(331, 13);
            this.label16.TabIndex = 7;
            this.label16.Text = "Provides information about the capacity field(s) in the allocation layer.";
            // 
            // label15
            // 
            this.label15.AutoSize = true;
            this.label15.Location = new System.Drawing.Point(141, 56);
            this.label15.Name = "label15";
            this.label15.Size = new System.Drawing.Size(334, 13);
            this.label15.TabIndex = 6;
            this.label15.Text = "Provides information about land uses to include and their short codes.";
            // 
            // label14
            // 
            this.label14.AutoSize = true;
            this.label14.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label14.Location = new System.Drawing.Point(16, 217);
            this.label14.Name = "label14";
            this.label14.Size = new System.Drawing.Size(83, 13);
            this.label14.TabIndex = 5;
            this.label14.Text = "Growth Table";
            // 
            // label13
            // 
            this.label13.AutoSize = true;
            this.label13.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label13.Location = new System.Drawing.Point(16, 150);
            this.label13.Name = "label13";
            this.label13.Size = new System.Drawing.Size(105, 13);
            this.label13.TabIndex = 4;
            this.label13.Text = "Desirability Table";
            // 
            // label12
            // 
            this.label12.AutoSize = true;
            this.label12.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label12.Location = new System.Drawing.Point(16, 116);
            this.label12.Name = "label12";
            this.label12.Size = new System.Drawing.Size(92, 13);
            this.label12.TabIndex = 3;
            this.label12.Text = "Capacity Table";
            // 
            // label11
            // 
            this.label11.AutoSize = true;
            this.label11.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label11.Location = new System.Drawing.Point(16, 56);
            this.label11.Name = "label11";
            this.label11.Size = new System.Drawing.Size(97, 13);
            this.label11.TabIndex = 2;
            this.label11.Text = "Land Use Table";
            // 
            // lnkTableFormats1
            // 
            this.lnkTableFormats1.AutoSize = true;
            this.lnkTableFormats1.Location = new System.Drawing.Point(263, 18);
            this.lnkTableFormats1.Name = "lnkTableFormats1";
            this.lnkTableFormats1.Size = new System.Drawing.Size(29, 13);
            this.lnkTableFormats1.TabIndex = 8;
            this.lnkTableFormats1.TabStop = true;
            this.lnkTableFormats1.Text = "Help";
            this.lnkTableFormats1.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.lnkTableFormats1_LinkClicked);
            // 
            // label10
            // 
            this.label10.AutoSize = true;
            this.label10.Location = new System.Drawing.Point(24, 18);
            this.label10.Name = "label10";
            this.label10.Size = new System.Drawing.Size(230, 13);
            this.label10.TabIndex = 0;
            this.label10.Text = "Note: Tables require very specific formats.  See";
            // 
            // wzdDesirabilityPage
            // 
            this.wzdDesirabilityPage.Controls.Add(this.lnkDesirabilityAttributes);
            this.wzdDesirabilityPage.Controls.Add(this.groupBox10);
            this.wzdDesirabilityPage.Controls.Add(this.label37);
            this.wzdDesirabilityPage.Controls.Add(this.cmbDesirabilityAttribute);
            this.wzdDesirabilityPage.Controls.Add(this.pctDesInfo);
            this.wzdDesirabilityPage.Controls.Add(this.label36);
            this.wzdDesirabilityPage.Controls.Add(this.label35);
            this.wzdDesirabilityPage.HelpButtonVisible = false;
            this.wzdDesirabilityPage.Location = new System.Drawing.Point(17, 76);
            this.wzdDesirabilityPage.Name = "wzdDesirabilityPage";
            this.wzdDesirabilityPage.PageCaption = "Desirability";
            this.wzdDesirabilityPage.PageDescription = "Provide information about the development desirability of your land.";
            this.wzdDesirabilityPage.Size = new System.Drawing.Size(710, 278);
            this.wzdDesirabilityPage.TabIndex = 0;
            // 
            // lnkDesirabilityAttributes
            // 
            this.lnkDesirabilityAttributes.AutoSize = true;
            this.lnkDesirabilityAttributes.Location = new System.Drawing.Point(499, 9);
            this.lnkDesirabilityAttributes.Name = "lnkDesirabilityAttributes";
            this.lnkDesirabilityAttributes.Size = new System.Drawing.Size(186, 13);
            this.lnkDesirabilityAttributes.TabIndex = 1;
            this.lnkDesirabilityAttributes.TabStop = true;
            this.lnkDesirabilityAttributes.Text = "How do I create desirability attributes?";
            this.lnkDesirabilityAttributes.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.lnkDesirabilityAttributes_LinkClicked);
            // 
            // groupBox10
            // 
            this.groupBox10.Controls.Add(this.label42);
            this.groupBox10.Controls.Add(this.label41);
            this.groupBox10.Controls.Add(this.lnkRandomness);
            this.groupBox10.Controls.Add(this.lnkStrictDes);
            this.groupBox10.Controls.Add(this.label40);
            this.groupBox10.Controls.Add(this.label39);
            this.groupBox10.Controls.Add(this.label38);
            this.groupBox10.Controls.Add(this.trkRandomness);
            this.groupBox10.Location = new System.Drawing.Point(19, 124);
            this.groupBox10.Name = "groupBox10";
            this.groupBox10.Size = new System.Drawing.Size(676, 142);
            this.groupBox10.TabIndex = 1;
            this.groupBox10.TabStop = false;
            this.groupBox10.Text = "Randomness";
            // 
            // label42
            // 
            this.label42.AutoSize = true;
            this.label42.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label42.Location = new System.Drawing.Point(559, 75);
            this.label42.Name = "label42";
            this.label42.Size = new System.Drawing.Size(88, 13);
            this.label42.TabIndex = 7;
            this.label42.Text = "Random Order";
            // 
            // label41
            // 
            this.label41.AutoSize = true;
            this.label41.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label41.Location = new System.Drawing.Point(35, 75);
            this.label41.Name = "label41";
            this.label41.Size = new System.Drawing.Size(138, 13);
            this.label41.TabIndex = 6;
            this.label41.Text = "Strict Desirability Order";
            // 
            // lnkRandomness
            // 
            this.lnkRandomness.AutoSize = true;
            this.lnkRandomness.Location = new System.Drawing.Point(501, 107);
            this.lnkRandomness.Name = "lnkRandomness";
            this.lnkRandomness.Size = new System.Drawing.Size(142, 26);
            this.lnkRandomness.TabIndex = 2;
            this.lnkRandomness.TabStop = true;
            this.lnkRandomness.Text = "How do I make randomness \r\ndifferent in other scenarios?";
            this.lnkRandomness.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.lnkRandomness_LinkClicked);
            // 
            // lnkStrictDes
            // 
            this.lnkStrictDes.AutoSize = true;
            this.lnkStrictDes.Location = new System.Drawing.Point(35, 107);
            this.lnkStrictDes.Name = "lnkStrictDes";
            this.lnkStrictDes.Size = new System.Drawing.Size(183, 26);
            this.lnkStrictDes.TabIndex = 1;
            this.lnkStrictDes.TabStop = true;
            this.lnkStrictDes.Text = "What is the difference between strict \r\ndesirability order and random order?";
            this.lnkStrictDes.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.lnkStrictDes_LinkClicked);
            // 
            // label40
            // 
            this.label40.AutoSize = true;
            this.label40.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label40.Location = new System.Drawing.Point(624, 18);
            this.label40.Name = "label40";
            this.label40.Size = new System.Drawing.Size(21, 13);
            this.label40.TabIndex = 3;
            this.label40.Text = "10";
            // 
            // label39
            // 
            this.label39.AutoSize = true;
            this.label39.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label39.Location = new System.Drawing.Point(331, 18);
            this.label39.Name = "label39";
            this.label39.Size = new System.Drawing.Size(14, 13);
            this.label39.TabIndex = 2;
            this.label39.Text = "5";
            // 
            // label38
            // 
            this.label38.AutoSize = true;
            this.label38.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label38.Location = new System.Drawing.Point(35, 18);
            this.label38.Name = "label38";
            this.label38.Size = new System.Drawing.Size(14, 13);
            this.label38.TabIndex = 1;
            this.label38.Text = "0";
            // 
            // trkRandomness
            // 
            this.trkRandomness.LargeChange = 1;
            this.trkRandomness.Location = new System.Drawing.Point(26, 37);
            this.trkRandomness.Name = "trkRandomness";
            this.trkRandomness.Size = new System.Drawing.Size(620, 45);
            this.trkRandomness.TabIndex = 0;
            this.trkRandomness.TickStyle = System.Windows.Forms.TickStyle.TopLeft;
            // 
            // label37
            // 
            this.label37.AutoSize = true;
            this.label37.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label37.Location = new System.Drawing.Point(394, 45);
            this.label37.Name = "label37";
            this.label37.Size = new System.Drawing.Size(69, 13);
            this.label37.TabIndex = 4;
            this.label37.Text = "Desirability";
            // 
            // cmbDesirabilityAttribute
            // 
            this.cmbDesirabilityAttribute.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbDesirabilityAttribute.FormattingEnabled = true;
            this.cmbDesirabilityAttribute.Location = new System.Drawing.Point(482, 42);
            this.cmbDesirabilityAttribute.Name = "cmbDesirabilityAttribute";
            this.cmbDesirabilityAttribute.Size = new System.Drawing.Size(213, 21);
            this.cmbDesirabilityAttribute.TabIndex = 0;
            // 
            // pctDesInfo
            // 
            this.pctDesInfo.Image = ((System.Drawing.Image)(resources.GetObject("pctDesInfo.Image")));
            this.pctDesInfo.Location = new System.Drawing.Point(430, 86);
            this.pctDesInfo.Name = "pctDesInfo";
            this.pctDesInfo.Size = new System.Drawing.Size(27, 24);
            this.pctDesInfo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage;
            this.pctDesInfo.TabIndex = 2;
            this.pctDesInfo.TabStop = false;
            // 
            // label36
            // 
            this.label36.AutoSize = true;
            this.label36.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label36.Location = new System.Drawing.Point(463, 86);
            this.label36.Name = "label36";
            this.label36.Size = new System.Drawing.Size(232, 26);
            this.label36.TabIndex = 1;
            this.label36.Text = "Desirability attribute must be normalized\r\n and be scaled between 0 and 100.";
            // 
            // label35
            // 
            this.label35.AutoSize = true;
            this.label35.Location = new System.Drawing.Point(42, 35);
            this.label35.Name = "label35";
            this.label35.Size = new System.Drawing.Size(272, 39);
            this.label35.TabIndex = 0;
            this.label35.Text = "Specify the name of the attribute in your Allocation Layer\r\nthat gives its develo" +
    "pment desirability.  Higher numbers \r\nare considered more desirable.  ";
            // 
            // wzdDesirabilityLuSubregionsPage
            // 
            this.wzdDesirabilityLuSubregionsPage.Controls.Add(this.dgDesirabilityAttributes);
            this.wzdDesirabilityLuSubregionsPage.Controls.Add(this.lnkDesAttrLuSubs);
            this.wzdDesirabilityLuSubregionsPage.Controls.Add(this.groupBox12);
            this.wzdDesirabilityLuSubregionsPage.Controls.Add(this.label60);
            this.wzdDesirabilityLuSubregionsPage.HelpButtonVisible = false;
            this.wzdDesirabilityLuSubregionsPage.Location = new System.Drawing.Point(17, 76);
            this.wzdDesirabilityLuSubregionsPage.Name = "wzdDesirabilityLuSubregionsPage";
            this.wzdDesirabilityLuSubregionsPage.PageCaption = "Desirability";
            this.wzdDesirabilityLuSubregionsPage.PageDescription = "Provide information about the development desirability of your land.";
            this.wzdDesirabilityLuSubregionsPage.Size = new System.Drawing.Size(710, 278);
            this.wzdDesirabilityLuSubregionsPage.TabIndex = 0;
            // 
            // dgDesirabilityAttributes
            // 
            this.dgDesirabilityAttributes.AllowUserToAddRows = false;
            this.dgDesirabilityAttributes.AllowUserToDeleteRows = false;
            this.dgDesirabilityAttributes.AllowUserToResizeRows = false;
            dataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle4.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.WindowText;
            dataGridViewCellStyle4.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dgDesirabilityAttributes.ColumnHeadersDefaultCellStyle = dataGridViewCellStyle4;
            this.dgDesirabilityAttributes.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgDesirabilityAttributes.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.DesTableLandUsesColumn,
            this.DesTableDesAttributeColumn});
            dataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle5.BackColor = System.Drawing.SystemColors.Window;
            dataGridViewCellStyle5.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle5.ForeColor = System.Drawing.SystemColors.ControlText;
            dataGridViewCellStyle5.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle5.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle5.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
            this.dgDesirabilityAttributes.DefaultCellStyle = dataGridViewCellStyle5;
            this.dgDesirabilityAttributes.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter;
            this.dgDesirabilityAttributes.Location = new System.Drawing.Point(298, 27);
            this.dgDesirabilityAttributes.Name = "dgDesirabilityAttributes";
            dataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle6.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle6.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle6.ForeColor = System.Drawing.SystemColors.WindowText;
            dataGridViewCellStyle6.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle6.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle6.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dgDesirabilityAttributes.RowHeadersDefaultCellStyle = dataGridViewCellStyle6;
            this.dgDesirabilityAttributes.RowHeadersVisible = false;
            this.dgDesirabilityAttributes.Size = new System.Drawing.Size(399, 118);
            this.dgDesirabilityAttributes.TabIndex = 0;
            this.dgDesirabilityAttributes.EditingControlShowing += new System.Windows.Forms.DataGridViewEditingControlShowingEventHandler(this.dgDesirabilityAttributes_EditingControlShowing);
            // 
            // DesTableLandUsesColumn
            // 
            this.DesTableLandUsesColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.DesTableLandUsesColumn.HeaderText = "Land Uses";
            this.DesTableLandUsesColumn.Name = "DesTableLandUsesColumn";
            this.DesTableLandUsesColumn.ReadOnly = true;
            // 
            // DesTableDesAttributeColumn
            // 
            this.DesTableDesAttributeColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.DesTableDesAttributeColumn.DisplayStyle = System.Windows.Forms.DataGridViewComboBoxDisplayStyle.ComboBox;
            this.DesTableDesAttributeColumn.HeaderText = "Desirability Attribute";
            this.DesTableDesAttributeColumn.Name = "DesTableDesAttributeColumn";
            this.DesTableDesAttributeColumn.Resizable = System.Windows.Forms.DataGridViewTriState.True;
            this.DesTableDesAttributeColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            // 
            // lnkDesAttrLuSubs
            // 
            this.lnkDesAttrLuSubs.AutoSize = true;
            this.lnkDesAttrLuSubs.Location = new System.Drawing.Point(497, 4);
            this.lnkDesAttrLuSubs.Name = "lnkDesAttrLuSubs";
            this.lnkDesAttrLuSubs.Size = new System.Drawing.Size(186, 13);
            this.lnkDesAttrLuSubs.TabIndex = 1;
            this.lnkDesAttrLuSubs.TabStop = true;
            this.lnkDesAttrLuSubs.Text = "How do I create desirability attributes?";
            this.lnkDesAttrLuSubs.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.lnkDesirabilityAttributes_LinkClicked);
            // 
            // groupBox12
            // 
            this.groupBox12.Controls.Add(this.label56);
            this.groupBox12.Controls.Add(this.label55);
            this.groupBox12.Controls.Add(this.lnkRandScenariosLuSubs);
            this.groupBox12.Controls.Add(this.lnkRandLuSubs);
            this.groupBox12.Controls.Add(this.label57);
            this.groupBox12.Controls.Add(this.label58);
            this.groupBox12.Controls.Add(this.label59);
            this.groupBox12.Controls.Add(this.trkRandomnessLuSubs);
            this.groupBox12.Location = new System.Drawing.Point(7, 146);
            this.groupBox12.Name = "groupBox12";
            this.groupBox12.Size = new System.Drawing.Size(690, 126);
            this.groupBox12.TabIndex = 2;
            this.groupBox12.TabStop = false;
            this.groupBox12.Text = "Randomness";
            // 
            // label56
            // 
            this.label56.AutoSize = true;
            this.label56.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label56.Location = new System.Drawing.Point(560, 69);
            this.label56.Name = "label56";
            this.label56.Size = new System.Drawing.Size(88, 13);
            this.label56.TabIndex = 7;
            this.label56.Text = "Random Order";
            // 
            // label55
            // 
            this.label55.AutoSize = true;
            this.label55.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label55.Location = new System.Drawing.Point(40, 69);
            this.label55.Name = "label55";
            this.label55.Size = new System.Drawing.Size(138, 13);
            this.label55.TabIndex = 6;
            this.label55.Text = "Strict Desirability Order";
            // 
            // lnkRandScenariosLuSubs
            // 
            this.lnkRandScenariosLuSubs.AutoSize = true;
            this.lnkRandScenariosLuSubs.Location = new System.Drawing.Point(533, 93);
            this.lnkRandScenariosLuSubs.Name = "lnkRandScenariosLuSubs";
            this.lnkRandScenariosLuSubs.Size = new System.Drawing.Size(142, 26);
            this.lnkRandScenariosLuSubs.TabIndex = 2;
            this.lnkRandScenariosLuSubs.TabStop = true;
            this.lnkRandScenariosLuSubs.Text = "How do I make randomness \r\ndifferent in other scenarios?";
            this.lnkRandScenariosLuSubs.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.lnkRandScenariosLuSubs_LinkClicked);
            // 
            // lnkRandLuSubs
            // 
            this.lnkRandLuSubs.AutoSize = true;
            this.lnkRandLuSubs.Location = new System.Drawing.Point(16, 93);
            this.lnkRandLuSubs.Name = "lnkRandLuSubs";
            this.lnkRandLuSubs.Size = new System.Drawing.Size(183, 26);
            this.lnkRandLuSubs.TabIndex = 1;
            this.lnkRandLuSubs.TabStop = true;
            this.lnkRandLuSubs.Text = "What is the difference between strict \r\ndesirability order and random order?";
            this.lnkRandLuSubs.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.lnkRandLuSubs_LinkClicked);
            // 
            // label57
            // 
            this.label57.AutoSize = true;
            this.label57.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label57.Location = new System.Drawing.Point(624, 17);
            this.label57.Name = "label57";
            this.label57.Size = new System.Drawing.Size(21, 13);
            this.label57.TabIndex = 3;
            this.label57.Text = "10";
            // 
            // label58
            // 
            this.label58.AutoSize = true;
            this.label58.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label58.Location = new System.Drawing.Point(331, 17);
            this.label58.Name = "label58";
            this.label58.Size = new System.Drawing.Size(14, 13);
            this.label58.TabIndex = 2;
            this.label58.Text = "5";
            // 
            // label59
            // 
            this.label59.AutoSize = true;
            this.label59.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label59.Location = new System.Drawing.Point(35, 17);
            this.label59.Name = "label59";
            this.label59.Size = new System.Drawing.Size(14, 13);
            this.label59.TabIndex = 1;
            this.label59.Text = "0";
            // 
            // trkRandomnessLuSubs
            // 
            this.trkRandomnessLuSubs.LargeChange = 1;
            this.trkRandomnessLuSubs.Location = new System.Drawing.Point(31, 33);
            this.trkRandomnessLuSubs.Name = "trkRandomnessLuSubs";
            this.trkRandomnessLuSubs.Size = new System.Drawing.Size(620, 45);
            this.trkRandomnessLuSubs.TabIndex = 0;
            this.trkRandomnessLuSubs.TickStyle = System.Windows.Forms.TickStyle.TopLeft;
            // 
            // label60
            // 
            this.label60.AutoSize = true;
            this.label60.Location = new System.Drawing.Point(7, 42);
            this.label60.Name = "label60";
            this.label60.Size = new System.Drawing.Size(272, 39);
            this.label60.TabIndex = 0;
            this.label60.Text = "Specify the name of the attribute in your Allocation Layer\r\nthat gives its develo" +
    "pment desirability.  Higher numbers \r\nare considered more desirable.  ";
            // 
            // wzdLandUsePage
            // 
            this.wzdLandUsePage.Controls.Add(this.groupBox1);
            this.wzdLandUsePage.Controls.Add(this.dgLandUses);
            this.wzdLandUsePage.Controls.Add(this.cmbAssignedLandUsesAttribute);
            this.wzdLandUsePage.Controls.Add(this.cmbContainingTable);
            this.wzdLandUsePage.Controls.Add(this.cmbLandUseAttribute);
            this.wzdLandUsePage.Controls.Add(this.lblAssignedLandUses);
            this.wzdLandUsePage.Controls.Add(this.lblContainingTable);
            this.wzdLandUsePage.Controls.Add(this.lblLandUseAttribute);
            this.wzdLandUsePage.Controls.Add(this.lnkAssignLandUses);
            this.wzdLandUsePage.Controls.Add(this.label20);
            this.wzdLandUsePage.Controls.Add(this.label19);
            this.wzdLandUsePage.HelpButtonVisible = false;
            this.wzdLandUsePage.Location = new System.Drawing.Point(17, 76);
            this.wzdLandUsePage.Name = "wzdLandUsePage";
            this.wzdLandUsePage.PageCaption = "Land Uses";
            this.wzdLandUsePage.PageDescription = "Provide additional information about your land use types.";
            this.wzdLandUsePage.Size = new System.Drawing.Size(710, 278);
            this.wzdLandUsePage.TabIndex = 20;
            // 
            // groupBox1
            // 
            this.groupBox1.Controls.Add(this.rdLandUsesAssigned);
            this.groupBox1.Controls.Add(this.rdAllocatorAssignsLandUses);
            this.groupBox1.Location = new System.Drawing.Point(34, 41);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new System.Drawing.Size(298, 59);
            this.groupBox1.TabIndex = 0;
            this.groupBox1.TabStop = false;
            // 
            // rdLandUsesAssigned
            // 
            this.rdLandUsesAssigned.AutoSize = true;
            this.rdLandUsesAssigned.Location = new System.Drawing.Point(6, 12);
            this.rdLandUsesAssigned.Name = "rdLandUsesAssigned";
            this.rdLandUsesAssigned.Size = new System.Drawing.Size(262, 17);
            this.rdLandUsesAssigned.TabIndex = 0;
            this.rdLandUsesAssigned.TabStop = true;
            this.rdLandUsesAssigned.Text = "My allocation layer already has assigned land uses";
            this.rdLandUsesAssigned.UseVisualStyleBackColor = true;
            this.rdLandUsesAssigned.CheckedChanged += new System.EventHandler(this.rdLandUsesAssigned_CheckedChanged);
            // 
            // rdAllocatorAssignsLandUses
            // 
            this.rdAllocatorAssignsLandUses.AutoSize = true;
            this.rdAllocatorAssignsLandUses.Location = new System.Drawing.Point(6, 35);
            this.rdAllocatorAssignsLandUses.Name = "rdAllocatorAssignsLandUses";
            this.rdAllocatorAssignsLandUses.Size = new System.Drawing.Size(191, 17);
            this.rdAllocatorAssignsLandUses.TabIndex = 1;
            this.rdAllocatorAssignsLandUses.TabStop = true;
            this.rdAllocatorAssignsLandUses.Text = "I want Allocator to assign land uses";
            this.rdAllocatorAssignsLandUses.UseVisualStyleBackColor = true;
            // 
            // dgLandUses
            // 
            this.dgLandUses.AllowUserToAddRows = false;
            this.dgLandUses.AllowUserToDeleteRows = false;
            this.dgLandUses.AllowUserToResizeRows = false;
            dataGridViewCellStyle7.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle7.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle7.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle7.ForeColor = System.Drawing.SystemColors.WindowText;
            dataGridViewCellStyle7.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle7.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle7.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dgLandUses.ColumnHeadersDefaultCellStyle = dataGridViewCellStyle7;
            this.dgLandUses.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgLandUses.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.LandUseColumn,
            this.IncludeLuColumn,
            this.ShortCodeColumn});
            dataGridViewCellStyle8.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle8.BackColor = System.Drawing.SystemColors.Window;
            dataGridViewCellStyle8.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle8.ForeColor = System.Drawing.SystemColors.ControlText;
            dataGridViewCellStyle8.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle8.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle8.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
            this.dgLandUses.DefaultCellStyle = dataGridViewCellStyle8;
            this.dgLandUses.Location = new System.Drawing.Point(16, 124);
            this.dgLandUses.Name = "dgLandUses";
            dataGridViewCellStyle9.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle9.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle9.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle9.ForeColor = System.Drawing.SystemColors.WindowText;
            dataGridViewCellStyle9.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle9.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle9.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dgLandUses.RowHeadersDefaultCellStyle = dataGridViewCellStyle9;
            this.dgLandUses.RowHeadersVisible = false;
            this.dgLandUses.Size = new System.Drawing.Size(417, 150);
            this.dgLandUses.TabIndex = 4;
            this.dgLandUses.CellContentClick += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgLandUses_CellContentClick);
            this.dgLandUses.CurrentCellDirtyStateChanged += new System.EventHandler(this.dgLandUses_CurrentCellDirtyStateChanged);
            // 
            // LandUseColumn
            // 
            this.LandUseColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.LandUseColumn.HeaderText = "Land Uses";
            this.LandUseColumn.Name = "LandUseColumn";
            this.LandUseColumn.ReadOnly = true;
            this.LandUseColumn.Resizable = System.Windows.Forms.DataGridViewTriState.False;
            // 
            // IncludeLuColumn
            // 
            this.IncludeLuColumn.HeaderText = "Include";
            this.IncludeLuColumn.Name = "IncludeLuColumn";
            this.IncludeLuColumn.Resizable = System.Windows.Forms.DataGridViewTriState.False;
            this.IncludeLuColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            this.IncludeLuColumn.Width = 50;
            // 
            // ShortCodeColumn
            // 
            this.ShortCodeColumn.HeaderText = "Short Code";
            this.ShortCodeColumn.MaxInputLength = 3;
            this.ShortCodeColumn.Name = "ShortCodeColumn";
            this.ShortCodeColumn.Resizable = System.Windows.Forms.DataGridViewTriState.True;
            this.ShortCodeColumn.Width = 83;
            // 
            // cmbAssignedLandUsesAttribute
            // 
            this.cmbAssignedLandUsesAttribute.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbAssignedLandUsesAttribute.Enabled = false;
            this.cmbAssignedLandUsesAttribute.FormattingEnabled = true;
            this.cmbAssignedLandUsesAttribute.Location = new System.Drawing.Point(516, 116);
            this.cmbAssignedLandUsesAttribute.Name = "cmbAssignedLandUsesAttribute";
            this.cmbAssignedLandUsesAttribute.Size = new System.Drawing.Size(177, 21);
            this.cmbAssignedLandUsesAttribute.TabIndex = 3;
            this.cmbAssignedLandUsesAttribute.SelectedIndexChanged += new System.EventHandler(this.cmbAssignedLandUsesAttribute_SelectedIndexChanged);
            // 
            // cmbContainingTable
            // 
            this.cmbContainingTable.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbContainingTable.DropDownWidth = 177;
            this.cmbContainingTable.Enabled = false;
            this.cmbContainingTable.FormattingEnabled = true;
            this.cmbContainingTable.Location = new System.Drawing.Point(516, 85);
            this.cmbContainingTable.Name = "cmbContainingTable";
            this.cmbContainingTable.Size = new System.Drawing.Size(177, 21);
            this.cmbContainingTable.TabIndex = 2;
            this.cmbContainingTable.SelectedIndexChanged += new System.EventHandler(this.cmbContainingTable_SelectedIndexChanged);
            // 
            // cmbLandUseAttribute
            // 
            this.cmbLandUseAttribute.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbLandUseAttribute.FormattingEnabled = true;
            this.cmbLandUseAttribute.Location = new System.Drawing.Point(516, 54);
            this.cmbLandUseAttribute.Name = "cmbLandUseAttribute";
            this.cmbLandUseAttribute.Size = new System.Drawing.Size(177, 21);
            this.cmbLandUseAttribute.TabIndex = 1;
            this.cmbLandUseAttribute.SelectedIndexChanged += new System.EventHandler(this.cmbLandUseAttribute_SelectedIndexChanged);
            // 
            // lblAssignedLandUses
            // 
            this.lblAssignedLandUses.AutoSize = true;
            this.lblAssignedLandUses.Location = new System.Drawing.Point(461, 119);
            this.lblAssignedLandUses.Name = "lblAssignedLandUses";
            this.lblAssignedLandUses.Size = new System.Drawing.Size(49, 13);
            this.lblAssignedLandUses.TabIndex = 7;
            this.lblAssignedLandUses.Text = "Attribute:";
            // 
            // lblContainingTable
            // 
            this.lblContainingTable.AutoSize = true;
            this.lblContainingTable.Location = new System.Drawing.Point(369, 80);
            this.lblContainingTable.Name = "lblContainingTable";
            this.lblContainingTable.Size = new System.Drawing.Size(139, 26);
            this.lblContainingTable.TabIndex = 6;
            this.lblContainingTable.Text = "Table containing candidate \r\n                  land use names:";
            // 
            // lblLandUseAttribute
            // 
            this.lblLandUseAttribute.AutoSize = true;
            this.lblLandUseAttribute.Location = new System.Drawing.Point(415, 55);
            this.lblLandUseAttribute.Name = "lblLandUseAttribute";
            this.lblLandUseAttribute.Size = new System.Drawing.Size(95, 13);
            this.lblLandUseAttribute.TabIndex = 5;
            this.lblLandUseAttribute.Text = "Land use attribute:";
            // 
            // lnkAssignLandUses
            // 
            this.lnkAssignLandUses.AutoSize = true;
            this.lnkAssignLandUses.Location = new System.Drawing.Point(31, 103);
            this.lnkAssignLandUses.Name = "lnkAssignLandUses";
            this.lnkAssignLandUses.Size = new System.Drawing.Size(175, 13);
            this.lnkAssignLandUses.TabIndex = 5;
            this.lnkAssignLandUses.TabStop = true;
            this.lnkAssignLandUses.Text = "What does assign land uses mean?";
            this.lnkAssignLandUses.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.lnkAssignLandUses_LinkClicked);
            // 
            // label20
            // 
            this.label20.AutoSize = true;
            this.label20.Location = new System.Drawing.Point(31, 22);
            this.label20.Name = "label20";
            this.label20.Size = new System.Drawing.Size(447, 13);
            this.label20.TabIndex = 1;
            this.label20.Text = "Choose your land use(s).  You can improve processing time by including fewer land" +
    " use types.";
            // 
            // label19
            // 
            this.label19.AutoSize = true;
            this.label19.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label19.Location = new System.Drawing.Point(13, 3);
            this.label19.Name = "label19";
            this.label19.Size = new System.Drawing.Size(111, 13);
            this.label19.TabIndex = 0;
            this.label19.Text = "Land Use Settings";
            // 
            // wzdGrowthAmountPage
            // 
            this.wzdGrowthAmountPage.Controls.Add(this.lnkDivideGrowth);
            this.wzdGrowthAmountPage.Controls.Add(this.cmbGrowthAmount);
            this.wzdGrowthAmountPage.Controls.Add(this.label44);
            this.wzdGrowthAmountPage.Controls.Add(this.label43);
            this.wzdGrowthAmountPage.HelpButtonVisible = false;
            this.wzdGrowthAmountPage.Location = new System.Drawing.Point(17, 76);
            this.wzdGrowthAmountPage.Name = "wzdGrowthAmountPage";
            this.wzdGrowthAmountPage.PageCaption = "Growth";
            this.wzdGrowthAmountPage.PageDescription = "Provide information on the amount of growth to be allocated.";
            this.wzdGrowthAmountPage.Size = new System.Drawing.Size(710, 278);
            this.wzdGrowthAmountPage.TabIndex = 26;
            // 
            // lnkDivideGrowth
            // 
            this.lnkDivideGrowth.AutoSize = true;
            this.lnkDivideGrowth.Location = new System.Drawing.Point(445, 20);
            this.lnkDivideGrowth.Name = "lnkDivideGrowth";
            this.lnkDivideGrowth.Size = new System.Drawing.Size(194, 13);
            this.lnkDivideGrowth.TabIndex = 1;
            this.lnkDivideGrowth.TabStop = true;
            this.lnkDivideGrowth.Text = "How is growth divided between cycles?";
            this.lnkDivideGrowth.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.lnkDivideGrowth_LinkClicked);
            // 
            // cmbGrowthAmount
            // 
            this.cmbGrowthAmount.FormattingEnabled = true;
            this.cmbGrowthAmount.Location = new System.Drawing.Point(468, 91);
            this.cmbGrowthAmount.Name = "cmbGrowthAmount";
            this.cmbGrowthAmount.Size = new System.Drawing.Size(191, 21);
            this.cmbGrowthAmount.TabIndex = 0;
            this.cmbGrowthAmount.SelectedIndexChanged += new System.EventHandler(this.cmbGrowthAmount_SelectedIndexChanged);
            this.cmbGrowthAmount.Leave += new System.EventHandler(this.cmbGrowthAmount_Leave);
            // 
            // label44
            // 
            this.label44.AutoSize = true;
            this.label44.Location = new System.Drawing.Point(29, 146);
            this.label44.Name = "label44";
            this.label44.Size = new System.Drawing.Size(414, 13);
            this.label44.TabIndex = 1;
            this.label44.Text = "Specify the amount of growth to allocate.  Growth amount is for all cycles, if app" +
    "licable.";
            // 
            // label43
            // 
            this.label43.AutoSize = true;
            this.label43.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label43.Location = new System.Drawing.Point(204, 99);
            this.label43.Name = "label43";
            this.label43.Size = new System.Drawing.Size(239, 13);
            this.label43.TabIndex = 0;
            this.label43.Text = "Growth Number, Assumption, or Indicator";
            // 
            // wzdGrowthSubregionsPage
            // 
            this.wzdGrowthSubregionsPage.Controls.Add(this.cmbGrowthTableGrowthAttribute);
            this.wzdGrowthSubregionsPage.Controls.Add(this.cmbGrowthTableSubregionAttribute);
            this.wzdGrowthSubregionsPage.Controls.Add(this.cmbSubregionGrowthTable);
            this.wzdGrowthSubregionsPage.Controls.Add(this.label50);
            this.wzdGrowthSubregionsPage.Controls.Add(this.label49);
            this.wzdGrowthSubregionsPage.Controls.Add(this.label48);
            this.wzdGrowthSubregionsPage.Controls.Add(this.lnkRequiredTableFormat);
            this.wzdGrowthSubregionsPage.Controls.Add(this.label47);
            this.wzdGrowthSubregionsPage.HelpButtonVisible = false;
            this.wzdGrowthSubregionsPage.Location = new System.Drawing.Point(17, 76);
            this.wzdGrowthSubregionsPage.Name = "wzdGrowthSubregionsPage";
            this.wzdGrowthSubregionsPage.PageCaption = "Growth";
            this.wzdGrowthSubregionsPage.PageDescription = "Provide information on the amount of growth to be allocated.";
            this.wzdGrowthSubregionsPage.Size = new System.Drawing.Size(710, 278);
            this.wzdGrowthSubregionsPage.TabIndex = 27;
            // 
            // cmbGrowthTableGrowthAttribute
            // 
            this.cmbGrowthTableGrowthAttribute.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbGrowthTableGrowthAttribute.FormattingEnabled = true;
            this.cmbGrowthTableGrowthAttribute.Location = new System.Drawing.Point(473, 171);
            this.cmbGrowthTableGrowthAttribute.Name = "cmbGrowthTableGrowthAttribute";
            this.cmbGrowthTableGrowthAttribute.Size = new System.Drawing.Size(206, 21);
            this.cmbGrowthTableGrowthAttribute.TabIndex = 2;
            // 
            // cmbGrowthTableSubregionAttribute
            // 
            this.cmbGrowthTableSubregionAttribute.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbGrowthTableSubregionAttribute.FormattingEnabled = true;
            this.cmbGrowthTableSubregionAttribute.Location = new System.Drawing.Point(473, 126);
            this.cmbGrowthTableSubregionAttribute.Name = "cmbGrowthTableSubregionAttribute";
            this.cmbGrowthTableSubregionAttribute.Size = new System.Drawing.Size(206, 21);
            this.cmbGrowthTableSubregionAttribute.TabIndex = 1;
            // 
            // cmbSubregionGrowthTable
            // 
            this.cmbSubregionGrowthTable.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbSubregionGrowthTable.DropDownWidth = 206;
            this.cmbSubregionGrowthTable.FormattingEnabled = true;
            this.cmbSubregionGrowthTable.Location = new System.Drawing.Point(473, 81);
            this.cmbSubregionGrowthTable.Name = "cmbSubregionGrowthTable";
            this.cmbSubregionGrowthTable.Size = new System.Drawing.Size(206, 21);
            this.cmbSubregionGrowthTable.TabIndex = 0;
            this.cmbSubregionGrowthTable.SelectedIndexChanged += new System.EventHandler(this.cmbSubregionGrowthTable_SelectedIndexChanged);
            // 
            // label50
            // 
            this.label50.AutoSize = true;
            this.label50.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label50.Location = new System.Drawing.Point(344, 171);
            this.label50.Name = "label50";
            this.label50.Size = new System.Drawing.Size(99, 13);
            this.label50.TabIndex = 4;
            this.label50.Text = "Growth Attribute";
            // 
            // label49
            // 
            this.label49.AutoSize = true;
            this.label49.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label49.Location = new System.Drawing.Point(327, 126);
            this.label49.Name = "label49";
            this.label49.Size = new System.Drawing.Size(116, 13);
            this.label49.TabIndex = 3;
            this.label49.Text = "Subregion Attribute";
            // 
            // label48
            // 
            this.label48.AutoSize = true;
            this.label48.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label48.Location = new System.Drawing.Point(299, 84);
            this.label48.Name = "label48";
            this.label48.Size = new System.Drawing.Size(144, 13);
            this.label48.TabIndex = 2;
            this.label48.Text = "Subregion Growth Table";
            // 
            // lnkRequiredTableFormat
            // 
            this.lnkRequiredTableFormat.AutoSize = true;
            this.lnkRequiredTableFormat.Location = new System.Drawing.Point(520, 18);
            this.lnkRequiredTableFormat.Name = "lnkRequiredTableFormat";
            this.lnkRequiredTableFormat.Size = new System.Drawing.Size(148, 13);
            this.lnkRequiredTableFormat.TabIndex = 3;
            this.lnkRequiredTableFormat.TabStop = true;
            this.lnkRequiredTableFormat.Text = "What table format is required?";
            this.lnkRequiredTableFormat.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.lnkRequiredTableFormat_LinkClicked);
            // 
            // label47
            // 
            this.label47.AutoSize = true;
            this.label47.Location = new System.Drawing.Point(24, 18);
            this.label47.Name = "label47";
            this.label47.Size = new System.Drawing.Size(378, 13);
            this.label47.TabIndex = 0;
            this.label47.Text = "Specify the name of a table containing the growth amounts for each subregion.";
            // 
            // wzdGrowthLandUsesPage
            // 
            this.wzdGrowthLandUsesPage.Controls.Add(this.dgGrowthLandUses);
            this.wzdGrowthLandUsesPage.Controls.Add(this.groupBox11);
            this.wzdGrowthLandUsesPage.Controls.Add(this.cmbCommercial);
            this.wzdGrowthLandUsesPage.Controls.Add(this.cmbResidential);
            this.wzdGrowthLandUsesPage.Controls.Add(this.lblCommercial);
            this.wzdGrowthLandUsesPage.Controls.Add(this.lblResidential);
            this.wzdGrowthLandUsesPage.Controls.Add(this.label53);
            this.wzdGrowthLandUsesPage.Controls.Add(this.label52);
            this.wzdGrowthLandUsesPage.Controls.Add(this.label51);
            this.wzdGrowthLandUsesPage.HelpButtonVisible = false;
            this.wzdGrowthLandUsesPage.Location = new System.Drawing.Point(17, 76);
            this.wzdGrowthLandUsesPage.Name = "wzdGrowthLandUsesPage";
            this.wzdGrowthLandUsesPage.PageCaption = "Growth";
            this.wzdGrowthLandUsesPage.PageDescription = "Provide information on the amount of growth to be allocated.";
            this.wzdGrowthLandUsesPage.Size = new System.Drawing.Size(710, 278);
            this.wzdGrowthLandUsesPage.TabIndex = 28;
            // 
            // dgGrowthLandUses
            // 
            this.dgGrowthLandUses.AllowUserToAddRows = false;
            this.dgGrowthLandUses.AllowUserToDeleteRows = false;
            this.dgGrowthLandUses.AllowUserToResizeRows = false;
            dataGridViewCellStyle10.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle10.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle10.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle10.ForeColor = System.Drawing.SystemColors.WindowText;
            dataGridViewCellStyle10.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle10.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle10.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dgGrowthLandUses.ColumnHeadersDefaultCellStyle = dataGridViewCellStyle10;
            this.dgGrowthLandUses.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgGrowthLandUses.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.LandUsesColumn,
            this.GrowthAmountColumn,
            this.TargetTypeColumn});
            dataGridViewCellStyle11.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle11.BackColor = System.Drawing.SystemColors.Window;
            dataGridViewCellStyle11.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle11.ForeColor = System.Drawing.SystemColors.ControlText;
            dataGridViewCellStyle11.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle11.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle11.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
            this.dgGrowthLandUses.DefaultCellStyle = dataGridViewCellStyle11;
            this.dgGrowthLandUses.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter;
            this.dgGrowthLandUses.Location = new System.Drawing.Point(6, 108);
            this.dgGrowthLandUses.Name = "dgGrowthLandUses";
            dataGridViewCellStyle12.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle12.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle12.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle12.ForeColor = System.Drawing.SystemColors.WindowText;
            dataGridViewCellStyle12.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle12.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle12.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dgGrowthLandUses.RowHeadersDefaultCellStyle = dataGridViewCellStyle12;
            this.dgGrowthLandUses.RowHeadersVisible = false;
            this.dgGrowthLandUses.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
            this.dgGrowthLandUses.Size = new System.Drawing.Size(411, 156);
            this.dgGrowthLandUses.TabIndex = 1;
            this.dgGrowthLandUses.CellLeave += new System.Windows.Forms.DataGridViewCellEventHandler(this.dgGrowthLandUses_CellLeave);
            this.dgGrowthLandUses.CellValidating += new System.Windows.Forms.DataGridViewCellValidatingEventHandler(this.dgGrowthLandUses_CellValidating);
            this.dgGrowthLandUses.CurrentCellDirtyStateChanged += new System.EventHandler(this.dgGrowthLandUses_CurrentCellDirtyStateChanged);
            this.dgGrowthLandUses.EditingControlShowing += new System.Windows.Forms.DataGridViewEditingControlShowingEventHandler(this.dgGrowthLandUses_EditingControlShowing);
            // 
            // LandUsesColumn
            // 
            this.LandUsesColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.LandUsesColumn.HeaderText = "Land Uses";
            this.LandUsesColumn.Name = "LandUsesColumn";
            this.LandUsesColumn.ReadOnly = true;
            // 
            // GrowthAmountColumn
            // 
            this.GrowthAmountColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.GrowthAmountColumn.DisplayStyle = System.Windows.Forms.DataGridViewComboBoxDisplayStyle.ComboBox;
            this.GrowthAmountColumn.HeaderText = "Target Growth";
            this.GrowthAmountColumn.MaxDropDownItems = 10;
            this.GrowthAmountColumn.Name = "GrowthAmountColumn";
            this.GrowthAmountColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            // 
            // TargetTypeColumn
            // 
            this.TargetTypeColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.TargetTypeColumn.DisplayStyle = System.Windows.Forms.DataGridViewComboBoxDisplayStyle.ComboBox;
            this.TargetTypeColumn.HeaderText = "Target Type";
            this.TargetTypeColumn.Name = "TargetTypeColumn";
            this.TargetTypeColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            // 
            // groupBox11
            // 
            this.groupBox11.Controls.Add(this.rdDifferentAmounts);
            this.groupBox11.Controls.Add(this.rdAggregateGrowth);
            this.groupBox11.Location = new System.Drawing.Point(430, 24);
            this.groupBox11.Name = "groupBox11";
            this.groupBox11.Size = new System.Drawing.Size(277, 100);
            this.groupBox11.TabIndex = 0;
            this.groupBox11.TabStop = false;
            // 
            // rdDifferentAmounts
            // 
            this.rdDifferentAmounts.AutoSize = true;
            this.rdDifferentAmounts.Location = new System.Drawing.Point(25, 30);
            this.rdDifferentAmounts.Name = "rdDifferentAmounts";
            this.rdDifferentAmounts.Size = new System.Drawing.Size(193, 17);
            this.rdDifferentAmounts.TabIndex = 0;
            this.rdDifferentAmounts.TabStop = true;
            this.rdDifferentAmounts.Text = "Different amounts for each land use";
            this.rdDifferentAmounts.UseVisualStyleBackColor = true;
            this.rdDifferentAmounts.CheckedChanged += new System.EventHandler(this.rdDifferentAmounts_CheckedChanged);
            // 
            // rdAggregateGrowth
            // 
            this.rdAggregateGrowth.AutoSize = true;
            this.rdAggregateGrowth.Location = new System.Drawing.Point(25, 63);
            this.rdAggregateGrowth.Name = "rdAggregateGrowth";
            this.rdAggregateGrowth.Size = new System.Drawing.Size(242, 17);
            this.rdAggregateGrowth.TabIndex = 1;
            this.rdAggregateGrowth.TabStop = true;
            this.rdAggregateGrowth.Text = "Aggregate commercial and residental amounts";
            this.rdAggregateGrowth.UseVisualStyleBackColor = true;
            // 
            // cmbCommercial
            // 
            this.cmbCommercial.FormattingEnabled = true;
            this.cmbCommercial.Location = new System.Drawing.Point(534, 205);
            this.cmbCommercial.Name = "cmbCommercial";
            this.cmbCommercial.Size = new System.Drawing.Size(156, 21);
            this.cmbCommercial.TabIndex = 3;
            this.cmbCommercial.SelectedIndexChanged += new System.EventHandler(this.cmbCommercial_SelectedIndexChanged);
            this.cmbCommercial.Leave += new System.EventHandler(this.cmbCommercial_Leave);
            // 
            // cmbResidential
            // 
            this.cmbResidential.FormattingEnabled = true;
            this.cmbResidential.Location = new System.Drawing.Point(534, 166);
            this.cmbResidential.Name = "cmbResidential";
            this.cmbResidential.Size = new System.Drawing.Size(156, 21);
            this.cmbResidential.TabIndex = 2;
            this.cmbResidential.SelectedIndexChanged += new System.EventHandler(this.cmbResidential_SelectedIndexChanged);
            this.cmbResidential.Leave += new System.EventHandler(this.cmbResidential_Leave);
            // 
            // lblCommercial
            // 
            this.lblCommercial.AutoSize = true;
            this.lblCommercial.Location = new System.Drawing.Point(453, 208);
            this.lblCommercial.Name = "lblCommercial";
            this.lblCommercial.Size = new System.Drawing.Size(61, 13);
            this.lblCommercial.TabIndex = 6;
            this.lblCommercial.Text = "Commercial";
            // 
            // lblResidential
            // 
            this.lblResidential.AutoSize = true;
            this.lblResidential.Location = new System.Drawing.Point(455, 169);
            this.lblResidential.Name = "lblResidential";
            this.lblResidential.Size = new System.Drawing.Size(59, 13);
            this.lblResidential.TabIndex = 5;
            this.lblResidential.Text = "Residential";
            // 
            // label53
            // 
            this.label53.AutoSize = true;
            this.label53.Location = new System.Drawing.Point(161, 63);
            this.label53.Name = "label53";
            this.label53.Size = new System.Drawing.Size(183, 13);
            this.label53.TabIndex = 2;
            this.label53.Text = "How do you want to allocate growth?";
            // 
            // label52
            // 
            this.label52.AutoSize = true;
            this.label52.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label52.Location = new System.Drawing.Point(27, 63);
            this.label52.Name = "label52";
            this.label52.Size = new System.Drawing.Size(88, 13);
            this.label52.TabIndex = 1;
            this.label52.Text = "Growth Target";
            // 
            // label51
            // 
            this.label51.AutoSize = true;
            this.label51.Location = new System.Drawing.Point(3, 22);
            this.label51.Name = "label51";
            this.label51.Size = new System.Drawing.Size(414, 13);
            this.label51.TabIndex = 0;
            this.label51.Text = "Specify the amount of growth to allocate.  Growth amount is for all cycles, if app" +
    "licable.";
            // 
            // wzdGrowthLuSubregionsPage
            // 
            this.wzdGrowthLuSubregionsPage.Controls.Add(this.chkAggregateLuSubs);
            this.wzdGrowthLuSubregionsPage.Controls.Add(this.dgGrowthLuSubregions);
            this.wzdGrowthLuSubregionsPage.Controls.Add(this.lnkTableFormats);
            this.wzdGrowthLuSubregionsPage.Controls.Add(this.label66);
            this.wzdGrowthLuSubregionsPage.Controls.Add(this.label65);
            this.wzdGrowthLuSubregionsPage.Controls.Add(this.label64);
            this.wzdGrowthLuSubregionsPage.Controls.Add(this.label63);
            this.wzdGrowthLuSubregionsPage.Controls.Add(this.cmbSubregionAttributeLuSubs);
            this.wzdGrowthLuSubregionsPage.Controls.Add(this.cmbGrowthTableLuSubs);
            this.wzdGrowthLuSubregionsPage.Controls.Add(this.label61);
            this.wzdGrowthLuSubregionsPage.Controls.Add(this.label62);
            this.wzdGrowthLuSubregionsPage.HelpButtonVisible = false;
            this.wzdGrowthLuSubregionsPage.Location = new System.Drawing.Point(17, 76);
            this.wzdGrowthLuSubregionsPage.Name = "wzdGrowthLuSubregionsPage";
            this.wzdGrowthLuSubregionsPage.PageCaption = "Growth";
            this.wzdGrowthLuSubregionsPage.PageDescription = "Provide information on the amount of growth to be allocated.";
            this.wzdGrowthLuSubregionsPage.Size = new System.Drawing.Size(710, 278);
            this.wzdGrowthLuSubregionsPage.TabIndex = 31;
            // 
            // chkAggregateLuSubs
            // 
            this.chkAggregateLuSubs.AutoSize = true;
            this.chkAggregateLuSubs.Location = new System.Drawing.Point(27, 224);
            this.chkAggregateLuSubs.Name = "chkAggregateLuSubs";
            this.chkAggregateLuSubs.Size = new System.Drawing.Size(251, 17);
            this.chkAggregateLuSubs.TabIndex = 3;
            this.chkAggregateLuSubs.Text = "Aggregated residential and commercial amounts";
            this.chkAggregateLuSubs.UseVisualStyleBackColor = true;
            this.chkAggregateLuSubs.CheckedChanged += new System.EventHandler(this.chkAggregateLuSubs_CheckedChanged);
            // 
            // dgGrowthLuSubregions
            // 
            this.dgGrowthLuSubregions.AllowUserToAddRows = false;
            this.dgGrowthLuSubregions.AllowUserToDeleteRows = false;
            this.dgGrowthLuSubregions.AllowUserToResizeRows = false;
            dataGridViewCellStyle13.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle13.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle13.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle13.ForeColor = System.Drawing.SystemColors.WindowText;
            dataGridViewCellStyle13.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle13.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle13.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dgGrowthLuSubregions.ColumnHeadersDefaultCellStyle = dataGridViewCellStyle13;
            this.dgGrowthLuSubregions.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgGrowthLuSubregions.Columns.AddRange(new System.Windows.Forms.DataGridViewColumn[] {
            this.GrowthTableLandUsesColumn,
            this.GrowthTableGrowthAmountColumn});
            dataGridViewCellStyle14.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle14.BackColor = System.Drawing.SystemColors.Window;
            dataGridViewCellStyle14.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle14.ForeColor = System.Drawing.SystemColors.ControlText;
            dataGridViewCellStyle14.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle14.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle14.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
            this.dgGrowthLuSubregions.DefaultCellStyle = dataGridViewCellStyle14;
            this.dgGrowthLuSubregions.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter;
            this.dgGrowthLuSubregions.Location = new System.Drawing.Point(375, 125);
            this.dgGrowthLuSubregions.Name = "dgGrowthLuSubregions";
            dataGridViewCellStyle15.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle15.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle15.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle15.ForeColor = System.Drawing.SystemColors.WindowText;
            dataGridViewCellStyle15.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle15.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle15.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dgGrowthLuSubregions.RowHeadersDefaultCellStyle = dataGridViewCellStyle15;
            this.dgGrowthLuSubregions.RowHeadersVisible = false;
            this.dgGrowthLuSubregions.Size = new System.Drawing.Size(322, 135);
            this.dgGrowthLuSubregions.TabIndex = 2;
            this.dgGrowthLuSubregions.CurrentCellDirtyStateChanged += new System.EventHandler(this.dgGrowthLuSubregions_CurrentCellDirtyStateChanged);
            this.dgGrowthLuSubregions.DataError += new System.Windows.Forms.DataGridViewDataErrorEventHandler(this.dgGrowthLuSubregions_DataError);
            this.dgGrowthLuSubregions.EditingControlShowing += new System.Windows.Forms.DataGridViewEditingControlShowingEventHandler(this.dgGrowthLuSubregions_EditingControlShowing);
            // 
            // GrowthTableLandUsesColumn
            // 
            this.GrowthTableLandUsesColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.GrowthTableLandUsesColumn.HeaderText = "Land Uses";
            this.GrowthTableLandUsesColumn.Name = "GrowthTableLandUsesColumn";
            this.GrowthTableLandUsesColumn.ReadOnly = true;
            // 
            // GrowthTableGrowthAmountColumn
            // 
            this.GrowthTableGrowthAmountColumn.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.GrowthTableGrowthAmountColumn.DisplayStyle = System.Windows.Forms.DataGridViewComboBoxDisplayStyle.ComboBox;
            this.GrowthTableGrowthAmountColumn.HeaderText = "Target Growth";
            this.GrowthTableGrowthAmountColumn.Name = "GrowthTableGrowthAmountColumn";
            // 
            // lnkTableFormats
            // 
            this.lnkTableFormats.AutoSize = true;
            this.lnkTableFormats.Location = new System.Drawing.Point(531, 14);
            this.lnkTableFormats.Name = "lnkTableFormats";
            this.lnkTableFormats.Size = new System.Drawing.Size(148, 13);
            this.lnkTableFormats.TabIndex = 4;
            this.lnkTableFormats.TabStop = true;
            this.lnkTableFormats.Text = "What table format is required?";
            this.lnkTableFormats.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.lnkTableFormats_LinkClicked);
            // 
            // label66
            // 
            this.label66.AutoSize = true;
            this.label66.Location = new System.Drawing.Point(130, 140);
            this.label66.Name = "label66";
            this.label66.Size = new System.Drawing.Size(233, 39);
            this.label66.TabIndex = 14;
            this.label66.Text = "Field in the table giving the growth amount\r\nfor each land use.  Land uses sharin" +
    "g the same \r\ngrowth amount should have the same attribute.";
            // 
            // label65
            // 
            this.label65.AutoSize = true;
            this.label65.Location = new System.Drawing.Point(185, 80);
            this.label65.Name = "label65";
            this.label65.Size = new System.Drawing.Size(253, 13);
            this.label65.TabIndex = 13;
            this.label65.Text = "Field in the table giving the name of each subregion.";
            // 
            // label64
            // 
            this.label64.AutoSize = true;
            this.label64.Location = new System.Drawing.Point(185, 45);
            this.label64.Name = "label64";
            this.label64.Size = new System.Drawing.Size(303, 13);
            this.label64.TabIndex = 12;
            this.label64.Text = "Provides growth targets for each land use and each subregion.";
            // 
            // label63
            // 
            this.label63.AutoSize = true;
            this.label63.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label63.Location = new System.Drawing.Point(24, 140);
            this.label63.Name = "label63";
            this.label63.Size = new System.Drawing.Size(88, 13);
            this.label63.TabIndex = 11;
            this.label63.Text = "Target Growth";
            // 
            // cmbSubregionAttributeLuSubs
            // 
            this.cmbSubregionAttributeLuSubs.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbSubregionAttributeLuSubs.FormattingEnabled = true;
            this.cmbSubregionAttributeLuSubs.Location = new System.Drawing.Point(517, 80);
            this.cmbSubregionAttributeLuSubs.Name = "cmbSubregionAttributeLuSubs";
            this.cmbSubregionAttributeLuSubs.Size = new System.Drawing.Size(180, 21);
            this.cmbSubregionAttributeLuSubs.TabIndex = 1;
            // 
            // cmbGrowthTableLuSubs
            // 
            this.cmbGrowthTableLuSubs.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbGrowthTableLuSubs.DropDownWidth = 180;
            this.cmbGrowthTableLuSubs.FormattingEnabled = true;
            this.cmbGrowthTableLuSubs.Location = new System.Drawing.Point(517, 42);
            this.cmbGrowthTableLuSubs.Name = "cmbGrowthTableLuSubs";
            this.cmbGrowthTableLuSubs.Size = new System.Drawing.Size(180, 21);
            this.cmbGrowthTableLuSubs.TabIndex = 0;
            this.cmbGrowthTableLuSubs.SelectedIndexChanged += new System.EventHandler(this.cmbGrowthTableLuSubregions_SelectedIndexChanged);
            // 
            // label61
            // 
            this.label61.AutoSize = true;
            this.label61.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label61.Location = new System.Drawing.Point(24, 80);
            this.label61.Name = "label61";
            this.label61.Size = new System.Drawing.Size(116, 13);
            this.label61.TabIndex = 8;
            this.label61.Text = "Subregion Attribute";
            // 
            // label62
            // 
            this.label62.AutoSize = true;
            this.label62.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label62.Location = new System.Drawing.Point(24, 45);
            this.label62.Name = "label62";
            this.label62.Size = new System.Drawing.Size(144, 13);
            this.label62.TabIndex = 7;
            this.label62.Text = "Subregion Growth Table";
            // 
            // wzdCyclesPage
            // 
            this.wzdCyclesPage.Controls.Add(this.groupBox3);
            this.wzdCyclesPage.Controls.Add(this.grpCycleGroup);
            this.wzdCyclesPage.HelpButtonVisible = false;
            this.wzdCyclesPage.Location = new System.Drawing.Point(17, 76);
            this.wzdCyclesPage.Name = "wzdCyclesPage";
            this.wzdCyclesPage.PageCaption = "Cycles";
            this.wzdCyclesPage.PageDescription = "Provide information on the number of cycles to run and update options.";
            this.wzdCyclesPage.Size = new System.Drawing.Size(710, 278);
            this.wzdCyclesPage.TabIndex = 21;
            // 
            // groupBox3
            // 
            this.groupBox3.Controls.Add(this.rdUpdateDesirability);
            this.groupBox3.Controls.Add(this.rdUpdateRandomizedScore);
            this.groupBox3.Controls.Add(this.rdNoUpdateDesirability);
            this.groupBox3.Controls.Add(this.lblUpdateDesScore);
            this.groupBox3.Location = new System.Drawing.Point(22, 189);
            this.groupBox3.Name = "groupBox3";
            this.groupBox3.Size = new System.Drawing.Size(662, 69);
            this.groupBox3.TabIndex = 3;
            this.groupBox3.TabStop = false;
            this.groupBox3.Text = "Update Options";
            // 
            // rdUpdateDesirability
            // 
            this.rdUpdateDesirability.AutoSize = true;
            this.rdUpdateDesirability.Location = new System.Drawing.Point(596, 29);
            this.rdUpdateDesirability.Name = "rdUpdateDesirability";
            this.rdUpdateDesirability.Size = new System.Drawing.Size(43, 17);
            this.rdUpdateDesirability.TabIndex = 3;
            this.rdUpdateDesirability.TabStop = true;
            this.rdUpdateDesirability.Text = "Yes";
            this.rdUpdateDesirability.UseVisualStyleBackColor = true;
            // 
            // rdUpdateRandomizedScore
            // 
            this.rdUpdateRandomizedScore.AutoSize = true;
            this.rdUpdateRandomizedScore.Location = new System.Drawing.Point(410, 29);
            this.rdUpdateRandomizedScore.Name = "rdUpdateRandomizedScore";
            this.rdUpdateRandomizedScore.Size = new System.Drawing.Size(153, 17);
            this.rdUpdateRandomizedScore.TabIndex = 2;
            this.rdUpdateRandomizedScore.TabStop = true;
            this.rdUpdateRandomizedScore.Text = "Update Randomized Score";
            this.rdUpdateRandomizedScore.UseVisualStyleBackColor = true;
            // 
            // rdNoUpdateDesirability
            // 
            this.rdNoUpdateDesirability.AutoSize = true;
            this.rdNoUpdateDesirability.Location = new System.Drawing.Point(334, 29);
            this.rdNoUpdateDesirability.Name = "rdNoUpdateDesirability";
            this.rdNoUpdateDesirability.Size = new System.Drawing.Size(39, 17);
            this.rdNoUpdateDesirability.TabIndex = 1;
            this.rdNoUpdateDesirability.TabStop = true;
            this.rdNoUpdateDesirability.Text = "No";
            this.rdNoUpdateDesirability.UseVisualStyleBackColor = true;
            // 
            // lblUpdateDesScore
            // 
            this.lblUpdateDesScore.AutoSize = true;
            this.lblUpdateDesScore.Location = new System.Drawing.Point(19, 33);
            this.lblUpdateDesScore.Name = "lblUpdateDesScore";
            this.lblUpdateDesScore.Size = new System.Drawing.Size(274, 13);
            this.lblUpdateDesScore.TabIndex = 0;
            this.lblUpdateDesScore.Text = "Do you want to update the desirability score each cycle?";
            // 
            // grpCycleGroup
            // 
            this.grpCycleGroup.Controls.Add(this.label28);
            this.grpCycleGroup.Controls.Add(this.label27);
            this.grpCycleGroup.Controls.Add(this.label26);
            this.grpCycleGroup.Controls.Add(this.rdFiveCycles);
            this.grpCycleGroup.Controls.Add(this.rdFourCycles);
            this.grpCycleGroup.Controls.Add(this.rdThreeCycles);
            this.grpCycleGroup.Controls.Add(this.rdTwoCycles);
            this.grpCycleGroup.Controls.Add(this.rdOneCycle);
            this.grpCycleGroup.Controls.Add(this.lblCyclesXLus);
            this.grpCycleGroup.Controls.Add(this.label25);
            this.grpCycleGroup.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.grpCycleGroup.Location = new System.Drawing.Point(22, 7);
            this.grpCycleGroup.Name = "grpCycleGroup";
            this.grpCycleGroup.Size = new System.Drawing.Size(662, 164);
            this.grpCycleGroup.TabIndex = 2;
            this.grpCycleGroup.TabStop = false;
            this.grpCycleGroup.Text = "Allocation Cycles";
            // 
            // label28
            // 
            this.label28.AutoSize = true;
            this.label28.Location = new System.Drawing.Point(379, 142);
            this.label28.Name = "label28";
            this.label28.Size = new System.Drawing.Size(272, 13);
            this.label28.TabIndex = 10;
            this.label28.Text = "Growth quantities will be divided evenly between cycles.";
            // 
            // label27
            // 
            this.label27.AutoSize = true;
            this.label27.Font = new System.Drawing.Font("Microsoft Sans Serif", 10F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label27.Location = new System.Drawing.Point(525, 117);
            this.label27.Name = "label27";
            this.label27.Size = new System.Drawing.Size(56, 17);
            this.label27.TabIndex = 9;
            this.label27.Text = "Slower";
            // 
            // label26
            // 
            this.label26.AutoSize = true;
            this.label26.Font = new System.Drawing.Font("Microsoft Sans Serif", 10F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label26.Location = new System.Drawing.Point(49, 117);
            this.label26.Name = "label26";
            this.label26.Size = new System.Drawing.Size(54, 17);
            this.label26.TabIndex = 8;
            this.label26.Text = "Faster";
            // 
            // rdFiveCycles
            // 
            this.rdFiveCycles.AutoSize = true;
            this.rdFiveCycles.Font = new System.Drawing.Font("Microsoft Sans Serif", 10F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.rdFiveCycles.Location = new System.Drawing.Point(553, 94);
            this.rdFiveCycles.Name = "rdFiveCycles";
            this.rdFiveCycles.Size = new System.Drawing.Size(35, 21);
            this.rdFiveCycles.TabIndex = 4;
            this.rdFiveCycles.TabStop = true;
            this.rdFiveCycles.Text = "5";
            this.rdFiveCycles.UseVisualStyleBackColor = true;
            // 
            // rdFourCycles
            // 
            this.rdFourCycles.AutoSize = true;
            this.rdFourCycles.Font = new System.Drawing.Font("Microsoft Sans Serif", 10F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.rdFourCycles.Location = new System.Drawing.Point(427, 94);
            this.rdFourCycles.Name = "rdFourCycles";
            this.rdFourCycles.Size = new System.Drawing.Size(35, 21);
            this.rdFourCycles.TabIndex = 3;
            this.rdFourCycles.TabStop = true;
            this.rdFourCycles.Text = "4";
            this.rdFourCycles.UseVisualStyleBackColor = true;
            // 
            // rdThreeCycles
            // 
            this.rdThreeCycles.AutoSize = true;
            this.rdThreeCycles.Font = new System.Drawing.Font("Microsoft Sans Serif", 10F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.rdThreeCycles.Location = new System.Drawing.Point(301, 94);
            this.rdThreeCycles.Name = "rdThreeCycles";
            this.rdThreeCycles.Size = new System.Drawing.Size(35, 21);
            this.rdThreeCycles.TabIndex = 2;
            this.rdThreeCycles.TabStop = true;
            this.rdThreeCycles.Text = "3";
            this.rdThreeCycles.UseVisualStyleBackColor = true;
            // 
            // rdTwoCycles
            // 
            this.rdTwoCycles.AutoSize = true;
            this.rdTwoCycles.Font = new System.Drawing.Font("Microsoft Sans Serif", 10F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.rdTwoCycles.Location = new System.Drawing.Point(169, 94);
            this.rdTwoCycles.Name = "rdTwoCycles";
            this.rdTwoCycles.Size = new System.Drawing.Size(35, 21);
            this.rdTwoCycles.TabIndex = 1;
            this.rdTwoCycles.TabStop = true;
            this.rdTwoCycles.Text = "2";
            this.rdTwoCycles.UseVisualStyleBackColor = true;
            // 
            // rdOneCycle
            // 
            this.rdOneCycle.AutoSize = true;
            this.rdOneCycle.Font = new System.Drawing.Font("Microsoft Sans Serif", 10F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.rdOneCycle.Location = new System.Drawing.Point(49, 94);
            this.rdOneCycle.Name = "rdOneCycle";
            this.rdOneCycle.Size = new System.Drawing.Size(35, 21);
            this.rdOneCycle.TabIndex = 0;
            this.rdOneCycle.TabStop = true;
            this.rdOneCycle.Text = "1";
            this.rdOneCycle.UseVisualStyleBackColor = true;
            this.rdOneCycle.CheckedChanged += new System.EventHandler(this.rdOneCycle_CheckedChanged);
            // 
            // lblCyclesXLus
            // 
            this.lblCyclesXLus.AutoSize = true;
            this.lblCyclesXLus.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblCyclesXLus.Location = new System.Drawing.Point(16, 42);
            this.lblCyclesXLus.Name = "lblCyclesXLus";
            this.lblCyclesXLus.Size = new System.Drawing.Size(0, 13);
            this.lblCyclesXLus.TabIndex = 2;
            // 
            // label25
            // 
            this.label25.AutoSize = true;
            this.label25.Location = new System.Drawing.Point(16, 23);
            this.label25.Name = "label25";
            this.label25.Size = new System.Drawing.Size(196, 13);
            this.label25.TabIndex = 1;
            this.label25.Text = "How many cycles would you like to run?";
            // 
            // wzdResultsPage
            // 
            this.wzdResultsPage.Controls.Add(this.lnkResultsAttributes);
            this.wzdResultsPage.Controls.Add(this.groupBox5);
            this.wzdResultsPage.Controls.Add(this.groupBox4);
            this.wzdResultsPage.HelpButtonVisible = false;
            this.wzdResultsPage.Location = new System.Drawing.Point(17, 76);
            this.wzdResultsPage.Name = "wzdResultsPage";
            this.wzdResultsPage.PageCaption = "Results";
            this.wzdResultsPage.PageDescription = "How do you want your results to update?";
            this.wzdResultsPage.Size = new System.Drawing.Size(710, 278);
            this.wzdResultsPage.TabIndex = 22;
            // 
            // lnkResultsAttributes
            // 
            this.lnkResultsAttributes.AutoSize = true;
            this.lnkResultsAttributes.Location = new System.Drawing.Point(571, 5);
            this.lnkResultsAttributes.Name = "lnkResultsAttributes";
            this.lnkResultsAttributes.Size = new System.Drawing.Size(136, 13);
            this.lnkResultsAttributes.TabIndex = 1;
            this.lnkResultsAttributes.TabStop = true;
            this.lnkResultsAttributes.Text = "What are results attributes?";
            this.lnkResultsAttributes.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.lnkResultsAttributes_LinkClicked);
            // 
            // groupBox5
            // 
            this.groupBox5.Controls.Add(this.lnkResultsUpdates);
            this.groupBox5.Controls.Add(this.lblClassificationAttributes);
            this.groupBox5.Controls.Add(this.cmbClassificationAttribute);
            this.groupBox5.Controls.Add(this.chkSummarizeResults);
            this.groupBox5.Controls.Add(this.chkAutoUpdate);
            this.groupBox5.Location = new System.Drawing.Point(394, 21);
            this.groupBox5.Name = "groupBox5";
            this.groupBox5.Size = new System.Drawing.Size(316, 200);
            this.groupBox5.TabIndex = 0;
            this.groupBox5.TabStop = false;
            this.groupBox5.Text = "Options";
            // 
            // lnkResultsUpdates
            // 
            this.lnkResultsUpdates.AutoSize = true;
            this.lnkResultsUpdates.Location = new System.Drawing.Point(163, 56);
            this.lnkResultsUpdates.Name = "lnkResultsUpdates";
            this.lnkResultsUpdates.Size = new System.Drawing.Size(131, 13);
            this.lnkResultsUpdates.TabIndex = 4;
            this.lnkResultsUpdates.TabStop = true;
            this.lnkResultsUpdates.Text = "What are results updates?";
            this.lnkResultsUpdates.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.lnkResultsUpdates_LinkClicked);
            // 
            // lblClassificationAttributes
            // 
            this.lblClassificationAttributes.AutoSize = true;
            this.lblClassificationAttributes.Enabled = false;
            this.lblClassificationAttributes.Location = new System.Drawing.Point(5, 148);
            this.lblClassificationAttributes.Name = "lblClassificationAttributes";
            this.lblClassificationAttributes.Size = new System.Drawing.Size(112, 26);
            this.lblClassificationAttributes.TabIndex = 2;
            this.lblClassificationAttributes.Text = "Classification attribute \r\n     in Allocation Layer:";
            // 
            // cmbClassificationAttribute
            // 
            this.cmbClassificationAttribute.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbClassificationAttribute.Enabled = false;
            this.cmbClassificationAttribute.FormattingEnabled = true;
            this.cmbClassificationAttribute.Location = new System.Drawing.Point(129, 153);
            this.cmbClassificationAttribute.Name = "cmbClassificationAttribute";
            this.cmbClassificationAttribute.Size = new System.Drawing.Size(173, 21);
            this.cmbClassificationAttribute.TabIndex = 3;
            this.cmbClassificationAttribute.SelectedIndexChanged += new System.EventHandler(this.cmbClassificationAttribute_SelectedIndexChanged);
            // 
            // chkSummarizeResults
            // 
            this.chkSummarizeResults.AutoSize = true;
            this.chkSummarizeResults.Location = new System.Drawing.Point(8, 91);
            this.chkSummarizeResults.Name = "chkSummarizeResults";
            this.chkSummarizeResults.Size = new System.Drawing.Size(205, 30);
            this.chkSummarizeResults.TabIndex = 1;
            this.chkSummarizeResults.Text = "Summarize results by \r\n     different classification (e.g. County)";
            this.chkSummarizeResults.UseVisualStyleBackColor = true;
            this.chkSummarizeResults.CheckedChanged += new System.EventHandler(this.chkSummarizeResults_CheckedChanged);
            // 
            // chkAutoUpdate
            // 
            this.chkAutoUpdate.AutoSize = true;
            this.chkAutoUpdate.Location = new System.Drawing.Point(8, 36);
            this.chkAutoUpdate.Name = "chkAutoUpdate";
            this.chkAutoUpdate.Size = new System.Drawing.Size(281, 17);
            this.chkAutoUpdate.TabIndex = 0;
            this.chkAutoUpdate.Text = "Run results update automatically when inputs change.";
            this.chkAutoUpdate.UseVisualStyleBackColor = true;
            this.chkAutoUpdate.CheckedChanged += new System.EventHandler(this.chkAutoUpdate_CheckedChanged);
            // 
            // groupBox4
            // 
            this.groupBox4.Controls.Add(this.txtAllocator5Components);
            this.groupBox4.Controls.Add(this.label30);
            this.groupBox4.Location = new System.Drawing.Point(4, 3);
            this.groupBox4.Name = "groupBox4";
            this.groupBox4.Size = new System.Drawing.Size(374, 272);
            this.groupBox4.TabIndex = 1;
            this.groupBox4.TabStop = false;
            this.groupBox4.Text = "Wizard Outputs";
            // 
            // txtAllocator5Components
            // 
            this.txtAllocator5Components.BackColor = System.Drawing.Color.White;
            this.txtAllocator5Components.Cursor = System.Windows.Forms.Cursors.IBeam;
            this.txtAllocator5Components.Location = new System.Drawing.Point(9, 54);
            this.txtAllocator5Components.Multiline = true;
            this.txtAllocator5Components.Name = "txtAllocator5Components";
            this.txtAllocator5Components.ReadOnly = true;
            this.txtAllocator5Components.ScrollBars = System.Windows.Forms.ScrollBars.Both;
            this.txtAllocator5Components.Size = new System.Drawing.Size(359, 212);
            this.txtAllocator5Components.TabIndex = 1;
            this.txtAllocator5Components.TabStop = false;
            this.txtAllocator5Components.WordWrap = false;
            // 
            // label30
            // 
            this.label30.AutoSize = true;
            this.label30.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label30.Location = new System.Drawing.Point(6, 25);
            this.label30.Name = "label30";
            this.label30.Size = new System.Drawing.Size(271, 26);
            this.label30.TabIndex = 0;
            this.label30.Text = "The wizard will automatically create or update \r\nthe following analysis component" +
    "s:";
            // 
            // wzdSetUpOnlyFinish
            // 
            this.wzdSetUpOnlyFinish.Controls.Add(this.lnkSetupComponents);
            this.wzdSetUpOnlyFinish.Controls.Add(this.groupBox7);
            this.wzdSetUpOnlyFinish.FinishButtonEnabled = ActiproSoftware.Wizard.WizardButtonEnabledDefault.False;
            this.wzdSetUpOnlyFinish.HelpButtonVisible = false;
            this.wzdSetUpOnlyFinish.Location = new System.Drawing.Point(17, 76);
            this.wzdSetUpOnlyFinish.Name = "wzdSetUpOnlyFinish";
            this.wzdSetUpOnlyFinish.NextButtonVisible = false;
            this.wzdSetUpOnlyFinish.PageCaption = "Finish";
            this.wzdSetUpOnlyFinish.PageDescription = "This wizard allocates growth to geographic areas based on capacity and desirabili" +
    "ty.";
            this.wzdSetUpOnlyFinish.Size = new System.Drawing.Size(710, 278);
            this.wzdSetUpOnlyFinish.TabIndex = 0;
            // 
            // lnkSetupComponents
            // 
            this.lnkSetupComponents.AutoSize = true;
            this.lnkSetupComponents.Location = new System.Drawing.Point(465, 35);
            this.lnkSetupComponents.Name = "lnkSetupComponents";
            this.lnkSetupComponents.Size = new System.Drawing.Size(214, 13);
            this.lnkSetupComponents.TabIndex = 1;
            this.lnkSetupComponents.TabStop = true;
            this.lnkSetupComponents.Text = "What does setup Allocator components do?";
            this.lnkSetupComponents.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.lnkSetupComponents_LinkClicked);
            // 
            // groupBox7
            // 
            this.groupBox7.Controls.Add(this.rdRunSetup);
            this.groupBox7.Controls.Add(this.label68);
            this.groupBox7.Location = new System.Drawing.Point(37, 72);
            this.groupBox7.Name = "groupBox7";
            this.groupBox7.Size = new System.Drawing.Size(642, 146);
            this.groupBox7.TabIndex = 0;
            this.groupBox7.TabStop = false;
            this.groupBox7.Text = "Run";
            // 
            // rdRunSetup
            // 
            this.rdRunSetup.AutoSize = true;
            this.rdRunSetup.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.rdRunSetup.Location = new System.Drawing.Point(51, 75);
            this.rdRunSetup.Name = "rdRunSetup";
            this.rdRunSetup.Size = new System.Drawing.Size(64, 17);
            this.rdRunSetup.TabIndex = 0;
            this.rdRunSetup.TabStop = true;
            this.rdRunSetup.Text = "Set Up";
            this.rdRunSetup.UseVisualStyleBackColor = true;
            // 
            // label68
            // 
            this.label68.AutoSize = true;
            this.label68.Location = new System.Drawing.Point(315, 75);
            this.label68.Name = "label68";
            this.label68.Size = new System.Drawing.Size(282, 13);
            this.label68.TabIndex = 1;
            this.label68.Text = "Sets up Allocator components, but does not run allocation.";
            // 
            // wzdFinishPage
            // 
            this.wzdFinishPage.Controls.Add(this.grpScenarios);
            this.wzdFinishPage.Controls.Add(this.lnkRunType);
            this.wzdFinishPage.Controls.Add(this.grpDelete);
            this.wzdFinishPage.Controls.Add(this.grpRun);
            this.wzdFinishPage.HelpButtonVisible = false;
            this.wzdFinishPage.Location = new System.Drawing.Point(17, 76);
            this.wzdFinishPage.Name = "wzdFinishPage";
            this.wzdFinishPage.PageCaption = "Finish";
            this.wzdFinishPage.PageDescription = "This wizard allocates growth to geographic areas based on capacity and desirabli" +
    "lity.";
            this.wzdFinishPage.Size = new System.Drawing.Size(710, 278);
            this.wzdFinishPage.TabIndex = 0;
            // 
            // grpScenarios
            // 
            this.grpScenarios.Controls.Add(this.rdAllScenarios);
            this.grpScenarios.Controls.Add(this.rdActiveScenario);
            this.grpScenarios.Location = new System.Drawing.Point(18, 127);
            this.grpScenarios.Margin = new System.Windows.Forms.Padding(3, 0, 3, 3);
            this.grpScenarios.Name = "grpScenarios";
            this.grpScenarios.Padding = new System.Windows.Forms.Padding(3, 0, 3, 3);
            this.grpScenarios.Size = new System.Drawing.Size(689, 62);
            this.grpScenarios.TabIndex = 1;
            this.grpScenarios.TabStop = false;
            this.grpScenarios.Text = "Scenario";
            // 
            // rdAllScenarios
            // 
            this.rdAllScenarios.AutoSize = true;
            this.rdAllScenarios.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.rdAllScenarios.Location = new System.Drawing.Point(23, 40);
            this.rdAllScenarios.Name = "rdAllScenarios";
            this.rdAllScenarios.Size = new System.Drawing.Size(167, 17);
            this.rdAllScenarios.TabIndex = 1;
            this.rdAllScenarios.TabStop = true;
            this.rdAllScenarios.Text = "Allocate for all Scenarios";
            this.rdAllScenarios.UseVisualStyleBackColor = true;
            this.rdAllScenarios.CheckedChanged += new System.EventHandler(this.rdAllScenarios_CheckedChanged);
            // 
            // rdActiveScenario
            // 
            this.rdActiveScenario.AutoSize = true;
            this.rdActiveScenario.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.rdActiveScenario.Location = new System.Drawing.Point(23, 17);
            this.rdActiveScenario.Name = "rdActiveScenario";
            this.rdActiveScenario.Size = new System.Drawing.Size(211, 17);
            this.rdActiveScenario.TabIndex = 0;
            this.rdActiveScenario.TabStop = true;
            this.rdActiveScenario.Text = "Allocate for Active Scenario only";
            this.rdActiveScenario.UseVisualStyleBackColor = true;
            this.rdActiveScenario.CheckedChanged += new System.EventHandler(this.rdActiveScenario_CheckedChanged);
            // 
            // lnkRunType
            // 
            this.lnkRunType.AutoSize = true;
            this.lnkRunType.Location = new System.Drawing.Point(526, -1);
            this.lnkRunType.Name = "lnkRunType";
            this.lnkRunType.Size = new System.Drawing.Size(168, 13);
            this.lnkRunType.TabIndex = 3;
            this.lnkRunType.TabStop = true;
            this.lnkRunType.Text = "Which Run type should I choose?";
            this.lnkRunType.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.lnkRunType_LinkClicked);
            // 
            // grpDelete
            // 
            this.grpDelete.Controls.Add(this.rdDelete);
            this.grpDelete.Controls.Add(this.label32);
            this.grpDelete.Enabled = false;
            this.grpDelete.Location = new System.Drawing.Point(18, 210);
            this.grpDelete.Margin = new System.Windows.Forms.Padding(3, 0, 3, 3);
            this.grpDelete.Name = "grpDelete";
            this.grpDelete.Padding = new System.Windows.Forms.Padding(3, 0, 3, 3);
            this.grpDelete.Size = new System.Drawing.Size(689, 55);
            this.grpDelete.TabIndex = 2;
            this.grpDelete.TabStop = false;
            this.grpDelete.Text = "Delete";
            // 
            // rdDelete
            // 
            this.rdDelete.AutoSize = true;
            this.rdDelete.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.rdDelete.Location = new System.Drawing.Point(23, 22);
            this.rdDelete.Name = "rdDelete";
            this.rdDelete.Size = new System.Drawing.Size(62, 17);
            this.rdDelete.TabIndex = 0;
            this.rdDelete.TabStop = true;
            this.rdDelete.Text = "Delete";
            this.rdDelete.UseVisualStyleBackColor = true;
            this.rdDelete.CheckedChanged += new System.EventHandler(this.rdRunDelete_CheckedChanged);
            // 
            // label32
            // 
            this.label32.AutoSize = true;
            this.label32.Location = new System.Drawing.Point(204, 13);
            this.label32.Name = "label32";
            this.label32.Size = new System.Drawing.Size(457, 26);
            this.label32.TabIndex = 1;
            this.label32.Text = "Deletes all analysis components that have been created by this wizard for the cur" +
    "rent allocation \r\nlayer.  Includes attributes, assumptions, indicators, categori" +
    "es, and charts for all scenarios. ";
            // 
            // grpRun
            // 
            this.grpRun.Controls.Add(this.lblSetupOnly);
            this.grpRun.Controls.Add(this.rdSetupOnly);
            this.grpRun.Controls.Add(this.rdRunIncrement);
            this.grpRun.Controls.Add(this.rdRunOverwrite);
            this.grpRun.Controls.Add(this.lblRunIncrementDesc);
            this.grpRun.Controls.Add(this.lblOverwrite);
            this.grpRun.Location = new System.Drawing.Point(18, 11);
            this.grpRun.Name = "grpRun";
            this.grpRun.Size = new System.Drawing.Size(689, 93);
            this.grpRun.TabIndex = 0;
            this.grpRun.TabStop = false;
            this.grpRun.Text = "Run";
            // 
            // lblSetupOnly
            // 
            this.lblSetupOnly.AutoSize = true;
            this.lblSetupOnly.Location = new System.Drawing.Point(204, 58);
            this.lblSetupOnly.Name = "lblSetupOnly";
            this.lblSetupOnly.Size = new System.Drawing.Size(318, 26);
            this.lblSetupOnly.TabIndex = 5;
            this.lblSetupOnly.Text = "Instructs the wizard to set up all the components of the allocation, \r\nbut not to " +
    "run the allocation at this time.";
            // 
            // rdSetupOnly
            // 
            this.rdSetupOnly.AutoSize = true;
            this.rdSetupOnly.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.rdSetupOnly.Location = new System.Drawing.Point(22, 67);
            this.rdSetupOnly.Name = "rdSetupOnly";
            this.rdSetupOnly.Size = new System.Drawing.Size(93, 17);
            this.rdSetupOnly.TabIndex = 4;
            this.rdSetupOnly.TabStop = true;
            this.rdSetupOnly.Text = "Set Up Only";
            this.rdSetupOnly.UseVisualStyleBackColor = true;
            // 
            // rdRunIncrement
            // 
            this.rdRunIncrement.AutoSize = true;
            this.rdRunIncrement.Enabled = false;
            this.rdRunIncrement.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.rdRunIncrement.Location = new System.Drawing.Point(22, 43);
            this.rdRunIncrement.Name = "rdRunIncrement";
            this.rdRunIncrement.Size = new System.Drawing.Size(116, 17);
            this.rdRunIncrement.TabIndex = 1;
            this.rdRunIncrement.TabStop = true;
            this.rdRunIncrement.Text = "Run - Increment";
            this.rdRunIncrement.UseVisualStyleBackColor = true;
            this.rdRunIncrement.CheckedChanged += new System.EventHandler(this.rdRunIncrement_CheckedChanged);
            // 
            // rdRunOverwrite
            // 
            this.rdRunOverwrite.AutoSize = true;
            this.rdRunOverwrite.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.rdRunOverwrite.Location = new System.Drawing.Point(22, 20);
            this.rdRunOverwrite.Name = "rdRunOverwrite";
            this.rdRunOverwrite.Size = new System.Drawing.Size(114, 17);
            this.rdRunOverwrite.TabIndex = 0;
            this.rdRunOverwrite.TabStop = true;
            this.rdRunOverwrite.Text = "Run - Overwrite";
            this.rdRunOverwrite.UseVisualStyleBackColor = true;
            this.rdRunOverwrite.CheckedChanged += new System.EventHandler(this.rdRunOverwrite_CheckedChanged);
            // 
            // lblRunIncrementDesc
            // 
            this.lblRunIncrementDesc.AutoSize = true;
            this.lblRunIncrementDesc.Enabled = false;
            this.lblRunIncrementDesc.Location = new System.Drawing.Point(204, 40);
            this.lblRunIncrementDesc.Name = "lblRunIncrementDesc";
            this.lblRunIncrementDesc.Size = new System.Drawing.Size(322, 13);
            this.lblRunIncrementDesc.TabIndex = 3;
            this.lblRunIncrementDesc.Text = "Runs an allocation that adds more growth to the existing allocation.";
            // 
            // lblOverwrite
            // 
            this.lblOverwrite.AutoSize = true;
            this.lblOverwrite.Location = new System.Drawing.Point(204, 17);
            this.lblOverwrite.Name = "lblOverwrite";
            this.lblOverwrite.Size = new System.Drawing.Size(369, 13);
            this.lblOverwrite.TabIndex = 2;
            this.lblOverwrite.Text = "Removes all existing results (if any) in the scenario and runs a new allocation.";
            // 
            // pctBreadcrumbs
            // 
            this.pctBreadcrumbs.InitialImage = null;
            this.pctBreadcrumbs.Location = new System.Drawing.Point(10, 9);
            this.pctBreadcrumbs.Name = "pctBreadcrumbs";
            this.pctBreadcrumbs.Size = new System.Drawing.Size(746, 64);
            this.pctBreadcrumbs.SizeMode = System.Windows.Forms.PictureBoxSizeMode.CenterImage;
            this.pctBreadcrumbs.TabIndex = 1;
            this.pctBreadcrumbs.TabStop = false;
            // 
            // dataGridViewTextBoxColumn1
            // 
            this.dataGridViewTextBoxColumn1.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.dataGridViewTextBoxColumn1.HeaderText = "Land Uses";
            this.dataGridViewTextBoxColumn1.Name = "dataGridViewTextBoxColumn1";
            this.dataGridViewTextBoxColumn1.ReadOnly = true;
            // 
            // dataGridViewTextBoxColumn2
            // 
            this.dataGridViewTextBoxColumn2.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.dataGridViewTextBoxColumn2.HeaderText = "Short Code";
            this.dataGridViewTextBoxColumn2.Name = "dataGridViewTextBoxColumn2";
            this.dataGridViewTextBoxColumn2.ReadOnly = true;
            this.dataGridViewTextBoxColumn2.Resizable = System.Windows.Forms.DataGridViewTriState.False;
            // 
            // dataGridViewCheckBoxColumn1
            // 
            this.dataGridViewCheckBoxColumn1.HeaderText = "Include";
            this.dataGridViewCheckBoxColumn1.Name = "dataGridViewCheckBoxColumn1";
            this.dataGridViewCheckBoxColumn1.Resizable = System.Windows.Forms.DataGridViewTriState.False;
            this.dataGridViewCheckBoxColumn1.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.Automatic;
            this.dataGridViewCheckBoxColumn1.Width = 50;
            // 
            // dataGridViewTextBoxColumn3
            // 
            this.dataGridViewTextBoxColumn3.HeaderText = "Short Code";
            this.dataGridViewTextBoxColumn3.MaxInputLength = 3;
            this.dataGridViewTextBoxColumn3.Name = "dataGridViewTextBoxColumn3";
            this.dataGridViewTextBoxColumn3.ReadOnly = true;
            this.dataGridViewTextBoxColumn3.Resizable = System.Windows.Forms.DataGridViewTriState.False;
            this.dataGridViewTextBoxColumn3.Width = 83;
            // 
            // dataGridViewTextBoxColumn4
            // 
            this.dataGridViewTextBoxColumn4.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.dataGridViewTextBoxColumn4.HeaderText = "Land Uses";
            this.dataGridViewTextBoxColumn4.Name = "dataGridViewTextBoxColumn4";
            this.dataGridViewTextBoxColumn4.ReadOnly = true;
            // 
            // dataGridViewTextBoxColumn5
            // 
            this.dataGridViewTextBoxColumn5.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.dataGridViewTextBoxColumn5.HeaderText = "Land Uses";
            this.dataGridViewTextBoxColumn5.Name = "dataGridViewTextBoxColumn5";
            this.dataGridViewTextBoxColumn5.ReadOnly = true;
            // 
            // dataGridViewTextBoxColumn6
            // 
            this.dataGridViewTextBoxColumn6.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill;
            this.dataGridViewTextBoxColumn6.HeaderText = "Land Uses";
            this.dataGridViewTextBoxColumn6.Name = "dataGridViewTextBoxColumn6";
            this.dataGridViewTextBoxColumn6.ReadOnly = true;
            // 
            // Allocator5Wizard
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(766, 487);
            this.Controls.Add(this.pctBreadcrumbs);
            this.Controls.Add(this.wzdAllocator5);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.Name = "Allocator5Wizard";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Allocator 5 Wizard";
            this.wzdAllocator5.ResumeLayout(false);
            this.wzdAllocator5.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pctAllocator5Logo)).EndInit();
            this.wzdWelcomePage.ResumeLayout(false);
            this.wzdWelcomePage.PerformLayout();
            this.groupBox6.ResumeLayout(false);
            this.groupBox6.PerformLayout();
            this.grpBoxSubregions.ResumeLayout(false);
            this.grpBoxSubregions.PerformLayout();
            this.grpBoxLandUses.ResumeLayout(false);
            this.grpBoxLandUses.PerformLayout();
            this.grpBoxTableSetup.ResumeLayout(false);
            this.grpBoxTableSetup.PerformLayout();
            this.wzdCapacityPage.ResumeLayout(false);
            this.wzdCapacityPage.PerformLayout();
            this.wzdCapacityLuSubregionsPage.ResumeLayout(false);
            this.wzdCapacityLuSubregionsPage.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgCapacityAttributes)).EndInit();
            this.wzdTableSetupPage.ResumeLayout(false);
            this.wzdTableSetupPage.PerformLayout();
            this.wzdDesirabilityPage.ResumeLayout(false);
            this.wzdDesirabilityPage.PerformLayout();
            this.groupBox10.ResumeLayout(false);
            this.groupBox10.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.trkRandomness)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.pctDesInfo)).EndInit();
            this.wzdDesirabilityLuSubregionsPage.ResumeLayout(false);
            this.wzdDesirabilityLuSubregionsPage.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgDesirabilityAttributes)).EndInit();
            this.groupBox12.ResumeLayout(false);
            this.groupBox12.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.trkRandomnessLuSubs)).EndInit();
            this.wzdLandUsePage.ResumeLayout(false);
            this.wzdLandUsePage.PerformLayout();
            this.groupBox1.ResumeLayout(false);
            this.groupBox1.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgLandUses)).EndInit();
            this.wzdGrowthAmountPage.ResumeLayout(false);
            this.wzdGrowthAmountPage.PerformLayout();
            this.wzdGrowthSubregionsPage.ResumeLayout(false);
            this.wzdGrowthSubregionsPage.PerformLayout();
            this.wzdGrowthLandUsesPage.ResumeLayout(false);
            this.wzdGrowthLandUsesPage.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgGrowthLandUses)).EndInit();
            this.groupBox11.ResumeLayout(false);
            this.groupBox11.PerformLayout();
            this.wzdGrowthLuSubregionsPage.ResumeLayout(false);
            this.wzdGrowthLuSubregionsPage.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgGrowthLuSubregions)).EndInit();
            this.wzdCyclesPage.ResumeLayout(false);
            this.groupBox3.ResumeLayout(false);
            this.groupBox3.PerformLayout();
            this.grpCycleGroup.ResumeLayout(false);
            this.grpCycleGroup.PerformLayout();
            this.wzdResultsPage.ResumeLayout(false);
            this.wzdResultsPage.PerformLayout();
            this.groupBox5.ResumeLayout(false);
            this.groupBox5.PerformLayout();
            this.groupBox4.ResumeLayout(false);
            this.groupBox4.PerformLayout();
            this.wzdSetUpOnlyFinish.ResumeLayout(false);
            this.wzdSetUpOnlyFinish.PerformLayout();
            this.groupBox7.ResumeLayout(false);
            this.groupBox7.PerformLayout();
            this.wzdFinishPage.ResumeLayout(false);
            this.wzdFinishPage.PerformLayout();
            this.grpScenarios.ResumeLayout(false);
            this.grpScenarios.PerformLayout();
            this.grpDelete.ResumeLayout(false);
            this.grpDelete.PerformLayout();
            this.grpRun.ResumeLayout(false);
            this.grpRun.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pctBreadcrumbs)).EndInit();
            this.ResumeLayout(false);

        }        
    }
}
