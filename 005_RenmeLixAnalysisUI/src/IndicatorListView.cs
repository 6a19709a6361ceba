/*
 * Shows a dockable table in which each row is an indicator and each column after Name and Units is
 * a displayed scenario. Cells are tinted, icons set and tooltips filled from the analysis alerts,
 * and a row icon blinks when an alert asks for it. LoadState fills _Scenarios (those with
 * DisplayData set) and _Indicators from a saved state dictionary, then ShowColumns and
 * ShowIndicators build the list in that order, because subitems line up with columns by position.
 * Analysis events patch these lists or rebuild the view. Alert events fill _Alerts per scenario,
 * and ShowTabularAlerts paints rows and sets the _Blink counters that the 250 ms timer counts
 * down. The Organize dialog replaces the selection, and SaveState writes it back.
 */
using ESRI.ArcGIS.Geodatabase;
using System;
using System.Collections;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using RenmeLix.Analysis;
using RenmeLix.BasicUI;
using RenmeLix.Utility;

namespace RenmeLix.AnalysisUI
{
    public class IndicatorListView : Form, ICVDockableWindowContent
    {

        /// <summary>
        /// The current analysis. Extension_AnalysisLoaded replaces it and _FormsMgr_AnalysisClosed
        /// sets it to null, and each time its event handlers are moved or removed with it.
        /// </summary>
        private ICVAnalysis _Analysis;
        private ICVFormsManager _FormsMgr;
        private ICVAttribute _Attribute;
        private ICVAssumption _Assumption;
        /// <summary>
        /// Category names restored by LoadState and written by SaveState. In this class they are
        /// only carried between the saved state and the Organize dialog.
        /// </summary>
        private ArrayList _categories;
        private ICVAnalysis Analysis
        {
            get
            {
                return _Analysis;
            }
        }
        /// <summary>
        /// Scenarios shown as columns, in display order. A scenario at position p sits in list
        /// column p + 2, after Name and Units, and in subitem p + 2 of every row.
        /// </summary>
        private ArrayList _Scenarios = ArrayList.Synchronized(new ArrayList());
        /// <summary>
        /// Indicators shown as rows, in the order ShowIndicators adds them. Rows are matched to
        /// indicators by name text, so two indicators with the same name map to the first matching
        /// row.
        /// </summary>
        private ArrayList _Indicators = ArrayList.Synchronized(new ArrayList());
        /// <summary>
        /// Maps each displayed scenario to its AlertStatusCollection. Entries are created the first
        /// time a scenario is painted or receives alerts.
        /// </summary>
        private Hashtable _Alerts = Hashtable.Synchronized(new Hashtable());
        /// <summary>
        /// Per row, the number of icon toggles still to do, indexed by list item index rather than
        /// by _Indicators position. A value of 8 at a 250 ms interval gives about two seconds, four
        /// on/off cycles, ending with the icon shown.
        /// </summary>
        private ArrayList _Blink = ArrayList.Synchronized(new ArrayList());
        /// <summary>
        /// A Forms timer, so Tick runs on the UI thread and may touch list items directly.
        /// </summary>
        private System.Windows.Forms.Timer _BlinkTimer = new System.Windows.Forms.Timer();
        /// <summary>
        /// Kept across header clicks so that SortItems can tell a repeat click on the same column
        /// from a click on a new one.
        /// </summary>
        private ListViewItemSorter _sorter = new ListViewItemSorter(-1, true);

        #region " Windows Form Designer generated code "

        internal Button btnDisplayMode;

        /// <summary>
        /// The display-mode flag last applied by Refresh. It starts false, so Refresh only rebuilds
        /// the rows when the global flag differs from it.
        /// </summary>
        private bool _lastDisplayMode;

        internal Button btnOrganize;
        internal ToolTip AlertTip;
        internal Button btnHelp;
        /// <summary>
        /// Set true around full rebuilds. ShowIndicators reapplies alerts through InitializeAlerts,
        /// and this flag stops that replay from restarting the blink animation.
        /// </summary>
        private bool _ignoreBlink;
        /// <summary>
        /// Takes its analysis from the forms manager. InitializeComponent must run before
        /// Initialize, because Initialize sets images and handlers on the designer controls.
        /// </summary>
        public IndicatorListView(ICVFormsManager formsmgr)
        {
            _Analysis = formsmgr.Analysis;
            _FormsMgr = formsmgr;

            //This call is required by the RenmeLix.AnalysisUI.Windows Form Designer.
            InitializeComponent();

            Initialize();
        }

