// Stand-in for the WinForms chart control (System.Windows.Forms.DataVisualization.Charting): the plain GDI+
// drawing of a chart (titles, legends, axes, grid and strip lines, columns, stacked and range columns, lines,
// points, pies and doughnuts, value labels, annotations), and what was drawn where, for hit tests and tooltips.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Globalization;
using System.Linq;
using System.Text.RegularExpressions;

namespace System.Windows.Forms.DataVisualization.Charting
{
    internal class ChartRenderer
    {
        private static readonly Color[] Palette =
        {
            Color.FromArgb(65, 140, 240), Color.FromArgb(252, 180, 65), Color.FromArgb(224, 64, 10),
            Color.FromArgb(5, 100, 146), Color.FromArgb(191, 191, 191), Color.FromArgb(26, 59, 105),
            Color.FromArgb(255, 227, 130), Color.FromArgb(18, 156, 221), Color.FromArgb(202, 107, 75),
            Color.FromArgb(0, 92, 219), Color.FromArgb(243, 210, 136), Color.FromArgb(80, 99, 129)
        };

        private class AreaLayout
        {
            public ChartArea Area;
            public RectangleF Plot;
            public bool IsPie;
            public float X(double value)
            {
                double min = Area.AxisX.Minimum, max = Area.AxisX.Maximum;
                return (float)(Plot.Left + (value - min) / (max - min) * Plot.Width);
            }
            public float Y(double value)
            {
                double min = Area.AxisY.Minimum, max = Area.AxisY.Maximum;
                return (float)(Plot.Bottom - (value - min) / (max - min) * Plot.Height);
            }
        }

        private class Hit
        {
            public GraphicsPath Shape;
            public RectangleF Box;
            public HitTestResult Result;
            public string ToolTip;
            public Annotation Annotation;
            public bool Contains(PointF p) { return (Shape != null) ? Shape.IsVisible(p) : Box.Contains(p); }
        }

        private readonly Chart _chart;
        private readonly Graphics _g;
        private readonly Dictionary<ChartArea, AreaLayout> _areas = new Dictionary<ChartArea, AreaLayout>();
        private readonly Dictionary<DataPoint, PointF> _anchors = new Dictionary<DataPoint, PointF>();
        private readonly List<Hit> _hits = new List<Hit>();

        public ChartRenderer(Chart chart, Graphics g, Rectangle bounds)
        {
            _chart = chart;
            _g = g;
            Bounds = bounds;
        }

        public Rectangle Bounds { get; private set; }

        // ---------------------------------------------------------------- whole chart

        public void Draw()
        {
            _g.SmoothingMode = SmoothingMode.AntiAlias;
            _g.TextRenderingHint = System.Drawing.Text.TextRenderingHint.AntiAlias;
            using (Brush back = new SolidBrush(_chart.BackColor.A == 0 ? Color.White : _chart.BackColor))
                _g.FillRectangle(back, Bounds);

            RectangleF rest = RectangleF.Inflate(Bounds, -4, -4);
            foreach (Title title in _chart.Titles)
                if (AreaNamed(title.DockedToChartArea) == null)
                    rest = DrawTitle(title, rest);
            foreach (Legend legend in _chart.Legends)
                if (legend.Enabled)
                    rest = DrawLegend(legend, rest);

            List<ChartArea> areas = _chart.ChartAreas.ToList();
            if (areas.Count > 0)
            {
                int columns = (int)Math.Ceiling(Math.Sqrt(areas.Count));
                int rows = (int)Math.Ceiling(areas.Count / (double)columns);
                float cellWidth = rest.Width / columns, cellHeight = rest.Height / rows;
                for (int i = 0; i < areas.Count; i++)
                {
                    RectangleF cell = new RectangleF(rest.Left + (i % columns) * cellWidth, rest.Top + (i / columns) * cellHeight, cellWidth, cellHeight);
                    DrawArea(areas[i], cell);
                }
            }

            foreach (Annotation annotation in _chart.Annotations)
                DrawAnnotation(annotation);
        }

        private ChartArea AreaNamed(string name)
        {
            return string.IsNullOrEmpty(name) ? null : _chart.ChartAreas.FindByName(name);
        }

        private ChartArea AreaOf(Series series)
        {
            return AreaNamed(series.ChartArea) ?? _chart.ChartAreas.FirstOrDefault();
        }

        private static bool IsPie(Series series)
        {
            return series.ChartType == SeriesChartType.Pie || series.ChartType == SeriesChartType.Doughnut;
        }

        /// <summary>Draws a title at its docking edge of <paramref name="rect"/> and returns what is left.</summary>
        private RectangleF DrawTitle(Title title, RectangleF rect)
        {
            if (string.IsNullOrEmpty(title.Text)) return rect;
            Font font = title.Font ?? _chart.Font;
            SizeF size = _g.MeasureString(Text(title.Text), font, (int)Math.Max(1, rect.Width));
            RectangleF box;
            // Only a Bottom docking is handled on its own; a title docked Left or Right is drawn
            // across the top like a Top title, unlike the real chart, which places such titles
            // along that side.
            if (title.Docking == Docking.Bottom)
            {
                box = new RectangleF(rect.Left, rect.Bottom - size.Height, rect.Width, size.Height);
                rect.Height -= size.Height + 2;
            }
            else
            {
                box = new RectangleF(rect.Left, rect.Top, rect.Width, size.Height);
                rect.Y += size.Height + 2;
                rect.Height -= size.Height + 2;
            }
            using (StringFormat format = Format(title.Alignment))
                _g.DrawString(Text(title.Text), font, Brushes.Black, box, format);
            return rect;
        }

        // ---------------------------------------------------------------- legend

        private class Entry
        {
            public string Text;
            public Color Color;
            public Color BorderColor;
            public ChartHatchStyle Hatch;
            public GradientStyle Gradient;
            public Color Secondary;
            public MarkerStyle Marker;
            public bool AsMarker;
        }

