// Stand-in for the ArcObjects API (ESRI.ArcGIS.Carto): the map's clip shape, kept as given. Written from the
// callers, not the real library; the stand-in draws nothing, so the shape clips nothing.
using ESRI.ArcGIS.Geometry;

namespace ESRI.ArcGIS.Carto
{
    public partial interface IMap
    {
        IGeometry ClipGeometry { get; set; }
    }

    public partial class MapClass
    {
        public IGeometry ClipGeometry { get; set; }
    }
}
