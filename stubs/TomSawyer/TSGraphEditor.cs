// Stand-in for the graph editor component's editor (the component can't be had here): it keeps the
// graphs of its graph manager, maps them to the window through a zoom level and page centre, draws
// nodes, edges and labels plainly with GDI+, finds the object under a point, runs the mouse tools
// (select/move, zoom, marquee zoom, pan) and reports what happens to its event sink. The host
// window passes it its size, paint and mouse/key input.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.Drawing.Printing;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using TSEDefaultExtFactoryLib;

namespace TomSawyer
{
    public class TSGraphEditor
    {
        private readonly Control _host;
        private TSGraphManager _graphManager = new TSGraphManager();
        private readonly List<TSGraphObject> _selected = new List<TSGraphObject>();
        private readonly HashSet<int> _transparent = new HashSet<int>();
        private readonly Dictionary<TSQuickKeyAction, Tuple<int, TSModKey>> _quickKeys = new Dictionary<TSQuickKeyAction, Tuple<int, TSModKey>>();
        private readonly List<string> _licenses = new List<string>();
        private readonly HashSet<TSScrollBarType> _scrollBars = new HashSet<TSScrollBarType>();
        private bool _redraw = true;
        private int _pageChanges;
        private string _appName = "";
        private Point _lastDevice;
        private Point? _dragStart;
        private Point _dragLast;
        private bool _dragged;

        public TSGraphEditor(Control host)
        {
            _host = host;
            transform = new TSTransform();
            rangeModel = new TSRangeModel(transform);
        }

        /// <summary>Receives the editor's events.</summary>
        public _DTSGraphEditorEvents Sink { get; set; }

        public TSTransform transform { get; }
        public TSRangeModel rangeModel { get; }
        public TSObjectFactory factory { get; set; } = new DefaultExtFactory();
        public TSToolManager toolManager { get; set; } = new TSToolManager();
        public TSDisplayPreferences displayPreferences { get; set; } = new TSDisplayPreferences();
        public TSDisplayPreferencesDialog displayPreferencesDialog { get; set; } = new TSDisplayPreferencesDialog();
        public TSLayoutConstraintsDialog layoutConstraintsDialog { get; set; } = new TSLayoutConstraintsDialog();
        public TSLayoutPropertiesDialog layoutPropertiesDialog { get; set; } = new TSLayoutPropertiesDialog();
        public TSObjectInspector objectInspector { get; set; } = new TSObjectInspector();
        public TSOverviewWindow overviewWindow { get; set; } = new TSOverviewWindow();
        public TSCutCopyPasteControl cutCopyPasteControl { get; set; } = new TSCutCopyPasteControl();
        public TSGraphDisplay graphDisplay { get; } = new TSGraphDisplay();
        public int externalObjectInspector { get; set; }
        public int externalOverviewWindow { get; set; }
        public bool catchAllKeys { get; set; }
        public bool disableMouseMoveEvents { get; set; }
        public bool disableWarningOnDelete { get; set; }
        public bool enableKeyEventsDuringDrag { get; set; }
        public bool updateImmediatelyOnScroll { get; set; }
        public string licenseErrorText { get; set; } = "No valid licence key has been added for this feature.";
        public object nothingVariant => null;
        public int toolTipBkColor { get; set; } = 0xE1FFFF;
        public int toolTipTextColor { get; set; }
        public int toolTipInitialDelayTime { get; set; } = 500;
        public int toolTipMaxWidth { get; set; } = 300;
        public TSRect toolTipMargins { get; set; } = new TSRect(2, 2, 2, 2);

        /// <summary>The graph manager; setting another one (say, shared with a second editor) shows its graphs.</summary>
        public TSGraphManager graphManager
        {
            get => _graphManager;
            set { _graphManager = value ?? new TSGraphManager(); _selected.Clear(); Invalidate(); }
        }

        public TSGraph graph
        {
            get => _graphManager.selectedGraph ?? _graphManager.mainDisplayGraph;
            set => _graphManager.selectedGraph = value;
        }

        public TSGraph mainDisplayGraph
        {
            get => _graphManager.mainDisplayGraph;
            set => _graphManager.mainDisplayGraph = value;
        }

        public TSGraph selectedGraph => _graphManager.selectedGraph;

        // ---- licences: keys are kept, but the stand-in can verify none, so no feature is licensed.

        public void addLicense(string key) => _licenses.Add(key);
        public void clearLicenses() => _licenses.Clear();
        public bool checkLicense(TSLicenseFeature feature) => false;

        // ---- identity

        public void setAppName(string name) => _appName = name ?? "";
        public string getAppName() => _appName;
        public string getVersionString() => "5.5";
        public string getBuildString() => "stand-in";
        public string getTierString() => "";
        public string getTrackString() => "";

        public void AboutBox() =>
            MessageBox.Show(_host, "Graph editor " + getVersionString() + " (" + getBuildString() + ")", "About");

        // ---- the page: zoom level, centre, window size

        /// <summary>Sets the window size in pixels, keeping the page centre and zoom.</summary>
        public void SetDeviceSize(int width, int height)
        {
            width = Math.Max(1, width);
            height = Math.Max(1, height);
            if (width == transform.DeviceWidth && height == transform.DeviceHeight) return;
            transform.DeviceWidth = width;
            transform.DeviceHeight = height;
            ChangePage(transform.CenterX, transform.CenterY, transform.Zoom);
        }

