// Stand-in for the Actipro SyntaxEditor events and IntelliPrompt member list (the editor product
// can't be had here). The member list is a plain ListBox popup under the caret.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using ActiproSoftware.WinUICore;

namespace ActiproSoftware.SyntaxEditor
{
    /// <summary>One change of the text: what was deleted and inserted at StartOffset.</summary>
    public class DocumentModification
    {
        internal DocumentModification(int start, string deleted, string inserted)
        {
            StartOffset = start;
            DeletedText = deleted;
            InsertedText = inserted;
        }

        public int StartOffset { get; }
        public string DeletedText { get; }
        public string InsertedText { get; }
        public int DeletionEndOffset => StartOffset + DeletedText.Length;
        public int InsertionEndOffset => StartOffset + InsertedText.Length;
    }

    public class DocumentModificationEventArgs : EventArgs
    {
        public DocumentModificationEventArgs(DocumentModification modification)
        {
            Modification = modification;
        }

        public DocumentModification Modification { get; }
    }

    public delegate void DocumentModificationEventHandler(object sender, DocumentModificationEventArgs e);

    public class SelectionEventArgs : EventArgs
    {
        public SelectionEventArgs(Selection selection)
        {
            Selection = selection;
        }

        public Selection Selection { get; }
    }

    public delegate void SelectionEventHandler(object sender, SelectionEventArgs e);

    public class Trigger
    {
        public Trigger(string key)
        {
            Key = key;
        }

        public string Key { get; }
    }

    public class TriggerEventArgs : EventArgs
    {
        public TriggerEventArgs(Trigger trigger)
        {
            Trigger = trigger;
        }

        public Trigger Trigger { get; }
    }

    public delegate void TriggerEventHandler(object sender, TriggerEventArgs e);

    public class IntelliPrompt
    {
        internal IntelliPrompt(SyntaxEditor editor)
        {
            MemberList = new IntelliPromptMemberList(editor);
        }

        public IntelliPromptMemberList MemberList { get; }
    }

    /// <summary>An entry of the member list: its text, image, description and the text it inserts around the caret.</summary>
    public class IntelliPromptMemberListItem
    {
        public IntelliPromptMemberListItem(string text, int imageIndex, string description, string autoCompletePreText, string autoCompletePostText)
        {
            Text = text;
            ImageIndex = imageIndex;
            Description = description;
            AutoCompletePreText = autoCompletePreText;
            AutoCompletePostText = autoCompletePostText;
        }

        public string Text { get; }
        public int ImageIndex { get; }
        public string Description { get; }
        public string AutoCompletePreText { get; }
        public string AutoCompletePostText { get; }
        public override string ToString() => Text;
    }

    /// <summary>A popup list of items; choosing one inserts its text at the caret, and closing raises Closed.</summary>
    public class IntelliPromptMemberList : List<IntelliPromptMemberListItem>
    {
        private readonly SyntaxEditor _editor;
        private ListBox _box;

        internal IntelliPromptMemberList(SyntaxEditor editor)
        {
            _editor = editor;
        }

        /// <summary>
        /// ImageList and AllowedCharacters are only stored in this stub: the popup ListBox shows
        /// each item's text with no image, and typed characters never commit or filter the list.
        /// Actipro's member list, by contrast, draws each item's picture from ImageList by its
        /// ImageIndex.
        /// </summary>
        public ImageList ImageList { get; set; }
        public bool Sorted { get; set; }
        public List<char> AllowedCharacters { get; } = new List<char>();
        public bool Visible => _box != null;

        public event UIPopupCloseEventHandler Closed;

        public void Show()
        {
            if (_box != null || Count == 0) return;
            var items = new List<IntelliPromptMemberListItem>(this);
            if (Sorted) items.Sort((a, b) => string.Compare(a.Text, b.Text, StringComparison.CurrentCultureIgnoreCase));
            _box = new ListBox { IntegralHeight = true, Width = 240, Height = Math.Min(8, items.Count) * 16 + 8 };
            _box.Items.AddRange(items.ToArray());
            _box.SelectedIndex = 0;
            var caret = _editor.GetPositionFromCharIndex(Math.Max(0, Math.Min(_editor.SelectionStart, Math.Max(0, _editor.TextLength - 1))));
            var host = _editor.Parent ?? _editor;
            var at = host.PointToClient(_editor.PointToScreen(new Point(caret.X, caret.Y + _editor.Font.Height + 2)));
            _box.Location = at;
            _box.DoubleClick += (s, e) => Close(true);
            _box.KeyDown += (s, e) =>
            {
                if (e.KeyCode == Keys.Enter || e.KeyCode == Keys.Tab) { e.Handled = true; Close(true); }
                else if (e.KeyCode == Keys.Escape) { e.Handled = true; Close(false); }
            };
            _box.LostFocus += (s, e) => Close(false);
            host.Controls.Add(_box);
            _box.BringToFront();
            _box.Focus();
        }

        private void Close(bool accept)
        {
            var box = _box;
            if (box == null) return;
            _box = null;
            if (accept && box.SelectedItem is IntelliPromptMemberListItem item)
            {
                _editor.SelectedText = (item.AutoCompletePreText ?? "") + (item.AutoCompletePostText ?? "");
                _editor.Select(_editor.SelectionStart - (item.AutoCompletePostText ?? "").Length, 0);
            }
            box.Parent?.Controls.Remove(box);
            box.Dispose();
            _editor.Focus();
            Closed?.Invoke(this, new UIPopupCloseEventArgs(accept));
        }
    }
}
