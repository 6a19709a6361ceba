/*
 * Holds the per-layer settings and typed collections for a build-out run. An input layer parameter
 * keeps an ID field and a designation field by the text the user gave, resolves each to a real
 * field name once a feature layer is attached, and reports it back as the layer's field alias.
 * Typed layer collections rebuild their entries from nested settings dictionaries. A bindable
 * land-use rules collection reads rules from the workspace's land-use table, writes them back
 * under a storage tag, raises list-change events, and fills unique-value renderer classes with a
 * repeatable color ramp.
 */
using System;
using System.Drawing;
using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.CatalogUI;
using ESRI.ArcGIS.Catalog;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.ArcMapUI;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.Display;
using ESRI.ArcGIS.Editor;

using ESRI.ArcGIS.SystemUI;
using System.Collections;
using System.Windows.Forms;
using RenmeLix.Utility;

namespace RenmeLix.BuildOut
{
	public partial interface IBuildOutLayerParameter : ILayerParameter
	{
	}

	public partial interface IInputLayerParameter : IBuildOutLayerParameter
	{
	}
#region BuildOutLayerParameter

	#region BuildOutLayerParameter
	public class InputLayerParameter : BuildOutLayerParameter, IInputLayerParameter
	{
		/// <summary>
		/// Text as supplied by the caller or loaded from settings; may be a field name or an alias.
		/// </summary>
		private string _sIDField = "";
		/// <summary>
		/// Actual field name in the layer's feature class, resolved from _sIDField; stays empty
		/// while no layer is attached.
		/// </summary>
		private string _sIDFieldRealName = "";

		private string _sDesignationField = "";
		private string _sDesignationFieldRealName = "";


		/// <summary>
		/// Default Constructor
		/// </summary>
		public InputLayerParameter() : base()
		{

		}

		/// <summary>
		/// Constructor passing layer name or storage string
		/// </summary>
		/// <param name="sLayerNameOrStorageString">
		/// [LayerName/ID Storage String]
		/// </param>
		public InputLayerParameter(string sLayerNameOrStorageString) : base (sLayerNameOrStorageString)
		{
		}

		/// <summary>
		/// Constructor passing a feature layer
		/// </summary>
		/// <param name="aFLyr">
		/// the feature layer which to build parameter
		/// </param>
		public InputLayerParameter(IFeatureLayer aFLyr) : base(aFLyr)
		{
		}

		/// <summary>
		/// Constructor passing a feature layer and where clause
		/// </summary>
		/// <param name="aFLyr">
		/// the feature layer which to build parameter
		/// </param>
		/// <param name="sWhereClause">
		/// the where clause for the feature layer
		/// </param>
		public InputLayerParameter(IFeatureLayer aFLyr, string sWhereClause) : base(aFLyr, sWhereClause)
		{
		}


		/// <summary>
		/// Without a layer, only the stored name and ID are copied. With one, the clone's layer is
		/// set first so the attribute setters below can resolve against it. They are given this
		/// object's alias text, which the setters find through their alias lookups.
		/// </summary>
		public override object Clone()
		{
			InputLayerParameter aLParam = new InputLayerParameter();


			if (this._FLyr == null)
			{
				aLParam._sLayerName = string.Copy(this.LayerName);
				aLParam._iLayerID = this.LayerID;
			}
			else
			{
				aLParam.FeatureLayer = this._FLyr;
			}
				
			aLParam.WhereClause = this.WhereClause;

			aLParam.DesignationAttribute = System.String.Copy(this.DesignationAttribute);

			// If the ID text cannot be resolved against the layer, the clone keeps an empty ID
			// field instead of failing the whole copy.
			try
			{
				aLParam.IDAttribute = System.String.Copy(this.IDAttribute);
			}
			catch (Exception)
			{
				aLParam.IDAttribute = "";
			}
			
			return aLParam;
		}