        public double zoomLevel() => transform.Zoom;

        public void zoom(double level)
        {
            if (level > 0) ChangePage(transform.CenterX, transform.CenterY, level);
        }

        /// <summary>Shows the whole rectangle, as large as fits, centred.</summary>
        public void zoomToRect(TSRect rect)
        {
            if (rect == null) return;
            double w = Math.Max(rect.width, 1e-6), h = Math.Max(rect.height, 1e-6);
            double z = Math.Min(transform.DeviceWidth / w, transform.DeviceHeight / h);
            ChangePage(rect.x, rect.y, z);
        }

        /// <summary>Shows the whole graph with a small margin.</summary>
        public void fitInWindow()
        {
            var r = graph?.ContentBounds();
            if (r == null) return;
            double m = Math.Max(r.width, r.height) * 0.05;
            zoomToRect(new TSRect(r.left - m, r.top + m, r.right + m, r.bottom - m));
        }

        public void centerPageAt(double x, double y) => ChangePage(x, y, transform.Zoom);

        public void getPageCenter(ref double x, ref double y)
        {
            x = transform.CenterX;
            y = transform.CenterY;
        }

        /// <summary>Moves the page by dx, dy logical units.</summary>
        public void scrollBy(double dx, double dy) => ChangePage(transform.CenterX + dx, transform.CenterY + dy, transform.Zoom);

        /// <summary>
        /// The body is empty here, so scroll ranges are never recomputed, whereas the library's
        /// editor recalculates its scroll ranges when this is called.
        /// </summary>
        public void updateScrollRanges(bool fitRangeToGraph) { }

        public void enableScrollBars(TSScrollBarType type, bool enable)
        {
            if (enable) _scrollBars.Add(type); else _scrollBars.Remove(type);
        }

        public bool isScrollBarEnabled(TSScrollBarType type) => _scrollBars.Contains(type);

        /// <summary>Changes the page, asking the sink first (preScrollZoom may refuse) and telling it after.</summary>
        private void ChangePage(double cx, double cy, double zoom)
        {
            bool handled = false;
            int changes = _pageChanges;
            Sink?.preScrollZoom(cx, cy, zoom, ref handled);
            // A handler that moved the page itself has superseded this change.
            if (handled || changes != _pageChanges) return;
            _pageChanges++;
            transform.CenterX = cx;
            transform.CenterY = cy;
            transform.Zoom = zoom;
            Invalidate();
            handled = false;
            Sink?.postScrollZoom(ref handled);
        }

        public TSPoint devicePoint() => new TSPoint(_lastDevice.X, _lastDevice.Y);

        public TSPoint logicalPoint() =>
            new TSPoint(transform.inverseTransformPosition(_lastDevice.X, true), transform.inverseTransformPosition(_lastDevice.Y, false));

        // ---- drawing

        public void setRedraw(bool redraw)
        {
            _redraw = redraw;
            if (redraw) Invalidate();
        }

        public void Ctlinvalidate(bool immediateUpdate)
        {
            Invalidate();
            if (immediateUpdate) _host?.Update();
        }

        /// <summary>
        /// The rectangle is ignored in this stub: the whole window is invalidated, unlike the
        /// library, which repaints only the given region.
        /// </summary>
        public void invalidateDeviceRect(TSRect rect, bool immediateUpdate) => Ctlinvalidate(immediateUpdate);
        public void invalidateLogicalRect(TSRect rect, bool immediateUpdate) => Ctlinvalidate(immediateUpdate);

        private void Invalidate()
        {
            if (_redraw) _host?.Invalidate();
        }

        public void makeTransparent(int color) => _transparent.Add(color);
        public void makeOpaque(int color) => _transparent.Remove(color);
        public bool isTransparent(int color) => _transparent.Contains(color);

        /// <summary>Draws the graph on the window's graphics.</summary>
        public void Paint(Graphics g)
        {
            g.Clear(Color.White);
            if (!_redraw || graph == null) return;
            g.SmoothingMode = SmoothingMode.AntiAlias;
            DrawGraph(g, graph, transform, false);
        }

        private void DrawGraph(Graphics g, TSDGraph gr, TSTransform t, bool selectedOnly)
        {
            foreach (var n in gr.Nodes.Where(n => n.visible && (!selectedOnly || _selected.Contains(n))))
            {
                if (n.foldGraph != null && n.expanded)
                {
                    var r = DeviceRect(n.getBoundingRect(false), t);
                    using (var pen = new Pen(Color.Gray)) g.DrawRectangle(pen, r.X, r.Y, r.Width, r.Height);
                    DrawGraph(g, n.foldGraph, t, selectedOnly);
                }
                else DrawNode(g, n, t);
            }
            foreach (var e in gr.Edges) DrawEdge(g, e, t);
            foreach (var n in gr.Nodes.Where(n => n.visible && (!selectedOnly || _selected.Contains(n))))
                foreach (TSNodeLabel l in n.labelList) DrawLabel(g, l, t);
            foreach (var l in gr.Labels.Where(l => l.visible)) DrawLabel(g, l, t);
        }

        private static RectangleF DeviceRect(TSRect r, TSTransform t) =>
            RectangleF.FromLTRB(t.transformX(r.left), t.transformY(r.top), t.transformX(r.right), t.transformY(r.bottom));

