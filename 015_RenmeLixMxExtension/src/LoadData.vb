' Offers a shapefile path, chosen by typing or browsing, and a layer of the analysis, then hands
' both to Load. Load opens the shapefile's folder as a shapefile workspace and walks every source
' feature. For each one it creates and stores one new feature in the target layer's feature class
' and counts it. _Ok_Click turns that count, or any exception, into a message, and every message
' passes through ShowMessage, which drops those whose title is in _suppressTitles. Load is Friend,
' so it can also be called without showing the form.
Imports System.IO
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports RenmeLix.Analysis

''' <summary>
''' Load Local Data: copies the features of a shapefile into a layer of the analysis. For a
''' dynamic layer they go to the active scenario (its scenario field); the fields the two share
''' by name are copied. A message whose title is in the suppressed titles is not shown.
''' </summary>
Public Class LoadData
    Inherits RenmeLix.BasicUI.CVBasicForm

    Private _Analysis As ICVAnalysis
    ''' <summary>
    ''' Titles are matched exactly, with case, against "Data Loaded" and "Load Error", the only
    ''' titles this form uses.
    ''' </summary>
    Private _suppressTitles As List(Of String)
    Private _txtFile As New TextBox
    Private WithEvents _Browse As New Button
    Private _cboLayer As New ComboBox
    Private WithEvents _Ok As New Button
    Private _Cancel As New Button

    Public Sub New(ByVal analysis As ICVAnalysis, ByVal suppressTitles As List(Of String))
        _Analysis = analysis
        _suppressTitles = suppressTitles
        Text = "Load Local Data"
        Size = New Size(460, 170)
        Dim lblFile As New Label With {.Text = "Shapefile:", .Left = 12, .Top = 15, .Width = 70}
        _txtFile.SetBounds(85, 12, 260, 22)
        _Browse.Text = "..."
        _Browse.SetBounds(350, 11, 40, 24)
        Dim lblLayer As New Label With {.Text = "Layer:", .Left = 12, .Top = 47, .Width = 70}
        _cboLayer.SetBounds(85, 44, 305, 22)
        _cboLayer.DropDownStyle = ComboBoxStyle.DropDownList
        For Each layer As ICVLayer In analysis.Layers
            _cboLayer.Items.Add(layer.Name)
        Next
        ' The first layer is preselected; with no layers, nothing is selected and the list's text
        ' is empty.
        If _cboLayer.Items.Count > 0 Then _cboLayer.SelectedIndex = 0
        _Ok.Text = "Load"
        _Ok.SetBounds(234, 84, 75, 26)
        _Cancel.Text = "Cancel"
        _Cancel.DialogResult = DialogResult.Cancel
        _Cancel.SetBounds(315, 84, 75, 26)
        Controls.AddRange(New Control() {lblFile, _txtFile, _Browse, lblLayer, _cboLayer, _Ok, _Cancel})
        AcceptButton = _Ok
        CancelButton = _Cancel
    End Sub

    Private Sub _Browse_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _Browse.Click
        ' Using disposes the file dialog once it closes; a cancelled dialog leaves the typed path
        ' unchanged.
        Using dlg As New OpenFileDialog With {.Filter = "Shapefiles (*.shp)|*.shp"}
            If dlg.ShowDialog(Me) = DialogResult.OK Then _txtFile.Text = dlg.FileName
        End Using
    End Sub

    Private Sub _Ok_Click(ByVal sender As Object, ByVal e As EventArgs) Handles _Ok.Click
        Try
            ' The layer is looked up by the name shown in the list. Any exception, whether from
            ' that lookup or from Load, ends up in the Catch below. The form then stays open so
            ' the user can correct the input.
            Dim iCount As Integer = Load(_txtFile.Text, _Analysis.Layers(_cboLayer.Text))
            ShowMessage(iCount & " feature(s) loaded.", "Data Loaded", System.Windows.Forms.MessageBoxIcon.Information)
            ' Closes the form even when the success message was suppressed.
            DialogResult = DialogResult.OK
        Catch ex As Exception
            ShowMessage("The data could not be loaded: " & ex.Message, "Load Error", System.Windows.Forms.MessageBoxIcon.Error)
        End Try
    End Sub

    Private Sub ShowMessage(ByVal sMessage As String, ByVal sTitle As String, ByVal icon As System.Windows.Forms.MessageBoxIcon)
        ' For example, suppressing "Data Loaded" silences only the success message; errors are
        ' still shown under "Load Error".
        If _suppressTitles IsNot Nothing AndAlso _suppressTitles.Contains(sTitle) Then Exit Sub
        RenmeLix.BasicUI.MessageBox.Show(Me, sMessage, sTitle, System.Windows.Forms.MessageBoxButtons.OK, icon)
    End Sub

    ''' <summary>Copies the shapefile's features into the layer's feature class; returns how many.</summary>
    Friend Function Load(ByVal sShapefile As String, ByVal layer As ICVLayer) As Integer
        If layer Is Nothing Then Throw New ArgumentException("Choose a layer of the analysis.")
        If Not File.Exists(sShapefile) Then Throw New FileNotFoundException("There is no shapefile " & sShapefile)
        ' The active map's name serves twice: it picks the scenario's copy of the layer, and it is
        ' the value written to the scenario field.
        Dim scenarioName As String = _Analysis.ActiveMapName
        Dim target As IFeatureLayer = TryCast(layer.GetArcLayer(scenarioName), IFeatureLayer)
        ' When the active scenario has no copy of the layer, its default arc layer is used
        ' instead.
        If target Is Nothing Then target = TryCast(layer.GetArcLayer(), IFeatureLayer)
        If target Is Nothing Then Throw New ArgumentException("The layer " & layer.Name & " has no features.")
        Dim fc As IFeatureClass = target.FeatureClass
        Dim wsf As IWorkspaceFactory = New ESRI.ArcGIS.DataSourcesFile.ShapefileWorkspaceFactoryClass()
        ' The shapefile workspace is the folder, and the feature class is named by the file name
        ' without ".shp". For example, "parcels.shp" in folder "in" opens folder "in" and class
        ' "parcels".
        Dim ws As IFeatureWorkspace = CType(wsf.OpenFromFile(Path.GetDirectoryName(sShapefile), 0), IFeatureWorkspace)
        Dim source As IFeatureClass = ws.OpenFeatureClass(Path.GetFileNameWithoutExtension(sShapefile))
        ' FindField returns -1 when the target has no scenario field; the check before set_Value
        ' relies on this.
        Dim scnField As Integer = fc.FindField(AnalysisWorkspace.ScenarioFieldName)
        Dim iCount As Integer = 0
        ' A non-recycling cursor, so each feature returned is a separate object while it is
        ' copied.
        Dim cursor As IFeatureCursor = source.Search(Nothing, False)
        Dim feat As IFeature = cursor.NextFeature()
        While feat IsNot Nothing
            Dim newFeat As IFeature = fc.CreateFeature()
            RenmeLix.Analysis.ArcHelper.CopyFieldValues(CType(feat, IRow), CType(newFeat, IRow))
            ' ShapeCopy gives the new feature its own geometry rather than sharing the source's.
            newFeat.Shape = feat.ShapeCopy
            ' The scenario value is written only for a dynamic layer whose feature class has the
            ' field.
            If scnField >= 0 AndAlso layer.IsDynamic Then newFeat.set_Value(scnField, scenarioName)
            ' Each feature is stored on its own. If a later one fails, those already stored remain
            ' and the count is not returned; the caller reports the exception instead.
            newFeat.Store()
            iCount += 1
            feat = cursor.NextFeature()
        End While
        Return iCount
    End Function
End Class
