/*
 * Tests the modeless progress UI: the ProgressBar singleton with its ProgressDialogForm, the
 * stacked ProgressMonitorForm, the WaitCursor counter and ColorSchemeCombo. None of these block,
 * so the tests call them directly and use DialogDriver only to find and click controls. These
 * objects are static or singletons that outlive a test. Each test therefore hides what it showed
 * in finally, or resets state first, so the next test starts clean.
 */
using System;
using System.Linq;
using System.Windows.Forms;
using ESRI.ArcGIS.Framework;
using RenmeLix.ProgressMonitor;
using Xunit;
using static RenmeLix.BasicUI.Tests.DialogDriver;

namespace RenmeLix.BasicUI.Tests
{
	public class ProgressBarTests
	{
		private static ProgressDialogForm OpenDialog()
		{
			// Single fails if no bar is visible or if more than one is, which relies on every test
			// hiding its bar.
			return Application.OpenForms.OfType<ProgressDialogForm>().Single(f => f.Visible);
		}

		[Fact]
		public void IncrementsAndHides()
		{
			ProgressBar.ShowProgressBar("Import", "Copying layers", 0, 10, false, true);
			try
			{
				ProgressBar.Instance.Increment("roads");
				ProgressBar.Instance.Increment("parcels");
				// Two increments from a minimum of 0 give 2, and Status keeps only the last text.
				Assert.Equal(2, ProgressBar.Instance.Value);
				Assert.Equal("parcels", ProgressBar.Instance.Status);
				Assert.Equal("Import", OpenDialog().Text);
				Assert.True(ProgressBar.Instance.Continue());
				Assert.True(ProgressBar.IsOpen);
			}
			finally
			{
				ProgressBar.HideProgressBar();
			}
			Assert.False(ProgressBar.IsOpen);
			Assert.Empty(Application.OpenForms.OfType<ProgressDialogForm>().Where(f => f.Visible));
		}

		[Fact]
		public void HiddenBarComesBackWithItsState()
		{
			ProgressBar.ShowProgressBar("Import", "Copying layers", 0, 10, false);
			try
			{
				ProgressBar.Instance.Value = 4;
				// Hiding and showing again keep the same Instance, so the value 4 and the message
				// survive.
				ProgressBar.HideIfOpen();
				Assert.False(ProgressBar.IsOpen);
				ProgressBar.ShowIfOpen();
				Assert.True(ProgressBar.IsOpen);
				Assert.Equal(4, ProgressBar.Instance.Value);
				Assert.Equal("Copying layers", ProgressBar.Instance.Message);
			}
			finally
			{
				ProgressBar.HideProgressBar();
			}
		}

		[Fact]
		public void CancelButtonStopsTheJob()
		{
			ProgressBar.ShowProgressBar("Import", "Copying layers", 0, 10, false, true);
			try
			{
				Click(OpenDialog(), "btnCancel");
				Assert.False(ProgressBar.Instance.Continue());
				Assert.True(ProgressBar.Instance.Canceled);
				// ResetCancel clears the flag so the same bar can go on being used after a cancel.
				ProgressBar.Instance.ResetCancel();
				Assert.True(ProgressBar.Instance.Continue());
			}
			finally
			{
				ProgressBar.HideProgressBar();
			}
		}
	}

	public class ProgressMonitorTests
	{
		[Fact]
		public void ShowsStepsAndGivesBackTheOuterJobsState()
		{
			ProgressMonitorForm f = ProgressMonitorForm.Instance;
			// Instance is shared by every test, so Reset clears what an earlier test left on it.
			f.Reset();
			f.Title = "Dynamic Update";
			f.MaxOverallValue = 4;
			f.OverallValue = 1;
			f.ShowOverallValue = true;
			f.Show(null);
			try
			{
				// Push gives a separate form for the inner job. Its pbOverall stays hidden even
				// though the outer form shows an overall value.
				ProgressMonitorForm inner = ProgressMonitorForm.Push();
				inner.Reset();
				inner.Title = "Indicators";
				inner.MaxStepValue = 5;
				inner.StepValue = 3;
				Assert.Equal(3, inner.StepValue);
				Assert.False(Find<System.Windows.Forms.ProgressBar>(inner, "pbOverall").Visible);
				// Pop must bring back the outer form's title, overall value, flag and visibility
				// unchanged.
				ProgressMonitorForm.Pop();
				Assert.Equal("Dynamic Update", f.Title);
				Assert.Equal(1, f.OverallValue);
				Assert.True(f.ShowOverallValue);
				Assert.True(f.Visible);
			}
			finally
			{
				f.Hide();
			}
		}

