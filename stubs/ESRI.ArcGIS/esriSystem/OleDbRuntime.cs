// Stand-in for the runtime's part in the parts' OLE DB calls (Jet databases). Mono has no OLE DB provider: its
// OleDbConnection throws NotImplementedException when made, which the parts meet as a connection failing where the
// provider is not installed, and throws it again from the finalizer of the half-made object, which ends the process.
// As on the .NET Framework, a connection disposes quietly: that one exception is dropped from Dispose. The patching
// is done with Lib.Harmony, as in ComRuntime.cs.
using System;
using System.Data.OleDb;
using HarmonyLib;

namespace ESRI.ArcGIS.esriSystem
{
    internal static class OleDbRuntime
    {
        private const System.Reflection.BindingFlags Own = System.Reflection.BindingFlags.Static | System.Reflection.BindingFlags.NonPublic;

        [System.Runtime.CompilerServices.ModuleInitializer]
        internal static void Install()
        {
            Harmony harmony = new Harmony("ESRI.ArcGIS.OleDbRuntime");
            HarmonyMethod quiet = new HarmonyMethod(typeof(OleDbRuntime).GetMethod(nameof(DisposeQuietly), Own));
            harmony.Patch(typeof(OleDbConnection).GetMethod("Dispose", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic, null, new[] { typeof(bool) }, null), finalizer: quiet);
        }

        private static Exception DisposeQuietly(Exception __exception)
        {
            return (__exception is NotImplementedException) ? null : __exception;
        }
    }
}
