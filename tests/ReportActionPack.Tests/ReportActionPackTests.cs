/*
 * Covers the report action pack. DVH metric rows check their objective and limit text, and
 * PropertyPath reads and formats values through linked API objects. CalculateDvh returns a plan's
 * DVHs and remembers where each came from, and EndReport writes the report document as HTML into a
 * folder. Each test builds the API objects it needs by hand.
 */
using System;
using System.IO;
using System.Linq;
using CYNOTEC.TPS.Common.Model.API;
using CYNOTEC.TPS.Common.Model.Types;
using CYNOTEC.TPS.VisualScripting.ReportActionPack;
using Xunit;
using MetricRow = CYNOTEC.TPS.VisualScripting.ReportActionPack.CalculateDvhMetricsViewModel.CalculateDvhMetricsDesignTimeDetails.DataRow;

namespace ReportActionPack.Tests
{
    public class ReportActionPackTests
    {
        /// <summary>
        /// An objective is a metric followed by a bracketed output unit, which cannot be left off.
        /// A dose output must match the plan's dose unit, a V metric reports only in %, and a value
        /// of 100000.5 is refused.
        /// </summary>
        [Theory]
        [InlineData("V20Gy[%]", DoseValue.DoseUnit.Gy, true)]
        [InlineData("D2cc[Gy]", DoseValue.DoseUnit.Gy, true)]
        [InlineData("D95%[%]", DoseValue.DoseUnit.Gy, true)]
        [InlineData("Mean[cGy]", DoseValue.DoseUnit.cGy, true)]
        [InlineData("Mean[cGy]", DoseValue.DoseUnit.Gy, false)]
        [InlineData("V20Gy[Gy]", DoseValue.DoseUnit.Gy, false)]
        [InlineData("D2cc", DoseValue.DoseUnit.Gy, false)]
        [InlineData("V100000.5Gy[%]", DoseValue.DoseUnit.Gy, false)]
        [InlineData("", DoseValue.DoseUnit.Gy, false)]
        public void DvhObjectiveIsParsedAgainstThePlanDoseUnit(string objective, DoseValue.DoseUnit unit, bool valid)
        {
            Assert.Equal(valid, new MetricRow(unit) { DvhObjective = objective }.IsDvhObjectiveValid);
        }

        [Theory]
        [InlineData("<=45", true)]
        [InlineData(">2.5", true)]
        [InlineData("", true)]
        [InlineData("=45", false)]
        [InlineData("<=100001", false)]
        [InlineData("<=45 Gy", false)]
        public void GoalAndMustLimitsAreChecked(string limit, bool valid)
        {
            // Goal and Must take the same text and the objective is valid, so HasErrors reflects
            // only the limit rule: an operator such as <= or > with a bare number, or nothing at
            // all.
            var row = new MetricRow(DoseValue.DoseUnit.Gy) { DvhObjective = "Mean[Gy]", Goal = limit, Must = limit };
            Assert.Equal(valid, row.IsGoalValid);
            Assert.Equal(valid, !row.HasErrors);
        }

        [Fact]
        public void PropertyPathReadsThroughTheApiObjectsWithUnitsAndMachinePrecision()
        {
            // Precision 2 from the gantry limit turns 181.5 into 181.50, with its deg unit.
            var unit = new ExternalBeamTreatmentUnit
            {
                Id = "LINAC1",
                OperatingLimits = new TreatmentUnitOperatingLimits { GantryAngle = new TreatmentUnitOperatingLimit { Precision = 2, UnitString = "deg" } }
            };
            // SSD 955.26 comes out as 95.5 cm, one tenth of the value rounded to one decimal.
            var beam = new Beam { Id = "AP", TreatmentUnit = unit, SSD = 955.26, Plan = new PlanSetup { Id = "P1" } };
            var controlPoint = new ControlPoint { Beam = beam, GantryAngle = 181.5 };
            beam.ControlPoints = new[] { controlPoint };

            var gantry = new PropertyPath(typeof(ControlPoint), "GantryAngle").GetFormattedValue(controlPoint);
            var ssd = new PropertyPath(typeof(ControlPoint), "Beam.SSD").GetFormattedValue(controlPoint);
            var machine = new PropertyPath(typeof(ControlPoint), "Beam.TreatmentUnit").GetFormattedValue(controlPoint);
            // A last step that does not resolve yields the Id of the object reached, here the
            // beam's AP.
            var unknown = new PropertyPath(typeof(ControlPoint), "Beam.NoSuchProperty").GetFormattedValue(controlPoint);

            Assert.Equal("181.50", gantry.Value);
            Assert.Equal("deg", gantry.Unit);
            Assert.Equal("95.5", ssd.Value);
            Assert.Equal("cm", ssd.Unit);
            Assert.Equal("LINAC1", machine.Value);
            Assert.Equal("AP", unknown.Value);
        }

        [Fact]
        public void CalculateDvhGivesTheDvhsOfThePlanWithTheirOrigin()
        {
            var ptv = new Structure { Id = "PTV" };
            var body = new Structure { Id = "Body" };
            var plan = new PlanSetup { Id = "P1", Course = new Course { Id = "C1" }, StructureSet = new StructureSet { Structures = new[] { ptv, body } } };
            var dvh = new DVHData();
            // Only PTV has a DVH, so Body is left out of the result.
            plan.CumulativeDvhs[ptv] = dvh;

            var dvhs = new CalculateDvh(null).Calculate(plan).ToList();

            Assert.Same(dvh, dvhs.Single());
            Assert.Equal("C1\\P1\\PTV", CalculateDvh.GetDvhDetails(dvh));
            // GetDvhDetails gives course, plan and structure joined by backslashes for a DVH from
            // Calculate, and an empty string for any other.
            Assert.Equal(string.Empty, CalculateDvh.GetDvhDetails(new DVHData()));
        }

        [Fact]
        public void EndReportWritesTheReportDocumentToTheReportFolder()
        {
            var folder = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
            Directory.CreateDirectory(folder);
            try
            {
                var document = new ReportDocument { Title = "Plan report" };
                var section = new ReportSection { Header = "Notes" };
                section.Items.Add(new ReportTextParagraph { Header = "Dose", Text = "D95 < 57 Gy" });
                section.Items.Add(new ReportImage { Caption = "Logo", PngFilepath = Path.Combine(folder, "none.png"), InsertToHeader = true });
                document.Sections.Add(section);
                var patient = new Patient { Id = "123", FirstName = "Ann", LastName = "Lee" };

                // Pdf rendering is requested, yet the test reads the HTML file written under the
                // document title.
                new EndReport(null).Execute(new ReportData(document, patient, ReportData.ReportRendering.Pdf, folder));

                var html = File.ReadAllText(Path.Combine(folder, "Plan report.html"));
                Assert.Contains("Patient: Lee, Ann (123)", html);
                Assert.Contains("<h2>Notes</h2>", html);
                // Paragraph text is HTML-escaped, and the image whose file never exists leaves no
                // Logo figure caption.
                Assert.Contains("<p>D95 &lt; 57 Gy</p>", html);
                Assert.Contains("border-collapse", html);
                Assert.DoesNotContain("<figcaption>Logo", html);
            }
            finally
            {
                Directory.Delete(folder, true);
            }
        }
    }
}
