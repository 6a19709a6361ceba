using System;
using System.Collections.Generic;
using System.Windows.Forms;
using ESRI.ArcGIS.ArcScene;
using ESRI.ArcGIS.Framework;
using RenmeLix.Analysis;
using RenmeLix.Utility;

namespace RenmeLix.Scene
{
	/// <summary>
	/// Marks the active analysis's dynamic layers in ArcScene's table of contents: their names are
	/// drawn in the analysis colour, the others as usual.
	/// </summary>
	internal class CVTOCDrawer
	{
		private static CVTOCDrawer _Instance;
		private ISxDocument _Doc;

		/// <summary>The drawer of the scene document.</summary>
		public static CVTOCDrawer GetInstance(ISxDocument doc)
		{
			if (_Instance == null) _Instance = new CVTOCDrawer();
			_Instance._Doc = doc;
			return _Instance;
		}

		public void SetDynamicLayerIcons()
		{
			SceneExtension ext = SceneExtension.Instance;
			if (ext == null || ext.ActiveAnalysis == null || _Doc == null) return;
			IApplication app = ((IDocument)_Doc).Parent;
			TreeView tree = FindTree(Control.FromHandle(new IntPtr(app.hWnd)));
			if (tree == null) return;
			List<string> dynamicNames = new List<string>();
			foreach (ICVLayer layer in ext.ActiveAnalysis.Layers.DynamicLayers)
				dynamicNames.Add(layer.Name.ToLower());
			MarkNodes(tree.Nodes, dynamicNames);
		}

		/// <summary>The table of contents: the first tree view of the application window.</summary>
		private static TreeView FindTree(Control parent)
		{
			if (parent == null) return null;
			foreach (Control c in parent.Controls)
			{
				if (c is TreeView) return (TreeView)c;
				TreeView inner = FindTree(c);
				if (inner != null) return inner;
			}
			return null;
		}

		private static void MarkNodes(TreeNodeCollection nodes, List<string> dynamicNames)
		{
			foreach (TreeNode node in nodes)
			{
				node.ForeColor = dynamicNames.Contains(node.Text.ToLower()) ? CVResourceLoader.GetColor("cvorange") : System.Drawing.Color.Empty;
				MarkNodes(node.Nodes, dynamicNames);
			}
		}
	}
}
