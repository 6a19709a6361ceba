// Stand-in for the WinForms chart control (System.Windows.Forms.DataVisualization.Charting): series, data points
// and their drawing properties, and the smart-label settings (kept, not acted on).
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.Text;

namespace System.Windows.Forms.DataVisualization.Charting
{
    /// <summary>The drawing properties of a series or a data point. A data point's property that was never
    /// set takes its series' value. Custom properties ("PieLabelStyle", "PreVal", ...) are kept as name=value
    /// pairs.</summary>
    public class DataPointCustomProperties : ChartNamedElement
    {
        private readonly Dictionary<string, object> _values = new Dictionary<string, object>();
        private readonly List<KeyValuePair<string, string>> _custom = new List<KeyValuePair<string, string>>();

        internal virtual DataPointCustomProperties Parent { get { return null; } }

        private T Get<T>(string key, T defaultValue)
        {
            object value;
            if (_values.TryGetValue(key, out value)) return (T)value;
            return (Parent != null) ? Parent.Get(key, defaultValue) : defaultValue;
        }

        private void Set(string key, object value) { _values[key] = value; }

        public virtual string AxisLabel { get { return Get("AxisLabel", ""); } set { Set("AxisLabel", value); } }
        public GradientStyle BackGradientStyle { get { return Get("BackGradientStyle", GradientStyle.None); } set { Set("BackGradientStyle", value); } }
        public ChartHatchStyle BackHatchStyle { get { return Get("BackHatchStyle", ChartHatchStyle.None); } set { Set("BackHatchStyle", value); } }
        public Color BackSecondaryColor { get { return Get("BackSecondaryColor", Color.Empty); } set { Set("BackSecondaryColor", value); } }
        public Color BorderColor { get { return Get("BorderColor", Color.Empty); } set { Set("BorderColor", value); } }
        public ChartDashStyle BorderDashStyle { get { return Get("BorderDashStyle", ChartDashStyle.Solid); } set { Set("BorderDashStyle", value); } }
        public int BorderWidth { get { return Get("BorderWidth", 1); } set { Set("BorderWidth", value); } }
        /// <summary>Empty means the chart's palette colour.</summary>
        public Color Color { get { return Get("Color", Color.Empty); } set { Set("Color", value); } }
        public Font Font { get { return Get<Font>("Font", null); } set { Set("Font", value); } }
        public bool IsValueShownAsLabel { get { return Get("IsValueShownAsLabel", false); } set { Set("IsValueShownAsLabel", value); } }
        public bool IsVisibleInLegend { get { return Get("IsVisibleInLegend", true); } set { Set("IsVisibleInLegend", value); } }
        public virtual string Label { get { return Get("Label", ""); } set { Set("Label", value); } }
        public int LabelAngle { get { return Get("LabelAngle", 0); } set { Set("LabelAngle", value); } }
        public string LabelFormat { get { return Get("LabelFormat", ""); } set { Set("LabelFormat", value); } }
        public int MarkerSize { get { return Get("MarkerSize", 5); } set { Set("MarkerSize", value); } }
        public MarkerStyle MarkerStyle { get { return Get("MarkerStyle", MarkerStyle.None); } set { Set("MarkerStyle", value); } }
        public string ToolTip { get { return Get("ToolTip", ""); } set { Set("ToolTip", value); } }

        /// <summary>The custom properties as "Name1=Value1, Name2=Value2".</summary>
        public string CustomProperties
        {
            get
            {
                StringBuilder text = new StringBuilder();
                foreach (KeyValuePair<string, string> pair in _custom)
                {
                    if (text.Length > 0) text.Append(", ");
                    text.Append(pair.Key).Append('=').Append(pair.Value);
                }
                return text.ToString();
            }
            set
            {
                _custom.Clear();
                if (string.IsNullOrEmpty(value)) return;
                foreach (string part in value.Split(','))
                {
                    int eq = part.IndexOf('=');
                    if (eq > 0)
                        this[part.Substring(0, eq).Trim()] = part.Substring(eq + 1).Trim();
                }
            }
        }

