/*
 * Keeps the analysis's collection of layers together with the dataset wrappers (layer sources)
 * behind them, where several layers share one wrapper whenever their source props are equal.
 * SetLayerSource finds, creates, splits or releases these wrappers, and FixCommonLayers and
 * CopyAttributeProperties move attributes between them when a layer is deleted or changes kind.
 * The public create, add and rename methods act on the map through ArcHelper and then work on the
 * matching layer, while NewLayerWrapper, RemoveLayerWrapper and RenameLayerWrapper change only
 * this collection. Renames also rewrite every indicator and attribute formula that names the
 * layer. Each change is reported to the analysis, which is also marked dirty.
 */
using System;
using System.Collections;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Carto;
using RenmeLix.Utility;
using RenmeLix.BasicUI;
using MessageBox = RenmeLix.BasicUI.MessageBox;

namespace RenmeLix.Analysis
{
	/// <summary>
	/// Layers can be looked up by name, Guid, ArcLayerID, map layer or standalone table through the
	/// indexer below.
	/// </summary>
	internal class CVLayers : CVComponentCollectionBase, ICVLayerCollection
	{
		private ICVAnalysis _Analysis;
		/// <summary>
		/// Set only while CreateNewLayer's ArcHelper.NewLayer call runs, so NewLayerWrapper can
		/// pick up the caller's choice; cleared again afterwards.
		/// </summary>
		private bool _bNewLayerDynamic;
		private bool _newLayerIsLinked;
		private int _DynamicLayerCount;
		/// <summary>
		/// Synchronized list of ICVDataset wrappers; one entry may back several layers, and an
		/// entry is disposed and removed once no layer needs it.
		/// </summary>
		private ArrayList _LayerSources;

		public CVLayers(ICVAnalysis Analysis)
		{
			_LayerSources = ArrayList.Synchronized(new ArrayList());
			_Analysis = Analysis;
		}

		~CVLayers()
		{
		}

		#region Private Properties
		private ICVAnalysis Analysis
		{
			get
			{
				return _Analysis;
			}
		}

		internal ArrayList LayerSources
		{
			get
			{
				return _LayerSources;
			}
		}

		private bool NewLayerDynamic
		{
			set
			{
				_bNewLayerDynamic = value;
			}
			get
			{
				return _bNewLayerDynamic;
			}
		}

		private bool NewLayerIsLinked
		{
			set
			{
				_newLayerIsLinked = value;
			}
			get
			{
				return _newLayerIsLinked;
			}
		}

		#endregion

		#region Private Methods
		/// <summary>
		/// Linear scan under SyncRoot; the first layer with that ArcLayerID wins, and null comes
		/// back when none matches.
		/// </summary>
		private ICVLayer GetLayer(int ArcLayerID)
		{
			lock (SyncRoot)
			{
				foreach (ICVLayer Layer in this)
				{
					if (Layer.ArcLayerID == ArcLayerID) return Layer;
				}
			}
			return null;
		}

		public void Initialize()
		{
			// Nothing is bound until a document is loaded; calling again later rebinds each valid
			// layer and re-initializes every source.
			if (Analysis.Document.Document != null)
			{
				lock (SyncRoot)
				{
					foreach (ICVLayer Layer in this)
					{
						if (Layer.IsValid) SetLayerSource(Layer);
					}
				}
				// This is done after SetLayerSource so that when reserved fields are added,
				// the layer sources still know that they don't have attributes yet, so the
				// fields come through correctly.
				foreach (object LayerSource in _LayerSources)
				{
					((ICVDataset) LayerSource).Init();
				}
			}
		}

		/// <summary>
		/// Disposes every source and drops the analysis, so the collection must not be used
		/// afterwards.
		/// </summary>
		public void Dispose()
		{
			if (_LayerSources != null)
			{
				foreach (object LayerSource in _LayerSources)
				{
					((ICVDataset) LayerSource).Dispose();
				}
			}
			_Analysis = null;
			_LayerSources = null;
		}

		private ICVLayer NewLayer(string Name, int ArcLayerID, string Description)
		{
			return NewLayer(Name, ArcLayerID, Description, false);
		}

		private ICVLayer NewLayer(string Name, int ArcLayerID)
		{
			return NewLayer(Name, ArcLayerID, "", false);
		}

		/// <summary>
		/// Uses base.Add rather than the Add override, so the added event is raised just once,
		/// below, after the source is bound.
		/// </summary>
		private ICVLayer NewLayer(string Name, int ArcLayerID, string Description, bool Dynamic)
		{
			Name = GetValidName(Name);
			LogFile.Log("New layer (CVLayers::NewLayer) : " + Name);
			ICVLayer Layer;
			Layer = new CVLayer(Analysis, Name, ArcLayerID, Description, Dynamic);
			base.Add(Layer);
			// With no props given, the source is resolved from the layer's map layer.
			SetLayerSource(Layer);
			Analysis.Dirty = true;
			Analysis.RaiseComponentAdded(new ComponentEventArgs(Layer));
			return Layer;
		}

