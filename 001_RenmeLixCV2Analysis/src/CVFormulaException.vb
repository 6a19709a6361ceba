' Exception types for formula errors. The base class keeps the offending token, a message and a
' position, where -1 means the error has no place in the formula, and it overrides Message to
' return the stored text. The verification subclasses always carry a position. Most of them pass
' an empty message to the base and then build the real text from a resource key through
' CVInterfaceResourceLoader, filling its placeholders with counts, type names or script names.
Imports System.Resources

Public Class CVFormulaException : Inherits Exception

    Private _sTok As String
    ''' <summary>
    ''' Protected so that subclasses can replace the message after the base constructor has run;
    ''' Message reads this field directly.
    ''' </summary>
    Protected _sErrMsg As String
    Private _iPos As Integer

    'Errors without positions are used in designtime or run my modes to indicate that an error
    'occured within a formula that is not in the runtime formula, i.e.  a run time or design
    'time error
    Public Sub New(ByVal sTok As String, ByVal sErrMsg As String)

        _sTok = sTok
        _sErrMsg = sErrMsg
        ' -1 marks an error that has no position in the formula.
        _iPos = -1

    End Sub
    'Errors with positions are used in runtime mode to indicate an error within the formula itself.
    'This error is typically reported to the user
    Public Sub New(ByVal iPos As Integer, ByVal sTok As String, ByVal sErrMsg As String)

        _sTok = sTok
        _sErrMsg = sErrMsg
        _iPos = iPos

    End Sub

    Public ReadOnly Property Token() As String
        Get
            Return _sTok
        End Get
    End Property

    Public ReadOnly Property Position() As Integer
        Get
            Return _iPos
        End Get
    End Property

    ''' <summary>
    ''' Returns the stored text instead of the Exception message, which these constructors never
    ''' pass to the base class.
    ''' </summary>
    Public Overrides ReadOnly Property Message() As String
        Get
            Return _sErrMsg
        End Get
    End Property
End Class

'Any exception thrown during verification is an instance of the CVFormulaVerifyException.  Errors
'thrown by this class will be report during runtime
Public Class CVFormulaVerifyException : Inherits CVFormulaException
    Public Sub New(ByVal iPos As Integer, ByVal sTok As String, ByVal sErrMsg As String)
        MyBase.New(iPos, sTok, sErrMsg)
    End Sub
End Class
'Errors throw by CVFormulaManager that do not involve within formula errors are instantiated as
'CVFormulaExceptions
Public Class CVFormulaNullException : Inherits CVFormulaException
    Public Sub New()
        ' Uses position 0, an empty token and the fixed message "Null".
        MyBase.New(0, "", "Null")
    End Sub
End Class

'When throwing exceptions for specific values, create and instance of the desired exception
Public Class CVFormulaArgumentExpectedException : Inherits CVFormulaVerifyException
    Public Sub New(ByVal iPos As Integer, ByVal sTok As String)
        MyBase.New(iPos, sTok, CVInterfaceResourceLoader.LoadErrorString("err_formula_argumentexpected"))
    End Sub
End Class

Public Class CVFormulaArgumentCountException : Inherits CVFormulaVerifyException

    Private _iArgCount As Integer
    Private _iExpectedArgCount As Integer
    Public ReadOnly Property ArgCount() As Integer
        Get
            Return _iArgCount
        End Get
    End Property

    Public ReadOnly Property ExpectedArgCount() As Integer
        Get
            Return _iExpectedArgCount
        End Get
    End Property
    Public Sub New(ByVal iPos As Integer, ByVal sTok As String, ByVal iArgCount As Integer, ByVal iExpectedArgCount As Integer)

        MyBase.New(iPos, sTok, "")
        _iArgCount = iArgCount
        _iExpectedArgCount = iExpectedArgCount

        ' A negative expected count stands for a minimum number of optional arguments: expected -2
        ' with 1 supplied formats the message with "2" and "1". Otherwise, supplying fewer than
        ' expected gives the not-enough message, and any other count gives the too-many message.
        If _iExpectedArgCount < 0 Then
            Me._sErrMsg = CVInterfaceResourceLoader.CreateErrorString("err_formula_notenoughoptionalargs", New String() {(0 - _iExpectedArgCount).ToString(), _iArgCount.ToString()})
        ElseIf _iArgCount < _iExpectedArgCount Then
            Me._sErrMsg = CVInterfaceResourceLoader.CreateErrorString("err_formula_notenoughargs", New String() {_iExpectedArgCount.ToString(), _iArgCount.ToString()})
        Else
            Me._sErrMsg = CVInterfaceResourceLoader.CreateErrorString("err_formula_toomanyargs", New String() {_iExpectedArgCount.ToString(), _iArgCount.ToString()})
        End If

    End Sub
