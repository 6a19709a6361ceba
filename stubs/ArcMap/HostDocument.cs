// Stand-in for the ArcMap host program: the document (IMxDocument for ArcMap, ISxDocument for ArcScene) with its
// maps (data frames), focus map, table of contents, undo stack, dirty flag and document events.
using System;
using System.Collections.Generic;
using System.Linq;
using ESRI.ArcGIS.Analyst3D;
using ESRI.ArcGIS.ArcMapUI;
using ESRI.ArcGIS.ArcScene;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.SystemUI;

namespace ArcMap
{
    #pragma warning disable 618
    internal abstract class HostDocument : IDocument, IDocumentDirty2, IDocumentEvents_Event, System.Runtime.InteropServices.UCOMIPersistFile
    {
        protected readonly HostApplication App;
        internal readonly List<IMap> MapList = new List<IMap>();
        internal readonly MapCollection MapsView;
        internal readonly OperationStack Operations = new OperationStack();
        internal readonly ContentsView Contents;
        private readonly ESRI.ArcGIS.Framework.AcceleratorTableClass _accelerators = new ESRI.ArcGIS.Framework.AcceleratorTableClass();
        private IMap _focusMap;
        private bool _dirty;

        /// <summary>The application's one document; opening or starting another replaces its contents (Replace).</summary>
        public static HostDocument Create(HostApplication app)
        {
            HostDocument doc = app.IsScene ? (HostDocument)new SxHostDocument(app) : new MxHostDocument(app);
            doc.Replace(null, null, null);
            return doc;
        }

        /// <summary>New contents: the maps read (or one empty map), the focus map, the file; clean, with no undo history.</summary>
        internal void Replace(List<IMap> maps, IMap focus, string path)
        {
            MapList.Clear();
            if (maps != null) MapList.AddRange(maps);
            if (MapList.Count == 0) MapList.Add(MapSupport.CreateMap(App.IsScene ? "Scene layers" : "Layers"));
            _focusMap = focus != null && MapList.Contains(focus) ? focus : MapList[0];
            Path = path;
            Operations.Reset();
            Contents.SelectedItem = null;
            _dirty = false;
        }

        protected HostDocument(HostApplication app)
        {
            App = app;
            MapsView = new MapCollection(this);
            Contents = new ContentsView(app);
        }

        internal string Path { get; set; }

        public ICommandBars CommandBars { get { return App.Bars; } }
        public IApplication Parent { get { return App; } }
        public IAcceleratorTable Accelerators { get { return _accelerators; } }
        public string Title
        {
            get { return string.IsNullOrEmpty(Path) ? "Untitled" : System.IO.Path.GetFileName(Path); }
            set { }
        }

        public IMap FocusMap
        {
            get { return _focusMap; }
            set
            {
                if (value == null || value == _focusMap) return;
                if (!MapList.Contains(value)) MapList.Add(value);
                _focusMap = value;
                if (ActiveViewChanged != null) ActiveViewChanged();
                OnFocusMapChanged();
                App.RefreshView();
            }
        }

        internal void AddMap(IMap map)
        {
            if (MapList.Contains(map)) return;
            MapList.Add(map);
            if (_focusMap == null) _focusMap = map;
            SetDirty();
            if (MapsChanged != null) MapsChanged();
        }

        internal void RemoveMap(IMap map)
        {
            if (!MapList.Remove(map)) return;
            if (_focusMap == map) _focusMap = MapList.FirstOrDefault();
            SetDirty();
            if (MapsChanged != null) MapsChanged();
        }

        /// <summary>ArcMap's page layout reports the new focus map (IActiveViewEvents.FocusMapChanged).</summary>
        protected virtual void OnFocusMapChanged() { }
        // ---- IDocumentDirty2 ----
        public bool IsDirty() { return _dirty; }
        public void SetDirty() { _dirty = true; }
        public void SetClean() { _dirty = false; }

        // ---- UCOMIPersistFile: the document's file, as ArcMap's document is an IPersistFile ----
        public void GetClassID(out Guid pClassID) { pClassID = GetType().GUID; }
        int System.Runtime.InteropServices.UCOMIPersistFile.IsDirty() { return _dirty ? 0 : 1; }
        public void Load(string pszFileName, int dwMode) { App.OpenDocument(pszFileName); }
        public void Save(string pszFileName, bool fRemember)
        {
            if (string.IsNullOrEmpty(pszFileName)) App.SaveDocument(null); else App.SaveAsDocument(pszFileName, !fRemember);
        }
        public void SaveCompleted(string pszFileName) { }
        public void GetCurFile(out string ppszFileName) { ppszFileName = Path; }
        // ---- document events ----
        public event IDocumentEvents_NewDocumentEventHandler NewDocument;
        public event IDocumentEvents_OpenDocumentEventHandler OpenDocument;
        public event IDocumentEvents_BeforeCloseDocumentEventHandler BeforeCloseDocument;
        public event IDocumentEvents_CloseDocumentEventHandler CloseDocument;
        public event IDocumentEvents_ActiveViewChangedEventHandler ActiveViewChanged;
        public event IDocumentEvents_MapsChangedEventHandler MapsChanged;

        internal void RaiseNewDocument() { if (NewDocument != null) NewDocument(); }
        internal void RaiseOpenDocument() { if (OpenDocument != null) OpenDocument(); }
        internal void RaiseCloseDocument() { if (CloseDocument != null) CloseDocument(); }

        /// <summary>False when a listener vetoes closing.</summary>
        internal bool BeforeClose()
        {
            if (BeforeCloseDocument == null) return true;
            foreach (IDocumentEvents_BeforeCloseDocumentEventHandler h in BeforeCloseDocument.GetInvocationList())
                if (h()) return false;
            return true;
        }
    }

