// Stands in for PlanSetup of the treatment-planning host's scripting API (CYNOTEC.TPS.Common.Model.API): a plain holder of the data a caller sets.
using System.Collections.Generic;
using CYNOTEC.TPS.Common.Model.Types;

namespace CYNOTEC.TPS.Common.Model.API
{
    public class PlanSetup : PlanningItem
    {
        public Course Course { get; set; }

        public DoseValue TotalDose { get; set; }

        public DoseValue DosePerFraction { get; set; }

        public int? NumberOfFractions { get; set; }

        public double TreatmentPercentage { get; set; }

        public IEnumerable<Beam> Beams { get; set; }

        public string TargetVolumeID { get; set; }

        public ReferencePoint PrimaryReferencePoint { get; set; }

        public string PlanNormalizationMethod { get; set; }

        public double PlanNormalizationValue { get; set; }
    }
}
