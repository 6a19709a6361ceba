/*
 * Keeps the rows that map a land-use designation, an optional building use and an optional
 * dwelling-unit range to a Hazus occupancy code and earthquake, flood and foundation types, plus
 * per-code cost multipliers. The lookup collection has two searches: an exact-key search used to
 * merge duplicates, compare, apply and reset codes, and a pattern search (regex designation, empty
 * use as a wildcard, inclusive DU range) that resolves the code for a parcel, taking the first hit
 * in list order. Both collections write each item as a nested Hashtable under an indexed key in a
 * settings dictionary and read them back through Add, so duplicates merge on load. Missing DU
 * bounds are held as int.MinValue and int.MaxValue.
 */
using System;
using System.Collections;
using System.Windows.Forms;


namespace RenmeLix.HazusRiskAssessment
{
	/// <summary>
	/// a collection of lookups from land use designations to the designated Hazus code
	/// </summary>
	public class S360_UDFLookupCollection : CollectionBase
	{
		public S360_UDFLookupCollection()
		{}

        public S360_UDFLookupCollection(ICollection luCollection)
        {
            // AddRange skips the duplicate merge that Add does, so this constructor can hold two
            // rows with the same key.
            InnerList.AddRange(luCollection);
        }


		public S360_UDFLookup this[int key]
		{
            get { return (S360_UDFLookup)InnerList[key];}
		}

		public int IndexOf(S360_UDFLookup item)
		{
            return InnerList.IndexOf(item);
		}

		// updates the existing item if already present
		public int Add(string s360LUDesignation, string s360BldgUse, int s360DUMin, int s360DUMax, string hazusOccupancyCode)
		{
			// "existing" is the entry with the same designation, building use and DU bounds. Its
			// code is overwritten and no new row is added.
			S360_UDFLookup existingItem = GetLookupItem(s360LUDesignation, s360BldgUse, s360DUMin, s360DUMax);

			if(existingItem == null)
			    return InnerList.Add(new S360_UDFLookup(s360LUDesignation, s360BldgUse, s360DUMin, s360DUMax, hazusOccupancyCode));
			else
			{
				existingItem.HazusOccupancyCode = hazusOccupancyCode;

				// The returned index is the existing row's position, so callers get the same value
				// whether the row was new or merged.
				return InnerList.IndexOf(existingItem);
			}
		}

		// updates the existing item if already present
		public int Add(S360_UDFLookup boUDFLookup)
		{
            // Same duplicate check as above. On a hit, only the four Hazus fields
            // are copied, and the incoming object is not stored.
            S360_UDFLookup existingItem = GetLookupItem(boUDFLookup.S360LandUseDesignation, boUDFLookup.S360BuildingUse, boUDFLookup.S360DUMinimum, boUDFLookup.S360DUMaximum);

            if (existingItem == null)
                return InnerList.Add(boUDFLookup);
            else
            {
                existingItem.ApplyHazusSettings(boUDFLookup);

                // Because the existing row is kept, a caller still holding boUDFLookup holds an
                // object that is not in the collection.
                return InnerList.IndexOf(existingItem);
            }
		}

		public void Sort()
		{
			// Sort order matters for resolving codes: the pattern lookup returns the first
			// matching row, so sorting changes which row wins when several match.
			IComparer cj = new S360_UDFLookupComparer(S360_UDFLookupComparer.ComparisonType.LandUseDesig);
			InnerList.Sort(cj);
		}

		public void SortByCompleteStatus()
		{
			// Rows missing any of the four Hazus values sort first, since false compares below
			// true, then by designation.
			IComparer cj = new S360_UDFLookupComparer(S360_UDFLookupComparer.ComparisonType.IsSet);
			InnerList.Sort(cj);
		}

		public void SortByMinDU()
		{
			// Rows are ordered by DU minimum, so rows without a minimum (int.MinValue) come first;
			// ties go by designation.
			IComparer cj = new S360_UDFLookupComparer(S360_UDFLookupComparer.ComparisonType.MinimumDU);
			InnerList.Sort(cj);
		}