		private ICVLayer NewLayer(string Name, int ArcLayerID, ICVDatasetProps DataProps)
		{
			return NewLayer(Name, ArcLayerID, DataProps, false, false);
		}

		/// <summary>
		/// Binds the new layer to the given props rather than reading them from the map, then marks
		/// it linked for the active map.
		/// </summary>
		private ICVLayer NewLayer(string Name, int ArcLayerID, ICVDatasetProps DataProps, bool Dynamic, bool linked)
		{
			Name = GetValidName(Name);
			LogFile.Log("New layer (CVLayers::NewLayer) : " + Name);
			ICVLayer Layer;
			Layer = new CVLayer(Analysis, Name, ArcLayerID, "", Dynamic);
			base.Add(Layer);
			SetLayerSource(Layer, "", DataProps);
			Layer.SetIsLinked(linked, Analysis.ActiveMapName);
			Analysis.RaiseComponentAdded(new ComponentEventArgs(Layer));
			Analysis.Dirty = true;
			return Layer;
		}

		/// <summary>
		/// FixCommonLayers runs before removal so the layer still counts among the layers sharing
		/// its dataset; if it is the only one, its attributes and source are released, otherwise
		/// its attributes move to another sharer.
		/// </summary>
		private void DeleteLayer(string Name)
		{
			LogFile.Log("Delete layer (CVLayers::DeleteLayer) : " + Name);
			ICVLayer DeletedLayer = this[Name];
			FixCommonLayers(DeletedLayer);
			base.Remove(DeletedLayer);
			Analysis.RaiseComponentRemoved(new ComponentEventArgs(DeletedLayer));
			Analysis.Dirty = true;
			if (DeletedLayer.IsDynamic)
			{
				lock (SyncRoot)
				{
					foreach (ICVLayer Layer in this)
					{
						if (Layer.IsDynamic) return;
					}
				}
			}
		}

		/// <summary>
		/// Works on a copy because each removal changes Layer.Attributes.
		/// </summary>
		private void DeleteAttributes(ICVLayer Layer)
		{
			ArrayList AttrList = new ArrayList(Layer.Attributes);
			ecv_DocumentEvents Oldevents;

			Oldevents= Analysis.ActiveDocumentEvents;
			// ContentsChanged is masked out for all attributes but the last; that one is removed
			// after the old mask is restored, so only the final removal runs with it. With 3
			// attributes, indexes 0 and 1 go while masked and index 2 goes after. With none,
			// nothing is removed.
			Analysis.ActiveDocumentEvents = Analysis.ActiveDocumentEvents & ~ecv_DocumentEvents.ContentsChanged;
			for (int i = 0; i < AttrList.Count - 1; i ++)
			{
				Layer.Dataset.Attributes.RemoveAttributeWrapper((ICVAttribute)AttrList[i]);
			}
			Analysis.ActiveDocumentEvents = Oldevents;
			if (AttrList.Count > 0) Layer.Dataset.Attributes.RemoveAttributeWrapper((ICVAttribute)AttrList[AttrList.Count - 1]);
		}

		private string RenameLayer(Guid ID, string NewName)
		{
			return RenameIt(this[ID], NewName);
		}

		/// <summary>
		/// Renames only this layer, not the map layer, and returns the name actually applied.
		/// </summary>
		private string RenameIt(ICVLayer Layer, string NewName)
		{
			LogFile.Log("Rename layer (CVLayers::RenameLayer) : " + NewName);
			string OldName = Layer.Name;
			if (OldName != NewName)
			{
				// A case-only change such as "roads" to "Roads" skips GetValidName so the layer
				// isn't checked against its own name.
				if (OldName.ToLower() != NewName.ToLower()) NewName = GetValidName(NewName);
				Layer.Name = NewName;
				Analysis.RaiseComponentRenamed(new ComponentRenamedEventArgs(OldName, Layer));
				RepairFormulaReferences(Layer, OldName);
				Analysis.Dirty = true;
			}
			return NewName;
		}

