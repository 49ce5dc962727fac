using CYNOTEC.TPS.Common.Model.API;

namespace CYNOTEC.TPS.VisualScripting.ReportActionPack.DvhMetrics
{
    interface IDvhObjective
    {
        Unit OutputUnit { get; set; }
    }

    /// <summary>
    /// Shares the name Operator with the two-value enum in the parent namespace; code in this
    /// namespace resolves to this four-value set.
    /// </summary>
    enum Operator
    {
        Greater,
        Less,
        GreaterOrEqual,
        LessOrEqual
    }
   
    /// <summary>
    /// Operation without a specific evaluation limit
    /// </summary>
    enum OperationWithoutEvaluationLimit
    {
        /// <summary>
        /// Minimum dose in volume
        /// </summary>
        MinDose,
        /// <summary>
        /// Mean dose in volume
        /// </summary>
        MeanDose,
        /// <summary>
        /// Maximum dose in volume
        /// </summary>
        MaxDose
    }

    /// <summary>
    /// Operation with one evaluation point
    /// </summary>
    enum OperationWithEvaluationPoint
    {
        /// <summary>
        /// Absolute volume, relative volume, dose value or relative dose
        /// </summary>
        Volume,
        /// <summary>
        /// Absolute dose, relative dose, volume value or full volume.
        /// </summary>
        Dose
    }

    /// <summary>
    /// Unit of the evaluation limit, maximum/mean dose or volume.
    /// </summary>
    enum Unit
    {
        /// <summary>
        /// Units of volume
        /// </summary>
        CubicCentimeter,
        /// <summary>
        /// Units of dose
        /// </summary>
        Gy,
        /// <summary>
        /// Units of volume and dose
        /// </summary>
        Percentage,
        /// <summary>
        /// Listed last so the numeric values of the earlier members stay unchanged.
        /// </summary>
        cGy
    }

    /// <summary>
    /// A value type: assigning or passing a Metric copies both fields.
    /// </summary>
    struct Metric
    {
        internal Operator ComparisonOperator;
        internal double Value;
    }
}
