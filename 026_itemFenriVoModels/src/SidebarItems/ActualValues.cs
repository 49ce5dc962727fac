/*
 * The actual values shown beside the main view: position, rotation, torque and status word, each
 * one a data object.
 */
using item.FenriVo.Models.DataObjects;

namespace item.FenriVo.Models.SidebarItems
{
    public class ActualValues
    {
        public DoubleData CurrentPosition { get; set; }

        public DoubleData CurrentRotation { get; set; }

        public DoubleData CurrentTorque { get; set; }

        public UIntData StatusWord { get; set; }
    }
}
