Imports RenmeLix.Analysis
Imports RenmeLix.BasicUI
Imports RenmeLix.Utility
''' <summary>
''' Per-layer grid of land-use attributes across the layer's checked models. Tables and styles are
''' cached per layer name, and edits are tracked per layer object.
''' </summary>
Public Class LUDModelTable
    Inherits System.Windows.Forms.Form

#Region "Variables and Constants"
    ' Constants
    Private Const LAYERNAMECOLUMN As Integer = 0

    ' Variables
    Private _analysis As ICVAnalysis
    ''' <summary>
    ''' Set by dgLUModels_MouseUp and read by the include and remove menu handlers.
    ''' </summary>
    Private _clickColumn As Integer
    Private _clickRow As Integer
    Private _dataManager As LUDDataManager
    Private _formsMgr As ICVFormsManager
    ''' <summary>
    ''' Maps a grid column index to its value column style. It is filled by CreateTableStyle.
    ''' </summary>
    Private _htValueColumns As Hashtable
    Private _landUseLayerList As LandUseLayerList
    Private _landUseTemplates As LUDModelPropertiesList
    Private _luAttributeColumn As DataGridLabelNameColumn
    Private _luDataTable As DataTable
    Private _ludTool As LUDDecisionTool
    Private _lyrCurrent As ICVLayer
    Private _lyrStarting As ICVLayer
    Private _tableMode As ecv_LUApplicationMode

    ' Datatable of the current layer whose column changes mark the layer as edited.
    Private _dataTable As DataTable
#End Region

