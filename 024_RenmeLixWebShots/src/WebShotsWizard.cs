/*
 * Builds the WebShots wizard window and binds it to the analysis that its forms manager supplies.
 * The constructor caches that analysis and fetches the WebShots decision tool from the analysis's
 * tool table by a fixed Guid. It then builds the designer controls, freezes the window size and
 * runs Initialize. Last, it checks the tool's saved scenario names against the analysis and clears
 * the tool if any name is missing. The designer controls, grid columns, sorters and flags are held
 * as fields of the form, and Dispose releases the designer's component container when the form is
 * disposed.
 */
using System;
using System.Collections;
using System.ComponentModel;
using System.Windows.Forms;
using RenmeLix.Analysis;
using RenmeLix.BasicUI;
using RenmeLix.AnalysisUI;

namespace RenmeLix.WebShots
{
    #region WebShotsWizard

    /// <summary>
    /// Uses this.Analysis to keep track of WebShots saved as Analysis layout elements and currently in this tool
    /// </summary>
    public partial class WebShotsWizard : System.Windows.Forms.Form
    {
        #region Data

        /// <summary>
        /// Designer-managed controls. Those declared private here can only be reached from inside
        /// this class.
        /// </summary>
        private System.Windows.Forms.Button btnRunNow;
        private System.Windows.Forms.ComboBox cmbMapQuality;
        private System.Windows.Forms.Label lblMapQuality;
        private RenmeLix.BasicUI.BackColorTabControl tabDescriptions;
        private System.Windows.Forms.TabPage tpgAnalysis;
        private System.Windows.Forms.TabPage tpgScenarios;
        private System.Windows.Forms.TabPage tpgAssumptions;
        private System.Windows.Forms.TabPage tpgIndicators;
        private RenmeLix.WebShots.WebShots_ElementDescription webShots_ElementDescription1;
        private System.Windows.Forms.CheckBox chkAddGraphic;
        private System.Windows.Forms.TabPage tpgCharts;
        /// <summary>
        /// Container the designer registers components with. Dispose releases it, so whatever it
        /// holds lives as long as the form.
        /// </summary>
        private System.ComponentModel.IContainer components;
        /// <summary>
        /// From here on the controls are internal, so other code in the same assembly can reach the
        /// wizard pages and controls directly, not just this form.
        /// </summary>
        internal ActiproSoftware.Wizard.Wizard wzdWebShots;
        internal ActiproSoftware.Wizard.WizardPage wzdSetValues;
        internal ActiproSoftware.Wizard.WizardPage wzdWelcomePage;
        internal ActiproSoftware.Wizard.WizardPage wzdChooseScenarios;
        internal ActiproSoftware.Wizard.WizardPage wzdChooseAssumptions;
        internal System.Windows.Forms.Button btnHelp;
        internal ActiproSoftware.Wizard.WizardPage wzdChooseWebShots;
        internal System.Windows.Forms.DataGrid dgChooseWebShots;
        internal ActiproSoftware.Wizard.WizardPage wzdSlideShowOrder;
        internal System.Windows.Forms.ColumnHeader chScenario;
        internal System.Windows.Forms.ColumnHeader chAssumption;
        internal System.Windows.Forms.ColumnHeader chSetting;
        internal ActiproSoftware.Wizard.WizardPage wzdDescriptions;
        internal ActiproSoftware.Wizard.WizardPage wzdLink2Reports;
        internal ActiproSoftware.Wizard.WizardPage wzdFinishPage;
        internal System.Windows.Forms.ColumnHeader chChartName;
        internal System.Windows.Forms.ColumnHeader chSelectAssumption;
        internal System.Windows.Forms.ColumnHeader chSelectScenario;
        internal System.Windows.Forms.ColumnHeader chIndicatorName;
        internal ActiproSoftware.Wizard.WizardPage wzdReportCharts;
        internal ActiproSoftware.Wizard.WizardPage wzdReportIndicators;
        internal System.Windows.Forms.ColumnHeader chIndicatorCategory;
        internal ActiproSoftware.Wizard.WizardPage wzdReportAssumptions;
        internal System.Windows.Forms.ColumnHeader chAssumptionName;
        internal System.Windows.Forms.ColumnHeader chAssumptionCategory;
        internal System.Windows.Forms.DataGrid dgScenarioValues;
        internal System.Windows.Forms.Label lblChooseScenarios;
        internal System.Windows.Forms.ListView lstvwChooseScenarios;
        internal System.Windows.Forms.ListView lstvwChooseAssumptions;
        internal System.Windows.Forms.Label lblChooseAssumptions2;
        internal System.Windows.Forms.Label lblChooseAssumptions1;
        internal System.Windows.Forms.GroupBox grpbxDiscreteValues;
        internal System.Windows.Forms.Label lblDiscreteValues;
        internal System.Windows.Forms.Button btnShiftLeft;
        internal System.Windows.Forms.Button btnShiftUp;
        internal System.Windows.Forms.Button btnShiftDown;
        internal System.Windows.Forms.Button btnShiftRight;
        internal System.Windows.Forms.TextBox txtbxNewValues;
        internal System.Windows.Forms.ListView lstvwUseValues;
        internal System.Windows.Forms.ListView lstvwNewValues;
        internal System.Windows.Forms.ColumnHeader chUseValue;
        internal System.Windows.Forms.ColumnHeader chNewValue;
        internal System.Windows.Forms.GroupBox grpbxAssumptionProps;
        internal System.Windows.Forms.Label lblFormat;
        internal System.Windows.Forms.Label lblMin;
        internal System.Windows.Forms.Label lblMax;
        internal System.Windows.Forms.Label lblDecimals;
        internal System.Windows.Forms.Label lblUnits;
        internal System.Windows.Forms.Label lblDefault;
        internal System.Windows.Forms.Label lblDefaultVal;
        internal System.Windows.Forms.Label lblUnitsVal;
        internal System.Windows.Forms.Label lblDecimalsVal;
        internal System.Windows.Forms.Label lblMaxVal;
        internal System.Windows.Forms.Label lblMinVal;
        internal System.Windows.Forms.Label lblFormatVal;
        internal System.Windows.Forms.Label lblAssumption;
        internal System.Windows.Forms.Label lblAssumptionName;
        internal System.Windows.Forms.GroupBox grpbxScenarioValues;
        internal System.Windows.Forms.ToolTip tooltipWebShots;
        internal System.Windows.Forms.Label lblAvailableValues;
        internal System.Windows.Forms.Label lblWebShotValues;
        internal System.Windows.Forms.Label lblExplore;
        internal System.Windows.Forms.Label lblSlideShow;
        internal System.Windows.Forms.Label lblExploreDesc;
        internal System.Windows.Forms.Label lblSlideShowDesc;
        internal System.Windows.Forms.ListView lstvwSlideShow;
        internal System.Windows.Forms.ListView lstvwAssumptionsOut;
        internal System.Windows.Forms.ListView lstvwIndicatorsOut;
        internal System.Windows.Forms.ListView lstvwChartsOut;
        internal System.Windows.Forms.Label lblSlideShowTitle;
        internal System.Windows.Forms.Button btnShowOrderUp;
        internal System.Windows.Forms.Button btnShowOrderDown;
        internal System.Windows.Forms.Button btnAssumptionUp;
        internal System.Windows.Forms.Button btnAssumptionDown;
        internal System.Windows.Forms.Button btnIndicatorUp;
        internal System.Windows.Forms.Button btnIndicatorDown;
        internal System.Windows.Forms.Button btnChartUp;
        internal System.Windows.Forms.Button btnChartDown;
        internal System.Windows.Forms.Label lblChartsOut;
        internal System.Windows.Forms.RadioButton rdoNoReportsLink;
        internal System.Windows.Forms.RadioButton rdoReportsLink;
        internal System.Windows.Forms.Panel pnlLinkToReports;
        internal System.Windows.Forms.Label lblLinkToReports;
        internal System.Windows.Forms.ListView lstvwReports;
        internal System.Windows.Forms.ColumnHeader chReport;
        internal System.Windows.Forms.Button btnBrowseReportsFolder;
        internal System.Windows.Forms.Label lblBrowseReportsFolder;
        internal System.Windows.Forms.ColumnHeader chDirectory;
        internal System.Windows.Forms.GroupBox grpbxWelcomeWarning;
        internal System.Windows.Forms.Label lblWelcomeWarning;
        internal System.Windows.Forms.Label lblWelcomeWarningImage;
        internal System.Windows.Forms.GroupBox grpbxWelcome;
        internal System.Windows.Forms.Label lblWelcomeDescription;
        internal System.Windows.Forms.Label lblWelcomeImage;
        internal System.Windows.Forms.Button btnSaveExit;
        internal ActiproSoftware.Wizard.WizardPage wzdAffectedComponents;
        internal System.Windows.Forms.ListView lstvwAffectedComponents;
        internal System.Windows.Forms.ColumnHeader chElementName;
        internal System.Windows.Forms.ColumnHeader chElementType;
        internal System.Windows.Forms.ColumnHeader chElementCategory;
        internal System.Windows.Forms.PictureBox pctIcon;
        internal System.Windows.Forms.CheckBox chkbxIncludeAffected;
        internal System.Windows.Forms.Label lblWebShotsAuthor;
        internal System.Windows.Forms.Label lblWebShotsTitle;
        internal System.Windows.Forms.TextBox txtbxWebShotsAuthor;
        internal System.Windows.Forms.TextBox txtbxWebShotsTitle;
        internal System.Windows.Forms.CheckBox chkbxIncludeDateTime;
        internal System.Windows.Forms.Label lblChooseWebShotsTip;
        internal System.Windows.Forms.Label lblArrowInstructions;
        internal System.Windows.Forms.RichTextBox rtbAssumptionsOut;
        internal System.Windows.Forms.Label lblIndicatorsOut;
        internal System.Windows.Forms.Button btnAssumptionPromote;
        internal System.Windows.Forms.Button btnIndicatorPromote;
        internal System.Windows.Forms.Button btnChartPromote;
        internal System.Windows.Forms.PictureBox picLogo;
        internal System.Windows.Forms.Button btnSelectLogo;
        internal System.Windows.Forms.GroupBox grpbxLogo;
        internal System.Windows.Forms.TextBox txtbxLogoURL;
        internal System.Windows.Forms.Label lblLogoURL;
        internal System.Windows.Forms.TextBox txtbxLogoTitle;
        internal System.Windows.Forms.Label lblLogoTitle;
        internal System.Windows.Forms.GroupBox grpbxAffectedComp;
        internal System.Windows.Forms.Label lblAffectedComponents;

