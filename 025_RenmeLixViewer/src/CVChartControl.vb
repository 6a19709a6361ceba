' Hosts a Windows Forms chart that plots the values of an analysis chart's items for one scenario
' or for all scenarios. It adds threshold lines, dashed target lines, alert icons and hatched
' markers for earlier values. The constructor runs Initialize, then ShowChart, which applies
' titles and axes and calls ShowValues to rebuild the series in the layout the chart mode selects.
' The first draw after a reset stores every point's value in _PrevValues; later draws capture the
' on-screen values first, then add markers where values changed. Timers defer target-line drawing,
' and analysis events drive alert colouring and active-scenario changes.
Imports RenmeLix.Interop.ArcGIS

Partial Friend Class CVChartControl
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' The hosted chart, declared WithEvents so the mouse and drag handlers below receive its
    ''' events. Initialize creates it and docks it to fill this control, so its Left and Top are
    ''' normally zero.
    ''' </summary>
    Private WithEvents _ChartCtrl As DataVisualization.Charting.Chart
    ''' <summary>
    ''' The main chart area, reused on every redraw. ShowValues clears ChartAreas and adds this same
    ''' instance back in single-area layouts. Pie and doughnut layouts add extra areas named after
    ''' scenarios or items instead.
    ''' </summary>
    Private _chartArea As DataVisualization.Charting.ChartArea
    ''' <summary>
    ''' Reset to False on every mouse up. A right-click builds and shows the point menu only while
    ''' this is False.
    ''' </summary>
    Private _bNewWindow As Boolean = False
    Private _NewForm As CVChartWindow
    ''' <summary>
    ''' Height recorded on each resize unless _bIgnoreResize is set.
    ''' </summary>
    Private _iHeight As Integer
    Private _iLabelMargin As Integer = 0
    Private _bIgnoreResize As Boolean = False
    ''' <summary>
    ''' Set True in Initialize. When True, every size change restarts ResizeTimer so target lines
    ''' are placed again against the resized plot.
    ''' </summary>
    Private _bRedrawTargetLines As Boolean = False

    ''' <summary>
    ''' Replacing this list through the Elements property triggers a redraw. It is cleared and
    ''' released when the analysis closes.
    ''' </summary>
    Private _Elements As ArrayList = ArrayList.Synchronized(New ArrayList)
    ''' <summary>
    ''' The scenario shown in Scenario and ActiveScenario modes. TargetString and ShowTargetLines
    ''' also use it as the default scenario for target values, and they draw nothing while it is
    ''' Nothing.
    ''' </summary>
    Private _Scenario As ICVScenario
    ''' <summary>
    ''' The scenarios drawn in the All modes, in display order. A scenario's position in this list
    ''' is its series index or point index, depending on the layout. The constructor fills it from
    ''' the analysis.
    ''' </summary>
    Private _Scenarios As ArrayList = ArrayList.Synchronized(New ArrayList)
    Private _bAllowInteraction As Boolean = True
    Private _Chart As ICVChart
    ''' <summary>
    ''' In None mode, ShowValues, ShowLines and ShowTargetLines draw nothing.
    ''' </summary>
    Private _ChartMode As ecv_ChartMode = ecv_ChartMode.None
    ''' <summary>
    ''' Index into _Chart.Items of the item under the last right-click, or -1 when the click was not
    ''' on a data point. ShowProperties and the menu setup read it.
    ''' </summary>
    Private _iSelectedPoint As Integer
    Private _selChartElement As ICVElement = Nothing

    ''' <summary>
    ''' Series and point indexes of the last right-clicked data point, both -1 after a click
    ''' elsewhere.
    ''' </summary>
    Private _iSeries As Integer
    Private _iPoint As Integer

    ''' <summary>
    ''' Fallback palette used in AllByItem mode when no colour scheme matches the item colours. It
    ''' is indexed by scenario position, so the third scenario gets Blue.
    ''' </summary>
    Private _ScenarioColors As New ArrayList

    ''' <summary>
    ''' One ArrayList per chart series, holding the Y value each real point had when values were
    ''' last stored. ShowPrevValues and SetPrevValueTags compare current points with it. The
    ''' full-screen window receives a clone of it.
    ''' </summary>
    Private _PrevValues As New ArrayList
    ''' <summary>
    ''' Annotation collection for previous values. ShowPrevValues and ClearPrevValues empty it.
    ''' CalculateYAxis includes stored values in the axis maximum only while it has entries.
    ''' </summary>
    Private _PrevValueX As New Collections.ObjectModel.Collection(Of DataVisualization.Charting.Annotation)
    ''' <summary>
    ''' Passed to AddTargetDashLineAnnot and emptied at the start of every ShowTargetLines call.
    ''' </summary>
    Private _TargetLines As New Collections.ObjectModel.Collection(Of DataVisualization.Charting.Annotation)
    ''' <summary>
    ''' Set only while CalculateYAxis runs, together with _ChangedElement. StorePrevValues uses them
    ''' to overwrite just the series and points touched by the change; Nothing means every series
    ''' and point is stored.
    ''' </summary>
    Private _ChangedScenario As ICVScenario
    Private _ChangedElement As ICVElement
    ''' <summary>
    ''' When set, the single-scenario layout takes item colours from this scheme by item index
    ''' instead of from each item's own colour.
    ''' </summary>
    Private _ColorScheme As CVColorScheme
    ''' <summary>
    ''' False until a draw has stored a baseline in _PrevValues. Setting ChartMode, Scenario, Chart
    ''' or Scenarios resets it, so the next draw becomes a new baseline instead of being compared
    ''' with the old one.
    ''' </summary>
    Private _bShown As Boolean = False
    ''' <summary>
    ''' Computed in ShowChart. True when any item is an assumption or has an assumption among its
    ''' precedents; it enables the Show Assumptions menu item.
    ''' </summary>
    Private _bHasAssumptions As Boolean = False
    ''' <summary>
    ''' Alert icon annotations currently placed on the chart.
    ''' </summary>
    Private _AlertX As New Collections.ObjectModel.Collection(Of DataVisualization.Charting.Annotation)
    ''' <summary>
    ''' Per-scenario lists of per-item ChartItemInfo holding colour and alert state. There is one
    ''' inner list in single-scenario modes and one per entry of _Scenarios otherwise. Entries start
    ''' as Nothing and are created lazily while points are drawn.
    ''' </summary>
    Private _Items As ArrayList = ArrayList.Synchronized(New ArrayList)
    ''' <summary>
    ''' Set True when the newly active map is not a scenario, and False once a matching scenario has
    ''' been drawn.
    ''' </summary>
    Private _bNewScenarioActive As Boolean = False
    ''' <summary>
    ''' True when each chart series is a scenario and its points are items; False when each series
    ''' is an item and its points are scenarios. TargetString, ShowPrevValues, SetPrevValueTags and
    ''' ShowTargetLines rely on it to map indexes back to items.
    ''' </summary>
    Private _bSeriesIsScenario As Boolean
    Private Tips As New ToolTip
    Private _bResizeText As Boolean = False
    Private _FormsMgr As ICVFormsManager
    ''' <summary>
    ''' Whether previous-value markers are drawn after a redraw.
    ''' </summary>
    Private _bPrevValues As Boolean = True
    Private _bIgnoreNewScenario As Boolean = False

    Private _ActiveScenario As ICVScenario
    Private _bPrevValuesStored As Boolean = False
    ''' <summary>
    ''' Clones of the lists from the last AlertsActivated event. The full-screen command passes them
    ''' to the new control, which re-raises them once from its DisplayTimer.
    ''' </summary>
    Private _Alerts As ArrayList
    Private _InnactiveAlerts As ArrayList
    ''' <summary>
    ''' When True, ShowValues neither stores a baseline nor draws markers. DisplayTimer then draws
    ''' the markers from the copied values once and clears this flag.
    ''' </summary>
    Private _bNewChartWindow As Boolean = False
    ''' <summary>
    ''' Number of real points per series, fixed by the first StorePrevValues after each baseline
    ''' draw resets it, so appended marker points can be told apart from them.
    ''' </summary>
    Private originalPtCount As Integer = 0


    ''' <summary>
    ''' The call order matters. Initialize runs before _Chart is assigned, so the chart area is
    ''' created unnamed. _Analysis must be set before the Analysis property is read for the scenario
    ''' copy. ShowChart comes last because it reads _Chart.
    ''' </summary>
    Public Sub New(ByVal chart As ICVChart, ByVal formsmgr As ICVFormsManager)
        MyBase.New()
        InitializeComponent()
        Initialize()
        _Chart = chart
        _FormsMgr = formsmgr
        _Analysis = chart.Analysis
        ' A snapshot of the analysis scenarios taken now. Scenarios added to the analysis later
        ' are not shown unless the Scenarios property is set again.
        _Scenarios = ArrayList.Synchronized(New ArrayList(Analysis.Scenarios))
        ShowChart()
    End Sub

    ''' <summary>
    ''' Declared WithEvents so the handlers for AlertsCleared, AlertsActivated, ActiveMapChanged and
    ''' AnalysisClosed below are connected to the current analysis.
    ''' </summary>
    Private WithEvents _Analysis As ICVAnalysis
    ''' <summary>
    ''' Shared across instances so each control gets a distinct Name: the first is CVChartControl0,
    ''' the next CVChartControl1.
    ''' </summary>
    Private Shared _iChartCount As Integer = 0

#Region " Initialization "
    ''' <summary>
    ''' Builds the inner chart and its area, docks the chart and starts DisplayTimer. If creating
    ''' the chart throws, the error is shown and the method returns, so the chart is not added and
    ''' the timer is not started.
    ''' </summary>
    Private Sub Initialize()
        SuspendLayout()
        Me.Name = "CVChartControl" + _iChartCount.ToString()
        _iChartCount += 1
        ' The palette order fixes which scenario gets which fallback colour in AllByItem mode.
        _ScenarioColors.AddRange(New Color() {Color.Red, Color.Green, Color.Blue, Color.Yellow, Color.Pink, Color.LightGreen, Color.LightBlue, Color.Goldenrod})
        Try
            _ChartCtrl = New DataVisualization.Charting.Chart
            If Not _Chart Is Nothing Then
                _ChartCtrl.Name = _Chart.Name
                _chartArea = New DataVisualization.Charting.ChartArea(_Chart.Name)
            Else
                _chartArea = New DataVisualization.Charting.ChartArea()
            End If
            _chartArea.AxisX.MajorGrid.LineColor = Color.LightGray
            _chartArea.AxisY.MajorGrid.LineColor = Color.LightGray
            ' An interval of 1 puts a label at every integer X, matching the 0-based X positions
            ' that ShowValues gives its points.
            _chartArea.AxisX.Interval = 1
            _ChartCtrl.ChartAreas.Add(_chartArea)
        Catch ex As Exception
            CVMessageBox.Show(Me, "Error creating chart", _
                                    "Error", _
                                    MessageBoxButtons.OK, _
                                    MessageBoxIcon.Error, _
                                    MessageBoxDefaultButton.Button1, _
                                    ex.Message + ControlChars.CrLf + ex.StackTrace, 400, False)
            Return
        End Try
        ' A one-element placeholder bound before any real data exists. ShowValues replaces the
        ' data source on every draw.
        Dim data As New ArrayList
        data.Add(0)

        _ChartCtrl.Location = New Point(0, 0)


        _ChartCtrl.DataSource = data

        _ChartCtrl.Dock = DockStyle.Fill

        Me.Controls.Add(_ChartCtrl)
        ResumeLayout()

        Text = "Chart"
        ' Enables target-line redraws on resize. Starting DisplayTimer also schedules the first
        ' target-line pass once the control is laid out.
        _bRedrawTargetLines = True
        DisplayTimer.Start()

    End Sub
#End Region