		/// <summary>
		/// Map from 360 land us designation to hazus code
		/// </summary>
        public S360_UDFLookup GetLookupItem(string s360Code, string s360BldgUse, int s360DUMin, int s360DUMax)
        {
            S360_UDFLookup item = null;

            foreach (S360_UDFLookup lookupItem in InnerList)
            {
                // Exact-key lookup: the designation is compared as it is, not as the pattern the
                // row lookup below uses, so an entry "R" is not found for "R-1".
                if (lookupItem.S360LandUseDesignation == s360Code)
                {
                    // The building use is compared ignoring case; an empty use is only the same
                    // as another empty one.
                    if (string.Compare(s360BldgUse ?? "", lookupItem.S360BuildingUse ?? "", true) == 0)
                    {
                        // Both DU bounds must be the same, so an entry without bounds is not
                        // found for a bounded one.
                        if (lookupItem.S360DUMinimum == s360DUMin && lookupItem.S360DUMaximum == s360DUMax)
                        {
                            // Stopping at the first hit assumes keys are unique, which Add keeps
                            // but the ICollection constructor does not.
                            item = lookupItem;
                            break;
                        }
                    }
                }
            }

            return item;
        }

		// return lookup if building use and units in range
		public S360_UDFLookup GetLookupItem(string landUseCode, string bldgUse, double numDU)
		{
			S360_UDFLookup foundLookup = null;

			foreach (S360_UDFLookup lookupItem in InnerList)
			{
                // The designation is used as a regex, and Match is not anchored, so a row "R"
                // matches "R-1" and "AR" too. A designation that is not a valid pattern throws
                // when the Regex is built.
                System.Text.RegularExpressions.Regex rx = new System.Text.RegularExpressions.Regex(lookupItem.S360LandUseDesignation);
                if (rx.Match(landUseCode).Success)
                {
                    // An empty building use on either side matches any use, so a row with no use
                    // catches every use of its designation unless an earlier row matched first.
                    if (string.IsNullOrEmpty(bldgUse) || string.IsNullOrEmpty(lookupItem.S360BuildingUse) || string.Compare(bldgUse, lookupItem.S360BuildingUse, true) == 0)
                    {
                        // The range is inclusive and only used when both bounds are set: a row
                        // 2..4 matches numDU 4.0 but not 4.5, while a row with min 5 and no max
                        // skips the DU test and matches any numDU.
                        if (!lookupItem.UsesDUValues || (lookupItem.S360DUMinimum <= numDU && lookupItem.S360DUMaximum >= numDU))
                        {
                            foundLookup = lookupItem;
                            break;
                        }
                    }
                }
			}

			return foundLookup;
		}

		/// <summary>
		/// Map from 360 land use designation to hazus code + building use
		/// </summary>
		public S360_UDFLookupCollection GetLookupItems(string landUseCode, string bldgUse)
		{
			S360_UDFLookupCollection newList = new S360_UDFLookupCollection();

			foreach (S360_UDFLookup lookupItem in InnerList)
			{
                // Unlike the row lookup GetLookupItem(code, use, numDU), this compares designation
                // and building use as plain case-insensitive strings. There is no regex, no
                // wildcard for an empty use, and no DU filtering.
                if (string.Compare(lookupItem.S360LandUseDesignation, landUseCode, true) == 0 &&
                    string.Compare(bldgUse, lookupItem.S360BuildingUse, true) == 0)
					newList.Add(lookupItem);
			}

			return newList;
		}


		public string GetHazusLandUseCode(string s360Code, string bldgUse, double numDU)
		{
			S360_UDFLookup lookup = GetLookupItem(s360Code, bldgUse, numDU);

			if(lookup != null)
                return lookup.HazusOccupancyCode;

		    // No matching row gives an empty string, not null.
		    return "";
		}
        
        public bool Contains360Code(string s360Code, string s360BldgUse, int numDU)
        {
            // The count is widened to double to reach the pattern lookup, so this tests the same
            // rules as GetHazusLandUseCode, not exact keys.
            bool result = (GetLookupItem(s360Code, s360BldgUse, (double)numDU) != null);

            return result;
        }