		/// <summary>
		/// The IndexOf test is a quick substring filter; RenameLookup makes the actual rewrite and
		/// returns true only when it changed the formula.
		/// </summary>
		private void RepairFormulaReferences(ICVLayer Layer, string OldName)
		{
			string NewName = Layer.Name;
			ICVFormula Formula = null;

			foreach (ICVIndicator Indicator in Analysis.Indicators)
			{
				if (Indicator.FormulaString.IndexOf(OldName) >= 0)
				{
					Formula = Indicator.Formula;
					if (Formula != null && !Formula.IsEmpty && CVFormulaInfo.RenameLookup(Formula, "layer", OldName, NewName, NewName, "")) 
					{
						// Linked elements and those without the FormulaChanged condition take the
						// second argument false; the rest take true.
						if (Indicator.IsLinked || ((Indicator.FormulaConditions & ecv_FormulaExecutionCondition.FormulaChanged) != ecv_FormulaExecutionCondition.FormulaChanged))
						{
							Indicator.SetFormulaString(Formula.FormattedString, false);
						}
						else
						{
 							Indicator.SetFormulaString(Formula.FormattedString, true);
						}
						Analysis.RaiseComponentChanged(new ComponentEventArgs(Indicator));
					}
				}
			}

			foreach (ICVAttribute Attribute in Analysis.Attributes)
			{
				if (Attribute.FormulaString.IndexOf(OldName) >= 0)
				{
					Formula = Attribute.Formula;
					// Attributes pass their own layer's name to RenameLookup, unlike indicators,
					// which pass an empty string.
					if (Formula != null && !Formula.IsEmpty && CVFormulaInfo.RenameLookup(Formula, "layer", OldName, NewName, NewName, Attribute.Layer.Name))
					{
						if (Attribute.IsLinked || ((Attribute.FormulaConditions & ecv_FormulaExecutionCondition.FormulaChanged) != ecv_FormulaExecutionCondition.FormulaChanged))
						{
							Attribute.SetFormulaString(Formula.FormattedString);
						}
						else
						{
 							Attribute.FormulaString = Formula.FormattedString;
						}
						Analysis.RaiseComponentChanged(new ComponentEventArgs(Attribute));
					}
				}
			}
		}

		/// <summary>
		/// Scans attributes on other layers whose formula text mentions the modified layer. For
		/// owners that are linked, the lookup is pointed at that owner's linked default scenario;
		/// unlinked owners are only queued when updateAll is set. The queued elements are then
		/// recomputed with the Automatic condition.
		/// </summary>
		public void UpdateFormulasForLinkedLayer(ICVLayer modifiedLayer, bool updateAll)
		{
			ICVFormula Formula;
			ArrayList attrToUpdate = new ArrayList();
			foreach (ICVAttribute Attribute in Analysis.Attributes)
			{
				if (Attribute.Layer != modifiedLayer && Attribute.FormulaString.IndexOf(modifiedLayer.Name) >= 0)
				{
					if (Attribute.Layer.IsLinked)
					{
						Formula = Attribute.Formula;
						if (Formula != null && !Formula.IsEmpty && CVFormulaInfo.UpdateLookupScenario(Formula, Attribute.Layer.LinkedDefaultScenario, Attribute.Layer.Name))
						{
							if (Attribute.IsLinked || ((Attribute.FormulaConditions & ecv_FormulaExecutionCondition.FormulaChanged) != ecv_FormulaExecutionCondition.FormulaChanged))
							{
								Attribute.SetFormulaString(Formula.FormattedString);
							}
							else
							{
								Attribute.SetFormulaString(Formula.FormattedString);
								// Only non-linked attributes with the FormulaChanged condition are
								// queued for recomputing; the others just take the new text.
								attrToUpdate.Add(Attribute);
							}
							Analysis.RaiseComponentChanged(new ComponentEventArgs(Attribute));
						}
					}
					else if (updateAll)
					{
						attrToUpdate.Add(Attribute);
					}
				}
			}
			// Indicators are only considered on a full update, and only those whose formula text
			// mentions the layer and whose formula is non-empty.
			if (updateAll)
			{
				foreach (ICVIndicator Indicator in Analysis.Indicators)
				{
					if (Indicator.FormulaString.IndexOf(modifiedLayer.Name) >= 0)
					{
						Formula = Indicator.Formula;
						if (Formula != null && !Formula.IsEmpty)
						{
							attrToUpdate.Add(Indicator);
						}
					}
				}
			}
			Analysis.UpdateElements(attrToUpdate, ecv_FormulaExecutionCondition.Automatic, false);
		}


		/// <summary>
		/// Relinks every indicator and attribute that depends on DS's attributes, so they refer to
		/// the layer's current attributes after it moves to another source.
		/// </summary>
		private void FixFormulas(ICVDataset DS)
		{
			foreach (ICVAttribute Attribute in DS.Attributes)
			{
				foreach (ICVAnalysisComponent Element in Attribute.GetLinked(ecv_LinkType.Dependents, null).GetComponentList())
				{
					if (Element.ComponentType == ecv_ComponentType.Indicator)
					{
						((ICVIndicator) Element).LinkFormula();
					}
					else if (Element.ComponentType == ecv_ComponentType.Attribute)
					{
						((ICVAttribute) Element).LinkFormula();
					}
				}
			}
		}

