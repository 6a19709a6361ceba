''' <summary>
''' Represents a scenario object.
''' </summary>
''' <remarks>
''' INTERNAL USE ONLY. This object is meant for internal use only, as it exposes members not appropriate for external interaction.
''' Do not set the values of the properties as it might destabilize the application.
''' </remarks>
Public Class CVScenario
    Implements ICVScenario

#Region " Constructor "
    ''' <summary>
    ''' Leaves every field at its type default (Nothing name and description, default Guid, zero
    ''' ArcFrameID and CreateDate), so the public setters must fill them in afterwards; the
    ''' Description rule that replaces empty text with a space does not run here.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' CVScenarios.NewScenario builds scenarios through this constructor, which stamps the local
    ''' time and a fresh Guid. It assigns through the private P setters, so a Description of "" is
    ''' stored as " " just as it would be through the public setter.
    ''' </summary>
    Friend Sub New(ByVal Name As String, ByVal ArcFrameID As Integer, ByVal Description As String)
        PName = Name
        PArcFrameID = ArcFrameID
        PDescription = Description
        PCreateDate = Now()
        PID = Guid.NewGuid
    End Sub
#End Region

#Region " ID Property "
    <XMLSerialize(-1)> _
    Public Property ID() As System.Guid
        Get
            Return _ID
        End Get
        Set(ByVal Value As Guid)
            PID = Value
        End Set
    End Property
    ''' <summary>
    ''' Each public setter and the Friend members write through a private write-only P property, so
    ''' every path into a field shares one assignment point.
    ''' </summary>
    Private WriteOnly Property PID() As System.Guid
        Set(ByVal Value As Guid)
            _ID = Value
        End Set
    End Property

    Private _ID As Guid
#End Region

#Region " Name Property "
    <XMLSerialize(-1)> _
    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(ByVal Value As String)
            PName = Value
        End Set
    End Property
    Private WriteOnly Property PName() As String
        Set(ByVal Value As String)
            _Name = Value
        End Set
    End Property

    ''' <summary>
    ''' RenameScenario calls this to change the name. It does not check the name for uniqueness, so
    ''' the caller must pass it through CVScenarios.GetValidName first.
    ''' </summary>
    Friend Sub SetName(ByVal Name As String)
        PName = Name
    End Sub

    Private _Name As String
#End Region

#Region " ArcFrameID Property "
    <XMLSerialize(-1)> _
    Public Property ArcFrameID() As Integer
        Get
            Return _ArcFrameID
        End Get
        Set(ByVal Value As Integer)
            PArcFrameID = Value
        End Set
    End Property
    Private WriteOnly Property PArcFrameID() As Integer
        Set(ByVal Value As Integer)
            _ArcFrameID = Value
        End Set
    End Property

    Private _ArcFrameID As Integer
#End Region

#Region " Description Property "
    <XMLSerialize(-1)> _
    Public Property Description() As String Implements ICVScenario.Description
        Get
            Return _Description
        End Get
        Set(ByVal Value As String)
            PDescription = Value
        End Set
    End Property
    Private WriteOnly Property PDescription() As String
        Set(ByVal Value As String)
            ' In VB, a Nothing string also compares equal to "", so both are stored as a single
            ' space. Description is therefore never empty once a value has been set through here.
            If Value = "" Then Value = " "
            _Description = Value
        End Set
    End Property

    Private _Description As String
#End Region

#Region " CreateDate Property "
    <XMLSerialize(-1)> _
    Public Property CreateDate() As Date Implements ICVScenario.CreateDate
        Get
            Return _CreateDate
        End Get
        Set(ByVal Value As Date)
            PCreateDate = Value
        End Set
    End Property
    Private WriteOnly Property PCreateDate() As Date
        Set(ByVal Value As Date)
            _CreateDate = Value
        End Set
    End Property

    Private _CreateDate As Date
#End Region

    ''' <summary>
    ''' Worked out on each read from the delayed list rather than stored. An empty list gives True,
    ''' and one delayed element gives False. If DelayedSchedule is ever assigned Nothing, this
    ''' getter throws.
    ''' </summary>
    Public ReadOnly Property IsCurrent() As Boolean
        Get
            Return _DelayedSchedule.Count = 0
        End Get
    End Property

#Region " DelayedSchedule Property "
    Public Property DelayedSchedule() As ArrayList Implements ICVScenario.DelayedSchedule
        Get
            Return _DelayedSchedule
        End Get
        Set(ByVal Value As ArrayList)
            _DelayedSchedule = Value
        End Set
    End Property

    ' NOTE!!! The delayed schedule MUST be cleared when the current
    ' scenario is switched, to bring all the variables into
    ' sync with the current scenario!!
    Private _IsCurrent As Boolean = False
    ''' <summary>
    ''' Starts empty, so a new scenario reports IsCurrent as True. CVScheduler.DelaySchedule takes a
    ''' list like this by reference, adds elements to it and may replace it.
    ''' </summary>
    Private _DelayedSchedule As New ArrayList()
#End Region
    
    ''' <summary>
    ''' For example, a scenario named "Base" prints as "(Scenario) Base".
    ''' </summary>
    Public Overrides Function ToString() As String
        Return "(Scenario) " + _Name
    End Function

#Region " Interface ICVScenario "
    ''' <summary>
    ''' These explicit ICVScenario members are private and only forward to the public properties, so
    ''' code holding the interface sees read-only Name, ID and ArcFrameID.
    ''' </summary>
    Private ReadOnly Property Name1() As String Implements ICVScenario.Name
        Get
            Return Name
        End Get
    End Property

    Private ReadOnly Property ID1() As System.Guid Implements ICVScenario.ID
        Get
            Return ID
        End Get
    End Property

    Private ReadOnly Property ArcFrameID1() As Integer Implements ICVScenario.ArcFrameID
        Get
            Return ArcFrameID
        End Get
    End Property
#End Region

End Class
