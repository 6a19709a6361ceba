// Stand-in for the ArcObjects API (ESRI.ArcGIS.Carto class breaks renderer): a symbol per class of a numeric field,
// each class ending at its break, kept as data; it lists its classes in a legend and saves itself to a stream
// (IPersistStream) as the simple renderer does, so a renderer can be copied and stored (part 020, Symbol Saver).
using System;
using System.Collections.Generic;
using System.Globalization;
using ESRI.ArcGIS.Display;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Geodatabase;

namespace ESRI.ArcGIS.Carto
{
    public partial interface IClassBreaksRenderer
    {
        string Field { get; set; }
        int BreakCount { get; set; }
        double MinimumBreak { get; set; }
        double get_Break(int index);
        void set_Break(int index, double value);
        ISymbol get_Symbol(int index);
        void set_Symbol(int index, ISymbol symbol);
    }

    public partial class ClassBreaksRendererClass : IFeatureRenderer, IClassBreaksRenderer, ILegendInfo, IPersistStream
    {
        private readonly List<double> _breaks = new List<double>();
        private readonly List<ISymbol> _symbols = new List<ISymbol>();

        public string Field { get; set; }
        public double MinimumBreak { get; set; }

        public int BreakCount
        {
            get { return _breaks.Count; }
            set
            {
                while (_breaks.Count < value) { _breaks.Add(0); _symbols.Add(null); }
                _breaks.RemoveRange(value, _breaks.Count - value);
                _symbols.RemoveRange(value, _symbols.Count - value);
            }
        }

        public double get_Break(int index) { return _breaks[index]; }
        public void set_Break(int index, double value) { _breaks[index] = value; }
        public ISymbol get_Symbol(int index) { return _symbols[index]; }
        public void set_Symbol(int index, ISymbol symbol) { _symbols[index] = symbol; }

        /// <summary>The symbol of the first class whose break is at or above the feature's value.</summary>
        public ISymbol get_SymbolByFeature(IFeature feature)
        {
            double value = Convert.ToDouble(feature.get_Value(feature.Fields.FindField(Field)));
            int i = _breaks.FindIndex(b => value <= b);
            return i < 0 ? null : _symbols[i];
        }

        // ILegendInfo: one group with a class per break, its symbol and label.
        public int LegendGroupCount { get { return 1; } }

        public ILegendGroup get_LegendGroup(int index)
        {
            LegendClassClass[] classes = new LegendClassClass[_breaks.Count];
            for (int i = 0; i < classes.Length; i++) classes[i] = new LegendClassClass { Label = Label[i], Symbol = _symbols[i] };
            return new LegendGroupClass(classes);
        }

        public void GetClassID(out Guid pClassID) { pClassID = GetType().GUID; }
        public void IsDirty() { }
        public void GetSizeMax(out _ULARGE_INTEGER pcbSize) { pcbSize = new _ULARGE_INTEGER(); }

        /// <summary>
        /// The field, normalisation field, minimum, colour ramp and classification method, then each class's break,
        /// label, low break (when set) and symbol; symbols as the simple renderer saves them.
        /// </summary>
        public void Save(IStream pstm, int fClearDirty)
        {
            MemoryBlobStreamClass s = (MemoryBlobStreamClass)pstm;
            s.WriteString(Field);
            s.WriteString(NormField);
            s.WriteString(MinimumBreak.ToString("R", CultureInfo.InvariantCulture));
            s.WriteString(ColorRamp);
            s.WriteString(Method == null ? "" : Convert.ToString(Method.Value, CultureInfo.InvariantCulture));
            s.WriteString(_breaks.Count.ToString(CultureInfo.InvariantCulture));
            for (int i = 0; i < _breaks.Count; i++)
            {
                s.WriteString(_breaks[i].ToString("R", CultureInfo.InvariantCulture));
                s.WriteString(Label[i]);
                s.WriteString(_lowBreaks.ContainsKey(i) ? _lowBreaks[i].ToString("R", CultureInfo.InvariantCulture) : "");
                SimpleRendererClass.SaveSymbol(s, _symbols[i]);
            }
        }

        public void Load(IStream pstm)
        {
            MemoryBlobStreamClass s = (MemoryBlobStreamClass)pstm;
            Field = s.ReadString();
            NormField = s.ReadString();
            MinimumBreak = double.Parse(s.ReadString(), CultureInfo.InvariantCulture);
            ColorRamp = s.ReadString();
            string method = s.ReadString();
            Method = method.Length == 0 ? null : new UIDClass { Value = method };
            _labels.Clear();
            _lowBreaks.Clear();
            BreakCount = int.Parse(s.ReadString(), CultureInfo.InvariantCulture);
            for (int i = 0; i < _breaks.Count; i++)
            {
                _breaks[i] = double.Parse(s.ReadString(), CultureInfo.InvariantCulture);
                _labels[i] = s.ReadString();
                string low = s.ReadString();
                if (low.Length > 0) _lowBreaks[i] = double.Parse(low, CultureInfo.InvariantCulture);
                _symbols[i] = SimpleRendererClass.LoadSymbol(s);
            }
        }
    }

    public partial class ClassBreaksRenderer : ClassBreaksRendererClass { }
}
