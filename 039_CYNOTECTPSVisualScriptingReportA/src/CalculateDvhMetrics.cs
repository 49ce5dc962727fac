using System;
using System.Collections.Generic;
using System.Globalization;
using System.Xml.Serialization;
using CYNOTEC.TPS.Common.Model.API;
using CYNOTEC.TPS.Common.Model.Types;
using CYNOTEC.TPS.VisualScripting.ElementInterface;
using CYNOTEC.TPS.VisualScripting.ReportActionPack.DvhMetrics;

namespace CYNOTEC.TPS.VisualScripting.ReportActionPack
{
    /// <summary>
    /// This asset allows users to calculate DVH metrics e.g. the dose received by X % or Y cc of the volume
    /// </summary>
    public class CalculateDvhMetrics : VisualScriptElement
    {
        // Instance of the design time data
        private CalculateDvhMetricsViewModel.CalculateDvhMetricsDesignTimeDetails m_designTimeDetails;

        // The host that will be running this asset
        private readonly IVisualScriptElementRuntimeHost m_runtimeHost;

        /// <summary>
        /// Constructor used during design time.
        /// </summary>
        public CalculateDvhMetrics()
        {
            CategorizationTag = "Reporting";
        }

        /// <summary>
        /// Constructor used during run time.
        /// </summary>
        /// <param name="host"> Host that will be running this asset </param>
        public CalculateDvhMetrics(IVisualScriptElementRuntimeHost host)
        {
            m_runtimeHost = host;
        }

        /// <summary>
        /// Method that will be executed. Calculates metrics for a single plan
        /// </summary>
        /// <param name="planSetup"> Input plan </param>
        /// <returns> List of report tables. This will always contain one table </returns>
        [ActionPackExecuteMethod]

        public List<ReportTable> Calculate(PlanSetup planSetup)
        {
            // Fails before any table is built, so an invalid plan yields an exception rather than
            // a table with only a header row.
            ValidateInputArgument(planSetup);

            var table = AddDvhMetricsTable("DVH Metrics Table");

            // The metric list is read from the design-time details, so m_designTimeDetails must
            // already be set when this runs; the cast assumes its Data is a DvhMetricsData.
            foreach (var metric in ((DvhMetricsData)m_designTimeDetails.Data).DvhMetricLimits)
            {
                AddRowToTable(planSetup, metric, table);
            }

            return new List<ReportTable> { table };
        }

        /// <summary>
        /// Method that will be executed. Calculates metrics for multiple plans
        /// </summary>
        /// <param name="planSetups"> Input plans </param>
        /// <returns> List of report tables. This will always contain one table </returns>
        [ActionPackExecuteMethod]
        public List<ReportTable> Calculate(IEnumerable<PlanSetup> planSetups)
        {
            // One table is shared by every plan, so rows for all plans follow one after another
            // under a single header row.
            var table = AddDvhMetricsTable("DVH Metrics Table");
            
            foreach (var planSetup in planSetups)
            {
                // Validation happens per plan inside the loop, so a null plan partway through
                // throws after rows for earlier plans have already been added to the table.
                ValidateInputArgument(planSetup);

                foreach (var metric in ((DvhMetricsData)m_designTimeDetails.Data).DvhMetricLimits)
                {
                    AddRowToTable(planSetup, metric, table);
                }
            }

            return new List<ReportTable> { table };
        }

        /// <summary>
        /// Every structure in the set is checked against the metric, so a metric can add several
        /// rows when more than one structure matches it, and none when nothing matches.
        /// </summary>
        private void AddRowToTable(PlanSetup planSetup, DvhMetricsData.Metric metric, ReportTable table)
        {
            foreach (var structure in planSetup.StructureSet.Structures)
            {
                // First try matching by name
                if (metric.StructureId.Equals(structure.Id, StringComparison.InvariantCultureIgnoreCase))
                {
                    AddRow(structure, planSetup, table, metric);
                    // A direct id match skips the dictionary lookup, so a structure that matches
                    // by both id and dictionary gets only one row.
                    continue;
                }

                // Reached only when the id does not match directly; it falls back to the host's
                // structure name dictionary.
                SearchStructureFromNameDictionary(structure, planSetup, table, metric);
            }
        }

