Option Explicit On

''' <summary>Not-Equal Test Operator</summary>
Public Class CVOpNotEqual : Inherits CVLogicalOperator

#Region "Constructor"

    ''' <summary>Not-Equal Test Operator</summary>
    Public Sub New()
        MyBase.New("<>", ecv_OperatorType.Dyadic, 2, -4, ecv_FormulaReturnType.Boolean, "")
    End Sub

#End Region

#Region "Clone"

    Public Overrides Function Clone() As ICVFormula
        Return New CVOpNotEqual
    End Function

#End Region

#Region "Execute"

    ''' <summary>Performs test for inequality on values - derived from numeric difference, else string comparison</summary>
    Public Overrides Function Execute() As Object
        Try
            ' The comparison is resolved at run time, and the result is the Integer 1 or 0.
            If DirectCast(_Operands.Item(0), CVFormula).Execute() <> DirectCast(_Operands.Item(1), CVFormula).Execute() Then
                Return 1
            Else
                Return 0
            End If
        Catch ex As Exception
            Return 1
        End Try
    End Function

#End Region

#Region "Verify"

    ' Inherits

#End Region

#Region "EnglishString"

    ' Inherits

#End Region

End Class
