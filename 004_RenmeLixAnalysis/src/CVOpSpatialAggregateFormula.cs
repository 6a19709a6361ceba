/*
 * Two abstract formula bases aggregate values from the rows of a lookup layer that relate
 * spatially to the current host feature. Aggregate runs the target operand as a lookup, picks a
 * spatial relation from the concrete formula type, queries the lookup layer and, when a selection
 * operand exists, may filter each candidate row before handing it to the derived class's
 * ProcessRow. ProcessRow returns false to stop the loop early. Per-evaluation state moves through
 * the shared _LocalVariables table under keys such as "__currentrow", "__layer" plus a lowercase
 * layer name, "__scenario", and cache entries that GetTemporaryVariables later collects. The
 * overlap subclass first tries a cached intersection feature class of host and lookup layers,
 * queried by host OID, and otherwise falls back to a direct spatial query or to the base path.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using RenmeLix.Analysis;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Geoprocessing;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.DataSourcesGDB;
using RenmeLix.Utility;

namespace RenmeLix.Analysis
{
    /// <summary>
    /// Abstract base for spatial aggregate operators; a derived class sets _iTargetField (and
    /// optionally _bTargetMustBeNumeric), implements ProcessRow to accumulate its result, and calls
    /// Aggregate to drive the query.
    /// </summary>
    public abstract class CVSpatialAggregateFormula : CVFormula
    {
        /// <summary>
        /// Convenience constructors chain to the seven-argument form with an empty end operator
        /// name; the five-argument one also defaults the return type to Object.
        /// </summary>
        public CVSpatialAggregateFormula(ICVAnalysis analysis, string sOpName, ecv_OperatorType Type, int iArgCount, int iPriority, ecv_FormulaReturnType ReturnType)
            : this(analysis, sOpName, Type, iArgCount, iPriority, ReturnType, "")
        {
        }
        public CVSpatialAggregateFormula(ICVAnalysis analysis, string sOpName, ecv_OperatorType Type, int iArgCount, int iPriority)
            : this(analysis, sOpName, Type, iArgCount, iPriority, ecv_FormulaReturnType.Object, "")
        {
        }
        public CVSpatialAggregateFormula(ICVAnalysis analysis, string sOpName, ecv_OperatorType Type, int iArgCount, int iPriority, ecv_FormulaReturnType ReturnType, string sEndOpName)
            : base(analysis, sOpName, Type, iArgCount, iPriority, ReturnType, sEndOpName)
        {
        }
        /// <summary>
        /// Aggregate sets this per run: 0 while an attribute name still has to be resolved, -1 when
        /// the whole row or shape is wanted, otherwise the field's index in the result rows.
        /// </summary>
        protected int _iSelectedField;      // the field that will be selected from a query of a feature layer in the spatial factor
        /// <summary>
        /// Index into _Operands of the lookup operand; it is executed with the "[]lookup" flag set
        /// so it yields an ICVLookup rather than a value.
        /// </summary>
        protected int _iTargetField;    // must be provided by derived class
        /// <summary>
        /// When true, Verify reports an attribute lookup whose field type is String, Date or Blob
        /// as not numeric.
        /// </summary>
        protected bool _bTargetMustBeNumeric;
        // must be provided by derived class

        protected int _iSelectionField = 1;     // by default, the selection field is after the target field

        /// <summary>
        /// Receives each selected row; returning false ends the query loop in Aggregate after that
        /// row.
        /// </summary>
        public abstract bool ProcessRow(IRow row);

        /// <summary>
        /// Read-only view of _iSelectedField for derived ProcessRow implementations.
        /// </summary>
        protected int SelectedField
        {
            get
            {
                return _iSelectedField;
            }
        }
        // invoked by derived classes
        protected void Aggregate()
        {
            // Aggregate has two routes: a single-row route that passes one already-current row
            // straight to ProcessRow, and a query route that finds related rows in the lookup
            // layer and feeds them through the optional selection formula.
            IRow rec = null;			// record
            IRow hostrec = null;
            ICursor resultCursor = null;
            bool bCallSelection = false;
            ICVLookup lookup = null;
            ICVLayer targetLayer = null;
            ICVLayer layer = null;
            ICVScenario scenario = null;
            ISpatialFilter spatialfilter = null;
            ICVFormula selectionFormula = null;
            string elementname = null;
            ArrayList targetLayers = null;
            bool bSelected = false;
            bool isSameRow = false;

            // get the scenario
            scenario = (ICVScenario)GetLocalVariable("__scenario", true);

            // get the geometry of the lookup that we're querying against
            lock (_LocalVariables.SyncRoot)
            {
                // Setting "[]lookup" makes the target operand return its lookup object; the flag
                // and any local "__currentrow" entry are removed inside the same lock, so the flag
                // never stays set after this block.
                _LocalVariables["[]lookup"] = true;
                lookup = (ICVLookup)((CVFormula)_Operands[_iTargetField]).Execute();
                _LocalVariables.Remove("[]lookup");
                _LocalVariables.Remove("__currentrow");
            }

            // get the layer we're currently processing the spatial factor for
            targetLayers = GetTargetLayers();

            // The host layer is the first target layer when the formula names one, otherwise the
            // "__layer" variable of the running evaluation.
            if (targetLayers.Count > 0)
            {
                targetLayer = (ICVLayer)targetLayers[0];
            }
            else
                targetLayer = (ICVLayer)GetLocalVariable("__layer", true);

            // Kept so the loop below can skip the host row when the lookup layer is the host layer
            // itself.
            hostrec = (IRow)GetLocalVariable("__currentrow", true);
            // A scenario named in the lookup replaces the "__scenario" variable, but only when it
            // resolves to a non-null scenario.
            if (lookup.ScenarioSpecified)
            {
                ICVScenario thisScenario = lookup.GetScenario();
                if (thisScenario != null)
                    scenario = thisScenario;
            }

            // An unparseable lookup is reported as a syntax error at this operator's position.
            if (lookup.Type == ecv_LookupType.Error)
            {
                throw new CVFormulaSyntaxErrorException(Position, OperatorName);
            }

            // Layer lookups always take the spatial route; attribute lookups take it only for the
            // overlap and search-area types listed, and every other attribute lookup goes to the
            // single-row route below.
            if (lookup.Type == ecv_LookupType.Layer ||
                (lookup.Type == ecv_LookupType.Attribute &&
                ((this is CVOpOverlapWeightedAvg) ||
                this is CVOpOverlapMost ||
                this is CVOpOverlapLength ||
                this is CVOpOverlapSum ||
                this is CVOpDefineSearchAreaFormula)))
            {
                try
                {
                    // ThrowErrors makes GetLayer raise on a missing layer; any exception is turned
                    // into a component-missing error carrying the lookup's layer name.
                    lookup.ThrowErrors = true;
                    layer = lookup.GetLayer();
                }
                catch (Exception)
                {
                    throw new CVFormulaComponentMissingException(ecv_ComponentType.Layer, lookup.LayerName);
                }

                // The relation starts as undefined; a formula type that matches none of the
                // branches below keeps it, and the filter is then dropped before the query.
                spatialfilter = new SpatialFilter();
                spatialfilter.SpatialRel = esriSpatialRelEnum.esriSpatialRelUndefined;

                // The query geometry is a simplified copy of the host row's shape, so the host row
                // must be an IFeature here.
                spatialfilter.Geometry = CVFormulaHelper.Simplify(((IFeature)GetLocalVariable("__currentrow", true)).ShapeCopy);
                if (this is CVOpContains)
                {
                    // Contains, Intersects-family and IsContainedIn map directly onto the matching
                    // ArcGIS spatial relations.
                    spatialfilter.SpatialRel = esriSpatialRelEnum.esriSpatialRelContains;
                }
                else if (this is CVOpIntersects | this is CVOpOverlapArea |
                    this is CVOpOverlapLength | this is CVOpOverlapWeightedAvg |
                    this is CVOpOverlapMost | this is CVOpOverlapSum)
                {
                    spatialfilter.SpatialRel = esriSpatialRelEnum.esriSpatialRelIntersects;
                }
                else if (this is CVOpIsContainedIn)
                {
                    spatialfilter.SpatialRel = esriSpatialRelEnum.esriSpatialRelWithin;
                }
                else if (this is CVOpCenterContains)
                {
                    // CenterContains only uses an envelope-intersects test; any finer centre test
                    // is left to the derived ProcessRow.
                    spatialfilter.SpatialRel = esriSpatialRelEnum.esriSpatialRelEnvelopeIntersects;
                }
                else if (this is CVOpIsCenterContainedIn)
                {
                    spatialfilter.SpatialRel = esriSpatialRelEnum.esriSpatialRelWithin;
                    // The host geometry is replaced by the centroid of its envelope, e.g. an
                    // envelope from (0,0) to (10,4) gives the point (5,2), which is then tested
                    // with Within.
                    spatialfilter.Geometry = ((IArea)spatialfilter.Geometry.Envelope).Centroid;
                }
                else if (this is CVOpDefineSearchAreaFormula)
                {
                    // The search area supplied by the derived formula replaces the host shape;
                    // with no search area the relation stays undefined and no spatial test is
                    // applied.
                    CVOpDefineSearchAreaFormula thisFormula = (CVOpDefineSearchAreaFormula)this;
                    if (thisFormula.SearchArea != null)
                    {
                        spatialfilter.Geometry = thisFormula.SearchArea;
                        spatialfilter.SpatialRel = esriSpatialRelEnum.esriSpatialRelIntersects;
                    }
                }
            }
            else
            {
                // Single-row route: 0 signals that the field still has to be resolved from
                // elementname.
                _iSelectedField = 0;

                // get the field name that we're using for operation (e.g. the _x_ in SUM(_x_))
                elementname = lookup.ElementName;

                // With a layer in the lookup, the row comes from the "__layer" variable holding
                // that layer's current row during an outer iteration.
                if (lookup.LayerSpecified)
                {
                    // If its result set is a layer, return the row if it's currently seeking that row
                    // Get the variable representing that layer's row, if it's there
                    try
                    {
                        lookup.ThrowErrors = true;
                        layer = lookup.GetLayer();
                    }
                    catch (Exception)
                    {
                        throw new CVFormulaComponentMissingException(ecv_ComponentType.Layer, lookup.LayerName);
                    }
                    if (layer == null)
                        layer = (ICVLayer)GetLocalVariable("__layer", true);
                    // If no such row variable exists, rec stays null and execution falls through
                    // to the query route against this layer with no spatial filter.
                    rec = (IRow)GetLocalVariable("__layer" + layer.Name.ToLower(), true);
                }
                else
                {
                    // operating on one attribute (field) of the host record that was just gotten
                    rec = (IRow)GetLocalVariable("__hostrecord", true);		// pre-selected recordset
                    // Without a layer in the lookup the attribute belongs to the host record,
                    // which must have been provided by the caller.
                    if (rec == null)
                    {
                        throw new CVFormulaNoHostLayerException(Position, OperatorName);
                    }
                }

                // We've gotten the row and the attribute name
                // Now we execute the function on it
                if (rec != null)
                {
                    // Only one row is processed here, so the return value of ProcessRow does not
                    // matter.
                    ProcessRow(rec);
                    return;
                }
            }

            // Build a spatial cache
            BuildSpatialCache(layer);

            // Get the output attribute so we can set it
            if (lookup.Type == ecv_LookupType.Attribute)
            {
                // Query route: an attribute lookup names the field to aggregate; a layer lookup
                // uses whole rows, marked by -1.
                elementname = lookup.ElementName;
            }
            else
            {
                _iSelectedField = -1;
            }

            // If the lookup layer is the same as the iterated layer, the host row
            // must not be processed against itself
            if (targetLayer != null && hostrec != null && layer.Name == targetLayer.Name)
            {
                // Same layer name on both sides means the host row will appear in its own query
                // result and has to be skipped.
                isSameRow = true;
            }

            // The operand after the target field, if present, is a boolean selection formula
            // applied to candidate rows.
            if (_Operands.Count > _iSelectionField)
            {
                selectionFormula = GetOperand(_iSelectionField);
            }

            // If there's no selection formula and we don't have a spatial relationship, set the spatial filter to null 
            // so we don't waste time
            if (spatialfilter != null && spatialfilter.SpatialRel == esriSpatialRelEnum.esriSpatialRelUndefined)
            {
                // An undefined relation would match nothing useful, so the layer is queried with
                // no spatial constraint instead.
                spatialfilter = null;
            }
            // QueryDataSet reports through bCallSelection whether the selection formula still has
            // to be run on each row; when it comes back false every returned row counts as
            // selected.
            resultCursor = CVFormulaHelper.QueryDataSet(layer, spatialfilter, selectionFormula, scenario, ref bCallSelection);
            // get shape field name


            // don't do anything if they've specified an empty tgtfields
            if (resultCursor != null)
            {
                // check to see if the lookup field is the shape field
                if (_iSelectedField == 0)
                {
                    // A field named "shape" or matching the layer's shape field means whole
                    // features are aggregated, so the cursor must yield features.
                    if (elementname.ToLower() == "shape" || elementname.ToLower() == ArcHelper.GetShapeFieldName(layer.GetArcLayer()).ToLower())
                    {
                        _iSelectedField = -1;
                        try
                        {
                            // The cast only tests whether the cursor is a feature cursor; a
                            // failing cast becomes a not-a-feature-layer error.
                            IFeatureCursor foo = (IFeatureCursor)resultCursor;
                        }
                        catch (Exception)
                        {
                            throw new CVFormulaNotFeatureLayerException(Position, OperatorName, layer.Name);
                        }
                    }
                    else
                        _iSelectedField = resultCursor.FindField(layer.Attributes[elementname].FieldName);
                }

                // Loop through the features that return from the query
                IRow record = resultCursor.NextRow();
                // Each pass decides bSelected for the row and then either advances the cursor or
                // sets record to null to leave the loop.
                while (record != null)
                {
                    // If it's the same layer and the same row, don't re-execute on it
                    // If it's the same layer and the host row was modified, but it still meets the formula,
                    // it will get executed on
                    if (isSameRow && hostrec.OID == record.OID)
                    {
                        // The host row itself is never aggregated against itself, though other
                        // rows of the same layer still are.
                        bSelected = false;
                    }
                    else if (bCallSelection)
                    {
                        // The candidate is exposed both as its layer's current row and as
                        // "__currentrow" so lookups inside the selection formula resolve to it.
                        _LocalVariables["__layer" + layer.Name.ToLower()] = record;
                        _LocalVariables["__currentrow"] = record;

                        bSelected = Convert.ToBoolean(selectionFormula.Execute());
                    }
                    else
                    {
                        bSelected = true;
                    }
                    // Unselected rows are skipped; a selected row stops the loop when ProcessRow
                    // returns false, e.g. a derived class that needs only the first match.
                    if (!bSelected || (bSelected && ProcessRow(record)))
                    {
                        record = resultCursor.NextRow();
                    }
                    else
                    {
                        record = null;
                    }
                }
                // The cursor is a COM object and is released explicitly once the loop finishes.
                System.Runtime.InteropServices.Marshal.ReleaseComObject(resultCursor);
            }
            // Removes the row variables that the selection step may have set, so they do not leak
            // into later evaluations.
            _LocalVariables.Remove("__currentrow");
            _LocalVariables.Remove("__layer" + layer.Name.ToLower());
        }

        /// <summary>
        /// Fills _sTargetLayer from the lookup on first use before the base class builds the name
        /// list.
        /// </summary>
        public override ArrayList GetTargetLayerNames(bool bIgnoreSelf, ArrayList list)
        {
            if (_sTargetLayer == null)
            {
                GetTargetLayer();
            }
            return base.GetTargetLayerNames(bIgnoreSelf, list);
        }
        /// <summary>
        /// Runs the first sub-operand of the target operand, parses its text as a lookup, and
        /// records its layer name for layer or attribute lookups; other lookup types leave
        /// _sTargetLayer null.
        /// </summary>
        private void GetTargetLayer()
        {
            ICVLookup lookup = null;
            CVFormula operand = null;
            operand = (CVFormula)_Operands[_iTargetField];
            lookup = CVFormulaHelper.ParseLookup(this._Analysis, Convert.ToString(operand.GetOperand(0).Execute()), "");
            if (lookup.Type == ecv_LookupType.Attribute || lookup.Type == ecv_LookupType.Layer)
            {
                _sTargetLayer = lookup.LayerName;
            }
        }
        /// <summary>
        /// Verification without an error collector; errors go wherever MyThrow sends them when no
        /// list is given.
        /// </summary>
        public override void Verify()
        {
            Verify(null);
        }
        /// <summary>
        /// Beyond the base checks, confirms a host layer exists, compares spatial references of
        /// host and lookup feature classes, validates the spatial lookup, and enforces a numeric
        /// target when required.
        /// </summary>
        public override void Verify(ICVFormulaErrorCollector ErrList)
        {
            base.Verify(ErrList);

            // Nothing is checked when the target operand is absent; the base verification covers
            // argument counts.
            if (_Operands.Count > _iTargetField)
            {
                ICVLookup hostLayerLookup = null;
                ICVLayer hostLayer = null;
                ICVLayer curLayer = null;
                ILayer nextArcLayer = null;
                IGeoDataset dataset = null;
                IGeoDataset nextDataset = null;
                ArrayList targetlayers = null;
                try
                {
                    // GetLookup runs the target operand in lookup mode; a non-lookup operand
                    // raises an invalid-lookup exception caught below.
                    hostLayerLookup = GetLookup();
                    curLayer = hostLayerLookup.GetLayer();
                    targetlayers = GetTargetLayers();
                    if (targetlayers.Count > 0)
                    {
                        hostLayer = (ICVLayer)targetlayers[0];
                    }
                    else
                        hostLayer = (ICVLayer)GetLocalVariable("__layer", true);

                    // Host layer resolution mirrors Aggregate: first target layer, else the
                    // "__layer" variable.
                    if (hostLayer == null)
                    {
                        MyThrow(new CVFormulaNoHostLayerException(Position, OperatorName), ErrList);
                    }
                    else
                    {
                        // Spatial references are compared only when the lookup layer is a feature
                        // class; then the host layer must be one too.
                        if (curLayer != null && curLayer.SourceType == ecv_DatasetType.FeatureClass)
                        {
                            // no need to compare spatial references if the second layer isn't a featureclass
                            if (hostLayer.SourceType != ecv_DatasetType.FeatureClass)
                            {
                                MyThrow(new CVFormulaNotFeatureLayerException(Position, OperatorName, hostLayer.Name), ErrList);
                            }
                            else
                            {
                                ILayer arcLayer = (ILayer)hostLayer.GetArcLayer();
                                nextArcLayer = (ILayer)curLayer.GetArcLayer();
                                dataset = (IGeoDataset)arcLayer;
                                nextDataset = (IGeoDataset)nextArcLayer;

                                // An unknown coordinate system on either layer is an error for
                                // each such layer; two known but different references only produce
                                // a warning.
                                if (dataset.SpatialReference is IUnknownCoordinateSystem || nextDataset.SpatialReference is IUnknownCoordinateSystem)
                                {
                                    if (dataset.SpatialReference is IUnknownCoordinateSystem)
                                    {
                                        MyThrow(new CVFormulaVerifyException(Position, OperatorName,
                                            CVResourceLoader.CreateErrorString("err_formula_nospatialreference",
                                            new string[] { hostLayer.Name })), ErrList);
                                    }
                                    if (nextDataset.SpatialReference is IUnknownCoordinateSystem)
                                    {
                                        MyThrow(new CVFormulaVerifyException(Position, OperatorName,
                                            CVResourceLoader.CreateErrorString("err_formula_nospatialreference",
                                            new string[] { curLayer.Name })), ErrList);
                                    }
                                }
                                else if (!ArcHelper.SpatialRefsEqual(dataset.SpatialReference, nextDataset.SpatialReference))
                                {
                                    MyWarn(new CVFormulaVerifyException(Position, OperatorName,
                                            CVResourceLoader.CreateErrorString("err_formula_differentspatialreferences",
                                        new string[] { curLayer.Name, hostLayer.Name, OperatorName })), ErrList);
                                }
                            }
                        }
                    }

                    // overlap, closest and proximity formulas verify the spatial lookup with the extra check turned off
                    if (this is CVOpOverlapWeightedAvg || this is CVOpGetFromClosest || this is CVOpOverlapMost || this is CVOpOverlapSum || this is CVOpNetworkGetFromClosest || this is CVProximityAggregateFormula)
                    {
                        // These formula types verify their spatial lookup with the final flag set
                        // to false; all others use the default.
                        CVFormulaHelper.VerifySpatialLookup(hostLayerLookup, Position, OperatorName, ErrList, false);
                    }
                    else
                    {
                        CVFormulaHelper.VerifySpatialLookup(hostLayerLookup, Position, OperatorName, ErrList);
                    }

                    // Only attribute lookups are checked for a numeric type; layer lookups pass
                    // regardless of _bTargetMustBeNumeric.
                    if (_bTargetMustBeNumeric && hostLayerLookup.Type == ecv_LookupType.Attribute)
                    {
                        ICVAttribute attribute = (ICVAttribute)hostLayerLookup.GetElement();
                        // A lookup whose element is not resolved yields null here and skips the
                        // type check.
                        if (attribute != null)
                        {
                            ecv_FieldType dataType = attribute.FieldProps.DataType;
                            if (dataType == ecv_FieldType.String ||
                                dataType == ecv_FieldType.Date ||
                                dataType == ecv_FieldType.Blob)
                            {
                                MyThrow(new CVFormulaAttributeNotNumericException(Position, OperatorName, attribute.Name), ErrList);
                            }
                        }
                    }
                }
                catch (CVFormulaException formulaEx)
                {
                    // Formula errors are routed to the collector; any other exception propagates
                    // unchanged to the caller.
                    MyThrow(formulaEx, ErrList);
                }
                catch (System.Exception ex)
                {
                    throw ex;
                }
            }
        }
        /// <summary>
        /// Runs the operand at iOperand (-1 meaning the target field) in lookup mode, keeping an
        /// already set "[]lookup" flag, e.g. a nested call made while the flag is true leaves it
        /// set for the outer caller.
        /// </summary>
        protected ICVLookup GetLookup(int iOperand)
        {
            ICVFormula op = null;
            bool old_lookup;

            if (iOperand == -1)
            {
                iOperand = _iTargetField;
            }
            op = GetOperand(iOperand);
            if (!(op is CVOpLookup))
                throw new CVFormulaInvalidLookupException(op.Position, ecv_InvalidLookupReason.SyntaxError, "");

            if (_LocalVariables.Contains("[]lookup"))
            {
                old_lookup = Convert.ToBoolean(_LocalVariables["[]lookup"]);
            }
            else
            {
                old_lookup = false;
            }
            _LocalVariables["[]lookup"] = true;
            // The finally block removes the flag only if this call was the one that set it.
            try { return (CVLookup)op.Execute(); }
            finally
            {
                if (!old_lookup)
                    _LocalVariables.Remove("[]lookup");
            }
        }
        /// <summary>
        /// Lookup for the target operand that clears "[]lookup" unconditionally afterwards, unlike
        /// the overload above.
        /// </summary>
        protected ICVLookup GetLookup()
        {
            if (!(GetOperand(_iTargetField) is CVOpLookup))
                throw new CVFormulaInvalidLookupException(Position, ecv_InvalidLookupReason.SyntaxError, "");

            ICVFormula cForm = GetOperand(_iTargetField);
            _LocalVariables["[]lookup"] = true;
            try { return (CVLookup)cForm.Execute(); }
            finally { _LocalVariables.Remove("[]lookup"); }
        }

        /// <summary>
        /// Adds the layer to the spatial cache once per layer name, recording it under
        /// "__spatialCacheLayer"+name; a failed add leaves no record, so the next call tries again.
        /// </summary>
        protected void BuildSpatialCache(ICVLayer layer)
        {
            if (GetLocalVariable("__spatialCacheLayer" + layer.Name, true) == null)
            {
                try
                {
                    CVFormulaHelper.AddCVLayerToSpatialCache(layer);
                    SetLocalVariable("__spatialCacheLayer" + layer.Name, layer);
                }
                catch { };
            }
        }


        /// <summary>
        /// Decides whether a single changed row can be handled incrementally: only MinDistance and
        /// OverlapArea qualify, the change must be on the lookup layer and touch the looked-up
        /// attribute, and any selection formula must be one simple hop.
        /// </summary>
        public override bool CanDoIncrementalExecute(CVRowChanges updatedRow)
        {
            ICVLookup target = null;
            ICVFormula op = null;
            bool bMatch = false;
            ICVLayer targetLayer = null;

            // only MinDistance and OverlapArea can be run incrementally
            if (!(this is CVOpMinDistance) &&
                !(this is CVOpOverlapArea))
            {
                // All other spatial aggregates always require a full recalculation.
                return false;
            }

            // see if the operand is a lookup that's referencing the same layer we're on
            if (GetOperand(_iTargetField) is CVOpLookup)
            {
                // A non-lookup target operand leaves target null and the result false.
                target = GetLookup(_iTargetField);
            }
            if (target != null)
            {
                targetLayer = target.GetLayer();
                // The changed row's layer is compared by reference with the lookup layer.
                if (updatedRow.Layer == targetLayer)
                {
                    //check to make sure  that the value they're updating is the number, not the name of the OID
                    if (target.Type == ecv_LookupType.Attribute)
                    {
                        ICVAttribute attr = (ICVAttribute)target.GetElement();
                        // For attribute lookups the change counts only if that attribute's value
                        // is among the row's changes.
                        bMatch = updatedRow.GetChangedValue(attr.ID) != null;
                    }
                    else
                    {
                        bMatch = true;
                    }

                    if (bMatch)
                    {
                        // only allow one hop (to avoid infinite loops, and because testing multi-hops of formulas is annoying)
                        if (_Operands.Count > _iSelectionField)
                        {
                            // The selection formula may refer only to the lookup layer and may not
                            // itself be a spatial aggregate, which keeps the dependency to one
                            // hop.
                            op = GetOperand(_iSelectionField);
                            bMatch = targetLayer != null && CVFormulaHelper.AllLookupLayersMatchTarget(op, targetLayer);
                            if (bMatch)
                            {
                                bMatch = !CVFormulaInfo.IsFormulaSpatialAggregate(op);
                            }
                        }
                    }
                }
            }
            // if it's an overlap formula, only allow it if the row's feature has zero or one parts
            if (bMatch && this is CVSpatialOverlapAggregateFormula)
            {
                // Overlap formulas also require a geometry with at most one part; a row without a
                // feature or with a non-collection shape keeps the earlier result.
                IFeature feature = updatedRow.ArcRow as IFeature;
                if (feature != null)
                {
                    IGeometryCollection geos = feature.ShapeCopy as IGeometryCollection;
                    if (geos != null)
                    {
                        bMatch = geos.GeometryCount <= 1;
                    }
                }
            }

            return bMatch;
        }

        /// <summary>
        /// Runs the selection formula twice on the changed row, first with its original values and
        /// then with its new ones, passing them through "__testvalue" plus layer name plus
        /// attribute name variables.
        /// </summary>
        protected void TestSelectionFormula(CVRowChanges updatedRow, out bool oldPassed, out bool newPassed)
        {
            ICVFormula selectFormula = GetOperand(_iSelectionField);
            _LocalVariables["__layer" + updatedRow.Layer.Name.ToLower()] = updatedRow.ArcRow;
            _LocalVariables["__currentrow"] = updatedRow.ArcRow;
            string oidField = updatedRow.ArcRow.Table.OIDFieldName;
            CVRowValue oidValue = updatedRow.GetChangedValue(updatedRow.Layer.Attributes[oidField].ID);
            // A DBNull original OID counts as not passing before the change, and a DBNull new OID
            // counts as not passing after it, without running the formula.
            if (oidValue != null && Convert.IsDBNull(oidValue.OriginalValue))
            {
                oldPassed = false;
            }
            else
            {
                foreach (CVRowValue change in updatedRow)
                {
                    _LocalVariables["__testvalue" + updatedRow.Layer.Name + change.AttributeName] = change.OriginalValue;
                }
                // Original values are in place for this run; the next loop overwrites the same
                // keys with new values.
                oldPassed = Convert.ToBoolean(selectFormula.Execute());
            }
            if (oidValue != null && Convert.IsDBNull(oidValue.Value))
            {
                newPassed = false;
            }
            else
            {
                foreach (CVRowValue change in updatedRow)
                {
                    _LocalVariables["__testvalue" + updatedRow.Layer.Name + change.AttributeName] = change.Value;
                }
                newPassed = Convert.ToBoolean(selectFormula.Execute());
            }
            // All test and row variables are removed so later evaluations read real rows again.
            foreach (CVRowValue change in updatedRow)
            {
                _LocalVariables.Remove("__testvalue" + updatedRow.Layer.Name + change.AttributeName);
            }
            _LocalVariables.Remove("__layer" + updatedRow.Layer.Name.ToLower());
            _LocalVariables.Remove("__currentrow");
        }
        /// <summary>
        /// Returns the layers recorded by BuildSpatialCache and, when asked, removes their entries;
        /// keys are gathered first because the collection cannot change while its Keys are being
        /// enumerated.
        /// </summary>
        public override ArrayList GetTemporaryVariables(bool removeVariables)
        {
            ArrayList keys = new ArrayList();
            ArrayList results = new ArrayList();
            foreach (string key in _LocalVariables.Keys)
            {
                if (key.StartsWith("__spatialCacheLayer"))
                {
                    results.Add(_LocalVariables[key]);
                    keys.Add(key);
                }
            }
            if (removeVariables)
            {
                foreach (string key in keys)
                {
                    _LocalVariables.Remove(key);
                }
            }
            return results;
        }
    }
    /// <summary>
    /// Overlap variant that can aggregate from a precomputed intersection of host and lookup layers
    /// instead of querying the lookup layer per host feature.
    /// </summary>
    public abstract class CVSpatialOverlapAggregateFormula : CVSpatialAggregateFormula
    {
        /// <summary>
        /// Constructors mirror the base class, chaining to the seven-argument form with an empty
        /// end operator name.
        /// </summary>
        public CVSpatialOverlapAggregateFormula(ICVAnalysis analysis, string sOpName, ecv_OperatorType Type, int iArgCount, int iPriority, ecv_FormulaReturnType ReturnType)
            : this(analysis, sOpName, Type, iArgCount, iPriority, ReturnType, "")
        {
        }
        public CVSpatialOverlapAggregateFormula(ICVAnalysis analysis, string sOpName, ecv_OperatorType Type, int iArgCount, int iPriority)
            : this(analysis, sOpName, Type, iArgCount, iPriority, ecv_FormulaReturnType.Object, "")
        {
        }
        public CVSpatialOverlapAggregateFormula(ICVAnalysis analysis, string sOpName, ecv_OperatorType Type, int iArgCount, int iPriority, ecv_FormulaReturnType ReturnType, string sEndOpName)
            : base(analysis, sOpName, Type, iArgCount, iPriority, ReturnType, sEndOpName)
        {
        }
        /// <summary>
        /// The feature class that is an intersection of the host layer and the target layer
        /// </summary>
        protected IFeatureClass _intersectFC;

        /// <summary>
        /// Names of the host and lookup FID fields in the intersection class, set only when this
        /// instance builds it; the index stays -1 until Aggregate resolves it.
        /// </summary>
        protected string _intersectHostOIDFldName;
        protected string _intersectTargetOIDFldName;
        protected int _intersectTargetOIDFldIndx = -1;

        /// <summary>
        /// Value exposed through NonIntersectingValue for derived classes; this file only stores
        /// it.
        /// </summary>
        protected object _defaultValue;
        public object NonIntersectingValue
        {
            get
            {
                return _defaultValue;
            }
            set
            {
                _defaultValue = value;
            }
        }
        /// <summary>
        /// True when both layers are dynamic, in which case intersection rows must pair records of
        /// the same scenario.
        /// </summary>
        private bool _checkForSameScenario;

        /// <summary>
        /// The flag is true when the row comes straight from the lookup layer and false when it is
        /// a row of the intersection class.
        /// </summary>
        public abstract bool ProcessRow(IRow row, bool doIntersection);

        /// <summary>
        /// Set by Aggregate to the lookup layer resolved from the target operand.
        /// </summary>
        protected ICVLayer _targetLayer;

        /// <summary>
        /// This method hides the non-virtual base Aggregate, so callers typed as this class or its
        /// subclasses run it, while base.Aggregate below reaches the plain query route.
        /// </summary>
        protected void Aggregate()
        {
            IRow rec = null;			// record
            IRow hostrec = null;
            ICursor resultCursor = null;
            bool bCallSelection = false;
            ICVLookup lookup = null;
            ICVLayer targetLayer = null;
            ICVLayer layer = null;
            ICVScenario scenario = null;
            ISpatialFilter spatialfilter = null;
            ICVFormula selectionFormula = null;
            string elementname = null;
            ArrayList targetLayers = null;
            bool bSelected = false;
            bool isSameRow = false;
            bool doIntersect = false;
            int intersectFID;
            
            // Single-row updates and runs flagged "__runindividualspatial" use the base route with
            // no intersection class.
            object singleRowUpdate = GetLocalVariable("__singlerowupdate", true);
            if (singleRowUpdate != null && Convert.ToBoolean(singleRowUpdate))
            {
                // if we're running only one row, run the basic aggregate formula code
                base.Aggregate();
                return;
            }
            object runIndividualSpatial = GetLocalVariable("__runindividualspatial", true);
            if (runIndividualSpatial != null && Convert.ToBoolean(runIndividualSpatial))
            {
                base.Aggregate();
                return;
            }
            // get the scenario
            scenario = (ICVScenario)GetLocalVariable("__scenario", true);

            // get the geometry of the lookup that we're querying against
            lock (_LocalVariables.SyncRoot)
            {
                // Same lookup-mode execution and cleanup as the base Aggregate.
                _LocalVariables["[]lookup"] = true;
                lookup = (ICVLookup)((CVFormula)_Operands[_iTargetField]).Execute();
                _LocalVariables.Remove("[]lookup");
                _LocalVariables.Remove("__currentrow");
            }

            // get the layer we're currently processing the spatial factor for
            targetLayers = GetTargetLayers();

            if (targetLayers.Count > 0)
            {
                targetLayer = (ICVLayer)targetLayers[0];
            }
            else
                targetLayer = (ICVLayer)GetLocalVariable("__layer", true);

            hostrec = (IRow)GetLocalVariable("__currentrow", true);
            if (lookup.ScenarioSpecified)
            {
                ICVScenario thisScenario = lookup.GetScenario();
                if (thisScenario != null)
                    scenario = thisScenario;
            }

            if (lookup.Type == ecv_LookupType.Error)
            {
                throw new CVFormulaSyntaxErrorException(Position, OperatorName);
            }

            // Unlike the base, search-area formulas are not in this list and go to the single-row
            // route.
            if (lookup.Type == ecv_LookupType.Layer ||
                (lookup.Type == ecv_LookupType.Attribute &&
                ((this is CVOpOverlapWeightedAvg) ||
                this is CVOpOverlapMost ||
                this is CVOpOverlapLength ||
                this is CVOpOverlapSum)))
            {
                try
                {
                    lookup.ThrowErrors = true;
                    layer = lookup.GetLayer();
                    // Recorded for derived classes that need the lookup layer during ProcessRow.
                    _targetLayer = layer;
                }
                catch (Exception)
                {
                    throw new CVFormulaComponentMissingException(ecv_ComponentType.Layer, lookup.LayerName);
                }

                if (lookup.Type == ecv_LookupType.Attribute)
                {
                    elementname = lookup.ElementName;
                }
                else
                {
                    _iSelectedField = -1;
                }

                if (_Operands.Count > _iSelectionField)
                {
                    selectionFormula = GetOperand(_iSelectionField);
                }

                // try to get intersection fc from layer local variable.  If the intersection feature class
                // for these two layers has already been built, it will already exist;
                // otherwise, build it now
                _intersectFC = (IFeatureClass)GetLocalVariable("__intersectionFeatureClass" + targetLayer.Name + "_" + layer.Name, true);
                
                // if we haven't computed the intersection class before -- and it's not already known that the intersect failed
                // for these two layers -- build the intersect FC.
                if (_intersectFC == null)
                {
                    // The intersect is attempted only if no earlier attempt for this host and
                    // lookup pair is recorded as failed, so a failure is not retried each row.
                    if (GetLocalVariable("__intersectionFeatureClassFailed_" + targetLayer.Name + "_" + layer.Name, true) == null || !Convert.ToBoolean(GetLocalVariable("__intersectionFeatureClassFailed_" + targetLayer.Name + "_" + layer.Name, true)))
                    {
                        // The intersection is cached under a key built from host and lookup layer
                        // names, so every later host row reuses it.
                        _intersectFC = CVFormulaHelper.IntersectFeatureClasses(targetLayer, layer, scenario.Name);
                        SetLocalVariable("__intersectionFeatureClass" + targetLayer.Name + "_" + layer.Name, _intersectFC);
                        // Stores true when the intersect produced nothing, which the check above
                        // then honours.
                        SetLocalVariable("__intersectionFeatureClassFailed_" + targetLayer.Name + "_" + layer.Name, (_intersectFC == null));
                        if (_intersectFC != null)
                        {
                            // get the host FID field name and create an index for it
                            _intersectHostOIDFldName = "FID_" + targetLayer.SourceName;
                            // Field names follow "FID_"+source name; e.g. host "Parcels" gives
                            // "FID_Parcels".
                            int hostFIDIndex = _intersectFC.FindField("FID_" + targetLayer.SourceName);
                            int targetFIDIndex = _intersectFC.FindField("FID_" + layer.SourceName);

                            // With identical source names both lookups hit one field, so the loop
                            // picks another field containing the name at a different index, e.g.
                            // "FID_Parcels_1".
                            if (hostFIDIndex != targetFIDIndex)
                            {
                                _intersectTargetOIDFldName = "FID_" + layer.SourceName;
                            }
                            else
                            {
                                for (int i = 0; i < _intersectFC.Fields.FieldCount; i++)
                                {
                                    ESRI.ArcGIS.Geodatabase.IField f = _intersectFC.Fields.get_Field(i);
                                    if (f.Name.Contains("FID_" + layer.SourceName) & (i != hostFIDIndex))
                                    {
                                        _intersectTargetOIDFldName = f.Name;
                                        break;
                                    }
                                }
                            } 

                            string indexName = "hostFIDIndex";
                            // Indexes the host FID field because each host row queries the
                            // intersection by that field.
                            ArcHelper.AddIndexToDataTable((ITable)_intersectFC, ref indexName, _intersectHostOIDFldName);

                            // make sure that we aren't double-checking a scenario match when we're
                            // not overlapping with a dynamic layer
                            _checkForSameScenario = targetLayer.IsDynamic & layer.IsDynamic;
                            // if we're intersecting a dynamic layer, add indices onto the scenario fields
                            if (_checkForSameScenario)
                            {
                                // Both scenario columns are indexed since the filter compares them
                                // for every dynamic-layer query.
                                indexName = "scenarioIndex";
                                ArcHelper.AddIndexToDataTable((ITable)_intersectFC, ref indexName, AnalysisWorkspace.ScenarioFieldName);
                                indexName = "scenario1Index";
                                ArcHelper.AddIndexToDataTable((ITable)_intersectFC, ref indexName, AnalysisWorkspace.ScenarioFieldName + "_1");
                            }
                        }
                    }
                }
                // if we successfully created an intersection class that has two identifying FIDs, run the code
                // as an incremental spatial operation, which is much faster.
                if (_intersectFC != null & !string.IsNullOrEmpty(_intersectHostOIDFldName) & !string.IsNullOrEmpty(_intersectTargetOIDFldName))
                    if (_intersectFC.FindField(_intersectHostOIDFldName) >= 0)
                    {
                        // Reached only when both FID names are known on this instance, which is
                        // not the case when the class came from the cache and was built by another
                        // instance, so that case uses the spatial filter instead.
                        _intersectTargetOIDFldIndx = _intersectFC.FindField(_intersectTargetOIDFldName);
                        if (_intersectTargetOIDFldIndx >= 0)
                            doIntersect = true;
                    }
                if (doIntersect)
                {
                    try
                    {
                        // Builds a filter such as "FID_Parcels = 42", adding a same-scenario
                        // condition on the two scenario columns when both layers are dynamic.
                        IFeature hostFeature = (IFeature)hostrec;
                        string strFilter = _intersectHostOIDFldName + " = " + hostFeature.OID;
                        if (_checkForSameScenario)
                        {
                            strFilter += " AND " + AnalysisWorkspace.ScenarioFieldName + " = " + AnalysisWorkspace.ScenarioFieldName + "_1";
                        }
                        // The intersection query does not apply the selection formula, so it has
                        // to be evaluated per row whenever one exists.
                        resultCursor = ArcHelper.QueryDataset(_intersectFC, strFilter, "*", true);
                        if (selectionFormula != null)
                            bCallSelection = true;
                    }
                    catch (Exception)
                    {
                        // On failure the intersection route is abandoned and rows will be passed
                        // to ProcessRow with the intersection flag set to true.
                        resultCursor = null;
                        doIntersect = false;
                    }
                }
                else
                {
                    // Without usable intersection data, lookup rows intersecting the host shape
                    // are queried and the derived class does the overlap itself.
                    spatialfilter = new SpatialFilter();
                    spatialfilter.SpatialRel = esriSpatialRelEnum.esriSpatialRelUndefined;

                    spatialfilter.Geometry = CVFormulaHelper.Simplify(((IFeature)GetLocalVariable("__currentrow", true)).ShapeCopy);
                    spatialfilter.SpatialRel = esriSpatialRelEnum.esriSpatialRelIntersects;
                }
            }
            else
            {
                // Single-row route, identical to the base class's handling of non-overlap lookups.
                _iSelectedField = 0;

                // get the field name that we're using for operation (e.g. the _x_ in SUM(_x_))
                elementname = lookup.ElementName;

                if (lookup.LayerSpecified)
                {
                    // If its result set is a layer, return the row if it's currently seeking that row
                    // Get the variable representing that layer's row, if it's there
                    try
                    {
                        lookup.ThrowErrors = true;
                        layer = lookup.GetLayer();
                    }
                    catch (Exception)
                    {
                        throw new CVFormulaComponentMissingException(ecv_ComponentType.Layer, lookup.LayerName);
                    }

                    if (layer == null)
                        layer = (ICVLayer)GetLocalVariable("__layer", true);
                    rec = (IRow)GetLocalVariable("__layer" + layer.Name.ToLower(), true);
                }
                else
                {
                    // operating on one attribute (field) of the host record that was just gotten
                    rec = (IRow)GetLocalVariable("__hostrecord", true);		// pre-selected recordset
                    if (rec == null)
                    {
                        throw new CVFormulaNoHostLayerException(Position, OperatorName);
                    }
                }

                // We've gotten the row and the attribute name
                // Now we execute the function on it
                if (rec != null)
                {
                    ProcessRow(rec);
                    return;
                }
            }

            // If the lookup layer is the same as the iterated layer, the host row
            // must not be processed against itself
            if (targetLayer != null && hostrec != null && layer.Name == targetLayer.Name)
            {
                // Self-skipping works on both routes; for intersection rows it compares against
                // the stored lookup FID.
                isSameRow = true;
            }

            // If there's no selection formula and we don't have a spatial relationship, set the spatial filter to null 
            // so we don't waste time
            if (spatialfilter != null && spatialfilter.SpatialRel == esriSpatialRelEnum.esriSpatialRelUndefined)
            {
                spatialfilter = null;
            }
            // The lookup layer is queried only if the intersection query left no cursor.
            if (resultCursor == null)
                resultCursor = CVFormulaHelper.QueryDataSet(layer, spatialfilter, selectionFormula, scenario, ref bCallSelection);
            // get shape field name


            // don't do anything if they've specified an empty tgtfields
            if (resultCursor != null)
            {
                // check to see if the lookup field is the shape field
                if (_iSelectedField == 0)
                {
                    // Same shape-field test as the base, but a normal field index comes from the
                    // lookup layer, not from the cursor.
                    if (elementname.ToLower() == "shape" || elementname.ToLower() == ArcHelper.GetShapeFieldName(layer.GetArcLayer()).ToLower())
                    {
                        _iSelectedField = -1;
                        try
                        {
                            IFeatureCursor foo = (IFeatureCursor)resultCursor;
                        }
                        catch (Exception)
                        {
                            throw new CVFormulaNotFeatureLayerException(Position, OperatorName, layer.Name);
                        }
                    }
                    else
                        _iSelectedField = ArcHelper.GetFieldIndex(layer, layer.Attributes[elementname].FieldName);
                }

                
                // Loop through the features that return from the query
                IRow record = resultCursor.NextRow();
                // Same advance-or-stop loop as the base; rows may be intersection pieces rather
                // than lookup rows.
                while (record != null)
                {
                    // If it's the same layer and the same row, don't re-execute on it
                    // If it's the same layer and the host row was modified, but it still meets the formula,
                    // it will get executed on
                    if (isSameRow && hostrec.OID == (doIntersect ? (int)record.get_Value(_intersectTargetOIDFldIndx) : record.OID))
                    {
                        // For intersection rows the record's own OID belongs to the intersection
                        // class, so the host row is matched against the stored lookup FID.
                        bSelected = false;
                    }
                    else if (bCallSelection)
                    {
                        IRow testRow = record;
                        if (doIntersect)
                        {
                            // The selection formula needs the lookup layer's attributes, so the
                            // original lookup row is fetched by its FID.
                            intersectFID = (int)record.get_Value(_intersectTargetOIDFldIndx);
                            testRow = ArcHelper.GetRowFromLayer(layer, intersectFID);
                        }
                        _LocalVariables["__layer" + layer.Name.ToLower()] = testRow;
                        _LocalVariables["__currentrow"] = testRow;

                        bSelected = Convert.ToBoolean(selectionFormula.Execute());
                        // Unlike the base, the row variables are cleared after each evaluation.
                        _LocalVariables.Remove("__layer" + layer.Name.ToLower());
                        _LocalVariables.Remove("__currentrow");
                    }
                    else
                    {
                        bSelected = true;
                    }
                    // ProcessRow receives true when the row came from the lookup layer and needs
                    // its own intersection, and false for precomputed pieces.
                    if (!bSelected || (bSelected && ProcessRow(record, !doIntersect)))
                    {
                        record = resultCursor.NextRow();
                    }
                    else
                    {
                        record = null;
                    }
                }
                // The COM cursor is released whichever query produced it.
                System.Runtime.InteropServices.Marshal.ReleaseComObject(resultCursor);
            }
            _LocalVariables.Remove("__currentrow");
            _LocalVariables.Remove("__layer" + layer.Name.ToLower());
        }

        /// <summary>
        /// Public access to the target lookup for callers outside the formula tree.
        /// </summary>
        public ICVLookup GetLookupLayer()
        {
            return GetLookup();
        }
        /// <summary>
        /// Returns the selection operand, or null when the formula has none.
        /// </summary>
        public ICVFormula GetSelectionFormula()
        {
            if (_iSelectionField < _Operands.Count)
            {
                return GetOperand(_iSelectionField);
            }
            return null;
        }
        /// <summary>
        /// Adds cached intersection classes to the layers reported by the base, removing both kinds
        /// of entries when asked; the base list is appended after this class's own entries.
        /// </summary>
        public override ArrayList GetTemporaryVariables(bool removeVariables)
        {
            ArrayList keys = new ArrayList();
            ArrayList results = new ArrayList();
            ArrayList baseResults = base.GetTemporaryVariables(removeVariables);
            foreach (string key in _LocalVariables.Keys)
            {
                if (key.StartsWith("__intersectionFeatureClass"))
                {
                    keys.Add(key);
                    results.Add(_LocalVariables[key]);
                }
            }
            if (removeVariables)
            {
                foreach (string key in keys)
                {
                    _LocalVariables.Remove(key);
                }
            }
            if (baseResults != null)
            {
                results.AddRange(baseResults);
            }

            return results;
        }
    }
}
