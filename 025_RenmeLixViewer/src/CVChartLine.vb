''' <summary>
''' A reference line in a chart. It either holds a constant Value, optionally tied to an alert,
''' or takes its value per scenario from an assumption or indicator.
''' </summary>
Friend Class CVChartLine
    Implements ICVChartLine

#Region "Class fields"

    Dim _ID As Guid
    Dim _AlertID As Guid
    Dim _Label As String
    Dim _Color As Integer
    Dim _Value As Double
    Dim _Chart As ICVChart
    Dim _Alert As ICVAlert
    Dim _Element As ICVElement
    Dim _ElementID As Guid

#End Region

#Region "Properties"

    '/ Gets or sets the ID for this chart line
    Public Property ID() As Guid Implements ICVChartLine.ID
        Get
            Return _ID
        End Get
        Set(Value As Guid)
            PID = Value
        End Set
    End Property
    '/Set the value of ID
    Private WriteOnly Property PID() As Guid
        Set(value As Guid)
            _ID = value
        End Set
    End Property

    '/ When you read this from the managed object at kernel layer through the COM interface, 
    '/ a Nothing value gets translated into a Guid.Empty, and the managed object vartypes the
    '/ Alert variable to Nothing
    '/ When you write this to the managed object, the code checks to see if the value being sent
    '/ is Nothing--if so the AlertID is set to Guid.Empty, otherwise the proper value is copied.
    '/ When the managed object writes the AlertID, the 'Alert' variable must be vartyped to Nothing
    '/ since it is a different object; the object can be re-synched with the AnalysisManager object
    '/ after the AlertID is written.
    Public Property Alert() As ICVAlert Implements ICVChartLine.Alert
        Get
            ' Guid.Empty stands for no alert. The alert is looked up by ID in the analysis's
            ' Alerts and cached, so Chart must be set first.
            If _AlertID.Equals(Guid.Empty) Then
                Alert = Nothing
            Else
                If _Alert Is Nothing Then
                    _Alert = _Chart.Analysis.Alerts.Item(_AlertID)
                End If
                Return _Alert
            End If
        End Get
        Set(Value As ICVAlert)
            If Value Is Nothing Then
                PAlertID = Guid.Empty
            Else
                ' Only the ID is kept here; the alert object is looked up again on the next
                ' read.
                PAlertID = Value.ID
            End If
        End Set
    End Property

    '/Set the value of AlertID
    Private WriteOnly Property PAlertID() As Guid
        Set(value As Guid)
            ' Writing the ID drops the cached alert, so the alert is re-synced from the
            ' analysis on the next read.
            _AlertID = value
            _Alert = Nothing
        End Set
    End Property

    '/ When you write this to the managed object, the code checks to see if the value being sent
    '/ is Nothing--if so the AlertID is set to Guid.Empty, otherwise the proper value is copied.
    '/ When the managed object writes the AlertID, the 'Alert' variable must be vartyped to Nothing
    '/ since it is a different object; the object can be re-synched with the AnalysisManager object
    '/ after the AlertID is written.
    Public Property AlertID() As Guid
        Get
            ' A cached alert's own ID takes precedence over the stored ID.
            If _Alert Is Nothing Then
                AlertID = _AlertID
            Else
                AlertID = _Alert.ID()
            End If
        End Get
        Set(Value As Guid)
            PAlertID = Value
        End Set
    End Property

    '/ Gets or sets the Label for this chart line
    Public Property Label() As String Implements ICVChartLine.Label
        Get
            Return _Label
        End Get
        Set(Value As String)
            PLabel = Value
        End Set
    End Property
    '/Set the value of Label
    Private WriteOnly Property PLabel() As String
        Set(value As String)
            _Label = value
        End Set
    End Property

    '/ Gets or sets the Color of the chart line
    Private Property ICVChartLine_Color As Color Implements ICVChartLine.Color
        Get
            ' Converts between the interface's System.Drawing.Color and the stored ARGB
            ' integer.
            Return System.Drawing.Color.FromArgb(Me.Color)
        End Get
        Set(Value As Color)
            Me.Color = Value.ToArgb
        End Set
    End Property

    '/ Gets or sets the Color value of the chart line
    Public Property Color() As Integer
        Get
            Return _Color
        End Get
        Set(value As Integer)
            PColor = value
        End Set
    End Property
    '/Set the value of Color
    Private WriteOnly Property PColor() As Integer
        Set(value As Integer)
            _Color = value
        End Set
    End Property

    '/ Gets or sets the Value of the line
    Public Property Value() As Double Implements ICVChartLine.Value
        Get
            ' When the line is tied to an assumption or indicator, the stored value is
            ' overwritten with -1 on every read, and ScenarioValue gives the per-scenario
            ' number. Infinity and NaN read as 0.
            If Not (Element Is Nothing) Then
                If Element.ComponentType = ecv_ComponentType.Assumption OrElse Element.ComponentType = ecv_ComponentType.Indicator Then
                    _Value = -1
                End If
            End If
            Value = _Value
            If Double.IsInfinity(Value) OrElse Double.IsNaN(Value) Then
                Value = 0
            End If
        End Get
        Set(Value As Double)
            ' This setter stores infinity and NaN as given; only the getters turn them into 0.
            PValue = Value
        End Set
    End Property
    '/Set the value of Value
    Private WriteOnly Property PValue() As Double
        Set(value As Double)
            _Value = value
        End Set
    End Property

    '/ Gets or sets the Chart object that this chart line belongs to
    Public Property Chart() As ICVChart
        Get
            Return _Chart
        End Get
        Set(Value As ICVChart)
            _Chart = Value
        End Set
    End Property
    '/ The Element parameter should be vartyped to Nothing when it's returned from the C++ dll
    '/ level to managed level, as a Guid that defaults to Guid.Empty; this GUID can then be used
    '/ to find the other object, either an assumption or an indicator.
    Public Property Element() As ICVElement Implements ICVChartLine.Element
        Get
            ' Guid.Empty stands for no element. The lookup searches every component type and
            ' caches the result, so Chart must be set first.
            If _ElementID.Equals(Guid.Empty) Then
                Element = Nothing
            Else
                If _Element Is Nothing Then
                    _Element = _Chart.Analysis.FindComponent(_ElementID, ecv_ComponentType.All)
                    If Not (TypeOf (_Element) Is ICVAssumption OrElse TypeOf (_Element) Is ICVIndicator) Then _Element = Nothing
                End If
                Return _Element
            End If
        End Get
        Set(Value As ICVElement)
            ' Only assumptions and indicators are accepted. Anything else is stored as
            ' Guid.Empty, which has the same meaning as Nothing.
            If Value Is Nothing Then
                _ElementID = Guid.Empty
            ElseIf TypeOf (Value) Is ICVAssumption OrElse TypeOf (Value) Is ICVIndicator Then
                _ElementID = Value.ID
            Else
                _ElementID = Guid.Empty
            End If
            _Element = Nothing
        End Set
    End Property

    '/ The ElementID parameter should be made a Guid here before being sent to the C++ dll layer; 
    '/ Guid.Empty will have the same meaning as 'Nothing'.
    Public Property ElementID() As Guid
        Get
            ' Returns the cached element's ID when one is held, otherwise the stored ID.
            If _Element Is Nothing Then
                ElementID = _ElementID
            Else
                ElementID = _Element.ID()
            End If
        End Get
        Set(Value As Guid)
            _ElementID = Value
            _Element = Nothing
        End Set
    End Property

