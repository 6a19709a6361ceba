using System;
using System.Collections;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using Microsoft.Win32;

using ESRI.ArcGIS;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Display;
using ESRI.ArcGIS.DataSourcesGDB;
using ESRI.ArcGIS.Geoprocessing;
using ESRI.ArcGIS.Geoprocessor;
using ESRI.ArcGIS.AnalysisTools;

using RenmeLix.Utility;
namespace RenmeLix.Analysis
{
	/// <summary>
	/// Create a new instance of RenmeLix Analysis Components and load them.
	/// </summary>
    public class AnalysisComponentLoader : ICVAnalysisComponentLoader, IDisposable
    {
        /// <summary>
        /// Template components queue up in these lists through the Add methods and are only applied
        /// to an analysis when Load runs. Reset empties them, but a Load on its own does not.
        /// </summary>
        private ArrayList _lstCategories;
        private ArrayList _lstAssumptions;
        private ArrayList _lstDatasets;
        private ArrayList _lstIndicators;
        private ArrayList _lstCharts;
        private ArrayList _lstAlerts;
        private IBasicMap _SourceMap;
        /// <summary>
        /// Maps a template layer or template attribute object to the name it ended up with in the
        /// target analysis. An entry exists only when the name differed, or when the attribute was
        /// aligned to an existing field. It is exposed through RenamedComponents and cleared at the
        /// start of every Load.
        /// </summary>
        private Hashtable _Renamed = new Hashtable();
		/// <summary>
		/// Attributes created or aligned during the current Load. LinkFormulas links these together
		/// with the indicators, so the list is cleared at the start of each Load.
		/// </summary>
		private ArrayList _lstAddedAttributes;

        private bool _showProgress;
        /// <summary>
        /// Keyed by template layer name, each value an ArrayList of AttributeParameter.
        /// LoadDatasets looks up entries by the template layer's name, so attributes added for a
        /// layer that has no queued dataset are never applied.
        /// </summary>
        private Hashtable _htAttributes;
        private RenmeLix.ProgressMonitor.ProgressMonitorForm _progressForm;


        /// <summary>
        /// Progress reporting stays off until ShowProgress is set. The progress form is only
        /// fetched inside Load, so it must not be touched before then.
        /// </summary>
        public AnalysisComponentLoader()
        {
            //Instantiate the array lists.
            _lstAlerts = new ArrayList();
            _lstDatasets = new ArrayList();
            _lstAssumptions = new ArrayList();
            _lstCategories = new ArrayList();
            _lstCharts = new ArrayList();
            _lstIndicators = new ArrayList();
            _htAttributes = new Hashtable();
			_lstAddedAttributes = new ArrayList();
            _showProgress = false;
        }

        public void Dispose()
        {
            // Every step only clears and drops references, and any exception is swallowed, so
            // disposing twice is harmless. Any method called after Dispose will throw on the null
            // lists.
            try
            {
                if (_lstAlerts != null)
                {
                    _lstAlerts.Clear();
                    _lstAlerts = null;
                }
                if (_lstDatasets != null)
                {
                    _lstDatasets.Clear();
                    _lstDatasets = null;
                }
                if (_lstAssumptions != null)
                {
                    _lstAssumptions.Clear();
                    _lstAssumptions = null;
                }
                if (_lstCategories != null)
                {
                    _lstCategories.Clear();
                    _lstCategories = null;
                }
                if (_lstCharts != null)
                {
                    _lstCharts.Clear();
                    _lstCharts = null;
                }
                if (_lstIndicators != null)
                {
                    _lstIndicators.Clear();
                    _lstIndicators = null;
                }
                if (_lstAddedAttributes != null)
                {
                    _lstAddedAttributes.Clear();
                    _lstAddedAttributes = null;
                }
                if (_htAttributes != null)
                {
                    _htAttributes.Clear();
                    _htAttributes = null;
                }
                if (_SourceMap != null)
                {
                    _SourceMap = null;
                }
                if (_Renamed != null)
                {
                    _Renamed.Clear();
                    _Renamed = null;
                }
                _progressForm = null;
            }
            catch
            {
            }
        }


        /// <summary>
        /// Add an alert
        /// </summary>
        /// <param name="aAlert"></param>
        public void AddAlert(ICVAlert aAlert)
        {
            // Alerts are also scanned during LoadDatasets so their LinkElement can be redirected
            // from a template attribute to the attribute created in the target. Alerts therefore
            // need to be added before Load.
            _lstAlerts.Add(aAlert);
        }

        /// <summary>
        /// Add an assumption
        /// </summary>
        /// <param name="aAssumption"></param>
        public void AddAssumption(ICVAssumption aAssumption)
        {
            _lstAssumptions.Add(aAssumption);
        }

        /// <summary>
        /// Add an indicator
        /// </summary>
        /// <param name="aIndicator"></param>
        public void AddIndicator(ICVIndicator aIndicator)
        {
            _lstIndicators.Add(aIndicator);
        }

