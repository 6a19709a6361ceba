/*
 * Builds and fills the factor pages of the suitability wizard: it reads the existing factors of a
 * suitability out of its formulas, shows them in the factor summary list, and copies a chosen
 * factor back into the page-two controls for editing or duplication. LoadListViewFactors walks the
 * root suitability formula down to its factor attributes. It merges each factor's stored summary
 * into a FactorSummaryTag, which is kept on its list row and read back by RenderCurrentSelection.
 * SetPageTwoPanels, SetPageTwoSelections and the where-condition helpers keep the page-two panels
 * and buttons in line with the radio choices. It also creates the companion phase attribute and
 * per-factor weight assumption.
 */
using System;
using System.Collections.Generic;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using System.Collections;
using System.Data;
using RenmeLix.Analysis;
using RenmeLix.BasicUI;
using RenmeLix.Utility;
using AnalysisUI = RenmeLix.AnalysisUI;
using RenmeLix.Suitability;
using RenmeLix.Suitability.Properties;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;
using MessageBoxButtons = RenmeLix.BasicUI.MessageBoxButtons;
using MessageBoxIcon = RenmeLix.BasicUI.MessageBoxIcon;
using WizardControl = ActiproSoftware.Wizard.Wizard;

namespace RenmeLix.Suitability
{
	public partial class SuitabilityWizard : System.Windows.Forms.Form
	{
		#region variables
		/// <summary>
		/// Fills oFactorSummaryTag from the stored factor summary of suitAttribute, looking the
		/// factor up by GUID when factorAttribute is given and by the tag's name otherwise.
		/// </summary>
		private void GetFactorType(ICVAttribute suitAttribute, ICVAttribute factorAttribute, FactorSummaryTag oFactorSummaryTag)
		{
			// get the stored factor element from within the suitability attribute. It is a Dictionary
			// with the GUID of the factor attribute as the Key and the StoredFactorSummary as the value.
			// the value can also be retrieved by name using the indexer [].

			StoredFactorCollection factorCollection = _SuitabilityTool.GetFactorSummaries( suitAttribute.ID );
			// LoadedStoredInfo starts false and only becomes true when a stored summary is found,
			// so a missing collection or entry leaves the tag marked as not loaded.
			oFactorSummaryTag.LoadedStoredInfo = false;

			if ( factorCollection != null )
			{
				StoredFactorSummary factorSummary = null;
				// If we have a factorAttribute try to look it up by GUID
				if ( factorAttribute != null )
					factorSummary = factorCollection[ factorAttribute.ID ];	
				else // Fall back to looking it up by name.
					factorSummary = factorCollection[ oFactorSummaryTag.Name ];
					
				if( factorSummary != null )
				{
					oFactorSummaryTag.LoadedStoredInfo = true;
					oFactorSummaryTag.FormulaType = factorSummary.FormulaType.ToString();
					oFactorSummaryTag.IsWeighted = factorSummary.IsWeighted;
					oFactorSummaryTag.Rule = factorSummary.Rule.ToString();
					oFactorSummaryTag.MaxDistance = factorSummary.MaxDistance;
					oFactorSummaryTag.IsRequired = factorSummary.IsRequired;
					oFactorSummaryTag.RequiredOperator = factorSummary.RequiredOperator;
					oFactorSummaryTag.RequiredInput = factorSummary.RequiredInput;
					oFactorSummaryTag.ProximityType = factorSummary.ProximityType;
					oFactorSummaryTag.HasYesNoAssumption = factorSummary.HasYesNoOption;
					// An empty GUID means the factor has no target field. A GUID that no longer
					// resolves to an attribute leaves TargetField untouched and marks the stored
					// info as not loaded.
					if( factorSummary.TargetField != Guid.Empty )
					{
						ICVAttribute attribute = (ICVAttribute)(Analysis.Attributes[ factorSummary.TargetField ]);
						if( attribute != null )
							oFactorSummaryTag.TargetField = attribute;
						else
							oFactorSummaryTag.LoadedStoredInfo = false;				
					}
					else
						oFactorSummaryTag.TargetField = null;
					
					// The target layer is resolved the same way. An unknown layer clears
					// LoadedStoredInfo, but every other value copied above stays on the tag.
					ICVLayer factorLayer = Analysis.Layers[ factorSummary.TargetLayer ];
					if( factorLayer != null )
						oFactorSummaryTag.TargetLayer = factorLayer;
					else
						oFactorSummaryTag.LoadedStoredInfo = false;									
					
					oFactorSummaryTag.WhereClause = factorSummary.WhereClause;
				}
			}
		}

		/// <summary>
		/// Clears _bSetSummaryPage and then refreshes the summary page's buttons, menu items and
		/// check boxes from the current list contents.
		/// </summary>
		private void InitializeFactorSummary()
		{
			_bSetSummaryPage = false;
			SetSummaryControls();
		}
	
