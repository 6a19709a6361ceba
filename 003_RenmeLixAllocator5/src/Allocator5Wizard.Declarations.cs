/*
 * Holds the state and controls of a multi-page allocation wizard and drives its page navigation.
 * The constructor builds the controls, stores the analysis and settings collection, then runs
 * Initialize, which creates the per-land-use dictionaries that the grid handlers fill as the user
 * picks attributes and growth amounts. OnLoad fills the pages while the form is loading. Next and
 * Back cancel the wizard's own move and select the page that GetNextPage or GetPreviousPage
 * returns, treating a page named "show message" as a signal to stay where the user is. Cancel
 * closes the form with a Cancel result.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Windows.Forms;
using ActiproSoftware.Wizard;
using ESRI.ArcGIS.ArcMapUI;
using ESRI.ArcGIS.Carto;
using RenmeLix.Analysis;

namespace RenmeLix.Allocator5
{
    /// <summary>
    /// The wizard's declarations, constructor and its own Next/Back/Cancel handling; the pages are built by
    /// InitializeComponent in Allocator5Wizard.Designers.cs.
    /// </summary>
    public partial class Allocator5Wizard
    {
        private const int subregionsUniqueValueLimit = 100;
        private const string _compListSeparator = "---";

        private System.ComponentModel.IContainer components = null;
        /// <summary>
        /// The growth handlers read Assumptions, Indicators and Scenarios[ActiveMapName] from this
        /// analysis to turn an Assumption or Indicator choice into a value.
        /// </summary>
        private ICVAnalysis _analysis;
        private string _scenarioName;
        private ICVFormsManager _FormsMgr;
        private IMxDocument _mxDoc;
        private IMap _map;
        /// <summary>
        /// Set only from the constructor argument.
        /// </summary>
        private Allocator5SettingsCollection _settingsCollection;
        /// <summary>
        /// The growth-amount handler removes entries from its GrowthComponentsByLandUse and
        /// GrowthComponentValues when a land use switches from a component to a typed number.
        /// </summary>
        private Allocator5Settings _allocator5Settings;
        /// <summary>
        /// Becomes true only in OnLoad, after base.OnLoad has raised the form's Load event.
        /// </summary>
        private bool _isLoaded;
        /// <summary>
        /// Set while a Ctrl+click on the include column copies one checkbox state to every row, so
        /// the events raised by those writes do not start the copy again.
        /// </summary>
        private bool _ignoreCheck;
        /// <summary>
        /// Next calls EvaluateChanges on the page being left only while this is true.
        /// </summary>
        private bool allocationExists;
        private bool existingAllocationModified;
        private bool randomnessValueModified;
        private bool growthAmountModified;
        private bool activeScenarioChanged;
        private bool runDeleteOnly;
        private bool setUpOnly;
        private bool useSubregions;
        private bool subregionsAdded;
        private bool validateWelcomePage = true;
        private string allocationLayerName;
        private DataTable includedLandUses;
        private Dictionary<string, ESRI.ArcGIS.Carto.IStandaloneTable> allocationTables;
        private Dictionary<string, IFeatureLayer> allMapLayers;
        /// <summary>
        /// Created at declaration, unlike the per-land-use dictionaries, which only exist once
        /// Initialize has run.
        /// </summary>
        private Dictionary<ecv_ComponentType, List<string>> _existingCompNames = new Dictionary<ecv_ComponentType, List<string>>();
        /// <summary>
        /// Each of these dictionaries is keyed by the land-use name shown in a grid row, and the
        /// land-use inclusion click clears the attribute and growth ones together with their grids.
        /// </summary>
        private Dictionary<string, string> capacityAttributesByLandUse;
        private Dictionary<string, string> desirabilityAttributesByLandUse;
        private Dictionary<string, string> growthAmountsByLandUse;
        private Dictionary<string, string> growthAttributesByLandUse;
        private Dictionary<string, string> targetTypesByLandUse;
        /// <summary>
        /// Maps an Assumption or Indicator display string to the value string it resolved to, so a
        /// repeated choice reuses that value instead of creating another component.
        /// </summary>
        private Dictionary<string, string> growthCVComponentValues;
        /// <summary>
        /// Maps a land-use name to the display string of the component it uses. This is the link
        /// that allows that component's entries to be removed when the land use switches to a typed
        /// number.
        /// </summary>
        private Dictionary<string, string> growthCVComponentsByLandUse;
        private Dictionary<string, string> landUseShortCodes;
        /// <summary>
        /// Created empty in Initialize.
        /// </summary>
        private Hashtable aggregateGrowthAmounts;
        private List<string> _attributeNames;
        /// <summary>
        /// Filled in Initialize with "Not Selected", "Commercial" and "Residential", in that order.
        /// </summary>
        private List<string> staticTargetTypeComboboxValues;
        private List<string> allocationAttributes;
        private List<string> uniqueSubregionValues;
        private List<string> landUseFields;
        private List<string> capacityFields;
        private List<string> desirabilityFields;
        private List<string> growthFields;
        private List<string> candidateFields;
        private List<string> aggregationFields;

        public Allocator5Wizard(ICVAnalysis analysis, Allocator5SettingsCollection settingsCollection)
        {
            // Runs first because Initialize sets radio buttons, combo items and wizard offsets on
            // controls that only exist once InitializeComponent has built them.
            InitializeComponent();
            _analysis = analysis;
            _settingsCollection = settingsCollection;
            // Runs last, so the dictionaries the grid handlers dereference exist before any
            // handler can fire.
            Initialize();
        }

        /// <summary>The pages are filled once the caller has set the document, analysis and forms manager.</summary>
        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);
            _isLoaded = true;
            LoadPage();
        }

        /// <summary>
        /// Next weighs an existing allocation's changes on the page left (as Save does), then goes to the page
        /// GetNextPage chooses; its placeholder page keeps the user where he is, with the page's checks run as a
        /// page change runs them (BeforePageSelect), so their messages say why.
        /// </summary>
        private void wzdAllocator5_NextButtonClick(object sender, WizardPageCancelEventArgs e)
        {
            // Cancelling the event stops the wizard's own move, so the only page change is the one
            // chosen below.
            e.Cancel = true;
            // Runs before GetNextPage, while SelectedPage is still the page being left.
            if (allocationExists)
                EvaluateChanges(wzdAllocator5.SelectedPage);
            WizardPage next = GetNextPage();
            // The placeholder is recognised only by its Name, so a page with that name is never
            // selected through Next.
            if (next.Name != "show message")
                wzdAllocator5.SelectedPage = next;
            else
                wzdAllocator5_BeforePageSelect(wzdAllocator5, new WizardPageCancelEventArgs(next));
        }

        private void wzdAllocator5_BackButtonClick(object sender, WizardPageCancelEventArgs e)
        {
            // Back also takes over navigation, but unlike Next it weighs no changes, and on the
            // placeholder it does nothing and shows no message.
            e.Cancel = true;
            WizardPage previous = GetPreviousPage();
            if (previous.Name != "show message")
                wzdAllocator5.SelectedPage = previous;
        }

        private void wzdAllocator5_CancelButtonClick(object sender, EventArgs e)
        {
            // Set before Close, so code that reads DialogResult after the form closes sees Cancel.
            DialogResult = DialogResult.Cancel;
            Close();
        }

        /// <summary>The wizard's own button of the given type (its buttons come first among its controls, in WizardButtonType order).</summary>
        private Control GetWizardButton(WizardButtonType buttonType)
        {
            // Counts only Buttons. Because of the short-circuit &&, i++ runs only when c is a
            // Button, so other controls do not advance the count. For example, with controls
            // [Panel, Button, Button, Button] and a buttonType whose value is 2, the last Button
            // is returned.
            int i = 0;
            foreach (Control c in wzdAllocator5.Controls)
            {
                if (c is Button && i++ == (int)buttonType)
                    return c;
            }
            // Reached when the wizard holds fewer Buttons than the requested position needs.
            return null;
        }

        /// <summary>
        /// The grid handlers look their columns up by name strings such as "GrowthAmountColumn" and
        /// "LandUsesColumn", not through these fields.
        /// </summary>
        private System.Windows.Forms.DataGridViewComboBoxColumn CapTableCapacityAttributeColumn;
        private System.Windows.Forms.DataGridViewTextBoxColumn CapTableLandUsesColumn;
        private System.Windows.Forms.DataGridViewComboBoxColumn DesTableDesAttributeColumn;
        private System.Windows.Forms.DataGridViewTextBoxColumn DesTableLandUsesColumn;
        private System.Windows.Forms.DataGridViewComboBoxColumn GrowthAmountColumn;
        private System.Windows.Forms.DataGridViewComboBoxColumn GrowthTableGrowthAmountColumn;
        private System.Windows.Forms.DataGridViewTextBoxColumn GrowthTableLandUsesColumn;
        private System.Windows.Forms.DataGridViewCheckBoxColumn IncludeLuColumn;
        private System.Windows.Forms.DataGridViewTextBoxColumn LandUseColumn;
        private System.Windows.Forms.DataGridViewTextBoxColumn LandUsesColumn;
        private System.Windows.Forms.DataGridViewTextBoxColumn ShortCodeColumn;
        private System.Windows.Forms.DataGridViewComboBoxColumn TargetTypeColumn;
        /// <summary>
        /// SetButtonTabOrder gives these four buttons tab indices 0 to 3, ahead of the wizard's own
        /// buttons.
        /// </summary>
        private System.Windows.Forms.Button btnHelp;
        private System.Windows.Forms.Button btnRunDelete;
        private System.Windows.Forms.Button btnSave;
        private System.Windows.Forms.Button btnSetupOnly;
        private System.Windows.Forms.CheckBox chkAggregateLUsTables;
        /// <summary>
        /// When checked, the land-use sub-region growth grid accepts at most two distinct attribute
        /// names. Any change to land-use inclusion unchecks it.
        /// </summary>
        private System.Windows.Forms.CheckBox chkAggregateLuSubs;
        private System.Windows.Forms.CheckBox chkAllocatorAssignsLandUses;
        private System.Windows.Forms.CheckBox chkAutoUpdate;
        private System.Windows.Forms.CheckBox chkLargeFeatsCompete;
        private System.Windows.Forms.CheckBox chkReallocate;
        private System.Windows.Forms.CheckBox chkSummarizeResults;
        private System.Windows.Forms.CheckBox chkVirtualParcels;
        private System.Windows.Forms.ComboBox cmbAggregationTable;
        private System.Windows.Forms.ComboBox cmbAllocationLayers;
        private System.Windows.Forms.ComboBox cmbAssignedLandUsesAttribute;
        private System.Windows.Forms.ComboBox cmbCapacityAttribute;
        private System.Windows.Forms.ComboBox cmbCapacityTable;
        private System.Windows.Forms.ComboBox cmbClassificationAttribute;
        /// <summary>
        /// cmbCommercial, cmbGrowthAmount and cmbResidential start with a "Type a number, or..."
        /// placeholder followed by "Assumption..." and "Indicator...". Choosing a target type
        /// copies the current Commercial or Residential text, or its resolved value, into
        /// growthAmountsByLandUse.
        /// </summary>
        private System.Windows.Forms.ComboBox cmbCommercial;
        private System.Windows.Forms.ComboBox cmbContainingTable;
        private System.Windows.Forms.ComboBox cmbDesirabilityAttribute;
        private System.Windows.Forms.ComboBox cmbDesirabilityTable;
        private System.Windows.Forms.ComboBox cmbGrowthAmount;
        private System.Windows.Forms.ComboBox cmbGrowthTable;
        private System.Windows.Forms.ComboBox cmbGrowthTableGrowthAttribute;
        private System.Windows.Forms.ComboBox cmbGrowthTableLuSubs;
        private System.Windows.Forms.ComboBox cmbGrowthTableSubregionAttribute;
        private System.Windows.Forms.ComboBox cmbLandUseAttribute;
        private System.Windows.Forms.ComboBox cmbLandUseTable;
        /// <summary>
        /// Filled in Initialize with the strings "0" to "10", with "0" selected.
        /// </summary>
        private System.Windows.Forms.ComboBox cmbRandomnessFactor;
        private System.Windows.Forms.ComboBox cmbResidential;
        private System.Windows.Forms.ComboBox cmbSubregionAttribute;
        private System.Windows.Forms.ComboBox cmbSubregionAttributeLuSubs;
        private System.Windows.Forms.ComboBox cmbSubregionGrowthTable;
        private System.Windows.Forms.DataGridViewCheckBoxColumn dataGridViewCheckBoxColumn1;
        private System.Windows.Forms.DataGridViewTextBoxColumn dataGridViewTextBoxColumn1;
        private System.Windows.Forms.DataGridViewTextBoxColumn dataGridViewTextBoxColumn2;
        private System.Windows.Forms.DataGridViewTextBoxColumn dataGridViewTextBoxColumn3;
        private System.Windows.Forms.DataGridViewTextBoxColumn dataGridViewTextBoxColumn4;
        private System.Windows.Forms.DataGridViewTextBoxColumn dataGridViewTextBoxColumn5;
        private System.Windows.Forms.DataGridViewTextBoxColumn dataGridViewTextBoxColumn6;
        /// <summary>
        /// A click in dgLandUses' include column clears the rows of the capacity, desirability and
        /// both growth grids, so their rows must be rebuilt for the new set of land uses.
        /// </summary>
        private System.Windows.Forms.DataGridView dgCapacityAttributes;
        private System.Windows.Forms.DataGridView dgDesirabilityAttributes;
        private System.Windows.Forms.DataGridView dgGrowthLandUses;
        /// <summary>
        /// Its data errors are swallowed by an empty DataError handler, and every dirty change is
        /// committed at once.
        /// </summary>
        private System.Windows.Forms.DataGridView dgGrowthLuSubregions;
        private System.Windows.Forms.DataGridView dgLandUses;
        private System.Windows.Forms.GroupBox groupBox1;
        private System.Windows.Forms.GroupBox groupBox10;
        private System.Windows.Forms.GroupBox groupBox11;
        private System.Windows.Forms.GroupBox groupBox12;
        private System.Windows.Forms.GroupBox groupBox3;
        private System.Windows.Forms.GroupBox groupBox4;
        private System.Windows.Forms.GroupBox groupBox5;
        private System.Windows.Forms.GroupBox groupBox6;
        private System.Windows.Forms.GroupBox groupBox7;
        private System.Windows.Forms.GroupBox grpBoxLandUses;
        private System.Windows.Forms.GroupBox grpBoxSubregions;
        private System.Windows.Forms.GroupBox grpBoxTableSetup;
        private System.Windows.Forms.GroupBox grpCycleGroup;
        private System.Windows.Forms.GroupBox grpDelete;
        private System.Windows.Forms.GroupBox grpRun;
        private System.Windows.Forms.GroupBox grpScenarios;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.Label label10;
        private System.Windows.Forms.Label label11;
        private System.Windows.Forms.Label label12;
        private System.Windows.Forms.Label label13;
        private System.Windows.Forms.Label label14;
        private System.Windows.Forms.Label label15;
        private System.Windows.Forms.Label label16;
        private System.Windows.Forms.Label label17;
        private System.Windows.Forms.Label label18;
        private System.Windows.Forms.Label label19;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.Label label20;
        private System.Windows.Forms.Label label25;
        private System.Windows.Forms.Label label26;
        private System.Windows.Forms.Label label27;
        private System.Windows.Forms.Label label28;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.Label label30;
        private System.Windows.Forms.Label label32;
        private System.Windows.Forms.Label label35;
        private System.Windows.Forms.Label label36;
        private System.Windows.Forms.Label label37;
        private System.Windows.Forms.Label label38;
        private System.Windows.Forms.Label label39;
        private System.Windows.Forms.Label label4;
        private System.Windows.Forms.Label label40;
        private System.Windows.Forms.Label label41;
        private System.Windows.Forms.Label label42;
        private System.Windows.Forms.Label label43;
        private System.Windows.Forms.Label label44;
        private System.Windows.Forms.Label label45;
        private System.Windows.Forms.Label label46;
        private System.Windows.Forms.Label label47;
        private System.Windows.Forms.Label label48;
        private System.Windows.Forms.Label label49;
        private System.Windows.Forms.Label label5;
        private System.Windows.Forms.Label label50;
        private System.Windows.Forms.Label label51;
        private System.Windows.Forms.Label label52;
        private System.Windows.Forms.Label label53;
        private System.Windows.Forms.Label label54;
        private System.Windows.Forms.Label label55;
        private System.Windows.Forms.Label label56;
        private System.Windows.Forms.Label label57;
        private System.Windows.Forms.Label label58;
        private System.Windows.Forms.Label label59;
        private System.Windows.Forms.Label label6;
        private System.Windows.Forms.Label label60;
        private System.Windows.Forms.Label label61;
        private System.Windows.Forms.Label label62;
        private System.Windows.Forms.Label label63;
        private System.Windows.Forms.Label label64;
        private System.Windows.Forms.Label label65;
        private System.Windows.Forms.Label label66;
        private System.Windows.Forms.Label label68;
        private System.Windows.Forms.Label label8;
        private System.Windows.Forms.Label label9;
        private System.Windows.Forms.Label lblAssignedLandUses;
        private System.Windows.Forms.Label lblClassificationAttributes;
        private System.Windows.Forms.Label lblCommercial;
        private System.Windows.Forms.Label lblContainingTable;
        private System.Windows.Forms.Label lblCyclesXLus;
        private System.Windows.Forms.Label lblLandUseAttribute;
        private System.Windows.Forms.Label lblOverwrite;
        private System.Windows.Forms.Label lblResidential;
        private System.Windows.Forms.Label lblRunIncrementDesc;
        private System.Windows.Forms.Label lblSetupOnly;
        private System.Windows.Forms.Label lblSubregionAttributes;
        private System.Windows.Forms.Label lblUpdateDesScore;
        private System.Windows.Forms.LinkLabel lnkAllocatorOptions;
        private System.Windows.Forms.LinkLabel lnkAssignLandUses;
        private System.Windows.Forms.LinkLabel lnkCapacityAttributes1;
        private System.Windows.Forms.LinkLabel lnkCapacityAttributes2;
        private System.Windows.Forms.LinkLabel lnkDesAttrLuSubs;
        private System.Windows.Forms.LinkLabel lnkDesirabilityAttributes;
        private System.Windows.Forms.LinkLabel lnkDivideGrowth;
        private System.Windows.Forms.LinkLabel lnkLargeFeatsCompete;
        private System.Windows.Forms.LinkLabel lnkRandLuSubs;
        private System.Windows.Forms.LinkLabel lnkRandScenariosLuSubs;
        private System.Windows.Forms.LinkLabel lnkRandomness;
        private System.Windows.Forms.LinkLabel lnkRequiredTableFormat;
        private System.Windows.Forms.LinkLabel lnkResultsAttributes;
        private System.Windows.Forms.LinkLabel lnkResultsUpdates;
        private System.Windows.Forms.LinkLabel lnkRunType;
        private System.Windows.Forms.LinkLabel lnkSetupComponents;
        private System.Windows.Forms.LinkLabel lnkStrictDes;
        private System.Windows.Forms.LinkLabel lnkSubregions;
        private System.Windows.Forms.LinkLabel lnkTableFormats;
        private System.Windows.Forms.LinkLabel lnkTableFormats1;
        private System.Windows.Forms.ListBox lstSubregionNames;
        private System.Windows.Forms.PictureBox pctAllocator5Logo;
        private System.Windows.Forms.PictureBox pctBreadcrumbs;
        private System.Windows.Forms.PictureBox pctDesInfo;
        /// <summary>
        /// Initialize checks rdActiveScenario, rdDifferentAmounts, rdLandUsesAssigned,
        /// rdNoSubregions, rdNoTables, rdNoUpdateDesirability, rdNotLuSpecific, rdOneCycle and
        /// rdRunOverwrite as the starting choices.
        /// </summary>
        private System.Windows.Forms.RadioButton rdActiveScenario;
        private System.Windows.Forms.RadioButton rdAggregateGrowth;
        private System.Windows.Forms.RadioButton rdAllScenarios;
        private System.Windows.Forms.RadioButton rdAllocatorAssignsLandUses;
        private System.Windows.Forms.RadioButton rdDelete;
        private System.Windows.Forms.RadioButton rdDifferentAmounts;
        private System.Windows.Forms.RadioButton rdFiveCycles;
        private System.Windows.Forms.RadioButton rdFourCycles;
        private System.Windows.Forms.RadioButton rdLandUsesAssigned;
        private System.Windows.Forms.RadioButton rdLuSpecific;
        private System.Windows.Forms.RadioButton rdNoSubregions;
        private System.Windows.Forms.RadioButton rdNoTables;
        private System.Windows.Forms.RadioButton rdNoUpdateDesirability;
        private System.Windows.Forms.RadioButton rdNotLuSpecific;
        private System.Windows.Forms.RadioButton rdOneCycle;
        private System.Windows.Forms.RadioButton rdRunIncrement;
        private System.Windows.Forms.RadioButton rdRunOverwrite;
        private System.Windows.Forms.RadioButton rdRunSetup;
        private System.Windows.Forms.RadioButton rdSetupOnly;
        private System.Windows.Forms.RadioButton rdThreeCycles;
        private System.Windows.Forms.RadioButton rdTwoCycles;
        private System.Windows.Forms.RadioButton rdUpdateDesirability;
        private System.Windows.Forms.RadioButton rdUpdateRandomizedScore;
        private System.Windows.Forms.RadioButton rdUseSubregions;
        private System.Windows.Forms.RadioButton rdUseTables;
        private System.Windows.Forms.TrackBar trkRandomness;
        private System.Windows.Forms.TrackBar trkRandomnessLuSubs;
        private System.Windows.Forms.TextBox txtAllocator5Components;
        /// <summary>
        /// GetWizardButton finds the wizard's Back, Cancel, Next and Finish buttons by scanning
        /// this control's Controls collection.
        /// </summary>
        private Wizard wzdAllocator5;
        /// <summary>
        /// btnHelp_Click maps each of these fifteen pages to a help topic. Any other selected page
        /// falls back to the AllocatorOptions topic.
        /// </summary>
        private WizardPage wzdCapacityLuSubregionsPage;
        private WizardPage wzdCapacityPage;
        private WizardPage wzdCyclesPage;
        private WizardPage wzdDesirabilityLuSubregionsPage;
        private WizardPage wzdDesirabilityPage;
        private WizardPage wzdFinishPage;
        private WizardPage wzdGrowthAmountPage;
        private WizardPage wzdGrowthLandUsesPage;
        private WizardPage wzdGrowthLuSubregionsPage;
        private WizardPage wzdGrowthSubregionsPage;
        private WizardPage wzdLandUsePage;
        private WizardPage wzdResultsPage;
        private WizardPage wzdSetUpOnlyFinish;
        private WizardPage wzdTableSetupPage;
        private WizardPage wzdWelcomePage;
    }
}
