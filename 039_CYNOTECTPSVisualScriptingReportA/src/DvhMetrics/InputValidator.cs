/*
 * Parses and validates user-typed DVH metric and limit strings into typed records. Each input
 * passes a length check and an anchored regular expression; named groups are then mapped to enum
 * values and units, and numbers are parsed with the invariant culture. The private helpers share
 * an inverted convention: they return true when parsing fails and false on success, with the
 * result in an out parameter. When a dose unit is given at construction, any Gy or cGy unit in the
 * string must match it, and the public methods return null rather than throwing on bad input.
 */
using System;
using System.Globalization;
using System.Text.RegularExpressions;
using CYNOTEC.TPS.Common.Model.Types;

namespace CYNOTEC.TPS.VisualScripting.ReportActionPack.DvhMetrics
{
    internal class InputValidator
    {
        /// <summary>
        /// Matches volume metrics such as V20Gy[%] or V95.5%[cc]: a volume read at a dose point
        /// given in %, Gy or cGy, reported in % or cc.
        /// </summary>
        private const string VolumeObjective =
            @"^(?<OperationWithEvaluationPoint>V)(?<evalpoint>((\d+\.\d+)|\d+))(?<evalpointtype>(%|Gy|cGy))\[(?<outputtype>(%|cc))\]$";

        /// <summary>
        /// Matches dose metrics such as D2cc[Gy] or D50%[%]: a dose read at a volume point given in
        /// % or cc, reported in %, Gy or cGy.
        /// </summary>
        private const string DoseObjective =
            @"^(?<OperationWithEvaluationPoint>D)(?<evalpoint>((\d+\.\d+)|\d+))(?<evalpointtype>(%|cc))\[(?<outputtype>(%|Gy|cGy))\]$";

        /// <summary>
        /// Matches Min[Gy], Max[%], Mean[cGy] or the bare word Volume; only the first form fills
        /// the operator and outputtype groups.
        /// </summary>
        private const string MinmaxmeanObjective =
            @"^((?<operator>(M(in|ax|ean)))\[(?<outputtype>(%|Gy|cGy))\]|(?<volume>(Volume)))$";

        /// <summary>
        /// Matches a comparison and an unsigned number, e.g. &gt;=50.5; regex backtracking lets
        /// &gt;= and &lt;= match even though &gt; and &lt; are listed first.
        /// </summary>
        private const string LimitRegEx = @"^(?<operator>(>|<|>=|<=))(?<value>((\d+\.\d+)|\d+))$";


        /// <summary>
        /// Upper bound for evaluation points and limit values; a value equal to it still passes.
        /// </summary>
        private const double MaxUserInputValue = 100000;
        /// <summary>
        /// Length cap for metric strings, checked in GetDvhMetric before any regex runs.
        /// </summary>
        private const int MaxMetricStringLenght = 18;
        /// <summary>
        /// Length cap for limit strings; e.g. &lt;=99999.9 has nine characters and is rejected.
        /// </summary>
        private const int MaxLimitStringLenght = 8;
        /// <summary>
        /// Dose unit that Gy and cGy units in parsed metrics must agree with; Unknown turns that
        /// check off.
        /// </summary>
        private readonly DoseValue.DoseUnit m_doseUnit;


        public InputValidator() { }

        public InputValidator(DoseValue.DoseUnit doseUnit)
        {
            m_doseUnit = doseUnit;
        }

        /// <summary>
        /// Parses Min, Max or Mean metrics with no length check; the bare Volume form matches the
        /// pattern but yields null because no operator maps.
        /// </summary>
        internal DvhMetricWithoutLimit? GetDvhMetricWithoutEvalPoint(string metric)
        {
            return ParseDvhMetricWithoutEvalPoint(metric, MinmaxmeanObjective, m_doseUnit);
        }

        /// <summary>
        /// Parses a limit such as &lt;20 into a Metric; e.g. &gt;=50.5 gives GreaterOrEqual with
        /// value 50.5, while 100001 or a missing operator gives null.
        /// </summary>
        internal Metric? GetDvhLimit(string limit)
        {
            if (string.IsNullOrWhiteSpace(limit) || limit.Length > MaxLimitStringLenght)
                return null;

            var regEx = new Regex(LimitRegEx);
            var match = regEx.Match(limit);

            if (!match.Success)
                return null;

            if (GetOperator(match, out var op))
                return null;

            if (GetMetricValue(match, out var value) || !value.HasValue || (value.Value > MaxUserInputValue))
                return null;

            return new Metric { ComparisonOperator = op, Value = value.Value };
        }

        /// <summary>
        /// Returns true only when a non-empty value fails to parse; an empty group returns false
        /// with a null value, which the caller rejects through its HasValue check.
        /// </summary>
        private bool GetMetricValue(Match match, out double? value)
        {
            var v = match.Groups["value"].Value;
            if (string.IsNullOrWhiteSpace(v))
            {
                value = null;
                return false;
            }

            value = ParseDouble(v);
            return value == null;
        }


