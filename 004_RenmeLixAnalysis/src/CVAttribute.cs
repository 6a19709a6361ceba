/*
 * Binds an analysis formula to one field of a layer's dataset and writes the formula's results
 * into that field, row by row. The attribute finds its layer lazily from a stored layer ID through
 * the owning analysis, parses and links its formula string, and keeps field name, alias, type and
 * length in step with the field properties it holds. Update walks the scenario's layer through a
 * cursor, IncrementalUpdate re-evaluates only the rows a changed row can reach, and RowUpdate
 * writes one row. All three wrap the formula in a parenthesis node that carries per-run local
 * variables, and share a cached first-row value for user-input formulas. It can also create and
 * delete a field index that it names itself.
 */
using System;
using System.Windows.Forms;
using System.Data;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;
using RenmeLix.ProgressMonitor;
using RenmeLix.Utility;
using RenmeLix.BasicUI;
using MessageBox = RenmeLix.BasicUI.MessageBox;
using ProgressBar = RenmeLix.BasicUI.ProgressBar;
using MessageBoxButtons = RenmeLix.BasicUI.MessageBoxButtons;
using MessageBoxIcon = RenmeLix.BasicUI.MessageBoxIcon;

namespace RenmeLix.Analysis
{
    /// <summary>
    /// Formula element of component type Attribute; its FormulaConditions are matched against the
    /// analysis's current execution conditions before any update runs.
    /// </summary>
    internal class CVAttribute :
        CVFormulaElement,
        ICVAttribute
    {
        /// <summary>
        /// Used only while no dataset is cached: Layer then looks it up in the analysis's Layers.
        /// It is written only through PLayerID.
        /// </summary>
        private Guid _LayerID;
        private string _FieldName;
        private string _FieldAlias;
        private int _Decimals;
        /// <summary>
        /// When null, DataType and Length fall back to the locally stored _DataType and _Length,
        /// and IsBoolean falls back to _IsBoolean.
        /// </summary>
        private ICVFieldProps _FieldProps = null;
        /// <summary>
        /// Cached dataset. Once it is set, Layer returns the dataset's first layer and no longer
        /// reads _LayerID.
        /// </summary>
        private ICVDataset _Dataset;
        private ecv_FieldType _DataType;
        private int _Length;
        private bool _IsBoolean = false;
        /// <summary>
        /// Result of the first row's execution for a user-input formula, reused for every later
        /// row. Null means "not computed yet", so a formula that yields null is executed again on
        /// the next row.
        /// </summary>
        private object _firstRowVal;

        /// <summary>
        /// The setter validates lookups, parses, marks the analysis dirty and, when parsing
        /// produced a formula, stores its formatted text. If parsing failed, _Formula is null and
        /// the validated text is kept as given.
        /// </summary>
        public string FormulaString
        {
            get
            {
                return _FormulaString;
            }
            set
            {
                // Cleared first so that MakeFormula links the new formula again instead of
                // treating the old link as still valid.
                _IsLinked = false;
                // When the layer is linked, lookup scenario references in the text are rewritten
                // to the layer's linked default scenario before parsing.
                string fs = ValidateFormulaLookups(value);
                MakeFormula(fs);
                _FormulaString = fs;
                _Analysis.Dirty = true;
                if (_Formula != null)
                {
                    _FormulaString = _Formula.FormattedString;
                    // _IsLinked is true here only if LinkFormula succeeded inside MakeFormula; an
                    // empty formula never raises FormulaChanged.
                    if (this._IsLinked && _Formula.IsEmpty == false)
                        _Analysis.RaiseFormulaChanged(this);
                }
            }
        }

        /// <summary>
        /// A null string is parsed as empty. Any exception from parsing or linking is swallowed,
        /// leaving _Formula null and the element unlinked, so the failure shows up later as a null
        /// Formula rather than as an exception here.
        /// </summary>
        protected override void MakeFormula(string sFormulaString)
        {
            if (sFormulaString == null) sFormulaString = "";
            try
            {
                _Formula = CVFormulaParser.ParseFormula(this.Analysis, sFormulaString);
                object oldLayer = _Formula.GetLocalVariable("__layer", true);
                _Formula.SetLocalVariable("__layer", this.Layer);
                _Formula.SetLocalVariable("__layer", oldLayer);

                // Keeps the parser's normalised text so that the stored string matches the parsed
                // formula.
                _FormulaString = _Formula.FormattedString;
                if (!this._IsLinked) LinkFormula();
            }
            catch (Exception)
            {
                this.IsLinked = false;
                _Formula = null;
            }
        }

        /// <summary>
        /// Stores validated text without parsing, linking or raising FormulaChanged. The parsed
        /// formula is dropped so that a parse of the old text is not kept alongside the new string.
        /// </summary>
        public void SetFormulaString(string FormulaString)
        {
            _FormulaString = ValidateFormulaLookups(FormulaString);
            _Analysis.Dirty = true;
            _Formula = null;
        }

        /// <summary>
        /// When true, Update and RowUpdate execute the formula only for the first row and copy that
        /// value to the rest, and IncrementalUpdate refuses to run.
        /// </summary>
        public bool HasUserFormula
        {
            get
            {
                return CVFormulaInfo.IsFormulaUserInput(Formula);
            }
        }

        public bool HasIsSelectedFormula
        {
            get
            {
                return CVFormulaInfo.IsFormulaIsSelected(Formula);
            }
        }

        /// <summary>
        /// The setter goes through the write-only PLayerID, which the constructor also uses
        /// directly.
        /// </summary>
        private Guid LayerID { get { return _LayerID; } set { PLayerID = value; } }
        private Guid PLayerID { set { _LayerID = value; } }

        /// <summary>
        /// For network field properties the network attribute's data type decides, and the stored
        /// flag is ignored. Otherwise the flag set through the setter is returned.
        /// </summary>
        public bool IsBoolean
        {
            get
            {
                if (_FieldProps != null && _FieldProps is CVNetworkFieldProps)
                    return ((CVNetworkFieldProps)_FieldProps).NetworkAttribute.DataType ==
                    (esriNetworkAttributeDataType.esriNADTBoolean);

                return _IsBoolean;
            }
            set { _IsBoolean = value; }
        }

        /// <summary>
        /// The getter resolves the layer by ID only when no dataset is cached, and caches that
        /// layer's dataset; lookup failures are swallowed and give null. It then returns the
        /// dataset's first layer, which can differ from the looked-up one if the dataset holds
        /// several layers.
        /// </summary>
        public ICVLayer Layer
        {
            get
            {
                ICVLayer layer = null;
                if (_Dataset == null)
                {
                    try
                    {
                        layer = _Analysis.Layers[_LayerID];
                        if (layer != null) this.Dataset = layer.Dataset;
                    }
                    catch (Exception) { }
                }
                if (_Dataset != null && _Dataset.Layers.Count > 0)
                    return (ICVLayer)_Dataset.Layers[0];

                return null;
            }
            // Only the dataset is replaced; _LayerID keeps its old value. A null value throws a
            // NullReferenceException.
            set { this.Dataset = value.Dataset; }
        }
        public int Decimals { get { return _Decimals; } set { PDecimals = value; } }
        /// <summary>
        /// Changing the decimal count marks the analysis dirty; the constructor sets it to 2.
        /// </summary>
        private int PDecimals { set { _Decimals = value; _Analysis.Dirty = true; } }

        /// <summary>
        /// With no cached dataset this reads Layer.Dataset. If no layer can be resolved, Layer is
        /// null and this getter throws, so callers need either a resolvable layer ID or a dataset
        /// set beforehand.
        /// </summary>
        public ICVDataset Dataset
        {
            get
            {
                if (_Dataset == null)
                {
                    _Dataset = this.Layer.Dataset;
                }
                return _Dataset;
            }
            set { _Dataset = value; }
        }

        public ICVFieldProps FieldProps
        {
            get { return _FieldProps; }
            // Copies the field's name and alias from the properties. Setting null blanks both to
            // empty strings.
            set
            {
                _FieldProps = value;
                if (value == null) { _FieldName = ""; _FieldAlias = ""; }
                else { _FieldName = value.Name; _FieldAlias = value.AliasName; };
            }
        }

        public string FieldName
        {
            get { return _FieldName; }
            // After storing the name, a resolvable layer causes FieldProps to be fetched from the
            // ArcGIS layer, which overwrites the name and alias with the field's own. If that
            // lookup returns null, the FieldProps setter blanks the name just stored.
            set
            {
                _FieldName = value;
                if (this.Layer != null)
                {
                    FieldProps = ArcHelper.GetFieldProps(Layer.GetArcLayer(), this.FieldName);
                }
            }
        }

        public string FieldAlias
        {
            get { return _FieldAlias; }
            // Only while the alias is still null is the value simply stored. After construction or
            // a FieldProps assignment the alias is not null, so later assignments go through
            // SetFieldAlias and change the alias in the geodatabase.
            set
            {
                if (_FieldAlias == null) 
                { 
                    _FieldAlias = value;
                    return;
                }
                SetFieldAlias(value);
            }
        }		

        /// <summary>
        /// Field properties, when present, take precedence; the locally set type is used only when
        /// none are held. Length below follows the same rule.
        /// </summary>
        public ecv_FieldType DataType
        {
            get 
            {
                if (_FieldProps == null)
                    return _DataType;
                else
                    return _FieldProps.DataType;
            }
            set { _DataType = value; }
        }

        public int Length
        {
            get
            {
                if (_FieldProps == null)
                    return _Length;
                else
                    return _FieldProps.Length;
            }
            set { _Length = value; }
        }

        /// <summary>
        /// IsFieldIndexed asks the geodatabase whether any index covers the field.
        /// FieldIndexCreated reports only an index that this attribute created itself and recorded
        /// in _fldIndxName.
        /// </summary>
        public bool IsFieldIndexed { get { return IsAOFieldIndexed(); } }
        public bool FieldIndexCreated { get { return _fldIndxName != ""; } }
        /// <summary>
        /// Empty string means no index was created by this attribute. CreateIndex sets it, and
        /// DeleteIndex or ClearIndexCreated reset it.
        /// </summary>
        private string _fldIndxName = "";

		#region Constructors
		/// <summary>
		/// Minimal constructor: layer, field and formula are assigned afterwards, and the formula
		/// conditions start as AlwaysExecute.
		/// </summary>
		public CVAttribute(ICVAnalysis analysis) : base(analysis)
		{
			this._Type = ecv_ComponentType.Attribute;
            this._FormulaConditions = ecv_FormulaExecutionCondition.AlwaysExecute;
		}
		/// <summary>
		/// The layer ID is stored before Layer is read below, because Layer resolves through
		/// _LayerID while no dataset is cached.
		/// </summary>
		internal CVAttribute(ICVAnalysis analysis, string Name, string Category, string Description, string Units, string FormulaString, Guid LayerID, ICVFieldProps FieldProps, bool bAllowUpdate)
			: base(analysis, Name, ecv_ComponentType.Attribute, Category, Description, Units)
		{
            PLayerID = LayerID;
            this.FieldProps = FieldProps;
			this.PDecimals = 2;
			// Assigned directly, bypassing the FormulaString setter, so no lookup validation,
			// parsing or dirty flag happens here.
			this._FormulaString = FormulaString;
			this.PIsLinked = false;
			// The element's name replaces the alias that the FieldProps assignment just copied, so
			// that a later FieldAlias assignment takes the SetFieldAlias path.
			this._FieldAlias = this.Name;

            this._FormulaConditions = ecv_FormulaExecutionCondition.AlwaysExecute;

            ICVLayer layer = this.Layer;
            if (layer != null)
            {
                // The bitwise AND keeps only the conditions the layer also defines. If the result
                // shares no bits with the analysis's current conditions, every update method
                // returns early.
                this._FormulaConditions &= layer.DefinedFormulaConditions;
            }

            ICVFormula formula = this.Formula;
            // FormulaChanged is raised only when the caller allows it and the formula is non-empty
            // and linked.
            if (bAllowUpdate && formula != null && !formula.IsEmpty && this.IsLinked)
				analysis.RaiseFormulaChanged(this);
		}
		#endregion

        /// <summary>
        /// Does nothing without field properties, or when the new alias equals FieldProps.AliasName
        /// rather than the stored _FieldAlias. The geodatabase alias is changed only when the
        /// analysis has layers, an ApplicationException becomes a critical AnalysisException, and
        /// the local alias is updated only if no exception occurred.
        /// </summary>
        private void SetFieldAlias(string AliasName)
		{
            if (FieldProps != null)
            {
                if (AliasName != FieldProps.AliasName)
                {
                    try
                    {
                        if (_Analysis.Layers.Count > 0)
                            ArcHelper.ChangeFieldAlias(this.Layer.GetArcLayer(), FieldName, AliasName);
                    }
                    catch (System.ApplicationException ex)
                    {
                        throw new AnalysisException("Could not set Field Alias for: " + this.ToString(), ex, ecv_ErrorLevel.Critical);
                    }

                    _FieldAlias = AliasName;
                }
            }
		}

        // Clear the "hold first result" flag
        internal void ClearFirstRow()
        {
            // Clearing the cache makes the next user-input execution run the formula again instead
            // of reusing the earlier answer.
            if (_firstRowVal != null)
                _firstRowVal = null;
        }

        /// <summary>
        /// Includes the layer name when Layer resolves. Any exception while building that text,
        /// such as a null layer, falls back to the shorter form with the element name only.
        /// </summary>
        public override string ToString()
		{
            string type = this._Type.ToString();
			try 
			{
				return "(" + type + ": " + this.Layer.Name + ") " + this.Name;
			}
			catch (Exception)
			{
				return "(" + type + ":" + this.Name;
			}
		}

        /// <summary>
        /// Returns true without creating anything if any index already covers the field. Returns
        /// false when the class or field cannot be found or any step throws. On success it records
        /// the new index name and marks the analysis dirty.
        /// </summary>
        public bool CreateIndex()
        {
            if (IsAOFieldIndexed()) 
                return true;
            bool bCreated = false;
            try
            {
                IClass clsWork = ArcHelper.GetGDBClassFromCVDataset(_Dataset);
                if (clsWork == null) return false;
                int lIndex = clsWork.FindField(_FieldName);
                if (lIndex == -1) return false;

                // Create and valid index name
                string idxName = RenmeLix.Utility.StringMod.ValidateName(Name);
                // Example: a name that ValidateName returns as "Land Use" becomes "LandUseindex".
                idxName = RenmeLix.Utility.StringMod.RemoveSpaces(idxName);
                idxName += "index";
                string idxNameBase = idxName;

                IIndexes pIndexes = clsWork.Indexes;
                bool bGoodIndexName = true;
                // If "LandUseindex" is taken, the loop tries "LandUseindex1", then
                // "LandUseindex2", and so on. Each candidate is compared case-insensitively, until
                // one matches no existing index.
                int number = 1;
                do
                {
                    bGoodIndexName = true;
                    if (this.FindIndexByName(pIndexes, idxName) != -1)
                    {
                        bGoodIndexName = false;
                        idxName = idxNameBase + number.ToString();
                        number++;
                    }
                } while (!bGoodIndexName);
                try
                {
                    // The name is passed by reference, so the helper may change it. Success is
                    // confirmed only if an index with the final name can then be found on the
                    // class.
                    bool ok = ArcHelper.AddIndexToDataTable((ITable)clsWork, ref idxName, _FieldName);
                    if (ok)
                        bCreated = (FindIndexByName(clsWork.Indexes, idxName) != -1);
                    else
                        bCreated = false;
                }
                catch
                {
                    bCreated = false;
                }
                // Only a confirmed index is recorded, so DeleteIndex later removes just this index
                // and never one it did not create.
                if (bCreated) 
                { 
                    _fldIndxName = idxName;
                    _Analysis.Dirty = true;
                }
                if (clsWork != null)
                    System.Runtime.InteropServices.Marshal.ReleaseComObject(clsWork);
            }
            catch (Exception)
            {
                // Any exception, including those from the COM lookups above, makes CreateIndex
                // report false rather than throw.
                bCreated = false;
            }
            return bCreated;
        }

        /// <summary>
        /// Linear, case-insensitive search. Returns the position of the first index whose name
        /// matches, or -1; DeleteIndex uses that position to remove the index.
        /// </summary>
        private int FindIndexByName(IIndexes clsIndexes, string searchName)
        {
            int retIndex = -1;      
            for (int index = 0; index < clsIndexes.IndexCount; index++)
            {
                if (string.Compare(clsIndexes.Index[index].Name, searchName, true) == 0)
                {
                    retIndex = index;
                    break;
                }
            }
            return retIndex;
        }

        /// <summary>
        /// True when at least one index lists the field. A missing class or any exception gives
        /// false.
        /// </summary>
        private bool IsAOFieldIndexed()
        {
            try
            {
                IClass clsWork = ArcHelper.GetGDBClassFromCVDataset(_Dataset);
                if (clsWork == null) return false;
                IEnumIndex enumIdx = clsWork.Indexes.FindIndexesByFieldName(_FieldName);
                enumIdx.Reset();
                return (enumIdx.Next() != null);
            }
            catch { return false; }
        }

        /// <summary>
        /// Removes only the index this attribute created. It does nothing if no name is recorded,
        /// the class is missing, or the index is no longer present; in that last case the recorded
        /// name is kept.
        /// </summary>
        public void DeleteIndex()
        {
            if (_fldIndxName == "") 
                return;
            IClass clsWork = ArcHelper.GetGDBClassFromCVDataset(_Dataset);
            if (clsWork == null) return;
            int idxIndex = FindIndexByName(clsWork.Indexes, _fldIndxName);
            if (idxIndex > -1)
            {
                // Deletion is by position in the class's index collection, so the position must
                // come from the same collection just searched.
                ArcHelper.DeleteIndexFromDataTable((ITable)clsWork, idxIndex);
                _fldIndxName = "";
            }
        }

        /// <summary>
        /// Forgets the recorded index without deleting it from the geodatabase, so DeleteIndex will
        /// no longer remove it.
        /// </summary>
        public void ClearIndexCreated()
        {
            _fldIndxName = "";
        }

        /// <summary>
        /// Returns the input unchanged when it is null or empty, when there is no layer or the
        /// layer is unlinked, or when it parses to nothing. Otherwise CVFormulaInfo retargets
        /// lookup scenarios to the layer's LinkedDefaultScenario, and the reformatted text is
        /// returned only if it reports a change. Parse exceptions propagate to the caller.
        /// </summary>
        private string ValidateFormulaLookups(string formulaString)
        {
            if (string.IsNullOrEmpty(formulaString))
                return formulaString;
            ICVLayer layer = this.Layer;
            string retFormulaString = formulaString;
            if (layer == null || !layer.IsLinked)
                return retFormulaString;

            ICVFormula formula = CVFormulaParser.ParseFormula(this._Analysis, formulaString);
            if (formula == null || formula.IsEmpty)
                return retFormulaString;

            if (CVFormulaInfo.UpdateLookupScenario(formula, layer.LinkedDefaultScenario, 
                layer.Name, false))
                retFormulaString = formula.FormattedString;
            return retFormulaString;
        }

		// Update a single row
		public bool RowUpdate(ICVScenario Scenario, IRow Row)
		{
            // A zero bitwise AND means this element is not meant to run under the analysis's
            // current execution conditions. An analysis-wide Abort also blocks it.
            if ((this._FormulaConditions & this._Analysis.CurrentExecutionConditions) == 0
                || this._Analysis.FormulaErrorStatus == ecv_FormulaErrorStatus.Abort)
                return false; 
            bool success = true;
			// A missing parsed formula is reported as a warning. An empty formula returns false
			// silently.
			if (this.Formula == null)
            {
				string msg = "Faulty formula in:  " + this.ToString() + Environment.NewLine + "--> " + this.FormulaString;
				ReportFormulaError(new AnalysisException(msg, ecv_ErrorLevel.Warning));
				return false;
			}
			if (this.Formula.IsEmpty)
				return false;
			ICVLayer layer = this.Layer;
			if (layer == null || !layer.IsValid)
            {
				string msg = "Invalid layer for:  " + this.ToString();
				ReportFormulaError(new AnalysisException(msg, ecv_ErrorLevel.Warning));
				return false;
			}
			// The formula becomes operand 0 of a fresh wrapper and takes the wrapper as parent,
			// which carries this call's scenario, layer and row variables.
			CVOpParen formula = new CVOpParen(this.Analysis);
			formula.SetLocalVariable("__scenario", Scenario);
			formula.SetLocalVariable("__layer", layer);
			formula.SetLocalVariable("__hostlayer", layer);
			this.Formula.Parent = formula;
			formula.SetOperand(0, this.Formula);

            // Uses FieldProps.Name, unlike Update, which uses FieldName, so FieldProps must be set
            // before a single-row update.
            string fieldName = FieldProps.Name;
            int idxField = Row.Fields.FindField(fieldName);
            
            // Field not found
			if (idxField < 0)
            {
                throw new AnalysisException("?Cannot find row field (" + fieldName 
                    + ") for: " + this.ToString() + " in: " + this.Layer.Name, 
                    ecv_ErrorLevel.Critical);
			}

			formula.SetLocalVariable("__hostrecord", Row);
			formula.SetLocalVariable("__currentrow", Row);
			// True marks single-row mode for the formula; Update sets it to false.
			formula.SetLocalVariable("__singlerowupdate", true);
            bool bUserInput = HasUserFormula; 
			try
			{
                // For user-input formulas only the first call executes, with the progress bar
                // hidden and the row's current value (DBNull mapped to null) supplied. Later calls
                // copy the cached value until ClearFirstRow or BeforeUpdate resets it. Other
                // formulas execute for every row.
                if (bUserInput)
                {
                    if (_firstRowVal == null)
                    {
                        ProgressBar.HideIfOpen();
                        if (Convert.IsDBNull(Row.get_Value(idxField)))
                            formula.SetLocalVariable("__currentvalue", null);
                        else
                            formula.SetLocalVariable("__currentvalue", Row.get_Value(idxField));
                        _firstRowVal = formula.Execute();
                        Row.set_Value(idxField, _firstRowVal);
                        ProgressBar.ShowIfOpen();
                        WaitCursor.Show();
                    }
                    else
                        Row.set_Value(idxField, _firstRowVal);
                }
                else
                    Row.set_Value(idxField, formula.Execute());
			}
            catch (CVFormulaNullException)
            {
            }
            catch (CVFormulaUserInputCancelException)
            {
                // A null-result exception, swallowed just above, leaves the field untouched and
                // success true. A cancelled user input makes the call return false without any
                // report.
                success = false;
            }
			catch (Exception ex)
			{
                // Unless the user chose IgnoreAll earlier, the error is reported and the user's
                // reply becomes the analysis-wide status. An Abort reply stops later calls at the
                // first check.
                if (_Analysis.FormulaErrorStatus != ecv_FormulaErrorStatus.IgnoreAll)
                    this._Analysis.FormulaErrorStatus = this.ReportFormulaError(ex, true);
				success = false;
			}
			// Drops the row references so the wrapper does not keep the COM row alive after this
			// call.
			formula.ClearLocalVariable("__hostrecord");
			formula.ClearLocalVariable("__currentrow");

			// The formula is detached and its temporary results cleared, with cleanup errors
			// ignored. ElementUpdated and the dirty flag follow even when the row failed.
			this.Formula.Parent = null;
            try { this.Formula.CleanupTemporaryCalculations(); } catch { }
            this._Analysis.RaiseElementUpdated(this, Scenario);
            _Analysis.Dirty = true;
			return success;
		}  // RowUpdate

		/// <summary>
		/// Returns Failed for unmet conditions, a missing or empty formula, an invalid layer or no
		/// cursor, and Cancelled only after a confirmed cancel. Otherwise it returns Succeeded,
		/// even when row errors were reported. Spatial-overlap formulas take two passes: the
		/// overlap selection first, then a switched selection that receives the formula's
		/// NonIntersectingValue.
		/// </summary>
		public override ecv_UpdateResult Update(ICVScenario Scenario)
		{
            // Row-count threshold that switches formulas from individual to aggregate spatial
            // evaluation; it is also passed to the search-filter builder.
            const int ROWS_FOR_SPATIAL_OVERLAP = 750;
            bool bCancelUpdate = false;
			if ((this._FormulaConditions & this._Analysis.CurrentExecutionConditions) == 0 
                || this._Analysis.FormulaErrorStatus == ecv_FormulaErrorStatus.Abort)
				return ecv_UpdateResult.Failed;

			if (this.Formula == null)
            {
				string msg = "Faulty formula in:  " + this.ToString() + Environment.NewLine + "--> " + this.FormulaString;
				ReportFormulaError(new AnalysisException(msg, ecv_ErrorLevel.Warning));
				return ecv_UpdateResult.Failed;
			}
			if (this.Formula.IsEmpty)
				return ecv_UpdateResult.Failed;
			ICVLayer layer = this.Layer;
			if (layer == null || !layer.IsValid)
            {
				string msg = "Invalid layer for:  " + this.ToString();
				ReportFormulaError(new AnalysisException(msg, ecv_ErrorLevel.Warning));
                return ecv_UpdateResult.Failed;
			}
			CVOpParen formula = new CVOpParen(this.Analysis);
			formula.SetLocalVariable("__scenario", Scenario);
			formula.SetLocalVariable("__layer", layer);
			formula.SetLocalVariable("__hostelement", this);
			formula.SetLocalVariable("__singlerowupdate", false);
			this.Formula.Parent = formula;
			formula.SetOperand(0, this.Formula);

			DateTime dtTimer = DateTime.MinValue;
			object valueBeforeSpatialOverlapFilter = null;
			bool bUpdateDatasource = false;
			bool bAbortUpdate = false;
			ICursor updateCursor = null;
			ISpatialFilter overlapFilter = null;
			ISelectionSet2 spatialSelection = null;
			CVSpatialOverlapAggregateFormula overlapFormula = null;
			overlapFormula = this.Formula as CVSpatialOverlapAggregateFormula;

			dtTimer = System.DateTime.Now;
            // Total rows for the progress bar. It is 0 when the layer is not a table or counting
            // fails.
            int progressTotal = this.RecordCount(Scenario, Layer);
			int rowsPerCheck = 0;
			int rowsCompleted = 0;
			int totalCompleted = 0;
			AnalysisWorkspace workspace = null;
			bool bIsEditing = false;
			bool bStartOperationOnNeeded = false;
            long opStackCount = this.Analysis.Document.OperationStackCount;
            try
            {
			try
			{
                // With an overlap filter, __runindividualspatial is false if the filter aggregates
                // for centroids or the layer has more than 750 rows. Example: 500 rows and no
                // aggregate gives true; 1000 rows gives false.
                if (overlapFormula != null)
                {
                    bool isUsingAggregateForCentroid;
                    overlapFilter = (ISpatialFilter)CVFormulaHelper.CreateSpatialSearchFilter(overlapFormula, ROWS_FOR_SPATIAL_OVERLAP, 
                        out isUsingAggregateForCentroid);
                    if (overlapFilter != null)
                    {
                        // Set flag for individual or aggregate table query
                        if (isUsingAggregateForCentroid || 
                            progressTotal > ROWS_FOR_SPATIAL_OVERLAP)
                        {
                            formula.SetLocalVariable("__runindividualspatial", false);
                        }
                        else
                        {
                            formula.SetLocalVariable("__runindividualspatial", true);
                        }

                        // The rows matching the overlap filter form the first pass. The selection
                        // is kept in spatialSelection for the second pass.
                        spatialSelection = // Using IFeatureClass instead of ITable causes crash in ESRI code in ArcMap 10.0
                            (ISelectionSet2)((ITable)Layer.GetArcLayer(Scenario.Name)).Select(overlapFilter,
                            esriSelectionType.esriSelectionTypeHybrid, esriSelectionOption.
                            esriSelectionOptionNormal, null);
                        // In multi-versioned editing sessions, Update(FromScenario) < Read(Normal), but Read(FromScenario) < Update(Normal)
                        if (Analysis.EditingAnalysisWorkspace)
                            spatialSelection.Search(null, false, out updateCursor);
                        else
                        {
                            // Writes in this run then go through UpdateRow on the cursor; in an
                            // editing workspace they go through row.Store instead.
                            bUpdateDatasource = true;
                            spatialSelection.Update(null, false, out updateCursor);
                        }
                    }
                    else
                    {
                        // Without a filter, the same threshold applies: 750 rows gives true, and
                        // 751 gives false.
                        formula.SetLocalVariable("__runindividualspatial",
                            progressTotal <= ROWS_FOR_SPATIAL_OVERLAP);
                    }
                }
                else
                {
                    formula.SetLocalVariable("__runindividualspatial",
                        progressTotal <= ROWS_FOR_SPATIAL_OVERLAP);
                }

                // With no overlap cursor, an editing workspace reads the scenario layer with a
                // search cursor. Otherwise an update cursor is opened on the base layer.
                if (updateCursor == null)
                {
                    if (Analysis.EditingAnalysisWorkspace)
                        updateCursor = ArcHelper.QueryDataset(Layer.GetArcLayer(Scenario.Name), false); 
                    else
                    {
                        // Update dataset cursor if updating a linked scenario parent table; otherwise
                        // pass default scenario name for queries against the origin
                        bUpdateDatasource = true;
                        // An empty scenario name is used for a linked layer; otherwise the
                        // scenario's own name is used.
                        string stDefScenario = Layer.IsLinked ? "" : Scenario.Name;
                        updateCursor = ArcHelper.UpdateDataset(Layer.GetArcLayer(), stDefScenario, false);
                    }
                }
                if (updateCursor == null)
                {
                    // A helper that returns no cursor is reported as a warning, and the update
                    // fails without throwing.
                    ReportFormulaError(new AnalysisException("invalid layer", ecv_ErrorLevel.Warning));
                    return ecv_UpdateResult.Failed;
                }
			}
            catch (Exception exError)
            {
                // Detaches the formula before rethrowing as critical, so the wrapper does not keep
                // it as its parent.
                this.Formula.Parent = null;
                throw new AnalysisException("Could not get writeable data cursor for: " + this.ToString(), exError, ecv_ErrorLevel.Critical);
            }

            // Local copy of the error status, changed by the user's replies on each row and
            // written back to the analysis after both passes.
            ecv_FormulaErrorStatus bErrors = this.Analysis.FormulaErrorStatus;
            string fieldName = FieldName; 
			// The field index is taken from the cursor's fields. A missing field releases the
			// cursor and throws a critical error.
			int idxField = updateCursor.FindField(fieldName);

			// Field not found
			if (idxField < 0)
            {
				string msg = "Cannot find cursor field (" + fieldName + ") for: " + this.ToString() + " in: " +
					this.Layer.Name;
                if (updateCursor != null)
                    System.Runtime.InteropServices.Marshal.ReleaseComObject(updateCursor);
				throw new AnalysisException(msg, ecv_ErrorLevel.Critical);
			}

			ProgressMonitorForm pMon = null;
			pMon = ProgressMonitorForm.Instance;
			WaitCursor.Show();
						
			// Set up progress tracking
			rowsCompleted = 0;
			totalCompleted = 0;

			// Set the denominator of the progress bar to be 1/25 # rows
			// so we're driving the progress bar from 1-25 
			rowsPerCheck = Convert.ToInt32(Math.Floor((double) Math.Max(1, 
                progressTotal / 25)));

			pMon.Message = string.Format("Updating {0} ({1})", Name, Scenario.Name);
			pMon.StepValue = 0;
            // Lets the message loop paint the monitor before the first row is read.
            System.Windows.Forms.Application.DoEvents();
            IRow row = updateCursor.NextRow();
            // Evaluated once, so the user-input check is not repeated for every row.
            bool hasUserInput = HasUserFormula;
			while (row != null && !bAbortUpdate)
			{
				// if user cancels progress bar
				try
				{
                    // A confirmed cancel ends the loop and leaves rows already written changed.
                    // Declining resets the flag and this row is processed normally.
                    if (pMon.Cancelled)
                    {
                        if (MessageBox.Show("Are you sure you want to cancel this " +
                            "update?  Cancelling will not revert the values that have " +
                            "already been updated back to their previous values.  You " +
                            "may need to force an update later to correct this problem.", "Cancel Update",
                            MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes)
                        {
                            bCancelUpdate = true;
                            break;
                        }
                        else pMon.Cancelled = false;
                    }
					formula.SetLocalVariable("__hostrecord", row);
					formula.SetLocalVariable("__currentrow", row);
                    if (Convert.IsDBNull(row.get_Value(idxField)))
                        formula.SetLocalVariable("__currentvalue", null);
                    else
					    formula.SetLocalVariable("__currentvalue", row.get_Value(idxField));

                    // Same first-row caching as RowUpdate: only the first row executes and
                    // prompts, and the rest copy its value.
                    if (hasUserInput)
                    {
                        if (_firstRowVal == null)
                        {
                            ProgressBar.HideIfOpen();
                            _firstRowVal = formula.Execute();
                            row.set_Value(idxField, _firstRowVal);
                            ProgressBar.ShowIfOpen();
                            WaitCursor.Show();
                        }
                        else
                            row.set_Value(idxField, _firstRowVal);
                    }
                    else
                    {
                        // Holds the latest computed value. For overlap formulas it is later
                        // replaced by NonIntersectingValue for the second pass.
                        valueBeforeSpatialOverlapFilter = formula.Execute();
                        row.set_Value(idxField, valueBeforeSpatialOverlapFilter);
                    }
                    // The write path was chosen together with the cursor: UpdateRow for update
                    // cursors, Store for search cursors.
                    if (bUpdateDatasource)
                        updateCursor.UpdateRow(row);
                    else
                    {
                        try
                        {
                            row.Store();
                        }
                        catch (System.Runtime.InteropServices.COMException exInUse)
                        {
                            // For this one COM error code the store is retried once after 5 ms. A
                            // second failure or any other COM error goes to the general error
                            // handler below.
                            if (exInUse.ErrorCode == -2147220893)
                            {
                                System.Threading.Thread.Sleep(5);
                                row.Store();
                            }
                            else
                                throw exInUse;
                        }
                        this.Formula.Parent = formula;
                    }
				}
                catch (CVFormulaNullException)
                {
                    // Row does not meet spatial overlap requirements; do not break out of
                    // while loop; do not display error message; do not hoe this setting
                    // is recorded for updates or incremental updates
                }
                catch (CVFormulaUserInputCancelException)
                {
                    // A cancelled user input ends the loop, but bCancelUpdate stays false, so the
                    // update still returns Succeeded.
                    break;
                }
                catch (Exception ex) 
				{
                    // Once the user chooses IgnoreAll, later errors are no longer reported. An
                    // Abort reply ends the loop after this row, and a Retry reply keeps the
                    // current row.
                    if (bErrors != ecv_FormulaErrorStatus.IgnoreAll)
                    {
                        bErrors = this.ReportFormulaError(ex, true);
                        if (bErrors == ecv_FormulaErrorStatus.Abort)
                            bAbortUpdate = true;
                    }
				}
				finally
				{
					// Clear variables so we can destroy this
					formula.ClearLocalVariable("__hostrecord");
					formula.ClearLocalVariable("__currentrow");
				}
                try
                {
                    // The row is released before the cursor moves on, even after an error, so COM
                    // row objects do not pile up across large tables; a row kept for Retry is not
                    // released. A failed release is ignored.
                    if (bErrors != ecv_FormulaErrorStatus.Retry)
                        System.Runtime.InteropServices.Marshal.ReleaseComObject(row);
                }
                catch {}
                // On Retry the same row runs again without advancing the cursor or counting
                // progress. The status drops to Ignore, so the row repeats only if the user
                // chooses Retry again.
                if (bErrors == ecv_FormulaErrorStatus.Retry)
                    bErrors = ecv_FormulaErrorStatus.Ignore;
                else
                {
                    row = updateCursor.NextRow();
                    rowsCompleted++;
                    totalCompleted++;
                    // Example: with 1000 rows and 40 per step, after 400 rows StepValue is
                    // 400*100/1000 = 40. The message loop runs at most once every 2 seconds.
                    if (rowsCompleted == rowsPerCheck)
                    {
                        rowsCompleted = 0;
                        WaitCursor.Show();
                        // This is the percent done. A count that came back as 0 while the cursor
                        // still returns rows is taken as 1, so the bar shows full.
                        pMon.StepValue = totalCompleted * 100 / Math.Max(1, progressTotal);
                        if (System.DateTime.Now.Subtract(dtTimer).TotalSeconds >= 2)
                        {
                            System.Windows.Forms.Application.DoEvents();
                            dtTimer = System.DateTime.Now;
                        }
                    }  // if
                }
			}  // while
			// The first-pass cursor is released and nulled before the second pass reuses the
			// variable, so the finally block does not release it twice.
			if (updateCursor != null)
            {
                System.Runtime.InteropServices.Marshal.ReleaseComObject(updateCursor);
                updateCursor = null;
            }
			if (bStartOperationOnNeeded && workspace != null)
				workspace.StopOperation();

			// If second pass is required for spatial overlap, update selection set
			if (spatialSelection != null)
			{
				if (bStartOperationOnNeeded && workspace != null)
					workspace.StartOperation();

				// In the second pass the formula is not executed: every row of the selection
				// returned by SwitchSelectionSet receives the formula's single
				// NonIntersectingValue.
				valueBeforeSpatialOverlapFilter = overlapFormula.NonIntersectingValue;
                spatialSelection = ArcHelper.SwitchSelectionSet(spatialSelection, Scenario.Name, Layer.IsDynamic);
				// This uses the same write path as the first pass: an update cursor with
				// UpdateRow, or a search cursor with Store.
				if (bUpdateDatasource)
					spatialSelection.Update(null, false, out updateCursor);
				else
					spatialSelection.Search(null, false, out updateCursor);
				row = updateCursor.NextRow();
				while (row != null && !bAbortUpdate)
				{
					// if user cancels progress bar
					try
					{
                        if (pMon.Cancelled)
                        {
                            if (MessageBox.Show("Are you sure you want to cancel this " + 
                                "update?  Cancelling will not revert the values that " +
                                "have already been updated back to their previous values.  " +
                                "You may need to force an update later to correct this " +
                                "problem.", "Cancel Update", MessageBoxButtons.YesNo, 
                                MessageBoxIcon.Question) == DialogResult.Yes)
                            {
                                bCancelUpdate = true;
                                break;
                            }
                            else pMon.Cancelled = false;
                        }
						// Unlike the first pass, a COM error from Store is not retried here and
						// goes straight to the general handler.
						row.set_Value(idxField, valueBeforeSpatialOverlapFilter);
						if (bUpdateDatasource)
							updateCursor.UpdateRow(row);
						else
							row.Store();
					}
                    catch (CVFormulaNullException)
                    {
                        // Row does not meet spatial overlap requirements; do not break out of
                        // while loop; do not display error message; do not hoe this setting
                        // is recorded for updates or incremental updates
                    }
                    catch (CVFormulaUserInputCancelException)
                    {
                        break;
                    }
					catch (Exception ex) 
					{
                        if (bErrors != ecv_FormulaErrorStatus.IgnoreAll)
                        {
                            bErrors = this.ReportFormulaError(ex, true);
                            if (bErrors == ecv_FormulaErrorStatus.Abort) 
                                bAbortUpdate = true;
                        }
					}

                    // when formula returns Retry, if the result is NULL, do not retry
                    if (bErrors == ecv_FormulaErrorStatus.Retry)
                        bErrors = ecv_FormulaErrorStatus.Ignore;
                    else
                    {
                        // The progress counters continue from the first pass rather than
                        // restarting.
                        row = updateCursor.NextRow();
                        rowsCompleted++;
                        totalCompleted++;
                        if (rowsCompleted == rowsPerCheck)
                        {
                            rowsCompleted = 0;
                            WaitCursor.Show();
                            pMon.StepValue = totalCompleted * 100 / Math.Max(1, progressTotal);
                            if (System.DateTime.Now.Subtract(dtTimer).TotalSeconds >= 2)
                            {
                                System.Windows.Forms.Application.DoEvents();
                                dtTimer = System.DateTime.Now;
                            }
                        }  // if
                    }
				}  // while
				if (bStartOperationOnNeeded && workspace != null)
					workspace.StopOperation();
			}  // if spatial selection loop required
            // if formula returns Retry, if the result is NULL, do not retry
            if (bErrors == ecv_FormulaErrorStatus.Retry)
                bErrors = ecv_FormulaErrorStatus.Ignore;
            // A pending Retry is downgraded to Ignore before the status is stored, so it does not
            // carry over to the next element's update.
            this.Analysis.FormulaErrorStatus = bErrors;
            }  // try
            catch (Exception exError)
            {
                throw exError;
            }
            finally
            {
                // Make sure AO workspace is closed when done; one way to make sure
                // this happens is to only track whether AO editing was started (workspace.IsBeingEdited() 
                // not good enough because a caller in previous code could have closed the workspace
                // pointer and opened an undependable new pointer
                if (bStartOperationOnNeeded && workspace != null && workspace.IsInEditOperation)
                    workspace.AbortOperation();
                // Releases a cursor still held when an exception left the normal path. On the
                // normal path it was already nulled.
                if (updateCursor != null)
                    System.Runtime.InteropServices.Marshal.ReleaseComObject(updateCursor); 

                if (workspace != null) 
                {
                    if (bIsEditing)
                        workspace.StopEditing(true);
                    workspace.Dispose();
                }
                workspace = null;
            }
            // The first-row cache is reset after every full update, so the next run executes a
            // user-input formula again.
            this.Formula.Parent = null;
            _firstRowVal = null;
            this._Analysis.RaiseElementUpdated(this, Scenario);
            _Analysis.Dirty = true;
            // Only a confirmed cancel from the progress monitor produces Cancelled.
            if (bCancelUpdate) return ecv_UpdateResult.Cancelled;
            return ecv_UpdateResult.Succeeded;
        }

        /// <summary>
        /// Re-evaluates only rows a single changed row can affect. An empty formula returns
        /// Succeeded, but a user-input formula, an invalid layer, or a formula that cannot run
        /// incrementally returns Failed.
        /// </summary>
        public override ecv_UpdateResult IncrementalUpdate(ICVScenario Scenario, CVRowChanges modifiedRow)
        {
            if ((_FormulaConditions & _Analysis.CurrentExecutionConditions) == 0
                || this._Analysis.FormulaErrorStatus == ecv_FormulaErrorStatus.Abort)
                return ecv_UpdateResult.Failed; 
            bool success = true;
            if (Formula == null)
            {
                string msg = "Faulty formula in: " + ToString() + Environment.NewLine + "--> " + FormulaString;
                ReportFormulaError(new AnalysisException(msg, ecv_ErrorLevel.Warning));
                return ecv_UpdateResult.Failed;
            }
            else if (Formula.IsEmpty) return ecv_UpdateResult.Succeeded;
            else if (HasUserFormula) return ecv_UpdateResult.Failed;
            else
            {
                ICVLayer layer = Layer;
                if (layer == null || !layer.IsValid)
                {
                    string msg = "Invalid layer for:  " + ToString();
                    ReportFormulaError(new AnalysisException(msg, ecv_ErrorLevel.Warning));
                    return ecv_UpdateResult.Failed;
                }
                else if (Formula.CanDoIncrementalExecute(modifiedRow) == false) return ecv_UpdateResult.Failed;
            }

            CVOpParen formula = new CVOpParen(_Analysis);
            formula.SetLocalVariable("__scenario", Scenario);
            // In the wrapper, __layer and __hostlayer both hold the current layer, and single-row
            // mode is set to true.
            formula.SetLocalVariable("__layer", Layer);
            formula.SetLocalVariable("__hostlayer", Layer);
            formula.SetLocalVariable("__singlerowupdate", true);
            Formula.Parent = formula;
            formula.SetOperand(0, Formula);

            ICursor updateCursor = null;
            bool bCancelUpdate = false;
            bool rowChanged = false;
            object value = null;
            object currentValue = null;
            CVSpatialOverlapAggregateFormula overlapFormula = Formula as CVSpatialOverlapAggregateFormula;
            ISpatialFilter overlapFilter = null;
            // For overlap formulas, the search geometry is the row's current shape when the shape
            // did not change. Otherwise it holds both the old and new shapes, skipping null or
            // DBNull values, so neighbours at both places are re-evaluated. Example: a parcel
            // moved elsewhere re-queries rows around both locations.
            if (overlapFormula != null)
            {
                // Build a geometry bag from any geometry that might be in the row
                IGeometryCollection geometryBag = new GeometryBag();
                object missing = System.Type.Missing;
                CVRowValue rowVal = modifiedRow.GetChangedValue(modifiedRow.Layer.GetShapeAttribute().ID);
                if (rowVal == null)
                    geometryBag.AddGeometry(((IFeature)modifiedRow.ArcRow).ShapeCopy, ref missing, ref missing);
                else
                {
                    if (rowVal.OriginalValue != null && Convert.IsDBNull(rowVal.OriginalValue) == false)
                        geometryBag.AddGeometry((IGeometry)rowVal.OriginalValue, ref missing, ref missing);
                    if (rowVal.Value != null && Convert.IsDBNull(rowVal.Value) == false)
                        geometryBag.AddGeometry((IGeometry)rowVal.Value, ref missing, ref missing);
                }
                overlapFilter = new ESRI.ArcGIS.Geodatabase.SpatialFilterClass();
                overlapFilter.Geometry = (IGeometry)geometryBag;
                overlapFilter.GeometryField = Layer.GetShapeAttribute().FieldName;
                overlapFilter.SpatialRel = ESRI.ArcGIS.Geodatabase.esriSpatialRelEnum.esriSpatialRelIntersects;
            }
            // A null filter, for non-overlap formulas, queries every row of the scenario layer.
            // The cursor is a search cursor, so rows are written with Store.
            updateCursor = ArcHelper.QueryDataset(Layer.GetArcLayer(Scenario.Name), overlapFilter, false);
            string fieldName = FieldName; 
            int idxField = updateCursor.FindField(fieldName);

            // Field not found
            if (idxField < 0)
            {
                string msg = "Cannot find cursor field (" + fieldName + ") for: " + ToString() + " in: " +
                    Layer.Name;
                System.Runtime.InteropServices.Marshal.ReleaseComObject(updateCursor);
                throw new AnalysisException(msg, ecv_ErrorLevel.Critical);
            }

            AnalysisWorkspace workspace = null;
            bool bIsEditing = false;
            bool bStartOperationOnNeeded = false;
            // Interface equality here is reference equality. Rows are stored only when the changed
            // row belongs to a different layer; on this attribute's own layer the value is only
            // set on the in-memory row.
            bool isReWriteRow = !(modifiedRow.Layer == this.Layer);

            WaitCursor.Show();
            ecv_FormulaErrorStatus bErrors = _Analysis.FormulaErrorStatus;
            IRow row = updateCursor.NextRow();
            while (row != null && !bCancelUpdate)
            {
                try
                {
                    formula.SetLocalVariable("__hostrecord", row);
					formula.SetLocalVariable("__currentrow", row);
                    currentValue = row.get_Value(idxField);
                    if (Convert.IsDBNull(currentValue))
                        formula.SetLocalVariable("__currentvalue", null);
                    else
                        formula.SetLocalVariable("__currentvalue", currentValue);
                    // IncrementalExecute reports through rowChanged whether the result differs,
                    // and the field is set only when it does.
                    value = formula.IncrementalExecute(modifiedRow, ref rowChanged);

                    if (rowChanged)
                        row.set_Value(idxField, value);

                    // cannot rewrite database because multiple rows affected 
                    if (rowChanged && isReWriteRow)
                    {
                        try
                        {
                            row.Store();
                        }
                        catch (System.Runtime.InteropServices.COMException exInUse)
                        {
                            // Uses the same single retry after 5 ms as in Update for this COM
                            // error code.
                            if (exInUse.ErrorCode == -2147220893)
                            {
                                System.Threading.Thread.Sleep(5);
                                row.Store();
                            }
                            else
                                throw exInUse;
                        }
                        Formula.Parent = formula;
                    }
                }
                catch (CVFormulaNullException)
                {
                    // Row does not meet spatial overlap requirements; do not break out of
                    // while loop; do not display error message; do not hoe this setting
                    // is recorded for updates or incremental updates
                }
                catch (CVFormulaUserInputCancelException)
                {
                    break;
                }
                catch (Exception ex)
                {
                    if (bErrors != ecv_FormulaErrorStatus.IgnoreAll)
                    {
                        bErrors = ReportFormulaError(ex, true);
                        if (bErrors == ecv_FormulaErrorStatus.Abort)
                            bCancelUpdate = true;
                    }
                }
                finally
                {
                    // Clear variables so we can destroy this
                    formula.ClearLocalVariable("__hostrecord");
					formula.ClearLocalVariable("__currentrow");
                }
                try
                {
                    if (bErrors != ecv_FormulaErrorStatus.Retry)
                        System.Runtime.InteropServices.Marshal.ReleaseComObject(row);
                }
                catch { }
                // Retry keeps the current row without advancing, as in Update.
                if (bErrors == ecv_FormulaErrorStatus.Retry)
                    bErrors = ecv_FormulaErrorStatus.Ignore;
                else
                    row = updateCursor.NextRow();
            } // while
            if (updateCursor != null)
            {
                System.Runtime.InteropServices.Marshal.ReleaseComObject(updateCursor);
                updateCursor = null;
            }
            try
            {
                // Have to clear temporary values so they are recalculated for next iteration
                Formula.CleanupTemporaryCalculations();
                // Both the element's formula and the wrapper are cleared, so the next incremental
                // call recomputes their cached intermediate results.
                formula.CleanupTemporaryCalculations();
            }
            catch { }
            if (bStartOperationOnNeeded && workspace != null)
                workspace.StopOperation();
            if (bIsEditing)
                workspace.StopEditing(true);
            if (workspace != null)
                workspace.Dispose();
            workspace = null;
            _Analysis.Dirty = true;
            if (success) return ecv_UpdateResult.Succeeded;
            return ecv_UpdateResult.Failed;
        }  // IncrementalUpdate

        /// <summary>
        /// Counts all rows of the scenario's layer with no filter.
        /// </summary>
        private int RecordCount(ICVScenario Scenario, ICVLayer Layer)
        {
            return RecordCount(Scenario, Layer, null);
        }
        /// <summary>
        /// Returns 0 when the scenario layer is not an ITable or RowCount throws. Only exceptions
        /// from obtaining the layer become a critical AnalysisException.
        /// </summary>
        private int RecordCount(ICVScenario Scenario, ICVLayer Layer, IQueryFilter queryFilter)
        {
            int retCount = 0;
            try
            {
                ITable retCursor = Layer.GetArcLayer(Scenario.Name) as ITable;
                if (retCursor == null)
                    return 0;
                try
                {
                    retCount = retCursor.RowCount(queryFilter);
                }
                catch
                {
                    retCount = 0;
                }
            }
            catch (Exception exError)
            {
                throw new AnalysisException("Could not get/access data cursor for: " 
                    + this.ToString(), exError, ecv_ErrorLevel.Critical);
            }
            return retCount;
        }

        /// <summary>
        /// Call before a batch of RowUpdate calls. RowUpdate never clears the first-row cache
        /// itself, so without this a user-input value from the last run would be reused.
        /// </summary>
        public void BeforeUpdate()
        {
            this.ClearFirstRow();
        }
	}
}
