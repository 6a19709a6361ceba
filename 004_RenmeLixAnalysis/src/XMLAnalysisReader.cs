/*
 * Rebuilds an in-memory analysis model from an XML document whose top-level element is named
 * Analysis. A caller first supplies the document through one of the load or set methods, then
 * calls Read with the analysis object to fill. The reader keeps both the document and the analysis
 * in fields, so every nested helper can build components for that analysis and resolve GUID
 * references against it. ReadAnalysis copies the top-level settings, then reads each child section
 * in a fixed order, so that scenarios, layers, attributes, assumptions, indicators and alerts
 * already exist when later sections look them up. Tool settings and extended properties are
 * rebuilt recursively into hashtables, lists and typed values, guided by a Type attribute on each
 * entry.
 */
using System;
using System.Collections;
using System.Collections.Specialized;
using System.Globalization;
using System.IO;
using System.Xml;
using RenmeLix.Utility;
using ESRI.ArcGIS.Geodatabase;
using System.Drawing;

namespace RenmeLix.Analysis
{
	/// <summary>
	/// One instance holds one document and one target analysis at a time. Each load or set call
	/// replaces the document, and each Read call replaces the target analysis.
	/// </summary>
	public class XMLAnalysisReader
	{
		#region Public Routines
		/// <summary>
		/// A new XmlDocument is assigned before Load runs. If the file is missing or malformed,
		/// Load throws and _Doc is left as an empty document, so a later Read finds no Analysis
		/// node and changes nothing.
		/// </summary>
		public void LoadXML(string FileName)
		{
			_Doc = new XmlDocument();
			_Doc.Load(FileName);
		}

		/// <summary>
		/// Parsing starts at the stream's current position. The stream is left open here and
		/// remains owned by the caller.
		/// </summary>
		public void LoadXML(Stream stm)
		{
			_Doc = new XmlDocument();
			_Doc.Load(stm);
		}

		/// <summary>
		/// Takes the XML markup itself rather than a path. LoadXml throws on malformed text, and
		/// _Doc is then left empty, as with the file overload.
		/// </summary>
		public void SetXML(string XML)
		{
			_Doc = new XmlDocument();
			_Doc.LoadXml(XML);
		}

		/// <summary>
		/// Keeps the caller's XmlDocument reference rather than a parsed copy, so any edits the
		/// caller makes before Read are what Read sees.
		/// </summary>
		public void SetDocument(XmlDocument Doc)
		{
			_Doc = Doc;
		}

		/// <summary>
		/// Only the first top-level node named Analysis is read, and the method returns right after
		/// it. If no such node exists, the analysis is left untouched. _Analysis must be assigned
		/// before ReadAnalysis runs, because helpers such as ReadValue, ReadAlert and ReadLayers
		/// look components up through this field rather than through their parameters. Calling Read
		/// before any load or set method leaves _Doc null, and the foreach then throws a
		/// NullReferenceException.
		/// </summary>
		public void Read(ICVAnalysis Analysis)
		{
			_Analysis = Analysis;
			foreach(XmlNode Node in _Doc.ChildNodes)
			{
				if(Node.Name=="Analysis")
				{
					ReadAnalysis(Analysis, Node);
					return;
				}
			}
		}

		#endregion Public Routines

		#region Private Routines

		/// <summary>
		/// The analysis being filled by the current Read call. Every private reader uses it to
		/// construct components and to resolve GUID references to components read earlier.
		/// </summary>
		private ICVAnalysis _Analysis = null;
		private XmlDocument _Doc = null;

		/// <summary>
		/// The ID, Name and Version attributes are required. A missing one yields a null attribute
		/// and a NullReferenceException, and a malformed GUID or version string throws from the
		/// Guid or Version constructor.
		/// </summary>
		private void ReadAnalysis(ICVAnalysis Analysis, XmlNode Node)
		{
			Analysis.ID = new Guid(Node.Attributes["ID"].Value);
			Analysis.Name = Node.Attributes["Name"].Value;
			Analysis.Version = new Version(Node.Attributes["Version"].Value);
			// Acts as the default when the document has no UsesAccessGDB element. The loop below
			// overwrites it when one is present.
			Analysis.UsesAccessGDB = true;

			// Simple settings are applied in document order, so an element that appears twice
			// keeps its last value. Element names with no case here fall through the switch and
			// are ignored. A date that fails to parse does not throw, because GetDate handles it.
			foreach(XmlNode Setting in Node.ChildNodes)
			{
				switch(Setting.Name)
				{
					case "Description":
						Analysis.Description = Setting.InnerText;
						break;
					case "Author":
						Analysis.Author = Setting.InnerText;
						break;
					case "DateCreated":
						Analysis.DateCreated = GetDate(Setting.InnerText);
						break;
					case "DateModified":
						Analysis.DateModified = GetDate(Setting.InnerText);
						break;
					case "Path":
						Analysis.Path = Setting.InnerText;
						break;
					case "UsesAccessGDB":
						Analysis.UsesAccessGDB = bool.Parse(Setting.InnerText);
						break;
					case "DontAskUpgradeToFGBD":
						Analysis.DontAskUpgradeToFGDB = Boolean.Parse(Setting.InnerText);
						break;
					case "DontAskToCreateIndices":
						Analysis.DontAskCreateIndices = Boolean.Parse(Setting.InnerText);
						break;
				}
			}

			// Each section gets its own pass over the children, so sections are read in this order
			// whatever their order in the file. Scenarios come first because ReadValue and
			// external tables resolve scenarios. Datasets come before alerts and charts because
			// reading datasets registers layers and attributes. Assumptions and indicators also
			// precede alerts and charts, which resolve elements by GUID. Every child with the
			// section name is read, so two Scenarios elements both add to the same collection.
			foreach(XmlNode Child in Node.ChildNodes)
			{
				if(Child.Name=="Scenarios")
				{
					ReadScenarios(Analysis.Scenarios, Child);
				}
			}

			foreach(XmlNode Child in Node.ChildNodes)
			{
				if(Child.Name=="Categories")
				{
					ReadCategories(Analysis.Categories, Child);
				}
			}

			foreach(XmlNode Child in Node.ChildNodes)
			{
				if(Child.Name=="Datasets")
				{
					ReadDatasets(Analysis.Datasets, Child);
				}
			}

			foreach(XmlNode Child in Node.ChildNodes)
			{
				if(Child.Name=="Indicators")
				{
					ReadIndicators(Analysis.Indicators, Child);
				}
			}

			foreach(XmlNode Child in Node.ChildNodes)
			{
				if(Child.Name=="Indicators360")
				{
					ReadIndicators360(Analysis.Indicators360, Child);
				}
			}

			foreach(XmlNode Child in Node.ChildNodes)
			{
				if(Child.Name=="Assumptions")
				{
					ReadAssumptions(Analysis.Assumptions, Child);
				}
			}

			foreach(XmlNode Child in Node.ChildNodes)
			{
				if(Child.Name=="Alerts")
				{
					ReadAlerts(Analysis.Alerts, Child);
				}
			}

			// Charts follow alerts because ReadChartLine resolves an alert by ID from
			// _Analysis.Alerts. Read earlier, that lookup would find nothing to bind.
			foreach(XmlNode Child in Node.ChildNodes)
			{
				if(Child.Name=="Charts")
				{
					ReadCharts(Analysis.Charts, Child);
				}
			}

			foreach(XmlNode Child in Node.ChildNodes)
			{
				if(Child.Name=="ViewStates")
				{
					ReadViewStates(Analysis.ViewStates, Child);
				}
			}

			foreach(XmlNode Child in Node.ChildNodes)
			{
				if(Child.Name=="Links")
				{
					ReadLinks(Analysis.Links, Child);
				}
			}

			foreach(XmlNode Child in Node.ChildNodes)
			{
				if(Child.Name=="Reports")
				{
					ReadReports(Analysis.Reports, Child);
				}
			}

			// External tables depend on scenarios and on the layers that ReadLayers registered
			// while datasets were read. A table whose layer is not found is dropped by
			// ReadExternalTable.
			foreach(XmlNode Child in Node.ChildNodes)
			{
				if(Child.Name=="ExternalTables")
				{
					ReadExternalTables(Analysis.ExternalTables, Child);
				}
			}

            // Tools and extended properties do not look up other components, so both share one
            // pass and are read in document order.
            foreach (XmlNode Child in Node.ChildNodes)
            {
                switch (Child.Name)
                {
                    case "Tools":
                        ReadTools(Analysis.Tools, Child);
                        break;
                    case "ExtendedProperties":
                        ReadExtProps(Analysis, Child);
                        break;
                }
            }

		}
		/// <summary>
		/// The Category ID attribute is optional; without it the category keeps whatever ID its
		/// constructor gave it. DefinedFormulaConditions is stored as the enum's integer value and
		/// cast straight back, so any integer text is accepted. Non-numeric text makes Int32.Parse
		/// throw out of the whole Read.
		/// </summary>
		private void ReadCategories(ICVCategoryCollection Categories, XmlNode Node)
		{
			ICVCategory Category = null;
           
			foreach(XmlNode Cat in Node.ChildNodes)
			{
				if(Cat.Name=="Category")
				{
					Category = new CVCategory(_Analysis, Cat.Attributes["Name"].Value, 0);

					if (Cat.Attributes["ID"]!=null)
						Category.ID = new Guid(Cat.Attributes["ID"].Value);
                    if (Cat.Attributes["DefinedFormulaConditions"] != null)
						Category.DefinedFormulaConditions = (ecv_FormulaExecutionCondition)Int32.Parse(Cat.Attributes["DefinedFormulaConditions"].Value);
                    if (Cat.Attributes["FormulaConditionsDefined"] != null)
						Category.SetFormulaConditionsDefined(Boolean.Parse(Cat.Attributes["FormulaConditionsDefined"].Value));

					Categories.Add(Category);
				}
			}
		}