		/// <summary>
		/// Resets page two for a brand new factor. The name is made unique within SuitabilityLayer,
		/// the radios go back to proximity, consideration and the Yes options, and all where-clause
		/// and backup text is cleared.
		/// </summary>
		private void InitializeNewFactor( string sFactorName)
		{
			lblNewFactor.Text = SResourceLoader.LoadString("str_p2_lblNewFactor");
			txtbxFactorName.Text = GetValidFactorName( sFactorName, SuitabilityLayer );
			rdoFactor_Proximity.Checked = true;
			rdoFactor_Consideration.Checked = true;

			_bNewFactor = true;
			txtbxFactor_WhereClause.Text = "";
			txtbxFactor_ProxBackup.Text = "";
			txtbxFactor_OverlapBackup.Text = "";
			txtbxFactor_FromAttBackup.Text = "";
			rdoNormalize_Yes.Checked = true;
			rdoWeightVariable_Yes.Checked = true;
			rdoCreateAssum_Yes.Checked = true;
			lblWhereCondition.Text = SResourceLoader.LoadString("str_p2_lblWhereCondition_1"); 
			btnWhereCondition_Add.Visible = true;
			btnWhereCondition_Delete.Visible = false;
			btnWhereCondition_Edit.Visible = false;
			// Panels are set after the radios are checked so that the visible panels follow the
			// new radio states.
			SetPageTwoPanels();
			SetPageTwoSelections();
		}

		/// <summary>
		/// Returns the attribute behind the selected suitability combo for edit or delete mode, or
		/// null when neither radio is checked.
		/// </summary>
		private ICVAttribute GetRootSuitability()
		{
			ICVAttribute result = null;
			if( rdoEditSuitability.Checked)
				result = (ICVAttribute)( ( (ComboItem)cboEditSuitabilityField.SelectedItem).Value );
			else if( rdoDelSuitability.Checked )
				result = (ICVAttribute)( ( (ComboItem)( cboDelSuitabilityField.SelectedItem) ).Value );
			return result;
		}

