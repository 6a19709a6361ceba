// Stand-in for the runtime's part in the parts' grid drop-downs. Mono's DataGridViewComboBoxEditingControl gives as
// EditingControlFormattedValue only what was last set into it, not the choice the user has just made; on the .NET
// Framework it is the control's text. As there, it is the text: the getter is patched with Lib.Harmony, as in
// ComRuntime.cs.
using System.Windows.Forms;
using HarmonyLib;

namespace ESRI.ArcGIS.esriSystem
{
    internal static class FormsRuntime
    {
        [System.Runtime.CompilerServices.ModuleInitializer]
        internal static void Install()
        {
            new Harmony("ESRI.ArcGIS.FormsRuntime").Patch(
                AccessTools.PropertyGetter(typeof(DataGridViewComboBoxEditingControl), nameof(DataGridViewComboBoxEditingControl.EditingControlFormattedValue)),
                prefix: new HarmonyMethod(typeof(FormsRuntime).GetMethod(nameof(CurrentText), System.Reflection.BindingFlags.Static | System.Reflection.BindingFlags.NonPublic)));
        }

        private static bool CurrentText(DataGridViewComboBoxEditingControl __instance, ref object __result)
        {
            __result = __instance.Text;
            return false;
        }
    }
}
