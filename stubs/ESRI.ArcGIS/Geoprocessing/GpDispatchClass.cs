// Stand-in for the ArcObjects API (ESRI.ArcGIS.Geoprocessing), written for part 012, not the real library: the
// geoprocessor's scripting object; the parts take its environment.

namespace ESRI.ArcGIS.Geoprocessing
{
    public partial class GpDispatchClass
    {
        private readonly GPEnvironmentManagerClass _env = new GPEnvironmentManagerClass();
        public IGPEnvironmentManager EnvironmentManager { get { return _env; } }
    }
}
