' Defines the ArcMap commands and the root-level Data menu that expose the analysis features of
' the extension. Each command derives from CVBaseCommand, passing a name, a caption and sometimes
' a bitmap resource to the base constructor, and sets its message, tooltip and help fields there.
' Enabled overrides check the extension state, the active analysis and, where relevant, the edit
' session or layer count, and they leave an explanatory `_sMessage` whenever they return False.
' OnClick handlers mostly open a modal dialog bound to the active analysis. The editing command
' caches its enabled and checked state between framework calls and asks ArcMap to redraw its icon
' when editor events or its enabled state change.
Imports RenmeLix.Utility
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.esriSystem
Imports RenmeLix.BasicUI
Imports RenmeLix.Analysis
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports RenmeLix.AnalysisUI
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.SystemUI


'''<summary>
''' Validate for CViz Pro Command
''' </summary>
<ComVisible(True)> _
<Guid("3E490E1B-F334-4E73-98B2-69BDC053012D")> _
<ProgId("RenmeLix.MxExtension.CVValidateForProCmd")> _
Public Class CVValidateForProCmd
  Inherits CVBaseCommand
  ''' <summary>
  ''' Repeats the Guid attribute value, so changing one without the other leaves them out of step.
  ''' </summary>
  Public Const ClassId As String = "3E490E1B-F334-4E73-98B2-69BDC053012D"
  Public Const ProgId As String = "RenmeLix.MxExtension.CVValidateForProCmd"

#Region "COM Registration Function(s)"
  '''<summary>
  ''' Required method for ArcGIS Component Category registration -
  ''' Prevents modification of component through registry.
  '''</summary>
  <ComRegisterFunction(), ComVisible(False)> _
  Public Shared Sub OnRegister(ByVal regKey As String)
    'Register the COM class as a member of ArcGIS Menu Commands Category
    MxCommands.Register(regKey)
  End Sub

  '''<summary>
  ''' Required method for ArcGIS Component Category unregistration -
  ''' Allow modification of component through registry.
  '''</summary>
  <ComUnregisterFunction(), ComVisible(False)> _
  Public Shared Sub OnUnRegister(ByVal regKey As String)
    'Unregister the COM class as a member of ArcGIS Menu Commands Category
    MxCommands.Unregister(regKey)
  End Sub
#End Region

  Public Sub New()
    ' The base constructor gets an internal name, the menu caption and a bitmap resource name;
    ' commands further down that pass only two arguments have no icon of their own.
    MyBase.New("CVValidateForProCmd", "Validate for CViz Pro", "CVPro_16.png")
    Me._sDefaultMessage = "Clean this analysis and identify any changes needed before it can be imported by CViz Pro"
    Me._sToolTip = "Clean this analysis and identify any changes needed before it can be imported by CViz Pro"
    Me._iHelpContextId = 0
    ' Sets the base flag for requiring an analysis. This class has no Enabled override, so its
    ' enabled state comes entirely from CVBaseCommand.
    Me._bRequireAnalysis = True
  End Sub

  Public Overrides Sub OnClick()
    ' A new converter is built on every click, bound to the application window and given whatever
    ' analysis is active at that moment.
    Dim converter As New CVProConverter(AppWindow)
    converter.PrepForCVPro(Extension.ActiveAnalysis)
  End Sub

End Class

