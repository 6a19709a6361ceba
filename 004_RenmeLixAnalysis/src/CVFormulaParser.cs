using System;
using System.Collections;
using System.Collections.Generic;
using System.Text;
using System.Text.RegularExpressions;

namespace RenmeLix.Analysis
{
	/// <summary>
	/// Turns formula text into a tree of CVFormula operators. The text is lexed with a list of
	/// keywords (regular expressions), each token is given its depth, argument number and parent
	/// function, argument counts are checked, and the tree is built by splitting at the operator
	/// of lowest priority outside any enclosure. Functions come from the analysis' formula
	/// engine; the dyadic and enclosing operators and the constants belong to the parser.
	/// </summary>
	public class CVFormulaParser : ICVFormulaParser
	{
		#region constants and static variables

		// Two-character comparisons come before "<" and ">", so "<=" is not read as "<" then "=".
		private const string _sOperatorSymbols = @"\+|\-|\*|/|\^|\<\>|\<=|\<|\>=|\>|=|~";
		private const string _sReserved = "Pi|e|True|False|Yes|No";
		private const string _sOpenParen = @"\(";
		private const string _sCloseParen = @"\)";
		private const string _sComma = @"\,";
		// Digits with a point come first, so "3.25" is one token. A leading minus is the negation
		// operator.
		private const string _sNumber = @"([0-9]+\.[0-9]*)|([0-9]*\.[0-9]+)|([0-9]+)";
		// A Select token is always reported as not selected.
		private const string _sSelect = @"\{[a-zA-Z]+[\}]*";
		private const string _sOpenLookup = @"\[";
		private const string _sCloseLookup = @"\]";
		private const string _sLookup = @"[^\]]+";
		// A doubled quote inside a string is part of the string.
		private const string _sString = "\\\"(\\\"\\\"|[^\\\"])*\\\"";
		// A comment runs to the end of the line.
		private const string _sComment = @"\'[^\n]*";
		// Any identifier not matched by an earlier entry is an unknown identifier.
		private const string _sError = "[a-zA-Z_][a-zA-Z0-9_]*";
		private const string _sWhiteSpace = "[ \\n\\t]+";
		// A word keyword must not run on into a longer identifier ("Counter" is not "Count").
		private const string _sWordEnd = "(?![a-zA-Z0-9_])";

		private static readonly object _KeysLock = new object();
		// Shared by all instances; rebuilt when the function names change (ClearKeys).
		private static ArrayList _Keys;
		private static string _sKeysFunctions;

		#endregion

		#region member variables

		private ICVAnalysis _Analysis;
		// Keyed by lower-case name, so lookups ignore case.
		private Dictionary<string, CVFormula> _Operators = new Dictionary<string, CVFormula>();
		private Dictionary<string, CVFormula> _Constants = new Dictionary<string, CVFormula>();
		private ArrayList _KeysInUse;
		// Real tokens only; whitespace and comments go to _Formatting.
		private ArrayList _Tokens = new ArrayList();
		private ArrayList _Formatting = new ArrayList();
		private string _sFormula = "";
		private ArrayList _Errors = new ArrayList();
		private bool _bSuccess;
		private ICVFormula _Formula;
		private bool _bFormulaCreated;

		#endregion

		#region constructors

		public CVFormulaParser(ICVAnalysis analysis)
		{
			_Analysis = analysis;
			AddOperators();
			AddConstants();
			_KeysInUse = GetKeys();
			_Formula = new CVOpEmpty(_Analysis);
		}

		public CVFormulaParser(ICVAnalysis analysis, string sFormula)
			: this(analysis)
		{
			Parse(sFormula);
		}

		/// <summary>
		/// Parses the text and returns the formula; throws the first recorded error instead of
		/// returning a partial tree.
		/// </summary>
		public static ICVFormula ParseFormula(ICVAnalysis analysis, string sFormula)
		{
			CVFormulaParser parser = new CVFormulaParser(analysis, sFormula);
			if (parser.Success)
				return parser.Formula;
			throw (Exception)parser.Errors[0];
		}

		/// <summary>
		/// Drops the shared keyword list, so it is built again from the current functions.
		/// </summary>
		public static void ClearKeys()
		{
			lock (_KeysLock)
			{
				_Keys = null;
				_sKeysFunctions = null;
			}
		}

		#endregion

		#region operator and constant tables

		private void AddOperators()
		{
			AddOperator(new CVOpParen(_Analysis));
			AddOperator(new CVOpLookup(_Analysis));
			AddOperator(new CVOpNegation(_Analysis));
			AddOperator(new CVOpAdd(_Analysis));
			AddOperator(new CVOpSubtract(_Analysis));
			AddOperator(new CVOpMultiply(_Analysis));
			AddOperator(new CVOpDivide(_Analysis));
			AddOperator(new CVOpPower(_Analysis));
			AddOperator(new CVOpAnd(_Analysis));
			AddOperator(new CVOpOr(_Analysis));
			AddOperator(new CVOpXOr(_Analysis));
			AddOperator(new CVOpNot(_Analysis));
			AddOperator(new CVOpEqual(_Analysis));
			AddOperator(new CVOpNotEqual(_Analysis));
			AddOperator(new CVOpGreater(_Analysis));
			AddOperator(new CVOpGreaterEqual(_Analysis));
			AddOperator(new CVOpLess(_Analysis));
			AddOperator(new CVOpLessEqual(_Analysis));

			// The functions of the analysis; a later one with the same name replaces an earlier.
			if (_Analysis != null && _Analysis.FormulaEngine != null)
			{
				foreach (ICVFormula f in _Analysis.FormulaEngine.Functions)
				{
					CVFormula op = f as CVFormula;
					if (op != null)
						AddOperator(op);
				}
			}
		}

