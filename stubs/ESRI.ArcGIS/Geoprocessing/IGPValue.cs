// Stand-in for the ArcObjects API (ESRI.ArcGIS.Geoprocessing), written for part 012, not the real library: a
// parameter's value.

namespace ESRI.ArcGIS.Geoprocessing
{
    public partial interface IGPValue
    {
        string GetAsText();
        bool IsEmpty();
    }
}
