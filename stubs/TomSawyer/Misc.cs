// Stand-in for the graph editor component's remaining types (the component can't be had here):
// the dialogs, inspector and overview window it offers, its data objects, and the event interfaces
// of its controls. The dialogs and windows are kept as settings only.
namespace TomSawyer
{
    /// <summary>
    /// Keeps the component's preferences, dialog, window and data types, and the event interfaces
    /// of its controls, with no behaviour. TSDisplayPreferencesDialog through TSData have empty
    /// bodies here, and TSDisplayPreferences holds only drawingLayerInfo. Code written against
    /// these types therefore reaches none of the other properties or methods that the component's
    /// own classes offer.
    /// </summary>
    public class TSDisplayPreferences
    {
        public object drawingLayerInfo { get; set; }
    }

    public class TSDisplayPreferencesDialog { }
    public class TSLayoutConstraintsDialog { }
    public class TSLayoutPropertiesDialog { }
    public class TSObjectInspector { }
    public class TSOverviewWindow { }
    public class TSCutCopyPasteControl { }
    public class TSGraphDisplay { }
    public class TSDataManager { }
    public class TSData { }

    /// <summary>The object inspector control's own interface.</summary>
    public interface TSExternalObjectInspector
    {
        int hWnd { get; }
        TSInspectorCurrentPage currentPage { get; set; }
        TSInspectorShowPages showPages { get; set; }
        int firstColumnWidth { get; set; }
    }

    /// <summary>The overview window control's own interface.</summary>
    public interface TSExternalOverviewWindow
    {
        int hWnd { get; }
        TSDisplayPreferences displayPreferences { get; set; }
        TSTool overviewTool { get; set; }
    }

    public interface _DTSObjectInspectorEvents { }
    public interface _DTSOverviewWindowEvents { }

    /// <summary>The events of the graph editor, delivered to the sink the editor is given.</summary>
    public interface _DTSGraphEditorEvents
    {
        void MouseUp(short button, short shift, int x, int y);
        void MouseMove(short button, short shift, int x, int y);
        void MouseDown(short button, short shift, int x, int y);
        void KeyUp(ref short keyCode, short shift);
        void KeyPress(ref short keyAscii);
        void KeyDown(ref short keyCode, short shift);
        void OLEDragOver(object data, int keyState, int x, int y, ref TSDragDropEffect effect);
        void OLEDragLeave();
        void OLEDragEnter(object data, int keyState, int x, int y, ref TSDragDropEffect effect);
        void OLEDragDrop(object data, TSDragDropEffect effect, int x, int y, ref bool handled);
        void postInPlaceEdit(TSGraphObject graphObject, ref string newText, ref bool handled);
        void writeData(TSObjectView view, TSDataManager dataManager);
        void readData(TSObjectView view, TSData dataObject, ref bool handled);
        void graphBoundsChange(TSGraph graph);
        void postDropObjects(TSDList nodeList, TSDList edgeList, TSDList labelList, ref bool handled);
        void postReconnectEdge(TSEdge edge, TSNode newNode, TSConnector newConnector, bool reconnectingTarget, ref bool handled);
        void preReconnectEdge(TSEdge edge, bool reconnectingTarget, ref bool handled);
        void postResizeObject(TSGraphObject graphObject, ref bool handled);
        void preResizeObject(TSGraphObject graphObject, ref bool handled);
        void postMoveObjects(TSDList nodeList, TSDList edgeList, TSDList labelList, int dx, int dy, ref bool handled);
        void preMoveObjects(TSDList nodeList, TSDList edgeList, TSDList labelList, int dx, int dy, ref bool handled);
        void postTransferObjects(TSDList nodeList, TSDList edgeList, TSDList labelList, int dx, int dy, TSGraphObject targetObject, ref bool handled);
        void preTransferObjects(TSDList nodeList, TSDList labelList, ref bool handled);
        void postPaste(TSGraphObject pastedToObject, TSDList nodeList, TSDList edgeList, TSDList labelList, ref bool handled);
        void postDeleteObjects(ref bool handled);
        void preDeleteObject(TSGraphObject graphObject, ref bool handled);
        void preAddEdge(TSNode sourceNode, ref bool handled);
        void postAddObject(TSGraphObject graphObject, ref bool handled);
        void dialogClose(TSDialogType dialogType);
        void switchToStandardTool(ref bool handled);
        void postDrawMarquee(TSRect marqueeRect, bool canceled, ref bool handled);
        void postScrollZoom(ref bool handled);
        void preScrollZoom(double pageCenterX, double pageCenterY, double zoomLevel, ref bool handled);
        void postSelect(TSDList nodeList, TSDList edgeList, TSDList labelList, TSDList connectorList, TSSelectionType selectionType, ref bool handled);
        void preSelect(TSDList nodeList, TSDList edgeList, TSDList labelList, TSDList connectorList, TSSelectionType selectionType, ref bool handled);
        void postLayout(TSGraph graph, ref bool handled);
        void preLayout(TSGraph graph, TSLayoutStyle layoutStyle, ref bool handled);
        void layoutPropertyChange(TSGraph graph, ref bool handled);
        void mouseMoveOnObject(TSGraphObject graphObject, TSMouseButton buttons, TSModKey keys, int x, int y, ref bool handled);
        void doubleClickOnObject(TSGraphObject graphObject, TSModKey keys, int x, int y, ref bool handled);
        void rightMouseUpOnObject(TSGraphObject graphObject, TSModKey keys, int x, int y, ref bool handled);
        void rightMouseDownOnObject(TSGraphObject graphObject, TSModKey keys, int x, int y, ref bool handled);
        void leftMouseUpOnObject(TSGraphObject graphObject, TSModKey keys, int x, int y, ref bool handled);
        void leftMouseDownOnObject(TSGraphObject graphObject, TSModKey keys, int x, int y, ref bool handled);
    }
}
