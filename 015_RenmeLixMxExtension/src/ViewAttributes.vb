' Shows the attribute values of a set of selected geodatabase rows in two lists: a category tree
' of every attribute of the matching source layer, and a separate list of attributes that have
' user formulas. Assigning Records copies the rows and calls ShowRecords, which first re-reads the
' current analysis and re-subscribes to its events. When a rebuild is wanted, ShowRecords has
' ShowAttributes rebuild both lists and the attribute-to-row and attribute-to-field maps; it then
' fills each row's value, which is blank when the records disagree. Clicking an editable value
' opens the txtValue overlay, and StoreValue writes the typed text to every record in one editor
' operation. Analysis update events refresh the display, and closing the analysis clears all
' cached state.
#Region " Imports"
Imports System.Runtime.InteropServices
Imports System.Windows.forms
Imports RenmeLix.Analysis
Imports RenmeLix.Analysis.AnalysisWorkspace
Imports RenmeLix.Utility

Imports RenmeLix.BasicUI

Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Editor

#End Region
Public Class ViewAttributes
    Inherits System.Windows.Forms.UserControl
#Region " Private State - Model "
    ''' <summary>
    ''' Editor whose StartOperation/StopOperation bracket the writes in StoreValue and UserInput;
    ''' those calls use it directly, so it must be assigned before any value is committed.
    ''' </summary>
    Private _Editor As IEditor
    ''' <summary>
    ''' Rows being shown; the first row supplies the field layout, the source layer and the scenario
    ''' name. The Records setter refills this same list rather than replacing it.
    ''' </summary>
    Private _Records As New ArrayList
    ''' <summary>
    ''' Filled in field order by ShowRecords, with Nothing where a field has no attribute;
    ''' ShowAttributes then replaces it with a list in display order that holds only the listed
    ''' attributes.
    ''' </summary>
    Private _Attributes As ArrayList = ArrayList.Synchronized(New ArrayList)
    ''' <summary>
    ''' Attributes with a user formula, kept in the same order as the rows of lstUser, so an index
    ''' into one is an index into the other (UserInput and ShowRecords rely on this).
    ''' </summary>
    Private _UserAttributes As ArrayList = ArrayList.Synchronized(New ArrayList)
    ''' <summary>
    ''' Maps each listed attribute to its ListTreeChild row in lstData.
    ''' </summary>
    Private _AttributeItems As Hashtable = Hashtable.Synchronized(New Hashtable)
    ''' <summary>
    ''' Maps each listed attribute to its field index in the records, taken from its position in the
    ''' field-ordered _Attributes.
    ''' </summary>
    Private _AttributeFields As Hashtable = Hashtable.Synchronized(New Hashtable)
    ''' <summary>
    ''' Source layer matched to the first record's table; ShowValueEdit looks attributes up by name
    ''' in it.
    ''' </summary>
    Private _Layer As ICVLayer
    ''' <summary>
    ''' Attribute whose value is open in txtValue; StoreValue writes to its field.
    ''' </summary>
    Private _SelectedAttr As ICVAttribute
    ''' <summary>
    ''' Set by txtValue's TextChanged; StoreValue writes only while it is True.
    ''' </summary>
    Private _bValueChanged As Boolean
    ''' <summary>
    ''' Set from the first record's feature class in ShowRecords; emptied for tables that are not
    ''' feature classes, in which case _sShapeType keeps its previous value.
    ''' </summary>
    Private _sShapeFieldName As String
    Private _sShapeType As String
    Private _FormsMgr As ICVFormsManager
    Private _Extension As ICVApplication
    Private _Analysis As ICVAnalysis
    ''' <summary>
    ''' Image list shared by both lists. ImageIndex 0 marks user-formula rows, 1 formula rows, 2
    ''' locked rows and 4 rows with an active alert; -1 (no image) marks the only rows ShowValueEdit
    ''' will edit.
    ''' </summary>
    Private _Images As New System.Windows.Forms.ImageList
    ''' <summary>
    ''' Scroll offsets captured when the overlay is placed; the horizontal one shifts txtValue left
    ''' so it stays over the value column.
    ''' </summary>
    Private _iVScroll As Integer
    Private _iHScroll As Integer

#End Region
#Region " Private State - View "
    ''' <summary>
    ''' Category tree of all attributes; hosts txtValue as a child control.
    ''' </summary>
    Private lstData As ListTree
    Private lstUser As CVListView
    ''' <summary>
    ''' Shows the alert messages stored in a row's Tag when the mouse is over that row's icon.
    ''' </summary>
    Private Tips As System.Windows.Forms.ToolTip

#End Region
#Region " Constructors "
    ''' <summary>
    ''' Subscribes to the forms manager and the extension before building the controls. Initialize
    ''' must run after InitializeComponent because it uses the designer panels, labels and txtValue.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        _FormsMgr = CVFormsManager.Instance
        If Not _FormsMgr Is Nothing Then
            _Extension = _FormsMgr.Extension
            ' Lets us tell the forms to shutdown before the extension itself is killed
            AddHandler _FormsMgr.ExtensionClosing, AddressOf _FormsMgr_ExtensionClosing
        End If
        ' _Extension is only set when a forms manager was found, so this check also covers a
        ' missing manager.
        If Not _Extension Is Nothing Then
            AddHandler _Extension.AnalysisLoaded, AddressOf _AppMan_AnalysisLoaded
        End If


        InitializeComponent()
        Initialize()
    End Sub
