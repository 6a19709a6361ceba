// Stand-in for the ArcObjects API (ESRI.ArcGIS.Geometry): points, envelopes, lines, polylines, polygons,
// multipoints and geometry bags with the members the parts call. Measures and relations (area, length,
// distance, intersects, contains, buffer, union, clip, difference) are computed with NetTopologySuite.
// Spatial references are kept as data; Project assigns the reference without reprojecting coordinates.
using System;
using System.Collections.Generic;
using System.Linq;
using NtsGeometry = NetTopologySuite.Geometries.Geometry;
using NetTopologySuite.Geometries;
using NtsPolygon = NetTopologySuite.Geometries.Polygon;
using ESRI.ArcGIS.esriSystem;

namespace ESRI.ArcGIS.Geometry
{
    public partial interface IGeometry
    {
        esriGeometryDimension Dimension { get; }
        IEnvelope Envelope { get; }
        esriGeometryType GeometryType { get; }
        bool IsEmpty { get; }
        ISpatialReference SpatialReference { get; set; }
        void Project(ISpatialReference newReferenceSystem);
        void SetEmpty();
        void QueryEnvelope(IEnvelope outEnvelope);
    }

    public partial interface IGeometry2 : IGeometry
    {
        void ProjectEx(ISpatialReference newReferenceSystem, esriTransformDirection direction, IGeoTransformation transformation, bool bAngularDensify, double maxSegmentLength, double maxDeviation);
    }

    public partial interface IPoint : IGeometry
    {
        double X { get; set; }
        double Y { get; set; }
        double Z { get; set; }
        void PutCoords(double x, double y);
        void QueryCoords(out double x, out double y);
    }

    public partial interface IEnvelope : IGeometry
    {
        double XMin { get; set; }
        double YMin { get; set; }
        double XMax { get; set; }
        double YMax { get; set; }
        double Width { get; set; }
        double Height { get; set; }
        IPoint UpperLeft { get; }
        IPoint UpperRight { get; }
        IPoint LowerLeft { get; }
        IPoint LowerRight { get; }
        void PutCoords(double xMin, double yMin, double xMax, double yMax);
        void QueryCoords(out double xMin, out double yMin, out double xMax, out double yMax);
        void Expand(double dx, double dy, bool asRatio);
        void Union(IEnvelope inEnvelope);
        void Intersect(IEnvelope inEnvelope);
        void CenterAt(IPoint p);
    }

    public partial interface ICurve : IGeometry
    {
        double Length { get; }
        IPoint FromPoint { get; set; }
        IPoint ToPoint { get; set; }
        void GetSubcurve(double fromDistance, double toDistance, bool asRatio, out ICurve outSubcurve);
        void QueryPoint(esriSegmentExtension extension, double distanceAlongCurve, bool asRatio, IPoint outPoint);
        void QueryTangent(esriSegmentExtension extension, double distanceAlongCurve, bool asRatio, double length, ILine tangent);
    }

    public partial interface ISegment : ICurve { }

    public partial interface ILine : ISegment
    {
        double Angle { get; }
        void PutCoords(IPoint from, IPoint to);
    }

    public partial interface IPolycurve : ICurve { }
    public partial interface IPolyline : IPolycurve { }

    public partial interface IPolygon : IPolycurve { }

    public partial interface IArea
    {
        double Area { get; }
        IPoint Centroid { get; }
        IPoint LabelPoint { get; }
    }

    public partial interface IPointCollection
    {
        int PointCount { get; }
        IPoint get_Point(int i);
        void AddPoint(IPoint inPoint, ref object before, ref object after);
    }

    public partial interface ISegmentCollection
    {
        int SegmentCount { get; }
        ISegment get_Segment(int i);
        void SetRectangle(IEnvelope inEnvelope);
    }

    public partial interface IGeometryCollection
    {
        int GeometryCount { get; }
        IGeometry get_Geometry(int index);
        void AddGeometry(IGeometry inGeometry, ref object before, ref object after);
    }

    public partial interface IEnumGeometry
    {
        int Count { get; }
        IGeometry Next();
        void Reset();
    }

    public partial interface IGeometryBag : IGeometry { }

    public partial interface ITopologicalOperator
    {
        bool IsKnownSimple { get; }
        IGeometry Buffer(double distance);
        void ConstructUnion(IEnumGeometry geometries);
        IGeometry ConvexHull();
        IGeometry Difference(IGeometry other);
        IGeometry Intersect(IGeometry other, esriGeometryDimension resultDimension);
        IGeometry Union(IGeometry other);
        void Clip(IEnvelope clipperEnvelope);
        void Simplify();
    }

    public partial interface ITopologicalOperator2 : ITopologicalOperator
    {
        new bool IsKnownSimple { get; set; }
    }

