/*
 * A modal dialog for writing and checking the formula of an analysis attribute or indicator. The
 * user finds functions through a keyword search or a category list and inserts them into a
 * syntax-highlighting editor. Typing `[` and `:` opens member lists for bracketed lookups, and
 * clicking a `{...}` placeholder opens a context menu for filling that argument. Verify reparses
 * the text with one shared parser, reformats it, and gathers errors and warnings. It keeps
 * `_Errors.Errors`, `_ErrorMarkers` and the `lstErrors` rows index-aligned. OnOK verifies again
 * and only then stores the parsed formula, its formatted string and its units. Text changes feed
 * an undo stack through `_PrevState`, and the `_bIgnoreTextChanged` and `_bIgnoreSelChanged` flags
 * stop the handlers from reacting to edits the code makes itself.
 */
using System;
using System.Drawing;
using System.Collections;
using System.ComponentModel;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.Geodatabase;
using ActiproSoftware.SyntaxEditor;
using ESRI.ArcGIS.Geometry;

using RenmeLix.Analysis;
using RenmeLix.BasicUI;
using RenmeLix.Utility;
using MessageBoxButtons = System.Windows.Forms.MessageBoxButtons;
using MessageBoxIcon = System.Windows.Forms.MessageBoxIcon;

namespace RenmeLix.AnalysisUI
{
	/// <summary>
	/// Summary description for FormulaEditor.
	/// </summary>
	public class FormulaEditor : Form
	{
		#region private vars
		/// <summary>
		/// Set by Editor_MouseDown and consumed by Editor_MouseUp, so a button release without a
		/// press inside the editor does nothing.
		/// </summary>
		private bool _bMouseDown;
		/// <summary>
		/// The functions shown in lstFunctions, in the same order, so a list index can be used
		/// directly as an index here by the description label and the help link.
		/// </summary>
		private ArrayList _ListedFunctions =  new ArrayList();
		private ArrayList _Categories = new ArrayList();
		private string _HostElementName = "";
		/// <summary>
		/// Empty unless the host is an attribute. It picks the title format, the `__layer` variable
		/// set during Verify, and the layer used for unit calculation and attribute prompts.
		/// </summary>
		private string _sHostLayer = "";
		/// <summary>
		/// Formatted text of the formula that was loaded or last accepted through OnOK.
		/// </summary>
		private string _sFormula = "";
		/// <summary>
		/// Range of the `{...}` link last selected by SelectLink. Editor_SelectionChanged uses it
		/// once to step the caret out in front of the link, then resets it to 0,0.
		/// </summary>
		private ActiproSoftware.Drawing.Range _ArgSelRange = new ActiproSoftware.Drawing.Range(0,0);
		/// <summary>
		/// Union of the functions matching any search word, with no duplicates, listed under the
		/// recommended category.
		/// </summary>
		private ArrayList _SearchResults = new ArrayList();
		private Font _SmallFont;
		private Font _LargeFont;
		/// <summary>
		/// Replaced by a new collector on each ClearErrors. Its Errors list stays index-aligned
		/// with `_ErrorMarkers` and with the first rows of lstErrors.
		/// </summary>
		private ICVFormulaErrorCollector _Errors;
		private RenmeLix.Analysis.ICVElement _HostElement;
		private RenmeLix.Analysis.ICVFormula _Formula;
		/// <summary>
		/// Fires PromptLookupMembers 100 ms after a member list closes with a follow-up pending.
		/// The tick disables it, so it fires once per Start.
		/// </summary>
		private System.Windows.Forms.Timer _PromptTimer = new System.Windows.Forms.Timer();
		
		/// <summary>
		/// Raised around edits the code makes itself. While it is set, Editor_TextChanged skips
		/// undo recording and button updates, and EnsureFinalLine does nothing.
		/// </summary>
		private bool _bIgnoreTextChanged;
		private string _sUnits = "";
		/// <summary>
		/// Sorted caches for the prompts, built on first use. Null means the cache is rebuilt on
		/// the next prompt, which is why btnNewAssumption clears the assumption cache.
		/// </summary>
		private ArrayList _Indicators;
		private ArrayList _Assumptions;
		private ArrayList _Layers;
		
		private ecv_ComponentType _HostElementType;
		/// <summary>
		/// Raised around selection changes the code makes itself, so Editor_SelectionChanged does
		/// not extend them to whole links. Editor_TextChanging also returns early while it is set.
		/// </summary>
		private bool _bIgnoreSelChanged;
		private bool _bArgSelected;
		/// <summary>
		/// True once the recommended entry has been inserted at index 0 of cboCategory. That insert
		/// shifts every other category down by one, and ListCategory accounts for the shift.
		/// </summary>
		private bool _bRecommended;
		private bool _bLargeText;
		/// <summary>
		/// Together with `_sFunc` and `_iOffset`, captures the argument under the click in
		/// ActivateLink so that the context-menu actions (where clause edit and removal) can find
		/// it later.
		/// </summary>
		private int _iArgNum;
		private string _sFunc;
		private int _iOffset;
		/// <summary>
		/// True when ActivateLink started on a `{...}` link. SelectWhere then replaces the link
		/// with bare where text instead of wrapping the text in `Where( )`.
		/// </summary>
		private bool _bFromLink;
		/// <summary>
		/// Editor snapshots with the newest at the end. AddToUndo trims the oldest ones so at most
		/// `_iMaxUndoSize` are kept.
		/// </summary>
		private ArrayList _Undo = ArrayList.Synchronized(new ArrayList());
		private ArrayList _Redo = ArrayList.Synchronized(new ArrayList());
		private int _iMaxUndoSize = 500;
		/// <summary>
		/// Set in Editor_TextChanging when the `}` of a link is deleted. Editor_TextChanged then
		/// removes the whole link and zeroes the length.
		/// </summary>
		private System.Drawing.CharacterRange _DeleteRange;
		/// <summary>
		/// Raised when a lookup member list opens. If text ending in `:` or ` to ` is inserted
		/// while it is up, `_bPromptLookup` is set so that closing the list chains into the next
		/// prompt.
		/// </summary>
		private bool _bListOpen;
		private bool _bPromptLookup;
		/// <summary>
		/// One entry per error, null when the error has no token position. It stays parallel to
		/// `_Errors.Errors` so list rows, errors and editor ranges share one index.
		/// </summary>
		private ArrayList _ErrorMarkers = ArrayList.Synchronized(new ArrayList());
		private ecv_DataType _HostDataType;
		private bool _bEnteredSearch;
		/// <summary>
		/// Decimal places passed to the preview. Set from the host attribute or indicator, default
		/// 2.
		/// </summary>
		private int _iDecimals = 2;
		/// <summary>
		/// Snapshot taken after the last recorded text change. The next change pushes it onto the
		/// undo stack, so undo restores the text as it was before that change.
		/// </summary>
		private EditorState _PrevState;
		private bool _bOnlyShapes;

        private ICVFormulaParser _Parser;
        /// <summary>
        /// Function the caret was in when a prompt chain began. ActivateLink clears it,
        /// PromptLookupMembers fills it when null, and PromptLayers checks it for grid functions.
        /// </summary>
        private ICVFormula _CurrentFunc;
        private ICVAnalysis _Analysis;
        private ICVFormsManager _FormsMgr;

        #endregion

        #region internal controls
        internal System.Windows.Forms.Button btnInsert;
        #endregion
        /// <summary>
        /// Argument description of the link being edited, set by ActivateLink. Each menu action
        /// reads it and then resets it to null.
        /// </summary>
        private ICVArgumentInformation _Argument;
        /// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components = null;
		internal System.Windows.Forms.TextBox txtSearch;
		internal System.Windows.Forms.ComboBox cboCategory;
		internal System.Windows.Forms.ListBox lstFunctions;
		internal System.Windows.Forms.Button btnOK;
		internal System.Windows.Forms.Button btnCancel;
		internal ActiproSoftware.SyntaxEditor.SyntaxEditor Editor;
		internal System.Windows.Forms.Label lblSelectCategory;
		internal System.Windows.Forms.Button btn7;
		internal System.Windows.Forms.Button btn8;
		internal System.Windows.Forms.Button btn9;
		internal System.Windows.Forms.Button btn6;
		internal System.Windows.Forms.Button btn5;
		internal System.Windows.Forms.Button btn4;
		internal System.Windows.Forms.Button btn3;
		internal System.Windows.Forms.Button btn2;
		internal System.Windows.Forms.Button btn1;
		internal System.Windows.Forms.Button btnDecimal;
		internal System.Windows.Forms.Button btn000;
		internal System.Windows.Forms.Button btn0;
		internal System.Windows.Forms.Button btnDivide;
		internal System.Windows.Forms.Button btnTimes;
		internal System.Windows.Forms.Button btnMinus;
		internal System.Windows.Forms.Button btnPlus;
		internal System.Windows.Forms.Button btnXOr;
		internal System.Windows.Forms.Button btnNot;
		internal System.Windows.Forms.Button btnOr;
		internal System.Windows.Forms.Button btnAnd;
		internal System.Windows.Forms.Button btnNE;
		internal System.Windows.Forms.Button btnE;
		internal System.Windows.Forms.Button btnL;
		internal System.Windows.Forms.Button btnLE;
		internal System.Windows.Forms.Button btnG;
		internal System.Windows.Forms.Button btnGE;
		internal System.Windows.Forms.Label lblFunctionDescription;
		internal System.Windows.Forms.LinkLabel lnkFunctionHelp;
		internal System.Windows.Forms.ColumnHeader colError;
		internal System.Windows.Forms.Label lblStep2;
		internal System.Windows.Forms.Label lblStep3;
		internal System.Windows.Forms.Button btnCheck;
		internal System.Windows.Forms.Button btnPreview;
		internal RenmeLix.BasicUI.CVListView lstErrors;
		internal System.Windows.Forms.Button btnCut;
		internal System.Windows.Forms.Button btnCopy;
		internal System.Windows.Forms.Button btnPaste;
		internal System.Windows.Forms.Button btnLookup;
		internal System.Windows.Forms.Button btnParen;
		internal System.Windows.Forms.Button btnUndo;
		internal System.Windows.Forms.Button btnFind;
		internal System.Windows.Forms.Button btnRedo;
		internal System.Windows.Forms.Button btnSearch;
		internal System.Windows.Forms.ImageList IntelliPromptImages;
		internal System.Windows.Forms.Button btnPow;
		internal System.Windows.Forms.PictureBox pctLogo;
		internal System.Windows.Forms.Label lblScreenTitle;
		internal System.Windows.Forms.PictureBox pctElementType;
		internal System.Windows.Forms.GroupBox GroupBox1;
		internal System.Windows.Forms.Button btnConversionFactor;
		internal System.Windows.Forms.Button btnImportFormula;
		internal System.Windows.Forms.Button btnRevert;
		internal System.Windows.Forms.ToolTip Tips;
		internal System.Windows.Forms.Button btnTextSize;
		internal System.Windows.Forms.ContextMenu LinkMenu;
		internal System.Windows.Forms.MenuItem mnuEdit;
		internal System.Windows.Forms.MenuItem mnuRemove;
		internal System.Windows.Forms.MenuItem mnuSelectAttribute;
		internal System.Windows.Forms.MenuItem mnuSelectLayer;
		internal System.Windows.Forms.MenuItem mnuSelectNew;
		internal System.Windows.Forms.Button btnNewAssumption;
		internal System.Windows.Forms.Label lblUnits;
		internal System.Windows.Forms.TextBox txtUnits;
		internal System.Windows.Forms.Button btnClear;
		internal System.Windows.Forms.Button btnHelp;
		internal System.Windows.Forms.MenuItem mnuHostShape;
		internal System.Windows.Forms.MenuItem mnuScript;
		internal System.Windows.Forms.MenuItem mnuWhereInvalid;
		internal System.Windows.Forms.ImageList ErrorImages;
		
