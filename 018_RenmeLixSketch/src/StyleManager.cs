using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Windows.Forms;
using System.Xml;
using ESRI.ArcGIS.Editor;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.esriSystem;
using RenmeLix.Analysis;
using RenmeLix.Utility;

namespace RenmeLix.Sketch
{
	/// <summary>
	/// Responsible loading, saving, maintaining, and tracking changes to style information
	/// </summary>
	public partial class StyleManager
	{
		public StyleManager()
		{
			this._allStyles=new Dictionary<string, StyleCollection>();
			this._selectedStyles=new StyleCollection();
		}

		#region Private variables
		/// <summary>
		/// Maps a layer's ID, as a Guid string, to that layer's styles. Styles are saved under
		/// these keys, so the key format must stay the one that new Guid(...) can parse back.
		/// </summary>
		public Dictionary< string,StyleCollection> _allStyles;
		
		private ICVAnalysis _analysis;
		private IEditEvents5_Event _editEvents5;
		private IEditor3 _editor;
		/// <summary>
		/// Set while this class changes edit templates itself, so the editor events it raises are
		/// not handled a second time as user edits.
		/// </summary>
		private bool _ignoreEvents;
		/// <summary>
		/// Set while a batch of styles is added, so AddStylesToLayer does not refresh the map once
		/// per style.
		/// </summary>
		private bool _ignoreRaiseChanged;
		private StyleCollection _selectedStyles; 
		#endregion

		#region Public and private methods
		public void Start(ICVAnalysis analysis)
		{
			this._analysis=analysis;
			// FindExtensionByCLSID returns the editor extension, and the "as" cast leaves null if
			// it is not IEditor3. The cast on the next line then throws.
			this._editor=((IApplication)this._analysis.Application.Application).FindExtensionByCLSID(ArcID.EditorExtension) as IEditor3;
			this._editEvents5=(IEditEvents5_Event)this._editor;
			this._ignoreEvents=false;

			//the handlers that we need to the events we are interested in
			this.AddEventHandlers();
		}
		
		public void Shutdown()
		{
			this.RemoveEventHandlers();
		}

		/// <summary>
		/// Load style information from style collection
		/// </summary>
		/// <param name="settings"></param>
		/// <returns></returns>
		public bool Load(IDictionary settings)
		{
			string xmlStyle, layerGuid;
			StyleCollection _styles;

			// Current settings keep all styles in a nested table under "Styles". Older settings
			// stored the layer IDs as top-level keys.
			if (settings.Contains("Styles"))
			{
				//get around IAO bug where settings being restored by layers are converted to hashtables
				System.Collections.Hashtable styles=(Hashtable)settings["Styles"];
				foreach(DictionaryEntry entry in styles)
				{
					layerGuid=entry.Key.ToString();
					xmlStyle=(string)entry.Value;

					_styles=new StyleCollection();
					XmlPersist.LoadFromXML(_styles, xmlStyle);

					// The indexer assigns, so a duplicate layer ID replaces the styles loaded
					// earlier.
					this._allStyles[layerGuid]=_styles;
				}
			}
			else
			{
				//handles legacy settings
				foreach(DictionaryEntry entry in settings)
				{
					layerGuid=(string)entry.Key;
					xmlStyle=(string)entry.Value;

					_styles=new StyleCollection();
					XmlPersist.LoadFromXML(_styles, xmlStyle);

					this._allStyles[layerGuid]=_styles;
				}
			}

			return true;
		}

		public void Save(IDictionary settings)
		{
			// Writes each layer's XML at the top level of settings, keyed by the layer Guid, not
			// under a "Styles" entry.
			foreach (KeyValuePair<string, StyleCollection> entry in this._allStyles)
			{
				var layerGuid=entry.Key;
				string xmlString=XmlPersist.SaveToXML(entry.Value);

				settings[layerGuid]=xmlString;
			}
		}

		/// <summary>
		/// delete styles that are no longer associated with any layers
		/// </summary>
		private void ValidateStyleLayerIds()
		{
			// Removals are collected first because removing from _allStyles while enumerating it
			// would invalidate the enumerator.
			ArrayList queuedRemovals=new ArrayList();
			foreach (KeyValuePair<string, StyleCollection> entry in this._allStyles)
			{
				// Throws FormatException if a stored key is not a Guid string.
				ICVLayer l=this._analysis.Layers[new System.Guid(entry.Key)];
				if(l==null)
				{
					queuedRemovals.Add(entry.Key);
				}
			}

			foreach(string id in queuedRemovals)
			{
				try
				{
					this._allStyles.Remove(id);
				}
				catch(Exception)
				{
				}
			}
		}

