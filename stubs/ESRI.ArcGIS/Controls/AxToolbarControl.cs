// Stand-in for the ArcObjects API (ESRI.ArcGIS.Controls): the toolbar control, a plain WinForms strip (no ActiveX)
// buddied to a map control, with the members part 026 (Hazus risk assessment) calls. Written from the callers, not
// the real library. The ArcObjects controls commands (navigation, select, identify) are not part of the stand-in:
// each item added shows as a disabled button with the command's name, and the command pool finds none of them.
using System.ComponentModel;
using System.Windows.Forms;
using ESRI.ArcGIS.SystemUI;

namespace ESRI.ArcGIS.Controls
{
    public partial interface ICommandPool
    {
        object FindByUID(ESRI.ArcGIS.esriSystem.IUID uid);
    }

    public partial class CommandPoolClass : ICommandPool
    {
        /// <summary>Null: no command of the controls library is in the stand-in's pool.</summary>
        public object FindByUID(ESRI.ArcGIS.esriSystem.IUID uid) { return null; }
    }

    public partial class AxToolbarControl : ToolStrip, ISupportInitialize
    {
        private readonly CommandPoolClass _pool = new CommandPoolClass();

        public object Buddy { get; private set; }

        public ICommandPool CommandPool { get { return _pool; } }

        public ITool CurrentTool { get; set; }

        public void SetBuddyControl(object buddy) { Buddy = buddy; }

        public void AddToolbarDef(object toolbarDef, int index, bool beginGroup, int groupIndex, esriCommandStyles style)
        {
            AddItem(toolbarDef, 0, index, beginGroup, groupIndex, style);
        }

        public void AddItem(object item, int subType, int index, bool beginGroup, int groupIndex, esriCommandStyles style)
        {
            string name = item.ToString();
            if (beginGroup && Items.Count > 0)
                Items.Add(new ToolStripSeparator());
            Items.Add(new ToolStripButton(name.Substring(name.LastIndexOf('.') + 1)) { Enabled = false });
        }

        public void BeginInit() { }

        public void EndInit() { }
    }
}
