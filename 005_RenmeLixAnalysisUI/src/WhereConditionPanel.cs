using System;
using System.Collections;
using System.Drawing;
using System.Windows.Forms;

using RenmeLix.Utility;
using RenmeLix.BasicUI;
using RenmeLix.Analysis;

namespace RenmeLix.AnalysisUI
{
	/// <summary>
	/// WhereConditionPanel represents a set of WHERE clause conditions. It is a user interface widget
	/// that allows the user to build conditions for a WHERE phrase and validates the WHERE phrase
	/// to confirm that it contains valid conditions for the specified/chosen layer/table/dataset. A
	/// panel may be used to build a new WHERE phrase or to edit an existing phrase - the panel
	/// determines if its input WhereString is valid and notifies interested client objects via the
	/// ValidChanged event.
	/// </summary>
	public class WhereConditionPanel : System.Windows.Forms.Panel
	{
		private Panel pnlScroll = new Panel();
		private Panel pnlConditions = new Panel();
		private VScrollBar VScroll = new VScrollBar();
		private Button btnNew = new Button();
		private Button btnDelete = new Button();
		private Label lblColAttribute = new Label();
		private Label lblColValue = new Label();

		private string _sWhere;
		private string _sLayer;
		private string _sHostLayer;
		private ArrayList _Attributes;
		private ArrayList _HostAttributes;
		private ArrayList _Rows = new ArrayList();
		private int _iSelRow = -1;
		private int _iRowHeight = 32;
		private bool _bIgnoreSelChanged;
		private bool _bIsValid;
		private string _sHostAttr = "";
		private bool _bIncludeLayer = true;
		private bool _bAllowEmpty;
		private bool _bSuccess;
		private ICVAnalysis _Analysis;
		private ICVFormsManager _FormsMgr;

		public WhereConditionPanel(ICVFormsManager formsmgr)
		{
			// Save references to input objects
			_FormsMgr = formsmgr;
			_Analysis = formsmgr.Analysis;

			// Set up to capture events from child panel and transfer scroll
			// offset to the associated condition panel
			this.Size = new Size(200, 100);
			// First row
			btnNew.Size = new Size(55, 24);
			btnNew.Location = new Point(this.Width - btnNew.Width, 15);
			btnNew.Anchor = AnchorStyles.Top | AnchorStyles.Right;
			btnNew.Text = CVResourceLoader.LoadString("btn_new"); //"&New";
			btnNew.BackColor = Color.FromKnownColor(KnownColor.Control);
			// Second row
			btnDelete.Size = btnNew.Size;
			btnDelete.Location = new Point(btnNew.Left, btnNew.Bottom + 4);
			btnDelete.Anchor = AnchorStyles.Top | AnchorStyles.Right;
			btnDelete.Text = CVResourceLoader.LoadString("btn_delete"); //"&Delete"
			btnDelete.BackColor = btnNew.BackColor;
			btnDelete.Enabled = false;

			// Scrollbar
			VScroll.Location = new Point(btnNew.Left - VScroll.Width - 4, 15);
			VScroll.Size = new System.Drawing.Size(17, this.Height - 15);
			VScroll.Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Right;
			VScroll.SmallChange = 1;
			VScroll.LargeChange = 1;

			// Scrolling area for conditions
			pnlScroll.Location = new Point(0, 15);
			pnlScroll.Size = new Size(VScroll.Left, this.Height - 15);
			pnlScroll.BorderStyle = BorderStyle.FixedSingle;
			pnlScroll.Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Bottom | AnchorStyles.Right;

			// Panel to hold condition rows
			pnlConditions.Size = new Size(pnlScroll.Width, 100);
			pnlConditions.Location = new Point(0, 0);

			// Column headings
			lblColAttribute.Location = new Point(50, 0);
			lblColAttribute.Font = new Font(lblColAttribute.Font, FontStyle.Bold);
			lblColAttribute.Size = new Size(100, 15);
			lblColAttribute.TextAlign = ContentAlignment.MiddleLeft;
			lblColAttribute.Text = CVResourceLoader.LoadString("str_attribute", true); //"Attribute";
			lblColValue.Location = new Point(206, 0);
			lblColValue.Font = lblColAttribute.Font;
			lblColValue.Size = new Size(100, 15);
			lblColValue.TextAlign = ContentAlignment.MiddleLeft;
			lblColValue.Text = CVResourceLoader.LoadString("str_value", true); //"Value";
			// Add children
			this.Controls.AddRange(new Control[]{VScroll,  pnlScroll, btnNew, btnDelete, lblColAttribute, lblColValue});
			pnlScroll.Controls.AddRange(new Control[]{pnlConditions});

			// Event handlers
			btnNew.Click += new EventHandler(btnNew_Click);
			btnDelete.Click += new EventHandler(btnDelete_Click);
			VScroll.ValueChanged += new EventHandler(VScroll_ValueChanged);
		}
		public void Dispose()
		{
			ClearConditions();

			_Rows = null;
			_Attributes = null;
			_HostAttributes = null;

			pnlConditions.Controls.Clear();

			base.Dispose ();
		}
		/// <summary>
		/// Returns the Analysis object
		/// </summary>
		private ICVAnalysis Analysis
		{
			get { return _Analysis; }
		}

