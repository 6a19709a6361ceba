using System;
using System.Windows.Forms;
using RenmeLix.Analysis;
using RenmeLix.Utility;

namespace RenmeLix.AnalysisUI
{
	/// <summary>
	/// The page entries that fill the lists of the indicator, layer-value, table, proximity and grid
	/// pages, in the way of the other pages: restore the frame, load the texts, fill the lists, put
	/// back the page's earlier choices and preview the formula.
	/// </summary>
	public partial class FormulaWizard
	{
		private void Indicator_Show()
		{
			GetCurrentFrame();
			LoadStrings(Indicator);
			_bLoaded = false;
			if (cboCompoundIndicatorOperator.Items.Count == 0)
				cboCompoundIndicatorOperator.Items.AddRange(new object[] { "+", "-", "*", "/" });
			// An indicator that already has a formula is extended with an operator; a new one is
			// the aggregate alone.
			cboCompoundIndicatorOperator.Visible = _BaseFormula != null && !_BaseFormula.IsEmpty;
			if (cboCompoundIndicatorOperator.Visible && cboCompoundIndicatorOperator.SelectedIndex < 0)
				cboCompoundIndicatorOperator.SelectedIndex = 0;
			LoadPageState(Indicator);
			_bLoaded = true;
		}

		private void IndicatorSelectLayerAndFeatures_Show()
		{
			GetCurrentFrame();
			LoadStrings(IndicatorSelectLayerAndFeatures);
			_bLoaded = false;
			AddLayers(cboSelectLayer);
			LoadPageState(IndicatorSelectLayerAndFeatures);
			_bLoaded = true;
			cboSelectLayer_SelectedIndexChanged(cboSelectLayer, EventArgs.Empty);
		}

		private void AttributeGetFeatureValue_Show()
		{
			GetCurrentFrame();
			LoadStrings(AttributeGetFeatureValue);
			_bLoaded = false;
			AddLayers(cboLayer);
			AddAttributes(cboFeature, cboLayer.Text);
			LoadPageState(AttributeGetFeatureValue);
			_bLoaded = true;
			AttributeGetFeatureValue_MakeFormula();
		}

		private void AttributeLookupTable_Show()
		{
			GetCurrentFrame();
			LoadStrings(AttributeLookupTable);
			_bLoaded = false;
			AddLayers(cboSelectLookupTable);
			AddAttributes(cboSelectColumn, cboSelectLookupTable.Text);
			grdTableWhere.LayerName = cboSelectLookupTable.Text;
			LoadPageState(AttributeLookupTable);
			_bLoaded = true;
			AttributeLookupTable_MakeFormula();
		}

		private void AttribMeasureProximityOverlap_Show()
		{
			GetCurrentFrame();
			LoadStrings(AttribMeasureProximityOverlap);
			_bLoaded = false;
			AddLayers(cboLayerForMeasurement);
			grdMeasureProxWhere.LayerName = cboLayerForMeasurement.Text;
			LoadPageState(AttribMeasureProximityOverlap);
			_bLoaded = true;
			AttribMeasureProximityOverlap_MakeFormula();
		}

		private void AttribTestForProximity_Show()
		{
			GetCurrentFrame();
			LoadStrings(AttribTestForProximity);
			_bLoaded = false;
			// The order is that of AttribTestForProximity_MakeFormula.
			if (cboProximityTests.Items.Count == 0)
				cboProximityTests.Items.AddRange(new object[] { "MinDistance", "Intersects", "IsCenterContainedIn", "CenterContains", "IsContainedIn", "Contains" });
			if (cboProximityTests.SelectedIndex < 0)
				cboProximityTests.SelectedIndex = 0;
			AddLayers(cboProxLayer);
			grdTestProxWhere.LayerName = cboProxLayer.Text;
			LoadPageState(AttribTestForProximity);
			_bLoaded = true;
			AttribTestForProximity_MakeFormula();
		}

		private void AttribGetFromGrid_Show()
		{
			GetCurrentFrame();
			LoadStrings(AttribGetFromGrid);
			_bLoaded = false;
			AddLayers(cboGridLayer);
			LoadPageState(AttribGetFromGrid);
			_bLoaded = true;
			AttribGetFromGrid_MakeFormula();
		}
	}
}
