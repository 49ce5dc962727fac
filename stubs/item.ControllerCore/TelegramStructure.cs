// Stands in for item.ControllerCore.TelegramStructure: a telegram's type and its slots by position.
using System.Collections.Generic;

namespace item.ControllerCore
{
    public class TelegramStructure
    {
        public ProfiBusTelegramType TelegramType { get; set; }
        public SortedDictionary<int, TelegramDataSlot> Structure { get; } = new SortedDictionary<int, TelegramDataSlot>();
    }
}
