// Stands in for DVHData of the treatment-planning host's scripting API (CYNOTEC.TPS.Common.Model.API): a plain holder of the data a caller sets.
using CYNOTEC.TPS.Common.Model.Types;

namespace CYNOTEC.TPS.Common.Model.API
{
    public class DVHData
    {
        public DVHPoint[] CurveData { get; set; }

        public DoseValue MinDose { get; set; }

        public DoseValue MaxDose { get; set; }

        public DoseValue MeanDose { get; set; }

        /// <summary>
        /// Structure volume in cm3.
        /// </summary>
        public double Volume { get; set; }

        public double Coverage { get; set; }

        public double SamplingCoverage { get; set; }
    }
}
