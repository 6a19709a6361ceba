/*
 * Serializes an in-memory analysis model (scenarios, datasets, indicators, assumptions, alerts,
 * charts, reports, tools and more) into an XmlDocument held by XMLAnalysisWriter, and writes that
 * document to a file or stream. A full save calls CreateXML, which builds one "Analysis" root and
 * descends through one Write method per section, each creating a wrapper element, filling it with
 * one child per item and appending it to its parent. A partial save first calls LoadXML to read an
 * existing file, then UpdateXML or UpdateXMLReportsNode to replace chosen sections under the
 * loaded root. During CreateXML and UpdateXML the analysis is kept in _Analysis, because the
 * per-scenario value writers, the chart item writer and the tool writer read it directly rather
 * than through parameters. Free-form settings from decision tools and extended properties go
 * through WriteDictionary, which writes nested dictionaries and collections recursively with a
 * type tag on each entry.
 */
using System;
using System.Data;
using System.Text;
using System.Xml;
using System.Collections;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.IO;
using System.Windows.Forms;

using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Geometry;

namespace RenmeLix.Analysis
{
	/// <summary>
	/// Holds one XmlDocument across calls, so the usual order is CreateXML or LoadXML, optionally
	/// UpdateXML, then WriteXML.
	/// </summary>
	public class XMLAnalysisWriter
	{
        #region "--- Class variables ---"

        /// <summary>
        /// The document being built or updated; LoadXML replaces it with a new instance, discarding
        /// anything built earlier.
        /// </summary>
        private XmlDocument _Doc = null;
		/// <summary>
		/// Set only for the duration of CreateXML or UpdateXML; WriteIndicator, WriteAssumption,
		/// WriteChartItem and WriteTools dereference it, so calling those paths outside these two
		/// methods would fail on null.
		/// </summary>
		private ICVAnalysis _Analysis = null;

        #endregion  // Class variables

        public XMLAnalysisWriter()
        {
            // An empty document with no root element, ready for CreateXML to add the single
            // "Analysis" root.
            _Doc = new XmlDocument();
        }

		/// <summary>
		/// Writes the current document to a path with indented formatting; Encoding.UTF8 emits a
		/// byte order mark at the start of the file.
		/// </summary>
		public void WriteXML(string FileName)
		{
            XmlTextWriter writer = new XmlTextWriter(FileName, Encoding.UTF8);
			writer.Formatting = Formatting.Indented;
			_Doc.WriteTo(writer);
			writer.Close();
		}
		/// <summary>
		/// Stream overload; XmlDocument.Save uses its own default formatting rather than the
		/// indented writer above.
		/// </summary>
		public void WriteXML(System.IO.Stream stm)
		{
			_Doc.Save(stm);
		}
		/// <summary>
		/// Builds the complete tree from scratch. Because it appends a new root, it must run on a
		/// document that has no root yet; XmlDocument rejects a second document element.
		/// </summary>
		public void CreateXML(ICVAnalysis Analysis)
		{
			// Published to the field so nested writers can enumerate the analysis's scenarios,
			// indicators, assumptions and tools.
			_Analysis = Analysis;

			WriteAnalysis(Analysis, _Doc);

			// Cleared afterwards so the writer does not keep the analysis alive between saves.
			_Analysis = null;
		}
		/// <summary>
		/// Replaces the in-memory document with the file's contents, for a later partial update.
		/// </summary>
		public void LoadXML(string FileName)
		{
			_Doc = new XmlDocument();
			// With no resolver, external DTDs and entities referenced by the file are not fetched
			// while loading.
			_Doc.XmlResolver = null;
			_Doc.Load(FileName);
		}

		/// <summary>
		/// Partial save: for each flag set in obj, the matching section under the loaded "Analysis"
		/// root is removed and rebuilt from Analysis. Example: obj = Alerts | Charts removes
		/// "Alerts" and "Charts" and appends fresh ones after the remaining children, so rewritten
		/// sections move to the end of the root. Sections with no flag tested here, such as
		/// Indicators360 and ExternalTables, keep their loaded content.
		/// </summary>
		public void UpdateXML(ICVAnalysis Analysis, ecv_SaveObject obj)
		{
			XmlNode Root = null;

			if ( _Doc == null )
			{
				throw new Exception("You must load an existing XML file before doing a partial update.");
			}

			_Analysis = Analysis;

			// Looks the root up by name among the document's children, which lets an XML
			// declaration or other leading node sit before it.
			Root = GetChildNode(_Doc, "Analysis");

			// Each test masks out one flag, so any combination of sections can be requested in a
			// single call and none is written twice.
			if ( (obj & ecv_SaveObject.Alerts) == ecv_SaveObject.Alerts )
			{
				RemoveChildNode(Root, "Alerts");
				WriteAlerts(Analysis.Alerts, Root);
			}
			if ( (obj & ecv_SaveObject.Assumptions) == ecv_SaveObject.Assumptions )
			{
				RemoveChildNode(Root, "Assumptions");
				WriteAssumptions(Analysis.Assumptions, Root);
			}
			if ( (obj & ecv_SaveObject.Categories) == ecv_SaveObject.Categories )
			{
				RemoveChildNode(Root, "Categories");
				WriteCategories(Analysis.Categories, Root);
			}
			if ( (obj & ecv_SaveObject.Charts) == ecv_SaveObject.Charts )
			{
				RemoveChildNode(Root, "Charts");
				WriteCharts(Analysis.Charts, Root);
			}
			if ( (obj & ecv_SaveObject.Datasets) == ecv_SaveObject.Datasets )
			{
				RemoveChildNode(Root, "Datasets");
				WriteDatasets(Analysis.Datasets, Root);
			}
			if ( (obj & ecv_SaveObject.ExtendedProperties) == ecv_SaveObject.ExtendedProperties )
			{
				RemoveChildNode(Root, "ExtendedProperties");
				// Extended properties need the whole analysis rather than one collection, since
				// categories and their dictionaries are fetched from it.
				WriteExtProps(Analysis, Root);
			}
			if ( (obj & ecv_SaveObject.Indicators) == ecv_SaveObject.Indicators )
			{
				RemoveChildNode(Root, "Indicators");
				WriteIndicators(Analysis.Indicators, Root);
			}
			if ( (obj & ecv_SaveObject.Links ) == ecv_SaveObject.Links )
			{
				RemoveChildNode(Root, "Links");
				WriteLinks(Analysis.Links, Root);
			}
			if ( (obj & ecv_SaveObject.Reports) == ecv_SaveObject.Reports )
			{
				RemoveChildNode(Root, "Reports");
				WriteReports(Analysis.Reports, Root);
			}
			if ( (obj & ecv_SaveObject.Scenarios) == ecv_SaveObject.Scenarios )
			{
				RemoveChildNode(Root, "Scenarios");
				WriteScenarios(Analysis.Scenarios, Root);
			}
			if((obj & ecv_SaveObject.ViewStates) == ecv_SaveObject.ViewStates)
			{
				RemoveChildNode(Root, "ViewStates");
				WriteViewStates(Analysis.ViewStates, Root);
			}
            if ((obj & ecv_SaveObject.Tools) == ecv_SaveObject.Tools)
            {
                RemoveChildNode(Root, "Tools");
                // WriteTools enumerates _Analysis.Tools, which is why _Analysis is assigned before
                // any section is written.
                WriteTools(Analysis.Tools, Root);
            }

			_Analysis = null;
		}

