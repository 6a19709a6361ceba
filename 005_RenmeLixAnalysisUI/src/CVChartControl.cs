/*
 * Hosts a Windows Forms DataVisualization chart that draws an analysis chart model (ICVChart) and
 * keeps it in step with its analysis. The public constructor chains to the private one.
 * InitializeComponent creates the timers and the options menu, and Initialize builds the chart,
 * chart area, axis settings and title and wires the menu. The public constructor then subscribes
 * to analysis events, gathers alerts and draws the chart. Property setters such as ChartMode and
 * Scenario clear the shown flag and redraw values, alerts and lines. The Show*OnChart methods
 * change the model and raise ComponentChanged on the analysis. CalculateYAxis derives the Y range
 * from item values, targets, lines, strips and stored previous values.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;
using ESRI.ArcGIS.Geodatabase;
using RenmeLix.Analysis;
using RenmeLix.BasicUI;
using RenmeLix.Utility;
using System.IO;
using System.Data;
using ESRI.ArcGIS.Display;
using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.CatalogUI;
using System.Windows.Forms.DataVisualization.Charting;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using MessageBoxButtons = System.Windows.Forms.MessageBoxButtons;
using MessageBoxIcon = System.Windows.Forms.MessageBoxIcon;

namespace RenmeLix.AnalysisUI
{
    /// <summary>
    /// Chart control to display charts and graphs in a form.  This currently uses the MSChart control.  Since
    /// chart functionality is not expected to change significantly, none of the current interfaces utilize
    /// this control in the event the MSChart control is replaced by a new chart control with different capabilities.
    /// </summary>
    public partial class CVChartControl : System.Windows.Forms.UserControl
    {

        private System.Windows.Forms.DataVisualization.Charting.Chart _fxChart;
        private System.Windows.Forms.DataVisualization.Charting.ChartArea _chartArea;
        /// <summary>
        /// Per-item information list, wrapped by ArrayList.Synchronized so that single calls on it
        /// are thread-safe.
        /// </summary>
        private System.Collections.ArrayList _itemsInfo = System.Collections.ArrayList.Synchronized(new ArrayList());
        private System.Collections.ArrayList _Elements = System.Collections.ArrayList.Synchronized(new ArrayList());
        private System.Collections.ArrayList _Scenarios = System.Collections.ArrayList.Synchronized(new ArrayList());
        private bool _bNewWindow;
        private int _iHeight;
        private int _iLabelMargin;
        /// <summary>
        /// Upper bound for line marker size, in pixels.
        /// </summary>
        private int _maxLineMarkerSize = 10;
        private bool _bAllowInteraction = true;
        private bool _bIgnoreResize;
        private bool _bRedrawTargetLines;
        /// <summary>
        /// Scenario selected for the single-scenario modes; CalculateYAxis also reads the chart's
        /// lines and strips against it.
        /// </summary>
        private RenmeLix.Analysis.ICVScenario _Scenario;
        private RenmeLix.Analysis.ICVChart _Chart;
        private RenmeLix.Analysis.ecv_ChartMode _ChartMode;
        private RenmeLix.Analysis.ICVElement _selChartElement;
        /// <summary>
        /// Series and point indexes, kept with the selected element.
        /// </summary>
        private int _iSeries;
        private int _iPoint;

        private RenmeLix.Analysis.ICVScenario _ChangedScenario;
        private RenmeLix.Analysis.ICVElement _ChangedElement;
        private System.Windows.Forms.ToolTip Tips = new ToolTip();
        /// <summary>
        /// True once values have been drawn. The ChartMode, Scenario, Chart and Scenarios setters
        /// reset it, and CalculateYAxis reads it when deciding whether to include previous values.
        /// </summary>
        private bool _bShown;
        private System.ComponentModel.IContainer components;
        private bool _bPrevValues = true;
        private bool _bHasAssumptions;
        private bool _bNewScenarioActive;

        /// <summary>
        /// When true, each series is a scenario and each point is a chart item. When false, each
        /// series is an item and each point is a scenario; GetTargetString maps indexes by this
        /// flag.
        /// </summary>
        private bool _bSeriesIsScenario;

        /// <summary>
        /// Eight fixed colours, filled in by Initialize.
        /// </summary>
        private ArrayList _ScenarioColors = new ArrayList();
        private bool _bResizeText;

        private RenmeLix.Analysis.ICVFormsManager _FormsMgr;
        private bool _bIgnoreNewScenario;
        /// <summary>
        /// Earlier plotted values, as an ArrayList of ArrayLists of numbers, which CalculateYAxis
        /// includes in the Y range.
        /// </summary>
        private ArrayList _PrevValues = new ArrayList();

        private RenmeLix.Analysis.ICVScenario _ActiveScenario;
        /// <summary>
        /// Ensures StorePrevValues runs at most once per CalculateYAxis pass; that method clears it
        /// at the end.
        /// </summary>
        private bool _bPrevValuesStored;
        /// <summary>
        /// Shared by all instances and incremented by each Initialize, so every control gets a
        /// distinct Name.
        /// </summary>
        static int _iChartCount;
        private bool _bNewChartWindow;

        private bool _RefreshAfterUpdates;

        internal System.Windows.Forms.Timer DisplayTimer;
        internal System.Windows.Forms.Timer ResizeTimer;

        private Collection<Annotation> _TargetLines = new Collection<Annotation>();
        private Collection<Annotation> _AlertX = new Collection<Annotation>();

        /// <summary>
        /// Maps a scenario to its AlertStatusCollection, as the Alerts and InnactiveAlerts getters
        /// read it; InitializeAlerts skips classifying a scenario that already has an entry.
        /// </summary>
        private System.Collections.Hashtable _Alerts = System.Collections.Hashtable.Synchronized(new Hashtable());
        private short _iVolume;
        private CVChartOptionsMenu mnuOptions;
        private int _originalPtCount;
        private ICVAnalysis _Analysis;

        /// <summary>
        /// Alpha for series colours when the chart is 3D; the public constructor picks this or 255
        /// (opaque) for _transp.
        /// </summary>
        private int _3DTransp = 200;
        private int _stripTransp = 150;
        private int _transp;
        /// <summary>
        /// Range marker colour: black at alpha 175 of 255.
        /// </summary>
        private Color _rangeMarkerColor = Color.FromArgb(175, Color.Black);
        private RenmeLix.BasicUI.CVColorScheme _colorScheme;

        /// <summary>
        /// Tag and name given to chart elements so they can be found again in the chart's
        /// collections.
        /// </summary>
        private string _titleTag = "chartTitle";
        private string _subtitleTag = "chartSubtitle";
        private string _chartTag = "chartArea";

        /// <summary>
        /// Constructor that uses CVChart as basis of chart to represent.
        /// </summary>
        /// <param name="chart"></param>
        private CVChartControl(RenmeLix.Analysis.ICVChart chart) 
        {
            // The components must exist before Initialize runs, because Initialize configures and
            // wires mnuOptions.
            InitializeComponent();
            Initialize(chart);
        }

        protected override void Dispose( bool disposing )
        {
            // Unsubscribing must come before the references below are nulled, because each Remove
            // method returns early when its target is null and would then leave the handlers
            // attached.
            RemoveAnalysisHandlers();
            RemoveChartCtrlHandlers();
            RemoveOptionsMenuHandlers();

            _Analysis = null;

            _Chart = null;
            _ChangedElement = null;
            _ChangedScenario = null;
            _Scenario = null; ;
            if (null != _Elements)
            {
                _Elements.Clear();
                _Elements = null;
            }
            if( disposing )
            {
                if( components != null )
                    components.Dispose();
            }
            base.Dispose( disposing );
        }

        #region Component Designer generated code
        
        // <summary>
        // Required method for Designer support - do not modify
        // the contents of this method with the code editor.
        // </summary>
        private void InitializeComponent()
        {
            
            this.components = new System.ComponentModel.Container();
            DisplayTimer = new Timer(components);
            ResizeTimer = new Timer(components);
            mnuOptions = new CVChartOptionsMenu();
            SuspendLayout();
            // 
            // ResizeTimer
            // 
            DisplayTimer .Tick +=  new EventHandler(DisplayTimer_Tick);
            ResizeTimer.Interval = 20;
            // 
            // mnuOptions
            // 
            this.mnuOptions.Name = "mnuOptions"; 
            this.mnuOptions.ShowCheckMargin = true;
            this.mnuOptions.ShowImageMargin = false;
            this.mnuOptions.Size = new System.Drawing.Size(242, 308);
            // 
            // CVChartControl
            // 
            this.Name = "CVChartControl";
            this.Size = new System.Drawing.Size(150, 140);
            ResumeLayout(false);

        }
        #endregion

        /// <summary>
        /// Constructor that contains the chart to represent and a forms manager, which is initialized
        /// by the appropriate forms UI manager.  This is the preferred constructor.
        /// </summary>
        /// <param name="chart">Chart being represented.</param>
        /// <param name="formsmgr">Forms manager.</param>
        public CVChartControl(RenmeLix.Analysis.ICVChart chart, RenmeLix.Analysis.ICVFormsManager formsmgr) : this (chart)
        {
            _FormsMgr = formsmgr;
            _Analysis = chart.Analysis;

            // Opaque (255) for 2D charts and _3DTransp (200) for 3D charts.
            _transp = (chart.Chart3D) ? _3DTransp : 255;

            // Subscribed only here, not in Initialize, so only instances built through this
            // constructor follow analysis events.
            AddAnalysisHandlers();
            InitializeAlerts();

            // Drawing comes last, after the forms manager, transparency and alerts are set.
            ShowChart();

        }

        /// <summary>
        /// Initialization method.
        /// </summary>
        /// <param name="chart">Chart to initialize.</param>
        private void Initialize (RenmeLix.Analysis.ICVChart chart)
        {
            _Chart = chart;
            _Analysis = chart.Analysis;
            // Copies the analysis scenarios into a thread-safe list, so later changes to the
            // analysis collection do not alter this list.
            _Scenarios = ArrayList.Synchronized(new ArrayList(this.Analysis.Scenarios));
            this.Volume = 90;

            //Initialize the chart control
            this.SuspendLayout();
            this.Name = "CVChartControl" + _iChartCount.ToString();
            // Each control is named by the count before the increment: the first is
            // CVChartControl0, the next CVChartControl1.
            _iChartCount++;

            _ScenarioColors.AddRange(new Color[] { Color.Red, Color.Green, Color.Blue, Color.Yellow,
                Color.Pink, Color.LightGreen, Color.LightBlue, Color.Goldenrod});

            try
            {

                //add the chartctrl to the graph control and set properties
                RemoveChartCtrlHandlers();
                _fxChart = new System.Windows.Forms.DataVisualization.Charting.Chart();
                _fxChart.Name = chart.Name;

                _chartArea = new System.Windows.Forms.DataVisualization.Charting.ChartArea(chart.Name);

                _chartArea.AxisX.MajorGrid.Enabled = _Chart.XShowGrid;
                _chartArea.AxisY.MajorGrid.Enabled = _Chart.YShowGrid;
                _chartArea.AxisX.MajorGrid.LineColor = System.Drawing.Color.LightGray;
                _chartArea.AxisY.MajorGrid.LineColor = System.Drawing.Color.LightGray;

                // An interval of 1 puts a label on every X category; the auto-fit styles then
                // resize, stagger, rotate or wrap labels so they fit.
                _chartArea.AxisX.Interval = 1;
                _chartArea.AxisX.IsLabelAutoFit = true;
                _chartArea.AxisX.LabelAutoFitStyle = LabelAutoFitStyles.IncreaseFont | LabelAutoFitStyles.DecreaseFont |
                    LabelAutoFitStyles.StaggeredLabels | LabelAutoFitStyles.LabelsAngleStep30 | LabelAutoFitStyles.WordWrap;

                // With a fixed Y size the model's bounds and step are applied. Otherwise both
                // bounds are NaN, which the chart library treats as automatic axis bounds.
                if (!_Chart.AutoYSize)
                {
                    SetMax(_Chart.YMax);
                    SetMin(_Chart.YMin);
                    SetStep(_Chart.YStep, 10);
                }
                else
                {
                    SetMax(double.NaN);
                    SetMin(double.NaN);
                }

                _fxChart.ChartAreas.Add (_chartArea);


                AddChartCtrlHandlers();


                // Starts with an empty annotation list and re-adds the stored alert markers.
                _fxChart.Annotations.Clear();

                if (null != _AlertX)
                {
                    foreach(Annotation a in _AlertX)
                    {
                        _fxChart.Annotations.Add(a);
                    }
                }

                InitializeColorScheme();
            }
            catch (Exception ex)
            {
                RenmeLix.BasicUI.MessageBox.Show(this, "Error creating chart", "Error", MessageBoxButtons.OK, 
                    MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, ex.Message + Environment.NewLine + ex.StackTrace, 400);
                // On failure the control keeps no title, docked chart or options menu wiring,
                // because everything below is skipped.
                return;
            }


			// A title is added only for a non-empty model title; its tag and name let it be found
			// later.
			if (_Chart.Title != "")
			{
                System.Windows.Forms.DataVisualization.Charting.Title t = _fxChart.Titles.Add(_Chart.Title);
                t.Tag = this._titleTag;
                t.Name = this._titleTag;
			}


            _fxChart.AllowDrop = false;
            _fxChart.Dock = DockStyle.Fill;


            this.Controls.Add (_fxChart );

            // The menu is set up for a single chart, so the expand, collapse and close-full-screen
            // items are hidden.
            mnuOptions.CheckPropertiesOnClick(false);
            mnuOptions.SetMenuItemVisibility(ecv_ChartOptionsMenuItems.ExpandAll,false);
            mnuOptions.SetMenuItemVisibility(ecv_ChartOptionsMenuItems.CollapseAll, false);
            mnuOptions.MultipleCharts = false;
            mnuOptions.SetMenuItemVisibility(ecv_ChartOptionsMenuItems.CloseFullScreen, false);

            AddOptionsMenuHandlers();

            this.ResumeLayout();

            this.Text = "Chart";
            // Marks target lines for redrawing on the next draw.
            _bRedrawTargetLines = true;
        }
        /// <summary>
        /// Every subscription here must have a matching removal in RemoveAnalysisHandlers, or
        /// Dispose leaves this control referenced by the analysis.
        /// </summary>
        private void AddAnalysisHandlers()
        {
            if (null == _Analysis)
                return;

            _Analysis.AlertsCleared += this._AnalysisEvents_ClearAlerts;
            _Analysis.AlertsActivated += this._AnalysisEvents_AlertsActivated;
            _Analysis.ElementValueChanged += this._AnalysisEvents_ElementValueChanged;
            _Analysis.AfterUpdates += this._Analysis_AfterUpdates;

            _Analysis.ComponentAdded += this._Analysis_ComponentAdded;
            _Analysis.ComponentChanged += this._Analysis_ComponentChanged;
            _Analysis.ComponentRemoved += this._Analysis_ComponentRemoved;

            _Analysis.ActiveMapChanged += this._AnalysisEvents_ActiveMapChanged;
            _Analysis.AnalysisClosed += this._AppMan_AnalysisClosed;

            _Analysis.BeforeUpdates += this._AnalysisEvents_BeforeUpdates;
            _Analysis.ComponentRenamed += this._Analysis_ComponentRenamed;
            
            _Analysis.AfterAttributeUpdates += this._Analysis_AfterAttributeUpdates;
        }

        /// <summary>
        /// Kept paired with RemoveChartCtrlHandlers, so that Initialize can detach before replacing
        /// the chart.
        /// </summary>
        private void AddChartCtrlHandlers()
        {
            if (null == _fxChart)
                return;
            _fxChart.MouseUp += this._ChartCtrl_MouseUp;
            _fxChart.MouseDown += this._ChartCtrl_MouseDown;
            _fxChart.MouseDoubleClick += this._ChartCtrl_DoubleClick;
            _fxChart.DragDrop += this._ChartCtrl_DragDrop;
            _fxChart.DragEnter += this._ChartCtrl_DragEnter;
            _fxChart.DragLeave += this._ChartCtrl_DragLeave;
            _fxChart.DragOver += this._ChartCtrl_DragOver;
            _fxChart.SizeChanged += this._ChartCtrl_SizeChanged;
        }
        private void AddOptionsMenuHandlers()
        {
            if (null == mnuOptions)
                return;
            mnuOptions.Opening += this.mnuOptions_Opening;
            mnuOptions.OptionItemClicked += this.mnuOptions_OptionItemClicked;
        }

        private void RemoveOptionsMenuHandlers()
        {
            if (null == mnuOptions)
                return;
            mnuOptions.Opening -= this.mnuOptions_Opening;
            mnuOptions.OptionItemClicked -= this.mnuOptions_OptionItemClicked;
        }

        private void RemoveAnalysisHandlers()
        {
            if (null == _Analysis)
                return;
            _Analysis.AlertsCleared -= this._AnalysisEvents_ClearAlerts;
            _Analysis.AlertsActivated -= this._AnalysisEvents_AlertsActivated;
            _Analysis.ElementValueChanged -= this._AnalysisEvents_ElementValueChanged;
            _Analysis.AfterUpdates -= this._Analysis_AfterUpdates;

            _Analysis.ComponentAdded -= this._Analysis_ComponentAdded;
            _Analysis.ComponentChanged -= this._Analysis_ComponentChanged;
            _Analysis.ComponentRemoved -= this._Analysis_ComponentRemoved;

            _Analysis.ActiveMapChanged -= this._AnalysisEvents_ActiveMapChanged;
            _Analysis.AnalysisClosed -= this._AppMan_AnalysisClosed;

            _Analysis.BeforeUpdates -= this._AnalysisEvents_BeforeUpdates;
            _Analysis.ComponentRenamed -= this._Analysis_ComponentRenamed;
            
            _Analysis.AfterAttributeUpdates -= this._Analysis_AfterAttributeUpdates;
        }
        private void RemoveChartCtrlHandlers()
        {
            if (null == _fxChart)
                return;

            _fxChart.MouseDown -= this._ChartCtrl_MouseDown;
            _fxChart.MouseUp -= this._ChartCtrl_MouseUp;
            _fxChart.MouseDoubleClick -= this._ChartCtrl_DoubleClick;
            _fxChart.DragDrop -= this._ChartCtrl_DragDrop;
            _fxChart.DragEnter -= this._ChartCtrl_DragEnter;
            _fxChart.DragLeave -= this._ChartCtrl_DragLeave;
            _fxChart.DragOver -= this._ChartCtrl_DragOver;
            _fxChart.SizeChanged -= this._ChartCtrl_SizeChanged;
        }

        private void InitializeAlerts()
        {
            // With no scenarios there is nothing to classify, and the existing alert annotations
            // are left as they are.
            if (_Scenarios == null || _Scenarios.Count == 0)
                return;

            // Clears the drawn alert markers, which are rebuilt for each eligible scenario below.
            ClearAlertAnnotations();

            foreach (ICVScenario scenario in _Scenarios)
            {
                // By Item and by Scenario alerts are gathered for every scenario. In the
                // other modes only scenarios flagged DisplayData are included.
                if (scenario.DisplayData || _ChartMode == ecv_ChartMode.AllByItem || _ChartMode == ecv_ChartMode.AllByScenario)
                {

                    // A scenario with no entry yet has every analysis alert split into active
                    // (switched on and active for that scenario) and inactive. A scenario that
                    // already has an entry is just redrawn by ShowAlerts.
                    if (!_Alerts.ContainsKey(scenario))
                    {
                        try
                        {
                            System.Collections.ArrayList activealerts = new ArrayList();
                            System.Collections.ArrayList innactivealerts = new ArrayList();

                            foreach (ICVAlert alert in _Analysis.Alerts)
                            {
                                if (alert.AlertOn && alert.GetIsActive(scenario))
                                    activealerts.Add(alert);
                                else
                                    innactivealerts.Add(alert);
                            }

                            // Every alert lands in one of the two lists, so this holds exactly
                            // when the analysis has at least one alert.
                            if (activealerts.Count > 0 || innactivealerts.Count > 0)
                                _AnalysisEvents_AlertsActivated(activealerts, innactivealerts, scenario);
                        }
                        catch (Exception)
                        {
                            // A failure while classifying one scenario skips only that scenario.
                            continue;
                        }
                    }
                    else
                    {
                        ShowAlerts(scenario);
                    }
                }
            }
        }
        public override System.Drawing.Color BackColor
        {
            get
            {
                // Forwards to the hosted chart, so the control's own background is never set.
                return _fxChart.BackColor;
            }
            set
            {
                _fxChart.BackColor = value;
            }
        }
        private RenmeLix.Analysis.ICVAnalysis Analysis
        {
            get { return _Analysis; }
        }

        public RenmeLix.Analysis.ecv_ChartMode ChartMode
        {
            get { return _ChartMode; }
            set {
                    // The order is values, then alerts, then lines, and clearing _bShown first
                    // forces a full redraw. The Scenario setter follows the same order.
                    _ChartMode = value;
                    _bShown = false;
                    ShowValues();
                    InitializeAlerts();
                    ShowLines();
			}
        }
        public bool AllowInteraction
        {
            get { return _bAllowInteraction; }
            set { _bAllowInteraction = value; }
        }
        public RenmeLix.Analysis.ICVScenario Scenario
        {
            get { return this._Scenario; }
            set
            {
                this._Scenario = value;
                this._bShown = false;
                ShowValues();
                InitializeAlerts();
                this.ShowLines();
            }
        }
        public System.Collections.ArrayList Elements
        {
            get 
            {
                return _Elements;
            }
            set 
            {
                // Unlike ChartMode and Scenario, this keeps _bShown and does not redraw lines.
                _Elements = value;
                ShowValues();
                InitializeAlerts();
            }
        }
        public RenmeLix.Analysis.ICVChart Chart
        {
            get { return _Chart; }
            set 
            { 
                // Alerts are rebuilt before ShowChart draws the new model.
                _Chart = value;

                InitializeAlerts();
                this._bShown = false;
                ShowChart();
            }
        }
        public System.Windows.Forms.DataVisualization.Charting.Chart ChartControl
        {
            get { return _fxChart; }
        }
        public System.Windows.Forms.DataVisualization.Charting.ChartArea ChartArea
        {
            get { return _chartArea; }
        }
        public bool AutoResizeText
        {
            get { return _bResizeText; }
            set
            {
                _bResizeText = value;
            }
        }
        public ICollection Scenarios
        {
            get
            {
                return  this._Scenarios;
            }
            set
            {
                // Copies the given collection; nothing is redrawn until a later draw, which sees
                // _bShown false.
                _Scenarios = new ArrayList(value);
                this._bShown = false;
            }
        }
        
        public bool ShowPreviousValues
        {
            get { return _bPrevValues; }
            set {
                _bPrevValues = value;

                // Redraws only when the chart is already drawn; before that, the flag just takes
                // effect on the first draw.
                if (_bPrevValues)
                {
                    if (this._bShown)
                        ShowPrevValues();
                }
                else
                {
                    if (this._bShown)
                        ShowValues();
                }
            }
        }

        public bool IgnoreNewScenario
        {
            get { return this._bIgnoreNewScenario; }
            set { _bIgnoreNewScenario = value; }
        }
        private RenmeLix.Analysis.ICVScenario ActiveScenario
        {
            get
            {
                // Recomputed on every read: the scenario named by the active map, or the base
                // scenario otherwise. The as cast yields null if the found object is not an
                // ICVScenario.
                if (this.Analysis.ActiveMapIsScenario)
                    this._ActiveScenario = this.Analysis.Scenarios[this.Analysis.ActiveMapName] as RenmeLix.Analysis.ICVScenario;
                else
                    this._ActiveScenario = this.Analysis.Scenarios.BaseScenario as RenmeLix.Analysis.ICVScenario;
                    
                return _ActiveScenario;
            }
        }

        public bool NewChartWindow
        {
            get { return _bNewChartWindow; }
            set { _bNewChartWindow = value; }
        }
        public ArrayList PreviousValues
        {
            get { return _PrevValues; }
            set { _PrevValues = value; }
        }

        public ArrayList Alerts
        {
            //returns the active alerts of the session
            get
            {
                // Gathers the source alerts that are active in any scenario. Contains removes
                // duplicates, so an alert active in two scenarios appears once.
                ArrayList alerts = new ArrayList();
                foreach (AlertStatusCollection asc in this._Alerts.Values)
                {
                    foreach (AlertStatus s in asc.ActiveAlerts)
                    {
                        if (!alerts.Contains(s.SourceAlert))
                            alerts.Add(s.SourceAlert);
                    }
                }
                return alerts;
            }
        }

        public ArrayList InnactiveAlerts
        {
            //returns the inactive alerts of the session
            get
            {
                // Built the same way as Alerts. An alert active in one scenario and inactive in
                // another appears in both lists.
                ArrayList alerts = new ArrayList();
                foreach (AlertStatusCollection asc in this._Alerts.Values)
                {
                    foreach (AlertStatus s in asc.InactiveAlerts)
                    {
                        if (!alerts.Contains(s.SourceAlert))
                            alerts.Add(s.SourceAlert);
                    }
                }
                return alerts;
            }
        }

        public bool ChartHasAssumptions
        {
            get { return _bHasAssumptions; }
        }

        public string GetTargetString(int iSeries, int iPoint)
        {
            RenmeLix.Analysis.ICVChartItem chartItem = null;
            ArrayList items = new ArrayList(this._Chart.Items);
            RenmeLix.Analysis.ICVScenario prevScenario = null;
            double dTarget = 0;
            string sTarget = null;

            try
            {
                // Returns "NONE" without error when no scenario is selected or the mode is None.
                if (this._Scenario == null || this._ChartMode == ecv_ChartMode.None)
                    return "NONE";

                prevScenario = this._Scenario;

                // Series are items: iSeries picks the item, with a range check. Series are
                // scenarios: in the three All modes iSeries picks the scenario, and otherwise the
                // selected scenario stays.
                if (!this._bSeriesIsScenario)
                {
                    if (items.Count > iSeries)
                        chartItem = (RenmeLix.Analysis.ICVChartItem)items[iSeries];
                }
                else
                {
                    if (this._ChartMode == ecv_ChartMode.AllBySelectedScenario |
                        this._ChartMode == ecv_ChartMode.AllByScenario | this._ChartMode == ecv_ChartMode.AllByItem)
                        prevScenario = GetScenarioItem(iSeries);
                }


                // The point index takes the other role. For example, with series as scenarios in
                // AllByItem mode, iSeries 1 and iPoint 3 give scenario GetScenarioItem(1) and item
                // items[3]. This lookup has no range check, so a bad index goes to the outer
                // handler, which reports it and returns null.
                if (this._bSeriesIsScenario)
                    chartItem = (RenmeLix.Analysis.ICVChartItem)items[iPoint];
                else if (this._ChartMode == ecv_ChartMode.AllBySelectedScenario |
                    this._ChartMode == ecv_ChartMode.AllByScenario | this._ChartMode == ecv_ChartMode.AllByItem)
                    prevScenario = GetScenarioItem(iPoint);

                // The target is shown in the target element's format when there is one. Otherwise
                // FormatNumber uses regional decimal digits, a leading zero, a minus sign rather
                // than parentheses, and digit grouping.
                if (null != chartItem && chartItem.HasTarget)
                {
                    dTarget = chartItem.GetTargetScenarioValue(prevScenario);
                    try
                    {
                        if (null != chartItem.TargetElement)
                            sTarget = GUIHelper.MakeValueString(dTarget, chartItem.TargetElement);
                        else
                            sTarget = Microsoft.VisualBasic.Strings.FormatNumber(dTarget, -1, Microsoft.VisualBasic.TriState.True, Microsoft.VisualBasic.TriState.False, Microsoft.VisualBasic.TriState.True);
                    }
                    catch (System.Exception)
                    {
                        // A target value that cannot be formatted is shown as "0".
                        sTarget = "0";
                    }
                }
                else
                    sTarget = "NONE";
            }
            catch (Exception ex)
            {
                RenmeLix.BasicUI.CVError.ShowError(this, CVResourceLoader.LoadString("err_GetTargetString"), ex);
            }
            return sTarget;
        }
        private short Volume
        {
            get { return this._iVolume; }
            set
            {
                this._iVolume = value;
            }
        }

        public void ShowValuesOnChart(bool visible)
        {
            if (this._Chart.AllowShowValues)
            {
                // Showing values sets the level to 90. Hiding sets 80 only when the first series
                // is pie, doughnut or stacked column; that series must exist.
                if (visible)
                    this.Volume = 90;
                else
                {
                    if (this._fxChart.Series[0].ChartType == SeriesChartType.Pie ||
                        this._fxChart.Series[0].ChartType == SeriesChartType.Doughnut ||
                        this._fxChart.Series[0].ChartType == SeriesChartType.StackedColumn)
                        this.Volume = 80;
                }

                // The model changes, and ComponentChanged is raised, only when the value differs.
                // That event also reaches this control's own _Analysis_ComponentChanged handler.
                if (this._Chart.ShowValues != visible)
                {
                    this._Chart.ShowValues = visible;
                    _Analysis.RaiseComponentChanged(new ComponentEventArgs(_Chart));
                }
            }
        }

        public void ShowLegendOnChart(bool visible)
        {
            if (this._Chart.ShowLegend != visible)
            {
                this._Chart.ShowLegend = visible;
                _Analysis.RaiseComponentChanged(new ComponentEventArgs(_Chart));
            }
        }

        public void ShowChartIn3D(bool visible)
        {
            if (this._Chart.Chart3D != visible)
            {
                // Unlike the other Show methods, this also switches the chart area directly, and
                // turning 3D on clears the previous values.
                this._chartArea.Area3DStyle.Enable3D = visible;
                this._Chart.Chart3D = visible;

                if (visible)
                    ClearPreviousValues();
                _Analysis.RaiseComponentChanged(new ComponentEventArgs(_Chart));
            }
        }

        public void ShowVerticalLabelsOnChart(bool visible)
        {
            if (this._Chart.VerticalLabels != visible)
            {
                this._Chart.VerticalLabels = visible;
                _Analysis.RaiseComponentChanged(new ComponentEventArgs(_Chart));
            }
        }
        public void ShowOutsideLabelsOnChart(bool visible)
        {
            if (_Chart.OutsideLabels != visible)
            {
                _Chart.OutsideLabels = visible;
                _Analysis.RaiseComponentChanged(new ComponentEventArgs(_Chart));
            }
        }

        public void ShowRangeMarkersOnChart(bool visible)
        {
            if (this._Chart.RangeMarkers != visible)
            {
                this._Chart.RangeMarkers = visible;
                _Analysis.RaiseComponentChanged(new ComponentEventArgs(_Chart));
            }
        }

        /// <summary>
        /// Calculates the min and max field for the Y Axis.
        /// </summary>   
        public void CalculateYAxis(RenmeLix.Analysis.ICVScenario scenario)
        {
            // No element is passed, so no previous values are stored during this pass.
            CalculateYAxis(scenario, (ICVElement)null); // forces reevaluation of YAxis settings  
        }
        public void CalculateYAxis()
        {
            CalculateYAxis(null, (ICVElement)null); // forces reevaluation of YAxis settings  
        }

        /// <summary>
        /// Calculates the min and max field for the Y Axis.
        /// </summary>   
        public void CalculateYAxis(RenmeLix.Analysis.ICVScenario scenario, RenmeLix.Analysis.ICVElement element)
        {
            try
            {
                if (null == _Chart)
                    return;

                // Seeds are deliberately crossed: dMin starts at YMax and tracks the running
                // maximum, and dMax starts at YMin and tracks the running minimum. The result
                // therefore always spans the configured bounds. For example, YMin 0, YMax 100 and
                // values 20 to 150 give a range of 0 to 150.
                double dblMin = 0, dblMax = 0, dTempMax, dTempMin;
                double dMin = _Chart.YMax;
                double dMax = _Chart.YMin;

                // An unset bound is seeded with the opposite extreme, so the first value replaces
                // it.
                if (double.IsNaN(dMin)) { dMin = double.MinValue; }
                if (double.IsNaN(dMax)) { dMax = double.MaxValue; }

                // Rebuilt from the analysis when the Scenarios list has been cleared.
                if (_Scenarios == null)
                    _Scenarios = ArrayList.Synchronized(new ArrayList(this.Analysis.Scenarios));

                foreach (RenmeLix.Analysis.ICVScenario s in _Scenarios)
                {
                    // C# binds | tighter than && and || looser. By Selected Scenario therefore
                    // needs DisplayData, by Item and by Scenario take every scenario, and the
                    // single-scenario modes take just the selected scenario.
                    if (_ChartMode == ecv_ChartMode.AllBySelectedScenario
                        && s.DisplayData || _ChartMode == ecv_ChartMode.AllByItem | _ChartMode == ecv_ChartMode.AllByScenario |
                        ((_ChartMode == ecv_ChartMode.ActiveScenario | _ChartMode == ecv_ChartMode.Scenario) && _Scenario == s))
                    {
                        foreach (RenmeLix.Analysis.ICVChartItem chartItem in _Chart.Items)
                        {
                            // An item without an element counts as 0 for its error bar below.
                            dblMax = 0;
                            if (null != chartItem.Element)
                            {
                                dblMax = chartItem.Element.GetValue(s).AsNumber();
                                // Infinite or NaN values count as 0 and so still pull the range
                                // toward zero.
                                if (Double.IsInfinity(dblMax) || Double.IsNaN(dblMax)) { dblMax = 0; }
                                if (dMin < dblMax) { dMin = dblMax;  }
                                if (dMax > dblMax) { dMax = dblMax;  }

                                // Stores the old values once, when the changed element is charted
                                // here.
                                if ((null != element && (chartItem.Element == element)) && (!this._bPrevValuesStored))
                                {
                                    double dblOldMin = 0, dblOldMax = 0;
                                    StorePrevValues(ref dblOldMin, ref dblOldMax);
                                    this._bPrevValuesStored = true;
                                }
                            }
                            if (chartItem.HasTarget)
                            {
                                dblMin = chartItem.GetTargetScenarioValue(s);
                                // A line target widens the range by its own value. Any other
                                // target is an error bar of the absolute target around the item
                                // value, used only when ValidateErrorBarValue accepts it. For
                                // example, value 40 with target -5 covers 35 to 45.
                                if (chartItem.TargetType == ecv_ChartItemTarget.ItemLine)
                                {
                                    if (dMin < dblMin) { dMin = dblMin; }
                                    if (dMax > dblMin) { dMax = dblMin; }
                                }
                                else
                                {
                                    dblMin = Math.Abs(dblMin);
                                    if (ValidateErrorBarValue(dblMin))
                                    {
                                        dMin = Math.Max(dMin, dblMax + dblMin);
                                        dMax = Math.Min(dMax, dblMax - dblMin);
                                    }
                                }
                            }
                        }
                    }
                }

                // Lines and strips count only for the selected scenario; a line's value comes from
                // its element when it has one and is otherwise fixed.
                if (null != _Scenario)
                {
                    foreach (RenmeLix.Analysis.ICVChartLine line in _Chart.Lines)
                    {
                        if (null != line.Element)
                            dblMin = line.Element.GetValue(this._Scenario).AsNumber();
                        else
                            dblMin = line.Value;
                        if (Double.IsInfinity(dblMin) || Double.IsNaN(dblMin)) { dblMin = 0; }
                        if (dMin < dblMin) { dMin = dblMin; }
                        if (dMax > dblMin) { dMax = dblMin; }
                    }
					foreach (ICVChartStrip strip in _Chart.Strips)
					{
						foreach (ICVChartPositionValue v in strip.Values)
						{
							dblMin = v.GetScenarioValue(this._Scenario);
							if (dMin < dblMin) { dMin = dblMin; }
							if (dMax > dblMin) { dMax = dblMin; }
						}
					}
                }

                if (null != _PrevValues && _PrevValues.Count > 0)
                {
                    // Previous values count on the first draw, or whenever they are being shown.
                    if (!_bShown || _bPrevValues)
                    {
                        for (int c = 0; c < _PrevValues.Count; c++)
                        {
                            for (int c1 = 0; c1 < ((ArrayList)_PrevValues[c]).Count; c1++)
                            {
                                dblMin = System.Convert.ToDouble(((ArrayList)_PrevValues[c])[c1]);

                                if (dMin < dblMin) { dMin = dblMin; }
                                if (dMax > dblMin) { dMax = dblMin; }
                            }
                        }
                    }
                }

                // Passes the lowest value first, then the highest.
                ScaleYAxis(dMax, dMin);
                // Reset only after a successful pass; if an exception is reported above, the flag
                // stays set.
                this._bPrevValuesStored = false;
            }
            catch (Exception ex)
            {
                RenmeLix.BasicUI.CVError.ShowError(this, CVResourceLoader.LoadString("err_CVChartControl_CalculateYAxis"), ex);
            }
        }

        public System.Drawing.Bitmap CreateBitmap()
        {
            // The image is saved as BMP into memory. It is then copied into a second Bitmap
            // because a GDI+ bitmap loaded from a stream needs that stream for its lifetime; the
            // copy lets the stream and source be released. The caller owns the returned bitmap.
            MemoryStream stream = new MemoryStream();
            this._fxChart.SaveImage(stream, ChartImageFormat.Bmp);
            stream.Seek(0, SeekOrigin.Begin);
            System.Drawing.Bitmap bitmap;
            using (System.Drawing.Bitmap source = new Bitmap(stream))
            {
                bitmap = new Bitmap(source);
            }
            stream.Close();

            return bitmap;
        }

        public void RefreshChart()
        {
            // Redraws only the values; it does not rebuild alerts, lines or the Y axis.
            this.ShowValues();
        }
    }
}
