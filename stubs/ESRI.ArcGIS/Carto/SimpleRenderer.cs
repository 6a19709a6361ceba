// Stand-in for the ArcObjects API (ESRI.ArcGIS.Carto simple renderer): one symbol for every feature, kept as data.
using ESRI.ArcGIS.Display;

namespace ESRI.ArcGIS.Carto
{
    public partial interface ISimpleRenderer
    {
        ISymbol Symbol { get; set; }
    }

    public partial class SimpleRendererClass : IFeatureRenderer, ISimpleRenderer
    {
        public ISymbol Symbol { get; set; }
    }

    public partial class SimpleRenderer : SimpleRendererClass { }
}
