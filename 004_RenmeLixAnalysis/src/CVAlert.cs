/*
 * Holds one alert that links an analysis element (an assumption, an indicator or an attribute) to
 * a range, and decides for each scenario whether the element's value trips the alert, either
 * inside the range or outside it. Most public setters forward to private P-prefixed setters, and
 * most of those also set Analysis.Dirty. The alert subscribes to the analysis's ElementUpdated and
 * ElementValueChanged events. When its own linked element changes and alerts are not suspended,
 * Update evaluates the state and passes it to Analysis.Alerts.Reporter. For an attribute link, the
 * state comes from querying the layer with a where clause built by GetAlertQuery; ConditionString
 * builds a readable text of the same condition.
 */
using System;
using System.Collections;
using System.Collections.Specialized;
using System.Runtime.InteropServices;
using ESRI.ArcGIS.Geodatabase;
using System.Drawing;
using RenmeLix.Utility;


namespace RenmeLix.Analysis
{
	/// <summary>
	/// Dispose removes the event handlers; until then the analysis's events hold delegates that
	/// point at this instance.
	/// </summary>
	internal class CVAlert: ICVAlert, ICVAnalysisComponent, IDisposable
	{
		ICVAnalysis _Analysis;
    /// <summary>
    /// Keys are scenario names and values are boxed bools; a scenario with no entry reads as not
    /// ran.
    /// </summary>
    ListDictionary _mediaRanStatus = new ListDictionary();
		/// <summary>
		/// Cache of the linked element; when it is null, LinkElement and LinkType resolve it again
		/// from _LinkID through GetLinkElement.
		/// </summary>
		ICVElement _LinkElement;
		ecv_ComponentType _LinkType;
		Guid _LinkID;
		Guid _ID;
		string _Name;
		string _Description;
		ICVRange _Range;
		/// <summary>
		/// True trips the alert when the value lies inside the range; false trips it outside,
		/// through the XOR with !_AlertInRange used in every check.
		/// </summary>
		bool _AlertInRange;
		bool _AlertOn;
		bool _LoggingOn;
		bool _UserAlertOn;
		string _UserMessage;
		bool _ChartLinesOn;
		bool _ChartIconOn;
		/// <summary>
		/// Stores an ARGB integer; the Color property converts it to and from System.Drawing.Color.
		/// </summary>
		int _ChartIcon;
		bool _ChartColorOn;
		int _ChartColor;

    private string _mediaFile;
    private bool _isMediaAlert;
		
		public ICVAnalysis Analysis
		{
			get
			{
				return _Analysis;
			}
			// Handlers are removed from the old analysis before the swap, so events raised by the
			// old analysis no longer reach this alert.
			set
			{
				RemoveAnalysisEventHandlers();
				_Analysis = value;
				AddAnalysisEventHandlers();
			}
		}

		#region Properties

		public Guid ID
		{
			get
			{
				return _ID;
			}
			set
			{
				_ID = value;
			}
		}
		Guid PID
		{
			set
			{
				_ID = value;
				this.Analysis.Dirty = true;
			}
		}

		public string Name
		{
			get
			{
				return _Name;
			}
			// Setters that mark Analysis.Dirty read this.Analysis, so the analysis must be set
			// before they are used.
			set
			{
				PName = value;
			}
		}
		/// <summary>
		/// Names longer than 50 characters are cut; a 60-character name is stored as its first 50
		/// characters.
		/// </summary>
		string PName
		{
			set
			{
				if ( value.Length > 50 )
					value = value.Substring(0, 50);

				_Name = value;
				this.Analysis.Dirty = true;
			}
		}

		public string Description
		{
			get
			{
				return _Description;
			}
			set
			{
				PDescription = value;
			}
		}
		string PDescription
		{
			set
			{
				_Description = value;
				this.Analysis.Dirty = true;
			}
		}

