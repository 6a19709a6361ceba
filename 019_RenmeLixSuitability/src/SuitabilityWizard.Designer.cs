using System;
using System.Drawing;
using System.Windows.Forms;
using ActiproSoftware.Wizard;
using RenmeLix.AnalysisUI; // the rule wizard's dialogs are in RenmeLix.AnalysisUI in this build
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;
using RenmeLix.Analysis;
using RenmeLix.Suitability;
using System.Data;
using ESRI.ArcGIS.Framework;
using RenmeLix.BasicUI;
using ESRI.ArcGIS.Carto;


namespace RenmeLix.Suitability
{
    public partial class SuitabilityWizard : System.Windows.Forms.Form
    {
        #region Member variables used in form design

        /// <summary>
        /// This menu is the context menu of lstvwFactorSummary. Its Duplicate, Edit and Delete
        /// items start disabled and share their click handlers with the matching toolbar buttons.
        /// </summary>
        private System.Windows.Forms.ContextMenu cmenuSuitabilityWizard;
        private System.Windows.Forms.MenuItem miDuplicate;
        private System.Windows.Forms.MenuItem miEdit;
        private System.Windows.Forms.MenuItem miDelete;
        /// <summary>
        /// The wizard has CausesValidation set to false, so moving between pages does not trigger
        /// control validation. Pages are checked in the BeforePageSelect and NextButtonClick
        /// handlers instead.
        /// </summary>
        private ActiproSoftware.Wizard.Wizard wzdSuitability;
        private System.Windows.Forms.PictureBox pctIcon;
        private System.Windows.Forms.Button btnHelp;
        private ActiproSoftware.Wizard.WizardPage wzdStart;
        private System.Windows.Forms.Panel pnlDelSuitability;
        private System.Windows.Forms.Label lblDelSuitabilityField;
        private System.Windows.Forms.ComboBox cboDelSuitabilityField;
        private System.Windows.Forms.Label lblDelSuitabilityLayer;
        private System.Windows.Forms.ComboBox cboDelSuitabilityLayer;
        private System.Windows.Forms.Panel pnlNewSuitability;
        private System.Windows.Forms.Label lblSuitabilityName;
        private System.Windows.Forms.TextBox txtbxNewSuitabilityField;
        private System.Windows.Forms.Label lblNewSuitabilityLayer;
        private System.Windows.Forms.ComboBox cboNewSuitabilityLayer;
        /// <summary>
        /// All three mode radio buttons share ToggleMode_CreateEdit. New is checked by default, so
        /// the Edit and Delete panels start disabled.
        /// </summary>
        private System.Windows.Forms.RadioButton rdoDelSuitability;
        private System.Windows.Forms.Panel pnlEditSuitability;
        private System.Windows.Forms.Label lblEditSuitabilityField;
        private System.Windows.Forms.ComboBox cboEditSuitabilityField;
        private System.Windows.Forms.Label lblEditSuitabilityLayer;
        private System.Windows.Forms.ComboBox cboEditSuitabilityLayer;
        private System.Windows.Forms.RadioButton rdoEditSuitability;
        private System.Windows.Forms.RadioButton rdoNewSuitability;
        /// <summary>
        /// Back and Next start disabled on this page, and its Finish button is hidden.
        /// </summary>
        private WizardPage wzdFactors_New;
        /// <summary>
        /// Each link label sits over the text of its radio button. The radio text is padded with
        /// leading spaces, so moving either control will misalign the two.
        /// </summary>
        private LinkLabel lnkFactor_Requirement;
        private LinkLabel lnkFactor_Consideration;
        /// <summary>
        /// The Tag holds "Yes" for requirement and "No" for consideration. Both buttons share
        /// ToggleMode_FactorRequirementMethod.
        /// </summary>
        private RadioButton rdoFactor_Requirement;
        private RadioButton rdoFactor_Consideration;
        /// <summary>
        /// The three backup boxes are hidden, cannot take focus and sit at a negative top, so they
        /// never appear on the page.
        /// </summary>
        private TextBox txtbxFactor_FromAttBackup;
        private TextBox txtbxFactor_OverlapBackup;
        private TextBox txtbxFactor_ProxBackup;
        /// <summary>
        /// This box is hidden and cannot take focus.
        /// </summary>
        private TextBox txtbxFactor_WhereClause;
        private GroupBox grpbxFactorValueChoice;
        /// <summary>
        /// The proximity, grid, requirement, overlap and attribute panels overlap in the same
        /// right-hand area and all start hidden.
        /// </summary>
        private Panel pnlFactor_ProxSettings;
        /// <summary>
        /// This is an editable combo whose list holds a blank entry, "Indicator..." and
        /// "Assumption...". The same list and the shared GetInputElement handler are used by
        /// cboFactor_ProxRequiredInput and cboFactor_RequiredInput.
        /// </summary>
        private ComboBox cboFactor_ProxMaxDist;
        private Panel pnlFactor_Proximity;
        private ComboBox cboFactor_ProximityRule;
        private Label lblFactor_ProximityRule2;
        private Label lblFactor_ProximityRule1;
        private LinkLabel lblFactor_ProxType;
        private Label lblFactor_ProxMaxDistUnits;
        /// <summary>
        /// This list offers the same six comparison operators as cboFactor_RequiredOpt.
        /// </summary>
        private ComboBox cboFactor_ProxRequiredOpt;
        private Label lblFactor_ProxMaxDist;
        private ComboBox cboFactor_ProxType;
        private ComboBox cboFactor_ProxRequiredInput;
        private Label lblFactor_ProxDistance;
        private ComboBox cboFactor_ProxTargetAtt;
        private Label lblFactor_ProxTargetAtt;
        private ComboBox cboFactor_ProxLayer;
        private Label lblFactor_ProxLayer;
        private Panel pnlFactor_GridValue;
        private Label lblFactor_GridValueRule3;
        private ComboBox cboFactor_GridValueRule;
        private Label lblFactor_GridValueRule2;
        private ComboBox cboFactor_GridValueLayer;
        private Label lblFactor_GridValueLayer;
        private Label lblFactor_GridValueRule1;
        private Panel pnlFactor_Requirement;
        private Label lblFactor_Requirement2;
        private ComboBox cboFactor_RequiredInput;
        private Label lblFactor_Requirement;
        private ComboBox cboFactor_RequiredOpt;
        private Panel pnlFactor_Overlap;
        private Label lblFactor_OverlapRule3;
        private ComboBox cboFactor_OverlapLayer;
        private ComboBox cboFactor_OverlapRule;
        private Label lblFactor_OverlapRule2;
        private Label lblFactor_OverlapLayer;
        private Label lblFactor_OverlapRule1;
        private Panel pnlFactor_FromAttribute;
        private Label lblFactor_FromFieldRule3;
        private ComboBox cboFactor_FromFieldRule;
        private Label lblFactor_FromFieldRule2;
        private Label lblFactor_FromFieldRule1;
        private ComboBox cboFactor_FromAttributeField;
        private Label lblFactor_FromAttributeField;
        /// <summary>
        /// This panel is one pixel wide and only draws the divider line.
        /// </summary>
        private Panel pnlDividerLine;
        /// <summary>
        /// The Tags "Proximity", "Overlap", "Grid" and "Attribute" go with the shared
        /// ToggleMode_FactorMethod handler. Proximity is checked by default.
        /// </summary>
        private RadioButton rdoFactor_Proximity;
        private RadioButton rdoFactor_GridValue;
        private RadioButton rdoFactor_Overlap;
        private RadioButton rdoFactor_FromAttribute;
        private GroupBox grpbxWhereCondition;
        private Label lblWhereCondition;
        /// <summary>
        /// Add and Delete sit at the same position, and Delete starts hidden. Add and Edit share
        /// btnWhereCondition_Click.
        /// </summary>
        private Button btnWhereCondition_Add;
        private Button btnWhereCondition_Delete;
        private Button btnWhereCondition_Edit;
        private TextBox txtbxFactorName;
        private Label lblFactorName1;
        private Label lblNewFactor;
        private WizardPage wzdFactors_VariableWeighting;
        private GroupBox grpYesNoOption;
        private Label lblIncludeVariable;
        private Label lblIncludeVariableDescription;
        private RadioButton rdoCreateAssum_No;
        private RadioButton rdoCreateAssum_Yes;
        private GroupBox grpVariableWeighting;
        private Label lblVariableWeighting;
        private Label lblVariableWeightingDescription;
        private RadioButton rdoWeightVariable_Yes;
        private RadioButton rdoWeightVariable_No;
        private WizardPage wzdFactorSummary;
        private CheckBox chkCreateAttributeIndex;
        private LinkLabel lnkTimeScopeAttribute;
        private CheckBox chkbxTimeScopeAttribute;
        /// <summary>
        /// A double click on a row calls EditFactor, the same handler as the Edit button and menu
        /// item.
        /// </summary>
        private ListView lstvwFactorSummary;
        private ColumnHeader chName;
        private ColumnHeader chFormula;
        private ColumnHeader chTargetLayer;
        private ColumnHeader chWeighted;
        private ColumnHeader chRequired;
        /// <summary>
        /// This check box starts checked but disabled.
        /// </summary>
        private CheckBox chkbxCreateWeightChart;
        private Button btnDeleteFactor;
        private Button btnEditFactor;
        private Button btnDupFactor;
        private Button btnNewFactor;
        private CheckBox chkbxRunAfterInputChange;
        private Label lblSummary_Instruction;
        private CheckBox chkbxRunNow;
        private Label lblSuitabilitySummary;
        private WizardPage wzdDeleteSuitability;
        private Label lblDeleteSuitability;
        /// <summary>
        /// The list shows check boxes so each element can be kept or deleted separately.
        /// </summary>
        private ListView lstvwDeleteElements;
        private ColumnHeader chElementName;
        private ColumnHeader chElementType;
        private ColumnHeader chElementCategory;
        private WizardPage wzdFactors_Normalization;
        private RadioButton rdoNormalize_No;
        private RadioButton rdoNormalize_Yes;
        private Label lblNormalization;
        private Label lblNormalizationDescription;
        private System.Windows.Forms.ToolTip tooltipSuitabilityWizard;
        /// <summary>
        /// components must be created before the tooltip, because the tooltip is built with this
        /// container.
        /// </summary>
        private System.ComponentModel.IContainer components;