		private void AddOperator(CVFormula op)
		{
			_Operators[op.OperatorName.ToLower()] = op;
		}

		// True and Yes, and False and No, are the same Boolean values.
		private void AddConstants()
		{
			AddConstant("True", true, ecv_FormulaReturnType.Boolean);
			AddConstant("False", false, ecv_FormulaReturnType.Boolean);
			AddConstant("Pi", Math.PI, ecv_FormulaReturnType.Number);
			AddConstant("e", Math.E, ecv_FormulaReturnType.Number);
			AddConstant("Yes", true, ecv_FormulaReturnType.Boolean);
			AddConstant("No", false, ecv_FormulaReturnType.Boolean);
		}

		private void AddConstant(string sName, object Value, ecv_FormulaReturnType type)
		{
			_Constants[sName.ToLower()] = new CVOpConstant(_Analysis, sName, Value, type);
		}

		/// <summary>
		/// The operator of that name, or null for text that is not an operator.
		/// </summary>
		public CVFormula GetOperator(string sOperator)
		{
			CVFormula op;
			if (sOperator != null && _Operators.TryGetValue(sOperator.ToLower(), out op))
				return op;
			return null;
		}

		private CVFormula GetConstant(string sName)
		{
			CVFormula c;
			if (sName != null && _Constants.TryGetValue(sName.ToLower(), out c))
				return c;
			return null;
		}

		/// <summary>
		/// The operators that have every flag of type (All gives every operator).
		/// </summary>
		public ArrayList GetOperators(ecv_OperatorType type)
		{
			ArrayList operators = new ArrayList();
			foreach (CVFormula op in _Operators.Values)
			{
				if ((op.OperatorType & type) == type)
					operators.Add(op);
			}
			return operators;
		}

		/// <summary>
		/// Builds (once per set of function names) the keyword list. Order decides ties: Lex takes
		/// the first keyword valid in the current state that matches at the start of the text.
		/// </summary>
		private ArrayList GetKeys()
		{
			// Longer names first, so a name that starts with another one (Cosh, Cos) wins.
			List<string> functions = new List<string>();
			List<string> wordOperators = new List<string>();
			foreach (CVFormula op in _Operators.Values)
			{
				if (op.OperatorName == null || op.OperatorName.Length == 0 || !char.IsLetter(op.OperatorName[0]))
					continue;
				if (op.OperatorType == ecv_OperatorType.Function)
					functions.Add(Regex.Escape(op.OperatorName));
				else if (op.OperatorType == ecv_OperatorType.Dyadic)
					wordOperators.Add(Regex.Escape(op.OperatorName));
			}
			Comparison<string> longestFirst = delegate(string a, string b) { return b.Length != a.Length ? b.Length - a.Length : string.Compare(a, b, StringComparison.OrdinalIgnoreCase); };
			functions.Sort(longestFirst);
			wordOperators.Sort(longestFirst);
			string sFunction = functions.Count > 0 ? "(" + string.Join("|", functions.ToArray()) + ")" + _sWordEnd : "(?!)";
			string sOperator = _sOperatorSymbols;
			if (wordOperators.Count > 0)
				sOperator = "(" + string.Join("|", wordOperators.ToArray()) + ")" + _sWordEnd + "|" + sOperator;

			lock (_KeysLock)
			{
				string sKey = sFunction + "\n" + sOperator;
				if (_Keys != null && _sKeysFunctions == sKey)
					return _Keys;

				RegexOptions options = RegexOptions.IgnoreCase;
				ArrayList keys = new ArrayList();
				ecv_FormulaParserState def = ecv_FormulaParserState.Default;
				ecv_FormulaParserState none = ecv_FormulaParserState.None;
				// Functions come before reserved words so "Exp" is not read as "e" then "xp".
				keys.Add(new CVFormulaKeyword(new Regex("^(" + sFunction + ")", options), ecv_FormulaTokenType.Function, def, none, none));
				keys.Add(new CVFormulaKeyword(new Regex("^(" + sOperator + ")", options), ecv_FormulaTokenType.Operator, def, none, none));
				keys.Add(new CVFormulaKeyword(new Regex("^((" + _sReserved + ")" + _sWordEnd + ")", options), ecv_FormulaTokenType.Reserved, def, none, none));
				keys.Add(new CVFormulaKeyword(new Regex("^(" + _sNumber + ")", options), ecv_FormulaTokenType.Number, def, none, none));
				keys.Add(new CVFormulaKeyword(new Regex("^(" + _sOpenParen + ")", options), ecv_FormulaTokenType.OpenParen, def, none, none));
				keys.Add(new CVFormulaKeyword(new Regex("^(" + _sCloseParen + ")", options), ecv_FormulaTokenType.CloseParen, def, none, none));
				keys.Add(new CVFormulaKeyword(new Regex("^(" + _sSelect + ")", options), ecv_FormulaTokenType.Select, def, none, none));
				// "[" switches the lexer into the lookup states, where only the Lookup and
				// CloseLookup entries apply, so the bracket content becomes one Lookup token.
				keys.Add(new CVFormulaKeyword(new Regex("^(" + _sOpenLookup + ")", options), ecv_FormulaTokenType.OpenLookup, def, ecv_FormulaParserState.BeginLookup, none));
				keys.Add(new CVFormulaKeyword(new Regex("^(" + _sLookup + ")", options), ecv_FormulaTokenType.Lookup, ecv_FormulaParserState.BeginLookup, ecv_FormulaParserState.Lookup, ecv_FormulaParserState.BeginLookup));
				keys.Add(new CVFormulaKeyword(new Regex("^(" + _sCloseLookup + ")", options), ecv_FormulaTokenType.CloseLookup, ecv_FormulaParserState.BeginLookup, ecv_FormulaParserState.Lookup, none, ecv_FormulaParserState.BeginLookup, ecv_FormulaParserState.Lookup));
				keys.Add(new CVFormulaKeyword(new Regex("^(" + _sString + ")", options), ecv_FormulaTokenType.String, def, none, none));
				keys.Add(new CVFormulaKeyword(new Regex("^(" + _sComment + ")", options), ecv_FormulaTokenType.Comment, def, none, none));
				keys.Add(new CVFormulaKeyword(new Regex("^(" + _sComma + ")", options), ecv_FormulaTokenType.Comma, def, none, none));
				keys.Add(new CVFormulaKeyword(new Regex("^(" + _sWhiteSpace + ")", options), ecv_FormulaTokenType.WhiteSpace, def, none, none));
				keys.Add(new CVFormulaKeyword(new Regex("^(" + _sError + ")", options), ecv_FormulaTokenType.Error, def, none, none));
				_Keys = keys;
				_sKeysFunctions = sKey;
				return _Keys;
			}
		}