		/// <summary>
		/// The getter returns the layer's display alias for the resolved field, or the raw stored
		/// text when no field is chosen or no layer is attached. The setter tries the value as a
		/// field name, then an object-class alias, then a map alias, and stores the real name it
		/// finds.
		/// </summary>
		public string IDAttribute
		{
			get
			{
				string sAliasName =  "";
				if ((_sIDField != "")&&(_FLyr != null))
				{
					ITableFields aTblFlds = (ITableFields)this._FLyr;
					int iFldIndex = aTblFlds.FindField(this._sIDFieldRealName);
					sAliasName = aTblFlds.get_FieldInfo(iFldIndex).Alias;
				}
				else
				{
					sAliasName = this._sIDField;
				}
				return sAliasName;
			}
			set
			{
				this._sIDField = value;
				if (_sIDField == "")
				{
					this._sIDFieldRealName = "";
				}
				else
				{
					if (_FLyr != null)
					{
						int i = this.GetAttributeIndex(_sIDField, ecv_FieldNameType.FIELD_NAME);
				
						if (i == -1)
						{
							i = this.GetAttributeIndex(_sIDField, ecv_FieldNameType.OBJECTCLASS_ALIAS_NAME);
							if (i == -1)
							{
								i = this.GetAttributeIndex(_sIDField, ecv_FieldNameType.MAP_ALIAS_NAME);
							}
						}
						_sIDFieldRealName = FeatureLayer.FeatureClass.Fields.get_Field(i).Name;
					}
				}
			}
		}

		/// <summary>
		/// Returns -1 when no ID field is chosen and -999 when no layer is attached, so callers can
		/// tell the two cases apart. Otherwise it is the index of the resolved real field name.
		/// </summary>
		public int IDAttributeIndex
		{
			get
			{
				if (_sIDField == "") return -1;
				if (_FLyr == null) return -999;
				return GetAttributeIndex(this._sIDFieldRealName, ecv_FieldNameType.FIELD_NAME);
	
			}
		}
 
 		/// <summary>
 		/// Works like IDAttribute, but the value is trimmed before it is stored, so " ZONE " and
 		/// "ZONE" resolve the same way.
 		/// </summary>
 		public string DesignationAttribute
		{
			get
			{
				string sAliasName =  "";
				if ((_sDesignationField != "")&&(_FLyr != null))
				{
					ITableFields aTblFlds = (ITableFields)this._FLyr;
					int iFldIndex = aTblFlds.FindField(this._sDesignationFieldRealName);
					sAliasName = aTblFlds.get_FieldInfo(iFldIndex).Alias;
				}
				else
				{
					sAliasName = this._sDesignationField;
				}
				return sAliasName;
			}
			set
			{
				this._sDesignationField = value.Trim();
				if (_sDesignationField == "")
				{
					this._sDesignationFieldRealName = "";
				}
				else
				{
					if (_FLyr != null)
					{
						int i = this.GetAttributeIndex(_sDesignationField, ecv_FieldNameType.FIELD_NAME);
				
						if (i == -1)
						{
							i = this.GetAttributeIndex(_sDesignationField, ecv_FieldNameType.OBJECTCLASS_ALIAS_NAME);
							if (i == -1)
							{
								i = this.GetAttributeIndex(_sDesignationField, ecv_FieldNameType.MAP_ALIAS_NAME);
							}
						}
						_sDesignationFieldRealName = FeatureLayer.FeatureClass.Fields.get_Field(i).Name;
					}
				}
			}
		}

		/// <summary>
		/// Same return codes as IDAttributeIndex: -1 for no field chosen, -999 for no layer.
		/// </summary>
		public int DesignationAttributeIndex
		{
			get
			{
				if (_sDesignationField == "") return -1;
				if (_FLyr == null) return -999;
				return GetAttributeIndex(this._sDesignationFieldRealName, ecv_FieldNameType.FIELD_NAME);
	
			}
		}

		/// <summary>
		/// The base layer is set first. The two stored texts are then assigned back through their
		/// setters, so the real field names are re-resolved against the new layer.
		/// </summary>
		public override IFeatureLayer FeatureLayer
		{
			get
			{
				return base.FeatureLayer;
			}
			set
			{
				base.FeatureLayer = value;
				this.DesignationAttribute = this._sDesignationField;
				this.IDAttribute = this._sIDField;
			}
		}

