' Supplies the host application's command for opening the Land-Use Designer dialog. Enabled gets
' the active analysis through the Extension property. It then checks the designer's decision tool
' status, whether the analysis workspace is being edited, and whether the analysis has a
' qualifying dynamic layer. Along the way it leaves a status message that explains the result.
' OnClick shows the designer modally under a culture with invariant number formatting, then
' restores the culture and reports the tool as finished.
Imports RenmeLix.Analysis
Imports RenmeLix.BasicUI
Imports RenmeLix.Utility
Imports ESRI.ArcGIS.ADF
Imports System.Globalization
Imports System.Threading
Imports System.Runtime.InteropServices

''' <summary>
''' Opens the Land-Use Designer for creating land-use models.
''' </summary>
<ComVisible(True), _
Guid(LandUseDesignerCmd.ClassId), _
ProgId(LandUseDesignerCmd.ProgId)> _
Public Class LandUseDesignerCmd

    Inherits BaseCommand

    ''' <summary>
    ''' The Guid and ProgId attributes read these constants, so they fix the identity under which
    ''' COM registers the command.
    ''' </summary>
    Public Const ClassId As String = "9A07B7DA-5900-4740-9C68-B1DEF1F43D8D"
    Public Const InterfaceId As String = "64622FCA-0DE9-4d84-8977-0DB797152D8C"
    Public Const EventsId As String = "672A8D94-6C63-4c6f-9984-D2335FEB57D7"
    Public Const ProgId As String = "RenmeLix.LandUseDesigner.LandUseDesignerCmd"

#Region " COM Registration Function(s) "

    <ComRegisterFunction(), ComVisible(False)> _
    Public Shared Sub OnRegister(ByVal regKey As String)
        ' The command is placed in the MxCommands category, and any exception is swallowed so that
        ' it cannot escape the registration callback.
        Try
            CATIDs.MxCommands.Register(regKey)
        Catch

        End Try
    End Sub

    <ComUnregisterFunction(), ComVisible(False)> _
    Public Shared Sub OnUnregister(ByVal regKey As String)
        Try
            CATIDs.MxCommands.Unregister(regKey)
        Catch

        End Try
    End Sub

#End Region

#Region " Class Constructor "

    Public Sub New()

        MyBase.New("LandUseDesignerCmd", _
                   "Land-Use Designer", _
                   LUDResourceLoader.LoadBitmap("LandUseDesigner_2.gif", New System.Drawing.Point(0, 0)))

        ' set descriptive properties of baseclass

        _sDefaultMessage = "Create land-use models for your layers to begin a land-use analysis."
        ' Enabled overwrites this with the reason the command is disabled, and resets it to the
        ' default once every check passes.
        _sMessage = _sDefaultMessage
        _sToolTip = "Open the Land-Use Designer"
        _sCategory = "Scenario360"

        _iHelpContextId = 538

    End Sub

#End Region

#Region " Interface Implementations "

#End Region

    ''' <summary>
    ''' Unlike the table command, this needs no saved model, only a valid dynamic polygon layer.
    ''' </summary>
    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Dim pAnalysis As ICVAnalysis = Nothing
            Dim bValue As Boolean = False
            ' Extension looks up the extension by name on each access, so the analysis is read
            ' once and kept here.
            pAnalysis = Me.Extension.ActiveAnalysis

            If (pAnalysis Is Nothing) Then
                _sMessage = "Disabled: There is no active analysis."
                Return False
            End If

            Dim pLUModelTool As ICVDecisionTool = Nothing
            ' The designer's decision tool is fetched from the analysis by its class id. A missing
            ' tool gets the same message as a disabled one.
            pLUModelTool = pAnalysis.Tools.Item(New Guid(LUDDecisionTool.ClassId))
            ' The order of these checks decides which message shows: a missing or disabled tool
            ' wins over a license problem, which wins over an open edit session.
            If pLUModelTool Is Nothing _
                OrElse pLUModelTool.Status = RenmeLix.Analysis.ecv_DecisionToolStatus.Disabled Then
                _sMessage = "The Land-Use Designer is unavailable."
                Return False
            ElseIf (pLUModelTool.Status = RenmeLix.Analysis.ecv_DecisionToolStatus.InvalidLicense) Then
                _sMessage = "The Land-Use Designer tool is unavailable - license required."
                Return False
            ElseIf (pAnalysis.EditingAnalysisWorkspace = True) Then
                _sMessage = "The Land-Use Designer tool is unavailable - please end your editing session before using the Land-Use Designer."
                Return False
            End If

            Dim bHasDynamicPolygonLayer As Boolean = False
            ' The loop does not stop early, and any single qualifying layer is enough. For
            ' example, with layers [invalid polygon, valid line, valid polygon], only the third
            ' sets the flag, so the command is enabled.
            For Each oLayer As ICVLayer In pAnalysis.Layers.DynamicLayers
                If oLayer.IsValid Then
                    Select Case oLayer.GeometryType
                        ' Layers of unknown geometry also enable the designer.
                        Case RenmeLix.Analysis.ecv_GeometryType.Polygon, RenmeLix.Analysis.ecv_GeometryType.Null
                            bHasDynamicPolygonLayer = True
                    End Select
                End If
            Next

            If (bHasDynamicPolygonLayer = False) Then
                _sMessage = "You must have at least one valid dynamic polygon layer in your analysis."
                Return False
            End If

            ' The reset is needed because a disabled message from an earlier evaluation would
            ' otherwise stay shown.
            _sMessage = _sDefaultMessage
            Return True

        End Get
    End Property

    Public Overrides Sub OnClick()
        ' The thread's current culture is saved so the Finally block can put it back.
        Dim ci As CultureInfo = CultureInfo.CurrentCulture

        Try
            ' Copies the culture so that NumberFormat can be set. Numbers then use invariant
            ' formatting while the dialog is open.
            Dim ci2 As CultureInfo = New CultureInfo(ci.Name)
            ci2.NumberFormat = CultureInfo.InvariantCulture.NumberFormat
            Thread.CurrentThread.CurrentCulture = ci2

            Dim w As LandUseDesigner = _
                New LandUseDesigner(Extension.FormsManager)
            ' ShowDialog blocks until the designer closes, so the number-format override lasts
            ' exactly as long as the dialog.
            w.ShowDialog(AppWindow)

        Catch exc As Exception
            ' Any exception, whether from building the culture or from the dialog, is reported
            ' here at the Fatal level before the Finally block runs.
            CVError.ShowError(Nothing, LUDResourceLoader.LoadString("err_CommandOnClick"), exc, ecv_ErrorLevel.Fatal)
        Finally
            ' Runs whether the dialog closed normally or threw, so the culture is always
            ' restored.
            Thread.CurrentThread.CurrentCulture = ci
            ' Reports the tool as finished to the active analysis after every run, including
            ' failed ones.
            Extension.ActiveAnalysis.DecisionToolFinish(LUDDecisionTool.ToolName, False)
        End Try
    End Sub

    Private ReadOnly Property Extension() As ICVApplication
        Get
            Return CType(FindMxExtension("RenmeLix.MxExtension.MxExtension"), ICVApplication)
        End Get
    End Property

End Class
