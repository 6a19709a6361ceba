Option Strict On
Option Explicit On

Imports ESRI.ArcGIS.Editor
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Framework
Imports RenmeLix.Analysis
Imports RenmeLix.Utility
Imports RenmeLix.BasicUI

Partial Friend Class CVEditorExtEvents
    Implements ICVEditorEvents


#Region "public interface"

    ''' <summary>
    ''' Start listening for editing events
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Start()
        Call WireEditorEvents()

    End Sub

    ''' <summary>
    ''' Stop listening for editing events.
    ''' May still get one Saved event to close the database used to
    ''' hold all the records residing on the CVAnalysis.mdb.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub [Stop]()
        Call UnWireEditorEvents()

    End Sub

#End Region

#Region "ArcEditor event listeners"

    Private Sub _Editor_EditingStarted()
        Try
            ' The whole session setup runs only when the EditingStarted bit is set in _Events.
            ' This includes the scenario flag, the stored edit database and the CVA workspace.
            If CBool(_Events And ecv_EditEvents.EditingStarted) Then

                ' This is an overkill to set the focus to the database
                ' however it has been very stable.  If errors occur in the feature injection we
                ' can simplify.
                Dim ws As IWorkspace = _Editor.EditWorkspace
                ' Store the edit db so we can ignore edit events on other data sets
                ' Eliminate fileGDB, or msaccess references and save only database name
                _sEditDatabase = Convert.ToString(ws.ConnectionProperties.GetProperty("Database"))

                ' Setting this variable has no effect just forces us to establish
                ' an edit session with the workspace used to hold all the edits on scenario data
                ' rather than entering and exiting that workspace for each operation
                If TypeOf (ws) Is IWorkspaceEditControl Then
                    DirectCast(ws, IWorkspaceEditControl).SetStoreEventsRequired()
                End If

                ws = Nothing

                RenmeLix.Utility.LogFile.Log("Start Edit Session ( EditorExtEvts::EditingStarted )")

                ' CVGIS_API:  send a custom event args.
                Dim arg As EditingStartedEventArgs = New EditingStartedEventArgs(_Editor.Map.Name)
                ' Without an active analysis IsScenario keeps whatever the constructor gave
                ' it.
                If _CVExt.ActiveAnalysis IsNot Nothing Then
                    arg.IsScenario = _CVExt.ActiveAnalysis.Scenarios.Contains(arg.MapName)
                End If

                ' fire an event for API users
                Call OnEditingStarted(arg)

                ' arg.IsScenario is read only after the EditingStarted handlers ran, so a
                ' subscriber can turn scenario handling on or off for the whole session. Until
                ' this line IsEditing, IsEditingCVWksp and EditMapName still hold their
                ' stopped values, and that is what those handlers see.
                SetEditingStarted(arg.IsScenario, _Editor.Map.Name)

                ' should only begin edit operation on scenario data
                ' CVGIS_API: changed to use the custom object's arg.IsScenario
                _ScenarioEditing = arg.IsScenario

                If _ScenarioEditing Then
                    ' IsEditWkspCVA compares the edit database stored above with the CVA path,
                    ' so that value must be set before this call.
                    Call StartEditingCVAWksp()
                    Call InitializeEditTemplates(_CVExt.ActiveAnalysis, _Editor.Map.Name)
                End If

            End If

        Catch ex As Exception
            Call CVError.ShowError(_CVExt.FormsManager.AppWindow, New ArcEventsException("ArcEditorExt EditingStarted Event Error:", ex, ecv_ErrorLevel.Critical))
        End Try

    End Sub

    Private Sub _Editor_OperationStarted()

        ' Every forwarded event needs both a scenario session and its own bit in _Events.
        ' Clearing a bit mutes only that event.
        If _ScenarioEditing AndAlso CBool(_Events And ecv_EditEvents.OperationStarted) Then
            Try
                Call OnOperationStarted(New OperationStartedEventArgs(_Editor.Map.Name))
            Catch ex As Exception
                Call CVError.ShowError(_CVExt.FormsManager.AppWindow, New ArcEventsException("ArcEditorExt OperationStarted Event Error:", ex, ecv_ErrorLevel.Critical))
            End Try
        End If

    End Sub

    Private Sub _Editor_FeatureCreated(ByVal obj As ESRI.ArcGIS.Geodatabase.IObject)

        If _ScenarioEditing AndAlso CBool(_Events And ecv_EditEvents.RecordCreated) Then
            Try
                Dim CVDSProps As CVDatasetProps
                Dim ScenarioName As String = Nothing
                Dim TagFld As Integer

                ' IsEditingCVWksp was set from the same arg.IsScenario as _ScenarioEditing, so
                ' within one session this check agrees with the outer one.
                If IsEditingCVWksp Then ' ediitng happens on the adhoc cva workspace.

                    CVDSProps = New CVDatasetProps(DirectCast(obj.Class, IDataset), ecv_Valid.Unknown)

                    TagFld = GetScenarioTagFld(obj)

                    ' A feature with no scenario field is still forwarded, with an empty
                    ' scenario name and nothing written.
                    If TagFld = -1 Then
                        ' no scenario tag field.
                        ScenarioName = ""

                    ElseIf CVCreateScenarioFeatures.Editing OrElse CVCreateScenarioFeaturesTool.Editing Then
                        ' Under the scenario feature creation tools an existing tag is kept
                        ' even when it names another scenario. Only an empty or null tag is
                        ' replaced with the map name.
                        ScenarioName = GetFieldValue(obj, TagFld)

                        If String.IsNullOrEmpty(ScenarioName) Then
                            ' Scenario might not be initialized correctly
                            ScenarioName = _Editor.Map.Name
                            ' This writes into the feature during the editor's create event,
                            ' so the stored value and the name passed to RecordCreated match.
                            obj.set_Value(TagFld, CObj(ScenarioName))
                        End If
                    Else
                        ' Enforce that the scenario field is proper
                        ' Standard scenario location
                        ScenarioName = GetFieldValue(obj, TagFld)
                        ' The compare ignores case, so a tag "scenario a" in a map named
                        ' "Scenario A" is left as it is. Any other value, including null (read
                        ' as ""), is overwritten with the map name before subscribers see the
                        ' record.
                        If String.Compare(ScenarioName, _Editor.Map.Name, True) <> 0 Then
                            ScenarioName = _Editor.Map.Name
                            obj.set_Value(TagFld, CObj(ScenarioName))
                        End If
                    End If

                    Call OnRecordCreated(New RecordEventArgs(CVDSProps, ScenarioName, DirectCast(obj, IRow)))
                End If

            Catch ex As Exception
                Call CVError.ShowError(_CVExt.FormsManager.AppWindow, New ArcEventsException("ArcEditorExt FeatureCreated Event Error:", ex, ecv_ErrorLevel.Critical))
            End Try
        End If

    End Sub

    Private Sub _Editor_FeatureChanged(ByVal obj As ESRI.ArcGIS.Geodatabase.IObject)
        If _ScenarioEditing AndAlso CBool(_Events And ecv_EditEvents.RecordModified) Then
            LogFile.Log("Modify Feature ( EditorExtEvts::FeatureChanged )")

            Try
                If IsEditingCVWksp Then   ' editing happens on the adhoc cva workspace.

                    Dim CVDSProps As New CVDatasetProps(DirectCast(obj.Class, IDataset), ecv_Valid.Unknown)  'valid is not used here
                    Dim ScenarioName As String

                    ' Unlike creation, the tag is passed on unchanged. A missing field or a
                    ' null value gives "".
                    ScenarioName = GetScenarioTag(obj)

                    Call OnRecordModified(New RecordEventArgs(CVDSProps, ScenarioName, DirectCast(obj, IRow)))

                End If

            Catch ex As Exception
                Call CVError.ShowError(_CVExt.FormsManager.AppWindow, New ArcEventsException("ArcEditorExt FeatureChanged Event Error:", ex, ecv_ErrorLevel.Critical))
            End Try
        End If

    End Sub

    Private Sub _Editor_FeatureDeleted(ByVal obj As ESRI.ArcGIS.Geodatabase.IObject)
        If _ScenarioEditing AndAlso CBool(_Events And ecv_EditEvents.RecordDeleted) Then
            LogFile.Log("Delete Feature ( EditorExtEvts::FeatureDeleted )")

            Try
                If IsEditingCVWksp Then     ' editing happens on the adhoc cva workspace.

                    Dim CVDSProps As New CVDatasetProps(DirectCast(obj.Class, IDataset), ecv_Valid.Unknown)  'valid is not used here
                    Dim ScenarioName As String

                    ScenarioName = GetScenarioTag(obj)

                    Call OnRecordDeleted(New RecordEventArgs(CVDSProps, ScenarioName, DirectCast(obj, IRow)))
                End If
            Catch ex As Exception
                Call CVError.ShowError(_CVExt.FormsManager.AppWindow, New ArcEventsException("ArcEditorExt  Event Error:", ex, ecv_ErrorLevel.Critical))
            End Try
        End If

    End Sub

    Private Sub _Editor_OperationBeforeStopped()

        If _ScenarioEditing AndAlso CBool(_Events And ecv_EditEvents.OperationBeforeStop) Then
            Try
                Call OnOperationBeforeStop(EventArgs.Empty)
            Catch ex As Exception
                Call CVError.ShowError(_CVExt.FormsManager.AppWindow, New ArcEventsException("ArcEditorExt BeforeOperationStopped Event Error:", ex, ecv_ErrorLevel.Critical))
            End Try
        End If

    End Sub

    Private Sub _Editor_OperationStopped()

        If _ScenarioEditing AndAlso CBool(_Events And ecv_EditEvents.OperationStopped) Then
            Try
                ' Subscribers hear OperationStopped before the cached spatial analysis data is
                ' cleared.
                Call OnOperationStopped(EventArgs.Empty)

                ' Clear spatial analysis data as edits have been applied.
                ' Example:  user may disaggregate some parcels that used to be part
                ' of an aggregated set.  The id of the target aggregated set is invalid after
                ' the split of that set.
                Call CVState.Instance.OnSpatialEditCompleted()

            Catch ex As Exception
                Call CVError.ShowError(_CVExt.FormsManager.AppWindow, New ArcEventsException("ArcEditorExt OperationStopped Event Error:", ex, ecv_ErrorLevel.Critical))
            End Try
        End If

    End Sub

    Private Sub _Editor_OperationUndo()

        If _ScenarioEditing AndAlso CBool(_Events And ecv_EditEvents.OperationUndone) Then
            LogFile.Log("Undo Edit Operation ( EditorExtEvts::OperationUndo )")
            Try
                ' The CVA workspace is rolled back before OperationUndone is raised, so
                ' handlers already see the undone state. HasUndos answers through its ByRef
                ' argument. With an empty stack the editor's undo still goes on and nothing is
                ' undone here.
                Call UndoOperationCVAWksp()
                Call OnOperationUndone(EventArgs.Empty)

                ' Clear spatial analysis data as edits have been applied.
                ' Example:  user may disaggregate some parcels that used to be part
                ' of an aggregated set.  The id of the target aggregated set is invalid after
                ' the split of that set.
                Call CVState.Instance.OnSpatialEditCompleted()

            Catch ex As Exception
                Call CVError.ShowError(_CVExt.FormsManager.AppWindow, New ArcEventsException("ArcEditorExt OperationUndo Event Error:", ex, ecv_ErrorLevel.Critical))
            End Try
        End If

    End Sub

    Private Sub _Editor_OperationRedo()

        If _ScenarioEditing AndAlso CBool(_Events And ecv_EditEvents.OperationRedone) Then
            LogFile.Log("Redo Edit Operation ( EditorExtEvts::OperationRedo )")
            Try
                ' Same order as undo: the CVA workspace is redone first, then subscribers are
                ' told. An empty redo stack is passed over silently.
                Call RedoOperationCVAWksp()
                Call OnOperationRedone(EventArgs.Empty)

                ' Clear spatial analysis data as edits have been applied.
                ' Example:  user may disaggregate some parcels that used to be part
                ' of an aggregated set.  The id of the target aggregated set is invalid after
                ' the split of that set.
                Call CVState.Instance.OnSpatialEditCompleted()

            Catch ex As Exception
                Call CVError.ShowError(_CVExt.FormsManager.AppWindow, New ArcEventsException("ArcEditorExt OperationRedo Event Error:", ex, ecv_ErrorLevel.Critical))
            End Try
        End If

    End Sub

    Private Sub _Editor_OperationAborted()

        If _ScenarioEditing AndAlso CBool(_Events And ecv_EditEvents.OperationAborted) Then
            Try
                Call OnOperationAborted(EventArgs.Empty)
            Catch ex As Exception
                Call CVError.ShowError(_CVExt.FormsManager.AppWindow, New ArcEventsException("ArcEditorExt OperationAborted Event Error:", ex, ecv_ErrorLevel.Critical))
            End Try
        End If

    End Sub

    Private Sub _Editor_EditingStopped(ByVal save As Boolean)
        If CBool(_Events And ecv_EditEvents.EditingStopped) Then

            ' reset the event filter variable
            _sEditDatabase = ""

            If _ScenarioEditing Then
                LogFile.Log("Stop Edit Session ( EditorExtEvts::EditingStopped )")

                ' commit the edits on the adhoc CVAwork ( or rollback )
                Try
                    ' StopEditing commits or discards the CVA edits to match the editor's
                    ' choice. If it throws, EditingStopped is not raised.
                    Call StopEditingCVAWksp(save)
                    Call OnEditingStopped(New EditingStoppedEventArgs(save))
                Catch ex As Exception
                    Call CVError.ShowError(_CVExt.FormsManager.AppWindow, New ArcEventsException("ArcEditorExt StopEditing Event Error:", ex, ecv_ErrorLevel.Critical))
                End Try

            End If

            ' These resets sit outside the Try, so they run even when committing the CVA
            ' workspace or a subscriber failed. They are skipped entirely when the
            ' EditsStopped bit is clear in _Events.
            _ScenarioEditing = False
            SetEditingStopped()

        End If

    End Sub

    Private Sub _Editor_BeforeEditingStopped(ByVal save As Boolean)
        Dim eWksp As IWorkspaceEdit2 = TryCast(_Editor.EditWorkspace, IWorkspaceEdit2)

        ' Runs for every edit session, whatever _Events holds. Assumes the edit workspace
        ' supports IWorkspaceEdit2; otherwise eWksp is Nothing and this line throws. An open
        ' operation is closed with an empty name before the editor stops.
        If eWksp.IsInEditOperation Then
            _Editor.StopOperation("")
        End If
    End Sub

    Private Sub _Editor_OnTemplatesAdded(ByVal editTemplates As ESRI.ArcGIS.esriSystem.IArray)
        ' ignore templates added to the library, only interesting
        ' if some templates have been added the the Editor (active editor)
        ' ***Templates are added to the editor during an edit session and when
        ' the mouse activates the CurrentTask control any modifications to the template
        ' are ignored after the template is assigned to the CurrentTask by the Editor.
        ' The COM interface for the CurrentTask does not have a Notify() interface accessible
        '  to respond to the change anyway.
        If _ScenarioEditing Then
            ' Templates added outside an active edit state are left as they are.
            If _Editor.EditState = esriEditState.esriStateEditing Then
                Dim anAnalysis As ICVAnalysis = _CVExt.ActiveAnalysis
                If anAnalysis IsNot Nothing Then
                    Dim edittempl As IEditTemplate
                    Dim layer As ICVLayer
                    For editidx As Integer = 0 To editTemplates.Count - 1
                        edittempl = DirectCast(editTemplates.get_Element(editidx), IEditTemplate)
                        layer = anAnalysis.Layers(edittempl.Layer.Name)
                        ' unassigned layers are valid layers in the CVLayers collection
                        ' fileGDB data stores in the Scenario mosaic

                        ' exclude linked layers despite an attempt to set the default value to the current
                        ' map name an error occurs
                        If layer IsNot Nothing AndAlso layer.IsDynamic AndAlso layer.IsLinked = False Then
                            Try
                                ' A failure on one template is swallowed so the rest of the
                                ' array is still processed.
                                edittempl.SetDefaultValue(AnalysisWorkspace.ScenarioFieldName, _Editor.Map.Name, True)
                            Catch
                                ' there are some odd layers (non-dynamic SDE) that I cannot force the default value.
                                ' ignore these layers.
                            End Try

                        End If
                    Next

                End If
            End If

        End If

    End Sub


    Private Sub _Editor_EditsSaved()
        ' Raised when either the saved or the stopped bit is set. IsScenario is worked out
        ' again from the current map, not taken from the session flags. Any exception,
        ' including one thrown by a subscriber, is dropped without a message, unlike the other
        ' handlers.
        If CBool(_Events And ecv_EditEvents.EditingStopped) OrElse CBool(_Events And ecv_EditEvents.EditingStopped) Then
            Try
                Dim arg As EditingStartedEventArgs = New EditingStartedEventArgs(_Editor.Map.Name)
                If _CVExt.ActiveAnalysis IsNot Nothing Then
                    arg.IsScenario = _CVExt.ActiveAnalysis.Scenarios.Contains(arg.MapName)
                End If
                ' fire an event for API users
                Call OnEditsSaved(arg)

            Catch

            End Try
        End If

    End Sub

