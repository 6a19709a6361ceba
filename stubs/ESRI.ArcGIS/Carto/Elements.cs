// Stand-in for the ArcObjects API (ESRI.ArcGIS.Carto): the rest of an element (drawing, hit test, bounds, selection
// tracker), an element's properties and bounds, and the page layout keeping the elements placed on it besides the
// map frames. Written from the callers, not the real library. The stand-in's own elements draw nothing: the host
// draws maps.
using System.Collections.Generic;
using ESRI.ArcGIS.Display;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Geometry;

namespace ESRI.ArcGIS.Carto
{
    public partial interface IElement
    {
        void Activate(IDisplay display);
        void Deactivate();
        void Draw(IDisplay display, ITrackCancel trackCancel);
        bool HitTest(double x, double y, double tolerance);
        void QueryBounds(IDisplay display, IEnvelope bounds);
        void QueryOutline(IDisplay display, IPolygon outline);
        ISelectionTracker SelectionTracker { get; }
    }

    public partial interface IGraphicElement
    {
        ISpatialReference SpatialReference { get; set; }
    }

    public partial interface IElementProperties
    {
        bool AutoTransform { get; set; }
        object CustomProperty { get; set; }
        string Name { get; set; }
        string Type { get; set; }
    }

    public partial interface IElementProperties2
    {
        bool AutoTransform { get; set; }
        object CustomProperty { get; set; }
        string Name { get; set; }
        string Type { get; set; }
        bool CanRotate();
        double ReferenceScale { get; set; }
    }

    public partial interface IBoundsProperties
    {
        bool FixedAspectRatio { get; set; }
        bool FixedSize { get; }
    }

    /// <summary>The element members the stand-in's own elements have: their geometry's bounds.</summary>
    public abstract partial class GraphicElementBase
    {
        public void Activate(IDisplay display) { }
        public void Deactivate() { }
        public void Draw(IDisplay display, ITrackCancel trackCancel) { }
        public bool HitTest(double x, double y, double tolerance) { return ElementBounds.Hit(Geometry, x, y, tolerance); }
        public void QueryBounds(IDisplay display, IEnvelope bounds) { ElementBounds.Query(Geometry, bounds); }
        public void QueryOutline(IDisplay display, IPolygon outline) { }
        public ISelectionTracker SelectionTracker { get { return null; } }
    }

    public partial class MapFrameClass
    {
        public void Activate(IDisplay display) { }
        public void Deactivate() { }
        public void Draw(IDisplay display, ITrackCancel trackCancel) { }
        public bool HitTest(double x, double y, double tolerance) { return ElementBounds.Hit(Geometry, x, y, tolerance); }
        public void QueryBounds(IDisplay display, IEnvelope bounds) { ElementBounds.Query(Geometry, bounds); }
        public void QueryOutline(IDisplay display, IPolygon outline) { }
        public ISelectionTracker SelectionTracker { get { return null; } }
    }

    internal static class ElementBounds
    {
        public static bool Hit(IGeometry g, double x, double y, double tolerance)
        {
            if (g == null || g.IsEmpty) return false;
            IEnvelope e = g.Envelope;
            return x >= e.XMin - tolerance && x <= e.XMax + tolerance && y >= e.YMin - tolerance && y <= e.YMax + tolerance;
        }

        public static void Query(IGeometry g, IEnvelope bounds)
        {
            if (g == null || g.IsEmpty) return;
            IEnvelope e = g.Envelope;
            bounds.PutCoords(e.XMin, e.YMin, e.XMax, e.YMax);
        }
    }

    /// <summary>The elements placed on the page (charts, images, text), after the map frames, first drawn first.</summary>
    public partial class PageLayoutClass
    {
        private readonly List<IElement> _pageElements = new List<IElement>();

        public IList<IElement> PageElements { get { return _pageElements; } }
    }
}

namespace ESRI.ArcGIS.Carto
{
    public partial interface IActiveView
    {
        /// <summary>The view's graphics: for a map, its own graphic elements.</summary>
        IGraphicsContainer GraphicsContainer { get; }
    }

    public partial class MapClass
    {
        public IGraphicsContainer GraphicsContainer { get { return this; } }
    }
}
