' Tokenizes formula text with an ordered table of regular expressions, annotates the tokens with
' nesting depth and argument positions, and builds an ICVFormula tree by splitting each token
' range at its lowest-priority operator. The operator and constant tables and the keyword regexes
' are shared by all parser instances and are filled lazily on first use. Parse runs the pipeline
' in a fixed order: Lex, AddExtraInfo, VerifyArguments, then CreateFormula. Lex and AddExtraInfo
' fill _Tokens and _Errors, which the later steps and the editor helpers GetTokenAt,
' GetArgumentRange and GetTokenRange all read. After a successful build the formula is re-lexed
' from its own formatted text, so token offsets line up with FormattedFormula.
Option Strict On
Option Explicit On 
Imports System.Text.RegularExpressions
Imports System.Drawing
Imports System.Collections.Specialized

Public Class CVFormulaParser
    Implements ICVFormulaParser

#Region "constants and static variables"

    ''' <summary>
    ''' .NET regex alternation tries alternatives left to right, so longer names sit before their
    ''' prefixes (Cosh before Cos, GetFromClosest before Get, IfThenElse before If, Log10 before
    ''' Log). Reordering them would make the shorter name win and leave the rest of the word as a
    ''' separate token.
    ''' </summary>
    Private Const _sFunction As String = "Abs|Acos|Area|Asin|Atan|Ceiling|CenterContains|ClipArea|Contains|Cosh|Cos|Count|CustomScriptS|CustomScriptB|CustomScript|Else|Exp|Floor|GetFromClosest|Get|IfThenElse|If|Intersects|IsCenterContainedIn|IsContainedIn|IsNull|IsInfinity|Length|Ln|Log10|Log|Max|Mean|Median|MinDistance|Min|OverlapArea|OverlapLength|OverlapWeightedAvg|RandG|RandI|Rand|Round|Sinh|Sin|Sqrt|StdDev|Sum|T1F0|Tanh|Tan|Then|Truncate|UserChoiceGet|UserChoice|UserInputB|UserInputS|UserInput|Var|Where|GridMin|GridMax|GridMost|GridMean|GridOverlap"
    ''' <summary>
    ''' Two-character comparisons come before their one-character prefixes so "&lt;=" and "&lt;&gt;"
    ''' lex as single tokens. "~" is the unary minus spelling that AddExtraInfo substitutes for "-".
    ''' </summary>
    Private Const _sOperator As String = "\+|\-|\*|/|\^|\<\>|\<=|\<|\>=|\>|=|And|Or|XOr|Not|~"
    ''' <summary>
    ''' Matched case-insensitively, so "TRUE" or "E" also lex as reserved words, which CreateFormula
    ''' and GetFormula resolve through the Constant table.
    ''' </summary>
    Private Const _sReserved As String = "Pi|e|True|False|Yes|No"

    Private Const _sOpenParen As String = "\("
    Private Const _sComma As String = "\,"
    ''' <summary>
    ''' Accepts "42", "3." and ".5"; a leading sign is not part of a number, so "-5" lexes as an
    ''' operator followed by a number.
    ''' </summary>
    Private Const _sNumber As String = "([0-9]+\.[0-9]*)|([0-9]*\.[0-9]+)|([0-9]+)"
    Private Const _sCloseParen As String = "\)"
    Private Const _sOpenSelect As String = "\{"
    Private Const _sCloseSelect As String = "[^a-zA-Z]"
    ''' <summary>
    ''' A brace followed by letters, with optional closing braces, e.g. "{abc}"; AddExtraInfo
    ''' reports every such token as an error.
    ''' </summary>
    Private Const _sSelect As String = "\{[a-zA-Z]+[\}]*"
    Private Const _sOpenLookup As String = "\["
    Private Const _sCloseLookup As String = "\]"
    Private Const _sLookupOp As String = "\:"
    ''' <summary>
    ''' Any run of characters other than "]", so the whole text inside a lookup bracket becomes one
    ''' token, which GetFormula trims into a string constant.
    ''' </summary>
    Private Const _sLookup As String = "[^\]]+"
    ''' <summary>
    ''' A double-quoted string in which a doubled quote stays inside the token, so "a""b" lexes as
    ''' one token rather than two strings.
    ''' </summary>
    Private Const _sString As String = "\""(\""\""|[^\""])*\"""
    Private Const _sOpenComment As String = "'"
    ''' <summary>
    ''' From an apostrophe to the end of the line; Lex moves comments into the formatting list
    ''' rather than the token list.
    ''' </summary>
    Private Const _sComment As String = "\'[^\n]*"
    Private Const _sCloseComment As String = "\n"
    ''' <summary>
    ''' Catch-all for a word that no earlier keyword matched at the current position; AddExtraInfo
    ''' turns every such token into an unknown-identifier error.
    ''' </summary>
    Private Const _sError As String = "[a-zA-Z][a-zA-Z0-9]*"
    ''' <summary>
    ''' Spaces, tabs and newlines; Parse strips carriage returns beforehand, so CRLF text reduces to
    ''' newlines here.
    ''' </summary>
    Private Const _sWhiteSpace As String = "[ \n\t]+"

    ''' <summary>
    ''' Compiled once by MakeKeywords and shared by every instance; all use IgnoreCase.
    ''' </summary>
    Private Shared _rgxFunction As Regex
    Private Shared _rgxOperator As Regex
    Private Shared _rgxReserved As Regex
    Private Shared _rgxOpenParen As Regex
    Private Shared _rgxCloseParen As Regex
    Private Shared _rgxOpenSelect As Regex
    Private Shared _rgxCloseSelect As Regex
    Private Shared _rgxSelect As Regex
    Private Shared _rgxOpenLookup As Regex
    Private Shared _rgxCloseLookup As Regex
    Private Shared _rgxLookupOp As Regex
    Private Shared _rgxLookup As Regex
    Private Shared _rgxString As Regex
    Private Shared _rgxOpenComment As Regex
    Private Shared _rgxCloseComment As Regex
    Private Shared _rgxComment As Regex
    Private Shared _rgxError As Regex
    Private Shared _rgxComma As Regex
    Private Shared _rgxWhiteSpace As Regex
    Private Shared _rgxNumber As Regex

    ''' <summary>
    ''' Ordered list of CVFormulaKeyword entries that Lex tries in sequence; Nothing until the first
    ''' instance is constructed.
    ''' </summary>
    Private Shared _Keys As ArrayList
    ''' <summary>
    ''' Keyed by the lowercase operator name, so every lookup through Operator is case-insensitive;
    ''' an empty table is the signal for lazy initialization.
    ''' </summary>
    Private Shared _Operators As ListDictionary = New ListDictionary
    ''' <summary>
    ''' Keyed by the lowercase constant name, e.g. "pi" and "true".
    ''' </summary>
    Private Shared _Constants As ListDictionary = New ListDictionary


#End Region
#Region "static constructors and operator/constant table initializer"

    ''' <summary>
    ''' The boolean constants are stored as 1 and 0 with a Boolean return type; Yes and No are
    ''' aliases of True and False.
    ''' </summary>
    Private Shared Sub AddConstants()
        AddConstant("True", 1, ecv_FormulaReturnType.Boolean)
        AddConstant("False", 0, ecv_FormulaReturnType.Boolean)
        AddConstant("Pi", Math.PI, ecv_FormulaReturnType.Number)
        AddConstant("e", Math.E, ecv_FormulaReturnType.Number)
        AddConstant("Yes", 1, ecv_FormulaReturnType.Boolean)
        AddConstant("No", 0, ecv_FormulaReturnType.Boolean)
    End Sub

    ''' <summary>
    ''' Assigning through the indexer replaces any existing entry with the same lowercase name
    ''' instead of adding a duplicate.
    ''' </summary>
    Public Shared Sub AddConstant(ByVal sName As String, ByVal Value As Object, ByVal type As ecv_FormulaReturnType)
        _Constants(sName.ToLower) = New CVOpConstant(sName, Value, type)
    End Sub

    ''' <summary>
    ''' The getter fills both tables on first use. It returns Nothing for an unknown name because
    ''' the ListDictionary indexer returns Nothing for a missing key; CreateFormula relies on that
    ''' to tell constants from other tokens.
    ''' </summary>
    Public Shared Property Constant(ByVal sName As String) As CVFormula
        Get
            If _Constants.Count = 0 Then
                AddOperators()
                AddConstants()
            End If
            Return DirectCast(_Constants(sName.ToLower), CVFormula)
        End Get
        Set(ByVal Value As CVFormula)
            _Constants(sName.ToLower) = Value
        End Set
    End Property

    ''' <summary>
    ''' Each entry is keyed by its OperatorName, so two operators reporting the same name would
    ''' leave only the later one registered.
    ''' </summary>
    Private Shared Sub AddOperators()
        AddOperator(New CVOpMinDistance)
        AddOperator(New CVOpContains)
        AddOperator(New CVOpIntersects)
        AddOperator(New CVOpIsContainedIn)
        AddOperator(New CVOpCenterContains)
        AddOperator(New CVOpIsCenterContainedIn)
        AddOperator(New CVOpOverlapArea)
        AddOperator(New CVOpOverlapLength)
        AddOperator(New CVOpOverlapWeightedAvg)
        AddOperator(New CVOpGet)
        AddOperator(New CVOpGetFromClosest)
        AddOperator(New CVOpClipArea)
        AddOperator(New CVOpArea)
        AddOperator(New CVOpLength)
        AddOperator(New CVOpGridMax)
        AddOperator(New CVOpGridMin)
        AddOperator(New CVOpGridMean)
        AddOperator(New CVOpGridMost)
        AddOperator(New CVOpGridOverlap)
        AddOperator(New CVOpParen)
        AddOperator(New CVOpThen)
        AddOperator(New CVOpWhere)
        AddOperator(New CVOpElse)
        AddOperator(New CVOpNegation)
        AddOperator(New CVOpAdd)
        AddOperator(New CVOpSubtract)
        AddOperator(New CVOpMultiply)
        AddOperator(New CVOpDivide)
        AddOperator(New CVOpPower)
        AddOperator(New CVOpSqrt)
        AddOperator(New CVOpExp)
        AddOperator(New CVOpLog)
        AddOperator(New CVOpLog10)
        AddOperator(New CVOpLn)
        AddOperator(New CVOpFloor)
        AddOperator(New CVOpCeiling)
        AddOperator(New CVOpTruncate)
        AddOperator(New CVOpRound)
        AddOperator(New CVOpAbs)
        AddOperator(New CVOpIsNull)
        AddOperator(New CVOpIsInfinity)
        AddOperator(New CVOpSin)
        AddOperator(New CVOpCos)
        AddOperator(New CVOpTan)
        AddOperator(New CVOpSinh)
        AddOperator(New CVOpCosh)
        AddOperator(New CVOpTanh)
        AddOperator(New CVOpAsin)
        AddOperator(New CVOpAcos)
        AddOperator(New CVOpAtan)
        AddOperator(New CVOpCount)
        AddOperator(New CVOpLookup)
        AddOperator(New CVOpColon)
        AddOperator(New CVOpIf)
        AddOperator(New CVOpIIf)
        AddOperator(New CVOpAnd)
        AddOperator(New CVOpOr)
        AddOperator(New CVOpXOr)
        AddOperator(New CVOpNot)
        AddOperator(New CVOpT1F0)
        AddOperator(New CVOpEqual)
        AddOperator(New CVOpNotEqual)
        AddOperator(New CVOpGreater)
        AddOperator(New CVOpGreaterEqual)
        AddOperator(New CVOpLess)
        AddOperator(New CVOpLessEqual)
        AddOperator(New CVOpSum)
        AddOperator(New CVOpMean)
        AddOperator(New CVOpMedian)
        AddOperator(New CVOpMin)
        AddOperator(New CVOpMax)
        AddOperator(New CVOpRand)
        AddOperator(New CVOpRandI)
        AddOperator(New CVOpRandG)
        AddOperator(New CVOpVariance)
        AddOperator(New CVOpStdDev)
        AddOperator(New CVOpUserChoice)
        AddOperator(New CVOpUserChoiceGet)
        AddOperator(New CVOpUserInput)
        AddOperator(New CVOpUserInputS)
        AddOperator(New CVOpUserInputB)
        AddOperator(New CVOpCustomScript)
        AddOperator(New CVOpCustomScriptS)
        AddOperator(New CVOpCustomScriptB)
    End Sub

    ''' <summary>
    ''' Public, so other code can add or replace an operator after the built-in set is loaded; the
    ''' replacement is seen by all parser instances.
    ''' </summary>
    Public Shared Sub AddOperator(ByVal op As CVFormula)
        _Operators(op.OperatorName.ToLower) = op
    End Sub

    ''' <summary>
    ''' Like Constant, this fills both tables on first use and returns Nothing for a name with no
    ''' entry; CreateFormula and GetArgList call it for every token text, not just operator tokens.
    ''' </summary>
    Public Shared Property [Operator](ByVal sOperator As String) As CVFormula
        Get
            If _Operators.Count = 0 Then
                AddOperators()
                AddConstants()
            End If
            Return DirectCast(_Operators(sOperator.ToLower), CVFormula)
        End Get
        Set(ByVal Value As CVFormula)
            _Operators(sOperator.ToLower) = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns a new list, so callers may change it without touching the shared table.
    ''' </summary>
    Public Shared Function GetOperators(ByVal type As ecv_OperatorType) As ArrayList
        Dim op As CVFormula
        Dim operators As New ArrayList
        If _Operators.Count = 0 Then
            AddOperators()
            AddConstants()
        End If
        With _Operators.GetEnumerator
            Do While .MoveNext
                op = DirectCast(.Value, CVFormula)
                ' An operator is kept only if it has every bit of the requested type, e.g. asking
                ' for Enclosing keeps any operator whose type includes the Enclosing bit alongside
                ' other bits; passing zero keeps all of them.
                If (op.OperatorType And type) = type Then
                    operators.Add(op)
                End If
            Loop
        End With
        Return operators
    End Function

    ''' <summary>
    ''' Builds the regexes and the keyword list that Lex walks. The order of the _Keys entries sets
    ''' the precedence between patterns.
    ''' </summary>
    Private Shared Sub MakeKeywords()
        _rgxFunction = New Regex(_sFunction, CType(RegexOptions.Compiled Or RegexOptions.IgnoreCase, RegexOptions))
        _rgxOperator = New Regex(_sOperator, CType(RegexOptions.Compiled Or RegexOptions.IgnoreCase, RegexOptions))
        _rgxReserved = New Regex(_sReserved, CType(RegexOptions.Compiled Or RegexOptions.IgnoreCase, RegexOptions))
        _rgxOpenParen = New Regex(_sOpenParen, CType(RegexOptions.Compiled Or RegexOptions.IgnoreCase, RegexOptions))
        _rgxCloseParen = New Regex(_sCloseParen, CType(RegexOptions.Compiled Or RegexOptions.IgnoreCase, RegexOptions))
        _rgxOpenSelect = New Regex(_sOpenSelect, CType(RegexOptions.Compiled Or RegexOptions.IgnoreCase, RegexOptions))
        _rgxCloseSelect = New Regex(_sCloseSelect, CType(RegexOptions.Compiled Or RegexOptions.IgnoreCase, RegexOptions))
        _rgxSelect = New Regex(_sSelect, CType(RegexOptions.Compiled Or RegexOptions.IgnoreCase, RegexOptions))
        _rgxOpenLookup = New Regex(_sOpenLookup, CType(RegexOptions.Compiled Or RegexOptions.IgnoreCase, RegexOptions))
        _rgxCloseLookup = New Regex(_sCloseLookup, CType(RegexOptions.Compiled Or RegexOptions.IgnoreCase, RegexOptions))
        _rgxLookupOp = New Regex(_sLookupOp, CType(RegexOptions.Compiled Or RegexOptions.IgnoreCase, RegexOptions))
        _rgxLookup = New Regex(_sLookup, CType(RegexOptions.Compiled Or RegexOptions.IgnoreCase, RegexOptions))
        _rgxString = New Regex(_sString, CType(RegexOptions.Compiled Or RegexOptions.IgnoreCase, RegexOptions))
        _rgxOpenComment = New Regex(_sOpenComment, CType(RegexOptions.Compiled Or RegexOptions.IgnoreCase, RegexOptions))
        _rgxCloseComment = New Regex(_sCloseComment, CType(RegexOptions.Compiled Or RegexOptions.IgnoreCase, RegexOptions))
        _rgxComment = New Regex(_sComment, CType(RegexOptions.Compiled Or RegexOptions.IgnoreCase, RegexOptions))
        _rgxError = New Regex(_sError, CType(RegexOptions.Compiled Or RegexOptions.IgnoreCase, RegexOptions))
        _rgxComma = New Regex(_sComma, CType(RegexOptions.Compiled Or RegexOptions.IgnoreCase, RegexOptions))
        _rgxNumber = New Regex(_sNumber, CType(RegexOptions.Compiled Or RegexOptions.IgnoreCase, RegexOptions))
        _rgxWhiteSpace = New Regex(_sWhiteSpace, CType(RegexOptions.Compiled Or RegexOptions.IgnoreCase, RegexOptions))

        ' Lex takes the first entry whose pattern matches at the start of the remaining text, even
        ' when a later entry would match more characters. Functions are therefore tried before
        ' operators and reserved words, and the catch-all error pattern goes last.
        _Keys = ArrayList.Synchronized(New ArrayList())
        With _Keys
            SyncLock .SyncRoot
                .Add(New CVFormulaKeyword(_rgxFunction, ecv_FormulaTokenType.Function, ecv_FormulaParserState.Default, ecv_FormulaParserState.None, ecv_FormulaParserState.None))
                .Add(New CVFormulaKeyword(_rgxOperator, ecv_FormulaTokenType.Operator, ecv_FormulaParserState.Default, ecv_FormulaParserState.None, ecv_FormulaParserState.None))
                .Add(New CVFormulaKeyword(_rgxReserved, ecv_FormulaTokenType.Reserved, ecv_FormulaParserState.Default, ecv_FormulaParserState.None, ecv_FormulaParserState.None))
                .Add(New CVFormulaKeyword(_rgxNumber, ecv_FormulaTokenType.Number, ecv_FormulaParserState.Default, ecv_FormulaParserState.None, ecv_FormulaParserState.None))
                .Add(New CVFormulaKeyword(_rgxOpenParen, ecv_FormulaTokenType.OpenParen, ecv_FormulaParserState.Default, ecv_FormulaParserState.None, ecv_FormulaParserState.None))
                .Add(New CVFormulaKeyword(_rgxCloseParen, ecv_FormulaTokenType.CloseParen, ecv_FormulaParserState.Default, ecv_FormulaParserState.None, ecv_FormulaParserState.None))
                .Add(New CVFormulaKeyword(_rgxSelect, ecv_FormulaTokenType.Select, ecv_FormulaParserState.Default, ecv_FormulaParserState.None, ecv_FormulaParserState.None))
                ' The entries for "[", its contents and "]" carry BeginLookup or Lookup parser
                ' states, while all the other entries are tied to Default. The parser state is
                ' what lets bracket contents lex as one lookup token instead of as functions,
                ' numbers or operators.
                .Add(New CVFormulaKeyword(_rgxOpenLookup, ecv_FormulaTokenType.OpenLookup, ecv_FormulaParserState.Default, ecv_FormulaParserState.BeginLookup, ecv_FormulaParserState.None))
                .Add(New CVFormulaKeyword(_rgxLookup, ecv_FormulaTokenType.Lookup, ecv_FormulaParserState.BeginLookup, ecv_FormulaParserState.Lookup, ecv_FormulaParserState.BeginLookup))
                .Add(New CVFormulaKeyword(_rgxCloseLookup, ecv_FormulaTokenType.CloseLookup, ecv_FormulaParserState.BeginLookup, ecv_FormulaParserState.Lookup, ecv_FormulaParserState.None, ecv_FormulaParserState.BeginLookup, ecv_FormulaParserState.Lookup))
                .Add(New CVFormulaKeyword(_rgxString, ecv_FormulaTokenType.String, ecv_FormulaParserState.Default, ecv_FormulaParserState.None, ecv_FormulaParserState.None))
                .Add(New CVFormulaKeyword(_rgxComment, ecv_FormulaTokenType.Comment, ecv_FormulaParserState.Default, ecv_FormulaParserState.None, ecv_FormulaParserState.None))
                .Add(New CVFormulaKeyword(_rgxComma, ecv_FormulaTokenType.Comma, ecv_FormulaParserState.Default, ecv_FormulaParserState.None, ecv_FormulaParserState.None))
                .Add(New CVFormulaKeyword(_rgxWhiteSpace, ecv_FormulaTokenType.WhiteSpace, ecv_FormulaParserState.Default, ecv_FormulaParserState.None, ecv_FormulaParserState.None))
                ' Must stay last: its pattern matches any word, so placed earlier it would hide
                ' functions, operators and reserved words.
                .Add(New CVFormulaKeyword(_rgxError, ecv_FormulaTokenType.Error, ecv_FormulaParserState.Default, ecv_FormulaParserState.None, ecv_FormulaParserState.None))
            End SyncLock
        End With
    End Sub

#End Region
#Region "public properties"

    ''' <summary>
    ''' True only after the most recent Parse finished with no errors; the Formula getter can also
    ''' clear it.
    ''' </summary>
    Public ReadOnly Property Success() As Boolean Implements ICVFormulaParser.Success
        Get
            Return _bSuccess
        End Get
    End Property

    ''' <summary>
    ''' Holds only real tokens; whitespace and comments go to _Formatting instead.
    ''' </summary>
    Public ReadOnly Property Tokens() As ArrayList Implements ICVFormulaParser.Tokens
        Get
            Return _Tokens
        End Get
    End Property

    Public ReadOnly Property Errors() As ArrayList Implements ICVFormulaParser.Errors
        Get
            Return _Errors
        End Get
    End Property

    ''' <summary>
    ''' Builds the tree on first access when Parse ran with bCreateFormula False or hit errors. If
    ''' any error is recorded, an empty formula is returned and Success becomes False.
    ''' </summary>
    Public ReadOnly Property Formula() As ICVFormula Implements ICVFormulaParser.Formula
        Get
            If Not _bFormulaCreated Then
                _Formula = CreateFormula(RemoveWhiteSpace(_Tokens), 0)
                If _Errors.Count > 0 Then
                    _Formula = New CVOpEmpty
                    _bSuccess = False
                End If
            End If
            Return _Formula
        End Get
    End Property

    ''' <summary>
    ''' After a successful Parse this is the formula's own FormattedString rather than the text the
    ''' caller passed in.
    ''' </summary>
    Public ReadOnly Property FormattedFormula() As String Implements ICVFormulaParser.FormattedFormula
        Get
            Return _sFormula
        End Get
    End Property

#End Region
#Region "public constructors and methods"

    ''' <summary>
    ''' Shared state is built on first construction; the keyword list and the operator tables are
    ''' each checked separately.
    ''' </summary>
    Public Sub New()
        If _Keys Is Nothing Then MakeKeywords()
        If _Operators.Count = 0 Then
            AddOperators()
            AddConstants()
        End If
    End Sub

    ''' <summary>
    ''' Parses immediately, so Success, Tokens and Errors are ready when the constructor returns.
    ''' </summary>
    Public Sub New(ByVal sFormula As String)
        Me.New()
        Me.Parse(sFormula)
    End Sub

    ''' <summary>
    ''' Throws the first recorded error instead of returning an empty formula, so callers get either
    ''' a usable tree or an exception.
    ''' </summary>
    Public Shared Function ParseFormula(ByVal sFormula As String) As ICVFormula
        Dim parser As New CVFormulaParser(sFormula)
        If parser.Success Then
            Return parser.Formula
        Else
            Throw DirectCast(parser.Errors.Item(0), CVFormulaException)
        End If
    End Function

    ''' <summary>
    ''' Every call resets the error list and the token list, so one parser instance can be reused
    ''' for many formulas.
    ''' </summary>
    Public Function Parse(ByVal sFormula As String, Optional ByVal bCreateFormula As Boolean = True) As ICVFormula Implements ICVFormulaParser.Parse
        _bSuccess = False
        ' Carriage returns are removed so that line breaks become single newline characters before
        ' any token offsets are recorded.
        sFormula = sFormula.Replace(vbCr, "")
        _sFormula = sFormula
        _Errors.Clear()
        Lex(_sFormula)
        AddExtraInfo(_Tokens)
        VerifyArguments(_Tokens)
        ' Starts from an empty formula, so a failed or skipped build still returns a non-null
        ' result.
        _Formula = New CVOpEmpty
        _bFormulaCreated = False

        ' Errors from lexing, bracket matching or argument counting stop the build, because
        ' CreateFormula expects balanced and counted input.
        If _Errors.Count = 0 Then
            ' When bCreateFormula is False, _bFormulaCreated stays False and the Formula property
            ' builds the tree on first access.
            If bCreateFormula Then
                Try
                    _Formula = CreateFormula(_Tokens, 0)
                Catch exp As CVFormulaException
                    _Errors.Add(exp)
                End Try
                If _Errors.Count = 0 Then
                    ' Attaches the newlines, tabs and comments collected by Lex to the tree, so
                    ' that FormattedString can reproduce them.
                    SaveFormatting(_Formula)
                    ' Need to strip out whitespace in the formatted formula, so that the positions are recorded correctly.
                    _sFormula = _Formula.FormattedString
                    ' The second pass lexes the formatted string again; AddExtraInfo has to rerun
                    ' too, because depth and argument data are stored on the token objects, and
                    ' Lex creates new ones.
                    Lex(_sFormula)
                    AddExtraInfo(_Tokens)
                    _Formula = CreateFormula(RemoveWhiteSpace(_Tokens), 0)
                    SaveFormatting(_Formula)
                    _bFormulaCreated = True
                End If
            End If
        End If
        ' Errors added by CreateFormula without throwing (such as a function with no following
        ' parenthesis) also keep Success False here.
        If _Errors.Count = 0 Then _bSuccess = True
        Return _Formula
    End Function

    ''' <summary>
    ''' Finds the token under a character offset. An empty token list gives a zero-length Unknown
    ''' token, an offset past the text gives the last token, and a negative offset gives the first.
    ''' </summary>
    Public Function GetTokenAt(ByVal iOffset As Integer) As ICVFormulaToken Implements ICVFormulaParser.GetTokenAt
        If _Tokens.Count = 0 Then
            Return New CVFormulaToken("", 0, 0, ecv_FormulaTokenType.Unknown)
        End If
        If iOffset > _sFormula.Length Then
            Return DirectCast(_Tokens(_Tokens.Count - 1), CVFormulaToken)
        End If
        If iOffset < 0 Then
            Return DirectCast(_Tokens(0), CVFormulaToken)
        End If
        With _Tokens.GetEnumerator
            Do While .MoveNext
                Dim token As CVFormulaToken = DirectCast(.Current, CVFormulaToken)
                ' Tokens are in text order, so the first token that starts after the offset or
                ' ends at or after it is the one under or just after the caret.
                If token.Start > iOffset OrElse token.End >= iOffset Then
                    Return token
                End If
            Loop
        End With
        Return DirectCast(_Tokens(_Tokens.Count - 1), CVFormulaToken)
    End Function

    ''' <summary>
    ''' Returns the text range of one argument of the function that encloses the token at iOffset,
    ''' using the argument number stored by AddExtraInfo unless one is passed. For "Max(a,b)"
    ''' (tokens Max, (, a, ",", b, ) at indices 0 to 5) argument 0 runs from a.Start to a.End.
    ''' Argument 1 starts at the comma's Start and ends at b.End, because the first scan stops on
    ''' the separating comma.
    ''' </summary>
    Public Function GetArgumentRange(ByVal iOffset As Integer, Optional ByVal iArgNum As Integer = -1) As CharacterRange Implements ICVFormulaParser.GetArgumentRange
        Dim crArgument As New CharacterRange(0, 0)
        Dim iCommaCount As Integer
        Dim token As ICVFormulaToken = GetTokenAt(iOffset)
        If iArgNum = -1 Then iArgNum = token.RealArgNum
        Dim funcToken As ICVFormulaToken = token.RealParentFunc
        ' A token whose parent function is itself is not inside any argument, so an empty range is
        ' returned.
        If token Is funcToken Then Return crArgument ' Not an argument
        Try
            Dim iToken As Integer
            Dim itoken1 As ICVFormulaToken

            ' Skips forward from the function token to its opening parenthesis; the arguments
            ' start just after it.
            iToken = funcToken.Position + 1
            While iToken < _Tokens.Count AndAlso DirectCast(_Tokens(iToken), CVFormulaToken).Type <> ecv_FormulaTokenType.OpenParen
                iToken = iToken + 1
            End While
            iToken = iToken + 1
            ' Counts only commas one paren level below the function, so commas inside nested calls
            ' do not advance the argument number.
            While iToken < _Tokens.Count AndAlso iCommaCount < iArgNum
                itoken1 = DirectCast(_Tokens(iToken), CVFormulaToken)
                If itoken1.Type = ecv_FormulaTokenType.Comma AndAlso itoken1.Depth = funcToken.Depth + 1 Then iCommaCount = iCommaCount + 1
                If iCommaCount < iArgNum Then iToken = iToken + 1
            End While
            If iToken < _Tokens.Count Then
                itoken1 = DirectCast(_Tokens(iToken), CVFormulaToken)
                crArgument.First = itoken1.Start
            End If

            iToken = iToken + 1
            ' Scans to the comma or closing parenthesis that ends the argument and then steps back
            ' one token, so the range ends at the argument's last token rather than at the
            ' delimiter.
            While iToken < _Tokens.Count AndAlso iCommaCount = iArgNum
                itoken1 = DirectCast(_Tokens(iToken), CVFormulaToken)
                If itoken1.Type = ecv_FormulaTokenType.Comma OrElse itoken1.Type = ecv_FormulaTokenType.CloseParen Then
                    If itoken1.Depth = funcToken.Depth + 1 Then
                        iCommaCount = iCommaCount + 1
                        ' Stepping back and then leaving the loop, since the count no longer
                        ' equals iArgNum, leaves iToken on the argument's last token.
                        iToken = iToken - 1
                    End If
                End If
                If iCommaCount = iArgNum Then iToken = iToken + 1
            End While
            If iToken < _Tokens.Count Then
                itoken1 = DirectCast(_Tokens(iToken), CVFormulaToken)
                crArgument.Length = itoken1.End - crArgument.First
            Else
                ' When the scan ran off the end, the last token examined in the loop still sets
                ' the end of the range.
                If crArgument.First > 0 Then
                    crArgument.Length = itoken1.End - crArgument.First
                End If
            End If
        Catch exp As Exception
            ' if a problem happens below, I'd bet that this function was called without 
            ' sync'ing the non-GUI thread, at which point all bets are off.  Trap for now.
        End Try
        Return crArgument

    End Function

    ''' <summary>
    ''' Widens a token's range to cover its whole construct. A function covers its name through the
    ''' matching ")", "[" covers through its "]", and "(" covers through its ")". Any other token
    ''' gives its own span.
    ''' </summary>
    Public Function GetTokenRange(ByVal token As ICVFormulaToken) As CharacterRange Implements ICVFormulaParser.GetTokenRange
        Dim crToken As New CharacterRange()
        Dim tokenClose As ICVFormulaToken
        If token.Type = ecv_FormulaTokenType.Function Then
            ' If the function is the last token, GetNonWhiteSpace falls back to the token itself,
            ' and the identity test below returns just the name.
            tokenClose = GetNonWhiteSpace(_Tokens, token.Position + 1)
            If tokenClose Is token Then
                crToken.First = token.Start
                crToken.Length = token.Length
            Else
                crToken = GetTokenRange(tokenClose)
                crToken.Length = crToken.Length + (crToken.First - token.Start)
                crToken.First = token.Start
            End If
        ElseIf token.Type = ecv_FormulaTokenType.OpenLookup Then
            tokenClose = GetNonWhiteSpace(_Tokens, token.Position + 1)
            If tokenClose IsNot token Then
                ' AddExtraInfo counts only parentheses as depth, so "[" and its "]" share a depth,
                ' and GetClose can start from "[" itself.
                tokenClose = GetClose(token, ecv_FormulaTokenType.CloseLookup)
            End If
            crToken.First = token.Start
            crToken.Length = tokenClose.End - token.Start
        ElseIf token.Type = ecv_FormulaTokenType.OpenParen Then
            tokenClose = GetNonWhiteSpace(_Tokens, token.Position + 1)
            If tokenClose IsNot token Then
                ' A ")" is recorded one level deeper than its "(" (depth is assigned before the
                ' counter drops), so the search starts from the first token inside the
                ' parentheses, which has that deeper depth.
                tokenClose = GetClose(tokenClose, ecv_FormulaTokenType.CloseParen)
            End If
            crToken.First = token.Start
            crToken.Length = tokenClose.End - token.Start
        Else
            crToken.First = token.Start
            crToken.Length = token.Length
        End If
        Return crToken
    End Function

#End Region
#Region "private help functions"

    'Lex will work it's way thru the text, currently using a regex for each construct.  We will have to see what the
    'performance looks like where we are traversing the entire list for each token.  If it is necessary, we can separate
    'out the regex for things that you begin with, close with, separate by, and allow embedded.
    Private Function Lex(ByVal sFormula As String) As ArrayList
        ' Offsets count characters in the original text, including trimmed spaces and tokens that
        ' go into the formatting list, so Start always indexes into sFormula.
        Dim parseState As ecv_FormulaParserState
        Dim iOffset As Integer
        Dim keyword As CVFormulaKeyword
        Dim results As MatchCollection
        Dim match As Match
        Dim sToken As String
        Dim token As CVFormulaToken
        Dim formatTokens As ArrayList
        _Tokens = New ArrayList
        _Formatting = New ArrayList
        formatTokens = _Formatting
        With _Tokens
            parseState = ecv_FormulaParserState.Default
            ' The keyword list is a synchronized ArrayList, and iterating it needs its SyncRoot
            ' held for the whole walk.
            SyncLock _Keys.SyncRoot
                ' Check each expression
                Do While sFormula.Length > 0
                    match = Nothing
                    ' Only keywords valid in the current parser state are tried; the first one
                    ' with a match at index 0 ends the search.
                    For Each keyword In _Keys
                        If keyword.ValidStates.Contains(parseState) Then
                            match = Nothing
                            ' The patterns are not anchored, so Matches can return hits further
                            ' along the text; only a match at index 0 counts.
                            results = keyword.Expression.Matches(sFormula)

                            For Each match In results
                                If match.Success AndAlso match.Index = 0 Then
                                    Exit For
                                End If
                            Next
                            If match IsNot Nothing AndAlso match.Success AndAlso match.Index = 0 Then
                                Exit For
                            End If
                        End If
                    Next
                    ' A character that no keyword matches at the current position becomes a
                    ' one-character Error token, and lexing continues with the next character
                    ' instead of stopping.
                    If match Is Nothing OrElse Not match.Success OrElse match.Index <> 0 Then
                        'treat next character as an error
                        token = New CVFormulaToken(sFormula.Substring(0, 1), iOffset, 1, ecv_FormulaTokenType.Error)
                        token.Position = .Count
                        .Add(token)
                        sFormula = sFormula.Substring(1)
                        iOffset = iOffset + 1
                    Else
                        sToken = sFormula.Substring(0, match.Length)
                        'the white space token is dropped from the token list, but
                        'is saved separately so that the user-entered formatting
                        'can be maintained.
                        If keyword.Token = ecv_FormulaTokenType.WhiteSpace Then
                            ' Only spaces are trimmed, so a run of pure spaces disappears entirely
                            ' and any remaining newlines or tabs are kept as formatting.
                            While sToken.StartsWith(" ")
                                sToken = sToken.Substring(1)
                            End While
                            While sToken.EndsWith(" ")
                                sToken = sToken.Substring(0, sToken.Length - 1)
                            End While
                        End If
                        If sToken.Length > 0 Then
                            token = New CVFormulaToken(sToken, iOffset, sToken.Length, keyword.Token)
                            token.Position = .Count
                            Select Case keyword.Token
                                Case ecv_FormulaTokenType.Comment, ecv_FormulaTokenType.WhiteSpace
                                    ' Formatting tokens take the index of the preceding real token
                                    ' (-1 at the start of the text), which SaveFormatting stores
                                    ' as their anchor.
                                    token.Position -= 1
                                    formatTokens.Add(token)
                                Case Else
                                    .Add(token)
                            End Select
                        End If
                        sFormula = sFormula.Substring(match.Length)
                        iOffset = iOffset + match.Length
                        ' A keyword with a push state switches the lexer into that state;
                        ' otherwise, a keyword listing the current state among its pop states
                        ' returns the lexer to Default.
                        If keyword.PushState <> ecv_FormulaParserState.None Then
                            parseState = keyword.PushState
                        ElseIf keyword.PopStates.Contains(parseState) Then
                            parseState = ecv_FormulaParserState.Default
                        End If
                    End If
                Loop
            End SyncLock
        End With

        Return _Tokens
    End Function

    ''' <summary>
    ''' Collapses each run of spaces in a whitespace token to a single space; other characters in
    ''' the token are left as they are.
    ''' </summary>
    Private Sub RemoveExtraSpaces(ByVal tokens As ArrayList)
        Dim spaceExp As Regex = New Regex("[ ]+")
        Dim sText As String
        Dim token As CVFormulaToken
        With tokens.GetEnumerator
            While .MoveNext
                token = CType(.Current, CVFormulaToken)
                If token.Type = ecv_FormulaTokenType.WhiteSpace Then
                    sText = token.Text
                    sText = spaceExp.Replace(sText, " ")
                    token.Text = sText
                End If
            End While
        End With
    End Sub

    ''' <summary>
    ''' Walks the tokens once, stamping each with its paren depth, its enclosing function and its
    ''' argument number, and records bracket, comma, unknown-identifier and brace-selection errors.
    ''' Each function gets a stack frame; an enclosing function's frame is pushed while the inner
    ''' one is active and popped when the inner call's parentheses close.
    ''' </summary>
    Private Sub AddExtraInfo(ByVal tokens As ArrayList)
        Dim parents As New System.Collections.Stack
        Dim parentCount As Integer
        Dim token, lastToken As CVFormulaToken
        Dim frame As CVFormulaStackFrame
        Dim stackFrame As CVFormulaStackFrame
        With tokens.GetEnumerator
            While .MoveNext
                token = CType(.Current, CVFormulaToken)
                If frame Is Nothing Then
                    token.ArgNum = -1
                Else
                    token.ArgNum = frame.ArgNum
                    token.ParentFunc = frame.Token
                End If
                ' Depth is the number of open parentheses before this token is handled, so in
                ' "Max(a)" the "(" has depth 0, while a and ")" have depth 1.
                token.Depth = parentCount
                Select Case token.Type
                    Case ecv_FormulaTokenType.Operator
                        ' if '-' is opertor as unary operator, change it
                        If token.Text = "-" Then
                            ' A minus sign after an operator, a comma or "(" has no left operand
                            ' and becomes "~". A leading "-" also qualifies, because
                            ' GetPrevNonWhiteSpace returns the minus token itself when nothing
                            ' precedes it.
                            lastToken = GetPrevNonWhiteSpace(tokens, token.Position)
                            Select Case lastToken.Type
                                Case ecv_FormulaTokenType.Operator, ecv_FormulaTokenType.Comma, ecv_FormulaTokenType.OpenParen
                                    token.Text = "~"
                            End Select
                        End If

                    Case ecv_FormulaTokenType.Function
                        ' The frame remembers the paren depth at the function name; the function's
                        ' call ends when the count drops back to that depth.
                        stackFrame = New CVFormulaStackFrame(token, parentCount)

                        If Not frame Is Nothing Then
                            parents.Push(frame)
                        End If
                        frame = stackFrame
                    Case ecv_FormulaTokenType.OpenParen
                        If Not frame Is Nothing Then
                            ' Only the first parenthesis after a function starts argument 0;
                            ' grouping parentheses inside an argument leave the argument number
                            ' alone.
                            If frame.ArgNum = -1 Then frame.ArgNum = 0
                        End If
                        parentCount = parentCount + 1
                    Case ecv_FormulaTokenType.CloseParen
                        ' A ")" with no open parenthesis is reported, and the counter is not
                        ' decremented, so it cannot go negative.
                        If parentCount = 0 Then
                            _Errors.Add(New CVFormulaUnexpectedException(token.Position, token.Text))
                        Else
                            parentCount = parentCount - 1
                            If Not frame Is Nothing Then
                                ' For "Max(a,(b))" the inner ")" takes the count from 2 to 1,
                                ' which is still above the frame depth 0, so the frame stays; the
                                ' outer ")" takes it to 0 and pops the frame.
                                If parentCount <= frame.Depth Then
                                    If parents.Count = 0 Then
                                        frame = Nothing
                                    Else
                                        frame = DirectCast(parents.Pop, CVFormulaStackFrame)
                                    End If
                                End If
                            End If
                        End If
                    Case ecv_FormulaTokenType.Comma
                        ' A comma is valid only directly inside a function's own parentheses; a
                        ' comma at the top level or inside grouping parentheses is reported.
                        If frame Is Nothing OrElse Not token.Depth = frame.Depth + 1 Then
                            _Errors.Add(New CVFormulaUnexpectedException(token.Position, token.Text))
                        Else
                            frame.ArgNum += 1
                        End If
                    ' Every word that reached the catch-all pattern is reported here; this is
                    ' where unknown names become errors.
                    Case ecv_FormulaTokenType.Error
                        _Errors.Add(New CVFormulaUnknownIdentifierException(token.Position, token.Text))
                    Case ecv_FormulaTokenType.Select
                        _Errors.Add(New CVFormulaNotSelectedException(token.Position, token.Text))
                End Select

            End While
        End With
        ' A function still open at the end, or unmatched "(", is reported as a missing ")" at the
        ' index just past the last token.
        If Not frame Is Nothing OrElse parentCount > 0 Then
            _Errors.Add(New CVFormulaExpectedException(_Tokens.Count, ")"))
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the formula's formatting list from scratch. Each entry is anchored at the index of
    ''' the real token it follows.
    ''' </summary>
    Private Sub SaveFormatting(ByVal formula As ICVFormula)
        Dim iLast As Integer = -1
        Dim sText As String
        Dim f As CVFormulaFormatting
        Dim token As CVFormulaToken

        With _Formatting

            formula.Formatting.Clear()
            With .GetEnumerator
                Do While .MoveNext
                    token = CType(.Current, CVFormulaToken)

                    If token.Type = ecv_FormulaTokenType.WhiteSpace Then

                        ' Spaces are dropped, so a whitespace token is stored only if it contains
                        ' newlines or tabs; comments are stored as written.
                        sText = Regex.Replace(token.Text, "[ ]+", "")
                        If sText <> "" Then
                            f = New CVFormulaFormatting(token.Position, sText)
                            formula.Formatting.Add(f)
                        End If

                    ElseIf token.Type = ecv_FormulaTokenType.Comment Then

                        sText = token.Text
                        f = New CVFormulaFormatting(token.Position, sText)
                        formula.Formatting.Add(f)

                    End If
                Loop
            End With
        End With
    End Sub

    ''' <summary>
    ''' Checks the argument count of each function call, recursing into nested calls. For a nested
    ''' call, iStart is the first token after "(" and iEnd is the matching ")", both one paren level
    ''' deeper than the call.
    ''' </summary>
    Private Sub VerifyArguments(ByVal tokens As ArrayList, Optional ByVal iStart As Integer = 0, Optional ByVal iEnd As Integer = -1)
        If iEnd = -1 Then iEnd = tokens.Count - 1
        Dim token, tokenOpen, tokenClose As ICVFormulaToken
        Dim iToken, iArgCount As Integer
        Dim parent As ICVFormulaToken
        Dim op As CVFormula
        ' For "Max(a,b)" the range runs from a (index 2) to ")" (index 5); the comma and ")" share
        ' a's depth, giving 2 arguments. For "Rand()" both ends are the ")" itself, and the count
        ' is 0.
        If iStart > 0 Then
            'Count how many arguments there are between the open paren and close paren
            parent = DirectCast(tokens(iStart), CVFormulaToken)
            token = parent
            For iToken = iStart + 1 To iEnd
                token = DirectCast(tokens(iToken), CVFormulaToken)
                If token.Type = ecv_FormulaTokenType.Comma OrElse _
                    token.Type = ecv_FormulaTokenType.CloseParen Then
                    If token.Depth = parent.Depth Then iArgCount = iArgCount + 1
                End If
            Next

            'Check if operator is valid
            op = [Operator](parent.ParentFunc.Text)
            ' A negative ArgumentCount means at least its absolute value, so -1 accepts one or
            ' more arguments; any other value must match exactly. The error is placed at the last
            ' token scanned and names that token's parent function.
            If op IsNot Nothing Then
                'Check if there are the correct number of arguments
                If op.ArgumentCount < 0 Then
                    'Here the number of arguments is variable, the minimum of which is the absolute value of the argument count
                    If iArgCount < -op.ArgumentCount Then
                        _Errors.Add(New CVFormulaArgumentCountException(token.Position, token.ParentFunc.Text, iArgCount, op.ArgumentCount))
                    End If
                Else
                    'Here the number of arguments is constant or zero
                    If iArgCount <> op.ArgumentCount Then
                        _Errors.Add(New CVFormulaArgumentCountException(token.Position, token.ParentFunc.Text, iArgCount, op.ArgumentCount))
                    End If
                End If
            End If
        End If
        'Check all the sub-functions for the correct number of arguments
        For iToken = iStart To iEnd
            token = DirectCast(tokens(iToken), CVFormulaToken)
            ' Index iToken + 2 is the first token after the function's "(", so the bound keeps
            ' that index inside the list.
            If token.Type = ecv_FormulaTokenType.Function AndAlso iToken < tokens.Count - 2 Then
                tokenOpen = GetNonWhiteSpace(tokens, iToken + 2)
                tokenClose = GetClose(tokenOpen, ecv_FormulaTokenType.CloseParen, tokens)
                VerifyArguments(tokens, tokenOpen.Position, tokenClose.Position)
                ' Skipping to the nested call's ")" avoids checking its inner calls twice, since
                ' the recursive call already handled them; the loop's Next then moves past it.
                iToken = tokenClose.Position
            End If
        Next

    End Sub

    ''' <summary>
    ''' Builds a tree for tokens iStart to iStart + iLength - 1 (to the end when iLength is -1). It
    ''' picks the lowest-priority operator outside any enclosure, recurses on the operands, and
    ''' throws CVFormulaException subclasses for input it cannot split.
    ''' </summary>
    Private Function CreateFormula(ByVal tokens As ArrayList, ByVal iStart As Integer, Optional ByVal iLength As Integer = -1) As ICVFormula

        Dim iEnd As Integer
        Dim iLowestPriority As Integer = 10000
        Dim iMin, iTokenCount, iOpCount, iLookupToken As Integer
        Dim lookupOp As CVFormula
        Dim sCurrentLookup As String = ""
        Dim op As CVFormula
        Dim token, tokenClose As ICVFormulaToken
        Dim argList As ArrayList
        Dim formula, temp As ICVFormula

        If iLength = -1 Then
            iEnd = tokens.Count - 1
        Else
            ' A zero-length range means an operand is missing, as in "a+" or a trailing comma in
            ' an argument list.
            If iLength < 1 Then Throw New CVFormulaArgumentExpectedException(iStart, "")
            iEnd = iStart + iLength - 1
        End If
        'If there are no tokens, return an empty op
        If tokens.Count = 0 Then
            Return New CVOpEmpty
        End If

        'If there is only one token, it should be a constant, a lookup, or a variable
        If iEnd = iStart Then
            ' A single token cannot hold an operator with operands, so GetFormula turns it
            ' straight into a leaf or records an error.
            token = DirectCast(tokens(iStart), CVFormulaToken)
            formula = GetFormula(token)
            formula.Position = token.Position
            Return formula
        End If

        'Next we find an operator with the lowest priority
        'Leave out the operators that are not at the right depth
        iMin = iStart
        ' iTokenCount is the nesting depth of the enclosure opened first in this range; operators
        ' inside it are skipped, because the enclosure's own operator handles its contents.
        While iMin <= iEnd AndAlso iTokenCount >= 0
            token = DirectCast(tokens(iMin), CVFormulaToken)
            op = [Operator](token.Text.ToLower)
            If token.Type = ecv_FormulaTokenType.Reserved Then op = Constant(token.Text)
            ' The closing token is compared by text with the first enclosure's end name, so
            ' enclosures of other kinds inside it are not counted.
            If token.Text = sCurrentLookup Then
                'found the close lookup operator
                'reset the flag and depth
                iTokenCount = iTokenCount - 1
                If iTokenCount = 0 Then sCurrentLookup = ""
            Else
                If op IsNot Nothing Then
                    If iTokenCount = 0 Then
                        'Here we have found an operator with the lowest priority
                        If op.Priority <= iLowestPriority Then
                            ' The comparison uses <=, so among equal priorities the rightmost
                            ' wins. For a two-operand operator, "a - b - c" (indices 0 to 4)
                            ' splits at index 3 into CreateFormula(0, 3) and CreateFormula(4, 1),
                            ' which groups the chain from the left.
                            iLowestPriority = op.Priority
                            iLookupToken = iMin
                            lookupOp = op
                        End If
                        iOpCount = iOpCount + 1
                    End If
                    ' The opening token of an enclosure is itself a candidate, so a bracketed
                    ' group competes on priority with the operators around it.
                    If (op.OperatorType And ecv_OperatorType.Enclosing) = ecv_OperatorType.Enclosing Then
                        If sCurrentLookup = "" Then
                            'starting a lookup
                            sCurrentLookup = op.EndOperatorName
                            iTokenCount = iTokenCount + 1
                        ElseIf op.EndOperatorName = sCurrentLookup Then
                            iTokenCount = iTokenCount + 1
                        End If
                    End If
                Else
                    'Only operators, constants, and variables are allowed within lookup
                    If token.Type = ecv_FormulaTokenType.Function OrElse token.Type = ecv_FormulaTokenType.Reserved Then
                        ' A token lexed as a function or reserved word but missing from both
                        ' tables is rejected here, at its index.
                        Throw New CVFormulaUnknownIdentifierException(iMin, token.Text)
                    End If
                End If
            End If

            iMin = iMin + 1
        End While

        'If no operator of any priority is present, then throw an error.
        If lookupOp Is Nothing Then
            ' Reached when the range has several tokens but none is a known operator or constant,
            ' e.g. two operands side by side.
            Throw New CVFormulaSyntaxErrorException(iStart, CType(tokens(iStart), CVFormulaToken).Text)
        End If

        iMin = iLookupToken
        token = DirectCast(tokens(iMin), CVFormulaToken)

        'We don't know yet if there are one or two arguments, so start with no arguments
        argList = New ArrayList
        ' The shared table entry is cloned so that each node gets its own operands and position.
        formula = lookupOp.Clone
        formula.Position = token.Position

        ' An exact match with Dyadic selects plain binary operators; types that combine Dyadic
        ' with Enclosing fall through to the next branch.
        If lookupOp.OperatorType = ecv_OperatorType.Dyadic Then
            'found a dyadic token
            If lookupOp.ArgumentCount = 1 Then
                'A unary operator such as negation takes everything to its right
                argList.Add(CreateFormula(tokens, iMin + 1, iEnd - iMin))
            Else
                'The usual case where the operator has a lower priority than other operators to the left or right
                'of it.
                argList.Add(CreateFormula(tokens, iStart, iMin - iStart))
                argList.Add(CreateFormula(tokens, iMin + 1, iEnd - iMin))
            End If
        ElseIf (lookupOp.OperatorType And ecv_OperatorType.Enclosing) = ecv_OperatorType.Enclosing Then
            'found an open enclosure token
            'We are looking for close enclosure and stuff in between
            argList = GetArgList(tokens, iMin + 1, lookupOp.EndOperatorName)
            'This implies that if there is something in front of a parenthesis, than
            'it must arise from a dyadic operator.  That is what we are doing here with making
            'this operator's left operand everything before it.
            If iMin > iStart Then
                ' Whatever precedes the enclosure in this range becomes its first operand, ahead
                ' of the bracketed arguments.
                argList.Insert(0, CreateFormula(tokens, iStart, iMin - iStart))
            End If

        ElseIf lookupOp.OperatorType = ecv_OperatorType.Function Then
            'found a function
            If iMin >= iEnd Then
                ' The error is recorded without throwing, so Parse fails but the node is still
                ' returned with no operands.
                _Errors.Add(New CVFormulaExpectedException(formula.Position, "("))
                'The reason that we are not throwing the exception is that if another
                'higher priority operator occurs after the parentheses, it might be
                'what the user intended.
                'The argument list stays empty in this case.
            Else
                'Found a function operator
                tokenClose = DirectCast(tokens(iMin + 1), CVFormulaToken)
                If tokenClose.Type = ecv_FormulaTokenType.OpenParen Then
                    argList = GetArgList(tokens, iMin + 2, ")")
                    If tokens.Count > iMin + 2 Then
                        tokenClose = GetClose(DirectCast(tokens(iMin + 2), ICVFormulaToken), ecv_FormulaTokenType.CloseParen, tokens)
                        ' A ")" that ends before the range does means tokens follow the call
                        ' without an operator between them; the error points at the token just
                        ' after ")".
                        If tokenClose.Position < iEnd Then
                            _Errors.Add(New CVFormulaSyntaxErrorException(tokenClose.Position + 1, ""))
                        End If
                    End If
                Else
                    ' Without parentheses, the single token after the function name becomes its
                    ' only argument.
                    temp = GetFormula(tokenClose)
                    temp.Position = iMin + 1
                    argList.Add(temp)
                End If
            End If
        End If
        formula.Operands = argList
        Return formula

    End Function

    'The argument list should take place between the opening bracket and the corresponding close bracket
    Private Function GetArgList(ByVal tokens As ArrayList, ByVal iStart As Integer, ByVal sListEnd As String) As ArrayList
        'Keep track of how many open brackets are on the stack
        Dim argList As New ArrayList
        ' Counts nested enclosures of the kind first opened; the loop ends when the list's closing
        ' token is met at count 0, driving the count to -1.
        Dim iBracketCount As Integer
        Dim iEnd As Integer

        Dim sCurrentEnclose As String = ""
        Dim op As CVFormula

        iEnd = iStart
        ' Running out of tokens before the closing token means the list was never closed.
        While iBracketCount >= 0
            If iEnd >= tokens.Count Then
                Throw New CVFormulaArgumentExpectedException(0, CType(tokens(iEnd - 1), CVFormulaToken).Text)
            End If
            Dim token As CVFormulaToken = DirectCast(tokens(iEnd), CVFormulaToken)
            op = [Operator](token.Text)
            ' For "(a,(b,c))" the inner "(" raises the count to 1, so its comma is skipped. The
            ' inner ")" drops it back to 0, and the outer ")" ends the list with two arguments.
            If token.Text = sCurrentEnclose Or (iBracketCount = 0 And token.Text = sListEnd) Then
                'found the close enclosure operator
                'reset the flag and depth
                iBracketCount = iBracketCount - 1
                If iBracketCount = 0 Then sCurrentEnclose = ""
            ElseIf op IsNot Nothing Then
                If (op.OperatorType And ecv_OperatorType.Enclosing) = ecv_OperatorType.Enclosing Then
                    If sCurrentEnclose = "" Then
                        'starting an enclosure
                        sCurrentEnclose = op.EndOperatorName
                        iBracketCount = iBracketCount + 1
                    ElseIf sCurrentEnclose = op.EndOperatorName Then
                        iBracketCount = iBracketCount + 1
                    End If
                End If
            ElseIf iBracketCount = 0 AndAlso token.Type = ecv_FormulaTokenType.Comma Then
                'Add the operand
                argList.Add(CreateFormula(tokens, iStart, iEnd - iStart))
                ' The next argument starts after the comma.
                iStart = iEnd + 1
            End If
            iEnd = iEnd + 1
        End While

        ' On exit iEnd is one past the closing token, so the last argument has length iEnd -
        ' iStart - 1. An empty "()" gives no arguments, while a trailing comma as in "(a,)" passes
        ' length 0, which CreateFormula rejects.
        If iEnd > iStart + 1 OrElse argList.Count > 0 Then
            argList.Add(CreateFormula(tokens, iStart, iEnd - iStart - 1))
        End If

        Return argList
    End Function

    ''' <summary>
    ''' Turns one token into a leaf formula; an operator or function name standing alone is recorded
    ''' as an error and returns an empty formula.
    ''' </summary>
    Private Function GetFormula(ByVal token As ICVFormulaToken) As ICVFormula
        Select Case token.Type
            Case ecv_FormulaTokenType.String
                ' Removes the first and last characters (the quotes) and keeps the rest as it was
                ' typed.
                Return New CVOpConstant(token.Text, token.Text.Substring(1, token.Length - 2), ecv_FormulaReturnType.String)
            Case ecv_FormulaTokenType.Number
                ' The lexer only accepts digits and one dot, so the text passed to CDbl never
                ' carries a sign or an exponent.
                Return New CVOpConstant(token.Text, CDbl(token.Text), ecv_FormulaReturnType.Number)
            Case ecv_FormulaTokenType.Reserved
                Return Constant(token.Text).Clone
            Case ecv_FormulaTokenType.Operator
                _Errors.Add(New CVFormulaArgumentExpectedException(token.Position, token.Text))
                Return New CVOpEmpty
            Case ecv_FormulaTokenType.Function
                _Errors.Add(New CVFormulaExpectedException(token.Position, "("))
                Return New CVOpEmpty
            Case ecv_FormulaTokenType.Lookup
                ' Lookup text is trimmed and used both as the display text and as the value.
                Return New CVOpConstant(token.Text.Trim, token.Text.Trim, ecv_FormulaReturnType.String)

            Case Else
                ' Any other token type becomes a variable named by its text.
                Return New CVOpVariable(token.Text)
        End Select
    End Function

    ''' <summary>
    ''' Returns a new list of the real tokens in order; their Position values are not renumbered.
    ''' </summary>
    Private Function RemoveWhiteSpace(ByVal tokens As ArrayList) As ArrayList
        Dim newtokens As New ArrayList
        Dim token As CVFormulaToken
        With tokens.GetEnumerator
            While .MoveNext
                token = CType(.Current, CVFormulaToken)
                Select Case token.Type
                    Case ecv_FormulaTokenType.WhiteSpace, ecv_FormulaTokenType.Comment
                    Case Else
                        newtokens.Add(token)
                End Select
            End While
        End With

        Return newtokens
    End Function

    ''' <summary>
    ''' Finds the first token at or after the start token with the same depth and the given type. It
    ''' returns the start token if its position is past the end, or the last token scanned if none
    ''' matches.
    ''' </summary>
    Private Function GetClose(ByVal token As ICVFormulaToken, _
        ByVal type As ecv_FormulaTokenType, _
        Optional ByVal tokens As ArrayList = Nothing) As ICVFormulaToken
        Dim iToken As Integer
        Dim t As ICVFormulaToken
        Dim iMax As Integer
        If tokens Is Nothing Then tokens = _Tokens
        iMax = tokens.Count - 1
        If token.Position > iMax Then
            ' We are at the end of the list - just return the current token.
            Return token
        End If
        t = token
        For iToken = token.Position To iMax
            t = DirectCast(tokens(iToken), CVFormulaToken)
            ' The start token itself is tested first, so a start token of the requested type
            ' returns at once.
            If t.Depth = token.Depth AndAlso t.Type = type Then Return t
        Next
        Return t
    End Function

    ''' <summary>
    ''' Returns the first token at or after iToken that is not whitespace or a comment. If there
    ''' is none, it returns the token at iToken itself, or the last token when iToken is past the end.
    ''' </summary>
    Private Function GetNonWhiteSpace(ByVal tokens As ArrayList, ByVal iToken As Integer) As CVFormulaToken
        Dim iNext As Integer
        Dim t As CVFormulaToken
        For iNext = iToken To tokens.Count - 1
            t = DirectCast(tokens(iNext), CVFormulaToken)
            Select Case t.Type
                Case ecv_FormulaTokenType.Comment, ecv_FormulaTokenType.WhiteSpace
                Case Else
                    Return t
            End Select
        Next
        Return DirectCast(tokens(Math.Min(iToken, tokens.Count - 1)), CVFormulaToken)
    End Function

    ''' <summary>
    ''' Finds the nearest real token before index iToken; when there is none, it returns the token
    ''' at iToken, which AddExtraInfo relies on to treat a leading minus as unary.
    ''' </summary>
    Private Function GetPrevNonWhiteSpace(ByVal tokens As ArrayList, ByVal iToken As Integer) As CVFormulaToken
        Dim iPrev As Integer
        Dim t As CVFormulaToken
        For iPrev = iToken - 1 To 0 Step -1
            t = DirectCast(tokens(iPrev), CVFormulaToken)
            Select Case t.Type
                Case ecv_FormulaTokenType.Comment, ecv_FormulaTokenType.WhiteSpace
                Case Else
                    Return t
            End Select
        Next
        Return DirectCast(tokens(iToken), CVFormulaToken)
    End Function

#End Region
#Region "member variables"

    ''' <summary>
    ''' Replaced by every Lex call, so lists previously returned by Tokens stop reflecting the
    ''' parser after the next Parse.
    ''' </summary>
    Private _Tokens As New ArrayList
    ''' <summary>
    ''' The formula text, with carriage returns removed, from which token offsets are measured;
    ''' replaced by the formatted string after a successful build.
    ''' </summary>
    Private _sFormula As String
    ''' <summary>
    ''' Holds CVFormulaException objects and is cleared at the start of each Parse; ParseFormula
    ''' throws the first one.
    ''' </summary>
    Private _Errors As New ArrayList
    Private _bSuccess As Boolean
    Private _Formula As ICVFormula
    Private _bFormulaCreated As Boolean
    ''' <summary>
    ''' Whitespace and comment tokens from the last Lex, each anchored at the index of the preceding
    ''' real token.
    ''' </summary>
    Private _Formatting As New ArrayList

#End Region
End Class