		/// <summary>
		/// Only the stored texts are restored here; the real field names stay empty until a feature
		/// layer is assigned, which runs the resolution.
		/// </summary>
		public override void LoadDictionary(System.Collections.IDictionary settings)
		{
			try
			{
				base.LoadDictionary(settings);
				if (settings["DESIGNATION_ATTRIBUTE"] != null)
				{
					_sDesignationField = System.Convert.ToString(settings["DESIGNATION_ATTRIBUTE"]);
				}

				if (settings["ID_ATTRIBUTE"] != null)
				{
					_sIDField = System.Convert.ToString(settings["ID_ATTRIBUTE"]);
				}
			}
			catch (Exception e)
			{
				throw new System.Exception("input layer parameter persist error", e);
			}
		}

		/// <summary>
		/// Uses IDictionary.Add, so the settings must not already hold these two keys. Any failure,
		/// including one from the base class, is rewrapped with a single message.
		/// </summary>
		public override void SaveDictionary(System.Collections.IDictionary settings)
		{
			try
			{
				base.SaveDictionary(settings);
				settings.Add("DESIGNATION_ATTRIBUTE",this._sDesignationField);
				settings.Add("ID_ATTRIBUTE", this._sIDField);
			}
			catch(Exception e)
			{
				throw new System.Exception("input layer parameter persist error", e);
			}
		}

		/// <summary>
		/// Returns a deep copy of the layer's unique-value renderer, or null when the renderer is
		/// of another type. With bMatchOnly, it also returns null unless the renderer uses exactly
		/// one field and that field equals the resolved designation field, ignoring case and
		/// surrounding spaces.
		/// </summary>
		public IUniqueValueRenderer CopyUniqueValueRender(bool bMatchOnly)
		{
			IGeoFeatureLayer aGeoFLyr = (IGeoFeatureLayer)_FLyr;
			IUniqueValueRenderer aUVR = null;
			IUniqueValueRenderer aNewUVR = null;
			aNewUVR = null;
			try
			{
				if (aGeoFLyr.Renderer is IUniqueValueRenderer)
				{
					aUVR = (IUniqueValueRenderer)aGeoFLyr.Renderer;
					bool bUseRenderer = false;
					if (bMatchOnly)
					{
						bUseRenderer = (aUVR.FieldCount == 1);
						if (bUseRenderer)
						{
							int iAttIndex = GetAttributeIndex(_sDesignationFieldRealName, ecv_FieldNameType.FIELD_NAME);
							bUseRenderer = aUVR.get_Field(0).Trim().ToLower().Equals(this.FeatureLayer.FeatureClass.Fields.get_Field(iAttIndex).Name.Trim().ToLower());
						}
					}
					else
					{
						bUseRenderer = true;
					}
					if (bUseRenderer)
					{
						// Copying through IObjectCopy lets the caller change classes without
						// touching the renderer the layer is drawing with.
						IObjectCopy aOC = new ObjectCopyClass();
						aNewUVR = (IUniqueValueRenderer)aOC.Copy(aUVR);
					}

				}
			}
			catch (System.Exception e)
			{
				throw new BuildoutException("error loading renderer classes", e, ecv_ErrorLevel.Critical);
			}
			return aNewUVR;
		}
	}
	#endregion

	#region DDDModelParameter
	/// <summary>
	/// Plain holder for a model entry keyed by a use code.
	/// </summary>
	public class DDDModelParameter : BuildOutRowParameter
	{
		private string _sUseCode;
		private string _sModelName;
		private object _oModelID;
		private string _sModelPath;

		public DDDModelParameter()
		{
		}


		public DDDModelParameter(string sStorageString)
		{
		}

		public DDDModelParameter(string sUsecode, string sModelName, Object oModelId, string sModelPath) : this()
		{
			_sUseCode = sUsecode;
			_sModelPath = sModelPath;
			_sModelName = sModelName;
			_oModelID = oModelId;
		}

		/// <summary>
		/// a display version of the object
		/// </summary>
		/// <returns>
		/// a string of the mode wtih the use code not displayed
		/// </returns>
		public override string ToString()
		{
			// Only the model name is shown, so lists display entries without their use code.
			return _sModelName;
		}

		/// <summary>
		/// The model ID is an object, so the clone shares the same ID reference.
		/// </summary>
		public override object Clone()
		{
			DDDModelParameter aDDDMod = new DDDModelParameter();
			aDDDMod.UseCode = this.UseCode;
			aDDDMod.ModelID = this.ModelID;
			aDDDMod.ModelName = this.ModelName;
			aDDDMod.ModelPath = this.ModelPath;

			return aDDDMod;
		}

