/*
 * Spatial formula operators, each evaluated for one current feature that Execute reads from the
 * local variable "__currentrow". Execute sets per-call instance state (a geometry, a found flag,
 * or running totals), then calls Aggregate or BaseAggregate; the candidate rows reach ProcessRow,
 * which updates that state and returns false once the result is settled or true otherwise. The
 * containment operators return 1 or 0, the distance operators return a minimum, mean or maximum
 * distance (or -1 when nothing is found), and the proximity operators sum or average a numeric
 * field within a search area set by SetSearchArea. Because the state lives in fields, Execute must
 * reset it before each aggregation, and Clone builds a fresh instance on the same analysis.
 */
using System;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;

namespace RenmeLix.Analysis
{
	/// <summary>
	/// Returns 1 when some candidate feature's shape fully contains the current feature's
	/// simplified shape, otherwise 0.
	/// </summary>
	public class CVOpIsContainedIn : CVSpatialAggregateFormula
	{
		/// <summary>
		/// Simplified copy of the current feature's shape; it is set only for the length of one
		/// Execute call and is null otherwise.
		/// </summary>
		IGeometry _Geometry = null;
		bool _bContains = false;

		public CVOpIsContainedIn (ICVAnalysis analysis) : base (analysis, "IsContainedIn", ecv_OperatorType.Function, -1, 1, ecv_FormulaReturnType.Boolean) {
		}

		/// <summary>
		/// Only the analysis is passed on; operands and per-call fields are not carried into the
		/// new instance here.
		/// </summary>
		public override ICVFormula Clone() {
			return new CVOpIsContainedIn(_Analysis);
		}

		public override object Execute() {
			IFeature pFeat = (IFeature) GetLocalVariable ("__currentrow", true);
			// ShapeCopy is simplified rather than Shape, so the current feature's own geometry is
			// never altered by the containment test.
			_Geometry = CVFormulaHelper.Simplify(pFeat.ShapeCopy);

			// The instance is reused row after row, so the flag must be cleared before aggregating
			// or a hit from the previous feature would carry over.
			_bContains = false;
			Aggregate();
			_Geometry = null;

			if (_bContains) return 1;
			else			return 0;
		}

		public override void Verify() {
			Verify ((ICVFormulaErrorCollector) null);
		}

		public override void Verify (ICVFormulaErrorCollector	ErrList) {
			base.Verify(ErrList);
		}

		/// <summary>
		/// A candidate's shape must contain the current geometry; the first hit sets the flag and
		/// returns false. Any exception (a row that is not a feature, a null shape, a failed
		/// Contains) is swallowed and the row counts as a non-match.
		/// </summary>
		public override bool ProcessRow (IRow row) {
			try {
				IFeature pFeat = (IFeature) row;
				IRelationalOperator pRelOp = (IRelationalOperator) pFeat.Shape;
				if (pRelOp.Contains (_Geometry)){
					_bContains = true;
					return false;
				}
			} catch {}
			return true;
		}

		public override string EnglishString {
			get {
				if (_Operands.Count >= 0){
					string istr = null;
					ICVLookup pLU = GetLookup ();
					istr = "the current feature is completely contained in a feature in the layer " + pLU.LayerName;
					// With more than one operand, operand 1 is described as the where condition on
					// the lookup layer.
					if (_Operands.Count > 1){
						istr += Environment.NewLine + "\t where " + GetOperand (1).EnglishString;
					}
					return istr;
				}
				return base.EnglishString;
			}
		}
	}

	/// <summary>
	/// Reverses the direction of CVOpIsContainedIn: returns 1 when the current feature's shape
	/// contains the center of some candidate feature, otherwise 0.
	/// </summary>
	public class CVOpCenterContains : CVSpatialAggregateFormula
	{
		IGeometry _Geometry = null;
		bool _bContains = false;
		public CVOpCenterContains (ICVAnalysis analysis) : base (analysis, "CenterContains", 
							ecv_OperatorType.Function, -1, 1, ecv_FormulaReturnType.Boolean) {
		}

		public override ICVFormula Clone() {
			return new CVOpCenterContains(_Analysis);
		}

		public override object Execute() {
			IFeature pFeat = (IFeature) GetLocalVariable ("__currentrow", true);
			_Geometry = CVFormulaHelper.Simplify(pFeat.ShapeCopy);
			_bContains = false;
			Aggregate();
			_Geometry = null;
			if (_bContains) return 1;
			else			return 0;
		}

		public override void Verify() {
			Verify ((ICVFormulaErrorCollector) null);
		}

		public override void Verify (ICVFormulaErrorCollector	ErrList) {
			base.Verify(ErrList);
		}

