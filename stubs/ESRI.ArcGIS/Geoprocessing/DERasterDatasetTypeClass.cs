// Stand-in for the ArcObjects API (ESRI.ArcGIS.Geoprocessing), written for part 012, not the real library: a raster
// dataset, named by its path.

namespace ESRI.ArcGIS.Geoprocessing
{
    public partial class DERasterDatasetTypeClass : GPTextDataType
    {
        public override string Name { get { return "DERasterDataset"; } }
    }
}
