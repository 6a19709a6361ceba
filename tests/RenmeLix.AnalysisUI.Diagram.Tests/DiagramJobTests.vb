' Drives the dependency diagram control through a DiagramHost analysis: Rate, Doubled and Tripled
' reading Rate, Total reading Doubled, and a chart named Rates. Each test shows the editor and
' features either the whole analysis or one component, with a depth and optionally a link side. It
' then compares sorted node names and sorted "From->To" edge names. Modal dialogs are answered by
' DiagramHost.WhenShown, which must be registered before ShowDialog so that its timer acts from
' inside the dialog's own loop. The shared "Diagram windows" collection keeps these tests from
' running in parallel with the hosted window tests.
Imports System.Collections.Specialized
Imports System.Drawing
Imports RenmeLix.Analysis
Imports RenmeLix.AnalysisUI
Imports RenmeLix.Utility
Imports TomSawyer

''' <summary>
''' The jobs of the analysis dependency diagram, through the diagram control as the diagram
''' window drives it (TSLayoutView: LayoutAnalysis, the Inputs/Dependents menu, Organize, the
''' saved diagram layouts, Save Image).
''' </summary>
<Collection("Diagram windows")>
Public Class DiagramJobTests

    ''' <summary>
    ''' Node and edge sets come from FeatureObject alone, so the Organize tests check names without
    ''' this step. Positions, as compared or saved in other tests, exist only after this layout has
    ''' run.
    ''' </summary>
    Private Shared Sub Layout(ByVal editor As CVGraphEditorControl)
        editor.DoLayout(TSLayoutStyle.GS_FLOWCHART)
        editor.ZoomToCurrentGraph()
    End Sub

    <Fact>
    Public Sub DiagramShowsComponentsAsNodesAndDependenciesAsEdges()
        Using host As New DiagramHost()
            Dim editor As CVGraphEditorControl = host.ShowEditor()
            ' The analysis is passed as a component, so the whole analysis is featured; depth -1
            ' sets no limit, so every component is brought in.
            editor.FeatureObject(CType(host.Analysis, ICVAnalysisComponent), -1)
            Layout(editor)

            ' All five components appear, including the chart, which reads no component and so has
            ' no edge.
            Assert.Equal(New String() {"Doubled", "Rate", "Rates", "Total", "Tripled"}, host.NodeNames())
            Assert.Equal(New String() {"Doubled->Total", "Rate->Doubled", "Rate->Tripled"}, host.EdgeNames())
            ' the flowchart layout puts each component below the one it reads
            Assert.True(editor.FindNode(host.Rate).y > editor.FindNode(host.Doubled).y)
            ' Together with the check above, this orders the one two-step chain Rate, Doubled,
            ' Total.
            Assert.True(editor.FindNode(host.Doubled).y > editor.FindNode(host.Total).y)
        End Using
    End Sub

    <Fact>
    Public Sub InputsAndDependentsShowOnlyThatSideOfAComponent()
        Using host As New DiagramHost()
            Dim editor As CVGraphEditorControl = host.ShowEditor()
            ' Precedents of Total are Doubled and, through it, Rate. Tripled is left out because
            ' Total never reads it.
            editor.FeatureObject(host.Total, -1, ecv_LinkType.Precedents)
            Layout(editor)
            Assert.Equal(New String() {"Doubled", "Rate", "Total"}, host.NodeNames())

            ' Dependents of Rate are Doubled and Tripled, which read it directly, plus Total
            ' through Doubled: four nodes with Rate itself.
            editor.FeatureObject(host.Rate, -1, ecv_LinkType.Dependents)
            Layout(editor)
            Assert.Equal(New String() {"Doubled", "Rate", "Total", "Tripled"}, host.NodeNames())

            ' Zoom To: the direct neighbours only
            editor.FeatureObject(host.Doubled, 1)
            ' With no side given, depth 1 from Doubled takes both its input Rate and its dependent
            ' Total. Tripled is two steps away, through Rate, so it is dropped.
            Assert.Equal(New String() {"Doubled", "Rate", "Total"}, host.NodeNames())
        End Using
    End Sub

    <Fact>
    Public Sub OrganizeHidesTheKindsTheUserUnticks()
        Using host As New DiagramHost()
            Dim editor As CVGraphEditorControl = host.ShowEditor()
            ' The dialog starts from the editor's current flags, so unticking changes only the
            ' chosen kinds.
            Dim dlg As New OrganizeGraph(host.Analysis)
            dlg.Flags = editor.DisplayFlags
            ' Unticks assumptions and charts, then presses OK from inside the dialog's modal loop.
            DiagramHost.WhenShown(Of OrganizeGraph)(Sub(f)
                                                        DiagramHost.Find(Of CheckBox)(f, "chkAssumptions").Checked = False
                                                        DiagramHost.Find(Of CheckBox)(f, "chkCharts").Checked = False
                                                        DiagramHost.Find(Of Button)(f, "btnOK").PerformClick()
                                                    End Sub)
            Assert.Equal(DialogResult.OK, dlg.ShowDialog())
            ' The flags and category filter are copied back to the editor, as the diagram window
            ' does after the dialog.
            editor.DisplayFlags = dlg.Flags
            editor.FilterCategories = dlg.CategoryNames
            dlg.Dispose()

            ' Featuring again is what applies the new flags; no layout is needed because only
            ' names are checked.
            editor.FeatureObject(CType(host.Analysis, ICVAnalysisComponent), -1)
            ' Removing Rate also removes its edges, so only Doubled->Total remains among the
            ' surviving nodes.
            Assert.Equal(New String() {"Doubled", "Total", "Tripled"}, host.NodeNames())
            Assert.Equal(New String() {"Doubled->Total"}, host.EdgeNames())
        End Using
    End Sub

    <Fact>
    Public Sub OrganizeByCategoryShowsOnlyThatCategorysComponents()
        Using host As New DiagramHost()
            ' Tripled and Rate are placed in the new category, while Doubled and Total stay
            ' outside it.
            host.Analysis.Categories.NewCategory("Housing")
            host.Tripled.Category = "Housing"
            host.Rate.Category = "Housing"
            Dim editor As CVGraphEditorControl = host.ShowEditor()
            Dim dlg As New OrganizeGraph(host.Analysis)
            dlg.Flags = editor.DisplayFlags
            DiagramHost.WhenShown(Of OrganizeGraph)(Sub(f)
                                                        Dim list As ListBox = DiagramHost.Find(Of ListBox)(f, "lstCategory")
                                                        ' choosing a category clears "All"
                                                        list.SetSelected(list.Items.IndexOf("Housing"), True)
                                                        ' Before OK, the callback has selected only Housing
                                                        ' in the list.
                                                        DiagramHost.Find(Of Button)(f, "btnOK").PerformClick()
                                                    End Sub)
            Assert.Equal(DialogResult.OK, dlg.ShowDialog())
            ' CategoryNames holds Housing alone, so "All" was cleared by the selection.
            Assert.Equal(New String() {"Housing"}, dlg.CategoryNames.Cast(Of String)().ToArray())
            editor.DisplayFlags = dlg.Flags
            editor.FilterCategories = dlg.CategoryNames
            dlg.Dispose()

            editor.FeatureObject(CType(host.Analysis, ICVAnalysisComponent), -1)
            ' a chart with no items counts as in every category
            Assert.Equal(New String() {"Rate", "Rates", "Tripled"}, host.NodeNames())
            ' Doubled and Total are filtered out, so the only edge left between the remaining
            ' nodes is Rate->Tripled.
            Assert.Equal(New String() {"Rate->Tripled"}, host.EdgeNames())
        End Using
    End Sub

    <Fact>
    Public Sub SavedDiagramLayoutIsListedAndLoadedBack()
        Using host As New DiagramHost()
            Dim editor As CVGraphEditorControl = host.ShowEditor()
            editor.FeatureObject(host.Total, -1, ecv_LinkType.Precedents)
            Layout(editor)
            ' Rate's position is kept so the check below can show that loading restores
            ' coordinates instead of laying the graph out again.
            Dim rateAt As Double = editor.FindNode(host.Rate).y

            ' Save Layout: the diagram's state under the window's name, kept as a saved view
            Dim saved As New ListDictionary
            ' The saved view holds "GraphOnly" plus the editor's own state under "TSLayoutView".
            ' The whole dictionary is serialised to text and stored as a named view state.
            saved("GraphOnly") = "True"
            saved("TSLayoutView") = New ListDictionary
            ' SaveState fills the dictionary it is given.
            editor.SaveState(CType(saved("TSLayoutView"), IDictionary))
            host.Analysis.ViewStates.NewViewState("Inputs of Total", "", ListDictionarySerializer.Serialize(saved))

            ' Load Layout: the list offers it, and the diagram shows it again
            editor.FeatureObject(CType(host.Analysis, ICVAnalysisComponent), -1)
            ' The whole analysis is shown before loading, so the loaded state has to differ from
            ' what is on screen.
            Layout(editor)
            ' The analysis holds one view state, so the first list row is the one saved above.
            Dim views As New DiagramViews(host.Analysis)
            Dim listed As String = Nothing
            DiagramHost.WhenShown(Of DiagramViews)(Sub(f)
                                                       ' listed is set inside the timer callback and read
                                                       ' only after ShowDialog has returned.
                                                       listed = DiagramHost.Find(Of ListView)(f, "lstViews").Items(0).Text
                                                       DiagramHost.Find(Of Button)(f, "btnLoad").PerformClick()
                                                   End Sub)
            Assert.Equal(DialogResult.OK, views.ShowDialog())
            Assert.Equal("Inputs of Total", listed)
            ' StateText is the serialised text stored above, and only its "TSLayoutView" part goes
            ' to LoadState.
            Dim state As ListDictionary = ListDictionarySerializer.UnSerialize(views.ViewState.StateText)
            views.Dispose()
            ' Loading brings back the saved node set, edges and coordinates without another layout
            ' run.
            editor.LoadState(CType(state("TSLayoutView"), IDictionary))

            Assert.Equal(New String() {"Doubled", "Rate", "Total"}, host.NodeNames())
            Assert.Equal(New String() {"Doubled->Total", "Rate->Doubled"}, host.EdgeNames())
            ' Exact equality on a Double holds because the coordinate is restored, not recomputed.
            Assert.Equal(rateAt, editor.FindNode(host.Rate).y)
        End Using
    End Sub

    <Fact>
    Public Sub RefreshAfterLoadingASavedInputsLayoutStillShowsOnlyTheInputs()
        Using host As New DiagramHost()
            Dim editor As CVGraphEditorControl = host.ShowEditor()
            editor.FeatureObject(host.Doubled, -1, ecv_LinkType.Precedents)
            Layout(editor)
            Dim saved As New ListDictionary
            ' The saved state records Doubled featured on its precedents side.
            editor.SaveState(saved)

            ' The editor is switched to Rate's dependents before loading. Refresh therefore has to
            ' take both the component and the side from the loaded state.
            editor.FeatureObject(host.Rate, -1, ecv_LinkType.Dependents)
            editor.LoadState(saved)
            ' the Refresh button: the featured component again, on the side the layout was saved with
            editor.RefreshGraph()
            ' Precedents of Doubled give Doubled and Rate. Refreshing with Rate's dependents would
            ' instead give four nodes.
            Assert.Equal(New String() {"Doubled", "Rate"}, host.NodeNames())
        End Using
    End Sub

    <Fact>
    Public Sub SaveImageWritesThePngOfTheWholeDiagram()
        Using host As New DiagramHost()
            Dim editor As CVGraphEditorControl = host.ShowEditor()
            editor.FeatureObject(CType(host.Analysis, ICVAnalysisComponent), -1)
            Layout(editor)

            ' In the callback, "entire graph" is chosen and Save is pressed.
            Dim dlg As New DiagramSnapshot()
            DiagramHost.WhenShown(Of DiagramSnapshot)(Sub(f)
                                                          DiagramHost.Find(Of RadioButton)(f, "rdoEntireGraph").Checked = True
                                                          DiagramHost.Find(Of Button)(f, "btnSave").PerformClick()
                                                      End Sub)
            Assert.Equal(DialogResult.OK, dlg.ShowDialog())
            ' EntireGraph carries the radio choice into the SaveImage call below.
            Assert.True(dlg.EntireGraph)
            Dim file As String = Path.Combine(host.Folder, "Diagram.png")
            ' The result is compared as an Integer, and the test expects 0 for a written image.
            Assert.Equal(0, CInt(editor.SaveImage(file, ecv_ImageFormat.PNG, dlg.EntireGraph)))
            dlg.Dispose()

            Using img As Image = Image.FromFile(file)
                ' The format GUID checks the file's content, not just its extension.
                Assert.Equal(Imaging.ImageFormat.Png.Guid, img.RawFormat.Guid)
                ' A size above 50 by 50 pixels checks that a drawing was written, not an empty
                ' sliver.
                Assert.True(img.Width > 50 AndAlso img.Height > 50)
            End Using
            ' No "~TMP" bitmap is left beside the image after saving.
            Assert.False(System.IO.File.Exists(Path.Combine(host.Folder, "~TMPDiagram.png.bmp")))
        End Using
    End Sub

    <Fact>
    Public Sub FindHighlightsTheChosenComponentOrSaysItIsNotInTheDiagram()
        Using host As New DiagramHost()
            Dim editor As CVGraphEditorControl = host.ShowEditor()
            editor.FeatureObject(host.Total, -1, ecv_LinkType.Precedents)
            Layout(editor)
            Dim node As TSNode = editor.FindNode(host.Doubled)
            ' Highlighting is detected by reference: the test waits for the node's view object to
            ' be replaced.
            Dim ownView As Object = node.view

            ' The find window is modeless, so the test calls into it directly; GraphEditor is set
            ' before it is shown.
            Dim dlg As New TSFindObject(host.Analysis)
            dlg.GraphEditor = editor
            dlg.Show()
            Application.DoEvents()
            Dim name As TextBox = DiagramHost.Find(Of TextBox)(dlg, "txtName")
            Dim list As ListView = DiagramHost.Find(Of ListView)(dlg, "lstObjects")
            Dim find As Button = DiagramHost.Find(Of Button)(dlg, "btnFind")

            ' the name filter narrows the list as the user types
            name.Text = "tr"
            ' Among the five component names, only Tripled contains "tr", and Tripled is not in
            ' this diagram of Total's inputs.
            Assert.Equal(New String() {"Tripled"}, list.Items.Cast(Of ListViewItem)().Select(Function(i) i.Text).ToArray())
            list.Items(0).Selected = True
            Dim message As String = Nothing
            ' Finding a component that is not in the diagram opens a message box; its caption is
            ' captured and the box is answered with OK.
            DiagramHost.WhenShown(Of RenmeLix.BasicUI.MessageBox)(Sub(f)
                                                                     message = f.Text
                                                                     f.DialogResult = DialogResult.OK
                                                                 End Sub)
            ' The message box is modal, so the click returns only after it closes, and message is
            ' set by the next line.
            find.PerformClick()
            Assert.Equal("Find Component", message)

            ' "doub" matches only Doubled, which is in the diagram.
            name.Text = "doub"
            list.Items(0).Selected = True
            find.PerformClick()
            ' A successful find records the component the user chose.
            Assert.Same(host.Doubled, dlg.Component)
            ' the node flashes in the highlight view, once a smooth zoom has brought it into view (its
            ' timer's five steps: long on a loaded machine)
            Dim giveUp As DateTime = DateTime.Now.AddSeconds(30)
            ' DoEvents runs the zoom timer's ticks; the loop ends when the view changes or after
            ' 30 seconds.
            Do While node.view Is ownView AndAlso DateTime.Now < giveUp
                Application.DoEvents()
                Threading.Thread.Sleep(20)
            Loop
            Assert.NotSame(ownView, node.view)
            ' The find window stays open after a successful find.
            Assert.True(dlg.Visible)
            dlg.Close()
        End Using
    End Sub

    <Fact>
    Public Sub ShowValuesListsTheComponentsValueInEachScenario()
        Using host As New DiagramHost()
            Dim growth As ICVScenario = host.Analysis.Scenarios.NewScenarioWrapper("Growth", "Later")
            ' Rate now has 2.0 in Base and 3.5 in the new Growth scenario.
            host.Rate.SetValue(growth, New CVValue(3.5))
            ' A chart has no scenario values, and ShowValues refuses it with a GuiException.
            Assert.Throws(Of GuiException)(Function() New ShowValues(CType(host.Chart, ICVAnalysisComponent)))

            Using dlg As New ShowValues(host.Rate)
                dlg.Show()
                Application.DoEvents()
                Dim rows As String() = DiagramHost.Find(Of ListView)(dlg, "lstValues").Items.Cast(Of ListViewItem)().Select(Function(i) i.Text & "=" & i.SubItems(1).Text).ToArray()
                ' One row per scenario, in the order Base then Growth, each with two decimals.
                Assert.Equal(New String() {"Base=2.00", "Growth=3.50"}, rows)
                ' The window caption is the component's name.
                Assert.Equal("Rate", dlg.Text)
            End Using
        End Using
    End Sub

End Class