        private List<Entry> LegendEntries(Legend legend)
        {
            List<Entry> entries = new List<Entry>();
            // Series entries go into the first legend only. Every other legend shows just its
            // custom items. The real chart lists each series in the legend named by the series'
            // Legend property.
            if (_chart.Legends.IndexOf(legend) == 0)
            {
                for (int s = 0; s < _chart.Series.Count; s++)
                {
                    Series series = _chart.Series[s];
                    if (!series.Enabled) continue;
                    if (IsPie(series))
                    {
                        for (int i = 0; i < series.Points.Count; i++)
                        {
                            DataPoint point = series.Points[i];
                            if (point.IsEmpty || !point.IsVisibleInLegend) continue;
                            entries.Add(new Entry { Text = PointText(point), Color = PointColor(s, point, i, true), BorderColor = Color.Black, Hatch = point.BackHatchStyle, Gradient = point.BackGradientStyle, Secondary = point.BackSecondaryColor });
                        }
                    }
                    else if (series.IsVisibleInLegend)
                    {
                        entries.Add(new Entry { Text = series.Name, Color = SeriesColor(s), BorderColor = Color.Black, Hatch = series.BackHatchStyle, Gradient = series.BackGradientStyle, Secondary = series.BackSecondaryColor, Marker = series.MarkerStyle, AsMarker = series.ChartType == SeriesChartType.Line || series.ChartType == SeriesChartType.Point });
                    }
                }
            }
            foreach (LegendItem item in legend.CustomItems)
                entries.Add(new Entry { Text = item.Name, Color = item.Color, BorderColor = item.BorderColor, Hatch = item.BackHatchStyle, Gradient = item.BackGradientStyle, Secondary = item.BackSecondaryColor, Marker = item.MarkerStyle, AsMarker = item.ImageStyle == LegendImageStyle.Marker });
            return entries;
        }

        private RectangleF DrawLegend(Legend legend, RectangleF rect)
        {
            List<Entry> entries = LegendEntries(legend);
            if (entries.Count == 0) return rect;
            Font font = _chart.Font;
            float lineHeight = font.GetHeight(_g) + 4;
            float swatch = lineHeight - 6;
            float[] widths = entries.Select(e => swatch + 6 + _g.MeasureString(e.Text ?? "", font).Width + 8).ToArray();
            bool horizontal = legend.Docking == Docking.Top || legend.Docking == Docking.Bottom;

            // The entries flow in rows (top, bottom) or stand in one column (left, right).
            List<List<int>> rows = new List<List<int>>();
            if (horizontal)
            {
                float used = 0;
                rows.Add(new List<int>());
                for (int i = 0; i < entries.Count; i++)
                {
                    if (used + widths[i] > rect.Width && rows[rows.Count - 1].Count > 0)
                    {
                        rows.Add(new List<int>());
                        used = 0;
                    }
                    rows[rows.Count - 1].Add(i);
                    used += widths[i];
                }
            }
            else
            {
                for (int i = 0; i < entries.Count; i++) rows.Add(new List<int> { i });
            }
            float blockWidth = horizontal ? rect.Width : Math.Min(rect.Width / 2, widths.Max());
            float blockHeight = rows.Count * lineHeight;
            RectangleF block;
            switch (legend.Docking)
            {
                case Docking.Top:
                    block = new RectangleF(rect.Left, rect.Top, rect.Width, blockHeight);
                    rect = new RectangleF(rect.Left, rect.Top + blockHeight, rect.Width, rect.Height - blockHeight);
                    break;
                case Docking.Bottom:
                    block = new RectangleF(rect.Left, rect.Bottom - blockHeight, rect.Width, blockHeight);
                    rect = new RectangleF(rect.Left, rect.Top, rect.Width, rect.Height - blockHeight);
                    break;
                case Docking.Left:
                    block = new RectangleF(rect.Left, rect.Top, blockWidth, rect.Height);
                    rect = new RectangleF(rect.Left + blockWidth, rect.Top, rect.Width - blockWidth, rect.Height);
                    break;
                default:
                    block = new RectangleF(rect.Right - blockWidth, rect.Top, blockWidth, rect.Height);
                    rect = new RectangleF(rect.Left, rect.Top, rect.Width - blockWidth, rect.Height);
                    break;
            }

            float y = horizontal ? block.Top : block.Top + Offset(legend.Alignment, block.Height - blockHeight);
            foreach (List<int> row in rows)
            {
                float rowWidth = row.Sum(i => widths[i]);
                float x = block.Left + (horizontal ? Offset(legend.Alignment, block.Width - rowWidth) : 0);
                foreach (int i in row)
                {
                    Entry entry = entries[i];
                    RectangleF sw = new RectangleF(x + 2, y + 3, swatch, swatch);
                    if (entry.AsMarker)
                        DrawMarker(entry.Marker == MarkerStyle.None ? MarkerStyle.Circle : entry.Marker, new PointF(sw.Left + sw.Width / 2, sw.Top + sw.Height / 2), (int)swatch, Solid(entry.Color, 0));
                    else
                    {
                        using (Brush brush = MakeBrush(Solid(entry.Color, i), entry.Hatch, entry.Gradient, entry.Secondary, sw))
                            _g.FillRectangle(brush, sw);
                        using (Pen pen = new Pen(entry.BorderColor.IsEmpty ? Color.Black : entry.BorderColor))
                            _g.DrawRectangle(pen, sw.X, sw.Y, sw.Width, sw.Height);
                    }
                    _g.DrawString(entry.Text ?? "", font, Brushes.Black, x + swatch + 6, y + 2);
                    x += widths[i];
                }
                y += lineHeight;
            }
            return rect;
        }

        private static float Offset(StringAlignment alignment, float free)
        {
            if (free <= 0) return 0;
            return alignment == StringAlignment.Center ? free / 2 : alignment == StringAlignment.Far ? free : 0;
        }

        // ---------------------------------------------------------------- colours and brushes

        private Color SeriesColor(int seriesIndex)
        {
            Color color = _chart.Series[seriesIndex].Color;
            return color.IsEmpty ? Palette[seriesIndex % Palette.Length] : color;
        }

        private Color PointColor(int seriesIndex, DataPoint point, int pointIndex, bool pie)
        {
            Color color = point.Color;
            if (!color.IsEmpty) return color;
            return pie ? Palette[pointIndex % Palette.Length] : SeriesColor(seriesIndex);
        }

