/*
 * Drives a ChartInfo dialog for a chart controller: a subclass fills _chartItems and
 * _uniqueChartItems and calls ShowItems, which creates the form and hooks its events on first use.
 * The form's events come back to the virtual handlers here, which show assumption, indicator and
 * help views. On OK, the subclass's UpdateProperties runs, then the form is closed, unhooked and
 * dropped, so the next ShowItems builds a new form. UpdateChartInfo copies form settings onto a
 * chart and raises at most one change notification on the analysis.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;

using RenmeLix.Analysis;
using RenmeLix.BasicUI;
using RenmeLix.Utility;


namespace RenmeLix.AnalysisUI
{
	/// <summary>
	/// Base functionality for chart controller
	/// </summary>
	public abstract class CVChartInfoControllerBase
	{
		protected ICVFormsManager _formsMgr;    // for showing a dialog
		protected ICVAnalysis _analysis;        // to get at indicators & assumptions

		/// <summary>
		/// Null until InitializeForm runs, and set back to null after OK.
		/// </summary>
		protected ChartInfo _infoForm = null;
		/// <summary>
		/// Searched by ID when the user views or selects an item; _uniqueChartItems is what the
		/// form lists and what assumptions are gathered from.
		/// </summary>
		protected ICollection _chartItems = null;
		protected ICollection _uniqueChartItems = null;
		/// <summary>
		/// Filled on the first assumptions request and reused after that; nothing here clears it.
		/// </summary>
		protected ArrayList _assumptions = null;

		protected abstract void UpdateProperties();
		protected abstract void InitializeControlsState();

		/// <summary>
		/// Leaves _formsMgr and _analysis null, so a subclass using this constructor must set them
		/// before any handler runs.
		/// </summary>
		protected CVChartInfoControllerBase() {}

		protected CVChartInfoControllerBase(ICVFormsManager formsMgr)
		{
			_formsMgr = formsMgr;
			_analysis = _formsMgr.Analysis;
		}

		#region Properties

		public virtual ICollection ChartItems
		{ 
			get { return _chartItems; }
		}
		#endregion

		/// <summary>
		/// Builds a new form on each call; ShowItems calls this only when _infoForm is null.
		/// </summary>
		protected void InitializeForm() 
		{
			_infoForm = new ChartInfo();
			_infoForm.OnModifyAssumption += new SelectedItemEventHandler(_infoForm_OnShowAssumptions);
			_infoForm.OnOK += new EventHandler(_infoForm_OnOK);
			_infoForm.OnShowHelp += new EventHandler(_infoForm_OnShowHelp);
			_infoForm.OnViewItem += new SelectedItemEventHandler(_infoForm_OnViewItem);
			_infoForm.OnSelectedItemChanged += new SelectedItemEventHandler(_infoForm_OnSelectedItemChanged);
			_infoForm.OnChartTypeChanged += new ChartTypeChangedEventHandler(_infoForm_OnChartTypeChanged);
		}

		protected void RemoveFormHandlers()
		{
			if (_infoForm != null)
			{
				// Removal with new delegate instances works because delegates compare equal by
				// target and method.
				_infoForm.OnModifyAssumption -= new SelectedItemEventHandler(_infoForm_OnShowAssumptions);
				_infoForm.OnOK -= new EventHandler(_infoForm_OnOK);
				_infoForm.OnShowHelp -= new EventHandler(_infoForm_OnShowHelp);
				_infoForm.OnViewItem -= new SelectedItemEventHandler(_infoForm_OnViewItem);
				_infoForm.OnSelectedItemChanged -= new SelectedItemEventHandler(_infoForm_OnSelectedItemChanged);
				_infoForm.OnChartTypeChanged -= new ChartTypeChangedEventHandler(_infoForm_OnChartTypeChanged);
			}
		}
		#region Form Event Handlers

		protected virtual void _infoForm_OnShowAssumptions(Guid selectedItemID)
		{
			try
			{
				if (_assumptions == null)
					_assumptions = CVChartUIHelper.GetChartAssumptions(_uniqueChartItems,null);

				CVChartUIHelper.ShowAssumptions(_formsMgr, _assumptions, null);
				// Brings the chart form back to the front after the assumptions view is shown.
				_infoForm.BringToFront();
			}
			catch (Exception ex)
			{
				// Failures are shown to the user instead of being passed to the form's event
				// caller.
				CVError.ShowError(_formsMgr.AppWindow, new GuiException("Error showing assumptions", ex));
			}
		}

		protected virtual void _infoForm_OnChartTypeChanged(ecv_ChartType selectedType)
		{
			// Vertical labels are offered only for bar charts whose show-values option is visible;
			// for example, Pie shows only the outside-labels option.
			_infoForm.VerticalLabelsOptionVisible = selectedType == ecv_ChartType.Bar && _infoForm.ShowValuesVisible;
			_infoForm.OutsideLabelsOptionVisible = selectedType == ecv_ChartType.Pie || selectedType == ecv_ChartType.Doughnut;
			_infoForm.RangeMarkersOptionVisible = selectedType == ecv_ChartType.Range;
		}

		/// <summary>
		/// Enable the view button and set its tool tip for the selected item
		/// </summary>
		/// <param name="selectedItemID"></param>
		protected virtual void _infoForm_OnSelectedItemChanged(Guid selectedItemID)
		{
			// if no item is selected, or result is not viewable, disable the properties button
			if(selectedItemID == Guid.Empty)
			{
				// An empty ID means nothing is selected, so viewing is turned off.
				_infoForm.EnableViewItems = false;
				_infoForm.SetViewItemToolTip("");
				return;
			}

			// if the selected item has properties, enable the properties button
			_infoForm.EnableViewItems = true;

			// if the selected item is an assumption
			ICVChartItem item = GetItemByID(_chartItems, selectedItemID);
			// An ID not found in _chartItems leaves the button enabled with the old tooltip;
			// categories can be viewed but get no tooltip here.
			if(item != null)
			{
				if (item.Element.ComponentType == ecv_ComponentType.Assumption)
				{
					_infoForm.SetViewItemToolTip(CVResourceLoader.LoadString("tip_assumptionproperties"));
				}
				else if (item.Element.ComponentType == ecv_ComponentType.Indicator)
				{
					_infoForm.SetViewItemToolTip(CVResourceLoader.LoadString("tip_indicatorproperties"));
				}
			}
		}

		protected virtual void _infoForm_OnViewItem(Guid selectedItemID)
		{
			// make sure that something is selected
			if(selectedItemID != Guid.Empty)
			{
				// get underlying element
				ICVElement element = null;
				// The result is used without a null check, so the ID must belong to _chartItems.
				element = GetItemByID(_chartItems, selectedItemID).Element;

				// if selected item is an assumption, show properties
				if (element.ComponentType == ecv_ComponentType.Assumption)
				{
					AssumptionInfo properties =
						new AssumptionInfo();
					properties.Assumption = (ICVAssumption)element;
					// The assumption dialog is owned by the application window, while the
					// indicator dialog is owned by the chart form.
					properties.ShowDialog(_formsMgr.AppWindow);
				}
				// or indicator, show indicator type properties
				else if (element.ComponentType == ecv_ComponentType.Indicator ||
					element.ComponentType == ecv_ComponentType.Category)
				{
					IndicatorInfo properties = new IndicatorInfo(element, _formsMgr);
					// Abort from the indicator dialog closes the chart form too.
					if (properties.ShowDialog(_infoForm) == DialogResult.Abort)
					{
						_infoForm.Close();
					}
				}

				// clear any selections
				if(_infoForm.Visible)
				{
					// Skipped when the form was closed above, since Visible is then false.
					_infoForm.ClearSelectedItems();
				}
			}
		}

		protected virtual void _infoForm_OnShowHelp(object sender, EventArgs e)
		{
			CVHtmlHelper.DisplayTopic(69);
		}

		protected virtual void _infoForm_OnOK(object sender, EventArgs e)
		{
			// Settings are read from the form before it closes, then handlers are removed so the
			// dropped form keeps no reference to this controller.
			UpdateProperties();	
			_infoForm.Close();

			RemoveFormHandlers();
			_infoForm = null;	// _infoForm no longer valid
		}

		#endregion

		protected ICVChartItem GetItemByID(ICollection chartItems, Guid id)
		{
			// Linear search that returns the first match, or null when no item has the ID;
			// chartItems must not be null.
			foreach (ICVChartItem item in chartItems)
			{
				if (item.ID == id)
					return item;
			}
			return null;
		}

		#region Subroutines used by various Controllers

		protected virtual void ShowItems()
		{
			if (_infoForm == null)
				InitializeForm();
			// For a synchronized collection, the form is filled under its SyncRoot lock so other
			// lockers cannot change it during enumeration.
			if (_uniqueChartItems.IsSynchronized)
			{
				lock (_uniqueChartItems.SyncRoot)
				{
					_infoForm.PopulateChartItems(_uniqueChartItems);
				}
			}
			else
				_infoForm.PopulateChartItems(_uniqueChartItems);
		}

		/// <summary>
		/// extract the desired settings from _infoForm 
		/// and put them in the chart
		/// </summary>
		protected void UpdateChartInfo(ICVChart chart)
		{
			bool changed = false;

			// update the colors if necessary
			if(_infoForm.SelectedColorChanged)
			{
				//get the selected color
				int i = 0;
				CVColorScheme Col = _infoForm.SelectedColorScheme;

				//apply the new colors to the chart
				foreach (ICVChartItem chartItem in chart.Items)
				{
					// Colors go by position: the third item in chart.Items gets Col.GetColor(2).
					chartItem.Color = Col.GetColor(i);
					i++;
				}
				changed = true;
			}

			ecv_ChartType selectedType = _infoForm.SelectedChartType;
			bool prevThreeD = chart.Chart3D;

			if (selectedType != ecv_ChartType.None && selectedType != chart.Type 
				&& ChartTypeAllowed(chart, selectedType))
			{
				chart.Type = selectedType;
				// Puts back the 3D flag read before the type change, so changing the type alone
				// does not change 3D; the ThreeD checkbox below can still set it.
				chart.Chart3D = prevThreeD;
				changed = true;
			}

			bool showBool;
			showBool = CVChartUIHelper.CheckStateToBool(_infoForm.VerticalLabels);
			// An indeterminate checkbox leaves the chart's value alone, and the option must also
			// be visible on the form for the change to apply.
			if (chart.AllowShowVerticalLabels && chart.VerticalLabels != showBool && _infoForm.VerticalLabels != CheckState.Indeterminate)
			{
				if (_infoForm.VerticalLabelsOptionVisible)
				{
					chart.VerticalLabels = showBool;
					changed = true;
				}
			}

			showBool = CVChartUIHelper.CheckStateToBool(_infoForm.ThreeD);
			// 3D needs no Allow flag or visibility check, only a definite checkbox state.
			if (chart.Chart3D != showBool && _infoForm.ThreeD != CheckState.Indeterminate)
			{
				chart.Chart3D = showBool;
				changed = true;
			}

			showBool = CVChartUIHelper.CheckStateToBool(_infoForm.ShowLegend);
			if (chart.ShowLegend != showBool && _infoForm.ShowLegend != CheckState.Indeterminate)
			{
				chart.ShowLegend = showBool;
				changed = true;
			}

			showBool = CVChartUIHelper.CheckStateToBool(_infoForm.ShowValues);
			// Unlike vertical and outside labels, show-values needs no form visibility check.
			if (chart.AllowShowValues && chart.ShowValues != showBool && _infoForm.ShowValues != CheckState.Indeterminate)
			{
				chart.ShowValues = showBool;
				changed = true;
			}

			showBool = CVChartUIHelper.CheckStateToBool(_infoForm.OutsideLabels);
			if (chart.AllowShowOutsideLabels && chart.OutsideLabels != showBool && _infoForm.OutsideLabels != CheckState.Indeterminate)
			{
				if (_infoForm.OutsideLabelsOptionVisible)
				{
					chart.OutsideLabels = showBool;
					changed = true;
				}
			}

			showBool = CVChartUIHelper.CheckStateToBool(_infoForm.RangeMarkers);
			// This reads chart.Type after the possible type change above, so range markers apply
			// only if the chart is a range chart by now.
			if (chart.Type == ecv_ChartType.Range && chart.RangeMarkers != showBool && _infoForm.RangeMarkers != CheckState.Indeterminate)
			{
				if (_infoForm.RangeMarkersOptionVisible)
				{
					chart.RangeMarkers = showBool;
					changed = true;
				}
			}

			// Several changed settings still raise just one notification.
			if (changed)
				_analysis.RaiseComponentChanged(new ComponentEventArgs(chart));
		}

		/// <summary>
		/// Bar, Column and Line are always allowed; any other type only when the chart is not an
		/// attribute chart, so Pie on an attribute chart gives false.
		/// </summary>
		public bool ChartTypeAllowed(ICVChart chart, ecv_ChartType type)
		{
			switch (type)
			{
				case ecv_ChartType.Bar:
				case ecv_ChartType.Column:
					return true;
				default:
					if (type == ecv_ChartType.Line)
						return true;
					return !chart.IsAttributeChart;
			}
		}

		#endregion

		#region IDisposable Members

		/// <summary>
		/// Only removes the form's handlers; it does not close the form.
		/// </summary>
		public void Dispose()
		{
			RemoveFormHandlers();
		}

		#endregion
		/// <summary>
		/// The finalizer goes through the same unhooking as Dispose.
		/// </summary>
		~CVChartInfoControllerBase()
		{
			// Clean up
			Dispose();
		}
	}
}
