' Hosts a details-mode list view that shows a collection of domain objects as rows, one column per
' configured field, and keeps optional editor controls positioned over the selected row. The Data
' setter copies the collection, and RefreshFromData rebuilds the rows through a per-type Set
' function that reads _ColumnFields and, for value columns, the current Scenario. UpdateDataItem,
' AddDataItem and RemoveDataItem patch single rows afterwards. Filters move rows into
' _RemovedItems and MyClearFilter puts them back. SelectItem copies cell text into the column
' controls and writes it back when the selection moves on, while mouse, scroll and header events
' reposition the controls. DataType and the column fields must be set before Data or Scenario,
' because those setters build the rows immediately.
Imports System.Windows.Forms
Friend Class CVGridControl
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' The hosted list view. Every row, column and column control lives inside it, and the handlers
    ''' at the end of the class react to its events.
    ''' </summary>
    Private WithEvents _List As CVListView
    ''' <summary>
    ''' Small-icon list for the rows. Image positions are fixed by the order of the Add calls in the
    ''' constructor, and _ImageIndices refers to them by number.
    ''' </summary>
    Private WithEvents _Images As ImageList
    Private _AllowItemDrag As Boolean = True
    Private _DataSource As Object = Nothing
    ''' <summary>
    ''' Drag state. _DragItem is recorded on mouse down over a row, but _Dragging turns on only when
    ''' StartDrag accepts it during a later move with the left button held. A move with the button
    ''' released ends the drag.
    ''' </summary>
    Private _Dragging As Boolean = False
    Private _DragItem As ListViewItem = Nothing
    Private _DataSourceType As CVGridControlDataSourceType = CVGridControlDataSourceType.Recordset
    ''' <summary>
    ''' One slot per column index 0 to 29, indexed by column index and not by display position. A
    ''' slot left as Nothing means that column has no editor control.
    ''' </summary>
    Private _Controls(29) As Control
    ''' <summary>
    ''' Parallel to _Controls. It decides how a control's state is turned into cell text and back in
    ''' GetControlValue and SetControlValue.
    ''' </summary>
    Private _ControlTypes(29) As CVGridControlType
    ''' <summary>
    ''' The row whose values are currently loaded into the column controls. It can lag behind the
    ''' list's own selection until SelectItem runs for the new row.
    ''' </summary>
    Private _SelectedItem As ListViewItem = Nothing
    ''' <summary>
    ''' Rows hidden by the filter methods, kept so MyClearFilter can add them back. Every access in
    ''' this class locks its SyncRoot.
    ''' </summary>
    Private _RemovedItems As ArrayList = ArrayList.Synchronized(New ArrayList)
    ''' <summary>
    ''' Set by MouseDown and cleared at the end of every MouseMove. Because of this, the first move
    ''' after a press never starts a drag; only a later move with the button still held can.
    ''' </summary>
    Private _bMouseDown As Boolean = False
    Private _DataType As CVGridControlDataType = CVGridControlDataType.Element
    ''' <summary>
    ''' Synchronized copy of the collection last assigned to Data. The Refresh helpers enumerate it,
    ''' and the Remove helpers delete from it, under its SyncRoot.
    ''' </summary>
    Private _Data As ArrayList = Nothing
    ''' <summary>
    ''' Field shown in each column index. Every Set function walks all 30 entries, so each built row
    ''' always gets item text plus 29 subitems, however many columns the list actually has.
    ''' </summary>
    Private _ColumnFields(29) As CVGridControlField
    ''' <summary>
    ''' Read only by SetAssumption, and only the Fixed field has any effect there: it drives each
    ''' row's check box from the assumption's fixed state.
    ''' </summary>
    Private _CheckField As CVGridControlField = CVGridControlField.None
    ''' <summary>
    ''' Index of the row under the last mouse press, or -1 when the press hit empty space. The
    ''' SelectedIndexChanged handler uses it to decide which index ItemSelect reports.
    ''' </summary>
    Private _iClicked As Integer
    ''' <summary>
    ''' Scenario whose values fill the Value column for assumptions and indicators.
    ''' </summary>
    Private _Scenario As ICVScenario
    Private _bmpUp As Bitmap = ResourceLoader.LoadBitmap("sortup.bmp")
    Private _bmpDown As Bitmap = ResourceLoader.LoadBitmap("sortdown.bmp")
    ''' <summary>
    ''' Column most recently passed to SortItems; -1 until the first sort.
    ''' </summary>
    Private _iSortColumn As Integer = -1
    ''' <summary>
    ''' Scenarios shown as columns in assumption-table mode. Column order and cell order in
    ''' SetAssumptionTable both follow this list's order.
    ''' </summary>
    Private _Scenarios As ArrayList
    Private _ControlOrientation As CVGridControlOrientation
    ''' <summary>
    ''' The single comparer the list uses. SortItems installs it and changes its column and
    ''' direction; MoveItemUp and MoveItemDown detach it so a manual order is not resorted.
    ''' </summary>
    Private _Sorter As New ListItemSorter(0, True)
    ''' <summary>
    ''' Maps a data type to its position in _Images. Attributes and layers add 1 for their dynamic
    ''' form, so they depend on the dynamic icon being added directly after the plain one.
    ''' </summary>
    Private _ImageIndices As New System.Collections.Specialized.ListDictionary

    ''' <summary>
    ''' Builds the image list and the hosted list view in code, then adds the list to this control.
    ''' The list starts in details view with full-row selection, grid lines and reorderable headers.
    ''' </summary>
    Sub New()
        MyBase.New()
        ' A single empty row is created here and added to the list further down. It stays until
        ' RefreshFromData or RemoveAllItems clears the items.
        Dim ITEM As New ListViewItem(New ListViewItem.ListViewSubItem() {New ListViewItem.ListViewSubItem(Nothing, "", System.Drawing.SystemColors.WindowText, System.Drawing.SystemColors.Window, New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte)))}, -1)
        _Images = New ImageList

        _List = New CVListView

        Me.Name = "CVGridControl"
        Me.Size = New System.Drawing.Size(312, 264)

        _Images.ColorDepth = System.Windows.Forms.ColorDepth.Depth32Bit
        _Images.ImageSize = New System.Drawing.Size(16, 16)
        _Images.TransparentColor = System.Drawing.Color.Transparent
        ' The order of these Add calls fixes the image indices 0 to 9 used below. Inserting an
        ' image anywhere but the end would shift every mapping in _ImageIndices.
        _Images.Images.Add(ResourceLoader.LoadBitmap("Lock-1-16.gif"))
        _Images.Images.Add(ResourceLoader.LoadBitmap("Alerts-16.gif"))
        _Images.Images.Add(ResourceLoader.LoadBitmap("Assumptions-16.gif"))
        _Images.Images.Add(ResourceLoader.LoadBitmap("Attributes-16.gif"))
        _Images.Images.Add(ResourceLoader.LoadBitmap("DynamicAttributes-16.gif"))
        _Images.Images.Add(ResourceLoader.LoadBitmap("Charts-16.gif"))
        _Images.Images.Add(ResourceLoader.LoadBitmap("Data-16.gif"))
        _Images.Images.Add(ResourceLoader.LoadBitmap("DynamicLayer-16.gif"))
        _Images.Images.Add(ResourceLoader.LoadBitmap("Indicators-16.gif"))
        _Images.Images.Add(ResourceLoader.LoadBitmap("Scenarios-16.gif"))

        ' Element and Category have no entry here, and their Set functions never assign an image.
        ' For attributes and layers, adding 1 gives 4 and 7, the dynamic icons loaded right after
        ' the plain ones.
        _ImageIndices.Item(CVGridControlDataType.Alert) = 1
        _ImageIndices.Item(CVGridControlDataType.Assumption) = 2
        _ImageIndices.Item(CVGridControlDataType.Attribute) = 3
        _ImageIndices.Item(CVGridControlDataType.Chart) = 5
        _ImageIndices.Item(CVGridControlDataType.Layer) = 6
        _ImageIndices.Item(CVGridControlDataType.Indicator) = 8
        _ImageIndices.Item(CVGridControlDataType.Scenario) = 9

        _List.AllowColumnReorder = True
        _List.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        _List.FullRowSelect = True
        _List.GridLines = True
        _List.HideSelection = False
        _List.Items.AddRange(New System.Windows.Forms.ListViewItem() {ITEM})
        _List.Name = "_List"
        _List.Size = New System.Drawing.Size(215, 200)
        ' In details view the list draws icons from SmallImageList, so this is the list whose
        ' indices the Set functions assign.
        _List.SmallImageList = _Images
        _List.TabIndex = 0
        _List.View = System.Windows.Forms.View.Details
        Me.Controls.Add(_List)

    End Sub

    ''' <summary>
    ''' Drops the references to the data and scenarios; those objects are not disposed here.
    ''' </summary>
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        _Data = Nothing
        _Scenarios = Nothing
        _Scenario = Nothing
        MyBase.Dispose(disposing)
        ' The image list and the two sort bitmaps are disposed only on an explicit dispose and not
        ' when called from a finalizer.
        If disposing Then
            If Not _Images Is Nothing Then _Images.Dispose()
            If Not _bmpUp Is Nothing Then _bmpUp.Dispose()
            If Not _bmpDown Is Nothing Then _bmpDown.Dispose()
        End If
    End Sub