        private static Color Solid(Color color, int index)
        {
            return color.IsEmpty ? Palette[index % Palette.Length] : color;
        }

        internal static Brush MakeBrush(Color color, ChartHatchStyle hatch, GradientStyle gradient, Color secondary, RectangleF rect)
        {
            if (hatch != ChartHatchStyle.None)
            {
                HatchStyle style;
                if (Enum.TryParse(hatch.ToString(), out style))
                    return new HatchBrush(style, secondary.IsEmpty ? Color.Black : secondary, color);
            }
            if (gradient != GradientStyle.None && rect.Width > 0 && rect.Height > 0)
            {
                Color second = secondary.IsEmpty ? Color.White : secondary;
                float angle = gradient == GradientStyle.TopBottom || gradient == GradientStyle.VerticalCenter ? 90f
                    : gradient == GradientStyle.DiagonalLeft ? 45f : gradient == GradientStyle.DiagonalRight ? 135f : 0f;
                LinearGradientBrush brush = new LinearGradientBrush(RectangleF.Inflate(rect, 1, 1), color, second, angle);
                if (gradient == GradientStyle.Center || gradient == GradientStyle.HorizontalCenter || gradient == GradientStyle.VerticalCenter)
                    brush.SetBlendTriangularShape(0.5f);
                return brush;
            }
            return new SolidBrush(color);
        }

        internal static void ApplyDash(Pen pen, ChartDashStyle style)
        {
            switch (style)
            {
                case ChartDashStyle.NotSet: pen.Color = Color.Transparent; break;
                case ChartDashStyle.Dash: pen.DashStyle = DashStyle.Dash; break;
                case ChartDashStyle.DashDot: pen.DashStyle = DashStyle.DashDot; break;
                case ChartDashStyle.DashDotDot: pen.DashStyle = DashStyle.DashDotDot; break;
                case ChartDashStyle.Dot: pen.DashStyle = DashStyle.Dot; break;
                default: pen.DashStyle = DashStyle.Solid; break;
            }
        }

        internal static StringFormat Format(ContentAlignment alignment)
        {
            StringFormat format = new StringFormat();
            string name = alignment.ToString();
            format.Alignment = name.EndsWith("Left") ? StringAlignment.Near : name.EndsWith("Right") ? StringAlignment.Far : StringAlignment.Center;
            format.LineAlignment = name.StartsWith("Top") ? StringAlignment.Near : name.StartsWith("Bottom") ? StringAlignment.Far : StringAlignment.Center;
            return format;
        }

        private void DrawMarker(MarkerStyle style, PointF c, int size, Color color)
        {
            if (style == MarkerStyle.None) return;
            float r = Math.Max(2, size) / 2f;
            PointF[] shape;
            switch (style)
            {
                case MarkerStyle.Square:
                    shape = new[] { new PointF(c.X - r, c.Y - r), new PointF(c.X + r, c.Y - r), new PointF(c.X + r, c.Y + r), new PointF(c.X - r, c.Y + r) };
                    break;
                case MarkerStyle.Diamond:
                    shape = new[] { new PointF(c.X, c.Y - r), new PointF(c.X + r, c.Y), new PointF(c.X, c.Y + r), new PointF(c.X - r, c.Y) };
                    break;
                case MarkerStyle.Triangle:
                    shape = new[] { new PointF(c.X, c.Y - r), new PointF(c.X + r, c.Y + r), new PointF(c.X - r, c.Y + r) };
                    break;
                case MarkerStyle.Cross:
                    using (Pen pen = new Pen(color, Math.Max(1f, r / 2)))
                    {
                        _g.DrawLine(pen, c.X - r, c.Y, c.X + r, c.Y);
                        _g.DrawLine(pen, c.X, c.Y - r, c.X, c.Y + r);
                    }
                    return;
                case MarkerStyle.Circle:
                    using (Brush brush = new SolidBrush(color))
                        _g.FillEllipse(brush, c.X - r, c.Y - r, 2 * r, 2 * r);
                    return;
                default:
                    // Star4, Star5, Star6, Star10: a star with that many points.
                    int n = style == MarkerStyle.Star4 ? 4 : style == MarkerStyle.Star5 ? 5 : style == MarkerStyle.Star6 ? 6 : 10;
                    shape = new PointF[2 * n];
                    for (int i = 0; i < 2 * n; i++)
                    {
                        double a = -Math.PI / 2 + i * Math.PI / n;
                        float rr = (i % 2 == 0) ? r : r / 2;
                        shape[i] = new PointF(c.X + rr * (float)Math.Cos(a), c.Y + rr * (float)Math.Sin(a));
                    }
                    break;
            }
            using (Brush brush = new SolidBrush(color))
                _g.FillPolygon(brush, shape);
        }

        // ---------------------------------------------------------------- scales

        /// <summary>The X position of a point: 1, 2, 3, ... for an indexed series or one whose X values are all 0,
        /// else its X value.</summary>
        private static double XOf(Series series, int index)
        {
            if (series.IsXValueIndexed || series.Points.All(p => p.XValue == 0d))
                return index + 1;
            return series.Points[index].XValue;
        }

        private static List<Series> SeriesIn(Chart chart, ChartArea area)
        {
            ChartArea first = chart.ChartAreas.FirstOrDefault();
            return chart.Series.Where(s => s.Enabled && ((string.IsNullOrEmpty(s.ChartArea) || chart.ChartAreas.FindByName(s.ChartArea) == null) ? area == first : s.ChartArea == area.Name)).ToList();
        }