        private static void ValidateInputArgument(PlanSetup planSetup)
        {
            if (planSetup == null)
            {
                throw new ArgumentNullException();
            }

            // Both the structure set and its structure list are read later without further checks,
            // so both must be present.
            if (planSetup.StructureSet == null || planSetup.StructureSet.Structures == null)
            {
                throw new ArgumentException();
            }
        }

        private static ReportTable AddDvhMetricsTable(string caption)
        {
            // RowCount starts at 1 for the header row; AddRow raises it by one for each data row
            // it appends.
            ReportTable table = new ReportTable()
            {
                ColumnCount = 9,
                RowCount = 1,
                Caption = caption,
                HasHeaderRow = true
            };

            // The order of these nine header cells must match the order of the cells appended in
            // AddRow, which is course, plan, structure, volume, objective, goal, must, priority,
            // achieved.
            table.AppendCell(new ReportTableCell() { Text = "Course ID" });
            table.AppendCell(new ReportTableCell() { Text = "PlanSetup ID" });
            table.AppendCell(new ReportTableCell() { Text = "Structure ID" });        
            table.AppendCell(new ReportTableCell() { Text = "Volume (cc)" });
            table.AppendCell(new ReportTableCell() { Text = "DVH Objective" });
            table.AppendCell(new ReportTableCell() { Text = "Goal" });
            table.AppendCell(new ReportTableCell() { Text = "Must" });
            table.AppendCell(new ReportTableCell() { Text = "Priority" });
            table.AppendCell(new ReportTableCell() { Text = "Achieved" });

            return table;
        }

        private void SearchStructureFromNameDictionary(Structure structure, PlanSetup planSetup, ReportTable table, DvhMetricsData.Metric metric)
        {
            // Without a dictionary a structure with a different id simply gets no row for this
            // metric.
            if (m_runtimeHost.StructureNameDictionary == null)
            {
                return;
            }

            foreach (var entry in m_runtimeHost.StructureNameDictionary)
            {
                // Each key that equals the metric's structure id is checked; a structure id listed
                // more than once under matching keys adds one row for each listing.
                if (metric.StructureId.Equals(entry.Key, StringComparison.InvariantCultureIgnoreCase))
                {
                    // Names match. No let's check the dictionary registrations
                    foreach (var registration in entry.Value)
                    {
                        if (registration.Equals(structure.Id, StringComparison.InvariantCultureIgnoreCase))
                        {
                            // Found a registration for both names so let's extract the objective for this structure
                            AddRow(structure, planSetup, table, metric);
                        }
                    }
                }
            }
        }

        private static DoseValue CalculateDoseAtVolume(Structure structure, PlanSetup planSetup, DvhObjectiveWithMetric metric)
        {
            var volume = metric.EvaluationPoint;
            // Any point unit other than cc is read as a relative volume, so a percentage point
            // such as D 10% asks for the dose at 10 % of the structure volume.
            var volumePresentation = (metric.PointUnit == DvhMetrics.Unit.CubicCentimeter) ? VolumePresentation.AbsoluteCm3 : VolumePresentation.Relative;
            // Gy or cGy asks for an absolute dose; any other output unit asks for a relative dose.
            var doseValuePresentation = (metric.OutputUnit == DvhMetrics.Unit.Gy || metric.OutputUnit == DvhMetrics.Unit.cGy) ? DoseValuePresentation.Absolute : DoseValuePresentation.Relative;

            DoseValue doseAtVolume = planSetup.GetDoseAtVolume(structure, volume, volumePresentation, doseValuePresentation);

            // The API picks Gy or cGy from the system setting, so an objective written in the
            // other absolute unit throws here instead of reporting a value in the wrong unit.
            if (((doseAtVolume.Unit == DoseValue.DoseUnit.Gy) && (metric.OutputUnit != DvhMetrics.Unit.Gy)) ||
                ((doseAtVolume.Unit == DoseValue.DoseUnit.cGy) && (metric.OutputUnit != DvhMetrics.Unit.cGy)) ||
                ((doseAtVolume.Unit == DoseValue.DoseUnit.Percent) && (metric.OutputUnit != DvhMetrics.Unit.Percentage)))
            {
                throw new ApplicationException("Dose units do not match: system uses " + doseAtVolume.Unit + ", but script has " + metric.OutputUnit);
            }

            return doseAtVolume;
        }

