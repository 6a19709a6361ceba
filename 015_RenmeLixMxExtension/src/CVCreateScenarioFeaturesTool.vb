Imports RenmeLix.Analysis
Imports RenmeLix.BasicUI
Imports RenmeLix.Utility
Imports System.Runtime.InteropServices

Imports ESRI.ArcGIS.ADF.CATIDs

Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.ADF

''' <summary>
''' Toggle tool that, while checked, adds a copy of each newly created feature to every other
''' scenario of the active analysis, setting each copy's scenario field to that scenario's name.
''' </summary>
<Guid("d07d4760-60d4-46e4-90f4-85183617994e"),
 ClassInterface(ClassInterfaceType.None),
 ProgId("RenmeLix.MxExtension.CVCreateScenarioFeaturesTool")>
Public NotInheritable Class CVCreateScenarioFeaturesTool
    Inherits CVBaseCommand

    Public Const ProgId As String = "RenmeLix.MxExtension.CVCreateScenarioFeaturesTool"

    Private m_editor As IEditor3
    Private _editEvents As ICVEditorEvents
    ''' <summary>
    ''' Shared by all instances. It is True only while copies are being created, so the
    ''' RecordCreated events those copies raise are ignored.
    ''' </summary>
    Private Shared _Editing As Boolean = False
    Private _active As Boolean
    Private _sketchFeat As IFeature

#Region "Registration stuff not really needed by this command"
    <ComRegisterFunction(), ComVisible(False)> _
    Private Shared Sub RegisterFunction(ByVal registerType As Type)
        ArcGISCategoryRegistration(registerType)
    End Sub

    <ComUnregisterFunction(), ComVisible(False)> _
    Private Shared Sub UnregisterFunction(ByVal registerType As Type)
        ArcGISCategoryUnregistration(registerType)
    End Sub

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        MxCommands.Register(String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID))
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        MxCommands.Unregister(String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID))
    End Sub
