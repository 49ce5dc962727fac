/*
 * Turns a TelegramStructure into an ordered list of display rows. The first row is a header for
 * the telegram type; after it comes one row per data slot, stopping at the slot whose PNU is
 * 0x7DB. Each TelegramValue keeps the raw value, zero-padded hexadecimal text and a type label
 * taken from the slot's .NET type.
 */
using System;
using System.Collections.Generic;
using item.ControllerCore;

namespace item.FenriVo.Models.Parameters.Interop
{
    public class Telegram : List<Telegram.TelegramValue>
    {
        public Telegram(TelegramStructure structure)
        {
            // The header row has size 1 and type byte, so its hex text is padded to two digits and
            // it is labeled BYTE with hex display. Its name is the enum member's name.
            Add(new TelegramValue(structure.TelegramType.ToString(), GetTelegramType(structure), 1, typeof(byte), true));
            foreach (TelegramDataSlot dataSlot in structure.Structure.Values)
            {
                // Slots are taken in the order Structure.Values returns them. The 0x7DB slot and
                // every slot after it are dropped, so a structure without that PNU yields all of
                // its slots.
                if (dataSlot.PNU == 0x7DB)
                    break;

                Add(new TelegramValue(dataSlot.Name, dataSlot.Value, dataSlot.Length, dataSlot.DataType, false));
            }
        }

        /// <summary>
        /// Gives each known telegram type a code byte: Off, Standard1, Standard2 and Standard3 map
        /// to 0xE0 through 0xE3, and Lenze1, Lenze2, Lenze3 and Free map to 0xF0 through 0xF3. Any
        /// other value gives 0.
        /// </summary>
        private byte GetTelegramType(TelegramStructure structure)
        {
            switch (structure.TelegramType)
            {
                case ProfiBusTelegramType.Off: return 0xE0;
                case ProfiBusTelegramType.Standard1: return 0xE1;
                case ProfiBusTelegramType.Standard2: return 0xE2;
                case ProfiBusTelegramType.Standard3: return 0xE3;
                case ProfiBusTelegramType.Lenze1: return 0xF0;
                case ProfiBusTelegramType.Lenze2: return 0xF1;
                case ProfiBusTelegramType.Lenze3: return 0xF2;
                case ProfiBusTelegramType.Free: return 0xF3;
                default: return 0;
            }
        }

        public class TelegramValue
        {
            public string Name { get; internal set; }

            public object Value { get; internal set; }

            public string HexValue { get; internal set; }

            public string Type { get; internal set; }

            public bool UseHexFormat { get; internal set; }

            internal TelegramValue(string key, object value, int size, Type type, bool useHexFormat)
            {
                this.Name = key;
                this.Value = value;
                // Pads the text to two characters per byte of size; for example, value 5 with size
                // 2 gives "0005". Text that is already longer than that is kept as it is.
                this.HexValue = string.Format("{0:X}", value).PadLeft(size * 2, '0');

                // The label follows signedness. Signed sbyte, short and int become BYTE, INT and
                // DINT without hex display. Unsigned byte, ushort and uint become BYTE, WORD and
                // DWORD with UseHexFormat set. Any other type leaves Type null and UseHexFormat
                // false.
                if (type == typeof(sbyte))
                    this.Type = "BYTE";
                else if (type == typeof(short))
                    this.Type = "INT";
                else if (type == typeof(int))
                    this.Type = "DINT";
                else if (type == typeof(byte))
                {
                    this.Type = "BYTE";
                    this.UseHexFormat = true;

                }
                else if (type == typeof(ushort))
                {
                    this.Type = "WORD";
                    this.UseHexFormat = true;
                }
                else if (type == typeof(uint))
                {
                    this.Type = "DWORD";
                    this.UseHexFormat = true;
                }
            }
        }
    }
}