        /// <summary>
        /// Add an attribute to preexisting layer within the analysis.
        /// Note that this attribute will be applied to a layer in the template analysis with the
        /// same name.  The attribute will either have a name equal to the template one if the fieldname
        /// is not specified.  If the fieldname is specified, the attribute will be aligned to an 
        /// existing field with that fieldname, but the attribute will have the name of the template attribute.
        /// </summary>
        /// <param name="aAttribute">The template attribute to add</param>
        /// <param name="sAlignedFieldName">If specified, add the attribute to the layer aligned to this field</param>
        public void AddAttribute(ICVAttribute aAttribute, string sAlignedFieldName)
        {
            //Find the attribute array list for this layer
            ArrayList oAttributeArray = (ArrayList)_htAttributes[aAttribute.Layer.Name];

            // The first attribute for a layer creates that layer's list. Later ones append to it
            // in call order, and they are applied in that same order.
            if (oAttributeArray == null)
            {
                //Create a new array list for this layer.
                oAttributeArray = new ArrayList();

                // Add is used instead of the indexer. This is safe only because the null check
                // above ensures the key is absent.
                _htAttributes.Add(aAttribute.Layer.Name, oAttributeArray);
            }

            //Add this tuple to the array list
            oAttributeArray.Add(new AttributeParameter(aAttribute, sAlignedFieldName));
        }

        /// <summary>
        /// Add a category
        /// </summary>
        /// <param name="aCategory"></param>
        public void AddCategory(ICVCategory aCategory)
        {
            _lstCategories.Add(aCategory);
        }

        /// <summary>
        /// Add a chart
        /// </summary>
        /// <param name="aChart"></param>
        public void AddChart(ICVChart aChart)
        {
            _lstCharts.Add(aChart);
        }

        /// <summary>
        /// Add a dataset.  If bApplySymboloy is true, this dataset will
        /// attempt to use the renderer from the template map for the
        /// layer with the same name as this dataset.  If not, a new dataset
        /// of the designated geometry type will be added to the *new* analysis.
        /// </summary>
        /// <param name="aDataset">The dataset.  This can be an IDataset, an ICVLayer, or an integer</param>
        /// <param name="bApplySymboloy">True to apply the symbology, false if this dataset should be added to the new map</param>
        public void AddDataset(ICVLayer aCVLayer, object aDataset, bool bApplySymboloy)
        {
            // The Dataset type decides what happens. An ICVLayer is used as is, an IDataset is
            // added as a new layer, and anything else creates an empty layer with the template's
            // geometry type.
            _lstDatasets.Add(new DatasetParameter(aCVLayer, aDataset, bApplySymboloy));
        }

        /// <summary>
        /// Load all analysis components into a target analysis
        /// </summary>
        /// <exception cref="Exception">On error</exception>

        public void Load(ICVAnalysis aAnalysis)
        {
            // Renames are gathered per kind during loading. Formula repair waits until every
            // component exists, so that formulas in later-loaded indicators and attributes get
            // rewritten as well.
            ArrayList lstRenamedAssumptions = new ArrayList();
            ArrayList lstRenamedLayers = new ArrayList();
            ArrayList lstRenamedAttributes = new ArrayList();
            ArrayList lstRenamedIndicators = new ArrayList();
            bool oldCompSuspended = false;

            try
            {
                // Rename tracking applies per Load call. Entries left over from an earlier Load
                // would point at components that belong to another analysis.
                _Renamed.Clear();
				_lstAddedAttributes.Clear();

                // The progress form is shared, and it is only shown if it is not already visible.
                // Each phase below resets MaxStepValue and StepValue. When a phase has no items it
                // leaves the previous phase's values in place.
                if (_showProgress)
                {
                    _progressForm = RenmeLix.ProgressMonitor.ProgressMonitorForm.Instance;
                    if (!_progressForm.Visible)
                        _progressForm.Show(aAnalysis.Application.FormsManager.AppWindow);
                    if (_lstCategories.Count > 0)
                    {
                        _progressForm.MaxStepValue = _lstCategories.Count;
                        _progressForm.StepValue = 0;
                    }
                }

                //Load the components into thhis analysis
                LoadCategories(aAnalysis);

                if (_showProgress)
                {
                    if (_lstAssumptions.Count > 0)
                    {
                        _progressForm.MaxStepValue = _lstAssumptions.Count;
                        _progressForm.StepValue = 0;
                        _progressForm.Message = "Loading assumptions...";
                    }
                }

                // The order matters. Assumptions come before datasets, and layers and attributes
                // before indicators, so that GetValidName sees earlier components and the repair
                // pass sees every formula. Alerts come last, after LoadDatasets has relinked their
                // LinkElement.
                LoadAssumptions(aAnalysis, ref lstRenamedAssumptions);

                if (_showProgress)
                {
                    if (_lstDatasets.Count > 0)
                    {
                        _progressForm.MaxStepValue = _lstDatasets.Count;
                        _progressForm.StepValue = 0;
                        _progressForm.Message = "Loading layers and attributes...";
                    }
                }

                LoadDatasets(aAnalysis, ref lstRenamedLayers, ref lstRenamedAttributes);

                if (_showProgress)
                {
                    if (_lstIndicators.Count > 0)
                    {
                        _progressForm.MaxStepValue = _lstIndicators.Count;
                        _progressForm.StepValue = 0;
                        _progressForm.Message = "Loading indicators...";
                    }
                }

                LoadIndicators(aAnalysis, ref lstRenamedIndicators);

                if (_showProgress)
                {
                    if (_lstCharts.Count > 0)
                    {
                        _progressForm.MaxStepValue = _lstCharts.Count;
                        _progressForm.StepValue = 0;
                        _progressForm.Message = "Loading charts...";
                    }
                }

                LoadCharts(aAnalysis);

                if (_showProgress)
                {
                    if (_lstAlerts.Count > 0)
                    {
                        _progressForm.MaxStepValue = _lstAlerts.Count;
                        _progressForm.StepValue = 0;
                        _progressForm.Message = "Loading alerts...";
                    }
                }

                LoadAlerts(aAnalysis);

                // This is the total number of formula-repair passes. For example, 2 assumptions, 1
                // layer, 3 attributes and 0 indicators give 6 progress steps.
                int iTotalRenamed = lstRenamedAssumptions.Count + lstRenamedLayers.Count + lstRenamedAttributes.Count + lstRenamedIndicators.Count;
                if (_showProgress)
                {
                    if (iTotalRenamed > 0)
                    {
                        _progressForm.MaxStepValue = iTotalRenamed;
                        _progressForm.StepValue = 0;
                        _progressForm.Message = "Repairing formula references...";
                    }
                }

                // Computations are suspended so that each formula rewrite does not trigger a
                // recalculation. The earlier state is restored after the repair loops rather than
                // simply switched back on.
                oldCompSuspended = aAnalysis.ComputationsSuspended;
                aAnalysis.ComputationsSuspended = true;

                //Fix any formulas that reference components that have been renamed.
                foreach (RenamedComponent oRenamedAssumption in lstRenamedAssumptions)
                {
                    // Assumptions, attributes and indicators all go through the element repair.
                    // Only layers need the separate layer repair, which rewrites "layer" lookups.
                    RepairElementFormulaReferences(aAnalysis, (ICVElement)oRenamedAssumption.CVComponent, oRenamedAssumption.OldName);

                    if (_showProgress)
                        _progressForm.StepValue += 1;
                }

                foreach (RenamedComponent oRenamedLayer in lstRenamedLayers)
                {
                    RepairLayerFormulaReferences(aAnalysis, (ICVLayer)oRenamedLayer.CVComponent, oRenamedLayer.OldName);

                    if (_showProgress)
                        _progressForm.StepValue += 1;
                }

                foreach (RenamedComponent oRenamedAttribute in lstRenamedAttributes)
                {
                    RepairElementFormulaReferences(aAnalysis, (ICVAttribute)oRenamedAttribute.CVComponent, oRenamedAttribute.OldName);
                    if (_showProgress)
                        _progressForm.StepValue += 1;
                }

                foreach (RenamedComponent oRenamedIndicator in lstRenamedIndicators)
                {
                    RepairElementFormulaReferences(aAnalysis, (ICVIndicator)oRenamedIndicator.CVComponent, oRenamedIndicator.OldName);

                    if (_showProgress)
                        _progressForm.StepValue += 1;
                }

                // This restore runs only on success. If an exception is thrown above, the analysis
                // is left with computations suspended.
                aAnalysis.ComputationsSuspended = oldCompSuspended;

                // Linking happens after renamed references have been rewritten, so that formulas
                // link against the final component names.
                LinkFormulas();
            }
            catch (Exception ex)
            {
                // Every failure is wrapped, so callers see one exception type, with the
                // phase-specific message kept in InnerException.
                throw new Exception("Error loading components", ex);
            }
            finally
            {
            }
        }