'''<summary>
''' ESRI Command
''' </summary>
<ComVisible(true)> _
<Guid("61A2DA27-CAAF-48d2-AB0E-DAEEB1E38DD4")> _
<ProgId("RenmeLix.MxExtension.ImprovePerformanceCmd")> _
Public Class CVImprovePerformanceCmd
  Inherits CVBaseCommand
  Public Const ClassId As String = "61A2DA27-CAAF-48d2-AB0E-DAEEB1E38DD4"
  Public Const InterfaceId As String = "57C12A61-D9D4-443b-948A-4D6B72891C69"
  Public Const EventsId As String = "BFB97586-9760-4a35-B0D2-8E19BAB04AF6"
  Public Const ProgId As String = "RenmeLix.MxExtension.ImprovePerformanceCmd"

#Region "COM Registration Function(s)"
  '''<summary>
  ''' Required method for ArcGIS Component Category registration -
  ''' Prevents modification of component through registry.
  '''</summary>
  <ComRegisterFunction(), ComVisible(False)> _
  Public Shared Sub OnRegister(ByVal regKey As String)
    'Register the COM class as a member of ArcGIS Menu Commands Category
    MxCommands.Register(regKey)
  End Sub

  '''<summary>
  ''' Required method for ArcGIS Component Category unregistration -
  ''' Allow modification of component through registry.
  '''</summary>
  <ComUnregisterFunction(), ComVisible(False)> _
  Public Shared Sub OnUnRegister(ByVal regKey As String)
    'Unregister the COM class as a member of ArcGIS Menu Commands Category
    MxCommands.Unregister(regKey)
  End Sub
#End Region

  Public Sub New()
    MyBase.New("ImprovePerformanceCmd", "Improve Analysis Performance...")
    Me._sDefaultMessage = "Potentially improve analysis performance by creating attribute indexes"
    Me._sToolTip = "Improve Analysis Performance"
    Me._iHelpContextId = 0
  End Sub

  #Region "Overriden ICommand Property(s)"

  ''' <summary>
  ''' Two gates in order, each returning False early with its own reason in `_sMessage`: the
  ''' extension must be enabled, then an analysis must be active. Only when both pass is the default
  ''' message restored.
  ''' </summary>
  Public Overrides ReadOnly Property Enabled() As Boolean
    Get
      Dim bReturn As Boolean = False
      Dim cizApp As ICVApplication = Extension
      If DirectCast(cizApp, IExtensionConfig).State <> esriExtensionState.esriESEnabled Then


        ' Extension is not enabled
        _sMessage = String.Format("{0} {1}", _sCaption, "Disabled: Scenario 360 extension is disabled.")


        ' Returning here skips the analysis lookup, which needs the extension to be running.
        Return False

      End If
      Dim cizAnalysis As ICVAnalysis = cizApp.ActiveAnalysis

      If cizAnalysis Is Nothing Then
        _sMessage = _sCaption & " Disabled: Current document is NOT an analysis."
        Return False
      End If

      bReturn = True
      _sMessage = _sDefaultMessage

      ' Reaching this point means both checks passed, so the result is always True here.
      Return bReturn
    End Get
  End Property

  Public Overrides Sub OnClick()
    ' The analysis itself decides whether any indexes are worth creating. If none are, the user
    ' gets an information box instead of an empty dialog.
    If Extension.ActiveAnalysis.CanImproveUpdatePerformance Then
      Dim addIndexForm As New CreateAttributeIndexes(Extension.ActiveAnalysis, False)
      addIndexForm.ShowDialog(Extension.FormsManager.AppWindow)
    Else
      RenmeLix.BasicUI.MessageBox.Show(Extension.FormsManager.AppWindow, "There are no attribute indexes to be created.", "Improve Analysis Performance", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Information)
    End If
  End Sub

#End Region

End Class

''' <summary>
'''The Data menu in the menu bar.
''' </summary>
<ComVisible(True)> _
<Guid("88e149b4-06f0-4609-9204-f6a6955a0d92")> _
<ProgId("RenmeLix.MxExtension.DataMenu")> _
Public Class CVDataMenu : Implements ESRI.ArcGIS.SystemUI.IMenuDef, ESRI.ArcGIS.Framework.IRootLevelMenu
  Public Const ClassId As String = "88e149b4-06f0-4609-9204-f6a6955a0d92"
  Public Const InterfaceId As String = "c1d2f235-762f-4c98-951f-bf1b46b61c95"
  Public Const EventsId As String = "93de5c80-c4a2-4668-a1ef-d2cb7e3b2c3d"
  Public Const ProgId As String = "RenmeLix.MxExtension.DataMenu"

#Region "COM Registration Function(s)"
  ''' <summary>
  ''' Required method for ArcGIS Component Category registration -
  ''' Prevents modification of component through registry.
  ''' </summary>
  ''' <param name="regKey">Reg Key.</param>
  <ComRegisterFunction(), ComVisible(False)> _
  Public Shared Sub OnRegister(ByVal regKey As String)
    'Register the COM class as a member of ArcGIS Command Bars Category.
    MxCommandBars.Register(regKey)
  End Sub

  ''' <summary>
  ''' Required method for ArcGIS Component Category unregistration -
  ''' Allow modification of component through registry.
  ''' </summary>
  ''' <param name="regKey">Reg Key.</param>
  <ComUnregisterFunction(), ComVisible(False)> _
  Public Shared Sub OnUnRegister(ByVal regKey As String)
    'Unregister the COM class as a member of ArcGIS Command Bars Category.
    MxCommandBars.Unregister(regKey)
  End Sub

#End Region

#Region "IMenuDef Members"

  ''' <summary>Caption.</summary>
  Public ReadOnly Property Caption() As String Implements ESRI.ArcGIS.SystemUI.IMenuDef.Caption
    Get
      Return ("Data")
    End Get
  End Property

  ''' <summary>Gets item info.</summary>
  ''' <param name="pos">Position.</param>
  ''' <param name="itemDef">Item def.</param>
  Public Sub GetItemInfo(ByVal pos As Integer, ByVal itemDef As ESRI.ArcGIS.SystemUI.IItemDef) Implements ESRI.ArcGIS.SystemUI.IMenuDef.GetItemInfo
    ' Each position maps to a command ProgId. Renaming a ProgId constant in this file means
    ' changing the matching string here too. Group = True makes that item begin a new group, so
    ' the menu reads Editing, Attribute | DynamicUpdates, UpdateAnalysis, UpdateIsSelected |
    ' ExternalTables | LoadData. A position outside 0–6 leaves itemDef untouched.
    Select Case pos
      Case 0 : itemDef.ID = "RenmeLix.MxExtension.EditingCmd" : itemDef.Group = False
      Case 1 : itemDef.ID = "RenmeLix.MxExtension.AttributeCmd" : itemDef.Group = False
      Case 2 : itemDef.ID = "RenmeLix.MxExtension.DynamicUpdatesCmd" : itemDef.Group = True
      Case 3 : itemDef.ID = "RenmeLix.MxExtension.UpdateAnalysisCmd" : itemDef.Group = False
      Case 4 : itemDef.ID = "RenmeLix.MxExtension.UpdateIsSelectedCmd" : itemDef.Group = False
      Case 5 : itemDef.ID = "RenmeLix.MxExtension.ExternalTablesCmd" : itemDef.Group = True
      Case 6 : itemDef.ID = "RenmeLix.MxExtension.LoadDataCmd" : itemDef.Group = True
    End Select
  End Sub

  ''' <summary>Gets item count.</summary>
  Public ReadOnly Property ItemCount() As Integer Implements ESRI.ArcGIS.SystemUI.IMenuDef.ItemCount
    Get
      ' Must equal the number of Case branches above, because the framework asks for positions 0
      ' through ItemCount - 1; adding an item means raising this count.
      Return 7
    End Get
  End Property

  ''' <summary>Gets name.</summary>
  Public ReadOnly Property Name() As String Implements ESRI.ArcGIS.SystemUI.IMenuDef.Name
    Get
      Return "Scenario360_DataMenu"
    End Get
  End Property

#End Region

End Class

''' <summary>
''' Summary description for CVDynamicUpdatesCmd.
''' </summary>
<ComVisible(True)> _
<Guid("d4394362-130b-4654-89ea-d2ea87a6d257")> _
<ProgId("RenmeLix.MxExtension.DynamicUpdatesCmd")> _
Public NotInheritable Class CVDynamicUpdatesCmd
  Inherits CVBaseCommand
  Public Const ClassId As String = "d4394362-130b-4654-89ea-d2ea87a6d257"
  Public Const InterfaceId As String = "102d73fb-fa24-455b-87b2-ee26e0912082"
  Public Const EventsId As String = "1db8a052-85e1-44c6-b659-148128543ad1"
  Public Const ProgId As String = "RenmeLix.MxExtension.DynamicUpdatesCmd"


