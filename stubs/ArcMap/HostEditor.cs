// Stand-in for the ArcMap host program: the edit session, ArcMap's "esriEditor.Editor" extension. It starts and
// stops editing on a workspace of the focus map (the workspace's own edit session), brackets edit operations, pushes
// each finished operation on the document's undo stack and raises the editor events.
using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Editor;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.SystemUI;

namespace ArcMap
{
    [ComVisible(false)]
    [ProgId("esriEditor.Editor")]
    [Guid("0c4b6ad1-4f0e-47c4-9bd3-2b6f0f7c8e51")]
    internal sealed partial class HostEditor : IExtension, IEditor3, IEditLayers, IEditEvents_Event, IEditEvents2_Event, IEditSketch
    {
        private readonly HostApplication _app;
        private IWorkspace _workspace;
        private IMap _map;
        private bool _inOperation;

        public HostEditor(HostApplication app) { _app = app; }

        // ---- IExtension ----
        public string Name { get { return "ESRI Object Editor"; } }
        public void Startup(ref object initializationData) { }
        public void Shutdown() { if (_workspace != null) StopEditing(false); }

        // ---- IEditor ----
        public IApplication Parent { get { return _app; } }
        public IMap Map { get { return _map ?? _app.HostDoc.FocusMap; } }
        // The stand-in's esriEditState names only esriStateEditing; any other value means not editing.
        private const esriEditState NotEditing = (esriEditState)(-1);
        public esriEditState EditState { get { return _workspace == null ? NotEditing : esriEditState.esriStateEditing; } }
        public IWorkspace EditWorkspace { get { return _workspace; } }
        public int SelectionCount { get { return _workspace == null ? 0 : MapSupport.SelectionCount(Map); } }
        public IEditTask CurrentTask { get; set; }

        public void StartEditing(IWorkspace workspace)
        {
            if (_workspace != null) throw new COMException("An edit session is already started.");
            if (workspace == null) throw new ArgumentNullException("workspace");
            MapSupport.StartWorkspaceEditing(workspace);
            _workspace = workspace;
            GdbWorkspace gdb = workspace as GdbWorkspace;
            if (gdb != null) gdb.RowEditing += RaiseFeatureEvent;
            _map = _app.HostDoc.FocusMap;
            if (OnStartEditing != null) OnStartEditing();
        }

        public void StopEditing(bool saveChanges)
        {
            if (_workspace == null) return;
            if (BeforeStopEditing != null) BeforeStopEditing(saveChanges);
            if (_inOperation) AbortOperation();
            GdbWorkspace gdb = _workspace as GdbWorkspace;
            if (gdb != null) gdb.RowEditing -= RaiseFeatureEvent;
            MapSupport.StopWorkspaceEditing(_workspace, saveChanges);
            _workspace = null;
            _map = null;
            if (OnStopEditing != null) OnStopEditing(saveChanges);
            _app.RefreshView();
        }

        public void StartOperation()
        {
            if (_workspace == null) throw new COMException("Editing has not been started.");
            MapSupport.StartEditOperation(_workspace);
            _inOperation = true;
            if (OnStartOperation != null) OnStartOperation();
        }

        public void StopOperation(string menuText)
        {
            if (!_inOperation) return;
            if (BeforeStopOperation != null) BeforeStopOperation();
            MapSupport.StopEditOperation(_workspace);
            _inOperation = false;
            _app.HostDoc.Operations.Do(new EditOperation(this, menuText));
            _app.HostDoc.SetDirty();
            if (OnStopOperation != null) OnStopOperation();
        }

        public void AbortOperation()
        {
            if (!_inOperation) return;
            MapSupport.AbortEditOperation(_workspace);
            _inOperation = false;
            if (OnAbort != null) OnAbort();
        }

