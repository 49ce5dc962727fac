// Stands in for MLCPlanType of the treatment-planning host's scripting API (CYNOTEC.TPS.Common.Model.Types).
namespace CYNOTEC.TPS.Common.Model.Types
{
    public enum MLCPlanType
    {
        Static = 0,
        DoseDynamic = 1,
        ArcDynamic = 2,
        VMAT = 3,
        NotDefined = 999
    }
}
