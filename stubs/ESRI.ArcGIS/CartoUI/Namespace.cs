// Stand-in for the ArcObjects API (ESRI.ArcGIS.CartoUI): the parts import this namespace; nothing in it is called yet.
namespace ESRI.ArcGIS.CartoUI
{
    internal static partial class NamespaceMarker { }
}