		// make a copy of a collection
		public S360_UDFLookupCollection Clone()
		{
			S360_UDFLookupCollection newCollection = new S360_UDFLookupCollection();

            // Each row is cloned, so edits to the copy do not reach this collection's rows.
            foreach (S360_UDFLookup lookupItem in this)
                newCollection.Add(lookupItem.Clone());

			return newCollection;
		}

		// compare collections for equality
		public bool Equals(S360_UDFLookupCollection compareCollection)
		{
			// Equal counts plus a twin for every row here makes the check two-way as long as
			// neither side holds duplicate keys.
			if(this.Count != compareCollection.Count)
				return false;

			bool result = true;

			foreach(S360_UDFLookup luItem in this)
			{
				// The lookup is by exact key, so it finds the twin of the item if there is one.
				S360_UDFLookup compareItem = compareCollection.GetLookupItem(luItem.S360LandUseDesignation, luItem.S360BuildingUse, luItem.S360DUMinimum, luItem.S360DUMaximum);

				// The key search ignores case of building use, but Equals compares it exactly, so
				// rows differing only in that case make the collections unequal.
				if(compareItem == null || !compareItem.Equals(luItem))
				{
					result = false;
					break;
				}
			}

			return result;
		}

		public void ApplyCodeChanges(S360_UDFLookupCollection list)
		{
			foreach(S360_UDFLookup item in list)
			{
				S360_UDFLookup myItem = GetLookupItem(item.S360LandUseDesignation, item.S360BuildingUse, item.S360DUMinimum, item.S360DUMaximum);

				// New keys are added as clones so this collection never shares a row object with
				// list.
				if(myItem == null)
					Add(item.Clone());
				else
					myItem.ApplyHazusSettings(item);
			}
		}

		public void ResetCodes(S360_UDFLookupCollection sourceList)
		{
			foreach(S360_UDFLookup item in this)
			{
				S360_UDFLookup oldItem = sourceList.GetLookupItem(item.S360LandUseDesignation, item.S360BuildingUse, item.S360DUMinimum, item.S360DUMaximum);

				if(oldItem != null)
					item.ApplyHazusSettings(oldItem);
				else
				{
					// With no row of the same key in sourceList, all four Hazus values are
					// cleared, which makes IsSet false for the row.
					item.HazusEqBuildingType = "";
					item.HazusFlBuildingType = "";
					item.HazusFoundationType = "";
					item.HazusOccupancyCode = "";
				}
			}

		}
		#region ISupportsSettings Members

		public void Load(IDictionary settings)
		{
			foreach (DictionaryEntry lookupItemSetting in settings)
			{
                // Each value must be a Hashtable, as Save writes; any other type throws
                // InvalidCastException. Rows arrive in the dictionary's enumeration order, not by
                // the index in the key.
                IDictionary itemSettings = (Hashtable)lookupItemSetting.Value;
				S360_UDFLookup lookupItem = new S360_UDFLookup();
				lookupItem.Load(itemSettings);

				// Going through Add merges rows with the same key, so the loaded count can be
				// lower than the number of entries.
				Add(lookupItem);
			}
		}

		public void Save(IDictionary settings)
		{
			try
			{
				IDictionary lookupItemSettings = null;
				int n = 0;

				foreach (S360_UDFLookup lookupItem in this)
				{
					lookupItemSettings = new Hashtable();
					lookupItem.Save(lookupItemSettings);

					// Keys run UDFLookup_0, UDFLookup_1 and so on; Add throws if settings already
					// holds one, and that error is wrapped below.
					settings.Add("UDFLookup_" + n.ToString(), lookupItemSettings);
					++n;
				}
			}
			catch (Exception ex)
			{
				throw new Exception("BuildoutUDFLookup Collection Save Error", ex);
			}
		}

		#endregion
	}

	/// <summary>
	/// return land use designation and building use strings plus hazus code
	/// </summary>
	public class S360_UDFLookup
	{
		private string _s360BldOutLUDesig;
		private string _s360BldOutBldgUse;
		private int _s360BldOutDUMin;
		private int _s360BldOutDUMax;
		private string _hazusOccupCode;

		private string _hazusEqBldgType;
		private string _hazusFlBldgType;
		private string _hazusFoundationType;

