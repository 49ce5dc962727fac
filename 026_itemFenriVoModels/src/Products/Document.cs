namespace item.FenriVo.Models.InitialOperation
{
    /// <summary>
    /// A product document in one language: a file below the documentation folder or a web address.
    /// </summary>
    public class Document
    {
        public string Language { get; set; }

        public string Path { get; set; }

        public string URL { get; set; }
    }
}
