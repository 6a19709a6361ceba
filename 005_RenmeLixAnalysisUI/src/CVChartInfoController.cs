using System;
using System.Collections;
using System.Collections.Specialized;
using System.Windows.Forms;

namespace RenmeLix.AnalysisUI
{
	/// <summary>
	/// Implementation of the ICVChartInfoController interface for showing chart info for a single chart.
	/// <see cref="ICVChartInfoController">ICVChartInfoController</see>
	/// <see cref="CVChartCollectionInfoController">CVChartCollectionInfoController</see>
	/// </summary>
	public class CVChartInfoController : CVChartInfoControllerBase, ICVChartInfoController
	{
		#region " Fields "
		private RenmeLix.Analysis.ICVChart _chart;
		private bool _attributeTypesOnly;
		#endregion

		#region " Construction "
		/// <summary>CVChartInfoController Constructor.</summary>
		public CVChartInfoController(RenmeLix.Analysis.ICVFormsManager formsMgr) : base(formsMgr)
		{
		}
		#endregion

		#region " ICVChartInfoController Interface "
		public RenmeLix.Analysis.ICVChart Chart
		{
			get {return _chart;}
			set
			{
				_chart = value;
				// The item list is copied so later changes to the chart's own list do not alter
				// what the dialog shows; for a single chart every item is treated as unique, so
				// both fields share one list.
				this._chartItems = ArrayList.Synchronized(new ArrayList(_chart.Items));
				this._uniqueChartItems = this._chartItems;
				lock (this._uniqueChartItems.SyncRoot)
				{
					// Assumptions are read under the list's lock because the list is synchronized
					// and may be shared with other users of the controller.
					_assumptions = CVChartUIHelper.GetChartAssumptions(this._uniqueChartItems, null);
				}
			}
		}
		/// <summary>ChartInfoController ShowChartInfo.</summary>
		public void ShowChartInfo(RenmeLix.Analysis.ICVChart chart)
		{
			// Setting Chart must come first, because InitializeControlsState and ShowItems read
			// _chart and the item lists it fills.
			Chart = chart;
			InitializeControlsState();
			ShowItems();
			// Shown modally, so this call returns only after the user closes the dialog.
			_infoForm.ShowDialog(this._formsMgr.AppWindow);
		}
		#endregion

		#region " core functionality "
		override protected void InitializeControlsState()
		{
			// The form is created lazily on first use and then reused for later calls, except that
			// a form limited to attribute chart types is created again for other charts.
			if (_infoForm == null || (_attributeTypesOnly && !_chart.IsAttributeChart))
			{
				InitializeForm();
				_attributeTypesOnly = false;
			}
			_infoForm.ChartName = _chart.Title;
			_infoForm.ChartSubtitle = _chart.Subtitle;
			_infoForm.ThreeD = CVChartUIHelper.BoolToCheckState(_chart.Chart3D);
			_infoForm.ShowLegend = CVChartUIHelper.BoolToCheckState(_chart.ShowLegend);
			_infoForm.ShowValues = CVChartUIHelper.BoolToCheckState(_chart.ShowValues);
			_infoForm.RangeMarkers = CVChartUIHelper.BoolToCheckState(_chart.RangeMarkers);
			// Attribute charts are limited to the attribute chart types; other charts keep
			// the type options of a form that has not been so limited.
			if(_chart.IsAttributeChart)
			{
				_infoForm.ChartTypeOptions = CVChartUIHelper.AttributeChartTypes;
				_attributeTypesOnly = true;
			}
			_infoForm.SelectedChartType = _chart.Type;
			_infoForm.VerticalLabels = CVChartUIHelper.BoolToCheckState(_chart.VerticalLabels);
			_infoForm.OutsideLabels = CVChartUIHelper.BoolToCheckState(_chart.OutsideLabels);
			_infoForm.SelectedColorScheme = GUIHelper.GetColorScheme(_chart);
			_infoForm.VerticalLabelsOptionVisible = _chart.AllowShowVerticalLabels;
			_infoForm.OutsideLabelsOptionVisible = _chart.AllowShowOutsideLabels;
			_infoForm.ShowValuesVisible = _chart.AllowShowValues;
			// The range markers option is offered only when the chart is of the range markers
			// type, unlike the other options, which follow the chart's Allow flags.
			_infoForm.RangeMarkersOptionVisible = (_chart.Type == RenmeLix.Analysis.ecv_ChartType.Range);
		}

