/*
 * Hosts a four-page wizard dialog that builds, edits or reruns a linear optimization stored as a
 * Simplex formula on an analysis indicator. The start page picks or creates the indicator. Picking
 * an existing one loads its Simplex settings back into the controls through ShowSettings. The
 * layer and constraints pages gather the objective, the result attribute and a list of Constraint
 * objects that the list view and _Constraints share by reference. On Finish, Apply turns these
 * choices into a formula string, sets it on the indicator with its execution conditions, and
 * remembers the indicator in a static field so the next wizard opens on it.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Resources;
using System.Windows.Forms;
using System.Threading;
using Microsoft.VisualBasic;
using RenmeLix.Utility;
using RenmeLix.Analysis;
using RenmeLix.AnalysisUI;
using RenmeLix.BasicUI;
using ESRI.ArcGIS.Geodatabase;
using MessageBox = System.Windows.Forms.MessageBox;
using MessageBoxButtons = System.Windows.Forms.MessageBoxButtons;
using MessageBoxIcon = System.Windows.Forms.MessageBoxIcon;

namespace Fenberia.Optimizer
{
    /// <summary>
    /// Form that owns the wizard control and all the state gathered across its pages; it is
    /// constructed with a forms manager whose Analysis supplies indicators, layers, categories and
    /// the scheduler.
    /// </summary>
    public class Wizard : System.Windows.Forms.Form
    {
        #region Constructors

        /// <summary>
        /// Subscribes to the analysis's ComponentAdded event so attributes created while the wizard
        /// is open, for example from the New Attribute dialog, show up in the field combos.
        /// </summary>
        public Wizard(ICVFormsManager formsmgr)
        {
            _FormsMgr = formsmgr;
            _Analysis = formsmgr.Analysis;

            if (Analysis != null)
				Analysis.ComponentAdded += new ComponentAddedEventHandler(this._Analysis_ComponentAdded);
            
            InitializeComponent();

            Initialize();

        }

        #endregion


        #region Dispose
        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // The ComponentAdded handler is removed here; otherwise the analysis would keep a
            // reference to this form and keep calling it after it closes.
            if (disposing)
            {
                if (_Analysis != null)
                    _Analysis.ComponentAdded -= new ComponentAddedEventHandler(this._Analysis_ComponentAdded);
                if (components != null)
                    components.Dispose();
            }
            base.Dispose(disposing);
        }
        #endregion


        #region Designer generated code

        private System.ComponentModel.IContainer components;

        //NOTE: The following procedure is required by the Windows Form Designer
        //It can be modified using the Windows Form Designer.
        //Do not modify it using the code editor.
        internal ActiproSoftware.Wizard.Wizard wzdOptimize;
        internal ActiproSoftware.Wizard.WizardPage wzdStart;
        internal ActiproSoftware.Wizard.WizardPage wzdConstraints;
        internal ActiproSoftware.Wizard.WizardPage wzdFinish;
        internal System.Windows.Forms.Label Label1;
        internal ActiproSoftware.Wizard.WizardPage wzdLayer;
        internal System.Windows.Forms.RadioButton rdoNewIndicator;
        internal System.Windows.Forms.RadioButton rdoExistingIndicator;
        internal System.Windows.Forms.ComboBox cboExistingIndicator;
        internal System.Windows.Forms.TextBox txtNewIndicatorName;
        internal System.Windows.Forms.ComboBox cboNewIndicatorCategory;
        internal System.Windows.Forms.Label Label2;
        internal System.Windows.Forms.Label Label3;
        internal System.Windows.Forms.Label Label4;
        internal System.Windows.Forms.CheckBox chkRunNow;
        internal System.Windows.Forms.ComboBox cboLayer;
        internal System.Windows.Forms.ComboBox cboField;
        internal System.Windows.Forms.RadioButton rdoMinimize;
        internal System.Windows.Forms.RadioButton rdoMaximize;
        internal System.Windows.Forms.ComboBox cboResultField;
        internal System.Windows.Forms.Label Label5;
        internal System.Windows.Forms.Label Label6;
        internal System.Windows.Forms.Label Label7;
        internal System.Windows.Forms.ListView lstConstraints;
        internal System.Windows.Forms.ColumnHeader colConstraint;
        internal System.Windows.Forms.GroupBox grpEditConstraint;
        internal System.Windows.Forms.Button btnNewConstraint;
        internal System.Windows.Forms.Button btnRemoveConstraint;
        internal System.Windows.Forms.ComboBox cboConstraintField;
        internal System.Windows.Forms.ComboBox cboConstraintType;
        internal System.Windows.Forms.Label Label8;
        internal System.Windows.Forms.Label Label9;
        internal System.Windows.Forms.Label Label10;
        internal System.Windows.Forms.ComboBox cboConstraintValue;
        internal System.Windows.Forms.Timer ComboTextTimer;
        internal System.Windows.Forms.Label Label11;
        internal System.Windows.Forms.Label Label12;
        internal System.Windows.Forms.Label Label14;
        internal System.Windows.Forms.Label Label15;
        internal System.Windows.Forms.CheckBox chkAutoRun;
        internal System.Windows.Forms.Button btnNewField;
        internal System.Windows.Forms.Label Label17;
        internal System.Windows.Forms.Label Label18;
        internal System.Windows.Forms.Button btnHelp;
        internal System.Windows.Forms.Label Label19;
        internal System.Windows.Forms.ComboBox cboRunIndicator;
        internal System.Windows.Forms.RadioButton rdoRunExisting;
        internal System.Windows.Forms.Panel pnlNewIndicator;
        internal System.Windows.Forms.Panel pnlExistingIndicator;
        internal System.Windows.Forms.Panel pnlRunExisting;
        internal System.Windows.Forms.LinkLabel lnkExecutionTime;
        internal System.Windows.Forms.Button btnAdvanced;
        internal System.Windows.Forms.ToolTip ToolTips;
        internal System.Windows.Forms.PictureBox pctReport;

        /// <summary>
        /// Besides layout, this wires every event handler used below, and the order given to
        /// Pages.AddRange (start, layer, constraints, finish) is the order the wizard walks
        /// through.
        /// </summary>
        [System.Diagnostics.DebuggerStepThrough()]
        private void InitializeComponent()
        {
            components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(Wizard));
            this.wzdOptimize = new ActiproSoftware.Wizard.Wizard();
            this.pctReport = new System.Windows.Forms.PictureBox();
            this.btnHelp = new System.Windows.Forms.Button();
            this.wzdStart = new ActiproSoftware.Wizard.WizardPage();
            this.lnkExecutionTime = new System.Windows.Forms.LinkLabel();
            this.pnlRunExisting = new System.Windows.Forms.Panel();
            this.Label19 = new System.Windows.Forms.Label();
            this.cboRunIndicator = new System.Windows.Forms.ComboBox();
            this.pnlExistingIndicator = new System.Windows.Forms.Panel();
            this.Label4 = new System.Windows.Forms.Label();
            this.cboExistingIndicator = new System.Windows.Forms.ComboBox();
            this.pnlNewIndicator = new System.Windows.Forms.Panel();
            this.txtNewIndicatorName = new System.Windows.Forms.TextBox();
            this.Label3 = new System.Windows.Forms.Label();
            this.Label2 = new System.Windows.Forms.Label();
            this.cboNewIndicatorCategory = new System.Windows.Forms.ComboBox();
            this.rdoRunExisting = new System.Windows.Forms.RadioButton();
            this.Label14 = new System.Windows.Forms.Label();
            this.rdoNewIndicator = new System.Windows.Forms.RadioButton();
            this.rdoExistingIndicator = new System.Windows.Forms.RadioButton();
            this.Label1 = new System.Windows.Forms.Label();
            this.wzdLayer = new ActiproSoftware.Wizard.WizardPage();
            this.btnAdvanced = new System.Windows.Forms.Button();
            this.btnNewField = new System.Windows.Forms.Button();
            this.Label12 = new System.Windows.Forms.Label();
            this.Label7 = new System.Windows.Forms.Label();
            this.Label6 = new System.Windows.Forms.Label();
            this.Label5 = new System.Windows.Forms.Label();
            this.cboResultField = new System.Windows.Forms.ComboBox();
            this.rdoMaximize = new System.Windows.Forms.RadioButton();
            this.rdoMinimize = new System.Windows.Forms.RadioButton();
            this.cboField = new System.Windows.Forms.ComboBox();
            this.cboLayer = new System.Windows.Forms.ComboBox();
            this.wzdConstraints = new ActiproSoftware.Wizard.WizardPage();
            this.Label11 = new System.Windows.Forms.Label();
            this.btnRemoveConstraint = new System.Windows.Forms.Button();
            this.btnNewConstraint = new System.Windows.Forms.Button();
            this.grpEditConstraint = new System.Windows.Forms.GroupBox();
            this.Label18 = new System.Windows.Forms.Label();
            this.cboConstraintValue = new System.Windows.Forms.ComboBox();
            this.Label10 = new System.Windows.Forms.Label();
            this.Label9 = new System.Windows.Forms.Label();
            this.Label8 = new System.Windows.Forms.Label();
            this.cboConstraintType = new System.Windows.Forms.ComboBox();
            this.cboConstraintField = new System.Windows.Forms.ComboBox();
            this.lstConstraints = new System.Windows.Forms.ListView();
            this.colConstraint = new System.Windows.Forms.ColumnHeader();
            this.wzdFinish = new ActiproSoftware.Wizard.WizardPage();
            this.Label17 = new System.Windows.Forms.Label();
            this.chkAutoRun = new System.Windows.Forms.CheckBox();
            this.chkRunNow = new System.Windows.Forms.CheckBox();
            this.Label15 = new System.Windows.Forms.Label();
            this.ComboTextTimer = new System.Windows.Forms.Timer(this.components);
            this.ToolTips = new System.Windows.Forms.ToolTip(this.components);
            this.wzdOptimize.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pctReport)).BeginInit();
            this.wzdStart.SuspendLayout();
            this.pnlRunExisting.SuspendLayout();
            this.pnlExistingIndicator.SuspendLayout();
            this.pnlNewIndicator.SuspendLayout();
            this.wzdLayer.SuspendLayout();
            this.wzdConstraints.SuspendLayout();
            this.grpEditConstraint.SuspendLayout();
            this.wzdFinish.SuspendLayout();
            this.SuspendLayout();
            // 
            // wzdOptimize
            // 
            this.wzdOptimize.BackButtonBackColor = System.Drawing.SystemColors.Control;
            this.wzdOptimize.BackButtonWidth = 100;
            this.wzdOptimize.ButtonFlatStyle = System.Windows.Forms.FlatStyle.System;
            this.wzdOptimize.CancelButtonBackColor = System.Drawing.SystemColors.Control;
            this.wzdOptimize.CancelButtonWidth = 100;
            this.wzdOptimize.CausesValidation = false;
            this.wzdOptimize.Controls.Add(this.pctReport);
            this.wzdOptimize.Controls.Add(this.btnHelp);
            this.wzdOptimize.Controls.Add(this.wzdStart);
            this.wzdOptimize.Controls.Add(this.wzdLayer);
            this.wzdOptimize.Controls.Add(this.wzdConstraints);
            this.wzdOptimize.Controls.Add(this.wzdFinish);
            this.wzdOptimize.Dock = System.Windows.Forms.DockStyle.Fill;
            this.wzdOptimize.FinishButtonBackColor = System.Drawing.SystemColors.Control;
            this.wzdOptimize.FinishButtonWidth = 100;
            this.wzdOptimize.FormAcceptButton = ActiproSoftware.Wizard.WizardAcceptButtonDefault.Next;
            this.wzdOptimize.FormCancelButton = ActiproSoftware.Wizard.WizardCancelButtonDefault.Cancel;
            this.wzdOptimize.HeaderImage = ((System.Drawing.Image)(resources.GetObject("wzdOptimize.HeaderImage")));
            this.wzdOptimize.HelpButtonBackColor = System.Drawing.SystemColors.Control;
            this.wzdOptimize.HelpButtonWidth = 100;
            this.wzdOptimize.Location = new System.Drawing.Point(0, 0);
            this.wzdOptimize.Margin = new System.Windows.Forms.Padding(4);
            this.wzdOptimize.Name = "wzdOptimize";
            this.wzdOptimize.NextButtonBackColor = System.Drawing.SystemColors.Control;
            this.wzdOptimize.NextButtonWidth = 100;
            this.wzdOptimize.PageCaptionFont = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.wzdOptimize.PageCaptionOffset = 60;
            this.wzdOptimize.PageDescriptionOffset = 68;
            this.wzdOptimize.Pages.AddRange(new ActiproSoftware.Wizard.WizardPage[] {
            this.wzdStart,
            this.wzdLayer,
            this.wzdConstraints,
            this.wzdFinish});
            this.wzdOptimize.Size = new System.Drawing.Size(715, 480);
            this.wzdOptimize.TabIndex = 0;
            this.wzdOptimize.AfterPageSelect += new System.EventHandler(this.wzdOptimize_AfterPageSelect);
            this.wzdOptimize.CancelButtonClick += new System.EventHandler(this.wzdOptimize_CancelButtonClick);
            this.wzdOptimize.FinishButtonClick += new System.EventHandler(this.wzdOptimize_FinishButtonClick);
            // 
            // pctReport
            // 
            this.pctReport.Image = ((System.Drawing.Image)(resources.GetObject("pctReport.Image")));
            this.pctReport.Location = new System.Drawing.Point(11, 10);
            this.pctReport.Margin = new System.Windows.Forms.Padding(4);
            this.pctReport.Name = "pctReport";
            this.pctReport.Size = new System.Drawing.Size(43, 39);
            this.pctReport.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pctReport.TabIndex = 28;
            this.pctReport.TabStop = false;
            // 
            // btnHelp
            // 
            this.btnHelp.BackColor = System.Drawing.SystemColors.Control;
            this.btnHelp.Image = ((System.Drawing.Image)(resources.GetObject("btnHelp.Image")));
            this.btnHelp.Location = new System.Drawing.Point(11, 438);
            this.btnHelp.Margin = new System.Windows.Forms.Padding(4);
            this.btnHelp.Name = "btnHelp";
            this.btnHelp.Size = new System.Drawing.Size(37, 34);
            this.btnHelp.TabIndex = 1;
            this.btnHelp.UseVisualStyleBackColor = false;
            this.btnHelp.Click += new System.EventHandler(this.btnHelp_Click);
            // 
            // wzdStart
            // 
            this.wzdStart.Controls.Add(this.lnkExecutionTime);
            this.wzdStart.Controls.Add(this.pnlRunExisting);
            this.wzdStart.Controls.Add(this.pnlExistingIndicator);
            this.wzdStart.Controls.Add(this.pnlNewIndicator);
            this.wzdStart.Controls.Add(this.rdoRunExisting);
            this.wzdStart.Controls.Add(this.Label14);
            this.wzdStart.Controls.Add(this.rdoNewIndicator);
            this.wzdStart.Controls.Add(this.rdoExistingIndicator);
            this.wzdStart.Controls.Add(this.Label1);
            this.wzdStart.HelpButtonVisible = false;
            this.wzdStart.Location = new System.Drawing.Point(17, 90);
            this.wzdStart.Margin = new System.Windows.Forms.Padding(4);
            this.wzdStart.Name = "wzdStart";
            this.wzdStart.PageCaption = "  Start";
            this.wzdStart.PageDescription = "This wizard will help you set up an indicator formula that will find the best se" +
    "t of features, subject to constraints that you specify.";
            this.wzdStart.Size = new System.Drawing.Size(681, 333);
            this.wzdStart.TabIndex = 13;
            this.wzdStart.NextButtonClick += new ActiproSoftware.Wizard.WizardPageCancelEventHandler(this.wzdStart_NextButtonClick);
            // 
            // lnkExecutionTime
            // 
            this.lnkExecutionTime.Location = new System.Drawing.Point(416, 281);
            this.lnkExecutionTime.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.lnkExecutionTime.Name = "lnkExecutionTime";
            this.lnkExecutionTime.Size = new System.Drawing.Size(245, 28);
            this.lnkExecutionTime.TabIndex = 12;
            this.lnkExecutionTime.TabStop = true;
            this.lnkExecutionTime.Text = "Execution time considerations";
            this.lnkExecutionTime.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.lnkExecutionTime_LinkClicked);
            // 
            // pnlRunExisting
            // 
            this.pnlRunExisting.Controls.Add(this.Label19);
            this.pnlRunExisting.Controls.Add(this.cboRunIndicator);
            this.pnlRunExisting.Enabled = false;
            this.pnlRunExisting.Location = new System.Drawing.Point(11, 271);
            this.pnlRunExisting.Margin = new System.Windows.Forms.Padding(4);
            this.pnlRunExisting.Name = "pnlRunExisting";
            this.pnlRunExisting.Size = new System.Drawing.Size(395, 34);
            this.pnlRunExisting.TabIndex = 11;
            // 
            // Label19
            // 
            this.Label19.Location = new System.Drawing.Point(5, 5);
            this.Label19.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.Label19.Name = "Label19";
            this.Label19.Size = new System.Drawing.Size(85, 25);
            this.Label19.TabIndex = 3;
            this.Label19.Text = "Indicator";
            this.Label19.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // cboRunIndicator
            // 
            this.cboRunIndicator.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboRunIndicator.Location = new System.Drawing.Point(96, 5);
            this.cboRunIndicator.Margin = new System.Windows.Forms.Padding(4);
            this.cboRunIndicator.Name = "cboRunIndicator";
            this.cboRunIndicator.Size = new System.Drawing.Size(281, 24);
            this.cboRunIndicator.Sorted = true;
            this.cboRunIndicator.TabIndex = 0;
            // 
            // pnlExistingIndicator
            // 
            this.pnlExistingIndicator.Controls.Add(this.Label4);
            this.pnlExistingIndicator.Controls.Add(this.cboExistingIndicator);
            this.pnlExistingIndicator.Enabled = false;
            this.pnlExistingIndicator.Location = new System.Drawing.Point(11, 197);
            this.pnlExistingIndicator.Margin = new System.Windows.Forms.Padding(4);
            this.pnlExistingIndicator.Name = "pnlExistingIndicator";
            this.pnlExistingIndicator.Size = new System.Drawing.Size(395, 34);
            this.pnlExistingIndicator.TabIndex = 10;
            // 
            // Label4
            // 
            this.Label4.Location = new System.Drawing.Point(5, 5);
            this.Label4.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.Label4.Name = "Label4";
            this.Label4.Size = new System.Drawing.Size(85, 25);
            this.Label4.TabIndex = 3;
            this.Label4.Text = "Indicator";
            this.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // cboExistingIndicator
            // 
            this.cboExistingIndicator.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboExistingIndicator.Location = new System.Drawing.Point(96, 5);
            this.cboExistingIndicator.Margin = new System.Windows.Forms.Padding(4);
            this.cboExistingIndicator.Name = "cboExistingIndicator";
            this.cboExistingIndicator.Size = new System.Drawing.Size(281, 24);
            this.cboExistingIndicator.Sorted = true;
            this.cboExistingIndicator.TabIndex = 0;
            // 
            // pnlNewIndicator
            // 
            this.pnlNewIndicator.Controls.Add(this.txtNewIndicatorName);
            this.pnlNewIndicator.Controls.Add(this.Label3);
            this.pnlNewIndicator.Controls.Add(this.Label2);
            this.pnlNewIndicator.Controls.Add(this.cboNewIndicatorCategory);
            this.pnlNewIndicator.Location = new System.Drawing.Point(11, 94);
            this.pnlNewIndicator.Margin = new System.Windows.Forms.Padding(4);
            this.pnlNewIndicator.Name = "pnlNewIndicator";
            this.pnlNewIndicator.Size = new System.Drawing.Size(395, 64);
            this.pnlNewIndicator.TabIndex = 9;
            // 
            // txtNewIndicatorName
            // 
            this.txtNewIndicatorName.Location = new System.Drawing.Point(91, 5);
            this.txtNewIndicatorName.Margin = new System.Windows.Forms.Padding(4);
            this.txtNewIndicatorName.MaxLength = 50;
            this.txtNewIndicatorName.Name = "txtNewIndicatorName";
            this.txtNewIndicatorName.Size = new System.Drawing.Size(281, 22);
            this.txtNewIndicatorName.TabIndex = 0;
            // 
            // Label3
            // 
            this.Label3.Location = new System.Drawing.Point(5, 34);
            this.Label3.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.Label3.Name = "Label3";
            this.Label3.Size = new System.Drawing.Size(85, 25);
            this.Label3.TabIndex = 3;
            this.Label3.Text = "Category";
            this.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // Label2
            // 
            this.Label2.Location = new System.Drawing.Point(5, 5);
            this.Label2.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.Label2.Name = "Label2";
            this.Label2.Size = new System.Drawing.Size(85, 25);
            this.Label2.TabIndex = 2;
            this.Label2.Text = "Name";
            this.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // cboNewIndicatorCategory
            // 
            this.cboNewIndicatorCategory.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboNewIndicatorCategory.Location = new System.Drawing.Point(91, 34);
            this.cboNewIndicatorCategory.Margin = new System.Windows.Forms.Padding(4);
            this.cboNewIndicatorCategory.Name = "cboNewIndicatorCategory";
            this.cboNewIndicatorCategory.Size = new System.Drawing.Size(281, 24);
            this.cboNewIndicatorCategory.TabIndex = 1;
            // 
            // rdoRunExisting
            // 
            this.rdoRunExisting.Location = new System.Drawing.Point(11, 241);
            this.rdoRunExisting.Margin = new System.Windows.Forms.Padding(4);
            this.rdoRunExisting.Name = "rdoRunExisting";
            this.rdoRunExisting.Size = new System.Drawing.Size(395, 30);
            this.rdoRunExisting.TabIndex = 7;
            this.rdoRunExisting.Text = "Rerun an existing optimization";
            this.rdoRunExisting.CheckedChanged += new System.EventHandler(this.rdoRunExisting_CheckedChanged);
            // 
            // Label14
            // 
            this.Label14.Location = new System.Drawing.Point(416, 108);
            this.Label14.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.Label14.Name = "Label14";
            this.Label14.Size = new System.Drawing.Size(245, 197);
            this.Label14.TabIndex = 6;
            this.Label14.Text = "The time required to perform the optimization increases with the number of recor" +
    "ds.  An optimization with 500 records could take 1 hour or more on slower comput" +
    "ers.";
            // 
            // rdoNewIndicator
            // 
            this.rdoNewIndicator.Checked = true;
            this.rdoNewIndicator.Location = new System.Drawing.Point(11, 64);
            this.rdoNewIndicator.Margin = new System.Windows.Forms.Padding(4);
            this.rdoNewIndicator.Name = "rdoNewIndicator";
            this.rdoNewIndicator.Size = new System.Drawing.Size(395, 30);
            this.rdoNewIndicator.TabIndex = 4;
            this.rdoNewIndicator.TabStop = true;
            this.rdoNewIndicator.Text = "Create a new indicator for this formula";
            this.rdoNewIndicator.CheckedChanged += new System.EventHandler(this.rdoNewIndicator_CheckedChanged);
            // 
            // rdoExistingIndicator
            // 
            this.rdoExistingIndicator.Location = new System.Drawing.Point(11, 167);
            this.rdoExistingIndicator.Margin = new System.Windows.Forms.Padding(4);
            this.rdoExistingIndicator.Name = "rdoExistingIndicator";
            this.rdoExistingIndicator.Size = new System.Drawing.Size(395, 30);
            this.rdoExistingIndicator.TabIndex = 3;
            this.rdoExistingIndicator.Text = "Use an existing indicator for this formula";
            this.rdoExistingIndicator.CheckedChanged += new System.EventHandler(this.rdoExistingIndicator_CheckedChanged);
            // 
            // Label1
            // 
            this.Label1.Location = new System.Drawing.Point(11, 0);
            this.Label1.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.Label1.Name = "Label1";
            this.Label1.Size = new System.Drawing.Size(651, 59);
            this.Label1.TabIndex = 0;
            this.Label1.Text = "First, specify an indicator that will contain the formula.  To edit an existing o" +
    "ptimization, select that indicator and the existing settings will be loaded on " +
    "the next screen.";
            // 
            // wzdLayer
            // 
            this.wzdLayer.Controls.Add(this.btnAdvanced);
            this.wzdLayer.Controls.Add(this.btnNewField);
            this.wzdLayer.Controls.Add(this.Label12);
            this.wzdLayer.Controls.Add(this.Label7);
            this.wzdLayer.Controls.Add(this.Label6);
            this.wzdLayer.Controls.Add(this.Label5);
            this.wzdLayer.Controls.Add(this.cboResultField);
            this.wzdLayer.Controls.Add(this.rdoMaximize);
            this.wzdLayer.Controls.Add(this.rdoMinimize);
            this.wzdLayer.Controls.Add(this.cboField);
            this.wzdLayer.Controls.Add(this.cboLayer);
            this.wzdLayer.HelpButtonVisible = false;
            this.wzdLayer.Location = new System.Drawing.Point(17, 90);
            this.wzdLayer.Margin = new System.Windows.Forms.Padding(4);
            this.wzdLayer.Name = "wzdLayer";
            this.wzdLayer.PageCaption = "  Select Layer and Field to Optimize";
            this.wzdLayer.PageDescription = "";
            this.wzdLayer.Size = new System.Drawing.Size(681, 333);
            this.wzdLayer.TabIndex = 16;
            this.wzdLayer.NextButtonClick += new ActiproSoftware.Wizard.WizardPageCancelEventHandler(this.wzdLayer_NextButtonClick);
            // 
            // btnAdvanced
            // 
            this.btnAdvanced.BackColor = System.Drawing.SystemColors.Control;
            this.btnAdvanced.Location = new System.Drawing.Point(11, 286);
            this.btnAdvanced.Margin = new System.Windows.Forms.Padding(4);
            this.btnAdvanced.Name = "btnAdvanced";
            this.btnAdvanced.Size = new System.Drawing.Size(171, 28);
            this.btnAdvanced.TabIndex = 15;
            this.btnAdvanced.Text = "Advanced Settings...";
            this.btnAdvanced.UseVisualStyleBackColor = false;
            this.btnAdvanced.Click += new System.EventHandler(this.btnAdvanced_Click);
            // 
            // btnNewField
            // 
            this.btnNewField.BackColor = System.Drawing.SystemColors.Control;
            this.btnNewField.Location = new System.Drawing.Point(533, 207);
            this.btnNewField.Margin = new System.Windows.Forms.Padding(4);
            this.btnNewField.Name = "btnNewField";
            this.btnNewField.Size = new System.Drawing.Size(133, 28);
            this.btnNewField.TabIndex = 11;
            this.btnNewField.Text = "New Attribute...";
            this.btnNewField.UseVisualStyleBackColor = false;
            this.btnNewField.Click += new System.EventHandler(this.btnNewField_Click);
            // 
            // Label12
            // 
            this.Label12.Location = new System.Drawing.Point(11, 0);
            this.Label12.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.Label12.Name = "Label12";
            this.Label12.Size = new System.Drawing.Size(651, 69);
            this.Label12.TabIndex = 8;
            this.Label12.Text = resources.GetString("Label12.Text");
            // 
            // Label7
            // 
            this.Label7.Location = new System.Drawing.Point(11, 207);
            this.Label7.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.Label7.Name = "Label7";
            this.Label7.Size = new System.Drawing.Size(181, 25);
            this.Label7.TabIndex = 7;
            this.Label7.Text = "Result Attribute";
            this.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // Label6
            // 
            this.Label6.Location = new System.Drawing.Point(11, 113);
            this.Label6.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.Label6.Name = "Label6";
            this.Label6.Size = new System.Drawing.Size(181, 25);
            this.Label6.TabIndex = 6;
            this.Label6.Text = "Attribute to Optimize";
            this.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // Label5
            // 
            this.Label5.Location = new System.Drawing.Point(11, 74);
            this.Label5.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.Label5.Name = "Label5";
            this.Label5.Size = new System.Drawing.Size(181, 25);
            this.Label5.TabIndex = 5;
            this.Label5.Text = "Layer";
            this.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // cboResultField
            // 
            this.cboResultField.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboResultField.Location = new System.Drawing.Point(192, 207);
            this.cboResultField.Margin = new System.Windows.Forms.Padding(4);
            this.cboResultField.Name = "cboResultField";
            this.cboResultField.Size = new System.Drawing.Size(335, 24);
            this.cboResultField.Sorted = true;
            this.cboResultField.TabIndex = 4;
            // 
            // rdoMaximize
            // 
            this.rdoMaximize.Location = new System.Drawing.Point(192, 143);
            this.rdoMaximize.Margin = new System.Windows.Forms.Padding(4);
            this.rdoMaximize.Name = "rdoMaximize";
            this.rdoMaximize.Size = new System.Drawing.Size(405, 30);
            this.rdoMaximize.TabIndex = 3;
            this.rdoMaximize.Text = "Maximize the weighted sum of this attribute.";
            // 
            // rdoMinimize
            // 
            this.rdoMinimize.Checked = true;
            this.rdoMinimize.Location = new System.Drawing.Point(192, 172);
            this.rdoMinimize.Margin = new System.Windows.Forms.Padding(4);
            this.rdoMinimize.Name = "rdoMinimize";
            this.rdoMinimize.Size = new System.Drawing.Size(405, 30);
            this.rdoMinimize.TabIndex = 2;
            this.rdoMinimize.TabStop = true;
            this.rdoMinimize.Text = "Minimize the weighted sum of this attribute.";
            // 
            // cboField
            // 
            this.cboField.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboField.Location = new System.Drawing.Point(192, 113);
            this.cboField.Margin = new System.Windows.Forms.Padding(4);
            this.cboField.Name = "cboField";
            this.cboField.Size = new System.Drawing.Size(335, 24);
            this.cboField.Sorted = true;
            this.cboField.TabIndex = 1;
            // 
            // cboLayer
            // 
            this.cboLayer.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboLayer.Location = new System.Drawing.Point(192, 74);
            this.cboLayer.Margin = new System.Windows.Forms.Padding(4);
            this.cboLayer.Name = "cboLayer";
            this.cboLayer.Size = new System.Drawing.Size(335, 24);
            this.cboLayer.Sorted = true;
            this.cboLayer.TabIndex = 0;
            this.cboLayer.SelectedIndexChanged += new System.EventHandler(this.cboLayer_SelectedIndexChanged);
            // 
            // wzdConstraints
            // 
            this.wzdConstraints.Controls.Add(this.Label11);
            this.wzdConstraints.Controls.Add(this.btnRemoveConstraint);
            this.wzdConstraints.Controls.Add(this.btnNewConstraint);
            this.wzdConstraints.Controls.Add(this.grpEditConstraint);
            this.wzdConstraints.Controls.Add(this.lstConstraints);
            this.wzdConstraints.HelpButtonVisible = false;
            this.wzdConstraints.Location = new System.Drawing.Point(17, 90);
            this.wzdConstraints.Margin = new System.Windows.Forms.Padding(4);
            this.wzdConstraints.Name = "wzdConstraints";
            this.wzdConstraints.PageCaption = "  Define Optimization Constraints";
            this.wzdConstraints.PageDescription = "";
            this.wzdConstraints.Size = new System.Drawing.Size(681, 333);
            this.wzdConstraints.TabIndex = 14;
            this.wzdConstraints.NextButtonClick += new ActiproSoftware.Wizard.WizardPageCancelEventHandler(this.wzdConstraints_NextButtonClick);
            // 
            // Label11
            // 
            this.Label11.Location = new System.Drawing.Point(11, 0);
            this.Label11.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.Label11.Name = "Label11";
            this.Label11.Size = new System.Drawing.Size(651, 39);
            this.Label11.TabIndex = 9;
            this.Label11.Text = "Add, remove or edit constraints.  A constraint operates on the weighted sum of an" +
    " attribute over all of the records in the optimization.";
            // 
            // btnRemoveConstraint
            // 
            this.btnRemoveConstraint.BackColor = System.Drawing.SystemColors.Control;
            this.btnRemoveConstraint.Enabled = false;
            this.btnRemoveConstraint.Image = ((System.Drawing.Image)(resources.GetObject("btnRemoveConstraint.Image")));
            this.btnRemoveConstraint.Location = new System.Drawing.Point(59, 44);
            this.btnRemoveConstraint.Margin = new System.Windows.Forms.Padding(4);
            this.btnRemoveConstraint.Name = "btnRemoveConstraint";
            this.btnRemoveConstraint.Size = new System.Drawing.Size(37, 34);
            this.btnRemoveConstraint.TabIndex = 3;
            this.ToolTips.SetToolTip(this.btnRemoveConstraint, "Remove the selected constraint");
            this.btnRemoveConstraint.UseVisualStyleBackColor = false;
            this.btnRemoveConstraint.Click += new System.EventHandler(this.btnRemoveConstraint_Click);
            // 
            // btnNewConstraint
            // 
            this.btnNewConstraint.BackColor = System.Drawing.SystemColors.Control;
            this.btnNewConstraint.Image = ((System.Drawing.Image)(resources.GetObject("btnNewConstraint.Image")));
            this.btnNewConstraint.Location = new System.Drawing.Point(16, 44);
            this.btnNewConstraint.Margin = new System.Windows.Forms.Padding(4);
            this.btnNewConstraint.Name = "btnNewConstraint";
            this.btnNewConstraint.Size = new System.Drawing.Size(37, 34);
            this.btnNewConstraint.TabIndex = 2;
            this.ToolTips.SetToolTip(this.btnNewConstraint, "Add new constraint");
            this.btnNewConstraint.UseVisualStyleBackColor = false;
            this.btnNewConstraint.Click += new System.EventHandler(this.btnNewConstraint_Click);
            // 
            // grpEditConstraint
            // 
            this.grpEditConstraint.Controls.Add(this.Label18);
            this.grpEditConstraint.Controls.Add(this.cboConstraintValue);
            this.grpEditConstraint.Controls.Add(this.Label10);
            this.grpEditConstraint.Controls.Add(this.Label9);
            this.grpEditConstraint.Controls.Add(this.Label8);
            this.grpEditConstraint.Controls.Add(this.cboConstraintType);
            this.grpEditConstraint.Controls.Add(this.cboConstraintField);
            this.grpEditConstraint.Enabled = false;
            this.grpEditConstraint.Location = new System.Drawing.Point(11, 187);
            this.grpEditConstraint.Margin = new System.Windows.Forms.Padding(4);
            this.grpEditConstraint.Name = "grpEditConstraint";
            this.grpEditConstraint.Padding = new System.Windows.Forms.Padding(4);
            this.grpEditConstraint.Size = new System.Drawing.Size(651, 128);
            this.grpEditConstraint.TabIndex = 1;
            this.grpEditConstraint.TabStop = false;
            this.grpEditConstraint.Text = "Edit Constraint";
            // 
            // Label18
            // 
            this.Label18.Location = new System.Drawing.Point(309, 84);
            this.Label18.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.Label18.Name = "Label18";
            this.Label18.Size = new System.Drawing.Size(336, 39);
            this.Label18.TabIndex = 12;
            this.Label18.Text = "Type a number or select an assumption or indicator";
            this.Label18.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // cboConstraintValue
            // 
            this.cboConstraintValue.Location = new System.Drawing.Point(91, 94);
            this.cboConstraintValue.Margin = new System.Windows.Forms.Padding(4);
            this.cboConstraintValue.Name = "cboConstraintValue";
            this.cboConstraintValue.Size = new System.Drawing.Size(217, 24);
            this.cboConstraintValue.TabIndex = 11;
            this.cboConstraintValue.SelectionChangeCommitted += new System.EventHandler(this.cboConstraintValue_SelectionChangeCommitted);
            this.cboConstraintValue.TextChanged += new System.EventHandler(this.cboConstraintValue_TextChanged);
            // 
            // Label10
            // 
            this.Label10.Location = new System.Drawing.Point(5, 94);
            this.Label10.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.Label10.Name = "Label10";
            this.Label10.Size = new System.Drawing.Size(85, 25);
            this.Label10.TabIndex = 10;
            this.Label10.Text = "Value";
            this.Label10.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // Label9
            // 
            this.Label9.Location = new System.Drawing.Point(5, 59);
            this.Label9.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.Label9.Name = "Label9";
            this.Label9.Size = new System.Drawing.Size(85, 25);
            this.Label9.TabIndex = 9;
            this.Label9.Text = "Operator";
            this.Label9.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // Label8
            // 
            this.Label8.Location = new System.Drawing.Point(5, 25);
            this.Label8.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.Label8.Name = "Label8";
            this.Label8.Size = new System.Drawing.Size(85, 25);
            this.Label8.TabIndex = 8;
            this.Label8.Text = "Attribute";
            this.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // cboConstraintType
            // 
            this.cboConstraintType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboConstraintType.Items.AddRange(new object[] {
            "<=",
            ">=",
            "="});
            this.cboConstraintType.Location = new System.Drawing.Point(91, 59);
            this.cboConstraintType.Margin = new System.Windows.Forms.Padding(4);
            this.cboConstraintType.Name = "cboConstraintType";
            this.cboConstraintType.Size = new System.Drawing.Size(217, 24);
            this.cboConstraintType.TabIndex = 7;
            this.cboConstraintType.SelectedIndexChanged += new System.EventHandler(this.cboConstraintType_SelectedIndexChanged);
            // 
            // cboConstraintField
            // 
            this.cboConstraintField.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboConstraintField.Location = new System.Drawing.Point(91, 25);
            this.cboConstraintField.Margin = new System.Windows.Forms.Padding(4);
            this.cboConstraintField.Name = "cboConstraintField";
            this.cboConstraintField.Size = new System.Drawing.Size(217, 24);
            this.cboConstraintField.Sorted = true;
            this.cboConstraintField.TabIndex = 5;
            this.cboConstraintField.SelectedIndexChanged += new System.EventHandler(this.cboConstraintField_SelectedIndexChanged);
            // 
            // lstConstraints
            // 
            this.lstConstraints.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.colConstraint});
            this.lstConstraints.FullRowSelect = true;
            this.lstConstraints.GridLines = true;
            this.lstConstraints.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None;
            this.lstConstraints.HideSelection = false;
            this.lstConstraints.Location = new System.Drawing.Point(11, 84);
            this.lstConstraints.Margin = new System.Windows.Forms.Padding(4);
            this.lstConstraints.MultiSelect = false;
            this.lstConstraints.Name = "lstConstraints";
            this.lstConstraints.Size = new System.Drawing.Size(649, 98);
            this.lstConstraints.TabIndex = 0;
            this.lstConstraints.UseCompatibleStateImageBehavior = false;
            this.lstConstraints.View = System.Windows.Forms.View.Details;
            this.lstConstraints.SelectedIndexChanged += new System.EventHandler(this.lstConstraints_SelectedIndexChanged);
            // 
            // colConstraint
            // 
            this.colConstraint.Text = "";
            this.colConstraint.Width = 462;
            // 
            // wzdFinish
            // 
            this.wzdFinish.Controls.Add(this.Label17);
            this.wzdFinish.Controls.Add(this.chkAutoRun);
            this.wzdFinish.Controls.Add(this.chkRunNow);
            this.wzdFinish.Controls.Add(this.Label15);
            this.wzdFinish.HelpButtonVisible = false;
            this.wzdFinish.Location = new System.Drawing.Point(17, 90);
            this.wzdFinish.Margin = new System.Windows.Forms.Padding(4);
            this.wzdFinish.Name = "wzdFinish";
            this.wzdFinish.NextButtonVisible = false;
            this.wzdFinish.PageCaption = "  Finish";
            this.wzdFinish.PageDescription = "";
            this.wzdFinish.Size = new System.Drawing.Size(681, 333);
            this.wzdFinish.TabIndex = 15;
            // 
            // Label17
            // 
            this.Label17.Location = new System.Drawing.Point(43, 138);
            this.Label17.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.Label17.Name = "Label17";
            this.Label17.Size = new System.Drawing.Size(619, 103);
            this.Label17.TabIndex = 19;
            this.Label17.Text = resources.GetString("Label17.Text");
            // 
            // chkAutoRun
            // 
            this.chkAutoRun.Location = new System.Drawing.Point(11, 108);
            this.chkAutoRun.Margin = new System.Windows.Forms.Padding(4);
            this.chkAutoRun.Name = "chkAutoRun";
            this.chkAutoRun.Size = new System.Drawing.Size(651, 30);
            this.chkAutoRun.TabIndex = 18;
            this.chkAutoRun.Text = "Run this optimization when the input data changes.";
            // 
            // chkRunNow
            // 
            this.chkRunNow.Checked = true;
            this.chkRunNow.CheckState = System.Windows.Forms.CheckState.Checked;
            this.chkRunNow.Location = new System.Drawing.Point(11, 64);
            this.chkRunNow.Margin = new System.Windows.Forms.Padding(4);
            this.chkRunNow.Name = "chkRunNow";
            this.chkRunNow.Size = new System.Drawing.Size(651, 30);
            this.chkRunNow.TabIndex = 0;
            this.chkRunNow.Text = "Run this optimization now.";
            // 
            // Label15
            // 
            this.Label15.Location = new System.Drawing.Point(11, 10);
            this.Label15.Margin = new System.Windows.Forms.Padding(4, 0, 4, 0);
            this.Label15.Name = "Label15";
            this.Label15.Size = new System.Drawing.Size(651, 49);
            this.Label15.TabIndex = 17;
            this.Label15.Text = "Your optimization is now ready.  If you want to adjust the optimization in the fu" +
    "ture, run this wizard again.  Manually changing the indicator formula is not re" +
    "commended.";
            // 
            // ComboTextTimer
            // 
            this.ComboTextTimer.Interval = 500;
            this.ComboTextTimer.Tick += new System.EventHandler(this.ComboTextTimer_Tick);
            // 
            // Wizard
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(8F, 16F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.AutoSize = true;
            this.ClientSize = new System.Drawing.Size(715, 480);
            this.Controls.Add(this.wzdOptimize);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.Margin = new System.Windows.Forms.Padding(4);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "Wizard";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Linear Optimizer Wizard";
            this.wzdOptimize.ResumeLayout(false);
            this.wzdOptimize.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pctReport)).EndInit();
            this.wzdStart.ResumeLayout(false);
            this.pnlRunExisting.ResumeLayout(false);
            this.pnlExistingIndicator.ResumeLayout(false);
            this.pnlNewIndicator.ResumeLayout(false);
            this.pnlNewIndicator.PerformLayout();
            this.wzdLayer.ResumeLayout(false);
            this.wzdConstraints.ResumeLayout(false);
            this.grpEditConstraint.ResumeLayout(false);
            this.wzdFinish.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #endregion


        #region Member variables and functions

        /// <summary>
        /// Taken from the forms manager once in the constructor and never replaced; nearly every
        /// handler reads it through the Analysis property.
        /// </summary>
        private ICVAnalysis _Analysis;

        private ICVAnalysis Analysis
        {
            get { return _Analysis; }
        }


        /// <summary>
        /// Indicator being edited; null while the new-indicator option is chosen until Apply
        /// creates it.
        /// </summary>
        private ICVIndicator _Indicator;
        private ICVFormsManager _FormsMgr;
        /// <summary>
        /// Constraints in the order they will be written into the formula; the same objects sit in
        /// the Tag of each list view item, so edits made through the list change these entries too.
        /// </summary>
        private ArrayList _Constraints = new ArrayList();
        /// <summary>
        /// Holds either a number as text or the name of an attribute on the selected layer; Apply
        /// writes a numeric value literally and otherwise as an attribute reference, so the default
        /// "1" becomes a literal 1.
        /// </summary>
        private string _MaxWeight = "1";
        /// <summary>
        /// Text waiting to be placed into _Combo by ComboTextTimer_Tick after an assumption or
        /// indicator is picked.
        /// </summary>
        private string _sComboText;
        private ComboBox _Combo;
        /// <summary>
        /// Static, so it survives between wizard instances; OnLoad uses it to reopen the last
        /// indicator that Apply wrote to.
        /// </summary>
        static Guid _PreviousOpt = Guid.Empty;

        #endregion


        #region Helper classes

        /// <summary>
        /// Stores a constraint on optimization settings.
        /// </summary>
        private class Constraint
        {
            /// <summary>
            /// Operator is one of Equal, GreaterEqual or LessEqual; the limit is either the numeric
            /// Value or, when Element is non-empty, a bracketed reference such as an assumption or
            /// indicator.
            /// </summary>
            public ICVAttribute Field;
            public ecv_ConstraintType Operator;
            public double Value;
            public string Element;

            /// <summary>
            /// Numeric limit; Element stays null, which ToString and Apply treat as "use Value".
            /// </summary>
            public Constraint(ICVAttribute Field, ecv_ConstraintType Operator, double Value)
            {
                this.Field = Field;
                this.Operator = Operator;
                this.Value = Value;
            }

            /// <summary>
            /// Reference limit; Value stays 0 and Element is the bracketed text written verbatim
            /// into the formula.
            /// </summary>
            public Constraint(ICVAttribute Field, ecv_ConstraintType Operator, string Element)
            {
                this.Field = Field;
                this.Operator = Operator;
                this.Element = Element;
            }

            /// <summary>
            /// Builds the list and description text, for example a GreaterEqual constraint on Area
            /// with Value 0 gives "Total Area &gt;= 0".
            /// </summary>
            public override string ToString()
            {
                string s = null;
                s = "Total " + Field.Name + " ";
                switch (Operator)
                {
                    case ecv_ConstraintType.Equal:
                        s = s + "=";
                        break;
                    case ecv_ConstraintType.GreaterEqual:
                        s = s + ">=";
                        break;
                    case ecv_ConstraintType.LessEqual:
                        s = s + "<=";
                        break;
                }

                // An empty or null Element means the numeric Value is shown.
                if ((Element == "" | Element == null))
                {
                    s = s + " " + Value.ToString();
                }
                else if (Element.StartsWith("[") & Element.EndsWith("]"))
                {
                    s = s + " " + Element;
                }
                else
                {
                    // The whole text is replaced rather than appended to, so the list shows only
                    // the error for this constraint.
                    s = "Error: '" + Element + "' is not a valid constraint value.";
                }

                return s;
            }
        }

        #endregion


        #region Helper Functions

        /// <summary>
        /// Runs after InitializeComponent, so the offsets and images set here replace the designer
        /// values of 60 and 68 and its resource images.
        /// </summary>
        private void Initialize()
        {
            this.BackColor = CVResourceLoader.GetColor("formbg");
			this.Icon = CVResourceLoader.LoadIcon("CV.ico");
			

            wzdOptimize.PageCaptionOffset = 45;
            wzdOptimize.PageDescriptionOffset = 51;
            wzdOptimize.HeaderImage = OPResourceLoader.LoadBitmap("45x45.gif");
            pctReport.Image = OPResourceLoader.LoadBitmap("Optimizer.gif");
            pctReport.Visible = true;
            // The picture sits on the wizard control above the pages; it is brought to front again
            // after each page change by wzdOptimize_AfterPageSelect.
            pctReport.BringToFront();

        }


        /// <summary>
        /// Replaces the combo's items with one ObjectComboItem per component, shown by name;
        /// selecting index 0 raises SelectedIndexChanged, which for cboLayer fills the attribute
        /// combos.
        /// </summary>
        private void ListComponents(ICollection items, System.Windows.Forms.ComboBox cbo)
        {
            cbo.Items.Clear();

            foreach (ICVAnalysisComponent obj in items)
                cbo.Items.Add(new ObjectComboItem(obj, obj.Name));

            // An empty collection leaves the combo with no selection, which later handlers that
            // read SelectedItem depend on the caller to avoid.
            if (cbo.Items.Count > 0)
                cbo.SelectedIndex = 0;
        }


        /// <summary>
        /// Keeps only Double, Integer, Single and SmallInteger attributes, since the objective,
        /// result and constraints are all numeric sums; input order is kept.
        /// </summary>
        private ICollection GetNumericFields(ICollection fields)
        {
            var a = new ArrayList();

            foreach (ICVAttribute fld in fields)
                if (fld.DataType == ecv_FieldType.Double | fld.DataType == ecv_FieldType.Integer | fld.DataType == ecv_FieldType.Single | fld.DataType == ecv_FieldType.SmallInteger)
                    a.Add(fld);

            return a;
        }


        /// <summary>
        /// Requires cboLayer to have a selection; with none, the cast yields null and reading
        /// Object throws.
        /// </summary>
        private ICVLayer SelectedLayer
        {
            get
            {
                return (ICVLayer)(((ObjectComboItem)cboLayer.SelectedItem).Object);
            }
        }


        private void rdoNewIndicator_CheckedChanged(object sender, System.EventArgs e)
        {
            pnlNewIndicator.Enabled = rdoNewIndicator.Checked;
        }


        private void rdoExistingIndicator_CheckedChanged(object sender, System.EventArgs e)
        {
            pnlExistingIndicator.Enabled = rdoExistingIndicator.Checked;
        }


        private void rdoRunExisting_CheckedChanged(object sender, System.EventArgs e)
        {
            pnlRunExisting.Enabled = rdoRunExisting.Checked;
        }


        /// <summary>
        /// Validates the start page choice; setting e.Cancel keeps the wizard on this page.
        /// </summary>
        private void wzdStart_NextButtonClick(object sender, ActiproSoftware.Wizard.WizardPageCancelEventArgs e)
        {
            ICVIndicator ind = null;

            //If the new indicator is selected, check that the name is unique and valid
            if (rdoNewIndicator.Checked)
            {
                string sname = txtNewIndicatorName.Text;
                // A taken name is replaced with the suggestion from GetValidName so the user can
                // accept it on the next click.
                if (Analysis.Indicators.Contains(sname))
                {
                    MessageBox.Show("An indicator with the name '" + sname + "' already exists.  Please choose a different name.", "Optimizer", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    txtNewIndicatorName.Text = Analysis.Indicators.GetValidName(sname);
                    e.Cancel = true;
                }
                else if (Analysis.Indicators.GetValidName(sname) != sname)
                {
                    MessageBox.Show("'" + sname + "' is not a valid indicator name.", "Optimizer", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    txtNewIndicatorName.Text = Analysis.Indicators.GetValidName(sname);
                    e.Cancel = true;
                }
                else
                {
                    this.Text = "Linear Optimizer Wizard - " + sname;
                }

                // Any previously loaded indicator is dropped, so choosing an existing indicator
                // afterwards will load its settings again.
                ind = null;
                _Indicator = null;

            }

            else if (rdoExistingIndicator.Checked)
            {
                ind = (ICVIndicator)(((ObjectComboItem)cboExistingIndicator.SelectedItem).Object);
                // Settings are loaded only when the chosen indicator changes, so going Back and
                // Next again does not overwrite edits already made on later pages.
                if (ind != _Indicator)
                {
                    _Indicator = ind;
                    ShowSettings(ind);
                }

                this.Text = "Linear Optimizer Wizard - " + ind.Name;
            }

            else if (rdoRunExisting.Checked)
            {
                CVSchedule dep = null;
                ecv_FormulaExecutionCondition savecon = 0;
                ind = (ICVIndicator)(((ObjectComboItem)cboRunIndicator.SelectedItem).Object);

                // The indicator's own conditions are saved, widened to all three flags so the
                // scheduler will run it, and restored once the update has finished.
                savecon = ind.FormulaConditions;
                ind.FormulaConditions = ecv_FormulaExecutionCondition.Automatic | ecv_FormulaExecutionCondition.FormulaChanged | ecv_FormulaExecutionCondition.Forced;
                dep = Analysis.Scheduler.ScheduleElement(ind, Analysis.Scenarios);

                // The analysis-wide condition is set to Forced only for this one update and reset
                // to 0 straight after.
                Analysis.CurrentExecutionConditions = ecv_FormulaExecutionCondition.Forced;
                Analysis.Scheduler.Update(dep);
                Analysis.CurrentExecutionConditions = 0;
                ind.FormulaConditions = savecon;

                // The rerun option ends the wizard here without visiting the other pages or
                // calling Apply.
                this.Close();
            }
        }


        /// <summary>
        /// Repopulates the objective, result and constraint attribute combos with the numeric
        /// attributes of the new layer; existing constraints keep the attributes they already hold.
        /// </summary>
        private void cboLayer_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            ICVLayer lyr = null;
            ICollection flds = null;
            lyr = SelectedLayer;
            flds = GetNumericFields(lyr.Attributes);
            ListComponents(flds, cboField);
            ListComponents(flds, cboResultField);
            ListComponents(flds, cboConstraintField);
        }


        /// <summary>
        /// Blocks Next when any two of objective attribute, result attribute and max weight share a
        /// name; a numeric max weight such as "1" cannot match an attribute name from the list.
        /// </summary>
        private void wzdLayer_NextButtonClick(object sender, ActiproSoftware.Wizard.WizardPageCancelEventArgs e)
        {
            if (_MaxWeight == cboField.Text)
            {
                MessageBox.Show("Attribute to maximize and maximum weight attribute must be different.", "Optimizer Wizard", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                e.Cancel = true;
                return;
            }

            if (_MaxWeight == cboResultField.Text)
            {
                MessageBox.Show("Result attribute and maximum weight attribute must be different.", "Optimizer Wizard", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                e.Cancel = true;
                return;
            }

            if (cboField.Text == cboResultField.Text)
            {
                MessageBox.Show("Attribute to optimize and result attribute must be different.", "Optimizer Wizard", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                e.Cancel = true;
                return;
            }
        }


        /// <summary>
        /// Opens the calculated attribute editor locked to the current layer and to a number type,
        /// then selects the attribute it created in the result combo.
        /// </summary>
        private void btnNewField_Click(object sender, System.EventArgs e)
        {
            var ca = new EditCalculatedAttribute(_FormsMgr)
            {
                LayerName = cboLayer.Text,
                Mode = EditElementMode.NewElement,
                AllowLayerChange = false,
                InitialDataType = ecv_NewAttributeDataType.Number,
                AllowDataTypeChange = false
            };

            // A snapshot of the current items; when the editor adds an attribute,
            // _Analysis_ComponentAdded appends it to the combo, so the first item not in the
            // snapshot is the new one.
            var before = new ArrayList(cboResultField.Items);

            if (ca.ShowDialog() == DialogResult.OK)
            {
                foreach (object item in cboResultField.Items)
                {
                    if (!before.Contains(item))
                    {
                        cboResultField.SelectedItem = item;
                        break;
                    }
                }
            }
        }


        /// <summary>
        /// The advanced dialog edits only the max weight; it is given the current value and the
        /// selected layer and its result is kept only on OK.
        /// </summary>
        private void btnAdvanced_Click(object sender, System.EventArgs e)
        {
            var dlg = new AdvancedSettings(SelectedLayer) {MaxWeight = _MaxWeight};
            if (dlg.ShowDialog() == DialogResult.OK)
                _MaxWeight = dlg.MaxWeight;
        }


        /// <summary>
        /// New constraints go both into _Constraints and into the list view, and selecting the new
        /// item opens it for editing through lstConstraints_SelectedIndexChanged.
        /// </summary>
        private void btnNewConstraint_Click(object sender, System.EventArgs e)
        {
            Constraint con = null;
            // A new constraint starts as ">= 0" on the first constraint attribute, so nothing is
            // added until a layer with at least one numeric attribute is selected.
            if (cboConstraintField.Items.Count == 0)
                return;
            con = new Constraint((ICVAttribute)((ObjectComboItem)cboConstraintField.Items[0]).Object, ecv_ConstraintType.GreaterEqual, 0d);

            _Constraints.Add(con);

            var item = lstConstraints.Items.Add(con.ToString());
            item.Tag = con;
            item.Selected = true;
        }


        /// <summary>
        /// Removes the selected constraint from both _Constraints and the list, keeping the two in
        /// step.
        /// </summary>
        private void btnRemoveConstraint_Click(object sender, System.EventArgs e)
        {
            ListViewItem li = null;

            if (lstConstraints.SelectedItems.Count > 0)
            {
                li = lstConstraints.SelectedItems[0];
                _Constraints.Remove(li.Tag);
                lstConstraints.Items.Remove(li);

                // Selecting the first remaining item keeps the editor enabled; with none left, the
                // editing controls are turned off.
                if (lstConstraints.Items.Count > 0)
                {
                    lstConstraints.Items[0].Selected = true;
                }
                else
                {
                    btnRemoveConstraint.Enabled = false;
                    grpEditConstraint.Enabled = false;
                }
            }

        }


        /// <summary>
        /// Writes the chosen attribute into the selected constraint and refreshes its list text;
        /// this also runs when ShowConstraint sets the combo, rewriting the same value.
        /// </summary>
        private void cboConstraintField_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            ListViewItem li = null;
            Constraint con = null;

            con = CurrentConstraint();
            li = CurrentItem();

            if (con != null)
            {
                con.Field = (ICVAttribute)(((ObjectComboItem)cboConstraintField.SelectedItem).Object);
                li.Text = con.ToString();
            }
        }


        /// <summary>
        /// Maps the operator text from the combo back to the enum; any other text leaves the
        /// operator unchanged.
        /// </summary>
        private void cboConstraintType_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            ListViewItem li = null;
            Constraint con = null;

            con = CurrentConstraint();
            li = CurrentItem();

            if (con != null)
            {
                switch (cboConstraintType.Text)
                {
                    case "<=":
                        con.Operator = ecv_ConstraintType.LessEqual;
                        break;
                    case ">=":
                        con.Operator = ecv_ConstraintType.GreaterEqual;
                        break;
                    case "=":
                        con.Operator = ecv_ConstraintType.Equal;
                        break;
                }

                li.Text = con.ToString();
            }
        }


        /// <summary>
        /// Runs on every keystroke and on programmatic text changes, keeping the selected
        /// constraint in step with the value box.
        /// </summary>
        private void cboConstraintValue_TextChanged(object sender, System.EventArgs e)
        {
            Constraint con = null;
            ListViewItem li = null;
            string val = null;

            con = CurrentConstraint();
            li = CurrentItem();

            if (con != null)
            {
                try
                {
                    // A number switches the constraint to numeric mode by clearing Element, for
                    // example typing "100" gives "Total Area >= 100".
                    con.Value = double.Parse(cboConstraintValue.Text);
                    con.Element = "";
                    li.Text = con.ToString();
                }
                catch (Exception)
                {
                    // Text that is neither a number nor bracketed, such as "Assumption..." or a
                    // partly typed value, leaves the constraint unchanged.
                    val = cboConstraintValue.Text;
                    if (val.StartsWith("[") & val.EndsWith("]"))
                    {
                        con.Element = val;
                        li.Text = con.ToString();
                    }
                }
            }
        }


        /// <summary>
        /// Index 1 and 2 are the "Assumption..." and "Indicator..." entries that ShowConstraint
        /// adds after the current value at index 0.
        /// </summary>
        private void cboConstraintValue_SelectionChangeCommitted(object sender, System.EventArgs e)
        {
            if (CurrentConstraint() != null)
            {
                if (cboConstraintValue.SelectedIndex == 1)
                    SelectAssumption();

                else if (cboConstraintValue.SelectedIndex == 2)
                    SelectIndicator();
            }
        }


        /// <summary>
        /// Opens the selected constraint in the editing group, or turns editing off when nothing is
        /// selected; the list allows one selection only.
        /// </summary>
        private void lstConstraints_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            Constraint con = null;
            if (lstConstraints.SelectedItems.Count > 0)
            {
                btnRemoveConstraint.Enabled = true;
                grpEditConstraint.Enabled = true;
                con = CurrentConstraint();
                ShowConstraint(con);
            }
            else
            {
                btnRemoveConstraint.Enabled = false;
                grpEditConstraint.Enabled = false;
            }
        }


        /// <summary>
        /// On OK the bracketed assumption reference is not written at once but handed to
        /// ComboTextTimer, which sets it after the selection change has finished.
        /// </summary>
        private void SelectAssumption()
        {
            var dlg = new SelectAssumption(_FormsMgr) { MultiSelect = false };
            if (dlg.ShowDialog() == DialogResult.OK)
            {
                _sComboText = "[ Assumption:" + dlg.AssumptionName + " ]";
                _Combo = cboConstraintValue;
                // When the timer sets the text, cboConstraintValue_TextChanged sees a bracketed
                // value and stores it as the constraint's Element.
                ComboTextTimer.Start();
            }
        }


        /// <summary>
        /// Same flow as SelectAssumption, producing an indicator reference instead.
        /// </summary>
        private void SelectIndicator()
        {
            var dlg = new SelectIndicator(_FormsMgr) { MultiSelect = false };
            if (dlg.ShowDialog() == DialogResult.OK)
            {
                _sComboText = "[ Indicator:" + dlg.IndicatorName + " ]";
                _Combo = cboConstraintValue;
                ComboTextTimer.Start();
            }
        }


        /// <summary>
        /// Filling the editor raises the field, operator and value change handlers, which write the
        /// same values back into this constraint.
        /// </summary>
        private void ShowConstraint(Constraint con)
        {
            cboConstraintField.Text = con.Field.Name;
            // The combo holds "<=", ">=", "=" in that order, so this takes the operator's integer
            // value minus one as its position.
            cboConstraintType.SelectedIndex = System.Convert.ToInt32(con.Operator) - 1;
            cboConstraintValue.Items.Clear();

            if (con.Element == "" || con.Element == null)
            {
                cboConstraintValue.Items.Add(con.Value.ToString());
            }
            else
            {
                cboConstraintValue.Items.Add(con.Element);
            }

            cboConstraintValue.Items.AddRange(new object[] { "Assumption...", "Indicator..." });
            // Selecting index 0 puts the constraint's current value in the text box, which also
            // raises TextChanged.
            cboConstraintValue.SelectedIndex = 0;
        }


        /// <summary>
        /// Returns the selected constraint, or null when nothing is selected; handlers use the null
        /// to do nothing.
        /// </summary>
        private Constraint CurrentConstraint()
        {
            if (lstConstraints.SelectedItems.Count > 0)
            {
                return (Constraint)(lstConstraints.SelectedItems[0].Tag);
            }
            else
            {
                return null;
            }
        }


        /// <summary>
        /// Returns the list item paired with CurrentConstraint, or null under the same condition.
        /// </summary>
        private ListViewItem CurrentItem()
        {
            if (lstConstraints.SelectedItems.Count > 0)
            {
                return lstConstraints.SelectedItems[0];
            }
            else
            {
                return null;
            }
        }


        /// <summary>
        /// Checks the constraints of every attribute on the selected layer before leaving the page;
        /// the first problem found cancels Next and shows a message.
        /// </summary>
        private void wzdConstraints_NextButtonClick(object sender, ActiproSoftware.Wizard.WizardPageCancelEventArgs e)
        {
            ICollection lbCons = null;
            double lbVal = 0;
            double ubVal = 0;

            //Go through attributes, for each check existence of constraints and
            //whether they interesect.  If no intersection, give error message

            foreach (ICVAttribute attr in SelectedLayer.Attributes)
            {
                // For each attribute, the feasible range starts unbounded; the largest ">=" value
                // raises the lower bound and the smallest "<=" value lowers the upper bound.
                lbVal = double.MinValue;
                ubVal = double.MaxValue;
                lbCons = GetConstraints(attr);
                foreach (Constraint con in lbCons)
                {
                    if (con.Operator == ecv_ConstraintType.Equal)
                    {
                        // An "=" constraint must be the only constraint on its attribute, whatever
                        // values the others have.
                        if (lbCons.Count > 1)
                        {
                            MessageBox.Show("Because an equality constraint is defined for " + attr.Name + ", no other constraints can be defined for that attribute.", "Optimizer", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
                            e.Cancel = true;
                            return;
                        }
                    }
                    else if (con.Operator == ecv_ConstraintType.GreaterEqual)
                    {
                        if (con.Value > lbVal)
                            lbVal = con.Value;
                    }
                    else if (con.Operator == ecv_ConstraintType.LessEqual)
                    {
                        if (con.Value < ubVal)
                            ubVal = con.Value;
                    }
                }

                // For example ">= 10" and "<= 5" give a lower bound of 10 above an upper bound of
                // 5, so no value fits both.
                if (lbVal > ubVal)
                {
                    MessageBox.Show("Conflicting constraints have been defined for the attribute '" + attr.Name + "'.", "Optimizer", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    e.Cancel = true;
                    return;
                }
            }

        }


        /// <summary>
        /// Reads the list items rather than _Constraints; both hold the same objects, matched by
        /// reference to the attribute.
        /// </summary>
        private ArrayList GetConstraints(ICVAttribute attr)
        {
            var constraints = new ArrayList();

            Constraint con = null;

            foreach (ListViewItem li in lstConstraints.Items)
            {
                con = (Constraint)li.Tag;
                if (con.Field == attr)
                    constraints.Add(con);
            }

            return constraints;
        }


        /// <summary>
        /// Reads an indicator's Simplex formula back into the wizard controls; indicators whose
        /// formula is not Simplex only load the auto-run setting.
        /// </summary>
        private void ShowSettings(ICVIndicator ind)
        {
            ICVFormula form = null;
            ICVFormula op = null;
            ICVFormula child = null;
            ICVLookup lkp = null;
            double fixval = 0;
            string colookup = null;
            Constraint con = null;

            int icon = 0;
            int j = 0;
            int i = 0;
            int ncon = 0;

            // The formula is given a temporary parent carrying a local variable while its operands
            // are executed, and is detached again at the end, even after a caught error.
            form = new CVOpParen(Analysis);
            op = ind.Formula;
            op.Parent = form;
            form.SetLocalVariable("[]lookup", true);

            // Cleared before loading so a previous indicator's constraints never mix with this
            // one's.
            _Constraints.Clear();

            try
            {
                //Try loading previous settings
                if (op is CVOpSimplex)
                {
                    lkp = (ICVLookup)op.GetOperand(CVOpSimplex.ArgLayer).Execute();
                    cboLayer.Text = lkp.LayerName;

                    lkp = (ICVLookup)op.GetOperand(CVOpSimplex.ArgField).Execute();
                    cboField.Text = lkp.ElementName;

                    // Apply writes 1 for maximize and -1 for minimize, so any value other than 1
                    // is read as minimize.
                    if (System.Convert.ToInt32(op.GetOperand(CVOpSimplex.ArgDirection).Execute()) == 1)
                    {
                        rdoMaximize.Checked = true;
                    }
                    else
                    {
                        rdoMaximize.Checked = false;
                    }
                    rdoMinimize.Checked = !rdoMaximize.Checked;

                    // The max weight operand is either an attribute lookup, kept by name, or a
                    // plain value converted to text, matching the two forms Apply writes.
                    child = op.GetOperand(CVOpSimplex.ArgMaxWeight);
                    if (child is CVOpLookup)
                    {
                        lkp = (ICVLookup)child.Execute();
                        _MaxWeight = lkp.ElementName;
                    }
                    else
                    {
                        _MaxWeight = Convert.ToString(op.GetOperand(CVOpSimplex.ArgMaxWeight).Execute());
                        System.Windows.Forms.Application.DoEvents();
                    }

                    lkp = (ICVLookup)op.GetOperand(CVOpSimplex.ArgResultField).Execute();
                    cboResultField.Text = lkp.ElementName;

                    // Five fixed operands (layer, objective, direction, max weight, result) come
                    // first, then three per constraint; for example 11 operands give (11 - 5) / 3
                    // = 2 constraints.
                    ncon = (int)Math.Floor((op.Operands.Count - 5d) / 3d);

                    for (j = 0; j < ncon; j++)
                    {
                        i = CVOpSimplex.ArgFirstConstraint + j * 3;

                        lkp = (ICVLookup)op.GetOperand(i).Execute();
                        icon = System.Convert.ToInt32(op.GetOperand(i + 1).Execute());
                        child = op.GetOperand(i + 2);

                        // A lookup value keeps its formula text as the Element so it is written
                        // back unchanged; any other value is executed and must convert to a
                        // number.
                        if (child is CVOpLookup)
                        {
                            colookup = op.GetOperand(i + 2).FormulaString;
                            con = new Constraint((ICVAttribute)lkp.GetElement(), (ecv_ConstraintType)icon, colookup);
                        }
                        else
                        {
                            try
                            {
                                // A value that cannot be converted is loaded as 0.
                                fixval = System.Convert.ToDouble(op.GetOperand(i + 2).Execute());
                            }
                            catch (Exception)
                            {
                                fixval = 0;
                            }
                            con = new Constraint((ICVAttribute)lkp.GetElement(), (ecv_ConstraintType)icon, fixval);
                        }

                        _Constraints.Add(con);
                    }

                    // The list is rebuilt from _Constraints, which also selects the first
                    // constraint for editing.
                    ListConstraints();
                }

                //Load other settings
                if ((ind.FormulaConditions & (ecv_FormulaExecutionCondition.Automatic | ecv_FormulaExecutionCondition.FormulaChanged | ecv_FormulaExecutionCondition.Forced)) == (ecv_FormulaExecutionCondition.Automatic | ecv_FormulaExecutionCondition.FormulaChanged | ecv_FormulaExecutionCondition.Forced))
                {
                    // Auto-run is shown as on only when all three flags are set, the combination
                    // that Apply writes for auto-run.
                    chkAutoRun.Checked = true;
                }
                else
                {
                    chkAutoRun.Checked = false;
                }
            }
            catch(Exception err)
            {
					RenmeLix.BasicUI.MessageBox.Show(this, "An error occured while loading the optimization settings from the indicator.", "Optimizer", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1
					                , err.Message + System.Environment.NewLine + System.Environment.NewLine + err.StackTrace, 400, true);
            }

            // Detaches the formula from the temporary parent set at the start of the load.
            op.Parent = null;
        }


        /// <summary>
        /// Rebuilds the list view from _Constraints, tagging each item with its Constraint so both
        /// refer to the same objects.
        /// </summary>
        private void ListConstraints()
        {
            var items = lstConstraints.Items;

            items.Clear();

            foreach (Constraint c in _Constraints)
            {
                var item = items.Add(c.ToString());
                item.Tag = c;
            }

            // Selecting the first item triggers lstConstraints_SelectedIndexChanged, which loads
            // it into the editing group.
            if (items.Count > 0)
                items[0].Selected = true;
        }


        /// <summary>
        /// Builds the Simplex formula from the wizard state and sets it on the indicator; returns
        /// false only when creating a new indicator fails, so Finish leaves the wizard open.
        /// </summary>
        private bool Apply()
        {
            string form = "";
            string sLayer = null;

            //Create and setup indicator
            try
            {
                // Only the new-indicator option creates an indicator; otherwise _Indicator is the
                // one chosen on the start page.
                if (rdoNewIndicator.Checked)
                    _Indicator = Analysis.Indicators.NewIndicator(txtNewIndicatorName.Text, cboNewIndicatorCategory.Text);
            }
            catch (Exception ex)
            {
					RenmeLix.BasicUI.MessageBox.Show(this, "An error occured while creating the new indicator: " + ex.Message, "Optimizer", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1
					                , ex.StackTrace, 400, true);
                return false;
            }

            // The formula starts with a comment line and a blank line ahead of the Simplex call.
            form = "' This formula was automatically created by the Optimizer Wizard, and " +
                "should only be changed by using that wizard.  Editing this formula yourself is not recommended." + Environment.NewLine + Environment.NewLine;
            sLayer = cboLayer.Text;

            // Operands follow the order ShowSettings reads back: layer, objective attribute,
            // direction, max weight, result attribute, then three per constraint, for example
            // "Simplex ( [ Layer:Parcels ], [ Attribute:Parcels:Cost ], -1, 1, [
            // Attribute:Parcels:Selected ] )" with no constraints.
            form = form + "Simplex ( [ Layer:" + sLayer + " ], ";
            form = form + "[ Attribute:" + sLayer + ":" + cboField.Text + " ], ";

            if (rdoMaximize.Checked)
                form = form + "1, ";
            else
                form = form + "-1, ";

            // A numeric max weight is written literally; anything else is written as an attribute
            // of the selected layer.
            if (Microsoft.VisualBasic.Information.IsNumeric(_MaxWeight))
            {
                form = form + _MaxWeight + ", ";
            }
            else
            {
                form = form + "[ Attribute:" + sLayer + ":" + _MaxWeight + " ], ";
            }

            form = form + "[ Attribute:" + sLayer + ":" + cboResultField.Text + " ]";

            // Each constraint adds its attribute, its operator as an integer, and either the
            // numeric value or the bracketed Element text.
            foreach (Constraint cons in _Constraints)
            {
                form = form + ", [ Attribute:" + sLayer + ":" + cons.Field.Name + " ], ";
                form = form + Convert.ToInt32(cons.Operator).ToString() + ", ";
                if (cons.Element == "" || cons.Element == null)
                {
                    form = form + cons.Value;
                }
                else
                {
                    form = form + cons.Element;
                }
            }
            form = form + " )";

            // These conditions are in force while the formula is assigned below; afterwards they
            // are replaced by the auto-run choice.
            if (!chkRunNow.Checked)
                _Indicator.FormulaConditions = ecv_FormulaExecutionCondition.None;
            else
                _Indicator.FormulaConditions = ecv_FormulaExecutionCondition.FormulaChanged;

            // Clear the formula before setting it to ensure that Invalid Names are replaced with
            // the current names and ids.
            if (_Indicator.FormulaString == form)
                _Indicator.SetFormulaString("", true);

            _Indicator.SetFormulaString(form, true);
            _Indicator.Description = GetDescription();

            // Auto-run sets all three flags, the same set ShowSettings checks for and the rerun
            // option uses.
            if (chkAutoRun.Checked)
                _Indicator.FormulaConditions = ecv_FormulaExecutionCondition.Automatic | ecv_FormulaExecutionCondition.FormulaChanged | ecv_FormulaExecutionCondition.Forced;
            else
                _Indicator.FormulaConditions = ecv_FormulaExecutionCondition.FormulaChanged;

            // Remembered across wizard instances so the next OnLoad preselects this indicator.
            _PreviousOpt = _Indicator.ID;

            return true;
        }


        /// <summary>
        /// For example minimizing with result Selected and objective Cost on layer Parcels gives
        /// "Minimizes the sum of Selected * Cost in the layer Parcels subject to the following
        /// constraints:" followed by one line per constraint.
        /// </summary>
        private string GetDescription()
        {
            string desc = null;

            if (rdoMaximize.Checked)
                desc = "Maximizes the sum of ";
            else if (rdoMinimize.Checked)
                desc = "Minimizes the sum of ";

            desc = desc + cboResultField.Text + " * " + cboField.Text;
            desc = desc + " in the layer " + cboLayer.Text;
            desc = desc + " subject to the following constraints:" + Environment.NewLine;

            foreach (Constraint c in _Constraints)
            {
                desc = desc + Environment.NewLine + c.ToString();
            }

            return desc;
        }


        private void OnHelp(string topic)
        {
            CVHtmlHelper.DisplayTopic(topic);
        }


        /// <summary>
        /// Fills the start page lists before the form is shown; filling cboLayer also fills the
        /// attribute combos.
        /// </summary>
        protected override void OnLoad(System.EventArgs e)
        {

            txtNewIndicatorName.Text = Analysis.Indicators.GetValidName("New Optimization");
            ListComponents(Analysis.Indicators, cboExistingIndicator);
            ListComponents(Analysis.Categories, cboNewIndicatorCategory);
            ListComponents(Analysis.Layers.DynamicLayers, cboLayer);

            // Only indicators whose formula is already a Simplex can be rerun.
            var dflex = new ArrayList();

            foreach (ICVIndicator i in Analysis.Indicators)
                if (i.Formula is CVOpSimplex)
                    dflex.Add(i);

            ListComponents(dflex, cboRunIndicator);

            // Options whose lists are empty are disabled so their Next handlers never read a
            // missing selection.
            if (cboRunIndicator.Items.Count == 0)
                rdoRunExisting.Enabled = false;

            if (cboExistingIndicator.Items.Count == 0)
                rdoExistingIndicator.Enabled = false;

            // The last indicator the wizard wrote to is preselected if it still exists in the
            // analysis.
            if (_PreviousOpt != Guid.Empty && Analysis.Indicators.Contains(_PreviousOpt))
            {
                rdoExistingIndicator.Checked = true;
                cboExistingIndicator.Text = Analysis.Indicators[_PreviousOpt].Name;
            }
        }


        /// <summary>
        /// Keeps the report picture above the newly shown page.
        /// </summary>
        private void wzdOptimize_AfterPageSelect(object sender, System.EventArgs e)
        {
            pctReport.BringToFront();
        }


        private void wzdOptimize_CancelButtonClick(object sender, System.EventArgs e)
        {
            this.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.Close();
        }


        private void wzdOptimize_FinishButtonClick(object sender, System.EventArgs e)
        {
            if (Apply())
            {
                this.DialogResult = System.Windows.Forms.DialogResult.OK;
                this.Close();
            }
        }


        /// <summary>
        /// One-shot: the timer is stopped first so the pending text is applied only once per start.
        /// </summary>
        private void ComboTextTimer_Tick(object sender, System.EventArgs e)
        {
            ComboTextTimer.Stop();
            _Combo.Text = _sComboText;
        }


        /// <summary>
        /// Adds attributes created on the currently selected layer to all three attribute combos;
        /// btnNewField_Click relies on this to find the new attribute.
        /// </summary>
        private void _Analysis_ComponentAdded(object sender, ComponentEventArgs e)
        {
            if (e.ComponentType == ecv_ComponentType.Attribute)
            {
                ICVAttribute a = e.Attribute;

                if (a.Layer.Name == cboLayer.Text)
                {
                    cboField.Items.Add(new ObjectComboItem(a, a.Name));
                    cboResultField.Items.Add(new ObjectComboItem(a, a.Name));
                    cboConstraintField.Items.Add(new ObjectComboItem(a, a.Name));
                }
            }
        }


        /// <summary>
        /// Picks a help topic by the page being shown; the layer and constraints pages share one
        /// topic.
        /// </summary>
        private void btnHelp_Click(object sender, System.EventArgs e)
        {
            string topic = null;
            if (wzdOptimize.SelectedPage == wzdStart)
                topic = "Optimizer\\About_the_Optimizer_Wizard.htm";
            else if (wzdOptimize.SelectedPage == wzdLayer)
                topic = "Optimizer\\Setting_up_an_optimizer_analysis\\Setting_up_an_optimizer_analysis.htm";
            else if (wzdOptimize.SelectedPage == wzdConstraints)
                topic = "Optimizer\\Setting_up_an_optimizer_analysis\\Setting_up_an_optimizer_analysis.htm";
            else if (wzdOptimize.SelectedPage == wzdFinish)
                topic = "Optimizer\\Running_the_Optimizer_Wizard.htm";

            OnHelp(topic);
        }


        private void lnkExecutionTime_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
        {
            OnHelp("Optimizer\\Running_the_Optimizer_Wizard.htm");
        }

        #endregion
    }

}
