// Stand-in for the ArcObjects API (ESRI.ArcGIS.Controls): the map control, a plain WinForms control (no ActiveX)
// holding one map (data frame) with the members 015's scenario comparison panes call. It draws nothing itself:
// the host stand-in (stubs/ArcMap) sets Painter to its own plain map drawing. Written from the callers, not the
// real library.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Geometry;

namespace ESRI.ArcGIS.Controls
{
    public enum esriControlsMousePointer
    {
        esriPointerDefault = 0,
        esriPointerArrow = 1,
        esriPointerCrosshair = 2,
        esriPointerZoomIn = 13,
        esriPointerZoomOut = 14,
        esriPointerPan = 15,
        esriPointerPanning = 16,
        esriPointerIdentify = 17,
        esriPointerCustom = 99
    }

    public enum esriControlsDropAction
    {
        esriDropEnter = 0,
        esriDropOver = 1,
        esriDropLeave = 2,
        esriDropped = 3
    }

    public enum esriControlsDropEffect
    {
        esriDropEffectNone = 0,
        esriDropEffectCopy = 1,
        esriDropEffectMove = 2,
        esriDropEffectLink = 4
    }

    /// <summary>A mouse press on the control: button 1 left, 2 right, 4 middle; x/y in pixels, mapX/mapY in map units.</summary>
    public partial class IMapControlEvents2_OnMouseDownEvent
    {
        public int button;
        public int shift;
        public int x;
        public int y;
        public double mapX;
        public double mapY;

        public IMapControlEvents2_OnMouseDownEvent(int button, int shift, int x, int y, double mapX, double mapY)
        {
            this.button = button; this.shift = shift; this.x = x; this.y = y; this.mapX = mapX; this.mapY = mapY;
        }
    }

    /// <summary>A drag over or drop on the control; the handler sets effect.</summary>
    public partial class IMapControlEvents2_OnOleDropEvent
    {
        public esriControlsDropAction dropAction;
        public object dataObjectHelper;
        public esriControlsDropEffect effect;
        public int button;
        public int shift;
        public int x;
        public int y;

        public IMapControlEvents2_OnOleDropEvent(esriControlsDropAction dropAction, object dataObjectHelper, esriControlsDropEffect effect, int button, int shift, int x, int y)
        {
            this.dropAction = dropAction; this.dataObjectHelper = dataObjectHelper; this.effect = effect;
            this.button = button; this.shift = shift; this.x = x; this.y = y;
        }
    }

    public delegate void IMapControlEvents2_Ax_OnMouseDownEventHandler(object sender, IMapControlEvents2_OnMouseDownEvent e);
    public delegate void IMapControlEvents2_Ax_OnOleDropEventHandler(object sender, IMapControlEvents2_OnOleDropEvent e);

    public partial class AxMapControl : Control, ISupportInitialize
    {
        /// <summary>Draws a map into a rectangle; set by the host program (its own plain map drawing).</summary>
        public static Action<Graphics, IMap, Rectangle> Painter;

        private IMap _map = new MapClass { Name = "Layers" };

        public new event IMapControlEvents2_Ax_OnMouseDownEventHandler OnMouseDown;
        public event IMapControlEvents2_Ax_OnOleDropEventHandler OnOleDrop;

        public AxMapControl()
        {
            SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.UserPaint | ControlStyles.ResizeRedraw, true);
            BackColor = Color.White;
            MouseDown += RaiseMouseDown;
        }

        public ContainerControl ContainingControl { get; set; }
        public AxHost.State OcxState { get; set; }
        public esriControlsMousePointer MousePointer { get; set; }

        public IMap Map
        {
            get { return _map; }
            set { _map = value; Invalidate(); }
        }

        public IActiveView ActiveView { get { return _map as IActiveView; } }
        public int LayerCount { get { return _map.LayerCount; } }

        public IEnvelope Extent
        {
            get { return ActiveView.Extent; }
            set { ActiveView.Extent = value; Invalidate(); }
        }

        public IEnvelope FullExtent
        {
            get { return ActiveView.FullExtent; }
            set { ActiveView.FullExtent = value; }
        }

        public double ReferenceScale
        {
            get { return _map.ReferenceScale; }
            set { _map.ReferenceScale = value; }
        }

        public ISpatialReference SpatialReference
        {
            get { return _map.SpatialReference; }
            set { _map.SpatialReference = value; }
        }

        /// <summary>Adds a layer at the index given (0 the top).</summary>
        public void AddLayer(ILayer layer, int toIndex)
        {
            _map.AddLayer(layer);
            IMapLayers ml = _map as IMapLayers;
            if (ml != null) ml.MoveLayer(layer, toIndex);
            Invalidate();
        }

        public void ClearLayers()
        {
            _map.ClearLayers();
            Invalidate();
        }

        /// <summary>The control has no rubber band: the rectangle tracked is empty (a plain click).</summary>
        public IEnvelope TrackRectangle()
        {
            return new EnvelopeClass();
        }

        /// <summary>The control has no drag tracking: a pan leaves the extent where it is.</summary>
        public void Pan()
        {
        }

        void ISupportInitialize.BeginInit() { }
        void ISupportInitialize.EndInit() { }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            if (Painter != null && _map != null) Painter(e.Graphics, _map, ClientRectangle);
        }

        private void RaiseMouseDown(object sender, MouseEventArgs e)
        {
            if (OnMouseDown == null) return;
            int button = (e.Button & MouseButtons.Left) != 0 ? 1 : (e.Button & MouseButtons.Right) != 0 ? 2 : 4;
            int shift = ((ModifierKeys & Keys.Shift) != 0 ? 1 : 0) | ((ModifierKeys & Keys.Control) != 0 ? 2 : 0) | ((ModifierKeys & Keys.Alt) != 0 ? 4 : 0);
            IPoint at = ToMapPoint(e.X, e.Y);
            OnMouseDown(this, new IMapControlEvents2_OnMouseDownEvent(button, shift, e.X, e.Y, at.X, at.Y));
        }

        /// <summary>The map point shown at a pixel of the control.</summary>
        internal IPoint ToMapPoint(int x, int y)
        {
            IEnvelope ext = Extent;
            PointClass p = new PointClass();
            if (ext != null) p.PutCoords(ext.XMin + (double)x / Math.Max(1, Width) * ext.Width, ext.YMax - (double)y / Math.Max(1, Height) * ext.Height);
            return p;
        }
    }
}
