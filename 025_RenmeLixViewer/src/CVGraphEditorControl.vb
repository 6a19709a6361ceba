' Hosts a graph editor ActiveX control inside a Windows Forms control and draws the components of
' an analysis (layers, attributes, assumptions, indicators, charts and alerts) as picture nodes
' joined by styled edges. FeatureObject and ShowObjects build a list of CVAnalysisNode entries.
' AddObjects turns each entry into a node through AddPictureNode and SetNodeInfo, LinkObjects
' draws the edges, and DoLayout and the zoom methods arrange and frame the result. Each diagram
' node carries a CVNodeInfo in its userObject with its component key, labels and edges; _Nodes
' lists those nodes, _Layers maps each collapsed layer to its fold node, and the editor's delete
' handler keeps all three in step. OnCreateControl must run before zoom requests take effect, and
' SaveState and LoadState write and read the whole view as flat dictionary keys.
Imports System
Imports System.Math
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.ComponentModel
Imports System.Collections
Imports ESRI.ArcGIS.PublisherControls
Imports ESRI.ArcGIS.esriSystem
Imports TEI = TSEDefaultExtFactoryLib

Friend Class CVGraphEditorControl
    Inherits System.Windows.Forms.Control

    ''' <summary>
    ''' The hosted editor. Every node, edge, label, zoom and print operation in this class goes
    ''' through it, and its events are routed to the handlers at the end of the class.
    ''' </summary>
    Private WithEvents _Graph As ObriTix.AxTSGraphEditorControl
    Private WithEvents _Analysis As ICVAnalysis
    ''' <summary>
    ''' Depth handed over as tool data when the Follow tool is chosen; SetCurrentTool is the only
    ''' place that writes it.
    ''' </summary>
    Private _iFollowDepth As Integer = 1
    ''' <summary>
    ''' Start and end rectangles of an animated zoom. BeginZoom sets both, and _ZoomTimer_Tick
    ''' interpolates between them.
    ''' </summary>
    Private _InitRect As TomSawyer.TSRect
    Private _DestRect As TomSawyer.TSRect
    Private _ToolType As ecv_GraphTool
    ''' <summary>
    ''' Tick counter of the running animated zoom. It runs from 0 up to _iZoomSteps, where the final
    ''' tick snaps to _DestRect.
    ''' </summary>
    Private _iZoomStep As Integer
    Private _iNodeSize As Integer
    ''' <summary>
    ''' Number of timer ticks in an animated zoom. With the 10 ms timer interval the animation spans
    ''' five ticks, four interpolated frames and one final snap.
    ''' </summary>
    Private _iZoomSteps As Integer = 5
    ''' <summary>
    ''' Chooses between animated zooming through BeginZoom and an immediate Zoom. Persisted by
    ''' SaveState and restored by LoadState.
    ''' </summary>
    Private _bSmooth As Boolean = True
    ''' <summary>
    ''' Set at the end of OnCreateControl. ZoomToPct, the SuspendUpdate redraw and several
    ''' pass-through setters do nothing while it is False, and LoadState clears it for the length of
    ''' a load.
    ''' </summary>
    Private _bCreated As Boolean
    ''' <summary>
    ''' Depth passed to FeatureObject, where values above 100000 become Integer.MaxValue. It starts
    ''' at -1, is reported by ZoomDepth, and LoadState restores it from the "MaxDistance" key.
    ''' </summary>
    Private _iZoomLevel As Integer = -1
    Private _ZoomRelation As ecv_LinkType = ecv_LinkType.All
    ''' <summary>
    ''' A positive value is a fixed zoom percentage kept across resizes. Zero or a negative value
    ''' means the view fits the visible content; -1 is the default and the fallback when no saved
    ''' value exists.
    ''' </summary>
    Private _ZoomPct As Double = -1
    Private _SelectedNode As TomSawyer.TSNode
    Private _bSuspendUpdate As Boolean
    ''' <summary>
    ''' Every node this control creates: picture nodes from AddPictureNode and fold nodes from
    ''' FoldLayer. Legend nodes are not listed. FindNode, layout, envelope and state saving walk
    ''' this list.
    ''' </summary>
    Private _Nodes As ArrayList = ArrayList.Synchronized(New ArrayList)
    ''' <summary>
    ''' Maps a layer to the fold node that currently stands in for it. An entry exists only while
    ''' the layer is folded; ExpandLayer removes it.
    ''' </summary>
    Private _Layers As Hashtable = Hashtable.Synchronized(New Hashtable)
    Private _TempFiles As New ArrayList
    ''' <summary>
    ''' Component at the centre of the last FeatureObject call. RefreshGraph rebuilds the diagram
    ''' around it with the stored depth and relation.
    ''' </summary>
    Private _Featured As ICVAnalysisComponent
    ''' <summary>
    ''' Layout style read from saved state. RefreshGraph uses it when the graph reports no layout
    ''' style, for example right after LoadState rebuilt a diagram without laying it out.
    ''' </summary>
    Private _StoredLayoutType As TomSawyer.TSLayoutStyle
    Private _AnalysisGraph As CVAnalysisGraph
    Private _bShowLegend As Boolean = False
    ''' <summary>
    ''' While True, postScrollZoom does not recompute _ZoomPct or raise ZoomChanged. Code-driven
    ''' zooms and user drags set it so that only user zooms change the stored percentage.
    ''' </summary>
    Private _bNoCalcZoom As Boolean
    ''' <summary>
    ''' Nodes and labels that form the legend, in creation order. _LegendNode is the fold node that
    ''' groups them inside the main graph.
    ''' </summary>
    Private _Legend As ArrayList
    Private _LegendNode As TomSawyer.TSNode
    Private _bIgnoreMove As Boolean
    ''' <summary>
    ''' Set when a resize of the editor has already triggered a re-fit in preScrollZoom. It stays
    ''' set until the editor's SizeChanged event clears it, so one resize causes one re-fit.
    ''' </summary>
    Private _bIgnoreZoom As Boolean
    ''' <summary>
    ''' Node to blink once the running animated zoom finishes. The final zoom tick picks it up and
    ''' clears it.
    ''' </summary>
    Private _HighlightWhenFinished As TomSawyer.TSNode
    Private _DisplayFlags As ecv_GraphDisplayFlags = ecv_GraphDisplayFlags.AllComponents
    Private _sCategory As String = ""
    ''' <summary>
    ''' In Callback mode, AddPictureNode raises QueryNodeView for each new node so a handler can
    ''' change its view. The mode is read only when a node is created.
    ''' </summary>
    Private _NodeViewMode As ecv_GraphNodeViewMode = ecv_GraphNodeViewMode.Auto

    Private WithEvents _ZoomTimer As System.Windows.Forms.Timer
    Private WithEvents _BlinkTimer As System.Windows.Forms.Timer
    ''' <summary>
    ''' Blink state shared by HighlightNode and the blink timer: the node, its own view saved while
    ''' the highlight view is shown, and the shared ellipse view used as the highlight.
    ''' </summary>
    Private _BlinkNodeView As TomSawyer.TSNodeView
    Private _BlinkNode As TomSawyer.TSNode
    Private _BlinkHighlightView As TEI.TSEShapeView
    Private _OldBorderColor As Integer
    Private _OldBackColor As Integer
    Private _BlinkColor As Integer
    ''' <summary>
    ''' Remaining blink ticks. Odd values show the highlight view and even values the node's own
    ''' view; reaching zero ends the blink.
    ''' </summary>
    Private _BlinksLeft As Integer
    ''' <summary>
    ''' Scale factor between design units and logical graph units. Nodes are 32 * 10 = 320 units
    ''' square, label fonts are 10 * 10 = 100, and the zoom percentage and GetDiagramSize divide it
    ''' back out.
    ''' </summary>
    Private _Inflation As Double = 10.0#
    ''' <summary>
    ''' Last zoom level and editor size seen by the scroll/zoom handlers, used to tell real zoom
    ''' changes and resizes apart from other scroll events.
    ''' </summary>
    Private _OldZoomLevel As Double
    Private _OldSize As Drawing.Size
    ''' <summary>
    ''' Picture objects for each node kind, converted once in LoadNodeImages and shared by every
    ''' picture view GetPictureView creates.
    ''' </summary>
    Private _PctAttr, _PctDynAttr, _PctInd, _PctAsmp, _PctLayer, _PctDynLayer, _PctAlert, _PctChart As Object
    ''' <summary>
    ''' Cache of converted pictures for SetNodePicture, keyed by the bitmap object, so repeated
    ''' calls with the same bitmap convert it once.
    ''' </summary>
    Private _Pictures As Hashtable = Hashtable.Synchronized(New Hashtable)

    Public Sub New()
        MyBase.New()

        ' The BeginInit/EndInit pair runs the ActiveX wrapper's initialisation before the control
        ' is docked and added; licensing, pictures and the graph itself wait until
        ' OnCreateControl.
        _Graph = New ObriTix.AxTSGraphEditorControl
        CType(_Graph, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(_Graph, System.ComponentModel.ISupportInitialize).EndInit()

        _Graph.Dock = DockStyle.Fill

        _ZoomTimer = New System.Windows.Forms.Timer
        ' 10 ms between animated zoom frames and 250 ms between blink phases. With 19 blink ticks
        ' a highlight lasts about 4.75 seconds.
        _ZoomTimer.Interval = 10
        _BlinkTimer = New System.Windows.Forms.Timer
        _BlinkTimer.Interval = 250

        Me.Controls.Add(_Graph)
    End Sub

    ''' <summary>
    ''' Registers the library license keys with the editor and then checks a fixed list of license
    ''' features. The first feature that fails shows one message box and stops the checks, so the
    ''' user sees at most one warning and the control keeps running with whatever features work.
    ''' </summary>
    Private Sub InitLicense(ByVal graph As ObriTix.AxTSGraphEditorControl)

        Dim Lic As TomSawyer.TSLicenseFeature
        Dim alLics As New ArrayList

        graph.addLicense("TOMSAWYER_LICENSE_KEY_1")
        graph.addLicense("TOMSAWYER_LICENSE_KEY_2")
        graph.addLicense("TOMSAWYER_LICENSE_KEY_3")
        graph.addLicense("TOMSAWYER_LICENSE_KEY_4")
        graph.addLicense("TOMSAWYER_LICENSE_KEY_5")
        graph.addLicense("TOMSAWYER_LICENSE_KEY_6")
        graph.addLicense("TOMSAWYER_LICENSE_KEY_7")
        graph.addLicense("TOMSAWYER_LICENSE_KEY_8")

        alLics.Add(CType(41, TomSawyer.TSLicenseFeature))
        alLics.Add(CType(8, TomSawyer.TSLicenseFeature))
        alLics.Add(CType(26, TomSawyer.TSLicenseFeature))
        alLics.Add(CType(15, TomSawyer.TSLicenseFeature))
        alLics.Add(CType(13, TomSawyer.TSLicenseFeature))
        alLics.Add(CType(19, TomSawyer.TSLicenseFeature))
        alLics.Add(CType(27, TomSawyer.TSLicenseFeature))
        alLics.Add(CType(18, TomSawyer.TSLicenseFeature))
        alLics.Add(CType(21, TomSawyer.TSLicenseFeature))
        alLics.Add(CType(18, TomSawyer.TSLicenseFeature))
        alLics.Add(CType(10, TomSawyer.TSLicenseFeature))

        ' Each entry is converted to the license feature enum; the loop returns on the first
        ' failure, so later features are not checked once one fails.
        For Each Lic In alLics
            If Not graph.checkLicense(Lic) Then
                CVMessageBox.Show(Nothing, "There is a problem with the TomSawyer license.  Some or all of the diagram's functionality may not work.", "License Error", MessageBoxButtons.OK, MessageBoxIcon.Information, _
                    MessageBoxDefaultButton.Button1, Nothing, 400, False)
                Return
            End If
        Next

    End Sub

    Public Property NodeViewMode() As ecv_GraphNodeViewMode
        Get
            Return _NodeViewMode
        End Get
        Set(ByVal Value As ecv_GraphNodeViewMode)
            _NodeViewMode = Value
        End Set
    End Property

    ''' <summary>
    ''' Turning the legend on first widens the view through ExtendView, which acts only in fit mode
    ''' (_ZoomPct below zero). Turning it off only clears the flag; the legend nodes are removed by
    ''' HideLegendGraph and DeleteLegendGraph.
    ''' </summary>
    Public Property ShowLegend() As Boolean
        Get
            Return _bShowLegend
        End Get
        Set(ByVal Value As Boolean)
            If Value Then ExtendView()
            _bShowLegend = Value
        End Set
    End Property

    ''' <summary>
    ''' Setting the percentage re-zooms at once through ZoomToPct. A value of zero or below switches
    ''' to fitting the visible content, and nothing happens before the control is created.
    ''' </summary>
    Public Property ZoomPct() As Double
        Get
            Return _ZoomPct
        End Get
        Set(ByVal Value As Double)
            _ZoomPct = Value
            Me.ZoomToPct()
        End Set
    End Property

    ''' <summary>
    ''' Returns the live synchronized list, not a copy, so callers see nodes added or removed
    ''' afterwards.
    ''' </summary>
    Public ReadOnly Property Nodes() As ICollection
        Get
            Return _Nodes
        End Get
    End Property

    ''' <summary>
    ''' Takes effect on the next FeatureObject call, where the flags choose which component kinds
    ''' CVAnalysisGraph.Center returns.
    ''' </summary>
    Public Property DisplayFlags() As ecv_GraphDisplayFlags
        Get
            Return _DisplayFlags
        End Get
        Set(ByVal Value As ecv_GraphDisplayFlags)
            _DisplayFlags = Value
        End Set
    End Property

    ''' <summary>
    ''' Category passed to CVAnalysisGraph.Center by FeatureObject; an empty string is the default
    ''' and the value restored when saved state has no category.
    ''' </summary>
    Public Property FilterCategory() As String
        Get
            Return _sCategory
        End Get
        Set(ByVal Value As String)
            _sCategory = Value
        End Set
    End Property

    Public ReadOnly Property GraphEditor() As ObriTix.AxTSGraphEditorControl
        Get
            Return _Graph
        End Get
    End Property

    Public Property Smooth() As Boolean
        Get
            Return _bSmooth
        End Get
        Set(ByVal Value As Boolean)
            _bSmooth = Value
        End Set
    End Property

    Public ReadOnly Property CurrentTool() As ecv_GraphTool
        Get
            Return _ToolType
        End Get
    End Property

    ''' <summary>
    ''' Records the tool and installs a new root tool on the editor's tool manager. Follow uses the
    ''' plain tool and stores CInt(toolData) as the follow depth, so a missing toolData gives 0. A
    ''' value outside the listed cases updates CurrentTool but leaves the previous root tool in
    ''' place.
    ''' </summary>
    Public Sub SetCurrentTool(ByVal tool As ecv_GraphTool, Optional ByVal toolData As Object = Nothing)
        _ToolType = tool
        Select Case _ToolType
            Case ecv_GraphTool.None
                _Graph.toolManager.rootTool = _Graph.factory.newTool("TSTool")
            Case ecv_GraphTool.Follow
                _Graph.toolManager.rootTool = _Graph.factory.newTool("TSTool")
                _iFollowDepth = CInt(toolData)
            Case ecv_GraphTool.InteractiveZoom
                _Graph.toolManager.rootTool = _Graph.factory.newTool("TSMouseZoomTool")
            Case ecv_GraphTool.MarqueeZoom
                _Graph.toolManager.rootTool = _Graph.factory.newTool("TSMarqueeZoomTool")
            Case ecv_GraphTool.Select
                _Graph.toolManager.rootTool = _Graph.factory.newTool("TSSelectTool")
            Case ecv_GraphTool.Hand
                _Graph.toolManager.rootTool = _Graph.factory.newTool("TSPanningTool")
        End Select
    End Sub

    ''' <summary>
    ''' CollapseLayer, ExpandLayer and ZoomToPct consult this flag. Clearing it after creation
    ''' redraws at once, which is how ZoomToPct's restore of the previous value can trigger a
    ''' redraw.
    ''' </summary>
    Public Property SuspendUpdate() As Boolean
        Get
            Return _bSuspendUpdate
        End Get
        Set(ByVal Value As Boolean)
            _bSuspendUpdate = Value
            If Not _bSuspendUpdate AndAlso _bCreated Then
                Me.RedrawWindow()
            End If
        End Set
    End Property

    Public ReadOnly Property ZoomDepth() As Integer
        Get
            Return _iZoomLevel
        End Get
    End Property

    ''' <summary>
    ''' Both delegate to the CVAnalysisGraph built when Analysis is set or when the control is
    ''' created, so they need one of those to have happened.
    ''' </summary>
    Public ReadOnly Property MaxDistance() As Integer
        Get
            Return _AnalysisGraph.MaxDistance
        End Get
    End Property

    Public ReadOnly Property MaxZoom() As Boolean
        Get
            Return _AnalysisGraph.MaxZoom
        End Get
    End Property

    Public ReadOnly Property FeaturedObject() As ICVAnalysisComponent
        Get
            Return _Featured
        End Get
    End Property

    Public ReadOnly Property VisibleExtent() As TomSawyer.TSRect
        Get
            Return GetCurrentRect()
        End Get
    End Property

    ''' <summary>
    ''' A non-null analysis always gets a fresh CVAnalysisGraph. Setting Nothing clears only the
    ''' analysis reference; the previous analysis graph object is kept.
    ''' </summary>
    Public Property Analysis() As ICVAnalysis
        Get
            Return _Analysis
        End Get
        Set(ByVal Value As ICVAnalysis)

            If Value Is Nothing Then
                _Analysis = Nothing

            Else
                _Analysis = Value
                _AnalysisGraph = New CVAnalysisGraph(Value)
            End If
        End Set
    End Property

    Public Event MouseDownOnObject(ByVal sender As Object, ByVal e As CVGraphMouseEventArgs)
    Public Event MouseUpOnObject(ByVal sender As Object, ByVal e As CVGraphMouseEventArgs)
    Public Event DoubleClickOnObject(ByVal sender As Object, ByVal e As CVGraphMouseEventArgs)
    Public Event ZoomChanged(ByVal sender As Object, ByVal e As EventArgs)
    Public Event QueryNodeView(ByVal sender As Object, ByVal e As CVGraphNodeEventArgs)


    ''' <summary>
    ''' Raised only from AddPictureNode in Callback view mode, after the default picture view is
    ''' attached and before the node is resized and listed.
    ''' </summary>
    Protected Overridable Sub OnQueryNodeView(ByVal e As CVGraphNodeEventArgs)
        RaiseEvent QueryNodeView(Me, e)
    End Sub

    ''' <summary>
    ''' Timers stop first so no tick touches the editor while it is torn down. ClearGraph runs
    ''' before the editor is disposed because it empties the editor's topology; the references are
    ''' dropped last.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)

        If Not _ZoomTimer Is Nothing Then
            _ZoomTimer.Stop()
            _ZoomTimer.Dispose()
        End If
        If Not _BlinkTimer Is Nothing Then
            _BlinkTimer.Stop()
            _BlinkTimer.Dispose()
        End If
        ClearGraph()
        _Graph.Dispose()
        _Nodes.Clear()
        _LegendNode = Nothing
        _Legend = Nothing
        _Analysis = Nothing
        Me.Controls.Remove(_Graph)

        MyBase.Dispose(disposing)

    End Sub

    ''' <summary>
    ''' Order matters here: pictures must be loaded before any GetPictureView call, the analysis
    ''' graph is rebuilt for an analysis set before creation, and the top graph is added before its
    ''' tailor is configured. _bCreated is set last so guarded members stay inert until setup is
    ''' done.
    ''' </summary>
    Protected Overrides Sub OnCreateControl()
        MyBase.OnCreateControl()
        InitLicense(_Graph)
        LoadNodeImages()
        If Not Analysis Is Nothing Then
            _AnalysisGraph = New CVAnalysisGraph(Analysis)
        End If
        _Graph.graphManager.addGraph(TomSawyer.TSLayoutStyle.tslNone, False)
        _Graph.setRedraw(True)

        ' The label overlap allowance is set on the top graph once; later graphs created by
        ' folding keep their own settings.
        _Graph.graph.tailor.allowedLabelOverlapPerMil = 1000

        _bCreated = True

    End Sub

    ''' <summary>
    ''' Invalidates the hosted editor before the base refresh so both the host control and the
    ''' editor repaint.
    ''' </summary>
    Public Overrides Sub Refresh()
        RedrawWindow()
        MyBase.Refresh()

    End Sub

    ''' <summary>
    ''' For a folded layer, returns the fold node from _Layers unless bIgnoreFoldNodes is set.
    ''' Otherwise it scans _Nodes and compares each node's key by reference. Because the original
    ''' layer node is listed before its fold node, an ignoring lookup finds the original layer node,
    ''' which ExpandLayer relies on.
    ''' </summary>
    Public Function FindNode(ByVal obj As ICVAnalysisComponent, Optional ByVal bIgnoreFoldNodes As Boolean = False) As TomSawyer.TSNode
        Dim nFind As TomSawyer.TSNode


        'handle fold nodes representing layers
        If obj.ComponentType = ecv_ComponentType.Layer AndAlso _
            Not _Layers(obj) Is Nothing AndAlso Not bIgnoreFoldNodes Then _
            Return _Layers(obj)

        ' Linear search over all listed nodes; nodes whose userObject is not a CVNodeInfo are
        ' skipped.
        For Each nFind In _Nodes
            If TypeOf nFind.userObject Is CVNodeInfo Then
                If CType(nFind.userObject, CVNodeInfo).Key Is obj Then
                    Return nFind
                End If
            End If
        Next

        Return Nothing

    End Function

    ''' <summary>
    ''' Dispatches on the component type to the matching Add method. Nothing, or a type not listed,
    ''' returns Nothing, which LoadState uses to skip components that no longer exist.
    ''' </summary>
    Public Function AddNode(ByVal obj As ICVAnalysisComponent) As TomSawyer.TSNode
        Dim nRet As TomSawyer.TSNode

        If Not obj Is Nothing Then

            Select Case obj.ComponentType
                Case ecv_ComponentType.Alert
                    Return AddAlertNode(obj)
                Case ecv_ComponentType.Assumption
                    Return AddAssumptionNode(obj)
                Case ecv_ComponentType.Attribute
                    Return AddAttributeNode(obj)
                Case ecv_ComponentType.Chart
                    Return AddChartNode(obj)
                Case ecv_ComponentType.Indicator
                    Return AddIndicatorNode(obj)
                Case ecv_ComponentType.Layer
                    Return AddLayerNode(obj)
            End Select

        End If

        Return nRet

    End Function


    ''' <summary>
    ''' Each typed Add method creates the picture node and then labels it. SetNodeInfo finds the
    ''' CVNodeInfo that AddPictureNode already attached and updates its key instead of replacing it.
    ''' </summary>
    Public Function AddLayerNode(ByVal layer As ICVLayer) As TomSawyer.TSNode
        Dim nNode As TomSawyer.TSNode

        nNode = AddPictureNode(layer)
        SetNodeInfo(nNode, layer)

        Return nNode

    End Function

    ''' <summary>
    ''' Handles only attributes, assumptions and indicators; any other element type leaves the
    ''' result Nothing.
    ''' </summary>
    Public Function AddElementNode(ByVal elem As ICVElement) As TomSawyer.TSNode
        Dim nNode As TomSawyer.TSNode

        Select Case elem.ComponentType
            Case ecv_ComponentType.Attribute
                nNode = AddAttributeNode(elem)
            Case ecv_ComponentType.Assumption
                nNode = AddAssumptionNode(elem)
            Case ecv_ComponentType.Indicator
                nNode = AddIndicatorNode(elem)
        End Select

        Return nNode

    End Function

    Public Function AddAttributeNode(ByVal attr As ICVAttribute) As TomSawyer.TSNode
        Dim nNode As TomSawyer.TSNode

        nNode = AddPictureNode(attr)
        SetNodeInfo(nNode, attr)

        Return nNode

    End Function

    Public Function AddIndicatorNode(ByVal ind As ICVIndicator) As TomSawyer.TSNode
        Dim nNode As TomSawyer.TSNode

        nNode = AddPictureNode(ind)
        SetNodeInfo(nNode, ind)

        Return nNode

    End Function

    Public Function AddAssumptionNode(ByVal asmp As ICVAssumption) As TomSawyer.TSNode
        Dim nNode As TomSawyer.TSNode

        nNode = AddPictureNode(asmp)
        SetNodeInfo(nNode, asmp)

        Return nNode

    End Function

    Public Function AddChartNode(ByVal chart As ICVChart) As TomSawyer.TSNode
        Dim nNode As TomSawyer.TSNode

        nNode = AddPictureNode(chart)
        SetNodeInfo(nNode, chart)

        Return nNode

    End Function

    Public Function AddAlertNode(ByVal alert As ICVAlert) As TomSawyer.TSNode
        Dim nNode As TomSawyer.TSNode

        nNode = AddPictureNode(alert)
        SetNodeInfo(nNode, alert)

        Return nNode

    End Function

    ''' <summary>
    ''' Folds a layer's node and the nodes of its attributes into one fold node. The current label
    ''' positions are kept as Points in each label's userObject, which SaveState reads when a folded
    ''' label reports (0, 0). The attributes' edges are copied into the fold node's info. The layer
    ''' must already have a node on the diagram.
    ''' </summary>
    Private Function FoldLayer(ByVal layer As ICVLayer) As TomSawyer.TSNode
        Dim ListFoldNodes As TomSawyer.TSDList = _Graph.factory.newNodeList()
        Dim attr As ICVAttribute
        Dim CVNodeInf As CVNodeInfo
        Dim cviAttr As CVNodeInfo
        Dim nodeAttr As TomSawyer.TSNode
        Dim edge As TomSawyer.TSEdge
        Dim FoldNode As TomSawyer.TSNode
        Dim font2 As stdole.StdFont
        Dim pview As TEI.TSEPictureView
        Dim lbl As TomSawyer.TSNodeLabel
        Dim liblist As TomSawyer.TSNodeLabel

        Dim optlayer As TomSawyer.TSNode
        optlayer = (Me.FindNode(layer))
        ' Marking the original layer's info as collapsed is what SaveState writes out, so
        ' LoadState can fold the layer again.
        CVNodeInf = optlayer.userObject
        CVNodeInf.Collapsed = True
        For Each liblist In CVNodeInf.Labels
            liblist.userObject = New Point(liblist.x, liblist.y)
        Next


        ' Fresh info for the fold node; it gathers the edges of the attribute nodes but not those
        ' of the layer node itself.
        CVNodeInf = New CVNodeInfo(layer)
        ListFoldNodes.append(optlayer, True)

        For Each attr In layer.Attributes
            nodeAttr = FindNode(attr)
            If Not nodeAttr Is Nothing Then
                ListFoldNodes.append(nodeAttr, True)
                cviAttr = nodeAttr.userObject
                ' Hidden flags the attribute as folded away; ExpandLayer clears it and makes the
                ' node visible again.
                cviAttr.Hidden = True


                For Each edge In cviAttr.OutEdges
                    CVNodeInf.OutEdges.Add(edge)
                Next
                For Each edge In cviAttr.InEdges
                    CVNodeInf.InEdges.Add(edge)
                Next
                For Each lbl In cviAttr.Labels
                    lbl.userObject = New Point(lbl.x, lbl.y)
                Next
            End If
        Next

        ' The fold call moves the listed nodes into a nested graph represented by the returned
        ' node.
        FoldNode = _Graph.graph.fold(ListFoldNodes, False, Nothing, Nothing, True)

        ' Recorded before SetNodeInfo so FindNode on this layer returns the fold node from here
        ' on.
        _Layers.Item(layer) = FoldNode

        pview = Me.GetPictureView(ecv_ComponentType.Layer, layer.IsDynamic)
        FoldNode.userObject = CVNodeInf
        CVNodeInf.FoldNode = True
        FoldNode.attachView(pview, True)
        ' The fold node is 64 * 10 = 640 units square, twice the size of an ordinary 320-unit
        ' node.
        FoldNode.resize(64 * _Inflation, 64 * _Inflation)
        ' The new info has no labels yet, so SetNodeInfo adds the layer name label here with the
        ' tooltip; a layer yields no layer-name label.
        Me.SetNodeInfo(FoldNode, layer)

        For Each lbl In FoldNode.labelList

            font2 = lbl.view.nameFont
            ' Scales each label font by 1.5, e.g. a 100-point label font becomes 150, then
            ' re-places the label with top priority.
            font2.Size = font2.Size * 1.5D
            lbl.view.setNameFont(font2, _Graph.factory)
            FoldNode.layoutLabel(lbl, TomSawyer.TSLabelLayoutQuality.tslTopPriority, 1000)
        Next

        ' Listed so FindNode, layout, the visible envelope and SaveState include it; ExpandLayer
        ' removes it again before unfolding.
        _Nodes.Add(FoldNode)

        Return FoldNode

    End Function

    ''' <summary>
    ''' Folds the layer on the first call and records the fold node. If a fold node is already
    ''' registered, it asks that node to collapse and returns the library's answer. A redraw follows
    ''' a change unless updates are suspended.
    ''' </summary>
    Public Function CollapseLayer(ByVal layer As ICVLayer) As Boolean
        Dim nFold As TomSawyer.TSNode

        nFold = _Layers(layer)
        If nFold Is Nothing Then
            nFold = FoldLayer(layer)
            If Not _bSuspendUpdate Then RedrawWindow()
            Return True
        End If

        If nFold.collapse() Then
            If Not _bSuspendUpdate Then RedrawWindow()
            Return True
        End If

        Return False

    End Function

    ''' <summary>
    ''' Returns True with no change when the layer has no fold node. The attribute nodes are made
    ''' visible again, and the fold node leaves _Nodes before unfolding so no lookup or layout sees
    ''' a node that is being dissolved; _Layers loses the entry last.
    ''' </summary>
    Public Function ExpandLayer(ByVal layer As ICVLayer) As Boolean
        Dim nFold As TomSawyer.TSNode

        nFold = _Layers(layer)
        If nFold Is Nothing Then Return True

        Dim attr As ICVAttribute
        Dim nodeAttr As TomSawyer.TSNode
        Dim NodeFold As TomSawyer.TSNode
        Dim cviFold As CVNodeInfo
        Dim cviAttr As CVNodeInfo

        ' The fold-ignoring lookup reaches the original layer node, whose info carries the
        ' Collapsed flag that SaveState writes.
        NodeFold = FindNode(layer, True)
        cviFold = NodeFold.userObject
        cviFold.Collapsed = False

        For Each attr In layer.Attributes
            nodeAttr = FindNode(attr)
            If Not nodeAttr Is Nothing Then
                cviAttr = nodeAttr.userObject
                cviAttr.Hidden = False
                nodeAttr.visible = True
            End If
        Next

        _Nodes.Remove(nFold)

        _Graph.graph.unfold(nFold, Nothing, Nothing, True)

        _Layers.Remove(layer)

        If Not _bSuspendUpdate Then RedrawWindow()

        Return True
    End Function

    ''' <summary>
    ''' Builds the display name and tooltip for the component, then reuses the node's labels by
    ''' position: first label is the name, second the layer name. Attributes are the only kind with
    ''' a layer name. Labels are created only when missing, and a second label is removed when the
    ''' key has no layer name. The TypeOf checks run in order, so an object implementing several
    ''' interfaces is described by the first match.
    ''' </summary>
    Private Sub SetNodeInfo(ByVal node As TomSawyer.TSNode, ByVal key As ICVAnalysisComponent)
        Dim font As stdole.StdFont
        Dim sName As String = ""
        Dim sLayerName As String = ""
        Dim i As Integer
        Dim sTip As String = ""
        Dim cvi As CVNodeInfo
        Dim lbl As TomSawyer.TSNodeLabel

        If TypeOf key Is ICVAlert Then
            Dim alert As ICVAlert = key
            sName = alert.Name
            sTip = "Alert" & vbCrLf & "Name: " & alert.Name & vbCrLf & "Conditions: " & alert.ConditionString

        ElseIf TypeOf key Is ICVAssumption Then
            Dim asmp As ICVAssumption = key
            sName = asmp.Name
            sTip = "Assumption" & vbCrLf & "Name: " & asmp.Name & vbCrLf & "Category: " & asmp.Category

        ElseIf TypeOf key Is ICVAttribute Then
            Dim attr As ICVAttribute = key
            sName = attr.Name
            sLayerName = attr.Layer.Name
            sTip = "Attribute" & vbCrLf & "Name: " & attr.Name & vbCrLf & "Layer: " & attr.Layer.Name & vbCrLf & "Category: " & attr.Category
            ' Attributes get a formula section only when the formula text is not blank; indicators
            ' always get one. Tabs are expanded to four spaces in both.
            If attr.FormulaString.Trim() <> "" Then
                sTip = sTip & vbCrLf & "Formula:" & vbCrLf & attr.FormulaString.Replace(vbTab, "    ")
            End If

        ElseIf TypeOf key Is ICVIndicator Then
            Dim ind As ICVIndicator = key
            sName = ind.Name
            sTip = "Indicator" & vbCrLf & "Name: " & ind.Name & vbCrLf & "Category: " & ind.Category & vbCrLf & _
                "Formula:" & vbCrLf & ind.FormulaString.Replace(vbTab, "    ")

        ElseIf TypeOf key Is ICVLayer Then
            Dim layer As ICVLayer = key
            sName = layer.Name
            sTip = "Layer" & vbCrLf & "Name: " & layer.Name & vbCrLf & "Source: " & layer.SourcePath
        ElseIf TypeOf key Is ICVChart Then
            Dim chart As ICVChart = key
            sName = chart.Name
            sTip = "Chart" & vbCrLf & "Name: " & chart.Name

        End If

        node.toolTipText = sTip
        ' Nodes built by AddPictureNode already carry an info object; keeping it preserves its
        ' edge and label lists while the key is replaced.
        If node.userObject Is Nothing Then
            node.userObject = New CVNodeInfo(key)
            cvi = node.userObject
        Else
            cvi = node.userObject
            cvi.Key = key
        End If

        ' Renames existing labels in place and counts them in i, which then decides below whether
        ' labels are added or removed.
        For Each lbl In cvi.Labels
            If i = 0 Then
                lbl.name = sName
            ElseIf i = 1 Then
                lbl.name = sLayerName
            End If
            i += 1
        Next

        If i = 0 Then
            lbl = node.addLabel(sName)
            font = lbl.view.nameFont
            ' 10 * _Inflation gives a 100-point bold font in logical units, so the label scales
            ' with the 320-unit node when zoomed.
            font.Size = 10 * _Inflation
            font.Bold = True
            lbl.view.setNameFont(font, _Graph.factory)
            lbl.toolTipText = sTip
            lbl.region = CType(1, TomSawyer.TSLabelRegion)
            lbl.orientation = TomSawyer.TSLabelOrientation.tslStraightUp
            cvi.AddLabel(lbl)
        End If

        ' Runs only when exactly one label existed before this call, so with no labels at entry
        ' only the name label is added on that call.
        If i = 1 AndAlso sLayerName <> "" Then
            lbl = node.addLabel(sLayerName)
            font = lbl.view.nameFont
            font.Size = 10 * _Inflation
            font.Bold = True
            lbl.view.setNameFont(font, _Graph.factory)
            lbl.toolTipText = sTip
            lbl.region = CType(1, TomSawyer.TSLabelRegion)
            lbl.orientation = TomSawyer.TSLabelOrientation.tslStraightUp
            cvi.AddLabel(lbl)
        End If

        ' An attribute node whose key no longer has a layer name loses its second label, both in
        ' the graph and in the info's label list.
        If i = 2 AndAlso sLayerName = "" Then
            lbl = cvi.Labels.Item(1)
            node.removeLabel(lbl)
            cvi.Labels.RemoveAt(1)
        End If

    End Sub

    ''' <summary>
    ''' Creates a node with its info and the default picture view for the component kind. In
    ''' Callback mode the QueryNodeView handler may swap the view, for example through
    ''' SetNodePicture, before the node is resized to 320 by 320 units and added to _Nodes.
    ''' </summary>
    Private Function AddPictureNode(ByVal obj As ICVAnalysisComponent) As TomSawyer.TSNode
        Dim cvi As New CVNodeInfo(obj)
        Dim node As TomSawyer.TSNode = _Graph.graph.addNode
        node.userObject = cvi
        Dim view As TEI.TSEPictureView
        view = GetPictureView(obj)
        node.attachView(view, True)
        If _NodeViewMode = ecv_GraphNodeViewMode.Callback Then
            Me.OnQueryNodeView(New CVGraphNodeEventArgs(node, obj))
        End If

        node.resize(32 * _Inflation, 32 * _Inflation)

        _Nodes.Add(node)
        Return node
    End Function

    ''' <summary>
    ''' Attributes count as dynamic when they have a formula and layers when they are dynamic; other
    ''' kinds use their single picture.
    ''' </summary>
    Private Function GetPictureView(ByVal obj As ICVAnalysisComponent) As TEI.TSEPictureView
        Dim blDynamic As Boolean = False
        If obj.ComponentType = ecv_ComponentType.Attribute Then
            Dim attr As ICVAttribute = obj
            blDynamic = attr.HasFormula
        ElseIf obj.ComponentType = ecv_ComponentType.Layer Then
            Dim layer As ICVLayer = obj
            blDynamic = layer.IsDynamic
        End If
        Return Me.GetPictureView(obj.ComponentType, blDynamic)

    End Function

    ''' <summary>
    ''' Creates a new picture view on every call and loads the shared picture for the kind. A
    ''' component type not listed gets a view with no picture loaded.
    ''' </summary>
    Private Function GetPictureView(ByVal ComponentType As ecv_ComponentType, Optional ByVal bDynamic As Boolean = False) As TEI.TSEPictureView
        Dim view As TEI.TSEPictureView = Me.GraphEditor.factory.newNodeView("TomSawyer.DefaultExtFactory#TSEPictureView")

        Select Case ComponentType
            Case ecv_ComponentType.Alert
                Me.GetPicture(view, Me._PctAlert)
            Case ecv_ComponentType.Assumption
                Me.GetPicture(view, Me._PctAsmp)
            Case ecv_ComponentType.Attribute
                If bDynamic Then Me.GetPicture(view, Me._PctDynAttr) Else Me.GetPicture(view, Me._PctAttr)
            Case ecv_ComponentType.Chart
                Me.GetPicture(view, Me._PctChart)
            Case ecv_ComponentType.Indicator
                Me.GetPicture(view, Me._PctInd)
            Case ecv_ComponentType.Layer
                If bDynamic Then Me.GetPicture(view, Me._PctDynLayer) Else Me.GetPicture(view, Me._PctLayer)
        End Select
        Return view
    End Function

    Private Sub GetPicture(ByVal view As TEI.TSEPictureView, ByRef IPicture As Object)
        ' The picture object is passed straight to the view; the -1 argument and the factory are
        ' forwarded unchanged.
        view.loadPictureFromDispatch(IPicture, -1, Me.factory)
    End Sub
    ''' <summary>
    ''' Converts each embedded bitmap once, with white as the colour argument to the converter. The
    ''' results are shared by all views, so the method must run before the first node is drawn.
    ''' </summary>
    Private Sub LoadNodeImages()
        _PctAlert = GetIPictureDisp("Alerts-32.gif")
        _PctAsmp = GetIPictureDisp("Assumptions-32.gif")
        _PctAttr = GetIPictureDisp("Attributes-32.gif")
        _PctChart = GetIPictureDisp("Charts-32.gif")
        _PctDynAttr = GetIPictureDisp("DynamicAttributes-32.gif")
        _PctDynLayer = GetIPictureDisp("DynamicLayer-32.gif")
        _PctInd = GetIPictureDisp("Indicators-32.gif")
        _PctLayer = GetIPictureDisp("Data-32.gif")
    End Sub
    Public Function GetIPictureDisp(ByVal sName As String) As Object
        Return ImageConverter.GetIPictureDispFromImage(ResourceLoader.LoadBitmap(sName), System.Drawing.Color.White)
    End Function
    Private Sub ReleaseNodeImages()
    End Sub

    ''' <summary>
    ''' Records the edge in the source node's out-list and the target node's in-list. ObjectRemoved,
    ''' SaveState, FoldLayer and the delete handler read these lists instead of asking the graph.
    ''' </summary>
    Private Sub AddEdge(ByVal nFrom As TomSawyer.TSNode, ByVal nTo As TomSawyer.TSNode, ByVal edge As TomSawyer.TSEdge)
        Dim nif As CVNodeInfo
        nif = nFrom.userObject
        nif.AddOutEdge(edge)
        nif = nTo.userObject
        nif.AddInEdge(edge)
    End Sub


    ''' <summary>
    ''' Finds both nodes, returning Nothing when either is missing, then picks a style. Links from a
    ''' layer are dashed RGB(255,204,0) with a normal arrow. Links into a chart are dotted in the
    ''' chart item's colour, or black when the chart has no item for the source. All others are
    ''' solid RGB(51,102,255). The layer test runs first, so a layer-to-chart link uses the layer
    ''' style.
    ''' </summary>
    Public Function LinkNodes(ByVal objFrom As ICVAnalysisComponent, ByVal objTo As ICVAnalysisComponent) As TomSawyer.TSEdge
        Dim edge As TomSawyer.TSEdge
        Dim nFrom As TomSawyer.TSNode
        Dim nTo As TomSawyer.TSNode

        nFrom = FindNode(objFrom)
        nTo = FindNode(objTo)
        If nTo Is Nothing OrElse nFrom Is Nothing Then Return Nothing

        Dim eStyle As TEI.TSEEdgeStyle
        Dim eHStyle As TEI.TSEArrowHeadStyle
        Dim clr As Drawing.Color

        If objFrom.ComponentType = ecv_ComponentType.Layer Then
            clr = Drawing.Color.FromArgb(255, 204, 0)
            eStyle = TEI.TSEEdgeStyle.teiESDashed
            eHStyle = TEI.TSEArrowHeadStyle.teiASNormal
        ElseIf objTo.ComponentType = ecv_ComponentType.Chart Then
            eStyle = TEI.TSEEdgeStyle.teiESDotted
            eHStyle = TEI.TSEArrowHeadStyle.teiASSimpleArrow
            Dim chart As ICVChart = objTo

            Dim chartItem As ICVChartItem = chart.GetItem(objFrom)
            If chartItem Is Nothing Then
                clr = Color.Black
            Else
                clr = chartItem.Color
            End If

        Else
            clr = Drawing.Color.FromArgb(51, 102, 255)
            eStyle = TEI.TSEEdgeStyle.teiESSolid
            eHStyle = TEI.TSEArrowHeadStyle.teiASSimpleArrow
        End If
        edge = LinkNodes(nFrom, nTo, clr, eHStyle, eStyle)

        Return edge
    End Function

    ''' <summary>
    ''' Adds the edge to the graph and to both nodes' infos, then attaches a property edge view.
    ''' With _Inflation 10 the line is 30 units wide and the arrow head 50 by 70 units; the arrow
    ''' head uses the same colour as the line.
    ''' </summary>
    Public Function LinkNodes(ByVal nFrom As TomSawyer.TSNode, ByVal nTo As TomSawyer.TSNode, ByVal EdgeColor As Drawing.Color, ByVal ArrowStyle As TEI.TSEArrowHeadStyle, ByVal EdgeStyle As TEI.TSEEdgeStyle) As TomSawyer.TSEdge
        Dim edge As TomSawyer.TSEdge
        edge = _Graph.graph.addEdge(nFrom, nTo)

        AddEdge(nFrom, nTo, edge)
        Dim view As TEI.TSEPropertyEdgeView

        view = _Graph.factory.newEdgeView("TomSawyer.DefaultExtFactory#TSEPropertyEdgeView")
        ' RGB packs the colour's red, green and blue into the integer colour the view expects;
        ' alpha is dropped.
        view.color = RGB(EdgeColor.R, EdgeColor.G, EdgeColor.B)
        view.arrowHeadStyle = ArrowStyle
        view.arrowHeadColor = view.color
        view.style = EdgeStyle

        view.width = 3 * _Inflation
        view.setArrowHeadSize(5 * _Inflation, 7 * _Inflation)

        edge.attachView(view, True)

        Return edge
    End Function

    ''' <summary>
    ''' Both overloads test against bounding rectangles without their optional adjustment; the edge
    ''' test also uses the editor's drawing layer information.
    ''' </summary>
    Public Function Intersects(ByVal node As TomSawyer.TSNode, ByVal lbl As TomSawyer.TSLabel) As Boolean
        Return node.getBoundingRect(False).intersects(lbl.getBoundingRect(False))
    End Function


    Public Function Intersects(ByVal node As TomSawyer.TSNode, ByVal edge As TomSawyer.TSEdge) As Boolean
        Return edge.intersectsRect(node.getBoundingRect(False), _Graph.displayPreferences.drawingLayerInfo)
    End Function


    ''' <summary>
    ''' Folds every listed node into one nested graph with zero margins so the printout hugs the
    ''' content. The legend is rebuilt fresh at the current view scale, the print preview runs with
    ''' the analysis name as caption, and the fold is undone afterwards. The legend is then hidden
    ''' and deleted again, so a printed legend does not remain on screen. Analysis must be set,
    ''' since its name titles the page.
    ''' </summary>
    Public Sub Print()
        Dim nFold As TomSawyer.TSNode
        Dim legendNode As TomSawyer.TSNode
        Dim obj As Object

        'fold all layers before printing
        nFold = FoldGraph()
        _Graph.graph.name = Analysis.Name

        If _bShowLegend Then
            DeleteLegendGraph()
            ShowLegendGraph()
            SizeLegend()
            If Not _Legend Is Nothing Then
                For Each obj In _Legend
                    If TypeOf obj Is TomSawyer.TSNode Then
                        legendNode = obj
                    End If
                Next
            End If
        End If

        ' No border, border colour, crop marks or border width; only the current window is
        ' printed.
        _Graph.graphManager.printHelper.caption = Analysis.Name
        _Graph.graphManager.printHelper.printCurrentWindow = True
        _Graph.graphManager.printHelper.printBorder = False
        _Graph.graphManager.printHelper.borderWidth = 0
        _Graph.graphManager.printHelper.borderColor = -1
        _Graph.graphManager.printHelper.printCropMarks = False
        _Graph.printPreview("Print Analysis Diagram", Analysis.Name, True)
        'Unfold the graph
        If Not nFold Is Nothing Then
            _Graph.graph.unfold(nFold, Nothing, Nothing, True)
        End If
        If _bShowLegend Then
            HideLegendGraph()
            DeleteLegendGraph()
            RedrawWindow()
        End If

    End Sub

    ''' <summary>
    ''' Converts the bitmap once and caches the picture by bitmap object. The node keeps its
    ''' existing picture view when it has one, otherwise a new picture view is attached. The node is
    ''' then resized to the standard 320 units because loading a picture or a new view can change
    ''' its size.
    ''' </summary>
    Public Sub SetNodePicture(ByVal node As TomSawyer.TSNode, ByVal img As System.Drawing.Bitmap)
        Dim Picture As Object
        Picture = _Pictures.Item(img)
        If Picture Is Nothing Then
            Picture = ImageConverter.GetIPictureDispFromImage(img, Color.White)
            _Pictures.Item(img) = Picture
        End If

        Dim view As TEI.TSEPictureView
        Dim nodeview As TomSawyer.TSNodeView = node.view

        If TypeOf nodeview Is TEI.TSEPictureView Then
            view = nodeview
        Else
            view = _Graph.factory.newNodeView("TomSawyer.DefaultExtFactory#TSEPictureView")
            node.attachView(view, True)
        End If
        view.loadPictureFromDispatch(Picture, -1, Me.factory)
        node.resize(32 * _Inflation, 32 * _Inflation)

    End Sub

    ''' <summary>
    ''' Maps the enum to a GDI+ image format and re-saves the input file in that format. An unknown
    ''' format returns False without touching either file. The loaded image is disposed even when
    ''' Save throws, and exceptions from loading or saving reach the caller.
    ''' </summary>
    Public Function ConvertImage(ByVal InFileName As String, ByVal OutFileName As String, ByVal Format As ecv_ImageFormat) As Boolean
        Dim ImgFormat As System.Drawing.Imaging.ImageFormat

        Select Case Format
            Case ecv_ImageFormat.BMP
                ImgFormat = ImageFormat.Bmp
            Case ecv_ImageFormat.GIF
                ImgFormat = ImageFormat.Gif
            Case ecv_ImageFormat.JPG
                ImgFormat = ImageFormat.Jpeg
            Case ecv_ImageFormat.PNG
                ImgFormat = ImageFormat.Png
            Case ecv_ImageFormat.TIFF
                ImgFormat = ImageFormat.Tiff
            Case Else
                Return False
        End Select

        With Image.FromFile(InFileName)
            Try
                .Save(OutFileName, ImgFormat)
            Finally
                .Dispose()
            End Try
        End With

        Return True
    End Function


    ''' <summary>
    ''' Folds all listed nodes into one node, expands it so its contents stay drawn, and zeroes
    ''' margin and nested view spacing on both the nested and the top graph, inside and outside.
    ''' Returns Nothing when no nodes are listed, which Print checks before unfolding.
    ''' </summary>
    Private Function FoldGraph() As TomSawyer.TSNode
        Dim nodeFold As TomSawyer.TSNode
        If _Nodes.Count > 0 Then
            Dim _List As TomSawyer.TSDList, node As TomSawyer.TSNode
            _List = _Graph.factory.newNodeList()

            For Each node In _Nodes

                _List.append(node, True)
            Next

            nodeFold = _Graph.graph.fold(_List, False, Nothing, Nothing, True)

            nodeFold.expand(nodeFold.foldGraph)
            Dim graph2 As TomSawyer.TSGraph = nodeFold.foldGraph

            ' Get rid of any margin space on the nested graph.
            graph2.setMarginSpacing(TomSawyer.TSSide.tssRight, False, 0)
            graph2.setMarginSpacing(TomSawyer.TSSide.tssLeft, False, 0)
            graph2.setMarginSpacing(TomSawyer.TSSide.tssTop, False, 0)
            graph2.setMarginSpacing(TomSawyer.TSSide.tssBottom, False, 0)

            ' Get rid of any nested view space.
            graph2.setNestedViewSpacing(TomSawyer.TSSide.tssRight, False, 0)
            graph2.setNestedViewSpacing(TomSawyer.TSSide.tssLeft, False, 0)
            graph2.setNestedViewSpacing(TomSawyer.TSSide.tssTop, False, 0)
            graph2.setNestedViewSpacing(TomSawyer.TSSide.tssBottom, False, 0)

            ' Get rid of any margin space on the enclosing graph.
            graph2.setMarginSpacing(TomSawyer.TSSide.tssRight, True, 0)
            graph2.setMarginSpacing(TomSawyer.TSSide.tssLeft, True, 0)
            graph2.setMarginSpacing(TomSawyer.TSSide.tssTop, True, 0)
            graph2.setMarginSpacing(TomSawyer.TSSide.tssBottom, True, 0)

            ' Get rid of any nested view space.
            graph2.setNestedViewSpacing(TomSawyer.TSSide.tssRight, True, 0)
            graph2.setNestedViewSpacing(TomSawyer.TSSide.tssLeft, True, 0)
            graph2.setNestedViewSpacing(TomSawyer.TSSide.tssTop, True, 0)
            graph2.setNestedViewSpacing(TomSawyer.TSSide.tssBottom, True, 0)

            _Graph.graph.setMarginSpacing(TomSawyer.TSSide.tssRight, False, 0)
            _Graph.graph.setMarginSpacing(TomSawyer.TSSide.tssLeft, False, 0)
            _Graph.graph.setMarginSpacing(TomSawyer.TSSide.tssTop, False, 0)
            _Graph.graph.setMarginSpacing(TomSawyer.TSSide.tssBottom, False, 0)

            ' Get rid of any nested view space.
            _Graph.graph.setNestedViewSpacing(TomSawyer.TSSide.tssRight, False, 0)
            _Graph.graph.setNestedViewSpacing(TomSawyer.TSSide.tssLeft, False, 0)
            _Graph.graph.setNestedViewSpacing(TomSawyer.TSSide.tssTop, False, 0)
            _Graph.graph.setNestedViewSpacing(TomSawyer.TSSide.tssBottom, False, 0)

            ' Get rid of any margin space on the enclosing graph.
            _Graph.graph.setMarginSpacing(TomSawyer.TSSide.tssRight, True, 0)
            _Graph.graph.setMarginSpacing(TomSawyer.TSSide.tssLeft, True, 0)
            _Graph.graph.setMarginSpacing(TomSawyer.TSSide.tssTop, True, 0)
            _Graph.graph.setMarginSpacing(TomSawyer.TSSide.tssBottom, True, 0)

            ' Get rid of any nested view space.
            _Graph.graph.setNestedViewSpacing(TomSawyer.TSSide.tssRight, True, 0)
            _Graph.graph.setNestedViewSpacing(TomSawyer.TSSide.tssLeft, True, 0)
            _Graph.graph.setNestedViewSpacing(TomSawyer.TSSide.tssTop, True, 0)
            _Graph.graph.setNestedViewSpacing(TomSawyer.TSSide.tssBottom, True, 0)
        End If
        Return nodeFold
    End Function

    ''' <summary>
    ''' Clears the lookup structures before emptying the editor's graph. The topology is emptied
    ''' only while the control is not disposed, and failures are reported in a message box instead
    ''' of being thrown.
    ''' </summary>
    Public Sub ClearGraph()
        Try
            _Layers.Clear()
            _Nodes.Clear()
            If Not Me.IsDisposed Then
                Me._Graph.graph.emptyTopology()
            End If
        Catch ex As Exception
            CVMessageBox.Show(Me, "Error clearing diagram: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, ex.StackTrace, 400, True)
        End Try

    End Sub

    ''' <summary>
    ''' Rebuilds the diagram around one component. Depths above 100000 become Integer.MaxValue,
    ''' meaning unlimited. The display flags are translated into object-type flags, e.g. Alerts plus
    ''' Charts gives Alert Or Chart, and Data adds both attributes and layers.
    ''' CVAnalysisGraph.Center then returns the nodes to draw, which are added first and linked
    ''' second because LinkNodes needs both ends present.
    ''' </summary>
    Public Sub FeatureObject(ByVal obj As ICVAnalysisComponent, ByVal iDepth As Integer, Optional ByVal Relation As ecv_LinkType = ecv_LinkType.All)
        Dim nodes As New ArrayList
        Dim objFlags As ecv_ObjectType
        If iDepth > 100000 Then
            iDepth = Integer.MaxValue
        End If
        ' Collapsed layers are forgotten here; RefreshGraph saves the list first and folds them
        ' again after the rebuild.
        Me._Layers.Clear()
        _iZoomLevel = iDepth
        _Featured = obj
        _ZoomRelation = Relation
        ClearGraph()

        If (_DisplayFlags And ecv_GraphDisplayFlags.Alerts) _
            = ecv_GraphDisplayFlags.Alerts Then _
            objFlags = objFlags Or ecv_ObjectType.Alert

        If (_DisplayFlags And ecv_GraphDisplayFlags.Assumptions) _
            = ecv_GraphDisplayFlags.Assumptions Then _
            objFlags = objFlags Or ecv_ObjectType.Assumption

        If (_DisplayFlags And ecv_GraphDisplayFlags.Charts) _
            = ecv_GraphDisplayFlags.Charts Then _
            objFlags = objFlags Or ecv_ObjectType.Chart

        'add layers to data display
        If (_DisplayFlags And ecv_GraphDisplayFlags.Data) _
            = ecv_GraphDisplayFlags.Data Then _
            objFlags = objFlags Or ecv_ObjectType.Attribute Or ecv_ObjectType.Layer

        If (_DisplayFlags And ecv_GraphDisplayFlags.Indicators) _
            = ecv_GraphDisplayFlags.Indicators Then _
            objFlags = objFlags Or ecv_ObjectType.Indicator

        nodes = _AnalysisGraph.Center(obj, iDepth, Relation, objFlags, _sCategory)
        AddObjects(nodes)
        LinkObjects(nodes, iDepth)

    End Sub

    ''' <summary>
    ''' Draws exactly the given components at distance 0 and links them only to each other:
    ''' precedents become in-links and dependents out-links when the other component is also in the
    ''' set. The depth of -1 tells LinkObjects to draw every such link.
    ''' </summary>
    Public Sub ShowObjects(ByVal Components As ICollection)
        Dim analysisComponent, other As ICVAnalysisComponent
        Dim node As CVAnalysisNode
        Dim nodes As New ArrayList
        Dim nodeHash As New Hashtable

        ClearGraph()

        'first create all the nodes
        For Each analysisComponent In Components
            node = New CVAnalysisNode(analysisComponent)
            node.Distance = 0
            nodeHash(analysisComponent) = node
            nodes.Add(node)

        Next

        'now connect up any links
        For Each analysisComponent In Components
            node = nodeHash(analysisComponent)
            For Each other In analysisComponent.Precedents.GetComponentList
                If Not nodeHash(other) Is Nothing Then _
                    node.InLinks.Add(nodeHash(other))
            Next
            For Each other In analysisComponent.Dependents.GetComponentList
                If Not nodeHash(other) Is Nothing Then _
                    node.OutLinks.Add(nodeHash(other))
            Next
        Next

        AddObjects(nodes)
        LinkObjects(nodes, -1)

    End Sub

    ''' <summary>
    ''' Creates one node per entry; the type tests run in order, so an object matching several
    ''' interfaces gets the first matching kind. Entries matching none are skipped.
    ''' </summary>
    Private Sub AddObjects(ByVal objects As ArrayList)
        Dim node As CVAnalysisNode
        Dim obj As Object

        For Each node In objects
            obj = node.Object

            If TypeOf obj Is ICVLayer Then
                AddLayerNode(obj)
            ElseIf TypeOf obj Is ICVAttribute Then
                AddAttributeNode(obj)
            ElseIf TypeOf obj Is ICVAssumption Then
                AddAssumptionNode(obj)
            ElseIf TypeOf obj Is ICVIndicator Then
                AddIndicatorNode(obj)
            ElseIf TypeOf obj Is ICVChart Then
                AddChartNode(obj)
            ElseIf TypeOf obj Is ICVAlert Then
                AddAlertNode(obj)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Draws each link once. An entry is added to list when it is processed, and later entries skip
    ''' links to objects already in list because those links were drawn then. Example with depth 1:
    ''' the centre at distance 0 links to its neighbours, while a neighbour at distance 1 is not
    ''' processed, yet its link to the centre already exists. A negative depth disables the limit.
    ''' </summary>
    Private Sub LinkObjects(ByVal objects As ArrayList, ByVal iMaxDepth As Integer)
        Dim node As CVAnalysisNode
        Dim obj As Object
        Dim linkNode As CVAnalysisNode
        Dim queue, q As New Queue
        Dim list As New ArrayList

        For Each node In objects
            obj = node.Object

            If TypeOf obj Is ICVLayer Then
                list.Add(obj)
                ' Layers draw only their out-links and use an inclusive depth test, so a layer at
                ' the maximum distance still links to its attributes; elements, charts and alerts
                ' need a distance below the maximum.
                If node.Distance <= iMaxDepth OrElse iMaxDepth < 0 Then
                    For Each linkNode In node.OutLinks
                        ' objects.Contains keeps links inside the drawn set; LinkNodes would
                        ' otherwise find no node for the far end and return Nothing.
                        If objects.Contains(linkNode) Then _
                            LinkNodes(obj, linkNode.Object)
                    Next
                End If
            ElseIf TypeOf obj Is ICVElement Then
                If node.Distance < iMaxDepth OrElse iMaxDepth < 0 Then
                    list.Add(obj)
                    For Each linkNode In node.InLinks
                        If Not list.Contains(linkNode.Object) AndAlso _
                            objects.Contains(linkNode) Then _
                            LinkNodes(linkNode.Object, obj)
                    Next
                    For Each linkNode In node.OutLinks
                        If Not list.Contains(linkNode.Object) AndAlso _
                            objects.Contains(linkNode) Then _
                            LinkNodes(obj, linkNode.Object)
                    Next
                End If
            ElseIf TypeOf obj Is ICVChart OrElse TypeOf obj Is ICVAlert Then
                ' Charts and alerts draw only their in-links; their outgoing links, if any, are
                ' not drawn from this side.
                If node.Distance < iMaxDepth OrElse iMaxDepth < 0 Then
                    list.Add(obj)
                    For Each linkNode In node.InLinks
                        If Not list.Contains(linkNode.Object) AndAlso _
                            objects.Contains(linkNode) Then _
                            LinkNodes(linkNode.Object, obj)
                    Next
                End If
            End If
        Next

    End Sub

    ''' <summary>
    ''' Keeps the current view size and recentres it on the node. Top is y plus half the height
    ''' because the view rectangle has top above bottom (yPageMax over yPageMin). Example: a 1000 by
    ''' 600 view and a node at (50, 20) give the rectangle (-450, 320, 550, -280). Returns False
    ''' when the component has no node.
    ''' </summary>
    Public Function CenterObject(ByVal component As ICVAnalysisComponent) As Boolean
        Dim nFind As TomSawyer.TSNode
        Dim rectView As TomSawyer.TSRect
        Dim rectFind As TomSawyer.TSRect
        nFind = FindNode(component)
        If Not nFind Is Nothing Then
            rectView = GetCurrentRect()
            rectFind = _Graph.factory.newRect(nFind.x - rectView.width / 2, nFind.y + rectView.height / 2, _
                nFind.x + rectView.width / 2, nFind.y - rectView.height / 2)
            Me.Zoom(rectFind)
            Return True
        End If

        Return False
    End Function


    ''' <summary>
    ''' Finds the component's node and starts a blink on it; returns False when the component is not
    ''' on the diagram.
    ''' </summary>
    Public Function HighlightObject(ByVal obj As ICVAnalysisComponent, ByVal col As Color) As Boolean
        Dim node As TomSawyer.TSNode

        node = FindNode(obj)
        If Not node Is Nothing Then
            HighlightNode(node)
            Return True
        End If
        Return False

    End Function

    ''' <summary>
    ''' Cancels any running blink and restores that node's view. If the node is not fully in view,
    ''' the view is recentred on it, unless the node is larger than the view and its centre is
    ''' already inside. With smoothing on, the blink is deferred to the end of the animated zoom.
    ''' The highlight view is an ellipse created once and shared by all blinks.
    ''' </summary>
    Private Sub HighlightNode(ByVal node As TomSawyer.TSNode)
        Dim rect As TomSawyer.TSRect
        Dim width As Integer
        Dim height As Integer

        rect = GetCurrentRect()

        If Not _BlinkNodeView Is Nothing Then
            _BlinkTimer.Stop()
            _BlinkNode.attachView(_BlinkNodeView, True)
            _BlinkNodeView = Nothing
            _BlinkNode = Nothing
        End If

        ' A node at least as wide or tall as the view can never be enclosed, so the empty branch
        ' leaves the view alone when the node's centre is already visible.
        If Not rect.encloses(node.getBoundingRect()) Then
            If (node.height >= rect.height OrElse node.width >= rect.width) _
            AndAlso rect.within(node.x, node.y) Then
            Else
                rect = _Graph.factory.newRect(node.x - rect.width / 2, node.y + rect.height / 2, _
                    node.x + rect.width / 2, node.y - rect.height / 2)
                If _bSmooth Then
                    _HighlightWhenFinished = node
                    BeginZoom(rect)
                    Return
                Else
                    Zoom(rect)
                End If
            End If
        End If
        _BlinkNode = node

        If _BlinkHighlightView Is Nothing Then
            _BlinkHighlightView = _Graph.factory.newNodeView("TomSawyer.DefaultExtFactory#TSEShapeView")
            _BlinkHighlightView.shape = TEI.TSENodeShape.teiNSEllipse
            _BlinkHighlightView.backgroundColor = RGB(222, 128, 85)
        End If
        ' Blinks start in the highlight phase at 19. Ticks alternate down to 0, giving ten
        ' highlight phases and ending on the node's own view.
        _BlinksLeft = 19

        width = node.width
        height = node.height
        ' Exceptions while swapping views are ignored so the blink still starts; the resize
        ' afterwards keeps the original size that the highlight view would otherwise replace.
        Try
            _BlinkNodeView = node.view
            node.attachView(_BlinkHighlightView, True)
        Catch ex As Exception
        End Try
        node.resize(width, height)
        RedrawWindow()
        _BlinkTimer.Start()

    End Sub

    ''' <summary>
    ''' Each tick decrements the counter and attaches the node's own view on even counts or the
    ''' highlight view on odd counts, re-applying the saved size after each swap. At zero the timer
    ''' stops, the original view stays and the blink state is cleared.
    ''' </summary>
    Private Sub _BlinkTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles _BlinkTimer.Tick
        Dim width As Integer, height As Integer

        If _BlinkNode Is Nothing Then Return
        _BlinksLeft -= 1

        width = _BlinkNode.width
        height = _BlinkNode.height

        If _BlinksLeft Mod 2 = 0 Then
            _BlinkNode.attachView(_BlinkNodeView, True)
        Else
            _BlinkNode.attachView(_BlinkHighlightView, True)
        End If

        If _BlinksLeft <= 0 Then
            _BlinkTimer.Stop()
            _BlinkNode.attachView(_BlinkNodeView, True)
            _BlinkNode.resize(width, height)
            _BlinkNodeView = Nothing
            _BlinkNode = Nothing

        Else
            _BlinkNode.resize(width, height)
        End If
        RedrawWindow()
    End Sub

    ''' <summary>
    ''' Adds the component to the analysis graph and rebuilds the whole diagram so its links and
    ''' distances are recomputed.
    ''' </summary>
    Public Sub ObjectAdded(ByVal obj As ICVAnalysisComponent)
        Dim bExists As Boolean = False
        _AnalysisGraph.Add(obj)
        Me.RefreshGraph()

    End Sub

    ''' <summary>
    ''' Removes the component from the analysis graph. If it is on the diagram, its edges are
    ''' removed from the graph and from the other endpoints' lists before a full rebuild; the node
    ''' itself disappears with the rebuild.
    ''' </summary>
    Public Sub ObjectRemoved(ByVal obj As ICVAnalysisComponent)
        Dim e As TomSawyer.TSEdge
        Dim nodeFind As TomSawyer.TSNode
        Dim nif As CVNodeInfo
        _AnalysisGraph.Remove(obj)
        nodeFind = FindNode(obj)
        If Not nodeFind Is Nothing Then
            nif = nodeFind.userObject
            For Each e In nif.InEdges
                _Graph.graph.removeEdge(e)
                CType(CType(e.sourceNode, TomSawyer.TSNode).userObject, CVNodeInfo).OutEdges.Remove(e)
            Next
            For Each e In nif.OutEdges
                _Graph.graph.removeEdge(e)
                CType(CType(e.targetNode, TomSawyer.TSNode).userObject, CVNodeInfo).InEdges.Remove(e)
            Next
            RefreshGraph()
        End If
    End Sub

    ''' <summary>
    ''' Remembers which layers are folded, rebuilds around the featured component, and lays out with
    ''' the current style, or with the stored style when the graph has none. The remembered layers
    ''' are then folded again, after layout, so the fold nodes take the positions of the laid-out
    ''' nodes. Errors go to a message box, and the wait cursor is reset in Finally.
    ''' </summary>
    Public Sub RefreshGraph()

        Dim arLayersCollapsed As ArrayList
        Dim layer As ICVLayer
        Dim ex As Exception
        Try
            arLayersCollapsed = New ArrayList
            ' Collected before FeatureObject because that call clears _Layers.
            For Each layer In Me._Layers.Keys
                If Not Me._Layers.Item(layer) Is Nothing Then _
                    arLayersCollapsed.Add(layer)
            Next
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor

            FeatureObject(_Featured, _iZoomLevel, _ZoomRelation)

            If _Graph.graph.layoutStyle = TomSawyer.TSLayoutStyle.tslNone Then
                Me.DoLayout(_StoredLayoutType)
            Else
                Me.DoLayout(_Graph.graph.layoutStyle)
            End If

            For Each layer In arLayersCollapsed
                FoldLayer(layer)
            Next
            Me.RedrawWindow()

        Catch ex
            CVMessageBox.Show(Me, "Error refreshing diagram: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, ex.StackTrace, 400, True)
        Finally
            System.Windows.Forms.Cursor.Current = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Invalidates the editor with immediate update. Exceptions are swallowed so a redraw request
    ''' never propagates an error to the caller.
    ''' </summary>
    Public Sub RedrawWindow()
        Try
            _Graph.Ctlinvalidate(True)
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Builds the legend at design coordinates, rows spaced nodeHeight = 36 units downward. Eight
    ''' picture rows run from y 0 to -252, and three link rows at -288, -324 and -360 each show an
    ''' edge 32 units tall between invisible nodes. The chart row draws three coloured edges at x
    ''' -10, 0 and 10. The nodes are folded into _LegendNode, and the labels are added to the fold's
    ''' nested graph so they move with it. SizeLegend later scales everything from the stored
    ''' coordinates.
    ''' </summary>
    Private Function CreateLegendGraph() As ArrayList
        Dim legendList As New ArrayList
        Dim list As TomSawyer.TSDList = _Graph.factory.newNodeList()
        Dim legendNode As TomSawyer.TSNode
        Dim nodeHeight As Double = 30 * 1.2
        Dim labelHeight As Double = 40
        Dim labelLeft As Double = 20 * 1.2
        Dim marginWidth As Integer
        Dim marginHeight As Integer
        Dim tsgraph As TomSawyer.TSGraph

        tsgraph = _Graph.graph

        AddLegendNode(legendList, tsgraph, ecv_ComponentType.Layer, False, 0, 0)
        AddLegendNode(legendList, tsgraph, ecv_ComponentType.Layer, True, 0, -nodeHeight)
        AddLegendNode(legendList, tsgraph, ecv_ComponentType.Attribute, False, 0, -nodeHeight * 2)
        AddLegendNode(legendList, tsgraph, ecv_ComponentType.Attribute, True, 0, -nodeHeight * 3)
        AddLegendNode(legendList, tsgraph, ecv_ComponentType.Assumption, False, 0, -nodeHeight * 4)
        AddLegendNode(legendList, tsgraph, ecv_ComponentType.Indicator, False, 0, -nodeHeight * 5)
        AddLegendNode(legendList, tsgraph, ecv_ComponentType.Chart, False, 0, -nodeHeight * 6)
        AddLegendNode(legendList, tsgraph, ecv_ComponentType.Alert, False, 0, -nodeHeight * 7)

        AddLegendEdge(legendList, tsgraph, TEI.TSEEdgeStyle.teiESDashed, TEI.TSEArrowHeadStyle.teiASNormal, RGB(255, 204, 0), 10, -nodeHeight * 8 + 16, 10, -nodeHeight * 8 - 16)
        AddLegendEdge(legendList, tsgraph, TEI.TSEEdgeStyle.teiESSolid, TEI.TSEArrowHeadStyle.teiASSimpleArrow, RGB(51, 102, 255), 10, -nodeHeight * 9 + 16, 10, -nodeHeight * 9 - 16)
        AddLegendEdge(legendList, tsgraph, TEI.TSEEdgeStyle.teiESDotted, TEI.TSEArrowHeadStyle.teiASSimpleArrow, RGB(255, 32, 67), 10, -nodeHeight * 10 + 16, 10, -nodeHeight * 10 - 16)
        AddLegendEdge(legendList, tsgraph, TEI.TSEEdgeStyle.teiESDotted, TEI.TSEArrowHeadStyle.teiASSimpleArrow, RGB(117, 96, 255), 0, -nodeHeight * 10 + 16, 0, -nodeHeight * 10 - 16)
        AddLegendEdge(legendList, tsgraph, TEI.TSEEdgeStyle.teiESDotted, TEI.TSEArrowHeadStyle.teiASSimpleArrow, RGB(0, 223, 39), -10, -nodeHeight * 10 + 16, -10, -nodeHeight * 10 - 16)

        For Each legendNode In legendList
            list.append(legendNode, True)
        Next
        ' The fold is expanded at once so the legend contents are drawn inside the fold node
        ' instead of as a collapsed box.
        _LegendNode = _Graph.graph.fold(list, False, Nothing, Nothing, True)
        _LegendNode.expand(_LegendNode.foldGraph)

        'Put in margins

        marginWidth = 100
        marginHeight = 20

        tsgraph = _LegendNode.foldGraph
        ' Get rid of any margin space on the nested graph.
        tsgraph.setMarginSpacing(TomSawyer.TSSide.tssRight, False, 0)
        tsgraph.setMarginSpacing(TomSawyer.TSSide.tssBottom, False, 0)
        tsgraph.setMarginSpacing(TomSawyer.TSSide.tssLeft, False, 0)
        tsgraph.setMarginSpacing(TomSawyer.TSSide.tssTop, False, 0)

        ' CInt(100 / 3) rounds 33.33 to 33, so the outer margin is 100 on the left and top and 33
        ' on the right and bottom.
        tsgraph.setMarginSpacing(TomSawyer.TSSide.tssRight, True, CInt(marginWidth / 3))
        tsgraph.setMarginSpacing(TomSawyer.TSSide.tssBottom, True, CInt(marginWidth / 3))
        tsgraph.setMarginSpacing(TomSawyer.TSSide.tssLeft, True, marginWidth)
        tsgraph.setMarginSpacing(TomSawyer.TSSide.tssTop, True, marginWidth)

        ' Get rid of any nested view space.
        tsgraph.setNestedViewSpacing(TomSawyer.TSSide.tssRight, False, 0)
        tsgraph.setNestedViewSpacing(TomSawyer.TSSide.tssBottom, False, 0)
        tsgraph.setNestedViewSpacing(TomSawyer.TSSide.tssLeft, False, 0)
        tsgraph.setNestedViewSpacing(TomSawyer.TSSide.tssTop, False, 0)

        ' CInt(20 / 3) rounds 6.67 to 7, so nested view spacing is 20 on the left and top and 7 on
        ' the right and bottom.
        tsgraph.setNestedViewSpacing(TomSawyer.TSSide.tssRight, True, CInt(marginHeight / 3))
        tsgraph.setNestedViewSpacing(TomSawyer.TSSide.tssBottom, True, CInt(marginHeight / 3))
        tsgraph.setNestedViewSpacing(TomSawyer.TSSide.tssLeft, True, marginHeight)
        tsgraph.setNestedViewSpacing(TomSawyer.TSSide.tssTop, True, marginHeight)

        'Legend labels
        AddLegendLabel(legendList, tsgraph, "Reference Layer", labelLeft, 0, 100, labelHeight)
        AddLegendLabel(legendList, tsgraph, "Dynamic Layer", labelLeft, -nodeHeight, 100, labelHeight)
        AddLegendLabel(legendList, tsgraph, "Attribute", labelLeft, -nodeHeight * 2, 100, labelHeight)
        AddLegendLabel(legendList, tsgraph, "Dynamic Attribute", labelLeft, -nodeHeight * 3, 100, labelHeight)
        AddLegendLabel(legendList, tsgraph, "Assumption", labelLeft, -nodeHeight * 4, 100, labelHeight)
        AddLegendLabel(legendList, tsgraph, "Indicator", labelLeft, -nodeHeight * 5, 100, labelHeight)
        AddLegendLabel(legendList, tsgraph, "Chart", labelLeft, -nodeHeight * 6, 100, labelHeight)
        AddLegendLabel(legendList, tsgraph, "Alert", labelLeft, -nodeHeight * 7, 100, labelHeight)
        AddLegendLabel(legendList, tsgraph, "Attribute-Layer Links", labelLeft, -nodeHeight * 8, 100, labelHeight)
        AddLegendLabel(legendList, tsgraph, "Formula Links", labelLeft, -nodeHeight * 9, 100, labelHeight)
        AddLegendLabel(legendList, tsgraph, "Chart Links", labelLeft, -nodeHeight * 10, 100, labelHeight)

        Return legendList

    End Function

    ''' <summary>
    ''' Creates a picture node of the given kind at (x, y) and stores the design position and size
    ''' in a CVLegendNodeInfo, which SizeLegend scales on each resize.
    ''' </summary>
    Private Sub AddLegendNode(ByVal list As ArrayList, ByVal graph As TomSawyer.TSDGraph, ByVal ComponentType As ecv_ComponentType, ByVal bDynamic As Boolean _
            , ByVal x As Double, ByVal y As Double, Optional ByVal w As Double = 32, Optional ByVal h As Double = 32)

        Dim node As TomSawyer.TSNode
        node = graph.addNode
        node.attachView(Me.GetPictureView(ComponentType, bDynamic), True)
        node.resize(w, h)
        node.moveTo(x, y)
        node.userObject = New CVLegendNodeInfo(x, y, w, h)
        list.Add(node)

    End Sub

    ''' <summary>
    ''' An edge needs two nodes, so each legend line gets two 4-by-4 nodes with white background and
    ''' border and no border width. The edge view takes the given style, arrow head and integer
    ''' colour for both line and head.
    ''' </summary>
    Private Sub AddLegendEdge(ByVal list As ArrayList, ByVal graph As TomSawyer.TSDGraph, ByVal edgeStyle As TEI.TSEEdgeStyle, ByVal arrowStyle As TEI.TSEArrowHeadStyle _
                    , ByVal color As Integer, ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double)
        Dim node1 As TomSawyer.TSNode
        Dim node2 As TomSawyer.TSNode
        Dim edge As TomSawyer.TSEdge
        Dim view As TEI.TSEPropertyNodeView

        'Add node1
        node1 = graph.addNode
        view = _Graph.factory.newNodeView("TomSawyer.DefaultExtFactory#TSEPropertyNodeView")
        node1.attachView(view, True)
        view.backgroundColor = RGB(255, 255, 255)
        view.borderColor = RGB(255, 255, 255)
        view.borderWidth = 0
        node1.userObject = New CVLegendNodeInfo(x1, y1, 4, 4)
        list.Add(node1)

        'Add node 2
        node2 = graph.addNode
        view = _Graph.factory.newNodeView("TomSawyer.DefaultExtFactory#TSEPropertyNodeView")
        node2.attachView(view, True)
        view.backgroundColor = RGB(255, 255, 255)
        view.borderColor = RGB(255, 255, 255)
        view.borderWidth = 0

        node2.userObject = New CVLegendNodeInfo(x2, y2, 4, 4)
        list.Add(node2)

        edge = graph.addEdge(node1, node2)
        Dim edgeview As TEI.TSEPropertyEdgeView

        edgeview = _Graph.factory.newEdgeView("TomSawyer.DefaultExtFactory#TSEPropertyEdgeView")
        edgeview.arrowHeadStyle = arrowStyle
        edgeview.style = edgeStyle
        edgeview.arrowHeadColor = color
        edgeview.color = color
        edge.attachView(edgeview, True)

    End Sub

    ''' <summary>
    ''' Adds a left-justified graph label with its design box stored for SizeLegend; the fit mode is
    ''' set from the enum's zero value.
    ''' </summary>
    Private Sub AddLegendLabel(ByVal list As ArrayList, ByVal graph As TomSawyer.TSDGraph, ByVal sText As String, _
                    ByVal x As Double, ByVal y As Double, ByVal width As Double, ByVal height As Double)

        Dim label As TomSawyer.TSGraphLabel
        label = graph.addLabel(sText)
        label.userObject = New CVLegendNodeInfo(x, y, width, height)
        label.view.fitToNameMode = CType(0, TomSawyer.TSNameFitMode)
        label.view.horizontalJustification = TomSawyer.TSHorizontalJustification.tshjLeft

        label.resize(width, height)

        label.moveTo(x, y)
        list.Add(label)


    End Sub

    ''' <summary>
    ''' Builds the legend on first use, otherwise makes the existing one visible again, then makes
    ''' room for it on the left and scales it to the current view.
    ''' </summary>
    Private Sub ShowLegendGraph()
        If _Legend Is Nothing Then
            _Legend = CreateLegendGraph()
        Else
            SetLegendGraphVisible(True)
        End If

        Me.ExtendView()

        SizeLegend()
    End Sub

    Private Sub HideLegendGraph()
        SetLegendGraphVisible(False)
    End Sub

    ''' <summary>
    ''' Removes the edges attached to each legend node, then the node, and removes labels directly.
    ''' The fold node goes last. Both fields are reset so the next ShowLegendGraph builds a new
    ''' legend.
    ''' </summary>
    Private Sub DeleteLegendGraph()
        Dim node As TomSawyer.TSNode
        Dim label As TomSawyer.TSGraphLabel
        Dim obj As Object
        Dim edge As TomSawyer.TSEdge

        If _Legend Is Nothing Then Exit Sub
        For Each obj In _Legend
            If TypeOf obj Is TomSawyer.TSNode Then
                node = obj
                If Not node.outEdgeList Is Nothing Then
                    For Each edge In node.outEdgeList
                        _Graph.graph.removeEdge(edge)
                    Next
                End If
                _Graph.graph.removeNode(node)

            ElseIf TypeOf obj Is TomSawyer.TSGraphLabel Then
                label = obj
                _Graph.graph.removeLabel(label)
            End If
        Next
        _Graph.graph.removeNode(_LegendNode)
        _LegendNode = Nothing

        _Legend = Nothing

    End Sub

    Private Sub SetLegendGraphVisible(ByVal bVisible As Boolean)

        If Not _Legend Is Nothing Then
            _LegendNode.visible = bVisible
        End If
    End Sub

    ''' <summary>
    ''' Keeps the legend at a fixed on-screen size by converting its stored design units into
    ''' logical units per pixel. Example: a view 5000 units wide in a 500-pixel control gives scaleX
    ''' 10, so a 32-unit legend picture becomes 320 units. The legend is then pinned to the visible
    ''' page's top-left corner. It exits when there is no legend or the first legend node is hidden.
    ''' </summary>
    Private Sub SizeLegend()
        Dim labelHeight, labelWidth, pictureHeight, pictureWidth As Double
        Dim scaleX, scaleY As Double
        Dim graphHeight, graphWidth As Double
        Dim X, Y As Double
        Dim objLegend As Object
        Dim legendNode As TomSawyer.TSNode
        Dim cviLegend As CVLegendNodeInfo
        Dim nodeLabel As TomSawyer.TSGraphLabel
        Dim edge As TomSawyer.TSEdge
        Dim font As stdole.StdFont
        Dim pedgeview As TEI.TSEPropertyEdgeView

        If _Legend Is Nothing OrElse Me.GetLegendNode.visible = False Then
            Exit Sub
        End If

        'start with X and Y
        graphWidth = _Graph.rangeModel.xPageMax - _Graph.rangeModel.xPageMin
        graphHeight = _Graph.rangeModel.yPageMax - _Graph.rangeModel.yPageMin
        scaleX = Me.Width
        scaleY = Me.Height

        pictureWidth = 32 / scaleX * graphWidth
        pictureHeight = 32 / scaleY * graphHeight

        labelHeight = 36 / scaleY * graphHeight * 9
        labelWidth = 324 'Hard set

        X = _Graph.rangeModel.xPageMin
        Y = _Graph.rangeModel.yPageMax

        ' From here scaleX and scaleY are logical units per pixel and replace the control sizes
        ' held above.
        scaleX = graphWidth / Me.Width
        scaleY = graphHeight / Me.Height


        For Each objLegend In _Legend
            If TypeOf objLegend Is TomSawyer.TSNode Then
                legendNode = objLegend
                cviLegend = legendNode.userObject


                'Resize the Edge
                If legendNode.outEdgeList.length > 0 Then
                    'get one outedge
                    For Each edge In legendNode.outEdgeList
                        pedgeview = edge.view
                        ' Edge width and arrow head are derived from the source endpoint's stored
                        ' width of 4, giving 4 and 6 pixels' worth of logical units.
                        pedgeview.width = cviLegend.Width * scaleX
                        pedgeview.setArrowHeadSize(cviLegend.Width * 1.5 * scaleX, cviLegend.Width * 1.5 * scaleY)
                    Next
                End If

                legendNode.resize(cviLegend.Width * scaleX, cviLegend.Height * scaleY, False)

                legendNode.moveTo(cviLegend.X * scaleX, cviLegend.Y * scaleY, False)

            ElseIf TypeOf objLegend Is TomSawyer.TSGraphLabel Then


                nodeLabel = objLegend
                cviLegend = nodeLabel.userObject
                ' One font object is taken from the first label, sized to 10 pixels' worth of
                ' logical units, and applied to every label.
                If font Is Nothing Then
                    font = nodeLabel.view.nameFont
                    font.Size = scaleY * 10
                End If
                nodeLabel.view.setNameFont(font, _Graph.factory)
                nodeLabel.view.fitToNameMode = CType(0, TomSawyer.TSNameFitMode)
                nodeLabel.resize(cviLegend.Width * scaleX, cviLegend.Height * scaleY, False)
                ' moveTo places the label's centre, so adding half its width keeps the stored x as
                ' the label's left edge.
                nodeLabel.moveTo(cviLegend.X * scaleX + nodeLabel.width / 2, cviLegend.Y * scaleY, False)


            End If
        Next

        ' Places the legend fold so its top-left corner sits on (xPageMin, yPageMax), the top-left
        ' of the visible page.
        _LegendNode.moveTo(X + _LegendNode.width / 2, Y - _LegendNode.height / 2)

    End Sub

    ''' <summary>
    ''' In fit mode, makes sure 200 pixels of free space lie left of the content for the legend. The
    ''' 200 pixels are converted to logical units, less the gap already between the page's left edge
    ''' and the content. Example: an 800-pixel control showing 4000 units needs 1000 units; with
    ''' content starting 300 units in, the view is extended left by 700. _bNoCalcZoom keeps this
    ''' zoom from changing the stored percentage.
    ''' </summary>
    Private Sub ExtendView()

        Dim rectNew As TomSawyer.TSRect
        Dim rectView As TomSawyer.TSRect
        Dim rectDiagram As TomSawyer.TSRect
        Dim left As Double
        Dim xDiagramStart As Double
        Dim diff As Double

        If _ZoomPct < 0 Then
            rectDiagram = Me.GetVisibleEnvelope()
            xDiagramStart = _Graph.rangeModel.xPageMin
            left = (rectDiagram.left - xDiagramStart)

            If left < 0 Then left = 0
            rectView = GetCurrentRect()
            diff = 200 / Me.Width * rectView.width
            diff -= left

            If diff > 0 Then
                rectNew = factory.newRect(rectView.left - diff, rectView.top, rectView.right, rectView.bottom)
                _bNoCalcZoom = True
                Zoom(rectNew)
                _bNoCalcZoom = False
            End If

        End If

    End Sub

    ''' <summary>
    ''' Unlike ExtendView, always adds 200 pixels' worth of logical units to the left of the given
    ''' rectangle, measured against its own width.
    ''' </summary>
    Private Function ExtendRect(ByVal r As TomSawyer.TSRect) As TomSawyer.TSRect
        Dim diff As Double
        Dim rectNew As TomSawyer.TSRect

        diff = 200 / Me.Width * r.width
        rectNew = factory.newRect(r.left - diff, r.top, r.right, r.bottom)
        Return rectNew
    End Function

    Private Function GetLegendNode() As TomSawyer.TSNode
        Dim obj As Object
        If _Legend Is Nothing Then Return Nothing
        For Each obj In _Legend
            If TypeOf obj Is TomSawyer.TSNode Then
                Return obj
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' Builds the visible page rectangle with top taken from yPageMax and bottom from yPageMin, the
    ''' order every rectangle in this class uses.
    ''' </summary>
    Public Function GetCurrentRect() As TomSawyer.TSRect
        Dim rect As TomSawyer.TSRect

        rect = _Graph.factory.newRect(_Graph.rangeModel.xPageMin, _Graph.rangeModel.yPageMax, _Graph.rangeModel.xPageMax, _Graph.rangeModel.yPageMin)

        Return rect
    End Function

    ''' <summary>
    ''' Lays out with node sizes enlarged to cover their labels, then restores the normal views and
    ''' sizes so the layout leaves room for the labels. _bIgnoreMove is reset and the cursor
    ''' restored in Finally even when layout fails; the exception is then thrown on to the caller.
    ''' Orthogonal layout is the default.
    ''' </summary>
    Public Sub DoLayout(Optional ByVal style As TomSawyer.TSLayoutStyle = TomSawyer.TSLayoutStyle.tslOrthogonal)
        Try
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
            ExpandNodeSizes()
            _bIgnoreMove = True
            Me._Graph.graph.layout(style, False)
            RestoreNodeSizes()
        Catch ex As Exception
            Throw ex
        Finally
            _bIgnoreMove = False
            System.Windows.Forms.Cursor.Current = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' Saves each node's view in its info and attaches a plain property view. The node is then
    ''' grown to 1.5 times its height and to 80 percent of its widest label. Example: a 320-unit
    ''' node with a label 900 units wide and 100 high becomes 720 by 480.
    ''' </summary>
    Private Sub ExpandNodeSizes()
        Dim node As TomSawyer.TSNode
        Dim label As TomSawyer.TSNodeLabel
        Dim cvi As CVNodeInfo
        Dim width As Double
        Dim height As Double
        Dim labelWidth As Double
        Dim labelHeight As Double
        Dim view As TEI.TSEPropertyNodeView

        For Each node In Me._Nodes
            width = node.width
            height = node.height * 1.5

            cvi = node.userObject
            cvi.View = node.view

            'change to an invisible view
            view = _Graph.factory.newNodeView("TomSawyer.DefaultExtFactory#TSEPropertyNodeView")
            node.attachView(view, True)

            For Each label In cvi.Labels
                labelWidth = label.width * 0.8
                labelHeight = label.height
                If labelWidth > width Then width = labelWidth
                If labelHeight > height Then height = labelHeight
            Next
            node.resize(width, height)

        Next


    End Sub

    ''' <summary>
    ''' Reattaches the views saved by ExpandNodeSizes, returns each node to 320 by 320 units, and
    ''' spreads its labels evenly. Each label then moves by 8 * 10 / 1.5, about 53.3 units, toward
    ''' negative y. The saved view reference is cleared so it is not reattached twice.
    ''' </summary>
    Private Sub RestoreNodeSizes()
        Dim cvi As CVNodeInfo
        Dim label As TomSawyer.TSNodeLabel
        Dim node As TomSawyer.TSNode

        For Each node In Me._Nodes
            cvi = node.userObject
            node.attachView(cvi.View, True)
            node.resize(32 * _Inflation, 32 * _Inflation)
            cvi.View = Nothing

            node.layoutLabelsInList(node.labelList, TomSawyer.TSLabelLayoutQuality.tslEvenPlacement, 1000)

            For Each label In cvi.Labels
                label.move(0, -8 * _Inflation / 1.5)
            Next

        Next

    End Sub

    ''' <summary>
    ''' With a fixed percentage, re-zooms at that percentage around the content rectangle's x and y.
    ''' In fit mode, frames the content, widened for the legend when shown, either animated or at
    ''' once. The immediate path extends the view again for the legend afterwards.
    ''' </summary>
    Public Sub ZoomToCurrentGraph()

        Dim objectZoom As TomSawyer.TSRect
        objectZoom = Me.GetVisibleEnvelope

        If objectZoom Is Nothing Then
        ElseIf _ZoomPct > 0 Then
            Me.ZoomToPct(objectZoom.x, objectZoom.y)
        Else
            If Me._bShowLegend Then
                objectZoom = ExtendRect(objectZoom)
            End If
            If _bSmooth Then
                _bIgnoreMove = True
                BeginZoom(objectZoom)
            Else
                Me.Zoom(objectZoom)
                If Me._bShowLegend Then ExtendView()
            End If
        End If
    End Sub


    ''' <summary>
    ''' In fixed-percentage mode the half-size of the view is pixels times _Inflation over two,
    ''' divided by the percentage as a fraction. Example: an 800 by 600 control at 100 percent gives
    ''' dx 4000 and dy 3000, an 8000 by 6000 rectangle; at 200 percent it is half that. The centre
    ''' is (cx, cy) unless both are zero, in which case the current view's centre is kept. Other
    ''' modes frame the content.
    ''' </summary>
    Public Sub ZoomToPct(Optional ByVal cx As Double = 0, Optional ByVal cy As Double = 0)


        Dim r As TomSawyer.TSRect
        Dim bSuspend As Boolean


        If Not _bCreated Then Exit Sub


        bSuspend = Me.SuspendUpdate
        ' Updates are suspended during the zoom and the previous value is restored afterwards;
        ' restoring False triggers the redraw.
        Me.SuspendUpdate = True
        If _ZoomPct > 0 Then
            Dim dx As Double, dy As Double
            Dim x As Double
            Dim y As Double
            r = Me.GetCurrentRect()

            dx = Me.Width * _Inflation / 2
            dy = Me.Height * _Inflation / 2
            dx /= _ZoomPct / 100
            dy /= _ZoomPct / 100
            If cx <> 0 OrElse cy <> 0 Then
                x = cx
                y = cy
            Else
                x = (r.left + r.right) / 2
                y = (r.top + r.bottom) / 2
            End If
            r = factory.newRect(x - dx, y + dy, x + dx, y - dy)

        Else
            r = Me.GetVisibleEnvelope
            If _bShowLegend Then
                r = ExtendRect(r)
            End If
        End If

        If _bSmooth Then
            BeginZoom(r)
        Else
            _bNoCalcZoom = True
            Zoom(r)
        End If

        Me.SuspendUpdate = bSuspend
    End Sub

    ''' <summary>
    ''' Snapshots the current view as the start rectangle and starts the timer at step 0.
    ''' _bNoCalcZoom stays set until the final tick, so intermediate frames do not change the stored
    ''' percentage.
    ''' </summary>
    Private Sub BeginZoom(ByVal dest As TomSawyer.TSRect)

        _InitRect = Me.GetCurrentRect()
        _DestRect = dest
        _bNoCalcZoom = True
        _iZoomStep = 0
        _ZoomTimer.Enabled = True

    End Sub

    ''' <summary>
    ''' In fit mode the zoom is flagged as code-driven so the stored percentage stays negative. In
    ''' fixed mode postScrollZoom may recompute it. The flag is cleared afterwards. A null rectangle
    ''' is ignored.
    ''' </summary>
    Private Sub Zoom(ByVal r As TomSawyer.TSRect)
        If Not r Is Nothing Then
            If _ZoomPct < 0 Then
                _bNoCalcZoom = True
            End If
            _Graph.zoomToRect(r)
            _bNoCalcZoom = False
        End If
    End Sub

    ''' <summary>
    ''' Unions the bounding rectangles of the visible diagram nodes and their labels. Legend nodes
    ''' are left out because their userObject is a CVLegendNodeInfo. The rectangle is grown through
    ''' createUnion on the first node's rectangle. With no visible node the current view rectangle
    ''' is returned, so the result is not Nothing.
    ''' </summary>
    Private Function GetVisibleEnvelope() As TomSawyer.TSRect
        Dim node As TomSawyer.TSNode
        Dim nif As CVNodeInfo
        Dim lbl As TomSawyer.TSLabel
        Dim rect As TomSawyer.TSRect

        For Each node In _Nodes
            If TypeOf node.userObject Is CVNodeInfo AndAlso node.visible Then
                If rect Is Nothing Then
                    rect = node.getBoundingRect
                Else
                    rect.createUnion(node.getBoundingRect)
                End If
                nif = node.userObject
                For Each lbl In nif.Labels
                    rect.createUnion(lbl.getBoundingRect)
                Next
            End If
        Next

        If rect Is Nothing Then rect = GetCurrentRect()

        Return rect
    End Function

    ''' <summary>
    ''' Steps the animated zoom. Ticks 1 to 4 zoom to the rectangle 20, 40, 60 and 80 percent of the
    ''' way from start to destination along each edge; tick 5 zooms exactly to the destination and
    ''' stops the timer.
    ''' </summary>
    Private Sub _ZoomTimer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _ZoomTimer.Tick


        _iZoomStep += 1
        If _iZoomStep >= _iZoomSteps Then
            Zoom(_DestRect)
            _ZoomTimer.Enabled = False
            _Graph.Refresh()
            _bIgnoreMove = False
            _bNoCalcZoom = False
            ' A deferred highlight runs with smoothing off, so HighlightNode zooms directly if
            ' needed instead of starting another animation, and smoothing is restored afterwards.
            If Not _HighlightWhenFinished Is Nothing Then
                Dim bSmooth As Boolean
                bSmooth = _bSmooth
                _bSmooth = False
                HighlightNode(_HighlightWhenFinished)
                _bSmooth = bSmooth
                _HighlightWhenFinished = Nothing
            End If
        Else
            If Not _DestRect Is Nothing Then
                If _InitRect Is Nothing Then Exit Sub

                Dim change As Double
                Dim rect As TomSawyer.TSRect

                change = _iZoomStep / _iZoomSteps

                rect = _Graph.factory.newRect(_InitRect.left + (_DestRect.left - _InitRect.left) * change, _
                        _InitRect.top + (_DestRect.top - _InitRect.top) * change, _
                        _InitRect.right + (_DestRect.right - _InitRect.right) * change, _
                        _InitRect.bottom + (_DestRect.bottom - _InitRect.bottom) * change)

                _Graph.zoomToRect(rect)
            End If
        End If

    End Sub

    ''' <summary>
    ''' The inverse of ZoomToPct: pixels per logical unit times _Inflation times 100. Example: 800
    ''' pixels over 8000 units gives 0.1 * 10 * 100 = 100 percent. The larger of the two axis ratios
    ''' is kept, the axis that is zoomed in more.
    ''' </summary>
    Private Sub CalcZoomPct()
        Dim rect As TomSawyer.TSRect
        Dim pctX As Double
        Dim pctY As Double

        rect = GetCurrentRect()
        pctX = Width / rect.width
        pctY = Height / rect.height

        _ZoomPct = System.Math.Max(pctX, pctY) * _Inflation * 100

    End Sub

    ''' <summary>
    ''' Divides the content envelope by _Inflation, e.g. 6400 by 3200 units gives 640 by 320. The
    ''' Double values are converted to Integer, with rounding, when the Size is built.
    ''' </summary>
    Public Function GetDiagramSize() As Size
        Dim sz As Size
        Dim rect As TomSawyer.TSRect

        rect = GetVisibleEnvelope()

        sz = New Size(rect.width / _Inflation, rect.height / _Inflation)

        Return sz

    End Function

    ''' <summary>
    ''' Writes view settings, the featured component, the visible page rectangle, every non-fold
    ''' node with its position and labels, and the edges between non-fold nodes as numbered flat
    ''' keys. Components are identified by name and type; attributes also by layer name. Fold nodes
    ''' are not written; the Collapsed flag on the original layer node lets LoadState fold again.
    ''' </summary>
    Public Sub SaveState(ByVal state As IDictionary)
        Dim edges As New ArrayList
        Dim edge As TomSawyer.TSEdge
        Dim iEdgeNo As Integer
        Dim iNodeNo As Integer
        Dim nif As CVNodeInfo
        Dim iLabelNo As Integer
        Dim pt As Point
        Dim lbl As TomSawyer.TSNodeLabel
        Dim fold As TomSawyer.TSNode
        Dim lstPoints As TomSawyer.TSDList
        Dim ctpt As TomSawyer.TSPoint
        Dim node As TomSawyer.TSNode

        Dim sPrefix As String
        Dim sKey As String
        Dim cvi As CVNodeInfo
        Dim targetCvi As CVNodeInfo
        Dim sourceNode As TomSawyer.TSNode
        Dim targetNode As TomSawyer.TSNode
        Dim ctrans As TomSawyer.TSTransform

        ' Flags and layout style are written as integers, the zoom relation as its enum name, and
        ' the Boolean and Double settings as their text form.
        state("Flags") = CInt(_DisplayFlags).ToString
        state("ZoomRelation") = _ZoomRelation.ToString
        state("Smooth") = _bSmooth.ToString
        state("ZoomPct") = _ZoomPct.ToString
        state("Legend") = ShowLegend.ToString
        state("Layout") = CInt(_Graph.graph.layoutStyle).ToString
        state("MaxDistance") = Me.MaxDistance.ToString
        state("Category") = _sCategory

        If _Featured Is Nothing Then
            state.Remove("FeatureType")
            state.Remove("FeatureName")
            state.Remove("FeatureLayer")
        Else
            state("FeatureType") = _Featured.ComponentType.ToString
            state("FeatureName") = _Featured.Name
            If _Featured.ComponentType = ecv_ComponentType.Attribute Then
                state("FeatureLayer") = CType(_Featured, ICVAttribute).Layer.Name
            End If
        End If

        ctrans = _Graph.transform

        ' The page bounds are stored as numbers; LoadState reads them back with Double.Parse on
        ' their string form.
        state("X1") = _Graph.rangeModel.xPageMin
        state("Y1") = _Graph.rangeModel.yPageMin
        state("X2") = _Graph.rangeModel.xPageMax
        state("Y2") = _Graph.rangeModel.yPageMax

        state("Nodes") = _Nodes.Count.ToString

        For Each node In _Nodes
            If TypeOf node.userObject Is CVNodeInfo Then
                ' Node numbers count only the nodes written here, so the Node keys have no gaps
                ' when fold nodes are skipped.
                sKey = "Node" & iNodeNo.ToString
                nif = node.userObject
                If Not nif.FoldNode Then
                    state(sKey & "Name") = nif.Key.Name
                    state(sKey & "Type") = CType(nif.Key.ComponentType, ecv_ComponentType).ToString

                    'layer name needed to differentiate attributes.
                    If nif.Key.ComponentType = ecv_ComponentType.Attribute Then
                        state(sKey & "Layer") = CType(nif.Key, ICVAttribute).Layer.Name
                    End If


                    state(sKey & "X") = node.x.ToString
                    state(sKey & "Y") = node.y.ToString
                    If nif.Collapsed Then
                        state(sKey & "Collapsed") = "True"
                    Else
                        state.Remove(sKey & "Collapsed")
                    End If

                    iLabelNo = 0
                    state(sKey & "Labels") = nif.Labels.Count
                    For Each lbl In nif.Labels
                        sPrefix = sKey & "Label" & iLabelNo.ToString
                        state(sPrefix & "Name") = lbl.name
                        ' A label at (0, 0) whose userObject holds a Point is a label inside a
                        ' fold; the position recorded by FoldLayer is saved instead of the folded
                        ' one.
                        If lbl.x = 0 AndAlso lbl.y = 0 AndAlso TypeOf lbl.userObject Is Point Then
                            pt = lbl.userObject
                            state(sPrefix & "X") = pt.X.ToString
                            state(sPrefix & "Y") = pt.Y.ToString
                        Else
                            state(sPrefix & "X") = lbl.x.ToString
                            state(sPrefix & "Y") = lbl.y.ToString
                        End If
                        iLabelNo += 1
                    Next

                    ' Edges are gathered from both lists of every node and de-duplicated, so an
                    ' edge between two listed nodes is written once.
                    For Each edge In nif.InEdges
                        If Not edges.Contains(edge) Then edges.Add(edge)
                    Next

                    For Each edge In nif.OutEdges
                        If Not edges.Contains(edge) Then edges.Add(edge)
                    Next

                    iNodeNo += 1
                End If
            End If
        Next

        state("Edges") = edges.Count.ToString
        For Each edge In edges
            sPrefix = "Edge" & iEdgeNo.ToString

            sourceNode = edge.sourceNode
            targetNode = edge.targetNode
            cvi = sourceNode.userObject
            targetCvi = targetNode.userObject
            ' Edges touching a fold node are skipped; they are redrawn when LoadState folds the
            ' layer again.
            If Not cvi.FoldNode AndAlso Not targetCvi.FoldNode Then

                state(sPrefix & "SourceName") = cvi.Key.Name
                state(sPrefix & "SourceType") = CType(cvi.Key.ComponentType, ecv_ComponentType).ToString
                If cvi.Key.ComponentType = ecv_ComponentType.Attribute Then
                    state(sPrefix & "SourceLayer") = CType(cvi.Key, ICVAttribute).Layer.Name
                End If

                state(sPrefix & "TargetName") = targetCvi.Key.Name
                state(sPrefix & "TargetType") = CType(targetCvi.Key.ComponentType, ecv_ComponentType).ToString
                If targetCvi.Key.ComponentType = ecv_ComponentType.Attribute Then
                    state(sPrefix & "TargetLayer") = CType(targetCvi.Key, ICVAttribute).Layer.Name
                End If
                iNodeNo = 0

                ' The saved point list covers the whole edge path; LoadState rebuilds only the
                ' interior points, skipping the first and last.
                lstPoints = edge.buildPointList()
                state(sPrefix & "Points") = lstPoints.length.ToString
                For Each ctpt In lstPoints
                    sKey = sPrefix & "Point" & iNodeNo.ToString
                    state(sKey & "X") = ctpt.x.ToString
                    state(sKey & "Y") = ctpt.y.ToString
                    iNodeNo += 1
                Next

                iEdgeNo += 1
            End If
        Next

    End Sub

    ''' <summary>
    ''' Rebuilds a saved diagram without recomputing it: settings first, then nodes by component
    ''' lookup, then edges with their bends, then the view rectangle and legend, then folds.
    ''' _bCreated is held False meanwhile so guarded members stay inert, and it is restored after
    ''' the Try block, even when loading failed and the error was shown in a message box.
    ''' </summary>
    Public Sub LoadState(ByVal state As IDictionary)
        Dim nodes As Integer
        Dim bSuspend As Boolean
        Dim lbl As TomSawyer.TSLabel
        Dim iNodeCount, iNodeNo As Integer
        Dim ilblCount, iLblNo As Integer
        Dim iEdgeCount, iEdgeNo As Integer
        Dim key As ICVAnalysisComponent
        Dim node As TomSawyer.TSNode
        Dim targetKey As ICVAnalysisComponent
        Dim sourceKey As ICVAnalysisComponent
        Dim edge As TomSawyer.TSEdge
        Dim list As TomSawyer.TSDList
        Dim point As TomSawyer.TSPoint
        Dim sPrefix As String
        Dim sKey As String
        Dim sLayer As String
        Dim sType As String
        Dim sText As String
        Dim x, y, tx, ty As Double
        Dim iPoint As Integer
        Dim iPointCnt As Integer
        Dim cvi As CVNodeInfo
        Dim ex As Exception
        Dim ArrCollapsedNodes As New ArrayList

        bSuspend = _bCreated
        _bCreated = False
        Try
            ClearGraph()

            If state("Category") Is Nothing Then
                _sCategory = ""
            Else
                _sCategory = state("Category")
            End If

            If state("MaxDistance") Is Nothing Then
                _iZoomLevel = -1
            Else
                _iZoomLevel = Integer.Parse(state("MaxDistance"))
            End If

            ' The saved layout style is stored but not applied here; RefreshGraph uses it later
            ' when the graph has no style.
            If state("Layout") Is Nothing Then
                _StoredLayoutType = TomSawyer.TSLayoutStyle.tslOrthogonal
            Else
                _StoredLayoutType = CInt(Integer.Parse(state("Layout")))
            End If

            If state("Flags") Is Nothing Then
                _DisplayFlags = ecv_GraphDisplayFlags.AllComponents
            Else
                _DisplayFlags = CType(Integer.Parse(state("Flags")), ecv_GraphDisplayFlags)
            End If

            If state("ZoomRelation") Is Nothing Then
                _ZoomRelation = ecv_LinkType.All
            Else
                Dim type As String = state("ZoomRelation")
                ' An unrecognised relation name leaves the current relation unchanged.
                If type = "All" Then _ZoomRelation = ecv_LinkType.All
                If type = "Dependents" Then _ZoomRelation = ecv_LinkType.Dependents
                If type = "Precedents" Then _ZoomRelation = ecv_LinkType.Precedents
            End If

            If state("Smooth") Is Nothing Then
                _bSmooth = False
            Else
                _bSmooth = Boolean.Parse(state("Smooth"))
            End If

            If state("ZoomPct") Is Nothing Then
                _ZoomPct = -1
            Else
                _ZoomPct = Double.Parse(state("ZoomPct"))
            End If

            If state("FeatureType") Is Nothing Then
                _Featured = Nothing
            Else
                sText = state("FeatureName")
                sType = state("FeatureType")
                sLayer = state("FeatureLayer")
                _Featured = GetComponent(sText, sType, sLayer)
            End If

            If Not state("Nodes") Is Nothing Then
                nodes = Integer.Parse(state("Nodes"))
                For iNodeNo = 0 To nodes - 1
                    sPrefix = "Node" & iNodeNo.ToString
                    sText = state(sPrefix & "Name")
                    sType = state(sPrefix & "Type")
                    sLayer = state(sPrefix & "Layer")
                    ' A component that can no longer be found yields Nothing from GetComponent and
                    ' then from AddNode, so its node and label keys are skipped.
                    node = AddNode(GetComponent(sText, sType, sLayer))
                    If Not node Is Nothing Then
                        node.x = Double.Parse(state(sPrefix & "X"))
                        node.y = Double.Parse(state(sPrefix & "Y"))
                        cvi = node.userObject
                        If Not state(sPrefix & "Collapsed") Is Nothing _
                            AndAlso Boolean.Parse(state(sPrefix & "Collapsed")) Then

                            ' Collapsed layers are folded only at the end, once all attribute
                            ' nodes and edges exist for the fold to gather.
                            ArrCollapsedNodes.Add(cvi)

                        End If

                        ilblCount = Integer.Parse(state(sPrefix & "Labels"))
                        ' Saved labels overwrite the labels SetNodeInfo created, by position, and
                        ' take their saved offsets.
                        For iLblNo = 0 To ilblCount - 1
                            sPrefix = "Node" & iNodeNo.ToString() & "Label" & iLblNo.ToString()
                            sText = state(sPrefix & "Name")
                            If cvi.Labels.Count < iLblNo Then
                                lbl = node.addLabel(sText)
                            Else
                                lbl = cvi.Labels.Item(iLblNo)
                                lbl.name = sText
                            End If

                            lbl.x = Double.Parse(state(sPrefix & "X"))
                            lbl.y = Double.Parse(state(sPrefix & "Y"))
                        Next
                    End If

                Next
            End If

            If Not state("Edges") Is Nothing Then
                iEdgeCount = Integer.Parse(state("Edges"))
                For iEdgeNo = 0 To iEdgeCount - 1
                    sPrefix = "Edge" & iEdgeNo.ToString
                    sText = state(sPrefix & "SourceName")
                    sType = state(sPrefix & "SourceType")
                    sLayer = state(sPrefix & "SourceLayer")
                    sourceKey = GetComponent(sText, sType, sLayer)

                    sText = state(sPrefix & "TargetName")
                    sType = state(sPrefix & "TargetType")
                    sLayer = state(sPrefix & "TargetLayer")
                    targetKey = GetComponent(sText, sType, sLayer)

                    If Not targetKey Is Nothing AndAlso Not sourceKey Is Nothing Then
                        ' Edges are redrawn through the component overload of LinkNodes, so their
                        ' style comes from the current rules, not from saved state.
                        edge = LinkNodes(sourceKey, targetKey)

                        iPointCnt = Integer.Parse(state(sPrefix & "Points"))

                        If iPointCnt > 0 Then
                            list = _Graph.factory.newPointList()

                            ' Points 1 to count minus 2 are the interior bends; the saved first
                            ' and last points are the endpoints, which the edge already has.
                            For iPoint = 1 To iPointCnt - 2
                                sKey = "Edge" & iEdgeNo.ToString & "Point" & iPoint.ToString
                                point = _Graph.factory.newPoint(0, 0)
                                point.x = Double.Parse(state(sKey & "X"))
                                point.y = Double.Parse(state(sKey & "Y"))
                                list.append(point, True)
                            Next

                            edge.reroute(list, False)
                        End If
                    End If
                Next
            End If

            'Always zoom to a rect
            If Not state("X1") Is Nothing Then
                x = Double.Parse(state("X1"))
                y = Double.Parse(state("Y1"))
                tx = Double.Parse(state("X2"))
                ty = Double.Parse(state("Y2"))

                ' The rectangle is built with top = Y2 and bottom = Y1, the same orientation
                ' GetCurrentRect uses when saving.
                Zoom(_Graph.factory.newRect(x, ty, tx, y))
            End If

            If Not state("Legend") Is Nothing Then
                ' Set through the property so turning the legend on also runs ExtendView.
                ShowLegend = Boolean.Parse(state("Legend"))
            End If


            For Each cvi In ArrCollapsedNodes
                If TypeOf cvi.Key Is ICVLayer Then
                    FoldLayer(cvi.Key)
                End If
            Next

        Catch ex
            CVMessageBox.Show(Me, "Error loading diagram: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, ex.StackTrace, 400, True)
        End Try

        _bCreated = bSuspend

    End Sub

    ''' <summary>
    ''' Looks up a component by the type name SaveState wrote. Attributes are found through their
    ''' layer. Any lookup exception returns Nothing, and an unknown type name falls through to the
    ''' function's default result of Nothing.
    ''' </summary>
    Private Function GetComponent(ByVal sName As String, ByVal sType As String, _
            ByVal sLayer As String) As ICVAnalysisComponent


        Try
            Select Case sType
                Case "Alert"
                    Return Analysis.Alerts.Item(sName)
                Case "Assumption"
                    Return Analysis.Assumptions.Item(sName)
                Case "Attribute"
                    Return Analysis.Layers.Item(sLayer).Attributes(sName)
                Case "Chart"
                    Return Analysis.Charts.Item(sName)

                Case "Indicator"
                    Return Analysis.Indicators.Item(sName)
                Case "Layer"
                    Return Analysis.Layers.Item(sName)
            End Select
        Catch ex As Exception
            Return Nothing
        End Try


    End Function

    ''' <summary>
    ''' From here most members forward directly to the hosted editor, exposing its API through this
    ''' control.
    ''' </summary>
    Public Sub AboutBox()
        _Graph.AboutBox()
    End Sub

    Public Sub addLicense(ByVal keyString As String)
        _Graph.addLicense(keyString)
    End Sub

    Public Sub blinkSelectedObjects()
        _Graph.blinkSelectedObjects()
    End Sub

    Public Function buildListTouchingRect(ByVal rect As TomSawyer.TSRect, ByVal graph As TomSawyer.TSGraph) As TomSawyer.TSDList
        Return _Graph.buildListTouchingRect(rect, graph)
    End Function

    Public Property catchAllKeys() As Boolean
        Get
            Return _Graph.catchAllKeys
        End Get
        Set(ByVal Value As Boolean)
            ' This setter and several below are ignored before the control is created, since the
            ' editor is only set up in OnCreateControl.
            If Not _bCreated Then Exit Property
            _Graph.catchAllKeys = Value
        End Set
    End Property

    Public Sub centerPageAt(ByVal x As Double, ByVal y As Double)
        _Graph.centerPageAt(x, y)
    End Sub

    Public Function checkLicense(ByVal featureName As TomSawyer.TSLicenseFeature) As Boolean
        Return _Graph.checkLicense(featureName)
    End Function

    Public Sub clearLicenses()
        _Graph.clearLicenses()
    End Sub
    Public Function connectorAtPoint(ByVal x As Integer, ByVal y As Integer, ByVal startGraph As TomSawyer.TSGraph, Optional ByVal deep As Boolean = False) As TomSawyer.TSConnector
        Return _Graph.connectorAtPoint(x, y, startGraph, deep)
    End Function

    Public Function copyToClipboard(ByVal logicalGraphRect As TomSawyer.TSRect, Optional ByVal imageWidth As Integer = 0, Optional ByVal imageHeight As Integer = 0, Optional ByVal selectedObjectsOnly As Boolean = True, Optional ByVal enhancedMetafile As Boolean = False, Optional ByVal transparent As Boolean = True) As Boolean
        Return _Graph.copyToClipboard(logicalGraphRect, imageWidth, imageHeight, selectedObjectsOnly, enhancedMetafile, transparent)
    End Function
    Public Property cutCopyPasteControl() As TomSawyer.TSCutCopyPasteControl
        Get
            Return _Graph.cutCopyPasteControl
        End Get
        Set(ByVal Value As TomSawyer.TSCutCopyPasteControl)
            _Graph.cutCopyPasteControl = Value
        End Set
    End Property
    Public Sub deleteSelected()
        _Graph.deleteSelected()
    End Sub

    Public Function devicePoint() As TomSawyer.TSPoint
        Return _Graph.devicePoint()
    End Function
    Public WriteOnly Property disableMouseMoveEvents() As Boolean
        Set(ByVal Value As Boolean)
            _Graph.disableMouseMoveEvents = Value
        End Set
    End Property

    Public Property disableWarningOnDelete() As Boolean
        Get
            Return _Graph.disableWarningOnDelete
        End Get
        Set(ByVal Value As Boolean)
            If Not _bCreated Then Exit Property

            _Graph.disableWarningOnDelete = Value
        End Set
    End Property
    Public Property displayPreferences() As TomSawyer.TSDisplayPreferences
        Get
            Return _Graph.displayPreferences
        End Get
        Set(ByVal Value As TomSawyer.TSDisplayPreferences)
            _Graph.displayPreferences = Value
        End Set

    End Property

    Public Property displayPreferencesDialog() As TomSawyer.TSDisplayPreferencesDialog
        Get
            Return _Graph.displayPreferencesDialog
        End Get
        Set(ByVal Value As TomSawyer.TSDisplayPreferencesDialog)
            _Graph.displayPreferencesDialog = Value
        End Set
    End Property
    Public Function edgeAtPoint(ByVal x As Integer, ByVal y As Integer, ByVal startGraph As TomSawyer.TSGraph, Optional ByVal deep As Boolean = False) As TomSawyer.TSEdge
        Return _Graph.edgeAtPoint(x, y, startGraph, deep)
    End Function

    Public Property enableKeyEventsDuringDrag() As Boolean
        Get
            Return _Graph.enableKeyEventsDuringDrag
        End Get
        Set(ByVal Value As Boolean)
            If Not _bCreated Then Exit Property

            _Graph.enableKeyEventsDuringDrag = Value

        End Set
    End Property

    Public Sub enableScrollBars(Optional ByVal scrollBarType As TomSawyer.TSScrollBarType = TomSawyer.TSScrollBarType.tsmSBBoth, Optional ByVal bEnable As Boolean = True)
        _Graph.enableScrollBars(TomSawyer.TSScrollBarType.tsmSBNone, False)
    End Sub


    Public WriteOnly Property externalObjectInspector() As Integer
        Set(ByVal Value As Integer)
            _Graph.externalObjectInspector = Value
        End Set
    End Property

    Public WriteOnly Property externalOverviewWindow() As Integer
        Set(ByVal Value As Integer)
            _Graph.externalOverviewWindow = Value
        End Set
    End Property

    Public Property factory() As TomSawyer.TSObjectFactory
        Get
            Return _Graph.factory
        End Get
        Set(ByVal Value As TomSawyer.TSObjectFactory)
            _Graph.factory = Value
        End Set
    End Property

    Public Sub fitInWindow()
        _Graph.fitInWindow()


    End Sub
    Public Function getAppName() As String
        Return _Graph.getAppName()
    End Function

    Public Function getBuildString() As String
        Return _Graph.getBuildString()
    End Function

    Public Sub getPageCenter(ByRef x As Double, ByRef y As Double)
        _Graph.getPageCenter(x, y)
    End Sub

    Public Sub getQuickKey(ByVal action As TomSawyer.TSQuickKeyAction, ByRef key As Integer, ByRef modKeys As TomSawyer.TSModKey)
        _Graph.getQuickKey(action, key, modKeys)
    End Sub

    Public Function getTierString() As String
        Return _Graph.getTierString()
    End Function

    Public Function getToolTipBkColor() As Integer
        Return _Graph.getToolTipBkColor()
    End Function

    Public Function getToolTipInitialDelayTime() As Integer
        Return _Graph.getToolTipInitialDelayTime()
    End Function

    Public Function getToolTipMargins() As TomSawyer.TSRect
        Return _Graph.getToolTipMargins()
    End Function

    Public Function getToolTipMaxWidth() As Integer
        Return _Graph.getToolTipMaxWidth()
    End Function

    Public Function getToolTipTextColor() As Integer
        Return _Graph.getToolTipTextColor()
    End Function

    Public Function getTrackString() As String
        Return _Graph.getTrackString()
    End Function

    Public Function getVersionString() As String
        Return _Graph.getVersionString()
    End Function

    Public Property graph() As TomSawyer.TSGraph
        Get
            Return _Graph.graph
        End Get
        Set(ByVal Value As TomSawyer.TSGraph)
            _Graph.graph = Value
        End Set
    End Property

    Public Function graphAtPoint(ByVal x As Integer, ByVal y As Integer) As TomSawyer.TSGraph
        Return _Graph.graphAtPoint(x, y)
    End Function


    Public ReadOnly Property graphDisplay() As TomSawyer.TSGraphDisplay
        Get
            Return _Graph.graphDisplay
        End Get
    End Property

    Public Property graphManager() As TomSawyer.TSGraphManager
        Get
            Return _Graph.graphManager
        End Get
        Set(ByVal Value As TomSawyer.TSGraphManager)
            _Graph.graphManager = Value
        End Set
    End Property

    Public Function graphObjectAtPoint(ByVal x As Integer, ByVal y As Integer, ByVal startGraph As TomSawyer.TSGraph, Optional ByVal deep As Boolean = False) As TomSawyer.TSGraphObject
        Return _Graph.graphObjectAtPoint(x, y, startGraph, deep)
    End Function

    Public ReadOnly Property hWnd() As Integer
        Get
            Return _Graph.hWnd
        End Get
    End Property

    Public Sub inPlaceTextEdit(ByVal graphObject As TomSawyer.TSGraphObject, ByVal logicalPoint As TomSawyer.TSPoint)
        _Graph.inPlaceTextEdit(graphObject, logicalPoint)
    End Sub
    Public Sub invalidateDeviceRect(ByVal rect As TomSawyer.TSRect, Optional ByVal immediateUpdate As Boolean = False)
        _Graph.invalidateDeviceRect(rect, immediateUpdate)
    End Sub
    Public Sub invalidateLogicalRect(ByVal logicalRect As TomSawyer.TSRect, Optional ByVal immediateUpdate As Boolean = False)
        _Graph.invalidateLogicalRect(logicalRect, immediateUpdate)
    End Sub
    Public Function isScrollBarEnabled(Optional ByVal scrollBarType As TomSawyer.TSScrollBarType = TomSawyer.TSScrollBarType.tsmSBBoth) As Boolean
        Return _Graph.isScrollBarEnabled(scrollBarType)
    End Function

    Public Function isTransparent(ByVal color As Integer) As Boolean
        Return _Graph.isTransparent(color)
    End Function
    Public Function labelAtPoint(ByVal x As Integer, ByVal y As Integer, ByVal startGraph As TomSawyer.TSGraph, Optional ByVal deep As Boolean = False) As TomSawyer.TSLabel
        Return _Graph.labelAtPoint(x, y, startGraph, deep)
    End Function

    Public Property layoutConstraintsDialog() As TomSawyer.TSLayoutConstraintsDialog
        Get
            Return _Graph.layoutConstraintsDialog
        End Get
        Set(ByVal Value As TomSawyer.TSLayoutConstraintsDialog)
            _Graph.layoutConstraintsDialog = Value
        End Set
    End Property

    Public Property layoutPropertiesDialog() As TomSawyer.TSLayoutPropertiesDialog
        Get
            Return _Graph.layoutPropertiesDialog
        End Get
        Set(ByVal Value As TomSawyer.TSLayoutPropertiesDialog)
            _Graph.layoutPropertiesDialog = Value
        End Set
    End Property

    Public Property licenseErrorText() As String
        Get
            Return _Graph.licenseErrorText
        End Get
        Set(ByVal Value As String)
            If Not _bCreated Then Exit Property
            _Graph.licenseErrorText = Value
        End Set
    End Property

    Public Function loadInputDialog(ByVal caption As String, ByVal prompt As String, ByRef buffer As String, ByVal dialogType As TomSawyer.TSInputDialogType, Optional ByVal min As Double = -999999, Optional ByVal max As Double = 999999) As Boolean
        Return _Graph.loadInputDialog(caption, prompt, buffer, dialogType, min, max)
    End Function
    Public Sub loadPrintSetupDialog(Optional ByVal showHelpButton As Boolean = True, Optional ByVal showContextHelpButton As Boolean = True, Optional ByVal helpFileName As String = "tsedialog.chm", Optional ByVal contextHelpFileName As String = "tsedialog.hlp")
        _Graph.loadPrintSetupDialog(showHelpButton, showContextHelpButton, helpFileName, contextHelpFileName)
    End Sub

    Public Sub loadPrintSetupDialogWithDefaults(Optional ByVal showHelpButton As Boolean = True, Optional ByVal showContextHelpButton As Boolean = True, Optional ByVal helpFileName As String = "tsedialog.chm", Optional ByVal contextHelpFileName As String = "tsedialog.hlp", Optional ByVal defaultPrintArea As TomSawyer.TSPrintArea = TomSawyer.TSPrintArea.tspaEntireGraph, Optional ByVal defaultScaleBy As TomSawyer.TSPrintScaleBy = TomSawyer.TSPrintScaleBy.tspsFitWholeGraphOnOnePage, Optional ByVal defaultNumberOfPageColumns As Integer = 1, Optional ByVal defaultNumberOfPageRows As Integer = 1, Optional ByVal defaultPrintCaption As Boolean = True, Optional ByVal defaultCaption As String = "Untitled", Optional ByVal defaultCaptionColor As Integer = 0, Optional ByVal defaultCaptionLogFont As stdole.StdFont = Nothing, Optional ByVal defaultCaptionPosition As TomSawyer.TSPrintCaptionPosition = TomSawyer.TSPrintCaptionPosition.tspcInNorthMargin, Optional ByVal defaultPrintBorder As Boolean = True, Optional ByVal defaultMarginSize As Double = 0.5, Optional ByVal defaultBorderWidth As Double = 1, Optional ByVal defaultBorderColor As Integer = 0, Optional ByVal defaultPrintCropMarks As Boolean = True, Optional ByVal defaultPrintPageNumbers As Boolean = True, Optional ByVal defaultPrintBackground As Boolean = False, Optional ByVal defaultPrintGrid As Boolean = False)
        _Graph.loadPrintSetupDialogWithDefaults(showHelpButton, showContextHelpButton, helpFileName, contextHelpFileName, defaultPrintArea, defaultScaleBy, defaultNumberOfPageColumns, defaultNumberOfPageRows, defaultPrintCaption, defaultCaption, defaultCaptionColor, defaultCaptionLogFont, defaultCaptionPosition, defaultPrintBorder, defaultMarginSize, defaultBorderWidth, defaultBorderColor, defaultPrintCropMarks, defaultPrintPageNumbers, defaultPrintBackground, defaultPrintGrid)
    End Sub

    Public Function loadSaveAsImageDialog(Optional ByVal initialFilename As String = "", Optional ByVal showHelpButton As Boolean = True, Optional ByVal showContextHelpButton As Boolean = True, Optional ByVal helpFileName As String = "tsedialog.chm", Optional ByVal contextHelpFileName As String = "tsedialog.hlp") As String
        Return _Graph.loadSaveAsImageDialog(initialFilename, showHelpButton, showContextHelpButton, helpFileName, contextHelpFileName)
    End Function

    Public Sub loadSystemPrintDialog()
        _Graph.loadSystemPrintDialog()
    End Sub

    Public Function logicalPoint() As TomSawyer.TSPoint
        Return _Graph.logicalPoint()
    End Function

    Public Property mainDisplayGraph() As TomSawyer.TSGraph
        Get
            Return _Graph.mainDisplayGraph
        End Get
        Set(ByVal Value As TomSawyer.TSGraph)
            _Graph.mainDisplayGraph = Value
        End Set
    End Property

    Public Sub makeOpaque(ByRef color As Integer)
        _Graph.makeOpaque(color)
    End Sub

    Public Sub makeTransparent(ByRef color As Integer)
        _Graph.makeTransparent(color)
    End Sub

    Public Function nodeAtPoint(ByVal x As Integer, ByVal y As Integer, ByVal startGraph As TomSawyer.TSGraph, Optional ByVal deep As Boolean = False) As TomSawyer.TSNode
        Return _Graph.nodeAtPoint(x, y, startGraph, deep)
    End Function

    Public ReadOnly Property nothingVariant() As Object
        Get
            Return _Graph.nothingVariant
        End Get
    End Property

    Public Property objectInspector() As TomSawyer.TSObjectInspector
        Get
            Return _Graph.objectInspector
        End Get
        Set(ByVal Value As TomSawyer.TSObjectInspector)
            _Graph.objectInspector = Value
        End Set

    End Property

    Public Property overviewWindow() As TomSawyer.TSOverviewWindow
        Get
            Return _Graph.overviewWindow
        End Get
        Set(ByVal Value As TomSawyer.TSOverviewWindow)
            _Graph.overviewWindow = Value
        End Set
    End Property

    Public Sub printGraph(Optional ByVal documentTitle As String = "", Optional ByVal showPrintDialog As Boolean = True, Optional ByVal showProgressDialog As Boolean = True)
        _Graph.printGraph(documentTitle, showPrintDialog, showProgressDialog)
    End Sub

    Public Sub printPreview(ByVal windowTitle As String, Optional ByVal documentTitle As String = "", Optional ByVal canMoveParent As Boolean = True)
        _Graph.printPreview(windowTitle, documentTitle, canMoveParent)
    End Sub

    Public ReadOnly Property rangeModel() As TomSawyer.TSRangeModel
        Get
            Return _Graph.rangeModel
        End Get
    End Property

    Public Function saveAsBMP(ByVal fileName As String, ByVal logicalGraphRect As TomSawyer.TSRect, Optional ByVal imageWidth As Integer = 0, Optional ByVal imageHeight As Integer = 0, Optional ByVal selectedObjectsOnly As Boolean = False, Optional ByVal biBits As Short = 0, Optional ByVal biCompression As Short = 0) As TomSawyer.TSSaveImageErrorCode
        Return _Graph.saveAsBMP(fileName, logicalGraphRect, imageWidth, imageHeight, selectedObjectsOnly, biBits, biCompression)
    End Function

    Public Function saveAsEMF(ByVal fileName As String, ByVal logicalGraphRect As TomSawyer.TSRect, Optional ByVal imageWidth As Integer = 0, Optional ByVal imageHeight As Integer = 0, Optional ByVal selectedObjectsOnly As Boolean = False, Optional ByVal transparent As Boolean = True, Optional ByVal emfDescription As String = "") As TomSawyer.TSSaveImageErrorCode
        Return _Graph.saveAsEMF(fileName, logicalGraphRect, imageWidth, imageHeight, selectedObjectsOnly, transparent, emfDescription)
    End Function

    Public Function saveAsJPG(ByVal fileName As String, ByVal logicalGraphRect As TomSawyer.TSRect, Optional ByVal imageWidth As Integer = 0, Optional ByVal imageHeight As Integer = 0, Optional ByVal selectedObjectsOnly As Boolean = False, Optional ByVal qualityPercent As Short = 100) As TomSawyer.TSSaveImageErrorCode
        Return _Graph.saveAsJPG(fileName, logicalGraphRect, imageWidth, imageHeight, selectedObjectsOnly, qualityPercent)
    End Function

    Public Function saveAsJPGWithHTML(ByVal fileName As String, ByVal logicalGraphRect As TomSawyer.TSRect, Optional ByVal imageWidth As Integer = 0, Optional ByVal imageHeight As Integer = 0, Optional ByVal selectedObjectsOnly As Boolean = False, Optional ByVal qualityPercent As Short = 100, Optional ByVal imageAttributes As String = "border=0", Optional ByVal mapAttributes As String = "", Optional ByVal areaAttributes As String = "target=_blank", Optional ByVal addHTTP As Boolean = True) As String
        Return _Graph.saveAsJPGWithHTML(fileName, logicalGraphRect, imageWidth, imageHeight, selectedObjectsOnly, qualityPercent, imageAttributes, mapAttributes, areaAttributes, addHTTP)
    End Function
    Public Sub scrollBy(ByVal dx As Double, ByVal dy As Double)
        _Graph.scrollBy(dx, dy)
    End Sub

    Public ReadOnly Property selectedGraph() As TomSawyer.TSGraph
        Get
            Return _Graph.selectedGraph
        End Get
    End Property

    Public Sub sendMouseEvent(ByVal eventType As TomSawyer.TSMouseEventType)
        _Graph.sendMouseEvent(eventType)
    End Sub

    Public Sub setAlternateQuickKey(ByVal action As TomSawyer.TSQuickKeyAction, ByVal key As Integer, ByVal modKeys As TomSawyer.TSModKey)
        _Graph.setAlternateQuickKey(action, key, modKeys)
    End Sub

    Public Sub setAppName(ByVal appName As String)
        _Graph.setAppName(appName)
    End Sub

    Public Sub setQuickKey(ByVal action As TomSawyer.TSQuickKeyAction, ByVal key As Integer, ByVal modKeys As TomSawyer.TSModKey)
        _Graph.setQuickKey(action, key, modKeys)
    End Sub
    Public Sub setRedraw(ByVal redraw As Boolean)
        _Graph.setRedraw(redraw)
    End Sub
    Public Sub setToolTipBkColor(ByVal backgroundColor As Integer)
        _Graph.setToolTipBkColor(backgroundColor)
    End Sub

    Public Sub setToolTipInitialDelayTime(ByVal milliseconds As Integer)
        _Graph.setToolTipInitialDelayTime(milliseconds)
    End Sub
    Public Sub setToolTipMargins(ByVal left As Integer, ByVal top As Integer, ByVal right As Integer, ByVal bottom As Integer)
        _Graph.setToolTipMargins(left, top, right, bottom)
    End Sub


    Public Sub setToolTipMaxWidth(ByVal maxWidth As Integer)
        _Graph.setToolTipMaxWidth(maxWidth)
    End Sub
    Public Sub setToolTipTextColor(ByVal textColor As Integer)
        _Graph.setToolTipTextColor(textColor)
    End Sub
    Public Property toolManager() As TomSawyer.TSToolManager
        Get
            Return _Graph.toolManager
        End Get
        Set(ByVal Value As TomSawyer.TSToolManager)
            _Graph.toolManager = Value
        End Set
    End Property
    Public ReadOnly Property toolTipControl() As Integer
        Get
            Return _Graph.toolTipControl
        End Get
    End Property
    Public ReadOnly Property transform() As TomSawyer.TSTransform
        Get
            Return _Graph.transform
        End Get
    End Property
    Public WriteOnly Property updateImmediatelyOnScroll() As Boolean
        Set(ByVal Value As Boolean)
            _Graph.updateImmediatelyOnScroll = Value
        End Set
    End Property
    Public Sub updateScrollRanges(Optional ByVal fitRangeToGraph As Boolean = True)
        _Graph.updateScrollRanges(fitRangeToGraph)
    End Sub
    ''' <summary>
    ''' Public overload taking a zoom level; the private rectangle overload of Zoom above is the one
    ''' the framing code uses.
    ''' </summary>
    Public Sub Zoom(ByVal zoomLevel As Double)
        _Graph.zoom(zoomLevel)
    End Sub
    Public Function zoomLevel() As Double
        Return _Graph.zoomLevel()
    End Function
    Public Sub zoomToRect(ByVal rect As TomSawyer.TSRect)
        _Graph.zoomToRect(rect)
    End Sub
    Public Sub CtlInvalidate(Optional ByVal immediateUpdate As Boolean = False)
        _Graph.Ctlinvalidate(immediateUpdate)
    End Sub

    ''' <summary>
    ''' Maps a double-click on a node or a node label to the owning node and raises
    ''' DoubleClickOnObject with its component key. Clicks on anything else raise the event with no
    ''' key and no node.
    ''' </summary>
    Private Sub _Graph_doubleClickOnObject(ByVal sender As Object, ByVal e As ObriTix._DTSGraphEditorEvents_doubleClickOnObjectEvent) Handles _Graph.doubleClickOnObject
        Dim cvi As CVNodeInfo
        Dim node As TomSawyer.TSNode

        If e.graphObject.isNode Then
            node = e.graphObject
        ElseIf e.graphObject.isNodeLabel Then
            node = CType(e.graphObject, TomSawyer.TSNodeLabel).ownerNode

        End If

        If Not node Is Nothing Then
            cvi = node.userObject
            RaiseEvent DoubleClickOnObject(Me, New CVGraphMouseEventArgs(MouseButtons.Left, cvi.Key, node))
        Else
            RaiseEvent DoubleClickOnObject(Me, New CVGraphMouseEventArgs(MouseButtons.Left, Nothing, Nothing))
        End If


    End Sub

    ''' <summary>
    ''' The four mouse handlers below follow the same pattern: a node label resolves to its owner
    ''' node, and the key comes from the node's info. The right and left buttons are reported
    ''' through the same MouseDown and MouseUp events.
    ''' </summary>
    Private Sub _Graph_rightMouseDownOnObject(ByVal sender As Object, ByVal e As ObriTix._DTSGraphEditorEvents_rightMouseDownOnObjectEvent) Handles _Graph.rightMouseDownOnObject
        Dim cvi As CVNodeInfo
        Dim node As TomSawyer.TSNode

        If e.graphObject.isNode Then
            node = e.graphObject
        ElseIf e.graphObject.isNodeLabel Then
            node = CType(e.graphObject, TomSawyer.TSNodeLabel).ownerNode

        End If

        If Not node Is Nothing Then
            cvi = node.userObject
            RaiseEvent MouseDownOnObject(Me, New CVGraphMouseEventArgs(MouseButtons.Right, cvi.Key, node))
        Else
            RaiseEvent MouseDownOnObject(Me, New CVGraphMouseEventArgs(MouseButtons.Right, Nothing, Nothing))
        End If

    End Sub

    Private Sub _Graph_rightMouseUpOnObject(ByVal sender As Object, ByVal e As ObriTix._DTSGraphEditorEvents_rightMouseUpOnObjectEvent) Handles _Graph.rightMouseUpOnObject
        Dim cvi As CVNodeInfo
        Dim node As TomSawyer.TSNode

        If e.graphObject.isNode Then
            node = e.graphObject
        ElseIf e.graphObject.isNodeLabel Then
            node = CType(e.graphObject, TomSawyer.TSNodeLabel).ownerNode

        End If

        If Not node Is Nothing Then
            cvi = node.userObject
            RaiseEvent MouseUpOnObject(Me, New CVGraphMouseEventArgs(MouseButtons.Right, cvi.Key, node))
        Else
            RaiseEvent MouseUpOnObject(Me, New CVGraphMouseEventArgs(MouseButtons.Right, Nothing, Nothing))
        End If

    End Sub

    Private Sub _Graph_leftMouseDownOnObject(ByVal sender As Object, ByVal e As ObriTix._DTSGraphEditorEvents_leftMouseDownOnObjectEvent) Handles _Graph.leftMouseDownOnObject
        Dim cvi As CVNodeInfo
        Dim node As TomSawyer.TSNode

        If e.graphObject.isNode Then
            node = e.graphObject
        ElseIf e.graphObject.isNodeLabel Then
            node = CType(e.graphObject, TomSawyer.TSNodeLabel).ownerNode

        End If

        If Not node Is Nothing Then
            cvi = node.userObject
            RaiseEvent MouseDownOnObject(Me, New CVGraphMouseEventArgs(MouseButtons.Left, cvi.Key, node))
        Else
            RaiseEvent MouseDownOnObject(Me, New CVGraphMouseEventArgs(MouseButtons.Left, Nothing, Nothing))
        End If

    End Sub

    Private Sub _Graph_leftMouseUpOnObject(ByVal sender As Object, ByVal e As ObriTix._DTSGraphEditorEvents_leftMouseUpOnObjectEvent) Handles _Graph.leftMouseUpOnObject
        Dim cvi As CVNodeInfo
        Dim node As TomSawyer.TSNode

        If e.graphObject.isNode Then
            node = e.graphObject
        ElseIf e.graphObject.isNodeLabel Then
            node = CType(e.graphObject, TomSawyer.TSNodeLabel).ownerNode

        End If

        If Not node Is Nothing Then
            cvi = node.userObject
            RaiseEvent MouseUpOnObject(Me, New CVGraphMouseEventArgs(MouseButtons.Left, cvi.Key, node))
        Else
            RaiseEvent MouseUpOnObject(Me, New CVGraphMouseEventArgs(MouseButtons.Left, Nothing, Nothing))
        End If

    End Sub

    Private Sub _Graph_MouseMoveEvent(ByVal sender As System.Object, ByVal e As ObriTix._DTSGraphEditorEvents_MouseMoveEvent) Handles _Graph.MouseMoveEvent
        ' Forwards editor mouse moves as this control's MouseMove with no buttons, using the
        ' editor's coordinates.
        MyBase.OnMouseMove(New System.Windows.Forms.MouseEventArgs(MouseButtons.None, 0, e.x, e.y, 0))
    End Sub

    ''' <summary>
    ''' ResumeLayout pairs with the SuspendLayout in preScrollZoom. Only a real change of zoom level
    ''' counts. A user-driven change recomputes the stored percentage and raises ZoomChanged;
    ''' code-driven zooms are filtered out through _bNoCalcZoom.
    ''' </summary>
    Private Sub _Graph_postScrollZoom(ByVal sender As Object, ByVal e As ObriTix._DTSGraphEditorEvents_postScrollZoomEvent) Handles _Graph.postScrollZoom
        Me._Graph.ResumeLayout()
        If Not _bIgnoreZoom AndAlso _Graph.zoomLevel() <> _OldZoomLevel Then
            _OldZoomLevel = _Graph.zoomLevel()
            If Not _bNoCalcZoom Then
                CalcZoomPct()
                RaiseEvent ZoomChanged(Me, EventArgs.Empty)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Detects that the editor was resized since the last scroll or zoom event. The first event
    ''' only records the size. In fit mode the content is re-fitted immediately without animation
    ''' and the event is marked handled. _bIgnoreZoom then blocks further re-fits until SizeChanged
    ''' clears it.
    ''' </summary>
    Private Sub _Graph_preScrollZoom(ByVal sender As Object, ByVal e As ObriTix._DTSGraphEditorEvents_preScrollZoomEvent) Handles _Graph.preScrollZoom
        'Did the resizing of the component cause the zoom value to change
        Me._Graph.SuspendLayout()
        If _OldSize.Width > 0 AndAlso Not _bIgnoreZoom AndAlso Not _OldSize.Equals(Me._Graph.Size) Then
            _bIgnoreZoom = True
            'if the zoom is not manual (_ZoomPct < 0) then
            'recalculate the zoom
            If _ZoomPct < 0 Then
                Dim bSmooth As Boolean

                bSmooth = _bSmooth
                _bSmooth = False
                Me.ZoomToPct()
                'Cancels the event so the parent can be dirtied
                e.handled = True
                _bSmooth = bSmooth
            End If

        End If
        _OldSize = Me._Graph.Size
    End Sub

    Private Sub _Graph_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles _Graph.SizeChanged
        _bIgnoreZoom = False
    End Sub
    ''' <summary>
    ''' A drag of objects can scroll the view; suppressing the percentage recalculation until the
    ''' move ends keeps the stored zoom unchanged.
    ''' </summary>
    Private Sub _Graph_preMoveObjects(ByVal sender As Object, ByVal e As ObriTix._DTSGraphEditorEvents_preMoveObjectsEvent) Handles _Graph.preMoveObjects
        _bNoCalcZoom = True
    End Sub

    Private Sub _Graph_postMoveObjects(ByVal sender As Object, ByVal e As ObriTix._DTSGraphEditorEvents_postMoveObjectsEvent) Handles _Graph.postMoveObjects
        _bNoCalcZoom = False
    End Sub

    Private Sub _Graph_postDeleteObjects(ByVal sender As Object, ByVal e As ObriTix._DTSGraphEditorEvents_postDeleteObjectsEvent) Handles _Graph.postDeleteObjects
    End Sub

    ''' <summary>
    ''' Keeps the control's bookkeeping in step when the user deletes through the editor. A deleted
    ''' node leaves _Nodes, and its edges are removed from the neighbouring nodes' lists. A deleted
    ''' label leaves its owner's label list. A deleted edge leaves the lists of whichever endpoints
    ''' it still has.
    ''' </summary>
    Private Sub _Graph_preDeleteObject(ByVal sender As Object, ByVal e As ObriTix._DTSGraphEditorEvents_preDeleteObjectEvent) Handles _Graph.preDeleteObject
        Dim node As TomSawyer.TSNode
        Dim edge As TomSawyer.TSEdge
        Dim lbl As TomSawyer.TSNodeLabel
        Dim cvi As CVNodeInfo

        If e.graphObject.isNode Then
            node = e.graphObject
            cvi = node.userObject
            _Nodes.Remove(node)
            For Each edge In cvi.InEdges
                CType(CType(edge.sourceNode, TomSawyer.TSNode).userObject, CVNodeInfo).OutEdges.Remove(edge)
            Next
            For Each edge In cvi.OutEdges
                CType(CType(edge.targetNode, TomSawyer.TSNode).userObject, CVNodeInfo).InEdges.Remove(edge)
            Next

        ElseIf e.graphObject.isLabel Then
            lbl = e.graphObject
            node = lbl.ownerNode
            cvi = node.userObject
            cvi.Labels.Remove(lbl)

        ElseIf e.graphObject.isEdge Then
            edge = e.graphObject
            If Not edge.sourceNode Is Nothing Then
                node = edge.sourceNode
                cvi = node.userObject
                cvi.OutEdges.Remove(edge)
            End If
            If Not edge.targetNode Is Nothing Then
                node = edge.targetNode
                cvi = node.userObject
                cvi.InEdges.Remove(edge)
            End If


        End If

    End Sub
End Class
