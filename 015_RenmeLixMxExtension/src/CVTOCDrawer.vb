Imports System.Windows.Forms
Imports RenmeLix.Analysis
Imports RenmeLix.Utility

''' <summary>
''' Marks the active analysis's dynamic layers (those whose features change with the scenario) in
''' ArcMap's table of contents: their names are drawn in the analysis colour, the others as usual.
''' </summary>
Friend Class CVTOCDrawer

    Private Shared _Instance As CVTOCDrawer

    ''' <summary>The drawer of the extension's application (the forms manager's extension).</summary>
    Public Shared ReadOnly Property Instance() As CVTOCDrawer
        Get
            If _Instance Is Nothing Then _Instance = New CVTOCDrawer()
            Return _Instance
        End Get
    End Property

    Public Sub SetDynamicLayerIcons()
        Dim fm As CVFormsManager = TryCast(CVFormsManager.Instance, CVFormsManager)
        If fm Is Nothing OrElse fm.Extension Is Nothing OrElse fm.Extension.ActiveAnalysis Is Nothing Then Exit Sub
        Dim app As ESRI.ArcGIS.Framework.IApplication = TryCast(fm.Extension.Application, ESRI.ArcGIS.Framework.IApplication)
        If app Is Nothing Then Exit Sub
        Dim tree As TreeView = FindTree(Control.FromHandle(New IntPtr(app.hWnd)))
        If tree Is Nothing Then Exit Sub
        Dim dynamicNames As New List(Of String)
        For Each layer As ICVLayer In fm.Extension.ActiveAnalysis.Layers.DynamicLayers
            dynamicNames.Add(layer.Name.ToLower())
        Next
        MarkNodes(tree.Nodes, dynamicNames)
    End Sub

    ''' <summary>The table of contents: the first tree view of the application window.</summary>
    Private Shared Function FindTree(ByVal parent As Control) As TreeView
        If parent Is Nothing Then Return Nothing
        For Each c As Control In parent.Controls
            If TypeOf c Is TreeView Then Return CType(c, TreeView)
            Dim inner As TreeView = FindTree(c)
            If inner IsNot Nothing Then Return inner
        Next
        Return Nothing
    End Function

    Private Shared Sub MarkNodes(ByVal nodes As TreeNodeCollection, ByVal dynamicNames As List(Of String))
        For Each node As TreeNode In nodes
            If dynamicNames.Contains(node.Text.ToLower()) Then
                node.ForeColor = CVResourceLoader.GetColor("cvorange")
            Else
                node.ForeColor = Color.Empty
            End If
            MarkNodes(node.Nodes, dynamicNames)
        Next
    End Sub
End Class