        /// <summary>
        /// Reset the analysiscomponentloader to initial conditions (not including Map)
        /// </summary>
        public void Reset()
        {
            // _Renamed and _lstAddedAttributes are not cleared here. Load clears them itself.
            _lstAlerts.Clear();
            _lstAssumptions.Clear();
            _htAttributes.Clear();
            _lstCategories.Clear();
            _lstCharts.Clear();
            _lstDatasets.Clear();
            _lstIndicators.Clear();
            _SourceMap = null;
        }

        /// <summary>
        /// The source map for the components.
        /// </summary>
        public IBasicMap SourceMap
        {
            get { return _SourceMap; }
            set { _SourceMap = value; }
        }

        /// <summary>
        /// Keys are template ICVLayer or ICVAttribute objects, and values are the new names as
        /// strings. The dictionary is valid only after Load.
        /// </summary>
        public System.Collections.IDictionary RenamedComponents
        {
            get { return _Renamed; }
        }

        public bool ShowProgress
        {
            get
            {
                return _showProgress;
            }
            set
            {
                _showProgress = value;
            }
        }

        /// <summary>
        /// Load the categories
        /// </summary>
        /// <exception cref="Exception"></exception>

        private void LoadCategories(ICVAnalysis aAnalysis)
        {
            // This repeats the setup Load already did. It is harmless, because both set the same
            // values.
            if (_showProgress)
            {
                if (_lstCategories.Count > 0)
                {
                    _progressForm.MaxStepValue = _lstCategories.Count;
                    _progressForm.StepValue = 0;
                }
            }

            try
            {
                foreach (ICVCategory oCategory in _lstCategories)
                {
                    // Categories are merged by name, not renamed. A name that already exists is
                    // reused, so no rename record is produced.
                    if (!aAnalysis.Categories.Contains(oCategory.Name))
                    {
                        aAnalysis.Categories.NewCategory(oCategory.Name);
                    }
                    if (_showProgress)
                        _progressForm.StepValue += 1;
                }
            }
            catch (Exception ex)
            {
                throw new Exception("error loading categories", ex);
            }

            return;
        }

        /// <summary>
        /// Load the assumptions
        /// </summary>
        /// <param name="aAnalysis"></param>
        /// <returns></returns>
        /// <exception cref="Exception">On error</exception>

