/*
 * Runs the wizard's modify path on an analysis that has been saved and opened again, using
 * NewPlan, CreateSet and Drive from the other part of WizardJobTests. A set is created on a fresh
 * plan, the analysis is saved and reopened, the tool is started on the reopened copy, and the
 * wizard is stepped through to Finish with nothing changed.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using RenmeLix.Analysis;
using RenmeLix.MxExtension.Tests;
using Xunit;

namespace RenmeLix.Indicators360.Tests
{
    public partial class WizardJobTests
    {
        /// <summary>
        /// The set is modified in an analysis saved and opened again: the wizard finds the land-use
        /// field by the attribute's alias, which the saved analysis holds.
        /// </summary>
        [Fact]
        public void Modifying_the_set_of_a_reopened_analysis_keeps_its_land_uses()
        {
            using (HostSession host = new HostSession())
            {
                ICVAnalysis analysis = NewPlan(host);
                analysis.Tools[new Guid(Indicators360DecisionTool.ClassId)].Start(analysis, true);
                List<string> seen = CreateSet(host, true);
                analysis.Save(true);
                // The reopened analysis is a separate object, so the tool is started again on it
                // before the wizard is driven, and every assertion below reads from reopened.
                ICVAnalysis reopened = host.Extension.OpenAnalysis(analysis.Path);
                reopened.Tools[new Guid(Indicators360DecisionTool.ClassId)].Start(reopened, true);
                seen.AddRange(Drive(host,
                    f => Field<RadioButton>(f, "rdModifyIndicator").Checked = true,
                    f => Press(f, "Next >"),
                    f => Press(f, "Next >"),
                    f => Press(f, "Next >"),
                    f => Press(f, "Finish")));
                Assert.True(seen.Count == 0, string.Join(Environment.NewLine, seen));

                // The land-use attribute's formula still names the Commercial category, so the
                // mapping of code C to Commercial came through the save and reload.
                Assert.Contains("\"Commercial\"", reopened.Layers["parcels"].Attributes["Land_Use_360_Indicators"].FormulaString);
                // Only parcel C of the three equal 1 ha parcels is commercial: 1 / 3 = 33.33 %.
                Assert.Equal(100.0 / 3, Value(reopened, "Commercial Percent"), 6);
            }
        }
    }
}