		public override bool ProcessRow (IRow row) {
			IFeature pFeat = null;
			// The cast sits outside the try, so only the per-row work below is protected by the
			// empty catch.
			IRelationalOperator pRelOp = (IRelationalOperator) _Geometry;
			try {
                pFeat = (IFeature) row;
                // The center used is the centroid of the candidate's bounding envelope, not of its
                // shape: an envelope from (0,0) to (10,4) gives (5,2) even if the shape is
                // L-shaped and does not cover that point.
                IPoint point = ((IArea)pFeat.Shape.Envelope).Centroid;
			    bool containsResult = pRelOp.Contains (point);
				if (containsResult){
					_bContains = true;
					return false;
				}
			} catch {}
			return true;
		}

		public override string EnglishString {
			get {
				if (_Operands.Count >= 0){
					string istr = null;
					ICVLookup pLU = GetLookup ();
					istr = "the current feature contains the center of a feature in the layer " + pLU.LayerName;
					if (_Operands.Count > 1){
						istr += Environment.NewLine + "\t where " + GetOperand (1).EnglishString;
					}
					return istr;
				}
				return base.EnglishString;
			}
		}
	}

	/// <summary>
	/// Returns 1 when the center of the current feature's envelope lies inside some candidate
	/// feature's shape, otherwise 0.
	/// </summary>
	public class CVOpIsCenterContainedIn : CVSpatialAggregateFormula
	{
		IGeometry _Geometry = null;
		bool _bContains = false;
		public CVOpIsCenterContainedIn (ICVAnalysis analysis) : base (analysis, "IsCenterContainedIn", ecv_OperatorType.Function, -1, 1, ecv_FormulaReturnType.Boolean) {
		}

		public override ICVFormula Clone() {
			return new CVOpIsCenterContainedIn(_Analysis);
		}

		public override object Execute() {
			IFeature pFeat = (IFeature) GetLocalVariable ("__currentrow", true);
			// A point is tested here, so no simplification step is applied, unlike the other two
			// containment operators.
			_Geometry = ((IArea) pFeat.Shape.Envelope).Centroid;
			_bContains = false;
			Aggregate();
			_Geometry = null;
			if (_bContains) return 1;
			else			return 0;
		}

		public override void Verify() {
			Verify ((ICVFormulaErrorCollector) null);
		}

		public override void Verify (ICVFormulaErrorCollector ErrList) {
			base.Verify(ErrList);
		}

		public override bool ProcessRow (IRow row) {
			try {
				IFeature pFeat = (IFeature) row;
				IRelationalOperator pRelOp = (IRelationalOperator) pFeat.Shape;
				if (pRelOp.Contains (_Geometry)){
					_bContains = true;
					return false;
				}
			} catch {}
			return true;
		}

		public override string EnglishString {
			get {
				if (_Operands.Count >= 0){
					string istr = null;
					ICVLookup pLU = GetLookup ();
					istr = "the current feature's center is contained in a feature in the layer " + pLU.LayerName;
					if (_Operands.Count > 1){
						istr += Environment.NewLine + "\t where " + GetOperand (1).EnglishString;
					}
					return istr;
				}
				return base.EnglishString;
			}
		}
	}

	/// <summary>
	/// Returns the distance from the current feature to the nearest target feature, or -1 when the
	/// shape is empty, the target is empty, or no row yields a distance.
	/// </summary>
	public class CVOpMinDistance : CVSpatialIndexNearestAggregateFormula
	{
		/// <summary>
		/// True until ProcessRow records a first distance; it also tells Execute whether the wider
		/// ring search is still needed.
		/// </summary>
		bool _bFirst = false;
		double _Distance = 0;

		public CVOpMinDistance (ICVAnalysis analysis) : base (analysis, "MinDistance", 
							ecv_OperatorType.Function, -1, 1, ecv_FormulaReturnType.Number) {
			// Units reports the target layer's units instead of this setting.
			SetUnits ("meters", 1);
		}
		
		public override ICVFormula Clone() {
			return new CVOpMinDistance(_Analysis);
		}

