// Stand-in for the ArcObjects API (ESRI.ArcGIS.ADF.Connection.Local): the parts import this namespace; nothing in it is called yet.
namespace ESRI.ArcGIS.ADF.Connection.Local
{
    internal static partial class NamespaceMarker { }
}
