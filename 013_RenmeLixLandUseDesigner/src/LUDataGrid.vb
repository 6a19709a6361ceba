''' <summary>
''' The grid the model wizard shows its model items in (per feature, per household, per area,
''' per employee); the columns come from the table styles the wizard builds.
''' </summary>
Public Class LUDataGrid
    Inherits DataGrid
End Class