#Region "COM Registration Function(s)"
  ''' <summary>
  ''' Required method for ArcGIS Component Category registration -
  ''' Prevents modification of component through registry.
  ''' </summary>
  <ComRegisterFunction(), ComVisible(False)> _
  Public Shared Sub OnRegister(ByVal regKey As String)
    'Register the COM class as a member of ArcGIS Menu Commands Category.
    MxCommands.Register(regKey)
  End Sub

  ''' <summary>
  ''' Required method for ArcGIS Component Category unregistration -
  ''' Allow modification of component through registry.
  ''' </summary>
  <ComUnregisterFunction(), ComVisible(False)> _
  Public Shared Sub OnUnRegister(ByVal regKey As String)
    'Unregister the COM class as a member of ArcGIS Menu Commands Category.
    MxCommands.Unregister(regKey)
  End Sub
#End Region

  Public Sub New()
    ' Unlike CVImprovePerformanceCmd, this constructor also seeds `_sMessage`, so the default text
    ' is in place before any Enabled check has run.
    MyBase.New("DynamicUpdates", "Dynamic Updates...", "cvtoolbar_dynamic.bmp")
    Me._sDefaultMessage = "Set the status of the dynamic updates in the analysis"
    _sMessage = _sDefaultMessage
    Me._sToolTip = "Enable/Disable Dynamic Updates"
    Me._iHelpContextId = 510
  End Sub

#Region "Overriden ICommand Method(s)"

  Public Overrides Sub OnClick()
    ' The form is built outside the Try, so only failures raised while the dialog is shown get the
    ' error box with its stack trace.
    Dim cizDynamicUpdates As New DynamicUpdates(Extension.ActiveAnalysis)

    Try
      cizDynamicUpdates.ShowDialog(Extension.FormsManager.AppWindow)
    Catch e As System.Exception
      RenmeLix.BasicUI.MessageBox.Show(AppWindow, e.Message, "Error", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, e.StackTrace, 400)
    End Try

  End Sub

  Protected Overrides Sub Finalize()
    MyBase.Finalize()
  End Sub

#End Region

End Class

