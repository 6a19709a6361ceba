// Stand-in for the COM runtime's part in the ArcObjects API. The real coclasses are COM objects; the stand-in's are
// plain managed objects, on which Mono's Marshal.ReleaseComObject throws and Type.GetTypeFromProgID has no registry.
// So that the project's code runs on them as written, the assembly's module initializer lets a release of a plain
// object count as done (nothing to release: 0 references left; a cursor released has written its rows), and resolves
// a ProgID to the loaded class with that [ProgId] (ComClassFinder). Real COM objects and unknown ProgIDs still go to
// the runtime's own methods.
// The patching is done with Lib.Harmony.
using System;
using System.Runtime.InteropServices;
using HarmonyLib;

namespace System.Runtime.CompilerServices
{
    [AttributeUsage(AttributeTargets.Method, Inherited = false)]
    internal sealed class ModuleInitializerAttribute : Attribute { }
}

namespace ESRI.ArcGIS.esriSystem
{
    internal static class ComRuntime
    {
        private const System.Reflection.BindingFlags Own = System.Reflection.BindingFlags.Static | System.Reflection.BindingFlags.NonPublic;

        [System.Runtime.CompilerServices.ModuleInitializer]
        internal static void Install()
        {
            Harmony harmony = new Harmony("ESRI.ArcGIS.ComRuntime");
            HarmonyMethod release = new HarmonyMethod(typeof(ComRuntime).GetMethod(nameof(ReleasePlainObject), Own));
            harmony.Patch(typeof(Marshal).GetMethod(nameof(Marshal.ReleaseComObject), new[] { typeof(object) }), release);
            harmony.Patch(typeof(Marshal).GetMethod(nameof(Marshal.FinalReleaseComObject), new[] { typeof(object) }), release);
            HarmonyMethod progId = new HarmonyMethod(typeof(ComRuntime).GetMethod(nameof(FindProgId), Own));
            harmony.Patch(typeof(Type).GetMethod(nameof(Type.GetTypeFromProgID), new[] { typeof(string) }), progId);
            harmony.Patch(typeof(Type).GetMethod(nameof(Type.GetTypeFromProgID), new[] { typeof(string), typeof(bool) }), progId);
        }

        private static bool ReleasePlainObject(object o, ref int __result)
        {
            if (o == null || Marshal.IsComObject(o)) return true;
            // A cursor released has written its rows, as the real geodatabase writes them at once.
            if (o is ESRI.ArcGIS.Geodatabase.GdbCursor) ((ESRI.ArcGIS.Geodatabase.GdbCursor)o).Flush();
            __result = 0;
            return false;
        }

        private static bool FindProgId(string progID, ref Type __result)
        {
            Type t = ComClassFinder.FindType(progID);
            if (t == null) return true;
            __result = t;
            return false;
        }
    }
}
