using System;
using System.Drawing;
using System.Windows.Forms;
using RenmeLix.Utility;

namespace RenmeLix.BasicUI
{
	/// <summary>
	/// Base of the suite's plain forms: the suite icon and background colour, the logo in the top
	/// right corner (pctLogo) and a help button (btnHelp). A derived form places both in its own
	/// InitializeComponent and handles btnHelp.Click.
	/// </summary>
	public class CVBasicForm : System.Windows.Forms.Form
	{
		protected internal System.Windows.Forms.PictureBox pctLogo;
		protected internal System.Windows.Forms.Button btnHelp;

		public CVBasicForm()
		{
			this.pctLogo = new System.Windows.Forms.PictureBox();
			this.btnHelp = new System.Windows.Forms.Button();
			((System.ComponentModel.ISupportInitialize)(this.pctLogo)).BeginInit();
			this.SuspendLayout();
			// 
			// pctLogo
			// 
			this.pctLogo.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
			this.pctLogo.Image = CVResourceLoader.LoadBitmap("45x45.gif");
			this.pctLogo.Name = "pctLogo";
			this.pctLogo.Size = new System.Drawing.Size(45, 45);
			this.pctLogo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage;
			this.pctLogo.TabStop = false;
			// 
			// btnHelp
			// 
			this.btnHelp.Image = CVResourceLoader.LoadBitmap("Help-16.gif");
			this.btnHelp.Name = "btnHelp";
			this.btnHelp.Size = new System.Drawing.Size(24, 23);
			// 
			// CVBasicForm
			// 
			this.BackColor = CVResourceLoader.GetColor("formbg");
			this.Icon = CVResourceLoader.LoadIcon("CV.ico");
			this.Controls.Add(this.pctLogo);
			this.Controls.Add(this.btnHelp);
			((System.ComponentModel.ISupportInitialize)(this.pctLogo)).EndInit();
			this.ResumeLayout(false);
		}
	}
}