		/// <summary>
		/// Rebuilds the factor summary list. It takes the first attribute reference in the root
		/// suitability formula as the top attribute, and GetElements collects its factor
		/// attributes. Each factor is then resolved, checked and either added as a row or reported
		/// to the user.
		/// </summary>
		private void LoadListViewFactors()
		{
			try
			{
				ArrayList alAttributes = new ArrayList();
				ICVAttribute attribute = null;
				ICVAttribute topAttribute = null;
				ICVFormula formula = null;
				int j = 0, i = 0;
				ArrayList alNotWeightedFactors = new ArrayList();
				ICVLookup lookup = null;
				ListViewItem oLV = null;
				Match match = null;
				FactorSummaryTag oFactorSummaryTag = null;
				string sFormula = null;
				string sAttributeName = null;

				formula = GetRootSuitability().Formula;
				sFormula = formula.FormulaString;
				// The pattern takes "Attribute:" and everything up to the first closing bracket.
				// For example "[ Attribute:Parcels:Score ]" yields "Attribute:Parcels:Score " with
				// its trailing space, which ParseLookup turns into the referenced element.
				match = Regex.Match( sFormula, @"Attribute\:[^\]]*");
				match.ToString();
				lookup = CVFormulaHelper.ParseLookup( Analysis, match.ToString(), SuitabilityLayer );
				topAttribute = (ICVAttribute)lookup.GetElement();

				// alAttributes and alNotWeightedFactors are filled by index. A non-null entry at
				// position j in the second list is what marks factor j as weighted further down.
				GetElements( topAttribute.Formula, alAttributes, alNotWeightedFactors );

				for( j = 0; j <= alAttributes.Count - 1; j++ )
				{
					attribute = alAttributes[ j ] as ICVAttribute;

					if( attribute != null )
					{
						formula = attribute.Formula;
						// When the factor formula holds the indicator If block, parsing starts at
						// that block, so the attribute reference found is the first one inside it
						// rather than any earlier one.
						if( formula.FormulaString.IndexOf(  "If ( ( [ Indicator" ) >= 0 )
						{
							sFormula = formula.FormulaString.Trim().Substring(formula.FormulaString.IndexOf(  "If ( ( [ Indicator" ) );
						}
						else
						{
							sFormula = formula.FormulaString;
						}

						match = Regex.Match( sFormula, @"Attribute\:[^\]]*");
						lookup = CVFormulaHelper.ParseLookup( Analysis, match.ToString(), SuitabilityLayer );
					}
					else
					{
						attribute = null;
					}

					// Only a lookup that resolves to an attribute counts. Anything else clears
					// attribute, which routes this factor to the missing-factor message below.
					if( lookup.GetElement() == null || !( lookup.GetElement() is ICVAttribute ) )
					{
						attribute = null;
					}
					else
					{
						attribute = (ICVAttribute)lookup.GetElement();
					}

					if( attribute != null )
					{
						sFormula = attribute.FormulaString.Trim();
						// The tag is built from the referenced attribute's formula, while
						// Attribute and Name are set to the factor attribute itself. The row
						// therefore names the factor, not the attribute it reads.
						oFactorSummaryTag = GetFactorData( attribute.Name, sFormula, (ICVAttribute)(alAttributes[j]) );
						oFactorSummaryTag.Attribute = (ICVAttribute)(alAttributes[j]);
						oFactorSummaryTag.Name = ((ICVAttribute)(alAttributes[j])).Name;
						oFactorSummaryTag.IsEdited = false;
						oLV = new ListViewItem();
						// A new ListViewItem already has one subitem, so adding four gives the
						// five columns used below: name, formula type, target layer, weighted and
						// required.
						for( i = 1; i <= 4; i++ )
						{
							oLV.SubItems.Add( "" );
						}

						// A factor without a formula type or target layer is never sent to
						// VerifyFormula and ends up in the broken-factor branch.
						if ( oFactorSummaryTag.FormulaType == null || oFactorSummaryTag.TargetLayer == null )
							oFactorSummaryTag.ValidatedTag = false;

						if(oFactorSummaryTag.ValidatedTag )
							oFactorSummaryTag.ValidatedData = VerifyFormula( sFormula, attribute.Name, attribute.ComponentType, Analysis.Layers[ SuitabilityLayer ], true );

					}

					// Three outcomes follow. A fully validated factor becomes a row, a missing
					// referenced attribute gives a warning, and a factor that fails validation is
					// queued for deletion.
					if( attribute != null && oFactorSummaryTag.ValidatedTag && oFactorSummaryTag.ValidatedData )
					{
						oLV.SubItems[ 0 ].Text = ((ICVAttribute)(alAttributes[j])).Name;
						oLV.SubItems[ 1 ].Text = oFactorSummaryTag.FormulaType;
						oLV.SubItems[ 2 ].Text = oFactorSummaryTag.TargetLayer.Name;

						if( alNotWeightedFactors.Count > j && alNotWeightedFactors[ j ] != null )
						{
							// The weighted column holds the Tag text of the Yes or No weight
							// radio. SetSummaryControls compares against that same Tag to decide
							// whether a weight chart can be offered.
							oLV.SubItems[ 3 ].Text = Convert.ToString( rdoWeightVariable_Yes.Tag );
							oFactorSummaryTag.IsWeighted = true;
						}
						else
						{
							oLV.SubItems[ 3 ].Text = Convert.ToString( rdoWeightVariable_No.Tag );
							oFactorSummaryTag.IsWeighted = false;
						}

						if( oFactorSummaryTag.IsRequired )
						{
							oLV.SubItems[ 4 ].Text = "Yes";
						}
						else
						{
							oLV.SubItems[ 4 ].Text = "No";
						}
						oLV.Tag = oFactorSummaryTag;

						lstvwFactorSummary.Items.AddRange(new ListViewItem[]{ oLV});
					}
					else if( attribute == null )
					{
						// Takes the text after the last colon of the matched reference. For
						// example "Attribute:Parcels:Score " becomes "Score" after trimming, and
						// that name is shown in the message.
						sAttributeName = Regex.Match( match.ToString(), @"[^\:]*\z").ToString().Trim();
						RenmeLix.BasicUI.MessageBox.Show( this, SResourceLoader.CreateString( "msg_msg_MissingFactor", new string[]{ sAttributeName, Environment.NewLine } ), SResourceLoader.LoadString( "msg_title_MissingFactor" ), MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, (string)null, 0, true );
					}
					else
					{
						// Invalid factors are remembered in both the broken and the delete lists,
						// and the message wording depends on whether the wizard is editing or
						// deleting.
						_alBrokenFactors.Add( attribute );
						_alDeleteList.Add( attribute );
						sAttributeName = attribute.Name;
						if( rdoEditSuitability.Checked)
						{
							RenmeLix.BasicUI.MessageBox.Show( this, SResourceLoader.CreateString( "msg_msg_InvalidFactor_Edit", new string[]{ sAttributeName, Environment.NewLine } ), SResourceLoader.LoadString( "msg_title_InvalidFactor" ), MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, (string)null, 0, true );
						}
						else
						{
							RenmeLix.BasicUI.MessageBox.Show( this, SResourceLoader.CreateString( "msg_msg_InvalidFactor_Delete", new string[]{ sAttributeName, Environment.NewLine } ), SResourceLoader.LoadString( "msg_title_InvalidFactor" ), MessageBoxButtons.OK, MessageBoxIcon.Exclamation, MessageBoxDefaultButton.Button1, (string)null, 0, true );
						}
					}
				}
				// Finish is enabled once at least one valid factor is listed. This method never
				// disables it; SetSummaryControls does that for an empty list.
				if ( lstvwFactorSummary.Items.Count > 0 )
					wzdSuitability.FinishButtonEnabled = true;
			}
			catch( Exception er )
			{
				CVError.ShowError( this, SResourceLoader.LoadString( "err_LoadListViewFactors" ), er );
			}
		}