		public string UseCode
		{
			get
			{
				return _sUseCode;
			}
			set
			{
				_sUseCode = value;
			}
		}

		public string ModelName
		{
			get
			{
				return _sModelName;
			}
			set
			{
				_sModelName = value;
			}
		}

		public object ModelID
		{
			get
			{
				return _oModelID;
			}
			set
			{
			 _oModelID = value;
			}
		}

		public string ModelPath
		{
			get
			{
				return _sModelPath;
			}
			set
			{
				_sModelPath = value;
			}
		}

	}
	#endregion

	#region LandUseParameterComparer
	/// <summary>
	/// Orders land-use parameters by use code without regard to case, so "r1" and "R1" compare as
	/// equal.
	/// </summary>
	public class LandUseParameterComparer : IComparer
	{
		CaseInsensitiveComparer _Comparer = new CaseInsensitiveComparer();
		#region IComparer Members

		public int Compare(object x, object y)
		{
			// Both type checks are always evaluated; if either argument is not a LandUseParameter,
			// ArgumentException is thrown.
			if (!(x is LandUseParameter) | !(y is LandUseParameter))
			{
				throw (new ArgumentException());
			}

			return this._Comparer.Compare(((LandUseParameter)x).UseCode, ((LandUseParameter)y).UseCode);
		}

		#endregion
	}
	#endregion

#region BuildOutLayerParameterCollection
	public class BuildOutLayerParameterCollection : LayerParameterCollection
	{
		public new BuildOutLayerParameter this[int index]
		{
			get
			{
				return (BuildOutLayerParameter)List[index];
			}
			set
			{
				List[index] = value;
			}
		}

		/// <summary>
		/// Wraps the layer in a new parameter and appends it.
		/// </summary>
		public override int Add(IFeatureLayer value)
		{
			List.Add(new BuildOutLayerParameter(value));
			return 0;
		}

		/// <summary>
		/// Each dictionary value must be a Hashtable holding one layer's saved settings; the keys
		/// are not used, and entries are added in the dictionary's enumeration order. A value of
		/// any other type ends the load with the wrapped exception.
		/// </summary>
		public override void Load(System.Collections.IDictionary settings)
		{
			try
			{
				Hashtable lp = null;
				BuildOutLayerParameter l = null;
				foreach (DictionaryEntry d in settings)
				{
					lp = (Hashtable) d.Value;
					l = new BuildOutLayerParameter();
					((ILayerParameter)l).Load(lp);
					this.Add(l);
				}
			}
			catch (Exception e)
			{
				throw new System.Exception("Build-Out Layer Paremeter Collection Load Error", e);
			}
			finally
			{
			}
		}
	}
	#endregion

#region Constraint Layers Collection
	/// <summary>
	/// Same pattern as BuildOutLayerParameterCollection, typed for constraint layer parameters.
	/// </summary>
	public class ConstraintLayersCollection : LayerParameterCollection
	{
		public new ConstraintLayerParameter this[int index]
		{
			get
			{
				return (ConstraintLayerParameter)List[index];
			}
			set
			{
				List[index] = value;
			}
		}

		public override int Add(IFeatureLayer value)
		{
			List.Add(new ConstraintLayerParameter(value));
			return 0;
		}

		/// <summary>
		/// Each value is a Hashtable for one constraint layer, loaded into a fresh parameter and
		/// added.
		/// </summary>
		public override void Load(System.Collections.IDictionary settings)
		{
			try
			{
				Hashtable lp = null;
				ConstraintLayerParameter l = null;
				foreach (DictionaryEntry d in settings)
				{
					lp = (Hashtable) d.Value;
					l = new ConstraintLayerParameter();
					((ILayerParameter)l).Load(lp);
					this.Add(l);
				}
			}
			catch (Exception e)
			{
				throw new System.Exception("Constraint Layer Paremeter Collection Load Error", e);
			}
			finally
			{
			}
		}
	}
	#endregion

