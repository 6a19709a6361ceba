// Stand-in for the ArcObjects API (ESRI.ArcGIS.Carto): an enumeration of graphic elements. Written from the
// callers, not the real library.
namespace ESRI.ArcGIS.Carto
{
    public interface IEnumElement
    {
        void Reset();
        IElement Next();
    }
}