    public partial interface IRelationalOperator
    {
        bool Contains(IGeometry other);
        bool Crosses(IGeometry other);
        bool Disjoint(IGeometry other);
        bool Equals(IGeometry other);
        bool Overlaps(IGeometry other);
        bool Touches(IGeometry other);
        bool Within(IGeometry other);
    }

    public partial interface IProximityOperator
    {
        double ReturnDistance(IGeometry other);
        IPoint ReturnNearestPoint(IPoint p, esriSegmentExtension extension);
    }

    public partial interface IGeometryFactory
    {
        IGeometry CreateGeometryFromEnumerator(IEnumGeometry enumGeometry);
    }

    public enum esriGeometryDimension
    {
        esriGeometryNoDimension = -1,
        esriGeometry0Dimension = 1,
        esriGeometry1Dimension = 2,
        esriGeometry2Dimension = 4,
        esriGeometry25Dimension = 5,
        esriGeometry3Dimension = 6
    }

    /// <summary>Conversions between the stand-in's geometries and NetTopologySuite geometries.</summary>
    public static class NtsConvert
    {
        public static readonly GeometryFactory Factory = new GeometryFactory();

        public static NtsGeometry ToNts(IGeometry g)
        {
            if (g == null) return Factory.CreateGeometryCollection();
            GeometryBase b = g as GeometryBase;
            if (b != null) return b.ToNts();
            throw new ArgumentException("Not a geometry of this library: " + g.GetType().Name);
        }

        public static IGeometry FromNts(NtsGeometry g, ISpatialReference sr)
        {
            GeometryBase result;
            if (g == null || g.IsEmpty)
            {
                if (g is NtsPolygon || g is MultiPolygon) result = new PolygonClass();
                else if (g is LineString || g is MultiLineString) result = new PolylineClass();
                else if (g is NetTopologySuite.Geometries.Point) result = new PointClass();
                else if (g is MultiPoint) result = new MultipointClass();
                else result = new PolygonClass();
            }
            else if (g is NetTopologySuite.Geometries.Point)
            {
                result = new PointClass { X = g.Coordinate.X, Y = g.Coordinate.Y };
            }
            else if (g is MultiPoint)
            {
                MultipointClass mp = new MultipointClass();
                mp.Points.AddRange(g.Coordinates.Select(c => c.Copy()));
                result = mp;
            }
            else if (g is LineString || g is MultiLineString)
            {
                PolylineClass pl = new PolylineClass();
                for (int i = 0; i < g.NumGeometries; i++) pl.Parts.Add(g.GetGeometryN(i).Coordinates.Select(c => c.Copy()).ToList());
                result = pl;
            }
            else if (g is NtsPolygon || g is MultiPolygon)
            {
                PolygonClass pg = new PolygonClass();
                for (int i = 0; i < g.NumGeometries; i++)
                {
                    NtsPolygon p = (NtsPolygon)g.GetGeometryN(i);
                    pg.Parts.Add(p.ExteriorRing.Coordinates.Select(c => c.Copy()).ToList());
                    foreach (LineString hole in p.InteriorRings) pg.Parts.Add(hole.Coordinates.Select(c => c.Copy()).ToList());
                }
                result = pg;
            }
            else
            {
                // A mixed collection: keep the parts of the highest dimension, as ArcObjects results have one type.
                int dim = Enumerable.Range(0, g.NumGeometries).Max(i => (int)g.GetGeometryN(i).Dimension);
                List<NtsGeometry> parts = Enumerable.Range(0, g.NumGeometries).Select(i => g.GetGeometryN(i)).Where(p => (int)p.Dimension == dim).ToList();
                return FromNts(Factory.BuildGeometry(parts), sr);
            }
            result.SpatialReference = sr;
            return result;
        }
    }

    /// <summary>Common behaviour of every geometry: relations, measures and overlay through NetTopologySuite.</summary>
    public abstract partial class GeometryBase : IGeometry, IGeometry2, ITopologicalOperator2, IRelationalOperator, IProximityOperator, IClone
    {
        public ISpatialReference SpatialReference { get; set; }
        public bool IsKnownSimple { get; set; }

        public abstract NtsGeometry ToNts();
        public abstract esriGeometryType GeometryType { get; }
        public abstract esriGeometryDimension Dimension { get; }
        public abstract void SetEmpty();
        protected abstract void SetFromNts(NtsGeometry g);

        public virtual bool IsEmpty { get { return ToNts().IsEmpty; } }

        public IEnvelope Envelope
        {
            get
            {
                EnvelopeClass e = new EnvelopeClass();
                QueryEnvelope(e);
                return e;
            }
        }

        public void QueryEnvelope(IEnvelope outEnvelope)
        {
            NetTopologySuite.Geometries.Envelope env = ToNts().EnvelopeInternal;
            if (env.IsNull) outEnvelope.SetEmpty();
            else outEnvelope.PutCoords(env.MinX, env.MinY, env.MaxX, env.MaxY);
            outEnvelope.SpatialReference = SpatialReference;
        }

