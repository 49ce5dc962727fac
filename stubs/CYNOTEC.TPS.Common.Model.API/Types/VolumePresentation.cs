// Stands in for VolumePresentation of the treatment-planning host's scripting API (CYNOTEC.TPS.Common.Model.Types).
namespace CYNOTEC.TPS.Common.Model.Types
{
    public enum VolumePresentation
    {
        Relative,
        AbsoluteCm3
    }
}
