// Stand-in for the ArcMap host program: the dockable windows registered in the MxDockableWindows (SxDockableWindows)
// category. Each class is created at start, OnCreate(app) called, and the control behind ChildHWND shown in a tab of
// the left, right, top or bottom dock panel (IDockableWindowInitialPlacement, else right) or a floating window;
// windows start hidden until IDockableWindow.Show(true).
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using ESRI.ArcGIS.ADF.CATIDs;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Framework;

namespace ArcMap
{
    /// <summary>
    /// Creates the dockable window definitions found in a component category once, at start, and
    /// shows each one's child control either as a tab in one of four side panels or in its own
    /// floating form, keeping every window hidden until it is shown.
    /// </summary>
    internal sealed class DockManager
    {
        private readonly HostApplication _app;
        private readonly List<DockableWindow> _windows = new List<DockableWindow>();
        private readonly Dictionary<esriDockFlags, DockSide> _sides = new Dictionary<esriDockFlags, DockSide>();

        public DockManager(HostApplication app) { _app = app; }

        /// <summary>Adds the four dock panels (each with its splitter) around the map view.</summary>
        public void AddPanels(Control.ControlCollection controls)
        {
            foreach (var pair in new[] {
                Tuple.Create(esriDockFlags.esriDockBottom, DockStyle.Bottom), Tuple.Create(esriDockFlags.esriDockTop, DockStyle.Top),
                Tuple.Create(esriDockFlags.esriDockRight, DockStyle.Right), Tuple.Create(esriDockFlags.esriDockLeft, DockStyle.Left) })
            {
                DockSide side = new DockSide(pair.Item2);
                _sides[pair.Item1] = side;
                controls.Add(side.Splitter);
                controls.Add(side.Panel);
            }
        }

        public void Build(string catid)
        {
            foreach (Guid clsid in ComponentCategory.ClassesIn(catid))
            {
                Type t = ComClassFinder.FindType("{" + clsid + "}");
                if (t == null) continue;
                IDockableWindowDef def;
                try
                {
                    def = Activator.CreateInstance(t) as IDockableWindowDef;
                    if (def == null) continue;
                    def.OnCreate(_app);
                }
                catch (Exception ex) { Console.Error.WriteLine("ArcMap: dockable window " + t.FullName + " failed to create: " + ex); continue; }
                _windows.Add(new DockableWindow(this, t, def));
            }
        }

        public IDockableWindow Find(UID id)
        {
            if (id == null || id.Value == null) return null;
            Type t = ComClassFinder.FindType(id.Value.ToString());
            return _windows.FirstOrDefault(w => w.Type == t);
        }

        internal DockSide Side(esriDockFlags flags)
        {
            foreach (esriDockFlags f in new[] { esriDockFlags.esriDockLeft, esriDockFlags.esriDockRight, esriDockFlags.esriDockTop, esriDockFlags.esriDockBottom })
                if ((flags & f) != 0) return _sides[f];
            return _sides[esriDockFlags.esriDockRight];
        }

        internal HostApplication App { get { return _app; } }

        public void Destroy()
        {
            foreach (DockableWindow w in _windows)
            {
                try { w.Definition.OnDestroy(); } catch (Exception ex) { Console.Error.WriteLine("ArcMap: OnDestroy: " + ex.Message); }
            }
        }
    }

    /// <summary>One dock side: a panel with a tab per shown window, hidden while it has none.</summary>
    internal sealed class DockSide
    {
        public readonly Panel Panel;
        public readonly Splitter Splitter;
        public readonly TabControl Tabs = new TabControl { Dock = DockStyle.Fill };

        public DockSide(DockStyle dock)
        {
            Panel = new Panel { Dock = dock, Visible = false, Width = 300, Height = 220 };
            Splitter = new Splitter { Dock = dock, Visible = false };
            Panel.Controls.Add(Tabs);
        }

        public void Add(TabPage page, int width, int height)
        {
            if (!Tabs.TabPages.Contains(page)) Tabs.TabPages.Add(page);
            Tabs.SelectedTab = page;
            if (!Panel.Visible)
            {
                if (width > 0 && (Panel.Dock == DockStyle.Left || Panel.Dock == DockStyle.Right)) Panel.Width = width;
                if (height > 0 && (Panel.Dock == DockStyle.Top || Panel.Dock == DockStyle.Bottom)) Panel.Height = height;
            }
            Panel.Visible = Splitter.Visible = true;
        }

        public void Remove(TabPage page)
        {
            Tabs.TabPages.Remove(page);
            Panel.Visible = Splitter.Visible = Tabs.TabPages.Count > 0;
        }
    }

