' Forwards each interface member that callers use to the member the class itself exposes, with one
' call per member and no logic of its own. What a key matches, what a miss returns and what is
' thrown are all decided by the target lookup. Private implementations are reachable only through
' an interface reference. The Default Item properties on CVCategories, CVLayers and CVViewStates
' also give indexer syntax on the class itself. Changing a target's key rules therefore changes
' these interface members too.
Imports ESRI.ArcGIS.PublisherControls

' The interface members that the callers use and the classes hold under other names: the
' collections' default Item and ItemByID, an element's value by scenario, a chart item's target
' value and the document's maps by index.

Partial Friend Class CVScenarios
    Private ReadOnly Property ICVScenarioCollection_Item(ByVal Key As Object) As ICVScenario Implements ICVScenarioCollection.Item
        Get
            Return Me.Scenario(Key)
        End Get
    End Property

    ''' <summary>
    ''' Passes the Guid as an ordinary key, so it depends on Scenario accepting a Guid; the other
    ''' ItemByID functions below rely on the same thing for their own lookups.
    ''' </summary>
    Public Function ItemByID(ByVal ID As Guid) As ICVScenario Implements ICVScenarioCollection.ItemByID
        Return Me.Scenario(ID)
    End Function
End Class

Partial Friend Class CVAssumptionCollection
    Private ReadOnly Property ICVAssumptionCollection_Item(ByVal Key As Object) As ICVAssumption Implements ICVAssumptionCollection.Item
        Get
            Return Me.Assumption(Key)
        End Get
    End Property

    Public Function ItemByID(ByVal ID As Guid) As ICVAssumption Implements ICVAssumptionCollection.ItemByID
        Return Me.Assumption(ID)
    End Function
End Class

Partial Friend Class CVIndicatorsCollection
    Private ReadOnly Property ICVIndicatorCollection_Item(ByVal Key As Object) As ICVIndicator Implements ICVIndicatorCollection.Item
        Get
            Return Me.Indicator(Key)
        End Get
    End Property

    Public Function ItemByID(ByVal ID As Guid) As ICVIndicator Implements ICVIndicatorCollection.ItemByID
        Return Me.Indicator(ID)
    End Function
End Class

Partial Friend Class CVAlerts
    Private ReadOnly Property ICVAlertCollection_Item(ByVal Key As Object) As ICVAlert Implements ICVAlertCollection.Item
        Get
            Return Me.Alert(Key)
        End Get
    End Property

    Public Function ItemByID(ByVal ID As Guid) As ICVAlert Implements ICVAlertCollection.ItemByID
        Return Me.Alert(ID)
    End Function
End Class

Partial Friend Class CVCategories
    Default Public ReadOnly Property Item(ByVal Key As Object) As ICVCategory Implements ICVCategoryCollection.Item
        Get
            Return Me.Category(Key)
        End Get
    End Property
End Class

Partial Friend Class CVLayers
    ''' <summary>
    ''' Layer treats an Integer key as an ArcLayerID, not a position, and returns Nothing when none
    ''' matches; for example IndexOf(7) calls this to find the layer whose ArcLayerID is 7 before
    ''' the base lookup.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal Key As Object) As ICVLayer Implements ICVLayerCollection.Item
        Get
            Return Me.Layer(Key)
        End Get
    End Property
End Class

Partial Friend Class CVCharts
    Private ReadOnly Property ICVChartCollection_Item(ByVal Key As Object) As ICVChart Implements ICVChartCollection.Item
        Get
            Return Me.Chart(Key)
        End Get
    End Property
End Class

Partial Friend Class CVLayerSource
    Private ReadOnly Property ICVDatasetAttributeCollection_Item(ByVal Key As Object) As ICVAttribute Implements ICVDatasetAttributeCollection.Item
        Get
            Return Me.Attribute(Key)
        End Get
    End Property
End Class

Partial Friend Class CVViewStates
    ''' <summary>
    ''' Default but tied to no interface member, so it serves only code holding a CVViewStates
    ''' reference.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal Key As Object) As ICVViewState
        Get
            Return Me.ViewState(Key)
        End Get
    End Property
End Class

Partial Friend Class CVElement
    ''' <summary>
    ''' Value and Item are two interface names for one per-scenario value; both go through Value, so
    ''' a subclass override of MyGetValue or MySetValue applies to either.
    ''' </summary>
    Private Property ICVElement_Value(ByVal Scenario As ICVScenario) As ICVValue Implements ICVElement.Value
        Get
            Return Me.Value(Scenario)
        End Get
        Set(ByVal Value As ICVValue)
            Me.Value(Scenario) = Value
        End Set
    End Property

    Private Property ICVElement_Item(ByVal Scenario As ICVScenario) As ICVValue Implements ICVElement.Item
        Get
            Return Me.Value(Scenario)
        End Get
        Set(ByVal Value As ICVValue)
            Me.Value(Scenario) = Value
        End Set
    End Property
End Class

Partial Friend Class CVChartItem
    ''' <summary>
    ''' Read-only here: the interface gets the target scenario's value as a Double and cannot set it
    ''' through this member.
    ''' </summary>
    Private ReadOnly Property ICVChartItem_Value(ByVal Scenario As ICVScenario) As Double Implements ICVChartItem.Value
        Get
            Return Me.TargetScenarioValue(Scenario)
        End Get
    End Property
End Class

Partial Friend Class ViewerDocument
    Private ReadOnly Property ICVDocument_Map(ByVal iIndex As Integer) As ARMap Implements ICVDocument.Map
        Get
            Return Me.Map(iIndex)
        End Get
    End Property
End Class

Partial Friend Class CVDependencyList
    Implements ICVComponentList

    ''' <summary>
    ''' The Implements clause sits with this partial class, so CVDependencyList becomes an
    ''' ICVComponentList here.
    ''' </summary>
    Private Function ICVComponentList_GetComponentList() As ArrayList Implements ICVComponentList.GetComponentList
        Return Me.GetComponentList()
    End Function
End Class

Partial Friend Class ARCursor
    Implements ICVDatasetEdit

    Private ReadOnly Property ICVDatasetEdit_ARFeatureCount() As Integer Implements ICVDatasetEdit.ARFeatureCount
        Get
            Return Me.ARFeatureCount
        End Get
    End Property
End Class