		/// <summary>
		/// Replaces only the "Reports" section of the loaded document. It does not set _Analysis,
		/// which is enough because WriteReports and WriteProperties never read it.
		/// </summary>
		public void UpdateXMLReportsNode(ICVReportCollection reports)
		{
			XmlNode Root = null;

			if ( _Doc == null )
			{
				throw new Exception("You must load an existing XML file before doing a partial update.");
			}

			Root = GetChildNode(_Doc, "Analysis");
			RemoveChildNode(Root, "Reports");

			// A null collection still leaves an empty "Reports" element, so the section is present
			// after the update either way.
			if ( reports != null )
			{
				WriteReports(reports, Root);
			}
			else
			{
				XmlElement RepsNode = _Doc.CreateElement("Reports");
				Root.AppendChild(RepsNode);
			}
		}

		#region "--- Write Methods ---"
		/// <summary>
		/// Writes the root with its header values as child text elements, then every section in a
		/// fixed order, and attaches the root to Parent only after all children are built.
		/// Scenarios are written first, but the per-scenario values of indicators and assumptions
		/// come from _Analysis.Scenarios, not from this earlier element.
		/// </summary>
		private void WriteAnalysis(ICVAnalysis Analysis, XmlNode Parent)
		{
			XmlElement node = null;

			// Create "Analysis" node.
			node = _Doc.CreateElement(@"Analysis");
			node.SetAttribute(@"ID", Analysis.ID.ToString());
			node.SetAttribute(@"Name", Analysis.Name);
			// A fixed literal stored in the Version attribute, separate from the CurrentVersion
			// element taken from CVState.
			node.SetAttribute(@"Version", @"2.2.0.9");
			node.AppendChild(NewTextNode(@"CurrentVersion", RenmeLix.Utility.CVState.CVVersion.ToString()));
			node.AppendChild(NewTextNode(@"Description", Analysis.Description));
			node.AppendChild(NewTextNode(@"Author", Analysis.Author));
			// In a custom format string "/" is replaced by the current culture's date separator,
			// so the stored text depends on the machine's culture; WriteDictValue uses the same
			// pattern for DateTime settings.
			node.AppendChild(NewTextNode(@"DateCreated", Analysis.DateCreated.ToString("MM/dd/yyyy HH:mm:ss")));
			node.AppendChild(NewTextNode(@"DateModified", Analysis.DateModified.ToString("MM/dd/yyyy HH:mm:ss")));
			node.AppendChild(NewTextNode(@"Path", Analysis.Path));			
			node.AppendChild(NewTextNode(@"UsesAccessGDB", Analysis.UsesAccessGDB.ToString()));
			node.AppendChild(NewTextNode(@"DontAskUpgradeToFGBD", Analysis.DontAskUpgradeToFGDB.ToString()));
			node.AppendChild(NewTextNode(@"DontAskToCreateIndices", Analysis.DontAskCreateIndices.ToString()));

			WriteScenarios(Analysis.Scenarios, node);
			WriteCategories(Analysis.Categories, node);
			WriteDatasets(Analysis.Datasets, node);
			WriteIndicators(Analysis.Indicators, node);
            WriteIndicators360(Analysis.Indicators360, node);
			WriteAssumptions(Analysis.Assumptions, node);
			WriteAlerts(Analysis.Alerts, node);
			WriteCharts(Analysis.Charts, node);
			WriteViewStates(Analysis.ViewStates, node);
			WriteLinks(Analysis.Links, node);
			WriteReports(Analysis.Reports, node);
			WriteTools(Analysis.Tools, node);
			WriteExternalTables(Analysis.ExternalTables, node);
            WriteExtProps(Analysis, node);

            Parent.AppendChild(node);
		}

		/// <summary>
		/// Categories are flat: every property is an attribute of one "Category" element and there
		/// are no child elements.
		/// </summary>
		private void WriteCategories(ICVCategoryCollection Categories, XmlNode Parent)
		{
			XmlElement node = null;
			XmlElement Nodes = null;

			// Create "Categories" node.
			Nodes = _Doc.CreateElement(@"Categories");

			foreach ( ICVCategory Cat in Categories )
			{
				node = _Doc.CreateElement("Category");
				node.SetAttribute("Name", Cat.Name);
				node.SetAttribute("ID", Cat.ID.ToString());
				// The enum is cast to int so its numeric value is stored rather than its member
				// name.
				node.SetAttribute("DefinedFormulaConditions", ((int)Cat.DefinedFormulaConditions).ToString());
				node.SetAttribute("FormulaConditionsDefined", Cat.FormulaConditionsDefined.ToString());
				Nodes.AppendChild(node);
			}
			Parent.AppendChild(Nodes);
		}
		/// <summary>
		/// Each scenario becomes one "Scenario" element in collection order.
		/// </summary>
		private void WriteScenarios(ICVScenarioCollection Scenarios, XmlNode Parent)
		{
			XmlElement Nodes = null;

			Nodes = _Doc.CreateElement(@"Scenarios");

			foreach ( ICVScenario Scenario in Scenarios )
			{
				WriteScenario(Scenario, Nodes);
			}
			Parent.AppendChild(Nodes);
		}
		private void WriteScenario(ICVScenario Scenario, XmlNode Parent)
		{
            XmlElement Node = null;

			Node = _Doc.CreateElement("Scenario");
			Node.SetAttribute("ID", Scenario.ID.ToString());
			Node.SetAttribute("Name", Scenario.Name);
            Node.AppendChild(NewTextNode("Description", Scenario.Description));
            Node.AppendChild(NewTextNode("ArcFrameID", Scenario.ArcFrameID.ToString()));
            // The element name and the property name differ: the DisplayData value is stored under
            // "DisplayInChartsIndicators".
            Node.AppendChild(NewTextNode("DisplayInChartsIndicators", Scenario.DisplayData.ToString()));
			Parent.AppendChild(Node);
		}

		/// <summary>
		/// Each dataset writes its own Layers and Attributes subtrees, so the nesting is
		/// Datasets/Dataset/Layers/Layer and Datasets/Dataset/Attributes/Attribute.
		/// </summary>
		private void WriteDatasets(ICVDatasetCollection Datasets, XmlNode Parent)
		{
			XmlElement Nodes = null;

			// Create "Datsets" node.
			Nodes = _Doc.CreateElement(@"Datasets");

			foreach ( ICVDataset dataset in Datasets )
			{
				WriteDataset(dataset, Nodes);
			}
			Parent.AppendChild(Nodes);
		}
		/// <summary>
		/// The Name attribute is taken from SourceName.
		/// </summary>
		private void WriteDataset(ICVDataset Dataset, XmlNode Parent)
		{
			XmlElement node = null;

			// Create "Dataset" node.
			node = _Doc.CreateElement(@"Dataset");
			node.SetAttribute("Name", Dataset.SourceName);
			node.SetAttribute("ID", Dataset.ID.ToString());
			node.AppendChild(NewTextNode("SourceType", Dataset.SourceType.ToString()));
			WriteLayers(Dataset.Layers, node);
			WriteAttributes(Dataset.Attributes, node);

			Parent.AppendChild(node);
		}

