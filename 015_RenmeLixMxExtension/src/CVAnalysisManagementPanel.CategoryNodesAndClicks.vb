' Builds the panel's tree views of an analysis and keeps them in step with it: scenarios, layers,
' elements grouped by type and category, and a separate category section where each category holds
' its own assumption, attribute and indicator branches. A category appears in several places at
' once: under the assumptions and indicators bases, under every layer of the attributes base, and
' under the category base. Adding, renaming, removing or emptying a category therefore walks each
' of those places in turn, and _iCategories tracks the count. SortCategories and SwapNodes match
' the category section's order to Analysis.Categories, and MoveUp and MoveDown write a new index
' back to the model. Tab, scroll, link, button and context-menu handlers switch the visible panel,
' save the chosen tab, and pass work to GUIHelper or to the panel's own commands.
Imports ESRI.ArcGIS.Carto

Imports RenmeLix.Analysis
Imports RenmeLix.AnalysisUI
Imports RenmeLix.BasicUI
Imports RenmeLix.Utility

Partial Public Class CVAnalysisManagementPanel
    Inherits System.Windows.Forms.UserControl


#Region "Helper tree functions (from CVOverviewControl)"
    ''' <summary>Add a Scenario node to the tree</summary>
    Private Sub AddScenario(ByVal scenario As ICVScenario)
        ' The Tag string marks the node's kind; the code tells node kinds apart by comparing Tag
        ' strings, as SelectCategoryNode does with "Category".
        Dim modelNode As TreeNode = Nothing
        modelNode = New TreeNode(scenario.Name)
        modelNode.Tag = "Scenario"
        modelNode.ImageIndex = _iScenImgIndex
        ' Using the same image when selected keeps the icon from changing as the user clicks the
        ' node.
        modelNode.SelectedImageIndex = modelNode.ImageIndex
        _ScenariosNode.Nodes.Add(modelNode)
    End Sub
    Private Sub AddScenarioArray(ByVal list As ICollection)
        ' Each item is cast to ICVScenario, so a collection holding anything else throws
        ' InvalidCastException here.
        For Each modelItem As ICVScenario In list
            AddScenario(modelItem)
        Next
    End Sub
    Private Sub RemoveScenarioFromTree(ByVal sName As String)
        Dim modelNode As TreeNode = Nothing

        ' Walks backwards so removing a node doesn't shift the ones not yet visited; every node
        ' whose text matches is removed, so duplicates with the same name all go.
        For i As Integer = _ScenariosNode.Nodes.Count - 1 To 0 Step -1
            modelNode = _ScenariosNode.Nodes(i)
            If (modelNode.Text = sName) Then
                _ScenariosNode.Nodes.Remove(modelNode)
            End If
        Next
    End Sub
    Private Sub SetScenarioNameInTree(ByVal sOldName As String, ByVal sNewName As String)
        ' Renames every scenario node with the old text, not just the first.
        For Each scenarioNode As TreeNode In _ScenariosNode.Nodes
            If scenarioNode.Text = sOldName Then scenarioNode.Text = sNewName
        Next
    End Sub

    ''' <remarks> Note that "smart add" replaces "Nodes.Add" across this class</remarks>
    Private Sub SmartAdd(ByVal parentNode As TreeNode, ByVal childNode As TreeNode)
        '-- We don't add the same node twice in any of our tree layouts

        For Each node As TreeNode In parentNode.Nodes
            ' Duplicates are judged by Text alone: a child named "Rate" is skipped if any sibling
            ' already reads "Rate", whatever its Tag.
            If node.Text = childNode.Text Then Return
        Next

        parentNode.Nodes.Add(childNode)
    End Sub

    Private Sub AddAllElements()
        ' Sections are filled in a fixed order; if one throws, the later ones are skipped, nodes
        ' already added stay, and the error text with its stack trace is shown.
        Try
            AddScenarioArray(Analysis.Scenarios)
            ' Layers go in by map order from GetOrderedLayers rather than in the order
            ' Analysis.Layers holds them.
            AddLayerArray(GetOrderedLayers(Analysis))
            AddAlertArray(Analysis.Alerts)
            AddElementArray(_AssumptionsNode, Analysis.Assumptions)
            AddAttributeArray(Analysis.Attributes)
            AddElementArray(_IndicatorsNode, Analysis.Indicators)
            AddChartArray(Analysis.Charts)
        Catch ex As Exception
            BasicUI.MessageBox.Show(Me, CVResourceLoader.LoadErrorString("err_showanalysiscomponents"), CVResourceLoader.LoadErrorString("title_showanalysiscomponents"), _
                System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, _
                ex.Message & Environment.NewLine & ex.StackTrace, 400)
        End Try
    End Sub

    '-- Similar to adding the element, we need to:
    '-- 1. Verify whether layer info is needed (no layer info for assumptions, indicators, and scenarios)    
    '-- 2. Determine proper category for element. 
    '-- 3. Find and select the node.    
    Private Sub CheckForCategoryChange(ByVal element As ICVElement)
        Dim catsNode As TreeNode = Nothing
        Dim sOldCat As String = Nothing
        Dim type As TreeNode = Nothing
        Dim nodeToMove As TreeNode = Nothing
        Dim destParentNode As TreeNode = Nothing
        Dim sLayer As String = Nothing

        Try
            ' Attributes sit one level deeper than other elements in the category section
            ' (category > Attributes type node > layer > attribute), so they are matched by layer
            ' name as well as element name.
            If (element.ComponentType = ecv_ComponentType.Attribute) Then
                '-- Make sure attribute is visible in tree (e.g., doesn't already exist in bad category)
                If ((CType(element, ICVAttribute).DataType = ecv_FieldType.SmallInteger) OrElse
                    (CType(element, ICVAttribute).DataType = ecv_FieldType.Blob) OrElse
                    (CType(element, ICVAttribute).DataType = ecv_FieldType.Double) OrElse
                    (CType(element, ICVAttribute).DataType = ecv_FieldType.Integer) OrElse
                    (CType(element, ICVAttribute).DataType = ecv_FieldType.String) OrElse
                    (CType(element, ICVAttribute).DataType = ecv_FieldType.String)) Then
                    sLayer = CType(element, ICVAttribute).Layer.Name
                    ' Scans every category's Attributes type node; if the name appears in several
                    ' categories the last match wins, and destParentNode is the layer node that
                    ' holds it.
                    For Each catNode As TreeNode In _CategoryBaseNode.Nodes
                        type = catNode.Nodes(Me.GetTypeNodeIndex(element.ComponentType))
                        For Each layerNode As TreeNode In type.Nodes
                            If (layerNode.Text = sLayer) Then
                                For Each attributeNode As TreeNode In layerNode.Nodes
                                    If (attributeNode.Text = element.Name) Then
                                        sOldCat = catNode.Text
                                        destParentNode = layerNode
                                        nodeToMove = attributeNode
                                    End If
                                Next
                            End If

                        Next
                    Next
                Else
                    ' Attributes of data types not listed above leave the tree untouched.
                    Return
                End If
            Else
                ' For assumptions and indicators the element nodes hang straight off the type node
                ' picked by GetTypeNodeIndex, e.g. category "A" > child 0 (Assumptions) > "Rate";
                ' the last match wins here too.
                For Each catNode As TreeNode In _CategoryBaseNode.Nodes
                    type = catNode.Nodes(Me.GetTypeNodeIndex(element.ComponentType))
                    For Each elemNode As TreeNode In type.Nodes
                        If (elemNode.Text = element.Name) Then
                            sOldCat = catNode.Text
                            destParentNode = type
                            nodeToMove = elemNode
                        End If
                    Next
                Next
            End If

            ' sOldCat stays Nothing when no node was found, and in VB Nothing compares equal to
            ' the empty string, so this branch reports the miss.
            If sOldCat = "" Then
                BasicUI.MessageBox.Show(Me, "Couldn't find the element in the category tree.", _
                                        "Error", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
            ElseIf sOldCat <> element.Category Then
                ' Both trees are frozen because the element moves twice: once in the category
                ' section and once under its type base.
                Tree.BeginUpdate()
                CategoryTree.BeginUpdate()

                '-- See if the node already exists under the new category
                If (element.ComponentType = ecv_ComponentType.Attribute) Then
                    ' For an attribute the destination is the same layer node under the new
                    ' category's Attributes branch.
                    catsNode = GetCatLayerNode(sLayer, element.Category)
                Else
                    catsNode = Me.GetCategoryNode(element.Category).Nodes(Me.GetTypeNodeIndex(element.ComponentType))
                End If

                '-- Do the actual drag-drop
                destParentNode.Nodes.Remove(nodeToMove)
                ' A TreeNode has only one parent, so it is removed from the old branch before
                ' being added under the new one.
                catsNode.Nodes.Add(nodeToMove)

                '-- Select the node in the destination tree
                destParentNode = Nothing
                catsNode = Nothing

                ' The second move is in the type-base layout. Attributes go from layer > old
                ' category to layer > new category under _AttributesNode; other elements go from
                ' type base > old category to type base > new category. Example: assumption "Rate"
                ' moving from "A" to "B" goes from _AssumptionsNode/A/Rate to _AssumptionsNode/B.
                If (element.ComponentType = ecv_ComponentType.Attribute) Then
                    destParentNode = GetLayerCatNode(sLayer, sOldCat)
                    For Each destNode As TreeNode In destParentNode.Nodes
                        If (destNode.Text = element.Name) Then nodeToMove = destNode
                    Next
                    catsNode = GetLayerCatNode(sLayer, element.Category)
                Else
                    destParentNode = Me.GetCategoryNodeInElement(sOldCat, element.ComponentType)
                    For Each destNode As TreeNode In destParentNode.Nodes
                        If (destNode.Text = element.Name) Then nodeToMove = destNode
                    Next
                    catsNode = Me.GetCategoryNodeInElement(element.Category, element.ComponentType)
                End If
                destParentNode.Nodes.Remove(nodeToMove)
                catsNode.Nodes.Add(nodeToMove)
                Tree.EndUpdate()
                CategoryTree.EndUpdate()
            End If
        Catch ex As Exception
            BasicUI.MessageBox.Show(Me, ex.Message, "Error", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error, _
                      MessageBoxDefaultButton.Button1, ex.StackTrace, 400)
        Finally
            ' Finally ends the update on every path, including when a lookup above threw partway
            ' through the move.
            Tree.EndUpdate()
            CategoryTree.EndUpdate()
        End Try

    End Sub

    '-- Note that it's the type (e.g. "assumption") that sets up the tree properly per category. 
    '-- Hence by definition each element-type node has each category node as a child node
    Private Function GetTypeNodeIndex(ByVal type As ecv_ComponentType) As Integer
        ' The indices follow the order in which AddElementNodes adds type nodes under each
        ' category (Assumptions, Attributes, Indicators); any other component type maps to 0, the
        ' Assumptions node.
        If (type = ecv_ComponentType.Assumption) Then
            Return 0
        ElseIf (type = ecv_ComponentType.Attribute) Then
            Return 1
        ElseIf (type = ecv_ComponentType.Indicator) Then
            Return 2
        Else
            Return 0
        End If
    End Function
    Private Function GetTypeBaseNode(ByVal type As ecv_ComponentType) As TreeNode
        ' Returns the root that groups this type's categories; other component types get Nothing,
        ' so callers that walk its Nodes need one of the three types.
        If (type = ecv_ComponentType.Assumption) Then
            Return _AssumptionsNode
        ElseIf (type = ecv_ComponentType.Attribute) Then
            Return _AttributesNode
        ElseIf (type = ecv_ComponentType.Indicator) Then
            Return _IndicatorsNode
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Matches a layer by display text among the direct children of _AttributesNode; returns
    ''' Nothing when it is absent.
    ''' </summary>
    Private Function GetLayerNode(ByVal sLayer As String) As TreeNode
        For Each node As TreeNode In _AttributesNode.Nodes
            If (node.Text = sLayer) Then Return node
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Type-base path: _AttributesNode &gt; layer sLayer &gt; category sCategory; returns the first
    ''' such node or Nothing.
    ''' </summary>
    Private Function GetLayerCatNode(ByVal sLayer As String, ByVal sCategory As String) As TreeNode
        For Each node As TreeNode In _AttributesNode.Nodes
            If (node.Text = sLayer) Then
                For Each childNode As TreeNode In node.Nodes
                    If childNode.Text = sCategory Then Return childNode
                Next

            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Category-section path, the mirror of GetLayerCatNode: _CategoryBaseNode &gt; category
    ''' sCategory &gt; Attributes type node &gt; layer sLayer.
    ''' </summary>
    Private Function GetCatLayerNode(ByVal sLayer As String, ByVal sCategory As String) As TreeNode
        For Each node As TreeNode In _CategoryBaseNode.Nodes
            If (node.Text = sCategory) Then
                For Each childNode As TreeNode In node.Nodes(GetTypeNodeIndex(ecv_ComponentType.Attribute)).Nodes
                    If childNode.Text = sLayer Then Return childNode
                Next

            End If
        Next
        Return Nothing
    End Function

    Private Sub AddLayerNodes(ByVal node As TreeNode)
        ' Layers come in map order, so every category's attribute branch lists them as the map
        ' does.
        Dim layerList As ArrayList = GetOrderedLayers(Analysis)
        Dim modelNode As TreeNode = Nothing
        modelNode = New TreeNode
        modelNode.Tag = "Layer"

        For Each layer As ICVLayer In layerList
            ' Each pass clones the previous node, so the Tag carries over while the new node is
            ' detached; adding a node that already sits in a collection throws.
            modelNode = CType(modelNode.Clone(), TreeNode)
            ' Linked is checked before dynamic, so a layer that is both gets the linked image.
            If layer.IsLinked Then
                modelNode.ImageIndex = _iLayerImgIndex + 2
            ElseIf layer.IsDynamic Then
                modelNode.ImageIndex = _iLayerImgIndex + 1
            Else
                modelNode.ImageIndex = _iLayerImgIndex
            End If
            modelNode.SelectedImageIndex = modelNode.ImageIndex
            modelNode.Text = layer.Name
            node.Nodes.Add(modelNode)
        Next
    End Sub

    Public Shared Function GetOrderedLayers(ByVal analysis As ICVAnalysis) As ArrayList
        Dim layerNames As IDictionary = Nothing
        Dim dataList As ArrayList = New ArrayList
        ' The analysis's layers are copied into a new list and sorted by a CVLayerSorter built
        ' from the base scenario map's layer-name keys, so analysis.Layers itself is not
        ' reordered.
        Dim layerList As ArrayList = New ArrayList(analysis.Layers)


        ' Get all the layers in the current map (list of layer names)
        layerNames = RenmeLix.Analysis.ArcHelper.GetDataLayerNames(analysis.Scenarios.BaseScenario.Map)

        ' Get the layer order from the map
        dataList.AddRange(layerNames.Keys)

        ' Do the sort
        layerList.Sort(New CVLayerSorter(dataList))

        Return layerList
    End Function

    Private Sub AddCategoryNodes(ByVal node As TreeNode)
        Dim catNode As TreeNode = Nothing

        ' One template node is built and then cloned per category, so each category gets its own
        ' node with the same Tag and images.
        catNode = New TreeNode
        catNode.Tag = "Category"
        catNode.ImageIndex = _iCatImgIndex
        catNode.SelectedImageIndex = catNode.ImageIndex

        For Each cat As String In Analysis.Categories.CategoryNames
            catNode = CType(catNode.Clone(), TreeNode)
            catNode.Text = cat
            node.Nodes.Add(catNode)
        Next

    End Sub

    '-- Returns node in CATEGORIES section (i.e., first cat node under assumptions base) of tree
    Private Function GetCategoryNode(ByVal sName As String) As TreeNode
        ' Only the direct children of _CategoryBaseNode are searched; returns Nothing for an
        ' unknown name.
        For Each node As TreeNode In _CategoryBaseNode.Nodes
            If node.Text = sName Then
                Return node
            End If
        Next
        Return Nothing
    End Function

    '-- Returns node in actual type base - i.e., first element node under assumtpions base node
    '-- NOTE: it uses element category to get node - NOT layer category for attributes
    Private Function GetCategoryNodeInElement(ByVal sName As String, ByVal type As ecv_ComponentType) As TreeNode
        Dim NodeType As TreeNode = Nothing

        ' Attribute categories sit under each layer rather than directly under _AttributesNode, so
        ' attributes return Nothing here; GetLayerCatNode serves them instead.
        NodeType = Me.GetTypeBaseNode(type)
        If type <> ecv_ComponentType.Attribute Then '-- Attributes are not at this level

            For Each node As TreeNode In NodeType.Nodes
                If node.Text = sName Then Return node
            Next
        End If

        Return Nothing
    End Function

    Private Sub SelectCategoryNode(ByVal node As TreeNode)
        ' The buttons are enabled only for nodes tagged "Category"; the type, layer and element
        ' nodes beneath them turn all four off.
        If (Not node Is Nothing) AndAlso (Convert.ToString(node.Tag) = "Category") Then
            btnMoveUp.Enabled = (node.Index > 0)
            ' _iCategories is the category count, so with 4 categories the node at index 3 can't
            ' move down and the one at index 0 can't move up.
            btnMoveDown.Enabled = (node.Index < _iCategories - 1)
            btnRenameCategory.Enabled = True
            ' The category named by Analysis.Categories.EmptyName can be renamed but never
            ' deleted.
            btnDeleteCategory.Enabled = btnRenameCategory.Enabled AndAlso (node.Text <> Analysis.Categories.EmptyName)
        Else
            btnRenameCategory.Enabled = False
            btnDeleteCategory.Enabled = False
            btnMoveUp.Enabled = False
            btnMoveDown.Enabled = False
        End If
    End Sub
    Private Sub AddCategoryToTree(ByVal sCategory As String)
        Dim catNode As TreeNode = Nothing
        Dim i As Integer = 0

        '-- Get approximate position in category list to insert
        For Each sTemp As Object In Analysis.Categories.CategoryNames
            If CType(sTemp, String) = sCategory Then Exit For
            i += 1
        Next

        '-- Category branch under our main category base node
        catNode = New TreeNode(sCategory)
        catNode.Tag = "Category"
        catNode.ImageIndex = _iCatImgIndex
        catNode.SelectedImageIndex = catNode.ImageIndex
        ' Inserting at i puts the branch at the category's position in the model list; for
        ' example, model [A, New, B] gives i = 1.
        _CategoryBaseNode.Nodes.Insert(i, catNode)
        AddElementNodes(catNode) 'Yes, this adds assumptions, attributes, and indicators to the category node.
        ' The Attributes type node (index 1) gets a node for each layer, in map order.
        AddLayerNodes(catNode.Nodes(Me.GetTypeNodeIndex(ecv_ComponentType.Attribute)))

        '-- Types (assumptions, attributes, and indicators) merely need the category branch added to each of their roots
        catNode = New TreeNode(sCategory)
        catNode.Tag = "Category"
        catNode.ImageIndex = _iCatImgIndex
        catNode.SelectedImageIndex = catNode.ImageIndex
        ' Inserting at the same i puts every copy of the category at the same position in each
        ' list it joins, provided those lists already mirror the model order.
        _AssumptionsNode.Nodes.Insert(i, catNode)

        catNode = CType(catNode.Clone, TreeNode)
        _IndicatorsNode.Nodes.Insert(i, catNode)

        '-- For layers, we need to add the category node to every single layer base (in addition to the main layers base)
        For Each node As TreeNode In _AttributesNode.Nodes
            catNode = CType(catNode.Clone(), TreeNode)
            node.Nodes.Insert(i, catNode)
        Next

        '-- Do we need to sort the nodes from a GUI standpoint?
        _iCategories += 1
        ' The updated count sets the move-down limit in SelectCategoryNode; SortCategories then
        ' lines up the category section with the model if the insert position was off.
        SortCategories()
    End Sub

    Private Sub AddElementNodes(ByVal node As TreeNode)
        Dim catNode As TreeNode = Nothing

        catNode = New TreeNode(CVResourceLoader.LoadString("str_assumptions", True))
        catNode.Tag = "Assumption"
        catNode.ImageIndex = _iAsmpImgIndex + 1
        catNode.SelectedImageIndex = catNode.ImageIndex
        node.Nodes.Add(catNode)

        catNode = New TreeNode(CVResourceLoader.LoadString("str_attributes", True))
        catNode.Tag = "Attribute"
        catNode.ImageIndex = _iAttrImgIndex + 2
        catNode.SelectedImageIndex = catNode.ImageIndex
        node.Nodes.Add(catNode)

        catNode = New TreeNode(CVResourceLoader.LoadString("str_indicators", True))
        catNode.Tag = "Indicator"
        catNode.ImageIndex = _iIndImgIndex + 1
        catNode.SelectedImageIndex = catNode.ImageIndex
        node.Nodes.Add(catNode)

    End Sub

    Private Sub SetCategoryNameInTree(ByVal sOldName As String, ByVal sNewName As String)
        Dim catNode As TreeNode = Nothing

        CategoryTree.BeginUpdate()
        Tree.BeginUpdate()

        '-- Assumptions, indicators, layers, and our main category base
        For Each node As TreeNode In _BaseNode.Nodes
            For Each catNode In node.Nodes
                If (Convert.ToString(catNode.Tag) = "Category") AndAlso (catNode.Text = sOldName) Then catNode.Text = sNewName
            Next
        Next

        '-- Every layer is a category
        For Each node As TreeNode In _AttributesNode.Nodes
            ' Under layers the Tag is not checked: any direct child of a layer with the old text
            ' is renamed.
            For Each catNode In node.Nodes
                If catNode.Text = sOldName Then catNode.Text = sNewName
            Next
        Next
        '-- Main category-section base
        For Each catNode In _CategoryBaseNode.Nodes
            If (Convert.ToString(catNode.Tag) = "Category") AndAlso (catNode.Text = sOldName) Then catNode.Text = sNewName
        Next

        CategoryTree.EndUpdate()
        Tree.EndUpdate()
    End Sub

    Private Sub RemoveCategoryFromTree(ByVal sName As String)
        Dim catNode As TreeNode = Nothing

        CategoryTree.BeginUpdate()
        Tree.BeginUpdate()

        '-- Assumptions, indicators, layers, and the main category base
        For Each type As TreeNode In _BaseNode.Nodes
            ' Backward loops keep removals from shifting the nodes not yet visited; removing a
            ' category node takes its children with it.
            For i As Integer = type.Nodes.Count - 1 To 0 Step -1
                catNode = type.Nodes(i)
                If (Convert.ToString(catNode.Tag) = "Category") AndAlso (catNode.Text = sName) Then type.Nodes.Remove(catNode)
            Next
        Next

        '-- Remove main category-section base
        For i As Integer = _CategoryBaseNode.Nodes.Count - 1 To 0 Step -1
            catNode = _CategoryBaseNode.Nodes(i)
            If (Convert.ToString(catNode.Tag) = "Category") AndAlso (catNode.Text = sName) Then _CategoryBaseNode.Nodes.Remove(catNode)
        Next

        '-- Every layer is a category
        For Each layer As TreeNode In _AttributesNode.Nodes
            For j As Integer = layer.Nodes.Count - 1 To 0 Step -1
                catNode = layer.Nodes(j)
                If (catNode.Text = sName) Then layer.Nodes.Remove(catNode)
            Next
        Next
        ' Decremented once per call, whether or not any node matched.
        _iCategories -= 1

        CategoryTree.EndUpdate()
        Tree.EndUpdate()
    End Sub

    '-- This moves all nodes from one category to another
    Private Sub MoveNodes(ByVal sCategoryFrom As String, ByVal sCategoryTo As String)
        Dim node As TreeNode = Nothing
        Dim nodeFrom As TreeNode = Nothing, nodeTo As TreeNode = Nothing
        Dim i As Integer = 0


        CategoryTree.BeginUpdate()
        Tree.BeginUpdate()

        '-- Handle main nodes: setting nodeFrom and nodeTo on the categories subject to nodes with that name
        For Each type As TreeNode In _BaseNode.Nodes
            For Each cat As TreeNode In type.Nodes
                If (Convert.ToString(cat.Tag) = "Category") Then
                    If cat.Text = sCategoryFrom Then
                        nodeFrom = cat
                    ElseIf cat.Text = sCategoryTo Then
                        nodeTo = cat
                    End If
                End If
            Next
            If Not (nodeFrom Is Nothing Or nodeTo Is Nothing) Then

                '-- Add all children nodes to category, then remove branch
                For i = nodeFrom.Nodes.Count - 1 To 0 Step -1
                    node = nodeFrom.Nodes(i)
                    nodeFrom.Nodes.Remove(node)
                    nodeTo.Nodes.Add(node)
                Next
            End If
        Next

        '-- Every layer is a category: move attribute nodes from each layer's old category
        For Each layer As TreeNode In _AttributesNode.Nodes
            Dim layerFrom As TreeNode = Nothing, layerTo As TreeNode = Nothing
            For Each cat As TreeNode In layer.Nodes
                If cat.Text = sCategoryFrom Then
                    layerFrom = cat
                ElseIf cat.Text = sCategoryTo Then
                    layerTo = cat
                End If
            Next
            If Not (layerFrom Is Nothing Or layerTo Is Nothing) Then
                For i = layerFrom.Nodes.Count - 1 To 0 Step -1
                    node = layerFrom.Nodes(i)
                    layerFrom.Nodes.Remove(node)
                    layerTo.Nodes.Add(node)
                Next
            End If
        Next

        '-- Handle map category nodes (located under main category node): setting nodeFrom and nodeTo on the categories subject to nodes with that name
        For Each cat As TreeNode In _CategoryBaseNode.Nodes
            If (cat.Text = sCategoryFrom) Then
                nodeFrom = cat
            ElseIf (cat.Text = sCategoryTo) Then
                nodeTo = cat
            End If
        Next
        i = 0
        ' Type nodes are paired by position, which relies on every category node having the same
        ' type children in the same order from AddElementNodes: the source's child 0 (Assumptions)
        ' empties into the target's child 0, and so on. For the Attributes type the children are
        ' layer nodes, so whole layer branches move.
        For Each type As TreeNode In nodeFrom.Nodes
            For j As Integer = type.Nodes.Count - 1 To 0 Step -1
                node = type.Nodes(j)
                type.Nodes.Remove(node)
                nodeTo.Nodes(i).Nodes.Add(node) ' - the .Nodes(i) is the type node.
            Next
            i += 1
        Next

        CategoryTree.EndUpdate()
        Tree.EndUpdate()
    End Sub
    Private Sub MoveUp()
        ' Works on CategoryTree's selected node; the button is enabled only when its index is
        ' above 0, which keeps i - 1 in range.
        Dim node As TreeNode = CategoryTree.SelectedNode
        Dim i As Integer = 0

        If (node Is Nothing) Then Return
        CategoryTree.BeginUpdate()
        '-- Sets index of collection object, then allows us to update the GUI appropriately.
        '-- Remove the node from the tree, decrement its index, then reinsert it
        Dim expanded As Boolean = node.IsExpanded
        i = node.Index
        Dim parent As TreeNode = node.Parent
        parent.Nodes.Remove(node)
        parent.Nodes.Insert(i - 1, node)
        ' The model order is updated to match the tree, so a later SortCategories leaves the node
        ' where it is.
        Analysis.Categories.SetIndex(node.Text, i - 1)

        '-- Update control: re-select the (moved up or down) node, re-expand it, then end the tree updates
        CategoryTree.SelectedNode = node
        If (expanded) Then node.Expand()
        CategoryTree.EndUpdate()
    End Sub
    Private Sub MoveDown()
        ' Mirror of MoveUp; the button is enabled only below the last index, which keeps i + 1 in
        ' range.
        Dim node As TreeNode = CategoryTree.SelectedNode
        Dim i As Integer = 0

        If (node Is Nothing) Then Return
        CategoryTree.BeginUpdate()
        '-- Sets index of collection object, then allows us to update the GUI appropriately.
        '-- Remove the node from the tree, increment its index, then reinsert it
        Dim expanded As Boolean = node.IsExpanded
        i = node.Index
        Dim parent As TreeNode = node.Parent
        parent.Nodes.Remove(node)
        parent.Nodes.Insert(i + 1, node)
        Analysis.Categories.SetIndex(node.Text, i + 1)

        '-- Update control: re-select the (moved up or down) node, re-expand it, then end the tree updates
        CategoryTree.SelectedNode = node
        If (expanded) Then node.Expand()
        CategoryTree.EndUpdate()
    End Sub

    '-- Given category listing (in Analysis.Categories), swap nodes as needed to keep nodes in the same order as the underlying categories. 
    Private Sub SortCategories()
        Dim cats As ArrayList = Nothing
        Dim i As Integer = 0
        Dim node As TreeNode = Nothing

        ' There is nothing to sort before the category section exists.
        If (_CategoryBaseNode Is Nothing) Then Return

        CategoryTree.BeginUpdate()
        cats = New ArrayList(Analysis.Categories.CategoryNames)
        i = 0
        ' Each position i is compared with the model's name at i; on a mismatch, the node holding
        ' the expected name is swapped into place. Example: tree [B, A, C] with model [A, B, C]
        ' swaps B and A at position 0, giving [A, B, C].
        For Each node In _CategoryBaseNode.Nodes
            ' The model list must hold at least as many names as the section has nodes, or Item(i)
            ' throws.
            If (node.Text <> Convert.ToString(cats.Item(i))) Then
                SwapNodes(node, GetCategoryNode(Convert.ToString(cats.Item(i))))
            End If
            i += 1
        Next
        CategoryTree.EndUpdate()
    End Sub

    '-- Swaps two nodes in the gui
    Private Sub SwapNodes(ByVal node1 As TreeNode, ByVal node2 As TreeNode)
        Dim iIndex1 As Integer = 0, iIndex2 As Integer = 0
        Dim nodeParent1 As TreeNode = Nothing, nodeParent2 As TreeNode = Nothing
        Dim Expanded1 As Boolean = False, Expanded2 As Boolean = False

        ' Indices, parents and expansion are captured before either node is removed, because
        ' removal changes indices and both nodes are put back by index.
        iIndex1 = node1.Index
        iIndex2 = node2.Index
        nodeParent1 = node1.Parent
        nodeParent2 = node2.Parent
        Expanded1 = node1.IsExpanded
        Expanded2 = node2.IsExpanded

        nodeParent1.Nodes.Remove(node1)
        nodeParent2.Nodes.Remove(node2)

        '-- Easier to handle the same-parent case separately
        If nodeParent1 Is nodeParent2 Then
            '-- From "may need to switch" section: we only switch when necessary, in which case we insert at the proper index
            If iIndex1 < iIndex2 Then
                nodeParent1.Nodes.Insert(iIndex1, node2)
                nodeParent1.Nodes.Insert(iIndex2, node1)
            Else
                ' Here iIndex2 is the lower index, so node1 goes into node2's old place first,
                ' then node2 takes node1's old place.
                nodeParent1.Nodes.Insert(iIndex2, node1)
                nodeParent1.Nodes.Insert(iIndex1, node2)
            End If
        Else
            ' Different parents: each node takes the other's old index in the other's parent.
            nodeParent1.Nodes.Insert(iIndex1, node2)
            nodeParent2.Nodes.Insert(iIndex2, node1)
        End If

        ' Expansion state travels with each node to its new place.
        If Expanded1 Then node1.Expand()
        If Expanded2 Then node2.Expand()
    End Sub
#End Region

#Region "World / control layout stuff"
    Private Sub Base_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.SizeChanged
        LayoutControls()
    End Sub

    Private Sub Tabs_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Tabs.SelectedIndexChanged
        Dim CategoryView As Boolean = False
        Dim state As IDictionary = Nothing

        ' The chosen tab is saved to the window state only once _bActivated is set; the state is
        ' loaded, changed and saved back, so its other entries keep their values.
        If (_bActivated) Then
            state = GUIHelper.LoadWindowState(Me.Name, Analysis)
            state.Item("SelectedTab") = Tabs.SelectedIndex
            GUIHelper.SaveWindowState(Me.Name, Analysis, state)
        End If

        ' All panels and help links are hidden first, and only the pair for the selected tab is
        ' shown again; an index outside 0 to 2 leaves all of them hidden.
        pnlFlowView.Visible = False
        pnlTreeView.Visible = False
        pnlCategoryView.Visible = False

        lnkConceptualHelpCategory.Visible = False
        lnkConceptualHelpTree.Visible = False
        lnkConceptualHelpWorkFlow.Visible = False

        CategoryView = False
        Select Case Tabs.SelectedIndex
            Case 0
                pnlFlowView.Visible = True
                lnkConceptualHelpWorkFlow.Visible = True
            Case 1
                pnlTreeView.Visible = True
                lnkConceptualHelpTree.Visible = True
            Case 2
                pnlCategoryView.Visible = True
                lnkConceptualHelpCategory.Visible = True
                CategoryView = True
        End Select
        ' The category buttons show only on the category tab (index 2).
        btnAlphabetical.Visible = CategoryView
        btnMoveUp.Visible = CategoryView
        btnMoveDown.Visible = CategoryView
        btnNewCategory.Visible = CategoryView
        btnRenameCategory.Visible = CategoryView
        btnDeleteCategory.Visible = CategoryView
        ' Layout is redone because the set of visible controls changed.
        LayoutControls()
    End Sub
    Private Sub lnkConceptualHelpCategory_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkConceptualHelpCategory.LinkClicked
        CVHtmlHelper.DisplayTopic(39)
    End Sub
    Private Sub lnkConceptualHelpTree_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkConceptualHelpTree.LinkClicked
        CVHtmlHelper.DisplayTopic(40)
    End Sub
    Private Sub lnkConceptualHelpWorkFlow_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkConceptualHelpWorkFlow.LinkClicked
        CVHtmlHelper.DisplayTopic(100)
    End Sub

    Private Sub Base_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub VFlowScroll_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles VFlowScroll.ValueChanged
        ' The panel moves opposite to the scrollbar: a value of 120 sets Top to -120, showing the
        ' content from 120 pixels down.
        pnlFlow.Top = -VFlowScroll.Value
    End Sub

    Private Sub HFlowScroll_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles HFlowScroll.ValueChanged
        ' The horizontal bar works the same way, shifting the panel left by its value.
        pnlFlow.Left = -HFlowScroll.Value
    End Sub
#End Region

#Region "Simple button/link click events"
    'Note: copied from CVOverviewControl

    Private Sub icnData_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles icnData.Click
        ' The icon and its link call the same GUIHelper opener, here and for each pair below.
        GUIHelper.OpenData(Analysis)
    End Sub
    Private Sub lnkData_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkData.LinkClicked
        GUIHelper.OpenData(Analysis)
    End Sub

    Private Sub icnAssumptions_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles icnAssumptions.Click
        GUIHelper.OpenAssumptions(Analysis)
    End Sub
    Private Sub lnkAssumptions_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkAssumptions.LinkClicked
        GUIHelper.OpenAssumptions(Analysis)
    End Sub

    Private Sub icnAlternatives_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles icnAlternatives.Click
        GUIHelper.OpenScenarios(Analysis)
    End Sub
    Private Sub lnkAlternatives_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkAlternatives.LinkClicked
        GUIHelper.OpenScenarios(Analysis)
    End Sub

    Private Sub icnCalculations_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles icnCalculations.Click
        GUIHelper.OpenCalculations(Analysis)
    End Sub
    Private Sub lnkCalculations_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkCalculations.LinkClicked
        GUIHelper.OpenCalculations(Analysis)
    End Sub

    Private Sub icnIndicators_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles icnIndicators.Click
        GUIHelper.OpenIndicators(Analysis)
    End Sub
    Private Sub lnkIndicators_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkIndicators.LinkClicked
        GUIHelper.OpenIndicators(Analysis)
    End Sub

    Private Sub icnAlerts_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles icnAlerts.Click
        GUIHelper.OpenAlerts(Analysis)
    End Sub
    Private Sub lnkAlerts_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkAlerts.LinkClicked
        GUIHelper.OpenAlerts(Analysis)
    End Sub

    Private Sub icnCharts_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles icnCharts.Click
        GUIHelper.OpenCharts(Analysis)
    End Sub
    Private Sub lnkCharts_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkCharts.LinkClicked
        GUIHelper.OpenCharts(Analysis)
    End Sub

    Private Sub icnreports_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles icnReports.Click
        GUIHelper.OpenReports(Analysis)
    End Sub
    Private Sub lnkReports_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkReports.LinkClicked
        GUIHelper.OpenReports(Analysis)
    End Sub

    Private Sub btnNewCategory_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNewCategory.Click
        GUIHelper.NewCategory(_FormsMgr)
    End Sub

    Private Sub CategoryTree_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles CategoryTree.AfterSelect
        ' Each selection change refreshes which category buttons are enabled.
        SelectCategoryNode(e.Node)
    End Sub

    Private Sub btnMoveUp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnMoveUp.Click
        MoveUp()
    End Sub

    Private Sub btnMoveDown_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnMoveDown.Click
        MoveDown()
    End Sub

    Private Sub btnRenameCategory_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnRenameCategory.Click
        ' Uses the selected node's text; the button is enabled only while a "Category" node is
        ' selected in CategoryTree.
        GUIHelper.RenameCategory(_FormsMgr, CategoryTree.SelectedNode.Text)
    End Sub
    Private Sub btnDeleteCategory_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDeleteCategory.Click
        ' The category named EmptyName never reaches this call, because its delete button stays
        ' disabled.
        GUIHelper.DeleteCategory(Analysis, CategoryTree.SelectedNode.Text)
    End Sub

    Private Sub Tree_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Tree.MouseUp
        ' A right click on a node selects it and opens, where it was clicked, the menu of what applies
        ' to it.
        If e.Button <> MouseButtons.Right Then Return
        Dim node As TreeNode = Tree.GetNodeAt(e.X, e.Y)
        If node Is Nothing Then Return
        SelectTreeNode(node)
        TreeMenu.Show(Tree, New Point(e.X, e.Y))
    End Sub

    ' The tree menu's items act on the node SelectTreeNode took. Link Across Scenarios and Unlink
    ' Layer have no code and stay hidden.
    Private Sub mnuNewScenario_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuNewScenario.Click
        NewScenario()
    End Sub
    Private Sub mnuNewLayer_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuNewLayer.Click
        NewLayer()
    End Sub
    Private Sub mnuAddLayer_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuAddLayer.Click
        AddLayer()
    End Sub
    Private Sub mnuNewChart_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuNewChart.Click
        NewChart()
    End Sub
    Private Sub mnuNewCategory_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuNewCategory.Click
        GUIHelper.NewCategory(_FormsMgr)
    End Sub
    Private Sub mnuNewAssumption_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuNewAssumption.Click
        NewAssumption()
    End Sub
    Private Sub mnuNewAttribute_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuNewAttribute.Click
        NewAttribute()
    End Sub
    Private Sub mnuNewIndicator_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuNewIndicator.Click
        NewIndicator()
    End Sub
    Private Sub mnuNewAlert_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuNewAlert.Click
        NewAlert()
    End Sub
    Private Sub mnuDuplicate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuDuplicate.Click
        Duplicate()
    End Sub
    Private Sub mnuDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuDelete.Click
        Delete()
    End Sub
    Private Sub mnuEditFormula_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuEditFormula.Click
        ShowProperties(True)
    End Sub
    Private Sub mnuAttributeTable_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuAttributeTable.Click
        OpenAttributeTable()
    End Sub
    Private Sub mnuMakeDynamic_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuMakeDynamic.Click
        ' Looks up the layer by the name held in _sLayer and makes it dynamic.
        Analysis.MakeLayerDynamic(Analysis.Layers(_sLayer))
    End Sub
    Private Sub mnuProperties_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuProperties.Click
        ShowProperties()
    End Sub
    Private Sub mnuAssumptionList_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuAssumptionList.Click
        GUIHelper.OpenAssumptions(Analysis)
    End Sub
    Private Sub mnuIndicatorList_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuIndicatorList.Click
        GUIHelper.OpenIndicators(Analysis)
    End Sub
    Private Sub mnuScenarioList_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuScenarioList.Click
        GUIHelper.OpenScenarios(Analysis)
    End Sub
    Private Sub mnuChartList_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuChartList.Click
        GUIHelper.OpenCharts(Analysis)
    End Sub
    Private Sub mnuLayerList_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuLayerList.Click
        GUIHelper.OpenData(Analysis)
    End Sub
    Private Sub mnuAlertList_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuAlertList.Click
        GUIHelper.OpenAlerts(Analysis)
    End Sub
    Private Sub mnuAttributeList_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuAttributeList.Click
        ' The attribute list entry opens the calculations view, the same one icnCalculations
        ' opens.
        GUIHelper.OpenCalculations(Analysis)
    End Sub

#End Region

End Class