		/// <summary>
		/// Updates the properties in the chart from the changes made by the user to 
		/// the chart info form.
		/// </summary>
		override protected void UpdateProperties()
		{
			UpdateChartInfo(_chart);
		}
		#endregion

	}

	/// <summary>
	/// Implementation of the ICVChartCollectionInfoController interface for showing information
	/// about a collection of charts.
	/// <see cref="ICVChartCollectionInfoController">ICVChartCollectionInfoController</see>
	/// <see cref="CVChartInfoController">CVChartInfoController</see>
	/// </summary>
	public class CVChartCollectionInfoController : CVChartInfoControllerBase, ICVChartCollectionInfoController
	{
		#region " Fields "
		private System.Collections.ICollection _charts;
		private CVChartCollectionMembers _chartProps;
		private bool _attributeTypesOnly;
		#endregion

		#region " Construction "
		/// <summary>CVChartCollectionInfoController Constructor.</summary>
		public CVChartCollectionInfoController(RenmeLix.Analysis.ICVFormsManager formsMgr) : base(formsMgr)
		{
			return;
		}
		#endregion

		#region " ICVChartCollectionInfoController Interface "
		/// <summary>
		/// Gets/Sets the collection of charts. These charts must actually be of type CVChart,
		/// not a derived type like CVPieChart.
		/// </summary>
		public System.Collections.ICollection Charts
		{
			get {return this._charts;}
			set
			{
				// The charts are copied into a synchronized list, so the caller's collection can
				// change afterwards without affecting the dialog.
				this._charts = ArrayList.Synchronized(new ArrayList(value));
				// The combined settings must be read before the item lists, since both item lists
				// come from _chartProps.
				this._chartProps = new CVChartCollectionMembers(this._charts);
				this._chartItems = ArrayList.Synchronized(new ArrayList(this._chartProps.ChartItems));
				this._uniqueChartItems = ArrayList.Synchronized(new ArrayList(this._chartProps.UniqueChartItems));
				lock (this._uniqueChartItems.SyncRoot)
				{
					_assumptions = CVChartUIHelper.GetChartAssumptions(this._uniqueChartItems, null);
				}
			}
		}

		/// <summary>
		/// Show the collection of charts in the _infoForm.
		/// </summary>
		/// <param name="charts">Collection of charts as ICVCharts.</param>
		public void ShowChartsInfo(System.Collections.ICollection charts)
		{
			Charts = charts;
			InitializeControlsState();
			// Unlike the single-chart dialog, no item list is shown; the items list is hidden in
			// InitializeControlsState.
			_infoForm.ShowDialog(this._formsMgr.AppWindow);
		}