		public override object Execute() {
			_bFirst = true;
			_Distance = 0;
			ICVLookup pLU = null;
			IFeature pFeat = (IFeature) GetLocalVariable ("__currentrow", true);
			// Stored in the inherited _currentGeometry field, which ProcessRow measures from; an
			// empty or null shape returns -1 before any lookup work.
			_currentGeometry = pFeat.ShapeCopy;
			if (_currentGeometry == null || _currentGeometry.IsEmpty)
				return -1;

			// While "[]lookup" is set, the target operand's Execute result is cast to ICVLookup;
			// the lock keeps that flag and the removals below as one step against other users of
			// the shared table.
			lock (_LocalVariables.SyncRoot) {
				_LocalVariables["[]lookup"] = true;
				pLU = (ICVLookup) ((CVFormula) _Operands[_iTargetField]).Execute(); 
				_LocalVariables.Remove ("[]lookup");
				_LocalVariables.Remove ("__currentrow");
			}

			if (TargetIsEmpty(pLU)) {
				return -1;
			}
			// If this first pass records a distance, _bFirst turns false and the ring search below
			// is skipped.
			Aggregate();
			if (_bFirst) {
				// set _luExtent
				if (_luExtent == null) {
					if (pLU != null) {
						IGeoDataset pGD = pLU.GetLayer().GetArcLayer() as IGeoDataset;
						if (pGD != null) {
							_luExtent = pGD.Extent;
							// A zero-width or zero-height extent (for example a single point or a
							// straight horizontal line) is expanded so the ring width below is not
							// zero.
							if (_luExtent.Width == 0 || _luExtent.Height == 0) {
								_luExtent.Expand (2.0, 2.0, false); 
							}
						}
					}
				}
				// try to find nearest in outward spreading rings.
				_searchArea = null;
				if (_luExtent != null) {
					IPolygon pDBR;
					IProximityOperator pProx;
					IGeometry pShpGeom;
					pFeat = (IFeature) GetLocalVariable ("__currentrow");

					double ringwidth;
					// Ring width is one twentieth of the longer extent side: an extent 1000 wide
					// and 400 high gives 50.
					if (_luExtent.Width > _luExtent.Height)
						ringwidth = _luExtent.Width / 20.0;
					else
						ringwidth = _luExtent.Height / 20.0;

					// A feature outside the target extent gets its gap to the extent added, so the
					// first ring reaches the targets: 50 plus a gap of 300 gives 350.
					if (! ((IRelationalOperator) _luExtent).Contains (pFeat.ShapeCopy)) {
						pProx = (IProximityOperator) pFeat.ShapeCopy;
						ringwidth += pProx.ReturnDistance(_luExtent);
					}

					pShpGeom = CVFormulaHelper.Simplify(pFeat.ShapeCopy);
					pDBR = CVFormulaHelper.BufferGeometry (pShpGeom, ringwidth);
					_searchArea = pDBR as IGeometry;
					// First ring pass runs with _searchArea holding the buffer around the current
					// feature.
					BaseAggregate();
					// Still nothing found: the second pass uses the rest of the extent (extent
					// minus buffer); if that difference fails or is empty, _searchArea is null for
					// the pass.
					if (_bFirst) {
						try {
							_searchArea = CVFormulaHelper.GetDifferencePolygon(_luExtent, pDBR);
						} catch {
							_searchArea = null;
						}
						if (_searchArea == null || _searchArea.IsEmpty) {
							_searchArea = null;
						}
						BaseAggregate();
						_searchArea = null;
					}
				}else {
					// Without a target extent there is no ring to build, so the pass runs with
					// _searchArea left null.
					BaseAggregate ();
				}
			}
			if (_bFirst) {
				// nothing found in the target layer
				_Distance = -1;
			}
			return _Distance;
		}

		public override bool ProcessRow (IRow row) {
			double d = 0;
			IFeature pFeat = null;

			try {
				pFeat = (IFeature) row;
				d = ((IProximityOperator) _currentGeometry).ReturnDistance (pFeat.Shape);
				// Keeps the smallest distance; a distance of 0 cannot be beaten, so it returns
				// false at once.
				if (_bFirst || d < _Distance){
					_Distance = d;
					_bFirst = false;
					if (_Distance == 0) {
						return false;
					}
				}
			}
			catch (Exception) {}
			return true;
		}

		/// <summary>
		/// Incremental updating is refused when any ancestor is not a CVOpParen, and when the
		/// changed row comes from a shapefile workspace; otherwise the base class decides.
		/// </summary>
		public override bool CanDoIncrementalExecute(CVRowChanges updatedRow) {

			bool b = true;

			// algorithm cant handel proximity when negation takes place
			ICVFormula pNextParen = Parent;
			while (pNextParen != null) {
				if (! (pNextParen is CVOpParen)) {
					b = false;
					break;
				}
				pNextParen = pNextParen.Parent;
			}

			if(! b) return b;

			// is the field a shapefile?
			if(updatedRow.Layer.SourceProps.WorkspaceProperties.Type == ecv_WorkspaceType.Shapefile)
			{
				return false;
			}

			return base.CanDoIncrementalExecute (updatedRow);
		}

