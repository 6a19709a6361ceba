' Plays the TimeScope animation for the analysis's active scenario in a dialog and tracks progress
' as a year counter and progress bar. The constructor takes the TimeScope settings and active
' scenario from the analysis, creates an animation player, and subscribes to its frame and state
' events and to the analysis's component-change event. On load the form sets the year range and
' checks whether the scenario's assumption value falls short of the end date of any symbolized
' layer, showing a warning and an update button if so. Play enables only the scenario's tracks,
' sets one frame per year and starts background playback, and each AfterFrame event advances the
' shown year by one. Closing stops playback and detaches the analysis handler.
Imports ESRI.ArcGIS.Animation
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.SystemUI

Public Class AnimationPlayerForm
    Private Const STD_CLOSE_TOP As Integer = 149 - 58
    Private Const STD_HELP_TOP As Integer = 146 - 58 'help icon is a small bitmap
    Private Const STD_HEIGHT As Integer = 150
    Private Const WARNING_CLOSE_TOP As Integer = 208 - 58
    Private Const WARNING_HEIGHT As Integer = 261 - 58
    ''' <summary>
    ''' Scenario captured at construction; CheckAssumptionValue and btnUpdate read and write the
    ''' assumption against it, while PlayAnimation looks up the active scenario again on every play.
    ''' </summary>
    Private _activeScenario As RenmeLix.Analysis.ICVScenario
    Private _analysis As RenmeLix.Analysis.ICVAnalysis
    ''' <summary>
    ''' Year shown by the label and progress bar; AfterFrame moves it, clamped to the bar's Maximum.
    ''' </summary>
    Private _currentDate As Integer
    Private _endDate As Integer
    Private _player As ESRI.ArcGIS.Animation.IAGAnimationPlayer
    Private _playerEvents As ESRI.ArcGIS.Animation.IAnimationEvents_Event
    Private _startDate As Integer
    ''' <summary>
    ''' Settings object owned by the decision tool; it supplies the year range, layers, assumption
    ''' and track names used throughout the form.
    ''' </summary>
    Private _timeScopeAnalysis As RenmeLix.TimeScope.TimeScopeSettings

    Friend Sub New(ByVal analysis As RenmeLix.Analysis.ICVAnalysis)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
        _analysis = analysis
        ' Requires the analysis to hold a TimeScopeDecisionTool under ToolName;
        ' TimeScopeAnimationPlayerCmd checks for it before building this form.
        _timeScopeAnalysis = CType(analysis.Tools(TimeScopeDecisionTool.ToolName), TimeScopeDecisionTool).Settings
        _activeScenario = analysis.Scenarios(analysis.ActiveMapName)
        _player = New AGAnimationUtilsClass
        _playerEvents = CType(_player, IAnimationEvents_Event)
        AddHandler _playerEvents.AfterFrame, AddressOf _playerEvents_AfterFrame
        AddHandler _playerEvents.StateChanged, AddressOf _playerEvents_StateChanged
        ' Lets the year range follow assumption edits; FormClosed removes this handler because the
        ' analysis outlives the form.
        AddHandler _analysis.ComponentChanged, AddressOf _analysis_ComponentChanged
    End Sub

#Region "Private Methods"
    ''' <summary>
    ''' Shows the warning only if the assumption is below the slider maximum and below the EndDate
    ''' of at least one layer with CreateSymbology set. Example: assumption 2030, maximum 2050, a
    ''' symbolized layer ending 2040 gives the warning; an assumption equal to the maximum skips the
    ''' layer check.
    ''' </summary>
    Private Sub CheckAssumptionValue()
        Dim TimeScopeAssumptionValue As Double = 0.0
        Dim maxSliderValue As Double = 0.0
        Dim bSetDateRangeFromFutureYear As Boolean = False

        TimeScopeAssumptionValue = _timeScopeAnalysis.Assumption.GetValue(_activeScenario).AsNumber
        maxSliderValue = CType(_timeScopeAnalysis.Assumption.Range, RenmeLix.Analysis.ICVContinuousRange).Maximum

        If TimeScopeAssumptionValue < maxSliderValue Then
            For Each layer As TimeScopeLayer In _timeScopeAnalysis.Layers
                If layer.CreateSymbology Then
                    If TimeScopeAssumptionValue < layer.EndDate Then
                        bSetDateRangeFromFutureYear = True
                        Exit For
                    End If
                End If
            Next
        End If

        ' The warning branch only makes the three controls visible and keeps the designed size;
        ' ShowNormalState also moves Help and Close up and shrinks the form.
        If bSetDateRangeFromFutureYear Then
            picWarning.Visible = True
            txtWarning.Visible = True
            btnUpdate.Visible = True
        Else
            ShowNormalState()
        End If
        Me.Text = "TimeScope Animator"
    End Sub

    ''' <summary>
    ''' Returns the Animation extension and also makes sure the Track Manager 
    ''' form is initialized.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function FindAnimationExtension() As ESRI.ArcGIS.Animation.IAnimationExtension
        Dim uid As ESRI.ArcGIS.esriSystem.UID
        Dim animationExtension As ESRI.ArcGIS.Animation.IAnimationExtension

        uid = New ESRI.ArcGIS.esriSystem.UID
        ' UID.Value takes a ProgID string here, which FindExtensionByCLSID resolves like a GUID.
        uid.Value = "esriAnimation.AnimationExtension"
        animationExtension = CType(CType(_analysis.Application.Application, ESRI.ArcGIS.Framework.IApplication).FindExtensionByCLSID(uid), ESRI.ArcGIS.Animation.IAnimationExtension)

        Return animationExtension
    End Function

    Private Sub PauseAnimation()
        _player.PauseAnimation()
    End Sub

    Private Sub PlayAnimation()
        Dim agAnimationTracks As IAGAnimationTracks = Nothing
        Dim agEnvironment As IAGAnimationEnvironment = Nothing
        Dim animationExtension As IAnimationExtension = Nothing
        Dim scenario As RenmeLix.Analysis.ICVScenario = Nothing
        Dim track As ESRI.ArcGIS.Animation.IAGAnimationTrack = Nothing
        Dim app As ESRI.ArcGIS.Framework.IApplication = Nothing
        Dim index As Integer = 0
        Dim layerTrackNames As System.Collections.Generic.List(Of String) = Nothing

        app = CType(_analysis.Application.Application, ESRI.ArcGIS.Framework.IApplication)
        ' Tracks belong to scenarios, so on a non-scenario map Play returns without a message.
        If _analysis.ActiveMapIsScenario = False Then
            Exit Sub
        Else
            scenario = _analysis.Scenarios(_analysis.ActiveMapName)
        End If

        layerTrackNames = _timeScopeAnalysis.GetAnimationTrackNames(scenario)

        animationExtension = FindAnimationExtension()
        agAnimationTracks = animationExtension.AnimationTracks

        'make sure the tracks we want to use are enabled. Disable all others.
        index = 0
        ' Every track is disabled first so that only the scenario's tracks, enabled below, take
        ' part in playback.
        While index < agAnimationTracks.AGTracks.Count
            track = agAnimationTracks.AGTracks.get_Element(index)
            track.IsEnabled = False
            index = index + 1
        End While

        'enabling tracks by name doesn't enable them.
        For Each layerTrackName As String In layerTrackNames
            ' FindTrack returns the match through its second argument.
            agAnimationTracks.FindTrack(layerTrackName, track)
            If track IsNot Nothing Then
                track.IsEnabled = True
            End If
        Next

        agEnvironment = animationExtension.AnimationEnvironment
        ' The range is inclusive, one frame per year: MinYear 2010 and MaxYear 2025 give 16
        ' frames, and because AfterFrame adds one year per frame the counter ends on 2025.
        agEnvironment.NumberofFrames = _timeScopeAnalysis.MaxYear() - _timeScopeAnalysis.MinYear + 1

        ' Resets the labels and bar to the start year so that a replay starts at MinYear.
        SetupProgressFeedback()

        ' Play this each time
        agEnvironment.PlayType = ESRI.ArcGIS.Animation.esriAnimationPlayType.esriAnimationPlayTypeDuration
        agEnvironment.IsIntervalPlay = False
        ' Background mode lets the dialog stay responsive and keep receiving AfterFrame and
        ' StateChanged events during playback.
        agEnvironment.PlayMode = ESRI.ArcGIS.Animation.esriAnimationPlayMode.esriAnimationPlayModeBackground
        agEnvironment.RestoreState = True

        ' The status bar is passed to the player for its own progress display.
        _player.PlayAnimation(agAnimationTracks, agEnvironment, app.StatusBar)
    End Sub

    ''' <summary>
    ''' Runs on Load, before every play and when the assumption changes. Value is set last so that
    ''' it lies inside the new Minimum and Maximum, which the ProgressBar requires.
    ''' </summary>
    Private Sub SetupProgressFeedback()
        _startDate = _timeScopeAnalysis.MinYear
        _currentDate = _startDate
        lblStartDate.Text = _currentDate.ToString
        lblCurrentDate.Text = lblStartDate.Text

        _endDate = _timeScopeAnalysis.MaxYear
        lblEndDate.Text = _endDate.ToString

        progressBarDate.Minimum = _startDate
        progressBarDate.Maximum = _endDate
        progressBarDate.Value = _currentDate
    End Sub

    ''' <summary>
    ''' Also runs from FormClosed. The display jumps to the end year wherever playback stopped.
    ''' </summary>
    Private Sub StopAnimation()
        _player.StopAnimation()
        ' Set the current date to the end
        lblCurrentDate.Text = progressBarDate.Maximum.ToString
        progressBarDate.Value = progressBarDate.Maximum
    End Sub

#End Region

#Region "Event Handlers"

    Private Sub btnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClose.Click
        Me.Close()
    End Sub

    Private Sub btnPlay_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPlay.Click
        PlayAnimation()
    End Sub

    Private Sub btnStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStop.Click
        StopAnimation()
    End Sub

    Private Sub btnPause_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPause.Click
        PauseAnimation()
    End Sub

    Private Sub btnUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdate.Click
        Dim slidersMaxValue As Double = 0.0

        slidersMaxValue = CType(_timeScopeAnalysis.Assumption.Range, RenmeLix.Analysis.ICVContinuousRange).Maximum
        ' Raising the assumption to the slider maximum passes the first test in
        ' CheckAssumptionValue, so the warning condition is cleared for this scenario.
        _timeScopeAnalysis.Assumption.SetValue(_activeScenario, New RenmeLix.Analysis.CVValue(slidersMaxValue))

        ' Tells the analysis that the assumption changed for the active scenario before the
        ' warning is hidden.
        _analysis.AssumptionChanged(_timeScopeAnalysis.Assumption, _activeScenario)
        ShowNormalState()
    End Sub

    Private Sub ShowNormalState()
        picWarning.Visible = False
        txtWarning.Visible = False
        btnUpdate.Visible = False
        btnHelp.Top = STD_HELP_TOP
        btnClose.Top = STD_CLOSE_TOP
        Me.Height = STD_HEIGHT
    End Sub

    Private Sub AnimationPlayerForm_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        StopAnimation()
        RemoveHandler _analysis.ComponentChanged, AddressOf _analysis_ComponentChanged
    End Sub

    Private Sub AnimationPlayerForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The year range is set before the assumption check so that the labels are filled even
        ' when the warning is shown.
        SetupProgressFeedback()
        CheckAssumptionValue()
    End Sub

#End Region

    Private Sub _playerEvents_AfterFrame(ByVal relativeTime As Double)
        ' A relative time of 0 marks the first frame of a run, so the counter restarts at the
        ' start year. Every later frame adds one year (2010, 2011 and so on).
        If relativeTime = 0 Then
            _currentDate = _startDate
        Else
            _currentDate += 1
        End If

        ' Don't let them go too far
        If _currentDate > CInt(progressBarDate.Maximum) Then _currentDate = CInt(progressBarDate.Maximum)

        progressBarDate.Value = _currentDate
        lblCurrentDate.Text = _currentDate.ToString()
    End Sub

    ''' <summary>
    ''' Paused leaves Play disabled and Pause enabled, as Playing does. Only Stopped re-enables
    ''' Play.
    ''' </summary>
    Private Sub _playerEvents_StateChanged(ByVal newState As ESRI.ArcGIS.Animation.esriAnimationState)
        Select Case newState
            Case esriAnimationState.esriAnimationStatePlaying
                btnPlay.Enabled = False
                btnPause.Enabled = True
                btnStop.Enabled = True
            Case esriAnimationState.esriAnimationStatePaused
                btnPlay.Enabled = False
                btnPause.Enabled = True
                btnStop.Enabled = True
            Case esriAnimationState.esriAnimationStateStopped
                btnPlay.Enabled = True
                btnPause.Enabled = False
                btnStop.Enabled = False
        End Select
    End Sub

    ''' <summary>
    ''' Handle the event so that we can reset min, max, etc.
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub _analysis_ComponentChanged(ByVal sender As Object, ByVal e As RenmeLix.Analysis.ComponentEventArgs)
        ' Uses a reference comparison, so only events for this exact assumption object reset the
        ' range.
        If (e.Component Is _timeScopeAnalysis.Assumption) Then
            SetupProgressFeedback()
        End If
    End Sub


    Private Sub btnHelp_Click(sender As Object, e As EventArgs) Handles btnHelp.Click
        RenmeLix.Utility.CVHtmlHelper.DisplayTopic("TimeScope\TimeScope_symbology_and_animation\TimeScope_Animation.htm")
    End Sub
End Class
