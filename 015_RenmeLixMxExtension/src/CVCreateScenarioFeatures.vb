' An ArcMap edit task that, when a sketch is finished, stores one copy of the sketched shape per
' scenario of the active analysis and writes that scenario's name into the copy's scenario field.
' Activate keeps the editor only when an analysis is open and the editor is editing that
' analysis's workspace. Otherwise it hands control back to the previous task. OnFinishSketch wraps
' all inserts in one edit operation so they undo together. It also raises the shared Editing flag
' meanwhile, which the record-created handler in CVCreateScenarioFeaturesTool checks so it skips
' these inserts.
Imports RenmeLix.Analysis
Imports RenmeLix.BasicUI
Imports RenmeLix.Utility

Imports ESRI.ArcGIS.ADF

Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

<System.Runtime.InteropServices.ComVisible(True), _
 System.Runtime.InteropServices.Guid("260F78C5-B312-436C-A318-43C4D76BA74E"), _
 System.Runtime.InteropServices.ProgId("RenmeLix.MxExtension.CreateScenarioFeatures")> _
Public Class CVCreateScenarioFeatures
    Implements IEditTask
    Implements ICreateFeatureTask 

    Private _editor As IEditor

    ''' <summary>
    ''' Shared across all instances and true only while OnFinishSketch is inserting features.
    ''' Finally resets it even when an insert fails.
    ''' </summary>
    Private Shared _Editing As Boolean = False

    Public Const ClassId As String = "260F78C5-B312-436C-A318-43C4D76BA74E"
    Public Const InterfaceId As String = "A97D0F8B-71D2-4910-87D8-2FCF88A578FD"
    Public Const EventsId As String = "D7B0CFA8-C365-4EE0-A0A1-AE6505DBDF8C"
    Public Const ProgId As String = "RenmeLix.MxExtension.CreateScenarioFeatures"

#Region "Edit task registration"
    ''' <summary>
    ''' Adds the class to the ArcGIS edit task category so the editor lists it, and Unreg removes it
    ''' again.
    ''' </summary>
    <System.Runtime.InteropServices.ComRegisterFunction()> _
    Public Shared Sub Reg(ByVal regKey As String)
        ESRI.ArcGIS.ADF.CATIDs.EditTasks.Register(regKey)
    End Sub

    <System.Runtime.InteropServices.ComUnregisterFunction()> _
    Public Shared Sub Unreg(ByVal regKey As String)
        ESRI.ArcGIS.ADF.CATIDs.EditTasks.Unregister(regKey)
    End Sub

#End Region

    Public Shared ReadOnly Property Editing() As Boolean
        Get
            Return _Editing
        End Get
    End Property

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub OnDeleteSketch() Implements ESRI.ArcGIS.Editor.ICreateFeatureTask.OnDeleteSketch, IEditTask.OnDeleteSketch
    End Sub

    Public Sub OnFinishSketch() Implements ICreateFeatureTask.OnFinishSketch, IEditTask.OnFinishSketch
        ' Records whether an edit operation is open, so the Catch aborts only an operation this
        ' call started.
        Dim bStartOp As Boolean = False
        Try
            Dim sketchFC As IFeatureClass = DirectCast(_editor, IEditLayers).CurrentLayer.FeatureClass
            Dim scnFldIndex As Integer = sketchFC.FindField(AnalysisWorkspace.ScenarioFieldName)
            ' Layers without the scenario field are ignored, so no features are created and no
            ' operation starts.
            If scnFldIndex <> -1 Then
                Dim editSketch As IEditSketch = DirectCast(_editor, IEditSketch)

                Dim scenarios As ICVScenarioCollection = ArcHelper.GetS360Extension(_editor.Parent).ActiveAnalysis.Scenarios

                _editor.StartOperation()
                _Editing = True
                bStartOp = True

                Dim newFeats As IFeature
                ' Example: with three scenarios, three features with the same geometry are stored,
                ' one per scenario name, all in a single undo step.
                For Each scenario As ICVScenario In scenarios
                    newFeats = sketchFC.CreateFeature
                    newFeats.Shape = editSketch.Geometry
                    newFeats.set_Value(scnFldIndex, scenario.Name)
                    newFeats.Store()
                Next
                _editor.StopOperation("New Feature (All Scenarios)")
                bStartOp = False
                ' Redraws only the geography phase so the new features appear.
                DirectCast(_editor.Map, IActiveView).PartialRefresh(esriViewDrawPhase.esriViewGeography, Nothing, Nothing)
            End If
        Catch ex As Exception
            ' Rolls back features already stored, so a failure part-way through leaves no partial
            ' set.
            If bStartOp Then _editor.AbortOperation()
            CVError.ShowError(Nothing, New ExtensionException( _
             "Error: Activating Create Scenario Features Edit Task", _
             ex, ecv_ErrorLevel.Critical))
        Finally
            _Editing = False
        End Try
    End Sub

    Public Sub Deactivate() Implements ICreateFeatureTask.Deactivate, IEditTask.Deactivate
        _editor = Nothing
    End Sub

    Public Sub Activate(ByVal Editor As ESRI.ArcGIS.Editor.IEditor, _
                         ByVal oldTask As ESRI.ArcGIS.Editor.IEditTask) _
                         Implements ICreateFeatureTask.Activate, IEditTask.Activate
        Dim startWorkspace As AnalysisWorkspace = Nothing
        Try
            ' Without the forms manager there is no extension to consult, so the previous task is
            ' restored and this task never takes over.
            If CVFormsManager.Instance Is Nothing Then
                Editor.CurrentTask = oldTask
                Exit Sub
            End If

            'Get open analysis workspace, if any
            Dim ext As ICVApplication = CVFormsManager.Instance.Extension
            ' The wrapper is created even when ActiveAnalysis is null, and Finally disposes it on
            ' every path.
            startWorkspace = New AnalysisWorkspace(ext.ActiveAnalysis)
            If (Not ext.ActiveAnalysis Is Nothing) Then
                ' This is a reference comparison, so the task runs only when the editor edits
                ' exactly this workspace object.
                If (Not Editor.EditWorkspace Is startWorkspace.AOWorkspace) Then
                    Editor.CurrentTask = oldTask 'not our workspace, so don't edit
                Else
                    ' Keeping the editor here is what lets OnFinishSketch act. Every other path
                    ' reverts to oldTask and leaves _editor unset.
                    _editor = Editor
                End If
            Else
                Editor.CurrentTask = oldTask ' no analysis open
            End If
        Catch ex As Exception
            CVError.ShowError(Nothing, New ExtensionException( _
             "Error: Activating Create Scenario Features Edit Task", _
             ex, ecv_ErrorLevel.Critical))
            ' On failure the editor goes back to the previous task, so editing stays usable.
            Editor.CurrentTask = oldTask
        Finally
            If (Not startWorkspace Is Nothing) Then
                startWorkspace.Dispose()
                startWorkspace = Nothing
            End If
        End Try
    End Sub

    Public ReadOnly Property Name() As String Implements ICreateFeatureTask.Name, IEditTask.Name
        Get
            Return "Create New Feature( All Scenarios )"
        End Get
    End Property

End Class
