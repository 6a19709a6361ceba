// Stand-in for the ArcObjects API (ESRI.ArcGIS.Carto simple renderer): one symbol for every feature, kept as data.
using ESRI.ArcGIS.Display;
using ESRI.ArcGIS.Geodatabase;

namespace ESRI.ArcGIS.Carto
{
    public partial interface IFeatureRenderer
    {
        ISymbol SymbolByFeature(IFeature feature);
    }

    public partial interface ISimpleRenderer
    {
        ISymbol Symbol { get; set; }
        string Label { get; set; }
    }

    public partial class SimpleRendererClass : IFeatureRenderer, ISimpleRenderer
    {
        public ISymbol Symbol { get; set; }
        public string Label { get; set; }
        public ISymbol SymbolByFeature(IFeature feature) { return Symbol; }
    }

    public partial class SimpleRenderer : SimpleRendererClass { }
}
