using System;
using System.Collections.Generic;
using ESRI.ArcGIS.Geodatabase;
using RenmeLix.Analysis;

namespace Fenberia.Optimizer
{
	/// <summary>
	/// The Simplex formula function the Optimizer wizard writes: layer, attribute to optimize,
	/// direction (1 maximize, -1 minimize), maximum weight (a number or an attribute), result
	/// attribute, then attribute, operator (ecv_ConstraintType) and value per constraint. It finds
	/// the weights between 0 and the maximum weight of the layer's features that optimize the sum
	/// of weight × attribute subject to each constraint's sum of weight × attribute, writes them to
	/// the result attribute and returns the optimum.
	/// </summary>
	public class CVOpSimplex : CVAggregateFormula
	{
		public const int ArgLayer = 0;
		public const int ArgField = 1;
		public const int ArgDirection = 2;
		public const int ArgMaxWeight = 3;
		public const int ArgResultField = 4;
		public const int ArgFirstConstraint = 5;

		private int _Step;
		private string[] _sFields;		// objective, maximum weight (or null), result, then the constraints' attributes
		private int[] _iFields;
		private double _MaxWeight;
		private List<int> _OIDs;
		private List<double[]> _Values;		// per feature: objective, maximum weight, then the constraints' values
		private Dictionary<int, double> _Weights;

		public CVOpSimplex(ICVAnalysis analysis)
			: base(analysis, "Simplex", ecv_OperatorType.Function, -5, 1, ecv_FormulaReturnType.Number)
		{
			SetInfo("Finds the weights of a layer's features that maximize or minimize the weighted sum of an attribute, subject to constraints on weighted sums of attributes.", "");
			AddKeywords(new string[] { "optimi", "simplex", "constraint" });
			AddCategories(new string[] { "NoAttribute" });

			_iTargetField = ArgLayer;
			// beyond every operand, so no selection
			_iSelectionField = 1000;
		}

		public override ICVFormula Clone()
		{
			return new CVOpSimplex(base.Analysis);
		}

		private int ConstraintCount
		{
			get { return (_Operands.Count - ArgFirstConstraint) / 3; }
		}

		private string FieldName(int iOperand)
		{
			return ((ICVAttribute)GetLookup(iOperand).GetElement()).FieldName;
		}

		/// <summary>
		/// Step 0 reads each feature's values, the linear program is solved, step 1 writes the weights.
		/// </summary>
		public override object Execute()
		{
			int nCon = ConstraintCount;
			bool maximize = Convert.ToInt32(GetOperand(ArgDirection).Execute()) == 1;

			_sFields = new string[3 + nCon];
			_sFields[0] = FieldName(ArgField);
			if (GetOperand(ArgMaxWeight) is CVOpLookup)
				_sFields[1] = FieldName(ArgMaxWeight);
			else
				_MaxWeight = Convert.ToDouble(GetOperand(ArgMaxWeight).Execute());
			_sFields[2] = FieldName(ArgResultField);

			ecv_ConstraintType[] ops = new ecv_ConstraintType[nCon];
			double[] rhs = new double[nCon];
			for (int k = 0; k < nCon; k++)
			{
				int i = ArgFirstConstraint + 3 * k;
				_sFields[3 + k] = FieldName(i);
				ops[k] = (ecv_ConstraintType)Convert.ToInt32(GetOperand(i + 1).Execute());
				rhs[k] = Convert.ToDouble(GetOperand(i + 2).Execute());
			}

			_iFields = null;
			_OIDs = new List<int>();
			_Values = new List<double[]>();
			_Step = 0;
			_useUpdateCursor = false;
			Aggregate();

			int n = _OIDs.Count;
			double[] c = new double[n], u = new double[n];
			double[][] a = new double[nCon][];
			for (int k = 0; k < nCon; k++)
				a[k] = new double[n];
			for (int j = 0; j < n; j++)
			{
				c[j] = _Values[j][0];
				u[j] = _Values[j][1];
				for (int k = 0; k < nCon; k++)
					a[k][j] = _Values[j][2 + k];
			}

			double[] x = SimplexSolver.Solve(c, u, a, ops, rhs, maximize);
			if (x == null)
				throw new CVFormulaException(Position, OperatorName, "No weights of the features meet all of the constraints.");

			double optimum = 0;
			_Weights = new Dictionary<int, double>();
			for (int j = 0; j < n; j++)
			{
				_Weights[_OIDs[j]] = x[j];
				optimum += c[j] * x[j];
			}

			_Step = 1;
			_useUpdateCursor = true;
			Aggregate();

			_Values = null;
			_Weights = null;
			return optimum;
		}