		private void FixCommonLayers(ICVLayer layer)
		{
			ArrayList CommonLayers = null;
			// The list always holds the layer itself first, so its count is at least 1.
			CommonLayers = new ArrayList(GetCommonLayers(layer));
			FixCommonLayers(CommonLayers, layer.Dataset);
		}

		/// <summary>
		/// Uses the first layer whose props match as the dataset owner; when none match, the empty
		/// list ends in the AnalysisException thrown in the three-argument version.
		/// </summary>
		private void FixCommonLayers(ICVDatasetProps dsProps)
		{
			ArrayList CommonLayers = null;
			CommonLayers = new ArrayList(GetCommonLayers(dsProps));
			if (CommonLayers.Count > 0)
			{
				FixCommonLayers(CommonLayers, ((ICVLayer)CommonLayers[0]).Dataset);
			}
			else
			{
				FixCommonLayers(CommonLayers, null);
			}
		}

		/// <summary>
		/// Matches attributes by FieldName. A target attribute with the same field gets decimals,
		/// description, category and the boolean flag; a source attribute with no match is rebuilt
		/// with copied field props, tied to toLayer.ID and added to the target.
		/// </summary>
		private void CopyAttributeProperties(ICVDataset fromSrc,ICVDataset toSrc, ICVLayer toLayer)
		{
			ICVAttribute attrToCopy = null;
			bool found;
			ICVFieldProps fieldProps=null;

			foreach (ICVAttribute Attribute in fromSrc.Attributes)
			{
				found = false;
				foreach (ICVAttribute TmpAttribute in toSrc.Attributes)
				{
					attrToCopy = TmpAttribute;
					if (TmpAttribute.FieldName == Attribute.FieldName)
					{
						TmpAttribute.Decimals = Attribute.Decimals;
						TmpAttribute.Description = Attribute.Description;
						TmpAttribute.Category = Attribute.Category;
						TmpAttribute.IsBoolean = Attribute.IsBoolean;
						found = true;
					}
				}
				if (!found)
				{
					fieldProps = new CVFieldProps(Attribute.FieldName,Attribute.FieldProps.DataType);
					fieldProps.AliasName = Attribute.FieldProps.AliasName;
					fieldProps.Editable = Attribute.FieldProps.Editable;
					fieldProps.Required = Attribute.FieldProps.Required;
					fieldProps.IsNullable = Attribute.FieldProps.IsNullable;
					attrToCopy = new CVAttribute(this.Analysis,Attribute.Name,Attribute.Category,Attribute.Description,Attribute.Units,Attribute.FormulaString,toLayer.ID,fieldProps,false);
					attrToCopy.IsBoolean = Attribute.IsBoolean;
					attrToCopy.Decimals = Attribute.Decimals;
					attrToCopy.Description = Attribute.Description;
					toSrc.Attributes.Add(attrToCopy);
			
				}
			}
		}

		private void FixCommonLayers(ArrayList CommonLayers, ICVDataset LayerSource)
		{
			FixCommonLayers(CommonLayers, LayerSource, true);
		}

		/// <summary>
		/// With one layer, and when asked, its attributes are deleted and the source is disposed
		/// and unregistered, leaving the layer with no dataset. With more, the layer at index 1
		/// takes over the attributes; when the list comes from GetCommonLayers(layer), index 0 is
		/// the layer itself. For example [A, B, C] hands A's shared attributes to B.
		/// </summary>
		private void FixCommonLayers(ArrayList CommonLayers, ICVDataset LayerSource, bool bClearSourceIfOne)
		{
			ICVLayer Layer = null;
			switch (CommonLayers.Count)
			{
				case 0:
					throw new AnalysisException("??Common Layers is empty");
				case 1:
					Layer = (ICVLayer) CommonLayers[0];
					if (bClearSourceIfOne)
					{
						DeleteAttributes(Layer);
						_LayerSources.Remove(LayerSource);
						LayerSource.Dispose();
						Layer.Dataset = null;
					}
					break;
				default:
					Layer = (ICVLayer) CommonLayers[1];
					foreach (ICVAttribute Attribute in Layer.Attributes)
					{
						Attribute.Layer = Layer;
					}
					break;
			}
		}
		
		/// <summary>
		/// Null props give null; otherwise the first registered source whose props are Equal is
		/// returned, under the list's own lock.
		/// </summary>
		private ICVDataset FindLayerSource(ICVDatasetProps DatasetProps)
		{
			ICVDataset LayerSrc = null;
			ICVDatasetProps Props;

			if (DatasetProps != null)
			{
				lock(_LayerSources.SyncRoot)
				{
					foreach (ICVDataset src in _LayerSources)
					{
						Props = src.DatasetProps;
						if (Props != null && Props.Equals(DatasetProps))
						{
							LayerSrc = src;
							break;
						}
					}
				}
			}

			return LayerSrc;
		}

