/*
 * Holds the state and controls of a WinForms dialog that edits an analysis chart. It keeps a
 * scratch Chart with one ChartArea, a reference to the chart being edited, and the forms manager
 * and analysis that chart comes from. Designer controls for the general, data, axes, annotation
 * and target tabs sit alongside selection indexes and lists of items and lines. The constructor
 * builds the scratch chart before InitializeComponent and Initialize run. Dispose detaches the
 * scratch chart's mouse handler and drops the references before disposing the designer container.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;
using System.Windows.Forms.DataVisualization.Charting;
using RenmeLix.Analysis;
using RenmeLix.Utility;
using RenmeLix.ExcelUtil;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;
using RenmeLix.License;

namespace RenmeLix.AnalysisUI
{
    //in order to handle WinForms issues with auto-sizing of charts, we keep a Chart object in this form and
    //work on that copy, then update the passed in Chart object.
    public partial class EditChart : System.Windows.Forms.Form
    {

        //object variables
        private System.Windows.Forms.DataVisualization.Charting.Chart _TempChart;
        /// <summary>
        /// The only chart area of _TempChart, created and added in the constructor and cleared to
        /// null in Dispose.
        /// </summary>
        private System.Windows.Forms.DataVisualization.Charting.ChartArea _TempChartArea;
        private Boolean _bPositionChangeEnabled = true;
        private Boolean _bAllowChartResize = true;

        /// <summary>
        /// Declared internal, like most designer controls here, so other types in the same assembly
        /// can reach these check boxes directly.
        /// </summary>
        internal System.Windows.Forms.CheckBox chkVerticalLabels;
        internal System.Windows.Forms.CheckBox chkAutoAxis;
        private RenmeLix.BasicUI.PatternCombo cboPattern;
        internal System.Windows.Forms.CheckBox chkOutsideLabels;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.Label label2;
        private double _YStep;
        private Boolean _bShowChart;
        private ElementOrValueComboBox cboElementRangePosition;
        private System.Windows.Forms.Label lblRangePosition;
        private System.Windows.Forms.CheckBox chkAddErrorLine;
        private System.Windows.Forms.CheckBox chkAddItemLine;
        private ElementOrValueComboBox cboTargetPosition;
        private System.Windows.Forms.Button btnAddStrip;
        private System.Windows.Forms.Button btnAddThresh;
        private System.Windows.Forms.Label lblAnnotPos2;
        private ElementOrValueComboBox cboAnnotPos2;
        private ElementOrValueComboBox cboAnnotPos;
        /// <summary>
        /// The three selection indexes start at -1, a value no list position takes, so they hold no
        /// valid index until they are assigned.
        /// </summary>
        private int _iSelectedElement = -1;
        private int _iSelectedLine = -1;
        private int _iSelectedTargetItem = -1;
        /// <summary>
        /// Untyped ArrayLists, so each read needs a cast. Dispose sets _Items and _Lines to null,
        /// and any use after disposal throws NullReferenceException.
        /// </summary>
        private ArrayList _Items = new ArrayList();
        private ArrayList _Lines = new ArrayList();
        /// <summary>
        /// Starts as true, so the flag is already set when InitializeComponent runs in the
        /// constructor.
        /// </summary>
        private Boolean _bIgnoreChanges = true;
        private ArrayList _Colors=new ArrayList();
        private Boolean _bIgnoreColorChange = false;
        /// <summary>
        /// A new form starts in NewElement mode unless something later assigns a different mode.
        /// </summary>
        private EditElementMode _Mode = EditElementMode.NewElement;
        private int _lineCounter = 0;
        private RenmeLix.BasicUI.CVColorScheme _CustomScheme = new RenmeLix.BasicUI.CVColorScheme();
        /// <summary>
        /// Stays null until assigned, so code that reads it must allow for a missing collection.
        /// </summary>
        private System.Windows.Forms.DataVisualization.Charting.AnnotationCollection _TargetLines = null;
        /// <summary>
        /// Dispose clears this reference but does not dispose the chart itself.
        /// </summary>
        private RenmeLix.Analysis.ICVChart _Chart; //the actual chart
        private RenmeLix.Analysis.ecv_ChartType _ChartType;
        private RenmeLix.Analysis.ICVAnalysis _Analysis;
        private RenmeLix.Analysis.ICVFormsManager _FormsMgr;
        private RenmeLix.Analysis.ICVScenario _CurrentScenario;

		/// <summary>
		/// Created empty with the form, so it is never null while the form is alive.
		/// </summary>
		private ArrayList _AffectedIndicators = new ArrayList();
        private Boolean _ignoreBadErrorValue = false;
        private string _sInitialName = "";
        private string _initialSubtitle = "";
        private Boolean _bRescaleYAxis = true;
        private System.Windows.Forms.Panel pnlRange;
        internal System.Windows.Forms.Button btnAddAttribute;
        private System.Windows.Forms.Panel pnlAttributeSort;
        private System.Windows.Forms.ComboBox cboSortAttribute;
        private System.Windows.Forms.Label lblSortAttribute;
        internal System.Windows.Forms.CheckBox chkShowXLabels;
        internal System.Windows.Forms.CheckBox chkRangeMarkers;
        private int _stripTransp = 150;
        /// <summary>
        /// Color.FromArgb(alpha, baseColor) keeps black's RGB and sets alpha to 175 of 255, which
        /// gives a partly transparent black.
        /// </summary>
        private Color _rangeMarkerColor = Color.FromArgb(175, Color.Black);
        /// <summary>
        /// SystemColors.ControlLight follows the current Windows theme, so the default strip colour
        /// can differ between machines.
        /// </summary>
        private Color _stripDefaultColor = SystemColors.ControlLight;
        /// <summary>
        /// Set to false again in the constructor, so every form made through that constructor
        /// starts with the flag off.
        /// </summary>
        private Boolean _isAttrChart = false;


        /// <summary>
        /// formsmgr is dereferenced on the first line, so a null argument throws
        /// NullReferenceException before any control is created. Analysis is read once here, so
        /// later changes to formsmgr.Analysis do not reach _Analysis.
        /// </summary>
        public EditChart(RenmeLix.Analysis.ICVFormsManager formsmgr)
        {
            _Analysis = formsmgr.Analysis;
            _FormsMgr = formsmgr;
            // The scratch chart and its area are built before InitializeComponent and Initialize,
            // so either call can already use them.
            _TempChart = new System.Windows.Forms.DataVisualization.Charting.Chart();
            _TempChart.Name = "TempChart";
            _TempChartArea = new System.Windows.Forms.DataVisualization.Charting.ChartArea();
            _TempChart.ChartAreas.Add(_TempChartArea);
            // Only after the fields are ready does InitializeComponent create the designer
            // controls, and only then does Initialize run, so Initialize can use both.
            _isAttrChart = false;
            InitializeComponent();
            Initialize();
        }

        /// <summary>
        /// The teardown runs whether disposing is true or false, while the designer container is
        /// disposed only when disposing is true.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // The null check lets a second Dispose call skip the unhooking because _TempChart was
            // already cleared.
            if (_TempChart != null)
            {
                // Removing a freshly created delegate works because delegate equality compares
                // target and method, so this detaches the handler added earlier for the same
                // method.
                _TempChart.MouseDown -= new System.Windows.Forms.MouseEventHandler(_TempChart_MouseDown);
                _TempChart = null;
            }
            _TempChartArea = null;
            _Chart = null;
            _Items = null;
            _Lines = null;
            // components can be null when the designer added no components that need a container,
            // so it is checked before Dispose.
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

		#region "Designer"
		/// <summary>
		/// Designer-owned container for components such as DisplayTimer and ChartTips; it is
		/// disposed only on the disposing path.
		/// </summary>
		private System.ComponentModel.IContainer components;

        /// <summary>
        /// Designer-generated controls. The tabs group general settings, data elements, axes,
        /// annotations and target lines.
        /// </summary>
        internal System.Windows.Forms.GroupBox grpPreview;
        internal System.Windows.Forms.TabControl Tabs;
        internal System.Windows.Forms.TabPage tabGeneral;
        internal System.Windows.Forms.TextBox txtChartName;
        internal System.Windows.Forms.TabPage tabData;
        internal System.Windows.Forms.ColumnHeader columnName;
        internal System.Windows.Forms.ColumnHeader columnType;
        /// <summary>
        /// Lists the elements shown in the chart, with name and type columns.
        /// </summary>
        internal System.Windows.Forms.ListView lstElements;
        internal System.Windows.Forms.Label lblElementsInChart;
        internal System.Windows.Forms.Label lblChartName;
        internal System.Windows.Forms.TabPage tabAxes;
        internal System.Windows.Forms.GroupBox grpYAxis;
        internal System.Windows.Forms.Label lblYMax;
        internal System.Windows.Forms.Label lblYMin;
        internal System.Windows.Forms.TextBox txtYStep;
        internal System.Windows.Forms.TextBox txtYMax;
        internal System.Windows.Forms.TextBox txtYMin;
        internal System.Windows.Forms.GroupBox grpElement;
        internal System.Windows.Forms.Label lblElementLabel;
        internal System.Windows.Forms.TextBox txtElementLabel;
        internal RenmeLix.BasicUI.ColorCombo cboElementColor;
        internal System.Windows.Forms.Label lblElementColor;
        internal System.Windows.Forms.TextBox txtYLabel;
        internal System.Windows.Forms.Button btnRemoveElement;
        internal System.Windows.Forms.CheckBox chkDisplayValues;
        internal System.Windows.Forms.Button btnAddIndicator;
        internal System.Windows.Forms.Button btnAddAssumption;
        internal System.Windows.Forms.GroupBox grpXAxis;
        internal System.Windows.Forms.TextBox txtXLabel;
        internal System.Windows.Forms.Button btnOK;
        internal System.Windows.Forms.Button btnCancel;
        internal System.Windows.Forms.Label lblType;
        internal System.Windows.Forms.ComboBox cboType;
        internal System.Windows.Forms.CheckBox chkDisplayLegend;
        internal System.Windows.Forms.CheckBox chkYGrid;
        internal System.Windows.Forms.CheckBox chkXGrid;
        internal System.Windows.Forms.TabPage tabAnnotation;
        internal System.Windows.Forms.Label lblAnnotation;
        internal System.Windows.Forms.ListView lstAnnotation;
        internal System.Windows.Forms.GroupBox grpAnnotation;
        internal System.Windows.Forms.Label lblAnnotColor;
        internal RenmeLix.BasicUI.ColorCombo cboAnnotColor;
        internal System.Windows.Forms.TextBox txtAnnotLabel;
        internal System.Windows.Forms.Label lblAnnotLabel;
        internal System.Windows.Forms.Label lblAnnotPos;
        internal System.Windows.Forms.Button btnRemoveAnnotation;
        internal System.Windows.Forms.Label lblSubtitle;
        internal System.Windows.Forms.TextBox txtSubtitle;
        internal System.Windows.Forms.PictureBox pctLogo;
        internal System.Windows.Forms.Label lblScreenTitle;
        internal RenmeLix.BasicUI.ColorSchemeCombo cboColorScheme;
        internal System.Windows.Forms.Label lblColorScheme;
        internal System.Windows.Forms.Button btnHelp;
        internal System.Windows.Forms.CheckBox chk3D;
        internal System.Windows.Forms.CheckBox chkYLabel;
        internal System.Windows.Forms.CheckBox chkXLabel;
        internal System.Windows.Forms.Label lblNote;
        /// <summary>
        /// Paired with txtYStep, just as chkYLabel and chkXLabel pair with the axis label text
        /// boxes.
        /// </summary>
        internal System.Windows.Forms.CheckBox chkYStep;
        internal System.Windows.Forms.Label lblDecimals;
        /// <summary>
        /// Entered as text, so any numeric value must be parsed from it before use.
        /// </summary>
        internal System.Windows.Forms.TextBox txtDecimals;
        internal System.Windows.Forms.CheckBox chkOpenCharts;
        internal System.Windows.Forms.Button btnMoveUp;
        internal System.Windows.Forms.Button btnMoveDown;
        internal System.Windows.Forms.Label lblPattern;
        internal System.Windows.Forms.ColumnHeader colLineName;
        internal System.Windows.Forms.ColumnHeader colLineType;
        internal System.Windows.Forms.TabPage tabTargets;
        internal System.Windows.Forms.ColumnHeader ColumnHeader1;
        internal System.Windows.Forms.ColumnHeader ColumnHeader2;
        internal System.Windows.Forms.GroupBox grpTargetLines;
        internal System.Windows.Forms.Label lblTargetPos;
        internal System.Windows.Forms.Label lblTargetColor;
        internal RenmeLix.BasicUI.ColorCombo cboTargetColor;
        internal System.Windows.Forms.Label lblTargetLines;
        /// <summary>
        /// Lists the target lines, with item and type columns.
        /// </summary>
        internal System.Windows.Forms.ListView lstTargetLines;
        internal System.Windows.Forms.ColumnHeader colTargetItem;
        internal System.Windows.Forms.ColumnHeader colTargetType;
        /// <summary>
        /// A WinForms Timer raises Tick on the UI thread, so its handlers may touch controls
        /// directly.
        /// </summary>
        internal System.Windows.Forms.Timer DisplayTimer;
        internal System.Windows.Forms.ToolTip ChartTips;
        #endregion
    }
}
