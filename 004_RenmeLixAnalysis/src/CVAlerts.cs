/*
 * Keeps an analysis's alerts in a locked component collection and ties them to the analysis's
 * update cycle. The constructor creates a reporter for the analysis and subscribes to three
 * analysis events. Before an update run, the reporter's alerts for the scenario are cleared. After
 * a run or an attribute update, the reporter reports for that scenario. Lookups copy matching
 * alerts into new ArrayLists while holding SyncRoot, so callers can update or remove alerts while
 * looping over the copy. NewAlert, Remove and RenameAlert raise analysis events and set Dirty, and
 * Dispose clears the alerts, disposes the reporter and unsubscribes.
 */
using System;
using RenmeLix.Analysis;
using RenmeLix.Utility;
using System.Collections;

namespace RenmeLix.Analysis
{
	/// <summary>
	/// Operations on collections of alerts.
	/// </summary>
	internal class CVAlerts : CVComponentCollectionBase, ICVAlertCollection
	{
		/// <summary>
		/// Clears and reports alert results per scenario; created in the constructor and set to
		/// null by Dispose.
		/// </summary>
		private CVAlertReporter _Rptr;
		private ICVAnalysis _Analysis;

		public CVAlerts(ICVAnalysis Analysis)
			: base()
		{
			_Rptr = new CVAlertReporter(Analysis);
			_Analysis = Analysis;
			// Dispose removes these handlers with new delegates over the same methods, which works
			// because delegates compare equal by target and method.
			_Analysis.BeforeUpdates += new BeforeUpdatesEventHandler(BeforeUpdates);
			_Analysis.AfterUpdates += new AfterUpdatesEventHandler(AfterUpdates);
			_Analysis.AfterAttributeUpdates += new AfterAttributeUpdatesEventHandler(AfterAttributeUpdates);
		}

		public void Initialize()
		{
			_Rptr.Initialize();
		}

		public void Dispose()
		{
			// ClearAlerts catches and ignores any exception, so the rest of Dispose still runs.
			ClearAlerts();
			if (_Rptr != null)
				_Rptr.Dispose();
			_Rptr = null;
			if (_Analysis != null)
			{
				_Analysis.BeforeUpdates -= new BeforeUpdatesEventHandler(BeforeUpdates);
				_Analysis.AfterUpdates -= new AfterUpdatesEventHandler(AfterUpdates);
				_Analysis.AfterAttributeUpdates -= new AfterAttributeUpdatesEventHandler(AfterAttributeUpdates);
				_Analysis = null;
			}
		}

		~CVAlerts()
		{

		}

		private ICVAlertsDrawingManager AlertsDrawingManager
		{
			// Read through the analysis's document on each access rather than cached.
			get { return Analysis.Document.AlertsDrawingManager; }
		}

		private ICVAnalysis Analysis
		{
			get { return _Analysis; }
		}

		/*****************************************************
		'Name :GetAlerts
		'Purpose: Gets all alerts.
		'Returns: ArrayList
		'***************************************************/           
		public ArrayList GetAlerts()
		{
			// All matches none of the filtered types below, so every alert is returned.
			return GetAlerts(ecv_ComponentType.All);
		}

		/*****************************************************
		'Name :GetAlerts
		'Purpose: Gets alerts of specified type
		'***************************************************/           
		public ArrayList GetAlerts(ecv_ComponentType Type)
		{
			ArrayList Collection = new ArrayList();

			lock (SyncRoot)
			{
				foreach (ICVAlert a in this)
				{
					// Only these three types filter on the link element's type; any other value
					// returns every alert. For example, Indicator returns only alerts whose
					// LinkElement.ComponentType is Indicator.
					if (Type == ecv_ComponentType.Indicator
						|| Type == ecv_ComponentType.Assumption
						|| Type == ecv_ComponentType.Attribute)
					{
						if (a.LinkElement.ComponentType == Type)
							Collection.Add(a);
					}
					else
						Collection.Add(a);
				}
			}

			return Collection;
		}

