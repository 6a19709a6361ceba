// Stand-in for the ArcObjects API (ESRI.ArcGIS.Geodatabase): the raster creation types part 021 uses
// (TemplateUtil DatasetHelper.CreateRasterDataset), written from its calls; not the real library.
// A workspace that can hold rasters implements IRasterWorkspaceEx; one that doesn't makes
// CreateRasterDataset return null, which 021 reports as an unsupported dataset.
using ESRI.ArcGIS.Geometry;

namespace ESRI.ArcGIS.Geodatabase
{
    public enum rstPixelType
    {
        PT_UCHAR = 3,
    }

    public partial interface IRasterWorkspaceEx
    {
        IRasterDataset CreateRasterDataset(string Name, int NumBands, rstPixelType PixelType,
            IRasterStorageDef StorageDef, string Keyword, IRasterDef RasterDef, IGeometryDef GeometryDef);
    }

    public partial interface IRasterDef
    {
        ISpatialReference SpatialReference { get; set; }
    }

    public partial interface IRasterDef2 : IRasterDef
    {
    }

    public partial interface IRasterStorageDef
    {
    }

    public partial interface IRasterStorageDef2 : IRasterStorageDef
    {
    }

    /// <summary>How a new raster is referenced: its coordinate system.</summary>
    public partial class RasterDefClass : IRasterDef2
    {
        public ISpatialReference SpatialReference { get; set; }
    }

    /// <summary>How a new raster is stored; the defaults are kept, nothing to set.</summary>
    public partial class RasterStorageDefClass : IRasterStorageDef2
    {
    }
}
