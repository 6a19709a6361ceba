' Holds one loaded analysis: the component collections, descriptive metadata, extended property
' bags and the document it is shown in, and relays document and component activity to listeners as
' analysis-level events. The collections are created by the constructor or by Load, which reads an
' info XML file through XMLAnalysisReader after a version check; Start must then run to initialize
' them, and it depends on the document being set. Lookups and exports go through the collections,
' and ClearAnalysis disposes them together with the document. The document's close events drive
' the query, closing and closed sequence, which ends in disposal.
Option Explicit On

Imports System.IO
Imports ESRI.ArcGIS.PublisherControls
Imports System.Collections
Imports System.ComponentModel
Imports System.Xml
Imports System.Windows
Imports System.Windows.Forms

Friend Class CVAnalysis
       Implements ICVAnalysis

#Region " Member Variables "

       Private _Scenarios As CVScenarios
       Private _Layers As CVLayers
       Private _Elements As CVElements
       Private _Categories As CVCategories
       Private _Alerts As CVAlerts
       Private _Charts As CVCharts
       Private _ViewStates As CVViewStates
       Private _Links As CVLinks
       Private _Reports As CVReports
       Private _Scheduler As CVScheduler

       ''' <summary>
       ''' Declared WithEvents so the BeforeClose, CloseDocument and ExtentChanged handlers near the
       ''' end of the class bind to whichever document is currently assigned, including one swapped
       ''' in by Load.
       ''' </summary>
       Private WithEvents _Document As ICVDocument
       ''' <summary>
       ''' Maps a category name to an IDictionary of properties; it is wrapped with
       ''' Hashtable.Synchronized so concurrent writers go through a synchronized wrapper.
       ''' </summary>
       Private _ExtProps As Hashtable
       Private _ActiveEvents As ecv_DocumentEvents

       Private _Functions As New ArrayList
       Private WithEvents _App As ICVApplication

       Private _FunctionCategories As New ArrayList

       Private _bDeleteOp As Boolean
       Private _lstScenarioFeaturesDeleted As ArrayList

       Private _ID As System.Guid
       Private _Name As String
       Private _Description As String
       Private _Path As String
       Private _Creator As String
       Private _CreateDate As Date
       Private _AccessDate As Date
       Private _IsCurrent As Boolean = False
       Private _sActiveMapName As String
       Private _bComputationsSuspended As Boolean
       Private _bAlertsSuspended As Boolean
       Private _bDirty As Boolean
       Private _Version As Version
       Private _bSaving As Boolean


#End Region

#Region " Constructors / Destructors "

       ''' <summary>
       ''' The scheduler and the property store are always created, but the component collections
       ''' exist only when bCreateCollections is True; otherwise they stay Nothing until Load
       ''' creates them, and the collection properties return Nothing until then.
       ''' </summary>
       Public Sub New(ByVal parent As ICVApplication, ByVal doc As ICVDocument, Optional ByVal bCreateCollections As Boolean = False)
           _App = parent
           _Scheduler = New CVScheduler(Me)
           _ExtProps = Hashtable.Synchronized(New Hashtable)
           _ActiveEvents = ecv_DocumentEvents.None
           _Document = doc
           If bCreateCollections Then
               _Scenarios = New CVScenarios(Me)
               _Layers = New CVLayers(Me)
               _Elements = New CVElements(Me)
               _Categories = New CVCategories(Me)
               _Alerts = New CVAlerts(Me)
               _Charts = New CVCharts(Me)
               _ViewStates = New CVViewStates(Me)
               _Links = New CVLinks(Me)
               _Reports = New CVReports(Me)
           End If
       End Sub

       ''' <summary>
       ''' Disposing the analysis also disposes the document it holds, through ClearAnalysis.
       ''' </summary>
       Public Sub Dispose() Implements ICVAnalysis.Dispose
           ClearAnalysis()
       End Sub

#End Region

#Region " Loading "

       ''' <summary>
       ''' Accepts either the info XML file itself or the folder that holds it, and in both cases
       ''' records the parent of that folder as the analysis Path. Collections are replaced with
       ''' fresh ones only when a readable info file is found; otherwise existing collections are
       ''' kept and any missing ones are created empty at the end.
       ''' </summary>
       Public Sub Load(ByVal CVDoc As ICVDocument, ByVal Path As String, Optional ByVal sName As String = "", Optional ByVal sCreator As String = "", Optional ByVal sDescription As String = "") Implements ICVAnalysis.Load

           ' Binding the document first and pointing it back at this analysis lets its events
           ' reach the handlers in this class during and after the read.
           _Document = CVDoc
           If Not _Document Is Nothing Then
               _Document.Analysis = Me
           End If

           ' Path parameter can be directory OR filepath
           Dim sinFilepath As String
           Dim sinDir As String

           ' Example: for C:\A\B\CVAnalysisInfo.xml the directory name taken twice gives C:\A; for
           ' the folder C:\A\B the info file is C:\A\B\CVAnalysisInfo.xml and the directory name
           ' taken once again gives C:\A, so both forms yield the same Path.
           If File.Exists(Path) Then ' Path is filepath
               sinDir = System.IO.Path.GetDirectoryName(System.IO.Path.GetDirectoryName(Path))
               sinFilepath = Path
           Else ' Path is directory
               sinDir = System.IO.Path.GetDirectoryName(Path)
               sinFilepath = System.IO.Path.Combine(Path, "CVAnalysisInfo.xml")
           End If
           ' With no info file the method does not throw; it falls through and sets up a new,
           ' empty analysis named from the optional arguments.
           If File.Exists(sinFilepath) Then

               ' Check the version before loading, to avoid errors
               Dim docVersion As New XmlDocument
               docVersion.Load(sinFilepath)
               ' The Version attribute is read from the first child node of the XML document; if
               ' it is missing the load stops with a fatal AnalysisException before any collection
               ' is replaced.
               If docVersion.FirstChild.Attributes("Version") Is Nothing Then
                   Throw New AnalysisException("Incorrect analysis version", ecv_ErrorLevel.Fatal)
               End If
               Dim analysisVersion As New System.Version(docVersion.FirstChild.Attributes("Version").Value)
               Dim minAnalysisVersion As New System.Version("2.0.8.3")
               If analysisVersion >= minAnalysisVersion AndAlso analysisVersion <= System.Reflection.Assembly.GetExecutingAssembly.GetName.Version Then

                   Dim reader As New XMLAnalysisReader

                   ' Fresh collections are created before the reader runs so that it fills empty
                   ' collections owned by this analysis rather than ones left from an earlier
                   ' load.
                   _Scenarios = New CVScenarios(Me)
                   _Elements = New CVElements(Me)
                   _Layers = New CVLayers(Me)
                   _Charts = New CVCharts(Me)
                   _Links = New CVLinks(Me)
                   _Alerts = New CVAlerts(Me)
                   _Categories = New CVCategories(Me)
                   _ViewStates = New CVViewStates(Me)
                   _Reports = New CVReports(Me)

                   reader.LoadXML(sinFilepath)
                   reader.Read(Me)
               Else
                   Throw New AnalysisException("Invalid analysis version: " & docVersion.FirstChild.Attributes("Version").Value, ecv_ErrorLevel.Fatal)
               End If
           End If

           ' Read in first to fill out ID, name, creator, etc.
           Me.Path = sinDir
           ' Name is empty only when the reader supplied none (a Nothing string also compares
           ' equal to ""), which marks a new analysis; an analysis read from a file keeps its
           ' stored name, author, dates and ID, and the optional arguments are ignored.
           If Name = "" Then
               Name = sName
               Description = sDescription
               _Creator = sCreator
               DateCreated = Now
               DateModified = Now
               ID = System.Guid.NewGuid
           End If

           ' Guarantees every collection exists whichever branch ran above, so later calls such as
           ' Start and FindComponent do not hit Nothing.
           If _Scenarios Is Nothing Then
               _Scenarios = New CVScenarios(Me)
           End If
           If _Layers Is Nothing Then
               _Layers = New CVLayers(Me)
           End If
           If _Categories Is Nothing Then
               _Categories = New CVCategories(Me)
           End If
           If _Elements Is Nothing Then
               _Elements = New CVElements(Me)
           End If
           If _Charts Is Nothing Then
               _Charts = New CVCharts(Me)
           End If
           If _Alerts Is Nothing Then
               _Alerts = New CVAlerts(Me)
           End If
           If _ViewStates Is Nothing Then
               _ViewStates = New CVViewStates(Me)
           End If
           If _Links Is Nothing Then
               _Links = New CVLinks(Me)
           End If
           If _Reports Is Nothing Then
               _Reports = New CVReports(Me)
           End If

       End Sub

       ''' <summary>
       ''' Must be called after Load or after construction with bCreateCollections, since the
       ''' document and every collection are used without a Nothing check; the document starts
       ''' first, then the collections are initialized in this order, with Links left out.
       ''' </summary>
       Public Sub Start() Implements ICVAnalysis.Start
           _Document.Start()
           _Scenarios.Initialize()
           _ViewStates.Initialize()
           _Layers.Initialize()
           _Elements.Initialize()
           _Charts.Initialize()
           _Categories.Initialize()
           _Alerts.Initialize()
           _Reports.Initialize()
       End Sub


