' Builds a throwaway published analysis on disk for the viewer tests. The constructor makes a
' unique temp folder and writes a two-feature parcel shapefile. It then writes a map document
' whose two maps both draw that shapefile, the analysis XML beside them and a report page under
' Reports, and zips the content folder into a package. The XML comes from one shared string in
' which only the version attribute is swapped. The scenario IDs are public constants, so values
' can be keyed to them. Dispose deletes the whole folder, so tests wrap an instance in Using.
Imports System.Xml
Imports NetTopologySuite.Features
Imports NetTopologySuite.Geometries
Imports ICSharpCode.SharpZipLib.Zip

''' <summary>
''' Writes a small published analysis into a fresh temp folder: two scenarios (Baseline, Growth),
''' one assumption, one indicator, one chart, a report (its folder and its entry), a map document with one map per scenario
''' over a tiny parcel shapefile, all zipped as Demo.psc the way the publisher lays it out.
''' </summary>
Public Class TestAnalysis
    Implements IDisposable

    ''' <summary>
    ''' Root of the temp tree: the package sits directly in it, while the files that get zipped live
    ''' under its content subfolder.
    ''' </summary>
    Public ReadOnly Folder As String
    ''' <summary>
    ''' The zipped package; opening it makes the viewer go through extraction.
    ''' </summary>
    Public ReadOnly PscFile As String
    ''' <summary>
    ''' Map document left unzipped under content\pmf, so a test can open it directly or edit or
    ''' delete the analysis XML beside it first.
    ''' </summary>
    Public ReadOnly PmfFile As String

    Public Sub New(Optional ByVal version As String = "2.2.0.9", Optional ByVal focusMap As String = "Baseline")
        ' A GUID in N format (32 hex digits, no dashes) keeps repeated or parallel runs from
        ' sharing a folder.
        Folder = Path.Combine(Path.GetTempPath(), "viewer-test-" & Guid.NewGuid().ToString("N"))
        Dim content As String = Path.Combine(Folder, "content")
        Dim pmfDir As String = Path.Combine(content, "pmf")
        ' CreateDirectory creates every missing level, so this one call also makes content and
        ' pmf.
        Directory.CreateDirectory(Path.Combine(pmfDir, "data"))
        WriteParcels(Path.Combine(pmfDir, "data", "parcels.shp"))
        PmfFile = Path.Combine(pmfDir, "Demo.pmf")
        ' Both maps draw the same shapefile through a path relative to the document; only Growth's
        ' layer carries a Color attribute.
        File.WriteAllText(PmfFile,
            "<PublishedMap FocusMap=""" & focusMap & """>" &
            "<Map Name=""Baseline""><Layer Name=""Parcels"" Source=""data/parcels.shp"" /></Map>" &
            "<Map Name=""Growth""><Layer Name=""Parcels"" Source=""data/parcels.shp"" Color=""#D69D61"" /></Map>" &
            "</PublishedMap>")
        ' Written beside Demo.pmf, where the tests that rewrite or delete CVAnalysisInfo.xml look
        ' for it.
        File.WriteAllText(Path.Combine(pmfDir, "CVAnalysisInfo.xml"), AnalysisXml.Replace("Version=""2.2.0.9""", "Version=""" & version & """"))
        Directory.CreateDirectory(Path.Combine(content, "Reports", "Summary"))
        File.WriteAllText(Path.Combine(content, "Reports", "Summary", "Report.htm"), "<html><body>Summary</body></html>")
        PscFile = Path.Combine(Folder, "Demo.psc")
        Dim zip As New FastZip
        ' Recursive with an empty filter, so pmf and Reports sit at the root of the package rather
        ' than inside a content folder.
        zip.CreateZip(PscFile, content, True, "")
    End Sub

    ''' <summary>
    ''' Two 10 by 10 squares, North over x 0 to 10 and South over x 10 to 20, sharing the edge at x
    ''' 10; the identify test relies on this layout.
    ''' </summary>
    Private Shared Sub WriteParcels(ByVal shp As String)
        Dim gf As New GeometryFactory
        Dim features As New List(Of IFeature)
        Dim i As Integer = 0
        For Each row In {New With {.Name = "North", .Pop = 120.0, .X = 0.0}, New With {.Name = "South", .Pop = 80.0, .X = 10.0}}
            ' The ring repeats its first coordinate at the end, which a closed polygon ring
            ' requires.
            Dim box As Polygon = gf.CreatePolygon(New Coordinate() {New Coordinate(row.X, 0), New Coordinate(row.X + 10, 0), New Coordinate(row.X + 10, 10), New Coordinate(row.X, 10), New Coordinate(row.X, 0)})
            Dim attrs As New AttributesTable
            attrs.Add("NAME", row.Name)
            attrs.Add("POP", row.Pop)
            features.Add(New Feature(box, attrs))
        Next
        NetTopologySuite.IO.Esri.Shapefile.WriteAllFeatures(features, shp)
    End Sub

    ''' <summary>
    ''' Every per-scenario value in the XML is keyed by one of these IDs.
    ''' </summary>
    Public Const BaselineID As String = "11111111-0000-0000-0000-000000000001"
    Public Const GrowthID As String = "11111111-0000-0000-0000-000000000002"

    Private Shared ReadOnly Property AnalysisXml() As String
        Get
            Return "<Analysis ID=""{22222222-0000-0000-0000-000000000000}"" Name=""Demo Analysis"" Version=""2.2.0.9"">" &
                "<Description>Test analysis</Description>" &
                "<Scenarios>" &
                "<Scenario ID=""" & BaselineID & """ Name=""Baseline"" />" &
                "<Scenario ID=""" & GrowthID & """ Name=""Growth"" />" &
                "</Scenarios>" &
                "<Indicators><Indicator ID=""33333333-0000-0000-0000-000000000001"" Name=""Population"">" &
                "<Decimals>0</Decimals><Units>people</Units><Category>People</Category><Values>" &
                Value(BaselineID, "200") & Value(GrowthID, "260") &
                "</Values></Indicator></Indicators>" &
                "<Assumptions><Assumption ID=""33333333-0000-0000-0000-000000000002"" Name=""Growth Rate"">" &
                "<Decimals>1</Decimals><Units>percent</Units><Category>People</Category>" &
                "<Range Type=""Continuous"" ID=""33333333-0000-0000-0000-000000000003"" Name=""Rate""><Default>0</Default>" &
                "<MinActive>true</MinActive><Minimum>0</Minimum><MaxActive>true</MaxActive><Maximum>10</Maximum></Range><Values>" &
                Value(BaselineID, "1.5") & Value(GrowthID, "3") &
                "</Values></Assumption></Assumptions>" &
                "<Charts><Chart ID=""44444444-0000-0000-0000-000000000001"" Name=""Population Chart"">" &
                "<Type>Bar</Type><ShowValues>true</ShowValues><ShowLegend>true</ShowLegend><YMin>0</YMin><YMax>300</YMax><YStep>50</YStep>" &
                "<ChartItems><ChartItem><LinkType>Indicator</LinkType><Element>33333333-0000-0000-0000-000000000001</Element>" &
                "<Color>-16776961</Color><Label>Population</Label></ChartItem></ChartItems></Chart></Charts>" &
                "<Reports><Report Name=""Summary"" ID=""55555555-0000-0000-0000-000000000001"" ReportType=""ScenarioDetail""><Properties /></Report></Reports>" &
                "</Analysis>"
        End Get
    End Property

    ''' <summary>
    ''' Each value is stored as a Number with its text in ValueString; the tests read back
    ''' Population 200 for Baseline and 260 for Growth.
    ''' </summary>
    Private Shared Function Value(ByVal scenarioID As String, ByVal s As String) As String
        Return "<Value ScenarioID=""" & scenarioID & """ ValueType=""Number""><ValueString>" & s & "</ValueString></Value>"
    End Function

    ''' <summary>
    ''' Any error from the delete is swallowed, so cleanup can't fail a test.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            Directory.Delete(Folder, True)
        Catch
        End Try
    End Sub
End Class
