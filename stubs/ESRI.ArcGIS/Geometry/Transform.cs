// Stand-in for the ArcObjects API (ESRI.ArcGIS.Geometry): moving, rotating, scaling and transforming a shape, as an
// element on the page layout is moved; the geometries move, rotate and scale through NetTopologySuite. Written from
// the callers, not the real library.
namespace ESRI.ArcGIS.Geometry
{
    using NetTopologySuite.Geometries.Utilities;

    public partial interface ITransformation
    {
    }

    public partial interface ITransform2D
    {
        void Move(double dx, double dy);
        void MoveVector(ILine v);
        void Rotate(IPoint origin, double rotationAngle);
        void Scale(IPoint origin, double sx, double sy);
        void Transform(esriTransformDirection direction, ITransformation transformation);
    }

    public abstract partial class GeometryBase : ITransform2D
    {
        private void Apply(AffineTransformation t) { if (!IsEmpty) SetFromNts(t.Transform(ToNts())); }
        public void Move(double dx, double dy) { Apply(AffineTransformation.TranslationInstance(dx, dy)); }
        public void MoveVector(ILine v) { Move(v.ToPoint.X - v.FromPoint.X, v.ToPoint.Y - v.FromPoint.Y); }
        public void Rotate(IPoint origin, double rotationAngle) { Apply(AffineTransformation.RotationInstance(rotationAngle, origin.X, origin.Y)); }
        public void Scale(IPoint origin, double sx, double sy) { Apply(AffineTransformation.ScaleInstance(sx, sy, origin.X, origin.Y)); }

        /// <summary>The stand-in's transformations hold no parameters to apply.</summary>
        public void Transform(esriTransformDirection direction, ITransformation transformation) { throw new System.NotSupportedException("No transformation is known to the stand-in."); }
    }
}

namespace ESRI.ArcGIS.Geometry
{
    using System.Linq;

    public partial interface IPolygon
    {
        bool IsClosed { get; }
        void Close();
    }

    public partial class PolygonClass
    {
        /// <summary>Every ring ends where it starts.</summary>
        public bool IsClosed { get { return Parts.All(p => p.Count == 0 || p[0].Equals2D(p[p.Count - 1])); } }

        /// <summary>Ends each open ring at its first point.</summary>
        public void Close()
        {
            foreach (var p in Parts)
                if (p.Count > 0 && !p[0].Equals2D(p[p.Count - 1])) p.Add(p[0].Copy());
        }
    }
}
