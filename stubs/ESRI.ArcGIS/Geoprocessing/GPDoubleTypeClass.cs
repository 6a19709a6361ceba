// Stand-in for the ArcObjects API (ESRI.ArcGIS.Geoprocessing), written for part 012, not the real library: numbers.
using System.Globalization;

namespace ESRI.ArcGIS.Geoprocessing
{
    public partial class GPDoubleTypeClass : GPTextDataType
    {
        public override string Name { get { return "GPDouble"; } }
        protected override bool Accepts(string text) { double v; return double.TryParse(text, NumberStyles.Float, CultureInfo.CurrentCulture, out v); }
    }
}
