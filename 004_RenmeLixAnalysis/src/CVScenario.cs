using System;
using System.Collections.Generic;
using ESRI.ArcGIS.Carto;

namespace RenmeLix.Analysis
{
	/// <summary>
	/// A scenario: one data frame (map) of the document, named like the scenario, in which the
	/// dynamic layers show the rows of this scenario. While its events run, a layer or table
	/// added to its map is handed to the document, which copies it into the other scenarios.
	/// </summary>
	public class CVScenario : ICVScenario
	{
		private Guid _ID;
		private string _Name;
		private string _Description;
		private int _ArcFrameID;
		private bool _DisplayData = true;
		private ICVAnalysis _Analysis;
		private IBasicMap _Map;
		private CVDependencyList _DelayedSchedule = new CVDependencyList();
		private List<int> _DrawingDirty = new List<int>();
		private IActiveViewEvents_Event _MapEvents;

		public event NameChangedEventHandler NameChanged;

		/// <summary>
		/// ID stays Guid.Empty and Name null until they are assigned (as the reader does).
		/// </summary>
		public CVScenario(ICVAnalysis analysis)
		{
			_Analysis = analysis;
		}

		internal CVScenario(ICVAnalysis analysis, string Name, int ArcFrameID, string Description)
			: this(analysis)
		{
			this.Name = Name;
			_ArcFrameID = ArcFrameID;
			_Description = Description;
			// Each new scenario gets its own ID, so two scenarios never share a key.
			_ID = Guid.NewGuid();
		}

		#region ICVAnalysisComponent Members

		public Guid ID
		{
			get { return _ID; }
			set { _ID = value; }
		}

		/// <summary>
		/// Names longer than 50 characters are cut to 50. Renames go through the collection
		/// (RenameScenario), which keeps the name unique and renames the data frame.
		/// </summary>
		public string Name
		{
			get { return _Name; }
			set
			{
				if (value != null && value.Length > 50)
					value = value.Substring(0, 50);
				_Name = value;
				if (_Analysis != null)
					_Analysis.Dirty = true;
			}
		}

		public string FullName
		{
			get { return "Scenario:" + _Name; }
		}

		public string Description
		{
			get { return _Description; }
			set
			{
				_Description = value;
				if (_Analysis != null)
					_Analysis.Dirty = true;
			}
		}

		public ecv_ComponentType ComponentType
		{
			get { return ecv_ComponentType.Scenario; }
		}

		// scenarios have no dependents or precedents
		public CVDependencyList Dependents
		{
			get { return new CVDependencyList(); }
		}

		public CVDependencyList Precedents
		{
			get { return new CVDependencyList(); }
		}

		public ICVAnalysis Analysis
		{
			get { return _Analysis; }
			set { _Analysis = value; }
		}

		#endregion

		#region ICVScenario Members

		public int ArcFrameID
		{
			get { return _ArcFrameID; }
			set { _ArcFrameID = value; }
		}

		/// <summary>
		/// The elements still to be updated for this scenario; never null.
		/// </summary>
		public CVDependencyList DelayedSchedule
		{
			get { return _DelayedSchedule; }
			set { _DelayedSchedule = value == null ? new CVDependencyList() : value; }
		}

		/// <summary>
		/// The data frame named like the scenario; looked up again while it is not found.
		/// </summary>
		public IBasicMap Map
		{
			get
			{
				if (_Map == null && _Analysis != null && _Analysis.Document != null)
					_Map = _Analysis.Document.FindMap(_Name);
				return _Map;
			}
		}

		/// <summary>
		/// Whether the scenario's values show in charts and indicator lists.
		/// </summary>
		public bool DisplayData
		{
			get { return _DisplayData; }
			set
			{
				_DisplayData = value;
				if (_Analysis != null)
					_Analysis.Dirty = true;
			}
		}

		public void Init()
		{
			StopEvents();
			_Map = null;
			try
			{
				_Map = _Analysis.Document.FindMap(_Name);
			}
			catch (Exception)
			{
				_Map = null;
			}
			StartEvents();
		}

		public void Dispose()
		{
			StopEvents();
			_Map = null;
		}

		/// <summary>
		/// The IDs of the layers added to the map since the last call; the list is emptied.
		/// </summary>
		public List<int> GetLayers_DrawingDirty()
		{
			List<int> layers = new List<int>(_DrawingDirty);
			_DrawingDirty.Clear();
			return layers;
		}

		public void StartEvents()
		{
			if (_MapEvents != null)
				return;
			_MapEvents = Map as IActiveViewEvents_Event;
			if (_MapEvents != null)
			{
				_MapEvents.ItemAdded += new IActiveViewEvents_ItemAddedEventHandler(Map_ItemAdded);
				_MapEvents.ItemDeleted += new IActiveViewEvents_ItemDeletedEventHandler(Map_ItemDeleted);
			}
			if (Map is IMapEvents_Event)
				((IMapEvents_Event)Map).FeatureClassChanged += Map_FeatureClassChanged;
		}

