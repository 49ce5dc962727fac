/*
 * A gearbox product, with only Product's number, name and documents.
 */
namespace item.FenriVo.Models.InitialOperation
{
    public class GearBoxData : Product
    {
    }
}
