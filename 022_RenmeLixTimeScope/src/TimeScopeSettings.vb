' Gives each feature of a chosen layer a build date in every scenario, and turns a 0/1 "built"
' flag into a formula that compares that date with a continuous "current year" assumption. The
' class owns the layer collection and the ID of that assumption. Load and Save round-trip both
' through a settings dictionary. Units, MinYear, MaxYear and Increment read and write the
' assumption's range once it exists, and private fields before that. RunLayer is the main path: it
' calls SetupAnalysis if no assumption is linked, then SetupLayer (fields, symbology, built-count
' indicator, report), then orders, dates and stores features per scenario and reschedules the
' built attribute; RemoveLayer undoes the symbology and indicators.
Imports System
Imports System.Text.RegularExpressions
Imports System.Resources
Imports System.Drawing

Imports RenmeLix.Analysis
Imports RenmeLix.Analysis.AnalysisWorkspace

Imports RenmeLix.Utility
Imports RenmeLix.BasicUI
Imports RenmeLix.AnalysisUI

Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.esriSystem

''' <summary>
''' Holds the TimeScope state of one analysis; Dispose releases the main layer collection and drops
''' the analysis reference.
''' </summary>
Public Class TimeScopeSettings
    Implements IDisposable

    ''' <summary>
    ''' Field holding each feature's build date: RunLayer writes it per scenario, and both report
    ''' kinds count features whose value is at or below a given date.
    ''' </summary>
    Public Const TS_BUILD_NAME As String = "TS_BUILD_DATE"
    ''' <summary>
    ''' Field holding the 0/1 built flag; its formula compares the build date with the assumption,
    ''' and the symbology methods look for this field among renderer fields.
    ''' </summary>
    Public Const TS_BUILT_NAME As String = "TS_BUILT"
    ''' <summary>
    ''' Field holding the ordering key for the Ask and Custom order types; SetupLayer creates it and
    ''' may give it the custom order formula.
    ''' </summary>
    Public Const TS_ORDER_NAME As String = "TS_ORDER"

    ''' <summary>
    ''' Category given to every attribute, indicator and assumption this class creates, and used as
    ''' the progress bar title.
    ''' </summary>
    Public Const TS_CATEGORY As String = "TimeScope"
    ''' <summary>
    ''' The built formula refers to the assumption by its name, so this name ends up inside
    ''' attribute formulas.
    ''' </summary>
    Public Const TS_ASSUMPTION_NAME As String = "TimeScope Time"     'TS assumption name

    ''' <summary>
    ''' Main layer collection, cleared and refilled on every Load and written out by Save.
    ''' </summary>
    Private _Layers As TimeScopeLayerCollection
    Private _Analysis As ICVAnalysis
    ''' <summary>
    ''' Per-scenario layer collections, keyed by the scenario object and created lazily by
    ''' GetLayers.
    ''' </summary>
    Private _Scenarios As New Dictionary(Of ICVScenario, TimeScopeLayerCollection)
    ''' <summary>
    ''' ID of the linked assumption; the empty Guid means none is linked, and the Assumption
    ''' property resolves it on every read.
    ''' </summary>
    Private _AsmpID As Guid
    ''' <summary>
    ''' Last failure text set by RunLayer or SetupLayer, read back through ErrorMessage after a
    ''' False return.
    ''' </summary>
    Private _Message As String
    Private _HideRefLayers As Boolean

    ''' <summary>
    ''' Fallback range used only while no assumption exists: the current year through thirty years
    ''' on, in steps of one.
    ''' </summary>
    Private _MinYear As Double = DateTime.Now.Year
    Private _MaxYear As Double = DateTime.Now.Year + 30
    Private _Increment As Double = 1
    Private _Units As String = "Year"

    ''' <summary>
    ''' The assumption link starts empty, so the first RunLayer or SetupAnalysis call creates one.
    ''' </summary>
    Public Sub New(ByVal analysis As ICVAnalysis)
        _Analysis = analysis
        _AsmpID = Guid.Empty
        _Layers = New TimeScopeLayerCollection(Me)
    End Sub

    ''' <summary>
    ''' Restores the layer list, the hide flag and the assumption link from a saved dictionary, then
    ''' refreshes the range fields so they match the live assumption or the defaults.
    ''' </summary>
    Public Sub Load(ByVal settings As System.Collections.IDictionary)
        Dim oLayersSettings As System.Collections.IDictionary = Nothing
        Dim oRange As ICVContinuousRange = Nothing

        'Load() is called more than once:
        ' 1) for each new scenario begun by CV, in alphabetical order
        ' 2) for a new CV scenario added by CheckCVScenarios() in upper class
        _Layers.Clear()
        ' The link is reset first because an earlier scenario's Load may have set it, and a
        ' dictionary without an "Assumption" entry must leave it empty.
        _AsmpID = Guid.Empty

        ' Each key is read only when it has a value, so a dictionary saved without layers or the
        ' hide flag leaves those parts at their cleared or current state.
        If Not settings.Item("Layers") Is Nothing Then
            oLayersSettings = DirectCast(settings.Item("Layers"), System.Collections.IDictionary)
            _Layers.Load(_Analysis, oLayersSettings)
        End If

        If Not settings.Item("HideRefLayers") Is Nothing Then
            HideReferenceLayers = Convert.ToBoolean(settings.Item("HideRefLayers"))
        End If

        'If the assumption details have been saved, then check if they
        ' have changed.
        If Not settings.Item("Assumption") Is Nothing Then
            ' Save writes the Guid as text, so an empty Guid saved earlier parses back to the
            ' empty Guid and leaves no assumption linked.
            _AsmpID = New Guid(Convert.ToString(settings.Item("Assumption")))
            ' If the saved assumption still exists in the analysis, its live range wins over the
            ' field values.
            If Not Assumption Is Nothing Then
                oRange = DirectCast(Assumption.Range, ICVContinuousRange)
                _MinYear = oRange.Minimum
                _MaxYear = oRange.Maximum
                _Increment = oRange.Increment
            End If
        End If

        'no assumption in analysis and no settings saved in cvz file
        If Assumption Is Nothing Then
            ' Also covers a saved ID whose assumption has since been deleted, because Assumption
            ' then returns Nothing.
            _MinYear = (Date.Now()).Year
            _MaxYear = _MinYear + 30
            _Increment = 1
        End If

    End Sub

    ''' <summary>
    ''' Writes the three keys Load reads back; the layer settings go into a fresh Hashtable nested
    ''' under "Layers".
    ''' </summary>
    Public Sub Save(ByVal settings As System.Collections.IDictionary)
        Dim oLayersSettings As System.Collections.Hashtable

        oLayersSettings = New Hashtable()
        _Layers.Save(oLayersSettings)
        settings.Item("Layers") = oLayersSettings
        ' Stored as text so Load can rebuild it with New Guid; with no assumption linked this
        ' stores the empty Guid.
        settings.Item("Assumption") = _AsmpID.ToString
        settings.Item("HideRefLayers") = HideReferenceLayers
    End Sub

    ''' <summary>
    ''' Makes sure the TimeScope assumption exists and that its range matches MinYear, MaxYear and
    ''' Increment, creating it from the fallback fields if needed.
    ''' </summary>
    Public Sub SetupAnalysis()
        Dim oAsmp As ICVAssumption = Nothing
        Dim bCreatedAsmp As Boolean = False
        Dim oRange As ICVContinuousRange

        ' A new assumption takes its labels from the fallback fields; an existing one only has its
        ' units refreshed.
        If Assumption Is Nothing Then
            'Create an assumption and mark it as having no impact on the scenario
            oAsmp = _Analysis.Assumptions.NewAssumption(TS_ASSUMPTION_NAME, ecv_RangeType.Continuous, _
                                                            False, TS_CATEGORY, "Current Year for TimeScope Analysis", _Units)

            ' Zero decimals, because the assumption value is a year-like number compared directly
            ' with build dates.
            oAsmp.Decimals = 0
            oAsmp.MinLabel = _MinYear.ToString
            oAsmp.MaxLabel = _MaxYear.ToString
            oAsmp.DefaultLabel = _MinYear.ToString

            ' Storing the ID is what links the assumption; every later Assumption read goes
            ' through it.
            _AsmpID = oAsmp.ID
            bCreatedAsmp = True
        Else
            oAsmp = Assumption
            oAsmp.Units = _Units
        End If

        'Assert: The assumption has been added.  Now, set its range.
        oRange = DirectCast(oAsmp.Range, ICVContinuousRange)
        ' The range comes from the fallback fields in both branches, so an existing assumption is
        ' reset to whatever those fields hold.
        oRange.Minimum = _MinYear
        oRange.Maximum = _MaxYear
        oRange.Default = _MinYear
        oRange.Increment = _Increment

        'We should always fire a change for the assumption since we've possibly modified the values just now.
        Analysis.RaiseComponentChanged(New ComponentEventArgs(oAsmp))

        'If we created the assumption just now, we should ensure that the default value is set
        If bCreatedAsmp Then
            ' Done after the range is set so that a new assumption's current value becomes
            ' _MinYear.
            oAsmp.SetValuesToDefault()
        End If
    End Sub

    ''' <summary>
    ''' Decides whether TimeScope can take over a layer's renderer: simple renderers and
    ''' unique-value renderers are accepted, but a three-field unique-value renderer only if one of
    ''' its fields is the TS_BUILT field.
    ''' </summary>
    Public Function CanModifySymbology(ByVal layer As ICVLayer) As Boolean
        Dim oRend As IFeatureRenderer
        Dim uvRend As IUniqueValueRenderer
        Dim bCouldBeUs As Boolean
        Dim iField As Integer
        Dim oBuiltAttribute As ICVAttribute

        ' Uses the layer's default arc layer, not a scenario-specific one.
        oRend = DirectCast(layer.GetArcLayer, IGeoFeatureLayer).Renderer
        If TypeOf oRend Is IUniqueValueRenderer Then
            uvRend = DirectCast(oRend, IUniqueValueRenderer)
            bCouldBeUs = False
            iField = 0

            'Let's check if this renderer could have been created by TimeScope
            If uvRend.FieldCount = 3 Then
                ' If the layer has no TS_BUILT attribute, no field can match and the result stays
                ' False.
                oBuiltAttribute = layer.Attributes.GetByFieldName(TS_BUILT_NAME)
                For iField = 0 To uvRend.FieldCount - 1
                    If Not oBuiltAttribute Is Nothing AndAlso uvRend.get_Field(iField) = oBuiltAttribute.FieldName Then
                        bCouldBeUs = True
                    End If
                Next
                Return bCouldBeUs
            Else
                ' Unique-value renderers with any other field count are accepted; AddSymbology
                ' then appends the TS_BUILT field to them.
                Return True
            End If
        ElseIf TypeOf oRend Is ISimpleRenderer Then
            ' A simple renderer can be swapped for a two-value unique-value renderer by
            ' MakeUVRenderer.
            Return True
        Else
            ' Any other renderer type is refused.
            Return False
        End If
    End Function

    ''' <summary>
    ''' Looks up the report indicators of a layer by its ReportIndicator base name.
    ''' </summary>
    Public Function GetReportIndicators(ByVal layer As TimeScopeLayer) As System.Collections.ArrayList
        Return GetReportIndicators(layer.ReportIndicator)
    End Function

    ''' <summary>
    ''' Finds indicators named as a base name plus one separator character plus a number, matching
    ''' the base without regard to case; an empty base name returns an empty list.
    ''' </summary>
    Public Function GetReportIndicators(ByVal BaseName As String) As System.Collections.ArrayList
        Dim oIndicators As New System.Collections.ArrayList
        Dim oIndicator As ICVIndicator
        Dim sBase As String = Nothing

        If BaseName <> "" Then
            sBase = BaseName.ToLower

            For Each oIndicator In Analysis.Indicators
                ' Example with base "Homes": "Homes 2030" is kept, "HomesTotal" is skipped, and
                ' "Homes" alone makes Substring throw; that throw is swallowed here, so the name
                ' is simply skipped.
                Try
                    If oIndicator.Name.ToLower.StartsWith(sBase) Then
                        If IsNumeric(oIndicator.Name.Substring(sBase.Length + 1)) Then
                            oIndicators.Add(oIndicator)
                        End If
                    End If
                Catch
                End Try
            Next
        End If

        Return oIndicators
    End Function

    ''' <summary>
    ''' Drops the layer from the collection, strips its TimeScope symbology in the given scenario,
    ''' removes its "&lt;layer&gt; built" count indicator, and can also remove its report chart and
    ''' dated indicators.
    ''' </summary>
    Public Sub RemoveLayer(ByVal tslayer As TimeScopeLayer, ByVal sScenario As String, ByVal bRemoveReport As Boolean)
        Dim oIndicator As ICVIndicator
        Dim sIndicator As String

        _Layers.Remove(tslayer)
        RemoveSymbology(tslayer.Layer, sScenario)

        ' The name must match the one SetupLayer gives the count indicator.
        sIndicator = tslayer.LayerName & " built"
        Analysis.Indicators.Remove(sIndicator)

        If bRemoveReport Then
            'Remove the chart...
            If Not tslayer.ReportChart Is Nothing Then
                Analysis.Charts.Remove(tslayer.ReportChart)
            End If

            'Remove the indicators...
            For Each oIndicator In GetReportIndicators(tslayer)
                Analysis.Indicators.Remove(oIndicator)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Takes the TS_BUILT part out of a layer's renderer in one scenario and clears the built
    ''' formula.
    ''' </summary>
    Public Sub RemoveSymbology(ByVal layer As ICVLayer, ByVal ScenarioName As String)
        Dim oRend As IFeatureRenderer
        Dim oGeoLayer As IGeoFeatureLayer
        Dim oUvRend As IUniqueValueRenderer
        Dim oSimpRend As ISimpleRenderer
        Dim iTS As Integer
        Dim iField As Integer
        Dim oBuiltAttribute As ICVAttribute

        'Remove Symbology
        oBuiltAttribute = layer.Attributes.GetByFieldName(TS_BUILT_NAME)
        ' Clearing the formula stops the built flag from tracking the assumption once the
        ' symbology is gone.
        If Not oBuiltAttribute Is Nothing Then
            oBuiltAttribute.FormulaString = ""
        End If

        ' Works on the arc layer of the named scenario, because each scenario has its own
        ' renderer.
        oGeoLayer = CType(layer.GetArcLayer(ScenarioName), IGeoFeatureLayer)
        oRend = oGeoLayer.Renderer


        If TypeOf (oRend) Is IUniqueValueRenderer Then
            oUvRend = CType(oRend, IUniqueValueRenderer)

            'If user is currently using BuiltDate as their only renderer
            'change to a simple renderer
            If oUvRend.FieldCount = 1 Then
                ' When TS_BUILT is the only field, the renderer is turned back into a simple
                ' renderer that uses the symbol and label of the "1" (built) value.
                If oUvRend.get_Field(0) = TS_BUILT_NAME Then
                    oSimpRend = New SimpleRenderer
                    oSimpRend.Symbol = oUvRend.get_Symbol("1")
                    oSimpRend.Label = oUvRend.get_Label("1")
                    oGeoLayer.Renderer = oSimpRend
                End If
            Else
                ' Finds the position of the TS_BUILT field; when it appears more than once, the
                ' last position wins.
                iTS = -1
                For iField = 0 To oUvRend.FieldCount - 1
                    If oUvRend.get_Field(iField) = TS_BUILT_NAME Then
                        iTS = iField
                    End If
                Next

                'Remove symbology value
                If iTS <> -1 Then
                    ' Each renderer value is a comma-joined list with one part per field, so the
                    ' TS part sits at the same position as the TS_BUILT field.
                    Dim sValue As String
                    Dim iValue As Integer
                    Dim aVals() As String
                    Dim oValuesToRemove As New ArrayList

                    'Loop thru values and remove them if they have a 0 for build_date
                    'if they have a 1 fix them
                    For iValue = 0 To oUvRend.ValueCount - 1
                        sValue = oUvRend.get_Value(iValue)
                        ' The split allows spaces around commas, so "Residential, 1" and
                        ' "Residential,1" both give two parts.
                        aVals = Regex.Split(sValue, "[\s]*,[\s]*")

                        ' Example with fields [LANDUSE, TS_BUILT]: "Residential, 0" is marked for
                        ' removal and "Residential, 1" is rewritten as "Residential".
                        If aVals(iTS) = "0" Then
                            ' This is a value we want to remove
                            oValuesToRemove.Add(sValue)
                        Else
                            'This value now has 2 attributes instead of 3 remove
                            'attribute 2 without changing the value
                            sValue = ""
                            ' Rebuilds the value from every part except the TS one, joined with ",
                            ' " as AddSymbology writes values.
                            For iField = 0 To oUvRend.FieldCount - 1
                                If iField <> iTS Then
                                    If sValue = "" Then
                                        sValue = aVals(iField)
                                    Else
                                        sValue = sValue & ", " & aVals(iField)
                                    End If
                                End If
                            Next
                            oUvRend.set_Value(iValue, sValue)
                        End If
                    Next

                    ' Removal waits until the index loop is done, so removing values cannot shift
                    ' the indexes still being visited.
                    For Each sValue In oValuesToRemove
                        oUvRend.RemoveValue(sValue)
                    Next

                    ' Shifts every field after the TS field one slot left, then shrinks the count
                    ' to drop the last slot.
                    iField = 0
                    Do While iField < oUvRend.FieldCount
                        If iField > iTS Then
                            oUvRend.set_Field(iField - 1, oUvRend.get_Field(iField))
                        End If
                        iField += 1
                    Loop
                    ' Done after the values are rewritten, so values and fields both have one part
                    ' fewer.
                    oUvRend.FieldCount -= 1
                End If

            End If

            ' The table of contents and view are refreshed only in the unique-value branch.
            Analysis.Document.RefreshTOC(oGeoLayer)
            If Analysis.Scenarios.Contains(ScenarioName) Then
                Analysis.Document.RefreshTOC(Analysis.Scenarios(ScenarioName).Map)
            End If
            Analysis.Document.RefreshView(oGeoLayer)

        End If
    End Sub

    ''' <summary>
    ''' Adds built / not-yet-built symbology keyed on FieldName while keeping the user's existing
    ''' symbols where possible; it always returns True.
    ''' </summary>
    Public Function AddSymbology(ByVal layer As ICVLayer, ByVal FieldName As String, ByVal ScenarioName As String) As Boolean
        Dim oNewRend As IUniqueValueRenderer
        Dim oRend As IFeatureRenderer
        Dim oGeoLayer As IGeoFeatureLayer
        Dim iField As Integer
        Dim iPrevVals As Integer
        Dim iPrevVal As Integer
        Dim oNotYetBuiltSymbol As ISymbol
        Dim oBaseSymbol As ISymbol
        Dim sPrevVal As String
        Dim sLabel As String
        Dim bAlreadyHasTS As Boolean
        Dim bNeedsPrevValues As Boolean

        'Step 1 Change the symbology of the layer

        'Check to see if layer is currently symbolized by unique values
        'if it is modify the unique values
        bNeedsPrevValues = False

        'Define our not yet built symbol
        oNotYetBuiltSymbol = New SimpleMarkerSymbol
        ' The not-yet-built symbol is a one-point circle with no outline whose colors are null
        ' colors, so unbuilt features draw invisibly.
        With DirectCast(oNotYetBuiltSymbol, ISimpleMarkerSymbol)
            .Outline = False
            .Style = esriSimpleMarkerStyle.esriSMSCircle
            .Size = 1

            'This is currently defined as transparent
            Dim oTrans As New RgbColorClass()
            ' NullColor is what makes the color draw as nothing.
            oTrans.Transparency = 0
            oTrans.NullColor = True

            .Color = oTrans
            .OutlineColor = oTrans
        End With

        bAlreadyHasTS = False

        ' Uses the scenario's own arc layer, as RemoveSymbology does, so the two work on the same
        ' renderer.
        oGeoLayer = CType(layer.GetArcLayer(ScenarioName), IGeoFeatureLayer)
        oRend = oGeoLayer.Renderer
        If TypeOf oRend Is IUniqueValueRenderer Then
            oNewRend = DirectCast(oRend, IUniqueValueRenderer)

            ' Checks whether FieldName is already a renderer field, so calling this twice does not
            ' add the field or double the values.
            iField = 0
            Do While iField < oNewRend.FieldCount
                If oNewRend.get_Field(iField) = FieldName Then
                    bAlreadyHasTS = True
                End If
                iField += 1
            Loop

            If Not bAlreadyHasTS Then
                ' A renderer that already has three fields gets the field added here, but is then
                ' replaced by the fallback renderer below.
                If oNewRend.FieldCount = 3 Then
                    bNeedsPrevValues = True  ' Is this the best order to do things in?
                End If

                ' The new field is appended as the last field, so each existing value gains a
                ' trailing part.
                iField = oNewRend.FieldCount
                oNewRend.FieldCount += 1
                oNewRend.set_Field(iField, FieldName)

                ' The count is taken before the loop, so the "…, 0" values added inside it are not
                ' visited again.
                iPrevVals = oNewRend.ValueCount
                iPrevVal = 0
                Do While iPrevVal < iPrevVals
                    sPrevVal = oNewRend.get_Value(iPrevVal)
                    ' Example: "Residential" becomes "Residential, 1" with its old symbol, and
                    ' "Residential, 0" is added with the invisible symbol.
                    oNewRend.set_Value(iPrevVal, sPrevVal & ", 1")
                    oNewRend.AddValue(sPrevVal & ", 0", "Not Yet Built", oNotYetBuiltSymbol)
                    ' The not-yet-built value gets the same legend label as its built twin,
                    ' replacing the "Not Yet Built" label passed to AddValue.
                    oNewRend.set_Label(sPrevVal & ", 0", oNewRend.get_Label(sPrevVal & ", 1"))
                    iPrevVal += 1
                Loop

            End If

            ' Assigned back so the layer takes the changed renderer.
            oGeoLayer.Renderer = oNewRend

        ElseIf TypeOf oRend Is ISimpleRenderer Then
            Dim oSimpRend As ISimpleRenderer

            oSimpRend = DirectCast(oRend, ISimpleRenderer)
            oBaseSymbol = oSimpRend.Symbol
            sLabel = oSimpRend.Label

            ' The simple renderer's symbol and label become the "1" value of a one-field renderer.
            oGeoLayer.Renderer = MakeUVRenderer(oBaseSymbol, sLabel, FieldName, oNotYetBuiltSymbol)
        Else
            ' Any other renderer type cannot be extended, so the fallback below rebuilds the
            ' symbology.
            bNeedsPrevValues = True
        End If

        If bNeedsPrevValues Then
            Dim FeatCur As IFeatureCursor
            Dim feat As IFeature

            'Assert: We could not successfully change the current symbology but we need to
            '        preserve the user's existing symbology. We do this by using a Unique Values renderer
            '        with all the same symbols the user has but adding the TS field and setting
            '        the default symbol to be a "Not yet built" symbol.

            'Get Base Symbol
            'Get Symbol of first feature
            FeatCur = oGeoLayer.Search(Nothing, True)
            ' The first feature's symbol under the current renderer becomes the symbol for every
            ' built feature.
            feat = FeatCur.NextFeature
            ' Failures are swallowed, for example when the layer has no features, and the
            ' GetSymbol fallback below is used instead.
            Try
                oBaseSymbol = oRend.get_SymbolByFeature(feat)
            Catch
            End Try

            Try
                System.Runtime.InteropServices.Marshal.ReleaseComObject(FeatCur)
            Catch
            End Try
            FeatCur = Nothing

            ' GetSymbol picks a symbol from the renderer type, or builds a gray default for the
            ' layer's geometry.
            If oBaseSymbol Is Nothing Then
                oBaseSymbol = GetSymbol(layer, oRend)
            End If

            ' The fallback renderer uses an empty label for built features.
            oGeoLayer.Renderer = MakeUVRenderer(oBaseSymbol, "", FieldName, oNotYetBuiltSymbol)

        End If

        ' Only the table of contents is refreshed here; the map view is not redrawn by this
        ' method.
        Analysis.Document.RefreshTOC(oGeoLayer)
        If Analysis.Scenarios.Contains(ScenarioName) Then
            Analysis.Document.RefreshTOC(Analysis.Scenarios(ScenarioName).Map)
        End If

        Return True

    End Function

    ''' <summary>
    ''' Builds a one-field unique-value renderer with "1" drawn with the given symbol and "0" drawn
    ''' with the blank symbol, labelled "Not Yet Built".
    ''' </summary>
    Private Function MakeUVRenderer(ByVal symbol As ISymbol, ByVal label As String, ByVal fieldName As String, ByVal blankSymbol As ISymbol) As IFeatureRenderer
        Dim ret As New UniqueValueRendererClass
        ' With no default symbol, features whose field value is neither 1 nor 0 (a null, for
        ' example) are not drawn.
        ret.UseDefaultSymbol = False
        ret.FieldCount = 1
        ret.set_Field(0, fieldName)
        ret.AddValue("1", "", symbol)
        ret.set_Label("1", label)
        ret.AddValue("0", "", blankSymbol)
        ret.set_Label("0", "Not Yet Built")
        Return ret
    End Function

    ''' <summary>
    ''' Explains the last False return from RunLayer or SetupLayer.
    ''' </summary>
    Public ReadOnly Property ErrorMessage() As String
        Get
            Return _Message
        End Get
    End Property

    Public ReadOnly Property Layers() As TimeScopeLayerCollection
        Get
            Return _Layers
        End Get
    End Property

    ''' <summary>
    ''' Collects the non-empty animation track names of every main layer for one scenario.
    ''' </summary>
    Public Function GetAnimationTrackNames(ByVal scenario As ICVScenario) As List(Of String)
        Dim sName As String
        Dim oResult As New List(Of String)
        ' Any exception ends the scan, and the names gathered so far are still returned.
        Try
            For Each tslayer As TimeScopeLayer In _Layers
                sName = tslayer.GetAnimationTrackName(scenario)
                If Not String.IsNullOrEmpty(sName) Then
                    oResult.Add(sName)
                End If
            Next
        Catch
        End Try
        Return oResult
    End Function

    ''' <summary>
    ''' Returns the layer collection of a scenario, creating an empty one on first request, so the
    ''' result is never Nothing.
    ''' </summary>
    Public Function GetLayers(ByVal scenario As ICVScenario) As TimeScopeLayerCollection
        If (Not _Scenarios.ContainsKey(scenario)) Then
            _Scenarios(scenario) = New TimeScopeLayerCollection(Me)
        End If
        Return _Scenarios(scenario)
    End Function

    ''' <summary>
    ''' Builds the TimeScope result for one layer: prepares the assumption and fields, orders the
    ''' features, computes build dates per scenario from the rate type, writes them, and links the
    ''' built flag to the assumption. Returns False with ErrorMessage set when a required layer or
    ''' field is missing.
    ''' </summary>
    Public Function RunLayer(ByVal layerSettings As TimeScopeLayer) As Boolean
        Dim oLayer As ICVLayer
        Dim iFeatureLayer As IFeatureLayer
        Dim oCatAttr As ICVAttribute
        Dim oBuiltAttr As ICVAttribute
        Dim oBuiltDate As ICVAttribute

        Dim iIndex As Integer
        Dim iBuiltInd As Integer
        Dim iBuiltAttrInd As Integer
        Dim oBag As IGeometryCollection

        Dim rnd As New Random()
        Dim sFormula As String
        Dim ifc As IFeatureCursor
        Dim ifb As IFeature
        Dim oExecCond As ecv_FormulaExecutionCondition

        Dim oBuiltDates As ArrayList = New ArrayList
        Dim nBuilt As Double = 0
        Dim nCount As Double = 0
        Dim dDate As Double = 0

        Dim nStartDate As Double
        Dim nEndDate As Double
        Dim oTSScen As CVSchedule

        Dim sScenarioName As String

        ' Start and end dates come from the layer settings, not from the assumption range.
        nStartDate = layerSettings.StartDate
        nEndDate = layerSettings.EndDate

        'Step 1: Check to see if we need to setup our assumption
        If Assumption Is Nothing Then
            ' Creates the assumption before any formula refers to it by name.
            SetupAnalysis()
        End If

        'Step 3: Get the current Scenario
        If Analysis.ActiveMapIsScenario Then
            ' Symbology is changed in the active scenario map, or in the base scenario when the
            ' active map is not a scenario.
            sScenarioName = Analysis.ActiveMapName
        Else
            sScenarioName = Analysis.Scenarios.BaseScenario.Name
        End If


        'Step 5: Setup the layer
        oLayer = layerSettings.Layer
        ' SetupLayer creates the TS fields, so the attribute lookups below depend on it having run
        ' first.
        If SetupLayer(layerSettings, sScenarioName) = False Then
            Return False
        End If

        ' Checked again because field creation can fail without SetupLayer returning False.
        oBuiltDate = oLayer.Attributes.GetByFieldName(TS_BUILD_NAME)
        oBuiltAttr = oLayer.Attributes.GetByFieldName(TS_BUILT_NAME)
        If oBuiltDate Is Nothing OrElse oBuiltAttr Is Nothing Then
            _Message = "TimeScope was unable to create one or more of the fields: TS_BUILD_DATE, TS_BUILT in the layer " & oLayer.Name & "."
            Return False
        End If

        'If Asking for build rate, then update the formula
        If layerSettings.RateType = ecv_TSRateType.Ask Then
            ' Example: the message "Year built?" gives the formula UserInput ( "Year built?", 0 );
            ' the formula is set only when its text has changed.
            sFormula = "UserInput ( """ & layerSettings.RateAskMessage & """, 0 )"
            If oBuiltDate.FormulaString <> sFormula Then
                ' The formula is assigned while the conditions are AlwaysExecute, and the saved
                ' conditions are put back afterwards.
                oExecCond = DirectCast(oBuiltDate, ICVFormulaElement).FormulaConditions
                DirectCast(oBuiltDate, ICVFormulaElement).FormulaConditions = ecv_FormulaExecutionCondition.AlwaysExecute
                oBuiltDate.FormulaString = sFormula
                DirectCast(oBuiltDate, ICVFormulaElement).FormulaConditions = oExecCond
            End If
        End If

        ' The Ask order type gets a prompt formula on TS_ORDER in the same way, if that attribute
        ' exists.
        If layerSettings.OrderType = ecv_TSOrderType.Ask Then
            oCatAttr = oLayer.Attributes.GetByFieldName(TS_ORDER_NAME)
            If Not oCatAttr Is Nothing Then
                sFormula = "UserInput ( """ & layerSettings.OrderAskMessage & """, 0 )"
                If oCatAttr.FormulaString <> sFormula Then
                    oCatAttr.SetFormulaString(sFormula)
                End If
            End If
        End If


        Dim iFeatLayer As IFeatureLayer
        Dim arOrder As New ArrayList
        Dim arValue As New ArrayList

        Dim oScenario As ICVScenario

        'Step 6a: For Each scenario get CV layer & Cursor
        For Each oScenario In Analysis.Scenarios

            'Step 6b: If the layer is current in Scenario run schedule and cache scenario data
            ' Use the TimeScope assumption to update the TS field in each scenario

            'Step 6c: Reset our counters & cached data
            oBuiltDates.Clear()
            ' Dates, order and keys are rebuilt for each scenario, because each scenario can hold
            ' different features and settings.
            arOrder.Clear()
            arValue.Clear()

            Try
                ' A missing arc layer in any scenario ends the whole run with False.
                iFeatureLayer = oLayer.GetArcLayer(oScenario.Name)
                If iFeatureLayer Is Nothing Then
                    Throw New Exception()
                End If
            Catch
                _Message = "Couldn't find the host layer."
                Return False
            End Try

            'Step 6d: Get the feature cursor for the given scenario
            ifc = iFeatureLayer.Search(Nothing, True)

            ' Validates, per scenario, what the chosen order type needs and finds the field index
            ' used while reading features.
            Select Case layerSettings.OrderType
                Case ecv_TSOrderType.PhasingAttr
                    ' The phasing field must exist in the layer being built.
                    iIndex = ifc.FindField(layerSettings.OrderFieldName)
                    If iIndex = -1 Then
                        _Message = "Couldn't find the phasing attribute " & layerSettings.OrderFieldName & "."
                        Return False
                    End If

                Case ecv_TSOrderType.PhasingLayer
                    Try
                        ' For a phasing layer the field index refers to the other layer's feature
                        ' class, and GetPhase reads it there.
                        iFeatLayer = layerSettings.OrderLayer.GetArcLayer(oScenario.Name)
                        If iFeatLayer Is Nothing Then
                            Throw New Exception
                        End If
                    Catch
                        _Message = "Couldn't find the phasing layer."
                        Return False
                    End Try

                    ' A missing phasing field ends the run.
                    iIndex = iFeatLayer.FeatureClass.FindField(layerSettings.OrderFieldName)
                    If iIndex = -1 Then
                        _Message = "Couldn't find the phasing attribute " & layerSettings.OrderFieldName & " in layer " & layerSettings.OrderLayer.Name & "."
                        Return False
                    End If

                Case ecv_TSOrderType.Proximity
                    Try
                        iFeatLayer = layerSettings.OrderLayer.GetArcLayer(oScenario.Name)
                        ' MakeBag runs before the Nothing check, so a missing layer throws inside
                        ' MakeBag and lands in the same Catch.
                        oBag = MakeBag(iFeatLayer)

                        If iFeatLayer Is Nothing Then
                            Throw New Exception
                        End If
                    Catch
                        _Message = "Couldn't find the proximity layer for feature ordering."
                        Return False
                    End Try

                Case ecv_TSOrderType.Ask, ecv_TSOrderType.Custom
                    ' The Ask and Custom types read their key from TS_ORDER.
                    iIndex = ifc.FindField(TS_ORDER_NAME)
                    If iIndex = -1 Then
                        _Message = "Couldn't find the phasing attribute TS_ORDER."
                        Return False
                    End If
            End Select


            'step 6e: iterate over the features caching the data we need to update
            ifb = ifc.NextFeature
            ' Reads every feature once; arOrder holds OIDs, and arValue holds the sort key at the
            ' matching position.
            Do Until ifb Is Nothing

                Select Case layerSettings.OrderType
                    Case ecv_TSOrderType.Random
                        ' Each OID goes in at a random index, so the order is random; arValue
                        ' stays empty, so the sort below is skipped.
                        iBuiltInd = rnd.Next(0, arOrder.Count)
                        arOrder.Insert(iBuiltInd, ifb.OID)

                    Case ecv_TSOrderType.PhasingAttr, ecv_TSOrderType.Ask, ecv_TSOrderType.Custom
                        ' The key is the raw field value, which may be DBNull.
                        arOrder.Add(ifb.OID)
                        arValue.Add(ifb.get_Value(iIndex))

                    Case ecv_TSOrderType.PhasingLayer
                        arOrder.Add(ifb.OID)
                        ' The key is the phase value of the phasing feature that intersects this
                        ' feature, or a maximum value when none does.
                        arValue.Add(GetPhase(ifb.ShapeCopy, iFeatLayer, iIndex))

                    Case ecv_TSOrderType.Proximity
                        arOrder.Add(ifb.OID)
                        ' The key is the distance to the nearest feature of the proximity layer.
                        arValue.Add(GetProx(ifb.ShapeCopy, oBag))

                End Select

                ifb = ifc.NextFeature
            Loop

            Try
                'Cleanup Feature Cursor
                System.Runtime.InteropServices.Marshal.ReleaseComObject(ifc)
            Catch
            End Try
            ifc = Nothing

            ' We've got our data so lets sort it to the order
            If arValue.Count > 0 Then
                Dim OrderArray() As Object
                ' Sorting a copy of the keys together with this OID array reorders only the OIDs.
                OrderArray = arOrder.ToArray()

                ' Sorts the OIDs ascending by their keys; arValue itself stays unsorted. Lower
                ' phase or order values and shorter distances get the earliest build dates.
                ' Array.Sort is not stable, so features with equal keys come in no fixed order.
                ' Features whose phasing value is null come last, as GetPhase places them.
                Array.Sort(arValue.ToArray, OrderArray, Comparer(Of Object).Create(Function(a, b) If(Convert.IsDBNull(a) OrElse Convert.IsDBNull(b), Convert.IsDBNull(a).CompareTo(Convert.IsDBNull(b)), Comparer.Default.Compare(a, b))))

                ' From here on, a feature's position in arOrder is the position of its build date
                ' in oBuiltDates.
                arOrder = New ArrayList(OrderArray)
            End If

            ' Step 9
            ' Get build rate and determine date within scenario
            ' and cache data
            Select Case layerSettings.RateType
                ' Every feature gets the single date GetBuildDate returns for this scenario.
                Case ecv_TSRateType.All
                    dDate = layerSettings.GetBuildDate(oScenario)
                    iBuiltInd = 1
                    Do While iBuiltInd <= arOrder.Count
                        oBuiltDates.Add(dDate)
                        iBuiltInd = iBuiltInd + 1
                    Loop

                ' Cumulative count grows by a compound rate each step, counting pre-existing
                ' features toward the base.
                Case ecv_TSRateType.Exponential
                    Dim nGrowth As Double = 0               'percent exp. growth
                    Dim nTotal As Double = 0                'keep track of total
                    Dim nRate As Double = 0
                    Dim nInit As Integer = 0
                    Dim nFrom As Integer = 0

                    nGrowth = layerSettings.GetExpRate(oScenario)
                    nTotal = Convert.ToDouble(arOrder.Count)            'total objects; e.g., houses
                    ' Example: 10 percent growth with an increment of 1 gives a factor of 1.1 per
                    ' step; with an increment of 2 it gives 1.1 squared, or 1.21.
                    nRate = (1 + (nGrowth / 100)) ^ Increment
                    dDate = nStartDate

                    'Step 9a: Get initial number of objects and do
                    'must handle case when we build none
                    nBuilt = 0
                    ' The initial features are all dated at the start date; an initial count of
                    ' zero builds none.
                    nInit = layerSettings.GetInitialFeatures(oScenario)
                    iBuiltInd = 1
                    Do While iBuiltInd <= nInit
                        oBuiltDates.Add(dDate)
                        nBuilt = nBuilt + 1
                        iBuiltInd = iBuiltInd + 1
                    Loop

                    'Step 9b: Get number of pre-existing objects
                    nFrom = layerSettings.GetExistingFeatures(oScenario)
                    ' Growth starts one increment after the start date.
                    dDate = dDate + Increment

                    ' Target total, excluding pre-existing features. Example: 20 existing, 5
                    ' initial, factor 1.1 gives 25 × 1.1 − 20 = 7.5, so two more features are
                    ' dated at start + 1.
                    nCount = (nFrom + nBuilt) * nRate - nFrom
                    ' Stops when every feature has a date or the date passes the end date.
                    Do While (nBuilt < nTotal) AndAlso (dDate <= nEndDate)

                        'Build the next set of objects and add to array
                        Do While (nBuilt < Math.Floor(nCount))
                            ' Floor keeps only whole features; the fraction carries into the next
                            ' target, which is computed from the new total.
                            oBuiltDates.Add(dDate)
                            nBuilt = nBuilt + 1
                        Loop

                        'Recalculate the build rate and add to counter
                        nCount = (nFrom + nBuilt) * nRate - nFrom
                        ' Caps the target at the number of features. Continuing the example: 27 ×
                        ' 1.1 − 20 = 9.7, so two more are dated at start + 2.
                        If nCount > nTotal Then nCount = nTotal

                        'Increment the date
                        dDate = dDate + Increment
                    Loop

                    'If we get to the end of the period and there are still objects
                    'to be built then set the time to be greater than the end time
                    Do While oBuiltDates.Count < arOrder.Count
                        ' Leftover features get a date one past the end, so they have not been
                        ' built by the end date.
                        oBuiltDates.Add(nEndDate + 1)
                    Loop

                ' Cumulative count grows by a fixed number of features per unit of time.
                Case ecv_TSRateType.Linear
                    Dim nGrowth As Double = 0               'percent lin. growth

                    'Step 9a: Get the linear rate
                    nGrowth = layerSettings.GetLinearRate(oScenario)
                    nBuilt = 0
                    nCount = 0

                    ' Steps through the period by the class's Increment, which the property keeps
                    ' above zero.
                    For dDate = nStartDate To nEndDate Step Increment
                        ' Example: 2.5 per year from 2020 gives 0 by 2020, 2 by 2021 and 5 by
                        ' 2022, so 2 features are dated 2021 and 3 more 2022.
                        nCount = Math.Floor(nGrowth * (dDate - nStartDate))
                        ' The cumulative target never goes beyond the feature count, and once
                        ' every feature has a date the target drops to zero, so no more are added.
                        If nCount > arOrder.Count Then
                            nCount = arOrder.Count
                        ElseIf oBuiltDates.Count = arOrder.Count Then
                            nCount = 0
                        End If
                        Do While nBuilt < nCount
                            oBuiltDates.Add(dDate)
                            nBuilt = nBuilt + 1
                        Loop
                    Next

                    'If we get to the end of the period and there are still objects
                    'to be built then set the time to be greater than the end time
                    Do While oBuiltDates.Count < arOrder.Count
                        ' Same treatment of leftovers as the exponential case.
                        oBuiltDates.Add(nEndDate + 1)
                    Loop

                ' With Ask, each date comes from the UserInput formula on TS_BUILD_DATE, so
                ' nothing is computed or written here.
                Case ecv_TSRateType.Ask
                    'Do on the fly
            End Select

            ' Any failure while writing ends this scenario's write quietly, after hiding the
            ' progress bar, and the loop goes on to the next scenario.
            Try
                'Step 9d: Use this date to store the TS_BUILT_DATE & Date Built Attribute
                If layerSettings.RateType <> ecv_TSRateType.Ask Then
                    Dim oFilter As IQueryFilter = New QueryFilter
                    ' The scenario definition's where clause limits the update cursor to this
                    ' scenario's features.
                    oFilter.WhereClause = (AnalysisWorkspace.GetScenarioDefinition(oScenario.Name))
                    ifc = iFeatureLayer.FeatureClass.Update(oFilter, False)

                    iBuiltAttrInd = ifc.FindField(TS_BUILD_NAME)
                    ' The progress bar's maximum is the number of ordered features.
                    ProgressBar.ShowProgressBar(TS_CATEGORY, "Storing TimeScope Build Dates for " & oScenario.Name, 0, arOrder.Count, False)
                    ifb = ifc.NextFeature
                    Do Until ifb Is Nothing
                        ' Looks up the OID's position in the ordered list and takes the date at
                        ' that position; an OID not in the list throws and ends this scenario's
                        ' write.
                        dDate = Convert.ToDouble(oBuiltDates(arOrder.IndexOf(ifb.OID)))
                        'Set the build date
                        ifb.set_Value(iBuiltAttrInd, Convert.ToSingle(dDate))

                        ' Each feature is stored back through the update cursor right after its
                        ' value is set.
                        ifc.UpdateFeature(ifb)
                        ifb = ifc.NextFeature
                        ProgressBar.Instance.Increment()
                    Loop

                    System.Runtime.InteropServices.Marshal.ReleaseComObject(ifc)
                    ifc = Nothing
                    ProgressBar.HideProgressBar()
                End If
            Catch
                ' The progress bar is hidden on the failure path too, so it does not stay on
                ' screen.
                ProgressBar.HideProgressBar()
            End Try

            '*******END: DO FOR EACH SCENARIO

        Next

        'Step 8: Set the built attribute to be a function of build_date.
        ' We need to use the assumption since people may have changed the TS assumption
        ' either due to the use of scenarios or some other assumption based analysis
        sFormula = "If( IsNull( [ Attribute:" & oBuiltDate.Name & " ] ), 1, [ Attribute:" & oBuiltDate.Name & " ] <= [ Assumption:" & Assumption.Name & " ] )"
        ' Example: with build date 2025 and assumption value 2024 the flag is 0, at 2025 or later
        ' it is 1, and a null build date always counts as built.
        oBuiltAttr.SetFormulaString(sFormula)
        ' Linking after setting the text connects the formula to the attribute and assumption it
        ' names.
        DirectCast(oBuiltAttr, ICVFormulaElement).LinkFormula()

        Analysis.RaiseComponentChanged(New ComponentEventArgs(oBuiltAttr))
        oTSScen = Nothing
        ' Builds a schedule over every scenario for the build-date attribute; the next line then
        ' takes that attribute out of it.
        oTSScen = _Analysis.Scheduler.ScheduleElement(oBuiltDate, _Analysis.Scenarios)    'Make scenario schedule

        oTSScen.RemoveComponent(oBuiltDate, Nothing)   'Remove the source attribute from it
        ' The schedule runs under Automatic, then AlwaysExecute is set, whatever the conditions
        ' were before.
        _Analysis.CurrentExecutionConditions = ecv_FormulaExecutionCondition.Automatic
        _Analysis.Scheduler.Update(oTSScen)  'Run the schedule for the TS Built Attribute
        _Analysis.CurrentExecutionConditions = ecv_FormulaExecutionCondition.AlwaysExecute

        ' The animation tracks the layer asks for are made, or taken away, with its build dates.
        If layerSettings.GenerateAnimationRequested Then
            ' Animation tracks are made or removed only after the built flags are current.
            layerSettings.GenerateAnimation()
        ElseIf layerSettings.RemoveAnimationRequested Then
            layerSettings.RemoveAnimationTracks()
        End If

        ' True is returned even if a scenario's date write failed inside the Catch above.
        Return True
    End Function

    ''' <summary>
    ''' Finds the phase value for a shape among the phasing features that intersect it, keeping the
    ''' value of the one nearest the shape and skipping null values.
    ''' </summary>
    Private Function GetPhase(ByVal shape As IGeometry, ByVal layer As IFeatureLayer, ByVal iField As Integer) As Object
        Dim FeatCur As IFeatureCursor
        Dim feat As IFeature
        Dim sfilt As ISpatialFilter
        Dim iprop As IProximityOperator
        Dim dprox As Double = 0
        Dim dmin As Double = 0
        Dim oValue As Object = Nothing
        Dim oMin As Object = Nothing

        Dim oField As IField

        Try
            ' The field type is read first so that a missing match can return the largest value of
            ' that type.
            oField = layer.FeatureClass.Fields.get_Field(iField)

            iprop = DirectCast(shape, IProximityOperator)

            'Define a spatial filter for intersecting with feat.Shape
            sfilt = New SpatialFilterClass
            ' Only phasing features that intersect the shape are candidates.
            sfilt.Geometry = shape
            sfilt.SpatialRel = esriSpatialRelEnum.esriSpatialRelIntersects

            'Apply Spatial filter to the phasing layer
            FeatCur = layer.Search(sfilt, True)
            If Not FeatCur Is Nothing Then
                feat = FeatCur.NextFeature
            End If

            ' Ties in distance keep the feature found first, because only a strictly smaller
            ' distance replaces it.
            Do Until feat Is Nothing
                oValue = feat.get_Value(iField)
                If Not Convert.IsDBNull(oValue) Then
                    dprox = iprop.ReturnDistance(feat.Shape)
                    If oMin Is Nothing Then
                        oMin = oValue
                        dmin = dprox
                    ElseIf dprox < dmin Then
                        oMin = oValue
                        dmin = dprox
                    End If
                End If
                feat = FeatCur.NextFeature
            Loop

        Catch
        Finally
            If Not FeatCur Is Nothing Then
                Try
                    System.Runtime.InteropServices.Marshal.ReleaseComObject(FeatCur)
                Catch
                End Try
                FeatCur = Nothing
            End If
        End Try

        ' With no match, the largest value of the field type is returned, so these features sort
        ' after every real phase.
        If oMin Is Nothing Then
            Select Case oField.Type
                Case esriFieldType.esriFieldTypeDouble
                    Return Double.MaxValue
                Case esriFieldType.esriFieldTypeInteger, esriFieldType.esriFieldTypeOID
                    Return Integer.MaxValue
                Case esriFieldType.esriFieldTypeSingle
                    Return Single.MaxValue
                Case esriFieldType.esriFieldTypeSmallInteger
                    Return Short.MaxValue
                Case esriFieldType.esriFieldTypeString
                    ' A string field gets a fixed run of letters meant to sort after normal phase
                    ' text.
                    Return "zzzzzzzz"
            End Select
        Else
            Return oMin
        End If
        ' Field types not listed above give Nothing.
        Return Nothing
    End Function

    ''' <summary>
    ''' Copies every shape of a layer into a geometry bag, so GetProx can measure distances without
    ''' querying the layer again for each feature.
    ''' </summary>
    Private Function MakeBag(ByVal layer As IFeatureLayer) As IGeometryCollection
        Dim FeatCur As IFeatureCursor
        Dim feat As IFeature
        Dim oBag As IGeometryCollection

        'Add all features to a GeometryBag for proximity calculations where needed
        oBag = New GeometryBagClass
        FeatCur = layer.Search(Nothing, True)
        feat = FeatCur.NextFeature
        Do Until feat Is Nothing
            ' ShapeCopy gives the bag its own geometries, independent of the cursor's recycled
            ' features.
            oBag.AddGeometry(feat.ShapeCopy, System.Reflection.Missing.Value, System.Reflection.Missing.Value)
            feat = FeatCur.NextFeature
        Loop

        Try
            System.Runtime.InteropServices.Marshal.ReleaseComObject(FeatCur)
        Catch
        End Try
        FeatCur = Nothing

        Return oBag
    End Function

    ''' <summary>
    ''' Returns the shortest distance from a shape to any geometry in the bag.
    ''' </summary>
    Private Function GetProx(ByVal shape As IGeometry, ByVal coll As IGeometryCollection) As Double
        Dim iprop As IProximityOperator
        Dim ict As Integer
        Dim dprox As Double = 0
        Dim dmin As Double = 0

        ' Starting at the maximum means an empty bag returns Double.MaxValue, which sorts that
        ' feature last.
        dmin = Double.MaxValue

        'First cheezy implementation, really slow though
        iprop = DirectCast(shape, IProximityOperator)
        For ict = 0 To coll.GeometryCount - 1
            dprox = iprop.ReturnDistance(coll.get_Geometry(ict))
            If dprox < dmin Then
                dmin = dprox
            End If
        Next

        Return dmin
    End Function

    ''' <summary>
    ''' Prepares a layer for a run: creates the three TS attributes, applies or removes symbology,
    ''' sets up the order formula, indexes and the built-count indicator, and builds the report.
    ''' </summary>
    Private Function SetupLayer(ByVal tslayer As TimeScopeLayer, ByVal sScenario As String) As Boolean
        Dim oCatAttr As ICVAttribute
        Dim otsAttr As ICVAttribute
        Dim oBuiltAttr As ICVAttribute
        Dim oLayer As ICVLayer

        Dim sIndicatorName As String
        Dim sIndFormula As String

        oLayer = tslayer.Layer

        Try
            'Step 2: Add the attributes
            'Step 2a: Check if the TS_BUILD_DATE field exists
            oBuiltAttr = oLayer.Attributes.GetByFieldName(TS_BUILD_NAME)
            ' Each attribute is created only when missing, so repeated runs reuse the existing
            ' fields.
            If oBuiltAttr Is Nothing Then
                ' Every new attribute is put in the TimeScope category and announced with a change
                ' event.
                oBuiltAttr = oLayer.Attributes.NewAttribute(TS_BUILD_NAME, ecv_FieldType.Double, 4, 0, True)
                oBuiltAttr.Category = TS_CATEGORY
                Analysis.RaiseComponentChanged(New ComponentEventArgs(oBuiltAttr))
            End If

            'Step 2b: Check if the TS_BUILT field exists
            otsAttr = oLayer.Attributes.GetByFieldName(TS_BUILT_NAME)
            If otsAttr Is Nothing Then
                otsAttr = oLayer.Attributes.NewAttribute(TS_BUILT_NAME, ecv_FieldType.SmallInteger, 4, 1, True)
                otsAttr.Category = TS_CATEGORY
                Analysis.RaiseComponentChanged(New ComponentEventArgs(otsAttr))
            End If

            'Step 2c: Check if catorder field exists
            oCatAttr = oLayer.Attributes.GetByFieldName(TS_ORDER_NAME)
            If oCatAttr Is Nothing Then
                oCatAttr = oLayer.Attributes.NewAttribute(TS_ORDER_NAME, ecv_FieldType.Double, 4, 0, True)
                oCatAttr.Category = TS_CATEGORY
                Analysis.RaiseComponentChanged(New ComponentEventArgs(oCatAttr))
            End If
        Catch
            ' Any failure while creating the attributes stops setup with this message.
            _Message = "TimeScope was unable to create a required field in the " & oLayer.Name & " layer."
            Return False
        End Try

        Dim oAttr As ICVAttribute

        'Step 3: Check if the user has a build order
        If tslayer.OrderType = ecv_TSOrderType.Custom Then
            'Check if a formula has been defined in each scenario and it is the same
            If oCatAttr.FormulaString <> tslayer.OrderFormula Then
                ' When automatic indexing is on, the formula is set through SetFormulaString and
                ' the attributes it uses are indexed.
                If tslayer.AutomaticallyIndexAttributes Then
                    'Setup the cat order attribute
                    oCatAttr.SetFormulaString(tslayer.OrderFormula)

                    For Each oAttr In DirectCast(oCatAttr, ICVFormulaElement).AttributesToIndex
                        oAttr.CreateIndex()
                    Next
                End If

                ' The formula text is assigned in both branches, so TS_ORDER always ends up with
                ' the custom formula.
                oCatAttr.FormulaString = tslayer.OrderFormula

            ElseIf tslayer.AutomaticallyIndexAttributes Then
                ' An unchanged formula still gets its input attributes indexed when automatic
                ' indexing is on.
                For Each oAttr In DirectCast(oCatAttr, ICVFormulaElement).AttributesToIndex
                    oAttr.CreateIndex()
                Next
            End If
        End If

        ' AddSymbology always returns True, so this check cannot stop setup.
        If tslayer.CreateSymbology Then
            If AddSymbology(oLayer, otsAttr.FieldName, sScenario) = False Then
                Return False
            End If
        Else
            RemoveSymbology(oLayer, sScenario)
        End If

        ' Indexing TS_BUILT helps the count indicator below, which filters on it.
        If tslayer.AutomaticallyIndexAttributes Then
            otsAttr.CreateIndex()
        End If

        ' Create count indicator for number of objects built
        sIndFormula = Nothing
        sIndicatorName = Nothing
        ' RemoveLayer removes the indicator by this same name.
        sIndicatorName = oLayer.Name & " built"

        ' Counts the layer's features whose built flag is 1.
        sIndFormula = "Count ( [ Layer:" & oLayer.Name & " ], Where ( [ Attribute:" & oLayer.Name & ":" & otsAttr.Name & " ] = 1) )"
        ' An existing indicator with this name is kept as it is, formula included.
        If Analysis.Indicators.Contains(sIndicatorName) = False Then
            Analysis.Indicators.NewIndicator(sIndicatorName, TS_CATEGORY, "Number of features built in layer " & oLayer.Name & ".", "Features", sIndFormula)
        End If

        'Step 5: Setup report
        SetupReport(tslayer)

        Return True
    End Function

    ''' <summary>
    ''' Clears out report items left from an earlier setup when asked to, then builds an indicator
    ''' report or a table report.
    ''' </summary>
    Private Sub SetupReport(ByVal tslayer As TimeScopeLayer)
        Dim oIndicator As ICVIndicator

        ' Old dated indicators are removed when the report is no longer an indicator report, or
        ' when its base name changed (ignoring case).
        If tslayer.DeleteOldIndicators Then
            ' Remove allthe To Do entries with the old name
            ' 1st, indicators
            If tslayer.ReportType <> ecv_TimeScopeReportType.Indicator OrElse _
               (tslayer.OldIndicatorName <> "" AndAlso _
                tslayer.ReportIndicator.ToLower <> tslayer.OldIndicatorName.ToLower) Then

                Dim oIndicators As New System.Collections.ArrayList

                For Each oIndicator In GetReportIndicators(tslayer.OldIndicatorName)
                    Analysis.Indicators.Remove(oIndicator)
                Next
            End If

            'now chart
            If tslayer.ReportType <> ecv_TimeScopeReportType.Indicator Then
                ' The old chart is removed whenever the report is not an indicator report.
                Analysis.Charts.Remove(tslayer.ReportChart)
            End If
        End If

        ' Any other report type builds nothing here.
        If tslayer.ReportType = ecv_TimeScopeReportType.Indicator Then
            CreateIndicatorReport(tslayer)
        ElseIf tslayer.ReportType = ecv_TimeScopeReportType.Table Then
            CreateTableReport(tslayer)
        End If

    End Sub

    ''' <summary>
    ''' Creates or updates one count indicator per report date and a line chart of them, then
    ''' deletes dated indicators outside the current period.
    ''' </summary>
    Private Sub CreateIndicatorReport(ByVal tslayer As TimeScopeLayer)
        Dim oInd As ICVIndicator = Nothing
        Dim oChart As ICVChart
        Dim sIndName As String = Nothing
        Dim sIndForm As String = Nothing
        Dim dlabl As Double = 0
        Dim larrBYY As New ArrayList
        Dim larrXL As New ArrayList
        Dim larrDelete As New ArrayList

        sIndName = tslayer.ReportIndicator

        ' The build-date field is indexed because every dated indicator filters on it.
        If tslayer.AutomaticallyIndexAttributes Then
            Dim attr As ICVAttribute
            attr = tslayer.Layer.Attributes.GetByFieldName(TS_BUILD_NAME)
            If Not attr Is Nothing Then
                attr.CreateIndex()
            End If
        End If

        ' Example: start 2020, end 2030, interval 5 gives indicators "Homes 2020", "Homes 2025"
        ' and "Homes 2030".
        For dlabl = tslayer.StartDate To tslayer.EndDate Step tslayer.ReportInterval
            sIndName = tslayer.ReportIndicator & " " & dlabl.ToString
            larrBYY.Add(sIndName)

            ' An existing indicator with this name is reused, and its formula is rewritten below.
            oInd = _Analysis.Indicators.Item(sIndName)
            larrXL.Add(dlabl)

            If oInd Is Nothing Then
                ' The description uses the current Units text.
                oInd = _Analysis.Indicators.NewIndicator(sIndName, tslayer.ReportCategory.Name, "Total number of features built at " & _
                                            Units & " " & dlabl.ToString, "Features")
            End If

            'Update the indicator formula
            sIndForm = "Count( [ Layer:" & tslayer.LayerName & " ], Where( [ Attribute:" & tslayer.LayerName & _
                        ":TS_BUILD_DATE ] <= " & dlabl.ToString & " ) )"

            ' Category and formula are reset on every run, so an existing indicator follows the
            ' current settings.
            oInd.Category = tslayer.ReportCategory.Name
            oInd.SetFormulaString(sIndForm, False)
            oInd.LinkFormula()
            Analysis.RaiseComponentChanged(New ComponentEventArgs(oInd))
        Next dlabl

        'Delete any indicators for this attribute who don't fit the period
        For Each oInd In _Analysis.Indicators
            ' Any indicator whose name starts with the base name (case-sensitive) but is not in
            ' this run's list is deleted, such as dates left from a longer earlier period.
            If oInd.Name.StartsWith(tslayer.ReportIndicator) AndAlso Not larrBYY.Contains(oInd.Name) Then
                larrDelete.Add(oInd)
            End If
        Next

        ' Removal happens in a second loop so the indicator collection is not changed while it is
        ' being iterated.
        For Each oInd In larrDelete
            Analysis.Indicators.Remove(oInd)
        Next

        'Recreate the chart of bldvsyr
        If tslayer.CreateReportChart Then
            Dim iCtr As Integer

            ' The chart is created with the base name, or renamed to it when the base name
            ' changed.
            If tslayer.ReportChart Is Nothing Then
                oChart = _Analysis.Charts.NewChart(tslayer.ReportIndicator, ecv_ChartType.Line)
                tslayer.ReportChart = oChart
            Else
                oChart = tslayer.ReportChart
                ' Renaming keeps the layer's chart reference valid.
                _Analysis.Charts.RenameChart(oChart, tslayer.ReportIndicator)
            End If

            oChart.XLabel = Units
            oChart.YLabel = "Features Built"
            oChart.Decimals = 0
            ' Items are rebuilt from scratch so they match this run's dates.
            oChart.DeleteAllItems()
            iCtr = 0

            For Each sIndName In larrBYY
                oInd = _Analysis.Indicators.Item(sIndName)
                ' The x label of each point is its date, taken from the list built alongside the
                ' names.
                oChart.NewItem(oInd, Color.Black, Convert.ToString(larrXL(iCtr)))
                iCtr = iCtr + 1
            Next

            Analysis.RaiseComponentChanged(New ComponentEventArgs(oChart))
        Else            'Delete the chart if no reporting is being done

            ' With charting off, an existing chart is removed.
            If Not tslayer.ReportChart Is Nothing Then
                _Analysis.Charts.Remove(tslayer.ReportChart)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fills the report table with one row per scenario per report date, then makes the report
    ''' value attribute count built features up to each row's date.
    ''' </summary>
    Private Sub CreateTableReport(ByVal tslayer As TimeScopeLayer)
        Dim oTable As ITable
        Dim oCursor As ICursor
        Dim oRow As IRow
        Dim oBuff As IRowBuffer
        Dim dDate As Double = 0
        Dim obj As Object = Nothing
        Dim isce As Integer = 0
        Dim idbf As Integer = 0
        Dim iRep As Integer = 0
        Dim sFormula As String

        ' The report table's arc object may be a standalone table or a table itself.
        obj = tslayer.ReportTable.GetArcLayer
        If TypeOf obj Is IStandaloneTable Then
            oTable = DirectCast(obj, IStandaloneTable).Table
        ElseIf TypeOf obj Is ITable Then
            oTable = DirectCast(obj, ITable)
        End If
        'Clear the table
        oCursor = oTable.Update(Nothing, False)
        ' Every existing row is deleted first, so each run rewrites the whole table.
        oRow = oCursor.NextRow
        Do While Not oRow Is Nothing
            oCursor.DeleteRow()
            oRow = oCursor.NextRow
        Loop

        ' Rows are added through an insert cursor.
        oCursor = oTable.Insert(True)
        isce = oCursor.FindField("SCENARIO")
        idbf = oCursor.FindField(tslayer.ReportDateField.FieldName)

        ' Rows are written only when both SCENARIO and the report date field exist in the table.
        If isce >= 0 AndAlso idbf >= 0 AndAlso iRep >= 0 Then
            ' Loop through CV scenarios
            For Each oScen As ICVScenario In Analysis.Scenarios   ' loop thru scenarios
                ' Loop through Assumption values
                For dDate = tslayer.StartDate To tslayer.EndDate Step tslayer.ReportInterval
                    ' Example: 2 scenarios and dates 2020, 2025, 2030 give 6 rows.
                    oBuff = oTable.CreateRowBuffer
                    oBuff.set_Value(isce, oScen.Name)              'add new row in table
                    oBuff.set_Value(idbf, dDate)
                    oCursor.InsertRow(oBuff)
                Next
            Next

            ' The build-date field and the report date field are indexed, because the value
            ' formula compares them.
            If tslayer.AutomaticallyIndexAttributes Then
                Dim attr As ICVAttribute

                attr = tslayer.Layer.Attributes.GetByFieldName(TS_BUILD_NAME)
                If Not attr Is Nothing Then
                    attr.CreateIndex()
                End If

                attr = tslayer.ReportDateField
                If Not attr Is Nothing Then
                    attr.CreateIndex()
                End If

            End If

            'Set the Formula for the Built Date override scenarios
            sFormula = "Count( [ Layer:" & tslayer.LayerName & " ], Where( [ Attribute:" & tslayer.LayerName & _
            ":TS_BUILD_DATE ] <= [ Attribute:" & tslayer.ReportDateField.Name & " ] ) )"
            ' The count uses each row's own date, so a single formula covers every row.
            tslayer.ReportValueField.SetFormulaString(sFormula)
            DirectCast(tslayer.ReportValueField, ICVFormulaElement).LinkFormula()
            Analysis.RaiseComponentChanged(New ComponentEventArgs(tslayer.ReportValueField))
        End If

        ' The insert cursor is released here whether or not rows were written.
        If Not oCursor Is Nothing Then
            Try
                System.Runtime.InteropServices.Marshal.ReleaseComObject(oCursor)
            Catch
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Picks a representative symbol from a renderer, or builds a gray default for the layer's
    ''' geometry type.
    ''' </summary>
    Private Function GetSymbol(ByVal layer As ICVLayer, ByVal aRen As IFeatureRenderer) As ISymbol
        Dim oSymb As ISymbol

        If TypeOf aRen Is ISimpleRenderer Then
            oSymb = DirectCast(aRen, ISimpleRenderer).Symbol
        ElseIf TypeOf aRen Is IClassBreaksRenderer Then
            ' A class-breaks renderer gives the symbol of its first class.
            oSymb = DirectCast(aRen, IClassBreaksRenderer).get_Symbol(0)
        ElseIf TypeOf aRen Is IProportionalSymbolRenderer Then
            ' A proportional-symbol renderer gives its minimum symbol.
            oSymb = DirectCast(aRen, IProportionalSymbolRenderer).MinSymbol
        Else
            ' Define a Symbol
            Dim clrgray As IColor
            Dim clrblack As IColor
            clrgray = New RgbColorClass
            clrgray.RGB = RGB(136, 136, 136)
            clrblack = New RgbColorClass
            clrblack.RGB = RGB(0, 0, 0)

            ' Defaults: a 10-point gray circle for points, gray solid fill with a 1-point black
            ' outline for polygons, and a 1-point gray line for polylines.
            Select Case layer.GeometryType
                Case ecv_GeometryType.MultiPoint, _
                     ecv_GeometryType.Point
                    oSymb = New SimpleMarkerSymbol()
                    DirectCast(oSymb, ISimpleMarkerSymbol).Color = clrgray
                    DirectCast(oSymb, ISimpleMarkerSymbol).Style = esriSimpleMarkerStyle.esriSMSCircle
                    DirectCast(oSymb, ISimpleMarkerSymbol).Size = 10

                Case ecv_GeometryType.Polygon
                    Dim oOutline As ILineSymbol
                    oOutline = New SimpleLineSymbolClass
                    DirectCast(oOutline, ISimpleLineSymbol).Color = clrblack
                    DirectCast(oOutline, ISimpleLineSymbol).Style = esriSimpleLineStyle.esriSLSSolid
                    DirectCast(oOutline, ISimpleLineSymbol).Width = 1

                    oSymb = New SimpleFillSymbolClass()
                    DirectCast(oSymb, ISimpleFillSymbol).Color = clrgray
                    DirectCast(oSymb, ISimpleFillSymbol).Style = esriSimpleFillStyle.esriSFSSolid
                    DirectCast(oSymb, ISimpleFillSymbol).Outline = oOutline

                Case ecv_GeometryType.Polyline
                    oSymb = New SimpleLineSymbolClass()
                    DirectCast(oSymb, ISimpleLineSymbol).Color = clrgray
                    DirectCast(oSymb, ISimpleLineSymbol).Style = esriSimpleLineStyle.esriSLSSolid
                    DirectCast(oSymb, ISimpleLineSymbol).Width = 1
            End Select
        End If
        ' Geometry types not listed above give Nothing.
        Return oSymb
    End Function

    Public ReadOnly Property Analysis() As ICVAnalysis
        Get
            Return _Analysis
        End Get
    End Property

    ''' <summary>
    ''' Resolves the linked assumption from its ID on every read; returns Nothing when no ID is set
    ''' or the lookup fails, which covers a deleted assumption.
    ''' </summary>
    Public ReadOnly Property Assumption() As ICVAssumption
        Get
            Dim result As ICVAssumption = Nothing
            ' Lookup errors are swallowed so callers only ever test the result for Nothing.
            Try
                If Not _AsmpID.Equals(Guid.Empty) Then
                    result = _Analysis.Assumptions.Item(_AsmpID)
                End If
            Catch
            End Try
            Return result
        End Get
    End Property

    ''' <summary>
    ''' Reads and writes the assumption's units once it exists, and the fallback field before; a
    ''' write to the assumption raises a change event.
    ''' </summary>
    Public Property Units() As String
        Get
            If Assumption Is Nothing Then
                Return _Units
            Else
                Return Assumption.Units
            End If
        End Get

        Set(ByVal Value As String)
            If Assumption Is Nothing Then
                _Units = Value
            Else
                Assumption.Units = Value
                Analysis.RaiseComponentChanged(New ComponentEventArgs(Assumption))
            End If
        End Set
    End Property

    ''' <summary>
    ''' The range's minimum, or the fallback field while no assumption exists; writes to the range
    ''' raise a change event on the assumption.
    ''' </summary>
    Public Property MinYear() As Double
        Get
            If Range Is Nothing Then
                Return _MinYear
            Else
                Return Range.Minimum
            End If
        End Get

        Set(ByVal value As Double)
            If Range Is Nothing Then
                _MinYear = value
            Else
                Range.Minimum = value
                Analysis.RaiseComponentChanged(New ComponentEventArgs(Assumption))
            End If

        End Set
    End Property

    ''' <summary>
    ''' Mirrors MinYear for the range maximum.
    ''' </summary>
    Public Property MaxYear() As Double
        Get
            If Range Is Nothing Then
                Return _MaxYear
            Else
                Return Range.Maximum
            End If
        End Get

        Set(ByVal value As Double)
            If Range Is Nothing Then
                _MaxYear = value
            Else
                Range.Maximum = value
                Analysis.RaiseComponentChanged(New ComponentEventArgs(Assumption))
            End If
        End Set

    End Property

    ''' <summary>
    ''' Step size for the assumption and for build-date loops in RunLayer; it reads and writes the
    ''' range when the assumption exists.
    ''' </summary>
    Public Property Increment() As Double
        Get
            If Range Is Nothing Then
                Return _Increment
            Else
                Return Range.Increment
            End If
        End Get

        Set(ByVal value As Double)
            ' Zero or negative steps become 1. Example: setting 0 or -5 stores 1, which keeps the
            ' date loops moving forward.
            If value <= 0 Then
                value = 1
            End If

            If Range Is Nothing Then
                _Increment = value
            Else
                Range.Increment = value
                Analysis.RaiseComponentChanged(New ComponentEventArgs(Assumption))
            End If
        End Set
    End Property

    ''' <summary>
    ''' The assumption's continuous range, or Nothing when no assumption is linked; the range
    ''' properties choose the field or the range by this test.
    ''' </summary>
    Private ReadOnly Property Range() As ICVContinuousRange
        Get
            If Not Assumption Is Nothing Then
                Return DirectCast(Assumption.Range, ICVContinuousRange)
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' A stored flag that Load and Save round-trip.
    ''' </summary>
    Public Property HideReferenceLayers() As Boolean
        Get
            Return _HideRefLayers
        End Get

        Set(ByVal value As Boolean)
            _HideRefLayers = value
        End Set
    End Property


#Region " IDisposable Support "

    ' IDisposable
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Disposes the main layer collection and drops the analysis reference.
        _Layers.Dispose()
        _Analysis = Nothing
    End Sub

#End Region  'IDisposable Support

End Class