		/// <summary>
		/// Ensure each style references a template, and every
		/// template has a corresponding style
		/// </summary>
		/// <returns></returns>
		private bool MatchEditTemplatesToStyles()
		{
			ICVLayer cvLayer;
			ILayer layer;
			IEditTemplate editTemplate;
			IEditTemplateManager editTemplateMgr;

			bool changes=false;
			
			foreach(KeyValuePair<string, StyleCollection> styleSet in this._allStyles)
			{
				try
				{
					// Layers with no styles are skipped and no templates are created for them.
					if(styleSet.Value.Count>0)
					{
						cvLayer=this._analysis.Layers[new System.Guid(styleSet.Key)];
						if(cvLayer!=null)
						{
							layer=cvLayer.GetArcLayer() as ILayer;
							if(layer!=null)
							{
								editTemplateMgr=EditTemplateUtilities.GetEditTemplateManager(layer);
								foreach(Style style in styleSet.Value)
								{
									editTemplate=EditTemplateUtilities.GetEditTemplate(editTemplateMgr, style.Name);
									// Creating or changing templates below raises editor events.
									// The flag keeps those events from changing styles again.
									this._ignoreEvents=true;
									if(editTemplate!=null) 
									{
										if(editTemplate.Layer==null)
											editTemplate.Layer=layer;	//this happens when layers are duplicated

										if(this.SyncEditTemplateToStyle(editTemplate, style, style.FieldNames))
										{
											changes=true;
										}
									}
									else
									{
										//template doesn't exist. Create one.
										this.SyncEditTemplateToStyle(style, style.FieldNames, cvLayer);
										// A missing template is always created, so this counts as
										// a change even when no default value differs.
										changes=true;												
									}
									this._ignoreEvents=false;
								}
							}
						}
					}
				}
				catch(Exception)
				{
				}
			}

			return changes;
		}


		/// <summary>
		/// Adds a style for any template that doesn't currently have a corresponding style.
		/// </summary>
		private void MatchStylesToEditTemplates()
		{
			IEditTemplateManager editTemplateMgr;
			IEditTemplate editTemplate;
			Style tempStyle;
			IFeatureLayer arcLayer;

			foreach(ICVLayer cvLayer in this._analysis.Layers)
			{
				try
				{
					arcLayer=cvLayer.GetArcLayer() as IFeatureLayer;
					if(arcLayer!=null)
					{
						editTemplateMgr=EditTemplateUtilities.GetEditTemplateManager(arcLayer);
						if(editTemplateMgr!=null)
						{
							//create a new style for all templates that don't have a
							//a style counterpart
							for(int j=0; j<editTemplateMgr.Count; j++)
							{
								editTemplate=editTemplateMgr.get_EditTemplate(j);
								// GetStyles creates an empty collection for a layer that has none,
								// so this check also registers the layer in _allStyles.
								if(!this.GetStyles(cvLayer).Contains(editTemplate.Name))
								{
									tempStyle=new Style(editTemplate.Name, Util.GetGeometryType(arcLayer));
									tempStyle.SyncToEditTemplate(editTemplate, arcLayer.FeatureClass.Fields);
									// false: the style was just built from this template, so the
									// template does not need syncing back.
									this.AddStyleToLayer(cvLayer, tempStyle, false);
								}
							}
						}
					}
				}
				catch(Exception)
				{
				}
			}
		}


		#endregion

		#region events
		public delegate void StyleEventHandler(object sender, StyleEventArgs e);

		public event StyleEventHandler StyleChanged;

		public delegate void StylesEventHandler(object sender, StylesEventArgs e);

		public event StylesEventHandler StylesAdded;

		public event StylesEventHandler StylesRemoved;

		public event StylesEventHandler StylesChanged;

		private void Application_AnalysisLoaded(object sender, AnalysisEventArgs e)
		{
			// Order matters: orphaned styles are removed first, so template matching only runs on
			// layers that still exist.
			this.ValidateStyleLayerIds();
			// Suppresses one refresh per added style while templates are matched. A single refresh
			// follows below if needed.
			this._ignoreRaiseChanged=true;
			bool changedStyles=this.MatchEditTemplatesToStyles();
			this.MatchStylesToEditTemplates();
			
			string [] keys=new string[this._allStyles.Keys.Count];
			this._allStyles.Keys.CopyTo(keys,0);
			// Templates may have been created or reordered by the matching, so the cached template
			// indices are rebuilt for every layer.
			this.ResetStoredTemplateIndices(keys);

			if(changedStyles) 
			{
				//changes could be made when the style and edit templates are matched
				this.RaiseContentsChanged();
			}
			this._ignoreRaiseChanged=false;
		}

