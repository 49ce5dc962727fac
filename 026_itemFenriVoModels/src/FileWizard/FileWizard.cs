/*
 * Plain container of settable data-object properties (one boolean, two unsigned, one signed) with
 * no logic of its own.
 */
using item.FenriVo.Models.DataObjects;

namespace item.FenriVo.Models.FileWizard
{
    public class FileWizard
    {
        public BoolData HasValidData { get; set; }

        public UIntData StatusWord { get; set; }

        public IntData ConnectionStatus { get; set; }

        public UIntData ClearanceType { get; set; }
    }
}
