using System;
using System.Collections;
using System.Windows.Forms;
using System.Drawing;
using RenmeLix.Analysis;

namespace RenmeLix.AnalysisUI
{
    /// <summary>
    /// Represents a formula edit box used for displaying and syntax highlighing a spreadsheet formula.
    /// </summary>
    /// <remarks>
    /// <para>
    /// A FormulaEditBox is used for displaying formulas and returning edited formulas. The main feature of 
    /// a FormulaEditBox, however, is that it provides syntax highlighting for the formula as it is typed.
    /// </para>
    /// <para>
    /// The string returned by the FormulaEditBox.Text property includes <u>internal</u> attribute names, that is,
    /// attribute names that are enclosed in square braces (e.g., [attrname]).
    /// </para> 
    /// </remarks>
    [CLSCompliant(false)]
    public class FormulaEditBox : RichTextBox
    {
        /// <summary>
        /// When true, edits made to the control do not trigger FormatFormula.
        /// </summary>
        private bool _bIgnoreTextChanged = false;
        private ICVAnalysis _Analysis = null;

        /// <summary>
        /// Temporarily stop responding to the Text changed event.
        /// </summary>
        /// <remarks>
        /// Using this property speeds up the process of assigning its text property. However, it also means that responses to
        /// the Text changed event are not triggered. If you turn this property on (i.e., true), be sure to return it to off (i.e., 
        /// false) or the text will not appear.  It is probably best to use this property on a temporary basis, when assigning
        /// a new value to the Text property.
        /// </remarks>
        public bool IgnoreTextChanged
        {
            set { _bIgnoreTextChanged = value; }
            get { return _bIgnoreTextChanged; }
        }
        /// <summary>
        /// Displays or retrieves the formula shown on the FormulaEditBox control.
        /// </summary>
        /// <remarks>
        /// The formula uses internal attribute names, that is, the attribute name surrounded by square
        /// braces (e.g., [attrname]).
        /// </remarks>
        [CLSCompliant(false)]
        public override string Text
        {
            get
            {
                return base.Text;
            }
            set
            {
                base.Text = value;

                // Assigning Text can also raise OnTextChanged, so the formula may be formatted
                // twice for one assignment.
                if (!_bIgnoreTextChanged) FormatFormula();
            }
        }

		/// <summary>
		/// Constructs a new FormulaEditBox
		/// </summary>
		/// <param name="analysis">The current analysis.</param>
		/// <remarks>
		/// The analysis is needed because it has access to the formula engine, which has access to the operators.
		/// </remarks>
        public FormulaEditBox( ICVAnalysis analysis)
        {
            _Analysis = analysis;
        }

        private ICVAnalysis Analysis
        {
            get { return _Analysis; }
        }
        /// <summary>
        /// Handles the OnTextChanged event and forward it to the base class (e.g., RichTextBox).
        /// </summary>
        /// <param name="e">Provides information about the event.</param>
        /// <returns>No return value.</returns>
        protected override void OnTextChanged(EventArgs e)
        {
            base.OnTextChanged(e);

            // show syntax highlighting.

            if (!_bIgnoreTextChanged) FormatFormula();
        }

        /// <summary>
        /// Shows syntax highlighting on the FormulaEditBox control.
        /// </summary>
        /// <returns>No return value.</returns>
        /// <remarks>
        /// <para>
        /// The formula currently shown in the FormulaEditBox control will have its syntax highlighted.
        /// </para>
        /// </remarks>
        public void FormatFormula()
        {
            // An empty box has no tokens to colour, so parsing is skipped.
            if (Text == "") return;

            int nStartPos = 0;
            int nLength = 0;
            Color col;
            col = Color.Black;
            bool bBold = false;     // when true, set to bold type
            bool bUnderline = false;    // when true, italicize text
            FontStyle fontStyle = FontStyle.Regular;

            // A new parser is created on every call, so each keystroke parses the whole formula
            // again. Analysis must be set before any text is assigned, or this line fails.
            ICVFormulaParser parser = Analysis.FormulaEngine.CreateFormulaParser();
            // If the parse fails, the formula keeps whatever formatting it already had until a
            // later edit parses successfully.
            parser.Parse(this.Text, false);
            if (parser.Success)
            {
                // The caret and selection are saved before the token loop moves the selection, so
                // the user's cursor can be put back when the loop ends.
                nStartPos = this.SelectionStart;
                nLength = this.SelectionLength;
                ArrayList arTokens = parser.Tokens;

                // Changing the selection font and colour fires OnTextChanged. Without this flag
                // each token's formatting would start another full parse and format pass.
                _bIgnoreTextChanged = true; // don't respond to change on control

                foreach (ICVFormulaToken token in arTokens)
                {
                    // The style is reset for each token, so every token not matched below reverts
                    // to black regular text. This clears highlighting that was left from earlier
                    // edits.
                    bBold = false;
                    bUnderline = false;
                    col = Color.Black;

                    // Numbers are shown in green, function names and attributes in blue, and
                    // commas in dark blue.
                    if (token.Type == ecv_FormulaTokenType.Number)
                    {
                        col = Color.Green;
                    }
                    else if (token.Type == ecv_FormulaTokenType.Function
                        || token.Type == ecv_FormulaTokenType.Lookup)
                    {
                        col = Color.Blue;
                    }
                    else if (token.Type == ecv_FormulaTokenType.OpenLookup
                        || token.Type == ecv_FormulaTokenType.CloseLookup
                        || token.Type == ecv_FormulaTokenType.OpenParen
                        || token.Type == ecv_FormulaTokenType.CloseParen
                        || token.Type == ecv_FormulaTokenType.OpenLookup
                        || token.Type == ecv_FormulaTokenType.CloseLookup)
                    {
                        // All bracket types, meaning braces, parentheses and square brackets, are
                        // shown in bold.
                        bBold = true;
                    }
                    else if (token.Type == ecv_FormulaTokenType.Comma)
                    {
                        col = Color.DarkBlue;
                    }
                    // The token's Start and Length are positions in Text. They must lie in range
                    // for the text that was just parsed.
                    this.Select(token.Start, token.Length);
                    if (bBold || bUnderline)
                    {
                        // fontStyle is set only when a style applies. Regular text takes the
                        // control's own Font instead.
                        if (bBold) fontStyle = FontStyle.Bold;
                        if (bUnderline) fontStyle |= FontStyle.Italic;
                        this.SelectionFont = new Font(this.Font, fontStyle);
                    }
                    else
                    {
                        this.SelectionFont = this.Font;
                    }
                    this.SelectionColor = col;
                }
                // The saved selection is restored so typing goes on at the same place. Otherwise
                // the caret would be left at the end of the last token formatted.
                if (nStartPos >= 0)
                {
                    this.Select(nStartPos, nLength);
                }
                else
                {
                    this.Select(0, 0);
                }

            }   // end of parse success

            // The flag is cleared even when the parse fails, so a caller that set
            // IgnoreTextChanged to true before calling FormatFormula finds it false afterwards.
            _bIgnoreTextChanged = false;
        }
    }
}