		/// <summary>
		/// Derives the new minimum from one changed row where possible, falling back to a full
		/// Execute when the change could have removed the current nearest feature. Returns -1 for
		/// an empty current shape.
		/// </summary>
		public override object IncrementalExecute (CVRowChanges updatedRow, ref bool valueChanged) {
			valueChanged = false;

			bool bConsiderAdds = true, bConsiderRemoves = true, bForceReExecute = false;
			bool bForceReExecuteWithSelect = false;

			// A null cached value means there is no prior result to adjust, so a full Execute is
			// forced.
			object currentValue = GetLocalVariable ("__currentvalue", true);
			double dbRet = -1 ;
			// these should be non-null
			IGeometry pShape = ((IFeature) GetLocalVariable ("__currentrow", true)).ShapeCopy;
			if (pShape == null || pShape.IsEmpty)
				return dbRet;
			IProximityOperator pProx = (IProximityOperator) pShape;
			// NOTE: if CanDoIncremental == true then there will not be any LogicalOps (and, or, not) between this and the Select

			double dbTestDist, dbMaxDist = double.MaxValue;
			// Null when the changed row's shape did not change.
			CVRowValue pRowValue = updatedRow.GetChangedValue (updatedRow.Layer.GetShapeAttribute().ID);
			if (currentValue == null) {
				bForceReExecute = true;
				// If the changed row's new shape is null, the re-execution excludes that row's OID
				// from the selection.
				bForceReExecuteWithSelect = pRowValue != null && (pRowValue.Value == null || Convert.IsDBNull(pRowValue.Value));
			}else {
				dbRet = Convert.ToDouble (currentValue);
				if (_Operands.Count > _iSelectionField) {
					TestSelectionFormula (updatedRow, out bConsiderAdds, out bConsiderRemoves);
				}

				if (pRowValue == null) { // geometry did not change
						// Shape unchanged but other values changed: with current minimum 120, a
						// changed row at 80 gives 80 with valueChanged true; at exactly 120 the
						// result stays 120 with valueChanged false.
						dbMaxDist   = pProx.ReturnDistance(((IFeature) updatedRow.ArcRow).ShapeCopy);
						// A cached value of -1 means no nearest feature was known, so any distance
						// becomes the new minimum.
						if (dbMaxDist <= dbRet || dbRet == -1) { 
							if (bConsiderRemoves) {
								valueChanged = dbMaxDist < dbRet || dbRet == -1;
								dbRet = dbMaxDist;
							}else if (bConsiderAdds) {
								// would have been part of selection, but might not be now
								bForceReExecute = true;
							}
						}
				}else if (pRowValue.OriginalValue == null || Convert.IsDBNull(pRowValue.OriginalValue)) { // Feature Created
					// A newly created feature can only lower the minimum, so it is compared
					// directly without a full re-run.
					if (pRowValue.Value != null && ! Convert.IsDBNull(pRowValue.Value)) {
						dbMaxDist = pProx.ReturnDistance((IGeometry) pRowValue.Value);
						if (bConsiderRemoves && (dbMaxDist <= dbRet || dbRet == -1)) {
							valueChanged = dbMaxDist < dbRet || dbRet == -1;
							dbRet = dbMaxDist;
						}
					}
				}else if (pRowValue.Value == null || Convert.IsDBNull(pRowValue.Value)) { // Feature Deleted
					// A deletion only forces a re-run when the deleted shape was at or inside the
					// current minimum; that re-run excludes the deleted OID.
					bForceReExecuteWithSelect = true;
					if (pRowValue.OriginalValue != null && ! Convert.IsDBNull(pRowValue.OriginalValue)) {
						dbTestDist = pProx.ReturnDistance((IGeometry) pRowValue.OriginalValue);
						// was part of selection
						if (bConsiderAdds && dbTestDist <= dbRet) {
							bForceReExecute = true;
						}
					}
				} else {
					// A moved feature is measured at both its old and new position.
					dbTestDist = pProx.ReturnDistance((IGeometry) pRowValue.OriginalValue);
					dbMaxDist = pProx.ReturnDistance((IGeometry) pRowValue.Value);
					if (bConsiderRemoves && (dbMaxDist <= dbRet || dbRet == -1)) {
						valueChanged = dbMaxDist < dbRet || dbRet == -1;
						dbRet = dbMaxDist;
					} else if (bConsiderAdds && dbTestDist <= dbRet) { 
						// was part of selection, now its not
						bForceReExecute = true;
					}
				}
			}
			if (bForceReExecute) {
				ICVFormula pSelect = null;
				int iSelPos = _iSelectionField;
				try {
					if (bForceReExecuteWithSelect) {
						ICVFormula pWhere;
						ICVFormulaParser pParser;
						string strSelect;

						// insert calling oid into select
						if (_Operands.Count > _iSelectionField) {
							pSelect = GetOperand (_iSelectionField);
							strSelect = pSelect.FormulaString;
							// Cuts the existing condition before its closing parenthesis: "Where (
							// [x] > 5 )" becomes "Where ( [x] > 5", then " AND " and the OID
							// clause with a closing ")" are appended.
							int p = strSelect.LastIndexOf (")");
							strSelect = strSelect.Substring (0 , p - 1);
							strSelect += " AND ";
						}else {
							strSelect = "Where ( ";
							// With no selection operand, the new condition goes at the index just
							// past the last operand.
							_iSelectionField = _Operands.Count;
						}
						pParser = new CVFormulaParser (_Analysis);
						// Appends a clause such as "[Attribute:Roads:OID] <> 42)", with the layer
						// name, OID field name and OID of the changed row.
						strSelect += "[Attribute:" + updatedRow.Layer.Name + ":" + updatedRow.ArcRow.Table.OIDFieldName + 
										"] <> " +  updatedRow.ArcRow.OID + ")";

						pWhere = pParser.Parse (strSelect, true);
						// set the [Selection] w/ new where string
						SetOperand (_iSelectionField, pWhere);
					}

					dbRet = Convert.ToDouble (Execute ());
				}catch (Exception pExcep) {
					throw pExcep;
				}finally {
					// Runs even if Execute throws, putting back the original selection operand and
					// its index.
					if (bForceReExecuteWithSelect) {
						// restore the original selection
						SetOperand (_iSelectionField, pSelect);
						_iSelectionField = iSelPos;
					}
				}

				// Any re-execution reports a change, even when the recomputed value equals the old
				// one.
				valueChanged = true;
			}
			return dbRet;
		}
		