		#endregion

		#region ICVFormulaParser Members

		public bool Success
		{
			get { return _bSuccess; }
		}

		public ArrayList Tokens
		{
			get { return _Tokens; }
		}

		public ArrayList Errors
		{
			get { return _Errors; }
		}

		/// <summary>
		/// When Parse ran without building the tree, it is built on first use. Any recorded error
		/// replaces the tree with an empty formula.
		/// </summary>
		public ICVFormula Formula
		{
			get
			{
				if (!_bFormulaCreated)
				{
					try
					{
						_Formula = CreateFormula(RemoveWhiteSpace(_Tokens), 0, -1);
					}
					catch (CVFormulaException exp)
					{
						_Errors.Add(exp);
					}
					_bFormulaCreated = true;
					if (_Errors.Count > 0)
					{
						_Formula = new CVOpEmpty(_Analysis);
						_bSuccess = false;
					}
				}
				return _Formula;
			}
		}

		public string FormattedFormula
		{
			get { return _sFormula; }
		}

		public ICVFormula Parse(string sFormula)
		{
			return Parse(sFormula, true);
		}

		public ICVFormula Parse(string sFormula, bool bCreateFormula)
		{
			_bSuccess = false;
			if (sFormula == null)
				sFormula = "";
			// Carriage returns are removed, so a line break is only "\n".
			sFormula = sFormula.Replace("\r", "");
			_sFormula = sFormula;
			_Errors.Clear();
			Lex(_sFormula);
			AddExtraInfo(_Tokens);
			VerifyArguments(_Tokens, 0, -1);
			_Formula = new CVOpEmpty(_Analysis);
			_bFormulaCreated = false;

			if (_Errors.Count == 0 && bCreateFormula)
			{
				try
				{
					_Formula = CreateFormula(_Tokens, 0, -1);
				}
				catch (CVFormulaException exp)
				{
					_Errors.Add(exp);
				}
				if (_Errors.Count == 0)
				{
					// The tree's own text is lexed again, so positions refer to that text, and the
					// user's newlines, tabs and comments are put back on the rebuilt tree.
					SaveFormatting(_Formula);
					_sFormula = _Formula.FormattedString;
					Lex(_sFormula);
					AddExtraInfo(_Tokens);
					_Formula = CreateFormula(RemoveWhiteSpace(_Tokens), 0, -1);
					SaveFormatting(_Formula);
					_bFormulaCreated = true;
				}
				else
				{
					_Formula = new CVOpEmpty(_Analysis);
				}
			}
			if (_Errors.Count == 0)
				_bSuccess = true;
			return _Formula;
		}

