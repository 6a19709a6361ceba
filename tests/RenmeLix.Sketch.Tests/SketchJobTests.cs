using System;
using System.Collections;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Display;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.SystemUI;
using RenmeLix.Analysis;
using RenmeLix.MxExtension.Tests;
using Xunit;

namespace RenmeLix.Sketch.Tests
{
	/// <summary>
	/// The Sketch tools in ArcMap with an analysis open and its dynamic layer parcels being edited in
	/// the scenario Plan: styles, the painter, Apply Style, the Style Manager, import and export, the
	/// toolbar, the monitor and suspended updates.
	/// </summary>
	public class SketchJobTests
	{
		internal static IPolygon Square(double x0, double y0, double x1, double y1)
		{
			IPointCollection poly = new PolygonClass();
			object missing = Type.Missing;
			foreach (double[] xy in new[] { new[] { x0, y0 }, new[] { x0, y1 }, new[] { x1, y1 }, new[] { x1, y0 }, new[] { x0, y0 } })
			{
				IPoint p = new PointClass();
				p.PutCoords(xy[0], xy[1]);
				poly.AddPoint(p, ref missing, ref missing);
			}
			return (IPolygon)poly;
		}

		[Fact]
		public void The_program_starts_the_tool_and_its_styles_are_saved_with_the_analysis_and_loaded_again()
		{
			using (SketchSession s = new SketchSession())
			{
				ICVDecisionTool tool = s.Analysis.Tools[new Guid(SketchDecisionTool.ClassId)];
				Assert.IsType<SketchDecisionTool>(tool);
				s.AddStyle("Park", "Park");
				// The style has its feature template on the layer.
				Assert.NotNull(EditTemplateUtilities.GetEditTemplate(s.Parcels, "Park"));

				s.Editor.StopEditing(true);
				s.Analysis.Save(true);
				ICVAnalysis reopened;
				// The analysis is saved: ArcMap's own question about the map document is answered No.
				using (DataViewPresentTests.Answer("No"))
					reopened = s.Host.Extension.OpenAnalysis(Path.Combine(s.Host.Folder, "Town"));

				StyleCollection styles = SketchDecisionTool.GetSketchTool(reopened).StyleManager.GetStyles(reopened.Layers["parcels"]);
				Style park = Assert.Single(styles.Cast<Style>());
				Assert.Equal("Park", park.Name);
				Assert.Equal("Park", park.GetFieldValue("LABEL"));
				Assert.True(park.IsFieldIncluded("LABEL"));
				// Loading gives the layer its template again.
				Assert.NotNull(EditTemplateUtilities.GetEditTemplate(reopened.Layers["parcels"], "Park"));
			}
		}

		[Fact]
		public void A_click_of_the_painter_paints_the_feature_under_the_brush_in_the_edited_scenario_only()
		{
			using (SketchSession s = new SketchSession())
			{
				PainterTool painter = s.Host.Command<PainterTool>();
				ITool tool = painter;
				int x, y;
				s.ScreenPoint(2.5, 2.5, out x, out y);
				// Without a style a click paints nothing and leaves no edit operation open.
				tool.OnMouseDown(1, 0, x, y);
				tool.OnMouseUp(1, 0, x, y);
				Assert.False(((IWorkspaceEdit2)s.Editor.EditWorkspace).IsInEditOperation);

				s.AddStyle("Park", "Park");
				s.PickTemplate("Park");
				int a = s.Oid("Plan", "A"), b = s.Oid("Plan", "B"), baseA = s.Oid("Base", "A");
				Assert.True(painter.Enabled);
				tool.OnMouseDown(1, 0, x, y);
				tool.OnMouseUp(1, 0, x, y);

				Assert.Equal("Park", s.Label("Plan", a));
				Assert.Equal("B", s.Label("Plan", b));
				Assert.Equal("A", s.Label("Base", baseA));
			}
		}

