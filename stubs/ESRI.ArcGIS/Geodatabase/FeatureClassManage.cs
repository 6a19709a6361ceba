// Stand-in for the ArcObjects API (ESRI.ArcGIS.Geodatabase): IFeatureClassManage, called by part 026 (Hazus risk
// assessment) after loading features. Written from the callers, not the real library. The stand-in's feature
// classes work out their extent from their features each time it is asked for, so there is nothing to update.
namespace ESRI.ArcGIS.Geodatabase
{
    public partial interface IFeatureClassManage
    {
        void UpdateExtent();
    }

    public partial class GdbTable : IFeatureClassManage
    {
        public void UpdateExtent() { }
    }
}
