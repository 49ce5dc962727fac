/*
 * Pulls a few points from each of four fixed Qdrant collections through the HTTP scroll endpoint
 * and writes their payload fields, plus the deduplication key each record would get, to debug
 * output. SampleAllCollectionsAsync calls SampleCollectionAsync once per collection, which turns
 * each returned point into a PayloadSample with GetPayloadValue. The caller then hands the
 * resulting dictionary to PrintDiagnosticReport. The only shared state is the base URL set at
 * construction. Sampling errors do not propagate: they are logged and give an empty list.
 */
using System.Collections.Generic;
using System.Diagnostics;
using System.Net.Http;
using System.Text;
using Newtonsoft.Json;
using System.Threading.Tasks;
using System;
using System.Linq;

namespace GALTEVIO.FrameworkCS.Utility.AI.Tickets
{
    /// <summary>
    /// Diagnostic tool to sample and examine Qdrant payload structures.
    /// Used to design smart deduplication strategy for Search Knowledge.
    /// </summary>
    public class PayloadDiagnostics
    {
        /// <summary>
        /// Base address that the collection path is appended to with a leading slash, so it is
        /// expected without a trailing slash.
        /// </summary>
        private readonly string _qdrantUrl;

        public PayloadDiagnostics(string qdrantUrl = "https://qdrant.example")
        {
            _qdrantUrl = qdrantUrl;
        }

        /// <summary>
        /// Sample all payload structures from all collections.
        /// Returns list of sample payloads for examination.
        /// </summary>
        public async Task<Dictionary<string, List<PayloadSample>>> SampleAllCollectionsAsync()
        {
            var results = new Dictionary<string, List<PayloadSample>>();

            string[] collections =
            {
                "wj_support_knowledge",
                "wj_ticket_intelligence",
                "wj_sql_reference",
                "wj_developer_reference"
            };

            // Collections are sampled one after another, not in parallel. Every name still gets a
            // key, because a failed collection returns an empty list rather than throwing.
            foreach (var collection in collections)
            {
                var samples = await SampleCollectionAsync(collection);
                results[collection] = samples;
            }

            return results;
        }

        /// <summary>
        /// Sample 5 points from a collection and extract payload structure.
        /// </summary>
        private async Task<List<PayloadSample>> SampleCollectionAsync(string collection)
        {
            try
            {
                // A new client is created and disposed for each collection.
                using (var client = new HttpClient())
                {
                    // Body for the scroll endpoint: at most 5 points, with payloads included so
                    // their keys can be read.
                    var scrollRequest = new
                    {
                        limit = 5,
                        with_payload = true
                    };

                    var json = JsonConvert.SerializeObject(scrollRequest);
                    var content = new StringContent(json, Encoding.UTF8, "application/json");

                    var url = $"{_qdrantUrl}/collections/{collection}/points/scroll";
                    var response = await client.PostAsync(url, content);

                    // A non-success status is logged with its numeric code and treated as having
                    // no samples, so callers cannot tell it apart from an empty collection.
                    if (!response.IsSuccessStatusCode)
                    {
                        Debug.WriteLine($"[DIAGNOSTICS] Error querying {collection}: HTTP {(int)response.StatusCode}");
                        return new List<PayloadSample>();
                    }

                    var responseText = await response.Content.ReadAsStringAsync();
                    // Parsed as dynamic so result.points can be walked without typed response
                    // models.
                    var result = JsonConvert.DeserializeObject<dynamic>(responseText);

                    var samples = new List<PayloadSample>();

                    // If the response lacks result or points, the list stays empty.
                    if (result["result"]?["points"] != null)
                    {
                        foreach (var point in result["result"]["points"])
                        {
                            // The payload is turned back into JSON text and re-parsed as a flat
                            // dictionary. Points whose payload is absent are skipped, so fewer
                            // than 5 samples may come back.
                            var payloadJson = point["payload"]?.ToString();
                            if (!string.IsNullOrEmpty(payloadJson))
                            {
                                var payloadDict = JsonConvert.DeserializeObject<Dictionary<string, object>>(payloadJson);

                                // Only doc_id and doc_type get the "(missing)" marker. The other
                                // fields stay null when absent, and the dedup checks in
                                // PrintDiagnosticReport test them for null or empty.
                                var sample = new PayloadSample
                                {
                                    Collection = collection,
                                    PointId = point["id"]?.ToString(),
                                    PayloadKeys = string.Join(", ", payloadDict?.Keys ?? new List<string>()),
                                    DocId = GetPayloadValue(payloadDict, "doc_id") ?? "(missing)",
                                    DocType = GetPayloadValue(payloadDict, "doc_type") ?? "(missing)",
                                    ArticleId = GetPayloadValue(payloadDict, "article_id"),
                                    SourceArticleId = GetPayloadValue(payloadDict, "source_article_id"),
                                    TicketId = GetPayloadValue(payloadDict, "ticket_id"),
                                    ObjectName = GetPayloadValue(payloadDict, "object_name"),
                                    FileName = GetPayloadValue(payloadDict, "file_name")
                                };

                                samples.Add(sample);
                            }
                        }
                    }

                    return samples;
                }
            }
            catch (Exception ex)
            {
                // Any failure, including a JSON parse error, is logged by its message only and
                // yields an empty list.
                Debug.WriteLine($"[DIAGNOSTICS] Exception sampling {collection}: {ex.Message}");
                return new List<PayloadSample>();
            }
        }

