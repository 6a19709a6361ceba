/*
 * Holds the state of a Windows Forms wizard that sets up a build-out analysis for an ArcMap
 * document, and implements IBuildOutPropertiesPage. The state covers the document and its map,
 * candidate and chosen layer collections for buildings, constraints, land use and roads, and the
 * land-use rules and value sources. It also holds the chosen execution steps, scenario details and
 * the designer-created pages and controls. The constructor calls InitializeComponent before
 * Initialize, so the control fields are assigned before Initialize runs. Disposal calls
 * ClearDocument first, then releases the designer container and finally the base form.
 */
using System.Security.Permissions;
using System.ComponentModel;
using System.Windows.Forms;
using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.ArcMapUI;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.esriSystem;
using RenmeLix.Analysis;
using RenmeLix.BasicUI;
using ESRI.ArcGIS.ADF.BaseClasses;
using Microsoft.Win32;
using RenmeLix.Utility;
using Microsoft.VisualBasic.CompilerServices;

using Button = System.Windows.Forms.Button;
using ComboBox = System.Windows.Forms.ComboBox;
using CheckBox = System.Windows.Forms.CheckBox;
using Label = System.Windows.Forms.Label;
using ListBox = System.Windows.Forms.ListBox;
using ProgressBar = System.Windows.Forms.ProgressBar;
using TextBox = System.Windows.Forms.TextBox;
using RenmeLix.ProgressMonitor;