        private static Color FromRgb(int rgb) => Color.FromArgb(rgb & 0xFF, (rgb >> 8) & 0xFF, (rgb >> 16) & 0xFF);

        private void DrawNode(Graphics g, TSNode n, TSTransform t)
        {
            var r = DeviceRect(n.getBoundingRect(false), t);
            if (r.Width < 1 || r.Height < 1) return;
            var v = n.view;
            if (v is TSEPictureView pv && pv.Picture != null)
                g.DrawImage(pv.Picture, r);
            else if (v is TSEShapeView sv)
            {
                using (var b = new SolidBrush(FromRgb(sv.backgroundColor)))
                {
                    if (sv.shape == TSENodeShape.teiNSEllipse) g.FillEllipse(b, r);
                    else g.FillRectangle(b, r);
                }
            }
            else
            {
                if (!isTransparent(v.backgroundColor))
                    using (var b = new SolidBrush(FromRgb(v.backgroundColor))) g.FillRectangle(b, r);
                if (v.borderWidth > 0)
                    using (var p = new Pen(FromRgb(v.borderColor), Math.Max(1f, (float)(v.borderWidth * t.Zoom))))
                        g.DrawRectangle(p, r.X, r.Y, r.Width, r.Height);
            }
            if (_selected.Contains(n))
                using (var p = new Pen(Color.Blue) { DashStyle = DashStyle.Dash }) g.DrawRectangle(p, r.X - 2, r.Y - 2, r.Width + 4, r.Height + 4);
        }

        /// <summary>The node an edge end is drawn to: the node, or the collapsed fold node that holds it.</summary>
        private static TSNode Shown(TSNode n)
        {
            var shown = n;
            for (var owner = n.Owner; owner?.FoldNode != null; owner = owner.FoldNode.Owner)
                if (!owner.FoldNode.expanded) shown = owner.FoldNode;
            return shown;
        }

        private void DrawEdge(Graphics g, TSEdge e, TSTransform t)
        {
            var s = Shown(e.sourceNode);
            var d = Shown(e.targetNode);
            if (s == d || !s.visible || !d.visible || s.Owner == null || d.Owner == null) return;
            var pts = new List<PointF> { new PointF(t.transformX(s.x), t.transformY(s.y)) };
            pts.AddRange(e.Bends.Select(b => new PointF(t.transformX(b.x), t.transformY(b.y))));
            pts.Add(new PointF(t.transformX(d.x), t.transformY(d.y)));
            pts[0] = Clip(pts[1], pts[0], DeviceRect(s.getBoundingRect(false), t));
            pts[pts.Count - 1] = Clip(pts[pts.Count - 2], pts[pts.Count - 1], DeviceRect(d.getBoundingRect(false), t));
            var pv = e.view as TSEPropertyEdgeView;
            var color = FromRgb(e.view.color);
            using (var pen = new Pen(color, Math.Max(1f, (float)(e.view.width * t.Zoom))))
            {
                if (pv?.style == TSEEdgeStyle.teiESDashed) pen.DashStyle = DashStyle.Dash;
                if (pv?.style == TSEEdgeStyle.teiESDotted) pen.DashStyle = DashStyle.Dot;
                if (pv?.style == TSEEdgeStyle.esPolyBezier && pts.Count > 2) g.DrawCurve(pen, pts.ToArray());
                else g.DrawLines(pen, pts.ToArray());
            }
            if (pv == null || pv.arrowHeadStyle == TSEArrowHeadStyle.teiASNone) return;
            var tip = pts[pts.Count - 1];
            var from = pts[pts.Count - 2];
            double len = Math.Max(4, pv.ArrowLength * t.Zoom), half = Math.Max(2, pv.ArrowWidth * t.Zoom / 2);
            double dx = tip.X - from.X, dy = tip.Y - from.Y, dist = Math.Sqrt(dx * dx + dy * dy);
            if (dist < 1e-6) return;
            dx /= dist; dy /= dist;
            var b1 = new PointF((float)(tip.X - dx * len - dy * half), (float)(tip.Y - dy * len + dx * half));
            var b2 = new PointF((float)(tip.X - dx * len + dy * half), (float)(tip.Y - dy * len - dx * half));
            using (var brush = new SolidBrush(FromRgb(pv.arrowHeadColor)))
            using (var pen = new Pen(FromRgb(pv.arrowHeadColor)))
            {
                if (pv.arrowHeadStyle == TSEArrowHeadStyle.teiASSimpleArrow) g.DrawLines(pen, new[] { b1, tip, b2 });
                else g.FillPolygon(brush, new[] { tip, b1, b2 });
            }
        }

        /// <summary>Where the line from outside to the centre of the box first meets the box.</summary>
        private static PointF Clip(PointF outside, PointF centre, RectangleF box)
        {
            double dx = outside.X - centre.X, dy = outside.Y - centre.Y;
            if (Math.Abs(dx) < 1e-6 && Math.Abs(dy) < 1e-6) return centre;
            double sx = Math.Abs(dx) < 1e-6 ? double.MaxValue : box.Width / 2 / Math.Abs(dx);
            double sy = Math.Abs(dy) < 1e-6 ? double.MaxValue : box.Height / 2 / Math.Abs(dy);
            double s = Math.Min(1, Math.Min(sx, sy));
            return new PointF((float)(centre.X + dx * s), (float)(centre.Y + dy * s));
        }

