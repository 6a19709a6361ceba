// Stand-in for the ArcMap host program: the application window is the AppRef a part gets as a document's parent.
namespace ArcMap
{
    internal abstract partial class HostApplication : ESRI.ArcGIS.Framework.AppRef
    {
    }
}