	#region Building Layers Collection
	/// <summary>
	/// Typed access to building layer parameters goes through the base GetItem and SetItem.
	/// </summary>
	public class BuildingLayersCollection : LayerParameterCollection
	{
		public new BuildingLayerParameter this[int index]
		{
			get
			{
				return (BuildingLayerParameter)this.GetItem(index);
			}
			set
			{
				this.SetItem(index, value);
			}
		}

		public override int Add(IFeatureLayer value)
		{
			List.Add(new BuildingLayerParameter(value));
			return 0;
		}

		/// <summary>
		/// Each value is a Hashtable for one building layer, loaded into a fresh parameter and
		/// added.
		/// </summary>
		public override void Load(System.Collections.IDictionary settings)
		{
			try
			{
				Hashtable lp = null;
				BuildingLayerParameter l = null;
				foreach (DictionaryEntry d in settings)
				{
					lp = (Hashtable) d.Value;
					l = new BuildingLayerParameter();
					((ILayerParameter)l).Load(lp);
					this.Add(l);
				}
			}
			catch (Exception e)
			{
				throw new System.Exception("Build-Out Layer Paremeter Collection Load Error", e);
			}
			finally
			{
			}
		}
	}
	#endregion

	#region Input Layers Collection
	/// <summary>
	/// Typed access to input layer parameters goes through the base GetItem and SetItem.
	/// </summary>
	public class InputLayersCollection : LayerParameterCollection
	{
		public new InputLayerParameter this[int index]
		{
			get
			{
				return (InputLayerParameter)this.GetItem(index);
			}
			set
			{
				this.SetItem(index, value);
			}
		}

		public override int Add(IFeatureLayer value)
		{
			List.Add(new InputLayerParameter(value));
			return 0;
		}

		/// <summary>
		/// Each value is a Hashtable for one input layer. Loading sets only the stored field texts,
		/// so field resolution waits until a layer is attached.
		/// </summary>
		public override void Load(System.Collections.IDictionary settings)
		{
			try
			{
				Hashtable lp = null;
				InputLayerParameter l = null;
				foreach (DictionaryEntry d in settings)
				{
					lp = (Hashtable) d.Value;
					l = new InputLayerParameter();
					((ILayerParameter)l).Load(lp);
					this.Add(l);
				}
			}
			catch (Exception e)
			{
				throw new System.Exception("Build-Out Layer Paremeter Collection Load Error", e);
			}
			finally
			{
			}
		}
	}
	#endregion

	#region LandUseRulesCollection
	/// <summary>
	/// Strongly typed list of land-use rules that data-bound controls can watch. Insert, set and
	/// validation hooks reject anything other than a LandUseParameter.
	/// </summary>
	public class LandUseRulesCollection : System.Collections.CollectionBase, System.ComponentModel.IBindingList, System.ICloneable
	{
		#region Constructor(s)
		public LandUseRulesCollection() : base()
		{
		}

		/// <summary>
		/// Leaves the list empty when the workspace has no land-use class. Otherwise it loads one
		/// parameter per matching row.
		/// </summary>
		public LandUseRulesCollection(RenmeLix.BuildOut.BuildOutWorkspace aBOWksp, string sWhere) : this()
		{
			if (aBOWksp.VerifyObjectClass(RenmeLix.BuildOut.BuildOutWorkspace.cvboObjectClasses.CLASS_LANDUSES, false))
			{
				ITable aTbl = null;
				ICursor aCur = null;	
				IRow aRow = null;
				
				try
				{				
					aTbl = (ITable) aBOWksp.OpenObjectClass(RenmeLix.BuildOut.BuildOutWorkspace.cvboObjectClasses.CLASS_LANDUSES);
					IQueryFilter aQFilter = null;
					// An empty where clause leaves the filter null, so every row is read.
					if (sWhere != "")
					{
						aQFilter = new QueryFilterClass();
						aQFilter.WhereClause = sWhere;
					}
					// The cursor is recycling, so each row is turned into a LandUseParameter
					// before NextRow is called again.
					aCur = aTbl.Search(aQFilter, true);
					LandUseParameter aLUP = null;
					aRow = aCur.NextRow();
					while (aRow != null)
					{
						aLUP = new LandUseParameter(aRow);
						this.Add(aLUP);

						aRow = aCur.NextRow();
					}
				}
				catch(System.Exception e)
				{
					throw new System.Exception("can't create list", e);
				}
				finally
				{
					// COM references are released in all cases, and errors during release are
					// ignored so they cannot hide the original exception.
					if (aCur != null)
					{
						try
						{
							System.Runtime.InteropServices.Marshal.ReleaseComObject(aCur);
						}
						catch (System.Exception){}
						finally
						{
							aCur = null;
						}
					}
					if (aTbl != null)
					{
						try
						{
							System.Runtime.InteropServices.Marshal.ReleaseComObject(aTbl);
						}
						catch (System.Exception){}
						finally
						{
							aCur = null;
						}
					}
				}
			}
		}
		#endregion




