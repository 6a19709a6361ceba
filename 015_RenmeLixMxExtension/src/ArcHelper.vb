Imports RenmeLix.Analysis
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.systemUI
Imports RenmeLix.Utility
Imports RenmeLix.BasicUI
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.ADF
Imports ESRI.ArcGIS.GeoDatabaseUI
Imports System.Threading

''' <summary>
''' Various helper functions.
''' </summary>
''' <remarks></remarks>
Public Class ArcHelper

#Region "ArcMap Editor"
    ''' <summary>
    ''' Returns the ArcMap Editor extension, or throws ArcException when it cannot be found or cast.
    ''' </summary>
    Public Shared Function GetEditorExt(ByVal app As IApplication) As IEditor
        Try
            Dim ext As IExtension = RenmeLix.Analysis.ArcHelper.FindMxExtension(app, "esriEditor.Editor")
            If ext Is Nothing Then Throw New ArcException("Can't find ArcMap Editor extension", ecv_ErrorLevel.Fatal)
            Return CType(ext, IEditor)
        Catch ex As Exception
            ' This catch also wraps the "can't find" exception above, so callers always get an
            ' ArcException whose inner exception holds the cause.
            Throw New ArcException("Error getting ArcMap Editor extension", ex, ecv_ErrorLevel.Fatal)
        End Try
    End Function

    ''' <summary>
    ''' Start a normal ArcMap edit session, in this case, via CV
    ''' </summary>
    ''' <param name="scenario">
    ''' Scenario whose workspace should be edited</param>
    ''' <remarks>
    ''' Start a normal ArcMap edit session, in this case, via RenmeLix.
    ''' Typically, we use this to edit the temp workspace for dynamic layers.
    ''' </remarks>
    Public Shared Sub StartEditingScenario(ByVal scenario As ICVScenario)
        Dim workspace As AnalysisWorkspace = Nothing
        Try
            'assure the current scenario is also the displayed data frame
            scenario.Analysis.Document.ActivateMap(scenario.Name)

            Dim aWksp As IWorkspace = Nothing
            Dim app As IApplication = scenario.Analysis.Document.Document.Parent
            ' Find the Analysis Extension
            Dim Analysis_Exec As ICVApplication = Nothing
            Analysis_Exec = RenmeLix.MxExtension.ArcHelper.GetS360Extension(app)
            Using rm As New ComReleaser
                Dim sODScenario As String
                Try
                    ' Get a snapshot of the active analysis from analysis extension
                    ' - this operation will also initialized ArcAnalysisWKSP file with the current analysis
                    ' * This WKSP object is disposed (which deletes the underlying data stores in temp directory)
                    ' * upon Shutdown of the extension, or during ResetArcAnalyst Processing.
                    workspace = New AnalysisWorkspace(Analysis_Exec.ActiveAnalysis)
                    rm.ManageLifetime(workspace)
                    ' Get Edit workspace from the temp work space
                    aWksp = workspace.AOWorkspace

                    StartArcEditing(app, aWksp)

                Catch e1 As Exception

                    'Workaround when the AOWorkspace can't be used:
                    'get the workspace from the first dynamic layer; use this workspace for editing

                    For Each layer As ICVLayer In scenario.Analysis.Layers
                        ' Only the first dynamic layer's workspace is used. GetWorkspace returns
                        ' Nothing if that layer is not a dataset.
                        If layer.IsDynamic Then
                            aWksp = GetWorkspace(layer)
                            Exit For
                        End If
                    Next
                    ' If no dynamic layer exists, aWksp keeps whatever was set before the failure,
                    ' possibly Nothing. A failure here raises WorkspaceNotAvailableException and
                    ' the outer handler turns it into a message.
                    StartArcEditing(app, aWksp)
                End Try

                sODScenario = scenario.Name
                For Each layer As ICVLayer In scenario.Analysis.Layers
                    Dim lyr As Object = layer.GetArcLayer(sODScenario)
                    If layer.IsDynamic AndAlso Not layer.IsLinked Then
                        ' Every dynamic, unlinked layer must implement ITableDefinition. Otherwise
                        ' this cast throws outside the inner Try and the whole call ends in
                        ' ArcException.
                        Dim tableDefinition = CType(lyr, ITableDefinition)
                        Dim expression = ""
                        ' With an empty scenario name no definition expression is set, so the
                        ' layer is not filtered to any scenario.
                        If sODScenario <> "" Then
                            expression = AnalysisWorkspace.GetScenarioDefinition(sODScenario)
                            If TypeOf tableDefinition Is IDataset Then
                                Dim dataSet As IDataset = CType(tableDefinition, IDataset)
                                Try
                                    ' The expression is qualified with the dataset's browse name,
                                    ' so "X=Y" becomes "<BrowseName>.X=Y" before any Oracle
                                    ' quoting.
                                    expression = dataSet.BrowseName & "." & expression
                                    If layer.SourceProps.WorkspaceProperties.Type = ecv_WorkspaceType.SDE Then
                                        'RCM_VERSION values in oracle are strings
                                        Dim expArray As String() = expression.Split("="c)
                                        ' Example: "A.B=C" becomes "A.B" = C, with the left side
                                        ' in double quotes. Text after a second "=" is dropped.
                                        ' With no "=" at all, expArray(1) throws, the catch below
                                        ' swallows it, and the layer's definition is left
                                        ' unchanged.
                                        expression = """" & expArray(0) & """" & " = " & expArray(1)
                                    End If
                                    tableDefinition.DefinitionExpression = expression
                                Catch ex As Exception
                                    'Do nothing here, can silently fail to not set the expression if the layer is not a database layer
                                End Try
                            End If
                        End If
                    End If
                Next
            End Using

            'Reload the templates:  the user may have edited a previous scenario
            'beyond the initial template.
            scenario.Analysis.Application.EditorEvents.InitializeEditTemplates(scenario.Analysis, scenario.Name)
        Catch ex As WorkspaceNotAvailableException
            ' In the shown code this comes from the fallback StartArcEditing call. It is shown to
            ' the user rather than rethrown, so the caller returns normally with no edit session.
            Dim msg As String = "The Scenario 360 Geodatabase for dynamic layers is not available to edit." & System.Environment.NewLine
            msg &= "Check that at least one layer is dynamic and " & System.Environment.NewLine
            msg &= "that the datasource for each layer is correct."
            CVError.ShowError(Nothing, msg, ex, ecv_ErrorLevel.Critical)
        Catch ex As Exception
            Throw New ArcException("Error Starting CV Edit session...", ex, ecv_ErrorLevel.Fatal)
        Finally
            If workspace IsNot Nothing Then workspace.Dispose()
            workspace = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Starts an ArcMap edit session on aWksp. It then shows the Editor toolbar, selects the create
    ''' feature tool and opens the Create Features window.
    ''' </summary>
    Public Shared Sub StartArcEditing(ByVal app As IApplication, ByVal aWksp As IWorkspace)
        Try
            ' Start Editing workspace file with a CV resource
            GetEditorExt(app).StartEditing(aWksp)
        Catch ex As Exception
            ' Wrapping the failure as WorkspaceNotAvailableException lets StartEditingScenario
            ' show a message instead of raising a fatal ArcException.
            Throw New WorkspaceNotAvailableException("Can't start editing", ex, ecv_ErrorLevel.Critical)
        End Try
        ' The toolbar, tool and window steps run only after editing has started. Their failures
        ' are ignored, so a started edit session is never reported as failed.
        Try
            'automatically show the Editor toolbar
            RenmeLix.Analysis.ArcHelper.ShowToolbar(app, "{605F0528-1B64-4862-93B1-484A2C534EA3}", esriDockFlags.esriDockShow)

            'Set the current tool to the standard create feature tool
            SetCurrentTool(app, "{9EBF3A1E-D0C0-11D0-802D-0000F8037368}")

            'automatically show the Create Features dialog
            ShowCreateFeatureWindow(app, True)
        Catch ex As Exception

        End Try

    End Sub

    Public Shared Function GetEditorEnabled(ByVal app As IApplication) As Boolean
        ' Only esriStateEditing counts; any other edit state returns False.
        If GetEditorExt(app).EditState = esriEditState.esriStateEditing Then
            Return True
        End If
        Return False
    End Function

    Public Shared Sub ShowCreateFeatureWindow(ByVal app As IApplication, ByVal makeVisible As Boolean)
        Dim dw As IDockableWindow = RenmeLix.Analysis.ArcHelper.GetDockableWindow(app, "esriEditor.CreateFeatureDockWin")
        ' A missing Create Features window is ignored.
        If dw IsNot Nothing Then
            dw.Show(makeVisible)
        End If
    End Sub
