// Stand-in for the ArcMap host program: ArcScene started from another program. The real ArcScene document class starts
// ArcScene as a program of its own; the host stand-in starts its own ArcMap.exe with --scene as a process, and this
// object stands for that running program (the new document and its parent) in the program that started it.
using System;
using System.Diagnostics;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Framework;

namespace ArcMap
{
    internal sealed class SceneProcess : AppRef, IDocument
    {
        private readonly Process _process;
        private string _caption = "ArcScene";

        private SceneProcess(Process process)
        {
            _process = process;
        }

        /// <summary>Starts ArcMap.exe --scene, which opens its own window and reads the settings the caller wrote.</summary>
        internal static IApplication Start()
        {
            ProcessStartInfo info = new ProcessStartInfo(typeof(SceneProcess).Assembly.Location, "--scene") { UseShellExecute = false };
            return new SceneProcess(Process.Start(info));
        }

        internal Process Process { get { return _process; } }

        public string Name { get { return "ArcScene"; } }
        public string Caption { get { return _caption; } set { _caption = value; } }
        public string Title { get { return _caption; } set { _caption = value; } }
        public int hWnd { get { return _process.HasExited ? 0 : _process.MainWindowHandle.ToInt32(); } }

        /// <summary>The started program shows its window itself; it is visible while it runs.</summary>
        public bool Visible
        {
            get { return !_process.HasExited; }
            set { if (!value) Shutdown(); }
        }

        public IDocument Document { get { return this; } }
        public IApplication Parent { get { return this; } }

        public void Shutdown()
        {
            if (!_process.HasExited) _process.CloseMainWindow();
        }

        // What lives in the other program's memory is not reachable from here.
        private static NotSupportedException InOtherProcess()
        {
            return new NotSupportedException("ArcScene runs as a program of its own.");
        }

        public IStatusBar StatusBar { get { throw InOtherProcess(); } }
        public ITemplates Templates { get { throw InOtherProcess(); } }
        public ICommandItem CurrentTool { get { throw InOtherProcess(); } set { throw InOtherProcess(); } }
        public ICommandBars CommandBars { get { throw InOtherProcess(); } }
        public IAcceleratorTable Accelerators { get { throw InOtherProcess(); } }
        public IExtension FindExtensionByCLSID(UID extensionCLSID) { throw InOtherProcess(); }
        public IExtension FindExtensionByName(string extensionName) { throw InOtherProcess(); }
        public void NewDocument(bool selectTemplate, string templatePath) { throw InOtherProcess(); }
        public void OpenDocument(string path) { throw InOtherProcess(); }
        public void SaveDocument(string saveAsPath = null) { throw InOtherProcess(); }
        public void SaveAsDocument(string saveAsPath, bool saveAsCopy) { throw InOtherProcess(); }
    }
}
