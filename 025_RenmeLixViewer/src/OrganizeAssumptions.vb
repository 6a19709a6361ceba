' Dialog that lets the user pick and order assumptions of an analysis. Three drop-downs narrow the
' list: by category, by an indicator's precedents and by the precedents of an attribute that has a
' formula. The caller sets the filter properties, and optionally Assumptions, before showing the
' form. The Load handler fills the drop-downs, runs Filter once and only then marks the form
' loaded, so later drop-down changes refilter. _Assumptions and the list view rows stay
' index-aligned through every rebuild and move, and OK copies the checked rows, in display order,
' into the list that the Assumptions property returns.
Imports RenmeLix.Platform.Controls

Friend Class OrganizeAssumptions

    ''' <summary>
    ''' Set only while the Load handler fills the drop-downs, so any Filter call made in that window
    ''' does nothing.
    ''' </summary>
    Private _bHoldFilter As Boolean = False
    Private _Attribute As ICVAttribute
    Private _Indicator As ICVIndicator
    Private _sCategory As String
    ''' <summary>
    ''' Assumptions currently shown, in row order; entry i is the assumption behind list view row i,
    ''' which CheckListItems, FilterCheckedAssumptions and the move methods rely on.
    ''' </summary>
    Private _Assumptions As ArrayList
    ''' <summary>
    ''' Holds the caller's preselected assumptions until the first Filter clears it, and after OK
    ''' holds the user's checked assumptions in display order; the Assumptions property returns this
    ''' same list object.
    ''' </summary>
    Private _Checked As New ArrayList
    ''' <summary>
    ''' Becomes True only after the first Filter in Load, which switches Filter from OrderListItems
    ''' to a plain redisplay and lets the drop-down handlers refilter.
    ''' </summary>
    Private _bLoaded As Boolean = False
    ''' <summary>
    ''' True when the caller supplied a checked set; CheckListItems honours it once and then resets
    ''' it, so later refilters check every row.
    ''' </summary>
    Private _bUserChecked As Boolean
    Private _Analysis As ICVAnalysis
    ''' <summary>
    ''' Keeps lstAssumptions_ItemCheck from reacting to the Checked changes it makes itself.
    ''' </summary>
    Private _bIgnoreCheck As Boolean = False


    Public Sub New(ByVal analysis As ICVAnalysis)
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        Initialize(analysis)
    End Sub

    Private Sub Initialize(ByVal analysis As ICVAnalysis)
        _Analysis = analysis
        Me.Icon = ResourceLoader.LoadIcon("AnalysisViewer.ico")

        Me.BackColor = ResourceLoader.GetColor("formbg")
        Me.Text = ResourceLoader.LoadString("title_organizeassumptions")
        Me.lblAsmpTitle.Text = ResourceLoader.LoadString("title_showassumptionsthat")
        Me.lblCategory.Text = ResourceLoader.LoadString("str_incategory")
        Me.lblIndicator.Text = ResourceLoader.LoadString("str_affectindicator")
        Me.lblAttribute.Text = ResourceLoader.LoadString("str_affectattribute")
        Me.lblSpecific.Text = ResourceLoader.LoadString("str_selectspecificassumptions")
        Me.colAssumption.Text = ResourceLoader.LoadString("str_assumption")
        Me.btnOK.Text = ResourceLoader.LoadString("btn_ok")
        Me.btnCancel.Text = ResourceLoader.LoadString("btn_cancel")
    End Sub

    Private ReadOnly Property Analysis() As ICVAnalysis
        Get
            Return _Analysis
        End Get
    End Property

    Public Property Attribute() As ICVAttribute
        Get
            Return _Attribute
        End Get
        Set(ByVal Value As ICVAttribute)
            _Attribute = Value
            ' With no attribute, entry 0 (the All item added by PopulateAttributes) is chosen;
            ' nothing happens while the combo is still empty, as before Load.
            If _Attribute Is Nothing Then
                If cboAttribute.Items.Count > 0 Then cboAttribute.SelectedIndex = 0
            Else
                ' Before Load this only sets combo text; PopulateAttributes later reselects the
                ' entry by comparing references with _Attribute.
                cboAttribute.Text = _Attribute.Layer.Name + ":" + vbTab + _Attribute.Name
            End If
        End Set
    End Property

    Public Property Indicator() As ICVIndicator
        Get
            Return _Indicator
        End Get
        Set(ByVal Value As ICVIndicator)
            _Indicator = Value
            If _Indicator Is Nothing Then
                If cboIndicator.Items.Count > 0 Then cboIndicator.SelectedIndex = 0
            Else
                cboIndicator.Text = _Indicator.Name
            End If
        End Set
    End Property

    Public Property Category() As String
        Get
            Return _sCategory
        End Get
        Set(ByVal Value As String)
            _sCategory = Value
            ' An empty string means no category and maps to entry 0, the All item.
            If _sCategory.Length = 0 Then
                If cboCategory.Items.Count > 0 Then cboCategory.SelectedIndex = 0
            Else
                cboCategory.Text = _sCategory
            End If
        End Set
    End Property

    Public Property Assumptions() As ArrayList
        Get
            Return _Checked
        End Get
        Set(ByVal Value As ArrayList)
            ' Copies the caller's items rather than keeping their list, so _Checked can be cleared
            ' and refilled without touching the caller's list.
            _Checked.Clear()
            _Checked.AddRange(Value)
            _bUserChecked = True
            ' Before Load the set is only stored and applied by the first Filter; after Load the
            ' rows are reordered and rechecked at once.
            If _bLoaded Then
                OrderListItems()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Puts the checked assumptions ahead of the rest, then ShowAssumptions regroups by category
    ''' while keeping relative order, so checked ones end up first inside each category. Example:
    ''' shown [A, B, C] in one category with C checked gives [C, A, B].
    ''' </summary>
    Private Sub OrderListItems()
        Dim Assumption As ICVAssumption
        Dim AssumptionList As New ArrayList

        'Assemble a list of assumptions with the Checked assumptions first
        AssumptionList.AddRange(_Checked)
        For Each Assumption In _Assumptions
            If Not (AssumptionList.Contains(Assumption)) Then
                AssumptionList.Add(Assumption)
            End If
        Next

        _Assumptions = AssumptionList
        ShowAssumptions()
        CheckListItems()
    End Sub

    Private Sub Filter()
        'Filters assumptions by category, indicator, and attribute.
        'Called when any of drop-downs changes state
        If Not _bHoldFilter Then
            Dim AssumptionList As New ArrayList
            ' Index 0 in each drop-down is the All entry, so only a higher index narrows the list.
            If cboCategory.SelectedIndex > 0 Then
                AssumptionList = New ArrayList(Me.Analysis.Categories(cboCategory.Text).GetAssumptions)
            Else
                AssumptionList = New ArrayList(Analysis.Assumptions)
            End If
            If cboIndicator.SelectedIndex > 0 Then
                Dim Indicator As ICVIndicator = Analysis.Indicators(cboIndicator.Text)
                If Indicator IsNot Nothing Then
                    ' Keeps only assumptions found among the indicator's precedents, in the
                    ' existing order.
                    AssumptionList = Intersect(AssumptionList, Indicator.GetLinked(ecv_LinkType.Precedents, Nothing, ecv_ComponentType.All, False).GetComponentList)
                End If
            End If
            If cboAttribute.SelectedIndex > 0 Then
                ' Reads the attribute from the combo item itself rather than looking it up by
                ' text.
                Dim Attribute As ICVAttribute = CType(cboAttribute.SelectedItem, CVAttributeComboItem).Attribute
                AssumptionList = Intersect(AssumptionList, Attribute.GetLinked(ecv_LinkType.Precedents, Nothing, ecv_ComponentType.All, False).GetComponentList)
            End If
            _Assumptions = AssumptionList

            ' The first run, from Load, goes through OrderListItems so a preset checked set moves
            ' to the top; later runs redisplay in filter order.
            If Not _bLoaded Then
                OrderListItems()
            Else
                ShowAssumptions()
                CheckListItems()
            End If
            ' Clearing here drops the preset set after its one use, so afterwards _Checked only
            ' carries what OK builds.
            _Checked.Clear()
        End If
    End Sub

    Private Function Intersect(ByVal list1 As ArrayList, ByVal list2 As ArrayList) As ArrayList
        Dim CommonItems As New ArrayList
        ' Either list empty short-circuits to an empty result; otherwise list1's order is kept and
        ' each item is found in list2 by a linear search, so cost grows with the product of the
        ' two sizes.
        If list1.Count = 0 OrElse list2.Count = 0 Then
            Return CommonItems
        End If
        For Each Item As Object In list1
            If list2.Contains(Item) Then
                CommonItems.Add(Item)
            End If
        Next
        Return CommonItems
    End Function

    Private Sub ShowAssumptions()
        'After checking assumption list, arrange in categories and display in assumptions list
        Dim Assumption As ICVAssumption
        Dim Category As String
        Dim AssumptionList As New ArrayList
        lstAssumptions.Items.Clear()
        ' Rebuilds _Assumptions grouped in the analysis's category order; an assumption whose
        ' Category matches no listed name is dropped from both the list and the rows.
        For Each Category In Analysis.Categories.CategoryNames
            For Each Assumption In _Assumptions
                If (Assumption.Category = Category) Then
                    AssumptionList.Add(Assumption)
                End If
            Next
        Next
        _Assumptions = AssumptionList
        For Each Assumption In _Assumptions
            ' Every new row starts checked; CheckListItems then adjusts the states.
            lstAssumptions.Items.Add(Assumption.Name).Checked = True
        Next
    End Sub

    Private Sub CheckListItems()
        Dim Assumption As ICVAssumption
        Dim nIndex As Integer

        ' Guards a call made before any Filter has filled _Assumptions.
        If _Assumptions Is Nothing Then Return

        nIndex = 0
        For Each Assumption In _Assumptions
            'Determine whether to check each list item, based on the assumptions that were checked in the calling dialog
            If Not (_bUserChecked) OrElse (_Checked.Contains(Assumption)) Then
                lstAssumptions.Items(nIndex).Checked = True
            Else
                lstAssumptions.Items(nIndex).Checked = False
            End If
            nIndex += 1
        Next
        _bUserChecked = False
    End Sub

    Private Function FilterCheckedAssumptions() As Boolean
        _Checked.Clear()
        For Each Item As ListViewItem In lstAssumptions.Items
            If Item.Checked Then
                ' Uses the row index to reach the assumption, so the result follows the user's
                ' display order, including moves.
                _Checked.Add(_Assumptions(Item.Index))
            End If
        Next
        Return True
    End Function

    Private Sub OnOK()
        ' FilterCheckedAssumptions returns True on every path, so OK closes the dialog with an OK
        ' result.
        If Me.FilterCheckedAssumptions Then
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub OnHelp(ByVal iTopic As Integer)
        Call CVHtmlHelper.DisplayTopic(iTopic, 0)
    End Sub

    Private Sub OnCancel()
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub PopulateCategories()
        'Clear category list and fill with list of categories
        Dim Category As String
        Dim nSelectedIndex As Integer = 0
        cboCategory.Items.Clear()
        cboCategory.Items.Add(ResourceLoader.LoadString("str_all"))
        For Each Category In Analysis.Categories.CategoryNames
            ' Matched by string equality; the entry's index is the count before adding it, because
            ' entry 0 is All. No match leaves All selected.
            If (Category = _sCategory) Then
                nSelectedIndex = cboCategory.Items.Count
            End If
            cboCategory.Items.Add(Category)
        Next
        ' Setting SelectedIndex fires cboCategory_SelectedIndexChanged, which resyncs _sCategory
        ' but skips Filter while _bLoaded is False.
        cboCategory.SelectedIndex = nSelectedIndex
    End Sub

    Private Sub PopulateIndicators()
        'Clear indicator list and fill with list of indicators
        Dim Indicator As ICVIndicator
        Dim nSelectedIndex As Integer = 0
        cboIndicator.Items.Clear()
        cboIndicator.Items.Add(ResourceLoader.LoadString("str_all"))
        For Each Indicator In Analysis.Indicators
            ' Matched by reference, not by name.
            If Indicator Is _Indicator Then
                nSelectedIndex = cboIndicator.Items.Count
            End If
            cboIndicator.Items.Add(Indicator.Name)
        Next
        cboIndicator.SelectedIndex = nSelectedIndex
    End Sub

    Private Sub PopulateAttributes()
        Dim Layer As ICVLayer
        Dim Attribute As ICVAttribute
        Dim nSelectedIndex As Integer = 0

        cboAttribute.Items.Clear()
        cboAttribute.Items.Add(ResourceLoader.LoadString("str_all"))
        For Each Layer In Analysis.Layers
            For Each Attribute In Layer.Attributes
                ' Only attributes with a formula are offered.
                If (Attribute.HasFormula) Then
                    If Attribute Is _Attribute Then
                        nSelectedIndex = cboAttribute.Items.Count
                    End If
                    cboAttribute.Items.Add(New CVAttributeComboItem(Attribute))
                End If
            Next
        Next
        cboAttribute.SelectedIndex = nSelectedIndex
    End Sub

    Private Sub MoveUp()
        'More up selected item in assumption list and reorder assumption array to match
        If lstAssumptions.SelectedIndices.Count > 0 Then
            Dim nIndex As Integer = lstAssumptions.SelectedIndices(0)
            If nIndex > 0 Then
                Dim Assumption As ICVAssumption
                Dim Item As ListViewItem

                ' The data list and the row are moved the same way to keep index alignment; only
                ' the first selected row moves.
                Assumption = CType(_Assumptions(nIndex), ICVAssumption)
                _Assumptions.RemoveAt(nIndex)
                _Assumptions.Insert(nIndex - 1, Assumption)

                Item = lstAssumptions.Items(nIndex)
                lstAssumptions.Items.RemoveAt(nIndex)
                lstAssumptions.Items.Insert(nIndex - 1, Item)
                Item.Selected = True
                Call Me.EnableMoveButtons()
            End If
        End If
    End Sub

    Private Sub MoveDown()
        'More down selected item in assumption list and reorder assumption array to match
        If lstAssumptions.SelectedIndices.Count > 0 Then
            Dim nIndex As Integer = lstAssumptions.SelectedIndices(0)
            ' Stops at the last row, matching the disabled state EnableMoveButtons gives
            ' btnMoveDown there.
            If nIndex < (_Assumptions.Count - 1) Then
                Dim Assumption As ICVAssumption
                Dim Item As ListViewItem

                Assumption = CType(_Assumptions(nIndex), ICVAssumption)
                _Assumptions.RemoveAt(nIndex)
                _Assumptions.Insert(nIndex + 1, Assumption)

                Item = lstAssumptions.Items(nIndex)
                lstAssumptions.Items.RemoveAt(nIndex)
                lstAssumptions.Items.Insert(nIndex + 1, Item)
                Item.Selected = True
                Call Me.EnableMoveButtons()
            End If
        End If
    End Sub

    Private Sub EnableMoveButtons()
        'Called when the selected assumption changes
        If lstAssumptions.SelectedIndices.Count > 0 Then
            Dim nIndex As Integer = lstAssumptions.SelectedIndices(0)
            If (nIndex = 0) Then
                btnMoveUp.Enabled = False
            Else
                btnMoveUp.Enabled = True
            End If

            If nIndex = (lstAssumptions.Items.Count - 1) Then
                btnMoveDown.Enabled = False
            Else
                btnMoveDown.Enabled = True
            End If
        End If
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        Me.OnOK()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.OnCancel()
    End Sub

    Private Sub OrganizeAssumptions_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Each Populate call sets SelectedIndex and fires its handler, which syncs the private
        ' field from the drop-down but does not filter yet.
        _bHoldFilter = True

        'Populate dropdowns with appropriate items
        PopulateAttributes()
        PopulateCategories()
        PopulateIndicators()

        _bHoldFilter = False
        ' Runs with _bLoaded still False, so OrderListItems applies the caller's preset; _bLoaded
        ' is set afterwards so later drop-down changes refilter.
        Filter()
        _bLoaded = True
    End Sub

    Private Sub cboCategory_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboCategory.SelectedIndexChanged
        If (cboCategory.SelectedIndex > 0) Then
            ' Entry 0 (All) clears the category to an empty string, matching the empty-string rule
            ' in the Category setter.
            _sCategory = cboCategory.Text
        Else
            _sCategory = ""
        End If
        If (_bLoaded) Then
            Call Filter()
        End If
    End Sub

    Private Sub cboIndicator_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboIndicator.SelectedIndexChanged
        If (cboIndicator.SelectedIndex > 0) Then
            ' Looked up by the displayed name, since the combo holds indicator names rather than
            ' objects.
            _Indicator = Analysis.Indicators(cboIndicator.Text)
        Else
            _Indicator = Nothing
        End If
        If (_bLoaded) Then
            Call Filter()
        End If
    End Sub

    Private Sub cboAttribute_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboAttribute.SelectedIndexChanged
        If (cboAttribute.SelectedIndex > 0) Then
            ' Entry 0 (All) maps to Nothing, matching the Attribute setter's meaning of no
            ' attribute.
            _Attribute = CType(cboAttribute.SelectedItem, CVAttributeComboItem).Attribute
        Else
            _Attribute = Nothing
        End If
        If (_bLoaded) Then
            Call Filter()
        End If
    End Sub

    Private Sub btnMoveUp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMoveUp.Click
        Me.MoveUp()
    End Sub

    Private Sub btnMoveDown_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnMoveDown.Click
        Me.MoveDown()
    End Sub

    Private Sub lstAssumptions_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstAssumptions.SelectedIndexChanged
        Me.EnableMoveButtons()
    End Sub

    Protected Overrides Sub OnClosed(ByVal e As System.EventArgs)
        ' Runs on every close, whether through OK, Cancel or the window frame, before the base
        ' handling.
        GUIHelper.SetArcMapForeground()
        MyBase.OnClosed(e)
    End Sub

    Private Sub lstAssumptions_ItemCheck(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ItemCheckEventArgs) Handles lstAssumptions.ItemCheck

        If _bIgnoreCheck Then Exit Sub
        ' Only a Ctrl-click spreads to other rows; a plain click changes just the clicked row.
        If (Control.ModifierKeys And Keys.Control) <> Keys.Control Then Exit Sub

        ' Example: Ctrl-clicking to uncheck one row unchecks every other row, while the clicked
        ' row takes its new state from the event itself.
        Dim bCheck As Boolean = (e.NewValue = CheckState.Checked)

        ' Setting item.Checked raises ItemCheck again for each row, so the guard stops those
        ' nested events from spreading further.
        _bIgnoreCheck = True
        For Each item As ListViewItem In Me.lstAssumptions.Items
            If item.Index <> e.Index Then
                item.Checked = bCheck
            End If
        Next
        _bIgnoreCheck = False

    End Sub

End Class