#End Region

#Region "mxd file functions"
    ''' <summary>
    ''' Open a map document (mxd) file in ArcMap.
    ''' </summary>
    ''' <param name="app">The ArcMap application</param>
    ''' <param name="sFullPath">full file and path name.</param>
    ''' <returns>True if the document was opened.</returns>
    ''' <remarks></remarks>
    Public Shared Function LoadCVMxd(ByVal app As IApplication, ByVal sFullPath As String) As Boolean
        Dim retValue As Boolean = False

        Try
            app.OpenDocument(sFullPath)
            ' DoEvents lets pending window messages run before the caller continues with the newly
            ' opened document.
            System.Windows.Forms.Application.DoEvents()
            ' Failures throw, so this function never returns False.
            retValue = True
        Catch e As Exception
            Throw New ArcException("Cannot open mxd", e, ecv_ErrorLevel.Fatal)
        End Try
        Return retValue
    End Function

    Public Shared Function SaveMxd(ByVal app As IApplication) As Boolean
        ' Save the current mxd, if there is one.   If that fails, return false.  
        Try
            ' Errors from SaveDocument are ignored. Success is judged by the dirty flag
            ' afterwards, so a failed save returns False.
            app.SaveDocument()
        Catch
        End Try
        ' Verify that our save was successful.
        Return Not GetMxDocDirty(CType(app.Document, IMxDocument))
    End Function

    ''' <summary>
    ''' Save the current mxd as another name in the given directory 
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function SaveAsCVMxd(ByVal app As IApplication, ByVal sPath As String, ByVal sFileNameNoExt As String) As Boolean
        Dim retValue As Boolean = False
        Try
            ' IsAnalysis is set before the save and stays set even if the save throws.
            CVState.Instance.IsAnalysis = True
            Dim fPath As String = IO.Path.Combine(sPath, sFileNameNoExt & ".mxd")
            app.SaveAsDocument(fPath, False)
            retValue = True
        Catch e As Exception
            Throw New ArcException("Can't save mxd: " & System.Environment.NewLine & sPath & sFileNameNoExt & ".mxd", e, ecv_ErrorLevel.Fatal)
        End Try
        Return retValue
    End Function
#End Region

#Region "Extensions"

    Public Shared Function GetS360Extension(ByVal app As ESRI.ArcGIS.Framework.IApplication) As ICVApplication
        ' DirectCast throws if the extension found does not implement ICVApplication.
        Return DirectCast(RenmeLix.Analysis.ArcHelper.FindMxExtension(app, "RenmeLix.MxExtension.MxExtension"), ICVApplication)
    End Function

    ''' <summary>
    ''' Set the current ArcMap command.
    ''' </summary>
    ''' <param name="app">the arcmap application</param>
    ''' <param name="sUID">UID of the command to be set as the current tool.</param>
    ''' <remarks>
    ''' Unfortunately there is one 'blixxey' you should be aware of. If you call SetCurrentTool from the constructor of your Command class, 
    ''' you will find that the call fails if Visual Studio is attached to the process (Debug>Attach...>ArcMap.Exe). It does not fail in an installed situation.
    ''' </remarks>
    Public Shared Sub SetCurrentTool(ByVal app As IApplication, ByVal sUID As String)
        Try
            Dim uidAction As IUID
            uidAction = New UIDClass
            uidAction.Value = sUID
            Dim commandItem As ICommandItem = app.Document.CommandBars.Find(uidAction, False, False)
            app.CurrentTool = commandItem
        Catch ex As Exception
            Throw New ArcException("Error Executing ArcMap command: " & sUID, ex, ecv_ErrorLevel.Fatal)
        End Try
    End Sub

    ''' <summary>
    ''' Return true if the current tool UID matches the parameter. 
    ''' </summary>
    ''' <param name="app"></param>
    ''' <param name="sUID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function IsCurrentTool(ByVal app As IApplication, ByVal sUID As String) As Boolean
        Try
            If app.CurrentTool Is Nothing Then Return False
            ' The comparison is exact and case-sensitive, so sUID must use the same braces and
            ' letter case as the tool's UID value.
            Return CType(app.CurrentTool.ID, IUID).Value.ToString = sUID

        Catch ex As Exception
            Throw New ArcException("Error Checking For ArcMap command: " & sUID, ex, ecv_ErrorLevel.Fatal)
        End Try
    End Function
#End Region

#Region "Data Frames (maps)"
    ''' <summary>
    ''' Makes Map match TempMap's layers, tables, spatial reference, units and reference scale, then
    ''' refreshes the TOC. Returns True or throws.
    ''' </summary>
    Public Shared Function ConformDataFrame(ByVal analysis As ICVAnalysis, ByVal Map As IMap, ByVal TempMap As IMap) As Boolean
        Try
            ' Layers and tables are conformed first; the spatial reference, units and reference
            ' scale are then copied from TempMap.
            RenmeLix.Analysis.ArcHelper.ConformLayers(analysis, CType(Map, IBasicMap), CType(TempMap, IBasicMap))
            RenmeLix.Analysis.ArcHelper.ConformTables(analysis, CType(Map, IBasicMap), CType(TempMap, IBasicMap))

            ' The map takes TempMap's spatial reference when its own is missing, unknown, or not
            ' equal to TempMap's.
            If Map.SpatialReference Is Nothing Or TypeOf Map.SpatialReference Is IUnknownCoordinateSystem _
            Or Not RenmeLix.Analysis.ArcHelper.SpatialRefsEqual(DirectCast(Map.SpatialReference, ISpatialReferenceInfo), DirectCast(TempMap.SpatialReference, ISpatialReferenceInfo)) Then
                Map.SpatialReference = TempMap.SpatialReference
            End If

            If Map.MapUnits <> TempMap.MapUnits Then Map.MapUnits = TempMap.MapUnits
            If Map.DistanceUnits <> TempMap.DistanceUnits Then Map.DistanceUnits = TempMap.DistanceUnits
            If Map.ReferenceScale <> TempMap.ReferenceScale Then Map.ReferenceScale = TempMap.ReferenceScale

            analysis.Document.RefreshTOC(Map)
            Return True
        Catch ex As Exception
            Throw New ArcException("Error conforming dataframe", ex, ecv_ErrorLevel.Fatal)
        End Try
    End Function

    Public Shared Function GetDataFrame(ByVal doc As IMxDocument, ByVal iDataFrameIndex As Integer) As IMap
        Dim maps As IMaps = Nothing
        Try
            maps = doc.Maps

            ' An out-of-range index, including a negative one, returns Nothing rather than
            ' throwing, so callers must check for Nothing.
            If iDataFrameIndex >= 0 And iDataFrameIndex <= maps.Count - 1 Then
                Return maps.Item(iDataFrameIndex)
            Else
                Return Nothing
            End If
        Catch ex As Exception
            Throw New ArcException("Get DataFrame Error", ex, ecv_ErrorLevel.Fatal)
        End Try
    End Function

    Public Shared Function GetDataFrame(ByVal doc As IMxDocument, ByVal sDataFrameName As String) As IMap
        Dim maps As IMaps = Nothing
        Try
            maps = doc.Maps
            Dim i As Integer = 0
            For i = 0 To maps.Count - 1
                ' The match is case-sensitive and the first frame with that name wins. Nothing is
                ' returned when none match, and a Nothing name throws ArcException.
                If sDataFrameName.Equals(maps.Item(i).Name) Then
                    Return maps.Item(i)
                End If
            Next
        Catch ex As Exception
            Throw New ArcException("Get DataFrame Error", ex, ecv_ErrorLevel.Fatal)
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Gets the current data frame extent
    ''' </summary>
    ''' <param name="doc">mxdocument</param>
    ''' <param name="bVisibleExtent">If true, will return the current visible extent.  If false (typical case), will return the full extent.</param>
    ''' <returns>CVExtent</returns>
    ''' <remarks>Returns CVExtent.  Shows any error and then returns an empty extent.</remarks>
    Public Shared Function GetDataFrameExtent(ByVal doc As IMxDocument, ByVal aSpatialRef As ISpatialReference, ByVal bVisibleExtent As Boolean) As ICVExtent
        'Returns a CV Extent
        Dim ext As ICVExtent = New CVExtent
        Dim env As IEnvelope
        Try
            env = RenmeLix.Analysis.ArcHelper.GetDataFrameExtent(doc.FocusMap, bVisibleExtent)

            ' if the spatial reference is not 'Unknown" project to the given spatial ref
            If (aSpatialRef IsNot Nothing) AndAlso (env.SpatialReference IsNot Nothing) AndAlso (TypeOf env.SpatialReference IsNot IUnknownCoordinateSystem) Then
                env.Project(aSpatialRef)
            End If
            ext = New CVExtent(env.XMin, env.YMin, env.XMax, env.YMax)
        Catch ex As Exception
            ' Errors are shown, not rethrown, so callers receive an empty CVExtent on failure.
            ext = New CVExtent
            CVError.ShowError(Nothing, "GetDataFrameExtent Error:", ex)
        End Try

        Return ext
    End Function

    Public Shared Function RenameDataFrame(ByVal doc As IMxDocument, ByVal iDataFrameIndex As Integer, ByVal sNewName As String, ByVal CatchEvent As Boolean) As Boolean
        Dim bRetValue As Boolean = False
        Try
            ' Returns False without renaming when no frame has that index. The rename goes through
            ' the extension's active analysis.
            Dim map As IMap = GetDataFrame(doc, iDataFrameIndex)
            If Not map Is Nothing Then
                RenmeLix.Analysis.ArcHelper.RenameMap(GetS360Extension(CType(doc, IDocument).Parent).ActiveAnalysis, CType(map, IBasicMap), sNewName, CatchEvent)
                bRetValue = True
            End If
        Catch e As Exception
            Throw New ArcException("Cannot rename", e, ecv_ErrorLevel.Fatal)
        End Try
        Return bRetValue
    End Function

    Public Shared Function RenameDataFrame(ByVal doc As IMxDocument, ByVal sDataFrameName As String, ByVal sNewName As String, ByVal CatchEvent As Boolean) As Boolean
        Dim bRetValue As Boolean = False
        Try
            Dim map As IMap = GetDataFrame(doc, sDataFrameName)
            If Not map Is Nothing Then
                RenmeLix.Analysis.ArcHelper.RenameMap(GetS360Extension(CType(doc, IDocument).Parent).ActiveAnalysis, CType(map, IBasicMap), sNewName, CatchEvent)
                bRetValue = True
            End If
        Catch e As Exception
            Throw New ArcException("Cannot rename", e, ecv_ErrorLevel.Fatal)
        End Try
        Return bRetValue
    End Function
