using System;
using System.Collections;
using ESRI.ArcGIS.Geodatabase;
using RenmeLix.Utility;

namespace RenmeLix.Analysis
{
	/// <summary>
	/// Aggregate over the rows of a layer. The operand at _iTargetField is the lookup of the layer
	/// or attribute, the optional operand at _iSelectionField the selection (usually a Where).
	/// Aggregate queries the lookup's layer for the scenario and hands each selected row to
	/// ProcessRow, until ProcessRow returns false.
	/// </summary>
	public abstract class CVAggregateFormula : CVFormula
	{
		public CVAggregateFormula(ICVAnalysis analysis, string sOpName, ecv_OperatorType Type, int iArgCount, int iPriority, ecv_FormulaReturnType ReturnType)
			: this(analysis, sOpName, Type, iArgCount, iPriority, ReturnType, "")
		{
		}
		public CVAggregateFormula(ICVAnalysis analysis, string sOpName, ecv_OperatorType Type, int iArgCount, int iPriority, ecv_FormulaReturnType ReturnType, string sEndOpName)
			: base(analysis, sOpName, Type, iArgCount, iPriority, ReturnType, sEndOpName)
		{
		}

		protected int _iSelectedField;		// index of the target field in the queried rows; -1 for the shape
		protected int _iTargetField = 0;
		protected int _iSelectionField = 1;	// by default, the selection follows the target
		protected bool _bTargetMustBeNumeric;
		protected bool _useUpdateCursor;	// a derived ProcessRow that changes the row sets _updateRow instead of storing it
		protected bool _updateRow;

		public abstract bool ProcessRow(IRow row);

		protected int SelectedField
		{
			get { return _iSelectedField; }
		}

		// invoked by derived classes
		protected void Aggregate()
		{
			ICVLookup lookup = null;
			ICVLayer layer = null;
			ICVScenario scenario = null;
			ICVFormula selectionFormula = null;
			ICursor resultCursor = null;
			bool bCallSelection = false;

			scenario = (ICVScenario)GetLocalVariable("__scenario", true);
			lock (_LocalVariables.SyncRoot)
			{
				_LocalVariables["[]lookup"] = true;
				lookup = (ICVLookup)((CVFormula)_Operands[_iTargetField]).Execute();
				_LocalVariables.Remove("[]lookup");
			}
			if (lookup.Type == ecv_LookupType.Error)
				throw new CVFormulaSyntaxErrorException(Position, OperatorName);
			if (lookup.Type != ecv_LookupType.Attribute && lookup.Type != ecv_LookupType.Layer)
				throw new CVFormulaInvalidLookupException(GetOperand(_iTargetField).Position, ecv_InvalidLookupReason.LookupType, lookup.Type.ToString());
			if (lookup.ScenarioSpecified)
			{
				ICVScenario thisScenario = lookup.GetScenario();
				if (thisScenario != null)
					scenario = thisScenario;
			}
			try
			{
				lookup.ThrowErrors = true;
				layer = lookup.GetLayer();
			}
			catch (Exception)
			{
				throw new CVFormulaComponentMissingException(ecv_ComponentType.Layer, lookup.LayerName);
			}
			if (layer == null)
				throw new CVFormulaNoHostLayerException(Position, OperatorName);
			if (scenario == null)
				scenario = _Analysis.Scenarios.BaseScenario;

			string sLayerVar = "__layer" + layer.Name.ToLower();

			// Get takes the row being looked at when there is one (the host record, or the row
			// of that layer a selection is trying), instead of querying the layer.
			object useSameRow = GetLocalVariable("__useSameRow", true);
			if (useSameRow != null && Convert.ToBoolean(useSameRow))
			{
				IRow rec = GetLocalVariable(sLayerVar, true) as IRow;
				if (rec == null && !lookup.LayerSpecified)
					rec = GetLocalVariable("__hostrecord", true) as IRow;
				if (rec != null)
				{
					_iSelectedField = GetFieldIndex(lookup, layer, rec.Fields);
					ProcessRow(rec);
					return;
				}
			}

			if (_Operands.Count > _iSelectionField)
				selectionFormula = GetOperand(_iSelectionField);

			resultCursor = CVFormulaHelper.QueryDataSet(layer, null, selectionFormula, scenario, ref bCallSelection);
			if (resultCursor == null)
				return;
			try
			{
				_iSelectedField = GetFieldIndex(lookup, layer, resultCursor.Fields);
				IRow record = resultCursor.NextRow();
				while (record != null)
				{
					bool bSelected = true;
					if (bCallSelection)
					{
						// The candidate row is the layer's row and the current row while the
						// selection formula decides on it.
						_LocalVariables[sLayerVar] = record;
						_LocalVariables["__currentrow"] = record;
						bSelected = Convert.ToBoolean(selectionFormula.Execute());
						_LocalVariables.Remove(sLayerVar);
						_LocalVariables.Remove("__currentrow");
					}
					// A false return from ProcessRow ends the loop early.
					bool bContinue = !bSelected || ProcessRow(record);
					if (_useUpdateCursor && _updateRow)
					{
						record.Store();
						_updateRow = false;
					}
					if (!bContinue)
						break;
					record = resultCursor.NextRow();
				}
			}
			finally
			{
				_LocalVariables.Remove(sLayerVar);
				_LocalVariables.Remove("__currentrow");
				System.Runtime.InteropServices.Marshal.ReleaseComObject(resultCursor);
			}
		}

