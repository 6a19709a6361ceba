// Stand-in for the Actipro SyntaxEditor document model (the editor product can't be had here): the
// text of the editor, its characters, token ranges, indicators and find/replace.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Text.RegularExpressions;
using ActiproSoftware.Drawing;

namespace ActiproSoftware.SyntaxEditor
{
    public class Document
    {
        private readonly SyntaxEditor _editor;

        internal Document(SyntaxEditor editor)
        {
            _editor = editor;
            Selection = new Selection(editor);
            CurrentView = new EditorView(editor);
            Characters = new CharacterCollection(editor);
            Indicators = new IndicatorCollection();
            FindReplace = new FindReplace(editor);
        }

        public string Text { get => _editor.Text; set => _editor.Text = value ?? ""; }
        public int Length => _editor.TextLength;
        public Selection Selection { get; }
        public EditorView CurrentView { get; }
        public CharacterCollection Characters { get; }
        public IndicatorCollection Indicators { get; }
        public FindReplace FindReplace { get; }

        public string GetSubString(int offset, int length) => Text.Substring(offset, length);

        /// <summary>Replaces the selection with the text and puts the caret after it.</summary>
        public void InsertText(string text)
        {
            _editor.SelectedText = text ?? "";
            _editor.CheckSelection();
        }

        /// <summary>The token at the offset: a run of letters, digits and '_', a run of white space, or one other character.</summary>
        public Range GetTokenRange(int offset)
        {
            string t = Text;
            if (offset < 0 || offset >= t.Length) return new Range(offset, offset);
            Func<char, int> kind = c => char.IsLetterOrDigit(c) || c == '_' ? 1 : char.IsWhiteSpace(c) ? 2 : 0;
            int k = kind(t[offset]);
            if (k == 0) return new Range(offset, offset + 1);
            int min = offset, max = offset + 1;
            while (min > 0 && kind(t[min - 1]) == k) min--;
            while (max < t.Length && kind(t[max]) == k) max++;
            return new Range(min, max);
        }
    }

    /// <summary>One character of the document with its language, lexical state and token indexes.</summary>
    public class Character
    {
        internal Character(char text)
        {
            Text = text;
        }

        public char Text { get; }
        public int LanguageIndex => 0;
        public int StateIndex => 0;
        public int TokenIndex => 0;
    }

    public class CharacterCollection
    {
        private readonly SyntaxEditor _editor;

        internal CharacterCollection(SyntaxEditor editor)
        {
            _editor = editor;
        }

        /// <summary>The character at the offset; the offset just past the end gives an empty character.</summary>
        public Character this[int offset]
        {
            get
            {
                string t = _editor.Text;
                if (offset == t.Length) return new Character('\0');
                return new Character(t[offset]);
            }
        }

        public int Count => _editor.TextLength;
    }

    /// <summary>A language: its lexical states and tokens, looked up by index.</summary>
    public class SyntaxLanguage
    {
        public KeyedItem[] LexicalStates { get; } = { new KeyedItem("DefaultState") };
        public KeyedItem[] LexicalTokens { get; } = { new KeyedItem("DefaultToken") };
    }

    public class KeyedItem
    {
        internal KeyedItem(string key)
        {
            Key = key;
        }

        public string Key { get; }
    }

    /// <summary>Marks a span of the document as a compiler error.</summary>
    public class CompilerErrorIndicator
    {
        public int Offset { get; internal set; }
        public int Length { get; internal set; }
    }

    public class IndicatorCollection : IEnumerable
    {
        private readonly List<CompilerErrorIndicator> _items = new List<CompilerErrorIndicator>();

        public int Count => _items.Count;
        public CompilerErrorIndicator this[int index] => _items[index];

        public void Add(CompilerErrorIndicator indicator, int offset, int length)
        {
            indicator.Offset = offset;
            indicator.Length = length;
            _items.Add(indicator);
        }

        public void Remove(CompilerErrorIndicator indicator) => _items.Remove(indicator);
        public void Clear() => _items.Clear();
        public IEnumerator GetEnumerator() => _items.GetEnumerator();
    }

    public class FindReplaceOptions
    {
        public string FindText { get; set; } = "";
        public string ReplaceText { get; set; } = "";
        public bool MatchCase { get; set; }
        public bool MatchWholeWord { get; set; }
        public bool ChangeSelection { get; set; } = true;
    }

    public class FindReplaceResultSet
    {
        internal FindReplaceResultSet(int count)
        {
            Count = count;
        }

        public int Count { get; }
    }

    /// <summary>Find, replace, replace all and mark all on the document's text.</summary>
    public class FindReplace
    {
        private readonly SyntaxEditor _editor;

        internal FindReplace(SyntaxEditor editor)
        {
            _editor = editor;
        }

        private static Regex Pattern(FindReplaceOptions o)
        {
            string p = Regex.Escape(o.FindText ?? "");
            if (o.MatchWholeWord) p = @"\b" + p + @"\b";
            return new Regex(p, o.MatchCase ? RegexOptions.None : RegexOptions.IgnoreCase);
        }

        /// <summary>Finds the next match after the selection, wrapping to the start; selects it.</summary>
        public FindReplaceResultSet Find(FindReplaceOptions options)
        {
            var re = Pattern(options);
            string t = _editor.Text;
            int from = Math.Min(_editor.SelectionStart + _editor.SelectionLength, t.Length);
            var m = re.Match(t, from);
            if (!m.Success) m = re.Match(t, 0);
            if (!m.Success) return new FindReplaceResultSet(0);
            if (options.ChangeSelection)
            {
                _editor.Select(m.Index, m.Length);
                _editor.CheckSelection();
            }
            return new FindReplaceResultSet(1);
        }

        /// <summary>Replaces the selected match, if the selection is one, then finds the next.</summary>
        public FindReplaceResultSet Replace(FindReplaceOptions options)
        {
            var re = Pattern(options);
            var sel = _editor.SelectedText;
            int count = 0;
            if (sel.Length > 0 && re.Match(sel) is Match m && m.Success && m.Length == sel.Length)
            {
                _editor.SelectedText = options.ReplaceText ?? "";
                count = 1;
            }
            Find(options);
            return new FindReplaceResultSet(count);
        }

        public FindReplaceResultSet ReplaceAll(FindReplaceOptions options)
        {
            var re = Pattern(options);
            int count = re.Matches(_editor.Text).Count;
            if (count > 0) _editor.Text = re.Replace(_editor.Text, (options.ReplaceText ?? "").Replace("$", "$$"));
            return new FindReplaceResultSet(count);
        }

        /// <summary>Counts the matches (the stand-in draws no marks).</summary>
        public FindReplaceResultSet MarkAll(FindReplaceOptions options)
        {
            return new FindReplaceResultSet(Pattern(options).Matches(_editor.Text).Count);
        }
    }
}
