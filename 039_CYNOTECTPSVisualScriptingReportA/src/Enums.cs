/*
 * Public enums for report settings (caption source, comparison direction, dose quantity,
 * evaluation method, units), plus a delegate for an end action that receives a WPF window and
 * untyped data.
 */
using System.Windows;
using CYNOTEC.TPS.Common.Model.API;

namespace CYNOTEC.TPS.VisualScripting.ReportActionPack
{
    public enum CaptionModeEnum
    {
        Default,
        Custom,
        CalculationResultId
    }

    /// <summary>
    /// Operator and Unit share names with the enums in the DvhMetrics namespace, and code inside
    /// that namespace resolves these names to its own enums first.
    /// </summary>
    public enum Operator
    {
        LessThan,
        GreaterThan
    }

    public enum DoseType
    {
        MaxDose,
        MeanDose,
        VolumeAtDose,
        DoseAtVolume
    }

    public enum EvaluationMethod
    {
        VolumeAtDose,
        DoseAtVolume
    }

    public enum LimitPointUnit
    {
        Absolute,
        Relative
    }

    public enum Unit
    {
        Absolute,
        Relative,
        NoUnit
    }

    public enum PropertyUnit
    {
        Unknown,
        Mm,
        Factor,
        Percentage,
        Percentage100,
        Degree,
        Cm3,
        Seconds,
        Megavolts,
        AirKermaStrength,
        NonNeeded
    }

    internal delegate void ReportEndAction(Window wnd, object endActionData);
}
