// Stand-in for the ArcObjects API (ESRI.ArcGIS.Editor): the members part 015 (the ArcMap extension) uses beyond the
// others; a plain working replacement written from the callers, not the real library.
namespace ESRI.ArcGIS.Carto
{
    public partial interface IEditTemplate
    {
        /// <summary>Sets the value new features of the template get in the field (the template's default).</summary>
        void SetDefaultValue(string fieldName, object value, bool stored);
        /// <summary>Gives the feature (a row buffer) the template's default values.</summary>
        void SetDefaultValues(object feature);
    }
}

namespace ESRI.ArcGIS.Editor
{
    /// <summary>The editor's sketch: the geometry being drawn, which a task turns into a feature.</summary>
    public partial interface IEditSketch
    {
        ESRI.ArcGIS.Geometry.IGeometry Geometry { get; set; }
    }
}