		/// <summary>
		/// Sets the state of the form controls based on the list of charts.
		/// </summary>
		override protected void InitializeControlsState()
		{
			if (_infoForm == null || (_attributeTypesOnly && _chartProps.HasIndicatorOrAssumptionItems))
			{
				InitializeForm();
				_attributeTypesOnly = false;
			}
			_infoForm.ChartName = "Currently Displayed Charts";
			_infoForm.ChartSubtitle = "";
			_infoForm.ThreeD = _chartProps.ThreeD; 
			_infoForm.ShowLegend = _chartProps.ShowLegend;
			_infoForm.ShowValues = _chartProps.ShowValues;
			// Attribute chart types are offered only when every chart is an attribute chart; one
			// indicator or assumption chart keeps the full list.
			if (!_chartProps.HasIndicatorOrAssumptionItems)
			{
				_infoForm.ChartTypeOptions = CVChartUIHelper.AttributeChartTypes;
				_attributeTypesOnly = true;
			}
			// A value of -1 here means the charts differ in type, so no single type is
			// preselected.
			_infoForm.SelectedChartType = _chartProps.ChartType;
			_infoForm.VerticalLabels = _chartProps.VerticalLabels;
			_infoForm.OutsideLabels = _chartProps.OutsideLabels;
			_infoForm.RangeMarkers = _chartProps.RangeMarkers;
			_infoForm.AddColorSchemes(_chartProps.ColorSchemeCollection);
			// Null when the charts use different color schemes.
			_infoForm.SelectedColorScheme = _chartProps.MatchingColorScheme;
			_infoForm.VerticalLabelsOptionVisible = _chartProps.SomeAllowShowVerticalLabels;
			_infoForm.ItemsListVisible = false;
			_infoForm.OutsideLabelsOptionVisible = _chartProps.SomeAllowShowOutsideLabels;
			_infoForm.ShowValuesVisible = _chartProps.SomeAllowShowValues;
			_infoForm.RangeMarkersOptionVisible = _chartProps.SomeAllowShowRangeMarkers;
		}
		#endregion

		#region " Non-interface public methods "
		/// <summary>
		/// Updates the properties in the chart from the changes made by the user to 
		/// the chart info form.
		/// </summary>
		override protected void UpdateProperties()
		{
			// The dialog's settings are applied to every chart in the set, including settings that
			// were shown as mixed.
			foreach (RenmeLix.Analysis.ICVChart chart in this._charts)
			{
				UpdateChartInfo(chart);
			}
		}
		#endregion
	}


	/// <summary>
	/// Class used to read the properties of a series of charts.
	/// </summary>
	/// <remarks>
	/// The charts don't have a common base class that is used to
	/// configure them, so most of the Chart properties were disabled
	/// in the Chart Window.  This class is used to determine the
	/// common characteristics of a collection of charts to determine
	/// which, if any, of these common behaviors should be enabled.
	/// </remarks>
	public class CVChartCollectionMembers : ICVChartCollectionMembers
	{
		#region " Fields "
		System.Collections.ICollection _charts;
		/// <summary>
		/// -1 is not a real chart type and marks "types differ" or "no charts read".
		/// </summary>
		RenmeLix.Analysis.ecv_ChartType chtType = (RenmeLix.Analysis.ecv_ChartType)(-1);
		System.Windows.Forms.CheckState threeD;
		System.Windows.Forms.CheckState showLeg;
		System.Windows.Forms.CheckState showVals;
		System.Windows.Forms.CheckState vertLabels;
		System.Windows.Forms.CheckState _outsideLabels;
		RenmeLix.BasicUI.CVColorScheme clrScheme = null;
		bool _hasIndAssumpItem = false;
		bool someAllowShowPrev = false;
		bool someAllowShowVert = false;
		bool _someAllowShowOut = false;
		bool _someAllowShowValues = false;
		bool _someAllowRangeMarkers = false;
		System.Windows.Forms.CheckState _rangeMarkers;
		System.Collections.ICollection _items;
		System.Collections.ICollection _lines;
		System.Collections.ICollection _uniqueItems;
		System.Collections.ICollection _strips;
		System.Collections.Generic.ICollection<RenmeLix.BasicUI.CVColorScheme> chartColors = new System.Collections.ObjectModel.Collection<RenmeLix.BasicUI.CVColorScheme>();
		#endregion

		#region " Construction "
		/// <summary>Construction 1.</summary>
		public CVChartCollectionMembers(System.Collections.ICollection charts)
		{
			// The charts are copied before being read, so later changes to the caller's collection
			// do not change the results.
			this._charts = ArrayList.Synchronized(new ArrayList(charts));
			ReadProperties();
		}
		#endregion

