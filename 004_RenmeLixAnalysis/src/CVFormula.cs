namespace RenmeLix.Analysis
{
	#region References
	using System;
  using System.Collections;
  using System.Collections.Generic;
  using System.Windows.Forms;
	#endregion

  /// <summary>
	/// base class for formula operators
	/// </summary>
  public abstract class CVFormula: ICVFormula
	{
    /// <summary>
    /// Constructor for the CVFormula.
    /// </summary>
    /// <param name="analysis">The analysis in which the formula is being evaluated.</param>
    /// <param name="sOpName">The name of the operator associated with the formula.</param>
    /// <param name="Type">The type of operator.</param>
    /// <param name="iArgCount">The arg count for the formula.</param>
    /// <param name="iPriority">The operator precedence of the formula.</param>
    public CVFormula(ICVAnalysis analysis, string sOpName, RenmeLix.Analysis.ecv_OperatorType Type, int iArgCount, int iPriority)
      : this(analysis, sOpName, Type, iArgCount, iPriority, ecv_FormulaReturnType.Object, "")
    {}

    /// <summary>
    /// Constructor for the CVFormula.
    /// </summary>
    /// <param name="analysis">The analysis in which the formula is being evaluated.</param>
    /// <param name="sOpName">The name of the operator associated with the formula.</param>
    /// <param name="Type">The type of operator.</param>
    /// <param name="iArgCount">The number of arguments for the formula.</param>
    /// <param name="iPriority">The operator precedence of the formula.</param>
    /// <param name="ReturnType">The return type of the formula.</param>
    public CVFormula(ICVAnalysis analysis, string sOpName, RenmeLix.Analysis.ecv_OperatorType Type, int iArgCount, int iPriority, ecv_FormulaReturnType ReturnType)
      : this(analysis, sOpName, Type, iArgCount, iPriority, ReturnType, "")
    {  }

    /// <summary>
    /// Constructor for the CVFormula.
    /// </summary>
    /// <param name="analysis">The analysis in which the formula is being evaluated.</param>
    /// <param name="sOpName">The name of the operator associated with the formula.</param>
    /// <param name="Type">The type of operator.</param>
    /// <param name="iArgCount">The number of arguments for the formula.</param>
    /// <param name="iPriority">The operator precedence of the formula.</param>
    /// <param name="ReturnType">The return type of the formula.</param>
    /// <param name="sEndOpName">The end operator name of an enclosing function.</param>
    public CVFormula(ICVAnalysis analysis, string sOpName, RenmeLix.Analysis.ecv_OperatorType Type, int iArgCount, int iPriority, ecv_FormulaReturnType ReturnType, string sEndOpName)
    {
      _sOpName = sOpName;
      _sEndOpName = sEndOpName;
      _Type = Type;
      _iArgCount = iArgCount;
      _iPriority = iPriority;
      _ReturnType = ReturnType;
      _Analysis = analysis;

      // Insert info and description are looked up by the lower-cased operator name. Keywords and
      // categories are looked up by the name as given.
      _Args = RenmeLix.Utility.CVResourceLoader.GetFunctionInsertInfo(OperatorName.ToLower());
      _Desc = RenmeLix.Utility.CVResourceLoader.GetFunctionDescription(OperatorName.ToLower());
      // Keywords and categories are stored lower-cased because GetHasKeyword lower-cases the
      // search word before matching.
      foreach (string k in RenmeLix.Utility.CVResourceLoader.GetFunctionKeywords(OperatorName))
        Keywords.Add(k.ToLower());
      foreach (string c in RenmeLix.Utility.CVResourceLoader.GetFunctionCategories(OperatorName))
        Categories.Add(c.ToLower());
    }

    protected ArrayList _Operands = new ArrayList();
    protected CVFormulaUnits _Units = new CVFormulaUnits();
    protected int _iPos;
    protected int _iArgCount;
    protected string _sOpName;
    protected string _sEndOpName;
    protected System.Collections.Hashtable _LocalVariables = System.Collections.Hashtable.Synchronized(new System.Collections.Hashtable());
    protected ecv_FormulaReturnType _ReturnType;
    protected int _iPriority;
    protected ecv_OperatorType _Type;
    protected int _iUnitOp = -1;
    protected string _sTargetLayer = null;
    protected ArrayList _Formatting = new ArrayList();
    protected ICVAnalysis _Analysis;
    protected ICVFormula _Parent;
    protected string _Desc;
    protected string _Args;
    protected ArrayList _Categories = new ArrayList();
    protected ArrayList _Keywords = new ArrayList();
    protected ArrayList _Arguments = new ArrayList();


    public virtual bool CanDoIncrementalExecute(CVRowChanges updatedRow)
    {
      // most functions can't do incremental execution, but each formula decides
      return false;
    }

    public virtual object IncrementalExecute(CVRowChanges updatedRow, ref bool valueChanged)
    {
      valueChanged = false;
      return null;
    }

    public ICVAnalysis Analysis
		{
			get { return _Analysis; }
		}

		
		// Public properties
		public virtual ICVFormulaUnits Units
		{
			get
			{ 
				// All operators which do not produce literal values (e.g. * and +) must override
				// this method to calculate (and return) the correct units for their result.
				if (_iUnitOp >= 0 && _Operands.Count > _iUnitOp)
				{
					return ((CVFormula)_Operands[_iUnitOp]).Units;
				}
				else
				{
					return _Units;
				}
			}
		}

    public virtual RenmeLix.Analysis.ecv_FormulaReturnType ReturnType
		{
			get { return _ReturnType; }
		}

		public virtual string OperatorName
		{
			get { return _sOpName; }
		}
		
		public virtual string EndOperatorName
		{
			get { return _sEndOpName; }
		}
		
		public virtual int ArgumentCount
		{
			get { return _iArgCount; }
		}
		
		public virtual int Position
		{
			get { return _iPos; }
			set { _iPos = value; }
		}

		public virtual RenmeLix.Analysis.ecv_OperatorType OperatorType
		{
			get { return _Type; }
		}

		public virtual int Priority
		{
			get { return _iPriority; }
		}

		public virtual string FormulaString
		{
			get { return GetFormulaString(); }
		}

		public virtual string EnglishString
		{
			get
			{
				string sResult = null;
				int iCount = 0;
				
				if (OperatorType == ecv_OperatorType.Dyadic)
				{
					if (ArgumentCount == 1)
					{
						sResult = OperatorName + " " + ((CVFormula)_Operands[0]).EnglishString;
					}
					else
					{
						sResult = ((CVFormula)_Operands[0]).EnglishString
							+ " " + OperatorName + " " + ((CVFormula)_Operands[1]).EnglishString;
					}
				}
				else if ((OperatorType & ecv_OperatorType.Enclosing) ==
					ecv_OperatorType.Enclosing)
				{
					sResult = OperatorName + " ";
					iCount = 0;
					
					foreach (CVFormula f in _Operands)
					{
						if (iCount > 0) sResult += ", ";
						iCount++;
						sResult += f.EnglishString;
					}
					
					sResult = sResult + " " + EndOperatorName;
				}
				else if (OperatorType == ecv_OperatorType.Function)
				{
					sResult = OperatorName + " ( ";
					iCount = 0;
					
					foreach (CVFormula f in _Operands)
					{
						if (iCount > 0) sResult += ", ";
						iCount++;
						sResult += f.EnglishString;
					}
					
					sResult += " )";
				}
				else if (OperatorType == ecv_OperatorType.Value)
				{
					sResult = OperatorName;
				}

				return sResult;
			}
		}
		
    public virtual string FormattedString
		{
			get { return AddFormatting(GetFormulaString(true)); }
		}

    public bool IsEmpty
    {
      // Only the empty and no-op operator types count as empty.
      get { return (this is CVOpEmpty || this is CVOpNoOp)?true:false; }
    }

    public ICVFormula Parent
		{
			get { return _Parent; }
			set { _Parent = value; }
		}
		#region Public methods

		public ICVFormula GetOperand(int iIndex)
		{
			return (CVFormula)_Operands[iIndex];
		}
		
		public void SetOperand(int iIndex, ICVFormula Value)
		{
      if (Value != null)
      {
        // Pads with nulls so an operand can be set at an index past the current end, for example
        // index 3 on an empty list. Any gaps stay null until they are filled.
        while (_Operands.Count <= iIndex)
        {
          _Operands.Add(null);
        }

        _Operands[iIndex] = Value;

        // Every assigned operand points back to this node, which is what the parent-walking
        // lookups rely on.
        Value.Parent = this;
      }
      else
      {
        // this is a hack to support automated editing of the tree.
        if (iIndex == _Operands.Count - 1)
        {
          _Operands.RemoveAt(iIndex);
        }
      }
    }

    public ArrayList Operands
		{
			get { return _Operands; }
			// Reparents every operand in the new list, so the list must not contain nulls.
			set { _Operands = value; foreach (CVFormula f in _Operands) f.Parent = this; }
		}

		public virtual ICVFormula DeepClone()
		{
			CVFormula f = null;
			int iCount = 0;
			
      // Clone supplies the node itself, and the operands are then replaced one by one with deep
      // clones, so the copy shares no subtree with the original.
      f = (CVFormula)this.Clone();
			// The Formatting setter copies the list, so the clone's formatting can change
			// independently.
			f.Formatting = _Formatting;
			
			foreach (CVFormula C in _Operands)
			{
				f.SetOperand(iCount, C.DeepClone());
				iCount++;
			}
			
			return f;
		}
		
		public virtual void Verify()
		{
			Verify(null);
		}
		
		public virtual void Verify(ICVFormulaErrorCollector ErrList)
		{
			foreach (CVFormula f in _Operands)
			{
				f.Verify(ErrList);
			}
			
			// An ArgumentCount of zero accepts any number of operands. A negative count means "at
			// least that many", so -2 accepts 2 or more operands. A positive count must match
			// exactly, so 2 with 3 operands is reported.
			if (ArgumentCount != 0 && !(ArgumentCount < 0 & (_Operands.Count >= -ArgumentCount)))
			{
				if (_Operands.Count != ArgumentCount)
					MyThrow(new CVFormulaArgumentCountException(Position, OperatorName, _Operands.Count, ArgumentCount), ErrList);
			}
		}

		
		protected virtual TreeNode MakeTree()
		{
			TreeNode n = new TreeNode();
			
			n.Text = OperatorName;
			// Enclosing is tested as a flag, so combined operator types also show their closing
			// name.
			if ((OperatorType & ecv_OperatorType.Enclosing) == ecv_OperatorType.Enclosing)
			{
				n.Text = n.Text + " " + EndOperatorName;
			}
			
			foreach (CVFormula f in _Operands)
			{
				n.Nodes.Add(f.MakeTree());
			}
			
			return n;
		}
		
    /// <summary>
    /// Returns a list of the names of all target layers used in this formula.
    /// </summary>
    /// <returns></returns>
    public ArrayList GetTargetLayerNames()
		{
			ArrayList list = new ArrayList();
			return GetTargetLayerNames(true, list);
		}


		/// <summary>
		/// Returns a list of all target layers used in this formula.
		/// </summary>
		/// <returns></returns>
		public ArrayList GetTargetLayers()
		{
			ArrayList list = new ArrayList();
			foreach (string sLayerName in GetTargetLayerNames())
			{
				try
				{
					list.Add(_Analysis.Layers[sLayerName]);
				}
				catch
				{
				}
			}

			return list;
		}
		
		/// <summary>
		/// Returns a list of all of the elements that depend on this formula.
		/// </summary>
		/// <param name="HostLayerName">The layer name in which this formula will appear.</param>
		/// <param name="immediate">if true, returns only the immediate precedents.</param>
		/// <returns></returns>
    public virtual CVDependencyList GetDependents(string HostLayerName, bool immediate)
    {
      CVDependencyList retList = new CVDependencyList();

      foreach (ICVFormula f in _Operands)
      {
        CombineDependencyLists(retList, f.GetDependents(HostLayerName, immediate));
      }

      return retList;
    }

		/// <summary>
		/// Returns a list of all of the elements that:
		/// 1) this formula relies on to be evaluated, and
		/// 2) any precedents of those elements, unless the immediateOnly parameter is true
		/// </summary>
		/// <param name="HostLayerName">The layer name which will be the host layer for this formula.</param>
		/// <param name="immediate">if true, then we only retrieve immediate dependencies.</param>
		/// <returns></returns>
    public virtual CVDependencyList GetPrecedents(string HostLayerName, bool immediate)
    {
      CVDependencyList list = new CVDependencyList();
      string LayerName = null;
      string sFieldName = null;
      ICVLookup look = null;
      ecv_ComponentType comptype = new ecv_ComponentType();
      ICVAnalysisComponent comp = null;
      ICVScenario scen = null;
      CVScenarioList scenList = null;

      try
      {
        if (this is CVOpLookup)
        {
          if (HostLayerName == null)
            look = CVFormulaHelper.ParseLookup(this.Analysis, this.GetOperand(0).FormulaString, "");
          else
            look = CVFormulaHelper.ParseLookup(this.Analysis, this.GetOperand(0).FormulaString, HostLayerName);
          // Makes the lookup raise its errors here, where they are turned into an
          // element-not-found error below.
          look.ThrowErrors = true;	// don't want to lose lookup exception
          switch (look.Type) 
          {
            case ecv_LookupType.Conversion:
              break;
            case ecv_LookupType.Attribute:
              comptype = ecv_ComponentType.Attribute;
              if (look.LayerSpecified)
              {
                LayerName = look.LayerName;
                sFieldName = look.ElementName;

                // The "shape" name is matched case-insensitively and replaced with the layer's
                // real geometry field name.
                if (sFieldName.ToLower() == "shape")
                  sFieldName = ArcHelper.GetShapeFieldName(look.GetLayer().GetArcLayer());
              }
              else
              {
                // Without an explicit layer, the attribute is resolved against the host layer,
                // which may be null.
                LayerName = HostLayerName;
                sFieldName = look.ElementName;
              }
              comp = this.Analysis.Layers[LayerName].Attributes[sFieldName];
              scen = look.GetScenario();
              break;
            case ecv_LookupType.Assumption:
              comptype = ecv_ComponentType.Assumption;
              comp = look.GetElement();
              scen = look.GetScenario();
              break;
            case ecv_LookupType.Indicator:
              comptype = ecv_ComponentType.Indicator;
              comp = look.GetElement();
              scen = look.GetScenario();
              break;
            case ecv_LookupType.Layer:
              ICVLayer vLayer = null;
              
              vLayer = look.GetLayer();

              comptype = ecv_ComponentType.Attribute;

              // Either we are just mentioning a layer, which means concatenate
              // (still not implemented) or we are mentioning a field.  For the
              // time being, we will pick the shape field.  If the shape field
              // doesn't exist, then we have to say some other field is a
              // dependent (because the raster will encode some data (stat95)
              // into that attribute.)  We will therefore pick the OID field.
              if (vLayer.SourceType == ecv_DatasetType.Raster)
              {
                // rasters don't have a field, so the component they're dependent
                // on is the layer itself (for now).
                comp = vLayer;
                break;
              }
              
              sFieldName = ArcHelper.GetShapeFieldName(vLayer.GetArcLayer());
              // Layers with no geometry field fall back to the OID field. If neither exists, no
              // component is added.
              if (sFieldName.Length == 0)
                sFieldName = ArcHelper.GetOIDFieldName(vLayer.GetArcLayer());

              if (sFieldName.Length > 0)
              {
                comp = vLayer.Attributes.GetByFieldName(sFieldName);
                
                // Returns the attribute's name rather than the raw field name.
                sFieldName = comp.Name;	// make sure the name we're returning is the name of the attribute, not the actual field.
              }
              break;
          }
        }
        else if (this is CVSpatialAggregateFormula || this is CVGridAggregateFormula)
        {
          ArrayList targetLayers = GetTargetLayers();  // returns all target layers for pure aggregates, and the current layer for spatial formulas
          string shapeFieldName = null;

          ICVLayer targetLayer = null;
          if (targetLayers.Count > 0)
            targetLayer = (ICVLayer)targetLayers[0];
          else
          {
            try
            {
              targetLayer = this.Analysis.Layers[HostLayerName];
            }
            catch (Exception)
            {
              // A missing host layer is reported as a formula error instead of the layer
              // collection's own exception.
              throw new CVFormulaNoHostLayerException(this.Position, this.OperatorName);
            }
          }

          if (targetLayer != null)
          {
            shapeFieldName = ArcHelper.GetShapeFieldName(targetLayer.GetArcLayer());
            // this covers aggregates from non-geographic tables and from rasters, which don't
            // have a shape field, and can't be dependents.
            if (shapeFieldName.Length > 0)
            {
              comp = targetLayer.Attributes.GetByFieldName(shapeFieldName);
            }
          }
        }

        if (scen != null)
        {
          scenList = new CVScenarioList();
          scenList.Add(scen);
        }

        // the formula can reference a component of type layer, which return a null attribute.
        // We don't want to add a dependency if this happens
        if (comp != null)
        {
          // Skips a component that is already listed with the same scenario list, so repeated
          // references appear once.
          if (!list.ContainsComponent(comp, scenList)) 
            list.AddComponent(comp, scenList);

          // With immediate false, the component's own precedents are merged in, giving the
          // transitive set.
          if (!immediate)
          {
            CombineDependencyLists(list, comp.Precedents);
          }
        }

        // if it's a lookup function, we need to check in case the layer parsed by the LookupFunc 
        //  references a raster. If it does, the raster is now a dependency.
        if (this is CVOpOverlapWeightedAvg ||
          this is CVOpOverlapMost ||
          this is CVOpOverlapSum ||
          this is CVOpOverlapLength ||
          this is CVOpGetFromClosest)
        {
          // Our sub-formula is indeterminate. This means that we need to Execute it to ensure that
          // when we call Layers[LayerName] below we'll get a valid layer. Because our LookupFunc
          // may go outside the analysis, just "get" a layer directory is not sufficient.
          // WARNING: beware of this, as i don't think we actually use the values for execution, and we 
          //          just get out their types without knowing their final parameters. Maybe we 
          //          could move this bit somewhere else.
          this.SetLocalVariable("[]lookup", true);
          // The operand's result must be a CVLookup, or the cast throws.
          try { look = (CVLookup)this.GetOperand(0).Execute(); }
          finally { this.SetLocalVariable("[]lookup", null); }

          ICVLayer vLayer = null;
          string SFName = null;

          vLayer = look.GetLayer();

          // Now that we've resolved the layer, the remaining steps are the same as in the CVOpLookup case above
          SFName = ArcHelper.GetShapeFieldName(vLayer.GetArcLayer());
          if (SFName.Length > 0)
          {
            comp = vLayer.Attributes.GetByFieldName(SFName);
            if (!list.ContainsComponent(comp, scenList))
              list.AddComponent(comp, scenList);
          }
        }

      }
      catch (RenmeLix.Utility.AnalysisException)
      {
        // Turns any analysis error in the steps above into an element-not-found error. It carries
        // whatever field, type and layer had been resolved so far, which may still be null.
        throw new CVFormulaElementNotFoundException(this.Position, this.OperatorName, sFieldName, comptype, LayerName);
      }

      // now ask the children
      CVDependencyList moreList = null;
      // Children are asked after this node's own dependency, so this node's entries come first in
      // the list.
      foreach (CVFormula child in this.Operands)
      {
        moreList = child.GetPrecedents(HostLayerName, immediate);
        CombineDependencyLists(list, moreList);
      }

      return list;
    }

    public virtual void CleanupTemporaryCalculations()
    {
      try
      {
        // Temporaries are collected from the whole formula, and the true argument has them removed
        // as they are taken.
        ArrayList temps = CVFormulaHelper.GetFormulaTemporaryVariables(this, true);
        ESRI.ArcGIS.Carto.IFeatureIndex index = null;

        // empty the Cache 1 time per Workspace. 
        System.Collections.ArrayList workspaceNames = new System.Collections.ArrayList();

        foreach (object o in temps)
        {
          try
          {
            index = o as ESRI.ArcGIS.Carto.IFeatureIndex;
            if (index != null)
            {
              // Feature indexes only hold COM resources, so they are released rather than deleted.
              System.Runtime.InteropServices.Marshal.ReleaseComObject(index);
            }
            else if (o is ESRI.ArcGIS.Geodatabase.IDataset)
            {
              ESRI.ArcGIS.Geodatabase.IDataset ds = (ESRI.ArcGIS.Geodatabase.IDataset)o;
              // Temporary datasets are deleted before their COM reference is released. The other
              // order would leave nothing to call Delete on.
              ds.Delete();
              System.Runtime.InteropServices.Marshal.ReleaseComObject(ds);
            }
            else if (o is ICVLayer)
            {
              // this is expensive, so just do it once per workspace, not on every layer in that workspace.
              // This is a hack!  We need to find an efficient way to ensure that the cache is empty of
              // temporary layers, but that we don't tell individual layers to empty the cache.  One idea
              // is to create a key that is visible to everyone, add it to the cache, and check it out,
              // which will empty the cache of anything that was created prior to that moment.
              ESRI.ArcGIS.Geodatabase.IDataset ds = ((ICVLayer)o).GetArcLayer() as ESRI.ArcGIS.Geodatabase.IDataset;
              // The workspace name is the key, so several temporary layers in one workspace empty
              // its spatial cache only once.
              if (ds != null
                && !workspaceNames.Contains(((ESRI.ArcGIS.Geodatabase.IDataset)ds.Workspace).Name))
              {
                ((ESRI.ArcGIS.Geodatabase.ISpatialCacheManager2)ds.Workspace).EmptyCache();
                workspaceNames.Add(((ESRI.ArcGIS.Geodatabase.IDataset)ds.Workspace).Name);
              }
            }
          }
          catch (Exception)
          {
            // we can't really delete it.  Since it's just a temp, don't worry about.
          }
        }
      }
      catch (Exception)
      {
        // don't worry about this -- our job is just cleanup
      }
    }

    public virtual ArrayList GetTemporaryVariables(bool removeVariables)
    {
      return null;
    }

    /// <summary>
    /// Clears any parsed layers. This will force a re-parse of the spatial lookup. Used to handle ambiguous runtime lookups.
    /// </summary>
    public virtual void ClearLookups()
    {
      foreach (ICVFormula operand in Operands)
      {
        operand.ClearLookups();
      }
    }

    #endregion
		
		#region IterateThroughOperands methodsv
		
		protected virtual void VerifySelected (int iStart, int iCount)
		{
			VerifySelected(iStart, iCount, null);
		}
		
		protected virtual void VerifySelected (int iStart)
		{
			VerifySelected(iStart, 0, null);
		}
		
		protected virtual void VerifySelected (int iStart, int iCount, CVFormulaErrorCollector ErrList)
		{
			int iEnd = 0;
			int i = 0;
			
			// A count of zero means "through the last operand". For example, start 2 with count 3
			// covers indexes 2 to 4.
			if (iCount == 0) iEnd = _Operands.Count - 1;
			else iEnd = iStart + iCount - 1;
			
			for (i = iStart; i <= iEnd; i++)
			{
				((CVFormula)_Operands[i]).Verify(ErrList);
			}
			
			if (ArgumentCount != 0 && !(ArgumentCount < 0 & (_Operands.Count >= -ArgumentCount)))
			{
				if (_Operands.Count != ArgumentCount)
					MyThrow(new CVFormulaArgumentCountException(Position, OperatorName, _Operands.Count, ArgumentCount), ErrList);
			}
		}
		

		#endregion
		
		#region verification helper methods

		protected void MyThrow(Exception e, ICVFormulaErrorCollector ErrList)
		{
			// With no collector the error is thrown at once. With a collector it is recorded and
			// verification continues.
			if (ErrList == null)
				throw e;
			else
				ErrList.AddError(e);
		}
		
		protected void MyWarn(Exception e, ICVFormulaErrorCollector ErrList)
		{
      // Warnings are dropped when there is no collector. They are never thrown.
      if (ErrList != null)
				ErrList.AddWarning(e);
		}


		#endregion

    public virtual ArrayList GetTargetLayerNames(bool bIgnoreSelf, ArrayList list)
    {
      return GetTargetLayerNames(bIgnoreSelf, false, list);
    }
		
    public virtual ArrayList GetTargetLayerNames(bool bIgnoreSelf, bool bIgnoreParent, ArrayList list)
		{
      // The parent is always asked with bIgnoreSelf false. The result therefore holds the target
      // layers of every ancestor, nearest first, while this node's own layer is included only when
      // asked for.
      if (!bIgnoreSelf && _sTargetLayer != null)
				list.Add(_sTargetLayer);
			
      if (_Parent != null && !bIgnoreParent)
			{
				_Parent.GetTargetLayerNames(false, list);
			}
			
			return list;
		}
		
		#region protected methods used to help extend the functionality
		// so that we can make certain calculations happen automatically without
		// having to check all of the kind of formulae we have every time we do it
		// Each of these calculations depends on the category or type of formula
		
		protected void SetUnits(string sUnits, int iDimension)
		{
			_Units = new CVFormulaUnits(sUnits, iDimension);
		}
		
    protected void CombineDependencyLists(CVDependencyList dest, CVDependencyList src)
    {
      // Merges without duplicates, comparing component and scenarios together.
      foreach (CVDependency d in src)
      {
        if (!dest.ContainsComponent(d.Component, d.Scenarios)) 
          dest.AddComponent(d.Component, d.Scenarios);
      }
    }
		
		/// <summary>
		/// Tests to see if one type can be automatically coerced into another.
		/// </summary>
		/// <param name="sourceType">The type being cast from.</param>
		/// <param name="destType">The type being cast to.</param>
		/// <returns></returns>
		protected bool CanCoerce(ecv_FormulaReturnType sourceType, ecv_FormulaReturnType destType)
		{
			// We should only say that you can coerce a value into a certain type if
			// the formula engine will do it automatically

			// If the types are the same, they definitely can be coerced
			if (sourceType == destType)
				return true;

			// The source can be coerced from a number, boolean, 
			// string if the destination type is one of these, or you can automatically
			// coerce any type into an object.
			switch (destType)
			{
				case ecv_FormulaReturnType.Boolean:
					if (sourceType == ecv_FormulaReturnType.Number)
						return true;
					break;
				case ecv_FormulaReturnType.Number:
					if (sourceType == ecv_FormulaReturnType.Boolean)
						return true;
					break;
				case ecv_FormulaReturnType.Object:
					return true;
				case ecv_FormulaReturnType.String:
					if (sourceType == ecv_FormulaReturnType.Boolean 
						|| sourceType == ecv_FormulaReturnType.Date
						|| sourceType == ecv_FormulaReturnType.Number)
						return true;
					break;
				default:
					return false;
			}

			return false;
		}

		#endregion


    public static bool ValuesEqual(object a, object b)
    {
      try
      {
        // If either side is a string, both are compared as text, so 5 and "5" are equal.
        if (a is string || b is string)
        {
          return Convert.ToString(a) == Convert.ToString(b);
        }
        else if (a is double || a is float || b is double || b is float)
        {
          double ad;
          // Floats go through their string form. A float 0.1 widened directly gives
          // 0.100000001490116, while its text "0.1" parses to 0.1 and matches a double 0.1.
          if (a is float)
            ad = Convert.ToDouble(a.ToString());
          else
            ad = Convert.ToDouble(a);
          
          double bd;
          if (b is float)
            bd = Convert.ToDouble(b.ToString());
          else
            bd = Convert.ToDouble(b);

          return (ad == bd);
        }
        else if (a is Int64)
        {
          return Convert.ToInt64(b) == Convert.ToInt64(a);
        }
        else if (b is Int64)
        {
          return Convert.ToInt64(a) == Convert.ToInt64(b);
        }
        else if (a is Int32 || a is Int16)
        {
          return Convert.ToInt32(b) == Convert.ToInt32(a);
        }
        else if (b is Int32 || b is Int16)
        {
          return Convert.ToInt32(a) == Convert.ToInt32(b);
        }
      }
      catch (Exception)
      {
        // fall below.  
      }
      // Reached when no numeric or string rule applied, or when a conversion failed. In that case
      // a's own Equals decides.
      return a.Equals(b);
    }

		private string GetFormulaString()
		{
			return GetFormulaString(false);
		}
		
		private string GetFormulaString(bool bFormatted)
		{
			string sResult = null;
			int iCount = 0;
			
			if (OperatorType == ecv_OperatorType.Dyadic)
			{
				if (ArgumentCount == 1)
				{
					if (bFormatted)
					{
						sResult = OperatorName + " " + ((CVFormula)_Operands[0]).FormattedString;
					}
					else
					{
						sResult = OperatorName + " " + ((CVFormula)_Operands[0]).FormulaString;
					}
				}
				else
				{
					if (bFormatted)
					{
						sResult = ((CVFormula)_Operands[0]).FormattedString
							+ " " + OperatorName + " " + ((CVFormula)_Operands[1]).FormattedString;
					}
					else
					{
						sResult = ((CVFormula)_Operands[0]).FormulaString
							+ " " + OperatorName + " " + ((CVFormula)_Operands[1]).FormulaString;
					}
				}
			}
			else if ((OperatorType & ecv_OperatorType.Enclosing) ==
				ecv_OperatorType.Enclosing)
			{
				sResult = OperatorName + " ";
				iCount = 0;
				
				foreach (CVFormula f in _Operands)
				{
					if (iCount > 0) sResult += ", ";
					iCount++;
					if (bFormatted)
					{
						sResult += f.FormattedString;
					}
					else
					{
						sResult += f.FormulaString;
					}
				}
				
				sResult = sResult + " " + EndOperatorName;
			}
			else if (OperatorType == ecv_OperatorType.Function)
			{
				sResult = OperatorName + " ( ";
				iCount = 0;
				
				foreach (CVFormula f in _Operands)
				{
					if (iCount > 0) sResult += ", ";
					iCount++;
					if (bFormatted)
					{
						sResult += f.FormattedString;
					}
					else
					{
						sResult += f.FormulaString;
					}
				}
				
				sResult += " )";
			}
			else if (OperatorType == ecv_OperatorType.Value)
			{
				sResult = OperatorName;
			}

			return sResult;
		}

		public virtual object GetLocalVariable(string sVar)
		{
			// A null value counts as unset. The lookup walks up the parents, and at the root the
			// variable's own name is returned, so "x" comes back as "x".
			object o = _LocalVariables[sVar];
			if (o == null)
			{
				if (_Parent == null)
					return sVar;

				return _Parent.GetLocalVariable(sVar);
			}

			return o;
		}

		public void SetLocalVariable(string sVar, object Value)
		{
			_LocalVariables[sVar] = Value;
		}


    /// <summary>
    /// Same walk, except that bReturnNothing gives null at the root instead of the name.
    /// </summary>
    public virtual object GetLocalVariable(string sVar, bool bReturnNothing)
    {
      if (!bReturnNothing)
      {
        return GetLocalVariable(sVar);
      }

      object o = _LocalVariables[sVar];
      if (o == null)
      {
        if (_Parent == null)
          return null;

        return _Parent.GetLocalVariable(sVar, bReturnNothing);
      }

      return o;
    }

		public void ClearLocalVariable(string sVar)
		{
			if (_LocalVariables.ContainsKey(sVar))
				_LocalVariables.Remove(sVar);
		}

		public abstract object Execute();

    #region Overriden Methods
    public abstract ICVFormula Clone();
    #endregion

    public ArrayList Formatting
		{
			get { return _Formatting; }
			set { _Formatting = new ArrayList(value); }
		}
		
		public string AddFormatting(string sFormula)
		{
			// With no formatting entries, the text is returned as is and no parse is done.
			if (_Formatting == null || _Formatting.Count == 0) return sFormula;
			
			ArrayList toks = null;
			int iPos = 0;
			int iCurrToken = 0;
			int iCurrFmt = 0;
			string sResult = "";

      CVFormulaParser cp = new CVFormulaParser(this._Analysis);
			cp.Parse(sFormula, false);
			toks = cp.Tokens;
			
			// Formatting entries with a negative token index are placed before the first token.
			// The entries must be sorted by token, because each index is consumed only once in
			// order.
			while (iCurrFmt < _Formatting.Count && ((CVFormulaFormatting)_Formatting[iCurrFmt]).Token < 0)
			{
				sResult += ((CVFormulaFormatting)_Formatting[iCurrFmt]).Text;
				iCurrFmt++;
			}
			
			foreach (CVFormulaToken t in toks)
			{
				// Copies the source text up to the end of this token, then appends any formatting
				// attached to the token.
				sResult += sFormula.Substring(iPos, t.End - iPos);
				iPos = t.End;
				
				while (iCurrFmt < _Formatting.Count && ((CVFormulaFormatting)_Formatting[iCurrFmt]).Token == iCurrToken)
				{
					sResult += ((CVFormulaFormatting)_Formatting[iCurrFmt]).Text;
					iCurrFmt++;
				}
				
				iCurrToken++;
			}
			
			// Text after the last token is not copied into the result.
			return sResult;
		}
	
		private static bool Contains(char[] chars, char c)
		{
			foreach (char a in chars)
			{
				if (a == c)
					return true;
			}

			return false;
		}

    protected virtual void SetInfo(string sDescription, string sInitialArgs)
    {
      _Desc = sDescription;
      _Args = sInitialArgs;

    }

    protected virtual void AddKeywords(System.Collections.ICollection Words)
    {
      _Keywords.AddRange(Words);
    }

    protected virtual void AddCategories(System.Collections.ICollection CategoryNames)
    {
      _Categories.AddRange(CategoryNames);
    }

    protected virtual void SetArgumentInfo(int index, ICVArgumentInformation info)
    {
      // Pads with nulls so argument info can be set in any order.
      while (_Arguments.Count <= index)
      {
        _Arguments.Add(null);
      }

      _Arguments[index] = info;
    }

    public virtual bool GetHasKeyword(string word)
		{
			word=word.ToLower();

      // do partial string matching, instead of exact matching, to match the description
      // version.
      if (OperatorName.ToLower().IndexOf(word) >= 0)
				return true;

			foreach (string x in _Keywords)
			{
        if (x != "" && word.IndexOf(x) >= 0)
					return true;
			}

			return false;
		}

    /// <summary>
    /// Gets the Categories associated with the operator
    /// </summary>
    public virtual System.Collections.IList Categories
    {
      get { return _Categories; }
    }

    /// <summary>
    /// Gets the Keywords associated with the operator.
    /// </summary>
    public virtual System.Collections.IList Keywords
    {
      get { return _Keywords; }
    }

    /// <summary>
    /// Gets the Description for the operator.
    /// </summary>
    public virtual string Description
    {
      get { return _Desc; }
    }

    /// <summary>
    /// Gets the Insert Info for the function that is the initial 
    /// method signature displayed when the function is inserted 
    /// into the formula sidebar.
    /// </summary>
    public virtual string InitialArguments
    {
      get { return _Args; }
    }

    public virtual ICVArgumentInformation GetArgumentInfo(int index)
    {
      // An index with no argument info gives null rather than an error.
      if (_Arguments.Count > index)
        return (ICVArgumentInformation)_Arguments[index];
      else
        return null; ;
    }

	}
}