		/// <summary>
		/// The ArrayList is untyped; every element is cast to ICVLayer by the foreach, so a
		/// different object type would throw an InvalidCastException.
		/// </summary>
		private void WriteLayers(ArrayList Layers, XmlNode Parent)
		{
			XmlElement Nodes = null;

			// Create "Layers" node.
			Nodes = _Doc.CreateElement(@"Layers");

			foreach ( ICVLayer layer in Layers )
			{
				WriteLayer(layer, Nodes);
			}

			Parent.AppendChild(Nodes);
		}
		/// <summary>
		/// Boolean and enum values are written through ToString, so they appear as "True"/"False"
		/// and member names, except DefinedFormulaConditions, which is cast to its number.
		/// </summary>
		private void WriteLayer(ICVLayer Layer, XmlNode Parent)
		{
			XmlElement node = null;

			// Create "Layer" node.
			node = _Doc.CreateElement(@"Layer");
			node.SetAttribute("ID", Layer.ID.ToString());
			node.SetAttribute("Name", Layer.Name);
			node.AppendChild(NewTextNode("Description", Layer.Description));
			node.AppendChild(NewTextNode("ArcLayerID", Layer.ArcLayerID.ToString()));
			node.AppendChild(NewTextNode("IsDynamic", Layer.IsDynamic.ToString()));
			node.AppendChild(NewTextNode("DefinedFormulaConditions", ((int)Layer.DefinedFormulaConditions).ToString()));
			node.AppendChild(NewTextNode("FormulaConditionsDefined", Layer.FormulaConditionsDefined.ToString()));
			node.AppendChild(NewTextNode("IsLinked", Layer.IsLinked.ToString()));
			node.AppendChild(NewTextNode("LinkedDefaultScenario", Layer.LinkedDefaultScenario));
			node.AppendChild(NewTextNode("Geometry", Layer.GeometryType.ToString()));
			node.AppendChild(NewTextNode("SourceType", Layer.SourceType.ToString()));

			Parent.AppendChild(node);
		}

		/// <summary>
		/// Dataset attributes are written in enumeration order under one "Attributes" element.
		/// </summary>
		private void WriteAttributes(ICVDatasetAttributeCollection Attributes, XmlNode Parent)
		{
			XmlElement node = null;

			// Create "Attributes" node.
			node = _Doc.CreateElement("Attributes");
			foreach ( ICVAttribute attrib in Attributes )
			{
				WriteAttribute(attrib, node);
			}

			Parent.AppendChild(node);
		}
		/// <summary>
		/// Most properties become child text elements; FormulaConditions is stored as a number
		/// while DataType is stored by name.
		/// </summary>
		private void WriteAttribute(ICVAttribute Attribute, XmlNode Parent)
		{
			XmlElement node = null;

			node = _Doc.CreateElement("Attribute");
			node.SetAttribute("ID", Attribute.ID.ToString());
			node.SetAttribute("Name", Attribute.Name);
			node.AppendChild(NewTextNode("FieldAlias", Attribute.FieldAlias));
			node.AppendChild(NewTextNode("FieldName", Attribute.FieldName));
			// The formula text is read from FormulaString and stored under the shorter element
			// name "Formula".
			node.AppendChild(NewTextNode("Formula", Attribute.FormulaString));
			node.AppendChild(NewTextNode("Description", Attribute.Description));
			node.AppendChild(NewTextNode("Decimals", Attribute.Decimals.ToString()));
			node.AppendChild(NewTextNode("Units", Attribute.Units));
			node.AppendChild(NewTextNode("Category", Attribute.Category));
			node.AppendChild(NewTextNode("IsBoolean", Attribute.IsBoolean.ToString()));
			node.AppendChild(NewTextNode("IsLinked", Attribute.IsLinked.ToString()));
			node.AppendChild(NewTextNode("FormulaConditions", ((int)Attribute.FormulaConditions).ToString()));
			node.AppendChild(NewTextNode("DataType", Attribute.DataType.ToString()));
			node.AppendChild(NewTextNode("Length", Attribute.Length.ToString()));

			Parent.AppendChild(node);
		}

		/// <summary>
		/// Relies on _Analysis through WriteIndicator, so this is only reachable from CreateXML or
		/// UpdateXML.
		/// </summary>
		private void WriteIndicators(ICVIndicatorCollection Indicators, XmlNode Parent)
		{
			XmlElement Nodes = null;

			// Create "Indicators" node.
			Nodes = _Doc.CreateElement("Indicators");

			// Cycle through indicators and add them.
			foreach ( ICVIndicator Indicator in Indicators )
			{
				WriteIndicator(Indicator, Nodes);
			}
			Parent.AppendChild(Nodes);
		}
		/// <summary>
		/// Writes the indicator's fixed properties, then a "Values" element holding one "Value" per
		/// scenario of the analysis being saved.
		/// </summary>
		private void WriteIndicator(ICVIndicator Indicator, XmlNode Parent)
		{
			XmlElement IndicatorNode = null;
			XmlElement Nodes = null;

			// Create "Indictor" node.
			IndicatorNode = _Doc.CreateElement("Indicator");
			IndicatorNode.SetAttribute("ID", Indicator.ID.ToString());
			IndicatorNode.SetAttribute("Name", Indicator.Name);
			IndicatorNode.AppendChild(NewTextNode("Description", Indicator.Description));
			IndicatorNode.AppendChild(NewTextNode("Decimals", Indicator.Decimals.ToString()));
			IndicatorNode.AppendChild(NewTextNode("Units", Indicator.Units));
			IndicatorNode.AppendChild(NewTextNode("Formula", Indicator.FormulaString));
			IndicatorNode.AppendChild(NewTextNode("Category", Indicator.Category));
			IndicatorNode.AppendChild(NewTextNode("IsLinked", Indicator.IsLinked.ToString()));
			IndicatorNode.AppendChild(NewTextNode("FormulaConditions", ((int)Indicator.FormulaConditions).ToString()));
			IndicatorNode.AppendChild(NewTextNode("ParentIndicatorID", Indicator.ParentIndicatorID.ToString()));

            // Create "Values" node.
            Nodes = _Doc.CreateElement("Values");

			// Iterates the analysis's scenarios rather than anything stored on the indicator, so
			// every indicator gets exactly one value per current scenario; with three scenarios it
			// gets three Value elements.
			foreach(ICVScenario Scenario in _Analysis.Scenarios)
			{
                WriteValue(Indicator.GetValue(Scenario), Scenario, Nodes);
			}
            IndicatorNode.AppendChild(Nodes);
            Parent.AppendChild(IndicatorNode);

        }