		public void StopEvents()
		{
			if (_MapEvents == null)
				return;
			_MapEvents.ItemAdded -= new IActiveViewEvents_ItemAddedEventHandler(Map_ItemAdded);
			if (Map is IMapEvents_Event)
				((IMapEvents_Event)Map).FeatureClassChanged -= Map_FeatureClassChanged;
			_MapEvents.ItemDeleted -= new IActiveViewEvents_ItemDeletedEventHandler(Map_ItemDeleted);
			_MapEvents = null;
		}

		#endregion

		/// <summary>
		/// A layer or table of the analysis taken off the map leaves the analysis. The program's
		/// own removals set NoDeletePrompt first; a user's removal is confirmed before.
		/// </summary>
		private void Map_ItemDeleted(object Item)
		{
			if (!(Item is IDataLayer) || _Analysis == null || (_Analysis.ActiveDocumentEvents & ecv_DocumentEvents.ItemDeleted) == 0)
				return;
			ICVLayer layer = _Analysis.Layers[Item];
			if (layer != null && (layer.NoDeletePrompt || RenmeLix.BasicUI.MessageBox.Show(_Analysis.Application.FormsManager.AppWindow,
					RenmeLix.Utility.CVResourceLoader.CreateString("msg_confirmlayerdelete", layer.Name), RenmeLix.Utility.CVResourceLoader.LoadString("title_confirmremove"),
					System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question, System.Windows.Forms.MessageBoxDefaultButton.Button2) == System.Windows.Forms.DialogResult.Yes))
				_Analysis.Layers.RemoveLayerWrapper(Item);
		}

		private void Map_ItemAdded(object Item)
		{
			ILayer layer = Item as ILayer;
			// While the program switches the document events off (its own copies between the maps), nothing is taken in or handed on.
			bool bEvents = _Analysis != null && (_Analysis.ActiveDocumentEvents & ecv_DocumentEvents.ItemAdded) != 0;
			if (Item is IDataLayer && bEvents)
				AddAnalysisLayer(Item);
			// A group layer comes with its layers (the map tells only of the group).
			else if (Item is ICompositeLayer && bEvents)
				for (int i = 0; i < ((ICompositeLayer)Item).Count; i++)
					if (((ICompositeLayer)Item).get_Layer(i) is IDataLayer)
						AddAnalysisLayer(((ICompositeLayer)Item).get_Layer(i));
			if (layer != null)
				_DrawingDirty.Add(ArcHelper.GetLayerId(layer));
			// The copies the document adds to the other scenarios are not handed on again.
			if (_bForwarding || !bEvents || _Analysis.Document == null)
				return;
			_bForwarding = true;
			try
			{
				_Analysis.Document.MapLayerAdded(_Name, Item, false);
			}
			finally
			{
				_bForwarding = false;
			}
		}
		[ThreadStatic]
		private static bool _bForwarding;

		/// <summary>
		/// The map's layers of a replaced feature class (a layer made dynamic now reads its copy in
		/// the analysis geodatabase): their analysis layers take the new source.
		/// </summary>
		private void Map_FeatureClassChanged(ESRI.ArcGIS.Geodatabase.IFeatureClass oldClass, ESRI.ArcGIS.Geodatabase.IFeatureClass newClass)
		{
			if (_Analysis == null || (_Analysis.ActiveDocumentEvents & ecv_DocumentEvents.FeatureClassChanged) == 0)
				return;
			foreach (ILayer layer in ArcHelper.GetLayerArray(Map, ArcID.IFeatureLayer))
			{
				ICVLayer cvLayer = layer is IFeatureLayer && ((IFeatureLayer)layer).FeatureClass == newClass ? _Analysis.Layers[layer] : null;
				if (cvLayer != null)
					_Analysis.Layers.SetLayerSource(cvLayer, _Name);
			}
		}

		/// <summary>
		/// A layer or table new to the analysis gets a layer ID (LAYERID of its properties
		/// extension; tables stay -1) and its analysis layer, with an attribute for each field.
		/// </summary>
		public void AddAnalysisLayer(object Item)
		{
			ILayer layer = Item as ILayer;
			int id = layer != null ? ArcHelper.GetLayerId(layer) : -1;
			if ((layer == null || id >= 0) && _Analysis.Layers[Item] != null)
				return;
			if (layer != null && id < 0)
			{
				ILayerPropertiesExtension ext = ArcHelper.GetCVLayerExtension(layer);
				if (ext == null)
				{
					ext = new LayerPropertiesExtension();
					((ILayerExtensions)layer).AddExtension(ext);
				}
				ext.LayerID = id = _Analysis.Layers.GetAvailableLayerID();
			}
			ICVDatasetProps props = layer != null ? new CVDatasetProps(layer) : new CVDatasetProps((IStandaloneTable)Item);
			_Analysis.Layers.NewLayerWrapper(ArcHelper.GetObjName(Item), id, props, ArcHelper.IsDataLayerDynamic(_Analysis, (IDataLayer)Item)).AlignFields(_Name);
		}

		protected virtual void OnNameChanged(DataFrameRenamedEventArgs e)
		{
			if (NameChanged != null)
				NameChanged(this, e);
		}

		public override string ToString()
		{
			return "(Scenario) " + _Name;
		}
	}
}
