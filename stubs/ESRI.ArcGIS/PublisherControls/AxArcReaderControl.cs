// Stand-in for the ArcReader ActiveX control (ESRI.ArcGIS.PublisherControls.AxArcReaderControl): a plain
// WinForms control (no ActiveX) that loads the stand-in's published map document (.pmf, see PmfDocument),
// shows a table of contents of its maps and layers, draws the current map plainly (polygons, lines and
// points of its shapefile layers), and carries the map tools (zoom in/out, pan, identify, measure), the
// extent history, print/page setup windows and the control's events. Only the members the parts call.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Printing;
using System.Linq;
using System.Windows.Forms;
using NetTopologySuite.Geometries;
using Point = System.Drawing.Point;

namespace ESRI.ArcGIS.PublisherControls
{
    public partial class AxArcReaderControl : Control, ISupportInitialize
    {
        private readonly TreeView _toc = new TreeView();
        private readonly Splitter _splitter = new Splitter();
        private readonly MapCanvas _canvas;
        private ARPageLayout _page;
        private object _currentView;
        private bool _fillingToc;

        public event EventHandler OnAfterScreenDraw;
        public event IARControlEvents_OnFocusARMapChangedEventHandler OnFocusARMapChanged;
        public event IARControlEvents_OnCurrentViewChangedEventHandler OnCurrentViewChanged;
        public event EventHandler OnDocumentUnloaded;

        public AxArcReaderControl()
        {
            _canvas = new MapCanvas(this) { Dock = DockStyle.Fill };
            _toc.Dock = DockStyle.Left;
            _toc.Width = 150;
            _toc.CheckBoxes = true;
            _toc.HideSelection = false;
            _toc.AfterCheck += Toc_AfterCheck;
            _toc.AfterSelect += Toc_AfterSelect;
            _splitter.Dock = DockStyle.Left;
            Controls.Add(_canvas);
            Controls.Add(_splitter);
            Controls.Add(_toc);
        }

        /// <summary>
        /// BeginInit and EndInit do nothing in this stub, unlike AxHost, whose initialization calls
        /// take part in creating the hosted ActiveX control from its persisted state.
        /// </summary>
        public void BeginInit() { }
        public void EndInit() { }

        /// <summary>The persisted state of the ActiveX control; the stand-in keeps nothing in it.</summary>
        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public AxHost.State OcxState { get; set; }

        /// <summary>
        /// There is no hosted ActiveX window here, so this is the handle of this WinForms control
        /// itself, and reading it creates that handle if it does not exist yet.
        /// </summary>
        public int hWnd { get { return Handle.ToInt32(); } }

        public ARPageLayout ARPageLayout { get { return _page; } }

        public esriARTool CurrentARTool { get; set; }

        public object CurrentView
        {
            get { return _currentView; }
            set
            {
                if (ReferenceEquals(value, _currentView)) return;
                _currentView = value;
                _canvas.Invalidate();
                OnCurrentViewChanged?.Invoke(this, new IARControlEvents_OnCurrentViewChangedEvent(value));
            }
        }

        public esriARViewType CurrentViewType
        {
            get
            {
                if (_currentView is ARMap) return esriARViewType.esriARViewTypeMap;
                if (_currentView is ARPageLayout) return esriARViewType.esriARViewTypePageLayout;
                return esriARViewType.esriARViewTypeNone;
            }
        }

        public bool TOCVisible
        {
            get { return _toc.Visible; }
            set { _toc.Visible = value; _splitter.Visible = value; }
        }

        public int TOCWidth
        {
            get { return _toc.Width; }
            set { _toc.Width = value; }
        }

        /// <summary>
        /// The fullRefresh argument is ignored: every call invalidates the whole control and its
        /// children, both the table of contents and the drawing canvas.
        /// </summary>
        public void Refresh(bool fullRefresh) { Invalidate(true); }

        /// <summary>True when the file is a published map document the control can open.</summary>
        public bool CheckDocument(string path) { return PmfDocument.Check(path); }

