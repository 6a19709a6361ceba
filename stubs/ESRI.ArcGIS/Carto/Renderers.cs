// Stand-in for the ArcObjects API (ESRI.ArcGIS.Carto): the simple, unique-value, class-breaks and proportional
// renderers, kept as data (the host stand-in draws features plainly). Indexed properties are get_X/set_X methods, as
// the interop assemblies show them. A plain working replacement written from the callers, not the real library.
using System;
using System.Collections.Generic;
using ESRI.ArcGIS.Display;
using ESRI.ArcGIS.Geodatabase;

namespace ESRI.ArcGIS.Carto
{
    public partial interface IFeatureRenderer
    {
        ISymbol SymbolByFeature(IFeature feature);
    }

    public partial interface ISimpleRenderer : IFeatureRenderer
    {
        ISymbol Symbol { get; set; }
        string Label { get; set; }
    }

    public partial interface IUniqueValueRenderer : IFeatureRenderer
    {
        int FieldCount { get; set; }
        string get_Field(int index);
        void set_Field(int index, string field);
        int ValueCount { get; }
        string get_Value(int index);
        void set_Value(int index, string value);
        bool UseDefaultSymbol { get; set; }
        ISymbol DefaultSymbol { get; set; }
        void AddValue(string value, string heading, ISymbol symbol);
        void RemoveValue(string value);
        string get_Label(string value);
        void set_Label(string value, string label);
        ISymbol get_Symbol(string value);
        void set_Symbol(string value, ISymbol symbol);
    }

    public partial interface IClassBreaksRenderer : IFeatureRenderer
    {
        ISymbol get_Symbol(int index);
    }

    public partial interface IProportionalSymbolRenderer : IFeatureRenderer
    {
        ISymbol MinSymbol { get; set; }
    }

    public partial class SimpleRendererClass : ISimpleRenderer
    {
        public ISymbol Symbol { get; set; }
        public string Label { get; set; }
        public ISymbol SymbolByFeature(IFeature feature) { return Symbol; }
    }
    public partial class SimpleRenderer : SimpleRendererClass { }

    /// <summary>Symbols by the features' values of up to three fields, joined with ", " in field order.</summary>
    public partial class UniqueValueRendererClass : IUniqueValueRenderer
    {
        private class Entry { public string Value, Heading, Label; public ISymbol Symbol; }
        private readonly List<string> _fields = new List<string>();
        private readonly List<Entry> _values = new List<Entry>();

        public int FieldCount
        {
            get { return _fields.Count; }
            set
            {
                while (_fields.Count < value) _fields.Add("");
                if (_fields.Count > value) _fields.RemoveRange(value, _fields.Count - value);
            }
        }
        public string get_Field(int index) { return _fields[index]; }
        public void set_Field(int index, string field) { _fields[index] = field; }
        public int ValueCount { get { return _values.Count; } }
        public string get_Value(int index) { return _values[index].Value; }
        public void set_Value(int index, string value) { _values[index].Value = value; }
        public bool UseDefaultSymbol { get; set; }
        public ISymbol DefaultSymbol { get; set; }

        public void AddValue(string value, string heading, ISymbol symbol)
        {
            _values.Add(new Entry { Value = value, Heading = heading, Label = value, Symbol = symbol });
        }

        public void RemoveValue(string value) { _values.RemoveAll(e => e.Value == value); }
        public string get_Label(string value) { return Find(value)?.Label; }
        public void set_Label(string value, string label) { Find(value).Label = label; }
        public ISymbol get_Symbol(string value) { return Find(value)?.Symbol; }
        public void set_Symbol(string value, ISymbol symbol) { Find(value).Symbol = symbol; }

        public ISymbol SymbolByFeature(IFeature feature)
        {
            List<string> parts = new List<string>();
            foreach (string field in _fields)
                parts.Add(Convert.ToString(feature.get_Value(feature.Fields.FindField(field)), System.Globalization.CultureInfo.InvariantCulture));
            Entry e = Find(string.Join(", ", parts));
            return e != null ? e.Symbol : UseDefaultSymbol ? DefaultSymbol : null;
        }

        private Entry Find(string value) { return _values.Find(e => e.Value == value); }
    }
    public partial class UniqueValueRenderer : UniqueValueRendererClass { }
}
