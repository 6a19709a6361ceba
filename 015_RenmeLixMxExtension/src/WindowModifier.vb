' Switches the ArcMap session into and out of a display mode by hiding the application's own
' forms, ArcMap table and dockable windows, and toolbars. Each enter call records what was visible
' so that the matching exit call can bring it back. The records live in shared static state:
' _currentWindowStates for forms, storedPlacement for the main window, allOpenTables and the
' reopen flags for ArcMap windows, and the toolbar tables in ToolbarModifier. Most methods read
' GUIHelper.DisplayMode to choose a direction, so that flag must already hold the target mode when
' they are called, while SetVisibleWindows takes the mode as an argument. An exit call made before
' its enter call finds nothing recorded to restore.
Imports System.Runtime.InteropServices
Imports RenmeLix.Analysis
Imports RenmeLix.AnalysisUI

Public Class WindowModifier
    ''' <summary>
    ''' Runs in both directions. Every visible form is hidden on each call, but an entry is written
    ''' to _currentWindowStates only when displayMode is True, keyed by the form's Name. The stored
    ''' value is the analysis extended property "CurrentState_" plus that name, and only the keys
    ''' are used later to choose which forms to reopen.
    ''' </summary>
    Public Shared Sub SetVisibleWindows(ByVal extension As ICVApplication, ByVal displayMode As Boolean)
        ' Created on first use because the table is shared, so an exit call still has a table to
        ' enumerate.
        If _currentWindowStates Is Nothing Then
            _currentWindowStates = New Hashtable
        End If

        ' Walks every ecv_Form value; a value with no Case here is left as it is.
        For Each formID As ecv_Form In [Enum].GetValues(GetType(ecv_Form))
            Select Case formID
                Case ecv_Form.Indicators
                    If CVFormsManager.Instance.IsFormVisible(formID) Then
                        Dim form As System.Windows.Forms.Form = CVFormsManager.Instance.GetForm(formID)
                        If displayMode Then
                            _currentWindowStates(form.Name) = extension.ActiveAnalysis.GetExtendedProperties("CurrentState_" + form.Name)
                        End If
                        CVFormsManager.Instance.HideForm(ecv_Form.Indicators)
                    End If
                Case ecv_Form.AlertsGrid
                    If CVFormsManager.Instance.IsFormVisible(formID) Then
                        Dim form As System.Windows.Forms.Form = CVFormsManager.Instance.GetForm(formID)
                        If displayMode Then
                            _currentWindowStates(form.Name) = extension.ActiveAnalysis.GetExtendedProperties("CurrentState_" + form.Name)
                        End If
                        CVFormsManager.Instance.HideForm(ecv_Form.AlertsGrid)
                    End If
                ' Charts and S360Tabs go through extension.FormsManager and use the fixed keys
                ' ChartsWindow and CVDockableWindow instead of a form name, matching the Case
                ' labels in the restore loop below.
                Case ecv_Form.Charts
                    If extension.FormsManager.IsFormVisible(formID) Then
                        If displayMode Then
                            _currentWindowStates("ChartsWindow") = extension.ActiveAnalysis.GetExtendedProperties("CurrentState_ChartsWindow")
                        End If
                        extension.FormsManager.HideForm(ecv_Form.Charts)
                    End If
                Case ecv_Form.Alerts
                    If CVFormsManager.Instance.IsFormVisible(formID) Then
                        Dim form As System.Windows.Forms.Form = CVFormsManager.Instance.GetForm(formID)
                        If displayMode Then
                            _currentWindowStates(form.Name) = extension.ActiveAnalysis.GetExtendedProperties("CurrentState_" + form.Name)
                        End If
                        CVFormsManager.Instance.HideForm(ecv_Form.Alerts)
                    End If
                Case ecv_Form.AssumptionControl
                    If CVFormsManager.Instance.IsFormVisible(formID) Then
                        Dim form As System.Windows.Forms.Form = CVFormsManager.Instance.GetForm(formID)
                        If displayMode Then
                            _currentWindowStates(form.Name) = extension.ActiveAnalysis.GetExtendedProperties("CurrentState_" + form.Name)
                        End If
                        CVFormsManager.Instance.HideForm(ecv_Form.AssumptionControl)
                    End If
                Case ecv_Form.AssumptionsGrid
                    If CVFormsManager.Instance.IsFormVisible(formID) Then
                        Dim form As System.Windows.Forms.Form = CVFormsManager.Instance.GetForm(formID)
                        If displayMode Then
                            _currentWindowStates(form.Name) = extension.ActiveAnalysis.GetExtendedProperties("CurrentState_" + form.Name)
                        End If
                        CVFormsManager.Instance.HideForm(ecv_Form.AssumptionsGrid)
                    End If
                Case ecv_Form.ChartsGrid
                    If CVFormsManager.Instance.IsFormVisible(formID) Then
                        Dim form As System.Windows.Forms.Form = CVFormsManager.Instance.GetForm(formID)
                        If displayMode Then
                            _currentWindowStates(form.Name) = extension.ActiveAnalysis.GetExtendedProperties("CurrentState_" + form.Name)
                        End If
                        CVFormsManager.Instance.HideForm(ecv_Form.ChartsGrid)
                    End If
                Case ecv_Form.IndicatorsGrid
                    If CVFormsManager.Instance.IsFormVisible(formID) Then
                        Dim form As System.Windows.Forms.Form = CVFormsManager.Instance.GetForm(formID)
                        If displayMode Then
                            _currentWindowStates(form.Name) = extension.ActiveAnalysis.GetExtendedProperties("CurrentState_" + form.Name)
                        End If
                        CVFormsManager.Instance.HideForm(ecv_Form.IndicatorsGrid)
                    End If
                Case ecv_Form.LayersGrid
                    If CVFormsManager.Instance.IsFormVisible(formID) Then
                        Dim form As System.Windows.Forms.Form = CVFormsManager.Instance.GetForm(formID)
                        If displayMode Then
                            _currentWindowStates(form.Name) = extension.ActiveAnalysis.GetExtendedProperties("CurrentState_" + form.Name)
                        End If
                        CVFormsManager.Instance.HideForm(ecv_Form.LayersGrid)
                    End If
                Case ecv_Form.AttributesGrid
                    If CVFormsManager.Instance.IsFormVisible(formID) Then
                        Dim form As System.Windows.Forms.Form = CVFormsManager.Instance.GetForm(formID)
                        If displayMode Then
                            _currentWindowStates(form.Name) = extension.ActiveAnalysis.GetExtendedProperties("CurrentState_" + form.Name)
                        End If
                        CVFormsManager.Instance.HideForm(ecv_Form.AttributesGrid)
                    End If
                Case ecv_Form.Reports
                    If CVFormsManager.Instance.IsFormVisible(formID) Then
                        Dim form As System.Windows.Forms.Form = CVFormsManager.Instance.GetForm(formID)
                        If displayMode Then
                            _currentWindowStates(form.Name) = extension.ActiveAnalysis.GetExtendedProperties("CurrentState_" + form.Name)
                        End If
                        CVFormsManager.Instance.HideForm(ecv_Form.Reports)
                    End If
                Case ecv_Form.S360Tabs
                    If extension.FormsManager.IsFormVisible(formID) Then
                        If displayMode Then
                            _currentWindowStates("CVDockableWindow") = extension.ActiveAnalysis.GetExtendedProperties("CurrentState_CVDockableWindow")
                        End If
                        extension.FormsManager.HideForm(ecv_Form.S360Tabs)
                    End If
                Case ecv_Form.ScenariosGrid
                    If CVFormsManager.Instance.IsFormVisible(formID) Then
                        Dim form As System.Windows.Forms.Form = CVFormsManager.Instance.GetForm(formID)
                        If displayMode Then
                            _currentWindowStates(form.Name) = extension.ActiveAnalysis.GetExtendedProperties("CurrentState_" + form.Name)
                        End If
                        CVFormsManager.Instance.HideForm(ecv_Form.ScenariosGrid)
                    End If

                ' AnalysisLog and StickyNotes share one branch, so the form is hidden by formID
                ' rather than by a fixed value.
                Case ecv_Form.AnalysisLog, ecv_Form.StickyNotes
                    If CVFormsManager.Instance.IsFormVisible(formID) Then
                        Dim form As System.Windows.Forms.Form = CVFormsManager.Instance.GetForm(formID)
                        If displayMode Then
                            _currentWindowStates(form.Name) = extension.ActiveAnalysis.GetExtendedProperties("CurrentState_" + form.Name)
                        End If
                        CVFormsManager.Instance.HideForm(formID)
                    End If
            End Select
        Next
        ' ScenarioComparison is not handled in the ecv_Form loop; it is looked up by name and
        ' hidden on the form itself rather than through the manager.
        If CVFormsManager.Instance.IsFormVisible("ScenarioComparison") Then
            Dim form As System.Windows.Forms.Form = CVFormsManager.Instance.GetForm("ScenarioComparison")
            If displayMode Then
                _currentWindowStates(form.Name) = extension.ActiveAnalysis.GetExtendedProperties("CurrentState_" + form.Name)
            End If
            form.Hide()
        End If
        ' Both forms are refreshed in either direction, after all the hiding and before anything
        ' is shown again.
        extension.FormsManager.RefreshForm(ecv_Form.AssumptionControl)
        extension.FormsManager.RefreshForm(ecv_Form.Indicators)
        ' Entering display mode always shows Charts. AssumptionControl is reopened only if an
        ' AssumptionControlWindow key was recorded, either in this call or in an earlier enter
        ' call that no exit call has cleared yet.
        If displayMode Then
            extension.FormsManager.ShowForm(ecv_Form.Charts)
            If _currentWindowStates.ContainsKey("AssumptionControlWindow") Then
                extension.FormsManager.ShowForm(ecv_Form.AssumptionControl)
            End If
        Else
            ' Each recorded key is mapped back to its form. A form whose Name has no Case here
            ' stays hidden. Hashtable enumeration order is not defined, so the forms reopen in no
            ' fixed order.
            Dim keys As System.Collections.IDictionaryEnumerator = _currentWindowStates.GetEnumerator()
            While keys.MoveNext()
                Dim content As String = keys.Key.ToString()
                Select Case content
                    Case "IndicatorListView"
                        CVFormsManager.Instance.ShowForm(ecv_Form.Indicators)
                    Case "ChartsWindow"
                        extension.FormsManager.ShowForm(ecv_Form.Charts)
                    Case "AlertListView"
                        CVFormsManager.Instance.ShowForm(ecv_Form.Alerts)
                    Case "AlertsGrid"
                        CVFormsManager.Instance.ShowForm(ecv_Form.AlertsGrid)
                    Case "AssumptionControlWindow"
                        CVFormsManager.Instance.ShowForm(ecv_Form.AssumptionControl)
                    Case "AssumptionsGrid"
                        CVFormsManager.Instance.ShowForm(ecv_Form.AssumptionsGrid)
                    Case "CVChartWindows"
                        CVFormsManager.Instance.ShowForm(ecv_Form.ChartsGrid)
                    Case "IndicatorsGrid"
                        CVFormsManager.Instance.ShowForm(ecv_Form.IndicatorsGrid)
                    Case "DataLayersGrid"
                        CVFormsManager.Instance.ShowForm(ecv_Form.LayersGrid)
                    Case "AttributesGrid"
                        CVFormsManager.Instance.ShowForm(ecv_Form.AttributesGrid)
                    Case "ScenarioComparison"
                        ' If the comparison form no longer exists in the manager, a new instance
                        ' is created and handed to ShowForm instead.
                        If CVFormsManager.Instance.HasForm("ScenarioComparison") Then
                            CVFormsManager.Instance.GetForm("ScenarioComparison").Show()
                        Else
                            Dim scComparisonForm As System.Windows.Forms.Form = New ScenarioComparison(CVFormsManager.Instance)
                            CVFormsManager.Instance.ShowForm(scComparisonForm)
                        End If
                    Case "ReportsGrid"
                        CVFormsManager.Instance.ShowForm(ecv_Form.Reports)
                    Case "ScenariosGrid"
                        CVFormsManager.Instance.ShowForm(ecv_Form.ScenariosGrid)
                    Case "CVDockableWindow"
                        extension.FormsManager.ShowForm(ecv_Form.S360Tabs)
                    Case "AnalysisLogGrid"
                        extension.FormsManager.ShowForm(ecv_Form.AnalysisLog)
                    Case "StickyNotes"
                        extension.FormsManager.ShowForm(ecv_Form.StickyNotes)
                End Select
            End While
            ' Clearing after the restore means that a second exit call reopens nothing.
            _currentWindowStates = New Hashtable
        End If
    End Sub

    ''' <summary>
    ''' Saves the current placement in storedPlacement before maximizing, so ResizeToNormal can put
    ''' the window back where it was.
    ''' </summary>
    Public Shared Sub ResizeToDisplayMode(ByVal formsMgr As ICVFormsManager)
        ' user32 is a Windows DLL; where it is missing (mono) the window keeps its size.
        Try
        storedPlacement = GetPlacement(formsMgr.AppWindowHandle)
        Dim wp As GUIHelper.WindowPlacement = New GUIHelper.WindowPlacement
        ' length must hold the structure's byte size, as the Win32 window placement calls expect.
        wp.length = Marshal.SizeOf(wp)
        Dim newShowCmd As GUIHelper.ShowWindowCommands = GUIHelper.ShowWindowCommands.Maximized
        wp.showCmd = newShowCmd
        Call GUIHelper.ModifyArcMapWindow(formsMgr.AppWindowHandle, wp)
        Catch ex As TypeLoadException
        End Try
    End Sub

    Public Shared Sub ResizeToNormal(ByVal formsMgr As ICVFormsManager)
        Try
        ' Replays the placement saved by the last ResizeToDisplayMode call, under the same
        ' TypeLoadException guard.
        Call GUIHelper.ModifyArcMapWindow(formsMgr.AppWindowHandle, storedPlacement)
        Catch ex As TypeLoadException
        End Try
    End Sub

    ''' <summary>
    ''' The one-argument ModifyArcMapWindow overload returns the window's current placement.
    ''' </summary>
    Private Shared Function GetPlacement(ByVal hwnd As IntPtr) _
    As GUIHelper.WindowPlacement
        Return GUIHelper.ModifyArcMapWindow(hwnd)
    End Function

    ''' <summary>
    ''' On, the Windows Magnify process is started only if none is already running. Off, the first
    ''' process found by that name is killed, and nothing happens when none is running.
    ''' </summary>
    Public Shared Sub Magnifier(ByVal displayMagnifier As Boolean)
        If displayMagnifier Then
            ' IF MAGNIFY NOT ALREADY RUNNING
            If System.Diagnostics.Process.GetProcessesByName("Magnify").Length = 0 Then
                ' START MAGNIFY
                System.Diagnostics.Process.Start("Magnify.exe")
            End If
        Else
            ' KILL MAGNIFY
            Dim aProcesses() As System.Diagnostics.Process
            aProcesses = System.Diagnostics.Process.GetProcessesByName("Magnify")
            If aProcesses.Length <> 0 Then
                aProcesses(0).Kill()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Entering display mode replaces allOpenTables with every open ArcMap table window, keyed by
    ''' its feature layer, and hides each one. Leaving gives each stored window its layer and the
    ''' application again and shows it. Leaving before any enter call does nothing, because the
    ''' dictionary is still Nothing.
    ''' </summary>
    Public Shared Sub ModifyTableWindows(ByVal app As Object)
        If GUIHelper.DisplayMode Then
            allOpenTables = New Dictionary(Of ESRI.ArcGIS.Carto.FeatureLayer, ESRI.ArcGIS.ArcMapUI.TableWindow)
            ' The new TableWindow is used only as the entry point that fills arcTableSet with the
            ' windows already open.
            Dim tableWindowMgr As ESRI.ArcGIS.ArcMapUI.ITableWindow3 = New ESRI.ArcGIS.ArcMapUI.TableWindow
            Dim arcTableSet As ESRI.ArcGIS.esriSystem.ISet = New ESRI.ArcGIS.esriSystem.Set

            tableWindowMgr.FindOpenTableWindows(arcTableSet)
            If arcTableSet.Count > 0 Then
                arcTableSet.Reset()
                ' The first element is read before the loop, which ends when Next returns nothing
                ' that casts to IDataWindow2.
                Dim nextDataWindow As ESRI.ArcGIS.ArcMapUI.IDataWindow2 = TryCast(arcTableSet.Next(), ESRI.ArcGIS.ArcMapUI.IDataWindow2)
                Dim nextTableWindow As ESRI.ArcGIS.ArcMapUI.TableWindow = TryCast(nextDataWindow, ESRI.ArcGIS.ArcMapUI.TableWindow)
                While (nextDataWindow IsNot Nothing)
                    ' Any failure for one window is swallowed, and that window is neither recorded
                    ' nor hidden. Examples are a window that is not a TableWindow, or a second
                    ' window on a layer already used as a key.
                    Try
                        allOpenTables.Add(TryCast(nextTableWindow.FeatureLayer, ESRI.ArcGIS.Carto.FeatureLayer), nextTableWindow)
                        nextDataWindow.Show(False)
                    Catch
                    End Try
                    nextDataWindow = Nothing
                    nextDataWindow = TryCast(arcTableSet.Next(), ESRI.ArcGIS.ArcMapUI.IDataWindow2)
                    nextTableWindow = TryCast(nextDataWindow, ESRI.ArcGIS.ArcMapUI.TableWindow)
                End While
            End If
        Else
            If Not allOpenTables Is Nothing Then
                For Each windowEntry As KeyValuePair(Of ESRI.ArcGIS.Carto.FeatureLayer, ESRI.ArcGIS.ArcMapUI.TableWindow) In allOpenTables
                    ' A failure on one window skips only that window; the remaining entries are
                    ' still shown.
                    Try
                        Dim tableWindow As ESRI.ArcGIS.ArcMapUI.TableWindow = windowEntry.Value
                        tableWindow.FeatureLayer = windowEntry.Key
                        tableWindow.Application = app
                        tableWindow.Show(True)
                    Catch
                    End Try
                Next
            End If
        End If

    End Sub


    ''' <summary>
    ''' Hides the table of contents and table dockable windows on entering display mode, and sets a
    ''' reopen flag for each one that was visible. Leaving shows only the windows whose flag is set.
    ''' Both windows are found through app cast to IDockableWindowManager, by their ArcMapUI UIDs.
    ''' </summary>
    Public Shared Sub ModifyDockableWindows(ByVal app As Object)
        Dim docWinMgr As ESRI.ArcGIS.Framework.IDockableWindowManager = TryCast(app, ESRI.ArcGIS.Framework.IDockableWindowManager)
        If GUIHelper.DisplayMode Then
            Dim uid As ESRI.ArcGIS.esriSystem.UID = New ESRI.ArcGIS.esriSystem.UIDClass
            uid.Value = "ArcMapUI.TOCDockableWindow"
            Dim dockWin As ESRI.ArcGIS.Framework.IDockableWindow = docWinMgr.GetDockableWindow(uid)
            If dockWin IsNot Nothing Then
                If dockWin.IsVisible Then
                    dockWin.Show(False)
                    reopenTocWindow = True
                End If
            End If
            Dim tblUid As ESRI.ArcGIS.esriSystem.UID = New ESRI.ArcGIS.esriSystem.UIDClass
            tblUid.Value = "ArcMapUI.TableDockWindow"
            Dim tblDockWin As ESRI.ArcGIS.Framework.IDockableWindow = docWinMgr.GetDockableWindow(tblUid)
            If tblDockWin IsNot Nothing Then
                If tblDockWin.IsVisible Then
                    tblDockWin.Show(False)
                    reopenTableWindow = True
                End If
            End If
        Else
            Dim uid As ESRI.ArcGIS.esriSystem.UID = New ESRI.ArcGIS.esriSystem.UIDClass
            uid.Value = "ArcMapUI.TOCDockableWindow"
            Dim dockWin As ESRI.ArcGIS.Framework.IDockableWindow = docWinMgr.GetDockableWindow(uid)
            If dockWin IsNot Nothing Then
                ' The TOC flag is cleared only when the window is actually shown again. The table
                ' flag below is cleared whenever it was set, even if that window was already
                ' visible.
                If reopenTocWindow Then
                    If Not dockWin.IsVisible Then
                        dockWin.Show(True)
                        reopenTocWindow = False
                    End If
                End If
            End If
            Dim tblUid As ESRI.ArcGIS.esriSystem.UID = New ESRI.ArcGIS.esriSystem.UIDClass
            tblUid.Value = "ArcMapUI.TableDockWindow"
            Dim tblDockWin As ESRI.ArcGIS.Framework.IDockableWindow = docWinMgr.GetDockableWindow(tblUid)
            If tblDockWin IsNot Nothing Then
                If reopenTableWindow Then
                    If Not tblDockWin.IsVisible Then
                        tblDockWin.Show(True)
                    End If
                    reopenTableWindow = False
                End If
            End If
        End If

    End Sub


    ''' <summary>
    ''' Shared state carried from an enter call to the matching exit call; there is one record for
    ''' the whole class.
    ''' </summary>
    Private Shared storedPlacement As GUIHelper.WindowPlacement
    Private Shared allOpenTables As Dictionary(Of ESRI.ArcGIS.Carto.FeatureLayer, ESRI.ArcGIS.ArcMapUI.TableWindow)
    Private Shared _currentWindowStates As Hashtable
    Private Shared reopenTocWindow As Boolean
    Private Shared reopenTableWindow As Boolean
