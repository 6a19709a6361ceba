
''' <summary>
''' Turns an analysis object graph into an XML document and saves it to a file. CreateXML must run
''' before WriteXML, because WriteXML only serializes whatever the private document already holds.
''' Building starts at WriteAnalysis and fans out into one writer per collection. Each of those
''' creates a container element, calls a per-item writer for every member, and appends the container
''' to its parent only after filling it, so an empty collection still yields an empty container
''' element. Every element comes from the shared document, and NewTextNode builds each simple
''' name/value child. The indicator and assumption writers also read the analysis scenarios through
''' a field that is set only while CreateXML runs.
''' </summary>
Public Class XMLAnalysisWriter
    ''' <summary>
    ''' Single document owned by the instance. Every element is created from it because
    ''' XmlNode.AppendChild rejects nodes created by a different document. The document is never
    ''' reset, so a second CreateXML on the same instance would try to add a second root element,
    ''' which XmlDocument does not allow.
    ''' </summary>
    Private _Doc As XML.XmlDocument = New XML.XmlDocument
    ''' <summary>
    ''' Holds the analysis being written only for the duration of CreateXML, so WriteIndicator and
    ''' WriteAssumption can list its scenarios without taking it as a parameter; it is Nothing at
    ''' all other times.
    ''' </summary>
    Private _Analysis As ICVAnalysis

    ''' <summary>
    ''' Serializes the current contents of the document to FileName, creating or overwriting that
    ''' file; if CreateXML has not been called, no analysis elements are written.
    ''' </summary>
    Public Sub WriteXML(ByVal FileName As String)
        Dim xmlWriter As New XML.XmlTextWriter(FileName, System.Text.Encoding.UTF8)
        xmlWriter.Formatting = System.XML.Formatting.Indented
        _Doc.WriteTo(xmlWriter)
        ' Closing flushes the writer's buffered output and releases the file; skipping it could
        ' leave the file incomplete or locked.
        xmlWriter.Close()
    End Sub

    ''' <summary>
    ''' Entry point for building the tree. The analysis is stored first because nested writers read
    ''' its scenarios through _Analysis rather than through their parameters.
    ''' </summary>
    Public Sub CreateXML(ByVal Analysis As ICVAnalysis)
        _Analysis = Analysis
        ' Passing the document itself as the parent makes the Analysis element the document's root
        ' element.
        WriteAnalysis(Analysis, _Doc)
        ' Clearing the reference means the indicator and assumption writers cannot be used outside
        ' this method; called on their own, they would dereference Nothing.
        _Analysis = Nothing
    End Sub

#Region "Analysis"

    ''' <summary>
    ''' Builds the Analysis element with identity attributes, simple text children and then one
    ''' container per collection. The append order below fixes the order of sibling elements in the
    ''' file, so any reader that depends on position depends on this sequence. The Version attribute
    ''' is a constant and is not read from the analysis.
    ''' </summary>
    Private Sub WriteAnalysis(ByVal Analysis As ICVAnalysis, ByVal Parent As XML.XmlNode)
        Dim AnalysisNode As XML.XmlElement

        AnalysisNode = _Doc.CreateElement("Analysis")
        AnalysisNode.SetAttribute("ID", Analysis.ID.ToString())
        AnalysisNode.SetAttribute("Name", Analysis.Name)
        AnalysisNode.SetAttribute("Version", "2.0.8.3")
        AnalysisNode.AppendChild(NewTextNode("Description", Analysis.Description))
        AnalysisNode.AppendChild(NewTextNode("Author", Analysis.Author))
        ' In custom .NET format strings, "/" and ":" are replaced by the current culture's date
        ' and time separators. The stored text can therefore differ between machines with
        ' different regional settings, even though the pattern is fixed.
        AnalysisNode.AppendChild(NewTextNode("DateCreated", Analysis.DateCreated.ToString("MM/dd/yyyy HH:mm:ss")))
        AnalysisNode.AppendChild(NewTextNode("DateModified", Analysis.DateModified.ToString("MM/dd/yyyy HH:mm:ss")))
        AnalysisNode.AppendChild(NewTextNode("Path", Analysis.Path))

        ' Scenarios come first in the output, but indicators and assumptions do not depend on this
        ' element: they read scenarios from _Analysis directly.
        WriteScenarios(Analysis.Scenarios, AnalysisNode)
        WriteCategories(Analysis.Categories, AnalysisNode)
        WriteDatasets(Analysis.Datasets, AnalysisNode)
        WriteIndicators(Analysis.Indicators, AnalysisNode)
        WriteAssumptions(Analysis.Assumptions, AnalysisNode)
        WriteAlerts(Analysis.Alerts, AnalysisNode)
        WriteCharts(Analysis.Charts, AnalysisNode)
        WriteViewStates(Analysis.ViewStates, AnalysisNode)
        WriteLinks(Analysis.Links, AnalysisNode)
        ' Reports is always written as an empty element; no report data is read from the analysis.
        AnalysisNode.AppendChild(_Doc.CreateElement("Reports"))

        ' The finished subtree is attached in one step, after all of its children have been built.
        Parent.AppendChild(AnalysisNode)
    End Sub

    ''' <summary>
    ''' Categories are plain strings. Each becomes an empty Category element carrying only a Name
    ''' attribute, duplicate names produce duplicate elements, and no category is written as text
    ''' content.
    ''' </summary>
    Private Sub WriteCategories(ByVal Categories As ICVCategoryCollection, ByVal Parent As XML.XmlNode)
        Dim CatNode As XML.XmlElement
        Dim CategoriesNode As XML.XmlElement = _Doc.CreateElement("Categories")
        For Each cat As String In Categories.Categories
            CatNode = _Doc.CreateElement("Category")
            CatNode.SetAttribute("Name", cat)
            CategoriesNode.AppendChild(CatNode)
        Next
        Parent.AppendChild(CategoriesNode)
    End Sub

    Private Sub WriteScenarios(ByVal Scenarios As ICVScenarioCollection, ByVal Parent As XML.XmlNode)
        Dim Scenario As ICVScenario
        Dim ScenariosNode As XML.XmlElement = _Doc.CreateElement("Scenarios")

        For Each Scenario In Scenarios
            WriteScenario(Scenario, ScenariosNode)
        Next

        Parent.AppendChild(ScenariosNode)
    End Sub

    ''' <summary>
    ''' Writes one scenario. The ID and Name attributes are the keys other parts of the file refer
    ''' to; Value elements use the Name.
    ''' </summary>
    Private Sub WriteScenario(ByVal Scenario As ICVScenario, ByVal Parent As XML.XmlNode)
        Dim ScenarioNode As XML.XmlElement

        ScenarioNode = _Doc.CreateElement("Scenario")
        ScenarioNode.SetAttribute("ID", Scenario.ID.ToString())
        ScenarioNode.SetAttribute("Name", Scenario.Name)
        ScenarioNode.AppendChild(NewTextNode("Description", Scenario.Description))
        ScenarioNode.AppendChild(NewTextNode("CreateDate", Scenario.CreateDate.ToString("MM/dd/yyyy HH:mm:ss")))
        ' ArcFrameID is written through ToString, so its text form depends on that property's
        ' type.
        ScenarioNode.AppendChild(NewTextNode("ArcFrameID", Scenario.ArcFrameID.ToString()))

        Parent.AppendChild(ScenarioNode)
    End Sub

