// Stand-in for the ArcMap host program: the command bars. Menus and toolbars come from the classes registered in the
// MxCommandBars (SxCommandBars) category: IToolBarDef as toolbars (shown when listed under PremierToolbars, else from
// View > Toolbars), IMenuDef + IRootLevelMenu under Customize > Menus (in ArcMap a root-level menu is placed by the
// user or by a toolbar that lists it), other menus where an item names them; each item's ID (ProgID or {CLSID}) is created once
// per window, ICommand.OnCreate(app) called, and Enabled/Checked/Caption asked before it is shown; OnClick on a click,
// an ITool becomes the current tool, an IToolControl puts its window on the toolbar.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using ESRI.ArcGIS.ADF.CATIDs;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.SystemUI;

namespace ArcMap
{
    /// <summary>
    /// Builds the Toolbars and Menus lists from the classes in a component category and turns menu
    /// and toolbar definitions into WinForms tool strips and menu items, creating each definition
    /// and each command once and caching it by its type. Toolbar items are kept so that their
    /// enabled, checked and caption states can be asked again.
    /// </summary>
    internal sealed class CommandBars : ICommandBars
    {
        private readonly HostApplication _app;
        private readonly Dictionary<Type, CommandItem> _commands = new Dictionary<Type, CommandItem>();
        private readonly Dictionary<Type, BarItem> _bars = new Dictionary<Type, BarItem>();
        private readonly List<ToolStripItem> _toolbarItems = new List<ToolStripItem>();
        private ToolStripPanel _panel;

        public CommandBars(HostApplication app) { _app = app; }

        public void Build(string catid, ToolStripPanel panel, ToolStripMenuItem toolbarsMenu, ToolStripMenuItem menusMenu)
        {
            _panel = panel;
            toolbarsMenu.DropDownItems.Clear();
            menusMenu.DropDownItems.Clear();
            foreach (Guid clsid in ComponentCategory.ClassesIn(catid))
            {
                Type t = ComClassFinder.FindType("{" + clsid + "}");
                if (t == null) continue;
                BarItem bar = GetBar(t);
                if (bar == null) continue;
                if (bar.Definition is IToolBarDef)
                {
                    BarItem b = bar;
                    ToolStripMenuItem toggle = new ToolStripMenuItem(bar.Caption);
                    toggle.Click += (s, e) => b.Dock(b.IsVisible() ? esriDockFlags.esriDockHide : esriDockFlags.esriDockShow, null);
                    toolbarsMenu.DropDownItems.Add(toggle);
                    toolbarsMenu.DropDownOpening += (s, e) => toggle.Checked = b.IsVisible();
                    if (HostSettings.IsPremierToolbar(clsid)) bar.Dock(esriDockFlags.esriDockShow, null);
                }
                else if (bar.Definition is IRootLevelMenu)
                {
                    menusMenu.DropDownItems.Add(bar.CreateMenuItem());
                }
            }
            if (toolbarsMenu.DropDownItems.Count == 0) toolbarsMenu.DropDownItems.Add("(none)");
            if (menusMenu.DropDownItems.Count == 0) menusMenu.DropDownItems.Add("(none)");
        }

        /// <summary>The menu or toolbar definition class, created once.</summary>
        private BarItem GetBar(Type t)
        {
            BarItem bar;
            if (_bars.TryGetValue(t, out bar)) return bar;
            object def;
            try { def = Activator.CreateInstance(t); }
            catch (Exception ex) { Console.Error.WriteLine("ArcMap: cannot create " + t.FullName + ": " + ex.Message); return null; }
            if (!(def is IMenuDef) && !(def is IToolBarDef)) return null;
            bar = new BarItem(this, t, def);
            _bars[t] = bar;
            return bar;
        }