		public ICVElement LinkElement
		{
			get
			{
				// Lazy resolution: the first read after LinkID is set looks the element up in the
				// analysis.
				if (_LinkElement== null)
					GetLinkElement();
				return _LinkElement;
			}
			set
			{
				PLinkElement = value;
			}
		}
		/// <summary>
		/// The component type is copied here, so LinkType matches the element; value must be
		/// non-null because its ComponentType is read.
		/// </summary>
		ICVElement PLinkElement
		{
			set
			{
				_LinkElement = value;
				_LinkType = value.ComponentType;
			}
		}

		/// <summary>
		/// The getter returns the resolved element's ID rather than _LinkID; the setter clears the
		/// cache so the next read looks the element up again.
		/// </summary>
		Guid LinkID
		{
			get
			{
				return LinkElement.ID;
			}
			set
			{
				_LinkID=value;
				_LinkElement = null;
			}
		}

		public ICVRange Range
		{
			get
			{
				return _Range;
			}
			set
			{
				PRange = value;
			}
		}
		ICVRange PRange
		{
			set
			{
				_Range=value;
			}
		}

		public bool AlertInRange
		{
			get
			{
				return _AlertInRange;
			}
			set
			{
				PAlertInRange = value;
			}
		}
		bool PAlertInRange
		{
			set
			{
				_AlertInRange=value;
				this.Analysis.Dirty = true;
			}
		}

		public bool AlertOn
		{
			get
			{
				return _AlertOn;
			}
			set
			{
				PAlertOn = value;
			}
		}
		bool PAlertOn
		{
			set
			{
				_AlertOn=value;
				this.Analysis.Dirty = true;
			}
		}

		public string UserMessage
		{
			get
			{
				return _UserMessage;
			}
			set
			{
				PUserMessage = value;
			}
		}
		string PUserMessage
		{
			set
			{
				_UserMessage=value;
				this.Analysis.Dirty = true;
			}
		}

		public bool IconOn
		{
			get
			{
				return ChartIconOn;
			}
			set
			{
				ChartIconOn = value;
			}
		}

		public bool ChartIconOn
		{
			get
			{
				return _ChartIconOn;
			}
			set
			{
				PChartIconOn = value;
			}
		}
		bool PChartIconOn
		{
			set
			{
				_ChartIconOn=value;
				this.Analysis.Dirty = true;
			}
		}
		
		public bool ColorOn
		{
			get
			{
				return ChartColorOn;
			}
			set
			{
				ChartColorOn = value;
			}
		}

		bool ChartColorOn
		{
			get
			{
				return _ChartColorOn;
			}
			set
			{
				PChartColorOn = value;
			}
		}
		bool PChartColorOn
		{
			set
			{
				_ChartColorOn=value;
				this.Analysis.Dirty = true;
			}
		}

		int ChartColor
		{
			get
			{
				return _ChartColor;
			}
			set
			{
				PChartColor = value;
			}
		}
		int PChartColor
		{
			set
			{
				_ChartColor=value;
				this.Analysis.Dirty = true;
			}
		}

        /// <summary>
        /// Gets/Sets the name of a media file associated with this alert
        /// </summary>
        public string MediaFile
        {
            get { return _mediaFile; }
            set { _mediaFile = value; }
        }

        /// <summary>
        /// Gets/Sets whether this alert is linked to a media file
        /// </summary>
        public bool IsMediaAlert
        {
            get { return _isMediaAlert; }
            set { _isMediaAlert = value; }
        }

        /// <summary>
        /// Gets whether the media file for that scenario has been ran
        /// </summary>
        /// <param name="scenario"></param>
        public bool GetMediaFileRan(ICVScenario scenario)
        {
            // True only when an entry exists for the scenario name and its stored flag is true.
            return ((_mediaRanStatus.Contains(scenario.Name) && (bool)_mediaRanStatus[scenario.Name]) ? true : false);
        }

        /// <summary>
        /// Sets the ran status for the media file
        /// </summary>
        /// <param name="fileRan"></param>
        public void SetMediaFileRan(ICVScenario scenario, bool fileRan)
        {
            // For an assumption whose IsTied is true, the flag is written under every scenario
            // name in the analysis; otherwise only the given scenario's entry changes.
            ICVAssumption assump = LinkElement as ICVAssumption;
            if (assump != null && assump.IsTied)
            {
                foreach (ICVScenario s in _Analysis.Scenarios)
                {
                    _mediaRanStatus[s.Name] = fileRan;
                }
            }
            else
            {
                _mediaRanStatus[scenario.Name] = fileRan;
            }
        }