        /// <summary>One custom property by name; null when it is not set.</summary>
        public string this[string name]
        {
            // Unlike the library, where a data point without the property set gives its series'
            // value, this stub reads only this element's own pairs, so a point never takes a
            // custom property from its series.
            get
            {
                foreach (KeyValuePair<string, string> pair in _custom)
                    if (pair.Key == name) return pair.Value;
                return null;
            }
            set
            {
                int index = _custom.FindIndex(p => p.Key == name);
                if (value == null)
                {
                    if (index >= 0) _custom.RemoveAt(index);
                }
                else if (index >= 0)
                    _custom[index] = new KeyValuePair<string, string>(name, value);
                else
                    _custom.Add(new KeyValuePair<string, string>(name, value));
            }
        }
    }

    /// <summary>A series of data points drawn as one chart type in the chart area it names.</summary>
    public class Series : DataPointCustomProperties
    {
        private Chart _owner;
        private int _yValuesPerPoint;

        public Series() : this(null, 1) { }
        public Series(string name) : this(name, 1) { }

        public Series(string name, int yValues)
        {
            Name = name;
            YValuesPerPoint = yValues;
            ChartType = SeriesChartType.Column;
            Enabled = true;
            ChartArea = "";
            SmartLabelStyle = new SmartLabelStyle();
            Font = new Font(FontFamily.GenericSansSerif, 8f);
            Points = new DataPointCollection(this);
        }

        /// <summary>The name of the chart area; empty or unknown means the chart's first area.</summary>
        public string ChartArea { get; set; }
        public SeriesChartType ChartType { get; set; }
        public bool Enabled { get; set; }
        /// <summary>When set, the points stand at 1, 2, 3, ... whatever their X values.</summary>
        public bool IsXValueIndexed { get; set; }
        public DataPointCollection Points { get; private set; }
        public SmartLabelStyle SmartLabelStyle { get; set; }
        /// <summary>As the library does, at least the number of Y values the chart type takes: two for a range
        /// column.</summary>
        public int YValuesPerPoint { get { return Math.Max(_yValuesPerPoint, ChartType == SeriesChartType.RangeColumn ? 2 : 1); } set { _yValuesPerPoint = value; } }

        internal Chart Owner
        {
            get { return _owner; }
            set { _owner = value; Points.Owner = value; }
        }
    }

    /// <summary>One data point: an X value and one or more Y values.</summary>
    public class DataPoint : DataPointCustomProperties
    {
        private double[] _yValues;

        public DataPoint() : this(0d, 0d) { }

        public DataPoint(double xValue, double yValue)
        {
            XValue = xValue;
            _yValues = new double[] { yValue };
        }

        internal Series Series { get; set; }
        internal override DataPointCustomProperties Parent { get { return Series; } }

        public double XValue { get; set; }

        public double[] YValues
        {
            get { return _yValues; }
            set { _yValues = value ?? new double[] { 0d }; }
        }

        /// <summary>An empty point keeps its place but is not drawn.</summary>
        public bool IsEmpty { get; set; }
    }

    /// <summary>The points of a series.</summary>
    public class DataPointCollection : ChartElementCollection<DataPoint>
    {
        private readonly Series _series;

        internal DataPointCollection(Series series) { _series = series; }

        internal override void Changed(DataPoint item)
        {
            if (item != null) item.Series = _series;
            base.Changed(item);
        }

        public int AddXY(double xValue, double yValue)
        {
            Add(new DataPoint(xValue, yValue));
            return Count - 1;
        }

        public int AddXY(object xValue, params object[] yValue)
        {
            DataPoint point = NewPoint(yValue);
            double x;
            if (TryNumber(xValue, out x))
                point.XValue = x;
            else if (xValue != null)
                point.AxisLabel = xValue.ToString();
            Add(point);
            return Count - 1;
        }

