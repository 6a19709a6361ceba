// Stand-in for the ArcObjects API (ESRI.ArcGIS.Editor): the edit session the ArcMap host stand-in (stubs/ArcMap)
// provides as its "esriEditor.Editor" extension, its events, edit tasks and current layer. Plain interfaces with
// the members the parts use.
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.Geodatabase;

namespace ESRI.ArcGIS.Editor
{
    public partial interface IEditor
    {
        IApplication Parent { get; }
        IMap Map { get; }
        esriEditState EditState { get; }
        IWorkspace EditWorkspace { get; }
        int SelectionCount { get; }
        IEditTask CurrentTask { get; set; }
        void StartEditing(IWorkspace workspace);
        void StopEditing(bool saveChanges);
        void StartOperation();
        void StopOperation(string menuText);
        void AbortOperation();
    }

    public partial interface IEditor3 : IEditor
    {
        IEditTemplate CurrentTemplate { get; set; }
        int TemplateCount { get; }
        IEditTemplate get_Template(int index);
    }

    /// <summary>The layer new features go to.</summary>
    public partial interface IEditLayers
    {
        IFeatureLayer CurrentLayer { get; }
        void SetCurrentLayer(IFeatureLayer layer, int subtype);
    }

    public partial interface IEditTask
    {
        string Name { get; }
        void Activate(IEditor editor, IEditTask oldTask);
        void Deactivate();
        void OnDeleteSketch();
        void OnFinishSketch();
    }

    public partial interface ICreateFeatureTask
    {
        string Name { get; }
        void Activate(IEditor editor, IEditTask oldTask);
        void Deactivate();
        void OnDeleteSketch();
        void OnFinishSketch();
    }

    public delegate void IEditEvents_OnStartEditingEventHandler();
    public delegate void IEditEvents_OnStopEditingEventHandler(bool save);
    public delegate void IEditEvents_OnCreateFeatureEventHandler(IObject obj);
    public delegate void IEditEvents_OnChangeFeatureEventHandler(IObject obj);
    public delegate void IEditEvents_OnDeleteFeatureEventHandler(IObject obj);
    public delegate void IEditEvents_OnUndoEventHandler();
    public delegate void IEditEvents_OnRedoEventHandler();
    public delegate void IEditEvents2_OnStartOperationEventHandler();
    public delegate void IEditEvents2_BeforeStopOperationEventHandler();
    public delegate void IEditEvents2_OnStopOperationEventHandler();
    public delegate void IEditEvents2_BeforeStopEditingEventHandler(bool save);
    public delegate void IEditEvents2_OnAbortEventHandler();

    public partial interface IEditEvents_Event
    {
        event IEditEvents_OnStartEditingEventHandler OnStartEditing;
        event IEditEvents_OnStopEditingEventHandler OnStopEditing;
        event IEditEvents_OnCreateFeatureEventHandler OnCreateFeature;
        event IEditEvents_OnChangeFeatureEventHandler OnChangeFeature;
        event IEditEvents_OnDeleteFeatureEventHandler OnDeleteFeature;
        event IEditEvents_OnUndoEventHandler OnUndo;
        event IEditEvents_OnRedoEventHandler OnRedo;
    }

    public partial interface IEditEvents2_Event
    {
        event IEditEvents2_OnStartOperationEventHandler OnStartOperation;
        event IEditEvents2_BeforeStopOperationEventHandler BeforeStopOperation;
        event IEditEvents2_OnStopOperationEventHandler OnStopOperation;
        event IEditEvents2_BeforeStopEditingEventHandler BeforeStopEditing;
        event IEditEvents2_OnAbortEventHandler OnAbort;
    }
}
