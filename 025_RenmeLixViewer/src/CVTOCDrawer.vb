Imports ESRI.ArcGIS.PublisherControls

''' <summary>
''' Marks the analysis's dynamic layers (those whose features change with the scenario) in the
''' reader's table of contents, found through its window handle.
''' </summary>
Friend Class CVTOCDrawer

    Private _Analysis As ICVAnalysis
    Private _TreehWnd As IntPtr
    Private _Page As ARPageLayout

    Public Sub New(ByVal analysis As ICVAnalysis)
        _Analysis = analysis
    End Sub

    Public Property TreehWnd() As IntPtr
        Get
            Return _TreehWnd
        End Get
        Set(ByVal Value As IntPtr)
            _TreehWnd = Value
        End Set
    End Property

    Public Property ARPageLayout() As ARPageLayout
        Get
            Return _Page
        End Get
        Set(ByVal Value As ARPageLayout)
            _Page = Value
        End Set
    End Property

    ''' <summary>
    ''' Draws the names of dynamic layers in the analysis colour, and the others as usual.
    ''' </summary>
    Public Sub SetDynamicLayerIcons()
        If _Analysis Is Nothing Then Exit Sub
        Dim tree As TreeView = TryCast(Control.FromHandle(_TreehWnd), TreeView)
        If tree Is Nothing Then Exit Sub
        Dim dynamicNames As New List(Of String)
        For Each layer As ICVLayer In _Analysis.Layers.DynamicLayers
            dynamicNames.Add(layer.Name.ToLower())
        Next
        MarkNodes(tree.Nodes, dynamicNames)
    End Sub

    Private Sub MarkNodes(ByVal nodes As TreeNodeCollection, ByVal dynamicNames As List(Of String))
        For Each node As TreeNode In nodes
            If dynamicNames.Contains(node.Text.ToLower()) Then
                node.ForeColor = ResourceLoader.GetColor("cvorange")
            Else
                node.ForeColor = Color.Empty
            End If
            MarkNodes(node.Nodes, dynamicNames)
        Next
    End Sub
End Class