		/// <summary>
		/// Set once in the five-argument constructor from the bounds given there; setters and Load
		/// do not change it.
		/// </summary>
		private bool _duIsSet;

		public S360_UDFLookup()
			: this("", "", "")
		{ }

		public S360_UDFLookup(string s360LUDesignation, string s360BldgUse, int s360DUMin, int s360DUMax, string hazusOccupancyCode)
		{
			_s360BldOutLUDesig = s360LUDesignation;
			_s360BldOutBldgUse = s360BldgUse;
			_s360BldOutDUMin = s360DUMin;
			_s360BldOutDUMax = s360DUMax;
			_hazusOccupCode = hazusOccupancyCode;

            // True when either bound differs from its sentinel, so a row with only a minimum
            // counts here while UsesDUValues stays false.
            _duIsSet = (s360DUMax != int.MaxValue || s360DUMin != int.MinValue);
		}

		/// <summary>
		/// Leaves both DU bounds at their sentinels, so the row has no DU range.
		/// </summary>
		public S360_UDFLookup(string s360LUDesignation, string s360BldgUse, string hazusOccupancyCode)
            : this(s360LUDesignation, s360BldgUse, int.MinValue, int.MaxValue, hazusOccupancyCode)
		{ }

		public string S360LandUseDesignation
		{
            get { return _s360BldOutLUDesig; }
            set { _s360BldOutLUDesig = value; }
		}
		public string S360BuildingUse
		{
            get { return _s360BldOutBldgUse; }
            set { _s360BldOutBldgUse = value; }
		}
		public int S360DUMinimum
		{
            get { return _s360BldOutDUMin; }
            set { _s360BldOutDUMin = value; }
		}
		public int S360DUMaximum
		{
            get { return _s360BldOutDUMax; }
            set { _s360BldOutDUMax = value; }
		}

		/// <summary>
		/// An empty string stands for no minimum and maps to int.MinValue; a non-numeric string
		/// makes Convert.ToInt32 throw FormatException.
		/// </summary>
		public string S360DUMinimumStr
		{
            set
            {
                if (string.IsNullOrEmpty(value))
                {
                    this._s360BldOutDUMin = Int32.MinValue;
                }
                else
                {
                    this._s360BldOutDUMin = Convert.ToInt32(value);
                }
            }
            get 
            {
                if (_s360BldOutDUMin == Int32.MinValue)
                {
                    return "";   
                }
                else
                {
                    return _s360BldOutDUMin.ToString();
                }
            }
		}

		/// <summary>
		/// An empty string stands for no maximum and maps to int.MaxValue; the getter turns that
		/// sentinel back into "".
		/// </summary>
		public string S360DUMaximumStr
		{
            set
            {
                if (string.IsNullOrEmpty(value))
                {
                    this._s360BldOutDUMax = Int32.MaxValue;
                }
                else
                {
                    this._s360BldOutDUMax = Convert.ToInt32(value);
                }
            }
            get
            {
                if (_s360BldOutDUMax == Int32.MaxValue)
                {
                    return "";
                }
                else
                {
                    return _s360BldOutDUMax.ToString();
                }
            }
		}

		public string HazusOccupancyCode
		{
            get { return _hazusOccupCode; }
            set { _hazusOccupCode = value; }
		}

		public string HazusEqBuildingType
		{
			get { return _hazusEqBldgType; }
			set { _hazusEqBldgType = value; }
		}
		public string HazusFlBuildingType
		{
			get { return _hazusFlBldgType; }
			set { _hazusFlBldgType = value; }
		}
		public string HazusFoundationType
		{
			get { return _hazusFoundationType; }
			set { _hazusFoundationType = value; }
		}

		/// <summary>
		/// Both bounds must be set; a row with only one bound does not filter on DU in the pattern
		/// lookup.
		/// </summary>
		public bool UsesDUValues
		{
			get { return (_s360BldOutDUMax != Int32.MaxValue && _s360BldOutDUMin != Int32.MinValue); }
		}