#End Region

#Region "Analysis-level functions"

       ''' <summary>
       ''' Disposes each collection that exists and clears its field, finishing with the document; a
       ''' second call finds every field already Nothing and does nothing.
       ''' </summary>
       Private Sub ClearAnalysis()
           If Not _Alerts Is Nothing Then _Alerts.Dispose()
           _Alerts = Nothing

           If Not _Elements Is Nothing Then _Elements.Dispose()
           _Elements = Nothing

           If Not _Charts Is Nothing Then _Charts.Dispose()
           _Charts = Nothing

           If Not _Layers Is Nothing Then _Layers.Dispose()
           _Layers = Nothing

           If Not _Categories Is Nothing Then _Categories.Dispose()
           _Categories = Nothing

           If Not _ViewStates Is Nothing Then _ViewStates.Dispose()
           _ViewStates = Nothing

           If Not _Scenarios Is Nothing Then _Scenarios.Dispose()
           _Scenarios = Nothing

           If Not _Links Is Nothing Then _Links.Dispose()
           _Links = Nothing

           If Not _Reports Is Nothing Then _Reports.Dispose()
           _Reports = Nothing

           If Not _Document Is Nothing Then _Document.Dispose()
           _Document = Nothing
       End Sub

       ''' <summary>
       ''' Writes a quoted, delimiter-separated table: a header row of "Name" followed by each
       ''' scenario name, then one row per assumption or indicator with its value in every scenario.
       ''' Elements of any other kind write nothing, not even an empty row.
       ''' </summary>
       Public Sub ExportDelimited(ByVal out As TextWriter, ByVal elements As ICollection, Optional ByVal sDelim As String = ",") Implements ICVAnalysis.ExportDelimited

           ' Output the column names
           out.Write("""Name""")
           For Each sc As ICVScenario In Scenarios
               ' Embedded quotes are doubled inside quoted fields; a scenario named Plan "A" is
               ' written as "Plan ""A""".
               out.Write(sDelim & """" & Replace(sc.Name, """", """""") & """")
           Next
           out.Write(vbNewLine)
           For Each elm As ICVElement In elements
               If TypeOf elm Is ICVAssumption OrElse TypeOf elm Is ICVIndicator Then out.Write("""" & Replace(elm.Name, """", """""") & """")
               If TypeOf elm Is ICVAssumption Then
                   Dim assump As ICVAssumption = CType(elm, ICVAssumption)
                   ' Scenarios is walked again for each row so the value columns follow the same
                   ' scenario order as the header, provided the collection enumerates in a stable
                   ' order.
                   For Each sc As ICVScenario In Scenarios
                       out.Write(sDelim & """" & Replace(assump(sc).AsString, """", """""") & """")
                   Next
                   out.Write(vbNewLine)
               ElseIf TypeOf elm Is ICVIndicator Then
                   Dim ind As ICVIndicator = CType(elm, ICVIndicator)
                   For Each sc As ICVScenario In Scenarios
                       out.Write(sDelim & """" & Replace(ind(sc).AsString, """", """""") & """")
                   Next
                   out.Write(vbNewLine)
               End If
           Next
           ' Flushes the writer but leaves it open; the caller owns and closes it.
           Call out.Flush()
       End Sub

       ''' <summary>
       ''' Selects the elements of one component type from the element collection and writes them
       ''' with the overload above.
       ''' </summary>
       Public Sub ExportDelimited(ByVal out As TextWriter, ByVal type As ecv_ComponentType, Optional ByVal sDelim As String = ",") Implements ICVAnalysis.ExportDelimited
           ExportDelimited(out, _Elements.GetElements(type), sDelim)
       End Sub

#End Region

#Region "Accessor methods"

       ''' <summary>
       ''' Only records the flag in _bAlertsSuspended; nothing in this class reads it.
       ''' </summary>
       Private Sub SuspendAlerts(ByVal Suspend As Boolean)
           _bAlertsSuspended = Suspend
       End Sub
