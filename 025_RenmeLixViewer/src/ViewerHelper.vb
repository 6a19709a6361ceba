''' <summary>
''' Names of analysis components as the property browser shows and links them.
''' </summary>
Friend MustInherit Class ViewerHelper

    ''' <summary>
    ''' "Type:Name", or "Attribute:Layer:Name" for attributes, whose names repeat across layers.
    ''' InfoViewer.FollowLink reads these back.
    ''' </summary>
    Public Shared Function GetFQComponentName(ByVal component As ICVAnalysisComponent) As String
        ' Attributes put their layer's name between type and name, so an attribute "Area" on a
        ' layer "Parcels" gives "Attribute:Parcels:Area". The cast to ICVAttribute is reached only
        ' when ComponentType is Attribute.
        If component.ComponentType = ecv_ComponentType.Attribute Then
            Return "Attribute:" & CType(component, ICVAttribute).Layer.Name & ":" & component.Name
        Else
            ' Every other type is prefixed with its capitalised resource string rather than a
            ' literal word, so an indicator "Total" gives the loaded "str_indicator" text followed
            ' by ":Total".
            Return GetComponentTypeString(component, True) & ":" & component.Name
        End If
    End Function

    Public Shared Function GetComponentTypeString(ByVal component As ICVAnalysisComponent, Optional ByVal bCapitalize As Boolean = True) As String
        ' Forwards the component's type, so callers holding a component and callers holding only
        ' the enum get the same text.
        Return GetComponentTypeString(component.ComponentType, bCapitalize)
    End Function

    Public Shared Function GetComponentTypeString(ByVal type As ecv_ComponentType, Optional ByVal bCapitalize As Boolean = True) As String
        ' Each listed type maps to its own resource key, and bCapitalize is passed to
        ' ResourceLoader.LoadString unchanged.
        Select Case type
            Case ecv_ComponentType.Alert
                Return ResourceLoader.LoadString("str_alert", bCapitalize)
            Case ecv_ComponentType.Assumption
                Return ResourceLoader.LoadString("str_assumption", bCapitalize)
            Case ecv_ComponentType.Attribute
                Return ResourceLoader.LoadString("str_attribute", bCapitalize)
            Case ecv_ComponentType.Chart
                Return ResourceLoader.LoadString("str_chart", bCapitalize)
            Case ecv_ComponentType.Indicator
                Return ResourceLoader.LoadString("str_indicator", bCapitalize)
            Case ecv_ComponentType.Layer
                Return ResourceLoader.LoadString("str_layer", bCapitalize)
            Case ecv_ComponentType.Category
                Return ResourceLoader.LoadString("str_category", bCapitalize)
            Case ecv_ComponentType.Scenario
                Return ResourceLoader.LoadString("str_scenario", bCapitalize)
            Case Else
                ' A type outside these eight cases gives a readable text naming the enum value
                ' instead of throwing.
                Return "ERROR: Unknown component type '" & type.ToString() & "'"
        End Select
    End Function
End Class