        /// <summary>
        /// Only written by a full save; UpdateXML has no flag for this section.
        /// </summary>
        private void WriteIndicators360(ICVIndicator360Collection Indicators360, XmlNode Parent)
        {
            XmlElement Nodes = null;

            // Create "Indicators360" node.
            Nodes = _Doc.CreateElement("Indicators360");

            // Cycle through indicators and add them.
            foreach (ICVIndicator360 Indicator360 in Indicators360)
            {
                WriteIndicator360(Indicator360, Nodes);
            }
            Parent.AppendChild(Nodes);
        }
        /// <summary>
        /// Unlike most elements this one carries no ID attribute; Name and Units are attributes and
        /// the remaining settings are child elements.
        /// </summary>
        private void WriteIndicator360(ICVIndicator360 Indicator360, XmlNode Parent)
        {
            XmlElement IndicatorNode = null;
            XmlElement Indicators = null;
            XmlElement Indicator = null;
            XmlElement RequiredLayers = null;
            XmlElement RequiredLayer = null;
            XmlElement RequiredAttributes = null;
            XmlElement RequiredAttribute = null;
            XmlElement DistMeasure = null;
            XmlElement NetworkCutoff = null;
            XmlElement NetworkSearchTolerance = null;

            // Create "Indictor360" node.
            IndicatorNode = _Doc.CreateElement("Indicator360");
            IndicatorNode.SetAttribute("Name", Indicator360.Name);
            IndicatorNode.SetAttribute("Units", Indicator360.OutputUnits);

            // Write out the "Indicators" node
            Indicators = _Doc.CreateElement("Indicators");
            // Each selected indicator string becomes the text of its own "Indicator" element.
            foreach (string SelectedIndicator in Indicator360.SelectedIndicators)
            {
                Indicator = _Doc.CreateElement("Indicator");
                Indicator.InnerText = SelectedIndicator;

                Indicators.AppendChild(Indicator);
            }
            IndicatorNode.AppendChild(Indicators);

            // Write out the "RequiredLayers" node
            RequiredLayers = _Doc.CreateElement("RequiredLayers");
            // Key/value pairs are split so the key becomes the Name attribute and the value the
            // element text, e.g. ("Roads", "line") gives <RequiredLayer
            // Name="Roads">line</RequiredLayer>.
            foreach (KeyValuePair<string, string> RequiredLayerInfo in Indicator360.RequiredLayers)
            {
                RequiredLayer = _Doc.CreateElement("RequiredLayer");
                RequiredLayer.SetAttribute("Name", RequiredLayerInfo.Key);
                RequiredLayer.InnerText = RequiredLayerInfo.Value;

                RequiredLayers.AppendChild(RequiredLayer);
            }
            IndicatorNode.AppendChild(RequiredLayers);

            // Write out the "RequiredAttributes" node
            RequiredAttributes = _Doc.CreateElement("RequiredAttributes");
            // Same key-to-attribute and value-to-text layout as the required layers.
            foreach (KeyValuePair<string, string> RequiredAttributeInfo in Indicator360.RequiredAttributes)
            {
                RequiredAttribute = _Doc.CreateElement("RequiredAttribute");
                RequiredAttribute.SetAttribute("Name", RequiredAttributeInfo.Key);
                RequiredAttribute.InnerText = RequiredAttributeInfo.Value;

                RequiredAttributes.AppendChild(RequiredAttribute);
            }
            IndicatorNode.AppendChild(RequiredAttributes);

            // These three settings are already strings and are copied as element text without
            // conversion.
            DistMeasure = _Doc.CreateElement("DistanceMeasurementType");
            DistMeasure.InnerText = Indicator360.DistanceMeasurementType;
            IndicatorNode.AppendChild(DistMeasure);

            NetworkCutoff = _Doc.CreateElement("NetworkCutoffDistance");
            NetworkCutoff.InnerText = Indicator360.NetworkCutoffDistance;
            IndicatorNode.AppendChild(NetworkCutoff);

            NetworkSearchTolerance = _Doc.CreateElement("NetworkSearchTolerance");
            NetworkSearchTolerance.InnerText = Indicator360.NetworkSearchTolerance;
            IndicatorNode.AppendChild(NetworkSearchTolerance);

            Parent.AppendChild(IndicatorNode);
        }

        /// <summary>
        /// Relies on _Analysis through WriteAssumption for the per-scenario values.
        /// </summary>
        private void WriteAssumptions(ICVAssumptionCollection Assumptions, XmlNode Parent)
		{
			XmlElement Nodes = null;

			// Create "Assumptions" node.
			Nodes = _Doc.CreateElement("Assumptions");

			// Cycle through assumptions and add them.
			foreach ( ICVAssumption Assumption in Assumptions )
			{
				WriteAssumption(Assumption, Nodes);
			}
			Parent.AppendChild(Nodes);
		}
		/// <summary>
		/// Writes the assumption's properties, its range definition and one value per scenario, in
		/// that order.
		/// </summary>
		private void WriteAssumption(ICVAssumption Assumption, XmlNode Parent)
		{
			XmlElement AssumptionNode = null;
			XmlElement Nodes = null;

			// Create "Assumption" node.
			AssumptionNode = _Doc.CreateElement("Assumption");
			AssumptionNode.SetAttribute("ID", Assumption.ID.ToString());
			AssumptionNode.SetAttribute("Name", Assumption.Name);
			AssumptionNode.AppendChild(NewTextNode("Description", Assumption.Description));
			AssumptionNode.AppendChild(NewTextNode("Decimals", Assumption.Decimals.ToString()));
	
			AssumptionNode.AppendChild(NewTextNode("Units", Assumption.Units.ToLower()));//Force Lower case to reflect the new formula parser updates 
			AssumptionNode.AppendChild(NewTextNode("Category", Assumption.Category));
			AssumptionNode.AppendChild(NewTextNode("MinLabel", Assumption.MinLabel));
			AssumptionNode.AppendChild(NewTextNode("MaxLabel", Assumption.MaxLabel));
			AssumptionNode.AppendChild(NewTextNode("DefaultLabel", Assumption.DefaultLabel));
			AssumptionNode.AppendChild(NewTextNode("IsTied", Assumption.IsTied.ToString()));
			AssumptionNode.AppendChild(NewTextNode("IsFixed", Assumption.IsFixed.ToString()));
			AssumptionNode.AppendChild(NewTextNode("AutoLabels", Assumption.AutoLabels.ToString()));

			// Save range 
            WriteRange(Assumption.Range, AssumptionNode);

			// Save values
			Nodes = _Doc.CreateElement("Values");

			// One Value per scenario of the analysis being saved, as for indicators.
			foreach(ICVScenario Scenario in _Analysis.Scenarios)
			{
				WriteValue(Assumption.GetValue(Scenario), Scenario, Nodes);
			}
            AssumptionNode.AppendChild(Nodes);

			Parent.AppendChild(AssumptionNode);
		}

		/// <summary>
		/// Common header first (ID, Name, Type attributes and Units), then type-specific content:
		/// continuous ranges add eight numeric bounds and flags, discrete ranges add a default and
		/// a "Choices" list. A range of any other type keeps only the header.
		/// </summary>
		private void WriteRange(ICVRange Range, XmlNode Parent)
		{
			XmlElement RangeNode = null;

			RangeNode = _Doc.CreateElement("Range");
			RangeNode.SetAttribute("ID", Range.ID.ToString());
			RangeNode.SetAttribute("Name", Range.Name);
			RangeNode.SetAttribute("Type", Range.Type.ToString());

			RangeNode.AppendChild(NewTextNode("Units", Range.Units));
			if(Range is ICVContinuousRange)
			{
				ICVContinuousRange Cr = (ICVContinuousRange)Range;
				// Numbers go through ToString with no explicit culture, so the decimal separator
				// follows the current culture.
				RangeNode.AppendChild(NewTextNode("Default", Cr.Default.ToString()));
				RangeNode.AppendChild(NewTextNode("Increment", Cr.Increment.ToString()));
				RangeNode.AppendChild(NewTextNode("MaxActive", Cr.MaxActive.ToString()));
				RangeNode.AppendChild(NewTextNode("Maximum", Cr.Maximum.ToString()));
				RangeNode.AppendChild(NewTextNode("MaxInRange", Cr.MaxInRange.ToString()));
				RangeNode.AppendChild(NewTextNode("MinActive", Cr.MinActive.ToString()));
				RangeNode.AppendChild(NewTextNode("Minimum", Cr.Minimum.ToString()));
				RangeNode.AppendChild(NewTextNode("MinInRange", Cr.MinInRange.ToString()));
			}
			else if(Range is ICVDiscreteRange)
			{
				ICVDiscreteRange Dr = (ICVDiscreteRange)Range;
				XmlElement dr = null;

				dr = _Doc.CreateElement("Choices");

				// The discrete default is an ICVValue and is written through AsString, while each
				// choice below uses plain ToString.
				RangeNode.AppendChild(NewTextNode("Default", Dr.Default.AsString()));
				foreach(object o in Dr.Choices)
				{
					dr.AppendChild(NewTextNode("Choice", o.ToString()));
				}
                RangeNode.AppendChild(dr);
			}

			Parent.AppendChild(RangeNode);
		}
		/// <summary>
		/// Stores the scenario by both name and ID, plus the value type name and the value's string
		/// form, so a reader can match values to scenarios either way.
		/// </summary>
		private void WriteValue(ICVValue Value, ICVScenario Scenario, XmlNode Parent)
		{
			XmlElement ValueNode = null;

			ValueNode = _Doc.CreateElement("Value");
			ValueNode.SetAttribute("Scenario", Scenario.Name);
			ValueNode.SetAttribute("ValueType", Value.ValueType.ToString());
			ValueNode.SetAttribute("ScenarioID", Scenario.ID.ToString());
			ValueNode.AppendChild(NewTextNode("ValueString", Value.AsString()));

			Parent.AppendChild(ValueNode);
		}

