// Stand-in for the ArcObjects API (ESRI.ArcGIS.Geometry): the members part 015 (the ArcMap extension) uses beyond
// the others; a plain working replacement written from the callers, not the real library.
using System.Linq;

namespace ESRI.ArcGIS.Geometry
{
    public partial class Envelope : EnvelopeClass { }

    public partial interface IGeometryCollection
    {
        void RemoveGeometries(int index, int count);
    }

    public abstract partial class PolycurveBase
    {
        public void RemoveGeometries(int index, int count) { Parts.RemoveRange(index, count); }
    }

    public partial class MultipointClass
    {
        public void RemoveGeometries(int index, int count) { Points.RemoveRange(index, count); }
    }

    public partial class GeometryBagClass
    {
        public void RemoveGeometries(int index, int count) { _items.RemoveRange(index, count); }
    }
}
