// Stands in for item.ControllerCore.WarningDescription: one warning entry of the controller's buffer.
using System;

namespace item.ControllerCore
{
    public class WarningDescription
    {
        public int Index { get; set; }

        public string Time { get; set; }

        public string Code { get; set; }

        public string Msg { get; set; }

        public uint ErrorValue { get; set; }

        public DateTime TimeValue { get; set; }

        public uint Const { get; set; }

        public uint Info { get; set; }

        public uint Info2 { get; set; }
    }
}