		private void _analysis_ComponentRemoved(object sender, RenmeLix.Analysis.ComponentEventArgs e)
		{
			if(e.ComponentType==ecv_ComponentType.Layer)
			{
				//a layer was removed
				if(this._allStyles.ContainsKey(e.Component.ID.ToString()))
				{
					//and we have styles on that layer
					StyleCollection removedSC=this._allStyles[e.Component.ID.ToString()];
					this._allStyles.Remove(e.Component.ID.ToString());

					if(this.StylesRemoved!=null)
					{
						this.StylesRemoved(this, new StylesEventArgs(e.Layer, removedSC));
					}
				}
			}
			else if (e.ComponentType==ecv_ComponentType.Attribute)
			{
				//an attribute has been removed
				ICVAttribute attribute=e.Component as ICVAttribute;
				if(attribute!=null)
				{
					if(this._allStyles.ContainsKey(attribute.Layer.ID.ToString()))
					{
						//and we have styles on that layer
						StyleCollection modifiedSC = this._allStyles[attribute.Layer.ID.ToString()];
						foreach (Style style in modifiedSC)
						{
							// Removes the field from every style on the layer. The event is only
							// raised if the layer still has an ArcGIS layer.
							style.RemoveField(attribute.FieldName);
						}

						if(this.StylesChanged!=null && attribute.Layer.GetArcLayer()!=null)
						{
							this.StylesChanged(this, new StylesEventArgs(attribute.Layer, modifiedSC));
						}
					}
				}
			}
		}

		

		private void _analysis_ComponentRenamed(object sender, ComponentRenamedEventArgs e)
		{
			if(e.ComponentType==ecv_ComponentType.Attribute)
			{
				if(this._allStyles.ContainsKey(e.Attribute.Layer.ID.ToString()))
				{
					if(this.StylesChanged!=null)
					{
						this.StylesChanged(sender, new StylesEventArgs(e.Attribute.Layer, this._allStyles[e.Attribute.Layer.ID.ToString()]));
					}	
				}
			}
		}

		/// <summary>
		/// Clears every style's cached state. A StylesChanged event fires for each layer, and the
		/// layer can be null if it is no longer in the analysis.
		/// </summary>
		private void _analysis_MapContentsChanged()
		{
			StyleCollection sc;
			ICVLayer cvLayer;

			//invalidate everything
			foreach(string id in this._allStyles.Keys)
			{
				sc=this._allStyles[id];
				foreach(Style s in sc)
					s.Invalidate();

				if(this.StylesChanged!=null)
				{
					cvLayer=this._analysis.Layers[new System.Guid(id)];
					this.StylesChanged(this, new StylesEventArgs(cvLayer, sc));
				}
			}
		}

		/// <summary>
		/// Triggered when edittemplates are removed from the map
		/// </summary>
		/// <param name="editTemplates"></param>
		private void _editEvents5_OnTemplatesRemoved(IArray editTemplates)
		{
			// The templates are being removed by RemoveStylesFromLayer, which has already removed
			// the styles.
			if(this._ignoreEvents)
				return;

			int templateIndex;
			IEditTemplate editTemplate;
			ICVLayer cvLayer;
			Style style;
			StyleCollection removedStyles;
			Dictionary<string,StyleCollection> styleDict=new Dictionary<string,StyleCollection>();

			for(int i=0; i<editTemplates.Count; i++)
			{
				editTemplate=(IEditTemplate)editTemplates.get_Element(i);
				templateIndex=ArcHelper.GetLayerId(editTemplate.Layer);
				// The layer is looked up by the index from ArcHelper.GetLayerId, not by name.
				cvLayer=this._analysis.Layers[templateIndex];
				
				string layerID=cvLayer.ID.ToString();
				// The dictionary indexer throws KeyNotFoundException if the layer has no entry, so
				// the null check below does not catch a missing layer.
				StyleCollection sc=this._allStyles[layerID];
				if(sc!=null)
				{
					style=sc[editTemplate.Name];
					if(style!=null)
					{
						if(styleDict.ContainsKey(layerID))
						{
							removedStyles=styleDict[layerID];
						}
						else
						{
							removedStyles=new StyleCollection();
							styleDict[layerID]=removedStyles;
						}
						removedStyles.Add(style);
						sc.Remove(style);
					}
				}
			}

			string[] keys=new string[styleDict.Keys.Count];
			styleDict.Keys.CopyTo(keys, 0);
			// Removing styles shifts template positions, so the cached indices are rebuilt before
			// listeners are told.
			this.ResetStoredTemplateIndices(keys);

			this.RaiseContentsChanged();

			if(this.StylesRemoved!=null)
			{
				foreach(string layerID in styleDict.Keys)
				{
					this.StylesRemoved(this, new StylesEventArgs(this._analysis.Layers[new Guid(layerID)], styleDict[layerID]));
				}
			}
		}

