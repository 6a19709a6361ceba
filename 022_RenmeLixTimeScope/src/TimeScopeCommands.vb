' Registers TimeScope with the host ArcMap extension through three COM-visible classes. Two are
' commands in the MxCommands category: one opens the settings window and the other opens
' AnimationPlayerForm. Both find the host extension by ProgID, set their Enabled state from the
' active analysis, and fetch the TimeScopeDecisionTool from the analysis's Tools collection by
' ToolName. The decision tool is created by the analysis framework. Start builds a
' TimeScopeSettings object, Load and Save are passed to it, and Shutdown disposes it. The tool
' lists the two commands by ProgID through its command interface. Settings is Nothing before Start
' and after Shutdown, so Load returns False in those states.
Imports ESRI.ArcGIS.Framework
Imports System
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.Analysis
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Geodatabase
Imports RenmeLix.Analysis
Imports System.Collections.Generic
Imports RenmeLix.TimeScope.Properties

''' <summary>
''' Opens the TimeScope Settings window for the current analysis.
''' </summary>
''' <remarks></remarks>
<ComVisible(True)> _
<Guid("16F7D03B-F6F5-4313-AC72-7FF7F20EA2A8")> _
<ProgId("RenmeLix.TimeScope.WizardCmd")> _
Public Class TimeScopeSettingsCmd
    Inherits BaseCommand

    ''' <summary>
    ''' ClassId and ProgId repeat the Guid and ProgId attributes above and must stay the same as
    ''' them.
    ''' </summary>
    Public Const ClassId As String = "16F7D03B-F6F5-4313-AC72-7FF7F20EA2A8"
    Public Const InterfaceId As String = "14C55E4A-912A-41BC-BE61-0C55F255E7EC"
    Public Const EventsId As String = "692C3014-05FE-4005-AC3C-4329D575FA06"
    Public Const ProgId As String = "RenmeLix.TimeScope.WizardCmd"

#Region "Component Category Registration"
    ''' <summary>
    ''' Called during COM registration; it adds the class key to the ArcMap commands category so the
    ''' host can list the command.
    ''' </summary>
    <ComRegisterFunction(), ComVisible(False)> _
    Public Shared Sub OnRegister(ByVal regKey As String)
        'Register the dev kit class with the appropriate category object 
        ESRI.ArcGIS.ADF.CATIDs.MxCommands.Register(regKey)
    End Sub

    <ComUnregisterFunction(), ComVisible(False)> _
    Public Shared Sub OnUnRegister(ByVal regKey As String)
        'Unregister the dev kit class with the appropriate category object
        ESRI.ArcGIS.ADF.CATIDs.MxCommands.Unregister(regKey)
    End Sub
