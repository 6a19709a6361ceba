' Adds an ArcMap command, registered in the ArcMap commands component category, that opens the
' Saved Views form as a modal dialog over the application window. Any exception raised while the
' dialog is shown is reported in a warning box with its stack trace, so the failure does not
' propagate into ArcMap.
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.esriSystem
Imports System.Windows.Forms
Imports ESRI.ArcGIS.Framework
Imports RenmeLix.Analysis
Imports RenmeLix.AnalysisUI
Imports RenmeLix.BasicUI

''' <summary>
''' Opens the Saved Views dialog, where a saved view can be loaded or set up.
''' </summary>
<ComVisibleAttribute(True), _
Guid(CVSavedViewsCmd.ClassId), _
ProgId(CVSavedViewsCmd.ProgId)> _
Public NotInheritable Class CVSavedViewsCmd
    Inherits CVBaseCommand

#Region "COM REGISTRATION"
    ''' <summary>
    ''' COM registration calls this to add the class key to the ArcMap commands category, which lets
    ''' ArcMap list the command.
    ''' </summary>
    <ComRegisterFunction(), ComVisibleAttribute(False)> _
    Public Shared Sub OnRegister(ByVal regKey As String)
        ESRI.ArcGIS.ADF.CATIDs.MxCommands.Register(regKey)
    End Sub

    ''' <summary>
    ''' Keep this paired with OnRegister so unregistering removes the category entry.
    ''' </summary>
    <ComUnregisterFunction(), ComVisibleAttribute(False)> _
    Public Shared Sub OnUnRegister(ByVal regKey As String)
        ESRI.ArcGIS.ADF.CATIDs.MxCommands.Unregister(regKey)
    End Sub
#End Region

    ''' <summary>
    ''' Referenced by the Guid attribute, so COM registrations made earlier are keyed to this value.
    ''' </summary>
    Public Const ClassId As String = "fd074973-99e7-4aa2-b881-50c30be086af"
    Public Const InterfaceId As String = "468fdff3-3cbb-4488-83f5-00c3b012441b"
    Public Const EventsId As String = "dc4aeb8c-1086-4081-bbae-ab917d5de0a2"
    Public Const ProgId As String = "RenmeLix.MxExtension.SavedViewsCmd"

    Public Sub New()
        ' The base command takes the internal name, the caption and the toolbar bitmap.
        MyBase.New("SavedViews", "Saved Views", "SavedViews-16.bmp")
        _sDefaultMessage = "Load a previously saved view or setup a view"
        _sMessage = _sDefaultMessage
        _sToolTip = "Load or Setup Saved Views"
        _iHelpContextId = 502
    End Sub

    ''' <summary>
    ''' The dialog is modal and owned by the application window, so ArcMap is blocked until it
    ''' closes.
    ''' </summary>
    Public Overrides Sub OnClick()
        ' The form shares the extension's forms manager.
        Dim dlg As Form = New SavedViews(Extension.FormsManager)
        Try
            dlg.ShowDialog(Extension.FormsManager.AppWindow)
        Catch expt As Exception
            ' ShowDialog runs the modal loop, so exceptions from inside the open dialog also land
            ' here.
            RenmeLix.BasicUI.MessageBox.Show(Me.AppWindow, expt.Message, "Error", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1, expt.StackTrace, 400)
        End Try
    End Sub

    Protected Overrides Sub Finalize()
        MyBase.Finalize()
    End Sub
End Class
