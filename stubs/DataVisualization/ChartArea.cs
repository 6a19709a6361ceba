// Stand-in for the WinForms chart control (System.Windows.Forms.DataVisualization.Charting): chart areas and their
// axes, grids, tick marks, labels, strip lines and custom labels.
using System;
using System.Drawing;

namespace System.Windows.Forms.DataVisualization.Charting
{
    /// <summary>A plotting area with an X and a Y axis; series name it in <see cref="Series.ChartArea"/>.</summary>
    public class ChartArea : ChartNamedElement
    {
        public ChartArea() : this(null) { }

        public ChartArea(string name)
        {
            Name = name;
            AxisX = new Axis(this, true);
            AxisY = new Axis(this, false);
            Area3DStyle = new ChartArea3DStyle();
        }

        public Axis AxisX { get; set; }
        public Axis AxisY { get; set; }
        public ChartArea3DStyle Area3DStyle { get; set; }

        internal Chart Owner { get; set; }

        /// <summary>Works out the automatic minimum, maximum and interval of both axes from the series drawn in
        /// this area, so that the axes' Minimum, Maximum and interval can be read before the chart is drawn.</summary>
        public void RecalculateAxesScale()
        {
            if (Owner != null)
                ChartRenderer.ScaleAxes(Owner, this);
        }
    }

    /// <summary>Only the 3D switch is kept; the stand-in draws every chart flat.</summary>
    public class ChartArea3DStyle
    {
        public bool Enable3D { get; set; }
    }

    /// <summary>An axis of a chart area. Minimum, Maximum and Interval set to NaN (or an interval of 0) are
    /// worked out from the data; reading them then gives the worked-out values.</summary>
    public class Axis : ChartNamedElement
    {
        private double _minimum = double.NaN;
        private double _maximum = double.NaN;
        internal double AutoMinimum = double.NaN;
        internal double AutoMaximum = double.NaN;
        internal double AutoInterval = double.NaN;

        internal Axis(ChartArea area, bool isX)
        {
            Area = area;
            IsX = isX;
            Name = isX ? "X axis" : "Y axis";
            LabelStyle = new LabelStyle();
            MajorGrid = new Grid(this);
            MajorTickMark = new TickMark(this);
            StripLines = new StripLinesCollection();
            CustomLabels = new CustomLabelsCollection();
            IsLabelAutoFit = true;
            LabelAutoFitMinFontSize = 6;
            Title = "";
            TitleFont = new Font(FontFamily.GenericSansSerif, 8f);
        }

        internal ChartArea Area { get; private set; }
        internal bool IsX { get; private set; }

        public double Minimum
        {
            get { return double.IsNaN(_minimum) ? AutoMinimum : _minimum; }
            set { _minimum = value; }
        }

        public double Maximum
        {
            get { return double.IsNaN(_maximum) ? AutoMaximum : _maximum; }
            set { _maximum = value; }
        }

        internal double SetMinimum { get { return _minimum; } }
        internal double SetMaximum { get { return _maximum; } }

        /// <summary>The distance between labels and grid lines; 0 or NaN works it out from the data.</summary>
        public double Interval { get; set; }

        internal double EffectiveInterval
        {
            get { return (Interval > 0) ? Interval : AutoInterval; }
        }

        public IntervalAutoMode IntervalAutoMode { get; set; }
        public bool IsLabelAutoFit { get; set; }
        public int LabelAutoFitMinFontSize { get; set; }
        public LabelAutoFitStyles LabelAutoFitStyle { get; set; }
        public LabelStyle LabelStyle { get; set; }
        public Grid MajorGrid { get; set; }
        public TickMark MajorTickMark { get; set; }
        public StripLinesCollection StripLines { get; private set; }
        public CustomLabelsCollection CustomLabels { get; private set; }
        public string Title { get; set; }
        public Font TitleFont { get; set; }
    }

    public class LabelStyle : ChartElement
    {
        public LabelStyle()
        {
            Enabled = true;
            IsEndLabelVisible = true;
            Font = new Font(FontFamily.GenericSansSerif, 8f);
            Format = "";
        }

        public int Angle { get; set; }
        public bool Enabled { get; set; }
        public Font Font { get; set; }
        /// <summary>A .NET numeric format string ("N0", "C2", ...) applied to the axis values.</summary>
        public string Format { get; set; }
        public bool IsEndLabelVisible { get; set; }
    }

    /// <summary>The grid lines of an axis; an interval of NaN or 0 takes the axis interval.</summary>
    public class Grid : ChartElement
    {
        private double _interval = double.NaN;

        internal Grid(Axis axis)
        {
            Axis = axis;
            Enabled = true;
            LineColor = Color.Black;
        }

        internal Axis Axis { get; private set; }
        public bool Enabled { get; set; }
        public Color LineColor { get; set; }

        public double Interval
        {
            get { return (_interval > 0) ? _interval : Axis.EffectiveInterval; }
            set { _interval = value; }
        }
    }

    public class TickMark : Grid
    {
        internal TickMark(Axis axis) : base(axis)
        {
            TickMarkStyle = TickMarkStyle.OutsideArea;
        }

        public TickMarkStyle TickMarkStyle { get; set; }
    }

    /// <summary>A band across the plot: from IntervalOffset, StripWidth wide, repeated every Interval when
    /// Interval is above 0 (a single band otherwise).</summary>
    public class StripLine : ChartElement
    {
        public StripLine()
        {
            BackColor = Color.Empty;
            Text = "";
            ToolTip = "";
        }

        public Color BackColor { get; set; }
        public double Interval { get; set; }
        public double IntervalOffset { get; set; }
        public double StripWidth { get; set; }
        public string Text { get; set; }
        public string ToolTip { get; set; }
    }

    /// <summary>A label drawn under the X axis between two axis positions, in row 0 (next to the axis) or
    /// row 1 (below it).</summary>
    public class CustomLabel : ChartNamedElement
    {
        internal CustomLabel(double fromPosition, double toPosition, string text, int rowIndex, LabelMarkStyle markStyle)
        {
            FromPosition = fromPosition;
            ToPosition = toPosition;
            Text = text;
            RowIndex = rowIndex;
            LabelMark = markStyle;
        }

        public double FromPosition { get; set; }
        public double ToPosition { get; set; }
        public string Text { get; set; }
        public int RowIndex { get; set; }
        public LabelMarkStyle LabelMark { get; set; }
    }
}
