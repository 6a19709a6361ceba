using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using System.Runtime.CompilerServices;
using System.Diagnostics;

namespace RenmeLix.CustomImpacts
{
    public partial class CustomImpactsWizard : Form
    {
        /// <summary>
        /// Designer-built layout; the Pages order sets navigation, and both hidden pages stay
        /// disabled until enabled.
        /// </summary>
        [DebuggerStepThrough()]private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(CustomImpactsWizard));
            this.tooltipCustomImpactsWizard = new System.Windows.Forms.ToolTip(this.components);
            this.btnHelp = new System.Windows.Forms.Button();
            this.backgroundWorker1 = new System.ComponentModel.BackgroundWorker();
            this.wzFinished = new ActiproSoftware.Wizard.WizardPage();
            this.wzdCImpacts = new ActiproSoftware.Wizard.Wizard();
            this.pctReport = new System.Windows.Forms.PictureBox();
            this.wzdModelType = new ActiproSoftware.Wizard.WizardPage();
            this.helpLink_howCompareCommon = new System.Windows.Forms.LinkLabel();
            this.customImpactTextBox = new System.Windows.Forms.TextBox();
            this.tableLayoutPanel1 = new System.Windows.Forms.TableLayoutPanel();
            this.featuresBasedRadioBtn = new System.Windows.Forms.RadioButton();
            this.countLbl = new System.Windows.Forms.Label();
            this.itemsRadioBtn = new System.Windows.Forms.RadioButton();
            this.label10 = new System.Windows.Forms.Label();
            this.label9 = new System.Windows.Forms.Label();
            this.featuresBasedLink = new System.Windows.Forms.LinkLabel();
            this.itemsLink = new System.Windows.Forms.LinkLabel();
            this.addAmtLbl = new System.Windows.Forms.Label();
            this.perFeatureAttrRadioBtn = new System.Windows.Forms.RadioButton();
            this.perFeatureAttrLink = new System.Windows.Forms.LinkLabel();
            this.label12 = new System.Windows.Forms.Label();
            this.classifyLbl = new System.Windows.Forms.Label();
            this.byAttrLink = new System.Windows.Forms.LinkLabel();
            this.proximityLink = new System.Windows.Forms.LinkLabel();
            this.classifyByAttrRadioBtn = new System.Windows.Forms.RadioButton();
            this.classifyByProxRadioBtn = new System.Windows.Forms.RadioButton();
            this.label13 = new System.Windows.Forms.Label();
            this.label14 = new System.Windows.Forms.Label();
            this.label15 = new System.Windows.Forms.Label();
            this.exampleLbl = new System.Windows.Forms.Label();
            this.label8 = new System.Windows.Forms.Label();
            this.lblCustomImpact = new System.Windows.Forms.Label();
            this.wzdCountFeaturesLoc = new ActiproSoftware.Wizard.WizardPage();
            this.helpLink_countFeatures = new System.Windows.Forms.LinkLabel();
            this.countAllCheckBox = new System.Windows.Forms.CheckBox();
            this.lblExample2 = new System.Windows.Forms.Label();
            this.layerComboBox = new System.Windows.Forms.ComboBox();
            this.label4 = new System.Windows.Forms.Label();
            this.label3 = new System.Windows.Forms.Label();
            this.label2 = new System.Windows.Forms.Label();
            this.lblCustomImpactPg1 = new System.Windows.Forms.Label();
            this.label1 = new System.Windows.Forms.Label();
            this.grpbxCountFeatures = new System.Windows.Forms.GroupBox();
            this.groupBoxNearFeature = new System.Windows.Forms.GroupBox();
            this.btnNewAssump_CntFeatures = new System.Windows.Forms.Button();
            this.exactNumRadioBtn = new System.Windows.Forms.RadioButton();
            this.exactNumTextBox = new System.Windows.Forms.TextBox();
            this.label6 = new System.Windows.Forms.Label();
            this.exampleLbl5 = new System.Windows.Forms.Label();
            this.assumptionRadioBtn = new System.Windows.Forms.RadioButton();
            this.cboPOI_Units = new System.Windows.Forms.ComboBox();
            this.assumptionComboBox = new System.Windows.Forms.ComboBox();
            this.whereBtn = new System.Windows.Forms.Button();
            this.countRadioBtn = new System.Windows.Forms.RadioButton();
            this.advancedBtn = new System.Windows.Forms.Button();
            this.maxDistLbl = new System.Windows.Forms.Label();
            this.exampleLbl4 = new System.Windows.Forms.Label();
            this.secondLyrComboBox2 = new System.Windows.Forms.ComboBox();
            this.nearFeatureRadioBtn = new System.Windows.Forms.RadioButton();
            this.overlapLbl2 = new System.Windows.Forms.Label();
            this.overlapLbl = new System.Windows.Forms.Label();
            this.layerIntersectcomboBox = new System.Windows.Forms.ComboBox();
            this.label5 = new System.Windows.Forms.Label();
            this.secondLyrComboBox = new System.Windows.Forms.ComboBox();
            this.overlapRadioBtn = new System.Windows.Forms.RadioButton();
            this.wzdCountItems = new ActiproSoftware.Wizard.WizardPage();
            this.featureComboBox = new System.Windows.Forms.ComboBox();
            this.label16 = new System.Windows.Forms.Label();
            this.exampleLbl1 = new System.Windows.Forms.Label();
            this.nameOfItem = new System.Windows.Forms.TextBox();
            this.layerContainingLbl = new System.Windows.Forms.Label();
            this.label7 = new System.Windows.Forms.Label();
            this.detailsLink = new System.Windows.Forms.LinkLabel();
            this.label26 = new System.Windows.Forms.Label();
            this.label25 = new System.Windows.Forms.Label();
            this.lblCustomImpactPg2 = new System.Windows.Forms.Label();
            this.label24 = new System.Windows.Forms.Label();
            this.grpbxNumofItems = new System.Windows.Forms.GroupBox();
            this.btnNewAssump_CntItems = new System.Windows.Forms.Button();
            this.label11 = new System.Windows.Forms.Label();
            this.button2 = new System.Windows.Forms.Button();
            this.meetConditionsRadioBtn = new System.Windows.Forms.RadioButton();
            this.advancedCountItemsBtn = new System.Windows.Forms.Button();
            this.exampleLable4 = new System.Windows.Forms.Label();
            this.exampleLbl3 = new System.Windows.Forms.Label();
            this.assumpComboBox2 = new System.Windows.Forms.ComboBox();
            this.existingAttrComboBox = new System.Windows.Forms.ComboBox();
            this.useExistingAttrRadioBtn = new System.Windows.Forms.RadioButton();
            this.useAssumpRadioBtn = new System.Windows.Forms.RadioButton();
            this.exampleLbl2 = new System.Windows.Forms.Label();
            this.useExactNumTextBox = new System.Windows.Forms.TextBox();
            this.useExactNumRadioBtn = new System.Windows.Forms.RadioButton();
            this.wzdAddAmtsPerFeature = new ActiproSoftware.Wizard.WizardPage();
            this.label33 = new System.Windows.Forms.Label();
            this.layerComboBox2 = new System.Windows.Forms.ComboBox();
            this.label29 = new System.Windows.Forms.Label();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.button4 = new System.Windows.Forms.Button();
            this.radioButton1 = new System.Windows.Forms.RadioButton();
            this.Advbutton_addAmts = new System.Windows.Forms.Button();
            this.label30 = new System.Windows.Forms.Label();
            this.label31 = new System.Windows.Forms.Label();
            this.assumptionComboBox3 = new System.Windows.Forms.ComboBox();
            this.newAssumpBtn3 = new System.Windows.Forms.Button();
            this.comboBox4 = new System.Windows.Forms.ComboBox();
            this.radioButton2 = new System.Windows.Forms.RadioButton();
            this.radioButton3 = new System.Windows.Forms.RadioButton();
            this.label32 = new System.Windows.Forms.Label();
            this.exactNum_AddAmts = new System.Windows.Forms.TextBox();
            this.radioButton4 = new System.Windows.Forms.RadioButton();
            this.detailsLinkLbl = new System.Windows.Forms.LinkLabel();
            this.exampleLbl10 = new System.Windows.Forms.Label();
            this.addAmtsLbl = new System.Windows.Forms.Label();
            this.lblCustomImpactPg3 = new System.Windows.Forms.Label();
            this.label28 = new System.Windows.Forms.Label();
            this.wzdAddAmts2 = new ActiproSoftware.Wizard.WizardPage();
            this.label41 = new System.Windows.Forms.Label();
            this.label27 = new System.Windows.Forms.Label();
            this.cboAddAmts_ToUnits = new System.Windows.Forms.ComboBox();
            this.cboAddAmts_FromUnits = new System.Windows.Forms.ComboBox();
            this.label18 = new System.Windows.Forms.Label();
            this.nameOfItem_addAmts = new System.Windows.Forms.TextBox();
            this.label19 = new System.Windows.Forms.Label();
            this.label35 = new System.Windows.Forms.Label();
            this.attributeComboBox_addAmts = new System.Windows.Forms.ComboBox();
            this.label43 = new System.Windows.Forms.Label();
            this.label34 = new System.Windows.Forms.Label();
            this.layerComboBox_addAmts = new System.Windows.Forms.ComboBox();
            this.groupBox2 = new System.Windows.Forms.GroupBox();
            this.label21 = new System.Windows.Forms.Label();
            this.btnNewAssump_AddAmts = new System.Windows.Forms.Button();
            this.label36 = new System.Windows.Forms.Label();
            this.assumptionComboBox_addAmts = new System.Windows.Forms.ComboBox();
            this.variableAssumRadioBtn_addAmts = new System.Windows.Forms.RadioButton();
            this.label37 = new System.Windows.Forms.Label();
            this.exactNumTextBox_addAmts = new System.Windows.Forms.TextBox();
            this.exactNumRadioBtn_addAmts = new System.Windows.Forms.RadioButton();
            this.label38 = new System.Windows.Forms.Label();
            this.detailsLink_addAmts = new System.Windows.Forms.LinkLabel();
            this.label39 = new System.Windows.Forms.Label();
            this.label40 = new System.Windows.Forms.Label();
            this.lblCustomImpactPg4 = new System.Windows.Forms.Label();
            this.label42 = new System.Windows.Forms.Label();
            this.wzdClassifyAndCount = new ActiproSoftware.Wizard.WizardPage();
            this.dgClassify = new System.Windows.Forms.DataGrid();
            this.label23 = new System.Windows.Forms.Label();
            this.numClasses_ComboBox = new System.Windows.Forms.ComboBox();
            this.label22 = new System.Windows.Forms.Label();
            this.attributeComboBox_classify2 = new System.Windows.Forms.ComboBox();
            this.classifyBtn = new System.Windows.Forms.Button();
            this.label20 = new System.Windows.Forms.Label();
            this.classifyExistingAttrRadioBtn = new System.Windows.Forms.RadioButton();
            this.classifyDistributionRadioBtn = new System.Windows.Forms.RadioButton();
            this.classifyAdvNameLabel = new System.Windows.Forms.Label();
            this.classifyAdvValueLabel = new System.Windows.Forms.Label();
            this.label52 = new System.Windows.Forms.Label();
            this.label44 = new System.Windows.Forms.Label();
            this.attributeComboBox_classify = new System.Windows.Forms.ComboBox();
            this.label45 = new System.Windows.Forms.Label();
            this.label46 = new System.Windows.Forms.Label();
            this.layerComboBox_classify = new System.Windows.Forms.ComboBox();
            this.label47 = new System.Windows.Forms.Label();
            this.linkLabel1 = new System.Windows.Forms.LinkLabel();
            this.label48 = new System.Windows.Forms.Label();
            this.label49 = new System.Windows.Forms.Label();
            this.lblCustomImpactPg5 = new System.Windows.Forms.Label();
            this.label51 = new System.Windows.Forms.Label();
            this.wzdClassifyAndCountBy = new ActiproSoftware.Wizard.WizardPage();
            this.label66 = new System.Windows.Forms.Label();
            this.attrComboBox_classify = new System.Windows.Forms.ComboBox();
            this.label67 = new System.Windows.Forms.Label();
            this.label57 = new System.Windows.Forms.Label();
            this.label58 = new System.Windows.Forms.Label();
            this.layerComboBox_classifyNear = new System.Windows.Forms.ComboBox();
            this.label59 = new System.Windows.Forms.Label();
            this.label60 = new System.Windows.Forms.Label();
            this.layerComboBox_classifyProx = new System.Windows.Forms.ComboBox();
            this.label61 = new System.Windows.Forms.Label();
            this.linkLabel2 = new System.Windows.Forms.LinkLabel();
            this.label62 = new System.Windows.Forms.Label();
            this.label63 = new System.Windows.Forms.Label();
            this.lblCustomImpactPg6 = new System.Windows.Forms.Label();
            this.label65 = new System.Windows.Forms.Label();
            this.wzdOutputs = new ActiproSoftware.Wizard.WizardPage();
            this.outputsLbl = new System.Windows.Forms.Label();
            this.lblCustomImpactOutputPg = new System.Windows.Forms.Label();
            this.label17 = new System.Windows.Forms.Label();
            this.grpbxOutput = new System.Windows.Forms.GroupBox();
            this.lstvwIndicators = new System.Windows.Forms.ListView();
            this.chIndicators = new System.Windows.Forms.ColumnHeader();
            this.lstvwAttributesOut = new System.Windows.Forms.ListView();
            this.chAttributes = new System.Windows.Forms.ColumnHeader();
            this.lstvwAssumptionsOut = new System.Windows.Forms.ListView();
            this.chAssumptions = new System.Windows.Forms.ColumnHeader();
            this.lstvwChartsOut = new System.Windows.Forms.ListView();
            this.chCharts = new System.Windows.Forms.ColumnHeader();
            this.wzdIndexPage = new ActiproSoftware.Wizard.WizardPage();
            this.pnlGrid = new System.Windows.Forms.Panel();
            this.btnDuplicate = new System.Windows.Forms.Button();
            this.btnProperties = new System.Windows.Forms.Button();
            this.btnDelete = new System.Windows.Forms.Button();
            this.btnHelp1 = new System.Windows.Forms.Button();
            this.btnNew = new System.Windows.Forms.Button();
            this.lblScreenTitle = new System.Windows.Forms.Label();
            this.wzdCImpacts.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pctReport)).BeginInit();
            this.wzdModelType.SuspendLayout();
            this.tableLayoutPanel1.SuspendLayout();
            this.wzdCountFeaturesLoc.SuspendLayout();
            this.grpbxCountFeatures.SuspendLayout();
            this.groupBoxNearFeature.SuspendLayout();
            this.wzdCountItems.SuspendLayout();
            this.grpbxNumofItems.SuspendLayout();
            this.wzdAddAmtsPerFeature.SuspendLayout();
            this.groupBox1.SuspendLayout();
            this.wzdAddAmts2.SuspendLayout();
            this.groupBox2.SuspendLayout();
            this.wzdClassifyAndCount.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgClassify)).BeginInit();
            this.wzdClassifyAndCountBy.SuspendLayout();
            this.wzdOutputs.SuspendLayout();
            this.grpbxOutput.SuspendLayout();
            this.wzdIndexPage.SuspendLayout();
            this.SuspendLayout();

            // 
            // btnHelp
            // 
            this.btnHelp.Anchor = (System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left);
            this.btnHelp.BackColor = System.Drawing.SystemColors.Control;
            this.btnHelp.Image = (System.Drawing.Image)(resources.GetObject("btnHelp.Image"));
            this.btnHelp.Location = new System.Drawing.Point(8, 456);
            this.btnHelp.Name = "btnHelp";
            this.btnHelp.Size = new System.Drawing.Size(28, 28);
            this.btnHelp.TabIndex = 2;
            this.tooltipCustomImpactsWizard.SetToolTip(this.btnHelp, "Open Scenario 360 Help");
            this.btnHelp.UseVisualStyleBackColor = false;
            this.btnHelp.Click += new System.EventHandler(this.btnHelp_Click);
            // 
            // wzFinished
            // 
            this.wzFinished.CancelButtonEnabled = ActiproSoftware.Wizard.WizardButtonEnabledDefault.True;
            this.wzFinished.Location = new System.Drawing.Point(17, 76);
            this.wzFinished.Name = "wzFinished";
            this.wzFinished.NextButtonEnabled = ActiproSoftware.Wizard.WizardButtonEnabledDefault.False;
            this.wzFinished.FinishButtonEnabled = ActiproSoftware.Wizard.WizardButtonEnabledDefault.True;
            this.wzFinished.NextButtonVisible = false;
            this.wzFinished.HelpButtonVisible = false;
            this.wzFinished.Size = new System.Drawing.Size(608, 360);
            this.wzFinished.TabIndex = 101;
            this.wzFinished.PageCaption = "Finished";
            this.wzFinished.PageDescription = "You have now created a custom impact for your Analysis.";
            this.wzFinished.PageTitleBarText = "Finished";
            // 
            // wizard
            // 
            this.wzdCImpacts.BackButtonBackColor = System.Drawing.SystemColors.Control;
            this.wzdCImpacts.BackColor = System.Drawing.Color.WhiteSmoke;
            this.wzdCImpacts.ButtonFlatStyle = System.Windows.Forms.FlatStyle.System;
            this.wzdCImpacts.CancelButtonBackColor = System.Drawing.SystemColors.Control;
            this.wzdCImpacts.CancelButtonTabIndex = 3;
            this.wzdCImpacts.CausesValidation = false;
            this.wzdCImpacts.Controls.Add(this.pctReport);
            this.wzdCImpacts.Controls.Add(this.btnHelp);
            this.wzdCImpacts.Controls.Add(this.wzdModelType);
            this.wzdCImpacts.Controls.Add(this.wzdCountFeaturesLoc);
            this.wzdCImpacts.Controls.Add(this.wzdCountItems);
            this.wzdCImpacts.Controls.Add(this.wzdAddAmtsPerFeature);
            this.wzdCImpacts.Controls.Add(this.wzdAddAmts2);
            this.wzdCImpacts.Controls.Add(this.wzdClassifyAndCount);
            this.wzdCImpacts.Controls.Add(this.wzdClassifyAndCountBy);
            this.wzdCImpacts.Controls.Add(this.wzdOutputs);
            this.wzdCImpacts.Controls.Add(this.wzdIndexPage);
            this.wzdCImpacts.Dock = System.Windows.Forms.DockStyle.Fill;
            this.wzdCImpacts.FinishButtonBackColor = System.Drawing.SystemColors.Control;
            this.wzdCImpacts.FinishButtonTabIndex = 0;
            this.wzdCImpacts.FormAcceptButton = (ActiproSoftware.Wizard.WizardAcceptButtonDefault)1;
            this.wzdCImpacts.FormCancelButton = (ActiproSoftware.Wizard.WizardCancelButtonDefault)1;
            this.wzdCImpacts.HeaderImage = (System.Drawing.Image)(resources.GetObject("wzdCImpacts.HeaderImage"));
            this.wzdCImpacts.HelpButtonBackColor = System.Drawing.SystemColors.Control;
            this.wzdCImpacts.HelpButtonTabIndex = 100;
            this.wzdCImpacts.Location = new System.Drawing.Point(0, 0);
            this.wzdCImpacts.MaximumSize = new System.Drawing.Size(0, 500);
            this.wzdCImpacts.Name = "wzdCImpacts";
            this.wzdCImpacts.NextButtonBackColor = System.Drawing.SystemColors.Control;
            this.wzdCImpacts.NextButtonTabIndex = 0;
            this.wzdCImpacts.PageCaptionFont = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point,
            ((byte)(0)));
            this.wzdCImpacts.Pages.AddRange(new ActiproSoftware.Wizard.WizardPage[] {
            this.wzdModelType,
            this.wzdCountFeaturesLoc,
            this.wzdCountItems,
            this.wzdAddAmtsPerFeature,
            this.wzdAddAmts2,
            this.wzdClassifyAndCount,
            this.wzdClassifyAndCountBy,
            this.wzdOutputs,
            this.wzdIndexPage});
            this.wzdCImpacts.Size = new System.Drawing.Size(634, 487);
            this.wzdCImpacts.TabIndex = 0;
            this.wzdCImpacts.AfterPageSelect += new System.EventHandler(this.wzdCImpacts_AfterPageSelect);
            this.wzdCImpacts.FinishButtonClick += new System.EventHandler(this.wzdCImpacts_FinishButtonClick);
            // 
            // pctReport
            // 
            this.pctReport.Image = ((System.Drawing.Image)(resources.GetObject("pctReport.Image")));
            this.pctReport.Location = new System.Drawing.Point(8, 8);
            this.pctReport.Name = "pctReport";
            this.pctReport.Size = new System.Drawing.Size(32, 32);
            this.pctReport.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pctReport.TabIndex = 27;
            this.pctReport.TabStop = false;
            // 
            // wzdModelType
            // 
            this.wzdModelType.BackButtonEnabled = ActiproSoftware.Wizard.WizardButtonEnabledDefault.False;
            this.wzdModelType.BackButtonVisible = false;
            this.wzdModelType.Controls.Add(this.helpLink_howCompareCommon);
            this.wzdModelType.Controls.Add(this.customImpactTextBox);
            this.wzdModelType.Controls.Add(this.tableLayoutPanel1);
            this.wzdModelType.Controls.Add(this.label15);
            this.wzdModelType.Controls.Add(this.exampleLbl);
            this.wzdModelType.Controls.Add(this.label8);
            this.wzdModelType.Controls.Add(this.lblCustomImpact);
            this.wzdModelType.FinishButtonEnabled = ActiproSoftware.Wizard.WizardButtonEnabledDefault.False;
            this.wzdModelType.FinishButtonVisible = false;
            this.wzdModelType.HelpButtonVisible = false;
            this.wzdModelType.Location = new System.Drawing.Point(17, 76);
            this.wzdModelType.Name = "wzdModelType";
            this.wzdModelType.NextButtonEnabled = ActiproSoftware.Wizard.WizardButtonEnabledDefault.True;
            this.wzdModelType.Size = new System.Drawing.Size(600, 356);
            this.wzdModelType.TabIndex = 0;
            this.wzdModelType.NextButtonClick += new ActiproSoftware.Wizard.WizardPageCancelEventHandler(this.wzdModelType_NextButtonClick);
            this.wzdModelType.PageCaption = "Welcome to the Custom Impacts Wizard";
            this.wzdModelType.PageDescription = "This wizard will create a model with all the components (dynamic attributes, assumptions, indicators, and charts) you need for particular kinds of measurements.";
            this.wzdModelType.PageTitleBarText = "Model Type";
            // 
            // helpLink_howCompareCommon
            // 
            this.helpLink_howCompareCommon.AutoSize = true;
            this.helpLink_howCompareCommon.Location = new System.Drawing.Point(7, 337);
            this.helpLink_howCompareCommon.Name = "helpLink_howCompareCommon";
            this.helpLink_howCompareCommon.Size = new System.Drawing.Size(220, 13);
            this.helpLink_howCompareCommon.TabIndex = 13;
            this.helpLink_howCompareCommon.TabStop = true;
            this.helpLink_howCompareCommon.Text = "How does this compare to Common Impacts?";
            this.helpLink_howCompareCommon.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.helpLink_howCompareCommon_LinkClicked);
            // 
            // customImpactTextBox
            // 
            this.customImpactTextBox.Location = new System.Drawing.Point(128, 1);
            this.customImpactTextBox.Name = "customImpactTextBox";
            this.customImpactTextBox.Size = new System.Drawing.Size(126, 20);
            this.customImpactTextBox.TabIndex = 12;
            this.customImpactTextBox.Visible = false;
            this.customImpactTextBox.TextChanged += new System.EventHandler(this.customImpactTextBox_TextChanged);
            // 
            // tableLayoutPanel1
            // 
            this.tableLayoutPanel1.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
            this.tableLayoutPanel1.BackColor = System.Drawing.Color.WhiteSmoke;
            this.tableLayoutPanel1.CellBorderStyle = System.Windows.Forms.TableLayoutPanelCellBorderStyle.InsetDouble;
            this.tableLayoutPanel1.ColumnCount = 3;
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 220F));
            this.tableLayoutPanel1.ColumnStyles.Add(new System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 2122F));
            this.tableLayoutPanel1.Controls.Add(this.featuresBasedRadioBtn, 0, 1);
            this.tableLayoutPanel1.Controls.Add(this.countLbl, 1, 0);
            this.tableLayoutPanel1.Controls.Add(this.itemsRadioBtn, 0, 2);
            this.tableLayoutPanel1.Controls.Add(this.label10, 2, 2);
            this.tableLayoutPanel1.Controls.Add(this.label9, 2, 1);
            this.tableLayoutPanel1.Controls.Add(this.featuresBasedLink, 1, 1);
            this.tableLayoutPanel1.Controls.Add(this.itemsLink, 1, 2);
            this.tableLayoutPanel1.Controls.Add(this.addAmtLbl, 1, 3);
            this.tableLayoutPanel1.Controls.Add(this.perFeatureAttrRadioBtn, 0, 4);
            this.tableLayoutPanel1.Controls.Add(this.perFeatureAttrLink, 1, 4);
            this.tableLayoutPanel1.Controls.Add(this.label12, 2, 4);
            this.tableLayoutPanel1.Controls.Add(this.classifyLbl, 1, 5);
            this.tableLayoutPanel1.Controls.Add(this.byAttrLink, 1, 6);
            this.tableLayoutPanel1.Controls.Add(this.proximityLink, 1, 7);
            this.tableLayoutPanel1.Controls.Add(this.classifyByAttrRadioBtn, 0, 6);
            this.tableLayoutPanel1.Controls.Add(this.classifyByProxRadioBtn, 0, 7);
            this.tableLayoutPanel1.Controls.Add(this.label13, 2, 6);
            this.tableLayoutPanel1.Controls.Add(this.label14, 2, 7);
            this.tableLayoutPanel1.Location = new System.Drawing.Point(5, 57);
            this.tableLayoutPanel1.Name = "tableLayoutPanel1";
            this.tableLayoutPanel1.RowCount = 8;
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 26F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24F));
            this.tableLayoutPanel1.RowStyles.Add(new System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 24F));
            this.tableLayoutPanel1.Size = new System.Drawing.Size(2971, 227);
            this.tableLayoutPanel1.TabIndex = 11;
            // 
            // featuresBasedRadioBtn
            // 
            this.featuresBasedRadioBtn.Anchor = (System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right);
            this.featuresBasedRadioBtn.AutoSize = true;
            this.featuresBasedRadioBtn.Checked = true;
            this.featuresBasedRadioBtn.Location = new System.Drawing.Point(6, 35);
            this.featuresBasedRadioBtn.Name = "featuresBasedRadioBtn";
            this.featuresBasedRadioBtn.Size = new System.Drawing.Size(14, 18);
            this.featuresBasedRadioBtn.TabIndex = 4;
            this.featuresBasedRadioBtn.TabStop = true;
            this.featuresBasedRadioBtn.UseVisualStyleBackColor = true;
            // 
            // countLbl
            // 
            this.countLbl.Anchor = (System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Left);
            this.countLbl.AutoSize = true;
            this.countLbl.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point,
            ((byte)(0)));
            this.countLbl.Location = new System.Drawing.Point(29, 9);
            this.countLbl.Name = "countLbl";
            this.countLbl.Size = new System.Drawing.Size(52, 13);
            this.countLbl.TabIndex = 1;
            this.countLbl.Text = "Count...";
            // 
            // itemsRadioBtn
            // 
            this.itemsRadioBtn.Anchor = (System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right);
            this.itemsRadioBtn.AutoSize = true;
            this.itemsRadioBtn.Location = new System.Drawing.Point(6, 62);
            this.itemsRadioBtn.Name = "itemsRadioBtn";
            this.itemsRadioBtn.Size = new System.Drawing.Size(14, 18);
            this.itemsRadioBtn.TabIndex = 6;
            this.itemsRadioBtn.TabStop = true;
            this.itemsRadioBtn.UseVisualStyleBackColor = true;
            // 
            // label10
            // 
            this.label10.Anchor = (System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Left);
            this.label10.AutoSize = true;
            this.label10.Location = new System.Drawing.Point(252, 64);
            this.label10.Name = "label10";
            this.label10.Size = new System.Drawing.Size(249, 13);
            this.label10.TabIndex = 3;
            this.label10.Text = "Number of fireplaces based on fireplaces per house";
            // 
            // label9
            // 
            this.label9.Anchor = (System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Left);
            this.label9.AutoSize = true;
            this.label9.Location = new System.Drawing.Point(252, 37);
            this.label9.Name = "label9";
            this.label9.Size = new System.Drawing.Size(194, 13);
            this.label9.TabIndex = 2;
            this.label9.Text = "Trees in a park; parks containing ponds";
            // 
            // featuresBasedLink
            // 
            this.featuresBasedLink.Anchor = (System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Left);
            this.featuresBasedLink.AutoSize = true;
            this.featuresBasedLink.Location = new System.Drawing.Point(29, 37);
            this.featuresBasedLink.Name = "featuresBasedLink";
            this.featuresBasedLink.Size = new System.Drawing.Size(135, 13);
            this.featuresBasedLink.TabIndex = 5;
            this.featuresBasedLink.TabStop = true;
            this.featuresBasedLink.Text = "Features based on location";
            this.featuresBasedLink.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.featuresBasedLink_LinkClicked);
            // 
            // itemsLink
            // 
            this.itemsLink.Anchor = (System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Left);
            this.itemsLink.AutoSize = true;
            this.itemsLink.Location = new System.Drawing.Point(29, 64);
            this.itemsLink.Name = "itemsLink";
            this.itemsLink.Size = new System.Drawing.Size(84, 13);
            this.itemsLink.TabIndex = 7;
            this.itemsLink.TabStop = true;
            this.itemsLink.Text = "Items in features";
            this.itemsLink.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.itemsLink_LinkClicked);
            // 
            // addAmtLbl
            // 
            this.addAmtLbl.Anchor = (System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Left);
            this.addAmtLbl.AutoSize = true;
            this.addAmtLbl.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point,
            ((byte)(0)));
            this.addAmtLbl.Location = new System.Drawing.Point(29, 92);
            this.addAmtLbl.Name = "addAmtLbl";
            this.addAmtLbl.Size = new System.Drawing.Size(93, 13);
            this.addAmtLbl.TabIndex = 8;
            this.addAmtLbl.Text = "Add Amounts...";
            // 
            // perFeatureAttrRadioBtn
            // 
            this.perFeatureAttrRadioBtn.Anchor = (System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right);
            this.perFeatureAttrRadioBtn.AutoSize = true;
            this.perFeatureAttrRadioBtn.Location = new System.Drawing.Point(6, 118);
            this.perFeatureAttrRadioBtn.Name = "perFeatureAttrRadioBtn";
            this.perFeatureAttrRadioBtn.Size = new System.Drawing.Size(14, 18);
            this.perFeatureAttrRadioBtn.TabIndex = 10;
            this.perFeatureAttrRadioBtn.TabStop = true;
            this.perFeatureAttrRadioBtn.UseVisualStyleBackColor = true;
            // 
            // perFeatureAttrLink
            // 
            this.perFeatureAttrLink.Anchor = (System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Left);
            this.perFeatureAttrLink.AutoSize = true;
            this.perFeatureAttrLink.Location = new System.Drawing.Point(29, 120);
            this.perFeatureAttrLink.Name = "perFeatureAttrLink";
            this.perFeatureAttrLink.Size = new System.Drawing.Size(180, 13);
            this.perFeatureAttrLink.TabIndex = 18;
            this.perFeatureAttrLink.TabStop = true;
            this.perFeatureAttrLink.Text = "Per attribute value like length or area";
            this.perFeatureAttrLink.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.perFeatureAttrLink_LinkClicked);
            // 
            // label12
            // 
            this.label12.Anchor = (System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Left);
            this.label12.AutoSize = true;
            this.label12.Location = new System.Drawing.Point(252, 120);
            this.label12.Name = "label12";
            this.label12.Size = new System.Drawing.Size(257, 13);
            this.label12.TabIndex = 21;
            this.label12.Text = "Water needed to irrigate fields based on gallons/acre";
            // 
            // classifyLbl
            // 
            this.classifyLbl.Anchor = (System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Left);
            this.classifyLbl.AutoSize = true;
            this.classifyLbl.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point,
            ((byte)(0)));
            this.classifyLbl.Location = new System.Drawing.Point(29, 148);
            this.classifyLbl.Name = "classifyLbl";
            this.classifyLbl.Size = new System.Drawing.Size(177, 13);
            this.classifyLbl.TabIndex = 11;
            this.classifyLbl.Text = "Classify and Count Features...";
            // 
            // byAttrLink
            // 
            this.byAttrLink.Anchor = (System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Left);
            this.byAttrLink.AutoSize = true;
            this.byAttrLink.Location = new System.Drawing.Point(29, 176);
            this.byAttrLink.Name = "byAttrLink";
            this.byAttrLink.Size = new System.Drawing.Size(89, 13);
            this.byAttrLink.TabIndex = 13;
            this.byAttrLink.TabStop = true;
            this.byAttrLink.Text = "By attribute value";
            this.byAttrLink.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.byAttrLink_LinkClicked);
            // 
            // proximityLink
            // 
            this.proximityLink.Anchor = (System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Left);
            this.proximityLink.AutoSize = true;
            this.proximityLink.Location = new System.Drawing.Point(29, 204);
            this.proximityLink.Name = "proximityLink";
            this.proximityLink.Size = new System.Drawing.Size(142, 13);
            this.proximityLink.TabIndex = 16;
            this.proximityLink.TabStop = true;
            this.proximityLink.Text = "By proximity to other features";
            this.proximityLink.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.proximityLink_LinkClicked);
            // 
            // classifyByAttrRadioBtn
            // 
            this.classifyByAttrRadioBtn.Anchor = (System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right);
            this.classifyByAttrRadioBtn.AutoSize = true;
            this.classifyByAttrRadioBtn.Location = new System.Drawing.Point(6, 174);
            this.classifyByAttrRadioBtn.Name = "classifyByAttrRadioBtn";
            this.classifyByAttrRadioBtn.Size = new System.Drawing.Size(14, 18);
            this.classifyByAttrRadioBtn.TabIndex = 12;
            this.classifyByAttrRadioBtn.TabStop = true;
            this.classifyByAttrRadioBtn.UseVisualStyleBackColor = true;
            // 
            // classifyByProxRadioBtn
            // 
            this.classifyByProxRadioBtn.Anchor = (System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right);
            this.classifyByProxRadioBtn.AutoSize = true;
            this.classifyByProxRadioBtn.Location = new System.Drawing.Point(6, 201);
            this.classifyByProxRadioBtn.Name = "classifyByProxRadioBtn";
            this.classifyByProxRadioBtn.Size = new System.Drawing.Size(14, 20);
            this.classifyByProxRadioBtn.TabIndex = 17;
            this.classifyByProxRadioBtn.TabStop = true;
            this.classifyByProxRadioBtn.UseVisualStyleBackColor = true;
            // 
            // label13
            // 
            this.label13.Anchor = (System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Left);
            this.label13.AutoSize = true;
            this.label13.Location = new System.Drawing.Point(252, 176);
            this.label13.Name = "label13";
            this.label13.Size = new System.Drawing.Size(177, 13);
            this.label13.TabIndex = 14;
            this.label13.Text = "Number of features zoned A, B, or C";
            // 
            // label14
            // 
            this.label14.Anchor = (System.Windows.Forms.AnchorStyles)(System.Windows.Forms.AnchorStyles.Left);
            this.label14.AutoSize = true;
            this.label14.Location = new System.Drawing.Point(252, 204);
            this.label14.Name = "label14";
            this.label14.Size = new System.Drawing.Size(187, 13);
            this.label14.TabIndex = 15;
            this.label14.Text = "Number of houses near each bus stop";
            // 
            // label15
            // 
            this.label15.AutoSize = true;
            this.label15.Location = new System.Drawing.Point(136, 32);
            this.label15.Name = "label15";
            this.label15.Size = new System.Drawing.Size(83, 13);
            this.label15.TabIndex = 10;
            this.label15.Text = "(click for details)";
            // 
            // exampleLbl
            // 
            this.exampleLbl.AutoSize = true;
            this.exampleLbl.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point,
            ((byte)(0)));
            this.exampleLbl.Location = new System.Drawing.Point(254, 32);
            this.exampleLbl.Name = "exampleLbl";
            this.exampleLbl.Size = new System.Drawing.Size(64, 13);
            this.exampleLbl.TabIndex = 7;
            this.exampleLbl.Text = "Examples:";
            // 
            // label8
            // 
            this.label8.AutoSize = true;
            this.label8.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point,
            ((byte)(0)));
            this.label8.Location = new System.Drawing.Point(2, 32);
            this.label8.Name = "label8";
            this.label8.Size = new System.Drawing.Size(129, 13);
            this.label8.TabIndex = 4;
            this.label8.Text = "Choose a model type:";
            // 
            // lblCustomImpact
            // 
            this.lblCustomImpact.Location = new System.Drawing.Point(2, 4);
            this.lblCustomImpact.Name = "lblCustomImpact";
            this.lblCustomImpact.Size = new System.Drawing.Size(142, 18);
            this.lblCustomImpact.TabIndex = 1;
            this.lblCustomImpact.Text = "Name of Custom Impact:";
            this.lblCustomImpact.Visible = false;
            // 
            // wzdCountFeaturesLoc
            // 
            this.wzdCountFeaturesLoc.BackButtonEnabled = ActiproSoftware.Wizard.WizardButtonEnabledDefault.True;
            this.wzdCountFeaturesLoc.Controls.Add(this.helpLink_countFeatures);
            this.wzdCountFeaturesLoc.Controls.Add(this.countAllCheckBox);
            this.wzdCountFeaturesLoc.Controls.Add(this.lblExample2);
            this.wzdCountFeaturesLoc.Controls.Add(this.layerComboBox);
            this.wzdCountFeaturesLoc.Controls.Add(this.label4);
            this.wzdCountFeaturesLoc.Controls.Add(this.label3);
            this.wzdCountFeaturesLoc.Controls.Add(this.label2);
            this.wzdCountFeaturesLoc.Controls.Add(this.lblCustomImpactPg1);
            this.wzdCountFeaturesLoc.Controls.Add(this.label1);
            this.wzdCountFeaturesLoc.Controls.Add(this.grpbxCountFeatures);
            this.wzdCountFeaturesLoc.FinishButtonEnabled = ActiproSoftware.Wizard.WizardButtonEnabledDefault.False;
            this.wzdCountFeaturesLoc.FinishButtonVisible = false;
            this.wzdCountFeaturesLoc.HelpButtonVisible = false;
            this.wzdCountFeaturesLoc.Location = new System.Drawing.Point(17, 76);
            this.wzdCountFeaturesLoc.Name = "wzdCountFeaturesLoc";
            this.wzdCountFeaturesLoc.NextButtonEnabled = ActiproSoftware.Wizard.WizardButtonEnabledDefault.True;
            this.wzdCountFeaturesLoc.Size = new System.Drawing.Size(600, 356);
            this.wzdCountFeaturesLoc.TabIndex = 14;
            this.wzdCountFeaturesLoc.NextButtonClick += new ActiproSoftware.Wizard.WizardPageCancelEventHandler(this.wzdCountFeaturesLoc_NextButtonClick);
            this.wzdCountFeaturesLoc.PageCaption = "Settings";
            this.wzdCountFeaturesLoc.PageDescription = "Specify the layers, attributes, and/or assumptions you want to use.";
            this.wzdCountFeaturesLoc.PageTitleBarText = "Settings";
            this.wzdCountFeaturesLoc.BackButtonClick += new ActiproSoftware.Wizard.WizardPageCancelEventHandler(this.wzdCountFeaturesLoc_BackButtonClick);
            // 
            // helpLink_countFeatures
            // 
            this.helpLink_countFeatures.AutoSize = true;
            this.helpLink_countFeatures.Location = new System.Drawing.Point(479, 25);
            this.helpLink_countFeatures.Name = "helpLink_countFeatures";
            this.helpLink_countFeatures.Size = new System.Drawing.Size(39, 13);
            this.helpLink_countFeatures.TabIndex = 9;
            this.helpLink_countFeatures.TabStop = true;
            this.helpLink_countFeatures.Text = "Details";
            this.helpLink_countFeatures.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.helpLink_countFeatures_LinkClicked);
            // 
            // countAllCheckBox
            // 
            this.countAllCheckBox.AutoSize = true;
            this.countAllCheckBox.Location = new System.Drawing.Point(447, 50);
            this.countAllCheckBox.Name = "countAllCheckBox";
            this.countAllCheckBox.Size = new System.Drawing.Size(108, 17);
            this.countAllCheckBox.TabIndex = 8;
            this.countAllCheckBox.Text = "Count all features";
            this.countAllCheckBox.UseVisualStyleBackColor = true;
            this.countAllCheckBox.Visible = false;
            // 
            // lblExample2
            // 
            this.lblExample2.AutoSize = true;
            this.lblExample2.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point,
            ((byte)(0)));
            this.lblExample2.ForeColor = System.Drawing.SystemColors.ActiveCaption;
            this.lblExample2.Location = new System.Drawing.Point(354, 51);
            this.lblExample2.Name = "lblExample2";
            this.lblExample2.Size = new System.Drawing.Size(80, 13);
            this.lblExample2.TabIndex = 7;
            this.lblExample2.Text = "Example: Trees";
            // 
            // layerComboBox
            // 
            this.layerComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.layerComboBox.Location = new System.Drawing.Point(227, 48);
            this.layerComboBox.Name = "layerComboBox";
            this.layerComboBox.Size = new System.Drawing.Size(121, 21);
            this.layerComboBox.Sorted = true;
            this.layerComboBox.TabIndex = 6;
            this.layerComboBox.SelectedIndexChanged += new System.EventHandler(this.layerComboBox_SelectedIndexChanged);
            // 
            // label4
            // 
            this.label4.AutoSize = true;
            this.label4.Location = new System.Drawing.Point(3, 51);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(216, 13);
            this.label4.TabIndex = 5;
            this.label4.Text = "Layer containing the features to be counted:";
            // 
            // label3
            // 
            this.label3.AutoSize = true;
            this.label3.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point,
            ((byte)(0)));
            this.label3.ForeColor = System.Drawing.SystemColors.ActiveCaption;
            this.label3.Location = new System.Drawing.Point(224, 25);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(238, 13);
            this.label3.TabIndex = 4;
            this.label3.Text = "Example: Number of trees in parks or near rivers. ";
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point,
            ((byte)(0)));
            this.label2.Location = new System.Drawing.Point(3, 25);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(203, 13);
            this.label2.TabIndex = 3;
            this.label2.Text = "Count Features Based on Location";
            // 
            // lblCustomImpactPg1
            // 
            this.lblCustomImpactPg1.AutoSize = true;
            this.lblCustomImpactPg1.Location = new System.Drawing.Point(133, 0);
            this.lblCustomImpactPg1.Name = "lblCustomImpactPg1";
            this.lblCustomImpactPg1.Size = new System.Drawing.Size(75, 13);
            this.lblCustomImpactPg1.TabIndex = 2;
            this.lblCustomImpactPg1.Text = "custom impact";
            this.lblCustomImpactPg1.Visible = false;
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point,
            ((byte)(0)));
            this.label1.Location = new System.Drawing.Point(3, 0);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(123, 13);
            this.label1.TabIndex = 1;
            this.label1.Text = "Impact Model Name:";
            this.label1.Visible = false;
            // 
            // grpbxCountFeatures
            // 
            this.grpbxCountFeatures.Controls.Add(this.groupBoxNearFeature);
            this.grpbxCountFeatures.Controls.Add(this.whereBtn);
            this.grpbxCountFeatures.Controls.Add(this.countRadioBtn);
            this.grpbxCountFeatures.Controls.Add(this.advancedBtn);
            this.grpbxCountFeatures.Controls.Add(this.maxDistLbl);
            this.grpbxCountFeatures.Controls.Add(this.exampleLbl4);
            this.grpbxCountFeatures.Controls.Add(this.secondLyrComboBox2);
            this.grpbxCountFeatures.Controls.Add(this.nearFeatureRadioBtn);
            this.grpbxCountFeatures.Controls.Add(this.overlapLbl2);
            this.grpbxCountFeatures.Controls.Add(this.overlapLbl);
            this.grpbxCountFeatures.Controls.Add(this.layerIntersectcomboBox);
            this.grpbxCountFeatures.Controls.Add(this.label5);
            this.grpbxCountFeatures.Controls.Add(this.secondLyrComboBox);
            this.grpbxCountFeatures.Controls.Add(this.overlapRadioBtn);
            this.grpbxCountFeatures.Location = new System.Drawing.Point(6, 85);
            this.grpbxCountFeatures.Name = "grpbxCountFeatures";
            this.grpbxCountFeatures.Size = new System.Drawing.Size(587, 272);
            this.grpbxCountFeatures.TabIndex = 0;
            this.grpbxCountFeatures.TabStop = false;
            this.grpbxCountFeatures.Text = "Count only those features that are...";
            // 
            // groupBoxNearFeature
            // 
            this.groupBoxNearFeature.Controls.Add(this.btnNewAssump_CntFeatures);
            this.groupBoxNearFeature.Controls.Add(this.exactNumRadioBtn);
            this.groupBoxNearFeature.Controls.Add(this.exactNumTextBox);
            this.groupBoxNearFeature.Controls.Add(this.label6);
            this.groupBoxNearFeature.Controls.Add(this.exampleLbl5);
            this.groupBoxNearFeature.Controls.Add(this.assumptionRadioBtn);
            this.groupBoxNearFeature.Controls.Add(this.cboPOI_Units);
            this.groupBoxNearFeature.Controls.Add(this.assumptionComboBox);
            this.groupBoxNearFeature.Location = new System.Drawing.Point(81, 157);
            this.groupBoxNearFeature.Name = "groupBoxNearFeature";
            this.groupBoxNearFeature.Size = new System.Drawing.Size(476, 101);
            this.groupBoxNearFeature.TabIndex = 22;
            this.groupBoxNearFeature.TabStop = false;
            // 
            // btnNewAssump_CntFeatures
            // 
            this.btnNewAssump_CntFeatures.BackColor = System.Drawing.SystemColors.Control;
            this.btnNewAssump_CntFeatures.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point,
            ((byte)(0)));
            this.btnNewAssump_CntFeatures.Location = new System.Drawing.Point(324, 52);
            this.btnNewAssump_CntFeatures.Name = "btnNewAssump_CntFeatures";
            this.btnNewAssump_CntFeatures.Size = new System.Drawing.Size(128, 23);
            this.btnNewAssump_CntFeatures.TabIndex = 20;
            this.btnNewAssump_CntFeatures.Text = "New &Assumption...";
            this.btnNewAssump_CntFeatures.UseVisualStyleBackColor = false;
            this.btnNewAssump_CntFeatures.Click += new System.EventHandler(this.btnNewAssump_CntFeatures_Click);
            // 
            // exactNumRadioBtn
            // 
            this.exactNumRadioBtn.AutoSize = true;
            this.exactNumRadioBtn.Location = new System.Drawing.Point(18, 20);
            this.exactNumRadioBtn.Name = "exactNumRadioBtn";
            this.exactNumRadioBtn.Size = new System.Drawing.Size(133, 17);
            this.exactNumRadioBtn.TabIndex = 12;
            this.exactNumRadioBtn.Text = "Use this exact number:";
            this.exactNumRadioBtn.UseVisualStyleBackColor = true;
            // 
            // exactNumTextBox
            // 
            this.exactNumTextBox.Location = new System.Drawing.Point(160, 19);
            this.exactNumTextBox.Name = "exactNumTextBox";
            this.exactNumTextBox.Size = new System.Drawing.Size(83, 20);
            this.exactNumTextBox.TabIndex = 13;
            this.exactNumTextBox.Leave += new System.EventHandler(VerifyNumericTextEntries2);
            // 
            // label6
            // 
            this.label6.AutoSize = true;
            this.label6.Location = new System.Drawing.Point(286, 22);
            this.label6.Name = "label6";
            this.label6.Size = new System.Drawing.Size(32, 13);
            this.label6.TabIndex = 14;
            this.label6.Text = "units:";
            // 
            // exampleLbl5
            // 
            this.exampleLbl5.AutoSize = true;
            this.exampleLbl5.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point,
            ((byte)(0)));
            this.exampleLbl5.ForeColor = System.Drawing.SystemColors.ActiveCaption;
            this.exampleLbl5.Location = new System.Drawing.Point(173, 81);
            this.exampleLbl5.Name = "exampleLbl5";
            this.exampleLbl5.Size = new System.Drawing.Size(163, 13);
            this.exampleLbl5.TabIndex = 19;
            this.exampleLbl5.Text = "Example: Width of Riparian Zone";
            // 
            // assumptionRadioBtn
            // 
            this.assumptionRadioBtn.AutoSize = true;
            this.assumptionRadioBtn.Location = new System.Drawing.Point(18, 55);
            this.assumptionRadioBtn.Name = "assumptionRadioBtn";
            this.assumptionRadioBtn.Size = new System.Drawing.Size(152, 17);
            this.assumptionRadioBtn.TabIndex = 15;
            this.assumptionRadioBtn.Text = "Use a variable assumption:";
            this.assumptionRadioBtn.UseVisualStyleBackColor = true;
            // 
            // cboPOI_Units
            // 
            this.cboPOI_Units.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboPOI_Units.Items.AddRange(new object[] {
            CustomImpactsWizard._sDEFAULTUNITS,
            "kilometers",
            "meters",
            "miles",
            "yards"});
            this.cboPOI_Units.Location = new System.Drawing.Point(324, 16);
            this.cboPOI_Units.Name = "cboPOI_Units";
            this.cboPOI_Units.Size = new System.Drawing.Size(78, 21);
            this.cboPOI_Units.Sorted = true;
            this.cboPOI_Units.TabIndex = 1;
            // 
            // assumptionComboBox
            // 
            this.assumptionComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.assumptionComboBox.Location = new System.Drawing.Point(176, 54);
            this.assumptionComboBox.Name = "assumptionComboBox";
            this.assumptionComboBox.Size = new System.Drawing.Size(134, 21);
            this.assumptionComboBox.Sorted = true;
            this.assumptionComboBox.TabIndex = 16;
            // 
            // whereBtn
            // 
            this.whereBtn.Enabled = false;
            this.whereBtn.Location = new System.Drawing.Point(264, 246);
            this.whereBtn.Name = "whereBtn";
            this.whereBtn.Size = new System.Drawing.Size(75, 23);
            this.whereBtn.TabIndex = 21;
            this.whereBtn.Text = "Where...";
            this.whereBtn.UseVisualStyleBackColor = true;
            this.whereBtn.Visible = false;
            // 
            // countRadioBtn
            // 
            this.countRadioBtn.AutoSize = true;
            this.countRadioBtn.Enabled = false;
            this.countRadioBtn.Location = new System.Drawing.Point(6, 249);
            this.countRadioBtn.Name = "countRadioBtn";
            this.countRadioBtn.Size = new System.Drawing.Size(258, 17);
            this.countRadioBtn.TabIndex = 20;
            this.countRadioBtn.Text = "Count only features that meet certain conditions...";
            this.countRadioBtn.UseVisualStyleBackColor = true;
            this.countRadioBtn.Visible = false;
            // 
            // advancedBtn
            // 
            this.advancedBtn.Enabled = false;
            this.advancedBtn.Location = new System.Drawing.Point(20, 243);
            this.advancedBtn.Name = "advancedBtn";
            this.advancedBtn.Size = new System.Drawing.Size(75, 23);
            this.advancedBtn.TabIndex = 18;
            this.advancedBtn.Text = "Advanced...";
            this.advancedBtn.UseVisualStyleBackColor = true;
            this.advancedBtn.Visible = false;
            // 
            // maxDistLbl
            // 
            this.maxDistLbl.AutoSize = true;
            this.maxDistLbl.Location = new System.Drawing.Point(37, 141);
            this.maxDistLbl.Name = "maxDistLbl";
            this.maxDistLbl.Size = new System.Drawing.Size(186, 13);
            this.maxDistLbl.TabIndex = 11;
            this.maxDistLbl.Text = "Maximum distance considered \"near\":";
            // 
            // exampleLbl4
            // 
            this.exampleLbl4.AutoSize = true;
            this.exampleLbl4.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point,
            ((byte)(0)));
            this.exampleLbl4.ForeColor = System.Drawing.SystemColors.ActiveCaption;
            this.exampleLbl4.Location = new System.Drawing.Point(438, 109);
            this.exampleLbl4.Name = "exampleLbl4";
            this.exampleLbl4.Size = new System.Drawing.Size(83, 13);
            this.exampleLbl4.TabIndex = 10;
            this.exampleLbl4.Text = "Example: Rivers";
            // 
            // secondLyrComboBox2
            // 
            this.secondLyrComboBox2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.secondLyrComboBox2.Location = new System.Drawing.Point(292, 106);
            this.secondLyrComboBox2.Name = "secondLyrComboBox2";
            this.secondLyrComboBox2.Size = new System.Drawing.Size(135, 21);
            this.secondLyrComboBox2.Sorted = true;
            this.secondLyrComboBox2.TabIndex = 9;
            this.secondLyrComboBox2.SelectedIndexChanged += new System.EventHandler(this.secondLyrComboBox2_SelectedIndexChanged);
            // 
            // nearFeatureRadioBtn
            // 
            this.nearFeatureRadioBtn.AutoSize = true;
            this.nearFeatureRadioBtn.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point,
            ((byte)(0)));
            this.nearFeatureRadioBtn.Location = new System.Drawing.Point(6, 107);
            this.nearFeatureRadioBtn.Name = "nearFeatureRadioBtn";
            this.nearFeatureRadioBtn.Size = new System.Drawing.Size(283, 17);
            this.nearFeatureRadioBtn.TabIndex = 8;
            this.nearFeatureRadioBtn.Text = "Near features in another layer.  Specify layer:";
            this.nearFeatureRadioBtn.UseVisualStyleBackColor = true;
            this.nearFeatureRadioBtn.CheckedChanged += new System.EventHandler(this.nearFeatureRadioBtn_CheckedChanged);
            // 
            // overlapLbl2
            // 
            this.overlapLbl2.AutoSize = true;
            this.overlapLbl2.Location = new System.Drawing.Point(381, 73);
            this.overlapLbl2.Name = "overlapLbl2";
            this.overlapLbl2.Size = new System.Drawing.Size(191, 13);
            this.overlapLbl2.TabIndex = 7;
            this.overlapLbl2.Text = "one or more features in the layer above";
            // 
            // overlapLbl
            // 
            this.overlapLbl.AutoSize = true;
            this.overlapLbl.Location = new System.Drawing.Point(37, 73);
            this.overlapLbl.Name = "overlapLbl";
            this.overlapLbl.Size = new System.Drawing.Size(165, 13);
            this.overlapLbl.TabIndex = 6;
            this.overlapLbl.Text = "To be counted a feature must be ";
            // 
            // layerIntersectcomboBox
            // 
            this.layerIntersectcomboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.layerIntersectcomboBox.Items.AddRange(new object[] {
            "completely contained in",
            "overlapping all of",
            "overlapping any part of"});
            this.layerIntersectcomboBox.Location = new System.Drawing.Point(208, 70);
            this.layerIntersectcomboBox.Name = "layerIntersectcomboBox";
            this.layerIntersectcomboBox.Size = new System.Drawing.Size(167, 21);
            this.layerIntersectcomboBox.TabIndex = 5;
            // 
            // label5
            // 
            this.label5.AutoSize = true;
            this.label5.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point,
            ((byte)(0)));
            this.label5.ForeColor = System.Drawing.SystemColors.ActiveCaption;
            this.label5.Location = new System.Drawing.Point(439, 51);
            this.label5.Name = "label5";
            this.label5.Size = new System.Drawing.Size(80, 13);
            this.label5.TabIndex = 4;
            this.label5.Text = "Example: Parks";
            // 
            // secondLyrComboBox
            // 
            this.secondLyrComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.secondLyrComboBox.Location = new System.Drawing.Point(369, 27);
            this.secondLyrComboBox.Name = "secondLyrComboBox";
            this.secondLyrComboBox.Size = new System.Drawing.Size(127, 21);
            this.secondLyrComboBox.Sorted = true;
            this.secondLyrComboBox.TabIndex = 3;
            this.secondLyrComboBox.SelectedIndexChanged += new System.EventHandler(this.secondLyrComboBox_SelectedIndexChanged);
            // 
            // overlapRadioBtn
            // 
            this.overlapRadioBtn.AutoSize = true;
            this.overlapRadioBtn.Checked = true;
            this.overlapRadioBtn.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point,
            ((byte)(0)));
            this.overlapRadioBtn.Location = new System.Drawing.Point(6, 28);
            this.overlapRadioBtn.Name = "overlapRadioBtn";
            this.overlapRadioBtn.Size = new System.Drawing.Size(352, 17);
            this.overlapRadioBtn.TabIndex = 2;
            this.overlapRadioBtn.TabStop = true;
            this.overlapRadioBtn.Text = "In or overlapping features in another layer.  Specify layer:";
            this.overlapRadioBtn.UseVisualStyleBackColor = true;
            // 
            // wzdCountItems
            // 
            this.wzdCountItems.BackButtonEnabled = ActiproSoftware.Wizard.WizardButtonEnabledDefault.True;
            this.wzdCountItems.Controls.Add(this.featureComboBox);
            this.wzdCountItems.Controls.Add(this.label16);
            this.wzdCountItems.Controls.Add(this.exampleLbl1);
            this.wzdCountItems.Controls.Add(this.nameOfItem);
            this.wzdCountItems.Controls.Add(this.layerContainingLbl);
            this.wzdCountItems.Controls.Add(this.label7);
            this.wzdCountItems.Controls.Add(this.detailsLink);
            this.wzdCountItems.Controls.Add(this.label26);
            this.wzdCountItems.Controls.Add(this.label25);
            this.wzdCountItems.Controls.Add(this.lblCustomImpactPg2);
            this.wzdCountItems.Controls.Add(this.label24);
            this.wzdCountItems.Controls.Add(this.grpbxNumofItems);
            this.wzdCountItems.FinishButtonEnabled = ActiproSoftware.Wizard.WizardButtonEnabledDefault.False;
            this.wzdCountItems.FinishButtonVisible = false;
            this.wzdCountItems.HelpButtonEnabled = ActiproSoftware.Wizard.WizardButtonEnabledDefault.False;
            this.wzdCountItems.HelpButtonVisible = false;
            this.wzdCountItems.Location = new System.Drawing.Point(17, 76);
            this.wzdCountItems.Name = "wzdCountItems";
            this.wzdCountItems.NextButtonEnabled = ActiproSoftware.Wizard.WizardButtonEnabledDefault.True;
            this.wzdCountItems.Size = new System.Drawing.Size(600, 356);
            this.wzdCountItems.TabIndex = 15;
            this.wzdCountItems.NextButtonClick += new ActiproSoftware.Wizard.WizardPageCancelEventHandler(this.wzdCountItems_NextButtonClick);
            this.wzdCountItems.PageCaption = "Settings";
            this.wzdCountItems.PageDescription = "Specify the layers, attributes, and/or assumptions you want to use.";
            this.wzdCountItems.PageTitleBarText = "Settings";
            this.wzdCountItems.BackButtonClick += new ActiproSoftware.Wizard.WizardPageCancelEventHandler(this.wzdCountItems_BackButtonClick);
            // 
            // featureComboBox
            // 
            this.featureComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.featureComboBox.FormattingEnabled = true;
            this.featureComboBox.Location = new System.Drawing.Point(164, 70);
            this.featureComboBox.Name = "featureComboBox";
            this.featureComboBox.Size = new System.Drawing.Size(155, 21);
            this.featureComboBox.Sorted = true;
            this.featureComboBox.TabIndex = 12;
            this.featureComboBox.SelectedIndexChanged += new System.EventHandler(this.featureComboBox_SelectedIndexChanged);
            // 
            // label16
            // 
            this.label16.AutoSize = true;
            this.label16.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point,
            ((byte)(0)));
            this.label16.ForeColor = System.Drawing.SystemColors.ActiveCaption;
            this.label16.Location = new System.Drawing.Point(328, 108);
            this.label16.Name = "label16";
            this.label16.Size = new System.Drawing.Size(101, 13);
            this.label16.TabIndex = 27;
            this.label16.Text = "Example: Fireplaces";
            // 
            // exampleLbl1
            // 
            this.exampleLbl1.AutoSize = true;
            this.exampleLbl1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point,
            ((byte)(0)));
            this.exampleLbl1.ForeColor = System.Drawing.SystemColors.ActiveCaption;
            this.exampleLbl1.Location = new System.Drawing.Point(340, 73);
            this.exampleLbl1.Name = "exampleLbl1";
            this.exampleLbl1.Size = new System.Drawing.Size(89, 13);
            this.exampleLbl1.TabIndex = 11;
            this.exampleLbl1.Text = "Example: Houses";
            // 
            // nameOfItem
            // 
            this.nameOfItem.Location = new System.Drawing.Point(164, 105);
            this.nameOfItem.Name = "nameOfItem";
            this.nameOfItem.Size = new System.Drawing.Size(144, 20);
            this.nameOfItem.TabIndex = 26;
            // 
            // layerContainingLbl
            // 
            this.layerContainingLbl.AutoSize = true;
            this.layerContainingLbl.Location = new System.Drawing.Point(11, 73);
            this.layerContainingLbl.Name = "layerContainingLbl";
            this.layerContainingLbl.Size = new System.Drawing.Size(147, 13);
            this.layerContainingLbl.TabIndex = 10;
            this.layerContainingLbl.Text = "Layer containing the features:";
            // 
            // label7
            // 
            this.label7.AutoSize = true;
            this.label7.Location = new System.Drawing.Point(11, 108);
            this.label7.Name = "label7";
            this.label7.Size = new System.Drawing.Size(119, 13);
            this.label7.TabIndex = 25;
            this.label7.Text = "Name of Item (optional):";
            // 
            // detailsLink
            // 
            this.detailsLink.AutoSize = true;
            this.detailsLink.Location = new System.Drawing.Point(524, 44);
            this.detailsLink.Name = "detailsLink";
            this.detailsLink.Size = new System.Drawing.Size(39, 13);
            this.detailsLink.TabIndex = 9;
            this.detailsLink.TabStop = true;
            this.detailsLink.Text = "Details";
            this.detailsLink.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.detailsLink_LinkClicked);
            // 
            // label26
            // 
            this.label26.AutoSize = true;
            this.label26.Location = new System.Drawing.Point(207, 44);
            this.label26.Name = "label26";
            this.label26.Size = new System.Drawing.Size(311, 13);
            this.label26.TabIndex = 8;
            this.label26.Text = "Example:  Number of fireplaces assuming X fireplaces per house.";
            // 
            // label25
            // 
            this.label25.AutoSize = true;
            this.label25.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point,
            ((byte)(0)));
            this.label25.Location = new System.Drawing.Point(3, 44);
            this.label25.Name = "label25";
            this.label25.Size = new System.Drawing.Size(141, 13);
            this.label25.TabIndex = 7;
            this.label25.Text = "Count Items in Features";
            // 
            // lblCustomImpactPg2
            // 
            this.lblCustomImpactPg2.AutoSize = true;
            this.lblCustomImpactPg2.Location = new System.Drawing.Point(132, 15);
            this.lblCustomImpactPg2.Name = "lblCustomImpactPg2";
            this.lblCustomImpactPg2.Size = new System.Drawing.Size(75, 13);
            this.lblCustomImpactPg2.TabIndex = 6;
            this.lblCustomImpactPg2.Text = "custom impact";
            this.lblCustomImpactPg2.Visible = false;
            // 
            // label24
            // 
            this.label24.AutoSize = true;
            this.label24.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point,
            ((byte)(0)));
            this.label24.Location = new System.Drawing.Point(3, 15);
            this.label24.Name = "label24";
            this.label24.Size = new System.Drawing.Size(123, 13);
            this.label24.TabIndex = 5;
            this.label24.Text = "Impact Model Name:";
            this.label24.Visible = false;
            // 
            // grpbxNumofItems
            // 
            this.grpbxNumofItems.Controls.Add(this.btnNewAssump_CntItems);
            this.grpbxNumofItems.Controls.Add(this.label11);
            this.grpbxNumofItems.Controls.Add(this.button2);
            this.grpbxNumofItems.Controls.Add(this.meetConditionsRadioBtn);
            this.grpbxNumofItems.Controls.Add(this.advancedCountItemsBtn);
            this.grpbxNumofItems.Controls.Add(this.exampleLable4);
            this.grpbxNumofItems.Controls.Add(this.exampleLbl3);
            this.grpbxNumofItems.Controls.Add(this.assumpComboBox2);
            this.grpbxNumofItems.Controls.Add(this.existingAttrComboBox);
            this.grpbxNumofItems.Controls.Add(this.useExistingAttrRadioBtn);
            this.grpbxNumofItems.Controls.Add(this.useAssumpRadioBtn);
            this.grpbxNumofItems.Controls.Add(this.exampleLbl2);
            this.grpbxNumofItems.Controls.Add(this.useExactNumTextBox);
            this.grpbxNumofItems.Controls.Add(this.useExactNumRadioBtn);
            this.grpbxNumofItems.Location = new System.Drawing.Point(3, 142);
            this.grpbxNumofItems.Name = "grpbxNumofItems";
            this.grpbxNumofItems.Size = new System.Drawing.Size(591, 200);
            this.grpbxNumofItems.TabIndex = 1;
            this.grpbxNumofItems.TabStop = false;
            this.grpbxNumofItems.Text = "Number of items per feature";
            // 
            // btnNewAssump_CntItems
            // 
            this.btnNewAssump_CntItems.BackColor = System.Drawing.SystemColors.Control;
            this.btnNewAssump_CntItems.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point,
            ((byte)(0)));
            this.btnNewAssump_CntItems.Location = new System.Drawing.Point(320, 64);
            this.btnNewAssump_CntItems.Name = "btnNewAssump_CntItems";
            this.btnNewAssump_CntItems.Size = new System.Drawing.Size(128, 23);
            this.btnNewAssump_CntItems.TabIndex = 29;
            this.btnNewAssump_CntItems.Text = "New &Assumption...";
            this.btnNewAssump_CntItems.UseVisualStyleBackColor = false;
            this.btnNewAssump_CntItems.Click += new System.EventHandler(this.btnNewAssump_CntItems_Click);
            // 
            // label11
            // 
            this.label11.AutoSize = true;
            this.label11.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point,
            ((byte)(0)));
            this.label11.ForeColor = System.Drawing.SystemColors.ActiveCaption;
            this.label11.Location = new System.Drawing.Point(501, 82);
            this.label11.Name = "label11";
            this.label11.Size = new System.Drawing.Size(59, 13);
            this.label11.TabIndex = 28;
            this.label11.Text = "per House.";
            // 
            // button2
            // 
            this.button2.Enabled = false;
            this.button2.Location = new System.Drawing.Point(179, 162);
            this.button2.Name = "button2";
            this.button2.Size = new System.Drawing.Size(75, 23);
            this.button2.TabIndex = 24;
            this.button2.Text = "Where...";
            this.button2.UseVisualStyleBackColor = true;
            this.button2.Visible = false;
            // 
            // meetConditionsRadioBtn
            // 
            this.meetConditionsRadioBtn.AutoSize = true;
            this.meetConditionsRadioBtn.Enabled = false;
            this.meetConditionsRadioBtn.Location = new System.Drawing.Point(11, 168);
            this.meetConditionsRadioBtn.Name = "meetConditionsRadioBtn";
            this.meetConditionsRadioBtn.Size = new System.Drawing.Size(162, 17);
            this.meetConditionsRadioBtn.TabIndex = 23;
            this.meetConditionsRadioBtn.TabStop = true;
            this.meetConditionsRadioBtn.Text = "That meet certain conditions.";
            this.meetConditionsRadioBtn.UseVisualStyleBackColor = true;
            this.meetConditionsRadioBtn.Visible = false;
            // 
            // advancedCountItemsBtn
            // 
            this.advancedCountItemsBtn.Enabled = false;
            this.advancedCountItemsBtn.Location = new System.Drawing.Point(11, 139);
            this.advancedCountItemsBtn.Name = "advancedCountItemsBtn";
            this.advancedCountItemsBtn.Size = new System.Drawing.Size(75, 23);
            this.advancedCountItemsBtn.TabIndex = 22;
            this.advancedCountItemsBtn.Text = "Advanced...";
            this.advancedCountItemsBtn.UseVisualStyleBackColor = true;
            this.advancedCountItemsBtn.Visible = false;
            // 
            // exampleLable4
            // 
            this.exampleLable4.AutoSize = true;
            this.exampleLable4.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point,
            ((byte)(0)));
            this.exampleLable4.ForeColor = System.Drawing.SystemColors.ActiveCaption;
            this.exampleLable4.Location = new System.Drawing.Point(317, 107);
            this.exampleLable4.Name = "exampleLable4";
            this.exampleLable4.Size = new System.Drawing.Size(161, 13);
            this.exampleLable4.TabIndex = 21;
            this.exampleLable4.Text = "Example: FireplacesInThisHouse";
            // 
            // exampleLbl3
            // 
            this.exampleLbl3.AutoSize = true;
            this.exampleLbl3.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point,
            ((byte)(0)));
            this.exampleLbl3.ForeColor = System.Drawing.SystemColors.ActiveCaption;
            this.exampleLbl3.Location = new System.Drawing.Point(454, 69);
            this.exampleLbl3.Name = "exampleLbl3";
            this.exampleLbl3.Size = new System.Drawing.Size(123, 13);
            this.exampleLbl3.TabIndex = 20;
            this.exampleLbl3.Text = "Example: Avg Fireplaces";
            // 
            // assumpComboBox2
            // 
            this.assumpComboBox2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.assumpComboBox2.FormattingEnabled = true;
            this.assumpComboBox2.Location = new System.Drawing.Point(160, 66);
            this.assumpComboBox2.Name = "assumpComboBox2";
            this.assumpComboBox2.Size = new System.Drawing.Size(144, 21);
            this.assumpComboBox2.Sorted = true;
            this.assumpComboBox2.TabIndex = 19;
            // 
            // existingAttrComboBox
            // 
            this.existingAttrComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.existingAttrComboBox.FormattingEnabled = true;
            this.existingAttrComboBox.Location = new System.Drawing.Point(160, 104);
            this.existingAttrComboBox.Name = "existingAttrComboBox";
            this.existingAttrComboBox.Size = new System.Drawing.Size(144, 21);
            this.existingAttrComboBox.Sorted = true;
            this.existingAttrComboBox.TabIndex = 6;
            // 
            // useExistingAttrRadioBtn
            // 
            this.useExistingAttrRadioBtn.AutoSize = true;
            this.useExistingAttrRadioBtn.Location = new System.Drawing.Point(9, 105);
            this.useExistingAttrRadioBtn.Name = "useExistingAttrRadioBtn";
            this.useExistingAttrRadioBtn.Size = new System.Drawing.Size(141, 17);
            this.useExistingAttrRadioBtn.TabIndex = 4;
            this.useExistingAttrRadioBtn.TabStop = true;
            this.useExistingAttrRadioBtn.Text = "Use an existing attribute:";
            this.useExistingAttrRadioBtn.UseVisualStyleBackColor = true;
            // 
            // useAssumpRadioBtn
            // 
            this.useAssumpRadioBtn.AutoSize = true;
            this.useAssumpRadioBtn.Location = new System.Drawing.Point(9, 67);
            this.useAssumpRadioBtn.Name = "useAssumpRadioBtn";
            this.useAssumpRadioBtn.Size = new System.Drawing.Size(118, 17);
            this.useAssumpRadioBtn.TabIndex = 3;
            this.useAssumpRadioBtn.TabStop = true;
            this.useAssumpRadioBtn.Text = "Use an assumption:";
            this.useAssumpRadioBtn.UseVisualStyleBackColor = true;
            // 
            // exampleLbl2
            // 
            this.exampleLbl2.AutoSize = true;
            this.exampleLbl2.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point,
            ((byte)(0)));
            this.exampleLbl2.ForeColor = System.Drawing.SystemColors.ActiveCaption;
            this.exampleLbl2.Location = new System.Drawing.Point(317, 34);
            this.exampleLbl2.Name = "exampleLbl2";
            this.exampleLbl2.Size = new System.Drawing.Size(68, 13);
            this.exampleLbl2.TabIndex = 2;
            this.exampleLbl2.Text = "Example: 0.8";
            // 
            // useExactNumTextBox
            // 
            this.useExactNumTextBox.Location = new System.Drawing.Point(160, 31);
            this.useExactNumTextBox.Name = "useExactNumTextBox";
            this.useExactNumTextBox.Size = new System.Drawing.Size(144, 20);
            this.useExactNumTextBox.TabIndex = 1;
            this.useExactNumTextBox.Leave += new System.EventHandler(VerifyNumericTextEntries2);
            // 
            // useExactNumRadioBtn
            // 
            this.useExactNumRadioBtn.AutoSize = true;
            this.useExactNumRadioBtn.Location = new System.Drawing.Point(9, 30);
            this.useExactNumRadioBtn.Name = "useExactNumRadioBtn";
            this.useExactNumRadioBtn.Size = new System.Drawing.Size(133, 17);
            this.useExactNumRadioBtn.TabIndex = 0;
            this.useExactNumRadioBtn.TabStop = true;
            this.useExactNumRadioBtn.Text = "Use this exact number:";
            this.useExactNumRadioBtn.UseVisualStyleBackColor = true;
            // 
            // wzdAddAmtsPerFeature
            // 
            this.wzdAddAmtsPerFeature.BackButtonEnabled = ActiproSoftware.Wizard.WizardButtonEnabledDefault.True;
            this.wzdAddAmtsPerFeature.Controls.Add(this.label33);
            this.wzdAddAmtsPerFeature.Controls.Add(this.layerComboBox2);
            this.wzdAddAmtsPerFeature.Controls.Add(this.label29);
            this.wzdAddAmtsPerFeature.Controls.Add(this.groupBox1);
            this.wzdAddAmtsPerFeature.Controls.Add(this.detailsLinkLbl);
            this.wzdAddAmtsPerFeature.Controls.Add(this.exampleLbl10);
            this.wzdAddAmtsPerFeature.Controls.Add(this.addAmtsLbl);
            this.wzdAddAmtsPerFeature.Controls.Add(this.lblCustomImpactPg3);
            this.wzdAddAmtsPerFeature.Controls.Add(this.label28);
            this.wzdAddAmtsPerFeature.Enabled = false;
            this.wzdAddAmtsPerFeature.FinishButtonEnabled = ActiproSoftware.Wizard.WizardButtonEnabledDefault.False;
            this.wzdAddAmtsPerFeature.FinishButtonVisible = false;
            this.wzdAddAmtsPerFeature.HelpButtonEnabled = ActiproSoftware.Wizard.WizardButtonEnabledDefault.False;
            this.wzdAddAmtsPerFeature.HelpButtonVisible = false;
            this.wzdAddAmtsPerFeature.Location = new System.Drawing.Point(17, 76);
            this.wzdAddAmtsPerFeature.Name = "wzdAddAmtsPerFeature";
            this.wzdAddAmtsPerFeature.NextButtonEnabled = ActiproSoftware.Wizard.WizardButtonEnabledDefault.True;
            this.wzdAddAmtsPerFeature.Size = new System.Drawing.Size(600, 356);
            this.wzdAddAmtsPerFeature.TabIndex = 20;
            this.wzdAddAmtsPerFeature.Visible = false;
            this.wzdAddAmtsPerFeature.NextButtonClick += new ActiproSoftware.Wizard.WizardPageCancelEventHandler(this.wzdAddAmtsPerFeature_NextButtonClick);
            this.wzdAddAmtsPerFeature.PageCaption = "Settings";
            this.wzdAddAmtsPerFeature.PageDescription = "Specify the layers, attributes, and/or assumptions you want to use.";
            this.wzdAddAmtsPerFeature.PageTitleBarText = "Settings";
            this.wzdAddAmtsPerFeature.BackButtonClick += new ActiproSoftware.Wizard.WizardPageCancelEventHandler(this.wzdAddAmtsPerFeature_BackButtonClick);
            // 
            // label33
            // 
            this.label33.AutoSize = true;
            this.label33.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point,
            ((byte)(0)));
            this.label33.ForeColor = System.Drawing.SystemColors.ActiveCaption;
            this.label33.Location = new System.Drawing.Point(349, 68);
            this.label33.Name = "label33";
            this.label33.Size = new System.Drawing.Size(106, 13);
            this.label33.TabIndex = 28;
            this.label33.Text = "Example: Sign_Posts";
            // 
            // layerComboBox2
            // 
            this.layerComboBox2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.layerComboBox2.FormattingEnabled = true;
            this.layerComboBox2.Location = new System.Drawing.Point(209, 65);
            this.layerComboBox2.Name = "layerComboBox2";
            this.layerComboBox2.Size = new System.Drawing.Size(121, 21);
            this.layerComboBox2.Sorted = true;
            this.layerComboBox2.TabIndex = 14;
            // 
            // label29
            // 
            this.label29.AutoSize = true;
            this.label29.Location = new System.Drawing.Point(56, 68);
            this.label29.Name = "label29";
            this.label29.Size = new System.Drawing.Size(147, 13);
            this.label29.TabIndex = 13;
            this.label29.Text = "Layer containing the features:";
            // 
            // groupBox1
            // 
            this.groupBox1.Controls.Add(this.button4);
            this.groupBox1.Controls.Add(this.radioButton1);
            this.groupBox1.Controls.Add(this.Advbutton_addAmts);
            this.groupBox1.Controls.Add(this.label30);
            this.groupBox1.Controls.Add(this.label31);
            this.groupBox1.Controls.Add(this.assumptionComboBox3);
            this.groupBox1.Controls.Add(this.newAssumpBtn3);
            this.groupBox1.Controls.Add(this.comboBox4);
            this.groupBox1.Controls.Add(this.radioButton2);
            this.groupBox1.Controls.Add(this.radioButton3);
            this.groupBox1.Controls.Add(this.label32);
            this.groupBox1.Controls.Add(this.exactNum_AddAmts);
            this.groupBox1.Controls.Add(this.radioButton4);
            this.groupBox1.Location = new System.Drawing.Point(11, 138);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.Size = new System.Drawing.Size(565, 197);
            this.groupBox1.TabIndex = 12;
            this.groupBox1.TabStop = false;
            this.groupBox1.Text = "Amount per feature:";
            // 
            // button4
            // 
            this.button4.Enabled = false;
            this.button4.Location = new System.Drawing.Point(210, 185);
            this.button4.Name = "button4";
            this.button4.Size = new System.Drawing.Size(75, 23);
            this.button4.TabIndex = 37;
            this.button4.Text = "Where...";
            this.button4.UseVisualStyleBackColor = true;
            this.button4.Visible = false;
            // 
            // radioButton1
            // 
            this.radioButton1.AutoSize = true;
            this.radioButton1.Enabled = false;
            this.radioButton1.Location = new System.Drawing.Point(1, 191);
            this.radioButton1.Name = "radioButton1";
            this.radioButton1.Size = new System.Drawing.Size(162, 17);
            this.radioButton1.TabIndex = 36;
            this.radioButton1.TabStop = true;
            this.radioButton1.Text = "That meet certain conditions.";
            this.radioButton1.UseVisualStyleBackColor = true;
            this.radioButton1.Visible = false;
            // 
            // Advbutton_addAmts
            // 
            this.Advbutton_addAmts.Enabled = false;
            this.Advbutton_addAmts.Location = new System.Drawing.Point(8, 162);
            this.Advbutton_addAmts.Name = "Advbutton_addAmts";
            this.Advbutton_addAmts.Size = new System.Drawing.Size(75, 23);
            this.Advbutton_addAmts.TabIndex = 35;
            this.Advbutton_addAmts.Text = "Advanced...";
            this.Advbutton_addAmts.UseVisualStyleBackColor = true;
            this.Advbutton_addAmts.Visible = false;
            // 
            // label30
            // 
            this.label30.AutoSize = true;
            this.label30.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point,
            ((byte)(0)));
            this.label30.ForeColor = System.Drawing.SystemColors.ActiveCaption;
            this.label30.Location = new System.Drawing.Point(307, 99);
            this.label30.Name = "label30";
            this.label30.Size = new System.Drawing.Size(101, 13);
            this.label30.TabIndex = 34;
            this.label30.Text = "Example: Sign_Cost";
            // 
            // label31
            // 
            this.label31.AutoSize = true;
            this.label31.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point,
            ((byte)(0)));
            this.label31.ForeColor = System.Drawing.SystemColors.ActiveCaption;
            this.label31.Location = new System.Drawing.Point(411, 61);
            this.label31.Name = "label31";
            this.label31.Size = new System.Drawing.Size(138, 13);
            this.label31.TabIndex = 33;
            this.label31.Text = "Example: Avg Cost per Sign";
            // 
            // assumptionComboBox3
            // 
            this.assumptionComboBox3.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.assumptionComboBox3.FormattingEnabled = true;
            this.assumptionComboBox3.Location = new System.Drawing.Point(164, 58);
            this.assumptionComboBox3.Name = "assumptionComboBox3";
            this.assumptionComboBox3.Size = new System.Drawing.Size(121, 21);
            this.assumptionComboBox3.Sorted = true;
            this.assumptionComboBox3.TabIndex = 32;
            // 
            // newAssumpBtn3
            // 
            this.newAssumpBtn3.Location = new System.Drawing.Point(310, 56);
            this.newAssumpBtn3.Name = "newAssumpBtn3";
            this.newAssumpBtn3.Size = new System.Drawing.Size(98, 23);
            this.newAssumpBtn3.TabIndex = 31;
            this.newAssumpBtn3.Text = "New Assumption";
            this.newAssumpBtn3.UseVisualStyleBackColor = true;
            this.newAssumpBtn3.Click += new System.EventHandler(this.newAssumpBtn3_Click);
            // 
            // comboBox4
            // 
            this.comboBox4.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboBox4.FormattingEnabled = true;
            this.comboBox4.Location = new System.Drawing.Point(164, 96);
            this.comboBox4.Name = "comboBox4";
            this.comboBox4.Size = new System.Drawing.Size(130, 21);
            this.comboBox4.Sorted = true;
            this.comboBox4.TabIndex = 30;
            // 
            // radioButton2
            // 
            this.radioButton2.AutoSize = true;
            this.radioButton2.Location = new System.Drawing.Point(8, 95);
            this.radioButton2.Name = "radioButton2";
            this.radioButton2.Size = new System.Drawing.Size(141, 17);
            this.radioButton2.TabIndex = 29;
            this.radioButton2.TabStop = true;
            this.radioButton2.Text = "Use an existing attribute:";
            this.radioButton2.UseVisualStyleBackColor = true;
            // 
            // radioButton3
            // 
            this.radioButton3.AutoSize = true;
            this.radioButton3.Location = new System.Drawing.Point(8, 58);
            this.radioButton3.Name = "radioButton3";
            this.radioButton3.Size = new System.Drawing.Size(118, 17);
            this.radioButton3.TabIndex = 28;
            this.radioButton3.TabStop = true;
            this.radioButton3.Text = "Use an assumption:";
            this.radioButton3.UseVisualStyleBackColor = true;
            // 
            // label32
            // 
            this.label32.AutoSize = true;
            this.label32.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point,
            ((byte)(0)));
            this.label32.ForeColor = System.Drawing.SystemColors.ActiveCaption;
            this.label32.Location = new System.Drawing.Point(297, 26);
            this.label32.Name = "label32";
            this.label32.Size = new System.Drawing.Size(71, 13);
            this.label32.TabIndex = 27;
            this.label32.Text = "Example: 100";
            // 
            // exactNum_AddAmts
            // 
            this.exactNum_AddAmts.Location = new System.Drawing.Point(164, 23);
            this.exactNum_AddAmts.Name = "exactNum_AddAmts";
            this.exactNum_AddAmts.Size = new System.Drawing.Size(101, 20);
            this.exactNum_AddAmts.TabIndex = 26;
            this.exactNum_AddAmts.Leave += new System.EventHandler(VerifyNumericTextEntries2);
            // 
            // radioButton4
            // 
            this.radioButton4.AutoSize = true;
            this.radioButton4.Location = new System.Drawing.Point(8, 26);
            this.radioButton4.Name = "radioButton4";
            this.radioButton4.Size = new System.Drawing.Size(133, 17);
            this.radioButton4.TabIndex = 25;
            this.radioButton4.TabStop = true;
            this.radioButton4.Text = "Use this exact number:";
            this.radioButton4.UseVisualStyleBackColor = true;
            // 
            // detailsLinkLbl
            // 
            this.detailsLinkLbl.AutoSize = true;
            this.detailsLinkLbl.Location = new System.Drawing.Point(505, 36);
            this.detailsLinkLbl.Name = "detailsLinkLbl";
            this.detailsLinkLbl.Size = new System.Drawing.Size(39, 13);
            this.detailsLinkLbl.TabIndex = 11;
            this.detailsLinkLbl.TabStop = true;
            this.detailsLinkLbl.Text = "Details";
            // 
            // exampleLbl10
            // 
            this.exampleLbl10.AutoSize = true;
            this.exampleLbl10.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point,
            ((byte)(0)));
            this.exampleLbl10.ForeColor = System.Drawing.SystemColors.ActiveCaption;
            this.exampleLbl10.Location = new System.Drawing.Point(282, 36);
            this.exampleLbl10.Name = "exampleLbl10";
            this.exampleLbl10.Size = new System.Drawing.Size(217, 13);
            this.exampleLbl10.TabIndex = 10;
            this.exampleLbl10.Text = "Example: Cost of signs assuming $x per sign.";
            // 
            // addAmtsLbl
            // 
            this.addAmtsLbl.AutoSize = true;
            this.addAmtsLbl.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point,
            ((byte)(0)));
            this.addAmtsLbl.Location = new System.Drawing.Point(8, 36);
            this.addAmtsLbl.Name = "addAmtsLbl";
            this.addAmtsLbl.Size = new System.Drawing.Size(226, 13);
            this.addAmtsLbl.TabIndex = 9;
            this.addAmtsLbl.Text = "NOT USED...Add Amounts per Feature";
            // 
            // lblCustomImpactPg3
            // 
            this.lblCustomImpactPg3.AutoSize = true;
            this.lblCustomImpactPg3.Location = new System.Drawing.Point(137, 10);
            this.lblCustomImpactPg3.Name = "lblCustomImpactPg3";
            this.lblCustomImpactPg3.Size = new System.Drawing.Size(75, 13);
            this.lblCustomImpactPg3.TabIndex = 8;
            this.lblCustomImpactPg3.Text = "custom impact";
            this.lblCustomImpactPg3.Visible = false;
            // 
            // label28
            // 
            this.label28.AutoSize = true;
            this.label28.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point,
            ((byte)(0)));
            this.label28.Location = new System.Drawing.Point(8, 10);
            this.label28.Name = "label28";
            this.label28.Size = new System.Drawing.Size(123, 13);
            this.label28.TabIndex = 7;
            this.label28.Text = "Impact Model Name:";
            this.label28.Visible = false;
            // 
            // wzdAddAmts2
            // 
            this.wzdAddAmts2.BackButtonEnabled = ActiproSoftware.Wizard.WizardButtonEnabledDefault.True;
            this.wzdAddAmts2.CancelButtonEnabled = ActiproSoftware.Wizard.WizardButtonEnabledDefault.True;
            this.wzdAddAmts2.Controls.Add(this.label41);
            this.wzdAddAmts2.Controls.Add(this.label27);
            this.wzdAddAmts2.Controls.Add(this.cboAddAmts_ToUnits);
            this.wzdAddAmts2.Controls.Add(this.cboAddAmts_FromUnits);
            this.wzdAddAmts2.Controls.Add(this.label18);
            this.wzdAddAmts2.Controls.Add(this.nameOfItem_addAmts);
            this.wzdAddAmts2.Controls.Add(this.label19);
            this.wzdAddAmts2.Controls.Add(this.label35);
            this.wzdAddAmts2.Controls.Add(this.attributeComboBox_addAmts);
            this.wzdAddAmts2.Controls.Add(this.label43);
            this.wzdAddAmts2.Controls.Add(this.label34);
            this.wzdAddAmts2.Controls.Add(this.layerComboBox_addAmts);
            this.wzdAddAmts2.Controls.Add(this.groupBox2);
            this.wzdAddAmts2.Controls.Add(this.label38);
            this.wzdAddAmts2.Controls.Add(this.detailsLink_addAmts);
            this.wzdAddAmts2.Controls.Add(this.label39);
            this.wzdAddAmts2.Controls.Add(this.label40);
            this.wzdAddAmts2.Controls.Add(this.lblCustomImpactPg4);
            this.wzdAddAmts2.Controls.Add(this.label42);
            this.wzdAddAmts2.FinishButtonEnabled = ActiproSoftware.Wizard.WizardButtonEnabledDefault.False;
            this.wzdAddAmts2.FinishButtonVisible = false;
            this.wzdAddAmts2.HelpButtonEnabled = ActiproSoftware.Wizard.WizardButtonEnabledDefault.False;
            this.wzdAddAmts2.HelpButtonVisible = false;
            this.wzdAddAmts2.Location = new System.Drawing.Point(17, 76);
            this.wzdAddAmts2.Name = "wzdAddAmts2";
            this.wzdAddAmts2.NextButtonEnabled = ActiproSoftware.Wizard.WizardButtonEnabledDefault.True;
            this.wzdAddAmts2.Size = new System.Drawing.Size(600, 356);
            this.wzdAddAmts2.TabIndex = 18;
            this.wzdAddAmts2.NextButtonClick += new ActiproSoftware.Wizard.WizardPageCancelEventHandler(this.wzdAddAmts2_NextButtonClick);
            this.wzdAddAmts2.PageCaption = "Settings";
            this.wzdAddAmts2.PageDescription = "Specify the layers, attributes, and/or assumptions you want to use.";
            this.wzdAddAmts2.PageTitleBarText = "Settings";
            this.wzdAddAmts2.BackButtonClick += new ActiproSoftware.Wizard.WizardPageCancelEventHandler(this.wzdAddAmts2_BackButtonClick);
            // 
            // label41
            // 
            this.label41.AutoSize = true;
            this.label41.Location = new System.Drawing.Point(422, 145);
            this.label41.Name = "label41";
            this.label41.Size = new System.Drawing.Size(16, 13);
            this.label41.TabIndex = 47;
            this.label41.Text = "to";
            // 
            // label27
            // 
            this.label27.AutoSize = true;
            this.label27.Location = new System.Drawing.Point(73, 145);
            this.label27.Name = "label27";
            this.label27.Size = new System.Drawing.Size(178, 13);
            this.label27.TabIndex = 46;
            this.label27.Text = "Optional: Convert attribute units from";
            // 
            // cboAddAmts_ToUnits
            // 
            this.cboAddAmts_ToUnits.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboAddAmts_ToUnits.Location = new System.Drawing.Point(444, 142);
            this.cboAddAmts_ToUnits.Name = "cboAddAmts_ToUnits";
            this.cboAddAmts_ToUnits.Size = new System.Drawing.Size(146, 21);
            this.cboAddAmts_ToUnits.Sorted = true;
            this.cboAddAmts_ToUnits.TabIndex = 45;
            // 
            // cboAddAmts_FromUnits
            // 
            this.cboAddAmts_FromUnits.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboAddAmts_FromUnits.Location = new System.Drawing.Point(267, 142);
            this.cboAddAmts_FromUnits.Name = "cboAddAmts_FromUnits";
            this.cboAddAmts_FromUnits.Size = new System.Drawing.Size(149, 21);
            this.cboAddAmts_FromUnits.Sorted = true;
            this.cboAddAmts_FromUnits.TabIndex = 44;
            this.cboAddAmts_FromUnits.SelectedIndexChanged += new System.EventHandler(this.cboAddAmts_FromUnits_SelectedIndexChanged);
            // 
            // label18
            // 
            this.label18.AutoSize = true;
            this.label18.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point,
            ((byte)(0)));
            this.label18.ForeColor = System.Drawing.SystemColors.ActiveCaption;
            this.label18.Location = new System.Drawing.Point(430, 183);
            this.label18.Name = "label18";
            this.label18.Size = new System.Drawing.Size(133, 13);
            this.label18.TabIndex = 43;
            this.label18.Text = "Example: Amount of Water";
            // 
            // nameOfItem_addAmts
            // 
            this.nameOfItem_addAmts.Location = new System.Drawing.Point(267, 180);
            this.nameOfItem_addAmts.Name = "nameOfItem_addAmts";
            this.nameOfItem_addAmts.Size = new System.Drawing.Size(137, 20);
            this.nameOfItem_addAmts.TabIndex = 42;
            // 
            // label19
            // 
            this.label19.AutoSize = true;
            this.label19.Location = new System.Drawing.Point(73, 183);
            this.label19.Name = "label19";
            this.label19.Size = new System.Drawing.Size(119, 13);
            this.label19.TabIndex = 41;
            this.label19.Text = "Name of Item (optional):";
            // 
            // label35
            // 
            this.label35.AutoSize = true;
            this.label35.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point,
            ((byte)(0)));
            this.label35.ForeColor = System.Drawing.SystemColors.ActiveCaption;
            this.label35.Location = new System.Drawing.Point(375, 105);
            this.label35.Name = "label35";
            this.label35.Size = new System.Drawing.Size(182, 13);
            this.label35.TabIndex = 40;
            this.label35.Text = "Examples: Shape_Area or Population";
            // 
            // attributeComboBox_addAmts
            // 
            this.attributeComboBox_addAmts.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.attributeComboBox_addAmts.FormattingEnabled = true;
            this.attributeComboBox_addAmts.Location = new System.Drawing.Point(247, 102);
            this.attributeComboBox_addAmts.Name = "attributeComboBox_addAmts";
            this.attributeComboBox_addAmts.Size = new System.Drawing.Size(121, 21);
            this.attributeComboBox_addAmts.Sorted = true;
            this.attributeComboBox_addAmts.TabIndex = 39;
            // 
            // label43
            // 
            this.label43.AutoSize = true;
            this.label43.Location = new System.Drawing.Point(55, 105);
            this.label43.Name = "label43";
            this.label43.Size = new System.Drawing.Size(187, 13);
            this.label43.TabIndex = 38;
            this.label43.Text = "Attribute upon which amount is based:";
            // 
            // label34
            // 
            this.label34.AutoSize = true;
            this.label34.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point,
            ((byte)(0)));
            this.label34.ForeColor = System.Drawing.SystemColors.ActiveCaption;
            this.label34.Location = new System.Drawing.Point(336, 64);
            this.label34.Name = "label34";
            this.label34.Size = new System.Drawing.Size(80, 13);
            this.label34.TabIndex = 37;
            this.label34.Text = "Example: Fields";
            // 
            // layerComboBox_addAmts
            // 
            this.layerComboBox_addAmts.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.layerComboBox_addAmts.FormattingEnabled = true;
            this.layerComboBox_addAmts.Location = new System.Drawing.Point(208, 61);
            this.layerComboBox_addAmts.Name = "layerComboBox_addAmts";
            this.layerComboBox_addAmts.Size = new System.Drawing.Size(121, 21);
            this.layerComboBox_addAmts.Sorted = true;
            this.layerComboBox_addAmts.TabIndex = 36;
            this.layerComboBox_addAmts.SelectedIndexChanged += new System.EventHandler(this.layerComboBox_addAmts_SelectedIndexChanged);
            // 
            // groupBox2
            // 
            this.groupBox2.Controls.Add(this.label21);
            this.groupBox2.Controls.Add(this.btnNewAssump_AddAmts);
            this.groupBox2.Controls.Add(this.label36);
            this.groupBox2.Controls.Add(this.assumptionComboBox_addAmts);
            this.groupBox2.Controls.Add(this.variableAssumRadioBtn_addAmts);
            this.groupBox2.Controls.Add(this.label37);
            this.groupBox2.Controls.Add(this.exactNumTextBox_addAmts);
            this.groupBox2.Controls.Add(this.exactNumRadioBtn_addAmts);
            this.groupBox2.Location = new System.Drawing.Point(10, 217);
            this.groupBox2.Name = "groupBox2";
            this.groupBox2.Size = new System.Drawing.Size(580, 131);
            this.groupBox2.TabIndex = 34;
            this.groupBox2.TabStop = false;
            this.groupBox2.Text = "Amount per attribute:";
            // 
            // label21
            // 
            this.label21.AutoSize = true;
            this.label21.Location = new System.Drawing.Point(282, 26);
            this.label21.Name = "label21";
            this.label21.Size = new System.Drawing.Size(124, 13);
            this.label21.TabIndex = 35;
            this.label21.Text = "Note: Be careful of units.";
            // 
            // btnNewAssump_AddAmts
            // 
            this.btnNewAssump_AddAmts.BackColor = System.Drawing.SystemColors.Control;
            this.btnNewAssump_AddAmts.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point,
            ((byte)(0)));
            this.btnNewAssump_AddAmts.Location = new System.Drawing.Point(300, 56);
            this.btnNewAssump_AddAmts.Name = "btnNewAssump_AddAmts";
            this.btnNewAssump_AddAmts.Size = new System.Drawing.Size(128, 23);
            this.btnNewAssump_AddAmts.TabIndex = 34;
            this.btnNewAssump_AddAmts.Text = "New &Assumption...";
            this.btnNewAssump_AddAmts.UseVisualStyleBackColor = false;
            this.btnNewAssump_AddAmts.Click += new System.EventHandler(this.btnNewAssump_AddAmts_Click);
            // 
            // label36
            // 
            this.label36.AutoSize = true;
            this.label36.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point,
            ((byte)(0)));
            this.label36.ForeColor = System.Drawing.SystemColors.ActiveCaption;
            this.label36.Location = new System.Drawing.Point(434, 61);
            this.label36.Name = "label36";
            this.label36.Size = new System.Drawing.Size(131, 13);
            this.label36.TabIndex = 33;
            this.label36.Text = "Example: Gallons per Acre";
            // 
            // assumptionComboBox_addAmts
            // 
            this.assumptionComboBox_addAmts.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.assumptionComboBox_addAmts.FormattingEnabled = true;
            this.assumptionComboBox_addAmts.Location = new System.Drawing.Point(164, 58);
            this.assumptionComboBox_addAmts.Name = "assumptionComboBox_addAmts";
            this.assumptionComboBox_addAmts.Size = new System.Drawing.Size(121, 21);
            this.assumptionComboBox_addAmts.Sorted = true;
            this.assumptionComboBox_addAmts.TabIndex = 32;
            // 
            // variableAssumRadioBtn_addAmts
            // 
            this.variableAssumRadioBtn_addAmts.AutoSize = true;
            this.variableAssumRadioBtn_addAmts.Location = new System.Drawing.Point(8, 58);
            this.variableAssumRadioBtn_addAmts.Name = "variableAssumRadioBtn_addAmts";
            this.variableAssumRadioBtn_addAmts.Size = new System.Drawing.Size(118, 17);
            this.variableAssumRadioBtn_addAmts.TabIndex = 28;
            this.variableAssumRadioBtn_addAmts.TabStop = true;
            this.variableAssumRadioBtn_addAmts.Text = "Use an assumption:";
            this.variableAssumRadioBtn_addAmts.UseVisualStyleBackColor = true;
            // 
            // label37
            // 
            this.label37.AutoSize = true;
            this.label37.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point,
            ((byte)(0)));
            this.label37.ForeColor = System.Drawing.SystemColors.ActiveCaption;
            this.label37.Location = new System.Drawing.Point(434, 26);
            this.label37.Name = "label37";
            this.label37.Size = new System.Drawing.Size(77, 13);
            this.label37.TabIndex = 27;
            this.label37.Text = "Example: 2000";
            // 
            // exactNumTextBox_addAmts
            // 
            this.exactNumTextBox_addAmts.Location = new System.Drawing.Point(164, 23);
            this.exactNumTextBox_addAmts.Name = "exactNumTextBox_addAmts";
            this.exactNumTextBox_addAmts.Size = new System.Drawing.Size(101, 20);
            this.exactNumTextBox_addAmts.TabIndex = 26;
            this.exactNumTextBox_addAmts.Leave += new System.EventHandler(VerifyNumericTextEntries2);
            // 
            // exactNumRadioBtn_addAmts
            // 
            this.exactNumRadioBtn_addAmts.AutoSize = true;
            this.exactNumRadioBtn_addAmts.Location = new System.Drawing.Point(8, 26);
            this.exactNumRadioBtn_addAmts.Name = "exactNumRadioBtn_addAmts";
            this.exactNumRadioBtn_addAmts.Size = new System.Drawing.Size(133, 17);
            this.exactNumRadioBtn_addAmts.TabIndex = 25;
            this.exactNumRadioBtn_addAmts.TabStop = true;
            this.exactNumRadioBtn_addAmts.Text = "Use this exact number:";
            this.exactNumRadioBtn_addAmts.UseVisualStyleBackColor = true;
            // 
            // label38
            // 
            this.label38.AutoSize = true;
            this.label38.Location = new System.Drawing.Point(55, 64);
            this.label38.Name = "label38";
            this.label38.Size = new System.Drawing.Size(147, 13);
            this.label38.TabIndex = 35;
            this.label38.Text = "Layer containing the features:";
            // 
            // detailsLink_addAmts
            // 
            this.detailsLink_addAmts.AutoSize = true;
            this.detailsLink_addAmts.Location = new System.Drawing.Point(551, 32);
            this.detailsLink_addAmts.Name = "detailsLink_addAmts";
            this.detailsLink_addAmts.Size = new System.Drawing.Size(39, 13);
            this.detailsLink_addAmts.TabIndex = 33;
            this.detailsLink_addAmts.TabStop = true;
            this.detailsLink_addAmts.Text = "Details";
            this.detailsLink_addAmts.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.detailsLink_addAmts_LinkClicked);
            // 
            // label39
            // 
            this.label39.AutoSize = true;
            this.label39.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point,
            ((byte)(0)));
            this.label39.ForeColor = System.Drawing.SystemColors.ActiveCaption;
            this.label39.Location = new System.Drawing.Point(211, 32);
            this.label39.Name = "label39";
            this.label39.Size = new System.Drawing.Size(332, 13);
            this.label39.TabIndex = 32;
            this.label39.Text = "Example: Water needed to irrigate fields based on X gallons per acre.";
            // 
            // label40
            // 
            this.label40.AutoSize = true;
            this.label40.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point,
            ((byte)(0)));
            this.label40.Location = new System.Drawing.Point(7, 32);
            this.label40.Name = "label40";
            this.label40.Size = new System.Drawing.Size(191, 13);
            this.label40.TabIndex = 31;
            this.label40.Text = "Add Amounts per Attribute Value";
            // 
            // lblCustomImpactPg4
            // 
            this.lblCustomImpactPg4.AutoSize = true;
            this.lblCustomImpactPg4.Location = new System.Drawing.Point(136, 6);
            this.lblCustomImpactPg4.Name = "lblCustomImpactPg4";
            this.lblCustomImpactPg4.Size = new System.Drawing.Size(75, 13);
            this.lblCustomImpactPg4.TabIndex = 30;
            this.lblCustomImpactPg4.Text = "custom impact";
            this.lblCustomImpactPg4.Visible = false;
            // 
            // label42
            // 
            this.label42.AutoSize = true;
            this.label42.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point,
            ((byte)(0)));
            this.label42.Location = new System.Drawing.Point(7, 6);
            this.label42.Name = "label42";
            this.label42.Size = new System.Drawing.Size(123, 13);
            this.label42.TabIndex = 29;
            this.label42.Text = "Impact Model Name:";
            this.label42.Visible = false;
            // 
            // wzdClassifyAndCount
            // 
            this.wzdClassifyAndCount.BackButtonEnabled = ActiproSoftware.Wizard.WizardButtonEnabledDefault.True;
            this.wzdClassifyAndCount.CancelButtonEnabled = ActiproSoftware.Wizard.WizardButtonEnabledDefault.True;
            this.wzdClassifyAndCount.Controls.Add(this.dgClassify);
            this.wzdClassifyAndCount.Controls.Add(this.label23);
            this.wzdClassifyAndCount.Controls.Add(this.numClasses_ComboBox);
            this.wzdClassifyAndCount.Controls.Add(this.label22);
            this.wzdClassifyAndCount.Controls.Add(this.attributeComboBox_classify2);
            this.wzdClassifyAndCount.Controls.Add(this.classifyBtn);
            this.wzdClassifyAndCount.Controls.Add(this.label20);
            this.wzdClassifyAndCount.Controls.Add(this.classifyExistingAttrRadioBtn);
            this.wzdClassifyAndCount.Controls.Add(this.classifyDistributionRadioBtn);
            this.wzdClassifyAndCount.Controls.Add(this.classifyAdvNameLabel);
            this.wzdClassifyAndCount.Controls.Add(this.classifyAdvValueLabel);
            this.wzdClassifyAndCount.Controls.Add(this.label52);
            this.wzdClassifyAndCount.Controls.Add(this.label44);
            this.wzdClassifyAndCount.Controls.Add(this.attributeComboBox_classify);
            this.wzdClassifyAndCount.Controls.Add(this.label45);
            this.wzdClassifyAndCount.Controls.Add(this.label46);
            this.wzdClassifyAndCount.Controls.Add(this.layerComboBox_classify);
            this.wzdClassifyAndCount.Controls.Add(this.label47);
            this.wzdClassifyAndCount.Controls.Add(this.linkLabel1);
            this.wzdClassifyAndCount.Controls.Add(this.label48);
            this.wzdClassifyAndCount.Controls.Add(this.label49);
            this.wzdClassifyAndCount.Controls.Add(this.lblCustomImpactPg5);
            this.wzdClassifyAndCount.Controls.Add(this.label51);
            this.wzdClassifyAndCount.FinishButtonEnabled = ActiproSoftware.Wizard.WizardButtonEnabledDefault.False;
            this.wzdClassifyAndCount.FinishButtonVisible = false;
            this.wzdClassifyAndCount.HelpButtonEnabled = ActiproSoftware.Wizard.WizardButtonEnabledDefault.False;
            this.wzdClassifyAndCount.HelpButtonVisible = false;
            this.wzdClassifyAndCount.Location = new System.Drawing.Point(17, 76);
            this.wzdClassifyAndCount.Name = "wzdClassifyAndCount";
            this.wzdClassifyAndCount.NextButtonEnabled = ActiproSoftware.Wizard.WizardButtonEnabledDefault.True;
            this.wzdClassifyAndCount.Size = new System.Drawing.Size(600, 356);
            this.wzdClassifyAndCount.TabIndex = 19;
            this.wzdClassifyAndCount.NextButtonClick += new ActiproSoftware.Wizard.WizardPageCancelEventHandler(this.wzdClassifyAndCount_NextButtonClick);
            this.wzdClassifyAndCount.PageCaption = "Settings";
            this.wzdClassifyAndCount.PageDescription = "Specify layers and attributes you want to use.";
            this.wzdClassifyAndCount.PageTitleBarText = "Settings";
            this.wzdClassifyAndCount.BackButtonClick += new ActiproSoftware.Wizard.WizardPageCancelEventHandler(this.wzdClassifyAndCount_BackButtonClick);
            // 
            // dgClassify
            // 
            this.dgClassify.Anchor = (System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right);
            this.dgClassify.CaptionVisible = false;
            this.dgClassify.DataMember = "";
            this.dgClassify.HeaderForeColor = System.Drawing.SystemColors.ControlText;
            this.dgClassify.ImeMode = System.Windows.Forms.ImeMode.NoControl;
            this.dgClassify.Location = new System.Drawing.Point(65, 243);
            this.dgClassify.Name = "dgClassify";
            this.dgClassify.RowHeadersVisible = false;
            this.dgClassify.Size = new System.Drawing.Size(2821, 110);
            this.dgClassify.TabIndex = 75;
            // 
            // label23
            // 
            this.label23.AutoSize = true;
            this.label23.Location = new System.Drawing.Point(443, 174);
            this.label23.Name = "label23";
            this.label23.Size = new System.Drawing.Size(128, 13);
            this.label23.TabIndex = 74;
            this.label23.Text = "Number of Classifications:";
            // 
            // numClasses_ComboBox
            // 
            this.numClasses_ComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.numClasses_ComboBox.FormattingEnabled = true;
            this.numClasses_ComboBox.Location = new System.Drawing.Point(479, 193);
            this.numClasses_ComboBox.Name = "numClasses_ComboBox";
            this.numClasses_ComboBox.Size = new System.Drawing.Size(58, 21);
            this.numClasses_ComboBox.TabIndex = 73;
            this.numClasses_ComboBox.SelectedIndexChanged += new System.EventHandler(this.numClasses_ComboBox_SelectedIndexChanged);
            // 
            // label22
            // 
            this.label22.AutoSize = true;
            this.label22.Location = new System.Drawing.Point(36, 196);
            this.label22.Name = "label22";
            this.label22.Size = new System.Drawing.Size(253, 13);
            this.label22.TabIndex = 72;
            this.label22.Text = "Numeric attribute upon which classification is based:";
            // 
            // attributeComboBox_classify2
            // 
            this.attributeComboBox_classify2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.attributeComboBox_classify2.FormattingEnabled = true;
            this.attributeComboBox_classify2.Location = new System.Drawing.Point(302, 193);
            this.attributeComboBox_classify2.Name = "attributeComboBox_classify2";
            this.attributeComboBox_classify2.Size = new System.Drawing.Size(137, 21);
            this.attributeComboBox_classify2.Sorted = true;
            this.attributeComboBox_classify2.TabIndex = 71;
            this.attributeComboBox_classify2.SelectedIndexChanged += new System.EventHandler(this.attributeComboBox_classify2_SelectedIndexChanged);
            // 
            // classifyBtn
            // 
            this.classifyBtn.Location = new System.Drawing.Point(507, 94);
            this.classifyBtn.Name = "classifyBtn";
            this.classifyBtn.Size = new System.Drawing.Size(75, 23);
            this.classifyBtn.TabIndex = 70;
            this.classifyBtn.TabStop = false;
            this.classifyBtn.Text = "Classify...";
            this.classifyBtn.UseVisualStyleBackColor = true;
            this.classifyBtn.Visible = false;
            this.classifyBtn.Click += new System.EventHandler(this.classifyBtn_Click);
            // 
            // label20
            // 
            this.label20.AutoSize = true;
            this.label20.Location = new System.Drawing.Point(135, 150);
            this.label20.Name = "label20";
            this.label20.Size = new System.Drawing.Size(239, 13);
            this.label20.TabIndex = 69;
            this.label20.Text = "Note: Only the first 20 unique values will be used.";
            // 
            // classifyExistingAttrRadioBtn
            // 
            this.classifyExistingAttrRadioBtn.AutoSize = true;
            this.classifyExistingAttrRadioBtn.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point,
            ((byte)(0)));
            this.classifyExistingAttrRadioBtn.Location = new System.Drawing.Point(9, 100);
            this.classifyExistingAttrRadioBtn.Name = "classifyExistingAttrRadioBtn";
            this.classifyExistingAttrRadioBtn.Size = new System.Drawing.Size(295, 17);
            this.classifyExistingAttrRadioBtn.TabIndex = 68;
            this.classifyExistingAttrRadioBtn.TabStop = true;
            this.classifyExistingAttrRadioBtn.Text = "Classify automatically using values of an existing attribute.";
            this.classifyExistingAttrRadioBtn.UseVisualStyleBackColor = true;
            // 
            // classifyDistributionRadioBtn
            // 
            this.classifyDistributionRadioBtn.AutoSize = true;
            this.classifyDistributionRadioBtn.Location = new System.Drawing.Point(9, 172);
            this.classifyDistributionRadioBtn.Name = "classifyDistributionRadioBtn";
            this.classifyDistributionRadioBtn.Size = new System.Drawing.Size(330, 17);
            this.classifyDistributionRadioBtn.TabIndex = 59;
            this.classifyDistributionRadioBtn.TabStop = true;
            this.classifyDistributionRadioBtn.Text = "Classify manually.  Set the break points and name for each class.";
            this.classifyDistributionRadioBtn.UseVisualStyleBackColor = true;
            this.classifyDistributionRadioBtn.CheckedChanged += new System.EventHandler(this.classifyDistributionRadioBtn_CheckedChanged);
            // 
            // classifyAdvNameLabel
            // 
            this.classifyAdvNameLabel.AutoSize = true;
            this.classifyAdvNameLabel.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point,
            ((byte)(0)));
            this.classifyAdvNameLabel.Location = new System.Drawing.Point(304, 227);
            this.classifyAdvNameLabel.Name = "classifyAdvNameLabel";
            this.classifyAdvNameLabel.Size = new System.Drawing.Size(149, 13);
            this.classifyAdvNameLabel.TabIndex = 58;
            this.classifyAdvNameLabel.Text = "Will be given the name...";
            // 
            // classifyAdvValueLabel
            // 
            this.classifyAdvValueLabel.AutoSize = true;
            this.classifyAdvValueLabel.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point,
            ((byte)(0)));
            this.classifyAdvValueLabel.Location = new System.Drawing.Point(62, 227);
            this.classifyAdvValueLabel.Name = "classifyAdvValueLabel";
            this.classifyAdvValueLabel.Size = new System.Drawing.Size(236, 13);
            this.classifyAdvValueLabel.TabIndex = 57;
            this.classifyAdvValueLabel.Text = "Values less than or equal to this value...";
            // 
            // label52
            // 
            this.label52.AutoSize = true;
            this.label52.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point,
            ((byte)(0)));
            this.label52.ForeColor = System.Drawing.SystemColors.ActiveCaption;
            this.label52.Location = new System.Drawing.Point(404, 48);
            this.label52.Name = "label52";
            this.label52.Size = new System.Drawing.Size(100, 13);
            this.label52.TabIndex = 52;
            this.label52.Text = "and C, respectively.";
            // 
            // label44
            // 
            this.label44.AutoSize = true;
            this.label44.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point,
            ((byte)(0)));
            this.label44.ForeColor = System.Drawing.SystemColors.ActiveCaption;
            this.label44.Location = new System.Drawing.Point(414, 129);
            this.label44.Name = "label44";
            this.label44.Size = new System.Drawing.Size(123, 13);
            this.label44.TabIndex = 51;
            this.label44.Text = "Examples: Crop or Score";
            // 
            // attributeComboBox_classify
            // 
            this.attributeComboBox_classify.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.attributeComboBox_classify.FormattingEnabled = true;
            this.attributeComboBox_classify.Location = new System.Drawing.Point(254, 126);
            this.attributeComboBox_classify.Name = "attributeComboBox_classify";
            this.attributeComboBox_classify.Size = new System.Drawing.Size(137, 21);
            this.attributeComboBox_classify.Sorted = true;
            this.attributeComboBox_classify.TabIndex = 50;
            // 
            // label45
            // 
            this.label45.AutoSize = true;
            this.label45.Location = new System.Drawing.Point(36, 129);
            this.label45.Name = "label45";
            this.label45.Size = new System.Drawing.Size(212, 13);
            this.label45.TabIndex = 49;
            this.label45.Text = "Attribute upon which classification is based:";
            // 
            // label46
            // 
            this.label46.AutoSize = true;
            this.label46.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point,
            ((byte)(0)));
            this.label46.ForeColor = System.Drawing.SystemColors.ActiveCaption;
            this.label46.Location = new System.Drawing.Point(414, 67);
            this.label46.Name = "label46";
            this.label46.Size = new System.Drawing.Size(80, 13);
            this.label46.TabIndex = 48;
            this.label46.Text = "Example: Fields";
            // 
            // layerComboBox_classify
            // 
            this.layerComboBox_classify.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.layerComboBox_classify.FormattingEnabled = true;
            this.layerComboBox_classify.Location = new System.Drawing.Point(254, 64);
            this.layerComboBox_classify.Name = "layerComboBox_classify";
            this.layerComboBox_classify.Size = new System.Drawing.Size(137, 21);
            this.layerComboBox_classify.Sorted = true;
            this.layerComboBox_classify.TabIndex = 47;
            this.layerComboBox_classify.SelectedIndexChanged += new System.EventHandler(this.layerComboBox_classify_SelectedIndexChanged);
            // 
            // label47
            // 
            this.label47.AutoSize = true;
            this.label47.Location = new System.Drawing.Point(36, 72);
            this.label47.Name = "label47";
            this.label47.Size = new System.Drawing.Size(147, 13);
            this.label47.TabIndex = 46;
            this.label47.Text = "Layer containing the features:";
            // 
            // linkLabel1
            // 
            this.linkLabel1.AutoSize = true;
            this.linkLabel1.Location = new System.Drawing.Point(543, 48);
            this.linkLabel1.Name = "linkLabel1";
            this.linkLabel1.Size = new System.Drawing.Size(39, 13);
            this.linkLabel1.TabIndex = 45;
            this.linkLabel1.TabStop = true;
            this.linkLabel1.Text = "Details";
            this.linkLabel1.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.linkLabel1_LinkClicked);
            // 
            // label48
            // 
            this.label48.AutoSize = true;
            this.label48.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point,
            ((byte)(0)));
            this.label48.ForeColor = System.Drawing.SystemColors.ActiveCaption;
            this.label48.Location = new System.Drawing.Point(320, 35);
            this.label48.Name = "label48";
            this.label48.Size = new System.Drawing.Size(262, 13);
            this.label48.TabIndex = 44;
            this.label48.Text = "Example: Number of zoning polygons designated A, B,";
            // 
            // label49
            // 
            this.label49.AutoSize = true;
            this.label49.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point,
            ((byte)(0)));
            this.label49.Location = new System.Drawing.Point(6, 35);
            this.label49.Name = "label49";
            this.label49.Size = new System.Drawing.Size(270, 13);
            this.label49.TabIndex = 43;
            this.label49.Text = "Classify and Count Features by Attribute Value";
            // 
            // lblCustomImpactPg5
            // 
            this.lblCustomImpactPg5.AutoSize = true;
            this.lblCustomImpactPg5.Location = new System.Drawing.Point(135, 9);
            this.lblCustomImpactPg5.Name = "lblCustomImpactPg5";
            this.lblCustomImpactPg5.Size = new System.Drawing.Size(75, 13);
            this.lblCustomImpactPg5.TabIndex = 42;
            this.lblCustomImpactPg5.Text = "custom impact";
            this.lblCustomImpactPg5.Visible = false;
            // 
            // label51
            // 
            this.label51.AutoSize = true;
            this.label51.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point,
            ((byte)(0)));
            this.label51.Location = new System.Drawing.Point(6, 9);
            this.label51.Name = "label51";
            this.label51.Size = new System.Drawing.Size(123, 13);
            this.label51.TabIndex = 41;
            this.label51.Text = "Impact Model Name:";
            this.label51.Visible = false;
            // 
            // wzdClassifyAndCountBy
            // 
            this.wzdClassifyAndCountBy.BackButtonEnabled = ActiproSoftware.Wizard.WizardButtonEnabledDefault.True;
            this.wzdClassifyAndCountBy.CancelButtonEnabled = ActiproSoftware.Wizard.WizardButtonEnabledDefault.True;
            this.wzdClassifyAndCountBy.Controls.Add(this.label66);
            this.wzdClassifyAndCountBy.Controls.Add(this.attrComboBox_classify);
            this.wzdClassifyAndCountBy.Controls.Add(this.label67);
            this.wzdClassifyAndCountBy.Controls.Add(this.label57);
            this.wzdClassifyAndCountBy.Controls.Add(this.label58);
            this.wzdClassifyAndCountBy.Controls.Add(this.layerComboBox_classifyNear);
            this.wzdClassifyAndCountBy.Controls.Add(this.label59);
            this.wzdClassifyAndCountBy.Controls.Add(this.label60);
            this.wzdClassifyAndCountBy.Controls.Add(this.layerComboBox_classifyProx);
            this.wzdClassifyAndCountBy.Controls.Add(this.label61);
            this.wzdClassifyAndCountBy.Controls.Add(this.linkLabel2);
            this.wzdClassifyAndCountBy.Controls.Add(this.label62);
            this.wzdClassifyAndCountBy.Controls.Add(this.label63);
            this.wzdClassifyAndCountBy.Controls.Add(this.lblCustomImpactPg6);
            this.wzdClassifyAndCountBy.Controls.Add(this.label65);
            this.wzdClassifyAndCountBy.FinishButtonEnabled = ActiproSoftware.Wizard.WizardButtonEnabledDefault.False;
            this.wzdClassifyAndCountBy.FinishButtonVisible = false;
            this.wzdClassifyAndCountBy.HelpButtonEnabled = ActiproSoftware.Wizard.WizardButtonEnabledDefault.False;
            this.wzdClassifyAndCountBy.HelpButtonVisible = false;
            this.wzdClassifyAndCountBy.Location = new System.Drawing.Point(17, 76);
            this.wzdClassifyAndCountBy.Name = "wzdClassifyAndCountBy";
            this.wzdClassifyAndCountBy.NextButtonEnabled = ActiproSoftware.Wizard.WizardButtonEnabledDefault.True;
            this.wzdClassifyAndCountBy.Size = new System.Drawing.Size(600, 356);
            this.wzdClassifyAndCountBy.TabIndex = 28;
            this.wzdClassifyAndCountBy.NextButtonClick += new ActiproSoftware.Wizard.WizardPageCancelEventHandler(this.wzdClassifyAndCountBy_NextButtonClick);
            this.wzdClassifyAndCountBy.PageCaption = "Settings";
            this.wzdClassifyAndCountBy.PageDescription = "Specify the layers, attributes, and/or assumptions you want to use.";
            this.wzdClassifyAndCountBy.PageTitleBarText = "Settings";
            this.wzdClassifyAndCountBy.BackButtonClick += new ActiproSoftware.Wizard.WizardPageCancelEventHandler(this.wzdClassifyAndCountBy_BackButtonClick);
            // 
            // label66
            // 
            this.label66.AutoSize = true;
            this.label66.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point,
            ((byte)(0)));
            this.label66.ForeColor = System.Drawing.SystemColors.ActiveCaption;
            this.label66.Location = new System.Drawing.Point(450, 152);
            this.label66.Name = "label66";
            this.label66.Size = new System.Drawing.Size(109, 13);
            this.label66.TabIndex = 67;
            this.label66.Text = "Example: Stop_Name";
            // 
            // attrComboBox_classify
            // 
            this.attrComboBox_classify.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.attrComboBox_classify.FormattingEnabled = true;
            this.attrComboBox_classify.Location = new System.Drawing.Point(279, 149);
            this.attrComboBox_classify.Name = "attrComboBox_classify";
            this.attrComboBox_classify.Size = new System.Drawing.Size(151, 21);
            this.attrComboBox_classify.Sorted = true;
            this.attrComboBox_classify.TabIndex = 66;
            // 
            // label67
            // 
            this.label67.AutoSize = true;
            this.label67.Location = new System.Drawing.Point(26, 152);
            this.label67.Name = "label67";
            this.label67.Size = new System.Drawing.Size(245, 13);
            this.label67.TabIndex = 65;
            this.label67.Text = "Attribute in on-or-near layer that names its features:";
            // 
            // label57
            // 
            this.label57.AutoSize = true;
            this.label57.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point,
            ((byte)(0)));
            this.label57.ForeColor = System.Drawing.SystemColors.ActiveCaption;
            this.label57.Location = new System.Drawing.Point(450, 37);
            this.label57.Name = "label57";
            this.label57.Size = new System.Drawing.Size(100, 13);
            this.label57.TabIndex = 64;
            this.label57.Text = "and C, respectively.";
            // 
            // label58
            // 
            this.label58.AutoSize = true;
            this.label58.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point,
            ((byte)(0)));
            this.label58.ForeColor = System.Drawing.SystemColors.ActiveCaption;
            this.label58.Location = new System.Drawing.Point(450, 107);
            this.label58.Name = "label58";
            this.label58.Size = new System.Drawing.Size(101, 13);
            this.label58.TabIndex = 63;
            this.label58.Text = "Example: Bus Stops";
            // 
            // layerComboBox_classifyNear
            // 
            this.layerComboBox_classifyNear.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.layerComboBox_classifyNear.FormattingEnabled = true;
            this.layerComboBox_classifyNear.Location = new System.Drawing.Point(279, 104);
            this.layerComboBox_classifyNear.Name = "layerComboBox_classifyNear";
            this.layerComboBox_classifyNear.Size = new System.Drawing.Size(151, 21);
            this.layerComboBox_classifyNear.Sorted = true;
            this.layerComboBox_classifyNear.TabIndex = 62;
            this.layerComboBox_classifyNear.SelectedIndexChanged += new System.EventHandler(this.layerComboBox_classifyNear_SelectedIndexChanged);
            // 
            // label59
            // 
            this.label59.AutoSize = true;
            this.label59.Location = new System.Drawing.Point(26, 107);
            this.label59.Name = "label59";
            this.label59.Size = new System.Drawing.Size(207, 13);
            this.label59.TabIndex = 61;
            this.label59.Text = "Layer containing features to be on or near:";
            // 
            // label60
            // 
            this.label60.AutoSize = true;
            this.label60.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point,
            ((byte)(0)));
            this.label60.ForeColor = System.Drawing.SystemColors.ActiveCaption;
            this.label60.Location = new System.Drawing.Point(450, 66);
            this.label60.Name = "label60";
            this.label60.Size = new System.Drawing.Size(89, 13);
            this.label60.TabIndex = 60;
            this.label60.Text = "Example: Houses";
            // 
            // layerComboBox_classifyProx
            // 
            this.layerComboBox_classifyProx.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.layerComboBox_classifyProx.FormattingEnabled = true;
            this.layerComboBox_classifyProx.Location = new System.Drawing.Point(279, 63);
            this.layerComboBox_classifyProx.Name = "layerComboBox_classifyProx";
            this.layerComboBox_classifyProx.Size = new System.Drawing.Size(151, 21);
            this.layerComboBox_classifyProx.Sorted = true;
            this.layerComboBox_classifyProx.TabIndex = 59;
            this.layerComboBox_classifyProx.SelectedIndexChanged += new System.EventHandler(this.layerComboBox_classifyProx_SelectedIndexChanged);
            // 
            // label61
            // 
            this.label61.AutoSize = true;
            this.label61.Location = new System.Drawing.Point(26, 66);
            this.label61.Name = "label61";
            this.label61.Size = new System.Drawing.Size(247, 13);
            this.label61.TabIndex = 58;
            this.label61.Text = "Layer containing the features to classify and count:";
            // 
            // linkLabel2
            // 
            this.linkLabel2.AutoSize = true;
            this.linkLabel2.Location = new System.Drawing.Point(556, 37);
            this.linkLabel2.Name = "linkLabel2";
            this.linkLabel2.Size = new System.Drawing.Size(39, 13);
            this.linkLabel2.TabIndex = 57;
            this.linkLabel2.TabStop = true;
            this.linkLabel2.Text = "Details";
            this.linkLabel2.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.linkLabel2_LinkClicked);
            // 
            // label62
            // 
            this.label62.AutoSize = true;
            this.label62.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point,
            ((byte)(0)));
            this.label62.ForeColor = System.Drawing.SystemColors.ActiveCaption;
            this.label62.Location = new System.Drawing.Point(358, 24);
            this.label62.Name = "label62";
            this.label62.Size = new System.Drawing.Size(237, 13);
            this.label62.TabIndex = 56;
            this.label62.Text = "Example: Number of houses near bus stops A, B,";
            // 
            // label63
            // 
            this.label63.AutoSize = true;
            this.label63.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point,
            ((byte)(0)));
            this.label63.Location = new System.Drawing.Point(3, 37);
            this.label63.Name = "label63";
            this.label63.Size = new System.Drawing.Size(236, 13);
            this.label63.TabIndex = 55;
            this.label63.Text = "Classify and Count Features by Proximity";
            // 
            // lblCustomImpactPg6
            // 
            this.lblCustomImpactPg6.AutoSize = true;
            this.lblCustomImpactPg6.Location = new System.Drawing.Point(132, 11);
            this.lblCustomImpactPg6.Name = "lblCustomImpactPg6";
            this.lblCustomImpactPg6.Size = new System.Drawing.Size(75, 13);
            this.lblCustomImpactPg6.TabIndex = 54;
            this.lblCustomImpactPg6.Text = "custom impact";
            this.lblCustomImpactPg6.Visible = false;
            // 
            // label65
            // 
            this.label65.AutoSize = true;
            this.label65.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point,
            ((byte)(0)));
            this.label65.Location = new System.Drawing.Point(3, 11);
            this.label65.Name = "label65";
            this.label65.Size = new System.Drawing.Size(123, 13);
            this.label65.TabIndex = 53;
            this.label65.Text = "Impact Model Name:";
            this.label65.Visible = false;
            // 
            // wzdOutputs
            // 
            this.wzdOutputs.BackButtonEnabled = ActiproSoftware.Wizard.WizardButtonEnabledDefault.True;
            this.wzdOutputs.Controls.Add(this.outputsLbl);
            this.wzdOutputs.Controls.Add(this.lblCustomImpactOutputPg);
            this.wzdOutputs.Controls.Add(this.label17);
            this.wzdOutputs.Controls.Add(this.grpbxOutput);
            this.wzdOutputs.FinishButtonEnabled = ActiproSoftware.Wizard.WizardButtonEnabledDefault.True;
            this.wzdOutputs.HelpButtonVisible = false;
            this.wzdOutputs.Location = new System.Drawing.Point(17, 76);
            this.wzdOutputs.Name = "wzdOutputs";
            this.wzdOutputs.NextButtonEnabled = ActiproSoftware.Wizard.WizardButtonEnabledDefault.False;
            this.wzdOutputs.NextButtonVisible = false;
            this.wzdOutputs.Size = new System.Drawing.Size(600, 356);
            this.wzdOutputs.TabIndex = 13;
            this.wzdOutputs.PageCaption = "Finish";
            this.wzdOutputs.PageDescription = "Preview the names of the components used by the model and finish.";
            this.wzdOutputs.PageTitleBarText = "Outputs";
            this.wzdOutputs.BackButtonClick += new ActiproSoftware.Wizard.WizardPageCancelEventHandler(this.wzdOutputs_BackButtonClick);
            // 
            // outputsLbl
            // 
            this.outputsLbl.AutoSize = true;
            this.outputsLbl.Location = new System.Drawing.Point(9, 37);
            this.outputsLbl.Name = "outputsLbl";
            this.outputsLbl.Size = new System.Drawing.Size(587, 13);
            this.outputsLbl.TabIndex = 5;
            this.outputsLbl.Text = "Counts features in the layer [layer] that [are near] features in the layer [layer2], where [near] means closer than [Assumption].";
            this.outputsLbl.Visible = false;
            // 
            // lblCustomImpactOutputPg
            // 
            this.lblCustomImpactOutputPg.AutoSize = true;
            this.lblCustomImpactOutputPg.Location = new System.Drawing.Point(138, 9);
            this.lblCustomImpactOutputPg.Name = "lblCustomImpactOutputPg";
            this.lblCustomImpactOutputPg.Size = new System.Drawing.Size(75, 13);
            this.lblCustomImpactOutputPg.TabIndex = 4;
            this.lblCustomImpactOutputPg.Text = "custom impact";
            this.lblCustomImpactOutputPg.Visible = false;
            // 
            // label17
            // 
            this.label17.AutoSize = true;
            this.label17.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point,
            ((byte)(0)));
            this.label17.Location = new System.Drawing.Point(8, 9);
            this.label17.Name = "label17";
            this.label17.Size = new System.Drawing.Size(123, 13);
            this.label17.TabIndex = 3;
            this.label17.Text = "Impact Model Name:";
            this.label17.Visible = false;
            // 
            // grpbxOutput
            // 
            this.grpbxOutput.Controls.Add(this.lstvwIndicators);
            this.grpbxOutput.Controls.Add(this.lstvwAttributesOut);
            this.grpbxOutput.Controls.Add(this.lstvwAssumptionsOut);
            this.grpbxOutput.Controls.Add(this.lstvwChartsOut);
            this.grpbxOutput.Location = new System.Drawing.Point(11, 53);
            this.grpbxOutput.Name = "grpbxOutput";
            this.grpbxOutput.Size = new System.Drawing.Size(585, 288);
            this.grpbxOutput.TabIndex = 1;
            this.grpbxOutput.TabStop = false;
            this.grpbxOutput.Text = "The following components are used by this model:";
            // 
            // lstvwIndicators
            // 
            this.lstvwIndicators.BackColor = System.Drawing.Color.WhiteSmoke;
            this.lstvwIndicators.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.lstvwIndicators.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.chIndicators});
            this.lstvwIndicators.ForeColor = System.Drawing.SystemColors.WindowText;
            this.lstvwIndicators.FullRowSelect = true;
            this.lstvwIndicators.GridLines = true;
            this.lstvwIndicators.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable;
            this.lstvwIndicators.Location = new System.Drawing.Point(302, 30);
            this.lstvwIndicators.MultiSelect = false;
            this.lstvwIndicators.Name = "lstvwIndicators";
            this.lstvwIndicators.Size = new System.Drawing.Size(269, 112);
            this.lstvwIndicators.TabIndex = 9;
            this.lstvwIndicators.TabStop = false;
            this.lstvwIndicators.UseCompatibleStateImageBehavior = false;
            this.lstvwIndicators.View = System.Windows.Forms.View.Details;
            // 
            // chIndicators
            // 
            this.chIndicators.Text = "Indicators";
            this.chIndicators.Width = 251;
            // 
            // lstvwAttributesOut
            // 
            this.lstvwAttributesOut.BackColor = System.Drawing.Color.WhiteSmoke;
            this.lstvwAttributesOut.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.lstvwAttributesOut.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.chAttributes});
            this.lstvwAttributesOut.ForeColor = System.Drawing.SystemColors.WindowText;
            this.lstvwAttributesOut.FullRowSelect = true;
            this.lstvwAttributesOut.GridLines = true;
            this.lstvwAttributesOut.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable;
            this.lstvwAttributesOut.Location = new System.Drawing.Point(15, 30);
            this.lstvwAttributesOut.MultiSelect = false;
            this.lstvwAttributesOut.Name = "lstvwAttributesOut";
            this.lstvwAttributesOut.Size = new System.Drawing.Size(269, 112);
            this.lstvwAttributesOut.Sorting = System.Windows.Forms.SortOrder.Ascending;
            this.lstvwAttributesOut.TabIndex = 8;
            this.lstvwAttributesOut.TabStop = false;
            this.lstvwAttributesOut.UseCompatibleStateImageBehavior = false;
            this.lstvwAttributesOut.View = System.Windows.Forms.View.Details;
            // 
            // chAttributes
            // 
            this.chAttributes.Text = "Attributes (LayerName:AttributeName)";
            this.chAttributes.Width = 254;
            // 
            // lstvwAssumptionsOut
            // 
            this.lstvwAssumptionsOut.BackColor = System.Drawing.Color.WhiteSmoke;
            this.lstvwAssumptionsOut.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.lstvwAssumptionsOut.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.chAssumptions});
            this.lstvwAssumptionsOut.ForeColor = System.Drawing.SystemColors.WindowText;
            this.lstvwAssumptionsOut.FullRowSelect = true;
            this.lstvwAssumptionsOut.GridLines = true;
            this.lstvwAssumptionsOut.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable;
            this.lstvwAssumptionsOut.Location = new System.Drawing.Point(15, 157);
            this.lstvwAssumptionsOut.MultiSelect = false;
            this.lstvwAssumptionsOut.Name = "lstvwAssumptionsOut";
            this.lstvwAssumptionsOut.Size = new System.Drawing.Size(269, 114);
            this.lstvwAssumptionsOut.Sorting = System.Windows.Forms.SortOrder.Ascending;
            this.lstvwAssumptionsOut.TabIndex = 7;
            this.lstvwAssumptionsOut.TabStop = false;
            this.lstvwAssumptionsOut.UseCompatibleStateImageBehavior = false;
            this.lstvwAssumptionsOut.View = System.Windows.Forms.View.Details;
            // 
            // chAssumptions
            // 
            this.chAssumptions.Text = "Assumptions";
            this.chAssumptions.Width = 254;
            // 
            // lstvwChartsOut
            // 
            this.lstvwChartsOut.BackColor = System.Drawing.Color.WhiteSmoke;
            this.lstvwChartsOut.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.lstvwChartsOut.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.chCharts});
            this.lstvwChartsOut.ForeColor = System.Drawing.SystemColors.WindowText;
            this.lstvwChartsOut.FullRowSelect = true;
            this.lstvwChartsOut.GridLines = true;
            this.lstvwChartsOut.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable;
            this.lstvwChartsOut.Location = new System.Drawing.Point(302, 157);
            this.lstvwChartsOut.MultiSelect = false;
            this.lstvwChartsOut.Name = "lstvwChartsOut";
            this.lstvwChartsOut.Size = new System.Drawing.Size(269, 114);
            this.lstvwChartsOut.Sorting = System.Windows.Forms.SortOrder.Ascending;
            this.lstvwChartsOut.TabIndex = 6;
            this.lstvwChartsOut.TabStop = false;
            this.lstvwChartsOut.UseCompatibleStateImageBehavior = false;
            this.lstvwChartsOut.View = System.Windows.Forms.View.Details;
            // 
            // chCharts
            // 
            this.chCharts.Text = "Charts";
            this.chCharts.Width = 252;
            // 
            // wzdIndexPage
            // 
            this.wzdIndexPage.BackButtonEnabled = ActiproSoftware.Wizard.WizardButtonEnabledDefault.False;
            this.wzdIndexPage.BackButtonVisible = false;
            this.wzdIndexPage.Controls.Add(this.pnlGrid);
            this.wzdIndexPage.Controls.Add(this.btnDuplicate);
            this.wzdIndexPage.Controls.Add(this.btnProperties);
            this.wzdIndexPage.Controls.Add(this.btnDelete);
            this.wzdIndexPage.Controls.Add(this.btnHelp1);
            this.wzdIndexPage.Controls.Add(this.btnNew);
            this.wzdIndexPage.Controls.Add(this.lblScreenTitle);
            this.wzdIndexPage.Enabled = false;
            this.wzdIndexPage.HelpButtonEnabled = ActiproSoftware.Wizard.WizardButtonEnabledDefault.False;
            this.wzdIndexPage.HelpButtonVisible = false;
            this.wzdIndexPage.Location = new System.Drawing.Point(17, 76);
            this.wzdIndexPage.Name = "wzdIndexPage";
            this.wzdIndexPage.Size = new System.Drawing.Size(600, 356);
            this.wzdIndexPage.TabIndex = 16;
            this.wzdIndexPage.Visible = false;
            this.wzdIndexPage.NextButtonClick += new ActiproSoftware.Wizard.WizardPageCancelEventHandler(this.wzdIndexPage_NextButtonClick);
            this.wzdIndexPage.PageCaption = "Welcome to the Custom Impacts Wizard";
            this.wzdIndexPage.PageDescription = "This wizard creates indicators that measure impacts of new development.  Use after running Build-Out or with your own buildings data.";
            this.wzdIndexPage.PageTitleBarText = "Welcome to the Custom Impacts Wizard";
            // 
            // pnlGrid
            // 
            this.pnlGrid.Anchor = (System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right);
            this.pnlGrid.Location = new System.Drawing.Point(3, 57);
            this.pnlGrid.Name = "pnlGrid";
            this.pnlGrid.Size = new System.Drawing.Size(2994, 296);
            this.pnlGrid.TabIndex = 112;
            // 
            // btnDuplicate
            // 
            this.btnDuplicate.BackColor = System.Drawing.SystemColors.Control;
            this.btnDuplicate.Enabled = false;
            this.btnDuplicate.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point,
            ((byte)(0)));
            this.btnDuplicate.Image = ((System.Drawing.Image)(resources.GetObject("btnDuplicate.Image")));
            this.btnDuplicate.Location = new System.Drawing.Point(38, 23);
            this.btnDuplicate.Name = "btnDuplicate";
            this.btnDuplicate.Size = new System.Drawing.Size(28, 28);
            this.btnDuplicate.TabIndex = 111;
            this.btnDuplicate.UseVisualStyleBackColor = false;
            // 
            // btnProperties
            // 
            this.btnProperties.BackColor = System.Drawing.SystemColors.Control;
            this.btnProperties.Enabled = false;
            this.btnProperties.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point,
            ((byte)(0)));
            this.btnProperties.Image = ((System.Drawing.Image)(resources.GetObject("btnProperties.Image")));
            this.btnProperties.Location = new System.Drawing.Point(72, 23);
            this.btnProperties.Name = "btnProperties";
            this.btnProperties.Size = new System.Drawing.Size(28, 28);
            this.btnProperties.TabIndex = 109;
            this.btnProperties.UseVisualStyleBackColor = false;
            // 
            // btnDelete
            // 
            this.btnDelete.BackColor = System.Drawing.SystemColors.Control;
            this.btnDelete.Enabled = false;
            this.btnDelete.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point,
            ((byte)(0)));
            this.btnDelete.Image = ((System.Drawing.Image)(resources.GetObject("btnDelete.Image")));
            this.btnDelete.Location = new System.Drawing.Point(106, 23);
            this.btnDelete.Name = "btnDelete";
            this.btnDelete.Size = new System.Drawing.Size(28, 28);
            this.btnDelete.TabIndex = 110;
            this.btnDelete.UseVisualStyleBackColor = false;
            // 
            // btnHelp1
            // 
            this.btnHelp1.BackColor = System.Drawing.SystemColors.Control;
            this.btnHelp1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point,
            ((byte)(0)));
            this.btnHelp1.Image = ((System.Drawing.Image)(resources.GetObject("btnHelp1.Image")));
            this.btnHelp1.Location = new System.Drawing.Point(140, 23);
            this.btnHelp1.Name = "btnHelp1";
            this.btnHelp1.Size = new System.Drawing.Size(26, 28);
            this.btnHelp1.TabIndex = 108;
            this.btnHelp1.UseVisualStyleBackColor = false;
            // 
            // btnNew
            // 
            this.btnNew.BackColor = System.Drawing.SystemColors.Control;
            this.btnNew.Image = ((System.Drawing.Image)(resources.GetObject("btnNew.Image")));
            this.btnNew.Location = new System.Drawing.Point(6, 23);
            this.btnNew.Name = "btnNew";
            this.btnNew.Size = new System.Drawing.Size(26, 28);
            this.btnNew.TabIndex = 18;
            this.btnNew.UseVisualStyleBackColor = false;
            // 
            // lblScreenTitle
            // 
            this.lblScreenTitle.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point,
            ((byte)(0)));
            this.lblScreenTitle.Location = new System.Drawing.Point(3, 0);
            this.lblScreenTitle.Name = "lblScreenTitle";
            this.lblScreenTitle.Size = new System.Drawing.Size(456, 32);
            this.lblScreenTitle.TabIndex = 6;
            this.lblScreenTitle.Text = "Custom Impacts in [Analysis Name]";
            // 
            // CustomImpactsWizard
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.AutoSize = true;
            this.ClientSize = new System.Drawing.Size(634, 487);
            this.Controls.Add(this.wzdCImpacts);
            this.Icon = (System.Drawing.Icon)(resources.GetObject("$this.Icon"));
            this.MaximumSize = new System.Drawing.Size(650, 525);
            this.MinimumSize = new System.Drawing.Size(650, 525);
            this.Name = "CustomImpactsWizard";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Custom Impacts Wizard";
            this.wzdCImpacts.ResumeLayout(false);
            this.wzdCImpacts.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pctReport)).EndInit();
            this.wzdModelType.ResumeLayout(false);
            this.wzdModelType.PerformLayout();
            this.tableLayoutPanel1.ResumeLayout(false);
            this.tableLayoutPanel1.PerformLayout();
            this.wzdCountFeaturesLoc.ResumeLayout(false);
            this.wzdCountFeaturesLoc.PerformLayout();
            this.grpbxCountFeatures.ResumeLayout(false);
            this.grpbxCountFeatures.PerformLayout();
            this.groupBoxNearFeature.ResumeLayout(false);
            this.groupBoxNearFeature.PerformLayout();
            this.wzdCountItems.ResumeLayout(false);
            this.wzdCountItems.PerformLayout();
            this.grpbxNumofItems.ResumeLayout(false);
            this.grpbxNumofItems.PerformLayout();
            this.wzdAddAmtsPerFeature.ResumeLayout(false);
            this.wzdAddAmtsPerFeature.PerformLayout();
            this.groupBox1.ResumeLayout(false);
            this.groupBox1.PerformLayout();
            this.wzdAddAmts2.ResumeLayout(false);
            this.wzdAddAmts2.PerformLayout();
            this.groupBox2.ResumeLayout(false);
            this.groupBox2.PerformLayout();
            this.wzdClassifyAndCount.ResumeLayout(false);
            this.wzdClassifyAndCount.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgClassify)).EndInit();
            this.wzdClassifyAndCountBy.ResumeLayout(false);
            this.wzdClassifyAndCountBy.PerformLayout();
            this.wzdOutputs.ResumeLayout(false);
            this.wzdOutputs.PerformLayout();
            this.grpbxOutput.ResumeLayout(false);
            this.wzdIndexPage.ResumeLayout(false);
            this.ResumeLayout(false);

        }
    }
}