		/// <summary>
		/// Fills the overlap-layer and from-attribute combos and enables each factor-type radio
		/// only when its combo has entries.
		/// </summary>
		private void PopulateFactorControls()
		{
			ArrayList keepers = new ArrayList();
			ArrayList factorAttributes = new ArrayList();
			ArrayList overlays = new ArrayList();
			ICVAttribute oAttribute = null;

			// For a polygon suitability layer any other valid layer can be overlapped. For other
			// geometries only valid polygon layers qualify, and the suitability layer itself is
			// always excluded.
			if( _bIsPolygonLayer )
			{
				foreach( ICVLayer existing in Analysis.Layers )
				{
					if( existing.IsValid && existing.Name != SuitabilityLayer )
					{
						overlays.Add( existing );
					}
				}
			}
			else
			{
				foreach( ICVLayer layer in Analysis.Layers )
				{
					if( layer.IsValid && layer.GeometryType == ecv_GeometryType.Polygon && layer.Name != SuitabilityLayer )
					{
						overlays.Add( layer );
					}
				}
			}
			ListComponents( overlays, cboFactor_OverlapLayer );

			// Outside New mode, the suitability attribute, its precedents in its own or its
			// calculations category, and all its dependents are kept out of the factor field list.
			// A suitability cannot then be built from its own parts.
			if( !( _WizardMode == "New" ) )
			{
				// keep the suitability and phase attributes
				// get all attributes related to this suitability
				//keep the suitability attribute
				keepers.Add( Analysis.Layers[ SuitabilityLayer ].Attributes[ SuitabilityName ] );

				// get the attributes lower down in the tree structure
				foreach( object obj in Analysis.Layers[ SuitabilityLayer ].Attributes[ SuitabilityName ].Precedents )   
				{
					if( obj is ICVAttribute )
					{
						oAttribute = (ICVAttribute)obj;
						//confirm that this is a suitability attribute

						if( ( oAttribute.Category == SuitabilityName ) | ( oAttribute.Category == SResourceLoader.CreateString( "str_SCalcualtionsCategory", SuitabilityName ) ) )
						{
							keepers.Add( oAttribute );
						}
					}
				}

				//get the weight attributes - the "phase attribute"
				foreach( object obj in Analysis.Layers[ SuitabilityLayer ].Attributes[ SuitabilityName ].Dependents )  
				{
					if( obj is ICVAttribute )
					{
						oAttribute = (ICVAttribute)obj;
						keepers.Add( oAttribute );
					}
				}
			}

			//create a list of all the attributes found in the suitability layer
			foreach( ICVAttribute att in Analysis.Layers[ SuitabilityLayer ].Attributes )
			{
				//loop over all and see if there are any not in the keeper list
				oAttribute = att;
				if( !( keepers.Contains( att ) ) )
				{
					factorAttributes.Add( att );
				}
			}
			// UpdateFieldComboBox returns at once while this flag is set, so filling the combo
			// here cannot rebuild another field list or change SuitabilityLayer.
			_bIgnoreSetComboList = true;
			ListComponents( GetNumericFields( factorAttributes ), cboFactor_FromAttributeField );
			_bIgnoreSetComboList = false;
			if ( cboFactor_ProxLayer.Items.Count > 0 )
			{
				cboFactor_ProxLayer.SelectedIndex = 0;
			}

			if ( cboFactor_OverlapLayer.Items.Count > 0 )
			{
				cboFactor_OverlapLayer.SelectedIndex = 0;
				rdoFactor_Overlap.Enabled = true;
			}
			else
			{
				rdoFactor_Overlap.Enabled = false;
			}
			if ( cboFactor_GridValueLayer.Items.Count > 0 )
			{
				cboFactor_GridValueLayer.SelectedIndex = 0;
				rdoFactor_GridValue.Enabled = true;
			}
			else
			{
				rdoFactor_GridValue.Enabled = false;
			}

			if ( cboFactor_FromAttributeField.Items.Count > 0 )
			{
				cboFactor_FromAttributeField.SelectedIndex = 0;
				rdoFactor_FromAttribute.Enabled = true;
			}
			else
			{
				rdoFactor_FromAttribute.Enabled = false;
			}
		}

		/// <summary>
		/// Lists the numeric fields of the named layer as candidate proximity target attributes.
		/// </summary>
		private void PopulateAttributeCombo( string layerName )
		{
			ListComponents(	GetNumericFields( Analysis.Layers[ layerName ].Attributes ), cboFactor_ProxTargetAtt );
		}

