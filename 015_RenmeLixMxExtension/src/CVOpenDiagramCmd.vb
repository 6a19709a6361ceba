' Toggles the analysis diagram form from a toolbar command: a click hides the form when it is
' visible and shows it otherwise. The Enabled getter caches the base class's result in a field
' that Checked then reads. So Checked reflects the form's visibility only after Enabled has been
' queried and returned True.
Option Strict On
Option Explicit On

Imports System
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF.CATIDs

<ComVisible(True)> <Guid("B1E54ACC-66DD-4BD0-8694-3E629DF2AD8F")> <ProgId("RenmeLix.MxExtension.OpenDiagramCmd")> _
Public Class CVOpenDiagramCmd
    Inherits CVBaseCommand

#Region "COM Registration Function(s)"
    <ComRegisterFunction(), ComVisible(False)> _
    Public Shared Sub OnRegister(ByVal regKey As String)
        ' Runs during COM registration of the assembly, adding this class to the Mx command
        ' category under the given registry key.
        MxCommands.Register(regKey)
    End Sub

    <ComVisible(False), ComUnregisterFunction()> _
    Public Shared Sub OnUnRegister(ByVal regKey As String)
        MxCommands.Unregister(regKey)
    End Sub
#End Region

    Public Const ClassId As String = "B1E54ACC-66DD-4BD0-8694-3E629DF2AD8F"
    Public Const InterfaceId As String = "CA31BE90-C974-4372-8FD0-B8BB4BDF3E48"
    Public Const EventsId As String = "1986A3E2-9508-4357-9937-F3402D8322D5"
    Public Const ProgId As String = "RenmeLix.MxExtension.OpenDiagramCmd"

    Public Sub New()
        MyBase.New("AnalysisDiagram", "Analysis Diagram", "cvtoolbar_diagram.bmp")
        _sDefaultMessage = "Display a diagram of the analysis"
        _sMessage = _sDefaultMessage
        _sToolTip = "Analysis Diagram"
        _iHelpContextId = 517
    End Sub

    Public Overrides Sub OnClick()
        ' The visibility test chooses the toggle direction, and the Return stops a just-hidden
        ' form from being shown again.
        If CVFormsManager.Instance.IsFormVisible(RenmeLix.Analysis.ecv_Form.AnalysisDiagram) Then
            CVFormsManager.Instance.GetForm(RenmeLix.Analysis.ecv_Form.AnalysisDiagram).Hide()
            Return
        End If
        CVFormsManager.Instance.GetForm(RenmeLix.Analysis.ecv_Form.AnalysisDiagram).Show()
    End Sub

    Private _bEnabled As Boolean
    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            ' Stored so that Checked can reuse the latest value without calling the base class
            ' again.
            _bEnabled = MyBase.Enabled
            Return _bEnabled
        End Get
    End Property

    Private _bChecked As Boolean
    Public Overrides ReadOnly Property Checked() As Boolean
        Get
            ' Until Enabled has been read, this field holds its default False, so Checked returns
            ' False.
            If _bEnabled Then
                _bChecked = CVFormsManager.Instance.IsFormVisible(RenmeLix.Analysis.ecv_Form.AnalysisDiagram)
            Else
                _bChecked = False
            End If
            Return _bChecked
        End Get
    End Property

End Class
