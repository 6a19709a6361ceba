namespace RenmeLix.BasicUI
{
	partial class MessageBox
	{
		private System.ComponentModel.IContainer components = null;

		protected override void Dispose(bool disposing)
		{
			if (disposing && (components != null))
			{
				components.Dispose();
			}
			base.Dispose(disposing);
		}

		internal System.Windows.Forms.Button btnDetails;
		internal System.Windows.Forms.Button btn1;
		internal System.Windows.Forms.Button btn2;
		internal System.Windows.Forms.Button btn3;
		internal System.Windows.Forms.Button btn4;
		internal System.Windows.Forms.Button btn5;
		internal System.Windows.Forms.Button btn6;
		internal System.Windows.Forms.Button btn7;
		internal System.Windows.Forms.Button btn8;
		internal System.Windows.Forms.Button btn9;
		internal System.Windows.Forms.Button btn10;
		internal System.Windows.Forms.PictureBox imgImage;
		internal System.Windows.Forms.GroupBox grpDetails;
		internal System.Windows.Forms.TextBox txtDetails;
		internal System.Windows.Forms.TextBox lblMessage;

		#region Windows Form Designer generated code
		private void InitializeComponent()
		{
			this.btnDetails = new System.Windows.Forms.Button();
			this.btn1 = new System.Windows.Forms.Button();
			this.btn2 = new System.Windows.Forms.Button();
			this.btn3 = new System.Windows.Forms.Button();
			this.btn4 = new System.Windows.Forms.Button();
			this.btn5 = new System.Windows.Forms.Button();
			this.btn6 = new System.Windows.Forms.Button();
			this.btn7 = new System.Windows.Forms.Button();
			this.btn8 = new System.Windows.Forms.Button();
			this.btn9 = new System.Windows.Forms.Button();
			this.btn10 = new System.Windows.Forms.Button();
			this.imgImage = new System.Windows.Forms.PictureBox();
			this.grpDetails = new System.Windows.Forms.GroupBox();
			this.txtDetails = new System.Windows.Forms.TextBox();
			this.lblMessage = new System.Windows.Forms.TextBox();
			this.grpDetails.SuspendLayout();
			this.SuspendLayout();
			// 
			// btnDetails
			// 
			this.btnDetails.Location = new System.Drawing.Point(325, 125);
			this.btnDetails.Name = "btnDetails";
			this.btnDetails.Size = new System.Drawing.Size(75, 25);
			this.btnDetails.TabIndex = 10;
			this.btnDetails.Text = "&Details >>";
			this.btnDetails.Visible = false;
			this.btnDetails.Click += new System.EventHandler(this.btnDetails_Click);
			// 
			// btn1 .. btn10
			// 
			System.Windows.Forms.Button[] buttons = { btn1, btn2, btn3, btn4, btn5, btn6, btn7, btn8, btn9, btn10 };
			for (int i = 0; i < buttons.Length; i++)
			{
				buttons[i].Location = new System.Drawing.Point(5, 120 + 35 * i);
				buttons[i].Name = "btn" + (i + 1);
				buttons[i].Size = new System.Drawing.Size(80, 25);
				buttons[i].TabIndex = i;
				buttons[i].Text = "btn" + (i + 1);
				buttons[i].Visible = false;
				buttons[i].Click += new System.EventHandler(this.btn_Click);
			}
			// 
			// imgImage
			// 
			this.imgImage.Location = new System.Drawing.Point(10, 10);
			this.imgImage.Name = "imgImage";
			this.imgImage.Size = new System.Drawing.Size(75, 105);
			this.imgImage.TabIndex = 16;
			this.imgImage.TabStop = false;
			// 
			// grpDetails
			// 
			this.grpDetails.Controls.Add(this.txtDetails);
			this.grpDetails.Location = new System.Drawing.Point(10, 185);
			this.grpDetails.Name = "grpDetails";
			this.grpDetails.Size = new System.Drawing.Size(385, 150);
			this.grpDetails.TabIndex = 28;
			this.grpDetails.TabStop = false;
			this.grpDetails.Text = "Details";
			this.grpDetails.Visible = false;
			// 
			// txtDetails
			// 
			this.txtDetails.Location = new System.Drawing.Point(5, 20);
			this.txtDetails.Multiline = true;
			this.txtDetails.Name = "txtDetails";
			this.txtDetails.ReadOnly = true;
			this.txtDetails.ScrollBars = System.Windows.Forms.ScrollBars.Vertical;
			this.txtDetails.Size = new System.Drawing.Size(375, 125);
			this.txtDetails.TabIndex = 15;
			this.txtDetails.TabStop = false;
			this.txtDetails.Text = "";
			// 
			// lblMessage
			// 
			this.lblMessage.BorderStyle = System.Windows.Forms.BorderStyle.None;
			this.lblMessage.Location = new System.Drawing.Point(90, 10);
			this.lblMessage.Multiline = true;
			this.lblMessage.Name = "lblMessage";
			this.lblMessage.ReadOnly = true;
			this.lblMessage.Size = new System.Drawing.Size(335, 100);
			this.lblMessage.TabIndex = 30;
			this.lblMessage.TabStop = false;
			this.lblMessage.Text = "";
			this.lblMessage.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
			// 
			// MessageBox
			// 
			this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
			this.ClientSize = new System.Drawing.Size(440, 454);
			this.Controls.Add(this.lblMessage);
			this.Controls.Add(this.imgImage);
			this.Controls.Add(this.grpDetails);
			this.Controls.AddRange(buttons);
			this.Controls.Add(this.btnDetails);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "MessageBox";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.Text = "MessageBox";
			this.TopMost = true;
			this.Resize += new System.EventHandler(this.MessageBox_Resize);
			this.grpDetails.ResumeLayout(false);
			this.ResumeLayout(false);
		}
		#endregion
	}
}
