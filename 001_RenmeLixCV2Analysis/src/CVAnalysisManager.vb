#Region "Namespaces"

Imports RenmeLix.CV2.BaseTypes
Imports RenmeLix.CV2.BaseTypes.GUID
Imports RenmeLix.CV2.Geometry
Imports RenmeLix.CV2.Base

Imports System.Collections.Generic
Imports System.Data.Odbc
Imports System.Data.SqlClient
Imports System.Reflection
Imports System.Xml

Imports LongType = System.Int64

#End Region

Public Class CVAnalysisManager

#Region "Singleton"
    ' singleton instance
    Private Shared _AM As CVAnalysisManager
    ' flag used to determine singleton status
    Private _bIAmSingleton As Boolean
    ''' <summary>
    ''' Each construction makes the newest instance the shared one that Instance returns, even if an
    ''' earlier instance is still alive.
    ''' </summary>
    Public Sub New()
        ' assign singleton
        _AM = Me
        ' i am the singleton
        _bIAmSingleton = True
    End Sub
    ''' <summary>
    ''' This returns Nothing before any instance is constructed, and again after the shared instance
    ''' is disposed.
    ''' </summary>
    Public Shared Function Instance() As CVAnalysisManager
        Return _AM
    End Function
    ' <summary>
    ' dispose of this object, releasing all locks
    ' </summary>
    Public Sub Dispose()
        ' get rid of all dimension data
        ClearAnalysis()
        ' get rid of access to the analysis
        _CVA = Nothing
        ' if this is the singleton
        If (_bIAmSingleton) AndAlso _AM Is Me Then
            ' no more singleton
            _AM = Nothing
        End If
        ' no more singleton
        _bIAmSingleton = False
        ' no more events
        _AnalysisEvents = Nothing
        ' make sure any dim window changes are reflected
        Application.DoEvents()
    End Sub
#End Region
    ' interface used to raise events
    Private WithEvents _AnalysisEvents As ICVAnalysisEvents
  
#Region "Data Members"
    ' analysis object managed here
    Private _CVA As CVAnalysis
#End Region
#Region "Accessor Methods"
    <XMLSerialize(0)> Public Property Analysis() As CVAnalysis
        Get
            Return _CVA
        End Get
        Set(ByVal Value As CVAnalysis)
            _CVA = Value
        End Set
    End Property
    Private ReadOnly Property AnalysisEvents() As ICVAnalysisEvents
        Get
            ' The analysis object itself serves as the event interface, so ChartChanged is raised
            ' through the current _CVA.
            Return _CVA
        End Get
    End Property
