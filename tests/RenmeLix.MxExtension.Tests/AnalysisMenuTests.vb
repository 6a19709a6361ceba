' Tests that drive the Analysis and Tools menu commands inside a `HostSession`, and check the
' windows those commands open. `ModalAnswers.Run` starts a WinForms timer and then runs a command.
' While the command's modal windows pump messages, the timer records each top modal window, offers
' it to the test's answer, and closes any window the answer did not take. The tests then check the
' recorded texts or the analysis state, and they put the recorded list in the failure message.
Imports System.Linq
Imports System.Windows.Forms
Imports RenmeLix.Analysis
Imports RenmeLix.MxExtension

''' <summary>
''' Answers the modal windows a command opens as a user would: each one is noted (its type and the
''' texts of its controls), handed to the test's own answer if it gives one, and else closed.
''' </summary>
Friend NotInheritable Class ModalAnswers
    ''' <summary>
    ''' One entry per modal window, in the order the windows were first seen, as "TypeName:
    ''' text|child|child…".
    ''' </summary>
    Public ReadOnly Seen As New List(Of String)

    ''' <summary>
    ''' The timer ticks only while a message loop runs, so windows are handled during the modal
    ''' loops that `action` enters. Disposing the timer when `action` returns stops any later ticks.
    ''' </summary>
    Public Shared Function Run(ByVal action As Action, Optional ByVal answer As Func(Of Form, Boolean) = Nothing) As ModalAnswers
        ' Holds the record that this call returns.
        Dim result As New ModalAnswers
        ' Makes sure each window is recorded once and offered to `answer` once, even though it
        ' stays on top for several ticks.
        Dim handled As New HashSet(Of Form)
        ' A window an answer took is left to it: the steps it posts may come after the next tick.
        Dim taken As New HashSet(Of Form)
        ' A WinForms `Timer` raises `Tick` on the UI thread, so forms can be read and closed
        ' directly.
        Using closer As New Timer With {.Interval = 150}
            AddHandler closer.Tick,
                Sub()
                    ' Only the top modal window is answered: the ones below wait for it.
                    Dim f As Form = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(o) o.Modal AndAlso o.Visible)
                    ' No modal window is up on this tick, so there is nothing to do.
                    If f Is Nothing Then Return
                    If handled.Add(f) Then
                        ' The texts are captured before any answer changes the controls.
                        result.Seen.Add(f.GetType().Name & ": " & TextsOf(f))
                        ' An answer returns True when it has dealt with the window itself, for
                        ' example by pressing a button. A window it returns False for is closed.
                        If answer IsNot Nothing AndAlso answer(f) Then taken.Add(f)
                    End If
                    ' Runs on every tick, so a window that is slow to close is asked again until
                    ' it is gone.
                    If Not taken.Contains(f) Then f.Close()
                End Sub
            closer.Start()
            action()
        End Using
        Return result
    End Function

    ''' <summary>
    ''' Walks the control tree depth first and joins the texts with "|". For example, a form "About"
    ''' with a label "v1" and a button "OK" gives "About|v1|OK".
    ''' </summary>
    Private Shared Function TextsOf(ByVal c As Control) As String
        Dim s As String = c.Text
        For Each child As Control In c.Controls
            s &= "|" & TextsOf(child)
        Next
        Return s
    End Function

    ''' <summary>
    ''' The prefix includes ": ", so "About" does not match a window of type "AboutCV". With the
    ''' default empty `text`, `Contains` is always true and only the type is checked.
    ''' </summary>
    Public Function Has(ByVal typeName As String, Optional ByVal text As String = "") As Boolean
        Return Seen.Any(Function(s) s.StartsWith(typeName & ": ") AndAlso s.Contains(text))
    End Function
End Class

