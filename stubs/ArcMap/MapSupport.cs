// Stand-in for the ArcMap host program: what the host asks of the maps, layers and workspaces of the ArcObjects
// stand-in: creating a data frame, listing its layers, plain drawing of the features (outlines, each layer's
// definition query honoured through IFeatureLayer.Search; the selection over them in cyan), the window/map transformation tools use, and the
// workspace's own edit session.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Display;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;

namespace ArcMap
{
    internal static partial class MapSupport
    {
        private static readonly Color[] Palette = { Color.SteelBlue, Color.DarkGreen, Color.Firebrick, Color.DarkOrange, Color.Purple, Color.Teal, Color.SaddleBrown };

        public static IMap CreateMap(string name)
        {
            return new MapClass { Name = name };
        }

        public static string NameOf(IMap map) { return map == null ? "" : map.Name; }

        /// <summary>The map's top-level layers, top first.</summary>
        public static IEnumerable<ILayer> Layers(IMap map)
        {
            if (map == null) yield break;
            for (int i = 0; i < map.LayerCount; i++) yield return map.get_Layer(i);
        }

        public static string LayerName(ILayer layer) { return layer.Name; }
        public static bool LayerVisible(ILayer layer) { return layer.Visible; }
        public static void SetLayerVisible(ILayer layer, bool visible) { layer.Visible = visible; }

        public static int SelectionCount(IMap map)
        {
            int n = 0;
            foreach (IFeatureSelection fs in Layers(map).OfType<IFeatureSelection>())
                if (fs.SelectionSet != null) n += fs.SelectionSet.Count;
            return n;
        }

        /// <summary>The workspace of the focus map's first feature layer, for Start Editing.</summary>
        public static IWorkspace FirstWorkspace(IMap map)
        {
            foreach (ILayer l in Layers(map))
            {
                IFeatureLayer fl = l as IFeatureLayer;
                if (fl != null && fl.FeatureClass != null) return ((IDataset)fl.FeatureClass).Workspace;
            }
            return null;
        }

        // ---- the workspace's own edit session, which the editor drives ----
        public static void StartWorkspaceEditing(IWorkspace ws) { ((IWorkspaceEdit)ws).StartEditing(true); }
        public static void StopWorkspaceEditing(IWorkspace ws, bool save) { ((IWorkspaceEdit)ws).StopEditing(save); }
        public static void StartEditOperation(IWorkspace ws) { ((IWorkspaceEdit)ws).StartEditOperation(); }
        public static void StopEditOperation(IWorkspace ws) { ((IWorkspaceEdit)ws).StopEditOperation(); }
        public static void AbortEditOperation(IWorkspace ws) { ((IWorkspaceEdit)ws).AbortEditOperation(); }

        /// <summary>
        /// A summary of what the map shows (layers, names, visibility, definition queries, extent). The host compares it
        /// while idle, so a part's change followed by IActiveView.Refresh (which the stand-in's map leaves to the host) is drawn.
        /// </summary>
        public static string Signature(IMap map)
        {
            if (map == null) return "";
            System.Text.StringBuilder sb = new System.Text.StringBuilder(map.Name);
            AppendLayers(sb, Layers(map));
            IActiveView view = map as IActiveView;
            IEnvelope e = view == null ? null : view.Extent;
            if (e != null && !e.IsEmpty) sb.Append('|').Append(e.XMin).Append(',').Append(e.YMin).Append(',').Append(e.XMax).Append(',').Append(e.YMax);
            return sb.ToString();
        }

        private static void AppendLayers(System.Text.StringBuilder sb, IEnumerable<ILayer> layers)
        {
            foreach (ILayer l in layers)
            {
                sb.Append('|').Append(l.Name).Append(l.Visible ? '+' : '-');
                ITableDefinition def = l as ITableDefinition;
                if (def != null) sb.Append(def.DefinitionExpression);
                ICompositeLayer c = l as ICompositeLayer;
                if (c != null) { sb.Append('['); AppendLayers(sb, Enumerable.Range(0, c.Count).Select(c.get_Layer)); sb.Append(']'); }
            }
        }

        /// <summary>The map's device frame (the pixels its display transformation maps the extent onto).</summary>
        private static tagRECT FrameOf(IMap map)
        {
            IActiveView view = map as IActiveView;
            return view == null ? new tagRECT { right = 800, bottom = 600 } : view.ExportFrame;
        }

        /// <summary>Window pixels to the map's device frame (the coordinates a tool converts with ToMapPoint).</summary>
        public static Point ToDevice(IMap map, Rectangle bounds, int x, int y)
        {
            tagRECT f = FrameOf(map);
            return new Point(f.left + (int)Math.Round((double)x * (f.right - f.left) / Math.Max(1, bounds.Width)),
                             f.top + (int)Math.Round((double)y * (f.bottom - f.top) / Math.Max(1, bounds.Height)));
        }

