' Holds the analysis's charts and the chart objects themselves: each CVChart owns a list of items,
' each tying an element to a color, label and hatch style, and a list of lines built from an alert
' or an element, plus axis, grid, legend and 3D settings. CVCharts accepts only ICVChart items,
' clears a chart's items and lines before removing it, and finds every chart that plots a given
' element. A chart's Precedents are the distinct elements of its items, and its Dependents list is
' always empty. The 3D flag is a bit inside the stored chart type, so Type and Chart3D read and
' write the same field.
Option Strict On
Option Explicit On 
Imports System.Drawing

Friend Class CVCharts
    Inherits CVComponentCollectionBase

    Implements ICVChartCollection

    Private _Analysis As ICVAnalysis

    Public Sub New(ByVal Analysis As ICVAnalysis)
        MyBase.New()
        _Analysis = Analysis
    End Sub

    Public Sub Initialize()

    End Sub

    Public Sub Dispose()
        On Error Resume Next
        _Analysis = Nothing
    End Sub

    Private ReadOnly Property Analysis() As ICVAnalysis
        Get
            ' Returns the Analysis property of the stored analysis rather than the stored object
            ' itself; when none is stored, the getter ends without assignment and yields Nothing.
            If Not _Analysis Is Nothing Then Analysis = _Analysis.Analysis
        End Get
    End Property

    Public Overrides Sub Remove(ByVal Key As Object)
        ' Looks the chart up through the default Chart property; when that yields Nothing, nothing
        ' is removed.
        Dim Chart As ICVChart = Me(Key)
        If Not Chart Is Nothing Then
            ' Items and lines are cleared before the chart leaves the collection, so the removed
            ' chart keeps no element or alert references.
            Chart.DeleteAllItems()
            Chart.DeleteAllLines()
            MyBase.Remove(Chart)
        End If
    End Sub

    Default Public ReadOnly Property Chart(ByVal Key As Object) As ICVChart
        Get
            Return CType(MyBase.GetItem(Key), ICVChart)
        End Get
    End Property

    Public Overrides Sub Add(ByVal Item As ICVAnalysisComponent)
        ' Only ICVChart items are accepted; anything else raises ArgumentException.
        If Not TypeOf Item Is ICVChart Then
            Throw New ArgumentException("Item must be type ICVChart")
        Else
            MyBase.Add(Item)
        End If
    End Sub

    Public Function GetCharts(ByVal Element As ICVElement) As ArrayList Implements ICVChartCollection.GetCharts
        Dim Charts As New ArrayList()
        SyncLock SyncRoot
            For Each Chart As ICVChart In Me
                For Each ChartItem As ICVChartItem In Chart.Items
                    ' Matching is by reference with Is, and Contains stops a chart with two items
                    ' for the same element from being listed twice.
                    If ChartItem.Element Is Element AndAlso Not Charts.Contains(Chart) Then
                        Charts.Add(Chart)
                    End If
                Next
            Next
        End SyncLock
        Return Charts
    End Function
End Class

Friend Class CVChart
    Implements ICVChart

    Private _ID As Guid
    Private _Name As String
    Private _Description As String = ""
    Private _Subtitle As String
    Private _Type As ecv_ChartType
    Private _ShowValues As Boolean
    Private _ShowLegend As Boolean
    Private _YMin As Double
    Private _YMax As Double
    Private _YStep As Double
    Private _YLabel As String
    Private _XLabel As String
    Private _YShowGrid As Boolean
    Private _XShowGrid As Boolean
    Private _Decimals As Integer
    Private _3D As Boolean
    Private _Analysis As ICVAnalysis
    Private _autoYSize As Boolean
    Private _ChartItems As New ArrayList
    Private _ChartLines As New ArrayList