        private void LoadAssumptions(ICVAnalysis aAnalysis, ref ArrayList lstRenamed)
        {
            string sCategoryName = null;

            try
            {
                foreach (ICVAssumption oAssumption in _lstAssumptions)
                {
                    // On a clash the template assumption object itself is renamed and then added.
                    // The template instance is therefore changed and becomes the target's
                    // component.
                    if (aAnalysis.Assumptions.Contains(oAssumption.Name))
                    {
                        string oldName = oAssumption.Name;
                        oAssumption.Name = aAnalysis.Assumptions.GetValidName(oldName);
                        lstRenamed.Add(new RenamedComponent(oAssumption, oldName));
                    }
                    // The category is captured before Add and written back afterwards. This
                    // suggests that Add or setting Analysis can reset the category, so this
                    // bracketing needs to stay around those calls.
                    sCategoryName = oAssumption.Category;

                    aAnalysis.Assumptions.Add(oAssumption);
                    // A fresh ID is assigned so the added assumption does not share the template's
                    // identity with components already in the target analysis.
                    oAssumption.ID = System.Guid.NewGuid();
                    oAssumption.Analysis = aAnalysis;

                    oAssumption.Category = sCategoryName;

                    // Values are reset to defaults only after the assumption belongs to the target
                    // analysis.
                    oAssumption.SetValuesToDefault();

                    if (_showProgress)
                        _progressForm.StepValue += 1;
                }
            }
            catch (Exception ex)
            {
                throw new Exception("error loading assumptions", ex);
            }
            return;
        }

        /// <summary>
        /// Load the layers.  Each layer will attempt to take renderers
        /// from layers in our template workspace named the same as the layer.
        /// If these do not exist in the source workspace, we'll just draw it
        /// with randomly selected default renderers.
        /// </summary>
        /// <exception cref="Exception"></exception>