		/// <summary>
		/// The first token ending at or after the offset; past the text the last token, before it
		/// the first one.
		/// </summary>
		public ICVFormulaToken GetTokenAt(int iOffset)
		{
			if (_Tokens.Count == 0)
				return new CVFormulaToken("", 0, 0, ecv_FormulaTokenType.Unknown);
			if (iOffset > _sFormula.Length)
				return (CVFormulaToken)_Tokens[_Tokens.Count - 1];
			if (iOffset < 0)
				return (CVFormulaToken)_Tokens[0];
			foreach (CVFormulaToken token in _Tokens)
			{
				if (token.Start > iOffset || token.End >= iOffset)
					return token;
			}
			return (CVFormulaToken)_Tokens[_Tokens.Count - 1];
		}

		public CharacterRange GetArgumentRange(int iOffset)
		{
			return GetArgumentRange(iOffset, -1);
		}

		/// <summary>
		/// The text range of an argument (zero-based) of the function around the offset.
		/// </summary>
		public CharacterRange GetArgumentRange(int iOffset, int iArgNum)
		{
			CharacterRange crArgument = new CharacterRange(0, 0);
			int iCommaCount = 0;
			ICVFormulaToken token = GetTokenAt(iOffset);
			if (iArgNum == -1)
				iArgNum = token.RealArgNum;
			ICVFormulaToken funcToken = token.RealParentFunc;
			if (funcToken == null || token == funcToken)
				return crArgument;	// Not an argument
			try
			{
				ICVFormulaToken token1 = null;
				int iToken = funcToken.Position + 1;
				while (iToken < _Tokens.Count && ((CVFormulaToken)_Tokens[iToken]).Type != ecv_FormulaTokenType.OpenParen)
					iToken++;
				iToken++;
				// Only commas at the function's depth plus one separate its own arguments.
				while (iToken < _Tokens.Count && iCommaCount < iArgNum)
				{
					token1 = (CVFormulaToken)_Tokens[iToken];
					if (token1.Type == ecv_FormulaTokenType.Comma && token1.Depth == funcToken.Depth + 1)
						iCommaCount++;
					if (iCommaCount < iArgNum)
						iToken++;
				}
				if (iToken < _Tokens.Count)
				{
					token1 = (CVFormulaToken)_Tokens[iToken];
					crArgument.First = token1.Start;
				}

				iToken++;
				while (iToken < _Tokens.Count && iCommaCount == iArgNum)
				{
					token1 = (CVFormulaToken)_Tokens[iToken];
					if (token1.Type == ecv_FormulaTokenType.Comma || token1.Type == ecv_FormulaTokenType.CloseParen)
					{
						if (token1.Depth == funcToken.Depth + 1)
						{
							iCommaCount++;
							iToken--;
						}
					}
					if (iCommaCount == iArgNum)
						iToken++;
				}
				if (iToken < _Tokens.Count)
				{
					token1 = (CVFormulaToken)_Tokens[iToken];
					crArgument.Length = token1.End - crArgument.First;
				}
				else if (crArgument.First > 0 && token1 != null)
				{
					crArgument.Length = token1.End - crArgument.First;
				}
			}
			catch (Exception)
			{
				// called while the text changes under it: give what was found
			}
			return crArgument;
		}

		public CharacterRange GetTokenRange(ICVFormulaToken token)
		{
			CharacterRange crToken = new CharacterRange();
			ICVFormulaToken tokenClose;
			if (token.Type == ecv_FormulaTokenType.Function)
			{
				tokenClose = GetNonWhiteSpace(_Tokens, token.Position + 1);
				if (tokenClose == token)
				{
					crToken.First = token.Start;
					crToken.Length = token.Length;
				}
				else
				{
					// A function's range covers its parenthesised arguments.
					crToken = GetTokenRange(tokenClose);
					crToken.Length = crToken.Length + (crToken.First - token.Start);
					crToken.First = token.Start;
				}
			}
			else if (token.Type == ecv_FormulaTokenType.OpenLookup || token.Type == ecv_FormulaTokenType.OpenParen)
			{
				tokenClose = GetNonWhiteSpace(_Tokens, token.Position + 1);
				if (tokenClose != token)
					tokenClose = GetClose(token, token.Type == ecv_FormulaTokenType.OpenLookup ? ecv_FormulaTokenType.CloseLookup : ecv_FormulaTokenType.CloseParen, _Tokens);
				crToken.First = token.Start;
				crToken.Length = tokenClose.End - token.Start;
			}
			else
			{
				crToken.First = token.Start;
				crToken.Length = token.Length;
			}
			return crToken;
		}

		#endregion

		#region private help functions

