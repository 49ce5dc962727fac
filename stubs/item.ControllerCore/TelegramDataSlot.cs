// Stands in for item.ControllerCore.TelegramDataSlot: one data slot of a fieldbus telegram.
using System;

namespace item.ControllerCore
{
    public class TelegramDataSlot
    {
        public int PNU { get; set; }
        public string Name { get; set; }
        public object Value { get; set; }
        public int Length { get; set; }
        public Type DataType { get; set; }
    }
}