		/// <summary>
		/// Throws through GetSourceLayer when no layer has these props.
		/// </summary>
		private ArrayList GetAttributes(ICVDatasetProps DatasetProps)
		{
			// We can grab the first one because they all will have the same set
			ICVLayer Layer = GetSourceLayer(DatasetProps);
			return GetAttributes(Layer.ID);
		}
		/// <summary>
		/// Works on a copy; for a dynamic layer the attribute named "Shape" is moved to the front,
		/// and the loop stops right after the move so the changed list is not enumerated further.
		/// </summary>
		private ArrayList GetAttributes(Guid LayerID)
		{
			ICVLayer Layer = this[LayerID];
			ArrayList Attributes = new ArrayList(Layer.Attributes);
			if (Layer.IsDynamic)
			{
				foreach (ICVElement Attribute in Attributes)
				{
					if (Attribute.Name == "Shape")
					{
						Attributes.Remove(Attribute);
						Attributes.Insert(0, Attribute);
						break;
					}
				}
			}
			return Attributes;
		}

		#endregion

		/// <summary>
		/// An int key is an ArcLayerID and is turned into its layer first; an unknown ID becomes
		/// null.
		/// </summary>
		public override int IndexOf(object Key)
		{
			if (Key is int) Key = this[Key];
			return base.IndexOf (Key);
		}

		/// <summary>
		/// IDs start at 100000 and end one past the highest at or above that. With IDs 5, 100000
		/// and 100003 the result is 100004; with only 5 it is 100000.
		/// </summary>
		public int GetAvailableLayerID()
		{
			int ArcLayerID = 100000;
			foreach (ICVLayer Layer in this)
			{
				if (Layer.ArcLayerID >= ArcLayerID)
				{
					ArcLayerID = Layer.ArcLayerID + 1;
				}
			}
			return ArcLayerID;
		}
		
		/// <summary>
		/// Renames the map layer in the base scenario first, then this layer, and conforms every
		/// other scenario's map to the base. A case-insensitive match with the current name returns
		/// the current name without changes.
		/// </summary>
		public string RenameLayer(object Key, string NewName)
		{
			ICVLayer CVL = null;
			IBasicMap map = null;
			IBasicMap baseMap = null;

			// Try to get the CVLayer from the stored value first
			CVL = this[Key];

			if (CVL == null)
				return "";
			
			if (CVL.Name.ToLower() == NewName.ToLower())
				return CVL.Name;

			// Rename the ArcLayer
			try
			{
				int ArcLayerId = CVL.ArcLayerID;
				ArcHelper.RenameLayer(Analysis,
					  (IDataLayer)CVL.GetArcLayer(Analysis.Scenarios.BaseScenario.Name),
					  NewName,
					  false);

				// renaming the ArcLayer will call back and rename the CVLayer
				// (the value returned from ArcHelper is the actual name applied -- but
				// it may differ from CVL.Name if it was a dup and had "1" appended, etc.)
				NewName = RenameLayerWrapper(CVL.Name, NewName);

				baseMap = Analysis.Scenarios.BaseScenario.Map;

				// fix all the other scenarios
				foreach (ICVScenario scenario in Analysis.Scenarios)
				{
					if (scenario != Analysis.Scenarios.BaseScenario)
					{

						map = scenario.Map;

						ArcHelper.ConformDatasets(Analysis, map, baseMap, true);

						Analysis.Document.RefreshTOC(map);
					}
				}

			}
			catch (Exception e)
			{
				// Thrown and caught at once so the failure is shown in a dialog instead of
				// escaping; NewName is then returned as it stood when the failure happened.
				try{
					throw new CVApplicationException("Error renaming layer: " + CVL.Name, 
						                             e, 
						                             ecv_ErrorLevel.Critical);
				}catch (CVException newE){
					CVError.ShowError(Analysis.Application.FormsManager.AppWindow, newE);
				}
			}
			return NewName;
		}

		public void SetLayerDynamic(ICVLayer Layer)
		{
			SetLayerDynamic(Layer, true);
		}