		/// <summary>
		/// Each Scenario child becomes a new scenario, added in document order. Children with any
		/// other name are skipped.
		/// </summary>
		private void ReadScenarios(ICVScenarioCollection Scenarios, XmlNode Node)
		{
			foreach(XmlNode Scenario in Node.ChildNodes)
			{
				if(Scenario.Name=="Scenario")
				{
					Scenarios.Add(ReadScenario(Scenario));
				}
			}
		}

		/// <summary>
		/// The ID and Name attributes are required. Enumerating Node directly walks its child
		/// nodes, the same as ChildNodes.
		/// </summary>
		private ICVScenario ReadScenario(XmlNode Node)
		{
			ICVScenario Scenario = new CVScenario(_Analysis);

			Scenario.ID = new Guid(Node.Attributes["ID"].Value);
			Scenario.Name = Node.Attributes["Name"].Value;

			foreach(XmlNode Setting in Node)
			{
				switch(Setting.Name)
				{
					case "ArcFrameID":
						Scenario.ArcFrameID = Int32.Parse(Setting.InnerText);
						break;
					case "Description":
						Scenario.Description = Setting.InnerText;
						break;
					// TryParse sets its output to false when parsing fails, so text such as "yes"
					// turns display off rather than keeping the initial true. The true start value
					// is always overwritten by the call.
					case "DisplayInChartsIndicators":
						bool displayData = true;
						Boolean.TryParse(Setting.InnerText, out displayData);
						Scenario.DisplayData = displayData;
						break;
				}
			}	

			return Scenario;
		}

		private void ReadDatasets(ICVDatasetCollection Datasets, XmlNode Node)
		{
			foreach(XmlNode Dataset in Node.ChildNodes)
			{
				if(Dataset.Name=="Dataset")
				{
					Datasets.Add(ReadDataset(Dataset));
				}
			}
		}

		/// <summary>
		/// Every dataset is built as a CVLayerSource over a fresh CVDatasetProps. The first loop
		/// only looks for SourceType, because that type decides which attribute reader to use and
		/// the Attributes element may come before it. For example, an Attributes element followed
		/// by SourceType NetworkDataset still routes the attributes to ReadNetworkAttributes.
		/// </summary>
		private ICVDataset ReadDataset(XmlNode Node)
		{
			CVDatasetProps DsProps	= new CVDatasetProps();
			ICVDataset Dataset = null;
			bool bIsNetworkDataset = false;

			Dataset = new CVLayerSource(_Analysis, DsProps);

			// Unlike most components in this reader, a dataset's ID attribute is optional; without
			// it the dataset keeps its constructor's ID.
			if (Node.Attributes["ID"]!=null)
				Dataset.ID = new Guid(Node.Attributes["ID"].Value);

			bIsNetworkDataset = false;
			foreach(XmlNode Setting in Node.ChildNodes)
			{
				if(Setting.Name=="SourceType")
				{
					if(ReadSourceType(Setting.InnerText)==ecv_DatasetType.NetworkDataset)
						bIsNetworkDataset = true;
				}
			}

			foreach(XmlNode Setting in Node.ChildNodes)
			{
				switch(Setting.Name)
				{
					case "Layers":
						ReadLayers(Dataset, Setting);
						break;
					case "Attributes":
						if (bIsNetworkDataset)
							ReadNetworkAttributes(Dataset, Setting);
						else
							ReadAttributes(Dataset, Setting);
						break;
				}
			}
			
			return Dataset;
		}

		/// <summary>
		/// Matching is exact and case-sensitive. Any other text, including an empty string or a
		/// lower-case "tin", maps to Unknown, which never triggers network attribute handling.
		/// </summary>
		private ecv_DatasetType ReadSourceType(string sSourceType)
		{
			switch(sSourceType)
			{
				case "CAD":
					return ecv_DatasetType.CAD;
				case "FeatureClass":
					return ecv_DatasetType.FeatureClass;
				case "NetworkAnalysisClass":
					return ecv_DatasetType.NetworkAnalysisClass;
				case "NetworkDataset":
					return ecv_DatasetType.NetworkDataset;
				case "Raster":
					return ecv_DatasetType.Raster;
				case "TableClass":
					return ecv_DatasetType.TableClass;
				case "TIN":
					return ecv_DatasetType.TIN;
				default:
					return ecv_DatasetType.Unknown;
			}
		}

		/// <summary>
		/// Layers are registered in the analysis-wide Layers collection, not in a per-dataset list;
		/// each layer only carries a back-reference to its dataset. Because this runs while
		/// datasets are read, later sections such as external tables can find the layers by GUID.
		/// </summary>
		private void ReadLayers(ICVDataset Dataset, XmlNode Node)
		{
			ICVLayer Layer = null;

			foreach(XmlNode LayerNode in Node.ChildNodes)
			{
				if(LayerNode.Name=="Layer")
				{
					Layer = ReadLayer(LayerNode);
					Layer.Dataset = Dataset;
					_Analysis.Layers.Add(Layer);
				}
			}
		}

		/// <summary>
		/// The Name and ID attributes are required and are read outside the try block, so a missing
		/// or bad one throws to the caller. Each child setting is parsed inside its own try, so a
		/// value that fails to parse is skipped and the remaining settings are still read.
		/// </summary>
		private ICVLayer ReadLayer(XmlNode Node)
		{
			ICVLayer Layer = new CVLayer(_Analysis);

			Layer.Name = Node.Attributes["Name"].Value;
			Layer.ID = new Guid(Node.Attributes["ID"].Value);
			foreach(XmlNode Setting in Node.ChildNodes)
			{
				try
				{
				switch(Setting.Name)
				{
					case "Description":
						Layer.Description = Setting.InnerText;
						break;
					case "ArcLayerID":
						Layer.ArcLayerID = Int32.Parse(Setting.InnerText);
						break;
					case "IsDynamic":
						Layer.IsDynamic = Boolean.Parse(Setting.InnerText);
						break;
					case "Geometry":
						// Geometry text that matches no case leaves the layer's geometry type as
						// constructed. An unmatched SourceType below behaves the same way.
						switch(Setting.InnerText)
						{
							case "Point":
                                Layer.GeometryType = ecv_GeometryType.Point;
								break;
							case "MultiPoint":
                                Layer.GeometryType = ecv_GeometryType.MultiPoint;
								break;
							case "Polygon":
                                Layer.GeometryType = ecv_GeometryType.Polygon;
								break;
							case "Polyline":
                                Layer.GeometryType = ecv_GeometryType.Polyline;
								break;
							case "Null":
                                Layer.GeometryType = ecv_GeometryType.Null;
								break;
						}
						break;
					case "SourceType":
						switch(Setting.InnerText)
						{
							case "CAD":
                                Layer.SourceType = ecv_DatasetType.CAD;
								break;
							case "FeatureClass":
                                Layer.SourceType = ecv_DatasetType.FeatureClass;
								break;
							case "Raster":
                                Layer.SourceType = ecv_DatasetType.Raster;
								break;
							case "TableClass":
                                Layer.SourceType = ecv_DatasetType.TableClass;
								break;
							// This case matches the plain text "TIN", as ReadSourceType does.
							case "TIN":
                                Layer.SourceType = ecv_DatasetType.TIN;
								break;
							case "Unknown":
                                Layer.SourceType = ecv_DatasetType.Unknown;
								break;
							case "NetworkAnalysisClass":
                                Layer.SourceType = ecv_DatasetType.NetworkAnalysisClass;
								break;
							case "NetworkDataset":
                                Layer.SourceType = ecv_DatasetType.NetworkDataset;
								break;
						}
						break;		
					case "DefinedFormulaConditions":
                        Layer.DefinedFormulaConditions = (ecv_FormulaExecutionCondition)Int32.Parse(Setting.InnerText);
						break;
					case "FormulaConditionsDefined":
						Layer.SetFormulaConditionsDefined(Boolean.Parse(Setting.InnerText));
						break;
					// The flag is passed with an empty string as the second argument.
					case "IsLinked":	// version 4 compatibility
						Layer.SetIsLinked(Boolean.Parse(Setting.InnerText), "");
						break;
					case "LinkedDefaultScenario":
						Layer.SetLinkedDefaultScenario(Setting.InnerText);
						break;
				}
				}
				catch (System.Exception ex)
				{   
				}
			}
		

			return Layer;
		}

		/// <summary>
		/// Used only when the dataset's SourceType is NetworkDataset. Each Attribute child is given
		/// the dataset as its owner and added to that dataset's Attributes collection.
		/// </summary>
		private void ReadNetworkAttributes(ICVDataset Dataset, XmlNode Node)
		{
		    ICVAttribute Attribute = null;

		    foreach(XmlNode AttrNode in Node.ChildNodes)
		    {
			    if(AttrNode.Name=="Attribute")
			    {
				    Attribute = ReadNetworkAttribute(AttrNode);
				    Attribute.Dataset = Dataset;
				    Dataset.Attributes.Add(Attribute);
			    }
		    }	
		}

