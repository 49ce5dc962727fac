/*
 * Array data of uint values; its base gets one UIntData.
 */
namespace item.FenriVo.Models.DataObjects
{
    public class UIntArrayData : ArrayData<uint>
    {
        public UIntArrayData(UIntData value) : base(value)
        {
        }
    }
}