#End Region

#Region "Methods"

    '/ returns the the scenario value
    Public ReadOnly Property ScenarioValue(CurrentScenario As ICVScenario) As Double
        Get
            ' Returns the element's number for the given scenario, or Value when there is no
            ' element. Non-finite results become 0.
            If Not (Element Is Nothing) Then
                If TypeOf (Element) Is ICVAssumption OrElse TypeOf (Element) Is ICVIndicator Then
                    Select Case Element.ComponentType
                        Case ecv_ComponentType.Assumption
                            ScenarioValue = CType(Element, ICVAssumption).Item(CurrentScenario).AsNumber
                        Case ecv_ComponentType.Indicator
                            ScenarioValue = CType(Element, ICVIndicator).Item(CurrentScenario).AsNumber
                        Case Else
                            ScenarioValue = Value
                    End Select
                Else
                    ScenarioValue = Value
                End If
            Else
                ScenarioValue = Value
            End If
            If Double.IsInfinity(ScenarioValue) OrElse Double.IsNaN(ScenarioValue) Then
                ScenarioValue = 0
            End If
            Return ScenarioValue
        End Get
    End Property

#End Region

#Region "Constructors"

    '/
    '/ Constructor used for chart creation
    '/
    Public Sub New(Chart As ICVChart)
        ' No ID is assigned here, so ID stays Guid.Empty until it is set.
        _Chart = Chart
    End Sub
    '/
    '/Constructor to handle creating the values needed when converting a line constant to a managed object
    '/
    Friend Sub New(Chart As ICVChart, Alert As ICVAlert, Label As String, Color As Color, Value As Double)
        _Chart = Chart
        ' A constant line: no element is set, so Value returns the stored constant.
        If Not (Alert Is Nothing) Then PAlertID = Alert.ID Else PAlertID = Guid.Empty
        PLabel = Label
        PColor = Color.ToArgb
        PValue = Value
        PID = Guid.NewGuid
    End Sub
    '/
    '/Constructor to handle adding custon variables as chart lines
    '/
    Friend Sub New(chrt As ICVChart, elem As ICVElement, labl As String, col As Color)
        _Chart = chrt
        ' This goes through the Element setter, so an element that is neither an assumption
        ' nor an indicator leaves the ID empty.
        If Not (elem Is Nothing) Then Element = elem Else _ElementID = Guid.Empty
        PLabel = labl
        PColor = col.ToArgb
        ' -1 is a placeholder; the line's number comes from the element through ScenarioValue.
        PValue = -1
        PID = Guid.NewGuid
    End Sub

#End Region


End Class
