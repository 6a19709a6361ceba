/*
 * Runs a four-page wizard that writes an allocation formula into an indicator of the analysis
 * taken from the forms manager, or reruns an indicator that already holds one. OnLoad fills the
 * combos. The start page's Next handler checks the new name, loads settings from a chosen
 * indicator, or reruns an allocation and closes. The settings page's Next handler checks the field
 * choices and the budget. Finish calls Apply, which builds the formula text and sets the
 * indicator's execution conditions. The budget combo's picker entries, a one-shot timer and the
 * ComponentAdded handler share the private fields below.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using System.Data;
using ActiproSoftware.Wizard;
using RenmeLix.Utility;
using RenmeLix.Analysis;
using RenmeLix.AnalysisUI;
using RenmeLix.BasicUI;
using MessageBoxButtons = System.Windows.Forms.MessageBoxButtons;
using MessageBoxIcon = System.Windows.Forms.MessageBoxIcon;

namespace RenmeLix.Allocator
{
    public partial class AllocatorWizard : System.Windows.Forms.Form
    {
        /// <summary>
        /// Source of every lookup of indicators, layers, categories and the scheduler. When it is
        /// null, ComponentAdded is not subscribed.
        /// </summary>
        private RenmeLix.Analysis.ICVAnalysis _Analysis = null;
        /// <summary>
        /// Indicator that will receive the formula. The start page sets it for an existing
        /// indicator and clears it for a new one, and Apply creates it. SelectIndicator compares
        /// against it to refuse a self-referencing budget.
        /// </summary>
        private RenmeLix.Analysis.ICVIndicator _Indicator = null;

        /// <summary>
        /// Target combo and text for the deferred write done by SetComboText when ComboTextTimer
        /// ticks.
        /// </summary>
        private ComboBox _Combo = null;
        private string _sComboText = null;
        /// <summary>
        /// Last budget text seen while neither picker entry (index 0 or 1) was selected. It is
        /// restored when a picker dialog is cancelled.
        /// </summary>
        private string _sOldBudget = null;
        private ICVFormsManager _FormsMgr = null;
        /// <summary>
        /// While true, cboBudget_TextChanged leaves lblBudgetUnit alone, so a unit set by a picker
        /// survives the deferred text write. SetComboText resets it.
        /// </summary>
        private bool _bIgnoreComboText = false;
        /// <summary>
        /// Reset to -1 before the new-attribute dialog opens and filled by _Analysis_ComponentAdded
        /// with the index returned by cboResult.Items.Add.
        /// </summary>
        private int _newRsltFldIndx = -1; // used for matching result field to newly-created attribute

        //Keep this value static, for entire session
        private static Guid _PreviousAllocation = new Guid();

        private System.ComponentModel.IContainer components;

        private ActiproSoftware.Wizard.Wizard wzdAllocator;
        internal ActiproSoftware.Wizard.WizardPage wzdStart;
        internal ActiproSoftware.Wizard.WizardPage wzdSettings;
        internal ActiproSoftware.Wizard.WizardPage wzdFinish;
        internal System.Windows.Forms.RadioButton rdoNewIndicator;
        internal System.Windows.Forms.RadioButton rdoExistingIndicator;
        internal System.Windows.Forms.Label Label1;
        internal System.Windows.Forms.Label Label3;
        internal System.Windows.Forms.Label Label2;
        internal System.Windows.Forms.ComboBox cboNewIndicatorCategory;
        internal System.Windows.Forms.TextBox txtNewIndicatorName;
        internal System.Windows.Forms.Label Label4;
        internal System.Windows.Forms.ComboBox cboExistingIndicator;
        internal System.Windows.Forms.ComboBox cboBudget;
        internal System.Windows.Forms.ComboBox cboScore;
        internal System.Windows.Forms.ComboBox cboCapacity;
        internal System.Windows.Forms.ComboBox cboResult;
        internal System.Windows.Forms.Label Label5;
        internal System.Windows.Forms.ComboBox cboLayer;
        internal System.Windows.Forms.Label Label6;
        internal System.Windows.Forms.Label Label7;
        internal System.Windows.Forms.Label Label8;
        internal System.Windows.Forms.Label Label9;
        internal System.Windows.Forms.CheckBox chkRunNow;
        internal System.Windows.Forms.CheckBox chkAutoRun;
        internal System.Windows.Forms.Button btnNewField;
        internal System.Windows.Forms.Timer ComboTextTimer;
        internal System.Windows.Forms.Label Label10;
        internal System.Windows.Forms.Label Label15;
        internal System.Windows.Forms.Label lblBudgetUnit;
        internal System.Windows.Forms.Button btnHelp;
        internal System.Windows.Forms.ToolTip ToolTips;
        internal System.Windows.Forms.Label Label11;
        internal System.Windows.Forms.Label Label12;
        internal System.Windows.Forms.Label Label13;
        internal System.Windows.Forms.Label Label14;
        internal System.Windows.Forms.Label Label16;
        internal System.Windows.Forms.RadioButton rdoRunExisting;
        internal System.Windows.Forms.Label Label17;
        internal System.Windows.Forms.ComboBox cboRunIndicator;
        internal System.Windows.Forms.Panel pnlNewIndicator;
        internal System.Windows.Forms.Panel pnlExistingIndicator;
        internal System.Windows.Forms.Panel pnlRunExisting;
        internal ActiproSoftware.Wizard.WizardPage wzdSettings2;
        internal System.Windows.Forms.LinkLabel lnkHowIsProbDetermined;
        internal System.Windows.Forms.RadioButton rdoRandom;
        internal System.Windows.Forms.RadioButton rdoStandard;
        internal System.Windows.Forms.RadioButton rdoLinear;
        internal System.Windows.Forms.RadioButton rdoExponential;
        internal System.Windows.Forms.GroupBox grpAllocType;
        internal System.Windows.Forms.GroupBox grpProbSettings;

        #region Wizard Stuff

        /// <summary>
        /// Subscribes to ComponentAdded before the controls are built; Dispose removes the same
        /// handler.
        /// </summary>
        public AllocatorWizard(ICVFormsManager formsmgr)
        {
            _FormsMgr = formsmgr;
            _Analysis = (RenmeLix.Analysis.ICVAnalysis)formsmgr.Analysis;

            if (_Analysis != null)
                _Analysis.ComponentAdded += new ComponentAddedEventHandler(_Analysis_ComponentAdded);

            // Initialize must follow InitializeComponent so its icon replaces the one the designer
            // assigned.
            InitializeComponent();
            Initialize();
        }

        protected override void Dispose(bool disposing)
        {
            // A new delegate of the same target and method removes the earlier subscription. This
            // runs whether or not disposing is true.
            if (_Analysis != null)
                _Analysis.ComponentAdded -= new ComponentAddedEventHandler(_Analysis_ComponentAdded);

            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        #region Windows Form Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(AllocatorWizard));
            this.wzdAllocator = new ActiproSoftware.Wizard.Wizard();
            this.btnHelp = new System.Windows.Forms.Button();
            this.wzdStart = new ActiproSoftware.Wizard.WizardPage();
            this.pnlRunExisting = new System.Windows.Forms.Panel();
            this.Label17 = new System.Windows.Forms.Label();
            this.cboRunIndicator = new System.Windows.Forms.ComboBox();
            this.pnlExistingIndicator = new System.Windows.Forms.Panel();
            this.cboExistingIndicator = new System.Windows.Forms.ComboBox();
            this.Label4 = new System.Windows.Forms.Label();
            this.rdoRunExisting = new System.Windows.Forms.RadioButton();
            this.rdoNewIndicator = new System.Windows.Forms.RadioButton();
            this.rdoExistingIndicator = new System.Windows.Forms.RadioButton();
            this.Label1 = new System.Windows.Forms.Label();
            this.pnlNewIndicator = new System.Windows.Forms.Panel();
            this.Label3 = new System.Windows.Forms.Label();
            this.Label2 = new System.Windows.Forms.Label();
            this.cboNewIndicatorCategory = new System.Windows.Forms.ComboBox();
            this.txtNewIndicatorName = new System.Windows.Forms.TextBox();
            this.wzdSettings = new ActiproSoftware.Wizard.WizardPage();
            this.Label16 = new System.Windows.Forms.Label();
            this.Label14 = new System.Windows.Forms.Label();
            this.Label13 = new System.Windows.Forms.Label();
            this.Label12 = new System.Windows.Forms.Label();
            this.Label11 = new System.Windows.Forms.Label();
            this.lblBudgetUnit = new System.Windows.Forms.Label();
            this.btnNewField = new System.Windows.Forms.Button();
            this.Label9 = new System.Windows.Forms.Label();
            this.Label8 = new System.Windows.Forms.Label();
            this.Label7 = new System.Windows.Forms.Label();
            this.Label6 = new System.Windows.Forms.Label();
            this.cboLayer = new System.Windows.Forms.ComboBox();
            this.Label5 = new System.Windows.Forms.Label();
            this.cboResult = new System.Windows.Forms.ComboBox();
            this.cboCapacity = new System.Windows.Forms.ComboBox();
            this.cboScore = new System.Windows.Forms.ComboBox();
            this.cboBudget = new System.Windows.Forms.ComboBox();
            this.wzdSettings2 = new ActiproSoftware.Wizard.WizardPage();
            this.grpAllocType = new System.Windows.Forms.GroupBox();
            this.lnkHowIsProbDetermined = new System.Windows.Forms.LinkLabel();
            this.rdoRandom = new System.Windows.Forms.RadioButton();
            this.rdoStandard = new System.Windows.Forms.RadioButton();
            this.grpProbSettings = new System.Windows.Forms.GroupBox();
            this.rdoExponential = new System.Windows.Forms.RadioButton();
            this.rdoLinear = new System.Windows.Forms.RadioButton();
            this.wzdFinish = new ActiproSoftware.Wizard.WizardPage();
            this.Label10 = new System.Windows.Forms.Label();
            this.chkAutoRun = new System.Windows.Forms.CheckBox();
            this.chkRunNow = new System.Windows.Forms.CheckBox();
            this.Label15 = new System.Windows.Forms.Label();
            this.ComboTextTimer = new System.Windows.Forms.Timer(this.components);
            this.ToolTips = new System.Windows.Forms.ToolTip(this.components);
            ((System.Windows.Forms.Control)(this.wzdAllocator)).SuspendLayout();
            ((System.Windows.Forms.Control)(this.wzdStart)).SuspendLayout();
            this.pnlRunExisting.SuspendLayout();
            this.pnlExistingIndicator.SuspendLayout();
            this.pnlNewIndicator.SuspendLayout();
            ((System.Windows.Forms.Control)(this.wzdSettings)).SuspendLayout();
            ((System.Windows.Forms.Control)(this.wzdSettings2)).SuspendLayout();
            this.grpAllocType.SuspendLayout();
            this.grpProbSettings.SuspendLayout();
            ((System.Windows.Forms.Control)(this.wzdFinish)).SuspendLayout();
            this.SuspendLayout();
            // 
            // wzdAllocator
            // 
            this.wzdAllocator.BackButtonBackColor = System.Drawing.SystemColors.Control;
            this.wzdAllocator.ButtonFlatStyle = System.Windows.Forms.FlatStyle.System;
            this.wzdAllocator.CancelButtonBackColor = System.Drawing.SystemColors.Control;
            ((System.Windows.Forms.Control)(this.wzdAllocator)).CausesValidation = false;
            ((System.Windows.Forms.Control)(this.wzdAllocator)).Controls.Add(this.btnHelp);
            ((System.Windows.Forms.Control)(this.wzdAllocator)).Controls.Add(this.wzdStart);
            ((System.Windows.Forms.Control)(this.wzdAllocator)).Controls.Add(this.wzdSettings);
            ((System.Windows.Forms.Control)(this.wzdAllocator)).Controls.Add(this.wzdSettings2);
            ((System.Windows.Forms.Control)(this.wzdAllocator)).Controls.Add(this.wzdFinish);
            ((System.Windows.Forms.Control)(this.wzdAllocator)).Dock = System.Windows.Forms.DockStyle.Fill;
            this.wzdAllocator.FinishButtonBackColor = System.Drawing.SystemColors.Control;
            this.wzdAllocator.FinishButtonTabIndex = 0;
            this.wzdAllocator.FormAcceptButton = ActiproSoftware.Wizard.WizardAcceptButtonDefault.Finish;
            this.wzdAllocator.FormCancelButton = ActiproSoftware.Wizard.WizardCancelButtonDefault.Cancel;
            this.wzdAllocator.HeaderImage = ((System.Drawing.Image)(resources.GetObject("wzdAllocator.HeaderImage")));
            this.wzdAllocator.HelpButtonBackColor = System.Drawing.SystemColors.Control;
            ((System.Windows.Forms.Control)(this.wzdAllocator)).Location = new System.Drawing.Point(0, 0);
            ((System.Windows.Forms.Control)(this.wzdAllocator)).Name = "wzdAllocator";
            this.wzdAllocator.NextButtonBackColor = System.Drawing.SystemColors.Control;
            this.wzdAllocator.NextButtonTabIndex = 1;
            this.wzdAllocator.PageCaptionFont = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.wzdAllocator.Pages.AddRange(new ActiproSoftware.Wizard.WizardPage[] {
            this.wzdStart,
            this.wzdSettings,
            this.wzdSettings2,
            this.wzdFinish});
            ((System.Windows.Forms.Control)(this.wzdAllocator)).Size = new System.Drawing.Size(538, 392);
            ((System.Windows.Forms.Control)(this.wzdAllocator)).TabIndex = 0;
            this.wzdAllocator.CancelButtonClick += new System.EventHandler(this.wzdAllocator_CancelButtonClick);
            this.wzdAllocator.FinishButtonClick += new System.EventHandler(this.wzdAllocator_FinishButtonClick);
            // 
            // btnHelp
            // 
            this.btnHelp.Anchor = System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left;
            this.btnHelp.Image = ((System.Drawing.Image)(resources.GetObject("btnHelp.Image")));
            this.btnHelp.Location = new System.Drawing.Point(8, 360);
            this.btnHelp.Name = "btnHelp";
            this.btnHelp.Size = new System.Drawing.Size(28, 28);
            this.btnHelp.TabIndex = 16;
            this.btnHelp.Click += new System.EventHandler(this.btnHelp_Click);
            // 
            // wzdStart
            // 
            ((System.Windows.Forms.Control)(this.wzdStart)).Controls.Add(this.pnlRunExisting);
            ((System.Windows.Forms.Control)(this.wzdStart)).Controls.Add(this.pnlExistingIndicator);
            ((System.Windows.Forms.Control)(this.wzdStart)).Controls.Add(this.rdoRunExisting);
            ((System.Windows.Forms.Control)(this.wzdStart)).Controls.Add(this.rdoNewIndicator);
            ((System.Windows.Forms.Control)(this.wzdStart)).Controls.Add(this.rdoExistingIndicator);
            ((System.Windows.Forms.Control)(this.wzdStart)).Controls.Add(this.Label1);
            ((System.Windows.Forms.Control)(this.wzdStart)).Controls.Add(this.pnlNewIndicator);
            this.wzdStart.HelpButtonVisible = false;
            ((System.Windows.Forms.Control)(this.wzdStart)).Location = new System.Drawing.Point(17, 76);
            ((System.Windows.Forms.Control)(this.wzdStart)).Name = "wzdStart";
            this.wzdStart.PageCaption = "Start";
            this.wzdStart.PageDescription = "This wizard will help you set up an indicator formula that will allocate resource" +
                "s to the features in a layer based on their score.";
            ((System.Windows.Forms.Control)(this.wzdStart)).Size = new System.Drawing.Size(504, 261);
            ((System.Windows.Forms.Control)(this.wzdStart)).TabIndex = 13;
            this.wzdStart.NextButtonClick += new ActiproSoftware.Wizard.WizardPageCancelEventHandler(this.wzdStart_NextButtonClick);
            // 
            // pnlRunExisting
            // 
            this.pnlRunExisting.Controls.Add(this.Label17);
            this.pnlRunExisting.Controls.Add(this.cboRunIndicator);
            this.pnlRunExisting.Enabled = false;
            this.pnlRunExisting.Location = new System.Drawing.Point(8, 216);
            this.pnlRunExisting.Name = "pnlRunExisting";
            this.pnlRunExisting.Size = new System.Drawing.Size(296, 32);
            this.pnlRunExisting.TabIndex = 14;
            // 
            // Label17
            // 
            this.Label17.Location = new System.Drawing.Point(4, 4);
            this.Label17.Name = "Label17";
            this.Label17.Size = new System.Drawing.Size(64, 20);
            this.Label17.TabIndex = 3;
            this.Label17.Text = "Indicator";
            this.Label17.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // cboRunIndicator
            // 
            this.cboRunIndicator.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboRunIndicator.Location = new System.Drawing.Point(72, 4);
            this.cboRunIndicator.Name = "cboRunIndicator";
            this.cboRunIndicator.Size = new System.Drawing.Size(212, 21);
            this.cboRunIndicator.TabIndex = 0;
            // 
            // pnlExistingIndicator
            // 
            this.pnlExistingIndicator.Controls.Add(this.cboExistingIndicator);
            this.pnlExistingIndicator.Controls.Add(this.Label4);
            this.pnlExistingIndicator.Enabled = false;
            this.pnlExistingIndicator.Location = new System.Drawing.Point(8, 156);
            this.pnlExistingIndicator.Name = "pnlExistingIndicator";
            this.pnlExistingIndicator.Size = new System.Drawing.Size(296, 32);
            this.pnlExistingIndicator.TabIndex = 13;
            // 
            // cboExistingIndicator
            // 
            this.cboExistingIndicator.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboExistingIndicator.Location = new System.Drawing.Point(72, 4);
            this.cboExistingIndicator.Name = "cboExistingIndicator";
            this.cboExistingIndicator.Size = new System.Drawing.Size(212, 21);
            this.cboExistingIndicator.TabIndex = 0;
            // 
            // Label4
            // 
            this.Label4.Location = new System.Drawing.Point(4, 4);
            this.Label4.Name = "Label4";
            this.Label4.Size = new System.Drawing.Size(64, 20);
            this.Label4.TabIndex = 3;
            this.Label4.Text = "Indicator";
            this.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // rdoRunExisting
            // 
            this.rdoRunExisting.Location = new System.Drawing.Point(8, 192);
            this.rdoRunExisting.Name = "rdoRunExisting";
            this.rdoRunExisting.Size = new System.Drawing.Size(296, 24);
            this.rdoRunExisting.TabIndex = 11;
            this.rdoRunExisting.Text = "Rerun an existing allocation";
            this.rdoRunExisting.CheckedChanged += new System.EventHandler(this.rdoRunExisting_CheckedChanged);
            // 
            // rdoNewIndicator
            // 
            this.rdoNewIndicator.Checked = true;
            this.rdoNewIndicator.Location = new System.Drawing.Point(8, 48);
            this.rdoNewIndicator.Name = "rdoNewIndicator";
            this.rdoNewIndicator.Size = new System.Drawing.Size(296, 24);
            this.rdoNewIndicator.TabIndex = 9;
            this.rdoNewIndicator.TabStop = true;
            this.rdoNewIndicator.Text = "Create a new indicator for this allocation";
            this.rdoNewIndicator.CheckedChanged += new System.EventHandler(this.rdoNewIndicator_CheckedChanged);
            // 
            // rdoExistingIndicator
            // 
            this.rdoExistingIndicator.Location = new System.Drawing.Point(8, 132);
            this.rdoExistingIndicator.Name = "rdoExistingIndicator";
            this.rdoExistingIndicator.Size = new System.Drawing.Size(296, 24);
            this.rdoExistingIndicator.TabIndex = 8;
            this.rdoExistingIndicator.Text = "Use an existing indicator for this allocation";
            this.rdoExistingIndicator.CheckedChanged += new System.EventHandler(this.rdoExistingIndicator_CheckedChanged);
            // 
            // Label1
            // 
            this.Label1.Location = new System.Drawing.Point(8, 4);
            this.Label1.Name = "Label1";
            this.Label1.Size = new System.Drawing.Size(488, 44);
            this.Label1.TabIndex = 5;
            this.Label1.Text = "First, specify an indicator that will contain the formula.  To edit an existing a" +
                "llocation formula, select that indicator and the existing settings will be loade" +
                "d on the next screen.";
            // 
            // pnlNewIndicator
            // 
            this.pnlNewIndicator.Controls.Add(this.Label3);
            this.pnlNewIndicator.Controls.Add(this.Label2);
            this.pnlNewIndicator.Controls.Add(this.cboNewIndicatorCategory);
            this.pnlNewIndicator.Controls.Add(this.txtNewIndicatorName);
            this.pnlNewIndicator.Location = new System.Drawing.Point(8, 72);
            this.pnlNewIndicator.Name = "pnlNewIndicator";
            this.pnlNewIndicator.Size = new System.Drawing.Size(296, 52);
            this.pnlNewIndicator.TabIndex = 12;
            // 
            // Label3
            // 
            this.Label3.Location = new System.Drawing.Point(4, 28);
            this.Label3.Name = "Label3";
            this.Label3.Size = new System.Drawing.Size(64, 20);
            this.Label3.TabIndex = 3;
            this.Label3.Text = "Category";
            this.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // Label2
            // 
            this.Label2.Location = new System.Drawing.Point(4, 4);
            this.Label2.Name = "Label2";
            this.Label2.Size = new System.Drawing.Size(64, 20);
            this.Label2.TabIndex = 2;
            this.Label2.Text = "Name";
            this.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // cboNewIndicatorCategory
            // 
            this.cboNewIndicatorCategory.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboNewIndicatorCategory.Location = new System.Drawing.Point(72, 28);
            this.cboNewIndicatorCategory.Name = "cboNewIndicatorCategory";
            this.cboNewIndicatorCategory.Size = new System.Drawing.Size(212, 21);
            this.cboNewIndicatorCategory.TabIndex = 1;
            // 
            // txtNewIndicatorName
            // 
            this.txtNewIndicatorName.Location = new System.Drawing.Point(72, 4);
            this.txtNewIndicatorName.MaxLength = 50;
            this.txtNewIndicatorName.Name = "txtNewIndicatorName";
            this.txtNewIndicatorName.Size = new System.Drawing.Size(212, 20);
            this.txtNewIndicatorName.TabIndex = 0;
            // 
            // wzdSettings
            // 
            ((System.Windows.Forms.Control)(this.wzdSettings)).Controls.Add(this.Label16);
            ((System.Windows.Forms.Control)(this.wzdSettings)).Controls.Add(this.Label14);
            ((System.Windows.Forms.Control)(this.wzdSettings)).Controls.Add(this.Label13);
            ((System.Windows.Forms.Control)(this.wzdSettings)).Controls.Add(this.Label12);
            ((System.Windows.Forms.Control)(this.wzdSettings)).Controls.Add(this.Label11);
            ((System.Windows.Forms.Control)(this.wzdSettings)).Controls.Add(this.lblBudgetUnit);
            ((System.Windows.Forms.Control)(this.wzdSettings)).Controls.Add(this.btnNewField);
            ((System.Windows.Forms.Control)(this.wzdSettings)).Controls.Add(this.Label9);
            ((System.Windows.Forms.Control)(this.wzdSettings)).Controls.Add(this.Label8);
            ((System.Windows.Forms.Control)(this.wzdSettings)).Controls.Add(this.Label7);
            ((System.Windows.Forms.Control)(this.wzdSettings)).Controls.Add(this.Label6);
            ((System.Windows.Forms.Control)(this.wzdSettings)).Controls.Add(this.cboLayer);
            ((System.Windows.Forms.Control)(this.wzdSettings)).Controls.Add(this.Label5);
            ((System.Windows.Forms.Control)(this.wzdSettings)).Controls.Add(this.cboResult);
            ((System.Windows.Forms.Control)(this.wzdSettings)).Controls.Add(this.cboCapacity);
            ((System.Windows.Forms.Control)(this.wzdSettings)).Controls.Add(this.cboScore);
            ((System.Windows.Forms.Control)(this.wzdSettings)).Controls.Add(this.cboBudget);
            this.wzdSettings.HelpButtonVisible = false;
            ((System.Windows.Forms.Control)(this.wzdSettings)).Location = new System.Drawing.Point(17, 76);
            ((System.Windows.Forms.Control)(this.wzdSettings)).Name = "wzdSettings";
            this.wzdSettings.PageCaption = "Allocation Settings";
            this.wzdSettings.PageDescription = "Choose the allocation supply, demand, target layer and other settings.";
            ((System.Windows.Forms.Control)(this.wzdSettings)).Size = new System.Drawing.Size(504, 261);
            ((System.Windows.Forms.Control)(this.wzdSettings)).TabIndex = 14;
            this.wzdSettings.NextButtonClick += new ActiproSoftware.Wizard.WizardPageCancelEventHandler(this.wzdSettings_NextButtonClick);
            // 
            // Label16
            // 
            this.Label16.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.Label16.Location = new System.Drawing.Point(8, 68);
            this.Label16.Name = "Label16";
            this.Label16.Size = new System.Drawing.Size(56, 20);
            this.Label16.TabIndex = 17;
            this.Label16.Text = "Results";
            this.Label16.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // Label14
            // 
            this.Label14.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.Label14.Location = new System.Drawing.Point(8, 116);
            this.Label14.Name = "Label14";
            this.Label14.Size = new System.Drawing.Size(56, 20);
            this.Label14.TabIndex = 16;
            this.Label14.Text = "Supply";
            this.Label14.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // Label13
            // 
            this.Label13.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.Label13.Location = new System.Drawing.Point(8, 36);
            this.Label13.Name = "Label13";
            this.Label13.Size = new System.Drawing.Size(56, 20);
            this.Label13.TabIndex = 15;
            this.Label13.Text = "Score";
            this.Label13.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // Label12
            // 
            this.Label12.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.Label12.Location = new System.Drawing.Point(8, 4);
            this.Label12.Name = "Label12";
            this.Label12.Size = new System.Drawing.Size(56, 20);
            this.Label12.TabIndex = 14;
            this.Label12.Text = "Layer";
            this.Label12.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // Label11
            // 
            this.Label11.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.Label11.Location = new System.Drawing.Point(8, 148);
            this.Label11.Name = "Label11";
            this.Label11.Size = new System.Drawing.Size(56, 20);
            this.Label11.TabIndex = 13;
            this.Label11.Text = "Demand";
            this.Label11.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lblBudgetUnit
            // 
            this.lblBudgetUnit.Location = new System.Drawing.Point(448, 156);
            this.lblBudgetUnit.Name = "lblBudgetUnit";
            this.lblBudgetUnit.Size = new System.Drawing.Size(56, 23);
            this.lblBudgetUnit.TabIndex = 11;
            this.lblBudgetUnit.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // btnNewField
            // 
            this.btnNewField.Image = ((System.Drawing.Image)(resources.GetObject("btnNewField.Image")));
            this.btnNewField.Location = new System.Drawing.Point(452, 68);
            this.btnNewField.Name = "btnNewField";
            this.btnNewField.Size = new System.Drawing.Size(28, 28);
            this.btnNewField.TabIndex = 10;
            this.ToolTips.SetToolTip(this.btnNewField, "Create new attribute");
            this.btnNewField.Click += new System.EventHandler(this.btnNewField_Click);
            // 
            // Label9
            // 
            this.Label9.Location = new System.Drawing.Point(64, 68);
            this.Label9.Name = "Label9";
            this.Label9.Size = new System.Drawing.Size(232, 44);
            this.Label9.TabIndex = 9;
            this.Label9.Text = "Select the attribute in which the amount of resources allocated to each feature w" +
                "ill be stored.";
            this.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // Label8
            // 
            this.Label8.Location = new System.Drawing.Point(64, 116);
            this.Label8.Name = "Label8";
            this.Label8.Size = new System.Drawing.Size(232, 28);
            this.Label8.TabIndex = 8;
            this.Label8.Text = "Select the attribute that contains the capacity (supply) for each record.";
            this.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // Label7
            // 
            this.Label7.Location = new System.Drawing.Point(64, 36);
            this.Label7.Name = "Label7";
            this.Label7.Size = new System.Drawing.Size(232, 28);
            this.Label7.TabIndex = 7;
            this.Label7.Text = "Select the attribute that contains the desirability score for each record.";
            this.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // Label6
            // 
            this.Label6.Location = new System.Drawing.Point(64, 4);
            this.Label6.Name = "Label6";
            this.Label6.Size = new System.Drawing.Size(232, 28);
            this.Label6.TabIndex = 6;
            this.Label6.Text = "Select the layer to which the resources will be allocated.";
            this.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // cboLayer
            // 
            this.cboLayer.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboLayer.Location = new System.Drawing.Point(296, 4);
            this.cboLayer.Name = "cboLayer";
            this.cboLayer.Size = new System.Drawing.Size(152, 21);
            this.cboLayer.TabIndex = 5;
            this.cboLayer.SelectedIndexChanged += new System.EventHandler(this.cboLayer_SelectedIndexChanged);
            // 
            // Label5
            // 
            this.Label5.Location = new System.Drawing.Point(64, 148);
            this.Label5.Name = "Label5";
            this.Label5.Size = new System.Drawing.Size(232, 44);
            this.Label5.TabIndex = 4;
            this.Label5.Text = "Select the amount of resources to allocate (demand).  Type in a number, or select" +
                " an Indicator or Assumption.";
            this.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // cboResult
            // 
            this.cboResult.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboResult.Location = new System.Drawing.Point(296, 68);
            this.cboResult.Name = "cboResult";
            this.cboResult.Size = new System.Drawing.Size(152, 21);
            this.cboResult.Sorted = true;
            this.cboResult.TabIndex = 3;
            // 
            // cboCapacity
            // 
            this.cboCapacity.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboCapacity.Location = new System.Drawing.Point(296, 116);
            this.cboCapacity.Name = "cboCapacity";
            this.cboCapacity.Size = new System.Drawing.Size(152, 21);
            this.cboCapacity.Sorted = true;
            this.cboCapacity.TabIndex = 2;
            // 
            // cboScore
            // 
            this.cboScore.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboScore.Location = new System.Drawing.Point(296, 36);
            this.cboScore.Name = "cboScore";
            this.cboScore.Size = new System.Drawing.Size(152, 21);
            this.cboScore.Sorted = true;
            this.cboScore.TabIndex = 1;
            // 
            // cboBudget
            // 
            this.cboBudget.Location = new System.Drawing.Point(296, 156);
            this.cboBudget.Name = "cboBudget";
            this.cboBudget.Size = new System.Drawing.Size(152, 21);
            this.cboBudget.TabIndex = 0;
            this.cboBudget.SelectionChangeCommitted += new System.EventHandler(this.cboBudget_SelectionChangeCommitted);
            this.cboBudget.TextChanged += new System.EventHandler(this.cboBudget_TextChanged);
            // 
            // wzdSettings2
            // 
            ((System.Windows.Forms.Control)(this.wzdSettings2)).Controls.Add(this.grpAllocType);
            ((System.Windows.Forms.Control)(this.wzdSettings2)).Controls.Add(this.grpProbSettings);
            this.wzdSettings2.HelpButtonVisible = false;
            ((System.Windows.Forms.Control)(this.wzdSettings2)).Location = new System.Drawing.Point(17, 76);
            ((System.Windows.Forms.Control)(this.wzdSettings2)).Name = "wzdSettings2";
            this.wzdSettings2.PageCaption = "Allocation Type";
            this.wzdSettings2.PageDescription = "Choose the method of allocation.";
            ((System.Windows.Forms.Control)(this.wzdSettings2)).Size = new System.Drawing.Size(504, 261);
            ((System.Windows.Forms.Control)(this.wzdSettings2)).TabIndex = 17;
            // 
            // grpAllocType
            // 
            this.grpAllocType.Controls.Add(this.lnkHowIsProbDetermined);
            this.grpAllocType.Controls.Add(this.rdoRandom);
            this.grpAllocType.Controls.Add(this.rdoStandard);
            this.grpAllocType.Location = new System.Drawing.Point(8, 12);
            this.grpAllocType.Name = "grpAllocType";
            this.grpAllocType.Size = new System.Drawing.Size(484, 92);
            this.grpAllocType.TabIndex = 13;
            this.grpAllocType.TabStop = false;
            this.grpAllocType.Text = "Allocation Type";
            // 
            // lnkHowIsProbDetermined
            // 
            this.lnkHowIsProbDetermined.Location = new System.Drawing.Point(240, 60);
            this.lnkHowIsProbDetermined.Name = "lnkHowIsProbDetermined";
            this.lnkHowIsProbDetermined.Size = new System.Drawing.Size(228, 16);
            this.lnkHowIsProbDetermined.TabIndex = 2;
            this.lnkHowIsProbDetermined.TabStop = true;
            this.lnkHowIsProbDetermined.Text = "How is the probability calculated?";
            this.lnkHowIsProbDetermined.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
            this.lnkHowIsProbDetermined.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.lnkHowIsProbDetermined_LinkClicked);
            // 
            // rdoRandom
            // 
            this.rdoRandom.Location = new System.Drawing.Point(8, 44);
            this.rdoRandom.Name = "rdoRandom";
            this.rdoRandom.Size = new System.Drawing.Size(464, 32);
            this.rdoRandom.TabIndex = 1;
            this.rdoRandom.Text = "Probability Based - score determines the probability that a unit of demand is all" +
                "ocated to a particular feature.";
            this.rdoRandom.CheckedChanged += new System.EventHandler(this.rdoRandom_CheckedChanged);
            // 
            // rdoStandard
            // 
            this.rdoStandard.Checked = true;
            this.rdoStandard.Location = new System.Drawing.Point(8, 12);
            this.rdoStandard.Name = "rdoStandard";
            this.rdoStandard.Size = new System.Drawing.Size(464, 28);
            this.rdoStandard.TabIndex = 0;
            this.rdoStandard.TabStop = true;
            this.rdoStandard.Text = "Strict Order - each feature is filled to capacity in descending order of score.";
            // 
            // grpProbSettings
            // 
            this.grpProbSettings.Controls.Add(this.rdoExponential);
            this.grpProbSettings.Controls.Add(this.rdoLinear);
            this.grpProbSettings.Enabled = false;
            this.grpProbSettings.Location = new System.Drawing.Point(8, 112);
            this.grpProbSettings.Name = "grpProbSettings";
            this.grpProbSettings.Size = new System.Drawing.Size(484, 100);
            this.grpProbSettings.TabIndex = 3;
            this.grpProbSettings.TabStop = false;
            this.grpProbSettings.Text = "Probability Settings";
            // 
            // rdoExponential
            // 
            this.rdoExponential.Location = new System.Drawing.Point(8, 60);
            this.rdoExponential.Name = "rdoExponential";
            this.rdoExponential.Size = new System.Drawing.Size(464, 36);
            this.rdoExponential.TabIndex = 1;
            this.rdoExponential.Text = "Exponential - features with higher scores have a much greater probability of bein" +
                "g used than those with lower scores.";
            // 
            // rdoLinear
            // 
            this.rdoLinear.Checked = true;
            this.rdoLinear.Location = new System.Drawing.Point(8, 20);
            this.rdoLinear.Name = "rdoLinear";
            this.rdoLinear.Size = new System.Drawing.Size(464, 36);
            this.rdoLinear.TabIndex = 0;
            this.rdoLinear.TabStop = true;
            this.rdoLinear.Text = "Linear - the probability of a unit of demand being allocated to a feature is that" +
                " feature\'s score divided by the total score of all features with remaining capac" +
                "ity.";
            // 
            // wzdFinish
            // 
            ((System.Windows.Forms.Control)(this.wzdFinish)).Controls.Add(this.Label10);
            ((System.Windows.Forms.Control)(this.wzdFinish)).Controls.Add(this.chkAutoRun);
            ((System.Windows.Forms.Control)(this.wzdFinish)).Controls.Add(this.chkRunNow);
            ((System.Windows.Forms.Control)(this.wzdFinish)).Controls.Add(this.Label15);
            this.wzdFinish.HelpButtonVisible = false;
            ((System.Windows.Forms.Control)(this.wzdFinish)).Location = new System.Drawing.Point(17, 76);
            ((System.Windows.Forms.Control)(this.wzdFinish)).Name = "wzdFinish";
            this.wzdFinish.NextButtonVisible = false;
            this.wzdFinish.PageCaption = "Finished";
            this.wzdFinish.PageDescription = "";
            ((System.Windows.Forms.Control)(this.wzdFinish)).Size = new System.Drawing.Size(504, 261);
            ((System.Windows.Forms.Control)(this.wzdFinish)).TabIndex = 15;
            // 
            // Label10
            // 
            this.Label10.Location = new System.Drawing.Point(52, 124);
            this.Label10.Name = "Label10";
            this.Label10.Size = new System.Drawing.Size(408, 72);
            this.Label10.TabIndex = 2;
            this.Label10.Text = resources.GetString("Label10.Text");
            // 
            // chkAutoRun
            // 
            this.chkAutoRun.Checked = true;
            this.chkAutoRun.CheckState = System.Windows.Forms.CheckState.Checked;
            this.chkAutoRun.Location = new System.Drawing.Point(24, 100);
            this.chkAutoRun.Name = "chkAutoRun";
            this.chkAutoRun.Size = new System.Drawing.Size(436, 24);
            this.chkAutoRun.TabIndex = 7;
            this.chkAutoRun.Text = "Run this allocation when the input data changes.";
            // 
            // chkRunNow
            // 
            this.chkRunNow.Checked = true;
            this.chkRunNow.CheckState = System.Windows.Forms.CheckState.Checked;
            this.chkRunNow.Location = new System.Drawing.Point(24, 64);
            this.chkRunNow.Name = "chkRunNow";
            this.chkRunNow.Size = new System.Drawing.Size(436, 24);
            this.chkRunNow.TabIndex = 6;
            this.chkRunNow.Text = "Run this allocation now.";
            // 
            // Label15
            // 
            this.Label15.Location = new System.Drawing.Point(8, 8);
            this.Label15.Name = "Label15";
            this.Label15.Size = new System.Drawing.Size(488, 52);
            this.Label15.TabIndex = 18;
            this.Label15.Text = "Your allocation formula is now ready.  If you want to adjust the allocation in th" +
                "e future, run this wizard again.  Manually editing the indicator formula is not " +
                "recommended.";
            // 
            // ComboTextTimer
            // 
            this.ComboTextTimer.Interval = 400;
            this.ComboTextTimer.Tick += new System.EventHandler(this.ComboTextTimer_Tick);
            // 
            // AllocatorWizard
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.AutoSize = true;
            this.ClientSize = new System.Drawing.Size(538, 392);
            this.Controls.Add(this.wzdAllocator);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "AllocatorWizard";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Allocator Wizard";
            ((System.Windows.Forms.Control)(this.wzdAllocator)).ResumeLayout(false);
            ((System.Windows.Forms.Control)(this.wzdAllocator)).PerformLayout();
            ((System.Windows.Forms.Control)(this.wzdStart)).ResumeLayout(false);
            this.pnlRunExisting.ResumeLayout(false);
            this.pnlExistingIndicator.ResumeLayout(false);
            this.pnlNewIndicator.ResumeLayout(false);
            this.pnlNewIndicator.PerformLayout();
            ((System.Windows.Forms.Control)(this.wzdSettings)).ResumeLayout(false);
            ((System.Windows.Forms.Control)(this.wzdSettings2)).ResumeLayout(false);
            this.grpAllocType.ResumeLayout(false);
            this.grpProbSettings.ResumeLayout(false);
            ((System.Windows.Forms.Control)(this.wzdFinish)).ResumeLayout(false);
            this.ResumeLayout(false);

        }
        #endregion

        #endregion

        private ICVAnalysis Analysis
        {
            get
            {
                return _Analysis;
            }
        }

        private void Initialize()
        {
            // Loads the window icon by resource name, overriding the designer's icon.
            this.Icon = RenmeLix.Allocator.Resources.LoadIcon("CV.ico");
        }

        #region Control Interactions

        /// <summary>
        /// Clears the combo and adds each component wrapped with its Name as display text, then
        /// selects the first item. An empty collection leaves SelectedIndex at -1. An item that is
        /// not an ICVAnalysisComponent makes the foreach cast throw InvalidCastException.
        /// </summary>
        private void ListComponents(ICollection items, ComboBox cbo)
        {
            cbo.Items.Clear();

            foreach (RenmeLix.Analysis.ICVAnalysisComponent com in items)
                cbo.Items.Add(new ObjectComboItem(com, com.Name));

            if (cbo.Items.Count > 0)
                cbo.SelectedIndex = 0;
        }

        /// <summary>
        /// Keeps attributes whose type is Double, Integer, Single or SmallInteger, in their
        /// original order; any other type is dropped.
        /// </summary>
        private ICollection GetNumericFields(ICollection fields)
        {
            ArrayList nums = new ArrayList();
            foreach (RenmeLix.Analysis.ICVAttribute att in fields)
            {
                if (att.DataType == ecv_FieldType.Double || att.DataType == ecv_FieldType.Integer || att.DataType == ecv_FieldType.Single || att.DataType == ecv_FieldType.SmallInteger)
                    nums.Add(att);
            }
            return nums;
        }
        /// <summary>
        /// The three start-page radio buttons share one container, so they are mutually exclusive
        /// and each handler enables only its own panel.
        /// </summary>
        private void rdoNewIndicator_CheckedChanged(object sender, System.EventArgs e)
        {
            this.pnlNewIndicator.Enabled = this.rdoNewIndicator.Checked;
        }

        private void rdoExistingIndicator_CheckedChanged(object sender, System.EventArgs e)
        {
            this.pnlExistingIndicator.Enabled = this.rdoExistingIndicator.Checked;
        }

        private void rdoRunExisting_CheckedChanged(object sender, System.EventArgs e)
        {
            this.pnlRunExisting.Enabled = this.rdoRunExisting.Checked;
        }

        /// <summary>
        /// Handles the three start choices. Setting e.Cancel keeps the wizard on this page. The
        /// rerun choice closes the form instead of moving on.
        /// </summary>
        private void wzdStart_NextButtonClick(object sender, ActiproSoftware.Wizard.WizardPageCancelEventArgs e)
        {
            ICVIndicator ind = null;

            //new indicator
            if (this.rdoNewIndicator.Checked)
            {
                string newName = this.txtNewIndicatorName.Text;

                //Check if name is already used
                if (Analysis.Indicators.Contains(newName))
                {
                    System.Windows.Forms.MessageBox.Show("An indicator with the name '" + newName + "' already exists.  Please choose a different name.", "Allocator", MessageBoxButtons.OK, MessageBoxIcon.Stop);
                    txtNewIndicatorName.Text = Analysis.Indicators.GetValidName(newName);
                    e.Cancel = true;
                }
                else if (Analysis.Indicators.GetValidName(newName) != newName)
                {
                    System.Windows.Forms.MessageBox.Show("'" + newName + "' is not a valid indicator name.", "Allocator", MessageBoxButtons.OK, MessageBoxIcon.Stop);
                    txtNewIndicatorName.Text = Analysis.Indicators.GetValidName(newName);
                    e.Cancel = true;
                }
                else
                    Text = "Allocator Wizard - " + newName;

                // Clearing this makes Apply create a fresh indicator. It also makes the
                // existing-indicator branch reload settings if the user goes back and picks one.
                _Indicator = null;
            }
            //existing indicator
            else if (this.rdoExistingIndicator.Checked)
            {
                // cboExistingIndicator is filled only when indicators exist, and the radio button
                // is disabled otherwise.
                ind = (ICVIndicator)((ObjectComboItem)cboExistingIndicator.SelectedItem).Object;

                // Settings are reloaded only when the choice differs from the last accepted one,
                // so Back then Next keeps edits made on later pages.
                if (ind != _Indicator)
                {
                    this._Indicator = ind;
                    // ShowSettings returns false when the formula is not an allocation. Answering
                    // Yes keeps _Indicator, and the later pages keep their current values.
                    if (!ShowSettings(ind))
                    {
                        if (RenmeLix.BasicUI.MessageBox.Show(this, "This indicator is not currently being used for an allocation.  Do you want to use it anyway, and erase the current formula?", "Allocator Wizard", MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.No)
                        {
                            e.Cancel = true;
                            this._Indicator = null;
                        }
                    }
                }

                if (!e.Cancel)
                    Text = "Allocator Wizard - " + ind.Name;
            }
            //run existing allocation
            else if (this.rdoRunExisting.Checked)
            {
                CVSchedule sched = null;
                // Saved so the indicator's own conditions can be put back after the forced run.
                ecv_FormulaExecutionCondition oldCond = 0;

                ind = (ICVIndicator)((ObjectComboItem)this.cboRunIndicator.SelectedItem).Object;

                //Calculate the allocation
                oldCond = ind.FormulaConditions;
                // Temporarily allows an automatic, forced run triggered by a formula change, so
                // scheduling and Update compute the allocation.
                ind.FormulaConditions =
                    ecv_FormulaExecutionCondition.Automatic |
					ecv_FormulaExecutionCondition.Forced |
					ecv_FormulaExecutionCondition.FormulaChanged;
				sched = Analysis.Scheduler.ScheduleElement(ind, Analysis.Scenarios);
                // The analysis-wide condition is Forced only for the duration of Update and is
                // then reset to 0. After that, the indicator's saved conditions are restored.
                Analysis.CurrentExecutionConditions = ecv_FormulaExecutionCondition.Forced;
                Analysis.Scheduler.Update(sched);
				Analysis.CurrentExecutionConditions = 0;
				ind.FormulaConditions = oldCond;



                // Closes without setting DialogResult; the later pages and Apply are skipped.
                Close();
            }
        }

        private void cboLayer_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            RenmeLix.Analysis.ICVLayer lay = null;
            ICollection fields = null;

            // Fires during OnLoad as soon as ListComponents selects the first layer. The three
            // field combos are rebuilt from the same numeric list, so each starts on index 0.
            lay = (ICVLayer)((ObjectComboItem)cboLayer.SelectedItem).Object;
            fields = GetNumericFields(lay.Attributes);

            ListComponents(fields, cboScore);
            ListComponents(fields, cboCapacity);
            ListComponents(fields, cboResult);
        }

        /// <summary>
        /// All three combos hold the same items, sorted the same way, so equal indices mean the
        /// same attribute. A layer with no numeric fields leaves all three at -1 and is rejected
        /// here. Freshly listed combos all sit on index 0 and also fail until two of them are
        /// changed.
        /// </summary>
        private void wzdSettings_NextButtonClick(object sender, ActiproSoftware.Wizard.WizardPageCancelEventArgs e)
        {
            if (cboScore.SelectedIndex == cboCapacity.SelectedIndex
                || cboScore.SelectedIndex == cboResult.SelectedIndex
                || cboCapacity.SelectedIndex == cboResult.SelectedIndex)
            {
                e.Cancel = true;
                RenmeLix.BasicUI.MessageBox.Show(this, "The Score, Capacity and Result fields must be different.", "Allocator Wizard", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
            }
            else
            {
                bool bad = false;

                // Text starting with "[" is a reference token built by SelectAssumption or
                // SelectIndicator and is not parsed. Anything else must parse with the current
                // culture to a number above zero. For example, "0" and "-5" fail the comparison,
                // and "abc" throws and is caught.
                if (!this.cboBudget.Text.StartsWith("["))
                {
                    try
                    {
                        if (double.Parse(cboBudget.Text) <= 0)
                            bad = true;
                    }
                    catch (Exception)
                    {
                        bad = true;
                    }
                }

                if (bad)
                {
                    e.Cancel = true;
                    RenmeLix.BasicUI.MessageBox.Show(this, "'" + cboBudget.Text + "' is not a valid value for the allocation budget.", "Allocator Wizard", MessageBoxButtons.OK, MessageBoxIcon.Stop);
                }
            }
        }

        /// <summary>
        /// Skipping indices 0 and 1 keeps the "Assumption..." and "Indicator..." entries from
        /// overwriting the last real budget. Typing clears the unit label unless a deferred write
        /// is pending.
        /// </summary>
        private void cboBudget_TextChanged(object sender, System.EventArgs e)
        {
            if (cboBudget.SelectedIndex != 0 && cboBudget.SelectedIndex != 1)
                _sOldBudget = cboBudget.Text;

            if (!_bIgnoreComboText)
                lblBudgetUnit.Text = "";
        }

        /// <summary>
        /// Only indices 0 and 1 are picker entries, added in OnLoad. Choosing a stored "[ ... ]"
        /// token needs no action.
        /// </summary>
        private void cboBudget_SelectionChangeCommitted(object sender, System.EventArgs e)
        {
            if (cboBudget.SelectedIndex == 0)
                SelectAssumption();
            else if (cboBudget.SelectedIndex == 1)
                SelectIndicator();
        }

        /// <summary>
        /// The editor is fixed to the current layer and a numeric type. While it is open,
        /// _Analysis_ComponentAdded appends the new attribute to the three field combos and records
        /// its result index. If nothing was recorded, the last item is selected instead.
        /// </summary>
        private void btnNewField_Click(object sender, System.EventArgs e)
        {
            EditCalculatedAttribute edit = new EditCalculatedAttribute(_FormsMgr);
            edit.LayerName = cboLayer.Text;
            edit.Mode = EditElementMode.NewElement;
            edit.AllowLayerChange = false;
            edit.InitialDataType = ecv_NewAttributeDataType.Number;
            edit.AllowDataTypeChange = false;
            _newRsltFldIndx = -1;
            if (edit.ShowDialog() == DialogResult.OK)
            {
                if (_newRsltFldIndx < cboResult.Items.Count && _newRsltFldIndx >= 0)
                    cboResult.SelectedIndex = _newRsltFldIndx;
                else
                    cboResult.SelectedIndex = cboResult.Items.Count - 1;
            }
        }

        /// <summary>
        /// After OK, the "[ Assumption:name ]" token is added to the items once, so it can be
        /// chosen again later. The text is written by the timer after this handler returns, not
        /// here. The unit label is set now and is protected by _bIgnoreComboText. On cancel, the
        /// previous budget is queued for restoration with the flag left false.
        /// </summary>
        private void SelectAssumption()
        {
            RenmeLix.AnalysisUI.SelectAssumption sass = new RenmeLix.AnalysisUI.SelectAssumption(_FormsMgr);
            sass.MultiSelect = false;
            sass.OnlyNumeric = true;

            if (sass.ShowDialog() == DialogResult.OK)
            {
                _bIgnoreComboText = true;
                _sComboText = "[ Assumption:" + sass.AssumptionName + " ]";
                _Combo = cboBudget;
                if (!_Combo.Items.Contains(_sComboText))
                {
                    _Combo.Items.Add(_sComboText);
                }
                ComboTextTimer.Start();
                lblBudgetUnit.Text = sass.GetElement().Units;
            }
            else
            {
                _Combo = cboBudget;
                _sComboText = _sOldBudget;
                ComboTextTimer.Start();
            }
        }

        /// <summary>
        /// Works like SelectAssumption with an "[ Indicator:name ]" token. Choosing the indicator
        /// that holds this formula is refused. For a new indicator _Indicator is null, so that
        /// check cannot match.
        /// </summary>
        private void SelectIndicator()
        {
            RenmeLix.AnalysisUI.SelectIndicator sind = new RenmeLix.AnalysisUI.SelectIndicator(_FormsMgr);
            sind.MultiSelect = false;

            if (sind.ShowDialog() == DialogResult.OK)
            {
                if (sind.GetElement() == _Indicator)
                {
                    System.Windows.Forms.MessageBox.Show("You can't use the indicator '" + sind.IndicatorName + "' because the same indicator contains the current allocation formula.", "Allocator Wizard", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                }
                else
                {
                    _bIgnoreComboText = true;
                    _sComboText = "[ Indicator:" + sind.IndicatorName + " ]";
                    _Combo = cboBudget;
                    if (!_Combo.Items.Contains(_sComboText))
                    {
                        _Combo.Items.Add(_sComboText);
                    }
                    ComboTextTimer.Start();
                    lblBudgetUnit.Text = ((ICVIndicator)sind.GetElement()).Units;
                }

            }
            else
            {
                _Combo = cboBudget;
                _sComboText = _sOldBudget;
                ComboTextTimer.Start();
            }
        }



        #endregion

        /// <summary>
        /// Returns false, keeping the form open, only when creating a new indicator throws.
        /// Otherwise it writes the formula and returns true.
        /// </summary>
        private bool Apply()

        {
            string formulaString = null;
            string layerName = null;

            try
            {
                if (rdoNewIndicator.Checked)
                {
                    _Indicator = Analysis.Indicators.NewIndicator(txtNewIndicatorName.Text, cboNewIndicatorCategory.Text);
                }
            }
            catch (System.Exception e)
            {
                RenmeLix.BasicUI.MessageBox.Show(this, "An error occured while creating the new indicator: " + e.Message, "Optimizer", MessageBoxButtons.OK, MessageBoxIcon.Stop, MessageBoxDefaultButton.Button1, e.StackTrace, 400, true);
                return false;
            }

            formulaString = "";

            layerName = cboLayer.Text;

            // Arguments are budget, result, capacity and score, then the exponential flag. With
            // Strict Order, budget 40, layer Parcels and fields Alloc, Cap and Score, the text
            // after the comment line reads: Allocate ( 40, [ Attribute:Parcels:Alloc ], [
            // Attribute:Parcels:Cap ], [ Attribute:Parcels:Score ], False ). ShowSettings reads
            // these operands back by position.
            formulaString = "' This formula was automatically created by the Allocator Wizard, and should only be changed by using that wizard.  Editing this formula yourself is not recommended." + Environment.NewLine + Environment.NewLine;
            if (rdoStandard.Checked)
                formulaString += "Allocate";
            else
                formulaString += "RandomAllocate";

            formulaString += " ( " + cboBudget.Text + ", ";
            formulaString += "[ Attribute:" + layerName + ":" + cboResult.Text + " ], ";
            formulaString += "[ Attribute:" + layerName + ":" + cboCapacity.Text + " ], ";
            formulaString += "[ Attribute:" + layerName + ":" + cboScore.Text + " ], ";
            // False selects linear probability and True selects exponential. The flag is written
            // for Strict Order as well.
            if (rdoLinear.Checked)
                formulaString += "False )";
            else
                formulaString += "True )";

            // Brackets the formula change with DecisionToolFinish, whose second argument is true
            // when Run Now is unchecked.
            Analysis.DecisionToolStart(AllocatorDecisionTool.ToolName);

            // These conditions govern the SetFormulaString call below: None keeps it from running,
            // and FormulaChanged lets the change trigger it.
            if (!chkRunNow.Checked)
                _Indicator.FormulaConditions = ecv_FormulaExecutionCondition.None;
            else
				_Indicator.FormulaConditions = ecv_FormulaExecutionCondition.FormulaChanged;

            // Clearing an identical formula first means the following call always changes the
            // formula text.
            if (_Indicator.FormulaString == formulaString)
                _Indicator.SetFormulaString("", true);

            _Indicator.SetFormulaString(formulaString, true);

            // After the formula is set, the conditions are switched to their lasting form, with
            // Automatic and Forced added only when auto-run is chosen.
            if (chkAutoRun.Checked)
				_Indicator.FormulaConditions = ecv_FormulaExecutionCondition.Automatic | ecv_FormulaExecutionCondition.Forced | ecv_FormulaExecutionCondition.FormulaChanged;
            else
                _Indicator.FormulaConditions = ecv_FormulaExecutionCondition.FormulaChanged;

            Analysis.DecisionToolFinish(AllocatorDecisionTool.ToolName, !chkRunNow.Checked);
            // Stored in the static field so the next wizard opened this session preselects this
            // indicator.
            _PreviousAllocation = _Indicator.ID;

            return true;
        }

        /// <summary>
        /// Hangs the formula under a temporary CVOpParen parent that carries the "[]lookup" local
        /// variable. The field operands are then executed and their results cast to ICVLookup. The
        /// parent link is removed in finally. The method returns false only for a formula that is
        /// not CVOpAllocateBase; a load error shows a message and still returns true.
        /// </summary>
        private bool ShowSettings(RenmeLix.Analysis.ICVIndicator ind)
        {
            RenmeLix.Analysis.ICVFormula toplev = null;
            RenmeLix.Analysis.ICVFormula form = null;
            RenmeLix.Analysis.ICVFormula op = null;
            RenmeLix.Analysis.ICVLookup field = null;

            toplev = new CVOpParen(Analysis);
            form = ind.Formula;
            form.Parent = toplev;
            toplev.SetLocalVariable("[]lookup", true);

            try
            {
                //standard allocation
                //FAllocate[7/20/2006]( 40, [ Attribute:Local Service and Retail:Restaurants ], [ Attribute:Local Service and Retail:Sit-down Restaurant Capacity ], [ Attribute:Local Service and Retail:Sit-down Restaurant Scor ], False )
                if (form is CVOpAllocateBase)
                {
                    // Layer and score come from the score field, and the other lookups supply only
                    // element names.
                    field = (ICVLookup)form.GetOperand(CVOpAllocateBase.ArgScoreField).Execute();
                    cboLayer.Text = field.LayerName;
                    cboScore.Text = field.ElementName;

                    field = (ICVLookup)form.GetOperand(CVOpAllocateBase.ArgCapField).Execute();
                    cboCapacity.Text = field.ElementName;

                    field = (ICVLookup)form.GetOperand(CVOpAllocateBase.ArgResultField).Execute();
                    cboResult.Text = field.ElementName;

                    // A lookup budget is shown as its formula text, the same "[ ... ]" form the
                    // pickers produce. Any other operand is executed and shown as a number.
                    op = form.GetOperand(CVOpAllocateBase.ArgBudget);
                    if (op is CVOpLookup)
                    {
                        cboBudget.Text = op.FormulaString;
                    }
                    else
                        cboBudget.Text = Convert.ToDouble(op.Execute()).ToString();

                    // Only the Automatic bit decides the auto-run box.
                    if ((ind.FormulaConditions & ecv_FormulaExecutionCondition.Automatic) == ecv_FormulaExecutionCondition.Automatic)
                        chkAutoRun.Checked = true;
                    else
                        chkAutoRun.Checked = false;

                    // The exponential flag is optional. Without it, the probability radio buttons
                    // keep their current state.
                    if (form.Operands.Count > CVOpAllocateBase.ArgRequiredCount)
                    {
                        if (Convert.ToBoolean(form.GetOperand(CVOpAllocateBase.ArgExponential).Execute()))
                            rdoExponential.Checked = true;
                        else
                            rdoLinear.Checked = true;
                    }

                    if (form is CVOpAllocate)
                        rdoStandard.Checked = true;
                    else if (form is CVOpRandomAllocate)
                        rdoRandom.Checked = true;
                }
                else
                {
                    return false;
                }
            }
            catch (System.Exception e)
            {
                RenmeLix.BasicUI.MessageBox.Show(this, "An error occured while loading the allocation settings from the indicator.", "Allocator", MessageBoxButtons.OK, MessageBoxIcon.Stop, MessageBoxDefaultButton.Button1, e.Message + System.Environment.NewLine + System.Environment.NewLine + e.StackTrace, 400, true);
            }
            finally
            {
                form.Parent = null;
            }
            return true;
        }

        /// <summary>
        /// Setting cboLayer's first item here fires cboLayer_SelectedIndexChanged, which fills the
        /// field combos. Indicators whose formula is an allocation go to the rerun list, and every
        /// indicator goes to the existing list. Each list is sorted by name.
        /// </summary>
        protected override void OnLoad(EventArgs e)
        {
            txtNewIndicatorName.Text = Analysis.Indicators.GetValidName("New Allocation");
            ListComponents(Analysis.Categories, cboNewIndicatorCategory);

            ArrayList layers = new ArrayList();
            foreach (RenmeLix.Analysis.ICVLayer lyr in Analysis.Layers)
                layers.Add(lyr);

            layers.Sort(new RenmeLix.Analysis.StringComparer());

            ListComponents(layers,cboLayer);
            ArrayList allocs = new ArrayList();
            ArrayList al = new ArrayList();

            foreach (RenmeLix.Analysis.ICVIndicator ind in Analysis.Indicators)
            {
                if (ind.Formula is CVOpAllocateBase)
                    allocs.Add(ind);

                al.Add(ind);
            }

            allocs.Sort(new RenmeLix.Analysis.StringComparer());
            al.Sort(new RenmeLix.Analysis.StringComparer());

            ListComponents(allocs, cboRunIndicator);
            // An empty list disables the matching radio button, so its handler in
            // wzdStart_NextButtonClick never sees a missing selection.
            if (cboRunIndicator.Items.Count == 0)
                rdoRunExisting.Enabled = false;

            if (Analysis.Indicators.Count == 0)
                rdoExistingIndicator.Enabled = false;
            else
                ListComponents(al, cboExistingIndicator);

            // These entries must stay at indices 0 and 1; cboBudget_TextChanged and
            // cboBudget_SelectionChangeCommitted test those positions.
            cboBudget.Items.Add("Assumption...");
            cboBudget.Items.Add("Indicator...");

            // cboExistingIndicator is a drop-down list, so setting Text selects the item with that
            // name.
            if (!_PreviousAllocation.Equals(Guid.Empty) && Analysis.Indicators.Contains(_PreviousAllocation))
            {
                rdoExistingIndicator.Checked = true;
                cboExistingIndicator.Text = Analysis.Indicators[_PreviousAllocation].Name;
            }
        }

        private void wzdAllocator_CancelButtonClick(object sender, System.EventArgs e)
        {
            DialogResult = DialogResult.Cancel;
            Close();
        }

        private void wzdAllocator_FinishButtonClick(object sender, System.EventArgs e)
        {
            // A failed Apply leaves the wizard open on the finish page.
            if (Apply())
            {
                DialogResult = DialogResult.OK;
                Close();
            }
        }

        private void ComboTextTimer_Tick(object sender, System.EventArgs e)
        {
            // Stopping first makes each Start produce a single tick.
            ComboTextTimer.Stop();
            Invoke(new MethodInvoker(SetComboText));
        }

        private void SetComboText()
        {
            // Writing Text raises cboBudget_TextChanged while the flag is still true, so the unit
            // label is kept.
            _Combo.Text = _sComboText;
            _bIgnoreComboText = false;
        }

        private void _Analysis_ComponentAdded(object sender, RenmeLix.Analysis.ComponentEventArgs e)
        {
            // Only attributes on the layer shown in cboLayer are added. Every combo is sorted, so
            // each Add returns the attribute's sorted position, and that position is recorded for
            // btnNewField_Click.
            if (e.ComponentType == RenmeLix.Analysis.ecv_ComponentType.Attribute)
            {
                RenmeLix.Analysis.ICVAttribute att = e.Attribute;

                if (att.Layer.Name == cboLayer.Text)
                {
                    cboScore.Items.Add(new ObjectComboItem(att, att.Name));
                    cboCapacity.Items.Add(new ObjectComboItem(att, att.Name));
                    _newRsltFldIndx = cboResult.Items.Add(new ObjectComboItem(att, att.Name));
                }
            }
        }

		/// <summary>
		/// Both settings pages share one topic. If no page matches, a null topic is passed on.
		/// </summary>
		private void btnHelp_Click(object sender, System.EventArgs e)
		{
			string whichHelpPage = null;

			if(wzdAllocator.SelectedPage==wzdStart)
			{
				whichHelpPage = "Allocator\\Working_with_the_Allocator_Wizard.htm";
			}
			else if(wzdAllocator.SelectedPage==wzdSettings)
			{
				whichHelpPage = "Allocator\\Setting_up_an_allocator_analysis\\Setting_up_an_allocator_analysis.htm";
			}
			else if(wzdAllocator.SelectedPage==wzdSettings2)
			{
				whichHelpPage = "Allocator\\Setting_up_an_allocator_analysis\\Setting_up_an_allocator_analysis.htm";
			}
			else if(wzdAllocator.SelectedPage==wzdFinish)
			{
				whichHelpPage = "Allocator\\Running_the_Allocator_Wizard.htm";
			}
			OnHelp(whichHelpPage);
		}
		private void OnHelp(string topic)
		{
			CVHtmlHelper.DisplayTopic(topic);
		}

		private void lnkHowIsProbDetermined_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
		{
			OnHelp("Allocator\\Setting_up_an_allocator_analysis\\Using_random_allocation.htm");
		}

		private void rdoRandom_CheckedChanged(object sender, System.EventArgs e)
		{
			// Probability settings apply only to the probability-based type and are enabled with
			// it.
			grpProbSettings.Enabled = rdoRandom.Checked;
		}
	}
}