		/// <summary>
		/// Static, so every editor in the process shares the recent list. Most recent first, at
		/// most ten entries.
		/// </summary>
		private static ArrayList _RecentFunctions = ArrayList.Synchronized(new ArrayList());
		private RenmeLix.Analysis.ICVAnalysis Analysis { get { return _Analysis; } }
		/// <summary>
		/// Constructor for FormulaEditor.
		/// </summary>
		/// <param name="formsmgr">The forms manager whose Analysis this editor uses to find available functions, variables, etc.</param>
		public FormulaEditor(RenmeLix.Analysis.ICVFormsManager formsmgr) 
		{
			// The analysis must be read before Initialize runs, because Initialize creates the
			// parser and the error collector from its formula engine.
			_FormsMgr = formsmgr;
			_Analysis = formsmgr.Analysis;
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();
			//
			// Perform initialization
			//
			Initialize();
            if (_PromptTimer != null)
            {
                this._PromptTimer.Tick += new System.EventHandler(this._PromptTimer_Tick);
            }                
	}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			// Drops the references to the host element and the cached prompt lists before the
			// normal disposal of designer components.
			_HostElement = null;
			_Indicators = null;
			_Assumptions = null;
			_Layers = null;
			if (disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		[System.Diagnostics.DebuggerStepThrough]
		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormulaEditor));
			this.txtSearch = new System.Windows.Forms.TextBox();
			this.cboCategory = new System.Windows.Forms.ComboBox();
			this.lstFunctions = new System.Windows.Forms.ListBox();
			this.btnOK = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			this.Editor = new ActiproSoftware.SyntaxEditor.SyntaxEditor();
			this.lblSelectCategory = new System.Windows.Forms.Label();
			this.lblStep2 = new System.Windows.Forms.Label();
			this.btn7 = new System.Windows.Forms.Button();
			this.btn8 = new System.Windows.Forms.Button();
			this.btn9 = new System.Windows.Forms.Button();
			this.btn6 = new System.Windows.Forms.Button();
			this.btn5 = new System.Windows.Forms.Button();
			this.btn4 = new System.Windows.Forms.Button();
			this.btn3 = new System.Windows.Forms.Button();
			this.btn2 = new System.Windows.Forms.Button();
			this.btn1 = new System.Windows.Forms.Button();
			this.btnDecimal = new System.Windows.Forms.Button();
			this.btn000 = new System.Windows.Forms.Button();
			this.btn0 = new System.Windows.Forms.Button();
			this.btnDivide = new System.Windows.Forms.Button();
			this.btnTimes = new System.Windows.Forms.Button();
			this.btnMinus = new System.Windows.Forms.Button();
			this.btnPlus = new System.Windows.Forms.Button();
			this.btnXOr = new System.Windows.Forms.Button();
			this.btnNot = new System.Windows.Forms.Button();
			this.btnOr = new System.Windows.Forms.Button();
			this.btnAnd = new System.Windows.Forms.Button();
			this.btnNE = new System.Windows.Forms.Button();
			this.btnE = new System.Windows.Forms.Button();
			this.btnL = new System.Windows.Forms.Button();
			this.btnLE = new System.Windows.Forms.Button();
			this.btnG = new System.Windows.Forms.Button();
			this.btnGE = new System.Windows.Forms.Button();
			this.lblFunctionDescription = new System.Windows.Forms.Label();
			this.lnkFunctionHelp = new System.Windows.Forms.LinkLabel();
			this.ErrorImages = new System.Windows.Forms.ImageList(this.components);
			this.lblStep3 = new System.Windows.Forms.Label();
			this.btnCheck = new System.Windows.Forms.Button();
			this.btnPreview = new System.Windows.Forms.Button();
			this.btnCut = new System.Windows.Forms.Button();
			this.btnCopy = new System.Windows.Forms.Button();
			this.btnPaste = new System.Windows.Forms.Button();
			this.btnLookup = new System.Windows.Forms.Button();
			this.btnParen = new System.Windows.Forms.Button();
			this.btnUndo = new System.Windows.Forms.Button();
			this.btnFind = new System.Windows.Forms.Button();
			this.btnRedo = new System.Windows.Forms.Button();
			this.btnSearch = new System.Windows.Forms.Button();
			this.IntelliPromptImages = new System.Windows.Forms.ImageList(this.components);
			this.btnPow = new System.Windows.Forms.Button();
			this.pctLogo = new System.Windows.Forms.PictureBox();
			this.lblScreenTitle = new System.Windows.Forms.Label();
			this.pctElementType = new System.Windows.Forms.PictureBox();
			this.GroupBox1 = new System.Windows.Forms.GroupBox();
			this.btnInsert = new System.Windows.Forms.Button();
			this.btnConversionFactor = new System.Windows.Forms.Button();
			this.btnImportFormula = new System.Windows.Forms.Button();
			this.btnRevert = new System.Windows.Forms.Button();
			this.btnTextSize = new System.Windows.Forms.Button();
			this.Tips = new System.Windows.Forms.ToolTip(this.components);
			this.btnNewAssumption = new System.Windows.Forms.Button();
			this.btnClear = new System.Windows.Forms.Button();
			this.LinkMenu = new System.Windows.Forms.ContextMenu();
			this.mnuSelectLayer = new System.Windows.Forms.MenuItem();
			this.mnuHostShape = new System.Windows.Forms.MenuItem();
			this.mnuSelectNew = new System.Windows.Forms.MenuItem();
			this.mnuEdit = new System.Windows.Forms.MenuItem();
			this.mnuSelectAttribute = new System.Windows.Forms.MenuItem();
			this.mnuRemove = new System.Windows.Forms.MenuItem();
			this.mnuScript = new System.Windows.Forms.MenuItem();
			this.mnuWhereInvalid = new System.Windows.Forms.MenuItem();
			this.lblUnits = new System.Windows.Forms.Label();
			this.txtUnits = new System.Windows.Forms.TextBox();
			this.btnHelp = new System.Windows.Forms.Button();
			this.lstErrors = new RenmeLix.BasicUI.CVListView();
			this.colError = new System.Windows.Forms.ColumnHeader();
			((System.ComponentModel.ISupportInitialize)(this.pctLogo)).BeginInit();
			((System.ComponentModel.ISupportInitialize)(this.pctElementType)).BeginInit();
			this.GroupBox1.SuspendLayout();
			this.SuspendLayout();
			// 
			// txtSearch
			// 
			this.txtSearch.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.txtSearch.Location = new System.Drawing.Point(6, 20);
			this.txtSearch.Multiline = true;
			this.txtSearch.Name = "txtSearch";
			this.txtSearch.Size = new System.Drawing.Size(200, 38);
			this.txtSearch.TabIndex = 0;
			this.txtSearch.Enter += new System.EventHandler(this.txtSearch_Enter);
			this.txtSearch.Leave += new System.EventHandler(this.txtSearch_Leave);
			this.txtSearch.MouseDown += new System.Windows.Forms.MouseEventHandler(this.txtSearch_MouseDown);
			// 
			// cboCategory
			// 
			this.cboCategory.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
			this.cboCategory.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.cboCategory.Location = new System.Drawing.Point(244, 32);
			this.cboCategory.Name = "cboCategory";
			this.cboCategory.Size = new System.Drawing.Size(162, 21);
			this.cboCategory.TabIndex = 2;
			this.cboCategory.SelectedIndexChanged += new System.EventHandler(this.cboCategory_SelectedIndexChanged);
			// 
			// lstFunctions
			// 
			this.lstFunctions.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lstFunctions.Location = new System.Drawing.Point(6, 62);
			this.lstFunctions.Name = "lstFunctions";
			this.lstFunctions.Size = new System.Drawing.Size(234, 82);
			this.lstFunctions.TabIndex = 3;
			this.lstFunctions.SelectedIndexChanged += new System.EventHandler(this.lstFunctions_SelectedIndexChanged);
			this.lstFunctions.DoubleClick += new System.EventHandler(this.lstFunctions_DoubleClick);
			// 
			// btnOK
			// 
			this.btnOK.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.btnOK.BackColor = System.Drawing.SystemColors.Control;
			this.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
			this.btnOK.Location = new System.Drawing.Point(478, 474);
			this.btnOK.Name = "btnOK";
			this.btnOK.Size = new System.Drawing.Size(76, 24);
			this.btnOK.TabIndex = 100;
			this.btnOK.Text = "OK";
			this.btnOK.UseVisualStyleBackColor = false;
			this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
			// 
			// btnCancel
			// 
			this.btnCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
			this.btnCancel.BackColor = System.Drawing.SystemColors.Control;
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.Location = new System.Drawing.Point(560, 474);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Size = new System.Drawing.Size(76, 24);
			this.btnCancel.TabIndex = 101;
			this.btnCancel.Text = "Cancel";
			this.btnCancel.UseVisualStyleBackColor = false;
			this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
			// 
			// Editor
			// 
			this.Editor.AllowDrop = true;
			this.Editor.BracketHighlightingVisible = true;
			this.Editor.Font = new System.Drawing.Font("Courier New", 10F);
			this.Editor.Location = new System.Drawing.Point(10, 240);
			this.Editor.Name = "Editor";
			this.Editor.Size = new System.Drawing.Size(626, 172);
			this.Editor.SplitterType = ActiproSoftware.WinUICore.ViewSplitter.UIViewSplitterType.None;
			this.Editor.TabIndex = 70;
			this.Editor.WordWrap = ActiproSoftware.SyntaxEditor.WordWrapType.Word;
			this.Editor.SelectionChanged += new ActiproSoftware.SyntaxEditor.SelectionEventHandler(this.Editor_SelectionChanged);
			this.Editor.TextChanged += new ActiproSoftware.SyntaxEditor.DocumentModificationEventHandler(this.Editor_TextChanged);
			this.Editor.TextChanging += new ActiproSoftware.SyntaxEditor.DocumentModificationEventHandler(this.Editor_TextChanging);
			this.Editor.Trigger += new ActiproSoftware.SyntaxEditor.TriggerEventHandler(this.Editor_Trigger);
			this.Editor.DoubleClick += new System.EventHandler(this.Editor_DoubleClick);
			this.Editor.Enter += new System.EventHandler(this.Editor_Enter);
			this.Editor.KeyDown += new System.Windows.Forms.KeyEventHandler(this.Editor_KeyDown);
			this.Editor.Leave += new System.EventHandler(this.Editor_Leave);
			this.Editor.MouseDown += new System.Windows.Forms.MouseEventHandler(this.Editor_MouseDown);
			this.Editor.MouseMove += new System.Windows.Forms.MouseEventHandler(this.Editor_MouseMove);
			this.Editor.MouseUp += new System.Windows.Forms.MouseEventHandler(this.Editor_MouseUp);
			// 
			// lblSelectCategory
			// 
			this.lblSelectCategory.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lblSelectCategory.Location = new System.Drawing.Point(244, 18);
			this.lblSelectCategory.Name = "lblSelectCategory";
			this.lblSelectCategory.Size = new System.Drawing.Size(108, 14);
			this.lblSelectCategory.TabIndex = 1000;
			this.lblSelectCategory.Text = "Or select a group:";
			// 
			// lblStep2
			// 
			this.lblStep2.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lblStep2.Location = new System.Drawing.Point(10, 188);
			this.lblStep2.Name = "lblStep2";
			this.lblStep2.Size = new System.Drawing.Size(412, 16);
			this.lblStep2.TabIndex = 1000;
			this.lblStep2.Text = "2. Type and use drop-down lists to complete formula terms in the box below.";
			// 
			// btn7
			// 
			this.btn7.BackColor = System.Drawing.SystemColors.Control;
			this.btn7.Font = new System.Drawing.Font("Courier New", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.btn7.Location = new System.Drawing.Point(470, 56);
			this.btn7.Name = "btn7";
			this.btn7.Size = new System.Drawing.Size(40, 24);
			this.btn7.TabIndex = 10;
			this.btn7.Text = "7";
			this.btn7.UseVisualStyleBackColor = false;
			this.btn7.Click += new System.EventHandler(this.btnNumber_Click);
			// 
			// btn8
			// 
			this.btn8.BackColor = System.Drawing.SystemColors.Control;
			this.btn8.Font = new System.Drawing.Font("Courier New", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.btn8.Location = new System.Drawing.Point(512, 56);
			this.btn8.Name = "btn8";
			this.btn8.Size = new System.Drawing.Size(40, 24);
			this.btn8.TabIndex = 11;
			this.btn8.Text = "8";
			this.btn8.UseVisualStyleBackColor = false;
			this.btn8.Click += new System.EventHandler(this.btnNumber_Click);
			// 
			// btn9
			// 
			this.btn9.BackColor = System.Drawing.SystemColors.Control;
			this.btn9.Font = new System.Drawing.Font("Courier New", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.btn9.Location = new System.Drawing.Point(554, 56);
			this.btn9.Name = "btn9";
			this.btn9.Size = new System.Drawing.Size(40, 24);
			this.btn9.TabIndex = 12;
			this.btn9.Text = "9";
			this.btn9.UseVisualStyleBackColor = false;
			this.btn9.Click += new System.EventHandler(this.btnNumber_Click);
			// 
			// btn6
			// 
			this.btn6.BackColor = System.Drawing.SystemColors.Control;
			this.btn6.Font = new System.Drawing.Font("Courier New", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.btn6.Location = new System.Drawing.Point(554, 82);
			this.btn6.Name = "btn6";
			this.btn6.Size = new System.Drawing.Size(40, 24);
			this.btn6.TabIndex = 15;
			this.btn6.Text = "6";
			this.btn6.UseVisualStyleBackColor = false;
			this.btn6.Click += new System.EventHandler(this.btnNumber_Click);
			// 
			// btn5
			// 
			this.btn5.BackColor = System.Drawing.SystemColors.Control;
			this.btn5.Font = new System.Drawing.Font("Courier New", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.btn5.Location = new System.Drawing.Point(512, 82);
			this.btn5.Name = "btn5";
			this.btn5.Size = new System.Drawing.Size(40, 24);
			this.btn5.TabIndex = 14;
			this.btn5.Text = "5";
			this.btn5.UseVisualStyleBackColor = false;
			this.btn5.Click += new System.EventHandler(this.btnNumber_Click);
			// 
			// btn4
			// 
			this.btn4.BackColor = System.Drawing.SystemColors.Control;
			this.btn4.Font = new System.Drawing.Font("Courier New", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.btn4.Location = new System.Drawing.Point(470, 82);
			this.btn4.Name = "btn4";
			this.btn4.Size = new System.Drawing.Size(40, 24);
			this.btn4.TabIndex = 13;
			this.btn4.Text = "4";
			this.btn4.UseVisualStyleBackColor = false;
			this.btn4.Click += new System.EventHandler(this.btnNumber_Click);
			// 
			// btn3
			// 
			this.btn3.BackColor = System.Drawing.SystemColors.Control;
			this.btn3.Font = new System.Drawing.Font("Courier New", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.btn3.Location = new System.Drawing.Point(554, 108);
			this.btn3.Name = "btn3";
			this.btn3.Size = new System.Drawing.Size(40, 24);
			this.btn3.TabIndex = 18;
			this.btn3.Text = "3";
			this.btn3.UseVisualStyleBackColor = false;
			this.btn3.Click += new System.EventHandler(this.btnNumber_Click);
			// 
			// btn2
			// 
			this.btn2.BackColor = System.Drawing.SystemColors.Control;
			this.btn2.Font = new System.Drawing.Font("Courier New", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.btn2.Location = new System.Drawing.Point(512, 108);
			this.btn2.Name = "btn2";
			this.btn2.Size = new System.Drawing.Size(40, 24);
			this.btn2.TabIndex = 17;
			this.btn2.Text = "2";
			this.btn2.UseVisualStyleBackColor = false;
			this.btn2.Click += new System.EventHandler(this.btnNumber_Click);
			// 
			// btn1
			// 
			this.btn1.BackColor = System.Drawing.SystemColors.Control;
			this.btn1.Font = new System.Drawing.Font("Courier New", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.btn1.Location = new System.Drawing.Point(470, 108);
			this.btn1.Name = "btn1";
			this.btn1.Size = new System.Drawing.Size(40, 24);
			this.btn1.TabIndex = 16;
			this.btn1.Text = "1";
			this.btn1.UseVisualStyleBackColor = false;
			this.btn1.Click += new System.EventHandler(this.btnNumber_Click);
			// 
			// btnDecimal
			// 
			this.btnDecimal.BackColor = System.Drawing.SystemColors.Control;
			this.btnDecimal.Font = new System.Drawing.Font("Courier New", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.btnDecimal.Location = new System.Drawing.Point(554, 134);
			this.btnDecimal.Name = "btnDecimal";
			this.btnDecimal.Size = new System.Drawing.Size(40, 24);
			this.btnDecimal.TabIndex = 21;
			this.btnDecimal.Text = ".";
			this.btnDecimal.UseVisualStyleBackColor = false;
			this.btnDecimal.Click += new System.EventHandler(this.btnNumber_Click);
			// 
			// btn000
			// 
			this.btn000.BackColor = System.Drawing.SystemColors.Control;
			this.btn000.Font = new System.Drawing.Font("Courier New", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.btn000.Location = new System.Drawing.Point(512, 134);
			this.btn000.Name = "btn000";
			this.btn000.Size = new System.Drawing.Size(40, 24);
			this.btn000.TabIndex = 20;
			this.btn000.Text = "000";
			this.btn000.UseVisualStyleBackColor = false;
			this.btn000.Click += new System.EventHandler(this.btnNumber_Click);
			// 
			// btn0
			// 
			this.btn0.BackColor = System.Drawing.SystemColors.Control;
			this.btn0.Font = new System.Drawing.Font("Courier New", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.btn0.Location = new System.Drawing.Point(470, 134);
			this.btn0.Name = "btn0";
			this.btn0.Size = new System.Drawing.Size(40, 24);
			this.btn0.TabIndex = 19;
			this.btn0.Text = "0";
			this.btn0.UseVisualStyleBackColor = false;
			this.btn0.Click += new System.EventHandler(this.btnNumber_Click);
			// 
			// btnDivide
			// 
			this.btnDivide.BackColor = System.Drawing.SystemColors.Control;
			this.btnDivide.Font = new System.Drawing.Font("Courier New", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.btnDivide.Location = new System.Drawing.Point(596, 134);
			this.btnDivide.Name = "btnDivide";
			this.btnDivide.Size = new System.Drawing.Size(40, 24);
			this.btnDivide.TabIndex = 25;
			this.btnDivide.Text = "/";
			this.btnDivide.UseVisualStyleBackColor = false;
			this.btnDivide.Click += new System.EventHandler(this.btnOp_Click);
			// 
			// btnTimes
			// 
			this.btnTimes.BackColor = System.Drawing.SystemColors.Control;
			this.btnTimes.Font = new System.Drawing.Font("Courier New", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.btnTimes.Location = new System.Drawing.Point(596, 108);
			this.btnTimes.Name = "btnTimes";
			this.btnTimes.Size = new System.Drawing.Size(40, 24);
			this.btnTimes.TabIndex = 24;
			this.btnTimes.Text = "*";
			this.btnTimes.UseVisualStyleBackColor = false;
			this.btnTimes.Click += new System.EventHandler(this.btnOp_Click);
			// 
			// btnMinus
			// 
			this.btnMinus.BackColor = System.Drawing.SystemColors.Control;
			this.btnMinus.Font = new System.Drawing.Font("Courier New", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.btnMinus.Location = new System.Drawing.Point(596, 82);
			this.btnMinus.Name = "btnMinus";
			this.btnMinus.Size = new System.Drawing.Size(40, 24);
			this.btnMinus.TabIndex = 23;
			this.btnMinus.Text = "-";
			this.btnMinus.UseVisualStyleBackColor = false;
			this.btnMinus.Click += new System.EventHandler(this.btnOp_Click);
			// 
			// btnPlus
			// 
			this.btnPlus.BackColor = System.Drawing.SystemColors.Control;
			this.btnPlus.Font = new System.Drawing.Font("Courier New", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.btnPlus.Location = new System.Drawing.Point(596, 56);
			this.btnPlus.Name = "btnPlus";
			this.btnPlus.Size = new System.Drawing.Size(40, 24);
			this.btnPlus.TabIndex = 22;
			this.btnPlus.Text = "+";
			this.btnPlus.UseVisualStyleBackColor = false;
			this.btnPlus.Click += new System.EventHandler(this.btnOp_Click);
			// 
			// btnXOr
			// 
			this.btnXOr.BackColor = System.Drawing.SystemColors.Control;
			this.btnXOr.Font = new System.Drawing.Font("Courier New", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.btnXOr.Location = new System.Drawing.Point(596, 212);
			this.btnXOr.Name = "btnXOr";
			this.btnXOr.Size = new System.Drawing.Size(40, 24);
			this.btnXOr.TabIndex = 36;
			this.btnXOr.Text = "XOr";
			this.btnXOr.UseVisualStyleBackColor = false;
			this.btnXOr.Click += new System.EventHandler(this.btnOp_Click);
			// 
			// btnNot
			// 
			this.btnNot.BackColor = System.Drawing.SystemColors.Control;
			this.btnNot.Font = new System.Drawing.Font("Courier New", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.btnNot.Location = new System.Drawing.Point(554, 212);
			this.btnNot.Name = "btnNot";
			this.btnNot.Size = new System.Drawing.Size(40, 24);
			this.btnNot.TabIndex = 31;
			this.btnNot.Text = "Not";
			this.btnNot.UseVisualStyleBackColor = false;
			this.btnNot.Click += new System.EventHandler(this.btnOp_Click);
			// 
			// btnOr
			// 
			this.btnOr.BackColor = System.Drawing.SystemColors.Control;
			this.btnOr.Font = new System.Drawing.Font("Courier New", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.btnOr.Location = new System.Drawing.Point(512, 212);
			this.btnOr.Name = "btnOr";
			this.btnOr.Size = new System.Drawing.Size(40, 24);
			this.btnOr.TabIndex = 35;
			this.btnOr.Text = "Or";
			this.btnOr.UseVisualStyleBackColor = false;
			this.btnOr.Click += new System.EventHandler(this.btnOp_Click);
			// 
			// btnAnd
			// 
			this.btnAnd.BackColor = System.Drawing.SystemColors.Control;
			this.btnAnd.Font = new System.Drawing.Font("Courier New", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.btnAnd.Location = new System.Drawing.Point(470, 212);
			this.btnAnd.Name = "btnAnd";
			this.btnAnd.Size = new System.Drawing.Size(40, 24);
			this.btnAnd.TabIndex = 30;
			this.btnAnd.Text = "And";
			this.btnAnd.UseVisualStyleBackColor = false;
			this.btnAnd.Click += new System.EventHandler(this.btnOp_Click);
			// 
			// btnNE
			// 
			this.btnNE.BackColor = System.Drawing.SystemColors.Control;
			this.btnNE.Font = new System.Drawing.Font("Courier New", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.btnNE.Location = new System.Drawing.Point(470, 186);
			this.btnNE.Name = "btnNE";
			this.btnNE.Size = new System.Drawing.Size(40, 24);
			this.btnNE.TabIndex = 32;
			this.btnNE.Text = "<>";
			this.btnNE.UseVisualStyleBackColor = false;
			this.btnNE.Click += new System.EventHandler(this.btnOp_Click);
			// 
			// btnE
			// 
			this.btnE.BackColor = System.Drawing.SystemColors.Control;
			this.btnE.Font = new System.Drawing.Font("Courier New", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.btnE.Location = new System.Drawing.Point(470, 160);
			this.btnE.Name = "btnE";
			this.btnE.Size = new System.Drawing.Size(40, 24);
			this.btnE.TabIndex = 27;
			this.btnE.Text = "=";
			this.btnE.UseVisualStyleBackColor = false;
			this.btnE.Click += new System.EventHandler(this.btnOp_Click);
			// 
			// btnL
			// 
			this.btnL.BackColor = System.Drawing.SystemColors.Control;
			this.btnL.Font = new System.Drawing.Font("Courier New", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.btnL.Location = new System.Drawing.Point(554, 160);
			this.btnL.Name = "btnL";
			this.btnL.Size = new System.Drawing.Size(40, 24);
			this.btnL.TabIndex = 29;
			this.btnL.Text = "<";
			this.btnL.UseVisualStyleBackColor = false;
			this.btnL.Click += new System.EventHandler(this.btnOp_Click);
			// 
			// btnLE
			// 
			this.btnLE.BackColor = System.Drawing.SystemColors.Control;
			this.btnLE.Font = new System.Drawing.Font("Courier New", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.btnLE.Location = new System.Drawing.Point(554, 186);
			this.btnLE.Name = "btnLE";
			this.btnLE.Size = new System.Drawing.Size(40, 24);
			this.btnLE.TabIndex = 34;
			this.btnLE.Text = "<=";
			this.btnLE.UseVisualStyleBackColor = false;
			this.btnLE.Click += new System.EventHandler(this.btnOp_Click);
			// 
			// btnG
			// 
			this.btnG.BackColor = System.Drawing.SystemColors.Control;
			this.btnG.Font = new System.Drawing.Font("Courier New", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.btnG.Location = new System.Drawing.Point(512, 160);
			this.btnG.Name = "btnG";
			this.btnG.Size = new System.Drawing.Size(40, 24);
			this.btnG.TabIndex = 28;
			this.btnG.Text = ">";
			this.btnG.UseVisualStyleBackColor = false;
			this.btnG.Click += new System.EventHandler(this.btnOp_Click);
			// 
			// btnGE
			// 
			this.btnGE.BackColor = System.Drawing.SystemColors.Control;
			this.btnGE.Font = new System.Drawing.Font("Courier New", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.btnGE.Location = new System.Drawing.Point(512, 186);
			this.btnGE.Name = "btnGE";
			this.btnGE.Size = new System.Drawing.Size(40, 24);
			this.btnGE.TabIndex = 33;
			this.btnGE.Text = ">=";
			this.btnGE.UseVisualStyleBackColor = false;
			this.btnGE.Click += new System.EventHandler(this.btnOp_Click);
			// 
			// lblFunctionDescription
			// 
			this.lblFunctionDescription.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lblFunctionDescription.Location = new System.Drawing.Point(242, 62);
			this.lblFunctionDescription.Name = "lblFunctionDescription";
			this.lblFunctionDescription.Size = new System.Drawing.Size(210, 60);
			this.lblFunctionDescription.TabIndex = 1011;
			this.lblFunctionDescription.Text = "Function description.";
			// 
			// lnkFunctionHelp
			// 
			this.lnkFunctionHelp.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lnkFunctionHelp.Location = new System.Drawing.Point(281, 128);
			this.lnkFunctionHelp.Name = "lnkFunctionHelp";
			this.lnkFunctionHelp.Size = new System.Drawing.Size(174, 16);
			this.lnkFunctionHelp.TabIndex = 5;
			this.lnkFunctionHelp.TabStop = true;
			this.lnkFunctionHelp.Text = "More help on this function";
			this.lnkFunctionHelp.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			this.lnkFunctionHelp.LinkClicked += new System.Windows.Forms.LinkLabelLinkClickedEventHandler(this.lnkFunctionHelp_LinkClicked);
			// 
			// ErrorImages
			// 
			this.ErrorImages.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("ErrorImages.ImageStream")));
			this.ErrorImages.TransparentColor = System.Drawing.Color.Transparent;
			this.ErrorImages.Images.SetKeyName(0, "");
			this.ErrorImages.Images.SetKeyName(1, "");
			this.ErrorImages.Images.SetKeyName(2, "");
			// 
			// lblStep3
			// 
			this.lblStep3.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lblStep3.Location = new System.Drawing.Point(12, 416);
			this.lblStep3.Name = "lblStep3";
			this.lblStep3.Size = new System.Drawing.Size(306, 16);
			this.lblStep3.TabIndex = 1015;
			this.lblStep3.Text = "3. Check the formula for errors and preview the results.";
			// 
			// btnCheck
			// 
			this.btnCheck.BackColor = System.Drawing.SystemColors.Control;
			this.btnCheck.Image = ((System.Drawing.Image)(resources.GetObject("btnCheck.Image")));
			this.btnCheck.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
			this.btnCheck.Location = new System.Drawing.Point(408, 416);
			this.btnCheck.Name = "btnCheck";
			this.btnCheck.Size = new System.Drawing.Size(112, 26);
			this.btnCheck.TabIndex = 80;
			this.btnCheck.Text = "Check Formula";
			this.btnCheck.TextAlign = System.Drawing.ContentAlignment.MiddleRight;
			this.btnCheck.UseVisualStyleBackColor = false;
			this.btnCheck.Click += new System.EventHandler(this.btnCheck_Click);
			// 
			// btnPreview
			// 
			this.btnPreview.BackColor = System.Drawing.SystemColors.Control;
			this.btnPreview.Image = ((System.Drawing.Image)(resources.GetObject("btnPreview.Image")));
			this.btnPreview.ImageAlign = System.Drawing.ContentAlignment.MiddleLeft;
			this.btnPreview.Location = new System.Drawing.Point(524, 416);
			this.btnPreview.Name = "btnPreview";
			this.btnPreview.Size = new System.Drawing.Size(112, 26);
			this.btnPreview.TabIndex = 81;
			this.btnPreview.Text = "Preview";
			this.btnPreview.UseVisualStyleBackColor = false;
			this.btnPreview.Click += new System.EventHandler(this.btnPreview_Click);
			// 
			// btnCut
			// 
			this.btnCut.BackColor = System.Drawing.SystemColors.Control;
			this.btnCut.Image = ((System.Drawing.Image)(resources.GetObject("btnCut.Image")));
			this.btnCut.Location = new System.Drawing.Point(298, 208);
			this.btnCut.Name = "btnCut";
			this.btnCut.Size = new System.Drawing.Size(28, 28);
			this.btnCut.TabIndex = 57;
			this.Tips.SetToolTip(this.btnCut, "Cut");
			this.btnCut.UseVisualStyleBackColor = false;
			this.btnCut.Click += new System.EventHandler(this.btnCut_Click);
			// 
			// btnCopy
			// 
			this.btnCopy.BackColor = System.Drawing.SystemColors.Control;
			this.btnCopy.Image = ((System.Drawing.Image)(resources.GetObject("btnCopy.Image")));
			this.btnCopy.Location = new System.Drawing.Point(330, 208);
			this.btnCopy.Name = "btnCopy";
			this.btnCopy.Size = new System.Drawing.Size(28, 28);
			this.btnCopy.TabIndex = 58;
			this.Tips.SetToolTip(this.btnCopy, "Copy");
			this.btnCopy.UseVisualStyleBackColor = false;
			this.btnCopy.Click += new System.EventHandler(this.btnCopy_Click);
			// 
			// btnPaste
			// 
			this.btnPaste.BackColor = System.Drawing.SystemColors.Control;
			this.btnPaste.Image = ((System.Drawing.Image)(resources.GetObject("btnPaste.Image")));
			this.btnPaste.Location = new System.Drawing.Point(362, 208);
			this.btnPaste.Name = "btnPaste";
			this.btnPaste.Size = new System.Drawing.Size(28, 28);
			this.btnPaste.TabIndex = 59;
			this.Tips.SetToolTip(this.btnPaste, "Paste");
			this.btnPaste.UseVisualStyleBackColor = false;
			this.btnPaste.Click += new System.EventHandler(this.btnPaste_Click);
			// 
			// btnLookup
			// 
			this.btnLookup.BackColor = System.Drawing.SystemColors.Control;
			this.btnLookup.Image = ((System.Drawing.Image)(resources.GetObject("btnLookup.Image")));
			this.btnLookup.Location = new System.Drawing.Point(10, 208);
			this.btnLookup.Name = "btnLookup";
			this.btnLookup.Size = new System.Drawing.Size(28, 28);
			this.btnLookup.TabIndex = 50;
			this.Tips.SetToolTip(this.btnLookup, "Insert Analysis Component");
			this.btnLookup.UseVisualStyleBackColor = false;
			this.btnLookup.Click += new System.EventHandler(this.btnLookup_Click);
			// 
			// btnParen
			// 
			this.btnParen.BackColor = System.Drawing.SystemColors.Control;
			this.btnParen.Image = ((System.Drawing.Image)(resources.GetObject("btnParen.Image")));
			this.btnParen.Location = new System.Drawing.Point(42, 208);
			this.btnParen.Name = "btnParen";
			this.btnParen.Size = new System.Drawing.Size(28, 28);
			this.btnParen.TabIndex = 51;
			this.Tips.SetToolTip(this.btnParen, "Insert Parentheses");
			this.btnParen.UseVisualStyleBackColor = false;
			this.btnParen.Click += new System.EventHandler(this.btnParen_Click);
			// 
			// btnUndo
			// 
			this.btnUndo.BackColor = System.Drawing.SystemColors.Control;
			this.btnUndo.Enabled = false;
			this.btnUndo.Image = ((System.Drawing.Image)(resources.GetObject("btnUndo.Image")));
			this.btnUndo.Location = new System.Drawing.Point(138, 208);
			this.btnUndo.Name = "btnUndo";
			this.btnUndo.Size = new System.Drawing.Size(28, 28);
			this.btnUndo.TabIndex = 53;
			this.Tips.SetToolTip(this.btnUndo, "Undo");
			this.btnUndo.UseVisualStyleBackColor = false;
			this.btnUndo.Click += new System.EventHandler(this.btnUndo_Click);
			// 
			// btnFind
			// 
			this.btnFind.BackColor = System.Drawing.SystemColors.Control;
			this.btnFind.Image = ((System.Drawing.Image)(resources.GetObject("btnFind.Image")));
			this.btnFind.Location = new System.Drawing.Point(394, 208);
			this.btnFind.Name = "btnFind";
			this.btnFind.Size = new System.Drawing.Size(28, 28);
			this.btnFind.TabIndex = 60;
			this.Tips.SetToolTip(this.btnFind, "Find / Replace");
			this.btnFind.UseVisualStyleBackColor = false;
			this.btnFind.Click += new System.EventHandler(this.btnFind_Click);
			// 
			// btnRedo
			// 
			this.btnRedo.BackColor = System.Drawing.SystemColors.Control;
			this.btnRedo.Enabled = false;
			this.btnRedo.Image = ((System.Drawing.Image)(resources.GetObject("btnRedo.Image")));
			this.btnRedo.Location = new System.Drawing.Point(170, 208);
			this.btnRedo.Name = "btnRedo";
			this.btnRedo.Size = new System.Drawing.Size(28, 28);
			this.btnRedo.TabIndex = 54;
			this.Tips.SetToolTip(this.btnRedo, "Redo");
			this.btnRedo.UseVisualStyleBackColor = false;
			this.btnRedo.Click += new System.EventHandler(this.btnRedo_Click);
			// 
			// btnSearch
			// 
			this.btnSearch.BackColor = System.Drawing.SystemColors.Control;
			this.btnSearch.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.btnSearch.Image = ((System.Drawing.Image)(resources.GetObject("btnSearch.Image")));
			this.btnSearch.Location = new System.Drawing.Point(210, 26);
			this.btnSearch.Name = "btnSearch";
			this.btnSearch.Size = new System.Drawing.Size(28, 28);
			this.btnSearch.TabIndex = 1;
			this.btnSearch.UseVisualStyleBackColor = false;
			this.btnSearch.Click += new System.EventHandler(this.btnSearch_Click);
			// 
			// IntelliPromptImages
			// 
			this.IntelliPromptImages.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("IntelliPromptImages.ImageStream")));
			this.IntelliPromptImages.TransparentColor = System.Drawing.Color.Transparent;
			this.IntelliPromptImages.Images.SetKeyName(0, "");
			this.IntelliPromptImages.Images.SetKeyName(1, "");
			this.IntelliPromptImages.Images.SetKeyName(2, "");
			this.IntelliPromptImages.Images.SetKeyName(3, "");
			this.IntelliPromptImages.Images.SetKeyName(4, "");
			this.IntelliPromptImages.Images.SetKeyName(5, "");
			this.IntelliPromptImages.Images.SetKeyName(6, "");
			// 
			// btnPow
			// 
			this.btnPow.BackColor = System.Drawing.SystemColors.Control;
			this.btnPow.Font = new System.Drawing.Font("Courier New", 9.75F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.btnPow.Location = new System.Drawing.Point(596, 160);
			this.btnPow.Name = "btnPow";
			this.btnPow.Size = new System.Drawing.Size(40, 24);
			this.btnPow.TabIndex = 26;
			this.btnPow.Text = "^";
			this.btnPow.UseVisualStyleBackColor = false;
			this.btnPow.Click += new System.EventHandler(this.btnNumber_Click);
			// 
			// pctLogo
			// 
			this.pctLogo.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.pctLogo.Image = ((System.Drawing.Image)(resources.GetObject("pctLogo.Image")));
			this.pctLogo.Location = new System.Drawing.Point(601, 0);
			this.pctLogo.Name = "pctLogo";
			this.pctLogo.Size = new System.Drawing.Size(45, 45);
			this.pctLogo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
			this.pctLogo.TabIndex = 1026;
			this.pctLogo.TabStop = false;
			// 
			// lblScreenTitle
			// 
			this.lblScreenTitle.Font = new System.Drawing.Font("Microsoft Sans Serif", 12F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.lblScreenTitle.ForeColor = System.Drawing.Color.Gray;
			this.lblScreenTitle.Location = new System.Drawing.Point(38, 8);
			this.lblScreenTitle.Name = "lblScreenTitle";
			this.lblScreenTitle.Size = new System.Drawing.Size(534, 22);
			this.lblScreenTitle.TabIndex = 1027;
			this.lblScreenTitle.Text = "Formula for [Element Name]";
			// 
			// pctElementType
			// 
			this.pctElementType.Image = ((System.Drawing.Image)(resources.GetObject("pctElementType.Image")));
			this.pctElementType.Location = new System.Drawing.Point(4, 0);
			this.pctElementType.Name = "pctElementType";
			this.pctElementType.Size = new System.Drawing.Size(32, 32);
			this.pctElementType.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
			this.pctElementType.TabIndex = 1028;
			this.pctElementType.TabStop = false;
			// 
			// GroupBox1
			// 
			this.GroupBox1.Controls.Add(this.btnInsert);
			this.GroupBox1.Controls.Add(this.btnSearch);
			this.GroupBox1.Controls.Add(this.txtSearch);
			this.GroupBox1.Controls.Add(this.lblSelectCategory);
			this.GroupBox1.Controls.Add(this.cboCategory);
			this.GroupBox1.Controls.Add(this.lstFunctions);
			this.GroupBox1.Controls.Add(this.lblFunctionDescription);
			this.GroupBox1.Controls.Add(this.lnkFunctionHelp);
			this.GroupBox1.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.GroupBox1.Location = new System.Drawing.Point(6, 36);
			this.GroupBox1.Name = "GroupBox1";
			this.GroupBox1.Size = new System.Drawing.Size(458, 148);
			this.GroupBox1.TabIndex = 0;
			this.GroupBox1.TabStop = false;
			this.GroupBox1.Text = "1. Choose a function by entering search words or selecting a function group.";
			// 
			// btnInsert
			// 
			this.btnInsert.BackColor = System.Drawing.SystemColors.Control;
			this.btnInsert.Enabled = false;
			this.btnInsert.Image = ((System.Drawing.Image)(resources.GetObject("btnInsert.Image")));
			this.btnInsert.Location = new System.Drawing.Point(246, 119);
			this.btnInsert.Name = "btnInsert";
			this.btnInsert.Size = new System.Drawing.Size(28, 23);
			this.btnInsert.TabIndex = 4;
			this.Tips.SetToolTip(this.btnInsert, "Insert Function");
			this.btnInsert.UseVisualStyleBackColor = false;
			this.btnInsert.Click += new System.EventHandler(this.btnInsert_Click);
			// 
			// btnConversionFactor
			// 
			this.btnConversionFactor.BackColor = System.Drawing.SystemColors.Control;
			this.btnConversionFactor.Image = ((System.Drawing.Image)(resources.GetObject("btnConversionFactor.Image")));
			this.btnConversionFactor.Location = new System.Drawing.Point(74, 208);
			this.btnConversionFactor.Name = "btnConversionFactor";
			this.btnConversionFactor.Size = new System.Drawing.Size(28, 28);
			this.btnConversionFactor.TabIndex = 52;
			this.Tips.SetToolTip(this.btnConversionFactor, "Insert Conversion");
			this.btnConversionFactor.UseVisualStyleBackColor = false;
			this.btnConversionFactor.Click += new System.EventHandler(this.btnConversionFactor_Click);
			// 
			// btnImportFormula
			// 
			this.btnImportFormula.BackColor = System.Drawing.SystemColors.Control;
			this.btnImportFormula.Image = ((System.Drawing.Image)(resources.GetObject("btnImportFormula.Image")));
			this.btnImportFormula.Location = new System.Drawing.Point(266, 208);
			this.btnImportFormula.Name = "btnImportFormula";
			this.btnImportFormula.Size = new System.Drawing.Size(28, 28);
			this.btnImportFormula.TabIndex = 56;
			this.Tips.SetToolTip(this.btnImportFormula, "Copy Formula From Another");
			this.btnImportFormula.UseVisualStyleBackColor = false;
			this.btnImportFormula.Click += new System.EventHandler(this.btnImportFormula_Click);
			// 
			// btnRevert
			// 
			this.btnRevert.BackColor = System.Drawing.SystemColors.Control;
			this.btnRevert.Enabled = false;
			this.btnRevert.Image = ((System.Drawing.Image)(resources.GetObject("btnRevert.Image")));
			this.btnRevert.Location = new System.Drawing.Point(202, 208);
			this.btnRevert.Name = "btnRevert";
			this.btnRevert.Size = new System.Drawing.Size(28, 28);
			this.btnRevert.TabIndex = 55;
			this.Tips.SetToolTip(this.btnRevert, "Revert to Original Formula");
			this.btnRevert.UseVisualStyleBackColor = false;
			this.btnRevert.Click += new System.EventHandler(this.btnRevert_Click);
			// 
			// btnTextSize
			// 
			this.btnTextSize.BackColor = System.Drawing.SystemColors.Control;
			this.btnTextSize.Image = ((System.Drawing.Image)(resources.GetObject("btnTextSize.Image")));
			this.btnTextSize.Location = new System.Drawing.Point(426, 208);
			this.btnTextSize.Name = "btnTextSize";
			this.btnTextSize.Size = new System.Drawing.Size(28, 28);
			this.btnTextSize.TabIndex = 61;
			this.Tips.SetToolTip(this.btnTextSize, "Large Text");
			this.btnTextSize.UseVisualStyleBackColor = false;
			this.btnTextSize.Click += new System.EventHandler(this.btnTextSize_Click);
			// 
			// btnNewAssumption
			// 
			this.btnNewAssumption.BackColor = System.Drawing.SystemColors.Control;
			this.btnNewAssumption.Image = ((System.Drawing.Image)(resources.GetObject("btnNewAssumption.Image")));
			this.btnNewAssumption.Location = new System.Drawing.Point(106, 208);
			this.btnNewAssumption.Name = "btnNewAssumption";
			this.btnNewAssumption.Size = new System.Drawing.Size(28, 28);
			this.btnNewAssumption.TabIndex = 1030;
			this.Tips.SetToolTip(this.btnNewAssumption, "Create New Assumption");
			this.btnNewAssumption.UseVisualStyleBackColor = false;
			this.btnNewAssumption.Click += new System.EventHandler(this.btnNewAssumption_Click);
			// 
			// btnClear
			// 
			this.btnClear.BackColor = System.Drawing.SystemColors.Control;
			this.btnClear.Enabled = false;
			this.btnClear.Image = ((System.Drawing.Image)(resources.GetObject("btnClear.Image")));
			this.btnClear.Location = new System.Drawing.Point(234, 208);
			this.btnClear.Name = "btnClear";
			this.btnClear.Size = new System.Drawing.Size(28, 28);
			this.btnClear.TabIndex = 1033;
			this.Tips.SetToolTip(this.btnClear, "Clear Formula");
			this.btnClear.UseVisualStyleBackColor = false;
			this.btnClear.Click += new System.EventHandler(this.btnClear_Click);
			// 
			// LinkMenu
			// 
			this.LinkMenu.MenuItems.AddRange(new System.Windows.Forms.MenuItem[] {
				this.mnuSelectLayer,
				this.mnuHostShape,
				this.mnuSelectNew,
				this.mnuEdit,
				this.mnuSelectAttribute,
				this.mnuRemove,
				this.mnuScript,
				this.mnuWhereInvalid});
			// 
			// mnuSelectLayer
			// 
			this.mnuSelectLayer.Index = 0;
			this.mnuSelectLayer.Text = "Select Layer";
			this.mnuSelectLayer.Click += new System.EventHandler(this.mnuSelectLayer_Click);
			// 
			// mnuHostShape
			// 
			this.mnuHostShape.Index = 1;
			this.mnuHostShape.Text = "Current Host Shape";
			this.mnuHostShape.Click += new System.EventHandler(this.mnuHostShape_Click);
			// 
			// mnuSelectNew
			// 
			this.mnuSelectNew.Index = 2;
			this.mnuSelectNew.Text = "Select New Component";
			this.mnuSelectNew.Click += new System.EventHandler(this.mnuSelectNew_Click);
			// 
			// mnuEdit
			// 
			this.mnuEdit.Index = 3;
			this.mnuEdit.Text = "Edit Where Clause...";
			this.mnuEdit.Click += new System.EventHandler(this.mnuEdit_Click);
			// 
			// mnuSelectAttribute
			// 
			this.mnuSelectAttribute.Index = 4;
			this.mnuSelectAttribute.Text = "Select Attribute";
			this.mnuSelectAttribute.Click += new System.EventHandler(this.mnuAttribute_Click);
			// 
			// mnuRemove
			// 
			this.mnuRemove.Index = 5;
			this.mnuRemove.Text = "Remove Where Clause";
			this.mnuRemove.Click += new System.EventHandler(this.mnuRemove_Click);
			// 
			// mnuScript
			// 
			this.mnuScript.Index = 6;
			this.mnuScript.Text = "Select Script...";
			this.mnuScript.Click += new System.EventHandler(this.mnuSelectScript_Click);
			// 
			// mnuWhereInvalid
			// 
			this.mnuWhereInvalid.Index = 7;
			this.mnuWhereInvalid.Text = "Where Clause in Invalid Location";
			// 
			// lblUnits
			// 
			this.lblUnits.Location = new System.Drawing.Point(410, 450);
			this.lblUnits.Name = "lblUnits";
			this.lblUnits.Size = new System.Drawing.Size(88, 16);
			this.lblUnits.TabIndex = 1031;
			this.lblUnits.Text = "Formula Units:";
			// 
			// txtUnits
			// 
			this.txtUnits.Location = new System.Drawing.Point(500, 446);
			this.txtUnits.Name = "txtUnits";
			this.txtUnits.ReadOnly = true;
			this.txtUnits.Size = new System.Drawing.Size(136, 20);
			this.txtUnits.TabIndex = 1032;
			// 
			// btnHelp
			// 
			this.btnHelp.BackColor = System.Drawing.SystemColors.Control;
			this.btnHelp.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(0)));
			this.btnHelp.Image = ((System.Drawing.Image)(resources.GetObject("btnHelp.Image")));
			this.btnHelp.Location = new System.Drawing.Point(446, 474);
			this.btnHelp.Name = "btnHelp";
			this.btnHelp.Size = new System.Drawing.Size(24, 24);
			this.btnHelp.TabIndex = 1034;
			this.btnHelp.UseVisualStyleBackColor = false;
			this.btnHelp.Click += new System.EventHandler(this.btnHelp_Click);
			// 
			// lstErrors
			// 
			this.lstErrors.Columns.AddRange(new System.Windows.Forms.ColumnHeader[] {
				this.colError});
			this.lstErrors.FullRowSelect = true;
			this.lstErrors.GridLines = true;
			this.lstErrors.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None;
			this.lstErrors.Location = new System.Drawing.Point(10, 432);
			this.lstErrors.MultiSelect = false;
			this.lstErrors.Name = "lstErrors";
			this.lstErrors.ShowItemToolTips = true;
			this.lstErrors.Size = new System.Drawing.Size(392, 66);
			this.lstErrors.SmallImageList = this.ErrorImages;
			this.lstErrors.TabIndex = 82;
			this.lstErrors.UseCompatibleStateImageBehavior = false;
			this.lstErrors.UseItemTagForIconTooltip = false;
			this.lstErrors.View = System.Windows.Forms.View.Details;
			this.lstErrors.SelectedIndexChanged += new System.EventHandler(this.lstErrors_SelectedIndexChanged);
			this.lstErrors.Click += new System.EventHandler(this.lstErrors_Click);
			// 
			// colError
			// 
			this.colError.Text = "Error";
			this.colError.Width = 370;
			// 
			// FormulaEditor
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(646, 504);
			this.Controls.Add(this.btnHelp);
			this.Controls.Add(this.btnClear);
			this.Controls.Add(this.txtUnits);
			this.Controls.Add(this.Editor);
			this.Controls.Add(this.lblUnits);
			this.Controls.Add(this.btnNewAssumption);
			this.Controls.Add(this.btnTextSize);
			this.Controls.Add(this.btnRevert);
			this.Controls.Add(this.btnImportFormula);
			this.Controls.Add(this.btnConversionFactor);
			this.Controls.Add(this.lblStep3);
			this.Controls.Add(this.lblStep2);
			this.Controls.Add(this.pctElementType);
			this.Controls.Add(this.lblScreenTitle);
			this.Controls.Add(this.pctLogo);
			this.Controls.Add(this.btnPow);
			this.Controls.Add(this.btnRedo);
			this.Controls.Add(this.btnFind);
			this.Controls.Add(this.btnUndo);
			this.Controls.Add(this.btnParen);
			this.Controls.Add(this.btnLookup);
			this.Controls.Add(this.btnPaste);
			this.Controls.Add(this.btnCopy);
			this.Controls.Add(this.btnCut);
			this.Controls.Add(this.btnPreview);
			this.Controls.Add(this.btnCheck);
			this.Controls.Add(this.btnNE);
			this.Controls.Add(this.btnE);
			this.Controls.Add(this.btnL);
			this.Controls.Add(this.btnLE);
			this.Controls.Add(this.btnG);
			this.Controls.Add(this.btnGE);
			this.Controls.Add(this.btnXOr);
			this.Controls.Add(this.btnNot);
			this.Controls.Add(this.btnOr);
			this.Controls.Add(this.btnAnd);
			this.Controls.Add(this.btnDivide);
			this.Controls.Add(this.btnTimes);
			this.Controls.Add(this.btnMinus);
			this.Controls.Add(this.btnPlus);
			this.Controls.Add(this.btnDecimal);
			this.Controls.Add(this.btn000);
			this.Controls.Add(this.btn0);
			this.Controls.Add(this.btn3);
			this.Controls.Add(this.btn2);
			this.Controls.Add(this.btn1);
			this.Controls.Add(this.btn6);
			this.Controls.Add(this.btn5);
			this.Controls.Add(this.btn4);
			this.Controls.Add(this.btn9);
			this.Controls.Add(this.btn8);
			this.Controls.Add(this.btn7);
			this.Controls.Add(this.btnCancel);
			this.Controls.Add(this.btnOK);
			this.Controls.Add(this.lstErrors);
			this.Controls.Add(this.GroupBox1);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
			this.Icon = ((System.Drawing.Icon)(resources.GetObject("$this.Icon")));
			this.KeyPreview = true;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "FormulaEditor";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Text = "Formula Editor";
			((System.ComponentModel.ISupportInitialize)(this.pctLogo)).EndInit();
			((System.ComponentModel.ISupportInitialize)(this.pctElementType)).EndInit();
			this.GroupBox1.ResumeLayout(false);
			this.GroupBox1.PerformLayout();
			this.ResumeLayout(false);
			this.PerformLayout();
		}
		#endregion

		/// <summary>
		/// Sets up the parser, images, fonts and localized text.
		/// </summary>
		private void Initialize()
		{
			// One parser serves the whole dialog. Its Tokens, Formula and FormattedFormula always
			// reflect the most recent Parse call, whichever method made it.
			_Parser = _Analysis.FormulaEngine.CreateFormulaParser();
			_Errors = _Analysis.FormulaEngine.CreateErrorCollector();
			this.Icon = CVResourceLoader.LoadIcon("CV.ico");
			this.BackColor = CVResourceLoader.GetColor("formbg");
			_PromptTimer.Interval = 100;

			// The two fonts keep the editor's font family and change only the size.
			// btnTextSize_Click switches between them.
			_SmallFont = new Font(Editor.Font.FontFamily.Name, 9f, FontStyle.Regular);
			_LargeFont = new Font(Editor.Font.FontFamily.Name, 12f, FontStyle.Regular);

			btnCheck.Image = CVResourceLoader.LoadBitmap("Apply-16.gif");
			btnPreview.Image = CVResourceLoader.LoadBitmap("Attributes-16.gif");
			btnCut.Image = CVResourceLoader.LoadBitmap("Cut-16.gif");
			btnCopy.Image = CVResourceLoader.LoadBitmap("Copy-16.gif");
			btnPaste.Image = CVResourceLoader.LoadBitmap("Paste-16.gif");
			btnLookup.Image = CVResourceLoader.LoadBitmap("Lookup-16.gif");
			btnParen.Image = CVResourceLoader.LoadBitmap("Paren-16.gif");
			btnUndo.Image = CVResourceLoader.LoadBitmap("Undo-16.gif");
			btnRedo.Image = CVResourceLoader.LoadBitmap("Redo-16.gif");
			btnFind.Image = CVResourceLoader.LoadBitmap("Find-16.gif");
			btnTextSize.Image = CVResourceLoader.LoadBitmap("SmToLg-1-16.gif");
			btnNewAssumption.Image = CVResourceLoader.LoadBitmap("Assumptions-16.gif");
			btnRevert.Image = CVResourceLoader.LoadBitmap("Revert-1-16.gif");
			btnClear.Image = CVResourceLoader.LoadBitmap("Delete-16.gif");

			btnSearch.Text = CVResourceLoader.LoadString("btn_listfunctions");
			btnCheck.Text = CVResourceLoader.LoadString("btn_checkformula");
			btnPreview.Text = CVResourceLoader.LoadString("btn_preview");
			lblStep2.Text = CVResourceLoader.LoadString("str_formulastep2");
			lblStep3.Text = CVResourceLoader.LoadString("str_formulastep3");
			lblSelectCategory.Text = CVResourceLoader.LoadString("str_orselectcategory");

			// The order of these images fixes the icon indexes used by the prompts: 0 assumption,
			// 1 calculated attribute, 2 conversion, 3 indicator, 4 layer, 5 raw attribute, 6
			// dynamic layer.
			IntelliPromptImages.Images.Clear();
			IntelliPromptImages.Images.Add(CVResourceLoader.LoadBitmap("Assumptions-16.gif"));
			IntelliPromptImages.Images.Add(CVResourceLoader.LoadBitmap("DynamicAttributes-16.gif"));
			IntelliPromptImages.Images.Add(CVResourceLoader.LoadBitmap("conversion.gif"));
			IntelliPromptImages.Images.Add(CVResourceLoader.LoadBitmap("Indicators-16.gif"));
			IntelliPromptImages.Images.Add(CVResourceLoader.LoadBitmap("Data-16.gif"));
			IntelliPromptImages.Images.Add(CVResourceLoader.LoadBitmap("Attributes-16.gif"));
			IntelliPromptImages.Images.Add(CVResourceLoader.LoadBitmap("DynamicLayer-16.gif"));

			// Adds space to the characters the member list accepts while it is open, so names that
			// contain spaces can be typed into it.
			Editor.IntelliPrompt.MemberList.AllowedCharacters.Add(' ');
		}

		/// <summary>
		/// Shows the editor, reporting any error that escapes the dialog.
		/// </summary>
		public new DialogResult ShowDialog(IWin32Window owner)
		{
			try
			{
				// Any exception that escapes the modal loop is shown as a critical error, and the
				// caller receives Cancel instead of an exception.
				return base.ShowDialog(owner);
			}
			catch (Exception e)
			{
				CVError.ShowError(owner, new GuiException("Error editing formula", e, ecv_ErrorLevel.Critical));
				return DialogResult.Cancel;
			}
		}

		#region Properties
		public RenmeLix.Analysis.ICVElement HostElement 
		{
			get { return _HostElement;}
			set 
			{
				// Assigning the host fills in type, name, decimals and data type. HostElementName
				// runs before `_sHostLayer` is assigned, so the title it builds uses the layer
				// value held before this call.
				_HostElement = value;
				if (value != null)
				{
					HostElementType = value.ComponentType;
					HostElementName = value.Name;
					if (value.ComponentType == ecv_ComponentType.Attribute)
					{
						ICVAttribute attr = (ICVAttribute) value;
						HostElementDecimals = attr.Decimals;

						_sHostLayer = attr.Layer.Name;
						// Numeric field types give a Number host, or Boolean when the attribute is
						// flagged boolean. String, date and every other field type give a String
						// host. The host type then decides which return types Verify accepts.
						if (attr.FieldProps.DataType == RenmeLix.Analysis.ecv_FieldType.Double | 
							attr.FieldProps.DataType == RenmeLix.Analysis.ecv_FieldType.Integer |
							attr.FieldProps.DataType == RenmeLix.Analysis.ecv_FieldType.OID |
							attr.FieldProps.DataType == RenmeLix.Analysis.ecv_FieldType.Single |
							attr.FieldProps.DataType == RenmeLix.Analysis.ecv_FieldType.SmallInteger)
						{
							if (attr.IsBoolean)
								HostDataType = ecv_DataType.Boolean;
							else
								HostDataType = ecv_DataType.Number;
						}
						else if (attr.FieldProps.DataType == RenmeLix.Analysis.ecv_FieldType.String |
							attr.FieldProps.DataType == RenmeLix.Analysis.ecv_FieldType.Date)
						{
							HostDataType = ecv_DataType.String;
						}
						else
						{
							HostDataType = ecv_DataType.String;
						}
					}
					else if (value.ComponentType == ecv_ComponentType.Indicator)
					{
						ICVIndicator attr = (ICVIndicator)value;
						HostElementDecimals = attr.Decimals;
					}
				}
			}
		}

		public ecv_DataType HostDataType
		{
			get {return _HostDataType;}
			set {_HostDataType = value;}
		}

		public string HostElementName
		{
			get {return _HostElementName;}
			set 
			{
				_HostElementName = value;
				// With no host layer the title names only the element. Otherwise it names the
				// element and its layer.
				if (_sHostLayer == "")
					lblScreenTitle.Text = CVResourceLoader.CreateString("str_formulafor", new string[] {_HostElementName});
				else
					lblScreenTitle.Text = CVResourceLoader.CreateString("str_formulaforattribute", new string[] {_HostElementName, _sHostLayer});

				this.Text = lblScreenTitle.Text;
			}
		}
		public ecv_ComponentType HostElementType
		{
			get {return _HostElementType;}
			set 
			{
				_HostElementType = value;
				if (_HostElementType == ecv_ComponentType.Attribute)
					pctElementType.Image = CVResourceLoader.LoadBitmap("DynamicAttributes-32.gif");
				else if (_HostElementType == ecv_ComponentType.Indicator)
					pctElementType.Image = CVResourceLoader.LoadBitmap("Indicators-32.gif");
			}
		}

		public string HostLayerName
		{
			get {return _sHostLayer;}
			set
			{
				// Null becomes empty. The attribute title format is used even when the layer name
				// ends up empty.
				if (value == null) value = "";
				_sHostLayer = value;
				lblScreenTitle.Text = CVResourceLoader.CreateString("str_formulaforattribute", new string[] {_HostElementName, _sHostLayer});
				this.Text = lblScreenTitle.Text;
			}
		}

		public ICVFormula Formula
		{
			get {return _Formula;}
			set 
			{
				// A null formula clears the units and the editor text. Otherwise units come from
				// FormulaHelper for the host layer. Loading the text fires Editor_TextChanged, and
				// OnLoad then disables Revert again.
				_Formula = value;
				if (_Formula == null)
				{
					txtUnits.Text = "";
				}
				else 
				{
					_sFormula = _Formula.FormattedString;
					txtUnits.Text = FormulaHelper.GetUnits(_Formula, _sHostLayer).ToString();
				}
				Editor.Document.Text = (_Formula == null) ? "" : _Formula.FormattedString;

				EnsureFinalLine();
			}
		}

		public string FormulaString
		{
			get {return _sFormula;}
			// Loads raw text and drops the parsed formula, so a later Revert clears the editor
			// instead of restoring this text.
			set {_sFormula = value; Editor.Document.Text = _sFormula; _Formula = null;}
		}

		public string Units
		{
			get {return _sUnits;}
			set 
			{
				// Preset units. Verify keeps them only while the units text box still matches
				// them, ignoring case.
				_sUnits = value;
				txtUnits.Text = _sUnits;
			}
		}

		public int HostElementDecimals
		{
			// Write-only. The value is read only when Preview passes it on.
			set {_iDecimals = value;}
		}

		#endregion Properties

		#region Validation
		/// <summary>
		/// Validate the formula in the editor window.  Display error indicators, along with error listing.
		/// </summary>
		/// <param name="bShowMsg">True if a message should be shown.</param>
		/// <returns>True if the formula is valid, false otherwise.</returns>
		private bool Verify(bool bShowMsg) {return Verify(bShowMsg, false);}
		private bool Verify() {return Verify(false, false);}
		/// <summary>
		/// Clears the old errors, parses the editor text, and writes the parser's formatted text
		/// back under the ignore flag so that no undo step is recorded. Parser errors are collected
		/// first. Only a formula that parsed cleanly goes on to semantic verification, the
		/// return-type check and the circular-reference check. Returns true only when no error was
		/// found.
		/// </summary>
		private bool Verify(bool bShowMsg, bool bRedisplay)
		{
			RenmeLix.Analysis.ecv_FormulaReturnType retType = RenmeLix.Analysis.ecv_FormulaReturnType.None;
			string sReturnUnits = null;
			bool ret = false;

			ClearErrors();

			try
			{
				ICVFormula theFormula=null;
				_Parser.Parse(Editor.Text);
				
				// replace the text with cleaned up formatting
				_bIgnoreTextChanged = true;
				Editor.Document.Text = _Parser.FormattedFormula;
				_bIgnoreTextChanged = false;

				if (! (_Parser.Success)) 
				{
					_Errors.Errors.AddRange(_Parser.Errors);
				}
			
				if (_Errors.Errors.Count == 0)
				{
					theFormula = _Parser.Formula;

					// `__layer` gives aggregate functions the host layer object during Verify. The
					// finally block sets it back to null so it cannot change the value of the
					// stored expression.
					try
					{
						// set the __layer variable for aggregate functions to use.
						if (_sHostLayer.Length > 0)
							theFormula.SetLocalVariable("__layer", this.Analysis.Layers[_sHostLayer]);

						theFormula.Verify(_Errors);
						
						// look at the available returntype
						try
						{
							retType = theFormula.ReturnType;
							// Applies to attribute hosts with a non-empty formula that does not
							// return a string. A Number host accepts Number or Boolean results, a
							// Boolean host only Boolean. For example, a Number host with a Boolean
							// result passes, and a Boolean host with a Number result gets a
							// return-type error. Failures while reading ReturnType are swallowed.
							if (_HostElementType == ecv_ComponentType.Attribute && 
								! theFormula.IsEmpty && 
								retType != ecv_FormulaReturnType.String)
							{
								if (_HostDataType == ecv_DataType.Number && ! (retType == ecv_FormulaReturnType.Number) && ! (retType == ecv_FormulaReturnType.Boolean) ||
									_HostDataType == ecv_DataType.Boolean && ! (retType == ecv_FormulaReturnType.Boolean))
									_Errors.AddError(new CVFormulaReturnTypeException(_HostDataType == ecv_DataType.Boolean ? ecv_FormulaReturnType.Boolean : ecv_FormulaReturnType.Number, retType));
							}
						}
						catch {}
					}
					catch (Exception ex)
					{
						throw ex;
					}
					finally
					{
						// remove it from the formula so it doesn't change the value of the expression
						theFormula.SetLocalVariable("__layer", null);
					}
				}

				if (_Errors.Errors.Count == 0)
				{
					// If the host element appears among the formula's precedents or dependents for
					// the host layer, the formula refers to itself. That adds one
					// circular-reference error and leaves the result false.
					ArrayList depends = new ArrayList();
					depends.AddRange(theFormula.GetPrecedents(_sHostLayer, false));
					depends.AddRange(theFormula.GetDependents(_sHostLayer, false));
					if (depends.Contains(_HostElement))
					{
						string sElementType = GUIHelper.GetElementTypeString(_HostElement);
						string sElementName = GUIHelper.GetFQElementName(_HostElement);
            
						_Errors.AddError(new Exception(CVResourceLoader.CreateString("msg_circularreference", new string[] {sElementType, sElementName})));
            
						if (bShowMsg)
							RenmeLix.BasicUI.MessageBox.Show(this, CVResourceLoader.CreateString("msg_errorsfound", new string[] {"1"}), 
								CVResourceLoader.LoadString("title_checkformula"), 
								MessageBoxButtons.OK, MessageBoxIcon.Information);
					}
					else
						ret = true;
					// The redisplay goes through Editor_TextChanged, which disables OK for
					// non-empty text. OK is set from the result afterwards, so the final button
					// state matches the verification.
					if (bRedisplay)
						Editor.Document.Text = theFormula.FormattedString;

					// With no preset units, or with the shown units still equal to the preset ones
					// ignoring case, the computed units replace the preset when they are
					// non-empty. For example, preset "acres", shown "Acres", computed "hectares"
					// gives "hectares". Otherwise the box shows the computed units and the preset
					// is left alone.
					if (_sUnits.Length == 0 || txtUnits.Text.ToLower() == _sUnits.ToLower())
					{
						sReturnUnits = FormulaHelper.GetUnits(theFormula, _sHostLayer).ToString();
						if (sReturnUnits.Length > 0)
							_sUnits = sReturnUnits;

						txtUnits.Text = _sUnits;
					}
					else
						txtUnits.Text = FormulaHelper.GetUnits(theFormula, _sHostLayer).ToString();

					btnOK.Enabled = ret;
				}
				else if (bShowMsg)
				{
					RenmeLix.BasicUI.MessageBox.Show(this, CVResourceLoader.CreateString("msg_errorsfound", new string[] {Convert.ToString(_Errors.Errors.Count)}), 
						CVResourceLoader.LoadString("title_checkformula"), 
						MessageBoxButtons.OK, MessageBoxIcon.Information);	
				}
			}
			catch (CVFormulaException e)
			{
				// Formula exceptions become list entries. Any other exception is shown with its
				// stack trace and yields false.
				_Errors.AddError(e);
			}
			catch (Exception e)
			{
				RenmeLix.BasicUI.MessageBox.Show(this, e.Message, "Error", 
					MessageBoxButtons.OK, MessageBoxIcon.Warning, 
					MessageBoxDefaultButton.Button1, e.StackTrace, 400);
			}
			finally
			{
				// Errors are always listed, even after an exception. Warnings are appended
				// afterwards, so error rows keep the same indexes as `_Errors.Errors`.
				ListErrors();
			}
			ListWarnings();
			return ret;
		}

		private void ListErrors()
		{
			System.Windows.Forms.ListViewItem newItem = null;
			CVFormulaException fe = null;
			ActiproSoftware.SyntaxEditor.CompilerErrorIndicator errInd = null;
			ICVFormulaToken badToken = null;
			RenmeLix.Analysis.CharacterRange tokenLoc = new RenmeLix.Analysis.CharacterRange();

			// An empty error list produces one row with icon 2 and no marker. ShowError skips it
			// because its index is not below the error count of zero.
			if (_Errors.Errors.Count == 0)
			{
				newItem = lstErrors.Items.Add(CVResourceLoader.LoadString("msg_noerrorsfound"));
				newItem.ImageIndex = 2;
			}
			else
			{
				foreach (Exception e in _Errors.Errors)
				{
					newItem = lstErrors.Items.Add(e.Message); 
					newItem.ImageIndex = 1;
					newItem.ToolTipText = newItem.Text;

					if (e is CVFormulaException) 
					{
						fe = (CVFormulaException) e;
						// Only formula exceptions whose token position lies inside the parser's
						// token list get an editor indicator and a stored range. Every other error
						// gets a null marker so the indexes stay aligned.
						if (fe.Position >= 0 && fe.Position < _Parser.Tokens.Count)
						{
							errInd = new ActiproSoftware.SyntaxEditor.CompilerErrorIndicator();
							badToken = (ICVFormulaToken) _Parser.Tokens[fe.Position];
							tokenLoc = _Parser.GetTokenRange(badToken);
							Editor.Document.Indicators.Add(errInd, tokenLoc.First, tokenLoc.Length);
							_ErrorMarkers.Add(new CVEditorIndicator(tokenLoc.First, tokenLoc.Length));
						}
						else
							_ErrorMarkers.Add(null);
					}
					else
						_ErrorMarkers.Add(null);
				}
			}
		}

		public void ListWarnings()
		{
			System.Windows.Forms.ListViewItem newItem = null;

			// Warnings use icon 0 and get no markers. They follow every error row, so ShowError
			// ignores them.
			foreach (Exception e in _Errors.Warnings)
			{
				newItem = lstErrors.Items.Add(e.Message);
				newItem.ImageIndex = 0;
			}
		}
		#endregion Validation

		#region Function list
		/// <summary>
		/// Stop words left out of the keyword search.
		/// </summary>
		private bool SimpleWord(string sWord)
		{
			bool bWord = false;
			switch (sWord.ToLower())
			{
				case "the":
				case "to":
				case "are":
				case "and":
					bWord = true;
					break;
			}
			return bWord;
		}
		/// <summary>
		/// Builds a list of the functions that match the word or words in the search box
		/// </summary>
		private void ListFunctions()
		{
			// An empty search box does nothing. Each whitespace-separated word that is not a stop
			// word adds every function with that keyword to the results once. For example, "area
			// of the parcel" searches "area", "of" and "parcel".
			if (txtSearch.Text.Length > 0)
			{
				string[] words = null;
				string sWord = null;

				words = Regex.Split(txtSearch.Text.Trim(), @"\s+");

				_SearchResults.Clear();

				for (int i = 0; i < words.Length; i++)
				{
					sWord = words[i].ToLower();

					if (sWord.Length > 0 && ! SimpleWord(sWord))
					{
						foreach (ICVFormula func in this.Analysis.FormulaEngine.Functions)
						{
							if (func.GetHasKeyword(sWord))
							{
								if (! _SearchResults.Contains(func))
									_SearchResults.Add(func);
							}
						}
					}
				}

				// The first search adds the recommended category at index 0.
				if (!_bRecommended)
				{
					_bRecommended = true;
					cboCategory.Items.Insert(0, CVResourceLoader.LoadString("str_recommended"));
				}

				// Setting SelectedIndex to its current value raises no SelectedIndexChanged event,
				// so ListCategory is called directly when index 0 is already selected.
				if (cboCategory.SelectedIndex == 0)
					ListCategory();
				else
					cboCategory.SelectedIndex = 0;
			}
		}

		private void ListCategory()
		{
			_ListedFunctions.Clear();
			// Index mapping: with the recommended entry present, 0 is the recommended list and 1
			// is All. Without it, 0 is All. Every other index is looked up by its category text.
			if (cboCategory.SelectedIndex == 0 && _bRecommended)
			{
				_ListedFunctions.AddRange(_SearchResults);
			}
			else if (cboCategory.SelectedIndex == 0 & !_bRecommended | cboCategory.SelectedIndex == 1 & _bRecommended)
			{
				_ListedFunctions.AddRange(this.Analysis.FormulaEngine.Functions);
			}
			else
			{
				string sCategory = null;
				sCategory = cboCategory.Text;

				// The recent category draws from the shared static list. Other names come from the
				// engine.
				if (sCategory == "Recently Used Functions")
				{
					_ListedFunctions.AddRange(_RecentFunctions);
				}
				else
				{
					_ListedFunctions.AddRange(this.Analysis.FormulaEngine.GetFunctions(sCategory));
				}
			}

			// The list is sorted before display, and its indexes stay tied to lstFunctions. The
			// first entry is selected, or none when the list is empty, which updates the
			// description label and the Insert button.
			_ListedFunctions.Sort(new FunctionComparer());
			lstFunctions.BeginUpdate();
			lstFunctions.Items.Clear();
			foreach (ICVFormula func in _ListedFunctions)
			{
				lstFunctions.Items.Add(func.OperatorName);
			}
			lstFunctions.EndUpdate();
			if (lstFunctions.Items.Count > 0)
				lstFunctions.SelectedIndex = 0;
			else
				lstFunctions.SelectedIndex = -1;
		}
		#endregion Function list

		#region UI

		private void Preview()
		{
			FormulaPreview previewer = new FormulaPreview(this.Analysis);
            {
                // Verifies with redisplay, then previews the parser's formula. An empty formula
                // only shows a notice and the preview still opens.
                if (!Verify(false, true))
                {
                    RenmeLix.BasicUI.MessageBox.ShowRes(this,
                        "msg_errorscantpreview", "title_previewresults",
                        MessageBoxButtons.OK,
                        MessageBoxIcon.Information);
                }
                else
                {
                    try
                    {
                        if (_Parser.Formula.IsEmpty)
                        {
                            if ((this._HostElement == null) || (_HostElementType == ecv_ComponentType.Indicator))
                                RenmeLix.BasicUI.MessageBox.ShowRes(this,
                                    "msg_emptyformulanoelement",
                                    "title_emptyformula", MessageBoxButtons.OK,
                                    MessageBoxIcon.Information);
                            else
                                RenmeLix.BasicUI.MessageBox.ShowRes(this,
                                    "msg_emptyformulaattribute",
                                    "title_emptyformula", MessageBoxButtons.OK,
                                    MessageBoxIcon.Information);
                        }
                        // Without a host element the preview is described by type, layer and name.
                        // With one, the element itself is passed.
                        if (this._HostElement == null)
                        {
                            previewer.ElementType = _HostElementType;
                            previewer.LayerName = _sHostLayer;
                            previewer.ElementName = _HostElementName;
                        }
                        else
                        {
                            previewer.Element = this._HostElement;
                            previewer.ElementName = _HostElementName;
                        }
                        previewer.Decimals = _iDecimals;
                        previewer.Formula = _Parser.Formula;
                        previewer.ShowDialog(_FormsMgr.AppWindow);
                    }
                    catch (Exception e)
                    {
                        RenmeLix.BasicUI.MessageBox.Show(this, e.Message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error,
                            MessageBoxDefaultButton.Button1, e.StackTrace);
                    }
                }
            }
		}
		
		private void ShowHelpTopic(int iTopic)
		{
			CVHtmlHelper.DisplayTopic(iTopic);
		}

		private void ShowHelpPage(string page)
		{
			CVHtmlHelper.DisplayTopic(page);
		}

		private void OnOK() 
		{
			try
			{
				// Only a formula that verifies is stored. The parser's formula, its formatted
				// string and the units shown in the box become the dialog's result.
				if (!Verify(false, true))
				{
					RenmeLix.BasicUI.MessageBox.ShowRes(this, 
						"msg_errorinformula", 
						"title_errorinformula", 
						MessageBoxButtons.OK, 
						MessageBoxIcon.Information);
				}
				else
				{
					_Formula = _Parser.Formula;
					_sFormula = _Formula.FormattedString;
					_sUnits = txtUnits.Text;
					this.DialogResult = DialogResult.OK;
					this.Close();
				}
			}
			catch (Exception e)
			{
				RenmeLix.BasicUI.MessageBox.Show(this, e.Message, "Error", MessageBoxButtons.OK, 
					MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, 
					e.StackTrace, 400);
			}
		}
		
		private void OnCancel()
			
		{
			this.DialogResult = DialogResult.Cancel;
			this.Close();
		}
		
		private void PopulateCategories()
		{
			_Categories.Clear();
			_Categories.AddRange(this.Analysis.FormulaEngine.FunctionCategories);
			// Attribute hosts lose the indicator category, and indicator hosts lose the attribute
			// category and User Input. The rest is sorted with All at index 0.
			if (_HostElementType == ecv_ComponentType.Attribute)
				_Categories.Remove("Common Indicator Functions");
			else if (_HostElementType == ecv_ComponentType.Indicator)
				_Categories.Remove("Common Attribute Functions");

			if (_HostElementType == ecv_ComponentType.Indicator)
				_Categories.Remove("User Input");

			_Categories.Sort();
			_Categories.Insert(0, "All");

			cboCategory.Items.Clear();
			cboCategory.Items.AddRange(_Categories.ToArray());
		}
		
		private void ShowError(int iError)
		{
			// Maps a list row to its stored range and selects that range in the editor. Warning
			// rows, the no-errors row and errors with null markers change nothing.
			if (iError < _Errors.Errors.Count) 
			{
				CVEditorIndicator bad = null;
				if (iError < _ErrorMarkers.Count)
				{
					bad = (CVEditorIndicator)_ErrorMarkers[iError];
                    if (bad != null && bad.Start >= 0 && bad.Length >= 0)
                    {
                        Editor.Document.Selection.StartOffset = bad.Start;
                        Editor.Document.Selection.EndOffset = bad.EndOffset;
                        Editor.Select();
                    }
				}
			} 
		}
		#endregion UI

		#region String manipulation
		
		private void InsertString(string sString)
		{
			InsertString(sString, 0);
		}
		
		/// <summary>
		/// Inserts at the current selection and places the caret after the text plus iCurOffset.
		/// For example, with the selection at 10, inserting "Sum(  )" with -2 puts the caret at 15,
		/// between the two spaces.
		/// </summary>
		private void InsertString(string sString, int iCurOffset)
		{
			ActiproSoftware.SyntaxEditor.Selection sel;
			int iStart=0;
			sel = Editor.Document.Selection;
			iStart = sel.FirstOffset;
			try
			{
				Editor.Document.InsertText(sString);

				sel.StartOffset = (iStart + sString.Length + iCurOffset);
				sel.EndOffset = sel.StartOffset;
				Editor.Select();
			} 
			catch (Exception e)
			{
				RenmeLix.BasicUI.MessageBox.Show(this, e.Message, "Error", 
					MessageBoxButtons.OK, MessageBoxIcon.Error, 
					MessageBoxDefaultButton.Button1, e.StackTrace);
			}
		}

		private void InsertFunction(string sFunc)
		{
			// first check to see if there is any text selected.
			bool bSelection = false;

			// A selection that does not start with `{` is wrapped in the function. A selected
			// link, or no selection, gets the function inserted with its starting arguments.
			if (Editor.Document.Selection.Length > 0)
			{
				// surround selection with func
				if (! Editor.Text.Substring(Editor.Document.Selection.FirstOffset, Editor.Document.Selection.Length).StartsWith("{"))
					bSelection = true;
			}
				
			if (! bSelection)
			{

				// retreive the properties of the func.
				// get default initial args if any
				// and insert 
				string sInitialArgs = "";
				// userchoice takes its starting arguments from insert info whose key ends in 1, 2
				// or 3, matching a Boolean, Number or String host.
				if  (sFunc.ToLower() == "userchoice")
				{
					switch (_HostDataType)
					{
						case ecv_DataType.Boolean:
							sInitialArgs = CVResourceLoader.GetFunctionInsertInfo(sFunc.ToLower() + "1");
							break;
						case ecv_DataType.Number:
							sInitialArgs = CVResourceLoader.GetFunctionInsertInfo(sFunc.ToLower() + "2");
							break;
						case ecv_DataType.String:
							sInitialArgs = CVResourceLoader.GetFunctionInsertInfo(sFunc.ToLower() + "3");
							break;
					}
				}
				else
				{

					ICVFormula func = null;
					func = this.Analysis.FormulaEngine.GetFunction(sFunc);
					if (func != null)
						sInitialArgs = func.InitialArguments;
				}
				// Without starting arguments the caret lands between the empty parentheses. With
				// them it lands after the closing parenthesis.
				if (sInitialArgs == "")
				{
					InsertString(sFunc + "(  )", -2);
				}
				else
				{
					InsertString(sFunc + "( " + sInitialArgs + " )");
				}
			}
			else
			{
				// surround the selection with the func.
				InsertSurround(sFunc + "( ", " )");
			}
		}
		
		private void InsertSurround(string sStart, string sEnd)
		{
			ActiproSoftware.SyntaxEditor.Selection sel;
			int iStart = 0;
			int iSelLength = 0;

			sel = Editor.Document.Selection;
			iStart = sel.FirstOffset;
			iSelLength = sel.Length;
			
			try
			{
				// With no selection, the start and end text are inserted and the caret is placed
				// before the end text. With a selection, the selection is cut to the clipboard,
				// the pair is inserted, and the cut text is pasted between them. The earlier
				// clipboard object is then put back, and a failure to restore it is ignored.
				if (sel.Length == 0) 
				{
					// no selection, just insert the func and 2 curly brackets
					InsertString(sStart + sEnd, -1 * sEnd.Length);
				} 
				else 
				{
					// there's a selection.  remove it, insert the func, then insert the selection within the parens

					// store the clipboard contents quickly just in case...
					IDataObject o = Clipboard.GetDataObject();
					// cut the selected text to the clipboard.
					Editor.Document.CurrentView.CutToClipboard();
					// insert the func
					InsertString(sStart + sEnd, -1 * sEnd.Length);
					// paste the cut text
					Editor.Document.CurrentView.PasteFromClipboard();
					// restore the clipboard
					try 
					{
						Clipboard.SetDataObject(o);
					} 
					catch (Exception) {}
				}
			}
			catch (Exception e)
			{
				RenmeLix.BasicUI.MessageBox.Show(this, e.Message, "Error", 
					MessageBoxButtons.OK, MessageBoxIcon.Error, 
					MessageBoxDefaultButton.Button1, e.StackTrace);
			}
			Editor.Focus();
		}

		private void InsertLookup()
		{
			// With no selection, `[` is inserted and the lookup kinds are offered. A selection is
			// wrapped in brackets instead.
			if (Editor.Document.Selection.Length == 0)
			{
				InsertString("[");
				PromptLookupTypes();
			}
			else
			{
				InsertSurround("[", "]");
			}
		}
		#endregion

		#region Misc

		private void Import()
		{
            try
            {
                // Attribute hosts copy the formula of a chosen calculated attribute, and indicator
                // hosts copy that of a chosen indicator. The text goes through Editor_TextChanged,
                // so the import can be undone. Other host types do nothing.
                if (_HostElementType == ecv_ComponentType.Attribute)
                {
                    SelectCalculatedAttribute scattr = new SelectCalculatedAttribute(_FormsMgr);
                    {
                        if (scattr.ShowDialog(_FormsMgr.AppWindow) == DialogResult.OK)
                        {
                            ICVAttribute attr = this.Analysis.Layers[scattr.AttributeLayer].Attributes[scattr.AttributeName];
                            if (attr != null)
                                Editor.Document.Text = attr.FormulaString;
                        }
                    }
                }
                else if (_HostElementType == ecv_ComponentType.Indicator)
                {
                    SelectIndicator sind = new SelectIndicator(_FormsMgr);
                    {
                        if (sind.ShowDialog(_FormsMgr.AppWindow) == DialogResult.OK)
                        {
                            ICVIndicator attr = this.Analysis.Indicators[sind.IndicatorName];
                            if (attr != null)
                                Editor.Document.Text = attr.FormulaString;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                RenmeLix.BasicUI.MessageBox.Show(this, "An error occured while importing the formula: " + ex.Message,
                    "Import Formula", MessageBoxButtons.OK, MessageBoxIcon.Warning,
                    MessageBoxDefaultButton.Button1, ex.StackTrace, 400, true);
            }
		}

		private void Revert()
		{
			// Restores the text of the formula given through the Formula property, or empty text
			// when there was none.
			if (_Formula == null)
				Editor.Document.Text = "";
			else
				Editor.Document.Text = _Formula.FormattedString;
		}
		
		#endregion Misc

		#region Recent

		private void AddRecentFunction(ICVFormula func)
		{
			// The lock keeps the contains, remove and insert steps together on the shared list. A
			// repeat moves to the front. A new entry goes to the front, and an eleventh entry
			// drops the oldest.
			lock (_RecentFunctions.SyncRoot)
			{
				if (_RecentFunctions.Contains(func))
				{
					_RecentFunctions.Remove(func);
					_RecentFunctions.Insert(0, func);
				}
				else
				{
					_RecentFunctions.Insert(0, func);
					if (_RecentFunctions.Count == 11)
						_RecentFunctions.RemoveAt(10);
				}
			}
		}

		#endregion Recent

		#region Undo/Redo functions

		private void ClearErrors()
		{
			// clear the existing error indicators
			try 
			{
				// The indicators, the collector, the markers and the list rows are reset together
				// so their indexes start aligned again.
				Editor.Document.Indicators.Clear();
			} 
			catch (Exception) {}
			_Errors = this.Analysis.FormulaEngine.CreateErrorCollector();
			_ErrorMarkers.Clear();
			lstErrors.Items.Clear();
		}

		private void AddCurrentToUndo()
		{
			AddToUndo(GetCurrentState());
		}

		private void AddCurrentToRedo()
		{
			AddToRedo(GetCurrentState());
		}

		private void AddToUndo(EditorState state)
		{
			_Undo.Add(state);
			// The oldest snapshots are dropped first. The redo list has no limit.
			while (_Undo.Count > _iMaxUndoSize)
			{
				_Undo.RemoveAt(0);
			}
		}

		private void AddToRedo(EditorState state) {_Redo.Add(state);}

		private EditorState GetCurrentState()
		{
			// Length is LastOffset minus FirstOffset, so the direction of the selection is lost.
			// SetCurrentState restores it as a forward selection.
			return new EditorState(Editor.Text, 
				Editor.Document.Selection.FirstOffset, 
				Editor.Document.Selection.LastOffset-Editor.Document.Selection.FirstOffset); 
		}

		private void SetCurrentState(EditorState state)
		{
			// Both flags stop Editor_TextChanged from recording undo or clearing redo while the
			// snapshot is applied. OK stays disabled until the formula is checked again.
			_bIgnoreSelChanged = true;
			_bIgnoreTextChanged = true;

			ClearErrors();

			Editor.Document.Text = state.Text;

			// select the text
			Editor.Document.Selection.StartOffset = state.SelectionStart;
			Editor.Document.Selection.EndOffset = state.SelectionStart+state.SelectionLength;

			btnOK.Enabled = false;
			_bIgnoreSelChanged = false;
			_bIgnoreTextChanged = false;
		}

		private void Undo()
		{
			// Pops the newest undo snapshot, saves the current state for redo, then applies the
			// snapshot. Redo mirrors this in the other direction.
			if (_Undo.Count > 0)
			{
				EditorState state = (EditorState)_Undo[_Undo.Count-1];
				_Undo.RemoveAt(_Undo.Count-1);
				AddCurrentToRedo();
				SetCurrentState(state);
			}
			EnableUndoRedo();
			Editor.Select();
			EnsureFinalLine();
		}

		private void Redo()
		{
			if (_Redo.Count > 0)
			{
				EditorState state = (EditorState)_Redo[_Redo.Count-1];
				_Redo.RemoveAt(_Redo.Count-1);
				AddCurrentToUndo();
				SetCurrentState(state);
			}
			EnableUndoRedo();

			Editor.Select();
			EnsureFinalLine();
		}

		private void EnableUndoRedo()
		{
			if (_Undo.Count == 0)
				btnUndo.Enabled = false;
			else
				btnUndo.Enabled = true;

			if (_Redo.Count == 0)
				btnRedo.Enabled = false;
			else
				btnRedo.Enabled = true;
		}
		#endregion Undo

		#region Event Handlers
		/// <summary>
		/// Load the dialog.
		/// </summary>
		/// <param name="e"></param>
		protected override void OnLoad(EventArgs e)
		{
			base.OnLoad (e);
			// Loads the syntax language from a resource stream. Its lexical states, tokens and
			// triggers ("LookupState", "SelectState", "LookupStartTrigger" and so on) are the keys
			// the handlers below switch on.
			Editor.LoadLanguageDomainFromBinary(RenmeLix.Utility.CVResourceLoader.GetStream("CVFunction.lang"));
			
			PopulateCategories();
			// Selects index 1, the first sorted category after All, which lists its functions. The
			// search box is still empty when ListFunctions runs, so that call adds nothing before
			// the prompt text is placed in the box.
			cboCategory.SelectedIndex = 1;
			ListFunctions();

			txtSearch.Text = RenmeLix.Utility.CVResourceLoader.LoadString("str_functionsearch");

			btnRevert.Enabled = false;
			btnOK.Enabled = true;

			if (_HostElementType == ecv_ComponentType.Attribute)
				Tips.SetToolTip(btnImportFormula, RenmeLix.Utility.CVResourceLoader.LoadString("tip_copyfromattribute"));
			else if (_HostElementType == ecv_ComponentType.Indicator)
				Tips.SetToolTip(btnImportFormula, RenmeLix.Utility.CVResourceLoader.LoadString("tip_copyfromindicator"));
		}

		protected override void OnClosing(CancelEventArgs e)
		{
			base.OnClosing (e);
			// After a close that is not cancelled the editor control is removed and set to null.
			// Members that touch the editor cannot be used after the dialog closes.
			if (! e.Cancel)
			{
				this.Controls.Remove(this.Editor);
				this.components.Remove(Editor);
				this.Editor = null;
			}
		}

		
		private void cboCategory_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			ListCategory();
		}

		private void txtSearch_Enter(object sender, System.EventArgs e)
		{
			txtSearch.SelectAll();
			txtSearch.SelectionStart = 0;
			txtSearch.SelectionLength = txtSearch.Text.Length;
			// While the search box has focus, Enter runs the search instead of accepting the
			// formula.
			this.AcceptButton = this.btnSearch;
			_bEnteredSearch = true;
		}

		private void txtSearch_Leave(object sender, System.EventArgs e)
		{
			this.AcceptButton = this.btnOK;
			_bEnteredSearch = false;
		}

		private void txtSearch_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			// Selects all the text once on the first click after entering the box, so that click
			// does not collapse the selection made on entry.
			if (_bEnteredSearch)
			{
				txtSearch.SelectAll();
				_bEnteredSearch = false;
			}
		}

		private void btnOK_Click(object sender, System.EventArgs e)
		{
			OnOK();
		}

		private void btnCancel_Click(object sender, System.EventArgs e)
		{
			OnCancel();
		}

		private void btnSearch_Click(object sender, System.EventArgs e)
		{
			ListFunctions();
			if (txtSearch.Text.Length > 0)
			{
				txtSearch.Select();
				txtSearch.SelectAll();
			}
		}


		private void btnHelp_Click(object sender, System.EventArgs e)
		{
			this.ShowHelpTopic(592);
		}

		private void lnkFunctionHelp_LinkClicked(object sender, System.Windows.Forms.LinkLabelLinkClickedEventArgs e)
		{
			object page = null;
			// The help id may be a numeric topic or a page name, and that decides which help call
			// is made. The link is visible only while a function is selected.
			page = CVResourceLoader.GetFunctionHelpId(((ICVFormula)_ListedFunctions[lstFunctions.SelectedIndex]).OperatorName);

			if (page is Int32)
				this.ShowHelpTopic(Convert.ToInt32(page));
			else
				this.ShowHelpPage(Convert.ToString(page));
		}

		private void btnCheck_Click(object sender, System.EventArgs e)
		{
            Verify(true, true);
		}

		private void btnPreview_Click(object sender, System.EventArgs e)
		{
			Preview();
		}

		private void btnTextSize_Click(object sender, System.EventArgs e)
		{
			// Switches the editor between the small and the large font and updates the button
			// image and tip to match.
			if (_SmallFont == null)
				return;

			if (_bLargeText)
			{
				_bLargeText = false;
				Editor.Font = _SmallFont;
				btnTextSize.Image = CVResourceLoader.LoadBitmap("SmToLg-1-16.gif");
				Tips.SetToolTip(btnTextSize, "Large Text");
			}
			else
			{
				_bLargeText = true;
				Editor.Font = _LargeFont;
				btnTextSize.Image = CVResourceLoader.LoadBitmap("LgToSm-1-16.gif");
				Tips.SetToolTip(btnTextSize, "Small Text");
			}
		}

		private void lstErrors_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			if (lstErrors.SelectedItems.Count > 0)
			{
				ShowError(lstErrors.SelectedIndices[0]);
			}
		}

		private void lstErrors_Click(object sender, System.EventArgs e)
		{
			// Handles a click on a row that is already selected, which raises no
			// SelectedIndexChanged event, so the error range is shown again.
			Point pt = Control.MousePosition;
			ListViewItem item;
			pt = lstErrors.PointToClient(pt);
			item = lstErrors.GetItemAt(pt.X, pt.Y);

			if (item != null)
			{
				ShowError(item.Index);
			}
		}

		private void btnOp_Click(object sender, System.EventArgs e)
		{
			// Operators are padded with spaces. Digits, the decimal point and `^` go through
			// btnNumber_Click and are inserted without spaces.
			InsertString(" " + ((Button)sender).Text + " ");
		}

		private void btnNumber_Click(object sender, System.EventArgs e)
		{
			InsertString(((Button)sender).Text);
		}

		private void btnCut_Click(object sender, System.EventArgs e)
		{
			Editor.Document.CurrentView.CutToClipboard();
		}

		private void btnCopy_Click(object sender, System.EventArgs e)
		{
			Editor.Document.CurrentView.CopyToClipboard();
		}

		private void btnPaste_Click(object sender, System.EventArgs e)
		{
			Editor.Document.CurrentView.PasteFromClipboard();
		}

		private void btnLookup_Click(object sender, System.EventArgs e)
		{
			InsertLookup();
		}

		private void btnParen_Click(object sender, System.EventArgs e)
		{
			InsertSurround("(", ")");
		}

		private void btnUndo_Click(object sender, System.EventArgs e)
		{
			Undo();
		}

		private void btnRedo_Click(object sender, System.EventArgs e)
		{
			Redo();
		}

		private void btnFind_Click(object sender, System.EventArgs e)
		{
			Find();
		}

		#endregion UI Events

		#region Function list events
		
		private void btnConversionFactor_Click(object sender, System.EventArgs e)
		{
			// Starts a conversion lookup and opens the list of source units right away.
			InsertString("[ Conversion:");
			PromptConversions();
		}
		#endregion
		#region functionlist events
		private void lstFunctions_DoubleClick(object sender, System.EventArgs e)
		{
			if (lstFunctions.SelectedIndex >= 0)
			{
				ICVFormula func = null;
				// Looks the function up by its displayed name. Known functions are recorded as
				// recent before being inserted.
				string sFunc = Convert.ToString(lstFunctions.SelectedItem);
				func = this.Analysis.FormulaEngine.GetFunction(sFunc);
				if (func != null)
					AddRecentFunction(func);
				InsertFunction(sFunc);
			}
		}

		private void lstFunctions_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			if (lstFunctions.SelectedIndex >= 0)
			{
				// The selected index is used directly in the function list that ListCategory keeps
				// in step with the list box.
				lblFunctionDescription.Text = ((ICVFormula)_ListedFunctions[lstFunctions.SelectedIndex]).Description;
				lnkFunctionHelp.Visible = true;
				btnInsert.Enabled = true;
			}
			else
			{
				lblFunctionDescription.Text = "Select a function in the list above the view its description.";
				lnkFunctionHelp.Visible = false;
				btnInsert.Enabled = false;
			}
		}
		#endregion
		#region Other events
		private void btnRevert_Click(object sender, System.EventArgs e)
		{
			Revert();
		}
		
		private void btnClear_Click(object sender, System.EventArgs e)
		{
			// Not done under the ignore flag, so clearing is recorded as an undo step.
			Editor.Document.Text = "";
		}		
		private void btnImportFormula_Click(object sender, System.EventArgs e)
		{
			Import();
		}

		private void btnInsert_Click(object sender, EventArgs e)
		{
			this.lstFunctions_DoubleClick(sender, e);
		}

		private void btnNewAssumption_Click(object sender, System.EventArgs e)
		{
			AssumptionsGrid.NewAssumption(_FormsMgr);
			// Clears the assumption cache so the next assumption prompt includes the new one.
			_Assumptions = null;
		}

		#endregion Button events

		#region Editor functions
		#region Token selection
		private void SelectToken() { SelectToken(-1);}
		private void SelectToken(int iOffset)
		{
			ActiproSoftware.Drawing.Range range = null;
			range = GetTokenRange(iOffset);
			// Selects the token range only when it is non-empty, and holds off the selection
			// handler so the range is not widened.
			if (range.Length > 0)
			{
				_bIgnoreSelChanged = true;
				Editor.Document.Selection.StartOffset = range.Min;
				Editor.Document.Selection.EndOffset = range.Max;
				_bIgnoreSelChanged = false;
			}
		}

		private ActiproSoftware.Drawing.Range GetTokenRange() { return GetTokenRange(-1);}
		private ActiproSoftware.Drawing.Range GetTokenRange(int iOffset)
		{
			ActiproSoftware.Drawing.Range range = new ActiproSoftware.Drawing.Range();
			int iCurOff=0;
			int iStart=0, iAdj = 0;
			ActiproSoftware.SyntaxEditor.Character chr = null;
			string startTok=null, endTok = null;

			// Offset -1 means the caret.
			if (iOffset == -1)
				iOffset = Editor.Caret.Offset;
			
			chr = Editor.Document.Characters[iOffset];
			
			// Inside a lookup the scan looks for `[` and `]`. Inside a link it looks for `{` and
			// `}`. Anywhere else the editor's own token range is used.
			switch (Editor.LanguageDomain[(int)(chr.LanguageIndex)].LexicalStates[chr.StateIndex].Key)
			{
				case "LookupState":
					startTok = "[";
					endTok = "]";
					iStart = 1;
					iAdj = 1;
					break;
				case "SelectState":
					startTok = "{";
					endTok = "}";
					break;
			}
				
			if (startTok == null)
				range = Editor.Document.GetTokenRange(iOffset);
			else
			{
				iCurOff = iOffset; // start searching for delims from the curOffset
				
				// find the first delim
				while (iCurOff >= 0 && chr.Text.ToString() != startTok)
				{
					chr = Editor.Document.Characters[iCurOff];
					iCurOff--;
				}
				
				// After the scans, a lookup range runs from just after `[` to the `]`, so `[
				// Layer:Roads ]` at 0 gives 1..14, while a link range includes both braces. When
				// no closing delimiter is found, Min is reset to 0.
				if (iCurOff >= 0 || chr.Text.ToString() == startTok)
				{
					range.Min = iCurOff + 1 + iStart;
					// find the end delim
					iCurOff++;
					while (iCurOff < Editor.Document.Length && chr.Text.ToString() != endTok)
					{
						chr = Editor.Document.Characters[iCurOff];
						iCurOff++;
					}
					
					if (iCurOff == Editor.Document.Length && chr.Text.ToString() != endTok)
						range.Min = 0;
					else
						range.Max = iCurOff - iAdj;
				}
			}
			return range;
		}

		private void PromptLookupTypes()
		{
			ActiproSoftware.SyntaxEditor.IntelliPromptMemberList list = Editor.IntelliPrompt.MemberList;
			list.ImageList = IntelliPromptImages;
			list.Clear();
			list.Sorted = true;

			// Kinds are offered only when the analysis holds items of that kind. Conversion is
			// always offered.
			if (this.Analysis.Assumptions.Count > 0)
				list.Add(new ActiproSoftware.SyntaxEditor.IntelliPromptMemberListItem("Assumption", 0, "", "Assumption:", ""));

			if (this.Analysis.Attributes.Count > 0)
				list.Add(new ActiproSoftware.SyntaxEditor.IntelliPromptMemberListItem("Attribute", 1, "", "Attribute:", ""));

			list.Add(new ActiproSoftware.SyntaxEditor.IntelliPromptMemberListItem("Conversion", 2, "", "Conversion:", ""));
			
			if (this.Analysis.Indicators.Count > 0)
				list.Add(new ActiproSoftware.SyntaxEditor.IntelliPromptMemberListItem("Indicator", 3, "", "Indicator:", ""));
			
			if (this.Analysis.Layers.Count > 0)
				list.Add(new ActiproSoftware.SyntaxEditor.IntelliPromptMemberListItem("Layer", 4, "", "Layer:", ""));

			// The flag plus the Closed handler form the chain: choosing "Assumption:" inserts text
			// ending in `:`, Editor_TextChanging marks a follow-up, and MemberList_Closed starts
			// the timer that calls PromptLookupMembers.
			_bListOpen = true;
			list.Closed += new ActiproSoftware.WinUICore.UIPopupCloseEventHandler(this.MemberList_Closed);
			list.Show();
		}

		private void PromptLookupMembers()
		{
			string sFunc = null;
			string sPartLook = null;
			string workText = Editor.Text;
			int iOffset = Editor.Caret.Offset;
			int asciiVal = 0;
			ActiproSoftware.SyntaxEditor.Character ch = Editor.Document.Characters[Editor.Caret.Offset];

			// Steps back from the caret to the nearest `[` or `(`.
			for (; iOffset >= 0 && (workText[iOffset] != '[' && workText[iOffset] != '('); iOffset--) ;

			// Keeps the function already recorded, otherwise finds it from the caret.
			if (_CurrentFunc == null)
			{
				sFunc = GetCurrentFunctionName();
				if (sFunc != "")
					_CurrentFunc = this.Analysis.FormulaEngine.GetFunction(sFunc);
			}

			// At a `(`, skips the spaces and letters before it, so the text taken below starts
			// after the function name.
			if (workText[iOffset] == '(')
			{
				iOffset--;
				for (; workText[iOffset] == ' ' && iOffset >= 0; iOffset--); // eat white space
				if (iOffset >= 0)
				{
					asciiVal = Convert.ToInt32(workText[iOffset]);
					while (asciiVal >= Convert.ToInt32('a') && asciiVal <= Convert.ToInt32('z') ||
						asciiVal >= Convert.ToInt32('A') && asciiVal <= Convert.ToInt32('Z') && iOffset >= 0)
					{
						iOffset--;
						if (iOffset >= 0)
							asciiVal = Convert.ToInt32(workText[iOffset]);
					}
				}
			}

			if (iOffset >= 0)
			{
				// The text between the delimiter and the caret, with leading whitespace trimmed,
				// decides the list by a case-insensitive prefix. For most kinds the list opens
				// only when nothing follows the colon.
				sPartLook = workText.Substring(iOffset+1, Editor.Caret.Offset - iOffset-1).TrimStart(new char[0]);

				if (sPartLook.StartsWith("assumption:", true, System.Globalization.CultureInfo.InvariantCulture))
				{
					if (sPartLook.Length == "assumption:".Length)
					{
						// use the assumptions list
						PromptAssumptions();
					}
				}
				else if (sPartLook.StartsWith("attribute:", true, System.Globalization.CultureInfo.InvariantCulture))
				{
					// The part after "attribute:" is a layer name, with any trailing colon
					// dropped. For example, "Attribute:Roads:" prompts the attributes of Roads.
					string sOnlyLayer = sPartLook.Substring("attribute:".Length);
					if (sOnlyLayer.EndsWith(":"))
						sOnlyLayer = sOnlyLayer.Remove(sOnlyLayer.Length-1, 1);
					PromptAttributes(sOnlyLayer);
				}
				else if (sPartLook.StartsWith("conversion:", true, System.Globalization.CultureInfo.InvariantCulture))
				{
					if (sPartLook.Length == "conversion:".Length)
					{
						// use the conversions list
						PromptConversions();
					}
					else 
					{
						// Everything from the last " to" on is dropped. For example,
						// "Conversion:acres to " gives "acres", and the list offers the units
						// acres converts to.
						string partUnit = sPartLook.Substring("conversion:".Length);
						if (partUnit.LastIndexOf(" to") >= 0)
						{
							// remove everything after " to"
							partUnit = partUnit.Substring(0, partUnit.LastIndexOf(" to"));
							PromptConversionsTo(partUnit);
						}
					}
				}
				else if (sPartLook.StartsWith("indicator:", true, System.Globalization.CultureInfo.InvariantCulture))
				{
					if (sPartLook.Length == "indicator:".Length)
					{
						// use the indicator list
						PromptIndicators();
					}
				}
				else if (sPartLook.StartsWith("layer:", true, System.Globalization.CultureInfo.InvariantCulture))
				{
					if (sPartLook.Length == "layer:".Length)
					{
						// use the layers list
						PromptLayers();
					}
				}
			}
		}

		private void PromptAssumptions()
		{
			ActiproSoftware.SyntaxEditor.IntelliPromptMemberList list = Editor.IntelliPrompt.MemberList;
			// Built once and kept until something sets the cache to null.
			if (_Assumptions == null)
			{
				_Assumptions = new ArrayList(this.Analysis.Assumptions);
				_Assumptions.Sort(new CVElementSorter());
			}
			if (_Assumptions.Count > 0)
			{
				list.ImageList = IntelliPromptImages;
				list.Clear();
				list.Sorted = true;
				
				foreach (ICVAssumption asmp in _Assumptions)
				{
					list.Add(new ActiproSoftware.SyntaxEditor.IntelliPromptMemberListItem(
						asmp.Name + "  " + GetAssumptionDetails(asmp), 
						0, 
						GetAssumptionDetails(asmp),
						asmp.Name + " ]",
						""));
				}
				// A single item is inserted directly instead of opening the list.
				if (list.Count == 1)
					InsertString(list[0].AutoCompletePreText);
				else
					list.Show();
			}
		}

		private void PromptItems(ICollection items, bool bFullLookup)
		{
			ActiproSoftware.SyntaxEditor.IntelliPromptMemberListItem ipListItem = null;
			ActiproSoftware.SyntaxEditor.IntelliPromptMemberList list = Editor.IntelliPrompt.MemberList;
			// With bFullLookup each item inserts a complete lookup, and without it each item
			// completes a lookup already opened. An empty collection shows nothing.
			if (items.Count > 0)
			{
				list.ImageList = IntelliPromptImages;
				list.Clear();
				list.Sorted = false;
				
				foreach (ICVAnalysisComponent element in items)
				{
					ipListItem = MakeIPListItem(element, bFullLookup);
					list.Add(ipListItem);
				}
				if (list.Count == 1)
					InsertString(list[0].AutoCompletePreText);
				else
					list.Show();
			}
		}

		private ActiproSoftware.SyntaxEditor.IntelliPromptMemberListItem MakeIPListItem(ICVAnalysisComponent comp, bool bFullLookup)
		{
			ActiproSoftware.SyntaxEditor.IntelliPromptMemberListItem ipListItem = null;
			// Image indexes follow the IntelliPromptImages order. For attributes, indicators and
			// layers, bFullLookup gives the full `[ Kind:... ]` text (an attribute also carries
			// its layer). For assumptions, bFullLookup gives only `Name ]`.
			if (comp.ComponentType == ecv_ComponentType.Assumption)
			{
				ICVAssumption assump = (ICVAssumption)comp;
				if (bFullLookup)
					ipListItem = new ActiproSoftware.SyntaxEditor.IntelliPromptMemberListItem(comp.Name + "  " + GetAssumptionDetails(assump), 
						0, 
						GetAssumptionDetails(assump),
						comp.Name + " ]",
						"");
				else
					ipListItem = new ActiproSoftware.SyntaxEditor.IntelliPromptMemberListItem(comp.Name + "  " + GetAssumptionDetails(assump), 
						0, 
						GetAssumptionDetails(assump),
						"[ Assumption:" + comp.Name + " ]",
						"");
			}
			else if (comp.ComponentType == ecv_ComponentType.Attribute)
			{
				ICVAttribute attr = (ICVAttribute)comp;
				if (bFullLookup)
					ipListItem = new ActiproSoftware.SyntaxEditor.IntelliPromptMemberListItem(attr.Name + "  " + GetAttributeDetails(attr), 
						1, 
						GetAttributeDetails(attr),
						"[ Attribute:" + attr.Layer.Name + ":" + attr.Name + " ]",
						"");
				else
					ipListItem = new ActiproSoftware.SyntaxEditor.IntelliPromptMemberListItem(attr.Name + "  " + GetAttributeDetails(attr), 
						1, 
						GetAttributeDetails(attr),
						attr.Name + " ]",
						"");
			}
			else if (comp.ComponentType == ecv_ComponentType.Indicator)
			{
				ICVIndicator ind = (ICVIndicator)comp;
				if (bFullLookup)
					ipListItem = new ActiproSoftware.SyntaxEditor.IntelliPromptMemberListItem(ind.Name + "  " + GetIndicatorDetails(ind), 
						3, 
						GetIndicatorDetails(ind),
						"[ Indicator:" + ind.Name + " ]",
						"");
				else
					ipListItem = new ActiproSoftware.SyntaxEditor.IntelliPromptMemberListItem(ind.Name + "  " + GetIndicatorDetails(ind), 
						3, 
						GetIndicatorDetails(ind),
						ind.Name + " ]",
						"");
			}
			else if (comp.ComponentType == ecv_ComponentType.Layer)
			{
				ICVLayer lay = (ICVLayer)comp;
				if (bFullLookup)
					ipListItem = new ActiproSoftware.SyntaxEditor.IntelliPromptMemberListItem(lay.Name, 
						4, 
						"",
						"[ Layer:" + lay.Name + " ]",
						"");
				else
					ipListItem = new ActiproSoftware.SyntaxEditor.IntelliPromptMemberListItem(lay.Name, 
						4, 
						"",
						lay.Name + " ]",
						"");
			}
			return ipListItem;
		}

		private string GetAssumptionDetails(ICVAssumption asmp)
		{
			ICVContinuousRange numrange = null;
			bool bFirst = true;
			string details = null;
			// Builds "(category, kind, detail)". For example, a continuous range gives "(Costs,
			// number, 0 - 100)", and a choice list joins its choices with ", ".
			details = "(" + asmp.Category + ", ";
			if (asmp.Range.Type == ecv_RangeType.ChoiceBoolean)
			{
				details += CVResourceLoader.LoadString("str_yesno");
				ICVDiscreteRange numrange2 = (ICVDiscreteRange)asmp.Range;
			}
			else if (asmp.Range.Type == ecv_RangeType.ChoiceNumber ||
				asmp.Range.Type == ecv_RangeType.ChoiceString)
			{
				if (asmp.Range.Type == ecv_RangeType.ChoiceNumber)
					details += CVResourceLoader.LoadString("str_listofnumbers");
				else if (asmp.Range.Type == ecv_RangeType.ChoiceString)
					details += CVResourceLoader.LoadString("str_listofstrings");
				ICVDiscreteRange numrange2 = (ICVDiscreteRange)asmp.Range;
				details = details + ", " + CVResourceLoader.LoadString("str_choices") + ": ";
				foreach (object theObject in numrange2.Choices)
				{
					if (! bFirst)
						details += ", ";
					else bFirst = false;
					details += theObject.ToString();
				}
			}
			else if (asmp.Range.Type == ecv_RangeType.Continuous)
			{
				details += CVResourceLoader.LoadString("str_number");
				numrange = (ICVContinuousRange)asmp.Range;
				details = details + ", " + numrange.Minimum.ToString() + " - " + numrange.Maximum.ToString();
			}
			details += ")";
			return details;
		}

		private string GetAttributeDetails(ICVAttribute attr)
		{
			return "(" + attr.Layer.Name + ", " + attr.Category + ", " + GUIHelper.GetDataTypeString(attr) + ")";
		}

		private void PromptLayers()
		{
			ActiproSoftware.SyntaxEditor.IntelliPromptMemberList list = Editor.IntelliPrompt.MemberList;
			bool bGrid = false;
			// The layers are cached, sorted with the layer names from the base scenario's map
			// passed to the sorter.
			if (_Layers == null)
			{
				IDictionary dlayers = null;
				ArrayList gridLayers = new ArrayList();
				_Layers = this.GetDisplayLayers();

                dlayers = ArcHelper.GetDataLayerNames(this.Analysis.Scenarios.BaseScenario.Map);
				gridLayers.AddRange(dlayers.Keys);
				_Layers.Sort(new CVLayerSorter(gridLayers));
			}
			if (_Layers.Count > 0)
			{
				list.ImageList = IntelliPromptImages;
				list.Clear();
				list.Sorted = true;
				
				// Inside a function whose name starts with "grid" only image-service layers are
				// offered. Elsewhere feature-class, table and raster layers are offered. Dynamic
				// layers get icon 6, the others icon 4.
				if (_CurrentFunc != null && _CurrentFunc.OperatorName.ToLower().StartsWith("grid"))
					bGrid = true;
				
				foreach (ICVLayer layer in _Layers)
				{
					if (
						(
						!bGrid && (
						layer.SourceType == ecv_DatasetType.FeatureClass ||
						layer.SourceType == ecv_DatasetType.FeatureClass ||
						layer.SourceType == ecv_DatasetType.TableClass ||
						layer.SourceType == ecv_DatasetType.Raster) 
						) || (bGrid && layer.SourceType == ecv_DatasetType.ImageService)
						)
					{
						int imageIndex = -1;
						if (layer.IsDynamic)
							imageIndex = 6;
						else
							imageIndex = 4;

						list.Add(new ActiproSoftware.SyntaxEditor.IntelliPromptMemberListItem(
							layer.Name, 
							imageIndex, 
							"",
							layer.Name + " ]",
							""));
					}
				}
				if (list.Count == 1)
					InsertString(list[0].AutoCompletePreText);
				else if (list.Count > 0)
					list.Show();
			}
		}

		private void PromptAttributes(string sLayer)
		{
			string sFunc = null;
			ArrayList attrs = null;
			ArrayList layers = null;
			int iArgNum = 0, iOffset = 0;
			
			ActiproSoftware.SyntaxEditor.IntelliPromptMemberList list = Editor.IntelliPrompt.MemberList;

			try
			{
				// Reparses so that the token at the caret, and its argument number, reflect the
				// current text.
				_Parser.Parse(Editor.Text, false);
				iOffset = Editor.Caret.Offset;
				sFunc = GetCurrentFunctionName(iOffset).ToLower();
				if (sFunc.Length > 0)
					iArgNum = _Parser.GetTokenAt(Editor.Caret.Offset).RealArgNum;

				// For an aggregate at its target argument (argument 1 for userchoiceget, 0
				// otherwise), a named layer lists its attributes. With no layer, the list holds
				// the layers, plus the host layer's attributes for list aggregates only.
				// Elsewhere, no layer means layers plus host-layer attributes, and a named layer
				// means its attributes.
				if (IsFunctionAggregate(sFunc) &&
					(sFunc == "userchoiceget" && iArgNum == 1 ||
					sFunc != "userchoiceget" && iArgNum == 0))
				{
					// show attributes first
					if (sLayer != "")
						attrs = new ArrayList(this.Analysis.Layers[sLayer].Attributes);
					else
					{
						if (IsFunctionListAggregate(sFunc) && _sHostLayer != "")
							attrs = new ArrayList(this.Analysis.Layers[_sHostLayer].Attributes);
						layers = GetDisplayLayers();
					}
				}
				else
				{
					if (sLayer == "")
					{
						layers = GetDisplayLayers();
						if (_sHostLayer != "")
							attrs = new ArrayList(this.Analysis.Layers[_sHostLayer].Attributes);
					}
					else
						attrs = new ArrayList(this.Analysis.Layers[sLayer].Attributes);
				}
			}
			catch (Exception e)
			{
				LogFile.LogError(e.Message);
				return;
			}

			list.ImageList = IntelliPromptImages;
			list.Clear();
			list.Sorted = false;
				
			if (attrs != null)
			{
				attrs.Sort(new CVElementSorter());
				foreach (ICVAttribute attr in attrs)
				{
					int iconIndex = -1;

					if (((ICVFormulaElement)attr).HasFormula) 
						iconIndex = 1; // calculated attribute
					else 
						iconIndex = 5; // raw attribute

					list.Add(new ActiproSoftware.SyntaxEditor.IntelliPromptMemberListItem(attr.Name + "  " + GetAttributeDetails(attr), 
						iconIndex, 
						GetAttributeDetails(attr),
						attr.Name + " ]",
						""));
				}
			}
			// Layer items insert "Name:", and the list-open flag stays set, so choosing a layer
			// chains into its attributes.
			if (layers != null)
			{
				layers.Sort(new CVLayerSorter());
				_bListOpen = true;
				list.Closed += new ActiproSoftware.WinUICore.UIPopupCloseEventHandler(this.MemberList_Closed);
				foreach (ICVLayer layer in layers)
				{
					int imageIndex = -1;
					if (layer.IsDynamic)
						imageIndex = 6;
					else
						imageIndex = 4;
					list.Add(new ActiproSoftware.SyntaxEditor.IntelliPromptMemberListItem(
						layer.Name, 
						imageIndex, 
						"",
						layer.Name + ":",
						""));
				}
			}
			if (list.Count == 0)
				return;
			else if (list.Count == 1)
			{
				// A single layer item is inserted directly. The close handler is then detached and
				// the next prompt opens at once, because the list never opened.
				if (layers == null || layers.Count == 0)
					InsertString(list[0].AutoCompletePreText);
				else
				{
					InsertString(list[0].AutoCompletePreText);
					list.Closed -= new ActiproSoftware.WinUICore.UIPopupCloseEventHandler(this.MemberList_Closed);
					_bListOpen = false;
					PromptLookupMembers();
				}
			}
			else
				list.Show();
		}

		private ArrayList GetDisplayLayers()
		{
			ArrayList layers = new ArrayList();

			// Only layers that ArcHelper allows in formulas are offered.
			foreach (ICVLayer layer in this.Analysis.Layers)
			{
				if (ArcHelper.CanUseServiceLayerInFormulas(layer))
				    layers.Add(layer);
			}

			return layers;
		}

		private void PromptConversions()
		{
			ICollection arlist = null;
			RenmeLix.Analysis.ICVUnitCollection units = this.Analysis.Units;

			ActiproSoftware.SyntaxEditor.IntelliPromptMemberList list = Editor.IntelliPrompt.MemberList;
			
			try
			{
				arlist = units.GetUnitNames();
			}
			catch (Exception e)
			{
				LogFile.LogError(e.Message);
				return;
			}
			if (arlist != null)
			{
				list.Clear();
				list.Sorted = true;
				
				// Each item inserts "unit to ". While the list is open, that trailing " to " marks
				// a follow-up for the target units.
				foreach (string unit in arlist)
				{
					list.Add(new ActiproSoftware.SyntaxEditor.IntelliPromptMemberListItem(unit + " to...", 
						-1, 
						"",
						unit + " to ",
						""));
				}
				
				// A single unit is inserted and the target-unit list follows at once.
				if (list.Count == 0)
					return;
				else if (list.Count == 1)
				{
					InsertString(list[0].AutoCompletePreText);
					PromptLookupMembers();
					return;
				}
				else
				{
					_bListOpen = true;
					list.Closed += new ActiproSoftware.WinUICore.UIPopupCloseEventHandler(this.MemberList_Closed);
					list.Show();
				}
			}
		}

		private void PromptConversionsTo(string sFrom)
		{
			ICollection arlist = null;
			RenmeLix.Analysis.ICVUnitCollection units = this.Analysis.Units;

			ActiproSoftware.SyntaxEditor.IntelliPromptMemberList list = Editor.IntelliPrompt.MemberList;
			
			try
			{
				// Errors while finding conversions are logged and no list opens.
				arlist = units.GetValidConversions(sFrom);
			}
			catch (Exception e)
			{
				LogFile.LogError(e.Message);
				return;
			}
			if (arlist != null)
			{
				list.Clear();
				list.Sorted = true;
				
				foreach (string unit in arlist)
				{
					list.Add(new ActiproSoftware.SyntaxEditor.IntelliPromptMemberListItem(unit, 
						-1, 
						"",
						unit + " ]",
						""));
				}
				
				if (list.Count == 0)
					return;
				else if (list.Count == 1)
					InsertString(list[0].AutoCompletePreText);
				else
					list.Show();
			}
		}

		private void PromptIndicators()
		{
			ActiproSoftware.SyntaxEditor.IntelliPromptMemberList list = Editor.IntelliPrompt.MemberList;
			// Same pattern as assumptions: built once, and a single indicator is inserted
			// directly.
			if (_Indicators == null)
			{
				_Indicators = new ArrayList(this.Analysis.Indicators);
				_Indicators.Sort(new CVElementSorter());
			}
			if (_Indicators.Count > 0)
			{
				list.ImageList = IntelliPromptImages;
				list.Clear();
				list.Sorted = true;
					
				foreach (ICVIndicator ind in _Indicators)
				{
					list.Add(new ActiproSoftware.SyntaxEditor.IntelliPromptMemberListItem(
						ind.Name + "  " + GetIndicatorDetails(ind), 
						3, 
						GetIndicatorDetails(ind),
						ind.Name + " ]",
						""));
				}

				if (list.Count == 1)
					InsertString(list[0].AutoCompletePreText);
				else
					list.Show();
			}
		}
		
		private string GetIndicatorDetails(ICVIndicator ind) 
		{
			return "(" + ind.Category + ")";
		}

		private void EnsureFinalLine()
		{
			if (_bIgnoreTextChanged)
				return;

			// Tests only the last character of NewLine. When it is missing, the full NewLine is
			// appended and the caret and selection start go back to where they were. Does nothing
			// while the ignore flag is set.
			if (!Editor.Text.EndsWith(Environment.NewLine[Environment.NewLine.Length-1].ToString()))
			{
				int iOffset = Editor.Caret.Offset;
				_bIgnoreTextChanged = true;
				Editor.Text = Editor.Text + Environment.NewLine;
				_bIgnoreTextChanged = false;
				Editor.Caret.Offset = iOffset;
				Editor.Document.Selection.StartOffset = iOffset;
			}
		}

		#endregion prompts
		#endregion

		#region Token processing
		private bool IsCurrentFunctionAggregate()
		{
			string sFunc = GetCurrentFunctionName();
			return IsFunctionAggregate(sFunc);
		}

		private bool IsFunctionAggregate(string sFunc)
			{
				// A name the engine does not know gives null, which fails the type test, so the
				// result is false.
				if (this.Analysis.FormulaEngine.GetFunction(sFunc) is CVAggregateFormula)
				{
					return true;
				}
				else
					return false;

			}

		private bool IsFunctionListAggregate(string sFunc)
		{
			if (this.Analysis.FormulaEngine.GetFunction(sFunc) is CVListAggregateFormula)
			{
				return true;
			}
			else
				return false;
		}

		private string GetCurrentFunctionName()
		{
			return GetCurrentFunctionName(-1);
		}

		private string GetCurrentFunctionName(int iOffset)
		{
			string ret = null;

			ICVFormulaToken token=null;

			if (iOffset == -1)
				iOffset = Editor.Caret.Offset;
		
			// Reparses in the same mode as the other prompt helpers. where, else and then resolve
			// to their parent function. Other reserved words are returned as they are. Any other
			// token gives its enclosing function, or "" when there is none.
			_Parser.Parse(Editor.Text, false);
			token = _Parser.GetTokenAt(iOffset);

			if (token.Type == ecv_FormulaTokenType.Reserved)
			{
				// where, then, and else are keywords but are handled as functions...

				string sText = token.Text.ToLower();
				if (sText == "where" || sText == "else" || sText == "then")
				{
					if (token.RealParentFunc == null)
						ret = "";
					else
						ret = token.RealParentFunc.Text;
				}
				else
					ret = token.Text;
			}
			else
			{
				if (token.RealParentFunc == null)
					ret = "";
				else
					ret = token.RealParentFunc.Text;
			}
			return ret;
		}

		private string SelectLookup() { return SelectLookup(-1);}

		private string SelectLookup(int iOffset)
		{
			ActiproSoftware.Drawing.Range range = null;
			string ret = "";
			
			if (iOffset == -1)
				iOffset = Editor.Caret.Offset;

			range = GetLookupRange(iOffset);
			// Range Min is the `[` and Max the `]`. The selection is set one character to the
			// right of both, and the returned text starts at the `[`. A Max of 0 means no lookup,
			// and "" is returned.
			if (range.Max > 0)
			{
				_bIgnoreSelChanged = true;
				Editor.Document.Selection.StartOffset = range.Min+1;
				Editor.Document.Selection.EndOffset = range.Max+1;
				_bIgnoreSelChanged = false;
				ret = Editor.Text.Substring(range.Min, range.Length);
			}
			return ret;
		}

		private ActiproSoftware.Drawing.Range GetLookupRange() { return GetLookupRange(-1);}

		private ActiproSoftware.Drawing.Range GetLookupRange(int iOffset)
		{
			ActiproSoftware.SyntaxEditor.Character chr = null;
			ActiproSoftware.SyntaxEditor.SyntaxLanguage langDomain = null;
			
			int ind = 0;
			bool bFound = false;
			ActiproSoftware.Drawing.Range range = new ActiproSoftware.Drawing.Range(-1,0);

			if (iOffset == -1)
				iOffset = Editor.Caret.Offset;

			if (iOffset >= 0 && iOffset < Editor.Document.Length)
			{
				ind = iOffset;
				// Scans backwards, using lexer tokens so that brackets inside strings do not
				// count. A `[` start sets Min. A `]` end met first means the offset lies outside
				// any lookup, so the forward scan is skipped and the result is 0,0.
				while (ind >= 0 && range.Min == -1 && !bFound)
				{
					chr = Editor.Document.Characters[ind];
					langDomain = Editor.LanguageDomain[(int)chr.LanguageIndex];
					if (chr.Text == '[' && langDomain.LexicalTokens[chr.TokenIndex].Key == "LookupStartToken")
						range.Min = ind;
					else if (chr.Text == ']' && langDomain.LexicalTokens[chr.TokenIndex].Key == "LookupEndToken")
					{
						range.Min = 0;
						bFound = true;
					}
					
					if (! bFound)
						ind--;
				}
				// No opening bracket at all gives 0,0.
				if (range.Min == -1)
				{
					range.Min = 0;
					return range;
				}

				ind = iOffset;
				// Scans forwards for the closing `]` that sets Max.
				while (ind < Editor.Document.Length && ! bFound)
				{
					chr = Editor.Document.Characters[ind];
					langDomain = Editor.LanguageDomain[(int)chr.LanguageIndex];
					if (chr.Text == ']' && langDomain.LexicalTokens[chr.TokenIndex].Key == "LookupEndToken")
					{
						range.Max = ind;
						bFound = true;
					}
					
					if (! bFound)
						ind++;
				}
			}
			if (! bFound)
			{
				range.Min = 0;
				range.Max = 0;
			}
			
			return range;
		}

		private string SelectLink() { return SelectLink(-1);}

		private string SelectLink(int iOffset)
		{
			ActiproSoftware.Drawing.Range range = null;
			string ret = "";

			range = GetLinkRange(iOffset);
			// A non-empty link is selected and remembered in `_ArgSelRange` for
			// Editor_SelectionChanged.
			if (range.Length == 0)
			{
				ret = "";
			}
			else
			{
				_bIgnoreSelChanged = true;
				Editor.Document.Selection.StartOffset = range.Min;
				Editor.Document.Selection.EndOffset = range.Max;
				_bIgnoreSelChanged = false;
				ret = Editor.Text.Substring(range.Min, range.Length);
				_bArgSelected = true;
				_ArgSelRange = range;
			}
			Editor.Refresh();
			return (ret);
		}

		private void Selecting(int iOffset)
		{
			ActiproSoftware.Drawing.Range range = null;
			ActiproSoftware.Drawing.Range newRange = null;
			ActiproSoftware.SyntaxEditor.EditorView theView = null;
			bool bReverse = false;
			
			// Widens the current selection to cover any link at the offset and keeps the
			// selection's direction, so a link is never left partly selected.
			newRange = GetLinkRange(iOffset);
			if (newRange.Length > 0) 
			{
				theView = Editor.Document.CurrentView;
				range = new ActiproSoftware.Drawing.Range(theView.Selection.FirstOffset,theView.Selection.LastOffset);
				if (theView.Selection.StartOffset > theView.Selection.EndOffset)
					bReverse = true;
				range.Union(newRange);
				_bIgnoreSelChanged = true;
				if (bReverse)
				{
					theView.Selection.StartOffset = range.Max;
					theView.Selection.EndOffset = range.Min;
				}
				else
				{
					theView.Selection.StartOffset = range.Min;
					theView.Selection.EndOffset = range.Max;
				}
				_bIgnoreSelChanged = false;
			} 
		}

		private ActiproSoftware.Drawing.Range GetLinkRange() { return this.GetLinkRange(-1);}

		private ActiproSoftware.Drawing.Range GetLinkRange(int iOffset)
		{
			ActiproSoftware.SyntaxEditor.Character chr = null;
			ActiproSoftware.SyntaxEditor.SyntaxLanguage langDomain = null;
			ActiproSoftware.Drawing.Range range = new ActiproSoftware.Drawing.Range(0,0);

			if (iOffset == -1)
				iOffset = Editor.Caret.Offset;

			if (iOffset >= 0 && iOffset < Editor.Document.Length)
			{
				// check to see if the selection is on a select token...
				chr = Editor.Document.Characters[iOffset];
				langDomain = Editor.LanguageDomain[(int)chr.LanguageIndex];
				// A `{` or `}` takes the token range of the character next to it, and any other
				// link character takes its own. The range then grows by one on each side to
				// include the braces, with Max clamped to the last character. Outside a link the
				// result is 0,0.
				if (chr.Text == '{' || chr.Text == '}' || langDomain.LexicalStates[chr.StateIndex].Key == "SelectState")
				{
					if (chr.Text == '{')
						range = Editor.Document.GetTokenRange(iOffset+1);
					else if (chr.Text == '}')
						range = Editor.Document.GetTokenRange(iOffset - 1);
					else
						range = Editor.Document.GetTokenRange(iOffset);
					
					// expand the selection to include the brackets
					range.Min -= 1;
					range.Max += 1;
					if (range.Max >= Editor.Text.Length)
						range.Max = Editor.Text.Length-1;
				}
			}
			return range;
		}

		private void SelectArg(int iOffset)
		{
			int asciiVal = 0;
			RenmeLix.Analysis.CharacterRange argRange = new RenmeLix.Analysis.CharacterRange();
			string cur = Editor.Text;
			int iArgNum = 0;

			// Uses the argument number of the token at the offset. A negative number leaves the
			// selection alone.
			_Parser.Parse(cur, false);
			iArgNum = _Parser.GetTokenAt(iOffset).RealArgNum;

			if (iArgNum >= 0)
			{
				argRange = _Parser.GetArgumentRange(iOffset);
				// The argument range of a later argument starts at its comma, so one character is
				// skipped.
				if (iArgNum > 0) // not the first arg.
				{
					// remove the comma
					argRange.First += 1;
					argRange.Length -= 1;
				}
				// eat up preceeding whitespace
				asciiVal = Convert.ToInt32(cur[argRange.First]);
				// Trims space, line feed, form feed and tab from the front and then from the back
				// before selecting the argument.
				while ((asciiVal == 32 || asciiVal == 10 || asciiVal == 12 || asciiVal == 9) && argRange.First < cur.Length-1)
				{
					argRange.First += 1;
					argRange.Length -= 1;
					asciiVal = Convert.ToInt32(cur[argRange.First]);
				}
				
				// eat up trailing whitespace
				asciiVal = Convert.ToInt32(cur[argRange.First + argRange.Length - 1]);
				while ((asciiVal == 32 || asciiVal == 10 || asciiVal == 12 || asciiVal == 9))
				{
					argRange.Length -= 1;
					asciiVal = Convert.ToInt32(cur[argRange.First + argRange.Length - 1]);
				}
				
				// set the selection
				_bIgnoreSelChanged = true;
				Editor.Document.Selection.StartOffset = argRange.First;
				Editor.Document.Selection.EndOffset = argRange.First+argRange.Length;
				_bIgnoreSelChanged = false;
			}
		}

		private void ActivateLink(bool showContextMenu) { ActivateLink(showContextMenu, -1);}
		
		private void ActivateLink(bool showContextMenu, int iOffset)
		{
			MenuItem theItem = null;
			System.Drawing.Point pnt = new System.Drawing.Point();
			int i=0, iArgNum=0;
			string sLink=null, sFunc=null;
			bool bShowOk=false;
			ICVFormulaToken token=null;

			// Clears the recorded function so each activation starts fresh.
			_CurrentFunc = null;
			
			if (Editor.Document.Length > 0)
			{
				if (iOffset == -1)
					iOffset = Editor.Caret.Offset;

				_bOnlyShapes = false;
				// hide all the menu items
				mnuSelectLayer.Visible = false;
				mnuHostShape.Visible = false;
				mnuSelectNew.Visible = false;
				mnuEdit.Visible = false;
				mnuSelectAttribute.Visible = false;
				mnuRemove.Visible = false;
				mnuScript.Visible = false;
				mnuWhereInvalid.Visible = false;
				// A link under the offset is selected as a whole. Otherwise the argument there is
				// selected.
				sLink = SelectLink(iOffset);
				if (sLink.Length == 0)
				{
					SelectArg(iOffset);
					_bFromLink = false;
				}
				else
					_bFromLink = true;


				ICVArgumentInformation arg = null;
				// Inside a function argument, the function's argument information and the link
				// text for that argument number are looked up. Outside one, bShowOk is set.
				sFunc = GetCurrentFunctionName(iOffset);
				if (sFunc.Length > 0)
				{
					token = _Parser.GetTokenAt(iOffset);
					iArgNum = token.RealArgNum;
                    if (iArgNum >= 0)
                    {
                        arg = this.Analysis.FormulaEngine.GetFunction(sFunc).GetArgumentInfo(iArgNum);
                        sLink = GetArgLink(sFunc, iArgNum);
                    }
                    else
                        bShowOk = true;
				}
				else
					bShowOk = true;

				// Outside an argument a `{where}` link shows a disabled entry that tells the user
				// it is misplaced. The link text is then cleared so no action is chosen from it.
				if (bShowOk)
				{
					if (sLink == "{where}")
					{
						mnuWhereInvalid.Visible = true;
						mnuWhereInvalid.Enabled = false;
					}
					sLink = "";
				}

				// Argument information picks the menu by component type. Datasets also allow the
				// host's own shape when the host is an attribute. Other arguments are checked for
				// where-clause and script flags.
				if (arg != null)
				{
					if (arg.ComponentType == ecv_ComponentType.Attribute)
					{
						mnuSelectAttribute.Visible = true;
					}
					else if (arg.ComponentType == ecv_ComponentType.Layer)
					{
						mnuSelectLayer.Visible = true;
					}
					else if (arg.ComponentType == ecv_ComponentType.Dataset)
					{
						mnuSelectLayer.Visible = true;
						if (_HostElementType == ecv_ComponentType.Attribute)
							mnuHostShape.Visible = true;
					}
					else if (arg.WhereClause)
					{
						mnuEdit.Visible = true;
						mnuRemove.Visible = true;
					}
					else if (arg.CustomScript)
					{
						mnuScript.Visible = true;
					}
				}
				else
				{
					// the function doesn't have argument information.
					// handle the stock link types: {custom}
					if (sLink.Length > 0)
					{
						// Without argument information the link text from the insert info picks
						// the entry.
						_CurrentFunc = this.Analysis.FormulaEngine.GetFunction(sFunc);

						// user defined link types
						switch (sLink)
						{
							case "{attribute}":
								mnuSelectAttribute.Visible = true;
								break;
							case "{target}":
								mnuSelectLayer.Visible = true;
								if (_HostElementType == ecv_ComponentType.Attribute)
									mnuHostShape.Visible = true;
								break;
							case "{where}":
								mnuEdit.Visible = true;
								mnuRemove.Visible = true;
								break;
							case "{script}":
								mnuScript.Visible = true;
								break;
							case "{layer}":
								mnuSelectLayer.Visible = true;
								break;
						}
					}
					else
					{
						// With neither, a lookup under the offset offers replacing that lookup.
						sLink = SelectLookup(iOffset);
						if (sLink.Length > 0)
							mnuSelectNew.Visible = true;
					}
				}

				
				_Argument = arg;
				pnt = Control.MousePosition;
				pnt = Editor.PointToClient(pnt);
				
				// store the arg number for using it later in the "where".
				try
				{
					// Stores the offset, function and argument number for the menu actions. Errors
					// while reading them are shown without stopping the menu.
					_iOffset = iOffset;
					_sFunc = GetCurrentFunctionName(iOffset);
					token = _Parser.GetTokenAt(iOffset);
					_iArgNum = token.RealArgNum;
				}
				catch (Exception e)
				{
					RenmeLix.BasicUI.MessageBox.Show(this, e.Message, "Error", 
						MessageBoxButtons.OK, MessageBoxIcon.Error, 
						MessageBoxDefaultButton.Button1, e.StackTrace);
				}

				// A right click shows the menu at the mouse. A left click runs the first visible
				// entry directly.
				if (showContextMenu)
					LinkMenu.Show(Editor, pnt);
				else
				{
					for (i=0;i<LinkMenu.MenuItems.Count;i++)
					{
						theItem = LinkMenu.MenuItems[i];

						if (theItem.Visible)
							break;
					}

					if (theItem != null)
						theItem.PerformClick();
				}
			}
		}
#endregion token processing

		#region Editing containers

		private void RemoveWhereClause()
		{
			RenmeLix.Analysis.CharacterRange targetRange = new RenmeLix.Analysis.CharacterRange();
	
			// Reparses and cuts the stored argument out of the text when its range starts after
			// position 0.
			_Parser.Parse(Editor.Text, false);
			targetRange = _Parser.GetArgumentRange(_iOffset, _iArgNum);

			// remove the where clause
			if (targetRange.First > 0)
			{
				Editor.Document.Text = Editor.Text.Substring(0, targetRange.First) + Editor.Text.Substring(targetRange.First + targetRange.Length);
			}
		}

		private void SelectLayer()
		{
			// Opens a layer lookup and prompts the layers.
			InsertString("[ Layer:");
			PromptLayers();
			_Argument = null;
		}

		private void SelectAttribute()
		{
			string sAttr=null;
			ICollection items = null;
			// Items named by the argument information become full lookups. A network argument with
			// no items gets a warning. Otherwise a dialog picks a calculated attribute, and a full
			// attribute lookup is built from the choice.
			if (_Argument != null)
				items = _Argument.GetValidItems(this.Analysis);
			if (items != null && items.Count > 0)
			{
				InsertString("");
				PromptItems(items, true);
			}
			else
			{
				if (_Argument is CVNetworkAttributeArgumentInformation)
				{
					RenmeLix.BasicUI.MessageBox.Show(this, "This input requires a network cost attribute in a network dataset.  Please add this to your analysis, then finish setting up this formula.",
						"Network Dataset Required", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning);
				}
				else
				{
					SelectCalculatedAttribute sca = new SelectCalculatedAttribute(_FormsMgr);
					if (sca.ShowDialog(_FormsMgr.AppWindow) == DialogResult.OK)
					{
						sAttr = "[ Attribute:" + sca.AttributeLayer + ":" + sca.AttributeName + " ]";
						InsertString(sAttr);
					}
				}
			}
			_Argument = null;
		}

		private void SelectWhere()
		{
			EditWhereConditions ewc = new EditWhereConditions(_FormsMgr);
			string layerName = null;
			string text = null;
			string whereText = null;
			string name = null;
			ArrayList bracketContents = null;
			RenmeLix.Analysis.CharacterRange targetRange = new RenmeLix.Analysis.CharacterRange();

			// Reads the first argument of the function at the stored offset. A where clause needs
			// that argument to be a finished Layer or Attribute lookup.
			_Parser.Parse(Editor.Text, false);
			targetRange = _Parser.GetArgumentRange(_iOffset, 0);
			text = Editor.Text.Substring(targetRange.First, targetRange.Length);

			// A `{` in the argument means its target has not been chosen yet. Missing brackets
			// trigger a check and ask for errors to be fixed first.
			if (text.IndexOf("{") != (-1)) 
				RenmeLix.BasicUI.MessageBox.ShowRes(this, 
					"msg_mustselecttarget", "title_createwhereclause", 
					MessageBoxButtons.OK, MessageBoxIcon.Information);
			else if (text.IndexOf("[") == (-1) || text.IndexOf("]") < 1)
			{
				Verify(false, false);
				RenmeLix.BasicUI.MessageBox.ShowRes(this, 
					"msg_fixerrorsbeforewhere", "title_createwhereclause", 
					MessageBoxButtons.OK, MessageBoxIcon.Information);
			}
			else
			{
				text = text.Substring(text.IndexOf("[") + 1, text.IndexOf("]") - text.IndexOf("[") - 1).Trim();
				// Two lookup parts must start with Layer and three with Attribute. Anything
				// shorter is rejected.
				bracketContents = this.Analysis.FormulaEngine.GetLookupStrings(text, _sHostLayer);
				if (bracketContents.Count < 2 || bracketContents.Count == 2 && 
					Convert.ToString(bracketContents[0]) != "Layer" ||
					bracketContents.Count == 3 && Convert.ToString(bracketContents[0]) != "Attribute")
				{
					Verify(false, false);
					RenmeLix.BasicUI.MessageBox.ShowRes(this, 
						"msg_fixerrorsbeforewhere", "title_createwhereclause", 
						MessageBoxButtons.OK, MessageBoxIcon.Information);
				}
				else
				{
					name = Convert.ToString(bracketContents[0]);
					if (name == "Layer" || name == "Attribute")
					{
						try
						{
							layerName = Convert.ToString(bracketContents[1]);
							// The layer is the second lookup part. If looking it up throws, the
							// outer catch reports a layer that was not found.
							RenmeLix.Analysis.ICVLayer param = this.Analysis.Layers[layerName];
							try
							{
								ewc.ShowRemoveWhereClause = true;
								ewc.LayerName = layerName;
								ewc.HostLayerName = _sHostLayer;
								// The dialog starts from the selected text.
								ewc.WhereString = GetSelectedText();
								if (ewc.ShowDialog(_FormsMgr.AppWindow) == DialogResult.OK)
								{
									whereText = ewc.WhereString;
									// An empty result removes the clause. Otherwise, starting from
									// a link, the result replaces the selected link. Starting from
									// plain text, the result is wrapped in `Where( )`.
									if (whereText.Length == 0)
										RemoveWhereClause();
									else
									if (_bFromLink)
										InsertString(whereText);
									else
										InsertString("Where(" + whereText + " ) ");
								}
							}
							catch (Exception e)
							{
								RenmeLix.BasicUI.MessageBox.Show(this, e.Message, "Error", 
									MessageBoxButtons.OK, MessageBoxIcon.Error, 
									MessageBoxDefaultButton.Button1, e.StackTrace, 400);
							}
						}
						catch
						{
							RenmeLix.BasicUI.MessageBox.Show(this, 
								CVResourceLoader.CreateString("msg_wherelayernotfound", new string[] {layerName}),
								CVResourceLoader.LoadString("title_createwhereclause"), 
								MessageBoxButtons.OK, MessageBoxIcon.Information);
						}
					}
					else
						RenmeLix.BasicUI.MessageBox.ShowRes(this, 
							"msg_whereinvalidlookup", "title_createwhereclause", 
							MessageBoxButtons.OK, MessageBoxIcon.Information);
				}
			}
			_Argument = null;
		}

		private void SelectScript()
		{
			try
			{
				SelectScript ss = new SelectScript(this.Analysis);
				if (ss.ShowDialog(_FormsMgr.AppWindow) == DialogResult.OK)
				{
					// The chosen script name is inserted as a quoted string.
					InsertString("\"" + ss.ScriptName + "\"");
				}
			}
			catch (Exception e)
			{
				RenmeLix.BasicUI.MessageBox.Show(this, "Error selecting script", "Error", 
					MessageBoxButtons.OK, MessageBoxIcon.Error, 
					MessageBoxDefaultButton.Button1, e.Message + Environment.NewLine + Environment.NewLine + e.StackTrace);
			}
			_Argument = null;
		}
		#endregion Targeting and whereting

		#region finder

		/// <summary>
		/// Shows the FindReplace dialog.
		/// </summary>
		private void Find()
		{
				ActiproSoftware.SyntaxEditor.Selection sel = Editor.Document.Selection;
				FindReplace fdr = new FindReplace();
				// Clears error indicators and seeds the search text with the current selection.
				Editor.Document.Indicators.Clear();
				
				fdr.Document = Editor.Document;
				fdr.FindText = Editor.Document.GetSubString(sel.FirstOffset, sel.Length);

			fdr.ShowDialog(_FormsMgr.AppWindow);
		}
		#endregion Finder

		#region text manipulation
		private string GetArgLink(string sFunc, int iArg)
		{
			string info = null; 
			int iComma = 0, iLft = 0;
			int i = 0;
			char chr = '\0';

			// Walks the insert info, counting commas and remembering the last `{`. At a `}` whose
			// comma count equals iArg, the `{...}` text is returned. For example, "{target},
			// {where}" with iArg 1 gives "{where}". No match gives "".
			info = RenmeLix.Utility.CVResourceLoader.GetFunctionInsertInfo(sFunc.ToLower());
			for (i = 0; i < info.Length; i++)
			{
				chr = info[i];
				if (chr == ',')
					iComma++;
				else if (chr == '{')
					iLft = i;
				else if (chr == '}')
				{
					if (iComma == iArg)
						break;
				}
			}
			if (i == info.Length)
				return "";
			return info.Substring(iLft, i - iLft + 1);
		}

		private string GetSelectedText()
		{
			string sText = "";
			if (Editor.Document.Selection.Length > 0)
				sText = Editor.Text.Substring(Editor.Document.Selection.FirstOffset, Editor.Document.Selection.Length);
			return sText;
		}

		private void RemoveIndicator(ActiproSoftware.SyntaxEditor.CompilerErrorIndicator remove)
		{
			// Stores the offset and length of every other indicator, removes all of them from the
			// end, and adds them back.
			ArrayList contents = new ArrayList();
			int index = 0;
			int offset = 0, length = 0;
			ActiproSoftware.SyntaxEditor.CompilerErrorIndicator oldInd = null;
			// loop through the existing inds and cache all their properties, except for the one to remove
			foreach (ActiproSoftware.SyntaxEditor.CompilerErrorIndicator ind in Editor.Document.Indicators)
			{
				oldInd = ind;
				
				if (ind != remove)
				{
					contents.Add(new object[] {ind, ind.Offset, ind.Length} );
				}
			}
			// clear existing inds.
			while (Editor.Document.Indicators.Count > 0)
				Editor.Document.Indicators.Remove(Editor.Document.Indicators[Editor.Document.Indicators.Count-1]);
			// reset the inds from the cache
			foreach (object[] contained in contents)
			{
				oldInd = (ActiproSoftware.SyntaxEditor.CompilerErrorIndicator)contained[0];
				offset = Convert.ToInt32(contained[1]);
				length = Convert.ToInt32(contained[2]);

				index = _ErrorMarkers.IndexOf(oldInd);
				Editor.Document.Indicators.Add(oldInd, offset, length);
				
				_ErrorMarkers[index] = oldInd;
			}
		}
		#endregion heper functions

		private void Editor_MouseMove(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			Point pos = new Point(e.X, e.Y);
			int offset = 0;
			ActiproSoftware.SyntaxEditor.Character chr = null;

			offset = Editor.Document.CurrentView.OffsetFromLocation(pos, ActiproSoftware.SyntaxEditor.LocationToOffsetAlgorithm.Exact);

			if (offset >= 0 && offset < Editor.Document.Length)
			{
				chr = Editor.Document.Characters[offset];
				// Lexical tokens whose key starts with "Select" are links, and they show a hand
				// cursor.
				if (Editor.LanguageDomain[(int)chr.LanguageIndex].LexicalTokens[chr.TokenIndex].Key.StartsWith("Select"))
					Editor.Cursor = Cursors.Hand;
				else
					Editor.Cursor = Cursors.IBeam;
			}
			else
				Editor.Cursor = Cursors.Default;
		}

		#region editor events
		private void Editor_Trigger(object sender, ActiproSoftware.SyntaxEditor.TriggerEventArgs e)
		{
			string trigger = e.Trigger.Key;
			// The language triggers: `[` offers lookup kinds, and the lookup delimiter offers
			// members of the chosen kind.
			switch (trigger)
			{
				case "LookupStartTrigger":
					PromptLookupTypes();
					break;
				case "LookupDelimTrigger":
					PromptLookupMembers();
					break;
			}
		}

		private void Editor_TextChanged(object sender, ActiproSoftware.SyntaxEditor.DocumentModificationEventArgs e)
		{
			// Editor_TextChanging cleared all indicators and shifted the markers, so the ones
			// still valid are drawn again here.
			foreach (CVEditorIndicator indic in _ErrorMarkers)
			{
				if (indic != null && indic.Length > 0)
				{
					Editor.Document.Indicators.Add(new ActiproSoftware.SyntaxEditor.CompilerErrorIndicator(), indic.Start, indic.Length);
				}
			}
			if (! _bIgnoreTextChanged)
			{
				// A link whose closing brace was deleted is removed as a whole, under both flags,
				// and the pending range is then cleared.
				if (_DeleteRange.Length > 0)
				{
					// delete the whole {new} function...
					_bIgnoreSelChanged = true;
					_bIgnoreTextChanged = true;
					Editor.Document.Selection.StartOffset = _DeleteRange.First;
					Editor.Document.Selection.EndOffset = _DeleteRange.First + _DeleteRange.Length;
					InsertString("");
					_bIgnoreTextChanged = false;
					_bIgnoreSelChanged = false;
					
					_DeleteRange.Length = 0;
				}
				
				EnsureFinalLine();

				if (!btnRevert.Enabled)
					btnRevert.Enabled = true;

				// Length above one, because the final line break alone counts as empty.
				if (Editor.Text.Length > 1)
					btnClear.Enabled = true;
				else
					btnClear.Enabled = false;

				// Pushes the snapshot from before this change, takes a new one, and clears redo.
				// Every user edit therefore becomes one undo step.
				if (_PrevState != null)
					AddToUndo(_PrevState);
				_PrevState = GetCurrentState();
				_Redo.Clear();
				EnableUndoRedo();

				// Any non-empty edit disables OK until a check succeeds. A blank formula can be
				// accepted at once.
				if (Editor.Text.Trim().Length > 0)
					btnOK.Enabled = false;
				else
					btnOK.Enabled = true;
				
			}
			
		}

		private void Editor_TextChanging(object sender, ActiproSoftware.SyntaxEditor.DocumentModificationEventArgs e)
		{
			ArrayList inds = new ArrayList();
			int r_starttextchanges;

			// Each marker is moved by the change. The deletion or insertion end is -1 when there
			// was none.
			Editor.Document.Indicators.Clear();

			if (e.Modification.DeletedText.Length > 0)
				r_starttextchanges = e.Modification.DeletionEndOffset;
			else
				r_starttextchanges = -1;

			int r_endtextchanges;

			if (e.Modification.InsertedText.Length > 0)
				r_endtextchanges = e.Modification.InsertionEndOffset;
			else
				r_endtextchanges = -1;


			foreach (CVEditorIndicator theind in _ErrorMarkers)
			{
				if (theind != null)
				{
					theind.Adjust(e.Modification.StartOffset, r_starttextchanges, r_endtextchanges);
					if (theind.Length < 0 || theind.Start < 0)
						inds.Insert(0, theind);
				}
			}

			// A marker pushed before the start, or down to a negative length, is dropped together
			// with its error and its list row. The index is looked up each time so the three lists
			// stay aligned.
			foreach (CVEditorIndicator theind in inds)
			{
				this.lstErrors.Items.RemoveAt(_ErrorMarkers.IndexOf(theind));
				this._Errors.Errors.RemoveAt(_ErrorMarkers.IndexOf(theind));
				this._ErrorMarkers.Remove(theind);
			}
			
			if (_bIgnoreSelChanged)
				return;

			// With a member list open, inserted text ending in `:` or ` to ` asks for the next
			// prompt once the list closes.
			if (_bListOpen)
			{
				if (e.Modification.InsertedText.EndsWith(":") || e.Modification.InsertedText.EndsWith(" to "))
				{
					_bListOpen = false;
					_bPromptLookup = true;
				}
			}

			// Deleting the `}` of a link marks the whole link for removal. The caret moves to the
			// link start and a space is inserted under the flags, and Editor_TextChanged then
			// removes the marked range.
			if (e.Modification.DeletedText == "}")
			{
				ActiproSoftware.SyntaxEditor.Character chr = null;
				ActiproSoftware.SyntaxEditor.SyntaxLanguage langDomain = null;
				ActiproSoftware.Drawing.Range range = null;
				chr = Editor.Document.Characters[e.Modification.StartOffset];
				langDomain = Editor.LanguageDomain[(int)chr.LanguageIndex];

				string token = langDomain.LexicalTokens[chr.TokenIndex].Key;
				if (token == "SelectDefaultToken" || token == "SelectStartToken" || token == "SelectEndToken")
				{
					range = GetLinkRange(e.Modification.StartOffset);
					_bIgnoreSelChanged = true;
					_bIgnoreTextChanged = true;
					_DeleteRange.First = range.Min;
					_DeleteRange.Length = range.Length;
					Editor.Document.Selection.StartOffset = _DeleteRange.First;
					Editor.Document.Selection.EndOffset = _DeleteRange.First;
					Editor.Document.InsertText(" ");
					_bIgnoreTextChanged = false;
					_bIgnoreSelChanged = false;
				}
			}
		}

		
		private void Editor_SelectionChanged(object sender, ActiproSoftware.SyntaxEditor.SelectionEventArgs e)
		{
			if (_bIgnoreSelChanged)
				return;

			int iOffset = 0;
			iOffset = Editor.Caret.Offset;


			_bArgSelected = false;
			// When the caret lands on the start of the link selected last, it moves one character
			// before the link and the stored range is reset, so the link is not selected again.
			if (_ArgSelRange.Min != _ArgSelRange.Max && iOffset == _ArgSelRange.Min)
			{
				_bIgnoreSelChanged = true;
				Editor.Caret.Offset = _ArgSelRange.Min - 1;
				Editor.Document.Selection.StartOffset = Editor.Caret.Offset;
				Editor.Document.Selection.EndOffset = Editor.Caret.Offset;
				_bIgnoreSelChanged = false;
				_ArgSelRange.Min = 0;
				_ArgSelRange.Max = 0;
				return;
			}
			// Otherwise any link at the caret is added to the selection.
			if (iOffset >= 0 && iOffset < Editor.Document.Length)
				Selecting(iOffset);
		}
				
		private void Editor_DoubleClick(object sender, System.EventArgs e)
		{
			// need to get mouse location, and expand the double click to a whole {new...} function.
			int iOffset = 0;
			// A double-click selects the whole token under the mouse.
			Point pnt = Control.MousePosition;
			pnt = Editor.PointToClient(pnt);
			iOffset = Editor.Document.CurrentView.OffsetFromLocation(pnt, ActiproSoftware.SyntaxEditor.LocationToOffsetAlgorithm.Exact);

			SelectToken(iOffset);
		}

		private void Editor_KeyDown(object sender, KeyEventArgs e)
		{
			// Shift with either bracket key, the keys that type `{` and `}` on common layouts, is
			// swallowed so link braces cannot be typed by hand.
			if (e.KeyCode == Keys.OemOpenBrackets && e.Shift)
			{
				e.Handled = true;
				return;
			}
			if (e.KeyCode == Keys.OemCloseBrackets && e.Shift)
			{
				e.Handled = true;
				return;
			}
			// The Ctrl shortcuts run the same find, clipboard, undo and redo steps as the toolbar
			// buttons.
			switch (e.KeyCode)
			{
				case	Keys.F:
					if (e.Control)
						Find();
					break;
				case Keys.X:
					if (e.Control)
						Editor.Document.CurrentView.CutToClipboard();
					break;
				case Keys.C:
					if (e.Control)
						Editor.Document.CurrentView.CopyToClipboard();
					break;
				case Keys.V:
					if (e.Control)
						Editor.Document.CurrentView.PasteFromClipboard();
					break;
				case Keys.Z:
					if (e.Control)
						Undo();
					break;
				case Keys.Y:
					if (e.Control)
						Redo();
					break;
			}
		}

		private void Editor_Enter(object sender, System.EventArgs e)
		{
			// this prevents the "Enter" key from accepting the formula
			this.AcceptButton = null;
			// Esc inside the editor no longer cancels the dialog. Editor_Leave restores both
			// buttons.
			this.CancelButton = null;
		}

		private void Editor_Leave(object sender, System.EventArgs e)
		{
			this.AcceptButton = this.btnOK;
			this.CancelButton = this.btnCancel;
		}
		#endregion Editor events

		protected override void OnKeyDown(KeyEventArgs e)
		{
			// KeyPreview is on, so braces are blocked at form level as well.
			if (e.KeyCode == Keys.OemOpenBrackets && e.Shift ||
				e.KeyCode == Keys.OemCloseBrackets && e.Shift)
			{
				e.Handled = true;
				return;
			}

			base.OnKeyDown (e);
		}

		#region misc events

		
		private void Editor_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			_bMouseDown = true;
		}

		private void Editor_MouseUp(object sender, System.Windows.Forms.MouseEventArgs e)
		{
			int iOffset = 0;
			bool bRight = false;
			Point pnt;
			string sLink;

			// A left click on a link, or any right click, activates link handling at the mouse
			// offset. Only a right click shows the menu.
			if (! _bMouseDown)
				return;

			_bMouseDown = false;
			bRight = e.Button == MouseButtons.Right;

			if (e.Button == MouseButtons.Left || bRight)
			{
				pnt = Control.MousePosition;
				pnt = Editor.PointToClient(pnt);
				iOffset = Editor.Document.CurrentView.OffsetFromLocation(pnt, ActiproSoftware.SyntaxEditor.LocationToOffsetAlgorithm.Exact);
				sLink = SelectLink(iOffset);
				
				if (e.Button == MouseButtons.Right | sLink.Length > 0)
				{
					this.ActivateLink(bRight, iOffset);
				}
			}
		}

		private void MemberList_Closed(object sender, ActiproSoftware.WinUICore.UIPopupCloseEventArgs e)
		{
			((ActiproSoftware.SyntaxEditor.IntelliPromptMemberList)sender).Closed -= new ActiproSoftware.WinUICore.UIPopupCloseEventHandler(this.MemberList_Closed);
			// Each prompt attaches its own Closed handler, so it is detached here. DoEvents lets
			// the list finish closing before the timer schedules the next prompt.
			_bListOpen = false;
			if (_bPromptLookup)
			{
				Application.DoEvents();
				try 
				{
					_PromptTimer.Start();
				}
				catch (Exception ex)
				{
					RenmeLix.BasicUI.MessageBox.Show(this, ex.Message, "Error", 
						MessageBoxButtons.OK, MessageBoxIcon.Warning, 
						MessageBoxDefaultButton.Button1, ex.StackTrace, 400);
				}
				_bPromptLookup = false;

			}
		}


		private void _PromptTimer_Tick(object sender, EventArgs e)
		{
			// One-shot: disabled before prompting.
			_PromptTimer.Enabled = false;
			PromptLookupMembers();
		}

		#endregion

		#region context menu events
		/// <summary>
		/// Inserts the current host shape as the target of an aggregation function
		/// </summary>
		private void mnuHostShape_Click(object sender, System.EventArgs e)
		{
			// Inserts an attribute lookup for the shape field as the target of an aggregate
			// function.
			InsertString("[ Attribute:Shape ]");
		}

		private void mnuEdit_Click(object sender, System.EventArgs e)
		{
			SelectWhere();
		}

		private void mnuAttribute_Click(object sender, System.EventArgs e)
		{
			SelectAttribute();
		}
		private void mnuSelectLayer_Click(object sender, System.EventArgs e)
		{
			SelectLayer();
		}
		/// <summary>
		/// Removes the where clause
		/// </summary>
		private void mnuRemove_Click(object sender, System.EventArgs e)
		{
			RemoveWhereClause();
		}
		/// <summary>
		/// Shows the lookup types list.
		/// </summary>
		private void mnuSelectNew_Click(object sender, System.EventArgs e)
		{
			// Replaces the lookup that ActivateLink selected with nothing, with both handlers held
			// off, then offers the lookup kinds.
			_bIgnoreSelChanged = true;
			_bIgnoreTextChanged = true;
			InsertString("");
			_bIgnoreTextChanged = false;
			_bIgnoreSelChanged = false;
			PromptLookupTypes();
		}
		#endregion

		/// <summary>
		/// Shows the select script dialog.
		/// </summary>
		private void mnuSelectScript_Click(object sender, System.EventArgs e)
		{
			this.SelectScript();
		}

		#region Nested type: EditorState

		/// <summary>
		/// A text and selection snapshot for undo and redo. The selection is stored as a start and
		/// a length.
		/// </summary>
		private class EditorState
		{
			public string Text;
			public int SelectionStart;
			public int SelectionLength;
			public EditorState (string sText, int iSelStart, int iSelLength)
			{
				Text = sText;
				SelectionStart = iSelStart;
				SelectionLength = iSelLength;
			}
		}

		#endregion

		#region Nested type: PromptLookupMembersDelegate

		/// <summary>
		/// Prompts for members of a {lookup}
		/// </summary>
		public delegate void PromptLookupMembersDelegate();
#endregion
	}
}