#End Region

#Region "Attribute Table"
    ''' <summary>
    ''' Open the selected layer in a default Arcmap attribute table.  
    ''' </summary>
    ''' <param name="layer"></param>
    ''' <remarks></remarks>
    Public Shared Sub OpenAttributeTable(ByVal layer As ICVLayer, ByVal ScenarioName As String)
        Try
            Dim attTable As ITableWindow2 = DirectCast(New TableWindowClass, ITableWindow2)
            Dim arcwnd As ITableWindow = Nothing
            ' Positive IDs are treated as feature layers, while 0 and negative IDs take the
            ' standalone-table branch. GetMapLayers below treats 0 as a layer ID.
            If layer.ArcLayerID > 0 Then
                ' feature layer
                Dim lay As ILayer = CType(layer.GetArcLayer(ScenarioName), ILayer)
                arcwnd = attTable.FindViaLayer(lay)

                ' An existing window for the same layer is reused, so repeated calls do not open a
                ' second table window.
                If arcwnd Is Nothing Then
                    attTable.Layer = lay
                End If
            Else
                ' standalone table
                Dim stable As IStandaloneTable = CType(layer.GetArcLayer(ScenarioName), IStandaloneTable)

                arcwnd = attTable.FindViaStandaloneTable(stable)
                If arcwnd Is Nothing Then
                    attTable.StandaloneTable = stable

                End If
            End If

            If arcwnd Is Nothing Then
                attTable.TableSelectionAction = CType(2, esriTableSelectionActions)
                attTable.ShowSelected = False
                attTable.ShowAliasNamesInColumnHeadings = True
                ' These properties, including the owning application, are set only on a newly
                ' created window. A reused window keeps its own settings.
                attTable.Application = layer.Analysis.Document.Document.Parent
            Else
                attTable = DirectCast(arcwnd, ITableWindow2)
            End If
            If attTable.IsVisible = False Then attTable.Show(True)
        Catch ex As Exception
            Throw New ArcException("Can't open attribute table.", ex, ecv_ErrorLevel.Fatal)
        End Try
    End Sub
#End Region

#Region "workspace helpers"

    Public Shared Function GetWorkspace(ByVal layer As ICVLayer) As IWorkspace
        Try
            ' GetArcLayer is called here without a scenario name. Any failure, including a layer
            ' that is not a dataset, returns Nothing, so callers must handle Nothing.
            Dim dataset As IDataset = CType(layer.GetArcLayer, IDataset)
            Return dataset.Workspace

        Catch
            Return Nothing
        End Try
    End Function

#End Region

#Region "new CV mxd functions"

    Public Shared Sub NewCVMxd(ByVal app As IApplication)
        Dim doc As IMxDocument = Nothing
        Try
            NewMxd(app)
            doc = CType(app.Document, IMxDocument)
        Catch e As Exception
            Throw New ArcException("Cannot create new mxd", e, ecv_ErrorLevel.Fatal)
        Finally
        End Try
    End Sub

    Public Shared Sub NewMxd(ByVal app As IApplication)
        ' Uses the first registered template. This line is outside the Try, so a failure here is
        ' not wrapped in ArcException.
        Dim sTemplateName As String = app.Templates.Item(0)
        Try
            ' False skips the template selection dialog.
            app.NewDocument(False, sTemplateName)
            System.Windows.Forms.Application.DoEvents()
        Catch e As Exception
            Throw New ArcException("Cannot create new mxd", e, ecv_ErrorLevel.Fatal)
        End Try

    End Sub

#End Region

#Region "Multi Dataframe support"
    ''' <summary>
    ''' Hide the CV TOCs if it is visible. 
    ''' </summary>
    ''' <param name="mxDoc">ArcMap doument (page)</param>
    ''' <remarks>Possibly mxDoc may be null.</remarks>
    Public Shared Sub HideCVTOCs(ByVal mxDoc As IMxDocument)
        Try
            ' A null document is ignored.
            If mxDoc IsNot Nothing Then
                Dim extension As ICVApplication = GetS360Extension(CType(mxDoc, IDocument).Parent)
                If extension.FormsManager.IsFormVisible(ecv_Form.S360Tabs) Then
                    extension.FormsManager.HideForm(ecv_Form.S360Tabs)
                End If
            End If
        Catch e As Exception
            Throw New ArcException("Error hiding TOC", e, ecv_ErrorLevel.Fatal)
        End Try
    End Sub

    ''' <summary>
    ''' Show the proper CV Toc (display or setup)
    ''' </summary>
    ''' <param name="mxDoc">ArcMap document (page)</param>
    ''' <remarks></remarks>
    Public Overloads Shared Sub ShowCVTOCs(ByVal mxDoc As IMxDocument)
        ShowCVTOCs(mxDoc, False)
    End Sub

    ''' <summary>
    ''' Show the proper CV Toc (display or setup) for the given document
    ''' </summary>
    ''' <param name="mxDoc">ArcMap document (page)</param>
    ''' <remarks></remarks>
    Public Overloads Shared Sub ShowCVTOCs(ByVal mxDoc As IMxDocument, ByVal bShowSetupTab As Boolean)
        Try
            ' A null document is ignored. bShowSetupTab is not read here.
            If mxDoc IsNot Nothing Then
                Dim extension As ICVApplication = GetS360Extension(CType(mxDoc, IDocument).Parent)

                If Not extension.FormsManager.IsFormVisible(ecv_Form.S360Tabs) Then
                    extension.FormsManager.ShowForm(ecv_Form.S360Tabs)
                End If
            End If
        Catch e As Exception
            Throw New ArcException("Error Showing CV TOCs", e, ecv_ErrorLevel.Fatal)
        End Try
    End Sub

