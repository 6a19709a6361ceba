Imports System.Collections.Specialized

''' <summary>
''' Helpers shared by the viewer's windows: the property browser, value formatting and the saved
''' window positions kept in the analysis's extended properties.
''' </summary>
Friend MustInherit Class GUIHelper

    ''' <summary>
    ''' Opens the property browser (one InfoViewer per forms manager) on the component.
    ''' </summary>
    Public Shared Sub ShowInfo(ByVal formsMgr As ICVFormsManager, ByVal obj As ICVAnalysisComponent)
        If obj Is Nothing Then Exit Sub
        Dim frm As InfoViewer = CType(formsMgr.GetForm("InfoViewer"), InfoViewer)
        frm.ShowInfo(obj)
        If Not frm.Visible Then frm.Show(formsMgr.AppWindow)
        frm.Activate()
    End Sub

    ''' <summary>
    ''' The viewer runs on its own, so there is no ArcMap window to bring forward.
    ''' </summary>
    Public Shared Sub SetArcMapForeground()
    End Sub

    Public Shared Function GetComponentTypeString(ByVal component As ICVAnalysisComponent, Optional ByVal bCapitalize As Boolean = True) As String
        Return ViewerHelper.GetComponentTypeString(component, bCapitalize)
    End Function

    ''' <summary>
    ''' The element's value in the scenario as shown in lists: continuous assumptions and numeric
    ''' indicators rounded to their decimals, everything else as its string.
    ''' </summary>
    Public Shared Function GetValue(ByVal element As ICVElement, ByVal scenario As ICVScenario) As String
        Select Case element.ComponentType
            Case ecv_ComponentType.Assumption
                Dim assump As ICVAssumption = CType(element, ICVAssumption)
                If assump.Range.Type = ecv_RangeType.Continuous Then
                    Return MakeValueString(assump.Value(scenario).AsNumber, assump.Decimals)
                Else
                    Return assump.Value(scenario).AsString
                End If
            Case ecv_ComponentType.Indicator
                Dim indic As ICVIndicator = CType(element, ICVIndicator)
                Dim s As String = indic.Value(scenario).AsString
                If IsNumeric(s) Then
                    Return MakeValueString(Convert.ToDouble(s, Globalization.CultureInfo.InvariantCulture), indic.Decimals)
                End If
                Return s
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' Formats a number with the decimals of the element it belongs to (none when negative).
    ''' </summary>
    Public Shared Function MakeValueString(ByVal val As Double, ByVal element As ICVElement) As String
        Select Case element.ComponentType
            Case ecv_ComponentType.Assumption
                Dim assump As ICVAssumption = CType(element, ICVAssumption)
                If assump.Range.Type = ecv_RangeType.Continuous Then
                    Return MakeValueString(val, assump.Decimals)
                Else
                    Return val.ToString()
                End If
            Case ecv_ComponentType.Indicator
                Return MakeValueString(val, CType(element, ICVIndicator).Decimals)
            Case ecv_ComponentType.Attribute
                Return MakeValueString(val, CType(element, ICVAttribute).Decimals)
            Case Else
                Return FormatNumber(val, -1, TriState.True, TriState.False, TriState.True)
        End Select
    End Function

    Public Shared Function MakeValueString(ByVal val As Double, ByVal decimals As Integer) As String
        If decimals < 0 Then decimals = 0
        Return FormatNumber(Math.Round(val, decimals), decimals, TriState.True, TriState.False, TriState.True)
    End Function

    ''' <summary>
    ''' A layer is used when it has dynamic attributes or components linked to it; an attribute
    ''' when it has a formula or dependents. Any other component counts as used.
    ''' </summary>
    Public Shared Function IsUsed(ByVal component As ICVAnalysisComponent) As Boolean
        Select Case component.ComponentType
            Case ecv_ComponentType.Layer
                Dim layer As ICVLayer = CType(component, ICVLayer)
                Return layer.GetDynamicAttributes().Count > 0 OrElse layer.GetLinked(ecv_LinkType.Dependents).Count > 0
            Case ecv_ComponentType.Attribute
                Dim attr As ICVAttribute = CType(component, ICVAttribute)
                Return attr.HasFormula OrElse attr.GetLinked(ecv_LinkType.Dependents, Nothing).Count > 0
            Case Else
                Return True
        End Select
    End Function

    ''' <summary>
    ''' The saved state of a window; never Nothing, an unsaved window gives an empty dictionary.
    ''' </summary>
    Public Shared Function LoadWindowState(ByVal sWindowName As String, ByVal analysis As ICVAnalysis) As IDictionary
        Dim state As IDictionary = Nothing
        If analysis IsNot Nothing Then state = analysis.ExtendedProperties("CurrentState_" & sWindowName)
        If state Is Nothing Then state = New ListDictionary
        Return state
    End Function

    Public Shared Sub SaveWindowState(ByVal sWindowName As String, ByVal analysis As ICVAnalysis, ByVal state As IDictionary)
        If analysis IsNot Nothing Then analysis.ExtendedProperties("CurrentState_" & sWindowName) = state
    End Sub

    ''' <summary>
    ''' Moves and sizes the window to the saved bounds; a missing value keeps the current one.
    ''' </summary>
    Public Shared Sub LoadWindowPos(ByVal window As Form, ByVal state As IDictionary)
        If state("X") Is Nothing AndAlso state("Y") Is Nothing AndAlso state("Width") Is Nothing AndAlso state("Height") Is Nothing Then Exit Sub
        Dim x As Integer = If(state("X") Is Nothing, window.Left, Convert.ToInt32(state("X")))
        Dim y As Integer = If(state("Y") Is Nothing, window.Top, Convert.ToInt32(state("Y")))
        Dim w As Integer = If(state("Width") Is Nothing, window.Width, Convert.ToInt32(state("Width")))
        Dim h As Integer = If(state("Height") Is Nothing, window.Height, Convert.ToInt32(state("Height")))
        window.Location = New Point(x, y)
        window.Size = New Size(w, h)
    End Sub

    ''' <summary>
    ''' A minimized window only records that it is not visible, keeping the bounds saved before.
    ''' </summary>
    Public Shared Sub SaveWindowPos(ByVal window As Form, ByVal state As IDictionary)
        If window.WindowState = FormWindowState.Minimized Then
            state("Visible") = False
            Exit Sub
        End If
        state("X") = window.Left
        state("Y") = window.Top
        state("Width") = window.Width
        state("Height") = window.Height
        state("Visible") = window.Visible
    End Sub
End Class
