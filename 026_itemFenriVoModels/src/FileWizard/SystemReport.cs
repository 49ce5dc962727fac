/*
 * Plain container of three unsigned data-object values for firmware version, revision and
 * sub-revision, with no logic.
 */
using item.FenriVo.Models.DataObjects;

namespace item.FenriVo.Models.FileWizard
{
    public class SystemReport
    {
        public UIntData FirmwareVersion { get; set; }

        public UIntData FirmwareRevision { get; set; }

        public UIntData FirmwareSubRevision { get; set; }
    }
}