        public void Project(ISpatialReference newReferenceSystem)
        {
            NtsGeometry projected = IsEmpty ? null : GeometryProjection.Project(ToNts(), SpatialReference, newReferenceSystem);
            if (projected != null) SetFromNts(projected);
            SpatialReference = newReferenceSystem;
        }

        public void ProjectEx(ISpatialReference newReferenceSystem, esriTransformDirection direction, IGeoTransformation transformation, bool bAngularDensify, double maxSegmentLength, double maxDeviation)
        {
            // Only the spatial reference is replaced here. The direction, transformation and
            // densify arguments are ignored and the coordinates stay as they are, whereas
            // ArcObjects ProjectEx reprojects the coordinates with the given transformation.
            SpatialReference = newReferenceSystem;
        }

        private IGeometry Result(NtsGeometry g) { return NtsConvert.FromNts(g, SpatialReference); }

        public IGeometry Buffer(double distance) { return Result(ToNts().Buffer(distance)); }

        public void ConstructUnion(IEnumGeometry geometries)
        {
            List<NtsGeometry> all = new List<NtsGeometry>();
            geometries.Reset();
            for (IGeometry g = geometries.Next(); g != null; g = geometries.Next()) all.Add(NtsConvert.ToNts(g));
            SetFromNts(all.Count == 0 ? NtsConvert.Factory.CreateGeometryCollection() : NetTopologySuite.Operation.Union.UnaryUnionOp.Union(all));
        }

        public IGeometry ConvexHull() { return Result(ToNts().ConvexHull()); }
        public IGeometry Difference(IGeometry other) { return Result(ToNts().Difference(NtsConvert.ToNts(other))); }
        public IGeometry Union(IGeometry other) { return Result(ToNts().Union(NtsConvert.ToNts(other))); }

        public IGeometry Intersect(IGeometry other, esriGeometryDimension resultDimension)
        {
            NtsGeometry r = ToNts().Intersection(NtsConvert.ToNts(other));
            Dimension want = resultDimension == esriGeometryDimension.esriGeometry0Dimension ? NetTopologySuite.Geometries.Dimension.Point
                : resultDimension == esriGeometryDimension.esriGeometry1Dimension ? NetTopologySuite.Geometries.Dimension.Curve
                : NetTopologySuite.Geometries.Dimension.Surface;
            List<NtsGeometry> parts = Enumerable.Range(0, r.NumGeometries).Select(i => r.GetGeometryN(i)).Where(p => p.Dimension == want && !p.IsEmpty).ToList();
            NtsGeometry built = NtsConvert.Factory.BuildGeometry(parts);
            IGeometry result = NtsConvert.FromNts(built, SpatialReference);
            // An empty result still has the asked dimension.
            if (built.IsEmpty)
            {
                if (want == NetTopologySuite.Geometries.Dimension.Surface) result = new PolygonClass { SpatialReference = SpatialReference };
                else if (want == NetTopologySuite.Geometries.Dimension.Curve) result = new PolylineClass { SpatialReference = SpatialReference };
                else result = new MultipointClass { SpatialReference = SpatialReference };
            }
            return result;
        }

        public void Clip(IEnvelope clipperEnvelope)
        {
            SetFromNts(ToNts().Intersection(NtsConvert.ToNts(clipperEnvelope)));
        }

        /// <summary>
        /// Only an invalid polygon is repaired here, by a zero-distance buffer. Polylines,
        /// multipoints and valid polygons are left untouched, whereas ArcObjects Simplify also
        /// cleans those, for example by dropping duplicate multipoint vertices.
        /// </summary>
        public void Simplify()
        {
            NtsGeometry g = ToNts();
            if (!g.IsValid && g.Dimension == NetTopologySuite.Geometries.Dimension.Surface) SetFromNts(g.Buffer(0));
            IsKnownSimple = true;
        }

        public bool Contains(IGeometry other) { return ToNts().Covers(NtsConvert.ToNts(other)); }
        public bool Crosses(IGeometry other) { return ToNts().Crosses(NtsConvert.ToNts(other)); }
        public bool Disjoint(IGeometry other) { return ToNts().Disjoint(NtsConvert.ToNts(other)); }
        public bool Equals(IGeometry other) { return other != null && ToNts().EqualsTopologically(NtsConvert.ToNts(other)); }
        public bool Overlaps(IGeometry other) { return ToNts().Overlaps(NtsConvert.ToNts(other)); }
        public bool Touches(IGeometry other) { return ToNts().Touches(NtsConvert.ToNts(other)); }
        public bool Within(IGeometry other) { return ToNts().CoveredBy(NtsConvert.ToNts(other)); }

        public double ReturnDistance(IGeometry other) { return ToNts().Distance(NtsConvert.ToNts(other)); }