        #endregion Properties

		#region Methods
		/// <summary>
		/// Get isActive for the results tab
		/// </summary>
        /// <param name="Scenario"></param>
        /// <returns></returns>
		public bool GetIsActive(ICVScenario Scenario)
		{
			return AlertActive(Scenario);
		}

		/// <summary>
		/// Get isActive when a row changes - ONLY for attribute
		/// </summary>
        /// <param name="record"></param>
        /// <returns></returns>
		public bool GetIsActive(IRow record)
		{
			// Wraps the single row in a list so the list-based check is reused.
			ArrayList records = new ArrayList(new object[]{record});
			return GetIsActive(records);
		}
		/// <summary>
		/// Get isActive for results tab editing. ONLY for Attribute
		/// </summary>
        /// <param name="records"></param>
        /// <returns></returns>
		public bool GetIsActive(ArrayList records)
		{
			return AlertActive(records);
		}

		public ecv_ComponentType LinkType 
		{
			get 
			{
				// Resolving the link is what sets _LinkType, so this read cannot skip it.
				if (_LinkElement==null)
					GetLinkElement();
				return _LinkType;
			}
		}

		public int GetRecordCount(ICVScenario Scenario)
		{
			// Counts every row of the layer for the scenario; GetAlertRecordCount counts only rows
			// that match the alert query. Links that are not attributes count as 1.
			return CountRecords(Scenario,false);
		}

		public int GetAlertRecordCount(ICVScenario Scenario)
		{
			return CountRecords(Scenario,true);
		}

		#endregion Methods
		
		
		#region Private Part

		#region Constructors and initializers

		public CVAlert(ICVAnalysis analysis)
		{
			_Analysis = analysis;
      _mediaFile = string.Empty;
      _isMediaAlert = false;
			AddAnalysisEventHandlers();
		}

		/// <summary>
		/// The range type chooses the range class: Continuous gets a continuous range and the three
		/// choice types get a discrete range; any other type leaves Range null. The defaults trip
		/// inside the range, with the alert, icon and colour all on.
		/// </summary>
		internal CVAlert(ICVAnalysis analysis, string Name, string Description, ICVElement LinkElement, ecv_RangeType RangeType)
			: this(analysis)
		{
			PName = Name;
			PDescription = Description;
			PLinkElement = LinkElement;
			switch (RangeType)
			{
				case ecv_RangeType.Continuous:
					PRange = new CVContinuousRange(analysis);
					break;
				case ecv_RangeType.ChoiceString:
				case ecv_RangeType.ChoiceNumber:
				case ecv_RangeType.ChoiceBoolean:
					PRange = new CVDiscreteRange(analysis, RangeType);
					break;
			}
			PAlertInRange = true;
			PAlertOn = true;
			PUserMessage = "";
			PChartIconOn = true;
			PChartColorOn = true;
			// Colour 0 is ARGB zero, which Color reads back as fully transparent black.
			PChartColor = 0;
			// Each new alert gets a fresh Guid as its ID.
			PID = Guid.NewGuid();
		}

		public void Dispose()
		{
			RemoveAnalysisEventHandlers();
			
			_Analysis = null;
			_LinkElement = null;
		}

		void AddAnalysisEventHandlers()
		{
			if (_Analysis == null) return;

			_Analysis.ElementUpdated += new ElementUpdatedEventHandler(_AnalysisElementUpdated);
			_Analysis.ElementValueChanged += new ElementValueChangedEventHandler(_Analysis_ElementValueChanged);
		}

		void RemoveAnalysisEventHandlers()
		{
			if (_Analysis == null) return;

			// Removal works with new delegates because delegates over the same method and target
			// compare equal.
			_Analysis.ElementUpdated -= new ElementUpdatedEventHandler(_AnalysisElementUpdated);
			_Analysis.ElementValueChanged -= new ElementValueChangedEventHandler(_Analysis_ElementValueChanged);

		}

