// Stands in for SeriesModality of the treatment-planning host's scripting API (CYNOTEC.TPS.Common.Model.Types).
namespace CYNOTEC.TPS.Common.Model.Types
{
    public enum SeriesModality
    {
        CT,
        MR,
        RTIMAGE
    }
}