		/// <summary>
		/// Alerts are independent of scenarios, so unlike indicators and assumptions they do not
		/// read _Analysis.
		/// </summary>
		private void WriteAlerts(ICVAlertCollection Alerts, XmlNode Parent)
		{
			XmlElement Nodes = null;

			// Create "Alerts" node.
			Nodes = _Doc.CreateElement("Alerts");

			// Cycle through alerts and add them.
			foreach ( ICVAlert Alert in Alerts )
			{
				WriteAlert(Alert, Nodes);
			}
			Parent.AppendChild(Nodes);
		}
		/// <summary>
		/// The linked element is saved only by its ID, with LinkType beside it to say what kind of
		/// element that ID refers to.
		/// </summary>
		private void WriteAlert(ICVAlert Alert, XmlNode Parent)
		{
			XmlElement AlertNode = null;

			// Create "Alert" node.
			AlertNode = _Doc.CreateElement("Alert");
			AlertNode.SetAttribute("ID", Alert.ID.ToString());
			AlertNode.SetAttribute("Name", Alert.Name);
			AlertNode.AppendChild(NewTextNode("Description", Alert.Description));

			AlertNode.AppendChild(NewTextNode("AlertInRange", Alert.AlertInRange.ToString()));
			AlertNode.AppendChild(NewTextNode("LinkType", Alert.LinkType.ToString()));
			// LinkElement is dereferenced with no check, so an alert must have a linked element
			// when saved.
			AlertNode.AppendChild(NewTextNode("LinkElement", Alert.LinkElement.ID.ToString()));

			AlertNode.AppendChild(NewTextNode("AlertOn", Alert.AlertOn.ToString()));
			// Colors are stored as the signed 32-bit ARGB integer; opaque white, for example,
			// becomes -1.
			AlertNode.AppendChild(NewTextNode("Color", Alert.Color.ToArgb().ToString()));
			AlertNode.AppendChild(NewTextNode("ColorOn", Alert.ColorOn.ToString()));
			AlertNode.AppendChild(NewTextNode("IconOn", Alert.IconOn.ToString()));

			AlertNode.AppendChild(NewTextNode("UserMessage", Alert.UserMessage));
			AlertNode.AppendChild(NewTextNode("IsMediaAlert", Alert.IsMediaAlert.ToString()));
			AlertNode.AppendChild(NewTextNode("MediaFile", Alert.MediaFile));

			// Create ranges
            WriteRange(Alert.Range, AlertNode);

			Parent.AppendChild(AlertNode);
		}

		/// <summary>
		/// Each chart is written with its display settings followed by its items, reference lines
		/// and strips.
		/// </summary>
		private void WriteCharts(ICVChartCollection Charts, XmlNode Parent)
		{
			XmlElement Nodes = null;

			// Create "Charts" node.
			Nodes = _Doc.CreateElement("Charts");

			// Cycle through charts and add them.
			foreach ( ICVChart Chart in Charts )
			{
				WriteChart(Chart, Nodes);
			}
			Parent.AppendChild(Nodes);
		}
		/// <summary>
		/// The chart's Title is stored in the Name attribute.
		/// </summary>
		private void WriteChart(ICVChart Chart, XmlNode Parent)
		{
			XmlElement ChartNode = null;

			// Create "Chart" node.
			ChartNode = _Doc.CreateElement("Chart");
			ChartNode.SetAttribute("ID", Chart.ID.ToString());
			ChartNode.SetAttribute("Name", Chart.Title);
			ChartNode.AppendChild(NewTextNode("Subtitle", Chart.Subtitle));
			
			ChartNode.AppendChild(NewTextNode("Type", Chart.Type.ToString()));
			ChartNode.AppendChild(NewTextNode("Chart3D", Chart.Chart3D.ToString()));
			ChartNode.AppendChild(NewTextNode("ShowValues", Chart.ShowValues.ToString()));
			ChartNode.AppendChild(NewTextNode("ShowLegend", Chart.ShowLegend.ToString()));
			ChartNode.AppendChild(NewTextNode("AutoYSize", Chart.AutoYSize.ToString()));
			ChartNode.AppendChild(NewTextNode("Decimals", Chart.Decimals.ToString()));

			ChartNode.AppendChild(NewTextNode("XLabel", Chart.XLabel));
			ChartNode.AppendChild(NewTextNode("XShowGrid", Chart.XShowGrid.ToString()));
			ChartNode.AppendChild(NewTextNode("YLabel", Chart.YLabel));
			ChartNode.AppendChild(NewTextNode("YMax", Chart.YMax.ToString()));
			ChartNode.AppendChild(NewTextNode("YMin", Chart.YMin.ToString()));
			ChartNode.AppendChild(NewTextNode("YShowGrid", Chart.YShowGrid.ToString()));
			ChartNode.AppendChild(NewTextNode("YStep", Chart.YStep.ToString()));

			ChartNode.AppendChild(NewTextNode("VerticalLabels", Chart.VerticalLabels.ToString()));
			ChartNode.AppendChild(NewTextNode("OutsideLabels", Chart.OutsideLabels.ToString()));
			ChartNode.AppendChild(NewTextNode("XShowValues", Chart.XShowValues.ToString()));
			ChartNode.AppendChild(NewTextNode("RangeMarkers", Chart.RangeMarkers.ToString()));

			// Create chart items
            WriteChartItems(Chart.Items, ChartNode);
			WriteChartLines(Chart.Lines, ChartNode);
			WriteChartStrips(Chart.Strips, ChartNode);

			Parent.AppendChild(ChartNode);
		}

