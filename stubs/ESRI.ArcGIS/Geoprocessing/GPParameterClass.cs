// Stand-in for the ArcObjects API (ESRI.ArcGIS.Geoprocessing), written for part 012, not the real library: a
// parameter.

namespace ESRI.ArcGIS.Geoprocessing
{
    public partial class GPParameterClass : IGPParameter, IGPParameterEdit
    {
        public string Name { get; set; }
        public IGPDataType DataType { get; set; }
        public IGPValue Value { get; set; }
        public esriGPParameterDirection Direction { get; set; }
    }
}