        /// <summary>Works out the automatic range and interval of an area's axes from its series.</summary>
        internal static void ScaleAxes(Chart chart, ChartArea area)
        {
            List<Series> series = SeriesIn(chart, area).Where(s => !IsPie(s)).ToList();
            List<double> xs = new List<double>();
            List<double> ys = new List<double>();
            Dictionary<double, double> stackUp = new Dictionary<double, double>(), stackDown = new Dictionary<double, double>();
            foreach (Series s in series)
            {
                for (int i = 0; i < s.Points.Count; i++)
                {
                    DataPoint p = s.Points[i];
                    double x = XOf(s, i);
                    xs.Add(x);
                    if (p.IsEmpty) continue;
                    if (s.ChartType == SeriesChartType.StackedColumn)
                    {
                        Dictionary<double, double> stack = p.YValues[0] >= 0 ? stackUp : stackDown;
                        double sum;
                        stack.TryGetValue(x, out sum);
                        stack[x] = sum + p.YValues[0];
                    }
                    else if (s.ChartType == SeriesChartType.RangeColumn)
                        ys.AddRange(p.YValues.Take(Math.Max(2, s.YValuesPerPoint)));
                    else
                        ys.Add(p.YValues[0]);
                }
            }
            ys.AddRange(stackUp.Values);
            ys.AddRange(stackDown.Values);
            ys.RemoveAll(v => double.IsNaN(v) || double.IsInfinity(v));

            // Y: from 0 (or below) to the largest value, in round steps.
            double dmin = ys.Count > 0 ? Math.Min(0, ys.Min()) : 0, dmax = ys.Count > 0 ? Math.Max(0, ys.Max()) : 1;
            Scale(area.AxisY, dmin, dmax, 5);

            // X: one unit of margin on each side of the points.
            double xmin = xs.Count > 0 ? xs.Min() - 1 : 0, xmax = xs.Count > 0 ? xs.Max() + 1 : 2;
            Axis axisX = area.AxisX;
            double lo = double.IsNaN(axisX.SetMinimum) ? xmin : axisX.SetMinimum;
            double hi = double.IsNaN(axisX.SetMaximum) ? xmax : axisX.SetMaximum;
            if (hi <= lo) hi = lo + 1;
            axisX.AutoMinimum = lo;
            axisX.AutoMaximum = hi;
            axisX.AutoInterval = (hi - lo) <= 20 ? 1 : Nice((hi - lo) / 10);
        }

        private static void Scale(Axis axis, double dmin, double dmax, int steps)
        {
            if (!double.IsNaN(axis.SetMinimum)) dmin = axis.SetMinimum;
            if (!double.IsNaN(axis.SetMaximum)) dmax = axis.SetMaximum;
            if (dmax <= dmin) dmax = dmin + 1;
            double step = Nice((dmax - dmin) / steps);
            double lo = double.IsNaN(axis.SetMinimum) ? Math.Floor(dmin / step) * step : dmin;
            double hi = double.IsNaN(axis.SetMaximum) ? Math.Ceiling(dmax / step) * step : dmax;
            if (hi <= lo) hi = lo + step;
            axis.AutoMinimum = lo;
            axis.AutoMaximum = hi;
            axis.AutoInterval = step;
        }

        /// <summary>The round number (1, 2 or 5 times a power of ten) nearest above <paramref name="raw"/>.</summary>
        private static double Nice(double raw)
        {
            if (raw <= 0 || double.IsNaN(raw) || double.IsInfinity(raw)) return 1;
            double power = Math.Pow(10, Math.Floor(Math.Log10(raw)));
            double f = raw / power;
            return (f <= 1 ? 1 : f <= 2 ? 2 : f <= 5 ? 5 : 10) * power;
        }

        // ---------------------------------------------------------------- text

        private static string Text(string text)
        {
            return (text ?? "").Replace("\\n", "\n");
        }

        internal static string FormatValue(double value, string format)
        {
            if (string.IsNullOrEmpty(format)) return value.ToString("G", CultureInfo.CurrentCulture);
            if (format.StartsWith("{") && format.EndsWith("}")) format = format.Substring(1, format.Length - 2);
            try { return value.ToString(format, CultureInfo.CurrentCulture); }
            catch (FormatException) { return value.ToString(CultureInfo.CurrentCulture); }
        }

        private static readonly Regex Keyword = new Regex(@"#(VALY2|VALY|PERCENT)(\{([^}]*)\})?");

        /// <summary>The point's label: its Label with #VALY, #VALY2 and #PERCENT replaced, or its value when only
        /// IsValueShownAsLabel is set; null for none.</summary>
        private string LabelOf(DataPoint point, double total)
        {
            string label = point.Label;
            if (string.IsNullOrEmpty(label))
                return point.IsValueShownAsLabel ? FormatValue(point.YValues[0], point.LabelFormat) : null;
            // Only #VALY, #VALY2 and #PERCENT are replaced here. Any other keyword, such as #VALX,
            // #SERIESNAME or #AXISLABEL, stays in the label as literal text, unlike the real
            // chart, which fills those in too.
            return Text(Keyword.Replace(label, m =>
            {
                string format = m.Groups[3].Success ? m.Groups[3].Value : point.LabelFormat;
                switch (m.Groups[1].Value)
                {
                    case "VALY2": return FormatValue(point.YValues.Length > 1 ? point.YValues[1] : 0d, format);
                    case "PERCENT": return FormatValue(total == 0 ? 0 : point.YValues[0] / total, string.IsNullOrEmpty(format) ? "P0" : format);
                    default: return FormatValue(point.YValues[0], format);
                }
            }));
        }

        private string PointText(DataPoint point)
        {
            return !string.IsNullOrEmpty(point.AxisLabel) ? point.AxisLabel : FormatValue(point.YValues[0], point.LabelFormat);
        }

        // ---------------------------------------------------------------- areas

