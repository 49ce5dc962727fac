/*
 * An array of doubles, read and written through one DoubleData element.
 */
namespace item.FenriVo.Models.DataObjects
{
    public class DoubleArrayData : ArrayData<double>
    {
        public DoubleArrayData(DoubleData value) : base(value)
        {
        }
    }
}
