' Builds an in-memory analysis from an XML document. One of the load methods parses or accepts the
' document, then Read finds the top-level Analysis element and fills the caller's ICVAnalysis with
' its header fields and each of its collections. Read stores the analysis in _Analysis, and the
' nested readers use that field both as the owner passed to new objects and as the place where IDs
' are resolved. For that reason the section readers run in a fixed order that puts scenarios,
' assumptions and indicators before the values, alerts and charts that refer to them. Collection
' readers loop over child elements by name and hand each match to a single-item reader that
' returns a new object, and item readers ignore child names they do not recognize. Extended
' properties are read last, through a recursive dictionary and list reader that rebuilds typed
' values from a Type attribute.
Imports System.IO
Imports System.Xml

Friend Class XMLAnalysisReader

    ''' <summary>
    ''' The analysis being filled, which Read sets before any nested reader runs. New scenarios,
    ''' layers, attributes, ranges and other objects get it as their owner. ID lookups for values,
    ''' alerts, chart items and chart lines search its collections, so the nested readers depend on
    ''' Read having set it.
    ''' </summary>
    Private _Analysis As ICVAnalysis
    ''' <summary>
    ''' The document that Read walks. Each LoadXML or SetXML call replaces it with a freshly parsed
    ''' document, and SetDocument replaces it with the caller's own object by reference. One of
    ''' these must run before Read; if none has run, _Doc is Nothing and Read throws
    ''' NullReferenceException.
    ''' </summary>
    Private _Doc As XmlDocument

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Parses the file at FileName into a new document. Clearing XmlResolver stops the parser from
    ''' fetching external DTDs or entities that the file refers to. If the file is missing or not
    ''' well-formed, Load throws after _Doc has already been replaced by the new document.
    ''' </summary>
    Public Sub LoadXML(ByVal FileName As String)
        _Doc = New XmlDocument
        _Doc.XmlResolver = Nothing
        _Doc.Load(FileName)
    End Sub

    ''' <summary>
    ''' Works like the file overload but reads from an open stream, starting at the stream's current
    ''' position.
    ''' </summary>
    Public Sub LoadXML(ByVal stm As Stream)
        _Doc = New XmlDocument
        _Doc.XmlResolver = Nothing
        _Doc.Load(stm)
    End Sub

    ''' <summary>
    ''' Takes the XML text itself rather than a path and parses it with LoadXml. The resolver is
    ''' cleared the same way as in LoadXML.
    ''' </summary>
    Public Sub SetXML(ByVal XML As String)
        _Doc = New XmlDocument
        _Doc.XmlResolver = Nothing
        _Doc.LoadXml(XML)
    End Sub

    ''' <summary>
    ''' Uses an already-built document as it is. The reference is stored, not copied, so later
    ''' changes the caller makes to Doc are seen by Read. The resolver setting is left as the caller
    ''' set it.
    ''' </summary>
    Public Sub SetDocument(ByVal Doc As XmlDocument)
        _Doc = Doc
    End Sub

    ''' <summary>
    ''' Only the document's direct children are scanned, and only the first one named Analysis is
    ''' read. A document whose root has any other name leaves Analysis untouched without raising an
    ''' error. _Analysis is assigned first because the nested readers rely on it.
    ''' </summary>
    Public Sub Read(ByVal Analysis As ICVAnalysis)
        Dim Node As XmlNode

        _Analysis = Analysis

        For Each Node In _Doc.ChildNodes
            If Node.Name = "Analysis" Then
                ReadAnalysis(Analysis, Node)
                Exit For
            End If
        Next
    End Sub

    ''' <summary>
    ''' Fills the header fields first, then reads each section in its own pass over the children, so
    ''' the order of sections in the file does not matter. Scenarios come first because ReadValue
    ''' resolves each value's scenario from _Analysis.Scenarios. Indicators and assumptions come
    ''' before alerts and charts because those look elements up by ID, and alerts come before charts
    ''' because chart lines look alerts up by ID. Every child with a matching name is read, so two
    ''' Scenarios elements both add to the same collection.
    ''' </summary>
    Private Sub ReadAnalysis(ByVal Analysis As ICVAnalysis, ByVal Node As XmlNode)
        Dim Child As XmlNode

        ' The ID, Name and Version attributes are required. If one is missing, .Value throws
        ' NullReferenceException. Text that is not a GUID or a dotted version string makes the
        ' Guid or Version constructor throw, and nothing here catches that, so the load stops.
        Analysis.ID = New System.Guid(Node.Attributes("ID").Value)

        Analysis.Name = Node.Attributes("Name").Value
        Analysis.Version = New System.Version(Node.Attributes("Version").Value)

        ' Header children may appear in any order, and when a name repeats, the last one wins.
        ' DateCreated and DateModified go through GetDate, so an unreadable date becomes the
        ' current time instead of failing the load.
        For Each Child In Node.ChildNodes
            Select Case Child.Name
                Case "Description"
                    Analysis.Description = Child.InnerText
                Case "Author"
                    Analysis.Author = Child.InnerText
                Case "DateCreated"
                    Analysis.DateCreated = GetDate(Child.InnerText)
                Case "DateModified"
                    Analysis.DateModified = GetDate(Child.InnerText)
                Case "Path"
                    Analysis.Path = Child.InnerText
            End Select
        Next

        For Each Child In Node.ChildNodes
            If Child.Name = "Scenarios" Then
                ReadScenarios(Analysis.Scenarios, Child)
            End If
        Next

        For Each Child In Node.ChildNodes
            If Child.Name = "Categories" Then
                ReadCategories(Analysis.Categories, Child)
            End If
        Next

        For Each Child In Node.ChildNodes
            If Child.Name = "Datasets" Then
                ReadDatasets(Analysis.Datasets, Child)
            End If
        Next

        For Each Child In Node.ChildNodes
            If Child.Name = "Indicators" Then
                ReadIndicators(Analysis.Indicators, Child)
            End If
        Next

        For Each Child In Node.ChildNodes
            If Child.Name = "Assumptions" Then
                ReadAssumptions(Analysis.Assumptions, Child)
            End If
        Next

        For Each Child In Node.ChildNodes
            If Child.Name = "Alerts" Then
                ReadAlerts(Analysis.Alerts, Child)
            End If
        Next

        For Each Child In Node.ChildNodes
            If Child.Name = "Charts" Then
                ReadCharts(Analysis.Charts, Child)
            End If
        Next

        For Each Child In Node.ChildNodes
            If Child.Name = "ViewStates" Then
                ReadViewStates(Analysis.ViewStates, Child)
            End If
        Next

        For Each Child In Node.ChildNodes
            If Child.Name = "Links" Then
                ReadLinks(Analysis.Links, Child)
            End If
        Next

        For Each Child In Node.ChildNodes
            If Child.Name = "Reports" Then
                ReadReports(Analysis.Reports, Child)
            End If
        Next

        ' Extended properties are read last. They only fill Analysis.ExtendedProperties, and no
        ' other reader here looks them up.
        For Each Child In Node.ChildNodes
            Select Case Child.Name
                Case "ExtendedProperties"
                    ReadExtProps(Analysis, Child)

            End Select

        Next

    End Sub

    ''' <summary>
    ''' Each Category element becomes a CVCategory built from its Name attribute and 0, and Name is
    ''' required. The ID attribute is optional; when it is absent, the category keeps whatever ID
    ''' its constructor gave it.
    ''' </summary>
    Private Sub ReadCategories(ByVal Categories As ICVCategoryCollection, ByVal Node As XmlNode)
        Dim Child As XmlNode
        Dim Category As ICVCategory

        For Each Child In Node.ChildNodes
            If Child.Name = "Category" Then
                Category = New CVCategory(_Analysis, Child.Attributes("Name").Value, 0)

                If Child.Attributes("ID") IsNot Nothing Then
                    Category.ID = New System.Guid(Child.Attributes("ID").Value)
                End If
                Categories.Add(Category)
            End If
        Next
    End Sub


    Private Sub ReadScenarios(ByVal Scenarios As ICVScenarioCollection, ByVal Node As XmlNode)
        Dim Child As XmlNode

        For Each Child In Node.ChildNodes
            If Child.Name = "Scenario" Then
                Scenarios.Add(ReadScenario(Child))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Iterating Node directly walks its child nodes, the same as Node.ChildNodes does elsewhere.
    ''' The ID and Name attributes are required. ArcFrameID must be integer text or Integer.Parse
    ''' throws: " 12 " parses, with the spaces trimmed, but "12.0" does not.
    ''' </summary>
    Private Function ReadScenario(ByVal Node As XmlNode) As ICVScenario
        Dim Scenario As ICVScenario
        Dim Child As XmlNode

        Scenario = New CVScenario(_Analysis)

        Scenario.ID = New System.Guid(Node.Attributes("ID").Value)
        Scenario.Name = Node.Attributes("Name").Value

        For Each Child In Node
            Select Case Child.Name
                Case "ArcFrameID"
                    Scenario.ArcFrameID = Integer.Parse(Child.InnerText)
                Case "Description"
                    Scenario.Description = Child.InnerText
            End Select
        Next

        Return Scenario
    End Function

    Private Sub ReadDatasets(ByVal Datasets As ICVDatasetCollection, ByVal Node As XmlNode)
        Dim Child As XmlNode

        For Each Child In Node.ChildNodes
            If Child.Name = "Dataset" Then
                Datasets.Add(ReadDataset(Child))
            End If
        Next
    End Sub

    Private Function ReadDataset(ByVal Node As XmlNode) As ICVDataset
        Dim Dataset As ICVDataset
        Dim Child As XmlNode
        Dim IsNetwork As Boolean

        ' Datasets are created as CVLayerSource objects with an empty name. Unlike most elements,
        ' their ID attribute is optional.
        Dataset = New CVLayerSource(_Analysis, "")

        'grandfathered - earlier Dataset tags did not have guids
        If Not Node.Attributes("ID") Is Nothing Then
            Dataset.ID = New Guid(Node.Attributes("ID").Value)
        End If

        ' This first pass looks only at SourceType, so IsNetwork is known before Attributes is
        ' read, whichever order the two appear in. Any SourceType child naming NetworkDataset is
        ' enough to switch the Attributes element to ReadNetworkAttributes.
        IsNetwork = False

        For Each Child In Node.ChildNodes
            If Child.Name = "SourceType" Then
                If (ReadSourceType(Child.InnerText) = ecv_DatasetType.NetworkDataset) Then
                    IsNetwork = True
                End If
            End If
        Next

        ' Layers are read the same way whatever the source type; only the Attributes element
        ' depends on IsNetwork. Children with any other name, including SourceType itself, are
        ' passed over in this pass.
        For Each Child In Node.ChildNodes
            Select Case Child.Name
                Case "Layers"
                    ReadLayers(Dataset, Child)
                Case "Attributes"
                    If IsNetwork Then
                        ReadNetworkAttributes(Dataset, Child)
                    Else
                        ReadAttributes(Dataset, Child)
                    End If
            End Select
        Next

        Return Dataset
    End Function

    ''' <summary>
    ''' Maps a stored source type name to ecv_DatasetType. The match is case-sensitive, and any
    ''' other text gives Unknown, so an unrecognized name does not raise an error.
    ''' </summary>
    Private Function ReadSourceType(ByVal sSourceType As String) As ecv_DatasetType

        Select Case sSourceType

            Case "CAD"
                ReadSourceType = ecv_DatasetType.CAD
            Case "FeatureClass"
                ReadSourceType = ecv_DatasetType.FeatureClass
            Case "NetworkAnalysisClass"
                ReadSourceType = ecv_DatasetType.NetworkAnalysisClass
            Case "NetworkDataset"
                ReadSourceType = ecv_DatasetType.NetworkDataset
            Case "Raster"
                ReadSourceType = ecv_DatasetType.Raster
            Case "TableClass"
                ReadSourceType = ecv_DatasetType.TableClass
            Case "TIN"
                ReadSourceType = ecv_DatasetType.TIN
            Case Else
                ReadSourceType = ecv_DatasetType.Unknown

        End Select

    End Function

    ''' <summary>
    ''' Layers are added to the analysis-wide _Analysis.Layers collection, not to the dataset. The
    ''' only link back to the dataset is each layer's Dataset property, which is set before the
    ''' layer is added.
    ''' </summary>
    Private Sub ReadLayers(ByVal Dataset As ICVDataset, ByVal Node As XmlNode)
        Dim Layer As ICVLayer
        Dim Child As XmlNode

        For Each Child In Node.ChildNodes
            If Child.Name = "Layer" Then
                Layer = ReadLayer(Child)
                Layer.Dataset = Dataset
                _Analysis.Layers.Add(Layer)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Name and ID are read outside the Try, so a missing or malformed one still stops the whole
    ''' load. Each child, by contrast, is handled inside its own Try. A child whose text fails to
    ''' parse, such as an ArcLayerID of "abc" or an IsDynamic of "yes", is skipped, the layer keeps
    ''' its earlier value for that property, and the remaining children are still read.
    ''' </summary>
    Private Function ReadLayer(ByVal Node As XmlNode) As ICVLayer
        Dim Layer As ICVLayer
        Dim Child As XmlNode

        Layer = New CVLayer(_Analysis)

        Layer.Name = Node.Attributes("Name").Value
        Layer.ID = New System.Guid(Node.Attributes("ID").Value)

        For Each Child In Node.ChildNodes
            Try

                Select Case Child.Name
                    Case "Description"
                        Layer.Description = Child.InnerText
                    Case "ArcLayerID"
                        Layer.ArcLayerID = Integer.Parse(Child.InnerText)

                    Case "IsDynamic"
                        Layer.IsDynamic = Boolean.Parse(Child.InnerText)
                    ' Geometry and SourceType names are matched case-sensitively, and unmatched
                    ' text leaves the property as it was without an error. Unlike ReadSourceType,
                    ' this SourceType case has no Else, so it never forces Unknown.
                    Case "Geometry"
                        Select Case Child.InnerText
                            Case "Point"
                                Layer.GeometryType = ecv_GeometryType.Point
                            Case "MultiPoint"
                                Layer.GeometryType = ecv_GeometryType.MultiPoint
                            Case "Polygon"
                                Layer.GeometryType = ecv_GeometryType.Polygon
                            Case "Polyline"
                                Layer.GeometryType = ecv_GeometryType.Polyline
                            Case "Null"
                                Layer.GeometryType = ecv_GeometryType.Null
                        End Select

                    Case "SourceType"
                        Select Case Child.InnerText

                            Case "CAD"
                                Layer.SourceType = ecv_DatasetType.CAD
                            Case "FeatureClass"
                                Layer.SourceType = ecv_DatasetType.FeatureClass
                            Case "Raster"
                                Layer.SourceType = ecv_DatasetType.Raster
                            Case "TableClass"
                                Layer.SourceType = ecv_DatasetType.TableClass
                            Case "TIN"
                                Layer.SourceType = ecv_DatasetType.TIN
                            Case "Unknown"
                                Layer.SourceType = ecv_DatasetType.Unknown
                            Case "NetworkAnalysisClass"
                                Layer.SourceType = ecv_DatasetType.NetworkAnalysisClass
                            Case "NetworkDataset"
                                Layer.SourceType = ecv_DatasetType.NetworkDataset
                        End Select
                End Select

            Catch ex As Exception

            End Try
        Next

        Return Layer
    End Function

    ''' <summary>
    ''' Network datasets store their attributes with the same child layout as ordinary ones, and
    ''' both readers map the children the same way. Both also set the back reference to the owning
    ''' dataset before adding the attribute to Dataset.Attributes.
    ''' </summary>
    Private Sub ReadNetworkAttributes(ByVal Dataset As ICVDataset, ByVal Node As XmlNode)

        Dim NetworkAttribute As ICVAttribute
        Dim Child As XmlNode
        For Each Child In Node.ChildNodes
            If Child.Name = "Attribute" Then
                NetworkAttribute = ReadNetworkAttribute(Child)

                NetworkAttribute.Dataset = Dataset
                Dataset.Attributes.Add(NetworkAttribute)

            End If
        Next
    End Sub

    ''' <summary>
    ''' The ID and Name attributes are required. Decimals must be integer text, and IsBoolean must
    ''' be True or False in any letter case. Otherwise the parse throws, and because nothing on this
    ''' path catches it, the whole load stops.
    ''' </summary>
    Private Function ReadNetworkAttribute(ByVal Node As XmlNode) As ICVAttribute
        Dim NetworkAttribute As ICVAttribute
        Dim Child As XmlNode
        Dim intTest As Integer

        NetworkAttribute = New CVAttribute(_Analysis)

        NetworkAttribute.ID = New Guid(Node.Attributes("ID").Value)
        NetworkAttribute.Name = Node.Attributes("Name").Value

        For Each Child In Node.ChildNodes
            Select Case Child.Name
                Case "FieldAlias"
                    NetworkAttribute.FieldAlias = Child.InnerText
                Case "FieldName"
                    NetworkAttribute.FieldName = Child.InnerText
                Case "Formula"
                    NetworkAttribute.FormulaString = Child.InnerText
                Case "Description"
                    NetworkAttribute.Description = Child.InnerText
                Case "Decimals"
                    NetworkAttribute.Decimals = Integer.Parse(Child.InnerText)
                Case "Units"
                    NetworkAttribute.Units = Child.InnerText
                Case "Category"
                    NetworkAttribute.Category = Child.InnerText
                Case "IsBoolean"
                    NetworkAttribute.IsBoolean = Boolean.Parse(Child.InnerText)

                Case "DataType"
                    ' DataType text that matches none of the listed names leaves the data type as
                    ' the CVAttribute constructor set it.
                    Select Case Child.InnerText

                        Case "String"
                            NetworkAttribute.DataType = ecv_FieldType.String
                        Case "SmallInteger"
                            NetworkAttribute.DataType = ecv_FieldType.SmallInteger
                        Case "Integer"
                            NetworkAttribute.DataType = ecv_FieldType.Integer
                        Case "Single"
                            NetworkAttribute.DataType = ecv_FieldType.Single
                        Case "Double"
                            NetworkAttribute.DataType = ecv_FieldType.Double
                        Case "Date"
                            NetworkAttribute.DataType = ecv_FieldType.Date
                        Case "OID"
                            NetworkAttribute.DataType = ecv_FieldType.OID
                        Case "Geometry"
                            NetworkAttribute.DataType = ecv_FieldType.Geometry
                        Case "Blob"
                            NetworkAttribute.DataType = ecv_FieldType.Blob
                    End Select

                Case "Length"
                    intTest = Integer.Parse(Child.InnerText)

            End Select
        Next

        Return NetworkAttribute
    End Function

    Private Sub ReadAttributes(ByVal Dataset As ICVDataset, ByVal Node As XmlNode)
        Dim Attribute As ICVAttribute
        Dim Child As XmlNode

        For Each Child In Node.ChildNodes
            If Child.Name = "Attribute" Then
                Attribute = ReadAttribute(Child)
                Attribute.Dataset = Dataset
                Dataset.Attributes.Add(Attribute)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Ordinary attributes follow the same rules as network ones: ID and Name are required, and the
    ''' numeric and boolean children must parse or the load stops.
    ''' </summary>
    Private Function ReadAttribute(ByVal Node As XmlNode) As ICVAttribute
        Dim Attribute As ICVAttribute
        Dim Child As XmlNode
        Dim intTest As Integer

        Attribute = New CVAttribute(_Analysis)

        Attribute.ID = New Guid(Node.Attributes("ID").Value)
        Attribute.Name = Node.Attributes("Name").Value

        For Each Child In Node.ChildNodes
            Select Case Child.Name
                Case "FieldAlias"
                    Attribute.FieldAlias = Child.InnerText
                Case "FieldName"
                    Attribute.FieldName = Child.InnerText
                Case "Formula"
                    Attribute.FormulaString = Child.InnerText
                Case "Description"
                    Attribute.Description = Child.InnerText
                Case "Decimals"
                    Attribute.Decimals = Integer.Parse(Child.InnerText)
                Case "Units"
                    Attribute.Units = Child.InnerText
                Case "Category"
                    Attribute.Category = Child.InnerText
                Case "IsBoolean"
                    Attribute.IsBoolean = Boolean.Parse(Child.InnerText)
                ' DataType matching is case-sensitive. For example, "Double" is recognized, but
                ' "double" matches nothing and leaves the default in place.
                Case "DataType"
                    Select Case Child.InnerText
                        Case "String"
                            Attribute.DataType = ecv_FieldType.String
                        Case "SmallInteger"
                            Attribute.DataType = ecv_FieldType.SmallInteger
                        Case "Integer"
                            Attribute.DataType = ecv_FieldType.Integer
                        Case "Single"
                            Attribute.DataType = ecv_FieldType.Single
                        Case "Double"
                            Attribute.DataType = ecv_FieldType.Double
                        Case "Date"
                            Attribute.DataType = ecv_FieldType.Date
                        Case "OID"
                            Attribute.DataType = ecv_FieldType.OID
                        Case "Geometry"
                            Attribute.DataType = ecv_FieldType.Geometry
                        Case "Blob"
                            Attribute.DataType = ecv_FieldType.Blob
                    End Select
                Case "Length"
                    intTest = Integer.Parse(Child.InnerText)
            End Select
        Next

        Return Attribute
    End Function

    Private Sub ReadAssumptions(ByVal Assumptions As ICVAssumptionCollection, ByVal Node As XmlNode)
        Dim Child As XmlNode

        For Each Child In Node.ChildNodes
            If Child.Name = "Assumption" Then
                Assumptions.Add(ReadAssumption(Child))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Assumption children are read independently, so they may come in any order. The ID and Name
    ''' attributes are required, and IsTied and IsFixed must be True or False text.
    ''' </summary>
    Private Function ReadAssumption(ByVal Node As XmlNode) As ICVAssumption
        Dim Assumption As ICVAssumption
        Dim Child As XmlNode

        Assumption = New CVAssumption(_Analysis)
        Assumption.ID = New Guid(Node.Attributes("ID").Value)

        Assumption.Name = Node.Attributes("Name").Value

        For Each Child In Node.ChildNodes
            Select Case Child.Name
                Case "Description"
                    Assumption.Description = Child.InnerText
                Case "Decimals"
                    Assumption.Decimals = Integer.Parse(Child.InnerText)
                Case "Units"
                    Assumption.Units = Child.InnerText
                Case "Category"
                    Assumption.Category = Child.InnerText
                Case "MinLabel"
                    Assumption.MinLabel = Child.InnerText
                Case "MaxLabel"
                    Assumption.MaxLabel = Child.InnerText
                Case "DefaultLabel"
                    Assumption.DefaultLabel = Child.InnerText
                Case "IsTied"
                    Assumption.IsTied = Boolean.Parse(Child.InnerText)
                Case "IsFixed"
                    Assumption.IsFixed = Boolean.Parse(Child.InnerText)
                Case "Range"
                    ' ReadRange returns Nothing for a Type it does not know, and that Nothing is
                    ' stored as the assumption's range.
                    Assumption.Range = ReadRange(Child)
                Case "Values"
                    ' Values need the analysis's scenarios to be loaded already, because each
                    ' value is keyed by a scenario found in _Analysis.Scenarios. ReadAnalysis
                    ' ensures this by reading Scenarios first.
                    ReadValues(Assumption, Child)
            End Select
        Next

        Return Assumption
    End Function

    Private Sub ReadIndicators(ByVal Indicators As ICVIndicatorCollection, ByVal Node As XmlNode)
        Dim Child As XmlNode

        For Each Child In Node.ChildNodes
            If Child.Name = "Indicator" Then
                Indicators.Add(ReadIndicator(Child))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Indicators are read like assumptions but without a range. Their Formula child is kept as
    ''' text in FormulaString, and their Values depend on the scenarios in the same way.
    ''' </summary>
    Private Function ReadIndicator(ByVal Node As XmlNode) As ICVIndicator
        Dim Indicator As ICVIndicator
        Dim Child As XmlNode

        Indicator = New CVIndicator(_Analysis)

        Indicator.ID = New Guid(Node.Attributes("ID").Value)
        Indicator.Name = Node.Attributes("Name").Value

        For Each Child In Node.ChildNodes
            Select Case Child.Name
                Case "Description"
                    Indicator.Description = Child.InnerText
                Case "Decimals"
                    Indicator.Decimals = Integer.Parse(Child.InnerText)
                Case "Units"
                    Indicator.Units = Child.InnerText
                Case "Formula"
                    Indicator.FormulaString = Child.InnerText
                Case "Category"
                    Indicator.Category = Child.InnerText
                Case "Values"
                    ReadValues(Indicator, Child)
            End Select
        Next

        Return Indicator
    End Function

    ''' <summary>
    ''' Builds a range object whose class depends on the Type attribute. Continuous gives a
    ''' CVContinuousRange with numeric bounds and flags, and each of the three Choice types gives a
    ''' CVDiscreteRange holding a list of allowed values of the matching type. Any other Type value
    ''' matches no case, so the function returns Nothing. The Type, ID and Name attributes are
    ''' required for every kind.
    ''' </summary>
    Private Function ReadRange(ByVal Node As XmlNode) As ICVRange
        Dim RangeType As String
        Dim Child As XmlNode

        RangeType = Node.Attributes("Type").Value

        Select Case RangeType
            Case "Continuous"
                Dim ContinuousRange As ICVContinuousRange

                ContinuousRange = New CVContinuousRange(_Analysis)

                ' The return value is set before the fields are filled. It is the same object, so
                ' the later assignments still show up in the returned range.
                ReadRange = ContinuousRange

                ContinuousRange.ID = New Guid(Node.Attributes("ID").Value)
                ContinuousRange.Name = Node.Attributes("Name").Value

                ' Numbers are parsed with Double.Parse, which follows the current culture's number
                ' format, and flags are parsed with Boolean.Parse. A bad value throws and stops
                ' the whole load.
                For Each Child In Node.ChildNodes
                    Select Case Child.Name
                        Case "Units"
                            ContinuousRange.Units = Child.InnerText
                        Case "Default"
                            ContinuousRange.Default = Double.Parse(Child.InnerText)
                        Case "Increment"
                            ContinuousRange.Increment = Double.Parse(Child.InnerText)
                        Case "MaxActive"
                            ContinuousRange.MaxActive = Boolean.Parse(Child.InnerText)
                        Case "Maximum"
                            ContinuousRange.Maximum = Double.Parse(Child.InnerText)
                        Case "MaxInRange"
                            ContinuousRange.MaxInRange = Boolean.Parse(Child.InnerText)
                        Case "MinActive"
                            ContinuousRange.MinActive = Boolean.Parse(Child.InnerText)
                        Case "Minimum"
                            ContinuousRange.Minimum = Double.Parse(Child.InnerText)
                        Case "MinInRange"
                            ContinuousRange.MinInRange = Boolean.Parse(Child.InnerText)
                    End Select
                Next
            Case "ChoiceNumber"
                Dim DiscreteRange As ICVDiscreteRange

                DiscreteRange = New CVDiscreteRange(_Analysis, ecv_RangeType.ChoiceNumber)

                ReadRange = DiscreteRange

                DiscreteRange.ID = New Guid(Node.Attributes("ID").Value)
                DiscreteRange.Name = Node.Attributes("Name").Value

                ' Choices starts as an empty list, so a range with no Choices child still has a
                ' list rather than Nothing. A Choices child replaces it. The two other choice
                ' kinds below do the same.
                DiscreteRange.Choices = New ArrayList

                For Each Child In Node.ChildNodes
                    Select Case Child.Name
                        Case "Units"
                            DiscreteRange.Units = Child.InnerText
                        Case "Default"
                            ' The default is parsed to the same kind as the choices and wrapped in
                            ' a CVValue: a Double here, the raw text for ChoiceString, and a
                            ' Boolean for ChoiceBoolean.
                            DiscreteRange.Default = New CVValue(Double.Parse(Child.InnerText))
                        Case "Choices"
                            DiscreteRange.Choices = ReadChoices(Child, ecv_RangeType.ChoiceNumber)
                    End Select
                Next
            Case "ChoiceString"
                Dim DiscreteRange As ICVDiscreteRange

                DiscreteRange = New CVDiscreteRange(_Analysis, ecv_RangeType.ChoiceString)

                ReadRange = DiscreteRange

                DiscreteRange.ID = New Guid(Node.Attributes("ID").Value)
                DiscreteRange.Name = Node.Attributes("Name").Value

                DiscreteRange.Choices = New ArrayList

                For Each Child In Node.ChildNodes
                    Select Case Child.Name
                        Case "Units"
                            DiscreteRange.Units = Child.InnerText
                        Case "Default"
                            DiscreteRange.Default = New CVValue(Child.InnerText)
                        Case "Choices"
                            DiscreteRange.Choices = ReadChoices(Child, ecv_RangeType.ChoiceString)
                    End Select
                Next
            Case "ChoiceBoolean"
                Dim DiscreteRange As ICVDiscreteRange

                DiscreteRange = New CVDiscreteRange(_Analysis, ecv_RangeType.ChoiceBoolean)

                ReadRange = DiscreteRange

                DiscreteRange.ID = New Guid(Node.Attributes("ID").Value)
                DiscreteRange.Name = Node.Attributes("Name").Value

                DiscreteRange.Choices = New ArrayList

                For Each Child In Node.ChildNodes
                    Select Case Child.Name
                        Case "Units"
                            DiscreteRange.Units = Child.InnerText
                        Case "Default"
                            DiscreteRange.Default = New CVValue(Boolean.Parse(Child.InnerText))
                        Case "Choices"
                            DiscreteRange.Choices = ReadChoices(Child, ecv_RangeType.ChoiceBoolean)
                    End Select
                Next
        End Select
    End Function

    ''' <summary>
    ''' Converts every Choice child to the type that the range holds, keeping document order;
    ''' children with other names are skipped. For example, Choice texts "1" and "2.5" in a
    ''' ChoiceNumber range give a list of two Doubles, 1.0 and 2.5, while the same texts under
    ''' ChoiceString stay strings. Any range type other than the three choice kinds gives an empty
    ''' list.
    ''' </summary>
    Private Function ReadChoices(ByVal Node As XmlNode, ByVal RangeType As ecv_RangeType) As ArrayList
        Dim Child As XmlNode
        Dim Choices As ArrayList

        Choices = New ArrayList

        For Each Child In Node.ChildNodes
            If Child.Name = "Choice" Then
                If RangeType = ecv_RangeType.ChoiceNumber Then
                    Choices.Add(Double.Parse(Child.InnerText))
                ElseIf RangeType = ecv_RangeType.ChoiceString Then
                    Choices.Add(Child.InnerText)
                ElseIf RangeType = ecv_RangeType.ChoiceBoolean Then
                    Choices.Add(Boolean.Parse(Child.InnerText))
                End If
            End If
        Next

        Return Choices
    End Function

    ''' <summary>
    ''' Values are stored per scenario. ReadValue fills Scenario through its ByRef parameter, and
    ''' the value is then stored under that scenario on the assumption or indicator. The element is
    ''' cast once, by its ComponentType, before the loop. An element of any other type still has its
    ''' values parsed, but they are not stored.
    ''' </summary>
    Private Sub ReadValues(ByVal Element As ICVElement, ByVal Node As XmlNode)
        Dim Child As XmlNode
        Dim Value As ICVValue
        Dim Scenario As ICVScenario = Nothing

        Dim Assumption As ICVAssumption = Nothing
        Dim Indicator As ICVIndicator = Nothing

        If Element.ComponentType = ecv_ComponentType.Assumption Then
            Assumption = CType(Element, ICVAssumption)
        ElseIf Element.ComponentType = ecv_ComponentType.Indicator Then
            Indicator = CType(Element, ICVIndicator)
        End If

        For Each Child In Node.ChildNodes
            If Child.Name = "Value" Then
                Value = ReadValue(Child, Scenario)

                If Element.ComponentType = ecv_ComponentType.Assumption Then
                    Assumption.Value(Scenario) = Value
                ElseIf Element.ComponentType = ecv_ComponentType.Indicator Then
                    Indicator.Value(Scenario) = Value
                End If
            End If
        Next
    End Sub

    Private Function ReadValue(ByVal Node As XmlNode, ByRef Scenario As ICVScenario) As ICVValue
        Dim ValueString As String
        Dim Child As XmlNode
        Dim Value As CVValue
        Dim ValueType As String

        Value = New CVValue

        ' The scenario is found by the ScenarioID attribute when it is present, and otherwise by
        ' the Scenario attribute passed to Scenarios.Item. One of the two must exist, or the Else
        ' branch throws NullReferenceException.
        If Not Node.Attributes("ScenarioID") Is Nothing Then
            Scenario = _Analysis.Scenarios.ItemByID(New Guid(Node.Attributes("ScenarioID").Value))
        Else
            Scenario = _Analysis.Scenarios.Item(Node.Attributes("Scenario").Value)
        End If

        For Each Child In Node.ChildNodes
            Select Case Child.Name
                Case "ValueString"
                    ValueString = CStr(Child.InnerText)
            End Select
        Next

        ValueType = Node.Attributes("ValueType").Value

        ' ValueType is required. The text of the last ValueString child is handed to the CVValue
        ' constructor together with the matching ecv_ValueType, so CVValue decides how the text is
        ' converted. A ValueType other than the four names returns the CVValue built at the start.
        Select Case ValueType
            Case "String"
                Value = New CVValue(ecv_ValueType.String, ValueString)
            Case "Number"
                Value = New CVValue(ecv_ValueType.Number, ValueString)
            Case "Boolean"
                Value = New CVValue(ecv_ValueType.Boolean, ValueString)
            Case "Value"
                Value = New CVValue(ecv_ValueType.Value, ValueString)
        End Select

        Return Value
    End Function

    Private Sub ReadAlerts(ByVal Alerts As ICVAlertCollection, ByVal Node As XmlNode)
        Dim Child As XmlNode

        For Each Child In Node.ChildNodes
            If Child.Name = "Alert" Then
                Alerts.Add(ReadAlert(Child))
            End If
        Next
    End Sub

    ''' <summary>
    ''' A link element needs its type before its ID can be resolved. LinkElement is looked up only
    ''' against the type most recently read from LinkType, and f marks a successful match for
    ''' Assumption, Attribute or Indicator. If LinkElement appears before LinkType, the first pass
    ''' sees e still as All and skips it; the second pass, where e now holds the type, resolves it.
    ''' Any other link type never sets f, so both passes run and LinkElement stays unset.
    ''' </summary>
    Private Function ReadAlert(ByVal Node As XmlNode) As ICVAlert
        Dim Alert As ICVAlert
        Dim Child As XmlNode
        Dim e As ecv_ComponentType = ecv_ComponentType.All
        Dim f As Boolean = False
        Dim Passes As Integer = 0

        Alert = New CVAlert(_Analysis)
        Alert.ID = New Guid(Node.Attributes("ID").Value)
        Alert.Name = Node.Attributes("Name").Value

        ' On a second pass every child is processed again. The other properties are set again from
        ' the same text, and ReadRange builds a new range object that replaces the first one.
        Do While f = False AndAlso Passes < 2
            Passes += 1
            For Each Child In Node.ChildNodes
                Select Case Child.Name
                    Case "Description"
                        Alert.Description = Child.InnerText
                    Case "AlertInRange"
                        Alert.AlertInRange = Boolean.Parse(Child.InnerText)
                    Case "LinkType"
                        e = GetElemType(Child.InnerText)
                    Case "LinkElement"
                        Dim ID As Guid

                        ID = New Guid(Child.InnerText)

                        Select Case e
                            Case ecv_ComponentType.Assumption
                                Alert.LinkElement = _Analysis.Assumptions.ItemByID(ID)
                                f = True
                            Case ecv_ComponentType.Attribute
                                Alert.LinkElement = _Analysis.Attributes.GetByID(ID)
                                f = True
                            Case ecv_ComponentType.Indicator
                                Alert.LinkElement = _Analysis.Indicators.ItemByID(ID)
                                f = True
                        End Select

                    Case "AlertOn"
                        Alert.AlertOn = Boolean.Parse(Child.InnerText)
                    Case "Color"
                        ' Color is stored as a single packed ARGB integer. For example, -16777216,
                        ' which is &HFF000000, gives alpha 255 with red, green and blue at 0,
                        ' which is opaque black.
                        Alert.Color = Color.FromArgb(Integer.Parse(Child.InnerText))
                    Case "ColorOn"
                        Alert.ColorOn = Boolean.Parse(Child.InnerText)
                    Case "IconOn"
                        Alert.IconOn = Boolean.Parse(Child.InnerText)
                    Case "UserMessage"
                        Alert.UserMessage = Child.InnerText
                    Case "Range"
                        Alert.Range = ReadRange(Child)
                End Select
            Next
        Loop

        Return Alert
    End Function

    Private Sub ReadCharts(ByVal Charts As ICVChartCollection, ByVal Node As XmlNode)
        Dim Child As XmlNode
        Dim Chart As ICVChart

        ' A chart is added only when its Items count is above zero after reading. A chart whose
        ' ChartItem elements all failed to resolve is therefore discarded, together with any lines
        ' it had.
        For Each Child In Node.ChildNodes
            If Child.Name = "Chart" Then
                Chart = ReadChart(Child)
                If Not Chart Is Nothing Then
                    If Chart.Items.Count > 0 Then
                        Charts.Add(Chart)
                    End If

                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' The ID and Name attributes are required. Type names are matched case-sensitively: Range is
    ''' read as a Bar chart, and unknown text leaves the type set by the constructor. ChartItems and
    ''' ChartLines add to this chart as they are met, in document order among the other children.
    ''' </summary>
    Private Function ReadChart(ByVal Node As XmlNode) As ICVChart
        Dim Child As XmlNode
        Dim Chart As ICVChart

        Chart = New CVChart(_Analysis)

        Chart.ID = New System.Guid(Node.Attributes("ID").Value)

        Chart.Name = Node.Attributes("Name").Value

        For Each Child In Node.ChildNodes
            Select Case Child.Name
                Case "Subtitle"
                    Chart.Subtitle = Child.InnerText

                Case "Type"
                    Select Case Child.InnerText
                        Case "Bar"
                            Chart.Type = ecv_ChartType.Bar

                        Case "Pie"
                            Chart.Type = ecv_ChartType.Pie
                        Case "Point"
                            Chart.Type = ecv_ChartType.Point
                        Case "Line"
                            Chart.Type = ecv_ChartType.Line
                        Case "Doughnut"
                            Chart.Type = ecv_ChartType.Doughnut
                        Case "Range"
                            Chart.Type = ecv_ChartType.Bar
                    End Select
                Case "Chart3D"
                    Chart.Chart3D = Boolean.Parse(Child.InnerText)

                Case "ShowValues"
                    Chart.ShowValues = Boolean.Parse(Child.InnerText)

                Case "ShowLegend"
                    Chart.ShowLegend = Boolean.Parse(Child.InnerText)

                Case "Decimals"
                    Chart.Decimals = Integer.Parse(Child.InnerText)

                Case "XLabel"
                    Chart.XLabel = Child.InnerText

                Case "XShowGrid"
                    Chart.XShowGrid = Boolean.Parse(Child.InnerText)

                Case "YLabel"
                    Chart.YLabel = Child.InnerText

                Case "YShowGrid"
                    Chart.YShowGrid = Boolean.Parse(Child.InnerText)

                Case "YMax"
                    Chart.YMax = Double.Parse(Child.InnerText)

                Case "YMin"
                    Chart.YMin = Double.Parse(Child.InnerText)

                Case "YStep"
                    Chart.YStep = Double.Parse(Child.InnerText)

                Case "ChartItems"
                    ReadChartItems(Chart, Child)

                Case "ChartLines"
                    ReadChartLines(Chart, Child)

                Case "AutoYSize"
                    Chart.AutoYSize = Boolean.Parse(Child.InnerText)
            End Select
        Next

        Return Chart
    End Function

    Private Sub ReadChartItems(ByVal Chart As ICVChart, ByVal Node As XmlNode)
        Dim Child As XmlNode
        For Each Child In Node.ChildNodes
            If Child.Name = "ChartItem" Then
                ReadChartItem(Chart, Child)
            End If
        Next
    End Sub

    Private Sub ReadChartItem(ByVal Chart As ICVChart, ByVal Node As XmlNode)
        Dim ElemType As ecv_ComponentType = ecv_ComponentType.All
        Dim AttributeType As ecv_ComponentType = ecv_ComponentType.All

        Dim Color As Color
        ' HatchStyle starts at 0, and -1 marks a solid fill.
        Dim HatchStyle As Integer
        Dim Label As String
        Dim Found As Boolean = False
        Dim HasTarget As Boolean = False
        Dim ChartItem As ICVChartItem
        Dim TargetElement As ICVElement = Nothing
        Dim Element As ICVElement = Nothing
        Dim Child As XmlNode
        Dim TargetColor As Color
        Dim TargetValue As Double
        ' When no TargetType child is present, the target type stays ItemLine, which is the only
        ' type for which a target line is created below.
        Dim TargetType As ecv_ChartItemTarget = ecv_ChartItemTarget.ItemLine
        Dim Passes As Integer = 0


        Label = ""

        ' At most two passes are made. Found is set once an Element child has been read after
        ' an assumption or indicator LinkType, so an Element listed before its LinkType is
        ' resolved on the second pass.
        Do While Found = False AndAlso Passes < 2
            Passes += 1
            For Each Child In Node.ChildNodes
                Select Case Child.Name
                    Case "LinkType"
                        ElemType = GetElemType(Child.InnerText)
                    Case "LinkType_51"
                        AttributeType = GetElemType(Child.InnerText)
                    Case "Element"
                        Dim ID As Guid

                        ID = New Guid(Child.InnerText)

                        Select Case ElemType
                            Case ecv_ComponentType.Assumption
                                Element = _Analysis.Assumptions.ItemByID(ID)
                                Found = True
                            Case ecv_ComponentType.Indicator
                                Element = _Analysis.Indicators.ItemByID(ID)
                                Found = True
                        End Select

                    Case "Color"
                        Color = System.Drawing.Color.FromArgb(Integer.Parse(Child.InnerText))
                    ' Once a SolidColor of True has set -1, any later HatchStyle child is ignored,
                    ' including on the second pass. For example, HatchStyle 5 followed by
                    ' SolidColor True gives -1, SolidColor False leaves 5, and with no SolidColor
                    ' at all, 5 is kept.
                    Case "HatchStyle"
                        If Not HatchStyle = -1 Then
                            HatchStyle = Integer.Parse(Child.InnerText)
                        End If
                    Case "SolidColor"
                        If Boolean.Parse(Child.InnerText) Then
                            HatchStyle = -1
                        End If
                    Case "Label"
                        Label = Child.InnerText
                    Case "HasTarget"
                        HasTarget = Boolean.Parse(Child.InnerText)
                    ' Empty text or the empty GUID means there is no target element, and text that
                    ' is not a GUID throws. Otherwise assumptions are searched before indicators,
                    ' so an ID found in both resolves to the assumption, and an ID found in
                    ' neither leaves TargetElement unchanged.
                    Case "TargetElement"
                        If Not Child.InnerText = "" Then
                            Dim TargetID As New System.Guid(Child.InnerText)
                            If Not (TargetID.Equals(Guid.Empty)) Then
                                If _Analysis.Assumptions.ItemByID(TargetID) IsNot Nothing Then
                                    TargetElement = _Analysis.Assumptions.ItemByID(TargetID)
                                ElseIf _Analysis.Indicators.ItemByID(TargetID) IsNot Nothing Then
                                    TargetElement = _Analysis.Indicators.ItemByID(TargetID)
                                End If
                            End If
                        End If
                    Case "TargetColor"
                        TargetColor = System.Drawing.Color.FromArgb(Integer.Parse(Child.InnerText))
                    Case "TargetValue"
                        TargetValue = Double.Parse(Child.InnerText)

                    ' Enum.Parse accepts a member name, matched case-sensitively, or a number
                    ' written as text. Any other text throws ArgumentException and stops the load.
                    Case "TargetType"
                        TargetType = CType(System.Enum.Parse(GetType(ecv_ChartItemTarget), Child.InnerText), ecv_ChartItemTarget)

                End Select
            Next
        Loop

        ' Nothing is created unless an Element was resolved. An item whose LinkType is not
        ' Assumption or Indicator, or whose Element ID is missing or not found, is dropped
        ' together with all its other settings.
        If Not Element Is Nothing Then

            ' We save chart items linked to attributes, but right now we don't load them.  We just recreate
            ' the data on load.
            If (AttributeType <> ecv_ComponentType.Attribute) Then
                ChartItem = Chart.NewItem(Element, Color, Label, HatchStyle)

                ' A target line is attached only for an ItemLine target. It follows TargetElement
                ' when one was resolved, and otherwise it uses the fixed TargetValue, which is 0
                ' when no TargetValue child was read. TargetColor likewise stays an empty Color
                ' when it is absent.
                If HasTarget = True And TargetType = ecv_ChartItemTarget.ItemLine Then
                    If TargetElement Is Nothing Then
                        Chart.NewTargetLine(TargetValue, TargetColor, ChartItem)
                    Else
                        Chart.NewTargetLine(TargetElement, TargetColor, ChartItem)
                    End If
                End If
            End If

        End If
    End Sub

    Private Sub ReadChartLines(ByVal Chart As ICVChart, ByVal Node As XmlNode)
        Dim Child As XmlNode
        For Each Child In Node.ChildNodes
            If Child.Name = "ChartLine" Then
                ReadChartLine(Chart, Child)
            End If
        Next
    End Sub

    ''' <summary>
    ''' A chart line is tied either to an element or to an alert with a fixed value. The Element and
    ''' Alert children resolve their IDs the same way as TargetElement in ReadChartItem, ignoring
    ''' empty text and the empty GUID.
    ''' </summary>
    Private Sub ReadChartLine(ByVal Chart As ICVChart, ByVal Node As XmlNode)
        Dim Child As XmlNode
        Dim Color As Color
        Dim Value As Double
        Dim Label As String = Nothing
        Dim Alert As ICVAlert = Nothing
        Dim Element As ICVElement = Nothing

        For Each Child In Node.ChildNodes
            Select Case Child.Name
                Case "Color"
                    Color = System.Drawing.Color.FromArgb(Integer.Parse(Child.InnerText))
                Case "Value"
                    Value = Double.Parse(Child.InnerText)
                Case "Label"
                    Label = Child.InnerText
                Case "Alert"
                    If Not Child.InnerText = "" Then
                        Dim AlertID As New System.Guid(Child.InnerText)
                        If Not (AlertID.Equals(Guid.Empty)) Then
                            Alert = _Analysis.Alerts.ItemByID(AlertID)
                        End If
                    End If
                Case "Element"
                    If Not Child.InnerText = "" Then
                        Dim ElementID As New System.Guid(Child.InnerText)
                        If Not (ElementID.Equals(Guid.Empty)) Then
                            If _Analysis.Assumptions.ItemByID(ElementID) IsNot Nothing Then
                                Element = _Analysis.Assumptions.ItemByID(ElementID)
                            ElseIf _Analysis.Indicators.ItemByID(ElementID) IsNot Nothing Then
                                Element = _Analysis.Indicators.ItemByID(ElementID)
                            End If
                        End If
                    End If
            End Select
        Next

        ' When an element was found, the element overload is used, and Value and Alert are not
        ' passed. Otherwise the alert overload receives Alert, which may be Nothing, together with
        ' Value, which is 0 if it was absent.
        If Element Is Nothing Then
            Chart.NewLine(Alert, Label, Color, Value)
        Else
            Chart.NewLine(Element, Label, Color)
        End If
    End Sub

    Private Sub ReadViewStates(ByVal States As ICVViewStateCollection, ByVal Node As XmlNode)
        Dim Child As XmlNode

        For Each Child In Node.ChildNodes
            If Child.Name = "ViewState" Then
                States.Add(ReadViewState(Child))
            End If
        Next
    End Sub

    ''' <summary>
    ''' The ID and Name attributes are required. The XML child's InnerText is kept as the state, so
    ''' markup stored there as escaped text comes back unescaped, while any child elements inside it
    ''' contribute only their text.
    ''' </summary>
    Private Function ReadViewState(ByVal Node As XmlNode) As ICVViewState
        Dim State As ICVViewState
        Dim Child As XmlNode

        State = New CVViewState(_Analysis)
        State.ID = New Guid(Node.Attributes("ID").Value)
        State.Name = Node.Attributes("Name").Value

        For Each Child In Node.ChildNodes
            Select Case Child.Name
                Case "Description"
                    State.Description = Child.InnerText
                Case "XML"
                    State.StateText = Child.InnerText
            End Select
        Next

        Return State
    End Function

    Private Sub ReadLinks(ByVal Links As ICVLinker, ByVal Node As XmlNode)
        Dim Child As XmlNode

        For Each Child In Node.ChildNodes
            If Child.Name = "Link" Then
                Links.Add(ReadLink(Child))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Links have no attributes; each end is given by an ID, a type name and a scenario ID. Missing
    ''' children leave the CVLink defaults, and GUID texts must parse or the load stops. Type names
    ''' go through GetElemType, so an unknown name becomes All.
    ''' </summary>
    Private Function ReadLink(ByVal Node As XmlNode) As ICVLink
        Dim Link As ICVLink
        Dim Child As XmlNode

        Link = New CVLink

        For Each Child In Node.ChildNodes
            Select Case Child.Name
                Case "FromID"
                    Link.FromID = New System.Guid(Child.InnerText)

                Case "FromType"
                    Link.FromType = GetElemType(Child.InnerText)

                Case "FromScenarioID"
                    Link.FromScenarioID = New System.Guid(Child.InnerText)

                Case "ToID"
                    Link.ToID = New System.Guid(Child.InnerText)

                Case "ToType"
                    Link.ToType = GetElemType(Child.InnerText)

                Case "ToScenarioID"
                    Link.ToScenarioID = New System.Guid(Child.InnerText)
            End Select
        Next

        Return Link
    End Function

    Private Sub ReadReports(ByVal Reports As ICVReportCollection, ByVal Node As XmlNode)
        Dim Child As XmlNode
        Dim Report As ICVReport

        For Each Child In Node.ChildNodes
            ' A report is added only when ReadReport returns an object.
            If Child.Name = "Report" Then
                Report = ReadReport(Child)
                If Not Report Is Nothing Then
                    Reports.Add(Report)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Unlike the other readers, a report never stops the load: any exception is caught, and the
    ''' report built so far is returned. That object is Nothing only if the CVReport constructor
    ''' itself failed. A report with a missing or bad attribute is therefore still returned and
    ''' added, with only the fields that were set before the failure.
    ''' </summary>
    Private Function ReadReport(ByVal Node As XmlNode) As ICVReport
        Dim Child As XmlNode
        Dim Report As ICVReport = Nothing

        Try
            Report = New CVReport(_Analysis)
            Report.ReportType = Node.Attributes("ReportType").Value
            Report.Name = Node.Attributes("Name").Value
            'grandfathered - earlier Report tags did not have guids
            If Not Node.Attributes("ID") Is Nothing Then
                Report.ID = New Guid(Node.Attributes("ID").Value)
            End If

            For Each Child In Node.ChildNodes
                If Child.Name = "Properties" Then
                    Report.Fields = ReadProperties(Child)
                End If
            Next
        Catch ex As Exception

        End Try

        Return Report
    End Function

    ''' <summary>
    ''' Property elements become name-to-value pairs in a synchronized Hashtable. Both the Name and
    ''' Value attributes are required, and a repeated Name overwrites the earlier value.
    ''' </summary>
    Private Function ReadProperties(ByVal Node As XmlNode) As Hashtable
        Dim Child As XmlNode
        Dim Properties As Hashtable

        Properties = Hashtable.Synchronized(New Hashtable)

        For Each Child In Node.ChildNodes
            If Child.Name = "Property" Then
                Properties(Child.Attributes("Name").Value) = Child.Attributes("Value").Value
            End If
        Next

        Return Properties
    End Function

    Private Sub ReadExtProps(ByVal Analysis As ICVAnalysis, ByVal Node As XmlNode)
        Dim Child As XmlNode

        For Each Child In Node.ChildNodes
            If Child.Name = "ExtendedPropertyCategory" Then
                ReadExtPropCategory(Analysis, Child)
            End If
        Next
    End Sub

    ''' <summary>
    ''' All Settings children of one category fill the same Settings table, so several of them
    ''' merge, with later keys replacing earlier ones, and the table is stored under the category
    ''' Name each time. A category with no Settings child stores nothing.
    ''' </summary>
    Private Sub ReadExtPropCategory(ByVal Analysis As ICVAnalysis, ByVal Node As XmlNode)
        Dim Child As XmlNode
        Dim Category As String
        Dim Settings As Hashtable

        Settings = New Hashtable
        Category = CStr(Node.Attributes("Name").Value)

        For Each Child In Node.ChildNodes
            If Child.Name = "Settings" Then
                ReadDictionary(Child, Settings)
                Analysis.ExtendedProperties(Category) = Settings
            End If
        Next
    End Sub

    ''' <summary>
    ''' Rebuilds a nested dictionary by recursion, and each child's Type attribute is required.
    ''' Hashtable, ListDictionary and ArrayList create a new container that the recursion fills, and
    ''' any other type is converted from the child's text by GetDictValue. A key that repeats
    ''' replaces the earlier value. For example, an Entry with Key 7, Type Integer and text 42
    ''' stores the Integer 42 under the string key "7".
    ''' </summary>
    Private Sub ReadDictionary(ByVal Node As XmlNode, ByVal Dict As IDictionary)
        Dim Child As XmlNode
        Dim Key As String
        Dim Type As String

        For Each Child In Node.ChildNodes
            If Child.Name = "Entry" Then
                ' we use the Key attribute in this case because some key values can be illegal XML
                ' element names (starting with digit for instance).  By using the attribute, that
                ' limiatation doesn't apply and we can store what we want as the key.
                Key = Child.Attributes("Key").Value
            Else
                ' this has problems with some keys being illegal XML element names.  If we wanted to make
                ' it work, we ought to save the keys in an attribute of the entry node an read them from
                ' there.
                Key = Child.Name
            End If

            Type = Child.Attributes("Type").Value

            If Type = "Hashtable" Then
                Dim SubDict As Hashtable

                SubDict = New Hashtable
                ReadDictionary(Child, SubDict)
                Dict(Key) = SubDict
            ElseIf Type = "ListDictionary" Then
                Dim SubDict As Specialized.ListDictionary

                SubDict = New Specialized.ListDictionary
                ReadDictionary(Child, SubDict)
                Dict(Key) = SubDict
            ElseIf Type = "ArrayList" Then
                Dim SubList As ArrayList

                SubList = New ArrayList
                ReadList(Child, SubList)
                Dict(Key) = SubList
            Else
                Dict(Key) = GetDictValue(Child.InnerText, Type)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Follows the same scheme as ReadDictionary but for lists. Only Item children are used, and
    ''' values are appended in document order, so positions match the saved order. Nested containers
    ''' recurse through ReadDictionary or ReadList.
    ''' </summary>
    Private Sub ReadList(ByVal Node As XmlNode, ByVal Col As IList)
        Dim Child As XmlNode
        Dim Type As String

        For Each Child In Node.ChildNodes
            If Child.Name = "Item" Then
                Type = Child.Attributes("Type").Value
                If Type = "Hashtable" Then
                    Dim SubCol As Hashtable

                    SubCol = New Hashtable
                    ReadDictionary(Child, SubCol)
                    Col.Add(SubCol)
                ElseIf Type = "ListDictionary" Then
                    Dim SubDict As Specialized.ListDictionary

                    SubDict = New Specialized.ListDictionary
                    ReadDictionary(Child, SubDict)
                    Col.Add(SubDict)
                ElseIf Type = "ArrayList" Then
                    Dim SubCol As ArrayList

                    SubCol = New ArrayList
                    ReadList(Child, SubCol)
                    Col.Add(SubCol)
                Else
                    Col.Add(GetDictValue(Child.InnerText, Type))
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Converts stored text according to a type name. Numbers and booleans use the Parse method of
    ''' their type. Date and DateTime require exactly the given layouts under the current culture,
    ''' whose date and time separators take the place of the slash and colon in the format. Any
    ''' unrecognized type name, including String, returns the text unchanged. Parse failures throw
    ''' and are not caught here.
    ''' </summary>
    Private Function GetDictValue(ByVal val As String, ByVal type As String) As Object
        Dim Value As Object

        Select Case type
            Case "Integer"
                Value = Integer.Parse(val)
            Case "Short"
                Value = Short.Parse(val)
            Case "Double"
                Value = Double.Parse(val)
            Case "Single"
                Value = Single.Parse(val)
            Case "Boolean"
                Value = Boolean.Parse(val)
            Case "Date"
                Value = Date.ParseExact(val, "MM/dd/yyyy", System.Globalization.CultureInfo.CurrentCulture)
            Case "DateTime"
                Value = Date.ParseExact(val, "MM/dd/yyyy HH:mm:ss", System.Globalization.CultureInfo.CurrentCulture)
            Case Else
                Value = val
        End Select

        Return Value
    End Function

    ''' <summary>
    ''' Parses header dates in the fixed month, day, year and 24-hour time layout. Text that does
    ''' not match, including a date without its time part, gives the current time instead of an
    ''' error, so a bad header date never stops a load.
    ''' </summary>
    Private Function GetDate(ByVal sDate As String) As Date
        Try
            GetDate = Date.ParseExact(sDate, "MM/dd/yyyy HH:mm:ss", System.Globalization.CultureInfo.CurrentCulture)
        Catch ex As Exception
            GetDate = Now
        End Try
    End Function
    ''' <summary>
    ''' Type names are compared in lower case, so Indicator, INDICATOR and indicator all match.
    ''' Unknown names give All, which the alert and chart item readers treat as having no usable
    ''' link type.
    ''' </summary>
    Private Function GetElemType(ByVal Type As String) As ecv_ComponentType
        Select Case Type.ToLower
            Case "assumption"
                GetElemType = ecv_ComponentType.Assumption
            Case "attribute"
                GetElemType = ecv_ComponentType.Attribute
            Case "indicator"
                GetElemType = ecv_ComponentType.Indicator
            Case "layer"
                GetElemType = ecv_ComponentType.Layer
            Case "alert"
                GetElemType = ecv_ComponentType.Alert
            Case "category"
                GetElemType = ecv_ComponentType.Category
            Case "chart"
                GetElemType = ecv_ComponentType.Chart
            Case "scenario"
                GetElemType = ecv_ComponentType.Scenario
            Case "viewstate"
                GetElemType = ecv_ComponentType.ViewState
            Case "dataset"
                GetElemType = ecv_ComponentType.Dataset
            Case "analysis"
                GetElemType = ecv_ComponentType.Analysis
            Case Else
                GetElemType = ecv_ComponentType.All
        End Select
    End Function
End Class
