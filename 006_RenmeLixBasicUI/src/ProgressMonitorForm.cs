using System;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;
using RenmeLix.Utility;

namespace RenmeLix.ProgressMonitor
{
	/// <summary>
	/// The suite's own progress window for long jobs: a message, a bar for the current step, an
	/// optional bar for the overall job and an optional Cancel button. One window serves the whole
	/// program (Instance); a job that may run inside another job saves the window's state with Push
	/// and gives it back with Pop.
	/// </summary>
	public class ProgressMonitorForm : System.Windows.Forms.Form
	{
		private static ProgressMonitorForm _Instance;
		private static Stack<State> _Stack = new Stack<State>();

		internal System.Windows.Forms.Label lblMessage;
		internal System.Windows.Forms.ProgressBar pbStep;
		internal System.Windows.Forms.ProgressBar pbOverall;
		internal System.Windows.Forms.Button btnCancel;

		private bool _bCancelled = false;

		private class State
		{
			public string Title, Message;
			public int StepValue, MaxStepValue, OverallValue, MaxOverallValue;
			public bool ShowOverall, ShowCancel, CancelEnabled, Visible;
		}

		/// <summary>
		/// The program's progress window, created on first use.
		/// </summary>
		public static ProgressMonitorForm Instance
		{
			get
			{
				if (_Instance == null || _Instance.IsDisposed)
				{
					_Instance = new ProgressMonitorForm();
				}
				return _Instance;
			}
		}

		/// <summary>
		/// Saves the state of the window so a nested job can use it, and returns it.
		/// </summary>
		public static ProgressMonitorForm Push()
		{
			ProgressMonitorForm f = Instance;
			_Stack.Push(new State
			{
				Title = f.Title, Message = f.Message,
				StepValue = f.StepValue, MaxStepValue = f.MaxStepValue,
				OverallValue = f.OverallValue, MaxOverallValue = f.MaxOverallValue,
				ShowOverall = f.ShowOverallValue, ShowCancel = f.ShowCancelButton,
				CancelEnabled = f.CancelButtonEnabled, Visible = f.Visible
			});
			return f;
		}

		/// <summary>
		/// Gives the window back the state saved by the matching Push.
		/// </summary>
		public static void Pop()
		{
			if (_Stack.Count == 0)
			{
				return;
			}
			State s = _Stack.Pop();
			ProgressMonitorForm f = Instance;
			f.Title = s.Title;
			f.Message = s.Message;
			f.MaxStepValue = s.MaxStepValue;
			f.StepValue = s.StepValue;
			f.MaxOverallValue = s.MaxOverallValue;
			f.OverallValue = s.OverallValue;
			f.ShowOverallValue = s.ShowOverall;
			f.ShowCancelButton = s.ShowCancel;
			f.CancelButtonEnabled = s.CancelEnabled;
			if (s.Visible && !f.Visible)
			{
				f.Show(null);
			}
			else if (!s.Visible && f.Visible)
			{
				f.Hide();
			}
		}

		public ProgressMonitorForm()
		{
			InitializeComponent();
			Icon = CVResourceLoader.LoadIcon("CV.ico");
			BackColor = CVResourceLoader.GetColor("formbg");
			btnCancel.Text = CVResourceLoader.LoadString("str_cancel");
			Reset();
		}