        #region members
        /// <summary>
        /// These flags all start false by field default. Among the _b flags, only _bShowAlerts is
        /// given an explicit starting value.
        /// </summary>
        private bool _bAssumptionsPresent;
        private bool _bChartsPresent;
        private bool _bHasLoaded;
        private bool _bIgnoreCheck;
        private bool _bIgnoreTextChanged;
        private bool _bImageBrowsed;
        private bool _bIndicatorsPresent;
        private bool _bNavigateForward;
        private bool _bNewPage;
        private bool _bNoWebShots;
        private bool _bSuspendValidation;
        /// <summary>
        /// The one _b flag that starts true, so alerts are on until something sets it false.
        /// </summary>
        private bool _bShowAlerts = true;
        private DataGridLabelNameColumn _colItem_Scenario;
        private DataGridSetDefaultsColumn _colItem_ScenarioDefaults;
        private DataGridLabelNameColumn _colWebShot_Assumption;
        private DataGridLabelNameColumn _colWebShot_Scenario;
        private DataGridLabelNameColumn _colWebShot_Setting;
        /// <summary>
        /// Set once in the constructor from its argument. The analysis is read through it at that
        /// time only and cached in _Analysis.
        /// </summary>
        private RenmeLix.Analysis.ICVFormsManager _FormsMgr;
        /// <summary>
        /// Relative help path. The doubled backslash is the C# escape for a single backslash,
        /// separating a folder from a page name.
        /// </summary>
        private string _HelpTopic = "WebShots_Wizard\\Using_the_WebShots_Wizard.htm";
        /// <summary>
        /// Created with the form, so it starts as an empty table rather than null. Being a
        /// non-generic Hashtable, its keys and values come back as object and need casting when
        /// read.
        /// </summary>
        private Hashtable _htAssumptionFormat = new Hashtable();
        /// <summary>
        /// Starts at -1, below every valid DataGrid row index.
        /// </summary>
        private int _iClickRow = -1;
        private string _sASSUMPTION = "Assumption";
        private string _sSCENARIO = "Scenario";
        private string _sSETTING = "Setting";
        private WebShotsData _WebShotsData;
        private WebShotsDecisionTool _WebShotsTool;
        /// <summary>
        /// A System.Timers.Timer raises Elapsed on a thread-pool thread unless its
        /// SynchronizingObject is set. Any handler that touches the form's controls has to marshal
        /// back to the UI thread.
        /// </summary>
        private System.Timers.Timer _ToolTipTimer;
        private ColumnSorter _ColumnSorter_WSScenarios;
        private ColumnSorter _ColumnSorter_WSAssumptions;
        private ColumnSorter _ColumnSorter_SlideShow;
        private ColumnSorter _ColumnSorter_Assumptions;
        private ColumnSorter _ColumnSorter_Indicators;
        private ColumnSorter _ColumnSorter_Charts;
        /// <summary>
        /// Declared internal like the designer controls above, although placed among the private
        /// members.
        /// </summary>
        internal System.Windows.Forms.Label lblReturnToPreviousPage;
        internal System.Windows.Forms.Label lblAffectedWarning;
        internal System.Windows.Forms.CheckBox chkbxOpenWebShots;
        #endregion

