// Stand-in for the ArcObjects API (ESRI.ArcGIS.Catalog): the catalog dialog's filter that shows TIN datasets.
using ESRI.ArcGIS.Geodatabase;

namespace ESRI.ArcGIS.Catalog
{
    public partial class GxFilterTINDatasetsClass : IGxObjectFilter
    {
        public string Name { get { return "TIN datasets"; } }
        public bool CanDisplayObject(IDatasetName name) { return name.Type == esriDatasetType.esriDTTin; }
    }
    public partial class GxFilterTINDatasets : GxFilterTINDatasetsClass { }
}