		#region " Public Properties "
		/// <summary>
		/// Gets the collection of charts.
		/// </summary>
		public System.Collections.ICollection Charts
		{
			// Each getter returns a new list, so callers cannot change the stored collections.
			get {return new ArrayList(this._charts);}
		}
		/// <summary>
		/// Gets the collection of indicator items from the charts.
		/// </summary>
		public System.Collections.ICollection ChartItems
		{
			get {return new ArrayList(this._items);}
		}
		/// <summary>
		/// Gets the collection of lines from the charts.
		/// </summary>
		public System.Collections.ICollection ChartLines
		{
			get {return new ArrayList(this._lines);}
		}
		/// <summary>
		/// Gets the collection of unique/sorted items from all the charts.
		/// </summary>
		public System.Collections.ICollection UniqueChartItems
		{
			get {return new ArrayList(this._uniqueItems);}
		}
		/// <summary>
		/// Gets the collection of ranges/strips from the charts.
		/// </summary>
		public System.Collections.ICollection ChartStrips
		{
			get {return new ArrayList(this._strips);}
		}
		/// <summary>
		/// If all charts have same 3D behavior, returns Checked or
		/// Unchecked, otherwise, returns Indeterminate.
		/// </summary>
		public System.Windows.Forms.CheckState ThreeD
		{
			get {return threeD;}
		}
		/// <summary>
		/// If all charts have same ShowLegend behavior, returns Checked or
		/// Unchecked, otherwise, returns Indeterminate.
		/// </summary>
		public System.Windows.Forms.CheckState ShowLegend
		{
			get {return showLeg;}
		}
		/// <summary>
		/// If all charts have same ShowValues behavior, returns Checked or
		/// Unchecked, otherwise, returns Indeterminate.
		/// </summary>
		public System.Windows.Forms.CheckState ShowValues
		{
			get {return showVals;}
		}
		/// <summary>
		/// If all charts have same VerticalLabels behavior, returns Checked or
		/// Unchecked, otherwise, returns Indeterminate.
		/// </summary>
		public System.Windows.Forms.CheckState VerticalLabels
		{
			get {return vertLabels;}
		}
		/// <summary>
		/// Gets a value that indicates if the all of the charts use the same
		/// outside labels behavior, returns Checked or Unchecked, otherwise,
		/// returns Indeterminate.
		/// </summary>
		public System.Windows.Forms.CheckState OutsideLabels
		{
			get {return this._outsideLabels;}
		}
		/// <summary>
		/// If all charts have same type behavior, returns 
		/// type of chart, otherwise, returns -1.
		/// </summary>
		public RenmeLix.Analysis.ecv_ChartType ChartType
		{
			get {return chtType;}
		}
		/// <summary>
		/// If all charts have same RangeMarkers behavior, returns Checked or
		/// Unchecked, otherwise, returns Indeterminate.
		/// </summary>
		public System.Windows.Forms.CheckState RangeMarkers
		{
			get {return this._rangeMarkers;}
		}