''' <summary>
''' Summary description for CVEditingCmd.
''' </summary>
<ComVisible(True)> _
<Guid("769cf49a-909f-4a71-9790-67be2aeab7fa")> _
<ProgId("RenmeLix.MxExtension.EditingCmd")> _
Public Class CVEditingCmd : Inherits CVBaseCommand
  ''' <summary>
  ''' Result of the last Enabled evaluation. Checked and Tooltip read this cached value rather than
  ''' recomputing it.
  ''' </summary>
  Private _bEnabled As Boolean
  ''' <summary>
  ''' Cached by Checked and read by OnClick, Tooltip and Bitmap, so those members reflect the state
  ''' as of the last Checked call.
  ''' </summary>
  Private _bChecked As Boolean
  ''' <summary>
  ''' Loaded from resources in the constructor. `_sCaption` switches between these two strings as
  ''' editing starts and stops.
  ''' </summary>
  Private _sTooltip_Start As String
  Private _sTooltip_Stop As String
  Private _bmpStart As System.Drawing.Bitmap
  Private _bmpStop As System.Drawing.Bitmap
  ''' <summary>
  ''' GDI bitmap handles are created lazily by Bitmap from the managed bitmaps above; Zero means not
  ''' yet created.
  ''' </summary>
  Private _hbmpStart As IntPtr = IntPtr.Zero
  Private _hbmpStop As IntPtr = IntPtr.Zero
  ''' <summary>
  ''' Set by the editor and analysis event handlers; it forces an icon refresh the next time Enabled
  ''' is read.
  ''' </summary>
  Private refreshCmd As Boolean
  ''' <summary>
  ''' Identifies this command to RefreshBitmap; its value is the braced ClassId, so the two must
  ''' stay identical.
  ''' </summary>
  Private cmdUID As UID
  Public Const ClassId As String = "769cf49a-909f-4a71-9790-67be2aeab7fa"
  Public Const InterfaceId As String = "480dd247-5923-48ee-a213-38b89afcac01"
  Public Const EventsId As String = "8a681b10-107b-46b8-8478-1cdf35ad6900"
  Public Const ProgId As String = "RenmeLix.MxExtension.EditingCmd"


#Region "COM Registration Function(s)"
  <ComRegisterFunction(), ComVisible(False)> _
  Public Shared Sub OnRegister(ByVal regKey As String)
    'Register the COM class as a member of ArcGIS Menu Commands Category.
    MxCommands.Register(regKey)
  End Sub

  <ComUnregisterFunction(), ComVisible(False)> _
  Public Shared Sub OnUnRegister(ByVal regKey As String)
    'Unregister the COM class as a member of ArcGIS Menu Commands Category.
    MxCommands.Unregister(regKey)
  End Sub
#End Region

  Public Sub New()
    ' The caption starts empty and is replaced with the start tooltip at the end of the
    ' constructor.
    MyBase.New("Editing", "")
    ' Strings and bitmaps load in separate Try blocks, so a failure in one still lets the other
    ' load. If the strings fail, `_sCaption` ends up Nothing.
    Try
      _sTooltip_Start = RenmeLix.Utility.CVResourceLoader.LoadString("tip_startediting")
      _sTooltip_Stop = RenmeLix.Utility.CVResourceLoader.LoadString("tip_stopediting")
    Catch e As System.Exception
      CVError.ShowError(AppWindow, New ExtensionException("Error creating Edit ICommand", e, ecv_ErrorLevel.Critical))
    End Try

    Try
      Dim ptMargins As New Point(0, 0)
      _bmpStart = RenmeLix.Utility.CVResourceLoader.LoadBitmap("cvtoolbar_starteditingmap.bmp", ptMargins)
      _bmpStop = RenmeLix.Utility.CVResourceLoader.LoadBitmap("cvtoolbar_stopeditingmap.bmp", ptMargins)

      ' Built inside the bitmap Try block, so a bitmap load failure leaves cmdUID unset.
      cmdUID = New UIDClass
      cmdUID.Value = "{769cf49a-909f-4a71-9790-67be2aeab7fa}"
    Catch e As Exception
      CVError.ShowError(AppWindow, New ExtensionException("Error creating Edit ICommand", e, ecv_ErrorLevel.Critical))

    End Try

    _sMessage = "Start or stop an ArcMap editing session of Scenario 360 components"
    _sDefaultMessage = _sMessage
    _sCaption = _sTooltip_Start
    _iHelpContextId = 1006

  End Sub

  Public Overrides Sub OnCreate(ByVal hook As Object)
    MyBase.OnCreate(hook)
    ' Each handler only raises refreshCmd. The icon is actually refreshed the next time the
    ' framework polls Enabled, not from inside the event.
    AddHandler Extension.AnalysisLoaded, AddressOf Extension_AnalysisLoaded
    AddHandler Extension.EditorEvents.EditingStarted, AddressOf EditorEvents_EditingStarted
    AddHandler Extension.EditorEvents.EditingStopped, AddressOf EditorEvents_EditingStopped
    refreshCmd = False
  End Sub

  Private Sub EditorEvents_EditingStopped(ByVal sender As Object, ByVal e As RenmeLix.Analysis.EditingStoppedEventArgs)
    refreshCmd = True
  End Sub

  Private Sub EditorEvents_EditingStarted(ByVal sender As Object, ByVal e As RenmeLix.Analysis.EditingStartedEventArgs)
    refreshCmd = True
  End Sub

  Private Sub Extension_AnalysisLoaded(ByVal sender As Object, ByVal e As RenmeLix.Analysis.AnalysisEventArgs)
    refreshCmd = True
  End Sub


  Public Overrides ReadOnly Property Message() As String
    Get
      Return MyBase.Message
    End Get
  End Property

  Public Overrides Sub OnClick()
    ' Chooses stop or start from the cached `_bChecked` set by the last Checked read, not from a
    ' fresh query of the editor.
    If _bChecked Then
      StopAnalysisEditSession()
    Else
      StartAnalysisEditSession()
    End If
  End Sub

  ''' <summary>
  ''' Decision tree. If the extension is disabled or no analysis is active, the command is disabled.
  ''' When a workspace edit session is running, it is enabled only if the active map name matches
  ''' the edit map name, compared case-insensitively: edit map "Base" with active map "BASE" passes,
  ''' active map "Alt" does not. With no edit session, it is enabled only if the analysis has a
  ''' dynamic layer.
  ''' </summary>
  Public Overrides ReadOnly Property Enabled() As Boolean
    Get
      Dim g_pApp As ICVApplication = Nothing
      g_pApp = Extension
      ' The previous state is captured so that a change can trigger the icon refresh below.
      Dim bEnableStatePrev As Boolean = _bEnabled

      ' AndAlso keeps the cast from running on a Nothing extension.
      If Not g_pApp Is Nothing AndAlso DirectCast(g_pApp, IExtensionConfig).State = esriExtensionState.esriESEnabled Then

        Dim cizAnalysis As ICVAnalysis = g_pApp.ActiveAnalysis
        If cizAnalysis Is Nothing Then
          _bEnabled = False
          _sMessage = _sCaption & " Disabled: Current document is NOT an analysis."

        Else
          If Extension.EditorEvents.IsEditingCVWksp Then
            If cizAnalysis.ActiveMapName.ToLower = Extension.EditorEvents.EditMapName.ToLower Then
              _bEnabled = True
              _sMessage = _sDefaultMessage
            Else
              _bEnabled = False
              _sMessage = _sCaption & " Disabled: Current dataframe is NOT the edit map."
            End If
          Else
            If cizAnalysis.Layers.HasDynamicLayers Then
              _bEnabled = True
              _sMessage = _sDefaultMessage
            Else
              _bEnabled = False
              _sMessage = _sCaption & " Disabled: Analysis must have at least one dynamic layer."
            End If
          End If

        End If

      Else
        ' Extension is not enabled
        _bEnabled = False
        _sMessage = _sCaption & " Disabled: Scenario 360 extension is disabled."
      End If


      ' Refreshes when an event flagged it or the enabled state flipped. The flag is cleared
      ' first. Reading Checked updates `_bChecked` from the editor, and reading Bitmap then
      ' creates the handle for that state before ArcMap is asked to redraw this command's icon.
      If refreshCmd OrElse (bEnableStatePrev <> _bEnabled) Then
        refreshCmd = False
        Dim bcheckState As Boolean = Checked
        Dim iBitmap As Integer = Bitmap
        Dim bRefreshBitmap As IApplicationRefreshBitmap = TryCast(Application, IApplicationRefreshBitmap)
        bRefreshBitmap.RefreshBitmap(cmdUID)
      End If

      Dim strTest As String = Message

      Return _bEnabled

    End Get
  End Property

  Public Overrides ReadOnly Property Checked() As Boolean
    Get
      ' The editor is queried only when enabled. Otherwise the command reports unchecked, so
      ' Tooltip and Bitmap fall back to the start state. This depends on Enabled having been
      ' evaluated first.
      If _bEnabled Then


        Dim g_pApp As ICVApplication = Extension
        _bChecked = g_pApp.EditorEvents.IsEditingCVWksp
      Else
        _bChecked = False
      End If

      Return _bChecked

    End Get
  End Property


  Public Overrides ReadOnly Property Tooltip() As String
    Get
      Dim blah As String = MyBase.Tooltip
      ' The four combinations of the cached flags select the text. Only the checked-and-enabled
      ' case and the checked-but-disabled case name the edit map, and the disabled case asks the
      ' user to reactivate that map.
      If _bEnabled And _bChecked Then
        Return _sTooltip_Stop & " [" & Extension.EditorEvents.EditMapName & "]"
      ElseIf _bEnabled And Not _bChecked Then
        Return _sTooltip_Start
      ElseIf Not _bEnabled And _bChecked Then
        Return "Please re-activate Scenario [" & Extension.EditorEvents.EditMapName & "] to stop/start editing"
      Else
        Return _sTooltip_Start
      End If

    End Get
  End Property

  ''' <summary>
  ''' The image follows `_bChecked`: stop when editing, start otherwise. Each handle is created on
  ''' first use for its state and returned as a 32-bit integer.
  ''' </summary>
  Public Overrides ReadOnly Property Bitmap() As Integer
    Get
      ' Each bitmap handle is created once and reused on later calls.
      If _bChecked = True Then
        If _hbmpStop = IntPtr.Zero Then _hbmpStop = _bmpStop.GetHbitmap
        Return _hbmpStop.ToInt32
      Else
        If _hbmpStart = IntPtr.Zero Then _hbmpStart = _bmpStart.GetHbitmap
        Return _hbmpStart.ToInt32
      End If

    End Get
  End Property

  Private Sub StartAnalysisEditSession()
    Dim editEvents As RenmeLix.Analysis.ICVEditorEvents = Extension.EditorEvents
    Try
      ' Any running edit session is stopped first. If editing is still active after that request,
      ' the method leaves without starting a new one.
      If editEvents.IsEditing Then
        Extension.ActiveAnalysis.Document.StopEditing()
        If editEvents.IsEditing Then
          Exit Sub
        End If
      End If
      Dim scenarios As RenmeLix.Analysis.ICVScenarioCollection = Extension.ActiveAnalysis.Scenarios
      Dim bsName As String = Nothing
      ' An analysis with a single scenario skips the prompt and edits its base scenario. Otherwise
      ' the user picks one, with the focus map name preselected; for example, with three scenarios
      ' and focus map "Scenario B", that name is offered first.
      If scenarios.Count = 1 Then
        bsName = scenarios.BaseScenario.Name
      Else
        bsName = Me.PromptUser(scenarios, DirectCast(Application.Document, IMxDocument).FocusMap.Name)
      End If
      ' PromptUser returns "" on cancel, so nothing starts and the caption stays unchanged.
      If bsName <> "" Then
        ArcHelper.StartEditingScenario(scenarios.Item(bsName))
        _sCaption = _sTooltip_Stop
      End If

    Catch e As System.Exception
      CVError.ShowError(AppWindow, New ExtensionException("Error: Starting Analysis Edit Session", e, ecv_ErrorLevel.Critical))
    End Try
  End Sub

  Private Sub StopAnalysisEditSession()

    Try
      Dim xExt As RenmeLix.Analysis.ICVApplication = Extension
      xExt.ActiveAnalysis.Document.StopEditing()
      ' The caption flips back to the start text only if the stop request actually ended editing,
      ' keeping it consistent with the editor state.
      If Not xExt.EditorEvents.IsEditing Then
        ArcHelper.ShowCreateFeatureWindow(Application, False)
        _sCaption = _sTooltip_Start
      End If
    Catch e As System.Exception
      CVError.ShowError(AppWindow, New ExtensionException("Error: Stopping Analysis Edit Session", e, ecv_ErrorLevel.Critical))
    End Try
  End Sub


  ''' <summary>
  ''' Builds a combo box of the names of every item in lst, which must all be ICVScenario or the
  ''' loop cast throws, and embeds it in a two-button dialog. Returns the combo text when the Yes
  ''' button is chosen, otherwise "".
  ''' </summary>
  Private Function PromptUser(ByVal lst As System.Collections.ICollection, ByVal sSelected As String) As String
    Dim comboBox As ScenarioComboBox = New ScenarioComboBox
    Dim f As Font = New Font(comboBox.Font.FontFamily, 10)
    comboBox.Font = f
    comboBox.ItemHeight = 18

    For Each o As ICVScenario In lst
      comboBox.Items.Add(o.Name)
    Next

    ' Both the combo box's own active-scenario marker and its selection are set to the name passed
    ' in.
    comboBox.ActiveScenario = sSelected
    comboBox.SelectedItem = sSelected
    comboBox.Width = 200

    Dim dlg As New RenmeLix.BasicUI.MessageBox
    dlg.AddControl(comboBox)
    dlg.Message = RenmeLix.Utility.CVResourceLoader.LoadString("msg_startediting")
    dlg.Text = RenmeLix.Utility.CVResourceLoader.LoadString("tip_startediting")
    dlg.AddButton(RenmeLix.Utility.CVResourceLoader.LoadString("btn_edit"), DialogResult.Yes, False, True)
    dlg.AddButton(RenmeLix.Utility.CVResourceLoader.LoadString("btn_cancel"), DialogResult.No, True)
    dlg.Image = RenmeLix.BasicUI.MessageBox.Images.Question
    Dim ret As DialogResult = dlg.Display(AppWindow)

    If ret = DialogResult.Yes Then
      If Not comboBox Is Nothing Then
        Return comboBox.Text
      End If
    End If
    Return ""

  End Function

End Class

''' <summary>
''' Attribute Button Command
''' </summary>
<ComVisible(True)> _
<Guid("ba05dcde-a107-4eed-82d8-60bd7a6c4362")> _
<ProgId("RenmeLix.MxExtension.AttributeCmd")> _
Public Class CVAttributeCmd : Inherits CVBaseCommand
  Public Const ClassId As String = "ba05dcde-a107-4eed-82d8-60bd7a6c4362"
  Public Const InterfaceId As String = "d0bb61d5-6cbd-4462-bcd0-7823456641cb"
  Public Const EventsId As String = "5348d907-db26-45f3-9064-daf9cfa0c3b8"
  Public Const ProgId As String = "RenmeLix.MxExtension.AttributeCmd"


