/*
 * Tests the BasicUI dialogs by driving each one through its real modal loop: message boxes, the
 * error dialog, the new-scenario and choice dialogs, the input box, the slider, the folder browser
 * and the import find-file dialog. Each test first queues an action with DialogDriver.WhenShown
 * and then calls the blocking show method. The queued timer runs inside that modal loop, fills
 * controls found by name and clicks a button to close the dialog. The test then asserts on what
 * the show method returned and on values the action captured. Parallel runs are off because
 * WhenShown acts on the first visible form of a type, so two open dialogs would be ambiguous.
 */
using System;
using System.Collections;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using ESRI.ArcGIS.Carto;
using RenmeLix.ProgressMonitor;
using Xunit;
using static RenmeLix.BasicUI.Tests.DialogDriver;

// WinForms under mono is not safe across threads: the dialogs are shown one at a time.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace RenmeLix.BasicUI.Tests
{
	public class MessageBoxTests
	{
		[Fact]
		public void YesNoReturnsTheClickedButton()
		{
			// The action is queued before Show because Show does not return until the dialog
			// closes. The timer fires inside that modal loop and clicks the button.
			WhenShown<MessageBox>(box => Click(box, "btn1"));
			Assert.Equal(DialogResult.Yes, MessageBox.Show(null, "Delete the layer?", "Delete", MessageBoxButtons.YesNo, MessageBoxIcon.Question));

			// The first timer stopped and disposed itself after acting, so every Show needs its
			// own WhenShown.
			WhenShown<MessageBox>(box => Click(box, "btn2"));
			Assert.Equal(DialogResult.No, MessageBox.Show(null, "Delete the layer?", "Delete", MessageBoxButtons.YesNo, MessageBoxIcon.Question));
		}

		[Fact]
		public void EscapeAndClosingCancel()
		{
			// Escape clicks the cancel button (No); the title bar close counts as Cancel.
			WhenShown<MessageBox>(box => box.CancelButton.PerformClick());
			Assert.Equal(DialogResult.No, MessageBox.Show(null, "Continue?", "Question", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question));

			WhenShown<MessageBox>(box => box.Close());
			Assert.Equal(DialogResult.Cancel, MessageBox.Show(null, "Continue?", "Question", MessageBoxButtons.OKCancel, MessageBoxIcon.Question));
		}

		[Fact]
		public void DetailsAreShownOnDemandAndLeftAligned()
		{
			// These are captured by the lambda, which runs while Show is blocked. They are read
			// only after Show returns and the box is gone.
			string details = null;
			int collapsed = 0, expanded = 0;
			bool left = false;
			WhenShown<MessageBox>(box =>
			{
				// The height is read before and after btnDetails, because the details area must
				// enlarge the box only on request.
				collapsed = box.Height;
				Click(box, "btnDetails");
				expanded = box.Height;
				details = Find<TextBox>(box, "txtDetails").Text;
				left = box.LeftAlign;
				Click(box, "btn1");
			});
			// The details string passed here is what txtDetails must show after expanding, and
			// this call must leave the box with LeftAlign set.
			MessageBox.Show(null, "The update failed.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, "at Update()", 400, true);
			Assert.Equal("at Update()", details);
			Assert.True(expanded > collapsed);
			Assert.True(left);
		}

		[Fact]
		public void CustomButtonsReturnTheirValues()
		{
			// Buttons are added in order, so btn3 is the third one, "Ignore All", and Display
			// returns its value 9.
			MessageBox box = new MessageBox();
			box.Message = "Formula error";
			box.AddButton("Abort", 3, false, true);
			box.AddButton("Retry", 4);
			box.AddButton("Ignore All", 9, true);
			WhenShown<MessageBox>(b => Click(b, "btn3"));
			Assert.Equal(9, box.Display(null));

			MessageBox second = new MessageBox();
			second.AddButton("Remove", MessageBoxResult.OK, true);
			second.AddButton("Keep", MessageBoxResult.Cancel, false, true);
			WhenShown<MessageBox>(b => b.Close());
			// Closing with the title bar presses no button, and the test expects -1 even though
			// "Keep" carries MessageBoxResult.Cancel.
			Assert.Equal(-1, second.Display(null));
		}

		[Fact]
		public void SuppressOptionReportsTheCheckBox()
		{
			DialogResult result;
			bool suppress;
			WhenShown<MessageBox>(box =>
			{
				// The box is checked before the click so the suppress out-parameter reports it.
				// The second call shows a fresh box with the check box left alone, which gives
				// false.
				Find<CheckBox>(box, "chkSuppress").Checked = true;
				Click(box, "btn1");
			});
			MessageBox.ShowWithSuppressOption(null, "Run the update?", "Update", "Don't ask me again", MessageBoxButtons.YesNo, MessageBoxIcon.Question, out result, out suppress);
			Assert.Equal(DialogResult.Yes, result);
			Assert.True(suppress);

			WhenShown<MessageBox>(box => Click(box, "btn2"));
			MessageBox.ShowWithSuppressOption(null, "Run the update?", "Update", "Don't ask me again", MessageBoxButtons.YesNo, MessageBoxIcon.Question, out result, out suppress);
			Assert.Equal(DialogResult.No, result);
			Assert.False(suppress);
		}

		[Fact]
		public void ResourceVariantsLoadTheirTexts()
		{
			string text = null, title = null;
			WhenShown<MessageBox>(box => { text = Find<TextBox>(box, "lblMessage").Text; title = box.Text; Click(box, "btn1"); });
			MessageBox.ShowRes(null, "msg_scenarioexists", "title_scenarioexists", MessageBoxButtons.OK, MessageBoxIcon.Exclamation);
			// The expected texts come from the same resource loader, so the test holds whatever
			// the resources contain.
			Assert.Equal(Utility.CVResourceLoader.LoadString("msg_scenarioexists"), text);
			Assert.Equal(Utility.CVResourceLoader.LoadString("title_scenarioexists"), title);
		}
	}

	public class CVErrorTests
	{
		[Fact]
		public void ErrorIsShownAndReported()
		{
			string reported = null;
			// ErrorShown is a static event, so the handler is removed in finally to keep it from
			// firing in later tests.
			MessageBox.ErrorShownEventHandler handler = (owner, message) => reported = message;
			MessageBox.ErrorShown += handler;
			try
			{
				string details = null;
				WhenShown<MessageBox>(box => { details = Find<TextBox>(box, "txtDetails").Text; Click(box, "btn1"); });
				DialogResult r = CVError.ShowError(null, "The layer could not be copied.", new InvalidOperationException("disk full"));
				Assert.Equal(DialogResult.OK, r);
				Assert.Equal("The layer could not be copied.", reported);
				// The exception's message must appear in the details box, while the event receives
				// only the short message.
				Assert.Contains("disk full", details);
			}
			finally
			{
				MessageBox.ErrorShown -= handler;
			}
		}

		[Fact]
		public void ClosingTheErrorDialogCancels()
		{
			WhenShown<MessageBox>(box => box.Close());
			Assert.Equal(DialogResult.Cancel, CVError.ShowError(null, "Short", "Long"));
		}
	}

	public class NewScenarioTests
	{
		private static NewScenario Dialog()
		{
			// The constructor's list holds map frames, which matter only in
			// BaseScenarioMultiFrames mode, so it is empty here.
			NewScenario dlg = new NewScenario(new ArrayList());
			// "Base" and "Growth" count as taken names, which the unique-name test relies on.
			dlg.Scenarios = new ArrayList { "Base", "Growth" };
			dlg.ComboItems = new ArrayList { "Base", "Growth" };
			dlg.Mode = ecv_NewScenarioMode.NewScenario;
			return dlg;
		}

		[Fact]
		public void OkHandsBackNameDescriptionAndTemplate()
		{
			using (NewScenario dlg = Dialog())
			{
				WhenShown<NewScenario>(f =>
				{
					Find<TextBox>(f, "txtScenarioName").Text = "Infill";
					Find<TextBox>(f, "txtScenarioDescription").Text = "More housing downtown";
					Find<ComboBox>(f, "cboSelectScenarioOrMapFrame").SelectedItem = "Growth";
					Click(f, "btnOK");
				});
				Assert.Equal(DialogResult.OK, dlg.ShowDialog());
				Assert.Equal("Infill", dlg.ScenarioName);
				Assert.Equal("More housing downtown", dlg.Description);
				Assert.Equal("Growth", dlg.ComboChoice);
			}
		}

		[Fact]
		public void TakenNameIsMadeUniqueBeforeOk()
		{
			using (NewScenario dlg = Dialog())
			{
				WhenShown<NewScenario>(f =>
				{
					// "Growth" is a taken name, so OK raises a message box first. Its click is
					// queued before btnOK because that box is modal too.
					Find<TextBox>(f, "txtScenarioName").Text = "Growth";
					WhenShown<MessageBox>(box => Click(box, "btn1"));
					Click(f, "btnOK");
					// The dialog stays open with a unique name; the second OK accepts it.
					WhenShown<NewScenario>(g => Click(g, "btnOK"));
				});
				Assert.Equal(DialogResult.OK, dlg.ShowDialog());
				// The accepted name must differ from "Growth" but keep it as a prefix.
				Assert.NotEqual("Growth", dlg.ScenarioName);
				Assert.StartsWith("Growth", dlg.ScenarioName);
			}
		}

		[Fact]
		public void CancelLeavesTheScenarioUnset()
		{
			using (NewScenario dlg = Dialog())
			{
				WhenShown<NewScenario>(f =>
				{
					Find<TextBox>(f, "txtScenarioName").Text = "Infill";
					Click(f, "btnCancel");
				});
				Assert.Equal(DialogResult.Cancel, dlg.ShowDialog());
				// Cancel must not hand back the name typed before it.
				Assert.NotEqual("Infill", dlg.ScenarioName);
			}
		}

		[Fact]
		public void BaseScenarioModeListsTheMapFrames()
		{
			MapClass north = new MapClass { Name = "North" }, south = new MapClass { Name = "South" };
			using (NewScenario dlg = new NewScenario(new ArrayList { north, south }))
			{
				dlg.Scenarios = new ArrayList();
				dlg.Mode = ecv_NewScenarioMode.BaseScenarioMultiFrames;
				object[] frames = null;
				WhenShown<NewScenario>(f =>
				{
					ComboBox cbo = Find<ComboBox>(f, "cboSelectScenarioOrMapFrame");
					frames = cbo.Items.Cast<object>().ToArray();
					cbo.SelectedItem = "South";
					Find<TextBox>(f, "txtScenarioName").Text = "Base";
					Click(f, "btnOK");
				});
				Assert.Equal(DialogResult.OK, dlg.ShowDialog());
				// In this mode the combo lists the maps' names in the order given to the
				// constructor.
				Assert.Equal(new object[] { "North", "South" }, frames);
				Assert.Equal("South", dlg.ComboChoice);
			}
		}
	}

	public class UserChoiceTests
	{
		[Fact]
		public void OkReturnsTheSelectedChoice()
		{
			using (UserChoice dlg = new UserChoice())
			{
				dlg.Choices = new ArrayList { "Low", "Medium", "High" };
				WhenShown<UserChoice>(f =>
				{
					Find<ComboBox>(f, "cboChoices").SelectedItem = "High";
					Click(f, "btnOK");
				});
				Assert.Equal(DialogResult.OK, dlg.ShowDialog());
				Assert.Equal("High", dlg.Choice);
			}
		}

		[Fact]
		public void YesNoChoicesComeBackAsBooleans()
		{
			using (UserChoice dlg = new UserChoice())
			{
				dlg.Choices = new ArrayList { true, false };
				WhenShown<UserChoice>(f =>
				{
					// Index 1 is the boolean false. Choice returns the item itself, not its text.
					Find<ComboBox>(f, "cboChoices").SelectedIndex = 1;
					Click(f, "btnOK");
				});
				dlg.ShowDialog();
				Assert.Equal(false, dlg.Choice);
			}
		}

		[Fact]
		public void CancelReturnsNoChoice()
		{
			using (UserChoice dlg = new UserChoice())
			{
				dlg.Choices = new ArrayList { "Low", "High" };
				WhenShown<UserChoice>(f => Click(f, "btnCancel"));
				Assert.Equal(DialogResult.Cancel, dlg.ShowDialog());
				// After Cancel, Choice is null rather than the selected item.
				Assert.Null(dlg.Choice);
			}
		}
	}

	public class InputBoxTests
	{
		[Fact]
		public void OkReturnsTheTextAndCancelTheCancelledMarker()
		{
			WhenShown<InputBox>(f => { Find<TextBox>(f, "txtInput").Text = "Jobs per acre"; Click(f, "btnOK"); });
			// The typed text replaces the default "Mean".
			Assert.Equal("Jobs per acre", InputBox.Show(null, "Chart", "Title of the chart:", "Mean", 50));

			WhenShown<InputBox>(f => Click(f, "btnCancel"));
			// Cancel returns the localized str_CANCELLED text, not null. Callers tell a cancel
			// from real input by comparing with that string.
			Assert.Equal(Utility.CVResourceLoader.LoadString("str_CANCELLED"), InputBox.Show(null, "Chart", "Title of the chart:", "Mean", 50));
		}
	}

	public class CVSliderTests
	{
		/// <summary>
		/// A range set on a new slider shows its default and reports it, though the default falls
		/// on the trackbar's first tick, where the trackbar already stood.
		/// </summary>
		[Fact]
		public void SetRangeShowsAndReportsTheValue()
		{
			using (CVSlider slider = new CVSlider())
			{
				int iChanges = 0;
				slider.ValueChanged += s => iChanges++;
				slider.SetRange(0.5, 2, 0.25, 0.5);
				Assert.Equal(0.5, slider.Value);
				// The label uses "N2", which follows the current culture, so the expected text is
				// built the same way instead of being written out.
				Assert.Equal(0.5.ToString("N2"), Find<Label>(slider, "lblValue").Text);
				Assert.Equal(1, iChanges);
			}
		}
	}

	public class FolderBrowserTests
	{
		[Fact]
		public void OkReturnsTheChosenFolder()
		{
			// A GUID makes the folder unique to this run; it is deleted in finally.
			string dir = Path.Combine(Path.GetTempPath(), "fb" + Guid.NewGuid().ToString("N"));
			Directory.CreateDirectory(dir);
			try
			{
				WhenShown<FolderBrowser>(f =>
				{
					Find<TextBox>(f, "txtFolder").Text = dir;
					Click(f, "btnOK");
				});
				Assert.Equal(dir, FolderBrowser.Browse(null, dir, ecv_FolderBrowserMode.AllFolders));
			}
			finally
			{
				Directory.Delete(dir, true);
			}
		}

		[Fact]
		public void SelectingATreeNodeFillsTheFolder()
		{
			string chosen = null;
			WhenShown<FolderBrowser>(f =>
			{
				TreeView tree = Find<TreeView>(f, "treeFolders");
				// The test takes the first child of the first root node as a drive, and its Tag as
				// the folder that selecting it should produce.
				TreeNode drive = tree.Nodes[0].Nodes[0];
				tree.SelectedNode = drive;
				chosen = Convert.ToString(drive.Tag);
				Click(f, "btnOK");
			});
			string result = FolderBrowser.Browse(null, null, ecv_FolderBrowserMode.AllFolders);
			// This check stops a null chosen path from matching a null result.
			Assert.False(string.IsNullOrEmpty(chosen));
			Assert.Equal(chosen, result);
		}

		[Fact]
		public void CancelReturnsNull()
		{
			WhenShown<FolderBrowser>(f => Click(f, "btnCancel"));
			// Cancel returns null, not the initial folder.
			Assert.Null(FolderBrowser.Browse(null, Path.GetTempPath(), ecv_FolderBrowserMode.AllFolders));
		}
	}

	public class ImportFindFileTests
	{
		private static ImportFindFile Dialog()
		{
			ImportFindFile dlg = new ImportFindFile();
			dlg.InitialDir = Path.GetTempPath();
			dlg.MissingFileName = "roads.shp";
			dlg.FindData = true;
			return dlg;
		}

		[Fact]
		public void SkipButtonsGiveTheirResults()
		{
			using (ImportFindFile dlg = Dialog())
			{
				WhenShown<ImportFindFile>(f => Click(f, "btnSkipFile"));
				Assert.Equal(ecv_ImportFindFileResult.SkipFile, dlg.Display(null));
			}
			// A new dialog is built for each button because Display closes the one it shows.
			using (ImportFindFile dlg = Dialog())
			{
				WhenShown<ImportFindFile>(f => Click(f, "btnSkipAll"));
				Assert.Equal(ecv_ImportFindFileResult.SkipAll, dlg.Display(null));
			}
		}

		[Fact]
		public void CancelEndsTheImport()
		{
			using (ImportFindFile dlg = Dialog())
			{
				WhenShown<ImportFindFile>(f => Click(f, "btnCancel"));
				Assert.Equal(ecv_ImportFindFileResult.Cancel, dlg.Display(null));
			}
		}

		[Fact]
		public void FindingTheFileGivesItsFolderAndName()
		{
			string dir = Path.Combine(Path.GetTempPath(), "iff" + Guid.NewGuid().ToString("N"));
			Directory.CreateDirectory(dir);
			string file = Path.Combine(dir, "roads.shp");
			// An empty file with the same name as MissingFileName, in a fresh folder, is enough
			// for the browse step to find.
			File.WriteAllText(file, "");
			try
			{
				using (ImportFindFile dlg = Dialog())
				{
					dlg.InitialDir = dir;
					WhenShown<ImportFindFile>(f =>
					{
						// The browse dialog is the file dialog: answer it in its file name box.
						WhenShownWhere(d => d.GetType().Name == "DialogForm", d => AnswerFileDialog(d, file));
						Click(f, "btnBrowseForFile");
					});
					Assert.Equal(ecv_ImportFindFileResult.Found, dlg.Display(null));
					// The found file comes back split into its folder and its file name.
					Assert.Equal(dir, dlg.FoundPath);
					Assert.Equal("roads.shp", dlg.FoundName);
				}
			}
			finally
			{
				Directory.Delete(dir, true);
			}
		}
	}
}
