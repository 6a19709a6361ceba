using System;
using System.Collections;
using System.Windows.Forms;

namespace RenmeLix.Analysis
{
	/// <summary>Class representing a collection of Report(s).</summary>
	internal class CVReports : CVComponentCollectionBase, ICVReportCollection
	{
		private ICVAnalysis _Analysis;
		private ArrayList _Reports;
		private Hashtable _Unread = new Hashtable();

		private ICVAnalysis Analysis
		{
			get { return _Analysis; }
		}

		///<summary> Constructor functions.</summary>
		public CVReports(ICVAnalysis Analysis)
		{
			// _Reports holds one prototype per report type; the reports in the analysis are the
			// base collection, filled with clones.
			_Reports = ArrayList.Synchronized(new ArrayList());
			_Analysis = Analysis;
			AddReportType(new CVFileDependencyReport(Analysis));
			AddReportType(new CVScenarioDetailReport(Analysis));
		}

		public void Dispose()
		{
			base.Clear();
			_Analysis = null;
		}

		public void Initialize()
		{
		}

		/// <summary> Adding Report element to the colleciton.</summary>
		public override void Add(ICVAnalysisComponent Item)
		{
			// Only ICVReport items are accepted, so the indexer's cast to ICVReport always holds.
			if (!(Item is ICVReport))
			{
				throw new ArgumentException();
			}
			base.Add (Item);
		}

		/// <summary> Returns a new report with the corresponding Name and ReportType.</summary>
		public ICVReport NewReport(string Name, ecv_ReportType ReportType)
		{
            ICVReport Report = null;

            Report = NewTempReport(Name, ReportType);

			base.Add(Report);
			Analysis.Dirty = true;
            this.Analysis.RaiseComponentAdded(new ComponentEventArgs(Report));
			return Report;
		}

		/// <summary> Provides indexed access to ArrayList collection.</summary>
		public new ICVReport this [Object Key]
		{
			get { return (ICVReport)base[Key]; } 
		}

		/// <summary> Creates a report of the specified ReportType.</summary>
		public ICVReport NewTempReport(string Name, ecv_ReportType ReportType)
		{	
			ICVReport Report = null;

			// A report is created by cloning the prototype for its type and giving it a name made
			// valid by GetValidName. It is not added to the collection.
			Report = GetReportByType(ReportType);

			if (Report != null)
			{
				Name = GetValidName(Name);
				Report = Report.Clone();
				Report.Name = Name;
			}
			else
			{
				throw new RenmeLix.Utility.AnalysisException("The report type '" + ReportType.ToString() + "' was not found.", RenmeLix.Utility.ecv_ErrorLevel.Critical);
			}

			return Report;
		}

        /// <summary>Removes the specified <see cref="ICVReport"/> and fires
        /// the <see cref="ICVAnalysis.ComponentRemoved"/> event.</summary>
        public override void Remove(Object Key)
        {
            ICVReport report = null;

            report = this[Key];

            if (report != null)
            {
                base.Remove(report);
                this.Analysis.RaiseComponentRemoved(new ComponentEventArgs(report));
            }
        }

		public void AddReportType(ICVReport report)
		{	
			// Duplicates are ignored, so the first prototype added for a type is kept.
			if (GetReportByType(report.ReportType) == null)
				_Reports.Add(report.Clone());
			// The analysis file's reports of this type, read now that the type is known.
			if (_Unread[report.ReportType] != null)
			{
				foreach (Func<ICVReport> read in (ArrayList)_Unread[report.ReportType])
				{
					ICVReport unread = read();
					if (unread != null) Add(unread);
				}
				_Unread.Remove(report.ReportType);
			}
		}

		/// <summary>A report of the analysis file whose type a decision tool adds when it starts.</summary>
		internal void ReadLater(ecv_ReportType type, Func<ICVReport> read)
		{
			if (_Unread[type] == null) _Unread[type] = new ArrayList();
			((ArrayList)_Unread[type]).Add(read);
		}

		public ICVReport GetReportByType(ecv_ReportType Name)
		{
			foreach (ICVReport report in _Reports)
			{
				if (report.ReportType == Name)
					return report;
			}
			return null;
		}
	}
}