		/// <summary>
		/// Get/set flag determining whether layer should be included in the lookup when
		/// the where/lookup is constructed.
		/// </summary>
		public bool IncludeLayerInLookup
		{
			get { return _bIncludeLayer; }
			set
			{
				_bIncludeLayer = value;
				foreach (WhereConditionRow row in _Rows)
				{
					row.IncludeLayer = value;
				}
			}
		}

		public string HostAttributeName
		{
			get { return _sHostAttr; }
			set { _sHostAttr = value; }
		}

		/// <summary>Get or Set the WHERE string</summary>
		/// <remarks>
		/// Note: In LAWScript, WHERE conditions can be in two formats: older styles use things like
		/// [=Attribute] in the WHERE string, newer use ("Attribute" = ...). This code assumes the
		/// newer style.
		/// <para>
		/// Note that the getter may not return exactly the original phrase in format or
		/// detail - only the components that can be specified using the panel UI are included in the returned
		/// string.
		/// </para>
		/// </remarks>
		public string WhereString
		{
			get
			{
				ConstructWhereString();
				return _sWhere;
			}
			set
			{
				_sWhere = value;
				_bSuccess = SetConditions();
			}
		}
		/// <summary>
		/// Set the layer or table name.
		/// </summary>
		public string LayerName
		{
			get { return _sLayer; }
			set
			{
				if (_sLayer != value)
				{
					_sLayer = value;

					ArrayList alAttr = new ArrayList(Analysis.Layers[_sLayer].Attributes);
					_Attributes = new ArrayList();
					foreach (ICVAttribute Attr in alAttr)
					{
						if ((Attr.FieldProps.DataType != ecv_FieldType.Blob) &&
							(Attr.FieldProps.DataType != ecv_FieldType.Geometry) &&
							(Attr.Name != _sHostAttr))
						{
							_Attributes.Add(Attr);
						}
					}

					ClearConditions();
					NewCondition();
				}
			}
		}
		/// <summary>Set the host layer or table name</summary>
		/// <remarks>
		/// The host layer name is used to populate the Lookup control in each
		/// where/lookup row.
		/// </remarks>
		public string HostLayerName
		{
			get
			{
				return _sHostLayer;
			}
			set
			{
				_sHostLayer = value;

				// Collect host attributes for use in the lookup controls
				if (_sHostLayer.Length > 0)
					_HostAttributes = new ArrayList(Analysis.Layers[_sHostLayer].Attributes);

				// Update rows in case they are already configured and displayed
				foreach (WhereConditionRow row in _Rows)
				{
					row.HostLayerName = _sHostLayer;
				}
			}
		}