        /// <summary>
        /// Items arrive as a plain ICollection and are cast to ICVChartItem one by one by the
        /// foreach.
        /// </summary>
        private void WriteChartItems(ICollection Items, XmlNode Parent)
        {
            XmlElement Nodes = null;

            // Create "ChartItems" node.
            Nodes = _Doc.CreateElement("ChartItems");

            // Cycle through chart items and add them.
            foreach (ICVChartItem Item in Items)
            {
                WriteChartItem(Item, Nodes);
            }
            Parent.AppendChild(Nodes);
        }
        /// <summary>
        /// Writes the item's link twice: "LinkType_51"/"Element_51" always hold the real element,
        /// while "LinkType"/"Element" hold a substitute when the real element is a dataset
        /// attribute.
        /// </summary>
        private void WriteChartItem(ICVChartItem Item, XmlNode Parent)
        {
            XmlElement ItemNode = null;

            ItemNode = _Doc.CreateElement("ChartItem");
            ItemNode.SetAttribute("ID", Item.ID.ToString());
			
			ItemNode.AppendChild(NewTextNode("LinkType_51", Item.Element.ComponentType.ToString()));
			ItemNode.AppendChild(NewTextNode("Element_51", Item.Element.ID.ToString()));

			// Non-attribute elements are written unchanged in both pairs.
			if(!(Item.Element is ICVAttribute))
			{
				ItemNode.AppendChild(NewTextNode("LinkType", Item.Element.ComponentType.ToString()));
				ItemNode.AppendChild(NewTextNode("Element", Item.Element.ID.ToString()));
			}
			else
			{
				// For an attribute, the first indicator of the analysis is used when any exist;
				// otherwise the first assumption whose range is ChoiceString or ChoiceNumber. If
				// neither exists, no "LinkType"/"Element" pair is written for this item.
				if(_Analysis.Indicators.Count > 0)
				{
					// Use this field when dataset attribute is 
					// referenced.  Doe not matter what this is
					// because attributes are only valid X-Values
					// for stacked bar charts.
					foreach(ICVIndicator Indicator in _Analysis.Indicators)
					{
						ItemNode.AppendChild(NewTextNode("LinkType", Indicator.ComponentType.ToString()));
						ItemNode.AppendChild(NewTextNode("Element", Indicator.ID.ToString()));
						break;
					}
				}
				else
				{
					foreach(ICVAssumption Assumption in _Analysis.Assumptions)
					{
						if( (Assumption.Range.Type == ecv_RangeType.ChoiceString) ||
							(Assumption.Range.Type == ecv_RangeType.ChoiceNumber) )
						{
							ItemNode.AppendChild(NewTextNode("LinkType", Assumption.ComponentType.ToString()));
							ItemNode.AppendChild(NewTextNode("Element", Assumption.ID.ToString()));
							break;
						}
					}
				}
			}
            // The pattern and gradient flag are each written under two element names,
            // "HatchStyle"/"Pattern" and "SolidColor"/"GradientFill", with identical values.
            ItemNode.AppendChild(NewTextNode("Color", Item.Color.ToArgb().ToString()));
            ItemNode.AppendChild(NewTextNode("HatchStyle", Convert.ToInt32(Item.ItemPattern).ToString()));
            ItemNode.AppendChild(NewTextNode("SolidColor", Item.IsGradientFill.ToString()));
			ItemNode.AppendChild(NewTextNode("Pattern", Convert.ToInt32(Item.ItemPattern).ToString()));
			ItemNode.AppendChild(NewTextNode("GradientFill", Item.IsGradientFill.ToString()));
            ItemNode.AppendChild(NewTextNode("Label", Item.Label));
            ItemNode.AppendChild(NewTextNode("HasTarget", Item.HasTarget.ToString()));
            ItemNode.AppendChild(NewTextNode("TargetType", Item.TargetType.ToString()));
            // TargetElement is optional and its element is omitted when null, while TargetType,
            // TargetColor and TargetValue are always written.
            if (Item.TargetElement != null)
            {
                ItemNode.AppendChild(NewTextNode("TargetElement", Item.TargetElement.ID.ToString()));
            }
            ItemNode.AppendChild(NewTextNode("TargetColor", Item.TargetColor.ToArgb().ToString()));
            ItemNode.AppendChild(NewTextNode("TargetValue", Item.TargetValue.ToString()));

            // The position is written as attributes: IsElement is "True" when the value resolves
            // to an element, and Value holds its string form either way.
            if (Item.RangePosition != null)
            {
                XmlElement Val = _Doc.CreateElement("RangeValue");
                Val.SetAttribute("IsElement", (Item.RangePosition.GetValueAsElement() != null).ToString());
                Val.SetAttribute("Value", Item.RangePosition.ValueString);
                ItemNode.AppendChild(Val);
            }

            // SortAttribute is likewise omitted when not set.
            if (Item.SortAttribute != null)
            {
                ItemNode.AppendChild(NewTextNode("SortAttribute", Item.SortAttribute.ID.ToString()));
            }

            // Append Item node to parent.
            Parent.AppendChild(ItemNode);
        }

		/// <summary>
		/// Lines arrive as a plain ICollection and are cast to ICVChartLine by the foreach.
		/// </summary>
		private void WriteChartLines(ICollection Lines, XmlNode Parent)
		{
			XmlElement Nodes = null;

			// Create "ChartLines" node.
			Nodes = _Doc.CreateElement("ChartLines");

			// Cycle through chart lines and add them.
			foreach ( ICVChartLine Line in Lines )
			{
				WriteChartLine(Line, Nodes);
			}
			Parent.AppendChild(Nodes);
		}
		/// <summary>
		/// Alert and Element are optional references stored by ID only when present.
		/// </summary>
		private void WriteChartLine(ICVChartLine Line, XmlNode Parent)
		{
			XmlElement LineNode = null;

			LineNode = _Doc.CreateElement("ChartLine");
			LineNode.SetAttribute("ID", Line.ID.ToString());
			
            LineNode.AppendChild(NewTextNode("Color", Line.Color.ToArgb().ToString()));
			LineNode.AppendChild(NewTextNode("Value", Line.Value.ToString()));
			LineNode.AppendChild(NewTextNode("Label", Line.Label));
			if ( Line.Alert != null )
				LineNode.AppendChild(NewTextNode("Alert", Line.Alert.ID.ToString()));
			if ( Line.Element != null )
				LineNode.AppendChild(NewTextNode("Element", Line.Element.ID.ToString()));


			Parent.AppendChild(LineNode);
		}

        /// <summary>
        /// Null strips are skipped inside WriteChartStripLine, so the "ChartStrips" element can
        /// hold fewer children than the collection has entries.
        /// </summary>
        private void WriteChartStrips(ICollection strips, XmlNode parent)
        {
            XmlElement Strips = _Doc.CreateElement("ChartStrips");
            foreach (ICVChartStrip Strip in strips)
            {
                WriteChartStripLine(Strip, Strips);
            }
            parent.AppendChild(Strips);
        }
        /// <summary>
        /// Each strip position is written with the same IsElement/Value attribute pair used for a
        /// chart item's RangeValue.
        /// </summary>
        private void WriteChartStripLine(ICVChartStrip strip, XmlNode Parent)
        {
            XmlElement Strip = null;
            if (strip != null)
            {
                Strip = _Doc.CreateElement("ChartStrip");
                Strip.AppendChild(NewTextNode("Color", strip.Color.ToArgb().ToString()));
                Strip.AppendChild(NewTextNode("Label", strip.Label));
                foreach (ICVChartPositionValue positoin in strip.Values)
                {
                    XmlElement val = _Doc.CreateElement("ChartStripValue");
                    val.SetAttribute("IsElement", (positoin.GetValueAsElement() != null).ToString());
                    val.SetAttribute("Value", positoin.ValueString);
                    Strip.AppendChild(val);
                }
                Parent.AppendChild(Strip);
            }

        }