		/// <summary>
		/// Does nothing if the layer is already in the requested state. The sharing layers are
		/// captured before the dataset is detached; the layer then gets a source from its map
		/// layer, takes over the old attribute properties, and the old source stays with any other
		/// sharers without being cleared.
		/// </summary>
		public void SetLayerDynamic(ICVLayer Layer, bool IsDynamic)
		{
			if (IsDynamic != Layer.IsDynamic)
			{
				ArrayList CommonLayers = new ArrayList(GetCommonLayers(Layer));
				ICVDataset OldSource = null;

				Layer.IsDynamic = IsDynamic;

				OldSource = Layer.Dataset;

				Layer.Dataset = null;
				SetLayerSource(Layer);
				CopyAttributeProperties(OldSource,Layer.Dataset,Layer);
				FixCommonLayers(CommonLayers, OldSource, false);
				
				// Dependents of the old attributes are relinked before formulas that use this
				// layer are updated.
				FixFormulas(OldSource);
				Analysis.RaiseComponentChanged(new ComponentEventArgs(Layer));
				UpdateFormulasForLinkedLayer(Layer, false);
			}
		}
		
		public void SetLayerLinked(ICVLayer layer, bool link, ICVScenario scenario)
		{
			// The name passed to SetIsLinked is empty when no scenario is given, while the linked
			// dataset below uses the active map name in that case.
			string mapName = scenario == null ? "" : scenario.Name;

			layer.SetIsLinked(link, mapName);

			if (link)
			{
				IDataLayer dataLayer = (IDataLayer)layer.GetArcLayer();

				AnalysisWorkspace ws = new AnalysisWorkspace(_Analysis);

				if (scenario == null)
					mapName = Analysis.ActiveMapName;
				else
					mapName = scenario.Name;

				// this causes the dataset to change.  This is what keeps it linked.
				ws.MakeLinkedDataset(dataLayer, mapName);

				// remove scenario definition expressions since they are not needed for linked layers.
				foreach (ICVScenario scen in _Analysis.Scenarios)
				{
					dataLayer = (IDataLayer)layer.GetArcLayer(scen.Name);
					ArcHelper.RemoveDefinitionExpression(dataLayer);
				}

				UpdateFormulasForLinkedLayer(layer, true);
			}
			else
			{
				// Unlinking goes through the analysis rather than changing the dataset here.
				_Analysis.MakeLayerDynamic(layer, false, false);
			}
		}

		public void SetLayerSource(ICVLayer Layer, string ScenarioName)
		{
			SetLayerSource(Layer, ScenarioName, null);
		}

		public void SetLayerSource(ICVLayer Layer)
		{
			SetLayerSource(Layer, "", null);
		}

		/// <summary>
		/// Binds Layer to the source matching DatasetProps, reading the props from the map layer
		/// when none are given; a failed read leaves the props null.
		/// </summary>
		public void SetLayerSource(ICVLayer Layer, string ScenarioName, ICVDatasetProps DatasetProps)
		{
			ICVDataset LayerSrc;

			if (DatasetProps == null)
			{
				try
				{
					DatasetProps = ArcHelper.GetLayerSource((IDataLayer)Layer.GetArcLayer(ScenarioName));
				}
				catch
				{
					DatasetProps = null; // we get in infinite loops without this??
				}
			}

			// First find out what sort of source my layer has.
			LayerSrc = FindLayerSource(DatasetProps);			// This is null for ad hoc (unprepared) shapefiles
		
			// A layer with no dataset reuses a matching source or gets a new registered one,
			// initialized only after it is attached.
			if (Layer.Dataset == null)
			{
				if (LayerSrc == null) // There is no current source, and this is something new
				{										 
					LayerSrc = new CVLayerSource(Analysis, DatasetProps);
					_LayerSources.Add(LayerSrc);
					Layer.Dataset = LayerSrc;
					LayerSrc.Init();
				}
				else
				{
					Layer.Dataset = LayerSrc;
				}
			}
			else
			{
				// The old source needs to be cast off					
				if (LayerSrc == null)
				{
					// A shared source is split off: the layer gets a new source with copied
					// attribute properties and dependents are relinked. A sole user keeps its
					// source, which takes the new props and is re-initialized.
					if (Layer.Dataset.Layers.Count > 1) // Need to make a new source, if this is the only one, no biggie.
					{
						// There is no current source, and this is something new
						CVLayerSource newSource = new CVLayerSource(Analysis, DatasetProps);	
						ICVDataset oldSource = Layer.Dataset;
						CopyAttributeProperties(Layer.Dataset,newSource, Layer);
						_LayerSources.Add(newSource);
						Layer.Dataset = newSource;
						newSource.Init();	
						// Fix formulas referencing those attributes
						FixFormulas(oldSource);
						Analysis.RaiseComponentChanged(new ComponentEventArgs(Layer));
					}
					else
					{
						Layer.SourceProps = DatasetProps;
						Layer.Dataset.Init();
					}
				}
				else
				{
					// The layer moves to the existing matching source; the old one is disposed and
					// unregistered once no layers remain on it. If it already uses that source,
					// nothing changes.
					if (LayerSrc != Layer.Dataset)
					{
						ICVDataset OldSource = Layer.Dataset;
						Layer.Dataset = LayerSrc;
						if (OldSource.Layers.Count == 0)
						{
							OldSource.Dispose();
							_LayerSources.Remove(OldSource);
						}
					}
				}
			}
		}
		