        /// <summary>The command a ProgID or {CLSID} names, created (and OnCreate called) when create is true.</summary>
        public CommandItem FindCommand(string id, bool create)
        {
            Type t = ComClassFinder.FindType(id);
            if (t == null) return null;
            CommandItem item;
            if (_commands.TryGetValue(t, out item)) return item;
            if (!create || !typeof(ICommand).IsAssignableFrom(t)) return null;
            ICommand cmd;
            try
            {
                cmd = (ICommand)Activator.CreateInstance(t);
                cmd.OnCreate(_app);
            }
            catch (Exception ex)
            {
                Console.Error.WriteLine("ArcMap: command " + id + " failed to create: " + ex);
                return null;
            }
            item = new CommandItem(_app, t, cmd);
            _commands[t] = item;
            return item;
        }

        public ICommandItem Find(object identifier, bool noRecurse, bool noCreate)
        {
            string id = identifier is IUID ? Convert.ToString(((IUID)identifier).Value) : Convert.ToString(identifier);
            Type t = ComClassFinder.FindType(id);
            if (t == null) return null;
            if (typeof(IMenuDef).IsAssignableFrom(t) || typeof(IToolBarDef).IsAssignableFrom(t))
            {
                BarItem bar;
                if (_bars.TryGetValue(t, out bar)) return bar;
                return noCreate ? null : GetBar(t);
            }
            return FindCommand(id, !noCreate);
        }

        /// <summary>Shows a toolbar on the toolbar panel.</summary>
        internal void ShowToolbar(ToolStrip strip)
        {
            if (strip.Parent == null) _panel.Join(strip, _panel.Rows.Length);
            strip.Visible = true;
            LayOutRows();
        }

        /// <summary>
        /// Each shown toolbar on a row of its own, the panel as high as its rows, and a hosted tool control where its item
        /// is (Mono's panel keeps its first height and leaves a hosted control at the strip's left edge).
        /// </summary>
        internal void LayOutRows()
        {
            int y = 0;
            foreach (ToolStrip strip in _panel.Controls.OfType<ToolStrip>().Where(c => c.Visible))
            {
                strip.Location = new Point(0, y);
                y += strip.Height;
                foreach (ToolStripControlHost host in strip.Items.OfType<ToolStripControlHost>()) host.Size = host.Control.Size;
                strip.PerformLayout();
                foreach (ToolStripControlHost host in strip.Items.OfType<ToolStripControlHost>()) host.Control.Location = host.Bounds.Location;
            }
            _panel.MinimumSize = new Size(0, y);
            _panel.Height = y;
        }

        /// <summary>Adds the items of a menu or toolbar definition (sub-menus by their own definitions).</summary>
        internal void AddItems(object def, ToolStripItemCollection items, bool onToolbar, int depth)
        {
            IMenuDef menuDef = def as IMenuDef;
            IToolBarDef barDef = def as IToolBarDef;
            int count = menuDef != null ? menuDef.ItemCount : barDef.ItemCount;
            for (int pos = 0; pos < count; pos++)
            {
                ItemDef itemDef = new ItemDef();
                try
                {
                    if (menuDef != null) menuDef.GetItemInfo(pos, itemDef); else barDef.GetItemInfo(pos, itemDef);
                }
                catch (Exception ex) { Console.Error.WriteLine("ArcMap: GetItemInfo(" + pos + ") failed: " + ex.Message); continue; }
                if (string.IsNullOrEmpty(itemDef.ID)) continue;
                if (itemDef.Group && items.Count > 0) items.Add(new ToolStripSeparator());
                Type t = ComClassFinder.FindType(itemDef.ID);
                if (t == null) continue;
                if (typeof(IMenuDef).IsAssignableFrom(t))
                {
                    BarItem sub = GetBar(t);
                    if (sub != null && depth < 8)
                    {
                        ToolStripMenuItem subItem = sub.CreateMenuItem(depth + 1);
                        if (onToolbar)
                        {
                            ToolStripDropDownButton drop = new ToolStripDropDownButton(subItem.Text);
                            ((BarItem)sub).FillLater(drop, depth + 1);
                            items.Add(drop);
                        }
                        else items.Add(subItem);
                    }
                    continue;
                }
                CommandItem cmd = FindCommand(itemDef.ID, true);
                if (cmd == null) continue;
                ToolStripItem ui = cmd.CreateUI(onToolbar);
                items.Add(ui);
                if (onToolbar) _toolbarItems.Add(ui);
            }
        }

