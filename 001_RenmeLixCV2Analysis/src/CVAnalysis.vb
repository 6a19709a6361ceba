' Presents one analysis to the rest of the program: it keeps its own identity and metadata (id,
' name, path, description, author, creation and modification dates), while almost every collection
' and service it exposes is read from the shared CVAnalysisManager.Instance singleton, so all
' CVAnalysis objects see the same alerts, layers, elements, scenarios and views. Other code
' triggers notifications through the public Raise methods, each of which raises the matching event
' declared here. The class also serves as its own formula engine. Its formula helpers attach a
' formula under a temporary parent operator that carries a "__layer" local variable, read units,
' text or return type in that layer's context, and then detach the formula by setting Parent to
' Nothing. Several interface members are implemented privately and forward to public methods with
' numbered names.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Xml.XPath

Public Class CVAnalysis
    Implements ICVAnalysis
    Implements ICVFormulaEngine
    Implements ICVAnalysisEvents

    ''' <summary>
    ''' Visual Basic lets an event be raised only from inside the class that declares it, so every
    ''' event here has a public Raise method further down through which managers and collections
    ''' fire it.
    ''' </summary>
    Public Event ViewStateChanged(ByVal ViewState As ICVViewState) Implements ICVAnalysisEvents.ViewStateChanged
    Public Event ContentsChanged() Implements ICVAnalysisEvents.ContentsChanged
    Public Event AnalysisRenamed(ByVal NewName As String) Implements ICVAnalysisEvents.AnalysisRenamed
    Public Event MapFrameDeleted(ByVal DataFrameName As String) Implements ICVAnalysisEvents.MapFrameDeleted
    Public Event BeforeUpdates(ByVal Scenario As ICVScenario) Implements ICVAnalysisEvents.BeforeUpdates
    Public Event AfterUpdates(ByVal Scenario As ICVScenario) Implements ICVAnalysisEvents.AfterUpdates
    Public Event MapFrameAdded(ByVal DataFrameName As String) Implements ICVAnalysisEvents.MapFrameAdded
    Public Event AfterAttributeUpdates(ByVal Scenario As ICVScenario) Implements ICVAnalysisEvents.AfterAttributeUpdates
    Public Event ScenarioRenamed(ByVal OldName As String, ByVal Scenario As ICVScenario) Implements ICVAnalysisEvents.ScenarioRenamed
    Public Event AnalysisClosing() Implements ICVAnalysisEvents.AnalysisClosing
    Public Event ScenarioAdded(ByVal Scenario As ICVScenario) Implements ICVAnalysisEvents.ScenarioAdded
    Public Event AnalysisClosed() Implements ICVAnalysisEvents.AnalysisClosed
    Public Event ScenarioRemoved(ByVal Scenario As ICVScenario) Implements ICVAnalysisEvents.ScenarioRemoved
    Public Event ScenarioChanged(ByVal Scenario As ICVScenario) Implements ICVAnalysisEvents.ScenarioChanged
    Public Event LayerRenamed(ByVal OldName As String, ByVal Layer As ICVLayer) Implements ICVAnalysisEvents.LayerRenamed
    Public Event LayerAdded(ByVal Layer As ICVLayer) Implements ICVAnalysisEvents.LayerAdded
    Public Event LayerRemoved(ByVal Layer As ICVLayer) Implements ICVAnalysisEvents.LayerRemoved
    Public Event ViewStateRemoved(ByVal ViewState As ICVViewState) Implements ICVAnalysisEvents.ViewStateRemoved
    Public Event LayerChanged(ByVal Layer As ICVLayer) Implements ICVAnalysisEvents.LayerChanged
    Public Event ElementRenamed(ByVal OldName As String, ByVal Element As ICVElement) Implements ICVAnalysisEvents.ElementRenamed
    Public Event ElementAdded(ByVal Element As ICVElement) Implements ICVAnalysisEvents.ElementAdded
    Public Event ViewStateAdded(ByVal ViewState As ICVViewState) Implements ICVAnalysisEvents.ViewStateAdded
    Public Event ViewStateRenamed(ByVal OldName As String, ByVal ViewState As ICVViewState) Implements ICVAnalysisEvents.ViewStateRenamed
    Public Event ElementRemoved(ByVal Element As ICVElement) Implements ICVAnalysisEvents.ElementRemoved
    Public Event ChartRemoved(ByVal Chart As ICVChart) Implements ICVAnalysisEvents.ChartRemoved
    Public Event ElementChanged(ByVal Element As ICVElement) Implements ICVAnalysisEvents.ElementChanged
    Public Event ElementValueChanged(ByVal Element As ICVElement, ByVal Scenario As ICVScenario) Implements ICVAnalysisEvents.ElementValueChanged
    Public Event ElementUpdated(ByVal Element As ICVElement, ByVal Scenario As ICVScenario) Implements ICVAnalysisEvents.ElementUpdated
    Public Event FormulaChanged(ByVal Element As ICVElement) Implements ICVAnalysisEvents.FormulaChanged
    Public Event AlertRenamed(ByVal OldName As String, ByVal Alert As ICVAlert) Implements ICVAnalysisEvents.AlertRenamed
    Public Event AlertAdded(ByVal Alert As ICVAlert) Implements ICVAnalysisEvents.AlertAdded
    Public Event ChartChanged(ByVal Chart As ICVChart) Implements ICVAnalysisEvents.ChartChanged
    Public Event AlertRemoved(ByVal Alert As ICVAlert) Implements ICVAnalysisEvents.AlertRemoved
    Public Event AlertChanged(ByVal Alert As ICVAlert) Implements ICVAnalysisEvents.AlertChanged
    ''' <summary>
    ''' Both lists are passed to handlers as the same ArrayList instances the caller supplied, so a
    ''' handler that edits them changes the caller's lists.
    ''' </summary>
    Public Event AlertsActivated(ByVal ActiveAlerts As System.Collections.ArrayList, ByVal InactiveAlerts As System.Collections.ArrayList, ByVal Scenario As ICVScenario) Implements ICVAnalysisEvents.AlertsActivated
    Public Event ChartAdded(ByVal Chart As ICVChart) Implements ICVAnalysisEvents.ChartAdded
    ''' <summary>
    ''' The scenario travels as its name string here, while RaiseLayerAlertsActivated receives an
    ''' ICVScenario and converts it.
    ''' </summary>
    Public Event LayerAlertsActivated(ByVal LayerID As Integer, ByVal AlertQueries As System.Collections.ArrayList, ByVal AlertColors As System.Collections.ArrayList, ByVal Scenario As String) Implements ICVAnalysisEvents.LayerAlertsActivated
    Public Event AlertsCleared(ByVal Scenario As ICVScenario) Implements ICVAnalysisEvents.AlertsCleared
    Public Event ChartRenamed(ByVal OldName As String, ByVal Chart As ICVChart) Implements ICVAnalysisEvents.ChartRenamed
    Public Event CategoryRenamed(ByVal OldName As String, ByVal NewName As String) Implements ICVAnalysisEvents.CategoryRenamed
    Public Event CategoryAdded(ByVal Name As String) Implements ICVAnalysisEvents.CategoryAdded
    Public Event CategoryRemoved(ByVal Name As String) Implements ICVAnalysisEvents.CategoryRemoved




#Region " Properties "
    ''' <summary>
    ''' Written either through the public ID setter or the private PID setter. The Friend
    ''' constructor gives each new analysis a fresh Guid; the parameterless constructor leaves the
    ''' default value.
    ''' </summary>
    Private _ID As System.Guid
    <XMLSerialize()> Public Property ID() As System.Guid Implements ICVAnalysis.ID
        Get
            Return _ID
        End Get
        Set(ByVal Value As System.Guid)
            _ID = Value
        End Set
    End Property
    ''' <summary>
    ''' The private write-only P-properties share the public properties' backing fields. The
    ''' constructor and the Friend Set methods use them, so checks added to a P-setter apply to
    ''' internal writes. A public setter that writes its field directly bypasses those checks.
    ''' </summary>
    Private WriteOnly Property PID() As System.Guid
        Set(ByVal Value As System.Guid)
            _ID = Value
        End Set
    End Property
    Private _Name As String
    ''' <summary>
    ''' The public Name setter writes _Name directly and raises no AnalysisRenamed. Callers that
    ''' need listeners to know must call RaiseAnalysisRenamed themselves.
    ''' </summary>
    <XMLSerialize()> Public Property Name() As String Implements CV2.Analysis.ICVAnalysis.Name
        Get
            Return _Name
        End Get
        Set(ByVal Value As String)
            _Name = Value
        End Set
    End Property
    Private WriteOnly Property PName() As String
        Set(ByVal Value As String)
            _Name = Value
        End Set
    End Property
    Private _Path As String
    <XMLSerialize()> Public Property Path() As String Implements ICVAnalysis.Path
        Get
            Return _Path
        End Get
        Set(ByVal Value As String)
            _Path = Value
        End Set
    End Property
    Private WriteOnly Property PPath() As String
        Set(ByVal Value As String)
            _Path = Value
        End Set
    End Property
    Private _Description As String
    ''' <summary>
    ''' The public setter goes through PDescription, so the blank substitution applies to external
    ''' and internal writes alike.
    ''' </summary>
    <XMLSerialize()> Public Property Description() As String Implements CV2.Analysis.ICVAnalysis.Description
        Get
            Return _Description
        End Get
        Set(ByVal Value As String)
            PDescription = Value
        End Set
    End Property
    Private WriteOnly Property PDescription() As String
        Set(ByVal Value As String)
            ' In Visual Basic, comparing Nothing with "" using = gives True, so Nothing and ""
            ' both end up stored as a single space. For example, setting Description = "" and
            ' reading it back returns " ".
            If Value = "" Then Value = " "
            _Description = Value
        End Set
    End Property
    Private _Creator As String
    ''' <summary>
    ''' Author is backed by _Creator and written through PCreator, the same setter the constructor
    ''' uses for its Creator argument.
    ''' </summary>
    <XMLSerialize()> Public Property Author() As String Implements CV2.Analysis.ICVAnalysis.Author
        Get
            Return _Creator
        End Get
        Set(ByVal Value As String)
            PCreator = Value
        End Set
    End Property
    Private WriteOnly Property PCreator() As String
        Set(ByVal Value As String)
            _Creator = Value
        End Set
    End Property
    Private _CreateDate As DateTime
    <XMLSerialize()> Public Property DateCreated() As DateTime Implements ICVAnalysis.DateCreated
        Get
            Return _CreateDate
        End Get
        Set(ByVal Value As DateTime)
            _CreateDate = Value
        End Set
    End Property
    Private WriteOnly Property PCreateDate() As DateTime
        Set(ByVal Value As DateTime)
            _CreateDate = Value
        End Set
    End Property
    Private _AccessDate As DateTime
    ''' <summary>
    ''' DateModified is backed by _AccessDate and routed through PAccessDate. Nothing in this class
    ''' updates it automatically on later changes.
    ''' </summary>
    <XMLSerialize()> Public Property DateModified() As DateTime Implements CV2.Analysis.ICVAnalysis.DateModified
        Get
            Return _AccessDate
        End Get
        Set(ByVal Value As DateTime)
            PAccessDate = Value
        End Set
    End Property
    Private WriteOnly Property PAccessDate() As DateTime
        Set(ByVal Value As DateTime)
            _AccessDate = Value
        End Set
    End Property
    Private _IsCurrent As Boolean = False
    ''' <summary>
    ''' Scenarios are read from CVScenarios.Instance rather than from the Scenarios property. Each
    ''' item is converted to CVScenario by the typed loop variable, so an item of another type
    ''' throws InvalidCastException.
    ''' </summary>
    Public ReadOnly Property IsAnalysisCurrent() As Boolean
        Get
            For Each s As CVScenario In CVScenarios.Instance.GetScenarios
                ' Stops at the first scenario that is not current. If there are no scenarios, the
                ' loop never runs and the result is True.
                If s.IsCurrent = False Then Return False
            Next
            Return True
        End Get
    End Property
    Public ReadOnly Property IsComputationSuspended() As Boolean
        Get

        End Get
    End Property
    Public ReadOnly Property IsAlertsSuspended() As Boolean
        Get

        End Get
    End Property