#End Region

#Region " Class Variables "

    ' editing variables
    Private _Editor As IEditor

    ' 2nd workspace maintained during edit operation for CVA data
    Private _CVAWksp As IWorkspace


    Private _ScenarioEditing As Boolean
    ''' <summary>
    ''' Holds the edit workspace's "Database" connection property and is reset to "" when a
    ''' session stops. It is Nothing until the first edit session begins.
    ''' </summary>
    Private _sEditDatabase As String ' editing workspace name

    ' thisApp reference if needed
    Private _App As IApplication
    Private _CVExt As ICVApplication

    ' cached editing flags avoid repaid calls to the editor extension
    Private _bEditing As Boolean
    ''' <summary>
    ''' Holds arg.IsScenario from EditingStarted; it does not test whether the edit workspace is
    ''' the CVA database.
    ''' </summary>
    Private _bEditingCVWksp As Boolean

    ' event listeners - delegates
    '*************************************************************************************************
    ' The editor extension will contine to operate its event latching and
    ' simply copy analysis IDs to this class to allow cascade delete of bogus references
    ' during disaggregation processing.
    '*************************************************************************************************
    Private _Events As ecv_EditEvents
    Private _dOnStartEditingE As ESRI.ArcGIS.Editor.IEditEvents_OnStartEditingEventHandler
    Private _dOnStartOperationE As ESRI.ArcGIS.Editor.IEditEvents2_OnStartOperationEventHandler

    Private _dOnCreateFeatureE As ESRI.ArcGIS.Editor.IEditEvents_OnCreateFeatureEventHandler
    Private _dOnChangeFeatureE As ESRI.ArcGIS.Editor.IEditEvents_OnChangeFeatureEventHandler
    Private _dOnDeleteFeatureE As ESRI.ArcGIS.Editor.IEditEvents_OnDeleteFeatureEventHandler

    Private _dOnUndoE As ESRI.ArcGIS.Editor.IEditEvents_OnUndoEventHandler
    Private _dOnRedoE As ESRI.ArcGIS.Editor.IEditEvents_OnRedoEventHandler

    Private _dBeforeStopOperationE As ESRI.ArcGIS.Editor.IEditEvents2_BeforeStopOperationEventHandler
    Private _dOnStopOperationE As ESRI.ArcGIS.Editor.IEditEvents2_OnStopOperationEventHandler
    Private _dOnStopEditingE As ESRI.ArcGIS.Editor.IEditEvents_OnStopEditingEventHandler
    Private _dOnAbortE As ESRI.ArcGIS.Editor.IEditEvents2_OnAbortEventHandler
    Private _dBeforeStopEditingE As ESRI.ArcGIS.Editor.IEditEvents2_BeforeStopEditingEventHandler