		/// <summary>
		/// Reads the same settings as ReadAttribute, but builds no FieldProps and assigns no
		/// Length. The ID and Name attributes are required, and a bad Decimals, IsBoolean, IsLinked
		/// or FormulaConditions value throws out of the whole Read.
		/// </summary>
		private ICVAttribute ReadNetworkAttribute(XmlNode Node)
		{
		    ICVAttribute Attribute = new CVAttribute(_Analysis);

		    Attribute.ID = new Guid(Node.Attributes["ID"].Value);
		    Attribute.Name = Node.Attributes["Name"].Value;

		    foreach(XmlNode Setting in Node.ChildNodes)
		    {
			    switch(Setting.Name)
			    {
				    case "FieldAlias":
					    Attribute.FieldAlias = Setting.InnerText;
					    break;
				    case "FieldName":
					    Attribute.FieldName = Setting.InnerText;
					    break;
				    case "Formula":
					    Attribute.SetFormulaString(Setting.InnerText);
					    break;
				    case "Description":
					    Attribute.Description = Setting.InnerText;
					    break;
				    case "Decimals":
					    Attribute.Decimals = Int32.Parse(Setting.InnerText);
					    break;
				    case "Units":
					    Attribute.Units = Setting.InnerText;
					    break;
				    case "Category":
					    Attribute.Category = Setting.InnerText;
					    break;
				    case "IsBoolean":
					    Attribute.IsBoolean = Boolean.Parse(Setting.InnerText);
					    break;
                    case "FormulaConditions":
                        Attribute.FormulaConditions = (ecv_FormulaExecutionCondition)Int32.Parse(Setting.InnerText);
						break;
				    case "IsLinked":
					    Attribute.IsLinked = Boolean.Parse(Setting.InnerText);
					    break;
				    // DataType text that matches no case leaves the attribute's DataType as
				    // constructed.
				    case "DataType":
					    switch(Setting.InnerText)
					    {
						    case "String":
                                Attribute.DataType = ecv_FieldType.String;
							    break;
						    case "SmallInteger":
                                Attribute.DataType = ecv_FieldType.SmallInteger;
							    break;
						    case "Integer":
                                Attribute.DataType = ecv_FieldType.Integer;
							    break;
						    case "Single":
                                Attribute.DataType = ecv_FieldType.Single;
							    break;
						    case "Double":
                                Attribute.DataType = ecv_FieldType.Double;
							    break;
						    case "Date":
                                Attribute.DataType = ecv_FieldType.Date;
							    break;
						    case "OID":
                                Attribute.DataType = ecv_FieldType.OID;
							    break;
						    case "Geometry":
                                Attribute.DataType = ecv_FieldType.Geometry;
							    break;
						    case "Blob":
                                Attribute.DataType = ecv_FieldType.Blob;
							    break;
					    }
					    break;
				    case "Length":
					    Int32.Parse(Setting.InnerText);
					    break;
			    }
		    }

		    return Attribute;
		}

		/// <summary>
		/// The reader for every dataset that is not a network dataset. Attributes are attached to
		/// the dataset in document order.
		/// </summary>
		private void ReadAttributes(ICVDataset Dataset, XmlNode Node)
		{
			ICVAttribute Attribute = null;

			foreach(XmlNode AttrNode in Node.ChildNodes)
			{
				if(AttrNode.Name=="Attribute")
				{
					Attribute = ReadAttribute(AttrNode);
					Attribute.Dataset = Dataset;
					Dataset.Attributes.Add(Attribute);
				}
			}	
		}

		/// <summary>
		/// length starts at 0 and stays 0 when there is no Length element, so FieldProps then gets
		/// a length of 0.
		/// </summary>
		private ICVAttribute ReadAttribute(XmlNode Node)
		{
			ICVAttribute Attribute = new CVAttribute(_Analysis);
			int length = 0;

			Attribute.ID = new Guid(Node.Attributes["ID"].Value);
			Attribute.Name = Node.Attributes["Name"].Value;

			foreach(XmlNode Setting in Node.ChildNodes)
			{
				switch(Setting.Name)
				{
					case "FieldAlias":
						Attribute.FieldAlias = Setting.InnerText;
						break;
					case "FieldName":
						Attribute.FieldName = Setting.InnerText;
						break;
					case "Formula":
						Attribute.SetFormulaString(Setting.InnerText);
						break;
					case "Description":
						Attribute.Description = Setting.InnerText;
						break;
					case "Decimals":
						Attribute.Decimals = Int32.Parse(Setting.InnerText);
						break;
					case "Units":
						Attribute.Units = Setting.InnerText;
						break;
					case "Category":
						Attribute.Category = Setting.InnerText;
						break;
					case "IsBoolean":
						Attribute.IsBoolean = Boolean.Parse(Setting.InnerText);
						break;
                    case "FormulaConditions":
                        Attribute.FormulaConditions = (ecv_FormulaExecutionCondition)Int32.Parse(Setting.InnerText);
						break;
					case "IsLinked":
						Attribute.IsLinked = Boolean.Parse(Setting.InnerText);
						break;
					case "DataType":
						switch(Setting.InnerText)
						{
							case "String":
                                Attribute.DataType = ecv_FieldType.String;
								break;
							case "SmallInteger":
                                Attribute.DataType = ecv_FieldType.SmallInteger;
								break;
							case "Integer":
                                Attribute.DataType = ecv_FieldType.Integer;
								break;
							case "Single":
                                Attribute.DataType = ecv_FieldType.Single;
								break;
							case "Double":
                                Attribute.DataType = ecv_FieldType.Double;
								break;
							case "Date":
                                Attribute.DataType = ecv_FieldType.Date;
								break;
							case "OID":
                                Attribute.DataType = ecv_FieldType.OID;
								break;
							case "Geometry":
                                Attribute.DataType = ecv_FieldType.Geometry;
								break;
							case "Blob":
                                Attribute.DataType = ecv_FieldType.Blob;
								break;
						}
						break;
					case "Length":
						length = Int32.Parse(Setting.InnerText);
                        Attribute.Length = length;
						break;
				}
			}
            // FieldProps is built after the loop so it reflects the final FieldName, DataType and
            // FieldAlias, whatever order the child elements come in. Built inside the loop, it
            // would capture only the values read so far. For example, FieldAlias appearing after
            // DataType would otherwise be missed.
            Attribute.FieldProps = new CVFieldProps(Attribute.FieldName, Attribute.DataType) { AliasName = Attribute.FieldAlias };
            Attribute.FieldProps.Length = length;
			return Attribute;
		}

		private void ReadAssumptions(ICVAssumptionCollection Assumptions, XmlNode Node)
		{
			foreach(XmlNode Assump in Node.ChildNodes)
			{
				if(Assump.Name=="Assumption")
				{
					Assumptions.Add(ReadAssumption(Assump));
				}
			}
		}

		/// <summary>
		/// The ID and Name attributes are required. Values resolve their scenario through
		/// _Analysis.Scenarios, which is why scenarios are read before assumptions.
		/// </summary>
		private ICVAssumption ReadAssumption(XmlNode Node)
		{
			ICVAssumption Assumption = new CVAssumption(_Analysis);

			Assumption.ID = new Guid(Node.Attributes["ID"].Value);
			Assumption.Name = Node.Attributes["Name"].Value;


			foreach(XmlNode Setting in Node.ChildNodes)
			{
				switch(Setting.Name)
				{
					case "Description":
						Assumption.Description = Setting.InnerText;
						break;
					case "Decimals":
						Assumption.Decimals = Int32.Parse(Setting.InnerText);
						break;
					case "Units":
						Assumption.Units = Setting.InnerText;
						break;
					case "Category":
						Assumption.Category = Setting.InnerText;
						break;
					case "MinLabel":
						Assumption.MinLabel = Setting.InnerText;
						break;
					case "MaxLabel":
						Assumption.MaxLabel = Setting.InnerText;
						break;
					case "DefaultLabel":
						Assumption.DefaultLabel = Setting.InnerText;
						break;
					case "IsTied":
						Assumption.IsTied = Boolean.Parse(Setting.InnerText);
						break;
					case "IsFixed":
						Assumption.IsFixed = Boolean.Parse(Setting.InnerText);
						break;
					case "AutoLabels":
						Assumption.AutoLabels = Boolean.Parse(Setting.InnerText);
						break;
					case "Range":
						// ReadRange returns null for an unrecognised Type attribute, and that null
						// is stored as the assumption's range.
						Assumption.Range = ReadRange(Setting);
						break;
					case "Values":
						ReadValues(Assumption, Setting);
						break;
				}
			}

			return Assumption;
		}

		private void ReadIndicators(ICVIndicatorCollection Indicators, XmlNode Node)
		{
			foreach(XmlNode Indic in Node.ChildNodes)
			{
				if(Indic.Name=="Indicator")
				{
					Indicators.Add(ReadIndicator(Indic));
				}
			}
		}