        /// <summary>
        /// The extension argument is ignored. The nearest point always lies on the geometry itself,
        /// with no tangent extension.
        /// </summary>
        public IPoint ReturnNearestPoint(IPoint p, esriSegmentExtension extension)
        {
            Coordinate[] c = NetTopologySuite.Operation.Distance.DistanceOp.NearestPoints(ToNts(), NtsConvert.ToNts(p));
            return new PointClass { X = c[0].X, Y = c[0].Y, SpatialReference = SpatialReference };
        }

        /// <summary>
        /// The copy is rebuilt from its NetTopologySuite form, so its class can differ from the
        /// source: an envelope comes back as a PolygonClass and a LineClass as a PolylineClass,
        /// unlike ArcObjects, where a clone keeps the source's type.
        /// </summary>
        public IClone Clone()
        {
            GeometryBase copy = (GeometryBase)NtsConvert.FromNts(ToNts().Copy(), SpatialReference);
            return copy;
        }

        public void Assign(IClone src) { SetFromNts(NtsConvert.ToNts((IGeometry)src)); SpatialReference = ((IGeometry)src).SpatialReference; }
        public bool IsEqual(IClone other) { return other is IGeometry && Equals((IGeometry)other); }
        public bool IsIdentical(IClone other) { return ReferenceEquals(this, other); }
    }

    public partial class PointClass : GeometryBase, IPoint, IProximityOperator
    {
        public PointClass() { X = double.NaN; Y = double.NaN; }

        public double X { get; set; }
        public double Y { get; set; }
        public double Z { get; set; }
        public override esriGeometryType GeometryType { get { return esriGeometryType.esriGeometryPoint; } }
        public override esriGeometryDimension Dimension { get { return esriGeometryDimension.esriGeometry0Dimension; } }
        public override bool IsEmpty { get { return double.IsNaN(X) || double.IsNaN(Y); } }
        public void PutCoords(double x, double y) { X = x; Y = y; }
        public void QueryCoords(out double x, out double y) { x = X; y = Y; }
        public override void SetEmpty() { X = double.NaN; Y = double.NaN; }

        public override NtsGeometry ToNts()
        {
            return IsEmpty ? (NtsGeometry)NtsConvert.Factory.CreatePoint() : NtsConvert.Factory.CreatePoint(new Coordinate(X, Y));
        }

        protected override void SetFromNts(NtsGeometry g)
        {
            if (g.IsEmpty) SetEmpty();
            else { X = g.Coordinate.X; Y = g.Coordinate.Y; }
        }
    }

    public partial class EnvelopeClass : GeometryBase, IEnvelope
    {
        private bool _empty = true;
        private double _xmin, _ymin, _xmax, _ymax;

        public double XMin { get { return _xmin; } set { _xmin = value; _empty = false; } }
        public double YMin { get { return _ymin; } set { _ymin = value; _empty = false; } }
        public double XMax { get { return _xmax; } set { _xmax = value; _empty = false; } }
        public double YMax { get { return _ymax; } set { _ymax = value; _empty = false; } }
        public double Width { get { return _empty ? 0 : _xmax - _xmin; } set { _xmax = _xmin + value; } }
        public double Height { get { return _empty ? 0 : _ymax - _ymin; } set { _ymax = _ymin + value; } }
        public override bool IsEmpty { get { return _empty; } }
        public override esriGeometryType GeometryType { get { return esriGeometryType.esriGeometryEnvelope; } }
        public override esriGeometryDimension Dimension { get { return esriGeometryDimension.esriGeometry2Dimension; } }
        public IPoint UpperLeft { get { return Corner(_xmin, _ymax); } }
        public IPoint UpperRight { get { return Corner(_xmax, _ymax); } }
        public IPoint LowerLeft { get { return Corner(_xmin, _ymin); } }
        public IPoint LowerRight { get { return Corner(_xmax, _ymin); } }

        private IPoint Corner(double x, double y) { return new PointClass { X = x, Y = y, SpatialReference = SpatialReference }; }

        public void PutCoords(double xMin, double yMin, double xMax, double yMax)
        {
            _xmin = Math.Min(xMin, xMax); _xmax = Math.Max(xMin, xMax);
            _ymin = Math.Min(yMin, yMax); _ymax = Math.Max(yMin, yMax);
            _empty = false;
        }

        public void QueryCoords(out double xMin, out double yMin, out double xMax, out double yMax)
        {
            xMin = _xmin; yMin = _ymin; xMax = _xmax; yMax = _ymax;
        }

        public void Expand(double dx, double dy, bool asRatio)
        {
            if (_empty) return;
            double cx = (_xmin + _xmax) / 2, cy = (_ymin + _ymax) / 2;
            double w = asRatio ? Width * dx : Width + 2 * dx, h = asRatio ? Height * dy : Height + 2 * dy;
            PutCoords(cx - w / 2, cy - h / 2, cx + w / 2, cy + h / 2);
        }

