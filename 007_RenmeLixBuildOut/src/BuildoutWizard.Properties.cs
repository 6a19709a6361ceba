/*
 * Exposes the wizard's state as properties over the partial class's private fields, so its inputs
 * and choices can be set and read from outside the form. Most properties simply wrap a field. A
 * few do more: Document also derives the focus map, the two unit setters refuse null, and the
 * random-tries and minimum-lot flag properties also update form controls.
 */
using System;
using System.Windows.Forms;
using ESRI.ArcGIS.ArcMapUI;
using RenmeLix.Analysis;

namespace RenmeLix.BuildOut
{
    // The wizard's properties, read and set by CVLaunchBOWizardCmd around ShowDialog.
    public partial class BuildoutWizard
    {
        public IMxDocument Document
        {
            get { return _mxDoc; }
            // Setting the document also caches its focus map in _map, so the map follows the
            // document; assigning null clears both instead of dereferencing null.
            set { _mxDoc = value; _map = (value == null) ? null : value.FocusMap; }
        }

        public string ScenarioName
        {
            get { return _scenarioName; }
            set { _scenarioName = value; }
        }

        public ICVAnalysis Analysis
        {
            get { return _analysis; }
            set { _analysis = value; }
        }

        public bool HasNumericResults
        {
            get { return _hasNumericResults; }
            set { _hasNumericResults = value; }
        }

        public bool HasSpatialResults
        {
            get { return _hasSpatialResults; }
            set { _hasSpatialResults = value; }
        }

        public ecv_BuildOutExecution ExecutionLevel
        {
            get { return _executionLevel; }
            set { _executionLevel = value; }
        }

        /// <summary>
        /// The candidate collections have getters only, so a caller works with the existing
        /// collection and cannot swap in another one.
        /// </summary>
        public BuildOutLayerParameterCollection BuildingsLayerCandidates { get { return _buildingsLayerCandidates; } }

        public BuildingLayersCollection BuildingsLayers
        {
            get { return _buildingsLayers; }
            set { _buildingsLayers = value; }
        }

        public BuildOutLayerParameterCollection ConstraintLayerCandidates { get { return _constraintLayerCandidates; } }

        public ConstraintLayersCollection ConstraintLayers
        {
            get { return _constraintLayers; }
            set { _constraintLayers = value; }
        }

        public InputLayersCollection LandUseLayerCandidates { get { return _landUseLayerCandidates; } }

        public InputLayerParameter LandUseLayer
        {
            get { return _landUseLayer; }
            set { _landUseLayer = value; }
        }

        public LandUseRulesCollection LandUseRules
        {
            get { return _landUseRules; }
            set { _landUseRules = value; }
        }

        public BuildOutLayerParameterCollection RoadsLayerCandidates { get { return _roadsLayerCandidates; } }

        public ValueParameterCollection ValueSources
        {
            get { return _valueSources; }
            set { _valueSources = value; }
        }

        public ICVUnit OutputFloorAreaUnit
        {
            get { return _outputFAUnit; }
            // A null unit is ignored and the previous unit kept, so this setter can never make the
            // property null.
            set { if (value != null) _outputFAUnit = value; }
        }

        public int BuildingPlacerRandomTries
        {
            // The value is held by the track bar itself rather than by a field.
            get { return trkRandomTries.Value; }
            // Values are clamped to the track bar's range first, because TrackBar.Value throws
            // outside Minimum..Maximum; for example, with a range of 1 to 50, setting 80 stores
            // 50. The text box is then refreshed with the stored value.
            set { trkRandomTries.Value = Math.Max(trkRandomTries.Minimum, Math.Min(trkRandomTries.Maximum, value)); txtRandomTries.Text = trkRandomTries.Value.ToString(); }
        }

        public double MinLotSize
        {
            get { return _minLotSize; }
            set { _minLotSize = value; }
        }

        public ICVUnit MinLotSizeUnit
        {
            get { return _minLotUnit; }
            // Same null guard as OutputFloorAreaUnit: null keeps the current unit.
            set { if (value != null) _minLotUnit = value; }
        }

        public bool UseMinLotSize
        {
            get { return _useMinLotSize; }
            // Also ticks or clears the check box so the form shows the flag, while the getter
            // returns the field, not the check box.
            set { _useMinLotSize = value; chkUseMinLotSize.Checked = value; }
        }
    }
}
