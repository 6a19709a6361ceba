' Holds the time-phasing settings for one map layer in an analysis: the date range, how features
' are scheduled (one shared rate or one TimeScopeRate per scenario), how build order is chosen,
' where results are reported, and the ArcGIS animation tracks built for it. Layers, attributes,
' charts and categories are kept as IDs and resolved through the ICVAnalysis on every read, so the
' getters follow that analysis' current collections. The Get* functions return the per-scenario
' value when RatePerScenario is set and an entry exists, and the shared value otherwise.
' GenerateAnimation and RemoveAnimationTracks keep the animation extension's tracks in step with a
' scenario-to-track-name map, which Save and Load persist with all other settings in a
' string-keyed dictionary.
Imports RenmeLix.Analysis
Imports RenmeLix.BasicUI

''' <summary>
''' Construct with a TimeScopeSettings so that the analysis and the default date range exist before
''' Load, the lookups or any animation call, since all of those dereference _Analysis.
''' </summary>
Public Class TimeScopeLayer
    ''' <summary>
    ''' -1 means no host layer has been chosen yet; Layer passes the value unchanged to the analysis
    ''' layer lookup.
    ''' </summary>
    Private _iLayerID As Integer = -1
    ''' <summary>
    ''' Both dates are overwritten by the constructor from the settings' MinYear and MaxYear, so
    ''' these initial values only matter before construction finishes.
    ''' </summary>
    Private _StartDate As Double
    Private _EndDate As Double = 1
    Private _RateType As ecv_TSRateType
    Private _OrderType As ecv_TSOrderType
    Private _RatePerScenario As Boolean
    ''' <summary>
    ''' Shared rate whose meaning depends on RateType, as RateDescription shows: a build time for
    ''' All, a percent per year for Exponential, and features per year for Linear. It is also the
    ''' fallback value for GetBuildDate, GetExpRate and GetLinearRate.
    ''' </summary>
    Private _Rate As Double
    ''' <summary>
    ''' -1 until an order layer is set; OrderLayer resolves it the same way Layer resolves the host
    ''' ID.
    ''' </summary>
    Private _iOrderLayerID As Integer = -1
    Private _sOrderFieldName As String = ""
    Private _sOrderFormula As String = ""
    Private _iInitialFeatures As Integer = 10
    Private _bSymbology As Boolean = True
    Private _Analysis As ICVAnalysis
    Private _bSelected As Boolean
    Private _iExistingFeatures As Integer
    Private _sRateAskMsg As String = "Enter the build date for this feature."
    Private _sOrderAskMsg As String = "Enter the build phase for this feature."
    Private _ReportType As ecv_TimeScopeReportType
    ''' <summary>
    ''' Report targets are held by GUID and resolved through the analysis on each read; setting a
    ''' report property to Nothing stores Guid.Empty.
    ''' </summary>
    Private _ReportCategoryID As Guid
    Private _ReportTableID As Guid
    Private _ReportDateID As Guid
    Private _ReportValueID As Guid
    Private _ReportChartID As Guid
    Private _bReportChart As Boolean
    Private _ReportIndicator As String = ""
    Private _ReportInterval As Double = 1
    Private _bDeleteOldIndicators As Boolean
    Private _OldIndicatorName As String = ""
    ''' <summary>
    ''' Maps each scenario object to the name of the track built for it. Names are kept rather than
    ''' track objects, so tracks are found again through FindTrack, including after Load.
    ''' </summary>
    Private _animationTracks As Dictionary(Of ICVScenario, String)
    Private _generateAnimationRequested As Boolean
    Private _removeAnimationRequested As Boolean
    Private _createAttributeIndexes As Boolean
    ''' <summary>
    ''' SetRate and UpdateScenarioRates keep one entry per scenario; GetRate returns the first match
    ''' it finds.
    ''' </summary>
    Private _Rates As New List(Of TimeScopeRate)

    ''' <summary>
    ''' The date range is written to the fields directly, so the StartDate and EndDate clamps do not
    ''' run here.
    ''' </summary>
    Public Sub New(ByVal tsa As TimeScopeSettings)
        _Analysis = tsa.Analysis
        _animationTracks = New Dictionary(Of ICVScenario, String)
        _StartDate = tsa.MinYear
        _EndDate = tsa.MaxYear
        _createAttributeIndexes = True ' Create it true by default, otherwise its default value after a constructor Is False which Is actually set as True in the Design.
    End Sub

    ''' <summary>
    ''' Persisted by Save and Load; nothing in this class reads the flag to trigger
    ''' GenerateAnimation.
    ''' </summary>
    Public Property GenerateAnimationRequested() As Boolean
        Get
            Return _generateAnimationRequested
        End Get
        Set(ByVal Value As Boolean)
            _generateAnimationRequested = Value
        End Set
    End Property

    Public ReadOnly Property HasAnimation() As Boolean
        Get
            ' True as soon as any recorded track name is still found in the animation extension,
            ' so if those tracks were deleted elsewhere this returns False even though
            ' _animationTracks still lists the names.
            Dim animtrack As ESRI.ArcGIS.Animation.IAGAnimationTrack = Nothing
            Dim animtracks As ESRI.ArcGIS.Animation.IAGAnimationTracks = Nothing
            animtracks = FindAnimationExtension.AnimationTracks
            For Each tracknName As String In _animationTracks.Values
                animtracks.FindTrack(tracknName, animtrack)
                If Not animtrack Is Nothing Then
                    Return True
                End If
            Next
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Unlike GenerateAnimationRequested, this flag is neither written by Save nor read by Load.
    ''' </summary>
    Public Property RemoveAnimationRequested() As Boolean
        Get
            Return _removeAnimationRequested
        End Get
        Set(ByVal Value As Boolean)
            _removeAnimationRequested = Value
        End Set
    End Property

    ''' <summary>
    ''' Not Persisted
    ''' </summary>
    ''' <value>The selected state.</value>
    ''' <returns>The selection state.</returns>
    Public Property Selected() As Boolean
        Get
            Return _bSelected
        End Get
        Set(ByVal Value As Boolean)
            _bSelected = Value
        End Set
    End Property

    ''' <summary>
    ''' Replacing the analysis changes where every later layer, attribute, chart, category and
    ''' scenario lookup is resolved; the stored IDs and scenario references are not remapped.
    ''' </summary>
    Public Property Analysis() As ICVAnalysis
        Get
            Return _Analysis
        End Get
        Set(ByVal pAnalysis As ICVAnalysis)
            _Analysis = pAnalysis
        End Set
    End Property

    ''' <summary>
    ''' Integer key handed to Analysis.Layers.Item by Layer, whereas the report properties use GUID
    ''' keys.
    ''' </summary>
    Public Property ArcLayerID() As Integer
        Get
            Return _iLayerID
        End Get
        Set(ByVal iValue As Integer)
            _iLayerID = iValue
        End Set
    End Property

    Public Property StartDate() As Double
        Get
            Return _StartDate
        End Get

        Set(ByVal d As Double)
            ' Negative start dates are stored as 0, e.g. -5 becomes 0.
            If d < 0 Then d = 0
            _StartDate = d
        End Set
    End Property

    Public Property EndDate() As Double
        Get
            Return _EndDate
        End Get

        Set(ByVal d As Double)
            ' An end before the start is moved to one past it: with StartDate 2010, setting 2005
            ' stores 2011, while setting 2010 is kept. The check uses the current StartDate, so
            ' set StartDate first, as Load does.
            If d < StartDate Then d = StartDate + 1
            _EndDate = d
        End Set
    End Property

    Public Property RateType() As ecv_TSRateType
        Get
            Return _RateType
        End Get
        Set(ByVal Value As ecv_TSRateType)
            _RateType = Value
        End Set
    End Property

    Public Property OrderType() As ecv_TSOrderType
        Get
            Return _OrderType
        End Get
        Set(ByVal Value As ecv_TSOrderType)
            _OrderType = Value
        End Set
    End Property

    Public Property Rate() As Double
        Get
            Return _Rate
        End Get

        Set(ByVal d As Double)
            ' Zero or negative rates are stored as 1, e.g. -3 becomes 1.
            If d <= 0 Then d = 1
            _Rate = d
        End Set
    End Property

    Public ReadOnly Property ScenarioRates() As List(Of TimeScopeRate)
        Get
            ' Rates are reconciled with the analysis' scenarios on every read, and the live list
            ' is returned, so edits to it by the caller change this layer's rates directly.
            UpdateScenarioRates()
            Return _Rates
        End Get
    End Property

    Public Property RatePerScenario() As Boolean
        Get
            Return _RatePerScenario
        End Get
        Set(ByVal Value As Boolean)
            _RatePerScenario = Value
        End Set
    End Property

    Public Property RateAskMessage() As String
        Get
            Return _sRateAskMsg
        End Get
        Set(ByVal Value As String)
            _sRateAskMsg = Value
        End Set
    End Property

    Public Property OrderAskMessage() As String
        Get
            Return _sOrderAskMsg
        End Get
        Set(ByVal Value As String)
            _sOrderAskMsg = Value
        End Set
    End Property

    Public Property OrderLayerID() As Integer
        Get
            Return _iOrderLayerID
        End Get

        Set(ByVal i As Integer)
            _iOrderLayerID = i
        End Set
    End Property

    Public Property OrderFieldName() As String
        Get
            Return _sOrderFieldName
        End Get
        Set(ByVal Value As String)
            _sOrderFieldName = Value
        End Set
    End Property

    Public Property OrderFormula() As String
        Get
            Return _sOrderFormula
        End Get
        Set(ByVal value As String)
            _sOrderFormula = value
        End Set
    End Property

    Public Property InitialFeatures() As Integer
        Get
            Return _iInitialFeatures
        End Get

        Set(ByVal i As Integer)
            ' Negative counts are stored as 0.
            If i < 0 Then i = 0
            _iInitialFeatures = i
        End Set
    End Property

    Public Property ExistingFeatures() As Integer
        Get
            Return _iExistingFeatures
        End Get

        Set(ByVal i As Integer)
            ' Negative counts are stored as 0; Load writes the field directly and so skips this
            ' clamp.
            If 0 > i Then i = 0
            _iExistingFeatures = i
        End Set
    End Property

    Public ReadOnly Property Layer() As ICVLayer
        Get
            Return Me.Analysis.Layers.Item(ArcLayerID)
        End Get
    End Property

    Public ReadOnly Property LayerName() As String
        Get
            ' Layer performs a fresh lookup each time it is read, so this getter resolves the host
            ' layer twice.
            If Layer Is Nothing Then
                Return ""
            Else
                Return Layer.Name
            End If
        End Get
    End Property

    Public ReadOnly Property OrderLayer() As ICVLayer
        Get
            Return Me.Analysis.Layers.Item(OrderLayerID)
        End Get
    End Property

    Public ReadOnly Property RateDescription() As String
        Get
            Dim sDesc As String = Nothing

            ' With RatePerScenario set, the value differs by scenario, so only the kind of growth
            ' is named; otherwise the shared Rate is embedded, e.g. Linear with Rate 25 gives "25
            ' features per year" and Exponential with Rate 3 gives "3% growth per year". A
            ' RateType outside these four cases returns Nothing.
            Select Case RateType
                Case ecv_TSRateType.All
                    If RatePerScenario Then
                        sDesc = "All features built at the same time"
                    Else
                        sDesc = "All features built at time " & Rate.ToString()
                    End If

                Case ecv_TSRateType.Ask
                    sDesc = "Ask user for build date"

                Case ecv_TSRateType.Exponential
                    If RatePerScenario Then
                        sDesc = "Exponential growth"
                    Else
                        sDesc = Rate.ToString() & "% growth per year"
                    End If

                Case ecv_TSRateType.Linear
                    If RatePerScenario Then
                        sDesc = "Linear growth"
                    Else
                        sDesc = Rate.ToString() & " features per year"
                    End If
            End Select

            Return sDesc
        End Get
    End Property

    Public ReadOnly Property OrderDescription() As String
        Get
            Dim sDesc As String = Nothing
            Dim sLayerName As String = ""
            ' The order layer is resolved for every order type, including those whose text never
            ' shows it.
            If OrderLayer Is Nothing Then
                sLayerName = "Unknown Layer"
            Else
                sLayerName = OrderLayer.Name
            End If

            ' Reads the field rather than the OrderType property; an order type not listed here
            ' returns Nothing.
            Select Case _OrderType
                Case ecv_TSOrderType.Ask
                    sDesc = "Ask user for order"
                Case ecv_TSOrderType.PhasingAttr
                    sDesc = "Attribute '" & OrderFieldName & "' from host layer"
                Case ecv_TSOrderType.PhasingLayer
                    sDesc = "Attribute '" & OrderFieldName & "' from layer '" & _
                        sLayerName & "'"
                Case ecv_TSOrderType.Proximity
                    sDesc = "Proximity to layer '" & sLayerName & "'"
                Case ecv_TSOrderType.Random
                    sDesc = "Random order"
                Case ecv_TSOrderType.Custom
                    sDesc = "Custom formula"
            End Select

            Return sDesc
        End Get
    End Property

    Public Property ReportType() As ecv_TimeScopeReportType
        Get
            Return _ReportType
        End Get
        Set(ByVal Value As ecv_TimeScopeReportType)
            _ReportType = Value
        End Set
    End Property

    Public Property ReportIndicator() As String
        Get
            ' An empty stored name yields one built from the current layer name. Save writes the
            ' raw field, so this derived default is never persisted and follows later changes to
            ' the layer name.
            If _ReportIndicator = "" Then
                Return "TimeScope Built " & LayerName
            Else
                Return _ReportIndicator
            End If
        End Get
        Set(ByVal Value As String)
            _ReportIndicator = Value
        End Set
    End Property

    Public Property ReportInterval() As Double
        Get
            Return _ReportInterval
        End Get
        Set(ByVal Value As Double)
            _ReportInterval = Value
        End Set
    End Property

    Public Property ReportTable() As ICVLayer
        Get
            ' Resolved by GUID on every read, so the result follows the analysis' current layer
            ' collection.
            Return _Analysis.Layers.Item(_ReportTableID)
        End Get
        Set(ByVal layer As ICVLayer)
            If layer Is Nothing Then
                _ReportTableID = System.Guid.Empty
            Else
                _ReportTableID = layer.ID
            End If
        End Set
    End Property

    Public Property ReportDateField() As ICVAttribute
        Get
            ' The date and value fields are looked up inside whatever ReportTable currently
            ' returns, so changing the report table changes which table these attribute IDs are
            ' resolved against.
            Return ReportTable.Attributes.Item(_ReportDateID)
        End Get
        Set(ByVal attr As ICVAttribute)
            If attr Is Nothing Then
                _ReportDateID = System.Guid.Empty
            Else
                _ReportDateID = attr.ID
            End If
        End Set
    End Property

    Public Property ReportValueField() As ICVAttribute
        Get
            Return ReportTable.Attributes.Item(_ReportValueID)
        End Get
        Set(ByVal attr As ICVAttribute)
            If attr Is Nothing Then
                _ReportValueID = System.Guid.Empty
            Else
                _ReportValueID = attr.ID
            End If
        End Set
    End Property

    Public Property ReportCategory() As ICVCategory
        Get
            ' Resolved against the analysis' categories by the stored GUID on each read.
            Return _Analysis.Categories.Item(_ReportCategoryID)
        End Get
        Set(ByVal category As ICVCategory)
            If category Is Nothing Then
                _ReportCategoryID = System.Guid.Empty
            Else
                _ReportCategoryID = category.ID
            End If
        End Set
    End Property

    Public Property CreateReportChart() As Boolean
        Get
            Return _bReportChart
        End Get
        Set(ByVal Value As Boolean)
            _bReportChart = Value
        End Set
    End Property

    Public Property ReportChart() As ICVChart
        Get
            ' Resolved against the analysis' charts by the stored GUID on each read.
            Return _Analysis.Charts.Item(_ReportChartID)
        End Get
        Set(ByVal Chart As ICVChart)
            If Chart Is Nothing Then
                _ReportChartID = System.Guid.Empty
            Else
                _ReportChartID = Chart.ID
            End If
        End Set
    End Property

    Public Property DeleteOldIndicators() As Boolean
        Get
            Return _bDeleteOldIndicators
        End Get
        Set(ByVal Value As Boolean)
            _bDeleteOldIndicators = Value
        End Set
    End Property

    Public Property OldIndicatorName() As String
        Get
            Return _OldIndicatorName
        End Get
        Set(ByVal Value As String)
            _OldIndicatorName = Value
        End Set
    End Property

    Public Property CreateSymbology() As Boolean
        Get
            Return _bSymbology
        End Get
        Set(ByVal Value As Boolean)
            _bSymbology = Value
        End Set
    End Property

    Public Property AutomaticallyIndexAttributes() As Boolean
        Get
            Return _createAttributeIndexes
        End Get
        Set(ByVal value As Boolean)
            _createAttributeIndexes = value
        End Set
    End Property

    ''' <summary>
    ''' Rebuilds the animation from scratch: tracks previously created for this layer are removed by
    ''' their stored names, the name map is cleared, then one new track per current scenario is
    ''' added and recorded.
    ''' </summary>
    Public Sub GenerateAnimation()
        Dim replace As Boolean = False
        Dim animExt As ESRI.ArcGIS.Animation.IAnimationExtension = Nothing
        Dim animTrack As ESRI.ArcGIS.Animation.IAGAnimationTrack = Nothing
        Dim animTrackName As String = Nothing
        Dim animTracks As ESRI.ArcGIS.Animation.IAGAnimationTracks = Nothing
        Dim layer As ESRI.ArcGIS.Carto.ILayer = Nothing
        Dim ICVlayer As ICVLayer = Nothing
        Dim interval As Double = 0
        Dim animateCumulatively As Boolean = False
        Dim startField As String = Nothing
        Dim startFieldFormat As String = Nothing
        Dim intervalUnitsAsESRIUnit As Integer = 0
        Dim startTime As Double = 0
        Dim endTime As Double = 0

        animExt = FindAnimationExtension()
        animTracks = animExt.AnimationTracks
        ' FindTrack returns the match through its ByRef second argument.
        For Each trackName As String In _animationTracks.Values
            animTracks.FindTrack(trackName, animTrack)
            If Not animTrack Is Nothing Then
                animTracks.RemoveTrack(animTrack)
            End If
        Next
        _animationTracks.Clear()

        ' Each scenario gets its own track, attached to the ArcGIS layer the host layer supplies
        ' for that scenario's name.
        For Each scenario As ICVScenario In _Analysis.Scenarios
            startTime = _StartDate
            endTime = _EndDate
            interval = 1
            intervalUnitsAsESRIUnit = 0
            ' Every track reads each feature's build time from TS_BUILD_DATE and steps one unit at
            ' a time from StartDate to EndDate, showing features cumulatively so that built ones
            ' stay visible.
            startField = "TS_BUILD_DATE"
            startFieldFormat = ""
            replace = True
            animateCumulatively = True
            Dim track As ESRI.ArcGIS.Animation.IAGAnimationTrack = Nothing
            ICVlayer = Me.Layer
            ' E.g. host layer Parcels in scenario Base gives "TimeScope Parcels Base"; this name
            ' is what HasAnimation, RemoveAnimationTracks and Save later use.
            animTrackName = String.Format("TimeScope {0} {1}", ICVlayer.Name, scenario.Name)
            layer = ICVlayer.GetArcLayer(scenario.Name)
            ' Arguments bind by position: the ninth and tenth, both True, become the helper's
            ' animateCumulatively and bShowTimeText.
            track = CreateAGAnimTrackTimeLayer(layer, animTrackName, startTime, endTime, interval, intervalUnitsAsESRIUnit, startField, startFieldFormat, replace, animateCumulatively)
            animTracks.AddTrack(track)
            _animationTracks.Add(scenario, track.Name)
        Next

        ' The extension is notified once, after all removals and additions are complete.
        animExt.AnimationContentsModified()
    End Sub

    ''' <summary>
    ''' Builds a time-layer track with two keyframes: the first at track time 0 carries startTime
    ''' and the second at 1 carries endTime, each also carrying the interval and its units in
    ''' property slots 1 and 2. It then attaches the layer and sets the time window on it.
    ''' </summary>
    Private Function CreateAGAnimTrackTimeLayer(ByRef pLayer As ESRI.ArcGIS.Carto.ILayer, _
                                               ByVal animTrackName As String, _
                                               ByVal startTime As Double, _
                                               ByVal endTime As Double, _
                                               ByVal interval As Double, _
                                               ByVal intervalUnits As Long, _
                                               ByVal startField As String, _
                                               ByVal startFieldFormat As String, _
                                               ByVal animateCumulatively As Boolean, ByVal bShowTimeText As Boolean) As ESRI.ArcGIS.Animation.IAGAnimationTrack
        '-----------------------------------------------------------------------------------
        'it is up to the developer to define time calculations
        'the helper object provides a property sheet and generic implementation
        'of most of the calculations, so use it to save time
        Dim pTrack As ESRI.ArcGIS.Animation.IAGAnimationTrack = Nothing
        Dim pKeyFrame As ESRI.ArcGIS.Animation.IAGKeyframe = Nothing
        Dim timeWindow As ESRI.ArcGIS.Animation.ITimeWindow = Nothing
        Dim pAnimType As ESRI.ArcGIS.Animation.IAGAnimationType = Nothing

        pAnimType = New ESRI.ArcGIS.Animation.AnimationTypeTimeLayerClass()

        pKeyFrame = New ESRI.ArcGIS.Animation.TimeLayerKeyframeClass()
        pTrack = New ESRI.ArcGIS.Animation.AGAnimationTrackClass()
        Dim pKeyFrames As ESRI.ArcGIS.Animation.IAGAnimationTrackKeyframes = pTrack
        pTrack.AnimationType = pAnimType
        pTrack.Name = animTrackName 'Animation layer parameters
        pKeyFrames.InsertKeyframe(pKeyFrame, -1)
        pKeyFrame.TimeStamp = 0
        pKeyFrame.Name = animTrackName & " KeyFrame1" 'Keyframe 1
        pKeyFrame.set_PropertyValue(0, startTime)
        pKeyFrame.set_PropertyValue(1, interval)
        pKeyFrame.set_PropertyValue(2, intervalUnits)

        pKeyFrame = New ESRI.ArcGIS.Animation.TimeLayerKeyframeClass()
        pKeyFrames.InsertKeyframe(pKeyFrame, -1)
        pKeyFrame.TimeStamp = 1
        pKeyFrame.Name = animTrackName & " KeyFrame2" 'Keyframe 2
        pKeyFrame.set_PropertyValue(0, endTime)
        pKeyFrame.set_PropertyValue(1, interval)
        pKeyFrame.set_PropertyValue(2, intervalUnits)
        ' The time window below is requested for this track and the layer attached here.
        pTrack.AttachObject(pLayer) 'attach the FeatureLayer to the track

        '#######################################
        'this code may be replaced with a property sheet
        Dim pTimeAnimType As ESRI.ArcGIS.Animation.IAnimationTypeTimeLayer = pTrack.AnimationType
        pTimeAnimType.GetTimeWindow(pTrack, pLayer, timeWindow)
        ' The window names the attribute holding each feature's time, that attribute's format, and
        ' whether earlier features stay drawn.
        timeWindow.StartField = startField
        timeWindow.StartFieldFormat = startFieldFormat
        timeWindow.AnimateCumulatively = animateCumulatively
        Dim timeTrackExt As ESRI.ArcGIS.Animation.ITimeLayerTrackExtension = pTimeAnimType.GetTimeLayerTrackExtension(pTrack)
        timeTrackExt.ShowTrackTime = bShowTimeText

        Return pTrack
    End Function

    ''' <summary>
    ''' Finds the ArcGIS animation extension by its ProgID through the host application; the callers
    ''' use the result directly.
    ''' </summary>
    Private Function FindAnimationExtension() As ESRI.ArcGIS.Animation.IAnimationExtension
        Dim uid As ESRI.ArcGIS.esriSystem.UID = New ESRI.ArcGIS.esriSystem.UID
        uid.Value = "esriAnimation.AnimationExtension"
        Return CType(_Analysis.Application.Application.FindExtensionByCLSID(uid), ESRI.ArcGIS.Animation.IAnimationExtension)
    End Function

    ''' <summary>
    ''' Linear search that matches by object reference (Is), so a different instance representing
    ''' the same scenario does not match.
    ''' </summary>
    Public Function GetRate(ByVal scenario As ICVScenario) As TimeScopeRate
        Dim rate As TimeScopeRate

        For Each rate In _Rates
            If rate.Scenario Is scenario Then
                Return rate
            End If
        Next

        Return Nothing
    End Function

    Public Function GetAnimationTrackName(ByVal scenario As ICVScenario) As String
        If _animationTracks.ContainsKey(scenario) Then
            Return _animationTracks.Item(scenario)
        End If

        Return ""
    End Function

    Public Function GetBuildDate(ByVal scenario As ICVScenario) As Double
        Dim rate As TimeScopeRate = Nothing

        ' With RatePerScenario off, or with no entry for this scenario, the shared Rate is
        ' returned; e.g. a newly added scenario with no entry yet still gets Rate.
        If _RatePerScenario Then rate = GetRate(scenario)
        If rate Is Nothing Then
            Return _Rate
        Else
            Return rate.BuildDate
        End If
    End Function

    Public Function GetExpRate(ByVal scenario As ICVScenario) As Double
        Dim rate As TimeScopeRate = Nothing

        ' Falls back to the same shared Rate as GetBuildDate; RateType decides how that one value
        ' is read.
        If _RatePerScenario Then rate = GetRate(scenario)
        If rate Is Nothing Then
            Return _Rate
        Else
            Return rate.ExpRate
        End If
    End Function

    Public Function GetLinearRate(ByVal scenario As ICVScenario) As Double
        Dim rate As TimeScopeRate = Nothing

        ' Same fallback rule as GetExpRate, using the entry's linear rate.
        If _RatePerScenario Then rate = GetRate(scenario)
        If rate Is Nothing Then
            Return _Rate
        Else
            Return rate.LinRate
        End If
    End Function

    Public Function GetInitialFeatures(ByVal scenario As ICVScenario) As Integer
        Dim rate As TimeScopeRate = Nothing

        ' The fallback here is the shared InitialFeatures count rather than Rate.
        If _RatePerScenario Then rate = GetRate(scenario)
        If rate Is Nothing Then
            Return _iInitialFeatures
        Else
            Return rate.InitialFeatures
        End If
    End Function

    Public Function GetExistingFeatures(ByVal scenario As ICVScenario) As Integer
        Dim rate As TimeScopeRate = Nothing

        ' The fallback is the shared ExistingFeatures count.
        If _RatePerScenario Then rate = GetRate(scenario)
        If rate Is Nothing Then
            Return _iExistingFeatures
        Else
            Return rate.ExistingFeatures
        End If
    End Function

    Public Sub Load(ByVal settings As System.Collections.IDictionary)
        Dim value As String = Nothing
        Dim data As System.Collections.IDictionary = Nothing
        Dim rate As TimeScopeRate = Nothing
        Dim scenarioID As Guid = Nothing
        Dim scenario As ICVScenario = Nothing

        ' Each setting is applied only when its key is present, so absent keys keep the current
        ' values. StartYear, EndYear, Rate and InitialFeatures go through their setters and get
        ' their clamps; the report values, OrderFormula, ExistingFeatures and the later flags are
        ' written straight to fields.
        If Not (settings.Item("ArcLayerID") Is Nothing) Then ArcLayerID = Convert.ToInt32(settings.Item("ArcLayerID"))
        If Not (settings.Item("GenerateAnimationRequested") Is Nothing) Then GenerateAnimationRequested = Convert.ToBoolean(settings.Item("GenerateAnimationRequested"))
        If Not (settings.Item("StartYear") Is Nothing) Then StartDate = Convert.ToDouble(settings.Item("StartYear"))
        ' EndYear is read after StartYear so that the end clamp compares against the loaded start.
        If Not (settings.Item("EndYear") Is Nothing) Then EndDate = Convert.ToDouble(settings.Item("EndYear"))
        ' Save writes the enum as an Int32; DirectCast unboxes it back to the enum type here.
        If Not (settings.Item("RateType") Is Nothing) Then RateType = DirectCast(settings.Item("RateType"), ecv_TSRateType)
        If Not (settings.Item("OrderType") Is Nothing) Then OrderType = DirectCast(settings.Item("OrderType"), ecv_TSOrderType)
        If Not (settings.Item("Rate") Is Nothing) Then Me.Rate = Convert.ToDouble(settings.Item("Rate"))
        If Not (settings.Item("OrderLayerID") Is Nothing) Then OrderLayerID = Convert.ToInt32(settings.Item("OrderLayerID"))
        If Not (settings.Item("OrderFieldName") Is Nothing) Then OrderFieldName = Convert.ToString(settings.Item("OrderFieldName"))
        If Not (settings.Item("InitialFeatures") Is Nothing) Then InitialFeatures = Convert.ToInt32(settings.Item("InitialFeatures"))
        If Not (settings.Item("CreateSymbology") Is Nothing) Then CreateSymbology = Convert.ToBoolean(settings.Item("CreateSymbology"))
        If Not (settings.Item("RateAskMessage") Is Nothing) Then RateAskMessage = Convert.ToString(settings.Item("RateAskMessage"))
        If Not (settings.Item("OrderAskMessage") Is Nothing) Then OrderAskMessage = Convert.ToString(settings.Item("OrderAskMessage"))
        If Not (settings.Item("ReportType") Is Nothing) Then _ReportType = DirectCast(settings.Item("ReportType"), ecv_TimeScopeReportType)
        If Not (settings.Item("ReportIndicator") Is Nothing) Then _ReportIndicator = Convert.ToString(settings.Item("ReportIndicator"))
        ' GUIDs are stored as strings; New Guid throws FormatException on a malformed string.
        If Not (settings.Item("ReportTable") Is Nothing) Then _ReportTableID = New Guid(Convert.ToString(settings.Item("ReportTable")))
        If Not (settings.Item("ReportDateField") Is Nothing) Then _ReportDateID = New Guid(Convert.ToString(settings.Item("ReportDateField")))
        If Not (settings.Item("ReportValueField") Is Nothing) Then _ReportValueID = New Guid(Convert.ToString(settings.Item("ReportValueField")))
        If Not (settings.Item("ReportInterval") Is Nothing) Then _ReportInterval = Convert.ToDouble(settings.Item("ReportInterval"))
        If Not (settings.Item("ReportChart") Is Nothing) Then _ReportChartID = New Guid(Convert.ToString(settings.Item("ReportChart")))
        If Not (settings.Item("CreateReportChart") Is Nothing) Then _bReportChart = Convert.ToBoolean(settings.Item("CreateReportChart"))
        If Not (settings.Item("ReportCategory") Is Nothing) Then _ReportCategoryID = New Guid(Convert.ToString(settings.Item("ReportCategory")))
        If Not (settings.Item("OrderFormula") Is Nothing) Then _sOrderFormula = Convert.ToString(settings.Item("OrderFormula"))
        If Not (settings.Item("ExistingFeatures") Is Nothing) Then _iExistingFeatures = Convert.ToInt32(settings.Item("ExistingFeatures"))
        If Not (settings.Item("RatePerScenario") Is Nothing) Then _RatePerScenario = Convert.ToBoolean(settings.Item("RatePerScenario"))
        If Not (settings.Item("AutomaticallyIndexAttributes") Is Nothing) Then _createAttributeIndexes = Convert.ToBoolean(settings.Item("AutomaticallyIndexAttributes"))

        ' load the rate for each scenario
        If Not (settings.Item("Rates") Is Nothing) Then
            ' Keys are scenario GUID strings, and rates whose scenario is no longer in the
            ' analysis are skipped. Entries are appended to _Rates, which is not cleared here,
            ' unlike the track map below.
            Dim rates As System.Collections.IDictionary = settings.Item("Rates")

            For Each key As String In rates.Keys
                scenarioID = New Guid(key)
                scenario = _Analysis.Scenarios.Item(scenarioID)
                If Not scenario Is Nothing Then
                    rate = New TimeScopeRate
                    rate.Scenario = scenario
                    ' The nested dictionary is the one TimeScopeRate.Save filled when the layer
                    ' was saved.
                    rate.Load(rates(key))
                    _Rates.Add(rate)
                End If
            Next
        End If

        ' Load the animation tracks for each scenario
        If Not (settings.Item("AnimationTracks") Is Nothing) Then
            ' Names for scenarios no longer in the analysis are dropped; whether each named track
            ' still exists is only checked later, by HasAnimation or the removal code.
            data = settings.Item("AnimationTracks")

            ' clear out any pre-existing animtrack info
            _animationTracks.Clear()

            For Each key As String In data.Keys
                scenarioID = New Guid(key)
                scenario = _Analysis.Scenarios.Item(scenarioID)
                If Not (scenario Is Nothing) Then
                    value = Convert.ToString(data.Item(key))
                    _animationTracks.Add(scenario, value)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Deletes every recorded track still present in the extension, notifies it, then forgets all
    ''' names, so HasAnimation returns False afterwards.
    ''' </summary>
    Public Sub RemoveAnimationTracks()
        Dim animExt As ESRI.ArcGIS.Animation.IAnimationExtension = Nothing
        Dim animTrack As ESRI.ArcGIS.Animation.IAGAnimationTrack = Nothing
        Dim animTracks As ESRI.ArcGIS.Animation.IAGAnimationTracks = Nothing

        animExt = FindAnimationExtension()
        animTracks = animExt.AnimationTracks
        For Each trackName As String In _animationTracks.Values
            animTracks.FindTrack(trackName, animTrack)
            If Not animTrack Is Nothing Then
                animTracks.RemoveTrack(animTrack)
            End If
        Next
        animExt.AnimationContentsModified()
        _animationTracks.Clear()
    End Sub

    ''' <summary>
    ''' Writes every persisted setting under the keys Load reads, with enums as Int32 and object
    ''' links as GUID strings; Selected and RemoveAnimationRequested are not written.
    ''' </summary>
    Public Sub Save(ByVal settings As System.Collections.IDictionary)
        Dim animTracks As System.Collections.Hashtable = Nothing
        Dim rates As System.Collections.IDictionary = Nothing
        Dim rateSettings As System.Collections.IDictionary = Nothing

        settings("ArcLayerID") = ArcLayerID
        settings("GenerateAnimationRequested") = GenerateAnimationRequested
        settings("StartYear") = StartDate
        settings("EndYear") = EndDate
        settings("RateType") = Convert.ToInt32(RateType)
        settings("OrderType") = Convert.ToInt32(OrderType)
        settings("Rate") = Rate
        settings("OrderLayerID") = OrderLayerID
        settings("OrderFieldName") = OrderFieldName
        settings("OrderFormula") = _sOrderFormula
        settings("InitialFeatures") = InitialFeatures
        settings("ExistingFeatures") = ExistingFeatures
        settings("CreateSymbology") = CreateSymbology
        settings("RateAskMessage") = RateAskMessage
        settings("OrderAskMessage") = OrderAskMessage
        settings.Item("ReportType") = Convert.ToInt32(_ReportType)
        settings.Item("ReportIndicator") = _ReportIndicator
        settings.Item("ReportTable") = _ReportTableID.ToString
        settings.Item("ReportDateField") = _ReportDateID.ToString
        settings.Item("ReportValueField") = _ReportValueID.ToString
        settings.Item("ReportInterval") = _ReportInterval
        settings.Item("ReportChart") = _ReportChartID.ToString
        settings.Item("CreateReportChart") = _bReportChart
        settings.Item("ReportCategory") = _ReportCategoryID.ToString
        settings.Item("RatePerScenario") = _RatePerScenario
        settings.Item("AutomaticallyIndexAttributes") = _createAttributeIndexes

        'save the rate for each scenario
        rates = New System.Collections.Hashtable
        ' Each rate goes into its own nested table keyed by its scenario's GUID string, matching
        ' the Rates branch of Load.
        For Each strate As TimeScopeRate In _Rates
            rateSettings = New System.Collections.Hashtable
            strate.Save(rateSettings)
            rates.Item(strate.Scenario.ID.ToString) = rateSettings
        Next
        settings.Item("Rates") = rates

        'save animation track names for each scenario
        animTracks = New System.Collections.Hashtable
        ' Scenario objects are written as their ID strings; Load maps them back through the
        ' analysis and drops any that are gone.
        For Each scenario As ICVScenario In _animationTracks.Keys
            animTracks.Add(scenario.ID.ToString, _animationTracks.Item(scenario))
        Next
        settings.Item("AnimationTracks") = animTracks
    End Sub

    ''' <summary>
    ''' Replaces any existing entry for the scenario so that GetRate finds only the new one. What is
    ''' stored is the result of Clone with its Scenario set to the given scenario, whatever scenario
    ''' the passed rate carried.
    ''' </summary>
    Public Sub SetRate(ByVal scenario As ICVScenario, ByVal rate As TimeScopeRate)
        Dim current As TimeScopeRate = Nothing

        current = GetRate(scenario)
        If Not current Is Nothing Then
            _Rates.Remove(current)
        End If

        rate = rate.Clone()
        rate.Scenario = scenario
        _Rates.Add(rate)
    End Sub

    ''' <summary>
    ''' Makes _Rates match the analysis' scenarios: entries for removed scenarios are dropped, and
    ''' each scenario without an entry gets a new one. Removals are collected first because removing
    ''' from a List while a For Each runs over it throws InvalidOperationException.
    ''' </summary>
    Private Sub UpdateScenarioRates()
        Dim rate As TimeScopeRate = Nothing
        Dim toRemove As New List(Of TimeScopeRate)

        For Each rate In _Rates
            If Not _Analysis.Scenarios.Contains(rate.Scenario) Then
                toRemove.Add(rate)
            End If
        Next

        For Each rate In toRemove
            _Rates.Remove(rate)
        Next

        For Each scenario As ICVScenario In _Analysis.Scenarios
            rate = GetRate(scenario)
            If rate Is Nothing Then
                ' New scenarios get TimeScopeRate's own defaults, not the layer's shared Rate or
                ' feature counts.
                rate = New TimeScopeRate
                rate.Scenario = scenario
                _Rates.Add(rate)
            End If
        Next
    End Sub

End Class