    internal sealed class DockableWindow : IDockableWindow, IWindowPosition
    {
        private readonly DockManager _manager;
        private readonly TabPage _page = new TabPage();
        private Form _floating;
        private DockSide _side;
        private esriDockFlags _position = esriDockFlags.esriDockRight;
        private int _width, _height;
        private string _caption;

        public DockableWindow(DockManager manager, Type type, IDockableWindowDef def)
        {
            _manager = manager;
            Type = type;
            Definition = def;
            IDockableWindowInitialPlacement placement = def as IDockableWindowInitialPlacement;
            if (placement != null)
            {
                try { _position = placement.DockPosition; _width = placement.Width; _height = placement.Height; }
                catch (Exception) { }
            }
            _page.Text = Caption;
        }

        public readonly Type Type;
        public readonly IDockableWindowDef Definition;

        private Control Child
        {
            get
            {
                try { return Control.FromHandle(new IntPtr(Definition.ChildHWND)); }
                catch (Exception ex) { Console.Error.WriteLine("ArcMap: ChildHWND of " + Type.FullName + ": " + ex.Message); return null; }
            }
        }

        public string Caption
        {
            get { return _caption ?? Definition.Caption; }
            set { _caption = value; _page.Text = value; if (_floating != null) _floating.Text = value; }
        }
        public string Name { get { return Definition.Name; } }
        public UID ID { get { return new UIDClass { Value = ComClassFinder.ProgIdOf(Type) }; } }
        public object UserData { get { return Definition.UserData; } }

        public bool IsVisible()
        {
            return (_floating != null && _floating.Visible) || (_side != null && _side.Tabs.TabPages.Contains(_page));
        }

        public void Show(bool show)
        {
            if (show == IsVisible()) return;
            if (!show) { Hide(); return; }
            Control child = Child;
            if (child == null) return;
            child.Dock = DockStyle.Fill;
            // A form given as the window's content is set in the tab as ArcMap sets its hWnd in the pane.
            Form form = child as Form;
            if (form != null) { form.TopLevel = false; form.FormBorderStyle = FormBorderStyle.None; }
            if ((_position & esriDockFlags.esriDockFloat) != 0)
            {
                if (_floating == null)
                {
                    _floating = new Form { Text = Caption, FormBorderStyle = FormBorderStyle.SizableToolWindow, ShowInTaskbar = false, Owner = _manager.App,
                        ClientSize = new Size(_width > 0 ? _width : 320, _height > 0 ? _height : 260) };
                    _floating.FormClosing += (s, e) => { if (e.CloseReason == CloseReason.UserClosing) { e.Cancel = true; _floating.Hide(); } };
                }
                _floating.Controls.Add(child);
                child.Visible = true;
                _floating.Show();
            }
            else
            {
                _side = _manager.Side(_position);
                _page.Controls.Add(child);
                child.Visible = true;
                _side.Add(_page, _width, _height);
            }
        }

        private void Hide()
        {
            if (_floating != null) _floating.Hide();
            if (_side != null) _side.Remove(_page);
        }

        public void Dock(esriDockFlags dockFlags)
        {
            if ((dockFlags & esriDockFlags.esriDockShow) != 0) { Show(true); return; }
            if ((dockFlags & esriDockFlags.esriDockHide) != 0) { Show(false); return; }
            if ((dockFlags & esriDockFlags.esriDockToggle) != 0) { Show(!IsVisible()); return; }
            bool visible = IsVisible();
            Hide();
            _position = dockFlags;
            if (visible) Show(true);
        }

        // ---- IWindowPosition ----
        private Control Frame { get { return _floating != null && _floating.Visible ? (Control)_floating : _side != null ? _side.Panel : null; } }
        public int Left { get { return Frame == null ? 0 : Frame.Left; } set { if (_floating != null) _floating.Left = value; } }
        public int Top { get { return Frame == null ? 0 : Frame.Top; } set { if (_floating != null) _floating.Top = value; } }
        public int Width { get { return Frame == null ? _width : Frame.Width; } set { _width = value; if (Frame != null) Frame.Width = value; } }
        public int Height { get { return Frame == null ? _height : Frame.Height; } set { _height = value; if (Frame != null) Frame.Height = value; } }
        public esriWindowState State
        {
            get { return (_position & esriDockFlags.esriDockFloat) != 0 ? esriWindowState.esriWSFloating : esriWindowState.esriWSNormal; }
            set { if (value == esriWindowState.esriWSFloating) Dock(esriDockFlags.esriDockFloat); }
        }
        public void Move(int left, int top, int width, int height)
        {
            _width = width; _height = height;
            if (_floating != null) _floating.SetBounds(left, top, width, height);
        }
    }
}