		/// <summary>
		/// The ID and Name attributes are required. As with assumptions, per-scenario values are
		/// read through ReadValues and depend on scenarios already being present.
		/// </summary>
		private ICVIndicator ReadIndicator(XmlNode Node)
		{
			ICVIndicator Indicator = null;

			Indicator = new CVIndicator(_Analysis);

			Indicator.ID = new Guid(Node.Attributes["ID"].Value);
			Indicator.Name = Node.Attributes["Name"].Value;

			foreach(XmlNode Setting in Node.ChildNodes)
			{
				switch(Setting.Name)
				{
					case "Description":
						Indicator.Description = Setting.InnerText;
						break;
					case "Decimals":
						Indicator.Decimals = Int32.Parse(Setting.InnerText);
						break;
					case "Units":
						Indicator.Units = Setting.InnerText;
						break;
					case "Formula":
						Indicator.SetFormulaString(Setting.InnerText, false);
						break;
					case "Category":
						Indicator.Category = Setting.InnerText;
						break;
					case "Values":
						ReadValues(Indicator, Setting);
						break;
                    case "FormulaConditions":
                        Indicator.FormulaConditions = (ecv_FormulaExecutionCondition)Int32.Parse(Setting.InnerText);
						break;
					case "IsLinked":
						Indicator.IsLinked = Boolean.Parse(Setting.InnerText);
						break;
            // The text must be a GUID string; an empty element makes the Guid constructor throw a
            // FormatException.
            case "ParentIndicatorID":
              Indicator.ParentIndicatorID = new Guid(Setting.InnerText);
              break;
				}
			}

			return Indicator;
		}

		private void ReadIndicators360(ICVIndicator360Collection Indicators360, XmlNode Node)
		{
			foreach(XmlNode Indic in Node.ChildNodes)
			{
				if(Indic.Name=="Indicator360")
				{
					Indicators360.Add(ReadIndicator360(Indic));
				}
			}
		}

		/// <summary>
		/// The Name and Units attributes are required constructor arguments. Each collection case
		/// creates a new list or dictionary, so a repeated element keeps only the last one's
		/// contents. Dictionary.Add throws an ArgumentException when two children in one
		/// RequiredLayers or RequiredAttributes element share a Name.
		/// </summary>
		private ICVIndicator360 ReadIndicator360(XmlNode Node)
		{
			ICVIndicator360 Indicator = null;

			Indicator = new CVIndicator360(_Analysis, Node.Attributes["Name"].Value, Node.Attributes["Units"].Value);

			foreach(XmlNode Setting in Node.ChildNodes)
			{
				switch(Setting.Name)
				{
                                        case "Indicators":
						Indicator.SelectedIndicators = new System.Collections.Generic.List<string>();
						// Every child's text is collected, whatever that child element is named.
						foreach(XmlNode Indic in Setting.ChildNodes)
						{
							Indicator.SelectedIndicators.Add(Indic.InnerText);
						}
						break;
                                        case "RequiredLayers":
						Indicator.RequiredLayers = new System.Collections.Generic.Dictionary<string, string>();
						foreach(XmlNode Reqd in Setting.ChildNodes)
						{
							Indicator.RequiredLayers.Add(Reqd.Attributes["Name"].Value, Reqd.InnerText);
						}
						break;
                                        case "RequiredAttributes":
						Indicator.RequiredAttributes = new System.Collections.Generic.Dictionary<string, string>();
						foreach(XmlNode Reqd in Setting.ChildNodes)
						{
							Indicator.RequiredAttributes.Add(Reqd.Attributes["Name"].Value, Reqd.InnerText);
						}
						break;
                                        case "DistanceMeasurementType":
					  	    Indicator.DistanceMeasurementType = Setting.InnerText;
						    break;
                                        case "NetworkCutoffDistance":
					  	    Indicator.NetworkCutoffDistance = Setting.InnerText;
						    break;
                                        case "NetworkSearchTolerance":
					  	    Indicator.NetworkSearchTolerance = Setting.InnerText;
						    break;
				}
			}

			return Indicator;
		}

		/// <summary>
		/// The Type attribute picks one of four range kinds. Any other value skips every branch and
		/// returns null. Each branch requires ID and Name attributes. Numbers are parsed with
		/// Double.Parse under the current culture, so the decimal separator in the file has to
		/// match the machine's culture.
		/// </summary>
		private ICVRange ReadRange(XmlNode Node)
		{
			ICVRange Range = null;

			string RangeType = Node.Attributes["Type"].Value;

			if(RangeType=="Continuous")
			{
				ICVContinuousRange Continuous = new CVContinuousRange(_Analysis);
				Range = Continuous;
				Continuous.ID = new Guid(Node.Attributes["ID"].Value);
				Continuous.Name = Node.Attributes["Name"].Value;
				foreach(XmlNode Setting in Node.ChildNodes)
				{
					switch(Setting.Name)
					{
						case "Units":
							Continuous.Units = Setting.InnerText;
							break;
						case "Default":
							Continuous.Default = Double.Parse(Setting.InnerText);
							break;
						case "Increment":
							Continuous.Increment = Double.Parse(Setting.InnerText);
							break;
						case "MaxActive":
							Continuous.MaxActive = Boolean.Parse(Setting.InnerText);
							break;
						case "Maximum":
							Continuous.Maximum = Double.Parse(Setting.InnerText);
							break;
						case "MaxInRange":
							Continuous.MaxInRange = Boolean.Parse(Setting.InnerText);
							break;
						case "MinActive":
							Continuous.MinActive = Boolean.Parse(Setting.InnerText);
							break;
						case "Minimum":
							Continuous.Minimum = Double.Parse(Setting.InnerText);
							break;
						case "MinInRange":
							Continuous.MinInRange = Boolean.Parse(Setting.InnerText);
							break;
					}
				}
			}
			else if(RangeType=="ChoiceNumber")
			{
				ICVDiscreteRange Discrete = new CVDiscreteRange(_Analysis, ecv_RangeType.ChoiceNumber);
				Range = Discrete;
				Discrete.ID = new Guid(Node.Attributes["ID"].Value);
				Discrete.Name = Node.Attributes["Name"].Value;
				// Choices is set to an empty list first, so a range with no Choices element ends
				// with an empty list rather than null. The ChoiceString and ChoiceBoolean branches
				// below do the same.
				Discrete.Choices = new ArrayList();
				foreach(XmlNode Setting in Node.ChildNodes)
				{
					switch(Setting.Name)
					{
						case "Units":
							Discrete.Units = Setting.InnerText;
							break;
						case "Default":
							// The Default value is parsed with the same type the choices use: a
							// number here, a string or a boolean in the branches below.
							Discrete.Default = new CVValue(Double.Parse(Setting.InnerText));
							break;
						case "Choices":
							Discrete.Choices = ReadChoices(Setting, ecv_RangeType.ChoiceNumber);
							break;
					}
				}
			}
			else if(RangeType=="ChoiceString")
			{
				ICVDiscreteRange Discrete = new CVDiscreteRange(_Analysis, ecv_RangeType.ChoiceString);
				Range = Discrete;
				Discrete.ID = new Guid(Node.Attributes["ID"].Value);
				Discrete.Name = Node.Attributes["Name"].Value;
				Discrete.Choices = new ArrayList();
				foreach(XmlNode Setting in Node.ChildNodes)
				{
					switch(Setting.Name)
					{
						case "Units":
							Discrete.Units = Setting.InnerText;
							break;
						case "Default":
							Discrete.Default = new CVValue(Setting.InnerText);
							break;
						case "Choices":
							Discrete.Choices = ReadChoices(Setting, ecv_RangeType.ChoiceString);
							break;
					}
				}
			}
			else if(RangeType=="ChoiceBoolean")
			{
				ICVDiscreteRange Discrete = new CVDiscreteRange(_Analysis, ecv_RangeType.ChoiceBoolean);
				Range = Discrete;
				Discrete.ID = new Guid(Node.Attributes["ID"].Value);
				Discrete.Name = Node.Attributes["Name"].Value;
				Discrete.Choices = new ArrayList();
				foreach(XmlNode Setting in Node.ChildNodes)
				{
					switch(Setting.Name)
					{
						case "Units":
							Discrete.Units = Setting.InnerText;
							break;
						case "Default":
							Discrete.Default = new CVValue(Boolean.Parse(Setting.InnerText));
							break;
						case "Choices":
							Discrete.Choices = ReadChoices(Setting, ecv_RangeType.ChoiceBoolean);
							break;
					}
				}
			}
			return Range;
		}

		/// <summary>
		/// Each Choice child's text is converted according to RangeType. For example, "2.5" becomes
		/// a double for ChoiceNumber, stays a string for ChoiceString, and makes Boolean.Parse
		/// throw for ChoiceBoolean. Children with other names are skipped, and any other RangeType
		/// returns an empty list.
		/// </summary>
		private ArrayList ReadChoices(XmlNode Node, ecv_RangeType RangeType)
		{
			ArrayList Choices = new ArrayList();

			foreach(XmlNode Choice in Node.ChildNodes)
			{
				if(Choice.Name=="Choice")
				{
					if(RangeType==ecv_RangeType.ChoiceNumber)
						Choices.Add(Double.Parse(Choice.InnerText));
					else if (RangeType==ecv_RangeType.ChoiceString)
						Choices.Add(Choice.InnerText);
					else if (RangeType==ecv_RangeType.ChoiceBoolean)
						Choices.Add(Boolean.Parse(Choice.InnerText));
				}
			}

			return Choices;
		}

