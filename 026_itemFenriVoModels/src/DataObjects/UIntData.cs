namespace item.FenriVo.Models.DataObjects
{
    public class UIntData : NumericalData<uint>
    {
    }
}