End Class

Public Class CVFormulaArgumentTypesException : Inherits CVFormulaVerifyException
    Private _rType As ecv_FormulaReturnType
    Private _lType As ecv_FormulaReturnType
    Public ReadOnly Property RightArgType() As ecv_FormulaReturnType
        Get
            Return _rType
        End Get
    End Property
    Public ReadOnly Property LeftArgType() As ecv_FormulaReturnType
        Get
            Return _lType
        End Get
    End Property

    Public Sub New(ByVal iPos As Integer, ByVal sTok As String, ByVal lType As ecv_FormulaReturnType, ByVal rType As ecv_FormulaReturnType)

        MyBase.New(iPos, sTok, "")
        _lType = lType
        _rType = rType
        ' Both argument types are kept on properties, but neither is placed into the message text.
        _sErrMsg = CVInterfaceResourceLoader.LoadErrorString("err_formula_argumenttypes")
    End Sub
End Class

Public Class CVFormulaAttributeNotNumericException : Inherits CVFormulaVerifyException
    Public Sub New(ByVal iPos As Integer, ByVal sTok As String, ByVal sAttribute As String)

        MyBase.New(iPos, sTok, "")

        Me._sErrMsg = CVInterfaceResourceLoader.CreateErrorString("err_formula_attributenotnumeric", _
                                                                New String() {sAttribute})
    End Sub
End Class

Public Class CVFormulaArgumentTypeException : Inherits CVFormulaVerifyException
    Public Sub New(ByVal iPos As Integer, ByVal sTok As String, ByVal iArg As Integer, ByVal rType As ecv_FormulaReturnType, ByVal expectedType As ecv_FormulaReturnType)
        MyBase.New(iPos, sTok, "")
        ' A return type with bit 128 set is reported as List in the message.
        If (rType And 128) > 0 Then rType = ecv_FormulaReturnType.List

        Me._sErrMsg = CVInterfaceResourceLoader.CreateErrorString("err_formula_argumentreturntype",
                                                                New String() {iArg.ToString(), rType.ToString(), expectedType.ToString})
    End Sub
End Class

Public Class CVFormulaInvalidArgumentException : Inherits CVFormulaVerifyException
    Public Sub New(ByVal iPos As Integer, ByVal sTok As String, ByVal sReason As String)

        MyBase.New(iPos, sTok, "")

        ' A reason is appended after ": ". With an empty or Nothing reason, the message is
        ' formatted with no arguments.
        If sReason <> "" Then
            Me._sErrMsg = CVInterfaceResourceLoader.CreateErrorString("err_formula_invalidargument", New String() {": " & sReason})
        Else
            Me._sErrMsg = CVInterfaceResourceLoader.CreateErrorString("err_formula_invalidargument", New String() {})
        End If
    End Sub
End Class

Public Class CVFormulaScriptNotFoundException : Inherits CVFormulaVerifyException
    Private _sScriptName As String
    Public ReadOnly Property ScriptName() As String
        Get
            Return _sScriptName
        End Get
    End Property
    Public Sub New(ByVal iPos As Integer, ByVal sTok As String, ByVal sScriptName As String)

        MyBase.New(iPos, sTok, "")
        _sScriptName = sScriptName
        Me._sErrMsg = CVInterfaceResourceLoader.CreateErrorString("err_formula_scriptnotfound", New String() {sScriptName})
    End Sub
End Class

Public Class CVFormulaScriptArgumentCountException : Inherits CVFormulaVerifyException
    Private _sScriptName As String
    Private _iArgNum As Integer
    Private _iExpectedArgs As Integer

    Public ReadOnly Property ScriptName() As String
        Get
            Return _sScriptName
        End Get
    End Property

    Public ReadOnly Property ArgumentCount() As Integer
        Get
            Return _iArgNum
        End Get
    End Property

    Public ReadOnly Property ExpectedArgumentCount() As Integer
        Get
            Return _iExpectedArgs
        End Get
    End Property

    Public Sub New(ByVal iPos As Integer, ByVal sTok As String, ByVal sScriptName As String, ByVal iArgsSupplied As Integer, ByVal iArgsExpected As Integer)

        MyBase.New(iPos, sTok, "")
        _sScriptName = sScriptName
        _iArgNum = iArgsSupplied
        _iExpectedArgs = iArgsExpected
        ' Placeholders are filled in this order: script name, expected count, supplied count.
        Me._sErrMsg = CVInterfaceResourceLoader.CreateErrorString("err_formula_scriptargumentcount", New String() {sScriptName, iArgsExpected.ToString(), iArgsSupplied.ToString()})
    End Sub
End Class
