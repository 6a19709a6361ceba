''' <summary>
''' This class is not intented for use outside of the API DLL.
''' </summary>
Friend Class CVScenario
    Implements ICVScenario

    Private _ID As System.Guid
    Private _Name As String
    Private _ArcFrameID As Integer
    Private _Description As String
    Private _Analysis As ICVAnalysis
    Private _Map As ESRI.ArcGIS.PublisherControls.ARMap
    Private _IsCurrent As Boolean = False

    ' scenario schedule
    Private _DelayedSchedule As New CVDependencyList

    Public Property Analysis() As ICVAnalysis Implements ICVAnalysisComponent.Analysis
        Get
            Return _Analysis
        End Get
        Set(ByVal Value As ICVAnalysis)
            _Analysis = Value
        End Set
    End Property

    Public ReadOnly Property Map() As ESRI.ArcGIS.PublisherControls.ARMap Implements ICVScenario.Map
        Get
            ' The map is found by scenario name and cached once found. A Nothing result is
            ' searched again on every read.
            If _Map Is Nothing Then _Map = Analysis.Document.FindMap(Name)
            Return _Map
        End Get
    End Property

    ' Public Properties which are implemented by ICVScenario ======================================

    Public ReadOnly Property ComponentType() As ecv_ComponentType Implements ICVAnalysisComponent.ComponentType
        Get
            Return ecv_ComponentType.Scenario
        End Get
    End Property

    Public ReadOnly Property Dependents() As CVDependencyList Implements ICVAnalysisComponent.Dependents
        Get
            Return New CVDependencyList 'scenarios have no dependents
        End Get
    End Property

    Public ReadOnly Property Precedents() As CVDependencyList Implements ICVAnalysisComponent.Precedents
        Get
            Return New CVDependencyList 'scenarios have no precedents
        End Get
    End Property

    ''' <summary>
    ''' The scenario's unique identifier.
    ''' </summary>
    ''' <value>Guid</value>
    Public Property ID() As Guid Implements ICVAnalysisComponent.ID
        Get
            Return _ID
        End Get
        Set(ByVal Value As Guid)
            _ID = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the scenario name. Length is truncated to 50 characters.
    ''' </summary>
    ''' <value>String. Longer than 50 characters is truncated to first 50.</value>
    Public Property Name() As String Implements ICVAnalysisComponent.Name
        Get
            Return _Name
        End Get
        Set(ByVal Value As String)
            ' Names over 50 characters keep their first 50. The map lookup then uses the shortened
            ' name. A Nothing value throws.
            If Value.Length > 50 Then Value = Left(Value, 50)
            _Name = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the scenario DataFrame ID.
    ''' </summary>
    ''' <value>The DataFrame ID for the scenario.</value>
    Public Property ArcFrameID() As Integer Implements ICVScenario.ArcFrameID
        Get
            Return _ArcFrameID
        End Get
        Set(ByVal value As Integer)
            _ArcFrameID = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the scenario description.
    ''' </summary>
    ''' <value>String. Any length is OK.</value>
    Public Property Description() As String Implements ICVAnalysisComponent.Description
        Get
            Return _Description
        End Get
        Set(ByVal Value As String)
            _Description = Value
        End Set
    End Property

    ''' <summary>
    ''' The scenario's schedule.
    ''' </summary>
    ''' <value>Dependencies</value>
    Public Property DelayedSchedule() As CVDependencyList Implements ICVScenario.DelayedSchedule
        Get
            Return Me._DelayedSchedule
        End Get
        Set(ByVal value As CVDependencyList)
            Me._DelayedSchedule = value
        End Set
    End Property

    ''' <summary>
    ''' Gets the full name of the scenario.
    ''' </summary>
    ''' <value>"Scenario:" & Name.</value>
    Public ReadOnly Property FullName() As String Implements ICVAnalysisComponent.FullName
        Get
            Return "Scenario:" & Name
        End Get
    End Property

    ' Public events which are implemented by ICVScenario ==========================================

    ''' <summary>
    ''' Raised when a scenario name has changed.
    ''' </summary>
    Public Event NameChanged As ICVScenario.NameChangedEventHandler Implements ICVScenario.NameChanged

    Public Sub New(ByVal analysis As ICVAnalysis)
        ' set the analysis
        _Analysis = analysis
    End Sub

    Friend Sub New(ByVal analysis As ICVAnalysis, ByVal Name As String, ByVal ArcFrameID As Integer, ByVal Description As String)
        Me.New(analysis)
        ' Setting through the property applies the 50-character limit.
        Me.Name = Name
        Me.ArcFrameID = ArcFrameID
        Me.Description = Description
        ' must regenerate ID. Otherwise you have a dictionary key dup
        ID = Guid.NewGuid
    End Sub


    ''' <summary>
    ''' Same as setting Name; it does not raise NameChanged.
    ''' </summary>
    Friend Sub SetName(ByVal Name As String)
        Me.Name = Name
    End Sub


    Public Overrides Function ToString() As String
        Return "(Scenario) " & _Name
    End Function

    Public Sub Init() Implements ICVScenario.Init
        Try
            ' A failed lookup leaves Map as Nothing, and the Map property retries on its next
            ' read.
            _Map = Analysis.Document.FindMap(Name)
        Catch ex As Exception
            _Map = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' This implements the Dispose pattern so references and external resources can be freed now.
    ''' </summary>
    Public Sub Dispose() Implements ICVScenario.Dispose
        ' Only the map reference is dropped. A later read of Map looks it up again.
        _Map = Nothing
    End Sub

    ''' <summary>
    ''' NameChanged is raised only through this method, never by the Name setter.
    ''' </summary>
    Protected Overridable Sub OnNameChanged(ByVal e As DataFrameRenamedEventArgs)
        RaiseEvent NameChanged(Me, e)
    End Sub

End Class