        private void DrawArea(ChartArea area, RectangleF cell)
        {
            // Titles docked to this area stand outside it (or along its inside edge).
            foreach (Title title in _chart.Titles)
                if (AreaNamed(title.DockedToChartArea) == area)
                    cell = DrawTitle(title, cell);

            List<Series> series = SeriesIn(_chart, area);
            AreaLayout layout = new AreaLayout { Area = area, Plot = cell, IsPie = series.Count > 0 && series.All(IsPie) };
            _areas[area] = layout;
            if (layout.IsPie)
            {
                DrawPie(series[0], cell);
                return;
            }
            ScaleAxes(_chart, area);
            Axis ax = area.AxisX, ay = area.AxisY;

            // Margins for the Y labels and title at the left and the X labels and title at the bottom.
            List<double> yTicks = Ticks(ay);
            Font yFont = ay.LabelStyle.Font ?? _chart.Font;
            float yLabelWidth = ay.LabelStyle.Enabled ? yTicks.Select(v => _g.MeasureString(FormatValue(v, ay.LabelStyle.Format), yFont).Width).DefaultIfEmpty(0).Max() : 0;
            float yTitle = string.IsNullOrEmpty(ay.Title) ? 0 : _g.MeasureString(ay.Title, ay.TitleFont ?? _chart.Font).Height + 2;
            Font xFont = ax.LabelStyle.Font ?? _chart.Font;
            List<KeyValuePair<double, string>> xLabels = XLabels(ax, series);
            int xRows = ax.CustomLabels.Count > 0 ? ax.CustomLabels.Max(l => l.RowIndex) + 1 : 1;
            float xLabelHeight = 0;
            if (ax.LabelStyle.Enabled && xLabels.Count > 0)
            {
                float lineHeight = xFont.GetHeight(_g) + 2;
                if (ax.LabelStyle.Angle != 0)
                {
                    float widest = xLabels.Max(l => _g.MeasureString(l.Value ?? "", xFont).Width);
                    lineHeight = Math.Min(widest * (float)Math.Abs(Math.Sin(ax.LabelStyle.Angle * Math.PI / 180)) + lineHeight, cell.Height / 3);
                }
                xLabelHeight = lineHeight * xRows;
            }
            float xTitle = string.IsNullOrEmpty(ax.Title) ? 0 : _g.MeasureString(ax.Title, ax.TitleFont ?? _chart.Font).Height + 2;
            RectangleF plot = new RectangleF(cell.Left + yTitle + yLabelWidth + 6, cell.Top + 6, 0, 0);
            plot.Width = Math.Max(1, cell.Right - 10 - plot.Left);
            plot.Height = Math.Max(1, cell.Bottom - xTitle - xLabelHeight - 6 - plot.Top);
            layout.Plot = plot;

            // Strip lines, grid lines and axes. (Hits are tested last-drawn first: points, strips, then the plot.)
            _hits.Add(new Hit { Box = plot, Result = new HitTestResult { ChartArea = area, ChartElementType = ChartElementType.PlottingArea, Object = area } });
            // Only the Y axis strip lines are drawn, and always as horizontal bands. The real
            // chart also draws the strip lines of the X axis.
            for (int i = 0; i < ay.StripLines.Count; i++)
                DrawStrip(layout, ay.StripLines[i], i);
            // Grid lines here are solid and one pixel wide in the grid's LineColor. The grid's
            // LineWidth and LineDashStyle are not applied, although the real chart honours both.
            using (Pen grid = new Pen(ay.MajorGrid.LineColor))
                if (ay.MajorGrid.Enabled)
                    foreach (double v in Ticks(ay, ay.MajorGrid.Interval))
                        _g.DrawLine(grid, plot.Left, layout.Y(v), plot.Right, layout.Y(v));
            using (Pen grid = new Pen(ax.MajorGrid.LineColor))
                if (ax.MajorGrid.Enabled)
                    foreach (double v in Ticks(ax, ax.MajorGrid.Interval))
                        _g.DrawLine(grid, layout.X(v), plot.Top, layout.X(v), plot.Bottom);

            GraphicsState state = _g.Save();
            _g.SetClip(RectangleF.Inflate(plot, 1, 1));
            DrawSeries(layout, series);
            _g.Restore(state);

            _g.DrawLine(Pens.Black, plot.Left, plot.Top, plot.Left, plot.Bottom);
            _g.DrawLine(Pens.Black, plot.Left, plot.Bottom, plot.Right, plot.Bottom);

            // Y labels and tick marks.
            if (ay.LabelStyle.Enabled)
            {
                using (StringFormat right = new StringFormat { Alignment = StringAlignment.Far, LineAlignment = StringAlignment.Center })
                    foreach (double v in yTicks)
                    {
                        if (!ay.LabelStyle.IsEndLabelVisible && (v == ay.Minimum || v == ay.Maximum)) continue;
                        _g.DrawString(FormatValue(v, ay.LabelStyle.Format), yFont, Brushes.Black, new RectangleF(cell.Left + yTitle, layout.Y(v) - 10, yLabelWidth + 2, 20), right);
                    }
            }
            if (ay.MajorTickMark.TickMarkStyle != TickMarkStyle.None)
                foreach (double v in Ticks(ay, ay.MajorTickMark.Interval))
                    _g.DrawLine(Pens.Black, plot.Left - 4, layout.Y(v), plot.Left, layout.Y(v));
            if (ax.MajorTickMark.TickMarkStyle != TickMarkStyle.None)
                foreach (double v in Ticks(ax, ax.MajorTickMark.Interval))
                    _g.DrawLine(Pens.Black, layout.X(v), plot.Bottom, layout.X(v), plot.Bottom + 4);

            // X labels: the custom labels by row, or one label for each point position.
            if (ax.LabelStyle.Enabled && xLabelHeight > 0)
            {
                float rowHeight = xLabelHeight / xRows;
                if (ax.CustomLabels.Count > 0)
                {
                    foreach (CustomLabel label in ax.CustomLabels)
                    {
                        float from = Math.Max(plot.Left, layout.X(label.FromPosition)), to = Math.Min(plot.Right, layout.X(label.ToPosition));
                        if (to <= from || string.IsNullOrEmpty(label.Text)) continue;
                        using (StringFormat center = new StringFormat { Alignment = StringAlignment.Center })
                            _g.DrawString(Text(label.Text), xFont, Brushes.Black, new RectangleF(from, plot.Bottom + 4 + label.RowIndex * rowHeight, to - from, rowHeight), center);
                    }
                }
                else
                {
                    float lastRight = float.MinValue;
                    foreach (KeyValuePair<double, string> label in xLabels)
                    {
                        if (label.Key < ax.Minimum || label.Key > ax.Maximum) continue;
                        float x = layout.X(label.Key);
                        SizeF size = _g.MeasureString(label.Value, xFont);
                        if (ax.LabelStyle.Angle != 0)
                        {
                            GraphicsState rotated = _g.Save();
                            _g.TranslateTransform(x, plot.Bottom + 4);
                            _g.RotateTransform(ax.LabelStyle.Angle);
                            _g.DrawString(label.Value, xFont, Brushes.Black, ax.LabelStyle.Angle < 0 ? -size.Width : 0, 0);
                            _g.Restore(rotated);
                        }
                        else if (x - size.Width / 2 >= lastRight)
                        {
                            _g.DrawString(label.Value, xFont, Brushes.Black, x - size.Width / 2, plot.Bottom + 4);
                            lastRight = x + size.Width / 2;
                        }
                    }
                }
            }

            // Axis titles.
            using (StringFormat center = new StringFormat { Alignment = StringAlignment.Center })
            {
                if (xTitle > 0)
                    _g.DrawString(ax.Title, ax.TitleFont ?? _chart.Font, Brushes.Black, new RectangleF(plot.Left, cell.Bottom - xTitle, plot.Width, xTitle), center);
                if (yTitle > 0)
                {
                    GraphicsState rotated = _g.Save();
                    _g.TranslateTransform(cell.Left, plot.Bottom);
                    _g.RotateTransform(-90);
                    _g.DrawString(ay.Title, ay.TitleFont ?? _chart.Font, Brushes.Black, new RectangleF(0, 0, plot.Height, yTitle), center);
                    _g.Restore(rotated);
                }
            }

        }

