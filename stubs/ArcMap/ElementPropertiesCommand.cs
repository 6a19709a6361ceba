// Stand-in for the ArcMap host program: ArcMap's own "Element Properties" command, found by its ProgID as the parts
// execute it (ICommandItem.Execute through the command bars). It shows the properties sheet of the selected graphic
// elements: one tab per page registered in the element property pages category that applies to them, OK, Cancel
// and Apply; a page may bring another to the front (IComPropertySheet2.ActivePageUID).
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using ESRI.ArcGIS.ADF.CATIDs;
using ESRI.ArcGIS.ArcMapUI;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.SystemUI;

namespace ArcMap
{
    [ComVisible(false)]
    [ProgId("esriArcMapUI.ElementPropertiesCommand")]
    [Guid("0C7F1E4B-2E4D-4C8B-9C55-5E3F6A1C7D21")]
    public sealed class ElementPropertiesCommand : ICommand
    {
        private HostApplication _app;

        public int Bitmap { get { return 0; } }
        public string Caption { get { return "Properties..."; } }
        public string Category { get { return "Graphic Element"; } }
        public bool Checked { get { return false; } }
        public bool Enabled { get { return Selection() != null; } }
        public int HelpContextID { get { return 0; } }
        public string HelpFile { get { return null; } }
        public string Message { get { return "Shows the properties of the selected elements"; } }
        public string Name { get { return "Element_Properties"; } }
        public string Tooltip { get { return "Element Properties"; } }
        public void OnCreate(object hook) { _app = hook as HostApplication; }

        /// <summary>The selected elements of the active view as a set, or null when none is selected.</summary>
        private ISet Selection()
        {
            IGraphicsContainerSelect gs = _app == null ? null : ((IMxDocument)_app.Document).ActiveView as IGraphicsContainerSelect;
            if (gs == null || gs.ElementSelectionCount == 0) return null;
            ISet set = new SetClass();
            for (int i = 0; i < gs.ElementSelectionCount; i++) set.Add(gs.get_SelectedElement(i));
            return set;
        }

        public void OnClick()
        {
            ISet set = Selection();
            if (set == null) return;
            using (PropertySheet sheet = new PropertySheet(set)) sheet.ShowDialog(_app);
            _app.RefreshView();
        }

        /// <summary>The properties sheet: the applying pages as tabs, their windows from Activate.</summary>
        private sealed class PropertySheet : Form, IComPropertyPageSite, IComPropertySheet2
        {
            private readonly TabControl _tabs = new TabControl { Dock = DockStyle.Fill };
            private readonly List<IComPropertyPage> _pages = new List<IComPropertyPage>();
            private readonly Button _apply = new Button { Text = "Apply", Enabled = false };
            private Type _front;

            public PropertySheet(ISet objects)
            {
                Text = "Properties";
                ClientSize = new Size(460, 420);
                FormBorderStyle = FormBorderStyle.FixedDialog;
                StartPosition = FormStartPosition.CenterParent;
                MinimizeBox = MaximizeBox = ShowInTaskbar = false;
                Button ok = new Button { Text = "OK", DialogResult = DialogResult.OK };
                Button cancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel };
                FlowLayoutPanel buttons = new FlowLayoutPanel { Dock = DockStyle.Bottom, FlowDirection = FlowDirection.RightToLeft, Height = 36 };
                buttons.Controls.AddRange(new Control[] { _apply, cancel, ok });
                Controls.Add(_tabs);
                Controls.Add(buttons);
                AcceptButton = ok;
                CancelButton = cancel;
                ok.Click += (s, e) => Apply();
                _apply.Click += (s, e) => Apply();
                foreach (Guid clsid in ComponentCategory.ClassesIn(ElementPropertyPages.CATID))
                {
                    Type t = ComClassFinder.FindType("{" + clsid + "}");
                    IComPropertyPage page = t == null ? null : Activator.CreateInstance(t) as IComPropertyPage;
                    if (page == null || !page.Applies(objects)) continue;
                    page.PageSite = this;
                    page.SetObjects(objects);
                    Control c = Control.FromHandle(new IntPtr(page.Activate()));
                    TabPage tab = new TabPage(page.Title) { Tag = t };
                    if (c != null) { c.Dock = DockStyle.Fill; tab.Controls.Add(c); }
                    _pages.Add(page);
                    _tabs.TabPages.Add(tab);
                }
                BringToFront(_front);
                FormClosed += (s, e) => { if (DialogResult != DialogResult.OK) _pages.ForEach(p => p.Cancel()); _pages.ForEach(p => p.Deactivate()); };
            }

            private void Apply()
            {
                foreach (IComPropertyPage p in _pages.Where(x => x.IsPageDirty)) p.Apply();
                _apply.Enabled = false;
            }

            public void PageChanged() { _apply.Enabled = true; }

            public UID ActivePageUID
            {
                get { return _tabs.SelectedTab == null ? null : new UIDClass { Value = ComClassFinder.ProgIdOf((Type)_tabs.SelectedTab.Tag) }; }
                set { BringToFront(_front = ComClassFinder.FindType(Convert.ToString(value.Value))); }
            }

            /// <summary>Selects the page's tab; a page asking while the sheet is being built gets it once it is there.</summary>
            private void BringToFront(Type page)
            {
                TabPage tab = _tabs.TabPages.Cast<TabPage>().FirstOrDefault(p => (Type)p.Tag == page);
                if (tab != null) _tabs.SelectedTab = tab;
            }
        }
    }
}