#Region "Construct and Initialize"
    ''' <summary>
    ''' This constructor leaves FormsManager, the analysis and the mode unset and does not call
    ''' Initialize. As a result, _ignoreSelect stays True and InitializeTable always returns early.
    ''' </summary>
    Friend Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
    End Sub

    ''' <summary>
    ''' Table mode loads and saves settings through the data manager. On the run-dialog path, the
    ''' caller sets LandUseLayerList and LandUseTemplates before the form loads.
    ''' </summary>
    Public Sub New(ByVal formsmgr As ICVFormsManager, ByVal ApplicationMode As ecv_LUApplicationMode)
        MyBase.New()

        _formsMgr = formsmgr
        _analysis = _formsMgr.Analysis
        _tableMode = ApplicationMode

        ' Only get the LUD tool (command) if we are in table mode.
        If TableMode = ecv_LUApplicationMode.Table Then
            ' In any other mode, _ludTool stays Nothing and DecisionTool hands Nothing to
            ' LUDDataManager.
            _ludTool = CType(_analysis.Tools(New Guid("CE643A7F-4FC5-4b81-A6C8-CBE2926D3C8B")), LUDDecisionTool)
        End If

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Initialize()

    End Sub

    ''' <summary>
    ''' Field initializers run before InitializeComponent, so _ignoreSelect is True while the
    ''' designer code wires the combo box. Clearing it here lets later layer changes rebuild the
    ''' table.
    ''' </summary>
    Private Sub Initialize()
        '-----------------------------------------------------
        ' Purpose: Initialize the form
        '-----------------------------------------------------

        ' Set select flag to default
        _ignoreSelect = False

    End Sub

    ''' <summary>
    ''' Column order is attribute name, one column per model holding that model's item object, then
    ''' Units and Category. With models A and B this gives LUAttrName, A, B, Units, Category.
    ''' </summary>
    Private Function CreateDataTable(ByVal aModelList As LUDModelPropertiesList, ByVal sLayerName As String) As DataTable
        '-----------------------------------------------------
        ' Purpose: Creates an in-memory datatable, based on the attribute fields, using 
        ' the attribute name, loop through all attribute fields and modeltypes as we 
        ' create columns. Create ONE datatable for each layer.
        '
        ' Inputs: Current list of modelTypes in In-Memory landuse data storage, 
        '         string - layername
        ' Returns: New datatable
        '-----------------------------------------------------

        Dim dt As DataTable = Nothing
        Dim dc As DataColumn = Nothing
        Dim dcAttributeName As DataColumn = Nothing
        Dim dcUnits As DataColumn = Nothing
        Dim dcCategory As DataColumn = Nothing
        Dim dcValue As DataColumn = Nothing
        Dim aryValueColumns As List(Of DataColumn) = Nothing
        Dim valueItem As ICVLUDModelItem = Nothing
        Dim myType As Type = Nothing
        Dim alRowValues As ArrayList = Nothing

        Try
            myType = Type.GetType("System.String")

            ' Create Attribute column
            dcAttributeName = New DataColumn("LUAttrName", myType)
            dcAttributeName.AllowDBNull = False
            dcAttributeName.Caption = "Attribute Name"
            dcAttributeName.DefaultValue = ""
            dcAttributeName.ReadOnly = True
            ' Two rows with the same attribute name make Rows.Add throw.
            dcAttributeName.Unique = True

            ' Create a list of value datacolumns
            aryValueColumns = New Generic.List(Of DataColumn)
            ' Columns are named after models, so model names must be unique within the list.
            For Each modType As LUDModelProperties In aModelList ' create a column for every LUModel, using the name 
                dc = New DataColumn(modType.Name, GetType(ICVLUDModelItem))
                dc.AllowDBNull = False
                dc.Caption = modType.Name
                dc.DefaultValue = Nothing
                dc.ReadOnly = False
                dc.Unique = False
                aryValueColumns.Add(dc)
            Next

            ' Create Units column 
            dcUnits = New DataColumn("Units", myType)
            dcUnits.AllowDBNull = False
            dcUnits.Caption = "Units"
            dcUnits.DefaultValue = ""
            dcUnits.ReadOnly = True
            dcUnits.Unique = False

            ' Create Category column
            dcCategory = New DataColumn("Category", myType)
            dcCategory.AllowDBNull = False
            dcCategory.Caption = "Category"
            dcCategory.DefaultValue = ""
            dcCategory.ReadOnly = True
            dcCategory.Unique = False

            ' Create datatable
            dt = New DataTable("LUModelsTable_" & sLayerName)

            ' Add columns to datatable
            dt.Columns.Add(dcAttributeName) ' Add in attribute columns
            ' Add in value columns
            For Each dc In aryValueColumns
                dc = CType(dc, DataColumn)
                dt.Columns.Add(dc)
            Next
            dt.Columns.Add(dcUnits)
            dt.Columns.Add(dcCategory)
            ' Keeps the grid from offering a blank new row.
            dt.DefaultView.AllowNew = False

            ' Loop through the first land-use attributes
            ' Create a DataRow for each Attribute
            ' Add the row to the datatable
            For Each modelItem As ICVLUDModelItem In aModelList(0).GetAllItems
                ' Dynamic, formula-based, required and hidden items are left out, as are names not
                ' starting with "LU ".
                If modelItem.Name.StartsWith("LU ") Then
                    If Not modelItem.IsDynamic Then
                        If Not modelItem.IsFormulaBased Then
                            If Not modelItem.Required Then
                                If modelItem.Visible Then
                                    alRowValues = New ArrayList
                                    alRowValues.Add(modelItem.Name)    ' attribute name
                                    ' Now add values for each modelType
                                    For Each modType As LUDModelProperties In aModelList
                                        ' Each model's item for this row is found by the same
                                        ' attribute name.
                                        valueItem = modType.GetModelItem(modelItem.Name)
                                        alRowValues.Add(valueItem)
                                    Next
                                    alRowValues.Add(modelItem.Units) ' units
                                    alRowValues.Add(modelItem.Category) ' category

                                    ' Add the row
                                    dt.Rows.Add(alRowValues.ToArray)
                                End If
                            End If
                        End If
                    End If
                End If
            Next

            Return dt

        Catch ex As Exception
            CVError.ShowError(FormsManager.AppWindow, LUDResourceLoader.CreateString("err_ModelTable_CreateDataTable", CurrentLayer.Name), ex, ecv_ErrorLevel.Critical)
            Return dt
        End Try

    End Function

    ''' <summary>
    ''' Column order must mirror CreateDataTable. Model columns get indices 1 to n, which are also
    ''' the keys of _htValueColumns.
    ''' </summary>
    Private Function CreateTableStyle(ByVal aModelList As LUDModelPropertiesList, ByVal sLayerName As String) As DataGridTableStyle
        '-----------------------------------------------------
        ' Purpose: Creates a tablestyle for the related datatable. 
        ' Different styles for each datatable (recall each datatable is unique to the layer).
        '
        ' Inputs: New modeltype create, in-memory landuse data stored in old type.
        '         current layername datatable that is being created
        ' Returns: Datatable style, create the column styles, and add to tablestyle object
        '-----------------------------------------------------

        Dim ts As New DataGridTableStyle
        Dim csModelName As DataGridLUTableValueColumn = Nothing

        Try
            ' Row name column
            _luAttributeColumn = New DataGridLabelNameColumn(FormsManager)
            _luAttributeColumn.MappingName = "LUAttrName"
            _luAttributeColumn.HeaderText = "Attribute Name"
            _luAttributeColumn.Width = 148

            ' Set the column style for every model type
            Dim dcVals As Generic.List(Of DataGridLUTableValueColumn) = New Generic.List(Of DataGridLUTableValueColumn)
            Dim columnStyle As DataGridLUTableValueColumn = Nothing

            ' Starts at 1 because column 0 is the attribute name.
            Dim iCurrentColumn As Integer = 1
            ' This table is rebuilt each time a style is created.
            _htValueColumns = New Hashtable()
            For Each modType As LUDModelProperties In aModelList
                columnStyle = New DataGridLUTableValueColumn(FormsManager, Me, tooltipModelTable, iCurrentColumn)
                columnStyle.MappingName = modType.Name
                columnStyle.HeaderText = modType.Name
                columnStyle.Width = 95
                dcVals.Add(columnStyle)
                SetDataGridModelColumn(iCurrentColumn, columnStyle)
                iCurrentColumn += 1
            Next
            ' With three models, value columns are 1 to 3 and _unitsColumn becomes 4, the
            ' exclusive upper bound used in dgLUModels_MouseUp.
            _unitsColumn = iCurrentColumn

            ' Create Units column 
            Dim dcUnits As New DataGridLabelNameColumn(FormsManager)
            dcUnits.MappingName = "Units"
            dcUnits.HeaderText = "Units"
            dcUnits.Width = 80

            ' Create Category column
            Dim dcCategory As New DataGridLabelNameColumn(FormsManager)
            dcCategory.MappingName = "Category"
            dcCategory.HeaderText = "Category"
            dcCategory.Width = 118

            ' Set properties of trx tablesstyle
            ts.AllowSorting = True
            ts.ColumnHeadersVisible = True
            ts.RowHeadersVisible = False

            ' Add the columnstyles to this tablestyle
            ts.GridColumnStyles.Add(_luAttributeColumn)

            ' Add the model columns
            For Each csModelName In dcVals
                csModelName = CType(csModelName, DataGridLUTableValueColumn)
                ts.GridColumnStyles.Add(csModelName)
            Next

            ts.GridColumnStyles.Add(dcUnits)
            ts.GridColumnStyles.Add(dcCategory)
            ts.GridLineStyle = DataGridLineStyle.Solid
            ts.GridLineColor = Color.Gray
            ' This must equal the DataTable name built in CreateDataTable ("LUModelsTable_" plus
            ' the layer name), or the grid will not apply this style to the table.
            ts.MappingName = "LUModelsTable_" & sLayerName

            Return ts

        Catch ex As Exception
            CVError.ShowError(FormsManager.AppWindow, LUDResourceLoader.CreateString("err_ModelTable_CreateTableStyle", CurrentLayer.Name), ex, ecv_ErrorLevel.Critical)
            Return ts
        End Try

    End Function
#End Region

#Region "Form level variables"
    ''' <summary>
    ''' Keyed by layer name, whereas _htHasEdits is keyed by the layer object.
    ''' </summary>
    Private _dataTables As Hashtable = New Hashtable
    Private _htHasEdits As Hashtable = New Hashtable
    ''' <summary>
    ''' True until Initialize, so events raised while the designer builds the form do not load a
    ''' table.
    ''' </summary>
    Private _ignoreSelect As Boolean = True
    Private _tableStyles As Hashtable = New Hashtable
    ''' <summary>
    ''' Set with the shown layer's style to 1 plus its model count.
    ''' </summary>
    Private _unitsColumn As Integer = 2

#End Region

#Region "Class Properties"
    Private ReadOnly Property Analysis() As ICVAnalysis
        Get
            Return _analysis
        End Get
    End Property

    Private ReadOnly Property DataManager() As LUDDataManager
        Get
            Return _dataManager
        End Get
    End Property

    Private ReadOnly Property TableMode() As ecv_LUApplicationMode
        Get
            Return _tableMode
        End Get
    End Property

    Private Property CurrentLayer() As ICVLayer
        Get
            '---------------------------------------------------
            'Purpose: Retrieves the current layer
            '---------------------------------------------------
            Dim aLayer As ICVLayer = Nothing

            ' Check for selected layer in list oflayers
            If tscboLULayer.SelectedItem IsNot Nothing AndAlso TypeOf tscboLULayer.SelectedItem Is ObjectComboItem Then
                ' The selection is cached so the same layer is still returned while nothing is
                ' selected.
                aLayer = DirectCast(CType(tscboLULayer.SelectedItem, ObjectComboItem).Object, ICVLayer)
                _lyrCurrent = aLayer
            Else ' otherwise, return the last current layer
                aLayer = _lyrCurrent
            End If

            Return aLayer
        End Get

        Set(ByVal value As ICVLayer)
            ' Update layer dropdownlist to "layer"
            For Each cbInstance As Object In tscboLULayer.Items
                If TypeOf cbInstance Is ObjectComboItem Then
                    ' Layers are matched by Name, not by reference, and value must not be Nothing.
                    ' With duplicate names, the last match ends up selected. A name that is not in
                    ' the combo box leaves the selection as it was.
                    If CType(cbInstance, ObjectComboItem).Text = value.Name Then
                        ' The flag keeps SelectedIndexChanged from rebuilding the table, so
                        ' callers must call InitializeTable themselves.
                        _ignoreSelect = True
                        tscboLULayer.SelectedItem = cbInstance
                        _ignoreSelect = False
                    End If
                End If
            Next
        End Set
    End Property

    Private Function GetDataTable(ByVal sLayerName As String) As DataTable
        ' Only the table most recently returned keeps the ColumnChanged handler. Each call
        ' detaches it from the previous table first, so a table is never wired twice.
        If _dataTable IsNot Nothing Then
            RemoveHandler _dataTable.ColumnChanged, AddressOf _DataTable_ColumnChanged
        End If

        _dataTable = Nothing

        If _dataTables.ContainsKey(sLayerName) AndAlso TypeOf _dataTables.Item(sLayerName) Is DataTable Then
            _dataTable = CType(_dataTables.Item(sLayerName), DataTable)
            AddHandler _dataTable.ColumnChanged, AddressOf _DataTable_ColumnChanged
        End If

        Return _dataTable
    End Function

    Private Sub SetDataTable(ByVal sLayerName As String, ByVal value As DataTable)
        _dataTables.Item(sLayerName) = value
    End Sub

    Private ReadOnly Property DecisionTool() As LUDDecisionTool
        '-----------------------------------------------------
        ' Purpose: A property for the decision command, so
        ' it is easier to refer to.
        '-----------------------------------------------------
        Get
            Return _ludTool
        End Get
    End Property

    Private ReadOnly Property EditedLayers() As Generic.List(Of ICVLayer)
        Get

            Dim alEditedLayers As Generic.List(Of ICVLayer) = New Generic.List(Of ICVLayer)
            For Each aLayer As ICVLayer In Me.LandUseLayerList.GetLayers
                ' A layer counts as edited only if its flag is set and it has at least one model.
                If Me.LandUseLayerList.GetLandUseLayer(aLayer).LUDModelPropList.Count > 0 _
                    AndAlso HasEdits(aLayer) Then
                    alEditedLayers.Add(aLayer)
                End If
            Next

            Return alEditedLayers

        End Get
    End Property

    Private Function HasEdits(ByVal aLayer As ICVLayer) As Boolean
        ' Convert.ToBoolean(Nothing) returns False, so a layer that was never flagged counts as
        ' unedited.
        Return Convert.ToBoolean(_htHasEdits(aLayer))
    End Function

    Private Property LUDataTable() As DataTable
        Get
            Return _luDataTable
        End Get
        Set(ByVal Value As DataTable)
            _luDataTable = Value
        End Set
    End Property

    Private ReadOnly Property FormsManager() As ICVFormsManager
        Get
            Return _formsMgr
        End Get
    End Property

    Public Property LandUseLayerList() As LandUseLayerList
        Get
            Return _landUseLayerList
        End Get
        Set(ByVal Value As LandUseLayerList)
            _landUseLayerList = Value
        End Set
    End Property

    Public Property LandUseTemplates() As LUDModelPropertiesList
        Get
            Return _landUseTemplates
        End Get
        Set(ByVal Value As LUDModelPropertiesList)
            _landUseTemplates = Value
        End Set
    End Property

    Public Property StartingLayer() As ICVLayer
        Get
            ' This is the layer that is sent from LUDModelSetup. It is the layer the user selected.
            Return _lyrStarting
        End Get
        Set(ByVal Value As ICVLayer)
            _lyrStarting = Value
        End Set
    End Property

    Private Function GetTableStyle(ByVal sLayerName As String) As DataGridTableStyle
        Dim ts As DataGridTableStyle = Nothing

        If _tableStyles.ContainsKey(sLayerName) Then
            If TypeOf _tableStyles.Item(sLayerName) Is DataGridTableStyle Then
                ts = CType(_tableStyles.Item(sLayerName), DataGridTableStyle)
            End If
        End If

        Return ts

    End Function

    Private Sub SetTableStyle(ByVal sLayerName As String, ByVal value As DataGridTableStyle)
        _tableStyles.Item(sLayerName) = value
    End Sub

    Private Function GetDataGridModelColumn(ByVal iColumn As Integer) As DataGridLUTableValueColumn
        ' An index that was never stored yields Nothing.
        Return CType(_htValueColumns.Item(iColumn), DataGridLUTableValueColumn)
    End Function

    Private Sub SetDataGridModelColumn(ByVal iColumn As Integer, ByVal value As DataGridLUTableValueColumn)
        ' Index 0 is the attribute-name column and is never stored.
        If iColumn > 0 Then
            _htValueColumns.Item(iColumn) = value
        End If
    End Sub

#End Region

#Region "Event Routines"
    Protected Overloads Overrides Sub OnLoad(ByVal e As EventArgs)
        Dim lyrAnalysis As ICVLayer = Nothing
        Dim aList As ArrayList

        Try
            ' Initialize the LUS datatype(If no lus datatype, create new one...if does,
            ' add it to the LandUseLayerList...and add column to the LandUseLayerList for
            ' the new datatype..
            _dataManager = New LUDDataManager(FormsManager, DecisionTool)

            If TableMode = ecv_LUApplicationMode.Table Then
                ' Read saved landuse layer information into the LandUseTemplateCollection
                DataManager.LoadLandUseSettings()

                ' Save the land use settings in Table mode so thatthe landuse globals will be available in rundialog.
                Me.LandUseLayerList = DataManager.LandUseLayerList ' these are actually the saved settings
            Else
                ' Occurs when executed from the Rundialog
                If Me.LandUseLayerList IsNot Nothing Then
                    ' In this mode the caller must have set LandUseLayerList, because it is read
                    ' without a check just below.
                    _dataManager.LandUseLayerList = Me.LandUseLayerList
                End If

                If LandUseTemplates IsNot Nothing Then
                    _dataManager.LandUseTemplates = LandUseTemplates
                End If
            End If

            ' Load layers in the tools' landuse datatype into the layer combobox
            aList = New ArrayList
            ' Only layers with at least one checked model are offered, and each starts with no
            ' edits.
            For Each aLandUseLayer As ICVLayer In Me.LandUseLayerList.GetLayers
                If Me.LandUseLayerList.GetLandUseLayer(aLandUseLayer).LUDModelPropList.GetChecked.Count > 0 Then
                    aList.Add(aLandUseLayer)
                    _htHasEdits(aLandUseLayer) = False
                End If
            Next

            ' ListComponents drops layers that are invalid or not geodatabase-backed, so the combo
            ' box can hold fewer layers than aList.
            ListComponents(aList, tscboLULayer, True)

            ' Set the first layer to display data for
            If CInt(TableMode) = CInt(ecv_LUApplicationMode.Table) Then
                ' If the layer selected in the model setup form is still in the list of viable layers select it.
                If aList.Contains(StartingLayer) Then
                    CurrentLayer = StartingLayer
                ElseIf aList.Count > 0 Then
                    ' If it isn't in the list of table worthy layers, default to the first layer in the combobox.
                    ' With no such layer none is selected, and the table stays empty.
                    StartingLayer = DirectCast(aList(0), RenmeLix.Analysis.ICVLayer)
                    CurrentLayer = StartingLayer
                End If
            Else
                ' First see if the last working layer exists in the LUD templates.
                Dim mxDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument
                Dim arcLayer As ESRI.ArcGIS.Carto.ILayer

                ' If neither the last working layer nor a selected map layer resolves to a project
                ' layer that is in the combo box, the first entry chosen by ListComponents stays
                ' selected.
                If Not Me.LandUseLayerList.LastWorkingLayer Is Nothing Then
                    CurrentLayer = Me.LandUseLayerList.LastWorkingLayer
                Else
                    mxDoc = CType(Analysis.Document.Document, ESRI.ArcGIS.ArcMapUI.IMxDocument)
                    ' otherwise, base the selection on the selected layer.
                    If TypeOf (mxDoc.CurrentContentsView.SelectedItem) Is ESRI.ArcGIS.Carto.ILayer Then
                        arcLayer = CType(mxDoc.CurrentContentsView.SelectedItem, ESRI.ArcGIS.Carto.ILayer)
                    ElseIf TypeOf (mxDoc.CurrentContentsView.SelectedItem) Is System.Array Then
                        Dim aItems As System.Array
                        aItems = DirectCast(mxDoc.CurrentContentsView.SelectedItem, System.Array)
                        For idx As Integer = 0 To aItems.Length - 1
                            If TypeOf (aItems.GetValue(idx)) Is ESRI.ArcGIS.Carto.ILayer Then
                                arcLayer = CType(aItems.GetValue(idx), ESRI.ArcGIS.Carto.ILayer)
                                Exit For
                            End If
                        Next
                    Else
                        arcLayer = Nothing
                    End If

                    ' If it isn't a project layer, defaultto the first layer in the comboBox.

                    If Not arcLayer Is Nothing Then
                        lyrAnalysis = Analysis.Layers(arcLayer)
                        If Not lyrAnalysis Is Nothing Then
                            CurrentLayer = lyrAnalysis
                        End If
                    End If
                End If
            End If

            ' Now load the model table
            InitializeTable()

            ' The Load event is raised only after the grid is filled. An exception above skips it.
            MyBase.OnLoad(e)

        Catch ex As Exception
            CVError.ShowError(FormsManager.AppWindow, LUDResourceLoader.CreateString("err_ModelTable_OnLoad", If(CurrentLayer Is Nothing, "", CurrentLayer.Name)), ex, ecv_ErrorLevel.Critical)
        End Try

    End Sub

    Protected Sub Base_Resize(ByVal sender As Object, ByVal e As EventArgs)
        Const TextToImageSpace As Integer = 3
        Const ImageToLogoSpace As Integer = 36

        Try
            ' Center the display
            Dim bodyWidth As Integer = Me.Width
            Dim imageBarLeftPad As Integer = pctLUD.Width + TextToImageSpace
            Dim imageBarRightPad As Integer = pctLogo.Width + ImageToLogoSpace
            Dim toolbarWidth As Integer = tslblLULayer.Width + tslblLULayer.Margin.Right + _
                                        tscboLULayer.Width + tscboLULayer.Margin.Left
            ' With Width 600, pctLUD 32 wide (left pad 35), pctLogo 45 wide (right pad 81) and a
            ' toolbar of 207, the label's left margin is (600 - 35 - 81 - 207) \ 2 + 35 = 138 + 35
            ' = 173.
            Dim toolbarMargin As Integer = Convert.ToInt32((bodyWidth - imageBarLeftPad - imageBarRightPad - toolbarWidth) \ 2) + imageBarLeftPad
            Dim newToolBarLabelMargin As New Padding
            With newToolBarLabelMargin
                .Left = toolbarMargin
                .Right = tslblLULayer.Margin.Right
            End With
            tslblLULayer.Margin = newToolBarLabelMargin

        Catch ex As Exception
            CVError.ShowError(FormsManager.AppWindow, LUDResourceLoader.LoadString("err_ModelTable_Base_Resize"), ex, ecv_ErrorLevel.Critical)
        End Try

    End Sub

    Private Sub btnHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        CVHtmlHelper.DisplayTopic("Land-Use_Designer\Working_with_the_Land-Use_Designer\Land-Use_Designer_table_view.htm")
    End Sub

    Private Sub tscboLULayer_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        InitializeTable()
    End Sub

    Private Sub tsLUModels_MouseEnter(ByVal sender As Object, ByVal e As EventArgs)
        If CurrentLayer IsNot Nothing Then tooltipModelTable.SetToolTip(tsLUModels, CurrentLayer.Name)
    End Sub

    Private Sub tsLUModels_MouseLeave(ByVal sender As Object, ByVal e As EventArgs)
        tooltipModelTable.SetToolTip(tsLUModels, "")
    End Sub

    Private Sub dgLUModels_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs)
        Try

            If e.Button = MouseButtons.Right Then

                Dim currentItem As ICVLUDModelItem = Nothing

                Dim grid As DataGrid = CType(sender, DataGrid)
                Dim clickPoint As Point = grid.PointToClient(MousePosition)
                Dim hti As DataGrid.HitTestInfo = grid.HitTest(clickPoint)
                Dim cm As BindingManagerBase = Me.BindingContext(grid.DataSource, grid.DataMember)

                Dim modelColumn As DataGridLUTableValueColumn = Nothing
                ' Acts only on data rows within model value columns. Column 0 holds the attribute
                ' name, and columns from _unitsColumn onward hold Units and Category.
                If hti.Row < cm.Count AndAlso hti.Type = DataGrid.HitTestType.Cell AndAlso hti.Column > LAYERNAMECOLUMN AndAlso hti.Column < _unitsColumn Then
                    ' Set column grabbed and the row
                    _clickRow = hti.Row
                    ' Kept for the menu click handlers, which run after this event has returned.
                    _clickColumn = hti.Column

                    ' If you aren't clicking on the first column (the attributename column)
                    ' Then set the select cell and get the data for the cell.

                    modelColumn = GetDataGridModelColumn(_clickColumn)
                    currentItem = modelColumn.GetItem(_clickRow)

                    ' Set the include/remove menu items based on the current value of IncludeInModel
                    If currentItem.IncludeInModel Then
                        miRemoveItem.Width = 0
                        miRemoveItem.Text = LUDResourceLoader.CreateString("str_ModelTable_RemoveItem", currentItem.Name, modelColumn.HeaderText)
                        miIncludeItem.Text = ""
                        miIncludeItem.Visible = False
                        miRemoveItem.Visible = True
                    Else
                        miIncludeItem.Width = 0
                        miIncludeItem.Text = LUDResourceLoader.CreateString("str_ModelTable_IncludeItem", currentItem.Name, modelColumn.HeaderText)
                        miRemoveItem.Text = ""
                        miIncludeItem.Visible = True
                        miRemoveItem.Visible = False
                    End If

                    mnuIncludeItem.Show(grid, clickPoint)
                End If
            End If
        Catch ex As Exception
            CVError.ShowError(Me, LUDResourceLoader.LoadString("err_ModelTable_dgLUModels_MouseUp"), ex, ecv_ErrorLevel.Critical)
        End Try

    End Sub

    Private Sub miIncludeItem_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            ' The item is changed in place rather than through the DataTable, so ColumnChanged
            ' does not fire. The edit flag and the repaint are therefore done by hand here.
            GetDataGridModelColumn(_clickColumn).GetItem(_clickRow).IncludeInModel = True
            _htHasEdits(CurrentLayer) = True
            dgLUModels.Refresh()
        Catch ex As Exception
            CVError.ShowError(Me, LUDResourceLoader.LoadString("err_ModelTable_miIncludeItem_Click"), ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub

    Private Sub miRemoveItem_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            ' The change bypasses the DataTable, so the edit flag and repaint are set by hand, as
            ' in miIncludeItem_Click.
            GetDataGridModelColumn(_clickColumn).GetItem(_clickRow).IncludeInModel = False
            _htHasEdits(CurrentLayer) = True
            dgLUModels.Refresh()
        Catch ex As Exception
            CVError.ShowError(Me, LUDResourceLoader.LoadString("err_ModelTable_miRemoveItem_Click"), ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub

    Private Sub btnSave_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' Recorded before saving. In run-dialog mode, OnLoad reopens on LastWorkingLayer.
        Me.LandUseLayerList.LastWorkingLayer = CurrentLayer
        SaveChanges(CurrentLayer)
    End Sub

    Private Sub btnSaveExit_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Me.LandUseLayerList.LastWorkingLayer = CurrentLayer
            ' The current layer is saved first, which clears its flag, so it drops out of the list
            ' offered below.
            If SaveChanges(CurrentLayer) Then ' First save the current layer

                ' If there are any other layers, ask if we should save them.
                If EditedLayers.Count > 0 Then
                    Dim sLayerList As String = ""
                    For Each aLayer As ICVLayer In EditedLayers
                        sLayerList &= aLayer.Name & Environment.NewLine
                    Next

                    If RenmeLix.BasicUI.MessageBox.Show(Me, LUDResourceLoader.CreateString("msg_msg_SaveOtherLayers", sLayerList, Environment.NewLine),
                                        LUDResourceLoader.LoadString("msg_title_SaveOtherLayers"),
                                        MessageBoxButtons.YesNo,
                                        MessageBoxIcon.Question,
                                        MessageBoxDefaultButton.Button1,
                                        Nothing, 0, True) = Windows.Forms.DialogResult.Yes Then

                        ' EditedLayers builds a new list when the loop starts, so flags cleared by
                        ' SaveChanges do not change the set being walked. The first failed save
                        ' stops the loop and leaves the form open.
                        For Each aLayer As ICVLayer In EditedLayers
                            If Not SaveChanges(aLayer) Then
                                Return
                            End If
                        Next

                    End If
                End If

                ' If we saved successfully, close this form.

                Me.DialogResult = Windows.Forms.DialogResult.OK
                Me.Close()

            End If

        Catch ex As Exception
            CVError.ShowError(Me, LUDResourceLoader.LoadString("err_ModelTable_btnSaveExit_Click"), ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs)

        Try
            ' Prompt before destroying local data

            If EditedLayers.Count > 0 Then

                Dim sLayerList As String = ""
                For Each aLayer As ICVLayer In EditedLayers
                    sLayerList &= aLayer.Name & Environment.NewLine
                Next

                If RenmeLix.BasicUI.MessageBox.Show(Me, LUDResourceLoader.CreateString("msg_msg_Cancel", sLayerList, Environment.NewLine),
                                        LUDResourceLoader.LoadString("msg_title_Cancel"),
                                        MessageBoxButtons.YesNo,
                                        MessageBoxIcon.Question,
                                        MessageBoxDefaultButton.Button1,
                                        Nothing, 0, True) = Windows.Forms.DialogResult.Yes Then

                    Me.DialogResult = Windows.Forms.DialogResult.Cancel
                    Me.Close()
                End If
            Else
                Me.DialogResult = Windows.Forms.DialogResult.Cancel
                Me.Close()
            End If

        Catch ex As Exception
            CVError.ShowError(Me, LUDResourceLoader.LoadString("err_ModelTable_btnCancel_Click"), ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub

    Private Sub btnApplyChanges_Click(ByVal sender As Object, ByVal e As EventArgs)
        ' Actually, rerun the LUD tool (command)
        Try

            Me.LandUseLayerList.LastWorkingLayer = CurrentLayer
            If Me.SaveChanges(CurrentLayer) Then
                ' If there are any other layers, ask if we should save them.
                If EditedLayers.Count > 0 Then
                    Dim sLayerList As String = ""
                    For Each aLayer As ICVLayer In EditedLayers
                        sLayerList &= aLayer.Name & Environment.NewLine
                    Next

                    If RenmeLix.BasicUI.MessageBox.Show(Me, LUDResourceLoader.CreateString("msg_msg_SaveOtherLayers", sLayerList, Environment.NewLine),
                                        LUDResourceLoader.LoadString("msg_title_SaveOtherLayers"),
                                        MessageBoxButtons.YesNo,
                                        MessageBoxIcon.Question,
                                        MessageBoxDefaultButton.Button1,
                                        Nothing, 0, True) = Windows.Forms.DialogResult.Yes Then
                        ' Unlike Save and Exit, a failed save here does not stop the remaining
                        ' layers or the rerun below.
                        For Each aLayer As ICVLayer In EditedLayers
                            SaveChanges(aLayer)
                        Next
                    End If
                End If

                ' Close this form
                Me.Close()

                ' Show the wait cursor
                RenmeLix.BasicUI.WaitCursor.Push()

                ' Reached only when the current layer saved successfully, and only after the form
                ' has been closed.
                Dim engine As LUDEngine = New LUDEngine(FormsManager, Me.LandUseLayerList, CurrentLayer)
                engine.ProcessLandUse()

                ' This is set after ProcessLandUse returns, so an exception during processing
                ' leaves Processed unchanged and skips SaveAnalysisSettings.
                _landUseLayerList.GetLandUseLayer(CurrentLayer).Processed = True

                ' Save the landuse datatype to the analysis
                DataManager.SaveAnalysisSettings(CurrentLayer)

                ' Get rid of the wait cursor
                RenmeLix.BasicUI.WaitCursor.Pop()
            End If
        Catch ex As Exception
            RenmeLix.BasicUI.WaitCursor.Pop()
            CVError.ShowError(Me, LUDResourceLoader.LoadString("err_ModelTable_btnApplyChanges_Click"), ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Marks whichever layer is current, not necessarily the layer whose table raised the event.
    ''' </summary>
    Private Sub _DataTable_ColumnChanged(ByVal sender As Object, ByVal e As Data.DataColumnChangeEventArgs)
        _htHasEdits(CurrentLayer) = True
    End Sub

