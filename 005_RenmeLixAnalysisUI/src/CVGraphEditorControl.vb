' Shows the components of an ICVAnalysis as picture nodes and styled edges inside a wrapped
' ObriTix.AxTSGraphEditorControl, and keeps that diagram in step with the analysis. FeatureObject
' asks CVAnalysisGraph.Center for the components near one object. AddObjects turns each of them
' into a node that carries a CVNodeInfo, and LinkObjects joins those nodes with edges.
' RefreshGraph reruns this, plus a layout, whenever the analysis raises a change event. _Nodes and
' _Layers record what is on the canvas, and the zoom, blink, legend, fold and SaveState/LoadState
' helpers work from them. The closing regions forward calls to the editor.
Imports RenmeLix.BasicUI
Imports RenmeLix.Analysis
Imports RenmeLix.Utility
Imports TomSawyer
Imports TSEDefaultExtFactoryLib
Imports stdole

Namespace RenmeLix.AnalysisUI
    ''' <summary>
    ''' Holds the editor as its only child control, docked to fill. Coordinates handled here are the
    ''' editor's logical units. At 100% zoom one screen pixel spans _Inflation of these units, which
    ''' is why node sizes, fonts and edge widths are multiplied by _Inflation and why GetDiagramSize
    ''' divides by it. In logical units y grows upward: every rectangle built here passes the larger
    ''' y as its top.
    ''' </summary>
    Public Class CVGraphEditorControl
        Inherits System.Windows.Forms.Control

        ''' <summary>
        ''' The wrapped editor. It is created in the constructor and disposed in Dispose. The graph
        ''' and factory properties near the end of the class forward to it, so every bare call to
        ''' graph or factory in this class reaches this instance.
        ''' </summary>
        Private _Graph As ObriTix.AxTSGraphEditorControl
        ''' <summary>
        ''' Source of the components being drawn. The Analysis setter wires this object's add,
        ''' change, remove and rename events to the handlers at the end of the class.
        ''' </summary>
        Private _Analysis As ICVAnalysis
        ''' <summary>
        ''' Start rectangle of an animated zoom. BeginZoom captures it from the current page, and
        ''' _ZoomTimer_Tick interpolates from it toward _DestRect.
        ''' </summary>
        Private _InitRect As TSRect
        ''' <summary>
        ''' End rectangle of an animated zoom. The final timer tick zooms to exactly this rectangle,
        ''' so rounding in the intermediate steps does not build up.
        ''' </summary>
        Private _DestRect As TSRect
        ''' <summary>
        ''' Tool most recently chosen through SetCurrentTool. CurrentTool reports it.
        ''' </summary>
        Private _ToolType As ecv_GraphTool
        ''' <summary>
        ''' Number of timer ticks taken so far by the running animated zoom. BeginZoom resets it to
        ''' 0 and each tick adds one.
        ''' </summary>
        Private _iZoomStep As Integer
        ''' <summary>
        ''' Follow depth. SetCurrentTool stores it from the tool data when the Follow tool is
        ''' chosen; until then it stays 1.
        ''' </summary>
        Private _iFollowDepth As Integer = 1
        ''' <summary>
        ''' Number of ticks an animated zoom lasts. With the 10 ms timer this is five ticks: four
        ''' interpolated frames and then the exact destination.
        ''' </summary>
        Private _iZoomSteps As Integer = 5
        Private _iNodeSize As Integer
        ''' <summary>
        ''' Becomes True only at the end of OnCreateControl. While it is False, ZoomToPct does
        ''' nothing, the SuspendUpdate setter does not redraw, and several forwarded setters ignore
        ''' their value. LoadState clears it for the duration of a load and then puts back the old
        ''' value.
        ''' </summary>
        Private _bCreated As Boolean
        ''' <summary>
        ''' Link direction used by the last FeatureObject call. RefreshGraph replays it and
        ''' SaveState writes it out under the name its enum value prints as.
        ''' </summary>
        Private _ZoomRelation As ecv_LinkType
        Private _SelectedNode As TSNode
        ''' <summary>
        ''' While True, CollapseLayer and ExpandLayer skip their redraw. Setting the property back
        ''' to False redraws once, if the control has been created.
        ''' </summary>
        Private _bSuspendUpdate As Boolean
        ''' <summary>
        ''' Component the diagram is centred on. RefreshGraph calls FeatureObject with it again, so
        ''' after any analysis change the view returns to this object's neighbourhood, even if
        ''' ShowObjects was used in between.
        ''' </summary>
        Private _Featured As ICVAnalysisComponent
        ''' <summary>
        ''' Layout used by RefreshGraph when the graph reports the user-defined style. LoadState
        ''' sets it and always replaces slsUserDefined with slsCircular, so RefreshGraph always has
        ''' a real algorithm to run.
        ''' </summary>
        Private _StoredLayoutType As TSLayoutStyle
        ''' <summary>
        ''' Dependency model built from the analysis. Center returns the CVAnalysisNode set that
        ''' FeatureObject draws. Add, Remove and Update keep the model current when the analysis
        ''' changes. MaxDistance and MaxZoom read through to it, so they need an analysis to have
        ''' been set.
        ''' </summary>
        Private _AnalysisGraph As CVAnalysisGraph
        ''' <summary>
        ''' Whether a legend is wanted. The legend itself is built only inside Print and SaveImage
        ''' and torn down again afterwards; on screen this flag only widens the view through
        ''' ExtendView and ExtendRect.
        ''' </summary>
        Private _bShowLegend As Boolean
        ''' <summary>
        ''' While True, the postScrollZoom handler neither recomputes _ZoomPct nor raises
        ''' ZoomChanged. Zooms made by code set it first, so that only user zooming changes the
        ''' stored percentage. Zoom and the final zoom tick clear it again.
        ''' </summary>
        Private _bNoCalcZoom As Boolean
        ''' <summary>
        ''' Legend nodes and labels built by CreateLegendGraph, each carrying a CVLegendNodeInfo
        ''' with its unscaled geometry. Nothing means no legend currently exists.
        ''' </summary>
        Private _Legend As ArrayList
        ''' <summary>
        ''' Fold node that holds the whole legend. SizeLegend anchors it to the top-left corner of
        ''' the page, and DeleteLegendGraph removes it last.
        ''' </summary>
        Private _LegendNode As TSNode
        ''' <summary>
        ''' Set while a layout runs and during an animated zoom started from ZoomToCurrentGraph. It
        ''' is cleared in DoLayout's Finally block and on the final zoom tick.
        ''' </summary>
        Private _bIgnoreMove As Boolean
        ''' <summary>
        ''' Set by preScrollZoom once it has re-fitted the view after a resize, and cleared by the
        ''' editor's SizeChanged event. This keeps the re-fit from reacting to the scroll-zoom
        ''' events that it causes itself.
        ''' </summary>
        Private _bIgnoreZoom As Boolean
        ''' <summary>
        ''' Node that HighlightNode still has to blink once its animated zoom finishes. The final
        ''' zoom tick consumes it and resets it to Nothing.
        ''' </summary>
        Private _HighlightWhenFinished As TSNode
        ''' <summary>
        ''' Category filter passed to CVAnalysisGraph.Center. Nothing or an empty list means no
        ''' filtering.
        ''' </summary>
        Private _categories As ArrayList
        ''' <summary>
        ''' Read only by AddPictureNode. With the value Callback, QueryNodeView is raised for every
        ''' node added afterwards; nodes already on the canvas are not revisited.
        ''' </summary>
        Private _NodeViewMode As ecv_GraphNodeViewMode

        'Node Blink Fields
        Private _ZoomTimer As Timer
        ''' <summary>
        ''' Drives the highlight blink. At 250 ms per tick, the 19 ticks set by HighlightNode last
        ''' about 4.75 seconds.
        ''' </summary>
        Private _BlinkTimer As Timer
        ''' <summary>
        ''' The node's own view, saved while the highlight view is swapped in. A non-Nothing value
        ''' means a blink is in progress, and HighlightNode restores this view before it starts a
        ''' new blink.
        ''' </summary>
        Private _BlinkNodeView As TSNodeView
        ''' <summary>
        ''' Node currently blinking. The tick handler does nothing while this is Nothing.
        ''' </summary>
        Private _BlinkNode As TSNode
        ''' <summary>
        ''' One rounded-rectangle view shared by every blink. HighlightNode creates it on first use
        ''' and the tick handler attaches it and detaches it in turn.
        ''' </summary>
        Private _BlinkHighlightView As TSEShapeView
        Private _OldBorderColor As Integer
        Private _OldBackColor As Integer
        Private _BlinkColor As Integer
        ''' <summary>
        ''' Ticks remaining in the current blink. The count starts at 19, so odd values show the
        ''' highlight and even values show the node's own view, and at 0 the own view stays.
        ''' </summary>
        Private _BlinksLeft As Integer
        ''' <summary>
        ''' Last zoom level seen by postScrollZoom. ZoomChanged is raised only when the editor's
        ''' level differs from it.
        ''' </summary>
        Private _OldZoomLevel As Double
        ''' <summary>
        ''' Editor size recorded at the last preScrollZoom. A width of 0 means no size has been
        ''' recorded yet, so the first event never counts as a resize.
        ''' </summary>
        Private _OldSize As Size

        'Node image fields
        Private _PctAttr As Object
        ''' <summary>
        ''' Picture handles loaded once by LoadNodeImages and shared by every node of the matching
        ''' kind. The Dyn variants serve attributes with a formula and dynamic layers;
        ''' GetPictureView picks between the variants.
        ''' </summary>
        Private _PctDynAttr As Object
        Private _PctInd As Object
        Private _PctAsmp As Object
        Private _PctLayer As Object
        Private _PctDynLayer As Object
        Private _PctAlert As Object
        Private _PctChart As Object

        'list of tom sawyer elements
        Private _Nodes As ArrayList = ArrayList.Synchronized(New ArrayList)
        ''' <summary>
        ''' Maps each collapsed ICVLayer to the fold node that FoldLayer made for it. FindNode
        ''' returns that fold node instead of the layer's own node while an entry exists.
        ''' ClearGraph, FeatureObject and ExpandLayer remove entries.
        ''' </summary>
        Private _Layers As Hashtable = Hashtable.Synchronized(New Hashtable)

        Private _TempFiles As New ArrayList
        ''' <summary>
        ''' Component kinds that FeatureObject may include. FeatureObject turns each set bit into
        ''' ecv_ObjectType bits before calling Center.
        ''' </summary>
        Private _DisplayFlags As ecv_GraphDisplayFlags = ecv_GraphDisplayFlags.AllComponents
        ''' <summary>
        ''' Logical units per screen pixel at 100% zoom. A node of 32 screen pixels becomes 32 × 10
        ''' = 320 units, and a font of 10 becomes size 100.
        ''' </summary>
        Private _Inflation As Double = 10

        'all sizing is done on screen sized metrics
        Private _ZoomPct As Double = -1
        'requested zoom level.  Only matters when the value is greater than 0
        Private _iZoomLevel As Integer = -1
        'shared picture manager

        Private _Pictures As Hashtable = Hashtable.Synchronized(New Hashtable)

        ''' <summary>
        ''' Builds the editor and the two timers and wires the editor's events. None of the timers
        ''' start here; BeginZoom and HighlightNode enable them. Every handler added here is removed
        ''' again in Dispose.
        ''' </summary>
        Public Sub New()
            _Graph = New ObriTix.AxTSGraphEditorControl
            ' The BeginInit and EndInit pair puts the ActiveX wrapper through its initialisation
            ' before any property, such as Dock, is set on it.
            CType(_Graph, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(_Graph, System.ComponentModel.ISupportInitialize).EndInit()
            _Graph.Dock = DockStyle.Fill

            'Configure Timer used to zoom view
            _ZoomTimer = New System.Windows.Forms.Timer()
            ' 10 ms per animation frame. Combined with _iZoomSteps of 5, a smooth zoom reaches its
            ' target after about 50 ms of ticks.
            _ZoomTimer.Interval = 10

            'timer used to blink objects
            _BlinkTimer = New System.Windows.Forms.Timer()
            _BlinkTimer.Interval = 250

            ' The editor becomes the only child control. Dock Fill makes it follow this control's
            ' size, which in turn raises the editor's SizeChanged and scroll-zoom events.
            Controls.Add(_Graph)
            AddHandler _BlinkTimer.Tick, AddressOf _BlinkTimer_Tick
            AddHandler _ZoomTimer.Tick, AddressOf _ZoomTimer_Tick

            'wire up graph events
            AddHandler _Graph.doubleClickOnObject, AddressOf _Graph_doubleClickOnObject
            ' Mouse events from the editor are turned into this control's own events. The handlers
            ' resolve a node label to its owning node and pass along the CVNodeInfo key.
            AddHandler _Graph.rightMouseDownOnObject, AddressOf _Graph_rightMouseDownOnObject
            AddHandler _Graph.rightMouseUpOnObject, AddressOf _Graph_rightMouseUpOnObject
            AddHandler _Graph.leftMouseDownOnObject, AddressOf _Graph_leftMouseDownOnObject
            AddHandler _Graph.leftMouseUpOnObject, AddressOf _Graph_leftMouseUpOnObject
            AddHandler _Graph.MouseMoveEvent, AddressOf _Graph_MouseMoveEvent
            ' The scroll-zoom handlers track zoom changes, keep a fixed zoom percentage across
            ' resizes, and decide when ZoomChanged is raised.
            AddHandler _Graph.postScrollZoom, AddressOf _Graph_postScrollZoom
            AddHandler _Graph.preScrollZoom, AddressOf _Graph_preScrollZoom

            AddHandler _Graph.SizeChanged, AddressOf _Graph_SizeChanged

            ' The move handlers bracket user drags with _bNoCalcZoom, so scrolling during a drag
            ' does not change the stored zoom percentage.
            AddHandler _Graph.preMoveObjects, AddressOf _Graph_preMoveObjects
            AddHandler _Graph.postMoveObjects, AddressOf _Graph_postMoveObjects
            AddHandler _Graph.postDeleteObjects, AddressOf _Graph_postDeleteObjects
            ' Deleting objects in the editor must also remove their edges and labels from the
            ' CVNodeInfo lists, or SaveState and ObjectRemoved would later reach edges that no
            ' longer exist.
            AddHandler _Graph.preDeleteObject, AddressOf _Graph_preDeleteObject

        End Sub
        ''' <summary>
        ''' Registers each license key with the editor and then checks a list of required features.
        ''' The first failing feature shows one message box and ends the check, so a user sees at
        ''' most one warning per control. Called from OnCreateControl before any node image is
        ''' loaded.
        ''' </summary>
        Private Sub InitLicense(ByVal graph As ObriTix.AxTSGraphEditorControl)

            ' The keys are joined with commas so that Split can hand each one to addLicense
            ' separately.
            Dim licenseKeys As String = "TOMSAWYER_LICENSE_KEY_1," & _
                "TOMSAWYER_LICENSE_KEY_2," & _
                "TOMSAWYER_LICENSE_KEY_3," & _
                "TOMSAWYER_LICENSE_KEY_4," & _
                "TOMSAWYER_LICENSE_KEY_5," & _
                "TOMSAWYER_LICENSE_KEY_6," & _
                "TOMSAWYER_LICENSE_KEY_7," & _
                "TOMSAWYER_LICENSE_KEY_8"

            Dim keyArr() As String = Split(licenseKeys, ",")
            For Each key As String In keyArr
                Dim tskey As String = key
                graph.addLicense(tskey)
            Next
            ' Features that the diagram relies on. Each is tested with checkLicense in the order
            ' listed.
            Dim requiredFeatures As New ArrayList
            requiredFeatures.Add(TSLicenseFeature.ActiveXConnectorPorts)
            requiredFeatures.Add(TSLicenseFeature.FlowNodes)
            requiredFeatures.Add(TSLicenseFeature.TreeNodes)
            requiredFeatures.Add(TSLicenseFeature.TreeNodeChildrenShown)
            requiredFeatures.Add(TSLicenseFeature.MiniMapWithZoom)
            requiredFeatures.Add(TSLicenseFeature.SelfConnections)
            requiredFeatures.Add(TSLicenseFeature.TreeNodeRotateOrientation)
            requiredFeatures.Add(TSLicenseFeature.ReadWriteGraphs)
            requiredFeatures.Add(TSLicenseFeature.PolylineShapes)
            requiredFeatures.Add(TSLicenseFeature.ReadWriteGraphs)
            requiredFeatures.Add(TSLicenseFeature.ForceDirectedLayoutScalability1000Nodes)

            'print warning if not ok
            For Each feat As TSLicenseFeature In requiredFeatures

                ' Stops at the first failure; later features are not checked once a message has
                ' been shown.
                If Not graph.checkLicense(feat) Then
                    RenmeLix.BasicUI.MessageBox.Show(Nothing, "There is a problem with the TomSawyer license.  Some or all of the diagram's functionality may not work.", "License Error", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
                    Return
                End If
            Next

        End Sub
        ''' <summary>
        ''' Changing the mode affects only nodes added afterwards, because only AddPictureNode reads
        ''' it.
        ''' </summary>
        Public Property NodeViewMode() As ecv_GraphNodeViewMode
            Get
                Return _NodeViewMode
            End Get
            Set(ByVal Value As ecv_GraphNodeViewMode)
                _NodeViewMode = Value
            End Set
        End Property
        ''' <summary>
        ''' Turning the legend on first widens the view to the left through ExtendView, so there is
        ''' room for the legend beside the diagram, and then stores the flag. Turning it off only
        ''' clears the flag; the view is not narrowed again.
        ''' </summary>
        Public Property ShowLegend() As Boolean
            Get
                Return _bShowLegend
            End Get
            Set(ByVal bShow As Boolean)
                If bShow Then
                    ExtendView()
                End If

                _bShowLegend = bShow
            End Set
        End Property

        ''' <summary>
        ''' A negative value means fit mode, in which zooming fits the diagram; a positive value
        ''' asks for a fixed scale where 100 means one screen pixel per _Inflation units. The setter
        ''' applies the value at once through ZoomToPct, which does nothing until the control has
        ''' been created.
        ''' </summary>
        Public Property ZoomPct() As Double
            Get
                Return _ZoomPct
            End Get
            Set(ByVal Value As Double)
                _ZoomPct = Value
                ZoomToPct()
            End Set
        End Property
        ''' <summary>
        ''' Returns the live synchronized list rather than a copy, so callers see nodes being added
        ''' and removed as it happens.
        ''' </summary>
        Public ReadOnly Property Nodes() As ICollection
            Get
                Return _Nodes
            End Get
        End Property

        ''' <summary>
        ''' Stored only; the new flags take effect at the next FeatureObject or RefreshGraph.
        ''' </summary>
        Public Property DisplayFlags() As ecv_GraphDisplayFlags
            Get
                Return _DisplayFlags
            End Get
            Set(ByVal flags As ecv_GraphDisplayFlags)
                _DisplayFlags = flags
            End Set
        End Property

        ''' <summary>
        ''' The value must be an ArrayList or Nothing, because the setter casts it to ArrayList. The
        ''' list is kept by reference and is read at the next FeatureObject.
        ''' </summary>
        Public Property FilterCategories() As ICollection
            Get
                Return _categories
            End Get
            Set(ByVal Categories As ICollection)
                _categories = CType(Categories, ArrayList)
            End Set
        End Property

#Region "read-only properties"
        ''' <summary>
        ''' Gives direct access to the wrapped editor. Changes made through it bypass the CVNodeInfo
        ''' bookkeeping of this class.
        ''' </summary>
        Public ReadOnly Property GraphEditor() As ObriTix.AxTSGraphEditorControl
            Get
                Return _Graph
            End Get
        End Property

        ''' <summary>
        ''' When True, zooms made by code animate through BeginZoom and _ZoomTimer. The field starts
        ''' True, but LoadState sets it False when a saved state has no Smooth entry.
        ''' </summary>
        Public Property Smooth() As Boolean
            Get
                Return _bSmooth
            End Get
            Set(ByVal bSmooth As Boolean)
                _bSmooth = bSmooth
            End Set
        End Property
        Private _bSmooth As Boolean = True
        Public ReadOnly Property CurrentTool() As ecv_GraphTool
            Get
                Return Me._ToolType
            End Get
        End Property


#End Region
        ''' <summary>
        ''' Selects a tool without tool data. For Follow this stores a depth of 0, because
        ''' Convert.ToInt32(Nothing) returns 0.
        ''' </summary>
        Public Sub SetCurrentTool(ByVal tool As ecv_GraphTool)
            SetCurrentTool(tool, Nothing)
        End Sub
        ''' <summary>
        ''' Installs a fresh root tool, created by its factory class name, for each tool kind. None
        ''' and Follow both install the plain TSTool; Follow also keeps the depth from toolData. A
        ''' value outside the listed cases changes _ToolType but leaves the editor's tool as it was.
        ''' </summary>
        Public Sub SetCurrentTool(ByVal tool As ecv_GraphTool, ByVal toolData As Object)

            Me._ToolType = tool
            Select Case _ToolType

                Case ecv_GraphTool.None
                    _Graph.toolManager.rootTool = _Graph.factory.newTool("TSTool")
                Case ecv_GraphTool.Follow
                    _Graph.toolManager.rootTool = _Graph.factory.newTool("TSTool")
                    Me._iFollowDepth = Convert.ToInt32(toolData)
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
        ''' Setting the property to False redraws straight away if the control already exists.
        ''' ZoomToPct uses this pair to batch its changes into one redraw.
        ''' </summary>
        Public Property SuspendUpdate() As Boolean
            Get
                Return _bSuspendUpdate
            End Get
            Set(ByVal bSuspend As Boolean)
                _bSuspendUpdate = bSuspend
                If Not _bSuspendUpdate AndAlso _bCreated Then RedrawWindow()
            End Set
        End Property

        ''' <summary>
        ''' Depth passed to the last FeatureObject call, after values above 100000 were raised to
        ''' Integer.MaxValue. It is -1 until something sets it, and LoadState restores it from the
        ''' saved MaxDistance.
        ''' </summary>
        Public ReadOnly Property ZoomDepth() As Integer
            Get
                Return _iZoomLevel
            End Get
        End Property
        ''' <summary>
        ''' Reads through to the analysis graph, so it needs an analysis to have been set first;
        ''' SaveState calls it.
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
        ''' <summary>
        ''' Current page rectangle in logical units, top equal to yPageMax, with each bound
        ''' truncated to Integer.
        ''' </summary>
        Public ReadOnly Property VisibleExtent() As TSRect
            Get
                Return GetCurrentRect()
            End Get
        End Property
        ''' <summary>
        ''' Events of any previous analysis are unhooked first. Setting Nothing then clears the
        ''' analysis reference only. Any other value gets a new
        ''' CVAnalysisGraph, and its add, change, remove and rename events are wired to keep the
        ''' diagram in step.
        ''' </summary>
        Public Property Analysis() As ICVAnalysis
            Get
                Return _Analysis
            End Get
            Set(ByVal Value As ICVAnalysis)
                If Not _Analysis Is Nothing Then
                    RemoveHandler _Analysis.ComponentAdded, AddressOf _Analysis_ComponentAdded
                    RemoveHandler _Analysis.ComponentChanged, AddressOf _Analysis_ComponentChanged
                    RemoveHandler _Analysis.ComponentRemoved, AddressOf _Analysis_ComponentRemoved
                    RemoveHandler _Analysis.ComponentRenamed, AddressOf _Analysis_ComponentRenamed
                End If
                If Value Is Nothing Then
                    _Analysis = Nothing
                    Return
                End If
                _Analysis = Value
                ' A new dependency model is built for each analysis. OnCreateControl builds one
                ' again if an analysis was set before the control existed.
                _AnalysisGraph = New CVAnalysisGraph(Value)
                If Not _Analysis Is Nothing Then
                    AddHandler _Analysis.ComponentAdded, New ComponentAddedEventHandler(AddressOf _Analysis_ComponentAdded)
                    AddHandler _Analysis.ComponentChanged, New ComponentChangedEventHandler(AddressOf _Analysis_ComponentChanged)
                    AddHandler _Analysis.ComponentRemoved, New ComponentRemovedEventHandler(AddressOf _Analysis_ComponentRemoved)
                    AddHandler _Analysis.ComponentRenamed, New ComponentRenamedEventHandler(AddressOf _Analysis_ComponentRenamed)
                End If
            End Set
        End Property

#Region "Events"
        ''' <summary>
        ''' Each of these mouse events carries the button, the CVNodeInfo key and the node. Key and
        ''' node are Nothing when the click hit neither a node nor a node label, for example an edge
        ''' or empty space.
        ''' </summary>
        Public Event MouseDownOnObject(ByVal sender As Object, ByVal e As CVGraphMouseEventArgs)
        Public Event MouseUpOnObject(ByVal sender As Object, ByVal e As CVGraphMouseEventArgs)
        Public Event DoubleClickOnObject(ByVal sender As Object, ByVal e As CVGraphMouseEventArgs)
        ''' <summary>
        ''' Raised only from postScrollZoom, when the editor's zoom level really changed and the
        ''' zoom was not made by code (_bNoCalcZoom False). _ZoomPct has already been recomputed by
        ''' then.
        ''' </summary>
        Public Event ZoomChanged(ByVal sender As Object, ByVal e As EventArgs)
        ''' <summary>
        ''' Raised after a new node's picture view is attached but before the node is resized and
        ''' listed, so a handler can replace the view or change the node.
        ''' </summary>
        Public Event QueryNodeView(ByVal sender As Object, ByVal e As CVGraphNodeEventArgs)
        Protected Overridable Sub OnQueryNodeView(ByVal e As CVGraphNodeEventArgs)
            RaiseEvent QueryNodeView(Me, e)
        End Sub

#End Region

        ''' <summary>
        ''' Teardown order: the timers stop first so that no tick reaches a disposed editor;
        ''' ClearGraph empties the topology while the editor still exists; then the editor's and the
        ''' analysis's handlers are removed and the editor is disposed. All of this runs whatever
        ''' the value of disposing.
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
            ' Must come before _Graph.Dispose, because emptying the topology goes through the
            ' editor's graph property. IsDisposed is still False at this point.
            ClearGraph()

            If Not _Graph Is Nothing Then
                RemoveHandler _Graph.doubleClickOnObject, AddressOf _Graph_doubleClickOnObject
                RemoveHandler _Graph.rightMouseDownOnObject, AddressOf _Graph_rightMouseDownOnObject
                RemoveHandler _Graph.rightMouseUpOnObject, AddressOf _Graph_rightMouseUpOnObject
                RemoveHandler _Graph.leftMouseDownOnObject, AddressOf _Graph_leftMouseDownOnObject
                RemoveHandler _Graph.leftMouseUpOnObject, AddressOf _Graph_leftMouseUpOnObject
                RemoveHandler _Graph.MouseMoveEvent, AddressOf _Graph_MouseMoveEvent
                RemoveHandler _Graph.postScrollZoom, AddressOf _Graph_postScrollZoom
                RemoveHandler _Graph.preScrollZoom, AddressOf _Graph_preScrollZoom

                RemoveHandler _Graph.SizeChanged, AddressOf _Graph_SizeChanged

                RemoveHandler _Graph.preMoveObjects, AddressOf _Graph_preMoveObjects
                RemoveHandler _Graph.postMoveObjects, AddressOf _Graph_postMoveObjects
                RemoveHandler _Graph.postDeleteObjects, AddressOf _Graph_postDeleteObjects
                RemoveHandler _Graph.preDeleteObject, AddressOf _Graph_preDeleteObject
                _Graph.Dispose()
            End If

            If Not _Analysis Is Nothing Then
                RemoveHandler _Analysis.ComponentAdded, AddressOf _Analysis_ComponentAdded
                RemoveHandler _Analysis.ComponentChanged, AddressOf _Analysis_ComponentChanged
                RemoveHandler _Analysis.ComponentRemoved, AddressOf _Analysis_ComponentRemoved
                RemoveHandler _Analysis.ComponentRenamed, AddressOf _Analysis_ComponentRenamed
                _Analysis = Nothing
            End If

            ' Drops the references to nodes and the legend so they no longer point into the
            ' disposed editor.
            _Nodes.Clear()
            _LegendNode = Nothing
            _Legend = Nothing
            Me.Controls.Remove(_Graph)

            MyBase.Dispose(disposing)
        End Sub


        ''' <summary>
        ''' First-time setup once the window exists: licensing, node pictures, and a base graph with
        ''' user-defined layout. _bCreated is set last, so ZoomToPct and the guarded setters stay
        ''' inactive until the editor is ready.
        ''' </summary>
        Protected Overrides Sub OnCreateControl()
            MyBase.OnCreateControl()

            InitLicense(_Graph)

            LoadNodeImages()

            ' Rebuilds the dependency model when an analysis was assigned before the control was
            ' created.
            If Not (Me.Analysis Is Nothing) Then
                _AnalysisGraph = New CVAnalysisGraph(Me.Analysis)
            End If

            ' The user-defined style means no automatic layout runs until DoLayout picks one.
            _Graph.graphManager.addGraph(TSLayoutStyle.slsUserDefined, False)
            _Graph.setRedraw(True)
            ' Allows node labels to overlap fully (1000 per mil). Without it the editor could move
            ' the large labels away from their nodes.
            graph.tailor.allowedLabelOverlapPerMil = CType(1000, Short)

            _bCreated = True
        End Sub

        ''' <summary>
        ''' Invalidates the editor with immediate update before the base refresh repaints this
        ''' control.
        ''' </summary>
        Public Overrides Sub Refresh()
            RedrawWindow()
            MyBase.Refresh()
        End Sub

        Protected Overloads Overrides Sub Finalize()
            ReleaseNodeImages()
            MyBase.Finalize()
        End Sub


        ''' <summary>
        ''' Same as the two-argument overload with fold nodes honoured, so a collapsed layer
        ''' resolves to its fold node.
        ''' </summary>
        Public Function FindNode(ByVal obj As ICVAnalysisComponent) As TSNode
            Return FindNode(obj, False)
        End Function
        ''' <summary>
        ''' Resolves a component to its node. A collapsed layer returns its fold node unless
        ''' bIgnoreFoldNodes is True. Otherwise the first node in _Nodes whose CVNodeInfo.Key is the
        ''' same object (reference comparison) is returned, and Nothing when there is none. obj must
        ''' not be Nothing, because its ComponentType is read first.
        ''' </summary>
        Public Function FindNode(ByVal obj As ICVAnalysisComponent, ByVal bIgnoreFoldNodes As Boolean) As TSNode
            If obj.ComponentType = ecv_ComponentType.Layer AndAlso Me._Layers(obj) IsNot Nothing AndAlso Not bIgnoreFoldNodes Then Return CType(Me._Layers(obj), TSNode)

            ' Linear scan over _Nodes, so each lookup costs time in proportion to the node count;
            ' LinkObjects runs this twice per edge.
            For Each nd As TSNode In _Nodes
                If TypeOf nd.userObject Is CVNodeInfo AndAlso DirectCast(nd.userObject, CVNodeInfo).Key Is obj Then Return nd
            Next

            Return Nothing
        End Function
        ''' <summary>
        ''' Dispatches on ComponentType to the typed Add method. Nothing in, or an unlisted type,
        ''' gives Nothing. There is no duplicate check: a second call for the same component adds a
        ''' second node, and FindNode then returns whichever node comes first in _Nodes.
        ''' </summary>
        Public Function AddNode(ByVal obj As ICVAnalysisComponent) As TSNode
            If obj Is Nothing Then Return Nothing

            If obj.ComponentType() = ecv_ComponentType.Alert Then Return AddAlertNode(CType(obj, ICVAlert))
            If obj.ComponentType() = ecv_ComponentType.Assumption Then Return AddAssumptionNode(CType(obj, ICVAssumption))
            If obj.ComponentType() = ecv_ComponentType.Attribute Then Return AddAttributeNode(CType(obj, ICVAttribute))
            If obj.ComponentType() = ecv_ComponentType.Chart Then Return AddChartNode(CType(obj, ICVChart))
            If obj.ComponentType() = ecv_ComponentType.Indicator Then Return AddIndicatorNode(CType(obj, ICVIndicator))
            If obj.ComponentType = ecv_ComponentType.Layer Then Return AddLayerNode(CType(obj, ICVLayer))
            Return Nothing

        End Function
        ''' <summary>
        ''' A layer node is an ordinary 320 × 320 picture node with one name label. It becomes a
        ''' large fold node only through CollapseLayer.
        ''' </summary>
        Public Function AddLayerNode(ByVal layer As ICVLayer) As TSNode
            Dim node As TSNode = Nothing


            node = AddPictureNode(layer)
            SetNodeInfo(node, layer)
            Return node
        End Function


        ''' <summary>
        ''' Covers only attributes, assumptions and indicators; any other element returns Nothing
        ''' without adding anything.
        ''' </summary>
        Public Function AddElementNode(ByVal elem As ICVElement) As TSNode
            Dim node As TSNode = Nothing
            If CType(elem, ICVAnalysisComponent).ComponentType = ecv_ComponentType.Attribute Then
                node = AddAttributeNode(CType(elem, ICVAttribute))
            ElseIf CType(elem, ICVAnalysisComponent).ComponentType = ecv_ComponentType.Assumption Then
                node = AddAssumptionNode(CType(elem, ICVAssumption))
            ElseIf CType(elem, ICVAnalysisComponent).ComponentType = ecv_ComponentType.Indicator Then
                node = AddIndicatorNode(CType(elem, ICVIndicator))
            End If

            Return node
        End Function
        ''' <summary>
        ''' Attribute nodes use the dynamic picture when the attribute has a formula. SetNodeInfo
        ''' gives them the layer name as a possible second label.
        ''' </summary>
        Public Function AddAttributeNode(ByVal attr As ICVAttribute) As TSNode
            Dim node As TSNode = Nothing

            node = AddPictureNode(attr)
            SetNodeInfo(node, attr)
            Return node
        End Function

        ''' <summary>
        ''' Indicator node: standard picture, one name label, and a tooltip that always lists the
        ''' formula.
        ''' </summary>
        Public Function AddIndicatorNode(ByVal ind As ICVIndicator) As TSNode
            Dim node As TSNode = Nothing

            node = AddPictureNode(ind)
            SetNodeInfo(node, ind)
            Return node
        End Function
        ''' <summary>
        ''' Assumption node: standard picture, one name label, and a tooltip that shows the
        ''' category.
        ''' </summary>
        Public Function AddAssumptionNode(ByVal asmp As ICVAssumption) As TSNode
            Dim node As TSNode = Nothing

            node = AddPictureNode(asmp)
            SetNodeInfo(node, asmp)
            Return node
        End Function

        ''' <summary>
        ''' Chart node: standard picture and one name label. Its incoming edges get the chart item
        ''' colours in LinkNodes.
        ''' </summary>
        Public Function AddChartNode(ByVal chart As ICVChart) As TSNode
            Dim node As TSNode = Nothing

            node = AddPictureNode(chart)
            SetNodeInfo(node, chart)
            Return node
        End Function
        ''' <summary>
        ''' Alert node: standard picture and one name label, with the condition string in its
        ''' tooltip.
        ''' </summary>
        Public Function AddAlertNode(ByVal alert As ICVAlert) As TSNode
            Dim node As TSNode = Nothing

            node = AddPictureNode(alert)
            SetNodeInfo(node, alert)
            Return node
        End Function

        ''' <summary>
        ''' Folds a layer node and the nodes of its attributes into one new fold node. The original
        ''' label positions are saved as Point values in each label's userObject, because SaveState
        ''' writes those values for labels whose live position reads 0,0. The edges of the absorbed
        ''' attributes are copied into the fold node's own CVNodeInfo. The fold node is registered
        ''' in _Layers and _Nodes, drawn with the layer picture at twice the normal size, and given
        ''' labels 1.5 times the normal font size.
        ''' </summary>
        Private Function FoldLayer(ByVal layer As ICVLayer) As TSNode
            Dim node As TSNode = Nothing
            Dim layerNode As TSNode = Nothing
            Dim layerFold As TSNode = Nothing
            Dim nodeList As TSDList = Nothing
            Dim layerInfo As CVNodeInfo = Nothing
            Dim attrInfo As CVNodeInfo = Nothing
            Dim oldFont As StdFont = Nothing

            nodeList = factory.newNodeList
            ' Requires that _Layers has no entry for this layer yet, otherwise FindNode would
            ' return the old fold node. It also requires the layer to be on the diagram, because
            ' layerNode.userObject is read at once.
            layerNode = FindNode(CType(layer, ICVAnalysisComponent))
            layerInfo = DirectCast(layerNode.userObject, CVNodeInfo)

            'information about which nodes the layer absorbed needs to be added to the new node
            'store where all of the labels are from the original layer
            'set all the initial values
            layerInfo.Collapsed = True
            For Each lbl As TSNodeLabel In layerInfo.Labels
                lbl.userObject = New Point(lbl.x, lbl.y)
            Next

            ' From here on layerInfo is a new info object for the fold node, separate from the
            ' info of the layer node it absorbs.
            layerInfo = New CVNodeInfo(layer)
            'set the collapse flag on the node that is going to be folded
            'that will allow changes to it to be saved
            nodeList.append(layerNode, True)

            ' Attributes of the layer that are not on the diagram are left out of the fold.
            For Each child As ICVAttribute In layer.Attributes
                node = FindNode(CType(child, ICVAnalysisComponent))
                If Not node Is Nothing Then
                    nodeList.append(node, True)
                    attrInfo = DirectCast(node.userObject, CVNodeInfo)
                    ' Hidden marks the attribute as absorbed; ExpandLayer clears the flag and
                    ' makes the node visible again.
                    attrInfo.Hidden = True

                    With attrInfo
                        ' Only the attributes' edges are gathered here; the layer node's own edges
                        ' are not copied into the fold info.
                        For Each ed As TSEdge In .OutEdges
                            layerInfo.OutEdges.Add(ed)
                        Next
                        For Each ed As TSEdge In .InEdges
                            layerInfo.InEdges.Add(ed)
                        Next

                        'also store the label positions
                        For Each lbl As TSNodeLabel In .Labels
                            lbl.userObject = New Point(lbl.x, lbl.y)
                        Next
                    End With
                End If
            Next
            ' The returned fold node stands for every node in nodeList.
            layerFold = graph.fold(nodeList, False, Nothing, Nothing, True)
            _Layers(layer) = layerFold
            Dim pict As TSEPictureView = Nothing
            pict = GetPictureView(ecv_ComponentType.Layer, layer.IsDynamic)

            'mark the layerInfo Object as appropriate
            layerFold.userObject = layerInfo
            layerInfo.FoldNode = True
            'attach the new pic
            layerFold.attachView(pict, True)
            ' 64 × 10 = 640 logical units square, twice the 320 of an ordinary node.
            layerFold.resize(CType(64 * _Inflation, Integer), CType(64 * _Inflation, Integer), False)

            ' userObject is already set, so SetNodeInfo only updates Key and, with no labels yet,
            ' adds the single name label a layer gets.
            SetNodeInfo(layerFold, layer)

            ' Enlarges each fold label's font by 1.5; the label SetNodeInfo just created at size
            ' 100 becomes 150. Each label is then laid out again.
            For Each lbl As TSNodeLabel In layerFold.labelList
                oldFont = lbl.view.nameFont
                oldFont.Size = oldFont.Size * CType(1.5, Decimal)
                lbl.view.setNameFont(oldFont, factory)
                layerFold.layoutLabel(lbl, TSLabelLayoutQuality.lqBestQuality, 1000)
            Next

            ' Listed in _Nodes so the envelope, node sizing and SaveState see it. ExpandLayer
            ' removes it again.
            _Nodes.Add(layerFold)
            Return layerFold

        End Function

        ''' <summary>
        ''' The first call for a layer creates its fold node. Later calls ask the existing fold node
        ''' to collapse and return what that call returns. Redraws unless updates are suspended.
        ''' </summary>
        Public Function CollapseLayer(ByVal layer As ICVLayer) As Boolean
            Dim node As TSNode = Nothing


            node = CType(_Layers(layer), TSNode)
            If node Is Nothing Then
                node = FoldLayer(layer)
                If Not _bSuspendUpdate Then RedrawWindow()
                Return True
            End If

            If node.collapse() Then
                If Not _bSuspendUpdate Then RedrawWindow()
                Return True
            End If

            Return False
        End Function

        ''' <summary>
        ''' Returns True at once when the layer has no fold node. Otherwise it clears the collapsed
        ''' and hidden flags, makes the attribute nodes visible, drops the fold node from _Nodes,
        ''' unfolds it, and forgets it in _Layers.
        ''' </summary>
        Public Function ExpandLayer(ByVal layer As ICVLayer) As Boolean
            Dim node As TSNode = Nothing


            node = CType(_Layers(layer), TSNode)
            If node Is Nothing Then Return True

            Dim layerNode As TSNode = Nothing
            Dim attrNode As TSNode = Nothing
            Dim layerInfo As CVNodeInfo = Nothing
            Dim attrInfo As CVNodeInfo = Nothing

            ' bIgnoreFoldNodes makes FindNode skip _Layers and scan _Nodes. The fold node shares
            ' the layer key, but FoldLayer appends it after the original layer node, so the scan
            ' reaches the original node first.
            layerNode = FindNode(CType(layer, ICVAnalysisComponent), True)
            layerInfo = DirectCast(layerNode.userObject, CVNodeInfo)
            layerInfo.Collapsed = False
            For Each attribute As ICVAttribute In layer.Attributes
                ' Attributes are never folded themselves, so the plain lookup returns their own
                ' nodes.
                attrNode = FindNode(CType(attribute, ICVAnalysisComponent))
                If Not attrNode Is Nothing Then
                    attrInfo = DirectCast(attrNode.userObject, CVNodeInfo)
                    attrInfo.Hidden = False
                    attrNode.visible = True
                End If
            Next

            ' The fold node leaves _Nodes before it is unfolded, so nothing that walks _Nodes
            ' afterwards meets it.
            _Nodes.Remove(node)
            graph.unfold(node, Nothing, Nothing, True)
            _Layers.Remove(layer)

            If Not _bSuspendUpdate Then RedrawWindow()
            Return True

        End Function
        ''' <summary>
        ''' Builds the label texts and tooltip for a component and brings the node's labels in line
        ''' with them. Existing labels are renamed in place. A first label is created when there is
        ''' none. A second label is added only when exactly one label already exists and there is a
        ''' second text. A second label is removed when two exist and there is no second text. Only
        ''' attributes have a second text, namely their layer's name.
        ''' </summary>
        Private Sub SetNodeInfo(ByVal node As TSNode, ByVal key As ICVAnalysisComponent)
            Dim lname As String = Nothing, lname2 As String = Nothing
            Dim tooltip As String = Nothing
            Dim info As CVNodeInfo = Nothing
            Dim lcount As Integer = 0
            Dim ofont As StdFont
            Dim lbl As TSNodeLabel

            lname = ""
            lname2 = ""
            tooltip = ""


            ' The TypeOf tests run in a fixed order and the first match wins, so an object that
            ' implements several of these interfaces is labelled as the first one listed.
            If TypeOf key Is ICVAlert Then
                Dim alert As ICVAlert = CType(key, ICVAlert)
                lname = alert.Name
                tooltip = "Alert" & Environment.NewLine & "Name: " & alert.Name & Environment.NewLine & "Conditions: " & alert.ConditionString


            ElseIf TypeOf key Is ICVAssumption Then
                Dim asmp As ICVAssumption = CType(key, ICVAssumption)
                lname = asmp.Name
                tooltip = "Assumption" & Environment.NewLine & "Name: " & asmp.Name & Environment.NewLine & "Category: " & asmp.Category
            ElseIf TypeOf key Is ICVAttribute Then
                Dim attr As ICVAttribute = CType(key, ICVAttribute)
                lname = attr.Name
                lname2 = attr.Layer.Name
                tooltip = "Attribute" & Environment.NewLine & "Name: " & attr.Name _
                    & Environment.NewLine & "Layer: " & attr.Layer.Name _
                    & Environment.NewLine & "Category: " & attr.Category
                ' The formula line appears only when the formula is not blank. Tabs become four
                ' spaces, for example a tab-indented line gets a four-space indent.
                If attr.FormulaString.Trim <> "" Then
                    tooltip &= Environment.NewLine & "Formula:" & Environment.NewLine & attr.FormulaString.Replace(vbTab, "    ")
                End If
            ElseIf TypeOf key Is ICVIndicator Then
                Dim ind As ICVIndicator = CType(key, ICVIndicator)
                lname = ind.Name
                ' Unlike attributes, indicators always list a formula line, even when it is empty.
                tooltip = "Indicator" & Environment.NewLine & "Name: " & ind.Name _
                          & Environment.NewLine & "Category: " & ind.Category _
                          & Environment.NewLine & "Formula:" & Environment.NewLine & ind.FormulaString.Replace(vbTab, "    ")
            ElseIf TypeOf key Is ICVLayer Then
                Dim layer As ICVLayer = CType(key, ICVLayer)
                lname = layer.Name
                tooltip = "Layer" & Environment.NewLine & "Name: " & layer.Name _
                        & Environment.NewLine & "Source: " & layer.SourcePath
            ElseIf TypeOf key Is ICVChart Then
                Dim chart As ICVChart = CType(key, ICVChart)
                lname = chart.Name
                tooltip = "Chart" & Environment.NewLine & "Name: " & chart.Name
            End If

            node.toolTipText = tooltip

            ' A node without info gets a new CVNodeInfo. One that has info keeps it, with its
            ' labels and edges, and only its Key changes.
            If node.userObject Is Nothing Then
                node.userObject = New CVNodeInfo(key)
                info = DirectCast(node.userObject, CVNodeInfo)
            Else
                info = DirectCast(node.userObject, CVNodeInfo)
                info.Key = key
            End If
            'rename existing labels, create labels if they aren't already created
            For Each lbl In info.Labels
                If lcount = 0 Then
                    lbl.name = lname
                ElseIf lcount = 1 Then
                    lbl.name = lname2
                End If
                lcount += 1
            Next

            ' A fresh node gets a bold primary label at font size 10 × _Inflation = 100, placed in
            ' the north region.
            If lcount = 0 Then
                'add primary label
                lbl = CType(node.addLabel(lname), TSNodeLabel)
                ofont = lbl.view.nameFont
                ofont.Size = Convert.ToDecimal(10 * _Inflation)
                ofont.Bold = True

                lbl.view.setNameFont(ofont, factory)
                lbl.toolTipText = tooltip
                lbl.region = TSLabelRegion.lrNorth
                lbl.orientation = TSLabelOrientation.loFollowEdge
                info.AddLabel(lbl)
            End If

            ' On a fresh attribute node this branch does not fire in the same call, because lcount
            ' stays 0 after the primary label is added. The layer label appears at the next
            ' SetNodeInfo call for that node, for example through ReLabelNode.
            If lcount = 1 AndAlso lname2 <> "" Then
                lbl = CType(node.addLabel(lname2), TSNodeLabel)
                ofont = CType(lbl.view.nameFont, StdFont)
                ofont.Size = Convert.ToDecimal(10 * _Inflation)
                ofont.Bold = True
                lbl.view.setNameFont(ofont, factory)
                lbl.toolTipText = tooltip
                lbl.region = TSLabelRegion.lrNorth
                lbl.orientation = TSLabelOrientation.loFollowEdge
                info.AddLabel(lbl)
            End If
            ' A node that has two labels but no longer has a second text loses the second label,
            ' both on the canvas and in info.Labels.
            If lcount = 2 AndAlso lname2 = "" Then
                lbl = CType(info.Labels(1), TSNodeLabel)
                node.removeLabel(lbl)
                info.Labels.RemoveAt(1)
            End If

        End Sub

        ''' <summary>
        ''' Creates a node that carries a CVNodeInfo for obj and the picture for its type. Info and
        ''' view are attached before QueryNodeView, so handlers can read both. The node is then
        ''' resized to 32 × _Inflation = 320 units square and appended to _Nodes.
        ''' </summary>
        Private Function AddPictureNode(ByVal obj As ICVAnalysisComponent) As TSNode
            Dim node As TSNode = Nothing
            Dim info As CVNodeInfo = Nothing
            Dim view As TSEPictureView = Nothing

            info = New CVNodeInfo(obj)

            node = graph.addNode
            node.userObject = info
            view = GetPictureView(obj)
            node.attachView(view, True)

            ' Handlers run before the resize, so a view they attach still receives the standard
            ' 320-unit size.
            If _NodeViewMode = ecv_GraphNodeViewMode.Callback Then OnQueryNodeView(New CVGraphNodeEventArgs(node, obj))
            node.resize(CType(32 * _Inflation, Integer), CType(32 * _Inflation, Integer), False)
            _Nodes.Add(node)
            Return node
        End Function
        ''' <summary>
        ''' A node is dynamic when it is an attribute with a formula or a layer flagged IsDynamic;
        ''' every other type always uses its single picture.
        ''' </summary>
        Private Function GetPictureView(ByVal obj As ICVAnalysisComponent) As TSEPictureView
            Dim attr As ICVAttribute
            Dim layer As ICVLayer
            Dim bDynamic As Boolean = False
            If obj.ComponentType = ecv_ComponentType.Attribute Then
                attr = CType(obj, ICVAttribute)
                bDynamic = CType(attr, ICVFormulaElement).HasFormula
            ElseIf obj.ComponentType = ecv_ComponentType.Layer Then
                layer = CType(obj, ICVLayer)
                bDynamic = layer.IsDynamic
            End If
            Return GetPictureView(obj.ComponentType, bDynamic)
        End Function
        Private Function GetPictureView(ByVal ComponentType As ecv_ComponentType) As TSEPictureView
            Return GetPictureView(ComponentType, False)
        End Function
        ''' <summary>
        ''' Creates a new picture view on each call and loads it from the shared picture handle for
        ''' the given type. A type with no listed picture gets an empty picture view.
        ''' </summary>
        Private Function GetPictureView(ByVal ComponentType As ecv_ComponentType, ByVal bDynamic As Boolean) As TSEPictureView
            Dim view As TSEPictureView = Nothing


            view = CType(GraphEditor.factory.newNodeView("TomSawyer.DefaultExtFactory#TSEPictureView"), TSEPictureView)
            If ComponentType = ecv_ComponentType.Alert Then
                GetPicture(view, _PctAlert)
            ElseIf ComponentType = ecv_ComponentType.Assumption Then
                GetPicture(view, _PctAsmp)
            ElseIf ComponentType = ecv_ComponentType.Attribute Then
                If bDynamic Then GetPicture(view, _PctDynAttr) Else GetPicture(view, _PctAttr)
            ElseIf ComponentType = ecv_ComponentType.Chart Then
                GetPicture(view, _PctChart)
            ElseIf ComponentType = ecv_ComponentType.Indicator Then
                GetPicture(view, _PctInd)
            ElseIf ComponentType = ecv_ComponentType.Layer Then
                If bDynamic Then GetPicture(view, _PctDynLayer) Else GetPicture(view, _PctLayer)
            End If
            Return view

        End Function

        ''' <summary>
        ''' Loads the shared picture handle into the view. The handle is passed by reference but is
        ''' not changed here.
        ''' </summary>
        Private Sub GetPicture(ByVal view As TSEPictureView, ByRef IPicture As Object)
            view.loadPictureFromDispatch(IPicture, -1, factory)

        End Sub

        ''' <summary>
        ''' Loads one picture per kind from resources; the non-dynamic layer uses Data-32.gif. It
        ''' must run before any node is added, since GetPictureView reads these fields.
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
        ''' <summary>
        ''' Loads the bitmap through CVResourceLoader and converts it to the picture object that the
        ''' editor's loadPictureFromDispatch accepts, with White as the colour argument.
        ''' </summary>
        Public Function GetIPictureDisp(ByVal sName As String) As Object
            'look for the image bits

            Return ImageConverter.GetIPictureDispFromImage(CVResourceLoader.LoadBitmap(sName), System.Drawing.Color.White)
        End Function
        Private Sub ReleaseNodeImages()
        End Sub
        ''' <summary>
        ''' Records the edge as outgoing on nFrom's info and as incoming on nTo's info. Both nodes
        ''' must carry CVNodeInfo, so edges between legend nodes never pass through here.
        ''' </summary>
        Private Sub AddEdge(ByVal nFrom As TSNode, ByVal nTo As TSNode, ByVal edge As TSEdge)
            Dim info As CVNodeInfo = Nothing

            info = CType(nFrom.userObject, CVNodeInfo)
            info.AddOutEdge(edge)

            info = CType(nTo.userObject, CVNodeInfo)
            info.AddInEdge(edge)

        End Sub

        ''' <summary>
        ''' Chooses the edge style from the component types, then draws the edge. A layer source
        ''' gives a straight line with a small arrowhead in RGB 255,204,0. An edge into a chart
        ''' gives a Bezier curve in the chart item's colour, or black when the chart has no item for
        ''' the source. Anything else gives a blue polyline. Returns Nothing when either end is not
        ''' on the diagram.
        ''' </summary>
        Public Function LinkNodes(ByVal objFrom As ICVAnalysisComponent, ByVal objTo As ICVAnalysisComponent) As TSEdge
            Dim nFrom As TSNode = Nothing, nTo As TSNode = Nothing


            nFrom = FindNode(objFrom)
            nTo = FindNode(objTo)

            ' A collapsed layer still resolves here, because FindNode returns its fold node.
            If nTo Is Nothing OrElse nFrom Is Nothing Then
                Return Nothing
            End If

            Dim EdgeColor As Color = New Color, ArrowStyle As TSEArrowHeadStyle = CType(0, TSEArrowHeadStyle), EdgeStyle As TSEEdgeStyle = CType(0, TSEEdgeStyle)

            ' The layer test comes first, so an edge from a layer into a chart gets the layer
            ' style, not the chart colour.
            If objFrom.ComponentType = ecv_ComponentType.Layer Then
                EdgeColor = Color.FromArgb(255, 204, 0)
                EdgeStyle = TSEEdgeStyle.esLine
                ArrowStyle = TSEArrowHeadStyle.ahsSmallSolidArrowHead90

            ElseIf objTo.ComponentType = ecv_ComponentType.Chart Then
                Dim chart As ICVChart = Nothing
                Dim item As ICVChartItem = Nothing
                EdgeStyle = TSEEdgeStyle.esPolyBezier
                ArrowStyle = TSEArrowHeadStyle.ahsSolidArrowHead
                chart = DirectCast(objTo, ICVChart)

                ' The chart item for the source element supplies the edge colour; a source with no
                ' item gives a black edge.
                item = chart.GetItem(DirectCast(objFrom, ICVElement))
                If item Is Nothing Then EdgeColor = Color.Black Else EdgeColor = item.Color
            Else
                EdgeColor = Color.FromArgb(51, 102, 255)
                EdgeStyle = TSEEdgeStyle.esPolyLine
                ArrowStyle = TSEArrowHeadStyle.ahsSolidArrowHead

            End If
            Return LinkNodes(nFrom, nTo, EdgeColor, ArrowStyle, EdgeStyle)

        End Function

        ''' <summary>
        ''' Creates the edge, records it in both nodes' infos, and gives it a property edge view.
        ''' Width and arrowhead scale with _Inflation: 3 × 10 = 30 units wide and an arrowhead of 50
        ''' by 70.
        ''' </summary>
        Public Function LinkNodes(ByVal nFrom As TSNode, ByVal nTo As TSNode, ByVal EdgeColor As Color, ByVal ArrowStyle As TSEArrowHeadStyle, ByVal EdgeStyle As TSEEdgeStyle) As TSEdge
            Dim edge As TSEdge = Nothing
            Dim view As TSEPropertyEdgeView = Nothing


            edge = graph.addEdge(nFrom, nTo)
            AddEdge(nFrom, nTo, edge)
            view = CType(_Graph.factory.newEdgeView("TomSawyer.DefaultExtFactory#TSEPropertyEdgeView"), TSEPropertyEdgeView)

            ' RGB packs the red, green and blue parts into the editor's integer colour value; the
            ' alpha part of the Color is dropped.
            view.color = Microsoft.VisualBasic.RGB(EdgeColor.R, EdgeColor.G, EdgeColor.B)
            view.arrowHeadStyle = ArrowStyle
            view.arrowHeadColor = view.color
            view.style = EdgeStyle
            view.width = CType(3 * _Inflation, Integer)
            view.setArrowHeadSize(CType(5 * _Inflation, Integer), CType(7 * _Inflation, Integer))
            'set properties here
            edge.attachView(view, True)
            Return edge


        End Function

