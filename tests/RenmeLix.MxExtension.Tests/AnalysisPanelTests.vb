' Tests for the analysis management panel and the view panel of the main dockable window. `Panel`
' shows the window through the forms manager and digs the panel out of the window's `TabControl`.
' The tests then raise control events through reflection, such as `OnClick`, `OnDragDrop` and the
' mouse events, just as user input would. Dialogs opened along the way are answered by
' `ModalAnswers`. A right click opens a real context menu, and `RenmeLix` dismisses it by sending
' a mouse click through xdotool, so these tests need a display that xdotool can drive.
Imports System.Linq
Imports System.Reflection
Imports System.Windows.Forms
Imports ESRI.ArcGIS.esriSystem
Imports RenmeLix.Analysis
Imports RenmeLix.MxExtension

''' <summary>The analysis management panel of the main dockable window, on the analysis the extension has open.</summary>
Public Class AnalysisPanelTests

    ''' <summary>The main dockable window shown through the forms manager, as its View menu command shows it.</summary>
    Private Shared Function Panel(ByVal host As HostSession) As CVAnalysisManagementPanel
        ' The window has to be shown before its `UserData` holds the tab control with the panels.
        host.Extension.FormsManager.ShowForm(ecv_Form.S360Tabs)
        Dim uid As New UIDClass
        uid.Value = CVDockableWindow.ProgID
        Dim win As ESRI.ArcGIS.Framework.IDockableWindow = CType(host.App, ESRI.ArcGIS.Framework.IDockableWindowManager).GetDockableWindow(uid)
        ' The management panel is taken to be the first control on the first tab.
        Return CType(CType(win.UserData, TabControl).TabPages(0).Controls(0), CVAnalysisManagementPanel)
    End Function

    Private Shared Function Find(Of T As Control)(ByVal c As Control, ByVal name As String) As T
        ' `Controls.Find` with True searches every nested level. `Single` throws if the name
        ' matches no control or more than one.
        Return CType(c.Controls.Find(name, True).Single(), T)
    End Function

    Private Shared Sub Click(ByVal c As Control)
        ' Raises the protected `OnClick` through reflection, so `Click` fires on any control, not
        ' only on buttons, and no mouse input is needed.
        GetType(Control).GetMethod("OnClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(c, {EventArgs.Empty})
    End Sub

    Private Shared Function NewPlan(ByVal host As HostSession) As ICVAnalysis
        Return host.Extension.NewAnalysis(ecv_NewAnalysisMethod.NewBlank, Path.Combine(host.Folder, "Plan"), "Plan", "", "Base", "", True, Nothing, "", ecv_SaveAnalysis.NoAction)
    End Function

    <Fact>
    Public Sub The_assumptions_icon_of_the_workflow_opens_the_assumptions_grid()
        Using host As New HostSession()
            NewPlan(host)
            Dim fm As ICVFormsManager = host.Extension.FormsManager
            Click(Find(Of Control)(Panel(host), "icnAssumptions"))
            ' The finally block hides the grid even when an assertion fails.
            Try
                Assert.True(fm.IsFormVisible(ecv_Form.AssumptionsGrid))
                Assert.IsType(Of RenmeLix.AnalysisUI.AssumptionsGrid)(fm.GetForm(ecv_Form.AssumptionsGrid))
            Finally
                fm.HideForm(ecv_Form.AssumptionsGrid)
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub The_category_tab_adds_a_category_through_its_new_button()
        Using host As New HostSession()
            Dim analysis As ICVAnalysis = NewPlan(host)
            Dim p As CVAnalysisManagementPanel = Panel(host)
            Dim btnNew As Button = Find(Of Button)(p, "btnNewCategory")
            ' Tab index 2 is the one whose new button the test presses, and the button must be
            ' visible there.
            Find(Of TabControl)(p, "Tabs").SelectedIndex = 2
            Assert.True(btnNew.Visible)
            Dim answers As ModalAnswers = ModalAnswers.Run(
                Sub() Click(btnNew),
                Function(f As Form) TypeOf f Is RenmeLix.AnalysisUI.NewCategory AndAlso PressOK(f))
            ' "New Category" is the name that the dialog left as it was.
            Assert.True(analysis.Categories.Contains("New Category"), String.Join(Environment.NewLine, answers.Seen))
        End Using
    End Sub

    <Fact>
    Public Sub An_assumption_dropped_on_a_category_of_the_tree_takes_that_category()
        Using host As New HostSession()
            Dim analysis As ICVAnalysis = NewPlan(host)
            Dim growth As ICVAssumption = analysis.Assumptions.NewAssumption("Growth Rate", ecv_RangeType.Continuous, False, "Economy", "Yearly growth", "%")
            Dim p As CVAnalysisManagementPanel = Panel(host)
            Find(Of TabControl)(p, "Tabs").SelectedIndex = 1
            Dim tree As TreeView = Find(Of TreeView)(p, "Tree")
            Assert.True(tree.AllowDrop)
            ' Under the root, the group tagged "Assumption" holds the category nodes. The test
            ' picks one that is not "Economy", so the drop has to change the category.
            Dim target As TreeNode = tree.Nodes(0).Nodes.Cast(Of TreeNode).First(Function(n) CStr(n.Tag) = "Assumption").Nodes.Cast(Of TreeNode).First(Function(n) n.Text <> "Economy")
            Assert.Equal("Category", CStr(target.Tag))
            target.EnsureVisible()
            ' The point is turned into screen coordinates, because the X and Y of `DragEventArgs`
            ' are screen coordinates.
            Dim pt As Drawing.Point = tree.PointToScreen(New Drawing.Point(target.Bounds.Left + 2, target.Bounds.Top + 2))
            Dim drag As New RenmeLix.AnalysisUI.CVDragObject(analysis, RenmeLix.AnalysisUI.ecv_DragObjectType.Assumption, "Growth Rate")
            ' Calls `OnDragDrop` directly with the drag object wrapped in a `DataObject`, which
            ' skips the drag loop.
            GetType(Control).GetMethod("OnDragDrop", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(tree, {New DragEventArgs(New DataObject(drag), 0, pt.X, pt.Y, DragDropEffects.Move, DragDropEffects.Move)})
            Assert.Equal(target.Text, growth.Category)
            Assert.NotEqual("Economy", growth.Category)
        End Using
    End Sub

    <Fact>
    Public Sub A_right_click_in_the_tree_opens_the_menu_of_the_node_and_its_items_act_on_it()
        Using host As New HostSession()
            Dim analysis As ICVAnalysis = NewPlan(host)
            analysis.Indicators.NewIndicator("Homes", "", "", "", "Sum(1, 2)")
            analysis.Charts.NewChart("Jobs", ecv_ChartType.Column)
            Dim p As CVAnalysisManagementPanel = Panel(host)
            Find(Of TabControl)(p, "Tabs").SelectedIndex = 1
            Dim tree As TreeView = Find(Of TreeView)(p, "Tree")
            ' Finds a top group node under the root by its tag.
            Dim group As Func(Of String, TreeNode) = Function(tag) tree.Nodes(0).Nodes.Cast(Of TreeNode).First(Function(n) CStr(n.Tag) = tag)
            ' Finds a menu item by its caption and throws if none or more than one match.
            Dim item As Func(Of String, MenuItem) = Function(text) p.TreeMenu.MenuItems.Cast(Of MenuItem).Single(Function(m) m.Text = text)

            ' Indicators sit one level below category nodes, so every group child's own children
            ' are searched.
            Dim shown As String() = RightClick(p, tree, group("Indicator").Nodes.Cast(Of TreeNode).SelectMany(Function(c) c.Nodes.Cast(Of TreeNode)).Single(Function(n) n.Text = "Homes"))
            Assert.True({"Properties...", "Duplicate", "Delete"}.All(Function(t) shown.Contains(t)) AndAlso Not shown.Contains("New Scenario"), "shown: " & String.Join(", ", shown))
            ' Any dialog the duplicate opens is confirmed by its OK button.
            Dim answers As ModalAnswers = ModalAnswers.Run(Sub() item("Duplicate").PerformClick(), Function(f) ComponentCommandTests.Press(f, "OK"))
            Assert.True(analysis.Indicators.Count = 2, String.Join(Environment.NewLine, answers.Seen))

            RightClick(p, tree, group("Chart"))
            ' Without an answer, the chart editor is recorded and then closed.
            answers = ModalAnswers.Run(Sub() item("New Chart").PerformClick())
            Assert.True(answers.Has("EditChart"), String.Join(Environment.NewLine, answers.Seen))

            RightClick(p, tree, group("Chart").Nodes.Cast(Of TreeNode).Single(Function(n) n.Text = "Jobs"))
            ' The deletion has to be confirmed with Yes.
            answers = ModalAnswers.Run(Sub() item("Delete").PerformClick(), Function(f) ComponentCommandTests.Press(f, "Yes"))
            Assert.False(analysis.Charts.Contains("Jobs"), String.Join(Environment.NewLine, answers.Seen))
        End Using
    End Sub

    <Fact>
    Public Sub Components_added_and_removed_show_in_and_leave_the_tree()
        Using host As New HostSession()
            Dim analysis As ICVAnalysis = NewPlan(host)
            Dim tree As TreeView = Find(Of TreeView)(Panel(host), "Tree")
            ' Read again on every call, so each read sees the tree as it is at that moment.
            Dim assumptionNames As Func(Of String()) =
                Function() tree.Nodes(0).Nodes.Cast(Of TreeNode).First(Function(n) CStr(n.Tag) = "Assumption").Nodes.Cast(Of TreeNode).
                    SelectMany(Function(c) c.Nodes.Cast(Of TreeNode)).Select(Function(n) n.Text).ToArray()
            Dim growth As ICVAssumption = analysis.Assumptions.NewAssumption("Growth Rate", ecv_RangeType.Continuous, False, "Economy", "Yearly growth", "%")
            ' The tree picks up the new assumption without any action in the panel.
            Assert.Contains("Growth Rate", assumptionNames())
            analysis.Assumptions.Remove(growth)
            Assert.DoesNotContain("Growth Rate", assumptionNames())
        End Using
    End Sub

    ''' <summary>
    ''' A right click on a node of the tree as the mouse gives it (the right button down and up on the
    ''' node); returns the items of the tree's menu that it shows. The menu is closed as a user closes
    ''' it, by a click beside it (xdotool, once it is up).
    ''' </summary>
    Private Shared Function RightClick(ByVal p As CVAnalysisManagementPanel, ByVal tree As TreeView, ByVal node As TreeNode) As String()
        ' Stays empty if the menu never pops up.
        Dim shown As String() = {}
        node.EnsureVisible()
        ' This point lies inside the node's bounds, so the closing click lands on the same node.
        Dim beside As Drawing.Point = tree.PointToScreen(New Drawing.Point(node.Bounds.Left + 1, node.Bounds.Top + 1))
        Dim popup As EventHandler =
            Sub()
                ' Only visible items are recorded, because the menu hides the items that do not
                ' apply to the node.
                shown = p.TreeMenu.MenuItems.Cast(Of MenuItem).Where(Function(m) m.Visible).Select(Function(m) m.Text).ToArray()
                ' The popup's own loop blocks until the menu closes, so the click is sent from a
                ' separate process after a short wait.
                Diagnostics.Process.Start("xdotool", "sleep 0.3 mousemove --sync " & beside.X & " " & beside.Y & " click 1")
            End Sub
        ' Attached only around the mouse calls, so it records this right click alone.
        AddHandler p.TreeMenu.Popup, popup
        For Each sEvent As String In {"OnMouseDown", "OnMouseUp"}
            ' Mouse coordinates here are client coordinates of the tree, a few pixels inside the
            ' node.
            GetType(Control).GetMethod(sEvent, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(tree, {New MouseEventArgs(MouseButtons.Right, 1, node.Bounds.Left + 4, node.Bounds.Top + 4, 0)})
        Next
        ' Left attached, the handler would record and close later menus as well.
        RemoveHandler p.TreeMenu.Popup, popup
        Return shown
    End Function

    <Fact>
    Public Sub The_view_panel_made_while_an_analysis_is_open_lists_its_scenarios()
        Using host As New HostSession()
            ViewCommandTests.OpenTwoScenarios(host)
            ' The dockable window makes its panels when it is first shown, here after the analysis opened.
            Using p As New CVAnalysisViewPanel(host.Extension)
                Dim cbo As ComboBox = Find(Of ComboBox)(p, "cboActiveScenario")
                ' The items are sorted, so their order in the combo box does not matter.
                Assert.Equal({"Base", "Plan"}, cbo.Items.Cast(Of String)().OrderBy(Function(x) x).ToArray())
            End Using
        End Using
    End Sub

    Private Shared Function PressOK(ByVal f As Form) As Boolean
        Dim ok As Button = TryCast(f.AcceptButton, Button)
        ' Returning False when there is no accept button lets `ModalAnswers` close the form.
        If ok Is Nothing Then Return False
        ok.PerformClick()
        Return True
    End Function

End Class
