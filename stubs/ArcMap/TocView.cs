// Stand-in for the ArcMap host program: the table of contents. One node per data frame (the focus map in bold),
// its layers below with a check box for visibility; double-clicking a data frame activates it; the selected layer is
// the contents view's SelectedItem.
using System;
using System.Drawing;
using System.Windows.Forms;
using ESRI.ArcGIS.Carto;

namespace ArcMap
{
    internal sealed class TocView : TreeView
    {
        private readonly HostApplication _app;
        private bool _building;

        public TocView(HostApplication app)
        {
            _app = app;
            CheckBoxes = true;
            HideSelection = false;
        }

        public void Rebuild()
        {
            HostDocument doc = _app.HostDoc;
            if (doc == null) return;
            _building = true;
            BeginUpdate();
            Nodes.Clear();
            foreach (IMap map in doc.MapList)
            {
                TreeNode mapNode = new TreeNode(MapSupport.NameOf(map)) { Tag = map, Checked = true };
                if (map == doc.FocusMap) mapNode.NodeFont = new Font(Font, FontStyle.Bold);
                foreach (ILayer layer in MapSupport.Layers(map))
                    mapNode.Nodes.Add(new TreeNode(MapSupport.LayerName(layer)) { Tag = layer, Checked = MapSupport.LayerVisible(layer) });
                Nodes.Add(mapNode);
                if (map == doc.FocusMap) mapNode.Expand();
            }
            EndUpdate();
            _building = false;
        }

        protected override void OnAfterCheck(TreeViewEventArgs e)
        {
            base.OnAfterCheck(e);
            if (_building) return;
            ILayer layer = e.Node.Tag as ILayer;
            if (layer == null) return;
            MapSupport.SetLayerVisible(layer, e.Node.Checked);
            _app.HostDoc.SetDirty();
            _app.MapView.Invalidate();
        }

        protected override void OnAfterSelect(TreeViewEventArgs e)
        {
            base.OnAfterSelect(e);
            _app.HostDoc.Contents.SelectedItem = e.Node.Tag as ILayer;
        }

        protected override void OnNodeMouseDoubleClick(TreeNodeMouseClickEventArgs e)
        {
            base.OnNodeMouseDoubleClick(e);
            IMap map = e.Node.Tag as IMap;
            if (map != null) _app.ActivateMap(map);
        }
    }
}
