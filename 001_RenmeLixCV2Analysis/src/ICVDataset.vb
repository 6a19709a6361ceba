Imports System.Collections

''' <summary>
''' A data source shared by one or more layers, with its attributes and dataset properties.
''' </summary>
Public Interface ICVDataset

    ReadOnly Property Layers() As ArrayList
    ReadOnly Property Attributes() As ICVDatasetAttributeCollection
    Property DatasetProps() As ICVDatasetProps
    ReadOnly Property SourceName() As String
    ReadOnly Property SourcePath() As String
    ReadOnly Property SourceType() As ecv_DatasetType

End Interface
