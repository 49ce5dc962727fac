/*
 * Holds the drive's reference method, limit switch, offset and distance settings as data objects;
 * each property is null until assigned.
 */
using item.FenriVo.Models.DataObjects;

namespace item.FenriVo.Models
{
    public class DriveConfiguration
    {
        public IntData ReferenceMethod { get; set; }

        public IntData CurrentLimitSwitch { get; set; }

        public DoubleData OffsetPosition { get; set; }

        public DoubleData TotalDistance { get; set; }

        public DoubleData UsableDistance { get; set; }

        public DoubleData SecurityDistance { get; set; }
    }
}
