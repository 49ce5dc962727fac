// Stands in for TreatmentUnitOperatingLimits of the treatment-planning host's scripting API (CYNOTEC.TPS.Common.Model.API): a plain holder of the data a caller sets.
namespace CYNOTEC.TPS.Common.Model.API
{
    public class TreatmentUnitOperatingLimits
    {
        public TreatmentUnitOperatingLimit MU { get; set; }

        public TreatmentUnitOperatingLimit CollimatorAngle { get; set; }

        public TreatmentUnitOperatingLimit GantryAngle { get; set; }

        public TreatmentUnitOperatingLimit PatientSupportAngle { get; set; }
    }
}
