/*
 * The limit switch kinds; None comes first, so it is 0 and the default.
 */
namespace item.FenriVo.Models.InitialOperation
{
    public enum LimitSwitchType
    {
        None,
        Opener,
        Closer,
    }
}