        public void Union(IEnvelope other)
        {
            if (other == null || other.IsEmpty) return;
            if (_empty) { PutCoords(other.XMin, other.YMin, other.XMax, other.YMax); return; }
            PutCoords(Math.Min(_xmin, other.XMin), Math.Min(_ymin, other.YMin), Math.Max(_xmax, other.XMax), Math.Max(_ymax, other.YMax));
        }

        public void Intersect(IEnvelope other)
        {
            if (_empty || other == null || other.IsEmpty) { SetEmpty(); return; }
            double x1 = Math.Max(_xmin, other.XMin), y1 = Math.Max(_ymin, other.YMin), x2 = Math.Min(_xmax, other.XMax), y2 = Math.Min(_ymax, other.YMax);
            if (x1 > x2 || y1 > y2) SetEmpty(); else PutCoords(x1, y1, x2, y2);
        }

        public void CenterAt(IPoint p)
        {
            double w = Width, h = Height;
            PutCoords(p.X - w / 2, p.Y - h / 2, p.X + w / 2, p.Y + h / 2);
        }

        public override void SetEmpty() { _empty = true; _xmin = _ymin = _xmax = _ymax = 0; }

        public override NtsGeometry ToNts()
        {
            if (_empty) return NtsConvert.Factory.CreatePolygon();
            return NtsConvert.Factory.ToGeometry(new NetTopologySuite.Geometries.Envelope(_xmin, _xmax, _ymin, _ymax));
        }

        protected override void SetFromNts(NtsGeometry g)
        {
            NetTopologySuite.Geometries.Envelope e = g.EnvelopeInternal;
            if (e.IsNull) SetEmpty(); else PutCoords(e.MinX, e.MinY, e.MaxX, e.MaxY);
        }
    }

    public partial class LineClass : GeometryBase, ILine
    {
        public IPoint FromPoint { get; set; }
        public IPoint ToPoint { get; set; }
        public override esriGeometryType GeometryType { get { return esriGeometryType.esriGeometryLine; } }
        public override esriGeometryDimension Dimension { get { return esriGeometryDimension.esriGeometry1Dimension; } }
        public override bool IsEmpty { get { return FromPoint == null || ToPoint == null || FromPoint.IsEmpty || ToPoint.IsEmpty; } }
        public double Length { get { return IsEmpty ? 0 : Math.Sqrt(Math.Pow(ToPoint.X - FromPoint.X, 2) + Math.Pow(ToPoint.Y - FromPoint.Y, 2)); } }
        /// <summary>Angle from the x axis, counter-clockwise, in radians.</summary>
        public double Angle { get { return IsEmpty ? 0 : Math.Atan2(ToPoint.Y - FromPoint.Y, ToPoint.X - FromPoint.X); } }

        public void PutCoords(IPoint from, IPoint to)
        {
            FromPoint = new PointClass { X = from.X, Y = from.Y, SpatialReference = from.SpatialReference };
            ToPoint = new PointClass { X = to.X, Y = to.Y, SpatialReference = to.SpatialReference };
        }

        public override void SetEmpty() { FromPoint = null; ToPoint = null; }

        public override NtsGeometry ToNts()
        {
            if (IsEmpty) return NtsConvert.Factory.CreateLineString();
            return NtsConvert.Factory.CreateLineString(new[] { new Coordinate(FromPoint.X, FromPoint.Y), new Coordinate(ToPoint.X, ToPoint.Y) });
        }

        protected override void SetFromNts(NtsGeometry g)
        {
            if (g.IsEmpty) { SetEmpty(); return; }
            Coordinate[] c = g.Coordinates;
            FromPoint = new PointClass { X = c[0].X, Y = c[0].Y };
            ToPoint = new PointClass { X = c[c.Length - 1].X, Y = c[c.Length - 1].Y };
        }

        public void GetSubcurve(double fromDistance, double toDistance, bool asRatio, out ICurve outSubcurve)
        {
            outSubcurve = CurveHelper.Subcurve(this, ToNts(), fromDistance, toDistance, asRatio);
        }

        public void QueryPoint(esriSegmentExtension extension, double distanceAlongCurve, bool asRatio, IPoint outPoint)
        {
            CurveHelper.QueryPoint(ToNts(), distanceAlongCurve, asRatio, outPoint);
        }

        public void QueryTangent(esriSegmentExtension extension, double distanceAlongCurve, bool asRatio, double length, ILine tangent)
        {
            CurveHelper.QueryTangent(ToNts(), distanceAlongCurve, asRatio, length, tangent);
        }
    }

    internal static class CurveHelper
    {
        public static ICurve Subcurve(IGeometry owner, NtsGeometry g, double from, double to, bool asRatio)
        {
            double len = g.Length;
            if (asRatio) { from *= len; to *= len; }
            var indexed = new NetTopologySuite.LinearReferencing.LengthIndexedLine(g);
            NtsGeometry sub = indexed.ExtractLine(from, to);
            PolylineClass pl = (PolylineClass)NtsConvert.FromNts(sub is LineString || sub is MultiLineString ? sub : NtsConvert.Factory.CreateLineString(), owner.SpatialReference);
            return pl;
        }

