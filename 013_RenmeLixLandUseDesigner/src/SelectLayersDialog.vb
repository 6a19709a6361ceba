' Shows a modal list of the given layers, with each layer's name and a readable type, and returns
' the one the user picks. The shared Show function builds the dialog from a forms manager and a
' layer list, shows it owned by the application window, and reads SelectedLayer only when the
' result is OK. OnLoad fills the list view through AddListViewItem and stores each layer in its
' item's Tag. The selection handler reads that Tag back into _SelectedLayer and enables OK only
' while a layer is chosen. Each stage reports errors through CVError instead of passing them up.
Imports RenmeLix.Analysis
Imports RenmeLix.BasicUI
Imports RenmeLix.Utility

''' <summary>
''' Class to allow users to select a layer
''' </summary>
Public Class SelectLayersDialog

#Region "Construction"

    'Shield client from knowing about components added by designer
    Friend Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' The forms manager and layer list are stored before the form loads because OnLoad and the
    ''' error handlers read them; the Friend constructor leaves both unset.
    ''' </summary>
    Public Sub New(ByVal FormsMgr As ICVFormsManager, ByVal aLayerList As List(Of ICVLayer))
        MyBase.New()

        _FormsManager = FormsMgr
        _LayerList = aLayerList

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Runs after InitializeComponent because it sets text, colors and state on controls the
        ' designer creates.
        Initialize()

    End Sub

    ''' <summary>
    ''' Standard routine to initialize form variables and GUI components
    ''' </summary>
    Private Overloads Sub Initialize()

        'Initialize the GUI
        Dim c As Control
        For Each c In Controls()
            ' Only labels and group boxes directly on the form take its back color; nested
            ' controls are not visited.
            If TypeOf c Is Label OrElse TypeOf c Is GroupBox Then c.BackColor = BackColor
        Next

        'Populate the buttons
        btnOK.Text = "OK"
        btnCancel.Text = "Cancel"
        lblMessage.Text = LUDResourceLoader.LoadString("str_SelectLayers_lblMessage")

        Me.Text = LUDResourceLoader.LoadString("title_SelectLayersDialog")

        ' OK starts disabled so it cannot be pressed until the selection handler has found a layer
        ' to return.
        btnOK.Enabled = False
    End Sub

#End Region



#Region " Public Properties "
    Private _FormsManager As ICVFormsManager
    Private Overloads ReadOnly Property FormsManager() As ICVFormsManager
        Get
            Return _FormsManager
        End Get
    End Property


    Private _LayerList As List(Of ICVLayer)
    Public ReadOnly Property LayerList() As List(Of ICVLayer)
        Get
            Return _LayerList
        End Get
    End Property

    Private _SelectedLayer As ICVLayer
    Public ReadOnly Property SelectedLayer() As ICVLayer
        Get
            SelectedLayer = _SelectedLayer
        End Get
    End Property