        /// <summary>
        /// Safely extract payload value as string.
        /// </summary>
        private static string GetPayloadValue(Dictionary<string, object> payload, string key)
        {
            // Deserializing can return null, for example when the payload text is JSON null.
            if (payload == null)
                return null;

            // A key that is present with a JSON null value also gives null. Nested objects or
            // arrays come back as their JSON text.
            if (payload.TryGetValue(key, out var value))
                return value?.ToString();

            return null;
        }

        /// <summary>
        /// Print diagnostic report to debug output.
        /// </summary>
        public void PrintDiagnosticReport(Dictionary<string, List<PayloadSample>> samples)
        {
            Debug.WriteLine("\n========== PAYLOAD DIAGNOSTICS ==========\n");

            foreach (var kvp in samples)
            {
                var collection = kvp.Key;
                var sampleList = kvp.Value;

                Debug.WriteLine($"Collection: {collection}");
                // The count is 0 when the collection failed or returned no payloads.
                Debug.WriteLine($"Sample size: {sampleList.Count} records");
                Debug.WriteLine("");

                foreach (var sample in sampleList)
                {
                    Debug.WriteLine($"  Point ID: {sample.PointId}");
                    Debug.WriteLine($"  Doc ID: {sample.DocId}");
                    Debug.WriteLine($"  Doc Type: {sample.DocType}");
                    Debug.WriteLine($"  Payload Keys: {sample.PayloadKeys}");

                    // Show dedup candidates
                    if (collection == "wj_support_knowledge")
                    {
                        // Article id takes priority over source article id. For example, ArticleId
                        // null and SourceArticleId "42" gives "article:42".
                        var dedupKey = !string.IsNullOrEmpty(sample.ArticleId) || !string.IsNullOrEmpty(sample.SourceArticleId)
                            ? $"article:{sample.ArticleId ?? sample.SourceArticleId}"
                            : $"(fallback to doc_id: {sample.DocId})";
                        Debug.WriteLine($"  Dedup Key: {dedupKey}");
                    }
                    else if (collection == "wj_ticket_intelligence")
                    {
                        // Ticket id is paired with doc type, so one ticket yields a separate key
                        // for each doc type, such as "ticket:T1:summary". An absent doc type shows
                        // up as "ticket:T1:(missing)".
                        var dedupKey = !string.IsNullOrEmpty(sample.TicketId)
                            ? $"ticket:{sample.TicketId}:{sample.DocType}"
                            : $"(fallback to doc_id: {sample.DocId})";
                        Debug.WriteLine($"  Dedup Key: {dedupKey}");
                    }
                    else
                    {
                        // Every other collection, here the SQL and developer references, is keyed
                        // on object name, with file name used only when object name is null.
                        var objectName = sample.ObjectName ?? sample.FileName;
                        var dedupKey = !string.IsNullOrEmpty(objectName)
                            ? $"ref:{objectName}:{sample.DocType}"
                            : $"(fallback to doc_id: {sample.DocId})";
                        Debug.WriteLine($"  Dedup Key: {dedupKey}");
                    }

                    Debug.WriteLine("");
                }

                Debug.WriteLine("---");
            }

            Debug.WriteLine("\n========== END DIAGNOSTICS ==========\n");
        }
    }
}
