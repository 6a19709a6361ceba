Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.ADF.CATIDs
Imports RenmeLix.AnalysisUI
Imports RenmeLix.Analysis
Imports RenmeLix.BasicUI

''' <summary>
''' ClassID below must equal this Guid attribute, because registration uses the type's GUID.
''' </summary>
<ComVisible(True), Guid("CC337CA0-DA3A-4177-8A6A-367FDE65430D"), ProgId("RenmeLix.MxExtension.ChartsWindow")> Public Class CVChartsDockWindow
    Implements IDockableWindowDef

#Region "Class members: "
    ' Class Members:
    Private _Window As ChartsWindow
#End Region

#Region "Class GUIDs: "
    ' These are used in the COM registration process
    Public Const ClassID As String = "CC337CA0-DA3A-4177-8A6A-367FDE65430D"
    Public Const InterfaceID As String = "5F1BAD43-31EB-49b6-944A-9BA91892C8D0"
    Public Const EventsID As String = "5A9EC923-7729-4e11-88D3-893DC32A4738"
    Public Const ProgID As String = "RenmeLix.MxExtension.ChartsWindow"
#End Region

    Public Sub New()
    End Sub

#Region "Registration code"
    ' Do not make these public methods.
    <ComRegisterFunction(), ComVisible(False)> Private Shared Sub RegisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryRegistration(registerType)

        ' ***WARNING*** Do NOT write any “ERROR” information to the BUILD_ERROR registry key

        ' Add any COM registration code after the ArcGISCategoryRegistration() call...
        '    ..but MAKE SURE to check (NULL <> registryKey) before using it as there is
        '    no guarantee the registry key value will exist.

    End Sub

    <ComUnregisterFunction(), ComVisible(False)> Private Shared Sub UnregisterFunction(ByVal registerType As Type)
        ' Required for ArcGIS Component Category Registrar support
        ArcGISCategoryUnregistration(registerType)

        ' ***WARNING*** Do NOT delete any “ERROR” information from the BUILD_ERROR registry key

        ' Add any COM unregistration code after the ArcGISCategoryUnregistration() call...

    End Sub

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' Builds the key for the category registration as HKEY_CLASSES_ROOT\CLSID\{guid}.
        ' Guid.ToString gives the hyphenated form without braces, so the braces are added
        ' here.
        MxDockableWindows.Register( _
             "HKEY_CLASSES_ROOT\CLSID\{" & registerType.GUID.ToString() & "}")
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        MxDockableWindows.Unregister( _
             "HKEY_CLASSES_ROOT\CLSID\{" & registerType.GUID.ToString() & "}")
    End Sub
#End Region

#Region "IDockableWindowDef Implementation"
    Public Sub OnDestroy() Implements IDockableWindowDef.OnDestroy
        ' Prevent Microsoft .Net "Form 'ChartsWindow' must be closed from the same thread that created it."
        If Not _Window Is Nothing Then
            _Window.Close()
            _Window.Dispose()
            _Window = Nothing
        End If
        ' Runs on every destroy, even when no window was created. It blocks until pending
        ' finalizers have finished.
        GC.WaitForPendingFinalizers()
    End Sub

    Public Sub OnCreate(ByVal hook As Object) Implements IDockableWindowDef.OnCreate

        ' The hook must be the ArcMap IApplication, otherwise CType throws before any window
        ' exists.
        Dim theApplication As ESRI.ArcGIS.Framework.IApplication = CType(hook, ESRI.ArcGIS.Framework.IApplication)
        Dim myUID As UID = New UIDClass
        ' The extension is found by its ProgID string. If it is not loaded, no window is
        ' created and ChildHWND reports 0.
        myUID.Value = "RenmeLix.MxExtension.MxExtension"
        'need to convert to ICVApplication interface
        Dim MxApp As ICVApplication = theApplication.FindExtensionByCLSID(myUID)

        If Not MxApp Is Nothing Then
            Try
                ' If the constructor succeeds but ActivateWindow or ShowCharts throws, _Window
                ' stays set after the error is shown.
                _Window = New ChartsWindow(MxApp.FormsManager)
                If Not _Window Is Nothing Then
                    _Window.ActivateWindow()
                    _Window.ShowCharts()
                End If
            Catch ex As System.Exception
                ' The stack trace is passed to the message box as detail, along with the error
                ' text.
                BasicUI.MessageBox.Show(New Win32Window(theApplication.hWnd), "Error creating Charts Window: " & ex.Message, _
                                   "Startup Error", _
                                   System.Windows.Forms.MessageBoxButtons.OK, _
                                   System.Windows.Forms.MessageBoxIcon.Error, _
                                   MessageBoxDefaultButton.Button1, _
                                   ex.StackTrace, _
                                   400)
            End Try
        End If


    End Sub

    ''' <summary>
    ''' 0 tells the host there is no child window to dock.
    ''' </summary>
    Public ReadOnly Property ChildHWND() As Integer Implements IDockableWindowDef.ChildHWND
        Get
            If _Window Is Nothing Then
                Return 0
            Else
                Return _Window.Handle.ToInt32
            End If
        End Get
    End Property

    Public ReadOnly Property Name() As String Implements IDockableWindowDef.Name
        Get
            ' Name and Caption are empty strings until the window exists.
            If _Window Is Nothing Then
                Return ""
            Else
                Return _Window.Name
            End If
        End Get
    End Property

    Public ReadOnly Property Caption() As String Implements IDockableWindowDef.Caption
        Get
            If _Window Is Nothing Then
                Return ""
            Else
                Return _Window.Text
            End If
        End Get
    End Property

    Public ReadOnly Property UserData() As Object Implements IDockableWindowDef.UserData
        Get
            ' Gives callers that fetch this dockable window's UserData direct access to the
            ' ChartsWindow, or Nothing before creation.
            Return _Window
        End Get
    End Property
#End Region

End Class