        /// <summary>
        /// The extension argument never reaches this helper. A distance past the end stops at the
        /// end point, and a negative distance is counted back from the end by LengthIndexedLine,
        /// unlike ArcObjects, which does not count from the end. For example, on a line of length
        /// 10, a distance of -2 gives the point at 8.
        /// </summary>
        public static void QueryPoint(NtsGeometry g, double d, bool asRatio, IPoint outPoint)
        {
            if (asRatio) d *= g.Length;
            Coordinate c = new NetTopologySuite.LinearReferencing.LengthIndexedLine(g).ExtractPoint(d);
            outPoint.PutCoords(c.X, c.Y);
        }

        public static void QueryTangent(NtsGeometry g, double d, bool asRatio, double length, ILine tangent)
        {
            double total = g.Length;
            if (asRatio) d *= total;
            var indexed = new NetTopologySuite.LinearReferencing.LengthIndexedLine(g);
            Coordinate a = indexed.ExtractPoint(Math.Max(0, d - 1e-6 * Math.Max(total, 1)));
            Coordinate b = indexed.ExtractPoint(Math.Min(total, d + 1e-6 * Math.Max(total, 1)));
            Coordinate p = indexed.ExtractPoint(d);
            double ang = Math.Atan2(b.Y - a.Y, b.X - a.X);
            tangent.PutCoords(new PointClass { X = p.X, Y = p.Y }, new PointClass { X = p.X + length * Math.Cos(ang), Y = p.Y + length * Math.Sin(ang) });
        }
    }

    /// <summary>Polylines and polygons: parts (paths or rings) of coordinates.</summary>
    public abstract partial class PolycurveBase : GeometryBase, ICurve, IPointCollection, ISegmentCollection, IGeometryCollection
    {
        internal readonly List<List<Coordinate>> Parts = new List<List<Coordinate>>();

        public override void SetEmpty() { Parts.Clear(); }
        public override bool IsEmpty { get { return Parts.All(p => p.Count == 0); } }
        public virtual double Length { get { return ToNts().Length; } }

        public IPoint FromPoint
        {
            get { List<Coordinate> p = Parts.FirstOrDefault(x => x.Count > 0); return p == null ? new PointClass() : new PointClass { X = p[0].X, Y = p[0].Y, SpatialReference = SpatialReference }; }
            // Setting the point inserts a new first vertex instead of moving the existing one, as
            // ArcObjects does, so each set adds a coordinate. The ToPoint setter below likewise
            // appends a new vertex.
            set { if (Parts.Count == 0) Parts.Add(new List<Coordinate>()); Parts[0].Insert(0, new Coordinate(value.X, value.Y)); }
        }

        public IPoint ToPoint
        {
            get { List<Coordinate> p = Parts.LastOrDefault(x => x.Count > 0); return p == null ? new PointClass() : new PointClass { X = p[p.Count - 1].X, Y = p[p.Count - 1].Y, SpatialReference = SpatialReference }; }
            set { if (Parts.Count == 0) Parts.Add(new List<Coordinate>()); Parts[Parts.Count - 1].Add(new Coordinate(value.X, value.Y)); }
        }

        public int PointCount { get { return Parts.Sum(p => p.Count); } }

        public IPoint get_Point(int i)
        {
            foreach (List<Coordinate> p in Parts)
            {
                if (i < p.Count) return new PointClass { X = p[i].X, Y = p[i].Y, Z = double.IsNaN(p[i].Z) ? 0 : p[i].Z, SpatialReference = SpatialReference };
                i -= p.Count;
            }
            throw new ArgumentOutOfRangeException("i");
        }

        /// <summary>
        /// The before and after arguments are ignored, so the point is always appended to the last
        /// part and only X and Y are kept. ArcObjects inserts at the given position and keeps Z on
        /// Z-aware geometries.
        /// </summary>
        public void AddPoint(IPoint inPoint, ref object before, ref object after)
        {
            if (Parts.Count == 0) Parts.Add(new List<Coordinate>());
            Parts[Parts.Count - 1].Add(new Coordinate(inPoint.X, inPoint.Y));
        }

        public int SegmentCount { get { return Parts.Sum(p => Math.Max(0, p.Count - 1)); } }

        public ISegment get_Segment(int i)
        {
            foreach (List<Coordinate> p in Parts)
            {
                if (i < p.Count - 1)
                {
                    LineClass l = new LineClass();
                    l.PutCoords(new PointClass { X = p[i].X, Y = p[i].Y }, new PointClass { X = p[i + 1].X, Y = p[i + 1].Y });
                    l.SpatialReference = SpatialReference;
                    return l;
                }
                i -= Math.Max(0, p.Count - 1);
            }
            throw new ArgumentOutOfRangeException("i");
        }

