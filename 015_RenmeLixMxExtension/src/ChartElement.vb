Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports RenmeLix.Analysis

''' <summary>
''' The ClassId constant supplies the COM identity, and the CLSID property must return the same
''' value.
''' </summary>
<ComVisible(True), Guid(ChartElement.ClassId), ProgId("RenmeLix.CV2.ChartElement")> _
Public Class ChartElement
    Inherits ImageElement
    Implements ICVChartElement

#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "6FC70246-BBC1-47FD-85E8-90C37CEE6E72"
    Public Const InterfaceId As String = "4707E712-6631-46C4-9186-6B58C55E2FE7"
    Public Const EventsId As String = "E1A3A28B-56E4-4565-AA39-C8BEAB83E7C0"
    Public Const ProgId As String = "RenmeLix.CV2.ChartElement"
#End Region

    Private _ChartCtrl As AnalysisUI.CVChartControl
    Private _ChartID As System.Guid
    Private _Chart As ICVChart
    Private _Settings As System.Collections.IDictionary
    Private _Ext As ICVApplication
    Private _App As ESRI.ArcGIS.Framework.IApplication
    Private _Analysis As ICVAnalysis
    Private _Scenarios As New ArrayList

    ''' <summary>
    ''' Need constructor w/o parameters for Component Category Management.
    ''' </summary>
    Public Sub New()
        Me.New(Nothing)
    End Sub

    ''' <summary>
    ''' Create an chart element with the given envelope
    ''' </summary>
    ''' <param name="env"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal env As ESRI.ArcGIS.Geometry.IEnvelope)
        MyBase.New(env)

        ' This must run before FindS360Extension, which looks up the extension through _App. With
        ' no ArcMap application in the running object table, _App, _Ext and _Analysis all stay
        ' Nothing.
        Me.FindMxApp()
        Me.FindS360Extension()

        ElementName = "Chart"
        ElementType = "Chart"

        ' If no extension was found here, no AnalysisLoaded handler is registered until the element
        ' is activated.
        Me.defineEventHandlers()
    End Sub


#Region "Events"
    ''' <summary>
    ''' register event handlers
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub defineEventHandlers()

        If _Ext IsNot Nothing Then
            AddHandler _Ext.AnalysisLoaded, AddressOf _ExtEvents_AnalysisLoaded
        End If

        DefineAnalysisEventHanlders()
    End Sub
    ''' <summary>
    ''' register analysis event handlers
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub DefineAnalysisEventHanlders()
        Try
            If _Analysis IsNot Nothing Then
                AddHandler _Analysis.ElementValueChanged, AddressOf _AnalysisEvents_ElementValueChanged
                AddHandler _Analysis.ComponentRemoved, AddressOf _Analysis_ComponentRemoved
                AddHandler _Analysis.ComponentChanged, AddressOf _Analysis_ComponentChanged
            End If
        Catch

        End Try

    End Sub

    ''' <summary>
    ''' remove analysis event handlers
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub RemoveAnalysisEventHandlers()
        Try
            If _Analysis IsNot Nothing Then
                RemoveHandler _Analysis.ElementValueChanged, AddressOf _AnalysisEvents_ElementValueChanged
                RemoveHandler _Analysis.ComponentRemoved, AddressOf _Analysis_ComponentRemoved
                RemoveHandler _Analysis.ComponentChanged, AddressOf _Analysis_ComponentChanged
            End If
        Catch

        End Try
    End Sub

    ''' <summary>
    ''' remove extension and analysis event handlers
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub RemoveEventHandlers()
        If _Ext IsNot Nothing Then
            RemoveHandler _Ext.AnalysisLoaded, AddressOf _ExtEvents_AnalysisLoaded
        End If
        RemoveAnalysisEventHandlers()
    End Sub

    ''' <summary>
    ''' locate the MxApplication so we can find the S360 Extension
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub FindMxApp()
        Dim roTable As ESRI.ArcGIS.Framework.IAppROT = Nothing
        Dim i As Integer = 0

        roTable = New ESRI.ArcGIS.Framework.AppROTClass

        ' The first IMxApplication entry in the running object table is taken.
        For i = 0 To roTable.Count - 1
            If TypeOf (roTable.Item(i)) Is ESRI.ArcGIS.ArcMapUI.IMxApplication Then
                Me._App = roTable.Item(i)
                Exit Sub
            End If
        Next
    End Sub

    ''' <summary>
    ''' locate the S360 extension object
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub FindS360Extension()

        If Not _App Is Nothing Then
            Dim ext As ESRI.ArcGIS.esriSystem.IExtension = Nothing
            Dim uid As ESRI.ArcGIS.esriSystem.UID = Nothing

            With _App


                uid = New ESRI.ArcGIS.esriSystem.UIDClass

                CType(uid, ESRI.ArcGIS.esriSystem.IUID).Value = "RenmeLix.MxExtension.MxExtension"
                ext = .FindExtensionByCLSID(uid)
                _Ext = CType(ext, ICVApplication)

                If Not _Ext Is Nothing Then
                    ' The held analysis is replaced only when the extension has an active one;
                    ' otherwise the previous value stays.
                    If Not _Ext.ActiveAnalysis Is Nothing Then
                        _Analysis = _Ext.ActiveAnalysis
                    End If
                End If

            End With

        End If

    End Sub

    ''' <summary>
    ''' Create the chart control to display charts accordingly to their settings (scenarios, Display Mode, etc.)
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub SetupChartControl()
        ' The control is built at most once per chart: this needs a chart and no existing control.
        If (_Chart Is Nothing) OrElse (Not _ChartCtrl Is Nothing) Then
            Exit Sub
        End If
        'We define the chart control with a non-dockable window
        _ChartCtrl = New AnalysisUI.CVChartControl(_Chart, _Ext.FormsManager)
        _ChartCtrl.AutoResizeText = True
        _ChartCtrl.IgnoreNewScenario = True

        ' Saved settings are applied only now because the ChartMode and BackColor setters do
        ' nothing without a control. They are cleared afterwards so a rebuilt control does not
        ' reapply stale values.
        If (_Settings IsNot Nothing) Then
            LoadChartSettings(_Settings)
            _Settings = Nothing
        End If

        _ChartCtrl.CreateControl()
        _ChartCtrl.RefreshChart()
    End Sub

    ''' <summary>
    ''' Load The chart settings
    ''' </summary>
    ''' <param name="settings"></param>
    ''' <remarks></remarks>
    Private Sub LoadChartSettings(ByVal settings As System.Collections.IDictionary)
        Dim sScenarioName As String = Nothing
        Dim i As Integer = 0
        Dim iScenarioCount As Integer = 0
        ' Settings re-applied from the map are no change to the analysis.
        Dim bDirty As Boolean = _Chart.Analysis.Dirty
        'First clear the scenarios if we have to
        _Scenarios.Clear()
        'Loading the scenarios
        If settings.Item("ScenarioCount") IsNot Nothing Then
            ' Keys follow SaveElement: a count of 2 means names under "Scenario0" and "Scenario1".
            iScenarioCount = Convert.ToInt32(settings.Item("ScenarioCount"))

            For i = 0 To iScenarioCount - 1
                sScenarioName = Convert.ToString(settings.Item("Scenario" & i.ToString))
                'Get Scenario from its name
                _Scenarios.Add(_Chart.Analysis.Scenarios.Item(sScenarioName))
            Next
            'Now check that the scenarios exist in the opened analysis
            If _Scenarios.Count = 0 Then
                ' A saved count of 0 falls back to every scenario in the chart's analysis.
                _Scenarios = New ArrayList(_Chart.Analysis.Scenarios)
            End If
            'Assign to chartControl
            _ChartCtrl.Scenarios = _Scenarios
        End If
        'Loading the Chart Mode
        If settings.Item("ChartMode") IsNot Nothing Then
            ' DirectCast does no conversion, so this relies on the stored value being the Integer
            ' that SaveElement writes.
            Me.ChartMode = DirectCast(settings.Item("ChartMode"), ecv_ChartMode)
        End If

        If settings.Item("Chart3D") IsNot Nothing Then
            ' Chart3D and ShowLegend write to the shared chart and raise ComponentChanged, so
            ' loading them also refreshes other elements showing this chart.
            Me.Chart3D = Convert.ToBoolean(settings.Item("Chart3D"))
        End If

        If settings.Item("Legend") IsNot Nothing Then
            Me.ShowLegend = Convert.ToBoolean(settings.Item("Legend"))
        End If
        If settings.Item("BackColor") IsNot Nothing Then
            ' The colour is stored as a packed ARGB integer, for example -1 for opaque white.
            Me.BackColor = System.Drawing.Color.FromArgb(Convert.ToInt32(settings.Item("BackColor")))
        End If
        _Chart.Analysis.Dirty = bDirty
    End Sub

    ''' <summary>
    ''' force the current view to draw the element
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub RefreshElement()
        ' Only the element's own envelope is redrawn, in the graphics phase. This requires _App to
        ' be set.
        CType(_App.Document, ESRI.ArcGIS.ArcMapUI.IMxDocument).ActivatedView.PartialRefresh(ESRI.ArcGIS.Carto.esriViewDrawPhase.esriViewGraphics, Me, Me.Geometry.Envelope)
    End Sub

    ''' <summary>
    ''' Handles the Analysis loaded event
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub _ExtEvents_AnalysisLoaded(ByVal sender As Object, ByVal e As RenmeLix.Analysis.AnalysisEventArgs)
        ' A different analysis replaces the held one, and the handlers move to it.
        If _Analysis IsNot e.Analysis Then
            RemoveAnalysisEventHandlers()
            Me._Analysis = e.Analysis
            DefineAnalysisEventHanlders()
        End If
        'Retrieve the chart
        Try
            ' The lookup uses the saved chart ID. If it fails, the error is swallowed and the
            ' element stays without a chart.
            Me.Chart = Me.Analysis.Charts(_ChartID)

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Handles when an element value changed (Analysis)
    ''' </summary>
    ''' <param name="Element"></param>
    ''' <param name="Scenario"></param>
    ''' <remarks></remarks>
    Private Sub _AnalysisEvents_ElementValueChanged(ByVal Element As ICVElement, ByVal Scenario As ICVScenario)
        ' A GetItem result of Nothing means the changed element is not plotted by this chart.
        If _Chart IsNot Nothing AndAlso _Chart.GetItem(Element) IsNot Nothing Then
            RefreshElement()
        End If
    End Sub
    ''' <summary>
    ''' Handles when an analyis component is removed 
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub _Analysis_ComponentRemoved(ByVal sender As Object, ByVal e As RenmeLix.Analysis.ComponentEventArgs)
        If e.ComponentType = ecv_ComponentType.Chart Then
            If _Chart Is e.Component Then
                Me._ChartCtrl.Dispose()
                Me._ChartCtrl = Nothing
                Me._Chart = Nothing
            End If
        ElseIf e.ComponentType = ecv_ComponentType.Scenario Then
            ' ArrayList.Remove does nothing when the scenario is not in the list.
            Me._Scenarios.Remove(e.Component)
        End If

    End Sub

    ''' <summary>
    ''' Handles when an analysis (chart) is changed
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub _Analysis_ComponentChanged(ByVal sender As Object, ByVal e As RenmeLix.Analysis.ComponentEventArgs)
        If (e.ComponentType = ecv_ComponentType.Chart) AndAlso (e.Chart Is _Chart) Then
            Me.RefreshElement()
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Returns the CLSID (Class GUID)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property CLSID() As System.Guid
        Get
            Return New System.Guid(ChartElement.ClassId)
        End Get
    End Property

    ''' <summary>
    ''' Load the active element as defined by settings
    ''' </summary>
    ''' <param name="settings"></param>
    ''' <remarks></remarks>
    Public Overrides Sub LoadElement(ByVal settings As System.Collections.IDictionary)

        ' Only ChartID is read now. The rest waits until SetupChartControl has a control to apply
        ' it to.
        Me._Settings = settings

        If Not settings.Item("ChartID") Is Nothing Then
            ' The Guid constructor throws on a malformed string. A missing key leaves _ChartID as
            ' Guid.Empty.
            Me._ChartID = New System.Guid(Convert.ToString(settings.Item("ChartID")))
        End If
    End Sub

    ''' <summary>
    ''' Save the active element configuration
    ''' </summary>
    ''' <param name="settings"></param>
    ''' <remarks></remarks>
    Public Overrides Sub SaveElement(ByVal settings As System.Collections.IDictionary)

        If Me._ChartCtrl Is Nothing AndAlso Me._Settings IsNot Nothing Then
            ' Settings not yet applied to a control are saved as they were loaded.
            For Each key As Object In New ArrayList(Me._Settings.Keys)
                settings.Item(key) = Me._Settings.Item(key)
            Next
            Exit Sub
        End If

        If Me._Chart IsNot Nothing Then
            settings.Item("ChartID") = Me._Chart.ID.ToString
        End If
        'Save all the scenarios we have
        Dim i As Integer = 0

        ' Scenarios are saved by name because LoadChartSettings finds them by name.
        settings.Item("ScenarioCount") = Me._Scenarios.Count
        For Each Scen As RenmeLix.Analysis.ICVScenario In _Scenarios
            settings.Item("Scenario" & i.ToString) = Scen.Name
            i = i + 1
        Next
        'Save the Chart Mode (As Integer)
        settings.Item("ChartMode") = System.Convert.ToInt32(Me.ChartMode)

        ' Without a control, the Chart3D and ShowLegend getters return False and ChartMode returns
        ' histogram, so those defaults are what gets saved.
        settings.Item("Chart3D") = Me.Chart3D
        'Save "show legend" option
        settings.Item("Legend") = Me.ShowLegend

    End Sub

    ''' <summary>
    ''' Create a deep copy of the current element
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function CloneElement() As IImageElement

        Dim ChartElem As New ChartElement(Me.Geometry.Envelope)
        ' The clone runs its own constructor, so it finds the application and analysis itself.
        ChartElem.AssignElement(Me)

        Return ChartElem

    End Function

    Public Overrides Sub AssignElement(ByVal elem As IImageElement)
        Dim ElemObjRef As ICVChartElement = CType(elem, ICVChartElement)
        'Must copy the properties
        Me.Chart = ElemObjRef.Chart
        ' An empty source list is ignored by the setter. A non-empty one is copied, so the clone
        ' does not share the source list.
        Me.Scenarios = ElemObjRef.Scenarios
        ' Chart3D and ShowLegend go to the chart object, which the clone shares with its source.
        Me.Chart3D = ElemObjRef.Chart3D
        Me.ChartMode = ElemObjRef.ChartMode
        Me.ShowLegend = ElemObjRef.ShowLegend
    End Sub

    ''' <summary>
    ''' Activate the image element and any associated objects
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub ActivateElement()
        ' This re-fetches the extension and analysis that DeactivateElement cleared, and
        ' registers their handlers again.
        Me.RemoveEventHandlers()
        Me.FindS360Extension()
        Me.defineEventHandlers()

        If Me._Chart Is Nothing Then
            ' Guid.Empty means no chart was ever assigned, so there is nothing to look up.
            If Not Me._ChartID.Equals(Guid.Empty) Then
                Try
                    Me.Chart = Me.Analysis.Charts(Me._ChartID)
                Catch ex As Exception

                End Try
            End If
        Else
            Me.SetupChartControl()
        End If
    End Sub

    ''' <summary>
    ''' Deactivate the image element to release resources
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub DeactivateElement()
        Me.RemoveEventHandlers()
        Me._Ext = Nothing
        Me._Analysis = Nothing
    End Sub

    ''' <summary>
    ''' Draw the element into the HDC
    ''' </summary>
    ''' <param name="hDC"></param>
    ''' <remarks></remarks>
    Public Overrides Sub DrawElement(ByVal hDC As System.IntPtr, ByVal area As System.Drawing.Rectangle)


        ' LoadElement only stores settings, so the first draw after loading activates the element.
        If Me._ChartCtrl Is Nothing AndAlso Not Me._ChartID.Equals(System.Guid.Empty) Then
            Me.ActivateElement()
        End If


        ' Without a control, the area is painted black as a placeholder.
        If Me._ChartCtrl Is Nothing Then
            Dim br As IntPtr = New System.IntPtr
            Dim areaRect As tagRECT

            br = WinGDI.CreateSolidBrush(WinGDI.RGB(0, 0, 0))
            areaRect = New tagRECT(area.Left, area.Top, area.Right, area.Bottom)

            WinGDI.FillRect(hDC, areaRect, br)
            WinGDI.DeleteObject(br)

        Else
            Dim PlotStream As New System.IO.MemoryStream()
            Dim BmImage As System.Drawing.Graphics = Nothing

            Dim hBitmap As IntPtr = New IntPtr
            Dim hBMDC As IntPtr = New IntPtr

            ' The chart shows the scenario named by the active map when an analysis is held.
            If Me.Analysis IsNot Nothing Then
                Me._ChartCtrl.Scenario = Me.Analysis.Scenarios(Me.Analysis.ActiveMapName)
            End If
            ' The control is sized to the target area so the rendered bitmap copies 1:1.
            Me._ChartCtrl.Size = New System.Drawing.Size(area.Width, area.Height)

            Me._ChartCtrl.Refresh()

            Me._ChartCtrl.ChartControl.SaveImage(PlotStream, System.Windows.Forms.DataVisualization.Charting.ChartImageFormat.Bmp)
            ' The stream is rewound because SaveImage leaves the position at the end.
            PlotStream.Seek(0, System.IO.SeekOrigin.Begin)

            'Load our chart into a bitmap
            Dim bmMap As System.Drawing.Bitmap = New Drawing.Bitmap(PlotStream)
            'Create our GDI context
            BmImage = System.Drawing.Graphics.FromImage(bmMap)

            hBMDC = BmImage.GetHdc
            hBitmap = bmMap.GetHbitmap
            ' BitBlt needs a source DC with the bitmap selected into it.
            WinGDI.SelectObject(hBMDC, hBitmap)
            'Draw our chart to the hDC
            WinGDI.BitBlt(hDC, area.X, area.Y, area.Width, area.Height, hBMDC, _
                                0, 0, GDIRasterOp.SRCCOPY)
            'Clean up
            BmImage.ReleaseHdc(hBMDC)
            BmImage.Dispose()
            ' GetHbitmap creates a new GDI bitmap that the caller must delete.
            WinGDI.DeleteObject(hBitmap)
            bmMap.Dispose()
            PlotStream.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Indicates whether the element supports transparency
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks> this implementation returns FALSE.  If you want to support transparency
    ''' you should implement this call to return TRUE </remarks>
    Public Overrides ReadOnly Property SupportsTransparency() As Boolean
        Get
            Return False
        End Get
    End Property