		[Fact]
		public void CancelButtonIsReportedUntilReset()
		{
			ProgressMonitorForm f = ProgressMonitorForm.Instance;
			f.Reset();
			f.ShowCancelButton = true;
			f.Show(null);
			try
			{
				Assert.False(f.Cancelled);
				Click(f, "btnCancel");
				Assert.True(f.Cancelled);
				f.Reset();
				Assert.False(f.Cancelled);
			}
			finally
			{
				f.Hide();
			}
		}
	}

	public class WaitCursorTests
	{
		[Fact]
		public void NestedPushesNeedAsManyPops()
		{
			// The push count is static, so Clear first drops anything left by another test. After
			// two pushes and one pop, the wait cursor stays.
			WaitCursor.Clear();
			WaitCursor.Push();
			WaitCursor.Push();
			WaitCursor.Pop();
			Assert.Equal(Cursors.WaitCursor, Cursor.Current);
			WaitCursor.Pop();
			Assert.Equal(Cursors.Default, Cursor.Current);
		}

		[Fact]
		public void ClearDropsEveryPush()
		{
			WaitCursor.Push();
			WaitCursor.Push();
			WaitCursor.Clear();
			Assert.Equal(Cursors.Default, Cursor.Current);
			// Show sets the wait cursor without a push. The Pop that follows at zero depth must
			// still leave the default cursor.
			WaitCursor.Show();
			WaitCursor.Pop();
			Assert.Equal(Cursors.Default, Cursor.Current);
		}
	}

	public class ColorSchemeComboTests
	{
		[Fact]
		public void SelectingAnItemSelectsItsScheme()
		{
			using (Form form = new Form())
			{
				ColorSchemeCombo combo = new ColorSchemeCombo();
				form.Controls.Add(combo);
				form.Show();
				combo.Initialize();
				combo.SelectedIndex = 1;
				CVColorScheme second = (CVColorScheme)CVColorSchemes.GetSchemes()[1];
				Assert.Equal(second.Name, combo.SelectedName);
				Assert.Equal(second.Name, combo.SelectedScheme.Name);

				// The name is upper-cased to show that SelectedName matches schemes without regard
				// to case.
				combo.SelectedName = ((CVColorScheme)CVColorSchemes.GetSchemes()[0]).Name.ToUpper();
				Assert.Equal(0, combo.SelectedIndex);
			}
		}

		[Fact]
		public void TextItemSelectsNoScheme()
		{
			using (Form form = new Form())
			{
				ColorSchemeCombo combo = new ColorSchemeCombo();
				form.Controls.Add(combo);
				form.Show();
				combo.Initialize();
				// The inserted text item is selected and has no scheme, so SelectedName reports
				// "none". Every scheme now sits one index later.
				combo.InsertTextItem(0, "<Custom>", true);
				Assert.Equal("none", combo.SelectedName);
				Assert.Null(combo.SelectedScheme);
				// a scheme after the text item is still found by its value
				ComboItem.SelectItem(combo, ((ComboItem)combo.Items[2]).Value);
				Assert.Equal(2, combo.SelectedIndex);
				combo.RemoveAllNonSchemeItems();
				// The text item is the only item with a null Value, and it must be gone.
				Assert.DoesNotContain(combo.Items.Cast<object>(), i => ((ComboItem)i).Value == null);
			}
		}
	}
}
