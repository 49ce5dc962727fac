namespace GALTEVIO.FrameworkCS.Utility.AI
{
    /// <summary>
    /// One labelled block of retrieved context: the markdown of the documents of one doc_type.
    /// </summary>
    public class AIContextSection
    {
        public string Label { get; set; }

        public string DocType { get; set; }

        public string Content { get; set; }

        public bool HasContent
        {
            get { return !string.IsNullOrWhiteSpace(Content); }
        }
    }
}