        private void DrawLabel(Graphics g, TSLabel l, TSTransform t)
        {
            if (string.IsNullOrEmpty(l.name)) return;
            float size = (float)((double)l.view.Font.Size * t.Zoom);
            if (size < 2) return;
            var r = DeviceRect(l.getBoundingRect(false), t);
            var style = l.view.Font.Bold ? FontStyle.Bold : FontStyle.Regular;
            using (var f = new Font(l.view.Font.Name, Math.Min(size, 400f), style, GraphicsUnit.Pixel))
            using (var fmt = new StringFormat { LineAlignment = StringAlignment.Center })
            {
                fmt.Alignment = l.view.horizontalJustification == TSHorizontalJustification.hjLeft ? StringAlignment.Near
                    : l.view.horizontalJustification == TSHorizontalJustification.hjRight ? StringAlignment.Far : StringAlignment.Center;
                r.Inflate(r.Width, 0);
                if (l.view.horizontalJustification == TSHorizontalJustification.hjLeft) r.Offset(r.Width / 3, 0);
                if (l.view.horizontalJustification == TSHorizontalJustification.hjRight) r.Offset(-r.Width / 3, 0);
                g.DrawString(l.name, f, Brushes.Black, r, fmt);
            }
        }

        // ---- hit tests (device coordinates)

        private TSPoint ToLogical(int x, int y) =>
            new TSPoint(transform.inverseTransformPosition(x, true), transform.inverseTransformPosition(y, false));

        private IEnumerable<TSNode> VisibleNodes(TSDGraph g, bool deep)
        {
            foreach (var n in g.Nodes.Where(n => n.visible))
            {
                if (deep && n.foldGraph != null && n.expanded)
                    foreach (var c in VisibleNodes(n.foldGraph, true)) yield return c;
                yield return n;
            }
        }

        public TSNode nodeAtPoint(int x, int y, TSGraph startGraph, bool deep)
        {
            var g = startGraph ?? graph;
            if (g == null) return null;
            var p = ToLogical(x, y);
            return VisibleNodes(g, deep).Reverse().FirstOrDefault(n => n.getBoundingRect(false).contains(p.x, p.y));
        }

        public TSLabel labelAtPoint(int x, int y, TSGraph startGraph, bool deep)
        {
            var g = startGraph ?? graph;
            if (g == null) return null;
            var p = ToLogical(x, y);
            foreach (var n in VisibleNodes(g, deep).Reverse())
                foreach (TSNodeLabel l in n.labelList)
                    if (l.getBoundingRect(false).contains(p.x, p.y)) return l;
            return g.Labels.LastOrDefault(l => l.visible && l.getBoundingRect(false).contains(p.x, p.y));
        }

        public TSEdge edgeAtPoint(int x, int y, TSGraph startGraph, bool deep)
        {
            var g = startGraph ?? graph;
            if (g == null) return null;
            var p = ToLogical(x, y);
            double tol = 4 / transform.Zoom;
            var box = new TSRect(p.x - tol, p.y + tol, p.x + tol, p.y - tol);
            var edges = deep ? g.AllEdges() : g.Edges;
            return edges.Reverse().FirstOrDefault(e => Shown(e.sourceNode) != Shown(e.targetNode) && e.intersectsRect(box));
        }

        /// <summary>
        /// Always null in this stub, since no connectors are hit-tested, whereas the library
        /// returns the connector found under the point.
        /// </summary>
        public TSConnector connectorAtPoint(int x, int y, TSGraph startGraph, bool deep) => null;

        /// <summary>The object under the point: a label, else a node, else an edge (null when none).</summary>
        public TSGraphObject graphObjectAtPoint(int x, int y, TSGraph startGraph, bool deep) =>
            (TSGraphObject)labelAtPoint(x, y, startGraph, deep) ?? (TSGraphObject)nodeAtPoint(x, y, startGraph, deep) ?? edgeAtPoint(x, y, startGraph, deep);

        public TSGraph graphAtPoint(int x, int y)
        {
            var n = nodeAtPoint(x, y, null, true);
            return n?.Owner as TSGraph ?? graph;
        }

        /// <summary>The nodes, edges and labels of the graph that touch the logical rectangle.</summary>
        public TSDList buildListTouchingRect(TSRect rect, TSGraph g)
        {
            var list = new TSDList();
            g = g ?? graph;
            if (g == null || rect == null) return list;
            foreach (var n in VisibleNodes(g, false).Where(n => n.getBoundingRect(false).intersects(rect))) list.append(n);
            foreach (var e in g.Edges.Where(e => e.intersectsRect(rect))) list.append(e);
            foreach (var l in g.Labels.Where(l => l.getBoundingRect(false).intersects(rect))) list.append(l);
            return list;
        }

        // ---- mouse and keys from the host window

        private static TSModKey Keys(short shift) => (TSModKey)shift;

