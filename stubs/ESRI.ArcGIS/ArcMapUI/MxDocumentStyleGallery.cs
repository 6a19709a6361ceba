// Stand-in for the ArcObjects API (ESRI.ArcGIS.ArcMapUI): the style gallery of a map document, used by 007.
// Written from the callers, not the real library.
namespace ESRI.ArcGIS.ArcMapUI
{
    public partial interface IMxDocument
    {
        ESRI.ArcGIS.Display.IStyleGallery StyleGallery { get; }
    }
}
