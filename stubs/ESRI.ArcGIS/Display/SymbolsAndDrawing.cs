// Stand-in for the ArcObjects API (ESRI.ArcGIS.Display): the members part 018 (the sketch tools) uses beyond the
// others: simple and multi-layer symbols, colour transparency, drawing on a display, the geometry drawer and the
// rubber-band polygon. Drawing on a display is not rebuilt: the host stand-in draws its map itself, so what is
// drawn on a display between StartDrawing and FinishDrawing leaves no mark. A plain working replacement written
// from the callers, not the real library.
using System;
using ESRI.ArcGIS.Geometry;

namespace ESRI.ArcGIS.Display
{
    public partial interface IColor { byte Transparency { get; set; } }

    public partial class RgbColorClass
    {
        private byte _transparency = 255;
        public byte Transparency { get { return _transparency; } set { _transparency = value; } }
    }

    public partial interface ISimpleFillSymbol : IFillSymbol { esriSimpleFillStyle Style { get; set; } }
    public partial interface ISimpleLineSymbol : ILineSymbol { esriSimpleLineStyle Style { get; set; } }
    public partial interface ISimpleMarkerSymbol : IMarkerSymbol
    {
        esriSimpleMarkerStyle Style { get; set; }
        bool Outline { get; set; }
        double OutlineSize { get; set; }
        IColor OutlineColor { get; set; }
    }

    public partial class SimpleFillSymbolClass : ISimpleFillSymbol { }
    public partial class SimpleLineSymbolClass : ISimpleLineSymbol { }
    public partial class SimpleMarkerSymbolClass : ISimpleMarkerSymbol
    {
        public bool Outline { get; set; }
        public double OutlineSize { get; set; }
        public IColor OutlineColor { get; set; }
    }

    public partial interface IMultiLayerFillSymbol : IFillSymbol { int LayerCount { get; } IFillSymbol get_Layer(int index); }
    public partial interface IMultiLayerLineSymbol : ILineSymbol { int LayerCount { get; } ILineSymbol get_Layer(int index); }
    public partial interface IMultiLayerMarkerSymbol : IMarkerSymbol { int LayerCount { get; } IMarkerSymbol get_Layer(int index); }

    public partial interface IDisplay
    {
        void DrawPolygon(IGeometry geometry);
        void DrawPolyline(IGeometry geometry);
        void DrawPoint(IGeometry geometry);
        void DrawMultipoint(IGeometry geometry);
    }

    public partial interface IScreenDisplay
    {
        /// <summary>The window's device context: 0 here, there is no Windows device context.</summary>
        int WindowDC { get; }
    }

    /// <summary>Draws a geometry on a device context (none here: it leaves no mark).</summary>
    public partial interface IGeometryDraw
    {
        void Draw(int hDC, IGeometry geometry, IDisplayTransformation transformation, IEnvelope envelope);
    }

    public partial class GeometryDrawClass : IGeometryDraw
    {
        public void Draw(int hDC, IGeometry geometry, IDisplayTransformation transformation, IEnvelope envelope) { }
    }

    public partial class GeometryDraw : GeometryDrawClass { }

    /// <summary>
    /// The rubber band the user draws on a display: TrackNew gives the polygon the user drew, as the host's map
    /// view tracks it (Tracker); with no tracker, or when the user draws nothing, it gives null.
    /// </summary>
    public partial interface IRubberBand
    {
        IGeometry TrackNew(IScreenDisplay display, ISymbol symbol);
    }

    public partial class RubberPolygonClass : IRubberBand
    {
        /// <summary>Set by the host: lets the user draw a polygon on the display and gives it (null when cancelled).</summary>
        public static Func<IScreenDisplay, IGeometry> Tracker;

        public IGeometry TrackNew(IScreenDisplay display, ISymbol symbol) { return Tracker == null ? null : Tracker(display); }
    }

    public partial class RubberPolygon : RubberPolygonClass { }
}

namespace ESRI.ArcGIS.Carto
{
    using ESRI.ArcGIS.Display;

    internal partial class ScreenDisplayClass
    {
        public int WindowDC { get { return 0; } }
        public void DrawPolygon(IGeometry geometry) { }
        public void DrawPolyline(IGeometry geometry) { }
        public void DrawPoint(IGeometry geometry) { }
        public void DrawMultipoint(IGeometry geometry) { }
    }
}

namespace ESRI.ArcGIS.esriSystem
{
    /// <summary>The flags of an XML serialization (kept, not used: the serializer writes objects as data).</summary>
    public partial interface IXMLFlags
    {
        void Set(int flag);
    }

    public partial class XMLFlagsClass : IXMLFlags
    {
        private int _flags;
        public void Set(int flag) { _flags |= flag; }
    }

    public partial class XMLFlags : XMLFlagsClass { }
}

namespace ESRI.ArcGIS.ADF.CATIDs
{
    // The construction tools the editor offers for point, line and polygon feature templates.
    public static partial class FeatureConstructionPointTools
    {
        public const string CATID = "{bda98e83-b8a2-4f6c-bf7d-9ed97d6e9f24}";
        public static void Register(string regKey) { ComponentCategory.Register(regKey, CATID); }
        public static void Unregister(string regKey) { ComponentCategory.Unregister(regKey, CATID); }
    }

    public static partial class FeatureConstructionPolylineTools
    {
        public const string CATID = "{dd2c4b7c-0b9b-4c2a-8b0d-7a5e4b1b6d31}";
        public static void Register(string regKey) { ComponentCategory.Register(regKey, CATID); }
        public static void Unregister(string regKey) { ComponentCategory.Unregister(regKey, CATID); }
    }

    public static partial class FeatureConstructionPolygonTools
    {
        public const string CATID = "{a3e5a9b4-3b7e-4e8e-9c8a-5f2d0c6b7e12}";
        public static void Register(string regKey) { ComponentCategory.Register(regKey, CATID); }
        public static void Unregister(string regKey) { ComponentCategory.Unregister(regKey, CATID); }
    }
}
