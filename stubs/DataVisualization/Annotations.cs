// Stand-in for the WinForms chart control (System.Windows.Forms.DataVisualization.Charting): annotations (lines,
// text, images, polygons and groups) drawn over the chart.
using System;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace System.Windows.Forms.DataVisualization.Charting
{
    /// <summary>A shape drawn over the chart. It stands at a data point (AnchorDataPoint, with AnchorY as the Y
    /// value when set), or at X/Y: in axis values when axes are given and IsSizeAlwaysRelative is off, else in
    /// percent of the chart. Width and Height are in percent of the chart when IsSizeAlwaysRelative is on (the
    /// default), else in axis units. AnchorAlignment tells which side of the shape touches the anchor.</summary>
    public abstract class Annotation : ChartNamedElement
    {
        protected Annotation()
        {
            AnchorAlignment = ContentAlignment.BottomCenter;
            Alignment = ContentAlignment.MiddleCenter;
            AnchorY = double.NaN;
            X = double.NaN;
            Y = double.NaN;
            Width = double.NaN;
            Height = double.NaN;
            IsSizeAlwaysRelative = true;
            LineColor = Color.Black;
            LineWidth = 1;
            LineDashStyle = ChartDashStyle.Solid;
            ForeColor = Color.Black;
            BackColor = Color.Empty;
            Visible = true;
            ClipToChartArea = "NotSet";
            ToolTip = "";
            SmartLabelStyle = new AnnotationSmartLabelStyle();
        }

        internal AnnotationCollection Collection { get; set; }

        public bool AllowMoving { get; set; }
        public bool AllowSelecting { get; set; }
        public bool AllowTextEditing { get; set; }
        public virtual ContentAlignment Alignment { get; set; }
        public virtual ContentAlignment AnchorAlignment { get; set; }
        public DataPoint AnchorDataPoint { get; set; }
        public double AnchorOffsetY { get; set; }
        public double AnchorY { get; set; }
        public Axis AxisX { get; set; }
        public Axis AxisY { get; set; }
        public virtual Color BackColor { get; set; }
        /// <summary>The name of the chart area outside of which the annotation is not drawn.</summary>
        public string ClipToChartArea { get; set; }
        public Color ForeColor { get; set; }
        public double Height { get; set; }
        public double Width { get; set; }
        public double X { get; set; }
        public double Y { get; set; }
        public bool IsSelected { get; set; }
        public virtual bool IsSizeAlwaysRelative { get; set; }
        public Color LineColor { get; set; }
        public ChartDashStyle LineDashStyle { get; set; }
        public int LineWidth { get; set; }
        public AnnotationSmartLabelStyle SmartLabelStyle { get; set; }
        public string ToolTip { get; set; }
        public bool Visible { get; set; }

        /// <summary>Moves the annotation to the end of its collection, so that it is drawn over the others.</summary>
        public void BringToFront()
        {
            AnnotationCollection collection = Collection;
            if (collection != null && collection.Remove(this))
                collection.Add(this);
        }

        /// <summary>Draws the annotation into <paramref name="box"/> (pixels).</summary>
        internal abstract void Draw(Graphics g, RectangleF box, Chart chart);

        /// <summary>The size in pixels when Width or Height is not set.</summary>
        internal virtual SizeF DefaultSize(Graphics g, Chart chart) { return new SizeF(0f, 0f); }

        internal Pen MakePen()
        {
            Pen pen = new Pen(LineColor, Math.Max(1, LineWidth));
            ChartRenderer.ApplyDash(pen, LineDashStyle);
            return pen;
        }
    }

    /// <summary>A straight line from the top-left to the bottom-right corner of its box.</summary>
    public class LineAnnotation : Annotation
    {
        public LineAnnotation() { }

        public override ContentAlignment Alignment { get { return base.Alignment; } set { base.Alignment = value; } }
        public override ContentAlignment AnchorAlignment { get { return base.AnchorAlignment; } set { base.AnchorAlignment = value; } }
        public override bool IsSizeAlwaysRelative { get { return base.IsSizeAlwaysRelative; } set { base.IsSizeAlwaysRelative = value; } }

        internal override void Draw(Graphics g, RectangleF box, Chart chart)
        {
            using (Pen pen = MakePen())
                g.DrawLine(pen, box.Left, box.Top, box.Right, box.Bottom);
        }
    }

    /// <summary>A horizontal line across its box (across the plot when no width is set).</summary>
    public class HorizontalLineAnnotation : LineAnnotation
    {
        public HorizontalLineAnnotation() { }

        internal override void Draw(Graphics g, RectangleF box, Chart chart)
        {
            using (Pen pen = MakePen())
                g.DrawLine(pen, box.Left, box.Top, box.Right, box.Top);
        }
    }

    /// <summary>A vertical line down its box.</summary>
    public class VerticalLineAnnotation : LineAnnotation
    {
        public VerticalLineAnnotation() { }

        internal override void Draw(Graphics g, RectangleF box, Chart chart)
        {
            using (Pen pen = MakePen())
                g.DrawLine(pen, box.Left, box.Top, box.Left, box.Bottom);
        }
    }

    /// <summary>Text in the annotation's ForeColor.</summary>
    public class TextAnnotation : Annotation
    {
        public TextAnnotation() { Text = ""; }

        public virtual string Text { get; set; }

        internal override SizeF DefaultSize(Graphics g, Chart chart)
        {
            return g.MeasureString(Text ?? "", chart.Font);
        }

        internal override void Draw(Graphics g, RectangleF box, Chart chart)
        {
            if (ForeColor.A == 0 || string.IsNullOrEmpty(Text)) return;
            using (Brush brush = new SolidBrush(ForeColor))
            using (StringFormat format = ChartRenderer.Format(Alignment))
                g.DrawString(Text, chart.Font, brush, box, format);
        }
    }

    /// <summary>An image registered in the chart's Images under the name in Image.</summary>
    public class ImageAnnotation : Annotation
    {
        public ImageAnnotation() { Image = ""; }

        public virtual string Image { get; set; }
        public override Color BackColor { get { return base.BackColor; } set { base.BackColor = value; } }

        internal override SizeF DefaultSize(Graphics g, Chart chart)
        {
            NamedImage image = chart.Images.FindByName(Image);
            return (image == null || image.Image == null) ? new SizeF(0f, 0f) : new SizeF(image.Image.Width, image.Image.Height);
        }

        internal override void Draw(Graphics g, RectangleF box, Chart chart)
        {
            NamedImage image = chart.Images.FindByName(Image);
            if (image != null && image.Image != null)
                g.DrawImage(image.Image, box);
        }
    }

    /// <summary>A path whose coordinates are in percent of the annotation's box.</summary>
    public class PolylineAnnotation : Annotation
    {
        public PolylineAnnotation() { GraphicsPath = new GraphicsPath(); }

        public GraphicsPath GraphicsPath { get; set; }

        internal GraphicsPath PathIn(RectangleF box)
        {
            GraphicsPath path = (GraphicsPath)GraphicsPath.Clone();
            using (Matrix matrix = new Matrix(box.Width / 100f, 0f, 0f, box.Height / 100f, box.Left, box.Top))
                path.Transform(matrix);
            return path;
        }

        internal override void Draw(Graphics g, RectangleF box, Chart chart)
        {
            using (GraphicsPath path = PathIn(box))
            using (Pen pen = MakePen())
                g.DrawPath(pen, path);
        }
    }

    /// <summary>A closed path filled with BackColor.</summary>
    public class PolygonAnnotation : PolylineAnnotation
    {
        public PolygonAnnotation() { }

        public override Color BackColor { get { return base.BackColor; } set { base.BackColor = value; } }

        internal override void Draw(Graphics g, RectangleF box, Chart chart)
        {
            using (GraphicsPath path = PathIn(box))
            {
                path.CloseAllFigures();
                if (BackColor.A > 0)
                    using (Brush brush = new SolidBrush(BackColor))
                        g.FillPath(brush, path);
                using (Pen pen = MakePen())
                    g.DrawPath(pen, path);
            }
        }
    }

    /// <summary>Annotations drawn together; the members' X, Y, Width and Height are in percent of the group's box.</summary>
    public class AnnotationGroup : Annotation
    {
        public AnnotationGroup() { Annotations = new AnnotationCollection(); }

        public AnnotationCollection Annotations { get; private set; }

        public override bool IsSizeAlwaysRelative { get { return base.IsSizeAlwaysRelative; } set { base.IsSizeAlwaysRelative = value; } }

        internal override void Draw(Graphics g, RectangleF box, Chart chart)
        {
            foreach (Annotation member in Annotations)
            {
                if (!member.Visible) continue;
                float x = box.Left + box.Width * (float)(double.IsNaN(member.X) ? 0d : member.X) / 100f;
                float y = box.Top + box.Height * (float)(double.IsNaN(member.Y) ? 0d : member.Y) / 100f;
                float w = box.Width * (float)(double.IsNaN(member.Width) ? 0d : member.Width) / 100f;
                float h = box.Height * (float)(double.IsNaN(member.Height) ? 0d : member.Height) / 100f;
                member.Draw(g, new RectangleF(x, y, w, h), chart);
            }
        }
    }
}
