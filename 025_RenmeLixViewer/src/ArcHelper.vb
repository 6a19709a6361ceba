' Helper routines for the ArcReader publisher controls: field lookup on a feature, layer lookup by
' name, a nested layer tree, lists of data frames and group layers, and attribute queries. The
' QueryDataset overloads all end in the one taking an ArcReaderSearchDef, which wraps the raw
' feature set in an ARCursor so results can be walked with For Each. GroupLayers scans the nested
' lists that GetLayerArray builds. ARCursor passes each IARFeatureSet member through to its
' wrapped set and adds an index-based enumerator that does not share the set's own Next/Reset
' position.
Option Strict Off
Option Explicit On

Imports ESRI.ArcGIS.PublisherControls
Imports System.Collections.Generic

''' <summary>
''' GUID strings for the interfaces named in the trailing comments; MustInherit stops instantiation,
''' so the constants are read through the class name.
''' </summary>
Friend MustInherit Class ArcID
    ' ArcReader interface GUID constants
    Public Const IGeoFeatureLayer As String = "{E156D7E5-22AF-11D3-9F99-00C04F6BC78E}" ' esriCarto.IGeoFeatureLayer
    Public Const IGraphicsLayer As String = "{34B2EF81-F4AC-11D1-A245-080009B6F22B}" ' esriCarto.IGraphicsLayer
    Public Const IFDOGraphicsLayer As String = "{34B2EF85-F4AC-11D1-A245-080009B6F22B}" ' esriCarto.IFDOGraphicsLayer
    Public Const ICoverageAnnotationLayer As String = "{0C22A4C7-DAFD-11D2-9F46-00C04F6BC78E}" ' esriCarto.ICoverageAnnotationLayer
    Public Const IGroupLayer As String = "{EDAD6644-1810-11D1-86AE-0000F8751720}" ' esriCarto.IGroupLayer
    Public Const IDataLayer As String = "{6CA416B1-E160-11D2-9F4E-00C04F6BC78E}" ' esriCarto.IDataLayer
    Public Const IFeatureLayer As String = "{E663A651-8AAD-11D0-BEC7-00805F7C4268}" ' esriCarto.IFeatureLayer
End Class

