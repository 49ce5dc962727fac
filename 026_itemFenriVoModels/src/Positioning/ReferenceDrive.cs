/*
 * Gathers the data objects used by a reference drive: product data and connection status, speed,
 * acceleration and jolt-free arrays, search section and offset, torque threshold and tolerance
 * time arrays, and zero pulse distances. It adds the reference method and switch type, status
 * words, a movement entry, and the travel range figures with the current position and a direction
 * flag.
 */
using item.FenriVo.Models.DataObjects;

namespace item.FenriVo.Models.Positioning
{
    public class ReferenceDrive
    {
        public ProductData ProductData { get; set; }
        public IntData ConnectionStatus { get; set; }
        public DoubleArrayData PositionSpeed { get; set; }
        public DoubleArrayData PositionAcceleration { get; set; }
        public DoubleArrayData PositionJoltFree { get; set; }
        public DoubleData MaximalSearchSection { get; set; }
        public DoubleData OffsetPosition { get; set; }
        public DoubleArrayData TorqueThreshold { get; set; }
        public DoubleArrayData ToleranceTime { get; set; }
        public DoubleData ZeroPulseDistance { get; set; }
        public DoubleData ZeroPulseMinimumDistance { get; set; }
        public IntData ReferenceMethod { get; set; }
        public UIntData ReferenceSwitchType { get; set; }
        /// <summary>
        /// ThresholdActive is an unsigned array, while TorqueThreshold and ToleranceTime are double
        /// arrays.
        /// </summary>
        public UIntArrayData ThresholdActive { get; set; }
        public UIntData ConfigWord224 { get; set; }
        public UIntData EncoderStatus { get; set; }
        public IntData Movement { get; set; }
        /// <summary>
        /// The total, usable and security distances and the position bounds are stored side by
        /// side; no relation between them is checked here.
        /// </summary>
        public DoubleData TotalDistance { get; set; }
        public DoubleData UsableDistance { get; set; }
        public DoubleData SecurityDistance { get; set; }
        public DoubleData MinimumPosition { get; set; }
        public DoubleData MaximumPosition { get; set; }
        public DoubleData CurrentPosition { get; set; }
        public BoolData IsDirectionInverted { get; set; }
    }
}
