// Stand-in for the ArcObjects API (ESRI.ArcGIS.SystemUI): the document's undo stack, as the ArcMap host
// stand-in (stubs/ArcMap) keeps it (the editor pushes one operation per StopOperation).
namespace ESRI.ArcGIS.SystemUI
{
    public partial interface IOperation
    {
        string MenuString { get; }
        bool CanUndo { get; }
        bool CanRedo { get; }
        void Do();
        void Undo();
        void Redo();
    }

    public partial interface IOperationStack
    {
        int Count { get; }
        [System.Runtime.CompilerServices.IndexerName("Item")]
        IOperation this[int index] { get; }
        IOperation UndoOperation { get; }
        void Do(IOperation operation);
        void Undo();
        void Redo();
        void Remove(int index);
        void Reset();
    }
}