        private static List<double> Ticks(Axis axis)
        {
            return Ticks(axis, axis.EffectiveInterval);
        }

        private static List<double> Ticks(Axis axis, double interval)
        {
            List<double> ticks = new List<double>();
            double min = axis.Minimum, max = axis.Maximum;
            if (double.IsNaN(min) || double.IsNaN(max) || !(interval > 0) || (max - min) / interval > 1000) return ticks;
            double start = Math.Ceiling(min / interval - 1e-9) * interval;
            for (double v = start; v <= max + interval * 1e-9; v += interval)
                ticks.Add(Math.Abs(v) < interval * 1e-9 ? 0d : v);
            return ticks;
        }

        /// <summary>The X labels: at each point position, the axis label of the first point there, else its X value.</summary>
        private static List<KeyValuePair<double, string>> XLabels(Axis axis, List<Series> series)
        {
            if (axis.CustomLabels.Count > 0)
                return axis.CustomLabels.Select(l => new KeyValuePair<double, string>((l.FromPosition + l.ToPosition) / 2, l.Text)).ToList();
            SortedDictionary<double, string> labels = new SortedDictionary<double, string>();
            foreach (Series s in series)
                for (int i = 0; i < s.Points.Count; i++)
                {
                    double x = XOf(s, i);
                    string text = s.Points[i].AxisLabel;
                    string existing;
                    if (!labels.TryGetValue(x, out existing) || (string.IsNullOrEmpty(existing) && !string.IsNullOrEmpty(text)))
                        labels[x] = text;
                }
            return labels.Select(l => new KeyValuePair<double, string>(l.Key, string.IsNullOrEmpty(l.Value) ? FormatValue(l.Key, axis.LabelStyle.Format) : Text(l.Value))).ToList();
        }

        private void DrawStrip(AreaLayout layout, StripLine strip, int index)
        {
            Axis axis = layout.Area.AxisY;
            List<double> starts = new List<double>();
            if (strip.Interval > 0)
            {
                double first = axis.Minimum + strip.IntervalOffset;
                for (double v = first; v < axis.Maximum && starts.Count < 1000; v += strip.Interval) starts.Add(v);
            }
            else
                starts.Add(strip.IntervalOffset);
            foreach (double from in starts)
            {
                double to = from + strip.StripWidth;
                float top = Math.Max(layout.Plot.Top, Math.Min(layout.Y(from), layout.Y(to)));
                float bottom = Math.Min(layout.Plot.Bottom, Math.Max(layout.Y(from), layout.Y(to)));
                if (bottom < layout.Plot.Top || top > layout.Plot.Bottom) continue;
                RectangleF band = new RectangleF(layout.Plot.Left, top, layout.Plot.Width, Math.Max(1, bottom - top));
                if (strip.BackColor.A > 0)
                    using (Brush brush = new SolidBrush(strip.BackColor))
                        _g.FillRectangle(brush, band);
                if (!string.IsNullOrEmpty(strip.Text))
                    _g.DrawString(Text(strip.Text), _chart.Font, Brushes.Black, band.Left + 2, band.Top - _chart.Font.GetHeight(_g));
                _hits.Add(new Hit { Box = RectangleF.Inflate(band, 0, 2), ToolTip = strip.ToolTip, Result = new HitTestResult { ChartArea = layout.Area, ChartElementType = ChartElementType.StripLines, Object = strip, PointIndex = index } });
            }
        }

        // ---------------------------------------------------------------- series