#End Region

#Region "Data"

    Private Sub WriteDatasets(ByVal Datasets As ICVDatasetCollection, ByVal Parent As XML.XmlNode)
        Dim Dataset As ICVDataset
        Dim DatasetsNode As XML.XmlElement = _Doc.CreateElement("Datasets")

        For Each Dataset In Datasets
            WriteDataset(Dataset, DatasetsNode)
        Next

        Parent.AppendChild(DatasetsNode)
    End Sub

    ''' <summary>
    ''' Writes one dataset as its layers followed by its attributes.
    ''' </summary>
    Private Sub WriteDataset(ByVal Dataset As ICVDataset, ByVal Parent As XML.XmlNode)
        Dim DatasetNode As XML.XmlElement

        DatasetNode = _Doc.CreateElement("Dataset")
        ' Every dataset gets the literal name "Dataset"; no property of the dataset supplies this
        ' value.
        DatasetNode.SetAttribute("Name", "Dataset")

        WriteLayers(Dataset.Layers, DatasetNode)
        WriteAttributes(Dataset.Attributes, DatasetNode)

        Parent.AppendChild(DatasetNode)
    End Sub

    ''' <summary>
    ''' Layers is an untyped ArrayList. The For Each casts each item to ICVLayer, so an item that
    ''' does not implement it raises InvalidCastException partway through the build.
    ''' </summary>
    Private Sub WriteLayers(ByVal Layers As ArrayList, ByVal Parent As XML.XmlNode)
        Dim Layer As ICVLayer
        Dim LayersNode As XML.XmlElement = _Doc.CreateElement("Layers")

        For Each Layer In Layers
            WriteLayer(Layer, LayersNode)
        Next

        Parent.AppendChild(LayersNode)
    End Sub

    Private Sub WriteLayer(ByVal Layer As ICVLayer, ByVal Parent As XML.XmlNode)
        Dim LayerNode As XML.XmlElement

        LayerNode = _Doc.CreateElement("Layer")
        LayerNode.SetAttribute("ID", Layer.ID.ToString())
        LayerNode.SetAttribute("Name", Layer.Name)
        LayerNode.AppendChild(NewTextNode("Description", Layer.Description))
        LayerNode.AppendChild(NewTextNode("ArcLayerID", Layer.ArcLayerID.ToString()))
        LayerNode.AppendChild(NewTextNode("IsDynamic", Layer.IsDynamic.ToString()))
        Parent.AppendChild(LayerNode)
    End Sub

    Private Sub WriteAttributes(ByVal Attributes As ICVDatasetAttributeCollection, ByVal Parent As XML.XmlNode)
        Dim Attribute As ICVAttribute
        Dim AttributesNode As XML.XmlElement = _Doc.CreateElement("Attributes")

        For Each Attribute In Attributes
            WriteAttribute(Attribute, AttributesNode)
        Next

        Parent.AppendChild(AttributesNode)
    End Sub

    ''' <summary>
    ''' Writes one dataset attribute. The formula is taken from FormulaString, and Booleans are
    ''' written with ToString, giving "True" or "False".
    ''' </summary>
    Private Sub WriteAttribute(ByVal Attribute As ICVAttribute, ByVal Parent As XML.XmlNode)
        Dim AttributeNode As XML.XmlElement

        AttributeNode = _Doc.CreateElement("Attribute")
        AttributeNode.SetAttribute("ID", Attribute.ID.ToString())
        AttributeNode.SetAttribute("Name", Attribute.Name)
        AttributeNode.AppendChild(NewTextNode("FieldAlias", Attribute.FieldAlias))
        AttributeNode.AppendChild(NewTextNode("FieldName", Attribute.FieldName))
        AttributeNode.AppendChild(NewTextNode("Formula", Attribute.FormulaString))
        AttributeNode.AppendChild(NewTextNode("Description", Attribute.Description))
        AttributeNode.AppendChild(NewTextNode("Decimals", Attribute.Decimals.ToString()))
        AttributeNode.AppendChild(NewTextNode("Units", Attribute.Units))
        AttributeNode.AppendChild(NewTextNode("Category", Attribute.Category))
        AttributeNode.AppendChild(NewTextNode("IsBoolean", Attribute.IsBoolean.ToString()))
        AttributeNode.AppendChild(NewTextNode("IsLinked", Attribute.IsLinked.ToString()))
        Parent.AppendChild(AttributeNode)
    End Sub

#End Region

#Region "Indicators"

    ''' <summary>
    ''' Each indicator carries its definition plus one value per scenario of the analysis being
    ''' written.
    ''' </summary>
    Private Sub WriteIndicators(ByVal Indicators As ICVIndicatorCollection, ByVal Parent As XML.XmlNode)
        Dim Indicator As ICVIndicator
        Dim IndicatorsNode As XML.XmlElement = _Doc.CreateElement("Indicators")

        For Each Indicator In Indicators
            WriteIndicator(Indicator, IndicatorsNode)
        Next

        Parent.AppendChild(IndicatorsNode)
    End Sub

    Private Sub WriteIndicator(ByVal Indicator As ICVIndicator, ByVal Parent As XML.XmlNode)
        Dim IndicatorNode As XML.XmlElement
        IndicatorNode = _Doc.CreateElement("Indicator")
        IndicatorNode.SetAttribute("ID", Indicator.ID.ToString())
        IndicatorNode.SetAttribute("Name", Indicator.Name)
        IndicatorNode.AppendChild(NewTextNode("Description", Indicator.Description))
        IndicatorNode.AppendChild(NewTextNode("Decimals", Indicator.Decimals.ToString()))
        ' Units are lower-cased for indicators and assumptions only. Attributes and ranges keep
        ' their units unchanged, so the same unit text can appear in different cases within one
        ' file.
        IndicatorNode.AppendChild(NewTextNode("Units", Indicator.Units.ToLower))
        IndicatorNode.AppendChild(NewTextNode("Formula", Indicator.FormulaString))
        IndicatorNode.AppendChild(NewTextNode("Category", Indicator.Category))
        IndicatorNode.AppendChild(NewTextNode("IsLinked", Indicator.IsLinked.ToString))
        Dim ValuesNode As XML.XmlElement = _Doc.CreateElement("Values")
        ' Produces one Value element per scenario, in the analysis's scenario order. The indicator
        ' is cast to the concrete CVIndicator because Value(Scenario) is called through that
        ' class; an indicator that implements only the interface would raise InvalidCastException
        ' here.
        For Each Scenario As ICVScenario In _Analysis.Scenarios
            WriteValue(CType(Indicator, CVIndicator).Value(Scenario), Scenario, ValuesNode)
        Next
        IndicatorNode.AppendChild(ValuesNode)
        Parent.AppendChild(IndicatorNode)
    End Sub

    Private Sub WriteAssumptions(ByVal Assumptions As ICVAssumptionCollection, ByVal Parent As XML.XmlNode)
        Dim Assumption As ICVAssumption
        Dim AssumptionsNode As XML.XmlElement = _Doc.CreateElement("Assumptions")

        For Each Assumption In Assumptions
            WriteAssumption(Assumption, AssumptionsNode)
        Next

        Parent.AppendChild(AssumptionsNode)
    End Sub

    ''' <summary>
    ''' Writes an assumption's labels and flags, then its Range, then one value per scenario. The
    ''' range therefore always precedes the Values element in the output.
    ''' </summary>
    Private Sub WriteAssumption(ByVal Assumption As ICVAssumption, ByVal Parent As XML.XmlNode)
        Dim AssumptionNode As XML.XmlElement

        AssumptionNode = _Doc.CreateElement("Assumption")
        AssumptionNode.SetAttribute("ID", Assumption.ID.ToString())
        AssumptionNode.SetAttribute("Name", Assumption.Name)
        AssumptionNode.AppendChild(NewTextNode("Description", Assumption.Description))
        AssumptionNode.AppendChild(NewTextNode("Decimals", Assumption.Decimals.ToString()))
        AssumptionNode.AppendChild(NewTextNode("Units", Assumption.Units.ToLower))
        AssumptionNode.AppendChild(NewTextNode("Category", Assumption.Category))
        AssumptionNode.AppendChild(NewTextNode("MinLabel", Assumption.MinLabel))
        AssumptionNode.AppendChild(NewTextNode("MaxLabel", Assumption.MaxLabel))
        AssumptionNode.AppendChild(NewTextNode("DefaultLabel", Assumption.DefaultLabel))
        AssumptionNode.AppendChild(NewTextNode("IsTied", Assumption.IsTied.ToString()))
        AssumptionNode.AppendChild(NewTextNode("IsFixed", Assumption.IsFixed.ToString()))

        WriteRange(Assumption.Range, AssumptionNode)

        Dim ValuesNode As XML.XmlElement = _Doc.CreateElement("Values")
        For Each Scenario As ICVScenario In _Analysis.Scenarios
            ' Same per-scenario pattern as indicators, cast to the concrete CVAssumption to reach
            ' Value(Scenario).
            WriteValue(CType(Assumption, CVAssumption).Value(Scenario), Scenario, ValuesNode)
        Next
        AssumptionNode.AppendChild(ValuesNode)

        Parent.AppendChild(AssumptionNode)
    End Sub

    ''' <summary>
    ''' Writes the attributes shared by all ranges, then the children for the specific kind of
    ''' range. Continuous is tested first, so an object implementing both interfaces is written as
    ''' continuous. A range of neither kind keeps only ID, Name, Type and Units.
    ''' </summary>
    Private Sub WriteRange(ByVal Range As ICVRange, ByVal Parent As XML.XmlNode)
        Dim RangeNode As XML.XmlElement
        RangeNode = _Doc.CreateElement("Range")
        RangeNode.SetAttribute("ID", Range.ID.ToString())
        RangeNode.SetAttribute("Name", Range.Name)
        RangeNode.SetAttribute("Type", Range.Type.ToString())
        RangeNode.AppendChild(NewTextNode("Units", Range.Units))
        If TypeOf Range Is ICVContinuousRange Then
            With DirectCast(Range, ICVContinuousRange)
                ' Numeric values are written with culture-sensitive ToString, so the decimal
                ' separator in the file follows the machine's regional settings.
                RangeNode.AppendChild(NewTextNode("Default", .Default.ToString))
                RangeNode.AppendChild(NewTextNode("Increment", .Increment.ToString))
                RangeNode.AppendChild(NewTextNode("MaxActive", .MaxActive.ToString))
                RangeNode.AppendChild(NewTextNode("Maximum", .Maximum.ToString))
                RangeNode.AppendChild(NewTextNode("MaxInRange", .MaxInRange.ToString))
                RangeNode.AppendChild(NewTextNode("MinActive", .MinActive.ToString))
                RangeNode.AppendChild(NewTextNode("Minimum", .Minimum.ToString))
                RangeNode.AppendChild(NewTextNode("MinInRange", .MinInRange.ToString))
            End With
        ElseIf TypeOf Range Is ICVDiscreteRange Then
            With DirectCast(Range, ICVDiscreteRange)
                ' Choices is appended after Default. Each choice is written through
                ' Object.ToString, whereas the default uses the value's AsString.
                Dim ChoicesNode As XML.XmlElement = _Doc.CreateElement("Choices")
                RangeNode.AppendChild(NewTextNode("Default", .Default.AsString))
                For Each Value As Object In .Choices
                    ChoicesNode.AppendChild(NewTextNode("Choice", Value.ToString))
                Next
                RangeNode.AppendChild(ChoicesNode)
            End With
        End If
        Parent.AppendChild(RangeNode)
    End Sub

    ''' <summary>
    ''' Writes a single scenario value. The scenario is identified by Name rather than ID, so two
    ''' scenarios with the same name produce Value elements that cannot be told apart.
    ''' </summary>
    Private Sub WriteValue(ByVal Value As ICVValue, ByVal Scenario As ICVScenario, ByVal Parent As XML.XmlNode)
        Dim ValueNode As XML.XmlElement
        ValueNode = _Doc.CreateElement("Value")
        ValueNode.SetAttribute("Scenario", Scenario.Name)
        ValueNode.SetAttribute("ValueType", Value.ValueType.ToString)
        ValueNode.AppendChild(NewTextNode("ValueString", Value.AsString))
        Parent.AppendChild(ValueNode)
    End Sub

    Private Sub WriteAlerts(ByVal Alerts As ICVAlertCollection, ByVal Parent As XML.XmlNode)
        Dim Alert As ICVAlert
        Dim AlertsNode As XML.XmlElement = _Doc.CreateElement("Alerts")

        For Each Alert In Alerts
            WriteAlert(Alert, AlertsNode)
        Next

        Parent.AppendChild(AlertsNode)
    End Sub

    Private Sub WriteAlert(ByVal Alert As ICVAlert, ByVal Parent As XML.XmlNode)
        Dim AlertNode As XML.XmlElement

        AlertNode = _Doc.CreateElement("Alert")
        AlertNode.SetAttribute("ID", Alert.ID.ToString())
        AlertNode.SetAttribute("Name", Alert.Name)
        AlertNode.AppendChild(NewTextNode("Description", Alert.Description))
        AlertNode.AppendChild(NewTextNode("AlertInRange", Alert.AlertInRange.ToString()))
        AlertNode.AppendChild(NewTextNode("LinkType", Alert.LinkType.ToString()))
        ' Only the linked element's ID is stored, not its contents; LinkType records what kind of
        ' element that ID refers to.
        AlertNode.AppendChild(NewTextNode("LinkElement", Alert.LinkElement.ID.ToString()))
        AlertNode.AppendChild(NewTextNode("AlertOn", Alert.AlertOn.ToString()))
        ' Colors are stored as signed 32-bit ARGB integers. For example, opaque red (alpha FF, red
        ' FF, green 00, blue 00, hex FFFF0000) is written as -65536.
        AlertNode.AppendChild(NewTextNode("Color", Alert.Color.ToArgb.ToString))
        AlertNode.AppendChild(NewTextNode("ColorOn", Alert.ColorOn.ToString()))
        AlertNode.AppendChild(NewTextNode("IconOn", Alert.IconOn.ToString()))
        AlertNode.AppendChild(NewTextNode("UserMessage", Alert.UserMessage))

        ' The alert's range is written last, through the same WriteRange used for assumptions.
        WriteRange(Alert.Range, AlertNode)

        Parent.AppendChild(AlertNode)
    End Sub

    Private Sub WriteCharts(ByVal Charts As ICVChartCollection, ByVal Parent As XML.XmlNode)
        Dim Chart As ICVChart
        Dim ChartsNode As XML.XmlElement = _Doc.CreateElement("Charts")

        For Each Chart In Charts
            WriteChart(Chart, ChartsNode)
        Next

        Parent.AppendChild(ChartsNode)
    End Sub

    ''' <summary>
    ''' Writes the chart's display settings as text children, then its item series and its reference
    ''' lines as two separate containers.
    ''' </summary>
    Private Sub WriteChart(ByVal Chart As ICVChart, ByVal Parent As XML.XmlNode)
        Dim ChartNode As XML.XmlElement

        ChartNode = _Doc.CreateElement("Chart")
        ChartNode.SetAttribute("ID", Chart.ID.ToString())
        ChartNode.SetAttribute("Name", Chart.Name)
        ChartNode.AppendChild(NewTextNode("Subtitle", Chart.Subtitle))
        ChartNode.AppendChild(NewTextNode("Type", Chart.Type.ToString()))
        ChartNode.AppendChild(NewTextNode("Chart3D", Chart.Chart3D.ToString()))
        ChartNode.AppendChild(NewTextNode("ShowValues", Chart.ShowValues.ToString()))
        ChartNode.AppendChild(NewTextNode("Decimals", Chart.Decimals.ToString()))
        ChartNode.AppendChild(NewTextNode("XLabel", Chart.XLabel))
        ChartNode.AppendChild(NewTextNode("XShowGrid", Chart.XShowGrid.ToString()))
        ChartNode.AppendChild(NewTextNode("YLabel", Chart.YLabel))
        ChartNode.AppendChild(NewTextNode("YMax", Chart.YMax.ToString()))
        ChartNode.AppendChild(NewTextNode("YMin", Chart.YMin.ToString()))
        ChartNode.AppendChild(NewTextNode("YShowGrid", Chart.YShowGrid.ToString()))
        ChartNode.AppendChild(NewTextNode("YStep", Chart.YStep.ToString()))

        WriteChartItems(Chart.Items, ChartNode)

        WriteChartLines(Chart.Lines, ChartNode)

        Parent.AppendChild(ChartNode)
    End Sub

    Private Sub WriteChartItems(ByVal Items As ArrayList, ByVal Parent As XML.XmlNode)
        Dim Item As ICVChartItem
        Dim ItemsNode As XML.XmlElement = _Doc.CreateElement("ChartItems")

        For Each Item In Items
            WriteChartItem(Item, ItemsNode)
        Next

        Parent.AppendChild(ItemsNode)
    End Sub

    ''' <summary>
    ''' An item refers to its source element by type and ID only. The hatch style is written as its
    ''' underlying integer rather than its enum name.
    ''' </summary>
    Private Sub WriteChartItem(ByVal Item As ICVChartItem, ByVal Parent As XML.XmlNode)
        Dim ItemNode As XML.XmlElement = _Doc.CreateElement("ChartItem")
        ItemNode.SetAttribute("ID", Item.ID.ToString())
        ItemNode.AppendChild(NewTextNode("LinkType", Item.Element.Type.ToString()))
        ItemNode.AppendChild(NewTextNode("Element", Item.Element.ID.ToString()))
        ItemNode.AppendChild(NewTextNode("Color", Item.Color.ToArgb.ToString))
        ' CInt turns the hatch style enum into its numeric value, so the file holds a number and
        ' not the style's name.
        ItemNode.AppendChild(NewTextNode("HatchStyle", CInt(Item.HatchStyle).ToString))
        ItemNode.AppendChild(NewTextNode("SolidColor", Item.SolidColor.ToString))
        ItemNode.AppendChild(NewTextNode("Label", Item.Label))
        Parent.AppendChild(ItemNode)
    End Sub

    Private Sub WriteChartLines(ByVal Lines As ArrayList, ByVal Parent As XML.XmlNode)
        Dim Line As ICVChartLine
        Dim LinesNode As XML.XmlElement = _Doc.CreateElement("ChartLines")

        For Each Line In Lines
            WriteChartLine(Line, LinesNode)
        Next

        Parent.AppendChild(LinesNode)
    End Sub

    Private Sub WriteChartLine(ByVal Line As ICVChartLine, ByVal Parent As XML.XmlNode)
        Dim LineNode As XML.XmlElement = _Doc.CreateElement("ChartLine")
        LineNode.SetAttribute("ID", Line.ID.ToString())
        LineNode.AppendChild(NewTextNode("Color", Line.Color.ToArgb.ToString))
        ' A line's Alert is optional and the element is left out entirely when there is none, so a
        ' reader must treat a missing Alert element as no alert.
        If Not Line.Alert Is Nothing Then
            LineNode.AppendChild(NewTextNode("Alert", Line.Alert.ID.ToString))
        End If
        LineNode.AppendChild(NewTextNode("Value", Line.Value.ToString))
        LineNode.AppendChild(NewTextNode("Label", Line.Label))
        Parent.AppendChild(LineNode)
    End Sub