        private static double CalculateVolumeAtDose(Structure structure, PlanSetup planSetup, DvhObjectiveWithMetric metric)
        {
            DoseValue doseValue;
            // Only dose units can be an evaluation point for a volume query; a cc point throws.
            switch (metric.PointUnit)
            {
                case DvhMetrics.Unit.Gy:
                    doseValue = new DoseValue(metric.EvaluationPoint, DoseValue.DoseUnit.Gy);
                    break;
                case DvhMetrics.Unit.cGy:
                    doseValue = new DoseValue(metric.EvaluationPoint, DoseValue.DoseUnit.cGy);
                    break;
                case DvhMetrics.Unit.Percentage:
                    doseValue = new DoseValue(metric.EvaluationPoint, DoseValue.DoseUnit.Percent);
                    break;
                default:
                    throw new ArgumentException("Unknown metric.PointUnit");
            }

            // A cc output gives absolute volume, and any other output gives relative volume.
            VolumePresentation presentation = (metric.OutputUnit == DvhMetrics.Unit.CubicCentimeter) ? VolumePresentation.AbsoluteCm3 : VolumePresentation.Relative;

            return planSetup.GetVolumeAtDose(structure, doseValue, presentation);
        }

        private void AddRow(Structure structure, PlanSetup planSetup, ReportTable table, DvhMetricsData.Metric metric)
        {
            // The row count is raised before the nine cells are appended, so it stays in step with
            // the cells added.
            table.RowCount++;
          
            AddTextToTableCell(table, planSetup.Course.Id);          
            AddTextToTableCell(table, planSetup.Id);
            AddTextToTableCell(table, structure.Id);
            // Rounded to one decimal with the invariant culture, so 12.345 cc is shown as "12.3"
            // whatever the regional settings are.
            var volume = System.Math.Round(structure.Volume, 1).ToString(System.Globalization.CultureInfo.InvariantCulture);
            AddTextToTableCell(table, volume);

            AddTextToTableCell(table, metric.DvhObjective);
            AddTextToTableCell(table, metric.Goal);
            AddTextToTableCell(table, metric.Must);
            AddTextToTableCell(table, metric.Priority);

            // Calculate the objective
            InputValidator validator = new InputValidator();
            // Returns null when the objective text has no evaluation point, such as Dmean, and the
            // calculation then takes the other path.
            DvhObjectiveWithMetric? objectiveWithEvalPoint = validator.GetDvhMetric(metric.DvhObjective);

            string calculationUnit = "";

            string calculationResult = GetAchievedColumnText(structure, planSetup, metric, objectiveWithEvalPoint, validator, ref calculationUnit);

            // With an empty unit the cell ends in a trailing space, for example "Error in
            // calculation ".
            string calculationResultWithUnit = calculationResult.ToString(System.Globalization.CultureInfo.InvariantCulture) + " " + calculationUnit;

            // Store result to table
            AddTextToTableCell(table, calculationResultWithUnit);
        }

