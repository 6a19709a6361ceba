// Stand-in for the ArcObjects API (ESRI.ArcGIS.esriSystem): UID and the extension interfaces that the
// ArcMap host stand-in (stubs/ArcMap) starts. UID keeps a ProgID or "{guid}" string; ComClassFinder resolves it to the
// loaded class whose [ProgId]/[Guid] attribute fits, as the COM registry would (a CLSID of no loaded class: from the
// assembly its registration names).
// Note: UIDClass derives from UID (not the other way round) because the parts assign a UIDClass where a UID is asked.
using System;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;

namespace ESRI.ArcGIS.esriSystem
{
    public partial interface IUID
    {
        object Value { get; set; }
        int SubType { get; set; }
    }

    public partial class UID : IUID
    {
        public object Value { get; set; }
        public int SubType { get; set; }

        /// <summary>True when both name the same class (ProgID and {guid} of one class count as equal).</summary>
        public bool Compare(IUID other)
        {
            if (other == null || Value == null || other.Value == null) return false;
            if (string.Equals(Value.ToString(), other.Value.ToString(), StringComparison.OrdinalIgnoreCase)) return SubType == other.SubType;
            Type a = ComClassFinder.FindType(Value.ToString()), b = ComClassFinder.FindType(other.Value.ToString());
            return a != null && a == b && SubType == other.SubType;
        }

        public override string ToString() { return Convert.ToString(Value); }
    }

    public partial class UIDClass : UID { }

    public enum esriExtensionState
    {
        esriESEnabled = 1,
        esriESDisabled = 2,
        esriESUnavailable = 4
    }

    /// <summary>An application extension: the host calls Startup with itself (the IApplication) and Shutdown when it closes.</summary>
    public partial interface IExtension
    {
        string Name { get; }
        void Startup(ref object initializationData);
        void Shutdown();
    }

    /// <summary>An extension the user switches on and off (Extensions dialog); the host sets State.</summary>
    public partial interface IExtensionConfig
    {
        string Description { get; }
        string ProductName { get; }
        esriExtensionState State { get; set; }
    }

    public partial interface IExtensionManager
    {
        int ExtensionCount { get; }
        IExtension get_Extension(int index);
        IExtension FindExtension(object nameOrID);
    }

    /// <summary>
    /// Resolves a ProgID or "{guid}" to a class of the loaded assemblies, the way the COM registry would:
    /// a class fits when its [ProgId] (or, without one, its full name) or its CLSID ([Guid]) equals the text.
    /// </summary>
    public static partial class ComClassFinder
    {
        private static readonly System.Collections.Generic.Dictionary<string, Type> _found =
            new System.Collections.Generic.Dictionary<string, Type>(StringComparer.OrdinalIgnoreCase);

        static ComClassFinder()
        {
            AppDomain.CurrentDomain.AssemblyLoad += (s, e) => { lock (_found) _found.Clear(); };
        }

        public static Type FindType(string progIdOrGuid)
        {
            if (string.IsNullOrEmpty(progIdOrGuid)) return null;
            string text = progIdOrGuid.Trim();
            Type found;
            lock (_found)
                if (_found.TryGetValue(text, out found)) return found;
            found = Search(text) ?? SearchRegistered(text);
            if (found != null) lock (_found) _found[text] = found;
            return found;
        }

        private static Type Search(string text)
        {
            Guid guid;
            bool isGuid = Guid.TryParse(text.Trim('{', '}'), out guid);
            foreach (Assembly asm in AppDomain.CurrentDomain.GetAssemblies())
            {
                if (asm.IsDynamic) continue;
                Type[] types;
                try { types = asm.GetTypes(); }
                catch (ReflectionTypeLoadException ex) { types = ex.Types.Where(t => t != null).ToArray(); }
                foreach (Type t in types)
                {
                    if (!t.IsClass || t.IsAbstract) continue;
                    // Type.GUID is the [Guid] of the class, or the one regasm would generate for it.
                    if (isGuid)
                    {
                        if (t.GUID == guid) return t;
                    }
                    else if (string.Equals(ProgIdOf(t), text, StringComparison.OrdinalIgnoreCase)) return t;
                }
            }
            return null;
        }

        /// <summary>
        /// A CLSID no loaded assembly holds: COM loads the assembly its registration names (InprocServer32 CodeBase, as
        /// regasm writes it), e.g. a tool's in DecisionTools before the tool manager loads it.
        /// </summary>
        private static Type SearchRegistered(string text)
        {
            Guid guid;
            if (!Guid.TryParse(text.Trim('{', '}'), out guid)) return null;
            using (Microsoft.Win32.RegistryKey k = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(@"CLSID\" + guid.ToString("B") + @"\InprocServer32"))
            {
                string codeBase = k == null ? null : k.GetValue("CodeBase") as string;
                if (codeBase == null) return null;
                try { Assembly.LoadFrom(new Uri(codeBase).LocalPath); }
                catch (Exception) { return null; }
            }
            return Search(text);
        }

        /// <summary>The ProgID regasm gives a class: its [ProgId], else its full name.</summary>
        public static string ProgIdOf(Type t)
        {
            ProgIdAttribute pa = t.GetCustomAttribute<ProgIdAttribute>(false);
            return pa != null ? pa.Value : t.FullName;
        }

        /// <summary>Creates the class a ProgID or {guid} names; null when no loaded class fits.</summary>
        public static object CreateInstance(string progIdOrGuid)
        {
            Type t = FindType(progIdOrGuid);
            return t == null ? null : Activator.CreateInstance(t);
        }
    }
}