		#region CollectionBase Overides

		/// <summary>
		/// Clearing raises a single Reset with index -1 rather than one deletion per item.
		/// </summary>
		protected override void OnClearComplete()
		{
			this.OnListChanged(new System.ComponentModel.ListChangedEventArgs(System.ComponentModel.ListChangedType.Reset, -1));
		}

		protected override void OnInsert(int index, Object value)
		{			
			if(!(value is LandUseParameter))
				throw new ArgumentException("value must be of type LandUseParameter.", "value");
		}

		protected override void OnInsertComplete(int index, Object value)
		{
			this.OnListChanged(new System.ComponentModel.ListChangedEventArgs(System.ComponentModel.ListChangedType.ItemAdded, index));
		}

		protected override void OnRemove(int index, Object value)
		{
			if(!(value is LandUseParameter))
				throw new ArgumentException("value must be of type LandUseParameter.", "value");
		}

		protected override void OnRemoveComplete(int index, Object value)
		{
			this.OnListChanged(new System.ComponentModel.ListChangedEventArgs(System.ComponentModel.ListChangedType.ItemDeleted, index));
		}

		protected override void OnSet(int index, Object oldValue, Object newValue)
		{
			if(!(newValue is LandUseParameter))
				throw new ArgumentException("newValue must be of type LandUseParameter.", "newValue");
		}

		/// <summary>
		/// Replacing an item with the same reference raises no ItemChanged event.
		/// </summary>
		protected override void OnSetComplete(int index, object oldValue, object newValue)
		{
			if (oldValue != newValue)
			{
				this.OnListChanged(new System.ComponentModel.ListChangedEventArgs(System.ComponentModel.ListChangedType.ItemChanged, index));
			}
		}

		protected override void OnValidate(Object value)
		{
			if(!(value is LandUseParameter))
				throw new ArgumentException("value must be of type LandUseParameter.");
		}

		public int Add(LandUseParameter value)
		{
			return List.Add(value);
		}

		public bool Contains(LandUseParameter value)
		{
			return (List.Contains(value));
		}

		public int IndexOf(LandUseParameter value)
		{
			return List.IndexOf(value);
		}

		public void Insert(int index, LandUseParameter value)
		{
			List.Insert(index, value);
		}

		public new LandUseParameter this[int index]
		{
			get
			{
				return (LandUseParameter) List[index];
			}
			set
			{
				List[index] = value;
			}
		}

		/// <summary>
		/// Lookup by use code ignores case: "r1" finds an entry stored as "R1". The getter returns
		/// the first match, or null when there is none. The setter replaces only the first match
		/// and does nothing when no entry matches.
		/// </summary>
		public LandUseParameter this[string code]
		{
			get
			{
				int i = -1;
				for (i = 0; i < List.Count; i++)
				{
					if (((LandUseParameter)List[i]).UseCode.ToLower() == code.ToLower())
						return this[i];
				}
				return null;
			}
			set
			{
				int i = -1;
				for (i = 0; i < List.Count; i++)
				{
					if (((LandUseParameter)List[i]).UseCode.ToLower() == code.ToLower())
					{
						List[i] = value;
						break;
					}
				}
			}
		}


		/// <summary>
		/// Raises ListChanged only when at least one handler is attached.
		/// </summary>
		protected virtual void OnListChanged(System.ComponentModel.ListChangedEventArgs ev)
		{
			if (ListChanged != null)
			{
				ListChanged(this, ev);
			}
		}

		public void Remove(LandUseParameter value)
		{
			List.Remove(value);
		}