#End Region

#Region " Methods "
    ''' <summary>
    ''' Leaves every field at its default: Nothing strings, default Guid and DateTime values, and a
    ''' Description that has not been passed through the blank substitution.
    ''' </summary>
    Public Sub New()

    End Sub
    ''' <summary>
    ''' Builds a new analysis with a fresh identity. Description passes through PDescription, so an
    ''' empty or Nothing argument becomes " ".
    ''' </summary>
    Friend Sub New(ByVal Name As String, ByVal Path As String, ByVal Description As String, ByVal Creator As String)
        PName = Name
        PPath = Path
        PDescription = Description
        PCreator = Creator
        ' Now is evaluated separately for each date, so DateCreated and DateModified can differ by
        ' a few ticks.
        PCreateDate = Now
        PAccessDate = Now
        ' Guid.NewGuid gives each analysis created this way a distinct ID.
        PID = Guid.NewGuid
    End Sub
    ''' <summary>
    ''' Friend setters used inside the assembly. They change the field only and raise no rename
    ''' event.
    ''' </summary>
    Friend Sub SetName(ByVal NewName As String)
        PName = NewName
    End Sub
    Friend Sub SetPath(ByVal NewPath As String)
        PPath = NewPath
    End Sub

    ''' <summary>
    ''' Concatenating with &amp; treats Nothing as empty. A name of "Budget" gives "(CVAnalysis)
    ''' Budget", and an unset name gives "(CVAnalysis) ".
    ''' </summary>
    Public Overrides Function ToString() As String
        Return "(CVAnalysis) " & _Name
    End Function
