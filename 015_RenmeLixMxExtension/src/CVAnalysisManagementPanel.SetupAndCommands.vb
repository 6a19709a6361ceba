' Sets up the analysis management panel: it loads colours, captions and icons, restores the last
' selected view, builds the fixed skeleton of the component tree and the category tree, and turns
' menu choices into commands. Initialize records the starting index of each icon group in
' TreeImages, and Activate adds small offsets to those indexes to pick folder icons. Each command
' helper reads the current selection fields (_sElementType, _sElement, _sLayer, _sCategory) and
' stores the target on the shared CVState singleton. It then runs a command by its ProgID through
' ArcHelper, so the state must be set before the execute call.
Imports RenmeLix.Analysis.AnalysisUtils
Imports RenmeLix.Utility
Imports RenmeLix.Analysis
Imports System.Collections.Generic
Imports ESRI.ArcGIS
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Collections
Imports System.Diagnostics
Imports ESRI.ArcGIS.CartoUI
Imports RenmeLix.AnalysisUI
Imports RenmeLix.TemplateUtil
Partial Public Class CVAnalysisManagementPanel
  Inherits UserControl

  ''' <summary>
  ''' One-time setup of resources. The image-index fields depend on the order of the Add calls
  ''' below, so inserting or moving an image shifts every later group.
  ''' </summary>
  Private Sub Initialize()

    _FormsMgr = CVFormsManager.Instance
    ' Subscribes to the forms manager's closing notification so the panel hears when the extension
    ' shuts down.
    AddHandler _FormsMgr.ExtensionClosing, AddressOf _FormsMgr_ExtensionClosing

    ' General UI settings
    Me.BackColor = CVResourceLoader.GetColor("formbg")
    Tabs.BackColor = Me.BackColor
    GraphicalView.Text = CVResourceLoader.LoadString("title_workflow")
    TreeView.Text = CVResourceLoader.LoadString("title_treeview")
    CategoryView.Text = CVResourceLoader.LoadString("title_categoryview")
    lnkConceptualHelpWorkFlow.LinkColor = CVResourceLoader.GetColor("link")
    lnkConceptualHelpCategory.LinkColor = CVResourceLoader.GetColor("link")
    lnkConceptualHelpTree.LinkColor = CVResourceLoader.GetColor("link")
    lnkConceptualHelpWorkFlow.Text = CVResourceLoader.LoadString("str_workflowhelp")
    lnkConceptualHelpCategory.Text = CVResourceLoader.LoadString("str_categoryhelp")
    lnkConceptualHelpTree.Text = CVResourceLoader.LoadString("str_treehelp")
    lnkAlerts.Text = CVResourceLoader.LoadString("str_alerts", True)
    lnkAlternatives.Text = CVResourceLoader.LoadString("str_scenarios", True)
    lnkAssumptions.Text = CVResourceLoader.LoadString("str_assumptions", True)
    lnkCalculations.Text = CVResourceLoader.LoadString("str_dynamicattributes")
    lnkCharts.Text = CVResourceLoader.LoadString("str_charts", True)
    lnkData.Text = CVResourceLoader.LoadString("str_data", True)
    lnkIndicators.Text = CVResourceLoader.LoadString("str_indicators", True)
    lnkReports.Text = CVResourceLoader.LoadString("str_reports", True)

    AddHandler pnlFlowView.MouseWheel, AddressOf pnlFlowView_MouseWheel

    ' Flow var
    icnArrows.Image = CVResourceLoader.LoadBitmap("3D-Workflow-Arrows.gif")
    icnData.Image = CVResourceLoader.LoadBitmap("DataSetup-32.gif")
    icnAlternatives.Image = CVResourceLoader.LoadBitmap("ScenariosSetup-32.gif")
    icnAssumptions.Image = CVResourceLoader.LoadBitmap("AssumptionsSetup-32.gif")
    icnCalculations.Image = CVResourceLoader.LoadBitmap("DynamicAttributesSetup-32.gif")
    icnIndicators.Image = CVResourceLoader.LoadBitmap("IndicatorsSetup-32.gif")
    icnAlerts.Image = CVResourceLoader.LoadBitmap("AlertsSetup-32.gif")
    icnCharts.Image = CVResourceLoader.LoadBitmap("ChartsSetup-32.gif")
    icnReports.Image = CVResourceLoader.LoadBitmap("ReportsSetup-32.gif")

    lnkData.LinkColor = CVResourceLoader.GetColor("link")
    lnkAssumptions.LinkColor = lnkData.LinkColor
    lnkAlternatives.LinkColor = lnkData.LinkColor
    lnkCalculations.LinkColor = lnkData.LinkColor
    lnkIndicators.LinkColor = lnkData.LinkColor
    lnkAlerts.LinkColor = lnkData.LinkColor
    lnkCharts.LinkColor = lnkData.LinkColor
    lnkReports.LinkColor = lnkData.LinkColor

    ' tree var
    TreeImages.Images.Clear()
    TreeImages.Images.Add(CVResourceLoader.LoadBitmap("Analysis-16.gif"))

    ' Each group index is the list count before that group is added, so it points at the group's
    ' first image. Tracing the adds gives category 1, alerts 2, indicators 4, attributes 6,
    ' assumptions 9, charts 11, layers 13, scenarios 17 and reports 19.
    _iCatImgIndex = TreeImages.Images.Count
    TreeImages.Images.Add(CVResourceLoader.LoadBitmap("FolderClosed-16.gif"))

    _iAlertImgIndex = TreeImages.Images.Count
    TreeImages.Images.Add(CVResourceLoader.LoadBitmap("Alerts-16.gif"))
    TreeImages.Images.Add(CVResourceLoader.LoadBitmap("FolderAlerts-16.gif"))

    _iIndImgIndex = TreeImages.Images.Count
    TreeImages.Images.Add(CVResourceLoader.LoadBitmap("Indicators-16.gif"))
    TreeImages.Images.Add(CVResourceLoader.LoadBitmap("FolderIndicators-16.gif"))

    ' The attribute group has three images (plain, dynamic, folder), so its folder icon sits at
    ' offset 2 instead of 1.
    _iAttrImgIndex = TreeImages.Images.Count
    TreeImages.Images.Add(CVResourceLoader.LoadBitmap("Attributes-16.gif"))
    TreeImages.Images.Add(CVResourceLoader.LoadBitmap("DynamicAttributes-16.gif"))
    TreeImages.Images.Add(CVResourceLoader.LoadBitmap("FolderAttributes-16.gif"))

    _iAsmpImgIndex = TreeImages.Images.Count
    TreeImages.Images.Add(CVResourceLoader.LoadBitmap("Assumptions-16.gif"))
    TreeImages.Images.Add(CVResourceLoader.LoadBitmap("FolderAssumptions-16.gif"))

    _iChartImgIndex = TreeImages.Images.Count
    TreeImages.Images.Add(CVResourceLoader.LoadBitmap("Charts-16.gif"))
    TreeImages.Images.Add(CVResourceLoader.LoadBitmap("FolderCharts-16.gif"))

    ' The layer group has four images, so its folder icon is at offset 3 (13 + 3 = 16).
    _iLayerImgIndex = TreeImages.Images.Count
    TreeImages.Images.Add(CVResourceLoader.LoadBitmap("Data-16.gif"))
    TreeImages.Images.Add(CVResourceLoader.LoadBitmap("DynamicLayer-16.gif"))
    TreeImages.Images.Add(CVResourceLoader.LoadBitmap("LinkedLayer-16.gif"))
    TreeImages.Images.Add(CVResourceLoader.LoadBitmap("FolderData-16.gif"))

    _iScenImgIndex = TreeImages.Images.Count
    TreeImages.Images.Add(CVResourceLoader.LoadBitmap("Scenarios-16.gif"))
    TreeImages.Images.Add(CVResourceLoader.LoadBitmap("FolderScenarios-16.gif"))

    _iRptImgIndex = TreeImages.Images.Count
    TreeImages.Images.Add(CVResourceLoader.LoadBitmap("Reports-16.gif"))
    TreeImages.Images.Add(CVResourceLoader.LoadBitmap("FolderReports-16.gif"))

    ' Move up and down
    btnMoveUp.Image = CVResourceLoader.LoadBitmap("ArrowUp-16.gif")
    ToolTips.SetToolTip(btnMoveUp, CVResourceLoader.LoadString("tip_catmoveup"))
    btnMoveDown.Image = CVResourceLoader.LoadBitmap("ArrowDown-16.gif")
    ToolTips.SetToolTip(btnMoveDown, CVResourceLoader.LoadString("tip_catmovedown"))
    btnRenameCategory.Image = CVResourceLoader.LoadBitmap("Properties-16.gif")
    ToolTips.SetToolTip(btnRenameCategory, "Edit Category")
    btnDeleteCategory.Image = CVResourceLoader.LoadBitmap("Delete-16.gif")
    ToolTips.SetToolTip(btnDeleteCategory, CVResourceLoader.LoadString("tip_catdelete"))
    btnAlphabetical.Image = CVResourceLoader.LoadBitmap("Sort.gif")
    ToolTips.SetToolTip(btnAlphabetical, CVResourceLoader.LoadString("tip_catsortalpha"))
    btnNewCategory.Image = CVResourceLoader.LoadBitmap("New-16.gif")
    ToolTips.SetToolTip(btnNewCategory, CVResourceLoader.LoadString("tip_catnew"))

    ' If an analysis is already loaded when the panel starts, the loaded handler is replayed
    ' directly so the panel catches up without waiting for the event.
    If _FormsMgr.Analysis IsNot Nothing Then
      _AppMan_AnalysisLoaded(Me, New AnalysisEventArgs(_FormsMgr.Analysis))
    End If
  End Sub

  ''' <summary>
  ''' Moves the flow view by one LargeChange per wheel event whatever the size of Delta, and clamps
  ''' the result to the scroll bar's range. For example, Value 90, LargeChange 20 and Maximum 100
  ''' give 110, which is clamped to 100.
  ''' </summary>
  Private Sub pnlFlowView_MouseWheel(sender As Object, e As MouseEventArgs)
    If Not Me.VFlowScroll.Visible Then Return 'scrollbar not available, don't handle event

    Dim iNewScrollVal As Integer = VFlowScroll.LargeChange

    ' A Delta of zero matches neither branch, so the position is left as it was.
    If e.Delta < 0 Then 'wheel down
      iNewScrollVal = VFlowScroll.Value + iNewScrollVal
      If iNewScrollVal > VFlowScroll.Maximum Then iNewScrollVal = VFlowScroll.Maximum
      VFlowScroll.Value = iNewScrollVal
    ElseIf e.Delta > 0 Then 'wheel up
      iNewScrollVal = VFlowScroll.Value - iNewScrollVal
      If iNewScrollVal < VFlowScroll.Minimum Then iNewScrollVal = VFlowScroll.Minimum
      VFlowScroll.Value = iNewScrollVal
    End If
  End Sub

  ''' <summary>
  ''' Restores the saved tab for this control, keyed by its Name and the current analysis.
  ''' SelectedTab is the only entry read.
  ''' </summary>
  Private Sub LoadState()

    Dim dict As IDictionary = Nothing
    dict = RenmeLix.AnalysisUI.GUIHelper.LoadWindowState(Name, Analysis)

    ' If no tab was saved, the current tab and panel visibility are left untouched.
    If dict("SelectedTab") IsNot Nothing Then
      Tabs.SelectedIndex = Convert.ToInt32(dict("SelectedTab"))
      ' All three panels and help links are hidden first, then only the pair matching the tab is
      ' shown. An index outside 0 to 2 leaves every panel hidden.
      pnlFlowView.Visible = False
      pnlTreeView.Visible = False
      pnlCategoryView.Visible = False
      lnkConceptualHelpCategory.Visible = False
      lnkConceptualHelpTree.Visible = False
      lnkConceptualHelpWorkFlow.Visible = False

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
      End Select
    End If
  End Sub

  ''' <summary>
  ''' Does nothing without an analysis. The node skeleton is built only on the first call, and every
  ''' call then restores the tab, lays out the controls and reloads the tree contents.
  ''' </summary>
  Public Sub Activate()

    If Analysis Is Nothing Then Return

    If Not _bActivated Then
      _bActivated = True
      _DataNode = New TreeNode(CVResourceLoader.LoadString("str_data", True))
      ' Each Tag string names the kind of element a folder holds. The command helpers compare
      ' these strings with exact case, such as "Layer" or "Alert".
      _DataNode.Tag = "Layer"

      _ScenariosNode = New TreeNode(CVResourceLoader.LoadString("str_scenarios", True))
      _ScenariosNode.Tag = "Scenario"

      _AssumptionsNode = New TreeNode(CVResourceLoader.LoadString("str_assumptions", True))
      _AssumptionsNode.Tag = "Assumption"

      _AttributesNode = New TreeNode(CVResourceLoader.LoadString("str_attributes", True))
      _AttributesNode.Tag = "Attribute"

      _IndicatorsNode = New TreeNode(CVResourceLoader.LoadString("str_indicators", True))
      _IndicatorsNode.Tag = "Indicator"

      _ChartsNode = New TreeNode(CVResourceLoader.LoadString("str_charts", True))
      _ChartsNode.Tag = "Chart"

      _AlertsNode = New TreeNode(CVResourceLoader.LoadString("str_alerts", True))
      _AlertsNode.Tag = "Alert"

      _ReportsNode = New TreeNode(CVResourceLoader.LoadString("str_reports", True))
      _ReportsNode.Tag = "Report"
      _BaseNode = New TreeNode(Analysis.Name)
      _BaseNode.Tag = "Base"

      ' The folder icons come from the group offsets set in Initialize: data 13 + 3, attributes 6
      ' + 2, and the rest at their group index + 1.
      _DataNode.ImageIndex = _iLayerImgIndex + 3
      _DataNode.SelectedImageIndex = _DataNode.ImageIndex

      _AssumptionsNode.ImageIndex = _iAsmpImgIndex + 1
      _AssumptionsNode.SelectedImageIndex = _AssumptionsNode.ImageIndex

      _ScenariosNode.ImageIndex = _iScenImgIndex + 1
      _ScenariosNode.SelectedImageIndex = _ScenariosNode.ImageIndex

      _AttributesNode.ImageIndex = _iAttrImgIndex + 2
      _AttributesNode.SelectedImageIndex = _AttributesNode.ImageIndex

      _IndicatorsNode.ImageIndex = _iIndImgIndex + 1
      _IndicatorsNode.SelectedImageIndex = _IndicatorsNode.ImageIndex

      _AlertsNode.ImageIndex = _iAlertImgIndex + 1
      _AlertsNode.SelectedImageIndex = _AlertsNode.ImageIndex

      _ChartsNode.ImageIndex = _iChartImgIndex + 1
      _ChartsNode.SelectedImageIndex = _ChartsNode.ImageIndex


      _ReportsNode.ImageIndex = _iRptImgIndex + 1
      _ReportsNode.SelectedImageIndex = _ReportsNode.ImageIndex

      ' Index 0 is the analysis icon, the first image added after the list was cleared.
      _BaseNode.ImageIndex = 0
      _BaseNode.SelectedImageIndex = _BaseNode.ImageIndex

      ' BeginUpdate and EndUpdate stop the tree redrawing on every node insertion during the
      ' rebuild.
      Tree.BeginUpdate()
      Tree.Nodes.Clear()
      Tree.Nodes.Add(_BaseNode)

      _BaseNode.Nodes.Add(_DataNode)
      _BaseNode.Nodes.Add(_AssumptionsNode)
      _BaseNode.Nodes.Add(_ScenariosNode)
      _BaseNode.Nodes.Add(_AttributesNode)
      _BaseNode.Nodes.Add(_IndicatorsNode)
      _BaseNode.Nodes.Add(_AlertsNode)
      _BaseNode.Nodes.Add(_ChartsNode)
      _BaseNode.Nodes.Add(_ReportsNode)
      _BaseNode.Expand()

      ' The Alerts folder gets its own Assumption, Attribute and Indicator subfolders, tagged like
      ' the top-level folders, so alerts are grouped by element type. RefreshTree keeps these
      ' subfolders and only empties them.
      Dim node As TreeNode
      node = _AlertsNode.Nodes.Add(CVResourceLoader.LoadString("str_assumptions", True))
      node.Tag = "Assumption"
      node.ImageIndex = _iAsmpImgIndex + 1
      node.SelectedImageIndex = node.ImageIndex

      node = _AlertsNode.Nodes.Add(CVResourceLoader.LoadString("str_attributes", True))
      node.Tag = "Attribute"
      node.ImageIndex = _iAttrImgIndex + 2
      node.SelectedImageIndex = node.ImageIndex

      node = _AlertsNode.Nodes.Add(CVResourceLoader.LoadString("str_indicators", True))
      node.Tag = "Indicator"
      node.ImageIndex = _iIndImgIndex + 1
      node.SelectedImageIndex = node.ImageIndex

      Tree.EndUpdate()

      ' The category tree root shows the analysis name with the analysis icon, but it has no Tag.
      _CategoryBaseNode = New TreeNode(Analysis.Name)
      _CategoryBaseNode.ImageIndex = 0
      _CategoryBaseNode.SelectedImageIndex = _CategoryBaseNode.ImageIndex

      CategoryTree.Nodes.Clear()
      CategoryTree.Nodes.Add(_CategoryBaseNode)

      pnlTreeView.Width = 10
      pnlCategoryView.Width = 10
    End If

    ' LoadState runs before LayoutControls so that the visible panel is settled before layout.
    ' RefreshTree then repopulates the folders on every activation.
    LoadState()
    LayoutControls()
    RefreshTree()
  End Sub

  ''' <summary>
  ''' Checks only the direct children of parentNode for an exact Text match and stops at the first
  ''' hit. Deeper descendants are not searched.
  ''' </summary>
  Private Function NodeExists(ByVal sText As String, ByVal parentNode As TreeNode) As Boolean

    Dim bExists As Boolean = False
    For Each node As TreeNode In parentNode.Nodes
      If node.Text = sText Then
        bExists = True
        Exit For
      End If
    Next

    Return bExists
  End Function

  ''' <summary>
  ''' Resets the context menu to a known state: every item is hidden and a fixed set is re-enabled,
  ''' so the caller only has to show or disable what fits the clicked node.
  ''' </summary>
  Private Sub HideMenuItems()
    For Each menu As MenuItem In TreeMenu.MenuItems
      menu.Visible = False
    Next

    mnuDelete.Enabled = True

    mnuDeleteSep.Enabled = True

    mnuNewCategory.Enabled = True
    mnuNewAlert.Enabled = True
    mnuNewAssumption.Enabled = True
    mnuNewIndicator.Enabled = True
    mnuNewAttribute.Enabled = True
    mnuEditFormula.Enabled = True
    mnuMakeDynamic.Enabled = True
    mnuProperties.Enabled = True
    mnuPropSep.Enabled = True
    mnuNewChart.Enabled = True
    mnuNewLayer.Enabled = True
    mnuAddLayer.Enabled = True
    mnuNewScenario.Enabled = True
    mnuDuplicate.Enabled = True
    mnuAttributeTable.Enabled = True

    ' The Delete caption is restored to its default each time, so a caption set for an earlier
    ' selection does not carry over.
    mnuDelete.Text = CVResourceLoader.LoadString("str_delete", True)
  End Sub

  ''' <summary>
  ''' Refresh the contents of the tree
  ''' </summary>
  Private Sub RefreshTree()
    ' Rebuilds the tree contents while keeping the fixed folders. It relies on Activate having
    ' already created _BaseNode, _AlertsNode and _CategoryBaseNode.
    If Analysis Is Nothing Then Return

    _BaseNode.Text = Analysis.Name
    _CategoryBaseNode.Text = _BaseNode.Text
    _CategoryBaseNode.Nodes.Clear()
    For Each node As TreeNode In _BaseNode.Nodes
      ' Alerts is skipped so that its three fixed subfolders survive. Their children are cleared
      ' in the next loop instead.
      If node IsNot _AlertsNode Then node.Nodes.Clear()
    Next
    For Each node As TreeNode In _AlertsNode.Nodes
      node.Nodes.Clear()
    Next

    ' The category counter is reset before the categories are re-added in the order given by
    ' CategoryNames.
    _iCategories = 0

    For Each sCategory As String In Analysis.Categories.CategoryNames
      AddCategoryToTree(sCategory)
    Next

    _CategoryBaseNode.Expand()
    _BaseNode.Expand()
    ' Elements are added after the categories are rebuilt.
    AddAllElements()
  End Sub

  ''' <summary>
  ''' ContextItem holds the component type to create, and the flags carry the current category so
  ''' the new assumption is placed in it.
  ''' </summary>
  Private Sub NewAssumption()
    CVState.Instance().ContextItem = ecv_NewComponentType.Assumption
    CVState.Instance().ContextFlags = New Object() {_sCategory}
    RenmeLix.Analysis.ArcHelper.ExecuteCommandItem(Analysis.Document.Document, "RenmeLix.MxExtension.NewComponentCmd")
  End Sub

  Private Sub NewAttribute()
    CVState.Instance().ContextItem = ecv_NewComponentType.Attribute
    ' For attributes, the flags carry the layer and then the category, in that order.
    CVState.Instance().ContextFlags = New Object() {_sLayer, _sCategory}
    RenmeLix.Analysis.ArcHelper.ExecuteCommandItem(Analysis.Document.Document, "RenmeLix.MxExtension.NewComponentCmd")
  End Sub

  Private Sub NewIndicator()
    CVState.Instance().ContextItem = ecv_NewComponentType.Indicator
    CVState.Instance().ContextFlags = New Object() {_sCategory}
    RenmeLix.Analysis.ArcHelper.ExecuteCommandItem(Analysis.Document.Document, "RenmeLix.MxExtension.NewComponentCmd")
  End Sub

  Private Sub NewAlert()
    CVState.Instance().ContextItem = ecv_NewComponentType.Alert
    ' Alert flags carry the element type as an enum value, the element name and the layer,
    ' describing the element the new alert is attached to.
    CVState.Instance().ContextFlags = New Object() {GetElementType(_sElementType), _sElement, _sLayer}
    RenmeLix.Analysis.ArcHelper.ExecuteCommandItem(Analysis.Document.Document, "RenmeLix.MxExtension.NewComponentCmd")
  End Sub

  ''' <summary>
  ''' Only the component type is set here. ContextFlags is not assigned by this helper.
  ''' </summary>
  Private Sub NewChart()
    CVState.Instance().ContextItem = ecv_NewComponentType.Chart
    RenmeLix.Analysis.ArcHelper.ExecuteCommandItem(Analysis.Document.Document, "RenmeLix.MxExtension.NewComponentCmd")
  End Sub

  Private Sub NewScenario()
    CVState.Instance().ContextItem = ecv_NewComponentType.Scenario
    RenmeLix.Analysis.ArcHelper.ExecuteCommandItem(Analysis.Document.Document, "RenmeLix.MxExtension.NewComponentCmd")
  End Sub

  Private Sub NewLayer()
    CVState.Instance().ContextItem = ecv_NewComponentType.Layer
    RenmeLix.Analysis.ArcHelper.ExecuteCommandItem(Analysis.Document.Document, "RenmeLix.MxExtension.NewComponentCmd")
  End Sub

  Private Sub AddLayer()
    ' Adding an existing layer goes straight to the data layers grid instead of through a named
    ' command.
    DataLayersGrid.AddLayer(Analysis)
  End Sub

  ''' <summary>
  ''' Matches case-insensitively, so "Attribute" and "ATTRIBUTE" both map to Attribute. Any other
  ''' text yields the zero value of the enumeration. sType must not be Nothing, because
  ''' ToLowerInvariant is called on it.
  ''' </summary>
  Private Function GetElementType(ByVal sType As String) As ecv_ComponentType
    Select Case sType.ToLowerInvariant
      Case "assumption" : Return ecv_ComponentType.Assumption
      Case "attribute" : Return ecv_ComponentType.Attribute
      Case "indicator" : Return ecv_ComponentType.Indicator
      Case Else : Return CType(0, ecv_ComponentType)
    End Select
  End Function

  ''' <summary>
  ''' Resolves the selected element to its live object for the duplicate command. Attributes are
  ''' looked up through their layer, and all other types through the analysis collections.
  ''' </summary>
  Private Sub Duplicate()
    ' Matching is case-sensitive on the tag strings. A type not listed here leaves ContextItem as
    ' it was before the command runs.
    Select Case _sElementType
      Case "Attribute" : CVState.Instance().ContextItem = Analysis.Layers(_sLayer).Attributes(_sElement)
      Case "Alert" : CVState.Instance().ContextItem = Analysis.Alerts(_sElement)
      Case "Assumption" : CVState.Instance().ContextItem = Analysis.Assumptions(_sElement)
      Case "Indicator" : CVState.Instance().ContextItem = Analysis.Indicators(_sElement)
      Case "Chart" : CVState.Instance().ContextItem = Analysis.Charts(_sElement)
    End Select

    RenmeLix.Analysis.ArcHelper.ExecuteCommandItem(Analysis.Document.Document, "RenmeLix.MxExtension.DuplicateCmd")
  End Sub

  Private Sub ShowProperties()
    ShowProperties(False)
  End Sub

  ''' <summary>
  ''' Stores the selected object for the properties command. Only attributes and indicators pass
  ''' bEditFormula through ContextFlags, and the other types leave the flags as they were.
  ''' </summary>
  Private Sub ShowProperties(ByVal bEditFormula As Boolean)
    Select Case _sElementType
      Case "Assumption"
        CVState.Instance().ContextItem = Analysis.Assumptions(_sElement)
      Case "Attribute"
        CVState.Instance().ContextItem = Analysis.Layers(_sLayer).Attributes(_sElement)
        CVState.Instance().ContextFlags = bEditFormula
      Case "Indicator"
        CVState.Instance().ContextItem = Analysis.Indicators(_sElement)
        CVState.Instance().ContextFlags = bEditFormula
      Case "Alert"
        CVState.Instance().ContextItem = Analysis.Alerts(_sElement)
      Case "Layer"
        CVState.Instance().ContextItem = Analysis.Layers(_sElement)
      Case "Chart"
        CVState.Instance().ContextItem = Analysis.Charts(_sElement)
      Case "Scenario"
        CVState.Instance().ContextItem = Analysis.Scenarios(_sElement)
      ' For the analysis itself, the whole Analysis object is passed instead of a named member.
      Case "Analysis"
        CVState.Instance().ContextItem = Analysis
      Case "Category"
        ' Categories are looked up by _sElement here, while Delete passes the _sCategory name
        ' string instead.
        CVState.Instance().ContextItem = Analysis.Categories(_sElement)
    End Select
    RenmeLix.Analysis.ArcHelper.ExecuteCommandItem(Analysis.Document.Document, "RenmeLix.MxExtension.PropertiesCmd")
  End Sub

  ''' <summary>
  ''' Any exception raised while resolving the selection or running the delete command is shown as a
  ''' resource-based error message with the exception text and stack trace.
  ''' </summary>
  Private Sub Delete()
    Try
      Select Case _sElementType
        Case "Alert"
          CVState.Instance().ContextItem = Analysis.Alerts(_sElement)
        Case "Assumption"
          CVState.Instance().ContextItem = Analysis.Assumptions(_sElement)
        Case "Attribute"
          CVState.Instance().ContextItem = Analysis.Layers(_sLayer).Attributes(_sElement)
        Case "Category"
          ' For a category, the command receives only its name as a string, not a category object.
          CVState.Instance().ContextItem = _sCategory
        Case "Indicator"
          CVState.Instance().ContextItem = Analysis.Indicators(_sElement)
        Case "Chart"
          CVState.Instance().ContextItem = Analysis.Charts(_sElement)
        Case "Layer"
          CVState.Instance().ContextItem = Analysis.Layers(_sElement)
        Case "Scenario"
          CVState.Instance().ContextItem = Analysis.Scenarios(_sElement)
      End Select

      RenmeLix.Analysis.ArcHelper.ExecuteCommandItem(Analysis.Document.Document, "RenmeLix.MxExtension.DeleteCmd")
    Catch ex As Exception
      BasicUI.MessageBox.ShowErrRes(Me, "err_deleteselection", "title_delete", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, ex.Message & Environment.NewLine & ex.StackTrace, 400)
    End Try
  End Sub
End Class
