// Stands in for MetersetValue of the treatment-planning host's scripting API (CYNOTEC.TPS.Common.Model.Types).
namespace CYNOTEC.TPS.Common.Model.Types
{
    public struct MetersetValue
    {
        public MetersetValue(double value, DosimeterUnit unit)
        {
            Value = value;
            Unit = unit;
        }

        public double Value { get; private set; }

        public DosimeterUnit Unit { get; private set; }
    }
}