        /// <summary>Asks each toolbar command for Enabled/Checked/Caption (ArcMap does this when idle).</summary>
        internal void RefreshToolbars()
        {
            foreach (ToolStripItem ui in _toolbarItems)
            {
                if (ui.Owner == null || !ui.Owner.Visible) continue;
                CommandItem cmd = ui.Tag as CommandItem;
                if (cmd != null) cmd.UpdateUI(ui);
            }
        }
    }

    /// <summary>The IItemDef handed to GetItemInfo.</summary>
    internal sealed class ItemDef : IItemDef
    {
        public string ID { get; set; }
        public bool Group { get; set; }
        public int SubType { get; set; }
    }

    /// <summary>A placed command: its ICommand, the item's UI and ICommandItem.</summary>
    internal sealed class CommandItem : ICommandItem
    {
        private readonly HostApplication _app;
        private readonly Type _type;
        private string _caption;

        public CommandItem(HostApplication app, Type type, ICommand command)
        {
            _app = app;
            _type = type;
            Command = command;
        }

        public ICommand Command { get; private set; }
        public UID ID { get { return new UIDClass { Value = ComClassFinder.ProgIdOf(_type) }; } }
        public string Name { get { return Safe(() => Command.Name, _type.Name); } }
        public string Category { get { return Safe(() => Command.Category, ""); } }
        public string Caption
        {
            get { return _caption ?? Safe(() => Command.Caption, _type.Name); }
            set { _caption = value; }
        }

        private static T Safe<T>(Func<T> f, T fallback)
        {
            try { return f(); } catch (Exception ex) { Console.Error.WriteLine("ArcMap: " + ex.Message); return fallback; }
        }

        /// <summary>A click: OnClick when enabled; a tool then becomes the current tool. False when not enabled.</summary>
        public bool Click()
        {
            if (!Safe(() => Command.Enabled, false)) return false;
            Execute();
            return true;
        }

        public void Execute()
        {
            try
            {
                Command.OnClick();
                if (Command is ITool) _app.CurrentTool = this;
            }
            catch (Exception ex) { _app.ShowError(Caption, ex); }
            _app.RefreshView();
        }

        public void Refresh() { _app.Bars.RefreshToolbars(); }

        public ToolStripItem CreateUI(bool onToolbar)
        {
            ToolStripItem ui;
            IToolControl control = Command as IToolControl;
            Control hosted = null;
            if (control != null && onToolbar)
            {
                try { hosted = Control.FromHandle(new IntPtr(control.hWnd)); }
                catch (Exception ex) { Console.Error.WriteLine("ArcMap: tool control " + _type.FullName + ": " + ex.Message); }
            }
            if (hosted != null)
            {
                try { control.OnDrop(esriCmdBarType.esriCmdBarTypeToolbar); } catch (Exception) { }
                ui = new ToolStripControlHost(hosted);
            }
            else if (onToolbar) ui = new ToolStripButton();
            else ui = new ToolStripMenuItem();
            ui.Tag = this;
            // Items show their captions: ICommand.Bitmap is a handle cut to 32 bits, which a 64-bit Mono cannot turn
            // back into an image (the attempt crashes in libgdiplus).
            if (ui is ToolStripButton) ui.DisplayStyle = ToolStripItemDisplayStyle.Text;
            if (!(ui is ToolStripControlHost)) ui.Click += (s, e) => Click();
            UpdateUI(ui);
            return ui;
        }

