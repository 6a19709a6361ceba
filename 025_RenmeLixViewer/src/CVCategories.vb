' Keeps the analysis's categories, ordered so each category's Index equals its position, and the
' category objects that pick out elements, assumptions, indicators, alerts and charts by category
' name. NewCategory places a new category at position 0 and renumbers the rest, while the Add
' override appends with Index set to the current Count. Initialize should run after construction
' so a General category exists when the collection is empty. CVCategory selects items by comparing
' each one's category string with its own stored name.
Option Strict On
Option Explicit On

Imports System.Collections.Generic

Friend Class CVCategories
    Inherits CVComponentCollectionBase
    Implements ICVCategoryCollection

    Private _Analysis As ICVAnalysis
    ''' <summary>
    ''' Name of the default category Initialize creates; CVCategory.Name also reports it when a
    ''' stored name is empty.
    ''' </summary>
    Public Const EMPTY_NAME As String = "General"


    Public Sub New(ByVal Analysis As ICVAnalysis)
        MyBase.New()
        _Analysis = Analysis
    End Sub

    Public Sub Initialize()
        ' Seeds the default only when nothing is loaded yet, so calling Initialize twice or after
        ' loading leaves existing categories alone.
        If Me.Count = 0 Then NewCategory(EMPTY_NAME)
    End Sub

    Public Sub Dispose()
        ClearCategories()
        _Analysis = Nothing
    End Sub

#Region "private properties/methods"
    Private ReadOnly Property Analysis() As ICVAnalysis
        Get
            Return _Analysis
        End Get
    End Property

    Private Function GetCategoryNames() As ArrayList
        Dim Items As New ArrayList

        Dim Category As CVCategory
        ' Enumeration runs under the base's SyncRoot lock, and names are copied into a new list so
        ' callers can keep it after the lock is released.
        SyncLock SyncRoot
            For Each Category In Me
                Items.Add(Category.Name)
            Next
        End SyncLock
        Return Items
    End Function
#End Region

#Region "public methods"
    Public Function NewCategory(ByVal Name As String) As String Implements ICVCategoryCollection.NewCategory
        ' The name passes through GetValidName first, and that result, not the argument, is what
        ' gets stored and returned.
        Name = GetValidName(Name)

        Dim Category As New CVCategory(Analysis, Name, 0)
        ' MyBase.Add is used rather than the Add override, which would set Index to Count;
        ' SetIndex is then asked to put the category at 0.
        MyBase.Add(Category)
        MyBase.SetIndex(Category, 0)

        ' Renumbering follows enumeration order, so if C was placed ahead of A(0) and B(1) the
        ' indexes become C=0, A=1, B=2.
        SyncIndexes()
        Return Name
    End Function

    ''' <summary>
    ''' Rewrites each category's Index to its position in enumeration order, writing only where it
    ''' differs, so indexes run 0 to Count-1 with no gaps or duplicates.
    ''' </summary>
    Private Sub SyncIndexes()
        Dim Index As Integer = 0

        Dim Category As CVCategory
        SyncLock SyncRoot
            For Each Category In Me
                If Category.Index <> Index Then
                    Category.Index = Index
                End If
                Index += 1
            Next
        End SyncLock
    End Sub

    Friend Sub ClearCategories()
        MyBase.Clear()
    End Sub

#End Region

#Region "public properties/methods"
    Public ReadOnly Property CategoryNames() As ICollection Implements ICVCategoryCollection.CategoryNames
        Get
            Return GetCategoryNames()
        End Get
    End Property

    Public ReadOnly Property EmptyName() As String Implements ICVCategoryCollection.EmptyName
        Get
            Return EMPTY_NAME
        End Get
    End Property

    Public Overrides Sub Add(ByVal Item As ICVAnalysisComponent)
        ' Non-ICVCategory items raise ArgumentException; accepted ones get Index = Count before
        ' insertion, so with three categories present the new one gets 3 and lands last.
        If Not TypeOf Item Is ICVCategory Then
            Throw New ArgumentException("Item must be type ICVCategory")
        Else
            CType(Item, ICVCategory).Index = Count
            MyBase.Add(Item)
        End If
    End Sub

    Public ReadOnly Property Category(ByVal Key As Object) As ICVCategory
        Get
            Category = CType(MyBase.GetItem(Key), ICVCategory)
        End Get
    End Property


#End Region

End Class

Friend Class CVCategory
    Implements ICVCategory

#Region "private data"

    Private _ID As Guid
    Private _Name As String
    Private _Index As Integer
    Private _Description As String = ""
    Private _Analysis As ICVAnalysis
#End Region

#Region "constructors"
    Public Sub New(ByVal analysis As ICVAnalysis)
        MyBase.New()
        _Analysis = analysis
    End Sub

    Friend Sub New(ByVal analysis As ICVAnalysis, ByVal Name As String, ByVal Index As Integer)
        'base class initialization
        Me.New(analysis)
        PName = Name
        PID = Guid.NewGuid
        PIndex = Index
    End Sub
