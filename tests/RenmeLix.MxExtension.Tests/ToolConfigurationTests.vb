Imports System.Linq
Imports System.Windows.Forms
Imports RenmeLix.MxExtension
Imports RenmeLix.Utility

''' <summary>
''' Default Settings… (the tool configuration) clicked as a user with the product licence clicks it: each tab's rows
''' as property label and current value. A change (tab, property label, new value) is put in the row's New Value
''' cell and the dialog closed with OK; the extension saves it in the user's application data when ArcMap closes.
''' </summary>
Friend NotInheritable Class ToolConfiguration
    Public Shared Function Open(ByVal host As HostSession, Optional ByVal change As String() = Nothing) As Dictionary(Of String, Dictionary(Of String, String))
        Dim tabs As New Dictionary(Of String, Dictionary(Of String, String))
        Dim cmd As CVConfigurationCmd = host.Command(Of CVConfigurationCmd)()
        Dim answers As ModalAnswers = ModalAnswers.Run(AddressOf cmd.OnClick,
            Function(f As Form)
                If Not TypeOf f Is ConfigSettings Then Return False
                For Each page As TabPage In CType(f.Controls.Find("tabConfiguredForms", True).Single(), TabControl).TabPages
                    Dim rows As List(Of DataGridViewRow) = page.Controls.OfType(Of DataGridView).Single().Rows.Cast(Of DataGridViewRow).ToList()
                    tabs(page.Text) = rows.ToDictionary(Function(r) CStr(r.Cells(0).Value), Function(r) Convert.ToString(r.Cells(1).Value))
                    If change IsNot Nothing AndAlso page.Text = change(0) Then rows.Single(Function(r) CStr(r.Cells(0).Value) = change(1)).Cells(2).Value = change(2)
                Next
                If change Is Nothing Then Return False
                CType(f.Controls.Find("btnOK", True).Single(), Button).PerformClick()
                Return True
            End Function)
        Assert.True(answers.Seen.Count = 1 AndAlso answers.Seen(0).StartsWith("ConfigSettings: "), String.Join(Environment.NewLine, answers.Seen))
        Return tabs
    End Function

    ''' <summary>
    ''' The tabs as the next ArcMap shows them, from the defaults read at its start; the saved file is removed after.
    ''' A start of its own (an application domain): only the assemblies it loads are there, not the tools this one loaded.
    ''' </summary>
    Public Shared Function InNextSession() As Dictionary(Of String, Dictionary(Of String, String))
        Dim tests As String = GetType(NextSession).Assembly.Location
        Dim domain As AppDomain = AppDomain.CreateDomain("next ArcMap", Nothing, New AppDomainSetup With {.ApplicationBase = Path.GetDirectoryName(tests), .ConfigurationFile = tests & ".config"})
        Try
            Return CType(domain.CreateInstanceAndUnwrap(GetType(NextSession).Assembly.FullName, GetType(NextSession).FullName), NextSession).Tabs()
        Finally
            AppDomain.Unload(domain)
            RemoveSaved()
        End Try
    End Function

    Private NotInheritable Class NextSession
        Inherits MarshalByRefObject

        Public Function Tabs() As Dictionary(Of String, Dictionary(Of String, String))
            Using host As New HostSession()
                Return Open(host)
            End Using
        End Function
    End Class

    ''' <summary>Removes the defaults a closing host saved in the user's application data: the next host starts from the shipped ones.</summary>
    Public Shared Sub RemoveSaved()
        File.Delete(Path.Combine(CVInfo.ApplicationDataFolder, CVResourceLoader.LoadString("str_configxmlfilename")))
    End Sub
End Class

Public Class ToolConfigurationTests

    <Fact>
    Public Sub Default_settings_shows_the_environment_and_new_chart_settings_tabs()
        Using host As New HostSession()
            Dim tabs As Dictionary(Of String, Dictionary(Of String, String)) = ToolConfiguration.Open(host)
            Assert.Equal({"New Chart Properties", "S360 Environment Settings"}, tabs.Keys.ToArray())
            Assert.Equal("200", tabs("S360 Environment Settings")("Analysis Events - Maximum number of events to store for immediate retrieval"))
        End Using
    End Sub
End Class