		#region System.ComponentModel.IBindingList Implementation



		public bool AllowEdit
		{
			get
			{
				return true;
			}
		}

		/// <summary>
		/// False, and AddNew throws, so bound grids cannot create rows themselves.
		/// </summary>
		public bool AllowNew
		{
			get
			{
				return false;
			}
		}

		public bool AllowRemove
		{
			get
			{
				return true;
			}
		}



		public event System.ComponentModel.ListChangedEventHandler ListChanged;

		public bool SupportsChangeNotification
		{
			get
			{
				return true;
			}
		}

		public bool SupportsSearching
		{
			get
			{
				return false;
			}
		}

		public bool SupportsSorting
		{
			get
			{
				return false;
			}
		}

		#endregion

		#region System.ComponentModel.IBindingList Implementation
		/// <summary>
		/// The sorting members below throw NotSupportedException, in line with SupportsSorting
		/// returning false. Only Sort does any work.
		/// </summary>
		public bool IsSorted
		{
			get
			{
				throw new NotSupportedException();
			}
		}

		public System.ComponentModel.ListSortDirection SortDirection
		{
			get
			{
				throw new NotSupportedException();
			}
		}

		public System.ComponentModel.PropertyDescriptor SortProperty
		{
			get
			{
				throw new NotSupportedException();
			}
		}

		public void AddIndex(System.ComponentModel.PropertyDescriptor prop)
		{
			throw new NotSupportedException();
		}

		public object AddNew()
		{
			throw new NotSupportedException();
		}

		public void ApplySort(System.ComponentModel.PropertyDescriptor prop, System.ComponentModel.ListSortDirection direction)
		{
			throw new NotSupportedException();
		}

		public int Find(System.ComponentModel.PropertyDescriptor prop, object key)
		{
			throw new NotSupportedException();
		}

		public void RemoveIndex(System.ComponentModel.PropertyDescriptor prop)
		{
			throw new NotSupportedException();
		}

		public void RemoveSort()
		{
			throw new NotSupportedException();
		}

		/// <summary>
		/// Sorts InnerList directly, which bypasses the per-item set hooks. A single Reset is then
		/// raised so bound views refresh once.
		/// </summary>
		public void Sort()
		{
			this.InnerList.Sort(new RenmeLix.BuildOut.LandUseParameterComparer());
			this.OnListChanged(new System.ComponentModel.ListChangedEventArgs(System.ComponentModel.ListChangedType.Reset, -1));
		}
		#endregion

		#endregion

		#region Public Additional Methods
		/// <summary>
		/// Writes every rule as a new row in the land-use table, stamping sStorageTag into
		/// sStorageTagField when that field exists. With bDeleteCurrent, rows carrying the same tag
		/// are removed first. Nothing happens unless the schema status check passes.
		/// </summary>
		public void Flush(RenmeLix.BuildOut.BuildOutWorkspace aBOWksp, string sStorageTagField, string sStorageTag, bool bDeleteCurrent)
		{
			string sTableName = "";
			if (aBOWksp.GetSchemaStatus(ref sTableName, false))
			{
				ITable aTbl = null;
				ICursor aCur = null;

				IWorkspaceEdit aWE = (IWorkspaceEdit)aBOWksp;
				// The edit session starts without undo/redo. The finally block below always stops
				// it with saving, including after the operation is aborted.
				aWE.StartEditing(false);
				aWE.StartEditOperation();
				try
				{
				
					aTbl = (ITable) aBOWksp.OpenObjectClass(RenmeLix.BuildOut.BuildOutWorkspace.cvboObjectClasses.CLASS_LANDUSES);
                    int iField = aTbl.FindField(sStorageTagField);

					// One row buffer is reused: each rule overwrites its values before being
					// inserted.
					IRowBuffer aRB = aTbl.CreateRowBuffer();
					if (bDeleteCurrent)
					{
						try
						{
							IQueryFilter aQF = new QueryFilterClass();
							if (iField > -1)
							{
								// Single quotes in the tag are doubled for the SQL literal, so
								// ab'c becomes 'ab''c'. When the tag field is missing, the filter
								// has no where clause.
								aQF.WhereClause = sStorageTagField + "='" + (sStorageTag ?? "").Replace("'", "''") +"'";
							}

							// Errors while deleting are swallowed, and the inserts still go ahead.
							aTbl.DeleteSearchedRows(aQF);
						}
						catch (System.Exception){}
					}
					// The insert cursor is buffered, so rows may not be written until Flush is
					// called below.
					aCur = aTbl.Insert(true);
					foreach(object aLUP in List)
					{
						((LandUseParameter)aLUP).PopulateRowBuffer(aRB);
						if (iField > -1)
						{
							aRB.set_Value(iField, sStorageTag);
						}
						aCur.InsertRow(aRB);
					}
					aCur.Flush();

					aWE.StopEditOperation();
				}
				catch (System.Exception e)
				{
					aWE.AbortEditOperation();
					throw new System.Exception("can't create list", e);
				}
				finally
				{
					aWE.StopEditing(true);
					if (aCur != null)
					{
						try
						{
							System.Runtime.InteropServices.Marshal.ReleaseComObject(aCur);
						}
						catch (System.Exception){}
						finally
						{
							aCur = null;
						}
					}
					if (aTbl != null)
					{
						try
						{
							System.Runtime.InteropServices.Marshal.ReleaseComObject(aTbl);
						}
						catch (System.Exception){}
						finally
						{
							aCur = null;
						}
					}
				}
			}
		}

