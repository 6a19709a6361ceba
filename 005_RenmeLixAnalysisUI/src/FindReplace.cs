/*
 * Shows a find-and-replace dialog that takes search text, replacement text and two match flags
 * from its controls and passes them to the editor document's FindReplace service when a button is
 * pressed. Each action returns at once if the find box is empty. Otherwise it builds a fresh
 * options object through GetFindReplaceOptions, so the dialog keeps no search state outside its
 * controls. The caller must assign Document before any action runs, because every action uses it
 * directly. Replace All and Mark All report their match count in a message box, while Find Next
 * and Replace show nothing.
 */
using System.Windows.Forms;
using ActiproSoftware.SyntaxEditor;
using RenmeLix.BasicUI;
using RenmeLix.Utility;
using MessageBoxButtons = System.Windows.Forms.MessageBoxButtons;
using MessageBoxIcon = System.Windows.Forms.MessageBoxIcon;

namespace RenmeLix.AnalysisUI
{
	/// <summary>
	/// Find and replace dialog for a syntax editor document.
	/// </summary>
	public class FindReplace : Form
	{
		#region Class Data

		/// <summary>
		/// Target of every search action; it stays null until a caller assigns the Document
		/// property.
		/// </summary>
		private Document _Document = null;

		#endregion

		#region Windows Form Designer generated code
		
		private System.Windows.Forms.Label lblReplace;
		private System.Windows.Forms.Label lblFind;
		private System.Windows.Forms.TextBox txtReplace;
		private System.Windows.Forms.Button btnClose;
		private System.Windows.Forms.Button btnMarkAll;
		private System.Windows.Forms.Button btnReplaceAll;
		private System.Windows.Forms.Button btnReplace;
		private System.Windows.Forms.CheckBox chkMatchWholeWord;
		private System.Windows.Forms.CheckBox chkMatchCase;
		private System.Windows.Forms.Button btnFind;
		private System.Windows.Forms.TextBox txtFind;			
		
		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components = null;

		#endregion
		#region Contructors

		/// <summary>
		/// Constructor
		/// </summary>
		public FindReplace()
		{
			InitializeComponent();

			// Must follow InitializeComponent, because it writes to the controls created there and
			// overwrites their designer text with localized resources.
			Initialize();
		}

		#endregion
		
		#region Dispose

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			// Components are released only on an explicit dispose, not on a finalizer pass.
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}
		