		/// <summary>
		/// The index of the lookup's field in the rows; -1 for the shape or a whole layer.
		/// </summary>
		private int GetFieldIndex(ICVLookup lookup, ICVLayer layer, IFields fields)
		{
			if (lookup.Type == ecv_LookupType.Layer)
				return -1;
			string sElement = lookup.ElementName;
			if (sElement.ToLower() == "shape" || sElement.ToLower() == ArcHelper.GetShapeFieldName(layer.GetArcLayer()).ToLower())
				return -1;
			ICVAttribute attribute = layer.Attributes[sElement];
			if (attribute == null)
				throw new CVFormulaElementNotFoundException(Position, OperatorName, sElement, ecv_ComponentType.Attribute, layer.Name);
			return fields.FindField(attribute.FieldName);
		}

		public override ArrayList GetTargetLayerNames(bool bIgnoreSelf, ArrayList list)
		{
			// The target layer name is parsed from the lookup operand once and kept.
			if (_sTargetLayer == null)
				GetTargetLayer();
			return base.GetTargetLayerNames(bIgnoreSelf, list);
		}

		private void GetTargetLayer()
		{
			if (_Operands.Count <= _iTargetField || !(GetOperand(_iTargetField) is CVOpLookup))
				return;
			CVFormula operand = (CVFormula)_Operands[_iTargetField];
			ICVLookup lookup = CVFormulaHelper.ParseLookup(this._Analysis, Convert.ToString(operand.GetOperand(0).Execute()), "");
			if (lookup.Type == ecv_LookupType.Attribute || lookup.Type == ecv_LookupType.Layer)
				_sTargetLayer = lookup.LayerName;
		}

		public ICVLookup GetLookup()
		{
			return GetLookup(-1);
		}

		protected ICVLookup GetLookup(int iOperand)
		{
			// -1 selects the target field operand.
			if (iOperand == -1)
				iOperand = _iTargetField;
			ICVFormula op = GetOperand(iOperand);
			if (!(op is CVOpLookup))
				throw new CVFormulaInvalidLookupException(op.Position, ecv_InvalidLookupReason.SyntaxError, "");
			// The flag is removed only if this call set it, so a nested call leaves an outer
			// evaluation's flag alone.
			bool old_lookup = _LocalVariables.Contains("[]lookup") && Convert.ToBoolean(_LocalVariables["[]lookup"]);
			_LocalVariables["[]lookup"] = true;
			try { return (ICVLookup)op.Execute(); }
			finally
			{
				if (!old_lookup)
					_LocalVariables.Remove("[]lookup");
			}
		}