		/*****************************************************
		'Name: GetAlerts
		'Type: Method
		'Purpose: Gets all alerts linked to an attribute layer
		'*****************************************************/
		public ArrayList GetAlerts(ICVLayer Layer)
		{
			ArrayList Collection = new ArrayList();
			ICVElement theLinkElement = null;

			lock (SyncRoot)
			{
				foreach (ICVAlert a in this)
				{
					theLinkElement = a.LinkElement;
					// The type test runs first and && short-circuits, so the cast to ICVAttribute
					// is reached only for attribute links.
					if (theLinkElement.ComponentType == ecv_ComponentType.Attribute
						&& ((ICVAttribute)theLinkElement).Layer == Layer)
					{
						Collection.Add(a);
					}
				}
			}

			return Collection;
		}

		/*****************************************************
		'Name: GetAlerts
		'Type: Method
		'Purpose: Gets all alerts linked to an element
		'*****************************************************/
		public ArrayList GetAlerts(ICVElement Element)
		{
			ArrayList Collection = new ArrayList();

			lock (SyncRoot)
			{
				foreach (ICVAlert a in this)
				{
					// Interface operands compare by reference, so only alerts linked to this exact
					// element object match.
					if (a.LinkElement == Element)
						Collection.Add(a);
				}
			}

			return Collection;
		}

		/*****************************************************
		'Name: BeforeUpdates
		'Type: Method
		'Purpose: Intercepts BeforeUpdates event
		'*****************************************************/
		private void BeforeUpdates(ICVScenario Scenario)
		{
			_Rptr.ClearAlerts(Scenario);
		}

		/**************************************************************
		'Name: ElementUpdate
		'Type: Method
		'Purpose: Updates any alerts linked to ICVElement object
		'**************************************************************/
		internal void ElementUpdate(ICVElement Element, ICVScenario Scenario)
		{
			// Loops over the copy from GetAlerts, so SyncRoot is not held while each alert
			// updates, and Force is false.
			foreach (ICVAlert a in GetAlerts(Element))
			{
				a.Update(Scenario, false);
			}
		}

		/*****************************************************
		'Name: AfterUpdates
		'Type: Method
		'Purpose: Intercepts AfterUpdates event
		'*****************************************************/
		private void AfterUpdates(ICVScenario Scenario)
		{
			_Rptr.Report(Scenario);
		}

		/*****************************************************
		'Name: AfterAttributeUpdates
		'Type: Method
		'Purpose: Intercepts AfterAttributeUpdates event
		'*****************************************************/
		private void AfterAttributeUpdates(ICVScenario Scenario)
		{
			_Rptr.Report(Scenario);
		}

		/*****************************************************
		'Name: EvaluateAll
		'Type: Method
		'Purpose: Updates all alerts based on current values
		'        (all scenarios)
		'*****************************************************/
		public void EvaluateAll(bool Force)
		{
			foreach (ICVScenario s in Analysis.Scenarios)
			{
				// Each scenario gets its own clear, update and report pass.
				EvaluateAll(s, Force);
			}
		}


		/*****************************************************
		'Name: EvaluateAll
		'Type: Method
		'Purpose: Updates all alerts based on current values
		'*****************************************************/
		public void EvaluateAll(ICVScenario Scenario, bool Force)
		{
			// Clearing first drops reports from an earlier pass. Updates then run under the lock,
			// and the report comes last so it sees only fresh results. This is the same order the
			// BeforeUpdates and AfterUpdates handlers follow.
			_Rptr.ClearAlerts(Scenario);
			lock (SyncRoot)
			{
				foreach (ICVAlert alert in this)
				{
					alert.Update(Scenario, Force);
				}
			}

			_Rptr.Report(Scenario);
		}

		/*****************************************************
		'Name: ClearAll
		'Type: Method
		'Purpose: Clears all alert results and any alert reports
		'*****************************************************/
		public void ClearAll()
		{
			foreach (ICVScenario s in Analysis.Scenarios)
			{
				ClearAll(s);
			}
		}

		/*****************************************************
		'Name: ClearAll
		'Type: Method
		'Purpose: Clears all alert results and any alert reports
		'*****************************************************/
		private void ClearAll(ICVScenario Scenario)
		{
			lock (SyncRoot)
			{
				foreach (ICVAlert alert in this)
				{
					// AlertOn is a single flag per alert, so it is reset again for each scenario;
					// the media-file flag is set per scenario.
					alert.AlertOn = false;
					alert.SetMediaFileRan(Scenario, false);
				}
			}

			_Rptr.ClearAlerts(Scenario);

			// The drawing manager's alerts are keyed by the scenario's name.
			AlertsDrawingManager.ClearAllAlerts(Scenario.Name);

			// Raised once per scenario, after alert states, reports and drawings are cleared.
			_Analysis.RaiseAlertsCleared(Scenario);
		}