		public override void Verify() {
			Verify ((ICVFormulaErrorCollector) null);
		}

		public override void Verify (ICVFormulaErrorCollector	ErrList) {
			base.Verify(ErrList);
		}

		/// <summary>
		/// Reported in the units of the target layer rather than the meters set in the constructor.
		/// </summary>
		public override ICVFormulaUnits Units {
			get {
				return new CVFormulaUnits(CVFormulaHelper.GetUnits(this.GetLookup().GetLayer()));
			}
		}

		public override string EnglishString {
			get {
				if (_Operands.Count > 0){
					string istr = null;
					ICVLookup pLU = GetLookup ();
					istr = "the distance from this feature to the closest feature in the layer " + pLU.LayerName;
					if (_Operands.Count > 1){
						istr += Environment.NewLine + "\t where " + GetOperand (1).EnglishString;
					}
					return istr;
				}
				return base.EnglishString;
			}
		}
	}

	/// <summary>
	/// Returns the mean distance from the current feature to every aggregated row, or -1 when no
	/// row yielded a distance: distances 10, 20 and 60 give 30.
	/// </summary>
	public class CVOpAvgDistance : CVSpatialAggregateFormula
	{
		IGeometry _shape = null;
		double _Distance = 0;
		int _Count = 0;

		public CVOpAvgDistance (ICVAnalysis analysis) : base (analysis, "AvgDistance", 
									ecv_OperatorType.Function, -1, 1, ecv_FormulaReturnType.Number) {
			SetUnits ("meters", 1);
		}

		public override ICVFormula Clone() {
			return new CVOpAvgDistance(_Analysis);
		}

		public override object Execute() {
			_Distance = 0;
			_Count = 0;
			IFeature pFeat = (IFeature) GetLocalVariable ("__currentrow", true);
			_shape = pFeat.ShapeCopy;

			Aggregate();

			if (_Count == 0) return -1;
			return _Distance / Convert.ToDouble(_Count);
		}

		/// <summary>
		/// Rows whose distance cannot be computed are skipped and not counted, so they do not pull
		/// the mean toward zero.
		/// </summary>
		public override bool ProcessRow (IRow row) {
			double d = 0;
			IFeature pFeat = null;
			try {
				pFeat = (IFeature) row;
				d = ((IProximityOperator) _shape).ReturnDistance (pFeat.Shape);
				_Distance += d;
				_Count++;
			}
			catch (Exception) {}
			return true;
		}

		public override void Verify() {
			Verify ((ICVFormulaErrorCollector) null);
		}

		public override void Verify (ICVFormulaErrorCollector ErrList) {
			base.Verify (ErrList);
		}

		public override ICVFormulaUnits Units {
			get {
				return new CVFormulaUnits(CVFormulaHelper.GetUnits (this.GetLookup().GetLayer()));
			}
		}

		public override string EnglishString {
			get {
				if (_Operands.Count > 0){
					string istr = null;
					ICVLookup pLU = GetLookup ();
					istr = "the average distance from this feature to the features in the layer " + pLU.LayerName;
					if (_Operands.Count > 1){
						istr += Environment.NewLine + "\t where " + GetOperand (1).EnglishString;
					}
					return istr;
				}
				return base.EnglishString;
			}
		}
	}

	/// <summary>
	/// Returns the distance from the current feature to the farthest target feature, or -1 when the
	/// shape is null, the target is empty, or no row yields a distance.
	/// </summary>
	public class CVOpMaxDistance : CVOpDefineSearchAreaFormula
	{
		bool _bFirst = false;
		IGeometry _shape = null;
		double _Distance = 0;
		/// <summary>
		/// Center of the cached target extent, used to size the search ring; set together with
		/// _luExtent and only once.
		/// </summary>
		IPoint _luCenterPt = null;

