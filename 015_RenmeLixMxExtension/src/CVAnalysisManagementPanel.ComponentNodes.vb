' Keeps a Windows Forms tree of analysis components in step with the analysis model, and turns a
' click on a node into menu state. Each component is added, renamed, re-iconed or removed by
' matching node Text. So every rename or removal walks each branch where a copy of that node may
' sit: the type branch, the category tree under _CategoryBaseNode, and for attributes and layers
' the Data and Attributes branches. Because a TreeNode can have only one parent, a node is cloned
' before it is placed in a second branch. SelectTreeNode fills _sElementType, _sElement,
' _sCategory and _sLayer, which the menu's subs and OpenAttributeTable read. LayoutControls sizes
' the tab panels and decides which flow scroll bars show.
Imports RenmeLix.Analysis
Imports RenmeLix.AnalysisUI
Imports RenmeLix.BasicUI
Imports RenmeLix.Utility

Partial Public Class CVAnalysisManagementPanel
    Inherits System.Windows.Forms.UserControl

#Region "Private Methods"

    ' To open the attribute table, we first need to fetch this layer between Analysis object and retrieve
    ' its associated ArcMap layer, which we must obtain by fetching the corresponding ArcMap layer from the
    ' Map connected to the scenario
    Private Sub OpenAttributeTable()
        ' Any failure, including a layer name in _sLayer that the analysis does not hold, is
        ' reported as a critical GuiException rather than raised to the caller.
        Try
            Dim lyr As ICVLayer
            lyr = Analysis.Layers.Item(_sLayer)
            Dim scn As ICVScenario = Nothing
            ' If the active map name matches no scenario, the lookup throws and the base
            ' scenario's map is used instead.
            Try
                scn = Analysis.Scenarios.Item(Analysis.ActiveMapName)
            Catch
                scn = Analysis.Scenarios.BaseScenario
            End Try
            RenmeLix.MxExtension.ArcHelper.OpenAttributeTable(lyr, scn.Name)
        Catch ex As Exception
            CVError.ShowError(Me, New GuiException("Error opening attribute table for layer " & _sLayer, ex, ecv_ErrorLevel.Critical))
        End Try
    End Sub

    ' The clicked node's kind, element, layer and category go into the fields the menu's subs read, and
    ' the menu shows what applies to that kind of node
    Private Sub SelectTreeNode(ByVal node As System.Windows.Forms.TreeNode)
        ' Convert.ToString turns a Nothing tag into an empty string, so the comparisons below need
        ' no null check.
        Dim sTag As String = Convert.ToString(node.Tag)
        Dim groupNode As TreeNode = node

        ' The group of a node is its first-level node (Data, Scenarios, Assumptions, ...), whose tag
        ' names the kind; the analysis node is its own
        Do While GetNodeDepth(groupNode) > 1
            groupNode = groupNode.Parent
        Loop
        ' Example: for an attribute under Attributes > Roads > Category, the root is depth 0 and
        ' the element is depth 4, so the loop climbs three times to the Attributes group and
        ' sGroup takes that group's tag.
        Dim sGroup As String = Convert.ToString(groupNode.Tag)

        ' The tree's highlight follows the node the menu is being built for.
        Tree.SelectedNode = node
        ' The branches below only switch items on, so they depend on starting from the state
        ' HideMenuItems leaves.
        HideMenuItems()

        ' Category and layer are cleared first, so values from an earlier selection never reach
        ' the menu handlers.
        _sElementType = sTag
        _sElement = node.Text
        _sCategory = Nothing
        _sLayer = Nothing

        ' The analysis root carries the tag "Base" and offers only its properties.
        If sTag = "Base" Then
            _sElementType = "Analysis"
            mnuProperties.Visible = True
        ElseIf node Is groupNode OrElse node.Parent Is _AlertsNode Then
            ' A group, or a type folder of the alerts: new components of its kind
            _sElement = Nothing
            ' Example: a click on the group tagged "Layer" shows New Layer and Add Layer, and
            ' every other New item stays hidden.
            mnuNewLayer.Visible = (sGroup = "Layer")
            mnuAddLayer.Visible = mnuNewLayer.Visible
            mnuNewScenario.Visible = (sGroup = "Scenario")
            mnuNewChart.Visible = (sGroup = "Chart")
            mnuNewAlert.Visible = (sGroup = "Alert")
            mnuNewAssumption.Visible = (sGroup = "Assumption")
            mnuNewAttribute.Visible = (sGroup = "Attribute")
            mnuNewIndicator.Visible = (sGroup = "Indicator")
            ' New Category is offered only on the groups whose elements are filed by category.
            mnuNewCategory.Visible = mnuNewAssumption.Visible OrElse mnuNewAttribute.Visible OrElse mnuNewIndicator.Visible
        ElseIf sTag = "Category" Then
            ' A category of the assumptions or indicators, or of a layer under the attributes
            _sCategory = node.Text
            ' Under the attributes, a category's parent is a layer node, so its text names the
            ' layer.
            If sGroup = "Attribute" Then _sLayer = node.Parent.Text
            mnuNewAssumption.Visible = (sGroup = "Assumption")
            mnuNewAttribute.Visible = (sGroup = "Attribute")
            mnuNewIndicator.Visible = (sGroup = "Indicator")
            mnuNewCategory.Visible = True
            mnuDelete.Visible = True
            ' As on the category tab, the empty category is not deleted
            mnuDelete.Enabled = (node.Text <> Analysis.Categories.EmptyName)
            mnuProperties.Visible = True
        Else
            If sTag = "Element" Then
                ' As in Tree_ItemDrag, the node two levels up names an element's kind (a layer, an
                ' attribute's); its parent is its category (an alert's, its type folder)
                _sElementType = Convert.ToString(node.Parent.Parent.Tag)
                If _sElementType = "Layer" Then
                    _sElementType = "Attribute"
                    _sLayer = node.Parent.Parent.Text
                End If
                ' An alert's parent is its type folder, not a category, so _sCategory stays
                ' Nothing.
                If _sElementType <> "Alert" Then _sCategory = node.Parent.Text
            ElseIf sTag = "Layer" Then
                _sLayer = node.Text
            End If

            ' Scenario and chart nodes keep their own tag as the type, so no case matches them.
            Select Case _sElementType
                Case "Assumption", "Attribute", "Indicator"
                    mnuNewAlert.Visible = True
                    mnuEditFormula.Visible = (_sElementType <> "Assumption")
                    mnuAttributeTable.Visible = (_sElementType = "Attribute")
                Case "Layer"
                    mnuNewAttribute.Visible = True
                    mnuAttributeTable.Visible = True
                    mnuMakeDynamic.Visible = True
                    ' Make Dynamic is shown for every layer but is greyed out once the layer is
                    ' already dynamic.
                    mnuMakeDynamic.Enabled = Not Analysis.Layers(_sLayer).IsDynamic
            End Select
            ' Duplicate has code for elements, alerts and charts only
            mnuDuplicate.Visible = (_sElementType <> "Scenario" AndAlso _sElementType <> "Layer")
            ' Every named component can be deleted and has properties.
            mnuDelete.Visible = True
            mnuProperties.Visible = True
        End If

        ' Every node but the analysis offers the list of its group
        mnuLayerList.Visible = (sGroup = "Layer")
        mnuScenarioList.Visible = (sGroup = "Scenario")
        mnuAssumptionList.Visible = (sGroup = "Assumption")
        mnuAttributeList.Visible = (sGroup = "Attribute")
        mnuIndicatorList.Visible = (sGroup = "Indicator")
        mnuAlertList.Visible = (sGroup = "Alert")
        mnuChartList.Visible = (sGroup = "Chart")

        ' A separator shows only between items shown
        Dim sep As MenuItem = Nothing
        ' sep holds the last separator seen since the previous visible item and is shown only once
        ' a visible item follows it and another sits above. Example: with [A shown, -, B hidden,
        ' -, C shown], only the second separator appears. Leading separators, trailing separators
        ' and all but the last of a run stay as they were left.
        Dim bAbove As Boolean = False
        For Each item As MenuItem In TreeMenu.MenuItems
            If item.Text = "-" Then
                sep = item
            ElseIf item.Visible Then
                If bAbove AndAlso sep IsNot Nothing Then sep.Visible = True
                sep = Nothing
                bAbove = True
            End If
        Next
    End Sub

    ' Returns the depth of a node in the tree, where the root returns 0. If node is a Nothing reference, returns -1
    Private Function GetNodeDepth(ByVal node As TreeNode) As Integer
        ' Counts Parent hops up to the root. Example: a layer node under the Data group returns 2.
        Dim iDepth As Integer = 0

        If node Is Nothing Then
            Return -1
        End If

        Do Until node.Parent Is Nothing
            iDepth += 1
            node = node.Parent
        Loop

        Return iDepth
    End Function

    ''' <summary>
    ''' Sizes the three tab panels to the control and lays out the category buttons and the flow
    ''' tab's icons and links. It then shows, hides and ranges the flow scroll bars to suit the
    ''' current size.
    ''' </summary>
    Private Sub LayoutControls()

        Dim IDLFSize As Size = New Size()
        Dim sYAxis As Integer

        ' Paired with ResumeLayout at the end, so the many size and position changes below are
        ' laid out once.
        Me.SuspendLayout()

        'Code for Project Tab
        ' First, resize each of the panel's to fit the tab
        pnlFlowView.Height = Height - Tabs.Height - lnkConceptualHelpWorkFlow.Height - 5
        ' Each panel fills the height left below the tab strip and the help link, and the flow
        ' view is 5 pixels shorter.
        pnlTreeView.Height = Height - Tabs.Height - lnkConceptualHelpWorkFlow.Height
        pnlCategoryView.Height = Height - Tabs.Height - lnkConceptualHelpWorkFlow.Height
        pnlFlowView.Width = Width
        pnlTreeView.Width = Width
        pnlCategoryView.Width = Width
        ' Next, resize and position the logical children on the Category Tab
        CategoryTree.Height = pnlCategoryView.Height - (btnAlphabetical.Height + 8)
        btnAlphabetical.Top = CategoryTree.Bottom + 4
        btnMoveUp.Top = btnAlphabetical.Top
        btnMoveDown.Top = btnMoveUp.Top
        btnNewCategory.Top = btnMoveUp.Top
        btnRenameCategory.Top = btnMoveUp.Top
        btnDeleteCategory.Top = btnMoveUp.Top
        ' Lay out the the Flow Tab
        lnkData.Top = icnData.Bottom
        lnkAssumptions.Top = icnAssumptions.Bottom
        lnkAlternatives.Top = icnAlternatives.Bottom
        lnkCalculations.Top = icnCalculations.Bottom
        lnkIndicators.Top = icnIndicators.Bottom
        lnkAlerts.Top = icnAlerts.Bottom
        lnkCharts.Top = icnCharts.Bottom
        lnkReports.Top = icnReports.Bottom

        ' Integer division centres the link under its icon. Example: icon Left 10, Width 32, link
        ' Width 60 gives 10 + 16 - 30 = -4.
        lnkData.Left = icnData.Left + (icnData.Width \ 2) - (lnkData.Width \ 2)
        lnkAssumptions.Left = icnAssumptions.Left + (icnAssumptions.Width \ 2) - (lnkAssumptions.Width \ 2)
        lnkAlternatives.Left = icnAlternatives.Left + (icnAlternatives.Width \ 2) - (lnkAlternatives.Width \ 2)
        lnkCalculations.Left = icnCalculations.Left + (icnCalculations.Width \ 2) - (lnkCalculations.Width \ 2)
        lnkIndicators.Left = icnIndicators.Left + (icnIndicators.Width \ 2) - (lnkIndicators.Width \ 2)
        lnkAlerts.Left = icnAlerts.Left + (icnAlerts.Width \ 2) - (lnkAlerts.Width \ 2)
        lnkCharts.Left = icnCharts.Left + (icnCharts.Width \ 2) - (lnkCharts.Width \ 2)
        lnkReports.Left = icnReports.Left + (icnReports.Width \ 2) - (lnkReports.Width \ 2)
        ' Resize the flow tab itself
        pnlFlow.Width = 222 ' Constant width
        ' The flow panel ends 2 pixels below the charts link, the lowest link.
        pnlFlow.Height = lnkCharts.Bottom + 2

        ' First, determine whether a scroll bar or two need to be visible
        ' Take the pretend visible part of the Flow
        ' Make pnlFlow just bigger than container, and see how much of a view we need.
        ' Unless overflowing in both directions, this is exactly how much visible space we'll have.
        ' Otherwise, base size is just a little bit too large in X and in Y, so we take off the right
        'size dimension by the size of a scrollbar
        IDLFSize = pnlFlowView.Size
        If pnlFlow.Width > IDLFSize.Width Then
            IDLFSize.Height = IDLFSize.Height - HFlowScroll.Height
        End If
        If pnlFlow.Height > IDLFSize.Height Then
            IDLFSize.Width = IDLFSize.Width - VFlowScroll.Width
        End If
        pnlFlowScroll.Size = IDLFSize

        ' Configure the horizontal scrollbar
        If pnlFlow.Width <= IDLFSize.Width Then
            HFlowScroll.Visible = False
            ' When everything fits, any earlier scroll offset is dropped.
            pnlFlow.Left = 0 ' Keep things justified
        Else
            ' The range is the hidden width. Example: 222 - 183 = 39. A panel scrolled further
            ' left than -39 after a resize is pulled back, so no blank strip shows at the right.
            HFlowScroll.Maximum = pnlFlow.Width - pnlFlowScroll.Width
            HFlowScroll.Enabled = True
            If pnlFlow.Left < -HFlowScroll.Maximum Then
                pnlFlow.Left = -HFlowScroll.Maximum
            End If
            HFlowScroll.Top = pnlFlowScroll.Bottom
            HFlowScroll.Width = pnlFlowScroll.Width
            HFlowScroll.Visible = True
        End If

        'Configure the vertical scrollbar
        If pnlFlow.Height <= IDLFSize.Height Then
            VFlowScroll.Visible = False
            pnlFlow.Top = 0 ' Keep things justified
        Else
            ' The hidden height is rounded up to a whole number of LargeChange steps. Example: 290
            ' - 283 = 7 with LargeChange 10 gives 10.
            sYAxis = pnlFlow.Height - IDLFSize.Height
            If sYAxis Mod VFlowScroll.LargeChange <> 0 Then
                sYAxis += VFlowScroll.LargeChange - (sYAxis Mod VFlowScroll.LargeChange)
            End If
            ' Value is clamped before Maximum is lowered, so the thumb stays inside the new range.
            If VFlowScroll.Value > sYAxis Then
                VFlowScroll.Value = sYAxis
            End If
            VFlowScroll.Maximum = sYAxis
            VFlowScroll.Enabled = True
            If pnlFlow.Top < -VFlowScroll.Maximum Then
                pnlFlow.Top = -VFlowScroll.Maximum
            End If
            ' The bars sit along the right and bottom edges of the visible area sized above.
            VFlowScroll.Left = pnlFlowScroll.Right
            VFlowScroll.Height = pnlFlowScroll.Height
            VFlowScroll.Visible = True
        End If

        ResumeLayout()
    End Sub

#Region "CVAnalysisComponentCollectionControl Event Handlers"

#Region "ICVAlert methods"

    ''' <summary>
    ''' An alert is filed under the Alerts type folder of the component type of its linked element.
    ''' For any other type, GetAlertNode returns Nothing and no node is added. The "Element" tag
    ''' makes SelectTreeNode look two levels up and find the Alerts group.
    ''' </summary>
    Private Sub AddAlert(ByVal alert As ICVAlert)

        Dim newNode As TreeNode = Nothing, parentNode As TreeNode = Nothing

        newNode = New TreeNode(alert.Name)
        newNode.Tag = "Element"
        newNode.ImageIndex = _iAlertImgIndex
        newNode.SelectedImageIndex = newNode.ImageIndex

        parentNode = GetAlertNode(alert.LinkElement.ComponentType) ' see if this is an assumption, indicator or attribute alert
        If Not parentNode Is Nothing Then
            parentNode.Nodes.Add(newNode)
        End If
    End Sub

    Private Sub AddAlertArray(ByVal alerts As ICollection)
        For Each alert As ICVAlert In alerts
            AddAlert(alert)
        Next
    End Sub

    ''' <summary>
    ''' Depends on the folder order under _AlertsNode: assumptions at index 0, attributes at 1,
    ''' indicators at 2. Any other type returns Nothing.
    ''' </summary>
    Private Function GetAlertNode(ByVal type As ecv_ComponentType) As TreeNode
        If type = ecv_ComponentType.Assumption Then
            Return _AlertsNode.Nodes(0)
        ElseIf type = ecv_ComponentType.Attribute Then
            Return _AlertsNode.Nodes(1)
        ElseIf type = ecv_ComponentType.Indicator Then
            Return _AlertsNode.Nodes(2)
        Else
            Return Nothing
        End If
    End Function

    Private Sub RenameAlertInTree(ByVal sOldName As String, ByVal alert As ICVAlert)
        Dim node As TreeNode = Nothing
        ' Every alert in the folder that still carries the old name is renamed, not only the
        ' first.
        For Each node In GetAlertNode(alert.LinkElement.ComponentType).Nodes
            If node.Text = sOldName Then
                node.Text = alert.Name
            End If
        Next
    End Sub

    Private Sub RemoveAlertFromTree(ByVal alert As ICVAlert)
        Dim parentNode As TreeNode = Nothing
        Dim i As Integer
        Dim node As TreeNode

        parentNode = GetAlertNode(alert.LinkElement.ComponentType)
        ' The loop runs backwards so that a removal does not shift nodes still to be checked.
        ' Every node with the alert's name in that folder goes.
        For i = parentNode.Nodes.Count - 1 To 0 Step -1
            node = parentNode.Nodes(i)
            If node.Text = alert.Name Then
                parentNode.Nodes.Remove(node)
            End If
        Next
    End Sub

#End Region

#Region "ICVElement methods"

    Private Sub AddAssumption(ByVal assumption As ICVAssumption)
        Call AddElement(_AssumptionsNode, assumption)
    End Sub

    Private Sub AddIndicator(ByVal indicator As ICVIndicator)
        Call AddElement(_IndicatorsNode, indicator)
    End Sub

    ''' <summary>
    ''' The node is placed under the child of parentNode whose text equals the element's category,
    ''' or directly under parentNode when the category is Nothing. A copy is then placed under the
    ''' same category in the category tree, in the type folder that GetTypeNodeIndex picks. An
    ''' element of any other component type keeps the default image index.
    ''' </summary>
    Private Sub AddElement(ByVal parentNode As TreeNode, ByVal element As ICVElement)
        Dim newNode As TreeNode = Nothing
        Dim catNode As TreeNode, baseNode As TreeNode

        newNode = New TreeNode(element.Name)
        newNode.Tag = "Element"

        If element.ComponentType = ecv_ComponentType.Attribute Then
            newNode.ImageIndex = _iAttrImgIndex
        ElseIf element.ComponentType = ecv_ComponentType.Assumption Then
            newNode.ImageIndex = _iAsmpImgIndex
        ElseIf element.ComponentType = ecv_ComponentType.Indicator Then
            newNode.ImageIndex = _iIndImgIndex
        End If

        newNode.SelectedImageIndex = newNode.ImageIndex

        If element.Category Is Nothing Then
            parentNode.Nodes.Add(newNode)
        Else
            ' A category with no matching node leaves the element out of this branch.
            For Each catNode In parentNode.Nodes
                If catNode.Text = element.Category Then
                    catNode.Nodes.Add(newNode)
                End If
            Next
            ' The first node already has a parent, so the category tree receives a clone.
            newNode = newNode.Clone
            For Each baseNode In _CategoryBaseNode.Nodes
                If baseNode.Text = element.Category Then
                    baseNode.Nodes(GetTypeNodeIndex(element.ComponentType)).Nodes.Add(newNode)
                End If
            Next
        End If

    End Sub

    Private Sub AddElementArray(ByVal parentNode As TreeNode, ByVal list As ICollection)
        ' sort the elements before adding them to tree
        Dim sortedList As ArrayList = New ArrayList(list)
        ' The elements are sorted into a copy with CVElementSorter, so nodes appear in that order
        ' and the caller's collection is left as it is.
        sortedList.Sort(New CVElementSorter)

        For Each element As ICVElement In sortedList
            AddElement(parentNode, element)
        Next
    End Sub

    ''' <summary>
    ''' Attributes go through AddAttribute, which applies the data-type filter and the per-layer
    ''' copies. Other component types add nothing.
    ''' </summary>
    Private Sub AddElementToTree(ByVal element As ICVElement)
        If element.ComponentType = ecv_ComponentType.Assumption Then
            AddAssumption(element)
        ElseIf element.ComponentType = ecv_ComponentType.Attribute Then
            AddAttribute(element)
        ElseIf element.ComponentType = ecv_ComponentType.Indicator Then
            AddIndicator(element)
        End If
    End Sub

    ''' <summary>
    ''' Removes the element by name from two places: each category's type folder in the category
    ''' tree, then each category node of the type branch. Each pass runs backwards so removals do
    ''' not skip nodes, and a name match is removed wherever it sits.
    ''' </summary>
    Private Sub RemoveElementFromTree(ByVal element As ICVElement)
        Dim catNode As TreeNode = Nothing
        Dim typeNode As TreeNode = Nothing
        Dim tNode As TreeNode
        Dim iCount As Integer

        For Each tNode In _CategoryBaseNode.Nodes
            typeNode = tNode.Nodes(GetTypeNodeIndex(element.ComponentType))

            For iCount = typeNode.Nodes.Count - 1 To 0 Step -1
                catNode = typeNode.Nodes(iCount)
                If catNode.Text = element.Name Then
                    typeNode.Nodes.Remove(catNode)
                End If
            Next

        Next

        typeNode = GetTypeBaseNode(element.ComponentType)

        For Each tNode In typeNode.Nodes
            For iCount = tNode.Nodes.Count - 1 To 0 Step -1
                catNode = tNode.Nodes(iCount)
                If catNode.Text = element.Name Then
                    tNode.Nodes.Remove(catNode)
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' sName is the old name. Matches are renamed in the same two places that RemoveElementFromTree
    ''' searches.
    ''' </summary>
    Private Sub SetElementNameInTree(ByVal sName As String, ByVal element As ICVElement)
        Dim nodes As TreeNodeCollection = Nothing
        Dim node As TreeNode = Nothing, base As TreeNode = Nothing

        For Each base In _CategoryBaseNode.Nodes
            nodes = base.Nodes(GetTypeNodeIndex(element.ComponentType)).Nodes
            For Each node In nodes
                If node.Text = sName Then
                    node.Text = element.Name
                End If
            Next
        Next

        nodes = GetTypeBaseNode(element.ComponentType).Nodes
        For Each base In nodes
            For Each node In base.Nodes
                If node.Text = sName Then
                    node.Text = element.Name
                End If
            Next
        Next
    End Sub

#End Region

#Region "ICVAttributes methods"
    Private Sub AddAttribute(ByVal attribute As ICVAttribute)
        Dim layerNode As TreeNode = Nothing, catNode As TreeNode = Nothing
        Dim newNode As TreeNode = Nothing
        Dim reqLayer As ICVLayer

        ' We ignore all attribute but those of type Short, Long, Float, Double, Text and Date
        If attribute.DataType <> ecv_FieldType.Double AndAlso _
            attribute.DataType <> ecv_FieldType.Single AndAlso _
            attribute.DataType <> ecv_FieldType.String AndAlso _
            attribute.DataType <> ecv_FieldType.SmallInteger AndAlso _
            attribute.DataType <> ecv_FieldType.Integer AndAlso _
            attribute.DataType <> ecv_FieldType.Date Then
            Exit Sub
        End If

        ' An attribute with a formula uses the image right after the plain attribute image.
        ' SetAttributeIconInTree and AddAttributesToNode keep the same rule.
        newNode = New TreeNode(attribute.Name)
        newNode.Tag = "Element"
        If attribute.HasFormula Then
            newNode.ImageIndex = _iAttrImgIndex + 1
        Else
            newNode.ImageIndex = _iAttrImgIndex
        End If
        newNode.SelectedImageIndex = newNode.ImageIndex

        ' One node goes into each of two places for every layer that GetCommonLayers returns for
        ' the attribute's layer. A missing place is skipped.
        For Each reqLayer In Analysis.Layers.GetCommonLayers(attribute.Layer)
            catNode = GetLayerCatNode(reqLayer.Name, attribute.Category)  ' layer node under attributes
            If Not catNode Is Nothing Then
                SmartAdd(catNode, newNode)
            End If
            newNode = newNode.Clone  ' clone the attribute node ccreated all new childs, somehow also linked.

            layerNode = GetCatLayerNode(reqLayer.Name, attribute.Category)  ' layer node under data
            If Not layerNode Is Nothing Then
                SmartAdd(layerNode, newNode)
                ' Cloning again after each add leaves the next layer a node that has no parent
                ' yet.
                newNode = newNode.Clone
            End If
        Next
    End Sub

    Private Sub AddAttributeArray(ByVal attributes As ICollection)
        Dim sortedList As ArrayList = New ArrayList(attributes)
        ' The same sorter as AddElementArray fixes the order in which the attributes enter the
        ' tree.
        sortedList.Sort(New CVElementSorter)

        For Each attribute As ICVAttribute In sortedList
            AddAttribute(attribute)
        Next
    End Sub

    ''' <summary>
    ''' sName is the old name. Both nodes for each common layer are searched, and every match is
    ''' renamed.
    ''' </summary>
    Private Sub SetAttributeNameInTree(ByVal sName As String, ByVal attr As ICVAttribute)
        Dim layer As ICVLayer

        For Each layer In Analysis.Layers.GetCommonLayers(attr.Layer)
            Dim Node As TreeNode = Nothing
            Dim catNode As TreeNode = GetCatLayerNode(layer.Name, attr.Category)
            ' search the node to be renamed in the list of subchildren of the category
            For Each Node In catNode.Nodes
                If Node.Text = sName Then
                    Node.Text = attr.Name
                End If
            Next
            ' do the symmetric treatment for the layer subtree
            For Each Node In GetLayerCatNode(layer.Name, attr.Category).Nodes
                If Node.Text = sName Then
                    Node.Text = attr.Name
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' The icon is chosen from HasFormula at the time of the call and set on each copy of the
    ''' attribute, for every common layer. A place that GetCatLayerNode or GetLayerCatNode cannot
    ''' find is skipped.
    ''' </summary>
    Private Sub SetAttributeIconInTree(ByVal attr As ICVAttribute)
        Dim layerNode As TreeNode = Nothing, catNode As TreeNode = Nothing, Node As TreeNode
        Dim sAttrName As String

        sAttrName = attr.Name
        Dim layer As ICVLayer

        For Each layer In Analysis.Layers.GetCommonLayers(attr.Layer)
            'find the attribute node in the base categories branch of the tree

            layerNode = GetCatLayerNode(layer.Name, attr.Category)
            If Not layerNode Is Nothing Then
                ' search the node to be updated in the list of subchildren of the category
                For Each Node In layerNode.Nodes
                    If Node.Text = sAttrName Then
                        If attr.HasFormula Then
                            Node.ImageIndex = _iAttrImgIndex + 1
                        Else
                            Node.ImageIndex = _iAttrImgIndex
                        End If
                        Node.SelectedImageIndex = Node.ImageIndex
                    End If
                Next
            End If

            catNode = GetLayerCatNode(layer.Name, attr.Category)
            If Not catNode Is Nothing Then

                For Each Node In catNode.Nodes
                    If Node.Text = sAttrName Then
                        If attr.HasFormula Then
                            Node.ImageIndex = _iAttrImgIndex + 1
                        Else
                            Node.ImageIndex = _iAttrImgIndex
                        End If
                        Node.SelectedImageIndex = Node.ImageIndex
                    End If
                Next
            End If

        Next
    End Sub

    ''' <summary>
    ''' Removes every node carrying the attribute's name from both places for each common layer,
    ''' walking backwards so removals do not skip nodes.
    ''' </summary>
    Private Sub RemoveAttributeFromTree(ByVal attr As ICVAttribute)
        Dim layer As ICVLayer
        Dim layerNode As TreeNode = Nothing, catNode As TreeNode = Nothing
        Dim node As TreeNode
        Dim i As Integer

        For Each layer In Analysis.Layers.GetCommonLayers(attr.Layer)
            layerNode = GetCatLayerNode(layer.Name, attr.Category)
            If Not layerNode Is Nothing Then
                For i = layerNode.Nodes.Count - 1 To 0 Step -1
                    node = layerNode.Nodes(i)
                    If node.Text = attr.Name Then
                        layerNode.Nodes.Remove(node)
                    End If
                Next
            End If

            catNode = GetLayerCatNode(layer.Name, attr.Category)
            If Not catNode Is Nothing Then
                For i = catNode.Nodes.Count - 1 To 0 Step -1
                    node = catNode.Nodes(i)
                    If node.Text = attr.Name Then
                        catNode.Nodes.Remove(node)
                    End If
                Next
            End If
        Next
    End Sub

#End Region

#Region "ICVLayer methods"

    ''' <summary>
    ''' The layer gets a node in the Data branch, and a copy in the attribute folder of each
    ''' category in the category tree. Another copy, with category children from AddCategoryNodes,
    ''' goes under the Attributes branch. Each category-level node is filled with that category's
    ''' attributes by AddAttributesToNode.
    ''' </summary>
    Private Sub AddLayer(ByVal layer As ICVLayer)
        Dim layerNode As TreeNode = Nothing, attrNode As TreeNode = Nothing
        Dim catAttrNode As TreeNode = Nothing, tNode As TreeNode = Nothing

        ' First, create the node
        layerNode = New TreeNode(layer.Name)
        layerNode.Tag = "Layer"

        ' A linked layer's icon (+2) takes precedence over a dynamic one (+1). SetLayerIconInTree
        ' keeps the same order.
        If layer.IsLinked Then
            layerNode.ImageIndex = _iLayerImgIndex + 2
        ElseIf layer.IsDynamic Then
            layerNode.ImageIndex = _iLayerImgIndex + 1
        Else
            layerNode.ImageIndex = _iLayerImgIndex
        End If
        layerNode.SelectedImageIndex = layerNode.ImageIndex

        'Then add it to the data node
        If Not NodeExists(layerNode.Text, _DataNode) Then
            _DataNode.Nodes.Add(layerNode)
        End If

        'add each category nodes, along with equivalent attrib nodes to bottom of tree.
        For Each tNode In _CategoryBaseNode.Nodes
            catAttrNode = tNode.Nodes(GetTypeNodeIndex(ecv_ComponentType.Attribute))
            If Not NodeExists(layerNode.Text, catAttrNode) Then
                ' layerNode has no children yet, so each clone starts empty and receives only its
                ' own category's attributes.
                attrNode = layerNode.Clone
                catAttrNode.Nodes.Add(attrNode)
                AddAttributesToNode(layer, tNode.Text, attrNode)
            End If
        Next

        'Do the same thing for the new attributes node.
        catAttrNode = layerNode.Clone
        ' AddCategoryNodes fills the clone with category nodes, and each one's text is then used
        ' as the category to match.
        AddCategoryNodes(catAttrNode)
        For Each attrNode In catAttrNode.Nodes
            AddAttributesToNode(layer, attrNode.Text, attrNode)
        Next
        _AttributesNode.Nodes.Add(catAttrNode)

    End Sub

    Private Sub AddLayerArray(ByVal layers As ICollection)
        For Each layer As ICVLayer In layers
            AddLayer(layer)
        Next
    End Sub

    ''' <summary>
    ''' Removes every node with the layer's name from the Data branch, the Attributes branch and
    ''' each category's attribute folder, walking backwards so removals do not skip nodes.
    ''' </summary>
    Private Sub RemoveLayerFromTree(ByVal sName As String)
        Dim parentNode As TreeNode = Nothing, layerNode As TreeNode = Nothing
        Dim tNode As TreeNode
        Dim iLayerNodes As Integer

        For iLayerNodes = _DataNode.Nodes.Count - 1 To 0 Step -1
            layerNode = _DataNode.Nodes(iLayerNodes)
            If layerNode.Text = sName Then
                _DataNode.Nodes.Remove(layerNode)
            End If
        Next

        For iLayerNodes = _AttributesNode.Nodes.Count - 1 To 0 Step -1
            layerNode = _AttributesNode.Nodes(iLayerNodes)
            If layerNode.Text = sName Then
                _AttributesNode.Nodes.Remove(layerNode)
            End If
        Next

        For Each tNode In _CategoryBaseNode.Nodes
            parentNode = tNode.Nodes(GetTypeNodeIndex(ecv_ComponentType.Attribute))
            For iLayerNodes = parentNode.Nodes.Count - 1 To 0 Step -1
                layerNode = parentNode.Nodes(iLayerNodes)
                If layerNode.Text = sName Then
                    parentNode.Nodes.Remove(layerNode)
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' The icon is recomputed from IsLinked and IsDynamic and set on the layer's node in each of
    ''' the three branches that AddLayer fills.
    ''' </summary>
    Private Sub SetLayerIconInTree(ByVal layer As ICVLayer)
        Dim iImageIndex As Integer = 0
        Dim sLayerName As String = layer.Name
        Dim Node As TreeNode
        Dim tNode As TreeNode

        If layer.IsLinked Then
            iImageIndex = _iLayerImgIndex + 2
        ElseIf layer.IsDynamic Then
            iImageIndex = _iLayerImgIndex + 1
        Else
            iImageIndex = _iLayerImgIndex
        End If

        ' search the layer node in each branch of the tree and update its icon
        For Each Node In _DataNode.Nodes
            If Node.Text = sLayerName Then
                Node.ImageIndex = iImageIndex
                Node.SelectedImageIndex = Node.ImageIndex
            End If
        Next
        For Each Node In _AttributesNode.Nodes
            If Node.Text = sLayerName Then
                Node.ImageIndex = iImageIndex
                Node.SelectedImageIndex = Node.ImageIndex
            End If
        Next
        For Each tNode In _CategoryBaseNode.Nodes
            For Each Node In tNode.Nodes(GetTypeNodeIndex(ecv_ComponentType.Attribute)).Nodes
                If Node.Text = sLayerName Then
                    Node.ImageIndex = iImageIndex
                    Node.SelectedImageIndex = Node.ImageIndex
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Only the layer nodes themselves are renamed. Their attribute children keep their text.
    ''' </summary>
    Private Sub SetLayerNameInTree(ByVal sOldName As String, ByVal sNewName As String)
        Dim node As TreeNode = Nothing, base As TreeNode = Nothing

        For Each node In _DataNode.Nodes
            If node.Text = sOldName Then
                node.Text = sNewName
            End If
        Next

        For Each node In _AttributesNode.Nodes
            If node.Text = sOldName Then
                node.Text = sNewName
            End If
        Next

        For Each base In _CategoryBaseNode.Nodes
            For Each node In base.Nodes(GetTypeNodeIndex(ecv_ComponentType.Attribute)).Nodes
                If node.Text = sOldName Then
                    node.Text = sNewName
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Adds one node for each attribute of the layer whose data type is one of the six kept types
    ''' and whose category equals sCategory. Nodes are added in the order of layer.Attributes,
    ''' without the sorting that AddAttributeArray applies.
    ''' </summary>
    Private Sub AddAttributesToNode(ByVal layer As ICVLayer, ByVal sCategory As String, ByVal layerNode As TreeNode)
        Dim bAdd As Boolean = False, attribNode As TreeNode = Nothing, attribute As ICVAttribute

        For Each attribute In layer.Attributes
            If attribute.DataType = ecv_FieldType.Double OrElse _
               attribute.DataType = ecv_FieldType.Single OrElse _
               attribute.DataType = ecv_FieldType.String OrElse _
               attribute.DataType = ecv_FieldType.SmallInteger OrElse _
               attribute.DataType = ecv_FieldType.Integer OrElse _
               attribute.DataType = ecv_FieldType.Date Then
                If attribute.Category = sCategory Then
                    bAdd = True
                Else
                    bAdd = False
                End If
            Else
                bAdd = False
            End If

            If bAdd Then
                attribNode = New TreeNode(attribute.Name)
                attribNode.Tag = "Element"
                If attribute.HasFormula Then
                    attribNode.ImageIndex = _iAttrImgIndex + 1
                Else
                    attribNode.ImageIndex = _iAttrImgIndex
                End If
                attribNode.SelectedImageIndex = attribNode.ImageIndex
                layerNode.Nodes.Add(attribNode)
            End If
        Next
    End Sub

#End Region

#Region "ICVChart methods"

    Private Sub AddChart(ByVal chart As ICVChart)
        Dim newNode As TreeNode = Nothing

        newNode = New TreeNode(chart.Name)
        ' The "Chart" tag makes SelectTreeNode treat the chart itself as the element type, so
        ' Duplicate, Delete and Properties show for it.
        newNode.Tag = "Chart"
        newNode.ImageIndex = _iChartImgIndex
        newNode.SelectedImageIndex = newNode.ImageIndex
        _ChartsNode.Nodes.Add(newNode)
    End Sub

    Private Sub AddChartArray(ByVal list As ICollection)
        For Each chart As ICVChart In list
            AddChart(chart)
        Next
    End Sub

    Private Sub RemoveChartFromTree(ByVal sName As String)
        Dim Node As TreeNode = Nothing
        Dim iNode As Integer

        ' The loop runs backwards so that a removal does not skip the next chart. Every chart node
        ' with that name goes.
        For iNode = _ChartsNode.Nodes.Count - 1 To 0 Step -1
            Node = _ChartsNode.Nodes(iNode)
            If Node.Text = sName Then
                _ChartsNode.Nodes.Remove(Node)
            End If
        Next
    End Sub

    Private Sub SetChartNameInTree(ByVal sOldName As String, ByVal sNewName As String)
        Dim Node As TreeNode

        ' Every chart node that still carries the old name is renamed.
        For Each Node In _ChartsNode.Nodes
            If Node.Text = sOldName Then
                Node.Text = sNewName
            End If
        Next
    End Sub

#End Region

#End Region

#End Region ' Private Methods
End Class