#Region " Properties "
    ''' <summary>
    ''' Forwards the colour to the inner chart, because the docked chart covers the whole user
    ''' control surface.
    ''' </summary>
    Public Overrides Property BackColor() As System.Drawing.Color
        Get
            Return _ChartCtrl.BackColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            _ChartCtrl.BackColor = Value
        End Set
    End Property

    Private ReadOnly Property Analysis() As ICVAnalysis
        Get
            Return _Analysis
        End Get
    End Property


    ''' <summary>
    ''' Changing the mode resets _bShown, so ShowValues rebuilds the layout and stores a fresh
    ''' baseline rather than marking every point as changed. ShowLines then redraws the threshold
    ''' lines for the new mode.
    ''' </summary>
    Public Property ChartMode() As ecv_ChartMode
        Get
            Return _ChartMode
        End Get
        Set(ByVal Value As ecv_ChartMode)
            _ChartMode = Value
            _bShown = False
            Me.ShowValues()
            ShowLines()
        End Set
    End Property

    Public Property AllowInteraction() As Boolean
        Get
            Return _bAllowInteraction
        End Get
        Set(ByVal Value As Boolean)
            _bAllowInteraction = Value
        End Set
    End Property


    ''' <summary>
    ''' Same reset-and-redraw sequence as ChartMode. Values from the previous scenario are therefore
    ''' never shown as previous values of the new one.
    ''' </summary>
    Public Property Scenario() As ICVScenario
        Get
            Return _Scenario
        End Get
        Set(ByVal Value As ICVScenario)
            _Scenario = Value
            _bShown = False
            Me.ShowValues()
            ShowLines()
        End Set
    End Property

    ''' <summary>
    ''' Redraws without resetting _bShown, so this redraw is compared with the stored baseline.
    ''' </summary>
    Public Property Elements() As ArrayList
        Get
            Return _Elements
        End Get
        Set(ByVal Value As ArrayList)
            _Elements = Value
            Me.ShowValues()
        End Set
    End Property

    ''' <summary>
    ''' Replacing the chart resets the baseline and reapplies titles, axes and values through
    ''' ShowChart.
    ''' </summary>
    Public Property Chart() As ICVChart
        Get
            Return _Chart
        End Get
        Set(ByVal Value As ICVChart)
            _Chart = Value
            _bShown = False
            ShowChart()
        End Set
    End Property

    Public ReadOnly Property ChartControl() As DataVisualization.Charting.Chart
        Get
            Return _ChartCtrl
        End Get
    End Property

    ''' <summary>
    ''' Reading this property changes state. It resets the selection to chart level (no series, no
    ''' item) and hides both property items, so the returned PointMenu offers only chart-wide
    ''' commands.
    ''' </summary>
    Public Shadows ReadOnly Property ContextMenu() As ContextMenu
        Get
            _iSelectedPoint = -1
            _iSeries = -1
            _iPoint = 1
            mnuAssumptionProperties.Visible = False
            mnuIndicatorProperties.Visible = False
            Return PointMenu
        End Get
    End Property

    Public Property AutoResizeText() As Boolean
        Get
            Return _bResizeText
        End Get
        Set(ByVal Value As Boolean)
            _bResizeText = Value
        End Set
    End Property

    ''' <summary>
    ''' Stores a new, non-synchronized ArrayList copy and resets the baseline. It does not redraw;
    ''' the next ShowValues call uses the new list.
    ''' </summary>
    Public Property Scenarios() As ICollection
        Get
            Return _Scenarios
        End Get
        Set(ByVal Value As ICollection)
            _Scenarios = New ArrayList(Value)
            _bShown = False
        End Set
    End Property

    ''' <summary>
    ''' Turning markers on draws them at once if a baseline exists. Turning them off redraws values.
    ''' Because _bShown is then True, that redraw first stores the on-screen values and rebuilds the
    ''' series without adding markers.
    ''' </summary>
    Public Property ShowPreviousValues() As Boolean
        Get
            Return _bPrevValues
        End Get
        Set(ByVal Value As Boolean)
            _bPrevValues = Value
            If _bPrevValues Then
                If _bShown Then
                    ShowPrevValues()
                End If
            Else
                If _bShown Then
                    Me.ShowValues()
                End If
            End If
        End Set
    End Property

    Public Property IgnoreNewScenario() As Boolean
        Get
            Return _bIgnoreNewScenario
        End Get
        Set(ByVal Value As Boolean)
            _bIgnoreNewScenario = Value
        End Set
    End Property

    ''' <summary>
    ''' Re-evaluated on every read: the scenario named by the active map when that map is a
    ''' scenario, otherwise the base scenario. The field only caches the last result.
    ''' </summary>
    Private ReadOnly Property ActiveScenario() As ICVScenario
        Get
            If Analysis.ActiveMapIsScenario Then
                _ActiveScenario = Analysis.Scenarios.Item(Analysis.ActiveMapName)
            Else
                _ActiveScenario = Analysis.Scenarios.BaseScenario
            End If
            Return _ActiveScenario
        End Get
    End Property

    Public Property NewChartWindow() As Boolean
        Get
            Return _bNewChartWindow
        End Get
        Set(ByVal Value As Boolean)
            _bNewChartWindow = Value
        End Set
    End Property


    ''' <summary>
    ''' Returns the live list, not a copy. The full-screen command clones it before handing it to
    ''' the new control.
    ''' </summary>
    Public Property PreviousValues() As ArrayList
        Get
            Return _PrevValues
        End Get
        Set(ByVal Value As ArrayList)
            _PrevValues = Value
        End Set
    End Property

    Public Property Alerts() As ArrayList
        Get
            Return _Alerts
        End Get
        Set(ByVal Value As ArrayList)
            _Alerts = Value
        End Set
    End Property

    Public Property InnactiveAlerts() As ArrayList
        Get
            Return _InnactiveAlerts
        End Get
        Set(ByVal Value As ArrayList)
            _InnactiveAlerts = Value
        End Set
    End Property

    ''' <summary>
    ''' Formats the target value of the item drawn at a series and point. With scenario series, the
    ''' point index picks the item and, in the All modes, the series index picks the scenario. With
    ''' item series the roles swap. For example, in AllByItem with scenario series, (1, 2) means the
    ''' third item in the second scenario. The result is "NONE" without a scenario, in None mode, or
    ''' when the item has no target; a formatting failure gives "0".
    ''' </summary>
    Default Public ReadOnly Property TargetString(ByVal iSeries As Integer, ByVal iPoint As Integer) As String
        Get
            ' Copied into an ArrayList so items can be reached by index.
            Dim list As New ArrayList(_Chart.Items)
            If _Scenario Is Nothing OrElse _ChartMode = ecv_ChartMode.None Then
                Return "NONE"
            Else : Dim sc As ICVScenario = _Scenario
                Dim v As Double
                Dim s As String
                Dim ax As ICVChartItem
                If _bSeriesIsScenario = False Then
                    ax = list.Item(iSeries)
                ElseIf (_ChartMode = ecv_ChartMode.AllByItem) Or (_ChartMode = ecv_ChartMode.AllByScenario) Then
                    sc = Me.GetScenarioItem(iSeries)
                End If

                If _bSeriesIsScenario = True Then
                    ax = list.Item(iPoint)
                ElseIf (_ChartMode = ecv_ChartMode.AllByItem) Or (_ChartMode = ecv_ChartMode.AllByScenario) Then
                    sc = Me.GetScenarioItem(iPoint)
                End If

                ' The item's own Value for the scenario is the target number; ShowTargetLines
                ' reads targets the same way.
                If ax.HasTarget Then
                    v = ax.Value(sc)
                    Try
                        If Not ax.TargetElement Is Nothing Then
                            s = GUIHelper.MakeValueString(v, ax.TargetElement)
                        Else
                            s = FormatNumber(v, , TriState.True, TriState.False, TriState.True)
                        End If
                    Catch ex As Exception
                        s = "0"
                    End Try
                Else
                    s = "NONE"
                End If

                Return s
            End If
        End Get
    End Property
#End Region

#Region " Events "

    ''' <summary>
    ''' Declared for owners of the control; no code here raises it.
    ''' </summary>
    Public Event RolledUp(ByVal sender As Object, ByVal bRolled As Boolean)

    ''' <summary>
    ''' Raised from a right-click that hits no chart object. The integer carries the mouse Y
    ''' coordinate, not a point index.
    ''' </summary>
    Public Event PointMouseDown(ByVal sender As Object, ByVal iPoint As Integer)

#End Region

#Region " Methods "
    ''' <summary>
    ''' Finds the highest value among item elements, threshold-line elements and target elements,
    ''' starting from the chart's configured YMax, then rescales the Y axis. The scenarios checked
    ''' depend on the mode: the active scenario in ActiveScenario mode, the passed scenario in
    ''' Scenario mode only if it is the one shown, and all of _Scenarios in the All modes.
    ''' Otherwise, as when ShowValues calls with Nothing, only YMax and stored values count. When an
    ''' element is passed, the current values are stored first, then ShowValues redraws.
    ''' </summary>
    Public Sub CalculateYAxis(Optional ByVal scenario As ICVScenario = Nothing, Optional ByVal element As ICVElement = Nothing)
        Try

            Dim value As Double
            ' Starting from the configured maximum means this calculation never sets the top below
            ' YMax.
            Dim ymax As Double = _Chart.YMax

            'v5.3 get max considering scenario changed

            Dim scenarios As New ArrayList
            'if change in same scenario (preview)
            If _ChartMode = ecv_ChartMode.ActiveScenario Then
                scenarios.Add(Me.ActiveScenario)
            ElseIf _ChartMode = ecv_ChartMode.Scenario AndAlso Not scenario Is Nothing AndAlso scenario Is _Scenario Then
                scenarios.Add(scenario)
            ElseIf _ChartMode = ecv_ChartMode.AllByItem OrElse _ChartMode = ecv_ChartMode.AllByScenario Then
                If Not _Scenarios Is Nothing Then scenarios = _Scenarios
            End If
            For Each s As ICVScenario In scenarios
                For Each ci As ICVChartItem In _Chart.Items
                    If Not ci.Element Is Nothing Then
                        value = ci.Element.Item(s).AsNumber
                        If ymax < value Then
                            ymax = value
                        End If
                        'if changed element, store previous values before we clear them...
                        If Not element Is Nothing AndAlso ci.Element Is element AndAlso _bPrevValuesStored = False Then
                            Dim min As Double = 0
                            Dim max As Double = 0
                            StorePrevValues(min, max)
                            _bPrevValuesStored = True
                        End If
                    End If
                Next
                For Each cl As ICVChartLine In _Chart.Lines
                    If Not cl.Element Is Nothing Then
                        value = cl.Element.Item(s).AsNumber
                        If ymax < value Then
                            ymax = value
                        End If
                    End If

                    Dim label = cl.Element
                Next
                For Each ci As ICVChartItem In _Chart.Items
                    If Not ci.TargetElement Is Nothing Then
                        value = ci.TargetElement.Item(s).AsNumber
                        If ymax < value Then
                            ymax = value
                        End If
                    End If
                Next
            Next

            ' Stored previous values are included so hatched markers fit under the axis maximum.
            ' The loop walks the series' current point counts and indexes _PrevValues with them.
            If Not _bShown OrElse _bPrevValues = True Then
                If _PrevValueX.Count > 0 Then
                    Dim i As Integer
                    Dim j As Integer
                    For i = 0 To _ChartCtrl.Series.Count - 1
                        For j = 0 To _ChartCtrl.Series(i).Points.Count - 1

                            value = CDbl(CType(_PrevValues.Item(i), ArrayList).Item(j))
                            If ymax < value Then
                                ymax = value
                            End If
                        Next
                    Next
                End If
            End If

            ' Published for StorePrevValues and ShowValues during the redraw below. Both are
            ' cleared again before returning, so ordinary redraws store every point.
            _ChangedScenario = scenario
            _ChangedElement = element
            ' ScaleYAxis pads the maximum by 15% of the range, so with a zero minimum, dividing by
            ' 1.15 recovers the last data maximum. For example, ymax 100 gives an axis maximum of
            ' 115, and the next call computes 115 / 1.15 = 100 and skips rescaling.
            If Not ymax = _chartArea.AxisY.Maximum / 1.15 Then
                ScaleYAxis(_chartArea.AxisY.Minimum, ymax)
            End If
            ' A redraw happens only for an element change. ShowValues sees _ChangedElement set and
            ' does not call back into this method.
            If Not _ChangedElement Is Nothing Then
                Me.ShowValues()
                ShowLines()
                _ChartCtrl.Refresh() 'V5
            End If

            _ChangedElement = Nothing
            _ChangedScenario = Nothing
            _bPrevValuesStored = False
        Catch ex As Exception
            CVError.ShowError(Me, ResourceLoader.LoadString("err_CVChartControl_CalculateYAxis"), ex, ecv_ErrorLevel.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' Renders the chart as a BMP into memory and copies it into an independent Bitmap. The
    ''' returned image then stays valid after the stream is closed; GDI+ needs the source stream for
    ''' as long as a Bitmap built on it is used.
    ''' </summary>
    Public Function CreateBitmap() As Bitmap
        Dim ms As New IO.MemoryStream
        _ChartCtrl.SaveImage(ms, DataVisualization.Charting.ChartImageFormat.Bmp)
        ms.Seek(0, IO.SeekOrigin.Begin)
        Dim bmp As Bitmap
        Using source As New Bitmap(ms)
            bmp = New Bitmap(source)
        End Using
        ms.Close()
        Return bmp
    End Function
    Public Sub RefreshChart()
        Me.ShowValues()
    End Sub

    ''' <summary>
    ''' Renders to BMP in memory, then re-encodes to the requested format on disk. Returns only the
    ''' file name after the last backslash: "C:\out\chart.jpg" gives "chart.jpg", and a name without
    ''' a backslash is returned whole.
    ''' </summary>
    Public Function SaveImage(ByVal sFileName As String, ByVal FileFormat As System.Drawing.Imaging.ImageFormat) As String
        Dim ms As New IO.MemoryStream
        _ChartCtrl.SaveImage(ms, DataVisualization.Charting.ChartImageFormat.Bmp)
        ms.Seek(0, IO.SeekOrigin.Begin)
        Dim bmp As New Bitmap(ms)
        bmp.Save(sFileName, FileFormat)
        ms.Close()
        bmp.Dispose()
        Return sFileName.Substring(sFileName.LastIndexOf("\") + 1)
    End Function

    ''' <summary>
    ''' Shows the chart information dialog modally, owned by the application window.
    ''' </summary>
    Public Sub ShowChartInfo()

        Dim dlg As New ChartInfo(_FormsMgr, _Chart)
        dlg.ShowDialog(_FormsMgr.AppWindow)
    End Sub
#End Region

#Region " Private Methods "

    ''' <summary>
    ''' Rounds a value to roughly one significant digit, then divides it into steps. For 250 and 10
    ''' divisions, the loop ends at factor 1000 with remainder 0.25. CInt(2.6) = 3, giving 3 * 1000
    ''' / 10 = 300, and the step is 30. For 0.5 the loop never runs: 5 * 1 / 10 = 0.5, so the step
    ''' is 0.05. When rounding gives 0 (as for 0.01), the value itself is divided. Any exception
    ''' returns 0.
    ''' </summary>
    Private Function GetDefaultStep(ByVal theValue As Double, ByVal Divisions As Integer) As Double
        Try
            Dim theFactor As Double = 0
            Dim theResult As Double = 0
            Dim theRemainder As Double = 0

            Dim Exponent As Integer = 0

            theRemainder = theValue
            Exponent = 0
            theFactor = 1
            Do While theRemainder >= 1
                Exponent = Exponent + 1
                theFactor = 10 ^ Exponent
                theRemainder = theValue / theFactor

            Loop

            ' Adding 0.01 before scaling by 10 nudges a remainder such as 0.25 to 2.6, so it
            ' rounds up to 3 instead of being rounded to even.
            theResult = Convert.ToDouble(Convert.ToInt32((theRemainder + 0.01) * 10))
            If (theResult = 0) Then
                theResult = theValue
            Else
                theResult = (theResult * theFactor) / 10
            End If
            Return theResult / Divisions
        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Maps the model's chart type to the chart library's series type. Bar becomes a vertical
    ''' Column series, and unknown types fall back to Point.
    ''' </summary>
    Private Function ChartTypeToGallery(ByVal ChartType As ecv_ChartType) As DataVisualization.Charting.SeriesChartType
        Select Case ChartType
            Case ecv_ChartType.Bar 'v4
                Return DataVisualization.Charting.SeriesChartType.Column
            Case ecv_ChartType.Pie
                Return DataVisualization.Charting.SeriesChartType.Pie
            Case ecv_ChartType.Doughnut
                Return DataVisualization.Charting.SeriesChartType.Doughnut
            Case ecv_ChartType.Line
                Return DataVisualization.Charting.SeriesChartType.Line
            Case ecv_ChartType.Point
                Return DataVisualization.Charting.SeriesChartType.Point
            Case ecv_ChartType.Stacked
                Return DataVisualization.Charting.SeriesChartType.StackedColumn
            Case Else
                Return DataVisualization.Charting.SeriesChartType.Point
        End Select

    End Function

    ''' <summary>
    ''' Largest value of the element over every analysis scenario. It starts at 0, so an element
    ''' with only negative values returns 0.
    ''' </summary>
    Private Function GetElementMax(ByVal element As ICVElement) As Double
        Dim max As Double = 0
        For Each s As ICVScenario In Analysis.Scenarios
            Dim value As Double = GetElementValue(element, s)
            If value > max Then
                max = value
            End If
        Next s
        Return max
    End Function
    ''' <summary>
    ''' Only assumptions and indicators are read. Any other component type leaves the function
    ''' without a Return, which yields the Double default of 0.
    ''' </summary>
    Private Function GetElementValue(ByVal element As ICVElement, ByVal scenario As ICVScenario) As Double
        Select Case element.ComponentType
            Case ecv_ComponentType.Assumption
                Return CType(element, ICVAssumption).Value(scenario).AsNumber
            Case ecv_ComponentType.Indicator
                Return CType(element, ICVIndicator).Value(scenario).AsNumber
        End Select
    End Function


    ''' <summary>
    ''' Single-scenario modes keep one inner list, so iScenario is ignored there. An index beyond
    ''' the lists ShowValues sized throws.
    ''' </summary>
    Private Function GetItemInfo(ByVal iScenario As Integer, ByVal iItem As Integer) As ChartItemInfo
        If _ChartMode = ecv_ChartMode.ActiveScenario OrElse _ChartMode = ecv_ChartMode.Scenario Then
            Return CType(CType(_Items.Item(0), ArrayList).Item(iItem), ChartItemInfo)
        Else
            Return CType(CType(_Items.Item(iScenario), ArrayList).Item(iItem), ChartItemInfo)
        End If

    End Function
    ''' <summary>
    ''' Walks _Scenarios to the given position. If the index passes the end, the loop completes and
    ''' s keeps the last scenario, so that scenario is returned. An empty list leaves s Nothing, and
    ''' a Nothing list returns the base scenario directly; both give the base scenario.
    ''' </summary>
    Private Function GetScenarioItem(ByVal iScenario As Integer) As ICVScenario
        Dim i As Integer = 0
        Dim s As ICVScenario = Nothing
        If _Scenarios Is Nothing Then
            Return Analysis.Scenarios.BaseScenario
        End If
        For Each s In _Scenarios
            If i = iScenario Then Exit For
            i = i + 1
        Next
        If s Is Nothing Then
            Return Analysis.Scenarios.BaseScenario
        End If
        Return s

    End Function
    ''' <summary>
    ''' With AutoYSize, the axis is handed back to the chart's automatic scaling via NaN bounds.
    ''' Otherwise each bound is padded by 15% of the range. For min 0 and max 200, the maximum
    ''' becomes 230 and the minimum keeps YMin. For min -50 and max 100, the range is 150, the
    ''' maximum becomes 122.5, and the minimum becomes -72.5 if that is below YMin. A negative max
    ''' or positive min leaves that bound as it is.
    ''' </summary>
    Private Sub ScaleYAxis(ByVal min As Double, ByVal max As Double)
        If (_Chart.AutoYSize) Then
            _chartArea.AxisY.Minimum = Double.NaN
            _chartArea.AxisY.Maximum = Double.NaN
            _chartArea.AxisY.Interval = 0.0
            _chartArea.AxisY.IntervalAutoMode = DataVisualization.Charting.IntervalAutoMode.VariableCount
        Else
            ' A maximum at or above the minimum is the normal direction. The other branch handles
            ' an axis whose bounds are swapped, so padding goes to the opposite bounds.
            If (_chartArea.AxisY.Maximum >= _chartArea.AxisY.Minimum) Then
                Dim v As Double = max - min
                Dim v2 As Double = max + 0.15 * v
                If max > 0 Then
                    ' Skips the assignment when the padded value equals the configured maximum.
                    If (v2 <> _Chart.YMax) Then
                        SetMax(v2)
                    End If
                ElseIf (max = 0) Then
                    ' When every value is zero, the axis gets a usable height: the configured
                    ' maximum, or 10 if that is also zero.
                    If (_Chart.YMax = 0) Then
                        'v4
                        SetMax(10)
                    Else
                        SetMax(_Chart.YMax) 'v4 changed to max from chart
                    End If
                End If
                Dim v1 As Double = min - 0.15 * v
                If min < 0 Then
                    If (v1 < _Chart.YMin) Then
                        SetMin(v1)
                    Else
                        SetMin(_Chart.YMin)
                    End If
                ElseIf (min = 0) Then
                    If (_Chart.YMin = 0) Then
                        SetMin(0)
                    Else
                        SetMin(_Chart.YMin)
                    End If
                End If
            Else	'Inverted axis direction
                Dim v As Double = max - min
                Dim v2 As Double = max + 0.15 * v
                If max > 0 Then
                    If (v2 > _Chart.YMin) Then
                        SetMin(v2)
                    Else
                        SetMin(_Chart.YMin)
                    End If
                ElseIf (max = 0) Then
                    SetMin(_Chart.YMin)
                End If
                Dim v1 As Double = min - 0.15 * v
                If min < 0 Then
                    If (v1 < _Chart.YMax) Then
                        SetMax(v1)
                    Else
                        SetMax(_Chart.YMax)
                    End If
                Else
                    SetMax(_Chart.YMax)
                End If
            End If
        End If

    End Sub


    ''' <summary>
    ''' Recolours one point by mapping a scenario and item index to a series and point the way
    ''' ShowValues laid them out. For bar-like charts in AllByItem mode, series are scenarios. In
    ''' AllByScenario mode, series are items. Pie and doughnut swap these roles. Single-scenario
    ''' callers pass 0 as the scenario. The chart is refreshed at once.
    ''' </summary>
    Private Sub SetItemColor(ByVal iScenario As Integer, ByVal iItem As Integer, ByVal col As Color)
        Select Case _Chart.Type
            Case ecv_ChartType.Bar, ecv_ChartType.Point, ecv_ChartType.Line, ecv_ChartType.Stacked
                Select Case _ChartMode
                    Case ecv_ChartMode.ActiveScenario, ecv_ChartMode.Scenario
                        _ChartCtrl.Series(iScenario).Points(iItem).Color = col
                    Case ecv_ChartMode.AllByItem
                        _ChartCtrl.Series(iScenario).Points(iItem).Color = col
                    Case ecv_ChartMode.AllByScenario
                        _ChartCtrl.Series(iItem).Points(iScenario).Color = col
                End Select
            Case ecv_ChartType.Pie, ecv_ChartType.Doughnut
                Select Case _ChartMode
                    Case ecv_ChartMode.ActiveScenario, ecv_ChartMode.Scenario
                        _ChartCtrl.Series(iScenario).Points(iItem).Color = col
                    Case ecv_ChartMode.AllByItem
                        _ChartCtrl.Series(iItem).Points(iScenario).Color = col
                    Case ecv_ChartMode.AllByScenario
                        _ChartCtrl.Series(iScenario).Points(iItem).Color = col

                End Select
        End Select
        _ChartCtrl.Refresh()
    End Sub

    ''' <summary>
    ''' Stores the info at the same position GetItemInfo reads, with the same single-list rule for
    ''' single-scenario modes.
    ''' </summary>
    Private Sub SetItemInfo(ByVal iScenario As Integer, ByVal iItem As Integer, ByVal info As ChartItemInfo)
        If _ChartMode = ecv_ChartMode.ActiveScenario OrElse _ChartMode = ecv_ChartMode.Scenario Then
            CType(_Items.Item(0), ArrayList).Item(iItem) = info
        Else
            CType(_Items.Item(iScenario), ArrayList).Item(iItem) = info
        End If

    End Sub

    ''' <summary>
    ''' Sets the Y axis maximum inside a layout suspension of the inner chart.
    ''' </summary>
    Private Sub SetMax(ByVal max As Double)
        _ChartCtrl.SuspendLayout()
        _chartArea.AxisY.Maximum = max
        _ChartCtrl.ResumeLayout()
    End Sub

    Private Sub SetMin(ByVal min As Double)
        _ChartCtrl.SuspendLayout()
        _chartArea.AxisY.Minimum = min
        _ChartCtrl.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Stacked charts keep the library's interval. Otherwise the configured step is used only when
    ''' it is coarser than range / maxdivisions. For a range of 1000 and 10 divisions, a step of 200
    ''' is kept. A step of 50 is replaced by GetDefaultStep(1000, 10), which is 100.
    ''' </summary>
    Private Sub SetStep(ByVal ystep As Double, ByVal maxdivisions As Double)
        If _Chart.Type <> ecv_ChartType.Stacked Then
            Dim range As Double = Math.Abs(_chartArea.AxisY.Maximum - _chartArea.AxisY.Minimum)
            _ChartCtrl.SuspendLayout()
            If ystep > (range / maxdivisions) Then
                _chartArea.AxisY.Interval = ystep
            Else
                _chartArea.AxisY.Interval = GetDefaultStep(range, 10)
            End If
        End If
        _ChartCtrl.ResumeLayout()
    End Sub

    ''' <summary>
    ''' Applies titles, fonts, axis titles, tick marks and manual scaling. It syncs the menu checks,
    ''' removes stale previous-value markers for chart types that do not show them, and redraws
    ''' values. It then works out whether any item depends on assumptions, redraws threshold lines
    ''' and restarts DisplayTimer so target lines are placed after layout.
    ''' </summary>
    Private Sub ShowChart()
        'set up header area
        If Not _Chart.Name = "" Then
            If _ChartCtrl.Titles.Count = 0 Then
                _ChartCtrl.Titles.Add(_Chart.Name)
            Else
                _ChartCtrl.Titles.Item(0).Text = _Chart.Name
            End If
        End If
        If Not _Chart.Subtitle = "" Then
            If _ChartCtrl.Titles.Count > 1 Then
                _ChartCtrl.Titles.Item(1).Text = _Chart.Subtitle
            Else
                _ChartCtrl.Titles.Add(_Chart.Subtitle)
            End If
        End If
        ' Updates the type of any series that already exist; ShowValues sets types again when it
        ' rebuilds the series.
        Dim i As Integer = 0
        While (i < _ChartCtrl.Series.Count)
            _ChartCtrl.Series.Item(i).ChartType = ChartTypeToGallery(_Chart.Type)
            i = i + 1
        End While

        'v4 resize title
        If _ChartCtrl.Titles.Count > 0 Then
            ' 14 and 10 points are the default sizes that SizeText restores when the control is
            ' too small to scale text.
            _ChartCtrl.Titles.Item(0).Font = New Drawing.Font(_ChartCtrl.Titles.Item(0).Font.FontFamily, 14, _ChartCtrl.Titles.Item(0).Font.Style, _ChartCtrl.Titles.Item(0).Font.Unit)
            If _ChartCtrl.Titles.Count > 1 Then
                _ChartCtrl.Titles.Item(1).Font = New Drawing.Font(_ChartCtrl.Titles.Item(0).Font.FontFamily, 10, _ChartCtrl.Titles.Item(0).Font.Style, _ChartCtrl.Titles.Item(0).Font.Unit)
            End If
        End If

        'set up axis labels
        _chartArea.AxisX.Title = _Chart.XLabel
        _chartArea.AxisY.Title = _Chart.YLabel

        'If step is 0, set the y tick marks visible to false.
        If _Chart.YStep = 0 Then
            _chartArea.AxisY.MajorTickMark.TickMarkStyle = DataVisualization.Charting.TickMarkStyle.None
        Else
            _chartArea.AxisY.MajorTickMark.TickMarkStyle = DataVisualization.Charting.TickMarkStyle.OutsideArea
        End If

        'AutoScale
        If Not (_Chart.AutoYSize) Then
            SetMax(_Chart.YMax)
            SetMin(_Chart.YMin)
            SetStep(_Chart.YStep, 10)


        End If

        Me.mnuShowLegend.Checked = _Chart.ShowLegend
        Me.mnuShowValues.Checked = _Chart.ShowValues
        Me.mnu3D.Checked = _Chart.Chart3D

        ' 3D, pie, doughnut and stacked series get no previous-value markers, so any left from an
        ' earlier layout are removed before the redraw.
        If _ChartCtrl.Series.Count > 0 AndAlso (_chartArea.Area3DStyle.Enable3D Or _ChartCtrl.Series.Item(0).ChartType = DataVisualization.Charting.SeriesChartType.Pie Or _ChartCtrl.Series.Item(0).ChartType = DataVisualization.Charting.SeriesChartType.Doughnut Or _ChartCtrl.Series.Item(0).ChartType = DataVisualization.Charting.SeriesChartType.StackedColumn) Then
            ClearPrevValues()
        End If
        Me.ShowValues()

        Dim count = _Chart.Items.Count

        ' Reset before the scan so removing the last assumption item also disables the menu.
        Me._bHasAssumptions = False

        For Each ci As ICVChartItem In _Chart.Items
            ' An item whose element is missing or whose precedents cannot be read throws, and the
            ' catch skips it without affecting the flag.
            Try
                If ci.Element.ComponentType = ecv_ComponentType.Assumption Then
                    _bHasAssumptions = True
                Else
                    For Each cc As ICVAnalysisComponent In ci.Element.GetLinked(ecv_LinkType.Precedents, Nothing, ecv_ComponentType.All, False).GetComponentList
                        If cc.ComponentType = ecv_ComponentType.Assumption Then

                            _bHasAssumptions = True

                        End If
                    Next
                End If
            Catch ex As Exception
                'skip this item
            End Try
        Next
        ' Threshold lines are drawn after the values so their annotations sit over the final axes.
        ' The timer then adds target lines once the chart has its final size.
        ShowLines()
        Me.DisplayTimer.Start()

        _ChartCtrl.Refresh()
    End Sub
    ''' <summary>
    ''' Rebuilds threshold lines from the chart's line definitions as line annotations. This happens
    ''' only for 2D bar, line and point charts in a mode other than None. Existing line annotations
    ''' are removed first.
    ''' </summary>
    Private Sub ShowLines()
        Dim theLines As New ArrayList
        Dim annotLines As New Hashtable
        Dim annotations As ArrayList
        Dim threshold As Integer = 0
        ClearLineAnnotations()
        If Not (_Chart Is Nothing Or _Chart.Chart3D = True) Then
            If _Chart.Type = ecv_ChartType.Bar OrElse _Chart.Type = ecv_ChartType.Line OrElse _Chart.Type = ecv_ChartType.Point Then
                'Now determine which lines to show.
                threshold = 0
                If Not _ChartMode = ecv_ChartMode.None Then
                    For Each cl As ICVChartLine In _Chart.Lines
                        Dim chartLineName As String = ""
                        ' Tooltip prefix from the line value. A line at 50 labelled "Max" gets the
                        ' tooltip "50 - Max".
                        Dim annotName As String = cl.Value.ToString() + " - "

                        annotations = New ArrayList()
                        Dim s As String = "threshold: " + threshold.ToString()

                        ' Each line is named by its position, as "threshold: 0", "threshold: 1"
                        ' and so on. Line annotations were just removed, so the lookup normally
                        ' finds nothing and a new annotation is created.
                        Dim a As DataVisualization.Charting.Annotation = _ChartCtrl.Annotations.FindByName(s)

                        Dim laAnnot As DataVisualization.Charting.LineAnnotation

                        If _ChartCtrl.Annotations.Contains(a) Then
                            If TypeOf a Is DataVisualization.Charting.LineAnnotation Then
                                laAnnot = DirectCast(a, DataVisualization.Charting.LineAnnotation)
                            End If
                        Else
                            laAnnot = New DataVisualization.Charting.LineAnnotation()
                            laAnnot.Name = s
                            laAnnot.AxisX = _chartArea.AxisX
                            laAnnot.AxisY = _chartArea.AxisY
                            _ChartCtrl.Annotations.Add(laAnnot)
                        End If


                        ' Height 0 makes the line horizontal at Y = cl.Value. X -25 and width 50,
                        ' in axis units (sizes are not relative), span X from -25 to 25. Clipping
                        ' to the chart area trims the line to the plot. The area shares its name
                        ' with the chart control because ShowValues sets both from the chart name.
                        If Not laAnnot Is Nothing Then
                            laAnnot.LineColor = cl.Color
                            laAnnot.Height = 0
                            laAnnot.Width = 50
                            laAnnot.X = -25
                            laAnnot.Y = cl.Value
                            laAnnot.IsSizeAlwaysRelative = False
                            laAnnot.ClipToChartArea = _ChartCtrl.Name
                            If annotations.Count <= 0 Then
                                laAnnot.ToolTip = annotName + cl.Label
                            Else
                                chartLineName = cl.Label

                                For Each lineName As String In annotations
                                    chartLineName = chartLineName + ", " + lineName
                                Next
                                laAnnot.ToolTip = annotName + chartLineName
                            End If

                        End If

                        threshold = threshold + 1
                    Next
                End If

            End If
        End If

    End Sub
    ''' <summary>
    ''' Opens the information window for the element of the selected item. It does nothing for
    ''' elements that are neither assumptions nor indicators, and opens chart information when no
    ''' item is selected.
    ''' </summary>
    Private Sub ShowProperties()

        If _iSelectedPoint >= 0 Then
            Dim l As New ArrayList(_Chart.Items)
            Dim i As ICVChartItem = l.Item(_iSelectedPoint)
            Dim da As ICVElement = i.Element
            If da.ComponentType = ecv_ComponentType.Assumption Then
                GUIHelper.ShowInfo(_FormsMgr, da)
            ElseIf da.ComponentType = ecv_ComponentType.Indicator Then
                GUIHelper.ShowInfo(_FormsMgr, da)
            End If
        Else
            Me.ShowChartInfo()
        End If
    End Sub

    ''' <summary>
    ''' Main redraw. Without a chart or in None mode it draws nothing. If a baseline exists and
    ''' nothing has been stored for this change yet, it stores the on-screen values before
    ''' rebuilding; otherwise it resets _Items. It rebuilds the legend and series in one of three
    ''' layouts, rescales Y unless CalculateYAxis is the caller, and binds the values. On the first
    ''' draw it stores a baseline; on later draws it adds previous-value markers.
    ''' </summary>
    Private Sub ShowValues()
        Dim list As New ArrayList
        Dim targets As New ArrayList
        Dim col As Color

        If Not (_ChartMode = ecv_ChartMode.None) Then
            If _Chart Is Nothing Then
                Return
            End If
            Dim chartItems As New ArrayList(_Chart.Items)
            Dim showList As New ArrayList
            For Each cheitem As ICVChartItem In chartItems
                showList.Add(cheitem.Color)
            Next
            ' Looks up a registered scheme whose colours match the items' colours. In AllByItem
            ' mode the result supplies scenario colours, falling back to _ScenarioColors if it is
            ' Nothing. In AllByScenario mode it supplies item colours.
            Dim c As New CVColorScheme("~TEMP", showList)
            c = CVColorSchemes.FindMatch(c)

            ' Control and area take the chart's name. Annotations that clip to the control's name
            ' therefore clip to this area.
            _ChartCtrl.Name = _Chart.Name
            _chartArea.Name = _Chart.Name

            ' Guarantees a Series(0), which the legend setup and the empty-chart branch below
            ' index directly.
            If _ChartCtrl.Series.Count = 0 Then
                _ChartCtrl.Series.Add(New DataVisualization.Charting.Series(_Chart.Name))
                _ChartCtrl.Series(0).ChartArea = _chartArea.Name
                _ChartCtrl.Series(0).ChartType = ChartTypeToGallery(_Chart.Type)
            End If
            ' This order is the core of the previous-value feature. Values still on screen are
            ' captured as previous ones before the series are cleared. _Items is kept, so alert
            ' colours survive a value change; it is rebuilt only for a first draw or when
            ' CalculateYAxis has already stored.
            If _bShown AndAlso _bPrevValuesStored = False Then 'v4
                Dim min As Double
                Dim max As Double
                StorePrevValues(min, max)
            Else
                ' Locked because _Items is a synchronized list that the alert handlers read and
                ' write.
                SyncLock (_Items.SyncRoot)
                    _Items.Clear()
                    If _ChartMode = ecv_ChartMode.ActiveScenario OrElse _ChartMode = ecv_ChartMode.Scenario Then
                        Dim a As New ArrayList
                        'initialize items arraylist
                        While a.Count < _Chart.Items.Count
                            a.Add(Nothing)
                        End While
                        _Items.Add(a)
                    Else

                        ' After Clear this loop makes one inner list per scenario. Each inner list
                        ' holds one Nothing per chart item, to be filled by SetItemInfo.
                        While _Items.Count < _Scenarios.Count
                            Dim b As New ArrayList
                            'initialize items arraylist
                            While b.Count < _Chart.Items.Count
                                b.Add(Nothing)
                            End While

                            _Items.Add(b)
                        End While
                    End If
                End SyncLock
            End If


            list.Clear()
            ' The legend is rebuilt on every draw from custom entries. The series themselves are
            ' hidden from it.
            _ChartCtrl.Legends.Clear()
            _ChartCtrl.Legends.Add(New DataVisualization.Charting.Legend())
            _ChartCtrl.Legends.Item(0).Alignment = System.Drawing.StringAlignment.Center
            _ChartCtrl.Legends.Item(0).Enabled = _Chart.ShowLegend
            _ChartCtrl.Legends.Item(0).Docking = DataVisualization.Charting.Docking.Bottom
            _ChartCtrl.Legends.Item(0).IsTextAutoFit = False
            _ChartCtrl.Series(0).IsVisibleInLegend = False

            ' Removes every text annotation, including hover labels and "Prev:" annotations,
            ' before the points they were anchored to are replaced.
            ClearTextAnnotations()
            Dim info As ChartItemInfo
            ' Detached before the series are rebuilt. The new list is bound once drawing is
            ' complete.
            _ChartCtrl.DataSource = Nothing 'V4
            Dim chartItemList As New ArrayList(_Chart.Items)
            ' An empty chart still gets one zero point at X = 1, so axes and area are drawn.
            If chartItemList.Count = 0 Then
                'if chart is empty

                list.Add(0)
                _ChartCtrl.Annotations.Clear()
                _ChartCtrl.Series(0).IsXValueIndexed = False
                _ChartCtrl.Series(0).Points.Clear()

                _ChartCtrl.Series(0).Points.AddXY(1, 0)
                _chartArea.Area3DStyle.Enable3D = _Chart.Chart3D
                _ChartCtrl.Series(0).ChartArea = _chartArea.Name

                If _Chart.Type = ecv_ChartType.Line Then
                    _ChartCtrl.Series(0).MarkerStyle = DataVisualization.Charting.MarkerStyle.Diamond
                    _ChartCtrl.Series(0).Color = Color.Black
                End If
                Try
                    _ChartCtrl.DataSource = list
                    _ChartCtrl.DataBind()
                Catch ex As Exception
                    CVMessageBox.Show(Me, "Error updating chart display: " + ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, ex.StackTrace, 400, False)
                End Try

            Else
                ' Single-series layout: one series whose points are the items, valued in
                ' _Scenario. It does not apply to stacked charts, which use the per-item layout.
                ' Without a scenario, nothing more is drawn.
                If ((_ChartMode = ecv_ChartMode.ActiveScenario) Or (_ChartMode = ecv_ChartMode.Scenario)) And _Chart.Type <> ecv_ChartType.Stacked Then
                    If _Scenario Is Nothing Then
                        Exit Sub
                    End If
                    _bSeriesIsScenario = True
                    ' Removing and re-adding the area makes _chartArea the only area, dropping
                    ' per-scenario or per-item pie areas from an earlier mode.
                    _ChartCtrl.ChartAreas.Clear()
                    'set up data series for bound data
                    _ChartCtrl.Series.Clear()
                    _ChartCtrl.Series.Add(New DataVisualization.Charting.Series(_Chart.Name))
                    _ChartCtrl.Series.Item(0).ChartType = ChartTypeToGallery(_Chart.Type)

                    'setup axis and chart defaults
                    _chartArea.AxisX.MajorGrid.Enabled = _Chart.XShowGrid
                    _chartArea.AxisX.MajorGrid.LineColor = Color.LightGray
                    _chartArea.AxisY.MajorGrid.Enabled = _Chart.YShowGrid
                    _chartArea.AxisY.MajorGrid.LineColor = Color.LightGray
                    _ChartCtrl.ChartAreas.Add(_chartArea)
                    _chartArea.Area3DStyle.Enable3D = _Chart.Chart3D
                    _ChartCtrl.Series.Item(0).ChartArea = _chartArea.Name
                    Dim i As Integer = 0
                    For Each ci As ICVChartItem In chartItemList

                        Dim val As Double
                        Try

                            val = GetElementValue(ci.Element, _Scenario)
                            If Double.IsInfinity(val) OrElse Double.IsNaN(val) Then val = 0
                        Catch ex As Exception
                            'skip setting val if there is an error, and set val to zero
                            val = 0
                        End Try
                        list.Add(val)
                        _ChartCtrl.Series.Item(0).IsXValueIndexed = False
                        ' A lone item sits at X = 1. Otherwise items sit at 0 to n-1, so three
                        ' items get X values 0, 1 and 2.
                        If chartItemList.Count = 1 Then
                            _ChartCtrl.Series.Item(0).Points.AddXY(1, val) 'change to double and bind

                        Else
                            _ChartCtrl.Series.Item(0).Points.AddXY(i, val) 'change to double and bind

                        End If
                        If _Chart.Type = ecv_ChartType.Doughnut Or _Chart.Type = ecv_ChartType.Pie Then
                            _ChartCtrl.Series.Item(0).ToolTip = _Scenario.Name
                        End If
                        Dim legendItem As New DataVisualization.Charting.LegendItem
                        If _ColorScheme Is Nothing Then
                            col = ci.Color 'v4
                        Else
                            col = _ColorScheme.Color(i)
                        End If

                        ' The info for each position is kept across value-only redraws, so a
                        ' colour set by an alert persists. After a reset it is recreated from the
                        ' item or scheme colour.
                        info = GetItemInfo(0, i)

                        If info Is Nothing Then
                            info = New ChartItemInfo(col)
                            SetItemInfo(0, i, info)
                        End If

                        _ChartCtrl.Series.Item(0).Points.Item(i).Color = info.CurrentColor

                        If _Chart.Type = ecv_ChartType.Line Then
                            _ChartCtrl.Series.Item(0).MarkerStyle = DataVisualization.Charting.MarkerStyle.Diamond
                            _ChartCtrl.Series.Item(0).Color = info.CurrentColor
                        End If
                        legendItem.Color = info.CurrentColor
                        legendItem.Name = ci.Label
                        _ChartCtrl.Legends.Item(0).CustomItems.Add(legendItem)

                        If ci.SolidColor Then
                            _ChartCtrl.Series.Item(0).Points.Item(i).BackGradientStyle = DataVisualization.Charting.GradientStyle.LeftRight
                        Else
                            _ChartCtrl.Series.Item(0).Points.Item(i).BackSecondaryColor = Color.White
                            _ChartCtrl.Series.Item(0).Points.Item(i).BackHatchStyle = CType(ci.HatchStyle, DataVisualization.Charting.ChartHatchStyle)
                        End If
                        ' Rounding comes after the point was added. The plotted value keeps full
                        ' precision while the label and tooltip show the rounded one.
                        val = Math.Round(val, _Chart.Decimals)

                        If _Chart.ShowValues Then
                            Dim format As String = ""
                            If _Chart.Type = ecv_ChartType.Pie OrElse _Chart.Type = ecv_ChartType.Doughnut Then
                                ' Pie labels use the chart's percent keyword. With Decimals = 1
                                ' the label becomes "#PERCENT{P1}".
                                format = "{P" + _Chart.Decimals.ToString + "}"
                                _ChartCtrl.Series.Item(0).Points.Item(i).Label = "#PERCENT" + format
                            Else
                                format = "N" + _Chart.Decimals.ToString
                                _ChartCtrl.Series.Item(0).Points.Item(i).Label = val.ToString(format)
                            End If
                            ' Once any labelled value exceeds 999, Y labels switch to N0 format,
                            ' and this method does not switch them back.
                            If val > 999 Then _chartArea.AxisY.LabelStyle.Format = "N0"
                        End If

                        ' Adds an invisible text annotation on the point whose tooltip shows item,
                        ' scenario and value.
                        AddTextAnnotLabel(ci.Label, _Scenario.Name, val, 0, i)

                        ' An empty label is replaced by two spaces, so the axis shows blank text
                        ' instead of the point's X value.
                        If ci.Label = "" Then
                            _ChartCtrl.Series.Item(0).Points.Item(i).AxisLabel = "  "
                        Else
                            _ChartCtrl.Series.Item(0).Points.Item(i).AxisLabel = ci.Label
                        End If


                        i = i + 1

                    Next ci
                    _ChartCtrl.Series.Item(0).IsVisibleInLegend = False
                ElseIf (((_ChartMode = ecv_ChartMode.AllByItem) AndAlso ((_Chart.Type = ecv_ChartType.Bar) OrElse _
                    (_Chart.Type = ecv_ChartType.Line) OrElse (_Chart.Type = ecv_ChartType.Point) OrElse _
                    (_Chart.Type = ecv_ChartType.Stacked))) OrElse ((_ChartMode = ecv_ChartMode.AllByScenario) AndAlso _
                    ((_Chart.Type = ecv_ChartType.Doughnut) OrElse (_Chart.Type = ecv_ChartType.Pie) OrElse _
                    (_Chart.Type = ecv_ChartType.Line)))) Then

                    ' Series-per-scenario layout: AllByItem with bar, line, point or stacked, and
                    ' AllByScenario with pie, doughnut or line. Each scenario in _Scenarios
                    ' becomes one series whose points are the items.
                    Dim iScen As Integer = 0
                    _bSeriesIsScenario = True
                    _ChartCtrl.ChartAreas.Clear()
                    _ChartCtrl.Series.Clear()


                    For Each sc As ICVScenario In _Scenarios
                        ' This scenario's values in item order, collected for the data source
                        ' bound after drawing.
                        Dim vals(chartItemList.Count - 1) As Double

                        _ChartCtrl.Series.Add(New DataVisualization.Charting.Series(sc.Name))

                        ' Pie and doughnut in AllByScenario get one chart area per scenario, with
                        ' the scenario name as the area's Y title, so each scenario is drawn as
                        ' its own pie.
                        If (_ChartMode = ecv_ChartMode.AllByScenario And (_Chart.Type = ecv_ChartType.Doughnut Or _Chart.Type = ecv_ChartType.Pie)) Then
                            Dim a As New DataVisualization.Charting.ChartArea(sc.Name)
                            _ChartCtrl.ChartAreas.Add(a)
                            a.Area3DStyle.Enable3D = _Chart.Chart3D
                            _ChartCtrl.Series(sc.Name).ChartArea = a.Name
                            _ChartCtrl.ChartAreas(a.Name).AxisY.Title = sc.Name
                        Else
                            _chartArea.AxisX.MajorGrid.Enabled = _Chart.XShowGrid
                            _chartArea.AxisX.MajorGrid.LineColor = Color.LightGray
                            _chartArea.AxisY.MajorGrid.Enabled = _Chart.YShowGrid
                            _chartArea.AxisY.MajorGrid.LineColor = Color.LightGray

                            _chartArea.AxisX.Interval = 1 'v4
                            _chartArea.Area3DStyle.Enable3D = _Chart.Chart3D
                            ' _chartArea is added once, by the first scenario that reaches this
                            ' point, and that scenario's series is bound to it.
                            If _ChartCtrl.ChartAreas.Count < 1 Then
                                _ChartCtrl.ChartAreas.Add(_chartArea)
                                _ChartCtrl.Series(sc.Name).ChartArea = _chartArea.Name
                            End If
                        End If
                        _ChartCtrl.Series(sc.Name).ChartType = ChartTypeToGallery(_Chart.Type)
                        _ChartCtrl.Series(sc.Name).IsXValueIndexed = False

                        'set up missing colors
                        If _ChartMode = ecv_ChartMode.AllByItem Then
                            If c Is Nothing Then
                                col = _ScenarioColors.Item(iScen)
                            Else
                                col = c.Color(iScen)
                            End If
                        End If

                        ' Adds one legend entry per scenario until the legend holds one for each.
                        If _ChartCtrl.Legends.Item(0).CustomItems.Count < _Scenarios.Count Then
                            Dim legendItem As New DataVisualization.Charting.LegendItem
                            legendItem.Name = sc.Name
                            legendItem.Color = col
                            _ChartCtrl.Legends.Item(0).CustomItems.Add(legendItem)

                        End If
                        Dim iItem As Integer = 0

                        For Each ci As ICVChartItem In chartItemList
                            'v4
                            If _ChartMode = ecv_ChartMode.AllByScenario Then

                                ' In AllByScenario mode points are coloured per item from the
                                ' matched scheme.
                                col = c.Color(iItem)
                            End If

                            info = GetItemInfo(iScen, iItem)

                            If info Is Nothing Then
                                info = New ChartItemInfo(col)
                                SetItemInfo(iScen, iItem, info)
                            End If

                            Dim val As Double
                            Try

                                val = GetElementValue(ci.Element, sc)
                                If Double.IsInfinity(val) OrElse Double.IsNaN(val) Then val = 0
                            Catch ex As Exception
                                'skip setting val if there is an error, and set val to zero
                                val = 0
                            End Try

                            vals(iItem) = val
                            ' X positions follow the single-series rule: 1 for a lone item,
                            ' otherwise the item index.
                            _ChartCtrl.Series(iScen).IsXValueIndexed = False
                            If chartItemList.Count = 1 Then
                                _ChartCtrl.Series(iScen).Points.AddXY(1, val) 'change to double and bind

                            Else
                                _ChartCtrl.Series(iScen).Points.AddXY(iItem, val) 'change to double and bind

                            End If
                            _ChartCtrl.Series(iScen).Points.Item(iItem).Color = info.CurrentColor
                            If _Chart.Type = ecv_ChartType.Line Then
                                _ChartCtrl.Series(iScen).MarkerStyle = DataVisualization.Charting.MarkerStyle.Diamond
                                _ChartCtrl.Series(iScen).Color = info.CurrentColor
                            End If
                            If ci.SolidColor Then
                                _ChartCtrl.Series(iScen).Points.Item(iItem).BackGradientStyle = DataVisualization.Charting.GradientStyle.LeftRight
                            Else
                                _ChartCtrl.Series(iScen).Points.Item(iItem).BackSecondaryColor = Color.White
                                _ChartCtrl.Series(iScen).Points.Item(iItem).BackHatchStyle = CType(ci.HatchStyle, DataVisualization.Charting.ChartHatchStyle)
                            End If
                            val = Math.Round(val, _Chart.Decimals)
                            If _Chart.ShowValues Then
                                Dim format As String = ""
                                If _Chart.Type = ecv_ChartType.Pie OrElse _Chart.Type = ecv_ChartType.Doughnut Then
                                    format = "{P" + _Chart.Decimals.ToString + "}"
                                    _ChartCtrl.Series(iScen).Points.Item(iItem).Label = "#PERCENT" + format
                                Else
                                    format = "N" + _Chart.Decimals.ToString
                                    _ChartCtrl.Series(iScen).Points.Item(iItem).Label = val.ToString(format)
                                End If
                                If val > 999 Then _chartArea.AxisY.LabelStyle.Format = "N0"
                            End If

                            AddTextAnnotLabel(ci.Label, sc.Name, val, iScen, iItem)

                            If ci.Label = "" Then
                                _ChartCtrl.Series(iScen).Points.Item(iItem).AxisLabel = "  "
                            Else
                                _ChartCtrl.Series(iScen).Points.Item(iItem).AxisLabel = ci.Label
                            End If
                            iItem = iItem + 1
                        Next ci

                        ' In AllByItem mode the series colour is set to the scenario colour after
                        ' its points are added.
                        If _ChartMode = ecv_ChartMode.AllByItem Then
                            _ChartCtrl.Series(iScen).Color = col
                        End If
                        list.Add(vals)
                        ' Pie and doughnut series show the scenario name as their tooltip, and the
                        ' legend is turned off for them.
                        If _Chart.Type = ecv_ChartType.Doughnut Or _Chart.Type = ecv_ChartType.Pie Then
                            _ChartCtrl.Series(iScen).ToolTip = sc.Name
                            'v4
                            _ChartCtrl.Legends(0).Enabled = False 'could be modified by the user somehow so needs to be reset
                        Else
                            _ChartCtrl.Legends(0).Enabled = True
                        End If
                        _ChartCtrl.Series(iScen).IsVisibleInLegend = False
                        iScen = iScen + 1
                    Next sc
                Else
                    ' Series-per-item layout: each chart item becomes a series whose points are
                    ' scenarios. It covers stacked charts in single-scenario modes, AllByItem with
                    ' pie or doughnut, and AllByScenario with bar, point or stacked.
                    Dim iScen As Integer = 0
                    Dim iItem As Integer = 0
                    _bSeriesIsScenario = False

                    _ChartCtrl.Series.Clear()
                    _ChartCtrl.ChartAreas.Clear()

                    Dim legendItem As DataVisualization.Charting.LegendItem = Nothing

                    For Each ci As ICVChartItem In chartItemList

                        Dim vals() As Double

                        ' A stacked chart in a single-scenario mode plots one value per item;
                        ' every other case here reserves one slot per scenario.
                        If _Chart.Type = ecv_ChartType.Stacked And (_ChartMode = ecv_ChartMode.ActiveScenario Or _ChartMode = ecv_ChartMode.Scenario) Then
                            ReDim vals(0)
                        Else
                            ReDim vals(_Scenarios.Count - 1)
                        End If

                        Dim series As New DataVisualization.Charting.Series(ci.Label)

                        'check if series already exists? this only was an issue for some items on startup
                        Dim mySeries As DataVisualization.Charting.Series = Nothing
                        If _ChartCtrl.Series.Count > 0 Then
                            mySeries = _ChartCtrl.Series.FindByName(ci.Label)
                        End If
                        If mySeries Is Nothing Then
                            _ChartCtrl.Series.Add(series)
                            series.ChartType = ChartTypeToGallery(_Chart.Type)
                        End If


                        ' Pie and doughnut in AllByItem mode get one chart area per item, with the
                        ' item label as the area's Y title.
                        If _ChartMode = ecv_ChartMode.AllByItem And (_Chart.Type = ecv_ChartType.Doughnut Or _Chart.Type = ecv_ChartType.Pie) Then
                            Dim a As New DataVisualization.Charting.ChartArea(ci.Label)

                            a.Area3DStyle.Enable3D = _Chart.Chart3D
                            If Not _ChartCtrl.ChartAreas.Contains(a) Then
                                _ChartCtrl.ChartAreas.Add(a)
                            End If
                            series.ChartArea = a.Name
                            _ChartCtrl.ChartAreas(a.Name).AxisY.Title = ci.Label
                        Else
                            _chartArea.AxisX.MajorGrid.Enabled = _Chart.XShowGrid
                            _chartArea.AxisX.MajorGrid.LineColor = Color.LightGray
                            _chartArea.AxisY.MajorGrid.Enabled = _Chart.YShowGrid
                            _chartArea.AxisY.MajorGrid.LineColor = Color.LightGray
                            _chartArea.AxisX.Interval = 1 'v4
                            _chartArea.Area3DStyle.Enable3D = _Chart.Chart3D
                            If _ChartCtrl.ChartAreas.Count < 1 Then
                                _ChartCtrl.ChartAreas.Add(_chartArea)
                            End If
                            series.ChartArea = _chartArea.Name
                        End If
                        series.IsXValueIndexed = False

                        ' AllByItem colours come from the scheme or fallback palette at the
                        ' current scenario counter. Other modes use the item's own colour.
                        If _ChartMode = ecv_ChartMode.AllByItem Then
                            If c Is Nothing Then
                                col = _ScenarioColors.Item(iScen)
                            Else
                                col = c.Color(iScen)
                            End If

                        Else

                            col = ci.Color
                        End If
                        If _Chart.Type = ecv_ChartType.Line Then
                            _ChartCtrl.Series.Item(iItem).MarkerStyle = DataVisualization.Charting.MarkerStyle.Diamond
                            _ChartCtrl.Series.Item(iItem).Color = col
                        End If
                        ' Legend entries here name items, and they stop being added once there are
                        ' as many as there are scenarios.
                        If _ChartCtrl.Legends.Item(0).CustomItems.Count < _Scenarios.Count Then
                            legendItem = New DataVisualization.Charting.LegendItem()
                            legendItem.Name = ci.Label
                            legendItem.Color = col
                            legendItem.BorderColor = Color.White
                            _ChartCtrl.Legends.Item(0).CustomItems.Add(legendItem)

                        End If

                        _ChartCtrl.Legends.Item(0).Enabled = _Chart.ShowLegend
                        iScen = 0
                        For Each sc As ICVScenario In _Scenarios
                            ' In single-scenario modes only the scenario whose name matches
                            ' _Scenario is plotted. Matching is by name, not by reference.
                            Dim isActive As Boolean = False
                            If Not _Scenario Is Nothing AndAlso _
                            ((_ChartMode = ecv_ChartMode.ActiveScenario Or _ChartMode = ecv_ChartMode.Scenario) And _
                            sc.Name = _Scenario.Name) Then
                                isActive = True
                            End If
                            If _ChartMode = ecv_ChartMode.AllByScenario OrElse isActive Then
                                Dim val As Double
                                Try
                                    val = GetElementValue(ci.Element, sc)
                                    If Double.IsInfinity(val) OrElse Double.IsNaN(val) Then val = 0
                                Catch ex As Exception
                                    'skip setting val if there is an error, and set val to zero
                                    val = 0
                                End Try

                                ' The shown scenario always goes to slot 0 and X = 1, whatever its
                                ' position in _Scenarios.
                                If isActive Then iScen = 0
                                vals(iScen) = val
                                _ChartCtrl.Series.Item(iItem).IsXValueIndexed = False
                                If _Scenarios.Count = 1 Or isActive = True Then
                                    _ChartCtrl.Series.Item(iItem).Points.AddXY(1, val) 'change to double and bind
                                Else
                                    ' In AllByScenario mode with several scenarios, a point's X is
                                    ' the scenario index, so scenarios line up along the axis.
                                    _ChartCtrl.Series.Item(iItem).Points.AddXY(iScen, val) 'change to double and bind
                                End If


                                info = GetItemInfo(iScen, iItem)

                                If info Is Nothing Then
                                    info = New ChartItemInfo(col)
                                    SetItemInfo(iScen, iItem, info)
                                End If

                                _ChartCtrl.Series.Item(iItem).Points.Item(iScen).Color = info.CurrentColor
                                val = Math.Round(val, _Chart.Decimals)

                                If _Chart.ShowValues Then
                                    Dim format As String = ""
                                    If _Chart.Type = ecv_ChartType.Pie OrElse _Chart.Type = ecv_ChartType.Doughnut Then
                                        format = "{P" + _Chart.Decimals.ToString + "}"
                                        _ChartCtrl.Series.Item(iItem).Points.Item(iScen).Label = "#PERCENT" + format
                                    Else
                                        format = "N" + _Chart.Decimals.ToString
                                        _ChartCtrl.Series.Item(iItem).Points.Item(iScen).Label = val.ToString(format)
                                    End If
                                    If val > 999 Then _chartArea.AxisY.LabelStyle.Format = "N0"
                                End If

                                ' Here the series index is the item and the point index the
                                ' scenario, the reverse of the other layouts.
                                AddTextAnnotLabel(ci.Label, sc.Name, val, iItem, iScen)
                                ' Each point is labelled on the axis with its scenario's name.
                                _ChartCtrl.Series.Item(iItem).Points.Item(iScen).AxisLabel = sc.Name
                                _ChartCtrl.Series.Item(iItem).Enabled = True

                                If ci.SolidColor Then
                                    _ChartCtrl.Series.Item(iItem).Points.Item(iScen).BackGradientStyle = DataVisualization.Charting.GradientStyle.LeftRight
                                Else
                                    _ChartCtrl.Series.Item(iItem).Points.Item(iScen).BackHatchStyle = CType(ci.HatchStyle, DataVisualization.Charting.ChartHatchStyle)
                                    _ChartCtrl.Series.Item(iItem).Points.Item(iScen).BackSecondaryColor = Color.White
                                End If
                                iScen = iScen + 1
                            End If
                        Next sc

                        If _Chart.Type = ecv_ChartType.Doughnut Or _Chart.Type = ecv_ChartType.Pie Then
                            _ChartCtrl.Series.Item(iItem).ToolTip = ci.Label
                        End If
                        _ChartCtrl.Series.Item(iItem).IsVisibleInLegend = False

                        list.Add(vals)
                        iItem = iItem + 1
                    Next ci
                    _ChartCtrl.Legends.Item(0).Enabled = _Chart.ShowLegend
                    _chartArea.AxisX.Title = _Chart.XLabel
                    _chartArea.AxisY.Title = _Chart.YLabel
                    ' Hides the labels at the ends of the X axis.
                    _chartArea.AxisX.LabelStyle.IsEndLabelVisible = False
                End If

                ' CalculateYAxis sets _ChangedElement before calling this method. Skipping it here
                ' keeps the two methods from calling each other endlessly.
                If _ChangedElement Is Nothing Then
                    CalculateYAxis(Nothing, Nothing)
                End If

                Try
                    ' The bound list holds doubles in the single-series layout and arrays of
                    ' doubles in the others.
                    _ChartCtrl.DataSource = list
                    _ChartCtrl.DataBind()
                Catch ex As Exception
                    CVMessageBox.Show(Me, "Error updating chart display: " + ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, ex.StackTrace, 400, False)
                End Try
                ' Baseline draw. originalPtCount is reset so StorePrevValues records how many real
                ' points each series has before any marker points are added. A new chart window
                ' skips this because its previous values were copied from the source control.
                If Not _bShown AndAlso _bPrevValuesStored = False AndAlso NewChartWindow = False Then 'v4 added _bPrevValuesStored
                    Dim min As Double = 0
                    Dim max As Double = 0
                    originalPtCount = 0
                    _PrevValues.Clear()
                    StorePrevValues(min, max)
                    _bShown = True
                Else
                    ' Later draws compare with the baseline. A new window instead lets
                    ' DisplayTimer draw its copied values once.
                    If _bPrevValues AndAlso NewChartWindow = False Then
                        ShowPrevValues()
                        SetPrevValueTags()
                    ElseIf NewChartWindow Then
                        DisplayTimer.Start()
                    End If
                End If

                SizeText()
                _ChartCtrl.Refresh()

            End If

        End If  'End if for None mode.
    End Sub

    ''' <summary>
    ''' Adds a hover label: an invisible text annotation anchored on the point, whose tooltip lists
    ''' item label, scenario name and value in N&lt;Decimals&gt; format. It is named by label,
    ''' series and point, so item "Sales" at series 0, point 2 gives "Sales0-2". An existing
    ''' annotation with that name is re-anchored instead of duplicated. Pie and doughnut charts get
    ''' none.
    ''' </summary>
    Private Sub AddTextAnnotLabel(ByVal itemLabel As String, ByVal scenarioName As String, ByVal val As Double, ByVal series As Integer, ByVal point As Integer)

        If Not (_Chart.Type = ecv_ChartType.Doughnut Or _Chart.Type = ecv_ChartType.Pie) Then
            Dim chartformat As String = "N"
            Dim format As String = chartformat + (_Chart.Decimals.ToString())
            Dim annotationName As String = itemLabel + series.ToString + "-" + point.ToString
            Dim annotationText As String = "Larger\nText\nHover\n"
            Dim a As DataVisualization.Charting.Annotation = _ChartCtrl.Annotations.FindByName(annotationName)
            If _ChartCtrl.Annotations.Contains(a) Then
                a.AnchorDataPoint = _ChartCtrl.Series.Item(series).Points.Item(point)
                a.ToolTip = itemLabel + "\n" + scenarioName + "\n" + val.ToString(format)
            Else



                Dim ta As New DataVisualization.Charting.TextAnnotation

                ' Transparent text gives the annotation a hover area without showing anything.
                ta.ForeColor = Color.Transparent
                ta.AnchorDataPoint = _ChartCtrl.Series.Item(series).Points.Item(point)
                ta.Text = annotationText
                ta.Name = annotationName
                ta.ToolTip = itemLabel + "\n" + scenarioName + "\n" + val.ToString(format)

                ta.AnchorAlignment = Drawing.ContentAlignment.TopCenter
                ta.SmartLabelStyle.Enabled = False
                _ChartCtrl.Annotations.Add(ta)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Scales fonts with the smaller side of the control. For 660 x 550 the size is 550: the title
    ''' gets about 25.6 points, the subtitle about 19, and axes and series 10. Below a side of 440
    ''' (440 / 55 = 8) the defaults of 14, 10 and 8 points are restored, and only fonts that differ
    ''' are replaced.
    ''' </summary>
    Private Sub SizeText()
        Dim size As Integer = Math.Min(Me.Width, Me.Height)
        Dim font As System.Drawing.Font
        If size > 0 Then
            'resize text by setting control size
            If size / 55 >= 8 Then 'minimum text size; otherwise text is unused
                If _ChartCtrl.Titles.Count > 0 AndAlso Not _ChartCtrl.Titles.Item(0) Is Nothing Then
                    font = _ChartCtrl.Titles.Item(0).Font
                    font = New System.Drawing.Font(font.FontFamily, CSng(size / 21.5), font.Style, GraphicsUnit.Point)
                    _ChartCtrl.Titles.Item(0).Font = font
                End If
                If _ChartCtrl.Titles.Count > 1 AndAlso Not _ChartCtrl.Titles.Item(1) Is Nothing Then
                    font = _ChartCtrl.Titles.Item(1).Font
                    font = New System.Drawing.Font(font.FontFamily, CSng(size / 29), font.Style, GraphicsUnit.Point)
                    _ChartCtrl.Titles.Item(1).Font = font
                End If
                font = _chartArea.AxisX.TitleFont
                font = New System.Drawing.Font(font.FontFamily, CSng(size / 55), font.Style, GraphicsUnit.Point)
                _chartArea.AxisX.TitleFont = font
                _chartArea.AxisY.TitleFont = font
                _chartArea.AxisX.LabelStyle.Font = font
                _chartArea.AxisY.LabelStyle.Font = font
                For i As Integer = 0 To _ChartCtrl.Series.Count - 1
                    _ChartCtrl.Series.Item(i).Font = font
                Next
            Else
                If _ChartCtrl.Titles.Count > 0 AndAlso Not _ChartCtrl.Titles.Item(0) Is Nothing Then
                    font = _ChartCtrl.Titles.Item(0).Font
                    If Not font.Size = 14 Then  'original size
                        font = New System.Drawing.Font(font.FontFamily, 14, font.Style, GraphicsUnit.Point)
                        _ChartCtrl.Titles.Item(0).Font = font
                    End If
                End If
                If _ChartCtrl.Titles.Count > 1 AndAlso Not _ChartCtrl.Titles.Item(1) Is Nothing Then
                    font = _ChartCtrl.Titles.Item(1).Font
                    If Not font.Size = 10 Then 'original size
                        font = New System.Drawing.Font(font.FontFamily, 10, font.Style, GraphicsUnit.Point)
                        _ChartCtrl.Titles.Item(1).Font = font

                    End If
                End If
                font = _chartArea.AxisX.TitleFont
                If Not font.Size = 8 Then 'original size
                    font = New System.Drawing.Font(font.FontFamily, 8, font.Style, GraphicsUnit.Point)
                    _chartArea.AxisX.TitleFont = font
                    _chartArea.AxisX.TitleFont = font
                    _chartArea.AxisY.TitleFont = font
                    _chartArea.AxisX.LabelStyle.Font = font
                    _chartArea.AxisY.LabelStyle.Font = font
                    For i As Integer = 0 To _ChartCtrl.Series.Count - 1
                        _ChartCtrl.Series.Item(i).Font = font
                    Next
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Splits a point tag into its CR LF separated lines, trimming each and dropping empty ones
    ''' unless asked to keep them. "Prev Value: 5", CR LF, "Delta: 2", CR LF yields the two text
    ''' lines.
    ''' </summary>
    Private Function SplitTagString(ByVal s As String, Optional ByVal bIncludeEmpty As Boolean = False) As ArrayList
        Dim r As New System.Text.RegularExpressions.Regex(vbCrLf)
        Dim v As String
        Dim strs() As String = r.Split(s)
        Dim list As New ArrayList
        For Each v In strs
            v = v.Trim
            If v.Length > 0 OrElse bIncludeEmpty Then
                list.Add(v)
            End If
        Next
        s = vbCrLf
        Return list
    End Function

    ''' <summary>
    ''' When alerts are cleared for the shown scenario, every analysis alert is replayed as inactive
    ''' to restore item colours. The alert icons are then removed.
    ''' </summary>
    Private Sub _AnalysisEvents_ClearAlerts(ByVal scenario As ICVScenario) Handles _Analysis.AlertsCleared

        If scenario Is _Scenario Then
            _AnalysisEvents_AlertsActivated(New ArrayList, New ArrayList(Analysis.Alerts), scenario)
            _AlertX.Clear()
            ClearAlertAnnotations()
            _ChartCtrl.Refresh()
        End If

    End Sub

    ''' <summary>
    ''' Keeps clones of the alert lists, except in a new window, which already holds copies.
    ''' Single-scenario modes ignore events for other scenarios. Items of inactive alerts get their
    ''' own colour back; items of active alerts get an icon and the alert colour if those are
    ''' switched on. Errors for single items are caught and skipped.
    ''' </summary>
    Private Sub _AnalysisEvents_AlertsActivated(ByVal alerts As System.Collections.ArrayList, ByVal inactiveAlerts As System.Collections.ArrayList, ByVal scenario As ICVScenario) Handles _Analysis.AlertsActivated

        If Not NewChartWindow Then
            If alerts Is Nothing Then
                Me.Alerts = Nothing
            Else
                Me.Alerts = CType(alerts.Clone, ArrayList)
            End If

            If inactiveAlerts Is Nothing Then
                Me.InnactiveAlerts = Nothing
            Else
                Me.InnactiveAlerts = CType(inactiveAlerts.Clone, ArrayList)
            End If
        End If

        If _ChartMode = ecv_ChartMode.ActiveScenario OrElse _ChartMode = ecv_ChartMode.Scenario Then
            If Not (scenario Is _Scenario) Then
                Exit Sub
            End If
            scenario = _Scenario
        End If

        Dim cp As Integer
        If _ChartMode = ecv_ChartMode.ActiveScenario OrElse _ChartMode = ecv_ChartMode.Scenario Then
            cp = 0
        Else
            ' IndexOf returns -1 when the scenario is not among _Scenarios. The lookups below then
            ' throw and are skipped by the per-item Try.
            cp = _Scenarios.IndexOf(scenario)
        End If

        Dim list As New ArrayList(_Chart.Items)

        _AlertX.Clear()

        For Each a As ICVAlert In inactiveAlerts
            Dim i As Integer = 0
            For Each ci As ICVChartItem In list
                Try
                    If (a.LinkElement Is ci.Element) Then
                        Dim info As ChartItemInfo = GetItemInfo(cp, i)

                        If Not info.AlertAnnot Is Nothing Then
                            info.AlertAnnot = Nothing

                        End If
                        ' Both the point and the stored current colour revert to the item's
                        ' original colour.
                        SetItemColor(cp, i, info.ItemColor)
                        info.CurrentColor = info.ItemColor
                    End If
                Catch ex As Exception
                    'ignore errors

                End Try
                i = i + 1
            Next
        Next

        For Each a As ICVAlert In alerts
            Dim i As Integer = 0
            For Each ci As ICVChartItem In list
                Try

                    If (ci.Element Is a.LinkElement) Then

                        Dim info As ChartItemInfo = GetItemInfo(cp, i)

                        If a.IconOn Then
                            ' The previous icon for this item is dropped from the tracked set
                            ' before a new one is placed.
                            If Not info.AlertAnnot Is Nothing AndAlso _AlertX.Contains(info.AlertAnnot) Then
                                _AlertX.Remove(info.AlertAnnot)

                            End If
                            info.AlertAnnot = ShowAlert(a, list.IndexOf(ci), scenario)
                        End If
                        If a.ColorOn Then
                            info.CurrentColor = a.Color

                            SetItemColor(cp, i, info.CurrentColor)

                        End If

                    End If
                Catch ex As Exception


                End Try
                i = i + 1
            Next
        Next
        _ChartCtrl.Refresh()
    End Sub

    ''' <summary>
    ''' Finds the data point for an item in a scenario the way ShowValues laid it out. Single modes
    ''' use series 0 and the item's point. In AllByItem mode the scenario is the series; in
    ''' AllByScenario mode the item is the series. It places an icon only on bar, line, point and
    ''' stacked charts and returns Nothing otherwise. The annotation's Tag carries the alert and
    ''' scenario for the double-click handler.
    ''' </summary>
    Private Function ShowAlert(ByVal alert As ICVAlert, ByVal iItem As Integer, ByVal scenario As ICVScenario) As DataVisualization.Charting.Annotation
        Dim annot As DataVisualization.Charting.Annotation = Nothing
        Dim cp As Integer = _Scenarios.IndexOf(scenario)

        Dim p As DataVisualization.Charting.DataPoint = Nothing
        If (_Chart.Type = ecv_ChartType.Bar OrElse _Chart.Type = ecv_ChartType.Line OrElse _Chart.Type = ecv_ChartType.Point OrElse _Chart.Type = ecv_ChartType.Stacked) Then

            Select Case _ChartMode

                Case ecv_ChartMode.ActiveScenario, ecv_ChartMode.Scenario
                    p = _ChartCtrl.Series.Item(0).Points(iItem)

                Case ecv_ChartMode.AllByItem


                    p = _ChartCtrl.Series.Item(cp).Points(iItem)

                Case ecv_ChartMode.AllByScenario


                    p = _ChartCtrl.Series.Item(iItem).Points(cp)

            End Select
            annot = CreateAlertAnnot(p)
            annot.Tag = New Object() {alert, scenario}

            _AlertX.Add(annot)
        End If

        Return annot
    End Function


    ''' <summary>
    ''' Names the icon after the point's coordinates, so a point at X 2 and Y 40 gets "Alert:2,40".
    ''' Repeated activations then reuse one annotation instead of stacking icons. The image is
    ''' loaded into the chart's named images on first use and shared by every icon.
    ''' </summary>
    Private Function CreateAlertAnnot(ByVal dataPoint As DataVisualization.Charting.DataPoint) As DataVisualization.Charting.Annotation
        Dim imageName As String = "alert_image"
        Dim ia As New DataVisualization.Charting.ImageAnnotation
        Dim annotName As String = "Alert:" + dataPoint.XValue.ToString + "," + dataPoint.YValues(0).ToString
        Dim annot As DataVisualization.Charting.Annotation = _ChartCtrl.Annotations.FindByName(annotName)

        If (annot Is Nothing) Then
            _ChartCtrl.Annotations.Add(ia)
            ia.Name = annotName
        Else
            ia = CType(annot, DataVisualization.Charting.ImageAnnotation)

        End If
        If _ChartCtrl.Images.FindByName(imageName) Is Nothing Then
            _ChartCtrl.Images.Add(New DataVisualization.Charting.NamedImage(imageName, ResourceLoader.LoadBitmap("alert.png")))
            ia.Image = imageName
        Else
            ia.Image = imageName
        End If
        ia.Width = 8
        ia.Height = 8


        ia.AnchorDataPoint = dataPoint
        ia.AllowMoving = True
        ia.AllowSelecting = True
        ia.AllowTextEditing = False
        ia.SmartLabelStyle.Enabled = True
        ia.BackColor = Color.FromArgb(255, 255, 192)
        ia.BringToFront()
        Return ia
    End Function

    ''' <summary>
    ''' Adds red threshold lines to the chart model for an alert's range, then redraws everything
    ''' through ShowChart. A discrete range gives one line per choice; a continuous one gives lines
    ''' at its active bounds.
    ''' </summary>
    Private Sub AddAlertLine(ByVal alert As ICVAlert)
        Dim r As ICVRange = alert.Range

        If r.Type = ecv_RangeType.ChoiceNumber Then
            Dim drange As ICVDiscreteRange = CType(r, ICVDiscreteRange)
            For Each c As Integer In drange.Choices
                _Chart.NewLine(alert, alert.Name, System.Drawing.Color.Red, c)
            Next
        ElseIf r.Type = ecv_RangeType.Continuous Then
            Dim contrange As ICVContinuousRange = CType(r, ICVContinuousRange)
            If contrange.MinActive Then
                _Chart.NewLine(alert, alert.Name, System.Drawing.Color.Red, CType(contrange, ICVContinuousRange).Minimum)
            End If
            ' The maximum line is skipped when the maximum is only one increment above the
            ' minimum, unless the maximum is in range. For example, minimum 10, increment 5,
            ' maximum 15 without MaxInRange draws only the line at 10.
            If contrange.MaxActive AndAlso (contrange.Maximum <> (contrange.Minimum + contrange.Increment) OrElse contrange.MaxInRange) Then
                _Chart.NewLine(alert, alert.Name, System.Drawing.Color.Red, CType(contrange, ICVContinuousRange).Maximum)
            End If
        End If
        ShowChart()
    End Sub

    ''' <summary>
    ''' Draws or updates a dashed horizontal target line at y, anchored on the given point. The name
    ''' includes series, point and value, so a changed target creates a new annotation instead of
    ''' moving the old one. Returns False if anything throws, such as a point index beyond the
    ''' series.
    ''' </summary>
    Private Function AddTargetDashLineAnnot(ByVal iPoint As Integer, ByVal y As Double, ByVal iSeries As Integer, ByVal item As ICVChartItem, ByVal bPaintBefore As Boolean, ByVal annotx As Collections.ObjectModel.Collection(Of DataVisualization.Charting.Annotation)) As Boolean
        Try

            Dim a As DataVisualization.Charting.Annotation = _ChartCtrl.Annotations.FindByName("targetitem: " + iSeries.ToString() + ":" + iPoint.ToString + " " + y.ToString)

            Dim valAnnot As DataVisualization.Charting.HorizontalLineAnnotation = Nothing

            If _ChartCtrl.Annotations.Contains(a) Then

                If TypeOf a Is DataVisualization.Charting.HorizontalLineAnnotation Then

                    valAnnot = DirectCast(a, DataVisualization.Charting.HorizontalLineAnnotation)

                    valAnnot.AnchorDataPoint = _ChartCtrl.Series.Item(iSeries).Points.Item(iPoint)
                    valAnnot.AnchorY = y

                    valAnnot.Alignment = ContentAlignment.MiddleCenter
                    valAnnot.AnchorAlignment = ContentAlignment.MiddleCenter
                    valAnnot.ToolTip = item.Label + "\nItem Target: " + y.ToString

                    ' An existing line is narrower when several series share the X positions than
                    ' in single-scenario modes.
                    If _ChartMode = ecv_ChartMode.ActiveScenario Or _ChartMode = ecv_ChartMode.Scenario Then
                        valAnnot.Width = 0.5 'V4
                    Else
                        valAnnot.Width = 0.3 'v4
                    End If

                End If
            Else

                valAnnot = New DataVisualization.Charting.HorizontalLineAnnotation()
                valAnnot.LineColor = item.TargetColor
                valAnnot.Name = "targetitem: " + iSeries.ToString() + ":" + iPoint.ToString + " " + y.ToString
                valAnnot.LineDashStyle = DataVisualization.Charting.ChartDashStyle.Dash
                valAnnot.LineWidth = 2


                valAnnot.Alignment = ContentAlignment.MiddleCenter 'V4


                valAnnot.AnchorAlignment = ContentAlignment.MiddleCenter
                valAnnot.AnchorDataPoint = _ChartCtrl.Series.Item(iSeries).Points.Item(iPoint)
                valAnnot.AnchorY = y
                valAnnot.ToolTip = item.Label + "\nItem Target: " + y.ToString
                valAnnot.ClipToChartArea = _ChartCtrl.Name
                valAnnot.IsSizeAlwaysRelative = False
                valAnnot.Width = 0.3

                _ChartCtrl.Annotations.Add(valAnnot)
            End If
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Removes the marker points tagged PreVal=1 from every series, then their "Prev:" annotations.
    ''' The index is not advanced after a removal, so the next point is checked: for points a,
    ''' marker, b, removing index 1 leaves b at index 1.
    ''' </summary>
    Private Sub ClearPrevValues()

        _PrevValueX.Clear()
        For j As Integer = 0 To _ChartCtrl.Series.Count - 1
            Dim i As Integer = 0

            Dim count As Integer = _ChartCtrl.Series.Item(j).Points.Count
            While i < count

                ' Real points have no PreVal custom property, so their lookup never equals "1".
                Dim prevtag As String = _ChartCtrl.Series.Item(j).Points.Item(i).Item("PreVal")

                If prevtag = "1" Then
                    _ChartCtrl.Series.Item(j).Points.RemoveAt(i)
                    count = count - 1
                Else
                    i = i + 1
                End If
            End While
        Next

        ClearPrevTextAnnotations()

        _ChartCtrl.Refresh()

    End Sub


    ''' <summary>
    ''' Removes image annotations whose names begin with "Alert", which are the icons made by
    ''' CreateAlertAnnot.
    ''' </summary>
    Private Sub ClearAlertAnnotations()

        Dim i As Integer = _ChartCtrl.Annotations.Count
        Dim a As DataVisualization.Charting.Annotation
        Dim j As Integer = 0
        While j < i

            a = _ChartCtrl.Annotations.Item(j)
            If TypeOf a Is DataVisualization.Charting.ImageAnnotation Then
                If a.Name.StartsWith("Alert") Then
                    _ChartCtrl.Annotations.Remove(a)
                End If
                i = i - 1
            Else
                j = j + 1
            End If
        End While

    End Sub

    ''' <summary>
    ''' Removes every line annotation. HorizontalLineAnnotation derives from LineAnnotation, so this
    ''' also clears target dash lines until the next timer pass draws them again.
    ''' </summary>
    Private Sub ClearLineAnnotations()

        Dim i As Integer = _ChartCtrl.Annotations.Count
        Dim a As DataVisualization.Charting.Annotation
        Dim j As Integer = 0
        While j < i

            a = _ChartCtrl.Annotations.Item(j)
            If TypeOf a Is DataVisualization.Charting.LineAnnotation Then
                _ChartCtrl.Annotations.Remove(a)
                i = i - 1
            Else
                j = j + 1
            End If
        End While

    End Sub
    ''' <summary>
    ''' Removes all text annotations: hover labels and previous-value annotations alike.
    ''' </summary>
    Private Sub ClearTextAnnotations()

        Dim i As Integer = _ChartCtrl.Annotations.Count
        Dim a As DataVisualization.Charting.Annotation
        Dim j As Integer = 0
        While j < i

            a = _ChartCtrl.Annotations.Item(j)
            If TypeOf a Is DataVisualization.Charting.TextAnnotation Then
                _ChartCtrl.Annotations.Remove(a)
                i = i - 1
            Else
                j = j + 1
            End If
        End While

    End Sub

    ''' <summary>
    ''' Removes only the previous-value annotations, leaving hover labels in place.
    ''' </summary>
    Private Sub ClearPrevTextAnnotations()

        Dim i As Integer = _ChartCtrl.Annotations.Count
        Dim a As DataVisualization.Charting.Annotation

        Dim j As Integer = 0
        While j < i

            a = _ChartCtrl.Annotations.Item(j)
            If TypeOf a Is DataVisualization.Charting.TextAnnotation AndAlso a.Name.StartsWith("Prev:") Then
                _ChartCtrl.Annotations.Remove(a)
                i = i - 1
            Else
                j = j + 1
            End If
        End While

    End Sub

    ''' <summary>
    ''' Adds a marker point at each real point whose value changed from a nonzero stored value. The
    ''' marker has the same X and the stored value, drawn as a hatched outline for columns and dark
    ''' grey for points and lines. An invisible "Prev:series-point" annotation on it shows the
    ''' stored value and delta. A value that went from 40 to 55 gets a marker at 40 with delta 15.
    ''' Pie, doughnut and stacked charts lose their markers instead.
    ''' </summary>
    Private Sub ShowPrevValues()

        Dim iSeries As Integer
        Dim iPoint As Integer
        Dim prevVal As Double
        Dim curVal As Double
        Dim prevText As String
        Dim deltaText As String
        Dim list As New ArrayList(_Chart.Items)
        Dim item As ICVChartItem
        _PrevValueX.Clear()
        If _Chart.Type = ecv_ChartType.Doughnut Or _Chart.Type = ecv_ChartType.Pie Or _Chart.Type = ecv_ChartType.Stacked Then
            ClearPrevValues()
            Exit Sub
        End If

        Try

            For iSeries = 0 To (_ChartCtrl.Series.Count - 1)
                If Not _bSeriesIsScenario Then
                    item = list.Item(iSeries)
                End If
                ' Walks the stored count, not the current point count, so markers added here are
                ' never compared with themselves.
                For iPoint = 0 To (CType(_PrevValues.Item(iSeries), ArrayList).Count - 1)
                    If _bSeriesIsScenario Then
                        item = list.Item(iPoint)
                    End If
                    Try


                        curVal = _ChartCtrl.Series.Item(iSeries).Points.Item(iPoint).YValues(0)
                        prevVal = CDbl(CType(_PrevValues.Item(iSeries), ArrayList).Item(iPoint))

                        ' A stored value of zero never gets a marker, so a point rising from zero
                        ' shows none.
                        If Not (curVal = prevVal) And Not prevVal = 0 Then
                            If _ChartCtrl.Series.Item(iSeries).ChartType = DataVisualization.Charting.SeriesChartType.Column Or _
                            _ChartCtrl.Series.Item(iSeries).ChartType = DataVisualization.Charting.SeriesChartType.Point Or _
                            _ChartCtrl.Series.Item(iSeries).ChartType = DataVisualization.Charting.SeriesChartType.Line Then
                                'create Annotation on point
                                Dim x As Double = _ChartCtrl.Series.Item(iSeries).Points.Item(iPoint).XValue

                                Dim dp As New DataVisualization.Charting.DataPoint(x, prevVal)
                                If _ChartCtrl.Series.Item(iSeries).ChartType = DataVisualization.Charting.SeriesChartType.Column Then
                                    dp.BackHatchStyle = DataVisualization.Charting.ChartHatchStyle.LightUpwardDiagonal
                                    dp.BorderColor = System.Drawing.Color.DimGray
                                    dp.Color = System.Drawing.Color.Transparent
                                    dp.BackSecondaryColor = System.Drawing.Color.DimGray
                                Else
                                    dp.Color = Color.DarkGray
                                End If
                                ' This custom property is what ClearPrevValues looks for to tell
                                ' markers from real points.
                                dp.CustomProperties = "PreVal=1"
                                _ChartCtrl.Series.Item(iSeries).IsXValueIndexed = False

                                _ChartCtrl.Series.Item(iSeries).Points.Add(dp)

                                'find curtext
                                Try

                                    prevText = GUIHelper.MakeValueString(prevVal, item.Element)
                                    deltaText = GUIHelper.MakeValueString(curVal - prevVal, item.Element)

                                Catch ex As Exception
                                    prevText = "0"
                                    deltaText = "0"
                                End Try
                                Dim s As String = ""

                                ' When the formatted delta reads "0", only the target line is kept
                                ' in the tooltip.
                                If Not (deltaText = "0") Then
                                    'It's different, display!
                                    s = ResetChartTag("PREVIOUS", _ChartCtrl.Series.Item(iSeries).Points.Item(iPoint).Tag, "Prev Value: " + prevText.ToString + Environment.NewLine + "Delta: " + deltaText.ToString)

                                Else
                                    s = ResetChartTag("PREVIOUS", _ChartCtrl.Series.Item(iSeries).Points.Item(iPoint).Tag, "")
                                End If
                                Dim annotName As String = "Prev:" + iSeries.ToString + "-" + iPoint.ToString
                                Dim a As DataVisualization.Charting.Annotation = _ChartCtrl.Annotations.FindByName(annotName)
                                If _ChartCtrl.Annotations.Contains(a) Then
                                    a.AnchorDataPoint = dp

                                    a.ToolTip = s
                                Else
                                    Dim ta As New DataVisualization.Charting.TextAnnotation


                                    ta.ForeColor = Color.Transparent
                                    ta.AnchorDataPoint = dp
                                    ta.Text = annotName
                                    ta.Name = annotName
                                    ta.ToolTip = s
                                    ta.AnchorAlignment = Drawing.ContentAlignment.TopCenter
                                    ta.SmartLabelStyle.Enabled = False


                                    _ChartCtrl.Annotations.Add(ta)

                                End If
                            End If

                        End If
                    Catch ex As Exception
                        ' A failure on one point is reported, and the loop goes on with the next.
                        CVError.ShowError(Me, ex.Message, ex.StackTrace, MessageBoxIcon.Error)
                    End Try
                Next
            Next

            ' Restarts the timer so target lines are laid out again around the new markers.
            DisplayTimer.Start()
        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' For bar, point and line charts in any mode but None, with a scenario set, walks every series
    ''' and item position. It draws a dashed target line on column series where the item has a
    ''' target at or below the axis maximum. The mapping from indexes to items and scenarios follows
    ''' TargetString. Point tags are refreshed with target text afterwards.
    ''' </summary>
    Private Sub ShowTargetLines()
        'Targets set in ShowValues
        Dim item As ICVChartItem
        If Not _TargetLines Is Nothing Then
            _TargetLines.Clear()
        End If
        If Not _Chart Is Nothing Then
            If _Chart.Items.Count = 0 Then
                Exit Sub
            End If

            Select Case _Chart.Type


                Case ecv_ChartType.Bar, ecv_ChartType.Point, ecv_ChartType.Line

                    Dim doaddline As Boolean
                    Dim val As Double
                    Dim target As Double
                    Dim list As New ArrayList(_Chart.Items)
                    Dim col As Color = Color.Black
                    Dim ok As Boolean

                    Select Case _ChartMode
                        Case ecv_ChartMode.None
                            Return
                        Case ecv_ChartMode.ActiveScenario, ecv_ChartMode.AllByItem, ecv_ChartMode.AllByScenario, ecv_ChartMode.Scenario

                            If Not _Scenario Is Nothing Then

                                Dim sc As ICVScenario = _Scenario
                                For iseries As Integer = 0 To _ChartCtrl.Series.Count - 1


                                    If Not _bSeriesIsScenario Then
                                        item = list.Item(iseries)
                                    ElseIf (_ChartMode = ecv_ChartMode.AllByItem) Or (_ChartMode = ecv_ChartMode.AllByScenario) Then
                                        sc = Me.GetScenarioItem(iseries)
                                    End If

                                    For ipoint As Integer = 0 To list.Count - 1
                                        'New code for issue with changing target scenario
                                        If _bSeriesIsScenario Then
                                            item = list.Item(ipoint)
                                        ElseIf (_ChartMode = ecv_ChartMode.AllByItem) Or (_ChartMode = ecv_ChartMode.AllByScenario) Then
                                            sc = Me.GetScenarioItem(ipoint)
                                        End If

                                        'end new code
                                        If item.HasTarget Then
                                            doaddline = True


                                            val = item.Element.Value(sc).AsNumber
                                            target = item.Value(sc)

                                            ' A target above the visible maximum would be clipped,
                                            ' so it is not drawn.
                                            If target > _chartArea.AxisY.Maximum Then
                                                doaddline = False
                                            End If

                                            ' Point series never get target lines. Line series
                                            ' pass this check, but only Column series draw one
                                            ' below.
                                            If doaddline And Not _ChartCtrl.Series.Item(iseries).ChartType = DataVisualization.Charting.SeriesChartType.Point Then
                                                If (val > target) Then
                                                    ok = False
                                                    If item.SolidColor Then
                                                        col = item.Color
                                                    Else
                                                        col = Color.White
                                                    End If
                                                Else
                                                    ok = True
                                                    col = Color.White
                                                End If

                                                Select Case _ChartCtrl.Series.Item(iseries).ChartType
                                                    Case DataVisualization.Charting.SeriesChartType.Column
                                                        AddTargetDashLineAnnot(ipoint, target, iseries, item, ok, _TargetLines)
                                                    Case Else

                                                End Select
                                            End If
                                        End If
                                    Next
                                Next
                                SetTargetLineTags()

                            End If
                    End Select

            End Select

        End If
    End Sub
    ''' <summary>
    ''' Copies current Y values into _PrevValues[series][point]. If a change is recorded, only the
    ''' series and points showing the changed scenario or element are overwritten. For AllByItem
    ''' bars, a change to element E in scenario S stores only S's series and E's point. The first
    ''' series stored after a reset fixes originalPtCount, which later bounds the point loop so
    ''' markers are never stored. Min and max of stored values are returned by reference.
    ''' </summary>
    Private Sub StorePrevValues(ByRef min As Double, ByRef max As Double)
        Dim iSeries As Integer
        Dim iPoint As Integer
        Dim list As New ArrayList(_Chart.Items)
        Dim v As ArrayList
        min = 0
        max = 0
        Try

            For iSeries = 0 To _ChartCtrl.Series.Count - 1

                'v5 don't store values if neither the series or point change
                'look for series (chart item or scenario) that changed that's shown in the current view
                Dim bStoreSeries As Boolean = False
                ' Single-scenario modes have only the shown scenario's series. It is stored unless
                ' a different scenario changed.
                If _ChartMode = ecv_ChartMode.ActiveScenario OrElse _
                _ChartMode = ecv_ChartMode.Scenario Then
                    If _ChangedScenario Is Nothing OrElse _
                    _Scenario Is _ChangedScenario Then
                        bStoreSeries = True
                    End If
                ElseIf _ChartMode = ecv_ChartMode.AllByItem Then
                    ' In AllByItem pie and doughnut charts, series are items, so the changed
                    ' element decides.
                    If _Chart.Type = ecv_ChartType.Doughnut OrElse _
                    _Chart.Type = ecv_ChartType.Pie Then
                        Try
                            If list.Count > iSeries Then
                                Dim ci As ICVChartItem
                                ci = list.Item(iSeries)
                                If _ChangedElement Is Nothing OrElse _
                                ci.Element Is _ChangedElement Then
                                    bStoreSeries = True
                                End If
                            End If
                        Catch
                            'ok
                        End Try
                    Else
                        'scenarios are the series...
                        If _Scenarios.Count > iSeries Then
                            Dim s As ICVScenario = _Scenarios.Item(iSeries)
                            If _ChangedScenario Is Nothing OrElse _
                            s Is _ChangedScenario Then
                                bStoreSeries = True
                            End If
                        End If
                    End If

                ElseIf _ChartMode = ecv_ChartMode.AllByScenario Then

                    ' In AllByScenario pie and doughnut charts, series are scenarios, so the
                    ' changed scenario decides.
                    If _Chart.Type = ecv_ChartType.Doughnut OrElse _
                     _Chart.Type = ecv_ChartType.Pie Then
                        If _Scenarios.Count > iSeries Then
                            Dim s As ICVScenario = _Scenarios.Item(iSeries)
                            If _ChangedScenario Is Nothing OrElse _
                            s Is _ChangedScenario Then
                                bStoreSeries = True
                            End If
                        End If

                    Else
                        'items are the series...
                        If list.Count > iSeries Then
                            Dim ci As ICVChartItem
                            ci = list.Item(iSeries)
                            Try
                                If _ChangedElement Is Nothing OrElse _
                                      ci.Element Is _ChangedElement Then
                                    bStoreSeries = True
                                End If
                            Catch
                                'ok
                            End Try
                        End If
                    End If
                End If
                If bStoreSeries Then

                    ' Grows the outer list so this series index exists.
                    While _PrevValues.Count <= iSeries
                        _PrevValues.Add(New ArrayList)
                    End While

                    v = _PrevValues.Item(iSeries)

                    If originalPtCount = 0 Then
                        originalPtCount = _ChartCtrl.Series.Item(iSeries).Points.Count
                    End If
                    For iPoint = 0 To originalPtCount - 1
                        'V5 only add to previous value arraylist 
                        Dim bStorePoint As Boolean = False

                        ' Point-level test: in single modes points are items, so the changed
                        ' element decides.
                        If _ChartMode = ecv_ChartMode.ActiveScenario OrElse _
                        _ChartMode = ecv_ChartMode.Scenario Then
                            Dim ci As ICVChartItem
                            If list.Count > iPoint Then

                                ci = list.Item(iPoint)
                                Try
                                    If _ChangedElement Is Nothing OrElse _
                                    _ChangedElement Is ci.Element Then
                                        bStorePoint = True
                                    End If
                                Catch
                                    'ok
                                End Try

                            End If
                        ElseIf _ChartMode = ecv_ChartMode.AllByItem Then
                            If _Chart.Type = ecv_ChartType.Doughnut OrElse _
                            _Chart.Type = ecv_ChartType.Pie Then
                                If _Scenarios.Count > iPoint Then
                                    Dim s As ICVScenario = _Scenarios.Item(iPoint)

                                    If _ChangedScenario Is Nothing OrElse _
                                    _ChangedScenario Is s Then
                                        bStorePoint = True
                                    End If

                                End If
                            Else
                                If list.Count > iPoint Then

                                    Dim ci As ICVChartItem
                                    ci = list.Item(iPoint)

                                    Try
                                        If _ChangedElement Is Nothing OrElse _
                                        _ChangedElement Is ci.Element Then
                                            bStorePoint = True
                                        End If
                                    Catch
                                        'ok
                                    End Try
                                End If

                            End If
                        ElseIf _ChartMode = ecv_ChartMode.AllByScenario Then
                            If _Chart.Type = ecv_ChartType.Doughnut OrElse _
                            _Chart.Type = ecv_ChartType.Pie Then

                                If list.Count > iPoint Then
                                    Dim ci As ICVChartItem
                                    ci = list.Item(iPoint)
                                    Try
                                        If _ChangedElement Is Nothing OrElse _
                                        _ChangedElement Is ci.Element Then
                                            bStorePoint = True
                                        End If
                                    Catch
                                        'ok
                                    End Try
                                End If
                            Else

                                If _Scenarios.Count > iPoint Then
                                    Dim s As ICVScenario = _Scenarios.Item(iPoint)

                                    If _ChangedScenario Is Nothing OrElse _
                                    _ChangedScenario Is s Then
                                        bStorePoint = True
                                    End If

                                End If

                            End If
                        End If
                        If bStorePoint Then
                            ' Pads with zeros so a point stored before earlier ones still lands at
                            ' its index. ShowPrevValues treats a zero as no previous value.
                            While v.Count <= iPoint
                                v.Add(0)
                            End While

                            Dim d As Double = _ChartCtrl.Series.Item(iSeries).Points.Item(iPoint).YValues(0)
                            If d > max Then
                                max = d
                            End If
                            If d < min Then
                                min = d
                            End If
                            v.Item(iPoint) = d
                        End If
                    Next
                End If
            Next
        Catch ex As Exception
            CVError.ShowError(Me, New GuiException("Error storing previous values", ex, ecv_ErrorLevel.Critical))
        End Try
    End Sub

    ''' <summary>
    ''' Refreshes the tooltip of each existing "Prev:" annotation from current and stored values. A
    ''' stored value that cannot be read is taken as equal to the current one. When the formatted
    ''' delta is "0", the previous-value lines are cleared from the point's Tag instead.
    ''' </summary>
    Private Sub SetPrevValueTags()
        Dim iSeries As Integer
        Dim iPoint As Integer
        Dim prevText As String
        Dim deltaText As String
        Dim curVal As Double
        Dim prevVal As Double
        Try
            Dim list As New ArrayList(_Chart.Items)
            Dim item As ICVChartItem

            For iSeries = 0 To _ChartCtrl.Series.Count - 1
                If Not _bSeriesIsScenario Then
                    item = list.Item(iSeries)
                End If
                For iPoint = 0 To CType(_PrevValues.Item(iSeries), ArrayList).Count - 1
                    If _bSeriesIsScenario Then
                        item = list.Item(iPoint)
                    End If
                    curVal = _ChartCtrl.Series.Item(iSeries).Points.Item(iPoint).YValues(0)

                    Try
                        prevVal = CDbl(CType(_PrevValues.Item(iSeries), ArrayList).Item(iPoint))
                    Catch
                        prevVal = curVal
                    End Try

                    Try
                        prevText = GUIHelper.MakeValueString(prevVal, item.Element)
                        deltaText = GUIHelper.MakeValueString((curVal - prevVal), item.Element)
                    Catch ex As Exception
                        prevText = "0"
                        deltaText = "0"
                    End Try

                    'find annotation and set the tooltip
                    Dim annot As DataVisualization.Charting.Annotation = _ChartCtrl.Annotations.FindByName("Prev:" + iSeries.ToString() + "-" + iPoint.ToString())
                    If Not annot Is Nothing Then
                        If Not deltaText = "0" Then
                            'It's different, display!
                            annot.ToolTip = ResetChartTag("PREVIOUS", _ChartCtrl.Series.Item(iSeries).Points.Item(iPoint).Tag, "Prev Value: " + prevText + vbCrLf + "Delta: " + deltaText)
                        Else
                            _ChartCtrl.Series.Item(iSeries).Points.Item(iPoint).Tag = ResetChartTag("PREVIOUS", _ChartCtrl.Series.Item(iSeries).Points.Item(iPoint).Tag, "")
                        End If
                    End If
                Next
            Next
        Catch ex As Exception
            CVError.ShowError(Me, ResourceLoader.CreateString("err_CVChartControl_SetPrevValueTags", _Chart.Name), ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Writes "Target Value: ..." into each real point's Tag, or removes it when TargetString
    ''' returns "NONE", keeping any previous-value lines. Once a baseline exists, the point count is
    ''' capped at originalPtCount so marker points are skipped.
    ''' </summary>
    Private Sub SetTargetLineTags()
        Try
            If Not _Scenario Is Nothing Then
                If Not (_ChartMode = ecv_ChartMode.None) Then
                    Dim iSeries As Integer
                    Dim iPoint As Integer
                    Dim s As String
                    For iSeries = 0 To _ChartCtrl.Series.Count - 1
                        Dim count As Integer = _ChartCtrl.Series.Item(iSeries).Points.Count
                        If _PrevValues.Count > 0 And originalPtCount > 0 Then
                            count = originalPtCount
                        End If
                        For iPoint = 0 To count - 1
                            s = TargetString(iSeries, iPoint)
                            'Update point tag with change in target element
                            If s = "NONE" Then
                                _ChartCtrl.Series.Item(iSeries).Points.Item(iPoint).Tag = ResetChartTag("TARGET", _ChartCtrl.Series.Item(iSeries).Points.Item(iPoint).Tag, "")
                            Else
                                _ChartCtrl.Series.Item(iSeries).Points.Item(iPoint).Tag = ResetChartTag("TARGET", _ChartCtrl.Series.Item(iSeries).Points.Item(iPoint).Tag, "Target Value: " + s)
                            End If
                        Next iPoint

                    Next iSeries

                End If
            End If
        Catch ex As Exception
            CVError.ShowError(Me, ResourceLoader.CreateString("err_CVChartControl_SetTargetLineTags", _Chart.Name), ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' A point Tag holds CR LF separated lines: "Prev Value: ...", "Delta: ..." and "Target Value:
    ''' ...". This rebuilds the Tag with one kind replaced and the others kept. For a Tag with Prev
    ''' 5, Delta 2 and Target 9, TARGET with "Target Value: 10" keeps the first two lines and ends
    ''' with the new target. PREVIOUS with empty text leaves a CR LF followed by the Target line.
    ''' </summary>
    Private Function ResetChartTag(ByVal sType As String, ByVal oTag As Object, ByVal sText As String) As String

        Dim tag As String
        Dim l As ArrayList
        Dim newTag As String = ""
        Dim sPrevTag As String = ""
        Dim sDeltaTag As String = ""
        Dim sTarget As String = ""
        If (oTag Is Nothing) OrElse Trim(CStr(oTag)) = "" Then
            l = New ArrayList
        Else
            l = SplitTagString(CStr(oTag))
        End If
        For Each tag In l

            Select Case sType

                Case "TARGET"
                    ' The first five characters identify previous-value lines ("Prev ") and delta
                    ' lines ("Delta").
                    Select Case Microsoft.VisualBasic.Left(tag, 5)
                        Case "Prev "
                            sPrevTag = tag
                        Case "Delta"
                            sDeltaTag = tag
                    End Select
                Case "PREVIOUS"
                    Select Case Microsoft.VisualBasic.Left(tag, 12)
                        Case "Target Value"
                            sTarget = tag
                    End Select

            End Select
        Next tag

        Select Case sType

            Case "TARGET"
                If sPrevTag = "" AndAlso sDeltaTag = "" Then
                    newTag = sText
                ElseIf sPrevTag = "" Then
                    newTag = "Prev Value: " + vbCrLf + sDeltaTag + vbCrLf + sText

                ElseIf sDeltaTag = "" Then
                    newTag = sPrevTag + vbCrLf + "Delta: " + vbCrLf + sText

                Else
                    newTag = sPrevTag + vbCrLf + sDeltaTag + vbCrLf + sText
                End If
            Case "PREVIOUS"
                If sTarget = "" Then
                    newTag = sText
                Else
                    newTag = sText + vbCrLf + sTarget
                End If


        End Select
        Return newTag
    End Function
#End Region

#Region " Event Handlers "
    ''' <summary>
    ''' Text is rescaled immediately. Target lines wait for ResizeTimer, so a continuous drag
    ''' triggers one pass instead of one per size step.
    ''' </summary>
    Protected Overrides Sub OnSizeChanged(ByVal e As System.EventArgs)
        If Not _bIgnoreResize Then
            _iHeight = Me.Height
        End If
        MyBase.OnSizeChanged(e)
        If _bResizeText Then
            SizeText()
        End If
        If _bRedrawTargetLines Then
            ResizeTimer.Start()
        End If
    End Sub



    ''' <summary>
    ''' Clears the new-window state at the end of each click.
    ''' </summary>
    Private Sub _ChartCtrl_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _ChartCtrl.MouseUp

        _bNewWindow = False
        _NewForm = Nothing
    End Sub

    ''' <summary>
    ''' A right-click with interaction allowed hit-tests the chart. On a data point it turns the
    ''' series and point into an index in _Chart.Items, following the mode's layout. It then sets
    ''' which property items the menu shows and opens PointMenu. A right-click on no object raises
    ''' PointMouseDown. Every mouse down is passed on to the base control with coordinates offset by
    ''' the chart's position.
    ''' </summary>
    Private Sub _ChartCtrl_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _ChartCtrl.MouseDown

        _selChartElement = Nothing


        If Not _bNewWindow AndAlso ((e.Button = Windows.Forms.MouseButtons.Right) And _bAllowInteraction) Then

            Dim hit As DataVisualization.Charting.HitTestResult = _ChartCtrl.HitTest(e.X, e.Y)
            If Not hit Is Nothing And Not hit.Object Is Nothing Then
                If hit.ChartElementType = DataVisualization.Charting.ChartElementType.DataPoint Then

                    Me._iSeries = _ChartCtrl.Series.IndexOf(hit.Series)
                    Me._iPoint = hit.PointIndex
                    ' In AllByItem pie and doughnut charts, each item is its own series.
                    If _ChartMode = ecv_ChartMode.AllByItem Then
                        If _Chart.Type = ecv_ChartType.Doughnut OrElse _
                        _Chart.Type = ecv_ChartType.Pie Then
                            Me._iSelectedPoint = _iSeries
                            GoTo jmpend

                        End If
                    End If
                    ' In AllByScenario pie, doughnut and line charts, series are scenarios and
                    ' points are items. Other AllByScenario types have a series per item.
                    If (_ChartMode = ecv_ChartMode.AllByScenario) Then
                        Select Case _Chart.Type
                            'v4 vals add point index
                            Case ecv_ChartType.Pie, ecv_ChartType.Doughnut, ecv_ChartType.Line
                                Me._iSelectedPoint = _iPoint
                            Case Else
                                Me._iSelectedPoint = _iSeries
                        End Select
                    ElseIf _ChartMode = ecv_ChartMode.AllByItem Then
                        Me._iSelectedPoint = _iPoint
                    ElseIf _Chart.Type = ecv_ChartType.Stacked Then
                        Me._iSelectedPoint = _iSeries
                    Else
                        Me._iSelectedPoint = _iPoint
                    End If
                Else
                    ' Any other chart element, such as an axis or title, selects nothing, so the
                    ' menu shows only chart-level commands.
                    Me._iSelectedPoint = -1
                    Me._iSeries = -1
                    Me._iPoint = -1
                End If
jmpend:
                ' Show Assumptions is enabled from the flag ShowChart computed.
                If _bHasAssumptions Then
                    mnuShowAssumptions.Enabled = True
                Else
                    mnuShowAssumptions.Enabled = False
                End If

                mnuIndicatorProperties.Visible = False
                mnuAssumptionProperties.Visible = False
                If _iSelectedPoint >= 0 Then

                    If _Chart.Items.Count > 0 Then
                        Dim l As New ArrayList(_Chart.Items)
                        Dim i As ICVChartItem = l.Item(_iSelectedPoint)
                        Dim da As ICVElement = i.Element
                        If da.ComponentType = ecv_ComponentType.Assumption Then
                            mnuAssumptionProperties.Visible = True
                        ElseIf da.ComponentType = ecv_ComponentType.Indicator Then
                            mnuIndicatorProperties.Visible = True
                        End If
                    End If
                End If
                Me.PointMenu.Show(_ChartCtrl, New Point(e.X, e.Y))
            Else : RaiseEvent PointMouseDown(Me, e.Y)
            End If

        End If
        MyBase.OnMouseDown(New System.Windows.Forms.MouseEventArgs(e.Button, e.Clicks, e.X + _ChartCtrl.Left, e.Y + _ChartCtrl.Top, e.Delta))
    End Sub

    ''' <summary>
    ''' Double-clicking a selected alert icon opens the Alerts form and scrolls it to that alert and
    ''' scenario, taken from the icon's Tag.
    ''' </summary>
    Private Sub _ChartCtrl_DoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _ChartCtrl.MouseDoubleClick

        Dim count As Integer = _ChartCtrl.Annotations.Count
        Dim i As Integer = 0
        While i < count
            Dim dpa As DataVisualization.Charting.Annotation = _ChartCtrl.Annotations.Item(i)
            If (TypeOf dpa Is DataVisualization.Charting.ImageAnnotation) AndAlso dpa.Name.StartsWith("Alert") AndAlso dpa.IsSelected = True Then
                Dim a As ICVAlert = CType(CType(dpa.Tag, Object())(0), ICVAlert)
                Dim s As ICVScenario = CType(CType(dpa.Tag, Object())(1), ICVScenario)

                _FormsMgr.ShowForm(ecv_Form.Alerts, False)
                CType(_FormsMgr.GetForm(ecv_Form.Alerts), AlertListView).EnsureVisible(a, s)
            End If
            i += 1
        End While

    End Sub

    ''' <summary>
    ''' Opens a maximized window with a fresh control for the same chart. It copies a clone of the
    ''' previous values, the scenario, alert lists and mode. The mode is set last because its setter
    ''' triggers the redraw.
    ''' </summary>
    Private Sub mnuFullScreen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuFullScreen.Click

        Dim f As New CVChartWindow(_FormsMgr)
        Dim c As New CVChartControl(_Chart, _FormsMgr)
        c.PreviousValues = CType(Me.PreviousValues.Clone, ArrayList)
        c.Scenario = _Scenario
        c.Alerts = Me.Alerts
        c.InnactiveAlerts = Me.InnactiveAlerts
        c.ChartMode = _ChartMode
        ' Dividing by 1.15 undoes this control's 15% padding, so the copy pads to the same top.
        ' This is exact when the axis minimum is 0.
        c.ScaleYAxis(_chartArea.AxisY.Minimum, _chartArea.AxisY.Maximum / 1.15)
        f.WindowState = FormWindowState.Maximized
        f.ChartControl = c

        f.Show(_FormsMgr.AppWindow)

    End Sub
    Private Sub mnuProperties_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuProperties.Click
        ShowChartInfo()
    End Sub

    Private Sub mnuIndicatorProperties_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuIndicatorProperties.Click
        ShowProperties()
    End Sub

    Private Sub mnuAssumptionProperties_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAssumptionProperties.Click
        ShowProperties()
    End Sub

    Private Sub mnuShowAssumptions_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuShowAssumptions.Click
        Dim f As ViewAssumptions = CType(_FormsMgr.GetForm(ecv_Form.AssumptionControl), ViewAssumptions)
        Dim l As New ArrayList
        Dim ulist As ArrayList = Nothing
        Dim chitems As New ArrayList
        Dim clines As New ArrayList

        Dim items As New ArrayList(Chart.Items)


        Dim lines As New ArrayList(Chart.Lines)

        Try
            Dim item As ICVChartItem
            Dim line As ICVChartLine
            Dim de As ICVElement
            For Each item In items
                Try

                    If item.Element.ComponentType = ecv_ComponentType.Assumption Then
                        l.Add(item.Element)
                    End If
                    If Not (item.TargetElement Is Nothing) AndAlso item.TargetElement.ComponentType = ecv_ComponentType.Assumption Then
                        l.Add(item.TargetElement)
                    End If

                    l.AddRange(CType(item.Element.GetLinked(ecv_LinkType.Precedents, Nothing, ecv_ComponentType.Assumption, False), ICVComponentList).GetComponentList)

                Catch ex As Exception

                End Try
            Next
            For Each line In lines
                If Not line.Element Is Nothing Then
                    If Not line.Element Is Nothing Then
                        If line.Element.ComponentType = ecv_ComponentType.Assumption Then
                            l.Add(line.Element)
                        End If
                    End If
                End If
            Next

            Dim list As New ArrayList
            For Each de In l
                If Not list.Contains(de) Then
                    list.Add(de)
                End If
            Next

            f.Show(_FormsMgr.AppWindow)
            'list has the items in order they should show up
            If _ChartMode = ecv_ChartMode.ActiveScenario OrElse _ChartMode = ecv_ChartMode.Scenario Then
                f.ShowAssumptions(list, False, _Scenario)
            Else
                f.ShowAssumptions(list)
            End If
        Catch ex2 As Exception
            Dim ge As New GuiException("Error showing assumptions", ex2, ecv_ErrorLevel.Critical)
            CVError.ShowError(Me, ge)
        End Try
    End Sub

    ''' <summary>
    ''' Only the model flag and the check mark change here; labels follow on the next redraw.
    ''' </summary>
    Private Sub mnuShowValues_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuShowValues.Click
        If _Chart.ShowValues Then
            mnuShowValues.Checked = False
            _Chart.ShowValues = False
        Else
            mnuShowValues.Checked = True
            _Chart.ShowValues = True
        End If
    End Sub

    ''' <summary>
    ''' Toggles 3D on the main area immediately and in the model. Per-scenario or per-item pie areas
    ''' follow on the next redraw.
    ''' </summary>
    Private Sub mnu3D_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnu3D.Click
        If _Chart.Chart3D Then
            _chartArea.Area3DStyle.Enable3D = False
            mnu3D.Checked = False
            _Chart.Chart3D = False
        Else
            _chartArea.Area3DStyle.Enable3D = True
            mnu3D.Checked = True
            _Chart.Chart3D = True
        End If
    End Sub

    ''' <summary>
    ''' Flips the model flag and the current legend together, so the next rebuild keeps the same
    ''' state.
    ''' </summary>
    Private Sub mnuShowLegend_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuShowLegend.Click
        If _Chart.ShowLegend = True Then
            _Chart.ShowLegend = False
            mnuShowLegend.Checked = False
            _ChartCtrl.Legends.Item(0).Enabled = False
        Else
            mnuShowLegend.Checked = True
            _Chart.ShowLegend = True
            _ChartCtrl.Legends.Item(0).Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Asks for a file name and saves in the format matching its extension, falling back to BMP.
    ''' The extension test is case-sensitive, so a name ending in ".JPG" is saved as BMP.
    ''' </summary>
    Private Sub mnuSaveImage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSaveImage.Click
        Dim dlg As New SaveFileDialog
        Dim sFilename As String
        dlg.AddExtension = True
        dlg.DefaultExt = ".bmp"
        dlg.CheckPathExists = True
        dlg.FileName = StringMod.ValidateName(_Chart.Name) + ".bmp"
        dlg.Filter = "Bitmap Image (*.bmp)|*.bmp|JPEG Image (*.jpg;*.jpeg)|*.jpg;*.jpeg|GIF Image (*.gif)|*.gif"
        dlg.FilterIndex = 0
        dlg.OverwritePrompt = True
        dlg.ShowHelp = False
        dlg.Title = "Save Chart Image As..."
        dlg.ValidateNames = True
        If dlg.ShowDialog(_FormsMgr.AppWindow) = DialogResult.OK Then
            sFilename = dlg.FileName
            Try
                If (sFilename.EndsWith(".bmp")) Then
                    SaveImage(sFilename, Drawing.Imaging.ImageFormat.Bmp)
                ElseIf (sFilename.EndsWith(".jpg") OrElse sFilename.EndsWith(".jpeg")) Then
                    SaveImage(sFilename, Drawing.Imaging.ImageFormat.Jpeg)
                ElseIf (sFilename.EndsWith(".gif")) Then
                    SaveImage(sFilename, Drawing.Imaging.ImageFormat.Gif)
                Else
                    SaveImage(sFilename, Drawing.Imaging.ImageFormat.Bmp)
                End If
            Catch ex As Exception
                CVError.ShowError(Me, "Error saving chart image: " + ex.Message, ex.StackTrace, MessageBoxIcon.Error)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Drag events from the chart are re-raised on the user control with coordinates offset by the
    ''' chart's position, so handlers attached to this control receive them.
    ''' </summary>
    Private Sub _ChartCtrl_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles _ChartCtrl.DragDrop
        Dim args As New System.Windows.Forms.DragEventArgs(e.Data, e.KeyState, e.X + _ChartCtrl.Left, e.Y + _ChartCtrl.Top, e.AllowedEffect, e.Effect)
        MyBase.OnDragDrop(args)
    End Sub

    Private Sub _ChartCtrl_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles _ChartCtrl.DragEnter
        Dim args As New System.Windows.Forms.DragEventArgs(e.Data, e.KeyState, e.X + _ChartCtrl.Left, e.Y + _ChartCtrl.Top, e.AllowedEffect, e.Effect)
        MyBase.OnDragEnter(args)
        ' Copies back the effect chosen by the control's handlers, so the chart shows the matching
        ' drag cursor.
        e.Effect = args.Effect
    End Sub

    Private Sub _ChartCtrl_DragLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles _ChartCtrl.DragLeave
        MyBase.OnDragLeave(EventArgs.Empty)
    End Sub

    Private Sub _ChartCtrl_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles _ChartCtrl.DragOver
        Dim args As New System.Windows.Forms.DragEventArgs(e.Data, e.KeyState, e.X + _ChartCtrl.Left, e.Y + _ChartCtrl.Top, e.AllowedEffect, e.Effect)
        MyBase.OnDragOver(args)
        e.Effect = args.Effect
    End Sub

    ''' <summary>
    ''' One-shot, since it stops itself first. In a new chart window it draws the copied previous
    ''' values once and re-raises the copied alerts so this chart and the alert list fill in, then
    ''' leaves new-window mode. Otherwise it redraws target lines.
    ''' </summary>
    Private Sub DisplayTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DisplayTimer.Tick
        DisplayTimer.Stop()
        If NewChartWindow Then
            If Me.NewChartWindow Then
                ShowPrevValues()
                SetPrevValueTags()
            End If
            'For chart opened from list populate the alertsListview
            ' Lists still Nothing (the source control had no alert event yet) are not re-raised.
            If _ChartMode = ecv_ChartMode.ActiveScenario AndAlso Not Alerts Is Nothing Then
                Analysis.RaiseAlertsActivated(Alerts, InnactiveAlerts, Me.ActiveScenario) 'v5 active scenario instead of null scenario
            ElseIf (_ChartMode = ecv_ChartMode.Scenario) AndAlso Not Alerts Is Nothing Then
                If Not _Scenario Is Nothing Then
                    Analysis.RaiseAlertsActivated(Alerts, InnactiveAlerts, _Scenario)

                End If
            End If
            NewChartWindow = False
        Else


            ShowTargetLines()
            _ChartCtrl.Refresh()
        End If

    End Sub

    ''' <summary>
    ''' One-shot pass after resizing that places target lines against the new plot size.
    ''' </summary>
    Private Sub ResizeTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ResizeTimer.Tick
        ResizeTimer.Stop()
        ShowTargetLines()
        _ChartCtrl.Refresh()
    End Sub

    ''' <summary>
    ''' In ActiveScenario mode the chart follows the active map. A map name that is not a scenario
    ''' makes the lookup throw, which sets _bNewScenarioActive and leaves the current drawing in
    ''' place.
    ''' </summary>
    Private Sub _AnalysisEvents_ActiveMapChanged(ByVal sCurrentMapName As String, ByVal sLastMapName As String) Handles _Analysis.ActiveMapChanged
        Try
            If _ChartMode = ecv_ChartMode.ActiveScenario Then
                Try
                    _Scenario = Analysis.Scenarios.Item(sCurrentMapName)
                    _bNewScenarioActive = False
                    Me.ShowValues()
                Catch
                    _bNewScenarioActive = True
                End Try
            End If

        Catch ex As Exception
            CVMessageBox.Show(Me, ResourceLoader.LoadString("err_CVChartControl_AnalysisEvents_ActiveMapChanged"), _
                                   "Error", _
                                   MessageBoxButtons.OK, _
                                   MessageBoxIcon.Error, _
                                   MessageBoxDefaultButton.Button1, _
                                   Nothing, 400, False)

        End Try
    End Sub

    ''' <summary>
    ''' Drops every reference to the closed analysis. ShowValues returns early once _Chart is
    ''' Nothing.
    ''' </summary>
    Private Sub _AppMan_AnalysisClosed(ByVal sender As Object) Handles _Analysis.AnalysisClosed
        Try
            _Analysis = Nothing
            _NewForm = Nothing

            _Scenario = Nothing
            _ChangedScenario = Nothing
            _ChangedElement = Nothing
            _Chart = Nothing
            If Not _Elements Is Nothing Then
                _Elements.Clear()
                _Elements = Nothing
            End If
            _Scenarios.Clear()
        Catch ex As Exception
            CVMessageBox.Show(Me, ResourceLoader.LoadString("err_CVChartControl_AppMan_AnalysisClosed"), _
                                    "Error", _
                                    MessageBoxButtons.OK, _
                                    MessageBoxIcon.Error, _
                                    MessageBoxDefaultButton.Button1, _
                                    Nothing, 400, False)
        End Try

    End Sub
#End Region

#Region " ChartItemInfo class "
    ''' <summary>
    ''' Per-position display state. ItemColor is the colour assigned when the point was first drawn;
    ''' CurrentColor is what the point shows, possibly an alert colour. AlertAnnot is the icon
    ''' placed for an active alert.
    ''' </summary>
    Private Class ChartItemInfo
        Public ItemColor As System.Drawing.Color 'current color setting
        Public CurrentColor As System.Drawing.Color 'color should probably be set with alerts and targets
        Public Alerted As Boolean
        Public AlertAnnot As DataVisualization.Charting.Annotation

        Public Sub New(ByVal col As System.Drawing.Color)
            ItemColor = col
            CurrentColor = col
            Alerted = False
        End Sub
    End Class

#End Region

End Class