Friend MustInherit Class ArcHelper
    ''' <summary>
    ''' Returns the zero-based index of the first field named fieldName, or -1; a feature with
    ''' FieldCount 0 returns -1 at once. Case handling follows the file's Option Compare setting.
    ''' </summary>
    Shared Function FindField(ByVal row As IARFeature, ByVal fieldName As String) As Integer
        For i As Integer = 0 To row.FieldCount - 1
            If row.FieldName(i) = fieldName Then
                Return i
            End If
        Next
        Return -1  ' not found
    End Function

    ''' <summary>
    ''' Same scan over alias names; with aliases Pop and Area, searching for Area returns 1.
    ''' </summary>
    Shared Function FindFieldByAlias(ByVal row As IARFeature, ByVal aliasName As String) As Integer
        For i As Integer = 0 To row.FieldCount - 1
            If row.FieldAliasName(i) = aliasName Then
                Return i
            End If
        Next
        Return -1  ' not found
    End Function

    ''' <summary>
    ''' For anything that is not an ARLayer, Nothing included, no Return runs and the function
    ''' yields Nothing.
    ''' </summary>
    Shared Function GetObjName(ByVal lyr As Object) As String
        If TypeOf lyr Is ARLayer Then
            Return CType(lyr, ARLayer).Name
        End If
    End Function

    ''' <summary>
    ''' Searches only top-level layers, comparing lower-cased names so Roads matches ROADS; the
    ''' first match wins, and layers inside groups are not reached.
    ''' </summary>
    Shared Function GetLayer(ByVal map As ARMap, ByVal name As String) As ARLayer
        Dim i As Integer
        Dim r As ARLayer
        For i = 0 To map.ARLayerCount - 1
            r = map.ARLayer(i)
            If r.Name.ToLower = name.ToLower Then
                Return r
            End If
        Next i
        Return Nothing
    End Function

    Shared Function QueryDataset(ByVal lyr As ARLayer) As ARCursor
        Return QueryDataset(lyr, New ArcReaderSearchDef)
    End Function

    ''' <summary>
    ''' All overloads end here; the ARCursor wrapper is what lets callers use For Each on the
    ''' results.
    ''' </summary>
    Shared Function QueryDataset(ByVal lyr As ARLayer, ByVal aQueryFilter As ArcReaderSearchDef) As ARCursor
        Return New ARCursor(lyr.QueryARFeatures(aQueryFilter))
    End Function

    ''' <summary>
    ''' The where clause is used as given, so callers must quote values themselves, for example with
    ''' ScenarioDefinition.
    ''' </summary>
    Shared Function QueryDataset(ByVal lyr As ARLayer, ByVal whereClause As String) As ARCursor
        Dim f As New ArcReaderSearchDef
        f.WhereClause = whereClause
        Return QueryDataset(lyr, f)
    End Function

    ''' <summary>
    ''' One entry per top-level layer, each a nested list from the private overload: group G holding
    ''' A and B, then layer C, gives [[G,[A],[B]],[C]].
    ''' </summary>
    Shared Function GetLayerArray(ByVal map As ARMap) As ArrayList
        Dim alLayers As New ArrayList
        Dim i As Integer
        Dim lyr As ARLayer
        For i = 0 To map.ARLayerCount - 1
            lyr = map.ARLayer(i)
            alLayers.Add(GetLayerArray(lyr))
        Next i
        Return alLayers

    End Function
    ''' <summary>
    ''' Item 0 is always the layer itself; each child of a group follows as its own recursively
    ''' built list, so nesting depth mirrors the group hierarchy.
    ''' </summary>
    Private Shared Function GetLayerArray(ByVal parent As ARLayer) As ArrayList
        Dim alLayers As New ArrayList
        alLayers.Add(parent)
        If parent.IsGroupLayer Then
            Dim lyr As ARLayer
            For i As Integer = 0 To parent.ARLayerCount - 1
                lyr = parent.ChildARLayer(i)
                alLayers.Add(GetLayerArray(lyr))
            Next i
        End If
        Return alLayers

    End Function
    ''' <summary>
    ''' Each child is name-checked and then searched itself before the next child, so a match nested
    ''' under child 0 beats a direct match at child 1; a non-group layer yields Nothing.
    ''' </summary>
    Private Shared Function GetLayer(ByVal parent As ARLayer, ByVal name As String) As ARLayer

        If parent.IsGroupLayer Then
            Dim sublayer As ARLayer
            For i As Integer = 0 To parent.ARLayerCount - 1
                sublayer = parent.ChildARLayer(i)
                If sublayer.Name.ToLower = name.ToLower Then
                    Return sublayer
                End If
                sublayer = GetLayer(sublayer, name)
                If Not sublayer Is Nothing Then
                    Return sublayer
                End If

            Next
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Doubling single quotes keeps the value one SQL string literal: Year's End becomes
    ''' SCENARIO='Year''s End'.
    ''' </summary>
    Shared Function ScenarioDefinition(ByVal scenario As String) As String
        Return String.Format("SCENARIO='{0}'", Replace(scenario, "'", "''"))
    End Function

    Shared Function GetFocusMap(ByVal analysis As ICVAnalysis) As ARMap
        Return analysis.Document.FindMap(analysis.ActiveMapName)
    End Function


    'Returns a list of data frames in the document.
    'If one is presented with a report that contains more that one map, then it will allow one to select which map frame will
    'be used for a chart. This function gets all of the maps in a reader in order to populate a selection list
    Shared Function GetDataFrames(ByVal analysis As ICVAnalysis) As ArrayList
        Dim DataFrames As New ArrayList
        Dim MapCount As Integer = analysis.Document.MapCount
        Dim i As Integer
        For i = 0 To MapCount - 1
            DataFrames.Add(analysis.Document.Map(i).Name)
        Next
        Return DataFrames
    End Function

    ''' <summary>
    ''' Only item 0 of each top-level entry is checked, so groups nested inside other groups are not
    ''' returned.
    ''' </summary>
    Shared Function GroupLayers(ByVal map As ARMap) As ArrayList
        Dim layers As ArrayList = GetLayerArray(map)
        Dim groups As New ArrayList
        For Each entry As ArrayList In layers
            Dim layer As ARLayer = CType(entry(0), ARLayer)
            If layer.IsGroupLayer Then
                groups.Add(layer)
            End If
        Next
        Return groups
    End Function

End Class

Friend Class ARCursor
    Implements IARFeatureSet, IEnumerable

    ''' <summary>
    ''' Walks the set by index from 0 to ARFeatureCount-1; starting at -1 means Current is valid
    ''' only after MoveNext has returned True.
    ''' </summary>
    Private Class ARFeatureEnumerator
        Implements IEnumerator

        Private _Set As ARFeatureSet
        Private _NextFeature As Integer

        Public Sub New(ByVal features As ARFeatureSet)
            _Set = features
            _NextFeature = -1
        End Sub

        Public ReadOnly Property Current() As Object Implements IEnumerator.Current
            Get
                Return _Set.ARFeature(_NextFeature)
            End Get
        End Property

        Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
            ' The count is reread on every call; with 3 features MoveNext returns True three
            ' times, then False.
            If _NextFeature + 1 < _Set.ARFeatureCount Then
                _NextFeature += 1
                Return True
            Else
                Return False
            End If
        End Function

        Public Sub Reset() Implements IEnumerator.Reset
            _NextFeature = -1
        End Sub
    End Class

    Private _Set As ARFeatureSet

    Public Sub New(ByVal features As ARFeatureSet)
        _Set = features
    End Sub

    Public Sub Highlight(ByVal bHighlight As Boolean, ByVal color As Int32)
        'no op
    End Sub

    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        ' Each call starts a fresh enumerator, so repeated or nested For Each loops do not disturb
        ' each other.
        Return New ARFeatureEnumerator(_Set)
    End Function

    Public ReadOnly Property ARFeature(ByVal index As Integer) As ARFeature Implements ESRI.ArcGIS.PublisherControls.IARFeatureSet.ARFeature
        Get
            Return _Set.ARFeature(index)
        End Get
    End Property

    Public ReadOnly Property ARFeatureCount() As Integer Implements ESRI.ArcGIS.PublisherControls.IARFeatureSet.ARFeatureCount
        Get
            Return _Set.ARFeatureCount
        End Get
    End Property

    Public Sub CenterAt() Implements ESRI.ArcGIS.PublisherControls.IARFeatureSet.CenterAt
        _Set.CenterAt()
    End Sub

    Public Property CustomProperty() As Object Implements ESRI.ArcGIS.PublisherControls.IARFeatureSet.CustomProperty
        Get
            Return _Set.CustomProperty
        End Get
        Set(ByVal Value As Object)
            _Set.CustomProperty = Value
        End Set
    End Property

    Public Sub Flash() Implements ESRI.ArcGIS.PublisherControls.IARFeatureSet.Flash
        _Set.Flash()
    End Sub

    Public Sub Flicker() Implements ESRI.ArcGIS.PublisherControls.IARFeatureSet.Flicker
        _Set.Flicker()
    End Sub

    Public Function [Next]() As ARFeature Implements ESRI.ArcGIS.PublisherControls.IARFeatureSet.Next
        Return _Set.Next()
    End Function

    Public Sub Reset() Implements ESRI.ArcGIS.PublisherControls.IARFeatureSet.Reset
        _Set.Reset()
    End Sub

    Public Sub ZoomTo() Implements ESRI.ArcGIS.PublisherControls.IARFeatureSet.ZoomTo
        _Set.ZoomTo()
    End Sub
End Class
