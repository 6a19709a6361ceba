// Stand-in for the ArcObjects API (ESRI.ArcGIS.esriSystem): the array coclass, a list of objects (such as the
// parameters of a geoprocessing function); a plain working replacement written from the callers, not the real library.
using System.Collections.Generic;

namespace ESRI.ArcGIS.esriSystem
{
    public partial class ArrayClass : IArray
    {
        private readonly List<object> _items = new List<object>();
        public int Count { get { return _items.Count; } }
        public object get_Element(int index) { return _items[index]; }
        public void Add(object unk) { _items.Add(unk); }
    }
}