		/// <summary>
		/// If all charts have same color scheme, returns it, otherwise, 
		/// returns null.
		/// </summary>
		public RenmeLix.BasicUI.CVColorScheme MatchingColorScheme
		{
			get {return clrScheme;}
		}
		/// <summary>
		/// Gets the collection of color schemes used by the charts.
		/// </summary>
		public System.Collections.Generic.ICollection<RenmeLix.BasicUI.CVColorScheme> ColorSchemeCollection
		{
			get {return chartColors;}
		}
		/// <summary>
		/// Gets a value that indicates if any of the given collection
		/// of charts allows showing the previous values.
		/// </summary>
		public bool SomeAllowShowPrevious
		{
			get {return someAllowShowPrev;}
		}
		/// <summary>
		/// Gets a value that indicates if any of the given collection
		/// of charts allows showing the vertical labels.
		/// </summary>
		public bool SomeAllowShowVerticalLabels
		{
			get {return someAllowShowVert;}
		}
		/// <summary>
		/// Gets a value that indicates if any of the given collection
		/// of charts allows showing the outside labels.
		/// </summary>
		public bool SomeAllowShowOutsideLabels
		{
			get {return this._someAllowShowOut;}
		}
		/// <summary>
		/// Gets a value that indicates if any of the given collection
		/// of charts allows showing the values.
		/// </summary>
		public bool SomeAllowShowValues
		{
			get {return this._someAllowShowValues;}
		}
		/// <summary>
		/// Gets a value that indicates if any of the given collection
		/// of charts allows showing the range markers.
		/// </summary>
		public bool SomeAllowShowRangeMarkers
		{
			get {return this._someAllowRangeMarkers;}
		}
		/// <summary>
		/// Gets a value that indicates if any of the given collection
		/// of charts allows showing has items other than attribute
		/// charts.
		/// </summary>
		public bool HasIndicatorOrAssumptionItems
		{
			get {return this._hasIndAssumpItem;}
		}
		#endregion