#Region "COM Registration Function(s)"
  <ComRegisterFunction(), ComVisible(False)> _
  Public Shared Sub OnRegister(ByVal regKey As String)
    'Register the COM class as a member of ArcGIS Menu Commands Category.
    MxCommands.Register(regKey)
  End Sub

  <ComUnregisterFunction(), ComVisible(False)> _
  Public Shared Sub OnUnRegister(ByVal regKey As String)
    'Unregister the COM class as a member of ArcGIS Menu Commands Category.
    MxCommands.Unregister(regKey)
  End Sub
#End Region

  Public Sub New()
    MyBase.New("AttributeInspector", "Inspect Attributes", "cvtoolbar_attributes.bmp")
    Me._sDefaultMessage = "Display and modify the attributes of features in a data layer"
    Me._sToolTip = "View or Change Feature Attributes"
    Me._iHelpContextId = 1008
  End Sub

#Region "Overriden ICommand Method(s)"
  Public Overrides Sub OnClick()

    Try

      ' Runs the editor's attribution command by name through ArcHelper on the current document
      ' instead of opening a form of its own.
      RenmeLix.Analysis.ArcHelper.ExecuteCommandItem(Application.Document, "esriEditor.AttributionCommand")

    Catch e As System.Exception
      CVError.ShowError(AppWindow, New ExtensionException("", e, ecv_ErrorLevel.Critical))
    End Try
  End Sub

