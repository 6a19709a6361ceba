// Stand-in for Actipro's WinUICore popup and splitter types (the editor product can't be had here).
using System;

namespace ActiproSoftware.WinUICore
{
    /// <summary>Arguments of a popup's Closed event: whether it closed by choosing an item.</summary>
    public class UIPopupCloseEventArgs : EventArgs
    {
        public UIPopupCloseEventArgs(bool accepted)
        {
            Accepted = accepted;
        }

        public bool Accepted { get; }
    }

    public delegate void UIPopupCloseEventHandler(object sender, UIPopupCloseEventArgs e);
}

namespace ActiproSoftware.WinUICore.ViewSplitter
{
    /// <summary>How an editor's view may be split (the stand-in shows one view).</summary>
    public enum UIViewSplitterType
    {
        None,
        Horizontal,
        Vertical
    }
}
