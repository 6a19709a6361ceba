// Stand-in for the ArcObjects API (ESRI.ArcGIS.Geodatabase): the members part 015 (the ArcMap extension) uses beyond
// the others; a plain working replacement written from the callers, not the real library. The stand-in's workspaces
// keep no undo history of edit operations: HasUndos/HasRedos say so.
namespace ESRI.ArcGIS.Geodatabase
{
    public partial interface IWorkspaceEdit
    {
        void HasUndos(ref bool hasUndos);
        void HasRedos(ref bool hasRedos);
        void UndoEditOperation();
        void RedoEditOperation();
    }

    public partial interface IWorkspaceEditControl
    {
        void SetStoreEventsRequired();
    }

    public partial class GdbWorkspace
    {
        public void HasUndos(ref bool hasUndos) { hasUndos = false; }
        public void HasRedos(ref bool hasRedos) { hasRedos = false; }
        public void UndoEditOperation() { throw new System.InvalidOperationException("There is no edit operation to undo."); }
        public void RedoEditOperation() { throw new System.InvalidOperationException("There is no edit operation to redo."); }
    }

    /// <summary>The release of a geodatabase: the stand-in's geodatabases are written at the current release.</summary>
    public partial interface IGeodatabaseRelease2 : IGeodatabaseRelease
    {
        bool CurrentRelease { get; }
        bool CanUpgrade { get; }
        void Upgrade();
    }

    public partial class GdbWorkspace : IGeodatabaseRelease2
    {
        public bool CurrentRelease { get { return true; } }
        public bool CanUpgrade { get { return false; } }
        public void Upgrade() { }
    }
}
