namespace RenmeLix.Analysis
{
	using ESRI.ArcGIS.Geodatabase;

	internal partial class CVLayerSource
	{
		/// <summary>
		/// Listens to the schema of the dataset's object class, so a field added to or deleted
		/// from it outside the analysis becomes or stops being an attribute (ClearEvents undoes
		/// it).
		/// </summary>
		private void SetupEvents()
		{
			if (m_ObjCls == null || m_dFieldAddedE != null)
				return;
			m_dFieldAddedE = new IObjectClassSchemaEvents_OnAddFieldEventHandler(OnAddField);
			m_dFieldDeletedE = new IObjectClassSchemaEvents_OnDeleteFieldEventHandler(OnDeleteField);
			((IObjectClassSchemaEvents_Event)m_ObjCls).OnAddField += m_dFieldAddedE;
			((IObjectClassSchemaEvents_Event)m_ObjCls).OnDeleteField += m_dFieldDeletedE;
		}
	}
}
