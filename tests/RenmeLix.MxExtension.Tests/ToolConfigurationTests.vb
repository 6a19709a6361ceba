Imports System.Linq
Imports System.Windows.Forms
Imports RenmeLix.MxExtension

''' <summary>Default Settings… (the tool configuration): a tab for each class of the configuration category.</summary>
Public Class ToolConfigurationTests

    <Fact>
    Public Sub Default_settings_shows_the_environment_and_new_chart_settings_tabs()
        Using host As New HostSession()
            ' setup registers the program's classes (regasm), 004's settings among them
            ArcMap.PartRegistration.Register(GetType(RenmeLix.Analysis.EnvironmentConfigSettings).Assembly)
            Dim cmd As CVConfigurationCmd = host.Command(Of CVConfigurationCmd)()
            Dim tabs As New List(Of String)
            Dim answers As ModalAnswers = ModalAnswers.Run(AddressOf cmd.OnClick,
                Function(f As Form)
                    If TypeOf f Is ConfigSettings Then tabs.AddRange(CType(f.Controls.Find("tabConfiguredForms", True).Single(), TabControl).TabPages.Cast(Of TabPage).Select(Function(p) p.Text & ":" & p.Controls.OfType(Of DataGridView).Single().Rows.Count))
                    Return False
                End Function)
            Assert.True(tabs.SequenceEqual({"New Chart Properties:10", "S360 Environment Settings:6"}), String.Join(Environment.NewLine, answers.Seen.Concat(tabs)))
        End Using
    End Sub
End Class
