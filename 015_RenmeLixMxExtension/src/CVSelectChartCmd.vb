Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports RenmeLix.Analysis

<ComVisible(True), Guid(CVSelectChartCmd.ClassId), ProgId("RenmeLix.MxExtension.SelectChartCmd")> _
Public Class CVSelectChartCmd
    Inherits CVBaseCommand

#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "D499F23E-9D8E-47ED-9CC6-0A4313E0BE9C"
    Public Const InterfaceId As String = "B3C83D25-BD4F-4388-BE14-226E8DC282CF"
    Public Const EventsId As String = "892551F9-1768-41C7-8F3B-116F65D732E7"
    Public Const ProgId As String = "RenmeLix.MxExtension.SelectChartCmd"
#End Region

    ' component category registration
    <System.Runtime.InteropServices.ComRegisterFunction(), _
    System.Runtime.InteropServices.ComVisibleAttribute(False)> _
    Public Shared Sub OnRegister(ByVal regKey As String)
        ' Registration in the MxCommands category lets ArcMap list the command.
        ESRI.ArcGIS.ADF.CATIDs.MxCommands.Register(regKey)
    End Sub

    <System.Runtime.InteropServices.ComUnregisterFunction(), _
     System.Runtime.InteropServices.ComVisibleAttribute(False)> _
    Public Shared Sub OnUnRegister(ByVal regKey As String)
        ESRI.ArcGIS.ADF.CATIDs.MxCommands.Unregister(regKey)
    End Sub

    Public Sub New()
        MyBase.New("SelectChartCmd", "Select Chart...", "cvtoolbar_charts.bmp")

        _sMessage = "Select the chart to display in this element"
        _iHelpContextId = 525
    End Sub

    ' for now lets make sure that we have valid selection before we allow user to do anything here.
    ' in the future, the selection can be perform within the ChartElementPropertyPageControl.
    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Dim bEnabled As Boolean = False
            Dim gs As ESRI.ArcGIS.Carto.IGraphicsContainerSelect = Nothing

            ' This cast is implicit, which Option Strict Off allows.
            gs = CType(Me.Application.Document, ESRI.ArcGIS.ArcMapUI.IMxDocument).ActiveView
            If gs.ElementSelectionCount > 0 Then
                ' Only the first selected element is checked, so a mixed selection is enabled when
                ' a chart element comes first.
                If TypeOf (gs.get_SelectedElement(0)) Is ICVChartElement Then
                    bEnabled = True
                End If
            End If
            Return bEnabled
        End Get
    End Property

    Public Overrides Sub OnClick()
        ' we need at least one chart element selected before we bring up the chart page
        ' else just return silently
        ' we can change this behavior such that selection is possible within the ChartElementPropertyPageControl of the property sheet
        ' in which case we don't need the code here anymore.
        Dim gs As ESRI.ArcGIS.Carto.IGraphicsContainerSelect = Nothing

        gs = CType(Me.Application.Document, ESRI.ArcGIS.ArcMapUI.IMxDocument).ActiveView
        ' The selection is checked again because the Enabled state may be stale when the click
        ' arrives.
        If gs.ElementSelectionCount > 0 Then
            If TypeOf (gs.get_SelectedElement(0)) Is ICVChartElement Then
                ' this is how we can force the editing dialog to show the ChartElementPropertyPageControl page first when invoked
                ChartElementPropertyPageControl.SelectChart = True
                ' This runs ArcMap's element properties command, found by its ProgID string.
                RenmeLix.Analysis.ArcHelper.ExecuteCommandItem(Me.Application.Document, "esriArcMapUI.ElementPropertiesCommand")
            End If
        End If
    End Sub

End Class
