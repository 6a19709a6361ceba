// Stand-in for the ArcObjects API (ESRI.ArcGIS.Geometry): the 3D geometry members 017 uses. A multipatch is kept
// as data (the footprint it was extruded from, or the model file it was read from); Z values are kept on points.
using System;
using System.Collections.Generic;
using NetTopologySuite.Geometries;
using NtsGeometry = NetTopologySuite.Geometries.Geometry;

namespace ESRI.ArcGIS.Geometry
{
    public partial interface IZAware
    {
        bool ZAware { get; set; }
    }

    public partial interface IMultiPatch : IGeometry { }

    public partial class MultiPatchClass : GeometryBase, IMultiPatch
    {
        public override esriGeometryType GeometryType { get { return esriGeometryType.esriGeometryMultiPatch; } }
        public override esriGeometryDimension Dimension { get { return esriGeometryDimension.esriGeometry3Dimension; } }
        public override NtsGeometry ToNts() { return NtsConvert.ToNts(Footprint); }
        public override void SetEmpty() { Footprint = null; SourceFile = null; }
        protected override void SetFromNts(NtsGeometry g) { }
        /// <summary>The footprint extruded into this multipatch, if it was made by extrusion.</summary>
        public IGeometry Footprint { get; set; }
        /// <summary>The 3D model file this multipatch was read from, if any.</summary>
        public string SourceFile { get; set; }
        public double Height { get; set; }
    }

    public partial interface IExtrude
    {
        IGeometry Extrude(double offset, IGeometry geometry);
    }

    public partial class GeometryEnvironmentClass : IExtrude
    {
        public IGeometry Extrude(double offset, IGeometry geometry)
        {
            return new MultiPatchClass { Footprint = geometry, Height = offset };
        }
    }

    public partial interface IPointCollection
    {
        void UpdatePoint(int i, IPoint p);
        void AddPointCollection(IPointCollection newPoints);
    }

    public partial class PointClass : IZAware
    {
        public bool ZAware { get; set; }
    }

    public abstract partial class PolycurveBase : IZAware
    {
        public bool ZAware { get; set; }

        public void UpdatePoint(int i, IPoint p)
        {
            foreach (List<Coordinate> part in Parts)
            {
                if (i < part.Count) { part[i] = new CoordinateZ(p.X, p.Y, p.Z); return; }
                i -= part.Count;
            }
            throw new ArgumentOutOfRangeException("i");
        }

        public void AddPointCollection(IPointCollection newPoints)
        {
            object missing = Type.Missing;
            for (int i = 0; i < newPoints.PointCount; i++) AddPoint(newPoints.get_Point(i), ref missing, ref missing);
        }
    }

    public partial class MultipointClass : IZAware
    {
        public bool ZAware { get; set; }
        public void UpdatePoint(int i, IPoint p) { Points[i] = new Coordinate(p.X, p.Y); }
        public void AddPointCollection(IPointCollection newPoints)
        {
            for (int i = 0; i < newPoints.PointCount; i++) Points.Add(new Coordinate(newPoints.get_Point(i).X, newPoints.get_Point(i).Y));
        }
    }
}