        public void SetRectangle(IEnvelope e)
        {
            Parts.Clear();
            Parts.Add(new List<Coordinate> { new Coordinate(e.XMin, e.YMin), new Coordinate(e.XMin, e.YMax), new Coordinate(e.XMax, e.YMax), new Coordinate(e.XMax, e.YMin), new Coordinate(e.XMin, e.YMin) });
        }

        public int GeometryCount { get { return Parts.Count; } }

        /// <summary>
        /// Each part comes back as a PolylineClass, even a polygon ring, whereas ArcObjects returns
        /// a Ring or a Path. Its vertices are copied, so changing the part does not change this
        /// geometry.
        /// </summary>
        public IGeometry get_Geometry(int index)
        {
            PolylineClass part = new PolylineClass { SpatialReference = SpatialReference };
            part.Parts.Add(Parts[index].Select(c => c.Copy()).ToList());
            return part;
        }

        public void AddGeometry(IGeometry inGeometry, ref object before, ref object after)
        {
            NtsGeometry g = NtsConvert.ToNts(inGeometry);
            if (g is NtsPolygon) { NtsPolygon p = (NtsPolygon)g; Parts.Add(p.ExteriorRing.Coordinates.ToList()); foreach (var h in p.InteriorRings) Parts.Add(h.Coordinates.ToList()); }
            else for (int i = 0; i < g.NumGeometries; i++) Parts.Add(g.GetGeometryN(i).Coordinates.ToList());
        }

        protected override void SetFromNts(NtsGeometry g)
        {
            PolycurveBase r = (PolycurveBase)NtsConvert.FromNts(g, SpatialReference);
            Parts.Clear();
            Parts.AddRange(r.Parts);
        }

        public void GetSubcurve(double fromDistance, double toDistance, bool asRatio, out ICurve outSubcurve)
        {
            NtsGeometry g = ToNts();
            if (g is NtsPolygon || g is MultiPolygon) g = g.Boundary;
            outSubcurve = CurveHelper.Subcurve(this, g, fromDistance, toDistance, asRatio);
        }

        public void QueryPoint(esriSegmentExtension extension, double distanceAlongCurve, bool asRatio, IPoint outPoint)
        {
            NtsGeometry g = ToNts();
            if (g is NtsPolygon || g is MultiPolygon) g = g.Boundary;
            CurveHelper.QueryPoint(g, distanceAlongCurve, asRatio, outPoint);
            outPoint.SpatialReference = SpatialReference;
        }

        public void QueryTangent(esriSegmentExtension extension, double distanceAlongCurve, bool asRatio, double length, ILine tangent)
        {
            NtsGeometry g = ToNts();
            if (g is NtsPolygon || g is MultiPolygon) g = g.Boundary;
            CurveHelper.QueryTangent(g, distanceAlongCurve, asRatio, length, tangent);
        }
    }

    public partial class PolylineClass : PolycurveBase, IPolyline
    {
        public override esriGeometryType GeometryType { get { return esriGeometryType.esriGeometryPolyline; } }
        public override esriGeometryDimension Dimension { get { return esriGeometryDimension.esriGeometry1Dimension; } }

        public override NtsGeometry ToNts()
        {
            List<LineString> lines = Parts.Where(p => p.Count >= 2).Select(p => NtsConvert.Factory.CreateLineString(p.ToArray())).ToList();
            if (lines.Count == 1) return lines[0];
            return NtsConvert.Factory.CreateMultiLineString(lines.ToArray());
        }
    }

    public partial class PolygonClass : PolycurveBase, IPolygon, IArea
    {
        public override esriGeometryType GeometryType { get { return esriGeometryType.esriGeometryPolygon; } }
        public override esriGeometryDimension Dimension { get { return esriGeometryDimension.esriGeometry2Dimension; } }

        /// <summary>Perimeter of the polygon.</summary>
        public override double Length { get { return ToNts().Length; } }

        public double Area { get { return ToNts().Area; } }

        public IPoint Centroid
        {
            get { NtsGeometry c = ToNts().Centroid; return new PointClass { X = c.IsEmpty ? double.NaN : c.Coordinate.X, Y = c.IsEmpty ? double.NaN : c.Coordinate.Y, SpatialReference = SpatialReference }; }
        }

        public IPoint LabelPoint
        {
            get { NtsGeometry c = ToNts().InteriorPoint; return new PointClass { X = c.IsEmpty ? double.NaN : c.Coordinate.X, Y = c.IsEmpty ? double.NaN : c.Coordinate.Y, SpatialReference = SpatialReference }; }
        }

