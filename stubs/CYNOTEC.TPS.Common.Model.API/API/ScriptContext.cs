// Stands in for ScriptContext of the treatment-planning host's scripting API (CYNOTEC.TPS.Common.Model.API): a plain holder of the data a caller sets.
namespace CYNOTEC.TPS.Common.Model.API
{
    public class ScriptContext
    {
        public Patient Patient { get; set; }

        public PlanSetup PlanSetup { get; set; }

        public User CurrentUser { get; set; }
    }
}
