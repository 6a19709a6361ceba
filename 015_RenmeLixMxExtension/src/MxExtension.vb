Imports System.IO
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports RenmeLix.Analysis
Imports RenmeLix.Utility

''' <summary>
''' The ArcMap extension. It owns the analysis session: the active analysis with its
''' CVArcMapDocument, the forms manager, the editor events, the alerts drawing manager, the saved
''' views browser and the licence provider. Commands find it by its ProgID and work through
''' ICVApplication; enabling it (IExtensionConfig.State) asks for the product licence.
''' </summary>
<ComVisible(True), Guid(MxExtension.ClassId), ProgId(MxExtension.ProgId)> _
Public Class MxExtension
    Implements IExtension, IExtensionConfig, ICVApplication, ICVAlertsDrawingManager, IPersistVariant

    Public Const ClassId As String = "5E3C2B71-8D0A-4F5E-9C4B-2A7D1E6F3B90"
    Public Const ProgId As String = "RenmeLix.MxExtension.MxExtension"
    ''' <summary>Product code asked of the licence provider when the extension is enabled.</summary>
    Private Const ProductCode As Integer = 0

#Region "COM Registration Function(s)"
    <ComRegisterFunction(), ComVisible(False)> _
    Public Shared Sub OnRegister(ByVal regKey As String)
        ESRI.ArcGIS.ADF.CATIDs.MxExtension.Register(regKey)
    End Sub

    <ComUnregisterFunction(), ComVisible(False)> _
    Public Shared Sub OnUnRegister(ByVal regKey As String)
        ESRI.ArcGIS.ADF.CATIDs.MxExtension.Unregister(regKey)
    End Sub
#End Region

#Region "Variables"
    Private _App As IApplication
    Private _State As esriExtensionState = esriExtensionState.esriESDisabled
    Private _FormsMgr As ICVFormsManager
    Private _EditorEvents As CVEditorExtEvents
    Private _AlertsMgr As AlertsMapManager
    Private _ViewBrowser As SavedViewsCursor
    Private _License As ICVLicenseProvider
    Private _Config As ICVConfigCollection
    Private WithEvents _ActiveAnalysis As ICVAnalysis
    Private _CatchSave As Boolean
    Private _bOpening As Boolean
    Private _sRollBack As String
#End Region

#Region "IExtension"
    Public ReadOnly Property Name() As String Implements IExtension.Name
        Get
            Return "RenmeLix.MxExtension"
        End Get
    End Property

    Public Sub Startup(ByRef initializationData As Object) Implements IExtension.Startup
        _App = CType(initializationData, IApplication)
        _License = New RenmeLix.License.CVLicense()
        ' The configuration defaults saved by the last session (the user's application data), else each class's own.
        _Config = CVConfigurationManager.DeserializeConfigXML(Me, CVInfo.ApplicationDataFolder)
        If _Config Is Nothing Then _Config = CVConfigurationManager.CreateInitialConfigSettingsCollection(Me)
        _FormsMgr = New CVFormsManager(Me)
        _EditorEvents = New CVEditorExtEvents(Me)
        _EditorEvents.Start()
        _AlertsMgr = New AlertsMapManager(Me)
        _ViewBrowser = New SavedViewsCursor(Me)
        WireAppDocumentEvents()
    End Sub

    Public Sub Shutdown() Implements IExtension.Shutdown
        UnwireAppDocumentEvents()
        CloseActiveAnalysis()
        If _Config IsNot Nothing AndAlso _Config.ItemModified Then CVConfigurationManager.SerializeToXml(_Config, CVInfo.ApplicationDataFolder)
        If _ViewBrowser IsNot Nothing Then _ViewBrowser.Dispose()
        If _EditorEvents IsNot Nothing Then _EditorEvents.Dispose()
        _ViewBrowser = Nothing
        _EditorEvents = Nothing
        _AlertsMgr = Nothing
        _FormsMgr = Nothing
        _App = Nothing
    End Sub
#End Region

#Region "IExtensionConfig"
    Public ReadOnly Property ProductName() As String Implements IExtensionConfig.ProductName
        Get
            Return CVResourceLoader.LoadString("str_ExtensionProductName")
        End Get
    End Property

    Public ReadOnly Property Description() As String Implements IExtensionConfig.Description
        Get
            Return CVResourceLoader.LoadString("str_ExtensionDescription")
        End Get
    End Property

    ''' <summary>
    ''' Enabling asks the licence provider for the product licence; a refusal raises
    ''' ExtensionStateException and the state stays as it was. Disabling closes the analysis and
    ''' releases the licence.
    ''' </summary>
    Public Property State() As esriExtensionState Implements IExtensionConfig.State
        Get
            Return _State
        End Get
        Set(ByVal value As esriExtensionState)
            If value = _State Then Exit Property
            If value = esriExtensionState.esriESEnabled Then
                Dim status As ICVLicenseStatus = Nothing
                If _License IsNot Nothing Then status = _License.RequestLicense(ProductCode)
                If status Is Nothing OrElse Not status.IsValid Then
                    Dim sMsg As String = CVResourceLoader.LoadString("str_ExtensionNoLicense")
                    If status IsNot Nothing AndAlso Not String.IsNullOrEmpty(status.UserMessage) Then sMsg &= Environment.NewLine & status.UserMessage
                    Throw New ExtensionStateException(sMsg, ecv_ErrorLevel.Warning)
                End If
                _State = esriExtensionState.esriESEnabled
            Else
                CloseActiveAnalysis()
                If _State = esriExtensionState.esriESEnabled AndAlso _License IsNot Nothing Then _License.ReleaseLicense(ProductCode)
                _State = value
            End If
        End Set
    End Property
