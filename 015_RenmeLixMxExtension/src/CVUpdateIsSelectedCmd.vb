' Forces recalculation of every attribute and indicator in the active analysis whose formula uses
' the IsSelected function. OnClick gathers these with GetIsSelectedFormulas and passes the whole
' set to UpdateElements in one call with the Forced condition.
Imports System.Runtime.InteropServices
Imports RenmeLix.Analysis
Imports RenmeLix.BasicUI
Imports ESRI.ArcGIS.ADF

<Guid("F46D0779-1C9B-4627-B9D0-A656AD637ECA"), _
 ProgId("RenmeLix.MxExtension.UpdateIsSelectedCmd"), ComVisible(True)> _
Public Class CVUpdateIsSelectedCmd
    Inherits CVBaseCommand
    Public Const ClassId As String = "F46D0779-1C9B-4627-B9D0-A656AD637ECA"
    Public Const InterfaceId As String = "634479C7-DA25-440d-B3FC-199267CB5277"
    Public Const EventsId As String = "FB1950DA-4289-4226-B1AE-F9BEA2DCFF75"
    Public Const ProgId As String = "RenmeLix.MxExtension.UpdateIsSelectedCmd"

#Region "Register/Unregister functions"

    <ComRegisterFunction()> <ComVisible(False)>
    Public Shared Sub OnRegister(ByVal regKey As String)
        CATIDs.MxCommands.Register(regKey)
    End Sub

    <ComUnregisterFunction()> <ComVisible(False)>
    Public Shared Sub OnUnRegister(ByVal regKey As String)
        CATIDs.MxCommands.Unregister(regKey)
    End Sub

#End Region
#Region "Constructor"

    Public Sub New()
        MyBase.New("UpdateIsSelectedCmd", "Update IsSelected Formulas", "cvtoolbar_updateselected.bmp")

        ' Tooltip message
        _sMessage = "Update any formulas that contain the IsSelected function"
        _sToolTip = "Update IsSelected Formulas"

        ' Context-Sensitive Help
        _iHelpContextId = 1
    End Sub

#End Region
    ''' <summary>
    ''' Returns without action when there is no active analysis or no matching element, so
    ''' UpdateElements is never called with an empty collection.
    ''' </summary>
    Public Overrides Sub OnClick()
        Dim analysis As ICVAnalysis = Extension.ActiveAnalysis

        If analysis Is Nothing Then Return

        ' GetIsSelectedFormulas reads Extension.ActiveAnalysis again on its own rather than
        ' receiving this value.
        Dim elements As ICollection = GetIsSelectedFormulas()

        If elements Is Nothing Then Return
        If elements.Count <= 0 Then Return

        analysis.UpdateElements(elements, ecv_FormulaExecutionCondition.Forced, True)

    End Sub

    ''' <summary>
    ''' Collects all attributes first and then all indicators into one ArrayList. Returns Nothing
    ''' only when there is no active analysis, and an empty list when nothing matches.
    ''' </summary>
    Private Function GetIsSelectedFormulas() As ICollection
        Dim analysis As ICVAnalysis = Extension.ActiveAnalysis

        If analysis Is Nothing Then Return Nothing

        Dim results As New ArrayList
        ' Search attributes for IsSelected formulas
        Dim attr As ICVAttribute
        For Each attr In analysis.Attributes
            If attr.HasIsSelectedFormula() Then
                results.Add(attr)
            End If
        Next

        ' Search indicators for IsSelected formulas
        Dim ind As ICVIndicator
        For Each ind In analysis.Indicators
            If ind.HasIsSelectedFormula Then
                results.Add(ind)
            End If
        Next

        ' Return
        Return results
    End Function

End Class
