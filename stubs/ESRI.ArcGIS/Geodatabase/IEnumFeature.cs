// Stand-in for the ArcObjects API (ESRI.ArcGIS.Geodatabase): an enumeration of features; a plain working
// replacement written from the callers, not the real library.
namespace ESRI.ArcGIS.Geodatabase
{
    public partial interface IEnumFeature
    {
        IFeature Next();
        void Reset();
    }
}