#End Region

#Region " ArcEditorExt Lifecycle Interface "

    Public Sub New(ByVal App As ICVApplication)

        Try
            _CVExt = App
            _App = CType(App.Application, IApplication)
            ' get the ArcEditor Extension pointer
            Dim _uid As UID = New UIDClass
            ' Finds the editor by its ProgID. When that extension is absent, _Editor is
            ' Nothing and later calls on it fail.
            _uid.Value = ("esriEditor.Editor")
            Dim xt As IExtension = _App.FindExtensionByCLSID(_uid)
            _Editor = CType(xt, IEditor)

        Catch ex As Exception
            ' Construction errors are shown, not thrown, so the object can exist without an
            ' editor.
            Call CVError.ShowError(_CVExt.FormsManager.AppWindow, New ArcEventsException("Error Creating an ArcEditorExtEvents Class:", ex, ecv_ErrorLevel.Critical))
        End Try

    End Sub


    Public Sub Dispose()
        Try
            ' Unwiring errors are ignored so the references below are always released.
            Call UnWireEditorEvents()
        Catch
        Finally
            _App = Nothing

            _Editor = Nothing

        End Try

    End Sub

    Protected Overrides Sub Finalize()
        ' Dispose clears _Editor, so an object that was already disposed is not unwired again
        ' here.
        If _Editor IsNot Nothing Then
            Call Dispose()
        End If
        MyBase.Finalize()
    End Sub

