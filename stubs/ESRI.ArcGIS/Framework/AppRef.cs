// Stand-in for the ArcObjects API (ESRI.ArcGIS.Framework): AppRef, the running application as the parts hold it
// (IDocument.Parent). The host stand-in's application window implements it, so the parent of a document started
// from a part can be held as an AppRef. Written from the callers, not the real library.
namespace ESRI.ArcGIS.Framework
{
    public partial interface AppRef : IApplication
    {
    }
}
