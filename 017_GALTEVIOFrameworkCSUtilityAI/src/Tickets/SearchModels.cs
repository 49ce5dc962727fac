/*
 * Defines the data passed through a hybrid search: the request, the per-collection response, a
 * citation shape and the final suggestion for display. It also provides a static helper that reads
 * typed values from loosely typed payload dictionaries. SearchRequest carries the query, mode,
 * target collections, filters and a result limit. SearchResponse gathers results keyed by
 * collection name, along with error text and failed collections, and derives its status flags from
 * those. PayloadAccessor returns null instead of throwing when a payload is null, a key is absent
 * or a value cannot be converted, and it builds deduplication keys for articles, tickets and
 * references.
 */
using System.Collections.Generic;
using System.Linq;
using Newtonsoft.Json;

namespace GALTEVIO.FrameworkCS.Utility.AI.Tickets
{
    /// <summary>
    /// Request model for the unified hybrid search service.
    /// </summary>
    public class SearchRequest
    {
        public string Query { get; set; }
        public string Mode { get; set; } = "Hybrid";
        public List<string> Collections { get; set; } = new List<string>();
        public Dictionary<string, object> Filters { get; set; } = new Dictionary<string, object>();
        public int Limit { get; set; } = 5;
        public bool IncludeDiagnostics { get; set; } = true;
        public bool IsDeveloperUser { get; set; } = false;
        public bool IsApiRelated { get; set; } = false;
    }

    /// <summary>
    /// Response model for unified hybrid search.
    /// </summary>
    public class SearchResponse
    {
        public Dictionary<string, CollectionSearchResult> ResultsByCollection { get; set; } = new Dictionary<string, CollectionSearchResult>();
        public List<string> ErrorLog { get; set; } = new List<string>();
        public long TotalLatencyMs { get; set; }
        
        /// <summary>
        /// Reads only ErrorLog, so a failure recorded in FailedCollections alone does not set this
        /// flag.
        /// </summary>
        public bool HasErrors => ErrorLog.Count > 0;
        public Dictionary<string, string> FailedCollections { get; set; } = new Dictionary<string, string>();
        /// <summary>
        /// True only when at least one collection has results and at least one has failed. For
        /// example, two result entries and one failure give true, while all-success or all-failure
        /// give false.
        /// </summary>
        public bool HasPartialResults => ResultsByCollection.Count > 0 && FailedCollections.Count > 0;
    }


    /// <summary>
    /// Represents a normalized source citation.
    /// </summary>
    public class SourceCitation
    {
        public string DocId { get; set; }
        public string DocType { get; set; }
        public string Collection { get; set; }
        public string Title { get; set; }
        public string Url { get; set; }
        public string ContentPreview { get; set; }
        public double RelevanceScore { get; set; }
        public int OrderInResults { get; set; }

        public string FileName { get; set; }
        public string SourcePath { get; set; }
        public string Language { get; set; }
        public string ClassName { get; set; }
        public string MethodName { get; set; }
        public string CodeExcerpt { get; set; }
    }

    /// <summary>
    /// Final orchestrated result for the UI.
    /// </summary>
    public class SuggestionResult
    {
        public string SuggestedAnswer { get; set; }
        public int ConfidenceScore { get; set; }
        public string ConfidenceLabel { get; set; }

        public List<SourceCitation> RelevantHelpArticles { get; set; } = new List<SourceCitation>();
        public List<SourceCitation> ApiHelpResults { get; set; } = new List<SourceCitation>();
        public List<SourceCitation> SimilarTickets { get; set; } = new List<SourceCitation>();
        public List<SourceCitation> SqlReferences { get; set; } = new List<SourceCitation>();
        public List<SourceCitation> CodeReferences { get; set; } = new List<SourceCitation>();

        public bool EscalationRecommended { get; set; }
        public string EscalationReason { get; set; }

        public List<string> MissingInformation { get; set; } = new List<string>();
        public List<SourceCitation> SourceCitations { get; set; } = new List<SourceCitation>();