End Class

Public Class ToolbarModifier


    ''' <summary>
    ''' Enumerates every toolbar definition in the component category given by toolbarCatUid and
    ''' finds each one among the document's command bars by name. Entering display mode records each
    ''' visible toolbar in a fresh _visibleToolbars and moves it to a new dock position. Leaving
    ''' shows each recorded toolbar again with esriDockShow.
    ''' </summary>
    Public Shared Sub ModifyArcMapToolbars(ByVal app As ESRI.ArcGIS.Framework.IApplication)
        Dim toolbarCatUid As ESRI.ArcGIS.esriSystem.UID = New ESRI.ArcGIS.esriSystem.UIDClass
        toolbarCatUid.Value = "{B56A7C4A-83D4-11d2-A2E9-080009B6F22B}"
        Dim menuCatFactory As ESRI.ArcGIS.esriSystem.ICategoryFactory = New ESRI.ArcGIS.esriSystem.CategoryFactoryClass
        menuCatFactory.CategoryID = toolbarCatUid
        Dim cbs As ESRI.ArcGIS.Framework.ICommandBars = app.Document.CommandBars
        ' CreateNext returns one category member per call and Nothing after the last, which ends
        ' the loop below.
        Dim enumObj As Object = menuCatFactory.CreateNext()
        If GUIHelper.DisplayMode Then
            ' The record is rebuilt only on entering; leaving reads whatever the last enter call
            ' stored.
            _visibleToolbars = New Dictionary(Of String, ESRI.ArcGIS.SystemUI.IToolBarDef)
        End If
        While enumObj IsNot Nothing
            If TypeOf enumObj Is ESRI.ArcGIS.SystemUI.IToolBarDef Then
                Dim toolDef As ESRI.ArcGIS.SystemUI.IToolBarDef = DirectCast(enumObj, ESRI.ArcGIS.SystemUI.IToolBarDef)
                Dim tb As ESRI.ArcGIS.Framework.ICommandBar = TryCast(cbs.Find(toolDef.Name, False, True), ESRI.ArcGIS.Framework.ICommandBar)
                If GUIHelper.DisplayMode Then
                    If tb IsNot Nothing AndAlso tb.IsVisible Then
                        Select Case toolDef.Name
                            Case "RenmeLix_MainToolBar"
                                ' The two RenmeLix bars go to the bottom dock; every other
                                ' recorded toolbar gets esriDockNone.
                                _visibleToolbars.Add(toolDef.Name, toolDef)
                                tb.Dock(ESRI.ArcGIS.Framework.esriDockFlags.esriDockBottom, Nothing)
                            Case "RenmeLix_SavedViewsBrowserToolbar"
                                _visibleToolbars.Add(toolDef.Name, toolDef)
                                tb.Dock(ESRI.ArcGIS.Framework.esriDockFlags.esriDockBottom, Nothing)
                            Case Else
                                _visibleToolbars.Add(toolDef.Name, toolDef)
                                tb.Dock(ESRI.ArcGIS.Framework.esriDockFlags.esriDockNone, Nothing)
                        End Select
                    End If
                Else
                    If _visibleToolbars.ContainsKey(toolDef.Name) Then tb.Dock(ESRI.ArcGIS.Framework.esriDockFlags.esriDockShow, Nothing)
                End If
                ' The SavedViewsBrowser toolbar gets extra handling in both directions. On
                ' entering, it is made visible even if it was hidden, and when the bar cannot be
                ' found the SavedViewsCursorToolbar is shown instead. On leaving, it is undocked
                ' again only if it was not recorded as visible on entry.
                If toolDef.Name = "RenmeLix_SavedViewsBrowserToolbar" Then
                    If GUIHelper.DisplayMode Then
                        If tb Is Nothing Then
                            If ArcHelper.IsToolbarVisible(app.Document, "RenmeLix.MxExtension.SavedViewsCursorToolbar") = False Then
                                ArcHelper.ShowToolbar(app.Document, "RenmeLix.MxExtension.SavedViewsCursorToolbar")
                            End If
                        Else
                            If tb.IsVisible = False Then
                                tb.Dock(ESRI.ArcGIS.Framework.esriDockFlags.esriDockShow, Nothing)
                            End If
                        End If
                    Else
                        If tb IsNot Nothing AndAlso tb.IsVisible AndAlso Not _visibleToolbars.ContainsKey("RenmeLix_SavedViewsBrowserToolbar") Then
                            tb.Dock(ESRI.ArcGIS.Framework.esriDockFlags.esriDockNone, Nothing)
                        End If
                    End If
                End If
            End If
            enumObj = menuCatFactory.CreateNext()
        End While
    End Sub


    ''' <summary>
    ''' When displayMode is True, records each listed RenmeLix toolbar as "visible" or "hidden". The
    ''' Tools and Present bars are then hidden, the cursor toolbar is forced on, and the sketch
    ''' toolbar is set to esriDockNone if it is shown. When displayMode is False, every recorded
    ''' toolbar is hidden, those marked "visible" are shown again, and the table is emptied. The
    ''' direction comes from the argument, not from GUIHelper.DisplayMode.
    ''' </summary>
    Public Shared Sub SetVisibleCVToolbars_orig(ByVal doc As ESRI.ArcGIS.Framework.IDocument, ByVal displayMode As Boolean)
        If displayMode Then
            If _currentToolbarVisibilities Is Nothing Then
                _currentToolbarVisibilities = New Hashtable
            End If
            If ArcHelper.IsToolbarVisible(doc, "RenmeLix.MxExtension.ToolsToolbar") Then
                _currentToolbarVisibilities("RenmeLix.MxExtension.ToolsToolbar") = "visible"
                ArcHelper.HideToolbar(doc, "RenmeLix.MxExtension.ToolsToolbar")
            Else
                _currentToolbarVisibilities("RenmeLix.MxExtension.ToolsToolbar") = "hidden"
            End If
            If ArcHelper.IsToolbarVisible(doc, "RenmeLix.MxExtension.PresentToolbar") Then
                _currentToolbarVisibilities("RenmeLix.MxExtension.PresentToolbar") = "visible"
                ArcHelper.HideToolbar(doc, "RenmeLix.MxExtension.PresentToolbar")
            Else
                _currentToolbarVisibilities("RenmeLix.MxExtension.PresentToolbar") = "hidden"
            End If
            If ArcHelper.IsToolbarVisible(doc, "RenmeLix.MxExtension.SavedViewsCursorToolbar") Then
                _currentToolbarVisibilities("RenmeLix.MxExtension.SavedViewsCursorToolbar") = "visible"
            Else
                ArcHelper.ShowToolbar(doc, "RenmeLix.MxExtension.SavedViewsCursorToolbar")
                _currentToolbarVisibilities("RenmeLix.MxExtension.SavedViewsCursorToolbar") = "hidden"
            End If
            Dim sketchToolbar As ESRI.ArcGIS.Framework.ICommandBar = Nothing
            ' The sketch toolbar is looked up by UID rather than by name, and it gets no entry at
            ' all when it is not found.
            sketchToolbar = TryCast(doc.CommandBars.Find(ArcID.MakeUID("RenmeLix.Sketch.Toolbar"), False, False), ESRI.ArcGIS.Framework.ICommandBar)
            If sketchToolbar IsNot Nothing Then
                If sketchToolbar.IsVisible Then
                    _currentToolbarVisibilities("RenmeLix.Sketch.Toolbar") = "visible"
                    sketchToolbar.Dock(ESRI.ArcGIS.Framework.esriDockFlags.esriDockNone, Nothing)
                Else
                    _currentToolbarVisibilities("RenmeLix.Sketch.Toolbar") = "hidden"
                End If
            End If
        Else
            ' Hiding first and reshowing only the "visible" entries returns each bar to its
            ' recorded state. For example, the cursor toolbar forced on at entry but recorded as
            ' "hidden" ends up hidden.
            Dim keys As System.Collections.IDictionaryEnumerator = _currentToolbarVisibilities.GetEnumerator()
            While keys.MoveNext()
                ArcHelper.HideToolbar(doc, keys.Key.ToString())
                If keys.Value Is "visible" Then
                    ArcHelper.ShowToolbar(doc, keys.Key.ToString())
                End If
            End While
            _currentToolbarVisibilities = New Hashtable
        End If
    End Sub

    ''' <summary>
    ''' Forces the SavedViewsCursor and ScenarioChooser toolbars on when entering display mode,
    ''' noting whether each one was already visible. Leaving restores both with the same
    ''' hide-then-show loop and clears the table. This shares _currentToolbarVisibilities with
    ''' SetVisibleCVToolbars_orig, so using both between an enter and an exit mixes their records.
    ''' </summary>
    Public Shared Sub SetDisplayModeToolbarVisibility(ByVal doc As ESRI.ArcGIS.Framework.IDocument)
        If GUIHelper.DisplayMode Then
            If _currentToolbarVisibilities Is Nothing Then
                _currentToolbarVisibilities = New Hashtable
            End If
            If ArcHelper.IsToolbarVisible(doc, "RenmeLix.MxExtension.SavedViewsCursorToolbar") Then
                _currentToolbarVisibilities("RenmeLix.MxExtension.SavedViewsCursorToolbar") = "visible"
            Else
                ArcHelper.ShowToolbar(doc, "RenmeLix.MxExtension.SavedViewsCursorToolbar")
                _currentToolbarVisibilities("RenmeLix.MxExtension.SavedViewsCursorToolbar") = "hidden"
            End If
            If ArcHelper.IsToolbarVisible(doc, "RenmeLix.MxExtension.ScenarioChooserToolbar") Then
                _currentToolbarVisibilities("RenmeLix.MxExtension.ScenarioChooserToolbar") = "visible"
            Else
                ArcHelper.ShowToolbar(doc, "RenmeLix.MxExtension.ScenarioChooserToolbar")
                _currentToolbarVisibilities("RenmeLix.MxExtension.ScenarioChooserToolbar") = "hidden"
            End If
        Else
            Dim keys As System.Collections.IDictionaryEnumerator = _currentToolbarVisibilities.GetEnumerator()
            While keys.MoveNext()
                ArcHelper.HideToolbar(doc, keys.Key.ToString())
                If keys.Value Is "visible" Then
                    ArcHelper.ShowToolbar(doc, keys.Key.ToString())
                End If
            End While
            _currentToolbarVisibilities = New Hashtable
        End If

    End Sub

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Shared records that the enter calls fill and the exit calls read, one of each for the whole
    ''' class.
    ''' </summary>
    Private Shared _currentToolbarVisibilities As Hashtable
    Private Shared _visibleToolbars As Dictionary(Of String, ESRI.ArcGIS.SystemUI.IToolBarDef)
End Class
