using System;
using ActiproSoftware.Wizard;
using System.Windows.Forms;

namespace RenmeLix.WebShots
{
    public partial class WebShotsWizard : System.Windows.Forms.Form
    {
        [System.Diagnostics.DebuggerStepThrough()]
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(WebShotsWizard));
            this.wzdWebShots = new ActiproSoftware.Wizard.Wizard();
            this.btnHelp = new System.Windows.Forms.Button();
            this.btnSaveExit = new System.Windows.Forms.Button();
            this.pctIcon = new System.Windows.Forms.PictureBox();
            this.btnRunNow = new System.Windows.Forms.Button();
            this.wzdWelcomePage = new ActiproSoftware.Wizard.WizardPage();
            this.grpbxWelcome = new System.Windows.Forms.GroupBox();
            this.lblWelcomeImage = new System.Windows.Forms.Label();
            this.lblWelcomeDescription = new System.Windows.Forms.Label();
            this.grpbxWelcomeWarning = new System.Windows.Forms.GroupBox();
            this.lblWelcomeWarning = new System.Windows.Forms.Label();
            this.lblWelcomeWarningImage = new System.Windows.Forms.Label();
            this.wzdChooseScenarios = new ActiproSoftware.Wizard.WizardPage();
            this.lstvwChooseScenarios = new System.Windows.Forms.ListView();
            this.chSelectScenario = new System.Windows.Forms.ColumnHeader();
            this.lblChooseScenarios = new System.Windows.Forms.Label();
            this.wzdChooseAssumptions = new ActiproSoftware.Wizard.WizardPage();
            this.lstvwChooseAssumptions = new System.Windows.Forms.ListView();
            this.chSelectAssumption = new System.Windows.Forms.ColumnHeader();
            this.lblChooseAssumptions2 = new System.Windows.Forms.Label();
            this.lblChooseAssumptions1 = new System.Windows.Forms.Label();
            this.wzdAffectedComponents = new ActiproSoftware.Wizard.WizardPage();
            this.grpbxAffectedComp = new System.Windows.Forms.GroupBox();
            this.lblReturnToPreviousPage = new System.Windows.Forms.Label();
            this.lblAffectedComponents = new System.Windows.Forms.Label();
            this.lblAffectedWarning = new System.Windows.Forms.Label();
            this.chkbxIncludeAffected = new System.Windows.Forms.CheckBox();
            this.lstvwAffectedComponents = new System.Windows.Forms.ListView();
            this.chElementName = new System.Windows.Forms.ColumnHeader();
            this.chElementType = new System.Windows.Forms.ColumnHeader();
            this.chElementCategory = new System.Windows.Forms.ColumnHeader();
            this.wzdSetValues = new ActiproSoftware.Wizard.WizardPage();
            this.grpbxScenarioValues = new System.Windows.Forms.GroupBox();
            this.dgScenarioValues = new System.Windows.Forms.DataGrid();
            this.lblAssumptionName = new System.Windows.Forms.Label();
            this.lblAssumption = new System.Windows.Forms.Label();
            this.grpbxAssumptionProps = new System.Windows.Forms.GroupBox();
            this.lblDefaultVal = new System.Windows.Forms.Label();
            this.lblUnitsVal = new System.Windows.Forms.Label();
            this.lblDecimalsVal = new System.Windows.Forms.Label();
            this.lblMaxVal = new System.Windows.Forms.Label();
            this.lblMinVal = new System.Windows.Forms.Label();
            this.lblFormatVal = new System.Windows.Forms.Label();
            this.lblDefault = new System.Windows.Forms.Label();
            this.lblUnits = new System.Windows.Forms.Label();
            this.lblDecimals = new System.Windows.Forms.Label();
            this.lblMax = new System.Windows.Forms.Label();
            this.lblMin = new System.Windows.Forms.Label();
            this.lblFormat = new System.Windows.Forms.Label();
            this.grpbxDiscreteValues = new System.Windows.Forms.GroupBox();
            this.lstvwUseValues = new System.Windows.Forms.ListView();
            this.chUseValue = new System.Windows.Forms.ColumnHeader();
            this.lblWebShotValues = new System.Windows.Forms.Label();
            this.lblAvailableValues = new System.Windows.Forms.Label();
            this.lblDiscreteValues = new System.Windows.Forms.Label();
            this.btnShiftLeft = new System.Windows.Forms.Button();
            this.btnShiftUp = new System.Windows.Forms.Button();
            this.btnShiftDown = new System.Windows.Forms.Button();
            this.btnShiftRight = new System.Windows.Forms.Button();
            this.lstvwNewValues = new System.Windows.Forms.ListView();
            this.chNewValue = new System.Windows.Forms.ColumnHeader();
            this.txtbxNewValues = new System.Windows.Forms.TextBox();
            this.wzdChooseWebShots = new ActiproSoftware.Wizard.WizardPage();
            this.lblChooseWebShotsTip = new System.Windows.Forms.Label();
            this.dgChooseWebShots = new System.Windows.Forms.DataGrid();
            this.lblExplore = new System.Windows.Forms.Label();
            this.lblSlideShow = new System.Windows.Forms.Label();
            this.lblExploreDesc = new System.Windows.Forms.Label();
            this.lblSlideShowDesc = new System.Windows.Forms.Label();
            this.wzdSlideShowOrder = new ActiproSoftware.Wizard.WizardPage();
            this.lblArrowInstructions = new System.Windows.Forms.Label();
            this.btnShowOrderUp = new System.Windows.Forms.Button();
            this.btnShowOrderDown = new System.Windows.Forms.Button();
            this.lblSlideShowTitle = new System.Windows.Forms.Label();
            this.lstvwSlideShow = new System.Windows.Forms.ListView();
            this.chScenario = new System.Windows.Forms.ColumnHeader();
            this.chAssumption = new System.Windows.Forms.ColumnHeader();
            this.chSetting = new System.Windows.Forms.ColumnHeader();
            this.wzdReportAssumptions = new ActiproSoftware.Wizard.WizardPage();
            this.btnAssumptionPromote = new System.Windows.Forms.Button();
            this.rtbAssumptionsOut = new System.Windows.Forms.RichTextBox();
            this.btnAssumptionUp = new System.Windows.Forms.Button();
            this.btnAssumptionDown = new System.Windows.Forms.Button();
            this.lstvwAssumptionsOut = new System.Windows.Forms.ListView();
            this.chAssumptionName = new System.Windows.Forms.ColumnHeader();
            this.chAssumptionCategory = new System.Windows.Forms.ColumnHeader();
            this.wzdReportIndicators = new ActiproSoftware.Wizard.WizardPage();
            this.btnIndicatorPromote = new System.Windows.Forms.Button();
            this.lblIndicatorsOut = new System.Windows.Forms.Label();
            this.btnIndicatorUp = new System.Windows.Forms.Button();
            this.btnIndicatorDown = new System.Windows.Forms.Button();
            this.lstvwIndicatorsOut = new System.Windows.Forms.ListView();
            this.chIndicatorName = new System.Windows.Forms.ColumnHeader();
            this.chIndicatorCategory = new System.Windows.Forms.ColumnHeader();
            this.wzdReportCharts = new ActiproSoftware.Wizard.WizardPage();
            this.btnChartPromote = new System.Windows.Forms.Button();
            this.btnChartUp = new System.Windows.Forms.Button();
            this.btnChartDown = new System.Windows.Forms.Button();
            this.lblChartsOut = new System.Windows.Forms.Label();
            this.lstvwChartsOut = new System.Windows.Forms.ListView();
            this.chChartName = new System.Windows.Forms.ColumnHeader();
            this.wzdDescriptions = new ActiproSoftware.Wizard.WizardPage();
            this.tabDescriptions = new RenmeLix.BasicUI.BackColorTabControl();
            this.tpgAnalysis = new System.Windows.Forms.TabPage();
            this.webShots_ElementDescription1 = new RenmeLix.WebShots.WebShots_ElementDescription();
            this.tpgScenarios = new System.Windows.Forms.TabPage();
            this.tpgAssumptions = new System.Windows.Forms.TabPage();
            this.tpgIndicators = new System.Windows.Forms.TabPage();
            this.tpgCharts = new System.Windows.Forms.TabPage();
            this.wzdLink2Reports = new ActiproSoftware.Wizard.WizardPage();
            this.pnlLinkToReports = new System.Windows.Forms.Panel();
            this.lblBrowseReportsFolder = new System.Windows.Forms.Label();
            this.lblLinkToReports = new System.Windows.Forms.Label();
            this.lstvwReports = new System.Windows.Forms.ListView();
            this.chReport = new System.Windows.Forms.ColumnHeader();
            this.chDirectory = new System.Windows.Forms.ColumnHeader();
            this.btnBrowseReportsFolder = new System.Windows.Forms.Button();
            this.rdoNoReportsLink = new System.Windows.Forms.RadioButton();
            this.rdoReportsLink = new System.Windows.Forms.RadioButton();
            this.wzdFinishPage = new ActiproSoftware.Wizard.WizardPage();
            this.cmbMapQuality = new System.Windows.Forms.ComboBox();
            this.lblMapQuality = new System.Windows.Forms.Label();
            this.chkbxOpenWebShots = new System.Windows.Forms.CheckBox();
            this.grpbxLogo = new System.Windows.Forms.GroupBox();
            this.chkAddGraphic = new System.Windows.Forms.CheckBox();
            this.txtbxLogoURL = new System.Windows.Forms.TextBox();
            this.lblLogoURL = new System.Windows.Forms.Label();
            this.txtbxLogoTitle = new System.Windows.Forms.TextBox();
            this.lblLogoTitle = new System.Windows.Forms.Label();
            this.picLogo = new System.Windows.Forms.PictureBox();
            this.btnSelectLogo = new System.Windows.Forms.Button();
            this.lblWebShotsAuthor = new System.Windows.Forms.Label();
            this.lblWebShotsTitle = new System.Windows.Forms.Label();
            this.txtbxWebShotsAuthor = new System.Windows.Forms.TextBox();
            this.txtbxWebShotsTitle = new System.Windows.Forms.TextBox();
            this.chkbxIncludeDateTime = new System.Windows.Forms.CheckBox();
            this.tooltipWebShots = new System.Windows.Forms.ToolTip(this.components);
            this.wzdWebShots.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pctIcon)).BeginInit();
            this.wzdWelcomePage.SuspendLayout();
            this.grpbxWelcome.SuspendLayout();
            this.grpbxWelcomeWarning.SuspendLayout();
            this.wzdChooseScenarios.SuspendLayout();
            this.wzdChooseAssumptions.SuspendLayout();
            this.wzdAffectedComponents.SuspendLayout();
            this.grpbxAffectedComp.SuspendLayout();
            this.wzdSetValues.SuspendLayout();
            this.grpbxScenarioValues.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgScenarioValues)).BeginInit();
            this.grpbxAssumptionProps.SuspendLayout();
            this.grpbxDiscreteValues.SuspendLayout();
            this.wzdChooseWebShots.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgChooseWebShots)).BeginInit();
            this.wzdSlideShowOrder.SuspendLayout();
            this.wzdReportAssumptions.SuspendLayout();
            this.wzdReportIndicators.SuspendLayout();
            this.wzdReportCharts.SuspendLayout();
            this.wzdDescriptions.SuspendLayout();
            this.tabDescriptions.SuspendLayout();
            this.tpgAnalysis.SuspendLayout();
            this.wzdLink2Reports.SuspendLayout();
            this.pnlLinkToReports.SuspendLayout();
            this.wzdFinishPage.SuspendLayout();
            this.grpbxLogo.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.picLogo)).BeginInit();
            this.SuspendLayout();
            // 
            // wzdWebShots
            // 
            this.wzdWebShots.BackButtonTabIndex = 5;
            this.wzdWebShots.BackColor = System.Drawing.Color.WhiteSmoke;
            this.wzdWebShots.ButtonFlatStyle = System.Windows.Forms.FlatStyle.System;
            this.wzdWebShots.CancelButtonBackColor = System.Drawing.SystemColors.Control;
            this.wzdWebShots.CancelButtonTabIndex = 1;
            this.wzdWebShots.CausesValidation = false;
            this.wzdWebShots.Controls.Add(this.btnHelp);
            this.wzdWebShots.Controls.Add(this.btnSaveExit);
            this.wzdWebShots.Controls.Add(this.pctIcon);
            this.wzdWebShots.Controls.Add(this.btnRunNow);
            this.wzdWebShots.Controls.Add(this.wzdWelcomePage);
            this.wzdWebShots.Controls.Add(this.wzdChooseScenarios);
            this.wzdWebShots.Controls.Add(this.wzdChooseAssumptions);
            this.wzdWebShots.Controls.Add(this.wzdAffectedComponents);
            this.wzdWebShots.Controls.Add(this.wzdSetValues);
            this.wzdWebShots.Controls.Add(this.wzdChooseWebShots);
            this.wzdWebShots.Controls.Add(this.wzdSlideShowOrder);
            this.wzdWebShots.Controls.Add(this.wzdReportAssumptions);
            this.wzdWebShots.Controls.Add(this.wzdReportIndicators);
            this.wzdWebShots.Controls.Add(this.wzdReportCharts);
            this.wzdWebShots.Controls.Add(this.wzdDescriptions);
            this.wzdWebShots.Controls.Add(this.wzdLink2Reports);
            this.wzdWebShots.Controls.Add(this.wzdFinishPage);
            this.wzdWebShots.DisableButtonsDuringPageChange = false;
            this.wzdWebShots.Dock = System.Windows.Forms.DockStyle.Fill;
            this.wzdWebShots.FinishButtonBackColor = System.Drawing.SystemColors.Control;
            this.wzdWebShots.FinishButtonTabIndex = 0;
            this.wzdWebShots.FormCancelButton = ActiproSoftware.Wizard.WizardCancelButtonDefault.Cancel;
            this.wzdWebShots.HeaderImage = ((System.Drawing.Image)(resources.GetObject("wzdWebShots.HeaderImage")));
            this.wzdWebShots.HelpButtonBackColor = System.Drawing.SystemColors.Control;
            this.wzdWebShots.HelpButtonTabIndex = 100;
            this.wzdWebShots.Location = new System.Drawing.Point(0, 0);
            this.wzdWebShots.Name = "wzdWebShots";
            this.wzdWebShots.NextButtonBackColor = System.Drawing.SystemColors.Control;
            this.wzdWebShots.NextButtonTabIndex = 0;
            this.wzdWebShots.PageCaptionFont = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.wzdWebShots.PageCaptionOffset = 45;
            this.wzdWebShots.PageDescriptionOffset = 55;
            this.wzdWebShots.Pages.AddRange(new ActiproSoftware.Wizard.WizardPage[] {
            this.wzdWelcomePage,
            this.wzdChooseScenarios,
            this.wzdChooseAssumptions,
            this.wzdAffectedComponents,
            this.wzdSetValues,
            this.wzdChooseWebShots,
            this.wzdSlideShowOrder,
            this.wzdReportAssumptions,
            this.wzdReportIndicators,
            this.wzdReportCharts,
            this.wzdDescriptions,
            this.wzdLink2Reports,
            this.wzdFinishPage});
            this.wzdWebShots.Size = new System.Drawing.Size(560, 482);
            this.wzdWebShots.TabIndex = 1;
            this.wzdWebShots.AfterPageSelect += new System.EventHandler(this.wzdWebShots_AfterPageSelect);
            this.wzdWebShots.BackButtonClick += new ActiproSoftware.Wizard.WizardPageCancelEventHandler(this.wzdWebShots_BackButtonClick);
            this.wzdWebShots.NextButtonClick += new ActiproSoftware.Wizard.WizardPageCancelEventHandler(this.wzdWebShots_NextButtonClick);
            this.wzdWebShots.BeforePageSelect += new ActiproSoftware.Wizard.WizardPageCancelEventHandler(this.wzdWebShots_BeforePageSelect);
            this.wzdWebShots.FinishButtonClick += new System.EventHandler(this.wzdWebShots_FinishButtonClick);
            // 
            // btnHelp
            // 
            this.btnHelp.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnHelp.BackColor = System.Drawing.SystemColors.Control;
            this.btnHelp.Image = ((System.Drawing.Image)(resources.GetObject("btnHelp.Image")));
            this.btnHelp.Location = new System.Drawing.Point(10, 454);
            this.btnHelp.Name = "btnHelp";
            this.btnHelp.Size = new System.Drawing.Size(28, 28);
            this.btnHelp.TabIndex = 3;
            this.btnHelp.UseVisualStyleBackColor = false;
            this.btnHelp.Click += new System.EventHandler(this.btnHelp_Click);
            // 
            // btnSaveExit
            // 
            this.btnSaveExit.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnSaveExit.BackColor = System.Drawing.SystemColors.Control;
            this.btnSaveExit.Location = new System.Drawing.Point(48, 456);
            this.btnSaveExit.Name = "btnSaveExit";
            this.btnSaveExit.Size = new System.Drawing.Size(94, 23);
            this.btnSaveExit.TabIndex = 4;
            this.btnSaveExit.Text = "Save and Exit";
            this.btnSaveExit.UseVisualStyleBackColor = false;
            this.btnSaveExit.Click += new System.EventHandler(this.btnSaveExit_Click);
            // 
            // pctIcon
            // 
            this.pctIcon.Image = ((System.Drawing.Image)(resources.GetObject("pctIcon.Image")));
            this.pctIcon.Location = new System.Drawing.Point(7, 8);
            this.pctIcon.Name = "pctIcon";
            this.pctIcon.Size = new System.Drawing.Size(32, 32);
            this.pctIcon.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pctIcon.TabIndex = 29;
            this.pctIcon.TabStop = false;
            // 
            // btnRunNow
            // 
            this.btnRunNow.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnRunNow.BackColor = System.Drawing.SystemColors.Control;
            this.btnRunNow.Location = new System.Drawing.Point(148, 456);
            this.btnRunNow.Name = "btnRunNow";
            this.btnRunNow.Size = new System.Drawing.Size(94, 23);
            this.btnRunNow.TabIndex = 101;
            this.btnRunNow.Text = "Run Now";
            this.btnRunNow.UseVisualStyleBackColor = false;
            this.btnRunNow.Click += new System.EventHandler(this.btnRunNow_Click);
            // 
            // wzdWelcomePage
            // 
            this.wzdWelcomePage.BackButtonEnabled = ActiproSoftware.Wizard.WizardButtonEnabledDefault.False;
            this.wzdWelcomePage.BackButtonVisible = false;
            this.wzdWelcomePage.CancelButtonEnabled = ActiproSoftware.Wizard.WizardButtonEnabledDefault.True;
            this.wzdWelcomePage.Controls.Add(this.grpbxWelcome);
            this.wzdWelcomePage.Controls.Add(this.grpbxWelcomeWarning);
            this.wzdWelcomePage.FinishButtonVisible = false;
            this.wzdWelcomePage.HelpButtonVisible = false;
            this.wzdWelcomePage.Location = new System.Drawing.Point(17, 76);
            this.wzdWelcomePage.Name = "wzdWelcomePage";
            this.wzdWelcomePage.PageCaption = "Welcome to the WebShots Wizard";
            this.wzdWelcomePage.PageDescription = "The WebShots Wizard creates partly interactive snapshots of your analysis that you" +
                " can post to the web.";
            this.wzdWelcomePage.PageTitleBarText = "Welcome to the WebShots Wizard";
            this.wzdWelcomePage.Size = new System.Drawing.Size(526, 351);
            this.wzdWelcomePage.TabIndex = 2;
            // 
            // grpbxWelcome
            // 
            this.grpbxWelcome.Controls.Add(this.lblWelcomeImage);
            this.grpbxWelcome.Controls.Add(this.lblWelcomeDescription);
            this.grpbxWelcome.Location = new System.Drawing.Point(43, 40);
            this.grpbxWelcome.Name = "grpbxWelcome";
            this.grpbxWelcome.Size = new System.Drawing.Size(448, 92);
            this.grpbxWelcome.TabIndex = 5;
            this.grpbxWelcome.TabStop = false;
            // 
            // lblWelcomeImage
            // 
            this.lblWelcomeImage.Image = ((System.Drawing.Image)(resources.GetObject("lblWelcomeImage.Image")));
            this.lblWelcomeImage.ImageAlign = System.Drawing.ContentAlignment.TopLeft;
            this.lblWelcomeImage.Location = new System.Drawing.Point(12, 16);
            this.lblWelcomeImage.Name = "lblWelcomeImage";
            this.lblWelcomeImage.Size = new System.Drawing.Size(24, 20);
            this.lblWelcomeImage.TabIndex = 5;
            // 
            // lblWelcomeDescription
            // 
            this.lblWelcomeDescription.Location = new System.Drawing.Point(36, 16);
            this.lblWelcomeDescription.Name = "lblWelcomeDescription";
            this.lblWelcomeDescription.Size = new System.Drawing.Size(380, 72);
            this.lblWelcomeDescription.TabIndex = 2;
            this.lblWelcomeDescription.Text = resources.GetString("lblWelcomeDescription.Text");
            // 
            // grpbxWelcomeWarning
            // 
            this.grpbxWelcomeWarning.Controls.Add(this.lblWelcomeWarning);
            this.grpbxWelcomeWarning.Controls.Add(this.lblWelcomeWarningImage);
            this.grpbxWelcomeWarning.Location = new System.Drawing.Point(44, 176);
            this.grpbxWelcomeWarning.Name = "grpbxWelcomeWarning";
            this.grpbxWelcomeWarning.Size = new System.Drawing.Size(448, 92);
            this.grpbxWelcomeWarning.TabIndex = 4;
            this.grpbxWelcomeWarning.TabStop = false;
            // 
            // lblWelcomeWarning
            // 
            this.lblWelcomeWarning.Location = new System.Drawing.Point(36, 16);
            this.lblWelcomeWarning.Name = "lblWelcomeWarning";
            this.lblWelcomeWarning.Size = new System.Drawing.Size(380, 68);
            this.lblWelcomeWarning.TabIndex = 5;
            this.lblWelcomeWarning.Text = resources.GetString("lblWelcomeWarning.Text");
            // 
            // lblWelcomeWarningImage
            // 
            this.lblWelcomeWarningImage.Image = ((System.Drawing.Image)(resources.GetObject("lblWelcomeWarningImage.Image")));
            this.lblWelcomeWarningImage.ImageAlign = System.Drawing.ContentAlignment.TopLeft;
            this.lblWelcomeWarningImage.Location = new System.Drawing.Point(12, 16);
            this.lblWelcomeWarningImage.Name = "lblWelcomeWarningImage";
            this.lblWelcomeWarningImage.Size = new System.Drawing.Size(24, 20);
            this.lblWelcomeWarningImage.TabIndex = 4;
            // 
            // wzdChooseScenarios
            // 
            this.wzdChooseScenarios.CancelButtonEnabled = ActiproSoftware.Wizard.WizardButtonEnabledDefault.True;
            this.wzdChooseScenarios.Controls.Add(this.lstvwChooseScenarios);
            this.wzdChooseScenarios.Controls.Add(this.lblChooseScenarios);
            this.wzdChooseScenarios.FinishButtonVisible = false;
            this.wzdChooseScenarios.HelpButtonEnabled = ActiproSoftware.Wizard.WizardButtonEnabledDefault.False;
            this.wzdChooseScenarios.HelpButtonVisible = false;
            this.wzdChooseScenarios.Location = new System.Drawing.Point(17, 76);
            this.wzdChooseScenarios.Name = "wzdChooseScenarios";
            this.wzdChooseScenarios.PageCaption = "Choose Scenarios";
            this.wzdChooseScenarios.PageDescription = "mm";
            this.wzdChooseScenarios.PageTitleBarText = "Choose Scenarios";
            this.wzdChooseScenarios.Size = new System.Drawing.Size(526, 351);
            this.wzdChooseScenarios.TabIndex = 2;
            // 
            // lstvwChooseScenarios
            // 
            this.lstvwChooseScenarios.BackColor = System.Drawing.SystemColors.Window;
            this.lstvwChooseScenarios.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.lstvwChooseScenarios.CheckBoxes = true;
            this.lstvwChooseScenarios.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.chSelectScenario});
            this.lstvwChooseScenarios.FullRowSelect = true;
            this.lstvwChooseScenarios.GridLines = true;
            this.lstvwChooseScenarios.Location = new System.Drawing.Point(124, 96);
            this.lstvwChooseScenarios.MultiSelect = false;
            this.lstvwChooseScenarios.Name = "lstvwChooseScenarios";
            this.lstvwChooseScenarios.Size = new System.Drawing.Size(288, 184);
            this.lstvwChooseScenarios.TabIndex = 1;
            this.lstvwChooseScenarios.UseCompatibleStateImageBehavior = false;
            this.lstvwChooseScenarios.View = System.Windows.Forms.View.Details;
            this.lstvwChooseScenarios.SelectedIndexChanged += new System.EventHandler(this.lstvwChooseScenarios_SelectedIndexChanged);
            this.lstvwChooseScenarios.ItemCheck += new System.Windows.Forms.ItemCheckEventHandler(this.lstvwChooseScenarios_ItemCheck);
            this.lstvwChooseScenarios.Leave += new System.EventHandler(this.lstvwChooseScenarios_Leave);
            this.lstvwChooseScenarios.ColumnClick += new System.Windows.Forms.ColumnClickEventHandler(this.lstvwChooseScenarios_ColumnClick);
            // 
            // chSelectScenario
            // 
            this.chSelectScenario.Text = "Scenario";
            this.chSelectScenario.Width = 260;
            // 
            // lblChooseScenarios
            // 
            this.lblChooseScenarios.Location = new System.Drawing.Point(120, 52);
            this.lblChooseScenarios.Name = "lblChooseScenarios";
            this.lblChooseScenarios.Size = new System.Drawing.Size(300, 44);
            this.lblChooseScenarios.TabIndex = 0;
            this.lblChooseScenarios.Text = "Choose up to 5 scenarios to include in your WebShots presentation.  Fewer scenari" +
                "os result in shorter processing times during setup.";
            // 
            // wzdChooseAssumptions
            // 
            this.wzdChooseAssumptions.CancelButtonEnabled = ActiproSoftware.Wizard.WizardButtonEnabledDefault.True;
            this.wzdChooseAssumptions.Controls.Add(this.lstvwChooseAssumptions);
            this.wzdChooseAssumptions.Controls.Add(this.lblChooseAssumptions2);
            this.wzdChooseAssumptions.Controls.Add(this.lblChooseAssumptions1);
            this.wzdChooseAssumptions.FinishButtonEnabled = ActiproSoftware.Wizard.WizardButtonEnabledDefault.False;
            this.wzdChooseAssumptions.FinishButtonVisible = false;
            this.wzdChooseAssumptions.HelpButtonEnabled = ActiproSoftware.Wizard.WizardButtonEnabledDefault.False;
            this.wzdChooseAssumptions.HelpButtonVisible = false;
            this.wzdChooseAssumptions.Location = new System.Drawing.Point(17, 76);
            this.wzdChooseAssumptions.Name = "wzdChooseAssumptions";
            this.wzdChooseAssumptions.PageCaption = "Choose Assumptions";
            this.wzdChooseAssumptions.PageDescription = "mm";
            this.wzdChooseAssumptions.PageTitleBarText = "Choose Assumptions";
            this.wzdChooseAssumptions.Size = new System.Drawing.Size(526, 351);
            this.wzdChooseAssumptions.TabIndex = 2;
            // 
            // lstvwChooseAssumptions
            // 
            this.lstvwChooseAssumptions.BackColor = System.Drawing.SystemColors.Window;
            this.lstvwChooseAssumptions.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.lstvwChooseAssumptions.CheckBoxes = true;
            this.lstvwChooseAssumptions.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.chSelectAssumption});
            this.lstvwChooseAssumptions.FullRowSelect = true;
            this.lstvwChooseAssumptions.GridLines = true;
            this.lstvwChooseAssumptions.Location = new System.Drawing.Point(124, 96);
            this.lstvwChooseAssumptions.MultiSelect = false;
            this.lstvwChooseAssumptions.Name = "lstvwChooseAssumptions";
            this.lstvwChooseAssumptions.Size = new System.Drawing.Size(288, 184);
            this.lstvwChooseAssumptions.TabIndex = 2;
            this.lstvwChooseAssumptions.UseCompatibleStateImageBehavior = false;
            this.lstvwChooseAssumptions.View = System.Windows.Forms.View.Details;
            this.lstvwChooseAssumptions.SelectedIndexChanged += new System.EventHandler(this.lstvwChooseAssumptions_SelectedIndexChanged);
            this.lstvwChooseAssumptions.ItemCheck += new System.Windows.Forms.ItemCheckEventHandler(this.lstvwChooseAssumptions_ItemCheck);
            this.lstvwChooseAssumptions.Leave += new System.EventHandler(this.lstvwChooseAssumptions_Leave);
            this.lstvwChooseAssumptions.ColumnClick += new System.Windows.Forms.ColumnClickEventHandler(this.lstvwChooseAssumptions_ColumnClick);
            // 
            // chSelectAssumption
            // 
            this.chSelectAssumption.Text = "Assumption";
            this.chSelectAssumption.Width = 260;
            // 
            // lblChooseAssumptions2
            // 
            this.lblChooseAssumptions2.Location = new System.Drawing.Point(144, 76);
            this.lblChooseAssumptions2.Name = "lblChooseAssumptions2";
            this.lblChooseAssumptions2.Size = new System.Drawing.Size(248, 20);
            this.lblChooseAssumptions2.TabIndex = 1;
            this.lblChooseAssumptions2.Text = "Choose up to 5 variable assumptions to use.";
            // 
            // lblChooseAssumptions1
            // 
            this.lblChooseAssumptions1.Location = new System.Drawing.Point(12, 0);
            this.lblChooseAssumptions1.Name = "lblChooseAssumptions1";
            this.lblChooseAssumptions1.Size = new System.Drawing.Size(512, 56);
            this.lblChooseAssumptions1.TabIndex = 0;
            this.lblChooseAssumptions1.Text = resources.GetString("lblChooseAssumptions1.Text");
            // 
            // wzdAffectedComponents
            // 
            this.wzdAffectedComponents.CancelButtonEnabled = ActiproSoftware.Wizard.WizardButtonEnabledDefault.True;
            this.wzdAffectedComponents.Controls.Add(this.grpbxAffectedComp);
            this.wzdAffectedComponents.Controls.Add(this.chkbxIncludeAffected);
            this.wzdAffectedComponents.Controls.Add(this.lstvwAffectedComponents);
            this.wzdAffectedComponents.FinishButtonEnabled = ActiproSoftware.Wizard.WizardButtonEnabledDefault.False;
            this.wzdAffectedComponents.FinishButtonVisible = false;
            this.wzdAffectedComponents.HelpButtonEnabled = ActiproSoftware.Wizard.WizardButtonEnabledDefault.False;
            this.wzdAffectedComponents.HelpButtonVisible = false;
            this.wzdAffectedComponents.Location = new System.Drawing.Point(17, 76);
            this.wzdAffectedComponents.Name = "wzdAffectedComponents";
            this.wzdAffectedComponents.PageCaption = "Affected Components";
            this.wzdAffectedComponents.PageDescription = "The The following dynamic attributes, indicators and charts will be updated during" +
                " the processing of your WebShots presentation.";
            this.wzdAffectedComponents.PageTitleBarText = "Affected Components";
            this.wzdAffectedComponents.Size = new System.Drawing.Size(526, 351);
            this.wzdAffectedComponents.TabIndex = 2;
            // 
            // grpbxAffectedComp
            // 
            this.grpbxAffectedComp.Controls.Add(this.lblReturnToPreviousPage);
            this.grpbxAffectedComp.Controls.Add(this.lblAffectedComponents);
            this.grpbxAffectedComp.Controls.Add(this.lblAffectedWarning);
            this.grpbxAffectedComp.Location = new System.Drawing.Point(40, 228);
            this.grpbxAffectedComp.Name = "grpbxAffectedComp";
            this.grpbxAffectedComp.Size = new System.Drawing.Size(456, 128);
            this.grpbxAffectedComp.TabIndex = 2;
            this.grpbxAffectedComp.TabStop = false;
            // 
            // lblReturnToPreviousPage
            // 
            this.lblReturnToPreviousPage.Location = new System.Drawing.Point(38, 82);
            this.lblReturnToPreviousPage.Name = "lblReturnToPreviousPage";
            this.lblReturnToPreviousPage.Size = new System.Drawing.Size(404, 36);
            this.lblReturnToPreviousPage.TabIndex = 2;
            this.lblReturnToPreviousPage.Text = "To update the set of affected components, adjust your selection of WebShot scena" +
                "rios and/or assumptions on the previous pages.";
            // 
            // lblAffectedComponents
            // 
            this.lblAffectedComponents.Location = new System.Drawing.Point(38, 10);
            this.lblAffectedComponents.Name = "lblAffectedComponents";
            this.lblAffectedComponents.Size = new System.Drawing.Size(404, 64);
            this.lblAffectedComponents.TabIndex = 1;
            this.lblAffectedComponents.Text = resources.GetString("lblAffectedComponents.Text");
            // 
            // lblAffectedWarning
            // 
            this.lblAffectedWarning.Image = ((System.Drawing.Image)(resources.GetObject("lblAffectedWarning.Image")));
            this.lblAffectedWarning.ImageAlign = System.Drawing.ContentAlignment.TopLeft;
            this.lblAffectedWarning.Location = new System.Drawing.Point(14, 10);
            this.lblAffectedWarning.Name = "lblAffectedWarning";
            this.lblAffectedWarning.Size = new System.Drawing.Size(24, 20);
            this.lblAffectedWarning.TabIndex = 0;
            // 
            // chkbxIncludeAffected
            // 
            this.chkbxIncludeAffected.BackColor = System.Drawing.Color.Transparent;
            this.chkbxIncludeAffected.CheckAlign = System.Drawing.ContentAlignment.TopLeft;
            this.chkbxIncludeAffected.Location = new System.Drawing.Point(56, 204);
            this.chkbxIncludeAffected.Name = "chkbxIncludeAffected";
            this.chkbxIncludeAffected.Size = new System.Drawing.Size(440, 16);
            this.chkbxIncludeAffected.TabIndex = 1;
            this.chkbxIncludeAffected.Text = "Include all affected charts and indicators in the WebShots presentation.";
            this.chkbxIncludeAffected.TextAlign = System.Drawing.ContentAlignment.TopLeft;
            this.chkbxIncludeAffected.UseVisualStyleBackColor = false;
            // 
            // lstvwAffectedComponents
            // 
            this.lstvwAffectedComponents.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.chElementName,
            this.chElementType,
            this.chElementCategory});
            this.lstvwAffectedComponents.FullRowSelect = true;
            this.lstvwAffectedComponents.GridLines = true;
            this.lstvwAffectedComponents.Location = new System.Drawing.Point(36, 4);
            this.lstvwAffectedComponents.Name = "lstvwAffectedComponents";
            this.lstvwAffectedComponents.Size = new System.Drawing.Size(464, 192);
            this.lstvwAffectedComponents.TabIndex = 0;
            this.lstvwAffectedComponents.UseCompatibleStateImageBehavior = false;
            this.lstvwAffectedComponents.View = System.Windows.Forms.View.Details;
            this.lstvwAffectedComponents.SelectedIndexChanged += new System.EventHandler(this.lstvwAffectedComponents_SelectedIndexChanged);
            this.lstvwAffectedComponents.ColumnClick += new System.Windows.Forms.ColumnClickEventHandler(this.lstvwAffectedComponents_ColumnClick);
            // 
            // chElementName
            // 
            this.chElementName.Text = "Name";
            this.chElementName.Width = 230;
            // 
            // chElementType
            // 
            this.chElementType.Text = "Type";
            // 
            // chElementCategory
            // 
            this.chElementCategory.Text = "Category";
            this.chElementCategory.Width = 146;
            // 
            // wzdSetValues
            // 
            this.wzdSetValues.CancelButtonEnabled = ActiproSoftware.Wizard.WizardButtonEnabledDefault.True;
            this.wzdSetValues.Controls.Add(this.grpbxScenarioValues);
            this.wzdSetValues.Controls.Add(this.lblAssumptionName);
            this.wzdSetValues.Controls.Add(this.lblAssumption);
            this.wzdSetValues.Controls.Add(this.grpbxAssumptionProps);
            this.wzdSetValues.Controls.Add(this.grpbxDiscreteValues);
            this.wzdSetValues.FinishButtonEnabled = ActiproSoftware.Wizard.WizardButtonEnabledDefault.False;
            this.wzdSetValues.FinishButtonVisible = false;
            this.wzdSetValues.HelpButtonEnabled = ActiproSoftware.Wizard.WizardButtonEnabledDefault.False;
            this.wzdSetValues.HelpButtonVisible = false;
            this.wzdSetValues.Location = new System.Drawing.Point(17, 76);
            this.wzdSetValues.Name = "wzdSetValues";
            this.wzdSetValues.PageCaption = "Choose Discrete Settings for Assumptions";
            this.wzdSetValues.PageDescription = "Set allowable values and scenario defaults for each assumption.";
            this.wzdSetValues.PageTitleBarText = "Choose Discrete Settings for Assumptions";
            this.wzdSetValues.Size = new System.Drawing.Size(526, 351);
            this.wzdSetValues.TabIndex = 2;
            // 
            // grpbxScenarioValues
            // 
            this.grpbxScenarioValues.Controls.Add(this.dgScenarioValues);
            this.grpbxScenarioValues.Location = new System.Drawing.Point(44, 256);
            this.grpbxScenarioValues.Name = "grpbxScenarioValues";
            this.grpbxScenarioValues.Size = new System.Drawing.Size(448, 100);
            this.grpbxScenarioValues.TabIndex = 4;
            this.grpbxScenarioValues.TabStop = false;
            this.grpbxScenarioValues.Text = "Enter WebShot default values by scenario:";
            // 
            // dgScenarioValues
            // 
            this.dgScenarioValues.AllowNavigation = false;
            this.dgScenarioValues.BackgroundColor = System.Drawing.Color.Gainsboro;
            this.dgScenarioValues.CaptionVisible = false;
            this.dgScenarioValues.DataMember = "";
            this.dgScenarioValues.HeaderForeColor = System.Drawing.SystemColors.ControlText;
            this.dgScenarioValues.Location = new System.Drawing.Point(28, 20);
            this.dgScenarioValues.Name = "dgScenarioValues";
            this.dgScenarioValues.ParentRowsVisible = false;
            this.dgScenarioValues.RowHeadersVisible = false;
            this.dgScenarioValues.SelectionBackColor = System.Drawing.Color.Gainsboro;
            this.dgScenarioValues.Size = new System.Drawing.Size(396, 72);
            this.dgScenarioValues.TabIndex = 0;
            this.dgScenarioValues.Leave += new System.EventHandler(this.dgScenarioValues_Leave);
            this.dgScenarioValues.MouseMove += new System.Windows.Forms.MouseEventHandler(this.dgScenarioValues_MouseMove);
            // 
            // lblAssumptionName
            // 
            this.lblAssumptionName.Location = new System.Drawing.Point(120, 0);
            this.lblAssumptionName.Name = "lblAssumptionName";
            this.lblAssumptionName.Size = new System.Drawing.Size(372, 16);
            this.lblAssumptionName.TabIndex = 1;
            // 
            // lblAssumption
            // 
            this.lblAssumption.Location = new System.Drawing.Point(44, 0);
            this.lblAssumption.Name = "lblAssumption";
            this.lblAssumption.Size = new System.Drawing.Size(76, 16);
            this.lblAssumption.TabIndex = 0;
            this.lblAssumption.Text = "Assumption:  ";
            // 
            // grpbxAssumptionProps
            // 
            this.grpbxAssumptionProps.Controls.Add(this.lblDefaultVal);
            this.grpbxAssumptionProps.Controls.Add(this.lblUnitsVal);
            this.grpbxAssumptionProps.Controls.Add(this.lblDecimalsVal);
            this.grpbxAssumptionProps.Controls.Add(this.lblMaxVal);
            this.grpbxAssumptionProps.Controls.Add(this.lblMinVal);
            this.grpbxAssumptionProps.Controls.Add(this.lblFormatVal);
            this.grpbxAssumptionProps.Controls.Add(this.lblDefault);
            this.grpbxAssumptionProps.Controls.Add(this.lblUnits);
            this.grpbxAssumptionProps.Controls.Add(this.lblDecimals);
            this.grpbxAssumptionProps.Controls.Add(this.lblMax);
            this.grpbxAssumptionProps.Controls.Add(this.lblMin);
            this.grpbxAssumptionProps.Controls.Add(this.lblFormat);
            this.grpbxAssumptionProps.Location = new System.Drawing.Point(44, 20);
            this.grpbxAssumptionProps.Name = "grpbxAssumptionProps";
            this.grpbxAssumptionProps.Size = new System.Drawing.Size(448, 68);
            this.grpbxAssumptionProps.TabIndex = 2;
            this.grpbxAssumptionProps.TabStop = false;
            this.grpbxAssumptionProps.Text = "Properties:  ";
            // 
            // lblDefaultVal
            // 
            this.lblDefaultVal.ForeColor = System.Drawing.Color.CornflowerBlue;
            this.lblDefaultVal.Location = new System.Drawing.Point(64, 44);
            this.lblDefaultVal.Name = "lblDefaultVal";
            this.lblDefaultVal.Size = new System.Drawing.Size(68, 16);
            this.lblDefaultVal.TabIndex = 7;
            // 
            // lblUnitsVal
            // 
            this.lblUnitsVal.ForeColor = System.Drawing.Color.CornflowerBlue;
            this.lblUnitsVal.Location = new System.Drawing.Point(304, 44);
            this.lblUnitsVal.Name = "lblUnitsVal";
            this.lblUnitsVal.Size = new System.Drawing.Size(136, 16);
            this.lblUnitsVal.TabIndex = 11;
            this.lblUnitsVal.MouseLeave += new System.EventHandler(this.lblUnitsVal_MouseLeave);
            this.lblUnitsVal.MouseEnter += new System.EventHandler(this.lblUnitsVal_MouseEnter);
            // 
            // lblDecimalsVal
            // 
            this.lblDecimalsVal.ForeColor = System.Drawing.Color.CornflowerBlue;
            this.lblDecimalsVal.Location = new System.Drawing.Point(324, 16);
            this.lblDecimalsVal.Name = "lblDecimalsVal";
            this.lblDecimalsVal.Size = new System.Drawing.Size(116, 16);
            this.lblDecimalsVal.TabIndex = 5;
            // 
            // lblMaxVal
            // 
            this.lblMaxVal.ForeColor = System.Drawing.Color.CornflowerBlue;
            this.lblMaxVal.Location = new System.Drawing.Point(200, 44);
            this.lblMaxVal.Name = "lblMaxVal";
            this.lblMaxVal.Size = new System.Drawing.Size(56, 16);
            this.lblMaxVal.TabIndex = 9;
            // 
            // lblMinVal
            // 
            this.lblMinVal.ForeColor = System.Drawing.Color.CornflowerBlue;
            this.lblMinVal.Location = new System.Drawing.Point(200, 16);
            this.lblMinVal.Name = "lblMinVal";
            this.lblMinVal.Size = new System.Drawing.Size(56, 16);
            this.lblMinVal.TabIndex = 3;
            // 
            // lblFormatVal
            // 
            this.lblFormatVal.ForeColor = System.Drawing.Color.CornflowerBlue;
            this.lblFormatVal.Location = new System.Drawing.Point(64, 16);
            this.lblFormatVal.Name = "lblFormatVal";
            this.lblFormatVal.Size = new System.Drawing.Size(68, 16);
            this.lblFormatVal.TabIndex = 1;
            // 
            // lblDefault
            // 
            this.lblDefault.Location = new System.Drawing.Point(12, 44);
            this.lblDefault.Name = "lblDefault";
            this.lblDefault.Size = new System.Drawing.Size(52, 16);
            this.lblDefault.TabIndex = 6;
            this.lblDefault.Text = "Default:";
            // 
            // lblUnits
            // 
            this.lblUnits.Location = new System.Drawing.Point(264, 44);
            this.lblUnits.Name = "lblUnits";
            this.lblUnits.Size = new System.Drawing.Size(40, 16);
            this.lblUnits.TabIndex = 10;
            this.lblUnits.Text = "Units:";
            // 
            // lblDecimals
            // 
            this.lblDecimals.Location = new System.Drawing.Point(264, 16);
            this.lblDecimals.Name = "lblDecimals";
            this.lblDecimals.Size = new System.Drawing.Size(60, 16);
            this.lblDecimals.TabIndex = 4;
            this.lblDecimals.Text = "Decimals:";
            // 
            // lblMax
            // 
            this.lblMax.Location = new System.Drawing.Point(140, 44);
            this.lblMax.Name = "lblMax";
            this.lblMax.Size = new System.Drawing.Size(60, 16);
            this.lblMax.TabIndex = 8;
            this.lblMax.Text = "Maximum:";
            // 
            // lblMin
            // 
            this.lblMin.Location = new System.Drawing.Point(140, 16);
            this.lblMin.Name = "lblMin";
            this.lblMin.Size = new System.Drawing.Size(60, 16);
            this.lblMin.TabIndex = 2;
            this.lblMin.Text = "Minimum:";
            // 
            // lblFormat
            // 
            this.lblFormat.Location = new System.Drawing.Point(12, 16);
            this.lblFormat.Name = "lblFormat";
            this.lblFormat.Size = new System.Drawing.Size(52, 16);
            this.lblFormat.TabIndex = 0;
            this.lblFormat.Text = "Format:";
            // 
            // grpbxDiscreteValues
            // 
            this.grpbxDiscreteValues.Controls.Add(this.lstvwUseValues);
            this.grpbxDiscreteValues.Controls.Add(this.lblWebShotValues);
            this.grpbxDiscreteValues.Controls.Add(this.lblAvailableValues);
            this.grpbxDiscreteValues.Controls.Add(this.lblDiscreteValues);
            this.grpbxDiscreteValues.Controls.Add(this.btnShiftLeft);
            this.grpbxDiscreteValues.Controls.Add(this.btnShiftUp);
            this.grpbxDiscreteValues.Controls.Add(this.btnShiftDown);
            this.grpbxDiscreteValues.Controls.Add(this.btnShiftRight);
            this.grpbxDiscreteValues.Controls.Add(this.lstvwNewValues);
            this.grpbxDiscreteValues.Controls.Add(this.txtbxNewValues);
            this.grpbxDiscreteValues.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.grpbxDiscreteValues.Location = new System.Drawing.Point(44, 92);
            this.grpbxDiscreteValues.Name = "grpbxDiscreteValues";
            this.grpbxDiscreteValues.Size = new System.Drawing.Size(448, 160);
            this.grpbxDiscreteValues.TabIndex = 3;
            this.grpbxDiscreteValues.TabStop = false;
            this.grpbxDiscreteValues.Text = "Specify discrete values to be used for WebShots:";
            // 
            // lstvwUseValues
            // 
            this.lstvwUseValues.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.chUseValue});
            this.lstvwUseValues.FullRowSelect = true;
            this.lstvwUseValues.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None;
            this.lstvwUseValues.HideSelection = false;
            this.lstvwUseValues.Location = new System.Drawing.Point(228, 72);
            this.lstvwUseValues.Name = "lstvwUseValues";
            this.lstvwUseValues.Size = new System.Drawing.Size(156, 76);
            this.lstvwUseValues.TabIndex = 6;
            this.lstvwUseValues.UseCompatibleStateImageBehavior = false;
            this.lstvwUseValues.View = System.Windows.Forms.View.Details;
            this.lstvwUseValues.SelectedIndexChanged += new System.EventHandler(this.lstvwUseValues_SelectedIndexChanged);
            this.lstvwUseValues.Leave += new System.EventHandler(this.lstvwUseValues_Leave);
            this.lstvwUseValues.MouseDown += new System.Windows.Forms.MouseEventHandler(this.lstvwUseValues_MouseDown);
            this.lstvwUseValues.KeyDown += new System.Windows.Forms.KeyEventHandler(this.lstvwUseValues_KeyDown);
            // 
            // chUseValue
            // 
            this.chUseValue.Text = "";
            this.chUseValue.Width = 135;
            // 
            // lblWebShotValues
            // 
            this.lblWebShotValues.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblWebShotValues.Location = new System.Drawing.Point(224, 56);
            this.lblWebShotValues.Name = "lblWebShotValues";
            this.lblWebShotValues.Size = new System.Drawing.Size(148, 16);
            this.lblWebShotValues.TabIndex = 5;
            this.lblWebShotValues.Text = "WebShot Value(s)";
            // 
            // lblAvailableValues
            // 
            this.lblAvailableValues.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblAvailableValues.Location = new System.Drawing.Point(24, 56);
            this.lblAvailableValues.Name = "lblAvailableValues";
            this.lblAvailableValues.Size = new System.Drawing.Size(148, 16);
            this.lblAvailableValues.TabIndex = 1;
            this.lblAvailableValues.Text = "Suggested Value(s)";
            // 
            // lblDiscreteValues
            // 
            this.lblDiscreteValues.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblDiscreteValues.Location = new System.Drawing.Point(24, 20);
            this.lblDiscreteValues.Name = "lblDiscreteValues";
            this.lblDiscreteValues.Size = new System.Drawing.Size(416, 28);
            this.lblDiscreteValues.TabIndex = 0;
            this.lblDiscreteValues.Text = "Type or highlight values in the left box, then click the right arrow to add these" +
                " values to the right box.  Choose up to 5 WebShot Values.";
            // 
            // btnShiftLeft
            // 
            this.btnShiftLeft.Image = ((System.Drawing.Image)(resources.GetObject("btnShiftLeft.Image")));
            this.btnShiftLeft.Location = new System.Drawing.Point(192, 112);
            this.btnShiftLeft.Name = "btnShiftLeft";
            this.btnShiftLeft.Size = new System.Drawing.Size(28, 28);
            this.btnShiftLeft.TabIndex = 4;
            this.btnShiftLeft.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnShiftLeft.Click += new System.EventHandler(this.btnShiftLeft_Click);
            // 
            // btnShiftUp
            // 
            this.btnShiftUp.Image = ((System.Drawing.Image)(resources.GetObject("btnShiftUp.Image")));
            this.btnShiftUp.Location = new System.Drawing.Point(392, 76);
            this.btnShiftUp.Name = "btnShiftUp";
            this.btnShiftUp.Size = new System.Drawing.Size(28, 28);
            this.btnShiftUp.TabIndex = 7;
            this.btnShiftUp.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnShiftUp.Click += new System.EventHandler(this.btnShiftUp_Click);
            // 
            // btnShiftDown
            // 
            this.btnShiftDown.Image = ((System.Drawing.Image)(resources.GetObject("btnShiftDown.Image")));
            this.btnShiftDown.Location = new System.Drawing.Point(392, 112);
            this.btnShiftDown.Name = "btnShiftDown";
            this.btnShiftDown.Size = new System.Drawing.Size(28, 28);
            this.btnShiftDown.TabIndex = 8;
            this.btnShiftDown.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnShiftDown.Click += new System.EventHandler(this.btnShiftDown_Click);
            // 
            // btnShiftRight
            // 
            this.btnShiftRight.Image = ((System.Drawing.Image)(resources.GetObject("btnShiftRight.Image")));
            this.btnShiftRight.Location = new System.Drawing.Point(192, 76);
            this.btnShiftRight.Name = "btnShiftRight";
            this.btnShiftRight.Size = new System.Drawing.Size(28, 28);
            this.btnShiftRight.TabIndex = 3;
            this.btnShiftRight.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnShiftRight.Click += new System.EventHandler(this.btnShiftRight_Click);
            // 
            // lstvwNewValues
            // 
            this.lstvwNewValues.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.chNewValue});
            this.lstvwNewValues.FullRowSelect = true;
            this.lstvwNewValues.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None;
            this.lstvwNewValues.HideSelection = false;
            this.lstvwNewValues.Location = new System.Drawing.Point(28, 72);
            this.lstvwNewValues.Name = "lstvwNewValues";
            this.lstvwNewValues.Size = new System.Drawing.Size(156, 76);
            this.lstvwNewValues.TabIndex = 2;
            this.lstvwNewValues.UseCompatibleStateImageBehavior = false;
            this.lstvwNewValues.View = System.Windows.Forms.View.Details;
            this.lstvwNewValues.EnabledChanged += new System.EventHandler(this.lstvwNewValues_EnabledChanged);
            this.lstvwNewValues.SelectedIndexChanged += new System.EventHandler(this.lstvwNewValues_SelectedIndexChanged);
            this.lstvwNewValues.Leave += new System.EventHandler(this.lstvwNewValues_Leave);
            this.lstvwNewValues.KeyDown += new System.Windows.Forms.KeyEventHandler(this.lstvwNewValues_KeyDown);
            // 
            // chNewValue
            // 
            this.chNewValue.Text = "";
            this.chNewValue.Width = 135;
            // 
            // txtbxNewValues
            // 
            this.txtbxNewValues.Location = new System.Drawing.Point(28, 72);
            this.txtbxNewValues.Multiline = true;
            this.txtbxNewValues.Name = "txtbxNewValues";
            this.txtbxNewValues.Size = new System.Drawing.Size(143, 72);
            this.txtbxNewValues.TabIndex = 22;
            this.txtbxNewValues.TextChanged += new System.EventHandler(this.txtbxNewValues_TextChanged);
            this.txtbxNewValues.KeyDown += new System.Windows.Forms.KeyEventHandler(this.txtbxNewValues_KeyDown);
            this.txtbxNewValues.Leave += new System.EventHandler(this.txtbxNewValues_Leave);
            // 
            // wzdChooseWebShots
            // 
            this.wzdChooseWebShots.CancelButtonEnabled = ActiproSoftware.Wizard.WizardButtonEnabledDefault.True;
            this.wzdChooseWebShots.Controls.Add(this.lblChooseWebShotsTip);
            this.wzdChooseWebShots.Controls.Add(this.dgChooseWebShots);
            this.wzdChooseWebShots.Controls.Add(this.lblExplore);
            this.wzdChooseWebShots.Controls.Add(this.lblSlideShow);
            this.wzdChooseWebShots.Controls.Add(this.lblExploreDesc);
            this.wzdChooseWebShots.Controls.Add(this.lblSlideShowDesc);
            this.wzdChooseWebShots.FinishButtonEnabled = ActiproSoftware.Wizard.WizardButtonEnabledDefault.False;
            this.wzdChooseWebShots.FinishButtonVisible = false;
            this.wzdChooseWebShots.HelpButtonEnabled = ActiproSoftware.Wizard.WizardButtonEnabledDefault.False;
            this.wzdChooseWebShots.HelpButtonVisible = false;
            this.wzdChooseWebShots.Location = new System.Drawing.Point(17, 76);
            this.wzdChooseWebShots.Name = "wzdChooseWebShots";
            this.wzdChooseWebShots.PageCaption = "Choose and Label WebShots";
            this.wzdChooseWebShots.PageDescription = "You have collected the following Web Shots.  Choose how you want to display each " +
                "one and add a description if desired.";
            this.wzdChooseWebShots.PageTitleBarText = "Choose and Label WebShots";
            this.wzdChooseWebShots.Size = new System.Drawing.Size(526, 351);
            this.wzdChooseWebShots.TabIndex = 2;
            // 
            // lblChooseWebShotsTip
            // 
            this.lblChooseWebShotsTip.Location = new System.Drawing.Point(8, 88);
            this.lblChooseWebShotsTip.Name = "lblChooseWebShotsTip";
            this.lblChooseWebShotsTip.Size = new System.Drawing.Size(516, 20);
            this.lblChooseWebShotsTip.TabIndex = 4;
            this.lblChooseWebShotsTip.Text = "Tip: hold down the Ctrl key and click over a checkbox to select/deselect an entir" +
                "e column.";
            // 
            // dgChooseWebShots
            // 
            this.dgChooseWebShots.AllowNavigation = false;
            this.dgChooseWebShots.BackgroundColor = System.Drawing.Color.Gainsboro;
            this.dgChooseWebShots.CaptionVisible = false;
            this.dgChooseWebShots.DataMember = "";
            this.dgChooseWebShots.HeaderForeColor = System.Drawing.SystemColors.ControlText;
            this.dgChooseWebShots.Location = new System.Drawing.Point(8, 104);
            this.dgChooseWebShots.Name = "dgChooseWebShots";
            this.dgChooseWebShots.ParentRowsVisible = false;
            this.dgChooseWebShots.RowHeadersVisible = false;
            this.dgChooseWebShots.SelectionBackColor = System.Drawing.Color.Gainsboro;
            this.dgChooseWebShots.Size = new System.Drawing.Size(520, 240);
            this.dgChooseWebShots.TabIndex = 5;
            this.dgChooseWebShots.CurrentCellChanged += new System.EventHandler(this.dgChooseWebShots_CurrentCellChanged);
            this.dgChooseWebShots.MouseMove += new System.Windows.Forms.MouseEventHandler(this.dgChooseWebShots_MouseMove);
            this.dgChooseWebShots.Click += new System.EventHandler(this.dgChooseWebShots_Click);
            // 
            // lblExplore
            // 
            this.lblExplore.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblExplore.Location = new System.Drawing.Point(8, 40);
            this.lblExplore.Name = "lblExplore";
            this.lblExplore.Size = new System.Drawing.Size(84, 16);
            this.lblExplore.TabIndex = 2;
            this.lblExplore.Text = "Explore:";
            // 
            // lblSlideShow
            // 
            this.lblSlideShow.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblSlideShow.Location = new System.Drawing.Point(8, 0);
            this.lblSlideShow.Name = "lblSlideShow";
            this.lblSlideShow.Size = new System.Drawing.Size(84, 16);
            this.lblSlideShow.TabIndex = 0;
            this.lblSlideShow.Text = "Slide Show:";
            // 
            // lblExploreDesc
            // 
            this.lblExploreDesc.Location = new System.Drawing.Point(96, 40);
            this.lblExploreDesc.Name = "lblExploreDesc";
            this.lblExploreDesc.Size = new System.Drawing.Size(428, 40);
            this.lblExploreDesc.TabIndex = 3;
            this.lblExploreDesc.Text = "WebShots appear based on the particular combination of scenario, assumption and a" +
                "ssumption value settings the viewer selects.";
            // 
            // lblSlideShowDesc
            // 
            this.lblSlideShowDesc.Location = new System.Drawing.Point(96, 0);
            this.lblSlideShowDesc.Name = "lblSlideShowDesc";
            this.lblSlideShowDesc.Size = new System.Drawing.Size(428, 32);
            this.lblSlideShowDesc.TabIndex = 1;
            this.lblSlideShowDesc.Text = "WebShots are displayed in sequential order to your viewer.  (You will be able to " +
                "set the order later.)";
            // 
            // wzdSlideShowOrder
            // 
            this.wzdSlideShowOrder.CancelButtonEnabled = ActiproSoftware.Wizard.WizardButtonEnabledDefault.True;
            this.wzdSlideShowOrder.Controls.Add(this.lblArrowInstructions);
            this.wzdSlideShowOrder.Controls.Add(this.btnShowOrderUp);
            this.wzdSlideShowOrder.Controls.Add(this.btnShowOrderDown);
            this.wzdSlideShowOrder.Controls.Add(this.lblSlideShowTitle);
            this.wzdSlideShowOrder.Controls.Add(this.lstvwSlideShow);
            this.wzdSlideShowOrder.FinishButtonEnabled = ActiproSoftware.Wizard.WizardButtonEnabledDefault.False;
            this.wzdSlideShowOrder.FinishButtonVisible = false;
            this.wzdSlideShowOrder.HelpButtonEnabled = ActiproSoftware.Wizard.WizardButtonEnabledDefault.False;
            this.wzdSlideShowOrder.HelpButtonVisible = false;
            this.wzdSlideShowOrder.Location = new System.Drawing.Point(17, 76);
            this.wzdSlideShowOrder.Name = "wzdSlideShowOrder";
            this.wzdSlideShowOrder.PageCaption = "Slide Show Order";
            this.wzdSlideShowOrder.PageDescription = "Specify the order in which you want slides to appear.";
            this.wzdSlideShowOrder.PageTitleBarText = "Slide Show Order";
            this.wzdSlideShowOrder.Size = new System.Drawing.Size(526, 351);
            this.wzdSlideShowOrder.TabIndex = 2;
            // 
            // lblArrowInstructions
            // 
            this.lblArrowInstructions.BackColor = System.Drawing.Color.Transparent;
            this.lblArrowInstructions.Location = new System.Drawing.Point(12, 28);
            this.lblArrowInstructions.Name = "lblArrowInstructions";
            this.lblArrowInstructions.Size = new System.Drawing.Size(512, 20);
            this.lblArrowInstructions.TabIndex = 1;
            this.lblArrowInstructions.Text = "Highlight a row and use the arrow keys to advance it up or down in the list.";
            // 
            // btnShowOrderUp
            // 
            this.btnShowOrderUp.Image = ((System.Drawing.Image)(resources.GetObject("btnShowOrderUp.Image")));
            this.btnShowOrderUp.Location = new System.Drawing.Point(236, 324);
            this.btnShowOrderUp.Name = "btnShowOrderUp";
            this.btnShowOrderUp.Size = new System.Drawing.Size(28, 28);
            this.btnShowOrderUp.TabIndex = 3;
            this.btnShowOrderUp.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnShowOrderUp.Click += new System.EventHandler(this.btnShowOrderUp_Click);
            // 
            // btnShowOrderDown
            // 
            this.btnShowOrderDown.Image = ((System.Drawing.Image)(resources.GetObject("btnShowOrderDown.Image")));
            this.btnShowOrderDown.Location = new System.Drawing.Point(272, 324);
            this.btnShowOrderDown.Name = "btnShowOrderDown";
            this.btnShowOrderDown.Size = new System.Drawing.Size(28, 28);
            this.btnShowOrderDown.TabIndex = 4;
            this.btnShowOrderDown.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnShowOrderDown.Click += new System.EventHandler(this.btnShowOrderDown_Click);
            // 
            // lblSlideShowTitle
            // 
            this.lblSlideShowTitle.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblSlideShowTitle.Location = new System.Drawing.Point(4, 0);
            this.lblSlideShowTitle.Name = "lblSlideShowTitle";
            this.lblSlideShowTitle.Size = new System.Drawing.Size(520, 20);
            this.lblSlideShowTitle.TabIndex = 0;
            this.lblSlideShowTitle.Text = "Slide Show";
            // 
            // lstvwSlideShow
            // 
            this.lstvwSlideShow.BackColor = System.Drawing.SystemColors.Window;
            this.lstvwSlideShow.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.lstvwSlideShow.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.chScenario,
            this.chAssumption,
            this.chSetting});
            this.lstvwSlideShow.FullRowSelect = true;
            this.lstvwSlideShow.GridLines = true;
            this.lstvwSlideShow.Location = new System.Drawing.Point(8, 48);
            this.lstvwSlideShow.MultiSelect = false;
            this.lstvwSlideShow.Name = "lstvwSlideShow";
            this.lstvwSlideShow.Size = new System.Drawing.Size(516, 272);
            this.lstvwSlideShow.TabIndex = 2;
            this.lstvwSlideShow.TabStop = false;
            this.lstvwSlideShow.UseCompatibleStateImageBehavior = false;
            this.lstvwSlideShow.View = System.Windows.Forms.View.Details;
            this.lstvwSlideShow.SelectedIndexChanged += new System.EventHandler(this.lstvwSlideShow_SelectedIndexChanged);
            this.lstvwSlideShow.ColumnClick += new System.Windows.Forms.ColumnClickEventHandler(this.lstvwSlideShow_ColumnClick);
            // 
            // chScenario
            // 
            this.chScenario.Text = "Scenario";
            this.chScenario.Width = 155;
            // 
            // chAssumption
            // 
            this.chAssumption.Text = "Assumption";
            this.chAssumption.Width = 203;
            // 
            // chSetting
            // 
            this.chSetting.Text = "Setting";
            this.chSetting.Width = 129;
            // 
            // wzdReportAssumptions
            // 
            this.wzdReportAssumptions.CancelButtonEnabled = ActiproSoftware.Wizard.WizardButtonEnabledDefault.True;
            this.wzdReportAssumptions.Controls.Add(this.btnAssumptionPromote);
            this.wzdReportAssumptions.Controls.Add(this.rtbAssumptionsOut);
            this.wzdReportAssumptions.Controls.Add(this.btnAssumptionUp);
            this.wzdReportAssumptions.Controls.Add(this.btnAssumptionDown);
            this.wzdReportAssumptions.Controls.Add(this.lstvwAssumptionsOut);
            this.wzdReportAssumptions.FinishButtonEnabled = ActiproSoftware.Wizard.WizardButtonEnabledDefault.False;
            this.wzdReportAssumptions.FinishButtonVisible = false;
            this.wzdReportAssumptions.HelpButtonEnabled = ActiproSoftware.Wizard.WizardButtonEnabledDefault.False;
            this.wzdReportAssumptions.HelpButtonVisible = false;
            this.wzdReportAssumptions.Location = new System.Drawing.Point(17, 76);
            this.wzdReportAssumptions.Name = "wzdReportAssumptions";
            this.wzdReportAssumptions.PageCaption = "Assumptions";
            this.wzdReportAssumptions.PageDescription = "Select any additional assumptions you want to display.";
            this.wzdReportAssumptions.PageTitleBarText = "Assumptions";
            this.wzdReportAssumptions.Size = new System.Drawing.Size(526, 351);
            this.wzdReportAssumptions.TabIndex = 2;
            // 
            // btnAssumptionPromote
            // 
            this.btnAssumptionPromote.Image = ((System.Drawing.Image)(resources.GetObject("btnAssumptionPromote.Image")));
            this.btnAssumptionPromote.Location = new System.Drawing.Point(292, 324);
            this.btnAssumptionPromote.Name = "btnAssumptionPromote";
            this.btnAssumptionPromote.Size = new System.Drawing.Size(28, 28);
            this.btnAssumptionPromote.TabIndex = 5;
            this.btnAssumptionPromote.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnAssumptionPromote.Click += new System.EventHandler(this.btnAssumptionPromote_Click);
            // 
            // rtbAssumptionsOut
            // 
            this.rtbAssumptionsOut.BackColor = System.Drawing.Color.AliceBlue;
            this.rtbAssumptionsOut.BorderStyle = System.Windows.Forms.BorderStyle.None;
            this.rtbAssumptionsOut.Location = new System.Drawing.Point(75, 3);
            this.rtbAssumptionsOut.Name = "rtbAssumptionsOut";
            this.rtbAssumptionsOut.ReadOnly = true;
            this.rtbAssumptionsOut.ScrollBars = System.Windows.Forms.RichTextBoxScrollBars.None;
            this.rtbAssumptionsOut.Size = new System.Drawing.Size(384, 53);
            this.rtbAssumptionsOut.TabIndex = 0;
            this.rtbAssumptionsOut.TabStop = false;
            this.rtbAssumptionsOut.Text = resources.GetString("rtbAssumptionsOut.Text");
            // 
            // btnAssumptionUp
            // 
            this.btnAssumptionUp.Image = ((System.Drawing.Image)(resources.GetObject("btnAssumptionUp.Image")));
            this.btnAssumptionUp.Location = new System.Drawing.Point(220, 324);
            this.btnAssumptionUp.Name = "btnAssumptionUp";
            this.btnAssumptionUp.Size = new System.Drawing.Size(28, 28);
            this.btnAssumptionUp.TabIndex = 3;
            this.btnAssumptionUp.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnAssumptionUp.Click += new System.EventHandler(this.btnAssumptionUp_Click);
            // 
            // btnAssumptionDown
            // 
            this.btnAssumptionDown.Image = ((System.Drawing.Image)(resources.GetObject("btnAssumptionDown.Image")));
            this.btnAssumptionDown.Location = new System.Drawing.Point(256, 324);
            this.btnAssumptionDown.Name = "btnAssumptionDown";
            this.btnAssumptionDown.Size = new System.Drawing.Size(28, 28);
            this.btnAssumptionDown.TabIndex = 4;
            this.btnAssumptionDown.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnAssumptionDown.Click += new System.EventHandler(this.btnAssumptionDown_Click);
            // 
            // lstvwAssumptionsOut
            // 
            this.lstvwAssumptionsOut.BackColor = System.Drawing.SystemColors.Window;
            this.lstvwAssumptionsOut.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.lstvwAssumptionsOut.CheckBoxes = true;
            this.lstvwAssumptionsOut.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.chAssumptionName,
            this.chAssumptionCategory});
            this.lstvwAssumptionsOut.FullRowSelect = true;
            this.lstvwAssumptionsOut.GridLines = true;
            this.lstvwAssumptionsOut.Location = new System.Drawing.Point(75, 62);
            this.lstvwAssumptionsOut.MultiSelect = false;
            this.lstvwAssumptionsOut.Name = "lstvwAssumptionsOut";
            this.lstvwAssumptionsOut.Size = new System.Drawing.Size(384, 254);
            this.lstvwAssumptionsOut.TabIndex = 1;
            this.lstvwAssumptionsOut.UseCompatibleStateImageBehavior = false;
            this.lstvwAssumptionsOut.View = System.Windows.Forms.View.Details;
            this.lstvwAssumptionsOut.SelectedIndexChanged += new System.EventHandler(this.lstvwAssumptionsOut_SelectedIndexChanged);
            this.lstvwAssumptionsOut.ItemCheck += new System.Windows.Forms.ItemCheckEventHandler(this.lstvwAssumptionsOut_ItemCheck);
            this.lstvwAssumptionsOut.Leave += new System.EventHandler(this.lstvwAssumptionsOut_Leave);
            this.lstvwAssumptionsOut.ColumnClick += new System.Windows.Forms.ColumnClickEventHandler(this.lstvwAssumptionsOut_ColumnClick);
            // 
            // chAssumptionName
            // 
            this.chAssumptionName.Text = "Assumption";
            this.chAssumptionName.Width = 206;
            // 
            // chAssumptionCategory
            // 
            this.chAssumptionCategory.Text = "Category";
            this.chAssumptionCategory.Width = 132;
            // 
            // wzdReportIndicators
            // 
            this.wzdReportIndicators.CancelButtonEnabled = ActiproSoftware.Wizard.WizardButtonEnabledDefault.True;
            this.wzdReportIndicators.Controls.Add(this.btnIndicatorPromote);
            this.wzdReportIndicators.Controls.Add(this.lblIndicatorsOut);
            this.wzdReportIndicators.Controls.Add(this.btnIndicatorUp);
            this.wzdReportIndicators.Controls.Add(this.btnIndicatorDown);
            this.wzdReportIndicators.Controls.Add(this.lstvwIndicatorsOut);
            this.wzdReportIndicators.FinishButtonEnabled = ActiproSoftware.Wizard.WizardButtonEnabledDefault.False;
            this.wzdReportIndicators.FinishButtonVisible = false;
            this.wzdReportIndicators.HelpButtonEnabled = ActiproSoftware.Wizard.WizardButtonEnabledDefault.False;
            this.wzdReportIndicators.HelpButtonVisible = false;
            this.wzdReportIndicators.Location = new System.Drawing.Point(17, 76);
            this.wzdReportIndicators.Name = "wzdReportIndicators";
            this.wzdReportIndicators.PageCaption = "Indicators";
            this.wzdReportIndicators.PageDescription = "Select any additional indicators you want to display.";
            this.wzdReportIndicators.PageTitleBarText = "Indicators";
            this.wzdReportIndicators.Size = new System.Drawing.Size(526, 351);
            this.wzdReportIndicators.TabIndex = 2;
            // 
            // btnIndicatorPromote
            // 
            this.btnIndicatorPromote.Image = ((System.Drawing.Image)(resources.GetObject("btnIndicatorPromote.Image")));
            this.btnIndicatorPromote.Location = new System.Drawing.Point(292, 324);
            this.btnIndicatorPromote.Name = "btnIndicatorPromote";
            this.btnIndicatorPromote.Size = new System.Drawing.Size(28, 28);
            this.btnIndicatorPromote.TabIndex = 4;
            this.btnIndicatorPromote.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnIndicatorPromote.Click += new System.EventHandler(this.btnIndicatorPromote_Click);
            // 
            // lblIndicatorsOut
            // 
            this.lblIndicatorsOut.Location = new System.Drawing.Point(84, 8);
            this.lblIndicatorsOut.Name = "lblIndicatorsOut";
            this.lblIndicatorsOut.Size = new System.Drawing.Size(368, 32);
            this.lblIndicatorsOut.TabIndex = 0;
            this.lblIndicatorsOut.Text = "Place a checkmark next to as many indicators as you wish.  Use the arrow keys to " +
                "change their order.";
            // 
            // btnIndicatorUp
            // 
            this.btnIndicatorUp.Image = ((System.Drawing.Image)(resources.GetObject("btnIndicatorUp.Image")));
            this.btnIndicatorUp.Location = new System.Drawing.Point(220, 324);
            this.btnIndicatorUp.Name = "btnIndicatorUp";
            this.btnIndicatorUp.Size = new System.Drawing.Size(28, 28);
            this.btnIndicatorUp.TabIndex = 2;
            this.btnIndicatorUp.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnIndicatorUp.Click += new System.EventHandler(this.btnIndicatorUp_Click);
            // 
            // btnIndicatorDown
            // 
            this.btnIndicatorDown.Image = ((System.Drawing.Image)(resources.GetObject("btnIndicatorDown.Image")));
            this.btnIndicatorDown.Location = new System.Drawing.Point(256, 324);
            this.btnIndicatorDown.Name = "btnIndicatorDown";
            this.btnIndicatorDown.Size = new System.Drawing.Size(28, 28);
            this.btnIndicatorDown.TabIndex = 3;
            this.btnIndicatorDown.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnIndicatorDown.Click += new System.EventHandler(this.btnIndicatorDown_Click);
            // 
            // lstvwIndicatorsOut
            // 
            this.lstvwIndicatorsOut.BackColor = System.Drawing.SystemColors.Window;
            this.lstvwIndicatorsOut.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.lstvwIndicatorsOut.CheckBoxes = true;
            this.lstvwIndicatorsOut.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.chIndicatorName,
            this.chIndicatorCategory});
            this.lstvwIndicatorsOut.FullRowSelect = true;
            this.lstvwIndicatorsOut.GridLines = true;
            this.lstvwIndicatorsOut.Location = new System.Drawing.Point(84, 40);
            this.lstvwIndicatorsOut.MultiSelect = false;
            this.lstvwIndicatorsOut.Name = "lstvwIndicatorsOut";
            this.lstvwIndicatorsOut.Size = new System.Drawing.Size(368, 276);
            this.lstvwIndicatorsOut.TabIndex = 1;
            this.lstvwIndicatorsOut.UseCompatibleStateImageBehavior = false;
            this.lstvwIndicatorsOut.View = System.Windows.Forms.View.Details;
            this.lstvwIndicatorsOut.SelectedIndexChanged += new System.EventHandler(this.lstvwIndicatorsOut_SelectedIndexChanged);
            this.lstvwIndicatorsOut.ItemCheck += new System.Windows.Forms.ItemCheckEventHandler(this.lstvwIndicatorsOut_ItemCheck);
            this.lstvwIndicatorsOut.Leave += new System.EventHandler(this.lstvwIndicatorsOut_Leave);
            this.lstvwIndicatorsOut.ColumnClick += new System.Windows.Forms.ColumnClickEventHandler(this.lstvwIndicatorsOut_ColumnClick);
            // 
            // chIndicatorName
            // 
            this.chIndicatorName.Text = "Indicator";
            this.chIndicatorName.Width = 206;
            // 
            // chIndicatorCategory
            // 
            this.chIndicatorCategory.Text = "Category";
            this.chIndicatorCategory.Width = 132;
            // 
            // wzdReportCharts
            // 
            this.wzdReportCharts.CancelButtonEnabled = ActiproSoftware.Wizard.WizardButtonEnabledDefault.True;
            this.wzdReportCharts.Controls.Add(this.btnChartPromote);
            this.wzdReportCharts.Controls.Add(this.btnChartUp);
            this.wzdReportCharts.Controls.Add(this.btnChartDown);
            this.wzdReportCharts.Controls.Add(this.lblChartsOut);
            this.wzdReportCharts.Controls.Add(this.lstvwChartsOut);
            this.wzdReportCharts.FinishButtonEnabled = ActiproSoftware.Wizard.WizardButtonEnabledDefault.False;
            this.wzdReportCharts.FinishButtonVisible = false;
            this.wzdReportCharts.HelpButtonEnabled = ActiproSoftware.Wizard.WizardButtonEnabledDefault.False;
            this.wzdReportCharts.HelpButtonVisible = false;
            this.wzdReportCharts.Location = new System.Drawing.Point(17, 76);
            this.wzdReportCharts.Name = "wzdReportCharts";
            this.wzdReportCharts.PageCaption = "Charts";
            this.wzdReportCharts.PageDescription = "Select any additional charts you want to display.";
            this.wzdReportCharts.PageTitleBarText = "Charts";
            this.wzdReportCharts.Size = new System.Drawing.Size(526, 351);
            this.wzdReportCharts.TabIndex = 2;
            // 
            // btnChartPromote
            // 
            this.btnChartPromote.Image = ((System.Drawing.Image)(resources.GetObject("btnChartPromote.Image")));
            this.btnChartPromote.Location = new System.Drawing.Point(292, 324);
            this.btnChartPromote.Name = "btnChartPromote";
            this.btnChartPromote.Size = new System.Drawing.Size(28, 28);
            this.btnChartPromote.TabIndex = 4;
            this.btnChartPromote.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnChartPromote.Click += new System.EventHandler(this.btnChartPromote_Click);
            // 
            // btnChartUp
            // 
            this.btnChartUp.Image = ((System.Drawing.Image)(resources.GetObject("btnChartUp.Image")));
            this.btnChartUp.Location = new System.Drawing.Point(220, 324);
            this.btnChartUp.Name = "btnChartUp";
            this.btnChartUp.Size = new System.Drawing.Size(28, 28);
            this.btnChartUp.TabIndex = 2;
            this.btnChartUp.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnChartUp.Click += new System.EventHandler(this.btnChartUp_Click);
            // 
            // btnChartDown
            // 
            this.btnChartDown.Image = ((System.Drawing.Image)(resources.GetObject("btnChartDown.Image")));
            this.btnChartDown.Location = new System.Drawing.Point(256, 324);
            this.btnChartDown.Name = "btnChartDown";
            this.btnChartDown.Size = new System.Drawing.Size(28, 28);
            this.btnChartDown.TabIndex = 3;
            this.btnChartDown.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            this.btnChartDown.Click += new System.EventHandler(this.btnChartDown_Click);
            // 
            // lblChartsOut
            // 
            this.lblChartsOut.Location = new System.Drawing.Point(128, 8);
            this.lblChartsOut.Name = "lblChartsOut";
            this.lblChartsOut.Size = new System.Drawing.Size(276, 32);
            this.lblChartsOut.TabIndex = 0;
            this.lblChartsOut.Text = "Place a checkmark next to as many charts as you wish.  Use the arrow keys to chan" +
                "ge their order.";
            // 
            // lstvwChartsOut
            // 
            this.lstvwChartsOut.BackColor = System.Drawing.SystemColors.Window;
            this.lstvwChartsOut.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.lstvwChartsOut.CheckBoxes = true;
            this.lstvwChartsOut.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.chChartName});
            this.lstvwChartsOut.FullRowSelect = true;
            this.lstvwChartsOut.GridLines = true;
            this.lstvwChartsOut.Location = new System.Drawing.Point(128, 40);
            this.lstvwChartsOut.MultiSelect = false;
            this.lstvwChartsOut.Name = "lstvwChartsOut";
            this.lstvwChartsOut.Size = new System.Drawing.Size(276, 276);
            this.lstvwChartsOut.TabIndex = 1;
            this.lstvwChartsOut.UseCompatibleStateImageBehavior = false;
            this.lstvwChartsOut.View = System.Windows.Forms.View.Details;
            this.lstvwChartsOut.SelectedIndexChanged += new System.EventHandler(this.lstvwChartsOut_SelectedIndexChanged);
            this.lstvwChartsOut.ItemCheck += new System.Windows.Forms.ItemCheckEventHandler(this.lstvwChartsOut_ItemCheck);
            this.lstvwChartsOut.Leave += new System.EventHandler(this.lstvwChartsOut_Leave);
            this.lstvwChartsOut.ColumnClick += new System.Windows.Forms.ColumnClickEventHandler(this.lstvwChartsOut_ColumnClick);
            // 
            // chChartName
            // 
            this.chChartName.Text = "Chart";
            this.chChartName.Width = 246;
            // 
            // wzdDescriptions
            // 
            this.wzdDescriptions.CancelButtonEnabled = ActiproSoftware.Wizard.WizardButtonEnabledDefault.True;
            this.wzdDescriptions.Controls.Add(this.tabDescriptions);
            this.wzdDescriptions.FinishButtonEnabled = ActiproSoftware.Wizard.WizardButtonEnabledDefault.False;
            this.wzdDescriptions.FinishButtonVisible = false;
            this.wzdDescriptions.HelpButtonEnabled = ActiproSoftware.Wizard.WizardButtonEnabledDefault.False;
            this.wzdDescriptions.HelpButtonVisible = false;
            this.wzdDescriptions.Location = new System.Drawing.Point(17, 76);
            this.wzdDescriptions.Name = "wzdDescriptions";
            this.wzdDescriptions.PageCaption = "Descriptions";
            this.wzdDescriptions.PageDescription = "Add, edit, or change the descriptive language that will accompany your web shots.";
            this.wzdDescriptions.PageTitleBarText = "Descriptions";
            this.wzdDescriptions.Size = new System.Drawing.Size(526, 351);
            this.wzdDescriptions.TabIndex = 2;
            // 
            // tabDescriptions
            // 
            this.tabDescriptions.Controls.Add(this.tpgAnalysis);
            this.tabDescriptions.Controls.Add(this.tpgScenarios);
            this.tabDescriptions.Controls.Add(this.tpgAssumptions);
            this.tabDescriptions.Controls.Add(this.tpgIndicators);
            this.tabDescriptions.Controls.Add(this.tpgCharts);
            this.tabDescriptions.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tabDescriptions.DrawMode = System.Windows.Forms.TabDrawMode.OwnerDrawFixed;
            this.tabDescriptions.Location = new System.Drawing.Point(0, 0);
            this.tabDescriptions.Name = "tabDescriptions";
            this.tabDescriptions.SelectedIndex = 0;
            this.tabDescriptions.Size = new System.Drawing.Size(526, 351);
            this.tabDescriptions.TabIndex = 17;
            // 
            // tpgAnalysis
            // 
            this.tpgAnalysis.AutoScroll = true;
            this.tpgAnalysis.Controls.Add(this.webShots_ElementDescription1);
            this.tpgAnalysis.Location = new System.Drawing.Point(4, 22);
            this.tpgAnalysis.Name = "tpgAnalysis";
            this.tpgAnalysis.Padding = new System.Windows.Forms.Padding(3);
            this.tpgAnalysis.Size = new System.Drawing.Size(526, 329);
            this.tpgAnalysis.TabIndex = 0;
            this.tpgAnalysis.Text = "Analysis";
            this.tpgAnalysis.UseVisualStyleBackColor = true;
            // 
            // webShots_ElementDescription1
            // 
            this.webShots_ElementDescription1.Description = "By default this box uses the text from the associated element description.";
            this.webShots_ElementDescription1.Location = new System.Drawing.Point(6, 22);
            this.webShots_ElementDescription1.Name = "webShots_ElementDescription1";
            this.webShots_ElementDescription1.ReplaceDefaultDescription = false;
            this.webShots_ElementDescription1.Size = new System.Drawing.Size(471, 120);
            this.webShots_ElementDescription1.TabIndex = 0;
            // 
            // tpgScenarios
            // 
            this.tpgScenarios.AutoScroll = true;
            this.tpgScenarios.Location = new System.Drawing.Point(4, 22);
            this.tpgScenarios.Name = "tpgScenarios";
            this.tpgScenarios.Padding = new System.Windows.Forms.Padding(3);
            this.tpgScenarios.Size = new System.Drawing.Size(526, 329);
            this.tpgScenarios.TabIndex = 1;
            this.tpgScenarios.Text = "Scenarios";
            this.tpgScenarios.UseVisualStyleBackColor = true;
            // 
            // tpgAssumptions
            // 
            this.tpgAssumptions.AutoScroll = true;
            this.tpgAssumptions.Location = new System.Drawing.Point(4, 22);
            this.tpgAssumptions.Name = "tpgAssumptions";
            this.tpgAssumptions.Padding = new System.Windows.Forms.Padding(3);
            this.tpgAssumptions.Size = new System.Drawing.Size(526, 329);
            this.tpgAssumptions.TabIndex = 2;
            this.tpgAssumptions.Text = "Assumptions ";
            this.tpgAssumptions.UseVisualStyleBackColor = true;
            // 
            // tpgIndicators
            // 
            this.tpgIndicators.AutoScroll = true;
            this.tpgIndicators.Location = new System.Drawing.Point(4, 22);
            this.tpgIndicators.Name = "tpgIndicators";
            this.tpgIndicators.Padding = new System.Windows.Forms.Padding(3);
            this.tpgIndicators.Size = new System.Drawing.Size(526, 329);
            this.tpgIndicators.TabIndex = 3;
            this.tpgIndicators.Text = "Indicators";
            this.tpgIndicators.UseVisualStyleBackColor = true;
            // 
            // tpgCharts
            // 
            this.tpgCharts.AutoScroll = true;
            this.tpgCharts.Location = new System.Drawing.Point(4, 22);
            this.tpgCharts.Name = "tpgCharts";
            this.tpgCharts.Size = new System.Drawing.Size(526, 329);
            this.tpgCharts.TabIndex = 4;
            this.tpgCharts.Text = "Charts";
            this.tpgCharts.UseVisualStyleBackColor = true;
            // 
            // wzdLink2Reports
            // 
            this.wzdLink2Reports.CancelButtonEnabled = ActiproSoftware.Wizard.WizardButtonEnabledDefault.True;
            this.wzdLink2Reports.Controls.Add(this.pnlLinkToReports);
            this.wzdLink2Reports.Controls.Add(this.rdoNoReportsLink);
            this.wzdLink2Reports.Controls.Add(this.rdoReportsLink);
            this.wzdLink2Reports.FinishButtonEnabled = ActiproSoftware.Wizard.WizardButtonEnabledDefault.False;
            this.wzdLink2Reports.FinishButtonVisible = false;
            this.wzdLink2Reports.HelpButtonEnabled = ActiproSoftware.Wizard.WizardButtonEnabledDefault.False;
            this.wzdLink2Reports.HelpButtonVisible = false;
            this.wzdLink2Reports.Location = new System.Drawing.Point(17, 76);
            this.wzdLink2Reports.Name = "wzdLink2Reports";
            this.wzdLink2Reports.PageCaption = "Link to Reports";
            this.wzdLink2Reports.PageDescription = "If desired, you can link WebShots pages to other reports you have created.";
            this.wzdLink2Reports.PageTitleBarText = "Link to Reports";
            this.wzdLink2Reports.Size = new System.Drawing.Size(526, 351);
            this.wzdLink2Reports.TabIndex = 2;
            // 
            // pnlLinkToReports
            // 
            this.pnlLinkToReports.Controls.Add(this.lblBrowseReportsFolder);
            this.pnlLinkToReports.Controls.Add(this.lblLinkToReports);
            this.pnlLinkToReports.Controls.Add(this.lstvwReports);
            this.pnlLinkToReports.Controls.Add(this.btnBrowseReportsFolder);
            this.pnlLinkToReports.Enabled = false;
            this.pnlLinkToReports.Location = new System.Drawing.Point(36, 76);
            this.pnlLinkToReports.Name = "pnlLinkToReports";
            this.pnlLinkToReports.Size = new System.Drawing.Size(488, 268);
            this.pnlLinkToReports.TabIndex = 2;
            this.pnlLinkToReports.TabStop = true;
            // 
            // lblBrowseReportsFolder
            // 
            this.lblBrowseReportsFolder.Location = new System.Drawing.Point(320, 236);
            this.lblBrowseReportsFolder.Name = "lblBrowseReportsFolder";
            this.lblBrowseReportsFolder.Size = new System.Drawing.Size(160, 28);
            this.lblBrowseReportsFolder.TabIndex = 3;
            this.lblBrowseReportsFolder.Text = "Browse to locate additional reports to add to this list";
            // 
            // lblLinkToReports
            // 
            this.lblLinkToReports.Location = new System.Drawing.Point(8, 8);
            this.lblLinkToReports.Name = "lblLinkToReports";
            this.lblLinkToReports.Size = new System.Drawing.Size(472, 20);
            this.lblLinkToReports.TabIndex = 0;
            this.lblLinkToReports.Text = "Place a checkmark next to the reports that you wish to include in the presentatio" +
                "n:";
            // 
            // lstvwReports
            // 
            this.lstvwReports.BackColor = System.Drawing.SystemColors.Window;
            this.lstvwReports.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.lstvwReports.CheckBoxes = true;
            this.lstvwReports.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.chReport,
            this.chDirectory});
            this.lstvwReports.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lstvwReports.ForeColor = System.Drawing.SystemColors.WindowText;
            this.lstvwReports.FullRowSelect = true;
            this.lstvwReports.GridLines = true;
            this.lstvwReports.Location = new System.Drawing.Point(8, 28);
            this.lstvwReports.MultiSelect = false;
            this.lstvwReports.Name = "lstvwReports";
            this.lstvwReports.Size = new System.Drawing.Size(472, 200);
            this.lstvwReports.TabIndex = 1;
            this.lstvwReports.UseCompatibleStateImageBehavior = false;
            this.lstvwReports.View = System.Windows.Forms.View.Details;
            this.lstvwReports.SelectedIndexChanged += new System.EventHandler(this.lstvwReports_SelectedIndexChanged);
            this.lstvwReports.ItemCheck += new System.Windows.Forms.ItemCheckEventHandler(this.lstvwReports_ItemCheck);
            this.lstvwReports.Leave += new System.EventHandler(this.lstvwReports_Leave);
            this.lstvwReports.ColumnClick += new System.Windows.Forms.ColumnClickEventHandler(this.lstvwReports_ColumnClick);
            // 
            // chReport
            // 
            this.chReport.Text = "Report";
            this.chReport.Width = 254;
            // 
            // chDirectory
            // 
            this.chDirectory.Text = "Directory";
            this.chDirectory.Width = 181;
            // 
            // btnBrowseReportsFolder
            // 
            this.btnBrowseReportsFolder.BackColor = System.Drawing.SystemColors.Control;
            this.btnBrowseReportsFolder.Image = ((System.Drawing.Image)(resources.GetObject("btnBrowseReportsFolder.Image")));
            this.btnBrowseReportsFolder.Location = new System.Drawing.Point(288, 236);
            this.btnBrowseReportsFolder.Name = "btnBrowseReportsFolder";
            this.btnBrowseReportsFolder.Size = new System.Drawing.Size(28, 28);
            this.btnBrowseReportsFolder.TabIndex = 2;
            this.btnBrowseReportsFolder.UseVisualStyleBackColor = false;
            this.btnBrowseReportsFolder.Click += new System.EventHandler(this.btnBrowseReportsFolder_Click);
            // 
            // rdoNoReportsLink
            // 
            this.rdoNoReportsLink.Checked = true;
            this.rdoNoReportsLink.Location = new System.Drawing.Point(28, 12);
            this.rdoNoReportsLink.Name = "rdoNoReportsLink";
            this.rdoNoReportsLink.Size = new System.Drawing.Size(228, 16);
            this.rdoNoReportsLink.TabIndex = 0;
            this.rdoNoReportsLink.TabStop = true;
            this.rdoNoReportsLink.Text = "Do not link to reports.";
            // 
            // rdoReportsLink
            // 
            this.rdoReportsLink.Location = new System.Drawing.Point(28, 44);
            this.rdoReportsLink.Name = "rdoReportsLink";
            this.rdoReportsLink.Size = new System.Drawing.Size(228, 16);
            this.rdoReportsLink.TabIndex = 1;
            this.rdoReportsLink.TabStop = true;
            this.rdoReportsLink.Text = "Link to reports.";
            this.rdoReportsLink.CheckedChanged += new System.EventHandler(this.rdoReportsLink_CheckedChanged);
            // 
            // wzdFinishPage
            // 
            this.wzdFinishPage.CancelButtonEnabled = ActiproSoftware.Wizard.WizardButtonEnabledDefault.True;
            this.wzdFinishPage.Controls.Add(this.cmbMapQuality);
            this.wzdFinishPage.Controls.Add(this.lblMapQuality);
            this.wzdFinishPage.Controls.Add(this.chkbxOpenWebShots);
            this.wzdFinishPage.Controls.Add(this.grpbxLogo);
            this.wzdFinishPage.Controls.Add(this.lblWebShotsAuthor);
            this.wzdFinishPage.Controls.Add(this.lblWebShotsTitle);
            this.wzdFinishPage.Controls.Add(this.txtbxWebShotsAuthor);
            this.wzdFinishPage.Controls.Add(this.txtbxWebShotsTitle);
            this.wzdFinishPage.Controls.Add(this.chkbxIncludeDateTime);
            this.wzdFinishPage.FinishButtonEnabled = ActiproSoftware.Wizard.WizardButtonEnabledDefault.True;
            this.wzdFinishPage.HelpButtonEnabled = ActiproSoftware.Wizard.WizardButtonEnabledDefault.False;
            this.wzdFinishPage.HelpButtonVisible = false;
            this.wzdFinishPage.Location = new System.Drawing.Point(17, 76);
            this.wzdFinishPage.Name = "wzdFinishPage";
            this.wzdFinishPage.NextButtonEnabled = ActiproSoftware.Wizard.WizardButtonEnabledDefault.False;
            this.wzdFinishPage.NextButtonVisible = false;
            this.wzdFinishPage.PageCaption = "Finish";
            this.wzdFinishPage.PageDescription = "Create an indexed folder ready for web publishing.";
            this.wzdFinishPage.PageTitleBarText = "Finish";
            this.wzdFinishPage.Size = new System.Drawing.Size(526, 351);
            this.wzdFinishPage.TabIndex = 2;
            // 
            // cmbMapQuality
            // 
            this.cmbMapQuality.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbMapQuality.FormattingEnabled = true;
            this.cmbMapQuality.Location = new System.Drawing.Point(151, 116);
            this.cmbMapQuality.Name = "cmbMapQuality";
            this.cmbMapQuality.Size = new System.Drawing.Size(204, 21);
            this.cmbMapQuality.TabIndex = 10;
            // 
            // lblMapQuality
            // 
            this.lblMapQuality.AutoSize = true;
            this.lblMapQuality.Location = new System.Drawing.Point(6, 119);
            this.lblMapQuality.Name = "lblMapQuality";
            this.lblMapQuality.Size = new System.Drawing.Size(126, 13);
            this.lblMapQuality.TabIndex = 9;
            this.lblMapQuality.Text = "Output map image quality";
            // 
            // chkbxOpenWebShots
            // 
            this.chkbxOpenWebShots.AutoSize = true;
            this.chkbxOpenWebShots.CheckAlign = System.Drawing.ContentAlignment.TopLeft;
            this.chkbxOpenWebShots.Location = new System.Drawing.Point(9, 87);
            this.chkbxOpenWebShots.Name = "chkbxOpenWebShots";
            this.chkbxOpenWebShots.Size = new System.Drawing.Size(254, 17);
            this.chkbxOpenWebShots.TabIndex = 8;
            this.chkbxOpenWebShots.Text = "open WebShots presentation after wizard closes";
            this.chkbxOpenWebShots.TextAlign = System.Drawing.ContentAlignment.TopLeft;
            // 
            // grpbxLogo
            // 
            this.grpbxLogo.Controls.Add(this.chkAddGraphic);
            this.grpbxLogo.Controls.Add(this.txtbxLogoURL);
            this.grpbxLogo.Controls.Add(this.lblLogoURL);
            this.grpbxLogo.Controls.Add(this.txtbxLogoTitle);
            this.grpbxLogo.Controls.Add(this.lblLogoTitle);
            this.grpbxLogo.Controls.Add(this.picLogo);
            this.grpbxLogo.Controls.Add(this.btnSelectLogo);
            this.grpbxLogo.Location = new System.Drawing.Point(9, 149);
            this.grpbxLogo.Name = "grpbxLogo";
            this.grpbxLogo.Size = new System.Drawing.Size(518, 192);
            this.grpbxLogo.TabIndex = 7;
            this.grpbxLogo.TabStop = false;
            this.grpbxLogo.Text = "WebShots Optional Title Image:";
            // 
            // chkAddGraphic
            // 
            this.chkAddGraphic.AutoSize = true;
            this.chkAddGraphic.Location = new System.Drawing.Point(16, 19);
            this.chkAddGraphic.Name = "chkAddGraphic";
            this.chkAddGraphic.Size = new System.Drawing.Size(234, 17);
            this.chkAddGraphic.TabIndex = 128;
            this.chkAddGraphic.Text = "Add graphic to the top-right of the web page";
            this.chkAddGraphic.UseVisualStyleBackColor = true;
            this.chkAddGraphic.CheckedChanged += new System.EventHandler(this.chkAddGraphic_CheckedChanged);
            // 
            // txtbxLogoURL
            // 
            this.txtbxLogoURL.Location = new System.Drawing.Point(144, 149);
            this.txtbxLogoURL.Name = "txtbxLogoURL";
            this.txtbxLogoURL.Size = new System.Drawing.Size(354, 20);
            this.txtbxLogoURL.TabIndex = 5;
            // 
            // lblLogoURL
            // 
            this.lblLogoURL.Location = new System.Drawing.Point(16, 153);
            this.lblLogoURL.Name = "lblLogoURL";
            this.lblLogoURL.Size = new System.Drawing.Size(128, 29);
            this.lblLogoURL.TabIndex = 4;
            this.lblLogoURL.Text = "URL link accessed by clicking on title image:";
            // 
            // txtbxLogoTitle
            // 
            this.txtbxLogoTitle.Location = new System.Drawing.Point(144, 119);
            this.txtbxLogoTitle.Name = "txtbxLogoTitle";
            this.txtbxLogoTitle.Size = new System.Drawing.Size(354, 20);
            this.txtbxLogoTitle.TabIndex = 3;
            // 
            // lblLogoTitle
            // 
            this.lblLogoTitle.Location = new System.Drawing.Point(16, 119);
            this.lblLogoTitle.Name = "lblLogoTitle";
            this.lblLogoTitle.Size = new System.Drawing.Size(128, 23);
            this.lblLogoTitle.TabIndex = 2;
            this.lblLogoTitle.Text = "Image Title:";
            // 
            // picLogo
            // 
            this.picLogo.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D;
            this.picLogo.Location = new System.Drawing.Point(144, 46);
            this.picLogo.Name = "picLogo";
            this.picLogo.Size = new System.Drawing.Size(167, 63);
            this.picLogo.TabIndex = 127;
            this.picLogo.TabStop = false;
            // 
            // btnSelectLogo
            // 
            this.btnSelectLogo.BackColor = System.Drawing.SystemColors.Control;
            this.btnSelectLogo.Location = new System.Drawing.Point(16, 66);
            this.btnSelectLogo.Name = "btnSelectLogo";
            this.btnSelectLogo.Size = new System.Drawing.Size(122, 23);
            this.btnSelectLogo.TabIndex = 1;
            this.btnSelectLogo.Text = "Select Graphic...";
            this.btnSelectLogo.UseVisualStyleBackColor = false;
            this.btnSelectLogo.Click += new System.EventHandler(this.btnSelectLogo_Click);
            // 
            // lblWebShotsAuthor
            // 
            this.lblWebShotsAuthor.Location = new System.Drawing.Point(6, 28);
            this.lblWebShotsAuthor.Name = "lblWebShotsAuthor";
            this.lblWebShotsAuthor.Size = new System.Drawing.Size(116, 16);
            this.lblWebShotsAuthor.TabIndex = 2;
            this.lblWebShotsAuthor.Text = "Created By:";
            // 
            // lblWebShotsTitle
            // 
            this.lblWebShotsTitle.Location = new System.Drawing.Point(6, 2);
            this.lblWebShotsTitle.Name = "lblWebShotsTitle";
            this.lblWebShotsTitle.Size = new System.Drawing.Size(116, 16);
            this.lblWebShotsTitle.TabIndex = 0;
            this.lblWebShotsTitle.Text = "Title:";
            // 
            // txtbxWebShotsAuthor
            // 
            this.txtbxWebShotsAuthor.Location = new System.Drawing.Point(124, 26);
            this.txtbxWebShotsAuthor.Name = "txtbxWebShotsAuthor";
            this.txtbxWebShotsAuthor.Size = new System.Drawing.Size(400, 20);
            this.txtbxWebShotsAuthor.TabIndex = 3;
            // 
            // txtbxWebShotsTitle
            // 
            this.txtbxWebShotsTitle.Location = new System.Drawing.Point(124, 0);
            this.txtbxWebShotsTitle.Name = "txtbxWebShotsTitle";
            this.txtbxWebShotsTitle.Size = new System.Drawing.Size(400, 20);
            this.txtbxWebShotsTitle.TabIndex = 1;
            this.txtbxWebShotsTitle.TextChanged += new System.EventHandler(this.txtbxWebShotsTitle_TextChanged);
            // 
            // chkbxIncludeDateTime
            // 
            this.chkbxIncludeDateTime.AutoSize = true;
            this.chkbxIncludeDateTime.CheckAlign = System.Drawing.ContentAlignment.TopLeft;
            this.chkbxIncludeDateTime.Location = new System.Drawing.Point(9, 58);
            this.chkbxIncludeDateTime.Name = "chkbxIncludeDateTime";
            this.chkbxIncludeDateTime.Size = new System.Drawing.Size(216, 17);
            this.chkbxIncludeDateTime.TabIndex = 6;
            this.chkbxIncludeDateTime.Text = "include date/time in WebShots summary";
            this.chkbxIncludeDateTime.TextAlign = System.Drawing.ContentAlignment.TopLeft;
            // 
            // WebShotsWizard
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.AutoSize = true;
            this.ClientSize = new System.Drawing.Size(560, 482);
            this.Controls.Add(this.wzdWebShots);
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximumSize = new System.Drawing.Size(576, 520);
            this.MinimumSize = new System.Drawing.Size(576, 520);
            this.Name = "WebShotsWizard";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "WebShots Wizard";
            this.wzdWebShots.ResumeLayout(false);
            this.wzdWebShots.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pctIcon)).EndInit();
            this.wzdWelcomePage.ResumeLayout(false);
            this.grpbxWelcome.ResumeLayout(false);
            this.grpbxWelcomeWarning.ResumeLayout(false);
            this.wzdChooseScenarios.ResumeLayout(false);
            this.wzdChooseAssumptions.ResumeLayout(false);
            this.wzdAffectedComponents.ResumeLayout(false);
            this.grpbxAffectedComp.ResumeLayout(false);
            this.wzdSetValues.ResumeLayout(false);
            this.grpbxScenarioValues.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dgScenarioValues)).EndInit();
            this.grpbxAssumptionProps.ResumeLayout(false);
            this.grpbxDiscreteValues.ResumeLayout(false);
            this.grpbxDiscreteValues.PerformLayout();
            this.wzdChooseWebShots.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dgChooseWebShots)).EndInit();
            this.wzdSlideShowOrder.ResumeLayout(false);
            this.wzdReportAssumptions.ResumeLayout(false);
            this.wzdReportIndicators.ResumeLayout(false);
            this.wzdReportCharts.ResumeLayout(false);
            this.wzdDescriptions.ResumeLayout(false);
            this.tabDescriptions.ResumeLayout(false);
            this.tpgAnalysis.ResumeLayout(false);
            this.wzdLink2Reports.ResumeLayout(false);
            this.pnlLinkToReports.ResumeLayout(false);
            this.wzdFinishPage.ResumeLayout(false);
            this.wzdFinishPage.PerformLayout();
            this.grpbxLogo.ResumeLayout(false);
            this.grpbxLogo.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.picLogo)).EndInit();
            this.ResumeLayout(false);

        }

    }
}
