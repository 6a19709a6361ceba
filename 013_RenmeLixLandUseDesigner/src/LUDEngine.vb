Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Text
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Imports ESRI.ArcGIS.ADF
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Display

Imports RenmeLix.Analysis
Imports RenmeLix.AnalysisUI
Imports RenmeLix.BasicUI
Imports RenmeLix.ProgressMonitor
Imports RenmeLix.Sketch
Imports RenmeLix.Utility

''' <summary>
''' Runs the land-use model for one layer or for several. Each pass rebuilds the LUD parameter
''' attributes, the derived totals, the summary indicators, the charts and the sketch styles of
''' _currentLayer, and then writes model values into the features of the base scenario.
''' </summary>
Public Class LUDEngine
#Region " Private Member Declarations "
    Private _analysis As ICVAnalysis
    Private _currentLayer As ICVLayer ' the layer that the Engine is currently processing.
    Private _formsManager As ICVFormsManager
    Private _luLayerList As LandUseLayerList ' all land use layers within the analysis.
    ''' <summary>
    ''' Layer attribute alerts are keyed "layer:name" and indicator alerts by bare name.
    ''' </summary>
    Private _alerts As Hashtable = New Hashtable() ' stores CVAlerts associated with a current element.
    ''' <summary>
    ''' Holds ICVAttribute objects and is emptied at the start of each layer's pass.
    ''' </summary>
    Private _attributesQueue As ArrayList = New ArrayList() ' the schedule of attributes to be processed.
    Private _chartsQueue As ArrayList = New ArrayList() ' the schedule of charts to be processed.
    Private _indicatorsQueue As ArrayList = New ArrayList() ' the schedule of indicators to be processed.
    ''' <summary>
    ''' Empty means the map units have not been resolved yet.
    ''' </summary>
    Private _mapAreaUnits As String = ""
    Private _processData As ProcessData = New ProcessData() ' stores the CVAttribute and CVIndicator items that make up LUD.
    Private _processElements As List(Of ICVElement) = New List(Of ICVElement) ' the schedule of attributes or indicators to be processed.
#End Region