		/// <summary>
		/// Does nothing unless _bAllowRemoveWhere is set. Callers that clear the condition in code,
		/// such as RenderCurrentSelection, set the flag just around the call.
		/// </summary>
		private void RemoveWhereCondition()
		{
			if ( _bAllowRemoveWhere )
			{
				txtbxFactor_WhereClause.Text = "";
				lblWhereCondition.Text = SResourceLoader.LoadString("str_p2_lblWhereCondition_1"); 
				btnWhereCondition_Add.Visible = true;
				btnWhereCondition_Delete.Visible = false;
				btnWhereCondition_Edit.Visible = false;
			}
		}

		/// <summary>
		/// Copies the first selected row's tag into page two and switches the wizard to that page.
		/// SetSummaryControls enables edit and duplicate only when exactly one row is selected. In
		/// new-factor mode the name is made unique for a duplicate; otherwise the current name is
		/// kept in _sEditName.
		/// </summary>
		private void RenderCurrentSelection()
		{
			try
			{
				FactorSummaryTag oFactorSummaryTag = null;
				oFactorSummaryTag = (FactorSummaryTag)lstvwFactorSummary.SelectedItems[ 0 ].Tag;
				if( _bNewFactor )
				{
					lblNewFactor.Text = SResourceLoader.LoadString("str_p2_lblNewFactor");
					txtbxFactorName.Text = GetValidFactorName( oFactorSummaryTag.Name, SuitabilityLayer );			
				}
				else
				{
					lblNewFactor.Text = SResourceLoader.LoadString("str_p2_lblNewFactor_2");
					txtbxFactorName.Text = lstvwFactorSummary.SelectedItems[ 0 ].SubItems[ 0 ].Text.Trim();
					_sEditName = txtbxFactorName.Text;
				}

				string sFormulaType = "";
				// The formula type is matched against the Tag of each radio in the value-choice
				// group. If none matches, sFormulaType stays empty and none of the type-specific
				// cases below run.
				foreach( Control con in grpbxFactorValueChoice.Controls )
				{
					if( con is RadioButton && Convert.ToString( con.Tag ) == oFactorSummaryTag.FormulaType )
					{
						((RadioButton)con).Checked = true;
						sFormulaType = Convert.ToString( ((RadioButton)con).Tag );
						break;
					}
				}
				wzdSuitability.SelectedPage = wzdFactors_New;

				if( oFactorSummaryTag.IsWeighted )
				{
					rdoWeightVariable_Yes.Checked = true;
				}
				else
				{
					rdoWeightVariable_No.Checked = true;
				}

				if( oFactorSummaryTag.HasYesNoAssumption )
				{
					rdoCreateAssum_Yes.Checked = true;
				}
				else
				{
					rdoCreateAssum_No.Checked = true;
				}
				txtbxFactor_ProxBackup.Text = "";
				txtbxFactor_OverlapBackup.Text = "";
				txtbxFactor_FromAttBackup.Text = "";

				switch( sFormulaType )
				{
					case "Proximity":
						//select the proximity type
						int i = 0;//just to make sure that we dont select anything
						if( oFactorSummaryTag.ProximityType != null )
						{
							for( int m = 0; m < cboFactor_ProxType.Items.Count; m++ )
							{
								if( (string)( (ComboItem)cboFactor_ProxType.Items[ m ] ).Value == oFactorSummaryTag.ProximityType )
								{
									i = m;
									break;
								}
							}
						}
						cboFactor_ProxType.SelectedIndex = i;
						txtbxFactor_ProxBackup.Text = oFactorSummaryTag.WhereClause;
						cboFactor_ProximityRule.Text = oFactorSummaryTag.Rule;
						cboFactor_ProxLayer.Text = oFactorSummaryTag.TargetLayer.Name;
						if( oFactorSummaryTag.TargetField != null )
							cboFactor_ProxTargetAtt.Text = oFactorSummaryTag.TargetField.Name;
						if( oFactorSummaryTag.MaxDistance != null )
							cboFactor_ProxMaxDist.Text = oFactorSummaryTag.MaxDistance;
						
						break;
					case "Overlap":
						txtbxFactor_OverlapBackup.Text = oFactorSummaryTag.WhereClause;
						cboFactor_OverlapRule.Text = oFactorSummaryTag.Rule;
						cboFactor_OverlapLayer.Text = oFactorSummaryTag.TargetLayer.Name;
						break;
					case "Grid":
						cboFactor_GridValueRule.Text = oFactorSummaryTag.Rule;
						cboFactor_GridValueLayer.Text = oFactorSummaryTag.TargetLayer.Name;
						break;
					case "Attribute":
						txtbxFactor_FromAttBackup.Text = oFactorSummaryTag.WhereClause;
						cboFactor_FromFieldRule.Text = oFactorSummaryTag.Rule;
						cboFactor_FromAttributeField.Text = oFactorSummaryTag.TargetField.Name;
						break;
				}

				// A non-empty where clause switches the controls to show, edit and delete buttons.
				// An empty one forces the add-only state through the guarded RemoveWhereCondition.
				txtbxFactor_WhereClause.Text = oFactorSummaryTag.WhereClause;

				if( txtbxFactor_WhereClause.Text.Trim() != "" )
				{
					ShowWhereCondition();
				}
				else
				{
					_bAllowRemoveWhere = true;
					RemoveWhereCondition();
					_bAllowRemoveWhere = false;
				}
				// Required proximity factors keep their operator and input in the proximity
				// controls, and every other factor type uses the general requirement controls.
				if( oFactorSummaryTag.IsRequired )
				{
					rdoFactor_Requirement.Checked = true;
					if( sFormulaType == "Proximity" )
					{
						cboFactor_ProxMaxDist.Text = oFactorSummaryTag.MaxDistance;
						cboFactor_ProxRequiredOpt.Text = oFactorSummaryTag.RequiredOperator;
						cboFactor_ProxRequiredInput.Text = oFactorSummaryTag.RequiredInput;
					}
					else
					{
						cboFactor_RequiredOpt.Text = oFactorSummaryTag.RequiredOperator;
						cboFactor_RequiredInput.Text = oFactorSummaryTag.RequiredInput;
					}
				}
				else
				{
					rdoFactor_Consideration.Checked = true;
				}
			}
			catch( Exception ex )
			{
				CVError.ShowError( this, SResourceLoader.LoadString( "err_RenderCurrentSelection" ), ex );
			}
		}