#Region "Intersection Testing"

        ''' <summary>
        ''' True when the bounding rectangles of the node and the label overlap.
        ''' </summary>
        Public Function Intersects(ByVal node As TSNode, ByVal lbl As TSLabel) As Boolean
            Return node.getBoundingRect(False).intersects(lbl.getBoundingRect(False))
        End Function
        ''' <summary>
        ''' Tests the edge's path against the node's bounding rectangle, using the drawing layer
        ''' settings from the editor's display preferences.
        ''' </summary>
        Public Function Intersects(ByVal node As TSNode, ByVal edge As TSEdge) As Boolean
            Return edge.intersectsRect(node.getBoundingRect(False), Me._Graph.displayPreferences.drawingLayerInfo)
            Return False
        End Function

#End Region

        ''' <summary>
        ''' Prints through the editor's preview. First it folds every diagram node into one node
        ''' with zero margins; when the legend is on, it rebuilds the legend for the current page.
        ''' Afterwards it unfolds the nodes and deletes the legend again. _Analysis must be set,
        ''' since its name becomes both the graph name and the caption.
        ''' </summary>
        Public Sub Print()
            Dim oldStateNode As TSNode = Nothing

            ' FoldGraph returns Nothing for an empty diagram, and the unfold at the end is then
            ' skipped.
            oldStateNode = FoldGraph()

            graph.name = _Analysis.Name

            If _bShowLegend Then
                Dim node As TSNode = Nothing
                ' The legend is deleted and built again so that it is sized for the page as it is
                ' at this moment.
                DeleteLegendGraph()
                ShowLegendGraph()
                SizeLegend()

                If Not _Legend Is Nothing Then
                    For Each comp As Object In _Legend
                        If TypeOf comp Is TSNode Then
                            node = DirectCast(comp, TSNode)
                        End If
                    Next
                End If

            End If

            ' Caption from the analysis name, printing of the current window only, and no border
            ' or crop marks.
            GraphEditor.graphManager.printHelper.caption = _Analysis.Name
            GraphEditor.graphManager.printHelper.printCurrentWindow = True
            GraphEditor.graphManager.printHelper.printBorder = False
            GraphEditor.graphManager.printHelper.borderWidth = 0
            GraphEditor.graphManager.printHelper.borderColor = -1
            GraphEditor.graphManager.printHelper.printCropMarks = False

            GraphEditor.printPreview("Print Analysis Diagram", _Analysis.Name, True)
            ' Restores the diagram from the single fold node made for printing.
            If Not oldStateNode Is Nothing Then
                graph.unfold(oldStateNode, Nothing, Nothing, True)
            End If

            ' The legend exists only for the print run; it is removed and the window is redrawn.
            If _bShowLegend Then
                HideLegendGraph()
                DeleteLegendGraph()
                RedrawWindow()
            End If
        End Sub
        ''' <summary>
        ''' Shows the given image as the node's picture, keeping the node itself.
        ''' </summary>
        ''' <param name="node">The node to change.</param>
        ''' <param name="img">The image to show.</param>
        Public Sub SetNodePicture(ByVal node As TSNode, ByVal img As System.Drawing.Bitmap)
            ' Turns each Bitmap into a picture object once and caches it in _Pictures keyed by
            ' that Bitmap object, so repeated calls with the same instance reuse the conversion. A
            ' node without a picture view is given one; a node that has one is reloaded in place.
            ' Either way the node is reset to 320 units square.
            Dim view As TSNodeView = Nothing
            Dim equiv As TSEPictureView = Nothing
            Dim Ipict As Object = Nothing
            Ipict = _Pictures.Item(img)
            If Ipict Is Nothing Then
                Ipict = ImageConverter.GetIPictureDispFromImage(img, Color.White)
                _Pictures(img) = Ipict

            End If

            view = node.view
            If Not TypeOf view Is TSEPictureView Then
                equiv = DirectCast(GraphEditor.factory.newNodeView("TomSawyer.DefaultExtFactory#TSEPictureView"), TSEPictureView)

                node.attachView(equiv, True)
            Else
                equiv = DirectCast(view, TSEPictureView)
            End If

            equiv.loadPictureFromDispatch(Ipict, -1, factory)
            node.resize(CType(32 * _Inflation, Integer), CType(32 * _Inflation, Integer), False)
        End Sub
        ''' <summary>
        ''' Overload for SaveImage(string fileName, ecv_ImageFormat format, bool EntireGraph, int Width, int Height).
        ''' </summary>
        Public Function SaveImage(ByVal FileName As String, ByVal Format As ecv_ImageFormat, ByVal EntireGraph As Boolean, ByVal Width As Integer) As TSSaveImageErrorCode
            Return SaveImage(FileName, Format, EntireGraph, Width, 0)
        End Function
        ''' <summary>
        ''' Overload for SaveImage(string fileName, ecv_ImageFormat format, bool EntireGraph, int Width, int Height).
        ''' </summary>
        Public Function SaveImage(ByVal FileName As String, ByVal Format As ecv_ImageFormat, ByVal EntireGraph As Boolean) As TSSaveImageErrorCode
            Return SaveImage(FileName, Format, EntireGraph, 0, 0)
        End Function

        ''' <summary>
        ''' Saves the current diagram to an image file
        ''' </summary>
        ''' <param name="FileName">The given file to save the image to</param>
        ''' <param name="Format">The format in which to save the image</param>
        ''' <param name="EntireGraph">Whether to print the Visible Extent of the Whole Diagram</param>
        ''' <param name="Width">Width of the Image to be Produced</param>
        ''' <param name="Height">Height of the Image to be Produced</param>
        ''' <returns>Whether any errors were encountered saving the image</returns>
        ''' <remarks>This method prepares the image to write to file by temporarily folding the diagram into a single node </remarks>
        Public Function SaveImage(ByVal FileName As String, ByVal Format As ecv_ImageFormat, ByVal EntireGraph As Boolean, ByVal Width As Integer, ByVal Height As Integer) As TSSaveImageErrorCode
            ' The steps run in a fixed order: fold the graph, rebuild the legend, choose the
            ' rectangle, size the control if it has no parent, save in the requested format,
            ' report codes 1 and 2 in message boxes, and then undo the fold and the legend. The
            ' code from the save call is returned in every case.
            Dim r As TSRect = Nothing
            Dim oldStateNode As TSNode = Nothing, rt As TSSaveImageErrorCode = CType(0, TSSaveImageErrorCode)


            oldStateNode = FoldGraph()

            If _bShowLegend Then
                DeleteLegendGraph()
                ShowLegendGraph()
                SizeLegend()
            End If


            ' EntireGraph uses the envelope of all visible nodes and their labels; otherwise the
            ' rectangle is the page currently shown.
            If EntireGraph Then
                r = GetVisibleEnvelope()
            Else
                r = GetCurrentRect()
            End If

            ' A control with no parent is sized to the diagram's pixel size, for example 4000 ×
            ' 3000 logical units becomes 400 × 300 pixels. With EntireGraph it then zooms to that
            ' rectangle.
            If Parent Is Nothing Then
                Size = New Size(CType(r.width / _Inflation, Integer), CType(r.height / _Inflation, Integer))
                If EntireGraph Then
                    Zoom(r)
                End If
            End If

            ' BMP, EMF and JPG are written by the editor itself. Any other format is written as a
            ' temporary BMP first and then converted.
            Select Case Format
                Case ecv_ImageFormat.BMP
                    rt = _Graph.saveAsBMP(FileName, r, Width, Height, False, 0, 0)
                Case ecv_ImageFormat.EMF
                    rt = _Graph.saveAsEMF(FileName, r, Width, Height, False, False, Nothing)
                Case ecv_ImageFormat.JPG
                    rt = _Graph.saveAsJPG(FileName, r, Width, Height, False, 100)
                Case Else
                    ' The temporary file sits next to the target; for out\d.png it is
                    ' out\~TMPd.png.bmp.
                    Dim bmpFile As String = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(FileName), "~TMP" & System.IO.Path.GetFileName(FileName) & ".bmp")
                    rt = _Graph.saveAsBMP(bmpFile, r, Width, Height, False, 0, 0)
                    ' The conversion runs only when the BMP save returned 0. A failure to delete
                    ' the temporary file afterwards is ignored.
                    If rt = 0 Then
                        ConvertImage(bmpFile, FileName, Format)
                        Try
                            System.IO.File.Delete(bmpFile)
                        Catch ex As Exception
                            'Don't freak out if this fails
                        End Try
                    End If

            End Select
            ' Codes 1 and 2 get their own messages; any other nonzero code is returned without a
            ' message.
            If rt = 1 Then
                BasicUI.MessageBox.Show(Me, "An error occured saving the image.  It may be too large.", "Save Diagram Image", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            ElseIf rt = 2 Then
                BasicUI.MessageBox.Show(Me, "An error occured writing to the image file.", "Save Diagram Image", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
            ' Undoes the fold made at the start, so the live diagram keeps its separate nodes.
            If Not oldStateNode Is Nothing Then
                graph.unfold(oldStateNode, Nothing, Nothing, True)
            End If
            If _bShowLegend Then
                HideLegendGraph()
                DeleteLegendGraph()
                RedrawWindow()
            End If

            Return rt
        End Function

        ''' <summary>
        ''' Converts an image file with System.Drawing. Formats outside the list return False
        ''' without touching either file. Errors from loading or saving are not caught and reach the
        ''' caller.
        ''' </summary>
        Public Function ConvertImage(ByVal InFileName As String, ByVal OutFileName As String, ByVal Format As ecv_ImageFormat) As Boolean

            Dim SourceImage As System.Drawing.Image = Nothing

            Dim ImageFormat As System.Drawing.Imaging.ImageFormat = Nothing

            Select Case Format
                Case ecv_ImageFormat.BMP
                    ImageFormat = System.Drawing.Imaging.ImageFormat.Bmp
                Case ecv_ImageFormat.GIF
                    ImageFormat = System.Drawing.Imaging.ImageFormat.Gif
                Case ecv_ImageFormat.JPG
                    ImageFormat = System.Drawing.Imaging.ImageFormat.Jpeg
                Case ecv_ImageFormat.PNG
                    ImageFormat = System.Drawing.Imaging.ImageFormat.Png
                Case ecv_ImageFormat.TIFF
                    ImageFormat = System.Drawing.Imaging.ImageFormat.Tiff
                Case Else
                    Return False
            End Select

            ' Image.FromFile keeps the file open until the image is disposed, so the Dispose below
            ' must come before SaveImage deletes the temporary BMP.
            SourceImage = System.Drawing.Image.FromFile(InFileName)
            SourceImage.Save(OutFileName, ImageFormat)
            SourceImage.Dispose()
            SourceImage = Nothing
            Return True


        End Function
        'This method is used to fold the graph for printing and image output
        Private Function FoldGraph() As TSNode

            ' Folds every node in _Nodes into one fold node, expands it so its contents stay
            ' visible, and sets margin and nested-view spacing to 0 on every side for both the
            ' fold graph and the main graph, in both flag variants. Returns the fold node for the
            ' caller to unfold later, or Nothing when _Nodes is empty.
            Dim nodeList As TSDList = Nothing
            Dim foldNode As TSNode = Nothing

            If _Nodes.Count > 0 Then
                nodeList = factory.newNodeList
                For Each node As TSNode In _Nodes
                    nodeList.append(node, True)
                Next
                foldNode = graph.fold(nodeList, False, Nothing, Nothing, True)

                ' Expanding shows the folded nodes inside the fold node rather than a collapsed
                ' icon.
                foldNode.expand(foldNode.foldGraph)
                With DirectCast(foldNode.foldGraph, TSGraph)

                    .setMarginSpacing(TSSide.sdLeft, False, 0)
                    .setMarginSpacing(TSSide.sdRight, False, 0)
                    .setMarginSpacing(TSSide.sdTop, False, 0)
                    .setMarginSpacing(TSSide.sdBottom, False, 0)

                    .setNestedViewSpacing(TSSide.sdLeft, False, 0)
                    .setNestedViewSpacing(TSSide.sdRight, False, 0)
                    .setNestedViewSpacing(TSSide.sdTop, False, 0)
                    .setNestedViewSpacing(TSSide.sdBottom, False, 0)

                    .setMarginSpacing(TSSide.sdLeft, True, 0)
                    .setMarginSpacing(TSSide.sdRight, True, 0)
                    .setMarginSpacing(TSSide.sdTop, True, 0)
                    .setMarginSpacing(TSSide.sdBottom, True, 0)

                    .setNestedViewSpacing(TSSide.sdLeft, True, 0)
                    .setNestedViewSpacing(TSSide.sdRight, True, 0)
                    .setNestedViewSpacing(TSSide.sdTop, True, 0)
                    .setNestedViewSpacing(TSSide.sdBottom, True, 0)
                End With

                With graph
                    .setMarginSpacing(TSSide.sdLeft, False, 0)
                    .setMarginSpacing(TSSide.sdRight, False, 0)
                    .setMarginSpacing(TSSide.sdTop, False, 0)
                    .setMarginSpacing(TSSide.sdBottom, False, 0)

                    .setNestedViewSpacing(TSSide.sdLeft, False, 0)
                    .setNestedViewSpacing(TSSide.sdRight, False, 0)
                    .setNestedViewSpacing(TSSide.sdTop, False, 0)
                    .setNestedViewSpacing(TSSide.sdBottom, False, 0)

                    .setMarginSpacing(TSSide.sdLeft, True, 0)
                    .setMarginSpacing(TSSide.sdRight, True, 0)
                    .setMarginSpacing(TSSide.sdTop, True, 0)
                    .setMarginSpacing(TSSide.sdBottom, True, 0)

                    .setNestedViewSpacing(TSSide.sdLeft, True, 0)
                    .setNestedViewSpacing(TSSide.sdRight, True, 0)
                    .setNestedViewSpacing(TSSide.sdTop, True, 0)
                    .setNestedViewSpacing(TSSide.sdBottom, True, 0)
                End With

            End If

            Return foldNode
        End Function

        ''' <summary>
        ''' Forgets all tracked nodes and folded layers and empties the editor's topology. Any
        ''' exception is shown in a message box with its stack trace instead of being thrown. The
        ''' legend references are left as they are.
        ''' </summary>
        Public Sub ClearGraph()
            Try
                _Layers.Clear()
                _Nodes.Clear()
                ' Skips the editor once this control is disposed or the editor has no graph, while
                ' the lists are still cleared.
                If Not IsDisposed AndAlso Not graph Is Nothing Then
                    graph.emptyTopology()
                End If

            Catch ex As Exception
                RenmeLix.BasicUI.MessageBox.Show(Me, "Error clearing diagram: " & ex.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, ex.StackTrace, 400, True)

            End Try
        End Sub

        ''' <summary>
        ''' Features an object with links in both directions (ecv_LinkType.All).
        ''' </summary>
        Public Overloads Sub FeatureObject(ByVal obj As ICVAnalysisComponent, ByVal iDepth As Integer)
            FeatureObject(obj, iDepth, ecv_LinkType.All)
        End Sub

        ''' <summary>
        ''' Rebuilds the whole diagram around obj. It records depth, centre and relation for
        ''' RefreshGraph, clears the canvas, turns the display flags into an object mask, asks
        ''' Center for the components, adds their nodes, and links them. No layout runs here;
        ''' RefreshGraph does that afterwards.
        ''' </summary>
        Public Overloads Sub FeatureObject(ByVal obj As ICVAnalysisComponent, ByVal iDepth As Integer, ByVal Relation As ecv_LinkType)
            Dim components As New ArrayList

            ' Very large depths mean no limit. For example 200000 becomes 2147483647, so
            ' LinkObjects' Distance < iMaxDepth test holds for every realistic distance.
            If iDepth > 100000 Then iDepth = Integer.MaxValue
            _Layers.Clear()
            _iZoomLevel = iDepth
            _Featured = obj
            _ZoomRelation = Relation

            ClearGraph()
            'Configure Mask for Analysis Selection
            Dim mask As ecv_ObjectType = CType(0, ecv_ObjectType)
            ' Each set display flag adds its object kinds. For example Alerts plus Data gives
            ' Alert, Attribute and Layer; the Data flag always brings layers and attributes
            ' together.
            If _DisplayFlags And ecv_GraphDisplayFlags.Alerts Then mask = mask Or ecv_ObjectType.Alert
            If _DisplayFlags And ecv_GraphDisplayFlags.Assumptions Then mask = mask Or ecv_ObjectType.Assumption
            If _DisplayFlags And ecv_GraphDisplayFlags.Charts Then mask = mask Or ecv_ObjectType.Chart
            If _DisplayFlags And ecv_GraphDisplayFlags.Data Then
                mask = mask Or ecv_ObjectType.Attribute Or ecv_ObjectType.Layer
            End If
            If _DisplayFlags And ecv_GraphDisplayFlags.Indicators Then mask = mask Or ecv_ObjectType.Indicator

            ' Nothing as the category argument means no filtering, for both a missing list and an
            ' empty one.
            If _categories Is Nothing OrElse _categories.Count = 0 Then
                components = Me._AnalysisGraph.Center(obj, iDepth, Relation, mask, Nothing)
            Else
                components = Me._AnalysisGraph.Center(obj, iDepth, Relation, mask, _categories)
            End If
            ' Nodes must exist before linking, because LinkNodes finds both ends through FindNode.
            AddObjects(components)
            LinkObjects(components, iDepth)
        End Sub
        ''' <summary>
        ''' Draws exactly the given components at distance 0 and links only those pairs whose
        ''' precedent or dependent relation stays inside the set. Depth -1 means LinkObjects applies
        ''' no depth limit. _Featured is not changed, so the next RefreshGraph goes back to the
        ''' featured view.
        ''' </summary>
        Public Sub ShowObjects(ByVal Components As ICollection)
            Dim objList As New ArrayList
            Dim node As CVAnalysisNode = Nothing
            Dim hash As New Hashtable

            ClearGraph()


            For Each comp As ICVAnalysisComponent In Components
                node = New CVAnalysisNode(comp)
                node.Distance = 0
                ' The lookup table lets each component's precedents and dependents be matched to
                ' the wrapper nodes built above.
                hash(comp) = node
                objList.Add(node)

            Next


            For Each comp As ICVAnalysisComponent In Components

                node = DirectCast(hash(comp), CVAnalysisNode)

                ' Precedents become in-links and dependents become out-links, but only when they
                ' are in the given set.
                For Each pre As ICVAnalysisComponent In comp.Precedents.GetComponentList
                    If Not hash(pre) Is Nothing Then node.InLinks.Add(hash(pre))
                Next

                For Each dep As ICVAnalysisComponent In comp.Dependents.GetComponentList
                    If Not hash(dep) Is Nothing Then node.OutLinks.Add(hash(dep))
                Next
            Next

            AddObjects(objList)
            LinkObjects(objList, -1)

        End Sub
        ''' <summary>
        ''' Adds a node for each wrapped component. The TypeOf order decides which Add method
        ''' handles an object that implements several interfaces; objects of other kinds are
        ''' skipped.
        ''' </summary>
        Private Sub AddObjects(ByVal objects As ArrayList)
            Dim obj As Object = Nothing

            For Each node As CVAnalysisNode In objects
                obj = node.Object
                If TypeOf obj Is ICVLayer Then
                    AddLayerNode(DirectCast(obj, ICVLayer))
                ElseIf TypeOf obj Is ICVAttribute Then
                    AddAttributeNode(DirectCast(obj, ICVAttribute))
                ElseIf TypeOf obj Is ICVAssumption Then
                    AddAssumptionNode(DirectCast(obj, ICVAssumption))
                ElseIf TypeOf obj Is ICVIndicator Then
                    AddIndicatorNode(DirectCast(obj, ICVIndicator))
                ElseIf TypeOf obj Is ICVChart Then
                    AddChartNode(DirectCast(obj, ICVChart))
                ElseIf TypeOf obj Is ICVAlert Then
                    AddAlertNode(DirectCast(obj, ICVAlert))
                End If
            Next
        End Sub


        ''' <summary>
        ''' Draws the edges between wrapper nodes in list order. The added list keeps each pair from
        ''' being drawn twice: a node draws its edges only to partners that have not yet been
        ''' processed. For example, with attribute A at distance 0 pointing to attribute B at
        ''' distance 1 and a limit of 2, A draws A→B, and when B comes later it skips A because A is
        ''' already in added.
        ''' </summary>
        Private Sub LinkObjects(ByVal objects As ArrayList, ByVal iMaxDepth As Integer)
            Dim obj As Object = Nothing
            Dim qLayers As New Queue
            Dim qElements As New Queue
            Dim added As New ArrayList
            For Each node As CVAnalysisNode In objects
                obj = node.Object

                If TypeOf obj Is ICVLayer Then
                    added.Add(obj)
                    'if this is a layer, link it to its dependents
                    If node.Distance <= iMaxDepth OrElse iMaxDepth < 0 Then
                        For Each sink As CVAnalysisNode In node.OutLinks
                            If objects.Contains(sink) Then LinkNodes(CType(obj, ICVAnalysisComponent), sink.Object)
                        Next
                    End If
                ElseIf TypeOf obj Is ICVElement Then
                    'if this is an element, link it to its parents and children 
                    If node.Distance < iMaxDepth OrElse iMaxDepth < 0 Then
                        ' An element at or beyond the limit is not added and draws nothing;
                        ' elements nearer the centre still reach it through their own out-links.
                        added.Add(obj)

                        For Each source As CVAnalysisNode In node.InLinks
                            ' Both ends must be in the drawn set, and the source must not have
                            ' been processed already; this avoids duplicate edges.
                            If Not added.Contains(source.Object) AndAlso objects.Contains(source) Then LinkNodes(source.Object, CType(obj, ICVAnalysisComponent))
                        Next
                        For Each dep As CVAnalysisNode In node.OutLinks
                            If Not added.Contains(dep.Object) AndAlso objects.Contains(dep) Then LinkNodes(CType(obj, ICVAnalysisComponent), dep.Object)
                        Next
                    End If
                ElseIf TypeOf obj Is ICVChart OrElse TypeOf obj Is ICVAlert Then
                    'if this is a chart or alert, link it to its parents
                    If node.Distance < iMaxDepth OrElse iMaxDepth < 0 Then
                        ' Charts and alerts only receive edges from their precedents; they never
                        ' draw outgoing ones.
                        added.Add(obj)
                        For Each source As CVAnalysisNode In node.InLinks
                            If Not added.Contains(source.Object) AndAlso objects.Contains(source) Then LinkNodes(source.Object, CType(obj, ICVAnalysisComponent))
                        Next
                    End If
                End If

            Next
        End Sub
        ''' <summary>
        ''' Moves the view so the component's node sits in the centre of a rectangle the size of the
        ''' current page, without animation. Returns False when the component is not on the diagram.
        ''' </summary>
        Public Function CenterObject(ByVal component As ICVAnalysisComponent) As Boolean
            Dim node As TSNode = Nothing
            Dim rect As TSRect = Nothing

            node = FindNode(component)
            If Not node Is Nothing Then
                rect = GetCurrentRect()
                ' For a page 4000 × 3000 and a node at 500,200, the new rectangle is left -1500,
                ' top 1700, right 2500, bottom -1300.
                rect = factory.newRect(CType(node.x - (rect.width \ 2), Integer), CType(node.y + (rect.height \ 2), Integer), CType(node.x + (rect.width \ 2), Integer), CType(node.y - (rect.height \ 2), Integer))

                Zoom(rect)
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Blinks the node of the component and returns False when it is not on the diagram. The
        ''' colour argument is not read.
        ''' </summary>
        Public Function HighlightObject(ByVal obj As ICVAnalysisComponent, ByVal col As System.Drawing.Color) As Boolean
            Dim node As TSNode = Nothing

            node = FindNode(obj)
            If Not node Is Nothing Then
                HighlightNode(node)
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Brings the node into view if needed and then blinks it. A blink still running is ended
        ''' first and its node gets its own view back. When the node has to be recentred and
        ''' smoothing is on, the blink is put off until the animated zoom ends. Otherwise the
        ''' highlight view is swapped in and the blink timer starts.
        ''' </summary>
        Private Sub HighlightNode(ByVal node As TSNode)
            Dim w As Integer = 0, h As Integer = 0, rect As TSRect = Nothing


            rect = GetCurrentRect()

            'if a highlight is still running, clean it up
            If Not _BlinkNodeView Is Nothing Then
                ' Without this restore, the earlier node would keep the highlight view for good,
                ' because its saved view would be overwritten below.
                _BlinkTimer.Stop()
                _BlinkNode.attachView(_BlinkNodeView, True)
                _BlinkNodeView = Nothing
                _BlinkNode = Nothing

            End If
            ' Recentring is considered only when the node is not fully inside the page.
            If Not rect.encloses(node.getBoundingRect(False)) Then
                ' A node larger than the page whose centre is already visible is left where it is,
                ' since centring it would not show it whole either.
                If (node.height < rect.height AndAlso node.width < rect.width) OrElse Not rect.within(node.x, node.y) Then
                    rect = factory.newRect(CType(node.x - (rect.width \ 2), Integer), CType(node.y + (rect.height \ 2), Integer), CType(node.x + (rect.width \ 2), Integer), CType(node.y - (rect.height \ 2), Integer))
                    If _bSmooth Then
                        ' The final zoom tick calls HighlightNode again with smoothing off, which
                        ' runs the blink without starting another animation.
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
                _BlinkHighlightView = CType(factory.newNodeView("TomSawyer.DefaultExtFactory#TSEShapeView"), TSEShapeView)

                _BlinkHighlightView.shape = TSENodeShape.nsRoundRectangle
                ' Fill colour of the shared highlight shape, RGB 222,128,85.
                _BlinkHighlightView.backgroundColor = Microsoft.VisualBasic.RGB(222, 128, 85)
            End If
            ' 19 is odd, so the highlight shown now matches the tick rule. The ticks then count 18
            ' (own view), 17 (highlight) and so on down to 0, which leaves the own view and stops
            ' the timer.
            _BlinksLeft = 19
            ' The size is saved because attaching a different view can change the node's size; it
            ' is restored right after the swap.
            w = node.width
            h = node.height

            ' If the view cannot be attached, the blink still proceeds with the node's current
            ' view.
            Try
                _BlinkNodeView = node.view
                node.attachView(_BlinkHighlightView, True)

            Catch
                'attachment failed, but that's not a big deal

            End Try
            node.resize(w, h, False)
            RedrawWindow()
            _BlinkTimer.Start()

        End Sub

        ''' <summary>
        ''' Counts down one blink step, attaches the node's own view on even counts and the
        ''' highlight on odd counts, and keeps the node's size after each swap. At zero it stops,
        ''' leaves the node's own view attached, and clears the blink state.
        ''' </summary>
        Private Sub _BlinkTimer_Tick(ByVal sender As Object, ByVal e As EventArgs)
            Dim w As Integer = 0, h As Integer = 0


            ' Guards against a tick arriving after the blink was cancelled.
            If _BlinkNode Is Nothing Then Return

            _BlinksLeft = _BlinksLeft - 1
            w = _BlinkNode.width
            h = _BlinkNode.height
            If _BlinksLeft Mod 2 = 0 Then
                _BlinkNode.attachView(_BlinkNodeView, True)
            Else
                _BlinkNode.attachView(_BlinkHighlightView, True)
            End If


            ' At zero the node's own view is attached once more regardless of the parity branch,
            ' then the blink references are cleared so HighlightNode sees no blink running.
            If _BlinksLeft <= 0 Then
                _BlinkTimer.Stop()
                _BlinkNode.attachView(_BlinkNodeView, True)
                _BlinkNode.resize(w, h, False)
                _BlinkNodeView = Nothing
                _BlinkNode = Nothing
            Else
                _BlinkNode.resize(w, h, False)
            End If
            RedrawWindow()
        End Sub

        ''' <summary>
        ''' Adds the component to the dependency model and rebuilds the diagram, so a new component
        ''' appears only if it lies within the featured neighbourhood.
        ''' </summary>
        Public Sub ObjectAdded(ByVal obj As ICVAnalysisComponent)
            _AnalysisGraph.Add(obj)
            RefreshGraph()
        End Sub

        ''' <summary>
        ''' Removes the component from the model. If it is drawn, its edges are removed from the
        ''' graph and from the neighbours' edge lists, and the diagram is rebuilt. The node itself
        ''' is not removed here; the rebuild's ClearGraph drops it.
        ''' </summary>
        Public Sub ObjectRemoved(ByVal obj As ICVAnalysisComponent)
            Dim node As TSNode = Nothing
            Dim info As CVNodeInfo = Nothing

            _AnalysisGraph.Remove(obj)
            node = FindNode(obj)
            If Not node Is Nothing Then
                info = DirectCast(node.userObject, CVNodeInfo)

                ' The edge leaves the neighbour's list, not the removed node's own list, so the
                ' lists being iterated do not change during the loop.
                For Each edge As TSEdge In info.InEdges
                    graph.removeEdge(edge)
                    DirectCast(DirectCast(edge.sourceNode, TSNode).userObject, CVNodeInfo).OutEdges.Remove(edge)
                Next

                For Each edge As TSEdge In info.OutEdges
                    graph.removeEdge(edge)
                    DirectCast(DirectCast(edge.targetNode, TSNode).userObject, CVNodeInfo).InEdges.Remove(edge)
                Next

                RefreshGraph()
            End If


        End Sub

        ''' <summary>
        ''' Rebuilds the diagram around the featured object, runs a layout, and folds again every
        ''' layer that was collapsed before. Any exception ends the rebuild silently, and the cursor
        ''' is reset in every case.
        ''' </summary>
        Public Sub RefreshGraph()
            Try
                Dim collapsed As New ArrayList
                ' The collapsed layers must be collected first, because FeatureObject's ClearGraph
                ' empties _Layers.
                For Each l As ICVLayer In _Layers.Keys
                    If Not _Layers(l) Is Nothing Then collapsed.Add(l)
                Next
                System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
                FeatureObject(_Featured, _iZoomLevel, _ZoomRelation)
                ' A user-defined style has no algorithm of its own, so the stored style stands in
                ' for it.
                If graph.layoutStyle = TSLayoutStyle.slsUserDefined Then
                    DoLayout(_StoredLayoutType)
                Else
                    DoLayout(graph.layoutStyle)
                End If
                ' Folding after the layout lets the fold node pick up the laid-out positions and
                ' the freshly drawn edges of the absorbed attributes.
                For Each layer As ICVLayer In collapsed
                    FoldLayer(layer)
                Next

                RedrawWindow()
            Catch
            Finally
                System.Windows.Forms.Cursor.Current = Cursors.Default
            End Try
        End Sub

        ''' <summary>
        ''' Invalidates the editor with immediate update. Any exception, such as one from an editor
        ''' not ready yet, is ignored.
        ''' </summary>
        Public Sub RedrawWindow()
            Try
                _Graph.Ctlinvalidate(True)
            Catch
            End Try
        End Sub

#Region "Legend Graph Creation"

        ''' <summary>
        ''' Builds the legend in unscaled units: eight picture nodes in a column at x 0, each 36
        ''' units below the last (y 0 down to -252), then edge samples in rows 8 to 10, with three
        ''' chart edges side by side at x 10, 0 and -10. These are folded into _LegendNode, and 11
        ''' text labels at x 24 are added inside the fold graph. SizeLegend later multiplies every
        ''' stored coordinate by the current units-per-pixel scale.
        ''' </summary>
        Private Function CreateLegendGraph() As ArrayList
            Dim x As Double = 0, w As Double = 0, h As Double = 0
            Dim graphComponents As New ArrayList
            Dim nodeList As TSDList = Nothing, newFoldGraph As TSGraph = Nothing
            Dim initialGraph As TSGraph = Nothing

            nodeList = factory.newNodeList
            w = 36
            h = 40
            x = 24
            initialGraph = graph

            ' Each call records its row's x and y in a CVLegendNodeInfo; SizeLegend reads that
            ' geometry, not the position set now.
            AddLegendNode(graphComponents, initialGraph, ecv_ComponentType.Layer, False, 0, 0)
            AddLegendNode(graphComponents, initialGraph, ecv_ComponentType.Layer, True, 0, w * -1)

            AddLegendNode(graphComponents, initialGraph, ecv_ComponentType.Attribute, False, 0, w * -2)
            AddLegendNode(graphComponents, initialGraph, ecv_ComponentType.Attribute, True, 0, w * -3)


            AddLegendNode(graphComponents, initialGraph, ecv_ComponentType.Assumption, False, 0, w * -4)
            AddLegendNode(graphComponents, initialGraph, ecv_ComponentType.Indicator, False, 0, w * -5)
            AddLegendNode(graphComponents, initialGraph, ecv_ComponentType.Chart, False, 0, w * -6)
            AddLegendNode(graphComponents, initialGraph, ecv_ComponentType.Alert, False, 0, w * -7)


            ' Each sample edge runs 32 units vertically; row 8 is centred on y -288 and runs from
            ' -272 to -304.
            AddLegendEdge(graphComponents, initialGraph, TSEEdgeStyle.esLine, TSEArrowHeadStyle.ahsSmallSolidArrowHead90, RGB(255, 204, 0), 10, (w * -8) + 16, 10, (w * -8) - 16)
            AddLegendEdge(graphComponents, initialGraph, TSEEdgeStyle.esPolyLine, TSEArrowHeadStyle.ahsSolidArrowHead, RGB(51, 102, 255), 10, (w * -9) + 16, 10, (w * -9) - 16)
            AddLegendEdge(graphComponents, initialGraph, TSEEdgeStyle.esPolyBezier, TSEArrowHeadStyle.ahsSolidArrowHead, RGB(255, 32, 67), 10, (w * -10) + 16, 10, (w * -10) - 16)
            AddLegendEdge(graphComponents, initialGraph, TSEEdgeStyle.esPolyBezier, TSEArrowHeadStyle.ahsSolidArrowHead, RGB(117, 96, 255), 0, (w * -10) + 16, 0, (w * -10) - 16)
            AddLegendEdge(graphComponents, initialGraph, TSEEdgeStyle.esPolyBezier, TSEArrowHeadStyle.ahsSolidArrowHead, RGB(0, 223, 39), -10, (w * -10) + 16, -10, (w * -10) - 16)

            ' At this point the list holds only nodes, since labels are added later, so every item
            ' can be appended to the node list for folding.
            For Each node As TSNode In graphComponents
                nodeList.append(node, True)
            Next
            _LegendNode = graph.fold(nodeList, False, Nothing, Nothing, True)
            _LegendNode.expand(_LegendNode.foldGraph)

            ' The margins use horizPadding on the right and top and horizPadding \ 3 = 33 on the
            ' left and bottom; nested spacing uses vertPadding, 20 and 20 \ 3 = 6.
            Dim horizPadding As Integer = 100
            Dim vertPadding As Integer = 20
            newFoldGraph = CType(_LegendNode.foldGraph, TSGraph)

            With newFoldGraph
                .setMarginSpacing(TSSide.sdLeft, False, 0)
                .setMarginSpacing(TSSide.sdBottom, False, 0)
                .setMarginSpacing(TSSide.sdRight, False, 0)
                .setMarginSpacing(TSSide.sdTop, False, 0)
                .setMarginSpacing(TSSide.sdLeft, True, CType(horizPadding \ 3, Integer))
                .setMarginSpacing(TSSide.sdBottom, True, CType(horizPadding \ 3, Integer))
                .setMarginSpacing(TSSide.sdRight, True, CType(horizPadding, Integer))
                .setMarginSpacing(TSSide.sdTop, True, CType(horizPadding, Integer))

                .setNestedViewSpacing(TSSide.sdLeft, False, 0)
                .setNestedViewSpacing(TSSide.sdBottom, False, 0)
                .setNestedViewSpacing(TSSide.sdRight, False, 0)
                .setNestedViewSpacing(TSSide.sdTop, False, 0)
                .setNestedViewSpacing(TSSide.sdLeft, True, CType(vertPadding \ 3, Integer))
                .setNestedViewSpacing(TSSide.sdBottom, True, CType(vertPadding \ 3, Integer))
                .setNestedViewSpacing(TSSide.sdRight, True, CType(vertPadding, Integer))
                .setNestedViewSpacing(TSSide.sdTop, True, CType(vertPadding, Integer))

                ' Labels are added to the fold graph so they move with the legend; each row's text
                ' sits beside its picture at the same y.
                AddLegendLabel(graphComponents, newFoldGraph, "Reference Layer", x, 0, 100, h)
                AddLegendLabel(graphComponents, newFoldGraph, "Dynamic Layer", x, w * -1, 100, h)

                AddLegendLabel(graphComponents, newFoldGraph, "Attribute", x, w * -2, 100, h)
                AddLegendLabel(graphComponents, newFoldGraph, "Dynamic Attribute", x, w * -3, 100, h)

                AddLegendLabel(graphComponents, newFoldGraph, "Assumption", x, w * -4, 100, h)
                AddLegendLabel(graphComponents, newFoldGraph, "Indicator", x, w * -5, 100, h)
                AddLegendLabel(graphComponents, newFoldGraph, "Chart", x, w * -6, 100, h)
                AddLegendLabel(graphComponents, newFoldGraph, "Alert", x, w * -7, 100, h)

                AddLegendLabel(graphComponents, newFoldGraph, "Attribute-Layer Links", x, w * -8, 100, h)
                AddLegendLabel(graphComponents, newFoldGraph, "Formula Links", x, w * -9, 100, h)
                AddLegendLabel(graphComponents, newFoldGraph, "Chart Links", x, w * -10, 100, h)
            End With
            Return graphComponents

        End Function

        ''' <summary>
        ''' Passes a height of 32 with the given width.
        ''' </summary>
        Private Sub AddLegendNode(ByVal list As ArrayList, ByVal graph As TSDGraph, ByVal ComponentType As ecv_ComponentType, ByVal bDynamic As Boolean, ByVal x As Double, ByVal y As Double, ByVal w As Double)
            AddLegendNode(list, graph, ComponentType, bDynamic, x, y, w, 32)
        End Sub
        ''' <summary>
        ''' Passes a 32 × 32 size, the unscaled size of a legend picture.
        ''' </summary>
        Private Sub AddLegendNode(ByVal list As ArrayList, ByVal graph As TSDGraph, ByVal ComponentType As ecv_ComponentType, ByVal bDynamic As Boolean, ByVal x As Double, ByVal y As Double)
            AddLegendNode(list, graph, ComponentType, bDynamic, x, y, 32, 32)
        End Sub

        ''' <summary>
        ''' Adds one legend picture node to the given graph and stores its unscaled geometry in a
        ''' CVLegendNodeInfo, so SizeLegend can rescale from the original values each time instead
        ''' of compounding earlier scaling.
        ''' </summary>
        Private Sub AddLegendNode(ByVal list As ArrayList, ByVal graph As TSDGraph, ByVal ComponentType As ecv_ComponentType, ByVal bDynamic As Boolean, ByVal x As Double, ByVal y As Double, ByVal w As Double, ByVal h As Double)
            Dim node As TSNode = Nothing

            node = DirectCast(graph.addNode, TSNode)

            node.attachView(GetPictureView(ComponentType, bDynamic), True)
            node.resize(CType(w, Integer), CType(h, Integer), False)
            node.moveTo(CType(x, Integer), CType(y, Integer), False)
            node.userObject = New CVLegendNodeInfo(x, y, w, h)
            list.Add(node)
        End Sub

        ''' <summary>
        ''' Draws a sample edge between two white, borderless 4 × 4 endpoint nodes. Their positions
        ''' are only recorded in CVLegendNodeInfo here; SizeLegend moves them to the scaled
        ''' coordinates.
        ''' </summary>
        Private Sub AddLegendEdge(ByVal list As ArrayList, ByVal graph As TSDGraph, ByVal edgeStyle As TSEEdgeStyle, ByVal arrowStyle As TSEArrowHeadStyle, ByVal color As Integer, ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double)
            Dim node1 As TSNode = Nothing, node2 As TSNode = Nothing
            Dim edge As TSEdge = Nothing
            Dim edgeView As TSEPropertyEdgeView = Nothing
            Dim nodeView As TSEPropertyNodeView = Nothing


            node1 = DirectCast(graph.addNode, TSNode)
            nodeView = DirectCast(factory.newNodeView("TomSawyer.DefaultExtFactory#TSEPropertyNodeView"), TSEPropertyNodeView)
            node1.attachView(nodeView, True)
            nodeView.backgroundColor = Microsoft.VisualBasic.RGB(255, 255, 255)
            nodeView.borderColor = Microsoft.VisualBasic.RGB(255, 255, 255)
            nodeView.borderWidth = 0
            node1.userObject = New CVLegendNodeInfo(x1, y1, 4, 4)
            list.Add(node1)

            node2 = DirectCast(graph.addNode, TSNode)
            nodeView = DirectCast(factory.newNodeView("TomSawyer.DefaultExtFactory#TSEPropertyNodeView"), TSEPropertyNodeView)
            node2.attachView(nodeView, True)
            nodeView.backgroundColor = Microsoft.VisualBasic.RGB(255, 255, 255)
            nodeView.borderColor = Microsoft.VisualBasic.RGB(255, 255, 255)
            nodeView.borderWidth = 0

            node2.userObject = New CVLegendNodeInfo(x2, y2, 4, 4)


            list.Add(node2)
            edge = DirectCast(graph.addEdge(node1, node2), TSEdge)

            edgeView = CType(_Graph.factory.newEdgeView("TomSawyer.DefaultExtFactory#TSEPropertyEdgeView"), TSEPropertyEdgeView)

            edgeView.arrowHeadStyle = arrowStyle
            edgeView.style = edgeStyle
            edgeView.arrowHeadColor = color
            edgeView.color = color
            edge.attachView(edgeView, True)

        End Sub
        ''' <summary>
        ''' Adds a right-justified text label with a fixed box, so the text does not resize the
        ''' label. Its unscaled geometry goes into CVLegendNodeInfo for SizeLegend.
        ''' </summary>
        Private Sub AddLegendLabel(ByVal list As ArrayList, ByVal graph As TSDGraph, ByVal sText As String, ByVal x As Double, ByVal y As Double, ByVal width As Double, ByVal height As Double)
            Dim label As TSGraphLabel


            label = DirectCast(graph.addLabel(sText), TSGraphLabel)
            label.userObject = New CVLegendNodeInfo(x, y, width, height)
            label.view.fitToNameMode = TSNameFitMode.nfmUserDefined

            label.view.horizontalJustification = TSHorizontalJustification.hjRight
            label.resize(CType(width, Integer), CType(height, Integer), False)
            label.moveTo(CType(x, Integer), CType(y, Integer), False)
            list.Add(label)

        End Sub

#End Region

        ''' <summary>
        ''' Builds the legend on first use, otherwise makes it visible again. It then widens the
        ''' view and sizes the legend for the new page.
        ''' </summary>
        Private Sub ShowLegendGraph()
            If _Legend Is Nothing Then
                _Legend = CreateLegendGraph()
            Else
                SetLegendGraphVisible(True)
            End If


            ExtendView()
            SizeLegend()

        End Sub
        ''' <summary>
        ''' Hides the legend's fold node and keeps the legend for reuse.
        ''' </summary>
        Private Sub HideLegendGraph()
            SetLegendGraphVisible(False)
        End Sub
        ''' <summary>
        ''' Removes every legend edge, node and label and then the fold node, leaving _Legend and
        ''' _LegendNode at Nothing so the next ShowLegendGraph builds afresh.
        ''' </summary>
        Private Sub DeleteLegendGraph()
            If _Legend Is Nothing Then Return

            Dim node As TSNode = Nothing, lbl As TSGraphLabel = Nothing

            For Each comp As Object In _Legend
                If TypeOf comp Is TSNode Then
                    node = CType(comp, TSNode)

                    ' Edges are removed through their source node, the first of each endpoint
                    ' pair, before the nodes themselves go.
                    If Not node.outEdgeList Is Nothing Then
                        For Each edge As TSEdge In node.outEdgeList
                            graph.removeEdge(edge)
                        Next
                    End If
                    graph.removeNode(node)
                Else
                    If TypeOf comp Is TSGraphLabel Then
                        lbl = CType(comp, TSGraphLabel)
                        graph.removeLabel(lbl)
                    End If
                End If
            Next

            graph.removeNode(_LegendNode)

            _LegendNode = Nothing
            _Legend = Nothing
        End Sub

        ''' <summary>
        ''' Visibility is set on the fold node, which carries all legend parts with it.
        ''' </summary>
        Private Sub SetLegendGraphVisible(ByVal bVisible As Boolean)
            If _Legend Is Nothing Then Return

            _LegendNode.visible = bVisible


        End Sub
        ''' <summary>
        ''' Keeps the legend the same size on screen at any zoom. The scale is logical units per
        ''' pixel: a page 8000 units wide shown in 800 pixels gives xscale 10, so a legend node
        ''' stored at size 32 and y -36 becomes 320 units in size at y -360. Visibility is checked
        ''' on the first node in _Legend, and the fold node is finally anchored to the page's
        ''' top-left corner.
        ''' </summary>
        Private Sub SizeLegend()
            If Not _Legend Is Nothing AndAlso GetLegendNode().visible Then

                Dim edgeView As TSEPropertyEdgeView = Nothing
                Dim node As TSNode = Nothing
                Dim oldFont As StdFont = Nothing
                Dim label As TSGraphLabel = Nothing
                Dim legendNodeInfo As CVLegendNodeInfo = Nothing
                Dim xscale As Double = 0, yscale As Double = 0
                Dim xmin As Double = 0, ymax As Double = 0, xrange As Double = 0, yrange As Double = 0

                xrange = GraphEditor.rangeModel.xPageMax - GraphEditor.rangeModel.xPageMin
                yrange = GraphEditor.rangeModel.yPageMax - GraphEditor.rangeModel.yPageMin

                'determine new plain left
                xmin = GraphEditor.rangeModel.xPageMin
                ymax = GraphEditor.rangeModel.yPageMax
                xscale = xrange / Width
                yscale = yrange / Height

                For Each comp As Object In _Legend

                    If TypeOf comp Is TSNode Then
                        node = DirectCast(comp, TSNode)
                        legendNodeInfo = DirectCast(node.userObject, CVLegendNodeInfo)
                        ' Edge widths follow the 4-unit endpoint nodes: width 4 × xscale and
                        ' arrowheads of 6 × the scale.
                        If node.outEdgeList.length > 0 Then

                            For Each edge As TSEdge In node.outEdgeList
                                edgeView = DirectCast(edge.view, TSEPropertyEdgeView)
                                edgeView.width = CType(legendNodeInfo.Width * xscale, Integer)
                                edgeView.setArrowHeadSize(CType(legendNodeInfo.Width * 1.5 * xscale, Integer), CType(legendNodeInfo.Width * 1.5 * yscale, Integer))
                            Next
                        End If


                        node.resize(CType(legendNodeInfo.Width * xscale, Integer), CType(legendNodeInfo.Height * yscale, Integer), False)
                        node.moveTo(CType(legendNodeInfo.X * xscale, Integer), CType(legendNodeInfo.Y * yscale, Integer), False)
                    Else
                        If TypeOf comp Is TSGraphLabel Then
                            label = DirectCast(comp, TSGraphLabel)

                            legendNodeInfo = DirectCast(label.userObject, CVLegendNodeInfo)
                            ' The font is worked out once from the first label, at yscale × 10, so
                            ' size 100 when yscale is 10. Every label then shares it.
                            If oldFont Is Nothing Then
                                oldFont = label.view.nameFont
                                oldFont.Size = CType(yscale * 10, Decimal)

                            End If

                            label.view.setNameFont(oldFont, factory)
                            label.view.fitToNameMode = TSNameFitMode.nfmUserDefined

                            label.resize(CType(legendNodeInfo.Width * xscale, Integer), CType(legendNodeInfo.Height * yscale, Integer), False)
                            ' Adds half the label's width so that the label's left edge, not its
                            ' centre, lands on the scaled x.
                            label.moveTo(CType(legendNodeInfo.X * xscale + (label.width \ 2), Integer), CType(legendNodeInfo.Y * yscale, Integer), False)
                        End If
                    End If

                Next
                ' Half the fold node's size is added and subtracted so that its top-left corner
                ' meets the page's xmin and ymax.
                _LegendNode.moveTo(CType(xmin + (_LegendNode.width \ 2), Integer), CType(ymax - (_LegendNode.height \ 2), Integer), False)
            End If
        End Sub


        ''' <summary>
        ''' Only in fit mode (_ZoomPct below 0): widens the current view to the left by the logical
        ''' width of 200 screen pixels, less any space already free left of the diagram. With 800
        ''' pixels showing 8000 units that is 2000 units; if the diagram starts 500 units right of
        ''' the page edge, the view grows by 1500. Nothing happens when no extra room is needed.
        ''' </summary>
        Private Sub ExtendView()
            If _ZoomPct >= 0 Then
                Exit Sub
            End If

            Dim lwidth As Double = 0, visRect As TSRect = Nothing, defaultRect As TSRect = Nothing
            Dim offset As Double = 0, xmin As Double = 0

            visRect = GetVisibleEnvelope()
            'adjust plain left
            xmin = GraphEditor.rangeModel.xPageMin
            ' A diagram that already extends past the page's left edge gives a negative offset,
            ' which counts as 0.
            offset = visRect.left - xmin
            If offset < 0 Then offset = 0
            defaultRect = GetCurrentRect()
            lwidth = (200 / Width) * defaultRect.width
            lwidth = lwidth - offset
            If lwidth > 0 Then
                defaultRect = factory.newRect(CType(defaultRect.left - lwidth, Integer), defaultRect.top, defaultRect.right, defaultRect.bottom)
                ' Marks this as a zoom made by code, so fit mode is not replaced by a computed
                ' percentage.
                _bNoCalcZoom = True
                Zoom(defaultRect)
                _bNoCalcZoom = False
            End If
        End Sub

        ''' <summary>
        ''' Widens r on the left by the logical width of 200 screen pixels at r's own scale; for r
        ''' 6000 units wide in a 600-pixel control that is 2000 units. The other sides stay
        ''' unchanged.
        ''' </summary>
        Private Function ExtendRect(ByVal r As TSRect) As TSRect
            Dim newRect As TSRect = Nothing
            Dim lwidth As Double = 0

            lwidth = (200 / Width) * r.width
            newRect = factory.newRect(CType(r.left - lwidth, Integer), r.top, r.right, r.bottom)
            Return newRect

        End Function

        ''' <summary>
        ''' Returns the first node in _Legend, which is the first legend picture rather than
        ''' _LegendNode, or Nothing when there is no legend.
        ''' </summary>
        Private Function GetLegendNode() As TSNode
            If _Legend Is Nothing Then
                Return Nothing
            End If
            For Each comp As Object In _Legend
                If TypeOf comp Is TSNode Then
                    Return CType(comp, TSNode)
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Builds the page rectangle from the range model with top = yPageMax and bottom =
        ''' yPageMin, truncating each bound to Integer.
        ''' </summary>
        Public Function GetCurrentRect() As TSRect
            Dim rect As TSRect = Nothing

            rect = factory.newRect(CType(GraphEditor.rangeModel.xPageMin, Integer), CType(GraphEditor.rangeModel.yPageMax, Integer), CType(GraphEditor.rangeModel.xPageMax, Integer), CType(GraphEditor.rangeModel.yPageMin, Integer))
            Return rect

        End Function
        ''' <summary>
        ''' Lays the diagram out in the circular style.
        ''' </summary>
        Public Sub DoLayout()
            DoLayout(TSLayoutStyle.slsCircular)
        End Sub

        ''' <summary>
        ''' Runs a layout on enlarged nodes so that room is left for their labels, then restores the
        ''' nodes. _bIgnoreMove is set during the layout. Exceptions are thrown on after the Finally
        ''' block resets the cursor and the flag.
        ''' </summary>
        Public Sub DoLayout(ByVal style As TSLayoutStyle)
            Try
                Cursor.Current = Cursors.WaitCursor

                'make the nodes bigger
                ExpandNodeSizes()
                _bIgnoreMove = True
                graph.layout(style, False)


                RestoreNodeSizes()

            Catch ex As Exception
                Throw ex
            Finally
                _bIgnoreMove = False
                Cursor.Current = Cursors.Default
            End Try
        End Sub

        ''' <summary>
        ''' Before a layout, each node swaps its picture for a blank property view, which is kept in
        ''' info.View, and grows to fit its labels. The width becomes at least 80% of the widest
        ''' label and the height at least 1.5 times the node, or the tallest label if that is more.
        ''' A 320 × 320 node with a 600-unit label becomes 480 × 480. Every node in _Nodes must
        ''' carry CVNodeInfo.
        ''' </summary>
        Private Sub ExpandNodeSizes()

            Dim info As CVNodeInfo = Nothing
            Dim lw As Double = 0, lh As Double = 0, w As Double = 0, h As Double = 0
            Dim nv As TSEPropertyNodeView = Nothing

            'expand the nodes to fit their labels
            For Each node As TSNode In _Nodes
                w = node.width
                h = node.height * 1.5

                info = CType(node.userObject, CVNodeInfo)
                info.View = node.view
                nv = CType(factory.newNodeView("TomSawyer.DefaultExtFactory#TSEPropertyNodeView"), TSEPropertyNodeView)
                node.attachView(nv, True)

                For Each lbl As TSNodeLabel In info.Labels
                    lw = lbl.width * 0.8
                    lh = lbl.height

                    If lw > w Then w = lw
                    If lh > h Then h = lh
                Next
                node.resize(CType(w, Integer), CType(h, Integer), False)

            Next
        End Sub

        ''' <summary>
        ''' Puts back the view saved by ExpandNodeSizes and resets every node, fold nodes included,
        ''' to 320 units square. Labels are laid out again and lifted by 8 × 10 / 1.5, truncated to
        ''' 53 units.
        ''' </summary>
        Private Sub RestoreNodeSizes()
            Dim info As CVNodeInfo = Nothing

            For Each node As TSNode In _Nodes                 'Restore the original view, and size
                info = DirectCast(node.userObject, CVNodeInfo)
                node.attachView(info.View, True)
                node.resize(CType(32 * _Inflation, Integer), CType(32 * _Inflation, Integer), False)
                info.View = Nothing

                'Adjust the labels
                node.layoutLabelsInList(node.labelList, TSLabelLayoutQuality.lqShowAll, 1000)
                For Each lbl As TSNodeLabel In info.Labels
                    lbl.move(0, CType(-8 * _Inflation / 1.5, Integer), False)

                Next
            Next

        End Sub


        ''' <summary>
        ''' Fits the view to the diagram. With a fixed percentage it only recentres on the
        ''' envelope's x and y at that percentage. Otherwise it makes legend room and then zooms,
        ''' animated or direct; a direct zoom is followed by ExtendView when the legend is on.
        ''' </summary>
        Public Sub ZoomToCurrentGraph()
            Dim rect As TSRect = Nothing

            rect = GetVisibleEnvelope()

            If Not rect Is Nothing Then
                If _ZoomPct > 0 Then
                    ZoomToPct(rect.x, rect.y)
                    Exit Sub
                End If
                If _bShowLegend Then
                    rect = ExtendRect(rect)
                End If
                If _bSmooth Then
                    ' Set for the animated zoom; the final zoom tick clears it.
                    _bIgnoreMove = True
                    BeginZoom(rect)
                    Return
                Else
                    Zoom(rect)
                    If _bShowLegend Then
                        ExtendView()
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' A cy of 0 means the y of the current page centre is kept only when cx is also 0; with a
        ''' nonzero cx the centre y becomes 0.
        ''' </summary>
        Public Sub ZoomToPct(ByVal cx As Double)
            ZoomToPct(cx, 0)
        End Sub


        ''' <summary>
        ''' Both zero means keep the current page centre. This also means the origin itself cannot
        ''' be asked for as a centre.
        ''' </summary>
        Public Sub ZoomToPct()
            ZoomToPct(0, 0)
        End Sub

        ''' <summary>
        ''' In fixed mode the half-extents are pixels × _Inflation / 2, divided by the percentage /
        ''' 100. For an 800 × 600 control at 200% that gives dx 2000 and dy 1500, a 4000 × 3000
        ''' rectangle around the centre. In fit mode the target is the envelope plus legend room.
        ''' Updates are suspended during the change and the caller's setting is put back at the end.
        ''' </summary>
        Public Sub ZoomToPct(ByVal cx As Double, ByVal cy As Double)
            Dim r As TSRect = Nothing
            Dim bOldUpdate As Boolean = False, w As Double = 0, h As Double = 0

            If Not _bCreated Then Return

            bOldUpdate = Me.SuspendUpdate
            Me.SuspendUpdate = True
            If _ZoomPct > 0 Then
                Dim x As Double = 0, y As Double = 0, dx As Double = 0, dy As Double = 0

                r = GetCurrentRect()
                dx = (Me.Width * _Inflation) / 2
                dy = (Me.Height * _Inflation) / 2
                dx = dx / (_ZoomPct / 100)
                dy = dy / (_ZoomPct / 100)

                If cx <> 0 OrElse cy <> 0 Then
                    x = cx
                    y = cy
                Else
                    ' Integer division gives the current page centre in whole logical units.
                    x = (r.left + r.right) \ 2
                    y = (r.top + r.bottom) \ 2

                End If
                r = factory.newRect(CType(x - dx, Integer), CType(y + dy, Integer), CType(x + dx, Integer), CType(y - dy, Integer))
            Else
                r = GetVisibleEnvelope()
                If _bShowLegend Then r = ExtendRect(r)
            End If

            If _bSmooth Then
                BeginZoom(r)
            Else
                ' A zoom made by code must not overwrite _ZoomPct; Zoom clears the flag again
                ' afterwards.
                _bNoCalcZoom = True
                Zoom(r)
            End If
            ' If this restores False, the SuspendUpdate setter redraws once.
            Me.SuspendUpdate = bOldUpdate
        End Sub


        ''' <summary>
        ''' Starts an animation from the current page toward dest. _bNoCalcZoom stays set until the
        ''' final tick, so the intermediate frames never change _ZoomPct.
        ''' </summary>
        Private Sub BeginZoom(ByVal dest As TSRect)
            _InitRect = GetCurrentRect()
            _DestRect = dest
            _bNoCalcZoom = True
            _iZoomStep = 0
            _ZoomTimer.Enabled = True

        End Sub

        ''' <summary>
        ''' Ignores Nothing. In fit mode it forces _bNoCalcZoom so that the zoom does not turn into
        ''' a fixed percentage; in fixed mode it keeps whatever the caller set. The flag is always
        ''' clear when Zoom returns.
        ''' </summary>
        Private Sub Zoom(ByVal r As TSRect)

            If Not r Is Nothing Then
                If _ZoomPct < 0 Then
                    _bNoCalcZoom = True
                End If
                GraphEditor.zoomToRect(r)
                _bNoCalcZoom = False
            End If
        End Sub
        ''' <summary>
        ''' Unites the bounding rectangles of every visible node in _Nodes that carries CVNodeInfo,
        ''' together with its labels. Hidden nodes and legend nodes are left out. When nothing
        ''' qualifies, the current page is returned, so callers never receive Nothing.
        ''' </summary>
        Private Function GetVisibleEnvelope() As TSRect
            Dim rect As TSRect = Nothing, lbl As TSLabel = Nothing, info As CVNodeInfo = Nothing

            For Each node As TSNode In _Nodes
                If TypeOf node.userObject Is CVNodeInfo Then
                    If node.visible Then
                        If rect Is Nothing Then
                            rect = node.getBoundingRect(False)
                        Else
                            rect.createUnion(node.getBoundingRect(False))
                        End If
                        info = DirectCast(node.userObject, CVNodeInfo)

                        'modify the rectangle to include the labels
                        For Each lbl In info.Labels
                            rect.createUnion(lbl.getBoundingRect(False))
                        Next
                    End If
                End If
            Next

            If rect Is Nothing Then
                rect = GetCurrentRect()
            End If

            Return rect
        End Function

        ''' <summary>
        ''' On steps 1 to 4 it zooms to a rectangle at step/5 of the way between the start and the
        ''' target, for example a left edge going from 0 toward 1000 passes 200, 400, 600 and 800.
        ''' Step 5 zooms to the exact target, stops the timer, clears both flags, and runs any
        ''' pending highlight.
        ''' </summary>
        Private Sub _ZoomTimer_Tick(ByVal sender As Object, ByVal e As EventArgs)
            Dim lPCT As Double = 0, destRect As TSRect = Nothing, bOldSmooth As Boolean = False
            _iZoomStep = _iZoomStep + 1
            If _iZoomStep >= _iZoomSteps Then
                Zoom(_DestRect)
                _ZoomTimer.Enabled = False
                _Graph.Refresh()
                _bIgnoreMove = False
                _bNoCalcZoom = False

                If Not _HighlightWhenFinished Is Nothing Then
                    bOldSmooth = _bSmooth
                    ' Smoothing is switched off for the call so that the pending highlight blinks
                    ' at once instead of starting a second animation.
                    _bSmooth = False
                    HighlightNode(_HighlightWhenFinished)
                    _bSmooth = bOldSmooth
                    _HighlightWhenFinished = Nothing
                End If

            Else
                ' Nothing to interpolate when BeginZoom has not supplied both rectangles.
                If _DestRect Is Nothing OrElse _InitRect Is Nothing Then
                    Return
                End If
                lPCT = Convert.ToDouble(_iZoomStep) / Convert.ToDouble(_iZoomSteps)
                destRect = factory.newRect(CType(_InitRect.left + ((_DestRect.left - _InitRect.left) * lPCT), Integer), CType(_InitRect.top + ((_DestRect.top - _InitRect.top) * lPCT), Integer), CType(_InitRect.right + ((_DestRect.right - _InitRect.right) * lPCT), Integer), CType(_InitRect.bottom + ((_DestRect.bottom - _InitRect.bottom) * lPCT), Integer))
                GraphEditor.zoomToRect(destRect)

            End If

        End Sub

        ''' <summary>
        ''' Percentage = pixels per logical unit × _Inflation × 100, using the larger of the two
        ''' axes. 800 pixels showing 8000 units gives 0.1 × 10 × 100 = 100; showing 4000 units gives
        ''' 200.
        ''' </summary>
        Private Sub CalcZoomPct()
            Dim r As TSRect = Nothing, dw As Double = 0, dh As Double = 0

            r = GetCurrentRect()

            dw = Convert.ToDouble(Width) / Convert.ToDouble(r.width)
            dh = Convert.ToDouble(Height) / Convert.ToDouble(r.height)
            _ZoomPct = System.Math.Max(dw, dh) * _Inflation * 100

        End Sub

        ''' <summary>
        ''' Envelope size in screen pixels at 100% zoom; 4000 × 3000 logical units gives 400 × 300.
        ''' </summary>
        Public Function GetDiagramSize() As System.Drawing.Size
            Dim rect As TSRect = Nothing

            rect = GetVisibleEnvelope()


            Return New Size(CType(rect.width / _Inflation, Integer), CType(rect.height / _Inflation, Integer))
        End Function
        ''' <summary>
        ''' Writes the diagram into a flat dictionary: view settings, the featured component, the
        ''' page bounds, then one set of NodeN keys per node (name, type, layer for attributes,
        ''' position, collapsed flag, labels) and EdgeN keys per edge (source, target, point list).
        ''' Components are written by name and type so LoadState can find them again through
        ''' GetComponent. Fold nodes and their edges are left out.
        ''' </summary>
        Public Sub SaveState(ByVal state As IDictionary)
            Dim edges As New ArrayList
            Dim plist As TSDList = Nothing
            Dim aKey As String = Nothing
            Dim eKey As String = Nothing, pKey As String = Nothing, optname As String = Nothing, edgenames As String = Nothing
            Dim labeli As Integer = 0, count As Integer = 0, edgei As Integer = 0, ptct As Integer = 0
            Dim sourceNode As TSNode = Nothing, targetNode As TSNode = Nothing
            Dim info As CVNodeInfo = Nothing, sinfo As CVNodeInfo = Nothing, tinfo As CVNodeInfo = Nothing
            Dim p As New Point
            ' Display flags are written as their integer value, while ZoomRelation is written as
            ' its enum name, which LoadState matches by text.
            state("Flags") = (CInt(_DisplayFlags)).ToString
            state("ZoomRelation") = _ZoomRelation.ToString
            state("Smooth") = _bSmooth.ToString
            state("ZoomPct") = _ZoomPct.ToString
            state("Legend") = ShowLegend.ToString
            state("Layout") = CInt(graph.layoutStyle).ToString
            state("MaxDistance") = MaxDistance.ToString

            If _categories IsNot Nothing Then
                ' Stores the ArrayList itself, not a copy, so later changes to the filter show in
                ' the saved dictionary.
                state("Category") = _categories
            ElseIf state.Contains("Category") Then
                state.Remove("Category")
            End If
            'featured object
            If _Featured Is Nothing Then
                ' With no featured object, any feature keys left from an earlier save are removed.
                state.Remove("FeatureType")
                state.Remove("FeatureName")
                state.Remove("FeatureLayer")
            Else
                state("FeatureType") = _Featured.ComponentType.ToString
                state("FeatureName") = _Featured.Name
                If _Featured.ComponentType = ecv_ComponentType.Attribute Then
                    ' Only attributes need a layer to be found again, since attribute names are
                    ' looked up inside their layer.
                    state("FeatureLayer") = CType(_Featured, ICVAttribute).Layer.Name

                End If

            End If


            Dim xf As TSTransform = GraphEditor.transform

            ' The page bounds are stored as Double values, not strings; LoadState converts them
            ' with CStr.
            state("X1") = GraphEditor.rangeModel.xPageMin
            state("Y1") = GraphEditor.rangeModel.yPageMin
            state("X2") = GraphEditor.rangeModel.xPageMax
            state("Y2") = GraphEditor.rangeModel.yPageMax

            ' The count includes fold nodes, which the loop below skips, so it can exceed the
            ' number of NodeN entries. Indexes stay contiguous because count grows only for
            ' written nodes.
            state("Nodes") = _Nodes.Count.ToString


            For Each node As TSNode In _Nodes
                If TypeOf node.userObject Is CVNodeInfo Then
                    optname = "Node" & count.ToString
                    info = DirectCast(node.userObject, CVNodeInfo)
                    ' Fold nodes are rebuilt from the Collapsed flags, so they are not written
                    ' themselves.
                    If info.FoldNode Then
                        Continue For
                    End If

                    state(optname & "Name") = info.Key.Name

                    state(optname & "Type") = info.Key.ComponentType.ToString

                    If info.Key.ComponentType = ecv_ComponentType.Attribute Then
                        state(optname & "Layer") = CType(info.Key, ICVAttribute).Layer.Name

                    End If

                    state(optname & "X") = node.x.ToString
                    state(optname & "Y") = node.y.ToString
                    ' Only original layer nodes carry Collapsed, set by FoldLayer; a stale flag
                    ' from an earlier save is removed.
                    If info.Collapsed Then
                        state(optname & "Collapsed") = "True"
                    Else
                        state.Remove(optname & "Collapsed")
                    End If
                    labeli = 0
                    state(optname & "Labels") = info.Labels.Count
                    For Each lbl As TSNodeLabel In info.Labels
                        aKey = optname & "Label" & labeli.ToString
                        state(aKey & "Name") = lbl.name
                        ' A folded label reads 0,0, so the position FoldLayer stored before
                        ' folding is written instead.
                        If lbl.x = 0 AndAlso lbl.y = 0 AndAlso TypeOf lbl.userObject Is Point Then
                            p = CType(lbl.userObject, Point)
                            state(aKey & "X") = p.X.ToString
                            state(aKey & "Y") = p.Y.ToString
                        Else
                            state(aKey & "X") = lbl.x.ToString
                            state(aKey & "Y") = lbl.y.ToString
                        End If

                        labeli += 1
                    Next
                    ' Edges are gathered from every written node's in and out lists with
                    ' duplicates removed, so an edge between two drawn nodes is written once.
                    For Each ed As TSEdge In info.InEdges
                        If Not edges.Contains(ed) Then edges.Add(ed)
                    Next
                    For Each ed As TSEdge In info.OutEdges
                        If Not edges.Contains(ed) Then edges.Add(ed)
                    Next
                    count += 1
                End If
            Next
            state("Edges") = edges.Count.ToString
            For Each edge As TSEdge In edges
                optname = "Edge" & edgei.ToString
                'Get the actual nodes
                sourceNode = DirectCast(edge.sourceNode, TSNode)
                targetNode = DirectCast(edge.targetNode, TSNode)

                'get their infos
                sinfo = DirectCast(sourceNode.userObject, CVNodeInfo)
                tinfo = DirectCast(targetNode.userObject, CVNodeInfo)

                ' An edge touching a fold node is skipped before edgei grows, so the EdgeN indexes
                ' stay contiguous while the Edges count may be higher.
                If sinfo.FoldNode OrElse tinfo.FoldNode Then
                    Continue For
                End If

                state(optname & "SourceName") = sinfo.Key.Name
                state(optname & "SourceType") = sinfo.Key.ComponentType.ToString
                If sinfo.Key.ComponentType = ecv_ComponentType.Attribute Then
                    state(optname & "SourceLayer") = CType(sinfo.Key, ICVAttribute).Layer.Name

                End If

                state(optname & "TargetName") = tinfo.Key.Name
                state(optname & "TargetType") = tinfo.Key.ComponentType.ToString
                If tinfo.Key.ComponentType = ecv_ComponentType.Attribute Then
                    state(optname & "TargetLayer") = CType(tinfo.Key, ICVAttribute).Layer.Name

                End If
                ptct = 0
                ' LoadState reads only points 1 to count - 2, so the first and last points written
                ' here are not used again.
                plist = edge.buildPointList
                state(optname & "Points") = plist.length.ToString
                For Each pt As TSPoint In plist
                    pKey = optname & "Point" & ptct.ToString
                    state(pKey & "X") = pt.x.ToString
                    state(pKey & "Y") = pt.y.ToString
                    ptct += 1
                Next
                edgei += 1

            Next

        End Sub
        ''' <summary>
        ''' Rebuilds a saved diagram exactly as written, without calling FeatureObject. It clears
        ''' the canvas, restores settings with defaults for missing keys, resolves the featured
        ''' object, and re-adds nodes, labels and edges at their saved positions. Then it restores
        ''' the page and the legend and finally folds collapsed layers. An exception ends the load
        ''' silently at that point.
        ''' </summary>
        Public Sub LoadState(ByVal state As IDictionary)
            'load preferences

            Dim bOldState As Boolean = False
            Dim nodeCt As Integer = 0, labelCt As Integer = 0, lct As Integer = 0, EdgeCt As Integer = 0, PointCt As Integer = 0, pointi As Integer = 0
            Dim nodei As Integer = 0, edgei As Integer = 0
            Dim node As TSNode = Nothing, edge As TSEdge = Nothing, dl As TSDList = Nothing, pt As TSPoint = Nothing
            Dim source As ICVAnalysisComponent = Nothing, target As ICVAnalysisComponent = Nothing, info As CVNodeInfo = Nothing, lbl As TSLabel = Nothing
            Dim collapse As New ArrayList

            Dim layerName As String = Nothing, typeName As String = Nothing, name As String = Nothing, key As String = Nothing

            bOldState = _bCreated
            ' With _bCreated False, ZoomToPct and the SuspendUpdate setter do nothing during the
            ' load; the earlier value is put back at the end.
            _bCreated = False
            Try
                ClearGraph()

                ' Category may come back as the ArrayList SaveState wrote or as a single string,
                ' which becomes a one-item list. A missing key leaves the current filter
                ' unchanged.
                Dim o As Object = state("Category")
                If Not o Is Nothing Then
                    If o.GetType.Equals(GetType(ArrayList)) Then
                        Me._categories = CType(o, ArrayList)
                    Else
                        Me._categories = New ArrayList
                        _categories.Add(CStr(o))
                    End If
                End If

                ' The saved MaxDistance becomes the zoom depth RefreshGraph will use; a missing
                ' key gives -1.
                If state("MaxDistance") Is Nothing Then
                    _iZoomLevel = -1
                Else
                    _iZoomLevel = Integer.Parse(CStr(state("MaxDistance")))
                End If
                If state("Layout") Is Nothing Then
                    _StoredLayoutType = TSLayoutStyle.slsCircular
                Else
                    _StoredLayoutType = CType(Integer.Parse(CStr(state("Layout"))), TSLayoutStyle)
                    If _StoredLayoutType = TSLayoutStyle.slsUserDefined Then _StoredLayoutType = TSLayoutStyle.slsCircular
                End If
                If state("Flags") Is Nothing Then
                    _DisplayFlags = ecv_GraphDisplayFlags.AllComponents

                Else
                    _DisplayFlags = CType(Integer.Parse(CStr(state("Flags"))), ecv_GraphDisplayFlags)


                End If
                If state("ZoomRelation") Is Nothing Then
                    _ZoomRelation = ecv_LinkType.All
                Else
                    ' Text that matches none of the three names leaves the current relation
                    ' unchanged.
                    Select Case CStr(state("ZoomRelation"))
                        Case "All"
                            _ZoomRelation = ecv_LinkType.All
                        Case "Dependents"
                            _ZoomRelation = ecv_LinkType.Dependents
                        Case "Precedents"
                            _ZoomRelation = ecv_LinkType.Precedents
                    End Select
                End If
                If state("Smooth") Is Nothing Then
                    ' A missing Smooth key means no animation, unlike the field's default of True.
                    _bSmooth = False
                Else
                    _bSmooth = Boolean.Parse(CStr(state("Smooth")))
                End If
                If state("ZoomPct") Is Nothing Then
                    _ZoomPct = -1
                Else
                    _ZoomPct = Double.Parse(CStr(state("ZoomPct")))
                End If
                If state("FeatureType") Is Nothing Then
                    _Featured = Nothing
                Else
                    name = CStr(state("FeatureName"))
                    typeName = CStr(state("FeatureType"))
                    layerName = CStr(state("FeatureLayer"))
                    _Featured = GetComponent(name, typeName, layerName)
                End If

                'Display the Nodes
                If Not state("Nodes") Is Nothing Then
                    ' Walks NodeN indexes up to the saved count. Indexes with no entries, or names
                    ' no longer in the analysis, resolve to Nothing, and AddNode then adds
                    ' nothing.
                    nodeCt = Integer.Parse(CStr(state("Nodes")))
                    nodei = 0
                    While nodei < nodeCt
                        key = "Node" & nodei.ToString

                        name = CStr(state(key & "Name"))
                        typeName = CStr(state(key & "Type"))
                        layerName = CStr(state(key & "Layer"))
                        'Add the node
                        node = AddNode(GetComponent(name, typeName, layerName))
                        ' The freshly added node already has the labels SetNodeInfo gave it; the
                        ' saved ones below rename those and add any that are missing.
                        If Not node Is Nothing Then
                            'set the rest of the values
                            node.x = Convert.ToInt32(Double.Parse(CStr(state(key & "X"))))
                            ' Saved coordinates are parsed as Double and rounded to Integer by
                            ' Convert.ToInt32.
                            node.y = Convert.ToInt32(Double.Parse(CStr(state(key & "Y"))))
                            info = DirectCast(node.userObject, CVNodeInfo)
                            If Not state(key & "Collapsed") Is Nothing Then
                                ' Collapsed layers are only recorded here; folding waits until
                                ' every node and edge exists.
                                If Boolean.Parse(CStr(state(key & "Collapsed"))) Then collapse.Add(info)
                            End If

                            labelCt = Integer.Parse(CStr(state(key & "Labels")))
                            lct = 0
                            While lct < labelCt
                                key = "Node" & nodei.ToString & "Label" & lct.ToString

                                name = CStr(state(key & "Name"))

                                'add the label if it doesn't already exist
                                If info.Labels.Count <= lct Then
                                    ' Labels beyond those SetNodeInfo created are added here, such
                                    ' as an attribute's layer label.
                                    lbl = node.addLabel(name)
                                Else
                                    lbl = CType(info.Labels(lct), TSNodeLabel)
                                    lbl.name = name
                                End If

                                ' The label position is set from the saved values, which are the
                                ' pre-fold positions when the label was folded at save time.
                                lbl.x = Convert.ToInt32(Double.Parse(CStr(state(key & "X"))))
                                lbl.y = Convert.ToInt32(Double.Parse(CStr(state(key & "Y"))))

                                lct += 1
                            End While

                        End If
                        nodei += 1
                    End While
                End If
                If Not state("Edges") Is Nothing Then
                    EdgeCt = Integer.Parse(CStr(state("Edges")))
                    edgei = 0
                    While edgei < EdgeCt
                        'sourceName, sourceType, sourceLayer, targetName, targetType, targetLayer, points
                        key = "Edge" & edgei.ToString

                        name = CStr(state(key & "SourceName"))
                        typeName = CStr(state(key & "SourceType"))
                        layerName = CStr(state(key & "SourceLayer"))
                        'get source
                        source = GetComponent(name, typeName, layerName)

                        name = CStr(state(key & "TargetName"))
                        typeName = CStr(state(key & "TargetType"))
                        layerName = CStr(state(key & "TargetLayer"))

                        target = GetComponent(name, typeName, layerName)

                        ' An edge whose source or target no longer exists in the analysis is
                        ' skipped.
                        If Not target Is Nothing AndAlso Not source Is Nothing Then
                            'add new link
                            edge = LinkNodes(source, target)
                            PointCt = Integer.Parse(CStr(state(key & "Points")))
                            If PointCt > 0 Then
                                dl = factory.newPointList
                                ' Only interior bend points are read: with Points = 4, indexes 1
                                ' and 2 are used, and the endpoints come from the nodes
                                ' themselves.
                                pointi = 1
                                While pointi <= PointCt - 2
                                    key = "Edge" & edgei.ToString & "Point" & pointi.ToString
                                    pt = factory.newPoint(0, 0)
                                    pt.x = Convert.ToInt32(Double.Parse(CStr(state(key & "X"))))
                                    pt.y = Convert.ToInt32(Double.Parse(CStr(state(key & "Y"))))

                                    dl.append(pt, True)
                                    pointi += 1
                                End While
                                ' A saved edge with no points keeps the route LinkNodes gave it.
                                edge.reroute(dl, False)
                            End If
                        End If
                        edgei += 1
                    End While
                End If
                ' Restores the saved page, with the stored maximum y as the top and the minimum y
                ' as the bottom.
                If Not state("X1") Is Nothing Then
                    Dim x1 As Double = 0
                    Dim y1 As Double = 0
                    Dim x2 As Double = 0
                    Dim y2 As Double = 0
                    x1 = Double.Parse(CStr(state("X1")))
                    y1 = Double.Parse(CStr(state("Y1")))
                    x2 = Double.Parse(CStr(state("X2")))
                    y2 = Double.Parse(CStr(state("Y2")).ToString)
                    Zoom(factory.newRect(CType(x1, Integer), CType(y2, Integer), CType(x2, Integer), CType(y1, Integer)))
                End If

                ' Going through the property means a restored legend also widens the view through
                ' ExtendView.
                If Not state("Legend") Is Nothing Then ShowLegend = Boolean.Parse(CStr(state("Legend")))

                ' Folding last lets each fold copy the restored edges of its attributes; only
                ' layer keys are folded.
                For Each i As CVNodeInfo In collapse
                    info = i
                    If (TypeOf i.Key Is ICVLayer) Then FoldLayer(CType(i.Key, ICVLayer))
                Next
            Catch
            End Try

            _bCreated = bOldState
        End Sub


        ''' <summary>
        ''' Finds a component by the type name that ComponentType.ToString produces. An attribute is
        ''' looked up inside its layer. An unknown type gives Nothing, and any exception from a
        ''' missing name or layer also gives Nothing.
        ''' </summary>
        Private Function GetComponent(ByVal sName As String, ByVal sType As String, ByVal sLayer As String) As ICVAnalysisComponent
            Try
                Select Case sType
                    Case "Alert"
                        Return _Analysis.Alerts.Item(sName)
                    Case "Assumption"
                        Return _Analysis.Assumptions.Item(sName)

                    Case "Attribute"

                        Return _Analysis.Layers.Item(sLayer).Attributes.Item(sName)
                    Case "Chart"
                        Return _Analysis.Charts.Item(sName)
                    Case "Indicator"
                        Return _Analysis.Indicators.Item(sName)
                    Case "Layer"
                        Return _Analysis.Layers.Item(sName)

                End Select
                Return Nothing
            Catch
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Shows the editor's own about box.
        ''' </summary>
        Public Sub AboutBox()
            _Graph.AboutBox()
        End Sub

        ''' <summary>
        ''' Registers one more license key with the editor; InitLicense already runs at creation.
        ''' </summary>
        Public Sub addLicense(ByVal keyString As String)
            _Graph.addLicense(keyString)
        End Sub
#Region "Tom Sawyer Functionality Exposure"
        ''' <summary>
        ''' The members from here to the end of the region forward straight to the wrapped editor.
        ''' Shorter overloads fill in the trailing arguments with fixed defaults.
        ''' </summary>
        Public Sub blinkSelectedObjects()
            _Graph.blinkSelectedObjects()
        End Sub

        Public Function buildListTouchingRect(ByVal rect As TSRect, ByVal graph As TSGraph) As TSDList
            Return _Graph.buildListTouchingRect(rect, graph)
        End Function

        Public Property catchAllKeys() As Boolean
            Get
                Return _Graph.catchAllKeys
            End Get
            Set(ByVal Value As Boolean)
                ' Ignored until the control is created, so a value set earlier is lost rather than
                ' applied later.
                If _bCreated Then
                    _Graph.catchAllKeys = Value
                End If
            End Set
        End Property

        Public Sub centerPageAt(ByVal x As Double, ByVal y As Double)
            _Graph.centerPageAt(x, y)
        End Sub

        Public Function checkLicense(ByVal featureName As TSLicenseFeature) As Boolean
            Return _Graph.checkLicense(featureName)
        End Function

        Public Sub clearLicenses()
            _Graph.clearLicenses()
        End Sub

        Public Function connectorAtPoint(ByVal x As Integer, ByVal y As Integer, ByVal startGraph As TSGraph) As TSConnector
            Return connectorAtPoint(x, y, startGraph, False)
        End Function

        Public Function connectorAtPoint(ByVal x As Integer, ByVal y As Integer, ByVal startGraph As TSGraph, ByVal deep As Boolean) As TSConnector
            Return _Graph.connectorAtPoint(x, y, startGraph, deep)
        End Function

        Public Function copyToClipboard(ByVal logicalGraphRect As TSRect) As Boolean
            ' Defaults: natural size, selected objects only, no enhanced metafile, and
            ' transparent.
            Return copyToClipboard(logicalGraphRect, 0, 0, True, False, True)
        End Function

        Public Function copyToClipboard(ByVal logicalGraphRect As TSRect, ByVal imageWidth As Integer) As Boolean
            Return copyToClipboard(logicalGraphRect, imageWidth, 0, True, False, True)
        End Function

        Public Function copyToClipboard(ByVal logicalGraphRect As TSRect, ByVal imageWidth As Integer, ByVal imageHeight As Integer) As Boolean
            Return copyToClipboard(logicalGraphRect, imageWidth, imageHeight, True, False, True)
        End Function
        Public Function copyToClipboard(ByVal logicalGraphRect As TSRect, ByVal imageWidth As Integer, ByVal imageHeight As Integer, ByVal selectedObjectsOnly As Boolean) As Boolean
            Return copyToClipboard(logicalGraphRect, imageWidth, imageHeight, selectedObjectsOnly, False, True)
        End Function
        Public Function copyToClipboard(ByVal logicalGraphRect As TSRect, ByVal imageWidth As Integer, ByVal imageHeight As Integer, ByVal selectedObjectsOnly As Boolean, ByVal enhancedMetafile As Boolean) As Boolean
            Return copyToClipboard(logicalGraphRect, imageWidth, imageHeight, selectedObjectsOnly, enhancedMetafile, True)
        End Function

        Public Function copyToClipboard(ByVal logicalGraphRect As TSRect, ByVal imageWidth As Integer, ByVal imageHeight As Integer, ByVal selectedObjectsOnly As Boolean, ByVal enhancedMetafile As Boolean, ByVal transparent As Boolean) As Boolean
            Return _Graph.copyToClipboard(logicalGraphRect, imageWidth, imageHeight, selectedObjectsOnly, enhancedMetafile, transparent)
        End Function


        Public Property cutCopyPasteControl() As TSCutCopyPasteControl
            Get
                Return _Graph.cutCopyPasteControl
            End Get
            Set(ByVal Value As TSCutCopyPasteControl)
                _Graph.cutCopyPasteControl = Value
            End Set
        End Property

        Public Sub deleteSelected()
            _Graph.deleteSelected()
        End Sub

        Public Function devicePoint() As TSPoint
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
                ' Like the other guarded setters, a value set before creation is dropped.
                If _bCreated Then
                    _Graph.disableWarningOnDelete = Value
                End If
            End Set
        End Property

        Public Property displayPreferences() As TSDisplayPreferences
            Get
                Return _Graph.displayPreferences
            End Get
            Set(ByVal Value As TSDisplayPreferences)
                _Graph.displayPreferences = Value
            End Set
        End Property

        Public Property displayPreferencesDialog() As TSDisplayPreferencesDialog
            Get
                Return _Graph.displayPreferencesDialog
            End Get
            Set(ByVal Value As TSDisplayPreferencesDialog)
                _Graph.displayPreferencesDialog = Value
            End Set
        End Property

        Public Function edgeAtPoint(ByVal x As Integer, ByVal y As Integer, ByVal startGraph As TSGraph) As TSEdge
            Return edgeAtPoint(x, y, startGraph, False)
        End Function

        Public Function edgeAtPoint(ByVal x As Integer, ByVal y As Integer, ByVal startGraph As TSGraph, ByVal deep As Boolean) As TSEdge
            Return _Graph.edgeAtPoint(x, y, startGraph, deep)
        End Function


        Public Property enableKeyEventsDuringDrag() As Boolean
            Get
                Return _Graph.enableKeyEventsDuringDrag
            End Get
            Set(ByVal Value As Boolean)
                If _bCreated Then
                    _Graph.enableKeyEventsDuringDrag = Value
                End If
            End Set
        End Property
        Public Sub enableScrollBars(ByVal scrollBarType As TSScrollBarType)
            enableScrollBars(scrollBarType, True)
        End Sub
        Public Sub enableScrollBars()
            enableScrollBars(TSScrollBarType.sbtBoth, True)
        End Sub

        Public Sub enableScrollBars(ByVal scrollBarType As TSScrollBarType, ByVal bEnable As Boolean)
            _Graph.enableScrollBars(scrollBarType, bEnable)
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

        ''' <summary>
        ''' Every bare factory call in this class goes through this property to the editor's current
        ''' factory, so replacing it changes how new nodes, views and rectangles are made.
        ''' </summary>
        Public Property factory() As TSObjectFactory
            Get
                Return _Graph.factory
            End Get
            Set(ByVal Value As TSObjectFactory)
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

        Public Sub getQuickKey(ByVal action As TSQuickKeyAction, ByRef key As Integer, ByRef modKeys As TSModKey)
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

        Public Function getToolTipMargins() As TSRect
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

        ''' <summary>
        ''' Every bare graph call in this class uses this property, so assigning another graph
        ''' redirects all node and edge handling to it.
        ''' </summary>
        Public Property graph() As TSGraph
            Get
                Return _Graph.graph
            End Get
            Set(ByVal Value As TSGraph)
                _Graph.graph = Value
            End Set
        End Property

        Public Function graphAtPoint(ByVal x As Integer, ByVal y As Integer) As TSGraph
            Return _Graph.graphAtPoint(x, y)
        End Function

        Public ReadOnly Property graphDisplay() As TSGraphDisplay
            Get
                Return _Graph.graphDisplay
            End Get
        End Property

        Public Property graphManager() As TSGraphManager
            Get
                Return _Graph.graphManager
            End Get
            Set(ByVal Value As TSGraphManager)
                _Graph.graphManager = Value
            End Set
        End Property


        Public Function graphObjectAtPoint(ByVal x As Integer, ByVal y As Integer, ByVal startGraph As TSGraph) As TSGraphObject
            Return graphObjectAtPoint(x, y, startGraph, False)
        End Function
        Public Function graphObjectAtPoint(ByVal x As Integer, ByVal y As Integer, ByVal startGraph As TSGraph, ByVal deep As Boolean) As TSGraphObject
            Return _Graph.graphObjectAtPoint(x, y, startGraph, deep)
        End Function

        Public ReadOnly Property hWnd() As Integer
            Get
                Return _Graph.hWnd
            End Get
        End Property

        Public Sub inPlaceTextEdit(ByVal graphObject As TSGraphObject, ByVal logicalPoint As TSPoint)
            _Graph.inPlaceTextEdit(graphObject, logicalPoint)
        End Sub

        Public Sub invalidateDeviceRect(ByVal rect As TSRect)
            invalidateDeviceRect(rect, False)
        End Sub

        Public Sub invalidateDeviceRect(ByVal rect As TSRect, ByVal immediateUpdate As Boolean)
            _Graph.invalidateDeviceRect(rect, immediateUpdate)
        End Sub


        Public Sub invalidateLogicalRect(ByVal logicalRect As TSRect)
            invalidateLogicalRect(logicalRect, False)
        End Sub

        Public Sub invalidateLogicalRect(ByVal logicalRect As TSRect, ByVal immediateUpdate As Boolean)
            _Graph.invalidateLogicalRect(logicalRect, immediateUpdate)
        End Sub
        Public Function isScrollBarEnabled() As Boolean
            Return isScrollBarEnabled(TSScrollBarType.sbtBoth)
        End Function

        Public Function isScrollBarEnabled(ByVal scrollBarType As TSScrollBarType) As Boolean
            Return _Graph.isScrollBarEnabled(scrollBarType)
        End Function

        Public Function isTransparent(ByVal color As Integer) As Boolean
            Return _Graph.isTransparent(color)
        End Function

        Public Function labelAtPoint(ByVal x As Integer, ByVal y As Integer, ByVal startGraph As TSGraph) As TSLabel
            Return labelAtPoint(x, y, startGraph, False)
        End Function

        Public Function labelAtPoint(ByVal x As Integer, ByVal y As Integer, ByVal startGraph As TSGraph, ByVal deep As Boolean) As TSLabel
            Return _Graph.labelAtPoint(x, y, startGraph, deep)
        End Function

        Public Property layoutConstraintsDialog() As TSLayoutConstraintsDialog
            Get
                Return _Graph.layoutConstraintsDialog
            End Get
            Set(ByVal Value As TSLayoutConstraintsDialog)
                _Graph.layoutConstraintsDialog = Value
            End Set
        End Property

        Public Property layoutPropertiesDialog() As TSLayoutPropertiesDialog
            Get
                Return _Graph.layoutPropertiesDialog
            End Get
            Set(ByVal Value As TSLayoutPropertiesDialog)
                _Graph.layoutPropertiesDialog = Value
            End Set
        End Property

        Public Property licenseErrorText() As String
            Get
                Return _Graph.licenseErrorText
            End Get
            Set(ByVal Value As String)
                If _bCreated Then
                    _Graph.licenseErrorText = Value
                End If
            End Set
        End Property

        Public Function loadInputDialog(ByVal caption As String, ByVal prompt As String, ByRef buffer As String, ByVal dialogType As TSInputDialogType, ByVal min As Double) As Boolean
            ' An upper bound of 999999 is used when only a minimum is given.
            Return loadInputDialog(caption, prompt, buffer, dialogType, min, 999999)
        End Function

        Public Function loadInputDialog(ByVal caption As String, ByVal prompt As String, ByRef buffer As String, ByVal dialogType As TSInputDialogType) As Boolean
            ' Bounds of -999999 to 999999 stand for an unbounded input.
            Return loadInputDialog(caption, prompt, buffer, dialogType, -999999, 999999)
        End Function

        Public Function loadInputDialog(ByVal caption As String, ByVal prompt As String, ByRef buffer As String, ByVal dialogType As TSInputDialogType, ByVal min As Double, ByVal max As Double) As Boolean
            Return _Graph.loadInputDialog(caption, prompt, buffer, dialogType, min, max)
        End Function

        Public Sub loadPrintSetupDialog(ByVal showHelpButton As Boolean, ByVal showContextHelpButton As Boolean, ByVal helpFileName As String)
            ' The context help file defaults to tsedialog.hlp and the help file to tsedialog.chm
            ' in the shorter overloads.
            loadPrintSetupDialog(showHelpButton, showContextHelpButton, helpFileName, "tsedialog.hlp")
        End Sub
        Public Sub loadPrintSetupDialog(ByVal showHelpButton As Boolean, ByVal showContextHelpButton As Boolean)
            loadPrintSetupDialog(showHelpButton, showContextHelpButton, "tsedialog.chm", "tsedialog.hlp")
        End Sub
        Public Sub loadPrintSetupDialog(ByVal showHelpButton As Boolean)
            loadPrintSetupDialog(showHelpButton, True, "tsedialog.chm", "tsedialog.hlp")
        End Sub
        Public Sub loadPrintSetupDialog()
            loadPrintSetupDialog(True, True, "tsedialog.chm", "tsedialog.hlp")
        End Sub

        Public Sub loadPrintSetupDialog(ByVal showHelpButton As Boolean, ByVal showContextHelpButton As Boolean, ByVal helpFileName As String, ByVal contextHelpFileName As String)
            _Graph.loadPrintSetupDialog(showHelpButton, showContextHelpButton, helpFileName, contextHelpFileName)
        End Sub

        Public Sub loadPrintSetupDialogWithDefaults(ByVal showHelpButton As Boolean, ByVal showContextHelpButton As Boolean, ByVal helpFileName As String, ByVal contextHelpFileName As String, ByVal defaultPrintArea As TSPrintArea, ByVal defaultScaleBy As TSPrintScaleBy, ByVal defaultNumberOfPageColumns As Integer, ByVal defaultNumberOfPageRows As Integer, ByVal defaultPrintCaption As Boolean, ByVal defaultCaption As String, ByVal defaultCaptionColor As Integer, ByVal defaultCaptionLogFont As stdole.StdFont, ByVal defaultCaptionPosition As TSPrintCaptionPosition, ByVal defaultPrintBorder As Boolean, ByVal defaultMarginSize As Double, ByVal defaultBorderWidth As Double, ByVal defaultBorderColor As Integer, ByVal defaultPrintCropMarks As Boolean, ByVal defaultPrintPageNumbers As Boolean, ByVal defaultPrintBackground As Boolean)
            ' Each overload in this chain supplies the next trailing default, ending in the
            ' 21-argument call that reaches the editor; print grid always defaults to False.
            loadPrintSetupDialogWithDefaults(showHelpButton, showContextHelpButton, helpFileName, contextHelpFileName, defaultPrintArea, defaultScaleBy, defaultNumberOfPageColumns, defaultNumberOfPageRows, defaultPrintCaption, defaultCaption, defaultCaptionColor, defaultCaptionLogFont, defaultCaptionPosition, defaultPrintBorder, defaultMarginSize, defaultBorderWidth, defaultBorderColor, defaultPrintCropMarks, defaultPrintPageNumbers, defaultPrintBackground, False)
        End Sub
        Public Sub loadPrintSetupDialogWithDefaults(ByVal showHelpButton As Boolean, ByVal showContextHelpButton As Boolean, ByVal helpFileName As String, ByVal contextHelpFileName As String, ByVal defaultPrintArea As TSPrintArea, ByVal defaultScaleBy As TSPrintScaleBy, ByVal defaultNumberOfPageColumns As Integer, ByVal defaultNumberOfPageRows As Integer, ByVal defaultPrintCaption As Boolean, ByVal defaultCaption As String, ByVal defaultCaptionColor As Integer, ByVal defaultCaptionLogFont As stdole.StdFont, ByVal defaultCaptionPosition As TSPrintCaptionPosition, ByVal defaultPrintBorder As Boolean, ByVal defaultMarginSize As Double, ByVal defaultBorderWidth As Double, ByVal defaultBorderColor As Integer, ByVal defaultPrintCropMarks As Boolean, ByVal defaultPrintPageNumbers As Boolean)
            loadPrintSetupDialogWithDefaults(showHelpButton, showContextHelpButton, helpFileName, contextHelpFileName, defaultPrintArea, defaultScaleBy, defaultNumberOfPageColumns, defaultNumberOfPageRows, defaultPrintCaption, defaultCaption, defaultCaptionColor, defaultCaptionLogFont, defaultCaptionPosition, defaultPrintBorder, defaultMarginSize, defaultBorderWidth, defaultBorderColor, defaultPrintCropMarks, defaultPrintPageNumbers, False, False)
        End Sub
        Public Sub loadPrintSetupDialogWithDefaults(ByVal showHelpButton As Boolean, ByVal showContextHelpButton As Boolean, ByVal helpFileName As String, ByVal contextHelpFileName As String, ByVal defaultPrintArea As TSPrintArea, ByVal defaultScaleBy As TSPrintScaleBy, ByVal defaultNumberOfPageColumns As Integer, ByVal defaultNumberOfPageRows As Integer, ByVal defaultPrintCaption As Boolean, ByVal defaultCaption As String, ByVal defaultCaptionColor As Integer, ByVal defaultCaptionLogFont As stdole.StdFont, ByVal defaultCaptionPosition As TSPrintCaptionPosition, ByVal defaultPrintBorder As Boolean, ByVal defaultMarginSize As Double, ByVal defaultBorderWidth As Double, ByVal defaultBorderColor As Integer, ByVal defaultPrintCropMarks As Boolean)
            loadPrintSetupDialogWithDefaults(showHelpButton, showContextHelpButton, helpFileName, contextHelpFileName, defaultPrintArea, defaultScaleBy, defaultNumberOfPageColumns, defaultNumberOfPageRows, defaultPrintCaption, defaultCaption, defaultCaptionColor, defaultCaptionLogFont, defaultCaptionPosition, defaultPrintBorder, defaultMarginSize, defaultBorderWidth, defaultBorderColor, defaultPrintCropMarks, True, False, False)
        End Sub
        Public Sub loadPrintSetupDialogWithDefaults(ByVal showHelpButton As Boolean, ByVal showContextHelpButton As Boolean, ByVal helpFileName As String, ByVal contextHelpFileName As String, ByVal defaultPrintArea As TSPrintArea, ByVal defaultScaleBy As TSPrintScaleBy, ByVal defaultNumberOfPageColumns As Integer, ByVal defaultNumberOfPageRows As Integer, ByVal defaultPrintCaption As Boolean, ByVal defaultCaption As String, ByVal defaultCaptionColor As Integer, ByVal defaultCaptionLogFont As stdole.StdFont, ByVal defaultCaptionPosition As TSPrintCaptionPosition, ByVal defaultPrintBorder As Boolean, ByVal defaultMarginSize As Double, ByVal defaultBorderWidth As Double, ByVal defaultBorderColor As Integer)
            loadPrintSetupDialogWithDefaults(showHelpButton, showContextHelpButton, helpFileName, contextHelpFileName, defaultPrintArea, defaultScaleBy, defaultNumberOfPageColumns, defaultNumberOfPageRows, defaultPrintCaption, defaultCaption, defaultCaptionColor, defaultCaptionLogFont, defaultCaptionPosition, defaultPrintBorder, defaultMarginSize, defaultBorderWidth, defaultBorderColor, True, True, False, False)
        End Sub

        Public Sub loadPrintSetupDialogWithDefaults(ByVal showHelpButton As Boolean, ByVal showContextHelpButton As Boolean, ByVal helpFileName As String, ByVal contextHelpFileName As String, ByVal defaultPrintArea As TSPrintArea, ByVal defaultScaleBy As TSPrintScaleBy, ByVal defaultNumberOfPageColumns As Integer, ByVal defaultNumberOfPageRows As Integer, ByVal defaultPrintCaption As Boolean, ByVal defaultCaption As String, ByVal defaultCaptionColor As Integer, ByVal defaultCaptionLogFont As stdole.StdFont, ByVal defaultCaptionPosition As TSPrintCaptionPosition, ByVal defaultPrintBorder As Boolean, ByVal defaultMarginSize As Double, ByVal defaultBorderWidth As Double)
            loadPrintSetupDialogWithDefaults(showHelpButton, showContextHelpButton, helpFileName, contextHelpFileName, defaultPrintArea, defaultScaleBy, defaultNumberOfPageColumns, defaultNumberOfPageRows, defaultPrintCaption, defaultCaption, defaultCaptionColor, defaultCaptionLogFont, defaultCaptionPosition, defaultPrintBorder, defaultMarginSize, defaultBorderWidth, 0, True, True, False, False)
        End Sub
        Public Sub loadPrintSetupDialogWithDefaults(ByVal showHelpButton As Boolean, ByVal showContextHelpButton As Boolean, ByVal helpFileName As String, ByVal contextHelpFileName As String, ByVal defaultPrintArea As TSPrintArea, ByVal defaultScaleBy As TSPrintScaleBy, ByVal defaultNumberOfPageColumns As Integer, ByVal defaultNumberOfPageRows As Integer, ByVal defaultPrintCaption As Boolean, ByVal defaultCaption As String, ByVal defaultCaptionColor As Integer, ByVal defaultCaptionLogFont As stdole.StdFont, ByVal defaultCaptionPosition As TSPrintCaptionPosition, ByVal defaultPrintBorder As Boolean, ByVal defaultMarginSize As Double)
            loadPrintSetupDialogWithDefaults(showHelpButton, showContextHelpButton, helpFileName, contextHelpFileName, defaultPrintArea, defaultScaleBy, defaultNumberOfPageColumns, defaultNumberOfPageRows, defaultPrintCaption, defaultCaption, defaultCaptionColor, defaultCaptionLogFont, defaultCaptionPosition, defaultPrintBorder, defaultMarginSize, 1, 0, True, True, False, False)
        End Sub
        Public Sub loadPrintSetupDialogWithDefaults(ByVal showHelpButton As Boolean, ByVal showContextHelpButton As Boolean, ByVal helpFileName As String, ByVal contextHelpFileName As String, ByVal defaultPrintArea As TSPrintArea, ByVal defaultScaleBy As TSPrintScaleBy, ByVal defaultNumberOfPageColumns As Integer, ByVal defaultNumberOfPageRows As Integer, ByVal defaultPrintCaption As Boolean, ByVal defaultCaption As String, ByVal defaultCaptionColor As Integer, ByVal defaultCaptionLogFont As stdole.StdFont, ByVal defaultCaptionPosition As TSPrintCaptionPosition, ByVal defaultPrintBorder As Boolean)
            loadPrintSetupDialogWithDefaults(showHelpButton, showContextHelpButton, helpFileName, contextHelpFileName, defaultPrintArea, defaultScaleBy, defaultNumberOfPageColumns, defaultNumberOfPageRows, defaultPrintCaption, defaultCaption, defaultCaptionColor, defaultCaptionLogFont, defaultCaptionPosition, defaultPrintBorder, 0.5, 1, 0, True, True, False, False)
        End Sub
        Public Sub loadPrintSetupDialogWithDefaults(ByVal showHelpButton As Boolean, ByVal showContextHelpButton As Boolean, ByVal helpFileName As String, ByVal contextHelpFileName As String, ByVal defaultPrintArea As TSPrintArea, ByVal defaultScaleBy As TSPrintScaleBy, ByVal defaultNumberOfPageColumns As Integer, ByVal defaultNumberOfPageRows As Integer, ByVal defaultPrintCaption As Boolean, ByVal defaultCaption As String, ByVal defaultCaptionColor As Integer, ByVal defaultCaptionLogFont As stdole.StdFont, ByVal defaultCaptionPosition As TSPrintCaptionPosition)
            loadPrintSetupDialogWithDefaults(showHelpButton, showContextHelpButton, helpFileName, contextHelpFileName, defaultPrintArea, defaultScaleBy, defaultNumberOfPageColumns, defaultNumberOfPageRows, defaultPrintCaption, defaultCaption, defaultCaptionColor, defaultCaptionLogFont, defaultCaptionPosition, True, 0.5, 1, 0, True, True, False, False)
        End Sub
        Public Sub loadPrintSetupDialogWithDefaults(ByVal showHelpButton As Boolean, ByVal showContextHelpButton As Boolean, ByVal helpFileName As String, ByVal contextHelpFileName As String, ByVal defaultPrintArea As TSPrintArea, ByVal defaultScaleBy As TSPrintScaleBy, ByVal defaultNumberOfPageColumns As Integer, ByVal defaultNumberOfPageRows As Integer, ByVal defaultPrintCaption As Boolean, ByVal defaultCaption As String, ByVal defaultCaptionColor As Integer, ByVal defaultCaptionLogFont As stdole.StdFont)
            loadPrintSetupDialogWithDefaults(showHelpButton, showContextHelpButton, helpFileName, contextHelpFileName, defaultPrintArea, defaultScaleBy, defaultNumberOfPageColumns, defaultNumberOfPageRows, defaultPrintCaption, defaultCaption, defaultCaptionColor, defaultCaptionLogFont, 5, True, 0.5, 1, 0, True, True, False, False)
        End Sub
        Public Sub loadPrintSetupDialogWithDefaults(ByVal showHelpButton As Boolean, ByVal showContextHelpButton As Boolean, ByVal helpFileName As String, ByVal contextHelpFileName As String, ByVal defaultPrintArea As TSPrintArea, ByVal defaultScaleBy As TSPrintScaleBy, ByVal defaultNumberOfPageColumns As Integer, ByVal defaultNumberOfPageRows As Integer, ByVal defaultPrintCaption As Boolean, ByVal defaultCaption As String, ByVal defaultCaptionColor As Integer)
            loadPrintSetupDialogWithDefaults(showHelpButton, showContextHelpButton, helpFileName, contextHelpFileName, defaultPrintArea, defaultScaleBy, defaultNumberOfPageColumns, defaultNumberOfPageRows, defaultPrintCaption, defaultCaption, defaultCaptionColor, Nothing, 5, True, 0.5, 1, 0, True, True, False, False)
        End Sub
        Public Sub loadPrintSetupDialogWithDefaults(ByVal showHelpButton As Boolean, ByVal showContextHelpButton As Boolean, ByVal helpFileName As String, ByVal contextHelpFileName As String, ByVal defaultPrintArea As TSPrintArea, ByVal defaultScaleBy As TSPrintScaleBy, ByVal defaultNumberOfPageColumns As Integer, ByVal defaultNumberOfPageRows As Integer, ByVal defaultPrintCaption As Boolean, ByVal defaultCaption As String)
            loadPrintSetupDialogWithDefaults(showHelpButton, showContextHelpButton, helpFileName, contextHelpFileName, defaultPrintArea, defaultScaleBy, defaultNumberOfPageColumns, defaultNumberOfPageRows, defaultPrintCaption, defaultCaption, 0, Nothing, 5, True, 0.5, 1, 0, True, True, False, False)
        End Sub
        Public Sub loadPrintSetupDialogWithDefaults(ByVal showHelpButton As Boolean, ByVal showContextHelpButton As Boolean, ByVal helpFileName As String, ByVal contextHelpFileName As String, ByVal defaultPrintArea As TSPrintArea, ByVal defaultScaleBy As TSPrintScaleBy, ByVal defaultNumberOfPageColumns As Integer, ByVal defaultNumberOfPageRows As Integer, ByVal defaultPrintCaption As Boolean)
            loadPrintSetupDialogWithDefaults(showHelpButton, showContextHelpButton, helpFileName, contextHelpFileName, defaultPrintArea, defaultScaleBy, defaultNumberOfPageColumns, defaultNumberOfPageRows, defaultPrintCaption, "Untitled", 0, Nothing, 5, True, 0.5, 1, 0, True, True, False, False)
        End Sub
        Public Sub loadPrintSetupDialogWithDefaults(ByVal showHelpButton As Boolean, ByVal showContextHelpButton As Boolean, ByVal helpFileName As String, ByVal contextHelpFileName As String, ByVal defaultPrintArea As TSPrintArea, ByVal defaultScaleBy As TSPrintScaleBy, ByVal defaultNumberOfPageColumns As Integer, ByVal defaultNumberOfPageRows As Integer)
            loadPrintSetupDialogWithDefaults(showHelpButton, showContextHelpButton, helpFileName, contextHelpFileName, defaultPrintArea, defaultScaleBy, defaultNumberOfPageColumns, defaultNumberOfPageRows, True, "Untitled", 0, Nothing, 5, True, 0.5, 1, 0, True, True, False, False)
        End Sub
        Public Sub loadPrintSetupDialogWithDefaults(ByVal showHelpButton As Boolean, ByVal showContextHelpButton As Boolean, ByVal helpFileName As String, ByVal contextHelpFileName As String, ByVal defaultPrintArea As TSPrintArea, ByVal defaultScaleBy As TSPrintScaleBy, ByVal defaultNumberOfPageColumns As Integer)
            loadPrintSetupDialogWithDefaults(showHelpButton, showContextHelpButton, helpFileName, contextHelpFileName, defaultPrintArea, defaultScaleBy, defaultNumberOfPageColumns, 1, True, "Untitled", 0, Nothing, 5, True, 0.5, 1, 0, True, True, False, False)
        End Sub
        Public Sub loadPrintSetupDialogWithDefaults(ByVal showHelpButton As Boolean, ByVal showContextHelpButton As Boolean, ByVal helpFileName As String, ByVal contextHelpFileName As String, ByVal defaultPrintArea As TSPrintArea, ByVal defaultScaleBy As TSPrintScaleBy)
            loadPrintSetupDialogWithDefaults(showHelpButton, showContextHelpButton, helpFileName, contextHelpFileName, defaultPrintArea, defaultScaleBy, 1, 1, True, "Untitled", 0, Nothing, 5, True, 0.5, 1, 0, True, True, False, False)
        End Sub
        Public Sub loadPrintSetupDialogWithDefaults(ByVal showHelpButton As Boolean, ByVal showContextHelpButton As Boolean, ByVal helpFileName As String, ByVal contextHelpFileName As String, ByVal defaultPrintArea As TSPrintArea)
            loadPrintSetupDialogWithDefaults(showHelpButton, showContextHelpButton, helpFileName, contextHelpFileName, defaultPrintArea, 0, 1, 1, True, "Untitled", 0, Nothing, 5, True, 0.5, 1, 0, True, True, False, False)
        End Sub
        Public Sub loadPrintSetupDialogWithDefaults(ByVal showHelpButton As Boolean, ByVal showContextHelpButton As Boolean, ByVal helpFileName As String, ByVal contextHelpFileName As String)
            loadPrintSetupDialogWithDefaults(showHelpButton, showContextHelpButton, helpFileName, contextHelpFileName, 0, 0, 1, 1, True, "Untitled", 0, Nothing, 5, True, 0.5, 1, 0, True, True, False, False)
        End Sub

        Public Sub loadPrintSetupDialogWithDefaults(ByVal showHelpButton As Boolean, ByVal showContextHelpButton As Boolean, ByVal helpFileName As String)
            loadPrintSetupDialogWithDefaults(showHelpButton, showContextHelpButton, helpFileName, "tsedialog.hlp", 0, 0, 1, 1, True, "Untitled", 0, Nothing, 5, True, 0.5, 1, 0, True, True, False, False)
        End Sub
        Public Sub loadPrintSetupDialogWithDefaults(ByVal showHelpButton As Boolean, ByVal showContextHelpButton As Boolean)
            loadPrintSetupDialogWithDefaults(showHelpButton, showContextHelpButton, "tsedialog.chm", "tsedialog.hlp", 0, 0, 1, 1, True, "Untitled", 0, Nothing, 5, True, 0.5, 1, 0, True, True, False, False)
        End Sub
        Public Sub loadPrintSetupDialogWithDefaults(ByVal showHelpButton As Boolean)
            loadPrintSetupDialogWithDefaults(showHelpButton, True, "tsedialog.chm", "tsedialog.hlp", 0, 0, 1, 1, True, "Untitled", 0, Nothing, 5, True, 0.5, 1, 0, True, True, False, False)
        End Sub
        Public Sub loadPrintSetupDialogWithDefaults()
            ' The no-argument form uses every default: both help buttons, the standard help files,
            ' page 1 × 1, caption Untitled, border, and crop marks and page numbers on.
            loadPrintSetupDialogWithDefaults(True, True, "tsedialog.chm", "tsedialog.hlp", 0, 0, 1, 1, True, "Untitled", 0, Nothing, 5, True, 0.5, 1, 0, True, True, False, False)
        End Sub


        Public Sub loadPrintSetupDialogWithDefaults(ByVal showHelpButton As Boolean, ByVal showContextHelpButton As Boolean, ByVal helpFileName As String, ByVal contextHelpFileName As String, ByVal defaultPrintArea As TSPrintArea, ByVal defaultScaleBy As TSPrintScaleBy, ByVal defaultNumberOfPageColumns As Integer, ByVal defaultNumberOfPageRows As Integer, ByVal defaultPrintCaption As Boolean, ByVal defaultCaption As String, ByVal defaultCaptionColor As Integer, ByVal defaultCaptionLogFont As stdole.StdFont, ByVal defaultCaptionPosition As TSPrintCaptionPosition, ByVal defaultPrintBorder As Boolean, ByVal defaultMarginSize As Double, ByVal defaultBorderWidth As Double, ByVal defaultBorderColor As Integer, ByVal defaultPrintCropMarks As Boolean, ByVal defaultPrintPageNumbers As Boolean, ByVal defaultPrintBackground As Boolean, ByVal defaultPrintGrid As Boolean)
            _Graph.loadPrintSetupDialogWithDefaults(showHelpButton, showContextHelpButton, helpFileName, contextHelpFileName, defaultPrintArea, defaultScaleBy, defaultNumberOfPageColumns, defaultNumberOfPageRows, defaultPrintCaption, defaultCaption, defaultCaptionColor, defaultCaptionLogFont, defaultCaptionPosition, defaultPrintBorder, defaultMarginSize, defaultBorderWidth, defaultBorderColor, defaultPrintCropMarks, defaultPrintPageNumbers, defaultPrintBackground, defaultPrintGrid)
        End Sub

        Public Function loadSaveAsImageDialog(ByVal initialFilename As String, ByVal showHelpButton As Boolean, ByVal showContextHelpButton As Boolean, ByVal helpFileName As String) As String
            Return loadSaveAsImageDialog(initialFilename, showHelpButton, showContextHelpButton, helpFileName, "tsedialog.hlp")
        End Function
        Public Function loadSaveAsImageDialog(ByVal initialFilename As String, ByVal showHelpButton As Boolean, ByVal showContextHelpButton As Boolean) As String
            Return loadSaveAsImageDialog(initialFilename, showHelpButton, showContextHelpButton, "tsedialog.chm", "tsedialog.hlp")
        End Function
        Public Function loadSaveAsImageDialog(ByVal initialFilename As String, ByVal showHelpButton As Boolean) As String
            Return loadSaveAsImageDialog(initialFilename, showHelpButton, True, "tsedialog.chm", "tsedialog.hlp")
        End Function
        Public Function loadSaveAsImageDialog(ByVal initialFilename As String) As String
            Return loadSaveAsImageDialog(initialFilename, True, True, "tsedialog.chm", "tsedialog.hlp")
        End Function
        Public Function loadSaveAsImageDialog() As String
            ' Opens the dialog with an empty initial file name and both help buttons.
            Return loadSaveAsImageDialog("", True, True, "tsedialog.chm", "tsedialog.hlp")
        End Function
        Public Function loadSaveAsImageDialog(ByVal initialFilename As String, ByVal showHelpButton As Boolean, ByVal showContextHelpButton As Boolean, ByVal helpFileName As String, ByVal contextHelpFileName As String) As String
            Return _Graph.loadSaveAsImageDialog(initialFilename, showHelpButton, showContextHelpButton, helpFileName, contextHelpFileName)
        End Function

        Public Sub loadSystemPrintDialog()
            _Graph.loadSystemPrintDialog()
        End Sub

        Public Function logicalPoint() As TSPoint
            Return _Graph.logicalPoint()
        End Function

        Public Property mainDisplayGraph() As TSGraph
            Get
                Return _Graph.mainDisplayGraph
            End Get
            Set(ByVal Value As TSGraph)
                _Graph.mainDisplayGraph = Value
            End Set
        End Property

        Public Sub makeOpaque(ByRef color As Integer)
            _Graph.makeOpaque(color)
        End Sub

        Public Sub makeTransparent(ByRef color As Integer)
            _Graph.makeTransparent(color)
        End Sub

        Public Function nodeAtPoint(ByVal x As Integer, ByVal y As Integer, ByVal startGraph As TSGraph) As TSNode
            Return nodeAtPoint(x, y, startGraph, False)
        End Function

        Public Function nodeAtPoint(ByVal x As Integer, ByVal y As Integer, ByVal startGraph As TSGraph, ByVal deep As Boolean) As TSNode
            Return _Graph.nodeAtPoint(x, y, startGraph, deep)
        End Function
        Public ReadOnly Property nothingVariant() As Object
            Get
                Return _Graph.nothingVariant
            End Get
        End Property

        Public Property objectInspector() As TSObjectInspector
            Get
                Return _Graph.objectInspector
            End Get
            Set(ByVal Value As TSObjectInspector)
                _Graph.objectInspector = Value
            End Set
        End Property

        Public Property overviewWindow() As TSOverviewWindow
            Get
                Return _Graph.overviewWindow
            End Get
            Set(ByVal Value As TSOverviewWindow)
                _Graph.overviewWindow = Value
            End Set
        End Property

        Public Sub printGraph(ByVal documentTitle As String, ByVal showPrintDialog As Boolean)
            printGraph(documentTitle, showPrintDialog, True)
        End Sub

        Public Sub printGraph(ByVal documentTitle As String)
            printGraph(documentTitle, True, True)
        End Sub

        Public Sub printGraph()
            printGraph("", True, True)
        End Sub

        Public Sub printGraph(ByVal documentTitle As String, ByVal showPrintDialog As Boolean, ByVal showProgressDialog As Boolean)
            _Graph.printGraph(documentTitle, showPrintDialog, showProgressDialog)
        End Sub
        Public Sub printPreview(ByVal windowTitle As String, ByVal documentTitle As String)
            printPreview(windowTitle, documentTitle, True)

        End Sub
        Public Sub printPreview(ByVal windowTitle As String)
            printPreview(windowTitle, "", True)
        End Sub
        Public Sub printPreview(ByVal windowTitle As String, ByVal documentTitle As String, ByVal canMoveParent As Boolean)
            _Graph.printPreview(windowTitle, documentTitle, canMoveParent)
        End Sub

        Public ReadOnly Property rangeModel() As TSRangeModel
            Get
                Return _Graph.rangeModel
            End Get
        End Property

        Public Function saveAsBMP(ByVal fileName As String, ByVal logicalGraphRect As TSRect, ByVal imageWidth As Integer, ByVal imageHeight As Integer, ByVal selectedObjectsOnly As Boolean, ByVal biBits As Short) As TSSaveImageErrorCode
            ' Missing compression and bit-depth values are passed as 0 to the editor.
            Return saveAsBMP(fileName, logicalGraphRect, imageWidth, imageHeight, selectedObjectsOnly, biBits, 0)
        End Function
        Public Function saveAsBMP(ByVal fileName As String, ByVal logicalGraphRect As TSRect, ByVal imageWidth As Integer, ByVal imageHeight As Integer, ByVal selectedObjectsOnly As Boolean) As TSSaveImageErrorCode

            Return saveAsBMP(fileName, logicalGraphRect, imageWidth, imageHeight, selectedObjectsOnly, 0, 0)
        End Function

        Public Function saveAsBMP(ByVal fileName As String, ByVal logicalGraphRect As TSRect, ByVal imageWidth As Integer, ByVal imageHeight As Integer) As TSSaveImageErrorCode
            Return saveAsBMP(fileName, logicalGraphRect, imageWidth, imageHeight, False, 0, 0)
        End Function
        Public Function saveAsBMP(ByVal fileName As String, ByVal logicalGraphRect As TSRect, ByVal imageWidth As Integer) As TSSaveImageErrorCode
            Return saveAsBMP(fileName, logicalGraphRect, imageWidth, 0, False, 0, 0)
        End Function
        Public Function saveAsBMP(ByVal fileName As String, ByVal logicalGraphRect As TSRect) As TSSaveImageErrorCode
            Return saveAsBMP(fileName, logicalGraphRect, 0, 0, False, 0, 0)
        End Function

        Public Function saveAsBMP(ByVal fileName As String, ByVal logicalGraphRect As TSRect, ByVal imageWidth As Integer, ByVal imageHeight As Integer, ByVal selectedObjectsOnly As Boolean, ByVal biBits As Short, ByVal biCompression As Short) As TSSaveImageErrorCode
            Return _Graph.saveAsBMP(fileName, logicalGraphRect, imageWidth, imageHeight, selectedObjectsOnly, biBits, biCompression)
        End Function

        Public Function saveAsEMF(ByVal fileName As String, ByVal logicalGraphRect As TSRect, ByVal imageWidth As Integer, ByVal imageHeight As Integer, ByVal selectedObjectsOnly As Boolean, ByVal transparent As Boolean) As TSSaveImageErrorCode
            ' A missing EMF description is passed as an empty string; shorter overloads also
            ' default to transparent.
            Return saveAsEMF(fileName, logicalGraphRect, imageWidth, imageHeight, selectedObjectsOnly, transparent, "")
        End Function

        Public Function saveAsEMF(ByVal fileName As String, ByVal logicalGraphRect As TSRect, ByVal imageWidth As Integer, ByVal imageHeight As Integer, ByVal selectedObjectsOnly As Boolean) As TSSaveImageErrorCode
            Return saveAsEMF(fileName, logicalGraphRect, imageWidth, imageHeight, selectedObjectsOnly, True, "")
        End Function
        Public Function saveAsEMF(ByVal fileName As String, ByVal logicalGraphRect As TSRect, ByVal imageWidth As Integer, ByVal imageHeight As Integer) As TSSaveImageErrorCode
            Return saveAsEMF(fileName, logicalGraphRect, imageWidth, imageHeight, False, True, "")
        End Function
        Public Function saveAsEMF(ByVal fileName As String, ByVal logicalGraphRect As TSRect, ByVal imageWidth As Integer) As TSSaveImageErrorCode
            Return saveAsEMF(fileName, logicalGraphRect, imageWidth, 0, False, True, "")
        End Function
        Public Function saveAsEMF(ByVal fileName As String, ByVal logicalGraphRect As TSRect) As TSSaveImageErrorCode
            Return saveAsEMF(fileName, logicalGraphRect, 0, 0, False, True, "")
        End Function
        Public Function saveAsEMF(ByVal fileName As String, ByVal logicalGraphRect As TSRect, ByVal imageWidth As Integer, ByVal imageHeight As Integer, ByVal selectedObjectsOnly As Boolean, ByVal transparent As Boolean, ByVal emfDescription As String) As TSSaveImageErrorCode
            Return _Graph.saveAsEMF(fileName, logicalGraphRect, imageWidth, imageHeight, selectedObjectsOnly, transparent, emfDescription)
        End Function

        Public Function saveAsJPG(ByVal fileName As String, ByVal logicalGraphRect As TSRect, ByVal imageWidth As Integer, ByVal imageHeight As Integer, ByVal selectedObjectsOnly As Boolean) As TSSaveImageErrorCode
            ' JPG overloads default to quality 100.
            Return saveAsJPG(fileName, logicalGraphRect, imageWidth, imageHeight, selectedObjectsOnly, 100)
        End Function
        Public Function saveAsJPG(ByVal fileName As String, ByVal logicalGraphRect As TSRect, ByVal imageWidth As Integer, ByVal imageHeight As Integer) As TSSaveImageErrorCode
            Return saveAsJPG(fileName, logicalGraphRect, imageWidth, imageHeight, False, 100)
        End Function
        Public Function saveAsJPG(ByVal fileName As String, ByVal logicalGraphRect As TSRect, ByVal imageWidth As Integer) As TSSaveImageErrorCode
            Return saveAsJPG(fileName, logicalGraphRect, imageWidth, 0, False, 100)
        End Function
        Public Function saveAsJPG(ByVal fileName As String, ByVal logicalGraphRect As TSRect) As TSSaveImageErrorCode
            Return saveAsJPG(fileName, logicalGraphRect, 0, 0, False, 100)
        End Function

        Public Function saveAsJPG(ByVal fileName As String, ByVal logicalGraphRect As TSRect, ByVal imageWidth As Integer, ByVal imageHeight As Integer, ByVal selectedObjectsOnly As Boolean, ByVal qualityPercent As Short) As TSSaveImageErrorCode
            Return _Graph.saveAsJPG(fileName, logicalGraphRect, imageWidth, imageHeight, selectedObjectsOnly, qualityPercent)
        End Function

        Public Function saveAsJPGWithHTML(ByVal fileName As String, ByVal logicalGraphRect As TSRect, ByVal imageWidth As Integer, ByVal imageHeight As Integer, ByVal selectedObjectsOnly As Boolean, ByVal qualityPercent As Short, ByVal imageAttributes As String, ByVal mapAttributes As String, ByVal areaAttributes As String) As String
            ' The overloads default to border=0 for the image tag, target=_blank for areas, and
            ' addHTTP True.
            Return saveAsJPGWithHTML(fileName, logicalGraphRect, imageWidth, imageHeight, selectedObjectsOnly, qualityPercent, imageAttributes, mapAttributes, areaAttributes, True)
        End Function
        Public Function saveAsJPGWithHTML(ByVal fileName As String, ByVal logicalGraphRect As TSRect, ByVal imageWidth As Integer, ByVal imageHeight As Integer, ByVal selectedObjectsOnly As Boolean, ByVal qualityPercent As Short, ByVal imageAttributes As String, ByVal mapAttributes As String) As String
            Return saveAsJPGWithHTML(fileName, logicalGraphRect, imageWidth, imageHeight, selectedObjectsOnly, qualityPercent, imageAttributes, mapAttributes, "target=_blank", True)
        End Function
        Public Function saveAsJPGWithHTML(ByVal fileName As String, ByVal logicalGraphRect As TSRect, ByVal imageWidth As Integer, ByVal imageHeight As Integer, ByVal selectedObjectsOnly As Boolean, ByVal qualityPercent As Short, ByVal imageAttributes As String) As String
            Return saveAsJPGWithHTML(fileName, logicalGraphRect, imageWidth, imageHeight, selectedObjectsOnly, qualityPercent, imageAttributes, "", "target=_blank", True)
        End Function
        Public Function saveAsJPGWithHTML(ByVal fileName As String, ByVal logicalGraphRect As TSRect, ByVal imageWidth As Integer, ByVal imageHeight As Integer, ByVal selectedObjectsOnly As Boolean, ByVal qualityPercent As Short) As String
            Return saveAsJPGWithHTML(fileName, logicalGraphRect, imageWidth, imageHeight, selectedObjectsOnly, qualityPercent, "border=0", "", "target=_blank", True)
        End Function
        Public Function saveAsJPGWithHTML(ByVal fileName As String, ByVal logicalGraphRect As TSRect, ByVal imageWidth As Integer, ByVal imageHeight As Integer, ByVal selectedObjectsOnly As Boolean) As String
            Return saveAsJPGWithHTML(fileName, logicalGraphRect, imageWidth, imageHeight, selectedObjectsOnly, 100, "border=0", "", "target=_blank", True)
        End Function
        Public Function saveAsJPGWithHTML(ByVal fileName As String, ByVal logicalGraphRect As TSRect, ByVal imageWidth As Integer, ByVal imageHeight As Integer) As String
            Return saveAsJPGWithHTML(fileName, logicalGraphRect, imageWidth, imageHeight, False, 100, "border=0", "", "target=_blank", True)
        End Function
        Public Function saveAsJPGWithHTML(ByVal fileName As String, ByVal logicalGraphRect As TSRect, ByVal imageWidth As Integer) As String
            Return saveAsJPGWithHTML(fileName, logicalGraphRect, imageWidth, 0, False, 100, "border=0", "", "target=_blank", True)
        End Function
        Public Function saveAsJPGWithHTML(ByVal fileName As String, ByVal logicalGraphRect As TSRect) As String
            Return saveAsJPGWithHTML(fileName, logicalGraphRect, 0, 0, False, 100, "border=0", "", "target=_blank", True)
        End Function

        Public Function saveAsJPGWithHTML(ByVal fileName As String, ByVal logicalGraphRect As TSRect, ByVal imageWidth As Integer, ByVal imageHeight As Integer, ByVal selectedObjectsOnly As Boolean, ByVal qualityPercent As Short, ByVal imageAttributes As String, ByVal mapAttributes As String, ByVal areaAttributes As String, ByVal addHTTP As Boolean) As String
            Return _Graph.saveAsJPGWithHTML(fileName, logicalGraphRect, imageWidth, imageHeight, selectedObjectsOnly, qualityPercent, imageAttributes, mapAttributes, areaAttributes, addHTTP)
        End Function


        Public Sub scrollBy(ByVal dx As Double, ByVal dy As Double)
            _Graph.scrollBy(dx, dy)
        End Sub
        Public ReadOnly Property selectedGraph() As TSGraph
            Get
                Return _Graph.selectedGraph
            End Get
        End Property

        Public Sub sendMouseEvent(ByVal eventType As TSMouseEventType)
            _Graph.sendMouseEvent(eventType)
        End Sub

        Public Sub setAlternateQuickKey(ByVal action As TSQuickKeyAction, ByVal key As Integer, ByVal modKeys As TSModKey)
            _Graph.setAlternateQuickKey(action, key, modKeys)
        End Sub

        Public Sub setAppName(ByVal appName As String)
            _Graph.setAppName(appName)
        End Sub

        Public Sub setQuickKey(ByVal action As TSQuickKeyAction, ByVal key As Integer, ByVal modKeys As TSModKey)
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

        Public Property toolManager() As TSToolManager
            Get
                Return _Graph.toolManager
            End Get
            Set(ByVal Value As TSToolManager)
                _Graph.toolManager = Value
            End Set
        End Property

        Public ReadOnly Property toolTipControl() As Integer
            Get
                Return _Graph.toolTipControl
            End Get
        End Property

        Public ReadOnly Property transform() As TSTransform
            Get
                Return _Graph.transform
            End Get
        End Property

        Public WriteOnly Property updateImmediatelyOnScroll() As Boolean
            Set(ByVal Value As Boolean)
                _Graph.updateImmediatelyOnScroll = Value
            End Set
        End Property

        Public Sub updateScrollRanges()
            updateScrollRanges(True)
        End Sub

        Public Sub updateScrollRanges(ByVal fitRangeToGraph As Boolean)
            _Graph.updateScrollRanges(fitRangeToGraph)
        End Sub

        ''' <summary>
        ''' VB names are case-insensitive, so this public zoom(Double) and the private Zoom(TSRect)
        ''' are overloads of one name told apart by parameter type; this one forwards a zoom level
        ''' to the editor.
        ''' </summary>
        Public Sub zoom(ByVal zoomLevel As Double)
            _Graph.zoom(zoomLevel)
        End Sub

        Public Function zoomLevel() As Double
            Return _Graph.zoomLevel()
        End Function

        Public Sub zoomToRect(ByVal rect As TSRect)
            _Graph.zoomToRect(rect)
        End Sub

        Public Sub CtlInvalidate()
            ' Defaults to a deferred update, whereas RedrawWindow asks for an immediate one.
            CtlInvalidate(False)
        End Sub

        Public Sub CtlInvalidate(ByVal immediateUpdate As Boolean)
            _Graph.Ctlinvalidate(immediateUpdate)
        End Sub

#End Region

#Region "EventHandlers"

        ''' <summary>
        ''' A double-click on a node or on a node's label reports that node and its key; any other
        ''' object reports Nothing for both. Every node reaching this handler is expected to carry
        ''' CVNodeInfo.
        ''' </summary>
        Private Sub _Graph_doubleClickOnObject(ByVal sender As Object, ByVal e As ObriTix._DTSGraphEditorEvents_doubleClickOnObjectEvent)
            Dim node As TSNode = Nothing, info As CVNodeInfo = Nothing


            If e.graphObject.isNode Then
                node = DirectCast(e.graphObject, TSNode)
            ElseIf e.graphObject.isNodeLabel Then
                node = DirectCast(DirectCast(e.graphObject, TSNodeLabel).ownerNode, TSNode)
            End If

            If Not node Is Nothing Then
                info = DirectCast(node.userObject, CVNodeInfo)
                RaiseEvent DoubleClickOnObject(Me, New CVGraphMouseEventArgs(MouseButtons.Left, info.Key, node))
            Else
                RaiseEvent DoubleClickOnObject(Me, New CVGraphMouseEventArgs(MouseButtons.Left, Nothing, Nothing))
            End If
        End Sub

        ''' <summary>
        ''' Right button down, resolved to a node the same way as a double-click.
        ''' </summary>
        Private Sub _Graph_rightMouseDownOnObject(ByVal sender As Object, ByVal e As ObriTix._DTSGraphEditorEvents_rightMouseDownOnObjectEvent)
            Dim node As TSNode = Nothing, info As CVNodeInfo = Nothing


            If e.graphObject.isNode Then
                node = DirectCast(e.graphObject, TSNode)
            ElseIf e.graphObject.isNodeLabel Then
                node = DirectCast(DirectCast(e.graphObject, TSNodeLabel).ownerNode, TSNode)
            End If

            If Not node Is Nothing Then
                info = DirectCast(node.userObject, CVNodeInfo)
                RaiseEvent MouseDownOnObject(Me, New CVGraphMouseEventArgs(MouseButtons.Right, info.Key, node))
            Else
                RaiseEvent MouseDownOnObject(Me, New CVGraphMouseEventArgs(MouseButtons.Right, Nothing, Nothing))
            End If
        End Sub
        ''' <summary>
        ''' Right button up, resolved to a node the same way as a double-click.
        ''' </summary>
        Private Sub _Graph_rightMouseUpOnObject(ByVal sender As Object, ByVal e As ObriTix._DTSGraphEditorEvents_rightMouseUpOnObjectEvent)

            Dim node As TSNode = Nothing, info As CVNodeInfo = Nothing


            If e.graphObject.isNode Then
                node = DirectCast(e.graphObject, TSNode)
            ElseIf e.graphObject.isNodeLabel Then
                node = DirectCast(DirectCast(e.graphObject, TSNodeLabel).ownerNode, TSNode)
            End If

            If Not node Is Nothing Then
                info = DirectCast(node.userObject, CVNodeInfo)
                RaiseEvent MouseUpOnObject(Me, New CVGraphMouseEventArgs(MouseButtons.Right, info.Key, node))
            Else
                RaiseEvent MouseUpOnObject(Me, New CVGraphMouseEventArgs(MouseButtons.Right, Nothing, Nothing))
            End If
        End Sub
        ''' <summary>
        ''' Left button down, resolved to a node the same way as a double-click.
        ''' </summary>
        Private Sub _Graph_leftMouseDownOnObject(ByVal sender As Object, ByVal e As ObriTix._DTSGraphEditorEvents_leftMouseDownOnObjectEvent)

            Dim node As TSNode = Nothing, info As CVNodeInfo = Nothing


            If e.graphObject.isNode Then
                node = DirectCast(e.graphObject, TSNode)
            ElseIf e.graphObject.isNodeLabel Then
                node = DirectCast(DirectCast(e.graphObject, TSNodeLabel).ownerNode, TSNode)
            End If

            If Not node Is Nothing Then
                info = DirectCast(node.userObject, CVNodeInfo)
                RaiseEvent MouseDownOnObject(Me, New CVGraphMouseEventArgs(MouseButtons.Left, info.Key, node))
            Else
                RaiseEvent MouseDownOnObject(Me, New CVGraphMouseEventArgs(MouseButtons.Left, Nothing, Nothing))
            End If
        End Sub
        ''' <summary>
        ''' Left button up, resolved to a node the same way as a double-click.
        ''' </summary>
        Private Sub _Graph_leftMouseUpOnObject(ByVal sender As Object, ByVal e As ObriTix._DTSGraphEditorEvents_leftMouseUpOnObjectEvent)

            Dim node As TSNode = Nothing, info As CVNodeInfo = Nothing


            If e.graphObject.isNode Then
                node = DirectCast(e.graphObject, TSNode)
            ElseIf e.graphObject.isNodeLabel Then
                node = DirectCast(DirectCast(e.graphObject, TSNodeLabel).ownerNode, TSNode)
            End If

            If Not node Is Nothing Then
                info = DirectCast(node.userObject, CVNodeInfo)
                RaiseEvent MouseUpOnObject(Me, New CVGraphMouseEventArgs(MouseButtons.Left, info.Key, node))
            Else
                RaiseEvent MouseUpOnObject(Me, New CVGraphMouseEventArgs(MouseButtons.Left, Nothing, Nothing))
            End If
        End Sub

        ''' <summary>
        ''' Raises this control's MouseMove with the editor's coordinates, no buttons, no clicks and
        ''' no wheel delta, so hosts can track the pointer over the editor.
        ''' </summary>
        Private Sub _Graph_MouseMoveEvent(ByVal sender As Object, ByVal e As ObriTix._DTSGraphEditorEvents_MouseMoveEvent)
            MyBase.OnMouseMove(New MouseEventArgs(MouseButtons.None, 0, e.x, e.y, 0))
        End Sub

        ''' <summary>
        ''' Resumes the layout suspended in preScrollZoom. When the zoom level has changed it
        ''' records the new level and, for zooms the user made, recomputes the percentage and raises
        ''' ZoomChanged. It returns early while a resize re-fit is in progress.
        ''' </summary>
        Private Sub _Graph_postScrollZoom(ByVal sender As Object, ByVal e As ObriTix._DTSGraphEditorEvents_postScrollZoomEvent)
            _Graph.ResumeLayout()
            If _bIgnoreZoom Then Return

            If _Graph.zoomLevel <> _OldZoomLevel Then

                _OldZoomLevel = _Graph.zoomLevel

                If Not _bNoCalcZoom Then
                    CalcZoomPct()

                    RaiseEvent ZoomChanged(Me, EventArgs.Empty)
                End If
            End If
        End Sub

        ''' <summary>
        ''' When the editor size changed since the last event and no re-fit is running, fit mode
        ''' re-fits the view at once without animation and marks the event handled. _bIgnoreZoom
        ''' stays set until SizeChanged clears it. The size seen is recorded every time.
        ''' </summary>
        Private Sub _Graph_preScrollZoom(ByVal sender As Object, ByVal e As ObriTix._DTSGraphEditorEvents_preScrollZoomEvent)
            Dim o As Boolean

            _Graph.SuspendLayout()
            ' The first event only records the size, since there is no earlier size to compare.
            If _OldSize.Width > 0 Then


                'keep size the same if not done via a zoom
                If Not _bIgnoreZoom AndAlso Not _OldSize.Equals(_Graph.Size) Then

                    'keep zoom lock intact
                    _bIgnoreZoom = True
                    If _ZoomPct < 0 Then
                        o = _bSmooth
                        _bSmooth = False
                        ZoomToPct()
                        ' Marking the event handled lets the direct re-fit stand in for the
                        ' editor's own scroll or zoom.
                        e.handled = True
                        _bSmooth = o

                    End If
                End If
            End If
            _OldSize = _Graph.Size
        End Sub

        ''' <summary>
        ''' A completed resize allows the next scroll-zoom to re-fit again.
        ''' </summary>
        Private Sub _Graph_SizeChanged(ByVal sender As Object, ByVal e As EventArgs)
            _bIgnoreZoom = False
        End Sub

        ''' <summary>
        ''' A drag may scroll the view; this keeps that scrolling from setting a zoom percentage.
        ''' </summary>
        Private Sub _Graph_preMoveObjects(ByVal sender As Object, ByVal e As ObriTix._DTSGraphEditorEvents_preMoveObjectsEvent)
            _bNoCalcZoom = True
        End Sub
        ''' <summary>
        ''' Ends the drag bracket opened by preMoveObjects.
        ''' </summary>
        Private Sub _Graph_postMoveObjects(ByVal sender As Object, ByVal e As ObriTix._DTSGraphEditorEvents_postMoveObjectsEvent)
            _bNoCalcZoom = False
        End Sub

        Private Sub _Graph_postDeleteObjects(ByVal sender As Object, ByVal e As ObriTix._DTSGraphEditorEvents_postDeleteObjectsEvent)
        End Sub

        ''' <summary>
        ''' Keeps the CVNodeInfo bookkeeping in step before the editor deletes an object. A node
        ''' leaves _Nodes and its edges leave its neighbours' lists; a label leaves its owner's
        ''' label list; an edge leaves both endpoints' lists, skipping a missing endpoint.
        ''' </summary>
        Private Sub _Graph_preDeleteObject(ByVal sender As Object, ByVal e As ObriTix._DTSGraphEditorEvents_preDeleteObjectEvent)
            Dim edge As TSEdge = Nothing, info As CVNodeInfo = Nothing, node As TSNode = Nothing, label As TSNodeLabel = Nothing

            If e.graphObject.isNode Then
                node = DirectCast(e.graphObject, TSNode)
                info = DirectCast(node.userObject, CVNodeInfo)
                _Nodes.Remove(node)
                For Each ed As TSEdge In info.InEdges
                    edge = ed
                    DirectCast(DirectCast(ed.sourceNode, TSNode).userObject, CVNodeInfo).OutEdges.Remove(ed)
                Next
                For Each ed As TSEdge In info.OutEdges
                    edge = ed
                    DirectCast(DirectCast(ed.targetNode, TSNode).userObject, CVNodeInfo).InEdges.Remove(ed)
                Next
            ElseIf e.graphObject.isLabel Then
                label = DirectCast(e.graphObject, TSNodeLabel)
                node = DirectCast(label.ownerNode, TSNode)
                info = DirectCast(node.userObject, CVNodeInfo)
                info.Labels.Remove(label)
            ElseIf e.graphObject.isEdge Then
                edge = DirectCast(e.graphObject, TSEdge)
                'pull out edge info
                If Not edge.sourceNode Is Nothing Then
                    node = DirectCast(edge.sourceNode, TSNode)
                    DirectCast(node.userObject, CVNodeInfo).OutEdges.Remove(edge)
                End If
                If Not edge.targetNode Is Nothing Then
                    node = DirectCast(edge.targetNode, TSNode)
                    DirectCast(node.userObject, CVNodeInfo).InEdges.Remove(edge)
                End If
            End If


        End Sub

#Region "Analysis Refresh"
        ''' <summary>
        ''' Only the six diagram kinds trigger a rebuild; other component types are ignored.
        ''' </summary>
        Private Sub _Analysis_ComponentAdded(ByVal sender As Object, ByVal e As ComponentEventArgs)
            If e.ComponentType = ecv_ComponentType.Alert OrElse e.ComponentType = ecv_ComponentType.Chart OrElse e.ComponentType = ecv_ComponentType.Assumption OrElse e.ComponentType = ecv_ComponentType.Indicator OrElse e.ComponentType = ecv_ComponentType.Attribute OrElse e.ComponentType = ecv_ComponentType.Layer Then ObjectAdded(DirectCast(e.Component, ICVAnalysisComponent))
        End Sub
        ''' <summary>
        ''' Relabels the existing node, updates the dependency model, and rebuilds so that new or
        ''' removed links show.
        ''' </summary>
        Private Sub _Analysis_ComponentChanged(ByVal sender As Object, ByVal e As ComponentEventArgs)
            If e.ComponentType = ecv_ComponentType.Alert OrElse e.ComponentType = ecv_ComponentType.Chart OrElse e.ComponentType = ecv_ComponentType.Assumption OrElse e.ComponentType = ecv_ComponentType.Indicator OrElse e.ComponentType = ecv_ComponentType.Attribute OrElse e.ComponentType = ecv_ComponentType.Layer Then
                ReLabelNode(e.Component)
                Me._AnalysisGraph.Update(e.Component)
                RefreshGraph()
            End If


        End Sub

        ''' <summary>
        ''' Only the six diagram kinds are passed on to ObjectRemoved.
        ''' </summary>
        Private Sub _Analysis_ComponentRemoved(ByVal sender As Object, ByVal e As ComponentEventArgs)
            If e.ComponentType = ecv_ComponentType.Alert OrElse e.ComponentType = ecv_ComponentType.Chart OrElse e.ComponentType = ecv_ComponentType.Assumption OrElse e.ComponentType = ecv_ComponentType.Indicator OrElse e.ComponentType = ecv_ComponentType.Attribute OrElse e.ComponentType = ecv_ComponentType.Layer Then
                ObjectRemoved(e.Component)
            End If
        End Sub

        ''' <summary>
        ''' A renamed layer also relabels each of its attributes, because their second label and
        ''' tooltip show the layer name.
        ''' </summary>
        Private Sub _Analysis_ComponentRenamed(ByVal sender As Object, ByVal e As ComponentRenamedEventArgs)
            If e.ComponentType = ecv_ComponentType.Alert OrElse e.ComponentType = ecv_ComponentType.Chart OrElse e.ComponentType = ecv_ComponentType.Assumption OrElse e.ComponentType = ecv_ComponentType.Indicator OrElse e.ComponentType = ecv_ComponentType.Attribute Then
                ReLabelNode(e.Component)
            ElseIf e.ComponentType = ecv_ComponentType.Layer Then
                ReLabelNode(e.Component)
                For Each attr As ICVAttribute In e.Layer.Attributes
                    ReLabelNode(attr)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Does nothing when the component is not drawn. A collapsed layer relabels its fold node,
        ''' since FindNode returns the fold. On an attribute that so far has only its name label,
        ''' this call adds the layer label.
        ''' </summary>
        Private Sub ReLabelNode(ByVal key As ICVAnalysisComponent)
            Dim node As TSNode = Nothing


            node = FindNode(key)
            If Not node Is Nothing Then SetNodeInfo(node, key)
        End Sub

#End Region
#End Region
    End Class

End Namespace