		#endregion 
		
		#endregion Private Part
		
		#region Inherited methods

		~CVAlert()
		{
			_ = _LinkElement;
		}
		#endregion 

		#region Helper methods

		/// <summary>
		/// Gets the main link element
		/// </summary>
		private void GetLinkElement()
		{
			// Searches assumptions, then indicators, then attributes for _LinkID, and the first
			// match wins. If nothing matches, reading ComponentType on null throws and the catch
			// absorbs it, leaving the link null.
			try
			{
				ICVAnalysisComponent c = null;

				if (this.Analysis != null)
				{
					c = this.Analysis.FindComponent(_LinkID,ecv_ComponentType.Assumption);

					if (c == null) c = this.Analysis.FindComponent(_LinkID,ecv_ComponentType.Indicator);
					if (c == null) c = this.Analysis.FindComponent(_LinkID,ecv_ComponentType.Attribute);

					PLinkElement = (ICVElement)c;
				}
			}
			catch (Exception)
			{
			}
		}

		private void _AnalysisElementUpdated(ICVElement Element, ICVScenario Scenario)
		{
			// While alerts are suspended, updates are ignored; otherwise only this alert's own
			// linked element forces a re-evaluation.
			if(Analysis.AlertsSuspended)
				return;
			if (Element == this.LinkElement) Update(Scenario,true);
		}

		private void _Analysis_ElementValueChanged(ICVElement Element, ICVScenario Scenario)
		{
			bool suspended = Analysis.AlertsSuspended;
			// Value changes matter only for assumptions; other element kinds are ignored here.
			if (Element.ComponentType != ecv_ComponentType.Assumption)
				return;

			if (!suspended)	//we dont want to get these events once its suspended.
			{
				if (Element == this.LinkElement) Update(Scenario, true);
			}
		}
		
		public void Update(ICVScenario Scenario, bool ForceUpdate)
		{
			// A forced update also switches the alert on; an alert that is off and not forced
			// reports nothing.
			if (ForceUpdate || _AlertOn == true)
			{
				_AlertOn = true;

				// did the alert trip or not?  AlertState tells us.
				bool AlertState;
				AlertState = AlertActive(Scenario);

                // A scenario that no longer trips has its media-run flag reset, so GetMediaFileRan
                // reports false until it is set again.
                if (!AlertState) _mediaRanStatus[Scenario.Name] = false;

				// send the information over to CVAlertReport so it can do whatever if needs to with it
				this.Analysis.Alerts.Reporter.AddAlert(this,Scenario,AlertState);
			}
		}

		private bool AlertActive(ICVScenario Scenario)
		{
			bool alertState = false;

			// Dispatches on the linked element's kind; any other kind never trips.
			switch(LinkType)
			{
				case ecv_ComponentType.Assumption:
					alertState = AssumptionAlertActive(Scenario);
					break;
				case ecv_ComponentType.Indicator:
					alertState = IndicatorAlertActive(Scenario);
					break;
				case ecv_ComponentType.Attribute:
					alertState = AttributeAlertActive(Scenario);
					break;
				default:
					break;
			}

			return alertState;
		}

