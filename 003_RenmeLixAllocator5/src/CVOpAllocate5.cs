/*
 * Implements the Allocate5 formula operator. It verifies its operands and turns their values into
 * an Allocator5Settings object. It then builds in-memory maps of land uses, attribute names and
 * growth targets, loads capacity, desirability and subregion values into allocation items, hands
 * out growth cycle by cycle, and writes totals back to the allocation layer. Allocation runs in
 * one of three ways: greedily in desirability order, greedily with competing candidate land uses,
 * or as a probability sweep over virtual parcels. Column indexes from InitIndices feed the
 * dictionary builders, so InitIndices runs first; allocationItemsToRemove is filled while loading
 * items and is read and cleared by CalcTotalGrowth.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data.OleDb;
using RenmeLix.Analysis;
using RenmeLix.Utility;

using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Geodatabase;


namespace RenmeLix.Allocator5
{
	/// <summary>
	/// This formula allocates a land use to a specified layer based on capacity and desirability attributes.
	/// Growth can be allocated to candidate parcels using a specified formula.
	/// Additionally, growth can be aggregated into large virtual parcels by target type.
	/// </summary>
	public class CVOpAllocate5 : CVOpAllocate5Base
	{
		/// <summary>
		/// Operand positions inside the formula's argument list. Capacity, desirability and growth
		/// sit at positions 3, 4 and 5 and are reached by literal index in Verify; the layer and
		/// randomness positions come from LayerField and RandomnessField.
		/// </summary>
		public const int SubregionField = 1;
		public const int LandUseField = 2;
		public const int CyclesField = 7;
		public const int UpdateMethodField = 8;
		public const int RunIncrementField = 9;
	    
		private const int ArgCount = -10;	// 10 and above
	    
		#region Private vars

	 	private int allocationLayerLuIndex = -1;
		private int allocationLayerDesIndex = -1;
		private int allocationLayerCapIndex = -1;
		private int allocationLayerSubregionIndex = -1;
		
		/// <summary>
		/// Column indexes into the land use table, each -1 until InitIndices(settings,
		/// tableCollection) finds the named column. CreateLandUseInfoDictionary reads every row
		/// through them, so an absent column leaves -1 and shows up only when rows are read.
		/// </summary>
		private int luTableLandUseIndex = -1;
		private int	luTableIncludeIndex = -1;
		private int luTableShortCodeIndex = -1;
		private int luTableLuIndex = -1;
		
		/// <summary>
		/// Capacity table columns, set by the table-based InitIndices and read by
		/// CreateCapacityDictionary to map a land use to its capacity attribute name.
		/// </summary>
		private int capacityTableLuIndex = -1;
		private int capacityTableCapIndex = -1;
		
		/// <summary>
		/// Desirability table columns, read by CreateDesirabilityDictionary in the same way as the
		/// capacity pair.
		/// </summary>
		private int desTableLuIndex = -1;
		private int desTableDesIndex = -1;
		
		/// <summary>
		/// Growth table columns. The subregion and growth indexes are also overwritten by the
		/// settings-based InitIndices and by CreateGrowthDictionary, which look them up again in
		/// the growth layer chosen for the run.
		/// </summary>
		private int growthTableGrowthIndex = -1;
		private int growthTableLuIndex = -1;
		private int growthTableSubregionIndex = -1;
		private int growthTableTargetTypeIndex = -1;
		private int growthTableCommercialIndex = -1;
		private int growthTableResidentialIndex = -1;
		
		/// <summary>
		/// Aggregation table columns that map a land use to its target type. SetProperties,
		/// GetGrowthItem and AllocateGrowthToVirtualParcels scan that table through them when
		/// settings.UseTables is set.
		/// </summary>
		private int aggregationTableTargetTypeIndex = -1;
		private int aggregationTableLuIndex = -1;
		
		/// <summary>
		/// Layer-wide capacity and desirability field names, used when allocation is not land-use
		/// specific. SetProperties_CapDesFieldsNames, SetCapAndDesFieldNames and
		/// SetProperties_Values write them; the non-specific branch of SetProperties reads them to
		/// find the feature columns.
		/// </summary>
		private string _allocationLayerCapacityFieldName;
		private string _allocationLayerDesirabilityFieldName;
		private string _allocationLayerLuFieldName;
		/// <summary>
		/// Parent items whose rows must be zeroed, keyed by feature id. SetProperties and the
		/// land-use assignment methods fill it and CalcTotalGrowth reads it. CalcTotalGrowth and
		/// CalcRemainingCapacity then clear it and set it to null, so it has to be rebuilt before
		/// each write-back.
		/// </summary>
		private Dictionary <int, AllocationItem> allocationItemsToRemove;
		/// <summary>
		/// Child items keyed by their UID string. They are queued while the allocation collection
		/// is enumerated and removed from it only after the loop ends.
		/// </summary>
		private Dictionary<string, AllocationItem> allocationItemsToRemoveByString;
		
		/// <summary>
		/// Per-call record of growth keys whose per-cycle share is already set. Each allocation
		/// method creates it fresh and clears it in its finally block, so ModifyGrowthAmount splits
		/// a target once per cycle rather than once per item.
		/// </summary>
		private GrowthItemDictionary cycleGrowthCollection;
		/// <summary>
		/// Land use name to capacity attribute name, built from the capacity table. The
		/// empty-string key stands for all land uses when allocation is not land-use specific.
		/// </summary>
		private Dictionary<string, string> capacityDictionary;
		/// <summary>
		/// Land use name to desirability attribute name, filled the same way from the desirability
		/// table.
		/// </summary>
		private Dictionary<string, string> desirabilityDictionary;
		/// <summary>
		/// Feature ids of parents that received a land use during the current competing allocation
		/// pass. AllocateGrowthToCompetingLandUses uses the list to skip the other candidate
		/// children of those parcels.
		/// </summary>
		private List<int> assignedParents;
		
		#endregion
		
		#region Constructor Methods
		
		public CVOpAllocate5(ICVAnalysis analysis) : base(analysis, "Allocate5", ArgCount) { }
					
		#endregion

		#region Initialization Methods
		
		/// <summary>
		/// Copy a new instance of this operator.
		/// </summary>
		/// <returns></returns>
		public override ICVFormula Clone() 
		{
			// Builds a new operator bound to the same analysis. Every private index starts again
			// at -1 and every dictionary at null, so the copy must go through the initialization
			// hooks before it allocates anything.
			return new CVOpAllocate5(base.Analysis);
		}
	
		/// <summary>
		/// Verify the parameters.
		/// </summary>
		public override void Verify() 
		{
			// Runs the full check with no error collector.
			Verify(null);
		}
		
		/// <summary>
		/// Verify the parameters.
		/// </summary>
		public override void Verify(ICVFormulaErrorCollector ErrList) 
		{
			// Checks run in operand order and each failure goes through MyThrow with ErrList. If
			// execution continues past a failed layer check, layerName stays empty, so a subregion
			// lookup then also fails the same-layer comparison below.
			ICVFormula param;
			ICVLookup firstLk;
			string layerName = "";
			base.Verify(ErrList);
			
			// verify allocation layer
			firstLk = GetLookup(LayerField);
			if (!firstLk.LayerSpecified || firstLk.Type != ecv_LookupType.Layer)
			{
				MyThrow(new CVFormulaLookupTargetException(GetOperand(LayerField).Position, "layer"), ErrList);
			}
			else
			{
				// Lower-cased so that the comparison with the subregion lookup's layer ignores
				// case.
				layerName = firstLk.LayerName.ToLower();
			}

			// verify subregion is a lookup - if not this will get double-thrown when we verify the return type later
			param = GetOperand(SubregionField);
			// Only a lookup operand is checked here and any other value passes.
			// AssignSettingsFromFormula reads a non-lookup subregion result as meaning that no
			// subregions are used.
			if (param is CVOpLookup)
			{
				firstLk = GetLookup(SubregionField);
				if (firstLk.Type != ecv_LookupType.Attribute)
				{
					MyThrow(new CVFormulaLookupTargetException(GetOperand(SubregionField).Position, "attribute"), ErrList);
				}
				else
				{
					if (firstLk.LayerName.ToLower() != layerName)
					{
						MyThrow(
							new CVFormulaVerifyException(
							GetOperand(SubregionField).Position,
							"Subregion",
							"Subregion attribute must be in the same layer as the allocation layer"),
							ErrList);
					}
				}
			}
			
			// landUse field = index 2
			param = GetOperand(LandUseField);
			bool isLandUseAssigned = false;
			// If operand 2 is not the land use parameter, the two values below stay at zero and
			// false. The per-land-use capacity and desirability rules are then skipped, and growth
			// must have between 0 and 2 arguments.
			CVOpAllocate5LandUseParameter lParam = param as CVOpAllocate5LandUseParameter;
			int includedLandUseCount = 0;

			if (lParam == null)
			{
				MyThrow(new CVFormulaLookupTargetException(3, "Allocate5LandUse"), ErrList);
			}
			else
			{
				includedLandUseCount = lParam.IncludedLandUseCount;
				isLandUseAssigned = lParam.IsLandUseAssigned;
			}

			// capacity field - index 3
			ICVFormula capacityParam = GetOperand(3);
			// Operand counts are read before the type test, so they count the children of whatever
			// formula sits at each position.
			int capacityCount = capacityParam.Operands.Count;
			if (!(capacityParam is CVOpAllocate5CapacityParameter))
			{
				MyThrow(new CVFormulaLookupTargetException(3, "Allocate5Capacity"), ErrList);
			}
			
			// desirability field - index 4
			ICVFormula desirabilityParam = GetOperand(4);
			int desirabilityCount = desirabilityParam.Operands.Count;
			if (!(desirabilityParam is CVOpAllocate5DesirabilityParameter))
			{
				MyThrow(new CVFormulaLookupTargetException(4, "Allocate5Desirability"), ErrList);
			}
			
			ICVFormula growthParam = GetOperand(5);
			int growthCount = growthParam.Operands.Count;
			if (!(growthParam is CVOpAllocate5GrowthParameter))
			{
				MyThrow(new CVFormulaLookupTargetException(5, "Allocate5Growth"), ErrList);
			}
			
			// Capacity and desirability must pair up, and when land uses are listed but not
			// assigned, each needs exactly one attribute per included land use. With three
			// included land uses, three of each pass. Four capacity with three desirability fails
			// the pair check; four of each fails the per-land-use checks.
			if (capacityCount != desirabilityCount)
			{
				MyThrow(
					new CVFormulaException(
						capacityParam.OperatorName,
						"Capacity and desirability should have the same number of arguments"),
					ErrList);
			}
			else
			{
				if (!isLandUseAssigned && includedLandUseCount > 0)
				{
					if (capacityCount != includedLandUseCount)
					{						
						MyThrow(
							new CVFormulaException(
								capacityParam.OperatorName,
								"Capacity should have one attribute for each included land use"),
							ErrList);
					}
					if (desirabilityCount != includedLandUseCount)
					{						
						MyThrow(
							new CVFormulaException(
								desirabilityParam.OperatorName,
								"Desirability should have one attribute for each included land use"),
							ErrList);
					}
				}
			}
			
			// Growth accepts N to N+2 arguments for N included land uses, for example 3 to 5 for
			// three. N+2 fits both layouts that AssignSettingsFromFormula reads. One is an amount
			// per land use plus residential and commercial amounts. The other is a subregion
			// source, one attribute per land use and a trailing aggregation flag.
			if (!isLandUseAssigned)
			{
				//subregion growth parameters
				if (growthCount < includedLandUseCount || growthCount > includedLandUseCount + 2)
				{
					MyThrow(
					new CVFormulaException(
						growthParam.Position,
						growthParam.OperatorName,
						"Invalid number of growth arguments"),
						ErrList);					
				}
			}
			
			// verify randomness
			param = GetOperand(RandomnessField);
			// ReturnType is a set of flags; the operand passes as long as the Number flag is among
			// them.
			if (0 == (param.ReturnType & ecv_FormulaReturnType.Number))
			{
				MyThrow(
					new CVFormulaVerifyException(
						param.Position,
						param.OperatorName,
						"Randomness must be an integer value"),
					ErrList);
			}

			// cycles field - index 7
			VerifyIntegerRange(CyclesField, "Cycles", 1, 5, ErrList);
			// The 1 to 5 cycle range matches the five AlctdGrowth_1 to AlctdGrowth_5 fields that
			// CalcTotalGrowth can read. The 0 to 2 range covers the three update methods mapped in
			// AssignSettingsFromFormula.
			VerifyIntegerRange(UpdateMethodField, "Update method", 0, 2, ErrList);
			
			param = GetOperand(RunIncrementField);
			// Same flag test, this time requiring the Boolean flag.
			if (0 == (param.ReturnType & ecv_FormulaReturnType.Boolean))
			{
				MyThrow(
					new CVFormulaVerifyException(
						param.Position,
						param.OperatorName,
						"Increment growth argument must be true or false"),
					ErrList);
			}
		}
	    
		/// <summary>
		/// Check parameters for appropriate integer values.
		/// </summary>
		private void VerifyIntegerRange(int opIndex, string name, int min, int max, ICVFormulaErrorCollector ErrList)
		{
			// CVFormulaHelper makes the range test. On failure the message is built from the
			// arguments, for example Cycles must be an integer between 1 and 5.
			if (!CVFormulaHelper.VerifyIntegerRange(this, opIndex, min, max))
			{				
				ICVFormula param = GetOperand(opIndex);
				
				MyThrow(
					new CVFormulaVerifyException(
						param.Position,
						param.OperatorName,
						string.Format(
							"{0} must be an integer between {1} and {2}",
							name,
							min.ToString(),
							max.ToString())),
					ErrList);
			}
		}
		
		/// <summary>
		/// Initializes indices for tables.
		/// </summary>
		/// <param name="settings">Formula settings.</param>
		/// <param name="tableCollection">Dictionary of tables and their table names.</param>
		protected override void InitIndices(Allocator5Settings settings, Dictionary<string, IStandaloneTable> tableCollection)
		{
			// Maps each table role key to column indexes by fixed column names; keys other than
			// the five roles are ignored. FindField returns -1 for an absent column, so that
			// problem appears only later, when rows are read through the index.
			try
			{
				foreach (KeyValuePair<string, IStandaloneTable> lKvp in tableCollection)
				{
					ITable table = lKvp.Value as ITable;
				
					switch(lKvp.Key)
					{
						case "LandUse":
							luTableLandUseIndex = table.FindField("LandUse_Alctr");
							luTableIncludeIndex = table.FindField("Include_Alctr");
							luTableShortCodeIndex = table.FindField("ShortCode_Alctr");
							luTableLuIndex = table.FindField("LUAttr_Alctr");
							break;
						case "Capacity":
							capacityTableCapIndex = table.FindField("CapAttribute_Alctr");
							capacityTableLuIndex = table.FindField("LandUse_Alctr");
							break;
						case "Desirability":
							desTableDesIndex = table.FindField("DesAttribute_Alctr");
							desTableLuIndex = table.FindField("LandUse_Alctr");
							break;
						case "Growth":
							growthTableGrowthIndex = table.FindField("GrowthAmount_Alctr");
							growthTableTargetTypeIndex = table.FindField("TargetType_Alctr");
							growthTableSubregionIndex = table.FindField("Subregion_Alctr");
							growthTableLuIndex = table.FindField("LandUse_Alctr");
							growthTableCommercialIndex = table.FindField("Commercial");
							growthTableResidentialIndex = table.FindField("Residential");
							break;
						case "Aggregation":
							aggregationTableTargetTypeIndex = table.FindField("TargetType_Alctr");
							aggregationTableLuIndex = table.FindField("LandUse_Alctr");
							break;
					} // switch
				} // foreach
			} // try
			catch (Exception e)
			{
				// Every hook in this class handles failure the same way. The cause is wrapped in a
				// critical Allocator5Exception with a display message, settings.ExceptionThrown is
				// set so the caller can tell the run failed, and the new exception is thrown.
				string displayStr = "Error creating indices";
				Allocator5Exception re = new Allocator5Exception(displayStr, e, ecv_ErrorLevel.Critical);
				re.DisplayMessage = displayStr;
				settings.ExceptionThrown = true;
				throw re;
			}
		} // InitIndices()
	
		/// <summary>
		/// Assigns existing settings to Allocator5Settings object.
		/// Used in on-the-fly mode calculations.
		/// </summary>
		/// <param name="localSettings">Allocator5Settings object for current calculations.</param>
		/// <param name="existingSettings">Hashtable of settings from table.</param>
		/// <returns>Allocator5Settings object with properties assigned.</returns>
		protected override Allocator5Settings AssignSettings(Allocator5Settings localSettings, Hashtable existingSettings)
		{
			// Copies saved settings from a Hashtable. A scalar key that is not present gives null,
			// which Convert turns into false, 0 or an empty string. A collection key that is not
			// present gives null from the as cast; foreach then throws, and the catch below wraps
			// it.
			try
			{
				localSettings.LandUseSpecific = Convert.ToBoolean(existingSettings["LandUseSpecific"]);
				localSettings.UseSubregions = Convert.ToBoolean(existingSettings["UseSubregions"]);
				localSettings.UseTables = Convert.ToBoolean(existingSettings["UseTables"]);
				localSettings.AggregateLUs = Convert.ToBoolean(existingSettings["AggregateLUs"]);
				localSettings.UpdateMethod = Convert.ToString(existingSettings["UpdateMethod"]);
				localSettings.AllocationLayerSubregionAttribute = Convert.ToString(existingSettings["AllocationLayerSubregionAttribute"]);
				localSettings.Cycles = Convert.ToInt32(existingSettings["Cycles"]);
				localSettings.IncrementGrowth = Convert.ToBoolean(existingSettings["IncrementGrowth"]);
				localSettings.RandomnessFactor = Convert.ToInt32(existingSettings["RandomnessFactor"]);
				localSettings.GrowthAmount = Convert.ToString(existingSettings["GrowthAmount"]);
				localSettings.AllocationLayerLandUseAttribute = Convert.ToString(existingSettings["AllocationLayerLandUseAttribute"]);
				localSettings.GrowthTableSubregionAttribute = Convert.ToString(existingSettings["GrowthTableSubregionAttribute"]);
				localSettings.GrowthTableGrowthAttribute = Convert.ToString(existingSettings["GrowthTableGrowthAttribute"]);
				localSettings.AutomaticUpdate = Convert.ToBoolean(existingSettings["AutomaticUpdate"]);
				localSettings.SummarizeByAttribute = Convert.ToBoolean(existingSettings["SummarizeByAttribute"]);
				localSettings.ClassificationAttribute = Convert.ToString(existingSettings["ClassificationAttribute"]);
				localSettings.AllocatorAssignsLUs = Convert.ToBoolean(existingSettings["AllocatorAssignsLUs"]);
				localSettings.AssignLUsTable = Convert.ToString(existingSettings["AssignedLUTable"]);
				localSettings.AssignLUsAttribute = Convert.ToString(existingSettings["AssignedLUAttribute"]);
				localSettings.AssignVirtualParcels = Convert.ToBoolean(existingSettings["AssignVirtualParcels"]);
				localSettings.ActiveScenarioOnly = Convert.ToBoolean(existingSettings["ActiveScenarioOnly"]);
				localSettings.LandUseFieldIndex = Convert.ToInt32(existingSettings["LandUseFieldIndex"]);
				
				// Lists are appended to and maps are assigned by key, so entries already in
				// localSettings are kept alongside the saved ones.
				foreach (string includedLU in existingSettings["IncludedLandUses"] as ArrayList)
				{
					localSettings.IncludedLandUses.Add(includedLU);
				}
				foreach (DictionaryEntry curEntry in existingSettings["LandUseShortCodes"] as Hashtable)
				{
					localSettings.LandUseShortCodes[curEntry.Key as string] = curEntry.Value as string;
				}
					
				foreach (string subreg in existingSettings["UniqueSubregions"] as ArrayList)
				{
					localSettings.UniqueSubregions.Add(subreg);
				}
				foreach (DictionaryEntry curEntry in existingSettings["TargetTypesByLandUse"] as Hashtable)
				{
					localSettings.TargetTypesByLandUse[curEntry.Key as string] = curEntry.Value as string;
				}
				foreach (DictionaryEntry curEntry in existingSettings["CapacityAttributes"] as Hashtable)
				{
					localSettings.CapacityAttributes[curEntry.Key as string] = curEntry.Value as string;
				}			
				foreach (DictionaryEntry curEntry in existingSettings["DesirabilityAttributes"] as Hashtable)
				{
					localSettings.DesirabilityAttributes[curEntry.Key as string] = curEntry.Value as string;
				}	
				foreach (DictionaryEntry curEntry in existingSettings["GrowthAmountsByLandUse"] as Hashtable)
				{
					localSettings.GrowthAmountsByLandUse[curEntry.Key as string] = curEntry.Value as string;
				}	
				foreach (DictionaryEntry curEntry in existingSettings["GrowthAttributesByLandUse"] as Hashtable)
				{
					localSettings.GrowthAttributesByLandUse[curEntry.Key as string] = curEntry.Value as string;
				}
				foreach (DictionaryEntry curEntry in existingSettings["GrowthComponentsByLandUse"] as Hashtable)
				{
					localSettings.GrowthComponentsByLandUse[curEntry.Key as string] = curEntry.Value as string;
				}	
				localSettings.GrowthAmount = Convert.ToString(existingSettings["GrowthAmount"]);	
				foreach (DictionaryEntry curEntry in existingSettings["AggregateGrowthAmounts"] as Hashtable)
				{
					localSettings.AggregateGrowthAmounts[curEntry.Key as string] = curEntry.Value as string;
				}	
					
				return localSettings;
			}
			catch (Exception e)
			{
				string displayStr = "Error populating existing Allocator 5 settings";
				Allocator5Exception re = new Allocator5Exception(displayStr, e, ecv_ErrorLevel.Critical);
				re.DisplayMessage = displayStr;
				localSettings.ExceptionThrown = true;
				throw re;
			}
		} // AssignSettings()
		
		#region AssignSettingsFromFormula Methods
		
		/// <summary>
		/// Populates the settings instance from the OnTheFly, Direct, and Step (new version) formulas.
		/// </summary>
		/// <param name="settings"></param>
		public override void AssignSettingsFromFormula(ref Allocator5Settings settings)
		{
			// Executes the operands and fills settings from their results. While the lookup-valued
			// operands run, the local variable [] lookup is set to true, and the code expects
			// their results to be ICVLookup objects or lists holding them. The previous value is
			// restored, or the key removed, before the value-producing operands run.
			bool createdLookup = false;
			bool keepOldLookup = false;
			
			if (_LocalVariables.ContainsKey("[]lookup"))
			{
				keepOldLookup = Convert.ToBoolean(_LocalVariables["[]lookup"]);
				createdLookup = true;
			}			
			_LocalVariables["[]lookup"] = true;
			
			ICVLookup firstLk = (ICVLookup)GetOperand(LayerField).Execute();
			string scenarioName;
			// A scenario named in the layer lookup pins the run to that scenario. Otherwise
			// scenarioName comes from the __scenario local variable, or is empty, and is used only
			// further down to pick the scenario for evaluating randomness.
			if (firstLk.ScenarioSpecified)
			{
				scenarioName = firstLk.ScenarioName;
				settings.ActiveScenarioOnly = true;
				settings.ScenarioName = scenarioName;
			}
			else
			{
				ICVScenario cvScenario = GetLocalVariable("__scenario") as ICVScenario;
				if (cvScenario != null)
				{
					scenarioName = cvScenario.Name;
				}
				else
				{
					scenarioName = "";
				}
				// we're not doing active map always, so use the old scenario behavior
				settings.ActiveScenarioOnly = false;
				settings.ScenarioName = "";			
			}
				
			// The layer name recorded here is what Allocator5Utility.GetAllocationLayer uses later
			// to reopen the layer for each scenario.
			ICVLayer layer = firstLk.GetLayer();
			settings.AllocationLayerName = layer.Name;
			settings.AllocationLayerId = layer.ID;

			ICVLookup lookup;
			
			// A lookup result turns subregions on and names the allocation-layer attribute that
			// holds each feature's subregion; any other result turns subregions off.
			object obj = GetOperand(SubregionField).Execute();
			lookup = obj as ICVLookup;
			if (lookup != null)
			{
				settings.UseSubregions = true;
				settings.AllocationLayerSubregionAttribute = GetAttributeFieldName(lookup);
			}
			else
			{
				settings.UseSubregions = false;
			}
			
			int landUse = 0;
			// land use specific - index 2
			if (GetOperand(LandUseField) is CVOpAllocate5LandUseParameter)
			{
				// Element 0 of the land use list is either an attribute lookup or a mode number,
				// followed by pairs of name and short code. For example, [2, Retail, RT, Office,
				// OF] selects mode 2 and includes Retail and Office with codes RT and OF.
				ArrayList argsSet = (ArrayList) GetOperand(LandUseField).Execute();
				lookup = argsSet[0] as ICVLookup;
				// A lookup means the features already carry their land use in that attribute. The
				// allocator then does not assign land uses, and virtual parcels are off.
				if (lookup != null)
				{
					settings.AllocatorAssignsLUs = false;
					settings.LandUseSpecific = true;
					settings.AssignVirtualParcels = false;
					settings.VirtualParcelsLandUsesCompete = false;
					settings.AllocationLayerLandUseAttribute = GetAttributeFieldName(lookup);
					// The field index is recorded only when the layer is a feature layer;
					// otherwise LandUseFieldIndex keeps its earlier value.
					IFeatureLayer esriLayer = layer.GetArcLayer() as IFeatureLayer;
					if (esriLayer != null)
					{
						settings.LandUseFieldIndex = esriLayer.FeatureClass.FindField(settings.AllocationLayerLandUseAttribute);
					}
				}
				else
				{
					landUse = Convert.ToInt32(argsSet[0].ToString());
					// Mode 0 is not land-use specific and mode 1 lets the allocator assign land
					// uses. Mode 2 also uses virtual parcels, and mode 3 additionally lets land
					// uses compete within them. Any other number leaves all four flags as they
					// were.
					switch (landUse)
					{
						case 0:
							settings.AllocatorAssignsLUs = false;
							settings.LandUseSpecific = false;
							settings.AssignVirtualParcels = false;
							settings.VirtualParcelsLandUsesCompete = false;
							break;
						case 1:
							settings.AllocatorAssignsLUs = true;
							settings.LandUseSpecific = true;
							settings.AssignVirtualParcels = false;
							settings.VirtualParcelsLandUsesCompete = false;
							break;
						case 2:
							settings.AllocatorAssignsLUs = true;
							settings.LandUseSpecific = true;
							settings.AssignVirtualParcels = true;
							settings.VirtualParcelsLandUsesCompete = false;
							break;
						case 3:
							settings.AllocatorAssignsLUs = true;
							settings.LandUseSpecific = true;
							settings.AssignVirtualParcels = true;
							settings.VirtualParcelsLandUsesCompete = true;
							break;
					}
				}

				// Cleared first so that a repeated call does not add the same land uses again.
				// Names and codes are then read two at a time, starting at position 1.
				settings.IncludedLandUses.Clear();
				for (int i = 1; i < argsSet.Count; i += 2)
				{
					string lu = argsSet[i].ToString();
					settings.IncludedLandUses.Add(lu);
					settings.LandUseShortCodes[lu] = argsSet[i + 1].ToString();
					
				}
			}
			
			// The three list-valued child parameters are executed once; how their elements are
			// read depends on the flags set above.
			ArrayList capacity = (ArrayList)GetChildParameter(typeof(CVOpAllocate5CapacityParameter)).Execute();
			ArrayList desirability = (ArrayList)GetChildParameter(typeof(CVOpAllocate5DesirabilityParameter)).Execute();
			ArrayList growthAmounts = (ArrayList)GetChildParameter(typeof(CVOpAllocate5GrowthParameter)).Execute();
			List<string> landUses;

			// With N included land uses, the shape of the growth list picks the mode. Exactly N
			// elements means one amount per land use and no aggregation. Otherwise, a lookup as
			// the first element means the subregion layout, decided below. Anything else means
			// per-land-use type codes followed by residential and commercial amounts. For example,
			// with N = 3, five elements starting with a type code is the aggregated form.
			if (settings.IncludedLandUses.Count > 0)
			{
				if (growthAmounts.Count == settings.IncludedLandUses.Count)
				{
					//user has chosen not to aggregate
					settings.AggregateLUs = false;
				}
				else
				{
					lookup = growthAmounts[0] as ICVLookup;
					if (lookup != null)
					{
						settings.GrowthTableSubregionAttribute = this.GetAttributeFieldName(lookup);
						settings.GrowthTable = lookup.LayerName;
					}
					else
					{
						//not in land use: (type, subregion, attribute) or (type, attribute)
						settings.AggregateLUs = true;
					}
				}
				landUses = settings.IncludedLandUses;
			}
			else
			{
				//not land use-specific, so we don't care about aggregation
				settings.AggregateLUs = false;
				// Not land-use specific: a single empty-string land use stands for all of them.
				// Any subregion growth table is taken from the first growth element.
				landUses = new List<string>();
				landUses.Add("");
				if (settings.UseSubregions)
				{
					lookup = growthAmounts[0] as ICVLookup;
					if (lookup != null)
					{
						settings.GrowthTableSubregionAttribute = this.GetAttributeFieldName(lookup);
						settings.GrowthTable = lookup.LayerName;
					}
				}
			}

			// In the subregion layout, element 0 is the subregion source, elements 1 to N are
			// growth attributes in land-use order, and the last element is the aggregation flag.
			// For [source, RetGrow, OffGrow, true] with Retail and Office, Retail maps to RetGrow,
			// Office maps to OffGrow and aggregation is on. The flag accepts True or False text or
			// 1; anything else means off.
			if (settings.UseSubregions)
			{
				//growth arguments: (subregion source, one attribute per land use, aggregation flag)
				for (int i = 0; i < landUses.Count; i++)
				{
					string growthAttribute = GetAttributeFieldName((ICVLookup)growthAmounts[i + 1]);
					settings.GrowthAttributesByLandUse[landUses[i]] = growthAttribute;
				}
				bool aggregate;
				if (bool.TryParse(growthAmounts[growthAmounts.Count - 1].ToString(), out aggregate))
				{
					settings.AggregateLUs = aggregate;
				}
				else if (growthAmounts[growthAmounts.Count - 1].ToString() == "1")
				{
					settings.AggregateLUs = true;
				}
				else
				{
					settings.AggregateLUs = false;
				}
			}

			// Capacity and desirability attributes are stored per land use only when the allocator
			// assigns land uses. Otherwise only the first pair is kept, under the empty-string
			// key, and every land use falls back to it.
			for (int i = 0; i < landUses.Count; i++)
			{
				string lu = landUses[i];
				if (settings.AllocatorAssignsLUs)
				{
					settings.CapacityAttributes[lu] = GetAttributeFieldName((ICVLookup)capacity[i]);
					settings.DesirabilityAttributes[lu] = GetAttributeFieldName((ICVLookup)desirability[i]);
				}
				else if (i == 0)
				{
					settings.CapacityAttributes[string.Empty] = GetAttributeFieldName((ICVLookup)capacity[i]);
					settings.DesirabilityAttributes[string.Empty] = GetAttributeFieldName((ICVLookup)desirability[i]);
				}
						
				if (settings.UseSubregions)
				{
					// Aggregated with subregions: land uses that share a growth attribute share a
					// target type, and so draw from one growth pool per subregion.
					if (settings.AggregateLUs)
					{
						//when aggregated the growth attribute is used as the target type
						settings.TargetTypesByLandUse[lu] = settings.GrowthAttributesByLandUse[lu];
					}
				}
				else if (settings.AggregateLUs)
				{
					//user has elected to aggregate land uses (i.e. into residential and commercial) -> (type)
					if (growthAmounts[i].ToString().ToUpper() == "R")
					{
						// Element i is a type code: R in either case gives Residential, and every
						// other value, such as C or X, gives Commercial.
						settings.TargetTypesByLandUse[lu] = "Residential";
					}
					else
					{
						settings.TargetTypesByLandUse[lu] = "Commercial";
					}
				}
				else
				{
					//handle standard growth settings
					//lookup will have normal component variables for each land use -> [attribute], [attribute], ...
					string attributeName;
					// The empty land use is stored under a readable key. A lookup growth element
					// is recorded as a bracketed element name and a literal is recorded as its
					// text; CreateGrowthDictionary later reads the amounts from the operands
					// themselves.
					if (lu == "")
					{
						attributeName = "Not Land Use Specific";
					}
					else
					{
						attributeName = lu;
					}
					lookup = growthAmounts[i] as ICVLookup;
					if (lookup != null)
					{
						settings.GrowthComponentsByLandUse[attributeName] = "[ " + lookup.GetElement().FullName + " ]";
					}
					else
					{
						settings.GrowthAmountsByLandUse[attributeName] = growthAmounts[i].ToString();
					}
				}
			} // for each land use
			
			#region Aggregated Land Uses workaround
			
			//workaround to $Subregion code: if it is not land use specific, there won't be a result for Subregion, so it 
			//will return an int. However, in the data, there is still information for text values in growthAmounts, since those
			//values are for aggregation - the "not land use specific" check doesn't seem to apply.
			if (settings.AggregateLUs && !settings.UseSubregions)
			{
				// Elements N and N+1 hold the residential and commercial amounts, the same
				// positions that CreateGrowthDictionary executes. Only lookups are recorded here
				// as components.
				lookup = growthAmounts[settings.IncludedLandUses.Count] as ICVLookup;
				if (lookup != null)
				{
					settings.GrowthComponentsByLandUse["Residential"] = "[ " + lookup.GetElement().FullName + " ]";
				}
				lookup = growthAmounts[settings.IncludedLandUses.Count + 1] as ICVLookup;
				if (lookup != null)
				{
					settings.GrowthComponentsByLandUse["Commercial"] = "[ " + lookup.GetElement().FullName + " ]";
				}
			}	
			
			#endregion
			
			// The lookup flag is restored or removed before randomness, cycles, update method and
			// increment are evaluated, because those are read as plain values.
			if (createdLookup)
			{
				_LocalVariables["[]lookup"] = keepOldLookup;
			}
			else
			{
				_LocalVariables.Remove("[]lookup");
			}
			
			createdLookup = false;
			//
			// cycles - new growth option
			//
			if (!_LocalVariables.ContainsKey("__scenario"))
			{
				// Randomness may depend on the scenario, so one is provided while it is evaluated.
				// It is the named scenario if that exists, otherwise the active map when that is a
				// scenario, otherwise the base scenario. The variable is removed afterwards only
				// if this method added it.
				if (string.IsNullOrEmpty(scenarioName) || _Analysis.Scenarios[scenarioName] == null)
				{
					if (_Analysis.ActiveMapIsScenario)
					{
						_LocalVariables["__scenario"] 
							= _Analysis.Scenarios[_Analysis.ActiveMapName];
					}
					else
					{
						_LocalVariables["__scenario"] 
							= _Analysis.Scenarios.BaseScenario;
					}
				}
				else
				{
					_LocalVariables["__scenario"] = _Analysis.Scenarios[scenarioName];
				}
				createdLookup = true;
			}
			
			// A randomness value that cannot be converted becomes -1, and any negative value
			// leaves settings.RandomnessFactor unchanged; 0 is accepted.
			int randomness;
			try
			{
				randomness = Convert.ToInt32(GetOperand(RandomnessField).Execute());
			}
			catch (Exception)
			{
				randomness = -1;
			}
			
			if (randomness >= 0)
			{
				settings.RandomnessFactor = randomness;
			}
				
			if (createdLookup)
			{
				_LocalVariables.Remove("__scenario");
			}
			
			settings.Cycles = Convert.ToInt32(GetOperand(CyclesField).Execute());
			// The number is cast to the update method enum; a value that matches none of the three
			// cases leaves settings.UpdateMethod as it was.
			ecv_Allocator5UpdateMethod method = (ecv_Allocator5UpdateMethod)Convert.ToInt16(GetOperand(UpdateMethodField).Execute());
			switch (method)
			{
				case ecv_Allocator5UpdateMethod.None:
					settings.UpdateMethod = "noUpdate";
					break;
				case ecv_Allocator5UpdateMethod.UpdateRandomizedScore:
					settings.UpdateMethod = "updateRandomizedScore";
					break;
				case ecv_Allocator5UpdateMethod.UpdateDesirabilityScore:
					settings.UpdateMethod = "updateDesirabilityScore";
					break;
			}
			
			// Increment accepts True or False text or 1; every other value turns incremental
			// growth off.
			obj = GetOperand(RunIncrementField).Execute();
			bool testTest;
			if (bool.TryParse(obj.ToString(), out testTest))
			{
				settings.IncrementGrowth = testTest;
			}
			else
			{
				if (obj.ToString() == "1")
				{
					settings.IncrementGrowth = true;
					return;
				}
				else
				{
					settings.IncrementGrowth = false;
					return;
				}
			}
		} // AssignSettingsFromFormula()
		
		#endregion
		
		#region GetAttributeFieldName Method
	
		/// <summary>
		/// Returns the attribute's field name when the lookup points at an attribute. Otherwise it
		/// returns the lookup's element name, so a non-attribute element is named as the lookup
		/// reports it.
		/// </summary>
		private string GetAttributeFieldName(ICVLookup lookup)
		{
			ICVAttribute att = lookup.GetElement() as ICVAttribute;
			if (att != null)
			{
				return att.FieldName;
			}
			else
			{
				return lookup.ElementName;
			}
		} // GetAttributeFieldName
			
		#endregion
		
		#region GetAllocationTables Method
		
		/// <summary>
		/// Get ArcInfo tables for specific allocator tables
		/// </summary>
		/// <param name="map"></param>
		/// <param name="tableNames"></param>
		/// <returns></returns>
		private Dictionary<string, IStandaloneTable> GetAllocationTables(IBasicMap map, Hashtable tableNames)
		{
			// Pairs each role in tableNames, such as LandUse or Capacity, with the map table whose
			// name equals the role's value. If two map tables share that name, the second Add for
			// the role throws.
			List<IStandaloneTable> tableArray = ArcHelper.GetTableArray (map);
		
			Dictionary<string, IStandaloneTable> tableDict = new Dictionary<string, IStandaloneTable>();
			foreach (IStandaloneTable item in tableArray)
			{
				foreach (DictionaryEntry table in tableNames)
				{
					// assumes table names won't conflict
					if (table.Value.ToString() == item.Name)
					{
						tableDict.Add(table.Key.ToString(), item);
					} //if
				} // foreach
			}	// foreach
			return tableDict;
		} // GetAllocationTables
		
		#endregion
		
		#endregion
		
		#region Formula Record Processing Methods
		
		#region Helper Methods
		
		/// <summary>
		/// Initializes indicies for Subregion and GrowthValue fields in growth table.
		/// </summary>
		/// <param name="settings">Formula settings.</param>
		protected override void InitIndices(Allocator5Settings settings)
		{
			// Resolves the growth layer's subregion column and, unless allocation is both land-use
			// specific and subregional, its single growth column. In that combined case each land
			// use has its own growth attribute, resolved in CreateGrowthDictionary. A layer that
			// is not an ITable gives null, FindField then throws, and the catch wraps it.
			try
			{
				ITable growthTable = _Analysis.Layers[settings.GrowthTable].GetArcLayer() as ITable;

				if (!(settings.LandUseSpecific && settings.UseSubregions))
				{
					growthTableGrowthIndex = growthTable.FindField(settings.GrowthTableGrowthAttribute);
				} // if
				growthTableSubregionIndex = growthTable.FindField(settings.GrowthTableSubregionAttribute);
			} // try
			catch (Exception e)
			{
				string displayStr = "Error creating indices";
				Allocator5Exception re = new Allocator5Exception(displayStr, e, ecv_ErrorLevel.Critical);
				re.DisplayMessage = displayStr;
				settings.ExceptionThrown = true;
				throw re;
			}
		} // InitIndices ()
		 
		/// <summary>
		/// Populates land use and share info to Land Use info dictionary.
		/// </summary>
		/// <param name="tableCollection">Collection of tables within current map.</param>
		protected override void CreateLandUseInfoDictionary(Allocator5Settings settings, Dictionary<string, IStandaloneTable> tableCollection)
		{
			// Builds the land use map from the LandUse table. The cursor recycles its row object,
			// so each value is copied into a new LandUseInfo before the next row is fetched. The
			// cursor is released in finally whatever happens.
			landUseCollection = new LandUseInfoDictionary();
			ICursor luTableCur = null;
			IRow luTableRow = null;
			try
			{
				ITable luTable = tableCollection["LandUse"] as ITable;
				luTableCur =  luTable.Search(null, true);
				while	((luTableRow = luTableCur.NextRow()) != null)
				{
					LandUseInfo item = new LandUseInfo();
					item.Name = luTableRow.get_Value(luTableLandUseIndex) as string;
					// The include column is cast straight to double, so a column of any other type
					// throws InvalidCastException, which the catch wraps.
					item.Include = (double)luTableRow.get_Value(luTableIncludeIndex);
					item.ShortCode = luTableRow.get_Value(luTableShortCodeIndex) as string;
					item.LandUseFieldName = luTableRow.get_Value(luTableLuIndex) as string;
					
					//don't want redundant stuff; don't want it if it's not included either
					//also enforce the max of 10 non-unique land uses
					if (!landUseCollection.Contains(item.Name) && item.Include == 1 && landUseCollection.Count <= 10)
					{
						// The first row for a name wins and only rows with Include equal to 1
						// count. A row is added only while the map holds 10 or fewer entries
						// before the add.
						landUseCollection.Add(item.Name, item);
					}
				} // while
			return;
			} // try
			catch (Exception e)
			{
				string displayStr = "Error creating land use info dictionary";
				Allocator5Exception re = new Allocator5Exception(displayStr, e, ecv_ErrorLevel.Critical);
				re.DisplayMessage = displayStr;
				settings.ExceptionThrown = true;
				throw re;
			}
			finally
			{
				if (luTableCur != null)
				{
					System.Runtime.InteropServices.Marshal.ReleaseComObject(luTableCur);
				}
			} // finally
		} // CreateLandUseInfoDictionary(Allocator5Settings settings, Dictionary<string, IStandaloneTable> tableCollection)
		
		/// <summary>
		/// Populates land use and share info to Land Use info dictionary.
		/// </summary>
		/// <param name="settings">Formula settings.</param>
		protected override void CreateLandUseInfoDictionary(Allocator5Settings settings)
		{
			// Builds the land use map from the formula settings instead of a table. Every land use
			// is marked included and shares the allocation layer's land use attribute.
			landUseCollection = new LandUseInfoDictionary();
			try
			{
				foreach (string lu in settings.IncludedLandUses)
				{
					LandUseInfo item = new LandUseInfo();
					item.Name = lu;
					item.Include = 1;
					item.LandUseFieldName = settings.AllocationLayerLandUseAttribute;
					// Short codes are looked up only for non-empty names and default to empty.
					// When aggregated, the target type comes from the aggregation map, which
					// throws if a land use has no entry. Otherwise it equals the short code, so
					// the empty land use gets a null target type.
					if (lu.Length > 0)
					{
						string sc = string.Empty;
						if (settings.LandUseShortCodes.ContainsKey(lu))
							sc = settings.LandUseShortCodes[lu];
						item.ShortCode = sc;
					}
					if (settings.AggregateLUs)
						item.TargetType = settings.TargetTypesByLandUse[lu];
					else
						item.TargetType = item.ShortCode;
					
					// A repeated name keeps its first entry.
					if (!landUseCollection.Contains(item.Name))
						landUseCollection.Add(item.Name, item);
				}
			} // try
			catch (Exception e)
			{
				string displayStr = "Error creating land use info dictionary";
				Allocator5Exception re = new Allocator5Exception(displayStr, e, ecv_ErrorLevel.Critical);
				re.DisplayMessage = displayStr;
				settings.ExceptionThrown = true;
				throw re;
			}
		} // CreateLandUseInfoDictionary(Allocator5Settings settings)
		
		/// <summary>
		/// Populates capacity lookup table to memory.
		/// </summary>
		/// <param name="settings">Formula settings.</param>
		protected override void CreateCapacityDictionary(Allocator5Settings settings)
		{
			// Reads the capacity table only when settings.UseTables is set; otherwise the map
			// stays empty and SetCapAndDesFieldNames relies on the formula's attributes. When
			// land-use specific, only rows for included land uses are kept. Otherwise every row
			// goes under the empty key, so a second row, or a repeated land use, makes Add throw
			// and the whole build fails.
			ICursor capTableCur = null;
			try
			{
				capacityDictionary = new Dictionary<string, string>();
				if (settings.UseTables)
				{
					ITable capTable = _Analysis.Layers[settings.CapacityTable].GetArcLayer() as ITable;
				
					capTableCur =  capTable.Search(null, true);
					IRow capTableRow;
					while ((capTableRow = capTableCur.NextRow()) != null)
						if (settings.LandUseSpecific)
						{
							if (settings.IncludedLandUses.Contains(capTableRow.get_Value(capacityTableLuIndex) as string))
								capacityDictionary.Add(
									capTableRow.get_Value(capacityTableLuIndex) as string, 
									capTableRow.get_Value(capacityTableCapIndex) as string);
						}
						else
							capacityDictionary.Add(
									string.Empty, 
									capTableRow.get_Value(capacityTableCapIndex) as string);
				}
				return;
			} // try
			catch (Exception e)
			{
				string displayStr = "Error creating capacity dictionary";
				Allocator5Exception re = new Allocator5Exception(displayStr, e, ecv_ErrorLevel.Critical);
				re.DisplayMessage = displayStr;
				settings.ExceptionThrown = true;
				throw re;
			}
			finally
			{
				if (capTableCur != null)
				{
					System.Runtime.InteropServices.Marshal.ReleaseComObject(capTableCur);
				}
			} // finally
		} // CreateCapacityDictionary()
		
		/// <summary>
		/// Populates desirability lookup table to memory.
		/// </summary>
		/// <param name="settings">Formula settings.</param>
		protected override void CreateDesirabilityDictionary(Allocator5Settings settings)
		{
			// Same construction for desirability, except that the desirability table is opened
			// whether or not settings.UseTables is set.
			ICursor desTableCur = null;
			try
			{
				desirabilityDictionary = new Dictionary<string, string>();
				ITable desTable = _Analysis.Layers[settings.DesirabilityTable].GetArcLayer() as ITable;

				desTableCur =  desTable.Search(null, true);
				IRow desTableRow;
				while ((desTableRow = desTableCur.NextRow()) != null)
				{
					if (settings.LandUseSpecific)
					{
						if (settings.IncludedLandUses.Contains(desTableRow.get_Value(desTableLuIndex) as string))
							desirabilityDictionary.Add(
								desTableRow.get_Value(desTableLuIndex) as string, 
								desTableRow.get_Value(desTableDesIndex) as string);
					}
					else
						desirabilityDictionary.Add(
								string.Empty, 
								desTableRow.get_Value(desTableDesIndex) as string);
				}
				return;
			} // try
			catch (Exception e)
			{
				string displayStr = "Error creating desirability dictionary";
				Allocator5Exception re = new Allocator5Exception(displayStr, e, ecv_ErrorLevel.Critical);
				re.DisplayMessage = displayStr;
				settings.ExceptionThrown = true;
				throw re;
			}
			finally
			{
				if (desTableCur != null)
				{
					System.Runtime.InteropServices.Marshal.ReleaseComObject(desTableCur);
				}
			} // finally
		} // CreateDesirabilityDictionary()
		
		/// <summary>
		/// Populates growth lookup table to memory.
		/// </summary>
		/// <param name="settings"></param>
		/// <param name="scenarioName"></param>
		protected override void CreateGrowthDictionary(Allocator5Settings settings, string scenarioName)
		{
			//growth hashtable = (element name, element lookup)
				//target types = (target type name, total growth for target type)
				//land uses (when not aggregated or not required when aggregated) = (land use, land use growth total)
			_growthCollection = new GrowthItemDictionary();
			
			// Only the formula path fills the growth map; with settings.UseTables the map is left
			// empty. The four branches below follow the land-use-specific and subregion flags. The
			// allocation methods later look items up under the same keys these branches write.
			ICursor growthTableCur = null;
			IRow growthTableRow = null;
			try
			{
				if (!settings.UseTables)
				{
					ICVFormula growthParams = GetChildParameter(typeof(CVOpAllocate5GrowthParameter));
					GrowthItem item;					
					//
					//land use specific, but no subregions
					//
					if (settings.LandUseSpecific && !settings.UseSubregions)
					{
						Dictionary<string, string> landUses = new Dictionary<string, string>();
						// When aggregated, the residential amount is operand N and the commercial
						// amount is operand N+1. Target types are lower-cased to find their
						// amount, so only Residential and Commercial resolve. For three land uses
						// with operands [R, C, R, 500, 200], items Residential (500) and
						// Commercial (200) are created once each.
						if (settings.AggregateLUs)
						{
							int luCount = settings.IncludedLandUses.Count;
							int resAmt = Convert.ToInt32(growthParams.GetOperand(luCount).Execute());
							int comAmt = Convert.ToInt32(growthParams.GetOperand(luCount + 1).Execute());
							
							Dictionary<string, int> targetTypeAmounts = new Dictionary<string, int>();
							targetTypeAmounts.Add("residential", resAmt);
							targetTypeAmounts.Add("commercial", comAmt);
							
							for (int i = 0; i < luCount; i++)
							{
								string lu = settings.IncludedLandUses[i];
								string targetType = settings.TargetTypesByLandUse[lu];
								if (!_growthCollection.Contains(targetType))
								{
									item = new GrowthItem(
															targetType, 
															null, 
															targetTypeAmounts[targetType.ToLower()]);
									// A land use with a lookup component also records its target
									// type's amount, but only when that land use is the one that
									// first created the target.
									_growthCollection.Add(item.LandUse, item);
									//if growth amounts aren't specified for each land use, 
									//store the portion they got of the aggregated growth amount
									if (settings.GrowthComponentsByLandUse.ContainsKey(lu))
									{										
										landUses[lu] = "" + item.TotalGrowthAmount;
									}
								}
							}
						}
						else
						{
							// One amount per land use, taken from operand i; a repeated land use
							// keeps its first item.
							for (int i = 0; i < settings.IncludedLandUses.Count; i++)
							{
								string lu = settings.IncludedLandUses[i];
								item = new GrowthItem(
														lu, 
														null, 
														Convert.ToInt32(growthParams.GetOperand(i).Execute()));
								if (!_growthCollection.Contains(item.LandUse))
								{
									_growthCollection.Add(item.LandUse, item);
								}
								if (settings.GrowthComponentsByLandUse.ContainsKey(item.LandUse))
								{										
									landUses[item.LandUse] = "" + item.TotalGrowthAmount;
								}
							}
						}
						//put this in the dictionary if the user specified a variable & we arent' looking up
						foreach (KeyValuePair<string, string> kvp in landUses)
						{
							// Amounts are copied into the settings and also kept once per scenario
							// under a key such as Base_Retail; an existing key is not overwritten.
							settings.GrowthAmountsByLandUse[kvp.Key] = kvp.Value;
							if (!settings.GrowthComponentValues.ContainsKey(scenarioName + "_" + kvp.Key))
							{
								settings.GrowthComponentValues.Add(scenarioName + "_" + kvp.Key, kvp.Value);
							}
						}

					}
					//
					//subregions, but not landuse specific
					//
					else if (settings.UseSubregions && !settings.LandUseSpecific)
					{
						// One growth row per subregion, read from the scenario's copy of the
						// growth layer. The subregion value is the key, and the first row for a
						// subregion wins.
						ITable growthTable = _Analysis.Layers[settings.GrowthTable].GetArcLayer(scenarioName) as ITable;
						growthTableCur = growthTable.Search(null, true);
						growthTableSubregionIndex = growthTable.FindField(settings.GrowthTableSubregionAttribute);
						growthTableGrowthIndex = growthTable.FindField(settings.GrowthTableGrowthAttribute);
						while	((growthTableRow = growthTableCur.NextRow()) != null)
						{
							item = new GrowthItem(
													null, 
													Convert.ToString(growthTableRow.get_Value(growthTableSubregionIndex)), 
													Convert.ToInt32(growthTableRow.get_Value(growthTableGrowthIndex)));
							if (!_growthCollection.Contains(item.Subregion))
							{
								_growthCollection.Add(item.Subregion, item);
							}
						} // while
					}
					//
					//subregion and land use specific
					//
					else if (settings.LandUseSpecific && settings.UseSubregions)
					{
						ITable growthTable = _Analysis.Layers[settings.GrowthTable].GetArcLayer(scenarioName) as ITable;
						growthTableCur = growthTable.Search(null, true);
						growthTableSubregionIndex = growthTable.FindField(settings.GrowthTableSubregionAttribute);
					
						// Each land use's growth column is resolved once, before any rows are
						// read.
						Dictionary<string, int> attrIndexFromLU = new Dictionary<string, int>();
						foreach (KeyValuePair<string, string> kvp in settings.GrowthAttributesByLandUse)
						{
							if (!attrIndexFromLU.ContainsKey(kvp.Key))
							{
								attrIndexFromLU[kvp.Key] = growthTable.FindField(kvp.Value);
							}
						}
						while	((growthTableRow = growthTableCur.NextRow()) != null)
						{
							// Each row yields one item per land use, keyed subregion_targetType.
							// The target type is the growth attribute name when aggregated and the
							// land use name otherwise. For subregion North with Retail mapped to
							// RetGrow, aggregation gives North_RetGrow, and land uses sharing an
							// attribute share the first item made.
							foreach (KeyValuePair<string, string> kvp in settings.GrowthAttributesByLandUse)
							{
								string targetType;
								if (settings.AggregateLUs)
								{
									targetType = kvp.Value;
								}
								else
								{
									targetType = kvp.Key;
								}
								item = new GrowthItem(
														targetType, 
														Convert.ToString(growthTableRow.get_Value(growthTableSubregionIndex)), 
														Convert.ToInt32(growthTableRow.get_Value(attrIndexFromLU[kvp.Key])));
								if (!_growthCollection.Contains(item.Subregion + "_" + item.LandUse))
								{
									_growthCollection.Add(item.Subregion + "_" + item.LandUse, item);
								}	
								// Only the first row's amount per target type reaches
								// GrowthAmountsByLandUse. GrowthComponentValues keeps one value
								// per scenario, subregion and target type.
								if (!settings.GrowthAmountsByLandUse.ContainsKey(targetType))
								{
								
									settings.GrowthAmountsByLandUse[targetType] = "" + item.TotalGrowthAmount;
								}
								if (!settings.GrowthComponentValues.ContainsKey(scenarioName + "_" + item.Subregion + "_" + targetType))
								{
									settings.GrowthComponentValues.Add(scenarioName + "_" + item.Subregion + "_" + targetType, "" + item.TotalGrowthAmount);
								}
							}
						} // while
					}
					//
					//neither subregion nor land use specific
					//
					else // (!settings.LandUseSpecific && !settings.UseSubregions)
					{
						// One amount for the whole layer, stored under the empty key. For the
						// active scenario it goes to settings.GrowthAmount; otherwise it is stored
						// under the scenario name.
						item = new GrowthItem(Convert.ToInt32(growthParams.GetOperand(0).Execute()));
						_growthCollection.Add(string.Empty, item);
						//new: if the growth is not land use specific and the scenario is the active scenario,
						// store the value in the settings itself, so that when the form is loaded later
						// this value can be retrieved without a formula execution
						if (settings.ActiveScenarioOnly)
						{
							settings.GrowthAmount = "" + item.TotalGrowthAmount;
						}
						else
						{
							//store in a scenario-name-based parameter
							settings.GrowthComponentValues[scenarioName] = item.TotalGrowthAmount;
						}
					}
				}
				return;
			} // try
			catch (Exception e)
			{
				string displayStr = "Error creating growth dictionary";
				Allocator5Exception re = new Allocator5Exception(displayStr, e, ecv_ErrorLevel.Critical);
				re.DisplayMessage = displayStr;
				settings.ExceptionThrown = true;
				throw re;
			}
			finally
			{
				if (growthTableCur != null)
				{
					System.Runtime.InteropServices.Marshal.ReleaseComObject(growthTableCur);
				}
			} // finally
		} // CreateGrowthDictionary
		
		#region Virtual Parcels Dictionary methods
		
		/// <summary>
		/// Method for creating Virtual Parcel Dictionary	- No aggregation option.
		/// </summary>
		/// <param name="settings"></param>
		protected override Dictionary<string, AllocationCollection> CreateVirtualParcelsDictionary(Allocator5Settings settings)
		{
			// Creates an empty collection for every pair of subregion and target type, keyed by
			// plain concatenation with no separator, so North and Residential give
			// NorthResidential. Without subregions the key is the target type alone. Each
			// collection starts with zero remaining capacity, and repeated keys are skipped.
			_vpDictionary = new Dictionary<string, AllocationCollection>();
			double totalCapacity = 0;
			string key = string.Empty;
			
			List<string> subregionList;
			if (settings.UseSubregions)
			{
				subregionList = settings.UniqueSubregions;
			}
			else
			{
				subregionList = new List<string>();
				subregionList.Add("");
			}
			try
			{
				string targetType;
				foreach (LandUseInfo lu in landUseCollection)
				{
					targetType = lu.TargetType;
					
					foreach (string subregion in subregionList)
					{
						key = subregion + targetType;
						if (!_vpDictionary.ContainsKey(key))
						{
							AllocationCollection aCol = new AllocationCollection();
							aCol.TotalRemainingCapacity = totalCapacity;
							_vpDictionary.Add(key, aCol);
						} // if
					} // foreach 
				} // foreach
				return _vpDictionary;
			} // try
			catch (Exception e)
			{
				string displayStr = "Error creating virtual parcels dictionary";
				Allocator5Exception re = new Allocator5Exception(displayStr, e, ecv_ErrorLevel.Critical);
				re.DisplayMessage = displayStr;
				settings.ExceptionThrown = true;
				throw re;
			}
		} // CreateVirtualParcelsDictionary()
		
		/// <summary>
		/// Method for creating Virtual Parcel Dictionary	- Aggregation option
		/// </summary>
		/// <param name="settings"></param>
		protected override Dictionary<string, AllocationCollection> CreateVirtualParcelsDictionary(Allocator5Settings settings, List<string> targetTypes)
		{
			// For each target type, gathers the items whose candidate land use equals it, totals
			// their remaining capacity and sorts them by capacity. Spaces in the key become
			// underscores, so Mixed Use is stored as Mixed_Use, although items were matched on the
			// spaced name. Two types that collapse to the same key make Add throw.
			try
			{
				_vpDictionary = new Dictionary<string, AllocationCollection>();
				double minScore = 100;
				double maxScore = 0;
				foreach (string key in targetTypes)
				{
					AllocationCollection aCol = new AllocationCollection();
					double totalCapacity = 0;
					int numProps = 0;
					foreach (AllocationItem allocItem in _allocationCollection)
					{
						if (key == allocItem.CandidateLandUse)
						{
							aCol.Add(allocItem);
							totalCapacity += allocItem.RemainingCapacity;
							if (allocItem.Capacity > 0)
							{
								numProps++;
							}
							if (allocItem.DesirabilityScore < minScore)
							{
								minScore = allocItem.DesirabilityScore;
							}
							if (allocItem.DesirabilityScore > maxScore)
							{
								maxScore = allocItem.DesirabilityScore;
							}
							
						}
					}
					aCol.SortByCapacity();
					aCol.TotalRemainingCapacity = totalCapacity;
					string newKey = string.Empty;
					newKey = key;
					if (newKey.IndexOf(" ") > -1)
					{
						newKey = newKey.Replace(" ", "_");
					}
					_vpDictionary.Add(newKey, aCol);
				}
				return _vpDictionary;
			}
			catch (Exception e)
			{
				string displayStr = "Error creating virtual parcels dictionary";
				Allocator5Exception re = new Allocator5Exception(displayStr, e, ecv_ErrorLevel.Critical);
				re.DisplayMessage = displayStr;
				settings.ExceptionThrown = true;
				throw re;
			}
		} // CreateVirtualParcelsDictionary()
		
		#endregion
		
		#region Field Assignment Methods
		
		/// <summary>
		/// Assigns capacity and desirability fields to allocation item.
		/// </summary>
		/// <param name="settings"></param>
		/// <param name="allocItem"></param>
		/// <param name="landUse"></param>
		protected void SetProperties_CapDesFieldsNames(Allocator5Settings settings, AllocationItem allocItem, string landUse)
		{
			// Picks the land use's own attribute, falling back to the empty-string entry and then
			// to an empty name. When allocation is not land-use specific, the result also becomes
			// the layer-wide pair.
			string df = string.Empty;
			string cf = string.Empty;
			if (settings.CapacityAttributes.ContainsKey(landUse)) 
				cf = settings.CapacityAttributes[landUse];
			else if (settings.CapacityAttributes.ContainsKey(string.Empty)) 
				cf = settings.CapacityAttributes[string.Empty];
			if (settings.DesirabilityAttributes.ContainsKey(landUse)) 
				df = settings.DesirabilityAttributes[landUse];
			else if (settings.DesirabilityAttributes.ContainsKey(string.Empty)) 
				df = settings.DesirabilityAttributes[string.Empty];
			
			if (!settings.LandUseSpecific)
			{
				_allocationLayerCapacityFieldName = cf;
				_allocationLayerDesirabilityFieldName = df;
			}
			allocItem.CapacityFieldName = cf;
			allocItem.DesirabilityFieldName = df;
		} // SetProperties_CapDesFieldsNames()

		/// <summary>
		/// Verifies and sets capacity and desirability fields on allocation item.
		/// </summary>
		/// <param name="settings"></param>
		/// <param name="scenarioName"></param>
		protected override void SetCapAndDesFieldNames(Allocator5Settings settings, string scenarioName)
		{
			// Chooses the capacity and desirability field for every allocation item, or for the
			// whole layer, from the table maps or the formula settings. The empty-string defaults
			// are read together, so a settings object holding that key in only one of the two maps
			// throws here.
			try
			{
				IFeatureClass fClass = Allocator5Utility.GetAllocationLayer(_Analysis.Scenarios[scenarioName], settings.AllocationLayerName).FeatureClass;
				IFeature feature = null;
				string capFieldName = string.Empty;
				string desFieldName = string.Empty;
				if (settings.CapacityAttributes.ContainsKey(string.Empty) || settings.DesirabilityAttributes.ContainsKey(string.Empty))
				{
					capFieldName = settings.CapacityAttributes[string.Empty];
					desFieldName = settings.DesirabilityAttributes[string.Empty];
				}

				if (settings.UseTables)
				{
					if (settings.LandUseSpecific)
					{
						//
						// verify capFieldName is specific to active land use
						//
	
						foreach (AllocationItem allocItem in _allocationCollection)
						{
							// Table path, land-use specific: each table entry is matched against
							// the item's candidate land use when the allocator assigns land uses,
							// or against the feature's own land use value otherwise. When several
							// entries match, the last one wins, and each item costs one feature
							// fetch.
							int fieldIndex = -1;
							feature = fClass.GetFeature(allocItem.FeatureId);
						
							foreach (KeyValuePair<string, string> capKvp in capacityDictionary)
							{
								LandUseInfo lu = landUseCollection[capKvp.Key];

								if (settings.AllocatorAssignsLUs)
								{
									if (lu.Name == allocItem.CandidateLandUse)
									{
										allocItem.CapacityFieldName = capKvp.Value;
									}
								}
								else
								{
									fieldIndex = fClass.FindField(lu.LandUseFieldName);
									if (lu.Name == feature.get_Value(fieldIndex) as string)
									{
										allocItem.CapacityFieldName = capKvp.Value;
									}
								}
							}
							foreach (KeyValuePair<string, string> desKvp in desirabilityDictionary)
							{
								LandUseInfo lu = landUseCollection[desKvp.Key];
								
								if (settings.AllocatorAssignsLUs)
								{
									if (lu.Name == allocItem.CandidateLandUse)
									{
										allocItem.DesirabilityFieldName = desKvp.Value;
									}
								}
								else
								{
									fieldIndex = fClass.FindField(lu.LandUseFieldName);
									if (lu.Name == feature.get_Value(fieldIndex) as string)
									{
										allocItem.DesirabilityFieldName = desKvp.Value;
									}
								}
							}
						}
					}
					else
					{
						// Table path, not land-use specific: the formula's empty-key attributes
						// override the tables when both are set; otherwise the tables' empty-key
						// entries are used.
						if (capFieldName != string.Empty && desFieldName != string.Empty)
						{
							_allocationLayerCapacityFieldName = capFieldName;
							_allocationLayerDesirabilityFieldName = desFieldName;
						}
						else
						{
							_allocationLayerCapacityFieldName = capacityDictionary[string.Empty];
							_allocationLayerDesirabilityFieldName = desirabilityDictionary[string.Empty];
						}
					}
				}

				else 
				{
					// Formula path, not land-use specific: the layer-wide names come straight from
					// the empty-key entries, which stay empty when none were given.
					if (!settings.LandUseSpecific)
					{
						_allocationLayerCapacityFieldName = capFieldName;
						_allocationLayerDesirabilityFieldName = desFieldName;
					}
					else
					{
						if (settings.LandUseSpecific && !settings.UseSubregions)
						{
							// Formula path without subregions: items with a candidate land use
							// take that land use's attributes, and items without one keep what
							// they had. When features carry their own land use, every item takes
							// the empty-key defaults.
							foreach (AllocationItem allocItem in _allocationCollection)
							{
								if (settings.AllocatorAssignsLUs)
								{
									if (allocItem.CandidateLandUse != null)
									{
										allocItem.CapacityFieldName = settings.CapacityAttributes[allocItem.CandidateLandUse];
										allocItem.DesirabilityFieldName = settings.DesirabilityAttributes[allocItem.CandidateLandUse];
									}
								}
								else
								{
									allocItem.CapacityFieldName = capFieldName;
									allocItem.DesirabilityFieldName = desFieldName;
								}
							}
						}
						else if (settings.LandUseSpecific && settings.UseSubregions)
						{
							// Formula path with subregions: the same choice, except that when
							// features carry their own land use the maps are indexed with the
							// feature's value, fetching one feature per item.
							foreach (AllocationItem allocItem in _allocationCollection)
							{
								feature = fClass.GetFeature(allocItem.FeatureId);
								string capField = string.Empty;
								string desField = string.Empty;
								if (settings.AllocatorAssignsLUs)
								{
									if (allocItem.CandidateLandUse != null)
									{
										capField = settings.CapacityAttributes[allocItem.CandidateLandUse];
										desField = settings.DesirabilityAttributes[allocItem.CandidateLandUse];
									}
								}
								else
								{
									int indx = fClass.FindField(settings.AllocationLayerLandUseAttribute);
									string lu = feature.get_Value(indx) as string;
									capField = settings.CapacityAttributes[lu];
									desField = settings.DesirabilityAttributes[lu];
								}
								allocItem.CapacityFieldName = capField;
								allocItem.DesirabilityFieldName = desField;
							}
						}
					}
				}
			} // try
			catch (Exception e)
			{
				string displayStr = "Error setting capacity and desirability field names";
				Allocator5Exception re = new Allocator5Exception(displayStr, e, ecv_ErrorLevel.Critical);
				re.DisplayMessage = displayStr;
				settings.ExceptionThrown = true;
				throw re;
			}
		} // SetCapAndDesFieldNames()
		
		/// <summary>
		/// Assigns allocation, growth, and lookup properties to 
		/// each allocation item.  Used in standard allocation.
		/// </summary>
		/// <param name="settings"></param>
		protected override void SetProperties(Allocator5Settings settings, string scenarioName)
		{
			// Loads capacity, desirability, remaining capacity, land use and subregion from each
			// of the scenario's allocation-layer features into its allocation item. It then
			// removes the items that cannot take growth.
			IFeatureCursor featureCursor = null;
			
			allocationItemsToRemove = new Dictionary<int, AllocationItem>();
			try
			{
				IFeatureClass fClass = Allocator5Utility.GetAllocationLayer(_Analysis.Scenarios[scenarioName], settings.AllocationLayerName).FeatureClass;
				IQueryFilter filter = new QueryFilter();
				// Single quotes in the scenario name are doubled for the where clause, so Town's
				// Edge is matched as 'Town''s Edge'; a null name matches the empty string.
				filter.WhereClause = AnalysisWorkspace.ScenarioFieldName + " = '" + (scenarioName ?? string.Empty).Replace("'", "''") + "'";
				// A recycling cursor reuses one feature object, so every value is read out during
				// that feature's own iteration.
				featureCursor = fClass.Search(filter, true);
				IFeature af = null;
				int scenarioField = fClass.FindField(AnalysisWorkspace.ScenarioFieldName);
				int remCapField = fClass.FindField(settings.AllocationLayerRemainingCapacityAttribute);

				int classValue = -1;
				if (settings.SummarizeByAttribute)
				{
					classValue = fClass.FindField(settings.ClassificationAttribute);
				}

				while ((af = featureCursor.NextFeature()) != null)
				{
					//using feature class IDs so we can update allocation collection with index
					AllocationItem allocItem = new AllocationItem();
					// Lookup by object id; features with no allocation item are skipped.
					allocItem = _allocationCollection.GetItem(af.OID);	//2MM str comparisons is way too slow
					if (allocItem != null)
					{
						if (settings.LandUseSpecific)
						{	
							// Land-use-specific items read the fields named on the item itself, so
							// SetCapAndDesFieldNames must have set those names first.
							int crField = fClass.FindField(allocItem.CapacityFieldName);
							int desField = fClass.FindField(allocItem.DesirabilityFieldName);
							allocItem.Capacity = System.Convert.ToInt32(af.get_Value(crField));
							// With incremental growth, a stored remaining capacity continues the
							// previous run. A null value, or no incremental growth, restarts from
							// full capacity.
							if (settings.IncrementGrowth)
							{
								if (af.get_Value(remCapField) != System.DBNull.Value)
								{
									allocItem.RemainingCapacity = System.Convert.ToInt32(af.get_Value(remCapField));
								}
								else
								{
									allocItem.RemainingCapacity = allocItem.Capacity;
								}
							}
							else
							{
								allocItem.RemainingCapacity = allocItem.Capacity;
							}
							
							allocItem.DesirabilityScore = System.Convert.ToDouble(af.get_Value(desField));
							allocItem.AdjustedDesirabilityScore = allocItem.DesirabilityScore;
							//
							//check to see if there has been a scenario specified
							allocItem.ScenarioName = af.get_Value(scenarioField) as string;
							// Finds the land use whose name equals this feature's value in that
							// land use's attribute. The match sets the item's land use and,
							// depending on aggregation and on who assigns land uses, its candidate
							// land use.
							foreach (LandUseInfo lu in landUseCollection)
							{
								int lookupField = fClass.FindField(lu.LandUseFieldName);
								if (lu.Name == af.get_Value(lookupField) as string)
								{
									allocItem.LandUse = af.get_Value(lookupField) as string;
									
									if (settings.AggregateLUs)	//targettype setting
									{
										// With tables, the aggregation table is scanned again for
										// each matching feature, and the last row naming this land
										// use decides the target type.
										if (settings.UseTables)
										{
											//need to read this in each time, weird
											ITable aggregationTable = settings.TableCollection["Aggregation"] as ITable;									
											ICursor aggregationTableCur =  aggregationTable.Search(null, true);
											IRow aggregationTableRow = null;
											while ((aggregationTableRow = aggregationTableCur.NextRow()) != null)
											{
												if (lu.Name == aggregationTableRow.get_Value(aggregationTableLuIndex) as string)
												{
													allocItem.CandidateLandUse = aggregationTableRow.get_Value(aggregationTableTargetTypeIndex) as string;
												}
											}
										}
										else
										{
											// Without tables, the settings map gives the target
											// type.
											foreach (KeyValuePair<string, string> lKvp in settings.TargetTypesByLandUse)
											{
												if (lKvp.Key == lu.Name)
												{
													string ct = lKvp.Value;
													allocItem.CandidateLandUse = ct;
												}
											}
										}
									}
									else
									{
										// When the allocator assigns land uses, the candidate is
										// left alone here.
										if (!settings.AllocatorAssignsLUs)
										{
											allocItem.CandidateLandUse = af.get_Value(lookupField) as string;
										}
									}
								}
							}
						} // if (settings.LandUseSpecific)
						else
						{
							// Items that are not land-use specific read the layer-wide fields and
							// record those field names on the item.
							int crField;
							int desField;
							//necessary for _allocationLayerCapacityFieldName to work in remaining capacity check
							crField = fClass.FindField(_allocationLayerCapacityFieldName);
							desField = fClass.FindField(_allocationLayerDesirabilityFieldName);
							
							allocItem.CapacityFieldName = _allocationLayerCapacityFieldName;
							allocItem.DesirabilityFieldName = _allocationLayerDesirabilityFieldName;
							allocItem.Capacity = System.Convert.ToInt32(af.get_Value(crField));
							allocItem.DesirabilityScore = System.Convert.ToDouble(af.get_Value(desField));
							allocItem.AdjustedDesirabilityScore = System.Convert.ToDouble(af.get_Value(desField));
							//
							//check to see if there has been a scenario specified
							allocItem.ScenarioName = af.get_Value(scenarioField) as string;
							if (settings.IncrementGrowth)
							{
								if (af.get_Value(remCapField) != System.DBNull.Value)
								{
									allocItem.RemainingCapacity = System.Convert.ToInt32(af.get_Value(remCapField));
								}
								else
								{
									allocItem.RemainingCapacity = allocItem.Capacity;
								}
							}
							else
							{
								allocItem.RemainingCapacity = allocItem.Capacity;
							}
						}
						if (settings.UseSubregions)
						{
							int subregField = fClass.FindField(settings.AllocationLayerSubregionAttribute);
							allocItem.Subregion = System.Convert.ToString(af.get_Value(subregField));
						}
						// Short-circuiting stops the read at index -1 from running when
						// classification is off. Only features whose value equals the current
						// classification value are marked.
						if (settings.SummarizeByAttribute && (af.get_Value(classValue) as string) == settings.CurrentClassificationValue)
						{
							allocItem.ClassificationValue = settings.CurrentClassificationValue;
						}
						// A capacity of 0 or a desirability of exactly -1 excludes the feature.
						// Removal waits until the cursor loop is done, and the dictionary is kept
						// so that CalcTotalGrowth can zero those rows later.
						if (allocItem.Capacity == 0 || allocItem.DesirabilityScore == -1)
						{
							allocationItemsToRemove.Add(allocItem.FeatureId, allocItem);
						}
					} // if 
				} // while
				
				foreach (KeyValuePair<int, AllocationItem> aiRemoval in allocationItemsToRemove)
				{
					AllocationItem allocItem = aiRemoval.Value;
					_allocationCollection.Remove(allocItem);
				} // foreach
				return;
			} // try
			catch (Exception e)
			{
				string displayStr = "Error assigning allocation item properties";
				Allocator5Exception re = new Allocator5Exception(displayStr, e, ecv_ErrorLevel.Critical);
				re.DisplayMessage = displayStr;
				settings.ExceptionThrown = true;
				throw re;
			}
			finally
			{
				if (featureCursor != null)
				{
					System.Runtime.InteropServices.Marshal.ReleaseComObject(featureCursor);
				}
			}
		} // SetProperties()
		
		/// <summary>
		/// Assigns allocation properties and lookup properties to allocation item.
		/// </summary>
		/// <param name="settings"></param>
		/// <param name="allocItem"></param>
		/// <param name="row"></param>
		/// <param name="landUse"></param>
		/// <returns>True if the item can take part in the allocation.</returns>
		protected override bool SetProperties_Values(Allocator5Settings settings, AllocationItem allocItem, IRow row, string landUse)
		{
			// Row-based counterpart of SetProperties, used when allocating on the fly. Field names
			// are resolved as in SetProperties_CapDesFieldsNames, and each value is read only when
			// its column exists. Values pass through DBNullValueCheck with 0 or an empty string as
			// the fallback.
			int fieldIndex = -1;
			
			string deField = string.Empty;
			string crField = string.Empty;
			if (settings.CapacityAttributes.ContainsKey(landUse)) 
				crField = settings.CapacityAttributes[landUse];
			else if (settings.CapacityAttributes.ContainsKey(string.Empty)) 
				crField = settings.CapacityAttributes[string.Empty];
			if (settings.DesirabilityAttributes.ContainsKey(landUse)) 
				deField = settings.DesirabilityAttributes[landUse];
			else if (settings.DesirabilityAttributes.ContainsKey(string.Empty)) 
				deField = settings.DesirabilityAttributes[string.Empty];
			
			if (!settings.LandUseSpecific)
			{
				_allocationLayerCapacityFieldName = crField;
				_allocationLayerDesirabilityFieldName = deField;
			}
			allocItem.CapacityFieldName = crField;
			allocItem.DesirabilityFieldName = deField;
			
			fieldIndex = GetFieldIndexFromDict(row, allocItem.CapacityFieldName);
			if (fieldIndex != -1)
			{
				allocItem.Capacity = System.Convert.ToInt32(Allocator5Utility.DBNullValueCheck(row.get_Value(fieldIndex), 0));
			}
			fieldIndex = GetFieldIndexFromDict(row, allocItem.DesirabilityFieldName);
			if (fieldIndex != -1)
		 	{
				allocItem.DesirabilityScore =  System.Convert.ToDouble(Allocator5Utility.DBNullValueCheck(row.get_Value(fieldIndex), 0));
				allocItem.AdjustedDesirabilityScore = allocItem.DesirabilityScore;
			}
			allocItem.RemainingCapacity = allocItem.Capacity;
			// With incremental growth, the land use's own remaining capacity attribute is used
			// when one exists, otherwise the layer-wide one. Without incremental growth, remaining
			// capacity stays at the full capacity.
			if (settings.IncrementGrowth)
			{
				Dictionary<string, string> lu_remCapAttr = Allocator5Elements.GetRemainingCapacityAttributes(settings);
				string remCapField = settings.AllocationLayerRemainingCapacityAttribute;
				if(lu_remCapAttr.ContainsKey(landUse))
				{
					remCapField = lu_remCapAttr[landUse];
				}
				fieldIndex = GetFieldIndexFromDict(row, remCapField);
				if (fieldIndex != -1)
				{
					allocItem.RemainingCapacity = System.Convert.ToInt32(Allocator5Utility.DBNullValueCheck(row.get_Value(fieldIndex), 0));
				}
			}
			if (settings.UseSubregions)
			{
				fieldIndex = GetFieldIndexFromDict(row, settings.AllocationLayerSubregionAttribute);
				if (fieldIndex != -1)
				{
					allocItem.Subregion = Allocator5Utility.DBNullValueCheck(row.get_Value(fieldIndex), "").ToString();
				}
			}
			// The item is eligible only when its remaining capacity is above 0, its desirability
			// is not -1 and, when subregions are used, its subregion is in the known list. For
			// example, a capacity of 10 with a stored remaining capacity of 0 under incremental
			// growth is rejected.
			allocItem.ScenarioName = _currentScenario;
			return (!(allocItem.RemainingCapacity <= 0) && 
				allocItem.DesirabilityScore != -1 && 
				(!settings.UseSubregions || settings.UniqueSubregions.Contains(allocItem.Subregion)));
		} // SetProperties_Values()

		/// <summary>
		/// Assigns properties to competing land uses - land uses setting.
		/// </summary>
		/// <param name="settings"></param>
		/// <param name="scenarioName"></param>
		protected override void SetCompetingLandUseProperties(Allocator5Settings settings, string scenarioName)
		{
			// Loads values into every candidate child item, one per pair of parcel and candidate
			// land use, keyed by UID string.
			try
			{
				allocationItemsToRemove = new Dictionary<int, AllocationItem>();
				allocationItemsToRemoveByString = new Dictionary<string, AllocationItem>();
				IFeatureClass fClass = Allocator5Utility.GetAllocationLayer(_Analysis.Scenarios[scenarioName], settings.AllocationLayerName).FeatureClass;
				IFeature feature = null;
				Dictionary<string, AllocationItem> aiDict = _allocationCollection.GetChildDictionary();
				int prevId = -1;
				foreach (KeyValuePair<string, AllocationItem> aiKVP in aiDict)
				{
					AllocationItem allocItem = aiKVP.Value;
					// The fetched feature is reused while consecutive children share a feature id,
					// which saves repeated fetches when siblings sit next to each other in the
					// dictionary.
					if (prevId != allocItem.FeatureId)
					{
						feature = null;
					}
					int crField = fClass.FindField(allocItem.CapacityFieldName);
					int desField = fClass.FindField(allocItem.DesirabilityFieldName);
					if (feature == null)
					{
						feature = fClass.GetFeature(allocItem.FeatureId);
						prevId = allocItem.FeatureId;
					}
					allocItem.Capacity = System.Convert.ToInt32(feature.get_Value(crField));
					allocItem.RemainingCapacity = allocItem.Capacity;
					allocItem.DesirabilityScore = System.Convert.ToDouble(feature.get_Value(desField));
					if (settings.UseSubregions)
					{
						int subregField = fClass.FindField(settings.AllocationLayerSubregionAttribute);
						allocItem.Subregion = feature.get_Value(subregField) as string;
					}
					// Children with zero capacity or a desirability of -1 are queued, and they are
					// removed only when virtual parcels are off.
					if (allocItem.Capacity == 0 || allocItem.DesirabilityScore == -1)
					{
						allocationItemsToRemoveByString.Add(allocItem.UIDString, allocItem);
					}
				}
				if (!settings.AssignVirtualParcels)
					foreach (KeyValuePair<string, AllocationItem> aiRemoval in allocationItemsToRemoveByString)
					{
						_allocationCollection.Remove(aiRemoval.Key, aiRemoval.Value);
					}
			}
			catch (Exception e)
			{
				string displayStr = "Error assigning allocation item properties";
				Allocator5Exception re = new Allocator5Exception(displayStr, e, ecv_ErrorLevel.Critical);
				re.DisplayMessage = displayStr;
				settings.ExceptionThrown = true;
				throw re;
			}
		} // SetCompetingLandUseProperties()
		
		#endregion
				
		#region SortByAdjustedDesirability - Method for calling AdjustDesirability and the sort call
		
		/// <summary>
		/// Adjust desirability scores - AllocationItem method.
		/// </summary>
		/// <param name="settings"></param>
		/// <param name="rndSeed">Random number source.</param>
		protected override void AdjustDesirability(Allocator5Settings settings, Random rndSeed)
		{
			// Adjusts each item's desirability using the randomness factor and the shared Random.
			// It tracks the adjusted extremes, which set the sweep range in the virtual parcel
			// methods, and then sorts with SortByCapAndAdjustedDesirability.
			try
			{
				// Non-competing virtual parcels are adjusted and sorted within their own
				// collection; every other mode works on the whole allocation collection. The
				// extremes are folded into whatever values the collection already holds.
				if (settings.AssignVirtualParcels && !settings.VirtualParcelsLandUsesCompete)
				{
					foreach (AllocationCollection aCol in (_vpDictionary as IDictionary).Values)
					{
						foreach (AllocationItem allocItem in aCol)
						{
							allocItem.AdjustDesirabilityScore(settings.RandomnessFactor, rndSeed);
							aCol.MinDesirabilityScore = Math.Min(aCol.MinDesirabilityScore, allocItem.AdjustedDesirabilityScore);
							aCol.MaxDesirabilityScore = Math.Max(aCol.MaxDesirabilityScore, allocItem.AdjustedDesirabilityScore);
						}
						aCol.SortByCapAndAdjustedDesirability();
					}
				}
				else
				{
					foreach (AllocationItem allocItem in _allocationCollection)
					{
						allocItem.AdjustDesirabilityScore(settings.RandomnessFactor, rndSeed);
						_allocationCollection.MinDesirabilityScore = Math.Min(_allocationCollection.MinDesirabilityScore, allocItem.AdjustedDesirabilityScore);
						_allocationCollection.MaxDesirabilityScore = Math.Max(_allocationCollection.MaxDesirabilityScore, allocItem.AdjustedDesirabilityScore);
					}
					_allocationCollection.SortByCapAndAdjustedDesirability();
				}
			} // try
			catch (Exception e)
			{
				string displayStr = "Error adjusting desirability";
				Allocator5Exception re = new Allocator5Exception(displayStr, e, ecv_ErrorLevel.Critical);
				re.DisplayMessage = displayStr;
				settings.ExceptionThrown = true;
				throw re;
			}
		} // AdjustDesirability()
	
		#endregion
	
		#region AllocateGrowth
	
		#region Helper Methods
	
		#region GrowthAmount modification methods
		
		/// <summary>
		/// The first time a key is seen in this scenario run, the item starts with its full total
		/// and is registered. Later calls return it untouched, so remaining growth carries across
		/// items and cycles.
		/// </summary>
		private GrowthItem ResetGrowthAmount(GrowthItem item, string key)
		{
			if (!_scenarioGrowthCollection.Contains(key))
			{
				item.RemainingGrowth = item.TotalGrowthAmount;
				_scenarioGrowthCollection.Add(key, item);
			}
			return item;
		} // ResetGrowthAmount

		/// <summary>
		/// Builds the same growth keys that CreateGrowthDictionary wrote. These are North_RetGrow
		/// for aggregated subregions and North_Retail for plain subregions. Aggregated without
		/// subregions, the key is the target type, such as Residential; otherwise it is the
		/// candidate land use.
		/// </summary>
		private string GetGrowthKey(Allocator5Settings settings, AllocationItem allocItem)
		{
			string key = "";
			if (settings.UseSubregions)
			{
				if (settings.AggregateLUs)
				{
					string target = settings.GrowthAttributesByLandUse[allocItem.CandidateLandUse];	
					key = allocItem.Subregion + "_" + target;
				}
				else
				{
					key = allocItem.Subregion + "_" + allocItem.CandidateLandUse;
				}
			}
			else if (settings.AggregateLUs)
			{
				key = settings.TargetTypesByLandUse[allocItem.CandidateLandUse];
			}
			else
			{
				key = allocItem.CandidateLandUse;
			}
			return key;
		}
		
		/// <summary>
		/// Sets every target's share for this cycle from its total, putting the remainder in cycle
		/// 1. For a total of 10 over 3 cycles the share is 3 with remainder 1, so cycle 1 gets 4
		/// and cycles 2 and 3 get 3 each, adding up to 10. Each cycle's amount replaces the
		/// previous one rather than adding to it.
		/// </summary>
		private void ModifyAllGrowthAmounts(int totalCycles, int currentCycle)
		{
			int remainder = 0;
			foreach (GrowthItem item in _growthCollection.Values)
			{
				remainder = 0;
				int growthPerCycle = Math.DivRem(item.TotalGrowthAmount, totalCycles, out remainder);
				if (remainder > 0)
				{
					//if this is the first cycle, add the remainder in so that
					//there are no partial values.  
					//example: 11 growth amount, 2 cycles -> cycle 1 = 6, cycle 2 = 5
					//
					//dont set the total growth amount, since it needs to keep changing.
					if (currentCycle == 1)
					{
						item.RemainingGrowth = growthPerCycle + remainder;
					}
					else
					{
						item.RemainingGrowth = growthPerCycle;
					}
				}
				else
				{
					item.RemainingGrowth = growthPerCycle;
				}
	   		}
		} // ModifyAllGrowthAmounts
		
		/// <summary>
		/// Same split for a single key, applied at most once per allocation call through
		/// cycleGrowthCollection. The first item of a target sets its share, and later items only
		/// draw it down. With several cycles this overrides the value ResetGrowthAmount set.
		/// </summary>
		private GrowthItem ModifyGrowthAmount(GrowthItem item, string key, int totalCycles, int currentCycle)
		{
			if (!cycleGrowthCollection.Contains(key))
			{
				int remainder = 0;
	   			int growthPerCycle = Math.DivRem(item.TotalGrowthAmount, totalCycles, out remainder);
				if (remainder > 0)
				{
					//if this is the first cycle, add the remainder in so that
					//there are no partial values.  
					//example: 11 growth amount, 2 cycles -> cycle 1 = 6, cycle 2 = 5
					if (currentCycle == 1)
					{
						item.RemainingGrowth = growthPerCycle + remainder;
					}
					else
					{
						item.RemainingGrowth = growthPerCycle;
					}
				}
				else
				{
					item.RemainingGrowth = growthPerCycle;
				}
				cycleGrowthCollection.Add(key, item);
			} // if
			return item;
		} // ModifyGrowthAmount

		#endregion
		
		
		/// <summary>
		/// Assigns allocation, growth, and lookup properties to 
		/// each allocation item.  Used in competing land uses method.
		/// </summary>
		/// <param name="settings"></param>
		protected override  void AssignLandUses(Allocator5Settings settings)
		{
			// Before allocation, gives each parent parcel the values of its first candidate child
			// with positive capacity, in collection order. It then removes the children and any
			// parent queued for removal.
			Dictionary<int, AllocationItem> aiDict = _allocationCollection.GetParentDictionary();
			Dictionary<string, AllocationItem> aiDictString = new Dictionary<string, AllocationItem>();
			allocationItemsToRemove = new Dictionary<int, AllocationItem>();
			AllocationItem parentItem = null;
			
			List<int> usedParentIds = new List<int>();
			
			int parentFeatureId = - 1;	//references parent feature
			foreach (AllocationItem allocItem in _allocationCollection)
			{
				if (allocItem.UIDString != null)
				{
					//compile a hash of everything so we only look up the first occurence of each prop
					string myUID = allocItem.UIDString;
					// Child UIDs start with the parent's feature id followed by an underscore, so
					// 1234_Retail belongs to feature 1234.
					int loc = myUID.IndexOf("_");
					if (loc > -1)
						parentFeatureId = Convert.ToInt32(myUID.Substring(0, loc));
					
					if (parentFeatureId > 0)
					{
						parentItem = aiDict[parentFeatureId];
						// A parent takes values from only one child; a zero-capacity child instead
						// queues the parent for removal.
						if (!usedParentIds.Contains(parentFeatureId))
						{
							//ok to assign child props to parent
							if (allocItem.Capacity > 0)
							{
								if (!settings.AssignVirtualParcels)
								{
									parentItem.AssignedLandUse = allocItem.CandidateLandUse;	
									parentItem.LandUse = allocItem.CandidateLandUse;		//candidate			
								}			
								parentItem.Capacity = allocItem.Capacity;			
								// With incremental growth, the parent keeps its stored remaining
								// capacity.
								if (!settings.IncrementGrowth)
								{	
									parentItem.RemainingCapacity = parentItem.Capacity;  		//candidate
								}		
								parentItem.DesirabilityScore = allocItem.DesirabilityScore;		//candidate	
								parentItem.AdjustedDesirabilityScore = allocItem.DesirabilityScore;
								parentItem.Subregion = allocItem.Subregion;			//candidate

								usedParentIds.Add(parentFeatureId);
							}
							else
							{
								//but if capacity is 0, this parent shouldn't show up at all.
								if (!allocationItemsToRemove.ContainsKey(parentFeatureId))
								{	
									allocationItemsToRemove.Add(parentFeatureId, parentItem);
								}
							}
						}
					}
					//ensure removal of unused candidate properties
					aiDictString.Add(myUID, allocItem);
				}
			}

			// Every child with a UID was collected above. With virtual parcels off they all leave
			// the collection, so the greedy pass works on parents only.
			if (!settings.AssignVirtualParcels)
			{
				foreach (KeyValuePair<string, AllocationItem> aiRemoval in aiDictString)
				{
					_allocationCollection.Remove(aiRemoval.Key, aiRemoval.Value);
				}				
			}

			foreach (KeyValuePair<int, AllocationItem> aiRemoval in allocationItemsToRemove)
			{
				AllocationItem allocItem = aiRemoval.Value;
				_allocationCollection.Remove(allocItem);
			} // foreach
		} // AssignLandUses()
		
		/// <summary>
		/// After a child receives growth, moves the result to its parent. An unassigned parent
		/// takes the child's land use, capacity, desirability and subregion, and its other children
		/// are queued for removal. A child with no growth leaves the parent unassigned, so a later
		/// sibling can claim it.
		/// </summary>
		private void AssignLandUse(Allocator5Settings settings, AllocationItem childItem, int cycle)
		{
			Dictionary<int, AllocationItem> aiDict = _allocationCollection.GetParentDictionary();

			AllocationItem parentItem = null;
			AllocationItem childMatchItem;

			if (childItem.UIDString != null)
			{
				int parentFeatureId = childItem.FeatureId;

				if (parentFeatureId > 0)
				{
					parentItem = aiDict[parentFeatureId];
					// An empty land use marks a parent that no child has claimed yet.
					if (string.IsNullOrEmpty(parentItem.LandUse))
					{
						if (childItem.AllocatedGrowth > 0)
						{
							//ok to assign child props to parent
							if (!settings.AssignVirtualParcels)
							{
								parentItem.AssignedLandUse = childItem.CandidateLandUse;	
								parentItem.LandUse = childItem.CandidateLandUse;		//candidate		
								childItem.LandUse = childItem.CandidateLandUse;	
							}
							parentItem.Capacity = childItem.Capacity;			
							if (!settings.IncrementGrowth)
							{
								parentItem.RemainingCapacity = childItem.RemainingCapacity;	
							}
							parentItem.DesirabilityScore = childItem.DesirabilityScore;
							parentItem.Subregion = childItem.Subregion;
							assignedParents.Add(parentFeatureId);
							//
							//remove other related IDs if they aren't the one that was allocated (removes empty props from table)
							//
							foreach (string relatedItem in parentItem.RelatedUIDs)
							{
								if (relatedItem != childItem.UIDString)
								{
									// Siblings that lost the parcel are stamped with the winning
									// land use and queued for removal, which keeps empty
									// candidates out of the written table.
									childMatchItem = _allocationCollection.GetItem(relatedItem);
									if (childMatchItem != null)
									{
										childMatchItem.LandUse = childItem.LandUse;
										//remove unused child props
										allocationItemsToRemoveByString.Add(childMatchItem.UIDString, childMatchItem);
									}
								}
							}
						}
						else
						{
							// Without growth the parent stays unclaimed.
							parentItem.AssignedLandUse = string.Empty;	
							parentItem.LandUse = string.Empty;//candidate		
						}
						//these should be added even if their capacity is 0 - this is the record of allocation for a specific cycle,
						//not the record for all of them.  Removing these would yield incorrect cycle results in the databases
						parentItem.RemainingCapacityByLanduse[childItem.CandidateLandUse] = childItem.RemainingCapacity;
						parentItem.AllocatedGrowthByCycle[cycle] = childItem.AllocatedGrowth;
					}
					else if (parentItem.LandUse == childItem.LandUse)
					{
						// A parent already holding this child's land use only records the child's
						// remaining capacity and this cycle's growth.
						parentItem.RemainingCapacityByLanduse[childItem.CandidateLandUse] = childItem.RemainingCapacity;
						parentItem.AllocatedGrowthByCycle[cycle] = childItem.AllocatedGrowth;
					}
				}

				// Zero-capacity parents are queued for zeroing, and exhausted children are queued
				// for removal at the end of the pass.
				if (parentItem.Capacity == 0)
				{
					if (!allocationItemsToRemove.ContainsKey(parentFeatureId))
					{	
						allocationItemsToRemove.Add(parentFeatureId, parentItem);
					}
				}
				//ensure removal of empty props
				if (childItem.RemainingCapacity == 0)
				{
					allocationItemsToRemoveByString.Add(childItem.UIDString, childItem);
				}
			}
		} // AssignLandUse
		
		/// <summary>
		/// Returns the growth item for an allocation item, building the same keys as GetGrowthKey.
		/// The table path scans the aggregation table on every call, the last matching row wins,
		/// and no match returns null.
		/// </summary>
		private GrowthItem GetGrowthItem(Allocator5Settings settings, AllocationItem allocItem)
		{
			ICursor aggregationTableCur = null;
			IRow aggregationTableRow = null;
			GrowthItem item = null;
			if (settings.UseSubregions)
			{
				if (settings.AggregateLUs)
				{
					if (settings.UseTables)
					{
						//need to read this in each time, weird
						ITable aggregationTable = _Analysis.Layers[settings.AggregationTable].GetArcLayer() as ITable;									
						aggregationTableCur =  aggregationTable.Search(null, true);
						while ((aggregationTableRow = aggregationTableCur.NextRow()) != null)
						{
							if (aggregationTableRow.get_Value(aggregationTableLuIndex) as string == allocItem.CandidateLandUse)
							{
								string target = aggregationTableRow.get_Value(aggregationTableTargetTypeIndex) as string;
								item = _growthCollection[allocItem.Subregion + "_" + target];
							}
						}
					}
					else
					{
						string target = settings.GrowthAttributesByLandUse[allocItem.CandidateLandUse];	
						item = _growthCollection[allocItem.Subregion + "_" + target];
					}
				}
				else
				{
					item = _growthCollection[allocItem.Subregion + "_" + allocItem.CandidateLandUse];
				}
			} // settings.UseSubregions
			else if (settings.AggregateLUs)
			{
				if (settings.UseTables)
				{
					//need to read this in each time, weird
					ITable aggregationTable = _Analysis.Layers[settings.AggregationTable].GetArcLayer() as ITable;									
					aggregationTableCur =  aggregationTable.Search(null, true);
					while ((aggregationTableRow = aggregationTableCur.NextRow()) != null)
					{
						if (aggregationTableRow.get_Value(aggregationTableLuIndex) as string == allocItem.CandidateLandUse)
						{
							string target = aggregationTableRow.get_Value(aggregationTableTargetTypeIndex) as string;
							item = _growthCollection[target];
						}
					}
				}
				else
				{
					string target;
					foreach (KeyValuePair<string, string> lKvp in settings.TargetTypesByLandUse)
					{
						if (lKvp.Key == allocItem.CandidateLandUse)
						{
							target = lKvp.Value;
							item = _growthCollection[target];
						}
					}
				}
			}
			else
			{
				item = _growthCollection[allocItem.CandidateLandUse];
			}	
			return item;
		} // GetGrowthItem()
		
		/// <summary>
		/// Assigns allocation, growth, and lookup properties to each competing allocation item.
		/// </summary>
		/// <param name="settings"></param>
		/// <param name="allocItem">Child IAllocationItem</param>
		/// <returns>AllocationItem</returns>
		private AllocationItem SetCompetingLandUsePropertiesOld(Allocator5Settings settings, AllocationItem allocItem)
		{
			// Reloads one child's capacity, desirability and subregion from its feature in the
			// active map's scenario, and resets its remaining capacity to full capacity.
			try
			{
				IFeatureClass fClass = Allocator5Utility.GetAllocationLayer(_Analysis.Scenarios[_Analysis.ActiveMapName], settings.AllocationLayerName).FeatureClass;
				IFeature feature = null;

				if (allocItem.FeatureId != -1)
				{
					feature = null;
				}

				int capField = fClass.FindField(allocItem.CapacityFieldName);
				int desField = fClass.FindField(allocItem.DesirabilityFieldName);
				if (feature == null)
				{
					feature = fClass.GetFeature(allocItem.FeatureId);
				}
				allocItem.Capacity = System.Convert.ToInt32(feature.get_Value(capField));
				allocItem.RemainingCapacity = allocItem.Capacity;
				allocItem.DesirabilityScore = System.Convert.ToDouble(feature.get_Value(desField));
				if (settings.UseSubregions)
				{
					int subregField = fClass.FindField(settings.AllocationLayerSubregionAttribute);
					allocItem.Subregion = feature.get_Value(subregField) as string;
				}
				return allocItem;
			}
			catch (Exception e)
			{
				string displayStr = "Error assigning allocation item properties";
				Allocator5Exception re = new Allocator5Exception(displayStr, e, ecv_ErrorLevel.Critical);
				re.DisplayMessage = displayStr;
				settings.ExceptionThrown = true;
				throw re;
			}
		} // SetCompetingLandUsePropertiesOld
	
		#region Assign remaining capacity and classification methods
		
		/// <summary>
		/// Assigns remaining capacity to allocation item.
		/// </summary>
		/// <param name="settings"></param>
		/// <param name="scenarioName"></param>
		protected override void AssignRemainingCapacity(Allocator5Settings settings, string scenarioName)
		{
			// Refreshes each item's remaining capacity from the layer's stored value. Nothing
			// happens when the layer lacks that field, and a null value leaves the item's current
			// value.
			IFeatureCursor featureCursor = null;
			try
			{
				IFeatureClass fClass = Allocator5Utility.GetAllocationLayer(_Analysis.Scenarios[scenarioName], settings.AllocationLayerName).FeatureClass;
				IQueryFilter filter = new QueryFilter();
				filter.WhereClause = AnalysisWorkspace.ScenarioFieldName + " = '" + (scenarioName ?? string.Empty).Replace("'", "''") + "'";
				featureCursor = fClass.Search(filter, true);
				IFeature af = null;
				int scenarioField = fClass.FindField(AnalysisWorkspace.ScenarioFieldName);
				int remCapField = fClass.FindField(settings.AllocationLayerRemainingCapacityAttribute);
		
				if (remCapField > -1)
				{
					while ((af = featureCursor.NextFeature()) != null)
					{
						//using feature class IDs so we can update allocation collection with index
						AllocationItem allocItem = new AllocationItem();
						allocItem = _allocationCollection.GetItem(af.OID);	//2MM str comparisons is way too slow
						if (allocItem != null)
						{
							//check to see if there has been a scenario specified
							allocItem.ScenarioName = af.get_Value(scenarioField) as string;
							if (af.get_Value(remCapField) == System.DBNull.Value)
							{
								continue;
							}
							allocItem.RemainingCapacity = System.Convert.ToInt32(af.get_Value(remCapField));
						}
					} // while
				}
				return;
			} // try
			catch (Exception e)
			{
				string displayStr = "Error assigning remaining capacity to allocation items";
				Allocator5Exception re = new Allocator5Exception(displayStr, e, ecv_ErrorLevel.Critical);
				re.DisplayMessage = displayStr;
				settings.ExceptionThrown = true;
				throw re;
			}
			finally
			{
				if (featureCursor != null)
				{
					System.Runtime.InteropServices.Marshal.ReleaseComObject(featureCursor);
				}
			}
		} // AssignRemainingCapacity()
		
		/// <summary>
		/// Assign classification values pulled from active classification rule.
		/// </summary>
		/// <param name="settings"></param>
		/// <param name="scenarioName"></param>
		protected override void AssignClassificationValues(Allocator5Settings settings, string scenarioName)
		{
			// Marks items whose feature holds the current classification value. It is skipped
			// entirely when that value is empty, classification is off or the attribute is absent,
			// and other items keep whatever value they had.
			IFeatureCursor featureCursor = null;
			try
			{
				if(settings.CurrentClassificationValue != string.Empty)
				{
					IFeatureClass fClass = Allocator5Utility.GetAllocationLayer(_Analysis.Scenarios[scenarioName], settings.AllocationLayerName).FeatureClass;
					IQueryFilter filter = new QueryFilter();
					filter.WhereClause = AnalysisWorkspace.ScenarioFieldName + " = '" + (scenarioName ?? string.Empty).Replace("'", "''") + "'";
					featureCursor = fClass.Search(filter, true);
					IFeature af = null;

					int classValue = -1;
					if (settings.SummarizeByAttribute)
					{
						classValue = fClass.FindField(settings.ClassificationAttribute);
					}
					if (classValue > -1)
					{
						while ((af = featureCursor.NextFeature()) != null)
						{
							//using feature class IDs so we can update allocation collection with index
							AllocationItem allocItem = new AllocationItem();
							allocItem = _allocationCollection.GetItem(af.OID);	//2MM str comparisons is way too slow
							if (allocItem != null)
							{
								if ((af.get_Value(classValue) as string) == settings.CurrentClassificationValue)
								{
									allocItem.ClassificationValue = settings.CurrentClassificationValue;
								}
							}
						} // while
					}
				}
				return;
			} // try
			catch (Exception e)
			{
				string displayStr = "Error assigning classification value";
				Allocator5Exception re = new Allocator5Exception(displayStr, e, ecv_ErrorLevel.Critical);
				re.DisplayMessage = displayStr;
				settings.ExceptionThrown = true;
				throw re;
			}
			finally
			{
				if (featureCursor != null)
				{
					System.Runtime.InteropServices.Marshal.ReleaseComObject(featureCursor);
				}
			}
		} // AssignClassificationValues()
			
		#endregion
		
		#endregion
	
		#region AllocateGrowth()
	
		/// <summary>
		/// Allocates growth to allocation items.
		/// </summary>
		/// <param name="settings"></param>
		/// <param name="cycle"></param>
		/// <returns></returns>
		protected override double AllocateGrowth(Allocator5Settings settings, int cycle)
		{
			// Greedy allocation for one cycle: each item takes as much of its target's remaining
			// growth as its remaining capacity allows. Items are visited in collection order, so
			// the order AdjustDesirability left decides who is served first. Returns the total
			// handed out.
			cycleGrowthCollection = new GrowthItemDictionary();
			
			double totalAllocated = 0;
			try
			{
				int statusBarMaxValue;
				int statusBarValue;
				statusBarMaxValue = InitializeStepProgressBar(_allocationCollection.Count, string.Format("Allocating growth - cycle {0}", cycle.ToString()));
				statusBarValue = 0;
				foreach (AllocationItem allocItem in _allocationCollection)
				{
					GrowthItem item = null;
					string key = string.Empty;
					
					// Land-use-specific growth keys use the item's own land use. Items that are
					// not land-use specific use the subregion, or the empty key for the whole
					// layer.
					if (settings.LandUseSpecific)
					{
						if (settings.UseSubregions)
						{
							if (settings.AggregateLUs)
							{
								string unusedLU = settings.GrowthAttributesByLandUse[allocItem.LandUse];	
								item = _growthCollection[allocItem.Subregion + "_" + unusedLU];
								key = allocItem.Subregion + "_" + item.LandUse;
							}
							else
							{
								item = _growthCollection[allocItem.Subregion + "_" + allocItem.LandUse];
								key = allocItem.Subregion + "_" + allocItem.LandUse;
							}
						}
						else if (settings.AggregateLUs)
						{
							item = _growthCollection[settings.TargetTypesByLandUse[allocItem.LandUse]];
							key = item.LandUse;
						}
						else
						{
							item = _growthCollection[allocItem.LandUse];
							key = allocItem.LandUse;
						}
					}
					else
					{
						if (settings.UseSubregions)
						{
							item = _growthCollection[allocItem.Subregion];
							key = allocItem.Subregion;
						}
						else
						{
							item = _growthCollection[string.Empty];
						}
					}
					if (item != null)
					{
						item = ResetGrowthAmount(item, key);
					}
					//modify growth amounts if multiple allocation cycles
					if (settings.Cycles > 1)
					{
						item = ModifyGrowthAmount(item, key, settings.Cycles, cycle);
					}
					
					// Example: a target of 50 meets a first item with remaining capacity 20, which
					// takes 20 and leaves 30. The next item, with 40 remaining, takes 30 and
					// leaves 0, and every later item gets 0. An item whose capacity exceeds its
					// remaining capacity, as after an earlier incremental run, takes only what
					// remains.
					if (item.RemainingGrowth != 0 && allocItem.RemainingCapacity > 0)
					{
						if (allocItem.RemainingCapacity < item.RemainingGrowth)
						{
							if (allocItem.Capacity <= allocItem.RemainingCapacity)
							{
								allocItem.AllocatedGrowth = allocItem.Capacity;
							}
							else
							{
								allocItem.AllocatedGrowth = allocItem.RemainingCapacity;
							}
						}
						else
						{
							allocItem.AllocatedGrowth = item.RemainingGrowth;
						}
						allocItem.RemainingCapacity = allocItem.RemainingCapacity - allocItem.AllocatedGrowth;
						item.RemainingGrowth = item.RemainingGrowth - allocItem.AllocatedGrowth;
					}
					else
					{
						allocItem.AllocatedGrowth = 0;
					}
					totalAllocated += allocItem.AllocatedGrowth;
					StepProgressBar(statusBarMaxValue, ref statusBarValue);
				}
				return totalAllocated;
			} // try
			catch (Exception e)
			{
				string displayStr = "Error allocating growth";
				Allocator5Exception re = new Allocator5Exception(displayStr, e, ecv_ErrorLevel.Critical);
				re.DisplayMessage = displayStr;
				settings.ExceptionThrown = true;
				throw re;
			}
			finally
			{
				// The per-cycle record is discarded so that the next cycle splits targets again.
				if (cycleGrowthCollection != null)
				{
					cycleGrowthCollection.Clear();
					cycleGrowthCollection = null;
				}
				if (_statusBar != null)
					_statusBar.HideProgressBar();
			}
		} // AllocateGrowth()
		
		/// <summary>
		/// Allocates growth to allocation items with competing land uses.
		/// </summary>
		/// <param name="settings"></param>
		/// <param name="cycle"></param>
		/// <returns></returns>
		protected override double AllocateGrowthToCompetingLandUses(Allocator5Settings settings, int cycle)
		{
			// Greedy pass over candidate children: each child with a UID and remaining capacity
			// draws from its candidate land use's target, and AssignLandUse then settles its
			// parent. Children of a parent already assigned another land use are skipped.
			cycleGrowthCollection = new GrowthItemDictionary();
			assignedParents = new List<int>();
			allocationItemsToRemoveByString = new Dictionary<string, AllocationItem>();
			allocationItemsToRemove = new Dictionary<int, AllocationItem>();

			double totalAllocated = 0;
			ICursor cursorUpdateFeature = null;
			try
			{
				int statusBarValue = 0;
				int statusBarMaxValue = InitializeStepProgressBar(_allocationCollection.Count, string.Format("Allocating growth - cycle {0}", cycle.ToString()));
				foreach (AllocationItem allocItem in _allocationCollection)
				{	//if (empty uid or rem cap) || (has been allocated & candidate lu = assigned lu)
					if (!String.IsNullOrEmpty(allocItem.UIDString) && allocItem.RemainingCapacity > 0)
					{
						// A parent in assignedParents accepts only children whose candidate equals
						// the item's land use.
						if (!(assignedParents.Contains(allocItem.FeatureId)) || allocItem.CandidateLandUse == allocItem.LandUse)
						{
							GrowthItem item = null;
							string key = string.Empty;
							// Keys follow the candidate land use rather than the item's land use,
							// matching GetGrowthKey.
							if (settings.UseSubregions)
							{
								if (settings.AggregateLUs)
								{
									string lu = settings.GrowthAttributesByLandUse[allocItem.CandidateLandUse];
									item = _growthCollection[allocItem.Subregion + "_" + lu];
									key = allocItem.Subregion + "_" + item.LandUse;
								}
								else
								{
									item = _growthCollection[allocItem.Subregion + "_" + allocItem.CandidateLandUse];
									key = allocItem.Subregion + "_" + allocItem.CandidateLandUse;
								}
							}
							else if (settings.AggregateLUs)
							{
								item = _growthCollection[settings.TargetTypesByLandUse[allocItem.CandidateLandUse]];
								key = item.LandUse;
							}
							else
							{
								item = _growthCollection[allocItem.CandidateLandUse];
								key = allocItem.CandidateLandUse;
							}
							if (item != null)
							{
								item = ResetGrowthAmount(item, key);
							}
							
							//modify growth amounts if multiple allocation cycles
							if (settings.Cycles > 1)
							{
								item = ModifyGrowthAmount(item, key, settings.Cycles, cycle);
							}

							// Same allocation rule as AllocateGrowth; remaining capacity was
							// already checked above.
							if (item.RemainingGrowth != 0)	// There is remaining growth
							{
								if (allocItem.RemainingCapacity < item.RemainingGrowth)
								{
									if (allocItem.Capacity <= allocItem.RemainingCapacity)
									{
										allocItem.AllocatedGrowth = allocItem.Capacity;
									}
									else
									{
										allocItem.AllocatedGrowth = allocItem.RemainingCapacity;
									}
								}
								else
								{
									allocItem.AllocatedGrowth = item.RemainingGrowth;
								}
								allocItem.RemainingCapacity = allocItem.RemainingCapacity - allocItem.AllocatedGrowth;
								item.RemainingGrowth = item.RemainingGrowth - allocItem.AllocatedGrowth;
							}
							else
							{
								allocItem.AllocatedGrowth = 0;
							}
							totalAllocated += allocItem.AllocatedGrowth;
							// Settled immediately, so later children of the same parcel see its
							// assignment.
							AssignLandUse(settings, allocItem, cycle);
						}
					}
					StepProgressBar(statusBarMaxValue, ref statusBarValue);
				}
				// Queued children leave the collection only after the loop, so it is not changed
				// while being enumerated. Queued parents stay in allocationItemsToRemove for
				// CalcTotalGrowth, which zeroes those rows.
				foreach (KeyValuePair<string, AllocationItem> aiRemoval in allocationItemsToRemoveByString)
				{
					_allocationCollection.Remove(aiRemoval.Key, aiRemoval.Value);
				}			
				
				return totalAllocated;
			} // try
			catch (Exception e)
			{
				string displayStr = "Error allocating growth";
				Allocator5Exception re = new Allocator5Exception(displayStr, e, ecv_ErrorLevel.Critical);
				re.DisplayMessage = displayStr;
				settings.ExceptionThrown = true;
				throw re;
			}
			finally
			{
				if (cycleGrowthCollection != null)
				{
					cycleGrowthCollection.Clear();
					cycleGrowthCollection = null;
				}
				
				if (cursorUpdateFeature != null)
				{
					System.Runtime.InteropServices.Marshal.ReleaseComObject(cursorUpdateFeature);
				}
				if (_statusBar != null)
					_statusBar.HideProgressBar();
			}
		} // AllocateGrowthToCompetingLandUses()
		
		/// <summary>
		/// Allocates growth to large Virtual Parcels with aggregation setting on.
		/// </summary>
		/// <param name="settings"></param>
		/// <param name="cycle"></param>
		protected override void AllocateGrowthToVirtualParcels(Allocator5Settings settings, int cycle)
		{
			// Allocates each virtual parcel collection's target growth by sweeping a threshold
			// down through the adjusted desirability range, so higher-scoring items receive their
			// share first. It then rounds shares to whole units and tops up any shortfall.
			cycleGrowthCollection = new GrowthItemDictionary();
			int statusBarMaxValue;
			int statusBarValue = 0;
			
			string subregion = string.Empty;
			string lu = string.Empty;
			
			GrowthItem currentItem;
			
			double probability;						//probability for current number of standard deviations
			try
			{
				// if randomnessFactor not specified, use the defaut randomnessFactor of 1
				int randomnessFactor = 1;
				// A randomness below 1 becomes 1, which also keeps the divisions by
				// randomnessFactor below away from zero.
				if (settings.RandomnessFactor > 0)
					randomnessFactor = settings.RandomnessFactor;
				
				AllocationCollection virtualParcels;
				ICursor landUseCursor = null;
				IRow landUseRow = null;
				foreach (KeyValuePair<string, AllocationCollection> item in _vpDictionary)
				{
					virtualParcels = item.Value;
					if (virtualParcels.Count > 0 && virtualParcels.TotalRemainingCapacity > 0)
					{
						// The first item's subregion and land use name the collection's growth
						// target.
						AllocationItem sampleItem = virtualParcels.GetItemByIndex(0);
						subregion = sampleItem.Subregion;
						lu = sampleItem.LandUse;
						currentItem = null;

						string growthKey = string.Empty;
						if (settings.AggregateLUs)
						{
							// When aggregated, the land use becomes its target type. With tables,
							// the aggregation table gives the final key, the last matching row
							// wins, and its cursor is released at once.
							lu = settings.TargetTypesByLandUse[lu];
							if (settings.UseTables)
							{
								ITable aggregationTable = _Analysis.Layers[settings.AggregationTable].GetArcLayer() as ITable;
								landUseCursor = aggregationTable.Search(null, true);
								while ((landUseRow = landUseCursor.NextRow()) != null)
								{
									if (settings.UseSubregions)
									{
										if (landUseRow.get_Value(aggregationTableLuIndex) as string == lu)
										{
											growthKey = subregion + "_" + landUseRow.get_Value(aggregationTableTargetTypeIndex);
										}
									}
									else
									{
										if (landUseRow.get_Value(aggregationTableLuIndex) as string == lu)
										{
											growthKey = landUseRow.get_Value(aggregationTableTargetTypeIndex) as string;
										}
									}
								}
								if (landUseCursor != null)
								{
									System.Runtime.InteropServices.Marshal.ReleaseComObject(landUseCursor);
									landUseCursor = null;
								}
							}
							else
							{
								if (settings.UseSubregions)
								{
									growthKey = subregion + "_" + lu;
								}
								else
								{
									growthKey = lu;
								}
							}
						}
						else
						{
							if (settings.UseSubregions)
							{
								growthKey = subregion + "_" + lu;
							}
							else
							{
								growthKey = lu;
							}
						}
										
						// The growth item is registered on first use and, when there are several
						// cycles, split for this cycle.
						currentItem = _growthCollection[growthKey];
						currentItem = ResetGrowthAmount(currentItem, growthKey);

						//modify growth amounts if multiple allocation cycles
						if (settings.Cycles > 1)
						{
							currentItem = ModifyGrowthAmount(currentItem, growthKey, settings.Cycles, cycle);
						}
						string statusBarText;
						if (settings.UseSubregions)
						{
							statusBarText = string.Format("Allocating large feature growth - {0}, subregion {1}, cycle {2}", lu, subregion, cycle.ToString());
						}
						else
						{
							statusBarText = string.Format("Allocating large feature growth - {0}, cycle {1}", lu, cycle.ToString());
						}
						// If the target needs at least everything left, every item is filled to
						// its remaining capacity and no sweep runs.
						if (currentItem.RemainingGrowth >= virtualParcels.TotalRemainingCapacity)
						{
							statusBarValue = 0;
							statusBarMaxValue = InitializeStepProgressBar(virtualParcels.Count, statusBarText);
							foreach (AllocationItem vPCItem in virtualParcels)
							{
								vPCItem.AllocatedGrowthByCycle[cycle] = vPCItem.RemainingCapacity;
								currentItem.RemainingGrowth = currentItem.RemainingGrowth - vPCItem.RemainingCapacity;
								vPCItem.RemainingCapacity = 0;
								#region StatusBar
								StepProgressBar(statusBarMaxValue, ref statusBarValue);
								#endregion
							}	// foreach
							_statusBar.HideProgressBar();
							virtualParcels.TotalRemainingCapacity = 0;
						}
						else if (currentItem.RemainingGrowth > 0)
						{
							//step over the adjusted desirability score range
							double startNumStdDev = 
								Math.Floor(virtualParcels.MaxDesirabilityScore + (3 * randomnessFactor));
							double endNumStdDev =
								Math.Ceiling(virtualParcels.MinDesirabilityScore - (3 * randomnessFactor));
							// The sweep runs from floor(max + 3r) down to ceil(min - 3r). When r
							// is above 1, wide ranges use bigger steps, and a step larger than r
							// is reduced by one. With r = 2 and scores from 10 to 90, the range
							// runs from 96 down to 4, 92 wide, so the step is 2; a range 150 wide
							// gives 3, reduced to 2.
							int stepFactor = 1;
							int numRange = Convert.ToInt32(startNumStdDev - endNumStdDev);
							if (randomnessFactor > 1 && numRange > 50)
							{
								if (numRange < 100)
									stepFactor = 2;
								else
									stepFactor = 3;
							}
							if (stepFactor > randomnessFactor)
							{
								stepFactor -= 1;
							}
							double targetGrowth = currentItem.RemainingGrowth;
							double currentTargetGrowth = 0;
							double currentGrowth = 0;
							statusBarValue = 0;
							statusBarMaxValue = InitializeStepProgressBar(Convert.ToInt32(numRange / stepFactor), statusBarText);
							// probability holds the current threshold. Each pass gives every item
							// with room the growth its share gained since the previous threshold.
							probability = startNumStdDev;
							while (probability >= endNumStdDev)
							{
								if (currentItem.RemainingGrowth <= 0)
								{
									break;
								}
								statusBarValue = 0;
								foreach (AllocationItem aItem in virtualParcels)
								{
									if (aItem.RemainingCapacity > 0)
									{
										if (currentItem.RemainingGrowth <= 0)
											break;
										currentGrowth = 0;
										currentTargetGrowth = 0;
										
										// The last step hands out all remaining capacity so that
										// the sweep can finish the target.
										if (probability < endNumStdDev + stepFactor)
										{
											currentGrowth = aItem.RemainingCapacity;
											currentTargetGrowth = 0;
											
										}
										else
										{
											double adjustedDesirabilityScore = aItem.AdjustedDesirabilityScore;
											try
											{
												// The share at this threshold comes from Phi of the
												// distance between threshold and score, measured in
												// units of r. If Phi fails, the previous share is
												// kept and the step adds nothing.
												currentTargetGrowth = (Allocator5Utility.Phi(
														(probability - adjustedDesirabilityScore) / 
														randomnessFactor));
											}
											catch (Exception)
											{
												currentTargetGrowth = aItem.PreviousProbability;
											}
											// Growth is the drop in share times capacity, rounded
											// to 3 places. For example, a share falling from 0.98
											// to 0.93 on a capacity of 100 gives 5 units.
											currentGrowth = 
												System.Math.Round((aItem.PreviousProbability - currentTargetGrowth) * aItem.Capacity, 3);
										}
										if (currentGrowth > 0)
										{
											// Capped by the target's remaining growth and by the
											// item's remaining capacity.
											if (currentGrowth > currentItem.RemainingGrowth)
											{
												currentGrowth = currentItem.RemainingGrowth;
											}
											if (currentGrowth > aItem.RemainingCapacity)
											{
												//within the allowable missing attribute cases
												//and rounding to 3 decimal places
												currentGrowth = aItem.RemainingCapacity;
											}
											aItem.AllocatedGrowthByCycle[cycle] += currentGrowth;

											aItem.RemainingCapacity -= currentGrowth;
											aItem.PreviousProbability = currentTargetGrowth;
											currentItem.RemainingGrowth -= currentGrowth;
											virtualParcels.TotalRemainingCapacity -= currentGrowth;
											// Stops the pass over this collection once it is full.
											if (virtualParcels.TotalRemainingCapacity <= 0)
											{
												break;
											}
										}
									}
								} // foreach
								
								#region StatusBar
								StepProgressBar(statusBarMaxValue, ref statusBarValue);
								#endregion

								probability -= stepFactor;
							} // while
							
							//round the allocated growth to whole units
							double totalAllocatedTest = targetGrowth;
							foreach (AllocationItem aItem in virtualParcels)
							{
								currentGrowth = aItem.AllocatedGrowthByCycle[cycle];
								int roundedGrowth;
								if (totalAllocatedTest > currentGrowth)
								{
									roundedGrowth = Convert.ToInt32(currentGrowth);
									if (currentGrowth > 0 && roundedGrowth == 0 && aItem.RemainingCapacity >= (1 - currentGrowth))
									{
										roundedGrowth = 1;
									}
								}
								else
								{
									roundedGrowth = Convert.ToInt32(totalAllocatedTest);
								}
								aItem.AllocatedGrowthByCycle[cycle] = roundedGrowth;
								aItem.RemainingCapacity = aItem.RemainingCapacity + currentGrowth - roundedGrowth;
								virtualParcels.TotalRemainingCapacity = 
									virtualParcels.TotalRemainingCapacity + currentGrowth - roundedGrowth;
								totalAllocatedTest -= roundedGrowth;
								aItem.ResetPreviousPercent();
							}
							
							//just in case growth is less - bump it back up to the desired growth amount
							while(totalAllocatedTest > 0 && virtualParcels.TotalRemainingCapacity > 0)
							{
								// One unit per item with room, round after round, until the
								// rounded total reaches the target or the capacity runs out.
								foreach (AllocationItem aItem in virtualParcels)
								{
									if (totalAllocatedTest <= 0)
									{
										break;
									}
									if (virtualParcels.TotalRemainingCapacity <= 0)
									{
										break;
									}
									if (aItem.RemainingCapacity > 0)
									{
										aItem.AllocatedGrowthByCycle[cycle] += 1;
										aItem.RemainingCapacity -= 1;
										totalAllocatedTest -= 1;
										virtualParcels.TotalRemainingCapacity -= 1;
									}		
								} // foreach
							} // while
						} // if there is remaining growth to allocate
						currentItem = null;
					} // if there are items left in the collection that are marked for the candidate type
				}	// foreach
				return;
			} // try
			catch (Exception e)
			{
				string displayStr = "Error allocating growth to virtual parcels";
				Allocator5Exception re = new Allocator5Exception(displayStr, e, ecv_ErrorLevel.Critical);
				re.DisplayMessage = displayStr;
				settings.ExceptionThrown = true;
				throw re;
			}
			finally
			{
				if (_statusBar != null)
					_statusBar.HideProgressBar();
			}
		} // AllocateGrowthToVirtualParcels()
		
		/// <summary>
		/// Allocates growth to large Virtual Parcels with aggregation and land uses compete setting on.
		/// </summary>
		/// <param name="settings"></param>
		/// <param name="cycle"></param>
		protected override void AllocateGrowthToVirtualParcels_Competing(Allocator5Settings settings, int cycle)
		{
			// Competing version, working over the whole allocation collection. All targets share
			// one sweep, and sibling children of a parcel draw on one shared RemainingPercent, so
			// competing land uses cannot together exceed the parcel. Afterwards growth is rounded,
			// overcommitted parcels are trimmed and leftovers are placed unit by unit.
			int statusBarMaxValue;
			int statusBarValue = 0;
			
			string growthKey = string.Empty;
			GrowthItem currentItem = null;
			
			double probability;						//probability for current number of standard deviations
			try
			{
				// if randomnessFactor not specified, use the defaut randomnessFactor of 1
				int randomnessFactor = 1;
				if (settings.RandomnessFactor > 0)
					randomnessFactor = settings.RandomnessFactor;
				
				string statusBarText = string.Format("Allocating large feature growth, cycle {0}", cycle.ToString());
				//
				// set the growth for this cycle by growth amount remaining / number of cycles remaining
				//
				if (settings.Cycles > 1)
				{	
					// Per-cycle shares are set for every target up front, because the sweep
					// reaches targets in no fixed order.
					ModifyAllGrowthAmounts(settings.Cycles, cycle);
				}
				//compile a list of all growth targets that still have growth to allocate
				Dictionary<string, double> tempRemGrowthDict = new Dictionary<string, double>();
				// tempRemGrowthDict keeps each target's cycle budget for the rounding, trimming
				// and top-up phases. remGrowthTargets lists the targets still open, and the sweep
				// stops when it is empty.
				ArrayList remGrowthTargets = new ArrayList();
				foreach (string key in _growthCollection.Keys)
				{
					tempRemGrowthDict[key] = _growthCollection[key].RemainingGrowth;
					if ((tempRemGrowthDict[key]) > 0)
					{
						remGrowthTargets.Add(key);
					}
				} 
								
				// Same range and step rules as the non-competing sweep, applied to the whole
				// collection's adjusted desirability extremes.
				double startNumStdDev = Math.Floor(_allocationCollection.MaxDesirabilityScore + (3 * randomnessFactor));
				double endNumStdDev = Math.Ceiling(_allocationCollection.MinDesirabilityScore - (3 * randomnessFactor));
				int stepFactor = 1;
				int numRange = Convert.ToInt32(startNumStdDev - endNumStdDev);
				if (randomnessFactor > 1 && numRange > 50)
				{
					if (numRange < 100)
						stepFactor = 2;
					else
						stepFactor = 3;
				}
				if (stepFactor > randomnessFactor)
				{
					stepFactor -= 1;
				}
				double currentGrowth = 0;
				double currentTargetGrowth = 0;
				statusBarValue = 0;
				statusBarMaxValue = InitializeStepProgressBar(Convert.ToInt32(numRange / stepFactor), statusBarText);
				probability = startNumStdDev;
				while (probability >= endNumStdDev)
				{
					if (remGrowthTargets.Count == 0)
					{
						break;
					}
					foreach (AllocationItem aItem in _allocationCollection)
					{
						if (remGrowthTargets.Count == 0)
						{
							break;
						}
						// Only children with remaining capacity and an unused share of their
						// parcel take part.
						if (!String.IsNullOrEmpty(aItem.UIDString) && aItem.RemainingCapacity > 0 && aItem.RemainingPercent > 0)
						{
							growthKey = GetGrowthKey(settings, aItem);
							currentItem = _growthCollection[growthKey];
							
							if (currentItem.RemainingGrowth > 0)
							{
								currentGrowth = 0;
								currentTargetGrowth = 0;
								if (probability < endNumStdDev + stepFactor)
								{
									currentGrowth = aItem.RemainingCapacity;
									// On the last step a child may take at most its parcel's
									// unused share of its own capacity; with RemainingPercent 0.4
									// and a capacity of 50, that is at most 20.
									if (((double)(currentGrowth / aItem.Capacity)) > (aItem.RemainingPercent))
									{
										currentGrowth = Math.Max(aItem.RemainingPercent * aItem.Capacity, 0);
									}
									currentGrowth = System.Math.Round(currentGrowth, 3);
									currentTargetGrowth = 0;
								}
								else
								{
									try
									{
										currentTargetGrowth = (Allocator5Utility.Phi(
												(probability - aItem.AdjustedDesirabilityScore) / randomnessFactor));
									}
									catch (Exception)
									{
										currentTargetGrowth = aItem.PreviousProbability;
									}
									// The share gained is capped by the parcel's unused share
									// before it is turned into units.
									double tmpGrowth = aItem.PreviousProbability - currentTargetGrowth;
									if (tmpGrowth > aItem.RemainingPercent)
										tmpGrowth = Math.Max(aItem.RemainingPercent, 0);
									currentGrowth = System.Math.Round(tmpGrowth * aItem.Capacity, 3);
								}
								if (currentGrowth > 0)
								{
									if (currentGrowth > currentItem.RemainingGrowth)
									{
										currentGrowth = currentItem.RemainingGrowth;
									}
									if (currentGrowth > aItem.RemainingCapacity)
									{
										currentGrowth = aItem.RemainingCapacity;
									}
									#region PercentCalcs
									//decrease remaining growth percent by the 1/capacity...the next time around, there will be less growth to allocate
									double perGrowth = System.Math.Round(((double)(currentGrowth  / aItem.Capacity)), 5);
									#endregion
									
									aItem.AllocatedGrowthByCycle[cycle] += currentGrowth;

									aItem.RemainingCapacity -= currentGrowth;
									aItem.PreviousProbability = currentTargetGrowth;
									// The parcel's unused share drops by the fraction of this
									// child's capacity just used, rounded to 5 places, and every
									// sibling gets the same share. For example, 20 units on a
									// capacity of 100 lowers 0.6 to 0.4 for all of them.
									aItem.RemainingPercent -= perGrowth;
									//update related for other cycles
									foreach (string related in aItem.RelatedUIDs)
									{
										AllocationItem evenItem = _allocationCollection.GetItem(related);
										evenItem.RemainingPercent = aItem.RemainingPercent;
									}
									currentItem.RemainingGrowth -= currentGrowth;
									_allocationCollection.TotalRemainingCapacity -= currentGrowth;
									if (_allocationCollection.TotalRemainingCapacity <= 0)
									{
										break;
									}
								}
							}
							else
							{
								// A target with no growth left is closed.
								if (remGrowthTargets.Contains(growthKey))
								{
									remGrowthTargets.Remove(growthKey);
								}
							}
						}
					} // foreach
					
					#region StatusBar
					StepProgressBar(statusBarMaxValue, ref statusBarValue);
					#endregion

					probability -= stepFactor;
				} // while
				
				//round the allocated growth to whole units
				foreach (AllocationItem aItem in _allocationCollection)
				{
					// Same whole-unit rounding as the non-competing method, with each target's
					// cycle budget in tempRemGrowthDict as the limit.
					growthKey = GetGrowthKey(settings, aItem);
					
					currentGrowth = aItem.AllocatedGrowthByCycle[cycle];
					int potentialAllocatedGrowth;
					if (tempRemGrowthDict[growthKey] > currentGrowth)
					{
						potentialAllocatedGrowth = Convert.ToInt32(currentGrowth);
						if (currentGrowth > 0 && potentialAllocatedGrowth == 0 && aItem.RemainingCapacity >= (1 - currentGrowth))
						{
							potentialAllocatedGrowth = 1;
						}
					}
					else
					{
						potentialAllocatedGrowth = Convert.ToInt32(tempRemGrowthDict[growthKey]);
					}
					aItem.AllocatedGrowthByCycle[cycle] = potentialAllocatedGrowth;
					aItem.RemainingCapacity = aItem.RemainingCapacity + currentGrowth - potentialAllocatedGrowth;
					_allocationCollection.TotalRemainingCapacity =
						_allocationCollection.TotalRemainingCapacity + currentGrowth - potentialAllocatedGrowth;
					tempRemGrowthDict[growthKey] -= potentialAllocatedGrowth;
					aItem.ResetPreviousPercent();
				}
				
				ArrayList checkList = new ArrayList();
				
				double relatedGrowthPercent;
				bool stillBad = true;
	
				foreach (AllocationItem aItem in _allocationCollection)
				{
					// Trimming, done once per parcel: the shares used in earlier runs and cycles
					// and in this cycle are summed over the item and its siblings. While the sum
					// exceeds 1, one unit at a time is taken back and returned to its target's
					// budget. Units come first from siblings, in reverse capacity and desirability
					// order, then from the item.
					if (!checkList.Contains(aItem.FeatureId))
					{
						AllocationCollection similarItems = new AllocationCollection();
						double targetPrevAdjustedGrowth = 0;
						double targetCurAdjustedGrowth = 0;
						
						// Used share is growth divided by capacity. For example, capacity 100 with
						// 0.6 used earlier and 30 units now gives 0.9; a sibling of capacity 50
						// with 10 units adds 0.2, so 1.1 must come down, and each sibling unit
						// removed lowers it by 0.02.
						targetPrevAdjustedGrowth = aItem.PreviousGrowth / aItem.Capacity;
						for (int loopCycle = 1; loopCycle < cycle; loopCycle++)
						{
							targetPrevAdjustedGrowth += aItem.AllocatedGrowthByCycle[loopCycle] / aItem.Capacity;
						}
						targetCurAdjustedGrowth = aItem.AllocatedGrowthByCycle[cycle] / aItem.Capacity;
						
						foreach (string relatedId in aItem.RelatedUIDs)
						{
							AllocationItem relatedItem = _allocationCollection.GetItem(relatedId);
							similarItems.Add(relatedId, relatedItem);
							
							targetPrevAdjustedGrowth += relatedItem.PreviousGrowth / relatedItem.Capacity;
							for (int loopCycle = 1; loopCycle < cycle; loopCycle++)
							{
								targetPrevAdjustedGrowth += relatedItem.AllocatedGrowthByCycle[loopCycle] / relatedItem.Capacity;
							}
							
							targetCurAdjustedGrowth += relatedItem.AllocatedGrowthByCycle[cycle] / relatedItem.Capacity;
						}
						bool sortedByCapacity = true;
						stillBad = true;
						while ((((targetPrevAdjustedGrowth + targetCurAdjustedGrowth)) > 1) && stillBad)
						{
							stillBad = false;
							if (sortedByCapacity)
							{
								// Sorted once per parcel, then reversed, before any units are
								// taken back.
								similarItems.SortByCapAndAdjustedDesirability();
								similarItems.ReverseSort();
								sortedByCapacity = false;
							}
							foreach (AllocationItem sItem in similarItems)
							{
								if (sItem.AllocatedGrowthByCycle[cycle] > 0)
								{
									stillBad = true;
									sItem.AllocatedGrowthByCycle[cycle] -= 1;
									sItem.RemainingCapacity += 1;
									tempRemGrowthDict[GetGrowthKey(settings, sItem)] += 1;
									_allocationCollection.TotalRemainingCapacity += 1;
									targetCurAdjustedGrowth -= 1d / sItem.Capacity;
									if (((targetPrevAdjustedGrowth + targetCurAdjustedGrowth)) <= 1)
									{
										break;
									}
								}
							}
							if (((targetPrevAdjustedGrowth + targetCurAdjustedGrowth)) > 1 && aItem.AllocatedGrowthByCycle[cycle] > 0)
							{
								stillBad = true;
								aItem.AllocatedGrowthByCycle[cycle] -= 1;
								aItem.RemainingCapacity += 1;
								_allocationCollection.TotalRemainingCapacity += 1;
								tempRemGrowthDict[GetGrowthKey(settings, aItem)] += 1;
								targetCurAdjustedGrowth -= 1d / aItem.Capacity;
							}
						}
						// The parcel's unused share becomes 1 minus the final sum, rounded to 5
						// places. Each child's remaining capacity is that share of its own
						// capacity, floored and never negative: 0.1 gives 10 on a capacity of 100
						// and 5 on a capacity of 50.
						relatedGrowthPercent = System.Math.Round(
												(double)(1 - ((targetPrevAdjustedGrowth + targetCurAdjustedGrowth)))
												, 5);
						aItem.RemainingPercent = relatedGrowthPercent;
						double remainingCapacity = System.Math.Floor((double)relatedGrowthPercent * aItem.Capacity);
						aItem.RemainingCapacity = Math.Max(remainingCapacity, 0);
						foreach (AllocationItem sItem in similarItems)
						{
							sItem.RemainingPercent = relatedGrowthPercent;
							remainingCapacity = System.Math.Floor((double)relatedGrowthPercent * sItem.Capacity);
							sItem.RemainingCapacity = Math.Max(remainingCapacity, 0);
						}
						
						//cleanup all the related properties, since they aren't included in the allocation collection
						similarItems.Clear();
						// Marks the feature so that siblings visited later are not trimmed again.
						checkList.Add(aItem.FeatureId);
					}
				}	// foreach
				
				// Targets with budget left after trimming are reopened for the top-up.
				remGrowthTargets = new ArrayList();
				foreach (string key in tempRemGrowthDict.Keys)
				{
					if (tempRemGrowthDict[key] > 0)
					{
						remGrowthTargets.Add(key);
					}
				}
				
				bool itemAllocated = stillBad;
				// Top-up: repeats while budget and capacity remain and the last pass placed a
				// unit. A child takes one unit if its used share plus 1/capacity stays within 1.
				// With 0.7 used on a capacity of 10, 0.8 fits, leaving a share of 0.2 and a
				// remaining capacity of 2; siblings get the same share applied to their own
				// capacity.
				while (remGrowthTargets.Count > 0 && _allocationCollection.TotalRemainingCapacity > 0 && itemAllocated)
				{
					itemAllocated = false;
					foreach (AllocationItem aItem in _allocationCollection)
					{
						growthKey = GetGrowthKey(settings, aItem);
						if (tempRemGrowthDict[growthKey] > 0)
						{
							if (aItem.RemainingCapacity > 0 && aItem.RemainingPercent > 0)
							{
								currentGrowth = 1 - aItem.RemainingPercent;
								if ((currentGrowth + (1d / aItem.Capacity)) <= 1)
								{
									itemAllocated = true;
									aItem.AllocatedGrowthByCycle[cycle] += 1;
									currentGrowth = System.Math.Round(currentGrowth + 
										((double)(1d / aItem.Capacity)), 5);
									aItem.RemainingPercent =  1 - currentGrowth;
									aItem.RemainingCapacity 
										= System.Math.Floor(((double)aItem.RemainingPercent * aItem.Capacity));
									
									foreach (string related in aItem.RelatedUIDs)
									{
										AllocationItem evenItem = _allocationCollection.GetItem(related);
										evenItem.RemainingPercent =  1 - currentGrowth;
										evenItem.RemainingCapacity 
											= System.Math.Floor(((double)evenItem.RemainingPercent * evenItem.Capacity));
									}
									tempRemGrowthDict[growthKey]--;
									_allocationCollection.TotalRemainingCapacity--;
								}
								else
								{
									// A child that cannot fit another unit has its remaining
									// capacity written off the total so that the loop can end.
									_allocationCollection.TotalRemainingCapacity -= aItem.RemainingCapacity;
								}
							}
						}
						else
						{
							if (remGrowthTargets.Contains(growthKey))
							{
								remGrowthTargets.Remove(growthKey);
							}
						}
					}
				}
				return;
			} // try
			catch (Exception e)
			{
				string displayStr = "Error allocating growth to virtual parcels";
				Allocator5Exception re = new Allocator5Exception(displayStr, e, ecv_ErrorLevel.Critical);
				re.DisplayMessage = displayStr;
				settings.ExceptionThrown = true;
				throw re;
			}
			finally
			{
				if (_statusBar != null)
					_statusBar.HideProgressBar();
			}
		} // AllocateGrowthToVirtualParcels_Competing()
		#endregion
		
		#region StoreGrowth - Methods for storing final growth values
		
		/// <summary>
		/// Calculates and stores total growth to each allocation item and 
		/// total growth to all allocation items.
		/// Used for total allocation mode.
		/// </summary>
		/// <param name="settings"></param>
		/// <param name="scenarioName"></param>
		/// <returns></returns>
		protected override int CalcTotalVirtualParcelsGrowth(Allocator5Settings settings, string scenarioName)
		{
			// Sums the allocated fields of each scenario row into AlctdGrowth_Total and returns
			// the grand total. Field names come from GetCycles_LU_AllocatedAttributes, keyed by
			// cycle number plus short code, so cycle 2 of a land use coded RT is key 2RT.
			ICursor updateFeatureCursor = null;
			try
			{
				IFeatureClass fClass = Allocator5Utility.GetAllocationLayer(_Analysis.Scenarios[scenarioName], settings.AllocationLayerName).FeatureClass;
				IQueryFilter filter = new QueryFilter();
				filter.WhereClause = AnalysisWorkspace.ScenarioFieldName + " = '" + (scenarioName ?? string.Empty).Replace("'", "''") + "'";
				updateFeatureCursor = fClass.Update(filter, true) as ICursor;
				IRow updateFeature = null;
				int totalField = fClass.FindField("AlctdGrowth_Total");
				int subregField = fClass.FindField(settings.AllocationLayerSubregionAttribute);
				int total = 0;
				Dictionary<string, string> allAllocFields = Allocator5Elements.GetCycles_LU_AllocatedAttributes(settings);
				while ((updateFeature = updateFeatureCursor.NextRow()) != null)
				{
					int rowtotal = 0;
					if (settings.Cycles == 1)
					{
						if (settings.UseSubregions)
						{
							// With subregions, a row whose subregion is not in UniqueSubregions
							// adds nothing and is written with a total of 0.
							foreach (string sub in settings.UniqueSubregions)
							{
								// Only the row's own subregion counts, so its fields are summed once.
								if (System.Convert.ToString(updateFeature.get_Value(subregField)) != sub)
								{
									continue;
								}
								foreach (string lu in settings.IncludedLandUses)
								{
									string tempLU = lu;
									if (tempLU.IndexOf(" ") > -1)
									{
										tempLU = tempLU.Replace(" ", "_");
									}
									// A land use without a short code, or a key with no allocated
									// field, throws here and the catch wraps it.
									int curField = fClass.FindField(allAllocFields["1" + settings.LandUseShortCodes[lu]]);
									rowtotal += System.Convert.ToInt32(updateFeature.get_Value(curField));
								}
							}
						}
						else
						{
							foreach (string lu in settings.IncludedLandUses)
							{
								string tempLU = lu;
								if (tempLU.IndexOf(" ") > -1)
								{
									tempLU = tempLU.Replace(" ", "_");
								}
								int curField = fClass.FindField(allAllocFields["1" + settings.LandUseShortCodes[lu]]);
								rowtotal += System.Convert.ToInt32(updateFeature.get_Value(curField));
							}
						}
					}
					else
					{
						if (settings.UseSubregions)
						{
							foreach (string sub in settings.UniqueSubregions)
							{
								// Only the row's own subregion counts, so its fields are summed once.
								if (System.Convert.ToString(updateFeature.get_Value(subregField)) != sub)
								{
									continue;
								}
								foreach (string lu in settings.IncludedLandUses)
								{
									string tempLU = lu;
									if (tempLU.IndexOf(" ") > -1)
									{
										tempLU = tempLU.Replace(" ", "_");
									}
									// Cycles run from 1 to settings.Cycles inclusive.
									for (int i = 1; i < settings.Cycles + 1; i++)
									{
										int curField = fClass.FindField(allAllocFields[i.ToString() + settings.LandUseShortCodes[lu]]);
										rowtotal += System.Convert.ToInt32(updateFeature.get_Value(curField));
									}
								}
							}
						}
						else
						{
							foreach (string lu in settings.IncludedLandUses)
							{
								string tempLU = lu;
								if (tempLU.IndexOf(" ") > -1)
								{
									tempLU = tempLU.Replace(" ", "_");
								}
								for (int i = 1; i < settings.Cycles + 1; i++)
								{
									int curField = fClass.FindField(allAllocFields[i.ToString() + settings.LandUseShortCodes[lu]]);
									rowtotal += System.Convert.ToInt32(updateFeature.get_Value(curField));
								}
							}
						}
					}
					// Every row is written, including rows with nothing allocated.
					updateFeature.set_Value(totalField, rowtotal);
					updateFeatureCursor.UpdateRow(updateFeature);
					total += rowtotal;
				}
				return total;
			}
			catch (Exception e)
			{
				string displayStr = "Error writing total allocated growth to allocation layer";
				Allocator5Exception re = new Allocator5Exception(displayStr, e, ecv_ErrorLevel.Critical);
				re.DisplayMessage = displayStr;
				settings.ExceptionThrown = true;
				throw re;
			}
			finally
			{
				if (updateFeatureCursor != null)
				{
					System.Runtime.InteropServices.Marshal.ReleaseComObject(updateFeatureCursor);
				}
			}			
		} // CalcTotalVirtualParcelsGrowth()
		
		/// <summary>
		/// Calculates and stores total growth to each allocation item.
		/// Used for on-the-fly allocation mode.
		/// </summary>
		/// <param name="settings"></param>
		/// <param name="row"></param>
		/// <param name="hasAllocItem"></param>
		/// <returns></returns>
		protected override int CalcRowTotalGrowth(Allocator5Settings settings, IRow row, bool hasAllocItem)
		{
			// Computes and stores one row's total during on-the-fly allocation and returns it.
			// With an item and more than one cycle, the total is the sum of every cycle and land
			// use field; with one cycle it is the stored total. Previous growth is added when
			// incrementing, so 10 + 5 with a previous 40 stores 55.
			int total = 0;
			int fieldIndex;
			
			if (hasAllocItem)
			{
				if (settings.Cycles > 1)
				{
					Dictionary<string, string> allEditFlds = Allocator5Elements.GetCycles_LU_AllocatedAttributes(settings);
					foreach (string item in allEditFlds.Values)
					{
						fieldIndex = GetFieldIndexFromDict(row, item);
						if (fieldIndex != -1)
						{
							total += System.Convert.ToInt32(Allocator5Utility.DBNullValueCheck(row.get_Value(fieldIndex), 0));
						}
					}
				}
				else
				{
					fieldIndex = GetFieldIndexFromDict(row, "AlctdGrowth_Total");
					total = System.Convert.ToInt32(Allocator5Utility.DBNullValueCheck(row.get_Value(fieldIndex), 0));
				}
				if (settings.IncrementGrowth)
				{
					fieldIndex = GetFieldIndexFromDict(row, "AlctdGrowth_Previous");
					if (fieldIndex != -1)
					{
						total += System.Convert.ToInt32(Allocator5Utility.DBNullValueCheck(row.get_Value(fieldIndex), 0));
					}
				}
				fieldIndex = GetFieldIndexFromDict(row, "AlctdGrowth_Total");
				row.set_Value(fieldIndex, total);
			}
			else
			{
				// Without an item, a null total becomes 0, and runs without incremental growth
				// reset it to 0. An incremental run leaves the stored total alone but returns the
				// previous growth.
				fieldIndex = GetFieldIndexFromDict(row, "AlctdGrowth_Total");
				if (row.get_Value(fieldIndex) == System.DBNull.Value)
				{
					row.set_Value(fieldIndex, 0);
				}
				else if (!settings.IncrementGrowth)
				{
					row.set_Value(fieldIndex, 0);
				}
				else
				{
					fieldIndex = GetFieldIndexFromDict(row, "AlctdGrowth_Previous");
					if (fieldIndex != -1)
					{
						total += System.Convert.ToInt32(Allocator5Utility.DBNullValueCheck(row.get_Value(fieldIndex), 0));
					}
				}
			}
			return total;
		} // CalcRowTotalGrowth()
		
		/// <summary>
		/// Calculates and stores total growth to each allocation item and 
		/// total growth to all allocation items.
		/// Used for total allocation mode.
		/// </summary>
		/// <param name="settings"></param>
		/// <param name="scenarioName"></param>
		/// <returns></returns>
		protected override int CalcTotalGrowth(Allocator5Settings settings, string scenarioName)
		{
			// Writes each allocated row's total and remaining capacity for the scenario, zeroes
			// the rows queued in allocationItemsToRemove, and returns the grand total.
			ICursor updateFeatureCursor = null;
			try
			{
				IFeatureClass fClass = Allocator5Utility.GetAllocationLayer(_Analysis.Scenarios[scenarioName], settings.AllocationLayerName).FeatureClass;
				IQueryFilter filter = new QueryFilter();
				filter.WhereClause = AnalysisWorkspace.ScenarioFieldName + " = '" + (scenarioName ?? string.Empty).Replace("'", "''") + "'";
				updateFeatureCursor = fClass.Update(filter, true) as ICursor;
				IRow updateFeature = null;
				int cycField1 = -1;
				int cycField2 = -1;
				int cycField3 = -1;
				int cycField4 = -1;
				int cycField5 = -1;
				int totalField = 0;
				int total = 0;
				int remainingCapField = fClass.FindField("Remaining_Capacity");
				int prevAdjGrowField = fClass.FindField("AlctdGrowth_Previous");
				
				// Up to five cycle fields are resolved; the rest stay -1 and count as 0, matching
				// the 1 to 5 range that Verify enforces.
				for (int i = 1; i < settings.Cycles + 1; i++)
				{
					if (i == 1)
					{
						cycField1 = fClass.FindField("AlctdGrowth_" + i.ToString());
					}
					else if (i == 2)
					{
						cycField2 = fClass.FindField("AlctdGrowth_" + i.ToString());
					}
					else if (i == 3)
					{
						cycField3 = fClass.FindField("AlctdGrowth_" + i.ToString());
					}
					else if (i == 4)
					{
						cycField4 = fClass.FindField("AlctdGrowth_" + i.ToString());
					}
					else if (i == 5)
					{
						cycField5 = fClass.FindField("AlctdGrowth_" + i.ToString());
					}
				}
				totalField = fClass.FindField("AlctdGrowth_Total");
				while ((updateFeature = updateFeatureCursor.NextRow()) != null)
				{
					// Each row scans the whole collection for its item, so the cost grows with
					// rows times items.
					foreach (AllocationItem allocItem in _allocationCollection)
					{
						if (updateFeature.OID == allocItem.FeatureId)
						{
							int g1 = 0;
							int g2 = 0;
							int g3 = 0;
							int g4 = 0;
							int g5 = 0;
							int prevAdjGrowth = 0;
							if (cycField1 > -1)
							{
								g1 = System.Convert.ToInt32(updateFeature.get_Value(cycField1));
							}
							if (cycField2 > -1)
							{
								g2 = System.Convert.ToInt32(updateFeature.get_Value(cycField2));
							}
							if (cycField3 > -1)
							{
								g3 = System.Convert.ToInt32(updateFeature.get_Value(cycField3));
							}
							if (cycField4 > -1)
							{
								g4 = System.Convert.ToInt32(updateFeature.get_Value(cycField4));
							}
							if (cycField5 > -1)
							{
								g5 = System.Convert.ToInt32(updateFeature.get_Value(cycField5));
							}
							int totTemp = 0;
							// Several cycles sum the cycle fields, and one cycle keeps the stored
							// total. With incremental growth the previous growth is added, so
							// cycles of 4, 6 and 0 with a previous 10 give 20.
							if (settings.Cycles > 1)
							{
								totTemp = g1 + g2 + g3 + g4 + g5;
							}
							else if (updateFeature.get_Value(totalField) != System.DBNull.Value)
							{
								totTemp = System.Convert.ToInt32(updateFeature.get_Value(totalField));
							}
							if (prevAdjGrowField > -1 && updateFeature.get_Value(prevAdjGrowField) != System.DBNull.Value)
							{
								prevAdjGrowth = System.Convert.ToInt32(updateFeature.get_Value(prevAdjGrowField));
							}
							if (settings.IncrementGrowth && prevAdjGrowField > -1)
							{
								totTemp += prevAdjGrowth;
							}
							updateFeature.set_Value(totalField, totTemp);
							updateFeature.set_Value(remainingCapField, allocItem.RemainingCapacity);
							updateFeatureCursor.UpdateRow(updateFeature);
							total += totTemp;
						}
					}
					
					// Queued rows are zeroed, including previous growth when incrementing, so they
					// carry nothing into the next run.
					if (allocationItemsToRemove.ContainsKey(updateFeature.OID))
					{
						updateFeature.set_Value(totalField, 0);
						updateFeature.set_Value(remainingCapField, 0);
						if (settings.IncrementGrowth && prevAdjGrowField > -1)
						{
							updateFeature.set_Value(prevAdjGrowField, 0);
						}
						updateFeatureCursor.UpdateRow(updateFeature);
					}
				} // while
				return total;
			} // try
			catch (Exception e)
			{
				string displayStr = "Error writing total allocated growth to allocation layer";
				Allocator5Exception re = new Allocator5Exception(displayStr, e, ecv_ErrorLevel.Critical);
				re.DisplayMessage = displayStr;
				settings.ExceptionThrown = true;
				throw re;
			}
			finally
			{
				if (updateFeatureCursor != null)
				{
					System.Runtime.InteropServices.Marshal.ReleaseComObject(updateFeatureCursor);
				}
				// The queue is discarded here, so the next run needs it rebuilt before this method
				// is called again.
				if (allocationItemsToRemove != null)
				{
					allocationItemsToRemove.Clear();
					allocationItemsToRemove = null;
				}
			}			
		} // CalcTotalGrowth
		
		/// <summary>
		/// Calculates and stores increment value to each allocation item.
		/// All following growth uses this as a starting point.
		/// </summary>
		/// <param name="settings"></param>
		/// <param name="scenarioName"></param>
		protected override void CalcPreviousGrowth(Allocator5Settings settings, string scenarioName)
		{
			// Copies each allocated row's total into AlctdGrowth_Previous, which later incremental
			// runs add to their totals; a null total is written as 0. Every scenario row goes
			// through UpdateRow, whether it changed or not.
			ICursor updateFeatureCursor = null;
			try
			{
				IFeatureClass fClass = Allocator5Utility.GetAllocationLayer(_Analysis.Scenarios[scenarioName], settings.AllocationLayerName).FeatureClass;
				IQueryFilter filter = new QueryFilter();
				filter.WhereClause = AnalysisWorkspace.ScenarioFieldName + " = '" + (scenarioName ?? string.Empty).Replace("'", "''") + "'";
				updateFeatureCursor = fClass.Update(filter, true) as ICursor;
				IRow updateFeature = null;
				int totalField = fClass.FindField("AlctdGrowth_Total");
				int prevField = fClass.FindField("AlctdGrowth_Previous");
				while ((updateFeature = updateFeatureCursor.NextRow()) != null)
				{
					foreach (AllocationItem allocItem in _allocationCollection)
					{
						if (updateFeature.OID == allocItem.FeatureId)
						{
							int tmpTotal = 0;
							if (updateFeature.get_Value(totalField) != System.DBNull.Value)
							{
								tmpTotal = System.Convert.ToInt32(updateFeature.get_Value(totalField));
							}
							if (prevField > -1)
							{
								updateFeature.set_Value(prevField, tmpTotal);
							}
							
						}
					}
					updateFeatureCursor.UpdateRow(updateFeature);
				} // while
				return;
			} // try
			catch (Exception e)
			{
				string displayStr = "Error writing previous growth to allocation layer";
				Allocator5Exception re = new Allocator5Exception(displayStr, e, ecv_ErrorLevel.Critical);
				re.DisplayMessage = displayStr;
				settings.ExceptionThrown = true;
				throw re;
			}
			finally
			{
				if (updateFeatureCursor != null)
				{
					System.Runtime.InteropServices.Marshal.ReleaseComObject(updateFeatureCursor);
				}
			}			
		} // CalcPreviousGrowth()
		
		/// <summary>
		/// Writes each item's remaining capacity to Remaining_Capacity for the scenario through a
		/// non-recycling update cursor. Like CalcTotalGrowth, it discards the removal queue.
		/// </summary>
		protected override void CalcRemainingCapacity(Allocator5Settings settings, string scenarioName)
		{
			ICursor updateFeatureCursor = null;
			try
			{
				IFeatureClass fClass = Allocator5Utility.GetAllocationLayer(_Analysis.Scenarios[scenarioName], settings.AllocationLayerName).FeatureClass;
				IQueryFilter filter = new QueryFilter();
				filter.WhereClause = AnalysisWorkspace.ScenarioFieldName + " = '" + (scenarioName ?? string.Empty).Replace("'", "''") + "'";
				updateFeatureCursor = fClass.Update(filter, false) as ICursor;
				IRow updateFeature = null;
				int remainingCapField = fClass.FindField("Remaining_Capacity");
				while ((updateFeature = updateFeatureCursor.NextRow()) != null)
				{
					foreach (AllocationItem allocItem in _allocationCollection)
					{
						if (updateFeature.OID == allocItem.FeatureId)
						{
							updateFeature.set_Value(remainingCapField, allocItem.RemainingCapacity);
							updateFeatureCursor.UpdateRow(updateFeature);
						}
					}
				} // while
				return;
			} // try
			catch (Exception e)
			{
				string displayStr = "Error writing remaining capacity to allocation layer";
				Allocator5Exception re = new Allocator5Exception(displayStr, e, ecv_ErrorLevel.Critical);
				re.DisplayMessage = displayStr;
				settings.ExceptionThrown = true;
				throw re;
			}
			finally
			{
				if (allocationItemsToRemove != null)
				{
					allocationItemsToRemove.Clear();
					allocationItemsToRemove = null;
				}
				if (updateFeatureCursor != null)
				{
					System.Runtime.InteropServices.Marshal.ReleaseComObject(updateFeatureCursor);
				}
			}					
		} // CalcRemainingCapacity	
		#endregion
		
		#region StoreAllocationValues - Stores remaining capacity and assigned land use (competing land uses) to attribute table rows
	
		/// <summary>
		/// Stores assigned land use and remaining capacity to allocation collection.
		/// </summary>
		/// <param name="settings"></param>
		/// <param name="row"></param>
		/// <param name="allocItem"></param>
		protected override void StoreAllocationValues(Allocator5Settings settings, IRow row, AllocationItem allocItem)
		{
			// Writes allocation results into one row during on-the-fly allocation. When the
			// allocator assigns land uses, it stores the assigned land use and one remaining
			// capacity per land use. The land use is empty without an item, and a capacity is 0
			// when the item or its entry is absent. Otherwise only Remaining_Capacity is written,
			// as 0 without an item, and absent columns are skipped.
			int fieldIndex;
			int val = 0;
			if (settings.AllocatorAssignsLUs)
			{	
				fieldIndex = GetFieldIndexFromDict(row, "Assigned_Land_Use");
				if (fieldIndex != -1)
				{
					string luAssignVal = string.Empty;
					if (allocItem != null)
					{
						luAssignVal = allocItem.AssignedLandUse;
					}
					row.set_Value(fieldIndex, luAssignVal);
				}
				foreach (LandUseInfo lu in landUseCollection)
				{
					fieldIndex = GetFieldIndexFromDict(row, lu.RemainingCapacityByLUFieldName);
					if (allocItem != null && allocItem.RemainingCapacityByLanduse.ContainsKey(lu.Name))
					{
						// Convert.ToInt32 rounds a fractional remaining capacity to the nearest
						// whole number, with halves going to even.
						val = Convert.ToInt32(allocItem.RemainingCapacityByLanduse[lu.Name]);
					}
					else
					{
						val = 0;
					}
					if (fieldIndex != -1)
					{
						row.set_Value(fieldIndex, val);
					}
				}
			} // if (allocatorAssignsLU)
			else
			{
				fieldIndex = GetFieldIndexFromDict(row, "Remaining_Capacity");
				if (fieldIndex != -1)
				{
					if (allocItem == null)
					{
						row.set_Value(fieldIndex, 0);
					}
					else
					{
						row.set_Value(fieldIndex, allocItem.RemainingCapacity);
					}
				}
			}
		} // StoreAllocationValues()
		#endregion
		
		#endregion
		
		#endregion
		
		#endregion
	} // class
} // RenmeLix.Allocator5
