// Stand-in for the ArcObjects API (ESRI.ArcGIS.Geoprocessing), written for part 012, not the real library: whole
// numbers.
using System.Globalization;

namespace ESRI.ArcGIS.Geoprocessing
{
    public partial class GPLongTypeClass : GPTextDataType
    {
        public override string Name { get { return "GPLong"; } }
        protected override bool Accepts(string text) { int v; return int.TryParse(text, NumberStyles.Integer, CultureInfo.CurrentCulture, out v); }
    }
}
