''' <summary>
''' Where a CVGridControl takes its rows from.
''' </summary>
Friend Enum CVGridControlDataSourceType
    Recordset = 0
End Enum

''' <summary>
''' The control drawn in a grid column's cells.
''' </summary>
Friend Enum CVGridControlType
    None = 0
    Button = 1
    Combo = 2
    CheckBox = 3
End Enum

''' <summary>
''' Whether the grid lays its records out as rows or as columns.
''' </summary>
Friend Enum CVGridControlOrientation
    Row = 0
    Column = 1
End Enum

''' <summary>
''' The kind of analysis component a grid lists.
''' </summary>
Friend Enum CVGridControlDataType
    Element = 0
    Assumption = 1
    AssumptionTable = 2
    Indicator = 3
    Attribute = 4
    Layer = 5
    Scenario = 6
    Category = 7
    Chart = 8
    Alert = 9
    Constant = 10
End Enum

''' <summary>
''' The columns a grid can show for a component.
''' </summary>
Friend Enum CVGridControlField
    None = 0
    Name
    ID
    Description
    Category
    Units
    Type
    Value
    Values
    [Default]
    Fixed
    Formula
    HasFormula
    HasCalculations
    Calculated
    Changeable
    Charted
    Conditions
    CreateDate
    Dynamic
    Format
    Geometry
    Indicator
    Assumption
    Layer
    Records
    Source
    Subtitle
    AnalysisComponent
    AnalysisComponentType
End Enum
