Imports System.ComponentModel
Imports System.Configuration.Install
Imports System.Runtime.InteropServices


''' <summary>
''' Installer that registers this assembly for COM, which runs the ComRegisterFunction methods of
''' the page and toolbars.
''' </summary>
<ComVisible(False)> _
<RunInstaller(True)> Public Class InstallConfig
    Inherits System.Configuration.Install.Installer

#Region " Component Designer generated code "

    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

    End Sub

    'Component overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

#End Region

    Public Overrides Sub Install(ByVal stateSaver As System.Collections.IDictionary)
        Try
            MyBase.Install(stateSaver)

            'It just calls the Regstration Services Class and passes the assembly information to
            'the COM Component Categories Manager to register with the right Arc Objects Component
            'Categories
            Dim regSrv As RegistrationServices = New RegistrationServices
            ' SetCodeBase records the assembly path so COM can load it from its install folder.
            If Not regSrv.RegisterAssembly(Me.GetType.Assembly, AssemblyRegistrationFlags.SetCodeBase) Then
                Throw New InstallException("Failded To Register for COM")
            End If
        Catch ex As Exception
            ' Errors are shown to the user and then rethrown, so the installer reports the failure
            ' and rolls back the install.
            MessageBox.Show(ex.Message, "Error during installation", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Throw
        End Try
    End Sub

    Public Overrides Sub Uninstall(ByVal savedState As System.Collections.IDictionary)
        Try
            ' The base uninstall runs before COM unregistration, which runs the
            ' ComUnregisterFunction methods.
            MyBase.Uninstall(savedState)
            Dim regSrv As RegistrationServices = New RegistrationServices
            If Not regSrv.UnregisterAssembly(Me.GetType.Assembly) Then
                Throw New InstallException("Failed To Unregister for COM")
            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, "Error during unistallation", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

End Class
