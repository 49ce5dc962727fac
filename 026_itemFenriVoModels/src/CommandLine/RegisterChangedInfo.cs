namespace item.FenriVo.Models.CommandLine
{
    /// <summary>
    /// A controller object that changed, with its new reading.
    /// </summary>
    public class RegisterChangedInfo
    {
        public int Index { get; set; }

        public byte SubIndex { get; set; }

        public CommandLineResult Data { get; set; }
    }
}
