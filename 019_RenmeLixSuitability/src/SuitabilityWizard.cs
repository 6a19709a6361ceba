using System.Collections;
using System;
using System.Windows.Forms;
using RenmeLix.Analysis;
using RenmeLix.AnalysisUI;
using RenmeLix.BasicUI;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;
using System.Collections.Generic;

using MessageBoxButtons = RenmeLix.BasicUI.MessageBoxButtons;
using MessageBoxIcon = RenmeLix.BasicUI.MessageBoxIcon;

namespace RenmeLix.Suitability
{
    public partial class SuitabilityWizard : System.Windows.Forms.Form
    {
        private Hashtable _htSAlerts = new Hashtable();
        /// <summary>
        /// Read-only view of _Analysis with no setter. The analysis in use stays the one the forms
        /// manager supplied.
        /// </summary>
        private ICVAnalysis Analysis
        {
            get { return _Analysis; }
        }

        /// <summary>
        /// The doubled backslash is a C# escape, so the stored path contains a single backslash
        /// between folder and page.
        /// </summary>
        private string _HelpTopic = "Suitability_Wizard\\Setting_up_suitability_measures.htm";

        private string _chartName = "";

        private bool _bIgnoreCheck = false;
        private bool _bIgnoreComboText = false;
        private bool _bIgnoreSetComboList = false;

        private ArrayList _alBrokenFactors = new ArrayList();
        private ArrayList _alDeleteList = new ArrayList();
        private bool _bAllowRemoveWhere = true;
        private bool _bIsPolygonLayer = false;
        private bool[] _bSortAscending;
        private bool[] _bSortAscending2;
        private bool _bToggleModeReady = false;
        private bool _bWizardLoaded = false;
        private bool _bNewFactor = false;
        private bool _bSetSummaryPage = false;
        private ICVFormsManager _FormsMgr;
        private ICVIndicator _Indicator;
        private string _sComboText;
        private string _sCurrentEditLayer;
        private string _sCurrentEditName;
        private string _sEditName;
        private string _sOldBudget;
        private string _sSuitabilityLayer;
        private string _sSuitabilityName;
        private SuitabilityDecisionTool _SuitabilityTool;
        private string _WizardMode;
        /// <summary>
        /// Compile-time constant, so its value is copied into every expression that uses it.
        /// Changing it means rebuilding all code that refers to it.
        /// </summary>
        private const int _LISTVIEWFIELDCOUNT = 4;

        // Remembers current suitability selection for the next time the wizard is opened.
        private static Guid _PreviouSuitability = Guid.Empty;

        // Remembers charting options for weights charting
        private string _chartSubTitle;

        /// <summary>
        /// Assigned once in the constructor from the forms manager and never replaced here. The
        /// Analysis property returns it unchanged.
        /// </summary>
        private RenmeLix.Analysis.ICVAnalysis _Analysis;

        /// <summary>
        /// Starts empty in the constructor. Adding an existing key with Add throws
        /// ArgumentException, while the indexer silently replaces the stored collection.
        /// </summary>
        private Dictionary<string, CVValueCollection> _assumptionValues;

        #region Standard Crap
        /// <summary>
        /// Requires a forms manager whose Analysis holds the suitability tool under the fixed GUID
        /// below. A null formsmgr throws on the next line, before any control is built.
        /// </summary>
        public SuitabilityWizard(RenmeLix.Analysis.ICVFormsManager formsmgr)
        {
			_FormsMgr = formsmgr;
        	_Analysis = formsmgr.Analysis;
            // The cast throws InvalidCastException if the tool registered under this GUID is not a
            // SuitabilityDecisionTool. The lookup needs _Analysis, so _Analysis must be assigned
            // first.
            _SuitabilityTool = (SuitabilityDecisionTool)_Analysis.Tools[
                new Guid("648E78B7-7B17-4c5e-BCA8-760B8F15CF8F")];
            //
            // Required for Windows Form Designer support
            //
            InitializeComponent();

            // Our own standard initilaization.
            this.Initialize();
            // Every sort flag starts as ascending. The array lengths cap the usable column
            // indexes: 5 or more here, or 3 or more in the second array, throws
            // IndexOutOfRangeException.
            _bSortAscending = new bool[]  {true,true,true,true,true};
            _bSortAscending2 = new bool[]  {true,true,true};

            // Attribute charting options
            _chartSubTitle = SResourceLoader.LoadString("title_WeightsChartName");

            // values to be replaced on assumptions changed
            _assumptionValues = new Dictionary<string,CVValueCollection>() {  };
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose( bool disposing )
        {
            // disposing is true only on an explicit Dispose call, not from the finalizer. Managed
            // components must be released only on that path.
            if( disposing )
            {
                // components stays null when the designer added no components, so it is checked
                // before use.
                if (components != null) 
                {
                    components.Dispose();
                }
            }
            // Runs on both paths, so the base form releases its own resources whether or not
            // disposing is set.
            base.Dispose( disposing );
        }
		#endregion

		#region WizardPage Control Declarations
        /// <summary>
        /// These fields have no initializer. They remain null until InitializeComponent runs in the
        /// constructor, so nothing may read them before that call.
        /// </summary>
        /// <summary>
        /// May be null; Dispose only disposes it when it was created.
        /// </summary>
        #endregion
    }
}
