// Stand-in for the ArcObjects API (ESRI.ArcGIS.Geoprocessing), written for part 012, not the real library: the
// geoprocessing environment (its settings are IGeoProcessorSettings).

namespace ESRI.ArcGIS.Geoprocessing
{
    public partial interface IGPEnvironmentManager
    {
    }
}
