// Stand-in for the ArcObjects API (ESRI.ArcGIS.Geoprocessing), written for part 012, not the real library: a
// parameter being set.

namespace ESRI.ArcGIS.Geoprocessing
{
    public partial interface IGPParameterEdit
    {
        string Name { get; set; }
        IGPDataType DataType { get; set; }
        IGPValue Value { get; set; }
    }
}