#End Region

#Region "Overriden ICommand Method(s)"

  ''' <summary>
  ''' Three gates in order: extension enabled, analysis active, and an edit session running. This
  ''' uses IsEditing, any edit session, whereas CVEditingCmd tests IsEditingCVWksp.
  ''' </summary>
  Public Overrides ReadOnly Property Enabled() As Boolean
    Get

      Dim bReturn As Boolean = False
      Dim cizApp As ICVApplication = Extension
      If DirectCast(cizApp, IExtensionConfig).State <> esriExtensionState.esriESEnabled Then
        ' Extension is not enabled
        _sMessage = String.Format("{0} {1}", _sCaption, "Disabled: Scenario 360 extension is disabled.")
        Return False
      End If

      Dim cizAnalysis As ICVAnalysis = cizApp.ActiveAnalysis
      If cizAnalysis Is Nothing Then
        _sMessage = _sCaption & " Disabled: Current document is NOT an analysis."
        Return False
      Else
        'Check for edit session
        If cizApp.EditorEvents.IsEditing Then
          bReturn = True
          _sMessage = _sDefaultMessage
        Else
          _sMessage = _sCaption & " Disabled: An edit session is NOT started."
          Return False
        End If
      End If

      Return bReturn

    End Get
  End Property

#End Region

