// Stand-in for the ArcObjects API (ESRI.ArcGIS.Carto proportional symbol renderer): a marker sized by a numeric
// field between its smallest and largest value, kept as data.
using ESRI.ArcGIS.Display;
using ESRI.ArcGIS.Geodatabase;

namespace ESRI.ArcGIS.Carto
{
    public partial interface IProportionalSymbolRenderer
    {
        string Field { get; set; }
        ISymbol MinSymbol { get; set; }
        double MinDataValue { get; set; }
        double MaxDataValue { get; set; }
    }

    public partial class ProportionalSymbolRendererClass : IFeatureRenderer, IProportionalSymbolRenderer
    {
        public string Field { get; set; }
        public ISymbol MinSymbol { get; set; }
        public double MinDataValue { get; set; }
        public double MaxDataValue { get; set; }
        public ISymbol get_SymbolByFeature(IFeature feature) { return MinSymbol; }
    }

    public partial class ProportionalSymbolRenderer : ProportionalSymbolRendererClass { }
}
