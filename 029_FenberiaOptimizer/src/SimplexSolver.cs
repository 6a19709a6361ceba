using System;

namespace Fenberia.Optimizer
{
	/// <summary>
	/// The linear program of CVOpSimplex, solved by the simplex method for bounded variables in two
	/// phases: optimize the sum of c[j]·x[j] subject to the sum of a[k][j]·x[j] (&lt;=, &gt;=, =) b[k]
	/// for each constraint k and 0 &lt;= x[j] &lt;= u[j]. Each row has a slack (fixed at 0 for an
	/// equality) and an artificial variable; a non-basic variable rests at its lower or its upper
	/// bound. Bland's rule picks the entering and leaving variables, so the method always ends.
	/// </summary>
	internal static class SimplexSolver
	{
		private const double Eps = 1e-9;

		/// <summary>
		/// The optimal x, or null when no x meets the constraints.
		/// </summary>
		public static double[] Solve(double[] c, double[] u, double[][] a, ecv_ConstraintType[] ops, double[] b, bool maximize)
		{
			int n = c.Length, m = b.Length, cols = n + 2 * m;
			double[,] t = new double[m, cols];
			double[] upper = new double[cols];
			double[] beta = new double[m];
			int[] basis = new int[m];
			bool[] atUpper = new bool[cols];
			double scale = 1;

			Array.Copy(u, upper, n);
			for (int i = 0; i < m; i++)
			{
				// rows with a negative value are turned round, so the artificials start at b >= 0
				double sign = b[i] < 0 ? -1 : 1;
				for (int j = 0; j < n; j++)
					t[i, j] = sign * a[i][j];
				t[i, n + i] = ops[i] == ecv_ConstraintType.LessEqual ? sign : -sign;
				upper[n + i] = ops[i] == ecv_ConstraintType.Equal ? 0 : double.PositiveInfinity;
				t[i, n + m + i] = 1;
				upper[n + m + i] = double.PositiveInfinity;
				basis[i] = n + m + i;
				beta[i] = sign * b[i];
				scale = Math.Max(scale, beta[i]);
			}

			// Phase 1: the sum of the artificials brought to 0 gives a feasible x.
			double[] cost = new double[cols];
			for (int i = 0; i < m; i++)
				cost[n + m + i] = 1;
			Iterate(t, beta, basis, atUpper, upper, cost);
			double infeasibility = 0;
			for (int i = 0; i < m; i++)
				if (basis[i] >= n + m)
					infeasibility += beta[i];
			if (infeasibility > 1e-7 * scale)
				return null;

			// Phase 2: the artificials are held at 0.
			for (int i = 0; i < m; i++)
				upper[n + m + i] = 0;
			cost = new double[cols];
			for (int j = 0; j < n; j++)
				cost[j] = maximize ? -c[j] : c[j];
			Iterate(t, beta, basis, atUpper, upper, cost);

			double[] x = new double[n];
			for (int j = 0; j < n; j++)
				x[j] = atUpper[j] ? upper[j] : 0;
			for (int i = 0; i < m; i++)
				if (basis[i] < n)
					x[basis[i]] = beta[i];
			for (int j = 0; j < n; j++)
				x[j] = Math.Round(Math.Min(Math.Max(x[j], 0), upper[j]), 9);
			return x;
		}

		/// <summary>
		/// Minimizes the sum of cost[j]·x[j] from the basis given.
		/// </summary>
		private static void Iterate(double[,] t, double[] beta, int[] basis, bool[] atUpper, double[] upper, double[] cost)
		{
			int m = beta.Length, cols = upper.Length;
			bool[] basic = new bool[cols];
			foreach (int j in basis)
				basic[j] = true;

			while (true)
			{
				// Entering: the first variable whose move away from its bound lowers the cost.
				int q = -1;
				double dir = 0;
				for (int j = 0; j < cols && q < 0; j++)
				{
					if (basic[j] || upper[j] <= 0)
						continue;
					double d = cost[j];
					for (int i = 0; i < m; i++)
						d -= cost[basis[i]] * t[i, j];
					if (!atUpper[j] && d < -Eps)
						dir = 1;
					else if (atUpper[j] && d > Eps)
						dir = -1;
					else
						continue;
					q = j;
				}
				if (q < 0)
					return;

				// Leaving: the basic variable that first meets a bound, else the entering variable
				// goes over to its other bound.
				double step = upper[q];
				int r = -1;
				bool leavesAtUpper = false;
				for (int i = 0; i < m; i++)
				{
					double alpha = dir * t[i, q];
					double limit;
					bool toUpper;
					if (alpha > Eps)
					{
						limit = beta[i] / alpha;
						toUpper = false;
					}
					else if (alpha < -Eps && !double.IsPositiveInfinity(upper[basis[i]]))
					{
						limit = (upper[basis[i]] - beta[i]) / -alpha;
						toUpper = true;
					}
					else
						continue;
					limit = Math.Max(limit, 0);
					if (r < 0 ? limit < step : (limit < step - Eps || (limit <= step + Eps && basis[i] < basis[r])))
					{
						step = limit;
						r = i;
						leavesAtUpper = toUpper;
					}
				}
				if (double.IsPositiveInfinity(step))
					return;

				for (int i = 0; i < m; i++)
					beta[i] -= dir * step * t[i, q];
				if (r < 0)
				{
					atUpper[q] = !atUpper[q];
					continue;
				}

				double entering = atUpper[q] ? upper[q] - step : step;
				int leaving = basis[r];
				double p = t[r, q];
				for (int j = 0; j < cols; j++)
					t[r, j] /= p;
				for (int i = 0; i < m; i++)
				{
					double f = t[i, q];
					if (i == r || f == 0)
						continue;
					for (int j = 0; j < cols; j++)
						t[i, j] -= f * t[r, j];
				}
				basic[leaving] = false;
				atUpper[leaving] = leavesAtUpper;
				basic[q] = true;
				atUpper[q] = false;
				basis[r] = q;
				beta[r] = entering;
			}
		}
	}
}
