/*
 * A limit switch product, with only Product's number, name and documents.
 */
namespace item.FenriVo.Models.InitialOperation
{
    public class LimitSwitchData : Product
    {
    }
}
