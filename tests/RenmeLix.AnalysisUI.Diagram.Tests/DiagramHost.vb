Imports Microsoft.Win32
Imports RenmeLix.Analysis
Imports RenmeLix.AnalysisUI

''' <summary>
''' A small analysis made through 004's own classes in a fresh temp folder (an assumption, two
''' indicators that read it, one that reads the first indicator, and a chart), and the diagram
''' control shown on a form as the diagram window holds it. While a window is open, the user's
''' part is played: the graph editor's licence warning is answered with OK, as the stand-in
''' licenses no feature.
''' </summary>
Friend NotInheritable Class DiagramHost
    Implements IDisposable

    Public ReadOnly Folder As String
    Public ReadOnly Analysis As CVAnalysis
    Public ReadOnly Rate As ICVAssumption
    Public ReadOnly Doubled As ICVIndicator
    Public ReadOnly Tripled As ICVIndicator
    Public ReadOnly Total As ICVIndicator
    Public ReadOnly Chart As ICVChart
    Public Form As Form
    Public Editor As CVGraphEditorControl
    Private Const DataKey As String = "SOFTWARE\RenmeLix"
    Private Const ProductKey As String = RenmeLix.Utility.CVInfo.S360RegProductKey
    Private ReadOnly _OldData, _OldInstall, _OldTemplate As Object
    Private ReadOnly _Closer As New System.Windows.Forms.Timer With {.Interval = 50}

    Public Sub New()
        Folder = Path.Combine(Path.GetTempPath(), "cvdiagram-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Folder)
        ' What the setup program leaves in the registry: the data, install and template folders.
        Using data As RegistryKey = Registry.LocalMachine.CreateSubKey(DataKey)
            _OldData = data.GetValue("dataDir")
            data.SetValue("dataDir", Folder)
        End Using
        Using product As RegistryKey = Registry.LocalMachine.CreateSubKey(ProductKey)
            _OldInstall = product.GetValue("installDir")
            _OldTemplate = product.GetValue("TemplateDir")
            product.SetValue("installDir", Folder)
            product.SetValue("TemplateDir", Folder)
        End Using
        Analysis = New CVAnalysis(Nothing, Nothing)
        Analysis.LoadAnalysis(Nothing, Folder, "Town", "Planner", "A test analysis")
        ' The diagram reads no values, and computing them would ask for the host program's window.
        Analysis.ComputationsSuspended = True
        Dim base As ICVScenario = Analysis.Scenarios.NewScenarioWrapper("Base", "Today")
        Rate = Analysis.Assumptions.NewAssumption("Rate", ecv_RangeType.Continuous)
        Rate.SetValue(base, New CVValue(2.0))
        Doubled = Analysis.Indicators.NewIndicator("Doubled", "", "", "", "[Assumption:Rate] * 2")
        Tripled = Analysis.Indicators.NewIndicator("Tripled", "", "", "", "[Assumption:Rate] * 3")
        Total = Analysis.Indicators.NewIndicator("Total", "", "", "", "[Indicator:Doubled] + 1")
        Chart = Analysis.Charts.NewChart("Rates", ecv_ChartType.Bar)
        AddHandler _Closer.Tick, AddressOf AnswerWarnings
        _Closer.Start()
    End Sub

    ''' <summary>Shows the diagram control for the analysis on a form and waits until it is drawn.</summary>
    Public Function ShowEditor() As CVGraphEditorControl
        Form = New Form With {.Width = 700, .Height = 500}
        Editor = New CVGraphEditorControl With {.Dock = DockStyle.Fill}
        Editor.Analysis = Analysis
        Form.Controls.Add(Editor)
        Form.Show()
        Application.DoEvents()
        Return Editor
    End Function

    ''' <summary>Names of the components the diagram shows as nodes.</summary>
    Public Function NodeNames() As String()
        Return Editor.Nodes.Cast(Of TomSawyer.TSNode)().Select(Function(n) CType(n.userObject, CVNodeInfo).Key.Name).OrderBy(Function(s) s).ToArray()
    End Function

    ''' <summary>"From->To" for each edge drawn between component nodes.</summary>
    Public Function EdgeNames() As String()
        Dim edges As New List(Of String)
        For Each n As TomSawyer.TSNode In Editor.Nodes
            For Each e As TomSawyer.TSEdge In CType(n.userObject, CVNodeInfo).OutEdges
                edges.Add(CType(CType(e.sourceNode, TomSawyer.TSNode).userObject, CVNodeInfo).Key.Name & "->" & CType(CType(e.targetNode, TomSawyer.TSNode).userObject, CVNodeInfo).Key.Name)
            Next
        Next
        edges.Sort()
        Return edges.ToArray()
    End Function

    Private Sub AnswerWarnings(ByVal sender As Object, ByVal e As EventArgs)
        For Each f As RenmeLix.BasicUI.MessageBox In Application.OpenForms.OfType(Of RenmeLix.BasicUI.MessageBox)().ToArray()
            If f.Visible AndAlso f.Text = "License Error" Then f.DialogResult = DialogResult.OK
        Next
    End Sub

    ''' <summary>
    ''' Plays the user's part in a modal window: once a visible form of the type is open, act runs
    ''' on it from inside its own message loop.
    ''' </summary>
    Public Shared Sub WhenShown(Of T As Form)(ByVal act As Action(Of T))
        Dim timer As New System.Windows.Forms.Timer With {.Interval = 50}
        Dim giveUp As DateTime = DateTime.Now.AddSeconds(10)
        AddHandler timer.Tick, Sub(s, e)
                                   Dim f As T = Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(x) x.Visible)
                                   If f Is Nothing AndAlso DateTime.Now < giveUp Then Return
                                   timer.Stop()
                                   timer.Dispose()
                                   If f IsNot Nothing Then act(f)
                               End Sub
        timer.Start()
    End Sub

    Public Shared Function Find(Of C As Control)(ByVal parent As Control, ByVal name As String) As C
        Return CType(parent.Controls.Find(name, True).Single(), C)
    End Function

    Private Shared Sub Restore(ByVal key As RegistryKey, ByVal name As String, ByVal value As Object)
        If value Is Nothing Then
            key.DeleteValue(name, False)
        Else
            key.SetValue(name, value)
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _Closer.Dispose()
        If Form IsNot Nothing Then Form.Dispose()
        Analysis.Dispose()
        Using data As RegistryKey = Registry.LocalMachine.CreateSubKey(DataKey)
            Restore(data, "dataDir", _OldData)
        End Using
        Using product As RegistryKey = Registry.LocalMachine.CreateSubKey(ProductKey)
            Restore(product, "installDir", _OldInstall)
            Restore(product, "TemplateDir", _OldTemplate)
        End Using
        Try
            Directory.Delete(Folder, True)
        Catch ex As IOException
        End Try
    End Sub
End Class
