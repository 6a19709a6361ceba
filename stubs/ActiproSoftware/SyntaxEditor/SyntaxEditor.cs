// Stand-in for the Actipro SyntaxEditor (the editor product can't be had here): a multi-line TextBox
// with the document, selection, caret, view, indicator, find/replace and member-list members that
// 005's formula editor and find/replace dialog call. No language definition is read: every
// character is in one default lexical state and token, and no triggers fire.
using System;
using System.IO;
using System.Windows.Forms;
using ActiproSoftware.WinUICore.ViewSplitter;

namespace ActiproSoftware.SyntaxEditor
{
    public enum WordWrapType
    {
        None,
        Word,
        Character
    }

    public enum LocationToOffsetAlgorithm
    {
        Exact,
        BestFit
    }

    public class SyntaxEditor : TextBox
    {
        private string _lastText = "";
        private int _lastSelStart, _lastSelLength;
        private WordWrapType _wordWrap = WordWrapType.None;

        public SyntaxEditor()
        {
            Multiline = true;
            ScrollBars = ScrollBars.Vertical;
            AcceptsTab = true;
            HideSelection = false;
            base.WordWrap = false;
            Document = new Document(this);
            Caret = new Caret(this);
            IntelliPrompt = new IntelliPrompt(this);
            LanguageDomain = new SyntaxLanguage[] { new SyntaxLanguage() };
        }

        public Document Document { get; }
        public Caret Caret { get; }
        public IntelliPrompt IntelliPrompt { get; }

        /// <summary>The languages of the document; the stand-in has only its default language.</summary>
        public SyntaxLanguage[] LanguageDomain { get; private set; }

        public bool BracketHighlightingVisible { get; set; }
        public UIViewSplitterType SplitterType { get; set; }

        public new WordWrapType WordWrap
        {
            get => _wordWrap;
            set { _wordWrap = value; base.WordWrap = value != WordWrapType.None; }
        }

        public new event DocumentModificationEventHandler TextChanged;
        public event DocumentModificationEventHandler TextChanging;
        public event SelectionEventHandler SelectionChanged;
        public event TriggerEventHandler Trigger;

        /// <summary>Reads nothing from the stream: the stand-in has no lexer, so its default language stays.</summary>
        public void LoadLanguageDomainFromBinary(Stream stream)
        {
            LanguageDomain = new SyntaxLanguage[] { new SyntaxLanguage() };
        }

        protected override void OnTextChanged(EventArgs e)
        {
            base.OnTextChanged(e);
            string now = base.Text ?? "";
            string was = _lastText;
            int start = 0;
            while (start < was.Length && start < now.Length && was[start] == now[start]) start++;
            int endWas = was.Length, endNow = now.Length;
            while (endWas > start && endNow > start && was[endWas - 1] == now[endNow - 1]) { endWas--; endNow--; }
            var mod = new DocumentModification(start, was.Substring(start, endWas - start), now.Substring(start, endNow - start));
            _lastText = now;
            var args = new DocumentModificationEventArgs(mod);
            TextChanging?.Invoke(this, args);
            TextChanged?.Invoke(this, args);
            CheckSelection();
        }

        protected override void OnKeyUp(KeyEventArgs e)
        {
            base.OnKeyUp(e);
            CheckSelection();
        }

        protected override void OnMouseUp(MouseEventArgs mevent)
        {
            base.OnMouseUp(mevent);
            CheckSelection();
        }

        /// <summary>Raises SelectionChanged when the selection moved since the last check.</summary>
        internal void CheckSelection()
        {
            if (SelectionStart == _lastSelStart && SelectionLength == _lastSelLength) return;
            _lastSelStart = SelectionStart;
            _lastSelLength = SelectionLength;
            SelectionChanged?.Invoke(this, new SelectionEventArgs(Document.Selection));
        }

        internal void RaiseTrigger(TriggerEventArgs e) => Trigger?.Invoke(this, e);
    }

    /// <summary>The caret: its offset in the document.</summary>
    public class Caret
    {
        private readonly SyntaxEditor _editor;

        internal Caret(SyntaxEditor editor)
        {
            _editor = editor;
        }

        public int Offset
        {
            get => _editor.SelectionStart + _editor.SelectionLength;
            set
            {
                _editor.Select(Math.Max(0, Math.Min(value, _editor.TextLength)), 0);
                _editor.CheckSelection();
            }
        }
    }

    /// <summary>A selection from StartOffset (anchor) to EndOffset (caret); First/Last are the lower/upper ends.</summary>
    public class Selection
    {
        private readonly SyntaxEditor _editor;

        internal Selection(SyntaxEditor editor)
        {
            _editor = editor;
        }

        private int _anchor = -1;

        public int StartOffset
        {
            get => _anchor >= FirstOffset && _anchor <= LastOffset && (_anchor == FirstOffset || _anchor == LastOffset) ? _anchor : FirstOffset;
            set
            {
                _anchor = Clamp(value);
                _editor.Select(_anchor, 0);
                _editor.CheckSelection();
            }
        }

        public int EndOffset
        {
            get => StartOffset == FirstOffset ? LastOffset : FirstOffset;
            set
            {
                int start = _anchor < 0 ? FirstOffset : _anchor;
                int end = Clamp(value);
                _editor.Select(Math.Min(start, end), Math.Abs(end - start));
                _anchor = start;
                _editor.CheckSelection();
            }
        }

        public int FirstOffset => _editor.SelectionStart;
        public int LastOffset => _editor.SelectionStart + _editor.SelectionLength;
        public int Length => _editor.SelectionLength;

        private int Clamp(int v) => Math.Max(0, Math.Min(v, _editor.TextLength));
    }

    /// <summary>The view of the document: clipboard commands and hit testing.</summary>
    public class EditorView
    {
        private readonly SyntaxEditor _editor;

        internal EditorView(SyntaxEditor editor)
        {
            _editor = editor;
        }

        public Selection Selection => _editor.Document.Selection;

        public void CutToClipboard() => _editor.Cut();
        public void CopyToClipboard() => _editor.Copy();
        public void PasteFromClipboard() => _editor.Paste();

        /// <summary>The offset of the character under the point, or -1 past the end of the text.</summary>
        public int OffsetFromLocation(System.Drawing.Point location, LocationToOffsetAlgorithm algorithm)
        {
            if (_editor.TextLength == 0) return -1;
            int i = _editor.GetCharIndexFromPosition(location);
            if (algorithm == LocationToOffsetAlgorithm.Exact)
            {
                var p = _editor.GetPositionFromCharIndex(i);
                if (location.Y > p.Y + _editor.Font.Height || location.X < p.X - _editor.Font.Height) return -1;
            }
            return i;
        }
    }
}
