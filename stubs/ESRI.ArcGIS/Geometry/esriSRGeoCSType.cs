// Stand-in for the ArcObjects API (ESRI.ArcGIS.Geometry): the geographic coordinate system codes the parts name.
namespace ESRI.ArcGIS.Geometry
{
    public enum esriSRGeoCSType
    {
        esriSRGeoCS_WGS1984 = 4326
    }
}