		/// <summary>
		/// Shows the settings panel of the checked factor type. The proximity consideration panel
		/// appears only for consideration plus proximity, and the requirement panel only for
		/// requirement with any type other than proximity.
		/// </summary>
		private void SetPageTwoPanels()
		{
			pnlFactor_ProxSettings.Visible = rdoFactor_Proximity.Checked;
			pnlFactor_Overlap.Visible = rdoFactor_Overlap.Checked;
			pnlFactor_GridValue.Visible = rdoFactor_GridValue.Checked;
			pnlFactor_FromAttribute.Visible = rdoFactor_FromAttribute.Checked;

			pnlFactor_Proximity.Visible = ( rdoFactor_Consideration.Checked && rdoFactor_Proximity.Checked ) ;
			pnlFactor_Requirement.Visible = ( rdoFactor_Requirement.Checked && !rdoFactor_Proximity.Checked );

			// Panels may share one place on the form, so the active ones are brought to the front
			// in this order and the consideration or requirement panel ends on top.
			if( rdoFactor_Proximity.Checked )
			{
				pnlFactor_ProxSettings.BringToFront();
			}
			else if( rdoFactor_Overlap.Checked )
			{
				pnlFactor_Overlap.BringToFront();
			}
			else if( rdoFactor_GridValue.Checked )
			{
				pnlFactor_GridValue.BringToFront();
			}
			else if ( rdoFactor_FromAttribute.Checked )
			{
				pnlFactor_FromAttribute.BringToFront();
			}

			if( rdoFactor_Consideration.Checked && rdoFactor_Proximity.Checked )
			{
				pnlFactor_Proximity.BringToFront();
			}
			else if( rdoFactor_Requirement.Checked && !rdoFactor_Proximity.Checked )
			{
				pnlFactor_Requirement.BringToFront();
			}
		}

		/// <summary>
		/// Puts every page-two combo back on its first item and clears the free-text distance and
		/// input boxes. The proximity type combo is set without a count check, so it must already
		/// hold at least one item.
		/// </summary>
		private void SetPageTwoSelections()
		{
			if ( cboFactor_ProximityRule.Items.Count > 0 )			{ cboFactor_ProximityRule.SelectedIndex = 0; }
			if ( cboFactor_OverlapRule.Items.Count > 0 )			{ cboFactor_OverlapRule.SelectedIndex = 0; }
			if ( cboFactor_GridValueRule.Items.Count > 0 )			{ cboFactor_GridValueRule.SelectedIndex = 0; }
			if ( cboFactor_FromFieldRule.Items.Count > 0 )			{ cboFactor_FromFieldRule.SelectedIndex = 0; }
			if ( cboFactor_ProxLayer.Items.Count > 0 )				{ cboFactor_ProxLayer.SelectedIndex = 0; }
			if ( cboFactor_OverlapLayer.Items.Count > 0 )			{ cboFactor_OverlapLayer.SelectedIndex = 0; }
			if ( cboFactor_FromAttributeField.Items.Count > 0 )		{ cboFactor_FromAttributeField.SelectedIndex = 0; }
			if ( cboFactor_GridValueLayer.Items.Count > 0 )			{ cboFactor_GridValueLayer.SelectedIndex = 0; }
			if ( cboFactor_RequiredOpt.Items.Count > 0 )			{ cboFactor_RequiredOpt.SelectedIndex = 0; }
			cboFactor_ProxType.SelectedIndex = 0;
			if ( cboFactor_ProxRequiredOpt.Items.Count > 0 )		{ cboFactor_ProxRequiredOpt.SelectedIndex = 0; }
			if ( cboFactor_RequiredInput.Items.Count > 0 )			{ cboFactor_RequiredInput.Text = ""; }
			cboFactor_ProxMaxDist.Text = "";
			cboFactor_ProxRequiredInput.Text = "";
		}

