// Stand-in for the ArcObjects API (ESRI.ArcGIS.Carto): the unique value renderer's colour scheme name that part 013
// (the Land-Use Designer) sets, kept as data. A plain working replacement, not the real library.
namespace ESRI.ArcGIS.Carto
{
    public partial interface IUniqueValueRenderer { string ColorScheme { get; set; } }
    public partial class UniqueValueRendererClass { public string ColorScheme { get; set; } }
}