#End Region

#Region "Document Window Manipulation"

    Public Shared Function ActivateContentsView(ByVal mxDoc As IMxDocument, ByVal contentsViewName As String) As Boolean
        ' Find and activate the named contents view.
        Dim contentsView As IContentsView = Nothing
        Dim result As Boolean = False
        Dim index As Integer = 0
        For index = 0 To mxDoc.ContentsViewCount - 1
            contentsView = mxDoc.ContentsView(index)
            ' The name match is case-insensitive and the first match becomes current. When none
            ' match, False is returned and the current view is unchanged.
            If String.Compare(contentsView.Name, contentsViewName, True) = 0 Then
                mxDoc.CurrentContentsView = contentsView
                result = True
                Exit For
            End If
        Next
        Return result
    End Function

#End Region

#Region "Table of Contents"

    ''' <summary>
    ''' Refresh TOC in case a layer has been added and maybe changed extent 
    ''' </summary>
    ''' <param name="mxDoc"></param>
    ''' <remarks></remarks>
    Public Shared Sub RefreshTOC(ByVal mxDoc As IMxDocument)
        ' Throws if the document has no current contents view.
        mxDoc.CurrentContentsView.Refresh(Nothing)
    End Sub

#End Region

#Region "Document Status"

    Public Shared Function GetMxDocDirty(ByVal doc As IMxDocument) As Boolean
        ' IPersistFile.IsDirty returns the HRESULT S_OK (0) when the document has changed since it
        ' was last saved and S_FALSE (1) when it has not. So 0 means dirty and returns True.
        If CType(doc, System.Runtime.InteropServices.UCOMIPersistFile).IsDirty() = 0 Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Returns the names of all data frames, in the order of doc.Maps.
    ''' </summary>
    Public Shared Function GetDataFrames(ByVal doc As IMxDocument) As ArrayList
        Dim maps As IMaps = Nothing
        Try
            Dim dataFrameNames As New ArrayList
            Dim currentThread As Thread = Thread.CurrentThread
            ' In VB a Nothing name compares equal to "", so an unnamed thread matches. A thread
            ' name can be set only once, so it is assigned only while empty. The file-time value
            ' lets log lines from different threads be told apart.
            If currentThread.Name = "" Then
                currentThread.Name = DateTime.Now.ToFileTime.ToString
            End If
            LogFile.Log("GetDataFrames: " & currentThread.Name)

            'Arc Tricky Bit: note that this function can be called during the 
            'LoadMxdFileMultiLayout even when the GD frames are not loaded and thus the
            '(mxdoc) maps are unavailable.  In this case, setting TOC/Frame
            'properties causes a lockup.  Thus this lock() statement: both
            'the background thread and this code *must* wait until the TOC
            'is fully loaded before any possible attempt to changes them.  
            'This sync is done under the hood by GetDataFrames but must be done explicitly 
            'when calls to GetDataFrames is combined with TOC or datafames properties, eg.
            'Set these properties on the GetDataFrames return.

            SyncLock doc.Maps
                maps = doc.Maps
                Dim i As Integer = 0
                For i = 0 To maps.Count - 1
                    dataFrameNames.Add(maps.Item(i).Name)
                Next
            End SyncLock

            Return dataFrameNames
        Catch ex As Exception
            Throw New ArcException("Get DataFrames Error", ex, ecv_ErrorLevel.Fatal)
        End Try
    End Function