#End Region
#Region "Load/Save"
    ''' <summary>
    ''' Only Values is reset up front. Any other collection from an earlier load is kept unless the
    ''' file replaces it.
    ''' </summary>
    Public Sub LoadAnalysis(ByVal sFileName As String)
        _Values = New CVValues
        Dim sFile As String = sFileName
        If System.IO.File.Exists(sFile) Then
            ' --- check for version tag in analysis file, a 2.0+ featrue, does not exist in 1.x versions
            ' --- load as doc
            Dim xmlDoc As New XmlDocument
            ' The version check reads attributes from the document's root element only.
            xmlDoc.Load(sFile)
            ' --- find version attribute
            If (xmlDoc.DocumentElement.Attributes("Version") Is Nothing) Then
                ' --- if no version specified, this was a 1.x file, so load the old way
                Dim xmlFile As New XMLSerializer
                If (xmlFile.LoadFromFile(sFile) = True) Then
                    ' The executing assembly is registered before SerializeFrom so that the
                    ' analysis types defined here can be resolved while the object graph is
                    ' rebuilt.
                    xmlFile.AddKnownAssembly(System.Reflection.Assembly.GetExecutingAssembly)
                    xmlFile.SerializeFrom(Me, "Analysis")
                End If

            Else
                ' --- if version specified, this is a 2.0 file, or greater.  Truly incompatible with this version
                ' --- of the software
                Throw New CVAnalysisVersionException(xmlDoc.DocumentElement.Attributes("Version").Value)
            End If
        End If

        ' code critical in case load failed or file not present
        If (_CVA Is Nothing) Then
            ' These defaults run when the file is missing, when LoadFromFile returns False, or
            ' when a collection is absent from the file. Afterwards no collection property is
            ' Nothing, which the chart cleanup handler depends on.
            _CVA = New CVAnalysis
        End If
        If (_Scenarios Is Nothing) Then
            _Scenarios = New CVScenarios
        End If
        If (_Layers Is Nothing) Then
            _Layers = New CVLayers
        End If
        If (_Categories Is Nothing) Then
            _Categories = New CVCategories
        End If
        If (_Elements Is Nothing) Then
            _Elements = New CVElements
        End If
        If (_Ranges Is Nothing) Then
            _Ranges = New CVRanges
        End If
        If (_Charts Is Nothing) Then
            _Charts = New CVCharts
        End If
        If (_Alerts Is Nothing) Then
            _Alerts = New CVAlerts
        End If
        If (_Values Is Nothing) Then
            _Values = New CVValues
        End If
        If (_ViewStates Is Nothing) Then
            _ViewStates = New CVViewStates
        End If
        ' is this the first op?
        If (_Links Is Nothing) Then
            ' create initial link
            _Links = New CVLinks
        End If

        ' assign interface used to raise events
        _AnalysisEvents = _CVA

        ' intialize internal states
        _Layers.Initialize(_CVA)

    End Sub
    ''' <summary>
    ''' Each collection is disposed and then released. A collection that is already Nothing is
    ''' skipped, so calling this twice is harmless.
    ''' </summary>
    Private Sub ClearAnalysis()
        ' get rid of data associated with analysis object
        If Not (_Ranges Is Nothing) Then _Ranges.Dispose()
        _Ranges = Nothing
        If Not (_Alerts Is Nothing) Then _Alerts.Dispose()
        _Alerts = Nothing
        If Not (_Elements Is Nothing) Then _Elements.Dispose()
        _Elements = Nothing
        If Not (_Charts Is Nothing) Then _Charts.Dispose()
        _Charts = Nothing
        If Not (_Layers Is Nothing) Then _Layers.Dispose()
        _Layers = Nothing
        If Not (_Values Is Nothing) Then _Values.Dispose()
        _Values = Nothing
        If Not (_Categories Is Nothing) Then _Categories.Dispose()
        _Categories = Nothing
        If Not (_ViewStates Is Nothing) Then _ViewStates.Dispose()
        _ViewStates = Nothing
        If Not (_Scenarios Is Nothing) Then _Scenarios.Dispose()
        _Scenarios = Nothing
        If Not (_Links Is Nothing) Then _Links.Dispose()
        _Links = Nothing
    End Sub
    Public Overrides Function ToString() As String
        Return "CVAnalysisManager"
    End Function
    Public Sub SaveAnalysis(ByVal sFileName As String)
        'we serialized this object and only this object even though there are other direct and indirect members of CVA
        ' the analysis object - our analysis root object - contains references to all other analylis elements
        Dim xmlOut As New XMLAnalysisWriter
        ' Only the root analysis is handed to the writer. The collections reach the file only
        ' through what CVAnalysis references.
        xmlOut.CreateXML(Me.Analysis)
        xmlOut.WriteXML(sFileName)
    End Sub

#End Region
#Region "Exposing Sub Managers"

#Region "Managed Items"
    Private _Scenarios As CVScenarios
    Private _Layers As CVLayers
    Private _Elements As CVElements
    Private _Categories As CVCategories
    Private _Alerts As CVAlerts
    Private _Ranges As CVRanges
    Private _Charts As CVCharts
    Private _Values As CVValues
    Private _ViewStates As CVViewStates
    Private _Links As CVLinks