		/// <summary>
		/// A row is complete only when all four Hazus values are non-empty; SortByCompleteStatus
		/// orders on this.
		/// </summary>
		public bool IsSet
		{
			get
			{
				bool result = true;

				if (string.IsNullOrEmpty(_hazusOccupCode))
					result = false;
				else if (string.IsNullOrEmpty(_hazusEqBldgType))
					result = false;
				else if (string.IsNullOrEmpty(_hazusFlBldgType))
					result = false;
				else if (string.IsNullOrEmpty(_hazusFoundationType))
					result = false;

				return result;
			}
		}

		/// <summary>
		/// Copies only the four Hazus values, leaving the key (designation, use and DU bounds) as
		/// it is.
		/// </summary>
		public void ApplyHazusSettings(S360_UDFLookup templateLookup)
		{
			HazusOccupancyCode = templateLookup.HazusOccupancyCode;
			HazusEqBuildingType = templateLookup.HazusEqBuildingType;
			HazusFlBuildingType = templateLookup.HazusFlBuildingType;
			HazusFoundationType = templateLookup.HazusFoundationType;
		}

		// make a copy of a lookup
		public S360_UDFLookup Clone()
		{
			// Passing the bounds through the constructor recomputes _duIsSet for the copy from the
			// current bounds.
			S360_UDFLookup newLookup = new S360_UDFLookup(S360LandUseDesignation, S360BuildingUse, S360DUMinimum, S360DUMaximum, HazusOccupancyCode);
			newLookup.ApplyHazusSettings(this);

			return newLookup;
		}

		public int CompareTo(S360_UDFLookup obj, S360_UDFLookupComparer.ComparisonType compareType)
		{
			int result;

			// String CompareTo throws NullReferenceException if this designation is null; all
			// three modes fall back to designation for ties.
			if (compareType == S360_UDFLookupComparer.ComparisonType.LandUseDesig)
				result= this.S360LandUseDesignation.CompareTo(obj.S360LandUseDesignation);
			else
			if(compareType == S360_UDFLookupComparer.ComparisonType.IsSet)
			{
				if(this.IsSet == obj.IsSet)
					result = this.S360LandUseDesignation.CompareTo(obj.S360LandUseDesignation);
				else
					result = this.IsSet.CompareTo(obj.IsSet);
			}
			else
			{
				if(this.S360DUMinimum == obj.S360DUMinimum)
					result = this.S360LandUseDesignation.CompareTo(obj.S360LandUseDesignation);
				else
					result = this.S360DUMinimum.CompareTo(obj.S360DUMinimum);		
			}

			return result;
		}

		/// <summary>
		/// Compares all eight values with ordinal string equality, so building use case matters
		/// here.
		/// </summary>
		public bool Equals(S360_UDFLookup obj)
		{
			if(this.HazusEqBuildingType == obj.HazusEqBuildingType &&
				this.HazusFlBuildingType == obj.HazusFlBuildingType &&
				this.HazusFoundationType == obj.HazusFoundationType &&
				this.HazusOccupancyCode == obj.HazusOccupancyCode &&
				this.S360BuildingUse == obj.S360BuildingUse &&
				this.S360DUMaximum == obj.S360DUMaximum &&
				this.S360DUMinimum == obj.S360DUMinimum &&
				this.S360LandUseDesignation == obj.S360LandUseDesignation)
				return true;
			else
				return false;
		}

		#region ISupportsSettings Members

		/// <summary>
		/// Keys absent from settings keep their current values, which for a new row are empty
		/// strings and both DU sentinels.
		/// </summary>
		public void Load(IDictionary settings)
		{
			if (settings["LUDesig"] != null)
				_s360BldOutLUDesig = Convert.ToString(settings["LUDesig"]);

			if (settings["BldgUse"] != null)
				_s360BldOutBldgUse = Convert.ToString(settings["BldgUse"]);

			if (settings["DUMin"] != null)
				_s360BldOutDUMin = Convert.ToInt32(settings["DUMin"]);
			if (settings["DUMax"] != null)
				_s360BldOutDUMax = Convert.ToInt32(settings["DUMax"]);

			if (settings["HzOccup"] != null)
				_hazusOccupCode = Convert.ToString(settings["HzOccup"]);

			if (settings["HzEqBldgType"] != null)
				_hazusEqBldgType = Convert.ToString(settings["HzEqBldgType"]);

			if (settings["HzFlBldgType"] != null)
				_hazusFlBldgType = Convert.ToString(settings["HzFlBldgType"]);

			if (settings["HzFndtnType"] != null)
				_hazusFoundationType = Convert.ToString(settings["HzFndtnType"]);
		}

