Imports System.Collections

''' <summary>
''' The analysis's datasets (the layer sources) as a collection.
''' </summary>
Public Interface ICVDatasetCollection
    Inherits ICVCollection

    ReadOnly Property Datasets() As ArrayList

End Interface