		/// <summary>
		/// Triggered when the name or default values of an edit template are changed
		/// </summary>
		/// <param name="editTemplate"></param>
		private void _editEvents5_OnTemplateModified(IEditTemplate editTemplate)
		{
			//don't respond to internal style events
			if(this._ignoreEvents)
				return;

			// Finds the layer by name, so two layers with the same name resolve to the same layer.
			string layerId=this._analysis.Layers[editTemplate.Layer.Name].ID.ToString();
			if(this._allStyles.ContainsKey(layerId))
			{
				IEditTemplateManager etMgr=EditTemplateUtilities.GetEditTemplateManager(editTemplate.Layer);
				StyleCollection styleCollection=this._allStyles[layerId];
				string newName;

				Style currentStyle=styleCollection[editTemplate.Name];
				if(currentStyle!=null) 
				{
					// The user keeps being asked for a new name until the template's name is
					// unique on its layer.
					while(EditTemplateUtilities.HasDuplicateEditTemplateName(editTemplate))
					{
						newName=StandardDialogs.ChooseUniqueStyleName(this._analysis.Application.FormsManager.AppWindow, 
							styleCollection, editTemplate.Layer.Name, editTemplate.Name, false);
						editTemplate.Name=newName;
						currentStyle=styleCollection[editTemplate.Name];
					}
				}

				// No style matches the new name, so the template was renamed. The style is found
				// by the template's position instead.
				if(currentStyle==null)
				{
					//if name can't be found, assume it has been modified...retrieve the template by index.
					//first create a list of the style names that are not present in the template list...
					//then use this to create a unique name. Since the style count and this template count are
					//the same, we know for sure that there are enough unmatched styles for this set of templates
					//so the rename operation is guranteed to work.
					ArrayList unusedStyleNames=new ArrayList();
					foreach(Style s in styleCollection)
					{
						unusedStyleNames.Add(s.Name);
					}
					IEditTemplate tempTemplate;
					for(int i=0; i<etMgr.Count; i++)
					{
						tempTemplate=etMgr.get_EditTemplate(i);
						if(tempTemplate==editTemplate)
						{
							// Relies on the styles keeping the same order as the layer's
							// templates.
							currentStyle=styleCollection.GetByIndex(i);
							//if the index changes, ensure the name didn't cause problems
							if(currentStyle!=null && currentStyle.Name==editTemplate.Name)
							{
								// A style found by index whose name already equals the template's
								// name belongs to a different template, so it is not reused.
								currentStyle=null;
							}
						}
						else if(styleCollection[tempTemplate.Name]!=null)
						{
							unusedStyleNames.Remove(tempTemplate.Name); 
						}
					}

					if(currentStyle==null)
					{
						// Throws if no unused name is left.
						currentStyle=styleCollection[(string)unusedStyleNames[0]];
					}
				}

				if(currentStyle!=null)
				{
					// The comparison ignores case, so a rename that only changes letter case does
					// not update the style's name.
					if(string.Compare(currentStyle.Name, editTemplate.Name, true)!=0)
					{
						currentStyle.Name=editTemplate.Name;
					}
					currentStyle.SyncToEditTemplate(editTemplate);
					RaiseContentsChanged();

					//fire event
					if(this.StyleChanged!=null)
					{
						this.StyleChanged(this, new StyleEventArgs(this._analysis.Layers[editTemplate.Layer.Name], currentStyle));
					}
				}
			}
		}

		/// <summary>
		/// Triggered when an editTemplate is added to the map
		/// </summary>
		/// <param name="editTemplates"></param>
		private void _editEvents5_OnTemplatesAdded(IArray editTemplates)
		{
			if(this._ignoreEvents)
				return;
			
			IEditTemplate editTemplate;
			Style templateStyle;
			ICVLayer cvLayer;
			StyleCollection sc;
			string newName;

			ArrayList updatedLayerIDs=new ArrayList();
			// Each added template adds one style. Map refreshes are held until the whole batch is
			// done.
			this._ignoreRaiseChanged=true;
			for(int i=0; i<editTemplates.Count; i++)
			{
				editTemplate=(IEditTemplate)editTemplates.get_Element(i);
				cvLayer=this._analysis.Layers[editTemplate.Layer.Name];
				sc=this.GetStyles(cvLayer);
				// The user is asked again until the template's name is new on the layer. Names
				// must be unique because styles are found by name.
				while(sc.Contains(editTemplate.Name))
				{
					newName=StandardDialogs.ChooseUniqueStyleName(this._analysis.Application.FormsManager.AppWindow, 
						sc, cvLayer.Name, editTemplate.Name, false);
					editTemplate.Name=newName;
				}

				templateStyle=new Style(editTemplate.Name, ((IFeatureLayer)editTemplate.Layer).FeatureClass.ShapeType);
				templateStyle.SyncToEditTemplate(editTemplate);
				this.AddStyleToLayer(cvLayer, templateStyle, false);

				if(!updatedLayerIDs.Contains(cvLayer.ID.ToString())) 
				{
					updatedLayerIDs.Add(cvLayer.ID.ToString());
				}
			}
			// Every layer that gained templates gets its cached indices rebuilt before a single
			// refresh.
			this.ResetStoredTemplateIndices((string[])updatedLayerIDs.ToArray(typeof(string)));
			this.RaiseContentsChanged();
			this._ignoreRaiseChanged=false;
		}