#End Region

#Region " ICVAnalysis "
    ''' <summary>
    ''' This collection and those below belong to the shared manager, not to this instance, so every
    ''' CVAnalysis object returns the same data.
    ''' </summary>
    ReadOnly Property Alerts() As ICVAlertCollection Implements ICVAnalysis.Alerts
        Get
            Return CVAnalysisManager.Instance.Alerts
        End Get
    End Property

    Public Property AlertsSuspended() As Boolean Implements CV2.Analysis.ICVAnalysis.AlertsSuspended
        Get

        End Get
        Set(ByVal Value As Boolean)

        End Set
    End Property

    ReadOnly Property Charts() As ICVChartCollection Implements ICVAnalysis.Charts
        Get
            Return CVAnalysisManager.Instance.Charts
        End Get
    End Property

    Public Property ComputationsSuspended() As Boolean Implements CV2.Analysis.ICVAnalysis.ComputationsSuspended
        Get

        End Get
        Set(ByVal Value As Boolean)

        End Set
    End Property
    
    ''' <summary>
    ''' Datasets, Indicators, Attributes and Assumptions build a new helper object on every read,
    ''' each wrapping the manager's collection. Two reads therefore return different wrapper
    ''' objects. Layers, Scenarios and the other plain properties return the manager's own
    ''' collection object.
    ''' </summary>
    ReadOnly Property Datasets() As ICVDatasetCollection Implements ICVAnalysis.Datasets
        Get
            Return New CVDatasetHelper(CVAnalysisManager.Instance.Layers.LayerSources)
        End Get
    End Property

    ReadOnly Property Indicators() As ICVIndicatorCollection Implements ICVAnalysis.Indicators
        Get
            ' Indicators, Attributes and Assumptions all wrap the same Elements collection, and
            ' the helper type decides which elements each view presents.
            Return New CVIndicatorsHelper(CVAnalysisManager.Instance.Elements)
        End Get
    End Property

    ReadOnly Property Attributes() As ICVAttributeCollection Implements ICVAnalysis.Attributes
        Get
            Return New CVAttributesHelper(CVAnalysisManager.Instance.Elements)
        End Get
    End Property

    ReadOnly Property Assumptions() As ICVAssumptionCollection Implements ICVAnalysis.Assumptions
        Get
            Return New CVAssumptionsHelper(CVAnalysisManager.Instance.Elements)
        End Get
    End Property

    ReadOnly Property Layers() As ICVLayerCollection Implements ICVAnalysis.Layers
        Get
            Return CVAnalysisManager.Instance.Layers
        End Get
    End Property

    ReadOnly Property Scenarios() As ICVScenarioCollection Implements ICVAnalysis.Scenarios
        Get
            Return CVAnalysisManager.Instance.Scenarios
        End Get
    End Property

    ReadOnly Property ViewStates() As ICVViewStateCollection Implements ICVAnalysis.ViewStates
        Get
            Return CVAnalysisManager.Instance.ViewStates
        End Get
    End Property

    ReadOnly Property Categories() As ICVCategoryCollection Implements ICVAnalysis.Categories
        Get
            Return CVAnalysisManager.Instance.Categories
        End Get
    End Property

    ReadOnly Property Links() As ICVLinker Implements ICVAnalysis.Links
        Get
            Return CVAnalysisManager.Instance.Links
        End Get
    End Property

    ''' <summary>
    ''' Returns a new list, so the input list is never changed. Matching elements keep their
    ''' original order.
    ''' </summary>
    Public Function FilterByCategory(ByVal Elements As System.Collections.ArrayList, ByVal Category As String) As System.Collections.ArrayList Implements ICVAnalysis.FilterByCategory
        Dim Els As New ArrayList
        Dim E As ICVElement
        ' Every item must be an ICVElement, or the loop conversion throws. An empty input list
        ' gives an empty result.
        For Each E In Elements
            ' Worked example: elements with categories "Cost", "Revenue" and "Cost", filtered by
            ' "Cost", give a list of the first and third elements.
            If E.Category = Category Then Els.Add(E)
        Next
        Return Els
    End Function

    Public Sub ForceFullUpdate() Implements ICVAnalysis.ForceFullUpdate

    End Sub
    Public Sub ForceFullUpdate(ByVal Layer As ICVLayer) Implements ICVAnalysis.ForceFullUpdate

    End Sub
    Public Sub ForceFullUpdate(ByVal Layer As ICVLayer, ByVal Scenario As ICVScenario) Implements ICVAnalysis.ForceFullUpdate

    End Sub
    ''' <summary>
    ''' Public entry for the scenario overload. Inside the class, the matching ICVAnalysis member is
    ''' private and forwards here.
    ''' </summary>
    Public Sub ForceFullUpdate3(ByVal Scenario As CV2.Analysis.ICVScenario)
    End Sub
    ''' <summary>
    ''' Implemented as a private member, so it is reachable only through an ICVAnalysis reference.
    ''' Code holding a CVAnalysis calls ForceFullUpdate3.
    ''' </summary>
    Private Sub ForceFullUpdate(ByVal Scenario As CV2.Analysis.ICVScenario) Implements CV2.Analysis.ICVAnalysis.ForceFullUpdate

        Me.ForceFullUpdate3(Scenario)
    End Sub

    Public Sub UserAttributeEdit(ByVal Scenario As CV2.Analysis.ICVScenario, ByVal Attribute As CV2.Analysis.ICVAttribute, ByVal Records As System.Collections.ArrayList) Implements CV2.Analysis.ICVAnalysis.UserAttributeEdit

    End Sub

    Public Sub ExportDelimited(ByVal Writer As System.IO.TextWriter, ByVal ElementType As CV2.Analysis.ecv_ElementType, Optional ByVal Delimiter As String = ",") Implements CV2.Analysis.ICVAnalysis.ExportDelimited

    End Sub

    ''' <summary>
    ''' Public counterpart of the private ICVAnalysis.ExportDelimited overload that takes an element
    ''' list. The default delimiter is a comma.
    ''' </summary>
    Public Sub ExportDelimited1(ByVal Writer As System.IO.TextWriter, ByVal Elements As System.Collections.ArrayList, Optional ByVal Delimiter As String = ",")

    End Sub
    ''' <summary>
    ''' Reachable only through the interface. It passes the writer, elements and delimiter on
    ''' unchanged.
    ''' </summary>
    Private Sub ExportDelimited(ByVal Writer As System.IO.TextWriter, ByVal Elements As System.Collections.ArrayList, Optional ByVal Delimiter As String = ",") Implements CV2.Analysis.ICVAnalysis.ExportDelimited
        Me.ExportDelimited1(Writer, Elements, Delimiter)
    End Sub

    ''' <summary>
    ''' Units come from the CVUnits singleton rather than from the analysis manager.
    ''' </summary>
    ReadOnly Property Units() As CV2.Analysis.ICVUnitCollection Implements CV2.Analysis.ICVAnalysis.Units
        Get
            Return CVUnits.Instance
        End Get
    End Property

    ''' <summary>
    ''' The analysis is its own formula engine, so this returns the same object. The formula methods
    ''' below reach analysis data only through the shared singletons.
    ''' </summary>
    ReadOnly Property FormulaEngine() As ICVFormulaEngine Implements ICVAnalysis.FormulaEngine
        Get
            Return Me
        End Get
    End Property
#End Region

#Region " ICVFormulaEngine "
    ''' <summary>
    ''' Only the Boolean overload is public. The ICVValue, Double and String overloads are private
    ''' interface members that forward to NewValue1, NewValue2 and NewValue3, and each of those
    ''' builds a CVValue from its argument.
    ''' </summary>
    Public Function NewValue(ByVal Value As Boolean) As CV2.Analysis.ICVValue Implements CV2.Analysis.ICVAnalysis.NewValue
        Return New CVValue(Value)
    End Function

    Public Function NewValue1(ByVal Value As CV2.Analysis.ICVValue) As CV2.Analysis.ICVValue
        Return New CVValue(Value)
    End Function
    ''' <summary>
    ''' Callable only through ICVAnalysis. It delegates to NewValue1, which builds a CVValue from an
    ''' existing ICVValue.
    ''' </summary>
    Private Function NewValue(ByVal Value As CV2.Analysis.ICVValue) As CV2.Analysis.ICVValue Implements CV2.Analysis.ICVAnalysis.NewValue
        Return Me.NewValue1(Value)
    End Function

    Public Function NewValue2(ByVal Value As Double) As CV2.Analysis.ICVValue
        Return New CVValue(Value)
    End Function
    Private Function NewValue(ByVal Value As Double) As CV2.Analysis.ICVValue Implements CV2.Analysis.ICVAnalysis.NewValue
        Return Me.NewValue2(Value)
    End Function

    Public Function NewValue3(ByVal Value As String) As CV2.Analysis.ICVValue
        Return New CVValue(Value)
    End Function
    Private Function NewValue(ByVal Value As String) As CV2.Analysis.ICVValue Implements CV2.Analysis.ICVAnalysis.NewValue
        Return Me.NewValue3(Value)
    End Function

    ''' <summary>
    ''' Range creation is handed to the CVRanges singleton, keyed by the requested range type.
    ''' </summary>
    Public Function NewRange(ByVal RangeType As ecv_RangeType) As ICVRange Implements ICVAnalysis.NewRange
        Return CVRanges.Instance.NewRange(RangeType)
    End Function

    Public Sub UpdateAnalysis(Optional ByVal ForceUpdate As Boolean = False) Implements ICVAnalysis.UpdateAnalysis

    End Sub

    Public Sub UpdateAnalysis(ByVal Scenario As ICVScenario, Optional ByVal ForceUpdate As Boolean = False) Implements ICVAnalysis.UpdateAnalysis

    End Sub

    Public Sub AssumptionChanged(ByVal Assumption As ICVAssumption, ByVal Scenario As ICVScenario) Implements ICVAnalysis.AssumptionChanged

    End Sub

    Public Sub AssumptionsChanged(ByVal Assumptions As System.Collections.ArrayList, ByVal Scenario As ICVScenario) Implements ICVAnalysis.AssumptionsChanged

    End Sub

    ''' <summary>
    ''' Saving goes through the shared manager with the given file name. The manager holds the
    ''' collections this class exposes.
    ''' </summary>
    Public Sub SaveAnalysis(ByVal FileName As String) Implements ICVAnalysis.SaveAnalysis
        CVAnalysisManager.Instance.SaveAnalysis(FileName)
    End Sub

    ''' <summary>
    ''' Disposes the shared manager, not just this object. Every collection property here reads
    ''' CVAnalysisManager.Instance, so all of them are affected.
    ''' </summary>
    Public Sub Dispose() Implements CV2.Analysis.ICVAnalysis.Dispose
        CVAnalysisManager.Instance.Dispose()
    End Sub

    Public Sub ImportAssumptions(ByVal FileName As String) Implements ICVAnalysis.ImportAssumptions

    End Sub

    Public Function MakeLayerDynamic(ByVal Layer As ICVLayer, Optional ByVal Silent As Boolean = False) As Boolean Implements ICVAnalysis.MakeLayerDynamic

    End Function
#End Region

    ''' <summary>
    ''' Each Raise method passes its arguments unchanged to the event of the same name. Handlers run
    ''' synchronously on the caller's thread in subscription order. An exception in a handler
    ''' reaches the caller and skips the handlers after it, and raising with no subscribers does
    ''' nothing.
    ''' </summary>
    Public Sub RaiseAfterAttributeUpdates(ByVal Scenario As ICVScenario) Implements ICVAnalysisEvents.RaiseAfterAttributeUpdates
        RaiseEvent AfterAttributeUpdates(Scenario)
    End Sub

    Public Sub RaiseAfterUpdates(ByVal Scenario As ICVScenario) Implements ICVAnalysisEvents.RaiseAfterUpdates
        RaiseEvent AfterUpdates(Scenario)
    End Sub

    Public Sub RaiseAlertAdded(ByVal Alert As ICVAlert) Implements ICVAnalysisEvents.RaiseAlertAdded
        RaiseEvent AlertAdded(Alert)
    End Sub

    Public Sub RaiseAlertChanged(ByVal Alert As ICVAlert) Implements ICVAnalysisEvents.RaiseAlertChanged
        RaiseEvent AlertChanged(Alert)
    End Sub

    Public Sub RaiseAlertRemoved(ByVal Alert As ICVAlert) Implements ICVAnalysisEvents.RaiseAlertRemoved
        RaiseEvent AlertRemoved(Alert)
    End Sub

    Public Sub RaiseAlertRenamed(ByVal OldName As String, ByVal Alert As ICVAlert) Implements ICVAnalysisEvents.RaiseAlertRenamed
        RaiseEvent AlertRenamed(OldName, Alert)
    End Sub

    Public Sub RaiseAlertsActivated(ByVal ActiveAlerts As System.Collections.ArrayList, ByVal InactiveAlerts As System.Collections.ArrayList, ByVal Scenario As ICVScenario) Implements ICVAnalysisEvents.RaiseAlertsActivated
        RaiseEvent AlertsActivated(ActiveAlerts, InactiveAlerts, Scenario)
    End Sub

    Public Sub RaiseAlertsCleared(ByVal Scenario As ICVScenario) Implements ICVAnalysisEvents.RaiseAlertsCleared
        RaiseEvent AlertsCleared(Scenario)
    End Sub

    Public Sub RaiseAnalysisRenamed(ByVal NewName As String) Implements ICVAnalysisEvents.RaiseAnalysisRenamed
        RaiseEvent AnalysisRenamed(NewName)
    End Sub

    ''' <summary>
    ''' BeforeUpdates and AfterUpdates are raised only when a caller invokes these methods. This
    ''' class does not enforce their pairing.
    ''' </summary>
    Public Sub RaiseBeforeUpdates(ByVal Scenario As ICVScenario) Implements ICVAnalysisEvents.RaiseBeforeUpdates
        RaiseEvent BeforeUpdates(Scenario)
    End Sub

    Public Sub RaiseCategoryAdded(ByVal Name As String) Implements ICVAnalysisEvents.RaiseCategoryAdded
        RaiseEvent CategoryAdded(Name)
    End Sub

    Public Sub RaiseCategoryRemoved(ByVal Name As String) Implements ICVAnalysisEvents.RaiseCategoryRemoved
        RaiseEvent CategoryRemoved(Name)
    End Sub

    Public Sub RaiseCategoryRenamed(ByVal OldName As String, ByVal NewName As String) Implements ICVAnalysisEvents.RaiseCategoryRenamed
        RaiseEvent CategoryRenamed(OldName, NewName)
    End Sub

    Public Sub RaiseChartAdded(ByVal Chart As ICVChart) Implements ICVAnalysisEvents.RaiseChartAdded
        RaiseEvent ChartAdded(Chart)
    End Sub

    Public Sub RaiseChartChanged(ByVal Chart As ICVChart) Implements ICVAnalysisEvents.RaiseChartChanged
        RaiseEvent ChartChanged(Chart)
    End Sub

    Public Sub RaiseChartRemoved(ByVal Chart As ICVChart) Implements ICVAnalysisEvents.RaiseChartRemoved
        RaiseEvent ChartRemoved(Chart)
    End Sub

    Public Sub RaiseChartRenamed(ByVal OldName As String, ByVal Chart As ICVChart) Implements ICVAnalysisEvents.RaiseChartRenamed
        RaiseEvent ChartRenamed(OldName, Chart)
    End Sub

    Public Sub RaiseElementAdded(ByVal Element As ICVElement) Implements ICVAnalysisEvents.RaiseElementAdded
        RaiseEvent ElementAdded(Element)
    End Sub

    Public Sub RaiseElementChanged(ByVal Element As ICVElement) Implements ICVAnalysisEvents.RaiseElementChanged
        RaiseEvent ElementChanged(Element)
    End Sub

    Public Sub RaiseElementRemoved(ByVal Element As ICVElement) Implements ICVAnalysisEvents.RaiseElementRemoved
        RaiseEvent ElementRemoved(Element)
    End Sub

    Public Sub RaiseElementRenamed(ByVal OldName As String, ByVal Element As ICVElement) Implements ICVAnalysisEvents.RaiseElementRenamed
        RaiseEvent ElementRenamed(OldName, Element)
    End Sub

    Public Sub RaiseElementUpdated(ByVal Element As ICVElement, ByVal Scenario As ICVScenario) Implements ICVAnalysisEvents.RaiseElementUpdated
        RaiseEvent ElementUpdated(Element, Scenario)
    End Sub

    Public Sub RaiseElementValueChanged(ByVal Element As ICVElement, ByVal Scenario As ICVScenario) Implements ICVAnalysisEvents.RaiseElementValueChanged
        RaiseEvent ElementValueChanged(Element, Scenario)
    End Sub

    Public Sub RaiseFormulaChanged(ByVal Element As ICVElement) Implements ICVAnalysisEvents.RaiseFormulaChanged
        RaiseEvent FormulaChanged(Element)
    End Sub

    Public Sub RaiseLayerAdded(ByVal Layer As ICVLayer) Implements ICVAnalysisEvents.RaiseLayerAdded
        RaiseEvent LayerAdded(Layer)
    End Sub

    ''' <summary>
    ''' Only the scenario's name is forwarded. A Nothing Scenario throws NullReferenceException when
    ''' Name is read, before any handler runs.
    ''' </summary>
    Public Sub RaiseLayerAlertsActivated(ByVal LayerID As Integer, ByVal AlertQueries As System.Collections.ArrayList, ByVal AlertColors As System.Collections.ArrayList, ByVal Scenario As ICVScenario) Implements ICVAnalysisEvents.RaiseLayerAlertsActivated
        RaiseEvent LayerAlertsActivated(LayerID, AlertQueries, AlertColors, Scenario.Name)
    End Sub

    Public Sub RaiseLayerChanged(ByVal Layer As ICVLayer) Implements ICVAnalysisEvents.RaiseLayerChanged
        RaiseEvent LayerChanged(Layer)
    End Sub

    Public Sub RaiseLayerRemoved(ByVal Layer As ICVLayer) Implements ICVAnalysisEvents.RaiseLayerRemoved
        RaiseEvent LayerRemoved(Layer)
    End Sub

    Public Sub RaiseLayerRenamed(ByVal OldName As String, ByVal Layer As ICVLayer) Implements ICVAnalysisEvents.RaiseLayerRenamed
        RaiseEvent LayerRenamed(OldName, Layer)
    End Sub

    Public Sub RaiseScenarioAdded(ByVal Scenario As ICVScenario) Implements ICVAnalysisEvents.RaiseScenarioAdded
        RaiseEvent ScenarioAdded(Scenario)
    End Sub

    Public Sub RaiseScenarioChanged(ByVal Scenario As ICVScenario) Implements ICVAnalysisEvents.RaiseScenarioChanged
        RaiseEvent ScenarioChanged(Scenario)
    End Sub

    Public Sub RaiseScenarioRemoved(ByVal Scenario As ICVScenario) Implements ICVAnalysisEvents.RaiseScenarioRemoved
        RaiseEvent ScenarioRemoved(Scenario)
    End Sub

    Public Sub RaiseScenarioRenamed(ByVal OldName As String, ByVal Scenario As ICVScenario) Implements ICVAnalysisEvents.RaiseScenarioRenamed
        RaiseEvent ScenarioRenamed(OldName, Scenario)
    End Sub

    Public Sub RaiseViewStateAdded(ByVal ViewState As ICVViewState) Implements ICVAnalysisEvents.RaiseViewStateAdded
        RaiseEvent ViewStateAdded(ViewState)
    End Sub

    Public Sub RaiseViewStateChanged(ByVal ViewState As ICVViewState) Implements ICVAnalysisEvents.RaiseViewStateChanged
        RaiseEvent ViewStateChanged(ViewState)
    End Sub

    Public Sub RaiseViewStateRemoved(ByVal ViewState As ICVViewState) Implements ICVAnalysisEvents.RaiseViewStateRemoved
        RaiseEvent ViewStateRemoved(ViewState)
    End Sub

    Public Sub RaiseViewStateRenamed(ByVal OldName As String, ByVal ViewState As ICVViewState) Implements ICVAnalysisEvents.RaiseViewStateRenamed
        RaiseEvent ViewStateRenamed(OldName, ViewState)
    End Sub

    ''' <summary>
    ''' AnalysisClosing and AnalysisClosed are separate calls, so any ordering between them is left
    ''' to the caller.
    ''' </summary>
    Public Sub RaiseAnalysisClosed() Implements ICVAnalysisEvents.RaiseAnalysisClosed
        RaiseEvent AnalysisClosed()
    End Sub

    Public Sub RaiseAnalysisClosing() Implements ICVAnalysisEvents.RaiseAnalysisClosing
        RaiseEvent AnalysisClosing()
    End Sub

    Public Sub RaiseMapFrameAdded(ByVal DataFrameName As String) Implements ICVAnalysisEvents.RaiseMapFrameAdded
        RaiseEvent MapFrameAdded(DataFrameName)
    End Sub

    Public Sub RaiseMapFrameDeleted(ByVal DataFrameName As String) Implements ICVAnalysisEvents.RaiseMapFrameDeleted
        RaiseEvent MapFrameDeleted(DataFrameName)
    End Sub

    Public Sub RaiseContentsChanged() Implements ICVAnalysisEvents.RaiseContentsChanged
        RaiseEvent ContentsChanged()
    End Sub


    ''' <summary>
    ''' Scans forward from StartToken for a lookup enclosed in the current argument. Comma or
    ''' CloseParen marks the end of the argument and returns Nothing. A Lookup token is parsed into
    ''' LK, and a later Lookup token replaces it. The first CloseLookup seen after a successful
    ''' parse returns LK. If StartToken is at or beyond Count, the loop never runs and the result is
    ''' Nothing.
    ''' </summary>
    Public Function GetLookup(ByVal Tokens As System.Collections.ArrayList, ByVal StartToken As Integer, ByVal HostLayerName As String) As ICVLookup Implements ICVFormulaEngine.GetLookup
        Dim i As Integer
        Dim LK As CVLookup
        For i = StartToken To Tokens.Count - 1
            ' Every token in the list must be a CVFormulaToken, or this assignment throws.
            Dim T As CVFormulaToken = Tokens(i)
            Select Case T.Type
                Case ecv_FormulaTokenType.Comma, ecv_FormulaTokenType.CloseParen
                    Return Nothing
                Case ecv_FormulaTokenType.Lookup
                    LK = CVFormulaHelper.ParseLookup(T.Text, HostLayerName)
                Case ecv_FormulaTokenType.CloseLookup
                    ' A CloseLookup seen before any Lookup token is skipped and scanning
                    ' continues. For example, tokens [Lookup, CloseLookup] return the parsed
                    ' lookup, while [Comma, Lookup, CloseLookup] return Nothing at the comma.
                    If Not LK Is Nothing Then Return LK
            End Select
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Without a host layer, the formula's own Units are returned. With one, the formula is placed
    ''' under a temporary CVOpParen whose "__layer" local variable holds the named layer, so units
    ''' are worked out in that layer's context.
    ''' </summary>
    Public Function GetUnits(ByVal Formula As ICVFormula, Optional ByVal HostLayerName As String = Nothing) As ICVFormulaUnits Implements ICVFormulaEngine.GetUnits
        Dim FU As ICVFormulaUnits
        ' In Visual Basic, HostLayerName = Nothing is True for both Nothing and "", so the second
        ' test gives the same result as the first.
        If HostLayerName = Nothing OrElse HostLayerName = "" Then
            FU = Formula.Units
        Else
            Dim P As New CVOpParen
            ' The layer is read from the shared manager's Layers by name. Any exception from that
            ' lookup propagates to the caller, unlike in GetReturnType.
            P.LocalVariable("__layer") = CVAnalysisManager.Instance.Layers(HostLayerName)
            P.Operand(0) = Formula
            FU = P.Units
            ' Assigning the operand links the formula under the wrapper, so Parent is cleared
            ' afterwards. A formula that had a parent before this call comes back with Parent
            ' Nothing, and if P.Units throws, this line is never reached.
            Formula.Parent = Nothing
        End If
        Return FU
    End Function


    ''' <summary>
    ''' Same wrap-and-detach approach as GetUnits, but the wrapper is a CVOpNoOp, so the text comes
    ''' from a no-op parent that carries the layer variable.
    ''' </summary>
    Public Function GetEnglishString(ByVal Formula As ICVFormula, Optional ByVal HostLayerName As String = Nothing) As String Implements ICVFormulaEngine.GetEnglishString
        Dim S As String
        If HostLayerName = Nothing OrElse HostLayerName = "" Then
            S = Formula.EnglishString
        Else
            Dim P As New CVOpNoOp
            P.LocalVariable("__layer") = CVAnalysisManager.Instance.Layers(HostLayerName)
            P.Operand(0) = Formula
            S = P.EnglishString
            ' Detaches the formula from the temporary CVOpNoOp. Any earlier parent is not
            ' restored.
            Formula.Parent = Nothing
        End If
        Return S
    End Function


    ''' <summary>
    ''' Unlike GetUnits and GetEnglishString, this always wraps the formula, even without a host
    ''' layer, and always clears Formula.Parent at the end.
    ''' </summary>
    Public Function GetReturnType(ByVal Formula As ICVFormula, Optional ByVal HostLayerName As String = Nothing) As ecv_FormulaReturnType Implements ICVFormulaEngine.GetReturnType
        Dim P As New CVOpParen
        If Not (HostLayerName Is Nothing OrElse HostLayerName.Length = 0) Then
            ' A failed layer lookup is swallowed. The return type is then computed without a
            ' "__layer" variable rather than the call failing.
            Try
                Dim Lyr As ICVLayer = CVAnalysisManager.Instance.Layers(HostLayerName)
                P.LocalVariable("__layer") = Lyr
            Catch ex As Exception

            End Try
        End If
        P.Operand(0) = Formula
        ' The type is read from the wrapper rather than from the formula alone, so any layer
        ' context set above takes part.
        Dim RT As ecv_FormulaReturnType = P.ReturnType
        Formula.Parent = Nothing
        Return RT
    End Function

    Public Function CreateFormula(ByVal Formula As String) As ICVFormula Implements ICVFormulaEngine.CreateFormula
        Return CVFormulaParser.ParseFormula(Formula)
    End Function

    Public Function CreateFormulaParser(Optional ByVal Formula As String = Nothing) As ICVFormulaParser Implements ICVFormulaEngine.CreateFormulaParser
        ' Nothing and "" both give a parser built without a formula.
        If Formula Is Nothing OrElse Formula = "" Then Return New CVFormulaParser Else Return New CVFormulaParser(Formula)
    End Function

    ''' <summary>
    ''' Matching is case-insensitive because the name is lower-cased first. A Nothing name throws
    ''' NullReferenceException at ToLower.
    ''' </summary>
    Public Function CreateOperator(ByVal Name As String) As ICVFormula Implements ICVFormulaEngine.CreateOperator
        Dim O As ICVFormula
        Select Case Name.ToLower
            Case "empty"
                ' "empty" and "noop" are built directly rather than looked up. For example, "NoOp"
                ' yields a new CVOpNoOp.
                O = New CVOpEmpty
            Case "noop"
                O = New CVOpNoOp
            Case Else
                ' Every other name is looked up in the parser's operator table, and the result is
                ' that entry's Clone rather than the registered object itself. How an unknown name
                ' is handled depends on that lookup.
                O = CVFormulaParser.[Operator](Name.ToLower).Clone
        End Select
        Return O
    End Function

    Public Function IsUserInput(ByVal Formula As ICVFormula) As Boolean Implements ICVFormulaEngine.IsUserInput
        Return CVFormulaInfo.IsFormulaUserInput(Formula)
    End Function

    Public Function CreateVariable(ByVal Name As String) As ICVFormula Implements ICVFormulaEngine.CreateVariable
        ' The name is stored in a new CVOpVariable. Resolving it is left to whatever evaluates the
        ' formula later.
        Return New CVOpVariable(Name)
    End Function

    Public Function CreateConstant(ByVal Name As String, ByVal Value As Object, ByVal ReturnType As ecv_FormulaReturnType) As ICVFormula Implements ICVFormulaEngine.CreateConstant
        ' Name, value and declared return type pass straight to a new CVOpConstant. The value is
        ' not checked against ReturnType here.
        Return New CVOpConstant(Name, Value, ReturnType)
    End Function

    Public Function GetOperators(ByVal OperatorType As CV2.Analysis.ecv_OperatorType) As System.Collections.ArrayList Implements CV2.Analysis.ICVFormulaEngine.GetOperators
        ' Operator lists by type come from CVFormulaParser, the same source CreateOperator clones
        ' from.
        Return CVFormulaParser.GetOperators(OperatorType)
    End Function

    Public Function CreateErrorCollector() As CV2.Analysis.ICVFormulaErrorCollector Implements CV2.Analysis.ICVFormulaEngine.CreateErrorCollector
        ' Each call returns a new, separate error collector.
        Return New CVFormulaErrorCollector
    End Function


    Public Function GetReferentElements(ByVal Formula As CV2.Analysis.ICVFormula, ByVal HostLayerName As String) As System.Collections.ArrayList Implements CV2.Analysis.ICVFormulaEngine.GetReferentElements
        ' The host layer name is passed through so element references can be resolved relative to
        ' that layer.
        Return CVFormulaInfo.GetReferentElements(Formula, HostLayerName)
    End Function

    Public Function GetLookupStrings(ByVal Lookup As String, ByVal HostLayerName As String) As System.Collections.ArrayList Implements CV2.Analysis.ICVFormulaEngine.GetLookupStrings
        ' Lookup text is split into its parts by CVFormulaHelper in the context of the host layer.
        Return CVFormulaHelper.GetLookupStrings(Lookup, HostLayerName)
    End Function

    Public Function ParseLookup(ByVal Lookup As String, ByVal HostLayerName As String) As CV2.Analysis.ICVLookup Implements CV2.Analysis.ICVFormulaEngine.ParseLookup
        ' The same parser GetLookup uses for Lookup tokens, exposed here for a single lookup
        ' string.
        Return CVFormulaHelper.ParseLookup(Lookup, HostLayerName)
    End Function


End Class