		public CVOpMaxDistance (ICVAnalysis analysis) : base (analysis, "MaxDistance", 
									ecv_OperatorType.Function, -1, 1, ecv_FormulaReturnType.Number) {
			SetUnits ("meters", 1);
		}

		public override ICVFormula Clone() {
			return new CVOpMaxDistance(_Analysis);
		}

		public override object Execute() {
			_bFirst = true;
			_Distance = 0;

			IFeature pFeat = (IFeature) GetLocalVariable ("__currentrow", true);
			_shape = pFeat.ShapeCopy;

			if (_shape == null)
				return -1;

			ICVLookup pLU = null;

			lock (_LocalVariables.SyncRoot) {
				_LocalVariables["[]lookup"] = true;
				pLU = (ICVLookup) ((CVFormula) _Operands[_iTargetField]).Execute(); 
				_LocalVariables.Remove ("[]lookup");
				_LocalVariables.Remove ("__currentrow");
			}

			if (TargetIsEmpty(pLU))
				return -1;

			// set _luExtent
			if (_luExtent == null){
				if (pLU != null){
					IGeoDataset pGD = pLU.GetLayer().GetArcLayer() as IGeoDataset;
					if (pGD != null){
						_luExtent = pGD.Extent;
						if (_luExtent.Width == 0 || _luExtent.Height == 0){
							_luExtent.Expand (20, 20, false);
						}

						// establish a point in the center of the target extent
						_luCenterPt = new PointClass ();
						// An extent from X 0 to 1000 and Y 0 to 400 gives a center of (500, 200).
						_luCenterPt.X = (_luExtent.XMax + _luExtent.XMin) / 2 ;
						_luCenterPt.Y = (_luExtent.YMax + _luExtent.YMin) / 2;
						_luCenterPt.SpatialReference = _luExtent.SpatialReference;
					}
				}
			}
			
			_searchArea = null;
			if (_luExtent != null){
				pFeat = (IFeature) GetLocalVariable ("__currentrow");

				double ringwidth;
				// Ring width starts at a quarter of the longer side: 1000 gives 250.
				if (_luExtent.Width > _luExtent.Height)
					ringwidth = _luExtent.Width / 4.0;
				else
					ringwidth = _luExtent.Height / 4.0;

				if (_luCenterPt != null) {
					IProximityOperator pProx;
					double dCentPtDist;

					pProx = (IProximityOperator) pFeat.ShapeCopy;
					dCentPtDist = pProx.ReturnDistance(_luCenterPt);
					// Adding the gap to the extent center grows the ring with the feature's
					// offset: 250 plus 700 gives 950.
					ringwidth += dCentPtDist;
				}

				IPolygon pDBR;			

				pDBR = CVFormulaHelper.BufferGeometry (CVFormulaHelper.Simplify(pFeat.ShapeCopy), ringwidth);
				try {
					// The first pass searches the extent outside the buffer, where the farthest
					// features should lie; if the difference fails, _searchArea is null for that
					// pass.
					_searchArea = CVFormulaHelper.GetDifferencePolygon (_luExtent, pDBR);
				}
				catch {
					_searchArea = null;
				}
				Aggregate();

				// Only when the outer area was built and yielded nothing is the inner buffer
				// searched as well.
				if (_bFirst && _searchArea != null) {
					_searchArea = pDBR as IGeometry;
					Aggregate();
					_searchArea = null;
				}
			}else {
				Aggregate();
			}

			if (_bFirst) 
				return -1;
			return _Distance;
		}

		public override bool ProcessRow (IRow row) {
			double d = 0;
			IFeature pFeat = null;
			try {
				pFeat = (IFeature) row;
				d = ((IProximityOperator) _shape).ReturnDistance (pFeat.Shape);
				// Keeps the largest distance; it always returns true because any later row could
				// be farther.
				if (_bFirst || d > _Distance){
					_Distance = d;
					_bFirst = false;
				}
			}
			catch (Exception) {}
			return true;
		}

		public override void Verify() {
			Verify ((ICVFormulaErrorCollector) null);
		}

		public override void Verify (ICVFormulaErrorCollector	ErrList) {
			base.Verify(ErrList);
		}

		public override ICVFormulaUnits Units {
			get {
				return new CVFormulaUnits(CVFormulaHelper.GetUnits (this.GetLookup().GetLayer()));
			}
		}

		public override string EnglishString {
			get {
				if (_Operands.Count > 0){
					string istr = null;
					ICVLookup pLU = GetLookup ();
					istr = "the distance from this feature to the furthest feature in the layer " + pLU.LayerName;
					if (_Operands.Count > 1){
						istr += Environment.NewLine + "\t where " + GetOperand (1).EnglishString;
					}
					return istr;
				}
				return base.EnglishString;
			}
		}
	}