#End Region

    Public Sub New()
        MyBase.New("CV_CreateScenarioFeaturesTool", "Create New Feature( All Scenarios )", "cvtoolbar_createnewtool.bmp")
        _sDefaultMessage = "Creates a new feature in each scenario"
        _sMessage = "Creates a new feature in each scenario"
        _sToolTip = "Create New Feature (All Scenarios)"
        _iHelpContextId = 4
    End Sub

    Public Shared ReadOnly Property Editing() As Boolean
        Get
            Return _Editing
        End Get
    End Property

    Public Overrides Sub OnCreate(ByVal hook As Object)
        MyBase.OnCreate(hook)
        Dim uid As UID = New UIDClass
        uid.Value = "esriEditor.Editor"
        ' Stays Nothing if no editor extension is found; Enabled checks for that.
        m_editor = TryCast(_Application.FindExtensionByCLSID(uid), IEditor3)
        _editEvents = Extension.EditorEvents
    End Sub

    ''' <summary>
    ''' Handlers are detached here as well, with errors ignored, in case the tool was still checked
    ''' when it was collected.
    ''' </summary>
    Protected Overrides Sub Finalize()
        _active = False
        If (Not _editEvents Is Nothing) Then
            Try
                RemoveHandler _editEvents.EditingStopped, AddressOf _editEvents_EditingStopped
                RemoveHandler _editEvents.RecordCreated, AddressOf EditorEvents_RecordCreated
                _editEvents = Nothing
            Catch
            End Try
        End If
        m_editor = Nothing
        _Application = Nothing
        MyBase.Finalize()
    End Sub

    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Dim bEnabled As Boolean = False

            ' Needs an active edit session and a current template whose layer is a dynamic,
            ' unlinked scenario layer.
            If MyBase.Enabled AndAlso (Not m_editor Is Nothing) AndAlso m_editor.EditState = esriEditState.esriStateEditing AndAlso (Not m_editor.CurrentTemplate Is Nothing) Then
                bEnabled = OKToDuplicateFeatures(m_editor.CurrentTemplate.Layer)
            End If

            Return bEnabled
        End Get
    End Property

    Public Overrides Sub OnClick()
        ' Each click flips between attaching and detaching the handlers, and Checked reports the
        ' result.
        Me._active = Not Me._active
        If (Me._active) Then
            AddHandler _editEvents.EditingStopped, AddressOf _editEvents_EditingStopped
            AddHandler _editEvents.RecordCreated, AddressOf EditorEvents_RecordCreated
        Else
            RemoveHandler _editEvents.EditingStopped, AddressOf _editEvents_EditingStopped
            RemoveHandler _editEvents.RecordCreated, AddressOf EditorEvents_RecordCreated
        End If
    End Sub

    Private Sub _editEvents_EditingStopped(ByVal sender As Object, ByVal e As EditingStoppedEventArgs)
        Try
            ' Ending the edit session unchecks the tool, so it must be clicked again in the next
            ' session.
            _active = False
            RemoveHandler _editEvents.EditingStopped, AddressOf _editEvents_EditingStopped
            RemoveHandler _editEvents.RecordCreated, AddressOf EditorEvents_RecordCreated
        Catch
        End Try
    End Sub

    Private Sub EditorEvents_RecordCreated(ByVal sender As Object, ByVal e As RecordEventArgs)
        ' Guards against re-entry, because CreateFeature and Store below raise this same event,
        ' and skips the features the all-scenarios edit task creates in every scenario itself.
        If _Editing OrElse CVCreateScenarioFeatures.Editing Then Exit Sub

        ' -- default values won't be set when using this tool, also sketch won't be valid until tool is finished.
        CreateFeaturesOtherScenarios(TryCast(e.Row, IFeature))
    End Sub

    Private Sub CreateFeaturesOtherScenarios(ByVal featNew As IFeature)
        Dim bCopyingFields As Boolean = False
        Try
            If featNew Is Nothing Then Exit Try

            Dim editLayer As IEditTemplate = m_editor.CurrentTemplate
            Dim fc As IFeatureClass = DirectCast(editLayer.Layer, IFeatureLayer).FeatureClass

            ' Compares class objects by reference, not by name.
            If fc Is TryCast(featNew.Class, IFeatureClass) Then
                ' -- The common case is that the new feature is created on the edit layer
                ' -- In this case, we need to do nothing because the calling event is getting 
                ' -- called twice. Once when the feature is created,
                ' -- then again after it has been linked.
                If Not Enabled Then Exit Try
            Else
                ' -- If the new feature is created on a layer other than the edit layer
                ' -- then bail if the layer isn't dynamic or is disconnected.
                Dim fLyr As IFeatureLayer = GetFeatureLayerFromAOClass(featNew.Class)
                ' A feature on another layer is copied only if that layer is in the map and is a
                ' dynamic, unlinked scenario layer.
                If (fLyr Is Nothing) OrElse (Not OKToDuplicateFeatures(fLyr)) Then
                    Exit Try
                End If
                fc = TryCast(featNew.Class, IFeatureClass)
                ' Copies take their field values from the source feature instead of the template
                ' defaults.
                bCopyingFields = True
            End If

            Using releaser As New ComReleaser
                ' -- Test to see if the layer is in the scenario workspace
                Dim scnFldIndex As Integer = fc.FindField(AnalysisWorkspace.ScenarioFieldName)
                If scnFldIndex = -1 Then Exit Try

                Dim scenarios As ICVScenarioCollection = Extension.ActiveAnalysis.Scenarios

                ' Set before the first CreateFeature. Finally clears it on every exit path,
                ' including errors and early exits.
                _Editing = True

                ' Taken once, before the loop, and used for every copy made from the template.
                Dim geom As IGeometry = featNew.ShapeCopy
                Dim featNextScn As IFeature
                For Each scenario As ICVScenario In scenarios
                    ' The scenario whose name matches the map name, compared without regard to
                    ' case, gets no copy.
                    If String.Compare(scenario.Name, m_editor.Map.Name, True) <> 0 Then
                        featNextScn = fc.CreateFeature
                        If bCopyingFields Then
                            ' --when copying from a non edit feature we want set the shape and copy the fields from newFeature
                            ' --The default values on the edit template won't get copied except for those fields also on newFeature.
                            RenmeLix.Analysis.ArcHelper.CopyFieldValues(DirectCast(featNew, IRow), DirectCast(featNextScn, IRow))
                        Else
                            ' --when creating normally (on the edit layer), just set the shape and default values
                            featNextScn.Shape = geom
                            editLayer.SetDefaultValues(featNextScn)
                        End If
                        ' --set the scenario field value to the name of the scenario, then store.
                        featNextScn.set_Value(scnFldIndex, scenario.Name)
                        featNextScn.Store()
                        ' Each copy's COM object is released when the Using block ends.
                        releaser.ManageLifetime(featNextScn)
                    End If
                Next
            End Using
        Catch ex As Exception
            ' The error is shown and not rethrown. No edit operation wraps these copies, so copies
            ' stored before the failure are left in place.
            CVError.ShowError(Nothing, New ExtensionException( _
             "Error: Create Scenario Features Edit Tool", _
             ex, ecv_ErrorLevel.Critical))
        Finally
            _Editing = False
        End Try
    End Sub

    Public Overrides ReadOnly Property Checked() As Boolean
        Get
            Return Me._active
        End Get
    End Property

    ''' <summary>
    ''' True only when the layer has the scenario field and the active analysis knows the layer as
    ''' dynamic and not linked. A layer that is not an IClass gives False.
    ''' </summary>
    Private Function OKToDuplicateFeatures(ByVal aoLyr As ILayer) As Boolean
        Dim ret As Boolean = False

        Dim ObjCls As IClass = TryCast(aoLyr, IClass)
        If Not ObjCls Is Nothing Then
            Dim aoFldIndex As Integer = ObjCls.FindField(AnalysisWorkspace.ScenarioFieldName)
            If aoFldIndex <> -1 Then
                Dim cvlyr As ICVLayer = Extension.ActiveAnalysis.Layers(aoLyr)
                If Not cvlyr Is Nothing Then
                    ret = Not cvlyr Is Nothing AndAlso (cvlyr.IsDynamic AndAlso Not cvlyr.IsLinked)
                End If
            End If
        End If

        Return ret
    End Function

    Private Function GetFeatureLayerFromAOClass(ByVal objCls As IObjectClass) As IFeatureLayer
        Dim fLyr As IFeatureLayer
        Dim ReturnVal As IFeatureLayer = Nothing

        ' Returns the first feature layer in the map whose feature class is the same object, or
        ' Nothing when none matches.
        For Each iLyr As ILayer In RenmeLix.Analysis.ArcHelper.GetLayerArray(TryCast(m_editor.Map, IBasicMap), "{40A9E885-5533-11d0-98BE-00805F7CED21}")
            fLyr = TryCast(iLyr, IFeatureLayer)
            If Not fLyr Is Nothing Then
                If fLyr.FeatureClass Is TryCast(objCls, IFeatureClass) Then
                    ReturnVal = fLyr
                    Exit For
                End If
            End If
        Next

        fLyr = Nothing
        Return ReturnVal
    End Function
End Class