#Region "Properties"

    ''' <summary>
    ''' Determine how the grid will layout, either rows or columns
    ''' </summary>
    Public Property ControlOrientation() As CVGridControlOrientation
        Get
            Return _ControlOrientation
        End Get
        Set(ByVal Value As CVGridControlOrientation)
            ' Only the Row orientation positions controls in DisplayControls. Changing this value
            ' moves nothing until DisplayControls next runs.
            _ControlOrientation = Value
        End Set
    End Property

    Public Property Scenarios() As ArrayList
        Get
            Return _Scenarios
        End Get
        Set(ByVal Value As ArrayList)
            ' Copies the given list, so later changes the caller makes to it do not alter the
            ' columns. It then rebuilds the columns at once, which removes any columns set up
            ' through ColumnField. Existing rows keep their old cells until the next refresh.
            _Scenarios = ArrayList.Synchronized(New ArrayList(Value))
            CreateAssumptionTableColumns()
        End Set
    End Property

    Public Property Scenario() As ICVScenario
        Get
            Return _Scenario
        End Get
        Set(ByVal Value As ICVScenario)
            ' Uses reference comparison, so assigning the same scenario object again skips the
            ' rebuild. Any other object, even one that is equal, rebuilds every row.
            If _Scenario Is Value Then Exit Property
            _Scenario = Value
            RefreshFromData()
        End Set
    End Property

    Default Public Property ColumnWidth(ByVal iColumn As Integer) As Integer
        Get
            ' ColumnWidth is the default property, so grid(2) = 80 sets the width of column 2.
            Return _List.GetColumnWidth(iColumn)
        End Get
        Set(ByVal Value As Integer)
            _List.SetColumnWidth(iColumn, Value)
        End Set
    End Property

    Public Property ColumnPosition(ByVal iColumn As Integer) As Integer
        Get
            ' The order list is read as display position mapped to column index. For example, with
            ' order [2,0,1], column 0 sits at position 1. A column that is not found gives -1.
            Dim collColumnOrder As ArrayList = _List.GetColumnOrder()

            For i As Integer = 0 To collColumnOrder.Count - 1
                If CType(collColumnOrder.Item(i), Integer) = iColumn Then
                    Return i
                End If
            Next i

            Return -1
        End Get
        Set(ByVal Value As Integer)
            SetColumnPosition(iColumn, Value)
        End Set
    End Property

    Public Property SelectedItemText(ByVal iSubItem As Integer) As String
        Get
            ' The getter reads the list's current selection, while the setter writes to
            ' _SelectedItem, the row last passed through SelectItem. The two can name different
            ' rows.
            If Not SelectedItem Is Nothing Then
                Return SelectedItem.SubItems(iSubItem).Text
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal Value As String)
            If _SelectedItem Is Nothing Then Exit Property
            _SelectedItem.SubItems(iSubItem).Text = Value
        End Set
    End Property

    Public Property SelectedItem() As System.Windows.Forms.ListViewItem
        Get
            If _List.SelectedItems.Count > 0 Then
                Return _List.SelectedItems(0)
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal Value As System.Windows.Forms.ListViewItem)
            ' Clears the current selection first so that only Value ends up selected. The list's
            ' selection event then raises ItemSelect.
            _List.SelectedItems.Clear()
            Value.Selected = True
        End Set
    End Property

    Public Property SelectedItemIndex() As Integer
        Get
            If _List.SelectedItems.Count > 0 Then
                Return _List.SelectedItems(0).Index
            Else
                Return -1
            End If
        End Get
        Set(ByVal Value As Integer)
            ' For -1, the column controls are hidden through SelectItem and ItemSelect(-1) is
            ' raised directly. For any other index, the row is selected and the list's
            ' SelectedIndexChanged handler raises ItemSelect.
            _List.SelectedItems.Clear()
            If Value = -1 Then
                SelectItem(Nothing)
                RaiseEvent ItemSelect(-1)
            Else
                _List.Items(Value).Selected = True
            End If
        End Set
    End Property

    Public Property AllowColumnReorder() As Boolean
        Get
            Return _List.AllowColumnReorder
        End Get
        Set(ByVal Value As Boolean)
            _List.AllowColumnReorder = Value
        End Set
    End Property

    Public Property AllowItemDrag() As Boolean
        Get
            Return _AllowItemDrag
        End Get
        Set(ByVal Value As Boolean)
            _AllowItemDrag = Value
        End Set
    End Property

    Public Property AllowItemEdit() As Boolean
        Get
            Return _List.LabelEdit
        End Get
        Set(ByVal Value As Boolean)
            _List.LabelEdit = Value
        End Set
    End Property

    Public Property CheckBoxes() As Boolean
        Get
            Return _List.CheckBoxes
        End Get
        Set(ByVal Value As Boolean)
            _List.CheckBoxes = Value
        End Set
    End Property

    Public ReadOnly Property ListView() As ListView
        Get
            Return _List
        End Get
    End Property

    Public Property ColumnControl(ByVal iColumn As Integer) As Control
        Get
            Return _Controls(iColumn)
        End Get
        Set(ByVal Ctl As Control)
            ' Replaces any control already held for this column. The new control starts hidden and
            ' appears only when DisplayControls places it over a row. A control taller than the
            ' current image height raises that height, for example to 16 by 21 for a 21-pixel
            ' combo box, so rows can fit it.
            If Not _Controls(iColumn) Is Nothing Then
                _List.Controls.Remove(_Controls(iColumn))
            End If
            _Controls(iColumn) = Ctl
            Ctl.Visible = False
            _List.Controls.Add(Ctl)
            If Ctl.Height > _Images.ImageSize.Height Then
                _Images.ImageSize = New Size(16, Ctl.Height)
            End If
        End Set
    End Property

    Public Property ColumnControlType(ByVal iColumn As Integer) As CVGridControlType
        Get
            Return _ControlTypes(iColumn)
        End Get
        Set(ByVal Value As CVGridControlType)
            _ControlTypes(iColumn) = Value
        End Set
    End Property

    Public WriteOnly Property Data() As System.Collections.ICollection
        Set(ByVal colData As System.Collections.ICollection)
            ' Takes a synchronized copy and rebuilds every row at once. Later changes to the
            ' source collection do not appear until Data is assigned again.
            _Data = ArrayList.Synchronized(New ArrayList(colData))
            RefreshFromData()
        End Set
    End Property

    Public Property DataType() As CVGridControlDataType
        Get
            Return _DataType
        End Get
        Set(ByVal Value As CVGridControlDataType)
            ' Does not rebuild the rows. Set it before Data so the rows are built with the
            ' matching Set function.
            _DataType = Value
        End Set
    End Property

    Public Property ColumnField(ByVal iColumn As Integer) As CVGridControlField
        Get
            Return _ColumnFields(iColumn)
        End Get
        Set(ByVal Value As CVGridControlField)
            ' SetColumnField also adds blank columns up to iColumn and replaces the header text
            ' and width.
            SetColumnField(iColumn, Value)
        End Set
    End Property

    Public Property CheckField() As CVGridControlField
        Get
            Return _CheckField
        End Get
        Set(ByVal Value As CVGridControlField)
            ' Does not refresh the rows. The check boxes follow the new value only when rows are
            ' rebuilt.
            _CheckField = Value
        End Set
    End Property

    Public Property ItemTextColor(ByVal iIndex As Integer) As System.Drawing.Color
        Get
            Return _List.Items.Item(iIndex).ForeColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            _List.Items.Item(iIndex).ForeColor = Value
        End Set
    End Property

    Public Property ItemTextColor(ByVal sItem As String) As System.Drawing.Color
        Get
            ' Getter returns the colour of the first row whose text matches, or Black when none
            ' matches. The setter below recolours every matching row.
            Dim i As System.Windows.Forms.ListViewItem

            For Each i In _List.Items
                If i.Text = sItem Then
                    Return i.ForeColor
                End If
            Next i
            Return Color.Black
        End Get
        Set(ByVal Value As System.Drawing.Color)
            Dim i As System.Windows.Forms.ListViewItem

            For Each i In _List.Items
                If i.Text = sItem Then
                    i.ForeColor = Value
                End If
            Next i
        End Set
    End Property

    Public Property ItemBackColor(ByVal iIndex As Integer) As System.Drawing.Color
        Get
            Return _List.Items.Item(iIndex).BackColor
        End Get
        Set(ByVal Value As System.Drawing.Color)
            _List.Items.Item(iIndex).BackColor = Value
        End Set
    End Property

    Public Property ItemBackColor(ByVal sItem As String) As System.Drawing.Color
        Get
            ' Getter returns the background of the first row whose text matches. When no row
            ' matches it returns Black, not the list's background colour.
            Dim i As System.Windows.Forms.ListViewItem

            For Each i In _List.Items
                If i.Text = sItem Then
                    Return i.BackColor
                End If
            Next i
            Return Color.Black
        End Get
        Set(ByVal Value As System.Drawing.Color)
            Dim i As System.Windows.Forms.ListViewItem

            For Each i In _List.Items
                If i.Text = sItem Then
                    i.BackColor = Value
                End If
            Next i
        End Set
    End Property

    ''' <summary>
    ''' Column0 to Column15 expose the first 16 column fields as plain properties. Columns 16 to 29
    ''' can only be reached through ColumnField.
    ''' </summary>
    Public Property Column0() As CVGridControlField
        Get
            Return _ColumnFields(0)
        End Get
        Set(ByVal Value As CVGridControlField)
            SetColumnField(0, Value)
        End Set
    End Property

    Public Property Column1() As CVGridControlField
        Get
            Return _ColumnFields(1)
        End Get
        Set(ByVal Value As CVGridControlField)
            SetColumnField(1, Value)
        End Set
    End Property

    Public Property Column2() As CVGridControlField
        Get
            Return _ColumnFields(2)
        End Get
        Set(ByVal Value As CVGridControlField)
            SetColumnField(2, Value)
        End Set
    End Property

    Public Property Column3() As CVGridControlField
        Get
            Return _ColumnFields(3)
        End Get
        Set(ByVal Value As CVGridControlField)
            SetColumnField(3, Value)
        End Set
    End Property

    Public Property Column4() As CVGridControlField
        Get
            Return _ColumnFields(4)
        End Get
        Set(ByVal Value As CVGridControlField)
            SetColumnField(4, Value)
        End Set
    End Property

    Public Property Column5() As CVGridControlField
        Get
            Return _ColumnFields(5)
        End Get
        Set(ByVal Value As CVGridControlField)
            SetColumnField(5, Value)
        End Set
    End Property

    Public Property Column6() As CVGridControlField
        Get
            Return _ColumnFields(6)
        End Get
        Set(ByVal Value As CVGridControlField)
            SetColumnField(6, Value)
        End Set
    End Property

    Public Property Column7() As CVGridControlField
        Get
            Return _ColumnFields(7)
        End Get
        Set(ByVal Value As CVGridControlField)
            SetColumnField(7, Value)
        End Set
    End Property

    Public Property Column8() As CVGridControlField
        Get
            Return _ColumnFields(8)
        End Get
        Set(ByVal Value As CVGridControlField)
            SetColumnField(8, Value)
        End Set
    End Property

    Public Property Column9() As CVGridControlField
        Get
            Return _ColumnFields(9)
        End Get
        Set(ByVal Value As CVGridControlField)
            SetColumnField(9, Value)
        End Set
    End Property

    Public Property Column10() As CVGridControlField
        Get
            Return _ColumnFields(10)
        End Get
        Set(ByVal Value As CVGridControlField)
            SetColumnField(10, Value)
        End Set
    End Property

    Public Property Column11() As CVGridControlField
        Get
            Return _ColumnFields(11)
        End Get
        Set(ByVal Value As CVGridControlField)
            SetColumnField(11, Value)
        End Set
    End Property

    Public Property Column12() As CVGridControlField
        Get
            Return _ColumnFields(12)
        End Get
        Set(ByVal Value As CVGridControlField)
            SetColumnField(12, Value)
        End Set
    End Property

    Public Property Column13() As CVGridControlField
        Get
            Return _ColumnFields(13)
        End Get
        Set(ByVal Value As CVGridControlField)
            SetColumnField(13, Value)
        End Set
    End Property

    Public Property Column14() As CVGridControlField
        Get
            Return _ColumnFields(14)
        End Get
        Set(ByVal Value As CVGridControlField)
            SetColumnField(14, Value)
        End Set
    End Property

    Public Property Column15() As CVGridControlField
        Get
            Return _ColumnFields(15)
        End Get
        Set(ByVal Value As CVGridControlField)
            SetColumnField(15, Value)
        End Set
    End Property

#End Region

#Region "Events"
    ''' <summary>
    ''' Carries the selected row index, or -1 when the selection was cleared or the press hit empty
    ''' space.
    ''' </summary>
    Public Event ItemSelect(ByVal item As Integer)
    Public Event ItemClick(ByVal item As Integer)
    Public Event ItemDoubleClick(ByVal item As Integer)
    Public Event ItemMouseDown(ByVal item As Integer)
    ''' <summary>
    ''' Carries the row, its index before the move and the index it was moved to.
    ''' </summary>
    Public Event ItemMoved(ByVal item As ListViewItem, ByVal iOldIndex As Integer, ByVal iNewIndex As Integer)
    Public Event ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs)
    Public Event SortChanged(ByVal iColumn As Integer, ByVal bAscending As Boolean)
    Public Event ColumnSizing(ByVal iColumn As Integer, ByVal iWidth As Integer)
    Public Event ColumnsReordered()
    ''' <summary>
    ''' Raised after rows are rebuilt, hidden by a filter or restored by clearing one. Single-row
    ''' add, update and remove do not raise it.
    ''' </summary>
    Public Event ItemCountChanged(ByVal sender As Object, ByVal e As System.EventArgs)
