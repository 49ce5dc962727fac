namespace item.FenriVo.Models.CommandLine
{
    /// <summary>
    /// A controller object as read through the command line: its raw value and limits, the value
    /// and limits in physical units and the value as text.
    /// </summary>
    public class CommandLineResult
    {
        public int ValueInt { get; set; }

        public string StringRepresentation { get; set; }

        public int MinimumInt { get; set; }

        public double MinimumDouble { get; set; }

        public int MaximumInt { get; set; }

        public double MaximumDouble { get; set; }

        public string ValueType { get; set; }
    }
}