        /// <summary>A button press at a device point: the sink hears MouseDown, then the button's OnObject event.</summary>
        public void MouseDown(short button, short shift, int x, int y)
        {
            _lastDevice = new Point(x, y);
            Sink?.MouseDown(button, shift, x, y);
            var obj = (TSGraphObject)graphObjectAtPoint(x, y, null, true) ?? graph;
            bool handled = false;
            if ((button & 1) != 0)
            {
                Sink?.leftMouseDownOnObject(obj, Keys(shift), x, y, ref handled);
                if (!handled) StartTool(obj, shift, x, y);
            }
            else if ((button & 2) != 0) Sink?.rightMouseDownOnObject(obj, Keys(shift), x, y, ref handled);
        }

        public void MouseUp(short button, short shift, int x, int y)
        {
            _lastDevice = new Point(x, y);
            Sink?.MouseUp(button, shift, x, y);
            var obj = (TSGraphObject)graphObjectAtPoint(x, y, null, true) ?? graph;
            bool handled = false;
            if ((button & 1) != 0)
            {
                EndTool(button, x, y);
                Sink?.leftMouseUpOnObject(obj, Keys(shift), x, y, ref handled);
            }
            else if ((button & 2) != 0)
            {
                if (ToolName == "TSMouseZoomTool") zoom(transform.Zoom / 2);
                Sink?.rightMouseUpOnObject(obj, Keys(shift), x, y, ref handled);
            }
        }

        public void MouseMove(short button, short shift, int x, int y)
        {
            _lastDevice = new Point(x, y);
            if (!disableMouseMoveEvents) Sink?.MouseMove(button, shift, x, y);
            if (_dragStart != null && (button & 1) != 0) DragTool(x, y);
            var obj = graphObjectAtPoint(x, y, null, true);
            if (obj != null && !disableMouseMoveEvents)
            {
                bool handled = false;
                Sink?.mouseMoveOnObject(obj, (TSMouseButton)button, Keys(shift), x, y, ref handled);
            }
        }

        public void DoubleClick(short shift, int x, int y)
        {
            _lastDevice = new Point(x, y);
            var obj = (TSGraphObject)graphObjectAtPoint(x, y, null, true) ?? graph;
            bool handled = false;
            Sink?.doubleClickOnObject(obj, Keys(shift), x, y, ref handled);
        }

        public void KeyDown(ref short keyCode, short shift)
        {
            Sink?.KeyDown(ref keyCode, shift);
            if (keyCode == (short)System.Windows.Forms.Keys.Delete && _selected.Count > 0) deleteSelected();
        }

        public void KeyUp(ref short keyCode, short shift) => Sink?.KeyUp(ref keyCode, shift);
        public void KeyPress(ref short keyAscii) => Sink?.KeyPress(ref keyAscii);

        /// <summary>Replays the last mouse point as the given event.</summary>
        public void sendMouseEvent(TSMouseEventType type)
        {
            int x = _lastDevice.X, y = _lastDevice.Y;
            switch (type)
            {
                case TSMouseEventType.tsmeLeftDown: MouseDown(1, 0, x, y); break;
                case TSMouseEventType.tsmeLeftUp: MouseUp(1, 0, x, y); break;
                case TSMouseEventType.tsmeRightDown: MouseDown(2, 0, x, y); break;
                case TSMouseEventType.tsmeRightUp: MouseUp(2, 0, x, y); break;
                case TSMouseEventType.tsmeDoubleClick: DoubleClick(0, x, y); break;
            }
        }

        private string ToolName => toolManager?.rootTool?.Name ?? "TSTool";

        private void StartTool(TSGraphObject obj, short shift, int x, int y)
        {
            _dragStart = new Point(x, y);
            _dragLast = _dragStart.Value;
            _dragged = false;
            if (ToolName == "TSTool" || ToolName == "TSSelectTool")
            {
                bool add = (shift & 1) != 0;
                var list = new TSDList();
                if (obj is TSNode || obj is TSEdge || obj is TSLabel) list.append(obj);
                if (!add && !(obj != null && _selected.Contains(obj))) Select(new TSDList(), TSSelectionType.tsstDeselect, true);
                if (list.length > 0) Select(list, TSSelectionType.tsstSelect, false);
            }
        }

        private void Select(TSDList list, TSSelectionType type, bool clear)
        {
            var nodes = new TSDList(list.Items.OfType<TSNode>());
            var edges = new TSDList(list.Items.OfType<TSEdge>());
            var labels = new TSDList(list.Items.OfType<TSLabel>());
            bool handled = false;
            Sink?.preSelect(nodes, edges, labels, new TSDList(), type, ref handled);
            if (handled) return;
            if (clear) _selected.Clear();
            foreach (TSGraphObject o in list) if (!_selected.Contains(o)) _selected.Add(o);
            Invalidate();
            handled = false;
            Sink?.postSelect(nodes, edges, labels, new TSDList(), type, ref handled);
        }

        private void DragTool(int x, int y)
        {
            int dx = x - _dragLast.X, dy = y - _dragLast.Y;
            if (dx == 0 && dy == 0) return;
            _dragged = true;
            switch (ToolName)
            {
                case "TSPanningTool":
                    scrollBy(-dx / transform.Zoom, dy / transform.Zoom);
                    break;
                case "TSTool":
                case "TSSelectTool":
                    var nodes = new TSDList(_selected.OfType<TSNode>());
                    if (nodes.length == 0) break;
                    int ldx = (int)Math.Round(dx / transform.Zoom), ldy = (int)Math.Round(-dy / transform.Zoom);
                    var edges = new TSDList();
                    var labels = new TSDList();
                    bool handled = false;
                    Sink?.preMoveObjects(nodes, edges, labels, ldx, ldy, ref handled);
                    if (handled) break;
                    foreach (TSNode n in nodes) n.moveTo(n.x + dx / transform.Zoom, n.y - dy / transform.Zoom);
                    Invalidate();
                    handled = false;
                    Sink?.postMoveObjects(nodes, edges, labels, ldx, ldy, ref handled);
                    break;
            }
            _dragLast = new Point(x, y);
        }