#End Region

#Region "properties"

    Public Property ID() As System.Guid Implements ICVAnalysisComponent.ID
        Get
            Return _ID
        End Get
        Set(ByVal Value As System.Guid)
            _ID = Value
        End Set
    End Property
    Private WriteOnly Property PID() As System.Guid
        Set(ByVal Value As System.Guid)
            _ID = Value
        End Set
    End Property

    Public Property Name() As String Implements ICVAnalysisComponent.Name
        Get
            ' Both Nothing and an empty string compare equal to "" in VB, so an unnamed category
            ' reads back as General.
            If _Name = "" Then
                Return "General"
            Else
                Return _Name
            End If
        End Get
        Set(ByVal Value As String)
            PName = Value
        End Set
    End Property

    Private WriteOnly Property PName() As String
        Set(ByVal Value As String)
            ' Names are cut to 50 characters, so a 60-character name keeps its first 50; a Nothing
            ' value throws on Length.
            If Value.Length > 50 Then
                Value = Value.Substring(0, 50)
            End If
            _Name = Value
        End Set
    End Property

    Public Property Index() As System.Int32 Implements ICVCategory.Index
        Get
            Return _Index
        End Get
        Set(ByVal Value As System.Int32)
            _Index = Value
        End Set
    End Property

    Private WriteOnly Property PIndex() As System.Int32
        Set(ByVal Value As System.Int32)
            _Index = Value
        End Set
    End Property

    Public ReadOnly Property ComponentType() As ecv_ComponentType Implements ICVAnalysisComponent.ComponentType
        Get
            Return ecv_ComponentType.Category
        End Get
    End Property

    Public Property Description() As System.String Implements ICVAnalysisComponent.Description
        Get
            Return _Description
        End Get
        Set(ByVal Value As System.String)
            _Description = Value
        End Set
    End Property

#End Region

    Public ReadOnly Property Dependents() As CVDependencyList Implements ICVAnalysisComponent.Dependents
        Get
            Dim result As New CVDependencyList
            ' Dependents are the analysis elements filed under this category, found by running
            ' Filter over GetAllElements.
            result.AddComponents(Filter(Analysis.GetAllElements), Nothing)
            Return result
        End Get
    End Property

    Public ReadOnly Property Precedents() As CVDependencyList Implements ICVAnalysisComponent.Precedents
        Get
            Return New CVDependencyList
        End Get
    End Property

#Region "public methods"

    Public Function GetAssumptions() As ICollection Implements ICVCategory.GetAssumptions
        Return Filter(Analysis.Assumptions)
    End Function

    Public Function GetAttributes(ByVal Layer As ICVLayer) As ICollection Implements ICVCategory.GetAttributes
        Return Filter(Layer.Attributes)
    End Function


    ''' <summary>
    ''' A chart is kept only when every one of its items points at an element in this category; one
    ''' item from another category excludes it, and a chart with no items is kept.
    ''' </summary>
    Public Function GetCharts() As ICollection Implements ICVCategory.GetCharts
        Dim Charts As New ArrayList
        For Each Chart As ICVChart In Analysis.Charts
            Dim include As Boolean = True
            For Each ChartItem As ICVChartItem In Chart.Items
                If ChartItem.Element.Category <> _Name Then
                    include = False
                End If

            Next
            If include Then
                Charts.Add(Chart)
            End If
        Next
        Return Charts
    End Function

    Public Function GetIndicators() As ICollection Implements ICVCategory.GetIndicators
        Return Filter(Analysis.Indicators)
    End Function

    Public Function GetAlerts() As ICollection Implements ICVCategory.GetAlerts
        Dim alerts As New ArrayList
        For Each alert As ICVAlert In Analysis.Alerts
            ' Alerts are matched through the category of their linked element.
            If alert.LinkElement.Category = Me._Name Then
                alerts.Add(alert)
            End If
        Next
        Return alerts
    End Function

#End Region

#Region "Private Properties"
    Public Property Analysis() As ICVAnalysis Implements ICVAnalysisComponent.Analysis
        Get
            Return _Analysis
        End Get
        Set(ByVal Value As ICVAnalysis)
            _Analysis = Value
        End Set
    End Property
#End Region

#Region "Private Methods"
    ''' <summary>
    ''' Keeps elements whose Category equals the stored _Name, so matching uses the exact stored
    ''' text rather than the General fallback that Name returns.
    ''' </summary>
    Public Function Filter(ByVal Elements As ICollection) As ICollection Implements ICVCategory.Filter
        Dim ElementList As New ArrayList
        For Each Element As ICVElement In Elements
            If Element.Category = Me._Name Then
                ElementList.Add(Element)
            End If
        Next
        Return ElementList
    End Function

#End Region

    Public ReadOnly Property FullName() As String Implements ICVAnalysisComponent.FullName
        Get
            ' The default category shows as Category:General.
            Return "Category:" + Me.Name
        End Get
    End Property
End Class