		/// <summary>
		/// View states carry their own serialized state text, which is copied into an "XML"
		/// element.
		/// </summary>
		private void WriteViewStates(ICVViewStateCollection States, XmlNode Parent)
		{
			XmlElement Nodes = null;

			// Create "ViewStates" node.
			Nodes = _Doc.CreateElement("ViewStates");

			// Cycle through view states and add them.
			foreach ( ICVViewState State in States )
			{
				WriteViewState(State, Nodes);
			}
			Parent.AppendChild(Nodes);
		}
		/// <summary>
		/// StateText is assigned as InnerText, so any markup in it is escaped and stored as text
		/// rather than as nested elements.
		/// </summary>
		private void WriteViewState(ICVViewState State, XmlNode Parent)
		{
			XmlElement node = null;

			// Create "ViewState" node.
			node = _Doc.CreateElement("ViewState");
			node.SetAttribute("ID", State.ID.ToString());
			node.SetAttribute("Name", State.Name);
			node.AppendChild(NewTextNode("Description", State.Description));
			node.AppendChild(NewTextNode("XML", State.StateText));

			Parent.AppendChild(node);
		}

		/// <summary>
		/// Links are written in the order the linker enumerates them.
		/// </summary>
		private void WriteLinks(ICVLinker Links, XmlNode Parent)
		{
			XmlElement Nodes = null;

			// Create "Links" node.
			Nodes = _Doc.CreateElement("Links");

			// Cycle through links and add them.
			foreach ( ICVLink Link in Links )
			{
				WriteLink(Link, Nodes);
			}
			Parent.AppendChild(Nodes);
		}
		/// <summary>
		/// Each link is a pair of endpoints, each given by element ID, element type and scenario
		/// ID, with no attributes on the "Link" element itself.
		/// </summary>
		private void WriteLink(ICVLink Link, XmlNode Parent)
		{
			XmlElement node = null;

			// Create "Link" node.
			node = _Doc.CreateElement("Link");
			node.AppendChild(NewTextNode("FromID", Link.FromID.ToString()));
			node.AppendChild(NewTextNode("FromType", Link.FromType.ToString()));
			node.AppendChild(NewTextNode("FromScenarioID", Link.FromScenarioID.ToString()));
			node.AppendChild(NewTextNode("ToID", Link.ToID.ToString()));
			node.AppendChild(NewTextNode("ToType", Link.ToType.ToString()));
			node.AppendChild(NewTextNode("ToScenarioID", Link.ToScenarioID.ToString()));

			Parent.AppendChild(node);
		}

		private void WriteReports(ICVReportCollection Reports, XmlNode Parent)
		{
			XmlElement Nodes = null;

			// Create "Reports" node.
			Nodes = _Doc.CreateElement("Reports");

			// Cycle through reports and add them.
			foreach ( ICVReport Report in Reports )
			{
				WriteReport(Report, Nodes);
			}
			Parent.AppendChild(Nodes);
		}
		/// <summary>
		/// The report's Fields dictionary is saved under a "Properties" element.
		/// </summary>
		private void WriteReport(ICVReport Report, XmlNode Parent)
		{
			XmlElement node = null;

			// Create "Report" node.
			node = _Doc.CreateElement("Report");
			node.SetAttribute("Name", Report.Name);
			node.SetAttribute("ID", Report.ID.ToString());
			node.SetAttribute("ReportType", Report.ReportType.ToString());

			// Save properties
			WriteProperties(Report.Fields, node);

			Parent.AppendChild(node);
		}

		/// <summary>
		/// Keys must be strings, because the foreach casts each key to string, and every value is
		/// flattened with ToString; unlike WriteDictionary there is no type tag and no nesting.
		/// </summary>
		private void WriteProperties(IDictionary Props, XmlNode Parent)
		{
			string Value = null;
			XmlElement PropNode = null;
			XmlElement Nodes = null;

			// Create "Properties" node.
			Nodes = _Doc.CreateElement("Properties");

			// Cycle through properties and add them.
			foreach ( string Key in Props.Keys )
			{
				Value = Props[Key].ToString();

				PropNode = _Doc.CreateElement("Property");
				PropNode.SetAttribute("Name", Key);
				PropNode.SetAttribute("Value", Value);
				Nodes.AppendChild(PropNode);
			}
			Parent.AppendChild(Nodes);
		}
		/// <summary>
		/// Ignores its Tools argument and enumerates _Analysis.Tools, so _Analysis must be set when
		/// this runs.
		/// </summary>
		private void WriteTools(ICVToolManager Tools, XmlNode Parent)
		{
			XmlElement tool = null;

			tool = _Doc.CreateElement("Tools");
			foreach(ICVDecisionTool dt in _Analysis.Tools)
			{
				WriteTool(dt as ICVDecisionTool, tool);
			}

			Parent.AppendChild(tool);
		}
		/// <summary>
		/// Each tool fills a Hashtable with its own settings through Save, and that table is
		/// written as a "Settings" element with type-tagged entries.
		/// </summary>
		private void WriteTool(ICVDecisionTool Tool, XmlNode Parent)
		{
			Hashtable ht = null;
			XmlElement node = null;
			XmlElement Props = null;

			try
			{
				ht = new Hashtable();
				// Save runs before any element is created, so if it throws, nothing for this tool
				// is added to the document.
				Tool.Save(ht);

				node = _Doc.CreateElement("Tool");
				node.SetAttribute("Name", Tool.Name);
				// The "D" format writes the GUID as 32 hex digits in hyphenated groups with no
				// braces.
				node.SetAttribute("ID", Tool.CLSID.ToString("D"));

				Props = _Doc.CreateElement("Settings");
				WriteDictionary(ht, Props);

				// Add "Settings" node to the "Tool" node
				node.AppendChild(Props);
				// Appending is the last step in the try block, so a tool is written either
				// completely or not at all.
				Parent.AppendChild(node);
			}
			catch(Exception )
			{
				// Any failure is shown to the user and swallowed, so the rest of the save
				// continues without this tool.
				MessageBox.Show("An error occured while saving the settings for the " + Tool.Name + " decision " +
					"tool.  Some of the settings for this tool may have been lost.", "Save Analysis",
					MessageBoxButtons.OK, MessageBoxIcon.Stop);
			}
		}

