// Stand-in for the ArcObjects API (ESRI.ArcGIS.Geometry): the normal of a segment and snapping a geometry to its
// spatial reference, used by 007's building placer. Written from the callers, not the real library.
using System;

namespace ESRI.ArcGIS.Geometry
{
    public partial interface ISegment
    {
        void QueryNormal(esriSegmentExtension extension, double distanceAlongCurve, bool asRatio, double length, ILine normal);
    }

    public partial interface IGeometry
    {
        void SnapToSpatialReference();
    }

    public partial class LineClass
    {
        /// <summary>The line at the point along the segment, at right angles to it, of the given length (negative: to the right).</summary>
        public void QueryNormal(esriSegmentExtension extension, double distanceAlongCurve, bool asRatio, double length, ILine normal)
        {
            IPoint at = new PointClass();
            QueryPoint(extension, distanceAlongCurve, asRatio, at);
            double a = Angle + Math.PI / 2;
            normal.PutCoords(at, new PointClass { X = at.X + length * Math.Cos(a), Y = at.Y + length * Math.Sin(a) });
        }
    }

    public abstract partial class GeometryBase
    {
        /// <summary>The stand-in keeps full double precision: coordinates are already on the grid.</summary>
        public void SnapToSpatialReference() { }
    }
}
