// Stand-in for the ArcObjects API (ESRI.ArcGIS.Controls): the toolbar control, a plain WinForms strip (no ActiveX)
// buddied to a map control, with the members part 026 (Hazus risk assessment) calls. Written from the callers, not
// the real library. Of the ArcObjects controls commands only the select features tool is in the stand-in (its
// button on the strip, in the command pool, a click on the buddy map selecting the selectable features there, Shift
// adding or taking away); the others (navigation, clear selection, identify) show as disabled buttons with the
// command's name, and the command pool finds none of them.
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.SystemUI;

namespace ESRI.ArcGIS.Controls
{
    public partial interface ICommandPool
    {
        object FindByUID(ESRI.ArcGIS.esriSystem.IUID uid);
    }

    public partial class CommandPoolClass : ICommandPool
    {
        internal readonly List<ICommand> Commands = new List<ICommand>();

        /// <summary>The command on the toolbar whose ProgID the UID holds; null for the commands the stand-in lacks.</summary>
        public object FindByUID(ESRI.ArcGIS.esriSystem.IUID uid) { return Commands.Find(c => c.Name == (string)uid.Value); }
    }

    public partial class AxToolbarControl : ToolStrip, ISupportInitialize
    {
        private readonly CommandPoolClass _pool = new CommandPoolClass();

        public object Buddy { get; private set; }

        public ICommandPool CommandPool { get { return _pool; } }

        public ITool CurrentTool { get; set; }

        /// <summary>The map control whose mouse presses go to the current tool.</summary>
        public void SetBuddyControl(object buddy)
        {
            Buddy = buddy;
            AxMapControl map = buddy as AxMapControl;
            if (map != null) map.OnMouseDown += (s, e) => { if (CurrentTool != null) CurrentTool.OnMouseDown(e.button, e.shift, e.x, e.y); };
        }

        public void AddToolbarDef(object toolbarDef, int index, bool beginGroup, int groupIndex, esriCommandStyles style)
        {
            AddItem(toolbarDef, 0, index, beginGroup, groupIndex, style);
        }

        public void AddItem(object item, int subType, int index, bool beginGroup, int groupIndex, esriCommandStyles style)
        {
            string name = item.ToString();
            if (beginGroup && Items.Count > 0)
                Items.Add(new ToolStripSeparator());
            ToolStripButton button = new ToolStripButton(name.Substring(name.LastIndexOf('.') + 1)) { Enabled = false };
            if (name == SelectFeaturesTool.ProgId)
            {
                SelectFeaturesTool tool = new SelectFeaturesTool(this);
                _pool.Commands.Add(tool);
                button.Enabled = true;
                button.Click += delegate { CurrentTool = tool; };
            }
            Items.Add(button);
        }

        public void BeginInit() { }

        public void EndInit() { }
    }

    /// <summary>
    /// The controls' select features tool: a click on the buddy map selects the features of its visible, selectable
    /// feature layers under the pointer (a new selection; with Shift, those features added or taken away).
    /// </summary>
    internal sealed class SelectFeaturesTool : ICommand, ITool
    {
        public const string ProgId = "esriControls.ControlsSelectFeaturesTool";
        private readonly AxToolbarControl _toolbar;

        public SelectFeaturesTool(AxToolbarControl toolbar) { _toolbar = toolbar; }

        public int Bitmap { get { return 0; } }
        public string Caption { get { return "Select Features"; } }
        public string Category { get { return "Selection"; } }
        public bool Checked { get { return _toolbar.CurrentTool == this; } }
        public bool Enabled { get { return true; } }
        public int HelpContextID { get { return 0; } }
        public string HelpFile { get { return ""; } }
        public string Message { get { return "Select features by clicking"; } }
        public string Name { get { return ProgId; } }
        public string Tooltip { get { return Caption; } }
        public void OnClick() { _toolbar.CurrentTool = this; }
        public void OnCreate(object hook) { }

        public int Cursor { get { return 0; } }
        public bool Deactivate() { return true; }
        public bool OnContextMenu(int x, int y) { return false; }
        public void OnDblClick() { }
        public void OnKeyDown(int keyCode, int shift) { }
        public void OnKeyUp(int keyCode, int shift) { }
        public void OnMouseMove(int button, int shift, int x, int y) { }
        public void OnMouseUp(int button, int shift, int x, int y) { }
        public void Refresh(int hdc) { }

        public void OnMouseDown(int button, int shift, int x, int y)
        {
            AxMapControl map = _toolbar.Buddy as AxMapControl;
            if (map == null || button != 1) return;
            // the pointer with a few pixels around it, in map units
            IPoint at = map.ToMapPoint(x, y), corner = map.ToMapPoint(x + 3, y + 3);
            EnvelopeClass box = new EnvelopeClass();
            box.PutCoords(2 * at.X - corner.X, corner.Y, corner.X, 2 * at.Y - corner.Y);
            for (int i = 0; i < map.Map.LayerCount; i++)
            {
                IFeatureLayer layer = map.Map.get_Layer(i) as IFeatureLayer;
                if (layer == null || !layer.Selectable || !layer.Visible || !(layer is IFeatureSelection)) continue;
                ISpatialFilter filter = new SpatialFilterClass { Geometry = box, SpatialRel = esriSpatialRelEnum.esriSpatialRelIntersects };
                ((IFeatureSelection)layer).SelectFeatures(filter, (shift & 1) != 0 ? esriSelectionResultEnum.esriSelectionResultXOR : esriSelectionResultEnum.esriSelectionResultNew, false);
            }
            map.Invalidate();
        }
    }
}
