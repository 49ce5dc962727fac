/*
 * Holds the PROFIBUS and PROFINET interface settings for a drive. They cover connection status,
 * operation mode and tech module, bus and slave addressing, PROFINET naming, network addresses and
 * MAC values, control and status words, and unit scaling with feed constant and gear entries. The
 * read and send telegrams are kept as text.
 */
using item.FenriVo.Models.DataObjects;

namespace item.FenriVo.Models.Parameters.Interop
{
    public class Profibus
    {
        public IntData ConnectionStatus { get; set; }
        public UIntData OperationMode { get; set; }
        public EnumData TechModule { get; set; }

        public UIntData PROFIBus { get; set; }
        public UIntData PROFISlaveAdress { get; set; }
        public UIntData PROFINodeNumber { get; set; }

        public UIntData ProfinetDipStatus { get; set; }
        /// <summary>
        /// The PROFINET name, IP address, subnet mask and gateway are StringData, while the three
        /// MAC entries are LongData.
        /// </summary>
        public StringData ProfinetName { get; set; }
        public IntData ProfinetProtocoll { get; set; }
        public IntData ProfinetProfiEnergy { get; set; }
        public StringData ProfinetIPAddress { get; set; }
        public StringData ProfinetSubnetMask { get; set; }
        public StringData ProfinetGateway { get; set; }
        public LongData ProfinetMacBus { get; set; }
        public LongData ProfinetMacPort1 { get; set; }
        public LongData ProfinetMacPort2 { get; set; }
        public IntData ProfinetInterface { get; set; }
        public IntData ProfinetPort { get; set; }

        public IntData ProfibusControlWord { get; set; }
        public IntData ProfibusStatusWord { get; set; }

        /// <summary>
        /// Each quantity here is given by a base unit and a unit scale, all as signed IntData.
        /// CANOpen instead uses an unsigned unit, decimals and a numerator and divisor pair.
        /// </summary>
        public IntData PositionBaseUnit { get; set; }
        public IntData PositionUnitScale { get; set; }
        public IntData SpeedBaseUnit { get; set; }
        public IntData SpeedUnitScale { get; set; }
        public IntData AccelerationBaseUnit { get; set; }
        public IntData AccelerationUnitScale { get; set; }
        public IntData FeedConstantNumerator { get; set; }
        public IntData FeedConstantDivisor { get; set; }
        public IntData FeedConstantBaseUnit { get; set; }
        public IntData FeedConstantUnitScale { get; set; }
        public IntData InputGear { get; set; }
        public IntData OutputGear { get; set; }

        /// <summary>
        /// These two telegrams are plain text; the Telegram class in this namespace holds telegram
        /// values as a list of rows.
        /// </summary>
        public StringData ReadTelegram { get; set; }
        public StringData SendTelegram { get; set; }
    }
}