        public void UpdateUI(ToolStripItem ui)
        {
            ui.Enabled = Safe(() => Command.Enabled, false);
            if (ui is ToolStripControlHost) return;
            ui.Text = Caption;
            ui.ToolTipText = Safe(() => Command.Tooltip, null);
            bool check = Safe(() => Command.Checked, false) || (_app.CurrentTool == this);
            ToolStripMenuItem mi = ui as ToolStripMenuItem;
            if (mi != null) mi.Checked = check;
            ToolStripButton b = ui as ToolStripButton;
            if (b != null) b.Checked = check;
        }
    }

    /// <summary>A menu or toolbar from its definition: ICommandItem and ICommandBar.</summary>
    internal sealed class BarItem : ICommandItem, ICommandBar
    {
        private readonly CommandBars _bars;
        private readonly Type _type;
        private ToolStrip _strip;

        public BarItem(CommandBars bars, Type type, object definition)
        {
            _bars = bars;
            _type = type;
            Definition = definition;
        }

        public object Definition { get; private set; }
        public ICommand Command { get { return null; } }
        public UID ID { get { return new UIDClass { Value = ComClassFinder.ProgIdOf(_type) }; } }
        public string Name { get { return Definition is IMenuDef ? ((IMenuDef)Definition).Name : ((IToolBarDef)Definition).Name; } }
        public string Category { get { return ""; } }
        public string Caption
        {
            get { return Definition is IMenuDef ? ((IMenuDef)Definition).Caption : ((IToolBarDef)Definition).Caption; }
            // Setting the caption of a menu or toolbar is ignored in this stub, whereas in ArcMap
            // ICommandItem.Caption can be set to rename the item.
            set { }
        }

        public void Execute() { Dock(IsVisible() ? esriDockFlags.esriDockHide : esriDockFlags.esriDockShow, null); }
        public void Refresh() { _bars.RefreshToolbars(); }

        /// <summary>A menu item whose drop-down is filled (and its commands' states asked) each time it opens.</summary>
        public ToolStripMenuItem CreateMenuItem(int depth = 0)
        {
            ToolStripMenuItem item = new ToolStripMenuItem(Caption);
            item.DropDownItems.Add("(empty)");
            FillLater(item, depth);
            return item;
        }

        public void FillLater(ToolStripDropDownItem item, int depth)
        {
            item.DropDownOpening += (s, e) =>
            {
                item.DropDownItems.Clear();
                _bars.AddItems(Definition, item.DropDownItems, false, depth);
                if (item.DropDownItems.Count == 0) item.DropDownItems.Add(new ToolStripMenuItem("(empty)") { Enabled = false });
            };
        }

        // ---- ICommandBar ----
        public void Dock(esriDockFlags dockFlags, ICommandBar referenceBar)
        {
            if (!(Definition is IToolBarDef)) return;
            bool show = (dockFlags & esriDockFlags.esriDockHide) == 0;
            if ((dockFlags & esriDockFlags.esriDockToggle) != 0) show = !IsVisible();
            if (show)
            {
                if (_strip == null)
                {
                    _strip = new ToolStrip { Text = Caption, GripStyle = ToolStripGripStyle.Visible };
                    _bars.AddItems(Definition, _strip.Items, true, 0);
                }
                _bars.ShowToolbar(_strip);
                _bars.RefreshToolbars();
            }
            else if (_strip != null)
            {
                _strip.Visible = false;
                _bars.LayOutRows();
            }
        }

        public bool IsVisible() { return _strip != null && _strip.Visible; }

        /// <summary>
        /// This stub ignores noRecurse and looks the identifier up among all bars and commands
        /// already created, not only among this bar's own items as ArcMap's ICommandBar.Find does.
        /// </summary>
        public ICommandItem Find(object identifier, bool noRecurse)
        {
            return _bars.Find(identifier, noRecurse, true);
        }
    }
}