#End Region

#Region "Methods"

#Region "Sorting Methods"

    ''' <summary>
    ''' Clicking the column already sorted on flips the direction; any other column sorts ascending.
    ''' For example, with column 2 sorted ascending, a click on 2 sorts descending and a click on 3
    ''' sorts column 3 ascending.
    ''' </summary>
    Private Sub MySortItems(ByVal iColIndex As Integer)
        Dim bSortAscending As Boolean = True
        Dim sorter As ListItemSorter

        If Not _List.ListViewItemSorter Is Nothing Then
            sorter = _List.ListViewItemSorter
            If iColIndex = sorter.SubItem Then
                bSortAscending = Not sorter.Ascending
            End If
        End If

        SortItems(iColIndex, bSortAscending)
    End Sub

    ''' <summary>
    ''' Sorts rows by one column through the shared _Sorter. Sorting gives the list a non-None
    ''' order, which it needs to sort on Sort and on insert, and which UpdateDataItem and
    ''' AddDataItem check before sorting again. The direction itself comes from _Sorter.Ascending.
    ''' </summary>
    Public Sub SortItems(ByVal iColIndex As Integer, ByVal bAscending As Boolean)
        _iSortColumn = iColIndex

        _List.BeginUpdate()

        'Set the sorter and sort order
        If _List.ListViewItemSorter Is Nothing Then
            _List.ListViewItemSorter = _Sorter
            _List.Sorting = System.Windows.Forms.SortOrder.Ascending
        End If

        _Sorter.SubItem = iColIndex
        _Sorter.Ascending = bAscending
        ' Sorting reorders the rows, so the column controls are placed again afterwards, or hidden
        ' when nothing is selected.
        _List.Sort()

        _List.EndUpdate()

        If _List.SelectedItems.Count > 0 Then
            DisplayControls(_List.SelectedItems(0))
        Else
            HideControls()
        End If

        RaiseEvent SortChanged(iColIndex, bAscending)
    End Sub



