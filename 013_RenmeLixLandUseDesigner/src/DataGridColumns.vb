Imports System.Drawing
Imports RenmeLix.Analysis

''' <summary>
''' A read-only text column that shows each name cut to the column width, and remembers in
''' LabelNames which text it showed for each full name (the forms show the full name as a tip
''' when the two differ).
''' </summary>
Public Class DataGridLabelNameColumn
    Inherits DataGridTextBoxColumn

    Private ReadOnly _formsManager As ICVFormsManager
    Private ReadOnly _labelNames As New Hashtable()

    Public Sub New(ByVal formsManager As ICVFormsManager)
        _formsManager = formsManager
        Me.ReadOnly = True
    End Sub

    Public ReadOnly Property LabelNames() As Hashtable
        Get
            Return _labelNames
        End Get
    End Property

    ''' <summary>The text painted for a cell value; the name column paints the value itself.</summary>
    Protected Overridable Function GetCellText(ByVal value As Object) As String
        If value Is Nothing OrElse value Is DBNull.Value Then Return ""
        Return Convert.ToString(value)
    End Function

    Protected Overrides Sub Paint(ByVal g As Graphics, ByVal bounds As Rectangle, ByVal source As CurrencyManager, ByVal rowNum As Integer, ByVal backBrush As Brush, ByVal foreBrush As Brush, ByVal alignToRight As Boolean)
        Dim fullText As String = GetCellText(GetColumnValueAtRow(source, rowNum))
        Dim shown As String = fullText
        Dim font As Font = Me.DataGridTableStyle.DataGrid.Font
        If shown.Length > 0 AndAlso g.MeasureString(shown, font).Width > bounds.Width - 2 Then
            Do While shown.Length > 0 AndAlso g.MeasureString(shown & "...", font).Width > bounds.Width - 2
                shown = shown.Substring(0, shown.Length - 1)
            Loop
            shown &= "..."
        End If
        _labelNames(fullText) = shown
        g.FillRectangle(backBrush, bounds)
        g.DrawString(shown, font, foreBrush, RectangleF.op_Implicit(bounds))
    End Sub
End Class

''' <summary>
''' The model wizard's name, units and category columns: read-only labels, whose row item
''' (the model item bound to the row) GetItem hands back.
''' </summary>
Public Class DataGridLUModelLabelColumn
    Inherits DataGridLabelNameColumn

    Public Sub New(ByVal formsManager As ICVFormsManager)
        MyBase.New(formsManager)
    End Sub

    Public Sub New(ByVal formsManager As ICVFormsManager, ByVal isLabel As Boolean)
        MyBase.New(formsManager)
    End Sub

    Public Function GetItem(ByVal row As Integer) As ICVLUDModelItem
        Dim grid As DataGrid = Me.DataGridTableStyle.DataGrid
        Dim cm As CurrencyManager = CType(grid.BindingContext(grid.DataSource, grid.DataMember), CurrencyManager)
        Return CType(cm.List(row), ICVLUDModelItem)
    End Function
End Class