		private void InitializeComponent()
		{
			this.lblMessage = new System.Windows.Forms.Label();
			this.pbStep = new System.Windows.Forms.ProgressBar();
			this.pbOverall = new System.Windows.Forms.ProgressBar();
			this.btnCancel = new System.Windows.Forms.Button();
			this.SuspendLayout();
			// 
			// lblMessage
			// 
			this.lblMessage.Location = new System.Drawing.Point(10, 10);
			this.lblMessage.Name = "lblMessage";
			this.lblMessage.Size = new System.Drawing.Size(380, 32);
			// 
			// pbStep
			// 
			this.pbStep.Location = new System.Drawing.Point(10, 46);
			this.pbStep.Name = "pbStep";
			this.pbStep.Size = new System.Drawing.Size(380, 18);
			// 
			// pbOverall
			// 
			this.pbOverall.Location = new System.Drawing.Point(10, 70);
			this.pbOverall.Name = "pbOverall";
			this.pbOverall.Size = new System.Drawing.Size(380, 18);
			// 
			// btnCancel
			// 
			this.btnCancel.Location = new System.Drawing.Point(315, 96);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Size = new System.Drawing.Size(75, 23);
			this.btnCancel.Text = "Cancel";
			this.btnCancel.Click += new System.EventHandler(this.btnCancel_Click);
			// 
			// ProgressMonitorForm
			// 
			this.ClientSize = new System.Drawing.Size(400, 128);
			this.ControlBox = false;
			this.Controls.Add(this.lblMessage);
			this.Controls.Add(this.pbStep);
			this.Controls.Add(this.pbOverall);
			this.Controls.Add(this.btnCancel);
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "ProgressMonitorForm";
			this.ShowInTaskbar = false;
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
			this.ResumeLayout(false);
		}

		/// <summary>
		/// Back to an empty message, empty bars, no overall bar, no Cancel button and not cancelled.
		/// </summary>
		public void Reset()
		{
			Title = "";
			Message = "";
			pbStep.Minimum = 0;
			pbStep.Maximum = 100;
			pbStep.Value = 0;
			pbOverall.Minimum = 0;
			pbOverall.Maximum = 100;
			pbOverall.Value = 0;
			ShowOverallValue = false;
			ShowCancelButton = false;
			CancelButtonEnabled = true;
			_bCancelled = false;
		}

		public string Title
		{
			get { return Text; }
			set { Text = value; Refresh(); }
		}

		public string Message
		{
			get { return lblMessage.Text; }
			set
			{
				lblMessage.Text = value;
				Refresh();
				Application.DoEvents();
			}
		}

		public int StepValue
		{
			get { return pbStep.Value; }
			set
			{
				pbStep.Value = Math.Max(pbStep.Minimum, Math.Min(pbStep.Maximum, value));
				Application.DoEvents();
			}
		}

		public int MaxStepValue
		{
			get { return pbStep.Maximum; }
			set
			{
				pbStep.Maximum = Math.Max(value, 0);
				if (pbStep.Value > pbStep.Maximum) pbStep.Value = pbStep.Maximum;
			}
		}

		public int OverallValue
		{
			get { return pbOverall.Value; }
			set
			{
				pbOverall.Value = Math.Max(pbOverall.Minimum, Math.Min(pbOverall.Maximum, value));
				Application.DoEvents();
			}
		}

		public int MaxOverallValue
		{
			get { return pbOverall.Maximum; }
			set
			{
				pbOverall.Maximum = Math.Max(value, 0);
				if (pbOverall.Value > pbOverall.Maximum) pbOverall.Value = pbOverall.Maximum;
			}
		}

		public bool ShowOverallValue
		{
			get { return pbOverall.Visible; }
			set { pbOverall.Visible = value; }
		}

		public bool ShowCancelButton
		{
			get { return btnCancel.Visible; }
			set { btnCancel.Visible = value; }
		}

		public bool CancelButtonEnabled
		{
			get { return btnCancel.Enabled; }
			set { btnCancel.Enabled = value; }
		}

		/// <summary>
		/// True once the user has clicked Cancel, until Reset or a caller clears it. Reading it lets a waiting
		/// click arrive.
		/// </summary>
		public bool Cancelled
		{
			get
			{
				Application.DoEvents();
				return _bCancelled;
			}
			set { _bCancelled = value; }
		}

		private void btnCancel_Click(object sender, EventArgs e)
		{
			_bCancelled = true;
		}

		/// <summary>
		/// Shows the window (not modal) over owner, or on its own when owner is null.
		/// </summary>
		public void Show(IWin32Window owner)
		{
			if (owner == null || owner == this)
			{
				base.Show();
			}
			else
			{
				base.Show(owner);
			}
			Refresh();
			Application.DoEvents();
		}

		public void Hide(IWin32Window owner)
		{
			Hide();
		}

		public void SetAsForegroundWindow()
		{
			if (Visible)
			{
				BringToFront();
				Activate();
			}
		}
	}
}
