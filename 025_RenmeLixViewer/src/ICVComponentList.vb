''' <summary>
''' A list of dependencies that can hand back the analysis components it holds.
''' </summary>
Friend Interface ICVComponentList
    Function GetComponentList() As ArrayList
End Interface
