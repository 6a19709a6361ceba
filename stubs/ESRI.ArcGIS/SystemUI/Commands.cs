// Stand-in for the ArcObjects API (ESRI.ArcGIS.SystemUI): the command, tool and command-bar definition
// interfaces that the parts implement and the ArcMap host stand-in (stubs/ArcMap) calls. Plain interfaces, written from their callers.
namespace ESRI.ArcGIS.SystemUI
{
    public enum esriCommandStyles
    {
        esriCommandStyleTextOnly = 0,
        esriCommandStyleIconOnly = 1,
        esriCommandStyleIconAndText = 2,
        esriCommandStyleMenuBar = 4
    }

    public enum esriCmdBarType
    {
        esriCmdBarTypeToolbar = 0,
        esriCmdBarTypeMenu = 1,
        esriCmdBarTypeShortcutMenu = 2
    }

    /// <summary>A command: the host creates it by ProgID, calls OnCreate with itself, then asks Enabled/Checked/Caption and calls OnClick.</summary>
    public partial interface ICommand
    {
        int Bitmap { get; }
        string Caption { get; }
        string Category { get; }
        bool Checked { get; }
        bool Enabled { get; }
        int HelpContextID { get; }
        string HelpFile { get; }
        string Message { get; }
        string Name { get; }
        void OnClick();
        void OnCreate(object hook);
        string Tooltip { get; }
    }

    /// <summary>A tool: once it is the application's current tool it gets the map's mouse and key events.</summary>
    public partial interface ITool
    {
        int Cursor { get; }
        bool Deactivate();
        bool OnContextMenu(int x, int y);
        void OnDblClick();
        void OnKeyDown(int keyCode, int shift);
        void OnKeyUp(int keyCode, int shift);
        void OnMouseDown(int button, int shift, int x, int y);
        void OnMouseMove(int button, int shift, int x, int y);
        void OnMouseUp(int button, int shift, int x, int y);
        void Refresh(int hdc);
    }

    public partial interface ICompletionNotify
    {
        void SetComplete();
    }

    /// <summary>A command that puts a window of its own on a toolbar (hWnd is the control's handle).</summary>
    public partial interface IToolControl
    {
        int hWnd { get; }
        bool OnDrop(esriCmdBarType barType);
        void OnFocus(ICompletionNotify complete);
    }

    /// <summary>One item of a menu or toolbar definition: ID is the ProgID (or {CLSID}) of a command or menu.</summary>
    public partial interface IItemDef
    {
        string ID { get; set; }
        bool Group { get; set; }
        int SubType { get; set; }
    }

    public partial interface IMenuDef
    {
        string Caption { get; }
        void GetItemInfo(int pos, IItemDef itemDef);
        int ItemCount { get; }
        string Name { get; }
    }

    public partial interface IToolBarDef
    {
        string Caption { get; }
        void GetItemInfo(int pos, IItemDef itemDef);
        int ItemCount { get; }
        string Name { get; }
    }
}