#Region "Constructors"
    Public Sub New(ByVal analysis As ICVAnalysis)
        MyBase.New()
        _Analysis = analysis
    End Sub

    ''' <summary>
    ''' Defaults a new chart to a 0 to 100 Y axis in steps of 10, 2 decimals, no legend, values or
    ''' grids, manual Y sizing and a fresh Guid; the name goes through the Name setter, so it is cut
    ''' to 50 characters.
    ''' </summary>
    Friend Sub New(ByVal analysis As ICVAnalysis, ByVal Name As String, ByVal Type As ecv_ChartType)

        'base class initialization
        Me.New(analysis)
        Me.Name = Name
        Me.Type = Type
        Subtitle = ""
        ShowValues = False
        ShowLegend = False
        YMin = 0.0
        YMax = 100.0
        YStep = 10.0
        YLabel = ""
        XLabel = ""
        YShowGrid = False
        XShowGrid = False
        Decimals = 2
        AutoYSize = False
        ID = Guid.NewGuid()
    End Sub
#End Region

#Region "methods"
    Public Function NewItem(ByVal Element As ICVElement, ByVal Color As System.Drawing.Color, Optional ByVal Label As String = "", Optional ByVal HatchStyle As Integer = -1) As ICVChartItem Implements ICVChart.NewItem
        ' The item is created with this chart as its owner and appended, so item order follows
        ' call order; HatchStyle -1 is used when none is given.
        Dim item As New CVChartItem(CType(Me, ICVChart), Element, Color, Label, HatchStyle)
        _ChartItems.Add(item)
        Return item
    End Function

    ''' <summary>
    ''' Alert lines carry a fixed Value, while the element overload takes none.
    ''' </summary>
    Public Function NewLine(ByVal Alert As ICVAlert, ByVal Label As String, ByVal Color As System.Drawing.Color, ByVal Value As Double) As ICVChartLine Implements ICVChart.NewLine
        Dim line As New CVChartLine(CType(Me, ICVChart), Alert, Label, Color, Value)
        _ChartLines.Add(line)
        Return line
    End Function

    Public Function NewLine(ByVal Element As ICVElement, ByVal Label As String, ByVal Color As System.Drawing.Color) As ICVChartLine Implements ICVChart.NewLine
        ' If creating the line throws, the exception is swallowed, nothing is added, and the
        ' function returns Nothing.
        Try
            Dim line As New CVChartLine(CType(Me, ICVChart), Element, Label, Color)
            _ChartLines.Add(line)
            Return line
        Catch ex As Exception

        End Try
    End Function

    Public Function NewTargetLine(ByVal Element As ICVElement, ByVal color As Color, ByVal ChartItem As ICVChartItem) As Boolean Implements ICVChart.NewTargetLine
        ' Gives the item a target taken from Element; the result is True only when Element is not
        ' Nothing and every assignment succeeds, otherwise False.
        Try
            If Not Element Is Nothing Then
                ChartItem.TargetElement = Element
                ChartItem.TargetColor = color
                ChartItem.HasTarget = True
                NewTargetLine = True
            End If
        Catch ex As Exception

        End Try
    End Function

    Public Function NewTargetValue(ByVal Value As Double, ByVal color As Color, ByVal ChartItem As ICVChartItem) As Boolean Implements ICVChart.NewTargetLine
        Try

            ' Sets a fixed target value on the item instead of a target element; exceptions from
            ' the item are swallowed.
            ChartItem.TargetValue = Value
            ChartItem.TargetColor() = color
            ChartItem.HasTarget = True

        Catch ex As Exception

        End Try
    End Function

    Public Sub DeleteAllItems() Implements ICVChart.DeleteAllItems
        ' Clears only this chart's item list; the collection's Remove calls this before dropping
        ' the chart.
        _ChartItems.Clear()
    End Sub

    Public Sub DeleteAllLines() Implements ICVChart.DeleteAllLines
        _ChartLines.Clear()
    End Sub

    Public Overrides Function ToString() As String

        ' A chart named Sales shows as (Chart) Sales.
        Return "(Chart) " & _Name
    End Function


    Public ReadOnly Property Dependents() As CVDependencyList Implements ICVAnalysisComponent.Dependents
        Get
            Return New CVDependencyList
        End Get
    End Property

    Public ReadOnly Property Precedents() As CVDependencyList Implements ICVAnalysisComponent.Precedents
        Get
            Dim result As New CVDependencyList
            ' Each distinct element plotted by an item appears once; two items on the same element
            ' add a single precedent.
            For Each Item As ICVChartItem In _ChartItems
                If Not result.ContainsComponent(Item.Element, Nothing) Then
                    result.AddComponent(Item.Element, Nothing)
                End If
            Next
            Return result
        End Get
    End Property

    Public Function GetItem(ByVal Element As ICVElement) As ICVChartItem Implements ICVChart.GetItem
        ' Returns the first item whose element is the same object, compared with Is, or Nothing
        ' when none is.
        For Each Item As ICVChartItem In _ChartItems
            If Item.Element Is Element Then
                Return Item
            End If
        Next
        Return Nothing
    End Function


#End Region