        /// <summary>Rings that lie inside an earlier ring are its holes; the others are new shells.</summary>
        public override NtsGeometry ToNts()
        {
            // Holes are found by containment in an earlier shell, not by ring orientation as in
            // ArcObjects. A hole therefore has to follow its shell in Parts, and a part with fewer
            // than three coordinates is dropped without notice.
            List<LinearRing> shells = new List<LinearRing>();
            Dictionary<LinearRing, List<LinearRing>> holes = new Dictionary<LinearRing, List<LinearRing>>();
            foreach (List<Coordinate> part in Parts)
            {
                if (part.Count < 3) continue;
                List<Coordinate> ring = part.Select(c => c.Copy()).ToList();
                if (!ring[0].Equals2D(ring[ring.Count - 1])) ring.Add(ring[0].Copy());
                if (ring.Count < 4) continue;
                LinearRing lr = NtsConvert.Factory.CreateLinearRing(ring.ToArray());
                LinearRing owner = shells.FirstOrDefault(s => NtsConvert.Factory.CreatePolygon(s).Contains(NtsConvert.Factory.CreatePoint(lr.Coordinates[0])) && NtsConvert.Factory.CreatePolygon(s).Contains(lr));
                if (owner != null) holes[owner].Add(lr);
                else { shells.Add(lr); holes[lr] = new List<LinearRing>(); }
            }
            NtsPolygon[] polys = shells.Select(s => NtsConvert.Factory.CreatePolygon(s, holes[s].ToArray())).ToArray();
            if (polys.Length == 1) return polys[0];
            return NtsConvert.Factory.CreateMultiPolygon(polys);
        }
    }

    public partial class MultipointClass : GeometryBase, IPointCollection, IGeometryCollection
    {
        internal readonly List<Coordinate> Points = new List<Coordinate>();

        public override esriGeometryType GeometryType { get { return esriGeometryType.esriGeometryMultipoint; } }
        public override esriGeometryDimension Dimension { get { return esriGeometryDimension.esriGeometry0Dimension; } }
        public override bool IsEmpty { get { return Points.Count == 0; } }
        public override void SetEmpty() { Points.Clear(); }
        public int PointCount { get { return Points.Count; } }
        public IPoint get_Point(int i) { return new PointClass { X = Points[i].X, Y = Points[i].Y, SpatialReference = SpatialReference }; }
        /// <summary>
        /// The before and after arguments are ignored and the point is always appended, with Z
        /// dropped.
        /// </summary>
        public void AddPoint(IPoint inPoint, ref object before, ref object after) { Points.Add(new Coordinate(inPoint.X, inPoint.Y)); }
        public int GeometryCount { get { return Points.Count; } }
        public IGeometry get_Geometry(int index) { return get_Point(index); }
        public void AddGeometry(IGeometry g, ref object before, ref object after) { Points.AddRange(NtsConvert.ToNts(g).Coordinates); }

        public override NtsGeometry ToNts() { return NtsConvert.Factory.CreateMultiPointFromCoords(Points.ToArray()); }

        protected override void SetFromNts(NtsGeometry g) { Points.Clear(); Points.AddRange(g.Coordinates); }
    }

    public partial class GeometryBagClass : GeometryBase, IGeometryBag, IGeometryCollection, IEnumGeometry
    {
        private readonly List<IGeometry> _items = new List<IGeometry>();
        private int _next;

        public override esriGeometryType GeometryType { get { return esriGeometryType.esriGeometryBag; } }
        public override esriGeometryDimension Dimension
        {
            get { return _items.Count == 0 ? esriGeometryDimension.esriGeometryNoDimension : _items.Max(i => i.Dimension); }
        }
        public override bool IsEmpty { get { return _items.Count == 0; } }
        public override void SetEmpty() { _items.Clear(); }
        public int GeometryCount { get { return _items.Count; } }
        public IGeometry get_Geometry(int index) { return _items[index]; }
        public void AddGeometry(IGeometry g, ref object before, ref object after) { _items.Add(g); }
        public int Count { get { return _items.Count; } }
        public IGeometry Next() { return _next < _items.Count ? _items[_next++] : null; }
        public void Reset() { _next = 0; }

        public override NtsGeometry ToNts() { return NtsConvert.Factory.CreateGeometryCollection(_items.Select(NtsConvert.ToNts).ToArray()); }

        protected override void SetFromNts(NtsGeometry g)
        {
            _items.Clear();
            for (int i = 0; i < g.NumGeometries; i++) _items.Add(NtsConvert.FromNts(g.GetGeometryN(i), SpatialReference));
        }
    }

    public partial class GeometryBag : GeometryBagClass { }
    public partial class Polygon : PolygonClass { }

    public partial class GeometryEnvironmentClass : IGeometryFactory
    {
        /// <summary>Builds a bag of the enumerated geometries.</summary>
        public IGeometry CreateGeometryFromEnumerator(IEnumGeometry enumGeometry)
        {
            GeometryBagClass bag = new GeometryBagClass();
            object missing = Type.Missing;
            enumGeometry.Reset();
            for (IGeometry g = enumGeometry.Next(); g != null; g = enumGeometry.Next())
            {
                if (bag.SpatialReference == null) bag.SpatialReference = g.SpatialReference;
                bag.AddGeometry(g, ref missing, ref missing);
            }
            return bag;
        }
    }
}
