/*
 * A double NumericalData; all its behaviour comes from NumericalData<double>.
 */
namespace item.FenriVo.Models.DataObjects
{
    public class DoubleData : NumericalData<double>
    {
    }
}