#End Region

#Region "Methods"
#Region "Create DataTable and DataGrid"

    Private Sub InitializeTable()
        '------------------------------------------------------------
        '   Purpose:    Initializes and creates a datatable as well a tablestyles
        '               for a particular layer
        '------------------------------------------------------------
        Dim aList As LUDModelPropertiesList = Nothing
        Dim _lyrCurrent As ICVLayer = Nothing
        Dim sLayerName As String = ""

        ' This is True while the combo box selection is changed by code, so the table is not
        ' rebuilt midway. With no layer offered there is no table to build.
        If _ignoreSelect OrElse CurrentLayer Is Nothing Then
            Return
        End If

        Try
            _lyrCurrent = CurrentLayer
            sLayerName = _lyrCurrent.Name
            ' Only checked models become columns.
            aList = Me.LandUseLayerList.GetLandUseLayer(_lyrCurrent).LUDModelPropList.GetChecked

            '*** DATATABLE CODE ***
            ' Check to see if the datatable does not exist for this layer
            ' Loop through mtcollection and add columns
            ' Loop through attribute fields and create rows
            ' Add datatable to hashtable for this layer
            If GetDataTable(sLayerName) Is Nothing Then
                SetDataTable(sLayerName, CreateDataTable(aList, sLayerName))
            End If

            ' Create a dataview and sort the datatable
            LUDataTable = GetDataTable(sLayerName)
            ' Sorts only the view: by Category, then by attribute name, both ascending.
            ' SaveChanges walks this same view.
            LUDataTable.DefaultView.Sort = "Category, LUAttrName ASC"

            '*** TABLESTYLE CODE ***

            ' Check to see if the datatablestyle does not exist for this layer
            ' Add the column to the datatablestyle

            ' Add datatablestyle to layer
            If GetTableStyle(sLayerName) Is Nothing Then
                SetTableStyle(sLayerName, CreateTableStyle(aList, sLayerName))
            Else
                ' A cached style gives back its model columns and the units bound the right-click reads.
                Dim cachedColumns As GridColumnStylesCollection = GetTableStyle(sLayerName).GridColumnStyles
                _htValueColumns = New Hashtable()
                For iColumn As Integer = 1 To cachedColumns.Count - 3
                    SetDataGridModelColumn(iColumn, CType(cachedColumns(iColumn), DataGridLUTableValueColumn))
                Next
                _unitsColumn = cachedColumns.Count - 2
            End If

            ' Check to see if the datagrid contains this tablestyle, if not add it.
            If Not dgLUModels.TableStyles.Contains(GetTableStyle(sLayerName)) Then
                dgLUModels.TableStyles.Add(GetTableStyle(sLayerName))
            End If

            '*** DATASOURCE ***
            dgLUModels.Tag = "DISABLED"
            ' Tag reads "DISABLED" only while the data source is being swapped.
            dgLUModels.DataSource = LUDataTable
            dgLUModels.Tag = "ENABLED"

            ' Refresh the datagrid to clear grid
            dgLUModels.Refresh()

        Catch ex As Exception
            CVError.ShowError(FormsManager.AppWindow, LUDResourceLoader.CreateString("err_ModelTable_InitializeTable", sLayerName), ex, ecv_ErrorLevel.Critical)
        End Try

    End Sub

    Private Function SaveChanges(ByVal aLayer As ICVLayer) As Boolean
        ' Purpose:  Saves changes that were made to the dataTable and rebuilds LUDModelPropertiesList
        Try
            Dim dgRow As DataRow = Nothing
            Dim dt As DataTable = Nothing
            Dim aLandUseLayer As LandUseLayer = Nothing
            Dim lumi As ICVLUDModelItem = Nothing
            Dim lumiDisplayItem As ICVLUDModelItem = Nothing
            Dim sAttributeName As String = Nothing

            ' A layer whose table was never built, because it was never shown in the grid, is
            ' skipped. Nothing is copied, Edited stays as it was, and the call still returns True.
            If Not GetDataTable(aLayer.Name) Is Nothing Then

                aLandUseLayer = LandUseLayerList.GetLandUseLayer(aLayer)
                dt = GetDataTable(aLayer.Name)

                ' Transfer data from datatable to the list of landuseRows.
                ' As you cycle through each row, you have to cycle through each column
                ' and write the values from the attributes. This gets tricky because
                ' you have to match up the column name to the modelType name.
                If Not dt Is Nothing Then
                    ' The view is sorted, but order does not matter here because each row is
                    ' matched to model items by attribute name.
                    For i As Integer = 0 To dt.DefaultView.Count - 1
                        dgRow = dt.DefaultView.Item(i).Row
                        If Not dgRow Is Nothing Then
                            ' Get the attribute name that we are dealing with here.
                            sAttributeName = Convert.ToString(dgRow(LAYERNAMECOLUMN))
                            ' The table only has columns for the checked models, so only those
                            ' are copied back; unchecked models keep their values.
                            For Each mt As LUDModelProperties In aLandUseLayer.LUDModelPropList.GetChecked

                                ' Get the modelItem from the modeltype
                                lumi = mt.GetModelItem(sAttributeName)

                                ' Get the modelItem from the table row
                                lumiDisplayItem = CType(dgRow(mt.Name), ICVLUDModelItem)

                                ' Items missing from either the model or the row are left
                                ' untouched. Only Value and IncludeInModel are copied back.
                                If Not lumi Is Nothing AndAlso Not lumiDisplayItem Is Nothing Then
                                    lumi.Value = lumiDisplayItem.Value
                                    lumi.IncludeInModel = lumiDisplayItem.IncludeInModel
                                End If

                            Next
                        End If
                    Next
                End If

                LandUseLayerList.GetLandUseLayer(aLayer).Edited = True


                ' Only Table mode writes to the analysis. From the run dialog, the changes stay in
                ' the in-memory list handed in by the caller.
                If TableMode = ecv_LUApplicationMode.Table AndAlso Not DataManager Is Nothing Then
                    Dim iCounter As Integer
                    For iCounter = 0 To DataManager.LandUseLayerList.Count - 1
                        With DataManager.LandUseLayerList
                            ' The entry is matched by layer reference, not by name, and only the
                            ' first match is replaced.
                            If .Item(iCounter).Layer Is aLayer Then
                                .Item(iCounter) = aLandUseLayer
                                Exit For
                            End If
                        End With
                    Next

                    DataManager.SaveAnalysisSettings(aLayer)
                End If

                ' Cleared only after the copy succeeds, so EditedLayers stops listing this layer.
                _htHasEdits(aLayer) = False

            End If

            Return True

        Catch ex As Exception
            CVError.ShowError(FormsManager.AppWindow, LUDResourceLoader.LoadString("err_ModelTable_SaveChanges"), ex, ecv_ErrorLevel.Critical)
            ' The error has already been shown. Callers use False to keep the form open.
            Return False
        End Try

    End Function

    Private Function AppendNumber(ByVal inString As String) As String
        Return AppendNumber(inString, 0)
    End Function

    ''' <summary>
    ''' Replaces any trailing digits with their value plus one. "Plan9" gives "Plan10", "Plan" gives
    ''' "Plan2", and "123" gives "124".
    ''' </summary>
    Private Function AppendNumber(ByVal inString As String, ByVal MaxLength As Integer) As String
        Dim Length As Integer = 0
        Dim index As Integer = 0
        Dim NumberString As String = "1"

        Try

            ' Only spaces are trimmed.
            inString = inString.Trim(" "c)
            Length = inString.Length
            index = Length

            While index >= 1
                If Not IsNumeric(inString.Substring(index - 1, 1)) Then
                    Exit While
                End If
                ' NumberString grows to cover the whole trailing run of digits.
                NumberString = inString.Substring(inString.Length - (Length - index + 1))
                index -= 1
            End While

            ' With no trailing digits NumberString is still "1", so 2 is appended.
            NumberString = (System.Numerics.BigInteger.Parse(NumberString) + 1).ToString("D")
            If MaxLength = 0 Then
                inString = inString.Substring(0, index) & NumberString
            Else
                inString = inString.Substring(0, index)
                If MaxLength > inString.Length + NumberString.Length Then
                    inString = inString & NumberString
                Else
                    ' The prefix is cut to make room for the number. A 49-character prefix with
                    ' "2" and MaxLength 50 becomes 48 characters plus "2".
                    inString = inString.Substring(0, MaxLength - NumberString.Length) & NumberString
                End If
            End If

        Catch ex As Exception
            CVError.ShowError(Me, LUDResourceLoader.CreateString("err_Setup_AppendNumber", inString), ex, ecv_ErrorLevel.Critical)
        End Try

        ' On failure, the trimmed input comes back unchanged.
        Return inString

    End Function

    Private Function GetBaseName(ByVal sName As String) As String
        '-----------------------------------------------------
        ' Purpose: Just makes sure there are at most 50 characters
        ' and that it is not an empty string.
        '-----------------------------------------------------
        sName = sName.Trim
        ' A name that is empty after trimming gets the default model name resource.
        If sName = "" Then
            sName = LUDResourceLoader.LoadString("str_DefaultModelName")
        End If

        If sName.Length > 50 Then sName = sName.Substring(0, 50)

        Return sName

    End Function

    Private Function GetUniqueName(ByVal sStartName As String, ByVal alNames As ArrayList) As String
        '-----------------------------------------------------
        ' Purpose: Generates a unique name from the startname.
        ' If it already exists, it adds "2" to it and see if
        ' that exists, and so on until it gets a unique name
        ' that is no longer than 50 characters.
        '-----------------------------------------------------
        Dim sName As String = ""

        sName = GetBaseName(sStartName)

        ' ArrayList.Contains compares strings by value and is case-sensitive.
        While alNames.Contains(sName)
            sName = AppendNumber(sName, 50)
        End While

        Return sName

    End Function

    Private Sub ListComponents(ByVal items As ICollection, ByVal cbo As ToolStripComboBox, ByVal bClear As Boolean)
        ' Purpose: Populates the given combo box with the given items
        Try
            Dim lyrAnalysis As ICVLayer = Nothing

            If bClear Then
                cbo.Items.Clear()
            End If

            For Each component As ICVAnalysisComponent In items
                If component.ComponentType = ecv_ComponentType.Layer Then
                    ' Only show data layers
                    lyrAnalysis = DirectCast(component, ICVLayer)
                    ' Both conditions are evaluated, since And does not short-circuit.
                    If lyrAnalysis.IsValid And lyrAnalysis.SourceType = ecv_DatasetType.FeatureClass Then
                        cbo.Items.Add(New ObjectComboItem(component, component.Name))
                    End If
                Else
                    ' Add all the other component types
                    cbo.Items.Add(New ObjectComboItem(component, component.Name))
                End If
            Next

            If cbo.Items.Count > 0 Then
                ' The previous flag value is restored rather than cleared, so a caller that is
                ' already suppressing selection stays suppressed.
                Dim bTemp As Boolean = _ignoreSelect
                _ignoreSelect = True

                cbo.SelectedIndex = 0

                _ignoreSelect = bTemp
            End If

        Catch ex As Exception
            CVError.ShowError(Me, LUDResourceLoader.CreateString("err_Setup_ListComponents", cbo.Name), ex, ecv_ErrorLevel.Critical)
        End Try
    End Sub
#End Region
#End Region


End Class
