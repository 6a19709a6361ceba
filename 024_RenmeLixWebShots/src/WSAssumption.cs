using System;
using System.Collections;
using RenmeLix.Analysis;

namespace RenmeLix.WebShots {
	public class WSAssumption : WSDescriptionComponent {
		private ArrayList                        _alNewValues;
		private ArrayList                        _alUsedValues; 
		private ICVAssumption                    _Assumption;
		private Hashtable                        _htDefaults;
		private WebShotsWizard		    _Parent;
		private ICVAnalysis                      _Analysis;

/// <summary>
/// This class exists to maintain content set for a particular assumption,
/// both default values and min max and context setting info.
/// </summary>
/// <param name="anAssumption"></param>
/// <param name="alScenarios"></param>
/// <param name="alUseValues"></param>
		public WSAssumption(WebShotsWizard Opener, ICVAssumption anAssumption, ArrayList alScenarios, ArrayList alUseValues) : this(Opener, anAssumption, alScenarios, alUseValues, null) {
		}
/// <summary>
/// This class exists to maintain content set for a particular assumption,
/// both default values and min max and context setting info.
/// </summary>
/// <param name="anAssumption"></param>
/// <param name="alScenarios"></param>
		public WSAssumption(WebShotsWizard Opener, ICVAssumption anAssumption, ArrayList alScenarios) : this(Opener, anAssumption, alScenarios, null, null) {
		}
/// <summary>
/// This class exists to maintain content set for a particular assumption,
/// both default values and min max and context setting info.
/// </summary>
/// <param name="anAssumption"></param>
/// <param name="alScenarios"></param>
/// <param name="alUseValues"></param>
/// <param name="alNewValues"></param>
		public WSAssumption(WebShotsWizard Opener, ICVAssumption anAssumption, ArrayList alScenarios, ArrayList alUseValues, ArrayList alNewValues) : base (anAssumption.Name, ecv_ComponentType.Assumption) {
			_Parent       = Opener;
			_Analysis     = _Parent.Analysis;
			_Assumption   = anAssumption;

			_alNewValues   = new ArrayList();
			_alUsedValues  = new ArrayList();

			// Seeds a default per passed scenario from the assumption's current value; the
			// collection may override these afterwards.
			_htDefaults    = new Hashtable();
			foreach (RenmeLix.Analysis.ICVScenario aSceneario in alScenarios) {
				SetWebShotDefault(aSceneario, Assumption.GetValue(aSceneario).AsString());
			} // foreach

			if (alUseValues != null && alUseValues.Count > 0) {
				// A true/false assumption keeps its supplied use values only when they are exactly
				// "True" and "False"; anything else falls back to both.
				if (Assumption.Range.Type == ecv_RangeType.ChoiceBoolean) {
					if (alUseValues.Count != 2 || !alUseValues.Contains("True") || !alUseValues.Contains("False")) {
						SetUseValue("True");
						SetUseValue("False");
					} 
					else {
						foreach (string sUseValue in alUseValues) {
							SetUseValue(sUseValue);
						} // foreach
					}
				} 
				else {
					foreach (string sUseValue in alUseValues) {
						SetUseValue(sUseValue);
					} // foreach
				}
			} 
			else if (Assumption.Range.Type == ecv_RangeType.ChoiceBoolean) {
				SetUseValue("True");
				SetUseValue("False");
			} // if..else..else

			string max, min, def;
			// Supplied new values win; otherwise a continuous range seeds min, default and max,
			// which SetNewValue dedupes, so min 0, default 5, max 10 gives three entries.
			if (alNewValues != null && alNewValues.Count > 0) {
				foreach (string sNewValue in alNewValues) {
					SetNewValue(sNewValue);
				} // foreach
			} 
			else {
				min = "";
				max = "";
				def = "";
				if (Assumption.Range is ICVContinuousRange) {
					min = ((ICVContinuousRange)Assumption.Range).Minimum.ToString();
					def = ((ICVContinuousRange)Assumption.Range).Default.ToString();
					max = ((ICVContinuousRange)Assumption.Range).Maximum.ToString();
				}
				// Non-continuous ranges leave min empty, so no new values are seeded.
				if (min != "") {
					SetNewValue(min);
					SetNewValue(def); 
					SetNewValue(max);
				} // if (min != "")
			} // if..else..else
		}

		private ICVAnalysis Analysis {
			get { return _Analysis; }
		}

		public ICVAssumption Assumption {
			get { return _Assumption; }
		}

		/// <summary>
		/// Returns an empty string for a scenario with no stored default.
		/// </summary>
		public string GetWebShotDefault(ICVScenario aScen) {
			String sDefault = "";
			if (_htDefaults.ContainsKey(aScen.Name)) {
				sDefault = Convert.ToString(_htDefaults[aScen.Name]);
			}
			return sDefault;
		}

		public void SetWebShotDefault(ICVScenario aScen, string Value) {
			// The marker string means "use the assumption's own value for this scenario" rather
			// than a literal default.
			if (Value != "DEFAULTASSUMPTIONVALUE" ) {
				_htDefaults[aScen.Name] = Value;
			}
			else {
				_htDefaults[aScen.Name] = Assumption.GetValue(aScen).AsString();
			}
		}

		public Hashtable WebShotDefaultsHash {
			get { return _htDefaults; }
			set {
				_htDefaults = value;
			}
		}

		public ArrayList NewValuesList {
			get { return _alNewValues; }
		}

		public ArrayList UseValuesList {
			get { return _alUsedValues; }
		}

		/// <summary>
		/// Removing a new value also drops it from the use values, so nothing stays selectable that
		/// is no longer offered.
		/// </summary>
		public void RemoveNewValue(string sValue) {
			sValue = sValue.Trim();
			if (NewValuesList.Contains(sValue)) {
				NewValuesList.Remove(sValue);
			} // if
			RemoveUseValue(sValue);
		}

		public void RemoveUseValue(string sValue) {
			sValue = sValue.Trim();
			if (UseValuesList.Contains(sValue)) {
				UseValuesList.Remove(sValue);
			} // if
		}

		/// <summary>
		/// Out-of-range or duplicate values are skipped, and any exception from the range check is
		/// swallowed.
		/// </summary>
		public void SetNewValue(string sValue) {
			try {
				ICVRange range = null;
				range = Assumption.Range;
				if (range.InRange(sValue) && !NewValuesList.Contains(sValue)) {
					NewValuesList.Add(sValue);
				} // if
			} // try
			catch(Exception) { // ignore bad value
			}
		}

		/// <summary>
		/// True/false values skip the range check. For floating point and discrete ranges the list
		/// is re-sorted numerically after each add, so it always stays ordered.
		/// </summary>
		public void SetUseValue(string sValue) {
			try {
				ICVRange range = null;
				range = Assumption.Range;
				if (!UseValuesList.Contains(sValue)) {
					if (range.Type != ecv_RangeType.ChoiceBoolean) {
						if (range.InRange(sValue)) {
							UseValuesList.Add(sValue);
							if (range.Type == ecv_RangeType.Continuous || range.Type == ecv_RangeType.ChoiceNumber) {
								UseValuesList.Sort(new NumericComparer());
							} // if
						} // if
					} 
					else {
						UseValuesList.Add(sValue);
					} // if..else..else
				} // if !...UseValuesList.Contains(sValue)
			} // try
			catch(Exception) { // ignore bad value
			}
		}
	}
}
