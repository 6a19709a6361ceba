' Tests for the New, Properties, Duplicate and Delete commands, and for the analysis diagram.
' These commands act on `CVState.Instance.ContextItem`, which each test sets before clicking.
' `ModalAnswers` drives the editors and confirmations that a command opens, and `Press` clicks one
' of their buttons by its caption.
Imports System.Linq
Imports System.Windows.Forms
Imports RenmeLix.Analysis
Imports RenmeLix.MxExtension
Imports RenmeLix.Utility

''' <summary>New, Properties, Duplicate and Delete on the item picked in the analysis window, and the analysis diagram.</summary>
Public Class ComponentCommandTests

    Private Shared Function NewPlan(ByVal host As HostSession) As ICVAnalysis
        Return host.Extension.NewAnalysis(ecv_NewAnalysisMethod.NewBlank, Path.Combine(host.Folder, "Plan"), "Plan", "", "Base", "", True, Nothing, "", ecv_SaveAnalysis.NoAction)
    End Function

    ''' <summary>
    ''' Searches every nested control. "&amp;" is removed so that a mnemonic caption "&amp;OK"
    ''' matches "OK". False means no such button was found, and the caller leaves the form for
    ''' `ModalAnswers` to close.
    ''' </summary>
    Friend Shared Function Press(ByVal f As Form, ByVal caption As String) As Boolean
        Dim button As Button = AllControls(f).OfType(Of Button).FirstOrDefault(Function(b) b.Text.Replace("&", "") = caption)
        If button Is Nothing Then Return False
        button.PerformClick()
        Return True
    End Function

    Private Shared Function AllControls(ByVal c As Control) As IEnumerable(Of Control)
        ' A lazy depth-first list of all descendant controls, each parent before its children.
        Return c.Controls.Cast(Of Control).SelectMany(Function(child) {child}.Concat(AllControls(child)))
    End Function

    <Fact>
    Public Sub Properties_of_the_analysis_item_rename_the_analysis()
        Using host As New HostSession()
            Dim analysis As ICVAnalysis = NewPlan(host)
            CVState.Instance.ContextItem = analysis
            Dim cmd As CVPropertiesCmd = host.Command(Of CVPropertiesCmd)()
            Dim answers As ModalAnswers = ModalAnswers.Run(AddressOf cmd.OnClick,
                Function(f As Form)
                    If Not TypeOf f Is EditAnalysis Then Return False
                    ' The name box is found by its current text, "Plan".
                    AllControls(f).OfType(Of TextBox).First(Function(t) t.Text = "Plan").Text = "Town plan"
                    Return Press(f, "OK")
                End Function)
            Assert.Equal("Town plan", analysis.Name)
            ' The command clears the context item after it has run.
            Assert.Null(CVState.Instance.ContextItem)
        End Using
    End Sub

    <Fact>
    Public Sub Duplicate_and_delete_act_on_the_selected_assumption()
        Using host As New HostSession()
            Dim analysis As ICVAnalysis = NewPlan(host)
            Dim growth As ICVAssumption = analysis.Assumptions.NewAssumption("Growth Rate", ecv_RangeType.Continuous, False, "Economy", "Yearly growth", "%")

            CVState.Instance.ContextItem = growth
            Dim duplicate As CVDuplicateCmd = host.Command(Of CVDuplicateCmd)()
            ' The duplicate comes from confirming its editor with OK.
            Dim answers As ModalAnswers = ModalAnswers.Run(AddressOf duplicate.OnClick, Function(f) Press(f, "OK"))
            Assert.True(analysis.Assumptions.Count = 2, String.Join(Environment.NewLine, answers.Seen))

            ' Set again because a command may clear it, as the Properties test asserts.
            CVState.Instance.ContextItem = growth
            Dim delete As CVDeleteCmd = host.Command(Of CVDeleteCmd)()
            answers = ModalAnswers.Run(AddressOf delete.OnClick, Function(f) Press(f, "Yes"))
            Assert.False(analysis.Assumptions.Contains("Growth Rate"), String.Join(Environment.NewLine, answers.Seen))
            ' Only the duplicate is left.
            Assert.Equal(1, analysis.Assumptions.Count)
        End Using
    End Sub

    <Fact>
    Public Sub New_component_opens_the_new_assumption_editor()
        Using host As New HostSession()
            Dim analysis As ICVAnalysis = NewPlan(host)
            ' Here the context item holds a component type, not a component.
            CVState.Instance.ContextItem = ecv_NewComponentType.Assumption
            Dim cmd As CVNewComponentCmd = host.Command(Of CVNewComponentCmd)()
            Dim answers As ModalAnswers = ModalAnswers.Run(AddressOf cmd.OnClick, Function(f) TypeOf f Is RenmeLix.AnalysisUI.EditAssumption AndAlso Press(f, "OK"))
            Assert.True(analysis.Assumptions.Contains("New Assumption"), String.Join(Environment.NewLine, answers.Seen))
        End Using
    End Sub

    <Fact>
    Public Sub The_analysis_diagram_opens_and_closes()
        Using host As New HostSession()
            ' ArcMap.exe loads every part beside it at start; the diagram window is in 005's VB part.
            ArcMap.PartRegistration.Register(System.Reflection.Assembly.Load("RenmeLix.AnalysisUI.Diagram"))
            NewPlan(host)
            Dim cmd As CVOpenDiagramCmd = host.Command(Of CVOpenDiagramCmd)()
            Dim fm As ICVFormsManager = host.Extension.FormsManager
            Dim answers As ModalAnswers = ModalAnswers.Run(AddressOf cmd.OnClick)
            Assert.True(fm.IsFormVisible(ecv_Form.AnalysisDiagram), String.Join(Environment.NewLine, answers.Seen))
            Assert.Equal("TSLayoutView", fm.GetForm(ecv_Form.AnalysisDiagram).GetType().Name)
            ' The second click hides the diagram again.
            cmd.OnClick()
            Assert.False(fm.IsFormVisible(ecv_Form.AnalysisDiagram))
        End Using
    End Sub
    <Fact>
    Public Sub A_window_name_neither_library_knows_gives_no_window()
        Using host As New HostSession()
            ' A name that neither library knows gives Nothing instead of throwing.
            Assert.Null(host.Extension.FormsManager.GetForm("NoSuchWindow"))
        End Using
    End Sub

End Class
