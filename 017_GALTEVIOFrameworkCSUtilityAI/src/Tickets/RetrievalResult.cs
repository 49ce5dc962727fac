/*
 * Holds one search hit: identifiers, collection name, title, text, similarity score and a payload
 * dictionary that starts empty rather than null. Ranking, citation and prompt code read fields
 * from that payload.
 */
using System.Collections.Generic;

namespace GALTEVIO.FrameworkCS.Utility.AI.Tickets
{
    /// <summary>
    /// Represents a single retrieval result from Qdrant
    /// </summary>
    public class RetrievalResult
    {
        public string DocId { get; set; }
        public string DocType { get; set; }
        public string Collection { get; set; }
        public string Title { get; set; }
        public string Content { get; set; }
        public double VectorScore { get; set; }
        public Dictionary<string, object> Payload { get; set; } = new Dictionary<string, object>();
    }
}
