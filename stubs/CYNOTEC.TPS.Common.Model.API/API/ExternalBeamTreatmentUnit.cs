// Stands in for ExternalBeamTreatmentUnit of the treatment-planning host's scripting API (CYNOTEC.TPS.Common.Model.API): a plain holder of the data a caller sets.
namespace CYNOTEC.TPS.Common.Model.API
{
    public class ExternalBeamTreatmentUnit : ApiDataObject
    {
        public string MachineScaleDisplayName { get; set; }

        public TreatmentUnitOperatingLimits OperatingLimits { get; set; }
    }
}