#Region "ICVImageElement"
    'Reference to the Renmelix.AnalysisUI.Controls.ChartControl
    ''' <summary>
    ''' Gets or Sets the BackColor of the CVChartControl
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Property BackColor() As System.Drawing.Color
        Get
            ' Without a control the colour kept by the base class is returned.
            If Me._ChartCtrl Is Nothing Then
                Return MyBase.BackColor
            End If
            Return Me._ChartCtrl.BackColor
        End Get
        Set(ByVal value As System.Drawing.Color)
            MyBase.BackColor = value
            If Not Me._ChartCtrl Is Nothing Then
                Me._ChartCtrl.BackColor = value
            End If
        End Set
    End Property
#End Region

#Region "ICVChartElement"
    Public Property Chart() As ICVChart Implements ICVChartElement.Chart
        Get
            Return Me._Chart
        End Get
        Set(ByVal Value As ICVChart)
            ' Nothing clears the chart but leaves any existing control in place.
            If Value Is Nothing Then
                _Chart = Nothing
                Exit Property
            End If

            ' Assigning the chart already held does nothing.
            If Not (Me._Chart Is Value) Then
                Me._Chart = Value
                If _ChartCtrl Is Nothing Then
                    Me.SetupChartControl()
                Else
                    ' The control's scenarios are seeded only when it has none.
                    If (_ChartCtrl.Scenarios.Count = 0) Then
                        _ChartCtrl.Scenarios = _Scenarios
                    End If
                    _ChartCtrl.Chart = _Chart
                End If

            End If
        End Set
    End Property

    Public ReadOnly Property Analysis() As ICVAnalysis Implements ICVChartElement.Analysis
        Get
            Return _Analysis
        End Get
    End Property
    Public Property ChartMode() As ecv_ChartMode Implements ICVChartElement.ChartMode
        Get
            If _ChartCtrl Is Nothing Then
                Return ecv_ChartMode.AllByItem
            Else
                Return _ChartCtrl.ChartMode
            End If
        End Get
        Set(ByVal Value As ecv_ChartMode)
            If Not _ChartCtrl Is Nothing Then
                _ChartCtrl.ChartMode = Value
            End If
        End Set
    End Property

    Public Property Scenarios() As System.Collections.IList Implements ICVChartElement.Scenarios
        Get
            Return Me._Scenarios
        End Get
        Set(ByVal Value As System.Collections.IList)
            ' An empty list keeps the current selection.
            If Value.Count = 0 Then
                Exit Property
            End If
            ' The element keeps a copy, but the control receives the caller's list itself.
            Me._Scenarios = New ArrayList(Value)
            If Not Me._ChartCtrl Is Nothing Then
                Me._ChartCtrl.Scenarios = Value
            End If
        End Set
    End Property


    Public Property Chart3D() As Boolean Implements ICVChartElement.Chart3D
        Get
            If _ChartCtrl Is Nothing Then
                Return False
            End If
            ' The getter reads the control, while the setter writes the chart model.
            Return _ChartCtrl.ChartArea.Area3DStyle.Enable3D
        End Get
        Set(ByVal Value As Boolean)
            If Not _Chart Is Nothing Then
                _Chart.Chart3D = Value
                ' Raising ComponentChanged makes every element showing this chart refresh itself.
                Me._Chart.Analysis.RaiseComponentChanged(New RenmeLix.Analysis.ComponentEventArgs(_Chart))
            End If
        End Set
    End Property

    Public Property ShowLegend() As Boolean Implements ICVChartElement.ShowLegend
        Get
            If _ChartCtrl Is Nothing Then
                Return False
            End If
            ' This assumes the chart control has at least one legend.
            Return _ChartCtrl.ChartControl.Legends.Item(0).Enabled
        End Get
        Set(ByVal Value As Boolean)
            If Not _Chart Is Nothing Then
                _Chart.ShowLegend = Value
                Me._Chart.Analysis.RaiseComponentChanged(New RenmeLix.Analysis.ComponentEventArgs(_Chart))
            End If
        End Set
    End Property

    Public Property ShowPreviousValues() As Boolean Implements ICVChartElement.ShowPreviousValues
        Get
            If _ChartCtrl Is Nothing Then
                Return False
            Else
                Return _ChartCtrl.ShowPreviousValues
            End If
        End Get
        Set(ByVal Value As Boolean)
            If Not _ChartCtrl Is Nothing Then
                _ChartCtrl.ShowPreviousValues = Value
            End If
        End Set
    End Property
#End Region
End Class