End Class

''' <summary>
''' Summary description for CVUpdateAnalysisCmd.
''' </summary>
<ComVisible(True)> _
<Guid("3C1D2FB0-1255-41f7-9C3A-E2B4B8CBAB5C")> _
<ProgId("RenmeLix.MxExtension.UpdateAnalysisCmd")> _
Public Class CVUpdateAnalysisCmd : Inherits CVBaseCommand
  Public Const ClassId As String = "3C1D2FB0-1255-41f7-9C3A-E2B4B8CBAB5C"
  Public Const InterfaceId As String = "8AC97301-6E9C-4d68-8CF2-4C26D5ABFCF8"
  Public Const EventsId As String = "BF6BE76F-070F-4935-862E-3E52773A8481"
  Public Const ProgId As String = "RenmeLix.MxExtension.UpdateAnalysisCmd"

#Region "COM Registration Function(s)"
  <ComRegisterFunction(), ComVisible(False)> _
  Public Shared Sub OnRegister(ByVal regKey As String)
    'Register the COM class as a member of ArcGIS Menu Commands Category.
    MxCommands.Register(regKey)
  End Sub

  <ComUnregisterFunction(), ComVisible(False)> _
  Public Shared Sub OnUnRegister(ByVal regKey As String)
    'Unregister the COM class as a member of ArcGIS Menu Commands Category.
    MxCommands.Unregister(regKey)
  End Sub
#End Region

  Public Sub New()
    MyBase.New("UpdateAnalysis", "Update Analysis", "cvtoolbar_dynamic.bmp")
    ' The same text is both the current and the default message, so Enabled checks in the base
    ' class can restore it.
    _sMessage = "Rerun all formulas on selected layers in the analysis"
    Me._sDefaultMessage = Me._sMessage
    Me._sToolTip = "Force Computation of Analysis Component Values"
    Me._iHelpContextId = 515
  End Sub

  Public Overrides Sub OnClick()
    Dim ext As ICVApplication = Nothing
    ext = Extension

    Dim form As New UpdateAnalysis(ext.ActiveAnalysis)


    Dim selectedLayers As Object = Nothing
    ' A caller can leave a layer list in the shared state singleton before this command runs. If
    ' that value is a list, it seeds the form and is cleared, so a later click without fresh
    ' context starts with no preset layers. A non-list value is left in place.
    selectedLayers = RenmeLix.Utility.CVState.Instance.ContextItem

    If Not selectedLayers Is Nothing AndAlso TypeOf selectedLayers Is IList Then
      ' The IList check guarantees this ICollection cast succeeds, since IList extends
      ' ICollection.
      form.InitialLayers = DirectCast(selectedLayers, System.Collections.ICollection)
      RenmeLix.Utility.CVState.Instance.ContextItem = Nothing
    End If

    form.ShowDialog(ext.FormsManager.AppWindow)

  End Sub

End Class


''' <summary>
''' Summary description for CVExternalTablesCmd.
''' </summary>
<ComVisible(True)> _
<Guid("5e440c6c-2ec3-4801-8bd4-e41621c813ff")> _
<ProgId("RenmeLix.MxExtension.ExternalTablesCmd")> _
Public Class CVExternalTablesCmd : Inherits CVBaseCommand
  Public Const ClassId As String = "5e440c6c-2ec3-4801-8bd4-e41621c813ff"
  Public Const InterfaceId As String = "ff669073-de90-41dc-96d6-b1788d8b2ab7"
  Public Const EventsId As String = "e2d80a8f-f4a8-4ab6-874a-c788b2392162"
  Public Const ProgId As String = "RenmeLix.MxExtension.ExternalTablesCmd"