''' <summary>The Analysis menu's commands on the analysis the extension has open.</summary>
Public Class AnalysisMenuTests

    ''' <summary>
    ''' Creates a blank analysis named "Plan" in the session folder with the scenario "Base",
    ''' without saving it.
    ''' </summary>
    Private Shared Function NewPlan(ByVal host As HostSession) As ICVAnalysis
        Return host.Extension.NewAnalysis(ecv_NewAnalysisMethod.NewBlank, Path.Combine(host.Folder, "Plan"), "Plan", "A test plan", "Base", "", True, Nothing, "", ecv_SaveAnalysis.NoAction)
    End Function

    <Fact>
    Public Sub Analysis_summary_shows_the_active_analysis()
        Using host As New HostSession()
            NewPlan(host)
            Dim cmd As CVAnalysisSummaryCmd = host.Command(Of CVAnalysisSummaryCmd)()
            ' No answer is given, so the summary window is recorded and then closed.
            Dim answers As ModalAnswers = ModalAnswers.Run(AddressOf cmd.OnClick)
            ' The type must match, and the window or one of its controls must show the analysis
            ' name.
            Assert.True(answers.Has("AnalysisSummary", "Plan"), String.Join(Environment.NewLine, answers.Seen))
        End Using
    End Sub

    <Fact>
    Public Sub Analysis_log_and_sticky_notes_open_and_close_their_windows()
        Using host As New HostSession()
            NewPlan(host)
            Dim fm As ICVFormsManager = host.Extension.FormsManager
            Dim log As CVAnalysisLogCmd = host.Command(Of CVAnalysisLogCmd)()
            ' This command toggles its window: the first click shows it and the second hides it.
            log.OnClick()
            Assert.True(fm.IsFormVisible(ecv_Form.AnalysisLog))
            log.OnClick()
            Assert.False(fm.IsFormVisible(ecv_Form.AnalysisLog))

            Dim notes As CVStickyNotesCmd = host.Command(Of CVStickyNotesCmd)()
            notes.OnClick()
            Assert.True(fm.IsFormVisible(ecv_Form.StickyNotes))
            notes.OnClick()
            Assert.False(fm.IsFormVisible(ecv_Form.StickyNotes))
        End Using
    End Sub

    <Fact>
    Public Sub Analysis_log_first_shown_after_an_analysis_opened_lists_its_events()
        Using host As New HostSession()
            ' The analysis is saved so that it can be opened again from its folder, which gives a
            ' fresh instance.
            NewPlan(host).Save(True)
            Dim plan As ICVAnalysis = host.Extension.OpenAnalysis(Path.Combine(host.Folder, "Plan"))
            ' The log window, never shown yet, shown from its command: the host stays up and it lists the log's events.
            host.Command(Of CVAnalysisLogCmd)().OnClick()
            ' Showing the log for the first time must leave the reopened analysis active.
            Assert.Same(plan, host.Extension.ActiveAnalysis)
            ' The dockable form's `UserData` holds the log control, and its grid is looked up by
            ' name.
            Dim grid As DataGridView = CType(DataViewPresentTests.FindControl(CType(host.Extension.FormsManager.GetDockableForm(ecv_Form.AnalysisLog).UserData, Control), "dgvLog"), DataGridView)
            ' Compares the event messages in order against the grid's message column, one row per
            ' event.
            Assert.Equal(plan.EventLog.Select(Function(e) e.Message), grid.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells("colMessage").Value)))
        End Using
    End Sub

    <Fact>
    Public Sub Validate_reports_the_analysis_ready_for_import()
        Using host As New HostSession()
            NewPlan(host)
            Dim cmd As CVValidateForProCmd = host.Command(Of CVValidateForProCmd)()
            Dim answers As ModalAnswers = ModalAnswers.Run(AddressOf cmd.OnClick)
            ' The validation result comes up as a modal message, and its text is what is matched
            ' here.
            Assert.True(answers.Seen.Any(Function(s) s.Contains("ready for import")), String.Join(Environment.NewLine, answers.Seen))
        End Using
    End Sub

    <Fact>
    Public Sub Improve_performance_says_when_there_is_nothing_to_index()
        Using host As New HostSession()
            NewPlan(host)
            Dim cmd As CVImprovePerformanceCmd = host.Command(Of CVImprovePerformanceCmd)()
            Dim answers As ModalAnswers = ModalAnswers.Run(AddressOf cmd.OnClick)
            Assert.True(answers.Seen.Any(Function(s) s.Contains("no attribute indexes")), String.Join(Environment.NewLine, answers.Seen))
        End Using
    End Sub

    <Fact>
    Public Sub Load_template_loads_a_super_template_into_an_empty_analysis()
        Using host As New HostSession()
            ' The template's source analysis, holding one assumption that the template must carry
            ' over.
            Dim source As ICVAnalysis = host.Extension.NewAnalysis(ecv_NewAnalysisMethod.NewBlank, Path.Combine(host.Folder, "Growth"), "Growth", "", "Base", "", True, Nothing, "", ecv_SaveAnalysis.NoAction)
            source.Assumptions.NewAssumption("Growth Rate", ecv_RangeType.Continuous, False, "Economy", "Yearly growth", "%")
            Dim sFile As String = Path.Combine(host.Folder, "town." & RenmeLix.TemplateUtil.SuperTemplate.Extension)
            ' Writes the super template file that the load dialog will be pointed to.
            Assert.True(New RenmeLix.TemplateUtil.SuperTemplate(sFile).SaveTemplate(source, "Town", ""))

            Dim target As ICVAnalysis = NewPlan(host)
            Dim cmd As CVLoadTemplateCmd = host.Command(Of CVLoadTemplateCmd)()
            Dim answers As ModalAnswers = ModalAnswers.Run(AddressOf cmd.OnClick,
                Function(f As Form)
                    ' The file dialog: the super template type picked, the file's name typed in and Open pressed.
                    If f.Text <> "Select Template to Load" Then Return False
                    ' Exact type comparisons leave out controls derived from `ComboBox`. The
                    ' drop-down-list box is the file type chooser.
                    Dim types As ComboBox = f.Controls.OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDownList AndAlso c.GetType() Is GetType(ComboBox))
                    types.SelectedIndex = types.FindString(RenmeLix.TemplateUtil.SuperTemplate.DisplayName)
                    ' The editable combo box is the file name field.
                    f.Controls.OfType(Of ComboBox).First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown AndAlso c.GetType() Is GetType(ComboBox)).Text = sFile
                    f.Controls.OfType(Of Button).First(Function(b) b.Text = "Open").PerformClick()
                    ' True keeps the timer from closing the dialog while the Open click is still
                    ' being processed.
                    Return True
                End Function)
            ' The assumption in the target shows that the template's contents were loaded.
            Assert.True(target.Assumptions.Contains("Growth Rate"), String.Join(Environment.NewLine, answers.Seen))
        End Using
    End Sub
End Class

''' <summary>The Tools menu and the main menu's windows.</summary>
Public Class ToolsMenuTests

    <Fact>
    Public Sub The_tools_menu_is_built_from_the_decision_tool_folder()
        ' The install folder's DecisionTools folder holds no tool: the menu keeps its own two items.
        Using host As New HostSession()
            ' Looks up the menu definition by its ProgId and builds its items into a plain
            ' `ToolStrip` so their captions can be read.
            Dim bar As ArcMap.BarItem = CType(host.App.Bars.Find(CVToolsMenu.ProgId, False, False), ArcMap.BarItem)
            Dim strip As New ToolStrip
            host.App.Bars.AddItems(bar.Definition, strip.Items, False, 0)
            ' Separators are skipped, so only command captions are compared.
            Dim captions As List(Of String) = strip.Items.Cast(Of ToolStripItem).Where(Function(i) Not TypeOf i Is ToolStripSeparator).Select(Function(i) i.Text).ToList()
            ' Exactly these two captions must appear, in this order.
            Assert.Equal({New CVToolLicensesCmd().Caption, New CVToolsToolbarCmd().Caption}, captions)
        End Using
    End Sub

    <Fact>
    Public Sub Tool_configuration_opens_the_settings_grid()
        Using host As New HostSession()
            Dim cmd As CVConfigurationCmd = host.Command(Of CVConfigurationCmd)()
            Dim answers As ModalAnswers = ModalAnswers.Run(AddressOf cmd.OnClick)
            Assert.True(answers.Has("ConfigSettings"), String.Join(Environment.NewLine, answers.Seen))
        End Using
    End Sub

    <Fact>
    Public Sub Tool_licences_shows_the_licence_the_server_refuses()
        ' A network licence at the licence server stand-in of this machine, which refuses it.
        Using licence As New RefusedLicence(), host As New HostSession()
            Dim cmd As CVToolLicensesCmd = host.Command(Of CVToolLicensesCmd)()
            Dim answers As ModalAnswers = ModalAnswers.Run(AddressOf cmd.OnClick)
            Assert.True(answers.Has("ToolLicense"), String.Join(Environment.NewLine, answers.Seen))
        End Using
    End Sub

    <Fact>
    Public Sub About_shows_the_about_box()
        Using host As New HostSession()
            Dim cmd As CVAboutCmd = host.Command(Of CVAboutCmd)()
            Dim answers As ModalAnswers = ModalAnswers.Run(AddressOf cmd.OnClick)
            Assert.True(answers.Has("AboutCV"), String.Join(Environment.NewLine, answers.Seen))
        End Using
    End Sub
End Class