        private void EndTool(short button, int x, int y)
        {
            var start = _dragStart;
            _dragStart = null;
            if (start == null) return;
            switch (ToolName)
            {
                case "TSMouseZoomTool":
                    var p = ToLogical(x, y);
                    ChangePage(p.x, p.y, transform.Zoom * 2);
                    break;
                case "TSMarqueeZoomTool":
                    if (!_dragged) break;
                    var a = ToLogical(start.Value.X, start.Value.Y);
                    var b = ToLogical(x, y);
                    var r = new TSRect(a.x, a.y, b.x, b.y);
                    bool handled = false;
                    Sink?.postDrawMarquee(r, false, ref handled);
                    if (!handled) zoomToRect(r);
                    break;
            }
        }

        // ---- editing

        /// <summary>Removes the selected objects, asking the sink before each one.</summary>
        public void deleteSelected()
        {
            var g = graph;
            foreach (var o in _selected.ToList())
            {
                bool handled = false;
                Sink?.preDeleteObject(o, ref handled);
                if (handled) continue;
                if (o is TSNode n) g.removeNode(n);
                else if (o is TSEdge e) g.removeEdge(e);
                else if (o is TSGraphLabel l) g.removeLabel(l);
                else if (o is TSNodeLabel nl) nl.ownerNode.removeLabel(nl);
            }
            _selected.Clear();
            Invalidate();
            bool done = false;
            Sink?.postDeleteObjects(ref done);
        }

        public void blinkSelectedObjects() => Ctlinvalidate(true);

        /// <summary>Edits a label's (or node's first label's) text in a box over it; the sink may change or refuse the text.</summary>
        public void inPlaceTextEdit(TSGraphObject obj, TSPoint logicalPoint)
        {
            TSLabel label = obj as TSLabel ?? (obj as TSNode)?.labelList.Items.OfType<TSLabel>().FirstOrDefault();
            if (label == null || _host == null) return;
            var r = DeviceRect(label.getBoundingRect(false), transform);
            var box = new TextBox { Text = label.name, Bounds = Rectangle.Round(r) };
            box.Width = Math.Max(box.Width, 60);
            bool closed = false;
            Action commit = () =>
            {
                if (closed) return;
                closed = true;
                string text = box.Text;
                bool handled = false;
                Sink?.postInPlaceEdit(label, ref text, ref handled);
                if (!handled) label.name = text;
                _host.Controls.Remove(box);
                box.Dispose();
                Invalidate();
            };
            box.LostFocus += (s, e) => commit();
            box.KeyDown += (s, e) => { if (e.KeyCode == System.Windows.Forms.Keys.Enter) commit(); };
            _host.Controls.Add(box);
            box.Focus();
        }

        public void setQuickKey(TSQuickKeyAction action, int key, TSModKey modKeys) => _quickKeys[action] = Tuple.Create(key, modKeys);
        /// <summary>
        /// This stub stores the alternate key in the same slot as the primary one, so it replaces
        /// the primary key instead of adding a second binding as the library does.
        /// </summary>
        public void setAlternateQuickKey(TSQuickKeyAction action, int key, TSModKey modKeys) => setQuickKey(action, key, modKeys);

        public void getQuickKey(TSQuickKeyAction action, ref int key, ref TSModKey modKeys)
        {
            if (_quickKeys.TryGetValue(action, out var k)) { key = k.Item1; modKeys = k.Item2; }
        }

        // ---- images

        /// <summary>Draws the logical rectangle (the whole graph when null) on a bitmap of the given size (0: the rectangle at the current zoom).</summary>
        public Bitmap RenderImage(TSRect rect, int width, int height, bool selectedOnly)
        {
            rect = rect ?? graph?.ContentBounds();
            if (rect == null || rect.width <= 0 || rect.height <= 0) return null;
            double z = transform.Zoom;
            if (width <= 0 && height <= 0) { width = (int)Math.Ceiling(rect.width * z); height = (int)Math.Ceiling(rect.height * z); }
            else if (width <= 0) width = (int)Math.Ceiling(rect.width * height / rect.height);
            else if (height <= 0) height = (int)Math.Ceiling(rect.height * width / rect.width);
            if (width <= 0 || height <= 0) return null;
            var t = new TSTransform { DeviceWidth = width, DeviceHeight = height, CenterX = rect.x, CenterY = rect.y, Zoom = Math.Min(width / rect.width, height / rect.height) };
            var bmp = new Bitmap(width, height);
            using (var g = Graphics.FromImage(bmp))
            {
                g.Clear(Color.White);
                g.SmoothingMode = SmoothingMode.AntiAlias;
                if (graph != null) DrawGraph(g, graph, t, selectedOnly);
            }
            return bmp;
        }