		/// <summary>
		/// Only written by a full save; UpdateXML has no flag for this section.
		/// </summary>
		private void WriteExternalTables(ICVExternalTableCollection tables, XmlNode parent)
		{
			XmlElement nodes = null;

			// Create "ExternalTables" node.
			nodes = _Doc.CreateElement(@"ExternalTables");

			foreach(ICVExternalTable table in tables)
			{
				WriteExternalTable(table, nodes);
			}
			parent.AppendChild(nodes);
		}
		/// <summary>
		/// ScenarioID is written only when the table has a scenario, while Layer is dereferenced
		/// with no check.
		/// </summary>
		private void WriteExternalTable(ICVExternalTable table, XmlNode parent)
		{
			XmlElement node = null;

			// Create "ExternalTable" node.
			node = _Doc.CreateElement(@"ExternalTable");
			node.AppendChild(NewTextNode(@"FirstRowFieldNames", table.FirstRowFieldNames.ToString()));

			if(table.Scenario != null)
				node.AppendChild(NewTextNode(@"ScenarioID", table.Scenario.ID.ToString()));
			node.AppendChild(NewTextNode(@"LayerID", table.Layer.ID.ToString()));
			node.AppendChild(NewTextNode(@"SourceFile", table.SourceFile));
			// ToFileTime stores the timestamp as a count of 100-nanosecond intervals since
			// 1601-01-01 UTC, so it is converted to UTC and stored without culture formatting.
			node.AppendChild(NewTextNode(@"LastChanged", table.LastChanged.ToFileTime().ToString()));
			node.AppendChild(NewTextNode(@"WorksheetName", table.WorksheetName));
			node.AppendChild(NewTextNode(@"AutoUpdate", table.AutoUpdate.ToString()));
			node.AppendChild(NewTextNode(@"AutoAddColumns", table.AutoAddColumns.ToString()));
			node.AppendChild(NewTextNode(@"AutoDeleteColumns", table.AutoDeleteColumns.ToString()));

			WriteExternalTableFields(table.Fields, node);

			parent.AppendChild(node);
		}
		/// <summary>
		/// Field mappings are written in the collection's enumeration order under a "Fields"
		/// element.
		/// </summary>
		private void WriteExternalTableFields(ICVExternalTableFieldCollection fields, XmlNode parent)
		{
			XmlElement nodes = null;

			nodes = _Doc.CreateElement(@"Fields");
			foreach(ICVExternalTableField field in fields)
			{
				WriteExternalTableField(field, nodes);
			}

			parent.AppendChild(nodes);
		}
		/// <summary>
		/// Each field pairs an external column name with an internal one; DataType is stored as its
		/// integer value.
		/// </summary>
		private void WriteExternalTableField(ICVExternalTableField field, XmlNode parent)
		{
			XmlElement node = null;
			node = _Doc.CreateElement(@"Field");

			node.AppendChild(NewTextNode(@"ExternalField", field.ExternalFieldName));
			node.AppendChild(NewTextNode(@"InternalField", field.InternalFieldName));
			node.AppendChild(NewTextNode(@"DataType", Convert.ToInt32(field.DataType).ToString()));
			node.AppendChild(NewTextNode(@"FieldLength", field.FieldLength.ToString()));

			parent.AppendChild(node);
		}        

		#region "--- Extended properties methods ---"
		/// <summary>
		/// Each named category whose dictionary is non-null becomes one "ExtendedPropertyCategory"
		/// element; categories returning null are left out entirely, yet the "ExtendedProperties"
		/// element is always written.
		/// </summary>
		private void WriteExtProps(ICVAnalysis Analysis, XmlNode Parent)
		{
			XmlElement node = null;
			XmlElement cat = null;
			XmlElement props = null;
			IDictionary dict = null;

			// Save extended properties.
			node = _Doc.CreateElement(@"ExtendedProperties");
			foreach(string cat_name in Analysis.ExtendedPropertyCategories)
			{
				dict = Analysis.GetExtendedProperties(cat_name);
				if(dict != null)
				{
					cat = _Doc.CreateElement(@"ExtendedPropertyCategory");
					cat.SetAttribute(@"Name", cat_name);

					props = _Doc.CreateElement(@"Settings");
					WriteDictionary(dict, props);

					// Add "Settings" node to the "ExtendedPropertyCategory" node
					cat.AppendChild(props);
					node.AppendChild(cat);
				}
			}
			Parent.AppendChild(node);
		}
		#endregion

        #endregion

        #region "--- Assist methods ---"
        /// <summary>
        /// InnerText escapes special characters, so values such as "a&lt;b" are stored safely as
        /// text.
        /// </summary>
        private XmlNode NewTextNode(string Name, string Value)
		{
			XmlElement node = _Doc.CreateElement(Name);
			node.InnerText = Value;
			return node;
		}
		/// <summary>
		/// Returns the first direct child with the name, or null when none matches; it does not
		/// search deeper levels.
		/// </summary>
		private XmlNode GetChildNode(XmlNode Parent, string ChildName)
		{
			foreach ( XmlNode Node in Parent.ChildNodes )
			{
				if ( Node.Name == ChildName )
					return Node;
			}

			return null;
		}
		/// <summary>
		/// Only the first matching child is removed, and a missing child is silently ignored.
		/// </summary>
		private void RemoveChildNode(XmlNode Parent, string ChildName)
		{
			XmlNode child = null;
			// The match is only recorded inside the loop and removed after it, so the ChildNodes
			// list is not modified while being enumerated.
			foreach ( XmlNode Node in Parent.ChildNodes )
			{
				if ( Node.Name == ChildName )
				{
					child = Node;
					break;
				}
			}

			if ( child != null )
			{
				Parent.RemoveChild(child);
			}
		}
		/// <summary>
		/// Entries with a null key or null value are skipped, so they are absent after a reload.
		/// Example: a table {"Count": 3, "Rates": ArrayList[1.5]} gives &lt;Entry Key="Count"
		/// Type="Integer"&gt;3&lt;/Entry&gt; and an Entry Key="Rates" Type="ArrayList" containing
		/// &lt;Item Type="Double"&gt;1.5&lt;/Item&gt;.
		/// </summary>
		private void WriteDictionary(IDictionary Dict, XmlElement Parent)
		{
			object val = null;
			XmlElement node = null;

			foreach(object key in Dict.Keys)
			{
				if(key != null)
				{
					val = Dict[key];
					if(val != null)
					{
						node = _Doc.CreateElement("Entry");
						node.SetAttribute("Key", key.ToString());
						node.SetAttribute("Type", GetTypeString(val));
						WriteDictValue(val, node);
						Parent.AppendChild(node);
					}
				}
			}
		}
		/// <summary>
		/// Hashtable and ListDictionary are tested before ICollection because both are collections
		/// themselves; checked later, they would be written as flat item lists. Any other
		/// dictionary type does fall into the ICollection branch and is written item by item.
		/// </summary>
		private void WriteDictValue(object val, XmlElement node)
		{
			if(val is Hashtable)
			{
				WriteDictionary((Hashtable)val, node);
			}
			else if(val is ListDictionary)
			{
				WriteDictionary((ListDictionary)val, node);
			}
			else if(val is ICollection)
			{
				WriteCollection((ICollection)val, node);
			}
			else if(val is DateTime)
			{
				// Dates use the same culture-dependent pattern as DateCreated and DateModified.
				node.InnerText = Convert.ToDateTime(val).ToString("MM/dd/yyyy HH:mm:ss");
			}
			else
			{
				// All other data types should write successfully with ToString method.
				node.InnerText = val.ToString();
			}
		}
		/// <summary>
		/// Each element gets its own type tag and goes back through WriteDictValue, so collections
		/// nested inside collections or dictionaries are written recursively to any depth.
		/// </summary>
		private void WriteCollection(ICollection col, XmlElement Parent)
		{
			XmlElement Node = null;
			foreach(object obj in col)
			{
				Node = _Doc.CreateElement("Item");
				Node.SetAttribute("Type", GetTypeString(obj));
				WriteDictValue(obj, Node);
				Parent.AppendChild(Node);
			}
		}
		/// <summary>
		/// Order matters: the dictionary types must be matched before the general ICollection test.
		/// Every other collection, whatever its real type, is labelled "ArrayList", and anything
		/// not matched here, including strings, enums and long, is labelled "String".
		/// </summary>
		private string GetTypeString(object obj)
		{
			if(obj is int) return "Integer";
			if(obj is short) return "Short";
			if(obj is float) return "Single";
			if(obj is double) return "Double";
			if(obj is bool) return "Boolean";
			if(obj is DateTime) return "DateTime";
			if(obj is Hashtable) return "Hashtable";
			if(obj is ListDictionary) return "ListDictionary";
			if(obj is ICollection) return "ArrayList";

			return "String";
		}
        #endregion
	}
}
