// Stand-in for the ArcObjects API (ESRI.ArcGIS.Geometry projection engine): a geometry is projected between two
// coordinate systems known by their WKT (as a shapefile's .prj holds it) or by a factory code that ProjNET
// knows (WGS 1984, WGS 1984 UTM zones), with the ProjNET package; between others it keeps its coordinates.
using System;
using System.IO;
using NetTopologySuite.Geometries;
using ProjNet.CoordinateSystems;
using ProjNet.CoordinateSystems.Transformations;

namespace ESRI.ArcGIS.Geometry
{
    public abstract partial class SpatialReferenceBase
    {
        /// <summary>The coordinate system's well-known text, when it was read from one.</summary>
        public string Wkt { get; set; }
    }

    internal static class GeometryProjection
    {
        /// <summary>The coordinate system of a shapefile's .prj beside it; null without one (or with one of no known kind).</summary>
        public static ISpatialReference ReadPrj(string shpPath)
        {
            string prj = Path.ChangeExtension(shpPath, ".prj");
            if (!File.Exists(prj)) return null;
            string wkt = File.ReadAllText(prj).Trim();
            CoordinateSystem cs;
            try { cs = new CoordinateSystemFactory().CreateFromWkt(wkt); }
            catch (ArgumentException)
            {
                // Text ProjNET can't read: its kind and name, kept as data.
                int q = wkt.IndexOf('"'), q2 = q < 0 ? -1 : wkt.IndexOf('"', q + 1);
                string name = q2 > q ? wkt.Substring(q + 1, q2 - q - 1) : "";
                if (wkt.StartsWith("PROJCS")) return new ProjectedCoordinateSystemClass { Name = name };
                return wkt.StartsWith("GEOGCS") ? new GeographicCoordinateSystemClass { Name = name } : null;
            }
            SpatialReferenceBase sr = cs is ProjectedCoordinateSystem ? (SpatialReferenceBase)new ProjectedCoordinateSystemClass() : new GeographicCoordinateSystemClass();
            sr.Name = cs.Name;
            sr.FactoryCode = (int)Math.Max(0, cs.AuthorityCode);
            sr.Wkt = wkt;
            ProjectedCoordinateSystem pcs = cs as ProjectedCoordinateSystem;
            if (pcs != null) ((ProjectedCoordinateSystemClass)sr).CoordinateUnit = new LinearUnitClass { Name = pcs.LinearUnit.Name, FactoryCode = (int)Math.Max(0, pcs.LinearUnit.AuthorityCode), MetersPerUnit = pcs.LinearUnit.MetersPerUnit };
            return sr;
        }

        private static CoordinateSystem ToProjNet(ISpatialReference sr)
        {
            SpatialReferenceBase b = sr as SpatialReferenceBase;
            if (b == null) return null;
            if (!string.IsNullOrEmpty(b.Wkt)) return new CoordinateSystemFactory().CreateFromWkt(b.Wkt);
            if (b.FactoryCode == 4326) return GeographicCoordinateSystem.WGS84;
            if (b.FactoryCode > 32600 && b.FactoryCode <= 32660) return ProjectedCoordinateSystem.WGS84_UTM(b.FactoryCode - 32600, true);
            if (b.FactoryCode > 32700 && b.FactoryCode <= 32760) return ProjectedCoordinateSystem.WGS84_UTM(b.FactoryCode - 32700, false);
            return null;
        }

        /// <summary>The geometry in the other coordinate system, or null when one of them is unknown to ProjNET.</summary>
        public static NetTopologySuite.Geometries.Geometry Project(NetTopologySuite.Geometries.Geometry g, ISpatialReference from, ISpatialReference to)
        {
            CoordinateSystem source = ToProjNet(from), target = ToProjNet(to);
            if (source == null || target == null || g == null) return null;
            MathTransform t = new CoordinateTransformationFactory().CreateFromCoordinateSystems(source, target).MathTransform;
            NetTopologySuite.Geometries.Geometry copy = g.Copy();
            copy.Apply(new TransformFilter(t));
            copy.GeometryChanged();
            return copy;
        }

        private sealed class TransformFilter : ICoordinateSequenceFilter
        {
            private readonly MathTransform _t;
            public TransformFilter(MathTransform t) { _t = t; }
            public bool Done { get { return false; } }
            public bool GeometryChanged { get { return true; } }

            public void Filter(CoordinateSequence seq, int i)
            {
                double[] p = _t.Transform(new[] { seq.GetX(i), seq.GetY(i) });
                seq.SetX(i, p[0]);
                seq.SetY(i, p[1]);
            }
        }
    }
}