		/// <summary>
		/// Refreshes the summary page from the list. The weight chart option needs at least one row
		/// whose weighted column matches the Yes weight radio's Tag.
		/// </summary>
		private void SetSummaryControls()
		{
			bool bEnabled = false;
			bEnabled = false;
			//turn off chart option if necessary
			foreach( ListViewItem lstvwItem in lstvwFactorSummary.Items )
			{
				if( lstvwItem.SubItems[ 3 ].Text == Convert.ToString( rdoWeightVariable_Yes.Tag ) )
				{
					bEnabled = true;
					break;
				}
			}

			// The time scope option is unchecked on every refresh, so it has to be chosen again
			// after any change to the list.
			chkbxTimeScopeAttribute.Checked = false;

			if ( bEnabled )
			{
				chkbxCreateWeightChart.Enabled = true;
			}
			else
			{
				chkbxCreateWeightChart.Enabled = false;
			}

			// In Edit mode the chart option stays disabled unless a chart with the name built from
			// SuitabilityName and _chartSubTitle already exists.
			string chartName = _Analysis.Charts.GetName( SuitabilityName, _chartSubTitle );
			// if editing in place and there is no weight chart for this
			// suitabilit, then disable the option for creating this chart
			if( _WizardMode == "Edit" & !this.Analysis.Charts.Contains( chartName ) )
			{
				chkbxCreateWeightChart.Enabled = false;
			}

			// With no selection every row action is off. With several rows selected only delete
			// stays on, and with exactly one row duplicate, edit and delete are all available.
			if ( lstvwFactorSummary.SelectedItems.Count == 0 )
			{
				btnDupFactor.Enabled = false;
				btnEditFactor.Enabled = false;
				btnDeleteFactor.Enabled = false;

				miDuplicate.Enabled = false;
				miEdit.Enabled = false;
				miDelete.Enabled = false;
			}
			else if ( lstvwFactorSummary.SelectedItems.Count > 1 )
			{
				btnDupFactor.Enabled = false;
				btnEditFactor.Enabled = false;
				btnDeleteFactor.Enabled = true;

				miDuplicate.Enabled = false;
				miEdit.Enabled = false;
				miDelete.Enabled = true;
			}
			else
			{
				btnDupFactor.Enabled = true;
				btnEditFactor.Enabled = true;
				btnDeleteFactor.Enabled = true;

				miDuplicate.Enabled = true;
				miEdit.Enabled = true;
				miDelete.Enabled = true;
			}
			// Finish and both run options depend only on whether the list has any rows.
			if ( lstvwFactorSummary.Items.Count > 0 )
			{
				wzdSuitability.FinishButtonEnabled = true;
				chkbxRunNow.Enabled = true;
				chkbxRunAfterInputChange.Enabled = true;
			}
			else
			{
				wzdSuitability.FinishButtonEnabled = false;
				chkbxRunNow.Enabled = false;
				chkbxRunAfterInputChange.Enabled = false;
			}
		}

		private void ShowWhereCondition()
		{
			lblWhereCondition.Text = SResourceLoader.LoadString("str_p2_lblWhereCondition_2"); 
			btnWhereCondition_Add.Visible = false;
			btnWhereCondition_Delete.Visible = true;
			btnWhereCondition_Edit.Visible = true;
		}

		/// <summary>
		/// Refills cboField with the editable fields of the layer chosen in cboLayer. It also
		/// stores that layer's name in SuitabilityLayer and enables the from-attribute radio only
		/// when fields exist.
		/// </summary>
		private void UpdateFieldComboBox( ComboBox cboLayer, ComboBox cboField )
		{
			try
			{
				ICVLayer oLayer = null;

				if ( _bIgnoreSetComboList ) return;

				oLayer = (ICVLayer)( ( (ComboItem)cboLayer.SelectedItem ).Value );
				SuitabilityLayer = oLayer.Name;
				ListComponents( GetCurrentEditFields( oLayer ), cboField );
				if ( cboField.Items.Count > 0 )
				{
					cboField.SelectedIndex = 0;
				}
				if ( cboField.Items.Count > 0 )
				{
					cboField.SelectedIndex = 0;
					rdoFactor_FromAttribute.Enabled = true;
				}
				else
				{
					rdoFactor_FromAttribute.Enabled = false;
				}
			}
			catch ( System.Exception ex )
			{
				CVError.ShowError( this, SResourceLoader.LoadString( "err_UpdateFieldComboBox" ), ex );
			}
		}

