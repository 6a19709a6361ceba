// Stand-in for the ArcObjects API (ESRI.ArcGIS.esriSystem): the variant array the geoprocessor takes its arguments in.
using System.Collections.Generic;

namespace ESRI.ArcGIS.esriSystem
{
    public partial interface IVariantArray
    {
        int Count { get; }
        void Add(object element);
        object get_Element(int index);
    }

    public partial class VarArrayClass : IVariantArray
    {
        private readonly List<object> _items = new List<object>();
        public int Count { get { return _items.Count; } }
        public void Add(object element) { _items.Add(element); }
        public object get_Element(int index) { return _items[index]; }
    }
    public partial class VarArray : VarArrayClass { }
}