        private void LoadDatasets(ICVAnalysis aAnalysis, ref ArrayList lstRenamedLyrs, ref ArrayList lstRenamedAtts)
        {
            if (_showProgress)
            {
                if (_lstDatasets.Count > 0)
                {
                    _progressForm.MaxStepValue = _lstDatasets.Count;
                    _progressForm.StepValue = 0;
                }
            }

            #region Load Layers and Attributes
            ICVLayer oCVLayer = null;
            // The base map's spatial reference is copied from _SourceMap at most once, and only
            // when the data frame has none. If _SourceMap is null at that point, a
            // NullReferenceException is thrown.
            bool bFirst = false;
            // This counts the datasets since the last compact. It starts at 0 and is incremented
            // after the check, so the first compact happens on the 6th dataset and then every 6th
            // after that.
            int iPurgeTally = 0;

            try
            {
                foreach (DatasetParameter oParameter in _lstDatasets)
                {
                    if (oParameter.Dataset is ICVLayer)
                    {
                        oCVLayer = (ICVLayer)oParameter.Dataset;
                    }
                    else if (oParameter.Dataset is IDataset)
                    {
                        // The layer is created under the template's name. The layer collection may
                        // adjust the name, and the case-insensitive comparison below detects that.
                        oCVLayer = aAnalysis.Layers.AddLayer(oParameter.TemplateCVLayer.Name, (IDataset)oParameter.Dataset);
                        oCVLayer.Description = oParameter.TemplateCVLayer.Description;


                    }
                    else
                    {
                        if (!bFirst)
                        {
                            if (ArcHelper.IsDataFrameSpatRefSet(aAnalysis.Scenarios.BaseScenario.Map) == false)
                            {
                                aAnalysis.Scenarios.BaseScenario.Map.SpatialReference = _SourceMap.SpatialReference;

                                bFirst = true;
                            }
                        }

                        oCVLayer = aAnalysis.Layers.NewLayer(oParameter.TemplateCVLayer.Name, oParameter.TemplateCVLayer.GeometryType, true);
                        oCVLayer.Description = oParameter.TemplateCVLayer.Description;
                    }

                    // The comparison ignores case, so a change that only affects case is not
                    // treated as a rename and no formula repair happens for it.
                    if (oCVLayer.Name.ToLower() != oParameter.TemplateCVLayer.Name.ToLower())
                    {
                        //Save a reference to this layer.  Any formulas that use this layer need to be fixed.
                        lstRenamedLyrs.Add(new RenamedComponent(oCVLayer, oParameter.TemplateCVLayer.Name));

                        //Save a reference from the old layer to the new layer for fixing feature classes
                        //in formulas later (when we have loaded indicator formulas)
                        _Renamed[oParameter.TemplateCVLayer] = oCVLayer.Name;
                    }

                    // See if we want this layer to be dynamic
                    if (oParameter.TemplateCVLayer.IsDynamic && !oCVLayer.IsDynamic)
                        aAnalysis.MakeLayerDynamic(oCVLayer, true);

                    // See if we should retrieve the renderer information from our source map. 
                    if (oParameter.ApplySymbology)
                    {
                        // Copy over the renderer
                        object oArcLayer = oCVLayer.GetArcLayer();
                        if (oArcLayer != null)
                        {
                            // Symbology is copied only for feature and raster layers. Other layer
                            // types keep their default rendering.
                            if (oArcLayer is IGeoFeatureLayer)
                            {
                                try
                                {
                                    // Get a well-named layer from our templated workspace
                                    IGeoFeatureLayer oNewLayer = (IGeoFeatureLayer)oArcLayer;
                                    IGeoFeatureLayer oTemplateLayer = (IGeoFeatureLayer)GetTemplateLayer(oParameter.TemplateCVLayer.Name);
                                    if (oTemplateLayer != null)
                                    {
                                        // The renderer is deep-copied through IObjectCopy, so that
                                        // the template map and the new layer never share the same
                                        // renderer instance.
                                        IObjectCopy oCopy = new ObjectCopyClass();
                                        oNewLayer.Renderer = (IFeatureRenderer)oCopy.Copy(oTemplateLayer.Renderer);
                                        // The property page class ID travels with the renderer so
                                        // the renderer opens in the matching symbology editor.
                                        oNewLayer.RendererPropertyPageClassID = oTemplateLayer.RendererPropertyPageClassID;
                                    }
                                }
                                catch (Exception)
                                {
                                }
                            }
                            else if (oArcLayer is IRasterLayer)
                            {
                                try
                                {
                                    // Get a well-named layer from our templated workspace
                                    IRasterLayer oNewLayer = (IRasterLayer)oArcLayer;
                                    IRasterLayer oTemplateLayer = (IRasterLayer)GetTemplateLayer(oParameter.TemplateCVLayer.Name);
                                    if (oTemplateLayer != null)
                                    {
                                        IObjectCopy oCopy = new ObjectCopyClass();
                                        oNewLayer.Renderer = (IRasterRenderer)oCopy.Copy(oTemplateLayer.Renderer);
                                    }
                                }
                                catch (Exception)
                                {
                                }
                            }
                        }
                    }

                    //Add attributes.  Note that these will appear under _htAttributes with the same name
                    //as the layer, therefore will be nested under the layer in this workspace.

                    //Get the layer name in the _htAttributes hashtable, if it exists.
                    ArrayList lstAttributeParameters = (ArrayList)_htAttributes[oParameter.TemplateCVLayer.Name];

                    if (lstAttributeParameters != null)
                    {
                        ICVAttribute oTargetAttribute = null;

                        foreach (AttributeParameter oAttributeParameter in lstAttributeParameters)
                        {
                            // A null AlignedFieldName does not match here. It goes to the aligned
                            // branch, where the lookup by a null field name will probably fail.
                            if (oAttributeParameter.AlignedFieldName == "")
                            {
                                // A new field is created with the template's name, type and
                                // length. The attribute collection can return a different name
                                // when there is a clash.
                                oTargetAttribute = oCVLayer.Attributes.NewAttribute(oAttributeParameter.CVAttribute.Name, oAttributeParameter.CVAttribute.DataType, null, oAttributeParameter.CVAttribute.FieldProps.Length);

                                if (oTargetAttribute != null)
                                {
                                    if (oTargetAttribute.Name.ToLower() != oAttributeParameter.CVAttribute.Name.ToLower())
                                    {
                                        //Save a reference to this attribute.  Any formulas that use this attribute need to be fixed.
                                        lstRenamedAtts.Add(new RenamedComponent(oTargetAttribute, oAttributeParameter.CVAttribute.Name));

                                        //Save a reference from the old attribute to the new attribute for fixing feature classes
                                        //in formulas later (when we have loaded indicator formulas)
                                        _Renamed[oAttributeParameter.CVAttribute] = oTargetAttribute.Name;
                                    }
									//Save a reference to this added attribute, needed in order to push its formula later.
									_lstAddedAttributes.Add(oTargetAttribute);

                                }
                            }
                            else
                            {
                                // Lookup is by field name first. If that finds nothing, it tries
                                // the attribute indexer with the same string, which may match by
                                // attribute name.
                                oTargetAttribute = oCVLayer.Attributes.GetByFieldName(oAttributeParameter.AlignedFieldName);
                                if (oTargetAttribute == null)
                                    oTargetAttribute = oCVLayer.Attributes[oAttributeParameter.AlignedFieldName];

                                if (oTargetAttribute != null)
                                {

                                //Save a reference to this attribute.  Any formulas that use this attribute need to be fixed.
                                lstRenamedAtts.Add(new RenamedComponent(oTargetAttribute, oAttributeParameter.CVAttribute.Name));

                                //Save a reference from the old attribute to the new attribute for fixing feature classes
                                //in formulas later (when we have loaded indicator formulas)
                                _Renamed[oAttributeParameter.CVAttribute] = oTargetAttribute.Name;

								//Save a reference to this added attribute, needed in order to push its formula later.
								_lstAddedAttributes.Add(oTargetAttribute);
                                }

                            }

                            if (oTargetAttribute != null)
                            {
                                // An empty or whitespace-only template formula leaves any existing
                                // formula on an aligned field unchanged. FormulaString must not be
                                // null, because Trim is called on it.
                                if (oAttributeParameter.CVAttribute.FormulaString.Trim() != "")
                                {
                                    oTargetAttribute.SetFormulaString(oAttributeParameter.CVAttribute.FormulaString);
                                }
                                oTargetAttribute.Units = oAttributeParameter.CVAttribute.Units;
                                oTargetAttribute.Decimals = oAttributeParameter.CVAttribute.Decimals;
                                oTargetAttribute.Category = oAttributeParameter.CVAttribute.Category;
                                oTargetAttribute.IsBoolean = oAttributeParameter.CVAttribute.IsBoolean;
                                oTargetAttribute.Description = oAttributeParameter.CVAttribute.Description;

                                // Listeners are notified once all properties have been copied, not
                                // once per property.
                                aAnalysis.RaiseComponentChanged(new ComponentEventArgs(oTargetAttribute));

                                foreach (ICVAlert oAlert in _lstAlerts)
                                {
                                    // Alerts that refer to the template attribute are pointed at
                                    // the target attribute before LoadAlerts adds them. This is
                                    // why alerts must be queued before Load.
                                    if (oAlert.LinkElement == oAttributeParameter.CVAttribute)
                                        oAlert.LinkElement = oTargetAttribute;
                                }
                            }
                        }
                    }

                    if (_showProgress)
                        _progressForm.StepValue += 1;

                    //Compact the workspace only every 6th time rather than every time;
                    //this turned out to be a major hotspot in the overall performance of the final process
                    if (iPurgeTally >= 5)
                    {
                        AnalysisWorkspace oWorkspace2 = new AnalysisWorkspace(aAnalysis);
                        oWorkspace2.Compact();
                        oWorkspace2.Dispose();
                        Application.DoEvents();
                        iPurgeTally = 0;
                    }
                    // Forced collection and finalization release COM objects created in this
                    // iteration before the next dataset is opened.
                    System.GC.Collect();
                    System.GC.WaitForPendingFinalizers();
                    iPurgeTally++;
                }

                //Need to do this one last time in order to be sure
                //and cleanup the last few WorkspaceFactories in the loop
                AnalysisWorkspace oWorkspace3 = new AnalysisWorkspace(aAnalysis);
                oWorkspace3.Compact();
                oWorkspace3.Dispose();
                return;
            }
            catch (Exception ex)
            {
                throw new Exception("error loading datasets", ex);
            }
            finally
            {
                // This runs on failure as well, so the workspace is still compacted and COM
                // references are released after a partial load.
                AnalysisWorkspace oWorkspace2 = new AnalysisWorkspace(aAnalysis);
                oWorkspace2.Compact();
                oWorkspace2.Dispose();
                System.GC.Collect();
                System.GC.WaitForPendingFinalizers();
            }
            #endregion
        }