        #region properties
        /// <summary>
        /// A field with no access modifier is private. This one and the string fields below are
        /// private, and this one starts true.
        /// </summary>
        bool _autoAddDefaultUseValues = true;
        /// <summary>
        /// A const, so its value is fixed at compile time and is the same for every wizard
        /// instance.
        /// </summary>
        private const int _addLimit = 5;
        private bool _finishDisplayed;
        /// <summary>
        /// Instance fields rather than consts, so each wizard instance holds its own references and
        /// they can be reassigned.
        /// </summary>
        string _sNUMBER = "Number";
        string _sLISTOFTEXT = "List of Text";
        string _sLISTOFNUMBERS = "List of Numbers";
        string _sYESNO = "Yes / No";
        /// <summary>
        /// Each page key is the str_wpagename_ prefix followed by a page name. There are fourteen
        /// keys against thirteen WizardPage fields; the AuthorTitle key has no WizardPage field of
        /// that name.
        /// </summary>
        string _sWIZARDPAGE_WelcomePage = "str_wpagename_WelcomePage";
        string _sWIZARDPAGE_ChooseScenarios = "str_wpagename_ChooseScenarios";
        string _sWIZARDPAGE_ChooseAssumptions = "str_wpagename_ChooseAssumptions";
        string _sWIZARDPAGE_SetValues = "str_wpagename_SetValues";
        string _sWIZARDPAGE_ChooseWebShots = "str_wpagename_ChooseWebShots";
        string _sWIZARDPAGE_SlideShowOrder = "str_wpagename_SlideShowOrder";
        string _sWIZARDPAGE_ReportAssumptions = "str_wpagename_ReportAssumptions";
        string _sWIZARDPAGE_ReportIndicators = "str_wpagename_ReportIndicators";
        string _sWIZARDPAGE_ReportCharts = "str_wpagename_ReportCharts";
        string _sWIZARDPAGE_Descriptions = "str_wpagename_Descriptions";
        string _sWIZARDPAGE_AuthorTitle = "str_wpagename_AuthorTitle";
        string _sWIZARDPAGE_Link2Reports = "str_wpagename_Link2Reports";
        string _sWIZARDPAGE_AffectedComponents = "str_wpagename_AffectedComponents";
        string _sWIZARDPAGE_FinishPage = "str_wpagename_FinishPage";
        /// <summary>
        /// Read-only view of the analysis captured in the constructor. It does not follow any later
        /// change to the forms manager's Analysis.
        /// </summary>
        public RenmeLix.Analysis.ICVAnalysis Analysis
        {
            get { return _Analysis; }
        }
        ICVAnalysis _Analysis;
        #endregion