#End Region

    ''' <summary>
    ''' Hides rows whose component is not linked to element. In chart mode, each row's chart is
    ''' looked up by name in the element's analysis and hidden when none of its items refers to
    ''' element. In other modes, the row's component is looked up by name and hidden when the linked
    ''' list lacks it; rows whose lookup gives Nothing stay visible.
    ''' </summary>
    Public Sub FilterLinked(ByVal element As ICVElement, ByVal linkType As ecv_LinkType, Optional ByVal bClearFilter As Boolean = False)
        Dim collLinked As ArrayList
        Dim bRem As Boolean = False
        Dim analysis As ICVAnalysis
        Dim element2 As ICVElement
        Dim iVal As Integer

        _List.BeginUpdate()

        ' With bClearFilter, hidden rows are restored first, so the filter applies to the full
        ' set. Without it, filters stack and narrow the previous result.
        If bClearFilter Then MyClearFilter()

        Select Case _DataType
            Case CVGridControlDataType.Chart
                Dim I As System.Windows.Forms.ListViewItem
                Dim chart As ICVChart
                Dim chartItem As ICVChartItem
                Dim bGo As Boolean

                SyncLock _RemovedItems.SyncRoot
                    For Each I In _List.Items
                        chart = element.Analysis.Charts(I.Text)
                        bGo = True
                        For Each chartItem In chart.Items
                            If chartItem.Element Is element Then bGo = False
                        Next chartItem

                        If bGo Then
                            _RemovedItems.Add(I)
                            _List.Items.Remove(I)
                            bRem = True
                        End If
                    Next I
                End SyncLock
            Case Else
                Dim I As System.Windows.Forms.ListViewItem

                Dim collElements As New ArrayList
                analysis = element.Analysis
                collLinked = element.GetLinked(linkType, Nothing, ecv_ComponentType.All, False).GetComponentList()
                iVal = GetColumnField(CVGridControlField.Name)
                ' Column holding the layer name, used for attribute rows whose name alone is
                ' ambiguous. GetColumnField falls back to column 0 when no Layer column exists.
                iVal = GetColumnField(CVGridControlField.Layer)

                SyncLock _RemovedItems.SyncRoot
                    For Each I In _List.Items
                        Select Case _DataType
                            Case CVGridControlDataType.Assumption
                                element2 = analysis.Assumptions.Item(I.Text)
                            Case CVGridControlDataType.Indicator
                                element2 = analysis.Indicators.Item(I.Text)
                            Case CVGridControlDataType.Attribute
                                ' Attributes are found through the layer named in the row's Layer
                                ' cell, then by the row's own text within that layer.
                                element2 = analysis.Layers.Item(I.SubItems(iVal).Text).Attributes.Item(I.Text)
                            Case CVGridControlDataType.AssumptionTable
                                element2 = analysis.Assumptions.Item(I.Text)
                        End Select

                        If Not (element2 Is Nothing) Then
                            If Not collLinked.Contains(element2) Then
                                _RemovedItems.Add(I)
                                _List.Items.Remove(I)
                                bRem = True
                            End If
                        End If


                    Next I
                End SyncLock

        End Select

        _List.EndUpdate()

        ' If the filter removed the selected row, the first remaining row is selected and the
        ' column controls are hidden.
        If _List.SelectedItems.Count > 0 Then
            DisplayControls(_List.SelectedItems(0))
        Else
            If _List.Items.Count > 0 Then
                _List.Items.Item(0).Selected = True
            End If
            HideControls()
        End If

        ' Raised only when at least one row was hidden, not when the filter left the list
        ' unchanged.
        If bRem Then RaiseEvent ItemCountChanged(Me, EventArgs.Empty)

    End Sub


    ''' <summary>
    ''' Keeps only rows whose cell in iColIndex equals sValue, ignoring case. For example, a value
    ''' of "Roads" keeps "roads" and "ROADS" but hides "roads2". Hidden rows go to _RemovedItems so
    ''' ClearItemFilter can restore them.
    ''' </summary>
    Public Sub FilterItems(ByVal iColIndex As Integer, ByVal sValue As String, Optional ByVal bClearFilter As Boolean = False)
        Dim bRem As Boolean = False
        Dim I As System.Windows.Forms.ListViewItem

        sValue = sValue.ToLower()

        _List.BeginUpdate()

        If bClearFilter Then MyClearFilter()

        SyncLock _RemovedItems.SyncRoot
            For Each I In _List.Items
                If Not I.SubItems(iColIndex).Text.ToLower() = sValue Then
                    _RemovedItems.Add(I)
                    _List.Items.Remove(I)
                    bRem = True
                End If
            Next I
        End SyncLock

        _List.EndUpdate()

        If _List.SelectedItems.Count > 0 Then
            DisplayControls(_List.SelectedItems(0))
        Else
            HideControls()
        End If

        If bRem Then RaiseEvent ItemCountChanged(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Keeps only rows whose check state equals bChecked and moves the others into _RemovedItems.
    ''' </summary>
    Public Sub FilterCheckedItems(ByVal bChecked As Boolean, Optional ByVal bClearFilter As Boolean = False)
        Dim bRem As Boolean = False
        Dim I As System.Windows.Forms.ListViewItem

        _List.BeginUpdate()

        If bClearFilter Then MyClearFilter()

        SyncLock _RemovedItems.SyncRoot
            For Each I In _List.Items
                If I.Checked <> bChecked Then
                    _RemovedItems.Add(I)
                    _List.Items.Remove(I)
                    bRem = True
                End If
            Next I
        End SyncLock

        _List.EndUpdate()

        If _List.SelectedItems.Count > 0 Then
            DisplayControls(_List.SelectedItems(0))
        Else
            HideControls()
        End If

        If bRem Then RaiseEvent ItemCountChanged(Me, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Restores every filtered row inside an update block so the list repaints once, then places or
    ''' hides the column controls for the selection.
    ''' </summary>
    Public Sub ClearItemFilter()
        _List.BeginUpdate()

        MyClearFilter()

        _List.EndUpdate()

        If _List.SelectedItems.Count > 0 Then
            DisplayControls(_List.SelectedItems(0))
        Else
            HideControls()
        End If
    End Sub

    ''' <summary>
    ''' Adds the hidden rows back in the order they were hidden. Rows appear at the end unless a
    ''' sort order is active, in which case the list places them by sort. It does not suspend
    ''' painting itself; the public callers wrap it in BeginUpdate.
    ''' </summary>
    Private Sub MyClearFilter()
        Dim I As System.Windows.Forms.ListViewItem
        Dim bAdd As Boolean = False

        SyncLock _RemovedItems.SyncRoot
            For Each I In _RemovedItems
                _List.Items.Add(I)
            Next I
            If _RemovedItems.Count > 0 Then bAdd = True
            _RemovedItems.Clear()
        End SyncLock

        If bAdd Then RaiseEvent ItemCountChanged(Me, EventArgs.Empty)
    End Sub
#Region "List Item Modification Methods"
    Public Sub InsertColumn( _
            ByVal iIndex As Integer, _
            ByVal sText As String, _
            ByVal iWidth As Integer, _
            Optional ByVal align As System.Windows.Forms.HorizontalAlignment = HorizontalAlignment.Left)
        ' Adds a header at iIndex; column fields and controls stay tied to column indices, so
        ' inserting before existing columns shifts which header they correspond to.
        _List.Columns.Insert(iIndex, sText, iWidth, align)
    End Sub

    Public Function InsertItem(ByVal iIndex As Integer, ByVal item As Windows.Forms.ListViewItem) As Integer
        ' Returns the row's actual index after insertion. While a sort order is active, the list
        ' may place it away from iIndex.
        Return _List.Items.Insert(iIndex, item).Index
    End Function

    Public Function InsertItem(ByVal iIndex As Integer, ByVal sText As String) As Integer
        Return _List.Items.Insert(iIndex, sText).Index
    End Function

    Public Function InsertItem(ByVal sText As String) As Integer
        ' Appends at the end. The returned index still reflects any automatic sort.
        Return _List.Items.Insert(_List.Items.Count, sText).Index
    End Function

    Public Function InsertItem(ByVal item As Windows.Forms.ListViewItem) As Integer
        Return _List.Items.Insert(_List.Items.Count, item).Index
    End Function

    ''' <summary>
    ''' Pads the row with empty subitems until iSubIndex exists, then puts a new subitem with sText
    ''' there. For example, a row with 2 subitems and iSubIndex 4 gets 3 padding subitems, for a
    ''' count of 5, before index 4 is replaced. The replacement is a fresh subitem, so any colour or
    ''' font set on the old one is lost.
    ''' </summary>
    Public Sub SetSubItem(ByVal iIndex As Integer, ByVal iSubIndex As Integer, ByVal sText As String)
        Dim item As Windows.Forms.ListViewItem

        item = _List.Items(iIndex)
        If Not item Is Nothing Then
            If item.SubItems.Count <= iSubIndex Then
                While item.SubItems.Count <= iSubIndex
                    item.SubItems.Add(New Windows.Forms.ListViewItem.ListViewSubItem)
                End While
            End If
            Dim subItem As New Windows.Forms.ListViewItem.ListViewSubItem
            subItem.Text = sText
            item.SubItems(iSubIndex) = subItem
        End If
    End Sub

    Public Sub RemoveAllItems()
        _List.Items.Clear()
    End Sub

    Public Sub RemoveAllColumns()
        _List.Columns.Clear()
    End Sub
#End Region

#Region "Data Item Modification Methods"
    ''' <summary>
    ''' Finds the first row with text sName and rebuilds its cells in place from item, using the Set
    ''' function for the current data type. When iSubItem is given, the row must also have sSubText
    ''' in that cell. For example, ("Area", attr, 2, "Parcels") picks the Area row whose column 2
    ''' says Parcels. With no match nothing happens, and _Data is not touched.
    ''' </summary>
    Public Sub UpdateDataItem( _
                    ByVal sName As String, _
                    ByVal item As Object, _
                    Optional ByVal iSubItem As Integer = -1, _
                    Optional ByVal sSubText As String = "")
        Dim I As System.Windows.Forms.ListViewItem
        Dim bFound As Boolean = False

        If iSubItem = -1 Then
            For Each I In _List.Items
                If I.Text = sName Then
                    bFound = True
                    Exit For
                End If
            Next I
        Else
            For Each I In _List.Items
                If I.Text = sName Then
                    If I.SubItems(iSubItem).Text = sSubText Then
                        bFound = True
                        Exit For
                    End If
                End If
            Next I
        End If

        If bFound Then
            Select Case _DataType
                Case CVGridControlDataType.Alert
                    SetAlert(I, item)
                Case CVGridControlDataType.Assumption
                    SetAssumption(I, item)
                Case CVGridControlDataType.Attribute
                    SetAttribute(I, item)
                Case CVGridControlDataType.Category
                    SetCategory(I, item)
                Case CVGridControlDataType.Element
                    SetElement(I, item)
                Case CVGridControlDataType.Indicator
                    SetIndicator(I, item)
                Case CVGridControlDataType.Layer
                    SetLayer(I, item)
                Case CVGridControlDataType.Scenario
                    SetScenario(I, item)
                Case CVGridControlDataType.Chart
                    SetChart(I, item)
                Case CVGridControlDataType.AssumptionTable

                    SetAssumptionTable(I, item)

            End Select
            ' New cell text can break the current order, so the list is sorted again whenever a
            ' sort order is active.
            If Not _List.Sorting = SortOrder.None Then _List.Sort()
        End If
    End Sub

    ''' <summary>
    ''' Builds a new row from item with the Set function for the current data type and appends it.
    ''' The object is not added to _Data, so a later RefreshFromData drops the row.
    ''' </summary>
    Public Sub AddDataItem(ByVal item As Object)
        Dim itemNew As New Windows.Forms.ListViewItem

        Select Case _DataType
            Case CVGridControlDataType.Assumption
                SetAssumption(itemNew, item)
            Case CVGridControlDataType.Attribute
                SetAttribute(itemNew, item)
            Case CVGridControlDataType.Category
                SetCategory(itemNew, item)
            Case CVGridControlDataType.Element
                SetElement(itemNew, item)
            Case CVGridControlDataType.Indicator
                SetIndicator(itemNew, item)
            Case CVGridControlDataType.Alert
                SetAlert(itemNew, item)
            Case CVGridControlDataType.Layer
                SetLayer(itemNew, item)
            Case CVGridControlDataType.Scenario
                SetScenario(itemNew, item)
            Case CVGridControlDataType.Chart
                SetChart(itemNew, item)
            Case CVGridControlDataType.AssumptionTable
                SetAssumptionTable(itemNew, item)
            Case Else
                itemNew.Text = "Uknown Data Type"
        End Select

        _List.Items.Add(itemNew)
        ' Re-sorts so the appended row moves into place when a sort order is active.
        If Not _List.Sorting = SortOrder.None Then _List.Sort()
    End Sub

    ''' <summary>
    ''' Removes every row whose text is sName, then removes the objects with that name from _Data so
    ''' a later refresh does not bring them back. Element-like types, including AssumptionTable,
    ''' share RemoveItemElement; categories are matched as plain strings.
    ''' </summary>
    Public Sub RemoveDataItem(ByVal sName As String)
        Dim I As System.Windows.Forms.ListViewItem

        For Each I In _List.Items
            If I.Text = sName Then
                _List.Items.Remove(I)
            End If
        Next I

        Select Case _DataType
            Case CVGridControlDataType.Element, _
                            CVGridControlDataType.Assumption, _
                            CVGridControlDataType.Indicator, _
                            CVGridControlDataType.Attribute, _
                            CVGridControlDataType.Constant
                RemoveItemElement(sName)
            Case CVGridControlDataType.Alert
                RemoveItemAlert(sName)
            Case CVGridControlDataType.Category
                RemoveItemCategory(sName)
            Case CVGridControlDataType.Layer
                RemoveItemLayer(sName)
            Case CVGridControlDataType.Scenario
                RemoveItemScenario(sName)
            Case CVGridControlDataType.Chart
                RemoveItemChart(sName)
            Case CVGridControlDataType.AssumptionTable
                RemoveItemElement(sName)
        End Select
    End Sub

#Region "Remove Data Item Helper Methods"
    ''' <summary>
    ''' Each Remove helper first collects the matches and then removes them in a second loop,
    ''' because removing entries from an ArrayList while enumerating it makes the enumerator throw.
    ''' Every object with the given name is removed, not only the first.
    ''' </summary>
    Private Sub RemoveItemChart(ByVal sName As String)
        Dim item As ICVChart
        Dim collToDelete As New ArrayList

        SyncLock _Data.SyncRoot
            For Each item In _Data
                If item.Name = sName Then
                    collToDelete.Add(item)
                End If
            Next item
            For Each item In collToDelete
                _Data.Remove(item)
            Next item
        End SyncLock
    End Sub

    Private Sub RemoveItemElement(ByVal sName As String)
        Dim item As ICVElement
        Dim collToDelete As New ArrayList

        SyncLock _Data.SyncRoot
            For Each item In _Data
                If item.Name = sName Then
                    collToDelete.Add(item)
                End If
            Next item
            For Each item In collToDelete
                _Data.Remove(item)
            Next item
        End SyncLock
    End Sub

    ''' <summary>
    ''' Category data holds plain strings, so the match is on the string itself and not on a Name
    ''' property.
    ''' </summary>
    Private Sub RemoveItemCategory(ByVal sName As String)
        Dim item As String
        Dim collToDelete As New ArrayList

        SyncLock _Data.SyncRoot
            For Each item In _Data
                If item = sName Then
                    collToDelete.Add(item)
                End If
            Next item
            For Each item In collToDelete
                _Data.Remove(item)
            Next item
        End SyncLock
    End Sub

    Private Sub RemoveItemAlert(ByVal sName As String)
        Dim item As ICVAlert
        Dim collToDelete As New ArrayList

        SyncLock _Data.SyncRoot
            For Each item In _Data
                If item.Name = sName Then
                    collToDelete.Add(item)
                End If
            Next item
            For Each item In collToDelete
                _Data.Remove(item)
            Next item
        End SyncLock
    End Sub

    Private Sub RemoveItemLayer(ByVal sName As String)
        Dim item As ICVLayer
        Dim collToDelete As New ArrayList

        SyncLock _Data.SyncRoot
            For Each item In _Data
                If item.Name = sName Then
                    collToDelete.Add(item)
                End If
            Next item
            For Each item In collToDelete
                _Data.Remove(item)
            Next item
        End SyncLock
    End Sub

    Private Sub RemoveItemScenario(ByVal sName As String)
        Dim item As ICVScenario
        Dim collToDelete As New ArrayList

        SyncLock _Data.SyncRoot
            For Each item In _Data
                If item.Name = sName Then
                    collToDelete.Add(item)
                End If
            Next item
            For Each item In collToDelete
                _Data.Remove(item)
            Next item
        End SyncLock
    End Sub
#End Region
#End Region

    ''' <summary>
    ''' Records the field for the column, pads with blank 10-pixel columns until the index exists,
    ''' then sets the header from the resource key "grd_" plus the field's enum name at width 100.
    ''' For example, setting Name on column 3 when one column exists adds columns 1 to 3. Columns 1
    ''' and 2 stay blank and narrow until fields are set for them.
    ''' </summary>
    Private Sub SetColumnField(ByVal iColumn As Integer, ByVal field As CVGridControlField)
        _ColumnFields(iColumn) = field
        If _List.Columns.Count <= iColumn Then
            While _List.Columns.Count <= iColumn
                _List.Columns.Add("", 10, HorizontalAlignment.Left)
            End While
        End If
        _List.Columns(iColumn).Text = ResourceLoader.LoadString("grd_" & field.ToString)
        _List.Columns(iColumn).Width = 100
    End Sub

    ''' <summary>
    ''' Returns the first column index showing the field, or 0 when no column does. Callers then
    ''' read column 0, the row text, for a field that is not shown.
    ''' </summary>
    Private Function GetColumnField(ByVal field As CVGridControlField) As Integer
        Dim I As Integer

        For I = 0 To _List.Columns.Count - 1
            If _ColumnFields(I) = field Then
                Return I
            End If
        Next I
        Return 0
    End Function

    ''' <summary>
    ''' Moves every selected row up by iDistance, unless the topmost selected row is already at
    ''' index 0. Rows are taken top-first, so a moved row never shifts a selected row that has not
    ''' moved yet. For example, with rows 3 and 4 selected, row 3 goes to 2 and then the row now at
    ''' 4 goes to 3.
    ''' </summary>
    Public Sub MoveSelectionUp(Optional ByVal iDistance As Integer = 1)
        Dim iLast As Integer
        Dim iIndex As Integer
        Dim iSelected As Integer

        iSelected = _List.SelectedIndices.Count
        If iSelected > 0 Then
            If _List.SelectedIndices(0) <> 0 Then
                For iIndex = 0 To iSelected - 1
                    iLast = _List.SelectedIndices(iIndex)
                    MoveItemUp(iLast, iDistance)
                Next iIndex
            End If
        End If
    End Sub

    ''' <summary>
    ''' Mirror of MoveSelectionUp. It works bottom-first and stops when the lowest selected row is
    ''' already last, so a moved row never pushes down a selected row still waiting to move.
    ''' </summary>
    Public Sub MoveSelectionDown(Optional ByVal iDistance As Integer = 1)
        Dim iIndex As Integer
        Dim iSelected As Integer

        iSelected = _List.SelectedIndices.Count
        If iSelected > 0 Then
            If Not _List.SelectedIndices(iSelected - 1) = _List.Items.Count - 1 Then
                For iIndex = iSelected - 1 To 0 Step -1
                    Dim iLast As Integer
                    iLast = _List.SelectedIndices(iIndex)
                    MoveItemDown(iLast, iDistance)
                Next iIndex
            End If
        End If
    End Sub

    ''' <summary>
    ''' Moves one row up by iDistance and returns its resulting index, or -1 for an index out of
    ''' range. For example, index 5 with distance 2 ends at 3 and raises ItemMoved(item, 5, 3).
    ''' Index 1 with distance 2 does not move, returns 1 and raises nothing.
    ''' </summary>
    Public Function MoveItemUp(ByVal index As Integer, Optional ByVal iDistance As Integer = 1) As Integer
        Dim bSelected As Boolean
        Dim item As Windows.Forms.ListViewItem

        If index < 0 Or index >= _List.Items.Count Then
            Return -1
        End If

        ' Sorting and the sorter are turned off for good, so the list does not resort the row back
        ' into place on insert. Clicking a header installs the sorter again.
        _List.Sorting = Windows.Forms.SortOrder.None
        _List.ListViewItemSorter = Nothing
        item = _List.Items.Item(index)
        bSelected = item.Selected

        'If item isn't already at the top, move it up
        If index >= iDistance Then
            _List.Items.RemoveAt(index)
            _List.Items.Insert(index - iDistance, item)
            item.Selected = True
            item.EnsureVisible()
            DisplayControls(item)
        End If

        ' Gives the list focus; if the row was selected before the call, it is marked selected
        ' again afterwards.
        _List.Select()

        If bSelected Then item.Selected = True
        ' The event fires only when the row's index really changed. The reported new index is the
        ' requested target, which matches the actual index because sorting is off.
        If index <> item.Index Then
            RaiseEvent ItemMoved(item, index, index - iDistance)
        End If

        Return item.Index
    End Function

    ''' <summary>
    ''' Moves one row down by iDistance and returns its resulting index, or -1 for an index out of
    ''' range. With 6 rows, index 3 and distance 2 give 3 &lt; 4, so the row moves to 5. Index 4
    ''' gives 4 &lt; 4, which fails, so it stays.
    ''' </summary>
    Public Function MoveItemDown(ByVal index As Integer, Optional ByVal iDistance As Integer = 1) As Integer
        Dim bSelected As Boolean
        Dim item As Windows.Forms.ListViewItem

        If index < 0 Or index >= _List.Items.Count Then
            Return -1
        End If

        _List.Sorting = Windows.Forms.SortOrder.None
        _List.ListViewItemSorter = Nothing
        item = _List.Items.Item(index)
        bSelected = item.Selected

        'If item isn't already at the bottom, move it down
        If index >= 0 And index < _List.Items.Count - iDistance Then
            _List.Items.RemoveAt(index)
            _List.Items.Insert(index + iDistance, item)
            item.Selected = True
            item.EnsureVisible()
            DisplayControls(item)
        End If

        _List.Select()

        If bSelected Then item.Selected = True
        If index <> item.Index Then
            RaiseEvent ItemMoved(item, index, index + iDistance)
        End If

        Return item.Index
    End Function

    ''' <summary>
    ''' A drag starts only for an existing row and only when AllowItemDrag is on; otherwise the
    ''' mouse handlers never enter the dragging branch.
    ''' </summary>
    Private Sub StartDrag(ByVal item As ListViewItem)
        If (Not item Is Nothing) And _AllowItemDrag Then
            _DragItem = item
            _Dragging = True
        End If
    End Sub

    ''' <summary>
    ''' Before switching rows, the edits in the column controls are written back into the previous
    ''' row. Nothing hides the controls and forgets the row. A new row gets the controls placed over
    ''' it and loaded from its cells. Reselecting the same row only places them again, so unsaved
    ''' edits in the controls are kept.
    ''' </summary>
    Private Sub SelectItem(ByVal item As ListViewItem)
        If (Not _SelectedItem Is Nothing) And Not (item Is _SelectedItem) Then
            GetControlValues(_SelectedItem)
        End If
        If item Is Nothing Then
            HideControls()
            _SelectedItem = Nothing
            Exit Sub
        End If
        DisplayControls(item)
        If Not _SelectedItem Is item Then
            SetControlValues(item)
        End If
        _SelectedItem = item
    End Sub

    ''' <summary>
    ''' Turns the column index into its current display position, then builds a new order that takes
    ''' it out and reinserts it at iNewPos. For example, order [0,1,2,3] with column 3 moved to
    ''' position 1 becomes [0,3,1,2]. Moving column 0 to position 2 gives [1,2,0,3].
    ''' </summary>
    Private Sub SetColumnPosition(ByVal iColumn As Integer, ByVal iNewPos As Integer)
        Dim collNewOrder As New ArrayList
        Dim collColumnOrder As ArrayList = _List.GetColumnOrder()
        Dim iColPos As Integer

        For iColPos = 0 To _List.Columns.Count - 1
            If CType(collColumnOrder(iColPos), Integer) = iColumn Then
                iColumn = iColPos
                Exit For
            End If
        Next

        If iNewPos <> iColumn Then

            If iNewPos < iColumn Then
                'move column to the left
                For iColPos = 0 To iNewPos - 1
                    collNewOrder.Add(Convert.ToInt32(collColumnOrder(iColPos)))
                Next
                collNewOrder.Add(Convert.ToInt32(collColumnOrder(iColumn)))
                For iColPos = (iNewPos + 1) To iColumn
                    collNewOrder.Add(Convert.ToInt32(collColumnOrder(iColPos - 1)))
                Next
                For iColPos = iColumn + 1 To _List.Columns.Count - 1
                    collNewOrder.Add(Convert.ToInt32(collColumnOrder(iColPos)))
                Next
            Else
                'move column to the right
                For iColPos = 0 To iColumn - 1
                    collNewOrder.Add(Convert.ToInt32(collColumnOrder(iColPos)))
                Next
                For iColPos = iColumn To iNewPos - 1
                    collNewOrder.Add(Convert.ToInt32(collColumnOrder(iColPos + 1)))
                Next
                collNewOrder.Add(Convert.ToInt32(collColumnOrder(iColumn)))
                For iColPos = iNewPos + 1 To _List.Columns.Count - 1
                    collNewOrder.Add(Convert.ToInt32(collColumnOrder(iColPos)))
                Next
            End If
            _List.SetColumnOrder(collNewOrder)
        End If
    End Sub

    ''' <summary>
    ''' Does nothing until Data has been assigned. Otherwise it clears the rows and rebuilds them
    ''' from _Data with the helper for the current data type. A type with no helper, such as
    ''' Constant, leaves the list empty. ItemCountChanged is raised after every rebuild.
    ''' </summary>
    Private Sub RefreshFromData()
        If _Data Is Nothing Then Exit Sub

        _List.BeginUpdate()
        _List.Items.Clear()

        Select Case _DataType
            Case CVGridControlDataType.Alert
                RefreshFromDataAlert()
            Case CVGridControlDataType.Assumption
                RefreshFromDataAssumption()
            Case CVGridControlDataType.Attribute
                RefreshFromDataAttribute()
            Case CVGridControlDataType.Category
                RefreshFromDataCategory()
            Case CVGridControlDataType.Chart
                RefreshFromDataChart()
            Case CVGridControlDataType.Element
                RefreshFromDataElement()
            Case CVGridControlDataType.Indicator
                RefreshFromDataIndicator()
            Case CVGridControlDataType.Layer
                RefreshFromDataLayer()
            Case CVGridControlDataType.Scenario
                RefreshFromDataScenario()
            Case CVGridControlDataType.AssumptionTable
                RefreshFromDataAssumptionTable()
        End Select

        _List.EndUpdate()

        RaiseEvent ItemCountChanged(Me, EventArgs.Empty)
    End Sub

#Region "Refresh Data Helper Methods"

    ''' <summary>
    ''' Each entry of _Data is treated as an assumption, and each becomes one row with one cell per
    ''' scenario.
    ''' </summary>
    Private Sub RefreshFromDataAssumptionTable()
        Dim element As ICVAssumption

        SyncLock _Data.SyncRoot
            For Each element In _Data
                _List.Items.Add(SetAssumptionTable(New ListViewItem, element))
            Next element
        End SyncLock
    End Sub

    ''' <summary>
    ''' Fills a row with the assumption's name and then its value in each scenario, in the order of
    ''' _Scenarios, matching the headers from CreateAssumptionTableColumns. _ColumnFields is ignored
    ''' in this mode. If no scenario list has been given yet, the assumption's analysis supplies one
    ''' and the columns are built from it.
    ''' </summary>
    Private Function SetAssumptionTable(ByVal item As ListViewItem, ByVal asmp As ICVAssumption) As ListViewItem
        Dim scen As ICVScenario
        Dim sVal As String

        If _Scenarios Is Nothing Then
            _Scenarios = New ArrayList(asmp.Analysis.Scenarios)
            CreateAssumptionTableColumns()
        End If

        item.SubItems.Clear()
        item.Text = asmp.Name
        item.Tag = asmp

        SyncLock _Scenarios.SyncRoot
            For Each scen In _Scenarios
                sVal = asmp.Value(scen).AsString
                item.SubItems.Add(sVal)
            Next
        End SyncLock

        Return item
    End Function

    ''' <summary>
    ''' Replaces all columns with one name column plus one column per scenario, each 150 pixels wide
    ''' and right-aligned. The loop runs while the count is at most the scenario count, so 2
    ''' scenarios give 3 columns: name, first scenario, second scenario. _Scenarios must already be
    ''' set.
    ''' </summary>
    Private Sub CreateAssumptionTableColumns()
        Dim scen As ICVScenario
        Dim iPos As Integer


        _List.Columns.Clear()

        While _List.Columns.Count <= _Scenarios.Count
            _List.Columns.Add("", 150, HorizontalAlignment.Right)
        End While

        _List.Columns(0).Text = ResourceLoader.LoadString("str_name")

        iPos = 1
        SyncLock _Scenarios.SyncRoot
            For Each scen In _Scenarios
                _List.Columns(iPos).Text = scen.Name
                iPos += 1
            Next
        End SyncLock
    End Sub


    ''' <summary>
    ''' Each entry of _Data is treated as a chart, and each becomes one row.
    ''' </summary>
    Private Sub RefreshFromDataChart()
        Dim element As ICVChart

        SyncLock _Data.SyncRoot
            For Each element In _Data
                _List.Items.Add(SetChart(New ListViewItem, element))
            Next element
        End SyncLock
    End Sub

    ''' <summary>
    ''' The Set functions share one pattern. They clear the cells, keep the object in Tag so callers
    ''' can get it back from the row, and walk all 30 column fields: column 0 becomes the row text
    ''' and every other column a subitem. For charts only Name and Subtitle produce text; any other
    ''' field gives an empty cell.
    ''' </summary>
    Private Function SetChart(ByVal item As ListViewItem, ByVal element As ICVChart) As ListViewItem
        Dim iColPos As Integer
        Dim field As CVGridControlField
        Dim sValue As String

        item.SubItems.Clear()
        item.Tag = element

        For iColPos = 0 To _ColumnFields.Length - 1
            sValue = ""
            field = _ColumnFields(iColPos)
            Select Case field
                Case CVGridControlField.Name
                    sValue = element.Name
                Case CVGridControlField.Subtitle
                    sValue = element.Subtitle
            End Select
            item.ImageIndex = _ImageIndices.Item(_DataType)
            If iColPos = 0 Then
                item.Text = sValue
            Else
                item.SubItems.Add(sValue)
            End If
        Next
        Return item
    End Function

    Private Sub RefreshFromDataElement()
        Dim element As ICVElement

        SyncLock _Data.SyncRoot
            For Each element In _Data
                _List.Items.Add(SetElement(New ListViewItem, element))
            Next element
        End SyncLock
    End Sub

    ''' <summary>
    ''' Elements fill only Name and Category cells. No image index is set, as _ImageIndices has no
    ''' Element entry.
    ''' </summary>
    Private Function SetElement(ByVal item As ListViewItem, ByVal element As ICVElement) As ListViewItem
        Dim iColPos As Integer
        Dim field As CVGridControlField
        Dim sValue As String

        item.SubItems.Clear()
        item.Tag = element

        For iColPos = 0 To _ColumnFields.Length - 1
            sValue = ""
            field = _ColumnFields(iColPos)
            Select Case field
                Case CVGridControlField.Name
                    sValue = element.Name
                Case CVGridControlField.Category
                    sValue = element.Category
            End Select
            If iColPos = 0 Then
                item.Text = sValue
            Else
                item.SubItems.Add(sValue)
            End If
        Next
        Return item
    End Function

    Private Sub RefreshFromDataAssumption()
        Dim element As ICVAssumption

        SyncLock _Data.SyncRoot
            For Each element In _Data
                _List.Items.Add(SetAssumption(New ListViewItem, element))
            Next element
        End SyncLock
    End Sub

    ''' <summary>
    ''' Besides text fields, the Default column uses the continuous range's numeric default or the
    ''' discrete range's default value text. Value reads the assumption in the current Scenario.
    ''' Values shows a resource string naming the kind of range, and Fixed shows the fixed or
    ''' variable text.
    ''' </summary>
    Private Function SetAssumption(ByVal item As ListViewItem, ByVal element As ICVAssumption) As ListViewItem
        Dim iColPos As Integer
        Dim field As CVGridControlField
        Dim sValue As String

        item.SubItems.Clear()
        item.Tag = element

        For iColPos = 0 To _ColumnFields.Length - 1
            sValue = ""
            field = _ColumnFields(iColPos)
            Select Case field
                Case CVGridControlField.Name
                    sValue = element.Name
                Case CVGridControlField.Description
                    sValue = element.Description
                Case CVGridControlField.Category
                    sValue = element.Category
                Case CVGridControlField.Default
                    If element.Range.Type = ecv_RangeType.Continuous Then
                        sValue = CType(element.Range, ICVContinuousRange).Default.ToString()
                    Else
                        sValue = CType(element.Range, ICVDiscreteRange).Default.AsString()
                    End If
                Case CVGridControlField.Value
                    sValue = element.Value(_Scenario).AsString()
                Case CVGridControlField.Values
                    Select Case element.Range.Type
                        Case ecv_RangeType.ChoiceBoolean
                            sValue = ResourceLoader.LoadString("str_yesno")
                        Case ecv_RangeType.ChoiceNumber
                            sValue = ResourceLoader.LoadString("str_listofnumbers")
                        Case ecv_RangeType.ChoiceString
                            sValue = ResourceLoader.LoadString("str_listofstrings")
                        Case ecv_RangeType.Continuous
                            sValue = ResourceLoader.LoadString("str_number")
                    End Select
                Case CVGridControlField.Fixed
                    If element.IsFixed Then
                        sValue = ResourceLoader.LoadString("str_fixed")
                    Else
                        sValue = ResourceLoader.LoadString("str_variable")
                    End If
                Case CVGridControlField.Indicator
                    sValue = "?Indicator?"
                Case CVGridControlField.ID
                    sValue = element.ID.ToString
            End Select
            item.ImageIndex = _ImageIndices.Item(_DataType)
            If iColPos = 0 Then
                item.Text = sValue
            Else
                item.SubItems.Add(sValue)
            End If
        Next

        ' The check box mirrors the fixed state only when CheckField is Fixed; otherwise the row's
        ' check state is left as it was.
        Select Case _CheckField
            Case CVGridControlField.Fixed
                item.Checked = element.IsFixed
        End Select
        Return item
    End Function

    Private Sub RefreshFromDataCategory()
        Dim element As String

        SyncLock _Data.SyncRoot
            For Each element In _Data
                _List.Items.Add(SetCategory(New ListViewItem, element))
            Next element
        End SyncLock
    End Sub

    ''' <summary>
    ''' Category data is a plain string, which is both the Name cell and the Tag.
    ''' </summary>
    Private Function SetCategory(ByVal item As ListViewItem, ByVal element As String) As ListViewItem
        Dim iColPos As Integer
        Dim field As CVGridControlField
        Dim sValue As String

        item.SubItems.Clear()
        item.Tag = element

        For iColPos = 0 To _ColumnFields.Length - 1
            sValue = ""
            field = _ColumnFields(iColPos)
            Select Case field
                Case CVGridControlField.Name
                    sValue = element
            End Select
            If iColPos = 0 Then
                item.Text = sValue
            Else
                item.SubItems.Add(sValue)
            End If
        Next
        Return item
    End Function

    Private Sub RefreshFromDataIndicator()
        Dim element As ICVIndicator

        SyncLock _Data.SyncRoot
            For Each element In _Data
                _List.Items.Add(SetIndicator(New ListViewItem, element))
            Next element
        End SyncLock
    End Sub

    ''' <summary>
    ''' Indicators show name, category, formula text, a yes/no for having a formula, the value in
    ''' the current Scenario, and whether any chart includes them.
    ''' </summary>
    Private Function SetIndicator(ByVal item As ListViewItem, ByVal element As ICVIndicator) As ListViewItem
        Dim iColPos As Integer, field As CVGridControlField, sValue As String

        item.SubItems.Clear()
        item.Tag = element
        For iColPos = 0 To _ColumnFields.Length - 1
            sValue = ""
            field = _ColumnFields(iColPos)
            Select Case field
                Case CVGridControlField.Name
                    sValue = element.Name
                Case CVGridControlField.Category
                    sValue = element.Category
                Case CVGridControlField.Formula
                    sValue = element.FormulaString
                Case CVGridControlField.HasFormula
                    If element.HasFormula Then
                        sValue = ResourceLoader.LoadString("str_yes")
                    Else
                        sValue = ResourceLoader.LoadString("str_no")
                    End If
                Case CVGridControlField.Assumption
                    sValue = "?Assumption?"
                Case CVGridControlField.Value
                    ' Rounds to the indicator's own decimal count before formatting. For example,
                    ' 3.14159 with Decimals 2 shows "3.14".
                    sValue = Math.Round(element.Value(_Scenario).AsNumber(), element.Decimals).ToString
                Case CVGridControlField.Charted
                    Dim chart As ICVChart
                    Dim item2 As ICVChartItem
                    sValue = ResourceLoader.LoadString("str_no")
                    ' Scans every item of every chart in the analysis and answers yes when any
                    ' item refers to this same indicator object. The cost grows with the total
                    ' number of chart items, for each row.
                    For Each chart In element.Analysis.Charts
                        For Each item2 In chart.Items
                            If item2.Element Is element Then
                                sValue = ResourceLoader.LoadString("str_yes")
                            End If
                        Next item2
                    Next chart
            End Select
            item.ImageIndex = _ImageIndices.Item(_DataType)
            If iColPos = 0 Then
                item.Text = sValue
            Else
                item.SubItems.Add(sValue)
            End If
        Next
        Return item
    End Function

    ''' <summary>
    ''' Only attributes with the listed scalar field types get rows here. Blob and geometry
    ''' attributes are skipped, although SetAttribute can still format them when they arrive through
    ''' AddDataItem or UpdateDataItem.
    ''' </summary>
    Private Sub RefreshFromDataAttribute()
        Dim element As ICVAttribute

        SyncLock _Data.SyncRoot
            For Each element In _Data
                Select Case element.DataType
                    Case ecv_FieldType.SmallInteger, ecv_FieldType.Integer, _
                                            ecv_FieldType.Single, ecv_FieldType.Double, _
                                            ecv_FieldType.String, ecv_FieldType.Date, _
                                            ecv_FieldType.OID
                        _List.Items.Add(SetAttribute(New ListViewItem, element))
                End Select
            Next element
        End SyncLock
    End Sub

    ''' <summary>
    ''' An attribute with a formula gets the next image, 3 + 1 = 4. Both the Calculated and Dynamic
    ''' columns follow HasFormula too. The Format column names the field type, and numeric types
    ''' flagged as boolean show the yes/no text instead.
    ''' </summary>
    Private Function SetAttribute(ByVal item As ListViewItem, ByVal element As ICVAttribute) As ListViewItem
        Dim iColPos As Integer
        Dim field As CVGridControlField
        Dim sValue As String

        item.SubItems.Clear()
        item.Tag = element
        If element.HasFormula Then
            item.ImageIndex = _ImageIndices.Item(_DataType) + 1
        Else
            item.ImageIndex = _ImageIndices.Item(_DataType)
        End If

        For iColPos = 0 To _ColumnFields.Length - 1
            sValue = ""
            field = _ColumnFields(iColPos)
            Select Case field
                Case CVGridControlField.Name
                    sValue = element.Name
                Case CVGridControlField.Category
                    sValue = element.Category
                Case CVGridControlField.Formula
                    sValue = element.FormulaString()
                Case CVGridControlField.Units
                    sValue = element.Units
                Case CVGridControlField.Layer
                    sValue = element.Layer.Name
                Case CVGridControlField.Calculated
                    If element.HasFormula Then
                        sValue = ResourceLoader.LoadString("str_calculated")
                    Else
                        sValue = ResourceLoader.LoadString("str_noncalculated")
                    End If
                Case CVGridControlField.Dynamic
                    If element.HasFormula Then
                        sValue = ResourceLoader.LoadString("str_yes")
                    Else
                        sValue = ResourceLoader.LoadString("str_no")
                    End If
                Case CVGridControlField.Format
                    Select Case element.DataType
                        Case ecv_FieldType.Date
                            sValue = ResourceLoader.LoadString("str_date")
                        Case ecv_FieldType.Integer, ecv_FieldType.SmallInteger, ecv_FieldType.Single, ecv_FieldType.Double
                            If element.IsBoolean Then
                                sValue = ResourceLoader.LoadString("str_yesno")
                            Else
                                sValue = ResourceLoader.LoadString("str_number")
                            End If
                        Case ecv_FieldType.OID
                            sValue = ResourceLoader.LoadString("str_oid")
                        Case ecv_FieldType.Blob
                            sValue = ResourceLoader.LoadString("str_blob")
                        Case ecv_FieldType.Geometry
                            sValue = ResourceLoader.LoadString("str_geometry")
                        Case ecv_FieldType.String
                            sValue = ResourceLoader.LoadString("str_string")
                    End Select
            End Select
            If iColPos = 0 Then
                item.Text = sValue
            Else
                item.SubItems.Add(sValue)
            End If
        Next
        Return item
    End Function

    Private Sub RefreshFromDataScenario()
        Dim element As ICVScenario

        SyncLock _Data.SyncRoot
            For Each element In _Data
                _List.Items.Add(SetScenario(New ListViewItem, element))
            Next element
        End SyncLock
    End Sub

    ''' <summary>
    ''' Scenarios fill only Name, Description and ID cells.
    ''' </summary>
    Private Function SetScenario(ByVal item As ListViewItem, ByVal element As ICVScenario) As ListViewItem
        Dim iColPos As Integer
        Dim field As CVGridControlField
        Dim sValue As String

        item.SubItems.Clear()
        item.Tag = element

        For iColPos = 0 To _ColumnFields.Length - 1
            sValue = ""
            field = _ColumnFields(iColPos)
            Select Case field
                Case CVGridControlField.Name
                    sValue = element.Name
                Case CVGridControlField.Description
                    sValue = element.Description
                Case CVGridControlField.ID
                    sValue = element.ID.ToString
            End Select
            item.ImageIndex = _ImageIndices.Item(_DataType)
            If iColPos = 0 Then
                item.Text = sValue
            Else
                item.SubItems.Add(sValue)
            End If
        Next
        Return item
    End Function

    Private Sub RefreshFromDataLayer()
        Dim element As ICVLayer

        SyncLock _Data.SyncRoot
            For Each element In _Data
                _List.Items.Add(SetLayer(New ListViewItem, element))
            Next element
        End SyncLock
    End Sub

    ''' <summary>
    ''' Dynamic layers use the next image, 6 + 1 = 7. Source joins the layer's source path and name.
    ''' Records asks the layer's dataset for its feature count. Geometry names the source type, or
    ''' the shape type for feature classes.
    ''' </summary>
    Private Function SetLayer(ByVal item As ListViewItem, ByVal element As ICVLayer) As ListViewItem
        Dim iColPos As Integer
        Dim field As CVGridControlField
        Dim sValue As String

        item.SubItems.Clear()
        item.Tag = element
        For iColPos = 0 To _ColumnFields.Length - 1
            sValue = ""
            field = _ColumnFields(iColPos)
            Select Case field
                Case CVGridControlField.Name
                    sValue = element.Name
                Case CVGridControlField.ID
                    sValue = element.ID.ToString
                Case CVGridControlField.Source
                    sValue = StringMod.AppendPath(element.SourcePath(), element.SourceName())
                Case CVGridControlField.HasCalculations
                    If element.IsDynamic Then
                        sValue = ResourceLoader.LoadString("str_yes")
                    Else
                        sValue = ResourceLoader.LoadString("str_no")
                    End If
                Case CVGridControlField.Dynamic
                    If element.IsDynamic Then
                        sValue = ResourceLoader.LoadString("str_yes")
                    Else
                        sValue = ResourceLoader.LoadString("str_no")
                    End If
                Case CVGridControlField.Records
                    Select Case element.SourceType
                        Case ecv_DatasetType.FeatureClass, _
                             ecv_DatasetType.TableClass, _
                             ecv_DatasetType.CAD
                            ' Only feature classes, tables and CAD sources are counted. Any
                            ' exception during the query shows the unknown text instead of failing
                            ' the whole refresh. Raster and TIN sources leave the cell empty.
                            Try
                                Dim sdoe As ICVDatasetEdit
                                sdoe = ArcHelper.QueryDataset(element.GetArcLayer(""))
                                sValue = sdoe.ARFeatureCount.ToString()
                            Catch ex As Exception
                                sValue = ResourceLoader.LoadString("str_unknown")
                            End Try
                        Case ecv_DatasetType.Raster
                        Case ecv_DatasetType.TIN
                        Case Else
                            sValue = ResourceLoader.LoadString("str_unknown")
                    End Select
                Case CVGridControlField.Geometry
                    Try
                        Select Case element.SourceType
                            Case ecv_DatasetType.CAD
                                sValue = ResourceLoader.LoadString("str_cad")
                            Case ecv_DatasetType.FeatureClass
                                Select Case element.GeometryType
                                    Case ecv_GeometryType.MultiPoint
                                        sValue = ResourceLoader.LoadString("str_multipoint")
                                    Case ecv_GeometryType.Point
                                        sValue = ResourceLoader.LoadString("str_point")
                                    Case ecv_GeometryType.Polygon
                                        sValue = ResourceLoader.LoadString("str_polygon")
                                    Case ecv_GeometryType.Polyline
                                        sValue = ResourceLoader.LoadString("str_polyline")
                                    Case Else
                                        sValue = ResourceLoader.LoadString("str_other")
                                End Select
                            Case ecv_DatasetType.Raster
                                sValue = ResourceLoader.LoadString("str_raster")
                            Case ecv_DatasetType.TableClass
                                sValue = ResourceLoader.LoadString("str_table")
                            Case ecv_DatasetType.TIN
                                sValue = ResourceLoader.LoadString("str_tin")
                            Case ecv_DatasetType.Unknown
                                sValue = ResourceLoader.LoadString("str_unknown")
                            Case Else
                                sValue = ResourceLoader.LoadString("str_unknown")
                        End Select
                    Catch ex As Exception
                        sValue = ResourceLoader.LoadString("str_unknown")
                    End Try
                Case CVGridControlField.CreateDate
                Case CVGridControlField.Changeable
                Case CVGridControlField.Subtitle
                Case CVGridControlField.Type
            End Select
            If element.IsDynamic Then
                item.ImageIndex = _ImageIndices.Item(_DataType) + 1
            Else
                item.ImageIndex = _ImageIndices.Item(_DataType)
            End If
            If iColPos = 0 Then
                item.Text = sValue
            Else
                item.SubItems.Add(sValue)
            End If
        Next
        Return item
    End Function

    Private Sub RefreshFromDataAlert()
        Dim element As ICVAlert

        SyncLock _Data.SyncRoot
            For Each element In _Data
                _List.Items.Add(SetAlert(New ListViewItem, element))
            Next element
        End SyncLock
    End Sub

    ''' <summary>
    ''' Alerts show their name, the name and type of the component they are linked to, and their
    ''' condition text.
    ''' </summary>
    Private Function SetAlert(ByVal item As ListViewItem, ByVal element As ICVAlert) As ListViewItem
        Dim iColPos As Integer
        Dim field As CVGridControlField
        Dim sValue As String

        item.SubItems.Clear()
        item.Tag = element
        For iColPos = 0 To _ColumnFields.Length - 1
            sValue = ""
            field = _ColumnFields(iColPos)
            Select Case field
                Case CVGridControlField.Name
                    sValue = element.Name
                Case CVGridControlField.AnalysisComponent
                    sValue = element.LinkElement.Name
                Case CVGridControlField.AnalysisComponentType
                    Select Case element.LinkElement.ComponentType
                        Case ecv_ComponentType.Attribute
                            sValue = ResourceLoader.LoadString("str_attribute", True)
                        Case ecv_ComponentType.Assumption
                            sValue = ResourceLoader.LoadString("str_assumption", True)
                        Case ecv_ComponentType.Indicator
                            sValue = ResourceLoader.LoadString("str_indicator", True)
                        Case Else
                            sValue = "UH OH!"
                    End Select
                Case CVGridControlField.Conditions
                    sValue = element.ConditionString
            End Select
            item.ImageIndex = _ImageIndices.Item(_DataType)
            If iColPos = 0 Then
                item.Text = sValue
            Else
                item.SubItems.Add(sValue)
            End If
        Next
        Return item
    End Function

#End Region

    ''' <summary>
    ''' Places the column controls again over _SelectedItem, the row they were loaded from, after
    ''' scrolling, resizing or a refresh has moved it.
    ''' </summary>
    Private Sub RedisplayControls()
        If Not _SelectedItem Is Nothing Then
            DisplayControls(_SelectedItem)
        End If
    End Sub

    ''' <summary>
    ''' In Row orientation, the columns are walked in display order. Each control's left edge is the
    ''' row's left edge plus the widths of the columns shown before it. For example, order [0,2,1],
    ''' widths 100, 60 and 80, and a row scrolled to left -20 put column 0 at -20, column 2 at 80
    ''' and column 1 at 160. Each control takes its column's width and the row's top and height.
    ''' </summary>
    Private Sub DisplayControls(ByVal item As ListViewItem)
        Dim iColPos As Integer
        Dim iColumn As Integer
        Dim collColumnOrder As ArrayList
        Dim column As windows.forms.ColumnHeader
        Dim ctl As Control
        Dim rectBounds As Rectangle
        Dim iLeft As Integer

        collColumnOrder = _List.GetColumnOrder()
        ' The row bounds are relative to the list's client area and already include horizontal
        ' scrolling, which is why a scrolled row can have a negative left edge.
        rectBounds = item.GetBounds(ItemBoundsPortion.Entire)

        iColPos = 0
        iLeft = rectBounds.Left

        Select Case _ControlOrientation
            Case CVGridControlOrientation.Row
                For Each column In _List.Columns
                    iColumn = CType(collColumnOrder.Item(iColPos), Integer)
                    ctl = _Controls(iColumn)
                    If Not ctl Is Nothing Then
                        ctl.Left = iLeft
                        ctl.Width = _List.GetColumnWidth(iColumn)
                        ctl.Top = rectBounds.Top
                        ctl.Height = rectBounds.Height
                        ctl.Visible = True
                    End If
                    iLeft = iLeft + _List.GetColumnWidth(iColumn)
                    iColPos += 1
                Next
            Case Else
                For Each column In _List.Columns
                    iColumn = CType(collColumnOrder.Item(iColPos), Integer)
                Next
        End Select
    End Sub


    ''' <summary>
    ''' Hides every control slot that holds one, whichever columns currently exist.
    ''' </summary>
    Private Sub HideControls()
        Dim ctl As System.Windows.Forms.Control

        For Each ctl In _Controls
            If Not ctl Is Nothing Then
                ctl.Visible = False
            End If
        Next ctl
    End Sub

    ''' <summary>
    ''' Copies each column control's value back into the cell with the same index, so control i
    ''' always maps to cell i. Cells without a control keep their text.
    ''' </summary>
    Private Sub GetControlValues(ByVal item As ListViewItem)
        Dim iCol As Integer
        Dim iControl As Integer

        For iCol = 0 To item.SubItems.Count - 1
            iControl = iCol
            GetControlValue(item, iCol, iControl)
        Next iCol
    End Sub

    ''' <summary>
    ''' Button and combo controls give their text back, and a check box gives "True" or "False".
    ''' </summary>
    Private Sub GetControlValue(ByVal item As ListViewItem, ByVal iSubItem As Integer, ByVal iControl As Integer)
        Dim ctl As Control
        Dim sText As String

        ctl = _Controls(iControl)
        If Not ctl Is Nothing Then
            Select Case _ControlTypes(iControl)
                Case CVGridControlType.Button, CVGridControlType.Combo
                    sText = ctl.Text
                Case CVGridControlType.CheckBox
                    If CType(ctl, CheckBox).Checked Then
                        sText = "True"
                    Else
                        sText = "False"
                    End If
            End Select
            If Not item.SubItems.Item(iSubItem) Is Nothing Then
                item.SubItems.Item(iSubItem).Text = sText
            End If
        End If
    End Sub

    ''' <summary>
    ''' Loads each cell's text into the control with the same index; the reverse of
    ''' GetControlValues.
    ''' </summary>
    Private Sub SetControlValues(ByVal item As ListViewItem)
        Dim iCol As Integer
        Dim iControl As Integer

        For iCol = 0 To item.SubItems.Count - 1
            iControl = iCol
            SetControlValue(item, iCol, iControl)
        Next iCol
    End Sub

    Private Sub SetControlValue(ByVal item As ListViewItem, ByVal iSubItem As Integer, ByVal iControl As Integer)
        Dim ctl As Control
        Dim sText As String

        If Not item.SubItems.Item(iSubItem) Is Nothing Then
            sText = item.SubItems.Item(iSubItem).Text
        End If
        ctl = _Controls(iControl)
        If Not ctl Is Nothing Then
            Select Case _ControlTypes(iControl)
                Case CVGridControlType.Button, CVGridControlType.Combo
                    ctl.Text = sText
                Case CVGridControlType.CheckBox
                    ' "True", "False" and numeric text are accepted, so "1" checks the box and
                    ' "0" clears it. Any other text, including an empty cell, clears the box.
                    Dim bVal As Boolean
                    Dim dVal As Double
                    If Not Boolean.TryParse(sText, bVal) Then
                        bVal = Double.TryParse(sText, dVal) AndAlso dVal <> 0
                    End If
                    CType(ctl, CheckBox).Checked = bVal
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Finds the child control under the point, converts the point into that control's coordinates
    ''' via screen coordinates, and sends it a left-button press and release.
    ''' </summary>
    Private Sub SendControlClick(ByVal pt As Point)
        Dim ctl As Control
        Dim ctlpt As Point

        ctl = _List.GetChildAtPoint(pt)
        If Not ctl Is Nothing Then
            ctlpt = ctl.PointToClient(_List.PointToScreen(pt))
            CVListView.SendLButtonDown(ctl.Handle, ctlpt)
            CVListView.SendLButtonUp(ctl.Handle, ctlpt)
        End If
        _List.ToString()
    End Sub

    ''' <summary>
    ''' After the base and list repaint, the column controls are placed again, since row positions
    ''' may have changed.
    ''' </summary>
    Public Overrides Sub Refresh()
        MyBase.Refresh()

        _List.Refresh()
        RedisplayControls()
    End Sub

    ''' <summary>
    ''' Keeps the list filling the whole control.
    ''' </summary>
    Private Sub CVGridControl_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        _List.Width = Me.Width
        _List.Height = Me.Height
    End Sub

    ''' <summary>
    ''' With the button up, a drag in progress ends and the controls reappear over the dragged row.
    ''' With the button down and no drag, a drag starts only when a row is selected and this is not
    ''' the first move since the press. While dragging, the controls are hidden and the whole
    ''' selection moves by the gap between the dragged row and the row under the pointer.
    ''' </summary>
    Private Sub _List_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _List.MouseMove
        If (e.Button And MouseButtons.Left) = 0 Then
            If _Dragging Then
                DisplayControls(_DragItem)
                _DragItem = Nothing
                _Dragging = False
            End If
        Else
            If Not _Dragging Then
                If (_List.SelectedItems.Count > 0) And Not _bMouseDown Then
                    StartDrag(_DragItem)
                End If
            Else
                Dim item As ListViewItem

                HideControls()
                item = _List.GetItemAt(e.X, e.Y)
                If Not item Is Nothing Then
                    If Not item Is _DragItem Then
                        Dim bUp As Boolean

                        bUp = item.Index < _DragItem.Index

                        _List.BeginUpdate()

                        If bUp Then
                            ' Row distances set the move size. For example, dragging the row at 7
                            ' over the row at 4 moves the selection up by 3.
                            MoveSelectionUp(_DragItem.Index - item.Index)
                        Else
                            MoveSelectionDown(item.Index - _DragItem.Index)
                        End If
                        _List.EnsureVisible(_DragItem.Index)

                        _List.EndUpdate()

                    End If
                End If
            End If
        End If
        ' Cleared on every move, so only the first move after a press is blocked from starting a
        ' drag.
        _bMouseDown = False
    End Sub

    Private Sub _List_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles _List.Click
        Dim pt As Point

        ' Click carries no coordinates, so the current mouse position is converted into list
        ' coordinates.
        pt = _List.PointToClient(MousePosition())
        SendControlClick(pt)
    End Sub

    ''' <summary>
    ''' Records the pressed row as the drag candidate and as _iClicked, then raises ItemMouseDown
    ''' and switches the column controls to it. A press on empty space reports -1 and leaves the
    ''' controls and drag candidate alone.
    ''' </summary>
    Private Sub _List_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles _List.MouseDown
        Dim I As System.Windows.Forms.ListViewItem

        _bMouseDown = True
        I = _List.GetItemAt(e.X, e.Y)
        If I Is Nothing Then
            _iClicked = -1
            RaiseEvent ItemMouseDown(-1)
        Else
            _iClicked = I.Index
            _DragItem = I
            RaiseEvent ItemMouseDown(I.Index)
            SelectItem(I)
        End If

    End Sub

    ''' <summary>
    ''' Forwards the list's check event with this control as sender.
    ''' </summary>
    Private Sub _List_ItemCheck(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles _List.ItemCheck
        RaiseEvent ItemCheck(Me, e)
    End Sub

    ''' <summary>
    ''' Writes pending edits from the column controls into the row when focus leaves this control.
    ''' </summary>
    Private Sub CVGridControl_Leave(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Leave
        If Not (_SelectedItem Is Nothing) Then
            GetControlValues(_SelectedItem)
        End If
    End Sub

    ''' <summary>
    ''' Keyboard navigation changes the selection without a mouse press, so the column controls are
    ''' synced to the list's selection before the key reaches this control's own handlers.
    ''' </summary>
    Private Sub _List_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles _List.KeyDown
        If _List.SelectedItems.Count > 0 Then
            SelectItem(_List.SelectedItems(0))
        Else
            SelectItem(Nothing)
        End If
        Me.OnKeyDown(e)
    End Sub

    ''' <summary>
    ''' Same sync as on key down, so the controls follow the selection after the list has handled
    ''' the key.
    ''' </summary>
    Private Sub _List_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles _List.KeyUp
        If _List.SelectedItems.Count > 0 Then
            SelectItem(_List.SelectedItems(0))
        Else
            SelectItem(Nothing)
        End If
        Me.OnKeyUp(e)
    End Sub

    ''' <summary>
    ''' A header click sorts by that column, toggling direction on repeated clicks.
    ''' </summary>
    Private Sub _List_ColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles _List.ColumnClick
        MySortItems(e.Column)
    End Sub

    Private Sub _List_HorizontalScroll(ByVal iScrollPos As Integer) Handles _List.HorizontalScroll
        RedisplayControls()
    End Sub

    ''' <summary>
    ''' Moves the controls to the new column widths, then reports the column's current width.
    ''' </summary>
    Private Sub _List_ColumnHeaderSizing(ByVal iColumn As Integer) Handles _List.ColumnHeaderSizing
        RedisplayControls()
        RaiseEvent ColumnSizing(iColumn, _List.GetColumnWidth(iColumn))
    End Sub

    ''' <summary>
    ''' Column order changed, so the controls are placed again in the new display order.
    ''' </summary>
    Private Sub _List_ColumnHeaderEndDrag(ByVal iColumn As Integer) Handles _List.ColumnHeaderEndDrag
        RedisplayControls()
        RaiseEvent ColumnsReordered()
    End Sub

    Private Sub _List_HelpRequested(ByVal sender As Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs) Handles _List.HelpRequested
        MyBase.OnHelpRequested(hlpevent)
    End Sub

    ''' <summary>
    ''' Reports the double-clicked row index, or -1 when no row was under the pointer.
    ''' </summary>
    Private Sub _List_ItemDoubleClick(ByVal item As System.Windows.Forms.ListViewItem) Handles _List.ItemDoubleClick
        If item Is Nothing Then
            RaiseEvent ItemDoubleClick(-1)
        Else
            RaiseEvent ItemDoubleClick(item.Index)
        End If
    End Sub

    ''' <summary>
    ''' Prefers the row under the last mouse press. An index past the end, for example after a
    ''' filter, is reset to -1. When that row is selected, its index is reported. Otherwise the
    ''' first selected index is reported, and nothing is raised when no row is selected. While
    ''' _iClicked is -1, ItemSelect(-1) is raised even if the keyboard has selected a row.
    ''' </summary>
    Private Sub _List_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _List.SelectedIndexChanged
        If _iClicked >= _List.Items.Count Then _iClicked = -1
        If _iClicked = -1 Then
            RaiseEvent ItemSelect(_iClicked)
        Else
            If _List.Items.Item(_iClicked).Selected Then
                RaiseEvent ItemSelect(_iClicked)
            Else
                If _List.SelectedItems.Count > 0 Then
                    RaiseEvent ItemSelect(_List.SelectedIndices(0))
                End If
            End If
        End If
    End Sub

    Protected Overloads Overrides Sub OnPaint(ByVal e As System.Windows.Forms.PaintEventArgs)
        MyBase.OnPaint(e)
    End Sub

#End Region
End Class