        public Dictionary<string, object> RawRetrievalDiagnostics { get; set; } = new Dictionary<string, object>();
    }

    /// <summary>
    /// Typed accessor class for JSON payload dictionaries.
    /// Avoids KeyNotFoundExceptions and null indexer crashes.
    /// </summary>
    public static class PayloadAccessor
    {
        /// <summary>
        /// Tries the keys in order and stops at the first one present, even if its value is null.
        /// For example, with article_id mapped to null, the call returns null without checking
        /// later keys. Non-string values come back as their ToString text.
        /// </summary>
        public static string GetString(Dictionary<string, object> payload, params string[] keys)
        {
            if (payload == null) return null;
            foreach (var key in keys)
            {
                if (payload.TryGetValue(key, out object val))
                {
                    return val?.ToString();
                }
            }
            return null;
        }

        /// <summary>
        /// Accepts a real bool, or text that bool.TryParse understands, such as "true" or "False".
        /// Any other value, a missing key or a null payload gives null.
        /// </summary>
        public static bool? GetBool(Dictionary<string, object> payload, string key)
        {
            if (payload != null && payload.TryGetValue(key, out object val))
            {
                if (val == null) return null;
                if (val is bool b) return b;
                if (bool.TryParse(val.ToString(), out bool res)) return res;
            }
            return null;
        }

        /// <summary>
        /// Int values widen directly, and other types go through their text. A double 3.0 prints as
        /// "3" and parses, but 3.5 fails and yields null.
        /// </summary>
        public static long? GetLong(Dictionary<string, object> payload, string key)
        {
            if (payload != null && payload.TryGetValue(key, out object val))
            {
                if (val == null) return null;
                if (val is long l) return l;
                if (val is int i) return (long)i;
                if (long.TryParse(val.ToString(), out long res)) return res;
            }
            return null;
        }

        /// <summary>
        /// Only an actual double is taken as is. Ints, longs and strings go through text parsed
        /// with the current culture's number format.
        /// </summary>
        public static double? GetDouble(Dictionary<string, object> payload, string key)
        {
            if (payload != null && payload.TryGetValue(key, out object val))
            {
                if (val == null) return null;
                if (val is double d) return d;
                if (double.TryParse(val.ToString(), out double res)) return res;
            }
            return null;
        }

        /// <summary>
        /// Returns a comma-separated list of keys, or a fixed placeholder when the payload is null
        /// or empty.
        /// </summary>
        public static string GetAvailableKeys(Dictionary<string, object> payload)
        {
            if (payload == null) return "(null payload)";
            if (payload.Count == 0) return "(empty payload)";
            return string.Join(", ", payload.Keys);
        }

        public static string GetArticleDedupKey(Dictionary<string, object> payload)
        {
            // Falls back from article_id to source_article_id to doc_id, so article_id 42 gives
            // "article:42". A blank id gives no key at all.
            string articleId = GetString(payload, "article_id", "source_article_id", "doc_id");
            if (string.IsNullOrWhiteSpace(articleId)) return null;
            return $"article:{articleId}";
        }

        public static string GetTicketDedupKey(Dictionary<string, object> payload)
        {
            // A missing or zero ticket id gives no key. The doc type is part of the key, so one
            // ticket stored under two doc types yields two keys. A missing doc_type interpolates
            // as empty, as in "ticket:7:".
            long? ticketId = GetLong(payload, "ticket_id");
            if (!ticketId.HasValue || ticketId == 0) return null;
            string docType = GetString(payload, "doc_type");
            return $"ticket:{ticketId}:{docType}";
        }

        public static string GetReferenceDedupKey(Dictionary<string, object> payload)
        {
            // Because lookup stops at the first present key, an empty object_name returns null
            // here without trying file_name. A file_name "Util.cs" with no doc_type gives
            // "ref:Util.cs:".
            string identifier = GetString(payload, "object_name", "file_name", "source_path", "sql_name");
            if (string.IsNullOrWhiteSpace(identifier)) return null;
            string type = GetString(payload, "doc_type");
            return $"ref:{identifier}:{type}";
        }
    }
}