        private static string GetAchievedColumnText(Structure structure, PlanSetup planSetup, DvhMetricsData.Metric metric, DvhObjectiveWithMetric? dvhObjective, InputValidator validator, ref string calculationUnit)
        {
            string calculationResult;

            if (dvhObjective != null)
            {
                // dvh Objective has a evaluation point e.g. V 25 Gy or D 10%
                calculationResult = GetResultFromDvhObjectiveWithEvalPoint(structure, planSetup, dvhObjective, out calculationUnit);
            }
            else
            {
                // Dvh objective does not have a evaluation point e.g. Dmean or Dmax
                calculationResult = GetResultFromDvhObjectWithoutEvalPoint(structure, planSetup, metric, validator, out calculationUnit);
            }

            return calculationResult;
        }

        private static string GetResultFromDvhObjectWithoutEvalPoint(Structure structure, PlanSetup planSetup, DvhMetricsData.Metric metric, InputValidator validator, out string calculationUnit)
        {
            calculationUnit = "";
            // This text is kept only when the objective cannot be read as either kind of metric.
            string calculationResult = "Error in calculation";

            var objectiveWithoutEvalPoint = validator.GetDvhMetricWithoutEvalPoint(metric.DvhObjective);
            if (objectiveWithoutEvalPoint != null)
            {
                var settings = objectiveWithoutEvalPoint.Value.OutputUnit == DvhMetrics.Unit.Gy || objectiveWithoutEvalPoint.Value.OutputUnit == DvhMetrics.Unit.cGy ? DoseValuePresentation.Absolute : DoseValuePresentation.Relative;

                // A bin width of 1 is passed; only the min, mean and max doses are read from the
                // result.
                DVHData result = planSetup.GetDVHCumulativeData(structure, settings, VolumePresentation.Relative, 1);
                if (result == null)
                {
                    // A missing DVH is shown as N/A rather than stopping the script.
                    return "N/A";
                }

                DoseValue outputValue;
                switch (objectiveWithoutEvalPoint.Value.Operation)
                {
                    case OperationWithoutEvaluationLimit.MinDose:
                        outputValue = result.MinDose;
                        break;
                    case OperationWithoutEvaluationLimit.MeanDose:
                        outputValue = result.MeanDose;
                        break;
                    case OperationWithoutEvaluationLimit.MaxDose:
                        outputValue = result.MaxDose;
                        break;
                    default:
                        throw new ArgumentException("Unknown objectiveWithoutEvalPoint.Value.Operation");
                }

                // The same unit check as for the dose at a volume: a Gy objective on a cGy system
                // throws.
                if (((outputValue.Unit == DoseValue.DoseUnit.Gy) && (objectiveWithoutEvalPoint.Value.OutputUnit != DvhMetrics.Unit.Gy)) ||
                  ((outputValue.Unit == DoseValue.DoseUnit.cGy) && (objectiveWithoutEvalPoint.Value.OutputUnit != DvhMetrics.Unit.cGy)) ||
                  ((outputValue.Unit == DoseValue.DoseUnit.Percent) && (objectiveWithoutEvalPoint.Value.OutputUnit != DvhMetrics.Unit.Percentage)))
                {
                    throw new ApplicationException("Dose units do not match: system uses " + outputValue.Unit + ", but script has " + objectiveWithoutEvalPoint.Value.OutputUnit);
                }

                calculationResult = outputValue.ValueAsString;

                switch (objectiveWithoutEvalPoint.Value.OutputUnit)
                {
                    case DvhMetrics.Unit.Gy:
                        calculationUnit = "Gy";
                        break;
                    case DvhMetrics.Unit.cGy:
                        calculationUnit = "cGy";
                        break;
                    case DvhMetrics.Unit.Percentage:
                        calculationUnit = "%";
                        break;
                }
            }

            return calculationResult;
        }