        //Form overrides dispose to clean up the component list.
        protected override void Dispose(bool disposing)
        {
            // Handlers are detached before the fields are set to null, so that no analysis or
            // manager event reaches a half-torn-down form.
            RemoveEventHandlers();

            _Analysis = null;
            _FormsMgr = null;
            _Assumption = null;
            _Attribute = null;

            // A failure while clearing is logged and does not throw, so disposal of the components
            // still goes ahead.
            try
            {
                _Scenarios.Clear();
                _Indicators.Clear();
            }
            catch (System.Exception ex)
            {
                LogFile.Log("Disposing Indicator Window: " + ex.ToString());
            }

            if (disposing)
            {
                if ((components != null))
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        //Required by the RenmeLix.AnalysisUI.Windows Form Designer
        private System.ComponentModel.IContainer components;
        internal CVListView lstIndicators;
        internal System.Windows.Forms.PictureBox pctLogo;
        internal System.Windows.Forms.ImageList Images;
        internal System.Windows.Forms.Button btnExport;
        internal ToolTip Tips;

        //NOTE: The following procedure is required by the RenmeLix.AnalysisUI.Windows Form Designer
        //It can be modified using the RenmeLix.AnalysisUI.Windows Form Designer.  
        //Do not modify it using the code editor.
        [System.Diagnostics.DebuggerStepThrough()]
        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(IndicatorListView));
            this.lstIndicators = new CVListView();
            this.Images = new System.Windows.Forms.ImageList(this.components);
            this.pctLogo = new System.Windows.Forms.PictureBox();
            this.btnOrganize = new System.Windows.Forms.Button();
            this.AlertTip = new System.Windows.Forms.ToolTip(this.components);
            this.btnExport = new System.Windows.Forms.Button();
            this.btnHelp = new System.Windows.Forms.Button();
            this.Tips = new System.Windows.Forms.ToolTip(this.components);
            this.btnDisplayMode = new System.Windows.Forms.Button();
            ((System.ComponentModel.ISupportInitialize)(this.pctLogo)).BeginInit();
            this.SuspendLayout();
            // 
            // lstIndicators
            // 
            this.lstIndicators.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                        | System.Windows.Forms.AnchorStyles.Left)
                        | System.Windows.Forms.AnchorStyles.Right)));
            this.lstIndicators.FullRowSelect = true;
            this.lstIndicators.GridLines = true;
            this.lstIndicators.Location = new System.Drawing.Point(6, 36);
            this.lstIndicators.MultiSelect = false;
            this.lstIndicators.Name = "lstIndicators";
            this.lstIndicators.Size = new System.Drawing.Size(424, 226);
            this.lstIndicators.SmallImageList = this.Images;
            this.lstIndicators.TabIndex = 2;
            this.lstIndicators.UseCompatibleStateImageBehavior = false;
            this.lstIndicators.UseItemTagForIconTooltip = false;
            this.lstIndicators.View = System.Windows.Forms.View.Details;
            this.lstIndicators.ColumnWidthChanged += new System.Windows.Forms.ColumnWidthChangedEventHandler(this.lstIndicators_ColumnWidthChanged);
            this.lstIndicators.DoubleClick += new System.EventHandler(this.lstIndicators_DoubleClick);
            // 
            // Images
            // 
            this.Images.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("Images.ImageStream")));
            this.Images.TransparentColor = System.Drawing.Color.Transparent;
            this.Images.Images.SetKeyName(0, "");
            this.Images.Images.SetKeyName(1, "");
            // 
            // pctLogo
            // 
            this.pctLogo.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.pctLogo.Image = ((System.Drawing.Image)(resources.GetObject("pctLogo.Image")));
            this.pctLogo.Location = new System.Drawing.Point(404, 0);
            this.pctLogo.Name = "pctLogo";
            this.pctLogo.Size = new System.Drawing.Size(32, 32);
            this.pctLogo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
            this.pctLogo.TabIndex = 3;
            this.pctLogo.TabStop = false;
            // 
            // btnOrganize
            // 
            this.btnOrganize.BackColor = System.Drawing.SystemColors.Control;
            this.btnOrganize.Image = ((System.Drawing.Image)(resources.GetObject("btnOrganize.Image")));
            this.btnOrganize.Location = new System.Drawing.Point(8, 4);
            this.btnOrganize.Name = "btnOrganize";
            this.btnOrganize.Size = new System.Drawing.Size(28, 28);
            this.btnOrganize.TabIndex = 4;
            this.Tips.SetToolTip(this.btnOrganize, "Organize Indicators");
            this.btnOrganize.UseVisualStyleBackColor = false;
            this.btnOrganize.Click += new System.EventHandler(this.btnOrganize_Click);
            // 
            // btnExport
            // 
            this.btnExport.BackColor = System.Drawing.SystemColors.Control;
            this.btnExport.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnExport.Image = ((System.Drawing.Image)(resources.GetObject("btnExport.Image")));
            this.btnExport.Location = new System.Drawing.Point(70, 4);
            this.btnExport.Name = "btnExport";
            this.btnExport.Size = new System.Drawing.Size(28, 28);
            this.btnExport.TabIndex = 117;
            this.Tips.SetToolTip(this.btnExport, "Export Indicator Values");
            this.btnExport.UseVisualStyleBackColor = false;
            this.btnExport.Click += new System.EventHandler(this.btnExport_Click);
            // 
            // btnHelp
            // 
            this.btnHelp.BackColor = System.Drawing.SystemColors.Control;
            this.btnHelp.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
            this.btnHelp.Image = ((System.Drawing.Image)(resources.GetObject("btnHelp.Image")));
            this.btnHelp.Location = new System.Drawing.Point(101, 4);
            this.btnHelp.Name = "btnHelp";
            this.btnHelp.Size = new System.Drawing.Size(28, 28);
            this.btnHelp.TabIndex = 116;
            this.Tips.SetToolTip(this.btnHelp, "Help");
            this.btnHelp.UseVisualStyleBackColor = false;
            this.btnHelp.Click += new System.EventHandler(this.btnHelp_Click);
            // 
            // btnDisplayMode
            // 
            this.btnDisplayMode.BackColor = System.Drawing.SystemColors.Control;
            this.btnDisplayMode.Image = ((System.Drawing.Image)(resources.GetObject("btnDisplayMode.Image")));
            this.btnDisplayMode.Location = new System.Drawing.Point(39, 4);
            this.btnDisplayMode.Name = "btnDisplayMode";
            this.btnDisplayMode.Size = new System.Drawing.Size(28, 28);
            this.btnDisplayMode.TabIndex = 118;
            this.Tips.SetToolTip(this.btnDisplayMode, "Display Mode for Indicators Window");
            this.btnDisplayMode.UseVisualStyleBackColor = false;
            this.btnDisplayMode.Click += new System.EventHandler(this.btnDisplayMode_Click);
            // 
            // IndicatorListView
            // 
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            this.BackColor = System.Drawing.Color.WhiteSmoke;
            this.ClientSize = new System.Drawing.Size(436, 268);
            this.Controls.Add(this.btnDisplayMode);
            this.Controls.Add(this.btnExport);
            this.Controls.Add(this.btnHelp);
            this.Controls.Add(this.btnOrganize);
            this.Controls.Add(this.pctLogo);
            this.Controls.Add(this.lstIndicators);
            this.MinimumSize = new System.Drawing.Size(375, 150);
            this.Name = "IndicatorListView";
            this.Text = "Indicators";
            ((System.ComponentModel.ISupportInitialize)(this.pctLogo)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        //* Initialization

        private void Initialize()
        {
            // Applies resource icons, colours and strings, wires the timer and the manager events,
            // and hooks the analysis if one exists.
            this.SuspendLayout();

            this.Icon = CVResourceLoader.LoadIcon("CV.ico");
            this.BackColor = BackColor = CVResourceLoader.GetColor("formbg");
            this.Text = CVResourceLoader.LoadString("title_indicators");
            btnOrganize.Image = CVResourceLoader.LoadBitmap("Organize-16.gif");
            btnExport.Image = CVResourceLoader.LoadBitmap("ExportIndicator-16.gif");

            // The timer is only configured here. It is started only by
            // _AnalysisEvents_AlertsActivated, and only when a row needs to blink.
            _BlinkTimer.Tick += _BlinkTimer_Tick;
            _BlinkTimer.Interval = 250;
            this.ResumeLayout();

            _FormsMgr.AnalysisClosed += _FormsMgr_AnalysisClosed;
            _FormsMgr.LoadState += _FormsMgr_LoadState;
            _FormsMgr.SaveState += _FormsMgr_SaveState;
            // The extension may be absent. Without it, AnalysisLoaded is never received, and the
            // window keeps the analysis it was built with.
            if (!ReferenceEquals(_FormsMgr.Extension, null))
            {
                _FormsMgr.Extension.AnalysisLoaded += Extension_AnalysisLoaded;
            }

            // Returns at once when there is no analysis. The handlers are attached later by
            // Extension_AnalysisLoaded.
            AddAnalysisEventHandlers();

            lstIndicators.ShowItemToolTips = false;
            lstIndicators.UseItemTagForIconTooltip = true;
            lstIndicators.ColumnClick += lstIndicators_ColumnClick;

            this.InitializeAlerts();

            // In the global display mode, the export and help buttons are hidden from the start.
            // Refresh toggles them for the window-specific mode.
            if (GUIHelper.DisplayMode)
            {
                btnExport.Visible = false;
                btnHelp.Visible = false;
            }

        }

        /// <summary>
        /// Each call adds one more subscription per event, so a caller must pair it with
        /// RemoveAnalysisEventHandlers to avoid handling each event twice.
        /// </summary>
        private void AddAnalysisEventHandlers()
        {
            if (object.ReferenceEquals(_Analysis, null))
                return;

            _Analysis.ComponentAdded += _Analysis_ComponentAdded;
            _Analysis.ComponentChanged += _Analysis_ComponentChanged;
            _Analysis.ComponentRemoved += _Analysis_ComponentRemoved;
            _Analysis.ComponentRenamed += _Analysis_ComponentRenamed;
            _Analysis.ElementValueChanged += _AnalysisEvents_ElementValueChanged;
            _Analysis.AlertsActivated += _AnalysisEvents_AlertsActivated;
            _Analysis.AlertsCleared += _AnalysisEvents_AlertsCleared;
        }

        private void RemoveAnalysisEventHandlers()
        {
            if (!object.ReferenceEquals(_Analysis, null))
            {
                _Analysis.ComponentAdded -= _Analysis_ComponentAdded;
                _Analysis.ComponentChanged -= _Analysis_ComponentChanged;
                _Analysis.ComponentRemoved -= _Analysis_ComponentRemoved;
                _Analysis.ComponentRenamed -= _Analysis_ComponentRenamed;
                _Analysis.ElementValueChanged -= _AnalysisEvents_ElementValueChanged;
                _Analysis.AlertsActivated -= _AnalysisEvents_AlertsActivated;
                _Analysis.AlertsCleared -= _AnalysisEvents_AlertsCleared;
            }
        }

        /// <summary>
        /// Removes the analysis, manager, extension and column-click handlers added by Initialize.
        /// Each group is skipped when its source is null.
        /// </summary>
        private void RemoveEventHandlers()
        {
            RemoveAnalysisEventHandlers();

            if (!object.ReferenceEquals(_FormsMgr, null))
            {
                _FormsMgr.AnalysisClosed -= _FormsMgr_AnalysisClosed;
                _FormsMgr.LoadState -= _FormsMgr_LoadState;
                _FormsMgr.SaveState -= _FormsMgr_SaveState;
                if (!ReferenceEquals(_FormsMgr.Extension, null))
                {
                    _FormsMgr.Extension.AnalysisLoaded -= Extension_AnalysisLoaded;
                }
            }

            lstIndicators.ColumnClick -= lstIndicators_ColumnClick;
        }


        //* Public Properties

        internal ICollection DisplayedIndicators
        {
            // When the window is hidden, its lists may be out of date, so the saved window state
            // is reloaded first. Without saved state, LoadState returns and the current list is
            // returned unchanged.
            get
            {
                if (this.Visible)
                {
                    return _Indicators;
                }
                else
                {
                    LoadState();
                    return _Indicators;
                }
            }
        }

        /// <summary>
        /// Rebuilds every row from scratch. Sort order, per-cell colours and icons are lost, and
        /// InitializeAlerts restores colours and icons at the end.
        /// </summary>
        private void ShowIndicators()
        {
            ListViewItem item = default(ListViewItem);
            /* Build the item for each indicator and add it to the listview.
             */
            lstIndicators.BeginUpdate();
            lstIndicators.Items.Clear();
            // The font is reset to 8.25 pt of the current family, then enlarged again only in the
            // window display mode. Toggling the mode back off therefore returns to the normal
            // size.
            FontFamily family = new FontFamily(lstIndicators.Font.Name);
            lstIndicators.Font = new Font(family, Convert.ToSingle(8.25));
            if (GUIHelper.IndicatorWindowDisplayMode)
            {
                GUIHelper.SetDisplayModeFont(lstIndicators);
            }
            lock (_Indicators.SyncRoot)
            {
                foreach (ICVIndicator indicator in _Indicators)
                {
                    item = lstIndicators.Items.Add(indicator.Name);
                    SetItem(item, indicator);
                }
            }
            // _Blink is reset to one zero per row, so it stays index-aligned with the recreated
            // items and the timer tick can read _Blink[i] for each row.
            lock (_Blink.SyncRoot)
            {
                _Blink.Clear();
                while (_Blink.Count < _Indicators.Count)
                {
                    //Initialize our counters so we don't blink unless the indicator is in alert.
                    _Blink.Add(0);
                }
            }
            lstIndicators.EndUpdate();
            this.InitializeAlerts();
        }

        /// <summary>
        /// Updates one row in place. An indicator whose name matches no row is ignored.
        /// </summary>
        private void ShowIndicator(ICVIndicator ind)
        {
            int i = 0;
            ListViewItem item = null;

            i = this.FindListViewItemIndex(ind);
            if (i >= 0)
            {
                item = lstIndicators.Items[i];
                this.SetItem(item, ind);
            }
        }

        /// <summary>
        /// Rewrites the name, units and one value per scenario, in _Scenarios order. This must
        /// match the column order that ShowColumns builds, or values land under the wrong headings.
        /// </summary>
        private void SetItem(ListViewItem item, ICVIndicator indicator)
        {

            item.SubItems.Clear();

            item.Text = indicator.Name;
            item.SubItems.Add(indicator.Units);

            lock (_Scenarios.SyncRoot)
            {
                foreach (ICVScenario scenario in _Scenarios)
                {
                    item.SubItems.Add(GUIHelper.GetValue(indicator, scenario));
                }
            }
        }

        /// <summary>
        /// A linear scan comparing the row text with the indicator name. It returns the first
        /// match, or -1 if none. Because the index is a list position, it reflects the current sort
        /// order.
        /// </summary>
        private int FindListViewItemIndex(ICVIndicator indicator)
        {
            int index = -1;
            foreach (ListViewItem item in this.lstIndicators.Items)
            {
                if (item.Text == indicator.Name)
                {
                    index = item.Index;
                    break;
                }
            }
            return index;
        }

        /// <summary>
        /// The reverse mapping, from a row back to its position in _Indicators. It is needed
        /// because sorting the list changes the row order but not the order of _Indicators.
        /// </summary>
        private int FindIndicatorIndex(ListViewItem lstItem)
        {
            int index = -1;
            for (int indx = 0; indx < _Indicators.Count; indx++)
            {
                if (((ICVIndicator)_Indicators[indx]).Name == lstItem.Text)
                {
                    index = indx;
                    break;
                }
            }
            return index;
        }

        private void RemoveColumn(int iCol)
        {
            lstIndicators.Columns.RemoveAt(iCol);
        }

        // Show all scenarios as columns in the CVListView
        private void ShowColumns()
        {
            SizeF sf = default(SizeF);
            int width = 0;

            lstIndicators.BeginUpdate();
            Graphics g = lstIndicators.CreateGraphics();
            lstIndicators.Columns.Clear();
            lstIndicators.Columns.Add("Indicator", GUIHelper.IndicatorColumnWidth, HorizontalAlignment.Left);
            lstIndicators.Columns.Add("Units", GUIHelper.UnitsColumnWidth, HorizontalAlignment.Left);

            lock (_Scenarios.SyncRoot)
            {
                foreach (ICVScenario scenario in _Scenarios)
                {
                    sf = g.MeasureString(scenario.Name, lstIndicators.Font);
                    if (sf.Width < 100)
                    {
                        width = 100;
                    }
                    else
                    {
                        width = Convert.ToInt32(sf.Width);
                    }
                    lstIndicators.Columns.Add(scenario.Name, width, HorizontalAlignment.Left);
                }
            }
            lstIndicators.EndUpdate();
        }

        private void LayoutControls()
        {
            this.SuspendLayout();
            this.ResumeLayout();
        }

        //**********************
        private void LoadState()
        {
            LoadState(null);
        }

        /// <summary>
        /// With a null state, the window state stored for this form name and analysis is used. If
        /// there is still none, the lists and view are left as they are.
        /// </summary>
        private void LoadState(IDictionary state)
        {
            if (state == null && !object.ReferenceEquals(this.Analysis, null))
            {
                state = GUIHelper.LoadWindowState(this.Name, this.Analysis);
            }
            if (state == null)
            {
                return;
            }

            int Cnt = 0;
            int i = 0;
            ICVIndicator indicator = null;

            // The scenario columns do not come from the state. They are rebuilt from every
            // analysis scenario with DisplayData set, in analysis order.
            _Scenarios.Clear();
            foreach (ICVScenario scen in this.Analysis.Scenarios)
            {
                if (scen.DisplayData)
                {
                    _Scenarios.Add(scen);
                }
            }

            _Indicators.Clear();
            // With no IndicatorCount saved, every analysis indicator is shown. Otherwise, names
            // are read from keys Indicator0 up to Indicator(Count-1), and a name that fails to
            // resolve is skipped without error.
            if (state["IndicatorCount"] == null)
            {
                _Indicators.AddRange(this.Analysis.Indicators);
            }
            else
            {
                Cnt = Convert.ToInt32(state["IndicatorCount"]);
                for (i = 0; i <= Cnt - 1; i++)
                {
                    try
                    {
                        indicator = this.Analysis.Indicators[Convert.ToString(state["Indicator" + i.ToString()])];
                        //Synchronization issue - ArcFM does get us (in rare cases)
                        if (indicator != null)
                        {
                            _Indicators.Add(indicator);
                        }
                    }
                    catch 
                    {
                    }
                }
            }
            //* Get the categories
            object oCategories = state["Category"];
            // Accepts both a list of categories and a single value, which is wrapped in a one-item
            // list. When the key is missing, _categories keeps its previous value.
            if (oCategories != null)
            {
                if (oCategories.GetType().Equals(typeof(ArrayList)))
                {
                    //existing, save format
                    _categories = (ArrayList)oCategories;
                }
                else
                {
                    //initial save format only allowed one.
                    _categories = new ArrayList();
                    _categories.Add(Convert.ToString(oCategories));
                }
            }

            //* Get the layer and attribute name
            if (state["AttributeLayer"] != null & state["AttributeName"] != null)
            {
                // Both names are needed to find the attribute. A lookup that throws is swallowed,
                // and _Attribute then keeps its previous value, as it also does when either key is
                // absent.
                try
                {
                    _Attribute = this.Analysis.Layers[Convert.ToString(state["AttributeLayer"])].Attributes[Convert.ToString(state["AttributeName"])];
                }
                catch 
                {
                }
            }

            //* Get the assumption name
            if (state["AssumptionName"] != null)
            {
                try
                {
                    _Assumption = this.Analysis.Assumptions[Convert.ToString(state["AssumptionName"])];
                }
                catch 
                {
                }
            }

            // Columns are built first so that the subitems written by ShowIndicators line up with
            // them.
            this.ShowColumns();
            this.ShowIndicators();

        }

        private void SaveState()
        {
            SaveState(null);
        }

        /// <summary>
        /// With a null state, the stored window state is loaded, updated and written back at the
        /// end. When a dictionary is passed in, the caller is responsible for persisting it.
        /// </summary>
        private void SaveState(IDictionary state)
        {
            bool Save = false;

            if (state == null && !object.ReferenceEquals(this.Analysis, null))
            {
                state = GUIHelper.LoadWindowState(this.Name, this.Analysis);
                Save = true;
            }
            if (state == null)
            {
                return;
            }

            int Cnt = 0;
            GUIHelper.SaveWindowPos(this, state);

            //* Remove previous indicators
            Cnt = 0;
            // Removes Indicator0, Indicator1 and so on until the first missing key. Keys left by a
            // longer earlier list are cleared: with five saved and three now shown, keys 0 to 4
            // are removed and keys 0 to 2 are rewritten.
            bool Continue = true;
            string IndKey = "";
            while (Continue)
            {
                try
                {
                    IndKey = "Indicator" + Cnt.ToString();
                    if (state.Contains(IndKey))
                    {
                        state.Remove(IndKey);
                    }
                    else
                    {
                        Continue = false;
                    }
                    Cnt++;
                }
                catch (System.Exception)
                {
                    break;
                }
            }


            //* Save current indicators
            int i = 0;
            // The count and the names are written under the list lock, so they describe the same
            // snapshot of _Indicators.
            lock (_Indicators.SyncRoot)
            {
                state["IndicatorCount"] = _Indicators.Count;
                for (i = 0; i <= _Indicators.Count - 1; i++)
                {
                    state["Indicator" + i.ToString()] = ((ICVIndicator)_Indicators[i]).Name;
                }
            }

            //* Save the categories
            if (_categories != null && _categories.Count > 0)
            {
                state["Category"] = _categories;
            }
            else
            {
                state.Remove("Category");
            }

            //* Save Assumption if present
            if (_Assumption != null)
            {
                state["AssumptionName"] = _Assumption.Name;
            }
            else
            {
                state.Remove("AssumptionName");
            }

            //* Save Attribute if present
            if (_Attribute != null)
            {
                state["AttributeLayer"] = _Attribute.Layer.Name;
                state["AttributeName"] = _Attribute.Name;
            }
            else
            {
                state.Remove("AttributeLayer");
                state.Remove("AttributeName");
            }

            //* If we are dealing with our internal state and it has changed, save 
            //  it.
            if (Save)
            {
                GUIHelper.SaveWindowState(this.Name, this.Analysis, state);
            }
            // The analysis is marked dirty whenever there is one, even when the state belongs to
            // the caller.
            if (!object.ReferenceEquals(this.Analysis, null))
            {
                this.Analysis.Dirty = true;
            }
        }


        /// <summary>
        /// Opens the indicator details modally over the application window.
        /// </summary>
        private void ShowIndicatorInfo(ICVIndicator ind)
        {
            IndicatorInfo info = new IndicatorInfo(ind, _FormsMgr);

            info.ShowDialog(_FormsMgr.AppWindow);
        }

        /// <summary>
        /// If the window is hidden, the saved state is loaded first, so the dialog starts from the
        /// persisted selection rather than an outdated list.
        /// </summary>
        internal void Organize()
        {
            if (!this.Visible)
            {
                this.LoadState();
            }

            OrganizeIndicators form = null;
            // If the dialog cannot be built, the error is shown and the rest of the method is
            // skipped.
            try
            {
                form = new OrganizeIndicators(Analysis);
            }
            catch (System.Exception ex)
            {
                form = null;
                CVError.ShowError(this, "Error initializing Organize Indicators form", ex);
            }

            if (form != null)
            {
                if (_categories != null && _categories.Count > 0)
                {
                    // The dialog receives a copy of the categories, so cancelling it cannot change
                    // _categories.
                    form.Categories = new ArrayList(_categories);
                } 
                if (_Assumption != null)
                {
                    form.Assumption = _Assumption;
                }
                if (_Attribute != null)
                {
                    form.Attribute = _Attribute;
                }
                form.Indicators = _Indicators;

                DialogResult result = form.ShowDialog(_FormsMgr.AppWindow);
                if (result == DialogResult.OK)
                {
                    //* Reset the list view
                    lstIndicators.ListViewItemSorter = null;
                    lstIndicators.Sorting = SortOrder.None;
                    _Indicators.Clear();
                    _Indicators.AddRange(form.Indicators);
                    _categories = (ArrayList)form.Categories;
                    _Attribute = form.Attribute;
                    _Assumption = form.Assumption;
                    // Alerts replayed by this rebuild must not start blinking, so blinking is
                    // suppressed until ShowIndicators returns.
                    _ignoreBlink = true;
                    ShowColumns();
                    ShowIndicators();
                    _ignoreBlink = false;
                    // the user's choice persists
                    SaveState();
                }

                form.Dispose();
            }
        }

        /// <summary>
        /// Writes the shown indicators to a CSV file that the user picks, starting in the analysis
        /// folder. With no indicators shown, only an information message appears.
        /// </summary>
        private void Export()
        {

            SaveFileDialog saveFile = new SaveFileDialog();
            StreamWriter output = null;


            if (_Indicators.Count == 0)
            {
                RenmeLix.BasicUI.MessageBox.Show(this, "You must be viewing at least one indicator to export.",
                    "Export Indicator Values", System.Windows.Forms.MessageBoxButtons.OK,
                    System.Windows.Forms.MessageBoxIcon.Information,
                    System.Windows.Forms.MessageBoxDefaultButton.Button1,
                    null, 400, true);
            }
            else
            {
                saveFile.FileName = "Indicators.csv";
                saveFile.InitialDirectory = Analysis.Path;
                saveFile.Filter = "Comma-delimited text file (*.csv)|*.csv";
                saveFile.FilterIndex = 0;
                saveFile.ShowHelp = false;
                saveFile.OverwritePrompt = true;
                if (saveFile.ShowDialog(_FormsMgr.AppWindow) == DialogResult.OK)
                {
                    try
                    {
                        // FileMode.Create replaces an existing file. The dialog has already asked
                        // before overwriting it.
                        output = new StreamWriter(new FileStream(saveFile.FileName, FileMode.Create));

                        Analysis.ExportDelimited(output, _Indicators);
                    }
                    catch (System.Exception)
                    {
                        RenmeLix.BasicUI.MessageBox.Show(this, "Unable to open output file '" + saveFile.FileName + "'",
                            "Export Indicator Vales", System.Windows.Forms.MessageBoxButtons.OK,
                            System.Windows.Forms.MessageBoxIcon.Warning,
                            System.Windows.Forms.MessageBoxDefaultButton.Button1,
                            null, 400, true);
                    }
                    finally
                    {
                        // The writer is flushed and closed on both success and failure, but only
                        // if the file was opened.
                        if (output != null)
                        {
                            output.Flush();
                            output.Close();
                        }
                    }
                }
            }
        }

        /// <summary>
        /// This is no longer synchronized, as Analysis no longer creates new alerts as the scenario changes.
        /// </summary>
        private void InitializeAlerts()
        {
            if (_Scenarios == null)
                return;

            foreach (ICVScenario scenario in _Scenarios)
            {
                try
                {
                    ArrayList activeAlerts = new ArrayList();
                    ArrayList inactiveAlerts = new ArrayList();
                    foreach (ICVAlert alert in _Analysis.Alerts)
                    {
                        if (alert.AlertOn && alert.GetIsActive(scenario))
                            activeAlerts.Add(alert);
                        else
                            inactiveAlerts.Add(alert);
                    }
                    if (activeAlerts.Count > 0 || inactiveAlerts.Count > 0)
                        _AnalysisEvents_AlertsActivated(activeAlerts, inactiveAlerts, scenario);
                }
                catch (Exception)
                { }
            }
        }

        private bool ShowTabularAlerts()
        {
            return ShowTabularAlerts(_Indicators);
        }
        /// <summary>
        /// For each shown indicator, clears the icon, tag, tooltip and blink counter, then
        /// reapplies that indicator's alert statuses scenario by scenario. It returns true if any
        /// row was given a blink count, which tells the caller to start the timer.
        /// </summary>
        private bool ShowTabularAlerts(ArrayList indicators)
        {

            string alert;
            int itemIndex;
            ListViewItem item;
            bool blink = false;
            bool blinkDuration;

            foreach (ICVIndicator indicator in indicators)
            {
                itemIndex = FindListViewItemIndex((ICVIndicator)indicator);
                if (itemIndex != -1)
                {
                    //* Get scenario sub col
                    item = (ListViewItem)lstIndicators.Items[itemIndex];
                    item.ImageIndex = -1;
                    item.Tag = "";
                    item.ToolTipText = "";
                    // _Blink can be shorter than the list, for example before ShowIndicators has
                    // sized it, so the reset is skipped for rows it does not cover.
                    if (_Blink.Count >= (itemIndex + 1))
                        _Blink[itemIndex] = 0;
                    foreach (ICVScenario scenario in _Scenarios)
                    {
                        int col = _Scenarios.IndexOf(scenario);
                        alert = "";
                        // A scenario seen for the first time gets an empty collection here, so the
                        // lookups below never work on null.
                        if (_Alerts[scenario] == null)
                            _Alerts[scenario] = new AlertStatusCollection(scenario);
                        AlertStatusCollection stati = ((AlertStatusCollection)_Alerts[scenario]).GetByLinkedElement(indicator);
                        AlertStatusCollection currentAlerts = stati.ActiveAlerts;

                        // Any inactive status resets the cell to white first, so a cell whose
                        // alerts cleared loses its colour. An active status below can then tint it
                        // again. A cell with no statuses for this indicator keeps its colour.
                        if (stati.InactiveAlerts.Count > 0)
                            item.SubItems[col + 2].BackColor = Color.White;

                        if (currentAlerts.Count > 0)
                        {
                            item.ImageIndex = 1; //show alert icon
                            blinkDuration = false;
                            foreach (AlertStatus status in currentAlerts)
                            {
                                // With several active alerts, the last one that has colour
                                // switched on decides the cell colour.
                                if (status.SourceAlert.ColorOn)
                                    item.SubItems[col + 2].BackColor = status.SourceAlert.Color;
                                // The first message is prefixed with the scenario name, and later
                                // ones are added on new lines. Two alerts in one scenario give
                                // "Name:", then the first message, then the second.
                                if (alert == null || alert == "")
                                    alert = scenario.Name + ":" + Environment.NewLine + status.SourceAlert.UserMessage;
                                else
                                    alert = alert + Environment.NewLine + status.SourceAlert.UserMessage;
                                if (status.Blink == true)
                                    blinkDuration = true;
                            }
                            //* Blink the indicator if not already blinking
                            if (blinkDuration && !_ignoreBlink)
                            {
                                blink = true;
                                while (_Blink.Count <= itemIndex)
                                {
                                    _Blink.Add(0);
                                }
                                _Blink[itemIndex] = 8;
                            }

                            // The tag gathers messages across all scenarios, separated by new
                            // lines, and becomes the tooltip text below.
                            if (alert != null && alert.Length > 0)
                            {
                                if (Convert.ToString(item.Tag) == "")
                                {
                                    item.Tag = alert;
                                }
                                else
                                {
                                    item.Tag = Convert.ToString(item.Tag) + Environment.NewLine + alert;
                                }
                            }
                        }
                    }
                    if (!string.IsNullOrEmpty(item.Tag.ToString()))
                        item.ToolTipText = item.Tag.ToString();
                }
            }
            return blink;
        }

        /// <summary>
        /// Clicking the column already sorted toggles the direction, and clicking a different
        /// column sorts it ascending. The sorter keeps its column after Organize detaches it, so
        /// the first click on that same column afterwards toggles the direction.
        /// </summary>
        private void SortItems(int columnIndex)
        {
            bool ascending = true;

            lstIndicators.BeginUpdate();

            if (_sorter.SubItem == columnIndex)
            {
                // already sorting on this column, so toggle direction
                _sorter.Ascending = !(_sorter.Ascending);
            }
            else
            {
                _sorter.SubItem = columnIndex;
                _sorter.Ascending = ascending;
            }

            // The sorter is attached only when none is set, which happens on the first click and
            // after Organize has reset sorting.
            if (lstIndicators.ListViewItemSorter == null)
            {
                lstIndicators.ListViewItemSorter = _sorter;
                lstIndicators.Sorting = SortOrder.Ascending;
            }

            lstIndicators.Sort();

            lstIndicators.EndUpdate();
        }


        //* Event Handlers

        protected override void OnResize(System.EventArgs e)
        {
            this.LayoutControls();
            base.OnResize(e);
        }

        protected override void OnLoad(System.EventArgs e)
        {
            // Loads the saved window state before the form is first shown, so the list is filled
            // from the persisted selection.
            this.LoadState();
            base.OnLoad(e);
        }

        protected override void OnClosing(System.ComponentModel.CancelEventArgs e)
        {
            // Closing clears the global window display-mode flag, so the next window opens in
            // normal mode.
            GUIHelper.IndicatorWindowDisplayMode = false;
            base.OnClosing(e);
        }

        public override void Refresh()
        {
            base.Refresh();

            // The rows are rebuilt only when the display-mode flag has changed since the last
            // Refresh, because that is when the font and the button visibility must change.
            if (!object.ReferenceEquals(_Analysis, null) && _lastDisplayMode != GUIHelper.IndicatorWindowDisplayMode)
            {
                _lastDisplayMode = GUIHelper.IndicatorWindowDisplayMode;
                btnExport.Visible = !GUIHelper.IndicatorWindowDisplayMode; ;
                btnHelp.Visible = !GUIHelper.IndicatorWindowDisplayMode; ;

                ShowIndicators();
            }
        }

        private void lstIndicators_DoubleClick(object sender, EventArgs e)
        {
            // The selected row is mapped back to _Indicators by name, because after sorting, row
            // positions no longer match list positions.
            if (lstIndicators.SelectedIndices.Count > 0)
            {
                int indx = FindIndicatorIndex(lstIndicators.Items[lstIndicators.SelectedIndices[0]]);
                if (indx >= 0)
                    ShowIndicatorInfo((ICVIndicator)_Indicators[indx]);
            }
        }
        private void btnOrganize_Click(object sender, System.EventArgs e)
        {
            this.Organize();
        }

        /// <summary>
        /// Toggles the alert icon of each row whose counter is above zero, decrements the counter,
        /// and redraws only that row. When no row had a counter left on this tick, the timer stops.
        /// </summary>
        private void _BlinkTimer_Tick(object sender, EventArgs e)
        {
            int i = 0;
            int intBlink = 0;
            ListViewItem item = null;
            bool cancel = true;

            for (i = 0; i <= lstIndicators.Items.Count - 1; i++)
            {
                // Relies on _Blink having at least one entry per row, which ShowIndicators
                // ensures.
                intBlink = Convert.ToInt32(_Blink[i]);
                if (intBlink > 0)
                {
                    item = lstIndicators.Items[i];
                    if (item.ImageIndex == -1)
                    {
                        item.ImageIndex = 1;
                    }
                    else
                    {
                        item.ImageIndex = -1;
                    }
                    intBlink -= 1;
                    _Blink[i] = intBlink;
                    cancel = false;
                    lstIndicators.RedrawItems(i, i, false);
                }
            }
            if (cancel)
            {
                _BlinkTimer.Stop();
            }
        }


        private void btnHelp_Click(object sender, System.EventArgs e)
        {
            RenmeLix.Utility.CVHtmlHelper.DisplayTopic(112);
        }

        private void btnExport_Click(object sender, System.EventArgs e)
        {
            this.Export();
        }

        /// <summary>
        /// Flips the shared display-mode flag. Refresh then sees the change and rebuilds the rows
        /// with the new font.
        /// </summary>
        private void btnDisplayMode_Click(object sender, System.EventArgs e)
        {
            if (!GUIHelper.IndicatorWindowDisplayMode)
            {
                GUIHelper.IndicatorWindowDisplayMode = true;
            }
            else
            {
                GUIHelper.IndicatorWindowDisplayMode = false;
            }
            Refresh();
        }

        private void lstIndicators_ColumnClick(object sender, ColumnClickEventArgs e)
        {
            SortItems(e.Column);
        }

        /// <summary>
        /// Only the Indicator and Units widths are remembered, for ShowColumns to reuse. Scenario
        /// column widths are recalculated from their names on every rebuild.
        /// </summary>
        private void lstIndicators_ColumnWidthChanged(object sender, ColumnWidthChangedEventArgs e)
        {
            if (e.ColumnIndex == 0)
            {
                GUIHelper.IndicatorColumnWidth = lstIndicators.Columns[e.ColumnIndex].Width;
            }
            else if (e.ColumnIndex == 1)
            {
                GUIHelper.UnitsColumnWidth = this.lstIndicators.Columns[e.ColumnIndex].Width;
            }
        }

        private void _Analysis_ComponentAdded(object sender, ComponentEventArgs e)
        {
            // A new indicator is appended as the last row, and the whole list is rebuilt without
            // starting blinks.
            if (e.ComponentType == ecv_ComponentType.Indicator)
            {
                _Indicators.Add(e.Component);
                _ignoreBlink = true;
                ShowIndicators();
                _ignoreBlink = false;
            }
            else if (e.ComponentType == ecv_ComponentType.Scenario)
            {
                // A new scenario becomes the last column, and the rows are rebuilt so that each
                // one gets a value for it.
                _Scenarios.Add(e.Component);
                ShowColumns();
                _ignoreBlink = true;
                ShowIndicators();
                _ignoreBlink = false;
            }
        }

        private void _Analysis_ComponentChanged(object sender, ComponentEventArgs e)
        {
            if (e.ComponentType == ecv_ComponentType.Indicator)
            {
                if (_Indicators.Contains(e.Component))
                {
                    ShowIndicator(e.Indicator);
                }
            }
            else if (e.ComponentType == ecv_ComponentType.Scenario)
            {
                // Brings the shown columns in line with the scenario's DisplayData flag and its
                // position in the analysis.
                ICVScenario scenario = e.Scenario;
                bool bShow = false;
                int iNewPos = this.Analysis.Scenarios.IndexOf(scenario);

                if (scenario.DisplayData)
                {
                    if (!_Scenarios.Contains(scenario))
                    {
                        // The position in the analysis is clamped to the end of the shown list.
                        // For example, analysis index 5 with 3 scenarios shown inserts at position
                        // 3.
                        if (iNewPos > _Scenarios.Count)
                            iNewPos = _Scenarios.Count;
                        lock (_Scenarios)
                        {
                            _Scenarios.Insert(iNewPos, scenario);
                        }
                        bShow = true;
                    }
                    else if (iNewPos != _Scenarios.IndexOf(scenario))
                    {
                        // When moving a scenario that is already shown, the position is clamped to
                        // the last slot, because the list is one shorter while the scenario is
                        // taken out.
                        if (iNewPos > _Scenarios.Count - 1)
                            iNewPos = _Scenarios.Count - 1;
                        lock (_Scenarios)
                        {
                            _Scenarios.Remove(scenario);
                            _Scenarios.Insert(iNewPos, scenario);
                        }
                        bShow = true;
                    }
                    if (bShow)
                    {
                        ShowColumns();
                        _ignoreBlink = true;
                        ShowIndicators();
                        _ignoreBlink = false;
                        return;
                    }
                }
                else
                {
                    // A hidden scenario's column is removed first, while IndexOf can still find it
                    // in _Scenarios. Only then is the scenario removed from the list.
                    if (_Scenarios.Contains(scenario))
                    {
                        // NOTE: +2 for Name and Units
                        this.RemoveColumn(_Scenarios.IndexOf(scenario) + 2);
                        lock (_Scenarios)
                        {
                            _Scenarios.Remove(scenario);
                        }
                    }
                }
            }
        }

        private void _Analysis_ComponentRemoved(object sender, ComponentEventArgs e)
        {
            if (e.ComponentType == ecv_ComponentType.Indicator)
            {
                if (_Indicators.Contains(e.Component))
                {
                    _Indicators.Remove(e.Component);
                    _ignoreBlink = true;
                    ShowIndicators();
                    _ignoreBlink = false;
                }
            }
            else if (e.ComponentType == ecv_ComponentType.Scenario)
            {
                // The column must go before the scenario leaves _Scenarios, because its index is
                // read from that list.
                if (_Scenarios.Contains(e.Component))
                {
                    // NOTE: +2 for Name and Units
                    this.RemoveColumn(_Scenarios.IndexOf(e.Component) + 2);
                    _Scenarios.Remove(e.Component);
                }
            }
            else if (e.ComponentType == ecv_ComponentType.Alert)
            {
                // A deleted alert is marked inactive in every scenario that tracks it, and the
                // rows are repainted only if at least one scenario did.
                bool bChanged = false;
                foreach (ICVScenario scenario in _Scenarios)
                {
                    AlertStatusCollection stati = _Alerts[scenario] as AlertStatusCollection;
                    if (stati != null && stati.ContainsAlert(e.Alert))
                    {
                        stati[e.Alert].AlertIsActive = false;
                        bChanged = true;
                    }
                }
                if (bChanged)
                    ShowTabularAlerts();
            }
        }

        private void _Analysis_ComponentRenamed(object sender, ComponentRenamedEventArgs e)
        {
            if (e.ComponentType == ecv_ComponentType.Indicator)
            {
                if (_Indicators.Contains(e.Component))
                {
                    ShowIndicator(e.Indicator);
                }
            }
            else if (e.ComponentType == ecv_ComponentType.Scenario)
            {
                // Only the header text changes. The column position is unaffected, because the
                // scenario's place in _Scenarios is unchanged.
                if (_Scenarios.Contains(e.Component))
                {
                    // NOTE: +2 for Name and Units
                    this.lstIndicators.Columns[_Scenarios.IndexOf(e.Component) + 2].Text = e.Component.Name;
                }
            }
        }

        //**************
        private void _AnalysisEvents_ElementValueChanged(ICVElement element, ICVScenario Scenario)
        {
            // Ignores elements that are not shown as rows. Otherwise, only that one row's values
            // are rewritten.
            if (_Indicators.Contains(element))
            {
                ShowIndicator((ICVIndicator)element);
            }
        }

        private void Extension_AnalysisLoaded(object sender, AnalysisEventArgs e)
        {
            // The handlers move from the old analysis to the new one before its saved state is
            // loaded, so the old analysis can no longer update this window.
            RemoveAnalysisEventHandlers();
            _Analysis = e.Analysis;
            AddAnalysisEventHandlers();

            this.LoadState();
        }

        private void _FormsMgr_AnalysisClosed(object sender)
        {
            // NOTE: Not sure if this step is needed, but it's being cautious.
            try
            {
                // The lists are emptied and the analysis released, so later events and state saves
                // do not refer to the closed analysis.
                _Scenarios.Clear();
                _Indicators.Clear();
            }
            catch (System.Exception)
            {
            }

            RemoveAnalysisEventHandlers();

            _Analysis = null;
        }

        private void _FormsMgr_LoadState(IDictionary state)
        {
            // The manager's state holds one sub-dictionary per window, keyed by form name. With no
            // entry for this window, nothing is loaded.
            if (state[this.Name] != null)
            {
                LoadState(((IDictionary)state[this.Name]));
            }
        }

        private void _FormsMgr_SaveState(IDictionary state)
        {
            // Creates this window's entry when it is missing. Because a dictionary is passed in,
            // SaveState only fills it and leaves writing it out to the manager.
            if (state[this.Name] == null)
            {
                state[this.Name] = new System.Collections.Specialized.ListDictionary();
            }
            SaveState((IDictionary)state[Name]);
        }

        private void _AnalysisEvents_AlertsActivated(ArrayList activeAlerts, ArrayList inactiveAlerts, ICVScenario scenario)
        {
            AlertStatusCollection stati = null;
            AlertStatus status = null;

            lock (_Alerts.SyncRoot)
            {
                // Alerts for scenarios without a column are ignored, because there is no cell in
                // which to show them.
                if (_Scenarios.Contains(scenario))
                {
                    if (_Alerts[scenario] == null)
                        _Alerts[scenario] = new AlertStatusCollection(scenario);
                    stati = (AlertStatusCollection)_Alerts[scenario];
                    ArrayList orphanedStati = new ArrayList();
                    // Statuses whose source alert is gone are dropped, and every blink flag is
                    // cleared, so only the active alerts in this call can cause blinking.
                    foreach (AlertStatus orphan in stati)
                    {
                        if (orphan.SourceAlert == null)
                            orphanedStati.Add(orphan);

                        orphan.Blink = false;
                    }
                    foreach (AlertStatus orphan in orphanedStati)
                    {
                        stati.Remove(orphan);
                    }
                    
                    // Let's get through all the inactive ones, then process all the active ones last.  This way, regardless
                    // of order received, the active alerts will override indicators that are in the inactive list in the
                    // same scenario.
                    foreach (ICVAlert alert in inactiveAlerts)
                    {
                        // Inactive alerts are recorded only when linked to an indicator. Active
                        // ones are recorded whatever their link type.
                        if (alert.LinkType == ecv_ComponentType.Indicator)
                        {
                            status = stati[alert];
                            if (status == null)
                            {
                                status = new AlertStatus(alert, scenario);
                                stati.Add(status);
                            }
                            status.AlertIsActive = false;
                        }
                    }
                    foreach (ICVAlert alert in activeAlerts)
                    {
                        status = stati[alert];
                        if (status == null)
                        {
                            status = new AlertStatus(alert, scenario);
                            stati.Add(status);
                        }
                        status.AlertIsActive = true;
                        status.Blink = true;
                    }

                    // The list is repainted, and the timer is started only if a row now needs to
                    // blink and no rebuild is under way.
                    bool blink = ShowTabularAlerts();
                    this.lstIndicators.Refresh();
                    if (blink && !this._ignoreBlink)
                        _BlinkTimer.Start();
                }
            }
        }

        private void _AnalysisEvents_AlertsCleared(ICVScenario scenario)
        {
            // A clear is treated as an activation in which every analysis alert is inactive for
            // this scenario. This resets the cells and icons through the same path.
            ArrayList inactiveAlerts = ArrayList.Synchronized(new ArrayList(Analysis.Alerts));
            _AnalysisEvents_AlertsActivated(new ArrayList(), inactiveAlerts, scenario);
        }

        #region ICVDockableWindowContent Members

        public ecv_Form CVFormType
        {
            get { return ecv_Form.Indicators; }
        }

        /// <summary>
        /// The state is saved when the parent window hides, so that a later LoadState while the
        /// window is hidden reads the current selection.
        /// </summary>
        public void ParentVisibilityChanged(bool visible)
        {
            if (!visible)
            {
                SaveState();
            }
        }

        #endregion
    }
}