        /// <summary>
        /// Load the indicators.
        /// </summary>
        /// <exception cref="Exception">On error</exception>

        private void LoadIndicators(ICVAnalysis aAnalysis, ref ArrayList lstRenamed)
        {
            if (_showProgress)
            {
                if (_lstIndicators.Count > 0)
                {
                    _progressForm.MaxStepValue = _lstIndicators.Count;
                    _progressForm.StepValue = 0;
                }
            }

            try
            {
                string sCategory = null;

                foreach (ICVIndicator oIndicator in _lstIndicators)
                {
                    if (aAnalysis.Indicators.Contains(oIndicator.Name))
                    {
                        string oldName = oIndicator.Name;
                        // Indicators follow the same clash handling as assumptions. The template
                        // object is renamed and then becomes the target's indicator.
                        oIndicator.Name = aAnalysis.Indicators.GetValidName(oldName);
                        lstRenamed.Add(new RenamedComponent(oIndicator, oldName));
                    }
                    sCategory = oIndicator.Category;
                    aAnalysis.Indicators.Add(oIndicator);
                    oIndicator.ID = System.Guid.NewGuid();
                    oIndicator.Analysis = aAnalysis;

                    oIndicator.Category = sCategory;

                    // Values start at 0 until the indicator's formula has been linked and
                    // computed.
                    CVValues.SetValues(oIndicator, new CVValue(0d));

                    if (_showProgress)
                        _progressForm.StepValue += 1;
                } //foreach
            }
            catch (Exception ex)
            {
                throw new Exception("error loading indicators", ex);
            }
            return;
        }

        /// <summary>
        /// Load the charts
        /// </summary>
        /// <exception cref="Exception"></exception>
        private void LoadCharts(ICVAnalysis aAnalysis)
        {
            if (_showProgress)
            {
                if (_lstCharts.Count > 0)
                {
                    _progressForm.MaxStepValue = _lstCharts.Count;
                    _progressForm.StepValue = 0;
                }
            }

            try
            {
                foreach (ICVChart oTemplateChart in _lstCharts)
                {
                    //Delete the existing chart
                    if (aAnalysis.Charts.Contains(oTemplateChart.Name))
                        aAnalysis.Charts.Remove(oTemplateChart.Name);

                    // The target gets a clone bound to aAnalysis, and the template chart itself is
                    // not added.
                    ICVChart oNewChart = oTemplateChart.Clone(aAnalysis, false);
                    aAnalysis.Charts.Add(oNewChart);

                    if (_showProgress)
                        _progressForm.StepValue += 1;
                }
            }
            catch (Exception ex)
            {
                throw new Exception("error loading charts", ex);
            }

            return;
        }

        /// <summary>
        /// Load the alerts
        /// </summary>
        /// <exception cref="Exception"></exception>
        private void LoadAlerts(ICVAnalysis aAnalysis)
        {
            if (_showProgress)
            {
                if (_lstAlerts.Count > 0)
                {
                    _progressForm.MaxStepValue = _lstAlerts.Count;
                    _progressForm.StepValue = 0;
                }
            }

            try
            {
                foreach (ICVAlert oAlert in _lstAlerts)
                {
                    if (aAnalysis.Alerts.Contains(oAlert.Name))
                    {
                        string oldName = oAlert.Name;
                        // Alert renames are not recorded, because formulas do not refer to alerts.
                        oAlert.Name = aAnalysis.Alerts.GetValidName(oldName);
                    }
                    aAnalysis.Alerts.Add(oAlert);
                    oAlert.ID = System.Guid.NewGuid();
                    oAlert.Analysis = aAnalysis;

                    if (_showProgress)
                        _progressForm.StepValue += 1;
                }
            }
            catch (Exception ex)
            {
                throw new Exception("error loading alerts", ex);
            }
            return;
        }