		public void Save(IDictionary settings)
		{
			settings["LUDesig"] = _s360BldOutLUDesig;
			settings["BldgUse"] = _s360BldOutBldgUse;
			// Sentinels are saved as their numbers, so a row without bounds reloads as
			// int.MinValue and int.MaxValue and stays unbounded.
			settings["DUMin"] = _s360BldOutDUMin.ToString();
			settings["DUMax"] = _s360BldOutDUMax.ToString();
			settings["HzOccup"] = _hazusOccupCode;

			settings["HzEqBldgType"] = _hazusEqBldgType;
			settings["HzFlBldgType"] = _hazusFlBldgType;
			settings["HzFndtnType"] = _hazusFoundationType;
		}
        #endregion
    }

	/// <summary>
	/// Holds the sort mode passed to S360_UDFLookup.CompareTo; the mode can be changed between
	/// sorts through CompareType.
	/// </summary>
	public class S360_UDFLookupComparer : IComparer
	{
		public enum ComparisonType { LandUseDesig, IsSet, MinimumDU };
		private ComparisonType _compareType;

		public S360_UDFLookupComparer(ComparisonType compareType)
		{
			_compareType = compareType;
		}

		public ComparisonType CompareType
		{
			get { return _compareType; }
			set { _compareType = value; }
		}

		#region IComparer Members

		public int Compare(object x, object y)
		{
			S360_UDFLookup lookup1 = x as S360_UDFLookup;
			S360_UDFLookup lookup2 = y as S360_UDFLookup;

			// not lookups, so fall back to comparing their string forms
			if ((lookup1 == null) || (lookup2 == null))
				return x.ToString().CompareTo(y.ToString());

			return lookup1.CompareTo(lookup2, _compareType);
		}
        #endregion
    }

	/// <summary>
	/// base implementation that uses the Hazus code to determine if two items are the same
	/// </summary>
	public class BOMultiplerComparer : IComparer
	{
		#region IComparer Members

		public int Compare(object x, object y)
		{
			BOMultipler test1 = x as BOMultipler;
			BOMultipler test2 = y as BOMultipler;

			// not multipliers, so fall back to comparing their string forms
			if((test1 == null) ||(test2 == null))
				return x.ToString().CompareTo(y.ToString());

			// Sorts by Hazus code only; multipliers with the same code compare as equal.
			return test1.HazusOccupancyCode.CompareTo(test2.HazusOccupancyCode);
		}

		#endregion
	}

	public class BOMultiplerCollection : CollectionBase
	{
		public BOMultiplerCollection()
		{}

		/// <summary>
		/// One multiplier per Hazus code, matched ignoring case: a second Add for the same code
		/// overwrites the cost, content and square-foot values and keeps the first object and its
		/// code spelling.
		/// </summary>
		public int Add(BOMultipler multipler)
		{
			BOMultipler existingValue = GetMultipler(multipler.HazusOccupancyCode);

			int result;

			if(existingValue == null)
				result = InnerList.Add(multipler);
			else
			{
				result = InnerList.IndexOf(existingValue);
				existingValue.ApplyValues(multipler);
			}

			return result;
		}

		public BOMultipler GetMultipler(string hazusCode)
		{
			BOMultipler multipler = null;

			foreach(BOMultipler m in this)
			{
                if (string.Compare(m.HazusOccupancyCode, hazusCode, true) == 0)
				{
					multipler = m;
					break;
				}
			}

			return multipler;
		}

		public BOMultiplerCollection Clone()
		{
			BOMultiplerCollection newCollection = new BOMultiplerCollection();

			// Building new multipliers from the four values gives the copy its own objects; Add
			// cannot merge here because the source codes are already unique.
			foreach(BOMultipler item in this)
			     newCollection.Add(new BOMultipler(item.HazusOccupancyCode,
					item.MeansCost,
					item.ContentValuePercent,
                    item.SqFootagePerUnit));

			return newCollection;
		}