		/// <summary>
		/// Only attribute links are checked, and an empty list gives false. The field index comes
		/// from the first row and is reused for all rows, so every row is expected to share that
		/// schema.
		/// </summary>
		private bool AlertActive(ArrayList records)
		{
			if (LinkType != ecv_ComponentType.Attribute) return false;
			if (records.Count == 0) return false;

			ICVAttribute a = (ICVAttribute)LinkElement;

			// validate field name
			// need an extra rowbuffer just to get fields from
			IRow r = null;
			int fieldIndex = 0;
			IField field = null;
			r = (IRow)records[0];
			fieldIndex = r.Fields.FindField(a.FieldName);
			// If the field is not found, the records cannot be judged and nothing trips.
			if (fieldIndex == -1) return false; // failed to find field
			field = r.Fields.get_Field(fieldIndex);

			try
			{
				ecv_RangeType rangeType = Range.Type;

				if(rangeType == ecv_RangeType.Continuous)
				{
					ICVContinuousRange c_range = (ICVContinuousRange)Range;

					// loop thru the ICVAnalysisRows/rows in these records
					// get their fields
					// get their values
					foreach(IRow row in records)
					{
						r = row; // for exception-catching settings
						// InRange XOR !_AlertInRange is true when the row meets the alert
						// condition. Example: with _AlertInRange true, a value in range gives true
						// ^ false = true; with it false, the same value gives true ^ true = false.
						// The first row that fails ends the check, so all rows must meet it.
						if (!(c_range.InRange(Convert.ToDouble(row.get_Value(fieldIndex))) ^ (!_AlertInRange))) 
							// test the rowbuffer fields
							return false; // return at the first conflict
					}
				}
				else // discrete
				{
					ICVDiscreteRange d_range = (ICVDiscreteRange)Range;
					
					foreach(IRow row in records)
					{
					r = row; // for exception-catching settings
					// Numeric and OID fields compare as double, or as bool when the attribute is
					// boolean; string and date fields compare by their text. Any other field type
					// skips the test and counts as passing.
					switch(field.Type)
					{
						case esriFieldType.esriFieldTypeSmallInteger:
						case esriFieldType.esriFieldTypeInteger:
						case esriFieldType.esriFieldTypeSingle:
						case esriFieldType.esriFieldTypeDouble:
						case esriFieldType.esriFieldTypeOID:
							if (a.IsBoolean) 
							{
								// The discrete branch reads the value from r, which holds the
								// current record, so each record is tested against the
								// choice range.
								if (!(d_range.InRange(new CVValue(Convert.ToBoolean(r.get_Value(fieldIndex)))) ^ (!_AlertInRange))) 
									return false;
							}
							else 
							{
								if (!(d_range.InRange(new CVValue(Convert.ToDouble(r.get_Value(fieldIndex)))) ^ (!_AlertInRange)))
									return false;
							}
							break;
						case esriFieldType.esriFieldTypeString:
						case esriFieldType.esriFieldTypeDate:
							if (!(d_range.InRange(new CVValue(r.get_Value(fieldIndex).ToString())) ^ (!_AlertInRange))) return false;
							break;
					}
					}
				}
			}
			catch (Exception)
			{
				// Any conversion or cast failure counts as not tripped instead of propagating.
				return false;
			}

			return true;
		}

		private bool AssumptionAlertActive(ICVScenario Scenario)
		{
			// A continuous range compares the value as a number; any other range type is cast to a
			// discrete range and compares the whole value.
			ICVAssumption assumption = (ICVAssumption)LinkElement;
			ecv_RangeType rangeType = Range.Type;

			if(rangeType == ecv_RangeType.Continuous)
			{
				ICVContinuousRange range = (ICVContinuousRange)Range;
				double value = assumption.GetValue(Scenario).AsNumber();
				return range.InRange(value) ^ (!_AlertInRange);
			}

			// discrete
			{
				ICVDiscreteRange range = (ICVDiscreteRange)Range;
				ICVValue value = assumption.GetValue(Scenario);
				return range.InRange(value) ^ (!_AlertInRange);
			}
		}

		private bool IndicatorAlertActive(ICVScenario Scenario)
		{
			// Indicators support only continuous ranges; a discrete range raises a critical
			// AnalysisException.
			ICVIndicator indicator = (ICVIndicator)LinkElement;
			ecv_RangeType rangeType = Range.Type;

			if(rangeType == ecv_RangeType.Continuous)
			{
				ICVContinuousRange range = (ICVContinuousRange)Range;
				double value = indicator.GetValue(Scenario).AsNumber();
				return range.InRange(value) ^ (!_AlertInRange);
			}
			else
				throw new AnalysisException("?Discrete range not allowed for Indicators", ecv_ErrorLevel.Critical);
		}

		private bool AttributeAlertActive(ICVScenario Scenario)
		{
			return HasAlertedRecords(Scenario);
		}

