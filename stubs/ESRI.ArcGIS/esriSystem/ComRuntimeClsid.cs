// Stand-in for the COM runtime's part in the ArcObjects API (see ComRuntime.cs): Type.GetTypeFromCLSID resolves a
// class id to the loaded class with that [Guid] (ComClassFinder), as the COM registry would for a registered
// assembly; a class id no loaded class has still goes to the runtime's own method.
using System;
using HarmonyLib;

namespace ESRI.ArcGIS.esriSystem
{
    internal static class ComRuntimeClsid
    {
        private const System.Reflection.BindingFlags Own = System.Reflection.BindingFlags.Static | System.Reflection.BindingFlags.NonPublic;

        [System.Runtime.CompilerServices.ModuleInitializer]
        internal static void Install()
        {
            Harmony harmony = new Harmony("ESRI.ArcGIS.ComRuntime.Clsid");
            HarmonyMethod clsid = new HarmonyMethod(typeof(ComRuntimeClsid).GetMethod(nameof(FindClsid), Own));
            harmony.Patch(typeof(Type).GetMethod(nameof(Type.GetTypeFromCLSID), new[] { typeof(Guid) }), clsid);
            harmony.Patch(typeof(Type).GetMethod(nameof(Type.GetTypeFromCLSID), new[] { typeof(Guid), typeof(bool) }), clsid);
        }

        private static bool FindClsid(Guid clsid, ref Type __result)
        {
            Type t = ComClassFinder.FindType("{" + clsid + "}");
            if (t == null) return true;
            __result = t;
            return false;
        }
    }
}
