using System.Windows.Forms;
using RenmeLix.Analysis;

namespace RenmeLix.AnalysisUI
{
    /// <summary>
    /// Reads a formula execution condition across the dynamic attributes of a layer, for the
    /// check boxes of the layers grid.
    /// </summary>
    internal static class FormulaExecuteConditions
    {
        /// <summary>
        /// True when every dynamic attribute of the layer has the condition, false when none has
        /// it (or the layer has none), null when only some have it.
        /// </summary>
        public static bool? GetLayerAttributesConditionStatus(ICVLayer layer, ecv_FormulaExecutionCondition condition)
        {
            int iWith = 0, iCount = 0;
            foreach (ICVFormulaElement attribute in layer.GetDynamicAttributes())
            {
                iCount++;
                if ((attribute.FormulaConditions & condition) == condition) iWith++;
            }
            if (iWith == 0) return false;
            if (iWith == iCount) return true;
            return null;
        }

        /// <summary>
        /// The check box state of a status: checkedState when all have the condition, Unchecked
        /// when none has it, Indeterminate when some have it.
        /// </summary>
        public static CheckState GetCheckState(bool? status, CheckState checkedState)
        {
            if (status == null) return CheckState.Indeterminate;
            return status.Value ? checkedState : CheckState.Unchecked;
        }
    }
}