		/// <summary>
		/// Calculates the edit template index for the styles in the list
		/// </summary>
		/// <param name="layerIDs"></param>
		private void ResetStoredTemplateIndices(string[] layerIDs)
		{
			IEditTemplateManager etMgr;
			Style style;
			ICVLayer cvLayer;
			StyleCollection sc;

			foreach(string layerID in layerIDs)
			{
				cvLayer=this._analysis.Layers[new Guid(layerID)];
				// The dictionary indexer throws if a layer ID has no styles entry.
				sc=this._allStyles[layerID];
				if(cvLayer!=null && sc.Count>0)
				{
					etMgr=EditTemplateUtilities.GetEditTemplateManager((ILayer)cvLayer.GetArcLayer());
					if(etMgr!=null)
					{
						for(int i=0; i<etMgr.Count; i++)
						{
							style=sc[etMgr.get_EditTemplate(i).Name];
							if(style!=null)
								style.EditTemplateIndex=i;
						}
					}
				}
			}
		}
	
		#endregion


		#region Style management
		public StyleCollection GetStyles(ICVLayer layer)
		{
			StyleCollection sc;
			string layerID=layer.ID.ToString();

			//if a collection doesn't exist for the specified layer, create one
			if(!this._allStyles.ContainsKey(layerID))
			{
				sc=new StyleCollection();
				this._allStyles[layerID]=sc;
			}
			else
			{
				sc=this._allStyles[layerID];
			}

			return sc;;
		}

		public Style GetStyle(IEditTemplate editTemplate)
		{
			Style s=null;

			if (editTemplate==null || editTemplate.Layer==null)
				return null;

			// Finds the layer by name. If a layer with that name is not found, the layer argument
			// passed to GetStyles is null.
			StyleCollection scLayer=this.GetStyles(this._analysis.Layers[editTemplate.Layer.Name]);
			if(scLayer!=null)
			{
				s=scLayer[editTemplate.Name];

				//since template names can change, fall back on index
				if(s==null)
				{
					int index=EditTemplateUtilities.GetEditTemplateIndex(editTemplate);
					if(index>=0)
					{
						s=scLayer.GetByIndex(index);
					}
					if(s!=null)
					{
						s.Name=editTemplate.Name;	//update the name
					}
				}
			}
			
			return s;
		}

		#endregion

		#region Current Style helpers

		/// <summary>
		/// Temporarily caches the set of styles that are currently selected
		/// </summary>
		public StyleCollection CurrentStyles
		{
			get
			{
				return this._selectedStyles;
			}
			set
			{
				this._selectedStyles=value;
			}
		}
		#endregion
		#region Style update helpers
		/// <summary>
		/// Changes the name of a specified style, and updates feature templates to match
		/// </summary>
		/// <param name="style"></param>
		/// <param name="newName"></param>
		public void RenameStyle(ICVLayer cvLayer, Style style, string newName)
		{
			// The template is looked up by the old name before the style is renamed. If the name
			// is not found, the stored template index is used.
			IEditTemplate editTemplate=EditTemplateUtilities.GetEditTemplate(cvLayer, style.Name);
			if(editTemplate==null)
				editTemplate=EditTemplateUtilities.GetEditTemplateByIndex(cvLayer.GetArcLayer() as ILayer,style.EditTemplateIndex);

			style.Name=newName;
			if(editTemplate!=null)
			{
				editTemplate.Name=newName;
				// Marked as modified while events are ignored, so OnTemplateModified does not
				// rename the style a second time.
				this.RaiseEditTemplateModified(editTemplate);
			}

			//fire event
			if(this.StyleChanged!=null)
			{
				this.StyleChanged(this, new StyleEventArgs(cvLayer, style));
			}
		}

		/// <summary>
		/// Stores the style information referenced in the selected template along with the
		/// recorded edit
		/// </summary>
		/// <param name="style"></param>
		/// <param name="shape"></param>
		/// <param name="attributes"></param>
		public void StoreStyle(Style style, IGeometry shape, AttributeSet attributes)
		{
			if(shape!=null)
				style.Shape=shape;

			string[] names;
			object[] values;

			attributes.GetAllProperties(out names, out values);
			// The fields are cleared first, so only the fields in attributes remain in the style.
			style.ClearFields();
			style.SetValues(names, values);

			foreach(string fieldName in attributes.IncludeField.Keys)
			{
				style.SetFieldIncluded(fieldName, attributes.IncludeField[fieldName]);
			}

			// A non-null result means a template was found or created. The map is refreshed in
			// that case, whether or not any values changed.
			if(this.SyncEditTemplateToStyle(style, attributes.Names)!=null)
				this.RaiseContentsChanged();

			//fire event
			if(this.StyleChanged!=null)
			{
				// No layer is passed, so handlers must allow a null Layer here.
				this.StyleChanged(this, new StyleEventArgs(null, style));
			}
		}
		
