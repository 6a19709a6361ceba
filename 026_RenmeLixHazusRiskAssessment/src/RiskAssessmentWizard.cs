using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

using ActiproSoftware.Wizard;
using RenmeLix.BasicUI;
using RenmeLix.Analysis;
using RenmeLix.Utility;
using System.Collections;
using System.Threading;
using ESRI.ArcGIS.Geometry;
using ProgressBar = RenmeLix.BasicUI.ProgressBar;
using MessageBox = RenmeLix.BasicUI.MessageBox;
using MessageBoxButtons = System.Windows.Forms.MessageBoxButtons;
using MessageBoxIcon = System.Windows.Forms.MessageBoxIcon;

namespace RenmeLix.HazusRiskAssessment
{
    /// <summary>
    /// Owns the settings clone, the engine, the SQL connection, the boundary workspace and the
    /// candidate AOI lists for one run of the wizard. Dispose(bool) releases the engine, workspace
    /// and connection.
    /// </summary>
    public class RiskAssessmentWizard : Form
    {

        #region Member Variables

        /// <summary>
        /// Upper limit on hazard events, checked in ValidatePage_EventSummary. With 7 events, the
        /// error message reports the limit 5 and the excess 2.
        /// </summary>
        private const int _maxNumEvents = 5;
        /// <summary>
        /// Caption used for every progress bar and message box the wizard shows.
        /// </summary>
        private const string _progressTitle = "Hazus Risk Assessment Wizard";

        private ICVFormsManager _formsMgr;
        private ICVAnalysis _analysis;

        /// <summary>
        /// Working copy of the caller's settings. Every page reads from and writes to this object,
        /// and the caller's tool only receives it through ApplySettings in btnSaveExit_Click or
        /// wzdRiskAssessment_FinishButtonClick.
        /// </summary>
        private RiskAssessmentSettings _raSettings;

        /// <summary>
        /// Boundary data workspace, created on first use by GetPossibleAOIs or ShowMap. It is
        /// disposed and recreated whenever the data directory in the settings differs from its own,
        /// compared without regard to case.
        /// </summary>
        private HazusBoundaryWorkspace _hazusWS;
        /// <summary>
        /// SQL connection object. Null means the next page load or validation must build and test a
        /// new one through InitializeSQLConnection.
        /// </summary>
        private HazusSQLServer _hazusSQL;

        /// <summary>
        /// Full candidate lists of states, counties and tracts common to all events' study regions.
        /// The state grid shows _possibleStates directly, while the county and tract grids show
        /// filtered subsets that FilterAOIDataViewSource draws from the other two lists.
        /// </summary>
        private HazusAOICollection _possibleStates;
        private HazusAOICollection _possibleCounties;
        private HazusAOICollection _possibleTracts;

        /// <summary>
        /// Engine that loads the template on a worker thread, lists the components for the summary
        /// page and runs the assessment on Finish.
        /// </summary>
        private RiskAssessmentEngine _raEngine;
        /// <summary>
        /// Hazard event types the indicator lists were last built for. It starts as None, so
        /// LoadSettings_RiskEvalPage builds the lists on its first call unless the settings' types
        /// are also None.
        /// </summary>
        private ecv_RAHazardEventType _loadedHazardTypes;

        /// <summary>
        /// Signalled by LoadCVTemplate once the template is loaded, and LoadSummaryPage blocks on
        /// it. It is never reset, so it stays open for every later visit.
        /// </summary>
        private ManualResetEvent _resetEvent;

        /// <summary>
        /// True until TemplateLoadComplete runs. LoadSummaryPage uses it to choose between a
        /// progress bar and a wait cursor while it waits for the template.
        /// </summary>
        private bool _readingTemplate;
        /// <summary>
        /// Set while LoadSettings runs. It stops the ListChanged handlers from treating loading as
        /// a user edit, and stops LoadSettings_AOIPage from opening a second progress bar.
        /// </summary>
        private bool _loading;
        /// <summary>
        /// Set while AddServerInstances refills cmbServer, so the selection and binding events
        /// raised by the refill are not taken as edits.
        /// </summary>
        private bool _loadingSQLInstances;
        /// <summary>
        /// Starts true so the first visit to the event details page connects to SQL and loads the
        /// study regions. Any server, login or authentication change sets it again, and it is
        /// cleared only after the regions reload.
        /// </summary>
        private bool _sqlSettingsChanged = true;
        /// <summary>
        /// Re-entrancy guard shared by the probability/recurrence handler, the AOI ListChanged
        /// handler and the indicator ItemCheck handler. While it is true, those handlers return at
        /// once.
        /// </summary>
        private bool _ignoreCheck;
        /// <summary>
        /// Set when an event is deleted or its region ID changes. It makes the next AOI page load
        /// rebuild all three lists from every event instead of only the edited ones.
        /// </summary>
        private bool _eventsChanged;
        /// <summary>
        /// Set by SettingsChanged. Once it is true, SelectedIndicatorsChanged no longer changes the
        /// Save &amp; Exit and Update Data buttons.
        /// </summary>
        private bool _settingsChanged;
        /// <summary>
        /// Marks that the indicator selection may differ from the saved one. StorePageSettings
        /// compares the checked sets only when this is true.
        /// </summary>
        private bool _indListChanged;
        /// <summary>
        /// Decides whether the event details page adds a new event or edits
        /// bndSrcHazEvents.Current. It is read when the page loads, when it is validated and when
        /// it is stored.
        /// </summary>
        private bool _newHazardEvent = true;
        /// <summary>
        /// Marks the summary page lists as current. SettingsChanged and SelectedIndicatorsChanged
        /// clear it so the next visit reloads them.
        /// </summary>
        private bool _summaryPgInitialized;

        #endregion Member Variables


        #region Constructors and Destructors

        /// <summary>
        /// The order matters here. The settings are cloned before InitializeComponent, and
        /// Initialize needs both the clone and the created controls to bind data, wire events and
        /// start the background loads.
        /// </summary>
        public RiskAssessmentWizard(ICVFormsManager formsmgr, RiskAssessmentSettings settings)
        {
            _formsMgr = formsmgr;
            _analysis = _formsMgr.Analysis;

            // Closing the form without Save & Exit or Finish leaves the caller's settings
            // untouched.
            _raSettings = (RiskAssessmentSettings)settings.Clone();

            this.InitializeComponent();
            this.Initialize();
        }

        /// <summary>
        /// Calls the public Dispose when the form is finalized.
        /// </summary>
        ~RiskAssessmentWizard()
        {
            Dispose();
        }

        #endregion Constructors and Destructors


        #region Overrides

        /// <summary>
        /// Shows the loading progress bar and fills every page through LoadSettings. If loading
        /// fails or the user confirms a cancel, the form closes and the progress bar left open on
        /// that path is hidden by OnClosing.
        /// </summary>
        protected override void OnLoad(EventArgs e)
        {
            ProgressBar.ShowProgressBar(_progressTitle, "Initializing form...", 0, 10, false);

            base.OnLoad(e);

            if (LoadSettings() == false)
            {
                this.Close();
                return;
            }

            ProgressBar.HideProgressBar();
        }

        /// <summary>
        /// Hides any progress bar still open, such as the one left behind when OnLoad aborts and
        /// closes the form.
        /// </summary>
        protected override void OnClosing(CancelEventArgs e)
        {
            ProgressBar.HideIfOpen();
            base.OnClosing(e);
        }


        #endregion Overrides


        #region Public Methods

        public new void Dispose()
        {
            // Kill all the associated stuff (Dispose(bool) does it, on every way the form is disposed)
            base.Dispose();
        }

        #endregion Public Methods


        #region Private Methods

        /// <summary>
        /// Wires wizard navigation, puts the buttons into their waiting state, starts the template
        /// load on a worker thread and prepares every page. The progress bar advances once after
        /// the thread starts and once after each page setup.
        /// </summary>
        private void Initialize()
        {
            _loadedHazardTypes = ecv_RAHazardEventType.None;
            _ignoreCheck = false;

            // Wire up additional events
            wzdRiskAssessment.AfterPageSelect += new EventHandler(wzdRiskAssessment_AfterPageSelect);
            wzdRiskAssessment.BeforePageSelect += new WizardPageCancelEventHandler(wzdRiskAssessment_BeforePageSelect);
            wzdRiskAssessment.NextButtonClick += new WizardPageCancelEventHandler(wzdRiskAssessment_NextButtonClick);
            wzdRiskAssessment.BackButtonClick += new WizardPageCancelEventHandler(wzdRiskAssessment_BackButtonClick);
            wzdRiskAssessment.FinishButtonClick += new EventHandler(wzdRiskAssessment_FinishButtonClick);

            // Save & Exit stays off until a setting changes. Update Data and Finish stay off until
            // TemplateLoadComplete enables them.
            btnSaveExit.Enabled = false;
            btnUpdateData.Visible = true;
            btnUpdateData.Enabled = false;
            wzdRiskAssessment.FinishButtonEnabled = false;

            wzdRiskAssessment.PageCaptionOffset = 50;
            wzdRiskAssessment.PageDescriptionOffset = 66;
            
            pctRAWizard.Image = RenmeLix.HazusRiskAssessment.Properties.Resources.HazusWizard_32;
            pctRAWizard.Visible = true;
            pctRAWizard.BringToFront();

            // These resource strings replace the tooltip text that InitializeComponent sets on
            // btnUpdateData.
            toolTip1.SetToolTip(btnUpdateData, RAResourceLoader.LoadString("tip_UpdateData"));
            toolTip1.SetToolTip(btnHelp, RAResourceLoader.LoadString("tip_Help"));

            _raEngine = new RiskAssessmentEngine(_analysis);
            // A ParameterizedThreadStart passes a single object, so the engine and the reset event
            // travel together in an ArrayList that LoadCVTemplate unpacks by index 0 and 1.
            _readingTemplate = true;

            _resetEvent = new ManualResetEvent(false);
            ParameterizedThreadStart threadStart = new ParameterizedThreadStart(this.LoadCVTemplate);
            Thread templateThread = new Thread(threadStart);
            System.Collections.ArrayList engineAndResetEvent = new ArrayList();
            engineAndResetEvent.Add(_raEngine);
            engineAndResetEvent.Add(_resetEvent);
            templateThread.Start(engineAndResetEvent);

            ProgressBar.Instance.Increment();
            // DoEvents lets the progress bar repaint between page setups, which block the UI
            // thread.
            Application.DoEvents();
            
            // If any page setup fails, the error is shown and the remaining setups in this block
            // are skipped, but the form still opens.
            try
            {
                this.InitializeEventSummaryPage();
                ProgressBar.Instance.Increment();
                Application.DoEvents();
                this.InitializeEventDetailsPage();
                ProgressBar.Instance.Increment();
                Application.DoEvents();
                this.InitializeAOIPage();
                ProgressBar.Instance.Increment();
                Application.DoEvents();
                this.InitializeRiskEvalPage();
                ProgressBar.Instance.Increment();
                Application.DoEvents();
            }
            catch (Exception ex)
            {
                Utilities.ShowError(ex);
            }
        }

        #region Async Template Methods

        private delegate void TemplateLoadCompleteDelegate();
        /// <summary>
        /// Re-enters itself on the UI thread through Invoke, and any exception from Invoke is
        /// dropped so the worker thread ends quietly. On the UI thread it enables Update Data and
        /// Finish and clears _readingTemplate.
        /// </summary>
        private void TemplateLoadComplete()
        {
            if (this.InvokeRequired)
            {
                try { this.Invoke(new TemplateLoadCompleteDelegate(this.TemplateLoadComplete)); }
                catch (Exception) { }
            }
            else
            {
                btnUpdateData.Enabled = true; ;
                wzdRiskAssessment.FinishButtonEnabled = true;
                _readingTemplate = false;
            }
        }
        /// <summary>
        /// Worker thread body that loads the template. It must set the reset event before calling
        /// TemplateLoadComplete, because LoadSummaryPage may be blocking the UI thread in WaitOne,
        /// and Invoke cannot run until that thread is free.
        /// </summary>
        private void LoadCVTemplate(object param)
        {
            ArrayList paramList = param as ArrayList;
            RiskAssessmentEngine raEngine = (RiskAssessmentEngine)paramList[0];
            ManualResetEvent resetEvent = (ManualResetEvent)paramList[1];
            raEngine.LoadTemplate();
            resetEvent.Set();
            this.TemplateLoadComplete();
        }
        #endregion Async Template Methods

        #region Event Summary

        private delegate void AddServerInstancesCallback(ArrayList instanceNames);
        /// <summary>
        /// Merges the server instances found by PopulateSQLInstances into cmbServer on the UI
        /// thread, keeping the instance saved in the settings selected.
        /// </summary>
        private void AddServerInstances(ArrayList instanceNames)
        {
            if (cmbServer.InvokeRequired)
            {
                try { this.Invoke(new AddServerInstancesCallback(this.AddServerInstances), instanceNames); }
                catch (Exception) { }
            }
            else
            {
                // This flag stops cmbServer_SelectedIndexChanged and bndSrcSqlInfo_ListChanged
                // from treating the refill as a user edit.
                _loadingSQLInstances = true;

                try
                {
                    // The saved instance is taken from the bound connection info, not from the
                    // combo text.
                    string selected = ((HazusSQLServerInfo)this.bndSrcSqlInfo.DataSource).InstanceName;

                    // If our selected server is already in the control, drop it from the new list so it's not added twice
                    if (cmbServer.Items.Contains(selected))
                    {
                        instanceNames.Remove(selected);
                    }
                    else
                    {
                        // It's NOT in the control, so instead, lets remove all items from the control to put this back to a clean slate
                        cmbServer.Items.Clear();
                    }
                    // Example: the combo holds [A], A is saved, and the search finds [A, B]. A is
                    // removed from the found list, B is appended, and the combo ends as [A, B]. If
                    // the saved name was not in the combo, the combo is cleared first and ends up
                    // holding only the found names.
                    cmbServer.Items.AddRange((string[])instanceNames.ToArray(typeof(string)));

                    // Reselect the previously selected instance
                    int newSelectedIndex = cmbServer.Items.IndexOf (selected);
                    // The index is set only when it actually moved, which avoids a redundant
                    // SelectedIndexChanged. A saved instance missing from the new list leaves
                    // nothing reselected.
                    if (newSelectedIndex != cmbServer.SelectedIndex && newSelectedIndex >= 0)
                        cmbServer.SelectedIndex = newSelectedIndex;
                }
                catch { }

                // Failures above are ignored, but these steps run in every case, so the combo is
                // re-enabled and the loading label hidden.
                cmbServer.Enabled = true;
                lblLoadingServer.Visible = false;
                _loadingSQLInstances = false;
            }
            
        }

        /// <summary>
        /// For use with a thread only
        /// </summary>
        private void PopulateSQLInstances()
        {
            // Runs on the thread started by InitializeEventSummaryPage, since the instance search
            // may block. AddServerInstances passes the result back to the UI thread.
            System.Collections.ArrayList instanceNames = HazusSQLServer.FindSQLInstances();
            AddServerInstances(instanceNames);
        }

        /// <summary>
        /// Starts the background SQL instance search, sets the tooltips, and binds the data source
        /// controls and the event grid to the settings clone.
        /// </summary>
        private void InitializeEventSummaryPage()
        {
            // The combo stays disabled, with the loading label shown, until AddServerInstances
            // finishes.
            lblLoadingServer.Visible = true;
            cmbServer.Enabled = false;
            Thread loadThreadSql = new Thread(this.PopulateSQLInstances);
            loadThreadSql.Start();

            toolTip1.SetToolTip(this.btnResetDataSrc, RAResourceLoader.LoadString("tip_ResetSQLSource"));
            toolTip1.SetToolTip(this.btnBrowseDataDir, RAResourceLoader.LoadString("tip_DataDirBrowse"));

            toolTip1.SetToolTip(this.btnNewEvent, RAResourceLoader.LoadString("tip_NewEvent"));
            toolTip1.SetToolTip(this.btnEditEvent, RAResourceLoader.LoadString("tip_EditEvent"));
            toolTip1.SetToolTip(this.btnDeleteEvent, RAResourceLoader.LoadString("tip_DeleteEvent"));
            
            bndSrcSqlInfo.DataSource = _raSettings.SQLConnectionInfo;
            // ID and password bind through bndSrcSqlInfo, so edits to them raise its ListChanged
            // event. The data directory binds straight to the settings object.
            this.txtServerID.DataBindings.Add(new Binding("Text", bndSrcSqlInfo, "UserID"));
            this.txtServerPW.DataBindings.Add(new Binding("Text", bndSrcSqlInfo, "Password"));
            txtDataDir.DataBindings.Add(new Binding("Text", _raSettings, "HazusDataDirectory"));

            bndSrcHazEvents.DataSource = _raSettings.HazardEvents;
            this.InitializeEventsDataView();

           
            // After the directory text is validated, the Reset button is re-checked against the
            // default values.
            txtDataDir.Validated += new EventHandler(txtDataDir_Validated);            
        }

        /// <summary>
        /// The study region combo is owner-drawn by cmbStudyRegion_DrawItem so it can show a
        /// tooltip for each item. Recurrence and probability share one LostFocus handler, which
        /// keeps the two values consistent.
        /// </summary>
        private void InitializeEventDetailsPage()
        {
            cmbStudyRegion.DrawMode = DrawMode.OwnerDrawFixed;
            cmbStudyRegion.DrawItem += new DrawItemEventHandler(cmbStudyRegion_DrawItem);
            cmbStudyRegion.DropDownClosed += new EventHandler(cmbStudyRegion_DropDownClosed);
            cmbStudyRegion.SelectedIndexChanged += new EventHandler(cmbStudyRegion_SelectedIndexChanged);
            cmbHazardType.SelectedIndexChanged += new EventHandler(cmbHazardType_SelectedIndexChanged);
            txtHazardRecur.LostFocus += new EventHandler(txtHazardInterval_LostFocus);
            txtHazardProb.LostFocus += new EventHandler(txtHazardInterval_LostFocus);
        }

        /// <summary>
        /// Builds four read-only fill columns. Each dictionary key names the HazardEvent property
        /// the column binds to, and its value is the header; for example, RecurrenceString appears
        /// under the header Recurrence.
        /// </summary>
        private void InitializeEventsDataView()
        {
            
            dgvHazardEvents.ReadOnly = true;
            dgvHazardEvents.AutoGenerateColumns = false;
            dgvHazardEvents.BackgroundColor = SystemColors.Window;
            dgvHazardEvents.DefaultCellStyle.BackColor = dgvHazardEvents.BackgroundColor;

            // The grid sits in a group box with a bold font, which its cells would otherwise
            // inherit.
            Font font = new Font(dgvHazardEvents.DefaultCellStyle.Font, FontStyle.Regular);
            dgvHazardEvents.DefaultCellStyle.Font = font;


            Dictionary<string, string> eventColumns = new Dictionary<string, string>();
            eventColumns.Add("Name", "Event");
            eventColumns.Add("RecurrenceString", "Recurrence");
            eventColumns.Add("ProbabilityString", "Probability");
            eventColumns.Add("ScenarioName", "Scenario");

            DataGridViewTextBoxColumn textColumn;
            foreach (string key in eventColumns.Keys)
            {
                textColumn = new DataGridViewTextBoxColumn();
                textColumn.Name = key;
                textColumn.DataPropertyName = key;
                textColumn.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill;
                textColumn.HeaderText = eventColumns[key];

                dgvHazardEvents.Columns.Add(textColumn);
            }
            dgvHazardEvents.DataSource = bndSrcHazEvents;
            dgvHazardEvents.SelectionChanged += new EventHandler(dgvHazardEvents_SelectionChanged);
            dgvHazardEvents.DoubleClick += new EventHandler(dgvHazardEvents_DoubleClick);
        }

        #endregion Event Summary


        #region AOI Panel

