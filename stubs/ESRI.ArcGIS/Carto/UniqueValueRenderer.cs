// Stand-in for the ArcObjects API (ESRI.ArcGIS.Carto unique value renderer): a symbol and label per value of up to
// three fields (the values joined with ", " in field order), kept as data; it lists its values as legend classes and
// saves itself to a stream (IPersistStream) as the simple renderer does, so a renderer can be copied and stored (part
// 020, Symbol Saver).
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using ESRI.ArcGIS.Display;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Geodatabase;

namespace ESRI.ArcGIS.Carto
{
    public partial interface IUniqueValueRenderer
    {
        int FieldCount { get; set; }
        string get_Field(int index);
        void set_Field(int index, string field);
        int ValueCount { get; }
        string get_Value(int index);
        void set_Value(int index, string value);
        ISymbol get_Symbol(string value);
        void set_Symbol(string value, ISymbol symbol);
        string get_Label(string value);
        void set_Label(string value, string label);
        void AddValue(string value, string heading, ISymbol symbol);
        void RemoveValue(string value);
        ISymbol DefaultSymbol { get; set; }
        bool UseDefaultSymbol { get; set; }
    }

    public partial class UniqueValueRendererClass : IFeatureRenderer, IUniqueValueRenderer, ILegendInfo, IPersistStream
    {
        private class Entry { public string Value, Heading, Label; public ISymbol Symbol; }
        private readonly List<string> _fields = new List<string> { "" };
        private readonly List<Entry> _values = new List<Entry>();

        public int FieldCount
        {
            get { return _fields.Count; }
            set { while (_fields.Count < value) _fields.Add(""); if (value >= 0) _fields.RemoveRange(value, _fields.Count - value); }
        }

        public string get_Field(int index) { return _fields[index]; }
        public void set_Field(int index, string field) { _fields[index] = field; }
        public int ValueCount { get { return _values.Count; } }
        public string get_Value(int index) { return _values[index].Value; }
        public void set_Value(int index, string value) { _values[index].Value = value; }
        public ISymbol get_Symbol(string value) { return Find(value)?.Symbol; }
        public void set_Symbol(string value, ISymbol symbol) { Find(value).Symbol = symbol; }
        public string get_Label(string value) { return Find(value)?.Label; }
        public void set_Label(string value, string label) { Find(value).Label = label; }

        public void AddValue(string value, string heading, ISymbol symbol)
        {
            Entry e = Find(value);
            if (e == null) _values.Add(new Entry { Value = value, Heading = heading, Label = value, Symbol = symbol });
            else e.Symbol = symbol;
        }

        public void RemoveValue(string value) { _values.RemoveAll(e => e.Value == value); }
        public ISymbol DefaultSymbol { get; set; }
        public bool UseDefaultSymbol { get; set; }

        public ISymbol get_SymbolByFeature(IFeature feature)
        {
            List<string> parts = new List<string>();
            foreach (string field in _fields)
                parts.Add(Convert.ToString(feature.get_Value(feature.Fields.FindField(field)), System.Globalization.CultureInfo.InvariantCulture));
            // The field values are joined with a fixed ", " in invariant culture, where ArcObjects
            // joins them with the renderer's FieldDelimiter.
            Entry e = Find(string.Join(", ", parts));
            return e != null ? e.Symbol : UseDefaultSymbol ? DefaultSymbol : null;
        }

        private Entry Find(string value) { return _values.Find(e => e.Value == value); }

        // ILegendInfo: a group per heading (in the order the headings come), a class per value with its symbol and
        // label; then the default symbol with its label, when it is used.
        public int LegendGroupCount { get { return LegendGroups().Count; } }
        public ILegendGroup get_LegendGroup(int index) { return LegendGroups()[index]; }

        /// <summary>
        /// The groups and classes are rebuilt on every call, so changing a label or symbol on a
        /// returned legend class does not reach the renderer, unlike ArcObjects, whose legend
        /// classes are the renderer's own.
        /// </summary>
        private List<ILegendGroup> LegendGroups()
        {
            List<ILegendGroup> groups = _values.Select(e => e.Heading ?? "").Distinct().Select(h => (ILegendGroup)new LegendGroupClass(
                _values.Where(e => (e.Heading ?? "") == h).Select(e => (ILegendClass)new LegendClassClass { Label = e.Label, Symbol = e.Symbol }).ToArray()) { Heading = h }).ToList();
            if (UseDefaultSymbol) groups.Add(new LegendGroupClass(new LegendClassClass { Label = DefaultLabel, Symbol = DefaultSymbol }));
            return groups;
        }

        public void GetClassID(out Guid pClassID) { pClassID = GetType().GUID; }
        public void IsDirty() { }
        /// <summary>
        /// GetSizeMax reports zero here rather than the size the saved renderer needs.
        /// </summary>
        public void GetSizeMax(out _ULARGE_INTEGER pcbSize) { pcbSize = new _ULARGE_INTEGER(); }

        /// <summary>
        /// The fields (name and string type each), the default symbol, label and use, the rotation and colour
        /// scheme, then each value with its heading, label and symbol; symbols as the simple renderer saves them.
        /// </summary>
        public void Save(IStream pstm, int fClearDirty)
        {
            // Save and Load accept only a MemoryBlobStreamClass and fail the cast on any other
            // IStream, where the ArcObjects renderer saves to any stream in its own binary form.
            MemoryBlobStreamClass s = (MemoryBlobStreamClass)pstm;
            s.WriteString(_fields.Count.ToString(CultureInfo.InvariantCulture));
            for (int i = 0; i < _fields.Count; i++) { s.WriteString(_fields[i]); s.WriteString(get_FieldType(i).ToString()); }
            SimpleRendererClass.SaveSymbol(s, DefaultSymbol);
            s.WriteString(DefaultLabel);
            s.WriteString(UseDefaultSymbol.ToString());
            s.WriteString(RotationField);
            s.WriteString(((int)RotationType).ToString(CultureInfo.InvariantCulture));
            s.WriteString(ColorScheme);
            s.WriteString(_values.Count.ToString(CultureInfo.InvariantCulture));
            foreach (Entry e in _values)
            {
                s.WriteString(e.Value);
                s.WriteString(e.Heading);
                s.WriteString(e.Label);
                SimpleRendererClass.SaveSymbol(s, e.Symbol);
            }
        }

        public void Load(IStream pstm)
        {
            MemoryBlobStreamClass s = (MemoryBlobStreamClass)pstm;
            FieldCount = int.Parse(s.ReadString(), CultureInfo.InvariantCulture);
            for (int i = 0; i < _fields.Count; i++) { _fields[i] = s.ReadString(); set_FieldType(i, bool.Parse(s.ReadString())); }
            DefaultSymbol = SimpleRendererClass.LoadSymbol(s);
            DefaultLabel = s.ReadString();
            UseDefaultSymbol = bool.Parse(s.ReadString());
            RotationField = s.ReadString();
            RotationType = (esriSymbolRotationType)int.Parse(s.ReadString(), CultureInfo.InvariantCulture);
            ColorScheme = s.ReadString();
            _values.Clear();
            for (int n = int.Parse(s.ReadString(), CultureInfo.InvariantCulture); n > 0; n--)
                _values.Add(new Entry { Value = s.ReadString(), Heading = s.ReadString(), Label = s.ReadString(), Symbol = SimpleRendererClass.LoadSymbol(s) });
        }
    }

    public partial class UniqueValueRenderer : UniqueValueRendererClass { }
}