''' <summary>
''' One model's column in the models table: each cell holds the model item, shown by its value,
''' and empty where the item is not part of the model.
''' </summary>
Public Class DataGridLUTableValueColumn
    Inherits DataGridLabelNameColumn

    Private ReadOnly _owner As Form
    Private ReadOnly _toolTip As ToolTip
    Private ReadOnly _column As Integer
    Private _editRow As Integer = -1

    Public Sub New(ByVal formsManager As ICVFormsManager, ByVal owner As Form, ByVal toolTip As ToolTip, ByVal column As Integer)
        MyBase.New(formsManager)
        _owner = owner
        _toolTip = toolTip
        _column = column
        Me.ReadOnly = False
    End Sub

    Public Function GetItem(ByVal row As Integer) As ICVLUDModelItem
        Dim grid As DataGrid = Me.DataGridTableStyle.DataGrid
        Dim cm As CurrencyManager = CType(grid.BindingContext(grid.DataSource, grid.DataMember), CurrencyManager)
        Return TryCast(GetColumnValueAtRow(cm, row), ICVLUDModelItem)
    End Function

    Protected Overrides Function GetCellText(ByVal value As Object) As String
        Dim item As ICVLUDModelItem = TryCast(value, ICVLUDModelItem)
        If item Is Nothing OrElse Not item.IncludeInModel Then Return ""
        Return item.Value
    End Function

    ''' <summary>A value of the model is typed in place; an item not part of the model is not edited.</summary>
    Protected Overloads Overrides Sub Edit(ByVal source As CurrencyManager, ByVal rowNum As Integer, ByVal bounds As Rectangle, ByVal [readOnly] As Boolean, ByVal displayText As String, ByVal cellIsVisible As Boolean)
        Dim item As ICVLUDModelItem = TryCast(GetColumnValueAtRow(source, rowNum), ICVLUDModelItem)
        If item Is Nothing OrElse Not item.IncludeInModel Then Return
        _editRow = rowNum
        MyBase.Edit(source, rowNum, bounds, [readOnly], item.Value, cellIsVisible)
    End Sub

    ''' <summary>
    ''' The typed text becomes the item's value; the cell is set again with the item so the
    ''' table reports the change (ColumnChanged).
    ''' </summary>
    Protected Overrides Function Commit(ByVal dataSource As CurrencyManager, ByVal rowNum As Integer) As Boolean
        Dim item As ICVLUDModelItem = TryCast(GetColumnValueAtRow(dataSource, rowNum), ICVLUDModelItem)
        If item IsNot Nothing AndAlso rowNum = _editRow AndAlso item.Value <> Me.TextBox.Text Then
            item.Value = Me.TextBox.Text
            SetColumnValueAtRow(dataSource, rowNum, item)
        End If
        _editRow = -1
        Return True
    End Function
End Class

''' <summary>The value column of the model wizard: an editable text column.</summary>
Public Class DataGridLUModelValueColumn
    Inherits DataGridTextBoxColumn
End Class

''' <summary>The wizard's "include in model" check column (two-state).</summary>
Public Class DataGridLUModelBoolColumn
    Inherits DataGridBoolColumn
End Class

''' <summary>The designer's land-use summary check columns (two-state).</summary>
Public Class DataGridLULayerBoolColumn
    Inherits DataGridBoolColumn
End Class

''' <summary>
''' The wizard's image column: draws the row's image (the item's DynamicImage), read-only.
''' </summary>
Public Class DataGridDynAttrImageColumn
    Inherits DataGridColumnStyle

    Private ReadOnly _owner As Form
    Private ReadOnly _newImage As Image

    Public Sub New(ByVal owner As Form, ByVal newImage As Image)
        _owner = owner
        _newImage = newImage
        Me.ReadOnly = True
    End Sub

    Protected Overrides Sub Abort(ByVal rowNum As Integer)
    End Sub

    Protected Overrides Function Commit(ByVal dataSource As CurrencyManager, ByVal rowNum As Integer) As Boolean
        Return True
    End Function

    Protected Overloads Overrides Sub Edit(ByVal source As CurrencyManager, ByVal rowNum As Integer, ByVal bounds As Rectangle, ByVal [readOnly] As Boolean, ByVal displayText As String, ByVal cellIsVisible As Boolean)
    End Sub

    Protected Overrides Function GetMinimumHeight() As Integer
        Return 18
    End Function

    Protected Overrides Function GetPreferredHeight(ByVal g As Graphics, ByVal value As Object) As Integer
        Return 18
    End Function

    Protected Overrides Function GetPreferredSize(ByVal g As Graphics, ByVal value As Object) As Size
        Return New Size(18, 18)
    End Function

    Protected Overloads Overrides Sub Paint(ByVal g As Graphics, ByVal bounds As Rectangle, ByVal source As CurrencyManager, ByVal rowNum As Integer)
        Paint(g, bounds, source, rowNum, False)
    End Sub

    Protected Overloads Overrides Sub Paint(ByVal g As Graphics, ByVal bounds As Rectangle, ByVal source As CurrencyManager, ByVal rowNum As Integer, ByVal alignToRight As Boolean)
        Paint(g, bounds, source, rowNum, Brushes.White, Brushes.Black, alignToRight)
    End Sub

    Protected Overloads Overrides Sub Paint(ByVal g As Graphics, ByVal bounds As Rectangle, ByVal source As CurrencyManager, ByVal rowNum As Integer, ByVal backBrush As Brush, ByVal foreBrush As Brush, ByVal alignToRight As Boolean)
        g.FillRectangle(backBrush, bounds)
        Dim img As Image = TryCast(GetColumnValueAtRow(source, rowNum), Image)
        If img IsNot Nothing Then g.DrawImage(img, bounds.X + 2, bounds.Y + 1, Math.Min(16, bounds.Width), Math.Min(16, bounds.Height))
    End Sub
End Class
