// Stand-in for the ArcObjects API (ESRI.ArcGIS.Geoprocessing), written for part 012, not the real library: a
// geoprocessing function (a toolbox tool run in-process) with its parameters.
using ESRI.ArcGIS.esriSystem;

namespace ESRI.ArcGIS.Geoprocessing
{
    public partial interface IGPFunction
    {
        string Name { get; }
        IArray ParameterInfo { get; }
        void Execute(IArray paramvalues, ITrackCancel trackcancel, IGPEnvironmentManager envMgr, IGPMessages message);
    }
}