        /// <summary>
        /// Maps the operator text to the Operator enum; unknown text sets Greater as a placeholder
        /// and returns true to signal failure.
        /// </summary>
        private static bool GetOperator(Match match, out Operator op)
        {
            var oper = match.Groups["operator"].Value;
            switch (oper)
            {
                case ">=":
                    op = Operator.GreaterOrEqual;
                    break;
                case "<=":
                    op = Operator.LessOrEqual;
                    break;
                case ">":
                    op = Operator.Greater;
                    break;
                case "<":
                    op = Operator.Less;
                    break;
                default:
                    op = Operator.Greater;
                    return true;
            }

            return false;
        }


        /// <summary>
        /// Matches the Min/Max/Mean pattern, maps the operator and output unit, then rejects a Gy
        /// or cGy output that differs from the configured dose unit; a % output passes whatever the
        /// unit.
        /// </summary>
        private DvhMetricWithoutLimit? ParseDvhMetricWithoutEvalPoint(string metric, string regex, DoseValue.DoseUnit doseUnit
        )
        {
            var regEx = new Regex(regex);
            var match = regEx.Match(metric);

            if (!match.Success)
                return null;

            var operation = GetOperationWithoutEvalPoint(match);

            if (operation == null) return null;

            if (GetOperationOutputType(match, operation.Value, out var operationOutputUnit))
                return null;

            if (doseUnit != DoseValue.DoseUnit.Unknown)
            {
                if ((operationOutputUnit == Unit.Gy && doseUnit != DoseValue.DoseUnit.Gy) ||
                    (operationOutputUnit == Unit.cGy && doseUnit != DoseValue.DoseUnit.cGy))
                    return null;
            }

            return new DvhMetricWithoutLimit { Operation = operation.Value, OutputUnit = operationOutputUnit };
        }

        /// <summary>
        /// Builds an objective from a V or D match; the evaluation point is parsed and capped, then
        /// both the point unit and the output unit must agree with the configured dose unit, e.g.
        /// V20Gy[%] fails when that unit is cGy.
        /// </summary>
        private DvhObjectiveWithMetric? ParseDvhMetricObjective(string objective, string regex, DoseValue.DoseUnit doseUnit)
        {
            var regEx = new Regex(regex);
            var match = regEx.Match(objective);

            if (!match.Success)
                return null;

            var operation = GetOperation(match);

            if (GetEvaluationPoint(match, out var evalPoint) || !evalPoint.HasValue || (evalPoint.Value > MaxUserInputValue))
                return null;

            if (GetEvaluationPointType(match, operation, out var evalPointUnit))
                return null;

            if (doseUnit != DoseValue.DoseUnit.Unknown)
            {
                if ((evalPointUnit == Unit.Gy && doseUnit != DoseValue.DoseUnit.Gy) || (evalPointUnit == Unit.cGy && doseUnit != DoseValue.DoseUnit.cGy))
                    return null;
            }

            if (GetOperationOutputType(match, operation, out var operationOutputUnit))
                return null;

            if (doseUnit != DoseValue.DoseUnit.Unknown)
            {
                if ((operationOutputUnit == Unit.Gy && doseUnit != DoseValue.DoseUnit.Gy) ||
                (operationOutputUnit == Unit.cGy && doseUnit != DoseValue.DoseUnit.cGy))
                    return null;
            }

            return new DvhObjectiveWithMetric { OperationWithEvaluationPoint = operation, EvaluationPoint = evalPoint.Value, PointUnit = evalPointUnit, OutputUnit = operationOutputUnit };
        }

        /// <summary>
        /// Tries the volume pattern first and the dose pattern only when it returns null; the
        /// anchored leading V or D means at most one can match.
        /// </summary>
        internal DvhObjectiveWithMetric? GetDvhMetric(string metric)
        {
            if (string.IsNullOrWhiteSpace(metric) || (metric.Length > MaxMetricStringLenght))
                return null;

            return ParseDvhMetricObjective(metric, VolumeObjective, m_doseUnit) ?? ParseDvhMetricObjective(metric, DoseObjective, m_doseUnit);
        }

