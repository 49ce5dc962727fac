/*
 * Unit tests of two model types with no controller involved: Telegram, which turns a
 * TelegramStructure into display rows, and DoubleWrapper, which holds one controller value with
 * limits and a change flag. Values are fed in directly, through ReadValues and the frontend limit
 * setters.
 */
using System;
using item.ControllerCore;
using item.FenriVo.Interop.DataWrapper;
using item.FenriVo.Models.Parameters.Interop;
using Xunit;

namespace itemFenriVo.Tests
{
    public class ModelTests
    {
        [Fact]
        public void TelegramListsTypeRowThenSlotsUpToTheEndMarker()
        {
            var structure = new TelegramStructure { TelegramType = ProfiBusTelegramType.Standard2 };
            structure.Structure.Add(0, new TelegramDataSlot { PNU = 1, Name = "STW", Value = (ushort)0x1A, Length = 2, DataType = typeof(ushort) });
            structure.Structure.Add(1, new TelegramDataSlot { PNU = 2, Name = "NSOLL", Value = -5, Length = 4, DataType = typeof(int) });
            // PNU 0x7DB acts as the end marker, so neither this slot nor the one after it is
            // listed.
            structure.Structure.Add(2, new TelegramDataSlot { PNU = 0x7DB, Name = "End", Value = 0, Length = 2, DataType = typeof(ushort) });
            structure.Structure.Add(3, new TelegramDataSlot { PNU = 3, Name = "After", Value = 0, Length = 2, DataType = typeof(ushort) });

            var telegram = new Telegram(structure);

            // Three rows: one for the telegram type, then the two slots before the end marker.
            Assert.Equal(3, telegram.Count);
            Assert.Equal("E2", telegram[0].HexValue);
            // A ushort slot of length 2 shows as four zero-padded hex digits with type WORD, while
            // the int slot shows as DINT and not in hex.
            Assert.Equal("001A", telegram[1].HexValue);
            Assert.True(telegram[1].UseHexFormat);
            Assert.Equal("WORD", telegram[1].Type);
            Assert.Equal("DINT", telegram[2].Type);
            Assert.False(telegram[2].UseHexFormat);
        }

        [Fact]
        public void LimitsAreTheTighterOfControllerAndFrontEndAndAReadIsNoEdit()
        {
            var value = new DoubleWrapper(ComObjectType.CompareDigitalOutputTriggerLength);
            ((IDataWrapper)value).ReadValues(new ComObjectValue(ComObjectType.CompareDigitalOutputTriggerLength, 7.0) { MinValue = -10, MaxValue = 10 });
            Assert.Equal(-10, value.Minimum);
            Assert.False(value.HasChanged);

            value.SetFrontendMinimum(-20);
            value.SetFrontendMaximum(5);
            // The tighter limit wins on each side: the controller's -10 over the frontend's -20 at
            // the bottom, the frontend's 5 over 10 at the top.
            Assert.Equal(-10, value.Minimum);
            Assert.Equal(5, value.Maximum);

            // Setting Value, unlike reading it, marks the wrapper changed.
            value.Value = 3;
            Assert.True(value.HasChanged);
        }
    }
}