        private TSSaveImageErrorCode Save(string fileName, TSRect rect, int w, int h, bool selectedOnly, ImageFormat format, Action<Bitmap, string> save = null)
        {
            if (graph == null || (graph.Nodes.Count == 0 && graph.Labels.Count == 0)) return TSSaveImageErrorCode.tssiEmptyGraph;
            using (var bmp = RenderImage(rect, w, h, selectedOnly))
            {
                if (bmp == null) return TSSaveImageErrorCode.tssiInvalidSize;
                try
                {
                    if (save != null) save(bmp, fileName); else bmp.Save(fileName, format);
                }
                catch (Exception ex) when (ex is IOException || ex is UnauthorizedAccessException || ex is System.Runtime.InteropServices.ExternalException || ex is ArgumentException)
                {
                    return TSSaveImageErrorCode.tssiFileError;
                }
            }
            return TSSaveImageErrorCode.tssiNoError;
        }

        /// <summary>
        /// The bit depth and compression arguments are ignored here: the bitmap is written in the
        /// default format for a Bitmap, unlike the library, which honours them.
        /// </summary>
        public TSSaveImageErrorCode saveAsBMP(string fileName, TSRect rect, int w, int h, bool selectedOnly, short biBits, short biCompression) =>
            Save(fileName, rect, w, h, selectedOnly, ImageFormat.Bmp);

        public TSSaveImageErrorCode saveAsJPG(string fileName, TSRect rect, int w, int h, bool selectedOnly, short qualityPercent) =>
            Save(fileName, rect, w, h, selectedOnly, ImageFormat.Jpeg, (bmp, f) =>
            {
                var codec = ImageCodecInfo.GetImageEncoders().First(c => c.FormatID == ImageFormat.Jpeg.Guid);
                using (var p = new EncoderParameters(1))
                {
                    p.Param[0] = new EncoderParameter(System.Drawing.Imaging.Encoder.Quality, (long)Math.Max((short)1, Math.Min((short)100, qualityPercent)));
                    bmp.Save(f, codec, p);
                }
            });

        /// <summary>No metafile encoder is at hand: the picture is written as PNG under the given name.</summary>
        public TSSaveImageErrorCode saveAsEMF(string fileName, TSRect rect, int w, int h, bool selectedOnly, bool transparent, string description) =>
            Save(fileName, rect, w, h, selectedOnly, ImageFormat.Png);

        /// <summary>Writes the JPG and returns an HTML image map of it with one area (and title) per node.</summary>
        public string saveAsJPGWithHTML(string fileName, TSRect rect, int w, int h, bool selectedOnly, short qualityPercent,
            string imageAttributes, string mapAttributes, string areaAttributes, bool addHTTP)
        {
            rect = rect ?? graph?.ContentBounds();
            if (saveAsJPG(fileName, rect, w, h, selectedOnly, qualityPercent) != TSSaveImageErrorCode.tssiNoError) return "";
            using (var img = Image.FromFile(fileName)) { w = img.Width; h = img.Height; }
            var t = new TSTransform { DeviceWidth = w, DeviceHeight = h, CenterX = rect.x, CenterY = rect.y, Zoom = Math.Min(w / rect.width, h / rect.height) };
            string map = Path.GetFileNameWithoutExtension(fileName);
            var sb = new StringBuilder();
            sb.AppendFormat("<img src=\"{0}\" usemap=\"#{1}\" {2}>", Path.GetFileName(fileName), map, imageAttributes).AppendLine();
            sb.AppendFormat("<map name=\"{0}\" {1}>", map, mapAttributes).AppendLine();
            foreach (var n in graph.Nodes.Where(n => n.visible))
            {
                var r = Rectangle.Round(DeviceRect(n.getBoundingRect(false), t));
                sb.AppendFormat("<area shape=\"rect\" coords=\"{0},{1},{2},{3}\" title=\"{4}\" {5}>", r.Left, r.Top, r.Right, r.Bottom,
                    System.Net.WebUtility.HtmlEncode(n.toolTipText ?? ""), areaAttributes).AppendLine();
            }
            sb.AppendLine("</map>");
            return sb.ToString();
        }

        /// <summary>
        /// Only a bitmap is placed on the clipboard in this stub: the metafile and transparency
        /// flags are ignored, whereas the library honours them.
        /// </summary>
        public bool copyToClipboard(TSRect rect, int w, int h, bool selectedOnly, bool enhancedMetafile, bool transparent)
        {
            using (var bmp = RenderImage(rect, w, h, selectedOnly))
            {
                if (bmp == null) return false;
                Clipboard.SetImage(bmp);
                return true;
            }
        }

        /// <summary>Asks for a file name and saves the whole graph there, by its extension; returns the name ("" when cancelled).</summary>
        public string loadSaveAsImageDialog(string initialFilename, bool showHelpButton, bool showContextHelpButton, string helpFileName, string contextHelpFileName)
        {
            using (var d = new SaveFileDialog { FileName = initialFilename ?? "", Filter = "JPEG (*.jpg)|*.jpg|Bitmap (*.bmp)|*.bmp|PNG (*.emf)|*.emf" })
            {
                if (d.ShowDialog(_host) != DialogResult.OK) return "";
                string ext = Path.GetExtension(d.FileName).ToLowerInvariant();
                if (ext == ".bmp") saveAsBMP(d.FileName, null, 0, 0, false, 24, 0);
                else if (ext == ".emf") saveAsEMF(d.FileName, null, 0, 0, false, false, "");
                else saveAsJPG(d.FileName, null, 0, 0, false, 90);
                return d.FileName;
            }
        }

