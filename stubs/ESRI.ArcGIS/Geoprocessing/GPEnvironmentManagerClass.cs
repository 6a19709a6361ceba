// Stand-in for the ArcObjects API (ESRI.ArcGIS.Geoprocessing), written for part 012, not the real library: the
// environment with its settings; a function run with it reads them.

namespace ESRI.ArcGIS.Geoprocessing
{
    public partial class GPEnvironmentManagerClass : IGPEnvironmentManager, IGeoProcessorSettings
    {
        public bool AddOutputsToMap { get; set; }
        public bool OverwriteOutput { get; set; }
    }
}