        private void DrawSeries(AreaLayout layout, List<Series> series)
        {
            Axis ax = layout.Area.AxisX;
            float unit = Math.Abs(layout.X(ax.Minimum + 1) - layout.X(ax.Minimum));
            float slot = unit * 0.8f;
            List<Series> clustered = series.Where(s => s.ChartType == SeriesChartType.Column || s.ChartType == SeriesChartType.RangeColumn).ToList();
            bool anyStacked = series.Any(s => s.ChartType == SeriesChartType.StackedColumn);
            int columns = clustered.Count + (anyStacked ? 1 : 0);
            float columnWidth = columns > 0 ? slot / columns : slot;
            Dictionary<double, double> stackUp = new Dictionary<double, double>(), stackDown = new Dictionary<double, double>();
            float zero = layout.Y(Math.Max(layout.Area.AxisY.Minimum, Math.Min(0, layout.Area.AxisY.Maximum)));
            List<Action> labels = new List<Action>();

            foreach (Series s in series)
            {
                int seriesIndex = _chart.Series.IndexOf(s);
                int column = s.ChartType == SeriesChartType.StackedColumn ? clustered.Count : clustered.IndexOf(s);
                List<PointF> line = new List<PointF>();
                for (int i = 0; i < s.Points.Count; i++)
                {
                    DataPoint p = s.Points[i];
                    double xv = XOf(s, i);
                    float x = layout.X(xv);
                    if (p.IsEmpty) continue;
                    Color color = PointColor(seriesIndex, p, i, false);
                    double y0 = p.YValues[0];
                    RectangleF bar = RectangleF.Empty;
                    PointF anchor;
                    switch (s.ChartType)
                    {
                        case SeriesChartType.Column:
                        case SeriesChartType.StackedColumn:
                        case SeriesChartType.RangeColumn:
                            double from = 0, to = y0;
                            if (s.ChartType == SeriesChartType.StackedColumn)
                            {
                                Dictionary<double, double> stack = y0 >= 0 ? stackUp : stackDown;
                                stack.TryGetValue(xv, out from);
                                to = from + y0;
                                stack[xv] = to;
                            }
                            else if (s.ChartType == SeriesChartType.RangeColumn && p.YValues.Length > 1)
                            {
                                from = p.YValues[0];
                                to = p.YValues[1];
                            }
                            float left = x - slot / 2 + Math.Max(0, column) * columnWidth;
                            float yFrom = s.ChartType == SeriesChartType.Column ? zero : layout.Y(from);
                            float yTo = layout.Y(to);
                            bar = new RectangleF(left, Math.Min(yFrom, yTo), columnWidth, Math.Max(1, Math.Abs(yFrom - yTo)));
                            using (Brush brush = MakeBrush(color, p.BackHatchStyle, p.BackGradientStyle, p.BackSecondaryColor, bar))
                                _g.FillRectangle(brush, bar);
                            if (!p.BorderColor.IsEmpty && p.BorderWidth > 0)
                                using (Pen pen = new Pen(p.BorderColor, p.BorderWidth))
                                {
                                    ApplyDash(pen, p.BorderDashStyle);
                                    _g.DrawRectangle(pen, bar.X, bar.Y, bar.Width, bar.Height);
                                }
                            anchor = new PointF(left + columnWidth / 2, yTo);
                            break;
                        // Every chart type other than the three column kinds comes here. Yet a
                        // connecting line is drawn only for Line and markers only for Line and
                        // Point. So a series of another type, such as Bar, Area or Spline, gets a
                        // hit box and its labels but no visible shape, unlike the real chart,
                        // which draws those types.
                        default:
                            anchor = new PointF(x, layout.Y(y0));
                            line.Add(anchor);
                            bar = new RectangleF(anchor.X - 5, anchor.Y - 5, 10, 10);
                            break;
                    }
                    _anchors[p] = anchor;
                    _hits.Add(new Hit { Box = bar, ToolTip = p.ToolTip, Result = new HitTestResult { ChartArea = layout.Area, ChartElementType = ChartElementType.DataPoint, Object = p, PointIndex = i, Series = s } });

                    string label = LabelOf(p, 0);
                    if (label != null)
                    {
                        Font font = p.Font ?? _chart.Font;
                        bool below = y0 < 0 && s.ChartType != SeriesChartType.RangeColumn;
                        labels.Add(() =>
                        {
                            SizeF size = _g.MeasureString(label, font);
                            _g.DrawString(label, font, Brushes.Black, anchor.X - size.Width / 2, below ? anchor.Y + 2 : anchor.Y - size.Height - 2);
                        });
                    }
                }
                if (s.ChartType == SeriesChartType.Line && line.Count > 1)
                    using (Pen pen = new Pen(SeriesColor(seriesIndex), Math.Max(1, s.BorderWidth)))
                    {
                        ApplyDash(pen, s.BorderDashStyle);
                        _g.DrawLines(pen, line.ToArray());
                    }
                for (int i = 0, k = 0; i < s.Points.Count; i++)
                {
                    DataPoint p = s.Points[i];
                    if (p.IsEmpty || (s.ChartType != SeriesChartType.Line && s.ChartType != SeriesChartType.Point)) continue;
                    MarkerStyle marker = p.MarkerStyle == MarkerStyle.None && s.ChartType == SeriesChartType.Point ? MarkerStyle.Circle : p.MarkerStyle;
                    DrawMarker(marker, line[k++], p.MarkerSize, PointColor(seriesIndex, p, i, false));
                }
            }
            foreach (Action label in labels) label();
        }

        private void DrawPie(Series s, RectangleF cell)
        {
            int seriesIndex = _chart.Series.IndexOf(s);
            string labelStyle = s["PieLabelStyle"] ?? "Inside";
            bool outside = string.Equals(labelStyle, "Outside", StringComparison.OrdinalIgnoreCase);
            float diameter = Math.Max(1, Math.Min(cell.Width, cell.Height) * (outside ? 0.6f : 0.9f));
            RectangleF circle = new RectangleF(cell.Left + (cell.Width - diameter) / 2, cell.Top + (cell.Height - diameter) / 2, diameter, diameter);
            PointF center = new PointF(circle.Left + diameter / 2, circle.Top + diameter / 2);
            double total = s.Points.Where(p => !p.IsEmpty).Sum(p => Math.Abs(p.YValues[0]));
            float angle = -90f;
            for (int i = 0; i < s.Points.Count; i++)
            {
                DataPoint p = s.Points[i];
                if (p.IsEmpty || total <= 0) continue;
                float sweep = (float)(Math.Abs(p.YValues[0]) / total * 360d);
                GraphicsPath slice = new GraphicsPath();
                if (sweep >= 359.99f) slice.AddEllipse(circle);
                else if (sweep > 0) slice.AddPie(circle.X, circle.Y, circle.Width, circle.Height, angle, sweep);
                if (sweep > 0)
                {
                    using (Brush brush = MakeBrush(PointColor(seriesIndex, p, i, true), p.BackHatchStyle, p.BackGradientStyle, p.BackSecondaryColor, circle))
                        _g.FillPath(brush, slice);
                    using (Pen pen = new Pen(p.BorderColor.IsEmpty ? Color.White : p.BorderColor))
                        _g.DrawPath(pen, slice);
                }
                double middle = (angle + sweep / 2) * Math.PI / 180;
                float reach = outside ? diameter * 0.62f : diameter * (s.ChartType == SeriesChartType.Doughnut ? 0.375f : 0.32f);
                PointF anchor = new PointF(center.X + reach * (float)Math.Cos(middle), center.Y + reach * (float)Math.Sin(middle));
                _anchors[p] = anchor;
                _hits.Add(new Hit { Shape = slice, ToolTip = p.ToolTip, Result = new HitTestResult { ChartArea = AreaOf(s), ChartElementType = ChartElementType.DataPoint, Object = p, PointIndex = i, Series = s } });
                angle += sweep;
            }
            if (s.ChartType == SeriesChartType.Doughnut)
                using (Brush hole = new SolidBrush(_chart.BackColor.A == 0 ? Color.White : _chart.BackColor))
                    _g.FillEllipse(hole, RectangleF.Inflate(circle, -diameter / 4, -diameter / 4));
            if (string.Equals(labelStyle, "Disabled", StringComparison.OrdinalIgnoreCase)) return;
            for (int i = 0; i < s.Points.Count; i++)
            {
                DataPoint p = s.Points[i];
                PointF anchor;
                if (!_anchors.TryGetValue(p, out anchor)) continue;
                string label = LabelOf(p, total);
                if (label == null) continue;
                Font font = p.Font ?? _chart.Font;
                SizeF size = _g.MeasureString(label, font);
                if (outside)
                {
                    // A leader line from the rim, and the text beside its end.
                    _g.DrawLine(Pens.Black, center.X + (anchor.X - center.X) * 0.8f, center.Y + (anchor.Y - center.Y) * 0.8f, anchor.X, anchor.Y);
                    _g.DrawString(label, font, Brushes.Black, anchor.X >= center.X ? anchor.X + 2 : anchor.X - size.Width - 2, anchor.Y - size.Height / 2);
                }
                else
                    _g.DrawString(label, font, Brushes.Black, anchor.X - size.Width / 2, anchor.Y - size.Height / 2);
            }
        }