namespace RenmeLix.BuildOut
{
    public partial class BuildoutWizard 
        : System.Windows.Forms.Form
        , IBuildOutPropertiesPage
    {
        #region private fields
        /// <summary>
        /// Starts false, so a new wizard instance begins outside advanced mode until something sets
        /// it.
        /// </summary>
        private bool _isAdvanced = false;
        /// <summary>
        /// Both document references start null and stay null until assigned, so code that reads
        /// them before then must handle null.
        /// </summary>
        private IMxDocument _mxDoc = null;
        private IMap _map = null;
        /// <summary>
        /// Written like a constant but declared as an ordinary writable instance field with the
        /// value 20; each form instance carries its own copy.
        /// </summary>
        private int PAGE_LINK_Y_SPACING = 20;
        /// <summary>
        /// Starts false on every new instance; a caller reading it right after construction sees
        /// false.
        /// </summary>
        private bool _isLoaded = false;
        private bool _hasMixedUse = false;
        /// <summary>
        /// Has no initializer, so it takes the bool default of false, the same as an explicit
        /// false.
        /// </summary>
        private bool _ignoreCombo;
        /// <summary>
        /// Unlike the flags above it starts true, so changes are counted as made by the user unless
        /// the flag is cleared first.
        /// </summary>
        private bool _changedByUser = true;
        /// <summary>
        /// The doubled backslash is a C# escape, so the stored relative path holds one backslash:
        /// Build-Out\About_build_out.htm.
        /// </summary>
        private string _helpTopic = "Build-Out\\About_build_out.htm";

        /// <summary>
        /// Has no initializer, so it holds the default value of its type until assigned.
        /// </summary>
        private ecv_BuildOutStartPage _startPage;

        /// <summary>
        /// Every collection here is created by a field initializer, which runs before the
        /// constructor body and before InitializeComponent. They are therefore never null during
        /// setup, and code can add to them without a null check. Candidate collections and chosen
        /// collections are separate instances, so filling one does not change the other.
        /// </summary>
        private BuildOutLayerParameterCollection _buildingsLayerCandidates     = new BuildOutLayerParameterCollection();
        private BuildingLayersCollection         _buildingsLayers              = new BuildingLayersCollection();
        private BuildOutLayerParameterCollection _constraintLayerCandidates    = new BuildOutLayerParameterCollection();
        private ConstraintLayersCollection       _constraintLayers             = new ConstraintLayersCollection();
        private InputLayersCollection            _landUseLayerCandidates       = new InputLayersCollection();
        /// <summary>
        /// The only declaration in this group with no initializer, so it keeps its type's default
        /// until assigned.
        /// </summary>
        private LandUseParameter                 _currentMURule; 
        private BuildOutLayerParameterCollection _roadsLayerCandidates         = new BuildOutLayerParameterCollection();
        private LandUseRulesCollection           _landUseRules                 = new LandUseRulesCollection();
        private ValueParameterCollection         _valueSources                 = new ValueParameterCollection();

        private int _helpTopicID = 400;
        /// <summary>
        /// The unit is looked up by the key "sq. feet" on the CVUnits singleton during field
        /// initialization, so the floor-area unit is already set when the constructor starts. What
        /// happens if that key is absent depends on the CVUnits indexer.
        /// </summary>
        private ICVUnit _FAUnit = RenmeLix.Analysis.CVUnits.Instance["sq. feet"];
        /// <summary>
        /// The field's type is a delegate type nested in BuildoutWizard. No instance is created
        /// here, so the field is null until one is assigned.
        /// </summary>
        private BuildoutWizard.UnitCallbackDelegate _unitCallback;

        /// <summary>
        /// Unassigned at construction, so it is null until an analysis object is stored.
        /// </summary>
        private RenmeLix.Analysis.ICVAnalysis _analysis;

        private ecv_BuildOutExecution _executionLevel;           // what steps to execute based upon check boxes

        /// <summary>
        /// Starts at 0.0, which is the default a double would take anyway.
        /// </summary>
        private double   _expand                 = 0.0;
        private string   _scenarioName;                          // name of the scenario
        /// <summary>
        /// Both result flags start false, so before any run, neither a numeric nor a spatial output
        /// is recorded.
        /// </summary>
        private bool     _hasNumericResults      = false;        // was there a numeric output file
        private bool     _hasSpatialResults      = false;        // was there a spatial output file
        private bool     _useMinLotSize          = false;        // use minimum lot size option in Advanced mode

        private InputLayerParameter _landUseLayer; //saving land use input layer name (as opposed to the output layer) to restore property values and scenario name

        #endregion

        #region User Interface Controls
        /// <summary>
        /// The control fields below are plain references whose objects are created by the
        /// designer's InitializeComponent. They stay null until that call finishes.
        /// </summary>
        private System.Windows.Forms.Panel footerPanel;
        private System.Windows.Forms.Button btnAdvanced;
        private System.Windows.Forms.LinkLabel _currentLink;
        /// <summary>
        /// Designer container for components that need disposal; Dispose releases it only when it
        /// is non-null.
        /// </summary>
        private System.ComponentModel.IContainer components;
        /// <summary>
        /// Both start at -1, which is never a valid zero-based DataGrid row or column. So at the
        /// start no cell position is taken as remembered.
        /// </summary>
        private int _iOldRow = -1;
        private int _iOldColumn = -1;
        /// <summary>
        /// These designer controls are internal, so other types in the same assembly can reach them
        /// directly, while the private ones below are reachable only from this class.
        /// </summary>
        internal ActiproSoftware.Wizard.Wizard wzdBuildout;
        internal ActiproSoftware.Wizard.WizardPage wzdLandUseLayer;
        internal ComboBox cboLandUseLayer;
        internal ComboBox cboLandUseField;
        internal ActiproSoftware.Wizard.WizardPage wzdDensityRules;
        internal Button btnImport;
        internal DataGrid grdDensity;
        internal Button btnFAREstimator;
        internal ActiproSoftware.Wizard.WizardPage wzdMixedUse;
        internal ActiproSoftware.Wizard.WizardPage wzdConstraints;
        internal Label Label5;
        internal Label lblMixedUseLU;
        internal Label Label6;
        internal Label Label7;
        internal Label lblTotalPercent;
        internal Label Label8;
        internal Label Label10;
        internal Button btnAddConstraint;
        internal Button btnRemoveConstraint;
        internal Label Label11;
        internal ToolTip ToolTip1;
        internal ActiproSoftware.Wizard.WizardPage wzdExistingBuildings;
        internal DataGrid grdMixedUse;
        internal DataGrid grdConstraintLayers;
        internal Label Label14;
        internal Label Label15;
        internal Label lblValueOrAttr;
        internal ActiproSoftware.Wizard.WizardPage wzdEndOfNumeric;
        internal Button btnRemoveComLayer;
        internal Button btnAddComLayer;
        internal ActiproSoftware.Wizard.WizardPage wzdEfficiency;
        internal RadioButton rdoAssumeEff100;
        internal RadioButton rdoEnterEffData;
        internal DataGrid grdEfficiency;
        internal ActiproSoftware.Wizard.WizardPage wzdLayout;
        internal ActiproSoftware.Wizard.WizardPage wzdEndOfSpatial;
        internal ActiproSoftware.Wizard.WizardPage wzdVisual;
        internal ActiproSoftware.Wizard.WizardPage wzdFinish;
        internal DataGrid grdLayout;
        internal Label Label27;
        internal Label Label28;
        internal Label Label29;
        internal Label Label31;
        internal Label Label32;
        internal Label Label33;
        internal Label lblValueOrAttr2;
        internal Label Label34;
        internal Label Label35;
        internal Label Label36;
        internal Label Label37;
        internal Label Label38;
        internal Label Label39;
        internal Label Label40;
        internal DataGrid grdModels;
        internal Label Label42;
        internal Label Label43;
        internal Label Label45;
        private Label lblNumericBuildOut;
        private Label lblSpatialBuildOut;
        internal Label Label46;
        internal Label Label49;
        internal Label Label44;
        internal Label Label47;
        internal Label Label48;
        internal Label Label51;
        private Label llbSwitchToAdvanced;
        internal ListBox lstAvailableConstraintLayers;
        internal ListBox lstAvailableBuildingLayers;
        private Label lblBuildOutInfo;
        private RadioButton rdoMupSmallerPercentages;
        private RadioButton rdoMupDefault;
        internal DataGrid grdBuildingLayers;
        internal CheckBox chkSameRoadLayer;
        internal Button btnSpatialUseAttributes;
        internal Button btnVisualUseAttributes;
        internal Label lblFloorAreaUnit;
        internal Label lblRoadSetbackUnit;
        internal TextBox txtSummary;
        internal Button btnMixedUseUnit;
        internal ContextMenu LinearUnitMenu;
        internal ContextMenu AreaUnitMenu;
        internal Button btnRoadSetbackUnit;
        internal Button btnNumericUseAttrs;
        internal CheckBox chkMixedFAR;
        internal LinkLabel lnkEfficiencyValues;
        internal Button btnBuildingFAUnit;
        internal Label lblBuildingFAUnits;
        internal ComboBox cboFAUnits;
        internal Button btnImportSpatial;
        internal Button btnImportVisual;
        internal ComboBox cboIDField;
        internal Button btnHelp;
        internal Label lblSummary;
        internal ActiproSoftware.Wizard.WizardPage wzdSelectMixedUse;
        internal Label Label56;
        internal Label Label58;
        internal Label Label59;
        internal Label Label60;
        internal Label Label61;
        internal DataGrid grdSelectMixedUse;
        internal ActiproSoftware.Wizard.WizardPage wzdBuildingInfo;
        internal Label Label63;
        internal Label Label64;
        internal Label Label66;
        internal Label Label68;
        internal Label Label69;
        internal Label Label70;
        internal DataGrid grdBuildingInfo;
        internal Button btnSelectFAUnit;
        internal LinkLabel lnkMixedFAR;
        internal Label Label72;
        internal Button btnMinSepUnit;
        internal Label lblMinSepUnit;
        internal Label lblFootprintAreaUnit;
        internal ActiproSoftware.Wizard.WizardPage wzdMixedUsePercent;
        internal Label Label21;
        internal Label Label22;
        internal Label Label23;
        internal Label Label24;
        internal Label Label26;
        internal Label Label25;
        internal Label Label73;
        internal Label Label74;
        internal Label Label75;
        private Button btnApplySpatialLayoutDefaults;
        internal DataGrid grdMUPercent;
        internal Button btnSave;
        internal ActiproSoftware.Wizard.WizardPage wzdBegin;
        internal Button btnNumeric;
        internal Button btnSpatial;
        internal Button btnVisual;
        internal Button btnFinish;
        internal LinkLabel lnkMoreBuildoutInfo;
        internal CheckBox chkNumeric;
        internal CheckBox chkSpatial;
        internal CheckBox chkVisual;
        internal Panel pnlSelectSteps;
        internal Panel pnlSummary;
        internal ListView lstDesPreview;
        internal Label Label80;
        internal ColumnHeader colDesignation;
        internal PictureBox pctBuildout;
        internal Label lblNumericInfo;
        internal Label lblSpatialInfo;
        internal Label lblVisualInfo;
        internal Label lblRunInfo;
        internal Label lblLandUseLayer;
        internal Label lblLandUseAttribute;
        internal LinkLabel lnkWhatDataIsRequired;
        internal LinkLabel lnkBackSaveExitCancel;
        internal Label lblIDAttribute;
        internal Label lblDensityRulesInfo;
        internal LinkLabel lnkEstimateFAR;
        internal Label lblAdvancedInfo;
        internal Label lblAdvancedInfo2;
        internal Label lblBuildingFootprintInfo;
        internal Label lblAdvancedInfo3;
        internal LinkLabel lnkBuildingInfo;
        internal Label lblConstraintInfo;
        internal LinkLabel lnkDensityTransfer;
        internal LinkLabel lnkRoadPlacement;
        internal Label lblExistingBuildingInfo;
        internal Label lblOutputUnits;
        internal Label lblEndNumericInfo;
        private Label lblEndNumericSpatial;
        internal LinkLabel lnkBackSaveExitCancel2;
        internal Label lblAdvancedInfo4;
        internal LinkLabel lnkRandomGridFollowRoad;
        internal Label lblEndSpatialInfo;
        internal Label lblAdvancedInfo5;
        internal Label lblFinishInfo;
        internal Label lblAdvancedInfo6;
        internal LinkLabel lnkMixedUseFloorArea;
        internal Label lblAdvancedInfo7;
        internal Label lblMixedUsePercentInfo;
        internal TrackBar trkRandomTries;
        internal TextBox txtRandomTries;
        internal Label lblRandomTries;
        internal GroupBox grpMinLotSize;
        internal TextBox txtMinLotSize;
        internal ComboBox cboMinLotUnits;
        internal CheckBox chkUseMinLotSize;
        internal ActiproSoftware.Wizard.WizardPage wzdSpatialBuildings;
        internal Label Label1;
        internal Label Label2;
        internal Label Label3;
        internal Button btnSpatialFootprintUnit;
        internal Label lblSpatialFootprintUnit;
        internal DataGrid grdSpatialBuildings;
        private Button btnEndNumericFinish;
        private Button btnEndNumericDoSpatial;
        private Label label4;
        private Label label12;
        private Label label9;
        private Button btnEndSpatialVisual;
        private Label label16;
        private Button btnEndSpatialFinish;
        private Label label13;
        /// <summary>
        /// A string field declared among the controls; it has no initializer, so it is null until
        /// set.
        /// </summary>
        private string _ModelPath;
        internal Panel pnlReport;
        internal PictureBox pctReportInfo;
        internal Label lblReportInfo;
        private Panel panel1;
        private Label label17;
        private LinkLabel lnkMixedUsePercent;
        private LinkLabel lnkMixedUse;
        private LinkLabel lnkSelectMixedUse;
        private LinkLabel lnkFinish;
        private LinkLabel lnkVisualBuildOut;
        private LinkLabel lnkEndSpatialPhase;
        private LinkLabel lnkSpatialBuildings;
        private LinkLabel lnkSpatialLayout;
        private LinkLabel lnkEndNumericPhase;
        private LinkLabel lnkExistingBuildings;
        private LinkLabel lnkConstraintsToDevelopment;
        private LinkLabel lnkBuildingInformation;
        private LinkLabel lnkEfficiency;
        private LinkLabel lnkDensityRules;
        private LinkLabel lnkLandUseLayer;
        private LinkLabel lnkWelcome;
        #endregion

        /// <summary>
        /// Null until a form is created and stored here; nothing in the constructor or Dispose
        /// shown here sets or disposes it.
        /// </summary>
        private OverwriteBuildOutForm owboForm;
        /// <summary>
        /// Starts false, matching the default for bool.
        /// </summary>
        private bool _valueFromLULayer=false;

        #region constructors
        /// <summary>
        /// A parameterless constructor, which the Windows Forms designer needs in order to create
        /// and open the form.
        /// </summary>
        public BuildoutWizard()
        {
            //
            // Required for Windows Form Designer support
            // 
            InitializeComponent();
            // Runs after InitializeComponent, so every designer-assigned control and the
            // components container exist by the time it executes. Putting it first would leave the
            // control fields null while it runs.
            Initialize();
        }
        #endregion

        #region UI
        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // Sits outside the disposing check, so it runs on every Dispose(bool) call, including
            // disposing false, and always before managed components and the base form are
            // released.
            ClearDocument();

            // Managed components are released only when disposing is true. This follows the
            // standard dispose pattern, where managed objects are not touched when disposing is
            // false.
            if (disposing)
            {
                // The designer can leave components null when no control on the form needs a
                // container, so the null check avoids a NullReferenceException.
                if (components != null)
                {
                    components.Dispose();
                }
            }
            // Called last, so the Form releases its window handle and child controls only after
            // this class's own cleanup has run.
            base.Dispose(disposing);
        }
        #endregion
    }
}