#End Region
#Region " Public Properties "

    ''' <summary>
    ''' Nothing until ShowRecords or AnalysisLoaded assigns it; most routines call members on it
    ''' without checking.
    ''' </summary>
    Private ReadOnly Property Analysis() As ICVAnalysis
        Get
            Return _Analysis
        End Get
    End Property

    Public Property Editor() As IEditor
        Get
            Return _Editor
        End Get
        Set(ByVal Value As IEditor)
            _Editor = Value
        End Set
    End Property
    ''' <summary>
    ''' The getter returns the live list. The setter ignores Nothing; otherwise it copies the given
    ''' rows into _Records and rebuilds both lists.
    ''' </summary>
    Public Property Records() As ArrayList
        Get
            Return _Records
        End Get
        Set(ByVal Value As ArrayList)
            If Not Value Is Nothing Then
                _Records.Clear()
                _Records.AddRange(Value)
                ShowRecords()
            End If
        End Set
    End Property
    ''' <summary>
    ''' Fetches the singleton again after ExtensionClosing has cleared it, without re-adding the
    ''' ExtensionClosing handler.
    ''' </summary>
    Private ReadOnly Property FormsMgr() As ICVFormsManager
        Get
            If _FormsMgr Is Nothing Then
                '  Lets us tell the forms to shutdown before the extension itself is killed
                _FormsMgr = CVFormsManager.Instance
                _Extension = _FormsMgr.Extension
            End If
            Return _FormsMgr
        End Get
    End Property