		/// <summary>
		/// Whether the changed row passed the selection before (old values) and after the change.
		/// </summary>
		protected void TestSelectionFormula(CVRowChanges updatedRow, out bool oldPassed, out bool newPassed)
		{
			ICVFormula selectFormula = GetOperand(_iSelectionField);
			_LocalVariables["__layer" + updatedRow.Layer.Name.ToLower()] = updatedRow.ArcRow;
			_LocalVariables["__currentrow"] = updatedRow.ArcRow;
			string oidField = updatedRow.ArcRow.Table.OIDFieldName;
			CVRowValue oidValue = updatedRow.GetChangedValue(updatedRow.Layer.Attributes[oidField].ID);
			// A DBNull original OID marks a new row, a DBNull new OID a deleted one.
			if (oidValue != null && Convert.IsDBNull(oidValue.OriginalValue))
			{
				oldPassed = false;
			}
			else
			{
				foreach (CVRowValue change in updatedRow)
					_LocalVariables["__testvalue" + updatedRow.Layer.Name + change.AttributeName] = change.OriginalValue;
				oldPassed = Convert.ToBoolean(selectFormula.Execute());
			}
			if (oidValue != null && Convert.IsDBNull(oidValue.Value))
			{
				newPassed = false;
			}
			else
			{
				foreach (CVRowValue change in updatedRow)
					_LocalVariables["__testvalue" + updatedRow.Layer.Name + change.AttributeName] = change.Value;
				newPassed = Convert.ToBoolean(selectFormula.Execute());
			}
			foreach (CVRowValue change in updatedRow)
				_LocalVariables.Remove("__testvalue" + updatedRow.Layer.Name + change.AttributeName);
			_LocalVariables.Remove("__layer" + updatedRow.Layer.Name.ToLower());
			_LocalVariables.Remove("__currentrow");
		}

		public override void Verify()
		{
			Verify(null);
		}

		public override void Verify(ICVFormulaErrorCollector ErrList)
		{
			base.Verify(ErrList);
			if (_Operands.Count <= _iTargetField)
				return;
			ICVFormula target = GetOperand(_iTargetField);
			if (!(target is CVOpLookup))
			{
				MyThrow(new CVFormulaInvalidLookupException(target.Position, ecv_InvalidLookupReason.SyntaxError, ""), ErrList);
				return;
			}
			ICVLookup lookup = GetLookup(_iTargetField);
			if (lookup.Type != ecv_LookupType.Attribute && lookup.Type != ecv_LookupType.Layer)
			{
				MyThrow(new CVFormulaInvalidLookupException(target.Position, ecv_InvalidLookupReason.LookupType, lookup.Type.ToString()), ErrList);
				return;
			}
			// Numeric-only operators reject string, date and blob attributes.
			if (_bTargetMustBeNumeric && lookup.Type == ecv_LookupType.Attribute)
			{
				ICVAttribute attribute = null;
				try
				{
					attribute = (ICVAttribute)lookup.GetElement();
				}
				catch (Exception)
				{
				}
				if (attribute != null)
				{
					ecv_FieldType dataType = attribute.FieldProps.DataType;
					if (dataType == ecv_FieldType.String || dataType == ecv_FieldType.Date || dataType == ecv_FieldType.Blob)
						MyThrow(new CVFormulaAttributeNotNumericException(Position, OperatorName, attribute.Name), ErrList);
				}
			}
		}
	}

	/// <summary>
	/// A statistic of the target values: of the matching rows of an attribute lookup, or of a
	/// list of values (Sum(1, 2, [Assumption:A])). Each value goes to ProcessValue, which returns
	/// false to stop.
	/// </summary>
	public abstract class CVStatisticsAggregateFormula : CVAggregateFormula
	{
		public CVStatisticsAggregateFormula(ICVAnalysis analysis, string sOpName, int iArgCount, ecv_FormulaReturnType ReturnType)
			: base(analysis, sOpName, ecv_OperatorType.Function, iArgCount, 1, ReturnType)
		{
		}

		/// <summary>
		/// Takes one value, or a statistics result standing for all of them.
		/// </summary>
		public abstract bool ProcessValue(object value);

