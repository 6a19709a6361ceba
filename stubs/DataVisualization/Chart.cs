// Stand-in for the WinForms chart control (System.Windows.Forms.DataVisualization.Charting): the Chart control.
// It draws its areas, series, legends, titles and annotations plainly with GDI+ (ChartRenderer), saves itself as
// an image, hit-tests data points and strip lines, selects annotations on a click and shows tooltips.
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;

namespace System.Windows.Forms.DataVisualization.Charting
{
    public class Chart : Control
    {
        private readonly ToolTip _toolTip = new ToolTip();
        private string _shownToolTip = "";
        internal ChartRenderer LastLayout;

        public Chart()
        {
            SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.UserPaint | ControlStyles.ResizeRedraw, true);
            BackColor = Color.White;
            Size = new Size(300, 300);
            ChartAreas = new ChartAreaCollection { Owner = this };
            Series = new SeriesCollection { Owner = this };
            Legends = new LegendCollection { Owner = this };
            Titles = new TitleCollection { Owner = this };
            Annotations = new AnnotationCollection { Owner = this };
            Images = new NamedImagesCollection { Owner = this };
        }

        public ChartAreaCollection ChartAreas { get; private set; }
        public SeriesCollection Series { get; private set; }
        public LegendCollection Legends { get; private set; }
        public TitleCollection Titles { get; private set; }
        public AnnotationCollection Annotations { get; private set; }
        public NamedImagesCollection Images { get; private set; }

        /// <summary>The data the caller binds. Series without value members (all of the parts' series) keep the
        /// points the caller adds, so binding only redraws the chart.</summary>
        public object DataSource { get; set; }

        public void DataBind()
        {
            Invalidate();
        }

        /// <summary>Draws the chart at its current size into <paramref name="imageStream"/> in the given format.</summary>
        public void SaveImage(Stream imageStream, ChartImageFormat format)
        {
            if (imageStream == null) throw new ArgumentNullException("imageStream");
            using (Bitmap bitmap = new Bitmap(Math.Max(1, Width), Math.Max(1, Height)))
            {
                using (Graphics g = Graphics.FromImage(bitmap))
                    Render(g, new Rectangle(0, 0, bitmap.Width, bitmap.Height));
                bitmap.Save(imageStream, ToImageFormat(format));
            }
        }

        private static ImageFormat ToImageFormat(ChartImageFormat format)
        {
            switch (format)
            {
                case ChartImageFormat.Jpeg: return ImageFormat.Jpeg;
                case ChartImageFormat.Png: return ImageFormat.Png;
                default: return ImageFormat.Bmp;
            }
        }

        /// <summary>What lies at a point of the control: a data point, a strip line of an area's Y axis, the
        /// plotting area, or nothing.</summary>
        public HitTestResult HitTest(int x, int y)
        {
            ChartRenderer layout = Layout();
            return layout.HitTest(new PointF(x, y));
        }

        /// <summary>Lays the chart out afresh at its current size (drawn off screen) and returns the layout.</summary>
        private ChartRenderer Layout()
        {
            using (Bitmap bitmap = new Bitmap(Math.Max(1, ClientSize.Width), Math.Max(1, ClientSize.Height)))
            using (Graphics g = Graphics.FromImage(bitmap))
                Render(g, ClientRectangle);
            return LastLayout;
        }

        internal void Render(Graphics g, Rectangle bounds)
        {
            ChartRenderer renderer = new ChartRenderer(this, g, bounds);
            renderer.Draw();
            LastLayout = renderer;
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            Render(e.Graphics, ClientRectangle);
            base.OnPaint(e);
        }

        protected override void OnPaintBackground(PaintEventArgs pevent)
        {
            // The whole client area is painted in OnPaint.
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            // A click selects the selectable annotation under the mouse and clears the others.
            ChartRenderer layout = Layout();
            foreach (Annotation annotation in Annotations)
                annotation.IsSelected = annotation.AllowSelecting && layout.AnnotationAt(new PointF(e.X, e.Y)) == annotation;
            base.OnMouseDown(e);
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            string text = (LastLayout ?? Layout()).ToolTipAt(new PointF(e.X, e.Y)) ?? "";
            if (text != _shownToolTip)
            {
                _shownToolTip = text;
                _toolTip.SetToolTip(this, text);
            }
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing) _toolTip.Dispose();
            base.Dispose(disposing);
        }
    }

    /// <summary>The result of <see cref="Chart.HitTest"/>.</summary>
    public class HitTestResult
    {
        public HitTestResult()
        {
            ChartElementType = ChartElementType.Nothing;
            PointIndex = -1;
        }

        public ChartArea ChartArea { get; set; }
        public ChartElementType ChartElementType { get; set; }
        /// <summary>The element hit: a DataPoint, a StripLine, a ChartArea, or null.</summary>
        public object Object { get; set; }
        /// <summary>The index of the data point in its series, or of the strip line in its axis.</summary>
        public int PointIndex { get; set; }
        /// <summary>The series of the data point hit, or null.</summary>
        public Series Series { get; set; }
    }

    /// <summary>The arguments of a chart paint event.</summary>
    public class ChartPaintEventArgs : EventArgs
    {
    }
}