        #endregion

        #region ctors and Disposer

        /// <summary>
        /// formsmgr must be non-null, since its Analysis is read before anything else runs. The
        /// cached analysis must also expose the tool table and scenario list used below.
        /// </summary>
        public WebShotsWizard(RenmeLix.Analysis.ICVFormsManager formsmgr)
        {
            _FormsMgr = formsmgr;
            _Analysis = formsmgr.Analysis;

            // Looks the tool up by a fixed Guid key and casts it. The cast throws
            // InvalidCastException if the entry is some other type. If the lookup yields null, the
            // first use of _WebShotsTool's Scenarios below fails.
            _WebShotsTool = (WebShotsDecisionTool)_Analysis.Tools[new Guid("E0331DD6-D296-40ed-855F-6C6DCC12CA34")];

            // Has to run before the size lock, so that Size holds the designer's laid-out size and
            // not a default.
            InitializeComponent();
            // The form's fixed size follows its font's scaling, as the buttons at its foot do (mono scales
            // the form and its controls but leaves the designer's minimum and maximum size as they were).
            MinimumSize = MaximumSize = Size;
            // Runs after the size is frozen and before the scenario check, so the check sees the
            // tool as it stands after Initialize.
            Initialize();

            //check that the tool-state is consistent, else clear it
            string[] names = (string[])this._WebShotsTool.Scenarios.Names.ToArray(typeof(string));
            // A tool with no scenarios has nothing to check and is left as it is.
            if (this._WebShotsTool.Scenarios.Count > 0) {
                foreach (string sname in names) {
                    // Each name the tool holds must also exist in the analysis. For example, if
                    // the tool holds Base and High but the analysis holds only Base, the check
                    // passes for Base, fails for High, and the tool is cleared.
                    if (!this._Analysis.Scenarios.Contains(sname)) {
                        //WebShotsTool is not consistent with Analysis -OR- is corrupt somehow: nuke it
                        this._WebShotsTool.ClearTool();
                        // Returns straight after the first missing name, so ClearTool runs at most
                        // once and no later names are checked.
                        return;
                    }
                }
            }
            // Reached when every saved name was found or the tool held none, leaving the tool
            // unchanged.
            return;
        }

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose( bool disposing )
        {
            // disposing is true only on an explicit Dispose call. The components container is
            // released only then, not during finalization.
            if( disposing )
            {
                if(components != null)
                {
                    // Releases every component the designer registered in the container.
                    components.Dispose();
                }
            }
            // Always called, in both paths, so the base Form can release its own window resources.
            base.Dispose( disposing );
        }
        #endregion
    }

    #endregion
}
