/*
 * Icons an ErrorMessage shows; Information is used unless a caller sets another.
 */
namespace item.FenriVo.Wpf
{
    public enum MessageIcon
    {
        Information,
        Warning,
        Error,
    }
}
