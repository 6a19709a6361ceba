' Keeps the panel's two trees in step with the loaded analysis and lets the user drag items in the
' main tree. Analysis events rename tree nodes. Loading an analysis moves the event handlers onto
' it before activating and restoring state, and closing unhooks them and clears every cached node
' reference. Tree_ItemDrag builds a CVDragObject from a node's Tag and its grandparent's Tag.
' DragOver and DragDrop accept only assumptions, attributes and indicators dropped on a Category
' node other than their current one, and the drop reassigns the category and raises a
' component-changed notification.
Imports RenmeLix.Analysis
Imports RenmeLix.AnalysisUI
Imports RenmeLix.BasicUI
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Framework
Imports RenmeLix.Utility
Imports ESRI.ArcGIS.ArcScene
Imports RenmeLix.TemplateUtil

Partial Public Class CVAnalysisManagementPanel
    Inherits System.Windows.Forms.UserControl

#Region "Private Definitions"


#End Region

#Region "Event handlers"

    
    ''' <summary>
    ''' Analysis Events
    ''' </summary>
    Private Sub _Analysis_ComponentRenamed(sender As Object, e As ComponentRenamedEventArgs)
        ' Alerts, elements and attributes pass their typed object along with the old name; the
        ' other listed types pass only Component.Name. A component type not listed here leaves the
        ' tree unchanged.
        If e.ComponentType = ecv_ComponentType.Alert Then
            RenameAlertInTree(e.OldName, e.Alert)
        ElseIf e.ComponentType = ecv_ComponentType.Assumption OrElse e.ComponentType = ecv_ComponentType.Indicator Then
            SetElementNameInTree(e.OldName, e.Element)
        ElseIf e.ComponentType = ecv_ComponentType.Attribute Then
            SetAttributeNameInTree(e.OldName, e.Attribute)
        ElseIf e.ComponentType = ecv_ComponentType.Category Then
            SetCategoryNameInTree(e.OldName, e.Component.Name)
        ElseIf e.ComponentType = ecv_ComponentType.Chart Then
            SetChartNameInTree(e.OldName, e.Component.Name)
        ElseIf e.ComponentType = ecv_ComponentType.Layer Then
            SetLayerNameInTree(e.OldName, e.Component.Name)
        ElseIf e.ComponentType = ecv_ComponentType.Scenario Then
            SetScenarioNameInTree(e.OldName, e.Component.Name)
        End If
    End Sub
    Private Sub _AnalysisEvents_AnalysisRenamed(ByVal sNewName As String)
        ' The main tree's base node and the category tree's base node both show the analysis name,
        ' so both must be updated.
        _BaseNode.Text = sNewName
        _CategoryBaseNode.Text = sNewName
    End Sub
    ''' <summary>
    ''' Hook events from the CVApplicationManager
    ''' </summary>
    Private Sub _AppMan_AnalysisLoaded(ByVal sender As Object, ByVal e As RenmeLix.Analysis.AnalysisEventArgs)
        ' Handlers are removed while _Analysis still refers to the previous analysis, so that
        ' analysis stops reaching this panel before the field is replaced. Activate runs before
        ' LoadState.
        RemoveAnalysisEventHandlers()
        _Analysis = e.Analysis
        AddAnalysisEventHandlers()
        Activate()
        LoadState()
    End Sub
    Private Sub _AppMan_AnalysisClosed(ByVal sender As Object)
        ' This must run before _Analysis is cleared, because unhooking needs the analysis that is
        ' closing.
        RemoveAnalysisEventHandlers()
        _bActivated = False
        _Analysis = Nothing
        Tree.Nodes.Clear()
        CategoryTree.Nodes.Clear()
        ' Nodes.Clear has detached these nodes, so the cached references are dropped rather than
        ' left pointing at nodes that are no longer in either tree.
        _DataNode = Nothing
        _ScenariosNode = Nothing
        _AssumptionsNode = Nothing
        _AttributesNode = Nothing
        _IndicatorsNode = Nothing
        _ChartsNode = Nothing
        _AlertsNode = Nothing
        _ReportsNode = Nothing
        _CategoryBaseNode = Nothing
        _BaseNode = Nothing
        _DragObject = Nothing
    End Sub


    ''' <summary>
    ''' Hook events from the FormsManager
    ''' </summary>
    Private Sub _FormsMgr_ExtensionClosing()
        ' The handler can only be removed while the extension reference is still held, so the
        ' field is released afterwards.
        If _Extension IsNot Nothing Then
            RemoveHandler _Extension.AnalysisLoaded, AddressOf _AppMan_AnalysisLoaded
        End If
        _Extension = Nothing
        _FormsMgr = Nothing
    End Sub

#End Region

#Region "Tree Drag and drop "

    Private Sub Tree_ItemDrag(ByVal sender As Object, ByVal e As ItemDragEventArgs) Handles Tree.ItemDrag
        If TypeOf e.Item Is TreeNode Then
            Dim tn As TreeNode = Nothing
            Dim dde As DragDropEffects = DragDropEffects.None
            tn = e.Item

            ' The Tag string identifies the node kind. The group nodes _ScenariosNode and
            ' _ChartsNode are excluded even if their Tag matches. Scenarios and charts only allow
            ' Copy.
            If Convert.ToString(tn.Tag) = "Scenario" And Not tn Is _ScenariosNode Then
                dde = DragDropEffects.Copy
                _DragObject = New CVDragObject(Analysis, ecv_DragObjectType.Scenario, tn.Text)
            ElseIf Convert.ToString(tn.Tag) = "Chart" And Not tn Is _ChartsNode Then
                dde = DragDropEffects.Copy
                _DragObject = New CVDragObject(Analysis, ecv_DragObjectType.Chart, tn.Text)
            ElseIf Convert.ToString(tn.Tag) = "Element" Then
                ' For element nodes the grandparent's Tag decides the kind. This assumes every
                ' "Element" node sits at least two levels deep, because a missing parent would
                ' throw here.
                Dim parentParentTag As String = Convert.ToString(tn.Parent.Parent.Tag)
                If parentParentTag = "Layer" Then
                    'ok dragging an attribute
                    Dim oAttribute As ICVAttribute = Nothing
                    ' The layer is found by the grandparent node's text and the attribute by this
                    ' node's text, and the drag object records both names.
                    oAttribute = Me.Analysis.Layers(tn.Parent.Parent.Text).Attributes(tn.Text)
                    dde = DragDropEffects.Copy Or DragDropEffects.Move
                    _DragObject = New CVDragObject(Analysis, ecv_DragObjectType.Attribute, oAttribute.Name, oAttribute.Layer.Name)
                Else
                    ' If the grandparent Tag is none of these, _DragObject stays Nothing and no
                    ' drag starts.
                    If parentParentTag = "Assumption" Then
                        dde = DragDropEffects.Copy Or DragDropEffects.Move
                        _DragObject = New CVDragObject(Analysis, ecv_DragObjectType.Assumption, tn.Text)
                    ElseIf parentParentTag = "Indicator" Then
                        dde = DragDropEffects.Copy Or DragDropEffects.Move
                        _DragObject = New CVDragObject(Analysis, ecv_DragObjectType.Indicator, tn.Text)
                    End If
                End If
            End If

            'Start a drag/drop 
            If Not (_DragObject) Is Nothing Then
                ' DoDragDrop blocks until the drop completes or is cancelled, so _bDragging is
                ' true only for the length of the drag. The drag object is cleared afterwards so
                ' the next ItemDrag starts empty.
                _bDragging = True
                Tree.Capture = True
                Tree.DoDragDrop(_DragObject, dde)
                _bDragging = False
                _DragObject = Nothing
            End If

        End If

    End Sub

    Private Sub Tree_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Tree.DragEnter
        ' Every branch leaves the effect at None; whether a drop is accepted is decided in
        ' Tree_DragOver.
        e.Effect = DragDropEffects.None
        If (e.Data.GetDataPresent(GetType(CVDragObject))) Then
            Dim dragObject As CVDragObject = CType(e.Data.GetData(GetType(CVDragObject)), CVDragObject)
            If dragObject.ObjectType = ecv_DragObjectType.Assumption _
                    OrElse dragObject.ObjectType = ecv_DragObjectType.Attribute _
                    OrElse dragObject.ObjectType = ecv_DragObjectType.Indicator Then
                ' We just want to change Category
                e.Effect = DragDropEffects.None
            End If
        End If
    End Sub

    Private Sub Tree_DragLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Tree.DragLeave

        Return

    End Sub

    Private Sub Tree_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Tree.DragOver
        ' The effect is reset on each call, so any position that is not over a qualifying Category
        ' node refuses the drop.
        e.Effect = DragDropEffects.None

        If (e.Data.GetDataPresent(GetType(CVDragObject))) Then
            Dim dragObject As CVDragObject = CType(e.Data.GetData(GetType(CVDragObject)), CVDragObject)

            Dim tn As TreeNode = Nothing
            Dim pt As New Point(e.X, e.Y)

            ' The event coordinates are screen coordinates, so GetNodeAt needs them converted to
            ' client coordinates first.
            pt = Tree.PointToClient(pt)
            tn = Tree.GetNodeAt(pt)
            If (Not tn Is Nothing AndAlso Convert.ToString(tn.Tag) = "Category") Then
                If dragObject.ObjectType = ecv_DragObjectType.Assumption OrElse _
                    dragObject.ObjectType = ecv_DragObjectType.Attribute OrElse _
                    dragObject.ObjectType = ecv_DragObjectType.Indicator Then

                    Dim elem As ICVElement = CType(dragObject.GetObject, ICVElement)
                    ' For example, an indicator in category "Water" over the node "Water" stays at
                    ' None, while over "Land" it allows Move and selects "Land" as the drop
                    ' highlight.
                    If elem.Category <> tn.Text Then
                        e.Effect = DragDropEffects.Move
                        Tree.SelectedNode = tn
                    End If
                End If
            End If
        End If

    End Sub

    Private Sub Tree_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Tree.DragDrop

        If (e.Data.GetDataPresent(GetType(CVDragObject))) Then
            Dim tn As TreeNode = Nothing
            Dim dragObject As CVDragObject = CType(e.Data.GetData(GetType(CVDragObject)), CVDragObject)
            Dim pt As New Point(e.X, e.Y)

            pt = Tree.PointToClient(pt)
            tn = Tree.GetNodeAt(pt)
            If Not tn Is Nothing AndAlso Convert.ToString(tn.Tag) = "Category" Then
                If dragObject.ObjectType = ecv_DragObjectType.Assumption OrElse _
                   dragObject.ObjectType = ecv_DragObjectType.Attribute OrElse _
                   dragObject.ObjectType = ecv_DragObjectType.Indicator Then

                    ' We want to change the Category, and update the tree
                    Dim Elem As ICVElement = CType(dragObject.GetObject, ICVElement)
                    ' The check is repeated because the drop arrives with its own coordinates. The
                    ' change is announced through the analysis so its listeners see the new
                    ' category.
                    If Elem.Category <> tn.Text Then
                        Elem.Category = tn.Text
                        Analysis.RaiseComponentChanged(New ComponentEventArgs(Elem))
                    End If
                End If

            End If
        End If

    End Sub

    Protected Overrides Sub OnDragOver(ByVal drgevent As System.Windows.Forms.DragEventArgs)
        ' The panel's own surface accepts Copy and Move for any data. Because the base method is
        ' not called, the control's DragOver event is not raised.
        drgevent.Effect = System.Windows.Forms.DragDropEffects.Copy Or System.Windows.Forms.DragDropEffects.Move
    End Sub

    Protected Overrides Sub OnDragEnter(ByVal drgevent As System.Windows.Forms.DragEventArgs)
        ' This works like OnDragOver: it accepts any data and does not call the base method.
        drgevent.Effect = System.Windows.Forms.DragDropEffects.Copy Or System.Windows.Forms.DragDropEffects.Move
    End Sub

    Private Sub Tree_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Tree.MouseMove
        If (_bDragging) Then
            Dim screenPt As Point = Tree.PointToScreen(New Point(e.X, e.Y))
            ' This builds a synthetic event with key state 0, allowed effect Move and current
            ' effect None at the screen position, so Tree_DragOver can convert it back and refresh
            ' the selected target node. The effect it computes is discarded.
            Dim dragArgs As New DragEventArgs(_DragObject, 0, screenPt.X, screenPt.Y, DragDropEffects.Move, DragDropEffects.None)
            Tree_DragOver(Tree, dragArgs)
        End If

    End Sub

#End Region

End Class