		/// <summary>
		/// Works through the text with the keyword list; whitespace and comments are kept apart
		/// as formatting, tagged with the index of the real token before them.
		/// </summary>
		private ArrayList Lex(string sFormula)
		{
			ecv_FormulaParserState parseState = ecv_FormulaParserState.Default;
			int iOffset = 0;
			_Tokens = new ArrayList();
			_Formatting = new ArrayList();

			while (sFormula.Length > 0)
			{
				Match match = null;
				CVFormulaKeyword keyword = null;
				foreach (CVFormulaKeyword k in _KeysInUse)
				{
					if (!k.ValidStates.Contains(parseState))
						continue;
					Match m = k.Expression.Match(sFormula);
					if (m.Success && m.Index == 0 && m.Length > 0)
					{
						match = m;
						keyword = k;
						break;
					}
				}
				CVFormulaToken token;
				if (match == null)
				{
					// treat next character as an error
					token = new CVFormulaToken(sFormula.Substring(0, 1), iOffset, 1, ecv_FormulaTokenType.Error);
					token.Position = _Tokens.Count;
					_Tokens.Add(token);
					sFormula = sFormula.Substring(1);
					iOffset++;
					continue;
				}

				string sToken = sFormula.Substring(0, match.Length);
				// Only spaces are trimmed from whitespace; newlines and tabs are kept as formatting.
				if (keyword.Token == ecv_FormulaTokenType.WhiteSpace)
					sToken = sToken.Trim(' ');
				if (sToken.Length > 0)
				{
					token = new CVFormulaToken(sToken, iOffset, sToken.Length, keyword.Token);
					token.Position = _Tokens.Count;
					if (keyword.Token == ecv_FormulaTokenType.Comment || keyword.Token == ecv_FormulaTokenType.WhiteSpace)
					{
						token.Position -= 1;
						_Formatting.Add(token);
					}
					else
					{
						_Tokens.Add(token);
					}
				}
				sFormula = sFormula.Substring(match.Length);
				iOffset += match.Length;
				if (keyword.PushState != ecv_FormulaParserState.None)
					parseState = keyword.PushState;
				else if (keyword.PopStates.Contains(parseState))
					parseState = ecv_FormulaParserState.Default;
			}
			return _Tokens;
		}

		/// <summary>
		/// Sets Depth, ArgNum and ParentFunc on each token and records bracket errors.
		/// </summary>
		private void AddExtraInfo(ArrayList tokens)
		{
			Stack parents = new Stack();
			int parentCount = 0;
			CVFormulaStackFrame frame = null;
			foreach (CVFormulaToken token in tokens)
			{
				if (frame == null)
				{
					token.ArgNum = -1;
				}
				else
				{
					token.ArgNum = frame.ArgNum;
					token.ParentFunc = frame.Token;
				}
				// Depth is the paren count before this token, so "(" gets the outer depth and ")"
				// the inner one.
				token.Depth = parentCount;
				switch (token.Type)
				{
					case ecv_FormulaTokenType.Operator:
						// A "-" with no left operand is the one-argument negation "~".
						if (token.Text == "-")
						{
							CVFormulaToken lastToken = GetPrevNonWhiteSpace(tokens, token.Position);
							if (lastToken.Type == ecv_FormulaTokenType.Operator ||
								lastToken.Type == ecv_FormulaTokenType.Comma ||
								lastToken.Type == ecv_FormulaTokenType.OpenParen)
								token.Text = "~";
						}
						break;
					case ecv_FormulaTokenType.Function:
						if (frame != null)
							parents.Push(frame);
						frame = new CVFormulaStackFrame(token, parentCount);
						break;
					case ecv_FormulaTokenType.OpenParen:
						if (frame != null && frame.ArgNum == -1)
							frame.ArgNum = 0;
						parentCount++;
						break;
					case ecv_FormulaTokenType.CloseParen:
						if (parentCount == 0)
						{
							_Errors.Add(new CVFormulaUnexpectedException(token.Position, token.Text));
						}
						else
						{
							parentCount--;
							// The frame closes at the ")" that brings the count back to the
							// function's depth.
							if (frame != null && parentCount <= frame.Depth)
								frame = parents.Count == 0 ? null : (CVFormulaStackFrame)parents.Pop();
						}
						break;
					case ecv_FormulaTokenType.Comma:
						// A comma is valid only at the current function's argument depth.
						if (frame == null || token.Depth != frame.Depth + 1)
							_Errors.Add(new CVFormulaUnexpectedException(token.Position, token.Text));
						else
							frame.ArgNum++;
						break;
					case ecv_FormulaTokenType.Error:
						_Errors.Add(new CVFormulaUnknownIdentifierException(token.Position, token.Text));
						break;
					case ecv_FormulaTokenType.Select:
						_Errors.Add(new CVFormulaNotSelectedException(token.Position, token.Text));
						break;
				}
			}
			// An unclosed call or paren is reported one past the last token.
			if (frame != null || parentCount > 0)
				_Errors.Add(new CVFormulaExpectedException(tokens.Count, ")"));
		}

		/// <summary>
		/// Spaces are dropped; newlines, tabs and comments are kept at the index of the real
		/// token before them.
		/// </summary>
		private void SaveFormatting(ICVFormula formula)
		{
			ArrayList formatting = new ArrayList();
			foreach (CVFormulaToken token in _Formatting)
			{
				if (token.Type == ecv_FormulaTokenType.WhiteSpace)
				{
					string sText = Regex.Replace(token.Text, "[ ]+", "");
					if (sText != "")
						formatting.Add(new CVFormulaFormatting(token.Position, sText));
				}
				else if (token.Type == ecv_FormulaTokenType.Comment)
				{
					formatting.Add(new CVFormulaFormatting(token.Position, token.Text));
				}
			}
			formula.Formatting = formatting;
		}

