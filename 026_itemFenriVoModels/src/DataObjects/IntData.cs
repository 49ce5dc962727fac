namespace item.FenriVo.Models.DataObjects
{
    public class IntData : NumericalData<int>
    {
    }
}