#Region " Constants "
    '''  LUD-specific fields
    Public Const _sLANDUSENAME As String = "LU Land Use Name" ' a Land Use Designer field on the layer (input by the user and referenced by the formulas).

    '''  LUD-specific parameters mapped to the LUD tables
    Private _PARAM_USAGE_MODE As AttributeParams = New AttributeParams( _
        LUDResourceLoader.LoadString("str_PARAM_UsageMode"), ecv_ValueType.Number, _
        "", "Land-Use Designer", "Usage Mode", 0)
    Private _PARAM_DYNAMIC_AREA As AttributeParams = New AttributeParams( _
        LUDResourceLoader.LoadString("str_PARAM_DynamicArea"), ecv_ValueType.Number, _
        "", "Land-Use Designer", "Dynamic Area", 0)
    ''' <summary>
    ''' Built in the constructor, because its units depend on the layer's model properties.
    ''' </summary>
    Private _PARAM_TOTALCOMMERCIALAREA As AttributeParams
    Private _PARAM_CALCCA As AttributeParams = New AttributeParams( _
        LUDResourceLoader.LoadString("str_PARAM_ExistingCA"), ecv_ValueType.Number, _
        "", LUDResourceLoader.LoadString("str_LUDCategory"), LUDResourceLoader.LoadString("str_CALCCA_Description"), 0)
    Private _PARAM_CALCDU As AttributeParams = New AttributeParams( _
        LUDResourceLoader.LoadString("str_PARAM_ExistingDU"), ecv_ValueType.Number, _
        "dwelling units", LUDResourceLoader.LoadString("str_LUDCategory"), LUDResourceLoader.LoadString("str_CALCDU_Description"), 0)
    Private _PARAM_CALCEE As AttributeParams = New AttributeParams( _
        LUDResourceLoader.LoadString("str_PARAM_ExistingEE"), ecv_ValueType.Number, _
        "employees", LUDResourceLoader.LoadString("str_LUDCategory"), LUDResourceLoader.LoadString("str_CALCEE_Description"), 0)
    Private _PARAM_EXISTINGCA As AttributeParams = New AttributeParams( _
        LUDResourceLoader.LoadString("str_PARAM_ExistingCA"), ecv_ValueType.Number, _
        "", LUDResourceLoader.LoadString("str_LUDCategory"), LUDResourceLoader.LoadString("str_EXISTINGCA_Description"), 0)
    Private _PARAM_EXISTINGDU As AttributeParams = New AttributeParams( _
        LUDResourceLoader.LoadString("str_PARAM_ExistingDU"), ecv_ValueType.Number, _
        "dwelling units", LUDResourceLoader.LoadString("str_LUDCategory"), LUDResourceLoader.LoadString("str_EXISTINGDU_Description"), 0)
    Private _PARAM_EXISTINGEE As AttributeParams = New AttributeParams( _
       LUDResourceLoader.LoadString("str_PARAM_ExistingEE"), ecv_ValueType.Number, _
       "employees", LUDResourceLoader.LoadString("str_LUDCategory"), LUDResourceLoader.LoadString("str_EXISTINGEE_Description"), 0)
    Private _PARAM_TOTALDWELLINGUNITS As AttributeParams = New AttributeParams( _
        LUDResourceLoader.LoadString("str_PARAM_TotalDU"), ecv_ValueType.Number, _
        "dwelling units", LUDResourceLoader.LoadString("str_LUDCategory"), LUDResourceLoader.LoadString("str_TOTALDWELLINGUNITS_Description"), 0)
    Private _PARAM_TOTALEMPLOYEES As AttributeParams = New AttributeParams( _
        LUDResourceLoader.LoadString("str_PARAM_TotalEE"), ecv_ValueType.Number, _
        "employees", LUDResourceLoader.LoadString("str_LUDCategory"), LUDResourceLoader.LoadString("str_TOTALEMPLOYEES_Description"), 0)
    Private _PARAM_MODELDWELLINGUNITS_COUNT As AttributeParams = New AttributeParams( _
       LUDResourceLoader.LoadString("str_PARAM_ModelDUCount"), ecv_ValueType.Number, _
       "dwelling units", LUDResourceLoader.LoadString("str_LUDCategory"), LUDResourceLoader.LoadString("str_MODELDWELLINGUNITSCOUNT_Description"), 0)
    Private _PARAM_MODELDWELLINGUNITS_DENSITY As AttributeParams = New AttributeParams( _
       LUDResourceLoader.LoadString("str_PARAM_ModelDUDensity"), ecv_ValueType.Number, _
       "dwelling units per area", LUDResourceLoader.LoadString("str_LUDCategory"), LUDResourceLoader.LoadString("str_MODELDWELLINGUNITSDENSITY_Description"), 0)
    Private _PARAM_MODELFAR As AttributeParams = New AttributeParams( _
        LUDResourceLoader.LoadString("str_PARAM_ModelFAR"), ecv_ValueType.Number, _
        "", LUDResourceLoader.LoadString("str_LUDCategory"), LUDResourceLoader.LoadString("str_MODELCOMMERCIALAREA_Description"), 2)
    Private _PARAM_MODEL_FA_COUNT As AttributeParams = New AttributeParams( _
         LUDResourceLoader.LoadString("str_PARAM_ModelFACount"), ecv_ValueType.Number, _
         "", LUDResourceLoader.LoadString("str_LUDCategory"), LUDResourceLoader.LoadString("str_MODELCOMMERCIALAREA_Description"), 2)
    Private _PARAM_MODELEECOUNT As AttributeParams = New AttributeParams( _
        LUDResourceLoader.LoadString("str_PARAM_ModelEECount"), ecv_ValueType.Number, _
        "employees", LUDResourceLoader.LoadString("str_LUDCategory"), LUDResourceLoader.LoadString("str_MODELEMPLOYEES_Description"), 0)
    Private _PARAM_MODELEEDENSITY As AttributeParams = New AttributeParams( _
        LUDResourceLoader.LoadString("str_PARAM_ModelEEDensity"), ecv_ValueType.Number, _
        "employees", LUDResourceLoader.LoadString("str_LUDCategory"), LUDResourceLoader.LoadString("str_MODELEMPLOYEES_Description"), 0)
#End Region

#Region " Public Methods "
    ''' <summary>
    ''' Launches the LUDEngine Class with General Analysis components.
    ''' </summary>
    ''' <param name="FormsManager">CVFormsManager Object.</param>
    ''' <param name="aLULayerList">Array of Land Use layers.</param>
    Public Sub New(ByVal FormsManager As ICVFormsManager, ByVal aLULayerList As LandUseLayerList)
        Me.New(FormsManager, aLULayerList, Nothing)
    End Sub
    ''' <summary>
    ''' Launches the LUDEngine Class with Layer specific components.
    ''' </summary>
    ''' <param name="FormsManager">CVFormsManager Object.</param>
    ''' <param name="aLULayerList">Array of Land Use layers.</param>
    ''' <param name="aLayer">CVLayer.</param>
    Public Sub New(ByVal FormsManager As ICVFormsManager, ByVal aLULayerList As LandUseLayerList, ByVal aLayer As ICVLayer)
        _formsManager = FormsManager
        _analysis = _formsManager.Analysis
        _luLayerList = aLULayerList
        _currentLayer = aLayer

        ' The commercial-retail template sets the units of the total commercial area. Without it
        ' the map's area units are used.
        Dim props As LUDModelProperties = _luLayerList.GetLandUseLayer(_currentLayer).LUDModelPropList.GetLUDModelProperties(LUDDataManager._sTEMPLATE_COMMERCIALRETAIL, _currentLayer)
        If props IsNot Nothing AndAlso props.CommArea_Units IsNot Nothing Then
            _PARAM_TOTALCOMMERCIALAREA = New AttributeParams(LUDResourceLoader.LoadString("str_PARAM_TotalCA"), ecv_ValueType.Number, props.CommArea_Units.PluralName, LUDResourceLoader.LoadString("str_LUDCategory"), LUDResourceLoader.LoadString("str_TOTALCOMMERCIALAREA_Description"), 0)
        Else
            _PARAM_TOTALCOMMERCIALAREA = New AttributeParams(LUDResourceLoader.LoadString("str_PARAM_TotalCA"), ecv_ValueType.Number, GetAreaUnits(), LUDResourceLoader.LoadString("str_LUDCategory"), LUDResourceLoader.LoadString("str_TOTALCOMMERCIALAREA_Description"), 0)
        End If

    End Sub

    ''' <summary>
    ''' Caches the result. Unlisted map units leave it "", and the value is then looked up again on
    ''' each call. The text is compared with unit plural names and placed into Conversion formulas.
    ''' </summary>
    Private Function GetAreaUnits() As String
        If _mapAreaUnits = "" Then
            Select Case CType(_analysis.Scenarios.BaseScenario.Map, ESRI.ArcGIS.Carto.IMap).MapUnits
                Case ESRI.ArcGIS.esriSystem.esriUnits.esriCentimeters
                    _mapAreaUnits = "sq centimeters"
                Case ESRI.ArcGIS.esriSystem.esriUnits.esriDecimalDegrees
                    _mapAreaUnits = "sq degrees"
                Case ESRI.ArcGIS.esriSystem.esriUnits.esriFeet
                    _mapAreaUnits = "sq feet"
                Case ESRI.ArcGIS.esriSystem.esriUnits.esriInches
                    _mapAreaUnits = "sq inches"
                Case ESRI.ArcGIS.esriSystem.esriUnits.esriKilometers
                    _mapAreaUnits = "sq kilometers"
                Case ESRI.ArcGIS.esriSystem.esriUnits.esriMeters
                    _mapAreaUnits = "sq meters"
                Case ESRI.ArcGIS.esriSystem.esriUnits.esriMiles
                    _mapAreaUnits = "sq miles"
                Case ESRI.ArcGIS.esriSystem.esriUnits.esriYards
                    _mapAreaUnits = "sq yards"
            End Select
        End If
        Return _mapAreaUnits
    End Function

    ''' <summary>
    ''' Processes LUD Engine values and Symbolizes layer.
    ''' </summary>
    ''' <param name="aLayerList">List of layers.</param>
    ''' <param name="parentForm">Window.</param>
    Public Sub ProcessLandUse(ByVal aLayerList As List(Of ICVLayer), ByVal parentForm As IWin32Window)
        ' Processes the entire land use model calculations for the specified layers.  
        ProcessLandUse(aLayerList, parentForm, True, True)
    End Sub
    Public Sub ProcessLandUse(ByVal aLayerList As List(Of ICVLayer))
        ' Processes the entire land use model calculations for the specified layers. 
        ProcessLandUse(aLayerList, Nothing, True, True)
    End Sub
    Public Sub ProcessLandUse()
        ' Processes the entire land use model calculations for the all layers. 
        ProcessLandUse(Nothing, Nothing, True, True)
    End Sub
    ''' <summary>
    ''' Main overload. bSymbolizeLayer controls the renderer and chart colors. attributesModified
    ''' controls whether attributes, feature values and styles are rebuilt.
    ''' </summary>
    Public Sub ProcessLandUse(ByVal aLayerList As List(Of ICVLayer), ByVal parentForm As IWin32Window, ByVal bSymbolizeLayer As Boolean, ByVal attributesModified As Boolean)

        Try
            ' Processes the entire land use model calculations for the specified layers. 
            Dim ExecutionOrder As ArrayList
            Dim depList As CVDependencyList

            ' The schedule starts empty once per call, so each layer of the call adds to it.
            _attributesQueue.Clear()
            _indicatorsQueue.Clear()

            ' ProcessLandUseLayer overwrites _currentLayer. After any run, a later call without a
            ' list takes this branch and processes only the last layer handled.
            If aLayerList Is Nothing AndAlso _currentLayer IsNot Nothing Then
                ProcessLandUseLayer(_currentLayer, bSymbolizeLayer, attributesModified)
            Else

                ' Steps through each layer in which LUD is active and calculates the land uses.
                If aLayerList IsNot Nothing Then
                    For Each aLayer As ICVLayer In aLayerList
                        ProcessLandUseLayer(aLayer, bSymbolizeLayer, attributesModified)
                    Next aLayer
                Else
                    For Each aLayer As ICVLayer In _luLayerList.GetLayers
                        ProcessLandUseLayer(aLayer, bSymbolizeLayer, attributesModified)
                    Next
                End If
            End If

            ' Create the execution schedule
            ExecutionOrder = New ArrayList()
            depList = Nothing
            ' Attributes are queued ahead of indicators in the schedule handed to the scheduler.
            ExecutionOrder.AddRange(_attributesQueue)
            ExecutionOrder.AddRange(_indicatorsQueue)

            ' Code that allows the in-place process to work without creating scenarios.
            _analysis.CurrentExecutionConditions = ecv_FormulaExecutionCondition.AlwaysExecute
            ' Execution conditions are All only around scheduling and updating, and are set back
            ' to None afterwards. An exception in either call goes to the Catch with conditions
            ' still All.
            depList = _analysis.Scheduler.ScheduleElements(ExecutionOrder, _analysis.Scenarios)
            _analysis.Scheduler.Update(depList, parentForm)
            _analysis.CurrentExecutionConditions = ecv_FormulaExecutionCondition.None

        Catch ex As Exception
            CVError.ShowError(_formsManager.AppWindow, LUDResourceLoader.LoadString("err_LUDEngine_ProcessLandUse"), ex, ecv_ErrorLevel.Critical)
        End Try

    End Sub
#End Region

#Region " Private Methods "

    ''' <summary>
    ''' WaitCursor.Push is matched by exactly one Pop on every exit: the early return, the normal
    ''' end and the Catch.
    ''' </summary>
    Private Sub ProcessLandUseLayer(ByVal aLayer As ICVLayer, ByVal bSymbolizeLayer As Boolean, ByVal attributesModified As Boolean)

        Dim colorMap As Dictionary(Of String, RgbColorClass) = Nothing
        Dim aProgressMonitor As ProgressMonitorForm = Nothing

        Try
            WaitCursor.Push()
            Dim aLULayer As LandUseLayer = _luLayerList.GetLandUseLayer(aLayer)
            ' All private steps below read _currentLayer, not a parameter, so it must be set
            ' before any of them runs.
            _currentLayer = aLayer
            ' A layer with no model properties is left untouched. Its old charts and indicators
            ' are not removed and its renderer is not reset.
            If aLULayer.LUDModelPropList.Count <= 0 Then
                WaitCursor.Pop()
                Exit Sub
            End If

            aProgressMonitor = ProgressMonitorForm.Instance
            aProgressMonitor.Title = "Scenario 360 - Processing Land Use Layers"
            aProgressMonitor.StepValue = 0
            ' The steps advance in sevenths of 100 (about 14.3 each), which gives 14, 28, 42, 57,
            ' 71, 85 and 100.
            aProgressMonitor.MaxStepValue = 100
            aProgressMonitor.ShowOverallValue = False
            aProgressMonitor.ShowCancelButton = False
            aProgressMonitor.Message = ""
            aProgressMonitor.Show(_analysis.Application.FormsManager.AppWindow)

            aProgressMonitor.Message = "Removing old charts and indicators"
            ' Must run before the attributes and indicators are rebuilt. It stores the alerts of
            ' the indicators it deletes, and GenerateIndicator and CreateParamAttribute re-link
            ' those alerts by name later in this pass.
            RemoveOldElements()
            aProgressMonitor.StepValue = 14

            If attributesModified = True Then
                aProgressMonitor.Message = "Setting base attributes"
                ' Sets the _processData attributes that the next three steps read. The derived
                ' formulas name "LU Dwelling Units" and similar attributes, SyncExistingLandUses
                ' writes to _processData field names, and ProcessStyles reads
                ' _processData.UsageMode.
                InitializeBaseAttributes()
                aProgressMonitor.StepValue = 28

                aProgressMonitor.Message = "Processing derived attributes"
                ProcessDerivedAttributes()
                aProgressMonitor.StepValue = 42

                aProgressMonitor.Message = "Processing existing land uses"
                SyncExistingLandUses()
                aProgressMonitor.StepValue = 57
            Else
                ' When attributes are unchanged, only indicators are scheduled afterwards, and
                ' sketch styles are not rebuilt.
                _attributesQueue.Clear()
            End If

            If bSymbolizeLayer AndAlso aLayer.Attributes.Contains(_sLANDUSENAME) Then
                aProgressMonitor.Message = "Symbolizing layers"
                aProgressMonitor.StepValue = 71
                ' The color map has to exist before the summary charts are built, so chart items
                ' can match the map colors. With no symbolizing, the charts fall back to the chart
                ' color scheme.
                colorMap = SymbolizeLayers(aLayer)
            Else
                colorMap = Nothing
            End If

            aProgressMonitor.Message = "Processing Summary Indicators"
            ProcessSummaryIndicators(colorMap)
            aProgressMonitor.StepValue = 85

            If attributesModified = True Then
                aProgressMonitor.Message = "Processing Sketch Styles"
                ProcessStyles()
                aProgressMonitor.StepValue = 100
            End If
            System.Threading.Thread.Sleep(200)
            aProgressMonitor.Hide()

            WaitCursor.Pop()

        Catch ex As Exception
            If Not aProgressMonitor Is Nothing Then aProgressMonitor.Hide()
            WaitCursor.Pop()
            CVError.ShowError(_formsManager.AppWindow, LUDResourceLoader.CreateString("err_LUDEngine_ProcessLandUseLayer", aLayer.Name), ex, ecv_ErrorLevel.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' Colors features by the land-use name field, with one value per checked model. The returned
    ''' map gives chart colors to the summary charts.
    ''' </summary>
    Private Function SymbolizeLayers(ByVal layer As ICVLayer) As Dictionary(Of String, RgbColorClass)

        Dim luLayer As LandUseLayer = Nothing
        Dim symbolColor As RgbColorClass = Nothing
        Dim colorMap As New Dictionary(Of String, RgbColorClass)
        Dim fieldName As String = Nothing
        Dim randomColors As IEnumColors = Nothing
        Dim uvRenderer As IUniqueValueRenderer = Nothing

        fieldName = layer.Attributes(_sLANDUSENAME).FieldName
        uvRenderer = New UniqueValueRenderer
        uvRenderer.FieldCount = 1
        uvRenderer.set_Field(0, fieldName)
        uvRenderer.ColorScheme = "Custom"

        ' Grab the selected LU models
        luLayer = _luLayerList.GetLandUseLayer(layer)
        If luLayer IsNot Nothing Then

            ' Initialize the random color ramp
            Dim randomColorRamp As IRandomColorRamp = New RandomColorRamp
            randomColorRamp.MinSaturation = 20
            randomColorRamp.MaxSaturation = 100
            randomColorRamp.MinValue = 40
            randomColorRamp.MaxValue = 100
            randomColorRamp.StartHue = 0
            randomColorRamp.EndHue = 360
            randomColorRamp.UseSeed = True
            ' A fixed seed gives the same random colors on every run, as long as the model list is
            ' in the same order.
            randomColorRamp.Seed = 56
            ' One color more than the number of models, so a default symbol can still be drawn
            ' after every model has used a ramp color.
            randomColorRamp.Size = luLayer.LUDModelPropList.Count + 1
            Dim ok As Boolean
            randomColorRamp.CreateRamp(ok)
            randomColors = randomColorRamp.Colors

            ' Assign each LU model the symbolColor
            randomColors.Reset()
            For Each modelProp As LUDModelProperties In luLayer.LUDModelPropList

                If modelProp.Checked Then
                    ' Belongs on an active model
                    symbolColor = SymbolizeModelItem(modelProp.Name, layer.GeometryType, randomColors, uvRenderer)
                    ' Dictionary.Add throws when two checked models share a name.
                    colorMap.Add(modelProp.Name, symbolColor)
                End If
            Next modelProp
        End If

        ' Resetting the renderer
        For Each scenario As ICVScenario In layer.Analysis.Scenarios
            ' Every scenario's ArcGIS layer gets the renderer, not only the base scenario's.
            CType(layer.GetArcLayer(scenario.Name), IGeoFeatureLayer).Renderer = CType(uvRenderer, IFeatureRenderer)
        Next scenario

        ' Define a default symbolColor
        symbolColor = DefineModelItemColor(Nothing, randomColors)
        ' The default symbol covers features whose land-use name matches no checked model.
        uvRenderer.DefaultSymbol = CreateModelItemSymbol(Nothing, layer.GeometryType, symbolColor)
        uvRenderer.UseDefaultSymbol = True

        layer.Analysis.Document.RefreshTOC(Nothing)

        Return colorMap

    End Function

    Private Function SymbolizeModelItem(ByVal luModelName As String, ByVal geometryType As ecv_GeometryType, ByVal randomColors As IEnumColors, ByVal uvRenderer As IUniqueValueRenderer) As RgbColorClass

        Dim symbolColor As RgbColorClass = Nothing
        Dim symbol As ISymbol = Nothing

        ' Gets the color based on the model item name or number.
        symbolColor = DefineModelItemColor(luModelName, randomColors)

        ' Gets the ESRI symbology.
        symbol = CreateModelItemSymbol(luModelName, geometryType, symbolColor)

        ' Creates the uvRenderer values.
        uvRenderer.AddValue(luModelName, Nothing, symbol)
        ' Only named values get a legend label. The default symbol's value has none.
        If luModelName IsNot Nothing Then
            uvRenderer.set_Label(luModelName, luModelName)
        End If

        Return symbolColor

    End Function

    ''' <summary>
    ''' The built-in names get fixed colors. Any other name takes the next ramp color, so its color
    ''' depends on its position among the other such names.
    ''' </summary>
    Private Function DefineModelItemColor(ByVal luModelName As String, ByVal randomColors As IEnumColors) As RgbColorClass

        Dim symbolColor As RgbColorClass = Nothing

        symbolColor = New RgbColorClass

        Select Case luModelName
            Case "LU Commercial" 'Commercial
                symbolColor.Red = 255
                symbolColor.Green = 0
                symbolColor.Blue = 0
            Case "LU Office" 'Office
                symbolColor.Red = 255
                symbolColor.Green = 150
                symbolColor.Blue = 150
            Case "LU Government" 'Government
                symbolColor.Red = 0
                symbolColor.Green = 0
                symbolColor.Blue = 255
            Case "LU Industrial" 'Industrial
                symbolColor.Red = 160
                symbolColor.Green = 32
                symbolColor.Blue = 240
            Case "LU Mixed Use" 'Mixed-Use
                symbolColor.Red = 139
                symbolColor.Green = 35
                symbolColor.Blue = 35
            Case "LU Parks and Rec" 'Parks
                symbolColor.Red = 144
                symbolColor.Green = 238
                symbolColor.Blue = 144
            Case "LU Rural" 'Rural
                symbolColor.Red = 255
                symbolColor.Green = 255
                symbolColor.Blue = 150
            Case "LU Res Low Density" ' Neighborhood Residential (Low Density)
                symbolColor.Red = 255
                symbolColor.Green = 255
                symbolColor.Blue = 0
            Case "LU Res Med Density" ' Neighborhood Residential (Mid Density)
                symbolColor.Red = 220
                symbolColor.Green = 220
                symbolColor.Blue = 0
            Case "LU Res High Density" ' Neighborhood Residential (High Density)
                symbolColor.Red = 180
                symbolColor.Green = 180
                symbolColor.Blue = 0
            ' A model name of Nothing also ends up here.
            Case Else
                ' For any other land use models.
                symbolColor.RGB = randomColors.Next.RGB

        End Select

        Return symbolColor

    End Function

    Private Function CreateModelItemSymbol(ByVal luModelName As String, ByVal geometryType As ecv_GeometryType, ByVal color As RgbColorClass) As ISymbol

        Dim outlineColor As RgbColorClass = Nothing
        Dim symbol As ISymbol = Nothing


        outlineColor = New RgbColorClass
        outlineColor.RGB = &HFF000000

        ' Creates the ESRI symbol based on the input parameters.
        Select Case geometryType
            Case ecv_GeometryType.Point
                Dim s As SimpleMarkerSymbol = New SimpleMarkerSymbol()
                s.Color = color
                s.Size = 5
                s.Outline = True
                s.OutlineSize = 1
                s.OutlineColor = outlineColor
                symbol = CType(s, ISymbol)
            Case ecv_GeometryType.Polygon
                Dim s As SimpleFillSymbol = New SimpleFillSymbol
                s.Style = ESRI.ArcGIS.Display.esriSimpleFillStyle.esriSFSSolid
                s.Color = color
                s.Outline.Color = outlineColor
                s.Outline.Width = 1
                symbol = CType(s, ISymbol)
            ' Lines and multipoints get a generic sketch symbol, so the land-use color is not
            ' applied to them.
            Case Else
                symbol = RenmeLix.Sketch.Util.MakeSimpleSymbol(geometryType)
        End Select

        Return symbol
    End Function

    ''' <summary>
    ''' Adds or replaces this indicator's item on one of the four charts of a land-use item, and
    ''' draws red lines for its alert.
    ''' </summary>
    Private Sub GenerateChart(ByVal sAttributeName As String, ByVal anIndicator As ICVIndicator, ByVal aLUChartType As ecv_LUChartType, ByVal aLUItem As LandUseAttributeItem, ByVal luModelName As String, ByVal colorMap As Dictionary(Of String, RgbColorClass))
        Try
            If anIndicator Is Nothing Then Exit Sub

            Dim aChart As ICVChart = Nothing
            Dim aChartType As ecv_ChartType = ecv_ChartType.Bar
            Dim ChartitemsQueue As New ArrayList()


            Dim gradientFill As Boolean = True       ' gradient filled symbology is active?
            Dim aColor As System.Drawing.Color = Nothing
            Dim colorIn As Integer = -1              ' color has been selected
            Dim sChartTitle As String = Nothing
            Dim itemLabel As String = Nothing
            Dim symbolColor As RgbColorClass = Nothing

            Select Case aLUChartType
                Case ecv_LUChartType.LayerMedian
                    aChart = aLUItem.LayerMedianChart
                    sChartTitle = LUDResourceLoader.CreateString("str_LUD_Median", sAttributeName)
                    itemLabel = anIndicator.Name
                Case ecv_LUChartType.LayerSum
                    aChart = aLUItem.LayerSumChart
                    sChartTitle = LUDResourceLoader.CreateString("str_LUD_Sum", sAttributeName)
                    itemLabel = anIndicator.Name
                Case ecv_LUChartType.LUsMedian
                    aChart = aLUItem.LUsMedianChart
                    sChartTitle = LUDResourceLoader.CreateString("str_LUD_LUsMedian", sAttributeName)
                    itemLabel = luModelName
                Case ecv_LUChartType.LUsSum
                    aChart = aLUItem.LUsSumChart
                    sChartTitle = LUDResourceLoader.CreateString("str_LUD_LUsSum", sAttributeName)
                    itemLabel = luModelName
                Case Else
                    Exit Sub
            End Select

            Dim sSubtitle As String = LUDResourceLoader.CreateString("str_LUD_Chart_Subtitle1", _currentLayer.Name)
            _analysis.Charts.GetValidName(sChartTitle, sSubtitle)

            'Get the old chart items before adding the new item. Use the existing chart if the chart exists.
            If aChart IsNot Nothing Then

                ' An existing item for this indicator passes its pattern, gradient setting and
                ' label on to the new item. Items that target this indicator are removed as well.
                For Each item As ICVChartItem In aChart.Items
                    If anIndicator Is item.Element Then
                        aColor = item.Color
                        colorIn = item.ItemPattern
                        gradientFill = item.IsGradientFill
                        itemLabel = item.Label
                        ChartitemsQueue.Add(item)
                    ElseIf TypeOf item.TargetElement Is ICVIndicator AndAlso anIndicator Is CType(item.TargetElement, ICVIndicator) Then
                        ChartitemsQueue.Add(item)
                    End If
                Next item
                ' Deletion runs in a second loop so the Items collection is not changed while it
                ' is being enumerated.
                For Each item As ICVChartItem In ChartitemsQueue
                    aChart.DeleteItem(item)
                Next item
                ChartitemsQueue.Clear()

                Dim chartlineQueue As New ArrayList()
                ' Old alert lines for this indicator are removed too, because the alert block
                ' below draws them again.
                For Each chartLine As ICVChartLine In aChart.Lines
                    If TypeOf chartLine.Element Is ICVIndicator AndAlso anIndicator Is CType(chartLine.Element, ICVIndicator) Then
                        chartlineQueue.Add(chartLine)
                    End If
                Next chartLine
                For Each item As ICVChartLine In chartlineQueue
                    aChart.DeleteLine(item)
                Next item

            Else    ' no chart exists; create a new chart
                ' New charts take their decimals and Y label from the first indicator added. Later
                ' items do not change them.
                aChart = _analysis.Charts.NewChart(sChartTitle, sSubtitle, aChartType)
                aChart.Description = LUDResourceLoader.LoadString("str_LUDChartDescription")
                aChart.Decimals = anIndicator.Decimals
                aChart.YLabel = CType(anIndicator, ICVElement).Units
                aChart.ShowLegend = False
                aChart.ShowValues = True
                aChart.Chart3D = False
                aChart.YShowGrid = True
            End If

            ' Define the symbolColor
            If colorMap IsNot Nothing AndAlso Not String.IsNullOrEmpty(luModelName) AndAlso colorMap.ContainsKey(luModelName) Then
                ' The color captured from an old item is always replaced here. A land use's map
                ' color wins when the map has an entry for it.
                symbolColor = colorMap(luModelName)
                aColor = Color.FromArgb(symbolColor.Red, symbolColor.Green, symbolColor.Blue)
            Else
                ' Layer-wide charts pass an empty model name and take the scheme color at the
                ' current item count. The nth item gets the nth scheme color.
                aColor = GUIHelper.GetColorScheme(aChart).GetColor(aChart.Items.Count)
            End If

            ' There is an alert, create pseudo lines based on the alert range.
            If _alerts.ContainsKey(anIndicator.Name) Then

                ' Alerts are keyed by bare indicator name. Only layer attributes carry the
                ' "layer:" prefix.
                Dim anAlert As ICVAlert = CType(_alerts(anIndicator.Name), ICVAlert)

                Dim anIndicatorRange As ICVRange = anAlert.Range

                ' A discrete range draws one red line per choice.
                If anIndicatorRange.Type = ecv_RangeType.ChoiceNumber Then
                    For Each choiceVal As Integer In CType(anIndicatorRange, ICVDiscreteRange).Choices
                        aChart.NewLine(anAlert, anAlert.Name, Color.Red, CDbl(choiceVal))
                    Next
                ElseIf anIndicatorRange.Type = ecv_RangeType.Continuous Then
                    Dim continuousRange As ICVContinuousRange = CType(anIndicatorRange, ICVContinuousRange)

                    If continuousRange.MinActive Then
                        aChart.NewLine(anAlert, anAlert.Name, Color.Red, continuousRange.Minimum)
                    End If
                    ' The maximum line is skipped when the range spans exactly one increment above
                    ' the minimum, unless MaxInRange is set. For example, with Min 0, Increment
                    ' 10, Max 10 and MaxInRange False, only the minimum line is drawn.
                    If continuousRange.MaxActive And (continuousRange.Maximum <> continuousRange.Minimum + continuousRange.Increment OrElse continuousRange.MaxInRange) Then
                        aChart.NewLine(anAlert, anAlert.Name, Color.Red, continuousRange.Maximum)
                    End If
                End If
            End If

            ' Create the new chartItem.
            Dim NewChartItem As ICVChartItem = aChart.NewItem(anIndicator, aColor, "", -1)
            ' The Y axis is reset from the indicator's range on every call, and the step is one
            ' fifth of a rounded-up span. A span of 350 gives a step of 80.
            aChart.YMin = GUIHelper.GetElementMin(anIndicator)
            aChart.YMax = GUIHelper.GetElementMax(anIndicator)
            aChart.YStep = GetYStep(aChart.YMax - aChart.YMin)
            NewChartItem.IsGradientFill = gradientFill
            NewChartItem.ItemPattern = colorIn
            NewChartItem.Label = itemLabel

            _analysis.RaiseComponentChanged(New ComponentEventArgs(aChart))

            ' Storing the chart back on the land-use item is what lets the next run find and reuse
            ' it instead of creating a new one.
            Select Case aLUChartType
                Case ecv_LUChartType.LayerMedian
                    aLUItem.LayerMedianChart = aChart
                Case ecv_LUChartType.LayerSum
                    aLUItem.LayerSumChart = aChart
                Case ecv_LUChartType.LUsMedian
                    aLUItem.LUsMedianChart = aChart
                Case ecv_LUChartType.LUsSum
                    aLUItem.LUsSumChart = aChart
            End Select

        Catch ex As Exception
            CVError.ShowError(_formsManager.AppWindow, LUDResourceLoader.CreateString("err_LUDEngine_GenerateChart", anIndicator.Name), ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub

    Private Function GenerateIndicator(ByVal sElemName As String, ByVal sElemFormulaString As String, ByVal sElemUnits As String, ByVal iElemDecimals As Integer) As ICVIndicator
        Return GenerateIndicator(sElemName, sElemFormulaString, sElemUnits, iElemDecimals, Nothing)
    End Function


    ''' <summary>
    ''' Creates or reuses an indicator by name and sets its formula, units and decimals. Returns
    ''' Nothing when that fails.
    ''' </summary>
    Private Function GenerateIndicator(ByVal sElemName As String, ByVal sElemFormulaString As String, ByVal sElemUnits As String, ByVal iElemDecimals As Integer, ByVal aLayer As ICVLayer) As ICVIndicator
        Dim anIndicator As ICVIndicator = Nothing
        Dim sElemCategory As String = Nothing
        Dim sElemDescription As String = Nothing

        Try

            ' A failed check only shows an error. The indicator is still created with this
            ' formula.
            VerifyFormula(sElemFormulaString, sElemName, ecv_ComponentType.Indicator)

            ' Category
            If aLayer IsNot Nothing Then
                ' The per-layer category is what RemoveOldElements uses to find this indicator
                ' again on the next run.
                sElemCategory = LUDResourceLoader.CreateString("str_LUDLayerCategory", aLayer.Name)
            Else
                sElemCategory = LUDResourceLoader.LoadString("str_LUDCategory")
            End If

            ' Description
            sElemDescription = LUDResourceLoader.LoadString("str_LUDIndicatorDescription")

            ' Grab the indicator.
            anIndicator = GetIndicatorReference(sElemName, sElemCategory, sElemDescription)

            ' Set the FormulaString, Units, and Decimal place.
            anIndicator.SetFormulaString(sElemFormulaString, False)
            anIndicator.Units = sElemUnits
            anIndicator.Decimals = iElemDecimals
            anIndicator.LinkFormula()

            ' Notify the system that the element was created/changed.
            _analysis.RaiseComponentChanged(New ComponentEventArgs(anIndicator))

            ' Restores the alerts associated with the current element.
            _processElements.Add(anIndicator)
            ' Called only after SetFormulaString and LinkFormula, so a restored alert links to an
            ' indicator that already has its formula.
            RestoreAlert(anIndicator.Name, ecv_ComponentType.Indicator, anIndicator)

        Catch ex As Exception
            CVError.ShowError(_formsManager.AppWindow, LUDResourceLoader.CreateString("err_LUDEngine_GenerateIndicator", sElemName), ex, ecv_ErrorLevel.Critical)
        End Try

        Return anIndicator
    End Function

    ''' <summary>
    ''' Creates the items' attributes and the LUD parameter attributes with their formulas for
    ''' _currentLayer.
    ''' </summary>
    Private Sub InitializeBaseAttributes()

        Try
            Dim luLayer As LandUseLayer = Nothing
            Dim modelProps As LUDModelProperties = Nothing
            Dim totalParamUnits As String = Nothing

            luLayer = _luLayerList.GetLandUseLayer(_currentLayer)

            ' Formulas are attached to the layer's attributes below, so the layer is made dynamic
            ' before any of them is created.
            If _currentLayer.IsDynamic = False Then
                _analysis.MakeLayerDynamic(_currentLayer, True)
            End If

            ' A layer with nothing checked schedules no attributes.
            If luLayer.LUDModelPropList.GetChecked().Count <= 0 Then
                Exit Sub
            End If

            ' Create Model Item Attributes
            For Each aModelPropList As LUDModelProperties In luLayer.LUDModelPropList.GetChecked()
                modelProps = aModelPropList
                For Each aModelItem As ICVLUDModelItem In aModelPropList.GetSelectedItems()
                    ' The layer argument overrides the item's own layer in VerifyItemAttribute.
                    ' Passing Nothing lets the item's layer stand.
                    If Not (aModelPropList.Layer Is Nothing) AndAlso aModelItem.Layer Is aModelPropList.Layer Then
                        ' This is a layer specific item
                        VerifyItemAttribute(aModelItem, Nothing)
                    Else ' use the current layer
                        VerifyItemAttribute(aModelItem, aModelPropList.Layer)
                    End If
                Next aModelItem
            Next aModelPropList

            ' Set Model Parameters
            modelProps = luLayer.LUDModelPropList.GetChecked()(0)

            ' All parameter formulas and unit conversions below use the first checked model only,
            ' even when a layer has several.
            If modelProps Is Nothing Then Throw New Exception(LUDResourceLoader.LoadString("err_LUDEngine_ProcessLandUse_bonk"))

            ' Each parameter attribute is deleted and created again, so an existing field value is
            ' lost. CreateParamAttribute stores and restores its alert around that.
            _processData.UsageMode = CreateParamAttribute(_PARAM_USAGE_MODE, _currentLayer)
            _processData.DynamicArea = CreateParamAttribute(_PARAM_DYNAMIC_AREA, _currentLayer)
            If _processData.DynamicArea IsNot Nothing Then
                ' The area is recomputed from the shape, so every total built on "LU Dynamic Area"
                ' follows edits to the geometry.
                _processData.DynamicArea_FormulaString = String.Format("Area ( [ Attribute:{0}:Shape ] )", _currentLayer.Name)
                SetAttributeFormula(_processData.DynamicArea, _processData.DynamicArea_FormulaString)
            End If

            _processData.ModelFACount = CreateParamAttribute(_PARAM_MODEL_FA_COUNT, _currentLayer)
            If _processData.ModelFACount IsNot Nothing Then
                ' if our value is a numeric, just set the attribute to that numeric value
                ' otherwise, define the attribute equal to the value of the specified numeric field
                ' either way the attribute is still stated as a formula - we're just giving it a constant value
                If Not IsNumeric(modelProps.ComAreaPerFeature) Then
                    ' A numeric setting such as "0.5" gets no formula; SyncExistingLandUses and
                    ' ProcessStyles write it as a value. A field name such as MyFAR becomes "[
                    ' Attribute:<layer>:MyFAR ]".
                    _processData.ModelFACount_FormulaString = String.Format("[ Attribute:{0}:{1} ]", _currentLayer.Name, modelProps.ComAreaPerFeature)
                    SetAttributeFormula(_processData.ModelFACount, _processData.ModelFACount_FormulaString)
                End If
            End If
            _processData.ModelFAR = CreateParamAttribute(_PARAM_MODELFAR, _currentLayer)
            If _processData.ModelFAR IsNot Nothing Then
                ' if our value is a numeric, just set the attribute to that numeric value
                ' otherwise, define the attribute equal to the value of the specified numeric field
                ' either way the attribute is still stated as a formula - we're just giving it a constant value
                If Not IsNumeric(modelProps.FAR) Then
                    _processData.ModelFAR_FormulaString = String.Format("[ Attribute:{0}:{1} ]", _currentLayer.Name, modelProps.FAR)
                    SetAttributeFormula(_processData.ModelFAR, _processData.ModelFAR_FormulaString)
                End If
            End If

            _processData.TotalCA = CreateParamAttribute(_PARAM_TOTALCOMMERCIALAREA, _currentLayer)
            If _processData.TotalCA IsNot Nothing Then

                ' The map area is converted to the model's commercial area units when those
                ' differ; with none set, to sq feet. With a map in sq meters and no
                ' units set, the suffix is " * [ Conversion: sq meters to sq feet ]".
                If modelProps.PerCommArea_Units IsNot Nothing AndAlso GetAreaUnits() <> modelProps.PerCommArea_Units.PluralName Then
                    ' NOTE The conversion not correct for converting from sq yards to acres as they are of different dimensions.
                    totalParamUnits = String.Format(" * [ Conversion: {0} to {1} ]", GetAreaUnits(), modelProps.PerCommArea_Units.PluralName)

                ElseIf modelProps.PerCommArea_Units Is Nothing AndAlso GetAreaUnits() <> "sq feet" Then
                    totalParamUnits = String.Format(" * [ Conversion: {0} to sq feet ]", GetAreaUnits())
                Else
                    totalParamUnits = ""
                End If

                ' TotalCA = If ( UsageMode = 0, Then ( FAR * DynamicArea ), Else ( ModelCACount ) )
                _processData.TotalCA_FormulaString = String.Format("If ( [ Attribute:{0}:LU Usage Mode ] = 0, " & _
                "Then ( If ( IsNull ( [ Attribute:{0}:LU Com Floor Area Ratio ] ) Or ( [ Attribute:{0}:LU Dynamic Area ] ) <= 0, Then ( 0 ), Else ( [ Attribute:{0}:LU Com Floor Area Ratio ]" & _
                " * [ Attribute:{0}:LU Dynamic Area ] {1}) ) ), Else ( If ( IsNull ( [ Attribute:{0}:LU Com Floor Area Count ] ), Then ( 0 ), Else ( [ Attribute:{0}:LU Com Floor Area Count ] )" & _
                " ) ) )", _currentLayer.Name, totalParamUnits)
                ' The formula names the parameters literally ("LU Usage Mode", "LU Com Floor Area
                ' Ratio" and so on). These must match the cleaned names the resource strings give
                ' the parameter attributes. A null ratio, or an area of 0 or below, yields 0.
                SetAttributeFormula(_processData.TotalCA, _processData.TotalCA_FormulaString)
            End If

            _processData.ModelDUCount = CreateParamAttribute(_PARAM_MODELDWELLINGUNITS_COUNT, _currentLayer)
            If _processData.ModelDUCount IsNot Nothing Then
                ' if our value is a numeric, just set the attribute to that numeric value
                ' otherwise, define the attribute equal to the value of the specified numeric field
                ' either way the attribute is still stated as a formula - we're just giving it a constant value
                If Not IsNumeric(modelProps.DUPerFeature) Then
                    _processData.ModelDUCount_FormulaString = String.Format("[ Attribute:{0}:{1} ]", _currentLayer.Name, modelProps.DUPerFeature)
                    SetAttributeFormula(_processData.ModelDUCount, _processData.ModelDUCount_FormulaString)
                End If
            End If
            _processData.ModelDUDensity = CreateParamAttribute(_PARAM_MODELDWELLINGUNITS_DENSITY, _currentLayer)
            If _processData.ModelDUDensity IsNot Nothing Then
                ' if our value is a numeric, just set the attribute to that numeric value
                ' otherwise, define the attribute equal to the value of the specified numeric field
                ' either way the attribute is still stated as a formula - we're just giving it a constant value
                If Not IsNumeric(modelProps.DUPerArea) Then
                    _processData.ModelDUDensity_FormulaString = String.Format("[ Attribute:{0}:{1} ]", _currentLayer.Name, modelProps.DUPerArea)
                    SetAttributeFormula(_processData.ModelDUDensity, _processData.ModelDUDensity_FormulaString)
                End If
            End If

            _processData.TotalDU = CreateParamAttribute(_PARAM_TOTALDWELLINGUNITS, _currentLayer)
            If _processData.TotalDU IsNot Nothing Then

                ' The map area is converted to the units of the dwelling-unit density. For
                ' example, a density of 4 per acre times 2 acres gives 8 dwelling units.
                If GetAreaUnits() <> modelProps.DUPerArea_Units.PluralName Then
                    totalParamUnits = String.Format(" * [ Conversion: {0} to {1} ]", GetAreaUnits(), modelProps.DUPerArea_Units.PluralName)
                Else
                    totalParamUnits = ""
                End If

                'TotalDU = If ( UsageMode = 0, Then ( DU_Density * DynamicArea ), Else ( ModelDUCount ) )
                _processData.TotalDU_FormulaString = String.Format("If ( [ Attribute:{0}:LU Usage Mode ] = 0, " & _
                "Then ( If ( IsNull ( [ Attribute:{0}:LU Dwelling Unit Density ] ) Or [ Attribute:{0}:LU Dwelling Unit Density ] <= 0, Then ( 0 ), Else ( [ Attribute:{0}:LU Dwelling Unit Density ] * [ Attribute:{0}:LU Dynamic Area ] {1}) ) ), Else ( If ( IsNull ( [ Attribute:{0}:LU Dwelling Unit Count ] ), Then ( 0 ), Else ( [ Attribute:{0}:LU Dwelling Unit Count ] ) ) ) )", _currentLayer.Name, totalParamUnits)
                SetAttributeFormula(_processData.TotalDU, _processData.TotalDU_FormulaString)
            End If

            _processData.ModelEECount = CreateParamAttribute(_PARAM_MODELEECOUNT, _currentLayer)
            If _processData.ModelEECount IsNot Nothing Then
                ' if our value is a numeric, just set the attribute to that numeric value
                ' otherwise, define the attribute equal to the value of the specified numeric field
                ' either way the attribute is still stated as a formula - we're just giving it a constant value
                If Not IsNumeric(modelProps.EEPerFeature) Then
                    _processData.ModelEECount_FormulaString = String.Format("[ Attribute:{0}:{1} ]", _currentLayer.Name, modelProps.EEPerFeature)
                    SetAttributeFormula(_processData.ModelEECount, _processData.ModelEECount_FormulaString)
                End If
            End If
            _processData.ModelEEDensity = CreateParamAttribute(_PARAM_MODELEEDENSITY, _currentLayer)
            If _processData.ModelEEDensity IsNot Nothing Then
                ' if our value is a numeric, just set the attribute to that numeric value
                ' otherwise, define the attribute equal to the value of the specified numeric field
                ' either way the attribute is still stated as a formula - we're just giving it a constant value
                If Not IsNumeric(modelProps.SpacePerEE) Then
                    _processData.ModelEEDensity_FormulaString = String.Format("[ Attribute:{0}:{1} ]", _currentLayer.Name, modelProps.SpacePerEE)
                    SetAttributeFormula(_processData.ModelEEDensity, _processData.ModelEEDensity_FormulaString)
                End If
            End If
            _processData.TotalEE = CreateParamAttribute(_PARAM_TOTALEMPLOYEES, _currentLayer)
            If _processData.TotalEE IsNot Nothing Then

                ' NOTE we could save a lot of string parsing if we took the saved area units and just saved 
                ' the multiplier required to convert to or from sqft. 

                If modelProps.PerCommArea_Units IsNot Nothing AndAlso modelProps.SpacePerEE_Units.PluralName <> modelProps.PerCommArea_Units.PluralName Then
                    ' NOTE The conversion not correct for converting from sq yards to acres as they are of different dimensions.
                    totalParamUnits = String.Format(" * [ Conversion: {0} to {1} ]", modelProps.SpacePerEE_Units.PluralName, modelProps.PerCommArea_Units.PluralName)

                ElseIf modelProps.PerCommArea_Units Is Nothing AndAlso modelProps.SpacePerEE_Units.PluralName <> "sq feet" Then
                    ' Unlike the area totals, this conversion starts from the employee-space
                    ' units, not from the map units.
                    totalParamUnits = String.Format(" * [ Conversion: {0} to sq feet ]", modelProps.SpacePerEE_Units.PluralName)
                Else
                    totalParamUnits = ""
                End If

                'TotalEE  = If ( UsageMode = 0, Then ( ComArea / EEDensity ), Else ( ModelEECount ) )
                _processData.TotalEE_FormulaString = String.Format("If ( [ Attribute:{0}:LU Usage Mode ] = 0, " & _
                "Then (If ( IsNull ( [ Attribute:{0}:LU Com Floor Area ] ) Or ( [ Attribute:{0}:LU Com Floor Area ]  <= 0 ) Or IsNull ( [ Attribute:{0}:LU Employee Density ] ) Or ( [ Attribute:{0}:LU Employee Density ] <= 0 ), Then ( 0 ), " & _
                "Else ( [ Attribute:{0}:LU Com Floor Area ] / ( [ Attribute:{0}:LU Employee Density ]{1} ) ))), Else ( If ( IsNull ( [ Attribute:{0}:LU Employee Count ] ), Then ( 0 ), Else ( [ Attribute:{0}:LU Employee Count ] ) ) ) )", _currentLayer.Name, totalParamUnits)
                ' Employees are floor area divided by the space per employee. For example, 10,000
                ' sq feet at 250 sq feet per employee gives 40. A null or non-positive area or
                ' density yields 0 instead of a division by zero.
                SetAttributeFormula(_processData.TotalEE, _processData.TotalEE_FormulaString)
            End If

        Catch ex As Exception
            CVError.ShowError(_formsManager.AppWindow, LUDResourceLoader.CreateString("err_LUDEngine_InitializeBaseAttributes", _currentLayer.Name), ex, ecv_ErrorLevel.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' Creates one totals attribute per selected rate item. Each total is the rate times dwelling
    ''' units, floor area or employees.
    ''' </summary>
    Private Sub ProcessDerivedAttributes()
        Dim luLayer As LandUseLayer = Nothing
        Dim modelItemAttribute As ICVAttribute = Nothing
        Dim modelParams As AttributeParams = Nothing

        Dim isDwellingUnit As Boolean = False
        Dim isCommercialArea As Boolean = False
        Dim isWorker As Boolean = False
        Dim formulaString As String = Nothing


        Try
            luLayer = _luLayerList.GetLandUseLayer(_currentLayer)

            If luLayer.LUDModelPropList.GetChecked().Count > 0 Then
                Dim modelProps As LUDModelProperties = luLayer.LUDModelPropList.Item(0)

                'Derived attributes are attributes typically derived in the DBF from the formulaic attributes 
                '-- they are called derived attributes in RenmeLix, not dbf attributes
                '          Res Tax = Res Tax/DU * Dwelling Units
                '          Com Tax = Com Tax * Com Floor Area
                '          Res Children = Res Children / DU * Dwelling Units
                '          Res Waste Water = Res Waste Water / DU * Dwelling Units
                '          Res Water Use = Res Water Use / DU * Dwelling Units
                '          Res Residents = Res Residents / DU * Dwelling Units
                '          Com Waster Water = Com Waste Water / Employees * Employees
                '          Com Water Use = Com Water Use / Employees * Employee
                '          Com VTD = Com VTD / Employees * Employees

                For Each modelPropList As LUDModelProperties In luLayer.LUDModelPropList.GetSelectedLUDModels
                    ' Only selected items of selected models are considered. Items that are not
                    ' ModelMetaItem, or that have no attribute, get no total.
                    For Each aModelItem As ICVLUDModelItem In modelPropList.GetSelectedItems()

                        If TypeOf aModelItem Is ModelMetaItem AndAlso aModelItem.Attribute IsNot Nothing Then

                            ' Global
                            If Not _attributesQueue.Contains(aModelItem.TotalsName) _
                                OrElse (aModelItem.TotalsAttribute IsNot Nothing AndAlso Not _attributesQueue.Contains(aModelItem.TotalsAttribute.Name)) Then

                                isDwellingUnit = False
                                isCommercialArea = False
                                isWorker = False

                                ' The classification is checked in a fixed order: per dwelling
                                ' unit, then per area, then per employee. An item in more than one
                                ' collection is classed by the first match.
                                If modelPropList.ModelPerDUCollection.ContainsItem(aModelItem.Name) Then
                                    isDwellingUnit = True
                                    formulaString = GetDerivedFormulaString(aModelItem, "LU Dwelling Units")
                                ElseIf modelPropList.ModelPerAreaCollection.ContainsItem(aModelItem.Name) Then
                                    isCommercialArea = True
                                    formulaString = GetDerivedFormulaString(aModelItem, "LU Com Floor Area")
                                ElseIf modelPropList.ModelPerEECollection.ContainsItem(aModelItem.Name) Then
                                    isWorker = True
                                    formulaString = GetDerivedFormulaString(aModelItem, "LU Employees")
                                End If

                                ' Create the derived Attribute
                                If aModelItem.TotalsAttribute Is Nothing Then
                                    modelParams = New AttributeParams(aModelItem.TotalsName, aModelItem.ValueType, aModelItem.TotalsUnits, aModelItem.TotalsCategory, aModelItem.TotalsDescription, aModelItem.TotalsDecimals, formulaString, False)
                                    modelItemAttribute = CreateParamAttribute(modelParams, _currentLayer)
                                Else
                                    ' reuse the existing one since apparently it was not deleted by the ResetAttribute code in InitializeBaseAttributes
                                    modelItemAttribute = aModelItem.TotalsAttribute
                                    ' A reused totals attribute does not go through
                                    ' CreateParamAttribute, so it is queued here by hand.
                                    _attributesQueue.Add(modelItemAttribute)
                                End If

                                ' Set the Attribute.
                                If modelItemAttribute IsNot Nothing Then

                                    SetAttributeFormula(modelItemAttribute, formulaString)

                                    _analysis.RaiseComponentChanged(New ComponentEventArgs(modelItemAttribute))

                                    ' Determine which parameter list the attribute belongs to.
                                    If isDwellingUnit Then
                                        ' These lists group the totals by the quantity they scale
                                        ' with.
                                        _processData.DwellingUnitParameters.Add(modelItemAttribute)
                                    ElseIf isCommercialArea Then
                                        _processData.CommercialAreaParameters.Add(modelItemAttribute)
                                    ElseIf isWorker Then
                                        _processData.EmployeeParameters.Add(modelItemAttribute)
                                    End If

                                End If
                            End If
                        End If
                    Next aModelItem
                Next modelPropList
            End If

        Catch ex As Exception
            CVError.ShowError(_formsManager.AppWindow, LUDResourceLoader.CreateString("err_LUDEngine_ProcessDerivedAttributes", _currentLayer.Name, Environment.NewLine), ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the formula for one derived total, based on the item's value type.
    ''' </summary>
    Private Function GetDerivedFormulaString(ByVal aModelItem As ICVLUDModelItem, ByVal totalUnitsAttrName As String) As String

        Dim derivedAttrName As String = Nothing
        Dim formulaString As String = Nothing
        Dim totalUnitsFormulaString As String = Nothing

        derivedAttrName = GetFormulaString(aModelItem.Attribute)

        ' An item whose attribute gives no formula reference cannot be combined, so the whole
        ' derived-attribute pass ends in its Catch.
        If derivedAttrName = "" Then
            Throw New Exception(LUDResourceLoader.LoadString("err_LUDEngine_ProcessDerivedAttributes_bonk"))
        End If

        totalUnitsFormulaString = String.Format("[ Attribute:{0}:{1}]", _currentLayer.Name, totalUnitsAttrName)

        If aModelItem.ValueType = ecv_ValueType.Number Then
            ' A rate item is multiplied by the unit count. For example, 2.5 residents per DU
            ' across 40 dwelling units gives 100. A boolean item passes the count through when
            ' true and 0 when false.
            formulaString = String.Format("{0} * [ {1} ]", totalUnitsFormulaString, derivedAttrName)
        Else
            ' formula is "if ( IncludeInModel = true, Then ( DU ), Else ( 0 ) )"
            ' NOTE - i don't think it's possible to not have incldue in model be specified here
            ' it will exist all the time and all the models will always set the value of include in model
            formulaString = String.Format("If ( [ {0} ] = true, Then ( {1} ), Else ( 0 ) )", derivedAttrName, totalUnitsFormulaString)
        End If


        Return formulaString
    End Function

    ''' <summary>
    ''' Gets the attributes that wieghts a given formula string ( for the wieghted Median).
    ''' </summary>
    ''' <param name="sFormulaAttrName">Formula string.</param>
    ''' <param name="arg1">Refrences the wieghted Attribute.</param>
    ''' <param name="arg2">Refrences the wieghting Attribute.</param>
    Private Sub GetWeightingAttrNames(ByVal sFormulaAttrName As String, <Out()> ByRef arg1 As String, <Out()> ByRef arg2 As String)

        ' Maps a total to its per-unit rate and its weight, for a WeightedMedian of rate by count.
        ' For example, "LU Residents" is weighted by "LU Dwelling Units".
        Select Case sFormulaAttrName
            ' Wieghts the Residents attribute.
            Case "LU Children"
                arg1 = "LU Children per DU"
                arg2 = "LU Dwelling Units"
            Case "LU Res Taxes"
                arg1 = "LU Tax Rate per DU"
                arg2 = "LU Dwelling Units"
            Case "LU Res VTD"
                arg1 = "LU VTD per DU"
                arg2 = "LU Dwelling Units"
            Case "LU Res Waste Water"
                arg1 = "LU Waste Water per DU"
                arg2 = "LU Dwelling Units"
            Case "LU Res Water Use"
                arg1 = "LU Water Use per DU"
                arg2 = "LU Dwelling Units"
            Case "LU Residents"
                arg1 = "LU Residents per DU"
                arg2 = "LU Dwelling Units"
            Case "LU Com Taxes"
                arg1 = "LU Com Tax Rate"
                arg2 = "LU Com Floor Area"

                ' !!!!!!!!!!!! NOTE these feilds do not exist any longer because we won't support EE, VTD, Waste, and Water use density lookups
            Case "LU Com VTD"
                arg1 = "LU EE VTD"
                arg2 = "LU Employees"
            Case "LU Com Waste Water"
                arg1 = "LU EE Waste Water"
                arg2 = "LU Employees"
            Case "LU Com Water Use"
                arg1 = "LU EE Water Use"
                arg2 = "LU Employees"
            Case Else
                ' Unmapped names return empty strings. Callers then fall back to a plain median of
                ' the attribute.
                arg1 = ""
                arg2 = ""
        End Select

    End Sub

    ''' <summary>
    ''' Builds one sketch style per checked model. The style carries the model's usage mode and
    ''' whichever constants can be written as plain values.
    ''' </summary>
    Private Sub ProcessStyles()

        Try
            ' set all the styles for all the land uses in the current layer.

            Dim luLayer As LandUseLayer = Nothing
            Dim modelProps As LUDModelProperties = Nothing
            Dim sketchStyle As Style = Nothing
            Dim attrName As String = ""
            Dim fieldName As String = ""
            Dim fieldValue As Object = Nothing

            luLayer = _luLayerList.GetLandUseLayer(_currentLayer)
            Dim styleManager As StyleManager = SketchDecisionTool.GetSketchTool(_currentLayer.Analysis).StyleManager
            Dim curStyle As Style
            Dim newStyles As New StyleCollection()
            Dim bAssumeDwellingDensityDefault As Boolean = True ' these values are defaults if they can be assumed from the info stored in the layer (there are two cases in which they cannot be assumed)
            Dim bAssumeFAR As Boolean = True
            Dim bAssumeEE As Boolean = True

            If luLayer.LUDModelPropList.GetChecked().Count > 0 Then
                modelProps = luLayer.LUDModelPropList.GetChecked()(0)

                ' figure out if the layer has una attribue with the same name as umode property states
                ' furhtermore, we check that there is no attribute(s) of the same name as the item, through
                '                   the form of either layer specific attributes or item named attributes

                ' essentially, we are checking to make sure that if usage mode indicates the use of a field 
                '                   other than the default field, we must consider using that field
                '                   we are not blindly using it though because we may have a layer-specific field that is the same name as an item defined model value
                '                   in such a case we should just skip this step all together

                If (modelProps.UsageMode = ecv_LUUsageMode.Count AndAlso Not IsNumeric(modelProps.DUPerFeature) AndAlso modelProps.GetAttribute(modelProps.DUPerFeature, _currentLayer) IsNot Nothing) _
                    OrElse (modelProps.UsageMode = 0 AndAlso Not IsNumeric(modelProps.DUPerArea) AndAlso modelProps.GetAttribute(modelProps.DUPerArea, _currentLayer) IsNot Nothing) Then
                    ' the item defines a field that has been specified
                    bAssumeDwellingDensityDefault = False ' so we have to consider it
                End If

                ' The three flags are decided from the first checked model, then applied to every
                ' model in the loop below.
                If (modelProps.UsageMode = ecv_LUUsageMode.Count AndAlso Not IsNumeric(modelProps.ComAreaPerFeature) AndAlso modelProps.GetAttribute(modelProps.ComAreaPerFeature, _currentLayer) IsNot Nothing) _
                    OrElse (modelProps.UsageMode = 0 AndAlso Not IsNumeric(modelProps.FAR) AndAlso modelProps.GetAttribute(modelProps.FAR, _currentLayer) IsNot Nothing) Then
                    ' the item defines a field that has been specified
                    bAssumeFAR = False ' so we have to consider it
                End If

                If (modelProps.UsageMode = ecv_LUUsageMode.Count AndAlso Not IsNumeric(modelProps.EEPerFeature) AndAlso modelProps.GetAttribute(modelProps.EEPerFeature, _currentLayer) IsNot Nothing) _
                    OrElse (modelProps.UsageMode = 0 AndAlso Not IsNumeric(modelProps.SpacePerEE) AndAlso modelProps.GetAttribute(modelProps.SpacePerEE, _currentLayer) IsNot Nothing) Then
                    ' the item defines a field that has been specified
                    bAssumeEE = False ' so we have to consider it
                End If
            End If


            For Each modelProp As LUDModelProperties In luLayer.LUDModelPropList
                curStyle = luLayer.SketchStyleCollection(modelProp.Name)

                ' Unchecked models lose their style from the layer. They are not added back.
                If modelProp.Checked = False Then
                    If Not curStyle Is Nothing Then
                        ' remove style from layer
                        styleManager.RemoveStyleFromLayer(luLayer.Layer, curStyle)

                    End If
                Else
                    If curStyle IsNot Nothing Then
                        sketchStyle = curStyle
                    Else
                        sketchStyle = New RenmeLix.Sketch.Style(modelProp.Name, Me.GetESRIGeometryType(modelProp.Layer))
                    End If

                    ' must temporarily clear style in order to add fields back
                    sketchStyle.ClearFields()

                    ' Point layers get a placeholder point at (0, 0) as the style shape.
                    If luLayer.Layer.GeometryType = ecv_GeometryType.Point Then

                        Dim aPoint As ESRI.ArcGIS.Geometry.IPoint = New ESRI.ArcGIS.Geometry.PointClass
                        aPoint.X = 0
                        aPoint.Y = 0
                        Dim geom As ESRI.ArcGIS.Geometry.IGeometry = Nothing
                        geom = aPoint    ' Convert the IPoint to IGeometry

                        sketchStyle.Shape = geom
                    End If


                    fieldName = _processData.UsageMode.FieldName
                    ' Every checked style carries the usage mode, so ProcessLandUseLayer only
                    ' calls this after InitializeBaseAttributes has created
                    ' _processData.UsageMode.
                    sketchStyle.SetFieldValue(fieldName, CDbl(modelProp.UsageMode), True)

                    If bAssumeDwellingDensityDefault = True Then
                        Try
                            ' units - units - units ... "nut shelled -- we can assume the value in the Property table directy corresponds to the model property value which is utlimately stored in the modelFeatureCount attribute -- so if we don't have any other way
                            ' first test to see if we can use a constant value to populate the count, because we can'tuse a specific feature
                            If IsNumeric(modelProp.DUPerFeature) Then
                                fieldName = _processData.ModelDUCount.FieldName
                                sketchStyle.SetFieldValue(fieldName, Double.Parse(modelProp.DUPerFeature), True)
                            End If


                            ' first test to see if we can use a constant value to populate the count, because we can'tuse a specific feature
                            If IsNumeric(modelProp.DUPerArea) Then
                                fieldName = _processData.ModelDUDensity.FieldName
                                sketchStyle.SetFieldValue(fieldName, Double.Parse(modelProp.DUPerArea))
                                sketchStyle.SetFieldIncluded(fieldName, True)
                            End If
                        Catch ex As Exception
                            CVError.ShowError(_formsManager.AppWindow, LUDResourceLoader.CreateString("err_LUDEngine_ProcessStyles_SetProperty", fieldName), ex, ecv_ErrorLevel.Critical)
                        End Try
                    End If

                    If bAssumeFAR = True Then
                        Try
                            ' first test to see if we can use a constant value to populate the count, because we can'tuse a specific feature
                            If IsNumeric(modelProp.ComAreaPerFeature) Then
                                attrName = _processData.ModelFACount.Name
                                fieldName = _processData.ModelFACount.FieldName
                                sketchStyle.SetFieldValue(fieldName, Double.Parse(modelProp.ComAreaPerFeature), True)
                            End If

                            ' first test to see if we can use a constant value to populate the count, because we can'tuse a specific feature
                            If IsNumeric(modelProp.FAR) Then
                                attrName = _processData.ModelFAR.Name
                                fieldName = _processData.ModelFAR.FieldName
                                sketchStyle.SetFieldValue(fieldName, Double.Parse(modelProp.FAR), True)
                            End If
                        Catch ex As Exception
                            CVError.ShowError(_formsManager.AppWindow, LUDResourceLoader.CreateString("err_LUDEngine_ProcessStyles_SetProperty", attrName), ex, ecv_ErrorLevel.Critical)
                        End Try
                    End If

                    If bAssumeEE = True Then
                        Try
                            ' first test to see if we can use a constant value to populate the count, because we can'tuse a specific feature
                            If IsNumeric(modelProp.EEPerFeature) Then
                                attrName = Me._processData.ModelEECount.Name
                                sketchStyle.SetFieldValue(_processData.ModelEECount.FieldName, Double.Parse(modelProp.EEPerFeature), True)
                            End If

                            If IsNumeric(modelProp.SpacePerEE) Then
                                attrName = Me._processData.ModelEEDensity.Name
                                sketchStyle.SetFieldValue(_processData.ModelEEDensity.FieldName, Double.Parse(modelProp.SpacePerEE), True)
                            End If
                        Catch ex As Exception
                            CVError.ShowError(_formsManager.AppWindow, LUDResourceLoader.CreateString("err_LUDEngine_ProcessStyles_SetProperty", attrName), ex, ecv_ErrorLevel.Critical)
                        End Try
                    End If

                    ' set the value of all interpreted item that are not dynamic,
                    ' also make sure they are not formula based, and we need to make sure
                    ' that they are in fact a field-based value (they serve as the attribute name)

                    For Each aModelItem As ICVLUDModelItem In modelProp.GetSelectedItems
                        ' Only static, non-formula items with an attribute are stored as style
                        ' values. A field already in the style keeps its first value.
                        If Not aModelItem.IsDynamic AndAlso Not aModelItem.IsFormulaBased AndAlso aModelItem.Attribute IsNot Nothing Then
                            If Not sketchStyle.ContainsField(aModelItem.Attribute.FieldName) Then
                                ' make sure we already havent set this style because style
                                ' does not tell us if we've already included it or not, it just adds it back everytime (which is dumb IMHO)
                                ' the ONLY member that hasIncludedField tells you have if you've included it is CONTAINSFIELD.

                                ' interpet the value based on the dataType of the atribute/mdoel item
                                fieldValue = Nothing
                                ' FieldValue items go through Double.Parse and Expression items
                                ' through Boolean.Parse, so a text such as "n/a" throws here. That
                                ' throw is outside the inner Try, so the outer Catch ends the
                                ' style pass for all remaining models. Other value types leave
                                ' fieldValue Nothing and are skipped.
                                Select Case aModelItem.ValueType
                                    Case ecv_ValueType.Number
                                        fieldValue = Double.Parse(aModelItem.Value)
                                    Case ecv_ValueType.Boolean
                                        fieldValue = Boolean.Parse(aModelItem.Value)
                                    Case ecv_ValueType.String
                                        fieldValue = aModelItem.Value
                                End Select
                                If Not fieldValue Is Nothing Then
                                    Try
                                        sketchStyle.SetFieldValue(aModelItem.Attribute.FieldName, fieldValue, True)
                                    Catch ex As Exception
                                        CVError.ShowError(_formsManager.AppWindow, LUDResourceLoader.CreateString("err_LUDEngine_ProcessStyles_SetProperty", aModelItem.Name), ex, ecv_ErrorLevel.Critical)
                                    End Try
                                End If
                            End If
                        End If
                    Next aModelItem

                    ' A style with no fields is not added to the layer.
                    If sketchStyle.FieldNames.Length <> 0 Then
                        newStyles.Add(sketchStyle)
                    End If
                End If ' checked 

            Next modelProp

            ' All new and updated styles are handed to the style manager in one call after the
            ' loop.
            If newStyles.Count > 0 Then
                styleManager.AddStylesToLayer(luLayer.Layer, newStyles)
            End If


        Catch ex As Exception
            CVError.ShowError(_formsManager.AppWindow, LUDResourceLoader.CreateString("err_LUDEngine_ProcessStyles", _currentLayer.Name), ex, ecv_ErrorLevel.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' Builds up to four summaries for each land-use attribute item: the layer sum, the layer
    ''' median, and a sum and median per selected model.
    ''' </summary>
    Private Sub ProcessSummaryIndicators(ByVal colorMap As Dictionary(Of String, RgbColorClass))
        ' Creates the summary indicators for the app.
        Try

            ' Get a reference for land use layer collection to set for this layer
            Dim anAttribute As ICVAttribute = Nothing
            Dim anIndicator As ICVIndicator = Nothing
            Dim arg1 As String
            Dim arg2 As String
            Dim luModelPropList As LUDModelPropertiesList = Nothing
            Dim sChartName As String = Nothing
            Dim sConditional As String = Nothing
            Dim sFormula As String = Nothing
            Dim sFormulaTerm As String = Nothing
            Dim sIndicatorName As String = Nothing

            luModelPropList = _luLayerList.GetLandUseLayer(_currentLayer).LUDModelPropList
            Dim aLULayer As LandUseLayer = _luLayerList.GetLandUseLayer(_currentLayer)
            ' The charts queue starts empty for every layer; the indicators queue once per call,
            ' in ProcessLandUse.
            _chartsQueue.Clear()

            ' Processes each LUProperty of the LayerLUDList
            For Each lupLuppt As LandUseAttributeItem In aLULayer.LUAttributeCollection

                ' Process each attribute
                sFormulaTerm = ""
                anAttribute = lupLuppt.Attribute(_currentLayer)

                sFormulaTerm = GetFormulaString(anAttribute)

                ' Attributes that give no formula reference get no summaries.
                If Not anAttribute Is Nothing AndAlso sFormulaTerm <> "" Then

                    sFormulaTerm = "[ " & sFormulaTerm & " ]"

                    anIndicator = Nothing

                    ' Processes the summary attributes.  
                    ' Sums with no model specific breakdowns.
                    If lupLuppt.Summary_LayerSum Then
                        sFormula = LUDResourceLoader.CreateString("str_LUD_Sum_Formula", sFormulaTerm)
                        sIndicatorName = LUDResourceLoader.CreateString("str_LUD_Sum", CType(anAttribute, ICVAnalysisComponent).Name)
                        ' GetValidName avoids a clash with an existing indicator. Both this pass
                        ' and RemoveOldElements rely on the name being unique.
                        sIndicatorName = _analysis.Indicators.GetValidName(sIndicatorName, 0)

                        ' Verify that a substitute name will be used if an indicator already exists with the specified name used above
                        sChartName = _analysis.Charts.GetValidName(sIndicatorName, 0)
                        anIndicator = GenerateIndicator(sIndicatorName, sFormula, CType(anAttribute, ICVElement).Units, anAttribute.Decimals, anAttribute.Layer)

                        ' Generate the chart
                        GenerateChart(CType(anAttribute, ICVAnalysisComponent).Name, anIndicator, ecv_LUChartType.LayerSum, lupLuppt, "", colorMap)

                        ' The same indicator is queued at most once per pass.
                        If Not anIndicator Is Nothing AndAlso Not Me._indicatorsQueue.Contains(anIndicator) Then
                            Me._indicatorsQueue.Add(anIndicator)
                        End If
                    End If

                    ' Layer Averages
                    If lupLuppt.Summary_LayerAvg Then
                        ' The lookup is keyed by the attribute's field alias, not by its name.
                        GetWeightingAttrNames(anAttribute.FieldAlias, arg1, arg2)

                        ' need to get the formula here because it can be custom and not just a straight formulaTerm as we would expect
                        ' need to intercept special case formulas based on drivers, in this case the formula should not be formulaTerm based, but driver based in that it handles var substition correctly
                        If arg1 <> "" Then
                            ' The weighted median uses the rate and weight attributes of the
                            ' current layer, not the attribute itself.
                            sFormula = String.Format("WeightedMedian ( [ Attribute:{0}:{1} ], [ Attribute:{0}:{2} ] )", _currentLayer.Name, arg1, arg2)
                        Else
                            sFormula = LUDResourceLoader.CreateString("str_LUD_Median_Formula", sFormulaTerm)
                        End If
                        sIndicatorName = LUDResourceLoader.CreateString("str_LUD_Median", CType(anAttribute, ICVAnalysisComponent).Name)
                        sIndicatorName = _analysis.Indicators.GetValidName(sIndicatorName, 0)

                        ' Verify that a substitute name will be used if an indicator already exists with the specified name used above
                        sChartName = _analysis.Charts.GetValidName(sIndicatorName, 0)
                        anIndicator = GenerateIndicator(sIndicatorName, sFormula, CType(anAttribute, ICVElement).Units, anAttribute.Decimals, anAttribute.Layer)

                        ' Generate the chart
                        GenerateChart(CType(anAttribute, ICVAnalysisComponent).Name, anIndicator, ecv_LUChartType.LayerMedian, lupLuppt, "", colorMap)

                        If Not anIndicator Is Nothing AndAlso Not Me._indicatorsQueue.Contains(anIndicator) Then
                            Me._indicatorsQueue.Add(anIndicator)
                        End If
                    End If

                    ' LU (Land Use) Sums
                    If lupLuppt.Summary_LUsSum Then
                        sChartName = LUDResourceLoader.CreateString("str_LUD_LUsSum", CType(anAttribute, ICVAnalysisComponent).Name)
                        sChartName = _analysis.Charts.GetValidName(sChartName, 0)

                        For Each modelProps As LUDModelProperties In luModelPropList.GetSelectedLUDModels()

                            ' The condition selects features whose land-use name equals the model
                            ' name exactly, so a renamed model no longer matches features written
                            ' under the old name.
                            sConditional = "[ " & GetFormulaString(_currentLayer.Attributes(_sLANDUSENAME)) & " ]"
                            sConditional = sConditional & " = """ & modelProps.Name + """ "
                            sFormula = LUDResourceLoader.CreateString("str_LUD_LUsSum_Formula", sFormulaTerm, sConditional)
                            sIndicatorName = LUDResourceLoader.CreateString("str_LUD_LUsSumByModel", CType(anAttribute, ICVAnalysisComponent).Name, modelProps.Name)
                            sIndicatorName = _analysis.Indicators.GetValidName(sIndicatorName, 0)

                            ' If the Analysis.AddElement selects a name that already exists then an error will be thrown
                            anIndicator = GenerateIndicator(sIndicatorName, sFormula, CType(anAttribute, ICVElement).Units, anAttribute.Decimals, anAttribute.Layer)

                            ' Process the Layer Sum Chart.
                            GenerateChart(CType(anAttribute, ICVAnalysisComponent).Name, anIndicator, ecv_LUChartType.LUsSum, lupLuppt, modelProps.Name, colorMap)

                            If Not anIndicator Is Nothing AndAlso Not Me._indicatorsQueue.Contains(anIndicator) Then
                                Me._indicatorsQueue.Add(anIndicator)
                            End If
                        Next modelProps
                    End If

                    ' Weighted Averages
                    If lupLuppt.Summary_LUsAvg Then
                        ' possible aggregation function.
                        sChartName = LUDResourceLoader.CreateString("str_LUD_LUsMedian", CType(anAttribute, ICVAnalysisComponent).Name)
                        sChartName = _analysis.Charts.GetValidName(sChartName, 0)

                        For Each modelProps As LUDModelProperties In luModelPropList.GetSelectedLUDModels()

                            ' this should be moved up a level of course, it's identical for all loops - shouldnt' need to get it an infinte ammount of times!!!!
                            sConditional = "[ " & GetFormulaString(_currentLayer.Attributes(_sLANDUSENAME)) & " ]"
                            sConditional = sConditional & " = """ & modelProps.Name + """ "

                            ' need to get the formula here b/c it can be custom and not jsut a straight formulaTerm as u would expect
                            ' need to intercept special case formulas based on drivers, in this case the formula would not be formulaTerm based, but driver based in that it handle var substition correctly.
                            GetWeightingAttrNames(anAttribute.FieldAlias, arg1, arg2)
                            If arg1 <> "" Then
                                sFormula = String.Format("WeightedMedian ( [ Attribute:{0}:{1} ], [ Attribute:{0}:{2} ], where ( {3} ) )", _
                                                        _currentLayer.Name, arg1, arg2, sConditional)
                            Else
                                sFormula = LUDResourceLoader.CreateString("str_LUD_LUsMedian_Formula", sFormulaTerm, sConditional)
                            End If
                            sIndicatorName = LUDResourceLoader.CreateString("str_LUD_LUsMedianByModel", CType(anAttribute, ICVAnalysisComponent).Name, modelProps.Name)
                            sIndicatorName = _analysis.Indicators.GetValidName(sIndicatorName, 0)

                            ' Verify that a substitute name will be used if an indicator already exists with the specified name used above
                            anIndicator = GenerateIndicator(sIndicatorName, sFormula, CType(anAttribute, ICVElement).Units, anAttribute.Decimals, anAttribute.Layer)

                            ' Generate the chart
                            GenerateChart(CType(anAttribute, ICVAnalysisComponent).Name, anIndicator, ecv_LUChartType.LUsMedian, lupLuppt, modelProps.Name, colorMap)

                            If Not anIndicator Is Nothing AndAlso Not Me._indicatorsQueue.Contains(anIndicator) Then ' this test seems not good enough - even if generate fails, i believe it still may in the instance of having a name exists problem, create a new indicator with a NEW name!!!!
                                Me._indicatorsQueue.Add(anIndicator)
                            End If

                        Next modelProps
                    End If

                End If

            Next lupLuppt
        Catch ex As Exception
            CVError.ShowError(_formsManager.AppWindow, LUDResourceLoader.CreateString("err_LUDEngine_ProcessSummaryIndicators", _currentLayer.Name), ex, ecv_ErrorLevel.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' Deletes this layer's LUD indicators and every chart that shows only those indicators.
    ''' </summary>
    Private Sub RemoveOldElements()
        Try
            Dim chartItem As ICVChartItem = Nothing
            Dim isOldChart As Boolean = False
            Dim aChartArrayList As New ArrayList()
            Dim anIndicatorArrayList As New ArrayList()
            Dim sCategory As String = Nothing

            ' Store the charts and indicators that are going to be deleted.
            ' Gets ready to delete the old charts.
            sCategory = LUDResourceLoader.CreateString("str_LUDLayerCategory", _currentLayer.Name)

            ' Only indicators in the per-layer LUD category are collected. Indicators created
            ' without a layer go to the general category and are never removed here.
            If _analysis.Categories(sCategory) Is Nothing = False Then
                anIndicatorArrayList.AddRange(_analysis.Categories(sCategory).GetIndicators())
            End If


            For Each aChart As ICVChart In _analysis.Charts
                isOldChart = True

                ' Determine whether the chart shows only indicators that are going to be deleted.
                For Each chartItem In aChart.Items
                    ' A chart is old only when every item shows an indicator from this layer's
                    ' category. A chart with no items keeps isOldChart True and is removed as
                    ' well.
                    If Not TypeOf chartItem.Element Is ICVIndicator OrElse Not anIndicatorArrayList.Contains(CType(chartItem.Element, ICVIndicator)) Then
                        isOldChart = False
                        Exit For
                    End If
                Next chartItem

                If isOldChart = True Then
                    aChartArrayList.Add(aChart)
                End If
            Next aChart

            For Each anIndicator As ICVIndicator In anIndicatorArrayList
                ' The alert has to be captured before removal, because removal is what drops it
                ' from the analysis.
                StoreAlert(anIndicator.Name, ecv_ComponentType.Indicator)
                _analysis.Indicators.Remove(anIndicator)
            Next anIndicator


            ' Charts are removed after the indicators.
            For Each aChart As ICVChart In aChartArrayList
                _analysis.Charts.Remove(aChart)
            Next aChart

        Catch ex As Exception
            CVError.ShowError(_formsManager.AppWindow, LUDResourceLoader.CreateString("err_LUDEngine_RemoveOldElements", _currentLayer.Name), ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Writes model constants and static item values into the base-scenario features, land use by
    ''' land use.
    ''' </summary>
    Private Sub SyncExistingLandUses()

        Try
            ' Updates the land use model attributes.
            Dim arcLayer As Object = Nothing
            Dim arcScenarioName As String = Nothing
            Dim bSetAttribute As Boolean = False
            Dim cursor As ICursor = Nothing

            Dim cursorFieldIndex As Integer = 0
            Dim modelItemFieldIndexPairs As Dictionary(Of ICVLUDModelItem, Integer) = Nothing
            Dim cursorFieldName As String = Nothing
            Dim filter As IQueryFilter = Nothing
            Dim fieldValue As Object
            Dim feature As IRow = Nothing
            Dim table As ITable = Nothing
            Dim cvAttributes As New ArrayList()

            Dim modelPerDUCountFieldIndex As Integer = 0
            Dim modelPerDUDensityFieldIndex As Integer = 0
            Dim modelPerAreaCountFieldIndex As Integer = 0
            Dim modelPerAreaDensityFieldIndex As Integer = 0
            Dim modelPerEECountFieldIndex As Integer = 0
            Dim modelPerEEDensityFieldIndex As Integer = 0

            Dim modelPerDUCountValue As Double = 0
            Dim modelPerDUDensityValue As Double = 0
            Dim modelPerAreaCountValue As Double = 0
            Dim modelPerAreaDensityValue As Double = 0
            Dim modelPerEECountValue As Double = 0
            Dim modelPerEEDensityValue As Double = 0

            ' Cycles through all features that meet the query filters.
            arcScenarioName = _analysis.Scenarios.BaseScenario.Name
            ' Only the base scenario's ArcGIS layer is updated.
            arcLayer = _currentLayer.GetArcLayer(arcScenarioName)
            If Not TypeOf arcLayer Is IFeatureLayer Then
                Exit Sub
            End If

            table = CType(CType(arcLayer, IFeatureLayer).FeatureClass, ITable)
            filter = Nothing

            ' The filter is only created when the table has the scenario field. Without that field
            ' the method returns before writing anything and before UpdateAnalysis.
            If table.FindField(AnalysisWorkspace.ScenarioFieldName) <> -1 Then
                filter = New QueryFilter
            End If

            If filter Is Nothing OrElse Not _currentLayer.Attributes.Contains(_sLANDUSENAME) Then Exit Sub

            For Each aLUDModel As LUDModelProperties In _luLayerList.GetLandUseLayer(_currentLayer).LUDModelPropList
                Try

                    cursor = Nothing
                    ' Single quotes in the land-use name are doubled for the SQL literal. For
                    ' example, O'Hara becomes 'O''Hara'.
                    filter.WhereClause = _currentLayer.Attributes(_sLANDUSENAME).FieldName & "='" & Replace(aLUDModel.Name, "'", "''") & "'"
                    ' The second argument False asks for a non-recycling cursor, so each NextRow
                    ' returns its own row object.
                    cursor = table.Update(filter, False)

                    If cursor Is Nothing Then Throw New Exception("Invalid layer or invalid Land-Use name")

                Catch ex As Exception
                    CVError.ShowError(_formsManager.AppWindow, "Invalid layer or invalid Land-Use name", ex, ecv_ErrorLevel.Critical)
                    Exit Sub
                End Try

                ' A land use with no matching feature is skipped without any field lookups.
                feature = cursor.NextRow
                If Not feature Is Nothing Then

                    modelItemFieldIndexPairs = New Dictionary(Of ICVLUDModelItem, Integer)

                    For Each modelItem As ICVLUDModelItem In aLUDModel.GetSelectedItems()
                        ' Only static, non-formula, non-required items that already have an
                        ' attribute get written to features. Dynamic and formula items are
                        ' computed by the scheduler instead.
                        If Not modelItem.Attribute Is Nothing AndAlso Not modelItem.IsDynamic AndAlso Not modelItem.IsFormulaBased AndAlso Not modelItem.Required Then

                            cursorFieldName = modelItem.Attribute.FieldName
                            cursorFieldIndex = cursor.FindField(cursorFieldName)

                            ' A missing field releases the cursor and throws to the outer Catch.
                            ' That stops the sync for all remaining land uses.
                            If cursorFieldIndex < 0 Then
                                Dim sMsg As String = "Cannot find cursor field (" & cursorFieldName & ") for: " & CType(modelItem.Attribute, ICVElement).ToString() & " in: " & _currentLayer.Name
                                If Not cursor Is Nothing Then
                                    Marshal.ReleaseComObject(cursor)
                                End If
                                Throw New Exception(sMsg)
                            Else
                                ' Sets the index of the modelItem.Attribute to a new layer.
                                modelItemFieldIndexPairs(modelItem) = cursorFieldIndex
                            End If
                        End If
                    Next modelItem

                    modelPerDUCountFieldIndex = -1
                    If IsNumeric(aLUDModel.DUPerFeature) Then
                        modelPerDUCountFieldIndex = cursor.FindField(_processData.ModelDUCount.FieldName)
                        modelPerDUCountValue = Double.Parse(aLUDModel.DUPerFeature)
                        ' Each numeric model property both records its field index for the writes
                        ' below and adds its attribute to cvAttributes. A non-numeric property
                        ' keeps the index at -1, so the loop never writes that field.
                        cvAttributes.Add(_processData.ModelDUCount)
                    End If

                    modelPerDUDensityFieldIndex = -1
                    If IsNumeric(aLUDModel.DUPerArea) Then
                        modelPerDUDensityFieldIndex = cursor.FindField(_processData.ModelDUDensity.FieldName)
                        modelPerDUDensityValue = Double.Parse(aLUDModel.DUPerArea)
                        cvAttributes.Add(_processData.ModelDUDensity)
                    End If

                    modelPerAreaCountFieldIndex = -1
                    If IsNumeric(aLUDModel.ComAreaPerFeature) Then
                        modelPerAreaCountFieldIndex = cursor.FindField(_processData.ModelFACount.FieldName)
                        modelPerAreaCountValue = Double.Parse(aLUDModel.ComAreaPerFeature)
                        cvAttributes.Add(_processData.ModelFACount)
                    End If

                    modelPerAreaDensityFieldIndex = -1
                    If IsNumeric(aLUDModel.FAR) Then
                        modelPerAreaDensityFieldIndex = cursor.FindField(_processData.ModelFAR.FieldName)
                        modelPerAreaDensityValue = Double.Parse(aLUDModel.FAR)
                        cvAttributes.Add(_processData.ModelFAR)
                    End If

                    modelPerEECountFieldIndex = -1
                    If IsNumeric(aLUDModel.EEPerFeature) Then
                        modelPerEECountFieldIndex = cursor.FindField(_processData.ModelEECount.FieldName)
                        modelPerEECountValue = Double.Parse(aLUDModel.EEPerFeature)
                        cvAttributes.Add(_processData.ModelEECount)
                    End If

                    modelPerEEDensityFieldIndex = -1
                    If IsNumeric(aLUDModel.SpacePerEE) Then
                        modelPerEEDensityFieldIndex = cursor.FindField(_processData.ModelEEDensity.FieldName)
                        modelPerEEDensityValue = Double.Parse(aLUDModel.SpacePerEE)
                        cvAttributes.Add(_processData.ModelEEDensity)
                    End If


                    ' Every feature of this land use gets the same treatment. A static item field
                    ' is written only when it differs from the item's value, while the numeric
                    ' model constants below are written every time.
                    While Not feature Is Nothing
                        For Each item As ICVLUDModelItem In modelItemFieldIndexPairs.Keys
                            Try
                                bSetAttribute = False
                                fieldValue = feature.get_Value(modelItemFieldIndexPairs(item))

                                ' A null cell is always filled, whatever the attribute's data
                                ' type.
                                If Convert.IsDBNull(fieldValue) Then
                                    ' Null value... set it
                                    bSetAttribute = True
                                Else
                                    ' Value is not null.  Check to see if it's the same as the LUDModelItem's value
                                    ' converted to the attribute's DataType.

                                    Select Case item.Attribute.DataType
                                        Case ecv_FieldType.Double
                                            ' A Float field that holds any runtime type other than
                                            ' Double counts as different and is rewritten. The
                                            ' other numeric cases follow the same rule with their
                                            ' own type.
                                            If Not (TypeOf fieldValue Is Double) OrElse Convert.ToDouble(fieldValue) <> Convert.ToDouble(GetFieldValue(item.Value, ecv_FieldType.Double)) Then
                                                bSetAttribute = True
                                            End If
                                        Case ecv_FieldType.Integer
                                            ' The item value is parsed as a Double and then
                                            ' rounded by Convert.ToInt32, so a stored 3 and an
                                            ' item value of "2.6" compare equal and the row is
                                            ' left alone.
                                            If Not (TypeOf fieldValue Is Integer) OrElse Convert.ToInt32(fieldValue) <> Convert.ToInt32(GetFieldValue(item.Value, ecv_FieldType.Double)) Then
                                                bSetAttribute = True
                                            End If
                                        Case ecv_FieldType.Single
                                            If Not (TypeOf fieldValue Is Single) OrElse Convert.ToSingle(fieldValue) <> Convert.ToSingle(GetFieldValue(item.Value, ecv_FieldType.Double)) Then
                                                bSetAttribute = True
                                            End If
                                        Case ecv_FieldType.SmallInteger
                                            If Not (TypeOf fieldValue Is Int16) OrElse Convert.ToInt16(fieldValue) <> Convert.ToInt16(GetFieldValue(item.Value, ecv_FieldType.Double)) Then
                                                bSetAttribute = True
                                            End If
                                        Case ecv_FieldType.String
                                            If TypeOf fieldValue Is String AndAlso Convert.ToString(fieldValue) <> Convert.ToString(GetFieldValue(item.Value, ecv_FieldType.Double)) Then
                                                bSetAttribute = True
                                            End If

                                    End Select
                                End If

                                If bSetAttribute Then
                                    If Not cvAttributes.Contains(item.Attribute) Then cvAttributes.Add(item.Attribute)
                                    feature.set_Value(modelItemFieldIndexPairs(item), GetFieldValue(item.Value, item.Attribute.DataType))
                                End If

                            Catch ex As Exception
                                ' Any failure on one item ends the whole sync. Later features and
                                ' land uses keep their old values, and UpdateAnalysis is not
                                ' reached.
                                CVError.ShowError(_formsManager.AppWindow, LUDResourceLoader.CreateString("err_AddLUValue", _currentLayer.Name), ex, ecv_ErrorLevel.Critical)
                                Exit Sub
                            End Try
                        Next item

                        If modelPerDUCountFieldIndex >= 0 Then feature.set_Value(modelPerDUCountFieldIndex, modelPerDUCountValue)
                        If modelPerDUDensityFieldIndex >= 0 Then feature.set_Value(modelPerDUDensityFieldIndex, modelPerDUDensityValue)
                        If modelPerAreaCountFieldIndex >= 0 Then feature.set_Value(modelPerAreaCountFieldIndex, modelPerAreaCountValue)
                        If modelPerAreaDensityFieldIndex >= 0 Then feature.set_Value(modelPerAreaDensityFieldIndex, modelPerAreaDensityValue)
                        If modelPerEECountFieldIndex >= 0 Then feature.set_Value(modelPerEECountFieldIndex, modelPerEECountValue)
                        If modelPerEEDensityFieldIndex >= 0 Then feature.set_Value(modelPerEEDensityFieldIndex, modelPerEEDensityValue)

                        Try
                            ' RowUpdate sees the edited row before UpdateRow stores it.
                            ' cvAttributes is never cleared inside this call, so it holds every
                            ' attribute touched for all land uses processed so far.
                            _analysis.RowUpdate(feature, cvAttributes)
                            cursor.UpdateRow(feature)

                            ' GetNext
                            feature = cursor.NextRow()
                        Catch ex As Exception
                            CVError.ShowError(_formsManager.AppWindow, "Error updating the records for the layer '" & _currentLayer.Name & "'.", ex, ecv_ErrorLevel.Critical)
                            Exit Sub
                        End Try
                    End While
                End If
            Next aLUDModel

            ' Runs once after all land uses have been written, and only when no step above exited
            ' early.
            _analysis.UpdateAnalysis(False)

        Catch ex As Exception
            CVError.ShowError(_formsManager.AppWindow, LUDResourceLoader.CreateString("err_LUDEngine_SyncExistingLandUses", _currentLayer.Name), ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub

#Region " Create Parameter Attributes "
    ''' <summary>
    ''' Replaces any same-named attribute on the layer with a fresh one and queues it for
    ''' scheduling. Returns Nothing when the parameter or layer is missing or when creation fails.
    ''' </summary>
    Public Function CreateParamAttribute(ByVal aParam As AttributeParams, ByVal aLayer As ICVLayer) As ICVAttribute
        Dim aAttribute As ICVAttribute = Nothing
        Dim sParamName As String = Nothing

        Try
            If Not aParam Is Nothing AndAlso Not aLayer Is Nothing Then

                sParamName = GetCleanName(aParam.Name)

                ' Check the layer to see if the attribute already exists in that Layer.
                If aLayer.Attributes.Contains(sParamName) Then

                    ' The alert is keyed "layer:name" so it can be re-linked to the new attribute
                    ' below.
                    StoreAlert(sParamName, ecv_ComponentType.Attribute, aLayer.Name)
                    aLayer.Attributes.DeleteAttribute(sParamName)

                End If

                ' Create a new Attribute.
                Select Case aParam.DataType
                    ' The third argument is the default value: "" for strings, 0 for numbers and
                    ' Nothing otherwise. Length 50 is temporary and is replaced just below.
                    Case ecv_FieldType.String
                        aAttribute = aLayer.Attributes.NewAttribute(sParamName, aParam.DataType, "", 50, True)
                    Case ecv_FieldType.SmallInteger, ecv_FieldType.Integer, ecv_FieldType.Single, ecv_FieldType.Double
                        aAttribute = aLayer.Attributes.NewAttribute(sParamName, aParam.DataType, 0, 50, True)
                    Case Else
                        aAttribute = aLayer.Attributes.NewAttribute(sParamName, aParam.DataType, Nothing, 50, True)
                End Select

                If Not aAttribute Is Nothing AndAlso aParam.ValueType = ecv_ValueType.Boolean Then
                    aAttribute.IsBoolean = True
                End If

                aAttribute.Length = aParam.Length
                aAttribute.Decimals = aParam.Decimals
                CType(aAttribute, ICVAnalysisComponent).Description = aParam.Description

                ' Create a new category.
                If Not _analysis.Categories.Contains(aParam.Category) Then
                    ' The category has to exist before it is assigned to the attribute.
                    _analysis.Categories.NewCategory(aParam.Category)
                End If

                CType(aAttribute, ICVElement).Category = aParam.Category

                CType(aAttribute, ICVElement).Units = aParam.Units

                ' Add the Attribute to the Attribute queue.
                If Not aAttribute Is Nothing AndAlso Not _attributesQueue.Contains(aAttribute) Then
                    Me._attributesQueue.Add(aAttribute)
                End If
            End If

            If Not aAttribute Is Nothing Then
                RestoreAlert(aParam.Name, ecv_ComponentType.Attribute, aAttribute, aAttribute.Layer.Name)
            End If

        Catch ex As Exception
            CVError.ShowError(_formsManager.AppWindow, LUDResourceLoader.CreateString("err_LUDEngine_CreateParamAttribute", aParam.Name, aLayer.Name), ex, ecv_ErrorLevel.Critical)
        End Try

        Return aAttribute

    End Function

    ''' <summary>
    ''' Trims the name, uses "New Element" when it is empty, cuts it to 50 characters, and turns
    ''' every character outside the allowed set into "_". For example, "Cost (per DU)" becomes "Cost
    ''' _per DU_". The replacement keeps the length, so the result stays within 50.
    ''' </summary>
    Private Shared Function GetCleanName(ByVal Name As String) As String
        Name = Name.Trim()

        ' give the element a default name since the name cannot be null or empty!
        If Name = "" Then Name = "New Element"

        ' Attribute names cannot exceed fifty characters.
        If Name.Length > 50 Then
            Name = Name.Substring(0, 50)
        End If

        ' remove offensive characters :
        '   we want to remove \, /, :, *, ?, ", <, >, or | characters
        ' be sure to escape \ characters in the replace string to keep track of
        ' the \ that are supposed to be included
        Name = System.Text.RegularExpressions.Regex.Replace(Name, "[^0-9a-zA-Z\!\@\#\$\%\^\&\*\-_\=\+\\\|\<\>\/\?\`\~\. ]", "_")

        Return Name
    End Function

    ' Conversion from the RenmeLix geometry type to the ESRI geometry type.
    Private Function GetESRIGeometryType(ByVal aLayer As ICVLayer) As ESRI.ArcGIS.Geometry.esriGeometryType
        Dim result As ESRI.ArcGIS.Geometry.esriGeometryType = Nothing
        ' Any geometry type not listed yields the enum's default value.
        Select Case aLayer.GeometryType
            Case ecv_GeometryType.MultiPoint
                result = esriGeometryType.esriGeometryMultipoint
            Case ecv_GeometryType.Null
                result = esriGeometryType.esriGeometryNull
            Case ecv_GeometryType.Point
                result = esriGeometryType.esriGeometryPoint
            Case ecv_GeometryType.Polygon
                result = esriGeometryType.esriGeometryPolygon
            Case ecv_GeometryType.Polyline
                result = esriGeometryType.esriGeometryPolyline
        End Select
        Return result
    End Function

#End Region

#Region " Parameter Helpers "

    ''' <summary>
    ''' A text that does not parse gives 0 for numeric types; "abc" as Integer gives 0. An unlisted
    ''' type returns a plain Object, not Nothing.
    ''' </summary>
    Private Function GetFieldValue(ByVal sValue As String, ByVal aType As ecv_FieldType) As Object
        Dim aReturnValue As Object = New Object
        Dim dResult As Double = Nothing ' From "System.Double"
        Dim iResult As Integer = Nothing ' From "System.Integer"
        Dim sResult As Single = Nothing ' From "System.Single"
        Dim i16Result As Short = Nothing ' From "System.Short"

        Try
            Select Case aType
                Case ecv_FieldType.Double
                    dResult = Nothing
                    Double.TryParse(sValue, dResult)
                    aReturnValue = dResult
                Case ecv_FieldType.Integer
                    iResult = Nothing
                    Integer.TryParse(sValue, iResult)
                    aReturnValue = iResult
                Case ecv_FieldType.Single
                    sResult = Nothing
                    Single.TryParse(sValue, sResult)
                    aReturnValue = sResult
                Case ecv_FieldType.SmallInteger
                    i16Result = Nothing
                    Int16.TryParse(sValue, i16Result)
                    aReturnValue = i16Result
                Case ecv_FieldType.String
                    ' Strings pass through unchanged.
                    aReturnValue = sValue
            End Select

        Catch ex As Exception
            CVError.ShowError(_formsManager.AppWindow, LUDResourceLoader.CreateString("err_LUDEngine_GetFieldValue", sValue), ex, ecv_ErrorLevel.Critical)
        End Try

        Return aReturnValue
    End Function

    ''' <summary>
    ''' Appended to every attribute formula after a blank line. If loading the resource fails, only
    ''' the two newlines are returned.
    ''' </summary>
    Private Function GetFormulaComment(ByVal sLayerName As String) As String
        Dim sComment As String = Nothing

        sComment = Environment.NewLine & Environment.NewLine

        Try

            sComment = sComment & LUDResourceLoader.CreateString("str_AttributeFormulaComment", sLayerName)

        Catch ex As Exception
            CVError.ShowError(_formsManager.AppWindow, LUDResourceLoader.CreateString("err_LUDEngine_GetFormulaComment", sLayerName), ex, ecv_ErrorLevel.Critical)
        End Try

        Return sComment
    End Function

    ''' <summary>
    ''' Returns "" for Nothing. Callers treat "" as "no reference".
    ''' </summary>
    Private Function GetFormulaString(ByVal anElement As ICVElement) As String
        Dim anElementList As ArrayList = New ArrayList()
        Dim result As String = ""

        If anElement IsNot Nothing Then
            anElementList.Add(anElement)
            result = RenmeLix.AnalysisUI.FormulaHelper.CreateElementString(anElementList, ecv_ComponentType.All)
        End If

        Return result
    End Function

    ''' <summary>
    ''' Names longer than 50 characters are cut to 50 first.
    ''' </summary>
    Private Function GetIndicatorReference(ByVal sElemName As String, ByVal sElemCategory As String, ByVal sElemDescription As String) As ICVIndicator
        ' Creates the indicator.  Returns an indicator reference.
        Dim anIndicator As ICVIndicator = Nothing
        Dim sNewName As String

        ' The same 50-character limit as attributes. Two names that share their first 50
        ' characters resolve to the same indicator.
        If sElemName.Length > 50 Then
            sNewName = sElemName.Substring(0, 50)
        Else
            sNewName = sElemName

        End If

        Try
            ' An existing indicator is reused, and its category and description are reset. The
            ' caller then overwrites its formula.
            If _analysis.Indicators.Contains(sNewName) Then
                anIndicator = _analysis.Indicators(sNewName)
                anIndicator.Category = sElemCategory
                CType(anIndicator, ICVAnalysisComponent).Description = sElemDescription
            Else
                ' Create a new Element.
                anIndicator = _analysis.Indicators.NewIndicator(sNewName, sElemCategory, sElemDescription, "", "")
                RestoreAlert(sNewName, ecv_ComponentType.Indicator, anIndicator)
            End If

        Catch ex As Exception
            CVError.ShowError(_formsManager.AppWindow, LUDResourceLoader.CreateString("err_LUDEngine_GetIndicatorReference", sElemName), ex, ecv_ErrorLevel.Critical)
        End Try

        Return anIndicator

    End Function

    ''' <summary>
    ''' Returns one fifth of a span rounded up on its leading digit.
    ''' </summary>
    Private Function GetYStep(ByVal theValue As Double) As Double
        Dim dResult As Double = 0

        Try
            ' Gets the decimal places until the first digit on the right is not zero.
            ' Create the max value.
            Dim powerOfTens As Double = 0
            Dim firstNonZeroIntValue As Double = 0
            Dim yRef As Double = 0
            Dim orderOfTens As Integer = 0
            yRef = theValue
            orderOfTens = 0
            powerOfTens = 1
            ' Divides by rising powers of ten until the quotient drops below 1, so yRef ends in
            ' [0, 1). For 350 the loop stops at orderOfTens 3: yRef is 0.35, CInt(3.6) gives 4,
            ' the top is 4 * 1000 / 10 = 400 and the step is 400 / 5 = 80. Zero or negative input
            ' never enters the loop.
            Do Until yRef < 1
                orderOfTens += 1
                powerOfTens = Math.Pow(10, orderOfTens)
                yRef = theValue / powerOfTens
            Loop

            'The parenthesis round the yRef and add one to the most proximal decimal place value
            'and multiply it by 10.
            firstNonZeroIntValue = Convert.ToDouble(Convert.ToInt32((yRef + 0.01) * 10))
            'If the yRef fraction is zero for all 10 decimal places multiply the value by itself

            If firstNonZeroIntValue = 0 Then
                ' The rounded tenth is 0 when yRef is below 0.05. Then the raw range is split in
                ' five instead: a range of 0 gives a step of 0, and 0.02 gives 0.004.
                ' Convert.ToInt32 rounds halves to even.
                firstNonZeroIntValue = theValue
            Else
                ' Otherwise multiply the value added to the orderOfTens and place that
                ' decimal place holder value into the x position then subtract 1 from to create the 0 for the new y-max
                firstNonZeroIntValue = firstNonZeroIntValue * powerOfTens / 10

            End If

            ' Divides the Y-max by 5 to create five y-steps
            dResult = firstNonZeroIntValue / 5

        Catch ex As Exception
            CVError.ShowError(_formsManager.AppWindow, LUDResourceLoader.CreateString("err_LUDEngine_GetYStep", Convert.ToString(theValue)), ex, ecv_ErrorLevel.Critical)
        End Try

        Return dResult
    End Function

    ''' <summary>
    ''' A Public Shared member that shadows the Visual Basic IsNumeric inside this class.
    ''' Culture-aware Double parsing decides whether a model setting is a constant (true) or a field
    ''' name (false).
    ''' </summary>
    Public Shared Function IsNumeric(ByVal sValue As String) As Boolean
        ' Checks to see if the string is numeric and is not a constant.
        Dim theNumber As Double = -1

        ' An empty or Nothing value is not numeric, so callers treat it as a field name.
        Return Double.TryParse(sValue, theNumber)
    End Function

    ''' <summary>
    ''' Restores an alert that was deleted silently throughout the process.
    ''' </summary>
    ''' <param name="sElemName">Name of the Alert.</param>
    ''' <param name="ElemType">ComponentType.</param>
    ''' <param name="theLinkElement">ICVElement.</param>
    Private Sub RestoreAlert(ByVal sElemName As String, ByVal ElemType As ecv_ComponentType, ByVal theLinkElement As ICVElement)

        RestoreAlert(sElemName, ElemType, theLinkElement, "")

    End Sub

    ''' <summary>
    ''' Restores an alert that was deleted silently throughout the process.
    ''' </summary>
    ''' <param name="sElemName">Name of the Alert.</param>
    ''' <param name="ElemType">ComponentType.</param>
    ''' <param name="theLinkElement">ICVElement.</param>
    ''' <param name="sLayerName">Name of the Layer.</param>
    Private Sub RestoreAlert(ByVal sElemName As String, ByVal ElemType As ecv_ComponentType, ByVal theLinkElement As ICVElement, ByVal sLayerName As String)
        Try
            ' Layer attributes are keyed "layer:name" and indicators by bare name. The key must be
            ' built the same way as in StoreAlert.
            If ElemType = ecv_ComponentType.Attribute And sLayerName <> "" Then
                sElemName = sLayerName & ":" & sElemName
            End If

            ' The entry stays in _alerts after it is restored.
            If _alerts.ContainsKey(sElemName) Then
                CType(_alerts(sElemName), ICVAlert).LinkElement = theLinkElement
                Dim change As New ComponentEventArgs(CType(_alerts(sElemName), ICVAlert))
                _analysis.Alerts.Add(CType(_alerts(sElemName), ICVAlert))
                _analysis.RaiseComponentAdded(change)
            End If

        Catch ex As Exception
            CVError.ShowError(_formsManager.AppWindow, LUDResourceLoader.CreateString("err_LUDEngine_RestoreAlert", sElemName), ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' An empty formula is ignored. A failed check still lets the formula be set and linked.
    ''' </summary>
    Private Sub SetAttributeFormula(ByVal anAttribute As ICVAttribute, ByVal sFormulaString As String)
        Try
            ' Set the formula string on the parameter attributes
            If Not anAttribute Is Nothing AndAlso sFormulaString <> "" Then

                ' The layer comment is appended before verification, so the verified text is
                ' exactly the text that is stored.
                sFormulaString = sFormulaString + GetFormulaComment(_currentLayer.Name)
                VerifyFormula(sFormulaString, CType(anAttribute, ICVAnalysisComponent).Name, ecv_ComponentType.Attribute, _currentLayer)
                anAttribute.SetFormulaString(sFormulaString)
                anAttribute.LinkFormula()
                _analysis.RaiseComponentChanged(New ComponentEventArgs(anAttribute))
                _processElements.Add(anAttribute)
            End If
        Catch ex As Exception
            CVError.ShowError(_formsManager.AppWindow, LUDResourceLoader.CreateString("err_LUDEngine_SetAttributeFormula", CType(anAttribute, ICVAnalysisComponent).Name), ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Stores an alert that was deleted silently.
    ''' </summary>
    ''' <param name="sElemName">Name of the Alert.</param>
    ''' <param name="ElemType">ComponentType.</param>
    Private Sub StoreAlert(ByVal sElemName As String, ByVal ElemType As ecv_ComponentType)

        StoreAlert(sElemName, ElemType, "")

    End Sub

    ''' <summary>
    ''' Stores an alert that was deleted silently.
    ''' </summary>
    ''' <param name="sElemName">Name of the Alert.</param>
    ''' <param name="ElemType">ComponentType.</param>
    ''' <param name="sLayerName">Name of the Layer.</param>
    Private Sub StoreAlert(ByVal sElemName As String, ByVal ElemType As ecv_ComponentType, ByVal sLayerName As String)

        Try

            For Each anAlert As ICVAlert In _analysis.Alerts
                ' We could optimize this code but I am pretty comfortable that the Alerts collection is fairly small 
                ' at most alerts are probably 3 levels deep
                If anAlert.LinkType = ElemType And anAlert.LinkElement.Name = sElemName Then
                    ' The bare name is compared first. The layer prefix is added only to build the
                    ' storage key.
                    If ElemType = ecv_ComponentType.Attribute And sLayerName <> "" Then
                        sElemName = sLayerName & ":" & sElemName
                    End If
                    _alerts(sElemName) = anAlert
                    ' Only the first alert linked to the element is stored.
                    Exit For
                End If
            Next anAlert

        Catch ex As Exception
            CVError.ShowError(_formsManager.AppWindow, LUDResourceLoader.CreateString("err_LUDEngine_StoreAlert", sElemName), ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub

    Private Function VerifyFormula(ByVal sFormulaString As String, ByVal sComponentName As String, ByVal Type As ecv_ComponentType, ByVal HostLayer As ICVLayer) As Boolean
        Return VerifyFormula(sFormulaString, sComponentName, Type, HostLayer, False)
    End Function

    Private Function VerifyFormula(ByVal sFormulaString As String, ByVal sComponentName As String, ByVal Type As ecv_ComponentType) As Boolean
        Return VerifyFormula(sFormulaString, sComponentName, Type, Nothing, False)
    End Function

    Private Function VerifyFormula(ByVal sFormulaString As String, ByVal sComponentName As String, ByVal Type As ecv_ComponentType, ByVal HostLayer As ICVLayer, ByVal bQuietValidate As Boolean) As Boolean
        Dim bResult As Boolean = True
        Dim sType As String = Nothing
        Dim iErrorIndex As Integer = 1
        Dim iTotalErrors As Integer = 0
        Dim sErrorsString As String = ""
        Dim aErrorCollector As ICVFormulaErrorCollector = Nothing
        Dim aFormula As ICVFormula = Nothing

        Try
            Dim aFormulaParser As ICVFormulaParser = _analysis.FormulaEngine.CreateFormulaParser(Nothing)

            ' Parse the formula and get the error collector.
            aErrorCollector = _analysis.FormulaEngine.CreateErrorCollector()
            aFormula = aFormulaParser.Parse(sFormulaString, True)

            If Type = ecv_ComponentType.Attribute Then
                ' Only layer attributes get __layer, and for them HostLayer must be set, since the
                ' error message also reads HostLayer.Name.
                aFormula.SetLocalVariable("__layer", HostLayer)
            End If

            aFormula.Verify(aErrorCollector)

            ' Fills the sErrorsString with all the errors and warnings concatenated.
            iTotalErrors = aErrorCollector.Errors.Count + aErrorCollector.Warnings.Count
            ' Warnings make the check fail just like errors do.
            If aErrorCollector.Errors.Count > 0 Then
                sErrorsString = "Triggered Error(s):" & Environment.NewLine

                For Each anError As CVFormulaVerifyException In aErrorCollector.Errors
                    sErrorsString = sErrorsString & "(" & Convert.ToString(iErrorIndex) & ") " & anError.Message & Environment.NewLine
                Next anError

                If iErrorIndex < iTotalErrors Then
                    sErrorsString = sErrorsString & Environment.NewLine
                End If

                iErrorIndex = iErrorIndex + 1
            End If

            iErrorIndex = 1
            If aErrorCollector.Warnings.Count > 0 Then
                sErrorsString = sErrorsString & "Triggered Warning(s):" & Environment.NewLine

                For Each anError As CVFormulaVerifyException In aErrorCollector.Warnings
                    sErrorsString = sErrorsString & "(" & Convert.ToString(iErrorIndex) & ") " & anError.Message & Environment.NewLine
                Next anError

                If iErrorIndex < iTotalErrors Then
                    sErrorsString = sErrorsString & Environment.NewLine
                End If

                iErrorIndex = iErrorIndex + 1
            End If

            If sErrorsString <> "" Then
                sErrorsString = Environment.NewLine & sErrorsString
                Throw New Exception(sErrorsString)
            End If

        Catch ex As Exception
            ' Creates warning message with sErrorsString and Warnings.
            bResult = False
            ' Quiet mode returns False with no message. Otherwise the error is shown and False is
            ' still returned.
            If Not bQuietValidate Then
                If Type = ecv_ComponentType.Indicator Then
                    sType = "indicator"
                ElseIf Type = ecv_ComponentType.Attribute Then
                    sType = HostLayer.Name & " layer attribute"
                Else
                    sType = "(unknown)"
                End If

                CVError.ShowError(_formsManager.AppWindow, LUDResourceLoader.CreateString("err_LUDEngine_VerifyFormula", sType, sComponentName), ex, ecv_ErrorLevel.Critical)
            Else
                Return bResult
            End If

        End Try

        Return bResult
    End Function

#End Region

#Region " Item Verifiers "

    ''' <summary>
    ''' Creates the item's attribute on the chosen layer when it is missing, and queues it for
    ''' scheduling.
    ''' </summary>
    Private Sub VerifyItemAttribute(ByVal aModelItem As ICVLUDModelItem, ByVal aLayer As ICVLayer)
        ' Verifies the model item's attribute.  If the attribute doesn't exist, create one.
        Dim anAttribute As ICVAttribute = Nothing
        Dim layerToWorkWith As ICVLayer = Nothing

        Try
            ' Checks to see if the LUDModel item and the attribute are not null.
            If aModelItem Is Nothing Then
                Exit Sub
            End If

            ' Sets the correct layer.
            If Not aModelItem.Layer Is Nothing Then layerToWorkWith = aModelItem.Layer
            ' The layer passed in wins over the item's own layer. With neither, nothing is
            ' created.
            If Not aLayer Is Nothing Then layerToWorkWith = aLayer

            If layerToWorkWith Is Nothing Then
                Exit Sub
            End If

            ' Nothing is created when the item already has an attribute, is not included in the
            ' model, or the layer already has an attribute with the item's name.
            If Not aModelItem.AttributeExists AndAlso aModelItem.IncludeInModel AndAlso Not layerToWorkWith.Attributes.Contains(aModelItem.Name) Then

                Select Case aModelItem.DataType
                    Case ecv_FieldType.String
                        ' Only strings use the item's own length. Numeric and other types get 50.
                        anAttribute = layerToWorkWith.Attributes.NewAttribute(aModelItem.Name, aModelItem.DataType, "", aModelItem.Length, True)
                    Case ecv_FieldType.SmallInteger, ecv_FieldType.Integer, ecv_FieldType.Single, ecv_FieldType.Double
                        anAttribute = layerToWorkWith.Attributes.NewAttribute(aModelItem.Name, aModelItem.DataType, 0, 50, True)
                    Case Else
                        anAttribute = layerToWorkWith.Attributes.NewAttribute(aModelItem.Name, aModelItem.DataType, Nothing, 50, True)
                End Select

                If Not anAttribute Is Nothing AndAlso aModelItem.ValueType = ecv_ValueType.Boolean Then
                    anAttribute.IsBoolean = True
                End If

                ' Resets the attribute.
                aModelItem.ResetAttribute()

                If Not anAttribute Is Nothing Then
                    RestoreAlert(aModelItem.Name, ecv_ComponentType.Attribute, anAttribute, anAttribute.Layer.Name)
                End If

                If Not anAttribute Is Nothing AndAlso Not Me._attributesQueue.Contains(anAttribute) Then
                    ' Add the Attribute to the Attribute queue
                    Me._attributesQueue.Add(anAttribute)
                End If

            End If

        Catch ex As Exception
            CVError.ShowError(_formsManager.AppWindow, LUDResourceLoader.CreateString("err_LUDEngine_VerifyItemAttribute", aModelItem.Name), ex, ecv_ErrorLevel.Critical)
        End Try

    End Sub

#End Region

#End Region

End Class
