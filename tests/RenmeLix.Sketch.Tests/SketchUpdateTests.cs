using System;
using System.Linq;
using System.Windows.Forms;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Display;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.SystemUI;
using RenmeLix.Analysis;
using RenmeLix.MxExtension.Tests;
using Xunit;

namespace RenmeLix.Sketch.Tests
{
	/// <summary>
	/// Dynamic updates on while the Plan scenario is edited: what Apply Style and the painter write reaches the
	/// indicators the Sketch Monitor shows, without Force Update.
	/// </summary>
	public class SketchUpdateTests
	{
		[Fact]
		public void The_sketch_monitor_follows_what_apply_style_and_the_painter_write()
		{
			using (SketchSession s = new SketchSession())
			{
				// A tower style gives a parcel a height of 80.
				s.Parcels.Attributes.NewAttribute("HEIGHT", ecv_FieldType.Double);
				s.Analysis.Indicators.NewIndicator("Total Height", "", "", "", "Sum([Attribute:parcels:HEIGHT])");
				s.Analysis.Indicators.NewIndicator("Towers", "", "", "", "Count([Layer:parcels], Where([Attribute:parcels:HEIGHT] > 0))");
				s.AddStyle("Tower", "Tower").SetFieldValue("HEIGHT", 80.0, true);
				s.PickTemplate("Tower");
				ShowSketchMonitorCmd show = s.Host.Command<ShowSketchMonitorCmd>();
				show.OnClick();
				ListView list = (ListView)DataViewPresentTests.FindControl(SketchMonitorWindow.Instance, "lvwIndicators");
				Func<string> shown = () => string.Join(" ", list.Items.Cast<ListViewItem>().Select(i => i.Text + "=" + i.SubItems[1].Text));
				Assert.Equal("Total Height=0 Towers=0", shown());

				// Apply Style on the selected B.
				IQueryFilter filter = new QueryFilterClass();
				filter.WhereClause = "LABEL = 'B'";
				((IFeatureSelection)s.PlanLayer).SelectFeatures(filter, esriSelectionResultEnum.esriSelectionResultNew, false);
				s.Host.Command<ApplyStyleCmd>().OnClick();
				Assert.Equal("Total Height=80 Towers=1", shown());

				// A Ctrl lasso of the painter round both parcels.
				ITool painter = s.Host.Command<PainterTool>();
				int x, y;
				s.ScreenPoint(2.5, 2.5, out x, out y);
				RubberPolygonClass.Tracker = display => SketchJobTests.Square(-1, -1, 16, 6);
				try
				{
					painter.OnMouseDown(1, 2, x, y);
					painter.OnMouseUp(1, 2, x, y);
				}
				finally
				{
					RubberPolygonClass.Tracker = null;
				}
				Assert.Equal("Total Height=160 Towers=2", shown());
				show.OnClick();
			}
		}
	}
}
