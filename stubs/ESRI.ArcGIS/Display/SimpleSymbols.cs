// Stand-in for the ArcObjects API (ESRI.ArcGIS.Display): the simple symbols' own interfaces and a colour's
// transparency and null flag, kept as data. A plain working replacement written from the callers, not the real library.
namespace ESRI.ArcGIS.Display
{
    public partial interface IColor
    {
        byte Transparency { get; set; }
        bool NullColor { get; set; }
    }

    public partial interface ISimpleLineSymbol : ILineSymbol { esriSimpleLineStyle Style { get; set; } }
    public partial interface ISimpleFillSymbol : IFillSymbol { esriSimpleFillStyle Style { get; set; } }
    public partial interface ISimpleMarkerSymbol : IMarkerSymbol
    {
        esriSimpleMarkerStyle Style { get; set; }
        bool Outline { get; set; }
        IColor OutlineColor { get; set; }
    }

    public partial class RgbColorClass
    {
        public byte Transparency { get; set; } = 255;
    }

    public partial class SimpleLineSymbolClass : ISimpleLineSymbol { }
    public partial class SimpleFillSymbolClass : ISimpleFillSymbol { }
    public partial class SimpleMarkerSymbolClass : ISimpleMarkerSymbol
    {
        public bool Outline { get; set; }
        public IColor OutlineColor { get; set; }
    }
}