#End Region

#Region " ICVAnalysis Implementation "

       Public Property ID() As System.Guid Implements ICVAnalysisComponent.ID
           Get
               Return _ID
           End Get
           Set(ByVal Value As System.Guid)
               _ID = Value
           End Set
       End Property

       Public Property Path() As String Implements ICVAnalysis.Path
           Get
               Return _Path
           End Get
           Set(ByVal Value As String)
               _Path = Value
           End Set
       End Property

       Public Property Author() As String Implements ICVAnalysis.Author
           Get
               Return _Creator
           End Get
           Set(ByVal Value As String)
               _Creator = Value
           End Set
       End Property

       Public Property DateCreated() As Date Implements ICVAnalysis.DateCreated
           Get
               Return _CreateDate
           End Get
           Set(ByVal Value As Date)
               _CreateDate = Value
           End Set
       End Property

       Public Property DateModified() As Date Implements ICVAnalysis.DateModified
           Get
               Return _AccessDate
           End Get
           Set(ByVal Value As Date)
               _AccessDate = Value
           End Set
       End Property

       ''' <summary>
       ''' Names longer than 50 characters are cut to their first 50 characters; shorter names are
       ''' stored unchanged.
       ''' </summary>
       Public Property Name() As String Implements ICVAnalysisComponent.Name
           Get
               Return _Name
           End Get
           Set(ByVal Value As String)
               If Value.Length > 50 Then
                   Value = Value.Substring(0, 50)
               End If
               _Name = Value
           End Set
       End Property

       Public Property Description() As String Implements ICVAnalysisComponent.Description
           Get
               Return _Description
           End Get
           Set(ByVal Value As String)
               _Description = Value
           End Set
       End Property

       ''' <summary>
       ''' The analysis is its own owning analysis, so the getter returns this instance and any
       ''' attempt to reassign it throws NotSupportedException.
       ''' </summary>
       Public Property Analysis() As ICVAnalysis Implements ICVAnalysisComponent.Analysis
           Get
               Analysis = Me
           End Get
           Set(ByVal Value As ICVAnalysis)
               Throw New NotSupportedException
           End Set
       End Property

       Public ReadOnly Property ComponentType() As ecv_ComponentType Implements ICVAnalysisComponent.ComponentType
           Get
               Return ecv_ComponentType.Analysis
           End Get
       End Property

       ''' <summary>
       ''' Returns a new, empty list on every call, so the analysis reports no dependents and
       ''' changes made to the returned list are not kept.
       ''' </summary>
       Public ReadOnly Property Dependents() As CVDependencyList Implements ICVAnalysisComponent.Dependents
           Get
               Return New CVDependencyList
           End Get
       End Property

       ''' <summary>
       ''' Like Dependents, a new empty list per call: the analysis has no precedents.
       ''' </summary>
       Public ReadOnly Property Precedents() As CVDependencyList Implements ICVAnalysisComponent.Precedents
           Get
               Return New CVDependencyList
           End Get
       End Property

       Public ReadOnly Property FullName() As String Implements ICVAnalysisComponent.FullName
           Get
               Return "Analysis:" & Name
           End Get
       End Property

       Public ReadOnly Property Application() As ICVApplication Implements ICVAnalysis.Application
           Get
               Return _App
           End Get
       End Property

       Public ReadOnly Property Alerts() As ICVAlertCollection Implements ICVAnalysis.Alerts
           <System.Diagnostics.DebuggerStepThrough()> Get
               Return _Alerts
           End Get
       End Property

       Public ReadOnly Property Charts() As ICVChartCollection Implements ICVAnalysis.Charts
           <System.Diagnostics.DebuggerStepThrough()> Get
               Return _Charts
           End Get
       End Property

       ''' <summary>
       ''' A new helper over the layer sources is built on each access, so repeated calls return
       ''' different wrapper objects over the same sources.
       ''' </summary>
       Public ReadOnly Property Datasets() As ICVDatasetCollection Implements ICVAnalysis.Datasets
           Get
               Return New CVDatasetHelper(_Layers.LayerSources)
           End Get
       End Property

       Public ReadOnly Property Indicators() As ICVIndicatorCollection Implements ICVAnalysis.Indicators
           <System.Diagnostics.DebuggerStepThrough()> Get
               Return _Elements.Indicators
           End Get
       End Property

       ''' <summary>
       ''' Also builds a new helper each time, passing this analysis to it.
       ''' </summary>
       Public ReadOnly Property Attributes() As ICVAttributeCollection Implements ICVAnalysis.Attributes
           <System.Diagnostics.DebuggerStepThrough()> Get
               Return New CVAttributesHelper(Me)
           End Get
       End Property

       Public ReadOnly Property Assumptions() As ICVAssumptionCollection Implements ICVAnalysis.Assumptions
           <System.Diagnostics.DebuggerStepThrough()> Get
               Return _Elements.Assumptions
           End Get
       End Property

       Public ReadOnly Property Layers() As ICVLayerCollection Implements ICVAnalysis.Layers
           <System.Diagnostics.DebuggerStepThrough()> Get
               Return _Layers
           End Get
       End Property

       Public ReadOnly Property Scenarios() As ICVScenarioCollection Implements ICVAnalysis.Scenarios
           <System.Diagnostics.DebuggerStepThrough()> Get
               Return _Scenarios
           End Get
       End Property

       Public ReadOnly Property ViewStates() As ICVViewStateCollection Implements ICVAnalysis.ViewStates
           <System.Diagnostics.DebuggerStepThrough()> Get
               Return _ViewStates
           End Get
       End Property

       Public ReadOnly Property Categories() As ICVCategoryCollection Implements ICVAnalysis.Categories
           <System.Diagnostics.DebuggerStepThrough()> Get
               Return _Categories
           End Get
       End Property

       Public ReadOnly Property Links() As ICVLinker Implements ICVAnalysis.Links
           <System.Diagnostics.DebuggerStepThrough()> Get
               Return _Links
           End Get
       End Property

       Public ReadOnly Property Reports() As ICVReportCollection Implements ICVAnalysis.Reports
           <System.Diagnostics.DebuggerStepThrough()> Get
               Return _Reports
           End Get
       End Property

       Public ReadOnly Property Scheduler() As ICVScheduler Implements ICVAnalysis.Scheduler
           <System.Diagnostics.DebuggerStepThrough()> Get
               Return _Scheduler
           End Get
       End Property

       ''' <summary>
       ''' Looks a component up by ID, restricted to one type or searching all of them. With All,
       ''' the searches run in a fixed order (elements, alerts, categories, charts, datasets,
       ''' layers, reports, scenarios, view states) and the first match wins; a type not listed in
       ''' the Select Case returns Nothing.
       ''' </summary>
       Public Function FindComponent(ByVal ID As System.Guid, Optional ByVal ComponentType As ecv_ComponentType = ecv_ComponentType.All) As ICVAnalysisComponent Implements ICVAnalysis.FindComponent
           Select Case ComponentType
               Case ecv_ComponentType.All
                   Dim comp As ICVAnalysisComponent = _Elements.GetElement(ID, ComponentType)
                   If comp Is Nothing Then comp = _Alerts(ID)
                   If comp Is Nothing Then comp = _Categories(ID)
                   If comp Is Nothing Then comp = _Charts(ID)
                   If comp Is Nothing Then comp = Datasets.FindDataset(ID)
                   If comp Is Nothing Then comp = _Layers(ID)
                   If comp Is Nothing Then comp = _Reports(ID)
                   If comp Is Nothing Then comp = _Scenarios(ID)
                   If comp Is Nothing Then comp = _ViewStates(ID)
                   FindComponent = comp
               Case ecv_ComponentType.Analysis
                   ' For the Analysis type the ID is not compared; this instance is returned
                   ' whatever ID is passed.
                   FindComponent = Me
               Case ecv_ComponentType.Assumption, ecv_ComponentType.Indicator, ecv_ComponentType.Attribute
                   FindComponent = _Elements.GetElement(ID, ComponentType)
               Case ecv_ComponentType.Alert
                   FindComponent = _Alerts(ID)
               Case ecv_ComponentType.Category
                   FindComponent = _Categories(ID)
               Case ecv_ComponentType.Chart
                   FindComponent = _Charts(ID)
               Case ecv_ComponentType.Dataset
                   FindComponent = Datasets.FindDataset(ID)
               Case ecv_ComponentType.Layer
                   FindComponent = _Layers(ID)
               Case ecv_ComponentType.Report
                   FindComponent = _Reports(ID)
               Case ecv_ComponentType.Scenario
                   FindComponent = _Scenarios(ID)
               Case ecv_ComponentType.ViewState
                   FindComponent = _ViewStates(ID)
           End Select
       End Function

       ''' <summary>
       ''' Gathers every element across all element kinds by asking the element collection for type
       ''' All.
       ''' </summary>
       Public Function GetAllElements() As System.Collections.ICollection Implements ICVAnalysis.GetAllElements
           Return _Elements.GetElements(ecv_ComponentType.All)
       End Function

       Public ReadOnly Property Units() As ICVUnitCollection Implements ICVAnalysis.Units
           <System.Diagnostics.DebuggerStepThrough()> Get
               Return CVUnits.Instance
           End Get
       End Property

       Public ReadOnly Property Document() As ICVDocument Implements ICVAnalysis.Document
           <System.Diagnostics.DebuggerStepThrough()> Get
               Return _Document
           End Get
       End Property