		/// <summary>
		/// A statistic (Sum and Min work out the change) can be updated incrementally when the
		/// changed row is in the target layer and the selection reads nothing but that layer; the other
		/// aggregates (Count, Get) have no incremental update.
		/// </summary>
		public override bool CanDoIncrementalExecute(CVRowChanges updatedRow)
		{
			if (!(GetOperand(_iTargetField) is CVOpLookup))
				return false;
			ICVLookup target = GetLookup(_iTargetField);
			ICVLayer targetLayer = target.GetLayer();
			if (targetLayer == null || updatedRow.Layer != targetLayer)
				return false;
			if (_Operands.Count > _iSelectionField)
			{
				ICVFormula op = GetOperand(_iSelectionField);
				return CVFormulaHelper.AllLookupLayersMatchTarget(op, targetLayer) && !CVFormulaInfo.IsFormulaAggregate(op);
			}
			return true;
		}

		/// <summary>
		/// True when the target is a lookup of a layer's rows rather than a list of values.
		/// </summary>
		protected bool IsLookupTarget
		{
			get
			{
				if (!(GetOperand(_iTargetField) is CVOpLookup))
					return false;
				ICVLookup lookup = GetLookup(_iTargetField);
				return lookup.Type == ecv_LookupType.Attribute || lookup.Type == ecv_LookupType.Layer;
			}
		}

		protected new void Aggregate()
		{
			if (IsLookupTarget)
			{
				base.Aggregate();
				return;
			}
			// A list of values: every operand (lists are opened) is one value.
			foreach (ICVFormula op in _Operands)
			{
				object value = op.Execute();
				ICollection values = value as ICollection;
				if (values != null && !(value is string))
				{
					foreach (object v in values)
					{
						if (!IsNull(v) && !ProcessValue(v))
							return;
					}
				}
				else if (!IsNull(value) && !ProcessValue(value))
				{
					return;
				}
			}
		}

		private static bool IsNull(object value)
		{
			return value == null || Convert.IsDBNull(value);
		}

		/// <summary>
		/// The row's target value (the shape's area for the shape), nulls skipped.
		/// </summary>
		public override bool ProcessRow(IRow row)
		{
			object value;
			if (_iSelectedField == -1)
				value = CVFormulaHelper.GetArea(((IFeature)row).Shape);
			else
				value = row.get_Value(_iSelectedField);
			if (IsNull(value))
				return true;
			return ProcessValue(value);
		}

		public override void Verify(ICVFormulaErrorCollector ErrList)
		{
			// A list of values needs no lookup; its values must be numbers when asked.
			if (_Operands.Count > _iTargetField && !(GetOperand(_iTargetField) is CVOpLookup))
			{
				foreach (CVFormula f in _Operands)
					f.Verify(ErrList);
				if (_bTargetMustBeNumeric)
				{
					for (int i = 0; i < _Operands.Count; i++)
					{
						ecv_FormulaReturnType rt = GetOperand(i).ReturnType;
						if ((rt & (ecv_FormulaReturnType.Number | ecv_FormulaReturnType.Boolean | ecv_FormulaReturnType.List)) == 0 && rt != ecv_FormulaReturnType.Object)
							MyThrow(new CVFormulaArgumentTypeException(GetOperand(i).Position, OperatorName, i + 1, rt, ecv_FormulaReturnType.Number), ErrList);
					}
				}
				return;
			}
			base.Verify(ErrList);
		}
	}

	/// <summary>
	/// A statistic that needs every value by itself (such as the median), so values are always
	/// handed over one by one.
	/// </summary>
	public abstract class CVListAggregateFormula : CVStatisticsAggregateFormula
	{
		public CVListAggregateFormula(ICVAnalysis analysis, string sOpName, int iArgCount, ecv_FormulaReturnType ReturnType)
			: base(analysis, sOpName, iArgCount, ReturnType)
		{
		}

		public override bool CanDoIncrementalExecute(CVRowChanges updatedRow)
		{
			return false;
		}
	}
}
