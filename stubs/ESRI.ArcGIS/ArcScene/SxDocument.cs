// Stand-in for the ArcObjects API (ESRI.ArcGIS.ArcScene): the ArcScene document, implemented by the host stand-in
// (stubs/ArcMap started with --scene). Creating an SxDocument starts ArcScene through the host's launcher (another window of the host).
using ESRI.ArcGIS.Analyst3D;
using ESRI.ArcGIS.ArcMapUI;
using ESRI.ArcGIS.Framework;

namespace ESRI.ArcGIS.ArcScene
{
    public partial interface ISxDocument
    {
        IScene Scene { get; }
        IContentsView CurrentContentsView { get; set; }
    }

    /// <summary>A new ArcScene document: starts ArcScene through the host's launcher and stands for its document.</summary>
    public partial class SxDocumentClass : IDocument
    {
        private readonly IDocument _doc;

        public SxDocumentClass()
        {
            _doc = AppROTClass.Launch(true).Document;
        }

        public ICommandBars CommandBars { get { return _doc.CommandBars; } }
        public IApplication Parent { get { return _doc.Parent; } }
        public string Title { get { return _doc.Title; } set { _doc.Title = value; } }
    }

    public partial class SxDocument : SxDocumentClass { }
}
