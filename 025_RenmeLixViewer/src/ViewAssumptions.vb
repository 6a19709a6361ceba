' Windows form that lists assumptions in a grid with one column per scenario and uses a combo box
' to choose which scenarios to show. Initialize fills the combo, the ShowAssumptions overloads
' store the list and pick a selection, and the selection handler rebuilds the grid through
' MyShowAssumptions. When the analysis switches its active map, the active-scenario view follows
' it. The Organize button passes the list to an OrganizeAssumptions dialog and redisplays what it
' returns when the user confirms with OK.
Partial Friend Class ViewAssumptions

    Public Sub New(ByVal analysis As RenmeLix.Viewer.ICVAnalysis)
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Initialize uses the designer's controls, so it must run after InitializeComponent.
        Initialize(analysis)
    End Sub

#Region " Private Members "
    Private WithEvents _Analysis As ICVAnalysis
    Private _Assumptions As ArrayList = New ArrayList

#Region "Sub Initialize - Initialize the Forn"


    Private Sub Initialize(ByVal analysis As ICVAnalysis)
        Me.Icon = ResourceLoader.LoadIcon("AnalysisViewer.ico")
        Me.BackColor = ResourceLoader.GetColor("formbg")
        _Analysis = analysis
        Dim S As ICVScenario

        ' The combo's order is fixed: index 0 is all scenarios, 1 is the active scenario, and 2
        ' onward is each scenario by name, which the selection handler relies on.
        Me.cboScenario.Items.Clear()
        Me.cboScenario.Items.Add("All Scenarios")
        Me.cboScenario.Items.Add("Active Scenario (" & analysis.ActiveMapName & ")")
        For Each S In analysis.Scenarios
            Me.cboScenario.Items.Add(S.Name)
        Next
    End Sub

#End Region

    Private ReadOnly Property Analysis() As ICVAnalysis
        Get
            Return _Analysis
        End Get
    End Property

#End Region

#Region "Public Methods - ShowAssumptions"

    Public Sub ShowAssumptions(ByVal assumptions As ICollection)
        _Assumptions = New ArrayList(assumptions)
        ' Redraws directly under the current combo selection, so a new list shows without changing
        ' which scenarios are chosen.
        Me.cboScenario_SelectedIndexChanged(Me.cboScenario, System.EventArgs.Empty)
    End Sub
    Public Sub ShowAssumptions(ByVal assumptions As ICollection, ByVal bActiveScenario As Boolean, ByVal scenario As ICVScenario)
        _Assumptions = New ArrayList(assumptions)
        ' Resetting to -1 first makes the next assignment a real change, so SelectedIndexChanged
        ' fires and the grid redraws even when the same entry was already chosen.
        Me.cboScenario.SelectedIndex = -1

        If bActiveScenario Then
            Me.cboScenario.SelectedIndex = 1
        ElseIf scenario Is Nothing Then
            Me.cboScenario.SelectedIndex = 0
        Else
            Me.cboScenario.SelectedItem = scenario.Name
        End If
    End Sub

    Private Sub MyShowAssumptions(ByVal assumptions As ICollection, ByVal scenario As ICVScenario)
        Dim A As ICVAssumption
        Dim Item As ListViewItem

        Dim Scenarios As ICollection

        ' Nothing means every scenario in the analysis.
        If scenario Is Nothing Then
            Scenarios = Me.Analysis.Scenarios
        Else
            Scenarios = New ArrayList(New Object() {scenario})
        End If
        _Assumptions = New ArrayList(assumptions)

        Me.lstData.Columns.Clear()
        Me.lstData.Items.Clear()

        Me.lstData.Columns.Add("Assumption", 200, HorizontalAlignment.Left)
        Me.lstData.Columns.Add("Units", 100, HorizontalAlignment.Left)
        ' The scenario parameter is reused as the loop variable, which works only because
        ' Scenarios was already built from it above.
        For Each scenario In Scenarios
            Me.lstData.Columns.Add(scenario.Name, 150, HorizontalAlignment.Left)
        Next

        For Each A In _Assumptions
            Item = Me.lstData.Items.Add(A.Name)
            Item.Tag = A
            Item.SubItems.Add(A.Units)
            For Each scenario In Scenarios
                Item.SubItems.Add(A.Value(scenario).AsString)
            Next
        Next

    End Sub

    ''' <summary>
    ''' Overwrites one column's header and cells with another scenario's values without rebuilding
    ''' the grid; each row must carry its assumption in Tag, as MyShowAssumptions sets.
    ''' </summary>
    Public Sub ShowScenario(ByVal scenario As ICVScenario, ByVal iColumn As Integer)
        Dim A As ICVAssumption

        Me.lstData.Columns.Item(iColumn).Text = scenario.Name
        Dim I As ListViewItem
        For Each I In Me.lstData.Items
            A = CType(I.Tag, ICVAssumption)
            I.SubItems.Item(iColumn).Text = A.Value(scenario).AsString
        Next
    End Sub
#End Region

    Private Sub _Analysis_ActiveMapChanged(ByVal CurrentMapName As String, ByVal OldMapName As String) Handles _Analysis.ActiveMapChanged
        If Me.cboScenario.SelectedIndex = 1 Then    ' active scenario
            Me.cboScenario.Items.Item(1) = "Active Scenario (" & CurrentMapName & ")"
            ' In active-scenario mode the grid has Assumption, Units and one scenario column, so
            ' index 2 is that scenario column.
            Me.ShowScenario(Me.Analysis.Scenarios(CurrentMapName), 2)
        End If
    End Sub
    Private Sub cboScenario_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboScenario.SelectedIndexChanged
        ' An index of -1 (no selection) also shows all scenarios.
        If Me.cboScenario.SelectedIndex <= 0 Then
            MyShowAssumptions(_Assumptions, Nothing)
        ElseIf Me.cboScenario.SelectedIndex = 1 Then
            MyShowAssumptions(_Assumptions, Me.Analysis.Scenarios(Me.Analysis.ActiveMapName))
        Else
            MyShowAssumptions(_Assumptions, Me.Analysis.Scenarios(CType(Me.cboScenario.SelectedItem, String)))
        End If
    End Sub

    Private Sub btnOrganize_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOrganize.Click
        Dim dlg As OrganizeAssumptions = New OrganizeAssumptions(_Analysis)
        dlg.Assumptions = _Assumptions
        If dlg.ShowDialog(Me) = DialogResult.OK Then
            ' Goes through the one-argument ShowAssumptions, so the current scenario choice is
            ' kept.
            Me.ShowAssumptions(dlg.Assumptions)
        End If
        dlg.Dispose()
    End Sub
End Class