        // ---- IEditor3 (the stand-in keeps no feature templates) ----
        public IEditTemplate CurrentTemplate { get; set; }
        /// <summary>IEditSketch: the geometry a sketch tool has drawn (none until one draws).</summary>
        public ESRI.ArcGIS.Geometry.IGeometry Geometry { get; set; }
        /// <summary>
        /// This stub always reports no templates, and get_Template throws for every index, whereas
        /// ArcMap's editor counts the feature templates of the edit session's layers and returns
        /// each by its index.
        /// </summary>
        public int TemplateCount { get { return 0; } }
        public IEditTemplate get_Template(int index) { throw new ArgumentOutOfRangeException("index"); }

        // ---- IEditLayers ----
        public IFeatureLayer CurrentLayer { get; private set; }
        /// <summary>
        /// The subtype argument is ignored here, whereas ArcMap's editor also makes it the current
        /// subtype that IEditLayers.CurrentSubtype reports.
        /// </summary>
        public void SetCurrentLayer(IFeatureLayer layer, int subtype) { CurrentLayer = layer; }

        // ---- events ----
        public event IEditEvents_OnStartEditingEventHandler OnStartEditing;
        public event IEditEvents_OnStopEditingEventHandler OnStopEditing;
        public event IEditEvents_OnCreateFeatureEventHandler OnCreateFeature;
        public event IEditEvents_OnChangeFeatureEventHandler OnChangeFeature;
        public event IEditEvents_OnDeleteFeatureEventHandler OnDeleteFeature;
        /// <summary>
        /// Nothing in this stub raises OnUndo or OnRedo, because its operations cannot be undone,
        /// whereas ArcMap raises them when the user undoes or redoes an edit operation.
        /// </summary>
        public event IEditEvents_OnUndoEventHandler OnUndo;
        public event IEditEvents_OnRedoEventHandler OnRedo;
        public event IEditEvents2_OnStartOperationEventHandler OnStartOperation;
        public event IEditEvents2_BeforeStopOperationEventHandler BeforeStopOperation;
        public event IEditEvents2_OnStopOperationEventHandler OnStopOperation;
        public event IEditEvents2_BeforeStopEditingEventHandler BeforeStopEditing;
        public event IEditEvents2_OnAbortEventHandler OnAbort;

        /// <summary>Reports a feature of the edit workspace created, changed or deleted (kind 0, 1, 2) before it is written.</summary>
        internal void RaiseFeatureEvent(int kind, IObject obj)
        {
            if (kind == 0 && OnCreateFeature != null) OnCreateFeature(obj);
            if (kind == 1 && OnChangeFeature != null) OnChangeFeature(obj);
            if (kind == 2 && OnDeleteFeature != null) OnDeleteFeature(obj);
        }

        // ---- the Editor menu ----
        internal void StartEditingFocusMap()
        {
            if (_workspace != null) return;
            IWorkspace ws = MapSupport.FirstWorkspace(_app.HostDoc.FocusMap);
            if (ws == null) { MessageBox.Show(_app, "The focus map has no editable layer.", "Editor"); return; }
            try { StartEditing(ws); }
            catch (Exception ex) { _app.ShowError("Cannot start editing", ex); }
        }

        internal void SaveEdits()
        {
            if (_workspace == null) return;
            IWorkspace ws = _workspace;
            StopEditing(true);
            StartEditing(ws);
        }

        internal void AskStopEditing()
        {
            if (_workspace == null) return;
            DialogResult r = MessageBox.Show(_app, "Do you want to save your edits?", "Stop Editing", MessageBoxButtons.YesNoCancel);
            if (r != DialogResult.Cancel) StopEditing(r == DialogResult.Yes);
        }

        /// <summary>One finished edit operation on the undo stack, by its menu text. The stand-in's workspaces keep no
        /// undo history, so it cannot be undone.</summary>
        private sealed class EditOperation : IOperation
        {
            public EditOperation(HostEditor editor, string menuString) { MenuString = menuString ?? ""; }
            public string MenuString { get; private set; }
            public bool CanUndo { get { return false; } }
            public bool CanRedo { get { return false; } }
            public void Do() { }
            public void Undo() { }
            public void Redo() { }
        }
    }
}