#End Region


    Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
        Try

            ' Cleared on every load so a value from an earlier selection is never returned.
            _SelectedLayer = Nothing

            'Initialize the layer list view
            Dim alSubItems As ArrayList = Nothing
            For Each layer As ICVLayer In LayerList

                alSubItems = New ArrayList
                alSubItems.Add(layer.Name)
                ' Each row gets two values, the layer name and then the label from GetLayerType.
                alSubItems.Add(GetLayerType(layer))

                ' The layer itself goes into the item's Tag so the selection handler can recover
                ' it; the True is applied only if the list view shows check boxes.
                AddListViewItem(lstLayers, alSubItems, layer, True)
            Next

            ' The base call comes after the list is filled, so Load event handlers see the
            ' populated list.
            MyBase.OnLoad(e)

        Catch ex As Exception
            CVError.ShowError(Me.FormsManager.AppWindow, LUDResourceLoader.LoadString("err_SelectLayers_OnLoad"), ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub

#Region "User Generated Events"

    Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Setting DialogResult is what makes ShowDialog in Show return OK.
        DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub lstLayers_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            'Set the new one
            If lstLayers.SelectedItems.Count > 0 Then
                Dim lvi As ListViewItem = Nothing
                ' If several items are selected, only the first is used.
                lvi = lstLayers.SelectedItems(0)

                ' An item whose Tag is not a layer is deselected and OK is disabled again.
                If TypeOf lvi.Tag Is ICVLayer Then
                    _SelectedLayer = CType(lvi.Tag, ICVLayer)
                    btnOK.Enabled = True
                Else
                    _SelectedLayer = Nothing
                    lstLayers.SelectedItems.Clear()
                    btnOK.Enabled = False
                End If
            Else
                _SelectedLayer = Nothing
                btnOK.Enabled = False
            End If

        Catch ex As Exception

            CVError.ShowError(Me.FormsManager.AppWindow, LUDResourceLoader.LoadString("err_SelectLayers_lstLayers_SelectedIndexChanged"), ex, ecv_ErrorLevel.Critical)

        End Try

    End Sub

#End Region

#Region "Utility Functions"

    ''' <summary>
    ''' Returns Nothing when the dialog is cancelled or closed or an error occurs; SelectedLayer is
    ''' read before the Finally block disposes the form.
    ''' </summary>
    Public Overloads Shared Function Show(ByVal FormsMgr As ICVFormsManager, ByVal aLayerList As List(Of ICVLayer)) As ICVLayer
        Dim retVal As ICVLayer = Nothing
        Dim frm As SelectLayersDialog = Nothing

        Try
            'Instantiate a new form
            frm = New SelectLayersDialog(FormsMgr, aLayerList)

            'The owner for the dialog
            If frm.ShowDialog(FormsMgr.AppWindow) = DialogResult.OK Then

                retVal = frm.SelectedLayer
            End If

        Catch ex As Exception
            'Standard Practice
            CVError.ShowError(FormsMgr.AppWindow, LUDResourceLoader.LoadString("err_SelectLayers_Show"), ex, ecv_ErrorLevel.Critical)
        Finally
            If frm IsNot Nothing Then frm.Dispose()
        End Try
        Return retVal
    End Function

#End Region


    Private Overloads Sub AddListViewItem(ByVal theListView As ListView, ByVal alList As ArrayList, ByVal aTag As Object)
        AddListViewItem(theListView, alList, aTag, False)
    End Sub
    Private Overloads Sub AddListViewItem(ByVal theListView As ListView, ByVal alList As ArrayList)
        AddListViewItem(theListView, alList, Nothing, False)
    End Sub

    ''' <summary>
    ''' A new ListViewItem already has one subitem, so with two values it ends with three: indexes 0
    ''' and 1 receive the name and type, and index 2 stays empty.
    ''' </summary>
    Private Overloads Sub AddListViewItem(ByVal theListView As ListView, _
                                          ByVal alList As ArrayList, _
                                          ByVal aTag As Object, _
                                          ByVal bChecked As Boolean)

        Try

            Dim lvi As ListViewItem = New ListViewItem
            Dim i As Integer

            For Each strMsg As String In alList
                lvi.SubItems.Add("")
            Next

            theListView.Items.AddRange(New System.Windows.Forms.ListViewItem() {lvi})

            For i = 0 To alList.Count - 1
                ' Convert.ToString turns a Nothing entry into an empty string.
                lvi.SubItems(i).Text = Convert.ToString(alList(i))
            Next

            lvi.Tag = aTag
            If theListView.CheckBoxes Then
                lvi.Checked = bChecked
            End If

        Catch ex As Exception
            ' The failure is shown with the list view's name in the message and is not rethrown.
            CVError.ShowError(Me, _
                              LUDResourceLoader.CreateString("err_SelectLayers_AddListViewItem", theListView.Name), _
                              ex, ecv_ErrorLevel.Critical)
        End Try

    End Sub


#Region "Code to Get Layer Type"

    ''' <summary>
    ''' Maps the source type to a display label; feature classes are refined by geometry type, and
    ''' any source or geometry type not listed keeps "Unknown".
    ''' </summary>
    Public Function GetLayerType(ByVal aLayer As ICVLayer) As String
        Dim sLayerType As String = "Unknown"
        Select Case aLayer.SourceType
            Case ecv_DatasetType.CAD
                sLayerType = "CAD Layer"
            Case ecv_DatasetType.Raster
                sLayerType = "Raster"
            Case ecv_DatasetType.NetworkDataset
                sLayerType = "Network Analysis Dataset"
            Case ecv_DatasetType.NetworkAnalysisClass
                sLayerType = "Network Dataset"
            Case ecv_DatasetType.TableClass
                sLayerType = "Table"
            Case ecv_DatasetType.TIN
                sLayerType = "TIN"
            Case ecv_DatasetType.FeatureClass
                'Look at the features to get a better class
                Select Case aLayer.GeometryType
                    Case RenmeLix.Analysis.ecv_GeometryType.MultiPoint
                        sLayerType = "MultiPoint"
                    Case RenmeLix.Analysis.ecv_GeometryType.Point
                        sLayerType = "Point"
                    Case RenmeLix.Analysis.ecv_GeometryType.Polygon
                        sLayerType = "Polygon"
                    Case RenmeLix.Analysis.ecv_GeometryType.Polyline
                        sLayerType = "Polyline"
                End Select
        End Select
        Return sLayerType
    End Function

#End Region

End Class