		/// <summary>
		/// The given layer always comes first, then every other layer with the same Dataset
		/// reference, including other layers with no dataset when this one has none;
		/// FixCommonLayers relies on this order.
		/// </summary>
		public ICollection GetCommonLayers(ICVLayer Layer)
		{
			ArrayList CommonLayers = new ArrayList();
	
			lock (SyncRoot){
				CommonLayers.Add(Layer);
				foreach (ICVLayer TempLayer in this){
					if (TempLayer != Layer && TempLayer.Dataset == Layer.Dataset) CommonLayers.Add(TempLayer);
				}
			}
			return CommonLayers;
		}

		/// <summary>
		/// Matches on SourceProps equality; null props give an empty list.
		/// </summary>
		public ICollection GetCommonLayers(ICVDatasetProps DatasetProps)
		{
			ArrayList CommonLayers = new ArrayList();
			if (DatasetProps != null)
			{
				lock (SyncRoot){
					foreach (ICVLayer TempLayer in this)
					{
						ICVDatasetProps Props = TempLayer.SourceProps;
						if (Props != null && Props.Equals(DatasetProps)) 
							CommonLayers.Add(TempLayer);
					}
				}
			}
			return CommonLayers;
		}

		/// <summary>
		/// Every matching layer shares the same dataset, so the first one is returned; throws when
		/// none matches.
		/// </summary>
		public ICVLayer GetSourceLayer(ICVDatasetProps DatasetProps)
		{
			// Get the layer, so we can get the dataset with all the attributes
			ArrayList CommonLayers = new ArrayList(GetCommonLayers(DatasetProps));
			if (CommonLayers.Count == 0)
			{
				throw new AnalysisException("??No CVLayer matches to the given DatasetProps");
			}
			return (ICVLayer) CommonLayers[0];
		}

		public ICVLayer this[object Key]
		{
			get 
			{
				// Ints are ArcLayerIDs, a map layer is resolved to its ID, a standalone table is
				// looked up by its name, and anything else goes to the base collection.
				if (Key is int)
				{
					return GetLayer(Convert.ToInt32(Key));
				}
				else if (Key is ILayer)
				{
					Key = ArcHelper.GetLayerId((ILayer)Key);
					return GetLayer(Convert.ToInt32(Key));
				}
				else if (Key is IStandaloneTable)
				{
					Key = ((IStandaloneTable)Key).Name;
					return (ICVLayer)base[Key];
				}
				else
				{
					return (ICVLayer)base[Key];
				}
			}
		}
		
		/// <summary>
		/// Adds the dataset to the map under a validated name; a table is then renamed from its
		/// dataset name to that name. Failures show a dialog and return null.
		/// </summary>
		public ICVLayer AddLayer(string Name, IDataset aDataset)
		{
			try{
				Name = GetValidName(Name);
				ArcHelper.AddLayer(Analysis,  Name, aDataset);

				if(aDataset.Type == esriDatasetType.esriDTTable) 
				{
					Name = RenameLayer((object)aDataset.Name, Name);
				}

				return this[Name];
			}
			catch (Exception e)
			{
				try{
					throw new CVApplicationException("Error creating new layer: " + Name, e);
				}catch (CVException newE){
					CVError.ShowError(Analysis.Application.FormsManager.AppWindow, newE);
				}
			}
			return null;
		}

		public ICVLayer NewLayer(string Name, ecv_GeometryType Geometry, bool Dynamic)
		{
			return NewLayer(Name, Geometry, Dynamic, false);
		}

		public ICVLayer NewLayer(string name, ecv_GeometryType geometry, bool dynamic, bool linked)
		{
			return CreateNewLayer(name, geometry, dynamic, linked);
		}

		/// <summary>
		/// The pending flags are set before ArcHelper.NewLayer and cleared after it and in finally,
		/// so a failure never leaves them on for later layers. The layer is made in the active map
		/// when it is a scenario, else in the base scenario.
		/// </summary>
		public ICVLayer CreateNewLayer(string Name, ecv_GeometryType Geometry, bool Dynamic, bool linked)
		{
			string Result;
			
			try
			{
				Name = GetValidName(Name);

				NewLayerDynamic = Dynamic;
				NewLayerIsLinked = linked;
				string mapName = null;
				if (Analysis.ActiveMapIsScenario)
				{
					mapName = Analysis.ActiveMapName;
				}
				else
				{
					mapName = Analysis.Scenarios.BaseScenario.Name;
				}

				Result = ArcHelper.NewLayer(Analysis, Name, Geometry, mapName, Dynamic, linked);

				NewLayerDynamic = false;
				NewLayerIsLinked = false;
				
				// An empty result means no layer was made; a returned name that differs other than
				// by case is renamed to the requested name.
				if (Result != "")
				{
					// In the case where the layer name was a dup, then we need to
					// get the name of the returned layer and rename it to what we want.
					if (!Result.ToLower().Equals(Name.ToLower()))
					{
						Name = RenameLayer((object)Result, Name);
					}

					return this[Name];
				}
				else
					return null;

			}
			catch (Exception e)
			{
				try{
					throw new CVApplicationException("Error creating new layer: " + Name, 
						e);
				}catch (CVException newE){
					CVError.ShowError(Analysis.Application.FormsManager.AppWindow, newE);
				}
			}
			finally
			{
				NewLayerDynamic = false;
				NewLayerIsLinked = false;
			}
			return null;
		}