#End Region

#Region "ICVApplication properties"
    Public ReadOnly Property Application() As Object Implements ICVApplication.Application
        Get
            Return _App
        End Get
    End Property

    Public ReadOnly Property FormsManager() As ICVFormsManager Implements ICVApplication.FormsManager
        Get
            Return _FormsMgr
        End Get
    End Property

    Public ReadOnly Property LicenseProvider() As ICVLicenseProvider Implements ICVApplication.LicenseProvider
        Get
            Return _License
        End Get
    End Property

    Public ReadOnly Property EditorEvents() As ICVEditorEvents Implements ICVApplication.EditorEvents
        Get
            Return _EditorEvents
        End Get
    End Property

    Public ReadOnly Property ViewBrowser() As ICVViewBrowser Implements ICVApplication.ViewBrowser
        Get
            Return _ViewBrowser
        End Get
    End Property

    Public ReadOnly Property ConfigurationSettingsCollection() As ICVConfigCollection Implements ICVApplication.ConfigurationSettingsCollection
        Get
            Return _Config
        End Get
    End Property

    ''' <summary>Nothing: ArcMap holds one analysis at a time, the ActiveAnalysis.</summary>
    Public ReadOnly Property AnalysisCollection() As ICVAnalysisCollection Implements ICVApplication.AnalysisCollection
        Get
            Return Nothing
        End Get
    End Property

    Public Property ActiveAnalysis() As ICVAnalysis Implements ICVApplication.ActiveAnalysis
        Get
            Return _ActiveAnalysis
        End Get
        Set(ByVal value As ICVAnalysis)
            _ActiveAnalysis = value
        End Set
    End Property

    Public Property CatchSave() As Boolean Implements ICVApplication.CatchSave
        Get
            Return _CatchSave
        End Get
        Set(ByVal value As Boolean)
            _CatchSave = value
        End Set
    End Property

    Public ReadOnly Property AlertsDrawingManager() As ICVAlertsDrawingManager
        Get
            Return _AlertsMgr
        End Get
    End Property
#End Region

#Region "ICVApplication methods"
    ''' <summary>
    ''' Writes the analysis folder (CVAnalysis.mxd, the geodatabase, CVAnalysisInfo.xml) and
    ''' opens it as the active analysis. The map document comes from the method: the current
    ''' maps, a blank map, another analysis's document or a map document. The current maps of an
    ''' open analysis (Save Analysis As, "Copy the open analysis") take the open analysis along
    ''' as it stands; it and another analysis copied go on from the new folder's data.
    ''' </summary>
    Public Function NewAnalysis(ByVal Method As ecv_NewAnalysisMethod, ByVal AnalysisPath As String, ByVal Name As String, ByVal Description As String, ByVal BaseScenarioName As String, ByVal BaseDescript As String, ByVal FileGDB As Boolean, ByVal CoordinateSystem As ESRI.ArcGIS.Geometry.ISpatialReference, ByVal FromPath As String, ByVal CurrentAnalysisAction As ecv_SaveAnalysis) As ICVAnalysis Implements ICVApplication.NewAnalysis
        Dim sFolder As String = AnalysisPath.TrimEnd("\"c, "/"c)
        Directory.CreateDirectory(sFolder)
        CVFolder.MakeAnalysisFolder(sFolder & Path.DirectorySeparatorChar)

        Dim sFrom As String = Nothing
        If Method = ecv_NewAnalysisMethod.CopyFromAnalysis Then sFrom = FromPath.TrimEnd("\"c, "/"c)
        If Method = ecv_NewAnalysisMethod.UseCurrentMap AndAlso _ActiveAnalysis IsNot Nothing Then sFrom = _ActiveAnalysis.Path
        If sFrom IsNot Nothing Then CopyAnalysisData(sFrom, sFolder)
        ' The open analysis's components as they stand; its own folder stays as last saved.
        If Method = ecv_NewAnalysisMethod.UseCurrentMap AndAlso sFrom IsNot Nothing Then _ActiveAnalysis.Save(Path.Combine(sFolder, CVInfo.CVXmlName))

        ' The answer about the analysis being replaced (the Sequencer asked): No drops its changes.
        If CurrentAnalysisAction = ecv_SaveAnalysis.DontSave AndAlso _ActiveAnalysis IsNot Nothing Then DropChanges()
        ' The analysis being replaced is closed first, unless its maps become the new analysis.
        If Method <> ecv_NewAnalysisMethod.UseCurrentMap Then CloseActiveAnalysis()

        Select Case Method
            Case ecv_NewAnalysisMethod.NewBlank
                _App.NewDocument(False, Nothing)
            Case ecv_NewAnalysisMethod.CopyFromAnalysis
                _App.OpenDocument(Path.Combine(FromPath.TrimEnd("\"c, "/"c), CVInfo.CVMxdName))
            Case ecv_NewAnalysisMethod.CopyFromMapDoc
                _App.OpenDocument(FromPath)
        End Select
        If Method = ecv_NewAnalysisMethod.UseCurrentMap Then
            ' The current analysis's maps stay; its session ends without closing the document.
            If _ActiveAnalysis IsNot Nothing Then DetachActiveAnalysis()
        End If

        Dim mxDoc As IMxDocument = CType(_App.Document, IMxDocument)
        Dim baseMap As IMap = mxDoc.FocusMap
        If Method = ecv_NewAnalysisMethod.NewBlank AndAlso CoordinateSystem IsNot Nothing Then baseMap.SpatialReference = CoordinateSystem

        If sFrom IsNot Nothing Then
            ' The copy has the geodatabase of the analysis it was taken from.
        ElseIf FileGDB Then
            AnalysisWorkspace.CreateFileGeodatabase(sFolder, CVInfo.CVBaseName)
        Else
            AnalysisWorkspace.CreateAccessGeodatabase(sFolder, CVInfo.CVBaseName)
        End If

        Dim doc As New CVArcMapDocument(mxDoc)
        ' The maps already shown are not drawn again: the document takes the focus map's extent now.
        If Method = ecv_NewAnalysisMethod.UseCurrentMap Then doc.Extent = ArcHelper.GetDataFrameExtent(mxDoc, Nothing, True)
        Dim analysis As New CVAnalysis(Me, doc)
        If sFrom IsNot Nothing Then
            analysis.Load(doc, sFolder, Name, Environment.UserName, Description)
            analysis.Path = sFolder
            analysis.Name = Name
            analysis.Description = Description
            analysis.ID = Guid.NewGuid()
        Else
            analysis.Load(doc, sFolder, Name, Environment.UserName, Description)
            analysis.UsesAccessGDB = Not FileGDB
            ' The focus map becomes the base scenario.
            baseMap.Name = BaseScenarioName
            analysis.Scenarios.NewScenarioWrapper(BaseScenarioName, BaseDescript)
            ' The layers already in the map join the new analysis with their layer ids, as a layer added to it does.
            For Each layer As ILayer In RenmeLix.Analysis.ArcHelper.GetLayerArray(baseMap)
                CType(analysis.Scenarios.BaseScenario, CVScenario).AddAnalysisLayer(layer)
            Next
        End If

        doc.Save(Path.Combine(sFolder, CVInfo.CVMxdName))
        StartAnalysis(analysis, True, sFrom)
        Return analysis
    End Function

    Public Function OpenAnalysis(ByVal Path As String) As ICVAnalysis Implements ICVApplication.OpenAnalysis
        Return OpenAnalysis(Path, True)
    End Function

    ''' <summary>
    ''' In the application: the analysis's map document is opened in ArcMap and the analysis
    ''' becomes the active one. Otherwise the analysis is read on its own, with no document.
    ''' </summary>
    Public Function OpenAnalysis(ByVal Path As String, ByVal InApplication As Boolean) As ICVAnalysis Implements ICVApplication.OpenAnalysis
        Dim sFolder As String = Path.TrimEnd("\"c, "/"c)
        If Not InApplication Then
            ' Load takes the analysis file itself (a template's analysis) as well as its folder.
            Dim other As New CVAnalysis(Me, Nothing)
            other.Load(Nothing, sFolder)
            Return other
        End If
        If File.Exists(sFolder) Then sFolder = IO.Path.GetDirectoryName(sFolder)
        ' A folder holding no analysis is refused as the New Analysis wizard refuses one, before the open analysis is touched.
        Dim sMsg As String = Nothing
        If Not CVFolder.IsAnalysisFolder(sFolder, sMsg) Then
            RenmeLix.BasicUI.MessageBox.Show(_FormsMgr.AppWindow, "Not a valid Scenario 360 analysis path." & Environment.NewLine & sMsg, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End If

        ' The open analysis's changes are resolved first, as when its document closes: Cancel opens nothing.
        Dim eSave As ecv_SaveAnalysis = ResolveChanges()
        If eSave = ecv_SaveAnalysis.Cancel Then Return Nothing
        If eSave = ecv_SaveAnalysis.DontSave Then DropChanges()
        CloseActiveAnalysis()
        _bOpening = True
        Try
            _App.OpenDocument(IO.Path.Combine(sFolder, CVInfo.CVMxdName))
        Finally
            _bOpening = False
        End Try
        Dim doc As New CVArcMapDocument(CType(_App.Document, IMxDocument))
        Dim analysis As New CVAnalysis(Me, doc)
        analysis.Load(doc, sFolder)
        analysis.Path = sFolder
        ' Taking the folder it was found in is no change: opened, it is as Load left it.
        analysis.Dirty = False
        StartAnalysis(analysis, False)
        Return analysis
    End Function

    Public Function ReadAnalysisHistory() As ArrayList Implements ICVApplication.ReadAnalysisHistory
        Return CVAnalysisHistories.ReadHistory()
    End Function

    Public Function CreateEmptyAnalysis() As ICVAnalysis Implements ICVApplication.CreateEmptyAnalysis
        Return New CVAnalysis(Me, Nothing, True)
    End Function

    Public Function CreateAnalysisComponentLoader() As ICVAnalysisComponentLoader Implements ICVApplication.CreateAnalysisComponentLoader
        Return New AnalysisComponentLoader()
    End Function

    ''' <summary>
    ''' A window of this library named by its class (the forms manager asks for the names it doesn't know); Nothing when there is none.
    ''' </summary>
    Public Function CreateAppForm(ByVal FormName As String) As System.Windows.Forms.Form Implements ICVApplication.CreateAppForm
        Dim t As Type = GetType(MxExtension).Assembly.GetType(GetType(MxExtension).[Namespace] & "." & FormName, False)
        If t Is Nothing OrElse Not GetType(System.Windows.Forms.Form).IsAssignableFrom(t) OrElse t.GetConstructor(Type.EmptyTypes) Is Nothing Then Return Nothing
        Return CType(Activator.CreateInstance(t), System.Windows.Forms.Form)
    End Function

    ''' <summary>
    ''' Asks whether to save the active analysis's changes: Saved, DontSave or Cancel.
    ''' </summary>
    Public Function ResolveChanges() As ecv_SaveAnalysis Implements ICVApplication.ResolveChanges
        If _ActiveAnalysis Is Nothing OrElse Not (_ActiveAnalysis.Dirty OrElse _ActiveAnalysis.Document.Dirty) Then Return ecv_SaveAnalysis.NoAction
        Dim result As DialogResult = RenmeLix.BasicUI.MessageBox.Show(_FormsMgr.AppWindow, _
            String.Format(CVResourceLoader.LoadString("str_SaveChangesTo"), _ActiveAnalysis.Name), _
            CVResourceLoader.LoadString("str_ExtensionProductName"), MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
        Select Case result
            Case DialogResult.Yes
                _ActiveAnalysis.Save(True)
                Return ecv_SaveAnalysis.Saved
            Case DialogResult.No
                Return ecv_SaveAnalysis.DontSave
            Case Else
                Return ecv_SaveAnalysis.Cancel
        End Select
    End Function

    ''' <summary>
    ''' Stops an edit session on the analysis, asking whether to keep the edits.
    ''' </summary>
    Public Function ResolveEdits() As ecv_SaveAnalysis Implements ICVApplication.ResolveEdits
        If _ActiveAnalysis Is Nothing OrElse _EditorEvents Is Nothing OrElse Not _EditorEvents.IsEditing Then Return ecv_SaveAnalysis.NoAction
        Dim result As DialogResult = RenmeLix.BasicUI.MessageBox.Show(_FormsMgr.AppWindow, _
            CVResourceLoader.LoadString("str_SaveEdits"), CVResourceLoader.LoadString("str_ExtensionProductName"), _
            MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question)
        Select Case result
            Case DialogResult.Yes
                _ActiveAnalysis.Document.StopEditing(True)
                Return ecv_SaveAnalysis.Saved
            Case DialogResult.No
                _ActiveAnalysis.Document.StopEditing(False)
                Return ecv_SaveAnalysis.DontSave
            Case Else
                Return ecv_SaveAnalysis.Cancel
        End Select
    End Function
#End Region

#Region "Events"
    Public Event AnalysisLoaded As AnalysisLoadedEventHandler Implements ICVApplication.AnalysisLoaded
    Public Event SavingDocument As SavingDocumentEventHandler Implements ICVApplication.SavingDocument

#Region "IPersistVariant"
    Public ReadOnly Property ID() As UID Implements IPersistVariant.ID
        Get
            Dim uid As New UIDClass()
            uid.Value = ProgId
            Return uid
        End Get
    End Property

    Public Sub Load(ByVal Stream As IVariantStream) Implements IPersistVariant.Load
    End Sub

    ''' <summary>
    ''' ArcMap saves the extension with the document: the analysis windows save their own files
    ''' now, and the analysis is saved with its document (File > Save), unless the save is its own.
    ''' </summary>
    Public Sub Save(ByVal Stream As IVariantStream) Implements IPersistVariant.Save
        RaiseEvent SavingDocument(Me, EventArgs.Empty)
        If _ActiveAnalysis IsNot Nothing AndAlso Not _ActiveAnalysis.Saving Then _ActiveAnalysis.Save(False)
    End Sub
#End Region

    Protected Overridable Sub OnAnalysisLoaded(ByVal e As AnalysisEventArgs)
        RaiseEvent AnalysisLoaded(Me, e)
    End Sub

    ''' <summary>
    ''' ArcMap closes the analysis's document (File > New, File > Open, closing ArcMap): its
    ''' changes are resolved first, and Cancel keeps the document and the analysis open. No drops
    ''' them (DropChanges).
    ''' </summary>
    Private Sub _ActiveAnalysis_QueryAnalysisClose(ByVal sender As Object, ByVal e As QueryAnalysisCloseEventArgs) Handles _ActiveAnalysis.QueryAnalysisClose
        Dim eSave As ecv_SaveAnalysis = ResolveChanges()
        If eSave = ecv_SaveAnalysis.DontSave Then DropChanges()
        e.Cancel = (eSave = ecv_SaveAnalysis.Cancel)
    End Sub

    Private Sub _ActiveAnalysis_AnalysisClosed(ByVal sender As Object) Handles _ActiveAnalysis.AnalysisClosed
        If sender Is _ActiveAnalysis Then
            _ActiveAnalysis = Nothing
        End If
    End Sub
#End Region

#Region "ICVAlertsDrawingManager (kept by the AlertsMapManager)"
    Public Sub ActivateAlert(ByVal gAlertID As Guid, ByVal iLayerID As Integer, ByVal sWhere As String, ByVal iColor As Integer, ByVal sMapName As String) Implements ICVAlertsDrawingManager.ActivateAlert
        _AlertsMgr.ActivateAlert(gAlertID, iLayerID, sWhere, iColor, sMapName)
    End Sub

    Public Sub UpdateAlert(ByVal gAlertID As Guid, ByVal sMapName As String) Implements ICVAlertsDrawingManager.UpdateAlert
        _AlertsMgr.UpdateAlert(gAlertID, sMapName)
    End Sub

    Public Sub ClearAlert(ByVal gAlertId As Guid, ByVal iLayerID As Integer, ByVal sMapName As String) Implements ICVAlertsDrawingManager.ClearAlert
        _AlertsMgr.ClearAlert(gAlertId, iLayerID, sMapName)
    End Sub

    Public Sub ClearAllAlerts(ByVal sMapName As String) Implements ICVAlertsDrawingManager.ClearAllAlerts
        _AlertsMgr.ClearAllAlerts(sMapName)
    End Sub

    Public Sub DrawAlerts(ByVal map As IMap) Implements ICVAlertsDrawingManager.DrawAlerts
        _AlertsMgr.DrawAlerts(map)
    End Sub

    Public Custom Event AlertDrawingManagerLoaded As IAlertsDrawingManagerEvents_Loaded Implements ICVAlertsDrawingManager.AlertDrawingManagerLoaded
        AddHandler(ByVal value As IAlertsDrawingManagerEvents_Loaded)
            AddHandler _AlertsMgr.AlertDrawingManagerLoaded, value
        End AddHandler
        RemoveHandler(ByVal value As IAlertsDrawingManagerEvents_Loaded)
            RemoveHandler _AlertsMgr.AlertDrawingManagerLoaded, value
        End RemoveHandler
        RaiseEvent()
        End RaiseEvent
    End Event
#End Region

#Region "Analysis session"
    ''' <summary>
    ''' The last step of New and Open: the analysis becomes the active analysis and finishes
    ''' loading (its document starts following ArcMap), a new one writes its info file, and it
    ''' enters the history and is announced. A copy's layers are pointed at the data copied into
    ''' its folder from sCopiedFrom, and its document is saved with them.
    ''' </summary>
    Private Sub StartAnalysis(ByVal analysis As ICVAnalysis, ByVal bSave As Boolean, Optional ByVal sCopiedFrom As String = Nothing)
        ActiveAnalysis = analysis
        ' The document is an analysis's (the New Analysis wizard offers to copy the open analysis).
        CVState.Instance().IsAnalysis = True
        analysis.Start()
        If sCopiedFrom IsNot Nothing Then
            For Each layer As ICVLayer In analysis.Layers
                If layer.IsValid Then layer.ChangeLayerSource(analysis.Path, sCopiedFrom)
            Next
        End If
        If bSave Then analysis.Save(sCopiedFrom IsNot Nothing)
        CVAnalysisHistories.WriteHistory(analysis)
        OnAnalysisLoaded(New AnalysisEventArgs(analysis))
    End Sub

    ''' <summary>Ends the active analysis's session; its document stays open in ArcMap.</summary>
    Private Sub DetachActiveAnalysis()
        Dim analysis As ICVAnalysis = _ActiveAnalysis
        ' The windows and tools let go of it, as when it closes.
        If _FormsMgr IsNot Nothing Then _FormsMgr.OnCloseAnalysis()
        analysis.RaiseAnalysisClosing()
        _ActiveAnalysis = Nothing
        Dim doc As ICVDocument = analysis.Document
        analysis.RaiseAnalysisClosed()
        If doc IsNot Nothing Then CType(doc, CVArcMapDocument).Detach()
        analysis.Dispose()
        RollBackDropped()
    End Sub

    ''' <summary>
    ''' No to saving the active analysis's changes: ArcMap doesn't ask about its document again, and
    ''' its folder goes back to its last save (the backup made then) once the analysis has let go of its data.
    ''' </summary>
    Private Sub DropChanges()
        _ActiveAnalysis.Document.Dirty = False
        _sRollBack = _ActiveAnalysis.Path
    End Sub

    Private Sub RollBackDropped()
        If _sRollBack IsNot Nothing Then BackupAnalysis.Rollback(_sRollBack)
        _sRollBack = Nothing
    End Sub

    ''' <summary>
    ''' Closes the active analysis, if any. Its document is detached first, so the maps stay as
    ''' ArcMap holds them.
    ''' </summary>
    Private Sub CloseActiveAnalysis()
        If _ActiveAnalysis Is Nothing Then Exit Sub
        Dim analysis As ICVAnalysis = _ActiveAnalysis
        CVState.Instance().IsAnalysis = False
        If _FormsMgr IsNot Nothing Then _FormsMgr.OnCloseAnalysis()
        analysis.RaiseAnalysisClosing()
        _ActiveAnalysis = Nothing
        Dim doc As ICVDocument = analysis.Document
        analysis.RaiseAnalysisClosed()
        If doc IsNot Nothing Then CType(doc, CVArcMapDocument).Detach()
        analysis.Dispose()
        RollBackDropped()
    End Sub

    ''' <summary>
    ''' Copies an analysis folder (the geodatabase, the info file and the data beside them) into
    ''' the new folder before the analysis is read from there. Its geodatabase first writes what
    ''' the analysis shows.
    ''' </summary>
    Private Shared Sub CopyAnalysisData(ByVal sFrom As String, ByVal sTo As String)
        Dim wkspName As IName = CType(AnalysisWorkspace.GetAOWorkspaceName(sFrom, Directory.Exists(Path.Combine(sFrom, CVInfo.CVFGDBName))), IName)
        CType(wkspName.Open(), ESRI.ArcGIS.Geodatabase.IDatabaseCompact).Compact()
        CopyFolder(sFrom, sTo)
    End Sub

    ''' <summary>A folder's files and subfolders, but for its backup.</summary>
    Private Shared Sub CopyFolder(ByVal sFrom As String, ByVal sTo As String, Optional ByVal sNew As String = Nothing)
        If sNew Is Nothing Then sNew = sTo
        Directory.CreateDirectory(sTo)
        For Each f As String In Directory.GetFiles(sFrom)
            File.Copy(f, Path.Combine(sTo, Path.GetFileName(f)), True)
        Next
        For Each d As String In Directory.GetDirectories(sFrom)
            ' (a new folder made inside the analysis folder, at any depth, is not copied into itself)
            If String.Compare(Path.GetFileName(d), "~Backup", True) <> 0 AndAlso Path.GetFullPath(d) <> Path.GetFullPath(sNew) Then CopyFolder(d, Path.Combine(sTo, Path.GetFileName(d)), sNew)
        Next
    End Sub

    Private Sub WireAppDocumentEvents()
        Dim events As IDocumentEvents_Event = TryCast(_App.Document, IDocumentEvents_Event)
        If events Is Nothing Then Exit Sub
        AddHandler events.OpenDocument, AddressOf App_OpenDocument
        AddHandler events.CloseDocument, AddressOf App_CloseDocument
    End Sub

    Private Sub UnwireAppDocumentEvents()
        If _App Is Nothing Then Exit Sub
        Dim events As IDocumentEvents_Event = TryCast(_App.Document, IDocumentEvents_Event)
        If events Is Nothing Then Exit Sub
        RemoveHandler events.OpenDocument, AddressOf App_OpenDocument
        RemoveHandler events.CloseDocument, AddressOf App_CloseDocument
    End Sub

    ''' <summary>
    ''' A CVAnalysis.mxd opened from ArcMap (File > Open) opens its analysis, when the extension
    ''' is enabled.
    ''' </summary>
    Private Sub App_OpenDocument()
        If _bOpening OrElse _State <> esriExtensionState.esriESEnabled Then Exit Sub
        Try
            Dim sFile As String = CType(_App.Templates, ITemplates).Item(CType(_App.Templates, ITemplates).Count - 1)
            If String.Compare(IO.Path.GetFileName(sFile), CVInfo.CVMxdName, True) <> 0 Then Exit Sub
            Dim sFolder As String = IO.Path.GetDirectoryName(sFile)
            If Not File.Exists(IO.Path.Combine(sFolder, CVInfo.CVXmlName)) Then Exit Sub
            Dim doc As New CVArcMapDocument(CType(_App.Document, IMxDocument))
            Dim analysis As New CVAnalysis(Me, doc)
            analysis.Load(doc, sFolder)
            analysis.Path = sFolder
            StartAnalysis(analysis, False)
        Catch ex As Exception
            RenmeLix.BasicUI.CVError.ShowError(_FormsMgr.AppWindow, "Error opening the analysis", ex)
        End Try
    End Sub

    Private Sub App_CloseDocument()
        If _bOpening Then Exit Sub
        Try
            CloseActiveAnalysis()
        Catch ex As Exception
            LogFile.Log(ex.ToString())
        End Try
    End Sub
#End Region

End Class