		/// <summary>
		/// Indicates whether current WhereString is valid
		/// </summary>
		public bool IsValid
		{
			get { return _bIsValid; }
		}

		/// <summary>
		/// Identifies the currently selected condition row
		/// </summary>
		public int SelectedRow
		{
			get { return _iSelRow; }
		}
		/// <summary>
		/// Returns number of condition rows
		/// </summary>
		public int Count
		{
			get
			{
				return _Rows.Count;
			}
		}

		/// <summary>
		/// Get or set the flag indicating whether it's Ok to have zero conditions
		/// </summary>
		public bool AllowEmpty
		{
			get { return _bAllowEmpty; }
			set { _bAllowEmpty = value; }
		}

		/// <summary>
		/// Indicates whether input where string may be successfully represented as condition
		/// rows.
		/// </summary>
		public bool Success
		{
			get { return _bSuccess; }
		}

		public delegate void ValidChangedEventHandler(object sender, EventArgs e);
		public delegate void SelectedRowChangedEventHandler(object sender, EventArgs e);
		public delegate void RowAddedEventHandler(object sender, EventArgs e);
		public delegate void RowRemovedEventHandler(object sender, EventArgs e);
		public delegate void WhereStringChangedEventHandler(object sender, EventArgs e);
		public event ValidChangedEventHandler ValidChanged;
		public event SelectedRowChangedEventHandler SelectedRowChanged;
		public event RowAddedEventHandler RowAdded;
		public event RowRemovedEventHandler RowRemoved;
		public event WhereStringChangedEventHandler WhereStringChanged;
		// Process the WhereString and set up the conditions
		private bool SetConditions()
		{
			// Decompose string into tokens
			ICVFormulaParser fp = Analysis.FormulaEngine.CreateFormulaParser();

			// Clear current conditions
			pnlConditions.Controls.Clear();
			_Rows.Clear();

			fp.Parse(_sWhere, false);

			if (fp.Success)
			{
				if (!SetWhereFormula(fp.Tokens))
				{
					// Can't figure out what the heck this is
					return false;
				}
			}
			else
			{
				// Formula parser couldn't even parse it!
				return false;
			}

			// Update
			LayoutRows();
			return true;
		}
		// Interpret tokens as conditions
		private bool SetWhereFormula(ArrayList tokens)
		{
			ICVFormulaToken Token = null;
			int iState = 0;
			int iToken = 0;
			int iLevel = 0;
			ArrayList alLookup = new ArrayList();
			string sAttrib = null;
			string sOp = null;
			string sValue = null;
			string sLink = null;
			ICVLookup lookup = null;
			WhereConditionRow row = null;
			bool inWhere = false;
			int parenLevel = 0;

			for (; iToken < tokens.Count; iToken++)
			{
				// Process next relevant token
				Token = (ICVFormulaToken)tokens[iToken];
				// Check if we need to work on this token
				if (Token.Type == ecv_FormulaTokenType.Lookup)
				{
					// Variables other than "where" open a function-like sub-expression, so iLevel
					// counts nesting in which tokens are not read as conditions.
					if (Token.Text.ToLower() == "where")
					{
						inWhere = true;
						iState = -1;
					}
					else
					{
						iLevel++;
					}
				}
				else if (Token.Type == ecv_FormulaTokenType.OpenParen)
				{
					if (iState == -1)
					{
						iState = 0;
					}
					else
					{
						// A paren at top level outside any sub-expression cannot come from the
						// panel's own output, so the string is rejected rather than shown partly.
						if (parenLevel <= 0 && iLevel <= 0)
						{
							// Left paren not is sub-expression
							return false;
						}
					}

					parenLevel++;

				}
				else if (Token.Type == ecv_FormulaTokenType.CloseParen)
				{
					iLevel--;
					// The right paren that closes the where(...) group drives iLevel to -1; it is
					// reset to 0 so later top-level tokens are read again.
					if (inWhere && iLevel == -1)
					{
						inWhere = false;
						iLevel = 0;
					}
					parenLevel--;

				}
				else if (Token.Type == ecv_FormulaTokenType.LookupOp)
				{
					// Parse lookup tokens (three tokens are required)
					if (iLevel == 0)
					{
						// GetLookup is passed iToken by ref; the extra "+= 2" below then moves
						// past the two remaining lookup tokens, so the loop's own increment lands
						// on the token after the lookup.
						lookup = FormulaHelper.GetLookup(Analysis, tokens, ref iToken, _sHostLayer);
						if (iState == 0)
						{
							// Attribute name expected - Parse lookup
							if (lookup.Type == ecv_LookupType.Attribute &&
									((lookup.LayerSpecified && lookup.LayerName.ToLower() == _sLayer.ToLower())
									 || lookup.LayerName.ToLower() == _sLayer.ToLower()))
							{
								sAttrib = lookup.ElementName;
							}
							else
							{
								return false;
							}
							iState = 2;	// operator expected
							iToken += 2;	// Skip to token after lookup
						}
						else if (iState == 3)
						{
							// value expected - Parse lookup
							sValue = lookup.ToString();
							iState = 4;
							iToken += 2; 	// Skip to token after lookup
						}
					}
				}
				else if (Token.Type == ecv_FormulaTokenType.Function)
				{
					if (iLevel <= 0)
					{
						// Not allowed outside of sub-expressions
						return false;
					}
				}
				else if (Token.Type == ecv_FormulaTokenType.Select)
				{
					if (iLevel == 0)
					{
						if (iState == 1)
						{
							iState = 2;
						}
						else
						{
							return false;
						}
					}
				}
				else if (Token.Type == ecv_FormulaTokenType.Operator)
				{
					if (iLevel != 0)
					{
						// Nothing allowed in sub-expressions here
					}
					else
					{
						switch (Token.Text.ToLower())
						{
							case ">":
							case "<":
							case ">=":
							case "<=":
							case "<>":
							case "=":
								// A comparison operator outside state 2 is ignored rather than
								// rejected.
								if (iState == 2)
								{
									// Comparison operator expected
									sOp = Token.Text;
									iState = 3;
								}
								break;
							case "and":
							case "or":
								// And/Or is only legal between conditions; it is stored and
								// applied to the next emitted row.
								if (iState == 0)
								{
									sLink = Token.Text.ToLower();
								}
								else
								{
									return false;
								}
								break;
							default:
								return false;
						}
					}
				}
				else if (Token.Type == ecv_FormulaTokenType.String)
				{
					if (iLevel == 0)
					{
						if (iState == 3)
						{
							// String value expected here - Parse quoted string  and remove quotes
							sValue = Token.Text.Substring(1, Token.Text.Length - 2);
							iState = 4;
						}
						else
						{
							return false;
						}
					}
				}
				else if (Token.Type == ecv_FormulaTokenType.Number
					|| Token.Type == ecv_FormulaTokenType.String)
				{
					if (iLevel == 0)
					{
						if (iState == 3)
						{
							// Number value expected here
							sValue = Token.Text;
							iState = 4;
						}
						else
						{
							return false;
						}
					}
				}
				else if (Token.Type == ecv_FormulaTokenType.Comma ||
						 Token.Type == ecv_FormulaTokenType.WhiteSpace)
				{
					// Don't care
				}
				else
				{
					if (iLevel == 0)
					{
						// Not expected - no match found
						return false;
					}
				}

				// Checked after every token so a row is emitted as soon as its value is read,
				// whatever token type supplied it.
				if (iState == 4)
				{
					// Add condition row
					row = new WhereConditionRow(_FormsMgr);
					row.Attributes = _Attributes;
					row.Attribute = sAttrib;
					row.Operator = sOp;
					row.Value = sValue;
					if (sLink == null)
						row.Linkage = WhereConditionLinkage.None;
					else if (sLink == "and")
						row.Linkage = WhereConditionLinkage.And;
					else if (sLink == "or")
						row.Linkage = WhereConditionLinkage.Or;
					else
						row.Linkage = WhereConditionLinkage.None;
					AddRow(row);

					iState = 0;
				}
			}

			// Return to calling routine
			return (parenLevel == 0);
		}
		// Break the where string up into tokens - breaks at: spaces, unless inside [], ",
		// and tokens in [], and tokens in ".
		private ArrayList SplitWhere(string sWhere)
		{
			char c = '\0';
			int i = 0;
			int iStart = 0;
			string sToken = null;
			int iState = 0;
			ArrayList list = new ArrayList();

			// Replace whitespace that we don't want to search with spaces;
			sWhere = sWhere.Replace("\t", " ");
			sWhere = sWhere.Replace("\n", " ");
			sWhere = sWhere.Replace("\f", " ");

			// Step through input string, emit substrings for whatever should be tokens

			for (i = 0; i < sWhere.Length; i++)
			{
				c = sWhere[i];
				if (iState == 0)
				{
					// Skip leading spaces
					if (c != ' ')
					{
						iState = 1;
						iStart = i;
					}
				}
				else if (iState == 1)
				{
					if (c == ']')
					{
						iState = 2;
					}
				}
				else if (iState == 2)
				{
					// Skip whitespace
					if (c != ' ')
					{
						iState = 3;
					}
				}
				else if (iState == 3)
				{
					// Skip whitespace
					if (c != ' ')
					{
						if (c == '[')
						{
							iState = 4;
						}
						else if (c == '"')
						{
							iState = 5;
						}
						else
						{
							iState = 6;
						}
					}
				}
				else if (iState == 4)
				{
					// Consume attr
					if (c == ']')
					{
						iState = 10;
						// Eat the ]
						i = i+1;
					}
				}
				else if (iState == 5)
				{
					// Consume binary
					if (c == '"')
					{
						iState = 10;
						i = i+1;
					}
				}
				else if (iState == 6)
				{
					// Consume operator
					if (c == ' ')
					{
						iState = 10;
					}
				}

				if (iState == 10)
				{
					iState = 0;
					sToken = sWhere.Substring(iStart, i - iStart);
					list.Add(sToken);
				}
			}

			// A token still open at the end of the string is emitted with whatever text remains.
			if (iState > 0)
			{
				sToken = sWhere.Substring(iStart);
				list.Add(sToken);
			}

			return list;
		}