		private bool HasAlertedRecords(ICVScenario Scenario)
		{
			// Builds the alert query, adding the scenario definition for a dynamic layer, and runs
			// it on the scenario's layer; an invalid layer gives false without querying.
			if (this.LinkType != ecv_ComponentType.Attribute) return false;

			ICVAttribute attribute = (ICVAttribute)this.LinkElement;
			ICVLayer layer = attribute.Layer;
			ICursor cursor = null;

			if(!layer.IsValid) return false;

			// check the definition query to see if we have an alert condition
			string queryString = null;
			if (layer.IsDynamic)
			{
				queryString = GetAlertQuery(Scenario);
			}
			else 
			{
				queryString = GetAlertQuery();
			}

			try 
			{
				cursor = ArcHelper.QueryDataset(layer.GetArcLayer(Scenario.Name),queryString,"",true);
				                                             
				if (cursor == null) return false;
				
				int recordsFound = 0;
				
				// The loop stops after the first row: the check only needs to know that one
				// matching row exists.
				while (null != cursor.NextRow())
				{
					recordsFound ++;
					break;
				}

				return recordsFound > 0;
			} 
			catch (Exception ex)
			{
				// Any failure to query or read the cursor becomes a critical AnalysisException
				// that names the attribute and the layer.
				throw new AnalysisException("Could not get/access cursor for: " + attribute.ToString() +
					" in: " + layer.Name , ex, ecv_ErrorLevel.Critical);
			}
			finally
			{
				// The COM cursor is released right away, on success or on failure, instead of
				// waiting for the garbage collector.
				if (cursor != null) Marshal.ReleaseComObject(cursor);
			}
		}
		//Count alerted records
		private int CountRecords(ICVScenario Scenario,bool bQuery)
		{
			// if we're not an attribute, return 1
			if (LinkType != ecv_ComponentType.Attribute)
				return 1;

			// With bQuery only the rows that match the alert query are counted; without it every
			// row of the scenario's layer is counted. An invalid layer counts 0.
			ICVAttribute attribute = (ICVAttribute)LinkElement;
			ICVLayer layer = attribute.Layer;

			if (!layer.IsValid)
				return 0;

			ICursor cursor = null;
			
			try 
			{
				if (bQuery)
				{
					// check the definition query to see if we have an alert condition
					string queryString = null;
					// A dynamic layer adds the scenario definition, as HasAlertedRecords does.
					queryString = layer.IsDynamic ? GetAlertQuery(Scenario) : GetAlertQuery();

					cursor = ArcHelper.QueryDataset(layer.GetArcLayer(Scenario.Name),queryString, "", true);
				}
				else
					cursor = ArcHelper.QueryDataset(layer.GetArcLayer(Scenario.Name),true);

				if (cursor == null) return 0;
				
				int recordsFound = 0;

				while (null != cursor.NextRow())
					recordsFound ++;

				return recordsFound;
			} 
			catch (ApplicationException ex)
			{
				// Only an ApplicationException is wrapped; other exceptions pass through
				// unchanged.
				throw new AnalysisException("Could not get/access cursor for: " + attribute.ToString() +
					" in: " + layer.Name , ex, ecv_ErrorLevel.Critical);
			}
			finally
			{
				if (cursor != null) Marshal.ReleaseComObject(cursor);
			}
		}