		/// <summary>
		/// Checks the number of arguments of every function call against its operator.
		/// </summary>
		private void VerifyArguments(ArrayList tokens, int iStart, int iEnd)
		{
			if (iEnd == -1)
				iEnd = tokens.Count - 1;
			CVFormulaToken token;
			// At the top level there is no enclosing function, so only nested calls are checked.
			if (iStart > 0 && iStart < tokens.Count)
			{
				CVFormulaToken parent = (CVFormulaToken)tokens[iStart];
				token = parent;
				int iArgCount = 0;
				// Every comma and the close paren at the argument depth ends one argument; "f()"
				// counts 0 because the range starts at the ")" itself.
				for (int iToken = iStart + 1; iToken <= iEnd; iToken++)
				{
					token = (CVFormulaToken)tokens[iToken];
					if ((token.Type == ecv_FormulaTokenType.Comma || token.Type == ecv_FormulaTokenType.CloseParen) && token.Depth == parent.Depth)
						iArgCount++;
				}
				CVFormula op = parent.ParentFunc == null ? null : GetOperator(parent.ParentFunc.Text);
				if (op != null)
				{
					// A negative count is a minimum; zero takes any number; otherwise exact.
					if (op.ArgumentCount < 0)
					{
						if (iArgCount < -op.ArgumentCount)
							_Errors.Add(new CVFormulaArgumentCountException(token.Position, parent.ParentFunc.Text, iArgCount, op.ArgumentCount));
					}
					else if (op.ArgumentCount > 0 && iArgCount != op.ArgumentCount)
					{
						_Errors.Add(new CVFormulaArgumentCountException(token.Position, parent.ParentFunc.Text, iArgCount, op.ArgumentCount));
					}
				}
			}
			// Check all the sub-functions; a nested call checks its own inner functions.
			for (int iToken = iStart; iToken <= iEnd && iToken < tokens.Count; iToken++)
			{
				token = (CVFormulaToken)tokens[iToken];
				if (token.Type == ecv_FormulaTokenType.Function && iToken < tokens.Count - 2 &&
					((CVFormulaToken)tokens[iToken + 1]).Type == ecv_FormulaTokenType.OpenParen)
				{
					ICVFormulaToken tokenOpen = GetNonWhiteSpace(tokens, iToken + 2);
					ICVFormulaToken tokenClose = GetClose(tokenOpen, ecv_FormulaTokenType.CloseParen, tokens);
					VerifyArguments(tokens, tokenOpen.Position, tokenClose.Position);
					iToken = tokenClose.Position;
				}
			}
		}