		/// <summary>
		/// The element's ComponentType decides the cast once, before the loop. Scenario is filled
		/// through ref by ReadValue, so each value is stored under the scenario named on its own
		/// Value element. For component types other than assumption or indicator, values are parsed
		/// but not stored.
		/// </summary>
		private void ReadValues(ICVElement Element, XmlNode Node)
		{
			ICVValue Value = null;
			ICVScenario Scenario = null;
			ICVAssumption Assumption = null;
			ICVIndicator Indicator = null;

			if (Element.ComponentType == ecv_ComponentType.Assumption)
				Assumption = (ICVAssumption)Element;
			else if (Element.ComponentType == ecv_ComponentType.Indicator)
				Indicator = (ICVIndicator)Element;

			foreach(XmlNode Val in Node.ChildNodes)
			{
				if(Val.Name=="Value")
				{
					 Value = ReadValue(Val, ref Scenario);
					if (Element.ComponentType==ecv_ComponentType.Assumption)
						Assumption.SetValue(Scenario, Value);
					else if (Element.ComponentType==ecv_ComponentType.Indicator)
						Indicator.SetValue(Scenario, Value);
				}
			}
			
		}

		/// <summary>
		/// Returns the value and, through the ref parameter, the scenario it belongs to.
		/// </summary>
		private ICVValue ReadValue(XmlNode Node, ref ICVScenario Scenario)
		{
			// <Value Scenario="Existing" ValueType="Number">
			//     <ValueString>4</ValueString>  
			// </Value>
			CVValue Value = new CVValue();
			string sValue = null;

            // A ScenarioID attribute is preferred and looked up by GUID. Only when it is absent is
            // the Scenario name attribute used, and then that attribute is required.
            if (Node.Attributes["ScenarioID"] != null)
            {
                Guid scenID = new Guid (Node.Attributes["ScenarioID"].Value);
                Scenario = _Analysis.Scenarios[scenID];
            }
            else
            // this old version
            {

			    Scenario = _Analysis.Scenarios[Node.Attributes["Scenario"].Value];
            }



			// If several ValueString children exist, the last one wins. With none, sValue stays
			// null and null is passed to the CVValue constructor.
			foreach(XmlNode ValueAttr in Node.ChildNodes)
			{
				string valueName = ValueAttr.Name;
				if (valueName == "ValueString") 
					sValue = ValueAttr.InnerText;
			}
			// ValueType is a required attribute. Text that matches no case returns the default
			// CVValue created above.
			switch(Node.Attributes["ValueType"].Value)
			{
				case "String":
					Value = new CVValue(ecv_ValueType.String, sValue);
					break;
				case "Number":
					Value = new CVValue(ecv_ValueType.Number, sValue);
					break;
				case "Boolean":
					Value = new CVValue(ecv_ValueType.Boolean, sValue);
					break;
				case "Value":
					Value = new CVValue(ecv_ValueType.Value, sValue);
					break;
			}
			return Value;
		}

		private void ReadAlerts(ICVAlertCollection Alerts, XmlNode Node)
		{
			foreach(XmlNode Aler in Node.ChildNodes)
			{
				if(Aler.Name=="Alert")
				{
					Alerts.Add(ReadAlert(Aler));
				}
			}
		}

		/// <summary>
		/// Settings are read in up to two passes, because a LinkElement can be resolved only once
		/// LinkType is known, and the file may list LinkElement first. For example, a LinkElement
		/// followed by a LinkType of Indicator is skipped in pass one, which records the type. Pass
		/// two then resolves the link through _Analysis.Indicators.
		/// </summary>
		private ICVAlert ReadAlert(XmlNode Node)
		{
			ecv_ComponentType LinkType = ecv_ComponentType.All;
			Guid LinkGuid;
			ICVAlert Alert = null, AlertTemp = null;
			bool Done = false;
			int Pass = 0;

			Alert = new CVAlert(_Analysis);

			Alert.ID = new Guid(Node.Attributes["ID"].Value);
			Alert.Name = Node.Attributes["Name"].Value;
			
			// A second pass runs only if the first never reached a LinkElement with a known type.
			// In that pass every other setting is applied again from the same text, and Range is
			// read again into a new range object.
			while(!Done && Pass < 2)
			{
				++Pass;
				foreach(XmlNode Setting in Node.ChildNodes)
				{
					switch(Setting.Name)
					{

						case "Description":
							Alert.Description = Setting.InnerText;
							break;
						case "AlertInRange":
							Alert.AlertInRange = Boolean.Parse(Setting.InnerText);
							break;
						case "LinkType":
							// GetElemType ignores case, and unknown text maps to All, which the
							// LinkElement case treats as not yet known.
							LinkType = GetElemType(Setting.InnerText);
							break;
						case "LinkElement":
							LinkGuid = new Guid(Setting.InnerText);
							// While LinkType is still All, the link is skipped without setting
							// Done, which leaves room for the second pass.
							if (LinkType==ecv_ComponentType.All) break;
							if (LinkType==ecv_ComponentType.Assumption)
								Alert.LinkElement = _Analysis.Assumptions[LinkGuid];
							else if (LinkType==ecv_ComponentType.Attribute)
								Alert.LinkElement = _Analysis.Attributes.GetByID(LinkGuid);
							else if (LinkType==ecv_ComponentType.Indicator)
								Alert.LinkElement = _Analysis.Indicators[LinkGuid];
							// Done is set for any known LinkType, including types such as Layer
							// that assign no LinkElement here, so such an alert ends after one
							// pass with no link.
							Done=true;
							break;
						case "AlertOn":
							Alert.AlertOn = Boolean.Parse(Setting.InnerText);
							break;
						case "Color":
							// The colour is stored as a signed 32-bit ARGB integer; for example,
							// -16776961 is 0xFF0000FF, which is opaque blue.
							Alert.Color = System.Drawing.Color.FromArgb(Int32.Parse(Setting.InnerText));
							break;
						case "ColorOn":
							Alert.ColorOn = Boolean.Parse(Setting.InnerText);
							break;
						case "IconOn":
							Alert.IconOn = Boolean.Parse(Setting.InnerText);
							break;
						case "UserMessage":
							Alert.UserMessage = Setting.InnerText;
							break;
						case "Range":
							Alert.Range = ReadRange(Setting);
							break;
                                                case "IsMediaAlert":
                                                        Alert.IsMediaAlert = Boolean.Parse(Setting.InnerText);
							break;
                                                case "MediaFile":
                                                        Alert.MediaFile = Setting.InnerText;
							break;
					}
				}	
			}
			return Alert;
		}

		private void ReadCharts(ICVChartCollection Charts, XmlNode Node)
		{
			foreach(XmlNode Ch in Node.ChildNodes)
			{
				if(Ch.Name=="Chart")
				{
					Charts.Add(ReadChart(Ch));
				}
			}
		}

		/// <summary>
		/// The Name attribute becomes the chart's Title. AutoYSize is set to true first, so a chart
		/// with no AutoYSize element sizes its Y axis automatically.
		/// </summary>
		private ICVChart ReadChart(XmlNode Node)
		{
			ICVChart Chart = null;

			Chart = new CVChart(_Analysis);

			Chart.ID = new Guid(Node.Attributes["ID"].Value);
			Chart.Title = Node.Attributes["Name"].Value;
			Chart.AutoYSize = true;
			foreach(XmlNode Setting in Node.ChildNodes)
			{
				switch(Setting.Name)
				{
					case "Subtitle":
						Chart.Subtitle = Setting.InnerText;
						break;
					case "Type":
						// Type text that matches no case leaves the chart type as constructed.
						switch(Setting.InnerText)
						{
							case "Bar":
                                Chart.Type = ecv_ChartType.Bar;
								break;
							case "Pie":
                                Chart.Type = ecv_ChartType.Pie;
								break;
							case "Point":
                                Chart.Type = ecv_ChartType.Point;
								break;
							case "Line":
                                Chart.Type = ecv_ChartType.Line;
								break;
							case "Doughnut":
                                Chart.Type = ecv_ChartType.Doughnut;
								break;
							case "Column":
								Chart.Type = ecv_ChartType.Column;
								break;
							case "Stacked":
                                Chart.Type = ecv_ChartType.Stacked;
								break;
							case "Range":
								Chart.Type = ecv_ChartType.Range;
								break;
						}
						break;
					case "Chart3D":
						Chart.Chart3D = Boolean.Parse(Setting.InnerText);
						break;
					case "ShowValues":
						Chart.ShowValues = Boolean.Parse(Setting.InnerText);
						break;
					case "ShowLegend":
						Chart.ShowLegend = Boolean.Parse(Setting.InnerText);
						break;
					case "AutoYSize":
						Chart.AutoYSize = Boolean.Parse(Setting.InnerText);
						break;
					case "Decimals":
						Chart.Decimals = Int32.Parse(Setting.InnerText);
						break;
					case "XLabel":
						Chart.XLabel = Setting.InnerText;
						break;
					case "XShowGrid":
						Chart.XShowGrid = Boolean.Parse(Setting.InnerText);
						break;
					case "YLabel":
						Chart.YLabel = Setting.InnerText;
						break;
					case "YShowGrid":
						Chart.YShowGrid = Boolean.Parse(Setting.InnerText);
						break;
					case "YMax":
						Chart.YMax = Double.Parse(Setting.InnerText);
						break;
					case "YMin":
						Chart.YMin = Double.Parse(Setting.InnerText);
						break;
					case "YStep":
						Chart.YStep = Double.Parse(Setting.InnerText);
						break;
					case "ChartItems":
						ReadChartItems(Chart, Setting);
						break;
					case "ChartLines":
						ReadChartLines(Chart, Setting);
						break;
					case "VerticalLabels":
						Chart.VerticalLabels = Boolean.Parse(Setting.InnerText);
						break;
					case "OutsideLabels":
						Chart.OutsideLabels = Boolean.Parse(Setting.InnerText);
						break;
					case "ChartStrips":
						ReadChartStrips(Chart, Setting);
						break;
					case "XShowValues":
						Chart.XShowValues = Boolean.Parse(Setting.InnerText);
						break;
					case "RangeMarkers":
						Chart.RangeMarkers = Boolean.Parse(Setting.InnerText);
						break;
				}
			}

			return Chart;
		}

