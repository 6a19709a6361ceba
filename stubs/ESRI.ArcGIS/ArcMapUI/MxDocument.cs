// Stand-in for the ArcObjects API (ESRI.ArcGIS.ArcMapUI): the ArcMap document and startup-dialog interfaces,
// implemented by the ArcMap host stand-in (stubs/ArcMap). Creating an MxDocument starts an ArcMap window in this
// process, as creating the COM class starts ArcMap; its Parent is that application.
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.SystemUI;

namespace ESRI.ArcGIS.ArcMapUI
{
    /// <summary>Marks an ArcMap application (as against ArcScene).</summary>
    public partial interface IMxApplication
    {
    }

    public partial interface IMxDocument
    {
        IMaps Maps { get; }
        IMap FocusMap { get; set; }
        IActiveView ActiveView { get; set; }
        IActiveView ActivatedView { get; }
        IPageLayout PageLayout { get; }
        IContentsView CurrentContentsView { get; set; }
        int ContentsViewCount { get; }
        /// <summary>The table-of-contents views; VB callers index it as ContentsView(i).</summary>
        IContentsView[] ContentsView { get; }
        IOperationStack OperationStack { get; }
        void UpdateContents();
    }

    /// <summary>The table of contents: its selected layer (or array of layers) and refresh.</summary>
    public partial interface IContentsView
    {
        string Name { get; }
        object SelectedItem { get; set; }
        void Refresh(object item);
    }

    /// <summary>A startup dialog named by StartupProgID in the host's settings: shown at start, then its InitialCommand runs.</summary>
    public partial interface IStartupDialog
    {
        void DoModal(int parentHWnd);
        string FilePath { get; }
        UID InitialCommand { get; }
    }

    public partial interface IStartupDialog2
    {
        void DoModal(int parentHWnd);
        string FilePath { get; }
        UID InitialCommand { get; }
    }

    public delegate void IDocumentEvents_NewDocumentEventHandler();
    public delegate void IDocumentEvents_OpenDocumentEventHandler();
    public delegate bool IDocumentEvents_BeforeCloseDocumentEventHandler();
    public delegate void IDocumentEvents_CloseDocumentEventHandler();
    public delegate void IDocumentEvents_ActiveViewChangedEventHandler();
    public delegate void IDocumentEvents_MapsChangedEventHandler();

    /// <summary>The document's events as the host raises them (an extension listens to know when a document opens).</summary>
    public partial interface IDocumentEvents_Event
    {
        event IDocumentEvents_NewDocumentEventHandler NewDocument;
        event IDocumentEvents_OpenDocumentEventHandler OpenDocument;
        event IDocumentEvents_BeforeCloseDocumentEventHandler BeforeCloseDocument;
        event IDocumentEvents_CloseDocumentEventHandler CloseDocument;
        event IDocumentEvents_ActiveViewChangedEventHandler ActiveViewChanged;
        event IDocumentEvents_MapsChangedEventHandler MapsChanged;
    }

    /// <summary>A new ArcMap document: starts an ArcMap window of this process and stands for its document.</summary>
    public partial class MxDocumentClass : IDocument
    {
        private readonly IDocument _doc;

        public MxDocumentClass()
        {
            _doc = AppROTClass.Launch(false).Document;
        }

        public ICommandBars CommandBars { get { return _doc.CommandBars; } }
        public IApplication Parent { get { return _doc.Parent; } }
        public string Title { get { return _doc.Title; } set { _doc.Title = value; } }
    }

    public partial class MxDocument : MxDocumentClass { }
}