		/// <summary>
		/// Applies the current styles in the style group to 
		/// the associated group of graphic elements
		/// </summary>
		/// <param name="styleGroup"></param>
		public void ApplyStyleToGroup(StyleGroup styleGroup)
		{
			styleGroup.ApplyToGroup();

			//update any templates associated with the style
			foreach(Style s in styleGroup.Styles)
			{
				this.SyncEditTemplateToStyle(s, styleGroup.FieldNames);
			}
		}  

		/// <summary>
		/// Adds a single style to a specified layer
		/// </summary>
		/// <param name="layer"></param>
		/// <param name="style"></param>
		/// <param name="syncEditTemplate"></param>
		public void AddStyleToLayer(ICVLayer layer, Style style, bool syncEditTemplate)
		{
			StyleCollection sc=new StyleCollection();
			sc.Add(style);
			// addNewFields is always false, so fields in the style that the layer lacks are never
			// created here.
			AddStylesToLayer(layer, sc, false, syncEditTemplate);
		}

		/// <summary>
		/// Adds a collection of styles to a specified layer
		/// </summary>
		/// <param name="layer"></param>
		/// <param name="styles"></param>
		public void AddStylesToLayer(ICVLayer layer, StyleCollection styles)
		{
			AddStylesToLayer(layer, styles, false, true);
		}

		public void AddStylesToLayer(ICVLayer layer, StyleCollection styles, bool addNewFields, bool syncEditTemplates)
		{
			StyleCollection layerStyles=this.GetStyles(layer);
			StyleCollection newStyles=new StyleCollection();
			StyleCollection modifiedStyles=new StyleCollection();
			int templateIndex;

			IEditTemplate temp;

			//add new fields to the layer
			if(addNewFields)
			{
				int length;
				ecv_FieldType type=ecv_FieldType.String;
				Dictionary<string,FieldType> types=styles.GetFieldTypes();
				foreach(string name in styles.GetAllFields())
				{
					if(layer.Attributes.GetByFieldName(name)==null)
					{
						// -1 means the field type cannot be created as a layer attribute. The
						// field is then removed from the styles.
						length=-1;
						// Throws KeyNotFoundException if GetFieldTypes has no entry for a field
						// name.
						switch(types[name])
						{
							case FieldType.String:
							case FieldType.Unknown:
								type=ecv_FieldType.String;
								// A string field is made as long as the longest value in the
								// styles.
								length=styles.GetMaxFieldLength(name);
								break;
							case FieldType.Double:
							case FieldType.Float:
							case FieldType.Integer:
							case FieldType.Short:
								type=ecv_FieldType.Double;
								length=0;
								break;
						}

						if(length>=0)
						{
							//create the field
							ICVAttribute att=layer.Attributes.NewAttribute(name, type, null, length, true);
							if(att==null)
								styles.RemoveField(name);
							else if(att.FieldName!=name)
								styles.RenameField(name, att.FieldName);
						}
						else
						{
							//can't create field
							styles.RemoveField(name);
						}
					}
				}
			}

			//we don't need dynamic layers to be saved/exported so remove scenario field
			if(layer.IsDynamic)
			{
				styles.RemoveField(AnalysisWorkspace.ScenarioFieldName);
			}

			//separate new styles from modified styles
			foreach(Style style in styles)
			{
				// A style already on the layer counts as modified, not added, so it is never added
				// a second time.
				if(layerStyles.Contains(style))
				{
					modifiedStyles.Add(style);
				}
				else
				{
					layerStyles.Add(style);
					newStyles.Add(style); 
				}

				//sync templates only if necessary
				if(syncEditTemplates)
				{
					temp=this.SyncEditTemplateToStyle(style, null, layer);
				}
				else
				{
					temp=EditTemplateUtilities.GetEditTemplate(layer, style.Name);
				}

				if(temp!=null)
				{
					templateIndex=EditTemplateUtilities.GetEditTemplateIndex(temp);
					style.EditTemplateIndex=templateIndex;
				}
			}

			// Skipped during batches. The batch owner refreshes the map once at the end.
			if(!this._ignoreRaiseChanged) this.RaiseContentsChanged();

			//fire specific events
			if(this.StylesAdded!=null && newStyles.Count>0)
			{
				this.StylesAdded(this, new StylesEventArgs(layer, newStyles));
			}
			if(this.StylesChanged!=null && modifiedStyles.Count>0)
			{
				this.StylesChanged(this, new StylesEventArgs(layer, modifiedStyles));
			}
		}

