// Stands in for TreatmentUnitOperatingLimit of the treatment-planning host's scripting API (CYNOTEC.TPS.Common.Model.API): a plain holder of the data a caller sets.
namespace CYNOTEC.TPS.Common.Model.API
{
    public class TreatmentUnitOperatingLimit : ApiDataObject
    {
        public int? Precision { get; set; }

        public string UnitString { get; set; }
    }
}