		// Add a row of condition controls to the panel
		private void AddRow(WhereConditionRow row)
		{
			// Set its size before adding to arraylist, to ensure that LayoutRows
			// method doesn't re-set first row for And linkage.
			row.Size = new Size(pnlConditions.Width, _iRowHeight);
			row.IncludeLayer = _bIncludeLayer;
			row.HostLayerName = _sHostLayer;
			
			pnlConditions.Controls.Add(row);
			_Rows.Add(row);

			row.ValidChanged += new WhereConditionRow.ValidChangedEventHandler(Row_ValidChanged);
			row.SelectedChanged += new WhereConditionRow.SelectedChangedEventHandler(Row_SelectedChanged);
			row.WhereConditionChanged += new WhereConditionRow.WhereConditionChangedEventHandler(Row_WhereConditionChanged);
			if (RowAdded != null)
				RowAdded(this, EventArgs.Empty);

			// Update scrolling stuff
			if (_Rows.Count > Math.Floor((double)pnlScroll.Height/(double)_iRowHeight))
			{
				VScroll.Maximum++;
			}

			// Selecting the new row deselects the others via Row_SelectedChanged, and the valid
			// check runs again so listeners see the new row's state.
			row.Selected = true;
			Row_ValidChanged(row, EventArgs.Empty);
			EnableDelete();
		}

