namespace item.FenriVo.Models.CommandLine
{
    /// <summary>
    /// A value to write to a controller object by index and subindex; WriteDirectly writes the raw
    /// value, otherwise it is in physical units.
    /// </summary>
    public class CommandLineInput
    {
        public short Index { get; set; }

        public byte SubIndex { get; set; }

        public CommandLineObject.DataSize Size { get; set; }

        public double Value { get; set; }

        public bool WriteDirectly { get; set; }
    }
}