        /// <summary>
        /// The password argument is ignored in this stub, unlike the ArcReader control, which uses
        /// it to open password-protected published map documents.
        /// </summary>
        public void LoadDocument(string path, string password = "")
        {
            if (_page != null) UnloadDocument();
            _page = PmfDocument.Load(path);
            _page.Control = this;
            foreach (var m in _page.Maps) m.Control = this;
            _currentView = _page.FocusARMap;
            FillToc();
            _canvas.Invalidate();
            // The loaded document's focus map is announced once the load has returned, on the control's next
            // message, so a caller that opens its own data after LoadDocument hears which map is shown.
            ARPageLayout loaded = _page;
            if (IsHandleCreated)
                BeginInvoke(new Action(() => { if (ReferenceEquals(_page, loaded) && loaded.FocusARMap != null) FocusMapChanged(loaded.FocusARMap); }));
        }

        public void UnloadDocument()
        {
            if (_page == null) return;
            _page = null;
            _currentView = null;
            FillToc();
            _canvas.Invalidate();
            OnDocumentUnloaded?.Invoke(this, EventArgs.Empty);
        }

        /// <summary>Shows one of the control's own windows: print, page setup or identify results.</summary>
        public void ShowARWindow(esriARWindows window)
        {
            switch (window)
            {
                case esriARWindows.esriARWindowsPrint:
                    using (var dlg = new PrintDialog { Document = _canvas.PrintDocument, UseEXDialog = true })
                        if (dlg.ShowDialog(this) == DialogResult.OK) _canvas.PrintDocument.Print();
                    break;
                case esriARWindows.esriARWindowsPageSetup:
                    using (var dlg = new PageSetupDialog { Document = _canvas.PrintDocument })
                        dlg.ShowDialog(this);
                    break;
                case esriARWindows.esriARWindowsIdentify:
                    _canvas.ShowIdentify(new List<ARFeature>());
                    break;
            }
        }

        internal void FocusMapChanged(ARMap map)
        {
            if (_currentView is ARMap) _currentView = map;
            SelectTocMap(map);
            _canvas.Invalidate();
            OnFocusARMapChanged?.Invoke(this, new IARControlEvents_OnFocusARMapChangedEvent(map));
        }

        internal void Flash(IEnumerable<ARFeature> features) { _canvas.Flash(features.ToList()); }

        internal void AfterDraw() { OnAfterScreenDraw?.Invoke(this, EventArgs.Empty); }

        private void FillToc()
        {
            _fillingToc = true;
            _toc.BeginUpdate();
            _toc.Nodes.Clear();
            if (_page != null)
            {
                foreach (var m in _page.Maps)
                {
                    var mn = new TreeNode(m.Name) { Tag = m, Checked = true };
                    foreach (var l in m.Layers) mn.Nodes.Add(LayerNode(l));
                    _toc.Nodes.Add(mn);
                    if (ReferenceEquals(m, _page.FocusARMap)) { mn.Expand(); _toc.SelectedNode = mn; }
                }
            }
            _toc.EndUpdate();
            _fillingToc = false;
        }

        private static TreeNode LayerNode(ARLayer l)
        {
            var n = new TreeNode(l.Name) { Tag = l, Checked = l.Visible };
            foreach (var c in l.Children) n.Nodes.Add(LayerNode(c));
            if (l.IsGroupLayer) n.Expand();
            return n;
        }

        private void SelectTocMap(ARMap map)
        {
            _fillingToc = true;
            foreach (TreeNode n in _toc.Nodes)
                if (ReferenceEquals(n.Tag, map)) { n.Expand(); _toc.SelectedNode = n; }
            _fillingToc = false;
        }

        private void Toc_AfterCheck(object sender, TreeViewEventArgs e)
        {
            if (_fillingToc) return;
            if (e.Node.Tag is ARLayer l) { l.Visible = e.Node.Checked; _canvas.Invalidate(); }
        }

        private void Toc_AfterSelect(object sender, TreeViewEventArgs e)
        {
            if (_fillingToc || _page == null) return;
            var n = e.Node;
            while (n.Parent != null) n = n.Parent;
            if (n.Tag is ARMap m) _page.FocusARMap = m;
        }

