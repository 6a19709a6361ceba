''' <summary>
''' The analysis's assumptions, looked up by name, ID or position.
''' </summary>
Friend Interface ICVAssumptionCollection
    Inherits ICVCollection

    ReadOnly Property Assumption(ByVal Key As Object) As ICVAssumption
    Default ReadOnly Property Item(ByVal Key As Object) As ICVAssumption
    Function ItemByID(ByVal ID As Guid) As ICVAssumption
End Interface