        private static string GetResultFromDvhObjectiveWithEvalPoint(Structure structure, PlanSetup planSetup, DvhObjectiveWithMetric? dvhObjective, out string calculationUnit)
        {
            calculationUnit = "";
            string calculationResult = null;
            if (dvhObjective != null)
            {
                switch (dvhObjective.Value.OperationWithEvaluationPoint)
                {
                    case OperationWithEvaluationPoint.Volume:
                        {
                            var volumeAtDose = CalculateVolumeAtDose(structure, planSetup, dvhObjective.Value);
                            switch (dvhObjective.Value.OutputUnit)
                            {
                                case DvhMetrics.Unit.Percentage:
                                    // Percentage and cc results are both rounded to one decimal,
                                    // so 45.67 becomes "45.7".
                                    calculationResult = System.Math.Round(volumeAtDose, 1).ToString(CultureInfo.InvariantCulture);
                                    break;
                                case DvhMetrics.Unit.CubicCentimeter:
                                    calculationResult = System.Math.Round(volumeAtDose, 1).ToString(CultureInfo.InvariantCulture);
                                    break;
                                default:
                                    throw new ApplicationException("Invalid output unit for volume at dose.");
                            }

                            break;
                        }

                    case OperationWithEvaluationPoint.Dose:
                        {
                            var doseAtVolume = CalculateDoseAtVolume(structure, planSetup, dvhObjective.Value);
                            calculationResult = doseAtVolume.ValueAsString;

                            break;
                        }

                    default:
                        throw new ApplicationException("Unknown dvhObjective.Value.OperationWithEvaluationPoint");
                }

                switch (dvhObjective.Value.OutputUnit)
                {
                    case DvhMetrics.Unit.Gy:
                        calculationUnit = "Gy";
                        break;
                    case DvhMetrics.Unit.cGy:
                        calculationUnit = "cGy";
                        break;
                    case DvhMetrics.Unit.CubicCentimeter:
                        calculationUnit = "cc";
                        break;
                    case DvhMetrics.Unit.Percentage:
                        calculationUnit = "%";
                        break;
                }
            }

            return calculationResult;
        }

        private static void AddTextToTableCell(ReportTable table, string text)
        {
            table.AppendCell(new ReportTableCell() { Text = text });
        }

        /// <summary>
        /// Name for Scripting to be shown during design time
        /// </summary>
        public override string DisplayName { get { return "Calculate DVH Metrics"; } }

        /// <summary>
        /// Value specifies if the dictionary of stored structures is passed to the asset during run time
        /// </summary>
        public override bool RequiresStructureNameDictionary { get { return true; } }

        /// <summary>
        /// Value specifies if the asset has a design time details view that is shown within Scripting
        /// </summary>
        public override bool RequiresDetailedView { get { return true; } }

        /// <summary>
        /// Reference to the instance of <see cref="IDesignTimeDetails"/> that defines the appearance of the UI shown during design time.
        /// </summary>
        public override IDesignTimeDetails DesignTimeDetails
        {
            get
            {
                if (m_designTimeDetails == null)
                {
                    m_designTimeDetails = new CalculateDvhMetricsViewModel.CalculateDvhMetricsDesignTimeDetails();
                }
                return m_designTimeDetails;
            }
        }
    }

    /// <summary>
    /// A class for storing individual DVH metric data.
    /// </summary>
    [Serializable()]
    [XmlRoot("DetailsData")]
    public class DvhMetricsData
    {
        /// <summary>
        /// List of DVH points for which corresponding DVH objectives will be checked.
        /// </summary>
        public List<Metric> DvhMetricLimits = new List<Metric>();

        /// <summary>
        /// Represents an individual data point to be analysed.
        /// </summary>
        public struct Metric
        {
            /// <summary>
            /// Gets or sets a structure id for the target structure .
            /// </summary>
            public string StructureId { get; set; }

            /// <summary>
            /// Gets or sets a DVH objective that will be checked.
            /// </summary>
            public string DvhObjective { get; set; }

            /// <summary>
            /// Gets or sets a Goal value for a DVH point.
            /// </summary>
            public string Goal { get; set; }

            /// <summary>
            /// Gets or sets a string indicating wheter the DVH objective is a "Must".
            /// </summary>
            public string Must { get; set; }

            /// <summary>
            /// Gets or sets a string indicating wheter the DVH objective is a "Priority".
            /// </summary>
            public string Priority { get; set; }
        }
    }

}
