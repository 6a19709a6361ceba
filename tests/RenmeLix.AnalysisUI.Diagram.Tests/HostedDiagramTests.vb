' Runs the diagram window inside the hosted extension. A HostSession supplies the extension and
' its folder, and Session adds a blank analysis in which Rate is read by Doubled and Doubled by
' Total. The forms manager then makes the window from the name "TSLayoutView". Session's timer
' closes every visible modal form and records its type name in Opened, so tests can assert which
' dialogs appeared. Controls are found by name, and protected or non-public members are reached
' through reflection.
Imports System.Reflection
Imports RenmeLix.Analysis
Imports RenmeLix.AnalysisUI
Imports TomSawyer

''' <summary>
''' The diagram window as the extension opens it: ArcMap started in-process as the host's Main
''' starts it, 015's extension creating an analysis, and the forms manager making the diagram
''' window by its class name. Dialogs that open meanwhile are recorded and closed as a user would
''' (the graph editor's licence warning with OK, a modal editor with Cancel).
''' </summary>
<Collection("Diagram windows")>
Public Class HostedDiagramTests

    Private NotInheritable Class Session
        Implements IDisposable

        ''' <summary>
        ''' Field initialisers run in declaration order, so _Host exists before Extension is read
        ''' from it.
        ''' </summary>
        Private ReadOnly _Host As New RenmeLix.MxExtension.Tests.HostSession()
        Public ReadOnly Extension As RenmeLix.MxExtension.MxExtension = _Host.Extension
        Public ReadOnly Analysis As ICVAnalysis
        Public ReadOnly Rate As ICVAssumption
        Public ReadOnly Opened As New List(Of String)
        Private ReadOnly _Closer As New System.Windows.Forms.Timer With {.Interval = 50}

        Public Sub New()
            ' The analysis goes into a "Plan" subfolder of the host's folder. Computations are
            ' suspended before the components are added.
            Analysis = Extension.NewAnalysis(ecv_NewAnalysisMethod.NewBlank, Path.Combine(_Host.Folder, "Plan") & "\", "Plan", "A test plan", "Today", "As it is", True, Nothing, "", ecv_SaveAnalysis.NoAction)
            Analysis.ComputationsSuspended = True
            Rate = Analysis.Assumptions.NewAssumption("Rate", ecv_RangeType.Continuous)
            Analysis.Indicators.NewIndicator("Doubled", "", "", "", "[Assumption:Rate] * 2")
            Analysis.Indicators.NewIndicator("Total", "", "", "", "[Indicator:Doubled] + 1")
            ' The closer starts only after the analysis exists, and runs until Dispose.
            AddHandler _Closer.Tick, AddressOf CloseDialogs
            _Closer.Start()
        End Sub

        Private Sub CloseDialogs(ByVal sender As Object, ByVal e As EventArgs)
            ' Only visible modal forms are answered, and the list is copied first so that the live
            ' OpenForms collection is not enumerated while forms close.
            For Each f As Form In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Visible AndAlso x.Modal).ToArray()
                Opened.Add(f.GetType().Name)
                ' Message boxes such as the licence warning get OK; editors get Cancel, so they
                ' close without applying changes.
                f.DialogResult = If(TypeOf f Is RenmeLix.BasicUI.MessageBox, DialogResult.OK, DialogResult.Cancel)
            Next
        End Sub

        ''' <summary>The diagram window from the forms manager, shown and drawn.</summary>
        Public Function ShowDiagram() As TSLayoutView
            ' The window is made by class name through the forms manager, and the cast requires it
            ' to be a TSLayoutView.
            Dim view As TSLayoutView = CType(Extension.FormsManager.GetForm("TSLayoutView"), TSLayoutView)
            view.Show()
            ' Lets the window draw before its editor is inspected.
            Application.DoEvents()
            Return view
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            ' The closer stops first, so no dialog is answered while the host shuts down.
            _Closer.Dispose()
            _Host.Dispose()
        End Sub
    End Class

    Private Shared Function Editor(ByVal view As TSLayoutView) As CVGraphEditorControl
        ' Searches all child controls for "TSEditor"; Single throws if there is none or more than
        ' one.
        Return DiagramHost.Find(Of CVGraphEditorControl)(view, "TSEditor")
    End Function

    Private Shared Function Name(ByVal node As Object) As String
        ' Takes Object, so it serves both AddressOf over Cast(Of Object) and the edge endpoints.
        Return CType(CType(node, TSNode).userObject, CVNodeInfo).Key.Name
    End Function

    <Fact>
    Public Sub DiagramWindowOpensForTheAnalysisWithItsComponentsAndDependencies()
        Using host As New Session()
            Using view As TSLayoutView = host.ShowDiagram()
                ' The caption is the analysis name followed by " Diagram".
                Assert.Equal("Plan Diagram", view.Text)
                Dim ed As CVGraphEditorControl = Editor(view)
                ' On opening, the window shows the whole analysis without any FeatureObject call
                ' from the test.
                Assert.Equal(New String() {"Doubled", "Rate", "Total"}, ed.Nodes.Cast(Of Object)().Select(AddressOf Name).OrderBy(Function(s) s).ToArray())
                Dim edges As New List(Of String)
                For Each n As TSNode In ed.Nodes
                    For Each e As TSEdge In CType(n.userObject, CVNodeInfo).OutEdges
                        edges.Add(Name(e.sourceNode) & "->" & Name(e.targetNode))
                    Next
                Next
                edges.Sort()
                ' Rate->Doubled and Doubled->Total are the two dependencies in the analysis.
                Assert.Equal(New String() {"Doubled->Total", "Rate->Doubled"}, edges.ToArray())
                view.Close()
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub MagnifierShowsTheDiagramsGraph()
        Using host As New Session()
            Using view As TSLayoutView = host.ShowDiagram()
                Dim magnify As Button = DiagramHost.Find(Of Button)(view, "btnMagnifier")
                magnify.PerformClick()
                ' The second click must not open a second magnifier; Single below checks that
                ' exactly one is open.
                magnify.PerformClick()
                Application.DoEvents()
                ' one magnifier at a time, drawing the diagram's own graph
                Dim magnifier As TSMagnifier = Application.OpenForms.OfType(Of TSMagnifier)().Single()
                Assert.True(magnifier.Visible)
                ' The magnifier draws the editor's own graph object, not a copy.
                Assert.Same(Editor(view).graph, magnifier.Graph)
                view.Close()
                ' Closing the diagram window also closes its magnifier.
                Assert.True(magnifier.Closed)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub PropertiesOfAComponentOpenItsEditor()
        Using host As New Session()
            Using view As TSLayoutView = host.ShowDiagram()
                Dim ed As CVGraphEditorControl = Editor(view)
                Dim node As TSNode = ed.FindNode(host.Rate)
                ' The item is found by its text, so Single fails if the caption changes or appears
                ' twice.
                Dim props As MenuItem = view.GraphMenu.MenuItems.Cast(Of MenuItem)().Single(Function(m) m.Text = "Properties...")
                ' The user's right click on the node opens the diagram's menu, and Properties is
                ' chosen in it. The menu holds its own loop, so the choice is posted from outside;
                ' choosing an item closes the menu.
                Dim offered As Boolean = False
                ' The right click below does not return while the menu's loop runs. This thread
                ' waits 300 ms, then posts the choice to the UI thread, where the menu loop
                ' processes it.
                Dim chooser As New Threading.Thread(Sub()
                                                        Threading.Thread.Sleep(300)
                                                        view.BeginInvoke(New MethodInvoker(Sub()
                                                                                               offered = props.Enabled AndAlso props.Visible
                                                                                               props.PerformClick()
                                                                                               ' ContextMenu's Hide is non-public, so it is invoked
                                                                                               ' through reflection to close the menu.
                                                                                               GetType(ContextMenu).GetMethod("Hide", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(view.GraphMenu, Nothing)
                                                                                           End Sub))
                                                    End Sub)
                chooser.Start()
                Dim onMouseDown As MethodInfo = GetType(Control).GetMethod("OnMouseDown", BindingFlags.NonPublic Or BindingFlags.Instance)
                ' OnMouseDown is protected, so it is invoked by reflection. The node's graph
                ' coordinates are transformed to control coordinates so that the click lands on
                ' Rate's node.
                onMouseDown.Invoke(ed.GraphEditor, New Object() {New MouseEventArgs(MouseButtons.Right, 1, ed.transform.transformX(node.x), ed.transform.transformY(node.y), 0)})
                ' The posted call has run by now, because the menu loop had to process it before
                ' the mouse call could return.
                Assert.True(offered)
                ' The assumption editor opened modally, and Session's closer cancelled it and
                ' recorded its type name.
                Assert.Contains("EditAssumption", host.Opened)
                view.Close()
            End Using
        End Using
    End Sub

End Class
