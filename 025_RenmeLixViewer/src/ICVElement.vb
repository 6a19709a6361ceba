''' <summary>
''' Describes an analysis component that has a category and units, holds one value per scenario, and
''' can report the components linked to it as a dependency list.
''' </summary>
Friend Interface ICVElement
    Inherits ICVAnalysisComponent
    Property Category() As String
    Property Units() As String
    Overloads Function ToString() As String
    Property Value(ByVal Scenario As ICVScenario) As ICVValue
    ''' <summary>
    ''' Because this is the Default property, callers can write element(scenario) without naming
    ''' Item.
    ''' </summary>
    Default Property Item(ByVal Scenario As ICVScenario) As ICVValue
#Region "Linker Methods"
    ''' <summary>
    ''' ComponentType defaults to All and OnlyNeighbors to False when omitted.
    ''' </summary>
    Function GetLinked(ByVal LinkType As ecv_LinkType, ByVal scenarios As ICollection, Optional ByVal ComponentType As ecv_ComponentType = ecv_ComponentType.All, Optional ByVal OnlyNeighbors As Boolean = False) As CVDependencyList
#End Region
End Interface