		[Fact]
		public void A_drag_paints_every_feature_it_passes_over_and_a_ctrl_lasso_every_feature_inside()
		{
			using (SketchSession s = new SketchSession())
			{
				s.AddStyle("Park", "Park");
				s.AddStyle("Lake", "Lake");
				int a = s.Oid("Plan", "A"), b = s.Oid("Plan", "B");
				ITool tool = s.Host.Command<PainterTool>();

				s.PickTemplate("Park");
				int x0, y0, x1, y1;
				s.ScreenPoint(2.5, 2.5, out x0, out y0);
				s.ScreenPoint(12.5, 2.5, out x1, out y1);
				tool.OnMouseDown(1, 0, x0, y0);
				tool.OnMouseMove(1, 0, x1, y1);
				tool.OnMouseUp(1, 0, x1, y1);
				Assert.Equal("Park", s.Label("Plan", a));
				Assert.Equal("Park", s.Label("Plan", b));

				// The user draws a lasso round both parcels with Ctrl held.
				s.PickTemplate("Lake");
				RubberPolygonClass.Tracker = display => Square(-1, -1, 16, 6);
				try
				{
					tool.OnMouseDown(1, 2, x0, y0);
					tool.OnMouseUp(1, 2, x0, y0);
				}
				finally
				{
					RubberPolygonClass.Tracker = null;
				}
				Assert.Equal("Lake", s.Label("Plan", a));
				Assert.Equal("Lake", s.Label("Plan", b));
			}
		}

		[Fact]
		public void Apply_style_writes_the_chosen_style_into_the_selected_features_of_the_edit_layer()
		{
			using (SketchSession s = new SketchSession())
			{
				s.AddStyle("Park", "Park");
				s.PickTemplate("Park");
				int a = s.Oid("Plan", "A"), b = s.Oid("Plan", "B");
				ApplyStyleCmd cmd = s.Host.Command<ApplyStyleCmd>();
				// Nothing selected: nothing to apply to.
				Assert.False(cmd.Enabled);

				IQueryFilter filter = new QueryFilterClass();
				filter.WhereClause = "LABEL = 'B'";
				((IFeatureSelection)s.PlanLayer).SelectFeatures(filter, esriSelectionResultEnum.esriSelectionResultNew, false);
				Assert.True(cmd.Enabled);
				cmd.OnClick();

				Assert.Equal("Park", s.Label("Plan", b));
				Assert.Equal("A", s.Label("Plan", a));

				// A style whose height is no number fails on the first of both parcels: the edit operation
				// is aborted and the alerts run again.
				s.Parcels.Attributes.NewAttribute("HEIGHT", ecv_FieldType.Double);
				s.AddStyle("Tall", "Tall").SetFieldValue("HEIGHT", "very", true);
				s.PickTemplate("Tall");
				((IFeatureSelection)s.PlanLayer).SelectFeatures(new QueryFilterClass(), esriSelectionResultEnum.esriSelectionResultNew, false);
				Assert.ThrowsAny<Exception>(() => cmd.OnClick());
				Assert.False(((IWorkspaceEdit2)s.Editor.EditWorkspace).IsInEditOperation);
				Assert.False(s.Analysis.AlertsSuspended);
			}
		}

		private static Button Button(Control parent, string name)
		{
			return (Button)DataViewPresentTests.FindControl(parent, name);
		}

		[Fact]
		public void The_style_manager_lists_the_edit_layers_styles_and_makes_renames_and_deletes_them_in_step_with_the_templates()
		{
			using (SketchSession s = new SketchSession())
			{
				ShowStyleManagerCmd show = s.Host.Command<ShowStyleManagerCmd>();
				Assert.True(show.Enabled);
				show.OnClick();
				Assert.True(show.Checked);
				StyleManagerWindow window = StyleManagerWindow.Instance;
				StyleListView list = (StyleListView)DataViewPresentTests.FindControl(window, "lvwStyles");
				ToolStrip strip = (ToolStrip)DataViewPresentTests.FindControl(window, "tlsStyles");

				// New: the user names the style in the name dialog.
				using (DataViewPresentTests.Answer("OK", f => DataViewPresentTests.FindControl(f, "cboName").Text = "Park"))
					strip.Items["btnNew"].PerformClick();
				Style park = s.Styles.GetStyles(s.Parcels)["Park"];
				Assert.NotNull(park);
				Assert.Equal(new[] { "Park" }, list.Items.Cast<ListViewItem>().Select(i => i.Text));
				IEditTemplate template = EditTemplateUtilities.GetEditTemplate(s.Parcels, "Park");
				Assert.NotNull(template);

				// The user gives the template a default value: the style follows.
				template.SetDefaultValue("LABEL", "Green", true);
				((ESRI.ArcGIS.Editor.IEditor3)s.Editor).TemplateModified(template);
				Assert.Equal("Green", park.GetFieldValue("LABEL"));
				Assert.True(park.IsFieldIncluded("LABEL"));

				// Choosing the style in the list makes its template the editor's.
				list.SelectedStyle = park;
				Assert.Same(template, ((ESRI.ArcGIS.Editor.IEditor3)s.Editor).CurrentTemplate);

				// Rename: the style and its template.
				using (DataViewPresentTests.Answer("OK", f => DataViewPresentTests.FindControl(f, "cboName").Text = "Meadow"))
					strip.Items["btnRename"].PerformClick();
				Assert.Equal("Meadow", park.Name);
				Assert.Equal("Meadow", template.Name);
				Assert.Equal(new[] { "Meadow" }, list.Items.Cast<ListViewItem>().Select(i => i.Text));

				// Delete, confirmed: the style and its template go.
				list.SelectedStyle = park;
				using (DataViewPresentTests.Answer("Yes"))
					strip.Items["btnDelete"].PerformClick();
				Assert.Equal(0, s.Styles.GetStyles(s.Parcels).Count);
				Assert.Null(EditTemplateUtilities.GetEditTemplate(s.Parcels, "Meadow"));
				Assert.Empty(list.Items);

				show.OnClick();
				Assert.False(show.Checked);
			}
		}