		private void ReadChartItems(ICVChart Chart, XmlNode Node)
		{
			foreach(XmlNode Item in Node.ChildNodes)
			{
				if(Item.Name=="ChartItem")
				{
					ReadChartItem(Chart, Item);
				}
			}
		}

		/// <summary>
		/// Settings are gathered into locals and the item is created once, after the loop, because
		/// Chart.NewItem takes the element, colour, label, pattern and fill together. Target lines,
		/// range position and sort attribute can only be attached after that. Like ReadAlert, it
		/// runs up to two passes so an element listed before its link type can still be resolved.
		/// </summary>
		private void ReadChartItem(ICVChart Chart, XmlNode Node)
		{
			ICVElement Elem = null;
			ecv_ComponentType LinkType = ecv_ComponentType.All, LinkType_51 = ecv_ComponentType.All;
			System.Drawing.Color Color = new System.Drawing.Color();
			string Label = null;
			int Pattern = 0;
			bool GradientFill = false, Done = false;
			ICVChartItem Item = null; 
			bool HasTargetLine = false;
			ICVElement TargetElement = null;
			System.Drawing.Color TargetColor = new System.Drawing.Color();
			double TargetValue = 0.0;
			ecv_ChartItemTarget TargetType = ecv_ChartItemTarget.None;
			string RangeValue = "";
			bool RangeValueIsElement = false;
			ICVAttribute SortAttribute = null;
			TargetElement = null;
			int Pass = 0;

			while(!Done && Pass < 2)
			{
				++Pass;
				foreach(XmlNode Setting in Node.ChildNodes)
				{
					switch(Setting.Name)
					{
						case "LinkType":
							LinkType = GetElemType(Setting.InnerText);
							break;
						case "LinkType_51":
							LinkType_51 = GetElemType(Setting.InnerText);
							// LinkType_51 also overrides LinkType; an Element_51 lookup uses
							// LinkType_51 itself, so an older LinkType element after it has no effect.
							LinkType = LinkType_51;
							break;
						case "Element_51":
							Guid Element_51 = new Guid(Setting.InnerText);
							if (LinkType_51 == ecv_ComponentType.All) break;
							else if (LinkType_51 == ecv_ComponentType.Assumption)
								Elem = _Analysis.Assumptions[Element_51];
							else if (LinkType_51 == ecv_ComponentType.Indicator)
								Elem = _Analysis.Indicators[Element_51];
							else if (LinkType_51 == ecv_ComponentType.Attribute)
								Elem = (ICVElement)_Analysis.Attributes[Element_51];
							Done = true;
							break;
						// An Element entry is ignored once Elem is already set, so a resolved
						// Element_51 wins over Element even when Element comes first in a later
						// pass.
						case "Element":  
							if (Elem != null) break;
							Guid LinkGuid = new Guid(Setting.InnerText);
							if (LinkType==ecv_ComponentType.All) break;
							if (LinkType==ecv_ComponentType.Assumption)
								Elem = _Analysis.Assumptions[LinkGuid];
							else if (LinkType==ecv_ComponentType.Indicator)
								Elem = _Analysis.Indicators[LinkGuid];
							else if (LinkType==ecv_ComponentType.Attribute)
								Elem = (ICVElement)_Analysis.Attributes[LinkGuid];
							Done=true;
							break;
						case "Color":
							Color = System.Drawing.Color.FromArgb(Int32.Parse(Setting.InnerText));
							break;
						case "HatchStyle":
							// Once SolidColor has set Pattern to -1, HatchStyle no longer changes
							// it, though an explicit Pattern element still does. For example, with
							// HatchStyle 5 then SolidColor true, Pattern ends as -1, and in a
							// second pass HatchStyle is skipped.
							if (Pattern == -1) break;
							Pattern = Int32.Parse(Setting.InnerText);
							break;
						case "SolidColor":
							if (!Boolean.Parse(Setting.InnerText)) break;
							Pattern = -1;
							GradientFill = true;
							break;
						case "GradientFill":
							GradientFill = Boolean.Parse(Setting.InnerText);
							break;
						case "Pattern":
							Pattern = Int32.Parse(Setting.InnerText);
							break;
						case "Label":
							Label = Setting.InnerText;
							break;
						case "HasTarget":
							HasTargetLine = Boolean.Parse(Setting.InnerText);
							break;
						case "TargetElement":
							// An empty string or the empty GUID means no target element. A GUID is
							// looked up among assumptions first, then indicators. A GUID found in
							// neither leaves TargetElement null, which produces a fixed-value
							// target line.
							if (Setting.InnerText == "") break;
							Guid eleID = new Guid(Setting.InnerText);
							if (eleID.Equals(System.Guid.Empty))
								break;
							if (_Analysis.Assumptions[eleID] != null)
								TargetElement = _Analysis.Assumptions[eleID] as ICVElement;
							else if (_Analysis.Indicators[eleID] != null)
								TargetElement = _Analysis.Indicators[eleID] as ICVElement;
							break;
						case "TargetColor":
							TargetColor = System.Drawing.Color.FromArgb(Int32.Parse(Setting.InnerText));
							break;
						case "TargetValue":
							TargetValue = Double.Parse(Setting.InnerText);
							break;
						case "TargetType":
							// Enum.Parse ignores case here, but text naming no member throws out
							// of the whole Read.
							TargetType = (ecv_ChartItemTarget)Enum.Parse(typeof(ecv_ChartItemTarget), Setting.InnerText, true);
							break;
						case "RangeValue":
							ReadChartValueNode(Setting, out RangeValueIsElement, out RangeValue);
							break;
						case "SortAttribute":
							if (Setting.InnerText != "")
							{
								Guid SortAttributeID = new Guid(Setting.InnerText);

								if(!SortAttributeID.Equals(System.Guid.Empty))
                                    SortAttribute = _Analysis.Attributes[SortAttributeID] as ICVAttribute;

							}
							break;
					}
				}	
			}
			// For example, SolidColor true sets Pattern to -1 and GradientFill to true, and
			// Pattern is then replaced with CVChartDefaultSettings.DefaultFillPattern. If a later
			// GradientFill false clears the flag, Pattern stays -1 and is passed on as is.
			if (GradientFill && Pattern == -1)
				Pattern = CVChartDefaultSettings.DefaultFillPattern;
			Item = Chart.NewItem(Elem, Color, Label, Pattern, GradientFill);
			// A target line is added only when HasTarget is true. A resolved TargetElement gives
			// an element-bound line; otherwise TargetValue, 0.0 by default, gives a fixed line.
			// TargetType replaces the item's own setting only when the file named a type other
			// than None.
			if (HasTargetLine)
			{
				if (TargetElement == null)
					Chart.NewTargetLine(TargetValue, TargetColor, Item);
				else
					Chart.NewTargetLine(TargetElement, TargetColor, Item);
				if (TargetType != ecv_ChartItemTarget.None)
					Item.TargetType = TargetType;
			}
			// RangeValue holds the raw Value attribute text, and it is applied only when
			// non-empty, so an absent attribute leaves the item's range position as NewItem set
			// it.
			if (RangeValue != "")
				Item.RangePosition.ValueString = RangeValue;

			// Always assigned, so an item with no valid SortAttribute ends with a null sort
			// attribute.
			Item.SortAttribute = SortAttribute;
		}

		private void ReadChartLines(ICVChart Chart, XmlNode Node)
		{
			foreach(XmlNode Item in Node.ChildNodes)
			{
				if(Item.Name=="ChartLine")
				{
					ReadChartLine(Chart, Item);
				}
			}
		}

		/// <summary>
		/// Colour, value and label default to an empty Color, 0.0 and null when their elements are
		/// absent.
		/// </summary>
		private void ReadChartLine(ICVChart Chart, XmlNode Node)
		{
			Color Color = new System.Drawing.Color();
			double Value = 0.0;
			string Label = null;
			ICVAlert Alert = null;
			ICVElement Element = null;
			


			foreach(XmlNode Setting in Node.ChildNodes)
			{
				switch(Setting.Name)
				{

					case "Color":
						Color = System.Drawing.Color.FromArgb(Int32.Parse(Setting.InnerText));
						break;
					case "Value":
						Value = Double.Parse(Setting.InnerText);
						break;
					case "Label":
						Label = Setting.InnerText;
						break;
					case "Alert":
						// An empty string or the empty GUID leaves Alert null. Otherwise the alert
						// is looked up by ID, which is why alerts are read before charts.
						if (Setting.InnerText=="") break;
						Guid AlertID = new Guid(Setting.InnerText);
						if(AlertID.Equals(System.Guid.Empty))
							break;
						Alert = _Analysis.Alerts[AlertID];
						break;
					case "Element":
						if (Setting.InnerText!="")
						{
							Guid ElementID = new Guid(Setting.InnerText);
							if(!ElementID.Equals(System.Guid.Empty))
							{
								if (_Analysis.Assumptions[ElementID]!=null)
									Element = _Analysis.Assumptions[ElementID];
								else if (_Analysis.Indicators[ElementID]!=null)
									Element = _Analysis.Indicators[ElementID];
							}
						}
						break;
				}
			}
			// When an assumption or indicator was resolved, the line follows that element and
			// Value and Alert are not passed. Otherwise a fixed line is created from Value, with
			// Alert possibly null.
			if(Element == null)
				Chart.NewLine(Alert, Label, Color, Value);
			else
				Chart.NewLine(Element, Label, Color);
		}

