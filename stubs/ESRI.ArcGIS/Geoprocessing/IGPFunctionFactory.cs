// Stand-in for the ArcObjects API (ESRI.ArcGIS.Geoprocessing), written for part 012, not the real library: a
// toolbox's factory of functions.

namespace ESRI.ArcGIS.Geoprocessing
{
    public partial interface IGPFunctionFactory
    {
        IGPFunction GetFunction(string Name);
    }
}