		/// <summary>
		/// Builds the tree for iLength tokens from iStart (-1: to the end), splitting at the
		/// lowest-priority operator outside any enclosure (the rightmost of equal ones, so
		/// operators of one priority group from the left).
		/// </summary>
		private ICVFormula CreateFormula(ArrayList tokens, int iStart, int iLength)
		{
			int iEnd;
			int iLowestPriority = 10000;
			int iTokenCount = 0;
			int iLookupToken = 0;
			CVFormula lookupOp = null;
			string sCurrentLookup = "";
			CVFormulaToken token;
			ArrayList argList;
			ICVFormula formula;

			if (iLength == -1)
			{
				iEnd = tokens.Count - 1;
			}
			else
			{
				// An empty side of a dyadic split, or an empty argument as in "f(,a)".
				if (iLength < 1)
					throw new CVFormulaArgumentExpectedException(iStart, "");
				iEnd = iStart + iLength - 1;
			}
			if (tokens.Count == 0)
				return new CVOpEmpty(_Analysis);

			// A single token is a constant, a lookup text or a variable.
			if (iEnd == iStart)
			{
				token = (CVFormulaToken)tokens[iStart];
				formula = GetFormula(token);
				formula.Position = token.Position;
				return formula;
			}

			for (int iMin = iStart; iMin <= iEnd && iTokenCount >= 0; iMin++)
			{
				token = (CVFormulaToken)tokens[iMin];
				CVFormula op = null;
				// Only operator-like tokens name operators; a constant, a lookup text or a string
				// is an operand and never a place to split.
				if (token.Type == ecv_FormulaTokenType.Operator || token.Type == ecv_FormulaTokenType.Function ||
					token.Type == ecv_FormulaTokenType.OpenParen || token.Type == ecv_FormulaTokenType.OpenLookup)
					op = GetOperator(token.Text);

				if (sCurrentLookup != "" && token.Text == sCurrentLookup &&
					(token.Type == ecv_FormulaTokenType.CloseParen || token.Type == ecv_FormulaTokenType.CloseLookup))
				{
					// found the close of the current enclosure
					iTokenCount--;
					if (iTokenCount == 0)
						sCurrentLookup = "";
				}
				else if (op != null)
				{
					if (iTokenCount == 0 && op.Priority <= iLowestPriority)
					{
						iLowestPriority = op.Priority;
						iLookupToken = iMin;
						lookupOp = op;
					}
					// Only nesting of the same kind, as in "((a))", raises the count.
					if ((op.OperatorType & ecv_OperatorType.Enclosing) == ecv_OperatorType.Enclosing)
					{
						if (sCurrentLookup == "")
						{
							sCurrentLookup = op.EndOperatorName;
							iTokenCount++;
						}
						else if (op.EndOperatorName == sCurrentLookup)
						{
							iTokenCount++;
						}
					}
				}
			}

			// No operator of any priority: two operands stand side by side.
			if (lookupOp == null)
			{
				token = (CVFormulaToken)tokens[iStart];
				throw new CVFormulaSyntaxErrorException(token.Position, token.Text);
			}

			token = (CVFormulaToken)tokens[iLookupToken];
			argList = new ArrayList();
			// Operands and Position are set on a clone, never on the table entry.
			formula = lookupOp.Clone();
			formula.Position = token.Position;

			if (lookupOp.OperatorType == ecv_OperatorType.Dyadic)
			{
				if (lookupOp.ArgumentCount == 1)
				{
					// A unary operator such as negation takes everything to its right.
					if (iLookupToken > iStart)
						throw new CVFormulaSyntaxErrorException(token.Position, token.Text);
					argList.Add(CreateFormula(tokens, iLookupToken + 1, iEnd - iLookupToken));
				}
				else
				{
					argList.Add(CreateFormula(tokens, iStart, iLookupToken - iStart));
					argList.Add(CreateFormula(tokens, iLookupToken + 1, iEnd - iLookupToken));
				}
			}
			else if ((lookupOp.OperatorType & ecv_OperatorType.Enclosing) == ecv_OperatorType.Enclosing)
			{
				argList = GetArgList(tokens, iLookupToken + 1, lookupOp.EndOperatorName);
				// Something before an enclosure that no operator split off is a syntax error.
				if (iLookupToken > iStart)
					throw new CVFormulaSyntaxErrorException(((CVFormulaToken)tokens[iStart]).Position, ((CVFormulaToken)tokens[iStart]).Text);
				CVFormulaToken tokenLast = (CVFormulaToken)tokens[iEnd];
				ICVFormulaToken tokenClose = GetClose((ICVFormulaToken)tokens[iLookupToken + 1 > iEnd ? iEnd : iLookupToken + 1], token.Type == ecv_FormulaTokenType.OpenLookup ? ecv_FormulaTokenType.CloseLookup : ecv_FormulaTokenType.CloseParen, tokens);
				if (tokenClose.Position < iEnd)
					throw new CVFormulaSyntaxErrorException(tokenClose.Position + 1, ((CVFormulaToken)tokens[tokenClose.Position + 1]).Text);
			}
			else if (lookupOp.OperatorType == ecv_OperatorType.Function)
			{
				if (iLookupToken >= iEnd)
				{
					// The argument list stays empty; another operator may have been meant.
					_Errors.Add(new CVFormulaExpectedException(formula.Position, "("));
				}
				else
				{
					CVFormulaToken tokenNext = (CVFormulaToken)tokens[iLookupToken + 1];
					if (tokenNext.Type == ecv_FormulaTokenType.OpenParen)
					{
						argList = GetArgList(tokens, iLookupToken + 2, ")");
						if (tokens.Count > iLookupToken + 2)
						{
							ICVFormulaToken tokenClose = GetClose((ICVFormulaToken)tokens[iLookupToken + 2], ecv_FormulaTokenType.CloseParen, tokens);
							// Tokens left after the call's ")" are a syntax error.
							if (tokenClose.Position < iEnd)
								throw new CVFormulaSyntaxErrorException(tokenClose.Position + 1, ((CVFormulaToken)tokens[tokenClose.Position + 1]).Text);
						}
						if (iLookupToken > iStart)
							throw new CVFormulaSyntaxErrorException(((CVFormulaToken)tokens[iStart]).Position, ((CVFormulaToken)tokens[iStart]).Text);
					}
					else
					{
						throw new CVFormulaExpectedException(tokenNext.Position, "(");
					}
				}
			}
			else
			{
				// A value (constant) beside other tokens.
				throw new CVFormulaSyntaxErrorException(token.Position, token.Text);
			}
			formula.Operands = argList;
			return formula;
		}

