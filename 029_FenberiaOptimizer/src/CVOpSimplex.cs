using RenmeLix.Analysis;

namespace Fenberia.Optimizer
{
	/// <summary>
	/// The Simplex formula function the Optimizer wizard writes: layer, attribute to optimize,
	/// direction (1 or -1), maximum weight, result attribute, then attribute, operator and value per
	/// constraint. The wizard only tells these formulas by their type; the function itself is not
	/// part of this source and nothing adds it to the formula engine.
	/// </summary>
	public abstract class CVOpSimplex : CVFormula
	{
		protected CVOpSimplex(ICVAnalysis analysis)
			: base(analysis, "Simplex", ecv_OperatorType.Function, -5, 1, ecv_FormulaReturnType.Number)
		{
		}
	}
}
