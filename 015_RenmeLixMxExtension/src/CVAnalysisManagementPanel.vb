' Windows Forms user control that keeps a tree node for each kind of analysis content, image-list
' indices for those nodes, drag state, and references to the analysis, the hosting application and
' its forms manager. The constructor subscribes to the application's AnalysisLoaded event before
' building designer components and calling Initialize, with an initializing flag raised
' throughout. Dispose detaches that handler so the application's event no longer references the
' panel.
Imports System.ComponentModel
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.GeoDatabaseUI
Imports ESRI.ArcGIS.CartoUI
Imports RenmeLix.BasicUI

Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry

Imports RenmeLix.Analysis
Imports RenmeLix.AnalysisUI



Partial Public Class CVAnalysisManagementPanel
    Inherits System.Windows.Forms.UserControl

    Dim _DataNode As TreeNode
    Dim _ScenariosNode As TreeNode
    Dim _AssumptionsNode As TreeNode
    Dim _AttributesNode As TreeNode
    Dim _IndicatorsNode As TreeNode
    Dim _ChartsNode As TreeNode
    Dim _AlertsNode As TreeNode
    Dim _ReportsNode As TreeNode
    Dim _bActivated As Boolean
    Dim _CategoryBaseNode As TreeNode
    Dim _BaseNode As TreeNode

    Dim _iCategories As Integer

    Dim _sCategory As String
    Dim _sElementType As String
    Dim _sElement As String
    Dim _sLayer As String

    Private _Analysis As RenmeLix.Analysis.ICVAnalysis
    Private _Extension As RenmeLix.Analysis.ICVApplication
    Private _FormsMgr As RenmeLix.Analysis.ICVFormsManager

    Private _iAlertImgIndex As Integer
    Private _iAttrImgIndex As Integer
    Private _iIndImgIndex As Integer
    Private _iCatImgIndex As Integer
    Private _iAsmpImgIndex As Integer
    Private _iChartImgIndex As Integer
    Private _iLayerImgIndex As Integer
    Private _iScenImgIndex As Integer
    Private _iRptImgIndex As Integer

    Private _bDragging As Boolean
    Private _DragObject As AnalysisUI.CVDragObject

    Private ReadOnly Property Analysis() As RenmeLix.Analysis.ICVAnalysis
        Get
            Return _Analysis
        End Get
    End Property

    ''' <summary>
    ''' Starts True, so the panel counts as initializing from construction on; the constructor
    ''' clears it only after Initialize returns.
    ''' </summary>
    Private _bInitializing As Boolean = True

    Public Sub New(ByVal ext As RenmeLix.Analysis.ICVApplication)
        _Extension = ext
        _bInitializing = True
        AddHandler _Extension.AnalysisLoaded, AddressOf _AppMan_AnalysisLoaded
        ' Any exception from designer setup is discarded here, so Initialize still runs
        ' afterwards.
        Try
            InitializeComponent()
        Catch ex As Exception
        End Try
        Initialize()
        _bInitializing = False
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If components IsNot Nothing Then
                components.Dispose()
            End If
            ' Activation is reset so the panel reads as inactive once disposed.
            _bActivated = False
            If _Extension IsNot Nothing Then
                ' AddressOf the same method yields a delegate equal to the one added in the
                ' constructor, so this removal matches it.
                RemoveHandler _Extension.AnalysisLoaded, AddressOf _AppMan_AnalysisLoaded
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

End Class