#Region "properties"

    Public ReadOnly Property ComponentType As ecv_ComponentType Implements ICVAnalysisComponent.ComponentType
        Get
            Return ecv_ComponentType.Chart
        End Get
    End Property

    Public Property ID() As System.Guid Implements ICVAnalysisComponent.ID
        Get
            Return _ID
        End Get
        Set(ByVal Value As System.Guid)
            _ID = Value
        End Set
    End Property

    Public Property Name() As String Implements ICVAnalysisComponent.Name
        Get
            Return _Name
        End Get
        Set(ByVal Value As String)
            ' Names over 50 characters are truncated; a Nothing value throws on Length.
            If Value.Length > 50 Then
                Value = Value.Substring(0, 50)
            End If
            _Name = Value
        End Set
    End Property

    Public Property Description() As System.String Implements ICVAnalysisComponent.Description
        Get
            Return _Description
        End Get
        Set(ByVal Value As System.String)
            _Description = Value
        End Set
    End Property

    Public Property Subtitle() As System.String Implements ICVChart.Subtitle
        Get
            Return _Subtitle
        End Get
        Set(ByVal Value As System.String)
            _Subtitle = Value
        End Set
    End Property

    Public Property Type() As ecv_ChartType Implements ICVChart.Type
        Get
            ' The stored value may carry the Chart3D bit; masking with No3DMask hides it, so Type
            ' reports the base chart kind whether or not 3D is on.
            Return _Type And ecv_ChartType.No3DMask
        End Get
        Set(ByVal Value As ecv_ChartType)
            ' Stores the value whole, so assigning Type replaces the 3D bit too; set Chart3D after
            ' Type to keep 3D on.
            _Type = Value
        End Set
    End Property

    Public Property ShowValues() As System.Boolean Implements ICVChart.ShowValues
        Get
            Return _ShowValues
        End Get
        Set(ByVal Value As System.Boolean)
            _ShowValues = Value
        End Set
    End Property

    Public Property ShowLegend() As System.Boolean Implements ICVChart.ShowLegend
        Get
            Return _ShowLegend
        End Get
        Set(ByVal Value As System.Boolean)
            _ShowLegend = Value
        End Set
    End Property

    Public Property YMin() As System.Double Implements ICVChart.YMin
        Get
            Return _YMin
        End Get
        Set(ByVal Value As System.Double)
            _YMin = Value
        End Set
    End Property

    Public Property YMax() As System.Double Implements ICVChart.YMax
        Get
            Return _YMax
        End Get
        Set(ByVal Value As System.Double)
            _YMax = Value
        End Set
    End Property

    Public Property YStep() As System.Double Implements ICVChart.YStep
        Get
            Return _YStep
        End Get
        Set(ByVal Value As System.Double)
            _YStep = Value
        End Set
    End Property

    Public Property YLabel() As System.String Implements ICVChart.YLabel
        Get
            Return _YLabel
        End Get
        Set(ByVal Value As System.String)
            _YLabel = Value
        End Set
    End Property

    Public Property XLabel() As System.String Implements ICVChart.XLabel
        Get
            Return _XLabel
        End Get
        Set(ByVal Value As System.String)
            _XLabel = Value
        End Set
    End Property

    Public Property YShowGrid() As System.Boolean Implements ICVChart.YShowGrid
        Get
            Return _YShowGrid
        End Get
        Set(ByVal Value As System.Boolean)
            _YShowGrid = Value
        End Set
    End Property

    Public Property XShowGrid() As System.Boolean Implements ICVChart.XShowGrid
        Get
            Return _XShowGrid
        End Get
        Set(ByVal Value As System.Boolean)
            _XShowGrid = Value
        End Set
    End Property

    Public Property Decimals() As System.Int32 Implements ICVChart.Decimals
        Get
            Return _Decimals
        End Get
        Set(ByVal Value As System.Int32)
            _Decimals = Value
        End Set
    End Property

    Public Property Chart3D() As System.Boolean Implements ICVChart.Chart3D
        Get
            ' Reads the 3D bit from the raw stored type, which the Type getter masks out.
            Return (_Type And ecv_ChartType.Chart3D) = ecv_ChartType.Chart3D
        End Get
        Set(ByVal Value As System.Boolean)
            If Value Then
                ' Both branches go through the Type setter: True ORs in the 3D bit and False masks
                ' it out, leaving the base kind untouched.
                Type = _Type Or ecv_ChartType.Chart3D
            Else
                Type = (_Type And ecv_ChartType.No3DMask)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Exposes the live item list, unlike Items, which returns a copy; replacing it swaps the whole
    ''' list the chart reads from.
    ''' </summary>
    Friend Property ChartItems() As System.Collections.ArrayList
        Get
            Return _ChartItems
        End Get
        Set(ByVal Value As System.Collections.ArrayList)
            _ChartItems = Value
        End Set
    End Property

    Friend Property ChartLines() As System.Collections.ArrayList
        Get
            Return _ChartLines
        End Get
        Set(ByVal Value As System.Collections.ArrayList)
            _ChartLines = Value
        End Set
    End Property

    Public ReadOnly Property Items() As System.Collections.ICollection Implements ICVChart.Items
        Get
            ' Returns a new ArrayList copied from the item list, so callers can enumerate or
            ' change it without affecting the chart.
            Items = New ArrayList(CType(_ChartItems, ICollection))
        End Get
    End Property

    Public ReadOnly Property Lines() As ICollection Implements ICVChart.Lines
        Get
            ' Copies the line list the same way Items copies the item list.
            Return New ArrayList(CType(_ChartLines, ICollection))
        End Get
    End Property

    Public Property AutoYSize() As Boolean Implements ICVChart.AutoYSize
        Get
            Return _autoYSize
        End Get
        Set(ByVal Value As Boolean)
            _autoYSize = Value
        End Set
    End Property

    Public Property Analysis() As ICVAnalysis Implements ICVAnalysisComponent.Analysis
        Get
            Return _Analysis
        End Get
        Set(ByVal Value As ICVAnalysis)
            _Analysis = Value
        End Set
    End Property

#End Region

    Public ReadOnly Property FullName() As String Implements ICVAnalysisComponent.FullName
        Get
            Return "Chart:" + Name
        End Get
    End Property
End Class
