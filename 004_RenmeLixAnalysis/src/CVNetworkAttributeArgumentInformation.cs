/*
 * Offers as valid choices the attributes of every network dataset in an analysis.
 */
using System;
using System.Collections;
using RenmeLix.ProgressMonitor;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;

namespace RenmeLix.Analysis
{
	public class CVNetworkAttributeArgumentInformation : CVArgumentInformation
	{
		public CVNetworkAttributeArgumentInformation() : base(ecv_ComponentType.Attribute) {}

		/// <summary>
		/// Other dataset types are skipped, so an analysis with no network datasets yields an empty
		/// list.
		/// </summary>
		public override ICollection GetValidItems(ICVAnalysis analysis)
		{
			ArrayList Datasets = new ArrayList();

			foreach(ICVDataset Dataset in analysis.Datasets) 
				if(Dataset.SourceType == ecv_DatasetType.NetworkDataset)
					Datasets.AddRange(Dataset.Attributes);

			return Datasets;
		}
	}
}
