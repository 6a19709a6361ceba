// Stand-in for the ArcObjects API (ESRI.ArcGIS.Carto class breaks renderer): a symbol per class of a numeric field,
// each class ending at its break, kept as data.
using System;
using System.Collections.Generic;
using ESRI.ArcGIS.Display;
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

    public partial class ClassBreaksRendererClass : IFeatureRenderer, IClassBreaksRenderer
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
    }

    public partial class ClassBreaksRenderer : ClassBreaksRendererClass { }
}
