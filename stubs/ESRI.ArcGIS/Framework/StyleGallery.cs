// Stand-in for the ArcObjects API (ESRI.ArcGIS.Framework): the style gallery coclass. It holds no styles: 015 only
// asks for its interface when the scenario comparison closes. Written from the callers, not the real library.
namespace ESRI.ArcGIS.Framework
{
    public partial class StyleGalleryClass : ESRI.ArcGIS.Display.IStyleGallery
    {
    }

    public partial class StyleGallery : StyleGalleryClass
    {
    }
}