#End Region

#Region " Workspace Editing Manager routines "

    Private Sub StartEditingCVAWksp()
        ' The editor may already be editing the CVA database itself. Then no second workspace
        ' is opened and _CVAWksp stays Nothing, so undo, redo and stop on it do nothing.
        If IsEditWkspCVA() = False Then
            ' Relies on an active analysis. With none, OpenCVAWksp returns Nothing and the
            ' next line throws, which EditingStarted reports as an error.
            _CVAWksp = OpenCVAWksp()
            ' Passing True turns on undo and redo for this workspace. UndoOperationCVAWksp and
            ' RedoOperationCVAWksp rely on that stack.
            DirectCast(_CVAWksp, IWorkspaceEdit).StartEditing(True)
        End If
    End Sub

    Private Sub UndoOperationCVAWksp()
        Try
            If _CVAWksp IsNot Nothing Then
                'Called by the edit module event -  Need to undo the operation on the adhoc CVA workspacewk
                Dim wksp As ESRI.ArcGIS.Geodatabase.IWorkspaceEdit = DirectCast(_CVAWksp, ESRI.ArcGIS.Geodatabase.IWorkspaceEdit)
                Dim hasUndos As Boolean = False
                wksp.HasUndos(hasUndos)
                If hasUndos Then
                    wksp.UndoEditOperation()
                End If
            End If
        Catch ex As Exception
            Throw New ArcEventsException("Undo Operation Error on CVAWorkspace", ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub

    Private Sub RedoOperationCVAWksp()
        Try
            If _CVAWksp IsNot Nothing Then
                'Called by the edit module event -  Need to redo the operation on the adhoc CVA workspace
                Dim wksp As ESRI.ArcGIS.Geodatabase.IWorkspaceEdit = DirectCast(_CVAWksp, ESRI.ArcGIS.Geodatabase.IWorkspaceEdit)
                Dim hasRedos As Boolean = False
                wksp.HasRedos(hasRedos)
                If hasRedos Then
                    wksp.RedoEditOperation()
                End If
            End If
        Catch ex As Exception
            Throw New ArcEventsException("Redo Operation error on CVAWorkspace", ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub

    Private Sub StopEditingCVAWksp(ByVal bSave As Boolean)
        Try
            If _CVAWksp IsNot Nothing Then
                ' store the edits on the CVAWorkspace and release the workspace
                DirectCast(_CVAWksp, IWorkspaceEdit).StopEditing(bSave)
                ' destroy the WS
                _CVAWksp = Nothing
            End If
        Catch ex As Exception
            Throw New ArcEventsException("Error saving edits on CVAWorkspace", ex, ecv_ErrorLevel.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' Plain text compare that ignores case, with no path normalisation.
    ''' "d:\plans\cvanalysis.gdb" matches "D:\Plans\CVAnalysis.gdb", but a trailing separator or
    ''' a relative path does not.
    ''' </summary>
    Private Function IsEditWkspCVA() As Boolean
        ' lower case compare
        If _sEditDatabase.ToLower = GetCVAWkspPath.ToLower Then
            Return True
        End If

        Return False

    End Function

    ' Open an adhoc "CVAnalysis.mdb" file as a personal GDB workspace found in the
    ' edit workspace list.
    Private Function GetCVAWkspPath() As String
        Dim analysis As ICVAnalysis = GetActiveAnalysis()

        If analysis Is Nothing Then
            Return ""
        Else
            ' Example: an analysis at "D:\Plans\Town" that uses an Access database gives
            ' "D:\Plans\Town\CVAnalysis.mdb", otherwise "D:\Plans\Town\CVAnalysis.gdb".
            If analysis.UsesAccessGDB Then
                Return IO.Path.Combine(analysis.Path, "CVAnalysis.mdb")
            Else
                Return IO.Path.Combine(analysis.Path, "CVAnalysis.gdb")

            End If

        End If

    End Function

    Private Function OpenCVAWksp() As IWorkspace
        Try
            Dim CVAnalysis As ICVAnalysis = GetActiveAnalysis()
            If CVAnalysis Is Nothing Then
                Return Nothing
            End If

            ' open up an adhoc workspace once for the life of the edit session.
            Dim propset As IPropertySet

            propset = New PropertySet()
            propset.SetProperty("Database", CObj(GetCVAWkspPath))
            Dim wksname As IWorkspaceName
            wksname = New WorkspaceName()
            ' Must agree with the extension picked in GetCVAWkspPath; both are chosen by
            ' UsesAccessGDB.
            If CVAnalysis.UsesAccessGDB Then
                wksname.WorkspaceFactoryProgID = "esriDataSourcesGDB.AccessWorkspaceFactory"
            Else
                wksname.WorkspaceFactoryProgID = "esriDataSourcesGDB.FileGDBWorkspaceFactory"
            End If
            wksname.ConnectionProperties = propset

            Return CType(DirectCast(wksname, IName).Open(), IWorkspace)

        Catch ex As Exception
            Throw New ArcEventsException("Error Opening CVAWorkspace", ex, ecv_ErrorLevel.Critical)
        End Try
    End Function


#End Region

#Region " Edit Template Manager "
    Public Sub InitializeEditTemplates(ByVal analysis As ICVAnalysis, ByVal scenarioName As String) Implements ICVEditorEvents.InitializeEditTemplates
        ' for all the dynamic layers in the editTemplate library, ensure that each of those
        ' has the scenario name appropriate for the active Scenario/Editor to
        ' ensure DBF data and FGDB/SDE/Coverage data end up in the edit session being used.
        ' If this is not feasible, provide massive unassignment to the unassigned scenario map.

        Dim layer As ILayer
        Dim ds As ESRI.ArcGIS.Geodatabase.IClass
        Dim templ As IEditTemplate
        Dim cvlayer As ICVLayer

        ' Assumes the editor supports IEditor3; otherwise ed3 is Nothing and reading
        ' TemplateCount throws.
        Dim ed3 As IEditor3 = TryCast(_Editor, IEditor3)
        For index As Integer = 0 To ed3.TemplateCount - 1
            templ = ed3.get_Template(index)
            layer = templ.Layer
            ' Layers that do not expose IClass are skipped, since their fields cannot be
            ' searched.
            ds = TryCast(layer, ESRI.ArcGIS.Geodatabase.IClass)
            If ds IsNot Nothing Then
                ' handle only dynamic layers
                If ds.FindField(AnalysisWorkspace.ScenarioFieldName) <> -1 Then
                    cvlayer = analysis.Layers(layer)
                    If cvlayer IsNot Nothing Then
                        If cvlayer.IsDynamic Then
                            Try
                                ' An error on one template is ignored so the remaining
                                ' templates are still set.
                                templ.SetDefaultValue(AnalysisWorkspace.ScenarioFieldName, scenarioName, False)
                            Catch
                            End Try
                        End If
                    End If
                End If
                cvlayer = Nothing
            End If
            templ = Nothing
        Next

    End Sub


#End Region

#Region " Feature Extraction "

    '***********************************************************
    ' Routines to extract the scenario attribute value from
    ' result feature members
    '***********************************************************
    Private Function GetScenarioTagFld(ByVal obj As ESRI.ArcGIS.Geodatabase.IObject) As Integer
        Dim fldindex As Integer = 0

        ' Tries "Scenario", then "SCENARIO". A result of -1 means neither exists, and callers
        ' treat the feature as untagged.
        fldindex = obj.Fields.FindField("Scenario")
        If fldindex < 0 Then
            fldindex = obj.Fields.FindField("SCENARIO")
        End If

        Return fldindex

    End Function

    Private Function GetScenarioTag(ByVal obj As ESRI.ArcGIS.Geodatabase.IObject) As String

        Dim fldindex As Integer = GetScenarioTagFld(obj)

        If fldindex = -1 Then
            Return ""
        End If

        Return GetFieldValue(obj, fldindex)

    End Function
    Private Function GetFieldValue(ByVal obj As ESRI.ArcGIS.Geodatabase.IObject, ByVal fldIndx As Integer) As String
        Dim obv As Object = obj.get_Value(fldIndx)
        ' Null field values come back as "", so callers cannot tell a null from an empty
        ' string.
        If Not Convert.IsDBNull(obv) Then
            Return Convert.ToString(obv)
        End If

        Return ""
    End Function

    ' keep here since the access of this tag is here also.
    Private Function GetActiveAnalysis() As ICVAnalysis
        Dim tUID As UID = Nothing
        tUID = New UIDClass
        tUID.Value = ("RenmeLix.MxExtension.MxExtension")
        ' Looks the main extension up on every call. If it is not loaded, CType yields Nothing
        ' and reading ActiveAnalysis throws.
        Return CType(_App.FindExtensionByCLSID(tUID), ICVApplication).ActiveAnalysis

    End Function


#End Region

#Region " Edit Session Manager "

    Private Sub SetEditingStarted(ByVal bCVWksp As Boolean, ByVal EditMapName As String)
        _bEditing = True
        _bEditingCVWksp = bCVWksp
        _EditMapName = EditMapName
    End Sub

    Private Sub SetEditingStopped()
        _bEditing = False
        _bEditingCVWksp = False
        _EditMapName = ""
    End Sub

#End Region

#Region " public properties "

    Public ReadOnly Property IsEditing() As Boolean Implements ICVEditorEvents.IsEditing
        Get
            Return _bEditing
        End Get
    End Property

    Public ReadOnly Property IsEditingCVWksp() As Boolean Implements ICVEditorEvents.IsEditingCVWksp
        Get
            Return _bEditingCVWksp
        End Get
    End Property

    Private _EditMapName As String = ""
    Public ReadOnly Property EditMapName() As String Implements ICVEditorEvents.EditMapName
        Get
            Return _EditMapName
        End Get
    End Property

    Public Property EditEvents() As ecv_EditEvents Implements ICVEditorEvents.EditEvents
        Get
            Return _Events
        End Get
        Set(ByVal Value As ecv_EditEvents)
            _Events = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads from the editor on each call and fails when _Editor is Nothing.
    ''' </summary>
    Public ReadOnly Property SelectionCount() As Integer Implements ICVEditorEvents.SelectionCount
        Get
            Return _Editor.SelectionCount
        End Get
    End Property


#End Region

#Region " Thin layer on top of arceditor events "

    '************************************************
    ' Public API events for class framework
    '************************************************
    Public Event EditingStarted As EditingStartedEventHandler Implements ICVEditorEvents.EditingStarted
    Protected Overridable Sub OnEditingStarted(ByVal e As EditingStartedEventArgs)
        RaiseEvent EditingStarted(Me, e)
    End Sub

    Public Event OperationAborted As OperationAbortedEventHandler Implements ICVEditorEvents.OperationAborted

    Protected Overridable Sub OnOperationAborted(ByVal e As EventArgs)
        RaiseEvent OperationAborted(Me, e)
    End Sub

    Public Event OperationBeforeStop As OperationBeforeStopEventHandler Implements ICVEditorEvents.OperationBeforeStop
    Protected Overridable Sub OnOperationBeforeStop(ByVal e As EventArgs)
        RaiseEvent OperationBeforeStop(Me, e)
    End Sub

    Public Event OperationRedone As OperationRedoneEventHandler Implements ICVEditorEvents.OperationRedone

    Protected Overridable Sub OnOperationRedone(ByVal e As EventArgs)
        RaiseEvent OperationRedone(Me, e)
    End Sub

    Public Event OperationStarted As OperationStartedEventHandler Implements ICVEditorEvents.OperationStarted

    Protected Overridable Sub OnOperationStarted(ByVal e As OperationStartedEventArgs)
        RaiseEvent OperationStarted(Me, e)
    End Sub

    Public Event OperationStopped As OperationStoppedEventHandler Implements ICVEditorEvents.OperationStopped

    Protected Overridable Sub OnOperationStopped(ByVal e As EventArgs)
        RaiseEvent OperationStopped(Me, e)
    End Sub

    Public Event OperationUndone As OperationUndoneEventHandler Implements ICVEditorEvents.OperationUndone

    Protected Overridable Sub OnOperationUndone(ByVal e As EventArgs)
        RaiseEvent OperationUndone(Me, e)
    End Sub

    '***********************************************************************************************
    ' Edit Events change data in the [CVAnalysis] workspace with the name of the scenario
    ' residing in the layers tags (tag = "Scenario").  If folks don't like these values, then simply
    ' mask these events and disallow editing on the fly.  Vector events will always be visible.
    '***********************************************************************************************
    Public Event RecordCreated As RecordCreatedEventHandler Implements ICVEditorEvents.RecordCreated

    Protected Overridable Sub OnRecordCreated(ByVal e As RecordEventArgs)
        RaiseEvent RecordCreated(Me, e)
    End Sub


    Public Event RecordDeleted As RecordDeletedEventHandler Implements ICVEditorEvents.RecordDeleted

    Protected Overridable Sub OnRecordDeleted(ByVal e As RecordEventArgs)
        RaiseEvent RecordDeleted(Me, e)
    End Sub

    Public Event RecordModified As RecordModifiedEventHandler Implements ICVEditorEvents.RecordModified

    Protected Overridable Sub OnRecordModified(ByVal e As RecordEventArgs)
        RaiseEvent RecordModified(Me, e)
    End Sub

    '**********************************************************
    ' pass edit session details to CVA for internal case switching
    '**********************************************************
    Public Event EditsSaved As EditsSavedEventHandler Implements ICVEditorEvents.EditsSaved

    Protected Overridable Sub OnEditsSaved(ByVal e As EditingStartedEventArgs)
        RaiseEvent EditsSaved(Me, e)
    End Sub

    Public Event EditingStopped As EditingStoppedEventHandler Implements ICVEditorEvents.EditingStopped
    Protected Overridable Sub OnEditingStopped(ByVal e As EditingStoppedEventArgs)
        RaiseEvent EditingStopped(Me, e)
    End Sub

#Region " CVGIS Events "

    Public Event BeforeMultipleRecordsCreated As BeforeMultipleRecordsCreatedEventHandler Implements ICVEditorEvents.BeforeMultipleRecordsCreated

    '***********************************************************************************************
    ' Public ArcEvent processing to publish edit events to the entire application
    ' some event args may have new definitions though based on the event.
    '***********************************************************************************************
    Public Sub RaiseBeforeMultipleRecordsCreated(dataset As IDataset) Implements ICVEditorEvents.RaiseBeforeMultipleRecordsCreated

        ' Event args are built only when someone has subscribed. The scenario name is always
        ' "" for this before event.
        If _ScenarioEditing AndAlso CBool(_Events And ecv_EditEvents.MultiRecordsCreated) Then
            Try
                If BeforeMultipleRecordsCreatedEvent IsNot Nothing Then
                    Dim CVDSProps As New CVDatasetProps(dataset, ecv_Valid.Unknown)  'valid is not used here
                    RaiseEvent BeforeMultipleRecordsCreated(Me, New MultipleRecordsEventArgs(CVDSProps, "", Nothing))
                End If
            Catch ex As Exception
                Call CVError.ShowError(_CVExt.FormsManager.AppWindow, New ArcEventsException("ArcEditorExt FeatureCreated Event Error:", ex, ecv_ErrorLevel.Critical))
            End Try
        End If

    End Sub




    Public Event AfterMultipleRecordsCreated As AfterMultipleRecordsCreatedEventHandler Implements ICVEditorEvents.AfterMultipleRecordsCreated

    '***********************************************************************************************
    ' Public ArcEvent processing to publish edit events to the entire application
    ' some event args may have new definitions though based on the event.
    '***********************************************************************************************
    Public Sub RaiseAfterMultipleRecordsCreated(dataset As IDataset, scenarioName As String) Implements ICVEditorEvents.RaiseAfterMultipleRecordsCreated

        If _ScenarioEditing AndAlso CBool(_Events And ecv_EditEvents.MultiRecordsCreated) Then
            Try
                If AfterMultipleRecordsCreatedEvent IsNot Nothing Then
                    Dim CVDSProps As New CVDatasetProps(dataset, ecv_Valid.Unknown)  'valid is not used here
                    RaiseEvent AfterMultipleRecordsCreated(Me, New MultipleRecordsEventArgs(CVDSProps, scenarioName, Nothing))
                End If
            Catch ex As Exception
                Call CVError.ShowError(_CVExt.FormsManager.AppWindow, New ArcEventsException("ArcEditorExt FeatureCreated Event Error:", ex, ecv_ErrorLevel.Critical))
            End Try
        End If

    End Sub

    Public Event RecordSetDeleted As RecordSetDeletedEventHandler Implements ICVEditorEvents.RecordSetDeleted

    '***********************************************************************************************
    ' Public ArcEvent processing to publish edit events to the entire application
    ' some event args may have new definitions though based on the event.
    '***********************************************************************************************
    Public Sub RaiseRecordSetDeleted(fromDataset As IDataset, scenarioName As String) Implements ICVEditorEvents.RaiseRecordSetDeleted

        If _ScenarioEditing AndAlso CBool(_Events And ecv_EditEvents.RecordSetDeleted) Then
            LogFile.Log("Delete Features ( EditorExtEvts::RaiseRecordSetDeleted )")

            Try
                ' Unlike the multiple-created events, this one also requires IsEditingCVWksp.
                If IsEditingCVWksp AndAlso RecordSetDeletedEvent IsNot Nothing Then
                    Dim CVDSProps As New CVDatasetProps(fromDataset, ecv_Valid.Unknown)  'valid is not used here
                    RaiseEvent RecordSetDeleted(Me, New MultipleRecordsEventArgs(CVDSProps, scenarioName, Nothing))
                End If

            Catch ex As Exception
                Call CVError.ShowError(_CVExt.FormsManager.AppWindow, New ArcEventsException("ArcEditorExt  Event Error:", ex, ecv_ErrorLevel.Critical))
            End Try
        End If

    End Sub
#End Region



#End Region

End Class
