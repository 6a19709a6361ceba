using System;
using System.Linq;
using System.Windows.Forms;

namespace RenmeLix.BasicUI.Tests
{
	/// <summary>
	/// Drives a modal dialog from inside its own message loop: once a visible form of the type is open,
	/// the action runs on it (clicking its buttons, filling its boxes).
	/// </summary>
	internal static class DialogDriver
	{
		public static void WhenShown<T>(Action<T> act) where T : Form
		{
			Timer timer = new Timer { Interval = 50 };
			DateTime give_up = DateTime.Now.AddSeconds(10);
			timer.Tick += (s, e) =>
			{
				T form = Application.OpenForms.OfType<T>().FirstOrDefault(f => f.Visible);
				if (form == null && DateTime.Now < give_up) return;
				timer.Stop();
				timer.Dispose();
				if (form != null) act(form);
			};
			timer.Start();
		}

		public static void WhenShownWhere(Func<Form, bool> which, Action<Form> act)
		{
			Timer timer = new Timer { Interval = 50 };
			DateTime give_up = DateTime.Now.AddSeconds(10);
			timer.Tick += (s, e) =>
			{
				Form form = Application.OpenForms.Cast<Form>().FirstOrDefault(f => f.Visible && which(f));
				if (form == null && DateTime.Now < give_up) return;
				timer.Stop();
				timer.Dispose();
				if (form != null) act(form);
			};
			timer.Start();
		}

		/// <summary>
		/// Answers mono's file dialog: types the file into its file name box and clicks Open.
		/// </summary>
		public static void AnswerFileDialog(Form dialog, string file)
		{
			ComboBox name = dialog.Controls.OfType<ComboBox>().First(c => c.GetType() == typeof(ComboBox) && c.Text == System.IO.Path.GetFileName(file));
			name.Text = file;
			dialog.Controls.OfType<Button>().First(b => b.Text == "Open").PerformClick();
		}

		public static C Find<C>(Control parent, string name) where C : Control
		{
			return (C)parent.Controls.Find(name, true).Single();
		}

		public static void Click(Control parent, string name)
		{
			Find<Button>(parent, name).PerformClick();
		}
	}
}