		public void ResetStatistics()
		{
			foreach (Object aLUP in List)
			{
				((LandUseParameter)aLUP).Statistics.Reset();
			}
		}
		/// <summary>
		/// Adds one solid-fill class per rule, with value and label both set to the use code under
		/// the "Land Use Designation" heading, then colors every class from a random color ramp.
		/// </summary>
		public void PopulateUniqueValueRenderer(ESRI.ArcGIS.Carto.IUniqueValueRenderer uvr)
		{
			try
			{
				ESRI.ArcGIS.Display.ISimpleFillSymbol sfs = null;
				string sValue = null;

				foreach (object aLUP in List)
				{
					sfs = new ESRI.ArcGIS.Display.SimpleFillSymbolClass();
					sfs.Style = ESRI.ArcGIS.Display.esriSimpleFillStyle.esriSFSSolid;
					sfs.Outline.Width = 0.4;

					sValue = ((LandUseParameter)aLUP).UseCode;
					uvr.AddValue(sValue, "Land Use Designation", (ISymbol)sfs);
					uvr.set_Label(sValue, sValue);
				}


				RandomColorRampClass crc = new RandomColorRampClass();
				crc.MinSaturation = 20;
				crc.MaxSaturation = 40;
				crc.MinValue = 85 ;
				crc.MaxValue = 100; 
				crc.StartHue = 76; 
				crc.EndHue = 188; 
				// A fixed seed makes the ramp produce the same colors on every run for the same
				// number of classes.
				crc.UseSeed = true;
				crc.Seed = 43;
				// The ramp is sized from the renderer's full value count, which includes any
				// values it held before this call.
				crc.Size = uvr.ValueCount;
				bool bColorTest;
				crc.CreateRamp(out bColorTest);
				IEnumColors aEC;

				aEC = crc.Colors;
				aEC.Reset();
				for(int i = 0; i <= uvr.ValueCount-1; i++)
				{
					sValue = uvr.get_Value(i);
					// Blank values are skipped without drawing a color, so the next non-blank
					// value takes the color a blank value would have used.
					if (!(sValue.Trim().Equals("")))
					{
						((ISimpleFillSymbol)uvr.get_Symbol(sValue)).Color = aEC.Next();
					}
				}
			}
			catch (System.Exception e)
			{
				throw new BuildoutException("error loading rules to renderer classes...", e, ecv_ErrorLevel.Critical);
			}
		}
		#endregion

		#region ICloneable Members

		/// <summary>
		/// Each rule is cloned through its own Clone. The copy starts with no ListChanged
		/// subscribers.
		/// </summary>
		public object Clone()
		{
			LandUseRulesCollection aLURC = new LandUseRulesCollection();
			foreach(LandUseParameter aOLUP in this)
			{
				aLURC.Add((LandUseParameter)aOLUP.Clone());
			}
			return aLURC;
		}
		#endregion
	}
	#endregion
}
#endregion