#Region "COM Registration Function(s)"
  <ComRegisterFunction(), ComVisible(False)> _
  Public Shared Sub OnRegister(ByVal regKey As String)
    'Register the COM class as a member of ArcGIS Menu Commands Category.
    MxCommands.Register(regKey)
  End Sub

  <ComUnregisterFunction(), ComVisible(False)> _
  Public Shared Sub OnUnRegister(ByVal regKey As String)
    'Unregister the COM class as a member of ArcGIS Menu Commands Category.
    MxCommands.Unregister(regKey)
  End Sub
#End Region

  Public Sub New()
    MyBase.New("ExternalTables", "External Table Links...")
    _sMessage = "View and edit external table links to this analysis"
    Me._sDefaultMessage = Me._sMessage
    Me._sToolTip = " View and Edit External Table Links"
  End Sub

  Public Overrides Sub OnClick()
    ' Modal wizard bound to the active analysis; it runs with no Enabled override here beyond the
    ' base class checks.
    Dim dlg As ExternalTableWizard = New ExternalTableWizard(Extension.ActiveAnalysis)
    dlg.ShowDialog(Me.AppWindow)
  End Sub

End Class

''' <summary>
''' Summary description for CVLoadDataCmd.
''' </summary>
<ComVisible(True)> _
<Guid("BD572FAB-C0D2-41B4-A9BF-D5ABB639B29D")> _
<ProgId("RenmeLix.MxExtension.LoadDataCmd")> _
Public Class CVLoadDataCmd : Inherits CVBaseCommand

  Public Const ClassId As String = "BD572FAB-C0D2-41B4-A9BF-D5ABB639B29D"
  Public Const ProgId As String = "RenmeLix.MxExtension.LoadDataCmd"

#Region "COM Registration Function(s)"
  <ComRegisterFunction(), ComVisible(False)> _
  Public Shared Sub OnRegister(ByVal regKey As String)
    'Register the COM class as a member of ArcGIS Menu Commands Category.
    MxCommands.Register(regKey)
  End Sub

  <ComUnregisterFunction(), ComVisible(False)> _
  Public Shared Sub OnUnRegister(ByVal regKey As String)
    'Unregister the COM class as a member of ArcGIS Menu Commands Category.
    MxCommands.Unregister(regKey)
  End Sub
#End Region


  ''' <summary>
  ''' The same list instance is handed to every LoadData dialog this command opens, so whatever it
  ''' holds carries over from one click to the next for the life of the command.
  ''' </summary>
  Private _suppressMsgBoxTitles As New List(Of String)

  Public Sub New()
    MyBase.New("LoadData", "Load Data...")
    _bRequireAnalysis = True
    _sMessage = "Load local data to layers in this analysis"
    Me._sDefaultMessage = Me._sMessage
    Me._sToolTip = "Load Local Data"
  End Sub

  Public Overrides Sub OnClick()

    Dim dtlg As New LoadData(Extension.ActiveAnalysis, _suppressMsgBoxTitles)
    dtlg.ShowDialog(Me.AppWindow)

  End Sub

  Public Overrides ReadOnly Property Enabled() As Boolean
    Get
      ' Starts from the base result, including its `_bRequireAnalysis` handling. Only when the
      ' base allows it does this add the layer check, so a base refusal keeps the base's message.
      Dim bReturn As Boolean = MyBase.Enabled
      If bReturn Then
        ' Requires at least one layer. An active analysis with zero layers gives False and the
        ' "Must have at least 1 layer" message.
        If Not Extension.ActiveAnalysis Is Nothing AndAlso Extension.ActiveAnalysis.Layers.Count > 0 Then
          bReturn = True
          _sMessage = _sDefaultMessage
        Else
          bReturn = False
          _sMessage = _sCaption & " Disabled: " & "Must have at least 1 layer in your analysis."
        End If
      End If
      Return bReturn
    End Get
  End Property

End Class