	/// <summary>
	/// Sums the numeric SelectedField of each row aggregated within the search area set by
	/// SetSearchArea. Returns null for a null shape and 0 for an empty target.
	/// </summary>
	public class CVOpProximitySum : CVProximityAggregateFormula
	{
		double _Sum = 0;
		IGeometry _shape = null;

		public CVOpProximitySum (ICVAnalysis analysis) : base (analysis, "ProximitySum") {
			SetUnits ("meters", 1);
			_bTargetMustBeNumeric = true;
		}

		public override ICVFormula Clone() {
			return new CVOpProximitySum(_Analysis);
		}

		public override object Execute() {
			IFeature pFeat = (IFeature) GetLocalVariable ("__currentrow", true);
			_shape = pFeat.ShapeCopy;
			if (_shape == null) {
				return null;
			}
			ICVLookup pLU = null;

			lock (_LocalVariables.SyncRoot) {
				_LocalVariables["[]lookup"] = true;
				pLU = (ICVLookup) ((CVFormula) _Operands[_iTargetField]).Execute(); 
				_LocalVariables.Remove ("[]lookup");
				_LocalVariables.Remove ("__currentrow");
			}

			if (TargetIsEmpty(pLU)) 
				return 0;

			_searchArea = null ;
			_Sum = 0;
			SetSearchArea();
			Aggregate();
			_searchArea=null;
			return _Sum;
		}

		public override bool ProcessRow (IRow row) {
			double d = 0;
			try {
				// A value that cannot be converted, such as DBNull, throws and is skipped rather
				// than added.
				d = Convert.ToDouble (row.get_Value (SelectedField));
				_Sum += d;
			}
			catch (Exception) {}
			return true;
		}

		public override string EnglishString {
			get {
				if (_Operands.Count > 0){
					string istr = null;
					ICVLookup pLU = GetLookup ();
					istr = "the sum of a target numeric field within a given distance of " + pLU.LayerName;
					if (_Operands.Count > 1){
						istr += Environment.NewLine + "\t where " + GetOperand (1).EnglishString;
					}
					return istr;
				}
				return base.EnglishString;
			}
		}
	}

	/// <summary>
	/// Like CVOpProximitySum, but each value is divided by one plus its distance from the current
	/// feature.
	/// </summary>
	public class CVOpProximityWeightedSum : CVProximityAggregateFormula
	{
		double _Sum = 0;
		IGeometry _shape = null;

		public CVOpProximityWeightedSum (ICVAnalysis analysis) : base (analysis, "ProximityWeightedSum") {
			SetUnits ("meters", 1);
			_bTargetMustBeNumeric = true;
		}

		public override ICVFormula Clone() {
			return new CVOpProximityWeightedSum(_Analysis);
		}

		public override object Execute() {
			IFeature pFeat = (IFeature) GetLocalVariable ("__currentrow", true);
			_shape = pFeat.ShapeCopy;
			if (_shape == null) {
				return null;
			}
			ICVLookup pLU = null;

			lock (_LocalVariables.SyncRoot) {
				_LocalVariables["[]lookup"] = true;
				pLU = (ICVLookup) ((CVFormula) _Operands[_iTargetField]).Execute(); 
				_LocalVariables.Remove ("[]lookup");
				_LocalVariables.Remove ("__currentrow");
			}

			if (TargetIsEmpty(pLU)) 
				return 0;

			_searchArea = null ;
			_Sum = 0;
			SetSearchArea();
			Aggregate();
			_searchArea=null;
			return _Sum;
		}

		public override bool ProcessRow (IRow row) {
			double d = 0, softDist = 0;
			IProximityOperator pProx = null;
			IFeature pFeat = null;

			try {
				pFeat = (IFeature) row;
				pProx = (IProximityOperator) _shape;

				// A zero buffer distance gives every row full weight, so no distance is measured.
				if (_bufferDist == 0) {
					softDist = 0;
				} else {
					softDist = pProx.ReturnDistance (pFeat.Shape);
				}
				d = Convert.ToDouble (row.get_Value (SelectedField));
				// Weight is 1 / (1 + distance): a value of 100 at distance 4 adds 20, and at
				// distance 0 adds the full 100.
				d /= (1 + softDist);
				_Sum += d;
			}
			catch (Exception) {}
			return true;
		}

		public override string EnglishString {
			get {
				if (_Operands.Count > 0){
					string istr = null;
					ICVLookup pLU = GetLookup ();
					istr = "the sum of a target numeric field within a given distance of " + pLU.LayerName + ", weighted by distance";
					if (_Operands.Count > 1){
						istr += Environment.NewLine + "\t where " + GetOperand (1).EnglishString;
					}
					return istr;
				}
				return base.EnglishString;
			}
		}
	}