		public string GetAlertQuery()
		{
			// Without a scenario, no scenario definition is prefixed.
			return GetAlertQuery(null);
		}
		public string GetAlertQuery(ICVScenario Scenario)
		{
			// Builds a where clause for the linked attribute field; links that are not attributes
			// get an empty string.
			if (LinkType != ecv_ComponentType.Attribute)
				return "";

			ICVAttribute a = (ICVAttribute)LinkElement;
			string attributeName = null;
			string query = null;
			// Field names that contain a space are bracketed, so Land Use becomes [Land Use].
			if (a.FieldName.IndexOf(" ") >= 0) 
				attributeName = "[" + a.FieldName + "]";
			else attributeName = a.FieldName;

			ecv_RangeType rangeType = Range.Type;

			if(rangeType == ecv_RangeType.Continuous)
			{
				ICVContinuousRange c_range = (ICVContinuousRange)Range;

				string MaximumClause = "";
				// Inside the range, the maximum bound becomes <= (or < when the maximum is
				// exclusive). Outside the range it flips to > for an inclusive maximum and >= for
				// an exclusive one.
				if(c_range.MaxActive)
				{
					if(_AlertInRange)
					{
						MaximumClause = attributeName + " <";
						if(c_range.MaxInRange)
							MaximumClause += "=";
					}
					else
					{
						MaximumClause = attributeName + " >";
						if(!c_range.MaxInRange)
							MaximumClause += "=";
					}
					// The invariant culture writes the decimal point as "." on any locale, so 2.5
					// never becomes "2,5".
					MaximumClause += " " + c_range.Maximum.ToString(System.Globalization.CultureInfo.InvariantCulture);
				}
				string MinimumClause = "";
				if(c_range.MinActive)
				{
					if(_AlertInRange)
					{
						MinimumClause = attributeName + " >";
						if(c_range.MinInRange)
							MinimumClause += "=";
					}
					else
					{
						MinimumClause = attributeName + " <";
						if(!c_range.MinInRange)
							MinimumClause += "=";
					}
					MinimumClause += " " + c_range.Minimum.ToString(System.Globalization.CultureInfo.InvariantCulture);
				}

				// Example: minimum 5 inclusive and maximum 10 exclusive give "F >= 5 AND F < 10"
				// inside the range and "F < 5 OR F >= 10" outside it. With no active bound the
				// query stays null.
				if(c_range.MaxActive & c_range.MinActive)
				{
					if(_AlertInRange)
						query = MinimumClause + " AND " + MaximumClause;
					else
						query = MinimumClause + " OR " + MaximumClause;
				}
				else if(c_range.MaxActive)
					query = MaximumClause;
				else if(c_range.MinActive)
					query = MinimumClause;
			}
			else // discrete
			{
				// Discrete ranges compare against the range's Default value only.
				ICVDiscreteRange d_range = (ICVDiscreteRange)Range;
				
				// there will only be one, it will be the specified alert value
				rangeType = d_range.Type;

				switch(rangeType)
				{
					case ecv_RangeType.ChoiceNumber:
						query = (d_range.Default).AsString();
						break;
					case ecv_RangeType.ChoiceString:
						// Strings are single-quoted with embedded quotes doubled: it's becomes
						// 'it''s'. Numbers go in unquoted, and booleans go in through their
						// AsNumber form.
						query = "'" + ((d_range.Default).AsString() ?? "").Replace("'", "''") + "'";
						break;
					case ecv_RangeType.ChoiceBoolean:
						query = (d_range.Default).AsNumber().ToString();
						break;
				}
				
				if (_AlertInRange)
					query = attributeName + " = " + query;
				else query = attributeName + " <> " + query;
			}
			
			// The alert clause is wrapped in parentheses so that an OR clause stays grouped under
			// the scenario's AND, as in "DEF AND (F < 5 OR F >= 10)".
			if (Scenario != null) 
				// add in a scenario definition query if it exists in this attribute
				query = AnalysisWorkspace.GetScenarioDefinition(Scenario.Name) + " AND (" + query + ")";

			return query;
		}
		#endregion
		public System.Drawing.Color Color
		{
			get
			{
				// Round-trips the stored ARGB integer; setting the colour goes through ChartColor,
				// which marks the analysis dirty.
				return System.Drawing.Color.FromArgb(ChartColor);
			}
			set
			{
				ChartColor = value.ToArgb();
			}
		}

		public CVDependencyList Dependents
		{
			get
			{
				// Always a new, empty list.
				return new CVDependencyList();
			}
		}

		public CVDependencyList Precedents
		{
			get 
			{
				CVDependencyList dl = new CVDependencyList();
				// The only precedent is the linked element; reading LinkElement may resolve it
				// first.
				dl.AddComponent(LinkElement ,null);
				return dl;
			}
		}