		// Assemble the current conditions into the where string
		private void ConstructWhereString()
		{
			// Compose whole string from  the rows
			_sWhere = "";
			foreach (WhereConditionRow row in _Rows)
			{
				// Each condition gets a leading space, so the result starts with " " when there
				// are rows and is "" when there are none.
				_sWhere = _sWhere + " " + row.GetWhereCondition();
			}
		}
		// Resize the rows to fit the panel, and set their positions
		private void LayoutRows()
		{
			int iRowTop = 0;
			int iRowWidth = 0;
			int iRowBottom = 0;

			// The first row never carries And/Or, whatever it was parsed or created with.
			if (_Rows.Count > 0)
			{
				((WhereConditionRow)_Rows[0]).Linkage = WhereConditionLinkage.None;
			}

			iRowWidth = pnlScroll.Width;
			pnlConditions.Width = iRowWidth;

			foreach (WhereConditionRow row in _Rows)
			{
				row.Width = iRowWidth;
				row.Top = iRowTop;
				iRowTop += row.Height;
				iRowBottom += row.Height;
			}

			// When all rows fit, scrolling is off and the offset is reset to 0; otherwise Value is
			// clamped before Maximum shrinks, so Value is never above Maximum.
			if (_Rows.Count <= (int)Math.Floor((double)pnlScroll.Height/(double)_iRowHeight))
			{
				VScroll.Value = 0;
				VScroll.Maximum = 0;
				VScroll.Enabled = false;
			}
			else
			{
				VScroll.Enabled = true;
				if (VScroll.Value > _Rows.Count - (int)Math.Floor((double)pnlScroll.Height/(double)_iRowHeight))
				{
					VScroll.Value = _Rows.Count - (int)Math.Floor((double)pnlScroll.Height/(double)_iRowHeight);
				}
				VScroll.Maximum = _Rows.Count - (int)Math.Floor((double)pnlScroll.Height/(double)_iRowHeight);
			}
			pnlConditions.Height = iRowBottom;
		}