		private void ReadChartStrips(ICVChart Chart, XmlNode Node)
		{
			foreach(XmlNode Strip in Node.ChildNodes)
			{
				if(Strip.Name=="ChartStrip")
				{
					ReadChartStripLine(Chart, Strip);
				}
			}
		}

		/// <summary>
		/// The strip is created first with -1.0 placeholders, an empty label and gray, and is then
		/// filled in place. Values are placed by position: valueIndex advances once for every
		/// ChartStripValue child, whether or not its value could be set.
		/// </summary>
		private void ReadChartStripLine(ICVChart chart, XmlNode Node)
		{
			ICVChartStrip strip = chart.NewStrip(-1.0, -1.0, "", Color.Gray);
			bool valueIsElement = false;
			double value;
			string val = "";
			int valueIndex = 0;
			ICVElement valueItem;
			foreach(XmlNode Setting in Node.ChildNodes)
			{
				switch(Setting.Name)
				{
					case "ChartStripValue":
						val = "";
						ReadChartValueNode(Setting, out valueIsElement, out val);
						// For example, three children holding an element GUID, the text "abc", and
						// "5" set index 0 to the element and index 2 to 5.0. Index 1 keeps the
						// placeholder NewStrip gave it, because TryParse fails on "abc". The empty
						// GUID also uses up an index, through the early increment before break.
						if (valueIsElement)
						{
							// For an element value the text must be a GUID; anything else makes
							// the Guid constructor throw out of the whole Read.
							Guid ElementId = new Guid(val);
							if (ElementId.Equals(System.Guid.Empty))
							{
								++valueIndex;
								break;
							}
							valueItem = _Analysis.FindComponent(ElementId) as ICVElement;
							strip.SetValue(valueIndex, valueItem);
						}
						else
						{
							if (Double.TryParse(val, out value))
								strip.SetValue(valueIndex, value);
						}
						++valueIndex;
						break;
					case "Color":
						strip.Color = Color.FromArgb(Int32.Parse(Setting.InnerText));
						break;
					case "Label":
						strip.Label = Setting.InnerText;
						break;
				}

			}
		}

		/// <summary>
		/// Both outputs default to false and an empty string when their attributes are absent.
		/// TryParse sets isElement to false when the IsElement text is not a boolean.
		/// </summary>
		private void ReadChartValueNode(XmlNode node, out bool isElement, out string value)
		{
			isElement = false;
			value = "";
			if (node.Attributes["IsElement"] != null)
				Boolean.TryParse(node.Attributes["IsElement"].Value, out isElement);
			if (node.Attributes["Value"] != null)
				value = node.Attributes["Value"].Value;
			
		}

		/// <summary>
		/// View states whose StateText contains "GraphOnly" are read but not added to the
		/// collection.
		/// </summary>
		private void ReadViewStates(ICVViewStateCollection States, XmlNode Node)
		{
			foreach(XmlNode Sta in Node.ChildNodes)
			{
				if(Sta.Name=="ViewState")
				{
					ICVViewState ViewState = ReadViewState(Sta);
					if (!ViewState.StateText.Contains("GraphOnly"))
						States.Add(ViewState);
				}
			}
		}

		/// <summary>
		/// The ID and Name attributes are required. StateText is taken from the XML child's inner
		/// text, so any markup inside it arrives flattened to text.
		/// </summary>
		private ICVViewState ReadViewState(XmlNode Node)
		{
			ICVViewState ViewState = null;

			ViewState = new CVViewState(_Analysis);

			ViewState.ID = new Guid(Node.Attributes["ID"].Value);
			ViewState.Name = Node.Attributes["Name"].Value;


			foreach(XmlNode Setting in Node.ChildNodes)
			{
				switch(Setting.Name)
				{
					case "Description":
						ViewState.Description = Setting.InnerText;
						break;
					case "XML":
						ViewState.StateText = Setting.InnerText;
						break;
				}
			}

			return ViewState;
		}

		private void ReadLinks(ICVLinker Links, XmlNode Node)
		{
			foreach(XmlNode Lin in Node.ChildNodes)
			{
				if(Lin.Name=="Link")
				{
					Links.Add(ReadLink(Lin));
				}
			}
		}

		/// <summary>
		/// Every child is optional, and IDs or types that are absent keep CVLink's defaults. Type
		/// names go through GetElemType, so unknown names become All. A link stores GUIDs only and
		/// resolves no components here.
		/// </summary>
		private ICVLink ReadLink(XmlNode Node)
		{
			ICVLink Link = null;

			Link = new CVLink();

			foreach(XmlNode Setting in Node.ChildNodes)
			{
				switch(Setting.Name)
				{
					case "FromID":
						Link.FromID = new Guid(Setting.InnerText);
						break;
					case "FromType":
						Link.FromType = GetElemType(Setting.InnerText);
						break;
					case "FromScenarioID":
						Link.FromScenarioID = new Guid(Setting.InnerText);
						break;
					case "ToID":
						Link.ToID = new Guid(Setting.InnerText);
						break;
					case "ToType":
						Link.ToType = GetElemType(Setting.InnerText);
						break;
					case "ToScenarioID":
						Link.ToScenarioID = new Guid(Setting.InnerText);
						break;
				}
			}	

			return Link;
		}

        	/// <summary>
        	/// ReadReport returns null for reports it cannot build now or at all, and those are not
        	/// added.
        	/// </summary>
        	private void ReadReports(ICVReportCollection Reports, XmlNode Node)
		{
			ICVReport Report = null;

            foreach (XmlNode Rep in Node.ChildNodes)
			{
                if (Rep.Name == "Report")
                {
                    Report = ReadReport(Rep);
                    if (Report != null)
					{
						Reports.Add(Report);
					}
                }

            }
		}

		/// <summary>
		/// A report is built by cloning the template that _Analysis.Reports already holds for its
		/// ReportType, then overlaying name, optional ID and properties. Any exception, such as a
		/// missing ReportType or an unknown type name, is swallowed. When the throw comes after the
		/// clone, for example from a missing Name, the partly set clone is still returned and
		/// added.
		/// </summary>
		private ICVReport ReadReport(XmlNode Node)
		{
            ICVReport Report = null;
            string reportString = null;

            try
            {
                reportString = Node.Attributes["ReportType"].Value;
                ecv_ReportType RepType = (ecv_ReportType)Enum.Parse(typeof(ecv_ReportType), reportString, true);

                // A report type with no registered template is neither built nor dropped: the else
                // branch queues a call back into ReadReport, and this call returns null.
                if (_Analysis.Reports.GetReportByType(RepType) != null)
                {
                    Report = _Analysis.Reports.GetReportByType(RepType).Clone();
                    Report.ReportType = RepType;
                    Report.Name = Node.Attributes["Name"].Value;
                    if (Node.Attributes["ID"] != null)
                        Report.ID = new Guid(Node.Attributes["ID"].Value);

                    foreach (XmlNode Setting in Node.ChildNodes)
                    {
					    if (Setting.Name == "Properties")
					    {
						    Report.Fields = ReadProperties(Setting);
					    }
                    }
			    }
                else
                    // A decision tool's report: its tool adds the type when it starts, after the file is read.
                    ((CVReports)_Analysis.Reports).ReadLater(RepType, () => ReadReport(Node));
            }
            catch (System.Exception)
            {
            }
			return Report;
		}
			
		/// <summary>
		/// Returns a synchronized Hashtable wrapper. Each Property child needs both Name and Value
		/// attributes, and a repeated Name keeps the later value because the indexer overwrites.
		/// </summary>
		private Hashtable ReadProperties(XmlNode Node)
		{
			Hashtable Fields = Hashtable.Synchronized(new Hashtable());
			
			foreach (XmlNode Field in Node.ChildNodes)
			{
				if (Field.Name == "Property")
				{
					Fields[Field.Attributes["Name"].Value] = Field.Attributes["Value"].Value;
				}
			}

			return Fields;
		}

		private void ReadTools(ICVToolManager Tools, XmlNode Node)
		{
			foreach (XmlNode Tool in Node.ChildNodes)
			{
				if (Tool.Name == "Tool")
				{
					ReadToolSettings(Tools, Tool);
				}
			}
		}

		/// <summary>
		/// One ToolSetting hashtable is shared across all Settings children. After each one it is
		/// passed to SetToolSettings again, so a second Settings element adds to the same table.
		/// Without an ID attribute the settings are read but never handed to the tool manager.
		/// </summary>
		private void ReadToolSettings(ICVToolManager Tools, XmlNode Node)
		{
			Guid ID = new Guid();

			Hashtable ToolSetting = new Hashtable();

			foreach (XmlNode Setting in Node.ChildNodes)
			{
				if (Setting.Name == "Settings")
				{
					ReadDictionary(Setting, ToolSetting);

					if (Node.Attributes["ID"]!=null)
					{
						ID = new Guid(Node.Attributes["ID"].Value);
						
						Tools.SetToolSettings(ID, ToolSetting);
					}
				}
			}
		}