#End Region

    Public Sub New()
        MyBase.New("TimeScopeSettingsCmd", "TimeScope", Resources.TSWizard_16)

        _sDefaultMessage = "See how buildings will be built over time."
        _sMessage = _sDefaultMessage
        _sToolTip = "View the TimeScope settings for this analysis"
        _iHelpContextId = 523 ' help context id in the .chm file
    End Sub

    ''' <summary>
    ''' The host polls this. Each branch also sets _sMessage so that the status text explains why
    ''' the command is disabled, for example during an open edit session.
    ''' </summary>
    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Dim isEnabled As Boolean = False
            If (Extension.ActiveAnalysis Is Nothing) Then
                _sMessage = "Disabled: There is no active analysis."
            ElseIf Extension.ActiveAnalysis.EditingAnalysisWorkspace Then
                _sMessage = "Disabled: Please end your edit session before using TimeScope."
            Else
                _sMessage = _sDefaultMessage
                isEnabled = True
            End If
            Return isEnabled
        End Get
    End Property

    Public Overrides Sub OnClick()
        Dim tool As TimeScopeDecisionTool = Nothing
        Dim currentCulture As System.Globalization.CultureInfo = System.Globalization.CultureInfo.CurrentCulture
        Dim newCulture As System.Globalization.CultureInfo
        Try

            ''' Overriding thread's current culture as Forms will need to use en_US for numbers.
            newCulture = New System.Globalization.CultureInfo(currentCulture.Name)
            newCulture.NumberFormat = System.Globalization.CultureInfo.InvariantCulture.NumberFormat
            System.Threading.Thread.CurrentThread.CurrentCulture = newCulture

            tool = Extension.ActiveAnalysis.Tools(TimeScopeDecisionTool.ToolName)
            If tool Is Nothing Then
                BasicUI.MessageBox.Show(AppWindow, "The TimeScope Decision Tool could not be loaded.", "TimeScope Error", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
            Else
                Dim settingsUI As SettingsWindow
                settingsUI = New SettingsWindow(Extension.FormsManager, tool.Settings)
                settingsUI.ShowDialog()
                ' A form shown with ShowDialog is not disposed when it closes, so it is disposed
                ' here.
                settingsUI.Dispose()
            End If

        Catch ex As Exception
            Util.ShowError(ex)
        Finally
            System.Threading.Thread.CurrentThread.CurrentCulture = currentCulture
            ' Runs on every path: after the dialog, after the missing-tool message and after an
            ' exception. It tells the analysis the tool session is over, passing False.
            Extension.FormsManager.Analysis.DecisionToolFinish(TimeScopeDecisionTool.ToolName, False) ' close out the tool
        End Try
    End Sub

    Public Overrides Sub OnCreate(ByVal hook As Object)
        ' The hook given by the host is its IApplication and is stored on the base command.
        MyBase.Application = CType(hook, ESRI.ArcGIS.Framework.IApplication)
    End Sub

    Private ReadOnly Property Extension() As RenmeLix.Analysis.ICVApplication
        Get
            ' The host extension is looked up by ProgID on each access rather than cached.
            Return CType(FindMxExtension("RenmeLix.MxExtension.MxExtension"), RenmeLix.Analysis.ICVApplication)
        End Get
    End Property

End Class

''' <summary>
''' This class represents a playback of the animation to expose how the placefield is built over time.
''' </summary>
''' <remarks></remarks>
<ComVisible(True)> _
 <Guid("B5984C9F-8DAA-44c0-AFFD-082E2E6FD4B5")> _
<ProgId("RenmeLix.TimeScope.AnimationPlayerCmd")> _
Public Class TimeScopeAnimationPlayerCmd
    Inherits BaseCommand
    Public Const ClassId As String = "B5984C9F-8DAA-44c0-AFFD-082E2E6FD4B5"
    Public Const ProgId As String = "RenmeLix.TimeScope.AnimationPlayerCmd"

#Region "Component Category Registration"
    <ComRegisterFunction(), ComVisible(False)> _
    Public Shared Sub OnRegister(ByVal regKey As String)
        'Register the dev kit class with the appropriate category object 
        ESRI.ArcGIS.ADF.CATIDs.MxCommands.Register(regKey)
    End Sub

    <ComUnregisterFunction(), ComVisible(False)> _
    Public Shared Sub OnUnRegister(ByVal regKey As String)
        'Unregister the dev kit class with the appropriate category object
        ESRI.ArcGIS.ADF.CATIDs.MxCommands.Unregister(regKey)
    End Sub
#End Region

    Public Sub New()
        MyBase.New("TimeScopeAnimaterCmd", "TimeScope Animator", Resources.TSAnimation_16)
        _sDefaultMessage = "Play an animation of how buildings will be built over time."
        _sMessage = _sDefaultMessage
        _sToolTip = "Open the TimeScope Animator"
        _iHelpContextId = 537 ' help context id in the .chm file
    End Sub

    ''' <summary>
    ''' Enabled calls TracksExist on every poll, which walks the settings layers for the active
    ''' scenario.
    ''' </summary>
    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Dim isEnabled As Boolean = False
            If (Extension.ActiveAnalysis Is Nothing) Then
                _sMessage = "Disabled: There is no active analysis."
            ElseIf TracksExist() = False Then
                _sMessage = "Disabled: No animation tracks exist."
            Else
                _sMessage = _sDefaultMessage
                isEnabled = True
            End If
            Return isEnabled
        End Get
    End Property

    Public Overrides Sub OnClick()
        Try
            Dim tool As TimeScopeDecisionTool
            tool = Extension.ActiveAnalysis.Tools(TimeScopeDecisionTool.ToolName)
            If tool Is Nothing Then
                BasicUI.MessageBox.Show(AppWindow, "The TimeScope Decision Tool could not be loaded.", "TimeScope Error", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
            Else
                Dim PlayerWindow As AnimationPlayerForm
                ' The form's constructor reads the tool's settings, so it is built only after the
                ' Nothing check above.
                PlayerWindow = New AnimationPlayerForm(Extension.ActiveAnalysis)
                PlayerWindow.ShowDialog(AppWindow)
                PlayerWindow.Dispose()
            End If
        Catch ex As Exception
            Util.ShowError(ex)
        End Try
    End Sub

    Public Overrides Sub OnCreate(ByVal hook As Object)
        MyBase.Application = CType(hook, ESRI.ArcGIS.Framework.IApplication)
    End Sub

    Private ReadOnly Property Extension() As RenmeLix.Analysis.ICVApplication
        Get
            Return CType(FindMxExtension("RenmeLix.MxExtension.MxExtension"), RenmeLix.Analysis.ICVApplication)
        End Get
    End Property

    ''' <summary>
    ''' If there are no animation tracks, then don't show the Animation button.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function TracksExist() As Boolean
        ' Returns True at the first layer whose track name for the active scenario is not empty.
        ' It returns False when there is no analysis, no tool or settings, or a non-scenario map,
        ' when no layer has a track, and on any exception. A Nothing track name throws at Length
        ' and also ends in False.
        Dim scenario As RenmeLix.Analysis.ICVScenario = Nothing
        Dim analysis As RenmeLix.Analysis.ICVAnalysis = Nothing
        Dim TimeScope As TimeScopeDecisionTool = Nothing
        Try
            analysis = Extension.ActiveAnalysis
            If analysis Is Nothing Then Return False
            TimeScope = analysis.Tools(TimeScopeDecisionTool.ToolName)
            If (TimeScope Is Nothing OrElse TimeScope.Settings Is Nothing) Then Return False
            If analysis.ActiveMapIsScenario Then
                scenario = analysis.Scenarios(analysis.ActiveMapName)
                Dim layer As TimeScopeLayer
                For Each layer In TimeScope.Settings.Layers
                    If layer.GetAnimationTrackName(scenario).Length > 0 Then
                        Return True
                    End If
                Next
            End If
        Catch ex As Exception
        End Try
        Return False
    End Function

End Class

<ComVisible(True)> _
<Guid("C5BCC15D-02CB-4104-8754-D6E25FB12EF5")> _
<ProgId("RenmeLix.TimeScope.DecisionTool")> _
Public Class TimeScopeDecisionTool
    Implements ICVDecisionTool
    Implements ICVDecisionToolCommands

    ''' <summary>
    ''' Analysis given to Start; cleared by Shutdown.
    ''' </summary>
    Private _Analysis As RenmeLix.Analysis.ICVAnalysis
    ''' <summary>
    ''' Settings built by Start and exposed through Settings; Load and Save pass through to it, and
    ''' Shutdown disposes it.
    ''' </summary>
    Private _TSA As TimeScopeSettings
    Private _Status As ecv_DecisionToolStatus


    ''' <summary>
    ''' COM creation needs a public parameterless constructor; all setup is done in Start.
    ''' </summary>
    Public Sub New()

    End Sub

    Public ReadOnly Property Settings() As TimeScopeSettings
        Get
            Return _TSA
        End Get
    End Property

#Region "Component Category Registration"
    Public Const ClassId As String = "C5BCC15D-02CB-4104-8754-D6E25FB12EF5"
    Public Const InterfaceId As String = "5F65A1D8-9984-4CF6-AC0F-B71630575303"
    Public Const EventsId As String = "5FBBF672-90B0-4267-9E74-8A0865B8AA64"
    Public Const ProgId As String = "RenmeLix.TimeScope.DecisionTool"

    <ComRegisterFunction(), ComVisible(False)> _
    Public Shared Sub OnRegister(ByVal regKey As String)
        ' Registration errors are swallowed so that registering the assembly does not fail.
        Try
            RenmeLix.Analysis.CVDecisionTool.Register(regKey)
        Catch
        End Try
    End Sub

    <ComUnregisterFunction(), ComVisible(False)> _
    Public Shared Sub OnUnregister(ByVal regKey As String)
        Try
            RenmeLix.Analysis.CVDecisionTool.Unregister(regKey)
        Catch
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' The key under which the analysis stores this tool. The commands, the form and
    ''' DecisionToolFinish all look it up by this name.
    ''' </summary>
    Public Shared ReadOnly Property ToolName() As String
        Get
            Return "TimeScope"
        End Get
    End Property

    Public ReadOnly Property Status() As ecv_DecisionToolStatus Implements ICVDecisionTool.Status
        Get
            ' Assigning to the property name sets the VB return value.
            Status = _Status
        End Get
    End Property

    Public ReadOnly Property CLSID() As System.Guid Implements ICVDecisionTool.CLSID
        Get
            CLSID = New System.Guid(ClassId)
        End Get
    End Property

    ''' <summary>
    ''' Returns False when the tool has not been started, because there is no settings object to
    ''' load into.
    ''' </summary>
    Public Function Load(ByVal settings As System.Collections.IDictionary) As Boolean Implements ICVDecisionTool.Load
        If _TSA Is Nothing Then Return False
        _TSA.Load(settings)
        Return True
    End Function

    Public ReadOnly Property Name() As String Implements ICVDecisionTool.Name
        Get
            Name = ToolName
        End Get
    End Property

    Public Sub Save(ByVal settings As System.Collections.IDictionary) Implements ICVDecisionTool.Save
        If Not _TSA Is Nothing Then _TSA.Save(settings)
    End Sub

    ''' <summary>
    ''' Drops the analysis, disposes the settings and marks the tool Disabled; Settings then returns
    ''' Nothing.
    ''' </summary>
    Public Sub Shutdown() Implements ICVDecisionTool.Shutdown
        _Analysis = Nothing
        If Not _TSA Is Nothing Then
            _TSA.Dispose()
            _TSA = Nothing
        End If
        _Status = ecv_DecisionToolStatus.Disabled
    End Sub

    ''' <summary>
    ''' The number argument is not used. Each call builds a new TimeScopeSettings for the analysis
    ''' and marks the tool Enabled.
    ''' </summary>
    Public Function Start(ByVal analysis As RenmeLix.Analysis.ICVAnalysis, ByVal SecretNumber As Long) As Boolean Implements RenmeLix.Analysis.ICVDecisionTool.Start
        _Analysis = analysis
        _TSA = New TimeScopeSettings(_Analysis)
        _Status = ecv_DecisionToolStatus.Enabled
        Return True
    End Function

    Public Function Start(ByVal analysis As RenmeLix.Analysis.ICVAnalysis, ByVal moduleEnabled As Boolean) As Boolean Implements RenmeLix.Analysis.ICVDecisionTool.Start
        ' The literal 0 is an Integer, which widens to Long, so this calls the Long overload and
        ' does not recurse. moduleEnabled is not used.
        Return Start(analysis, 0)
    End Function

    Public ReadOnly Property CommandID() As String Implements RenmeLix.Analysis.ICVDecisionTool.CommandID
        Get
            ' Same ProgID as TimeScopeSettingsCmd, the command tied to the tool.
            Return "RenmeLix.TimeScope.WizardCmd"
        End Get
    End Property

    Public ReadOnly Property CommandCategory() As String Implements RenmeLix.Analysis.ICVDecisionTool.CommandCategory
        Get
            Return "CVPrediction"
        End Get
    End Property

    Public ReadOnly Property RequiresLicense() As Boolean Implements RenmeLix.Analysis.ICVDecisionTool.RequiresLicense
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property LicenseModule() As Integer Implements RenmeLix.Analysis.ICVDecisionTool.LicenseModule
        Get
            Return 0
        End Get
    End Property

    Public Function VerifySecretNumber(ByVal iSecret As Long) As Boolean Implements RenmeLix.Analysis.ICVDecisionTool.VerifySecretNumber
        ' Accepts any number.
        Return True
    End Function

    Public Function LoadFromTemplate(ByVal templateAnalysis As RenmeLix.Analysis.ICVAnalysis) As Boolean Implements RenmeLix.Analysis.ICVDecisionTool.LoadFromTemplate
        ' Nothing is copied from a template; the caller is told that loading did not happen.
        Return False
    End Function

    ' ICVCommands interface - we implement multiple commands
    Public ReadOnly Property CommandCount() As Integer Implements RenmeLix.Analysis.ICVDecisionToolCommands.CommandCount
        Get
            ' Matches the two indexes, 0 and 1, that GetCommandID answers.
            Return 2
        End Get
    End Property

    Public Function GetCommandCategory(ByVal index As Integer) As String Implements RenmeLix.Analysis.ICVDecisionToolCommands.GetCommandCategory
        Return "TimeScope"
    End Function

    ''' <summary>
    ''' Index 0 is the settings command and index 1 the animation command. Any other index returns
    ''' Nothing, while GetCommandCategory gives "TimeScope" for every index.
    ''' </summary>
    Public Function GetCommandID(ByVal index As Integer) As String Implements RenmeLix.Analysis.ICVDecisionToolCommands.GetCommandID
        Select Case index
            Case 0
                Return "RenmeLix.TimeScope.WizardCmd"
            Case 1
                Return "RenmeLix.TimeScope.AnimationPlayerCmd"
        End Select
        Return Nothing
    End Function
End Class