        // ---- printing

        private PrintDocument NewPrintDocument(string title)
        {
            var doc = new PrintDocument { DocumentName = string.IsNullOrEmpty(title) ? graphManager.printHelper.caption : title };
            doc.PrintPage += (s, e) =>
            {
                var ph = graphManager.printHelper;
                TSRect rect = ph.printCurrentWindow
                    ? new TSRect(rangeModel.xPageMin, rangeModel.yPageMax, rangeModel.xPageMax, rangeModel.yPageMin)
                    : graph?.ContentBounds();
                var area = e.MarginBounds;
                if (!string.IsNullOrEmpty(ph.caption))
                {
                    e.Graphics.DrawString(ph.caption, SystemFonts.DefaultFont, Brushes.Black, area.Left, area.Top);
                    area = Rectangle.FromLTRB(area.Left, area.Top + 20, area.Right, area.Bottom);
                }
                using (var bmp = RenderImage(rect, area.Width, area.Height, false))
                    if (bmp != null) e.Graphics.DrawImage(bmp, area.Location);
                if (ph.printBorder)
                    using (var pen = new Pen(FromRgb(ph.borderColor < 0 ? 0 : ph.borderColor), (float)Math.Max(1, ph.borderWidth)))
                        e.Graphics.DrawRectangle(pen, area);
            };
            return doc;
        }

        public void printGraph(string documentTitle, bool showPrintDialog, bool showProgressDialog)
        {
            using (var doc = NewPrintDocument(documentTitle))
            {
                if (showPrintDialog)
                    using (var d = new PrintDialog { Document = doc })
                        if (d.ShowDialog(_host) != DialogResult.OK) return;
                doc.Print();
            }
        }

        public void printPreview(string windowTitle, string documentTitle, bool canMoveParent)
        {
            using (var doc = NewPrintDocument(documentTitle))
            using (var d = new PrintPreviewDialog { Document = doc, Text = windowTitle ?? "" })
                d.ShowDialog(_host);
        }

        public void loadPrintSetupDialog(bool showHelpButton, bool showContextHelpButton, string helpFileName, string contextHelpFileName)
        {
            using (var doc = NewPrintDocument(""))
            using (var d = new PageSetupDialog { Document = doc, ShowHelp = showHelpButton })
                d.ShowDialog(_host);
        }

        /// <summary>Takes the given print settings as the print helper's, then shows the page setup dialog.</summary>
        public void loadPrintSetupDialogWithDefaults(bool showHelpButton, bool showContextHelpButton, string helpFileName, string contextHelpFileName,
            TSPrintArea printArea, TSPrintScaleBy scaleBy, int pageColumns, int pageRows, bool printCaption, string caption, int captionColor,
            stdole.StdFont captionFont, TSPrintCaptionPosition captionPosition, bool printBorder, double marginSize, double borderWidth,
            int borderColor, bool printCropMarks, bool printPageNumbers, bool printBackground, bool printGrid)
        {
            var ph = graphManager.printHelper;
            ph.printCurrentWindow = printArea == TSPrintArea.tspaCurrentWindow;
            ph.caption = printCaption ? caption ?? "" : "";
            ph.printBorder = printBorder;
            ph.borderWidth = borderWidth;
            ph.borderColor = borderColor;
            ph.printCropMarks = printCropMarks;
            loadPrintSetupDialog(showHelpButton, showContextHelpButton, helpFileName, contextHelpFileName);
        }

        public void loadSystemPrintDialog()
        {
            using (var doc = NewPrintDocument(""))
            using (var d = new PrintDialog { Document = doc })
                d.ShowDialog(_host);
        }

        /// <summary>Asks for a value; a number must lie between min and max. True when accepted.</summary>
        public bool loadInputDialog(string caption, string prompt, ref string buffer, TSInputDialogType type, double min, double max)
        {
            using (var f = new Form { Text = caption ?? "", FormBorderStyle = FormBorderStyle.FixedDialog, ClientSize = new Size(300, 100), StartPosition = FormStartPosition.CenterParent, MinimizeBox = false, MaximizeBox = false })
            {
                var label = new Label { Text = prompt ?? "", Bounds = new Rectangle(8, 8, 284, 20) };
                var box = new TextBox { Text = buffer ?? "", Bounds = new Rectangle(8, 32, 284, 20) };
                var ok = new Button { Text = "OK", DialogResult = DialogResult.OK, Bounds = new Rectangle(136, 66, 75, 23) };
                var cancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel, Bounds = new Rectangle(217, 66, 75, 23) };
                f.Controls.AddRange(new Control[] { label, box, ok, cancel });
                f.AcceptButton = ok;
                f.CancelButton = cancel;
                while (f.ShowDialog(_host) == DialogResult.OK)
                {
                    if (type == TSInputDialogType.tsidString) { buffer = box.Text; return true; }
                    if (double.TryParse(box.Text, out double v) && v >= min && v <= max && (type != TSInputDialogType.tsidInteger || v == Math.Floor(v)))
                    {
                        buffer = box.Text;
                        return true;
                    }
                    MessageBox.Show(f, "Enter a number from " + min + " to " + max + ".", caption ?? "");
                }
                return false;
            }
        }
    }
}
