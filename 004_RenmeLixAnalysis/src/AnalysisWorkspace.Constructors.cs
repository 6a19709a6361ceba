using System;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Geodatabase;
using RenmeLix.Utility;

namespace RenmeLix.Analysis
{
	public partial class AnalysisWorkspace
	{
		/// <summary>
		/// Opens the geodatabase of the analysis (CVAnalysis.gdb, or CVAnalysis.mdb for an
		/// analysis that uses a personal geodatabase) in the analysis folder. The workspace is
		/// released by Dispose.
		/// </summary>
		public AnalysisWorkspace(ICVAnalysis analysis)
		{
			_Analysis = analysis;
			_AnalysisFolder = analysis.Path;
			try
			{
				IWorkspaceName wkspName = GetWorkspaceName(analysis);
				_Wksp = (IWorkspace)((IName)wkspName).Open();
			}
			catch (Exception e)
			{
				throw new ArcException("Cannot open the analysis geodatabase in " + _AnalysisFolder, e, ecv_ErrorLevel.Critical);
			}
			_ReleaseWksp = true;
		}

		/// <summary>
		/// Works on another geodatabase of the analysis (as a template's reference data); the
		/// workspace stays the caller's and is not released by Dispose.
		/// </summary>
		public AnalysisWorkspace(ICVAnalysis analysis, IWorkspace workspace)
		{
			_Analysis = analysis;
			_AnalysisFolder = analysis.Path;
			_Wksp = workspace;
			_ReleaseWksp = false;
		}
	}
}