		/// <summary>
		/// The arguments between an opening bracket and its close, split at the commas of that
		/// level.
		/// </summary>
		private ArrayList GetArgList(ArrayList tokens, int iStart, string sListEnd)
		{
			ArrayList argList = new ArrayList();
			int iBracketCount = 0;
			int iEnd = iStart;
			string sCurrentEnclose = "";

			while (iBracketCount >= 0)
			{
				// Running out of tokens means the close was never found.
				if (iEnd >= tokens.Count)
					throw new CVFormulaExpectedException(tokens.Count, sListEnd);
				CVFormulaToken token = (CVFormulaToken)tokens[iEnd];
				CVFormula op = null;
				if (token.Type == ecv_FormulaTokenType.OpenParen || token.Type == ecv_FormulaTokenType.OpenLookup)
					op = GetOperator(token.Text);
				bool bClose = token.Type == ecv_FormulaTokenType.CloseParen || token.Type == ecv_FormulaTokenType.CloseLookup;
				if (bClose && (token.Text == sCurrentEnclose || (iBracketCount == 0 && token.Text == sListEnd)))
				{
					iBracketCount--;
					if (iBracketCount == 0)
						sCurrentEnclose = "";
				}
				else if (op != null)
				{
					if (sCurrentEnclose == "")
					{
						sCurrentEnclose = op.EndOperatorName;
						iBracketCount++;
					}
					else if (sCurrentEnclose == op.EndOperatorName)
					{
						iBracketCount++;
					}
				}
				else if (iBracketCount == 0 && token.Type == ecv_FormulaTokenType.Comma)
				{
					argList.Add(CreateFormula(tokens, iStart, iEnd - iStart));
					iStart = iEnd + 1;
				}
				iEnd++;
			}

			// "f()" yields an empty list; "f(a,)" misses its last argument.
			if (iEnd > iStart + 1)
				argList.Add(CreateFormula(tokens, iStart, iEnd - iStart - 1));
			else if (argList.Count > 0)
				throw new CVFormulaArgumentExpectedException(iStart, sListEnd);
			return argList;
		}

		private ICVFormula GetFormula(CVFormulaToken token)
		{
			switch (token.Type)
			{
				case ecv_FormulaTokenType.String:
					return new CVOpConstant(_Analysis, token.Text, token.Text.Substring(1, token.Length - 2), ecv_FormulaReturnType.String);
				case ecv_FormulaTokenType.Number:
					return new CVOpConstant(_Analysis, token.Text, Convert.ToDouble(token.Text, System.Globalization.CultureInfo.InvariantCulture), ecv_FormulaReturnType.Number);
				case ecv_FormulaTokenType.Reserved:
					return GetConstant(token.Text).Clone();
				case ecv_FormulaTokenType.Lookup:
					// The lookup text is trimmed and used as both text and value.
					return new CVOpConstant(_Analysis, token.Text.Trim(), token.Text.Trim(), ecv_FormulaReturnType.String);
				case ecv_FormulaTokenType.Operator:
				case ecv_FormulaTokenType.Comma:
				case ecv_FormulaTokenType.OpenParen:
				case ecv_FormulaTokenType.CloseParen:
				case ecv_FormulaTokenType.OpenLookup:
				case ecv_FormulaTokenType.CloseLookup:
					throw new CVFormulaArgumentExpectedException(token.Position, token.Text);
				case ecv_FormulaTokenType.Function:
					throw new CVFormulaExpectedException(token.Position, "(");
				default:
					// Anything else becomes a variable named by its text.
					return new CVOpVariable(_Analysis, token.Text);
			}
		}

		private ArrayList RemoveWhiteSpace(ArrayList tokens)
		{
			ArrayList newtokens = new ArrayList();
			foreach (CVFormulaToken token in tokens)
			{
				if (token.Type != ecv_FormulaTokenType.WhiteSpace && token.Type != ecv_FormulaTokenType.Comment)
					newtokens.Add(token);
			}
			return newtokens;
		}

		/// <summary>
		/// The first token of the type at the same depth as token, scanning from token itself;
		/// the last token if there is none.
		/// </summary>
		private ICVFormulaToken GetClose(ICVFormulaToken token, ecv_FormulaTokenType type, ArrayList tokens)
		{
			if (tokens == null)
				tokens = _Tokens;
			int iMax = tokens.Count - 1;
			if (token.Position > iMax)
				return token;
			ICVFormulaToken t = token;
			for (int iToken = token.Position; iToken <= iMax; iToken++)
			{
				t = (CVFormulaToken)tokens[iToken];
				if (t.Depth == token.Depth && t.Type == type)
					return t;
			}
			return t;
		}

		private CVFormulaToken GetNonWhiteSpace(ArrayList tokens, int iToken)
		{
			for (int iNext = iToken; iNext < tokens.Count; iNext++)
			{
				CVFormulaToken t = (CVFormulaToken)tokens[iNext];
				if (t.Type != ecv_FormulaTokenType.Comment && t.Type != ecv_FormulaTokenType.WhiteSpace)
					return t;
			}
			return (CVFormulaToken)tokens[Math.Min(iToken, tokens.Count - 1)];
		}

		/// <summary>
		/// Looks only before iToken; with nothing there, the token at iToken itself (so a leading
		/// minus is a negation).
		/// </summary>
		private CVFormulaToken GetPrevNonWhiteSpace(ArrayList tokens, int iToken)
		{
			for (int iPrev = iToken - 1; iPrev >= 0; iPrev--)
			{
				CVFormulaToken t = (CVFormulaToken)tokens[iPrev];
				if (t.Type != ecv_FormulaTokenType.Comment && t.Type != ecv_FormulaTokenType.WhiteSpace)
					return t;
			}
			return (CVFormulaToken)tokens[iToken];
		}

		#endregion
	}
}
