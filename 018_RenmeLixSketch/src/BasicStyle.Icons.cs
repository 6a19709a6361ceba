using System.Drawing;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Geometry;

namespace RenmeLix.Sketch {
    public partial class Style {

        /// <summary>
        /// The style's 16 by 16 icon in lists. The layer's symbol is drawn through gdi32, which is
        /// not here, so the blank icon the style starts with stands.
        /// </summary>
        public Image GetSmallIcon(IFeatureLayer layer, Graphics g) {
            _CacheItem.Invalid = false;
            return _CacheItem.SmallIcon;
        }

        /// <summary>
        /// The style's 64 by 64 picture: its shape's outline drawn plainly, blank without a shape.
        /// </summary>
        public Image GetLargeIcon(IFeatureLayer layer) {
            if (_LargeIcon == null) {
                _LargeIcon = new Bitmap(64, 64);
                IPointCollection points = _Shape as IPointCollection;
                if (points != null && points.PointCount > 1) {
                    IEnvelope env = _Shape.Envelope;
                    double scale = 56 / System.Math.Max(System.Math.Max(env.Width, env.Height), 1e-9);
                    PointF[] pts = new PointF[points.PointCount];
                    for (int i = 0; i < pts.Length; i++) {
                        IPoint p = points.get_Point(i);
                        pts[i] = new PointF((float)(4 + (p.X - env.XMin) * scale), (float)(60 - (p.Y - env.YMin) * scale));
                    }
                    using (Graphics gr = Graphics.FromImage(_LargeIcon)) {
                        gr.DrawLines(Pens.Black, pts);
                    }
                }
            }
            return _LargeIcon;
        }
    }
}
