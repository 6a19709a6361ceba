using System;
using System.Collections;
using ESRI.ArcGIS.DataSourcesRaster;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;

namespace RenmeLix.Analysis
{
	/// <summary>
	/// Aggregate over the cells of a raster layer under a geometry (the host feature's shape).
	/// The first operand is the lookup of the raster layer. Band statistics stand in for the cells
	/// where ProcessBand can use them; otherwise each cell value goes to ProcessValue.
	/// </summary>
	public abstract class CVGridAggregateFormula : CVFormula
	{
		protected int _iTargetField = 0;

		public CVGridAggregateFormula(ICVAnalysis analysis, string sOpName, int iArgCount)
			: base(analysis, sOpName, ecv_OperatorType.Function, iArgCount, 1, ecv_FormulaReturnType.Number, "")
		{
		}

		public abstract bool ProcessValue(double val);

		public abstract bool ProcessBand(IRasterBand band);

		protected void Aggregate(IGeometry geometry)
		{
			ICVLookup lookup = GetLookup();
			if (lookup.Type != ecv_LookupType.Layer)
				throw new CVFormulaInvalidLookupException(GetOperand(_iTargetField).Position, ecv_InvalidLookupReason.LookupType, lookup.Type.ToString());
			ICVLayer layer = lookup.GetLayer();
			if (layer == null)
				throw new CVFormulaComponentMissingException(ecv_ComponentType.Layer, lookup.LayerName);
			ICVScenario scenario = lookup.GetScenario();
			if (scenario == null)
				scenario = (ICVScenario)GetLocalVariable("__scenario", true);

			IRaster raster = CVFormulaHelper.CutRaster(layer, geometry, layer.IsDynamic && scenario != null ? scenario.Name : "");
			if (raster == null)
				return;
			IRasterBand band = ((IRasterBandCollection)raster).Item(0);
			if (ProcessBand(band))
				return;

			// Cell by cell; NoData cells give no value.
			IRasterProps props = (IRasterProps)raster;
			IRaster2 raster2 = (IRaster2)raster;
			for (int iRow = 0; iRow < props.Height; iRow++)
			{
				for (int iCol = 0; iCol < props.Width; iCol++)
				{
					object value = raster2.GetPixelValue(0, iCol, iRow);
					if (value == null || Convert.IsDBNull(value))
						continue;
					if (!ProcessValue(Convert.ToDouble(value)))
						return;
				}
			}
		}

		protected ICVLookup GetLookup()
		{
			ICVFormula target = GetOperand(_iTargetField);
			if (!(target is CVOpLookup))
				throw new CVFormulaInvalidLookupException(target.Position, ecv_InvalidLookupReason.SyntaxError, "");
			_LocalVariables["[]lookup"] = true;
			try { return (ICVLookup)target.Execute(); }
			finally { _LocalVariables.Remove("[]lookup"); }
		}

		public override void Verify()
		{
			Verify(null);
		}

		/// <summary>
		/// The first operand must be the lookup of a raster layer.
		/// </summary>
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
			ICVLookup lookup = GetLookup();
			ICVLayer layer = null;
			if (lookup.Type == ecv_LookupType.Layer)
			{
				try
				{
					layer = lookup.GetLayer();
				}
				catch (Exception)
				{
				}
			}
			if (layer == null)
				MyThrow(new CVFormulaLayerNotFoundException(target.Position, OperatorName, lookup.LayerName), ErrList);
			else if (layer.SourceType != ecv_DatasetType.Raster)
				MyThrow(new CVFormulaNotRasterLayerException(target.Position, OperatorName, layer.Name), ErrList);
		}
	}
}
