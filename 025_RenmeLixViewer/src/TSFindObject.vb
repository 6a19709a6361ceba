''' <summary>
''' Modeless or modal window that lets the user pick one used component of an analysis, narrowing
''' the list by type, category, layer and a name substring. OnLoad fills the three combo boxes while
''' _bLoading mutes their change handlers, then ListObjects runs GetObjects to build _Objects and
''' FilterByName to show it; any later combo change repeats that chain, while typing in txtName only
''' reruns FilterByName. Without a graph editor the form acts as a dialog that closes with OK and
''' exposes the choice through Component; with one it stays open and highlights the chosen component
''' in the diagram.
''' </summary>
Friend Class TSFindObject

    Public Sub New(ByVal analysis As ICVAnalysis)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Initialize(analysis)
    End Sub

#Region " Class Variables "

    ''' <summary>
    ''' Used components found by the last GetObjects call; FilterByName rebuilds the list view from
    ''' this when it cannot just narrow the current items.
    ''' </summary>
    Private _Objects As System.Collections.ArrayList = New System.Collections.ArrayList
    Private _Analysis As ICVAnalysis
    ''' <summary>
    ''' True while OnLoad fills the combo boxes, so setting their SelectedIndex does not trigger a
    ''' reload before every list is ready.
    ''' </summary>
    Private _bLoading As Boolean
    ''' <summary>
    ''' Kept parallel to cboType.Items: the enum at index i is the type shown at combo index i,
    ''' which is how GetObjects turns the selected index into a type.
    ''' </summary>
    Private _ComponentTypes As System.Collections.ArrayList = New System.Collections.ArrayList
    ''' <summary>
    ''' Lowercased name filter last applied to the list view, or Nothing to force a full rebuild on
    ''' the next FilterByName call.
    ''' </summary>
    Private _sOldName As String
    ''' <summary>
    ''' Component chosen by the last Find, or Nothing; OnClosing uses Nothing to mark the dialog as
    ''' cancelled.
    ''' </summary>
    Private _Component As ICVAnalysisComponent
    Private _GraphEditor As CVGraphEditorControl
    Private _Owner As System.Windows.Forms.Form

#End Region ' Class Variables

#Region " Properties "

    Public ReadOnly Property Component() As ICVAnalysisComponent
        Get
            Return _Component
        End Get
    End Property

    Public Property GraphEditor() As RenmeLix.Viewer.CVGraphEditorControl
        Get
            Return _GraphEditor
        End Get
        Set(ByVal Value As RenmeLix.Viewer.CVGraphEditorControl)
            _GraphEditor = Value
        End Set
    End Property

    Public Property OwnerWindow() As System.Windows.Forms.Form
        Get
            Return _Owner
        End Get
        Set(ByVal Value As System.Windows.Forms.Form)
            _Owner = Value
        End Set
    End Property

#End Region ' Properties

#Region " Functions "

    Private Sub Initialize(ByVal analysis As ICVAnalysis)
        _Analysis = analysis
    End Sub ' Initialize

    Private Sub ListTypes()
        cboType.Items.Clear()
        cboType.Items.Add("All Analysis Components")
        ' Index 0 is All, which GetObjects treats as no type filter by testing SelectedIndex > 0.
        _ComponentTypes.Add(ecv_ComponentType.All)
        cboType.Items.Add("Alerts")
        _ComponentTypes.Add(ecv_ComponentType.Alert)
        cboType.Items.Add("Assumptions")
        _ComponentTypes.Add(ecv_ComponentType.Assumption)
        cboType.Items.Add("Attributes")
        _ComponentTypes.Add(ecv_ComponentType.Attribute)
        cboType.Items.Add("Charts")
        _ComponentTypes.Add(ecv_ComponentType.Chart)
        cboType.Items.Add("Layers")
        _ComponentTypes.Add(ecv_ComponentType.Layer)
        cboType.Items.Add("Indicators")
        _ComponentTypes.Add(ecv_ComponentType.Indicator)
        cboType.SelectedIndex = 0
    End Sub ' ListTypes

    Private Sub ListCategories()
        cboCategory.Items.Add("All Categories")
        Dim sCategoryName As String
        ' Index 0 stays "All Categories", so a category's combo index is one past its place in
        ' CategoryNames, and GetObjects looks the category up by its text.
        For Each sCategoryName In _Analysis.Categories.CategoryNames
            cboCategory.Items.Add(sCategoryName)
        Next
        cboCategory.SelectedIndex = 0
    End Sub ' ListCategories

    Private Sub ListLayers()
        cboLayer.Items.Add("All Layers")
        Dim ClayerCur As ICVLayer
        For Each ClayerCur In _Analysis.Layers
            ' Only layers that GUIHelper.IsUsed accepts are offered, matching the used-only rule
            ' GetObjects applies to the result.
            If GUIHelper.IsUsed(ClayerCur) Then
                cboLayer.Items.Add(ClayerCur.Name)
            End If
        Next
        cboLayer.SelectedIndex = 0
    End Sub ' ListLayers

    Private Sub GetObjects()
        Dim ComponentCur As ICVAnalysisComponent
        Dim Objects As System.Collections.ArrayList
        Dim Type As ecv_ComponentType

        ' With a specific type, the type picks the source collection; with All, the layer and
        ' category choices do instead.
        If cboType.SelectedIndex > 0 Then
            ' Get the initial list of objects based on the type
            Type = CType(_ComponentTypes(cboType.SelectedIndex), ecv_ComponentType)
            Select Case Type
                Case ecv_ComponentType.Alert
                    Objects = New System.Collections.ArrayList(_Analysis.Alerts)
                Case ecv_ComponentType.Assumption
                    Objects = New System.Collections.ArrayList(_Analysis.Assumptions)
                Case ecv_ComponentType.Attribute
                    ' In the typed path the layer choice matters only for attributes: picking
                    ' Attributes plus a layer lists that layer's attributes alone.
                    If cboLayer.SelectedIndex > 0 Then
                        Objects = New System.Collections.ArrayList(_Analysis.Layers( _
                            cboLayer.Text).Attributes)
                    Else
                        Objects = New System.Collections.ArrayList(_Analysis.Attributes)
                    End If
                Case ecv_ComponentType.Chart
                    Objects = New System.Collections.ArrayList(_Analysis.Charts)
                Case ecv_ComponentType.Indicator
                    Objects = New System.Collections.ArrayList(_Analysis.Indicators)
                Case ecv_ComponentType.Layer
                    Objects = New System.Collections.ArrayList(_Analysis.Layers)
            End Select

            ' Filter by category
            If cboCategory.Enabled AndAlso cboCategory.SelectedIndex > 0 Then
                ' The category filter runs on the already type-selected list and is skipped while
                ' cboCategory is disabled.
                Objects = New System.Collections.ArrayList(_Analysis.Categories( _
                    cboCategory.Text).Filter(Objects))
            End If
        Else
            ' Get the initial list of objects based on the layer
            If cboLayer.SelectedIndex > 0 Then
                Objects = New System.Collections.ArrayList( _
                    _Analysis.Layers(cboLayer.Text).Attributes)
                ' Despite the fact that assumptions, attributes and indicators could 
                ' be based on a layer, do NOT filter by layer since they do NOT get 
                ' included in the Layers collection and cannot be deleted as "used".
                ' Filter by category
            ElseIf cboCategory.SelectedIndex > 0 Then
                ' With no type or layer chosen but a category set, only assumptions, attributes
                ' and indicators are gathered before the category filter, so alerts, charts and
                ' layers never show up under a category in this path.
                Objects = New System.Collections.ArrayList()
                Objects.AddRange(_Analysis.Assumptions)
                Objects.AddRange(_Analysis.Attributes)
                Objects.AddRange(_Analysis.Indicators)
                Objects = New System.Collections.ArrayList(_Analysis.Categories( _
                    cboCategory.Text).Filter(Objects))
            Else
                ' Get the initial list of objects
                Objects = New System.Collections.ArrayList()
                Objects.AddRange(_Analysis.Alerts)
                Objects.AddRange(_Analysis.Assumptions)
                Objects.AddRange(_Analysis.Attributes)
                Objects.AddRange(_Analysis.Charts)
                Objects.AddRange(_Analysis.Layers)
                Objects.AddRange(_Analysis.Indicators)
            End If
        End If

        ' Remove all of the unused items
        _Objects = New System.Collections.ArrayList()
        ' Every path ends here, so a component shows only when GUIHelper.IsUsed accepts it; for
        ' example, five attributes of which two are used give _Objects a count of two.
        For Each ComponentCur In Objects
            If GUIHelper.IsUsed(ComponentCur) Then
                _Objects.Add(ComponentCur)
            End If
        Next
    End Sub ' GetObjects

    Private Sub ListObjects()
        Try
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
            GetObjects()
            ' Clearing the old name makes FilterByName take its full rebuild branch, since the
            ' current list view no longer matches the new _Objects.
            _sOldName = Nothing
            FilterByName()
        Catch ex As Exception
            ' Any exception from building the list leaves the list view as it was; Finally still
            ' restores the cursor.
            Exit Sub
        Finally
            System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
        End Try
    End Sub ' ListObjects

    Private Sub FilterByName()
        Dim sName As String = txtName.Text.ToLower()
        Dim ItemCur As ListViewItem
        Dim bListAll As Boolean

        ' An empty filter lists every object in _Objects without a substring test.
        If sName = "" Then
            bListAll = True
        End If

        ' Only filter items that were already filtered
        If Not (_sOldName Is Nothing) AndAlso sName.Length >= _sOldName.Length AndAlso _
            sName.Substring(0, _sOldName.Length) = _sOldName.ToLower() Then
            Dim remove As ArrayList = New ArrayList()
            For Each ItemCur In lstObjects.Items
                If ItemCur.Text.ToLower().IndexOf(sName) = -1 Then
                    remove.Add(ItemCur)
                End If
            Next
            For Each ItemCur In remove
                ' removing an item disturbs the enumerator above
                ' (no error, but not all items get visited)
                lstObjects.Items.Remove(ItemCur)
            Next
        Else
            ' Move the objects into the display
            lstObjects.Items.Clear()
            Dim ComponentCur As ICVAnalysisComponent
            For Each ComponentCur In _Objects
                ' Matching is a case-insensitive substring test, so "lay" matches a component
                ' named "Population Layer".
                If bListAll OrElse ComponentCur.Name.ToLower().IndexOf(sName) >= 0 Then
                    ItemCur = lstObjects.Items.Add(ComponentCur.Name)
                    ItemCur.Tag = ComponentCur
                    ' The second column shows the component type's enum name; Tag keeps the
                    ' component itself for btnFind_Click.
                    ItemCur.SubItems.Add(ComponentCur.ComponentType.ToString())
                End If
            Next
        End If

        _sOldName = sName
    End Sub ' FilterByName

#End Region ' Functions

#Region " Overrides "

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)

        ' Without a graph editor the form is a pick-and-close dialog, so the button cancels; with
        ' one it only closes the window.
        If _GraphEditor Is Nothing Then
            btnCancel.Text = ResourceLoader.LoadString("btn_cancel")
        Else
            btnCancel.Text = ResourceLoader.LoadString("btn_close")
        End If

        If Not (_Owner Is Nothing) Then
            ' Places the window at the owner's top-left corner rather than the default position.
            Me.Location = New System.Drawing.Point(_Owner.Left, _Owner.Top)
        End If

        Me._bLoading = True
        ListCategories()
        ListLayers()
        ListTypes()
        Me._bLoading = False
        ' One load after all combos hold their default selections, instead of one per combo.
        ListObjects()
    End Sub ' OnLoad

    Protected Overrides Sub OnClosing(ByVal e As System.ComponentModel.CancelEventArgs)
        ' Any close without a chosen component, including the title-bar close box, reports Cancel
        ' to the caller.
        If _Component Is Nothing Then
            DialogResult = System.Windows.Forms.DialogResult.Cancel
        End If
        MyBase.OnClosing(e)
    End Sub

#End Region ' Overrides

#Region " Event Handlers "

    Private Sub btnFind_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnFind.Click
        Dim ItemCur As ListViewItem

        If lstObjects.SelectedItems.Count > 0 Then
            ItemCur = lstObjects.SelectedItems(0)
            ' The list item's Tag holds the component stored by FilterByName.
            _Component = ItemCur.Tag
            If _GraphEditor Is Nothing Then
                DialogResult = System.Windows.Forms.DialogResult.OK
                ' Dialog mode: the caller reads the choice from Component after the OK result.
                Me.Close()
            ElseIf Not _GraphEditor.HighlightObject(_Component, System.Drawing.Color.Orange) Then
                CVMessageBox.Show(Me, "That component is not contained in the current diagram.",
                  "Find Component", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Asterisk,
                  System.Windows.Forms.MessageBoxDefaultButton.Button1, Nothing, 400, False)
            End If
        End If
    End Sub

    Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub cboType_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboType.SelectedIndexChanged
        If Not _bLoading Then
            ListObjects()
        End If
    End Sub

    Private Sub cboCategory_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboCategory.SelectedIndexChanged
        If Not _bLoading Then
            ListObjects()
        End If
    End Sub

    Private Sub cboLayer_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboLayer.SelectedIndexChanged
        If Not _bLoading Then
            ListObjects()
        End If
    End Sub

    Private Sub txtName_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtName.TextChanged
        If Not _bLoading Then
            FilterByName()
        End If
    End Sub

    Private Sub lstObjects_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstObjects.SelectedIndexChanged
        ' Find is enabled only while an item is selected, which btnFind_Click and the double-click
        ' handler both depend on.
        If lstObjects.SelectedItems.Count = 0 Then
            btnFind.Enabled = False
        Else
            btnFind.Enabled = True
        End If
    End Sub

    Private Sub lstObjects_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstObjects.DoubleClick
        ' A double-click acts like Find only when an item is selected, reusing the same
        ' dialog-or-highlight logic.
        If btnFind.Enabled Then
            btnFind_Click(btnFind, EventArgs.Empty)
        End If
    End Sub

#End Region ' Event Handlers

End Class
