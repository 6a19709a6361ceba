// Stand-in for the ArcObjects API (ESRI.ArcGIS.Carto and GISClient service layers and names, AV legends,
// SpatialAnalyst raster operations): interfaces kept as data. Map, image and coverage services and the
// raster engine are not rebuilt: layers of these kinds hold their descriptions only, and the raster
// operations fail as they do without the extension.
using System;
using System.Runtime.InteropServices;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;

namespace ESRI.ArcGIS.Carto
{
    public partial interface IBasemapSubLayer
    {
        ILayer Layer { get; }
    }

    public partial interface IIMSMapLayer
    {
        string Name { get; }
    }

    public partial interface IWCSLayer
    {
        string CoverageName { get; }
        string ServiceURL { get; }
    }

    public partial interface IWMSServiceDescription
    {
        string WMSName { get; }
    }

    public partial interface IWMSGroupLayer
    {
        IWMSServiceDescription WMSServiceDescription { get; }
    }

    public partial interface IAVObject
    {
        string Type { get; }
    }

    public partial interface IAVObjectConverter
    {
        void ReadObjects(string fileName);
        IAVObject NextObject();
        IFeatureRenderer ConvertLegend(IAVObject legend);
    }

    /// <summary>Reads ArcView 3 legend files; no converter is shipped, so it finds no objects.</summary>
    public partial class AVObjectConverterClass : IAVObjectConverter
    {
        public void ReadObjects(string fileName) { }
        public IAVObject NextObject() { return null; }
        public IFeatureRenderer ConvertLegend(IAVObject legend) { return null; }
    }

    public partial interface IMapLayers
    {
        void AddLayer(ILayer layer);
    }
}

namespace ESRI.ArcGIS.Display
{
    using ESRI.ArcGIS.Geometry;

    public partial interface IDisplayTransformation
    {
        IEnvelope VisibleBounds { get; set; }
    }

    public partial class DisplayTransformationClass
    {
        public IEnvelope VisibleBounds { get { return _extent; } set { _extent = value; } }
    }
}

namespace ESRI.ArcGIS.GISClient
{
    public partial interface IIMSServiceDescription
    {
        string Name { get; }
        string URL { get; }
        IPropertySet ConnectionProperties { get; }
    }

    public partial interface IAGSServerConnectionName
    {
        IPropertySet ConnectionProperties { get; }
    }

    public partial interface IAGSServerObjectName
    {
        IAGSServerConnectionName AGSServerConnectionName { get; }
        string URL { get; }
    }

    public partial interface IAGSServerObjectName2
    {
        string Name { get; }
    }

    public partial interface IWMSConnectionName
    {
        IPropertySet ConnectionProperties { get; }
    }
}

namespace ESRI.ArcGIS.Geodatabase
{
    public partial interface IRasterColormap
    {
        object BlueValues { get; }
        object GreenValues { get; }
        object RedValues { get; }
    }
}

namespace ESRI.ArcGIS.SpatialAnalyst
{
    public partial interface IRasterAnalysisProps
    {
        double PixelWidth { get; set; }
        double PixelHeight { get; set; }
    }

    internal static class SpatialAnalystEngine
    {
        /// <summary>
        /// Every Spatial Analyst operation in this stub throws this, whatever its arguments, where
        /// ArcObjects computes the output raster when the extension is licensed.
        /// </summary>
        public static COMException Unavailable() { return new COMException("Spatial Analyst is not available.", -2147220470); }
    }

    public partial class RasterExtractionOpClass : IRasterAnalysisProps
    {
        public double PixelWidth { get; set; }
        public double PixelHeight { get; set; }
        /// <summary>
        /// The pixel width and height set above are kept but never read, as no operation here
        /// produces a raster.
        /// </summary>
        public IGeoDataset Points(IGeoDataset inRaster, object points, bool inputValuesOnly) { throw SpatialAnalystEngine.Unavailable(); }
        public IGeoDataset Polygon(IGeoDataset inRaster, IPolygon polygon, bool selectInside) { throw SpatialAnalystEngine.Unavailable(); }
    }

    public partial class RasterGeometryProcClass
    {
        public void Clip(IEnvelope clipEnvelope, IRaster raster) { throw SpatialAnalystEngine.Unavailable(); }
    }
}

namespace ESRI.ArcGIS.Carto
{
    public partial interface IEditTemplate
    {
        ESRI.ArcGIS.Carto.ILayer Layer { get; set; }
    }
}
