Imports RenmeLix.Analysis

''' <summary>
''' The attributes one engine pass creates for a land-use layer (the parameter attributes with their
''' formulas, and the model-item attributes grouped by the quantity they scale with).
''' </summary>
Friend Class ProcessData
    Public UsageMode As ICVAttribute
    Public DynamicArea As ICVAttribute
    Public DynamicArea_FormulaString As String
    Public ModelFACount As ICVAttribute
    Public ModelFACount_FormulaString As String
    Public ModelFAR As ICVAttribute
    Public ModelFAR_FormulaString As String
    Public TotalCA As ICVAttribute
    Public TotalCA_FormulaString As String
    Public ModelDUCount As ICVAttribute
    Public ModelDUCount_FormulaString As String
    Public ModelDUDensity As ICVAttribute
    Public ModelDUDensity_FormulaString As String
    Public TotalDU As ICVAttribute
    Public TotalDU_FormulaString As String
    Public ModelEECount As ICVAttribute
    Public ModelEECount_FormulaString As String
    Public ModelEEDensity As ICVAttribute
    Public ModelEEDensity_FormulaString As String
    Public TotalEE As ICVAttribute
    Public TotalEE_FormulaString As String
    Public DwellingUnitParameters As New List(Of ICVAttribute)
    Public CommercialAreaParameters As New List(Of ICVAttribute)
    Public EmployeeParameters As New List(Of ICVAttribute)
End Class
