/*
 * Registers a model library in the local machine registry and writes a folder of model files
 * beside one that is no model. It then drives the wizard to the Visual page and double-clicks the
 * R row so that the model browser opens. In the browser the test walks the tree from My Computer
 * down to that folder, selects every listed item and presses OK. The assertions check that only
 * the model files were listed and that R, not C, took their paths and names. LinkClick and
 * DoubleClick raise the controls' protected event methods by reflection.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Microsoft.Win32;
using Xunit;
using static RenmeLix.BuildOut.Tests.WizardJobTests;

namespace RenmeLix.BuildOut.Tests
{
	/// <summary>The 3D model browser, opened from the wizard's Visual page.</summary>
	public class ModelBrowserTests
	{
		/// <summary>
		/// Root of both registry keys the test creates; deleting this whole tree in the finally
		/// removes them together.
		/// </summary>
		private const string LibraryKey = @"SOFTWARE\Multigen-Paradigm";

		[Fact]
		public void A_land_use_double_clicked_on_the_Visual_page_takes_the_models_picked_in_the_browser()
		{
			using (BuildOutPlan plan = new BuildOutPlan())
			{
				// a model library registered as its installer does, which needs the Jet driver
				string sLibrary = Path.Combine(plan.Host.Folder, "library");
				Directory.CreateDirectory(sLibrary);
				// The library file is empty, and the first recorded window is the error about
				// opening the model library database; the browser still opens after it.
				File.WriteAllText(Path.Combine(sLibrary, "CVModelLibrary2.mlc"), "");
				using (RegistryKey k = Registry.LocalMachine.CreateSubKey(LibraryKey + @"\ModelLibrary"))
					k.SetValue("CV", Path.Combine(sLibrary, "CVModelLibrary2.mlc"));
				using (RegistryKey k = Registry.LocalMachine.CreateSubKey(LibraryKey + @"\SiteBuilder3D\1.0"))
					k.SetValue("installDir", sLibrary);
				// model files of one's own, beside a file that is no model
				string sModels = Path.Combine(plan.Host.Folder, "models");
				Directory.CreateDirectory(sModels);
				foreach (string sFile in new[] { "house.3ds", "tower.dae", "notes.txt" })
					File.WriteAllText(Path.Combine(sModels, sFile), "");
				try
				{
					BuildOutDecisionTool tool = plan.StartTool();
					List<string> listed = null;
					List<string> seen = Drive(plan, dialog =>
					{
						// Any other window is refused here, so Drive records it and closes it.
						if (!(dialog is ModelBrowser)) return false;
						TreeView tree = Field<TreeView>(dialog, "Tree");
						ListView lstModels = Field<ListView>(dialog, "lstModels");
						// My Computer, then folder by folder down to the models
						TreeNode node = tree.Nodes.Cast<TreeNode>().Single(n => n.Text == "My Computer").Nodes.Cast<TreeNode>().First(n => n.Text == "/");
						// The models path is split on '/', so the walk starts from the "/" node;
						// each node is expanded before its children are searched, as a user would
						// do.
						foreach (string sPart in sModels.Split('/').Where(s => s != ""))
						{
							node.Expand();
							node = node.Nodes.Cast<TreeNode>().Single(n => n.Text == sPart);
						}
						tree.SelectedNode = node;
						listed = lstModels.Items.Cast<ListViewItem>().Select(i => i.Text).ToList();
						foreach (ListViewItem item in lstModels.Items)
							item.Selected = true;
						return ClickLater(dialog, "OK");
					},
						f => Click(f, "btnAdvanced"),
						f => Click(f, "btnNumeric"),
						f => Field<ComboBox>(f, "cboLandUseField").SelectedItem = "LU",
						f => Press(f, "Next >"),
						f => LinkClick(Field<LinkLabel>(f, "lnkVisualBuildOut")),
						f => Assert.Equal("wzdVisual", Page(f)),
						f => DoubleClick(Field<DataGrid>(f, "grdModels"), ((BuildoutWizard)f).LandUseRules.IndexOf(((BuildoutWizard)f).LandUseRules["R"])),
						f => Press(f, "Cancel"));

					// Three windows in order: the library error, the browser itself, and the
					// message that the build-out was saved after Cancel.
					Assert.True(seen.Count == 3 && seen[0].StartsWith("MessageBox: There was an error opening the model library database") && seen[1].StartsWith("ModelBrowser") && seen[2].StartsWith("MessageBox: Build-Out saved"), string.Join(System.Environment.NewLine, seen));
					Assert.Equal(new[] { "house.3ds", "tower.dae" }, listed.OrderBy(s => s));
					LandUseParameter r = plan.Environment(tool).LandUseRules["R"];
					// DDDModelPaths holds the picked files as one ';'-joined string of full paths,
					// compared here in sorted order.
					Assert.Equal(new[] { Path.Combine(sModels, "house.3ds"), Path.Combine(sModels, "tower.dae") }, r.DDDModelPaths.Split(';').OrderBy(s => s));
					Assert.Equal(new[] { "house", "tower" }, r.DDDModels.Cast<DDDModelParameter>().Select(m => m.ModelName).OrderBy(s => s));
					Assert.Equal("", plan.Environment(tool).LandUseRules["C"].DDDModelPaths);
				}
				finally
				{
					Registry.LocalMachine.DeleteSubKeyTree(LibraryKey, false);
				}
			}
		}

		private static void LinkClick(LinkLabel link)
		{
			Assert.True(link.Enabled, link.Name);
			// OnLinkClicked is protected, so it is invoked by reflection with the label's first
			// link, which raises LinkClicked as a click does.
			typeof(LinkLabel).GetMethod("OnLinkClicked", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(link, new object[] { new LinkLabelLinkClickedEventArgs(link.Links[0]) });
		}

		/// <summary>A double-click on a row of a grid.</summary>
		private static void DoubleClick(DataGrid grd, int row)
		{
			// The row is made current first, because the double-click acts on the grid's current
			// row.
			grd.CurrentRowIndex = row;
			typeof(Control).GetMethod("OnDoubleClick", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(grd, new object[] { EventArgs.Empty });
		}
	}
}