#End Region
    ''' <summary>
    ''' The XMLSerialize indices run from 0 to 9 across these properties. Declaration order differs
    ''' from index order (Alerts is 6, declared before Categories at 3).
    ''' </summary>
    <XMLSerialize(1)> Public Property Scenarios() As CVScenarios
        Get
            Return _Scenarios
        End Get
        Set(ByVal Value As CVScenarios)
            _Scenarios = Value
        End Set
    End Property
    <XMLSerialize(2)> Public Property Layers() As CVLayers
        Get
            Return _Layers
        End Get
        Set(ByVal Value As CVLayers)
            _Layers = Value
        End Set
    End Property
    <XMLSerialize(5)> Public Property Elements() As CVElements
        Get
            Return _Elements
        End Get
        Set(ByVal Value As CVElements)
            _Elements = Value
        End Set
    End Property
    <XMLSerialize(6)> Public Property Alerts() As CVAlerts
        Get
            Return _Alerts
        End Get
        Set(ByVal Value As CVAlerts)
            _Alerts = Value
        End Set
    End Property
    <XMLSerialize(3)> Public Property Categories() As CVCategories
        Get
            Return _Categories
        End Get
        Set(ByVal Value As CVCategories)
            _Categories = Value
        End Set
    End Property
    <XMLSerialize(4)> Public Property Ranges() As CVRanges
        Get
            Return _Ranges
        End Get
        Set(ByVal Value As CVRanges)
            _Ranges = Value
        End Set
    End Property
    <XMLSerialize(7)> Public Property Charts() As CVCharts
        Get
            Return _Charts
        End Get
        Set(ByVal Value As CVCharts)
            _Charts = Value
        End Set
    End Property
    <XMLSerialize(8)> Public Property ViewStates() As CVViewStates
        Get
            Return _ViewStates
        End Get
        Set(ByVal Value As CVViewStates)
            _ViewStates = Value
        End Set
    End Property
    <XMLSerialize(9)> Public Property Links() As CVLinks
        Get
            Return _Links
        End Get
        Set(ByVal Value As CVLinks)
            _Links = Value
        End Set
    End Property
#End Region
    ' lock flag for deletion of items in Delete method below
    Private _bDeleteOp As Boolean
    ' lists of items referenced in scenario
    Private _lstScenarioFeaturesDeleted As ArrayList
    ''' <summary>
    ''' This is wired only once LoadAnalysis assigns _AnalysisEvents, so Charts already exists.
    ''' After Dispose, no further events arrive here.
    ''' </summary>
    Private Sub _AnalysisEvents_ElementRemoved(ByVal element As ICVElement) Handles _AnalysisEvents.ElementRemoved
        ' Deleting an element used by a chart would leave an item for that element in the chart. 
        ' the chart isn't deleted when its element is deleted - in this routine we clean up the chart 
        ' change from gdb (5.0 update) - the CVAnalysis links to the elements on the layers.  Now
        ' that layers live in a separate gdb, only charts live in the analysis, and need to be cleaned.
        Dim ChartToClean As CVChart
        ' One list is shared across all charts. It is cleared only after a chart with matches, so
        ' charts without matches leave it empty.
        Dim DeleteItems As New ArrayList
        For Each ChartToClean In Charts.GetCharts
            ' this loop creates a temp list for the items for the current chart.  Typically they will be very few
            ' number of items in one chart, but it is possibe to have a lot of charts. 
            For Each Item As CVChartItem In ChartToClean.GetItems
                ' Matches are collected first and deleted afterwards, so the chart's items are
                ' never changed while they are being enumerated.
                If Item.ElementID.Equals(element.ID) Then
                    DeleteItems.Add(Item)
                End If
            Next
            If DeleteItems.Count > 0 Then
                For Each ItemToDelete As CVChartItem In DeleteItems
                    ChartToClean.DeleteItem(ItemToDelete)
                Next
                ' ChartChanged is raised once per chart, and only for charts that actually lost
                ' items.
                AnalysisEvents.RaiseChartChanged(ChartToClean)
                ' clear any existing list items
                DeleteItems.Clear()
            End If
        Next
    End Sub
End Class