		/// <summary>
		/// Gets or creates the integer phase attribute for anAttribute and gives it a formula of
		/// 100 minus that attribute. For example a suitability value of 70 gives 30.
		/// </summary>
		private void Analysis_CreatePhaseAttribute(ICVAttribute anAttribute, out ICVAttribute phaseAttribute, out bool alreadyExists )
		{
			phaseAttribute = null;
			alreadyExists =  false;
			ecv_FieldType valueType = 0;
			string formula = null;
			string phaseAttributeName = null;
			string phaseAttributeDescription = null;
			string phaseAttributeCategory = null;
			string phaseAttributeFormulaComment = null;

			try
			{
				phaseAttributeName = SResourceLoader.CreateString( "str_TimeScopeSuitability", anAttribute.Name );		
				phaseAttributeDescription = SResourceLoader.CreateString( "str_TimeScopeDescription", anAttribute.Name );				
				phaseAttributeCategory = SResourceLoader.LoadString( "str_TSCategory" );		
				phaseAttributeFormulaComment = SResourceLoader.CreateString( "str_FormulaComment", SuitabilityName );
				// Two line breaks separate the formula from its comment text, and that comment
				// then becomes part of the formula string.
				phaseAttributeFormulaComment = Environment.NewLine +  Environment.NewLine +  phaseAttributeFormulaComment;
				valueType = ecv_FieldType.Integer;
				GetAttributeReference(phaseAttributeName, valueType, out phaseAttribute, out alreadyExists);
				
				phaseAttribute.Description = phaseAttributeDescription;
				formula = "100 - [ Attribute:" + anAttribute.Layer.Name + ":" + anAttribute.Name + " ]";
				formula += phaseAttributeFormulaComment;

				VerifyFormula( formula, phaseAttributeName, ecv_ComponentType.Attribute, Analysis.Layers[ SuitabilityLayer ] );
				// alreadyExists is reported as true only when the attribute existed and its
				// formula already matches. In either case the formula is written and linked again
				// below.
				if ( !alreadyExists || !FormulasMatch( phaseAttribute.Formula, formula ) )
					alreadyExists = false;

				phaseAttribute.SetFormulaString( formula );
				phaseAttribute.LinkFormula();
				phaseAttribute.Category = phaseAttributeCategory;

				this.Analysis.RaiseComponentChanged( new ComponentEventArgs( phaseAttribute ) );

				RenmeLix.BasicUI.ProgressBar.ShowIfOpen();
			}
			catch ( Exception ex )
			{
				// After reporting the error the wait cursor is shown again, so a longer operation
				// around this call keeps its cursor.
				CVError.ShowError( this, SResourceLoader.LoadString( "err_Analysis_CreatePhaseAttribute" ), ex );
				WaitCursor.Show();
			}
		}	

		/// <summary>
		/// Gets or creates the weight assumption for a factor, in the suitability's category.
		/// </summary>
		private void Analysis_CreateWeightAssumption( string sFactorName, out ICVAssumption weightAssumption, out bool alreadyExists )
		{
			ICVContinuousRange oRange = null;
			weightAssumption = null;
			alreadyExists = false;
			ecv_RangeType rangeType = 0;
			string assumptionName = null;
			string assumptionCategory = null;
			string assumptionDescription = null;

			try
			{
				assumptionCategory = SuitabilityName;
				assumptionName = SResourceLoader.CreateString( "str_FactorWeight", sFactorName );		

				//To prevent the naming of the same assumptions
				if ( _WizardMode == "New" )
				{
					assumptionName = Analysis.Assumptions.GetValidName( assumptionName );
				}

				assumptionDescription = SResourceLoader.CreateString("str_AssumptionDesc", sFactorName);
				rangeType = ecv_RangeType.Continuous;
				GetAssumptionReference( assumptionName, rangeType, false, assumptionCategory, assumptionDescription, out weightAssumption, out alreadyExists);
				
				// Only a newly created assumption gets the 0 to 10 range with a step of 0.1, one
				// decimal and a default of 5. An existing one keeps its current range and values.
				if ( !alreadyExists )
				{
					oRange = (ICVContinuousRange)weightAssumption.Range;
					oRange.Increment = 0.1;
					oRange.Maximum = 10;
					oRange.Minimum = 0;
					oRange.Default = 5;

					weightAssumption.Decimals = 1;
					weightAssumption.MinLabel = "0";
					weightAssumption.MaxLabel = "10";
					weightAssumption.DefaultLabel = "5";

					// Change listeners are notified of the new range before the values are reset
					// to its default of 5.
					this.Analysis.RaiseComponentChanged( new ComponentEventArgs( weightAssumption ) );
					weightAssumption.SetValuesToDefault();
				}
			}
			catch ( Exception ex )
			{
				CVError.ShowError(  this, SResourceLoader.LoadString( "err_CreateWeightAssumption" ), ex );
			}
		}
		#endregion variables
	}
}