	/// <summary>
	/// Averages the numeric SelectedField over rows within the search area; returns 0 when no row
	/// converted, and null for a null shape.
	/// </summary>
	public class CVOpProximityAvg : CVProximityAggregateFormula
	{
		double _Sum = 0;
		double _Count = 0;
		IGeometry _shape = null;
	
		public CVOpProximityAvg (ICVAnalysis analysis) : base (analysis, "ProximityAvg") {
			SetUnits ("meters", 1);
			_bTargetMustBeNumeric = true;
		}

		public override ICVFormula Clone() {
			return new CVOpProximityAvg(_Analysis);
		}
		
		public override object Execute() {
			IFeature pFeat = (IFeature) GetLocalVariable ("__currentrow", true);
			_shape = pFeat.ShapeCopy;
			if (_shape == null) {
				return null;
			}
			ICVLookup pLU = null;

			lock (_LocalVariables.SyncRoot) {
				_LocalVariables["[]lookup"] = true;
				pLU = (ICVLookup) ((CVFormula) _Operands[_iTargetField]).Execute(); 
				_LocalVariables.Remove ("[]lookup");
				_LocalVariables.Remove ("__currentrow");
			}

			if (TargetIsEmpty(pLU)) 
				return 0;

			_searchArea = null ;
			_Sum = 0;
			_Count = 0;
			SetSearchArea();
			Aggregate();
			_searchArea=null;
			if (_Count == 0)
				return 0;
			return _Sum / _Count;
		}

		public override bool ProcessRow (IRow row) {
			try {
				// The count rises only after a successful conversion, so skipped rows do not
				// dilute the mean.
				_Sum += Convert.ToDouble (row.get_Value (SelectedField));
				_Count++;
			}
			catch (Exception) {}
			return true;
		}

		public override string EnglishString {
			get {
				if (_Operands.Count > 0){
					string istr = null;
					ICVLookup pLU = GetLookup ();
					istr = "the average of a target numeric field within a given distance of " + pLU.LayerName;
					if (_Operands.Count > 1){
						istr += Environment.NewLine + "\t where " + GetOperand (1).EnglishString;
					}
					return istr;
				}
				return base.EnglishString;
			}
		}
	}

	/// <summary>
	/// Averages the distance-weighted values over the number of rows, not over the sum of weights.
	/// </summary>
	public class CVOpProximityWeightedAvg : CVProximityAggregateFormula
	{
		double _Sum = 0;
		double _Count = 0;
		IGeometry _shape = null;

		public CVOpProximityWeightedAvg (ICVAnalysis analysis) : base (analysis, "ProximityWeightedAvg") {
			SetUnits ("meters", 1);
			_bTargetMustBeNumeric = true;
		}

		public override ICVFormula Clone() {
			return new CVOpProximityWeightedAvg(_Analysis);
		}
		
		public override object Execute() {
			IFeature pFeat = (IFeature) GetLocalVariable ("__currentrow", true);
			_shape = pFeat.ShapeCopy;
			if (_shape == null) {
				return null;
			}
			ICVLookup pLU = null;
			lock (_LocalVariables.SyncRoot) {
				_LocalVariables["[]lookup"] = true;
				pLU = (ICVLookup) ((CVFormula) _Operands[_iTargetField]).Execute(); 
				_LocalVariables.Remove ("[]lookup");
				_LocalVariables.Remove ("__currentrow");
			}

			if (TargetIsEmpty(pLU)) 
				return 0;

			_searchArea = null ;
			_Sum = 0;
			_Count = 0;
			SetSearchArea();
			Aggregate();
			_searchArea = null;
			if (_Count == 0)
				return 0;
			return _Sum / _Count;
		}

		public override bool ProcessRow (IRow row) {
			IProximityOperator pProx = null;
			IFeature pFeat = null;
			double d = 0, softDist = 0;
			
			try {
				pFeat = (IFeature) row;
				pProx = (IProximityOperator) _shape;
				if (_bufferDist == 0) {
					softDist = 0;
				} else {
					softDist = pProx.ReturnDistance (pFeat.Shape);
				}
				d = Convert.ToDouble (row.get_Value (SelectedField));
				// Values 100 at distance 4 (giving 20) and 50 at distance 0 (giving 50) produce
				// (20 + 50) / 2 = 35.
				d /= (1 + softDist);
				_Sum += d;
				_Count++;
			}
			catch (Exception) {}
			return true;
		}

		public override string EnglishString {
			get {
				if (_Operands.Count > 0){
					string istr = null;
					ICVLookup pLU = GetLookup ();
					istr = "the average of a target numeric field within a given distance of " + pLU.LayerName + ", weighted by distance";
					if (_Operands.Count > 1){
						istr += Environment.NewLine + "\t where " + GetOperand (1).EnglishString;
					}
					return istr;
				}
				return base.EnglishString;
			}
		}
	}
}