#End Region
#Region " Private Routines "
    ''' <summary>
    ''' Creates the two list views, the tooltip and the image list, puts them into the designer
    ''' panels and wires all control events.
    ''' </summary>
    Private Sub Initialize()
        Me.BackColor = CVResourceLoader.GetColor("formbg")

        lstData = New ListTree
        lstData.Dock = DockStyle.Fill
        pnlAll.Controls.Add(lstData)
        pctLogo.Image = CVResourceLoader.LoadBitmap("CV-Logo-2-Tone-32.gif")

        Tips = New System.Windows.Forms.ToolTip
        ' Zero delays and a 20-second pop time make alert messages appear at once while hovering.
        Tips.InitialDelay = 0
        Tips.ShowAlways = True
        Tips.ReshowDelay = 0
        Tips.AutoPopDelay = 20000

        lstUser = New CVListView
        lstUser.Dock = DockStyle.Fill
        lstUser.Columns.Add("Property", 150, HorizontalAlignment.Left)
        lstUser.Columns.Add("Value", 200, HorizontalAlignment.Left)
        lstUser.AllowColumnReorder = False
        lstUser.LabelEdit = False
        lstUser.View = View.Details
        lstUser.FullRowSelect = True
        lstUser.HideSelection = False
        lstUser.GridLines = True
        lstUser.MultiSelect = False
        lstUser.HeaderStyle = ColumnHeaderStyle.Nonclickable
        lstUser.SmallImageList = _Images
        pnlUser.Controls.Add(lstUser)

        ' The order of these adds defines the ImageIndex values used in ShowAttributes,
        ' ShowRecords and ShowValueEdit.
        _Images.Images.Add(CVResourceLoader.LoadBitmap("Link-1-16.gif"))
        _Images.Images.Add(CVResourceLoader.LoadBitmap("DynamicAttributes-16.gif"))
        _Images.Images.Add(CVResourceLoader.LoadBitmap("Lock-1-16.gif"))
        _Images.Images.Add(CVResourceLoader.LoadBitmap("etc.gif"))
        _Images.Images.Add(CVResourceLoader.LoadBitmap("Alerts-16.gif"))
        lstData.Columns.Add("Property", 150, HorizontalAlignment.Left)
        lstData.Columns.Add("Value", 200, HorizontalAlignment.Left)
        lstData.AllowColumnReorder = False
        lstData.LabelEdit = False
        lstData.View = View.Details
        lstData.FullRowSelect = True
        lstData.HideSelection = False
        lstData.GridLines = True
        lstData.SmallImageList = _Images
        lstData.MultiSelect = False
        lstData.HeaderStyle = ColumnHeaderStyle.Nonclickable
        ' Making txtValue a child of lstData puts its coordinates in the list's client space,
        ' which SetValueEditPos depends on.
        lstData.Controls.Add(txtValue)

        lblScenario.Text = ""
        lblUserInstructions.Text = CVResourceLoader.LoadString("str_promptedattributeinstructions")
        AddHandler lstData.BeforeLabelEdit, AddressOf lstData_BeforeLabelEdit

        AddHandler lstUser.DoubleClick, AddressOf lstUser_DoubleClick
        AddHandler lstUser.Click, AddressOf lstUser_Click
        AddHandler lstData.Click, AddressOf lstData_Click
        AddHandler lstData.SelectedIndexChanged, AddressOf lstData_SelectedIndexChanged

        AddHandler txtValue.Leave, AddressOf txtValue_Leave
        AddHandler txtValue.KeyDown, AddressOf txtValue_KeyDown
        AddHandler txtValue.TextChanged, AddressOf txtValue_TextChanged

        ' Both scroll directions go to one handler, which commits and hides the overlay because it
        ' would not move with the rows.
        AddHandler lstData.VScrollChanged, AddressOf lstData_VScrollChanged
        AddHandler lstData.HScrollChanged, AddressOf lstData_VScrollChanged

        AddHandler lstData.MouseMove, AddressOf lstData_MouseMove
    End Sub
    ''' <summary>
    ''' Callers always run RemoveAnalysisHandlers first, so each handler stays attached at most
    ''' once.
    ''' </summary>
    Private Sub AddAnalysisHandlers()

        If _Analysis Is Nothing Then Exit Sub

        AddHandler _Analysis.AfterAttributeUpdates, AddressOf _AnalysisEvents_AfterAttributeUpdates
        AddHandler _Analysis.ActiveMapChanged, AddressOf _AnalysisEvents_ActiveMapChanged
        AddHandler _Analysis.AnalysisClosed, AddressOf _AppMan_AnalysisClosed
        AddHandler _Analysis.AfterUpdates, AddressOf _AnalysisEvents_AfterUpdates
    End Sub
    ''' <summary>
    ''' Must run while _Analysis still refers to the analysis the handlers were added to.
    ''' </summary>
    Private Sub RemoveAnalysisHandlers()
        If _Analysis Is Nothing Then Exit Sub
        RemoveHandler _Analysis.AfterAttributeUpdates, AddressOf _AnalysisEvents_AfterAttributeUpdates
        RemoveHandler _Analysis.ActiveMapChanged, AddressOf _AnalysisEvents_ActiveMapChanged
        RemoveHandler _Analysis.AnalysisClosed, AddressOf _AppMan_AnalysisClosed
        RemoveHandler _Analysis.AfterUpdates, AddressOf _AnalysisEvents_AfterUpdates

    End Sub
    ''' <summary>
    ''' Puts srcRow's values into the lstData rows of the attributes whose names match the field
    ''' alias names; it changes only the displayed text, not the records. Only numeric, date and
    ''' string fields are copied. It needs ShowAttributes to have built rows for those attributes,
    ''' and it returns silently when no source layer is found.
    ''' </summary>
    Public Sub Copy(ByVal srcRow As IRow)
        Dim iField As Integer = 0
        Dim Attrib As ICVAttribute = Nothing
        Dim dsp As ICVDatasetProps = Nothing
        Dim srcLayer As ICVLayer = Nothing

        dsp = New CVDatasetProps(srcRow.Table, ecv_Valid.True) 'instantiate a cvdatasetprops object that describes the source table
        'see if there's a layer on source map that corresponds to this table
        Try
            srcLayer = Analysis.Layers.GetSourceLayer(dsp)
        Catch
            Exit Sub
        End Try
        For iField = 0 To srcRow.Fields.FieldCount - 1
            Attrib = srcLayer.Attributes.Item(srcRow.Fields.get_Field(iField).AliasName)
            Select Case srcRow.Fields.get_Field(iField).Type
                Case ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeSmallInteger, ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeDate, _
                    ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeDouble, ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeInteger, _
                    ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeString, ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeSingle
                    CType(_AttributeItems.Item(Attrib), ListTreeChild).SubItems(1).Text = srcRow.get_Value(iField).ToString
            End Select
        Next
    End Sub
    Public Sub Clear()
    End Sub


    ''' <summary>
    ''' True when every row holds the same non-null value in field iField. Examples: 5, 5, 5 gives
    ''' True; 5, DBNull gives False; a null first value gives False even when all values are null;
    ''' an empty list gives True. A row that throws on read also gives False.
    ''' </summary>
    Private Function RecordsEqual(ByVal rowList As ArrayList, ByVal iField As Integer) As Boolean
        Dim vValue1 As Object = Nothing
        Dim vValue2 As Object = Nothing

        If rowList.Count = 0 Then Return True
        vValue1 = CType(rowList.Item(0), IRow).get_Value(iField)
        If Convert.IsDBNull(vValue1) Then Return False
        ' The loop also compares the first row with itself, which is harmless because it is equal.
        SyncLock rowList.SyncRoot
            For Each orecord As IRow In rowList
                Try
                    vValue2 = orecord.get_Value(iField)
                    If Convert.IsDBNull(vValue2) OrElse Not vValue2.Equals(vValue1) Then Return False
                Catch
                    Return False
                End Try
            Next
        End SyncLock
        Return True
    End Function

    ''' <summary>
    ''' Full refresh: rebuilds the attribute lists as well as the values.
    ''' </summary>
    Private Sub ShowRecords()
        ShowRecords(True)
    End Sub

    'use of bclear indicates we do not need to update the list of attributes and the lists
    'only when new features are selected do we need to update the list
    Private Sub ShowRecords(ByVal bClearList As Boolean)
        ' With bClearList False, only the values, alert icons and tooltips are refreshed in the
        ' existing rows, as UserInput does after an edit.
        If _Records Is Nothing Then Exit Sub
        Dim oItem As ListTreeChild = Nothing
        Dim iField As Integer = 0
        Dim orecord As IRow = Nothing
        Dim dsp As ICVDatasetProps = Nothing
        Dim sFieldName As String = Nothing
        Dim oExtAttrib As ICVAttribute = Nothing
        Dim litem As ListViewItem = Nothing
        Dim recordList As New ArrayList
        Dim bValidRecord As Boolean = False

        ' The analysis is read again on every call so the handlers follow whichever analysis the
        ' forms manager now holds.
        RemoveAnalysisHandlers()
        _Analysis = FormsMgr.Analysis
        AddAnalysisHandlers()

        If _Analysis Is Nothing Then Exit Sub

        ' _AttributeItems is not cleared here; ShowAttributes clears it before adding new rows.
        If bClearList Then
            _Attributes.Clear()
            _UserAttributes.Clear()
            lstData.Items.Clear()
            lstUser.Items.Clear()
        End If

        'addings attributes occasionally leaves in-memory feature selection in a temporary state
        'this leads to (sometimes) an exception being thrown when accessing field values
        'in this case, remove the record from our list
        While _Records.Count > 0 AndAlso Not bValidRecord
            ' Reading field 0 tests whether the first row is readable; unreadable leading rows are
            ' removed until a readable one is found or the list is empty. Only the first row is
            ' tested.
            orecord = CType(_Records.Item(0), IRow)
            Try
                Dim oValue As Object = orecord.get_Value(0)
                bValidRecord = True
            Catch
                _Records.RemoveAt(0)
            End Try
        End While

        If _Records.Count > 0 Then
            HideValueEdit()
            orecord = CType(_Records.Item(0), IRow)

            ' The wait cursor is shown only for more than 50 records and is reset at the end and
            ' on the early exit below.
            If _Records.Count > 50 Then
                Cursor.Current = Cursors.WaitCursor
            End If

            'see if there's a shape field in this row - we want to know the shape geometry type
            'care about this value for display
            'we do not care about the shape field _value_ (the geometry type). We care about the shape field _name_
            'this is because the attribute (CVAttribute) will query the geometry type later (for validity checking)
            If TypeOf orecord.Table Is IFeatureClass Then
                Dim fc As IFeatureClass = CType(orecord.Table, IFeatureClass)
                _sShapeFieldName = fc.ShapeFieldName
                ' The resource key is built from the geometry type's enum name, so each shape type
                ' needs its own string resource.
                _sShapeType = CVResourceLoader.LoadString("str_shape_" & fc.ShapeType.ToString)
            Else
                _sShapeFieldName = ""
            End If

            If bClearList Then
                ' One entry is added per field, Nothing included, so an attribute's position in
                ' _Attributes equals its field index until ShowAttributes reorders the list.
                dsp = New CVDatasetProps(orecord.Table, ecv_Valid.True) 'instantiate a cvdatasetprops object that describes the source table
                'see if there's a layer on source map that corresponds to this table
                Try
                    _Layer = Analysis.Layers.GetSourceLayer(dsp)
                Catch
                    Cursor.Current = Cursors.Default
                    Exit Sub
                End Try


                For iField = 0 To orecord.Fields.FieldCount - 1
                    sFieldName = orecord.Fields.get_Field(iField).Name
                    oExtAttrib = _Layer.Attributes.GetByFieldName(sFieldName)
                    _Attributes.Add(oExtAttrib)
                Next

                ShowAttributes()
            End If

            ' Iterates the display-ordered list and uses _AttributeFields to get back to the
            ' record's field index.
            SyncLock _Attributes.SyncRoot
                For Each oExtAttrib In _Attributes
                    oItem = CType(_AttributeItems(oExtAttrib), ListTreeChild)
                    iField = CType(_AttributeFields(oExtAttrib), Integer)
                    ' Geometry fields show the geometry type of the first record only, whether or
                    ' not the other records agree.
                    If orecord.Fields.get_Field(iField).Type = esriFieldType.esriFieldTypeGeometry Then
                        'we can use for a shape field the geometry type (circle,ellipse, line, rectangle, etc) or the "shape field" - geometry, text
                        oItem.SubItems(1).Text = AnalysisUI.GUIHelper.GetGeometryTypeString(CType(orecord.get_Value(iField), ESRI.ArcGIS.Geometry.IGeometry))
                    Else

                        ' A value is shown only for a single record or when all records agree;
                        ' otherwise it is blank. Boolean formula attributes are shown with the
                        ' yes/no resource strings, with null shown as blank.
                        If _Records.Count = 1 OrElse RecordsEqual(Records, iField) Then
                            If oExtAttrib.HasFormula AndAlso oExtAttrib.IsBoolean Then
                                If Convert.IsDBNull(orecord.get_Value(iField)) Then
                                    oItem.SubItems(1).Text = ""
                                ElseIf Convert.ToBoolean(orecord.get_Value(iField)) Then
                                    oItem.SubItems(1).Text = CVResourceLoader.LoadString("str_yes")
                                Else
                                    oItem.SubItems(1).Text = CVResourceLoader.LoadString("str_no")
                                End If
                            Else
                                oItem.SubItems(1).Text = orecord.get_Value(iField).ToString
                            End If
                        Else
                            oItem.SubItems(1).Text = ""
                        End If

                        ' Tag collects the messages of every active alert for this attribute,
                        ' joined by new lines, and lstData_MouseMove shows them as a tooltip.
                        ' ImageIndex 4 marks the row as alerted.
                        oItem.Tag = ""
                        For Each oAlert As ICVAlert In Analysis.Alerts.GetAlerts(oExtAttrib)
                            If oAlert.GetIsActive(_Records) Then
                                oItem.ImageIndex = 4
                                If Convert.ToString(oItem.Tag) <> "" Then
                                    oItem.Tag = Convert.ToString(oItem.Tag) & Environment.NewLine & oAlert.UserMessage
                                Else
                                    oItem.Tag = oAlert.UserMessage
                                End If
                            End If
                        Next
                    End If

                    ' The lstUser row has the same index as the attribute in _UserAttributes. When
                    ' the records disagree it shows "0" instead of a blank.
                    If _UserAttributes.Contains(oExtAttrib) Then
                        litem = lstUser.Items.Item(_UserAttributes.IndexOf(oExtAttrib))
                        If _Records.Count = 1 OrElse RecordsEqual(Records, iField) Then
                            If oExtAttrib.IsBoolean Then
                                If Convert.IsDBNull(orecord.get_Value(iField)) Then
                                    litem.SubItems(1).Text = ""
                                ElseIf Convert.ToBoolean(orecord.get_Value(iField)) Then
                                    litem.SubItems(1).Text = CVResourceLoader.LoadString("str_yes")
                                Else
                                    litem.SubItems(1).Text = CVResourceLoader.LoadString("str_no")
                                End If
                            Else
                                litem.SubItems(1).Text = orecord.get_Value(iField).ToString
                            End If
                        Else
                            litem.SubItems(1).Text = "0"
                        End If
                    End If
                Next
            End SyncLock

            Cursor.Current = Cursors.Default
        End If

    End Sub
    ''' <summary>
    ''' Rebuilds lstUser and lstData from _Attributes. lstUser gets every user-formula attribute,
    ''' and the panel holding it is hidden when there are none. lstData gets one expanded parent per
    ''' category and two passes over the attributes: formula attributes first, then the rest.
    ''' alAllAttribs keeps any attribute from being listed twice and becomes the new _Attributes.
    ''' </summary>
    Private Sub ShowAttributes()
        Dim i As Integer = 0
        Dim oitem As ListTreeChild = Nothing
        Dim oparent As ListTreeItem = Nothing
        Dim alCats As ArrayList = Nothing
        Dim alSortedCats As New ArrayList
        Dim alAllCats As New ArrayList
        Dim alAllAttribs As New ArrayList

        SyncLock _Attributes.SyncRoot
            'handle user attribs first
            lstUser.BeginUpdate()
            lstUser.Items.Clear()
            ' Only categories that are in the analysis's category list are shown, in that list's
            ' order. For example, analysis categories A, B, C and attribute categories C, A, X
            ' give the parents A then C, and the attributes in X get no row.
            alCats = New ArrayList(Analysis.Categories.CategoryNames)
            ' Fields without a matching attribute leave Nothing entries, which keep the other
            ' entries at their field positions and are skipped when listing.
            For Each oExtAttrib As ICVAttribute In _Attributes
                If Not oExtAttrib Is Nothing Then 'catch bug with featureclass
                    If Not alAllCats.Contains(oExtAttrib.Category) Then alAllCats.Add(oExtAttrib.Category)

                    If oExtAttrib.HasUserFormula Then
                        ' Appends to _UserAttributes without clearing it; ShowRecords clears it
                        ' before calling here.
                        _UserAttributes.Add(oExtAttrib)
                        With lstUser.Items.Add(oExtAttrib.Name)
                            .SubItems.Add("")
                            .ImageIndex = 0
                        End With
                    End If
                End If
            Next

            ' With no user attributes, lstData moves into pnlAllNoUser, which takes pnlParent's
            ' height; otherwise it moves back into pnlAll inside pnlParent.
            If _UserAttributes.Count = 0 Then
                'we do not want to show the user attributes. move the listview to the all tab and hide the user panel
                pnlAllNoUser.Visible = True
                pnlAllNoUser.Height = pnlParent.Height
                pnlParent.Visible = False
                pnlAll.Controls.Clear()
                pnlAllNoUser.Controls.Add(lstData)
            Else
                pnlParent.Visible = True
                pnlParent.Height = pnlAllNoUser.Height
                pnlAllNoUser.Visible = False
                pnlAllNoUser.Controls.Clear()
                pnlAll.Controls.Add(lstData)
            End If

            ' Recomputes the panel sizes for whichever panel is now visible.
            OnSizeChanged(EventArgs.Empty)

            lstUser.EndUpdate()

            'NOW HANDLE ALL ATTRIBUTES
            'sort the categories
            For Each category As String In alCats
                If alAllCats.Contains(category) Then
                    alSortedCats.Add(category)
                End If
            Next
            _AttributeItems.Clear()
            lstData.BeginUpdate()
            lstData.Items.Clear()
            For Each sCat As String In alSortedCats
                ' i counts every entry in _Attributes, Nothing entries included, so it equals the
                ' field index stored in _AttributeFields.
                i = 0
                oparent = New ListTreeItem
                oparent.Text = sCat
                lstData.Items.Add(oparent)
                For Each attr As ICVAttribute In _Attributes
                    If attr IsNot Nothing AndAlso attr.Category = sCat AndAlso attr.HasFormula AndAlso Not alAllAttribs.Contains(attr) Then
                        oitem = New ListTreeChild
                        oitem.Text = attr.Name
                        oitem.SubItems.Add("")
                        oitem.ImageIndex = 1
                        oparent.Children.Add(oitem)
                        _AttributeItems(attr) = oitem
                        _AttributeFields(attr) = i
                        alAllAttribs.Add(attr)
                    End If
                    i = i + 1
                Next
                i = 0
                For Each attr As ICVAttribute In _Attributes
                    If attr IsNot Nothing AndAlso attr.Category = sCat AndAlso Not alAllAttribs.Contains(attr) Then
                        oitem = New ListTreeChild
                        oitem.Text = attr.Name
                        oitem.SubItems.Add("")
                        ' String, blob, geometry, non-editable and scenario fields get the lock
                        ' icon (2). Any other non-formula attribute keeps ImageIndex -1, which is
                        ' what allows ShowValueEdit to open it.
                        If attr.FieldProps.DataType = ecv_FieldType.String OrElse attr.FieldProps.DataType = ecv_FieldType.Blob OrElse attr.FieldProps.DataType = ecv_FieldType.Geometry OrElse Not attr.FieldProps.Editable OrElse attr.FieldName.ToLower = AnalysisWorkspace.ScenarioFieldName.ToLower Then
                            oitem.ImageIndex = 2
                        End If
                        oparent.Children.Add(oitem)
                        _AttributeItems(attr) = oitem
                        _AttributeFields(attr) = i
                        alAllAttribs.Add(attr)
                    End If
                    i = i + 1
                Next
                oparent.Expanded = True
            Next
            lstData.EndUpdate()
        End SyncLock
        ' From here on _Attributes is in display order and holds no Nothing entries.
        _Attributes = alAllAttribs
    End Sub

    ''' <summary>
    ''' Commits txtValue to the selected attribute's field in every record, then calls Store on
    ''' each. All writes run in one editor operation named "Attribute Changes". A failure on one
    ''' record is ignored so the others are still written, while a failure of the operation itself
    ''' aborts it and shows a message.
    ''' </summary>
    Private Sub StoreValue()
        Dim orecord As IRow = Nothing
        Dim iField As Integer = 0

        If _bValueChanged AndAlso Not _SelectedAttr Is Nothing Then
            ' Clearing the flag before the work makes a nested call, such as one raised while the
            ' error message is showing, return without writing.
            _bValueChanged = False
            Try
                ' The displayed text is updated before the records are written.
                CType(_AttributeItems(_SelectedAttr), ListTreeChild).SubItems(1).Text = txtValue.Text
                iField = CType(_AttributeFields(_SelectedAttr), Integer)
                _Editor.StartOperation()
                SyncLock _Records.SyncRoot
                    For Each orecord In _Records
                        Try
                            orecord.set_Value(iField, txtValue.Text)
                            orecord.Store()
                        Catch
                        End Try
                    Next
                End SyncLock
                _Editor.StopOperation("Attribute Changes")


            Catch ex As Exception
                BasicUI.MessageBox.Show(Me, "Error applying changes.  Operation aborted.", "Error Applying Changes", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, ex.Message & Environment.NewLine & ex.StackTrace, 400)
                _Editor.AbortOperation()
            End Try

        End If
        _bValueChanged = False
    End Sub
    ''' <summary>
    ''' Opens the overlay only for child rows with no image, that is editable plain attributes
    ''' without an active alert; any other row clears the selection and hides the overlay. The
    ''' attribute is found by the row's displayed name in _Layer.
    ''' </summary>
    Private Sub ShowValueEdit(ByVal item As ListViewItem)
        If _Records.Count = 0 Then Exit Sub
        If TypeOf (item) Is ListTreeChild AndAlso item.ImageIndex = -1 Then
            Dim citem As ListTreeChild = CType(item, ListTreeChild)
            _SelectedAttr = _Layer.Attributes(citem.Text)
            SetValueEditPos()
            txtValue.Text = item.SubItems(1).Text
            txtValue.Visible = True
            txtValue.Select()
            txtValue.SelectionStart = 0
            txtValue.SelectionLength = txtValue.Text.Length
            ' Setting txtValue.Text above raised TextChanged, so the flag is reset to keep an
            ' unedited value from being written.
            _bValueChanged = False
        Else
            _SelectedAttr = Nothing
            HideValueEdit()
        End If

    End Sub
    Private Sub HideValueEdit()
        txtValue.Visible = False
    End Sub
    ''' <summary>
    ''' Places txtValue over the value column of the selected row: left edge at the first column's
    ''' width minus the horizontal scroll, top at the row's Y, with the second column's width and a
    ''' fixed height of 16.
    ''' </summary>
    Private Sub SetValueEditPos()
        Dim rItem As New Rectangle
        If Not _SelectedAttr Is Nothing Then
            rItem = CType(_AttributeItems(_SelectedAttr), ListTreeChild).GetBounds(ItemBoundsPortion.ItemOnly)
            _iVScroll = lstData.GetVScrollPos
            _iHScroll = lstData.GetHScrollPos
            txtValue.Left = lstData.Columns(0).Width - _iHScroll
            txtValue.Top = rItem.Y
            txtValue.Width = lstData.Columns(1).Width
            txtValue.Height = 16
        End If
    End Sub

    ''' <summary>
    ''' Runs the user-formula edit for the lstUser row at iAttr on all records, using the scenario
    ''' named in the first record's scenario field. The edit runs in an editor operation that is
    ''' aborted on failure. The error is wrapped in a CVApplicationException, which is thrown and
    ''' caught at once so CVError can show it. The values are then refreshed without rebuilding the
    ''' lists.
    ''' </summary>
    Private Sub UserInput(ByVal iAttr As Integer)
        Dim value As String = Nothing
        Dim orecord As IRow = Nothing
        Dim scenario As ICVScenario = Nothing
        Dim oExtAttrib As ICVAttribute = Nothing

        If _Records.Count = 0 Then Exit Sub
        oExtAttrib = CType(_UserAttributes(iAttr), ICVAttribute)
        orecord = CType(_Records.Item(0), IRow)
        value = Convert.ToString(orecord.get_Value(orecord.Fields.FindField(AnalysisWorkspace.ScenarioFieldName)))
        scenario = Analysis.Scenarios.Item(value)

        Try
            _Editor.StartOperation()
            Analysis.UserAttributeEdit(scenario, oExtAttrib, _Records)
            _Editor.StopOperation("Attribute Changes")
        Catch ex As Exception
            _Editor.AbortOperation()
            Try
                Throw New CVApplicationException("Cannot complete attribute edit: " & oExtAttrib.ToString, ex, ecv_ErrorLevel.Critical)
            Catch oerr As CVException
                CVError.ShowError(Me, oerr)
            End Try
        End Try
        ShowRecords(False)
    End Sub
