// Stand-in for the ArcObjects API (ESRI.ArcGIS.Geoprocessing), written for part 012, not the real library: the
// geoprocessing settings.

namespace ESRI.ArcGIS.Geoprocessing
{
    public partial interface IGeoProcessorSettings
    {
        bool AddOutputsToMap { get; set; }
        bool OverwriteOutput { get; set; }
    }
}
