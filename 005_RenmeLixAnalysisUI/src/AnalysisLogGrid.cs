/*
 * A dockable window that shows an analysis's event log in a grid, where users can filter entries,
 * edit notes, export, load archived events and change the logging settings. The constructor runs
 * Initialize to wire controls and read limits, then LoadAnalysisLog. LoadAnalysisLog copies the
 * log into a sortable binding list and subscribes to the log's ListChanged event, which keeps that
 * list and any filtered copy in step. The forms manager's events drive the window's life:
 * AnalysisLoaded attaches a new log and AnalysisClosed detaches it and disables the window. The
 * manager's LoadState and SaveState events persist the window position, also saved into the
 * analysis itself while it is being saved.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using RenmeLix.Analysis;
using RenmeLix.BasicUI;
using RenmeLix.Utility;
using MessageBox = RenmeLix.BasicUI.MessageBox;
using MessageBoxButtons = System.Windows.Forms.MessageBoxButtons;
using MessageBoxIcon = System.Windows.Forms.MessageBoxIcon;

namespace RenmeLix.AnalysisUI
{
    public class AnalysisLogGrid : CVBasicForm, ICVDockableWindowContent
    {
        private ICVFormsManager _FormsMgr;
        private ICVAnalysisEventLog _eventLog = null;
        private ICVAnalysis _analysis = null;
        /// <summary>
        /// Inclusive bounds for the max-events box, read from configuration in Initialize, or 100
        /// and 10000 when that setting is not a two-element array.
        /// </summary>
        private int _numEventsUpperLimit = 0;
        private int _numEventsLowerLimit = 0;

        /// <summary>
        /// Copy of every event in the log, refilled by the ListChanged handler; the grid shows this
        /// list whenever no filter is applied.
        /// </summary>
        private SortableSearchableList<AnalysisEvent> _eventsBindingList;
        /// <summary>
        /// Built by FilterList and set to null when the search text is cleared; the ListChanged
        /// handler treats a non-null value as an active filter.
        /// </summary>
        private SortableSearchableList<AnalysisEvent> _filteredBindingList;

        public ecv_Form CVFormType { get { return ecv_Form.AnalysisLog; } }

        /// <summary>
        /// The log is loaded here before the window has a handle, so the grid is not bound yet;
        /// OnLoad loads it again and binds it.
        /// </summary>
        public AnalysisLogGrid(ICVFormsManager formsmgr)
        {
            _FormsMgr = formsmgr;
            if (formsmgr != null && formsmgr.Analysis != null)
            {
                _analysis = formsmgr.Analysis;
            }
            InitializeComponent();

            Initialize();

            if (_analysis != null)
            {
                LoadAnalysisLog(_analysis);
            }
        }

        private void Initialize()
        {
            // Set tooltip text.
            toolTip1.SetToolTip(txtSearch, "Filter the entries based on text in the Message and User Notes columns");
            toolTip1.SetToolTip(btnSearch, CVResourceLoader.LoadString("tip_ApplyFilter"));
            toolTip1.SetToolTip(btnLoadArchive, "Load Events from the Archive");
            toolTip1.SetToolTip(btnExport, "Export Analysis Log");
            toolTip1.SetToolTip(btnApplyMax, "Set the maximum number of events to save with the main analysis file");
            toolTip1.SetToolTip(btnHelp, CVResourceLoader.LoadString("tip_help"));

            // Pause the layout matrix.
            this.SuspendLayout();

            btnSearch.Image = CVResourceLoader.LoadBitmap("search.gif");
            btnExport.Image = CVResourceLoader.LoadBitmap("AnalysisLog_Export_16.png");
            btnLoadArchive.Image = CVResourceLoader.LoadBitmap("AnalysisLog_LoadArchive_16.png");

            txtSearch.Text = "Enter Search Text...";
            txtSearch.ForeColor = SystemColors.ControlDark;

            // Columns are not generated, so only the five designer columns show, each bound below
            // by its DataPropertyName.
            dgvLog.AutoGenerateColumns = false;
            dgvLog.ShowCellToolTips = true;
            // Selection colours match the normal colours, so selected cells look the same as
            // unselected ones.
            dgvLog.DefaultCellStyle.SelectionBackColor = dgvLog.DefaultCellStyle.BackColor;
            dgvLog.DefaultCellStyle.SelectionForeColor = dgvLog.DefaultCellStyle.ForeColor;

            colDate.DataPropertyName = "TimeStamp";
            // The date column uses the current culture's short date plus long time; under en-US
            // this gives a pattern like "M/d/yyyy h:mm:ss tt".
            System.Globalization.DateTimeFormatInfo format = System.Globalization.CultureInfo.CurrentCulture.DateTimeFormat;
            string dateTimeFormat = format.ShortDatePattern + " " + format.LongTimePattern;
            colDate.DefaultCellStyle.Format = dateTimeFormat;
            colUser.DataPropertyName = "User";
            colEvent.DataPropertyName = "EventTypeString";
            colMessage.DataPropertyName = "Message";
            colNotes.DataPropertyName = "UserNotes";
            

            // Resume the layout matrix.
            this.ResumeLayout();

            // Add Event(s).
            dgvLog.LostFocus += new EventHandler(dgvLog_LostFocus);
            dgvLog.MouseLeave += new EventHandler(dgvLog_MouseLeave);
            txtSearch.Enter += new EventHandler(txtSearch_Enter);
            txtSearch.TextChanged += new EventHandler(txtSearch_TextChanged);
            txtSearch.KeyDown += new KeyEventHandler(txtSearch_KeyDown);
            chkLogEvents.CheckedChanged += new EventHandler(chkLogEvents_CheckedChanged);
            chkLogVerbose.CheckedChanged += new EventHandler(chkLogVerbose_CheckedChanged);
            txtNumEvents.TextChanged += new EventHandler(txtNumEvents_TextChanged);

            // Initialize runs only from the constructor, so each forms-manager handler is
            // subscribed once per window.
            _FormsMgr.AnalysisClosed += new AnalysisClosedEventHandler(_FormsMgr_AnalysisClosed);
            _FormsMgr.Extension.AnalysisLoaded += new AnalysisLoadedEventHandler(Extension_AnalysisLoaded);
            _FormsMgr.Extension.SavingDocument += new SavingDocumentEventHandler(Extension_SavingDocument);
            _FormsMgr.LoadState += new LoadStateEventHandler(_FormsMgr_LoadState);
            _FormsMgr.SaveState += new SaveStateEventHandler(_FormsMgr_SaveState);

            // The pair is sorted so either order works: {10000, 100} becomes lower 100, upper
            // 10000.
            int[] range = EnvironmentConfigSettings.AnalysisLogNumEventsRange;
            if (range != null && range.Length == 2)
            {
                Array.Sort(range);
                _numEventsLowerLimit = range[0];    // Lower limit.
                _numEventsUpperLimit = range[1];    // Upper limit.
            }
            else
            {
                _numEventsLowerLimit = 100;
                _numEventsUpperLimit = 10000;
            }
        }

        private void LoadAnalysisLog(ICVAnalysis analysis)
        {
            _eventLog = analysis.EventLog;
            // The list starts as a snapshot of the log; any earlier filtered list is dropped, so a
            // reload always shows the full list.
            _eventsBindingList = new SortableSearchableList<AnalysisEvent>((IEnumerable<AnalysisEvent>)_eventLog);
            _filteredBindingList = null;

            // LoadAnalysisLog runs from both the constructor and OnLoad; the handler is detached
            // first so that it is attached to the log once and each event is listed once.
            _eventLog.ListChanged -= new CVListChangedEventHandler(_eventLog_ListChanged);
            _eventLog.ListChanged += new CVListChangedEventHandler(_eventLog_ListChanged);

            // A grid not made yet is bound when the window first shows (OnLoad): bound now, the log's own
            // "Analysis loaded" entry, put on top, moves its current row down, and mono's grid, binding
            // again as it is made, fails scrolling to that row before it has its size.
            if (dgvLog.IsHandleCreated)
            {
                dgvLog.DataSource = _eventsBindingList;
            }

            // Shown with their handlers off: loading the log does not mark the analysis dirty.
            chkLogEvents.CheckedChanged -= new EventHandler(chkLogEvents_CheckedChanged);
            chkLogVerbose.CheckedChanged -= new EventHandler(chkLogVerbose_CheckedChanged);
            chkLogEvents.Checked = _eventLog.LoggingOn;
            chkLogVerbose.Checked = _eventLog.Verbose;
            chkLogEvents.CheckedChanged += new EventHandler(chkLogEvents_CheckedChanged);
            chkLogVerbose.CheckedChanged += new EventHandler(chkLogVerbose_CheckedChanged);

            // A null sender syncs the verbose box's enabled state and the log's LoggingOn flag
            // without marking the analysis dirty.
            chkLogEvents_CheckedChanged(null, null);

            // The archive button stays enabled only while the log reports an archive to load.
            btnLoadArchive.Enabled = _eventLog.HasArchive;

            // Load the max number of events to be stored with this analysis.
            txtNumEvents.Text = _eventLog.MaxNumberEvents.ToString();
        }

        /// <summary>
        /// Turning logging off also disables the verbose option. Only user clicks, which pass a
        /// real sender, mark the analysis dirty.
        /// </summary>
        private void chkLogEvents_CheckedChanged(object sender, EventArgs e)
        {
            chkLogVerbose.Enabled = chkLogEvents.Checked;
            _eventLog.LoggingOn = chkLogEvents.Checked;
            if (_analysis != null && sender != null)
            {
                _analysis.Dirty = true;
            }
        }

        private void chkLogVerbose_CheckedChanged(object sender, EventArgs e)
        {
            _eventLog.Verbose = chkLogVerbose.Checked;
            if (_analysis != null && sender != null)
            {
                _analysis.Dirty = true;
            }
        }

        /// <summary>
        /// Clears the placeholder text the first time the box gets focus, then detaches itself so
        /// text typed later is kept on return.
        /// </summary>
        private void txtSearch_Enter(object sender, EventArgs e)
        {
            txtSearch.Text = "";
            txtSearch.ForeColor = SystemColors.ControlText;
            txtSearch.Enter -= new EventHandler(txtSearch_Enter);
        }

        /// <summary>
        /// Clearing the box restores the full list and discards the filtered one; non-empty text
        /// only enables the filter button, and the filter is applied on Enter or click.
        /// </summary>
        private void txtSearch_TextChanged(object sender, EventArgs e)
        {
            btnSearch.Enabled = txtSearch.Text.Length > 0;
            if (txtSearch.Text == "")
            {
                dgvLog.DataSource = _eventsBindingList;
                if (_filteredBindingList != null)
                {
                    _filteredBindingList.Clear();
                }
                _filteredBindingList = null;
            }
        }

        private void txtSearch_KeyDown(object sender, KeyEventArgs e)
        {
            if (e.KeyCode == Keys.Return)
            {
                FilterList();
                // SuppressKeyPress keeps the Enter key from also reaching the text box.
                e.SuppressKeyPress = true;
            }
        }

        private void btnSearch_Click(object sender, EventArgs e)
        {
            FilterList();
        }

        private void btnLoadArchive_Click(object sender, EventArgs e)
        {
            // The button is disabled only when LoadArchive reports success; on failure it stays
            // enabled so the user can retry.
            WaitCursor.Show();
            if (_eventLog.LoadArchive())
            {
                btnLoadArchive.Enabled = false;
            }
            WaitCursor.Clear();
        }

        private void btnExport_Click(object sender, EventArgs e)
        {
            Export();
        }

        /// <summary>
        /// The Notes column is the only editable one and the grid enters edit mode on entry, so a
        /// pending note edit is committed to its AnalysisEvent when the mouse leaves or focus moves
        /// away.
        /// </summary>
        private void dgvLog_MouseLeave(object sender, EventArgs e)
        {
            if (dgvLog.IsCurrentCellDirty)
            {
                dgvLog.CommitEdit(DataGridViewDataErrorContexts.Commit);
            }
        }

        private void dgvLog_LostFocus(object sender, EventArgs e)
        {
            if (dgvLog.IsCurrentCellDirty)
            {
                dgvLog.CommitEdit(DataGridViewDataErrorContexts.Commit);
            }
        }

        private void txtNumEvents_TextChanged(object sender, EventArgs e)
        {
            // This compares text, not numbers: with a stored 1000, "1000" disables Apply but
            // "01000" enables it.
            btnApplyMax.Enabled = txtNumEvents.Text != _eventLog.MaxNumberEvents.ToString();
        }

        private void btnApplyMax_Click(object sender, EventArgs e)
        {
            // Validation warns on bad input without resetting the box; on failure the text is
            // selected and focused for correction.
            if (ValidateNumberEvents(true, false))
            {
                RecordMaxNumberEvents();
                btnApplyMax.Enabled = false;
            }
            else
            {
                txtNumEvents.SelectAll();
                txtNumEvents.Focus();
                btnApplyMax.Enabled = true;
            }
        }
        
        private void btnHelp_Click(object sender, EventArgs e)
        {
            CVHtmlHelper.DisplayTopic(992);
        }

        private void lnk_LinkClicked(object sender, LinkLabelLinkClickedEventArgs e)
        {
            CVHtmlHelper.DisplayTopic(990);
        }

        /// <summary>
        /// By now the grid has a handle, so this second load binds the grid and the checkbox states
        /// and max-events box are set again.
        /// </summary>
        protected override void OnLoad(EventArgs e)
        {
            base.OnLoad(e);
            if (_analysis != null)
            {
                LoadAnalysisLog(_analysis);
            }
        }

        /// <summary>
        /// The text is parsed again here; text that does not parse leaves the stored maximum
        /// unchanged.
        /// </summary>
        private void RecordMaxNumberEvents()
        {
            int result;
            if (int.TryParse ( txtNumEvents.Text, out result))
            {
                _eventLog.MaxNumberEvents = result;
            }
        }

        private void FilterList()
        {
            if (String.IsNullOrEmpty(txtSearch.Text))
            {
                dgvLog.DataSource = _eventsBindingList;
                if (_filteredBindingList != null)
                {
                    _filteredBindingList.Clear();
                }
                _filteredBindingList = null;
            }

            // Matches are always taken from the full list, so a new search starts from every event
            // rather than from the current filtered view.
            List<AnalysisEvent> matches = _eventsBindingList.Where(i => EventMatchesFilter(i)).ToList();
            if (_filteredBindingList != null)
            {
                // The previous filtered list is emptied before it is replaced by a new list built
                // from the matches.
                _filteredBindingList.Clear();
            }
            _filteredBindingList = new SortableSearchableList<AnalysisEvent>(matches);
            dgvLog.DataSource = _filteredBindingList;
        }

        /// <summary>
        /// A case-insensitive ordinal substring test against Message or UserNotes; searching "err"
        /// matches a message "Error loading".
        /// </summary>
        private bool EventMatchesFilter(AnalysisEvent item)
        {
            return ((item.Message.IndexOf(txtSearch.Text, StringComparison.OrdinalIgnoreCase) >= 0)
                || ((item.UserNotes.IndexOf(txtSearch.Text, StringComparison.OrdinalIgnoreCase) >= 0)));
        }

        /// <summary>
        /// Returns true only for an integer within the inclusive range; with limits 100 and 10000,
        /// "100" and "10000" pass, while "99", "abc" and "" fail.
        /// </summary>
        private bool ValidateNumberEvents(bool showWarning, bool resetToDefault)
        {
            bool valid = true;

            // Verify that the max number of events is in the range [_numEventsLowerLimit, _numEventsUpperLimit].
            if (!string.IsNullOrEmpty(txtNumEvents.Text))
            {
                int result;
                if (int.TryParse(txtNumEvents.Text, out result))
                {
                    if (result < _numEventsLowerLimit || result > _numEventsUpperLimit)
                    {
                        valid = false;
                    }
                }
                else
                {
                    valid = false;
                }
            }
            else
            {
                valid = false;
            }

            if (!valid && showWarning)
            {
                string message = string.Format("Max number of events must be an integer value between {0} and {1}", _numEventsLowerLimit.ToString(), _numEventsUpperLimit.ToString());

                // Writing the default into the box also fires txtNumEvents_TextChanged, which
                // updates the Apply button.
                if (resetToDefault)
                {
                    txtNumEvents.Text = _eventLog.DefaultMaxNumberEvents.ToString();
                    message += "; it has been reset to the default value of " + txtNumEvents.Text;
                }
                message += ".";

                MessageBox.Show(this, message, "Analysis Log", MessageBoxButtons.OK, MessageBoxIcon.Hand);
            }
            return valid;
        }

        private void Export()
        {
            // The dialog is told whether an archive exists; on OK the log writes to the chosen
            // file, with ExportAll chosen in the dialog.
            AnalysisLogExport export = new AnalysisLogExport(_analysis);
            export.HasArchive = _eventLog.HasArchive;
            if (export.ShowDialog(this) == DialogResult.OK)
            {
                try
                {
                    _eventLog.Export(export.ExportFileName, export.ExportAll);
                }
                catch (Exception ex)
                {
                    // Export failures are reported in a message box and not rethrown, so the
                    // window stays usable.
                    MessageBox.Show(this, "Error exporting analysis log: " + ex.Message, "Export Analysis Log Error",
                                    MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1,
                                    null, 400, true);
                }
            }
        }

        /// <summary>
        /// Event handler invoked when a change is made to the list of Analysis Log Events.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void _eventLog_ListChanged(object sender, CVListEventArgs e)
        {
            // Recorded before the lists change so the view can be put back on the first row
            // afterwards if it was showing it.
            bool atFirstDisplayedScrollingRowIndex = (dgvLog.FirstDisplayedScrollingRowIndex == 0);

            if (e.ListChangedType == ListChangedType.ItemAdded)
            {
                AnalysisEvent analysisEvent = e.Item as AnalysisEvent;
                if (analysisEvent == null)
                {
                    return;
                }

                // A new event goes in at the log's index when that index is inside the list, else
                // at the end: with 5 items, index 0 inserts first, while index 5 or -1 appends.
                if (e.NewIndex >= 0 && e.NewIndex < _eventsBindingList.Count)
                {
                    _eventsBindingList.Insert(e.NewIndex, analysisEvent);
                }
                else
                {
                    _eventsBindingList.Add(analysisEvent);
                }

                // A filtered view is active when the grid is not bound to the full list and a
                // filtered list exists; the new event is added there only if it matches the
                // current search.
                if (dgvLog.DataSource != _eventsBindingList && _filteredBindingList != null)
                {
                    // Need to apply present filter so that the filtered list doesn't get out of synch.
                    if (EventMatchesFilter(analysisEvent))
                    {
                        // The log's index is reused but bounded by the filtered list's own count,
                        // so an out-of-range index appends.
                        if (e.NewIndex >= 0 && e.NewIndex < _filteredBindingList.Count)
                        {
                            _filteredBindingList.Insert(e.NewIndex, analysisEvent);
                        }
                        else
                        {
                            _filteredBindingList.Add(analysisEvent);
                        }
                        _filteredBindingList.ResetBindings();
                    }
                }
                else
                {
                    _eventsBindingList.ResetBindings();
                }
            }
            else
            {
                // Any change other than an addition rebuilds the full list from the log, and
                // FilterList rebuilds the filtered view if one was in use.
                bool filtered = _filteredBindingList != null;

                _eventsBindingList.Clear();
                _eventsBindingList.AddRange((IEnumerable<AnalysisEvent>)_eventLog);

                if (filtered)
                {
                    FilterList();
                }
                else
                {
                    _eventsBindingList.ResetBindings();
                }
            }

            if (atFirstDisplayedScrollingRowIndex)
            {
                // Keeps the view on the first row after the grid rebinds, if it was there before
                // the change.
                dgvLog.FirstDisplayedScrollingRowIndex = 0;
            }
        }

        /// <summary>
        /// Detaches from the previous log, ignoring any error, then re-enables the window that
        /// AnalysisClosed disabled and loads the new analysis's log.
        /// </summary>
        private void Extension_AnalysisLoaded(object sender, AnalysisEventArgs e)
        {
            try
            {
                if (_eventLog != null)
                {
                    _eventLog.ListChanged -= new CVListChangedEventHandler(_eventLog_ListChanged);
                }
            }
            catch (Exception)
            {
            }

            _analysis = e.Analysis;
            this.Enabled = true;
            LoadAnalysisLog(_analysis);
        }

        private void Extension_SavingDocument(object sender, EventArgs e)
        {
            // The window position is stored only while the analysis reports that a save is in
            // progress.
            if (_analysis != null && _analysis.Saving)
            {
                SaveState();
            }
        }

        /// <summary>
        /// Stops listening to the closed log, empties the grid, resets the archive button and
        /// disables the window until the next AnalysisLoaded event.
        /// </summary>
        private void _FormsMgr_AnalysisClosed(object sender)
        {
            if (_eventLog != null)
            {
                _eventLog.ListChanged -= new CVListChangedEventHandler(_eventLog_ListChanged);
            }

            if (_eventsBindingList != null)
            {
                _eventsBindingList.Clear();
                _eventsBindingList.ResetBindings();
            }
            btnLoadArchive.Enabled = true;

            _eventLog = null;
            _analysis = null;
            this.Enabled = false;
        }

        // ICVDockableWindowContent implementation
        public void ParentVisibilityChanged(bool visible)
        {
        }

        #region ICVPersistant Members

        /// <summary>
        /// The shared state dictionary holds one entry per window, keyed by the form's Name;
        /// nothing is loaded when this window has no entry.
        /// </summary>
        private void _FormsMgr_LoadState(System.Collections.IDictionary state)
        {
            if (state[Name] != null)
            {
                LoadState((System.Collections.IDictionary)state[Name]);
            }
        }

        /// <summary>
        /// Creates this window's entry on first save so SaveState always receives a dictionary.
        /// </summary>
        private void _FormsMgr_SaveState(System.Collections.IDictionary state)
        {
            if (state[Name] == null)
            {
                state[Name] = new System.Collections.Specialized.ListDictionary();
            }

            SaveState((System.Collections.IDictionary)state[Name]);
        }

        /// <summary>
        /// With no dictionary given, the state comes from the window state stored in the current
        /// analysis.
        /// </summary>
        private void LoadState(System.Collections.IDictionary state)
        {
            if (state == null && _analysis != null)
            {
                state = GUIHelper.LoadWindowState(Name, _analysis);
            }

            if (state != null)
            {
                GUIHelper.LoadWindowPos(this, state);
            }
        }

        private void SaveState()
        {
            SaveState(null);
        }

        /// <summary>
        /// A null state means the position goes into the analysis's stored window state, which is
        /// read, updated and written back; the analysis is marked dirty whenever one is present.
        /// </summary>
        private void SaveState(System.Collections.IDictionary state)
        {
            bool saveToAnalysis = false;
            if (state == null && _analysis != null)
            {
                state = GUIHelper.LoadWindowState(Name, _analysis);
                saveToAnalysis = true;
            }

            if (state != null)
            {
                GUIHelper.SaveWindowPos(this, state);
                if (saveToAnalysis)
                {
                    GUIHelper.SaveWindowState(Name, _analysis, state);
                }
            }

            if (_analysis != null)
            {
                _analysis.Dirty = true;
            }
        }

        #endregion

        #region Windows Form Designer generated code

        /// <summary>
        /// Owns the tooltip component so Dispose releases it with the form.
        /// </summary>
        private System.ComponentModel.IContainer components = null;
        private DataGridView dgvLog;
        private TextBox txtSearch;
        private Label lblSearch;
        private Button btnSearch;
        private GroupBox grpSettings;
        private Label label1;
        private TextBox txtNumEvents;
        private CheckBox chkLogVerbose;
        private CheckBox chkLogEvents;
        private Button btnExport;
        private LinkLabel lnkLogSettings;
        private ToolTip toolTip1;
        private DataGridViewTextBoxColumn colDate;
        private DataGridViewTextBoxColumn colUser;
        private DataGridViewTextBoxColumn colEvent;
        private DataGridViewTextBoxColumn colMessage;
        private DataGridViewTextBoxColumn colNotes;
        private Button btnApplyMax;
        private Button btnLoadArchive;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Builds the controls; only the Notes column is editable, capped at 512 characters, and
        /// the placeholder and search tooltip set here are replaced in Initialize.
        /// </summary>
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            DataGridViewCellStyle dataGridViewCellStyle1 = new DataGridViewCellStyle();
            DataGridViewCellStyle dataGridViewCellStyle2 = new DataGridViewCellStyle();
            this.dgvLog = new DataGridView();
            this.colDate = new DataGridViewTextBoxColumn();
            this.colUser = new DataGridViewTextBoxColumn();
            this.colEvent = new DataGridViewTextBoxColumn();
            this.colMessage = new DataGridViewTextBoxColumn();
            this.colNotes = new DataGridViewTextBoxColumn();
            this.txtSearch = new TextBox();
            this.lblSearch = new Label();
            this.btnSearch = new Button();
            this.grpSettings = new GroupBox();
            this.btnApplyMax = new Button();
            this.label1 = new Label();
            this.txtNumEvents = new TextBox();
            this.chkLogVerbose = new CheckBox();
            this.chkLogEvents = new CheckBox();
            this.btnExport = new Button();
            this.lnkLogSettings = new LinkLabel();
            this.toolTip1 = new ToolTip(this.components);
            this.btnLoadArchive = new Button();
            ((ISupportInitialize)(this.pctLogo)).BeginInit();
            ((ISupportInitialize)(this.dgvLog)).BeginInit();
            this.grpSettings.SuspendLayout();
            this.SuspendLayout();
            // 
            // pctLogo
            // 
            this.pctLogo.Location = new Point(647, 0);
            // 
            // btnHelp
            // 
            this.btnHelp.Anchor = AnchorStyles.Top | AnchorStyles.Left;
            this.btnHelp.Location = new Point(316, 4);
            this.btnHelp.TabIndex = 2;
            this.btnHelp.Click += new EventHandler(this.btnHelp_Click);
            // 
            // dgvLog
            // 
            this.dgvLog.AllowUserToAddRows = false;
            this.dgvLog.AllowUserToDeleteRows = false;
            this.dgvLog.AllowUserToOrderColumns = true;
            this.dgvLog.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right;
            this.dgvLog.BackgroundColor = SystemColors.ControlLight;
            dataGridViewCellStyle1.Alignment = DataGridViewContentAlignment.MiddleLeft;
            dataGridViewCellStyle1.BackColor = SystemColors.ControlDark;
            dataGridViewCellStyle1.Font = new Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, ((byte)(0)));
            dataGridViewCellStyle1.ForeColor = SystemColors.WindowText;
            dataGridViewCellStyle1.SelectionBackColor = SystemColors.Highlight;
            dataGridViewCellStyle1.SelectionForeColor = SystemColors.HighlightText;
            dataGridViewCellStyle1.WrapMode = DataGridViewTriState.True;
            this.dgvLog.ColumnHeadersDefaultCellStyle = dataGridViewCellStyle1;
            this.dgvLog.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize;
            this.dgvLog.Columns.AddRange(new DataGridViewColumn[] {
            this.colDate,
            this.colUser,
            this.colEvent,
            this.colMessage,
            this.colNotes});
            this.dgvLog.EditMode = DataGridViewEditMode.EditOnEnter;
            this.dgvLog.GridColor = SystemColors.Control;
            this.dgvLog.Location = new Point(12, 38);
            this.dgvLog.Name = "dgvLog";
            this.dgvLog.RowHeadersVisible = false;
            this.dgvLog.Size = new Size(656, 353);
            this.dgvLog.TabIndex = 4;
            this.dgvLog.TabStop = false;
            // 
            // colDate
            // 
            this.colDate.HeaderText = "Date/Time";
            this.colDate.Name = "colDate";
            this.colDate.ReadOnly = true;
            this.colDate.Width = 150;
            // 
            // colUser
            // 
            this.colUser.HeaderText = "User";
            this.colUser.Name = "colUser";
            this.colUser.ReadOnly = true;
            // 
            // colEvent
            // 
            this.colEvent.HeaderText = "Event Type";
            this.colEvent.Name = "colEvent";
            this.colEvent.ReadOnly = true;
            // 
            // colMessage
            // 
            this.colMessage.HeaderText = "Message";
            this.colMessage.Name = "colMessage";
            this.colMessage.ReadOnly = true;
            this.colMessage.Width = 150;
            // 
            // colNotes
            // 
            dataGridViewCellStyle2.Font = new Font("Microsoft Sans Serif", 8.25F, FontStyle.Italic, GraphicsUnit.Point, ((byte)(0)));
            this.colNotes.DefaultCellStyle = dataGridViewCellStyle2;
            this.colNotes.HeaderText = "Notes";
            this.colNotes.MaxInputLength = 512;
            this.colNotes.Name = "colNotes";
            this.colNotes.Width = 150;
            // 
            // txtSearch
            // 
            this.txtSearch.ForeColor = SystemColors.ControlDark;
            this.txtSearch.Location = new Point(47, 8);
            this.txtSearch.Name = "txtSearch";
            this.txtSearch.Size = new Size(167, 20);
            this.txtSearch.TabIndex = 5;
            this.txtSearch.Text = "Enter text...";
            // 
            // lblSearch
            // 
            this.lblSearch.AutoSize = true;
            this.lblSearch.Location = new Point(1, 12);
            this.lblSearch.Name = "lblSearch";
            this.lblSearch.Size = new Size(29, 13);
            this.lblSearch.TabIndex = 6;
            this.lblSearch.Text = "Filter";
            // 
            // btnSearch
            // 
            this.btnSearch.Enabled = false;
            this.btnSearch.Location = new Point(220, 4);
            this.btnSearch.Name = "btnSearch";
            this.btnSearch.Size = new Size(28, 28);
            this.btnSearch.TabIndex = 0;
            this.toolTip1.SetToolTip(this.btnSearch, "Apply the filter");
            this.btnSearch.UseVisualStyleBackColor = true;
            this.btnSearch.Click += new EventHandler(this.btnSearch_Click);
            // 
            // grpSettings
            // 
            this.grpSettings.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            this.grpSettings.Controls.Add(this.btnApplyMax);
            this.grpSettings.Controls.Add(this.label1);
            this.grpSettings.Controls.Add(this.txtNumEvents);
            this.grpSettings.Controls.Add(this.chkLogVerbose);
            this.grpSettings.Controls.Add(this.chkLogEvents);
            this.grpSettings.Location = new Point(12, 397);
            this.grpSettings.Name = "grpSettings";
            this.grpSettings.Size = new Size(492, 47);
            this.grpSettings.TabIndex = 3;
            this.grpSettings.TabStop = false;
            this.grpSettings.Text = "Settings";
            // 
            // btnApplyMax
            // 
            this.btnApplyMax.Location = new Point(422, 15);
            this.btnApplyMax.Name = "btnApplyMax";
            this.btnApplyMax.Size = new Size(57, 23);
            this.btnApplyMax.TabIndex = 4;
            this.btnApplyMax.Text = "Apply";
            this.btnApplyMax.UseVisualStyleBackColor = true;
            this.btnApplyMax.Click += new EventHandler(this.btnApplyMax_Click);
            // 
            // label1
            // 
            this.label1.AutoSize = true;
            this.label1.Location = new Point(235, 21);
            this.label1.Name = "label1";
            this.label1.Size = new Size(115, 13);
            this.label1.TabIndex = 2;
            this.label1.Text = "Max Number of Events";
            // 
            // txtNumEvents
            // 
            this.txtNumEvents.Location = new Point(355, 17);
            this.txtNumEvents.Name = "txtNumEvents";
            this.txtNumEvents.Size = new Size(61, 20);
            this.txtNumEvents.TabIndex = 3;
            // 
            // chkLogVerbose
            // 
            this.chkLogVerbose.AutoSize = true;
            this.chkLogVerbose.Location = new Point(137, 19);
            this.chkLogVerbose.Name = "chkLogVerbose";
            this.chkLogVerbose.Size = new Size(82, 17);
            this.chkLogVerbose.TabIndex = 1;
            this.chkLogVerbose.Text = "Verbose log";
            this.chkLogVerbose.UseVisualStyleBackColor = true;
            // 
            // chkLogEvents
            // 
            this.chkLogEvents.AutoSize = true;
            this.chkLogEvents.Location = new Point(6, 19);
            this.chkLogEvents.Name = "chkLogEvents";
            this.chkLogEvents.Size = new Size(121, 17);
            this.chkLogEvents.TabIndex = 0;
            this.chkLogEvents.Text = "Log Analysis Events";
            this.chkLogEvents.UseVisualStyleBackColor = true;
            // 
            // btnExport
            // 
            this.btnExport.Location = new Point(284, 4);
            this.btnExport.Name = "btnExport";
            this.btnExport.Size = new Size(28, 28);
            this.btnExport.TabIndex = 1;
            this.btnExport.UseVisualStyleBackColor = true;
            this.btnExport.Click += new EventHandler(this.btnExport_Click);
            // 
            // lnkLogSettings
            // 
            this.lnkLogSettings.Anchor = AnchorStyles.Bottom | AnchorStyles.Left;
            this.lnkLogSettings.AutoSize = true;
            this.lnkLogSettings.Location = new Point(15, 454);
            this.lnkLogSettings.Name = "lnkLogSettings";
            this.lnkLogSettings.Size = new Size(171, 13);
            this.lnkLogSettings.TabIndex = 4;
            this.lnkLogSettings.TabStop = true;
            this.lnkLogSettings.Text = "What are the analysis log settings?";
            this.lnkLogSettings.LinkClicked += new LinkLabelLinkClickedEventHandler(this.lnk_LinkClicked);
            // 
            // toolTip1
            // 
            this.toolTip1.ShowAlways = true;
            // 
            // btnLoadArchive
            // 
            this.btnLoadArchive.Location = new Point(252, 4);
            this.btnLoadArchive.Name = "btnLoadArchive";
            this.btnLoadArchive.Size = new Size(28, 28);
            this.btnLoadArchive.TabIndex = 7;
            this.btnLoadArchive.UseVisualStyleBackColor = true;
            this.btnLoadArchive.Click += new EventHandler(this.btnLoadArchive_Click);
            // 
            // AnalysisLogGrid
            // 
            this.AutoScaleDimensions = new SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.ClientSize = new Size(680, 476);
            this.Controls.Add(this.btnLoadArchive);
            this.Controls.Add(this.lnkLogSettings);
            this.Controls.Add(this.btnExport);
            this.Controls.Add(this.grpSettings);
            this.Controls.Add(this.btnSearch);
            this.Controls.Add(this.lblSearch);
            this.Controls.Add(this.txtSearch);
            this.Controls.Add(this.dgvLog);
            this.MinimumSize = new Size(450, 200);
            this.Name = "AnalysisLogGrid";
            this.Text = "Event Log";
            this.Controls.SetChildIndex(this.pctLogo, 0);
            this.Controls.SetChildIndex(this.btnHelp, 0);
            this.Controls.SetChildIndex(this.dgvLog, 0);
            this.Controls.SetChildIndex(this.txtSearch, 0);
            this.Controls.SetChildIndex(this.lblSearch, 0);
            this.Controls.SetChildIndex(this.btnSearch, 0);
            this.Controls.SetChildIndex(this.grpSettings, 0);
            this.Controls.SetChildIndex(this.btnExport, 0);
            this.Controls.SetChildIndex(this.lnkLogSettings, 0);
            this.Controls.SetChildIndex(this.btnLoadArchive, 0);
            ((ISupportInitialize)(this.pctLogo)).EndInit();
            ((ISupportInitialize)(this.dgvLog)).EndInit();
            this.grpSettings.ResumeLayout(false);
            this.grpSettings.PerformLayout();
            this.ResumeLayout(false);
            this.PerformLayout();
        }

        #endregion
    }
}
