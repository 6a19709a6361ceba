/*
 * Builds a small projected plan in a file geodatabase, installs the 360 Indicators tool, and
 * drives its wizard through its real WinForms controls to create, modify and delete indicator
 * sets, then checks the indicators computed from the layers. NewPlan writes the layers and adds
 * them to a new analysis. CreateSet assembles the wizard steps for a full set and hands them to
 * Drive. Drive opens the wizard through its command and plays each step as a separate queued
 * message, recording any other window that appears. Each test starts the tool on its analysis
 * before driving the wizard, and asserts that nothing was recorded before reading results.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Windows.Forms;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;
using RenmeLix.Analysis;
using RenmeLix.MxExtension.Tests;
using RenmeLix.Utility;
using Xunit;

namespace RenmeLix.Indicators360.Tests
{
    /// <summary>
    /// The 360 Indicators tool installed in the DecisionTools folder and its wizard opened by its
    /// command on an analysis of a projected map: parcels (land use, residents, dwelling units,
    /// jobs), streets, transit stops, schools, parks and a floodplain in a file geodatabase.
    /// </summary>
    public partial class WizardJobTests
    {
        // Parcels are 100 m squares: C (0,0) commercial with 20 jobs; R (200,0) residential with
        // 30 residents and 10 homes, in the floodplain, with the transit stop and near the school;
        // V (1000,0) vacant with 12 residents and 5 homes, 50 m from the park.
        private static ICVAnalysis NewPlan(HostSession host)
        {
            // Forces HostSession's static initialisation before the tool is copied into
            // CVInfo.DecisionToolFolder; RunClassConstructor does nothing if the constructor has
            // already run, so each test can call it.
            RuntimeHelpers.RunClassConstructor(typeof(HostSession).TypeHandle);
            string sTool = Path.Combine(CVInfo.DecisionToolFolder, "RenmeLix.Indicators360.dll");
            // Overwrites any copy an earlier test placed, so every plan sees the tool built with
            // these tests.
            File.Copy(typeof(Indicators360DecisionTool).Assembly.Location, sTool, true);
            // A file geodatabase: the set's attributes have names longer than a shapefile's 10 characters.
            string sGdb = Path.Combine(host.Folder, "data.gdb");
            Directory.CreateDirectory(sGdb);
            IFeatureWorkspace ws = (IFeatureWorkspace)new ESRI.ArcGIS.DataSourcesGDB.FileGDBWorkspaceFactoryClass().OpenFromFile(sGdb, 0);
            // Values passed to Add below follow this order after FID and Shape: LU, POP, DU, EMP.
            // Parcel C therefore gets 0 residents, 0 homes and 20 jobs.
            IFeatureClass parcels = Create(ws, "parcels", esriGeometryType.esriGeometryPolygon, "LU", "POP", "DU", "EMP");
            Add(parcels, Box(0, 0, 100, 100), "C", 0, 0, 20);
            Add(parcels, Box(200, 0, 300, 100), "R", 30, 10, 0);
            Add(parcels, Box(1000, 0, 1100, 100), "V", 12, 5, 0);
            // One street along y = -50 from x 0 to 1000: 1000 m, reported as 1 km by the metric
            // set and as 1000 / 1609.347 miles by the English one.
            IFeatureClass streets = Create(ws, "streets", esriGeometryType.esriGeometryPolyline);
            Add(streets, Shape(new PolylineClass(), 0, -50, 1000, -50));
            IFeatureClass stops = Create(ws, "stops", esriGeometryType.esriGeometryPoint);
            // The stop lies inside R. C's edge is 150 m away and V's is 750 m away, so with a 0.4
            // km walk only C and R count as near transit.
            Add(stops, Point(250, 50));
            IFeatureClass schools = Create(ws, "schools", esriGeometryType.esriGeometryPoint);
            // The school is 50 m above C and about 158 m from R's corner (150 m across, 50 m up),
            // while V is about 950 m away.
            Add(schools, Point(50, 150));
            IFeatureClass parks = Create(ws, "parks", esriGeometryType.esriGeometryPolygon);
            // The park starts at x 1150, 50 m east of V and 850 m from R, so only V's 5 homes are
            // near a park.
            Add(parks, Box(1150, 0, 1250, 100));
            IFeatureClass flood = Create(ws, "floodplain", esriGeometryType.esriGeometryPolygon, "FP");
            // The box covers R (x 200 to 300) entirely and misses C and V, giving a floodplain
            // area of 1 ha; FP = 1 flags the polygon.
            Add(flood, Box(150, -10, 350, 110), 1);

            // Built with the same projection as the geometry definitions in Create, and passed as
            // the analysis's spatial reference.
            ISpatialReference utm = new SpatialReferenceEnvironmentClass().CreateProjectedCoordinateSystem(26918);
            ICVAnalysis analysis = host.Extension.NewAnalysis(ecv_NewAnalysisMethod.NewBlank, Path.Combine(host.Folder, "Plan"), "Plan", "", "Base", "", true, utm, "", ecv_SaveAnalysis.NoAction);
            // Each feature class joins the analysis as a layer under its dataset name. That name
            // is what CreateSet's choices, such as "parcels" and "stops", select.
            foreach (IFeatureClass fc in new[] { parcels, streets, stops, schools, parks, flood })
                analysis.Layers.AddLayer(((IDataset)fc).Name, (IDataset)fc);
            return analysis;
        }

        private static IFeatureClass Create(IFeatureWorkspace ws, string sName, esriGeometryType geomType, params string[] fieldNames)
        {
            // The fields are FID, Shape, then the extra names in order; Add relies on this by
            // writing its values from field index 2.
            IFieldsEdit fields = new FieldsClass();
            IGeometryDefEdit geomDef = new GeometryDefClass();
            geomDef.GeometryType = geomType;
            geomDef.SpatialReference = new SpatialReferenceEnvironmentClass().CreateProjectedCoordinateSystem(26918);
            fields.AddField(new FieldClass { Name = "FID", Type = esriFieldType.esriFieldTypeOID });
            fields.AddField(new FieldClass { Name = "Shape", Type = esriFieldType.esriFieldTypeGeometry, GeometryDef = geomDef });
            foreach (string sField in fieldNames)
                fields.AddField(new FieldClass { Name = sField, Type = sField == "LU" ? esriFieldType.esriFieldTypeString : esriFieldType.esriFieldTypeInteger });
            return ws.CreateFeatureClass(sName, fields, null, null, esriFeatureType.esriFTSimple, "Shape", "");
        }

        private static IPoint Point(double x, double y)
        {
            IPoint p = new PointClass();
            p.PutCoords(x, y);
            return p;
        }

        private static IGeometry Box(double x0, double y0, double x1, double y1)
        {
            // Five vertices, the first repeated to close the ring: (x0,y0) up to (x0,y1), across
            // to (x1,y1), down to (x1,y0) and back, which runs clockwise.
            return Shape(new PolygonClass(), x0, y0, x0, y1, x1, y1, x1, y0, x0, y0);
        }

        private static IGeometry Shape(IPointCollection shape, params double[] xy)
        {
            object missing = Type.Missing;
            // xy must hold an even number of values, read as x,y pairs. Type.Missing leaves
            // AddPoint's before and after arguments unset, so each point is appended at the end.
            for (int i = 0; i < xy.Length; i += 2)
                shape.AddPoint(Point(xy[i], xy[i + 1]), ref missing, ref missing);
            return (IGeometry)shape;
        }

        private static void Add(IFeatureClass fc, IGeometry geom, params object[] values)
        {
            IFeature f = fc.CreateFeature();
            f.Shape = geom;
            for (int i = 0; i < values.Length; i++)
                f.set_Value(2 + i, values[i]);
            f.Store();
        }

        // --- the wizard, driven by its controls
        private static T Field<T>(Form f, string name)
        {
            // NonPublic | Instance finds private instance fields declared on the form's own type,
            // not private ones it inherits. An unknown name makes GetField return null, and the
            // GetValue call then throws.
            return (T)f.GetType().GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(f);
        }

        private static void Press(Form f, string caption)
        {
            ActiproSoftware.Wizard.Wizard wizard = Field<ActiproSoftware.Wizard.Wizard>(f, "wzdIndicators360");
            // Only the wizard control's direct child buttons are searched, with the '&' mnemonic
            // removed before comparing. A disabled button with the right caption is skipped, so
            // First throws if no enabled match exists at that moment.
            wizard.Controls.OfType<Button>().First(b => b.Text.Replace("&", "") == caption && b.Enabled).PerformClick();
        }

        /// <summary>Picks a value in a grid's drop-down cell as a user does: the cell entered, its list opened and an item chosen.</summary>
        private static void Choose(Form f, string grid, string rowText, string column, string value)
        {
            DataGridView dg = Field<DataGridView>(f, grid);
            // Each grid keeps its row label in a different column, and that column is used to find
            // the row: DataNeededColumn for dgDataSources, AttributeDataNeededColumn for
            // dgAttributes, LandUseColumn for any other grid.
            string key = grid == "dgDataSources" ? "DataNeededColumn" : grid == "dgAttributes" ? "AttributeDataNeededColumn" : "LandUseColumn";
            DataGridViewRow row = dg.Rows.Cast<DataGridViewRow>().FirstOrDefault(r => r.Cells[key].Value.ToString() == rowText);
            if (row == null)
                throw new InvalidOperationException(grid + " has no row " + rowText + ": " + string.Join(", ", dg.Rows.Cast<DataGridViewRow>().Select(r => r.Cells[key].Value)));
            dg.Focus();
            dg.CurrentCell = row.Cells[column];
            // Focusing the grid, setting the current cell and calling BeginEdit put the cell into
            // edit mode. Only then is EditingControl the cell's ComboBox rather than null.
            dg.BeginEdit(true);
            ComboBox combo = (ComboBox)dg.EditingControl;
            combo.Focus();
            // The item is matched by display text, so value must equal an item's ToString exactly;
            // the thrown message lists everything the list offered.
            object item = combo.Items.Cast<object>().FirstOrDefault(i => i.ToString() == value);
            if (item == null)
                throw new InvalidOperationException(grid + " " + rowText + " offers no " + value + ": " + string.Join(", ", combo.Items.Cast<object>()));
            combo.SelectedItem = item;
            // Commits the chosen item to the cell's value.
            dg.EndEdit();
        }

        /// <summary>
        /// The wizard opened by its command and the user's steps played in it, each its own message
        /// of the window's queue; any other window that opens meanwhile (an error, a warning) is
        /// recorded and closed. Returns what was recorded.
        /// </summary>
        internal static List<string> Drive(HostSession host, params Action<Form>[] steps)
        {
            Indicators360WizardCmd cmd = host.Command<Indicators360WizardCmd>();
            List<string> seen = new List<string>();
            bool started = false;
            // A WinForms timer ticks on this UI thread, so it keeps firing while cmd.OnClick below
            // shows the wizard modally and pumps messages.
            using (Timer player = new Timer { Interval = 150 })
            {
                player.Tick += (o, e) =>
                {
                    // The last modal, visible form in OpenForms is taken as the window on top:
                    // either the wizard or a box opened over it.
                    Form top = Application.OpenForms.Cast<Form>().LastOrDefault(x => x.Modal && x.Visible);
                    // Once the steps have been queued for the wizard, later ticks leave it alone,
                    // so the steps never start a second time.
                    if (top == null || (top is Indicators360Wizard && started))
                        return;
                    if (!(top is Indicators360Wizard))
                    {
                        // Any other modal window is recorded as its type name plus the texts of
                        // all its controls, depth first. It is then closed so the wizard can
                        // continue.
                        seen.Add(top.GetType().Name + ": " + string.Join("|", All(top).Select(c => c.Text)));
                        top.Close();
                        return;
                    }
                    started = true;
                    // i counts the steps already taken and is shared by every call of next.
                    int i = 0;
                    Action next = null;
                    next = () =>
                    {
                        try
                        {
                            // After the last step the wizard must be hidden or carry a
                            // DialogResult; otherwise the run is recorded as an error.
                            if (i == steps.Length)
                            {
                                if (top.Visible && top.DialogResult == DialogResult.None)
                                    throw new InvalidOperationException("the wizard stayed open");
                                return;
                            }
                            // i is incremented before the step runs, so a failure in steps[0] is
                            // recorded as "step 1".
                            steps[i++](top);
                            // The next step is queued as a new message rather than called
                            // directly. The form therefore handles the events and page change this
                            // step caused before the next step sees it.
                            top.BeginInvoke(next);
                        }
                        catch (Exception ex)
                        {
                            seen.Add("step " + i + ": " + ex);
                            // Closing the wizard ends its modal loop, so OnClick returns and the
                            // timer is disposed. started stays true, so no new run begins.
                            top.Close();
                        }
                    };
                    top.BeginInvoke(next);
                };
                player.Start();
                cmd.OnClick();
            }
            // Empty when every step ran and no other window appeared.
            return seen;
        }

        private static IEnumerable<Control> All(Control c)
        {
            // Depth first: each child comes before its own descendants, and the parent itself is
            // not included.
            return c.Controls.Cast<Control>().SelectMany(child => new[] { child }.Concat(All(child)));
        }

        internal static List<string> CreateSet(HostSession host, bool bMetric)
        {
            // The opening steps leave the first page, tick chkSelectAll, choose metric or English
            // units by bMetric, and move on.
            List<Action<Form>> steps = new List<Action<Form>>
            {
                f => Press(f, "Next >"),
                f => Field<CheckBox>(f, "chkSelectAll").Checked = true,
                f => Field<RadioButton>(f, bMetric ? "rdMetric" : "rdEnglish").Checked = true,
                f => Press(f, "Next >"),
            };
            // Each pair holds a row label in dgDataSources and the layer chosen for it. A foreach
            // variable is fresh on each pass, so every lambda keeps its own pick.
            foreach (string[] pick in new[] { new[] { "Parcels", "parcels" }, new[] { "Floodplain", "floodplain" }, new[] { "Parks", "parks" },
                new[] { "Schools", "schools" }, new[] { "Streets", "streets" }, new[] { "Transit Stops", "stops" } })
            {
                steps.Add(f => Choose(f, "dgDataSources", pick[0], "DataSourceColumn", pick[1]));
                // Parcels also needs its four attributes chosen, each offered as layer:field, for
                // example "parcels:LU" for Land Use.
                if (pick[0] == "Parcels")
                    foreach (string[] att in new[] { new[] { "Land Use", "LU" }, new[] { "Population", "POP" }, new[] { "Dwelling Units", "DU" }, new[] { "Employees", "EMP" } })
                        steps.Add(f => Choose(f, "dgAttributes", att[0], "AttributeDataSourceColumn", "parcels:" + att[1]));
                if (pick[0] == "Floodplain")
                    steps.Add(f => Choose(f, "dgAttributes", "Floodplain 0/1", "AttributeDataSourceColumn", "floodplain:FP"));
            }
            steps.Add(f => Press(f, "Next >"));
            // Maps each LU code stored in the parcels to a 360 land-use category; the row label is
            // the code itself.
            foreach (string[] lu in new[] { new[] { "C", "Commercial" }, new[] { "R", "Residential Low Density" }, new[] { "V", "Vacant" } })
                steps.Add(f => Choose(f, "dgLandUses", lu[0], "Indicator360LandUseColumn", lu[1]));
            steps.Add(f => Press(f, "Finish"));
            // The steps are played in the order they were added: setup, data sources with their
            // attributes, land uses, Finish.
            return Drive(host, steps.ToArray());
        }

        private static double Value(ICVAnalysis analysis, string sIndicator)
        {
            // The indicator is looked up by name and read for Base, the scenario NewPlan created.
            // The name is the assertion message, so a missing indicator is reported by name.
            ICVIndicator ind = analysis.Indicators[sIndicator];
            Assert.True(ind != null, sIndicator);
            return ind.GetValue(analysis.Scenarios["Base"]).AsNumber();
        }

        [Fact]
        public void The_wizard_creates_a_set_whose_indicators_are_computed_from_the_layers()
        {
            using (HostSession host = new HostSession())
            {
                ICVAnalysis analysis = NewPlan(host);
                ICVDecisionTool tool = analysis.Tools[new Guid(Indicators360DecisionTool.ClassId)];
                Assert.True(tool.Start(analysis, true));
                List<string> seen = CreateSet(host, true);
                // Any recorded window or failed step fails the test and prints what was recorded.
                Assert.True(seen.Count == 0, string.Join(Environment.NewLine, seen));

                ICVIndicator360 set = analysis.Indicators360["360 Indicators"];
                // With chkSelectAll ticked, this set holds 14 indicators.
                Assert.Equal(14, set.SelectedIndicators.Count);
                // RequiredLayers maps the role shown in the wizard to the layer chosen for it.
                Assert.Equal("parcels", set.RequiredLayers["Parcels"]);
                ICVLayer parcels = analysis.Layers["parcels"];
                foreach (string sAtt in new[] { "Area_360I", "Land_Use_360_Indicators", "Dev_Land_Use", "Intersects_Floodplain", "Distance_Transit", "Near_Transit", "Near_Parks", "Near_Schools" })
                    Assert.True(parcels.Attributes.Contains(sAtt), sAtt);
                Assert.True(analysis.Assumptions.Contains("Walkable Distance"));
                Assert.True(analysis.Charts.Contains(analysis.Charts.GetChartByTitle("Population")));
                Assert.True(analysis.Charts.Contains(analysis.Charts.GetChartByTitle("Land Use Mix")));

                // Metric: hectares and kilometers; walkable within 0.4 km.
                Assert.Equal(3.0, Value(analysis, "Parcels Area Total"), 6);
                // 30 residents in R plus 12 in V; C has none.
                Assert.Equal(42.0, Value(analysis, "Population"), 6);
                // C's 1 ha out of 3 ha.
                Assert.Equal(100.0 / 3, Value(analysis, "Commercial Percent"), 6);
                // C and R are developed and V is vacant: 2 ha.
                Assert.Equal(2.0, Value(analysis, "Developed Land Area"), 6);
                // Only R, 1 ha, lies in the floodplain polygon.
                Assert.Equal(1.0, Value(analysis, "Floodplain Area"), 6);
                // R's 10 homes: the stop is inside R, and C has no homes.
                Assert.Equal(10.0, Value(analysis, "Housing near Transit"), 6);
                // C's 20 jobs, 150 m from the stop; R has none.
                Assert.Equal(20.0, Value(analysis, "Jobs near Transit"), 6);
                // V's 5 homes, 50 m from the park.
                Assert.Equal(5.0, Value(analysis, "Housing near Parks"), 6);
                // R's 10 homes. C is near the school too but has no homes, and V is too far.
                Assert.Equal(10.0, Value(analysis, "Housing near Schools"), 6);
                // 1000 m of street.
                Assert.Equal(1.0, Value(analysis, "Street Length Total"), 6);
                // 15 is the homes of R and V, 10 + 5.
                Assert.Equal(9.5 * 15, Value(analysis, "Vehicle Trips per Day"), 6);
            }
        }

        [Fact]
        public void The_set_is_saved_with_the_analysis_and_loaded_again()
        {
            using (HostSession host = new HostSession())
            {
                ICVAnalysis analysis = NewPlan(host);
                analysis.Tools[new Guid(Indicators360DecisionTool.ClassId)].Start(analysis, true);
                // English units are chosen here, so the reopened set should report "english".
                List<string> seen = CreateSet(host, false);
                Assert.True(seen.Count == 0, string.Join(Environment.NewLine, seen));
                analysis.Save();

                // Opening the saved path reads the set back from the file rather than from the
                // live analysis.
                ICVAnalysis reopened = host.Extension.OpenAnalysis(analysis.Path);
                ICVIndicator360 set = reopened.Indicators360["360 Indicators"];
                Assert.NotNull(set);
                Assert.Equal(14, set.SelectedIndicators.Count);
                Assert.Equal("english", set.OutputUnits);
                Assert.Equal("StraightLine", set.DistanceMeasurementType);
                Assert.Equal("stops", set.RequiredLayers["Transit Stops"]);
                // RequiredAttributes is keyed by layer:attribute role and holds the layer:field
                // chosen.
                Assert.Equal("parcels:LU", set.RequiredAttributes["parcels:Land Use"]);
                // English: acres and miles.
                Assert.Equal(30000 / 4046.856422, Value(reopened, "Parcels Area Total"), 6);
                // 1000 m divided by 1609.347 m per mile.
                Assert.Equal(1000 / 1609.347, Value(reopened, "Street Length Total"), 6);
            }
        }

        [Fact]
        public void Modifying_the_set_in_english_units_gives_acres_and_miles()
        {
            using (HostSession host = new HostSession())
            {
                ICVAnalysis analysis = NewPlan(host);
                analysis.Tools[new Guid(Indicators360DecisionTool.ClassId)].Start(analysis, true);
                List<string> seen = CreateSet(host, true);
                // The modify path: choose rdModifyIndicator, switch the units page to English, and
                // pass the later pages unchanged.
                seen.AddRange(Drive(host,
                    f => Field<RadioButton>(f, "rdModifyIndicator").Checked = true,
                    f => Press(f, "Next >"),
                    f => Field<RadioButton>(f, "rdEnglish").Checked = true,
                    f => Press(f, "Next >"),
                    f => Press(f, "Next >"),
                    f => Press(f, "Finish")));
                Assert.True(seen.Count == 0, string.Join(Environment.NewLine, seen));

                // Modifying replaces the set in place; no second set is added.
                Assert.Equal(1, analysis.Indicators360.Count);
                Assert.Equal("english", analysis.Indicators360["360 Indicators"].OutputUnits);
                // The same 3 ha, now as 30000 m² divided by 4046.856422 m² per acre.
                Assert.Equal(30000 / 4046.856422, Value(analysis, "Parcels Area Total"), 6);
                Assert.Equal(100.0 / 3, Value(analysis, "Commercial Percent"), 6);
                // The indicator's units label follows the new unit system.
                Assert.Equal("acres", analysis.Indicators["Parcels Area Total"].Units);
            }
        }

        [Fact]
        public void Deleting_every_set_takes_its_categories_indicators_charts_assumptions_and_attributes()
        {
            using (HostSession host = new HostSession())
            {
                ICVAnalysis analysis = NewPlan(host);
                analysis.Tools[new Guid(Indicators360DecisionTool.ClassId)].Start(analysis, true);
                List<string> seen = CreateSet(host, true);
                // The delete path: choose rdDeleteIndicator, then answer yes to deleting all sets.
                seen.AddRange(Drive(host,
                    f => Field<RadioButton>(f, "rdDeleteIndicator").Checked = true,
                    f => Press(f, "Next >"),
                    f => Field<RadioButton>(f, "rdDeleteAllYes").Checked = true,
                    f => Press(f, "Finish")));
                Assert.True(seen.Count == 0, string.Join(Environment.NewLine, seen));

                Assert.Equal(0, analysis.Indicators360.Count);
                // Zero indicators remain in the whole analysis, not only in the set.
                Assert.Equal(0, analysis.Indicators.Count);
                Assert.False(analysis.Charts.Contains(analysis.Charts.GetChartByTitle("Land Use Mix")));
                Assert.False(analysis.Assumptions.Contains("Walkable Distance"));
                Assert.False(analysis.Layers["parcels"].Attributes.Contains("Area_360I"));
                Assert.DoesNotContain("360 Indicators", analysis.Categories.CategoryNames.Cast<string>());
                Assert.DoesNotContain("360 Indicators Base", analysis.Categories.CategoryNames.Cast<string>());
            }
        }
    }
}
