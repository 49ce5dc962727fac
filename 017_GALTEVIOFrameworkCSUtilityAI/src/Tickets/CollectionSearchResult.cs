/*
 * Holds the outcome and diagnostics of one operation against a named collection. These include the
 * hit count, latency, query text, vector size, filter, top-k and timeout. On failure it also holds
 * the HTTP status, response body and exception details. The matched RetrievalResult items are kept
 * alongside.
 */
using System.Collections.Generic;

namespace GALTEVIO.FrameworkCS.Utility.AI.Tickets
{
    public class CollectionSearchResult
    {
        public string CollectionName { get; set; }
        public int TotalHits { get; set; }
        public long LatencyMs { get; set; }
        public bool HasErrors { get; set; }
        /// <summary>
        /// Defaults to "search" unless the caller sets a different operation name.
        /// </summary>
        public string Operation { get; set; } = "search";       
        public string ErrorMessage { get; set; }
        public string QdrantUrl { get; set; }                   
        public string RequestUrl { get; set; }                  
        public string SearchMode { get; set; }
        public string QueryText { get; set; }
        public int VectorDimensions { get; set; }
        public string FilterPayload { get; set; }
        public int TopK { get; set; }
        public int? TimeoutMs { get; set; }
        public int? HttpStatusCode { get; set; }
        public string ResponseBody { get; set; }
        public string InnerException { get; set; }
        public string StackTrace { get; set; }

        /// <summary>
        /// Starts as an empty list, so callers can add results without a null check.
        /// </summary>
        public List<RetrievalResult> Results { get; set; } = new List<RetrievalResult>();
    }
}
