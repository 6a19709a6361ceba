// Stand-in for the ArcObjects API (ESRI.ArcGIS.Framework): the application, document, command-bar, dockable-window
// and status-bar interfaces that the ArcMap host stand-in (stubs/ArcMap) implements and the parts call.
// Plain interfaces with the members the parts use; AppROTClass lists the host windows running in this process.
using System;
using System.Collections.Generic;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.SystemUI;

namespace ESRI.ArcGIS.Framework
{
    public enum esriDockFlags
    {
        esriDockNone = 0,
        esriDockLeft = 1,
        esriDockRight = 2,
        esriDockTop = 4,
        esriDockBottom = 8,
        esriDockTabbed = 16,
        esriDockFloat = 32,
        esriDockShow = 128,
        esriDockHide = 256,
        esriDockToggle = 512
    }

    public enum esriWindowState
    {
        esriWSNormal = 0,
        esriWSMinimize = 1,
        esriWSMaximize = 2,
        esriWSFloating = 3,
        esriWSHidden = 4
    }

    /// <summary>The host application (ArcMap or ArcScene): its document, extensions, current tool, window and status bar.</summary>
    public partial interface IApplication
    {
        string Caption { get; set; }
        string Name { get; }
        int hWnd { get; }
        bool Visible { get; set; }
        IDocument Document { get; }
        IStatusBar StatusBar { get; }
        ITemplates Templates { get; }
        ICommandItem CurrentTool { get; set; }
        IExtension FindExtensionByCLSID(UID extensionCLSID);
        IExtension FindExtensionByName(string extensionName);
        void NewDocument(bool selectTemplate, string templatePath);
        void OpenDocument(string path);
        void SaveDocument(string saveAsPath = null);
        void SaveAsDocument(string saveAsPath, bool saveAsCopy);
        void Shutdown();
    }

    /// <summary>The templates behind the document: Item(0) the normal template, the last one the document itself.</summary>
    public partial interface ITemplates
    {
        int Count { get; }
        [System.Runtime.CompilerServices.IndexerName("Item")]
        string this[int index] { get; }
    }

    public partial interface IDocument
    {
        ICommandBars CommandBars { get; }
        IApplication Parent { get; }
        string Title { get; set; }
    }

    public partial interface IDocumentDirty
    {
        bool IsDirty();
        void SetDirty();
    }

    public partial interface IDocumentDirty2 : IDocumentDirty
    {
        void SetClean();
    }

    /// <summary>Marks a menu definition as a root menu: the host puts it on the main menu bar.</summary>
    public partial interface IRootLevelMenu
    {
    }

    public partial interface ICommandBars
    {
        /// <summary>The command, menu or toolbar an UID (ProgID or {guid}) names; created when noCreate is false.</summary>
        ICommandItem Find(object identifier, bool noRecurse = false, bool noCreate = false);
    }

    /// <summary>A command, menu or toolbar as placed by the host.</summary>
    public partial interface ICommandItem
    {
        UID ID { get; }
        string Name { get; }
        string Caption { get; set; }
        string Category { get; }
        ICommand Command { get; }
        void Execute();
        void Refresh();
    }

    public partial interface ICommandBar
    {
        void Dock(esriDockFlags dockFlags, ICommandBar referenceBar);
        bool IsVisible();
        ICommandItem Find(object identifier, bool noRecurse);
    }

    public partial interface IWindowPosition
    {
        int Left { get; set; }
        int Top { get; set; }
        int Width { get; set; }
        int Height { get; set; }
        esriWindowState State { get; set; }
        void Move(int left, int top, int width, int height);
    }

    /// <summary>A registered dockable window: the host creates the class, calls OnCreate(app) and shows ChildHWND's control.</summary>
    public partial interface IDockableWindowDef
    {
        string Caption { get; }
        int ChildHWND { get; }
        string Name { get; }
        void OnCreate(object hook);
        void OnDestroy();
        object UserData { get; }
    }

    public partial interface IDockableWindowInitialPlacement
    {
        esriDockFlags DockPosition { get; }
        int Height { get; }
        UID Neighbor { get; }
        int Width { get; }
    }

    public partial interface IDockableWindow
    {
        string Caption { get; set; }
        string Name { get; }
        UID ID { get; }
        object UserData { get; }
        void Dock(esriDockFlags dockFlags);
        bool IsVisible();
        void Show(bool show);
    }

    public partial interface IDockableWindowManager
    {
        IDockableWindow GetDockableWindow(UID dockWinID);
    }

    public partial interface IStatusBar
    {
        IStepProgressor ProgressBar { get; }
        void ShowProgressBar(string message, int min, int max, int step, bool onePanel);
        void StepProgressBar();
        void HideProgressBar();
        bool Visible { get; set; }
    }

    public partial interface IAppROT
    {
        int Count { get; }
        [System.Runtime.CompilerServices.IndexerName("Item")]
        IApplication this[int index] { get; }
    }

    /// <summary>
    /// The running host applications of this process. The host stand-in adds its windows and sets Launcher, which
    /// MxDocumentClass/SxDocument use to start another ArcMap/ArcScene window, as creating them starts the program.
    /// </summary>
    public partial class AppROTClass : IAppROT
    {
        public static readonly List<IApplication> Running = new List<IApplication>();

        /// <summary>Starts a host window: argument true for ArcScene, false for ArcMap. Set by the host program.</summary>
        public static Func<bool, IApplication> Launcher;

        internal static IApplication Launch(bool scene)
        {
            if (Launcher == null)
                throw new System.Runtime.InteropServices.COMException("Class not registered: no ArcMap host runs in this process.", unchecked((int)0x80040154));
            return Launcher(scene);
        }

        public int Count { get { return Running.Count; } }
        public IApplication this[int index] { get { return Running[index]; } }
    }

    public partial class AppROT : AppROTClass { }
}