        /// <summary>Draws the visible feature layers (group layers walked) in outline, points as small squares.</summary>
        public static void Draw(Graphics g, IMap map, Rectangle bounds)
        {
            IActiveView view = map as IActiveView;
            if (view == null || bounds.Width < 2 || bounds.Height < 2) return;
            IEnvelope extent = view.Extent;
            if (extent == null || extent.IsEmpty || extent.Width <= 0 || extent.Height <= 0) return;
            // The visible extent takes the window's shape, as ArcMap's does.
            double want = (double)bounds.Width / bounds.Height, have = extent.Width / extent.Height;
            if (Math.Abs(want - have) > 1e-6)
            {
                double cx = (extent.XMin + extent.XMax) / 2, cy = (extent.YMin + extent.YMax) / 2;
                double w = want > have ? extent.Height * want : extent.Width, h = want > have ? extent.Height : extent.Width / want;
                EnvelopeClass fitted = new EnvelopeClass { SpatialReference = extent.SpatialReference };
                fitted.PutCoords(cx - w / 2, cy - h / 2, cx + w / 2, cy + h / 2);
                view.Extent = fitted;
                extent = fitted;
            }
            Func<double, double, PointF> toScreen = (x, y) => new PointF(
                (float)((x - extent.XMin) / extent.Width * bounds.Width),
                (float)((extent.YMax - y) / extent.Height * bounds.Height));
            List<ILayer> layers = Layers(map).ToList();
            layers.Reverse(); // bottom layer first
            int colour = 0;
            foreach (ILayer layer in layers) DrawLayer(g, layer, toScreen, ref colour);
        }

        private static void DrawLayer(Graphics g, ILayer layer, Func<double, double, PointF> toScreen, ref int colour)
        {
            if (!layer.Visible) return;
            ICompositeLayer group = layer as ICompositeLayer;
            if (group != null)
            {
                for (int i = group.Count - 1; i >= 0; i--) DrawLayer(g, group.get_Layer(i), toScreen, ref colour);
                return;
            }
            IFeatureLayer fl = layer as IFeatureLayer;
            if (fl == null || fl.FeatureClass == null) return;
            using (Pen pen = new Pen(Palette[colour++ % Palette.Length], 1f))
            {
                IFeatureCursor cursor = fl.Search(null, true);
                for (IFeature f = cursor.NextFeature(); f != null; f = cursor.NextFeature())
                    DrawGeometry(g, pen, f.Shape, toScreen);
            }
            // the selected features over them, in ArcMap's selection colour
            ISelectionSet selected = layer is IFeatureSelection ? ((IFeatureSelection)layer).SelectionSet : null;
            if (selected == null || selected.Count == 0) return;
            ICursor rows;
            selected.Search(null, true, out rows);
            using (Pen pen = new Pen(Color.Cyan, 3f))
                for (IRow r = rows.NextRow(); r != null; r = rows.NextRow()) DrawGeometry(g, pen, ((IFeature)r).Shape, toScreen);
        }

        private static void DrawGeometry(Graphics g, Pen pen, IGeometry shape, Func<double, double, PointF> toScreen)
        {
            if (shape == null || shape.IsEmpty) return;
            IPoint pt = shape as IPoint;
            if (pt != null)
            {
                PointF p = toScreen(pt.X, pt.Y);
                g.DrawRectangle(pen, p.X - 2, p.Y - 2, 4, 4);
                return;
            }
            IGeometryCollection parts = shape as IGeometryCollection;
            if (parts != null && !(shape is IPointCollection && !(shape is IPolycurve)))
            {
                for (int i = 0; i < parts.GeometryCount; i++) DrawPart(g, pen, parts.get_Geometry(i) as IPointCollection, shape is IPolygon, toScreen);
                return;
            }
            IPointCollection pc = shape as IPointCollection;
            if (pc != null)
                for (int i = 0; i < pc.PointCount; i++) DrawGeometry(g, pen, pc.get_Point(i), toScreen);
        }

        private static void DrawPart(Graphics g, Pen pen, IPointCollection part, bool closed, Func<double, double, PointF> toScreen)
        {
            if (part == null || part.PointCount == 0) return;
            PointF[] pts = new PointF[part.PointCount];
            for (int i = 0; i < pts.Length; i++) { IPoint p = part.get_Point(i); pts[i] = toScreen(p.X, p.Y); }
            if (pts.Length == 1) g.DrawRectangle(pen, pts[0].X - 2, pts[0].Y - 2, 4, 4);
            else if (closed && pts.Length > 2) g.DrawPolygon(pen, pts);
            else g.DrawLines(pen, pts);
        }
    }
}
