// Stand-in for the ArcObjects API (ESRI.ArcGIS.Carto): the simple renderer (one symbol for every feature), kept as
// data: its symbol, label and description; it lists itself as one legend class and saves itself to a stream
// (IPersistStream), so a renderer can be copied and stored. Written for part 020 (Symbol Saver), not the real library.
using System;
using System.Globalization;
using ESRI.ArcGIS.Display;
using ESRI.ArcGIS.esriSystem;

namespace ESRI.ArcGIS.Carto
{
    public partial interface IFeatureRenderer
    {
        ISymbol get_SymbolByFeature(ESRI.ArcGIS.Geodatabase.IFeature feature);
    }

    public partial interface ISimpleRenderer
    {
        ISymbol Symbol { get; set; }
        string Label { get; set; }
        string Description { get; set; }
    }

    [System.Runtime.InteropServices.Guid("F3435800-2D20-11D0-834E-080009B996CC")]
    public partial class SimpleRendererClass : ISimpleRenderer, IFeatureRenderer, ILegendInfo, IPersistStream
    {
        public SimpleRendererClass() { Label = ""; Description = ""; }

        public ISymbol Symbol { get; set; }
        public string Label { get; set; }
        public string Description { get; set; }
        public ISymbol get_SymbolByFeature(ESRI.ArcGIS.Geodatabase.IFeature feature) { return Symbol; }

        // ILegendInfo: one group with one class, the symbol and its label.
        public int LegendGroupCount { get { return 1; } }
        public ILegendGroup get_LegendGroup(int index) { return new LegendGroupClass(new LegendClassClass { Label = Label, Description = Description, Symbol = Symbol }); }

        public void GetClassID(out Guid pClassID) { pClassID = GetType().GUID; }
        public void IsDirty() { }
        public void GetSizeMax(out _ULARGE_INTEGER pcbSize) { pcbSize = new _ULARGE_INTEGER(); }

        /// <summary>Label, description, then the symbol: its class, colour, and size or width.</summary>
        public void Save(IStream pstm, int fClearDirty)
        {
            MemoryBlobStreamClass s = (MemoryBlobStreamClass)pstm;
            s.WriteString(Label);
            s.WriteString(Description);
            SaveSymbol(s, Symbol);
        }

        public void Load(IStream pstm)
        {
            MemoryBlobStreamClass s = (MemoryBlobStreamClass)pstm;
            Label = s.ReadString();
            Description = s.ReadString();
            Symbol = LoadSymbol(s);
        }

        /// <summary>A symbol as the renderers save it: its class, colour, size or width and a simple symbol's style
        /// (written after the size when not the first style), and a fill's outline.</summary>
        internal static void SaveSymbol(MemoryBlobStreamClass s, ISymbol symbol)
        {
            s.WriteString(symbol == null ? "" : symbol.GetType().AssemblyQualifiedName);
            if (symbol == null) return;
            IFillSymbol fill = symbol as IFillSymbol;
            int style = symbol is ISimpleFillSymbol ? (int)((ISimpleFillSymbol)symbol).Style : symbol is ISimpleLineSymbol ? (int)((ISimpleLineSymbol)symbol).Style : symbol is ISimpleMarkerSymbol ? (int)((ISimpleMarkerSymbol)symbol).Style : 0;
            s.WriteString(ColorOf(symbol));
            s.WriteString(Convert.ToString(symbol is IMarkerSymbol ? ((IMarkerSymbol)symbol).Size : symbol is ILineSymbol ? ((ILineSymbol)symbol).Width : 0, CultureInfo.InvariantCulture) + (style == 0 ? "" : " " + style));
            s.WriteString(fill == null || fill.Outline == null ? "" : fill.Outline.Color.RGB + " " + Convert.ToString(fill.Outline.Width, CultureInfo.InvariantCulture));
        }

        /// <summary>The symbol SaveSymbol wrote (null for none).</summary>
        internal static ISymbol LoadSymbol(MemoryBlobStreamClass s)
        {
            string type = s.ReadString();
            if (string.IsNullOrEmpty(type)) return null;
            ISymbol symbol = (ISymbol)Activator.CreateInstance(Type.GetType(type, true));
            IColor color = ReadColor(s.ReadString());
            string[] sized = s.ReadString().Split(' '); // the size, then a style other than the first (older streams hold none)
            double size = double.Parse(sized[0], CultureInfo.InvariantCulture);
            int style = sized.Length > 1 ? int.Parse(sized[1], CultureInfo.InvariantCulture) : 0;
            string outline = s.ReadString();
            if (symbol is IFillSymbol)
            {
                ((IFillSymbol)symbol).Color = color;
                if (symbol is ISimpleFillSymbol) ((ISimpleFillSymbol)symbol).Style = (esriSimpleFillStyle)style;
                if (outline.Length > 0)
                {
                    string[] o = outline.Split(' ');
                    ((IFillSymbol)symbol).Outline = new SimpleLineSymbolClass { Color = new RgbColorClass { RGB = int.Parse(o[0], CultureInfo.InvariantCulture) }, Width = double.Parse(o[1], CultureInfo.InvariantCulture) };
                }
            }
            else if (symbol is IMarkerSymbol) { ((IMarkerSymbol)symbol).Color = color; ((IMarkerSymbol)symbol).Size = size; if (symbol is ISimpleMarkerSymbol) ((ISimpleMarkerSymbol)symbol).Style = (esriSimpleMarkerStyle)style; }
            else if (symbol is ILineSymbol) { ((ILineSymbol)symbol).Color = color; ((ILineSymbol)symbol).Width = size; if (symbol is ISimpleLineSymbol) ((ISimpleLineSymbol)symbol).Style = (esriSimpleLineStyle)style; }
            return symbol;
        }

        private static string ColorOf(ISymbol symbol)
        {
            IColor c = symbol is IFillSymbol ? ((IFillSymbol)symbol).Color : symbol is IMarkerSymbol ? ((IMarkerSymbol)symbol).Color : symbol is ILineSymbol ? ((ILineSymbol)symbol).Color : null;
            return c == null ? "" : c is RgbColorClass && ((RgbColorClass)c).NullColor ? "none" : c.RGB.ToString(CultureInfo.InvariantCulture);
        }

        private static IColor ReadColor(string text)
        {
            return text.Length == 0 ? null : text == "none" ? new RgbColorClass { NullColor = true } : new RgbColorClass { RGB = int.Parse(text, CultureInfo.InvariantCulture) };
        }
    }

    public partial class SimpleRenderer : SimpleRendererClass { }
}
