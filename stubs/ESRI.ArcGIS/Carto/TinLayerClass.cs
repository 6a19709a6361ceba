// Stand-in for the ArcObjects API (ESRI.ArcGIS.Carto), written for part 017: a TIN layer is a data layer, its
// data source the name of its TIN (Geodatabase/GridTin.cs).
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Geodatabase;

namespace ESRI.ArcGIS.Carto
{
    public partial class TinLayerClass : IDataLayer
    {
        public IName DataSourceName
        {
            get { return Dataset == null ? null : ((IDataset)Dataset).FullName; }
            set { Dataset = value == null ? null : (ITin)value.Open(); }
        }
    }
}
