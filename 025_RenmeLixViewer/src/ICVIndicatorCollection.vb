''' <summary>
''' The analysis's indicators, looked up by name, ID or position.
''' </summary>
Friend Interface ICVIndicatorCollection
    Inherits ICVCollection

    ReadOnly Property Indicator(ByVal Key As Object) As ICVIndicator
    Default ReadOnly Property Item(ByVal Key As Object) As ICVIndicator
    Function ItemByID(ByVal ID As Guid) As ICVIndicator
End Interface
