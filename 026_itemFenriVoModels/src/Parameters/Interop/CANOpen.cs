/*
 * Holds the CANopen interface settings: activation, node options and numbers, baud rate and the
 * tech module choice, followed by unit settings. Position, speed and acceleration each get a unit,
 * a decimals count and a numerator and divisor pair. A feed constant pair and an input and output
 * gear pair come after these.
 */
using item.FenriVo.Models.DataObjects;

namespace item.FenriVo.Models.Parameters.Interop
{
    public class CANOpen
    {
        public UIntData CANOpenActive { get; set; }
        public UIntData CANNodeOptions { get; set; }
        public UIntData CANBaseNodeNumber { get; set; }
        public UIntData CANOpenNodeNumber { get; set; }
        public UIntData CANBaudrate { get; set; }
        public EnumData TechModule { get; set; }

        /// <summary>
        /// Only the three decimals entries are signed IntData; the units, numerators, divisors and
        /// gears are all unsigned UIntData.
        /// </summary>
        public UIntData PositionUnit { get; set; }
        public IntData PositionDecimals { get; set; }
        public UIntData PositionNumerator { get; set; }
        public UIntData PositionDivisor { get; set; }
        public UIntData SpeedUnit { get; set; }
        public IntData SpeedDecimals { get; set; }
        public UIntData SpeedNumerator { get; set; }
        public UIntData SpeedDivisor { get; set; }
        public UIntData AccelerationUnit { get; set; }
        public IntData AccelerationDecimals { get; set; }
        public UIntData AccelerationNumerator { get; set; }
        public UIntData AccelerationDivisor { get; set; }

        public UIntData FeedConstantNumerator { get; set; }
        public UIntData FeedConstantDivisor { get; set; }

        public UIntData InputGear { get; set; }
        public UIntData OutputGear { get; set; }
    }
}