        /// <summary>
        /// Gives an AOI grid a check box column bound to IsSelected and a read-only Name column.
        /// ReadOnly is turned off here because the layout marks these grids read-only, and the
        /// check boxes must stay editable.
        /// </summary>
        private void InitializeAOIDataView(DataGridView dataGridVw, BindingSource bindSrc)
        {
            dataGridVw.ReadOnly = false;
            dataGridVw.EditMode = DataGridViewEditMode.EditOnEnter;

            dataGridVw.AutoGenerateColumns = false;
            dataGridVw.BackgroundColor = SystemColors.Window;

            // Add column(s)
            dataGridVw.Columns.Add(new DataGridViewCheckBoxColumn());
            dataGridVw.Columns[0].DataPropertyName = "IsSelected";
            dataGridVw.Columns[0].AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCellsExceptHeader;
            dataGridVw.Columns[0].DefaultCellStyle.BackColor = dataGridVw.BackgroundColor;
            dataGridVw.Columns[0].DefaultCellStyle.SelectionBackColor = dataGridVw.BackgroundColor;

            dataGridVw.Columns.Add(new DataGridViewTextBoxColumn());
            dataGridVw.Columns[1].DataPropertyName = "Name";
            dataGridVw.Columns[1].ReadOnly = true;

            // Get rid of some of the default formatting
            dataGridVw.CellBorderStyle = DataGridViewCellBorderStyle.None;
            dataGridVw.ColumnHeadersBorderStyle = DataGridViewHeaderBorderStyle.None;

            
            dataGridVw.DataSource = bindSrc;

            // This gets us immediate change of the checkbox
            dataGridVw.CurrentCellDirtyStateChanged += new EventHandler(dgvAOI_CurrentCellDirtyStateChanged);
            // This gets our changed cell event and allows us to handle ctrl-clicks
            // Since this event is triggered when you SPACEBAR or mouse click a checkbox cell
            dataGridVw.CellValueChanged += new DataGridViewCellEventHandler(dgvAOI_CellValueChanged);
            // Where a check box toggles without marking its cell dirty and the binding source hears no item change
            // (mono), its click or Space commits the value and reports the change itself
            dataGridVw.CellContentClick += delegate { dataGridVw.EndEdit(); bindSrc.ResetCurrentItem(); };
        }

        /// <summary>
        /// All three grids share one ListChanged handler, which tells them apart by the sender.
        /// </summary>
        private void InitializeAOIPage()
        {
            InitializeAOIDataView(dgvStates, bndSrcStates);
            InitializeAOIDataView(dgvRegions, bndSrcRegions);
            InitializeAOIDataView(dgvUnits, bndSrcUnits);

            bndSrcStates.ListChanged += new ListChangedEventHandler(this.bndSrcAOI_ListChanged);
            bndSrcRegions.ListChanged += new ListChangedEventHandler(this.bndSrcAOI_ListChanged);
            bndSrcUnits.ListChanged += new ListChangedEventHandler(this.bndSrcAOI_ListChanged);
        }

        #endregion AOI Panel


        #region Risk Evaluation

        /// <summary>
        /// Adds one centered group for each group key that has children for the hazard type, with
        /// one item per child layer showing the layer's name and description. Each item's Tag holds
        /// the layer key, which StorePageSettings and LoadSettings_RiskEvalPage match against the
        /// saved keys.
        /// </summary>
        private void PopulateRiskIndicatorList(ListView lstView, string[] groupKeys, ecv_RAHazardEventType hazardType)
        {
            // To build groups for each standard heading...
            for (int g = 0; g < groupKeys.Length; g++)
            {
                string[] childKeys = RALayers.GetChildKeysInGroup(groupKeys[g], hazardType);

                if (childKeys != null && childKeys.Length > 0)  // groups with no children won't be displayed
                {
                    ListViewGroup grp = new ListViewGroup();
                    grp.Header = RALayers.LookupLayerName(groupKeys[g]);
                    grp.Name = groupKeys[g];
                    grp.HeaderAlignment = HorizontalAlignment.Center;
                    lstView.Groups.Add(grp);

                    String indn;
                    ListViewItem lvi;
                    foreach (string lyrkey in childKeys)
                    {
                        indn = RALayers.LookupLayerName(lyrkey);
                        lvi = lstView.Items.Add(indn);
                        lvi.Tag = lyrkey;
                        lvi.Group = grp;
                        lvi.ToolTipText = RALayers.LookupLayerDescription(lyrkey);
                    }
                }
            }
        }

        /// <summary>
        /// The selection is cleared as soon as it happens (in
        /// lstvwIndicators_ItemSelectionChanged), so the check boxes are the only visible state.
        /// ItemCheck records the indicator changes.
        /// </summary>
        private void InitializeRiskIndicatorList(ListView lstView)
        {
            lstView.ShowItemToolTips = true;
            lstView.ItemSelectionChanged += new ListViewItemSelectionChangedEventHandler(lstvwIndicators_ItemSelectionChanged);
            lstView.ItemCheck += new ItemCheckEventHandler(lstvwIndicators_ItemCheck);
        }

        /// <summary>
        /// Only wires the two indicator lists. Their items are filled later by
        /// LoadSettings_RiskEvalPage, because they depend on the events' hazard types.
        /// </summary>
        private void InitializeRiskEvalPage()
        {
            // Fill our indicator lists
            this.InitializeRiskIndicatorList(lstvwIndicators1);
            this.InitializeRiskIndicatorList(lstvwIndicators2);
        }

        #endregion


        #region Load Settings