		// Ensure that the indicated row is scrolled into view
		private void EnsureVisible(int iRow)
		{
			int iHidden = 0;
			WhereConditionRow RowControl = null;
			int VisibleRows = 0;

			// Without scrolling every row is already in view; iRow is only indexed when scrolling
			// is on.
			if (_Rows.Count * _iRowHeight > pnlScroll.Height)
			{
				// Scrolling is active
				RowControl = (WhereConditionRow)_Rows[iRow];
				VisibleRows = (int)Math.Floor((double)pnlScroll.Height/(double)_iRowHeight);
				if (iRow < VScroll.Value)
				{
					// Selected row is above visible range
					VScroll.Value = iRow;
				}
				else if (iRow >= VScroll.Value + VisibleRows)
				{
					// Selected row is below visible range
					VScroll.Value = iRow - VisibleRows + 1;
				}
			}
		}

		/// <summary>
		/// Adds a new condition to the end of the list of existing conditions and ensures
		/// that new row is made visible.
		/// </summary>
		public void NewCondition()
		{
			// Add a new row
			WhereConditionRow row = new WhereConditionRow(_FormsMgr);
			if (_Rows.Count == 0)
			{
				row.Linkage = WhereConditionLinkage.None;
			}
			else
			{
				row.Linkage = WhereConditionLinkage.And;
			}
			row.Attributes = _Attributes;
			AddRow(row);
			LayoutRows();
		}

		// Delete a single condition
		private void DeleteCondition()
		{
			// Locate the selected row
			WhereConditionRow row = null;
			int i = 0;

			// Looks for the selected row; if more than one is selected, the last one wins.
			foreach (WhereConditionRow curr_row in _Rows)
			{
				if (curr_row.Selected)
				{
					row = curr_row;
				}
			}

			// Remove the selected row
			if (row != null)
			{
				i = _Rows.IndexOf(row);
				// The neighbour is selected before removal so one row stays selected: the next row
				// when the first is deleted, otherwise the previous one.
				if (i == 0)
				{
					if (_Rows.Count > 1)
					{
						((WhereConditionRow)_Rows[1]).Selected = true;
					}
					else
					{
						btnDelete.Enabled = false;
					}
				}
				else
				{
					((WhereConditionRow)_Rows[i-1]).Selected = true;
				}
				// The row is disposed before it is removed from _Rows and from the panel's
				// controls.
				row.Dispose();
				_Rows.Remove(row);
				pnlConditions.Controls.Remove(row);
				LayoutRows();
				Row_ValidChanged(row, EventArgs.Empty);
				if (RowRemoved != null)
					RowRemoved(this, EventArgs.Empty);
			}

			EnableDelete();
		}