        /// <summary>The drawing surface: draws the current view and carries the mouse tools.</summary>
        private sealed class MapCanvas : Control
        {
            private readonly AxArcReaderControl _owner;
            private Point? _down;
            private Point _now;
            private Envelope _dragStartExtent;
            private List<ARFeature> _flash = new List<ARFeature>();
            private readonly Timer _flashTimer = new Timer { Interval = 500 };
            private Coordinate[] _measure;
            private Form _identify;
            public readonly PrintDocument PrintDocument = new PrintDocument { DocumentName = "Map" };

            public MapCanvas(AxArcReaderControl owner)
            {
                _owner = owner;
                DoubleBuffered = true;
                BackColor = Color.White;
                SetStyle(ControlStyles.ResizeRedraw, true);
                _flashTimer.Tick += (s, e) => { _flashTimer.Stop(); _flash.Clear(); Invalidate(); };
                PrintDocument.PrintPage += (s, e) =>
                {
                    var map = FocusMap;
                    if (map != null) DrawMap(e.Graphics, map, e.MarginBounds);
                    e.HasMorePages = false;
                };
            }

            private ARMap FocusMap { get { return _owner._page == null ? null : _owner._page.FocusARMap; } }

            private static Envelope Fit(Envelope ext, Rectangle r)
            {
                // widen the extent to the aspect of the rectangle, about its centre
                double sx = ext.Width / Math.Max(1, r.Width), sy = ext.Height / Math.Max(1, r.Height);
                double s = Math.Max(sx, sy);
                var c = ext.Centre;
                return new Envelope(c.X - s * r.Width / 2, c.X + s * r.Width / 2, c.Y - s * r.Height / 2, c.Y + s * r.Height / 2);
            }

            private Rectangle MapRect { get { return _owner.CurrentViewType == esriARViewType.esriARViewTypePageLayout ? Rectangle.Inflate(ClientRectangle, -30, -30) : ClientRectangle; } }

            private Coordinate ToMap(Point p)
            {
                var map = FocusMap;
                var r = MapRect;
                var e = Fit(map.Extent ?? map.FullExtent, r);
                double s = e.Width / Math.Max(1, r.Width);
                return new Coordinate(e.MinX + (p.X - r.Left) * s, e.MaxY - (p.Y - r.Top) * s);
            }

            private static PointF ToScreen(Coordinate c, Envelope e, Rectangle r)
            {
                double s = r.Width / e.Width;
                return new PointF((float)(r.Left + (c.X - e.MinX) * s), (float)(r.Top + (e.MaxY - c.Y) * s));
            }

            protected override void OnPaint(PaintEventArgs pe)
            {
                base.OnPaint(pe);
                var g = pe.Graphics;
                var map = FocusMap;
                if (map != null)
                {
                    if (_owner.CurrentViewType == esriARViewType.esriARViewTypePageLayout)
                    {
                        g.Clear(Color.LightGray);
                        g.FillRectangle(Brushes.White, Rectangle.Inflate(ClientRectangle, -15, -15));
                        g.DrawRectangle(Pens.Black, MapRect);
                    }
                    DrawMap(g, map, MapRect);
                    DrawTracking(g);
                    _owner.AfterDraw();
                }
            }

            private void DrawMap(Graphics g, ARMap map, Rectangle r)
            {
                var e = Fit(map.Extent ?? map.FullExtent, r);
                var state = g.Save();
                g.SetClip(r);
                g.SmoothingMode = SmoothingMode.AntiAlias;
                foreach (var l in Enumerable.Reverse(map.Layers)) DrawLayer(g, l, e, r);
                foreach (var f in _flash) DrawGeometry(g, f.Shape, e, r, Color.Yellow, 3f);
                g.Restore(state);
            }

            private void DrawLayer(Graphics g, ARLayer l, Envelope e, Rectangle r)
            {
                if (!l.Visible) return;
                foreach (var c in Enumerable.Reverse(l.Children)) DrawLayer(g, c, e, r);
                foreach (var f in l.Features)
                    if (f.Shape != null && f.Shape.EnvelopeInternal.Intersects(e)) DrawGeometry(g, f.Shape, e, r, l.Color, 1f);
            }