        /// <summary>
        /// Required designer method.  
        /// Don't modify code created by designer.
        /// </summary>
        [System.Diagnostics.DebuggerStepThrough]
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(SuitabilityWizard));
            this.components = new System.ComponentModel.Container();
            this.cmenuSuitabilityWizard = new System.Windows.Forms.ContextMenu();
            this.miDuplicate = new System.Windows.Forms.MenuItem();
            this.miEdit = new System.Windows.Forms.MenuItem();
            this.miDelete = new System.Windows.Forms.MenuItem();
            this.wzdSuitability = new ActiproSoftware.Wizard.Wizard();
            this.pctIcon = new System.Windows.Forms.PictureBox();
            this.btnHelp = new System.Windows.Forms.Button();
            this.wzdStart = new ActiproSoftware.Wizard.WizardPage();
            this.pnlDelSuitability = new System.Windows.Forms.Panel();
            this.lblDelSuitabilityField = new System.Windows.Forms.Label();
            this.cboDelSuitabilityField = new System.Windows.Forms.ComboBox();
            this.lblDelSuitabilityLayer = new System.Windows.Forms.Label();
            this.cboDelSuitabilityLayer = new System.Windows.Forms.ComboBox();
            this.pnlNewSuitability = new System.Windows.Forms.Panel();
            this.lblSuitabilityName = new System.Windows.Forms.Label();
            this.txtbxNewSuitabilityField = new System.Windows.Forms.TextBox();
            this.lblNewSuitabilityLayer = new System.Windows.Forms.Label();
            this.cboNewSuitabilityLayer = new System.Windows.Forms.ComboBox();
            this.rdoDelSuitability = new System.Windows.Forms.RadioButton();
            this.pnlEditSuitability = new System.Windows.Forms.Panel();
            this.lblEditSuitabilityField = new System.Windows.Forms.Label();
            this.cboEditSuitabilityField = new System.Windows.Forms.ComboBox();
            this.lblEditSuitabilityLayer = new System.Windows.Forms.Label();
            this.cboEditSuitabilityLayer = new System.Windows.Forms.ComboBox();
            this.rdoEditSuitability = new System.Windows.Forms.RadioButton();
            this.rdoNewSuitability = new System.Windows.Forms.RadioButton();
            this.wzdFactors_New = new ActiproSoftware.Wizard.WizardPage();
            this.lnkFactor_Requirement = new System.Windows.Forms.LinkLabel();
            this.lnkFactor_Consideration = new System.Windows.Forms.LinkLabel();
            this.rdoFactor_Requirement = new System.Windows.Forms.RadioButton();
            this.rdoFactor_Consideration = new System.Windows.Forms.RadioButton();
            this.txtbxFactor_FromAttBackup = new System.Windows.Forms.TextBox();
            this.txtbxFactor_OverlapBackup = new System.Windows.Forms.TextBox();
            this.txtbxFactor_ProxBackup = new System.Windows.Forms.TextBox();
            this.txtbxFactor_WhereClause = new System.Windows.Forms.TextBox();
            this.grpbxFactorValueChoice = new System.Windows.Forms.GroupBox();
            this.pnlFactor_ProxSettings = new System.Windows.Forms.Panel();
            this.cboFactor_ProxMaxDist = new System.Windows.Forms.ComboBox();
            this.pnlFactor_Proximity = new System.Windows.Forms.Panel();
            this.cboFactor_ProximityRule = new System.Windows.Forms.ComboBox();
            this.lblFactor_ProximityRule2 = new System.Windows.Forms.Label();
            this.lblFactor_ProximityRule1 = new System.Windows.Forms.Label();
            this.lblFactor_ProxType = new System.Windows.Forms.LinkLabel();
            this.lblFactor_ProxMaxDistUnits = new System.Windows.Forms.Label();
            this.cboFactor_ProxRequiredOpt = new System.Windows.Forms.ComboBox();
            this.lblFactor_ProxMaxDist = new System.Windows.Forms.Label();
            this.cboFactor_ProxType = new System.Windows.Forms.ComboBox();
            this.cboFactor_ProxRequiredInput = new System.Windows.Forms.ComboBox();
            this.lblFactor_ProxDistance = new System.Windows.Forms.Label();
            this.cboFactor_ProxTargetAtt = new System.Windows.Forms.ComboBox();
            this.lblFactor_ProxTargetAtt = new System.Windows.Forms.Label();
            this.cboFactor_ProxLayer = new System.Windows.Forms.ComboBox();
            this.lblFactor_ProxLayer = new System.Windows.Forms.Label();
            this.pnlFactor_GridValue = new System.Windows.Forms.Panel();
            this.lblFactor_GridValueRule3 = new System.Windows.Forms.Label();
            this.cboFactor_GridValueRule = new System.Windows.Forms.ComboBox();
            this.lblFactor_GridValueRule2 = new System.Windows.Forms.Label();
            this.cboFactor_GridValueLayer = new System.Windows.Forms.ComboBox();
            this.lblFactor_GridValueLayer = new System.Windows.Forms.Label();
            this.lblFactor_GridValueRule1 = new System.Windows.Forms.Label();
            this.pnlFactor_Requirement = new System.Windows.Forms.Panel();
            this.lblFactor_Requirement2 = new System.Windows.Forms.Label();
            this.cboFactor_RequiredInput = new System.Windows.Forms.ComboBox();
            this.lblFactor_Requirement = new System.Windows.Forms.Label();
            this.cboFactor_RequiredOpt = new System.Windows.Forms.ComboBox();
            this.pnlFactor_Overlap = new System.Windows.Forms.Panel();
            this.lblFactor_OverlapRule3 = new System.Windows.Forms.Label();
            this.cboFactor_OverlapLayer = new System.Windows.Forms.ComboBox();
            this.cboFactor_OverlapRule = new System.Windows.Forms.ComboBox();
            this.lblFactor_OverlapRule2 = new System.Windows.Forms.Label();
            this.lblFactor_OverlapLayer = new System.Windows.Forms.Label();
            this.lblFactor_OverlapRule1 = new System.Windows.Forms.Label();
            this.pnlFactor_FromAttribute = new System.Windows.Forms.Panel();
            this.lblFactor_FromFieldRule3 = new System.Windows.Forms.Label();
            this.cboFactor_FromFieldRule = new System.Windows.Forms.ComboBox();
            this.lblFactor_FromFieldRule2 = new System.Windows.Forms.Label();
            this.lblFactor_FromFieldRule1 = new System.Windows.Forms.Label();
            this.cboFactor_FromAttributeField = new System.Windows.Forms.ComboBox();
            this.lblFactor_FromAttributeField = new System.Windows.Forms.Label();
            this.pnlDividerLine = new System.Windows.Forms.Panel();
            this.rdoFactor_Proximity = new System.Windows.Forms.RadioButton();
            this.rdoFactor_GridValue = new System.Windows.Forms.RadioButton();
            this.rdoFactor_Overlap = new System.Windows.Forms.RadioButton();
            this.rdoFactor_FromAttribute = new System.Windows.Forms.RadioButton();
            this.grpbxWhereCondition = new System.Windows.Forms.GroupBox();
            this.lblWhereCondition = new System.Windows.Forms.Label();
            this.btnWhereCondition_Add = new System.Windows.Forms.Button();
            this.btnWhereCondition_Delete = new System.Windows.Forms.Button();
            this.btnWhereCondition_Edit = new System.Windows.Forms.Button();
            this.txtbxFactorName = new System.Windows.Forms.TextBox();
            this.lblFactorName1 = new System.Windows.Forms.Label();
            this.lblNewFactor = new System.Windows.Forms.Label();
            this.wzdFactors_VariableWeighting = new ActiproSoftware.Wizard.WizardPage();
            this.grpYesNoOption = new System.Windows.Forms.GroupBox();
            this.lblIncludeVariable = new System.Windows.Forms.Label();
            this.lblIncludeVariableDescription = new System.Windows.Forms.Label();
            this.rdoCreateAssum_No = new System.Windows.Forms.RadioButton();
            this.rdoCreateAssum_Yes = new System.Windows.Forms.RadioButton();
            this.grpVariableWeighting = new System.Windows.Forms.GroupBox();
            this.lblVariableWeighting = new System.Windows.Forms.Label();
            this.lblVariableWeightingDescription = new System.Windows.Forms.Label();
            this.rdoWeightVariable_Yes = new System.Windows.Forms.RadioButton();
            this.rdoWeightVariable_No = new System.Windows.Forms.RadioButton();
            this.wzdFactorSummary = new ActiproSoftware.Wizard.WizardPage();
            this.chkCreateAttributeIndex = new System.Windows.Forms.CheckBox();
            this.lnkTimeScopeAttribute = new System.Windows.Forms.LinkLabel();
            this.chkbxTimeScopeAttribute = new System.Windows.Forms.CheckBox();
            this.lstvwFactorSummary = new System.Windows.Forms.ListView();
            this.chName = new System.Windows.Forms.ColumnHeader();
            this.chFormula = new System.Windows.Forms.ColumnHeader();
            this.chTargetLayer = new System.Windows.Forms.ColumnHeader();
            this.chWeighted = new System.Windows.Forms.ColumnHeader();
            this.chRequired = new System.Windows.Forms.ColumnHeader();
            this.chkbxCreateWeightChart = new System.Windows.Forms.CheckBox();
            this.btnDeleteFactor = new System.Windows.Forms.Button();
            this.btnEditFactor = new System.Windows.Forms.Button();
            this.btnDupFactor = new System.Windows.Forms.Button();
            this.btnNewFactor = new System.Windows.Forms.Button();
            this.chkbxRunAfterInputChange = new System.Windows.Forms.CheckBox();
            this.lblSummary_Instruction = new System.Windows.Forms.Label();
            this.chkbxRunNow = new System.Windows.Forms.CheckBox();
            this.lblSuitabilitySummary = new System.Windows.Forms.Label();
            this.wzdDeleteSuitability = new ActiproSoftware.Wizard.WizardPage();
            this.lblDeleteSuitability = new System.Windows.Forms.Label();
            this.lstvwDeleteElements = new System.Windows.Forms.ListView();
            this.chElementName = new System.Windows.Forms.ColumnHeader();
            this.chElementType = new System.Windows.Forms.ColumnHeader();
            this.chElementCategory = new System.Windows.Forms.ColumnHeader();
            this.wzdFactors_Normalization = new ActiproSoftware.Wizard.WizardPage();
            this.rdoNormalize_No = new System.Windows.Forms.RadioButton();
            this.rdoNormalize_Yes = new System.Windows.Forms.RadioButton();
            this.lblNormalization = new System.Windows.Forms.Label();
            this.lblNormalizationDescription = new System.Windows.Forms.Label();
            this.tooltipSuitabilityWizard = new System.Windows.Forms.ToolTip(this.components);
            this.wzdSuitability.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pctIcon)).BeginInit();
            this.wzdStart.SuspendLayout();
            this.pnlDelSuitability.SuspendLayout();
            this.pnlNewSuitability.SuspendLayout();
            this.pnlEditSuitability.SuspendLayout();
            this.wzdFactors_New.SuspendLayout();
            this.grpbxFactorValueChoice.SuspendLayout();
            this.pnlFactor_ProxSettings.SuspendLayout();
            this.pnlFactor_Proximity.SuspendLayout();
            this.pnlFactor_GridValue.SuspendLayout();
            this.pnlFactor_Requirement.SuspendLayout();
            this.pnlFactor_Overlap.SuspendLayout();
            this.pnlFactor_FromAttribute.SuspendLayout();
            this.grpbxWhereCondition.SuspendLayout();
            this.wzdFactors_VariableWeighting.SuspendLayout();
            this.grpYesNoOption.SuspendLayout();
            this.grpVariableWeighting.SuspendLayout();
            this.wzdFactorSummary.SuspendLayout();
            this.wzdDeleteSuitability.SuspendLayout();
            this.wzdFactors_Normalization.SuspendLayout();
            this.SuspendLayout();
            // 
            // cmenuSuitabilityWizard
            // 
            this.cmenuSuitabilityWizard.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
            this.miDuplicate,
            this.miEdit,
            this.miDelete});
            // 
            // miDuplicate
            // 
            this.miDuplicate.Enabled = false;
            this.miDuplicate.Index = 0;
            this.miDuplicate.Text = "Duplicate";
            this.miDuplicate.Click += new System.EventHandler(this.DuplicateFactor);
            // 
            // miEdit
            // 
            this.miEdit.Enabled = false;
            this.miEdit.Index = 1;
            this.miEdit.Text = "Edit";
            this.miEdit.Click += new System.EventHandler(this.EditFactor);
            // 
            // miDelete
            // 
            this.miDelete.Enabled = false;
            this.miDelete.Index = 2;
            this.miDelete.Text = "Delete";
            this.miDelete.Click += new System.EventHandler(this.DeleteFactor);
            // 
            // wzdSuitability
            // 
            this.wzdSuitability.BackButtonBackColor = System.Drawing.SystemColors.Control;
            this.wzdSuitability.BackButtonTabIndex = 4;
            this.wzdSuitability.BackColor = System.Drawing.Color.WhiteSmoke;
            this.wzdSuitability.ButtonFlatStyle = System.Windows.Forms.FlatStyle.System;
            this.wzdSuitability.CancelButtonBackColor = System.Drawing.SystemColors.Control;
            this.wzdSuitability.CancelButtonTabIndex = 1;
            this.wzdSuitability.CausesValidation = false;
            this.wzdSuitability.Controls.Add(this.pctIcon);
            this.wzdSuitability.Controls.Add(this.btnHelp);
            this.wzdSuitability.Controls.Add(this.wzdStart);
            this.wzdSuitability.Controls.Add(this.wzdFactors_New);
            this.wzdSuitability.Controls.Add(this.wzdFactors_VariableWeighting);
            this.wzdSuitability.Controls.Add(this.wzdFactorSummary);
            this.wzdSuitability.Controls.Add(this.wzdDeleteSuitability);
            this.wzdSuitability.Controls.Add(this.wzdFactors_Normalization);
            this.wzdSuitability.Dock = System.Windows.Forms.DockStyle.Fill;
            this.wzdSuitability.FinishButtonBackColor = System.Drawing.SystemColors.Control;
            this.wzdSuitability.FinishButtonTabIndex = 0;
            this.wzdSuitability.FormAcceptButton = ActiproSoftware.Wizard.WizardAcceptButtonDefault.Finish;
            this.wzdSuitability.FormCancelButton = ActiproSoftware.Wizard.WizardCancelButtonDefault.Cancel;
            this.wzdSuitability.HeaderImage = ((System.Drawing.Image)(resources.GetObject("wzdSuitability.HeaderImage")));
            this.wzdSuitability.HelpButtonBackColor = System.Drawing.SystemColors.Control;
            this.wzdSuitability.HelpButtonTabIndex = 100;
            this.wzdSuitability.Location = new System.Drawing.Point(0, 0);
            this.wzdSuitability.Name = "wzdSuitability";
            this.wzdSuitability.NextButtonBackColor = System.Drawing.SystemColors.Control;
            this.wzdSuitability.NextButtonTabIndex = 0;
            this.wzdSuitability.PageCaptionFont = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold);
            this.wzdSuitability.PageCaptionOffset = 45;
            this.wzdSuitability.PageDescriptionOffset = 55;
            this.wzdSuitability.Pages.AddRange(new ActiproSoftware.Wizard.WizardPage[] {
            this.wzdStart,
            this.wzdFactors_New,
            this.wzdFactors_VariableWeighting,
            this.wzdFactorSummary,
            this.wzdDeleteSuitability,
            this.wzdFactors_Normalization});
            this.wzdSuitability.Size = new System.Drawing.Size(528, 411);
            this.wzdSuitability.TabIndex = 0;
            this.wzdSuitability.AfterPageSelect += new System.EventHandler(this.wzdSuitability_AfterPageSelect);
            this.wzdSuitability.BeforePageSelect += new ActiproSoftware.Wizard.WizardPageCancelEventHandler(this.wzdSuitability_BeforePageSelect);
            this.wzdSuitability.FinishButtonClick += new System.EventHandler(this.wzdSuitability_FinishButtonClick);
            // 
            // pctIcon
            // 
            this.pctIcon.Image = ((System.Drawing.Image)(resources.GetObject("pctIcon.Image")));
            this.pctIcon.Location = new System.Drawing.Point(7, 8);
            this.pctIcon.Name = "pctIcon";
            this.pctIcon.Size = new System.Drawing.Size(32, 32);
            this.pctIcon.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pctIcon.TabIndex = 28;
            this.pctIcon.TabStop = false;
            // 
            // btnHelp
            // 
            this.btnHelp.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)
            | System.Windows.Forms.AnchorStyles.None)));
            this.btnHelp.BackColor = System.Drawing.SystemColors.Control;
            this.btnHelp.Image = ((System.Drawing.Image)(resources.GetObject("btnHelp.Image")));
            this.btnHelp.Location = new System.Drawing.Point(8, 377);
            this.btnHelp.Name = "btnHelp";
            this.btnHelp.Size = new System.Drawing.Size(28, 28);
            this.btnHelp.TabIndex = 3;
            this.tooltipSuitabilityWizard.SetToolTip(this.btnHelp, "Open Scenario 360 Help");
            this.btnHelp.UseVisualStyleBackColor = false;
            this.btnHelp.Click += new System.EventHandler(this.btnHelp_Click);
            // 
            // wzdStart
            // 
            this.wzdStart.BackButtonEnabled = ActiproSoftware.Wizard.WizardButtonEnabledDefault.True;
            this.wzdStart.BackButtonVisible = false;
            this.wzdStart.Controls.Add(this.pnlDelSuitability);
            this.wzdStart.Controls.Add(this.pnlNewSuitability);
            this.wzdStart.Controls.Add(this.rdoDelSuitability);
            this.wzdStart.Controls.Add(this.pnlEditSuitability);
            this.wzdStart.Controls.Add(this.rdoEditSuitability);
            this.wzdStart.Controls.Add(this.rdoNewSuitability);
            this.wzdStart.HelpButtonVisible = false;
            this.wzdStart.Location = new System.Drawing.Point(17, 76);
            this.wzdStart.Name = "wzdStart";
            this.wzdStart.PageCaption = "Welcome to the Suitability Wizard.";
            this.wzdStart.PageDescription = "This Wizard helps rate the suitability of different locations for a given purpose" +
    ".  It assigns a suitability score to features in a specified layer using rules y" +
    "ou enter here.";
            this.wzdStart.PageTitleBarText = "Welcome to the Suitability Wizard.";
            this.wzdStart.Size = new System.Drawing.Size(494, 280);
            this.wzdStart.TabIndex = 2;
            this.wzdStart.NextButtonClick += new ActiproSoftware.Wizard.WizardPageCancelEventHandler(this.wzdStart_NextButtonClick);
            // 
            // pnlDelSuitability
            // 
            this.pnlDelSuitability.Controls.Add(this.lblDelSuitabilityField);
            this.pnlDelSuitability.Controls.Add(this.cboDelSuitabilityField);
            this.pnlDelSuitability.Controls.Add(this.lblDelSuitabilityLayer);
            this.pnlDelSuitability.Controls.Add(this.cboDelSuitabilityLayer);
            this.pnlDelSuitability.Enabled = false;
            this.pnlDelSuitability.Location = new System.Drawing.Point(14, 205);
            this.pnlDelSuitability.Name = "pnlDelSuitability";
            this.pnlDelSuitability.Size = new System.Drawing.Size(288, 60);
            this.pnlDelSuitability.TabIndex = 11;
            // 
            // lblDelSuitabilityField
            // 
            this.lblDelSuitabilityField.Location = new System.Drawing.Point(8, 36);
            this.lblDelSuitabilityField.Name = "lblDelSuitabilityField";
            this.lblDelSuitabilityField.Size = new System.Drawing.Size(56, 16);
            this.lblDelSuitabilityField.TabIndex = 0;
            this.lblDelSuitabilityField.Text = "Named:";
            // 
            // cboDelSuitabilityField
            // 
            this.cboDelSuitabilityField.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboDelSuitabilityField.Location = new System.Drawing.Point(69, 32);
            this.cboDelSuitabilityField.Name = "cboDelSuitabilityField";
            this.cboDelSuitabilityField.Size = new System.Drawing.Size(212, 21);
            this.cboDelSuitabilityField.Sorted = true;
            this.cboDelSuitabilityField.TabIndex = 8;
            // 
            // lblDelSuitabilityLayer
            // 
            this.lblDelSuitabilityLayer.Location = new System.Drawing.Point(8, 8);
            this.lblDelSuitabilityLayer.Name = "lblDelSuitabilityLayer";
            this.lblDelSuitabilityLayer.Size = new System.Drawing.Size(54, 14);
            this.lblDelSuitabilityLayer.TabIndex = 0;
            this.lblDelSuitabilityLayer.Text = "in Layer:";
            // 
            // cboDelSuitabilityLayer
            // 
            this.cboDelSuitabilityLayer.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboDelSuitabilityLayer.Location = new System.Drawing.Point(69, 7);
            this.cboDelSuitabilityLayer.Name = "cboDelSuitabilityLayer";
            this.cboDelSuitabilityLayer.Size = new System.Drawing.Size(212, 21);
            this.cboDelSuitabilityLayer.Sorted = true;
            this.cboDelSuitabilityLayer.TabIndex = 7;
            this.cboDelSuitabilityLayer.SelectedIndexChanged += new System.EventHandler(this.cboDelSuitabilityLayer_SelectedIndexChanged);
            // 
            // pnlNewSuitability
            // 
            this.pnlNewSuitability.Controls.Add(this.lblSuitabilityName);
            this.pnlNewSuitability.Controls.Add(this.txtbxNewSuitabilityField);
            this.pnlNewSuitability.Controls.Add(this.lblNewSuitabilityLayer);
            this.pnlNewSuitability.Controls.Add(this.cboNewSuitabilityLayer);
            this.pnlNewSuitability.Location = new System.Drawing.Point(12, 24);
            this.pnlNewSuitability.Name = "pnlNewSuitability";
            this.pnlNewSuitability.Size = new System.Drawing.Size(476, 60);
            this.pnlNewSuitability.TabIndex = 1;
            // 
            // lblSuitabilityName
            // 
            this.lblSuitabilityName.Location = new System.Drawing.Point(8, 36);
            this.lblSuitabilityName.Name = "lblSuitabilityName";
            this.lblSuitabilityName.Size = new System.Drawing.Size(244, 18);
            this.lblSuitabilityName.TabIndex = 5;
            this.lblSuitabilityName.Text = "Suitability Measure Name:";
            this.lblSuitabilityName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // txtbxNewSuitabilityField
            // 
            this.txtbxNewSuitabilityField.BackColor = System.Drawing.SystemColors.Window;
            this.txtbxNewSuitabilityField.Location = new System.Drawing.Point(257, 36);
            this.txtbxNewSuitabilityField.Name = "txtbxNewSuitabilityField";
            this.txtbxNewSuitabilityField.Size = new System.Drawing.Size(211, 20);
            this.txtbxNewSuitabilityField.TabIndex = 4;
            // 
            // lblNewSuitabilityLayer
            // 
            this.lblNewSuitabilityLayer.Location = new System.Drawing.Point(8, 11);
            this.lblNewSuitabilityLayer.Name = "lblNewSuitabilityLayer";
            this.lblNewSuitabilityLayer.Size = new System.Drawing.Size(244, 18);
            this.lblNewSuitabilityLayer.TabIndex = 0;
            this.lblNewSuitabilityLayer.Text = "Rate suitability for the dynamic layer:";
            this.lblNewSuitabilityLayer.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // cboNewSuitabilityLayer
            // 
            this.cboNewSuitabilityLayer.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboNewSuitabilityLayer.Location = new System.Drawing.Point(256, 8);
            this.cboNewSuitabilityLayer.Name = "cboNewSuitabilityLayer";
            this.cboNewSuitabilityLayer.Size = new System.Drawing.Size(212, 21);
            this.cboNewSuitabilityLayer.Sorted = true;
            this.cboNewSuitabilityLayer.TabIndex = 2;
            this.cboNewSuitabilityLayer.SelectedIndexChanged += new System.EventHandler(this.cboNewSuitabilityLayer_SelectedIndexChanged);
            // 
            // rdoDelSuitability
            // 
            this.rdoDelSuitability.Location = new System.Drawing.Point(8, 181);
            this.rdoDelSuitability.Name = "rdoDelSuitability";
            this.rdoDelSuitability.Size = new System.Drawing.Size(479, 24);
            this.rdoDelSuitability.TabIndex = 7;
            this.rdoDelSuitability.Text = "Delete an existing suitability measure";
            this.rdoDelSuitability.CheckedChanged += new System.EventHandler(this.ToggleMode_CreateEdit);
            // 
            // pnlEditSuitability
            // 
            this.pnlEditSuitability.Controls.Add(this.lblEditSuitabilityField);
            this.pnlEditSuitability.Controls.Add(this.cboEditSuitabilityField);
            this.pnlEditSuitability.Controls.Add(this.lblEditSuitabilityLayer);
            this.pnlEditSuitability.Controls.Add(this.cboEditSuitabilityLayer);
            this.pnlEditSuitability.Enabled = false;
            this.pnlEditSuitability.Location = new System.Drawing.Point(12, 115);
            this.pnlEditSuitability.Name = "pnlEditSuitability";
            this.pnlEditSuitability.Size = new System.Drawing.Size(288, 60);
            this.pnlEditSuitability.TabIndex = 6;
            // 
            // lblEditSuitabilityField
            // 
            this.lblEditSuitabilityField.Location = new System.Drawing.Point(8, 36);
            this.lblEditSuitabilityField.Name = "lblEditSuitabilityField";
            this.lblEditSuitabilityField.Size = new System.Drawing.Size(56, 16);
            this.lblEditSuitabilityField.TabIndex = 0;
            this.lblEditSuitabilityField.Text = "Named:";
            // 
            // cboEditSuitabilityField
            // 
            this.cboEditSuitabilityField.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboEditSuitabilityField.Location = new System.Drawing.Point(69, 32);
            this.cboEditSuitabilityField.Name = "cboEditSuitabilityField";
            this.cboEditSuitabilityField.Size = new System.Drawing.Size(212, 21);
            this.cboEditSuitabilityField.Sorted = true;
            this.cboEditSuitabilityField.TabIndex = 8;
            // 
            // lblEditSuitabilityLayer
            // 
            this.lblEditSuitabilityLayer.Location = new System.Drawing.Point(8, 8);
            this.lblEditSuitabilityLayer.Name = "lblEditSuitabilityLayer";
            this.lblEditSuitabilityLayer.Size = new System.Drawing.Size(54, 14);
            this.lblEditSuitabilityLayer.TabIndex = 0;
            this.lblEditSuitabilityLayer.Text = "in Layer:";
            // 
            // cboEditSuitabilityLayer
            // 
            this.cboEditSuitabilityLayer.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboEditSuitabilityLayer.Location = new System.Drawing.Point(69, 7);
            this.cboEditSuitabilityLayer.Name = "cboEditSuitabilityLayer";
            this.cboEditSuitabilityLayer.Size = new System.Drawing.Size(212, 21);
            this.cboEditSuitabilityLayer.Sorted = true;
            this.cboEditSuitabilityLayer.TabIndex = 7;
            this.cboEditSuitabilityLayer.SelectedIndexChanged += new System.EventHandler(this.cboEditSuitabilityLayer_SelectedIndexChanged);
            // 
            // rdoEditSuitability
            // 
            this.rdoEditSuitability.Location = new System.Drawing.Point(8, 91);
            this.rdoEditSuitability.Name = "rdoEditSuitability";
            this.rdoEditSuitability.Size = new System.Drawing.Size(478, 24);
            this.rdoEditSuitability.TabIndex = 5;
            this.rdoEditSuitability.Text = "Modify an existing suitability measure";
            this.rdoEditSuitability.CheckedChanged += new System.EventHandler(this.ToggleMode_CreateEdit);
            // 
            // rdoNewSuitability
            // 
            this.rdoNewSuitability.Checked = true;
            this.rdoNewSuitability.Location = new System.Drawing.Point(8, 2);
            this.rdoNewSuitability.Name = "rdoNewSuitability";
            this.rdoNewSuitability.Size = new System.Drawing.Size(484, 24);
            this.rdoNewSuitability.TabIndex = 0;
            this.rdoNewSuitability.TabStop = true;
            this.rdoNewSuitability.Text = "Create a new suitability measure";
            this.rdoNewSuitability.CheckedChanged += new System.EventHandler(this.ToggleMode_CreateEdit);
            // 
            // wzdFactors_New
            // 
            this.wzdFactors_New.BackButtonEnabled = ActiproSoftware.Wizard.WizardButtonEnabledDefault.False;
            this.wzdFactors_New.Controls.Add(this.lnkFactor_Requirement);
            this.wzdFactors_New.Controls.Add(this.lnkFactor_Consideration);
            this.wzdFactors_New.Controls.Add(this.rdoFactor_Requirement);
            this.wzdFactors_New.Controls.Add(this.rdoFactor_Consideration);
            this.wzdFactors_New.Controls.Add(this.txtbxFactor_FromAttBackup);
            this.wzdFactors_New.Controls.Add(this.txtbxFactor_OverlapBackup);
            this.wzdFactors_New.Controls.Add(this.txtbxFactor_ProxBackup);
            this.wzdFactors_New.Controls.Add(this.txtbxFactor_WhereClause);
            this.wzdFactors_New.Controls.Add(this.grpbxFactorValueChoice);
            this.wzdFactors_New.Controls.Add(this.txtbxFactorName);
            this.wzdFactors_New.Controls.Add(this.lblFactorName1);
            this.wzdFactors_New.Controls.Add(this.lblNewFactor);
            this.wzdFactors_New.FinishButtonEnabled = ActiproSoftware.Wizard.WizardButtonEnabledDefault.True;
            this.wzdFactors_New.FinishButtonVisible = false;
            this.wzdFactors_New.HelpButtonVisible = false;
            this.wzdFactors_New.Location = new System.Drawing.Point(17, 76);
            this.wzdFactors_New.Name = "wzdFactors_New";
            this.wzdFactors_New.NextButtonEnabled = ActiproSoftware.Wizard.WizardButtonEnabledDefault.False;
            this.wzdFactors_New.PageCaption = "Set up Suitability Factor";
            this.wzdFactors_New.PageDescription = "Create or change a suitability factor.";
            this.wzdFactors_New.PageTitleBarText = "Set up Suitability Factor";
            this.wzdFactors_New.Size = new System.Drawing.Size(494, 280);
            this.wzdFactors_New.TabIndex = 0;
            this.wzdFactors_New.NextButtonClick += new ActiproSoftware.Wizard.WizardPageCancelEventHandler(this.wzdFactors_New_NextButtonClick);
            this.wzdFactors_New.BackButtonClick += new ActiproSoftware.Wizard.WizardPageCancelEventHandler(this.wzdFactors_New_BackButtonClick);
            // 
            // lnkFactor_Requirement
            // 
            this.lnkFactor_Requirement.AutoSize = true;
            this.lnkFactor_Requirement.LinkArea = new System.Windows.Forms.LinkArea(17, 29);
            this.lnkFactor_Requirement.Location = new System.Drawing.Point(317, 38);
            this.lnkFactor_Requirement.Name = "lnkFactor_Requirement";
            this.lnkFactor_Requirement.Size = new System.Drawing.Size(144, 17);
            this.lnkFactor_Requirement.TabIndex = 19;
            this.lnkFactor_Requirement.TabStop = true;
            this.lnkFactor_Requirement.Text = "This factor is a requirement.";
            this.lnkFactor_Requirement.UseCompatibleTextRendering = true;
            this.lnkFactor_Requirement.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.lnkFactor_Requirement_LinkClicked);
            // 
            // lnkFactor_Consideration
            // 
            this.lnkFactor_Consideration.AutoSize = true;
            this.lnkFactor_Consideration.LinkArea = new System.Windows.Forms.LinkArea(17, 25);
            this.lnkFactor_Consideration.Location = new System.Drawing.Point(47, 38);
            this.lnkFactor_Consideration.Name = "lnkFactor_Consideration";
            this.lnkFactor_Consideration.Size = new System.Drawing.Size(151, 17);
            this.lnkFactor_Consideration.TabIndex = 18;
            this.lnkFactor_Consideration.TabStop = true;
            this.lnkFactor_Consideration.Text = "This factor is a consideration.";
            this.lnkFactor_Consideration.UseCompatibleTextRendering = true;
            this.lnkFactor_Consideration.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.lnkFactor_Consideration_LinkClicked);
            // 
            // rdoFactor_Requirement
            // 
            this.rdoFactor_Requirement.Location = new System.Drawing.Point(300, 35);
            this.rdoFactor_Requirement.Name = "rdoFactor_Requirement";
            this.rdoFactor_Requirement.Size = new System.Drawing.Size(164, 20);
            this.rdoFactor_Requirement.TabIndex = 17;
            this.rdoFactor_Requirement.Tag = "Yes";
            this.rdoFactor_Requirement.Text = "      requirement";
            this.rdoFactor_Requirement.CheckedChanged += new System.EventHandler(this.ToggleMode_FactorRequirementMethod);
            // 
            // rdoFactor_Consideration
            // 
            this.rdoFactor_Consideration.Checked = true;
            this.rdoFactor_Consideration.Location = new System.Drawing.Point(28, 35);
            this.rdoFactor_Consideration.Name = "rdoFactor_Consideration";
            this.rdoFactor_Consideration.Size = new System.Drawing.Size(170, 20);
            this.rdoFactor_Consideration.TabIndex = 16;
            this.rdoFactor_Consideration.TabStop = true;
            this.rdoFactor_Consideration.Tag = "No";
            this.rdoFactor_Consideration.Text = "     consideration";
            this.rdoFactor_Consideration.CheckedChanged += new System.EventHandler(this.ToggleMode_FactorRequirementMethod);
            // 
            // txtbxFactor_FromAttBackup
            // 
            this.txtbxFactor_FromAttBackup.Location = new System.Drawing.Point(188, -8);
            this.txtbxFactor_FromAttBackup.Name = "txtbxFactor_FromAttBackup";
            this.txtbxFactor_FromAttBackup.Size = new System.Drawing.Size(100, 20);
            this.txtbxFactor_FromAttBackup.TabIndex = 15;
            this.txtbxFactor_FromAttBackup.TabStop = false;
            this.txtbxFactor_FromAttBackup.Visible = false;
            // 
            // txtbxFactor_OverlapBackup
            // 
            this.txtbxFactor_OverlapBackup.Location = new System.Drawing.Point(288, -8);
            this.txtbxFactor_OverlapBackup.Name = "txtbxFactor_OverlapBackup";
            this.txtbxFactor_OverlapBackup.Size = new System.Drawing.Size(100, 20);
            this.txtbxFactor_OverlapBackup.TabIndex = 14;
            this.txtbxFactor_OverlapBackup.TabStop = false;
            this.txtbxFactor_OverlapBackup.Visible = false;
            // 
            // txtbxFactor_ProxBackup
            // 
            this.txtbxFactor_ProxBackup.Location = new System.Drawing.Point(388, -8);
            this.txtbxFactor_ProxBackup.Name = "txtbxFactor_ProxBackup";
            this.txtbxFactor_ProxBackup.Size = new System.Drawing.Size(100, 20);
            this.txtbxFactor_ProxBackup.TabIndex = 13;
            this.txtbxFactor_ProxBackup.TabStop = false;
            this.txtbxFactor_ProxBackup.Visible = false;
            // 
            // txtbxFactor_WhereClause
            // 
            this.txtbxFactor_WhereClause.Location = new System.Drawing.Point(388, 12);
            this.txtbxFactor_WhereClause.Name = "txtbxFactor_WhereClause";
            this.txtbxFactor_WhereClause.Size = new System.Drawing.Size(100, 20);
            this.txtbxFactor_WhereClause.TabIndex = 0;
            this.txtbxFactor_WhereClause.TabStop = false;
            this.txtbxFactor_WhereClause.Visible = false;
            // 
            // grpbxFactorValueChoice
            // 
            this.grpbxFactorValueChoice.Controls.Add(this.pnlFactor_ProxSettings);
            this.grpbxFactorValueChoice.Controls.Add(this.pnlFactor_GridValue);
            this.grpbxFactorValueChoice.Controls.Add(this.pnlFactor_Requirement);
            this.grpbxFactorValueChoice.Controls.Add(this.pnlFactor_Overlap);
            this.grpbxFactorValueChoice.Controls.Add(this.pnlFactor_FromAttribute);
            this.grpbxFactorValueChoice.Controls.Add(this.pnlDividerLine);
            this.grpbxFactorValueChoice.Controls.Add(this.rdoFactor_Proximity);
            this.grpbxFactorValueChoice.Controls.Add(this.rdoFactor_GridValue);
            this.grpbxFactorValueChoice.Controls.Add(this.rdoFactor_Overlap);
            this.grpbxFactorValueChoice.Controls.Add(this.rdoFactor_FromAttribute);
            this.grpbxFactorValueChoice.Controls.Add(this.grpbxWhereCondition);
            this.grpbxFactorValueChoice.Location = new System.Drawing.Point(7, 61);
            this.grpbxFactorValueChoice.Name = "grpbxFactorValueChoice";
            this.grpbxFactorValueChoice.Size = new System.Drawing.Size(484, 219);
            this.grpbxFactorValueChoice.TabIndex = 1;
            this.grpbxFactorValueChoice.TabStop = false;
            this.grpbxFactorValueChoice.Text = "How the value of this factor is determined:";
            // 
            // pnlFactor_ProxSettings
            // 
            this.pnlFactor_ProxSettings.Controls.Add(this.cboFactor_ProxMaxDist);
            this.pnlFactor_ProxSettings.Controls.Add(this.pnlFactor_Proximity);
            this.pnlFactor_ProxSettings.Controls.Add(this.lblFactor_ProxType);
            this.pnlFactor_ProxSettings.Controls.Add(this.lblFactor_ProxMaxDistUnits);
            this.pnlFactor_ProxSettings.Controls.Add(this.cboFactor_ProxRequiredOpt);
            this.pnlFactor_ProxSettings.Controls.Add(this.lblFactor_ProxMaxDist);
            this.pnlFactor_ProxSettings.Controls.Add(this.cboFactor_ProxType);
            this.pnlFactor_ProxSettings.Controls.Add(this.cboFactor_ProxRequiredInput);
            this.pnlFactor_ProxSettings.Controls.Add(this.lblFactor_ProxDistance);
            this.pnlFactor_ProxSettings.Controls.Add(this.cboFactor_ProxTargetAtt);
            this.pnlFactor_ProxSettings.Controls.Add(this.lblFactor_ProxTargetAtt);
            this.pnlFactor_ProxSettings.Controls.Add(this.cboFactor_ProxLayer);
            this.pnlFactor_ProxSettings.Controls.Add(this.lblFactor_ProxLayer);
            this.pnlFactor_ProxSettings.Location = new System.Drawing.Point(259, 8);
            this.pnlFactor_ProxSettings.Name = "pnlFactor_ProxSettings";
            this.pnlFactor_ProxSettings.Size = new System.Drawing.Size(219, 211);
            this.pnlFactor_ProxSettings.TabIndex = 19;
            this.pnlFactor_ProxSettings.Visible = false;
            // 
            // cboFactor_ProxMaxDist
            // 
            this.cboFactor_ProxMaxDist.Items.AddRange(new object[] {
            "",
            "Indicator...",
            "Assumption..."});
            this.cboFactor_ProxMaxDist.Location = new System.Drawing.Point(24, 141);
            this.cboFactor_ProxMaxDist.Name = "cboFactor_ProxMaxDist";
            this.cboFactor_ProxMaxDist.Size = new System.Drawing.Size(134, 21);
            this.cboFactor_ProxMaxDist.TabIndex = 25;
            this.cboFactor_ProxMaxDist.SelectedIndexChanged += new System.EventHandler(this.GetInputElement);
            // 
            // pnlFactor_Proximity
            // 
            this.pnlFactor_Proximity.Controls.Add(this.cboFactor_ProximityRule);
            this.pnlFactor_Proximity.Controls.Add(this.lblFactor_ProximityRule2);
            this.pnlFactor_Proximity.Controls.Add(this.lblFactor_ProximityRule1);
            this.pnlFactor_Proximity.Location = new System.Drawing.Point(0, 165);
            this.pnlFactor_Proximity.Name = "pnlFactor_Proximity";
            this.pnlFactor_Proximity.Size = new System.Drawing.Size(219, 43);
            this.pnlFactor_Proximity.TabIndex = 6;
            this.pnlFactor_Proximity.Visible = false;
            // 
            // cboFactor_ProximityRule
            // 
            this.cboFactor_ProximityRule.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboFactor_ProximityRule.Items.AddRange(new object[] {
            "Higher",
            "Lower"});
            this.cboFactor_ProximityRule.Location = new System.Drawing.Point(24, 15);
            this.cboFactor_ProximityRule.Name = "cboFactor_ProximityRule";
            this.cboFactor_ProximityRule.Size = new System.Drawing.Size(64, 21);
            this.cboFactor_ProximityRule.TabIndex = 2;
            // 
            // lblFactor_ProximityRule2
            // 
            this.lblFactor_ProximityRule2.Location = new System.Drawing.Point(96, 18);
            this.lblFactor_ProximityRule2.Name = "lblFactor_ProximityRule2";
            this.lblFactor_ProximityRule2.Size = new System.Drawing.Size(96, 16);
            this.lblFactor_ProximityRule2.TabIndex = 0;
            this.lblFactor_ProximityRule2.Text = "scores";
            // 
            // lblFactor_ProximityRule1
            // 
            this.lblFactor_ProximityRule1.Location = new System.Drawing.Point(4, 0);
            this.lblFactor_ProximityRule1.Name = "lblFactor_ProximityRule1";
            this.lblFactor_ProximityRule1.Size = new System.Drawing.Size(205, 16);
            this.lblFactor_ProximityRule1.TabIndex = 0;
            this.lblFactor_ProximityRule1.Text = "(5)  Closer proximity produces ";
            // 
            // lblFactor_ProxType
            // 
            this.lblFactor_ProxType.AutoSize = true;
            this.lblFactor_ProxType.Location = new System.Drawing.Point(4, 4);
            this.lblFactor_ProxType.Name = "lblFactor_ProxType";
            this.lblFactor_ProxType.Size = new System.Drawing.Size(93, 13);
            this.lblFactor_ProxType.TabIndex = 24;
            this.lblFactor_ProxType.TabStop = true;
            this.lblFactor_ProxType.Text = "(1) Proximity Type:";
            this.lblFactor_ProxType.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.lblFactor_ProxType_LinkClicked);
            // 
            // lblFactor_ProxMaxDistUnits
            // 
            this.lblFactor_ProxMaxDistUnits.AutoSize = true;
            this.lblFactor_ProxMaxDistUnits.Location = new System.Drawing.Point(161, 145);
            this.lblFactor_ProxMaxDistUnits.Name = "lblFactor_ProxMaxDistUnits";
            this.lblFactor_ProxMaxDistUnits.Size = new System.Drawing.Size(52, 13);
            this.lblFactor_ProxMaxDistUnits.TabIndex = 23;
            this.lblFactor_ProxMaxDistUnits.Text = "map units";
            // 
            // cboFactor_ProxRequiredOpt
            // 
            this.cboFactor_ProxRequiredOpt.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboFactor_ProxRequiredOpt.Items.AddRange(new object[] {
            "<",
            "<=",
            "<>",
            "=",
            ">",
            ">="});
            this.cboFactor_ProxRequiredOpt.Location = new System.Drawing.Point(24, 182);
            this.cboFactor_ProxRequiredOpt.Name = "cboFactor_ProxRequiredOpt";
            this.cboFactor_ProxRequiredOpt.Size = new System.Drawing.Size(40, 21);
            this.cboFactor_ProxRequiredOpt.TabIndex = 20;
            // 
            // lblFactor_ProxMaxDist
            // 
            this.lblFactor_ProxMaxDist.Location = new System.Drawing.Point(4, 127);
            this.lblFactor_ProxMaxDist.Name = "lblFactor_ProxMaxDist";
            this.lblFactor_ProxMaxDist.Size = new System.Drawing.Size(206, 16);
            this.lblFactor_ProxMaxDist.TabIndex = 21;
            this.lblFactor_ProxMaxDist.Text = "(4) Include features within this distance:";
            this.lblFactor_ProxMaxDist.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // cboFactor_ProxType
            // 
            this.cboFactor_ProxType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboFactor_ProxType.Location = new System.Drawing.Point(24, 21);
            this.cboFactor_ProxType.Name = "cboFactor_ProxType";
            this.cboFactor_ProxType.Size = new System.Drawing.Size(185, 21);
            this.cboFactor_ProxType.TabIndex = 19;
            this.cboFactor_ProxType.SelectedIndexChanged += new System.EventHandler(this.ToggleMode_FactorProxType);
            // 
            // cboFactor_ProxRequiredInput
            // 
            this.cboFactor_ProxRequiredInput.Items.AddRange(new object[] {
            "",
            "Indicator...",
            "Assumption..."});
            this.cboFactor_ProxRequiredInput.Location = new System.Drawing.Point(70, 184);
            this.cboFactor_ProxRequiredInput.Name = "cboFactor_ProxRequiredInput";
            this.cboFactor_ProxRequiredInput.Size = new System.Drawing.Size(138, 21);
            this.cboFactor_ProxRequiredInput.TabIndex = 9;
            this.cboFactor_ProxRequiredInput.SelectedIndexChanged += new System.EventHandler(this.GetInputElement);
            // 
            // lblFactor_ProxDistance
            // 
            this.lblFactor_ProxDistance.Location = new System.Drawing.Point(4, 165);
            this.lblFactor_ProxDistance.Name = "lblFactor_ProxDistance";
            this.lblFactor_ProxDistance.Size = new System.Drawing.Size(212, 16);
            this.lblFactor_ProxDistance.TabIndex = 8;
            this.lblFactor_ProxDistance.Text = "(5) Exclude Features with average value:";
            this.lblFactor_ProxDistance.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // cboFactor_ProxTargetAtt
            // 
            this.cboFactor_ProxTargetAtt.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboFactor_ProxTargetAtt.Location = new System.Drawing.Point(24, 104);
            this.cboFactor_ProxTargetAtt.Name = "cboFactor_ProxTargetAtt";
            this.cboFactor_ProxTargetAtt.Size = new System.Drawing.Size(185, 21);
            this.cboFactor_ProxTargetAtt.Sorted = true;
            this.cboFactor_ProxTargetAtt.TabIndex = 7;
            // 
            // lblFactor_ProxTargetAtt
            // 
            this.lblFactor_ProxTargetAtt.Location = new System.Drawing.Point(4, 85);
            this.lblFactor_ProxTargetAtt.Name = "lblFactor_ProxTargetAtt";
            this.lblFactor_ProxTargetAtt.Size = new System.Drawing.Size(206, 16);
            this.lblFactor_ProxTargetAtt.TabIndex = 6;
            this.lblFactor_ProxTargetAtt.Text = "(3) Specify Target Attribute:";
            this.lblFactor_ProxTargetAtt.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // cboFactor_ProxLayer
            // 
            this.cboFactor_ProxLayer.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboFactor_ProxLayer.Location = new System.Drawing.Point(24, 63);
            this.cboFactor_ProxLayer.Name = "cboFactor_ProxLayer";
            this.cboFactor_ProxLayer.Size = new System.Drawing.Size(185, 21);
            this.cboFactor_ProxLayer.Sorted = true;
            this.cboFactor_ProxLayer.TabIndex = 5;
            this.cboFactor_ProxLayer.SelectedIndexChanged += new System.EventHandler(this.cboFactor_ProxLayer_SelectedIndexChanged);
            // 
            // lblFactor_ProxLayer
            // 
            this.lblFactor_ProxLayer.Location = new System.Drawing.Point(4, 44);
            this.lblFactor_ProxLayer.Name = "lblFactor_ProxLayer";
            this.lblFactor_ProxLayer.Size = new System.Drawing.Size(205, 16);
            this.lblFactor_ProxLayer.TabIndex = 4;
            this.lblFactor_ProxLayer.Text = "(2) Specify Layer:";
            this.lblFactor_ProxLayer.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // pnlFactor_GridValue
            // 
            this.pnlFactor_GridValue.Controls.Add(this.lblFactor_GridValueRule3);
            this.pnlFactor_GridValue.Controls.Add(this.cboFactor_GridValueRule);
            this.pnlFactor_GridValue.Controls.Add(this.lblFactor_GridValueRule2);
            this.pnlFactor_GridValue.Controls.Add(this.cboFactor_GridValueLayer);
            this.pnlFactor_GridValue.Controls.Add(this.lblFactor_GridValueLayer);
            this.pnlFactor_GridValue.Controls.Add(this.lblFactor_GridValueRule1);
            this.pnlFactor_GridValue.Location = new System.Drawing.Point(259, 8);
            this.pnlFactor_GridValue.Name = "pnlFactor_GridValue";
            this.pnlFactor_GridValue.Size = new System.Drawing.Size(219, 202);
            this.pnlFactor_GridValue.TabIndex = 9;
            this.pnlFactor_GridValue.Visible = false;
            // 
            // lblFactor_GridValueRule3
            // 
            this.lblFactor_GridValueRule3.Location = new System.Drawing.Point(24, 76);
            this.lblFactor_GridValueRule3.Name = "lblFactor_GridValueRule3";
            this.lblFactor_GridValueRule3.Size = new System.Drawing.Size(184, 16);
            this.lblFactor_GridValueRule3.TabIndex = 5;
            this.lblFactor_GridValueRule3.Text = "from higher average grid values.";
            // 
            // cboFactor_GridValueRule
            // 
            this.cboFactor_GridValueRule.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboFactor_GridValueRule.Items.AddRange(new object[] {
            "Higher",
            "Lower"});
            this.cboFactor_GridValueRule.Location = new System.Drawing.Point(24, 50);
            this.cboFactor_GridValueRule.Name = "cboFactor_GridValueRule";
            this.cboFactor_GridValueRule.Size = new System.Drawing.Size(64, 21);
            this.cboFactor_GridValueRule.TabIndex = 6;
            // 
            // lblFactor_GridValueRule2
            // 
            this.lblFactor_GridValueRule2.Location = new System.Drawing.Point(92, 50);
            this.lblFactor_GridValueRule2.Name = "lblFactor_GridValueRule2";
            this.lblFactor_GridValueRule2.Size = new System.Drawing.Size(96, 16);
            this.lblFactor_GridValueRule2.TabIndex = 3;
            this.lblFactor_GridValueRule2.Text = "scores result";
            // 
            // cboFactor_GridValueLayer
            // 
            this.cboFactor_GridValueLayer.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboFactor_GridValueLayer.Location = new System.Drawing.Point(24, 21);
            this.cboFactor_GridValueLayer.Name = "cboFactor_GridValueLayer";
            this.cboFactor_GridValueLayer.Size = new System.Drawing.Size(185, 21);
            this.cboFactor_GridValueLayer.Sorted = true;
            this.cboFactor_GridValueLayer.TabIndex = 1;
            // 
            // lblFactor_GridValueLayer
            // 
            this.lblFactor_GridValueLayer.Location = new System.Drawing.Point(4, 2);
            this.lblFactor_GridValueLayer.Name = "lblFactor_GridValueLayer";
            this.lblFactor_GridValueLayer.Size = new System.Drawing.Size(174, 16);
            this.lblFactor_GridValueLayer.TabIndex = 0;
            this.lblFactor_GridValueLayer.Text = "(1) Grid Layer";
            this.lblFactor_GridValueLayer.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lblFactor_GridValueRule1
            // 
            this.lblFactor_GridValueRule1.Location = new System.Drawing.Point(4, 50);
            this.lblFactor_GridValueRule1.Name = "lblFactor_GridValueRule1";
            this.lblFactor_GridValueRule1.Size = new System.Drawing.Size(20, 16);
            this.lblFactor_GridValueRule1.TabIndex = 4;
            this.lblFactor_GridValueRule1.Text = "(2)";
            // 
            // pnlFactor_Requirement
            // 
            this.pnlFactor_Requirement.Controls.Add(this.lblFactor_Requirement2);
            this.pnlFactor_Requirement.Controls.Add(this.cboFactor_RequiredInput);
            this.pnlFactor_Requirement.Controls.Add(this.lblFactor_Requirement);
            this.pnlFactor_Requirement.Controls.Add(this.cboFactor_RequiredOpt);
            this.pnlFactor_Requirement.Location = new System.Drawing.Point(259, 53);
            this.pnlFactor_Requirement.Name = "pnlFactor_Requirement";
            this.pnlFactor_Requirement.Size = new System.Drawing.Size(219, 157);
            this.pnlFactor_Requirement.TabIndex = 18;
            this.pnlFactor_Requirement.Visible = false;
            // 
            // lblFactor_Requirement2
            // 
            this.lblFactor_Requirement2.AutoSize = true;
            this.lblFactor_Requirement2.Location = new System.Drawing.Point(24, 58);
            this.lblFactor_Requirement2.Name = "lblFactor_Requirement2";
            this.lblFactor_Requirement2.Size = new System.Drawing.Size(35, 13);
            this.lblFactor_Requirement2.TabIndex = 13;
            this.lblFactor_Requirement2.Text = "label1";
            // 
            // cboFactor_RequiredInput
            // 
            this.cboFactor_RequiredInput.Items.AddRange(new object[] {
            "",
            "Indicator...",
            "Assumption..."});
            this.cboFactor_RequiredInput.Location = new System.Drawing.Point(71, 34);
            this.cboFactor_RequiredInput.Name = "cboFactor_RequiredInput";
            this.cboFactor_RequiredInput.Size = new System.Drawing.Size(138, 21);
            this.cboFactor_RequiredInput.TabIndex = 12;
            this.cboFactor_RequiredInput.SelectedIndexChanged += new System.EventHandler(this.GetInputElement);
            // 
            // lblFactor_Requirement
            // 
            this.lblFactor_Requirement.Location = new System.Drawing.Point(4, 4);
            this.lblFactor_Requirement.Name = "lblFactor_Requirement";
            this.lblFactor_Requirement.Size = new System.Drawing.Size(212, 27);
            this.lblFactor_Requirement.TabIndex = 3;
            this.lblFactor_Requirement.Text = "(2)  Exclude features with proximity:";
            this.lblFactor_Requirement.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // cboFactor_RequiredOpt
            // 
            this.cboFactor_RequiredOpt.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboFactor_RequiredOpt.Items.AddRange(new object[] {
            "<",
            "<=",
            "<>",
            "=",
            ">",
            ">="});
            this.cboFactor_RequiredOpt.Location = new System.Drawing.Point(24, 34);
            this.cboFactor_RequiredOpt.Name = "cboFactor_RequiredOpt";
            this.cboFactor_RequiredOpt.Size = new System.Drawing.Size(40, 21);
            this.cboFactor_RequiredOpt.TabIndex = 2;
            // 
            // pnlFactor_Overlap
            // 
            this.pnlFactor_Overlap.Controls.Add(this.lblFactor_OverlapRule3);
            this.pnlFactor_Overlap.Controls.Add(this.cboFactor_OverlapLayer);
            this.pnlFactor_Overlap.Controls.Add(this.cboFactor_OverlapRule);
            this.pnlFactor_Overlap.Controls.Add(this.lblFactor_OverlapRule2);
            this.pnlFactor_Overlap.Controls.Add(this.lblFactor_OverlapLayer);
            this.pnlFactor_Overlap.Controls.Add(this.lblFactor_OverlapRule1);
            this.pnlFactor_Overlap.Location = new System.Drawing.Point(259, 8);
            this.pnlFactor_Overlap.Name = "pnlFactor_Overlap";
            this.pnlFactor_Overlap.Size = new System.Drawing.Size(219, 202);
            this.pnlFactor_Overlap.TabIndex = 7;
            this.pnlFactor_Overlap.Visible = false;
            // 
            // lblFactor_OverlapRule3
            // 
            this.lblFactor_OverlapRule3.Location = new System.Drawing.Point(24, 76);
            this.lblFactor_OverlapRule3.Name = "lblFactor_OverlapRule3";
            this.lblFactor_OverlapRule3.Size = new System.Drawing.Size(168, 16);
            this.lblFactor_OverlapRule3.TabIndex = 0;
            this.lblFactor_OverlapRule3.Text = "from more overlap.";
            // 
            // cboFactor_OverlapLayer
            // 
            this.cboFactor_OverlapLayer.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboFactor_OverlapLayer.Location = new System.Drawing.Point(24, 21);
            this.cboFactor_OverlapLayer.Name = "cboFactor_OverlapLayer";
            this.cboFactor_OverlapLayer.Size = new System.Drawing.Size(185, 21);
            this.cboFactor_OverlapLayer.Sorted = true;
            this.cboFactor_OverlapLayer.TabIndex = 1;
            this.cboFactor_OverlapLayer.SelectedIndexChanged += new System.EventHandler(this.ToggleFactorTargetField);
            // 
            // cboFactor_OverlapRule
            // 
            this.cboFactor_OverlapRule.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboFactor_OverlapRule.Items.AddRange(new object[] {
            "Higher",
            "Lower"});
            this.cboFactor_OverlapRule.Location = new System.Drawing.Point(24, 50);
            this.cboFactor_OverlapRule.Name = "cboFactor_OverlapRule";
            this.cboFactor_OverlapRule.Size = new System.Drawing.Size(64, 21);
            this.cboFactor_OverlapRule.TabIndex = 2;
            // 
            // lblFactor_OverlapRule2
            // 
            this.lblFactor_OverlapRule2.Location = new System.Drawing.Point(92, 50);
            this.lblFactor_OverlapRule2.Name = "lblFactor_OverlapRule2";
            this.lblFactor_OverlapRule2.Size = new System.Drawing.Size(96, 16);
            this.lblFactor_OverlapRule2.TabIndex = 0;
            this.lblFactor_OverlapRule2.Text = "scores result";
            // 
            // lblFactor_OverlapLayer
            // 
            this.lblFactor_OverlapLayer.Location = new System.Drawing.Point(4, 2);
            this.lblFactor_OverlapLayer.Name = "lblFactor_OverlapLayer";
            this.lblFactor_OverlapLayer.Size = new System.Drawing.Size(188, 16);
            this.lblFactor_OverlapLayer.TabIndex = 0;
            this.lblFactor_OverlapLayer.Text = "(1)  Specify layer:";
            this.lblFactor_OverlapLayer.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // lblFactor_OverlapRule1
            // 
            this.lblFactor_OverlapRule1.Location = new System.Drawing.Point(4, 50);
            this.lblFactor_OverlapRule1.Name = "lblFactor_OverlapRule1";
            this.lblFactor_OverlapRule1.Size = new System.Drawing.Size(20, 16);
            this.lblFactor_OverlapRule1.TabIndex = 0;
            this.lblFactor_OverlapRule1.Text = "(2)";
            // 
            // pnlFactor_FromAttribute
            // 
            this.pnlFactor_FromAttribute.Controls.Add(this.lblFactor_FromFieldRule3);
            this.pnlFactor_FromAttribute.Controls.Add(this.cboFactor_FromFieldRule);
            this.pnlFactor_FromAttribute.Controls.Add(this.lblFactor_FromFieldRule2);
            this.pnlFactor_FromAttribute.Controls.Add(this.lblFactor_FromFieldRule1);
            this.pnlFactor_FromAttribute.Controls.Add(this.cboFactor_FromAttributeField);
            this.pnlFactor_FromAttribute.Controls.Add(this.lblFactor_FromAttributeField);
            this.pnlFactor_FromAttribute.Location = new System.Drawing.Point(259, 8);
            this.pnlFactor_FromAttribute.Name = "pnlFactor_FromAttribute";
            this.pnlFactor_FromAttribute.Size = new System.Drawing.Size(219, 202);
            this.pnlFactor_FromAttribute.TabIndex = 8;
            this.pnlFactor_FromAttribute.Visible = false;
            // 
            // lblFactor_FromFieldRule3
            // 
            this.lblFactor_FromFieldRule3.Location = new System.Drawing.Point(24, 76);
            this.lblFactor_FromFieldRule3.Name = "lblFactor_FromFieldRule3";
            this.lblFactor_FromFieldRule3.Size = new System.Drawing.Size(164, 16);
            this.lblFactor_FromFieldRule3.TabIndex = 5;
            this.lblFactor_FromFieldRule3.Text = "from higher field values.";
            // 
            // cboFactor_FromFieldRule
            // 
            this.cboFactor_FromFieldRule.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboFactor_FromFieldRule.Items.AddRange(new object[] {
            "Higher",
            "Lower"});
            this.cboFactor_FromFieldRule.Location = new System.Drawing.Point(24, 50);
            this.cboFactor_FromFieldRule.Name = "cboFactor_FromFieldRule";
            this.cboFactor_FromFieldRule.Size = new System.Drawing.Size(64, 21);
            this.cboFactor_FromFieldRule.TabIndex = 6;
            // 
            // lblFactor_FromFieldRule2
            // 
            this.lblFactor_FromFieldRule2.Location = new System.Drawing.Point(92, 50);
            this.lblFactor_FromFieldRule2.Name = "lblFactor_FromFieldRule2";
            this.lblFactor_FromFieldRule2.Size = new System.Drawing.Size(96, 16);
            this.lblFactor_FromFieldRule2.TabIndex = 3;
            this.lblFactor_FromFieldRule2.Text = "scores result";
            // 
            // lblFactor_FromFieldRule1
            // 
            this.lblFactor_FromFieldRule1.Location = new System.Drawing.Point(4, 50);
            this.lblFactor_FromFieldRule1.Name = "lblFactor_FromFieldRule1";
            this.lblFactor_FromFieldRule1.Size = new System.Drawing.Size(20, 16);
            this.lblFactor_FromFieldRule1.TabIndex = 4;
            this.lblFactor_FromFieldRule1.Text = "(2)";
            // 
            // cboFactor_FromAttributeField
            // 
            this.cboFactor_FromAttributeField.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cboFactor_FromAttributeField.Location = new System.Drawing.Point(24, 21);
            this.cboFactor_FromAttributeField.Name = "cboFactor_FromAttributeField";
            this.cboFactor_FromAttributeField.Size = new System.Drawing.Size(185, 21);
            this.cboFactor_FromAttributeField.Sorted = true;
            this.cboFactor_FromAttributeField.TabIndex = 1;
            // 
            // lblFactor_FromAttributeField
            // 
            this.lblFactor_FromAttributeField.Location = new System.Drawing.Point(4, 2);
            this.lblFactor_FromAttributeField.Name = "lblFactor_FromAttributeField";
            this.lblFactor_FromAttributeField.Size = new System.Drawing.Size(184, 16);
            this.lblFactor_FromAttributeField.TabIndex = 0;
            this.lblFactor_FromAttributeField.Text = "(1)  Specify field:";
            this.lblFactor_FromAttributeField.TextAlign = System.Drawing.ContentAlignment.MiddleLeft;
            // 
            // pnlDividerLine
            // 
            this.pnlDividerLine.BackColor = System.Drawing.Color.CornflowerBlue;
            this.pnlDividerLine.ForeColor = System.Drawing.Color.CornflowerBlue;
            this.pnlDividerLine.Location = new System.Drawing.Point(252, 12);
            this.pnlDividerLine.Name = "pnlDividerLine";
            this.pnlDividerLine.Size = new System.Drawing.Size(1, 197);
            this.pnlDividerLine.TabIndex = 0;
            // 
            // rdoFactor_Proximity
            // 
            this.rdoFactor_Proximity.Checked = true;
            this.rdoFactor_Proximity.Location = new System.Drawing.Point(20, 24);
            this.rdoFactor_Proximity.Name = "rdoFactor_Proximity";
            this.rdoFactor_Proximity.Size = new System.Drawing.Size(228, 20);
            this.rdoFactor_Proximity.TabIndex = 2;
            this.rdoFactor_Proximity.TabStop = true;
            this.rdoFactor_Proximity.Tag = "Proximity";
            this.rdoFactor_Proximity.Text = "Proximity to other features.";
            this.rdoFactor_Proximity.CheckedChanged += new System.EventHandler(this.ToggleMode_FactorMethod);
            // 
            // rdoFactor_GridValue
            // 
            this.rdoFactor_GridValue.Location = new System.Drawing.Point(20, 84);
            this.rdoFactor_GridValue.Name = "rdoFactor_GridValue";
            this.rdoFactor_GridValue.Size = new System.Drawing.Size(228, 24);
            this.rdoFactor_GridValue.TabIndex = 4;
            this.rdoFactor_GridValue.Tag = "Grid";
            this.rdoFactor_GridValue.Text = "Average value of underlying grid.";
            this.rdoFactor_GridValue.CheckedChanged += new System.EventHandler(this.ToggleMode_FactorMethod);
            // 
            // rdoFactor_Overlap
            // 
            this.rdoFactor_Overlap.Location = new System.Drawing.Point(20, 54);
            this.rdoFactor_Overlap.Name = "rdoFactor_Overlap";
            this.rdoFactor_Overlap.Size = new System.Drawing.Size(228, 20);
            this.rdoFactor_Overlap.TabIndex = 3;
            this.rdoFactor_Overlap.Tag = "Overlap";
            this.rdoFactor_Overlap.Text = "Amount of overlap with another layer.";
            this.rdoFactor_Overlap.CheckedChanged += new System.EventHandler(this.ToggleMode_FactorMethod);
            // 
            // rdoFactor_FromAttribute
            // 
            this.rdoFactor_FromAttribute.Location = new System.Drawing.Point(20, 118);
            this.rdoFactor_FromAttribute.Name = "rdoFactor_FromAttribute";
            this.rdoFactor_FromAttribute.Size = new System.Drawing.Size(228, 24);
            this.rdoFactor_FromAttribute.TabIndex = 5;
            this.rdoFactor_FromAttribute.Tag = "Attribute";
            this.rdoFactor_FromAttribute.Text = "From an existing numeric attribute.";
            this.rdoFactor_FromAttribute.CheckedChanged += new System.EventHandler(this.ToggleMode_FactorMethod);
            // 
            // grpbxWhereCondition
            // 
            this.grpbxWhereCondition.Controls.Add(this.lblWhereCondition);
            this.grpbxWhereCondition.Controls.Add(this.btnWhereCondition_Add);
            this.grpbxWhereCondition.Controls.Add(this.btnWhereCondition_Delete);
            this.grpbxWhereCondition.Controls.Add(this.btnWhereCondition_Edit);
            this.grpbxWhereCondition.Location = new System.Drawing.Point(6, 162);
            this.grpbxWhereCondition.Name = "grpbxWhereCondition";
            this.grpbxWhereCondition.Size = new System.Drawing.Size(242, 48);
            this.grpbxWhereCondition.TabIndex = 12;
            this.grpbxWhereCondition.TabStop = false;
            this.grpbxWhereCondition.Text = "Where Condition (Optional)";
            // 
            // lblWhereCondition
            // 
            this.lblWhereCondition.Location = new System.Drawing.Point(6, 21);
            this.lblWhereCondition.Name = "lblWhereCondition";
            this.lblWhereCondition.Size = new System.Drawing.Size(99, 20);
            this.lblWhereCondition.TabIndex = 10;
            this.lblWhereCondition.Text = "No condition exists";
            // 
            // btnWhereCondition_Add
            // 
            this.btnWhereCondition_Add.BackColor = System.Drawing.SystemColors.Control;
            this.btnWhereCondition_Add.Location = new System.Drawing.Point(177, 16);
            this.btnWhereCondition_Add.Name = "btnWhereCondition_Add";
            this.btnWhereCondition_Add.Size = new System.Drawing.Size(60, 23);
            this.btnWhereCondition_Add.TabIndex = 9;
            this.btnWhereCondition_Add.Text = "Add";
            this.btnWhereCondition_Add.UseVisualStyleBackColor = false;
            this.btnWhereCondition_Add.Click += new System.EventHandler(this.btnWhereCondition_Click);
            // 
            // btnWhereCondition_Delete
            // 
            this.btnWhereCondition_Delete.BackColor = System.Drawing.SystemColors.Control;
            this.btnWhereCondition_Delete.Location = new System.Drawing.Point(177, 16);
            this.btnWhereCondition_Delete.Name = "btnWhereCondition_Delete";
            this.btnWhereCondition_Delete.Size = new System.Drawing.Size(60, 23);
            this.btnWhereCondition_Delete.TabIndex = 11;
            this.btnWhereCondition_Delete.Text = "Delete";
            this.btnWhereCondition_Delete.UseVisualStyleBackColor = false;
            this.btnWhereCondition_Delete.Visible = false;
            this.btnWhereCondition_Delete.Click += new System.EventHandler(this.btnWhereCondition_Delete_Click);
            // 
            // btnWhereCondition_Edit
            // 
            this.btnWhereCondition_Edit.BackColor = System.Drawing.SystemColors.Control;
            this.btnWhereCondition_Edit.Location = new System.Drawing.Point(111, 16);
            this.btnWhereCondition_Edit.Name = "btnWhereCondition_Edit";
            this.btnWhereCondition_Edit.Size = new System.Drawing.Size(60, 23);
            this.btnWhereCondition_Edit.TabIndex = 12;
            this.btnWhereCondition_Edit.Text = "Edit";
            this.btnWhereCondition_Edit.UseVisualStyleBackColor = false;
            this.btnWhereCondition_Edit.Visible = false;
            this.btnWhereCondition_Edit.Click += new System.EventHandler(this.btnWhereCondition_Click);
            // 
            // txtbxFactorName
            // 
            this.txtbxFactorName.Location = new System.Drawing.Point(220, 12);
            this.txtbxFactorName.Name = "txtbxFactorName";
            this.txtbxFactorName.Size = new System.Drawing.Size(140, 20);
            this.txtbxFactorName.TabIndex = 0;
            // 
            // lblFactorName1
            // 
            this.lblFactorName1.Location = new System.Drawing.Point(4, 16);
            this.lblFactorName1.Name = "lblFactorName1";
            this.lblFactorName1.Size = new System.Drawing.Size(216, 16);
            this.lblFactorName1.TabIndex = 11;
            this.lblFactorName1.Text = "Type a name for this suitability factor:";
            // 
            // lblNewFactor
            // 
            this.lblNewFactor.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold);
            this.lblNewFactor.Location = new System.Drawing.Point(4, 0);
            this.lblNewFactor.Name = "lblNewFactor";
            this.lblNewFactor.Size = new System.Drawing.Size(488, 20);
            this.lblNewFactor.TabIndex = 0;
            this.lblNewFactor.Text = "New Suitability Factor";
            // 
            // wzdFactors_VariableWeighting
            // 
            this.wzdFactors_VariableWeighting.Controls.Add(this.grpYesNoOption);
            this.wzdFactors_VariableWeighting.Controls.Add(this.grpVariableWeighting);
            this.wzdFactors_VariableWeighting.FinishButtonEnabled = ActiproSoftware.Wizard.WizardButtonEnabledDefault.True;
            this.wzdFactors_VariableWeighting.FinishButtonVisible = false;
            this.wzdFactors_VariableWeighting.HelpButtonVisible = false;
            this.wzdFactors_VariableWeighting.Location = new System.Drawing.Point(17, 76);
            this.wzdFactors_VariableWeighting.Name = "wzdFactors_VariableWeighting";
            this.wzdFactors_VariableWeighting.NextButtonEnabled = ActiproSoftware.Wizard.WizardButtonEnabledDefault.False;
            this.wzdFactors_VariableWeighting.PageCaption = "Set up Suitability Factor";
            this.wzdFactors_VariableWeighting.PageDescription = "Create assumptions (optional).";
            this.wzdFactors_VariableWeighting.PageTitleBarText = "Set up Suitability Factor";
            this.wzdFactors_VariableWeighting.Size = new System.Drawing.Size(494, 280);
            this.wzdFactors_VariableWeighting.TabIndex = 1;
            this.wzdFactors_VariableWeighting.NextButtonClick += new ActiproSoftware.Wizard.WizardPageCancelEventHandler(this.wzdFactors_VariableWeighting_NextButtonClick);
            this.wzdFactors_VariableWeighting.Paint += new PaintEventHandler(this.wzdFactors_VariableWeighting_Paint);
            // 
            // grpYesNoOption
            // 
            this.grpYesNoOption.Controls.Add(this.lblIncludeVariable);
            this.grpYesNoOption.Controls.Add(this.lblIncludeVariableDescription);
            this.grpYesNoOption.Controls.Add(this.rdoCreateAssum_No);
            this.grpYesNoOption.Controls.Add(this.rdoCreateAssum_Yes);
            this.grpYesNoOption.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold);
            this.grpYesNoOption.Location = new System.Drawing.Point(3, 140);
            this.grpYesNoOption.Name = "grpYesNoOption";
            this.grpYesNoOption.Size = new System.Drawing.Size(488, 134);
            this.grpYesNoOption.TabIndex = 102;
            this.grpYesNoOption.TabStop = false;
            // 
            // lblIncludeVariable
            // 
            this.lblIncludeVariable.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold);
            this.lblIncludeVariable.Location = new System.Drawing.Point(6, 8);
            this.lblIncludeVariable.Name = "lblIncludeVariable";
            this.lblIncludeVariable.Size = new System.Drawing.Size(152, 20);
            this.lblIncludeVariable.TabIndex = 23;
            this.lblIncludeVariable.Text = "Yes/No Option";
            // 
            // lblIncludeVariableDescription
            // 
            this.lblIncludeVariableDescription.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular);
            this.lblIncludeVariableDescription.Location = new System.Drawing.Point(6, 28);
            this.lblIncludeVariableDescription.Name = "lblIncludeVariableDescription";
            this.lblIncludeVariableDescription.Size = new System.Drawing.Size(476, 32);
            this.lblIncludeVariableDescription.TabIndex = 20;
            this.lblIncludeVariableDescription.Text = "A Yes/No assumption allows you to choose when to include different factors in the" +
    " suitability analysis.";
            // 
            // rdoCreateAssum_No
            // 
            this.rdoCreateAssum_No.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular);
            this.rdoCreateAssum_No.Location = new System.Drawing.Point(9, 86);
            this.rdoCreateAssum_No.Name = "rdoCreateAssum_No";
            this.rdoCreateAssum_No.Size = new System.Drawing.Size(473, 24);
            this.rdoCreateAssum_No.TabIndex = 22;
            this.rdoCreateAssum_No.Tag = "No";
            this.rdoCreateAssum_No.Text = "Do not create a Yes/No assumption.";
            // 
            // rdoCreateAssum_Yes
            // 
            this.rdoCreateAssum_Yes.Checked = true;
            this.rdoCreateAssum_Yes.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular);
            this.rdoCreateAssum_Yes.Location = new System.Drawing.Point(9, 63);
            this.rdoCreateAssum_Yes.Name = "rdoCreateAssum_Yes";
            this.rdoCreateAssum_Yes.Size = new System.Drawing.Size(473, 24);
            this.rdoCreateAssum_Yes.TabIndex = 21;
            this.rdoCreateAssum_Yes.TabStop = true;
            this.rdoCreateAssum_Yes.Tag = "Yes";
            this.rdoCreateAssum_Yes.Text = "Create a Yes/No assumption for this factor.";
            // 
            // grpVariableWeighting
            // 
            this.grpVariableWeighting.Controls.Add(this.lblVariableWeighting);
            this.grpVariableWeighting.Controls.Add(this.lblVariableWeightingDescription);
            this.grpVariableWeighting.Controls.Add(this.rdoWeightVariable_Yes);
            this.grpVariableWeighting.Controls.Add(this.rdoWeightVariable_No);
            this.grpVariableWeighting.Location = new System.Drawing.Point(3, 3);
            this.grpVariableWeighting.Name = "grpVariableWeighting";
            this.grpVariableWeighting.Size = new System.Drawing.Size(488, 134);
            this.grpVariableWeighting.TabIndex = 101;
            this.grpVariableWeighting.TabStop = false;
            // 
            // lblVariableWeighting
            // 
            this.lblVariableWeighting.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold);
            this.lblVariableWeighting.Location = new System.Drawing.Point(6, 8);
            this.lblVariableWeighting.Name = "lblVariableWeighting";
            this.lblVariableWeighting.Size = new System.Drawing.Size(129, 20);
            this.lblVariableWeighting.TabIndex = 8;
            this.lblVariableWeighting.Text = "Variable Weighting";
            // 
            // lblVariableWeightingDescription
            // 
            this.lblVariableWeightingDescription.Location = new System.Drawing.Point(6, 28);
            this.lblVariableWeightingDescription.Name = "lblVariableWeightingDescription";
            this.lblVariableWeightingDescription.Size = new System.Drawing.Size(473, 32);
            this.lblVariableWeightingDescription.TabIndex = 9;
            this.lblVariableWeightingDescription.Text = "Weighting gives you a way to put different emphasis on different factors during a" +
    "nalysis, if desired.  ";
            // 
            // rdoWeightVariable_Yes
            // 
            this.rdoWeightVariable_Yes.Checked = true;
            this.rdoWeightVariable_Yes.Location = new System.Drawing.Point(9, 63);
            this.rdoWeightVariable_Yes.Name = "rdoWeightVariable_Yes";
            this.rdoWeightVariable_Yes.Size = new System.Drawing.Size(472, 24);
            this.rdoWeightVariable_Yes.TabIndex = 10;
            this.rdoWeightVariable_Yes.TabStop = true;
            this.rdoWeightVariable_Yes.Tag = "Yes";
            this.rdoWeightVariable_Yes.Text = "Create a weighting assumption for this factor.";
            // 
            // rdoWeightVariable_No
            // 
            this.rdoWeightVariable_No.Location = new System.Drawing.Point(9, 86);
            this.rdoWeightVariable_No.Name = "rdoWeightVariable_No";
            this.rdoWeightVariable_No.Size = new System.Drawing.Size(472, 24);
            this.rdoWeightVariable_No.TabIndex = 11;
            this.rdoWeightVariable_No.Tag = "No";
            this.rdoWeightVariable_No.Text = "Do not create a weighting assumption.";
            // 
            // wzdFactorSummary
            // 
            this.wzdFactorSummary.BackButtonEnabled = ActiproSoftware.Wizard.WizardButtonEnabledDefault.False;
            this.wzdFactorSummary.Controls.Add(this.chkCreateAttributeIndex);
            this.wzdFactorSummary.Controls.Add(this.lnkTimeScopeAttribute);
            this.wzdFactorSummary.Controls.Add(this.chkbxTimeScopeAttribute);
            this.wzdFactorSummary.Controls.Add(this.lstvwFactorSummary);
            this.wzdFactorSummary.Controls.Add(this.chkbxCreateWeightChart);
            this.wzdFactorSummary.Controls.Add(this.btnDeleteFactor);
            this.wzdFactorSummary.Controls.Add(this.btnEditFactor);
            this.wzdFactorSummary.Controls.Add(this.btnDupFactor);
            this.wzdFactorSummary.Controls.Add(this.btnNewFactor);
            this.wzdFactorSummary.Controls.Add(this.chkbxRunAfterInputChange);
            this.wzdFactorSummary.Controls.Add(this.lblSummary_Instruction);
            this.wzdFactorSummary.Controls.Add(this.chkbxRunNow);
            this.wzdFactorSummary.Controls.Add(this.lblSuitabilitySummary);
            this.wzdFactorSummary.FinishButtonEnabled = ActiproSoftware.Wizard.WizardButtonEnabledDefault.False;
            this.wzdFactorSummary.HelpButtonVisible = false;
            this.wzdFactorSummary.Location = new System.Drawing.Point(17, 76);
            this.wzdFactorSummary.Name = "wzdFactorSummary";
            this.wzdFactorSummary.NextButtonVisible = false;
            this.wzdFactorSummary.PageCaption = "Set up Suitability Measure";
            this.wzdFactorSummary.PageDescription = "Create or change the factors that contribute to this measure.  Then click \'Finish\'" +
    " to run the measure calculation.";
            this.wzdFactorSummary.PageTitleBarText = "Set up Suitability Measure";
            this.wzdFactorSummary.Size = new System.Drawing.Size(494, 280);
            this.wzdFactorSummary.TabIndex = 1;
            // 
            // chkCreateAttributeIndex
            // 
            this.chkCreateAttributeIndex.AutoSize = true;
            this.chkCreateAttributeIndex.Checked = true;
            this.chkCreateAttributeIndex.CheckState = System.Windows.Forms.CheckState.Checked;
            this.chkCreateAttributeIndex.Location = new System.Drawing.Point(12, 252);
            this.chkCreateAttributeIndex.Name = "chkCreateAttributeIndex";
            this.chkCreateAttributeIndex.Size = new System.Drawing.Size(307, 17);
            this.chkCreateAttributeIndex.TabIndex = 12;
            this.chkCreateAttributeIndex.Text = "Automatically create indexes for attributes used as lookups. ";
            this.chkCreateAttributeIndex.UseVisualStyleBackColor = true;
            // 
            // lnkTimeScopeAttribute
            // 
            this.lnkTimeScopeAttribute.Location = new System.Drawing.Point(28, 224);
            this.lnkTimeScopeAttribute.Name = "lnkTimeScopeAttribute";
            this.lnkTimeScopeAttribute.Size = new System.Drawing.Size(220, 36);
            this.lnkTimeScopeAttribute.TabIndex = 9;
            this.lnkTimeScopeAttribute.TabStop = true;
            this.lnkTimeScopeAttribute.Text = "Create a TimeScope phase attribute named \'TimeScope <1>\'.";
            this.lnkTimeScopeAttribute.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.lnkTimeScopeAttribute_LinkClicked);
            // 
            // chkbxTimeScopeAttribute
            // 
            this.chkbxTimeScopeAttribute.CheckAlign = System.Drawing.ContentAlignment.TopLeft;
            this.chkbxTimeScopeAttribute.Location = new System.Drawing.Point(12, 224);
            this.chkbxTimeScopeAttribute.Name = "chkbxTimeScopeAttribute";
            this.chkbxTimeScopeAttribute.Size = new System.Drawing.Size(18, 24);
            this.chkbxTimeScopeAttribute.TabIndex = 8;
            this.chkbxTimeScopeAttribute.TextAlign = System.Drawing.ContentAlignment.TopLeft;
            // 
            // lstvwFactorSummary
            // 
            this.lstvwFactorSummary.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.lstvwFactorSummary.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.chName,
            this.chFormula,
            this.chTargetLayer,
            this.chWeighted,
            this.chRequired});
            this.lstvwFactorSummary.ContextMenu = this.cmenuSuitabilityWizard;
            this.lstvwFactorSummary.FullRowSelect = true;
            this.lstvwFactorSummary.GridLines = true;
            this.lstvwFactorSummary.Location = new System.Drawing.Point(12, 56);
            this.lstvwFactorSummary.Name = "lstvwFactorSummary";
            this.lstvwFactorSummary.Size = new System.Drawing.Size(479, 116);
            this.lstvwFactorSummary.TabIndex = 6;
            this.lstvwFactorSummary.UseCompatibleStateImageBehavior = false;
            this.lstvwFactorSummary.View = System.Windows.Forms.View.Details;
            this.lstvwFactorSummary.ColumnClick += new System.Windows.Forms.ColumnClickEventHandler(this.lstvwFactorSummary_ColumnClick);
            this.lstvwFactorSummary.SelectedIndexChanged += new System.EventHandler(this.lstvwFactorSummary_SelectedIndexChanged);
            this.lstvwFactorSummary.DoubleClick += new System.EventHandler(this.EditFactor);
            // 
            // chName
            // 
            this.chName.Text = "Factor Name";
            this.chName.Width = 130;
            // 
            // chFormula
            // 
            this.chFormula.Text = "Formula Type";
            this.chFormula.Width = 80;
            // 
            // chTargetLayer
            // 
            this.chTargetLayer.Text = "Target Layer";
            this.chTargetLayer.Width = 120;
            // 
            // chWeighted
            // 
            this.chWeighted.Text = "Weighted?";
            this.chWeighted.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.chWeighted.Width = 72;
            // 
            // chRequired
            // 
            this.chRequired.Text = "Required?";
            this.chRequired.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
            this.chRequired.Width = 72;
            // 
            // chkbxCreateWeightChart
            // 
            this.chkbxCreateWeightChart.CheckAlign = System.Drawing.ContentAlignment.TopLeft;
            this.chkbxCreateWeightChart.Checked = true;
            this.chkbxCreateWeightChart.CheckState = System.Windows.Forms.CheckState.Checked;
            this.chkbxCreateWeightChart.Enabled = false;
            this.chkbxCreateWeightChart.Location = new System.Drawing.Point(12, 198);
            this.chkbxCreateWeightChart.Name = "chkbxCreateWeightChart";
            this.chkbxCreateWeightChart.Size = new System.Drawing.Size(236, 24);
            this.chkbxCreateWeightChart.TabIndex = 7;
            this.chkbxCreateWeightChart.Text = "Create a chart comparing weights.";
            this.chkbxCreateWeightChart.TextAlign = System.Drawing.ContentAlignment.TopLeft;
            // 
            // btnDeleteFactor
            // 
            this.btnDeleteFactor.BackColor = System.Drawing.SystemColors.Control;
            this.btnDeleteFactor.Image = ((System.Drawing.Image)(resources.GetObject("btnDeleteFactor.Image")));
            this.btnDeleteFactor.Location = new System.Drawing.Point(112, 24);
            this.btnDeleteFactor.Name = "btnDeleteFactor";
            this.btnDeleteFactor.Size = new System.Drawing.Size(28, 28);
            this.btnDeleteFactor.TabIndex = 5;
            this.tooltipSuitabilityWizard.SetToolTip(this.btnDeleteFactor, "Delete the selected suitability factor(s).");
            this.btnDeleteFactor.UseVisualStyleBackColor = false;
            this.btnDeleteFactor.Click += new System.EventHandler(this.DeleteFactor);
            // 
            // btnEditFactor
            // 
            this.btnEditFactor.BackColor = System.Drawing.SystemColors.Control;
            this.btnEditFactor.Image = ((System.Drawing.Image)(resources.GetObject("btnEditFactor.Image")));
            this.btnEditFactor.Location = new System.Drawing.Point(80, 24);
            this.btnEditFactor.Name = "btnEditFactor";
            this.btnEditFactor.Size = new System.Drawing.Size(28, 28);
            this.btnEditFactor.TabIndex = 4;
            this.tooltipSuitabilityWizard.SetToolTip(this.btnEditFactor, "Edit the selected suitability factor.");
            this.btnEditFactor.UseVisualStyleBackColor = false;
            this.btnEditFactor.Click += new System.EventHandler(this.EditFactor);
            // 
            // btnDupFactor
            // 
            this.btnDupFactor.BackColor = System.Drawing.SystemColors.Control;
            this.btnDupFactor.Image = ((System.Drawing.Image)(resources.GetObject("btnDupFactor.Image")));
            this.btnDupFactor.Location = new System.Drawing.Point(48, 24);
            this.btnDupFactor.Name = "btnDupFactor";
            this.btnDupFactor.Size = new System.Drawing.Size(28, 28);
            this.btnDupFactor.TabIndex = 3;
            this.tooltipSuitabilityWizard.SetToolTip(this.btnDupFactor, "Duplicate the selected suitability factor.");
            this.btnDupFactor.UseVisualStyleBackColor = false;
            this.btnDupFactor.Click += new System.EventHandler(this.DuplicateFactor);
            // 
            // btnNewFactor
            // 
            this.btnNewFactor.BackColor = System.Drawing.SystemColors.Control;
            this.btnNewFactor.Image = ((System.Drawing.Image)(resources.GetObject("btnNewFactor.Image")));
            this.btnNewFactor.Location = new System.Drawing.Point(16, 24);
            this.btnNewFactor.Name = "btnNewFactor";
            this.btnNewFactor.Size = new System.Drawing.Size(28, 28);
            this.btnNewFactor.TabIndex = 2;
            this.tooltipSuitabilityWizard.SetToolTip(this.btnNewFactor, "Create a new suitability factor.");
            this.btnNewFactor.UseVisualStyleBackColor = false;
            this.btnNewFactor.Click += new System.EventHandler(this.NewFactor);
            // 
            // chkbxRunAfterInputChange
            // 
            this.chkbxRunAfterInputChange.CheckAlign = System.Drawing.ContentAlignment.TopLeft;
            this.chkbxRunAfterInputChange.Checked = true;
            this.chkbxRunAfterInputChange.CheckState = System.Windows.Forms.CheckState.Checked;
            this.chkbxRunAfterInputChange.Location = new System.Drawing.Point(252, 224);
            this.chkbxRunAfterInputChange.Name = "chkbxRunAfterInputChange";
            this.chkbxRunAfterInputChange.Size = new System.Drawing.Size(244, 34);
            this.chkbxRunAfterInputChange.TabIndex = 11;
            this.chkbxRunAfterInputChange.Text = "Run analysis every time inputs change.";
            this.chkbxRunAfterInputChange.TextAlign = System.Drawing.ContentAlignment.TopLeft;
            this.chkbxRunAfterInputChange.CheckedChanged += new System.EventHandler(this.chkbxRunAfterInputChange_CheckedChanged);
            // 
            // lblSummary_Instruction
            // 
            this.lblSummary_Instruction.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular);
            this.lblSummary_Instruction.Location = new System.Drawing.Point(16, 176);
            this.lblSummary_Instruction.Name = "lblSummary_Instruction";
            this.lblSummary_Instruction.Size = new System.Drawing.Size(480, 16);
            this.lblSummary_Instruction.TabIndex = 0;
            this.lblSummary_Instruction.Text = "To change or delete a factor, click on its name in the table.";
            // 
            // chkbxRunNow
            // 
            this.chkbxRunNow.CheckAlign = System.Drawing.ContentAlignment.TopLeft;
            this.chkbxRunNow.Checked = true;
            this.chkbxRunNow.CheckState = System.Windows.Forms.CheckState.Checked;
            this.chkbxRunNow.Location = new System.Drawing.Point(252, 198);
            this.chkbxRunNow.Name = "chkbxRunNow";
            this.chkbxRunNow.Size = new System.Drawing.Size(244, 24);
            this.chkbxRunNow.TabIndex = 10;
            this.chkbxRunNow.Text = "Run analysis now.";
            this.chkbxRunNow.TextAlign = System.Drawing.ContentAlignment.TopLeft;
            this.chkbxRunNow.CheckedChanged += new System.EventHandler(this.chkbxRunNow_CheckedChanged);
            // 
            // lblSuitabilitySummary
            // 
            this.lblSuitabilitySummary.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold);
            this.lblSuitabilitySummary.Location = new System.Drawing.Point(4, 0);
            this.lblSuitabilitySummary.Name = "lblSuitabilitySummary";
            this.lblSuitabilitySummary.Size = new System.Drawing.Size(492, 20);
            this.lblSuitabilitySummary.TabIndex = 0;
            this.lblSuitabilitySummary.Text = "Suitability Measure Summary";
            // 
            // wzdDeleteSuitability
            // 
            this.wzdDeleteSuitability.BackButtonEnabled = ActiproSoftware.Wizard.WizardButtonEnabledDefault.False;
            this.wzdDeleteSuitability.Controls.Add(this.lblDeleteSuitability);
            this.wzdDeleteSuitability.Controls.Add(this.lstvwDeleteElements);
            this.wzdDeleteSuitability.FinishButtonEnabled = ActiproSoftware.Wizard.WizardButtonEnabledDefault.False;
            this.wzdDeleteSuitability.HelpButtonEnabled = ActiproSoftware.Wizard.WizardButtonEnabledDefault.True;
            this.wzdDeleteSuitability.HelpButtonVisible = false;
            this.wzdDeleteSuitability.Location = new System.Drawing.Point(17, 76);
            this.wzdDeleteSuitability.Name = "wzdDeleteSuitability";
            this.wzdDeleteSuitability.NextButtonVisible = false;
            this.wzdDeleteSuitability.PageCaption = "Delete Suitability Measure";
            this.wzdDeleteSuitability.PageDescription = "Confirm deletion of attributes, indicators and assumptions associated with this m" +
    "easure.";
            this.wzdDeleteSuitability.PageTitleBarText = "Delete Suitability Measure";
            this.wzdDeleteSuitability.Size = new System.Drawing.Size(494, 280);
            this.wzdDeleteSuitability.TabIndex = 13;
            this.wzdDeleteSuitability.BackButtonClick += new ActiproSoftware.Wizard.WizardPageCancelEventHandler(this.wzdDeleteSuitability_BackButtonClick);
            // 
            // lblDeleteSuitability
            // 
            this.lblDeleteSuitability.Location = new System.Drawing.Point(16, 208);
            this.lblDeleteSuitability.Name = "lblDeleteSuitability";
            this.lblDeleteSuitability.Size = new System.Drawing.Size(452, 28);
            this.lblDeleteSuitability.TabIndex = 1;
            this.lblDeleteSuitability.Text = "Clear the checkbox of any component you want to save.  Click \'Finish\' to delete al" +
    "l checked components or \'Cancel\' to exit without deleting.";
            // 
            // lstvwDeleteElements
            // 
            this.lstvwDeleteElements.CheckBoxes = true;
            this.lstvwDeleteElements.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.chElementName,
            this.chElementType,
            this.chElementCategory});
            this.lstvwDeleteElements.GridLines = true;
            this.lstvwDeleteElements.Location = new System.Drawing.Point(12, 12);
            this.lstvwDeleteElements.Name = "lstvwDeleteElements";
            this.lstvwDeleteElements.Size = new System.Drawing.Size(460, 192);
            this.lstvwDeleteElements.TabIndex = 0;
            this.lstvwDeleteElements.UseCompatibleStateImageBehavior = false;
            this.lstvwDeleteElements.View = System.Windows.Forms.View.Details;
            this.lstvwDeleteElements.ColumnClick += new System.Windows.Forms.ColumnClickEventHandler(this.lstvwDeleteElements_ColumnClick);
            this.lstvwDeleteElements.ItemCheck += new System.Windows.Forms.ItemCheckEventHandler(this.lstvwDeleteElements_ItemCheck);
            this.lstvwDeleteElements.SelectedIndexChanged += new System.EventHandler(this.lstvwDeleteElements_SelectedIndexChanged);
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
            this.chElementCategory.Width = 160;
            // 
            // wzdFactors_Normalization
            // 
            this.wzdFactors_Normalization.Controls.Add(this.rdoNormalize_No);
            this.wzdFactors_Normalization.Controls.Add(this.rdoNormalize_Yes);
            this.wzdFactors_Normalization.Controls.Add(this.lblNormalization);
            this.wzdFactors_Normalization.Controls.Add(this.lblNormalizationDescription);
            this.wzdFactors_Normalization.HelpButtonVisible = false;
            this.wzdFactors_Normalization.Location = new System.Drawing.Point(17, 76);
            this.wzdFactors_Normalization.Name = "wzdFactors_Normalization";
            this.wzdFactors_Normalization.PageCaption = "Suitability Factors.";
            this.wzdFactors_Normalization.PageDescription = "You can specify as many suitability factors as you wish.";
            this.wzdFactors_Normalization.PageTitleBarText = "Suitability Factors.";
            this.wzdFactors_Normalization.Size = new System.Drawing.Size(494, 280);
            this.wzdFactors_Normalization.TabIndex = 1;
            // 
            // rdoNormalize_No
            // 
            this.rdoNormalize_No.Location = new System.Drawing.Point(8, 140);
            this.rdoNormalize_No.Name = "rdoNormalize_No";
            this.rdoNormalize_No.Size = new System.Drawing.Size(492, 24);
            this.rdoNormalize_No.TabIndex = 3;
            this.rdoNormalize_No.Tag = "No";
            this.rdoNormalize_No.Text = "No, use raw scores.";
            // 
            // rdoNormalize_Yes
            // 
            this.rdoNormalize_Yes.Checked = true;
            this.rdoNormalize_Yes.Location = new System.Drawing.Point(8, 100);
            this.rdoNormalize_Yes.Name = "rdoNormalize_Yes";
            this.rdoNormalize_Yes.Size = new System.Drawing.Size(492, 24);
            this.rdoNormalize_Yes.TabIndex = 2;
            this.rdoNormalize_Yes.TabStop = true;
            this.rdoNormalize_Yes.Tag = "Yes";
            this.rdoNormalize_Yes.Text = "Yes, normalize these scores.";
            // 
            // lblNormalization
            // 
            this.lblNormalization.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold);
            this.lblNormalization.Location = new System.Drawing.Point(4, 0);
            this.lblNormalization.Name = "lblNormalization";
            this.lblNormalization.Size = new System.Drawing.Size(84, 20);
            this.lblNormalization.TabIndex = 0;
            this.lblNormalization.Text = "Normalization";
            // 
            // lblNormalizationDescription
            // 
            this.lblNormalizationDescription.Location = new System.Drawing.Point(4, 24);
            this.lblNormalizationDescription.Name = "lblNormalizationDescription";
            this.lblNormalizationDescription.Size = new System.Drawing.Size(496, 64);
            this.lblNormalizationDescription.TabIndex = 0;
            this.lblNormalizationDescription.Text = resources.GetString("lblNormalizationDescription.Text");
            // 
            // SuitabilityWizard
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.AutoSize = true;
            this.ClientSize = new System.Drawing.Size(528, 411);
            this.Controls.Add(this.wzdSuitability);
            this.MaximumSize = new System.Drawing.Size(544, 4444);
            this.MinimumSize = new System.Drawing.Size(544, 444);
            this.Name = "SuitabilityWizard";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Suitability Wizard";
            this.wzdSuitability.ResumeLayout(false);
            this.wzdSuitability.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pctIcon)).EndInit();
            this.wzdStart.ResumeLayout(false);
            this.pnlDelSuitability.ResumeLayout(false);
            this.pnlNewSuitability.ResumeLayout(false);
            this.pnlNewSuitability.PerformLayout();
            this.pnlEditSuitability.ResumeLayout(false);
            this.wzdFactors_New.ResumeLayout(false);
            this.wzdFactors_New.PerformLayout();
            this.grpbxFactorValueChoice.ResumeLayout(false);
            this.pnlFactor_ProxSettings.ResumeLayout(false);
            this.pnlFactor_ProxSettings.PerformLayout();
            this.pnlFactor_Proximity.ResumeLayout(false);
            this.pnlFactor_GridValue.ResumeLayout(false);
            this.pnlFactor_Requirement.ResumeLayout(false);
            this.pnlFactor_Requirement.PerformLayout();
            this.pnlFactor_Overlap.ResumeLayout(false);
            this.pnlFactor_FromAttribute.ResumeLayout(false);
            this.grpbxWhereCondition.ResumeLayout(false);
            this.wzdFactors_VariableWeighting.ResumeLayout(false);
            this.grpYesNoOption.ResumeLayout(false);
            this.grpVariableWeighting.ResumeLayout(false);
            this.wzdFactorSummary.ResumeLayout(false);
            this.wzdFactorSummary.PerformLayout();
            this.wzdDeleteSuitability.ResumeLayout(false);
            this.wzdFactors_Normalization.ResumeLayout(false);
            this.ResumeLayout(false);

        }
        #endregion

}
}
