''' <summary>
''' The records of a queried dataset, as far as the grid counts them.
''' </summary>
Friend Interface ICVDatasetEdit
    ReadOnly Property ARFeatureCount() As Integer
End Interface
