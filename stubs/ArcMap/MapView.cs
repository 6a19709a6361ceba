// Stand-in for the ArcMap host program: the map window. It draws the focus map's layers plainly (MapSupport.Draw)
// and hands its mouse events to the application's current tool (ITool), in the map's device pixels. A rubber-band
// polygon a tool asks for (RubberPolygonClass.TrackNew) is drawn here by the user, as in ArcMap: each click adds a
// vertex, a double-click ends it, Escape drops it.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using ESRI.ArcGIS.SystemUI;

namespace ArcMap
{
    internal sealed class MapView : Control
    {
        private readonly HostApplication _app;

        public MapView(HostApplication app)
        {
            _app = app;
            SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.UserPaint | ControlStyles.ResizeRedraw, true);
            BackColor = Color.White;
            ESRI.ArcGIS.Display.RubberPolygonClass.Tracker = display => TrackPolygon();
        }

        private List<Point> _track;
        private bool _trackDone;

        /// <summary>The polygon the user draws from where the mouse is (null when dropped or with fewer than three vertices).</summary>
        private ESRI.ArcGIS.Geometry.IGeometry TrackPolygon()
        {
            ESRI.ArcGIS.Carto.IActiveView view = _app.HostDoc == null ? null : _app.HostDoc.FocusMap as ESRI.ArcGIS.Carto.IActiveView;
            if (view == null) return null;
            _track = new List<Point> { PointToClient(MousePosition) };
            _trackDone = false;
            while (!_trackDone && !IsDisposed)
            {
                Application.DoEvents();
                System.Threading.Thread.Sleep(10);
            }
            List<Point> track = _track;
            _track = null;
            Invalidate();
            if (track == null || track.Count < 3) return null;
            ESRI.ArcGIS.Geometry.PolygonClass polygon = new ESRI.ArcGIS.Geometry.PolygonClass();
            object missing = Type.Missing;
            foreach (Point w in track)
            {
                Point p = MapSupport.ToDevice(_app.HostDoc.FocusMap, ClientRectangle, w.X, w.Y);
                ((ESRI.ArcGIS.Geometry.IPointCollection)polygon).AddPoint(view.ScreenDisplay.DisplayTransformation.ToMapPoint(p.X, p.Y), ref missing, ref missing);
            }
            polygon.Close();
            return polygon;
        }

        protected override void OnKeyDown(KeyEventArgs e)
        {
            base.OnKeyDown(e);
            if (_track != null && e.KeyCode == Keys.Escape) { _track = null; _trackDone = true; }
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            HostDocument doc = _app.HostDoc;
            if (doc == null || doc.FocusMap == null) return;
            Shown(doc.FocusMap);
            try { MapSupport.Draw(e.Graphics, doc.FocusMap, ClientRectangle); }
            catch (Exception ex)
            {
                e.Graphics.DrawString("Drawing failed: " + ex.Message, Font, Brushes.DarkRed, 8, 8);
                Console.Error.WriteLine("ArcMap: drawing failed: " + ex);
            }
            if (_track != null && _track.Count > 1) e.Graphics.DrawLines(Pens.Black, _track.ToArray());
        }

        private ESRI.ArcGIS.Carto.IMap _shownMap;
        private Size _shownSize;

        /// <summary>A map newly shown, or shown at a new size, gets its device frame, so it announces its visible bounds as in ArcMap.</summary>
        private void Shown(ESRI.ArcGIS.Carto.IMap map)
        {
            if (map == _shownMap && ClientSize == _shownSize) return;
            _shownMap = map;
            _shownSize = ClientSize;
            ESRI.ArcGIS.Carto.IActiveView view = map as ESRI.ArcGIS.Carto.IActiveView;
            if (view != null) view.ScreenDisplay.DisplayTransformation.DeviceFrame = view.ExportFrame;
        }

        internal void UpdateCursor()
        {
            ITool tool = _app.CurrentITool;
            Cursor = Cursors.Default;
            if (tool == null) return;
            try
            {
                int handle = tool.Cursor;
                if (handle != 0) Cursor = new Cursor(new IntPtr(handle));
            }
            catch (Exception) { Cursor = Cursors.Cross; }
        }

        private static int ButtonOf(MouseButtons b)
        {
            return ((b & MouseButtons.Left) != 0 ? 1 : 0) | ((b & MouseButtons.Right) != 0 ? 2 : 0) | ((b & MouseButtons.Middle) != 0 ? 4 : 0);
        }

        /// <summary>The mouse position in the focus map's device frame, which the tools convert to map units.</summary>
        private Point Device(MouseEventArgs e)
        {
            HostDocument doc = _app.HostDoc;
            return doc == null || doc.FocusMap == null ? e.Location : MapSupport.ToDevice(doc.FocusMap, ClientRectangle, e.X, e.Y);
        }

        private void ToTool(Action<ITool> call)
        {
            ITool tool = _app.CurrentITool;
            if (tool == null) return;
            try { call(tool); }
            catch (Exception ex) { _app.ShowError("The tool failed", ex); }
        }

        protected override void OnMouseDown(MouseEventArgs e)
        {
            base.OnMouseDown(e);
            Focus();
            if (_track != null) { _track.Add(e.Location); Invalidate(); return; }
            Point p = Device(e);
            if (e.Button == MouseButtons.Right) ToTool(t => t.OnContextMenu(p.X, p.Y));
            ToTool(t => t.OnMouseDown(ButtonOf(e.Button), HostApplication.ShiftState(ModifierKeys), p.X, p.Y));
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            if (_track != null) return;
            Point p = Device(e);
            ToTool(t => t.OnMouseMove(ButtonOf(e.Button), HostApplication.ShiftState(ModifierKeys), p.X, p.Y));
        }

        protected override void OnMouseUp(MouseEventArgs e)
        {
            base.OnMouseUp(e);
            if (_track != null) return;
            Point p = Device(e);
            ToTool(t => t.OnMouseUp(ButtonOf(e.Button), HostApplication.ShiftState(ModifierKeys), p.X, p.Y));
            Invalidate();
        }

        protected override void OnDoubleClick(EventArgs e)
        {
            base.OnDoubleClick(e);
            if (_track != null) { _trackDone = true; return; }
            ToTool(t => t.OnDblClick());
            Invalidate();
        }
    }
}