		[Fact]
		public void A_new_style_from_the_selected_feature_takes_its_values_and_its_shape_centred_on_the_origin()
		{
			using (SketchSession s = new SketchSession())
			{
				s.Host.Command<ShowStyleManagerCmd>().OnClick();
				ToolStrip strip = (ToolStrip)DataViewPresentTests.FindControl(StyleManagerWindow.Instance, "tlsStyles");
				IQueryFilter filter = new QueryFilterClass();
				filter.WhereClause = "LABEL = 'B'";
				((IFeatureSelection)s.PlanLayer).SelectFeatures(filter, esriSelectionResultEnum.esriSelectionResultNew, false);

				using (DataViewPresentTests.Answer("OK", f => DataViewPresentTests.FindControl(f, "cboName").Text = "Lot"))
					strip.Items["btnNew"].PerformClick();
				Style lot = s.Styles.GetStyles(s.Parcels)["Lot"];
				Assert.Equal("B", lot.GetFieldValue("LABEL"));
				// B is the square from (10, 0) to (15, 5).
				IEnvelope e = lot.Shape.Envelope;
				Assert.Equal(new[] { -2.5, -2.5, 2.5, 2.5 }, new[] { e.XMin, e.YMin, e.XMax, e.YMax });
				s.Host.Command<ShowStyleManagerCmd>().OnClick();
			}
		}

		/// <summary>The import wizard for the file: the fields page matched by name, then the styles page, Finish.</summary>
		private static StyleCollection Import(SketchSession s, string file, Action<Form> settings)
		{
			using (DataViewPresentTests.Answer("Finish", f => { settings(f); Button(f, "Next >").PerformClick(); }))
				return StyleImportDialog.Show(s.Host.App, s.Parcels, file);
		}

		/// <summary>The CSV settings page: the first row holds the field names, the names are in the column "Style Name".</summary>
		private static void NamesInFirstRow(Form f)
		{
			((CheckBox)DataViewPresentTests.FindControl(f, "chkFirstRowContainsField")).Checked = true;
			ComboBox names = (ComboBox)DataViewPresentTests.FindControl(f, "cboStyleNameColumn");
			names.SelectedIndex = names.Items.Cast<object>().Select(i => i.ToString()).ToList().IndexOf("Style Name");
			Button(f, "Next >").PerformClick();
		}

