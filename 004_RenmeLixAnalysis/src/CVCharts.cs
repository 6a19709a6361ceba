namespace RenmeLix.Analysis
{
	using System;
	using System.Collections;

	using RenmeLix.Utility;

	/// <summary>
	/// Summary description for CVCharts.
	/// </summary>
	internal class CVCharts : CVComponentCollectionBase, ICVChartCollection
	{
		private ICVAnalysis					_Analysis;
				


		public CVCharts(ICVAnalysis	Analysis)
		{
			_Analysis = Analysis;
			// This subscription keeps charts in step with deleted elements and alerts.
			_Analysis.ComponentRemoved += new ComponentRemovedEventHandler(_Events_ElementRemoved);

		}


		public void Initialize()
		{
		}


		// --------------------------------------------------------------------
		// ICVComponentCollectionBase overrides
		// --------------------------------------------------------------------
		#region Overrides

		public void Dispose()
		{
			_Analysis = null;		
		}


		#endregion // Overrides


		// --------------------------------------------------------------------
		// Destructor
		// --------------------------------------------------------------------
		~CVCharts()
		{
		}


		#region Private and Internal properties
		//============================================================
		// CVComponentCollectionBase.Analysis
		//
		/// <value>The underlying analysis object.</value>
		//------------------------------------------------------------
		private ICVAnalysis	Analysis
		{
			get
			{
				// Yields null after Dispose has cleared _Analysis.
				if (_Analysis != null)
					return _Analysis.Analysis;
				else
					return null;
			}
		}

		#endregion



		// --------------------------------------------------------------------
		// Public Interface
		// --------------------------------------------------------------------

		// --------------------------------------------------------------------
		// Remove
		//
		/// <summary>
		/// Removes the indicated chart from the collection.
		/// </summary>
		/// <param name="Key">Index or string name of the component to be 
		/// removed.</param>
		// --------------------------------------------------------------------
		public override void Remove(Object Key)
		{
			ICVChart	Item = null;

			// find this chart	
			Item = this[Key];
			// When the lookup yields null, nothing is removed and the analysis is not marked
			// modified.
			if (Item != null)
			{
				// since we're not using the base class "Remove" method, delete the components manually
				Item.DeleteAllItems();
				Item.DeleteAllLines();
				Item.DeleteAllStrips();

				base.Remove(Item);

				// notify the analysis object that we've removed the component
				_Analysis.RaiseComponentRemoved(new ComponentEventArgs((ICVAnalysisComponent)Item));
				Analysis.Dirty = true;
			}
		}



		// --------------------------------------------------------------------
		// GetValidName
		//
		/// <summary>
		/// Returns corrected (alphanumeric, etc.) unique name based on the input.
		/// </summary>
		/// <param name="title">The name of the chart.</param>
		/// <param name="subTitle">Optional chart subtitle</param>
		/// <returns>Updated and validated name</returns>
		/// <remarks>Updates both inputs to be valid values, to extent possible.</remarks>
		// --------------------------------------------------------------------
		public string GetValidName(ref string title, ref string subTitle)
		{
			string returnedName = "";

			string _name = GetCleanName(title);
			string _subtitle = "";
			returnedName = _name;

			// A whitespace-only subtitle is dropped, so the name is just the cleaned title.
			if (subTitle != null && !String.IsNullOrEmpty(subTitle.Trim()))
			{
				_subtitle = GetCleanName(subTitle);
				returnedName +=   CVChart._TitleSubSeparator + _subtitle;
			}
			// Only the title part gets a number; the subtitle is kept. With title "Sales" and
			// subtitle "2020", the candidate is "Sales - 2020" until no chart with that name
			// exists.
			while (Contains(returnedName))
			{
				_name = AppendNumber(_name);
				returnedName = GetName(_name, _subtitle);
			}

			// Both ref arguments are overwritten with the cleaned, possibly numbered parts.
			title = _name;
			subTitle = _subtitle;
			return returnedName;

		}

		/// <summary>
		/// Joins title and subtitle with the separator, e.g. "Sales" and "2020" give "Sales -
		/// 2020". An empty or null subtitle leaves the title alone.
		/// </summary>
		public string GetName(string title, string subTitle)
		{
			string combined = title;

			if (!String.IsNullOrEmpty(subTitle))
				combined += CVChart._TitleSubSeparator + subTitle;

			return combined;
		}

		// --------------------------------------------------------------------
		// RenameChart
		//
		/// <summary>
		/// Changes the name of the indicated chart.
		/// </summary>
		/// <param name="Key">Index or string name of the chart to be 
		/// renamed.</param>
		/// <param name="newTitle">New name.</param>
		/// <returns>The name to which the chart has been set (may be changed
		/// from the newTitle value).</returns>
		/// <remarks>
		/// <para>
		/// Note:  new name may be appended with numbers to assure name 
		/// is unique.
		/// </para>
		/// </remarks>
		// --------------------------------------------------------------------
		public string RenameChart(Object Key, string newTitle)
		{
			// Passes an empty subtitle, so any existing subtitle is cleared.
			return RenameChart(Key, newTitle, "");
		}



		/// <summary>
		/// Cleans the title and subtitle. If the combined name is unchanged, no event fires and
		/// nothing is marked modified. Returns the chart's resulting name with any subtitle, or ""
		/// when no chart matches Key.
		/// </summary>
		public string RenameChart(Object Key, string newTitle, string subTitle)
		{
			LogFile.Log("Rename chart (CVCharts::RenameChart)");

			string		OldName = null;
			ICVChart	Item = null;

			// find this component	
			Item = this[Key];
			if (Item != null)
			{
				OldName = Item.Name;
				newTitle = GetCleanName(newTitle);
				if (!String.IsNullOrEmpty(subTitle))
				{
					subTitle = GetCleanName(subTitle);
				}
				string newName = GetName(newTitle, subTitle);

				// make sure the new name is actually different from the current name
				if (OldName != newName)
				{
					// A change of letter case alone skips the uniqueness check; otherwise the
					// chart could collide with its own current name and get a number appended.
					if (OldName.ToLower() != newName.ToLower())
					{
						// assure unique name
						GetValidName(ref newTitle, ref subTitle);
					}
					Item.Title = newTitle;
					Item.Subtitle = subTitle;

					// fire the renamed event
					Analysis.RaiseComponentRenamed(new ComponentRenamedEventArgs(OldName, (ICVAnalysisComponent)Item));
					Analysis.Dirty = true;
				}

				// if the new name is the same as the old name just return the old name
				return Item.Name;		
			}

			return "";
		}


		// --------------------------------------------------------------------
		// NewChart
		//
		/// <summary>
		/// Creates a new chart component.
		/// </summary>
		/// <param name="title">Name of the new component.</param>
		/// <param name="Type">Type of the new chart component.</param>
		/// <returns>The new component.</returns>
		// --------------------------------------------------------------------
		public ICVChart NewChart(string title, ecv_ChartType Type) 
		{
			LogFile.Log("New chart (CVCharts::NewChart)");

			// create the guid
			Guid id = Guid.NewGuid();
			// The title is used as given. Cleaning and uniqueness come only from GetValidName.
			CVChart Item = new CVChart(Analysis, title, Type);

			// add it to the collection
			base.Add(Item);

			// notify the analysis object that we've added the component
			Analysis.RaiseComponentAdded(new ComponentEventArgs(Item));
			Analysis.Dirty = true;
			return Item;
		}

		public ICVChart NewChart(string title, string subTitle, ecv_ChartType Type) 
		{
			LogFile.Log("New chart (CVCharts::NewChart)");

			// create the guid
			Guid id = Guid.NewGuid();
			CVChart Item = new CVChart(Analysis, title, subTitle, Type);

			// add it to the collection
			base.Add(Item);

			// notify the analysis object that we've added the component
			Analysis.RaiseComponentAdded(new ComponentEventArgs(Item));
			Analysis.Dirty = true;
			return Item;
		}



		// --------------------------------------------------------------------
		// This[Key]
		//
		/// <summary>
		/// Returns the chart object.
		/// </summary>
		// --------------------------------------------------------------------
		public new ICVChart	this[Object Key] 
		{
			get
			{
				return (ICVChart)(base[Key]);
			}
		}
		public ICVChart GetChartByTitle(string title) 
		{
			// Tries the full name first, which includes any subtitle. It then falls back to a
			// case-insensitive match on the title alone and returns the first chart found.
			ICVChart returnedChart = this[title];
			if (returnedChart == null)
			{
				foreach(ICVChart chart in _Items)
				{
					if(String.Compare((chart).Title.ToLower(), title, true) == 0) 
					{
						returnedChart = chart;
						break;
					}
				}
			}
			return returnedChart;
		}


		// --------------------------------------------------------------------
		// Add
		//
		/// <summary>
		/// Adds an (existing) component to the collection.
		/// </summary>
		/// <param name="Item">Component to be added.</param>
		// --------------------------------------------------------------------
		public override void Add(ICVAnalysisComponent Item)
		{
			if (!(Item is ICVChart))
				throw (new System.ArgumentException("Item must be type ICVChart"));

			base.Add(Item);
			_Analysis.RaiseComponentAdded(new ComponentEventArgs(Item));
		}



		/// <summary>
		/// Each chart appears once, even when several of its items use the element.
		/// </summary>
		public ICollection GetCharts(ICVElement Element)
		{
			ArrayList Result = new ArrayList();
			lock (this.SyncRoot)
			{
				foreach (ICVChart Chart in this)
				{
					foreach(ICVChartItem item in Chart.Items)
					{
						if (item.Element == Element && !Result.Contains(Chart))
							Result.Add(Chart);
					}
				}
			}
			return Result;
		}


		// --------------------------------------------------------------------
		// _Events_ElementRemoved
		// --------------------------------------------------------------------
		private void _Events_ElementRemoved(object sender, ComponentEventArgs e)
		{
			ArrayList			arr = new ArrayList();
			ArrayList			arrTargets = new ArrayList();
			ArrayList			arrEmptyCharts = new ArrayList();
			ICVElement			deletedElement = null;

			if (e.Component is ICVElement)
			{
				deletedElement = (ICVElement)e.Component;
				lock (this.SyncRoot)
				{
					foreach (CVChart chart in this)
					{
						arr.Clear();
						arrTargets.Clear();
						bool chartChanged = false;
						// ChartItems is the live list, so matches are gathered first and deleted
						// after the loop; removing while enumerating an ArrayList throws.
						foreach (CVChartItem item in chart.ChartItems)
						{
							Guid itemGuid = item.ElementID;
							if (itemGuid.Equals(deletedElement.ID))
								arr.Add(item);
							else if (item.HasTarget && item.TargetElement == e.Element)
								arrTargets.Add(item);
							if (item.RangePosition != null && item.RangePosition.GetValueAsElement() == e.Element)
								item.ClearRangePosition();
						}
						if (arr.Count > 0)
						{
							foreach (CVChartItem item in arr)
							{
								chart.DeleteItem(item);
							}
							chartChanged = true;
						}
						foreach (ICVChartItem item in arrTargets)
						{
							chart.DeleteTargetLine(item);
							chartChanged = true;
						}
						arr.Clear();
						foreach (ICVChartLine line in chart.Lines)
						{
							if (line.Element == e.Element)
								arr.Add(line);
						}
						foreach (ICVChartLine line in arr)
						{
							chart.DeleteLine(line);
							chartChanged = true;
						}
						bool found;
						arr.Clear();
						found = false;
						// Strips is the live list, so strips with a value that points at the
						// element are gathered first and deleted afterwards.
						foreach (ICVChartStrip strip in chart.Strips)
						{
							found = false;
							foreach (ICVChartPositionValue cpv in strip.Values)
							{
								if (cpv.GetValueAsElement() == e.Element)
								{
									found = true;
									break;
								}
							}
							if (found)
								arr.Add(strip);
						}
						foreach (ICVChartStrip strip in arr)
						{
							chart.DeleteStrip(strip);
							chartChanged = true;
						}
						// A chart left with no items, lines or strips is queued for removal
						// instead of being reported as changed.
						if (chart.Items.Count == 0 && chart.Lines.Count == 0 && chart.Strips.Count == 0)
							arrEmptyCharts.Add(chart);
						else if (chartChanged)
							_Analysis.RaiseComponentChanged(new ComponentEventArgs(chart));
					}
				}
				// Empty charts are removed only after enumeration and the lock end, because Remove
				// changes this collection. Each Remove raises ComponentRemoved again, which the
				// handler ignores because the component is a chart.
				foreach(ICVChart chart in arrEmptyCharts)
				{
					this.Remove(chart);				
				}
			}
			else if (e.Component is ICVAlert)
			{
				foreach (CVChart chart in this)
				{
					arr.Clear();

					foreach (ICVChartLine line in chart.ChartLines)
					{
						if (line.Alert == e.Component)
							arr.Add(line);
					}
					bool chartChanged = (arr.Count > 0);
					foreach (ICVChartLine line in arr)
					{
						chart.DeleteLine(line);
					}
					if (chartChanged)
						_Analysis.RaiseComponentChanged(new ComponentEventArgs(chart));
				}
			}
		}

	}
}