#End Region

#Region "View states and links"

    Private Sub WriteViewStates(ByVal States As ICVViewStateCollection, ByVal Parent As XML.XmlNode)
        Dim State As ICVViewState
        Dim StatesNode As XML.XmlElement = _Doc.CreateElement("ViewStates")

        For Each State In States
            WriteViewState(State, StatesNode)
        Next

        Parent.AppendChild(StatesNode)
    End Sub

    ''' <summary>
    ''' Writes one saved view state. Its StateText goes into a child element named "XML".
    ''' </summary>
    Private Sub WriteViewState(ByVal State As ICVViewState, ByVal Parent As XML.XmlNode)
        Dim StateNode As XML.XmlElement

        StateNode = _Doc.CreateElement("ViewState")
        StateNode.SetAttribute("ID", State.ID.ToString())
        StateNode.SetAttribute("Name", State.Name)
        StateNode.AppendChild(NewTextNode("Description", State.Description))
        ' Assigning through InnerText escapes markup characters, so the state text is kept as
        ' escaped text inside this element and not turned into child nodes.
        StateNode.AppendChild(NewTextNode("XML", State.StateText))
        Parent.AppendChild(StateNode)
    End Sub

    ''' <summary>
    ''' The linker is enumerated directly with For Each, and each item is cast to ICVLink.
    ''' </summary>
    Private Sub WriteLinks(ByVal Links As ICVLinker, ByVal Parent As XML.XmlNode)
        Dim Link As ICVLink
        Dim LinksNode As XML.XmlElement = _Doc.CreateElement("Links")

        For Each Link In Links
            WriteLink(Link, LinksNode)
        Next

        Parent.AppendChild(LinksNode)
    End Sub

    ''' <summary>
    ''' A link has no attributes; both of its ends are stored as an ID plus an element type, and
    ''' both are required to find the target.
    ''' </summary>
    Private Sub WriteLink(ByVal Link As ICVLink, ByVal Parent As XML.XmlNode)
        Dim LinkNode As XML.XmlElement
        LinkNode = _Doc.CreateElement("Link")
        LinkNode.AppendChild(NewTextNode("FromID", Link.FromID.ToString))
        LinkNode.AppendChild(NewTextNode("FromType", Link.FromType.ToString))
        LinkNode.AppendChild(NewTextNode("ToID", Link.ToID.ToString))
        LinkNode.AppendChild(NewTextNode("ToType", Link.ToType.ToString))
        Parent.AppendChild(LinkNode)
    End Sub

#End Region

    ''' <summary>
    ''' Creates an element from the shared document whose text content is Value. InnerText escapes
    ''' characters such as &lt; and &amp; when written, so arbitrary strings are stored as text.
    ''' </summary>
    Private Function NewTextNode(ByVal Name As String, ByVal Value As String) As XML.XmlNode
        Dim Node As XML.XmlElement = _Doc.CreateElement(Name)
        Node.InnerText = Value
        Return Node
    End Function

End Class