#End Region
#Region " Event Handlers - Application Events "
    ''' <summary>
    ''' e.Item is used as an index into _Attributes. Editing is cancelled for formula attributes,
    ''' when the analysis is not editing, for non-editable fields, for the SCENARIO field and for
    ''' geometry, blob and string fields.
    ''' </summary>
    Private Sub lstData_BeforeLabelEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.LabelEditEventArgs)
        Dim oExtAttrib As ICVAttribute = Nothing
        oExtAttrib = CType(_Attributes(e.Item), ICVAttribute)
        If oExtAttrib.HasFormula OrElse Not _Analysis.IsEditing OrElse _
            Not oExtAttrib.FieldProps.Editable OrElse oExtAttrib.FieldName = "SCENARIO" Then
            e.CancelEdit = True
        End If
        If oExtAttrib.FieldProps.DataType = ecv_FieldType.Geometry OrElse oExtAttrib.FieldProps.DataType = ecv_FieldType.Blob OrElse oExtAttrib.FieldProps.DataType = ecv_FieldType.String Then
            e.CancelEdit = True
        End If
    End Sub

    ''' <summary>
    ''' The pnlParent check skips calls made before the designer panels exist. The visible panel
    ''' fills the space below the instructions label or the logo, and the logo stays at the right
    ''' edge.
    ''' </summary>
    Protected Overloads Overrides Sub OnSizeChanged(ByVal e As EventArgs)
        If Not pnlParent Is Nothing Then
            If pnlParent.Visible Then
                pnlParent.Height = Height - lblUserInstructions.Bottom
                pnlParent.Width = ClientSize.Width
            ElseIf pnlAllNoUser.Visible Then
                pnlAllNoUser.Height = Height - pctLogo.Bottom - 2
                pnlAllNoUser.Width = ClientSize.Width
            End If
            pctLogo.Left = ClientSize.Width - pctLogo.Width
        End If
    End Sub
    ''' <summary>
    ''' Double-clicking a user-formula row runs its edit.
    ''' </summary>
    Private Sub lstUser_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs)

        If lstUser.SelectedItems.Count > 0 Then

            Dim iitem As Integer = 0
            iitem = lstUser.SelectedIndices(0)
            UserInput(iitem)
        End If

    End Sub
    ''' <summary>
    ''' A single click runs the edit only when it lands on the row's icon.
    ''' </summary>
    Private Sub lstUser_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim litem As ListViewItem = Nothing
        Dim rIcon As New Rectangle
        Dim ptMouse As System.Drawing.Point
        If lstUser.SelectedItems.Count = 0 Then Exit Sub
        ptMouse = MousePosition
        ptMouse = lstUser.PointToClient(ptMouse)
        litem = lstUser.GetItemAt(ptMouse.X, ptMouse.Y)
        rIcon = litem.GetBounds(ItemBoundsPortion.Icon)
        If rIcon.Contains(ptMouse) Then UserInput(litem.Index)
    End Sub
    ''' <summary>
    ''' A click within the value column of a row (x at or past the first column's width) opens the
    ''' overlay. A click on no row hides it without committing.
    ''' </summary>
    Private Sub lstData_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim ptMouse As New System.Drawing.Point
        Dim litem As ListViewItem = Nothing
        Dim rText As New Rectangle

        ptMouse = MousePosition
        ptMouse = lstData.PointToClient(ptMouse)
        litem = lstData.GetItemAt(ptMouse.X, ptMouse.Y)
        If Not litem Is Nothing Then
            rText = litem.GetBounds(ItemBoundsPortion.ItemOnly)
            rText.X = lstData.Columns(0).Width
            If rText.Contains(ptMouse) Then
                ShowValueEdit(litem)
            End If
        Else
            HideValueEdit()
        End If
    End Sub
    ''' <summary>
    ''' Changing the selection commits any pending edit before the overlay is hidden.
    ''' </summary>
    Private Sub lstData_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        StoreValue()
        HideValueEdit()
    End Sub
    Private Sub txtValue_Leave(ByVal sender As Object, ByVal e As System.EventArgs)
        StoreValue()
        HideValueEdit()
    End Sub
    ''' <summary>
    ''' Enter commits. Escape clears the changed flag so the text is dropped, and the next
    ''' ShowValueEdit reloads the value.
    ''' </summary>
    Private Sub txtValue_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If e.KeyCode = Keys.Enter Or e.KeyCode = Keys.Return Then
            StoreValue()
            HideValueEdit()
        ElseIf e.KeyCode = Keys.Escape Then
            _bValueChanged = False
            HideValueEdit()
        End If
    End Sub
    Private Sub txtValue_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        _bValueChanged = True
    End Sub
    ''' <summary>
    ''' Scrolling commits and hides, since the overlay does not move with the rows.
    ''' </summary>
    Private Sub lstData_VScrollChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        StoreValue()
        HideValueEdit()
    End Sub
#End Region
#Region " Event Handlers - Analysis Events "
    ''' <summary>
    ''' The label shows the name of the map that is now active.
    ''' </summary>
    Private Sub _AnalysisEvents_ActiveMapChanged(ByVal sCurrentMapName As String, ByVal sLastMapName As String)
        lblScenario.Text = sCurrentMapName
    End Sub
    ''' <summary>
    ''' Drops the references so that FormsMgr fetches the singleton again the next time it is read.
    ''' </summary>
    Private Sub _FormsMgr_ExtensionClosing()
        _Extension = Nothing
        _FormsMgr = Nothing
    End Sub
    ''' <summary>
    ''' Clears every cached attribute, map and row and detaches from the closed analysis, so nothing
    ''' refers to it afterwards.
    ''' </summary>
    Private Sub _AppMan_AnalysisClosed(ByVal sender As Object)
        _Attributes.Clear()
        _UserAttributes.Clear()
        _AttributeFields.Clear()
        _AttributeItems.Clear()

        _Layer = Nothing
        _SelectedAttr = Nothing

        lstData.Items.Clear()
        lstUser.Items.Clear()

        RemoveAnalysisHandlers()
        _Analysis = Nothing
    End Sub
    ''' <summary>
    ''' Moves the event handlers from any earlier analysis to the new one before showing its active
    ''' map name.
    ''' </summary>
    Private Sub _AppMan_AnalysisLoaded(ByVal sender As Object, ByVal e As AnalysisEventArgs)
        RemoveAnalysisHandlers()
        _Analysis = e.Analysis
        AddAnalysisHandlers()
        lblScenario.Text = e.Analysis.ActiveMapName
    End Sub
    ''' <summary>
    ''' Both update events do a full rebuild, so attribute and alert changes appear at once.
    ''' </summary>
    Private Sub _AnalysisEvents_AfterAttributeUpdates(ByVal scenario As ICVScenario)
        ShowRecords()
    End Sub
    Private Sub _AnalysisEvents_AfterUpdates(ByVal scenario As ICVScenario)
        ShowRecords()
    End Sub


#End Region

    ''' <summary>
    ''' Shows a row's Tag (its alert messages) as a tooltip while the mouse is over that row's icon.
    ''' The text is set only when it differs from the current tooltip, and the tooltip is switched
    ''' off and cleared once the mouse leaves such an icon.
    ''' </summary>
    Private Sub lstData_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim lItem As System.Windows.Forms.ListViewItem = Nothing
        Dim rIcon As New Rectangle
        lItem = lstData.GetItemAt(e.X, e.Y)
        If Not lItem Is Nothing Then
            rIcon = lItem.GetBounds(ItemBoundsPortion.Icon)
            If rIcon.Contains(e.X, e.Y) AndAlso Not lItem.Tag Is Nothing AndAlso Convert.ToString(lItem.Tag) <> "" Then
                If Tips.GetToolTip(lstData) <> Convert.ToString(lItem.Tag) Then
                    Tips.SetToolTip(lstData, Convert.ToString(lItem.Tag))
                End If
                If Not Tips.Active Then
                    Tips.Active = True
                End If
                Exit Sub
            End If
        End If
        If Tips.Active Then
            Tips.Active = False
            Tips.SetToolTip(lstData, "")
        End If
    End Sub
End Class