        /// <summary>
        /// Fills the event summary, AOI and risk evaluation pages in that order, checking after
        /// each stage whether Cancel was pressed on the progress bar. If the user confirms the
        /// cancel, the remaining stages are skipped and the method returns false, which makes
        /// OnLoad close the form. Declining resets the cancel flag and loading goes on.
        /// </summary>
        private bool LoadSettings()
        {
            bool ret;
            bool canceled = false;
            try
            {
                // _loading mutes the ListChanged handlers while the pages are filled. It is
                // cleared after the try block, whether loading succeeded or failed.
                _loading = true;
                this.LoadSettings_EventSummaryPage();

                if (ProgressBar.Instance.Canceled)
                {
                    if (MessageBox.Show(RAResourceLoader.LoadString("msg_confirmcancel"), "Cancel Process", MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
                    {
                        ret = false;
                        canceled = true;
                    }
                    else
                        ProgressBar.Instance.ResetCancel();
                }
                if (!canceled)
                {
                    ProgressBar.Instance.Increment();
                    Application.DoEvents();
                    // An exception from the AOI stage is dropped here, so loading continues to the
                    // risk evaluation page with whatever AOI lists exist.
                    try
                    {
                        LoadSettings_AOIPage();
                        if (ProgressBar.Instance.Canceled)
                        {
                            if (MessageBox.Show(RAResourceLoader.LoadString("msg_confirmcancel"), "Cancel Process", MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
                            {
                                ret = false;
                                canceled = true;
                            }
                            else
                                ProgressBar.Instance.ResetCancel();
                        }
                    }
                    catch { }
                }

                if (!canceled)
                {
                    ProgressBar.Instance.Increment();
                    Application.DoEvents();
                    this.LoadSettings_RiskEvalPage();
                    if (ProgressBar.Instance.Canceled)
                    {
                        if (MessageBox.Show(RAResourceLoader.LoadString("msg_confirmcancel"), "Cancel Process", MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
                        {
                            ret = false;
                            canceled = true;
                        }
                        else
                            ProgressBar.Instance.ResetCancel();
                    }
                    if (!canceled)
                    {
                        ProgressBar.Instance.Increment();
                        Application.DoEvents();
                    }
                }

                // Update Data is offered only when the settings record an assessment that was
                // processed before.
                this.btnUpdateData.Visible = _raSettings.ProcessedAssessment;
                // Overwrites any earlier assignment, so the result depends only on whether the
                // user confirmed a cancel.
                ret = !canceled;
            }
            catch (Exception ex)
            {
                Utilities.ShowError(ex);
                ret = false;
            }

            _loading = false;
            return ret;
        }

        /// <summary>
        /// Loads the data source controls and the event list from the settings, and fills in any
        /// missing scenario names. It then sets the Next button and the focus according to whether
        /// any events exist.
        /// </summary>
        private void LoadSettings_EventSummaryPage()
        {
            string selectedInstance = _raSettings.SQLConnectionInfo.InstanceName;

            // The saved instance is inserted at the top before the background search finishes, so
            // it shows and is selected at once. AddServerInstances later keeps it and skips its
            // duplicate.
            if (!string.IsNullOrEmpty(selectedInstance) && !cmbServer.Items.Contains(selectedInstance))
            {
                cmbServer.Items.Insert(0, selectedInstance);
                cmbServer.SelectedIndex = 0;
            }

            if (_raSettings.SQLConnectionInfo.AuthenticationMode == ecv_RA_SQLAuthenticationMode.SQLServer)
                this.optSQLAuth.Checked = true;
            else
                this.optWinAuth.Checked = true;

            // Checking optWinAuth raises no CheckedChanged on optSQLAuth when optSQLAuth was
            // already unchecked. The handler is therefore called directly to set the ID and
            // password controls and the authentication mode.
            optSQLAuth_CheckedChanged(null, null);
            // Reset is offered only when the settings differ from the default data values.
            btnResetDataSrc.Enabled = !_raSettings.AreDefaultDataValues();

            ICVScenario scen;
            // Each scenario name is taken from the analysis by stored ID when that scenario
            // exists. Otherwise, a blank name is replaced by the default built from region, hazard
            // type and recurrence. IsEdited is cleared so a later edited-only AOI pass skips these
            // events.
            foreach (HazardEvent evt in _raSettings.HazardEvents)
            {
                scen = _analysis.Scenarios[evt.ScenarioID];
                if (scen != null)
                    evt.ScenarioName = scen.Name;
                else if (string.IsNullOrEmpty(evt.ScenarioName))
                    evt.ScenarioName = this.BuildDefaultScenarioName(evt.StudyRegion, evt.HazardType.ToString(), evt.Recurrence.ToString());

                evt.IsEdited = false;
            }
            // ResetBindings raises a Reset change, which bndSrcHazEvents_ListChanged never counts
            // as an edit; in any case, the handlers are attached only after this call.
            bndSrcHazEvents.ResetBindings(false);

            // Called directly so the Edit and Delete buttons match the current grid selection.
            dgvHazardEvents_SelectionChanged(null, null);

            bndSrcHazEvents.ListChanged += new ListChangedEventHandler(bndSrcHazEvents_ListChanged);
            bndSrcSqlInfo.ListChanged += new ListChangedEventHandler(bndSrcSqlInfo_ListChanged);

            // Turn off/on buttons depending on how many hazard events we have
            if (bndSrcHazEvents.Count > 0)  // We have at least one hazard event 
            {
                wzdRiskAssessment.NextButtonEnabled = true;
                // Called directly to set the focus as if the page had just been selected.
                this.wzdRiskAssessment_AfterPageSelect(null, null);
            }
            else  // No hazard events exist
            {
                wzdRiskAssessment.NextButtonEnabled = false;
                this.ActiveControl = btnNewEvent;
            }
        }

        /// <summary>
        /// Builds a scenario name from region, event abbreviation and recurrence joined by
        /// underscores; for example, region R1 with recurrence 100 gives
        /// R1_&lt;abbreviation&gt;_100. A hazard type string that does not parse (case-insensitive)
        /// falls back to None before the abbreviation lookup.
        /// </summary>
        private string BuildDefaultScenarioName(string studyRegion, string hazType, string recurrence)
        {
            string eventAbbrev;
            ecv_RAHazardEventType evType = ecv_RAHazardEventType.None;

            try { evType = (ecv_RAHazardEventType)Enum.Parse(typeof(ecv_RAHazardEventType), hazType, true); }
            catch {}

            eventAbbrev = HazusStudyRegion.GetEventAbbreviation(evType);

            return studyRegion + "_" + eventAbbrev + "_" + recurrence;
        }

        /// <summary>
        /// Prepares the event details page before it shows. It reconnects to SQL when needed,
        /// reloads the study regions, and either fills the controls from the selected event or
        /// clears them for a new one. It returns false after showing an error, and
        /// wzdRiskAssessment_BeforePageSelect then cancels the page change.
        /// </summary>
        private bool LoadSettings_EventDetailsPage(HazardEvent selectedEvent)
        {
            // A new connection is needed when the SQL settings changed, no connection exists, or
            // the existing one no longer matches the settings.
            if (_sqlSettingsChanged || _hazusSQL == null || _hazusSQL.Equals(_raSettings.SQLConnectionInfo, true) == false)
            {
                try { InitializeSQLConnection(); }
                catch (Exception ex)
                {
                    Utilities.ShowError(new Exception(RAResourceLoader.LoadString("err_sqlconnfailed"), ex));
                    return false;
                }
            }

            // _sqlSettingsChanged is still set after a reconnect, so the regions reload as well.
            // The flag is cleared only once they are in the combo.
            if (_sqlSettingsChanged || cmbStudyRegion.Items.Count == 0)
            {
                List<HazusStudyRegion> regions;
                try { regions = _hazusSQL.GetStudyRegions(); }
                catch (Exception ex)
                {
                    Utilities.ShowError(new Exception(RAResourceLoader.LoadString("err_sqlstudyregionsfailed"), ex));
                    return false;
                }

                // Add available regions to the dropdown
                cmbStudyRegion.Items.Clear();
                GUIHelper.ComboItem item;
                foreach (HazusStudyRegion region in regions)
                {
                    item = new GUIHelper.ComboItem(region, region.Name);
                    cmbStudyRegion.Items.Add(item);
                }

                _sqlSettingsChanged = false;
            }

            // An empty region list leaves nothing to pick, so the page is refused.
            if (cmbStudyRegion.Items.Count == 0)
            {
                Utilities.ShowError(new Exception(RAResourceLoader.LoadString("err_nosqlstudyregions")));
                return false;
            }

            int index;

            // Order matters when filling an existing event. Selecting the region refills the
            // hazard types, and selecting a type rebuilds the default scenario name and the return
            // periods. The saved scenario name is written last so it replaces the default those
            // handlers produced.
            if (selectedEvent != null)  // Populate controls w/ existing event settings
            {
                index = -1;
                foreach (GUIHelper.ComboItem item in cmbStudyRegion.Items)
                {
                    if (selectedEvent.RegionID == ((HazusStudyRegion)item.Value).ID)
                    {
                        index = cmbStudyRegion.Items.IndexOf(item);
                        break;
                    }
                }

                // A warning appears when the event's region ID is no longer present or the
                // region's name has changed, for example after a rename in the database. A region
                // whose ID is found is still selected.
                if (index == -1 || cmbStudyRegion.Items[index].ToString() != selectedEvent.StudyRegion)
                    MessageBox.Show(RAResourceLoader.LoadString("msg_eventnotfound"), _progressTitle, MessageBoxButtons.OK, MessageBoxIcon.Warning);

                if (index >= 0)
                    cmbStudyRegion.SelectedIndex = index;

                index = cmbHazardType.Items.IndexOf(selectedEvent.HazardType.ToString());
                if (index >= 0)
                    cmbHazardType.SelectedIndex = index;

                this.txtHazardRecur.Text = selectedEvent.Recurrence.ToString();
                // Computes the probability text from the recurrence, as if the user had just left
                // the recurrence box.
                this.txtHazardInterval_LostFocus(this.txtHazardRecur, null);  // Calculate probability

                txtScenarioName.Text = selectedEvent.ScenarioName;
            }
            else  // Clear out the controls
            {
                txtScenarioName.Text = "";
                // Setting the index to its current value raises no SelectedIndexChanged, so in
                // that case the handler is called directly to refill the hazard types.
                if (cmbStudyRegion.SelectedIndex == 0)
                    this.cmbStudyRegion_SelectedIndexChanged(cmbStudyRegion, new EventArgs());
                else
                    cmbStudyRegion.SelectedIndex = 0;
                // Cleared after the region handlers run, because they may have put the first
                // return period in the recurrence box.
                this.txtHazardRecur.Text = "";
                this.txtHazardProb.Text = "";
            }
            return true;
        }

        /// <summary>
        /// Builds or refreshes the candidate AOI lists. On the first call it queries all events'
        /// regions, applies the saved selections and binds the grids. Later calls rebuild
        /// everything when events were deleted or moved, and otherwise only narrow the lists by the
        /// edited events. Exceptions are rethrown to the caller after the progress display and
        /// bindings are restored.
        /// </summary>
        private void LoadSettings_AOIPage()
        {
            bool firstTimeLoad = false;

            // Check to see if this is the first time we're loading the AOI page
            // To do this, just check to see if the data source is null
            foreach (BindingSource bindSrc in new BindingSource[] { bndSrcStates, bndSrcRegions, bndSrcUnits })
            {
                if (bindSrc.DataSource == null) { firstTimeLoad = true; break; }
            }

            if (firstTimeLoad)  // Initialize the controls
            {
                _possibleStates = new HazusAOICollection();
                _possibleCounties = new HazusAOICollection();
                _possibleTracts = new HazusAOICollection();

                // During LoadSettings a progress bar is already open, so no second one is shown.
                if (_loading == false)
                {
                    ProgressBar.ShowProgressBar(_progressTitle, "Finding intersecting areas of interest....", 0, 4, false);
                    Application.DoEvents();
                }

                try
                {
                    GetPossibleAOIs(false);
                }
                catch (Exception ex)
                {
                    ProgressBar.HideIfOpen();
                    throw ex;
                }

                // An empty saved list selects every item, so a first run starts with all AOIs
                // checked.
                this.SetAOIIsSelected(_possibleStates, _raSettings.SelectedStateFips);
                this.SetAOIIsSelected(_possibleCounties, _raSettings.SelectedCountyFips);
                this.SetAOIIsSelected(_possibleTracts, _raSettings.SelectedTractFips);

                bndSrcStates.DataSource = _possibleStates;
                bndSrcRegions.DataSource = _possibleCounties;
                bndSrcUnits.DataSource = _possibleTracts;

                // States filter the county grid and counties filter the tract grid, so both are
                // refiltered from the current check states.
                this.FilterAOIDataViewSource(dgvStates, null);
                this.FilterAOIDataViewSource(dgvRegions, null);

                ProgressBar.HideIfOpen();
            }
            else  // Grab possible AOIs for the new hazard event
            {
                bool showProgress = false;

                System.Windows.Forms.BindingSource[] bindSources ={bndSrcStates, bndSrcRegions, bndSrcUnits};
                try
                {
                    bool initRegions = false;
                    // With a single event a progress bar is shown; with more than one, a wait
                    // cursor is used instead.
                    showProgress = _raSettings.HazardEvents.Count > 1;
                    if (showProgress == false)
                    {
                        if (_loading == false)
                        {
                            ProgressBar.ShowProgressBar(_progressTitle, "Finding intersecting areas of interest...", 0, 4, false);
                            Application.DoEvents();
                        }
                    }
                    else
                    {
                        WaitCursor.Push();
                    }

                    // First, suspend bindings so we don't get any changed events as we're resetting the data
                    foreach (BindingSource bindSrc in bindSources)
                    {
                        bindSrc.SuspendBinding();
                    }

                    // Rebuild the list of intersecting aois (use event edits only if we didn't remove any events)
                    if (_eventsChanged)
                    {
                        // A full rebuild clears the lists in place. GetPossibleAOIs then sees them
                        // empty and looks every code up again, instead of intersecting with old
                        // entries.
                        _possibleStates.Clear();  // Empty out these lists
                        _possibleCounties.Clear();
                        _possibleTracts.Clear();

                        this.GetPossibleAOIs(false);
                        _eventsChanged = false;
                    }
                    else
                        initRegions = this.GetPossibleAOIs(true);

                    // Re-bind to the new list
                    foreach (BindingSource bindSrc in bindSources)
                    {
                        bindSrc.ResumeBinding();
                    }

                    // Check to see if we have any checked items, if not, select them all
                    foreach (BindingSource bindSrc in bindSources)
                    {
                        // A non-empty list with nothing selected gets all of its items selected.
                        // _ignoreCheck and the suspended binding mute the handler during that
                        // change. The handler is then called once with index -1, the marker it
                        // reads as a parent check change, so the child grids refilter.
                        HazusAOICollection aois = bindSrc.DataSource as HazusAOICollection;
                        if (aois.Count > 0 && aois.GetSelectedFipsCodes().Count == 0)
                        {
                            _ignoreCheck = true;
                            bindSrc.SuspendBinding();
                            aois.SetSelection(true);
                            bindSrc.ResumeBinding();
                            _ignoreCheck = false;
                            this.bndSrcAOI_ListChanged(bindSrc, new ListChangedEventArgs(ListChangedType.ItemChanged, -1));
                        }
                        // Every list is reset so its grid redraws from the rebuilt collection.
                        bindSrc.ResetBindings(false);
                    }
                    
                    // Refresh the lists
                    if (initRegions)
                    {
                        // Refiltering is needed only when GetPossibleAOIs reported that an
                        // existing list shrank.
                        this.FilterAOIDataViewSource(dgvStates, null);
                        this.FilterAOIDataViewSource(dgvRegions, null);
                    }
                }
                catch (Exception ex)
                {
                    // Make sure that the bindings continue!
                    foreach (BindingSource bindSrc in bindSources)
                    {
                        // Bindings suspended above are resumed before the exception propagates, so
                        // the grids keep responding.
                        if (bindSrc.IsBindingSuspended)
                            bindSrc.ResumeBinding();
                    }
                    throw ex;
                }
                finally
                {
                    // Pops the wait cursor pushed for multiple events, and hides any progress bar
                    // this method opened.
                    if (showProgress)
                        WaitCursor.Pop();
                    ProgressBar.HideIfOpen();
                }
            }
        }

        /// <summary>
        /// Rebuilds the two indicator lists only when the events' hazard types differ from those
        /// the lists were built for. It then checks every indicator when no keys are saved, or only
        /// the keys saved as true.
        /// </summary>
        private void LoadSettings_RiskEvalPage()
        {
            ecv_RAHazardEventType evType = _raSettings.HazardEventTypes;

            // Reload the indicator lists if the user changed the haz event type since last time
            if (evType != _loadedHazardTypes)
            {
                string[] groupKeys = RALayers.GetAllGroupKeys();
                // The group keys are split at the first-half count. For example, with 7 groups and
                // 4 in the first half, groups 0 to 3 go in the left list and groups 4 to 6 in the
                // right.
                int halfway = RALayers.NumberGroupsInFirstHalf();

                string[] keysForFirstList = new string[halfway];
                string[] keysForSecondList = new string[groupKeys.Length - halfway];

                Array.Copy(groupKeys, 0, keysForFirstList, 0, halfway);
                Array.Copy(groupKeys, halfway, keysForSecondList, 0, groupKeys.Length - halfway);

                lstvwIndicators1.Items.Clear();
                lstvwIndicators1.Groups.Clear();

                PopulateRiskIndicatorList(lstvwIndicators1, keysForFirstList, evType);

                lstvwIndicators2.Items.Clear();
                lstvwIndicators2.Groups.Clear();

                PopulateRiskIndicatorList(lstvwIndicators2, keysForSecondList, evType);

                // Recorded before the items are checked, so a later call with the same types
                // leaves the user's checks alone.
                _loadedHazardTypes = evType;

                // Automatically check all indicators
                if (_raSettings.LayerKeys == null || _raSettings.LayerKeys.Count == 0)
                {
                    GUIHelper.ListViewCheckAllItems(lstvwIndicators1, true);
                    GUIHelper.ListViewCheckAllItems(lstvwIndicators2, true);
                }
                else // Populate the list with previously-selected indicators
                {
                    GUIHelper.ListViewCheckAllItems(lstvwIndicators1, false);
                    GUIHelper.ListViewCheckAllItems(lstvwIndicators2, false);

                    Dictionary<string, bool> keys = _raSettings.LayerKeys;

                    // Keys missing from the saved dictionary, or saved as false, stay unchecked.
                    foreach (ListViewItem li in lstvwIndicators1.Items)
                    {
                        if (keys.ContainsKey(li.Tag.ToString()) && keys[li.Tag.ToString()] == true)
                            li.Checked = true;
                    }
                    foreach (ListViewItem li in lstvwIndicators2.Items)
                    {
                        if (keys.ContainsKey(li.Tag.ToString()) && keys[li.Tag.ToString()] == true)
                            li.Checked = true;
                    }
                }
            }
        }

        /// <summary>
        /// Fills the summary page once per set of settings. It waits for the template if needed,
        /// asks the engine for the components it will create, and lists layers, assumptions and
        /// indicators sorted by name, with scenarios in the engine's order.
        /// </summary>
        private void LoadSummaryPage()
        {
            if (_summaryPgInitialized)
                return;

            if (_readingTemplate)
                ProgressBar.ShowProgressBar(_progressTitle, "Reading 360 component template...", 0, 1, false);
            else
                WaitCursor.Push();

            // Blocks the UI thread until the template thread signals. Once set, the event stays
            // set, so later visits pass straight through.
            _resetEvent.WaitOne();
            
            // Read the template
            ProgressBar.ShowProgressBar(_progressTitle, "Reading Risk Assessment components....", 0, 4, false);
            Application.DoEvents();



            // Reads the components for the current settings; the lists below are filled from the
            // engine's results.
            _raEngine.ReadRAComponents(_raSettings);

            if (ProgressBar.IsOpen)
                ProgressBar.HideProgressBar();
            else
                WaitCursor.Pop();

            lstvwLyrSummary.Items.Clear();
            foreach (ICVLayer lyr in _raEngine.TemplateLayersToLoad)
            {
                ListViewItem item = new ListViewItem(lyr.Name);
                item.ToolTipText = lyr.Name;
                lstvwLyrSummary.Items.Add(item);
            }
            lstvwLyrSummary.Sorting = SortOrder.Ascending;
            lstvwLyrSummary.Sort();
            
            lstvwAssmptnSummary.Items.Clear();
            foreach (ICVAnalysisComponent comp in _raEngine.TemplateAssumptionsToLoad)
            {
                ListViewItem item = new ListViewItem(comp.Name);
                item.ToolTipText = comp.Name;
                lstvwAssmptnSummary.Items.Add(item);
            }
            lstvwAssmptnSummary.Sorting = SortOrder.Ascending;
            lstvwAssmptnSummary.Sort();

            lstvwIndSummary.Items.Clear();
            foreach (ICVAnalysisComponent comp in _raEngine.TemplateIndicatorsToLoad)
            {
                ListViewItem item = new ListViewItem(comp.Name);
                item.ToolTipText = comp.Name;
                lstvwIndSummary.Items.Add(item);
            }
            lstvwIndSummary.Sorting = SortOrder.Ascending;
            lstvwIndSummary.Sort();

            lstvwScenSummary.Items.Clear();
            foreach (string name in _raEngine.ScenariosToLoad)
            {
                ListViewItem item = new ListViewItem(name);
                item.ToolTipText = name;
                lstvwScenSummary.Items.Add(item);
            }

            // The two check boxes are restored from the settings each time the page is rebuilt.
            this.chkRunNow.Checked = _raSettings.RunAnalysisNow;
            this.chkCreateAttributeIndex.Checked = _raSettings.CreateAttributeIndexes;
            // Stays true until SettingsChanged or SelectedIndicatorsChanged clears it.
            _summaryPgInitialized = true;
        }
        #endregion Load Settings


        #region Form Event Handlers


        /// <summary>
        /// Keeps Next enabled on the event summary page only while at least one event exists.
        /// Outside of loading, any list change other than a reset marks the settings as changed.
        /// </summary>
        private void bndSrcHazEvents_ListChanged(object sender, ListChangedEventArgs e)
        {
            // Enable/disable buttons based on # of haz events
            if (wzdRiskAssessment.SelectedPage == wzdEventSummaryPage)
                wzdRiskAssessment.NextButtonEnabled = bndSrcHazEvents.Count > 0;
            else
                wzdRiskAssessment.NextButtonEnabled = true;

            // Handle edit
            if (_loading == false && e.ListChangedType != ListChangedType.Reset)
                this.SettingsChanged();
        }

        private void bndSrcSqlInfo_ListChanged(object sender, ListChangedEventArgs e)
        {
            // Any change to the bound connection info forces the next details page visit to
            // reconnect and reload the regions, even when the change happens during loading.
            _sqlSettingsChanged = true;

            // Handle edit only if it's NOT from us populating the SQL instance list
            if (_loading == false && _loadingSQLInstances == false && e.ListChangedType != ListChangedType.Reset)
                this.SettingsChanged();
            
            // Disable data reset unless different
            if (_loadingSQLInstances == false)
                btnResetDataSrc.Enabled = !_raSettings.AreDefaultDataValues();
        }

        /// <summary>
        /// Handles list changes in the three AOI grids. It updates the Show Map buttons and the
        /// tract count, refilters the child grids when it sees the index -1 marker, and records
        /// user edits.
        /// </summary>
        private void bndSrcAOI_ListChanged(object sender, ListChangedEventArgs e)
        {
            Button btnMap = null;
            if (_ignoreCheck)
                return;

            // Disable/enable the 'show map' button so we don't have a crash when trying to show an empty map
            if (sender == this.bndSrcRegions)
            {
                btnMap = this.btnShowMapRegions;
            }
            else if (sender == this.bndSrcUnits)
            {
                btnMap = this.btnShowMapUnits;
                // Shows the number of checked tracts, for example (3 selected).
                lblNumSel.Text = "(" + ((HazusAOICollection)this.bndSrcUnits.DataSource).GetSelectedFipsCodes().Count.ToString() + " selected)";
            }

            BindingSource curBindingSrc = (BindingSource)sender;
            if (btnMap != null)
                btnMap.Enabled = curBindingSrc.Count > 0;


            // Filter our child datagridviews when the parent checked state changes
            if (e.ListChangedType == ListChangedType.ItemChanged && e.NewIndex == -1)
            {
                if (sender == this.bndSrcStates)
                {
                    FilterAOIDataViewSource(this.dgvStates, null);
                    FilterAOIDataViewSource(this.dgvRegions, null);
                }
                else if (sender == this.bndSrcRegions)
                {
                    FilterAOIDataViewSource(this.dgvRegions, null);
                }
                else  // Sender is bndSrcUnits
                {
                    FilterAOIDataViewSource(this.dgvUnits, null);
                }
            }
            // Handle edit
            if (_loading == false && e.ListChangedType != ListChangedType.Reset)
                this.SettingsChanged();
        }


        /// <summary>
        /// Opens the help topic number mapped to the current page; any other page falls back to
        /// topic 1.
        /// </summary>
        private void btnHelp_Click(object sender, EventArgs e)
        {
            int topic;

            if (wzdRiskAssessment.SelectedPage == wzdEventSummaryPage)
            {
                topic = 79;
            }
            else if (wzdRiskAssessment.SelectedPage == wzdEventDetailsPage)
            {
                topic = 158;
            }
            else if (wzdRiskAssessment.SelectedPage == wzdAOIPage)
            {
                topic = 96;
            }
            else if (wzdRiskAssessment.SelectedPage == wzdRiskEvalPage)
            {
                topic = 115;
            }
            else if (wzdRiskAssessment.SelectedPage == wzdSummaryPage)
            {
                topic = 125;
            }
            else
            {
                topic = 1;
            }

            this.OnHelp(topic);
        }

        /// <summary>
        /// Saves without running the assessment. Pending control edits are validated into their
        /// bindings and the current page is stored. The assessment is then marked unprocessed, and
        /// the settings are applied to the tool found by its fixed GUID before the form closes.
        /// </summary>
        private void btnSaveExit_Click(object sender, EventArgs e)
        {
            wzdRiskAssessment.SelectedPage.ValidateChildren();
            StorePageSettings(wzdRiskAssessment.SelectedPage);
            _raSettings.ProcessedAssessment = false;

            HazusRADecisionTool hazusTool = (HazusRADecisionTool)_analysis.Tools[new Guid("A8842375-ED65-4fae-A5A5-FFD1EF40B375")];
            hazusTool.Settings.ApplySettings(_raSettings);

            this.Close();
        }


        /// <summary>
        /// Re-reads the components for the current settings, then finishes with this button as the
        /// sender, which RunRiskAssessment receives as its update flag.
        /// </summary>
        private void btnUpdateData_Click(object sender, EventArgs e)
        {
            _raEngine.ReadRAComponents(_raSettings);

            this.wzdRiskAssessment_FinishButtonClick(sender, e);
        }

        /// <summary>
        /// Only a user choice that differs from the saved instance is copied into the settings and
        /// counted as an edit. Refills and loading only set the SQL dirty flag.
        /// </summary>
        private void cmbServer_SelectedIndexChanged(object sender, EventArgs e)
        {
            _sqlSettingsChanged = true;

            // Trigger the change event after-populating the list
            if (_loading == false && _loadingSQLInstances == false && cmbServer.Text != _raSettings.SQLConnectionInfo.InstanceName)
            {
                _raSettings.SQLConnectionInfo.InstanceName = cmbServer.Text;
                this.SettingsChanged();
            }

            // Disable data reset unless different
            if (_loadingSQLInstances == false)
                btnResetDataSrc.Enabled = !_raSettings.AreDefaultDataValues();
        }

        /// <summary>
        /// An empty result, such as a cancelled dialog, leaves the directory unchanged. Otherwise
        /// the setting is written first, and the binding then reads it back into the text box.
        /// </summary>
        private void btnBrowseDataDir_Click(object sender, EventArgs e)
        {
            string result = FolderBrowser.Browse(this, _raSettings.HazusDataDirectory, ecv_FolderBrowserMode.AllFolders);

            if (string.IsNullOrEmpty(result) == false)
            {
                _raSettings.HazusDataDirectory = result;
                this.txtDataDir.DataBindings[0].ReadValue();
            }
        }

        /// <summary>
        /// Restores the default data source values while binding is suspended. It then refreshes
        /// every control that does not read through bndSrcSqlInfo, such as the data directory box,
        /// and sets the unbound server combo by hand.
        /// </summary>
        private void btnResetDataSrc_Click(object sender, EventArgs e)
        {
            bndSrcSqlInfo.SuspendBinding();
            _raSettings.RestoreDefaultDataValues();
            bndSrcSqlInfo.ResumeBinding();
            bndSrcSqlInfo.ResetBindings(false);

            // Manually update the controls
            foreach (Control c in grpDataSource.Controls)
            {
                if (c.DataBindings != null && c.DataBindings.Count > 0 && c.DataBindings[0].DataSource != this.bndSrcSqlInfo)
                    c.DataBindings[0].ReadValue();
            }

            this.cmbServer.Text = ((HazusSQLServerInfo)bndSrcSqlInfo.DataSource).InstanceName;

            SettingsChanged();
        }

        /// <summary>
        /// Re-checks the Reset button once the directory text has reached the settings.
        /// </summary>
        private void txtDataDir_Validated(object sender, EventArgs e)
        {
            btnResetDataSrc.Enabled = !_raSettings.AreDefaultDataValues();
        }

        /// <summary>
        /// The page change triggers wzdRiskAssessment_BeforePageSelect, which loads the details
        /// page empty because of this flag.
        /// </summary>
        private void btnNewEvent_Click(object sender, EventArgs e)
        {
            _newHazardEvent = true;
            wzdRiskAssessment.SelectedPage = wzdEventDetailsPage;
        }

        /// <summary>
        /// Moves the binding position to the selected row, so BeforePageSelect loads that event as
        /// Current. The button is only enabled when exactly one row is selected.
        /// </summary>
        private void btnEditEvent_Click(object sender, EventArgs e)
        {
            _newHazardEvent = false;
            int pos = bndSrcHazEvents.IndexOf(dgvHazardEvents.SelectedRows[0].DataBoundItem);

            bndSrcHazEvents.Position = pos;
            wzdRiskAssessment.SelectedPage = wzdEventDetailsPage;
        }

        /// <summary>
        /// Asks for confirmation, naming the selected events, and removes them from the bound list
        /// if the user answers Yes.
        /// </summary>
        private void btnDeleteEvent_Click(object sender, EventArgs e)
        {
            string eventNames = "";
            System.Collections.ArrayList eventsToDelete = new System.Collections.ArrayList();
            foreach (DataGridViewRow row in dgvHazardEvents.SelectedRows)
            {
                eventNames += ((HazardEvent)row.DataBoundItem).Name + ", ";
                eventsToDelete.Add((HazardEvent)row.DataBoundItem);
            }

            if (eventsToDelete.Count > 0)
            {
                // Drops the trailing separator, so "A, B, " becomes "A, B".
                eventNames = eventNames.Substring(0, eventNames.Length - 2);
                string msg = RAResourceLoader.CreateString("msg_confirmdelete", eventNames);

                if (MessageBox.Show(msg, _progressTitle, MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
                {
                    bndSrcHazEvents.SuspendBinding();
                    // The events are collected first, so the removals do not happen while the
                    // grid's rows are being walked.
                    foreach (HazardEvent evt in eventsToDelete)
                    {
                        bndSrcHazEvents.Remove(evt);
                    }
                    bndSrcHazEvents.ResumeBinding();
                    bndSrcHazEvents.ResetBindings(false);

                    _eventsChanged = true;  // This will cause the number of selected AOIs to be evaluated when we re-enter that page
                }
            }
        }

        /// <summary>
        /// Edit needs exactly one selected row, and Delete needs at least one.
        /// </summary>
        private void dgvHazardEvents_SelectionChanged(object sender, EventArgs e)
        {
            btnEditEvent.Enabled = (dgvHazardEvents.SelectedRows.Count == 1);
            btnDeleteEvent.Enabled = (dgvHazardEvents.SelectedRows.Count > 0);
        }

        private void dgvHazardEvents_DoubleClick(object sender, EventArgs e)
        {
            if (dgvHazardEvents.SelectedRows.Count == 1)
                btnEditEvent_Click(null, null);
        }

        /// <summary>
        /// Enables the ID and password fields only for SQL Server authentication and copies the
        /// mode into the settings. A real change of mode marks the SQL settings dirty so the next
        /// details page reconnects. LoadSettings_EventSummaryPage also calls this with null
        /// arguments.
        /// </summary>
        private void optSQLAuth_CheckedChanged(object sender, EventArgs e)
        {
            this.lblServerID.Enabled = this.optSQLAuth.Checked;
            this.txtServerID.Enabled = this.optSQLAuth.Checked;
            this.lblServerPW.Enabled = this.optSQLAuth.Checked;
            this.txtServerPW.Enabled = this.optSQLAuth.Checked;

            ecv_RA_SQLAuthenticationMode prevSqlAuthMode = _raSettings.SQLConnectionInfo.AuthenticationMode;
            _raSettings.SQLConnectionInfo.AuthenticationMode = this.optSQLAuth.Checked ? ecv_RA_SQLAuthenticationMode.SQLServer : ecv_RA_SQLAuthenticationMode.Windows;

            if (prevSqlAuthMode != _raSettings.SQLConnectionInfo.AuthenticationMode)
                this._sqlSettingsChanged = true;
        }

        /// <summary>
        /// A new hazard type rebuilds the default scenario name from the current controls and
        /// reloads the return periods for the selected region and type.
        /// </summary>
        private void cmbHazardType_SelectedIndexChanged(object sender, EventArgs e)
        {
            txtScenarioName.Text = this.BuildDefaultScenarioName(cmbStudyRegion.Text, 
                                                                 cmbHazardType.Text, txtHazardRecur.Text);
            this.PopulateReturnPeriods((HazusStudyRegion)GUIHelper.ComboItem.GetSelectedValue(cmbStudyRegion));
        }

        /// <summary>
        /// Refills the hazard types for the new region; that selects the first type and fires
        /// cmbHazardType_SelectedIndexChanged. The hover tooltip is updated only when a region is
        /// selected.
        /// </summary>
        private void cmbStudyRegion_SelectedIndexChanged(object sender, EventArgs e)
        {
            HazusStudyRegion selectedRegion = GUIHelper.ComboItem.GetSelectedValue(cmbStudyRegion) as HazusStudyRegion;
            this.PopulateHazardTypes(selectedRegion);

            if (selectedRegion != null)
                this.toolTip1.SetToolTip(cmbStudyRegion, this.GetStudyRegionTooltip(selectedRegion));
        }

        /// <summary>
        /// The tooltip text is the region's last access date and its description, joined by " - ".
        /// </summary>
        private string GetStudyRegionTooltip(HazusStudyRegion studyRegion)
        {
            return studyRegion.LastAccessDate + " - " + studyRegion.Description;
        }
        /// <summary>
        /// Owner-draws each entry's text. While the list is dropped down, it shows the selected
        /// region's tooltip next to the item drawn as selected. An index of -1 means there is no
        /// item to draw, so it only hides the tooltip.
        /// </summary>
        private void cmbStudyRegion_DrawItem(object sender, DrawItemEventArgs e)
        {
            if (e.Index == -1)
            {
                this.toolTip1.Hide(cmbStudyRegion);
                return;
            }

            string text = this.cmbStudyRegion.GetItemText(this.cmbStudyRegion.Items[e.Index]);

            e.DrawBackground();
            using(SolidBrush fgBrush = new SolidBrush(e.ForeColor))
                e.Graphics.DrawString(text, e.Font, fgBrush, e.Bounds);             
                
            
            if ((e.State & DrawItemState.Selected) == DrawItemState.Selected && cmbStudyRegion.DroppedDown)  // Show a tooltip for the focused item
            {
                HazusStudyRegion selectedRegion = (HazusStudyRegion)GUIHelper.ComboItem.GetSelectedValue(cmbStudyRegion);
                toolTip1.Show(this.GetStudyRegionTooltip(selectedRegion), cmbStudyRegion, e.Bounds.Right, e.Bounds.Bottom);                
            }
            else  // Clear last tooltip
            {
                this.toolTip1.Hide(cmbStudyRegion);
            }
            e.DrawFocusRectangle();
        }

        /// <summary>
        /// Hides the floating tooltip shown during DrawItem, and sets the selected region's text as
        /// the combo's hover tooltip.
        /// </summary>
        private void cmbStudyRegion_DropDownClosed(object sender, EventArgs e)
        {
            this.toolTip1.Hide(this.cmbStudyRegion);

            HazusStudyRegion selectedRegion = GUIHelper.ComboItem.GetSelectedValue(cmbStudyRegion) as HazusStudyRegion;
            if (selectedRegion != null)
            {
                string tooltip = this.GetStudyRegionTooltip(selectedRegion);
                this.toolTip1.SetToolTip(this.cmbStudyRegion, tooltip);
            }
        }

        /// <summary>
        /// Keeps recurrence and probability consistent: leaving one box rewrites the other and
        /// rebuilds the default scenario name. _ignoreCheck stops recursion when writing the other
        /// box raises its own events, such as the recurrence combo's SelectedIndexChanged.
        /// </summary>
        private void txtHazardInterval_LostFocus(object sender, EventArgs e)
        {
            if (_ignoreCheck)
                return;

            _ignoreCheck = true;
            if (sender == txtHazardRecur)
            {
                if (string.IsNullOrEmpty(txtHazardRecur.Text) == false)
                {
                    int temp;
                    // The recurrence must be a non-negative integer. Invalid text shows a warning
                    // and returns focus to the box, leaving the probability untouched.
                    if (!int.TryParse(txtHazardRecur.Text, out temp) || temp < 0)
                    {
                        ShowInvalidWarning(RAResourceLoader.LoadString("err_hazevent_invalidrecur"));
                        txtHazardRecur.Focus();
                    }
                    else
                    {
                        double prob;
                        // A recurrence of 0 maps to probability 0 rather than dividing by zero.
                        if (temp == 0)
                        {
                            prob = 0;
                            this.txtScenarioName.Text = this.BuildDefaultScenarioName(cmbStudyRegion.Text, cmbHazardType.Text, txtHazardRecur.Text);
                        }
                        else
                        {
                            // The probability is 1 divided by the recurrence, rounded to two
                            // significant figures; for example, 100 gives 0.01 and 3 gives 0.33.
                            prob = CVMath.RoundToSigFigs(((double)1 / temp), 2);
                            this.txtScenarioName.Text = this.BuildDefaultScenarioName(cmbStudyRegion.Text, cmbHazardType.Text, txtHazardRecur.Text);
                        }
                        this.txtHazardProb.Text = prob.ToString();
                    }
                }
            }
            else
            {
                if (string.IsNullOrEmpty(txtHazardProb.Text) == false)
                {
                    double temp;
                    // The probability must parse and lie between 0 and 1 inclusive.
                    if (!double.TryParse(txtHazardProb.Text, out temp) || temp < 0.0 || temp > 1.0)
                    {
                        ShowInvalidWarning(RAResourceLoader.LoadString("err_hazevent_invalidprob"));
                        txtHazardProb.Focus();
                    }
                    else
                    {
                        int interval;
                        if (temp == 0)
                        {
                            interval = 0;
                        }
                        else
                        {
                            // The recurrence is 1 divided by the probability, rounded to the
                            // nearest integer; for example, 0.3 gives 3.33 and so 3, 0.25 gives 4,
                            // and 0.004 gives 250.
                            interval = System.Convert.ToInt32(1 / temp);
                        }
                        txtHazardRecur.Text = interval.ToString();
                        this.txtScenarioName.Text = this.BuildDefaultScenarioName(cmbStudyRegion.Text, cmbHazardType.Text, txtHazardRecur.Text);
                    }
                }
            }
            _ignoreCheck = false;
        }



        /// <summary>
        /// Reacts to a committed check box change in an AOI grid. A Ctrl-click sets every item in
        /// that grid to the clicked state and rebuilds its child grid from scratch. A plain click
        /// only updates the children of the one item clicked.
        /// </summary>
        private void dgvAOI_CellValueChanged(object sender, DataGridViewCellEventArgs e)
        {
            DataGridView currDataView = sender as DataGridView;
            // Only check for the CellValueChanged event for checkbox cells (not Name cells)
            if (currDataView.Columns[e.ColumnIndex] is DataGridViewCheckBoxColumn)
            {
                HazusAOI aoi = null;
                bool isChecked = false;
                isChecked = (bool)currDataView.Rows[e.RowIndex].Cells[e.ColumnIndex].Value;

                // Figure out if ctrl-click
                if ((Control.ModifierKeys & Keys.Control) == Keys.Control)
                {
                    // The scroll position is kept across the reset, so the list does not jump back
                    // to the top.
                    int rowIndx = currDataView.FirstDisplayedScrollingRowIndex;
                    BindingSource bindSrc = currDataView.DataSource as BindingSource;
                    bindSrc.SuspendBinding();
                    ((HazusAOICollection)bindSrc.DataSource).SetSelection(isChecked);
                    bindSrc.ResumeBinding();
                    bindSrc.ResetBindings(false);
                    currDataView.FirstDisplayedScrollingRowIndex = rowIndx;
                    e = null;
                }
                else
                {
                    aoi = currDataView.Rows[e.RowIndex].DataBoundItem as HazusAOI;
                }

                // With a null item, FilterAOIDataViewSource rebuilds the child list from every
                // checked parent; with an item, it adds or removes only that item's children.
                // Unchecking a state also refilters the county grid's children, so tracts of
                // counties that just left the list drop out.
                this.FilterAOIDataViewSource(currDataView, aoi);

                // Refresh the regions list as well
                if (isChecked == false && currDataView == this.dgvStates)
                    FilterAOIDataViewSource(this.dgvRegions, null);
            }
        }

        /// <summary>
        /// Commits a check box edit as soon as the cell becomes dirty, so CellValueChanged fires on
        /// the click itself rather than when focus leaves the cell.
        /// </summary>
        private void dgvAOI_CurrentCellDirtyStateChanged(object sender, EventArgs e)
        {
            DataGridView currDataView = sender as DataGridView;
            if (currDataView.IsCurrentCellDirty == true)
            {
                currDataView.CommitEdit(DataGridViewDataErrorContexts.Commit);
            }
        }

        /// <summary>
        /// The three map buttons share ShowMap, which tells them apart by the sender.
        /// </summary>
        private void btnShowMapStates_Click(object sender, EventArgs e)
        {
            this.ShowMap(sender as Button);
        }

        private void btnShowMapRegions_Click(object sender, EventArgs e)
        {
            this.ShowMap(sender as Button);
        }

        private void btnShowMapUnits_Click(object sender, EventArgs e)
        {
            this.ShowMap(sender as Button);
        }

        /// <summary>
        /// A Ctrl-click checks or unchecks every indicator in both lists to match the clicked item,
        /// muting this handler meanwhile. Any user check marks the indicator selection as changed.
        /// Checks made while _ignoreCheck is set, for example while LoadSettings_RiskEvalPage fills
        /// the lists, are ignored.
        /// </summary>
        private void lstvwIndicators_ItemCheck(object sender, ItemCheckEventArgs e)
        {
            if (_ignoreCheck)
                return;

            if ((Control.ModifierKeys & Keys.Control) == Keys.Control)
            {
                bool isChecked = false;

                isChecked = (e.NewValue == CheckState.Checked);
                _ignoreCheck = true;

                GUIHelper.ListViewCheckAllItems(this.lstvwIndicators1, isChecked);
                GUIHelper.ListViewCheckAllItems(this.lstvwIndicators2, isChecked);

                _ignoreCheck = false;

                e = null;

            }

            this.SelectedIndicatorsChanged(true);

        }

        private void lstvwIndicators_ItemSelectionChanged(object sender, ListViewItemSelectionChangedEventArgs e)
        {
            ((ListView)sender).SelectedItems.Clear();
        }


        /// <summary>
        /// Fills or narrows the three candidate AOI lists with the FIPS codes shared by the study
        /// regions of all events, or only of edited events when editedOnly is set. It returns true
        /// only when an already populated list lost entries, which tells the caller to refilter the
        /// child grids.
        /// </summary>
        private bool GetPossibleAOIs(bool editedOnly)
        {
            // No events means there is nothing to intersect and nothing changes.
            if (_raSettings.HazardEvents.Count == 0) return false;

            Dictionary<string, List<string>> regionCountyFips = new Dictionary<string, List<string>>();
            Dictionary<string, List<string>> regionTractFips = new Dictionary<string, List<string>>();
            string regionName;
            bool ret = false;

            if (_hazusSQL == null)
                _hazusSQL = new HazusSQLServer(_raSettings.SQLConnectionInfo);

            // Each study region is queried once for its tract and county codes, however many
            // events use it. IsEdited is cleared on every event, including the skipped ones, so
            // the next edited-only pass starts clean.
            foreach (HazardEvent evt in _raSettings.HazardEvents)
            {
                if (!editedOnly || evt.IsEdited)
                {
                    regionName = evt.StudyRegion;
                    if (regionTractFips.ContainsKey(regionName) == false)
                    {
    
                        regionTractFips.Add(regionName, _hazusSQL.GetStudyAreaFips(regionName, ecv_RABoundaryType.Tract));
                        regionCountyFips.Add(regionName, _hazusSQL.GetStudyAreaFips(regionName, ecv_RABoundaryType.County));
                    }
                }
                evt.IsEdited = false;
            }

            if (ProgressBar.IsOpen)
            {
                ProgressBar.Instance.Increment();
                Application.DoEvents();
            }

            // An edited-only pass with no edited events queries nothing and changes nothing.
            if (regionTractFips.Count == 0) return false;

            if (_hazusWS == null)
                _hazusWS = new HazusBoundaryWorkspace(_raSettings.HazusDataDirectory);
            else if (string.Compare(_hazusWS.DataDirectory, _raSettings.HazusDataDirectory, true) != 0)
            {
                _hazusWS.Dispose();
                _hazusWS = new HazusBoundaryWorkspace(_raSettings.HazusDataDirectory);
            }

            // One county code list per queried region, intersected below.
            List<string>[] allTractFips = new List<string>[regionCountyFips.Count];
            regionCountyFips.Values.CopyTo(allTractFips, 0);

            // Keeps only the counties common to every region; for example, {01001, 01003} and
            // {01003, 01005} give {01003}.
            List<string> countyFips = IntersectFipsLists(allTractFips);

            // A populated list is only intersected with the new codes, and it shrinks only when
            // some codes dropped out. An empty list is filled instead by looking the codes up in
            // the boundary workspace.
            if (_possibleCounties.Count > 0)
            {
                countyFips = Utilities.IntersectLists<string>(countyFips, _possibleCounties.GetFipsCodes());
                if (countyFips.Count < _possibleCounties.Count)
                {
                    _possibleCounties.Intersect(countyFips);
                    ret = true;
                }
            }
            else
                _possibleCounties.AddRange(_hazusWS.LookupRegionInfo(countyFips, ecv_RABoundaryType.County));
            // Counties are sorted by parent FIPS and then by name, so they are grouped under their
            // states.
            _possibleCounties.Sort(HazusAOICollection.ecv_SortMethod.ParentFipsAndName);
            
            if (ProgressBar.IsOpen)
            {
                ProgressBar.Instance.Increment();
                Application.DoEvents();
            }

            allTractFips = new List<string>[regionTractFips.Count];
            regionTractFips.Values.CopyTo(allTractFips, 0);
            // Tracts go through the same steps as counties: intersect across regions, then either
            // narrow the existing list or look the codes up.
            List<string> tractFips = this.IntersectFipsLists(allTractFips);

            if (_possibleTracts.Count > 0)
            {
                tractFips = Utilities.IntersectLists<string>(tractFips, _possibleTracts.GetFipsCodes());
                if (tractFips.Count < _possibleTracts.Count)
                {
                    _possibleTracts.Intersect(tractFips);
                    ret = true;
                }
            }
            else
                _possibleTracts.AddRange(_hazusWS.LookupRegionInfo(tractFips, ecv_RABoundaryType.Tract));

            // Tracts are sorted by name alone.
            _possibleTracts.Sort(HazusAOICollection.ecv_SortMethod.Name);
            if (ProgressBar.IsOpen)
            {
                ProgressBar.Instance.Increment();
                Application.DoEvents();
            }

            // State codes are the first two characters of each common county code, with duplicates
            // removed; for example, 01001 and 01003 both give 01.
            UniqueList<string> uniqueStateFips = new UniqueList<string>();
            foreach (string fips in countyFips)
            {
                uniqueStateFips.Add(fips.Substring(0, 2));
            }
            List<string> stateFips = uniqueStateFips;

            if (_possibleStates.Count > 0)
            {
 
                stateFips = Utilities.IntersectLists<string>(stateFips, _possibleStates.GetFipsCodes());
                if (stateFips.Count < _possibleStates.Count)
                {
                 
                    _possibleStates.Intersect(stateFips);
                    ret = true;
                }
            }
            else
                _possibleStates.AddRange(_hazusWS.LookupRegionInfo(stateFips, ecv_RABoundaryType.State));
            
            // States are sorted by FIPS code.
            _possibleStates.Sort(HazusAOICollection.ecv_SortMethod.Fips);
            if (ProgressBar.IsOpen)
            {
                ProgressBar.Instance.Increment();
                Application.DoEvents();
            }
            return ret;
        }

        /// <summary>
        /// Intersects all the lists in turn. An empty array yields null, and a single list is
        /// returned as the same instance rather than a copy.
        /// </summary>
        private List<string> IntersectFipsLists(List<string>[] lists)
        {
            List<string> ret = null;

            foreach (List<string> list in lists)
            {
                if (ret == null)
                    ret = list;
                else
                {
                    ret = Utilities.IntersectLists<string>(ret, list);

                }
            }
            return ret;
        }

        /// <summary>
        /// Applies saved selections to a candidate list. A null collection or null list changes
        /// nothing, and an empty list selects everything. Otherwise only the items whose code is in
        /// the list are selected.
        /// </summary>
        private void SetAOIIsSelected(HazusAOICollection aoiCollection, List<string> selectedFips)
        {
            if (aoiCollection == null || selectedFips == null)
                return;

            if (selectedFips.Count == 0)
            {
                aoiCollection.SetSelection(true);
                return;
            }

            foreach (HazusAOI aoi in aoiCollection)
            {
                if (selectedFips.Contains(aoi.FipsCode))
                    aoi.IsSelected = true;
                else
                    aoi.IsSelected = false;
            }
        }

        /// <summary>
        /// Opens an AOIMap for the states, counties or tracts behind the clicked button, with the
        /// checked items preselected. If the dialog returns OK with a different selection, that
        /// selection is copied back into the list.
        /// </summary>
        private void ShowMap(Button sender)
        {
            // Determine which boundary type and what binding source we're using
            ecv_RABoundaryType relevantType = ecv_RABoundaryType.State;
            BindingSource relevantSource;
            if (sender == this.btnShowMapStates)
            {
                relevantType = ecv_RABoundaryType.State;
                relevantSource = this.bndSrcStates;
            }
            else if (sender == this.btnShowMapRegions)
            {
                relevantType = ecv_RABoundaryType.County;
                relevantSource = this.bndSrcRegions;
            }
            else
            {
                relevantType = ecv_RABoundaryType.Tract;
                relevantSource = this.bndSrcUnits;
            }


            // Pull out the selected aois and get fips codes for just those ones
            HazusAOICollection aois = relevantSource.DataSource as HazusAOICollection;
            List<string> selectedFipsCodes = new List<string>();
            ArrayList allFipsCodes = new ArrayList();

            ProgressBar.ShowProgressBar(_progressTitle, "Drawing map...", 0, 2, false);
            // All codes are passed to the map as the features to show. The preselection, however,
            // is collected by each item's Name, to match the Name field used with the map below.
            foreach (HazusAOI aoi in aois)
            {
                allFipsCodes.Add(aoi.FipsCode);

                if (aoi.IsSelected == true)
                    selectedFipsCodes.Add(aoi.Name);
            }


            // The boundary workspace is reused unless the data directory has changed, compared
            // without regard to case.
            if (_hazusWS == null)
                _hazusWS = new HazusBoundaryWorkspace(_raSettings.HazusDataDirectory);
            else if (string.Compare(_hazusWS.DataDirectory, _raSettings.HazusDataDirectory, true) != 0)
            {
                _hazusWS.Dispose();
                _hazusWS = new HazusBoundaryWorkspace(_raSettings.HazusDataDirectory);
            }

            AOIMap map = new AOIMap(_hazusWS, relevantType, allFipsCodes);

            ProgressBar.Instance.Increment();
            if (selectedFipsCodes.Count > 0)
                map.SetSelectedFeatures(ecv_RABoundaryField.Name, new ArrayList(selectedFipsCodes));
            ProgressBar.HideProgressBar();
            if (map.ShowDialog(this) == DialogResult.OK)
            {
                // Get selected fips and update the aois
                ArrayList keys = map.GetSelectedFeatureData(ecv_RABoundaryField.Name);
                List<string> newFipsCodes = new List<string>();
                newFipsCodes.AddRange((string[])keys.ToArray(typeof(string)));

                // Both lists are sorted so the comparison ignores their order.
                newFipsCodes.Sort(); selectedFipsCodes.Sort();

                // Only modify our aois if the selected aois changed
                if (Utilities.IsEqual<string>(newFipsCodes, selectedFipsCodes, System.Collections.Generic.Comparer<string>.Default) == false)
                {
                    relevantSource.SuspendBinding();
                    // An empty map selection clears every item; otherwise items are selected by
                    // Name.
                    if (newFipsCodes == null || newFipsCodes.Count == 0)
                        aois.SetSelection(false);
                    else
                    {
                        foreach (HazusAOI aoi in aois)
                        {
                            aoi.IsSelected = newFipsCodes.Contains(aoi.Name);
                        }
                    }
                    relevantSource.ResumeBinding();
                    relevantSource.ResetBindings(false);

                    // Mark that changes were made so we know if we need to do anything 
                    // active when we come back to the AOI page
                    this.SettingsChanged();
                }
            }
        }




        /// <summary>
        /// Recomputes the child grid of a parent AOI grid: states drive counties, counties drive
        /// tracts, and tracts have no children. With a modified item, only that item's children are
        /// added or removed. With null, the child list is rebuilt from every checked parent, and
        /// any shown child missing from the new list is unchecked.
        /// </summary>
        private void FilterAOIDataViewSource(DataGridView dgvParent, HazusAOI modifiedObject)
        {
            // Units have no children
            if (dgvParent == dgvUnits)
                return;

            BindingSource childBindSrc = null;
            HazusAOICollection childLookup = null;
            bool sortByParent = false;
            if (dgvParent == this.dgvRegions)
            {
                childBindSrc = this.bndSrcUnits;
                childLookup = this._possibleTracts;
            }
            else if (dgvParent == this.dgvStates)
            {
                childBindSrc = this.bndSrcRegions;
                childLookup = this._possibleCounties;
                // Counties are also sorted by parent FIPS and name so they stay grouped by state.
                sortByParent = true;
            }

            HazusAOICollection filteredCollection, newChildCollection = null;

            // suspend binding
            childBindSrc.SuspendBinding();


            // Refresh only our modified object and its children
            if (modifiedObject != null)
            {
                // This is only called when a user checks off a list
                newChildCollection = childBindSrc.DataSource as HazusAOICollection;

                string fipsCode = modifiedObject.FipsCode;
                filteredCollection = childLookup.GetFilteredList(fipsCode);

                if (modifiedObject.IsSelected)
                {
                    if (newChildCollection == null)
                        newChildCollection = filteredCollection;
                    else
                        newChildCollection.AddRange(filteredCollection);

                    // Sorting by name and then by parent FIPS and name leaves counties grouped per
                    // state; tracts are only sorted by name.
                    newChildCollection.Sort(HazusAOICollection.ecv_SortMethod.Name);

                    if (sortByParent)
                        newChildCollection.Sort(HazusAOICollection.ecv_SortMethod.ParentFipsAndName);

                }
                else if (newChildCollection != null && newChildCollection.Count > 0)
                {
                    // When a parent is unchecked, its children leave the shown list and are
                    // unchecked, so they no longer count as selected.
                    foreach (HazusAOI aoi in filteredCollection)
                    {
                        if (newChildCollection.Contains(aoi))
                        {
                            aoi.IsSelected = false;
                            newChildCollection.Remove(aoi);
                        }
                    }
                }
            }
            // General refresh of the filtered list from scratch
            else
            {
                HazusAOICollection parentCollection = ((BindingSource)dgvParent.DataSource).DataSource as HazusAOICollection;

                if (parentCollection != null)
                {
                    foreach (HazusAOI aoi in parentCollection)
                    {
                        if (aoi.IsSelected == true)
                        {
                            filteredCollection = childLookup.GetFilteredList(aoi.FipsCode);
                            if (newChildCollection == null)
                                newChildCollection = filteredCollection;
                            else
                                newChildCollection.AddRange(filteredCollection);
                        }
                    }
                }

                filteredCollection = childBindSrc.DataSource as HazusAOICollection;
                if (filteredCollection != null)
                {
                    foreach (HazusAOI aoi in filteredCollection)
                    {
                        // If we didn't have an active filtered list, or the currently selected item
                        // isn't in the list, it cannnot be selected
                        if (newChildCollection == null || newChildCollection.Contains(aoi) == false)
                            aoi.IsSelected = false;
                    }
                }
            }

            // An empty collection replaces a missing one, because LoadSettings_AOIPage treats a
            // null DataSource as a first load and ValidatePage_AOIs casts it.
            if (newChildCollection == null)
                newChildCollection = new HazusAOICollection();

            // Datasrc shouldn't be null EVER!!
            childBindSrc.DataSource = newChildCollection;
            childBindSrc.ResumeBinding();
            childBindSrc.ResetBindings(false);
        }




        /// <summary>
        /// Replaces any current connection with one built from the settings, opening and closing it
        /// once to prove it works. On failure the field is left null, so the next check retries,
        /// and the exception goes to the caller.
        /// </summary>
        private void InitializeSQLConnection()
        {
            WaitCursor.Show();
            if (_hazusSQL != null)
            {
                _hazusSQL.CloseConnection();
                _hazusSQL = null;
            }

            try
            {
                _hazusSQL = new HazusSQLServer(_raSettings.SQLConnectionInfo);
                _hazusSQL.Connect();
                _hazusSQL.CloseConnection();
            }
            catch (Exception ex)
            {
                _hazusSQL = null;
                throw ex;
            }
            finally
            {
                WaitCursor.Clear();
            }
        }

        /// <summary>
        /// Adds each enum value other than None and All whose flags are all set in the region's
        /// EventTypes, then selects the first, which fires cmbHazardType_SelectedIndexChanged. A
        /// null region leaves the combo empty.
        /// </summary>
        private void PopulateHazardTypes(HazusStudyRegion studyRegion)
        {
            cmbHazardType.Items.Clear();

            if (studyRegion != null)
            {
                foreach (ecv_RAHazardEventType type in Enum.GetValues(typeof(ecv_RAHazardEventType)))
                {
                    switch (type)
                    {
                        case ecv_RAHazardEventType.None:
                            break;
                        case ecv_RAHazardEventType.All:
                            break;
                        default:
                            if ((studyRegion.EventTypes & type) == type)
                                cmbHazardType.Items.Add(type.ToString());
                            break;
                    }
                }
                cmbHazardType.SelectedIndex = 0;
            }
        }

        /// <summary>
        /// Offers the return periods stored for the region and the selected hazard type in the
        /// recurrence combo. Text already typed is kept; if the box was empty, the first period
        /// becomes its text.
        /// </summary>
        private void PopulateReturnPeriods(HazusStudyRegion studyRegion)
        {
            try
            {
                ecv_RAHazardEventType selectedType = (ecv_RAHazardEventType)Enum.Parse
                    (typeof(ecv_RAHazardEventType), this.cmbHazardType.Text, true);

                List<string> recurIntervals = _hazusSQL.GetReturnPeriods(studyRegion.Name, selectedType);

                string currentEntry = this.txtHazardRecur.Text;
                txtHazardRecur.Items.Clear();
                foreach (string str in recurIntervals)
                {
                    txtHazardRecur.Items.Add(str);
                    if (currentEntry == "")
                        currentEntry = str;
                }
                txtHazardRecur.Text = currentEntry;
            }
            catch (Exception) { }  // INvalid selection, no big deal we'll just preserve our previous selection
        }

        /// <summary>
        /// Records whether the indicator choice changed. Until another setting changes, Save &amp;
        /// Exit follows the flag, and Update Data is hidden when the flag is true; once hidden, it
        /// stays hidden. A true flag also marks the summary page for reloading.
        /// </summary>
        private void SelectedIndicatorsChanged(bool flag)
        {
            _indListChanged = flag;
            if (_settingsChanged == false)
            {
                btnSaveExit.Enabled = flag;
                if (btnUpdateData.Visible == true)
                    btnUpdateData.Visible = !flag;
            }

            if (_summaryPgInitialized)
                if (flag)
                    _summaryPgInitialized = false;
        }

        /// <summary>
        /// Marks that the settings differ from the saved ones: Save &amp; Exit turns on, Update
        /// Data is hidden, and the summary page reloads on its next visit.
        /// </summary>
        private void SettingsChanged()
        {
            _settingsChanged = true;
            btnSaveExit.Enabled = true;
            btnUpdateData.Visible = false;

            if (_summaryPgInitialized)
                _summaryPgInitialized = false;
            
        }

        private void ShowInvalidWarning(string msg)
        {
            MessageBox.Show(msg, _progressTitle, MessageBoxButtons.OK, MessageBoxIcon.Information);
        }


        private void OnHelp(int topic)
        {
            CVHtmlHelper.DisplayTopic(topic);
        }

        /// <summary>
        /// Pushes pending edits into the bindings, then runs the check for the given page. Pages
        /// without a check, such as the summary page, always pass, and silentMode suppresses the
        /// warnings.
        /// </summary>
        private bool ValidatePage(WizardPage wzdPage, bool silentMode)
        {
            wzdPage.ValidateChildren();

            if (wzdPage == wzdEventSummaryPage)
                return ValidatePage_EventSummary(silentMode);
            else if (wzdPage == wzdEventDetailsPage)
                return ValidatePage_EventDetails(silentMode);
            else if (wzdPage == wzdAOIPage)
                return ValidatePage_AOIs(silentMode);
            else if (wzdPage == wzdRiskEvalPage)
                return ValidatePage_RiskEval(silentMode);

            return true;
        }

        /// <summary>
        /// Checks the data source page in this order: a working SQL connection, an existing data
        /// directory that holds Hazus data, between one and five events, a successful AOI load, and
        /// at least one common state, county and tract. The AOI load runs here so the AOI page is
        /// ready when Next moves to it.
        /// </summary>
        private bool ValidatePage_EventSummary(bool silentMode)
        {
            
            string msg = "";

            if (_hazusSQL == null || _hazusSQL.Equals(_raSettings.SQLConnectionInfo, true) == false)
            {
                try { this.InitializeSQLConnection(); }
                catch (Exception ex)
                {
                    if (!silentMode)
                        ShowInvalidWarning(ex.Message);
                    return false;
                }
            }

            // Make sure we can point to our data directory correctly
            if (System.IO.Directory.Exists(this.txtDataDir.Text) == false)
            {
                if (!silentMode)
                {
                    msg = RAResourceLoader.CreateString("err_datadir_notfound", txtDataDir.Text);
                    ShowInvalidWarning(msg);
                    
                }
                return false;
            }
            if (HazusBoundaryWorkspace.IsHazusDataWS(_raSettings.HazusDataDirectory) == false)
            {
                if (!silentMode)
                {
                    msg = RAResourceLoader.CreateString("err_datagdb_notfound", txtDataDir.Text);
                    ShowInvalidWarning(msg);
                }

                return false;
            }

            if (bndSrcHazEvents.List.Count == 0)
            {
                if (!silentMode)
                {
                    msg = RAResourceLoader.CreateString("err_nohazevents");
                    ShowInvalidWarning(msg);
                    
                } 
                return false;
            }
            else if (bndSrcHazEvents.List.Count > _maxNumEvents)
            {
                if (!silentMode)
                {
                    msg =  RAResourceLoader.CreateString("err_toomanyhazevents",
                                                    _maxNumEvents.ToString(), (bndSrcHazEvents.List.Count - _maxNumEvents).ToString());
                    ShowInvalidWarning(msg);
                    
                } 
                return false;
            }

            try
            {
                LoadSettings_AOIPage();
            }
            catch (Exception ex)
            {
                if (!silentMode)  
                    Utilities.ShowError(ex);
                return false;
            }
            // The message names the first level that has no common area, checking states, then
            // counties, then tracts.
            if (_possibleStates == null || _possibleStates.Count == 0 ) msg = "state/province";
            else if (_possibleCounties == null || _possibleCounties.Count == 0) msg = "region/county";
            else if (_possibleTracts == null || _possibleTracts.Count == 0) msg = "unit";
            if (!string.IsNullOrEmpty(msg))
            {
                if (!silentMode)
                {
                    msg = RAResourceLoader.CreateString("err_aois_nocommon", msg);
                    ShowInvalidWarning(msg);
                }
                return false;
            }
                

            return true;
        }

        /// <summary>
        /// Requires a scenario name, a probability between 0 and 1, and a non-negative integer
        /// recurrence. A new event must also not match an existing one according to ContainsMatch;
        /// edits skip this duplicate check.
        /// </summary>
        private bool ValidatePage_EventDetails(bool silentMode)
        {
            // Validate Scenario Name
            if (string.IsNullOrEmpty(this.txtScenarioName.Text))
            {
                if (!silentMode)
                    ShowInvalidWarning(RAResourceLoader.LoadString("err_hazevent_noscenname"));
                
                return false;
            }

            // Validate Probability
            double prob;
            if (double.TryParse(this.txtHazardProb.Text, out prob) == false || prob < 0 || prob > 1)
            {
                if (!silentMode)
                    ShowInvalidWarning(RAResourceLoader.LoadString("err_hazevent_invalidprob"));
                
                return false;
            }

            // Validate Recurrence
            int recur;
            bool parsed = int.TryParse(this.txtHazardRecur.Text, out recur);
            if (parsed == false || recur < 0)
            {
                if (!silentMode)
                    ShowInvalidWarning(RAResourceLoader.LoadString("err_hazevent_invalidrecur"));
                
                return false;
            }
            else if (_newHazardEvent)
            {
                // Make sure event doesn't already exist

                HazusStudyRegion currRegion = (HazusStudyRegion)GUIHelper.ComboItem.GetSelectedValue(this.cmbStudyRegion);
                // Built from the controls the same way StorePageSettings builds the event, so the
                // match compares exactly what would be added.
                HazardEvent match = new HazardEvent(this.cmbStudyRegion.Text, currRegion.ID, this.cmbHazardType.Text, "", recur);
                match.ScenarioName = this.txtScenarioName.Text;

                if (_raSettings.HazardEvents.ContainsMatch(match))
                {
                    if (!silentMode)
                        ShowInvalidWarning(RAResourceLoader.LoadString("err_hazevent_eventexists"));
                    
                    return false;
                }
            }
            return true;
        }

        /// <summary>
        /// At least one tract in the shown tract list must be checked.
        /// </summary>
        private bool ValidatePage_AOIs(bool silentMode)
        {
            HazusAOICollection aois = (HazusAOICollection)this.bndSrcUnits.DataSource;

            if (aois.GetSelectedFipsCodes().Count == 0)
            {
                if (!silentMode)
                    ShowInvalidWarning(RAResourceLoader.LoadString("err_aois_nonesel"));
                
                return false;
            }
            return true;
        }

        /// <summary>
        /// At least one indicator must be checked in either list.
        /// </summary>
        private bool ValidatePage_RiskEval(bool silentMode)
        {

            if (this.lstvwIndicators1.CheckedItems.Count == 0 && this.lstvwIndicators2.CheckedItems.Count == 0)
            {
                if (!silentMode)
                    ShowInvalidWarning(RAResourceLoader.LoadString("err_noindsel"));

                return false;
            }
            return true;
        }

        /// <summary>
        /// Copies the given page's controls into the settings clone. It runs after validation on
        /// Next, for the current page from Save &amp; Exit, and for the summary page from Finish.
        /// </summary>
        private void StorePageSettings(WizardPage wzdPage)
        {
            if (wzdPage == wzdEventSummaryPage)
            {
                bool sqlSettingsChanged = false;
                // The server combo is not data-bound, so its text is copied here. A change marks
                // the SQL settings dirty and counts as an edit.
                if (_raSettings.SQLConnectionInfo.InstanceName != this.cmbServer.Text)
                {
                    _raSettings.SQLConnectionInfo.InstanceName = this.cmbServer.Text;
                    sqlSettingsChanged = true;
                    _sqlSettingsChanged = true;
                }

                if (sqlSettingsChanged == true)
                    SettingsChanged();
            }
            else if (wzdPage == wzdEventDetailsPage)
            {
                // Add to the hazard events list
                HazardEvent currEvent;
                HazusStudyRegion currRegion = (HazusStudyRegion)GUIHelper.ComboItem.GetSelectedValue(this.cmbStudyRegion);
                // The event built from the controls is added as-is for a new event; for an edit,
                // it is only used for comparison.
                HazardEvent newEvent = new HazardEvent(this.cmbStudyRegion.Text, currRegion.ID, this.cmbHazardType.Text, "", System.Convert.ToInt32(this.txtHazardRecur.Text));
                newEvent.ScenarioName = this.txtScenarioName.Text;

                if (_newHazardEvent)
                {
                    currEvent = newEvent;
                    // IsEdited makes the next edited-only AOI pass include this event's region.
                    currEvent.IsEdited = true;
                    bndSrcHazEvents.Add(currEvent);
                }
                else
                {
                    currEvent = (HazardEvent)this.bndSrcHazEvents.Current;

                    // See if the data is different from the current list
                    if (currEvent.Equals(newEvent) == false)
                    {
                        currEvent.StudyRegion = cmbStudyRegion.Text;
                        // A new region ID forces a full rebuild of the AOI lists on the next
                        // visit, because narrowing by intersection can only remove areas, never
                        // add them.
                        if (currEvent.RegionID != currRegion.ID)
                        {
                            currEvent.RegionID = currRegion.ID;
                            this._eventsChanged = true;
                        }
                        currEvent.HazardType = (ecv_RAHazardEventType)Enum.Parse(typeof(ecv_RAHazardEventType), cmbHazardType.Text, true);
                        currEvent.Recurrence = Convert.ToInt32(this.txtHazardRecur.Text);
                        currEvent.Name = newEvent.Name;
                        currEvent.ScenarioName = newEvent.ScenarioName;
                        currEvent.IsEdited = true;

                        this.SettingsChanged();
                    }
                }
                // Resets the bound list so the grid shows the new or changed event.
                bndSrcHazEvents.ResetBindings(false);
            }
            else if (wzdPage == wzdAOIPage)
            {
                // Saves the checked codes from the full candidate lists.
                _raSettings.SelectedStateFips = _possibleStates.GetSelectedFipsCodes();
                _raSettings.SelectedCountyFips = _possibleCounties.GetSelectedFipsCodes();
                _raSettings.SelectedTractFips = _possibleTracts.GetSelectedFipsCodes();
            }
            else if (wzdPage == wzdRiskEvalPage)
            {
                // Every displayed indicator is saved with its check state, and any known key not
                // displayed for these hazard types is saved as false, so the dictionary covers
                // every key.
                Dictionary<string, bool> keys = new Dictionary<string, bool>();

                foreach (ListViewItem li in lstvwIndicators1.Items)
                {
                    keys.Add(li.Tag.ToString(), li.Checked);
                }
                foreach (ListViewItem li in lstvwIndicators2.Items)
                {
                    keys.Add(li.Tag.ToString(), li.Checked);
                }

                foreach (string key in RALayers.GetAllKeys())
                {
                    if (!keys.ContainsKey(key))
                        keys[key] = false;
                }

                if (_indListChanged)  // Don't bother to recalculate these if nothing changed since last time
                {
                    List<string> checkedAfter = Utilities.GetKeysByValue(keys, true);
                    List<string> checkedBefore = new List<string>(Utilities.GetKeysByValue(_raSettings.LayerKeys, true));

                    List<string> checkedAfterSorted = new List<string>(checkedAfter);

                    
                    // Sorting both lists makes the comparison ignore order. If the user ended up
                    // with the same checked set as before, the change flag is withdrawn.
                    checkedAfterSorted.Sort(); checkedBefore.Sort();

                    // We didn't actually make necessary changes
                    if (Utilities.IsEqual<string>(checkedAfterSorted, checkedBefore, System.Collections.Generic.Comparer<string>.Default) == true)
                        this.SelectedIndicatorsChanged(false);
                    else
                        this.SelectedIndicatorsChanged(true);
                }

                // Saved after the comparison, which reads the previous keys from the settings.
                _raSettings.SetLayerKeys(keys);
            }
            else if (wzdPage == wzdSummaryPage)
            {
                _raSettings.RunAnalysisNow = chkRunNow.Checked;
                _raSettings.CreateAttributeIndexes = chkCreateAttributeIndex.Checked;
            }
        }


        #endregion Form Event Handlers


        #region Wizard Event Handlers

        /// <summary>
        /// Going back from the details page cancels the pending edit on the event list. Going back
        /// from the AOI page returns to the data source page, skipping the details page, which is
        /// reached only through the New and Edit buttons.
        /// </summary>
        private void wzdRiskAssessment_BackButtonClick(object sender, WizardPageCancelEventArgs e)
        {

            if (wzdRiskAssessment.SelectedPage == wzdEventDetailsPage)
            {
                // Don't keep any settings
                bndSrcHazEvents.CancelEdit();
    
            }
            else if (wzdRiskAssessment.SelectedPage == wzdAOIPage)
            {
                wzdRiskAssessment.SelectedPage = wzdEventSummaryPage;
                e.Cancel = true;
            }
        }

        /// <summary>
        /// Next validates and stores the current page, then redirects. The data source page goes to
        /// the AOI page, skipping details, and the details page returns to the data source page.
        /// Later pages follow the wizard's own order, and a failed check keeps the user on the
        /// current page.
        /// </summary>
        private void wzdRiskAssessment_NextButtonClick(object sender, WizardPageCancelEventArgs e)
        {
            WizardPage currPage = wzdRiskAssessment.SelectedPage;
            if (this.ValidatePage(currPage, false) == true)
            {
                StorePageSettings(currPage);

                if (currPage == wzdEventSummaryPage)
                {
                    wzdRiskAssessment.SelectedPage = wzdAOIPage;
                    // Cancel stops the wizard's own page change, since the page was already set
                    // directly.
                    e.Cancel = true;
                }
                else if (currPage == wzdEventDetailsPage)
                {
                    // Nothing else to do here , we want to go back to the event summary which is 
                    // where we got to the event details page
                    wzdRiskAssessment.SelectedPage = wzdEventSummaryPage;
                    e.Cancel = true;
                }
            }
            else
            {
                e.Cancel = true;
            }
        }

        /// <summary>
        /// Loads the page about to show; if the details page fails to load, the move is cancelled.
        /// </summary>
        private void wzdRiskAssessment_BeforePageSelect(object sender, WizardPageCancelEventArgs e)
        {

            if (e.Page == wzdEventDetailsPage)
            {
                HazardEvent selectedEvent;
                if (_newHazardEvent)
                    selectedEvent = null;
                else
                    selectedEvent = (HazardEvent)bndSrcHazEvents.Current;

                if (!LoadSettings_EventDetailsPage(selectedEvent))
                {
                    e.Cancel = true;
                    return;
                }
            }
            else if (e.Page == wzdRiskEvalPage)
            {
                // Set before the lists are refilled and checked, so ItemCheck ignores those
                // changes. wzdRiskAssessment_AfterPageSelect clears it once the page is showing.
                _ignoreCheck = true;
                this.LoadSettings_RiskEvalPage();
            }
            else if (e.Page == wzdSummaryPage)
            {
                LoadSummaryPage();
            }
        }

        /// <summary>
        /// Keeps the header icon on top and sets the focus for the page just shown.
        /// LoadSettings_EventSummaryPage also calls this directly.
        /// </summary>
        private void wzdRiskAssessment_AfterPageSelect(object sender, EventArgs e)
        {
            pctRAWizard.Visible = true;
            pctRAWizard.BringToFront();

            // Make sure we don't cause any listview events to fire after this point
            // since it has the habit of validating before we're actually back on the page yet
            if (wzdRiskAssessment.SelectedPage == wzdRiskEvalPage)
                _ignoreCheck = false;

            // Next being disabled on the data source page means no events exist yet, so the focus
            // goes to the New button.
            if (wzdRiskAssessment.SelectedPage == wzdEventSummaryPage &&
                wzdRiskAssessment.NextButtonEnabled == false)  // We should be in grab-focus mode (no events exist)
            {
                this.ActiveControl = btnNewEvent;
                return;
            }
            else if (wzdRiskAssessment.SelectedPage == wzdSummaryPage)
            {
                wzdRiskAssessment.ActiveControl = null;
                // The loop ends after six steps, when no control is active, or at the control
                // whose text equals the Finish button's text.
                for (int i = 0; i < 6 && wzdRiskAssessment.ActiveControl != null;
                    i++)
                {
                    if (wzdRiskAssessment.ActiveControl.Text != wzdRiskAssessment.FinishButtonText)
                        wzdRiskAssessment.SelectNextControl(wzdRiskAssessment.ActiveControl, true, true, false, false);
                    else
                        break;
                }
            }
            else if (wzdRiskAssessment.SelectedPage == wzdEventDetailsPage)
            {
                wzdRiskAssessment.ActiveControl = wzdEventDetailsPage;
            }
            else
            {
                this.ActiveControl = wzdRiskAssessment;
                wzdRiskAssessment.ActiveControl =null;
                // The same bounded walk, stopping at the control whose text equals the Next
                // button's text.
                for (int i = 0; i < 6 && wzdRiskAssessment.ActiveControl != null &&
                     wzdRiskAssessment.ActiveControl.Text != wzdRiskAssessment.NextButtonText; i++)
                    wzdRiskAssessment.SelectNextControl(wzdRiskAssessment.ActiveControl,true,true,false,false);

            }
        }

        /// <summary>
        /// Closes the SQL connection, stores the summary options, hides the form and runs the
        /// assessment, with the update flag set when the call came from btnUpdateData_Click. The
        /// events' scenario IDs are then looked up by name and the settings applied to the tool.
        /// Any error is shown, and the form closes either way.
        /// </summary>
        private void wzdRiskAssessment_FinishButtonClick(object sender, EventArgs e)
        {
            try
            {

                if (_hazusSQL != null)
                {
                    _hazusSQL.CloseConnection(); 
                    _hazusSQL = null;
                }

                StorePageSettings(wzdSummaryPage);
                this.Hide();
                _raEngine.RunRiskAssessment(_raSettings, sender == this.btnUpdateData);

                // Store the updated event ids off in the tool
                _raSettings.ProcessedAssessment = true;

                ICVScenario scen;
                // Scenario IDs are refreshed by name, so LoadSettings_EventSummaryPage can later
                // find each scenario by its ID.
                foreach (HazardEvent evt in _raSettings.HazardEvents)
                {
                    scen = _analysis.Scenarios[evt.ScenarioName];
                    if (scen != null)
                        evt.ScenarioID = scen.ID;
                }                

                HazusRADecisionTool hazusTool = (HazusRADecisionTool)_analysis.Tools[new Guid("A8842375-ED65-4fae-A5A5-FFD1EF40B375")];
                hazusTool.Settings.ApplySettings(_raSettings);
                
            }
            catch (Exception ex)
            {
                Utilities.ShowError(ex);
            }

            try
            {
                this.Close();
            }
            catch (Exception ex)
            {
                throw ex;
            }

        }

        #endregion Wizard Event Handlers

        /// <summary>
        /// Picking a return period from the list recomputes the probability and scenario name the
        /// same way leaving the box does.
        /// </summary>
        private void txtHazardRecur_SelectedIndexChanged(object sender, EventArgs e)
        {
            txtHazardInterval_LostFocus(sender, e);
        }

        #endregion Private Methods


        #region Windows Form Designer generated code

        private System.ComponentModel.IContainer components = null;

        /// <summary>
        /// Releases the engine, the boundary workspace and the SQL connection, each in its own try
        /// block so one failure does not stop the others. It then disposes the component container
        /// and the base form.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (_raEngine != null)
                {
                    try { _raEngine.Dispose(); _raEngine = null; }
                    catch { }
                }
                if (_hazusWS != null)
                {
                    try { _hazusWS.Dispose(); _hazusWS = null; }
                    catch { }
                }
                if (_hazusSQL != null)
                {
                    try { _hazusSQL.CloseConnection(); _hazusSQL = null; }
                    catch { }
                }
            }
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Creates and lays out all controls, wires their click handlers, and adds the five pages
        /// in the order event summary, event details, AOI, risk evaluation, summary. The Back and
        /// Next handlers depend on this order when they skip the details page.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(RiskAssessmentWizard));
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle1 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle2 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle3 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle4 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle5 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle6 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle7 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle8 = new System.Windows.Forms.DataGridViewCellStyle();
            System.Windows.Forms.DataGridViewCellStyle dataGridViewCellStyle9 = new System.Windows.Forms.DataGridViewCellStyle();
            this.toolTip1 = new System.Windows.Forms.ToolTip(this.components);
            this.btnUpdateData = new System.Windows.Forms.Button();
            this.wzdRiskAssessment = new ActiproSoftware.Wizard.Wizard();
            this.pctRAWizard = new System.Windows.Forms.PictureBox();
            this.btnHelp = new System.Windows.Forms.Button();
            this.btnSaveExit = new System.Windows.Forms.Button();
            this.wzdEventSummaryPage = new ActiproSoftware.Wizard.WizardPage();
            this.grpHazardEvents = new System.Windows.Forms.GroupBox();
            this.dgvHazardEvents = new System.Windows.Forms.DataGridView();
            this.btnDeleteEvent = new System.Windows.Forms.Button();
            this.btnEditEvent = new System.Windows.Forms.Button();
            this.btnNewEvent = new System.Windows.Forms.Button();
            this.grpDataSource = new System.Windows.Forms.GroupBox();
            this.btnResetDataSrc = new System.Windows.Forms.Button();
            this.optWinAuth = new System.Windows.Forms.RadioButton();
            this.optSQLAuth = new System.Windows.Forms.RadioButton();
            this.btnBrowseDataDir = new System.Windows.Forms.Button();
            this.txtDataDir = new System.Windows.Forms.TextBox();
            this.label4 = new System.Windows.Forms.Label();
            this.lblServerPW = new System.Windows.Forms.Label();
            this.lblServerID = new System.Windows.Forms.Label();
            this.label1 = new System.Windows.Forms.Label();
            this.txtServerPW = new System.Windows.Forms.TextBox();
            this.txtServerID = new System.Windows.Forms.TextBox();
            this.cmbServer = new System.Windows.Forms.ComboBox();
            this.lblLoadingServer = new System.Windows.Forms.Label();
            this.wzdEventDetailsPage = new ActiproSoftware.Wizard.WizardPage();
            this.grpEventParameters = new System.Windows.Forms.GroupBox();
            this.label16 = new System.Windows.Forms.Label();
            this.label13 = new System.Windows.Forms.Label();
            this.label2 = new System.Windows.Forms.Label();
            this.txtHazardRecur = new System.Windows.Forms.ComboBox();
            this.label9 = new System.Windows.Forms.Label();
            this.label7 = new System.Windows.Forms.Label();
            this.label8 = new System.Windows.Forms.Label();
            this.lblRecurPrec = new System.Windows.Forms.Label();
            this.lblScenarioName = new System.Windows.Forms.Label();
            this.txtHazardProb = new System.Windows.Forms.TextBox();
            this.txtScenarioName = new System.Windows.Forms.TextBox();
            this.cmbStudyRegion = new System.Windows.Forms.ComboBox();
            this.label5 = new System.Windows.Forms.Label();
            this.lblEventDetailsHeader = new System.Windows.Forms.Label();
            this.cmbHazardType = new System.Windows.Forms.ComboBox();
            this.label6 = new System.Windows.Forms.Label();
            this.wzdAOIPage = new ActiproSoftware.Wizard.WizardPage();
            this.lblNumSel = new System.Windows.Forms.Label();
            this.label14 = new System.Windows.Forms.Label();
            this.label12 = new System.Windows.Forms.Label();
            this.label11 = new System.Windows.Forms.Label();
            this.label3 = new System.Windows.Forms.Label();
            this.dgvUnits = new System.Windows.Forms.DataGridView();
            this.dgvRegions = new System.Windows.Forms.DataGridView();
            this.dgvStates = new System.Windows.Forms.DataGridView();
            this.label15 = new System.Windows.Forms.Label();
            this.btnShowMapUnits = new System.Windows.Forms.Button();
            this.btnShowMapRegions = new System.Windows.Forms.Button();
            this.btnShowMapStates = new System.Windows.Forms.Button();
            this.label10 = new System.Windows.Forms.Label();
            this.wzdRiskEvalPage = new ActiproSoftware.Wizard.WizardPage();
            this.lstvwIndicators2 = new System.Windows.Forms.ListView();
            this.columnHeader2 = new System.Windows.Forms.ColumnHeader();
            this.label17 = new System.Windows.Forms.Label();
            this.lstvwIndicators1 = new System.Windows.Forms.ListView();
            this.columnHeader1 = new System.Windows.Forms.ColumnHeader();
            this.wzdSummaryPage = new ActiproSoftware.Wizard.WizardPage();
            this.lstvwLyrSummary = new System.Windows.Forms.ListView();
            this.columnHeader4 = new System.Windows.Forms.ColumnHeader();
            this.chkCreateAttributeIndex = new System.Windows.Forms.CheckBox();
            this.chkRunNow = new System.Windows.Forms.CheckBox();
            this.lstvwScenSummary = new System.Windows.Forms.ListView();
            this.colScenSum = new System.Windows.Forms.ColumnHeader();
            this.lstvwIndSummary = new System.Windows.Forms.ListView();
            this.colIndSum = new System.Windows.Forms.ColumnHeader();
            this.lstvwAssmptnSummary = new System.Windows.Forms.ListView();
            this.colAssmptns = new System.Windows.Forms.ColumnHeader();
            this.bndSrcStates = new System.Windows.Forms.BindingSource(this.components);
            this.bndSrcRegions = new System.Windows.Forms.BindingSource(this.components);
            this.bndSrcUnits = new System.Windows.Forms.BindingSource(this.components);
            this.bndSrcHazEvents = new System.Windows.Forms.BindingSource(this.components);
            this.bndSrcSqlInfo = new System.Windows.Forms.BindingSource(this.components);
            this.wzdRiskAssessment.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pctRAWizard)).BeginInit();
            this.wzdEventSummaryPage.SuspendLayout();
            this.grpHazardEvents.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvHazardEvents)).BeginInit();
            this.grpDataSource.SuspendLayout();
            this.wzdEventDetailsPage.SuspendLayout();
            this.grpEventParameters.SuspendLayout();
            this.wzdAOIPage.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvUnits)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.dgvRegions)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.dgvStates)).BeginInit();
            this.wzdRiskEvalPage.SuspendLayout();
            this.wzdSummaryPage.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.bndSrcStates)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.bndSrcRegions)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.bndSrcUnits)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.bndSrcHazEvents)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.bndSrcSqlInfo)).BeginInit();
            this.SuspendLayout();
            // 
            // btnUpdateData
            // 
            this.btnUpdateData.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnUpdateData.Location = new System.Drawing.Point(124, 499);
            this.btnUpdateData.Name = "btnUpdateData";
            this.btnUpdateData.Size = new System.Drawing.Size(88, 24);
            this.btnUpdateData.TabIndex = 8;
            this.btnUpdateData.Text = "Update Data";
            this.toolTip1.SetToolTip(this.btnUpdateData, "Re-extract data from Hazus");
            this.btnUpdateData.UseVisualStyleBackColor = true;
            this.btnUpdateData.Click += new System.EventHandler(this.btnUpdateData_Click);
            // 
            // wzdRiskAssessment
            // 
            this.wzdRiskAssessment.BackButtonBackColor = System.Drawing.SystemColors.Control;
            this.wzdRiskAssessment.BackButtonTabIndex = 9;
            this.wzdRiskAssessment.ButtonFlatStyle = System.Windows.Forms.FlatStyle.System;
            this.wzdRiskAssessment.CancelButtonBackColor = System.Drawing.SystemColors.Control;
            this.wzdRiskAssessment.CancelButtonTabIndex = 11;
            this.wzdRiskAssessment.CausesValidation = false;
            this.wzdRiskAssessment.Controls.Add(this.pctRAWizard);
            this.wzdRiskAssessment.Controls.Add(this.btnUpdateData);
            this.wzdRiskAssessment.Controls.Add(this.btnHelp);
            this.wzdRiskAssessment.Controls.Add(this.btnSaveExit);
            this.wzdRiskAssessment.Controls.Add(this.wzdEventSummaryPage);
            this.wzdRiskAssessment.Controls.Add(this.wzdEventDetailsPage);
            this.wzdRiskAssessment.Controls.Add(this.wzdAOIPage);
            this.wzdRiskAssessment.Controls.Add(this.wzdRiskEvalPage);
            this.wzdRiskAssessment.Controls.Add(this.wzdSummaryPage);
            this.wzdRiskAssessment.Dock = System.Windows.Forms.DockStyle.Fill;
            this.wzdRiskAssessment.FinishButtonBackColor = System.Drawing.SystemColors.Control;
            this.wzdRiskAssessment.FinishButtonTabIndex = 10;
            this.wzdRiskAssessment.FormAcceptButton = ActiproSoftware.Wizard.WizardAcceptButtonDefault.False;
            this.wzdRiskAssessment.FormCancelButton = ActiproSoftware.Wizard.WizardCancelButtonDefault.False;
            this.wzdRiskAssessment.HeaderImage = ((System.Drawing.Image)(resources.GetObject("wzdRiskAssessment.HeaderImage")));
            this.wzdRiskAssessment.HelpButtonBackColor = System.Drawing.SystemColors.Control;
            this.wzdRiskAssessment.Location = new System.Drawing.Point(0, 0);
            this.wzdRiskAssessment.Name = "wzdRiskAssessment";
            this.wzdRiskAssessment.NextButtonBackColor = System.Drawing.SystemColors.Control;
            this.wzdRiskAssessment.NextButtonTabIndex = 0;
            this.wzdRiskAssessment.PageCaptionFont = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.wzdRiskAssessment.PageCaptionOffset = 50;
            this.wzdRiskAssessment.PageDescriptionOffset = 66;
            this.wzdRiskAssessment.Pages.AddRange(new ActiproSoftware.Wizard.WizardPage[] {
            this.wzdEventSummaryPage,
            this.wzdEventDetailsPage,
            this.wzdAOIPage,
            this.wzdRiskEvalPage,
            this.wzdSummaryPage});
            this.wzdRiskAssessment.Size = new System.Drawing.Size(669, 530);
            this.wzdRiskAssessment.TabIndex = 0;
            // 
            // pctRAWizard
            // 
            this.pctRAWizard.BackColor = System.Drawing.SystemColors.Window;
            this.pctRAWizard.Location = new System.Drawing.Point(8, 8);
            this.pctRAWizard.Name = "pctRAWizard";
            this.pctRAWizard.Size = new System.Drawing.Size(32, 32);
            this.pctRAWizard.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pctRAWizard.TabIndex = 1009;
            this.pctRAWizard.TabStop = false;
            // 
            // btnHelp
            // 
            this.btnHelp.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnHelp.BackColor = System.Drawing.SystemColors.Control;
            this.btnHelp.Image = ((System.Drawing.Image)(resources.GetObject("btnHelp.Image")));
            this.btnHelp.Location = new System.Drawing.Point(8, 497);
            this.btnHelp.Name = "btnHelp";
            this.btnHelp.Size = new System.Drawing.Size(28, 28);
            this.btnHelp.TabIndex = 6;
            this.btnHelp.UseVisualStyleBackColor = false;
            this.btnHelp.Click += new System.EventHandler(this.btnHelp_Click);
            // 
            // btnSaveExit
            // 
            this.btnSaveExit.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.btnSaveExit.Location = new System.Drawing.Point(42, 499);
            this.btnSaveExit.Name = "btnSaveExit";
            this.btnSaveExit.Size = new System.Drawing.Size(75, 24);
            this.btnSaveExit.TabIndex = 7;
            this.btnSaveExit.Text = "Save && Exit";
            this.btnSaveExit.UseVisualStyleBackColor = true;
            this.btnSaveExit.Click += new System.EventHandler(this.btnSaveExit_Click);
            // 
            // wzdEventSummaryPage
            // 
            this.wzdEventSummaryPage.BackButtonEnabled = ActiproSoftware.Wizard.WizardButtonEnabledDefault.False;
            this.wzdEventSummaryPage.Controls.Add(this.grpHazardEvents);
            this.wzdEventSummaryPage.Controls.Add(this.grpDataSource);
            this.wzdEventSummaryPage.HelpButtonVisible = false;
            this.wzdEventSummaryPage.Location = new System.Drawing.Point(17, 76);
            this.wzdEventSummaryPage.Name = "wzdEventSummaryPage";
            this.wzdEventSummaryPage.PageCaption = "Data Source and Hazards";
            this.wzdEventSummaryPage.PageDescription = "The Hazus Risk Assessment wizard pulls results from a Hazus analysis you have already run.  Specify the Hazus source data you want to use.";
            this.wzdEventSummaryPage.PageTitleBarText = "Establish Context";
            this.wzdEventSummaryPage.Size = new System.Drawing.Size(635, 399);
            this.wzdEventSummaryPage.TabIndex = 1;
            // 
            // grpHazardEvents
            // 
            this.grpHazardEvents.Controls.Add(this.dgvHazardEvents);
            this.grpHazardEvents.Controls.Add(this.btnDeleteEvent);
            this.grpHazardEvents.Controls.Add(this.btnEditEvent);
            this.grpHazardEvents.Controls.Add(this.btnNewEvent);
            this.grpHazardEvents.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.grpHazardEvents.Location = new System.Drawing.Point(9, 158);
            this.grpHazardEvents.Name = "grpHazardEvents";
            this.grpHazardEvents.Size = new System.Drawing.Size(617, 200);
            this.grpHazardEvents.TabIndex = 1;
            this.grpHazardEvents.TabStop = false;
            this.grpHazardEvents.Text = "Set up Hazard Event(s)";
            // 
            // dgvHazardEvents
            // 
            this.dgvHazardEvents.AllowUserToAddRows = false;
            this.dgvHazardEvents.AllowUserToDeleteRows = false;
            this.dgvHazardEvents.BackgroundColor = System.Drawing.SystemColors.Window;
            this.dgvHazardEvents.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvHazardEvents.Location = new System.Drawing.Point(6, 54);
            this.dgvHazardEvents.MultiSelect = false;
            this.dgvHazardEvents.Name = "dgvHazardEvents";
            this.dgvHazardEvents.ReadOnly = true;
            this.dgvHazardEvents.RowHeadersVisible = false;
            this.dgvHazardEvents.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.FullRowSelect;
            this.dgvHazardEvents.Size = new System.Drawing.Size(605, 140);
            this.dgvHazardEvents.TabIndex = 9;
            this.dgvHazardEvents.TabStop = false;
            // 
            // btnDeleteEvent
            // 
            this.btnDeleteEvent.BackColor = System.Drawing.SystemColors.Control;
            this.btnDeleteEvent.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnDeleteEvent.Image = ((System.Drawing.Image)(resources.GetObject("btnDeleteEvent.Image")));
            this.btnDeleteEvent.Location = new System.Drawing.Point(86, 19);
            this.btnDeleteEvent.Name = "btnDeleteEvent";
            this.btnDeleteEvent.Size = new System.Drawing.Size(28, 28);
            this.btnDeleteEvent.TabIndex = 2;
            this.btnDeleteEvent.UseVisualStyleBackColor = false;
            this.btnDeleteEvent.Click += new System.EventHandler(this.btnDeleteEvent_Click);
            // 
            // btnEditEvent
            // 
            this.btnEditEvent.BackColor = System.Drawing.SystemColors.Control;
            this.btnEditEvent.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnEditEvent.Image = ((System.Drawing.Image)(resources.GetObject("btnEditEvent.Image")));
            this.btnEditEvent.Location = new System.Drawing.Point(52, 19);
            this.btnEditEvent.Name = "btnEditEvent";
            this.btnEditEvent.Size = new System.Drawing.Size(28, 28);
            this.btnEditEvent.TabIndex = 1;
            this.btnEditEvent.UseVisualStyleBackColor = false;
            this.btnEditEvent.Click += new System.EventHandler(this.btnEditEvent_Click);
            // 
            // btnNewEvent
            // 
            this.btnNewEvent.BackColor = System.Drawing.SystemColors.Control;
            this.btnNewEvent.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnNewEvent.Image = ((System.Drawing.Image)(resources.GetObject("btnNewEvent.Image")));
            this.btnNewEvent.Location = new System.Drawing.Point(18, 19);
            this.btnNewEvent.Name = "btnNewEvent";
            this.btnNewEvent.Size = new System.Drawing.Size(28, 28);
            this.btnNewEvent.TabIndex = 0;
            this.btnNewEvent.UseVisualStyleBackColor = false;
            this.btnNewEvent.Click += new System.EventHandler(this.btnNewEvent_Click);
            // 
            // grpDataSource
            // 
            this.grpDataSource.Controls.Add(this.btnResetDataSrc);
            this.grpDataSource.Controls.Add(this.optWinAuth);
            this.grpDataSource.Controls.Add(this.optSQLAuth);
            this.grpDataSource.Controls.Add(this.btnBrowseDataDir);
            this.grpDataSource.Controls.Add(this.txtDataDir);
            this.grpDataSource.Controls.Add(this.label4);
            this.grpDataSource.Controls.Add(this.lblServerPW);
            this.grpDataSource.Controls.Add(this.lblServerID);
            this.grpDataSource.Controls.Add(this.label1);
            this.grpDataSource.Controls.Add(this.txtServerPW);
            this.grpDataSource.Controls.Add(this.txtServerID);
            this.grpDataSource.Controls.Add(this.cmbServer);
            this.grpDataSource.Controls.Add(this.lblLoadingServer);
            this.grpDataSource.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.grpDataSource.Location = new System.Drawing.Point(9, 2);
            this.grpDataSource.Name = "grpDataSource";
            this.grpDataSource.Size = new System.Drawing.Size(617, 133);
            this.grpDataSource.TabIndex = 0;
            this.grpDataSource.TabStop = false;
            this.grpDataSource.Text = "Hazus Database Location";
            // 
            // btnResetDataSrc
            // 
            this.btnResetDataSrc.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnResetDataSrc.Location = new System.Drawing.Point(520, 47);
            this.btnResetDataSrc.Name = "btnResetDataSrc";
            this.btnResetDataSrc.Size = new System.Drawing.Size(75, 23);
            this.btnResetDataSrc.TabIndex = 5;
            this.btnResetDataSrc.Text = "Reset";
            this.btnResetDataSrc.UseVisualStyleBackColor = true;
            this.btnResetDataSrc.Click += new System.EventHandler(this.btnResetDataSrc_Click);
            // 
            // optWinAuth
            // 
            this.optWinAuth.AutoSize = true;
            this.optWinAuth.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.optWinAuth.Location = new System.Drawing.Point(49, 53);
            this.optWinAuth.Name = "optWinAuth";
            this.optWinAuth.Size = new System.Drawing.Size(140, 17);
            this.optWinAuth.TabIndex = 1;
            this.optWinAuth.TabStop = true;
            this.optWinAuth.Text = "Windows Authentication";
            this.optWinAuth.UseVisualStyleBackColor = true;
            // 
            // optSQLAuth
            // 
            this.optSQLAuth.AutoSize = true;
            this.optSQLAuth.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.optSQLAuth.Location = new System.Drawing.Point(49, 74);
            this.optSQLAuth.Name = "optSQLAuth";
            this.optSQLAuth.Size = new System.Drawing.Size(151, 17);
            this.optSQLAuth.TabIndex = 2;
            this.optSQLAuth.TabStop = true;
            this.optSQLAuth.Text = "SQL Server Authentication";
            this.optSQLAuth.UseVisualStyleBackColor = true;
            this.optSQLAuth.CheckedChanged += new System.EventHandler(this.optSQLAuth_CheckedChanged);
            // 
            // btnBrowseDataDir
            // 
            this.btnBrowseDataDir.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnBrowseDataDir.Image = ((System.Drawing.Image)(resources.GetObject("btnBrowseDataDir.Image")));
            this.btnBrowseDataDir.Location = new System.Drawing.Point(486, 93);
            this.btnBrowseDataDir.Name = "btnBrowseDataDir";
            this.btnBrowseDataDir.Padding = new System.Windows.Forms.Padding(2, 0, 0, 0);
            this.btnBrowseDataDir.Size = new System.Drawing.Size(28, 28);
            this.btnBrowseDataDir.TabIndex = 7;
            this.btnBrowseDataDir.UseVisualStyleBackColor = true;
            this.btnBrowseDataDir.Click += new System.EventHandler(this.btnBrowseDataDir_Click);
            // 
            // txtDataDir
            // 
            this.txtDataDir.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtDataDir.Location = new System.Drawing.Point(86, 98);
            this.txtDataDir.Name = "txtDataDir";
            this.txtDataDir.Size = new System.Drawing.Size(394, 20);
            this.txtDataDir.TabIndex = 6;
            // 
            // label4
            // 
            this.label4.AutoSize = true;
            this.label4.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label4.Location = new System.Drawing.Point(6, 102);
            this.label4.Name = "label4";
            this.label4.Size = new System.Drawing.Size(75, 13);
            this.label4.TabIndex = 6;
            this.label4.Text = "Data Directory";
            // 
            // lblServerPW
            // 
            this.lblServerPW.AutoSize = true;
            this.lblServerPW.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblServerPW.Location = new System.Drawing.Point(358, 76);
            this.lblServerPW.Name = "lblServerPW";
            this.lblServerPW.Size = new System.Drawing.Size(53, 13);
            this.lblServerPW.TabIndex = 5;
            this.lblServerPW.Text = "Password";
            // 
            // lblServerID
            // 
            this.lblServerID.AutoSize = true;
            this.lblServerID.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblServerID.Location = new System.Drawing.Point(226, 76);
            this.lblServerID.Name = "lblServerID";
            this.lblServerID.Size = new System.Drawing.Size(18, 13);
            this.lblServerID.TabIndex = 4;
            this.lblServerID.Text = "ID";
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label1.Location = new System.Drawing.Point(6, 32);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(38, 13);
            this.label1.TabIndex = 3;
            this.label1.Text = "Server";
            // 
            // txtServerPW
            // 
            this.txtServerPW.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtServerPW.Location = new System.Drawing.Point(414, 72);
            this.txtServerPW.Name = "txtServerPW";
            this.txtServerPW.Size = new System.Drawing.Size(100, 20);
            this.txtServerPW.TabIndex = 4;
            // 
            // txtServerID
            // 
            this.txtServerID.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.txtServerID.Location = new System.Drawing.Point(246, 72);
            this.txtServerID.Name = "txtServerID";
            this.txtServerID.Size = new System.Drawing.Size(100, 20);
            this.txtServerID.TabIndex = 3;
            // 
            // cmbServer
            // 
            this.cmbServer.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.cmbServer.FormattingEnabled = true;
            this.cmbServer.Location = new System.Drawing.Point(49, 28);
            this.cmbServer.Name = "cmbServer";
            this.cmbServer.Size = new System.Drawing.Size(206, 21);
            this.cmbServer.TabIndex = 0;
            this.cmbServer.SelectedIndexChanged += new System.EventHandler(this.cmbServer_SelectedIndexChanged);
            // 
            // lblLoadingServer
            // 
            this.lblLoadingServer.AutoSize = true;
            this.lblLoadingServer.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblLoadingServer.Location = new System.Drawing.Point(274, 32);
            this.lblLoadingServer.Name = "lblLoadingServer";
            this.lblLoadingServer.Size = new System.Drawing.Size(147, 13);
            this.lblLoadingServer.TabIndex = 13;
            this.lblLoadingServer.Text = "Loading all server instances...";
            // 
            // wzdEventDetailsPage
            // 
            this.wzdEventDetailsPage.BackButtonEnabled = ActiproSoftware.Wizard.WizardButtonEnabledDefault.True;
            this.wzdEventDetailsPage.Controls.Add(this.grpEventParameters);
            this.wzdEventDetailsPage.Controls.Add(this.cmbStudyRegion);
            this.wzdEventDetailsPage.Controls.Add(this.label5);
            this.wzdEventDetailsPage.Controls.Add(this.lblEventDetailsHeader);
            this.wzdEventDetailsPage.Controls.Add(this.cmbHazardType);
            this.wzdEventDetailsPage.Controls.Add(this.label6);
            this.wzdEventDetailsPage.HelpButtonVisible = false;
            this.wzdEventDetailsPage.Location = new System.Drawing.Point(17, 76);
            this.wzdEventDetailsPage.Name = "wzdEventDetailsPage";
            this.wzdEventDetailsPage.PageCaption = "Hazard Event Identification";
            this.wzdEventDetailsPage.PageDescription = "Add or change a hazard event in your hazard portfolio.";
            this.wzdEventDetailsPage.Size = new System.Drawing.Size(635, 399);
            this.wzdEventDetailsPage.TabIndex = 2;
            // 
            // grpEventParameters
            // 
            this.grpEventParameters.Controls.Add(this.label16);
            this.grpEventParameters.Controls.Add(this.label13);
            this.grpEventParameters.Controls.Add(this.label2);
            this.grpEventParameters.Controls.Add(this.txtHazardRecur);
            this.grpEventParameters.Controls.Add(this.label9);
            this.grpEventParameters.Controls.Add(this.label7);
            this.grpEventParameters.Controls.Add(this.label8);
            this.grpEventParameters.Controls.Add(this.lblRecurPrec);
            this.grpEventParameters.Controls.Add(this.lblScenarioName);
            this.grpEventParameters.Controls.Add(this.txtHazardProb);
            this.grpEventParameters.Controls.Add(this.txtScenarioName);
            this.grpEventParameters.Location = new System.Drawing.Point(13, 99);
            this.grpEventParameters.Name = "grpEventParameters";
            this.grpEventParameters.Size = new System.Drawing.Size(609, 135);
            this.grpEventParameters.TabIndex = 20;
            this.grpEventParameters.TabStop = false;
            this.grpEventParameters.Text = "Parameters";
            // 
            // label16
            // 
            this.label16.AutoSize = true;
            this.label16.Location = new System.Drawing.Point(16, 71);
            this.label16.Name = "label16";
            this.label16.Size = new System.Drawing.Size(349, 13);
            this.label16.TabIndex = 22;
            this.label16.Text = "This wizard creates a new Scenario 360 scenario for each hazard event.";
            // 
            // label13
            // 
            this.label13.AutoSize = true;
            this.label13.Location = new System.Drawing.Point(16, 29);
            this.label13.Name = "label13";
            this.label13.Size = new System.Drawing.Size(123, 13);
            this.label13.TabIndex = 21;
            this.label13.Text = "Likelihood (choose one):";
            // 
            // label2
            // 
            this.label2.AutoSize = true;
            this.label2.Location = new System.Drawing.Point(359, 29);
            this.label2.Name = "label2";
            this.label2.Size = new System.Drawing.Size(16, 13);
            this.label2.TabIndex = 20;
            this.label2.Text = "or";
            // 
            // txtHazardRecur
            // 
            this.txtHazardRecur.FormattingEnabled = true;
            this.txtHazardRecur.Location = new System.Drawing.Point(235, 25);
            this.txtHazardRecur.Name = "txtHazardRecur";
            this.txtHazardRecur.Size = new System.Drawing.Size(81, 21);
            this.txtHazardRecur.TabIndex = 0;
            this.txtHazardRecur.SelectedIndexChanged += new System.EventHandler(this.txtHazardRecur_SelectedIndexChanged);
            // 
            // label9
            // 
            this.label9.AutoSize = true;
            this.label9.Location = new System.Drawing.Point(386, 29);
            this.label9.Name = "label9";
            this.label9.Size = new System.Drawing.Size(55, 13);
            this.label9.TabIndex = 3;
            this.label9.Text = "Probability";
            // 
            // label7
            // 
            this.label7.AutoSize = true;
            this.label7.Location = new System.Drawing.Point(316, 29);
            this.label7.Name = "label7";
            this.label7.Size = new System.Drawing.Size(32, 13);
            this.label7.TabIndex = 19;
            this.label7.Text = "years";
            // 
            // label8
            // 
            this.label8.AutoSize = true;
            this.label8.Location = new System.Drawing.Point(148, 29);
            this.label8.Name = "label8";
            this.label8.Size = new System.Drawing.Size(63, 13);
            this.label8.TabIndex = 2;
            this.label8.Text = "Recurrence";
            // 
            // lblRecurPrec
            // 
            this.lblRecurPrec.AutoSize = true;
            this.lblRecurPrec.Location = new System.Drawing.Point(217, 29);
            this.lblRecurPrec.Name = "lblRecurPrec";
            this.lblRecurPrec.Size = new System.Drawing.Size(21, 13);
            this.lblRecurPrec.TabIndex = 18;
            this.lblRecurPrec.Text = "1 /";
            // 
            // lblScenarioName
            // 
            this.lblScenarioName.AutoSize = true;
            this.lblScenarioName.Location = new System.Drawing.Point(47, 95);
            this.lblScenarioName.Name = "lblScenarioName";
            this.lblScenarioName.Size = new System.Drawing.Size(80, 13);
            this.lblScenarioName.TabIndex = 13;
            this.lblScenarioName.Text = "Scenario Name";
            // 
            // txtHazardProb
            // 
            this.txtHazardProb.Location = new System.Drawing.Point(447, 25);
            this.txtHazardProb.Name = "txtHazardProb";
            this.txtHazardProb.Size = new System.Drawing.Size(89, 20);
            this.txtHazardProb.TabIndex = 1;
            // 
            // txtScenarioName
            // 
            this.txtScenarioName.Location = new System.Drawing.Point(133, 92);
            this.txtScenarioName.Name = "txtScenarioName";
            this.txtScenarioName.Size = new System.Drawing.Size(252, 20);
            this.txtScenarioName.TabIndex = 2;
            // 
            // cmbStudyRegion
            // 
            this.cmbStudyRegion.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbStudyRegion.FormattingEnabled = true;
            this.cmbStudyRegion.Location = new System.Drawing.Point(104, 24);
            this.cmbStudyRegion.Name = "cmbStudyRegion";
            this.cmbStudyRegion.Size = new System.Drawing.Size(234, 21);
            this.cmbStudyRegion.TabIndex = 0;
            // 
            // label5
            // 
            this.label5.AutoSize = true;
            this.label5.Location = new System.Drawing.Point(29, 28);
            this.label5.Name = "label5";
            this.label5.Size = new System.Drawing.Size(71, 13);
            this.label5.TabIndex = 11;
            this.label5.Text = "Study Region";
            // 
            // lblEventDetailsHeader
            // 
            this.lblEventDetailsHeader.AutoSize = true;
            this.lblEventDetailsHeader.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.lblEventDetailsHeader.Location = new System.Drawing.Point(9, 2);
            this.lblEventDetailsHeader.Name = "lblEventDetailsHeader";
            this.lblEventDetailsHeader.Size = new System.Drawing.Size(84, 13);
            this.lblEventDetailsHeader.TabIndex = 8;
            this.lblEventDetailsHeader.Text = "Hazard Event";
            // 
            // cmbHazardType
            // 
            this.cmbHazardType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbHazardType.FormattingEnabled = true;
            this.cmbHazardType.Location = new System.Drawing.Point(104, 56);
            this.cmbHazardType.Name = "cmbHazardType";
            this.cmbHazardType.Size = new System.Drawing.Size(234, 21);
            this.cmbHazardType.TabIndex = 1;
            // 
            // label6
            // 
            this.label6.AutoSize = true;
            this.label6.Location = new System.Drawing.Point(29, 60);
            this.label6.Name = "label6";
            this.label6.Size = new System.Drawing.Size(68, 13);
            this.label6.TabIndex = 0;
            this.label6.Text = "Hazard Type";
            // 
            // wzdAOIPage
            // 
            this.wzdAOIPage.BackButtonEnabled = ActiproSoftware.Wizard.WizardButtonEnabledDefault.True;
            this.wzdAOIPage.Controls.Add(this.lblNumSel);
            this.wzdAOIPage.Controls.Add(this.label14);
            this.wzdAOIPage.Controls.Add(this.label12);
            this.wzdAOIPage.Controls.Add(this.label11);
            this.wzdAOIPage.Controls.Add(this.label3);
            this.wzdAOIPage.Controls.Add(this.dgvUnits);
            this.wzdAOIPage.Controls.Add(this.dgvRegions);
            this.wzdAOIPage.Controls.Add(this.dgvStates);
            this.wzdAOIPage.Controls.Add(this.label15);
            this.wzdAOIPage.Controls.Add(this.btnShowMapUnits);
            this.wzdAOIPage.Controls.Add(this.btnShowMapRegions);
            this.wzdAOIPage.Controls.Add(this.btnShowMapStates);
            this.wzdAOIPage.Controls.Add(this.label10);
            this.wzdAOIPage.HelpButtonVisible = false;
            this.wzdAOIPage.Location = new System.Drawing.Point(17, 76);
            this.wzdAOIPage.Name = "wzdAOIPage";
            this.wzdAOIPage.PageCaption = "Area of Interest";
            this.wzdAOIPage.PageDescription = "Choose tracts to study.";
            this.wzdAOIPage.PageTitleBarText = "Area of Interest";
            this.wzdAOIPage.Size = new System.Drawing.Size(635, 399);
            this.wzdAOIPage.TabIndex = 3;
            // 
            // lblNumSel
            // 
            this.lblNumSel.AutoSize = true;
            this.lblNumSel.Location = new System.Drawing.Point(526, 111);
            this.lblNumSel.Name = "lblNumSel";
            this.lblNumSel.Size = new System.Drawing.Size(62, 13);
            this.lblNumSel.TabIndex = 19;
            this.lblNumSel.Text = "(0 selected)";
            // 
            // label14
            // 
            this.label14.Location = new System.Drawing.Point(33, 22);
            this.label14.Name = "label14";
            this.label14.Size = new System.Drawing.Size(545, 42);
            this.label14.TabIndex = 18;
            this.label14.Text = "Select one or more tracts to define your area of interest.  Use checkboxes in the list or click 'Show Map' to use an interactive map.";
            // 
            // label12
            // 
            this.label12.AutoSize = true;
            this.label12.Location = new System.Drawing.Point(418, 111);
            this.label12.Name = "label12";
            this.label12.Size = new System.Drawing.Size(37, 13);
            this.label12.TabIndex = 17;
            this.label12.Text = "Tracts";
            // 
            // label11
            // 
            this.label11.AutoSize = true;
            this.label11.Location = new System.Drawing.Point(217, 111);
            this.label11.Name = "label11";
            this.label11.Size = new System.Drawing.Size(92, 13);
            this.label11.TabIndex = 16;
            this.label11.Text = "Counties/Regions";
            // 
            // label3
            // 
            this.label3.AutoSize = true;
            this.label3.Location = new System.Drawing.Point(16, 111);
            this.label3.Name = "label3";
            this.label3.Size = new System.Drawing.Size(89, 13);
            this.label3.TabIndex = 15;
            this.label3.Text = "States/Provinces";
            // 
            // dgvUnits
            // 
            this.dgvUnits.AllowUserToAddRows = false;
            this.dgvUnits.AllowUserToDeleteRows = false;
            this.dgvUnits.AllowUserToResizeColumns = false;
            this.dgvUnits.AllowUserToResizeRows = false;
            this.dgvUnits.BackgroundColor = System.Drawing.SystemColors.Window;
            this.dgvUnits.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None;
            dataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText;
            dataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dgvUnits.ColumnHeadersDefaultCellStyle = dataGridViewCellStyle1;
            this.dgvUnits.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvUnits.ColumnHeadersVisible = false;
            dataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window;
            dataGridViewCellStyle2.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText;
            dataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
            this.dgvUnits.DefaultCellStyle = dataGridViewCellStyle2;
            this.dgvUnits.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter;
            this.dgvUnits.GridColor = System.Drawing.SystemColors.Window;
            this.dgvUnits.Location = new System.Drawing.Point(418, 130);
            this.dgvUnits.Name = "dgvUnits";
            this.dgvUnits.ReadOnly = true;
            dataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle3.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.WindowText;
            dataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dgvUnits.RowHeadersDefaultCellStyle = dataGridViewCellStyle3;
            this.dgvUnits.RowHeadersVisible = false;
            this.dgvUnits.Size = new System.Drawing.Size(160, 211);
            this.dgvUnits.TabIndex = 2;
            // 
            // dgvRegions
            // 
            this.dgvRegions.AllowUserToAddRows = false;
            this.dgvRegions.AllowUserToDeleteRows = false;
            this.dgvRegions.AllowUserToResizeColumns = false;
            this.dgvRegions.AllowUserToResizeRows = false;
            this.dgvRegions.BackgroundColor = System.Drawing.SystemColors.Window;
            this.dgvRegions.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None;
            dataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle4.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.WindowText;
            dataGridViewCellStyle4.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dgvRegions.ColumnHeadersDefaultCellStyle = dataGridViewCellStyle4;
            this.dgvRegions.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvRegions.ColumnHeadersVisible = false;
            dataGridViewCellStyle5.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle5.BackColor = System.Drawing.SystemColors.Window;
            dataGridViewCellStyle5.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle5.ForeColor = System.Drawing.SystemColors.ControlText;
            dataGridViewCellStyle5.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle5.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle5.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
            this.dgvRegions.DefaultCellStyle = dataGridViewCellStyle5;
            this.dgvRegions.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter;
            this.dgvRegions.GridColor = System.Drawing.SystemColors.Window;
            this.dgvRegions.Location = new System.Drawing.Point(217, 130);
            this.dgvRegions.Name = "dgvRegions";
            this.dgvRegions.ReadOnly = true;
            dataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle6.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle6.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle6.ForeColor = System.Drawing.SystemColors.WindowText;
            dataGridViewCellStyle6.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle6.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle6.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dgvRegions.RowHeadersDefaultCellStyle = dataGridViewCellStyle6;
            this.dgvRegions.RowHeadersVisible = false;
            this.dgvRegions.Size = new System.Drawing.Size(160, 211);
            this.dgvRegions.TabIndex = 1;
            // 
            // dgvStates
            // 
            this.dgvStates.AllowUserToAddRows = false;
            this.dgvStates.AllowUserToDeleteRows = false;
            this.dgvStates.AllowUserToResizeColumns = false;
            this.dgvStates.AllowUserToResizeRows = false;
            this.dgvStates.BackgroundColor = System.Drawing.SystemColors.Window;
            this.dgvStates.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None;
            dataGridViewCellStyle7.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle7.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle7.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle7.ForeColor = System.Drawing.SystemColors.WindowText;
            dataGridViewCellStyle7.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle7.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle7.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dgvStates.ColumnHeadersDefaultCellStyle = dataGridViewCellStyle7;
            this.dgvStates.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvStates.ColumnHeadersVisible = false;
            dataGridViewCellStyle8.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle8.BackColor = System.Drawing.SystemColors.Window;
            dataGridViewCellStyle8.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle8.ForeColor = System.Drawing.SystemColors.ControlText;
            dataGridViewCellStyle8.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle8.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle8.WrapMode = System.Windows.Forms.DataGridViewTriState.False;
            this.dgvStates.DefaultCellStyle = dataGridViewCellStyle8;
            this.dgvStates.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter;
            this.dgvStates.GridColor = System.Drawing.SystemColors.Window;
            this.dgvStates.Location = new System.Drawing.Point(16, 130);
            this.dgvStates.Name = "dgvStates";
            this.dgvStates.ReadOnly = true;
            dataGridViewCellStyle9.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle9.BackColor = System.Drawing.SystemColors.Control;
            dataGridViewCellStyle9.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle9.ForeColor = System.Drawing.SystemColors.WindowText;
            dataGridViewCellStyle9.SelectionBackColor = System.Drawing.SystemColors.Highlight;
            dataGridViewCellStyle9.SelectionForeColor = System.Drawing.SystemColors.HighlightText;
            dataGridViewCellStyle9.WrapMode = System.Windows.Forms.DataGridViewTriState.True;
            this.dgvStates.RowHeadersDefaultCellStyle = dataGridViewCellStyle9;
            this.dgvStates.RowHeadersVisible = false;
            this.dgvStates.Size = new System.Drawing.Size(160, 211);
            this.dgvStates.TabIndex = 0;
            // 
            // label15
            // 
            this.label15.Location = new System.Drawing.Point(33, 68);
            this.label15.Name = "label15";
            this.label15.Size = new System.Drawing.Size(545, 41);
            this.label15.TabIndex = 11;
            this.label15.Text = "Select States/Provinces to filter the displayed counties.  Select Counties/Regions to filter the displayed tracts.  Ctrl-click to select/deselect all items in a list.";
            // 
            // btnShowMapUnits
            // 
            this.btnShowMapUnits.Location = new System.Drawing.Point(461, 358);
            this.btnShowMapUnits.Name = "btnShowMapUnits";
            this.btnShowMapUnits.Size = new System.Drawing.Size(75, 23);
            this.btnShowMapUnits.TabIndex = 10;
            this.btnShowMapUnits.Text = "Show Map";
            this.btnShowMapUnits.UseVisualStyleBackColor = true;
            this.btnShowMapUnits.Click += new System.EventHandler(this.btnShowMapUnits_Click);
            // 
            // btnShowMapRegions
            // 
            this.btnShowMapRegions.Location = new System.Drawing.Point(260, 358);
            this.btnShowMapRegions.Name = "btnShowMapRegions";
            this.btnShowMapRegions.Size = new System.Drawing.Size(75, 23);
            this.btnShowMapRegions.TabIndex = 9;
            this.btnShowMapRegions.Text = "Show Map";
            this.btnShowMapRegions.UseVisualStyleBackColor = true;
            this.btnShowMapRegions.Click += new System.EventHandler(this.btnShowMapRegions_Click);
            // 
            // btnShowMapStates
            // 
            this.btnShowMapStates.Location = new System.Drawing.Point(59, 358);
            this.btnShowMapStates.Name = "btnShowMapStates";
            this.btnShowMapStates.Size = new System.Drawing.Size(75, 23);
            this.btnShowMapStates.TabIndex = 8;
            this.btnShowMapStates.Text = "Show Map";
            this.btnShowMapStates.UseVisualStyleBackColor = true;
            this.btnShowMapStates.Click += new System.EventHandler(this.btnShowMapStates_Click);
            // 
            // label10
            // 
            this.label10.AutoSize = true;
            this.label10.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.label10.Location = new System.Drawing.Point(9, 2);
            this.label10.Name = "label10";
            this.label10.Size = new System.Drawing.Size(155, 13);
            this.label10.TabIndex = 0;
            this.label10.Text = "Specify Area(s) of Interest";
            // 
            // wzdRiskEvalPage
            // 
            this.wzdRiskEvalPage.AllowDrop = true;
            this.wzdRiskEvalPage.Controls.Add(this.lstvwIndicators2);
            this.wzdRiskEvalPage.Controls.Add(this.label17);
            this.wzdRiskEvalPage.Controls.Add(this.lstvwIndicators1);
            this.wzdRiskEvalPage.HelpButtonVisible = false;
            this.wzdRiskEvalPage.Location = new System.Drawing.Point(17, 76);
            this.wzdRiskEvalPage.Name = "wzdRiskEvalPage";
            this.wzdRiskEvalPage.PageCaption = "Impact Assessment Subject Areas";
            this.wzdRiskEvalPage.PageDescription = "Select subject areas for analysis.";
            this.wzdRiskEvalPage.PageTitleBarText = "Risk Evaluation";
            this.wzdRiskEvalPage.Size = new System.Drawing.Size(635, 399);
            this.wzdRiskEvalPage.TabIndex = 4;
            // 
            // lstvwIndicators2
            // 
            this.lstvwIndicators2.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.lstvwIndicators2.CheckBoxes = true;
            this.lstvwIndicators2.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnHeader2});
            this.lstvwIndicators2.GridLines = true;
            this.lstvwIndicators2.Location = new System.Drawing.Point(317, 31);
            this.lstvwIndicators2.Margin = new System.Windows.Forms.Padding(0);
            this.lstvwIndicators2.Name = "lstvwIndicators2";
            this.lstvwIndicators2.Size = new System.Drawing.Size(239, 362);
            this.lstvwIndicators2.TabIndex = 1;
            this.lstvwIndicators2.UseCompatibleStateImageBehavior = false;
            this.lstvwIndicators2.View = System.Windows.Forms.View.Details;
            // 
            // columnHeader2
            // 
            this.columnHeader2.Text = "";
            this.columnHeader2.Width = 229;
            // 
            // label17
            // 
            this.label17.Location = new System.Drawing.Point(9, 2);
            this.label17.Name = "label17";
            this.label17.Size = new System.Drawing.Size(590, 29);
            this.label17.TabIndex = 1;
            this.label17.Text = "Select subject areas for which Scenario 360 analysis components will be created.   Hover over a subject area for its description.";
            // 
            // lstvwIndicators1
            // 
            this.lstvwIndicators1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle;
            this.lstvwIndicators1.CheckBoxes = true;
            this.lstvwIndicators1.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnHeader1});
            this.lstvwIndicators1.GridLines = true;
            this.lstvwIndicators1.Location = new System.Drawing.Point(78, 31);
            this.lstvwIndicators1.Margin = new System.Windows.Forms.Padding(0);
            this.lstvwIndicators1.MultiSelect = false;
            this.lstvwIndicators1.Name = "lstvwIndicators1";
            this.lstvwIndicators1.Size = new System.Drawing.Size(239, 362);
            this.lstvwIndicators1.TabIndex = 0;
            this.lstvwIndicators1.UseCompatibleStateImageBehavior = false;
            this.lstvwIndicators1.View = System.Windows.Forms.View.Details;
            // 
            // columnHeader1
            // 
            this.columnHeader1.Text = "";
            this.columnHeader1.Width = 229;
            // 
            // wzdSummaryPage
            // 
            this.wzdSummaryPage.Controls.Add(this.lstvwLyrSummary);
            this.wzdSummaryPage.Controls.Add(this.chkCreateAttributeIndex);
            this.wzdSummaryPage.Controls.Add(this.chkRunNow);
            this.wzdSummaryPage.Controls.Add(this.lstvwScenSummary);
            this.wzdSummaryPage.Controls.Add(this.lstvwIndSummary);
            this.wzdSummaryPage.Controls.Add(this.lstvwAssmptnSummary);
            this.wzdSummaryPage.HelpButtonVisible = false;
            this.wzdSummaryPage.Location = new System.Drawing.Point(17, 76);
            this.wzdSummaryPage.Name = "wzdSummaryPage";
            this.wzdSummaryPage.PageCaption = "Summary";
            this.wzdSummaryPage.PageDescription = "The Hazus Risk Assessment wizard has finished collecting information.   Here are the Scenario 360 components it will create and/or update.";
            this.wzdSummaryPage.Size = new System.Drawing.Size(635, 399);
            this.wzdSummaryPage.TabIndex = 5;
            // 
            // lstvwLyrSummary
            // 
            this.lstvwLyrSummary.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.columnHeader4});
            this.lstvwLyrSummary.FullRowSelect = true;
            this.lstvwLyrSummary.GridLines = true;
            this.lstvwLyrSummary.Location = new System.Drawing.Point(220, 7);
            this.lstvwLyrSummary.MultiSelect = false;
            this.lstvwLyrSummary.Name = "lstvwLyrSummary";
            this.lstvwLyrSummary.ShowItemToolTips = true;
            this.lstvwLyrSummary.Size = new System.Drawing.Size(193, 314);
            this.lstvwLyrSummary.TabIndex = 2;
            this.lstvwLyrSummary.UseCompatibleStateImageBehavior = false;
            this.lstvwLyrSummary.View = System.Windows.Forms.View.Details;
            // 
            // columnHeader4
            // 
            this.columnHeader4.Text = "Layers";
            this.columnHeader4.Width = 170;
            // 
            // chkCreateAttributeIndex
            // 
            this.chkCreateAttributeIndex.AutoSize = true;
            this.chkCreateAttributeIndex.Checked = true;
            this.chkCreateAttributeIndex.CheckState = System.Windows.Forms.CheckState.Checked;
            this.chkCreateAttributeIndex.Location = new System.Drawing.Point(15, 370);
            this.chkCreateAttributeIndex.Name = "chkCreateAttributeIndex";
            this.chkCreateAttributeIndex.Size = new System.Drawing.Size(301, 17);
            this.chkCreateAttributeIndex.TabIndex = 5;
            this.chkCreateAttributeIndex.Text = "Automatically create indexes for attributes used as lookups";
            this.chkCreateAttributeIndex.UseVisualStyleBackColor = true;
            // 
            // chkRunNow
            // 
            this.chkRunNow.AutoSize = true;
            this.chkRunNow.Checked = true;
            this.chkRunNow.CheckState = System.Windows.Forms.CheckState.Checked;
            this.chkRunNow.Location = new System.Drawing.Point(15, 347);
            this.chkRunNow.Name = "chkRunNow";
            this.chkRunNow.Size = new System.Drawing.Size(109, 17);
            this.chkRunNow.TabIndex = 4;
            this.chkRunNow.Text = "Run analysis now";
            this.chkRunNow.UseVisualStyleBackColor = true;
            // 
            // lstvwScenSummary
            // 
            this.lstvwScenSummary.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.colScenSum});
            this.lstvwScenSummary.FullRowSelect = true;
            this.lstvwScenSummary.GridLines = true;
            this.lstvwScenSummary.Location = new System.Drawing.Point(15, 7);
            this.lstvwScenSummary.MultiSelect = false;
            this.lstvwScenSummary.Name = "lstvwScenSummary";
            this.lstvwScenSummary.ShowItemToolTips = true;
            this.lstvwScenSummary.Size = new System.Drawing.Size(193, 86);
            this.lstvwScenSummary.TabIndex = 0;
            this.lstvwScenSummary.UseCompatibleStateImageBehavior = false;
            this.lstvwScenSummary.View = System.Windows.Forms.View.Details;
            // 
            // colScenSum
            // 
            this.colScenSum.Text = "Scenarios";
            this.colScenSum.Width = 170;
            // 
            // lstvwIndSummary
            // 
            this.lstvwIndSummary.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.colIndSum});
            this.lstvwIndSummary.FullRowSelect = true;
            this.lstvwIndSummary.GridLines = true;
            this.lstvwIndSummary.Location = new System.Drawing.Point(426, 7);
            this.lstvwIndSummary.MultiSelect = false;
            this.lstvwIndSummary.Name = "lstvwIndSummary";
            this.lstvwIndSummary.ShowItemToolTips = true;
            this.lstvwIndSummary.Size = new System.Drawing.Size(193, 314);
            this.lstvwIndSummary.TabIndex = 3;
            this.lstvwIndSummary.UseCompatibleStateImageBehavior = false;
            this.lstvwIndSummary.View = System.Windows.Forms.View.Details;
            // 
            // colIndSum
            // 
            this.colIndSum.Text = "Indicators";
            this.colIndSum.Width = 170;
            // 
            // lstvwAssmptnSummary
            // 
            this.lstvwAssmptnSummary.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
            this.colAssmptns});
            this.lstvwAssmptnSummary.FullRowSelect = true;
            this.lstvwAssmptnSummary.GridLines = true;
            this.lstvwAssmptnSummary.Location = new System.Drawing.Point(15, 112);
            this.lstvwAssmptnSummary.MultiSelect = false;
            this.lstvwAssmptnSummary.Name = "lstvwAssmptnSummary";
            this.lstvwAssmptnSummary.ShowItemToolTips = true;
            this.lstvwAssmptnSummary.Size = new System.Drawing.Size(193, 209);
            this.lstvwAssmptnSummary.TabIndex = 1;
            this.lstvwAssmptnSummary.UseCompatibleStateImageBehavior = false;
            this.lstvwAssmptnSummary.View = System.Windows.Forms.View.Details;
            // 
            // colAssmptns
            // 
            this.colAssmptns.Text = "Assumptions";
            this.colAssmptns.Width = 170;
            // 
            // RiskAssessmentWizard
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(669, 530);
            this.Controls.Add(this.wzdRiskAssessment);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
            this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "RiskAssessmentWizard";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Hazus Risk Assessment Wizard";
            this.wzdRiskAssessment.ResumeLayout(false);
            this.wzdRiskAssessment.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.pctRAWizard)).EndInit();
            this.wzdEventSummaryPage.ResumeLayout(false);
            this.grpHazardEvents.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.dgvHazardEvents)).EndInit();
            this.grpDataSource.ResumeLayout(false);
            this.grpDataSource.PerformLayout();
            this.wzdEventDetailsPage.ResumeLayout(false);
            this.wzdEventDetailsPage.PerformLayout();
            this.grpEventParameters.ResumeLayout(false);
            this.grpEventParameters.PerformLayout();
            this.wzdAOIPage.ResumeLayout(false);
            this.wzdAOIPage.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.dgvUnits)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.dgvRegions)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.dgvStates)).EndInit();
            this.wzdRiskEvalPage.ResumeLayout(false);
            this.wzdSummaryPage.ResumeLayout(false);
            this.wzdSummaryPage.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.bndSrcStates)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.bndSrcRegions)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.bndSrcUnits)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.bndSrcHazEvents)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.bndSrcSqlInfo)).EndInit();
            this.ResumeLayout(false);

        }

        /// <summary>
        /// Wizard control that hosts the five pages plus the extra Help, Save &amp; Exit and Update
        /// Data buttons.
        /// </summary>
        private ActiproSoftware.Wizard.Wizard wzdRiskAssessment;
        private ActiproSoftware.Wizard.WizardPage wzdEventSummaryPage;
        private System.Windows.Forms.GroupBox grpDataSource;
        private System.Windows.Forms.TextBox txtDataDir;
        private System.Windows.Forms.Label label4;
        private System.Windows.Forms.Label lblServerPW;
        private System.Windows.Forms.Label lblServerID;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.TextBox txtServerPW;
        private System.Windows.Forms.TextBox txtServerID;
        /// <summary>
        /// Server instance combo. It is not data-bound, so its text is copied into the settings by
        /// cmbServer_SelectedIndexChanged and StorePageSettings.
        /// </summary>
        private System.Windows.Forms.ComboBox cmbServer;
        private System.Windows.Forms.Button btnBrowseDataDir;
        private System.Windows.Forms.ToolTip toolTip1;
        private ActiproSoftware.Wizard.WizardPage wzdEventDetailsPage;
        private System.Windows.Forms.ComboBox cmbHazardType;
        private System.Windows.Forms.Label label6;
        private System.Windows.Forms.Label label8;
        private System.Windows.Forms.Label label9;
        private System.Windows.Forms.GroupBox grpHazardEvents;
        internal System.Windows.Forms.Button btnDeleteEvent;
        internal System.Windows.Forms.Button btnEditEvent;
        internal System.Windows.Forms.Button btnNewEvent;
        private ActiproSoftware.Wizard.WizardPage wzdAOIPage;
        private System.Windows.Forms.Label label10;
        private System.Windows.Forms.Button btnShowMapUnits;
        private System.Windows.Forms.Button btnShowMapRegions;
        private System.Windows.Forms.Button btnShowMapStates;
        private ActiproSoftware.Wizard.WizardPage wzdRiskEvalPage;
        private System.Windows.Forms.ListView lstvwIndicators1;
        internal System.Windows.Forms.Button btnHelp;
        /// <summary>
        /// Owner-drawn list of study regions; each item wraps a HazusStudyRegion shown by its name.
        /// </summary>
        private System.Windows.Forms.ComboBox cmbStudyRegion;
        private System.Windows.Forms.Label label5;
        private System.Windows.Forms.Label lblEventDetailsHeader;
        private System.Windows.Forms.Label label15;
        private System.Windows.Forms.Label label17;
        private ActiproSoftware.Wizard.WizardPage wzdSummaryPage;
        private System.Windows.Forms.TextBox txtScenarioName;
        private System.Windows.Forms.Label lblScenarioName;
        private System.Windows.Forms.ListView lstvwAssmptnSummary;
        private System.Windows.Forms.ColumnHeader colAssmptns;
        private System.Windows.Forms.ListView lstvwIndSummary;
        private System.Windows.Forms.ColumnHeader colIndSum;
        private System.Windows.Forms.ListView lstvwScenSummary;
        private System.Windows.Forms.ColumnHeader colScenSum;
        private System.Windows.Forms.CheckBox chkRunNow;
        private System.Windows.Forms.CheckBox chkCreateAttributeIndex;
        private System.Windows.Forms.ListView lstvwIndicators2;
        private System.Windows.Forms.ListView lstvwLyrSummary;
        private System.Windows.Forms.ColumnHeader columnHeader4;
        private System.Windows.Forms.RadioButton optWinAuth;
        private System.Windows.Forms.RadioButton optSQLAuth;
        /// <summary>
        /// The three AOI grids: dgvStates, dgvRegions for counties, and dgvUnits for tracts, each
        /// bound to its matching binding source.
        /// </summary>
        private System.Windows.Forms.DataGridView dgvStates;
        /// <summary>
        /// bndSrcStates always points at _possibleStates, while FilterAOIDataViewSource replaces
        /// the county and tract sources with filtered lists.
        /// </summary>
        private System.Windows.Forms.BindingSource bndSrcStates;
        private System.Windows.Forms.BindingSource bndSrcRegions;
        private System.Windows.Forms.BindingSource bndSrcUnits;
        private System.Windows.Forms.DataGridView dgvUnits;
        private System.Windows.Forms.DataGridView dgvRegions;
        private System.Windows.Forms.DataGridView dgvHazardEvents;
        /// <summary>
        /// Bound to the settings' HazardEvents; its Current item is the event the details page
        /// edits.
        /// </summary>
        private System.Windows.Forms.BindingSource bndSrcHazEvents;
        private System.Windows.Forms.Label label12;
        private System.Windows.Forms.Label label11;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.Label label14;
        /// <summary>
        /// Bound to the settings' SQLConnectionInfo; its ListChanged event marks the SQL settings
        /// dirty.
        /// </summary>
        private System.Windows.Forms.BindingSource bndSrcSqlInfo;
        private System.Windows.Forms.Label lblRecurPrec;
        private System.Windows.Forms.TextBox txtHazardProb;
        private System.Windows.Forms.Label lblLoadingServer;
        private System.Windows.Forms.Label label7;
        private System.Windows.Forms.Button btnSaveExit;
        private System.Windows.Forms.Button btnUpdateData;
        private System.Windows.Forms.Label lblNumSel;
        private System.Windows.Forms.Button btnResetDataSrc;
        private System.Windows.Forms.ColumnHeader columnHeader2;
        private System.Windows.Forms.ColumnHeader columnHeader1;
        /// <summary>
        /// Recurrence entry: a ComboBox whose list holds the return periods from
        /// PopulateReturnPeriods and whose text can also be typed.
        /// </summary>
        private System.Windows.Forms.ComboBox txtHazardRecur;
        private System.Windows.Forms.GroupBox grpEventParameters;
        private System.Windows.Forms.Label label16;
        private System.Windows.Forms.Label label13;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.PictureBox pctRAWizard;

        #endregion Windows Form Designer generated code

    }
}
