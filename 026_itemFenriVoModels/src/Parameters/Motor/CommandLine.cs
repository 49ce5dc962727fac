/*
 * Holds a sequence of CommandLineObject items in one settable property; no items are created here.
 */
using item.FenriVo.Models.CommandLine;
using System.Collections.Generic;

namespace item.FenriVo.Models.Parameters.Motor
{
    public class CommandLine
    {
        public IEnumerable<CommandLineObject> Objects { get; set; }
    }
}
