// Stand-in for the ArcObjects API (ESRI.ArcGIS.Geometry): the geographic coordinate system a projected one is based
// on, which part 026 (Hazus risk assessment) projects points into for their latitude and longitude. Written from
// the callers, not the real library; ProjNET reads the projected system's WKT.
using ProjNet.CoordinateSystems;

namespace ESRI.ArcGIS.Geometry
{
    public partial interface IProjectedCoordinateSystem
    {
        IGeographicCoordinateSystem GeographicCoordinateSystem { get; }
    }

    public partial class ProjectedCoordinateSystemClass
    {
        /// <summary>From the WKT, else WGS 84 for the WGS 84 UTM zones; null when neither tells it.</summary>
        public IGeographicCoordinateSystem GeographicCoordinateSystem
        {
            get
            {
                if (!string.IsNullOrEmpty(Wkt))
                {
                    ProjNet.CoordinateSystems.ProjectedCoordinateSystem pcs = new CoordinateSystemFactory().CreateFromWkt(Wkt) as ProjNet.CoordinateSystems.ProjectedCoordinateSystem;
                    if (pcs != null)
                        return new GeographicCoordinateSystemClass { Name = pcs.GeographicCoordinateSystem.Name, FactoryCode = (int)System.Math.Max(0, pcs.GeographicCoordinateSystem.AuthorityCode), Wkt = pcs.GeographicCoordinateSystem.WKT };
                }
                if (FactoryCode > 32600 && FactoryCode <= 32760)
                    return new GeographicCoordinateSystemClass { Name = "GCS_WGS_1984", FactoryCode = 4326 };
                return null;
            }
        }
    }
}
