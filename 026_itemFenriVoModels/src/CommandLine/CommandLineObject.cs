namespace item.FenriVo.Models.CommandLine
{
    /// <summary>
    /// A controller object the command line can address by index and sub-index.
    /// </summary>
    public class CommandLineObject
    {
        public enum DataSize
        {
            Byte = 1,
            Word = 2,
            DWord = 4
        }

        public string Name { get; set; }

        public int Index { get; set; }

        public byte SubIndex { get; set; }

        public DataSize Size { get; set; }
    }
}