		public void Sort()
		{
			IComparer bc = new BOMultiplerComparer();
			InnerList.Sort(bc);
		}

		#region ISupportsSettings Members

		public void Load(IDictionary settings)
		{
			foreach (DictionaryEntry lookupItemSetting in settings)
			{
                // Each value must be a Hashtable as written by Save; the item goes through Add so
                // codes repeated in the settings merge.
                IDictionary itemSettings = (Hashtable)lookupItemSetting.Value;
				BOMultipler lookupItem = new BOMultipler();
				lookupItem.Load(itemSettings);

				Add(lookupItem);
			}
		}

		public void Save(IDictionary settings)
		{
			try
			{
				IDictionary lookupItemSettings = null;
				int n = 0;

				foreach (BOMultipler lookupItem in this)
				{
					lookupItemSettings = new Hashtable();
					lookupItem.Save(lookupItemSettings);

					settings.Add("BOMultipler_" + n.ToString(), lookupItemSettings);
					++n;
				}
			}
			catch (Exception ex)
			{
				throw new Exception("BuildoutUDFLookup Collection Save Error", ex);
			}
		}

		#endregion
	}

	public class BOMultipler
	{
		private string _hzCode;

		private double _meansCost;
		private double _contentValPct;
		private double _sqFtPerUnit;

		/// <summary>
		/// A square-foot value of -1 is the default when no estimate is given.
		/// </summary>
		public BOMultipler()
			: this("", 0.0, 0.0, -1)
		{ }

		public BOMultipler(string hazusOccupCode, double meansCost, double contentValPct)
			: this(hazusOccupCode, meansCost, contentValPct, -1)
		{}

		public BOMultipler(string hazusOccupCode, double meansCost, double contentValPct, double sqFtPerUnitEstimate)
		{
			_hzCode = hazusOccupCode;
			_meansCost = meansCost;
			_contentValPct = contentValPct;
			_sqFtPerUnit = sqFtPerUnitEstimate;
		}

		public string HazusOccupancyCode
		{
			get { return _hzCode; }
			set { _hzCode = value; }
		}

		public double MeansCost
		{
			get { return _meansCost; }
			set { _meansCost = value; }
		}

		public double ContentValuePercent
		{
			get { return _contentValPct; }
			set { _contentValPct = value; }
		}

		public double SqFootagePerUnit
		{
			get { return _sqFtPerUnit; }
			set { _sqFtPerUnit = value; }
		}

		public void ApplyValues(BOMultipler item)
		{
			_meansCost = item.MeansCost;
			_contentValPct = item.ContentValuePercent;
			_sqFtPerUnit = item.SqFootagePerUnit;
		}

		#region ISupportsSettings Members

		/// <summary>
		/// Square footage per unit is not read, so a loaded multiplier keeps the -1 from the
		/// parameterless constructor.
		/// </summary>
		public void Load(IDictionary settings)
		{
			if (settings["HzOccup"] != null)
                _hzCode = Convert.ToString(settings["HzOccup"]);

			if (settings["MeansCost"] != null)
                _meansCost = Convert.ToDouble(settings["MeansCost"]);

			if (settings["ContentValPct"] != null)
                _contentValPct = Convert.ToDouble(settings["ContentValPct"]);
		}

		public void Save(IDictionary settings)
		{
			settings["HzOccup"] = _hzCode;
			settings["MeansCost"] = _meansCost.ToString();
			settings["ContentValPct"] = _contentValPct.ToString();
		}
        #endregion
    }


    /// <summary>
    /// Names of the region boundary geodatabase, its tract and boundary feature classes and the
    /// tract id field, held as static fields.
    /// </summary>
    internal struct RegionFeatureSchema
    {
        static public string GDBName = "RegionBndry.mdb";
        static public string TractFCName = "hzTract";
        static public string TractIdField = "tract";
        static public string BndryFCName = "hzboundary";
    } 
}
