// Stand-in for the ArcObjects API (ESRI.ArcGIS.esriSystem): the types part 015 (the ArcMap extension) uses, with the
// members its callers use; a plain working replacement written from the callers, not the real library.
namespace ESRI.ArcGIS.esriSystem
{
    public partial interface IArray
    {
        int Count { get; }
        object get_Element(int index);
        void Add(object unk);
    }
}

namespace ESRI.ArcGIS.esriSystem
{
    public partial class CategoryFactory : CategoryFactoryClass { }
}
