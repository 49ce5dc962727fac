/*
 * Button sets for Message.Show; every set but OK adds a second button.
 */
namespace item.FenriVo.Wpf
{
    public enum MessageButton
    {
        OK,
        OKCancel,
        YesNo,
    }
}