		// Remove all current conditions
		private void ClearConditions()
		{
			// Selecting row 0 first makes DeleteCondition remove that row; each pass removes one
			// row, so the loop ends with no rows and raises RowRemoved for each.
			while (_Rows.Count > 0)
			{
				((WhereConditionRow)_Rows[0]).Selected = true;
				DeleteCondition();
			}
		}

		// Ok to delete if there's at least one row and we aren't otherwise required to leave it
		// there with no conditions.
		private void EnableDelete()
		{
			if (_Rows.Count == 0)
			{
				btnDelete.Enabled = false;
			}
			else if (_Rows.Count == 1 && !_bAllowEmpty)
			{
				btnDelete.Enabled = false;
			}
			else
			{
				btnDelete.Enabled = true;
			}
		}

		/// <summary>
		/// Removes all current where conditions.
		/// </summary>
		public void Clear()
		{
			ClearConditions();
		}

		private void btnNew_Click(object sender, System.EventArgs e)
		{
			NewCondition();
		}

		private void btnDelete_Click(object sender, System.EventArgs e)
		{
			// Repeats the EnableDelete rule, so a click that reaches here while deletion is not
			// allowed does nothing.
			if (_Rows.Count > 1 || (_Rows.Count == 1 && _bAllowEmpty))
			{
				DeleteCondition();
			}
		}

		private void Row_ValidChanged(object sender, EventArgs e)
		{
			// The panel is valid only while every row is; with zero rows it reports valid whatever
			// AllowEmpty is.
			_bIsValid = true;
			foreach (WhereConditionRow row in _Rows)
			{
				if (!row.IsValid)
				{
					_bIsValid = false;
				}
			}

			if (ValidChanged != null)
			{
				ValidChanged(this, EventArgs.Empty);
			}

			if (WhereStringChanged != null){
				WhereStringChanged(this, EventArgs.Empty);
			}
		}

		private void Row_SelectedChanged(object sender, System.EventArgs e)
		{
			// Deselecting the other rows below raises this handler again; the flag stops that
			// re-entry.
			if (_bIgnoreSelChanged)
				return;

			WhereConditionRow row = (WhereConditionRow)sender;
			btnDelete.Enabled = false;
			if (row.Selected)
			{
				_bIgnoreSelChanged = true;
				int index = 0;
				foreach (WhereConditionRow rw in _Rows)
				{
					if (rw == row)
					{
						EnsureVisible(index);
					}
					else
					{
						rw.Selected = false;
					}
					index++;
				}
				_bIgnoreSelChanged = false;
			}
			EnableDelete();
			if (SelectedRowChanged != null)
			{
				SelectedRowChanged(this, EventArgs.Empty);
			}
		}

		private void Row_WhereConditionChanged(object sender, EventArgs e)
		{
			if (WhereStringChanged != null){
				WhereStringChanged(this, EventArgs.Empty);
			}
		}

		/// <summary>
		/// Handle resizing of the extent; lay out the condition rows accordingly
		/// </summary>
		protected override void OnSizeChanged(EventArgs e)
		{
			LayoutRows();
			base.OnSizeChanged (e);
		}

		private void VScroll_ValueChanged(object sender, EventArgs e)
		{
			// Rows have a fixed height, so one scroll step moves the condition panel up by one row
			// height.
			pnlConditions.Top = -VScroll.Value*_iRowHeight;
		}
	}
}
