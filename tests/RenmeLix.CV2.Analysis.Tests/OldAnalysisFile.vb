' Builds an unversioned sample analysis in memory and saves it for the updater tests. Build
' assembles the manager Object with its analysis, scenarios, categories, ranges and elements, and
' Write saves that tree as CVAnalysisInfo.xml. Small helpers keep the layout uniform: Obj makes a
' typed Object, Prop wraps a value with its type name, List makes an ArrayList value of Items, and
' ValueOf makes a typed Value. Each Build call draws new GUIDs, yet within one document the
' scenario keys, category IDs and range IDs all refer to objects written alongside them.
Imports System.Globalization

''' <summary>
''' Writes an unversioned (1.x) CVAnalysisInfo.xml in the layout XMLSerializer reads: an Objects
''' root, one Object named "Analysis" for the manager, every marked property as a Property whose
''' Value carries the full .NET type name.
''' </summary>
Friend Module OldAnalysisFile

    ''' <summary>
    ''' Prefixed to every Object's Type. The broken-file test replaces part of such a name.
    ''' </summary>
    Private Const NS As String = "RenmeLix.CV2.Analysis."

    ''' <summary>
    ''' The tests compare the converted file against these arrays in order, so their order must
    ''' match what Build writes.
    ''' </summary>
    Public ReadOnly Scenarios As String() = {"Baseline", "Compact Growth", "Sprawl"}
    Public ReadOnly Assumptions As String() = {"Household Size", "Density Level"}
    Public ReadOnly Indicators As String() = {"Population", "Housing Units"}

    ''' <summary>Writes the sample to Folder\CVAnalysisInfo.xml and returns its path.</summary>
    Public Function Write(ByVal Folder As String) As String
        Dim sFile As String = Path.Combine(Folder, "CVAnalysisInfo.xml")
        ' XMLSerializer reads the first node as the root, so no XML declaration is written.
        File.WriteAllText(sFile, Build().ToString())
        Return sFile
    End Function

    Public Function Build() As XElement
        ' One GUID per scenario, reused as the key of each element value, so every value points at
        ' a scenario in the same file.
        Dim ScIDs = Scenarios.Select(Function(s) Guid.NewGuid()).ToArray()
        ' Written as the categories' IDs and referenced by the elements' CategoryID.
        Dim General As Guid = Guid.NewGuid(), Housing As Guid = Guid.NewGuid()
        ' Written as the ranges' IDs and referenced by the assumptions' RangeID.
        Dim ContRange As Guid = Guid.NewGuid(), ChoiceRange As Guid = Guid.NewGuid()
        ' ToString formats with the current culture, and the result is stored as text typed
        ' System.DateTime.
        Dim Created As String = New DateTime(2004, 5, 17, 9, 30, 0).ToString()

        ' The three-argument Prop gives System.DateTime explicitly; the two-argument form would
        ' record System.String for an already formatted string.
        Dim oAnalysis = Obj("CVAnalysis",
            Prop("ID", Guid.NewGuid()), Prop("Name", "Downtown Growth"), Prop("Path", "C:\Analyses\Downtown"),
            Prop("Description", "Growth options for the downtown area"), Prop("Author", "Planning Dept."),
            Prop("DateCreated", "System.DateTime", Created), Prop("DateModified", "System.DateTime", Created))

        ' ArcFrameID is the scenario's position, 0 to 2.
        Dim oScenarios = Obj("CVScenarios", Prop("Scenarios", List(
            Enumerable.Range(0, Scenarios.Length).Select(Function(i) Obj("CVScenario",
                Prop("ID", ScIDs(i)), Prop("Name", Scenarios(i)), Prop("ArcFrameID", i),
                Prop("Description", Scenarios(i) & " scenario"), Prop("CreateDate", "System.DateTime", Created))))))

        Dim oCategories = Obj("CVCategories", Prop("Categories", List({
            Obj("CVCategory", Prop("ID", General), Prop("Name", "General"), Prop("Index", 0)),
            Obj("CVCategory", Prop("ID", Housing), Prop("Name", "Housing"), Prop("Index", 1))})))

        ' The continuous range holds plain numbers. The discrete range's Default is a nested
        ' CVValue object, and its choices are a list of strings.
        Dim oRanges = Obj("CVRanges", Prop("Ranges", List({
            Obj("CVContinuousRange", Prop("ID", ContRange), Prop("Name", "Household Size"), Prop("IType", 0),
                Prop("Units", "persons"), Prop("Default", 2.5), Prop("Minimum", 1.0), Prop("Maximum", 6.0),
                Prop("Increment", 0.1), Prop("MinInRange", True), Prop("MaxInRange", True),
                Prop("MinActive", True), Prop("MaxActive", True)),
            Obj("CVDiscreteRange", Prop("ID", ChoiceRange), Prop("Name", "Density Level"), Prop("IType", 2),
                Prop("Units", ""), Prop("IValueType", 2), ObjProp("Default", Value(2, "Medium")),
                Prop("Choices", List({"Low", "Medium", "High"})))})))

        ' Vals follow ScIDs order, so "Household Size" gets 2.4 for "Baseline" and 2.9 for
        ' "Sprawl". TagScValues is written as an empty list.
        Dim oElements = Obj("CVElements",
            Prop("Assumptions", List({
                Element("CVAssumption", 0, Assumptions(0), Housing, "persons", ScIDs, {"2.4", "2.6", "2.9"}, 1,
                    Prop("RangeID", ContRange), Prop("IsFixed", False), Prop("IsProportional", False),
                    Prop("IsTied", False), Prop("MinLabel", "small"), Prop("MaxLabel", "large"), Prop("DefaultLabel", "")),
                Element("CVAssumption", 0, Assumptions(1), General, "", ScIDs, {"Medium", "High", "Low"}, 2,
                    Prop("RangeID", ChoiceRange), Prop("IsFixed", True), Prop("IsProportional", False),
                    Prop("IsTied", False), Prop("MinLabel", ""), Prop("MaxLabel", ""), Prop("DefaultLabel", ""))})),
            Prop("Indicators", List({
                Element("CVIndicator", 1, Indicators(0), Housing, "People", ScIDs, {"24000", "26000", "29000"}, 1,
                    Prop("FormulaString", "{Housing Units} * {Household Size}"), Prop("IsLinked", False)),
                Element("CVIndicator", 1, Indicators(1), Housing, "Units", ScIDs, {"10000", "10000", "10000"}, 1,
                    Prop("FormulaString", ""), Prop("IsLinked", False))})),
            Prop("TagScValues", List({})))

        ' Only the root Object carries a Name; each part goes in a Property named for it whose
        ' Value has that part's type.
        Return <Objects>
                   <Object Type=<%= NS & "CVAnalysisManager" %> Name="Analysis">
                       <%= ObjProp("Analysis", oAnalysis) %>
                       <%= ObjProp("Scenarios", oScenarios) %>
                       <%= ObjProp("Categories", oCategories) %>
                       <%= ObjProp("Ranges", oRanges) %>
                       <%= ObjProp("Elements", oElements) %>
                   </Object>
               </Objects>
    End Function

    ''' <summary>An assumption or indicator with one value per scenario (ValueType 1 number, 2 string).</summary>
    Private Function Element(ByVal sType As String, ByVal iType As Integer, ByVal Name As String, ByVal Category As Guid,
                             ByVal Units As String, ByVal ScIDs As Guid(), ByVal Vals As String(), ByVal ValType As Integer,
                             ByVal ParamArray Extra As XElement()) As XElement
        ' Each entry pairs a scenario GUID key with a CVValue holding that scenario's string.
        Dim Entries = Enumerable.Range(0, ScIDs.Length).Select(Function(i)
                                                                   Return <Entry><Key><Value Type="System.Guid"><%= ScIDs(i).ToString() %></Value></Key>
                                                                              <%= ValueOf(NS & "CVValue", Value(ValType, Vals(i))) %></Entry>
                                                               End Function)
        ' The common properties come first and the type-specific Extra ones after them.
        Return Obj(sType, {Prop("ID", Guid.NewGuid()), Prop("IType", iType), Prop("BaseName", Name), Prop("IndexName", ""),
                   Prop("CategoryID", Category), Prop("Description", Name & " per scenario"), Prop("Units", Units),
                   Prop("Values", "System.Collections.Hashtable", Entries), Prop("Decimals", 2), Prop("Depth", 0)}.Concat(Extra).ToArray())
    End Function

    Private Function Value(ByVal ValType As Integer, ByVal s As String) As XElement
        Return Obj("CVValue", Prop("ID", Guid.NewGuid()), Prop("Depth", 0), Prop("IValueType", ValType), Prop("ValString", s))
    End Function

    Private Function Obj(ByVal sType As String, ByVal ParamArray Props As XElement()) As XElement
        ' Nested objects get an empty Name attribute.
        Return <Object Type=<%= NS & sType %> Name=""><%= Props %></Object>
    End Function

    Private Function ObjProp(ByVal Name As String, ByVal O As XElement) As XElement
        ' O's Type already includes the prefix, so the Property's Value carries the object's full
        ' type, with the object inside.
        Return Prop(Name, O.@Type, O)
    End Function

    Private Function List(ByVal Items As IEnumerable) As XElement
        Dim Inner As New List(Of XElement)
        For Each itm As Object In Items
            ' Objects keep their own Type. Other items use their CLR type name and CStr; "Low",
            ' for example, becomes a System.String item.
            If TypeOf itm Is XElement Then
                Inner.Add(<Item><%= ValueOf(CType(itm, XElement).@Type, itm) %></Item>)
            Else
                Inner.Add(<Item><%= ValueOf(itm.GetType().FullName, CStr(itm)) %></Item>)
            End If
        Next
        Return ValueOf("System.Collections.ArrayList+SyncArrayList", Inner)
    End Function

    Private Function ValueOf(ByVal sType As String, ByVal Inner As Object) As XElement
        Return <Value Type=<%= sType %>><%= Inner %></Value>
    End Function

    Private Function Prop(ByVal Name As String, ByVal sType As String, ByVal Inner As Object) As XElement
        ' An element that is already a Value, such as a list, is used as is; anything else is
        ' wrapped in a Value of type sType.
        Return <Property Name=<%= Name %>><%= If(TypeOf Inner Is XElement AndAlso CType(Inner, XElement).Name = "Value", Inner, ValueOf(sType, Inner)) %></Property>
    End Function

    Private Function Prop(ByVal Name As String, ByVal Val As Object) As XElement
        ' Lists come here already wrapped as a Value element and are placed directly under the
        ' Property.
        If TypeOf Val Is XElement Then Return <Property Name=<%= Name %>><%= Val %></Property>
        ' The type name comes from the runtime value, for example System.Guid, System.Int32,
        ' System.Double or System.Boolean. Convert.ToString uses the current culture, so 2.5 is
        ' written with that culture's decimal separator.
        Return Prop(Name, Val.GetType().FullName, Convert.ToString(Val))
    End Function

End Module