        /// <summary>
        /// For volume operations any output other than % becomes cc; for dose operations
        /// unrecognized text falls back to Percentage without signalling failure.
        /// </summary>
        private static bool GetOperationOutputType(Match match, OperationWithEvaluationPoint operationWithEvaluationPoint, out Unit operationOutputUnit)
        {
            {
                var operationOutput = match.Groups["outputtype"].Value;
                switch (operationWithEvaluationPoint)
                {
                    case OperationWithEvaluationPoint.Volume:
                        operationOutputUnit = (operationOutput == "%") ? Unit.Percentage : Unit.CubicCentimeter;
                        break;

                    case OperationWithEvaluationPoint.Dose:
                        switch (operationOutput)
                        {
                            case "%":
                                operationOutputUnit = Unit.Percentage;
                                break;

                            case "cGy":
                                operationOutputUnit = Unit.cGy;
                                break;

                            case "Gy":
                                operationOutputUnit = Unit.Gy;
                                break;

                            default:
                                operationOutputUnit = Unit.Percentage;
                                break;
                        }

                        break;

                    default:
                        operationOutputUnit = Unit.Percentage;
                        return true;
                }

                return false;
            }
        }

        /// <summary>
        /// Unlike the overload above, unrecognized output text fails with true; the operation
        /// argument is not consulted.
        /// </summary>
        private static bool GetOperationOutputType(Match match, OperationWithoutEvaluationLimit operationWithoutEvaluationPoint, out Unit operationOutputUnit)
        {
            {
                var operationOutput = match.Groups["outputtype"].Value;
                operationOutputUnit = Unit.Percentage;
                switch (operationOutput)
                {
                    case "%":
                        operationOutputUnit = Unit.Percentage;
                        break;

                    case "Gy":
                        operationOutputUnit = Unit.Gy;
                        break;

                    case "cGy":
                        operationOutputUnit = Unit.cGy;
                        break;

                    default:
                        return true;
                }

                return false;
            }
        }

        /// <summary>
        /// Volume operations read a dose point unit (%, Gy, cGy) and dose operations a volume point
        /// unit (cc or %); unknown text under Volume becomes Percentage.
        /// </summary>
        private static bool GetEvaluationPointType(Match match, OperationWithEvaluationPoint operationWithEvaluationPoint, out Unit pointUnit)
        {
                var pointUnitOfOperation = match.Groups["evalpointtype"].Value;
                switch (operationWithEvaluationPoint)
                {
                    case OperationWithEvaluationPoint.Volume:
                        switch (pointUnitOfOperation)
                        {
                            case "%":
                                pointUnit = Unit.Percentage;
                                break;

                            case "cGy":
                                pointUnit = Unit.cGy;
                                break;

                            case "Gy":
                                pointUnit = Unit.Gy;
                                break;

                            default:
                                pointUnit = Unit.Percentage;
                                break;
                        }

                        break;

                    case OperationWithEvaluationPoint.Dose:
                        pointUnit = (pointUnitOfOperation == "cc") ? Unit.CubicCentimeter : Unit.Percentage;
                        break;

                    default:
                        pointUnit = Unit.Percentage;
                        return true;
                }

                return false;

        }

        /// <summary>
        /// Returns true when the evalpoint group does not parse, leaving the out value null.
        /// </summary>
        private bool GetEvaluationPoint(Match match, out double? evaluationPoint)
        {
            evaluationPoint = ParseDouble(match.Groups["evalpoint"].Value);
            return evaluationPoint == null;
        }

        /// <summary>
        /// Returns null for any text other than Min, Mean or Max, including the empty group left by
        /// the bare Volume alternative.
        /// </summary>
        private static OperationWithoutEvaluationLimit? GetOperationWithoutEvalPoint(Match match)
        {
            var operation = match.Groups["operator"].Value;
            OperationWithoutEvaluationLimit? operationWithoutEvaluationPoint;
            switch (operation)
            {
                case "Min":
                    operationWithoutEvaluationPoint = OperationWithoutEvaluationLimit.MinDose;
                    break;

                case "Mean":
                    operationWithoutEvaluationPoint = OperationWithoutEvaluationLimit.MeanDose;
                    break;

                case "Max":
                    operationWithoutEvaluationPoint = OperationWithoutEvaluationLimit.MaxDose;
                    break;

                default:
                    operationWithoutEvaluationPoint = null;
                    break;
            }

            return operationWithoutEvaluationPoint;
        }


        /// <summary>
        /// Any text other than V, including an empty group, is treated as Dose.
        /// </summary>
        private static OperationWithEvaluationPoint GetOperation(Match match)
        {
            var operation = match.Groups["OperationWithEvaluationPoint"].Value;
            return (operation == "V") ? OperationWithEvaluationPoint.Volume : OperationWithEvaluationPoint.Dose;
        }

        /// <summary>
        /// Parses with the invariant culture so a dot is the decimal separator; each listed parse
        /// exception becomes null instead of propagating.
        /// </summary>
        private double? ParseDouble(string doubleInString)
        {
            try
            {
                return double.Parse(doubleInString, CultureInfo.InvariantCulture);
            }
            catch (FormatException)
            {
                return null;
            }
            catch (OverflowException)
            {
                return null;
            }
            catch (ArgumentNullException)
            {
                return null;
            }
            catch (ArgumentException)
            {
                return null;
            }
        }


    }

}
