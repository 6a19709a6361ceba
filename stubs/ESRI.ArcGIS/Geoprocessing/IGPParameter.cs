// Stand-in for the ArcObjects API (ESRI.ArcGIS.Geoprocessing), written for part 012, not the real library: a
// function's parameter.

namespace ESRI.ArcGIS.Geoprocessing
{
    public partial interface IGPParameter
    {
        string Name { get; }
        IGPDataType DataType { get; }
        IGPValue Value { get; }
    }
}