#End Region

#Region " Document Mode Handling "

       ''' <summary>
       ''' The getter falls back to the base scenario's name while no map name has been set, but the
       ''' setter reports the raw previous field value, so the first change sends an empty old name
       ''' even though the getter was returning the base scenario name.
       ''' </summary>
       Public Property ActiveMapName() As String Implements ICVAnalysis.ActiveMapName
           Get
               If _sActiveMapName = "" Then
                   Return Scenarios.BaseScenario.Name
               Else
                   Return _sActiveMapName
               End If
           End Get
           Set(ByVal Value As String)
               ' The change event fires on every assignment, including one that sets the same name
               ' again.
               Dim OldMapName As String = _sActiveMapName
               _sActiveMapName = Value
               RaiseActiveMapChanged(_sActiveMapName, OldMapName)
           End Set
       End Property

       ''' <summary>
       ''' True when the active map name, or the base scenario name it falls back to, names a
       ''' scenario in the collection; other map names give False.
       ''' </summary>
       Public ReadOnly Property ActiveMapIsScenario() As Boolean Implements ICVAnalysis.ActiveMapIsScenario
           Get
               Return _Scenarios.Contains(ActiveMapName)
           End Get
       End Property


#End Region

#Region " Versioning "
       Public Property Version() As Version Implements ICVAnalysis.Version
           <System.Diagnostics.DebuggerStepThrough()> Get
               Return _Version
           End Get
           <System.Diagnostics.DebuggerStepThrough()> Set(ByVal Value As Version)
               _Version = Value
           End Set
       End Property

#End Region

#Region " Misc. helper functions "

       ''' <summary>
       ''' The tick is forwarded to the current document through the Document property.
       ''' </summary>
       Public Sub Tick() Implements ICVAnalysis.Tick
           ' Pass the Tick to the document
           Document.Tick()
       End Sub

       ''' <summary>
       ''' The getter returns a new, unstored Hashtable for a category that has not been set, so
       ''' entries added to it are lost unless the dictionary is assigned back through the setter;
       ''' for a stored category the same dictionary instance is returned and edits to it persist.
       ''' </summary>
       Public Property ExtendedProperties(ByVal PropertyCategory As String) As Collections.IDictionary Implements ICVAnalysis.ExtendedProperties
           Get
               If _ExtProps(PropertyCategory) Is Nothing Then
                   Return New Hashtable
               Else
                   Return CType(_ExtProps(PropertyCategory), IDictionary)
               End If
           End Get
           Set(ByVal Value As Collections.IDictionary)
               _ExtProps(PropertyCategory) = Value
           End Set
       End Property

       ''' <summary>
       ''' Returns the live key collection of the synchronized store, listing only categories that
       ''' have been assigned through the setter.
       ''' </summary>
       Public ReadOnly Property ExtendedPropertyCategories() As Collections.ICollection Implements ICVAnalysis.ExtendedPropertyCategories
           Get
               Return _ExtProps.Keys
           End Get
       End Property

#End Region

#Region " Events (including helpers and handlers) "

       'Raised when Alerts are activated
       Public Event AlertsActivated As ICVAnalysis.AlertsActivatedEventHandler Implements ICVAnalysis.AlertsActivated

       'Raised when alerts are cleared 
       Public Event AlertsCleared As ICVAnalysis.AlertsClearedEventHandler Implements ICVAnalysis.AlertsCleared

       'Raised when alerts are activated on a layer
       Public Event LayerAlertsActivated As ICVAnalysis.LayerAlertsActivatedEventHandler Implements ICVAnalysis.LayerAlertsActivated

       'Raised after the analysis is closed
       Public Event AnalysisClosed As ICVAnalysis.AnalysisClosedEventHandler Implements ICVAnalysis.AnalysisClosed

       'Raised before the analysis is closed
       Public Event AnalysisClosing As ICVAnalysis.AnalysisClosingEventHandler Implements ICVAnalysis.AnalysisClosing

       'Raised when asking whether to close the analysis
       Public Event QueryAnalysisClose As ICVAnalysis.QueryAnalysisCloseEventHandler Implements ICVAnalysis.QueryAnalysisClose

       'Raised when the active map changes
       Public Event ActiveMapChanged As ICVAnalysis.ActiveMapChangedEventHandler Implements ICVAnalysis.ActiveMapChanged

       'Raised when the current extent changes
       Public Event MapExtentChanged As ICVAnalysis.MapExtentChangedEventHandler Implements ICVAnalysis.MapExtentChanged

       'Raised when the component(chart) is changed
       Public Event ComponentChanged As ICVAnalysis.ComponentChangedEventHandler Implements ICVAnalysis.ComponentChanged

       Public Sub RaiseAlertsActivated(ByVal ActiveAlerts As ArrayList, ByVal InactiveAlerts As ArrayList, ByVal Scenario As ICVScenario) Implements ICVAnalysis.RaiseAlertsActivated
           RaiseEvent AlertsActivated(ActiveAlerts, InactiveAlerts, Scenario)
       End Sub

       Public Sub RaiseAlertsCleared(ByVal Scenario As ICVScenario) Implements ICVAnalysis.RaiseAlertsCleared
           RaiseEvent AlertsCleared(Scenario)
       End Sub

       ''' <summary>
       ''' Listeners receive the scenario's name rather than the scenario object, so Scenario must
       ''' not be Nothing.
       ''' </summary>
       Public Sub RaiseLayerAlertsActivated(ByVal LayerID As Integer, ByVal AlertQueries As ArrayList, ByVal AlertColors As ArrayList, ByVal Scenario As ICVScenario) Implements ICVAnalysis.RaiseLayerAlertsActivated
           RaiseEvent LayerAlertsActivated(LayerID, AlertQueries, AlertColors, Scenario.Name)
       End Sub

       Public Sub RaiseAnalysisClosed() Implements ICVAnalysis.RaiseAnalysisClosed
           RaiseEvent AnalysisClosed(Me)
       End Sub

       Public Sub RaiseAnalysisClosing() Implements ICVAnalysis.RaiseAnalysisClosing
           RaiseEvent AnalysisClosing(Me)
       End Sub

       Public Sub RaiseActiveMapChanged(ByVal CurrentMapName As String, ByVal OldMapName As String) Implements ICVAnalysis.RaiseActiveMapChanged
           RaiseEvent ActiveMapChanged(CurrentMapName, OldMapName)
       End Sub

       Public Sub RaiseCurrentExtentChanged(ByVal Extent As ICVExtent) Implements ICVAnalysis.RaiseCurrentExtentChanged
           RaiseEvent MapExtentChanged(Extent)
       End Sub

       Public Sub RaiseQueryAnalysisClose(ByVal e As QueryAnalysisCloseEventArgs) Implements ICVAnalysis.RaiseQueryAnalysisClose
           RaiseEvent QueryAnalysisClose(Me, e)
       End Sub

       Public Sub RaiseComponentChanged(ByVal Chart As ICVChart) Implements ICVAnalysis.RaiseComponentChanged
           RaiseEvent ComponentChanged(Chart)
       End Sub

       ''' <summary>
       ''' Asks the QueryAnalysisClose listeners first; only if none of them cancels does
       ''' AnalysisClosing fire, and the combined Cancel result is copied back so the document stays
       ''' open when any listener refuses.
       ''' </summary>
       Private Sub _Document_BeforeClose(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles _Document.BeforeClose

           Dim qacea As New QueryAnalysisCloseEventArgs
           RaiseQueryAnalysisClose(qacea)
           If Not qacea.Cancel Then
               RaiseAnalysisClosing()
           End If
           e.Cancel = qacea.Cancel
       End Sub

       ''' <summary>
       ''' Raises AnalysisClosed while the collections are still intact, then disposes the analysis,
       ''' which also disposes and releases the document that raised this event.
       ''' </summary>
       Private Sub _Document_CloseDocument(ByVal sender As Object, ByVal e As System.EventArgs) Handles _Document.CloseDocument
           RaiseAnalysisClosed()
           Dispose()
           ' The collect, wait-for-finalizers and message-pump cycle runs twice, so objects that
           ' become unreachable only after the first round's finalizers or pumped messages are
           ' collected as well.
           GC.Collect()
           GC.WaitForPendingFinalizers()
           System.Windows.Forms.Application.DoEvents()
           GC.Collect()
           GC.WaitForPendingFinalizers()
           System.Windows.Forms.Application.DoEvents()
       End Sub

       ''' <summary>
       ''' Reads the new extent from the document and passes it on to MapExtentChanged listeners.
       ''' </summary>
       Private Sub _Document_ExtentChanged(ByVal sender As Object, ByVal e As EventArgs) Handles _Document.ExtentChanged
           RaiseCurrentExtentChanged(_Document.Extent)
       End Sub

#End Region

   End Class
