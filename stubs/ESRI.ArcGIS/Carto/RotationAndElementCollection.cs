// Stand-in for the ArcObjects API (ESRI.ArcGIS.Carto): the renderer rotation, element collection and document
// members 017 uses, kept as data.
using System.Collections.Generic;
using ESRI.ArcGIS.SystemUI;

namespace ESRI.ArcGIS.Carto
{
    public enum esriSymbolRotationType { esriRotateSymbolGeographic = 1, esriRotateSymbolArithmetic = 2 }

    public partial interface IRotationRenderer
    {
        string RotationField { get; set; }
        esriSymbolRotationType RotationType { get; set; }
    }

    public partial interface IUniqueValueRenderer
    {
        bool get_FieldType(int index);
        void set_FieldType(int index, bool isString);
    }

    public partial class UniqueValueRendererClass : IRotationRenderer
    {
        private readonly Dictionary<int, bool> _fieldTypes = new Dictionary<int, bool>();
        public string RotationField { get; set; }
        public esriSymbolRotationType RotationType { get; set; }
        public bool get_FieldType(int index) { bool b; return _fieldTypes.TryGetValue(index, out b) && b; }
        public void set_FieldType(int index, bool isString) { _fieldTypes[index] = isString; }
    }

    public partial interface IMapLayers
    {
        int LayerCount { get; }
    }

    /// <summary>Elements with a key each, in the order added.</summary>
    public partial interface IElementCollection
    {
        int Count { get; }
        void Add(IElement element, int key);
        void QueryItem(int index, out IElement element, out int key);
    }

    public partial class ElementCollectionClass : IElementCollection
    {
        private readonly List<KeyValuePair<IElement, int>> _items = new List<KeyValuePair<IElement, int>>();
        public int Count { get { return _items.Count; } }
        public void Add(IElement element, int key) { _items.Add(new KeyValuePair<IElement, int>(element, key)); }
        public void QueryItem(int index, out IElement element, out int key) { element = _items[index].Key; key = _items[index].Value; }
    }
    public partial class ElementCollection : ElementCollectionClass { }

    public partial interface IBasicDocument2
    {
        IOperationStack OperationStack { get; }
    }
}
