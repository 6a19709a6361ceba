' Prepares an open analysis for import by CViz Pro in two steps. It first upgrades the analysis
' geodatabase to the current release when the workspace exposes release information, then removes
' the object class extensions from the analysis layers. Each step records a one-line result, and a
' failure in either step sets one shared error flag. A single summary box then shows a heading
' chosen by that flag above both results, parented to the window given to the constructor.
Imports RenmeLix.Analysis
Imports RenmeLix.Utility
Imports RenmeLix.BasicUI

Public Class CVProConverter

    Public Sub PrepForCVPro(ByVal analysis As ICVAnalysis)
        Dim message As String
        ' Without an analysis nothing is changed and no progress bar is shown; the user only gets
        ' an information box.
        If analysis Is Nothing Then
            BasicUI.MessageBox.Show(_appWindow, "You must open a Scenario 360 analysis to convert.", "CViz Pro Validation Failed", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
            Return
        End If
        Dim linkMessage As String = ""
        Dim linkError As Boolean = False
        Dim ws As New AnalysisWorkspace(analysis)
        Dim gdbRelease As ESRI.ArcGIS.Geodatabase.IGeodatabaseRelease2
        ' A workspace that does not expose IGeodatabaseRelease2 skips the upgrade entirely and is
        ' reported as an error.
        gdbRelease = TryCast(ws.AOWorkspace, ESRI.ArcGIS.Geodatabase.IGeodatabaseRelease2)
        If gdbRelease Is Nothing Then
            linkMessage = "Could not access the analysis workspace; check the geodatabase properties for whether it is the latest version."
            linkError = True
        Else
            ' The maximum is the layer count plus one, and this method itself increments once,
            ' after the upgrade step; with 4 layers the range is 0 to 5.
            ProgressBar.ShowProgressBar("Validating for CViz Pro", "Upgrading geodatabase...", 0, analysis.Layers.Count + 1, False)
            If gdbRelease.CurrentRelease Then
                linkMessage = "The analysis workspace is already at the current release level; no action needed."
            Else
                ' Upgrade failures are caught so that the layer cleanup below still runs and its
                ' result is still reported.
                Try
                    If gdbRelease.CanUpgrade Then
                        gdbRelease.Upgrade()
                        linkMessage = "The analysis workspace was at an earlier release level and has been upgraded."
                    Else
                        linkMessage = "The analysis workspace is at an earlier release level but cannot be upgraded here.  Check ArcGIS help for how to upgrade."
                        linkError = True
                    End If
                Catch
                    linkMessage = "There was an error trying to upgrade the analysis workspace.  Close your analysis and check the geodatabase for errors."
                    linkError = True
                End Try
            End If
        End If
        ws.Dispose()
        ws = Nothing
        ProgressBar.Instance.Message = "Checking layers for Scenario 360 settings..."
        ProgressBar.Instance.Increment()
        Dim connectionMessage As String = ""
        Try
            Dim numCleaned As Integer = AnalysisWorkspace.RemoveObjectClassExtensions(analysis, True)
            connectionMessage = "The Scenario 360 settings from " & numCleaned.ToString & " layers have been removed."
        Catch
            connectionMessage = "There was an error removing the Scenario 360 layer settings.  Close your analysis and try again.  If the problem persists, contact RenmeLix support at " & CVResourceLoader.LoadString("str_emailsupport")
            ' Reuses the upgrade flag, so a failure in either step switches the summary to the
            ' error heading.
            linkError = True
        End Try
        ProgressBar.HideProgressBar()
        If linkError Then
            message = "There was an error validating this analysis for CViz Pro."
        Else
            message = "This analysis is ready for import by CViz Pro.  You must save the analysis to save these changes."
        End If
        ' The summary is the heading, a blank line, then one indented dash line per step, with the
        ' upgrade result first.
        message = message & Environment.NewLine & Environment.NewLine
        message = message & "    -" & linkMessage & Environment.NewLine
        message = message & "    -" & connectionMessage & Environment.NewLine
        MessageBox.Show(_appWindow, message, "CViz Pro Validation Complete", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, Nothing, 550, True)
    End Sub

    Public Sub New(ByVal appWindow As IWin32Window)
        _appWindow = appWindow
    End Sub

    Private _appWindow As IWin32Window

End Class
