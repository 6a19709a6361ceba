Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.esriSystem
Imports Microsoft.Win32

''' <summary>
''' Implementation of a custom Startup Dialog
''' </summary>
<ComVisible(True), Guid(CVStartup.ClassId), ProgId("RenmeLix.MxExtension.WelcomeToCV")> _
Public Class CVStartup
    'Implements an Interface and provides guids for it
    Implements IStartupDialog, IStartupDialog2

#Region "COM Registration Function(s)"
    <ComRegisterFunction(), ComVisible(False)> _
    Public Shared Sub OnRegister(ByVal regKey As String)
    End Sub

    <ComUnregisterFunction(), ComVisible(False)> _
    Public Shared Sub OnUnRegister(ByVal regKey As String)
    End Sub
#End Region

    Public Const ClassId As String = "8B4A0663-5DD7-4747-B20A-BA88C3281A87"
    Public Const InterfaceId As String = "D7BD869E-93CE-442c-AB03-D4C024FA4BC6"
    Public Const EventsId As String = "4D361E00-4572-4acc-90D5-E298EF4B3B85"
    Public Const ProgID As String = "RenmeLix.MxExtension.WelcomeToCV"

    ''' <summary>
    ''' No dialog is shown. The host gets only FilePath, which is Nothing, and InitialCommand.
    ''' </summary>
    Public Sub DoModal(ByVal parentHWnd As Integer) Implements IStartupDialog.DoModal, IStartupDialog2.DoModal
    End Sub

    Public ReadOnly Property FilePath() As String Implements IStartupDialog.FilePath, IStartupDialog2.FilePath
        Get
            Return Nothing
        End Get
    End Property


    Public ReadOnly Property InitialCommand() As ESRI.ArcGIS.esriSystem.UID Implements IStartupDialog.InitialCommand, IStartupDialog2.InitialCommand
        Get
            ' Every read of this property sets StartingUp to 0 under
            ' HKCU\SOFTWARE\RenmeLix\Scenario 360. If any key in the chain is missing or
            ' not writable, OpenSubKey yields Nothing or throws. The Catch swallows that, and
            ' the command UID is still returned.
            Dim retUID As New UIDClass
            retUID.Value = "RenmeLix.MxExtension.StartCmd2"
            Try
                Using cvKey As RegistryKey = Registry.CurrentUser.OpenSubKey("SOFTWARE\RenmeLix\Scenario 360", True)
                    cvKey.SetValue("StartingUp", 0)
                End Using
            Catch
            End Try
            Return retUID
        End Get
    End Property

End Class