#End Region

#Region "Map Layers"
    ''' <summary>
    ''' Finds a layer or standalone table with the given RenmeLix Layer ID using generic COM interfaces.  
    ''' </summary>
    ''' <param name="maps">A RenmeLix Maps COM interface.  Will search through all Maps in this collection for a suitable layer.</param>
    ''' <param name="layer">An ArcMap Layer or StandaloneTable with a valid RenmeLix ID will be found (or not) that matches this RenmeLix Layer.</param>
    ''' <returns>A generic list of layers or tables bound to their generic COM interfaces.  An empty list if a layer was not found.</returns>
    ''' <remarks></remarks>
    Public Overloads Shared Function GetMapLayers(ByVal maps As IMaps, ByVal layer As RenmeLix.Analysis.ICVLayer) As List(Of Object)
        Dim map As IMap = Nothing
        Dim i As Integer = 0
        Dim j As Integer = 0
        Dim standaloneTable As IStandaloneTable = Nothing
        Dim standaloneTableCollection As IStandaloneTableCollection = Nothing

        Dim listOfLayersAndTables As New List(Of Object)
        i = 0
        Do While (i < maps.Count)
            map = maps.Item(i)
            ' A non-negative ID matches layers by ID across all maps. A negative ID adds every
            ' standalone table of every map without comparing IDs.
            If layer.ArcLayerID >= 0 Then
                Dim layers As ArrayList = RenmeLix.Analysis.ArcHelper.GetLayerArray(CType(map, IBasicMap))
                For Each lay As ILayer In layers
                    ' check if feature layer - if yes, check id
                    If RenmeLix.Analysis.ArcHelper.GetLayerId(lay) = layer.ArcLayerID Then
                        ' An object already in the list is skipped, so the same object is never
                        ' listed twice.
                        If Not listOfLayersAndTables.Contains(lay) Then
                            listOfLayersAndTables.Add(lay)
                        End If
                    End If
                Next
            Else
                standaloneTableCollection = CType(map, IStandaloneTableCollection)
                j = 0
                Do While (j < standaloneTableCollection.StandaloneTableCount)
                    standaloneTable = standaloneTableCollection.get_StandaloneTable((j))
                    If Not listOfLayersAndTables.Contains(standaloneTable) Then
                        listOfLayersAndTables.Add(standaloneTable)
                    End If
                    j = (j + 1)
                Loop
            End If
            i = (i + 1)
        Loop
        Return listOfLayersAndTables
    End Function
#End Region


#Region "Toolbars"

    ''' <summary>
    ''' Return true if toolbars is visible
    ''' </summary>
    ''' <param name="doc"></param>
    ''' <param name="id">The uid of the toolbar.  This is the {GUID}.</param>
    ''' <returns>True if toolbar is visible.  False otherwise</returns>
    ''' <remarks>A good way to get a toolbar's id is with a toolbar-button command itemDef.  Use "get_GUID" then add the string {} parenthesis </remarks>
    Public Shared Function IsToolbarVisible(ByVal doc As IDocument, ByVal id As String) As Boolean
        Dim bar As ICommandBar = Nothing
        Try
            ' Any failure, including an unknown id, reports the toolbar as not visible.
            bar = CType(doc.CommandBars.Find(ArcID.MakeUID(id), False, True), ICommandBar)
            If bar Is Nothing Then
                Return False
            End If
            Return bar.IsVisible()
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Show this toolbar and leave it wherever it is: docked or floating
    ''' </summary>
    ''' <param name="doc"></param>
    ''' <param name="id">The uid of the toolbar.  This is the {GUID}.</param>
    ''' <remarks>A good way to get a toolbar's id is with a toolbar-button command itemDef.  Use "get_GUID" then add the string {} parenthesis 
    ''' Previous code used visibility=TRUE with no docking option SHOW the L-L corner of the main window.  </remarks>
    Public Shared Sub ShowToolbar(ByVal doc As IDocument, ByVal id As String)
        Try
            ' Failures are swallowed, so an unknown id leaves the toolbar unchanged with no error.
            CType(doc.CommandBars.Find(ArcID.MakeUID(id), False, False), ICommandBar).Dock(esriDockFlags.esriDockShow, Nothing)
        Catch

        End Try
    End Sub

    ''' <summary>
    ''' Hides the toolbar with the given {GUID} id. Errors, including an unknown id, are ignored.
    ''' </summary>
    Public Shared Sub HideToolbar(ByVal doc As IDocument, ByVal id As String)
        Try
            CType(doc.CommandBars.Find(ArcID.MakeUID(id), False, False), ICommandBar).Dock(esriDockFlags.esriDockHide, Nothing)
        Catch

        End Try
    End Sub

#End Region

End Class