		[Fact]
		public void Styles_exported_to_a_style_file_and_to_csv_import_again_with_their_values()
		{
			using (SketchSession s = new SketchSession())
			{
				s.AddStyle("Park", "Park");
				s.AddStyle("Lake", "Lake");
				StyleCollection styles = s.Styles.GetStyles(s.Parcels);
				string s3s = Path.Combine(s.Host.Folder, "styles.s3s");
				StyleManager.ExportStyleFile(styles, s3s);
				string csv = Path.Combine(s.Host.Folder, "styles.csv");
				StyleManager.ExportCSV(styles, csv);
				s.Styles.RemoveStylesFromLayer(s.Parcels, styles.Clone());

				StyleCollection imported = Import(s, s3s, f => { });
				Assert.Equal(new[] { "Park", "Lake" }, imported.Cast<Style>().Select(st => st.Name));
				Assert.Equal("Lake", imported["Lake"].GetFieldValue("LABEL"));

				StyleCollection fromCsv = Import(s, csv, NamesInFirstRow);
				Assert.Equal(new[] { "Park", "Lake" }, fromCsv.Cast<Style>().Select(st => st.Name));
				Assert.Equal("Park", Convert.ToString(fromCsv["Park"].GetFieldValue("LABEL")));

				// A CSV of the user's own whose name column is headed "Style" imports as well.
				string own = Path.Combine(s.Host.Folder, "own.csv");
				File.WriteAllText(own, "Style,LABEL\r\nMeadow,Green\r\n");
				StyleCollection fromOwn = Import(s, own, f =>
				{
					((CheckBox)DataViewPresentTests.FindControl(f, "chkFirstRowContainsField")).Checked = true;
					Button(f, "Next >").PerformClick();
				});
				Assert.Equal("Meadow", Assert.Single(fromOwn.Cast<Style>()).Name);
				Assert.Equal("Green", Convert.ToString(fromOwn["Meadow"].GetFieldValue("LABEL")));

				// On the styles page the user sorts the list by a value column, goes back to the
				// settings and on again (an error message would be answered OK).
				Action<Form> sortAndBack = f =>
				{
					Button(f, "Next >").PerformClick();
					Button(f, "Next >").PerformClick();
					typeof(ListView).GetMethod("OnColumnClick", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic)
						.Invoke(DataViewPresentTests.FindControl(f, "lstAllStyles"), new object[] { new ColumnClickEventArgs(1) });
					Button(f, "< Back").PerformClick();
					Button(f, "< Back").PerformClick();
					NamesInFirstRow(f);
				};
				using (DataViewPresentTests.Answer("OK"))
					fromCsv = Import(s, csv, sortAndBack);
				Assert.NotNull(fromCsv);
				Assert.Equal(new[] { "Lake", "Park" }, fromCsv.Cast<Style>().Select(st => st.Name).OrderBy(n => n));
			}
		}

		[Fact]
		public void The_tools_command_shows_and_hides_the_sketch_toolbar_with_its_tools()
		{
			using (SketchSession s = new SketchSession())
			{
				SketchToolbarCmd cmd = s.Host.Command<SketchToolbarCmd>();
				Assert.Equal(cmd.GetType(), ESRI.ArcGIS.esriSystem.ComClassFinder.FindType(SketchDecisionTool.GetSketchTool(s.Analysis).CommandID));
				Assert.False(cmd.Checked);
				cmd.OnClick();
				Assert.True(cmd.Checked);

				// The clone tool is listed but stands nowhere: ArcMap leaves it out.
				ArcMap.BarItem bar = (ArcMap.BarItem)s.Host.App.Bars.Find(SketchToolbar.ProgId, false, true);
				ToolStrip strip = new ToolStrip();
				s.Host.App.Bars.AddItems(bar.Definition, strip.Items, true, 0);
				string[] captions = strip.Items.Cast<ToolStripItem>().Where(i => !(i is ToolStripSeparator)).Select(i => i.ToolTipText ?? i.Text).ToArray();
				Assert.Equal(6, captions.Length);

				cmd.OnClick();
				Assert.False(cmd.Checked);
			}
		}

		[Fact]
		public void The_sketch_monitor_lists_the_indicators_and_suspended_updates_run_on_resume()
		{
			using (SketchSession s = new SketchSession())
			{
				ICVScenario plan = s.Analysis.Scenarios["Plan"];
				ICVAssumption rate = s.Analysis.Assumptions.NewAssumption("Rate", ecv_RangeType.Continuous);
				rate.SetValue(plan, new CVValue(2.0));
				ICVIndicator doubled = s.Analysis.Indicators.NewIndicator("Doubled", "", "", "", "[Assumption:Rate] * 2");
				s.Analysis.UpdateAnalysis(false);

				ShowSketchMonitorCmd show = s.Host.Command<ShowSketchMonitorCmd>();
				Assert.True(show.Enabled);
				show.OnClick();
				Assert.True(show.Checked);
				ListView list = (ListView)DataViewPresentTests.FindControl(SketchMonitorWindow.Instance, "lvwIndicators");
				Assert.Equal(doubled.GetValue(plan).AsFormattedString(), list.Items[0].SubItems[1].Text);
				Assert.Equal(4.0, doubled.GetValue(plan).AsNumber());

				SuspendDynamicUpdatesCmd suspend = s.Host.Command<SuspendDynamicUpdatesCmd>();
				int updates = 0;
				s.Analysis.UpdatesComplete += components => updates++;
				suspend.OnClick();
				Assert.True(s.Analysis.ComputationsSuspended);
				list.Items.Clear();

				// On resume the analysis updates, and the monitor lists the indicators again.
				suspend.OnClick();
				Assert.False(s.Analysis.ComputationsSuspended);
				Assert.Equal(1, updates);
				Assert.Equal("Doubled", list.Items[0].Text);

				show.OnClick();
				Assert.False(show.Checked);
			}
		}
	}
}