		private void ReadExternalTables(ICVExternalTableCollection tables, XmlNode node)
		{
			ICVExternalTable table = null;

			foreach(XmlNode Node in node.ChildNodes)
			{
				if (Node.Name=="ExternalTable")
				{
					table = ReadExternalTable(Node);
					if (table != null)
						tables.Add(table);
				}
			}
		}

		/// <summary>
		/// Scenario and layer are resolved by GUID from collections filled earlier in ReadAnalysis.
		/// If no layer was resolved, including when LayerID is absent, the table is discarded and
		/// null is returned.
		/// </summary>
		private ICVExternalTable ReadExternalTable(XmlNode node)
		{
			CVExternalTable externalTable = new CVExternalTable(_Analysis);
			foreach (XmlNode Node in node.ChildNodes)
			{
				switch (Node.Name)
				{
					case "FirstRowFieldNames":
						externalTable.FirstRowFieldNames = Boolean.Parse(Node.InnerText);
						break;
					case "ScenarioID":
						externalTable.Scenario = _Analysis.Scenarios[new Guid(Node.InnerText)];
						break;
					case "LayerID":
						externalTable.Layer = _Analysis.Layers[new Guid(Node.InnerText)];
						break;
					case "SourceFile":
						externalTable.SourceFile = Node.InnerText;
						break;
					case "LastChanged":
						// The value is a Windows file time, 100-nanosecond ticks counted from 1601
						// UTC, which FromFileTime converts to local time.
						externalTable.LastChanged = DateTime.FromFileTime(Int64.Parse(Node.InnerText));
						break;
					case "Fields":
						ReadExternalTableFields(externalTable.Fields, Node);
						break;
					case "WorksheetName":
						externalTable.WorksheetName = Node.InnerText;
						break;
					case "AutoUpdate":
						externalTable.AutoUpdate = bool.Parse(Node.InnerText);
						break;
					case "AutoAddColumns":
						externalTable.AutoAddColumns = bool.Parse(Node.InnerText);
						break;
					case "AutoDeleteColumns":
						externalTable.AutoDeleteColumns = bool.Parse(Node.InnerText);
						break;
				}
			}
			if (externalTable.Layer == null)
				return null;
			return externalTable;
		}

		private void ReadExternalTableFields(ICVExternalTableFieldCollection fields, XmlNode node)
		{
			ICVExternalTableField field = null;

			foreach(XmlNode Node in node.ChildNodes)
			{
				if (Node.Name=="Field")
				{
					field = ReadExternalTableField(Node);
					fields.Add(field);
				}
			}
		}

		private ICVExternalTableField ReadExternalTableField(XmlNode node)
		{
			CVExternalTableField field = new CVExternalTableField();

			foreach (XmlNode Node in node.ChildNodes)
			{
				switch (Node.Name)
				{
					case "ExternalField":
						field.ExternalFieldName = Node.InnerText;
						break;
					case "InternalField":
						field.InternalFieldName = Node.InnerText;
						break;
					case "DataType":
						// DataType is stored as the esriFieldType enum's integer value and cast
						// back without name lookup.
						field.DataType = (esriFieldType)Int32.Parse(Node.InnerText);
						break;
					case "FieldLength":
						field.FieldLength = Int32.Parse(Node.InnerText);
						break;
				}
			}

			return field;
		}

		private void ReadExtProps(ICVAnalysis Analysis, XmlNode Node)
		{
			foreach(XmlNode Node2 in Node.ChildNodes)
			{
				if (Node2.Name=="ExtendedPropertyCategory")
				{
					ReadExtPropCategory(Analysis, Node2);
				}
			}
		}

		/// <summary>
		/// The Name attribute is required. As with tool settings, one Props hashtable accumulates
		/// every Settings child and is passed to SetExtendedProperties after each, so the last call
		/// holds the union.
		/// </summary>
		private void ReadExtPropCategory(ICVAnalysis Analysis, XmlNode Node)
		{
			string CatName = null;
			Hashtable Props = new Hashtable();

			CatName = Node.Attributes["Name"].Value;

			foreach(XmlNode Setting in Node.ChildNodes)
			{
				if (Setting.Name=="Settings")
				{
				ReadDictionary(Setting, Props);
				Analysis.SetExtendedProperties(CatName, Props);
				}
			}
			return;
		}

		/// <summary>
		/// Each child becomes one dictionary entry. An element named Entry takes its key from a Key
		/// attribute; any other element uses its own element name as the key. Every child needs a
		/// Type attribute. Hashtable and ListDictionary types recurse into a new dictionary,
		/// ArrayList reads a list, and other types convert the inner text through GetDictValue. A
		/// repeated key keeps the last value.
		/// </summary>
		private void ReadDictionary(XmlNode Node, IDictionary Dict)
		{
			string Name = null;
			string Type = null;

			foreach(XmlNode Item in Node.ChildNodes)
			{
                if (Item.Name == "Entry")
                {
                    Name = Item.Attributes["Key"].Value;
                }
                else
                {
                    Name = Item.Name;
                }
				Type = Item.Attributes["Type"].Value;

				if(Type == "Hashtable")
				{
					Hashtable Child = new Hashtable();
					ReadDictionary(Item, Child);
					Dict[Name] = Child;
				}
				else if (Type == "ListDictionary")
				{
					ListDictionary Child = new ListDictionary();
					ReadDictionary(Item, Child);
					Dict[Name] = Child;
				}
				else if (Type == "ArrayList")
				{
					ArrayList Child = new ArrayList();
					ReadList(Item, Child);
					Dict[Name] = Child;
				}
				else
				{
					Dict[Name] = GetDictValue(Item.InnerText, Type);
				}
			}
		}

		/// <summary>
		/// Only children named Item are read, each needing a Type attribute, and they are appended
		/// in document order. Nesting rules match ReadDictionary, so lists and dictionaries can
		/// contain one another to any depth.
		/// </summary>
		private void ReadList(XmlNode Node, IList Col)
		{
			string Type = null;

			foreach(XmlNode Item in Node.ChildNodes)
			{
				if (Item.Name=="Item")
				{
					Type = Item.Attributes["Type"].Value;
	
					if(Type == "Hashtable")
					{
						Hashtable Child = new Hashtable();
						ReadDictionary(Item, Child);
						Col.Add(Child);
					}
					else if (Type == "ListDictionary")
					{
						ListDictionary Child = new ListDictionary();
						ReadDictionary(Item, Child);
						Col.Add(Child);
					}
					else if (Type == "ArrayList")
					{
						ArrayList Child = new ArrayList();
						ReadList(Item, Child);
						Col.Add(Child);
					}
					else
					{
						Col.Add(GetDictValue(Item.InnerText, Type));
					}
				}
			}
		}

		/// <summary>
		/// Converts text by its declared type name. Numbers use the current culture through the
		/// Parse methods. Date expects month/day/year and DateTime adds a 24-hour time. Any
		/// unrecognised type, including a missing one, returns the text unchanged as a string. A
		/// parse failure throws out of the whole Read.
		/// </summary>
		private object GetDictValue(string val, string type)
		{
			switch(type)
			{
				case "Integer":
					return Int32.Parse(val);
				case "Short":
					return Int16.Parse(val);
				case "Double":
					return Double.Parse(val);
				case "Single":
					return Single.Parse(val);
				case "Boolean":
					return Boolean.Parse(val);
				case "Date":
					return DateTime.ParseExact(val, "MM/dd/yyyy", System.Globalization.CultureInfo.CurrentCulture);
				case "DateTime":
					return DateTime.ParseExact(val, "MM/dd/yyyy HH:mm:ss", System.Globalization.CultureInfo.CurrentCulture);
				default:
					return val;
			}
		}

		/// <summary>
		/// Expects month/day/year with a 24-hour time. Text that does not match is logged and
		/// replaced with the current time rather than thrown, so a bad date silently becomes the
		/// load time.
		/// </summary>
		private DateTime GetDate(string sDate)
		{
			DateTime dt = DateTime.MinValue;
			try
			{
				dt = DateTime.ParseExact(sDate, "MM/dd/yyyy HH:mm:ss", System.Globalization.CultureInfo.CurrentCulture);
			} catch (System.Exception ex)
			{
				LogFile.LogError("Error reading date: " + sDate);
				dt = DateTime.Now;
			}
			return dt;
		}

		/// <summary>
		/// Lower-casing first makes matching case-insensitive, so "Indicator" and "INDICATOR" both
		/// map to Indicator. Unknown text returns All, which the alert and chart-item readers treat
		/// as a link type not yet known.
		/// </summary>
		private ecv_ComponentType GetElemType(string Type)
		{
			switch(Type.ToLowerInvariant())
			{
				case "assumption":
					return ecv_ComponentType.Assumption;
				case "attribute":
					return ecv_ComponentType.Attribute;
				case "indicator":
					return ecv_ComponentType.Indicator;
				case "layer":
					return ecv_ComponentType.Layer;
				case "alert":
					return ecv_ComponentType.Alert;
				case "category":
					return ecv_ComponentType.Category;
				case "chart":
					return ecv_ComponentType.Chart;
				case "scenario":
					return ecv_ComponentType.Scenario;
				case "viewstate":
					return ecv_ComponentType.ViewState;
				case "dataset":
					return ecv_ComponentType.Dataset;
				case "analysis":
					return ecv_ComponentType.Analysis;
				default:
					return ecv_ComponentType.All;

			}
		}

		#endregion Private Routines
	}
}