		/// <summary>
		/// Step 0: a feature with a null value, or a negative maximum weight, takes no part (weight
		/// 0). Step 1: the weight is written where it differs.
		/// </summary>
		public override bool ProcessRow(IRow row)
		{
			if (_iFields == null)
			{
				_iFields = new int[_sFields.Length];
				for (int i = 0; i < _sFields.Length; i++)
					_iFields[i] = _sFields[i] == null ? -1 : row.Fields.FindField(_sFields[i]);
			}

			if (_Step == 0)
			{
				double[] values = new double[_sFields.Length - 1];
				for (int i = 0; i < _sFields.Length; i++)
				{
					if (i == 2)
						continue;
					object value = _iFields[i] == -1 ? (object)_MaxWeight : row.get_Value(_iFields[i]);
					if (Convert.IsDBNull(value) || value == null)
						return true;
					values[i < 2 ? i : i - 1] = Convert.ToDouble(value);
				}
				if (values[1] < 0)
					return true;
				_OIDs.Add(row.OID);
				_Values.Add(values);
			}
			else
			{
				double weight;
				if (!_Weights.TryGetValue(row.OID, out weight))
					weight = 0;
				object old = row.get_Value(_iFields[2]);
				_updateRow = Convert.IsDBNull(old) || Convert.ToDouble(old) != weight;
				if (_updateRow)
					row.set_Value(_iFields[2], weight);
			}
			return true;
		}

		/// <summary>
		/// A changed feature changes the whole linear program, so it is solved again in full.
		/// </summary>
		public override bool CanDoIncrementalExecute(CVRowChanges updatedRow)
		{
			return false;
		}

		public override void Verify(ICVFormulaErrorCollector ErrList)
		{
			base.Verify(ErrList);

			if (_Operands.Count < ArgFirstConstraint)
				return;
			if ((_Operands.Count - ArgFirstConstraint) % 3 != 0)
				MyThrow(new CVFormulaArgumentCountException(Position, OperatorName, _Operands.Count, ArgFirstConstraint + 3 * (ConstraintCount + 1)), ErrList);

			List<int> attributes = new List<int> { ArgField, ArgResultField };
			if (GetOperand(ArgMaxWeight) is CVOpLookup)
				attributes.Add(ArgMaxWeight);
			for (int k = 0; k < ConstraintCount; k++)
				attributes.Add(ArgFirstConstraint + 3 * k);
			foreach (int i in attributes)
			{
				if (!(GetOperand(i) is CVOpLookup) || GetLookup(i).Type != ecv_LookupType.Attribute)
					MyThrow(new CVFormulaLookupTargetException(GetOperand(i).Position, "attribute"), ErrList);
			}
		}

		public override CVDependencyList GetDependents(string HostLayerName, bool immediate)
		{
			CVDependencyList list = new CVDependencyList();
			ICVLookup lookup = GetLookup(ArgResultField);
			if (!lookup.LayerSpecified)
				lookup.LayerName = HostLayerName;
			if (lookup.Type == ecv_LookupType.Attribute)
				list.AddComponent(lookup.GetElement(), null);

			CombineDependencyLists(list, base.GetDependents(HostLayerName, immediate));
			return list;
		}

		/// <summary>
		/// The result attribute is written, not read: it stands aside while the precedents are listed.
		/// </summary>
		public override CVDependencyList GetPrecedents(string HostLayerName, bool immediate)
		{
			ICVFormula result = GetOperand(ArgResultField);
			SetOperand(ArgResultField, new CVOpConstant(base.Analysis, "", (object)0, ecv_FormulaReturnType.Number));

			CVDependencyList list = new CVDependencyList();
			list.AddRange(base.GetPrecedents(HostLayerName, immediate));

			SetOperand(ArgResultField, result);
			return list;
		}
	}
}