        // ---------------------------------------------------------------- annotations

        private void DrawAnnotation(Annotation a)
        {
            if (!a.Visible) return;
            RectangleF? box = AnnotationBox(a);
            if (box == null) return;
            AreaLayout clip = null;
            ChartArea clipArea = AreaNamed(a.ClipToChartArea);
            if (clipArea != null) _areas.TryGetValue(clipArea, out clip);
            GraphicsState state = _g.Save();
            if (clip != null) _g.SetClip(RectangleF.Inflate(clip.Plot, 1, 1));
            a.Draw(_g, box.Value, _chart);
            _g.Restore(state);
            _hits.Add(new Hit { Box = RectangleF.Inflate(box.Value, 3, 3), ToolTip = a.ToolTip, Annotation = a, Result = new HitTestResult { ChartElementType = ChartElementType.Annotation, Object = a } });
        }

        private RectangleF? AnnotationBox(Annotation a)
        {
            AreaLayout layout = null;
            PointF anchor = PointF.Empty;
            bool anchored = false;
            DataPoint point = a.AnchorDataPoint;
            if (point != null)
            {
                if (point.Series == null || !_anchors.TryGetValue(point, out anchor)) return null;
                _areas.TryGetValue(AreaOf(point.Series), out layout);
                if (layout != null && !layout.IsPie && !double.IsNaN(a.AnchorY))
                    anchor.Y = layout.Y(a.AnchorY);
                anchor.Y += (float)(a.AnchorOffsetY * Bounds.Height / 100d);
                anchored = true;
            }
            else if (a.AxisX != null && a.AxisX.Area != null)
                _areas.TryGetValue(a.AxisX.Area, out layout);
            if (layout != null && layout.IsPie) layout = null;
            bool axisUnits = !a.IsSizeAlwaysRelative && layout != null;

            SizeF natural = a.DefaultSize(_g, _chart);
            float w, h;
            if (double.IsNaN(a.Width))
                w = (a is HorizontalLineAnnotation && layout != null) ? layout.Plot.Width : natural.Width;
            else
                w = axisUnits ? Math.Abs(layout.X(a.Width) - layout.X(0)) : (float)(a.Width * Bounds.Width / 100d);
            if (double.IsNaN(a.Height))
                h = (a is VerticalLineAnnotation && layout != null) ? layout.Plot.Height : natural.Height;
            else
                h = axisUnits ? Math.Abs(layout.Y(a.Height) - layout.Y(0)) : (float)(a.Height * Bounds.Height / 100d);

            if (anchored)
            {
                string name = a.AnchorAlignment.ToString();
                float left = name.EndsWith("Left") ? anchor.X : name.EndsWith("Right") ? anchor.X - w : anchor.X - w / 2;
                float top = name.StartsWith("Top") ? anchor.Y : name.StartsWith("Bottom") ? anchor.Y - h : anchor.Y - h / 2;
                return new RectangleF(left, top, w, h);
            }
            double x = double.IsNaN(a.X) ? 0 : a.X, y = double.IsNaN(a.Y) ? 0 : a.Y;
            if (axisUnits && a.AxisY != null)
            {
                float x0 = layout.X(x), y0 = layout.Y(y);
                float x1 = double.IsNaN(a.Width) ? x0 + w : layout.X(x + a.Width);
                float y1 = double.IsNaN(a.Height) ? y0 + h : layout.Y(y + a.Height);
                if (double.IsNaN(a.X) && a is HorizontalLineAnnotation) { x0 = layout.Plot.Left; x1 = layout.Plot.Right; }
                return new RectangleF(Math.Min(x0, x1), Math.Min(y0, y1), Math.Abs(x1 - x0), Math.Abs(y1 - y0));
            }
            return new RectangleF((float)(Bounds.Left + x * Bounds.Width / 100d), (float)(Bounds.Top + y * Bounds.Height / 100d), w, h);
        }

        // ---------------------------------------------------------------- hit tests

        public HitTestResult HitTest(PointF p)
        {
            for (int i = _hits.Count - 1; i >= 0; i--)
                if (_hits[i].Annotation == null && _hits[i].Contains(p))
                    return _hits[i].Result;
            return new HitTestResult();
        }

        public Annotation AnnotationAt(PointF p)
        {
            for (int i = _hits.Count - 1; i >= 0; i--)
                if (_hits[i].Annotation != null && _hits[i].Contains(p))
                    return _hits[i].Annotation;
            return null;
        }

        public string ToolTipAt(PointF p)
        {
            for (int i = _hits.Count - 1; i >= 0; i--)
                if (!string.IsNullOrEmpty(_hits[i].ToolTip) && _hits[i].Contains(p))
                    return Text(_hits[i].ToolTip);
            return null;
        }
    }
}