            private static void DrawGeometry(Graphics g, NetTopologySuite.Geometries.Geometry geom, Envelope e, Rectangle r, Color colour, float width)
            {
                for (int i = 0; i < geom.NumGeometries; i++)
                {
                    var part = geom.GetGeometryN(i);
                    if (part is Polygon poly)
                    {
                        using (var path = new GraphicsPath(FillMode.Alternate))
                        {
                            path.AddPolygon(poly.ExteriorRing.Coordinates.Select(c => ToScreen(c, e, r)).ToArray());
                            foreach (var hole in poly.InteriorRings) path.AddPolygon(hole.Coordinates.Select(c => ToScreen(c, e, r)).ToArray());
                            if (width == 1f) using (var b = new SolidBrush(colour)) g.FillPath(b, path);
                            using (var p = new Pen(width == 1f ? Color.FromArgb(70, 70, 70) : colour, width)) g.DrawPath(p, path);
                        }
                    }
                    else if (part is LineString line && line.NumPoints > 1)
                    {
                        using (var p = new Pen(colour, Math.Max(width, 2f))) g.DrawLines(p, line.Coordinates.Select(c => ToScreen(c, e, r)).ToArray());
                    }
                    else if (part is NetTopologySuite.Geometries.Point pt)
                    {
                        var s = ToScreen(pt.Coordinate, e, r);
                        using (var b = new SolidBrush(colour)) g.FillRectangle(b, s.X - 3, s.Y - 3, 7, 7);
                        g.DrawRectangle(Pens.Black, s.X - 3, s.Y - 3, 7, 7);
                    }
                }
            }

            private void DrawTracking(Graphics g)
            {
                var tool = _owner.CurrentARTool;
                if (_down.HasValue && (tool == esriARTool.esriARToolMapZoomIn || tool == esriARTool.esriARToolMapZoomOut || tool == esriARTool.esriARToolLayoutZoomIn || tool == esriARTool.esriARToolLayoutZoomOut))
                {
                    var d = _down.Value;
                    using (var p = new Pen(Color.Black) { DashStyle = DashStyle.Dash })
                        g.DrawRectangle(p, Math.Min(d.X, _now.X), Math.Min(d.Y, _now.Y), Math.Abs(d.X - _now.X), Math.Abs(d.Y - _now.Y));
                }
                if (_measure != null)
                {
                    var map = FocusMap;
                    var e = Fit(map.Extent ?? map.FullExtent, MapRect);
                    var a = ToScreen(_measure[0], e, MapRect);
                    var b = ToScreen(_measure[1], e, MapRect);
                    using (var p = new Pen(Color.Red, 2f)) g.DrawLine(p, a, b);
                    g.DrawString("Distance: " + _measure[0].Distance(_measure[1]).ToString("0.###"), Font, Brushes.Black, b.X + 5, b.Y + 5);
                }
            }

            protected override void OnMouseDown(MouseEventArgs e)
            {
                base.OnMouseDown(e);
                if (e.Button != MouseButtons.Left || FocusMap == null) return;
                _down = e.Location;
                _now = e.Location;
                _dragStartExtent = FocusMap.Extent ?? FocusMap.FullExtent;
                if (_owner.CurrentARTool == esriARTool.esriARToolMapMeasure) _measure = new[] { ToMap(e.Location), ToMap(e.Location) };
            }

            protected override void OnMouseMove(MouseEventArgs e)
            {
                base.OnMouseMove(e);
                if (!_down.HasValue || FocusMap == null) return;
                _now = e.Location;
                switch (_owner.CurrentARTool)
                {
                    case esriARTool.esriARToolMapPan:
                    case esriARTool.esriARToolLayoutPan:
                        var map = FocusMap;
                        double s = Fit(_dragStartExtent, MapRect).Width / Math.Max(1, MapRect.Width);
                        double dx = (_now.X - _down.Value.X) * s, dy = (_now.Y - _down.Value.Y) * s;
                        map.Extent = new Envelope(_dragStartExtent.MinX - dx, _dragStartExtent.MaxX - dx, _dragStartExtent.MinY + dy, _dragStartExtent.MaxY + dy);
                        break;
                    case esriARTool.esriARToolMapMeasure:
                        _measure[1] = ToMap(e.Location);
                        break;
                }
                Invalidate();
            }