		/// <summary>
		/// Removes the styles from the specified layer.
		/// </summary>
		/// <param name="layer"></param>
		/// <param name="styles"></param>
		public void RemoveStylesFromLayer(ICVLayer layer, StyleCollection styles)
		{
			StyleCollection layerStyles=this.GetStyles(layer);

			// The templates removed below raise OnTemplatesRemoved, which would otherwise remove
			// the styles again and report them twice.
			this._ignoreEvents=true;	//turn off events that this raises
			
			IEditTemplate editTemplate;
			bool changes=false;
			foreach(Style style in styles)
			{
				// The style is removed by name, so any style on the layer with that name is
				// removed.
				layerStyles.Remove(style.Name);
				editTemplate=EditTemplateUtilities.GetEditTemplate(layer, style.Name);
				if(editTemplate!=null)
				{
					this.RemoveEditTemplate(editTemplate);
					changes=true;
				}
			}
			if(changes) 
				this.RaiseContentsChanged();

			//index calculation is cached, so need to reset.
			this.ResetStoredTemplateIndices(new string[] {layer.ID.ToString()});

			this._ignoreEvents=false;

			//fire event
			if(this.StylesRemoved!=null)
			{
				this.StylesRemoved(this, new StylesEventArgs(layer, styles));
			}
		}

		/// <summary>
		/// Simple wrapper that removes a single styles by passing it to the 
		/// multi-style method.
		/// </summary>
		/// <param name="layer"></param>
		/// <param name="style"></param>
		public void RemoveStyleFromLayer(ICVLayer layer, Style style)
		{
			StyleCollection sc=new StyleCollection();
			sc.Add(style);
			this.RemoveStylesFromLayer(layer, sc);
		}
		#endregion

		#region EditTemplate updating methods
		/// <summary>
		/// Update the storage of values within the style
		/// </summary>
		/// <param name="style"></param>
		/// <param name="modifiedFields"></param>
		private IEditTemplate SyncEditTemplateToStyle(Style style, string[] modifiedFields)
		{
			IEditTemplate editTemplate=null;

			// Finds the layer that owns the style by searching every collection. A style that no
			// layer owns gets no template.
			string layerId="";
			foreach(string id in this._allStyles.Keys)
			{
				if(this._allStyles[id].Contains(style))
				{
					layerId=id;
					break;
				}
			}

			if(layerId!="") 
			{
				ICVLayer cvLayer=this._analysis.Layers[new Guid(layerId)];
				editTemplate=this.SyncEditTemplateToStyle(style, modifiedFields, cvLayer);
			}
			
			return editTemplate;
		}
		private IEditTemplate SyncEditTemplateToStyle(Style style, string[] modifiedFields, ICVLayer cvLayer)
		{
			IEditTemplate editTemplate=null;

			if(cvLayer!=null) 
			{
				editTemplate=EditTemplateUtilities.GetEditTemplate(cvLayer, style.Name);
				//associate style with the current template
				this._ignoreEvents=true;
				if(editTemplate==null)
				{
					editTemplate=EditTemplateUtilities.CreateEditTemplate((ILayer)cvLayer.GetArcLayer(), style.Name);
					this.AddEditTemplate(editTemplate);
				}

				// No list of changed fields means every field in the style is synced.
				if(modifiedFields==null || modifiedFields.Length==0)
					modifiedFields=style.FieldNames;
				
				this.SyncEditTemplateToStyle(editTemplate, style, modifiedFields);
				this._ignoreEvents=false;
			}
			
			return editTemplate;
		}

		/// <summary>
		/// Copies the values of the specified fields from the style into the edit template's
		/// default values, clearing fields that the style doesn't include.
		/// </summary>
		/// <param name="editTemplate"></param>
		/// <param name="style"></param>
		/// <param name="modifiedFields"></param>
		/// <returns></returns>
		private bool SyncEditTemplateToStyle(IEditTemplate editTemplate, Style style, string[] modifiedFields)
		{
			// Calls into the template fire editor events. The flag keeps them from being handled
			// as user edits.
			this._ignoreEvents=true;

			IField field;

			bool changes=false;
			foreach(string fieldName in modifiedFields)
			{
				if(style.IsFieldIncluded(fieldName))
				{
					// This compares references on boxed values, so equal values in separate boxes
					// still count as a change.
					if(editTemplate.get_DefaultValue(fieldName)!=style.GetFieldValue(fieldName))
					{
						changes=true;
					}

					editTemplate.SetDefaultValue(fieldName, style.GetFieldValue(fieldName), true);
				}
				else
				{
					//if there is an edit template, need to clear the value for the specified field
					object clearValue=null;
					field=this.GetField(editTemplate.Layer as ITable, fieldName);
					if (field!=null)
					{
						if(!Convert.IsDBNull(field.DefaultValue))
						{
							clearValue=field.DefaultValue;
							DateTime temp;
							// A date default that does not parse as a date is read as a binary
							// DateTime.
							if(field.Type==esriFieldType.esriFieldTypeDate && !DateTime.TryParse(clearValue.ToString(), out temp))
							{
								clearValue=DateTime.FromBinary(Convert.ToInt64(clearValue));
							}
						}
						else if(field.Type==esriFieldType.esriFieldTypeString)
						{
							clearValue="";
						}
					}

					// An empty default is replaced by a single space. Blank values would fail a
					// check elsewhere, and styles with only a shape would be deleted on save.
					if(clearValue!=null && clearValue.ToString()=="")
					{
						//Actiprocode.wizard.wizardpage asserts that styles are not blank
						//they'll get deleted on saving if they are shapes only
						clearValue=" ";
					}

					// The value counts as changed only if the template held a value that is not
					// blank.
					if(editTemplate.get_DefaultValue(fieldName)!=null 
						&& editTemplate.get_DefaultValue(fieldName).ToString().Trim()!="")
					{
						changes=true;
					}

					editTemplate.SetDefaultValue(fieldName, clearValue, true);
				}
			}

			if(changes)
			{
				this.RaiseEditTemplateModified(editTemplate);
			}

			this._ignoreEvents=false;
			return changes;
		}
		#endregion
		
