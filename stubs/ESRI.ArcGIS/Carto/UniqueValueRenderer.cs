// Stand-in for the ArcObjects API (ESRI.ArcGIS.Carto unique value renderer): a symbol per value of a field, kept as data.
using System.Collections.Generic;
using ESRI.ArcGIS.Display;

namespace ESRI.ArcGIS.Carto
{
    public partial interface IUniqueValueRenderer
    {
        int FieldCount { get; set; }
        string get_Field(int index);
        void set_Field(int index, string field);
        int ValueCount { get; }
        string get_Value(int index);
        ISymbol get_Symbol(string value);
        void AddValue(string value, string heading, ISymbol symbol);
        ISymbol DefaultSymbol { get; set; }
        bool UseDefaultSymbol { get; set; }
    }

    public partial class UniqueValueRendererClass : IFeatureRenderer, IUniqueValueRenderer
    {
        private readonly List<string> _fields = new List<string> { "" };
        private readonly List<string> _values = new List<string>();
        private readonly Dictionary<string, ISymbol> _symbols = new Dictionary<string, ISymbol>();

        public int FieldCount
        {
            get { return _fields.Count; }
            set { while (_fields.Count < value) _fields.Add(""); if (value >= 0) _fields.RemoveRange(value, _fields.Count - value); }
        }

        public string get_Field(int index) { return _fields[index]; }
        public void set_Field(int index, string field) { _fields[index] = field; }
        public int ValueCount { get { return _values.Count; } }
        public string get_Value(int index) { return _values[index]; }

        public ISymbol get_Symbol(string value)
        {
            ISymbol s;
            return _symbols.TryGetValue(value, out s) ? s : null;
        }

        public void AddValue(string value, string heading, ISymbol symbol)
        {
            if (!_symbols.ContainsKey(value)) _values.Add(value);
            _symbols[value] = symbol;
        }

        public ISymbol DefaultSymbol { get; set; }
        public bool UseDefaultSymbol { get; set; }
    }

    public partial class UniqueValueRenderer : UniqueValueRendererClass { }
}
