// Stand-in for the ArcObjects API (ESRI.ArcGIS.Geoprocessing), written for part 012, not the real library: a
// parameter's data type.

namespace ESRI.ArcGIS.Geoprocessing
{
    public partial interface IGPDataType
    {
        string Name { get; }
        IGPValue CreateValue(string text);
    }
}