		#region IEditTemplate support 
		
		/// <summary>
		/// Returns the field matching the specified name or null, else.
		/// </summary>
		/// <param name="tbl"></param>
		/// <param name="fieldName"></param>
		/// <returns></returns>
		private IField GetField(ITable tbl, string fieldName)
		{
			IField field=null;
			if(tbl!=null)
			{
				try
				{
					int index=tbl.FindField(fieldName);
					if(index>=0)
					{
						field=tbl.Fields.get_Field(index);
					}
				}
				catch
				{
				}
			}

			return field;
		}

		/// <summary>
		/// Adds the template, which triggers EditTemplatesAdded. This must be handled to
		/// receive complete notifications
		/// </summary>
		/// <param name="editTemplate"></param>
		private void AddEditTemplate(IEditTemplate editTemplate)
		{ 
			IArray templateArray=new ESRI.ArcGIS.esriSystem.ArrayClass();
			templateArray.Add(editTemplate);
			this._editor.AddTemplates(templateArray);
		}

		/// <summary>
		/// Removes the template from the document, triggering the automatic
		/// ObjectTemplatesRemoved event...which is necessary to keep styles 
		/// and templates in sync.
		/// </summary>
		/// <param name="editTemplate"></param>
		private void RemoveEditTemplate(IEditTemplate editTemplate)
		{
			this._editor.RemoveTemplate(editTemplate);
		}

		/// <summary>
		/// Uses the editor's template modified method to update the map to match
		/// the style's data.
		/// </summary>
		/// <param name="editTemplate"></param>
		public void RaiseEditTemplateModified(IEditTemplate editTemplate)
		{
			this._ignoreEvents=true;
			// The editor raises OnTemplateModified inside this call, so the flag has to be set
			// around it.
			this._editor.TemplateModified(editTemplate);
			this._ignoreEvents=false;
		}

		private void RaiseContentsChanged()
		{
			// Nothing is refreshed without an analysis, scenarios, or an active scenario.
			if(this._analysis==null || this._analysis.Scenarios==null ||
				this._analysis.Scenarios[this._analysis.ActiveMapName]==null)
				return;

			IActiveView pActiveView = this._analysis.Scenarios[this._analysis.ActiveMapName].Map as IActiveView;
			if (pActiveView==null) return;
			
			pActiveView.ContentsChanged();
		}
		#endregion

		#region Export style data
		public static void ExportStyleFile(StyleCollection styles, string filename)
		{
			XmlDocument xmlDoc=new XmlDocument();
			XmlElement rootNode=xmlDoc.CreateElement("Styles");
			xmlDoc.AppendChild(rootNode);

			// The last style whose shape type is known sets the file's ShapeType. Styles with no
			// shape or another type do not change it.
			ecv_GeometryType shapeType=ecv_GeometryType.Null;
			foreach(Style s in styles)
			{
				if(s.Shape==null)
					continue;
				
				switch(s.Shape.GeometryType)
				{
					case esriGeometryType.esriGeometryMultipoint:
						shapeType=ecv_GeometryType.MultiPoint;
						break;
					case esriGeometryType.esriGeometryPolygon:
						shapeType=ecv_GeometryType.Polygon;
						break;
					case esriGeometryType.esriGeometryPolyline:
						shapeType=ecv_GeometryType.Polyline;
						break;
					case esriGeometryType.esriGeometryPoint:
						shapeType=ecv_GeometryType.Point;
						break;
					default:
						// This continue moves on to the next style and leaves the shape type from
						// earlier styles as it was.
						continue;
				}
			}

			XmlSerializeContext context=new XmlSerializeContext(rootNode);
			// If no style has a known shape, ShapeType is left out of the file. StyleFile.Load
			// then reads 0.
			if(shapeType!=ecv_GeometryType.Null)
				context.AddValue("ShapeType", (int)shapeType);

			XmlSerializeContext styleContext;
			foreach(Style s in styles)
			{
				styleContext=context.AddFolder("Style");
				s.Save(styleContext);
			}

			xmlDoc.Save(filename);
		}

		public static void ExportCSV(StyleCollection styles, string filename)
		{
			CSVFile.WriteCSVFile(styles.ToDataTable(), filename);
		}
		#endregion
	}
}