		#endregion

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			this.lblReplace = new System.Windows.Forms.Label();
			this.lblFind = new System.Windows.Forms.Label();
			this.txtReplace = new System.Windows.Forms.TextBox();
			this.btnClose = new System.Windows.Forms.Button();
			this.btnMarkAll = new System.Windows.Forms.Button();
			this.btnReplaceAll = new System.Windows.Forms.Button();
			this.btnReplace = new System.Windows.Forms.Button();
			this.chkMatchWholeWord = new System.Windows.Forms.CheckBox();
			this.chkMatchCase = new System.Windows.Forms.CheckBox();
			this.btnFind = new System.Windows.Forms.Button();
			this.txtFind = new System.Windows.Forms.TextBox();
			this.SuspendLayout();
			// 
			// lblReplace
			// 
			this.lblReplace.Location = new System.Drawing.Point(8, 38);
			this.lblReplace.Name = "lblReplace";
			this.lblReplace.Size = new System.Drawing.Size(72, 13);
			this.lblReplace.TabIndex = 101;
			this.lblReplace.Text = "Replace with:";
			// 
			// lblFind
			// 
			this.lblFind.Location = new System.Drawing.Point(8, 12);
			this.lblFind.Name = "lblFind";
			this.lblFind.Size = new System.Drawing.Size(56, 13);
			this.lblFind.TabIndex = 100;
			this.lblFind.Text = "Find what:";
			// 
			// txtReplace
			// 
			this.txtReplace.Location = new System.Drawing.Point(102, 34);
			this.txtReplace.Name = "txtReplace";
			this.txtReplace.Size = new System.Drawing.Size(269, 20);
			this.txtReplace.TabIndex = 1;
			this.txtReplace.Text = "";
			// 
			// btnClose
			// 
			this.btnClose.BackColor = System.Drawing.SystemColors.Control;
			this.btnClose.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnClose.Location = new System.Drawing.Point(378, 116);
			this.btnClose.Name = "btnClose";
			this.btnClose.TabIndex = 8;
			this.btnClose.Text = "Close";
			// 
			// btnMarkAll
			// 
			this.btnMarkAll.BackColor = System.Drawing.SystemColors.Control;
			this.btnMarkAll.Location = new System.Drawing.Point(378, 90);
			this.btnMarkAll.Name = "btnMarkAll";
			this.btnMarkAll.TabIndex = 7;
			this.btnMarkAll.Text = "&Mark All";
			// 
			// btnReplaceAll
			// 
			this.btnReplaceAll.BackColor = System.Drawing.SystemColors.Control;
			this.btnReplaceAll.Location = new System.Drawing.Point(378, 62);
			this.btnReplaceAll.Name = "btnReplaceAll";
			this.btnReplaceAll.TabIndex = 6;
			this.btnReplaceAll.Text = "Replace &All";
			// 
			// btnReplace
			// 
			this.btnReplace.BackColor = System.Drawing.SystemColors.Control;
			this.btnReplace.Location = new System.Drawing.Point(378, 36);
			this.btnReplace.Name = "btnReplace";
			this.btnReplace.TabIndex = 5;
			this.btnReplace.Text = "&Replace";
			// 
			// chkMatchWholeWord
			// 
			this.chkMatchWholeWord.Location = new System.Drawing.Point(12, 82);
			this.chkMatchWholeWord.Name = "chkMatchWholeWord";
			this.chkMatchWholeWord.Size = new System.Drawing.Size(260, 24);
			this.chkMatchWholeWord.TabIndex = 3;
			this.chkMatchWholeWord.Text = "Match whole word";
			// 
			// chkMatchCase
			// 
			this.chkMatchCase.Location = new System.Drawing.Point(12, 62);
			this.chkMatchCase.Name = "chkMatchCase";
			this.chkMatchCase.Size = new System.Drawing.Size(260, 24);
			this.chkMatchCase.TabIndex = 2;
			this.chkMatchCase.Text = "Match case";
			// 
			// btnFind
			// 
			this.btnFind.BackColor = System.Drawing.SystemColors.Control;
			this.btnFind.Location = new System.Drawing.Point(378, 10);
			this.btnFind.Name = "btnFind";
			this.btnFind.TabIndex = 4;
			this.btnFind.Text = "&Find Next";
			// 
			// txtFind
			// 
			this.txtFind.Location = new System.Drawing.Point(102, 10);
			this.txtFind.Name = "txtFind";
			this.txtFind.Size = new System.Drawing.Size(269, 20);
			this.txtFind.TabIndex = 0;
			this.txtFind.Text = "";
			// 
			// FindReplace
			// 
			this.AcceptButton = this.btnFind;
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.CancelButton = this.btnClose;
			this.ClientSize = new System.Drawing.Size(460, 148);
			this.Controls.Add(this.lblReplace);
			this.Controls.Add(this.lblFind);
			this.Controls.Add(this.txtReplace);
			this.Controls.Add(this.txtFind);
			this.Controls.Add(this.btnClose);
			this.Controls.Add(this.btnMarkAll);
			this.Controls.Add(this.btnReplaceAll);
			this.Controls.Add(this.btnReplace);
			this.Controls.Add(this.chkMatchWholeWord);
			this.Controls.Add(this.chkMatchCase);
			this.Controls.Add(this.btnFind);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "FindReplace";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Text = "FindReplace";
			this.ResumeLayout(false);
			this.btnFind.Click += new System.EventHandler(this.btnFind_Click);
			this.btnReplace.Click += new System.EventHandler(this.btnReplace_Click);
			this.btnReplaceAll.Click += new System.EventHandler(this.btnReplaceAll_Click);
			this.btnMarkAll.Click += new System.EventHandler(this.btnMarkAll_Click);
			this.btnClose.Click += new System.EventHandler(this.btnClose_Click);
		}
		#endregion

		#region Initialize

		/// <summary>
		/// Initialize form
		/// </summary>
		private void Initialize()
		{
			// Color, icon and every caption come from resources, so the designer strings above are
			// only placeholders at design time.
			BackColor = CVResourceLoader.GetColor("formbg");
			Icon = CVResourceLoader.LoadIcon("CV.ico");

			Text = CVResourceLoader.LoadString("title_findreplace");
			btnFind.Text = CVResourceLoader.LoadString("btn_findnext");
			btnReplace.Text = CVResourceLoader.LoadString("btn_replace");
			btnReplaceAll.Text = CVResourceLoader.LoadString("btn_replaceall");
			btnMarkAll.Text = CVResourceLoader.LoadString("btn_markall");
			btnClose.Text = CVResourceLoader.LoadString("btn_close");

			lblFind.Text = CVResourceLoader.LoadString("str_findwhat");
			lblReplace.Text = CVResourceLoader.LoadString("str_replacewith");
			chkMatchCase.Text = CVResourceLoader.LoadString("str_matchcase");
			chkMatchWholeWord.Text = CVResourceLoader.LoadString("str_matchword");
		}

		#endregion
		
		#region Public members
		/// <summary>
		/// Document to search in
		/// </summary>
		public Document Document
		{
			get { return _Document; }
			set { _Document = value; }
		}

		/// <summary>
		/// Text to find
		/// </summary>
		public string FindText
		{
			get { return txtFind.Text; } 
			set 
			{ 
				txtFind.Text = value;
				// Selecting all of the text and then focusing the box lets the user type over a
				// preset search term straight away.
				txtFind.SelectAll();
				txtFind.Select();
			}
		}
		#endregion

		#region Private methods

		/// <summary>
		/// Find
		/// </summary>
		private void Find()
		{
			// With an empty search term, Find Next does nothing and gives no feedback; the same
			// guard opens Replace, Replace All and Mark All.
			if(txtFind.Text.Length == 0) return;

			FindReplaceOptions options = null;
			options = GetFindReplaceOptions();

			_Document.FindReplace.Find( options );			
		}

		/// <summary>
		/// Replace
		/// </summary>
		private void Replace()
		{
			if(txtFind.Text.Length == 0) return;

			FindReplaceOptions options = null;
			options = GetFindReplaceOptions();

			_Document.FindReplace.Replace( options );			
		}
		
		/// <summary>
		/// Replace all
		/// </summary>
		private void ReplaceAll()
		{
			if(txtFind.Text.Length == 0) 
				return;

			FindReplaceOptions options = null;
			FindReplaceResultSet resultSet = null;
			string message = null;

			options = GetFindReplaceOptions();
			resultSet = _Document.FindReplace.ReplaceAll( options );

			// The result count picks the message. For example, 0 gives the no-matches text, while
			// 3 passes "3" as the single argument formatted into msg_itemsreplaced.
			if(resultSet.Count == 0)
				message = CVResourceLoader.LoadString("msg_nomatchesfound");				
			else
				message = CVResourceLoader.CreateString("msg_itemsreplaced", new string[]{System.Convert.ToString(resultSet.Count)});
			
			// Passing this form as owner keeps the report dialog in front of the find dialog.
			RenmeLix.BasicUI.MessageBox.Show(this, message, CVResourceLoader.LoadString("title_replaceresults"), MessageBoxButtons.OK, MessageBoxIcon.Information);
		}
		
		/// <summary>
		/// Mark all
		/// </summary>
		private void MarkAll()
		{
			if(txtFind.Text.Length == 0) 
				return;

			FindReplaceOptions options = null;
			FindReplaceResultSet resultSet = null;
			string message = null;

			options = GetFindReplaceOptions();
			resultSet = _Document.FindReplace.MarkAll( options );

			// Same count-to-message choice as ReplaceAll, but it uses the marked-items string and
			// its own title.
			if(resultSet.Count == 0)
				message = CVResourceLoader.LoadString("msg_nomatchesfound");				
			else
				message = CVResourceLoader.CreateString("msg_itemsmarked", new string[]{System.Convert.ToString(resultSet.Count)});
			
			RenmeLix.BasicUI.MessageBox.Show(this, message, CVResourceLoader.LoadString("title_markresults"), MessageBoxButtons.OK, MessageBoxIcon.Information);			

		}		

		/// <summary>
		/// Returns a find/replace options object from this dialog's state.
		/// </summary>
		private FindReplaceOptions GetFindReplaceOptions()
		{
			// A new object is built for every click, so changes to the checkboxes or either text
			// box take effect on the next action. ChangeSelection is always true, and the replace
			// text is included even for Find and Mark All.
			return new FindReplaceOptions()
			{
				FindText = txtFind.Text,
				ChangeSelection = true,
				MatchCase = chkMatchCase.Checked,
				MatchWholeWord = chkMatchWholeWord.Checked,
				ReplaceText = txtReplace.Text	
			};
		}

		#endregion
		
		#region Private control handlers

		/// <summary>
		/// Find a match
		/// </summary>
		private void btnFind_Click(object sender, System.EventArgs e)
		{
			Find();
		}

		/// <summary>
		/// Replace a match
		/// </summary>
		private void btnReplace_Click(object sender, System.EventArgs e)
		{
			Replace();
		}
		
		/// <summary>
		/// Find and replace all matches
		/// </summary>
		private void btnReplaceAll_Click(object sender, System.EventArgs e)
		{
			ReplaceAll();
		}

		/// <summary>
		/// Mark all matches
		/// </summary>
		private void btnMarkAll_Click(object sender, System.EventArgs e)
		{
			MarkAll();
		}

		/// <summary>
		/// Close the form
		/// </summary>
		private void btnClose_Click(object sender, System.EventArgs e)
		{
			// Escape reaches this handler too, because btnClose is the form's CancelButton and
			// carries DialogResult Cancel.
			Close();
		}

		#endregion

		# region Base class overrides

		/// <summary>
		/// Occurs after form has been loaded and shown
		/// </summary>
		protected override void OnLoad(System.EventArgs e)
		{
			base.OnLoad(e);

			// Runs when the form loads and does the same thing the FindReplace setter does, so any
			// prefilled text is focused and selected when the dialog opens.
			txtFind.Select();
			txtFind.SelectAll();
		}

		#endregion
	}
}