    internal sealed class MxHostDocument : HostDocument, IMxDocument, IDocumentInfo2
    {
        private readonly PageLayout _layout = new PageLayout();
        public MxHostDocument(HostApplication app) : base(app) { _layout.DocumentMaps = MapsView; }
        protected override void OnFocusMapChanged() { _layout.FireFocusMapChanged(); }
        // ---- IDocumentInfo2: kept with the document while it is open ----
        public string Author { get; set; }
        public string Category { get; set; }
        public string Comments { get; set; }
        public string Keywords { get; set; }
        public string Subject { get; set; }
        string IDocumentInfo2.Title { get; set; }

        public IMaps Maps { get { return MapsView; } }
        /// <summary>
        /// In ArcMap the active view is the page layout while the document is in layout view and
        /// the focus map in data view, and setting it to the page layout switches to layout view;
        /// this stub always answers with the focus map and ignores any value that is not a map.
        /// </summary>
        public IActiveView ActiveView
        {
            get { return FocusMap as IActiveView; }
            set { if (value is IMap) FocusMap = (IMap)value; }
        }
        public IActiveView ActivatedView { get { return FocusMap as IActiveView; } }
        /// <summary>The layout: its map frames are the document's maps (adding a frame adds a map).</summary>
        public IPageLayout PageLayout { get { return _layout; } }
        /// <summary>
        /// ArcMap has several contents views in its table of contents (list by drawing order, by
        /// source and others), and setting CurrentContentsView switches among them; this stub has
        /// only one, so ContentsViewCount is fixed at 1 and a value set here is ignored.
        /// </summary>
        public IContentsView CurrentContentsView { get { return Contents; } set { } }
        public int ContentsViewCount { get { return 1; } }
        public IContentsView[] ContentsView { get { return new IContentsView[] { Contents }; } }
        public IOperationStack OperationStack { get { return Operations; } }
        public void UpdateContents() { App.Toc.Rebuild(); }
        public ESRI.ArcGIS.Display.IStyleGallery StyleGallery { get; } = new ESRI.ArcGIS.Framework.StyleGalleryClass();
    }

    internal sealed class SxHostDocument : HostDocument, ISxDocument
    {
        public SxHostDocument(HostApplication app) : base(app) { }

        public IScene Scene { get { Watch(FocusMap); return FocusMap as IScene; } }
        public IContentsView CurrentContentsView { get { return Contents; } set { } }

        private IMap _watched;

        /// <summary>ArcScene gives every layer of its scene 3D properties (a layer extension), also those added later.</summary>
        private void Watch(IMap map)
        {
            if (map == _watched) return;
            _watched = map;
            for (int i = 0; i < map.LayerCount; i++) Add3DProperties(map.get_Layer(i));
            ((IActiveViewEvents_Event)map).ItemAdded += item => Add3DProperties(item as ILayer);
        }

        private static void Add3DProperties(ILayer layer)
        {
            ILayerExtensions exts = layer as ILayerExtensions;
            if (exts == null) return;
            for (int i = 0; i < exts.ExtensionCount; i++) if (exts.get_Extension(i) is I3DProperties) return;
            exts.AddExtension(new Layer3DPropertiesClass());
        }
    }

    /// <summary>IMaps over the document's map list; Reset/Next walk it.</summary>
    internal sealed class MapCollection : IMaps
    {
        private readonly HostDocument _doc;
        private int _next;

        public MapCollection(HostDocument doc) { _doc = doc; }

        public int Count { get { return _doc.MapList.Count; } }
        public IMap this[int index] { get { return _doc.MapList[index]; } }
        public void Add(IMap map) { _doc.AddMap(map); }
        public void Remove(IMap map) { _doc.RemoveMap(map); }
        public void RemoveAt(int index) { _doc.RemoveMap(_doc.MapList[index]); }
        public void Reset() { _next = 0; }
        public IMap Next() { return _next < _doc.MapList.Count ? _doc.MapList[_next++] : null; }
    }

    /// <summary>The table of contents as IContentsView: its selection is the TOC's selected layer.</summary>
    internal sealed class ContentsView : IContentsView
    {
        private readonly HostApplication _app;
        public ContentsView(HostApplication app) { _app = app; }
        public string Name { get { return "Display"; } }
        public object SelectedItem { get; set; }
        public void Refresh(object item) { _app.Toc.Rebuild(); }
    }

    /// <summary>The undo stack: Do runs and pushes an operation, Undo/Redo move along it.</summary>
    internal sealed class OperationStack : IOperationStack
    {
        private readonly List<IOperation> _ops = new List<IOperation>();
        private int _done;

        public int Count { get { return _ops.Count; } }
        public IOperation this[int index] { get { return _ops[index]; } }
        public IOperation UndoOperation { get { return _done > 0 ? _ops[_done - 1] : null; } }

        public void Do(IOperation operation)
        {
            operation.Do();
            _ops.RemoveRange(_done, _ops.Count - _done);
            _ops.Add(operation);
            _done = _ops.Count;
        }

        public void Undo()
        {
            if (_done == 0 || !_ops[_done - 1].CanUndo) return;
            _ops[--_done].Undo();
        }

        public void Redo()
        {
            if (_done >= _ops.Count || !_ops[_done].CanRedo) return;
            _ops[_done++].Redo();
        }

        public void Remove(int index)
        {
            _ops.RemoveAt(index);
            if (_done > index) _done--;
        }

        public void Reset() { _ops.Clear(); _done = 0; }
    }
}
