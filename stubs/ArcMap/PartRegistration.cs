// Stand-in for the ArcMap host program: loads the project's part assemblies and registers their COM classes the way
// regasm would (HKCR\CLSID\{guid} with ProgID and InprocServer32 entries, HKCR\<ProgID>\CLSID, then every
// [ComRegisterFunction] with "HKEY_CLASSES_ROOT\CLSID\{guid}" or the Type), so the classes land in their component
// categories in Mono's registry. Part assemblies: RenmeLix*.dll in the host's folder, in the folders of the
// PartsFolders setting (ArcMap.exe.config, separated by ';') and in every --parts folder (searched below it).
using System;
using System.Collections.Generic;
using System.Configuration;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.InteropServices;
using Microsoft.Win32;

namespace ArcMap
{
    internal static class PartRegistration
    {
        private static readonly Dictionary<string, string> _known = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);

        public static void LoadAndRegister(IEnumerable<string> extraFolders)
        {
            List<string> folders = new List<string>();
            string exeDir = Path.GetDirectoryName(typeof(PartRegistration).Assembly.Location);
            string setting = ConfigurationManager.AppSettings["PartsFolders"];
            if (!string.IsNullOrEmpty(setting))
                folders.AddRange(setting.Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries)
                    .Select(f => Path.GetFullPath(Path.Combine(exeDir, f.Trim()))));
            folders.AddRange(extraFolders.Select(Path.GetFullPath));

            // Every dll beside a part can satisfy a part's reference; the first copy of a name wins.
            List<string> parts = new List<string>(Directory.GetFiles(exeDir, "RenmeLix*.dll"));
            foreach (string dll in Directory.GetFiles(exeDir, "*.dll")) _known[Path.GetFileNameWithoutExtension(dll)] = dll;
            foreach (string folder in folders.Where(Directory.Exists))
            {
                foreach (string dll in Directory.EnumerateFiles(folder, "*.dll", SearchOption.AllDirectories))
                {
                    if (dll.Split(Path.DirectorySeparatorChar).Any(p => p == "obj")) continue;
                    string name = Path.GetFileNameWithoutExtension(dll);
                    if (_known.ContainsKey(name)) continue;
                    _known[name] = dll;
                    if (name.StartsWith("RenmeLix", StringComparison.OrdinalIgnoreCase) && !name.EndsWith(".Tests", StringComparison.OrdinalIgnoreCase)) parts.Add(dll);
                }
            }
            AppDomain.CurrentDomain.AssemblyResolve += (s, e) =>
            {
                string path;
                string name = new AssemblyName(e.Name).Name;
                return _known.TryGetValue(name, out path) ? Assembly.LoadFrom(path) : null;
            };

            foreach (string dll in parts.Distinct(StringComparer.OrdinalIgnoreCase))
            {
                Assembly asm;
                try { asm = Assembly.LoadFrom(dll); }
                catch (Exception ex) { Console.Error.WriteLine("ArcMap: cannot load " + dll + ": " + ex.Message); continue; }
                Register(asm);
            }
        }

        /// <summary>regasm's work for one assembly.</summary>
        public static void Register(Assembly asm)
        {
            Type[] types;
            try { types = asm.GetTypes(); }
            catch (ReflectionTypeLoadException ex)
            {
                types = ex.Types.Where(t => t != null).ToArray();
                Console.Error.WriteLine("ArcMap: " + asm.GetName().Name + ": some classes cannot be loaded: " +
                    string.Join("; ", ex.LoaderExceptions.Where(e => e != null).Select(e => e.Message).Distinct().Take(5)));
            }
            foreach (Type t in types)
            {
                if (!IsRegistrable(t)) continue;
                string clsidKey = @"CLSID\{" + t.GUID + "}";
                string progId = ESRI.ArcGIS.esriSystem.ComClassFinder.ProgIdOf(t);
                try
                {
                    using (RegistryKey k = Registry.ClassesRoot.CreateSubKey(clsidKey))
                    {
                        k.SetValue("", t.FullName);
                        using (RegistryKey p = k.CreateSubKey("ProgId")) p.SetValue("", progId);
                        // Only the default, Class, Assembly and CodeBase values are written.
                        // Regasm also writes ThreadingModel and RuntimeVersion under
                        // InprocServer32.
                        using (RegistryKey s = k.CreateSubKey("InprocServer32"))
                        {
                            s.SetValue("", "mscoree.dll");
                            s.SetValue("Class", t.FullName);
                            s.SetValue("Assembly", asm.FullName);
                            s.SetValue("CodeBase", new Uri(asm.Location).AbsoluteUri);
                        }
                    }
                    using (RegistryKey k = Registry.ClassesRoot.CreateSubKey(progId + @"\CLSID"))
                        k.SetValue("", "{" + t.GUID.ToString().ToUpperInvariant() + "}");
                }
                catch (Exception ex) { Console.Error.WriteLine("ArcMap: cannot register " + progId + ": " + ex.Message); }
                CallRegisterFunction(t);
            }
        }

        /// <summary>Public, creatable, COM-visible classes, as regasm takes them.</summary>
        private static bool IsRegistrable(Type t)
        {
            // Structs fail the IsClass test and are never registered. Regasm also registers public
            // value types, as records.
            if (!t.IsClass || t.IsAbstract || t.IsGenericTypeDefinition || t.IsImport) return false;
            if (!(t.IsPublic || (t.IsNestedPublic && t.DeclaringType.IsPublic))) return false;
            if (t.GetConstructor(Type.EmptyTypes) == null) return false;
            ComVisibleAttribute cv = t.GetCustomAttribute<ComVisibleAttribute>(false)
                ?? t.Assembly.GetCustomAttribute<ComVisibleAttribute>();
            return cv == null || cv.Value;
        }

        /// <summary>Calls the nearest [ComRegisterFunction] of the class or its bases, with the key path or the Type.</summary>
        private static void CallRegisterFunction(Type t)
        {
            for (Type cur = t; cur != null && cur != typeof(object); cur = cur.BaseType)
            {
                MethodInfo m = cur.GetMethods(BindingFlags.Static | BindingFlags.Public | BindingFlags.NonPublic | BindingFlags.DeclaredOnly)
                    .FirstOrDefault(mi => mi.IsDefined(typeof(ComRegisterFunctionAttribute), false));
                if (m == null) continue;
                ParameterInfo[] ps = m.GetParameters();
                object arg = ps.Length == 1 && ps[0].ParameterType == typeof(Type)
                    ? (object)t : @"HKEY_CLASSES_ROOT\CLSID\{" + t.GUID + "}";
                try { m.Invoke(null, new[] { arg }); }
                catch (Exception ex)
                {
                    Exception inner = ex is TargetInvocationException && ex.InnerException != null ? ex.InnerException : ex;
                    Console.Error.WriteLine("ArcMap: register function of " + t.FullName + " failed: " + inner.Message);
                }
                return;
            }
        }
    }
}
