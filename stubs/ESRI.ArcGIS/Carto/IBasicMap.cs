// Stand-in for the ArcObjects API (ESRI.ArcGIS.Carto): the map interfaces the parts call.
namespace ESRI.ArcGIS.Carto
{
    public partial interface IBasicMap
    {
        string Name { get; set; }
    }
}
