// Stand-in for the ArcObjects API (ESRI.ArcGIS.Geometry): an envelope is also an area (its size and
// its centre), as the parts read a shape's envelope centre for the centre-in-area operators; a plain
// working replacement written from the callers, not the real library.
namespace ESRI.ArcGIS.Geometry
{
    public partial class EnvelopeClass : IArea
    {
        public double Area { get { return Width * Height; } }
        public IPoint Centroid { get { return IsEmpty ? new PointClass { SpatialReference = SpatialReference } : new PointClass { X = (XMin + XMax) / 2, Y = (YMin + YMax) / 2, SpatialReference = SpatialReference }; } }
        public IPoint LabelPoint { get { return Centroid; } }
    }
}