		public string ConditionString
		{
			get
			{
				string str = null;
				// Reads _LinkElement directly, so the link must already be resolved, for example
				// by reading LinkElement or LinkType.
				if(_LinkElement.ComponentType == ecv_ComponentType.Assumption)
				{
					str = "Assumption:" + _LinkElement.Name;
				}
				else if(_LinkElement.ComponentType == ecv_ComponentType.Attribute)
				{
					str = "Attribute:" + ((ICVAttribute)_LinkElement).Layer.Name + ":" + _LinkElement.Name;
				}
				else if(_LinkElement.ComponentType == ecv_ComponentType.Indicator)
				{
					str = "Indicator:" + _LinkElement.Name;
				}
				
				string equalsText = _AlertInRange ? " equals " : " does not equal ";
				string orText = _AlertInRange ? " or " : " nor ";
				// For booleans, only the first choice is shown as Yes or No; an empty choice list
				// shows No.
				if(_Range.Type == ecv_RangeType.ChoiceBoolean)
				{
					ICVDiscreteRange r = (ICVDiscreteRange)_Range;
					if(r.Choices.Count > 0)
					{
						if(Convert.ToBoolean(r.Choices[0]) == true)
							str += equalsText + "Yes";
						else
							str += equalsText + "No";
					}
					else
						str += equalsText + "No";
				}
				else if(_Range.Type == ecv_RangeType.ChoiceNumber || _Range.Type == ecv_RangeType.ChoiceString)
				{
					ICVDiscreteRange r = (ICVDiscreteRange)_Range;
					bool isFirst = true;
					string quoteMark = null;
					if(_Range.Type == ecv_RangeType.ChoiceNumber)
						quoteMark = "";
					else
						quoteMark = "'";
					// The first choice follows " equals " and the rest follow " or " (or " does
					// not equal " and " nor "). Two string choices A and B inside the range give "
					// equals 'A' or 'B'".
					foreach(object o in r.Choices)
					{
						if(isFirst)
						{
							str += equalsText + quoteMark + o.ToString() + quoteMark;
							isFirst = false;
						}
						else
							str += orText + quoteMark + o.ToString() + quoteMark;
					}
				}
				else if(_Range.Type == ecv_RangeType.Continuous)
				{
					ICVContinuousRange r = (ICVContinuousRange)_Range;
					string conjunction = null;
					// A single-point range (both bounds active and inclusive, with equal values)
					// is shown as = or <> that value.
					if(r.MinActive && r.MaxActive && r.MinInRange && r.MaxInRange && r.Minimum == r.Maximum)
					{
						if(_AlertInRange)
							str += " = " + r.Minimum.ToString();
						else
							str += " <> " + r.Minimum.ToString();
					}
					else if(_AlertInRange)
					{
						if(r.MinActive)
						{
							if(r.MinInRange)
								str += " >= " + r.Minimum.ToString();
							else
								str += " > " + r.Minimum.ToString();
							// The conjunction ends in a space and each operator text starts with
							// one, so minimum 5 exclusive and maximum 10 inclusive give " > 5 and
							// <= 10".
							conjunction = " and ";
						}
						else
							conjunction = "";
						if(r.MaxActive)
						{
							if(r.MaxInRange)
								str += conjunction + " <= " + r.Maximum.ToString();
							else
								str += conjunction + " < " + r.Maximum.ToString();
						}
					}
					else
					{
						if(r.MinActive)
						{
							// The out-of-range text inverts each bound. Example: min 5 inclusive
							// and max 10 exclusive gives " < 5 or  >= 10".
							if(r.MinInRange)
								str += " < " + r.Minimum.ToString();
							else
								str += " <= " + r.Minimum.ToString();
							conjunction = " or ";
						}
						else
							conjunction = "";
						if(r.MaxActive)
						{
							if(r.MaxInRange)
								str += conjunction + " > " + r.Maximum.ToString();
							else
								str += conjunction + " >= " + r.Maximum.ToString();
						}
					}
				}

				return str;
			}
		}

		public ecv_ComponentType ComponentType
		{
			get
			{
				// Always Alert, whatever the linked element is.
				return ecv_ComponentType.Alert;
			}
		}
		public string FullName
		{
			get
			{
				// The name is prefixed with "Alert:", so an alert named Flood gives "Alert:Flood".
				return "Alert:" + this.Name;
			}
		}
	}

}
