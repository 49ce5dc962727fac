// Stands in for item.ControllerCore.TelegramDataSlot: one data slot of a fieldbus telegram.
using System;

namespace item.ControllerCore
{
    public class TelegramDataSlot
    {
        public ProfiBusPNU PNU { get; set; }

        public int SubIndex { get; set; }

        public int Slot { get; set; }

        public int Offset { get; set; }
        public string Name { get; set; }
        public object Value { get; set; }
        public ushort Length { get; set; }
        public Type DataType { get; set; }
    }
}
