/*
 * Array data of int values; its base gets one IntData.
 */
namespace item.FenriVo.Models.DataObjects
{
    public class IntArrayData : ArrayData<int>
    {
        public IntArrayData(IntData value) : base(value)
        {
        }
    }
}
