// Stand-in for the ArcMap host program: ArcMap's own Editor command "Stop Editing", found by its CLSID as the
// parts execute it (ICommandItem.Execute through the command bars). It ends the edit session as the Editor
// menu's Stop Editing does, asking whether to save the edits.
using System;
using System.Runtime.InteropServices;
using ESRI.ArcGIS.SystemUI;

namespace ArcMap
{
    [ComVisible(false)]
    [ProgId("esriEditor.StopEditingCommand")]
    [Guid("59D2AFD1-9EA2-11D1-9165-0080C718DF97")]
    public sealed class StopEditingCommand : ICommand
    {
        private HostApplication _app;

        public int Bitmap { get { return 0; } }
        public string Caption { get { return "Stop Editing"; } }
        public string Category { get { return "Editor"; } }
        public bool Checked { get { return false; } }
        public bool Enabled { get { return _app != null && _app.Editor.EditWorkspace != null; } }
        public int HelpContextID { get { return 0; } }
        public string HelpFile { get { return null; } }
        public string Message { get { return "Stops the edit session"; } }
        public string Name { get { return "Editor_StopEditing"; } }
        public string Tooltip { get { return Caption; } }
        public void OnCreate(object hook) { _app = hook as HostApplication; }
        public void OnClick() { if (_app != null) _app.Editor.AskStopEditing(); }
    }
}