		public ICVAlert NewAlert(string Name, ecv_RangeType RangeType, ICVElement LinkElement)
		{
			// Same as the four-argument overload with an empty description.
			return NewAlert(Name, RangeType, LinkElement, "");
		}

		public ICVAlert NewAlert(string Name, ecv_RangeType RangeType, ICVElement LinkElement, string Description)
		{
			LogFile.Log("New alert (CVAlerts::NewAlert)");
			// The stored name is the one GetValidName returns, which may differ from the argument.
			Name = GetValidName(Name);

			CVAlert theNewAlert = new CVAlert(this.Analysis, Name, Description, LinkElement, RangeType);

			// base.Add bypasses this class's Add override, so ComponentAdded is raised only once,
			// below.
			base.Add(theNewAlert);

			this.Analysis.Dirty = true;
			_Analysis.RaiseComponentAdded(new ComponentEventArgs(theNewAlert));

			return theNewAlert;
		}

		/*****************************************************
		'Name :DeleteAlert
		'Purpose: Deletes an alert from collection
		'***************************************************/
		public override void Remove(object Key)
		{
			ICVAlert theAlert = null;

			// When the indexer yields null, the method does nothing.
			theAlert = this[Key];
			if (theAlert != null)
			{
				LogFile.Log("Delete alert (CVAlerts::DeleteAlert)");

				// The alert is removed before the event fires and before it is disposed, so event
				// handlers see it already gone.
				base.Remove(theAlert);

				this.Analysis.RaiseComponentRemoved(new ComponentEventArgs(theAlert));

				if (theAlert is IDisposable)
					((IDisposable)theAlert).Dispose();

				this.Analysis.Dirty = true;
			}
		}

		/*****************************************************
		'Name :DeleteLinkedAlerts
		'Purpose: Deletes any alerts linked to a Link element
		'***************************************************/
		public void DeleteLinkedAlerts(ICVElement Element)
		{
			foreach (ICVAlert a in GetAlerts(Element))
			{
				// The alert itself serves as the key, and removing is safe here because the loop
				// runs over a copy.
				Remove(a);
			}
		}

		/*****************************************************
		'Name :RenameAlert
		'Purpose: Changes the name of an alert
		'***************************************************/
		public string RenameAlert(object Key, string NewName)
		{
			ICVAlert theAlert = null;
			string theOldName;

			LogFile.Log("Rename alert (CVAlerts::RenameAlert)");
			theAlert = this[Key];
			if (theAlert != null)
			{
				theOldName = theAlert.Name;
				if (theOldName != NewName)
				{
					// A change of letter case only, such as "alert1" to "Alert1", keeps the new
					// name exactly as given; any other new name goes through GetValidName.
					if (theOldName.ToLower() != NewName.ToLower())
						NewName = GetValidName(NewName);

					theAlert.Name = NewName;
					this.Analysis.RaiseComponentRenamed(new ComponentRenamedEventArgs(theOldName, theAlert));

					this.Analysis.Dirty = true;

					return NewName;
				}
			}

			// Null means the key found no alert or the name was unchanged; otherwise the name
			// actually stored is returned.
			return null;
		}                   

		internal void ClearAlerts()
		{
			try
			{
				// The collection is emptied before the reporter is cleared, and any exception from
				// either is ignored.
				base.Clear();
				if (_Rptr != null)
					_Rptr.ClearAlerts();
			}
			catch (Exception)
			{

			}
		}


		public ICVAlert this[object Key]
		{
			// Add admits only ICVAlert items, so this cast holds for items stored through it.
			get{ return (ICVAlert)base[Key]; }
		}

		public override void Add(ICVAnalysisComponent Item)
		{
			// Non-alerts are rejected before anything is stored. Unlike NewAlert, this path does
			// not set Dirty.
			if (!(Item is ICVAlert))
				throw new System.ArgumentException("Item must be type ICVAlert");

			base.Add(Item);

			this.Analysis.RaiseComponentAdded(new ComponentEventArgs(Item));
		}

		/// <summary>
		/// Null once Dispose has run.
		/// </summary>
		public ICVAlertReporter Reporter
		{
			get { return _Rptr; }
		}
	}
}