		#region " core functionality "
		private void ReadProperties()
		{
			// With no charts, every CheckState stays at its default (Unchecked) and the type stays
			// -1.
			if (_charts == null) return;
			bool thisThreeD = false;
			bool thisShowLeg = false;
			bool thisShowVals = false;
			bool thisVertLabels = false;
			bool thisOutsideLabels = false;
			bool thisRangeMarkers = false;
			RenmeLix.Analysis.ecv_ChartType thisChType = (RenmeLix.Analysis.ecv_ChartType)(-1);
			RenmeLix.BasicUI.CVColorScheme thisClrScheme = null;
			RenmeLix.BasicUI.CVColorScheme thisChartColorScheme;
			int ctThreeD = 0;
			int ctVertLabels = 0;
			int ctOutsideLabels = 0;
			int ctRangeMarkers = 0;
			ArrayList items = new ArrayList();
			ArrayList lines = new ArrayList();
			ArrayList strips = new ArrayList();

			// The collections are cleared before reading, so a failed read leaves them null rather
			// than half filled.
			this._items = null;
			this._lines = null;
			this._strips = null;

			lock (_charts.SyncRoot)
			{
				foreach (RenmeLix.Analysis.ICVChart theChart in this._charts)
				{
					// ctThreeD counts only the first chart: that chart's values become the
					// reference, and every later chart is compared with it, not with the chart
					// before it. For example, with charts of 3D true, false, true the result is
					// Indeterminate.
					if (ctThreeD == 0)
					{
						thisThreeD = theChart.Chart3D;
						thisShowLeg = theChart.ShowLegend;
						thisShowVals = theChart.ShowValues;
						thisChType = theChart.Type;
						thisClrScheme = GUIHelper.GetColorScheme(theChart);
						threeD = CVChartUIHelper.BoolToCheckState(thisThreeD);
						showLeg = CVChartUIHelper.BoolToCheckState(thisShowLeg);
						showVals = CVChartUIHelper.BoolToCheckState(thisShowVals);
						chtType = thisChType;
						clrScheme = thisClrScheme;
						// chartColors collects the distinct schemes, with the first chart's scheme
						// always added first.
						this.chartColors.Add(thisClrScheme);
						ctThreeD++;
					}
					else
					{
						if (theChart.Chart3D != thisThreeD)
						{
							threeD = CheckState.Indeterminate;
						}
						if (theChart.ShowLegend != thisShowLeg)
						{
							showLeg = CheckState.Indeterminate;
						}
						if (theChart.ShowValues != thisShowVals)
						{
							showVals = CheckState.Indeterminate;
						}
						if (theChart.Type != thisChType)
						{
							chtType = (RenmeLix.Analysis.ecv_ChartType)(-1);
						}
						thisChartColorScheme = GUIHelper.GetColorScheme(theChart);
						// Schemes are compared with Matches for the shared-scheme result, but
						// Contains is used for the distinct list, so two schemes that match may
						// still both be listed.
						if (!thisChartColorScheme.Matches(thisClrScheme))
						{
							clrScheme = null;
						}
						if (!this.chartColors.Contains(thisChartColorScheme))
						{
							this.chartColors.Add(thisChartColorScheme);
						}
					}
					// Vertical labels are compared only among charts that allow them; if no chart
					// allows them, vertLabels stays at its default.
					if (theChart.AllowShowVerticalLabels)
					{
						if (ctVertLabels == 0)
						{
							thisVertLabels = theChart.VerticalLabels;
							vertLabels = CVChartUIHelper.BoolToCheckState(thisVertLabels);
							ctVertLabels++;
						}
						else
						{
							if (theChart.VerticalLabels != thisVertLabels)
							{
								vertLabels = CheckState.Indeterminate;
							}
						}
					}
					if (theChart.AllowShowOutsideLabels)
					{
						if (ctOutsideLabels == 0)
						{
							thisOutsideLabels = theChart.OutsideLabels;
							this._outsideLabels = CVChartUIHelper.BoolToCheckState(thisOutsideLabels);
							ctOutsideLabels++;
						}
						else
						{
							if (theChart.OutsideLabels != thisOutsideLabels)
							{
								this._outsideLabels = CheckState.Indeterminate;
							}
						}
					}
					// Range markers are compared only among range-marker charts, and any such
					// chart makes the option available.
					if (theChart.Type == RenmeLix.Analysis.ecv_ChartType.Range)
					{
						if (ctRangeMarkers == 0)
						{
							thisRangeMarkers = theChart.RangeMarkers;
							this._rangeMarkers = CVChartUIHelper.BoolToCheckState(thisRangeMarkers);
							ctRangeMarkers++;
						}
						else
						{
							if (theChart.RangeMarkers != thisRangeMarkers)
							{
								this._rangeMarkers = CheckState.Indeterminate;
							}
						}
						this._someAllowRangeMarkers = true;
					}

					if (theChart.AllowShowPreviousValues)
					{
						someAllowShowPrev = true;
					}
					if (theChart.AllowShowVerticalLabels)
					{
						someAllowShowVert = true;
					}
					if (theChart.AllowShowOutsideLabels)
					{
						this._someAllowShowOut = true;
					}
					if (theChart.AllowShowValues)
					{
						_someAllowShowValues = true;
					}
					if (!theChart.IsAttributeChart)
					{
						this._hasIndAssumpItem = true;
					}
					// Items are gathered from every chart with duplicates kept; duplicates are
					// removed only in _uniqueItems.
					items.AddRange(theChart.Items);
					lines.AddRange(theChart.Lines);
					strips.AddRange(theChart.Strips);
				}
			}
			this._items = ArrayList.Synchronized(items);
			this._lines = ArrayList.Synchronized(lines);
			this._strips = ArrayList.Synchronized(strips);
			this._uniqueItems = ArrayList.Synchronized(new ArrayList(GetUniqueItemList(items)));

		}

		/// <summary>
		/// Keeps the first item seen for each Element, in order of first appearance. For example,
		/// items A1, B, A2 with A1 and A2 sharing an Element give A1, B.
		/// </summary>
		private System.Collections.ICollection GetUniqueItemList(System.Collections.ICollection items)
		{
			System.Collections.Specialized.OrderedDictionary uniqueList = new OrderedDictionary();
			foreach(RenmeLix.Analysis.ICVChartItem it in items)
			{
				if(!uniqueList.Contains(it.Element))
				{
					uniqueList.Add(it.Element, it);
				}
			}

			// The dictionary's Values view is returned, and the caller copies it into a new list.
			return uniqueList.Values;
		}
		#endregion
	}
}
