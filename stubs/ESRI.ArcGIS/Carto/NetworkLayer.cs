// Stand-in for the ArcObjects API (ESRI.ArcGIS.Carto): the network layer coclass, with the name part 010
// reads. Network Analyst is not rebuilt: no network dataset is opened, so maps hold no such layer.
namespace ESRI.ArcGIS.Carto
{
    public partial class NetworkLayerClass : INetworkLayer
    {
        public string Name { get; set; }
        public ESRI.ArcGIS.Geodatabase.INetworkDataset NetworkDataset { get; set; }
    }

    public class NetworkLayer : NetworkLayerClass
    {
    }
}