        /// <summary>
        /// Test all indicators in the analysis for references to a specific renamed layer, fix the formula
        /// if found.
        /// </summary>
        /// <param name="aAnalysis"></param>
        /// <param name="Layer">The layer that was renamed</param>
        /// <param name="OldName">The name of the layer before it was renamed</param>
        private void RepairLayerFormulaReferences(ICVAnalysis aAnalysis, ICVLayer Layer, string OldName)
        {
            string sNewName = Layer.Name;
            ICVFormula oFormula = null;

            foreach (ICVIndicator oIndicator in aAnalysis.Indicators)
            {
                // This is a quick case-insensitive substring filter that avoids parsing every
                // formula. It can match unrelated text. RenameLookup then decides whether a real
                // reference exists.
                if (oIndicator.FormulaString.ToLower().IndexOf(OldName.ToLower()) >= 0)
                {
                    oFormula = oIndicator.Formula;
                    if (oFormula != null && !oFormula.IsEmpty)
                    {
                        //Try to rename this layer.  Note that returned FormattedString from an LLDB formula
                        //will change even if this rename fails, due to renaming how we find attributes
                        if (CVFormulaInfo.RenameLookup(oFormula, "layer", OldName, sNewName, sNewName, ""))
                        {
                            // A linked formula, or one that does not react to formula changes, is
                            // saved with false. Otherwise true is passed, so the change is
                            // processed as a formula change.
                            if (oIndicator.IsLinked == true || (oIndicator.FormulaConditions & ecv_FormulaExecutionCondition.FormulaChanged) != ecv_FormulaExecutionCondition.FormulaChanged)
                                //We know also that we should only save out this formula if this indicator isn't already linked, or
                                //doesn't watch for formula changes.
                                oIndicator.SetFormulaString(oFormula.FormattedString, false);
                            else
                                oIndicator.SetFormulaString(oFormula.FormattedString, true);
                        }
                    }
                }
            }

            foreach (ICVAttribute oAttribute in aAnalysis.Attributes)
            {
                if (oAttribute.FormulaString.ToLower().IndexOf(OldName.ToLower()) >= 0)
                {
                    oFormula = oAttribute.Formula;
                    if (oFormula != null && !oFormula.IsEmpty)
                    {
                        //Try to rename this layer.
                        if (CVFormulaInfo.RenameLookup(oFormula, "layer", OldName, sNewName, sNewName, oAttribute.Layer.Name))
                        {
                            // Linked attributes, or attributes that do not watch formula changes,
                            // go through SetFormulaString. The others only have the FormulaString
                            // property assigned.
                            if (oAttribute.IsLinked == true || (oAttribute.FormulaConditions & ecv_FormulaExecutionCondition.FormulaChanged) != ecv_FormulaExecutionCondition.FormulaChanged)
                                oAttribute.SetFormulaString(oFormula.FormattedString);

                            else
                                oAttribute.FormulaString = oFormula.FormattedString;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Test all indicators and attributes in the analysis for references to a  renamed element (assumption/indicator/attribute), 
        /// and fix any formula that references them if found.
        /// </summary>
        private void RepairElementFormulaReferences(ICVAnalysis aAnalysis, ICVElement Element, string OldName)
        {
            string sNewName = Element.Name;

            // The component type name in lower case, such as "attribute", is the lookup kind
            // RenameLookup expects. For attributes, sLayerName narrows the lookup to the renamed
            // attribute's own layer.
            string sComponentType = Element.ComponentType.ToString().ToLower();
            ICVFormula oFormula = null;
            string sLayerName = "";
            if (Element.ComponentType == ecv_ComponentType.Attribute)
                sLayerName = ((ICVAttribute)Element).Layer.Name;

            foreach (ICVIndicator oIndicator in aAnalysis.Indicators)
            {
                if (oIndicator.FormulaString.ToLower().IndexOf(OldName.ToLower()) >= 0)
                {
                    oFormula = oIndicator.Formula;
                    if (oFormula != null && !oFormula.IsEmpty)
                    {
                        //Try to rename this indicator.  Note that returned FormattedString from an LLDB formula
                        //will change even if this rename fails, due to renaming how we find attributes
                        if (CVFormulaInfo.RenameLookup(oFormula, sComponentType, OldName, sLayerName, sNewName, ""))
                        {
                            if (oIndicator.IsLinked == true || (oIndicator.FormulaConditions & ecv_FormulaExecutionCondition.FormulaChanged) != ecv_FormulaExecutionCondition.FormulaChanged)
                                //We know also that we should only save out this formula if this indicator isn't already linked, or
                                //doesn't watch for formula changes.
                                oIndicator.SetFormulaString(oFormula.FormattedString, false);
                            else
                                oIndicator.SetFormulaString(oFormula.FormattedString, true);
                        }
                    }
                }
            }

            foreach (ICVAttribute oAttribute in aAnalysis.Attributes)
            {
                if (oAttribute.FormulaString.ToLower().IndexOf(OldName.ToLower()) >= 0)
                {
                    oFormula = oAttribute.Formula;
                    if (oFormula != null && !oFormula.IsEmpty)
                    {
                        //Try to rename this attribute
                        if (CVFormulaInfo.RenameLookup(oFormula, sComponentType, OldName, sLayerName, sNewName, oAttribute.Layer.Name))
                        {
                            if (oAttribute.IsLinked == true || (oAttribute.FormulaConditions & ecv_FormulaExecutionCondition.FormulaChanged) != ecv_FormulaExecutionCondition.FormulaChanged)
                                oAttribute.SetFormulaString(oFormula.FormattedString);

                            else
                                oAttribute.FormulaString = oFormula.FormattedString;
                        }
                    }
                }
            }
        }


        /// <summary>
        /// Get a named layer from our template workspace
        /// </summary>
        /// <param name="sLayerName">The name of the layer to get from the template workspace</param>
        /// <returns></returns>
        /// <exception cref="ArcException">On error</exception>

        private ILayer GetTemplateLayer(string sLayerName)
        {

            // Returns null when there is no source map or no layer matches. Layer names are
            // compared case-insensitively and the first match wins.
            try
            {
                //Check in our table of features
                if (_SourceMap == null)
                    return null;

                IEnumLayer oEnumLayer = null;
                try
                {
                    UIDClass oUID = new UIDClass();
                    // This UID filters the recursive layer enumeration down to one interface type,
                    // so group layers are searched into but not returned themselves.
                    oUID.Value = "{6CA416B1-E160-11D2-9F4E-00C04F6BC78E}";
                    oEnumLayer = _SourceMap.get_Layers(oUID, true);
                }
                catch (System.Runtime.InteropServices.COMException)
                {
                    // Can happen if there are no layers so a null value for the IEnumLayer is returned, but there isn't a null out value for enum layer
                }

                ILayer oLayer = null;
                if (oEnumLayer != null)
                {
                    oEnumLayer.Reset();
                    oLayer = oEnumLayer.Next();

                    //Find a layer in the source map that has this name
                    while (oLayer != null)
                    {
                        if (oLayer.Name.ToLower().Equals(sLayerName.ToLower()))
                            break;
                        oLayer = oEnumLayer.Next();
                    }
                }

                return oLayer;
            }
            catch (Exception ex)
            {
                throw new ArcException("Error Getting ILayer", ex, ecv_ErrorLevel.Critical);
            }
        }

        /// <summary>
        /// Link our formulas now that we have everything loaded
        /// </summary>
        private void LinkFormulas()
        {
			// For example, 4 indicators and 3 added attributes give 7 progress steps.
			int iTotalAttribs = _lstIndicators.Count + _lstAddedAttributes.Count;

            if (_showProgress)
            {
                // This bumps the overall progress once for the whole load.
                _progressForm.OverallValue += 1;
                _progressForm.BringToFront();
                if (iTotalAttribs > 0)
                {
                    _progressForm.MaxStepValue = iTotalAttribs;
                    _progressForm.StepValue = 0;
                    _progressForm.Message = "Linking formulas...";
                }
            }

            // All queued indicators are linked, including ones renamed on a clash. At this point
            // the indicator list holds the objects now in the target analysis.
            foreach (ICVIndicator oIndicator in _lstIndicators)
            {
                oIndicator.LinkFormula();

                if (_showProgress)
                    _progressForm.StepValue += 1;
            }
			foreach (ICVAttribute oAttribute in _lstAddedAttributes)
			{
				oAttribute.LinkFormula();

				if (_showProgress)
					_progressForm.StepValue += 1;
			}
        }


        /// <summary>
        /// A private class to hold information about a dataset we'd like to load
        /// because we haven't loaded the analysis yet.
        /// </summary>
        private class DatasetParameter
        {
            /// <summary>
            /// This is the template-side layer. Its name, description, geometry type, dynamic flag
            /// and symbology source all drive how the target layer is built.
            /// </summary>
            public ICVLayer TemplateCVLayer;
            public object Dataset;
            public bool ApplySymbology;

            public DatasetParameter(ICVLayer aCVLayer, object aDataset, bool bApplySymboloy)
            {
                TemplateCVLayer = aCVLayer;
                Dataset = aDataset;
                ApplySymbology = bApplySymboloy;
            }
        }

        /// <summary>
        /// A private class to hold information about an attribute we'd like to load
        /// because we haven't loaded the analysis layers yet.
        /// </summary>
        private class AttributeParameter
        {
            /// <summary>
            /// An empty AlignedFieldName means a new attribute is created. Any other value names an
            /// existing field to align to.
            /// </summary>
            public ICVAttribute CVAttribute;
            public string AlignedFieldName;

            public AttributeParameter(ICVAttribute aCVAttribute, string sAlignedFieldName)
            {
                this.CVAttribute = aCVAttribute;
                this.AlignedFieldName = sAlignedFieldName;
            }
        }

        /// <summary>
        /// A private class to hold information about a component that was renamed
        /// when added from a template, so that we can go back and repair formulas that
        /// may have referenced the old name
        /// </summary>
        private class RenamedComponent
        {
            /// <summary>
            /// CVComponent is the target-side component under its new name, and OldName is the name
            /// that formulas may still contain.
            /// </summary>
            public ICVAnalysisComponent CVComponent;
            public string OldName;

            public RenamedComponent(ICVAnalysisComponent aCVComponent, string sOldName)
            {
                this.CVComponent = aCVComponent;
                this.OldName = sOldName;
            }
        }


    }
}