        public int AddY(params object[] yValue)
        {
            Add(NewPoint(yValue));
            return Count - 1;
        }

        public void InsertY(int index, params object[] yValue)
        {
            Insert(index, NewPoint(yValue));
        }

        /// <summary>Replaces the points with one point for each value of the first list; further lists give the
        /// point's further Y values.</summary>
        public void DataBindY(params IEnumerable[] yValue)
        {
            Clear();
            if (yValue == null || yValue.Length == 0 || yValue[0] == null) return;
            List<List<object>> columns = new List<List<object>>();
            foreach (IEnumerable list in yValue)
            {
                List<object> column = new List<object>();
                if (list != null)
                    foreach (object value in list) column.Add(value);
                columns.Add(column);
            }
            for (int i = 0; i < columns[0].Count; i++)
            {
                object[] values = new object[columns.Count];
                for (int c = 0; c < columns.Count; c++)
                    values[c] = (i < columns[c].Count) ? columns[c][i] : null;
                Add(NewPoint(values));
            }
        }

        private DataPoint NewPoint(object[] yValue)
        {
            // The library rejects more Y values than the series' YValuesPerPoint with an
            // ArgumentOutOfRangeException; this stub widens the array to hold them all instead, so
            // AddY(1, 2) on a one-value series gives YValues of length 2.
            int count = Math.Max(_series.YValuesPerPoint, (yValue == null) ? 1 : yValue.Length);
            double[] values = new double[Math.Max(1, count)];
            DataPoint point = new DataPoint();
            if (yValue != null)
            {
                for (int i = 0; i < yValue.Length; i++)
                {
                    double y;
                    if (TryNumber(yValue[i], out y))
                        values[i] = y;
                    else
                        point.IsEmpty = true;
                }
            }
            point.YValues = values;
            return point;
        }

        private static bool TryNumber(object value, out double number)
        {
            number = 0d;
            if (value == null || value is DBNull) return false;
            if (value is DateTime) { number = ((DateTime)value).ToOADate(); return true; }
            if (value is IConvertible && !(value is string))
            {
                try { number = Convert.ToDouble(value, CultureInfo.InvariantCulture); return !double.IsNaN(number); }
                catch (Exception) { return false; }
            }
            return double.TryParse(value.ToString(), NumberStyles.Any, CultureInfo.CurrentCulture, out number);
        }
    }

    /// <summary>The settings that keep labels from overlapping. The stand-in keeps them; it does not move labels.</summary>
    public class SmartLabelStyle
    {
        /// <summary>
        /// Several defaults differ from the library's, where IsOverlappedHidden starts true,
        /// MaxMovingDistance 30, AllowOutsidePlotArea Partial and the callout cap Arrow; here they
        /// start at false, 0 and the enums' zero values.
        /// </summary>
        public SmartLabelStyle()
        {
            Enabled = true;
            MovingDirection = LabelAlignmentStyles.Top | LabelAlignmentStyles.Bottom;
            CalloutLineColor = Color.Black;
            CalloutLineWidth = 1;
        }

        public LabelOutsidePlotAreaStyle AllowOutsidePlotArea { get; set; }
        public LineAnchorCapStyle CalloutLineAnchorCapStyle { get; set; }
        public Color CalloutLineColor { get; set; }
        public int CalloutLineWidth { get; set; }
        public LabelCalloutStyle CalloutStyle { get; set; }
        public virtual bool Enabled { get; set; }
        public bool IsMarkerOverlappingAllowed { get; set; }
        public bool IsOverlappedHidden { get; set; }
        public double MaxMovingDistance { get; set; }
        public LabelAlignmentStyles MovingDirection { get; set; }
    }

    public class AnnotationSmartLabelStyle : SmartLabelStyle
    {
    }
}
