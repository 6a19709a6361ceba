// Stand-in for the ArcObjects API (ESRI.ArcGIS.ADF.CATIDs): the component categories. Register(regKey) writes
// <regKey>\Implemented Categories\{catid} in the (Mono) registry, as the real one does; the ArcMap host stand-in
// (stubs/ArcMap) and CategoryFactoryClass read the classes of a category back with ComponentCategory.ClassesIn.
// The category GUIDs are the stand-in's own.
using System;
using System.Collections.Generic;
using Microsoft.Win32;

namespace ESRI.ArcGIS.ADF.CATIDs
{
    /// <summary>Writes, removes and lists category entries under HKCR\CLSID.</summary>
    public static partial class ComponentCategory
    {
        /// <summary>Opens (creating) the key a regasm-style path names, e.g. "HKEY_CLASSES_ROOT\CLSID\{guid}".</summary>
        internal static RegistryKey CreateKey(string path)
        {
            string sub;
            RegistryKey root = RootOf(path, out sub);
            return root.CreateSubKey(sub);
        }

        internal static RegistryKey RootOf(string path, out string sub)
        {
            int i = path.IndexOf('\\');
            string hive = i < 0 ? path : path.Substring(0, i);
            sub = i < 0 ? "" : path.Substring(i + 1);
            switch (hive.ToUpperInvariant())
            {
                case "HKEY_LOCAL_MACHINE": case "HKLM": return Registry.LocalMachine;
                case "HKEY_CURRENT_USER": case "HKCU": return Registry.CurrentUser;
                case "HKEY_CLASSES_ROOT": case "HKCR": return Registry.ClassesRoot;
                default: throw new ArgumentException("Unknown registry hive: " + path);
            }
        }

        public static void Register(string regKey, string catid)
        {
            using (RegistryKey k = CreateKey(regKey + "\\Implemented Categories\\" + catid)) { }
        }

        public static void Unregister(string regKey, string catid)
        {
            string sub;
            RegistryKey root = RootOf(regKey + "\\Implemented Categories\\" + catid, out sub);
            root.DeleteSubKeyTree(sub, false);
        }

        /// <summary>The CLSIDs of HKCR\CLSID that implement the category, in key order.</summary>
        public static List<Guid> ClassesIn(string catid)
        {
            List<Guid> list = new List<Guid>();
            Guid cat = new Guid(catid.Trim('{', '}'));
            using (RegistryKey clsid = Registry.ClassesRoot.OpenSubKey("CLSID"))
            {
                if (clsid == null) return list;
                foreach (string name in clsid.GetSubKeyNames())
                {
                    Guid g;
                    if (!Guid.TryParse(name.Trim('{', '}'), out g)) continue;
                    using (RegistryKey cats = clsid.OpenSubKey(name + "\\Implemented Categories"))
                    {
                        if (cats == null) continue;
                        foreach (string c in cats.GetSubKeyNames())
                        {
                            Guid cg;
                            if (Guid.TryParse(c.Trim('{', '}'), out cg) && cg == cat) { list.Add(g); break; }
                        }
                    }
                }
            }
            return list;
        }
    }

    public static partial class MxCommands
    {
        public const string CATID = "{1e759e2f-3b28-44c3-a9dd-b0cc4e053d80}";
        public static void Register(string regKey) { ComponentCategory.Register(regKey, CATID); }
        public static void Unregister(string regKey) { ComponentCategory.Unregister(regKey, CATID); }
    }

    public static partial class MxCommandBars
    {
        public const string CATID = "{18f9d749-b922-4705-96a2-d8d8a5da53de}";
        public static void Register(string regKey) { ComponentCategory.Register(regKey, CATID); }
        public static void Unregister(string regKey) { ComponentCategory.Unregister(regKey, CATID); }
    }

    public static partial class MxDockableWindows
    {
        public const string CATID = "{37e9a3c3-48cf-47d4-a322-aeb239ceda51}";
        public static void Register(string regKey) { ComponentCategory.Register(regKey, CATID); }
        public static void Unregister(string regKey) { ComponentCategory.Unregister(regKey, CATID); }
    }

    public static partial class MxExtension
    {
        public const string CATID = "{5b07d33a-de00-4b77-89a5-b69c3862209e}";
        public static void Register(string regKey) { ComponentCategory.Register(regKey, CATID); }
        public static void Unregister(string regKey) { ComponentCategory.Unregister(regKey, CATID); }
    }

    public static partial class SxCommands
    {
        public const string CATID = "{6a8de97c-2f0f-4550-8e31-79475e2f3098}";
        public static void Register(string regKey) { ComponentCategory.Register(regKey, CATID); }
        public static void Unregister(string regKey) { ComponentCategory.Unregister(regKey, CATID); }
    }

    public static partial class SxCommandBars
    {
        public const string CATID = "{555cfa4b-67a4-4a7f-bfa7-cf7fb7ac717a}";
        public static void Register(string regKey) { ComponentCategory.Register(regKey, CATID); }
        public static void Unregister(string regKey) { ComponentCategory.Unregister(regKey, CATID); }
    }

    public static partial class SxDockableWindows
    {
        public const string CATID = "{627608eb-cc93-4617-9467-863bb17eafb6}";
        public static void Register(string regKey) { ComponentCategory.Register(regKey, CATID); }
        public static void Unregister(string regKey) { ComponentCategory.Unregister(regKey, CATID); }
    }

    public static partial class SxExtension
    {
        public const string CATID = "{fe45690f-b2e2-494c-a79e-309e13ad182e}";
        public static void Register(string regKey) { ComponentCategory.Register(regKey, CATID); }
        public static void Unregister(string regKey) { ComponentCategory.Unregister(regKey, CATID); }
    }

    public static partial class EditTasks
    {
        public const string CATID = "{bec867b8-41c0-4cca-a034-ec7ce6c3b10f}";
        public static void Register(string regKey) { ComponentCategory.Register(regKey, CATID); }
        public static void Unregister(string regKey) { ComponentCategory.Unregister(regKey, CATID); }
    }

    public static partial class ElementPropertyPages
    {
        public const string CATID = "{d2311615-e497-41b0-8bac-5a8f5f5508d8}";
        public static void Register(string regKey) { ComponentCategory.Register(regKey, CATID); }
        public static void Unregister(string regKey) { ComponentCategory.Unregister(regKey, CATID); }
    }
}