            protected override void OnMouseUp(MouseEventArgs e)
            {
                base.OnMouseUp(e);
                if (!_down.HasValue || FocusMap == null) return;
                var down = _down.Value;
                _down = null;
                var map = FocusMap;
                bool click = Math.Abs(e.X - down.X) < 4 && Math.Abs(e.Y - down.Y) < 4;
                switch (_owner.CurrentARTool)
                {
                    case esriARTool.esriARToolMapZoomIn:
                    case esriARTool.esriARToolLayoutZoomIn:
                        if (click) ZoomAt(map, ToMap(e.Location), 0.5);
                        else
                        {
                            Coordinate a = ToMap(down), b = ToMap(e.Location);
                            map.ChangeExtent(new Envelope(a, b));
                        }
                        break;
                    case esriARTool.esriARToolMapZoomOut:
                    case esriARTool.esriARToolLayoutZoomOut:
                        if (click) ZoomAt(map, ToMap(e.Location), 2);
                        else
                        {
                            var cur = map.Extent ?? map.FullExtent;
                            var box = new Envelope(ToMap(down), ToMap(e.Location));
                            double f = Math.Max(cur.Width / Math.Max(box.Width, 1e-9), cur.Height / Math.Max(box.Height, 1e-9));
                            ZoomAt(map, box.Centre, f);
                        }
                        break;
                    case esriARTool.esriARToolMapPan:
                    case esriARTool.esriARToolLayoutPan:
                        if (!click) map.ChangeExtent(map.Extent);
                        break;
                    case esriARTool.esriARToolMapIdentify:
                        ShowIdentify(Identify(map, e.Location));
                        break;
                    case esriARTool.esriARToolMapMeasure:
                        _measure[1] = ToMap(e.Location);
                        break;
                }
                Invalidate();
            }

            private static void ZoomAt(ARMap map, Coordinate c, double factor)
            {
                var cur = map.Extent ?? map.FullExtent;
                map.ChangeExtent(new Envelope(c.X - cur.Width * factor / 2, c.X + cur.Width * factor / 2, c.Y - cur.Height * factor / 2, c.Y + cur.Height * factor / 2));
            }

            /// <summary>The features of the map's visible layers under the point (3 pixels of tolerance).</summary>
            internal List<ARFeature> Identify(ARMap map, Point p)
            {
                var a = ToMap(new Point(p.X - 3, p.Y - 3));
                var b = ToMap(new Point(p.X + 3, p.Y + 3));
                var probe = new GeometryFactory().ToGeometry(new Envelope(a, b));
                return map.AllLayers().Where(l => l.Visible).SelectMany(l => l.Features)
                          .Where(f => f.Shape != null && f.Shape.Intersects(probe)).ToList();
            }

            internal void ShowIdentify(List<ARFeature> features)
            {
                if (_identify == null || _identify.IsDisposed)
                {
                    _identify = new Form { Text = "Identify Results", Size = new Size(360, 300), ShowInTaskbar = false, FormBorderStyle = FormBorderStyle.SizableToolWindow };
                    var list = new ListView { Dock = DockStyle.Fill, View = View.Details, FullRowSelect = true };
                    list.Columns.Add("Layer", 100);
                    list.Columns.Add("Field", 100);
                    list.Columns.Add("Value", 140);
                    _identify.Controls.Add(list);
                    _identify.Owner = FindForm();
                }
                var lv = (ListView)_identify.Controls[0];
                lv.Items.Clear();
                foreach (var f in features)
                    for (int i = 0; i < f.FieldCount; i++)
                        lv.Items.Add(new ListViewItem(new[] { f.Layer.Name, f.FieldName(i), Convert.ToString(f.Value(i)) }));
                _identify.Show();
                _flash = features;
                _flashTimer.Start();
                Invalidate();
            }

            internal void Flash(List<ARFeature> features)
            {
                _flash = features;
                Invalidate();
                _flashTimer.Stop();
                _flashTimer.Start();
            }

            protected override void Dispose(bool disposing)
            {
                if (disposing) { _flashTimer.Dispose(); PrintDocument.Dispose(); if (_identify != null) _identify.Dispose(); }
                base.Dispose(disposing);
            }
        }
    }
}
