/*
 * Hold the two parse results for a DVH objective returned as nullable values by InputValidator:
 * one with an evaluation point and its unit, one with only an operation.
 */
namespace CYNOTEC.TPS.VisualScripting.ReportActionPack.DvhMetrics
{
    internal struct DvhObjectiveWithMetric : IDvhObjective
    {
        public Unit OutputUnit { get; set; }
        internal OperationWithEvaluationPoint OperationWithEvaluationPoint { get; set; }
        internal double EvaluationPoint { get; set; }
        internal Unit PointUnit { get; set; }
    }

    internal struct DvhMetricWithoutLimit : IDvhObjective
    {
        public Unit OutputUnit { get; set; }
        internal OperationWithoutEvaluationLimit Operation { get; set; }
    }
}
