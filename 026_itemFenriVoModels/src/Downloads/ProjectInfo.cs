/*
 * Gathers the data objects that a project sheet reads. These are the product data, the serial
 * number and firmware numbers, the currents and torque constant, the travel distances and limits,
 * and the reference settings. The class only holds references: it checks nothing and raises no
 * notifications of its own. Every property stays null until a caller assigns it, and a change to a
 * value shows only through that data object's own notifications.
 */
using item.FenriVo.Models.DataObjects;

namespace item.FenriVo.Models.Downloads
{
    /// <summary>
    /// What the project sheet lists of the drive.
    /// </summary>
    public class ProjectInfo
    {
        public ProductData ProductData { get; set; }

        public UIntData SerialNumber { get; set; }

        /// <summary>
        /// Version, revision and sub-revision are three separate unsigned numbers, and nothing here
        /// joins them into one.
        /// </summary>
        public UIntData FirmwareVersion { get; set; }

        public UIntData FirmwareRevision { get; set; }

        public UIntData FirmwareSubRevision { get; set; }

        public DoubleData NominalCurrent { get; set; }

        public DoubleData MaximalCurrent { get; set; }

        public DoubleData TorqueConstant { get; set; }

        public DoubleData AngleEncoderOffset { get; set; }

        public DoubleData TotalDistance { get; set; }

        public DoubleData UsableDistance { get; set; }

        public DoubleData OverrunProtectionLimit { get; set; }

        public DoubleData DriveLimitPositive { get; set; }

        public DoubleData DriveLimitNegative { get; set; }

        public DoubleData ContouringErrorLimit { get; set; }

        public DoubleData PositionAreaMaximum { get; set; }

        public DoubleData PositionAreaMinimum { get; set; }

        public IntData ReferenceMethod { get; set; }

        public DoubleData OffsetPosition { get; set; }

        public UIntData ConfigWord224 { get; set; }

        public IntData ReferenceTrigger { get; set; }
    }
}
