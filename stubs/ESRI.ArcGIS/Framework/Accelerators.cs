// Stand-in for the ArcObjects API (ESRI.ArcGIS.Framework): the members part 015 (the ArcMap extension) uses beyond
// the others; a plain working replacement written from the callers, not the real library. The accelerator table keeps
// the document's shortcut keys as data; the host stand-in runs the command of a pressed key.
using System.Collections.Generic;
using ESRI.ArcGIS.esriSystem;

namespace ESRI.ArcGIS.Framework
{
    public partial interface IAccelerator
    {
        object CommandID { get; }
        int Key { get; }
        bool IsCtrl { get; }
        bool IsAlt { get; }
        bool IsShift { get; }
    }

    public partial interface IAcceleratorTable
    {
        int Count { get; }
        IAccelerator FindByKey(int key, bool ctrl, bool alt, bool shift);
        bool Add(object commandID, int key, bool ctrl, bool alt, bool shift);
    }

    public partial interface IDocument
    {
        IAcceleratorTable Accelerators { get; }
    }

    /// <summary>Redraws the bitmap of a command on the command bars.</summary>
    public partial interface IApplicationRefreshBitmap
    {
        void RefreshBitmap(UID commandID);
    }

    public partial class AcceleratorClass : IAccelerator
    {
        public object CommandID { get; set; }
        public int Key { get; set; }
        public bool IsCtrl { get; set; }
        public bool IsAlt { get; set; }
        public bool IsShift { get; set; }
    }

    /// <summary>A document's shortcut keys: at most one command per key combination.</summary>
    public partial class AcceleratorTableClass : IAcceleratorTable
    {
        private readonly List<AcceleratorClass> _items = new List<AcceleratorClass>();

        public int Count { get { return _items.Count; } }

        public IAccelerator FindByKey(int key, bool ctrl, bool alt, bool shift)
        {
            return _items.Find(a => a.Key == key && a.IsCtrl == ctrl && a.IsAlt == alt && a.IsShift == shift);
        }

        public bool Add(object commandID, int key, bool ctrl, bool alt, bool shift)
        {
            if (FindByKey(key, ctrl, alt, shift) != null) return false;
            _items.Add(new AcceleratorClass { CommandID = commandID, Key = key, IsCtrl = ctrl, IsAlt = alt, IsShift = shift });
            return true;
        }
    }
}