		/// <summary>
		/// Removes the map layer with the delete prompt turned off. If that fails, the user decides
		/// whether to drop the layer from the analysis anyway. False is returned only when the
		/// outer block fails, for example when Key matches no layer.
		/// </summary>
		public bool RemoveLayer(object Key, bool DeleteFromGDB)
		{
			try
			{
				ICVLayer layer = this[Key];
				int ArcLayerID = layer.ArcLayerID;
				try
				{
					layer.NoDeletePrompt = true;
					ArcHelper.RemoveLayer(Analysis, ArcLayerID, layer.Name);
				}
				catch (Exception)
				{
					if (MessageBox.Show(Analysis.Application.FormsManager.AppWindow,
										"An error occured while removing the layer from the map.  Do you want to remove the layer from the analysis anyways?  This may cause problems in the future.",
										"Error Removing Layer",
										System.Windows.Forms.MessageBoxButtons.YesNo,
										System.Windows.Forms.MessageBoxIcon.Warning,
										System.Windows.Forms.MessageBoxDefaultButton.Button1) == System.Windows.Forms.DialogResult.Yes)
					{
						RemoveLayerWrapper(Key);
					}
				}
			}
			catch (Exception e)
			{
				try
				{
					throw new CVApplicationException("Error deleting layer: " + Key.ToString(), e);
				}
				catch (CVException newE)
				{
					CVError.ShowError(Analysis.Application.FormsManager.AppWindow, newE);
				}
				return false;
			}
			return true;
		}

		public ICVLayer NewLayerWrapper (string LayerName, int ArcLayerID, ICVDatasetProps DSProps)
		{
			return NewLayerWrapper(LayerName, ArcLayerID, DSProps, false);
		}

		public ICVLayer NewLayerWrapper (string LayerName, int ArcLayerID, ICVDatasetProps DSProps, bool IsDynamic)
		{
			// A pending dynamic flag can force the layer dynamic but never clears a requested one.
			if (NewLayerDynamic) IsDynamic = true;

			bool link = NewLayerIsLinked;
			
			return NewLayer(LayerName, ArcLayerID, DSProps, IsDynamic, link);
		}

		/// <summary>
		/// Removes only from this collection; false when Key matches no layer.
		/// </summary>
		public bool RemoveLayerWrapper(object Key)
		{
			ICVLayer CVL =  null;
			CVL = this[Key];
			if (CVL != null)
			{
				DeleteLayer(CVL.Name);
				return true;
			}
			return false;
		}
		
		/// <summary>
		/// Renames only in this collection, leaving the map layer as it is.
		/// </summary>
		public string RenameLayerWrapper(object Key, string NewName)
		{
			return RenameIt(this[Key], NewName);
		}

		public bool HasDynamicLayers
		{
			get
			{
				lock (SyncRoot)
				{
					foreach (ICVLayer Layer in this)
					{
						if (Layer.IsDynamic) return true;
					}
				}
				return false;
			}
		}

		public ICollection DynamicLayers
		{
			get
			{
				ArrayList c = new ArrayList();
				lock (SyncRoot)
				{
					foreach (ICVLayer Layer in this)
					{
						if (Layer.IsDynamic) c.Add(Layer);
					}
				}
				return c;
			}
		}


		/// <summary>
		/// Only layers are accepted; anything else throws ArgumentException.
		/// </summary>
		public override void Add(ICVAnalysisComponent Item)
		{
			if (!(Item is ICVLayer)) throw new ArgumentException();
			base.Add(Item);
			Analysis.RaiseComponentAdded(new ComponentEventArgs(Item));
		}

		public override void Remove(object Key)
		{
			ICVLayer Layer = null;
			// The layer is fetched before removal so the event can carry it; an unmatched key
			// raises no event.
			Layer = (ICVLayer)base[Key];
			base.Remove (Key);
			if (Layer != null)
			{
				Analysis.RaiseComponentRemoved(new ComponentEventArgs(Layer));
			}
		}
	}
}
