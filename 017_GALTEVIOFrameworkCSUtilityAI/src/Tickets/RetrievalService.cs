/*
 * Runs one query against a set of Qdrant vector collections chosen by search mode and gathers each
 * collection's outcome into a SearchResponse. The query text is sent to an embedding service, and
 * the resulting vector is posted concurrently to each collection's points/search endpoint with
 * filters built from the collection and the request. Each hit's payload is mapped into a
 * RetrievalResult. Failures inside one collection's search are caught in SearchCollectionAsync and
 * reported under FailedCollections with diagnostic detail, while failures before the fan-out, such
 * as the embedding call, go to ErrorLog. The service holds only the two base URLs and creates a
 * new HttpClient for each request.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.Net.Http;
using System.Text;
using System.Threading.Tasks;
using Microsoft.CSharp.RuntimeBinder;
using Newtonsoft.Json;
using Newtonsoft.Json.Converters;

namespace GALTEVIO.FrameworkCS.Utility.AI.Tickets
{
    /// <summary>
    /// Orchestrates retrieval across all unified collections for hybrid search
    /// </summary>
    public class RetrievalService
    {
        /// <summary>
        /// Base address of the Qdrant server; search URLs append
        /// "/collections/{name}/points/search" to it, and it is copied into every
        /// CollectionSearchResult for diagnostics.
        /// </summary>
        private readonly string _qdrantUrl;
        /// <summary>
        /// Full endpoint of the embedding service, posted to as is with no path added.
        /// </summary>
        private readonly string _embeddingServiceUrl;

        /// <summary>
        /// Both URLs are stored unchanged and nothing is contacted here; the first network traffic
        /// happens on the first search.
        /// </summary>
        public RetrievalService(string qdrantUrl = "https://qdrant.search.example", 
                               string embeddingServiceUrl = "https://embed.search.example/embed")
        {
            _qdrantUrl = qdrantUrl;
            _embeddingServiceUrl = embeddingServiceUrl;
        }

        /// <summary>
        /// Searches all appropriate collections based on mode and collects results per collection
        /// </summary>
        public async Task<SearchResponse> SearchAllCollectionsAsync(SearchRequest request)
        {
            // Created up front so it can be returned with whatever was gathered, whichever phase
            // fails.
            var response = new SearchResponse();
            // Timing starts before the pre-flight step, so TotalLatencyMs covers embedding, all
            // collection searches and result processing.
            var startTime = DateTime.UtcNow;

            // Catches anything escaping the phases, including the rethrown embedding failure, and
            // records it in ErrorLog; per-collection problems go to FailedCollections instead.
            try
            {
                // PHASE 1: Pre-flight check of the collections to search
                await VerifyCollectionsAsync(request, response);

                // PHASE 2: Get embedding for query
                var embedding = await GetEmbeddingAsync(request.Query);
                // GetEmbeddingAsync throws on failure, which surfaces through the outer catch as
                // "Orchestration error: ..."; this branch handles a null return and leaves both
                // result dictionaries empty.
                if (embedding == null)
                {
                    response.ErrorLog.Add("Failed to get embedding for query");
                    // Returns before any collection is searched, so the caller sees only this
                    // ErrorLog entry.
                    return response;
                }

                // PHASE 3: Determine which collections to search based on mode
                var collectionsToSearch = DetermineCollections(request);
                
                // PHASE 4: Search each collection
                var tasks = new List<Task<CollectionSearchResult>>();
                
                // Each task starts as soon as SearchCollectionAsync is called, so all collections
                // are queried concurrently with the same embedding and request; tasks are added in
                // list order so tasks[i] matches collectionsToSearch[i].
                foreach (var collection in collectionsToSearch)
                {
                    tasks.Add(SearchCollectionAsync(collection, embedding, request));
                }

                // Wait for all searches to complete with exception handling
                try
                {
                    // WhenAll rethrows only the first fault; the empty catch below swallows it so
                    // that every task's outcome, including other failures, is still read by status
                    // in the loop that follows.
                    await Task.WhenAll(tasks);
                }
                catch
                {
                    // Individual task exceptions are captured in the results
                }

                // PHASE 5: Process results with comprehensive error checking
                for (int i = 0; i < tasks.Count; i++)
                {
                    // After WhenAll every task has finished, so its status is RanToCompletion,
                    // Faulted or Canceled and reading Result does not block.
                    var task = tasks[i];
                    // Needed by the faulted and cancelled branches, which have no result object to
                    // take a name from; it relies on the list and the tasks being built in the
                    // same order.
                    var collectionName = collectionsToSearch[i];
                    
                    if (task.Status == System.Threading.Tasks.TaskStatus.RanToCompletion)
                    {
                        var res = task.Result;
                        if (res != null)
                        {
                            // A completed task can still carry a failure because
                            // SearchCollectionAsync turns exceptions into HasErrors. Example: an
                            // HTTP 404 from Qdrant for wj_sql_reference gives
                            // FailedCollections["wj_sql_reference"] = "HTTP request failed for
                            // wj_sql_reference: HTTP 404: ..." and a diagnostics dump.
                            if (res.HasErrors)
                            {
                                response.FailedCollections[res.CollectionName] = res.ErrorMessage;
                                LogDetailedDiagnostics(res);
                            }
                            else
                            {
                                // A successful search is stored even with zero hits, so an empty
                                // collection appears here with TotalHits 0 rather than in
                                // FailedCollections.
                                response.ResultsByCollection[res.CollectionName] = res;
                            }
                        }
                    }
                    else if (task.IsFaulted)
                    {
                        // This shouldn't normally happen since SearchCollectionAsync catches exceptions,
                        // but kept as safety net for orchestration-level failures
                        var exception = task.Exception?.InnerException ?? task.Exception;
                        // Task.Exception is an AggregateException whose own message is generic, so
                        // the wrapped inner exception is preferred when there is one.
                        string errorMsg = exception?.Message ?? "Unknown error";
                        response.FailedCollections[collectionName] = errorMsg;
                        Debug.WriteLine($"[ORCHESTRATION] Collection '{collectionName}' search failed: {errorMsg}");
                        if (exception != null)
                        {
                            Debug.WriteLine($"[ORCHESTRATION] Exception: {exception.GetType().Name} - {exception.Message}\n{exception.StackTrace}");
                        }
                    }
                    else if (task.IsCanceled)
                    {
                        response.FailedCollections[collectionName] = "Search was cancelled";
                    }
                }
            }
            catch (Exception ex)
            {
                // Only the message is kept in the response; the stack trace goes to debug output
                // alone.
                response.ErrorLog.Add($"Orchestration error: {ex.Message}");
                Debug.WriteLine($"[ORCHESTRATION] Fatal error: {ex.Message}\nStack: {ex.StackTrace}");
            }
            finally
            {
                // Set in a finally so it is filled on success, on the early return for a missing
                // embedding, and after an orchestration error.
                response.TotalLatencyMs = (long)(DateTime.UtcNow - startTime).TotalMilliseconds;
            }

            return response;
        }

        /// <summary>
        /// Builds the whole report in one StringBuilder and writes it with a single
        /// Debug.WriteLine, so it appears as one block. Null text fields print "N/A", while
        /// timeout, filter, HTTP status, response body, inner exception and stack trace lines are
        /// added only when they have a value.
        /// </summary>
        private void LogDetailedDiagnostics(CollectionSearchResult result)
        {
            var sb = new StringBuilder();
            sb.AppendLine($"[ORCHESTRATION] ❌ {result.CollectionName} search failed");
            sb.AppendLine($"  Operation: {result.Operation}");
            sb.AppendLine($"  URL: {result.RequestUrl ?? "N/A"}");
            sb.AppendLine($"  Qdrant Base: {result.QdrantUrl ?? "N/A"}");
            sb.AppendLine($"  Mode: {result.SearchMode ?? "N/A"}");
            sb.AppendLine($"  Query: {result.QueryText ?? "N/A"}");
            sb.AppendLine($"  Vector Size: {result.VectorDimensions}");
            sb.AppendLine($"  TopK/Limit: {result.TopK}");
            
            if (result.TimeoutMs.HasValue)
                sb.AppendLine($"  Timeout: {result.TimeoutMs}ms");
            
            if (result.FilterPayload != null)
                sb.AppendLine($"  Filter: {result.FilterPayload}");
            
            if (result.HttpStatusCode.HasValue)
                sb.AppendLine($"  HTTP Status: {result.HttpStatusCode}");
            
            if (!string.IsNullOrEmpty(result.ResponseBody))
                sb.AppendLine($"  Response Body: {result.ResponseBody}");
            
            if (!string.IsNullOrEmpty(result.InnerException))
                sb.AppendLine($"  Inner Exception: {result.InnerException}");
            
            if (!string.IsNullOrEmpty(result.StackTrace))
                sb.AppendLine($"  Stack Trace: {result.StackTrace}");
            
            Debug.WriteLine(sb.ToString());
        }

        /// <summary>
        /// Pre-flight step before searching: logs whether the api-help collection will be searched.
        /// </summary>
        private async Task VerifyCollectionsAsync(SearchRequest request, SearchResponse response)
        {
            // Determine which collections should be checked based on mode
            var collectionsToSearch = DetermineCollections(request);
            
            // Check if api-help is in the list and enabled
            if (collectionsToSearch.Contains("api-help") && IsApiHelpEnabled())
            {
                // Only writes a debug line; it neither changes the response nor stops the search.
                // The collection list is rebuilt from the same request, so it matches what
                // DetermineCollections returns later in SearchAllCollectionsAsync.
                try
                {
                    // This should be a pre-flight check that doesn't fail the entire search
                    // Actual validation is deferred to SearchCollectionAsync with richer logging
                    Debug.WriteLine("[ORCHESTRATION] api-help enabled and will be searched");
                }
                catch (Exception ex)
                {
                    // Log but don't fail - let SearchCollectionAsync handle specific errors
                    Debug.WriteLine($"[ORCHESTRATION] Preflight check error: {ex.Message}");
                }
            }
        }

        /// <summary>
        /// Runs one collection search and returns errors raised inside its try as a flagged result
        /// instead of throwing. The request context is filled in first, so even a failed result
        /// carries mode, query, vector size, limit and base URL for LogDetailedDiagnostics.
        /// </summary>
        private async Task<CollectionSearchResult> SearchCollectionAsync(string collectionName, float[] embedding, SearchRequest request)
        {
            var result = new CollectionSearchResult
            {
                CollectionName = collectionName,
                SearchMode = request.Mode,
                QueryText = request.Query,
                VectorDimensions = embedding.Length,
                TopK = request.Limit,
                QdrantUrl = _qdrantUrl
            };
            
            // Per-collection timer; it ends in the finally, so LatencyMs is set on both success
            // and failure.
            var startTime = DateTime.UtcNow;
            
            // Handlers run from most to least specific: HTTP failures, including the non-success
            // statuses QueryQdrantAsync raises, then Newtonsoft JSON errors, then
            // invalid-operation errors, then anything else, such as binder errors from dynamic
            // member access. Each one sets HasErrors and records the message, inner message and
            // stack trace.
            try
            {
                // Build collection-specific filters
                var filters = BuildCollectionFilters(collectionName, request);
                
                // Log the filter payload being sent
                result.FilterPayload = filters.Count > 0 ? JsonConvert.SerializeObject(filters) : "none";
                
                // Make the URL available for diagnostics
                result.RequestUrl = $"{_qdrantUrl}/collections/{collectionName}/points/search";

                // Query Qdrant with richer diagnostics
                var qdrantResults = await QueryQdrantAsync(collectionName, embedding, request.Limit, filters);
                
                // QueryQdrantAsync throws rather than returning null on its own failures, so
                // Results and TotalHits are normally set.
                if (qdrantResults != null)
                {
                    // Hits that failed to parse were already dropped inside QueryQdrantAsync, so
                    // TotalHits counts parsed hits, not the raw hits Qdrant returned.
                    result.Results = qdrantResults;
                    result.TotalHits = qdrantResults.Count;
                }
            }
            catch (HttpRequestException httpEx)
            {
                result.HasErrors = true;
                result.ErrorMessage = $"HTTP request failed for {collectionName}: {httpEx.Message}";
                result.InnerException = httpEx.InnerException?.Message;
                result.StackTrace = httpEx.StackTrace;
                Debug.WriteLine($"[ORCHESTRATION] {result.ErrorMessage}");
            }
            catch (JsonException jsonEx)
            {
                result.HasErrors = true;
                result.ErrorMessage = $"JSON parsing failed for {collectionName}: {jsonEx.Message}";
                result.InnerException = jsonEx.InnerException?.Message;
                result.StackTrace = jsonEx.StackTrace;
                Debug.WriteLine($"[ORCHESTRATION] {result.ErrorMessage}");
            }
            catch (InvalidOperationException opEx)
            {
                result.HasErrors = true;
                result.ErrorMessage = $"Operation failed for {collectionName}: {opEx.Message}";
                result.InnerException = opEx.InnerException?.Message;
                result.StackTrace = opEx.StackTrace;
                Debug.WriteLine($"[ORCHESTRATION] {result.ErrorMessage}");
            }
            catch (Exception ex)
            {
                result.HasErrors = true;
                // Only this catch-all adds the exception type name, because the other handlers'
                // prefixes already say what kind of failure occurred.
                result.ErrorMessage = $"Unexpected error for {collectionName}: {ex.GetType().Name}: {ex.Message}";
                result.InnerException = ex.InnerException?.Message;
                result.StackTrace = ex.StackTrace;
                Debug.WriteLine($"[ORCHESTRATION] {result.ErrorMessage}");
            }
            finally
            {
                result.LatencyMs = (long)(DateTime.UtcNow - startTime).TotalMilliseconds;
            }

            return result;
        }

        /// <summary>
        /// Posts {"text": ...} and expects the body to be a bare JSON array of floats, such as
        /// [0.12, -0.5, ...]; its length later becomes VectorDimensions for every collection. A
        /// non-success status, a body of the wrong shape or an empty array ends in an exception
        /// that is logged and rethrown.
        /// </summary>
        private async Task<float[]> GetEmbeddingAsync(string text)
        {
            try
            {
                // A new client is created and disposed on each call, and no timeout is set, so
                // HttpClient's default applies.
                using (var client = new HttpClient())
                {
                    var payload = new { text = text };
                    var json = JsonConvert.SerializeObject(payload);
                    var content = new StringContent(json, Encoding.UTF8, "application/json");

                    Debug.WriteLine($"[EMBEDDING] Posting to {_embeddingServiceUrl}");
                    // The full request body, including the query text, goes to debug output.
                    Debug.WriteLine($"[EMBEDDING] Request body: {json}");

                    var response = await client.PostAsync(_embeddingServiceUrl, content);
                    
                    if (!response.IsSuccessStatusCode)
                    {
                        var errorBody = await response.Content.ReadAsStringAsync();
                        var errorMsg = $"HTTP {(int)response.StatusCode}: {errorBody}";
                        Debug.WriteLine($"[EMBEDDING] Error: {errorMsg}");
                        // The status code and body go into the message, which reaches ErrorLog as
                        // "Orchestration error: HTTP 500: ..." through the outer catch.
                        throw new InvalidOperationException(errorMsg);
                    }
                    
                    var responseText = await response.Content.ReadAsStringAsync();
                    // Math.Min keeps Substring in range: a 40-character body logs all 40
                    // characters and a 5000-character one only the first 100, with "..." appended
                    // either way.
                    Debug.WriteLine($"[EMBEDDING] Response: {responseText.Substring(0, Math.Min(100, responseText.Length))}...");
                    
                    // A body that is not a float array, for example an object wrapping the vector,
                    // throws a Newtonsoft JsonException subtype; a literal null deserializes to
                    // null and is caught by the check below.
                    var embedding = JsonConvert.DeserializeObject<float[]>(responseText);
                    if (embedding == null || embedding.Length == 0)
                    {
                        throw new InvalidOperationException("Embedding response was empty or invalid");
                    }
                    
                    Debug.WriteLine($"[EMBEDDING] Success: {embedding.Length} dimensions");
                    return embedding;
                }
            }
            catch (Exception ex)
            {
                Debug.WriteLine($"[EMBEDDING] FAILED: {ex.GetType().Name}: {ex.Message}");
                // A bare throw keeps the original stack trace for the handler in
                // SearchAllCollectionsAsync.
                throw; // Re-throw to be caught by the outer handler
            }
        }

        /// <summary>
        /// Throws rather than returning an empty list when the request fails, the status is not a
        /// success, or the body cannot be read. In those cases the collection is reported under
        /// FailedCollections, not under ResultsByCollection.
        /// </summary>
        private async Task<List<RetrievalResult>> QueryQdrantAsync(string collectionName, float[] embedding, int limit, Dictionary<string, object> filters)
        {
            // Any exception below, including the HttpRequestException raised for non-success
            // statuses, is logged with the collection name and rethrown unchanged so
            // SearchCollectionAsync can classify it.
            try
            {
                using (var client = new HttpClient())
                {
                    // Serialized with Newtonsoft's default settings, so property names are sent
                    // exactly as written and, with no filters, "filter" is sent as JSON null
                    // rather than omitted. with_payload makes Qdrant return each point's stored
                    // payload, which the parsing below depends on.
                    var searchRequest = new
                    {
                        vector = embedding,
                        limit = limit,
                        with_payload = true,
                        filter = filters.Count > 0 ? BuildQdrantFilter(filters) : null
                    };

                    var json = JsonConvert.SerializeObject(searchRequest);
                    var content = new StringContent(json, Encoding.UTF8, "application/json");

                    // Same URL that SearchCollectionAsync stores as RequestUrl; the two must stay
                    // in step for diagnostics to show the real endpoint.
                    var url = $"{_qdrantUrl}/collections/{collectionName}/points/search";
                    var response = await client.PostAsync(url, content);
                    
                    if (!response.IsSuccessStatusCode)
                    {
                        var errorBody = await response.Content.ReadAsStringAsync();
                        throw new HttpRequestException($"HTTP {(int)response.StatusCode}: {errorBody}");
                    }

                    var responseText = await response.Content.ReadAsStringAsync();
                    // Parsed as a dynamic Newtonsoft token, so an indexer such as ["result"] gives
                    // null for a missing key instead of throwing.
                    var searchResponse = JsonConvert.DeserializeObject<dynamic>(responseText);

                    var results = new List<RetrievalResult>();
                    if (searchResponse["result"] != null)
                    {
                        foreach (var hit in searchResponse["result"])
                        {
                            // Each hit is parsed in its own try, so one malformed hit is logged
                            // and skipped while the rest of the list is still returned.
                            try
                            {
                                var payload = hit["payload"];
                                var payloadJson = payload?.ToString();
                                // A hit with no payload or a JSON null payload yields empty text
                                // and is skipped rather than failing the whole collection.
                                if (string.IsNullOrWhiteSpace(payloadJson))
                                {
                                    Debug.WriteLine(string.Format("[QDRANT] Warning: Missing payload in {0} hit {1}", collectionName, hit["id"]));
                                    continue;
                                }

                                // Deserialize payload as dynamic dictionary
                                var deserialized = JsonConvert.DeserializeObject<Dictionary<string, object>>(payloadJson);
                                // The payload becomes a plain Dictionary<string, object>, where
                                // nested objects and arrays stay as Newtonsoft tokens; this
                                // dictionary is what lands in RetrievalResult.Payload.
                                dynamic payloadData = deserialized;

                                // Qdrant point ids may be integers or UUIDs; ToString gives their
                                // text form, so the integer 42 becomes "42".
                                var pointId = hit["id"]?.ToString() ?? "unknown";

                                // Extract document ID
                                var docId = PayloadAccessor.GetString(payloadData, "doc_id") ?? string.Format("point_{0}", pointId);
                                // Without a doc_id the document id falls back to the point id, so
                                // point 42 becomes "point_42"; a missing doc_type becomes
                                // "unknown".
                                var docType = PayloadAccessor.GetString(payloadData, "doc_type") ?? "unknown";

                                // Title is looked up under title, file_name and source_path and
                                // falls back to the document id, while Content is looked up under
                                // markdown, content and description and falls back to an empty
                                // string; a missing score counts as 0.
                                var result = new RetrievalResult
                                {
                                    DocId = docId,
                                    DocType = docType,
                                    Collection = collectionName,
                                    Title = PayloadAccessor.GetString(payloadData, "title", "file_name", "source_path") ?? docId,
                                    Content = PayloadAccessor.GetString(payloadData, "markdown", "content", "description") ?? "",
                                    VectorScore = Convert.ToDouble(hit["score"] ?? 0),
                                    Payload = payloadData
                                };

                                results.Add(result);
                            }
                            catch (Exception ex)
                            {
                                Debug.WriteLine($"[QDRANT] Error parsing hit in {collectionName}: {ex.Message}");
                                Debug.WriteLine($"[QDRANT] Hit: {hit}");
                            }
                        }
                    }

                    // May be empty when Qdrant returns no "result" array or every hit was skipped,
                    // and the caller then treats the collection as a success with zero hits.
                    return results;
                }
            }
            catch (Exception ex)
            {
                Debug.WriteLine($"[QDRANT] Error querying {collectionName}: {ex.Message}");
                throw;
            }
        }

        /// <summary>
        /// Maps the mode to a fixed list of collections and may then append "api-help". Matching is
        /// exact and case-sensitive, so any unrecognised mode, including null, takes the default
        /// branch and gets the same four collections as "Hybrid" but without api-help. Example:
        /// "Support Answer Suggest" with IsApiRelated set gives wj_support_knowledge,
        /// wj_ticket_intelligence and api-help; without it, only the first two.
        /// </summary>
        private List<string> DetermineCollections(SearchRequest request)
        {
            var collections = new List<string>();

            // Core collections based on mode
            switch (request.Mode)
            {
                case "Support Answer Suggest":
                    // Help articles and ticket intelligence
                    collections = new List<string> { "wj_support_knowledge", "wj_ticket_intelligence" };
                    break;

                case "Ticket Similarity":
                    // Primarily ticket-level matches
                    collections = new List<string> { "wj_ticket_intelligence" };
                    break;

                case "Developer Investigation":
                    // Code, SQL, and ticket references
                    collections = new List<string> 
                    { 
                        "wj_developer_reference", 
                        "wj_sql_reference", 
                        "wj_ticket_intelligence" 
                    };
                    break;

                case "Hybrid":
                    // All canonical collections
                    collections = new List<string> 
                    { 
                        "wj_support_knowledge", 
                        "wj_ticket_intelligence", 
                        "wj_sql_reference", 
                        "wj_developer_reference" 
                    };
                    break;

                default:
                    // Safe fallback
                    collections = new List<string> 
                    { 
                        "wj_support_knowledge", 
                        "wj_ticket_intelligence", 
                        "wj_sql_reference", 
                        "wj_developer_reference" 
                    };
                    break;
            }

            // Add API-help if enabled
            if (IsApiHelpEnabled())
            {
                // Because IsApiHelpEnabled returns true, api-help is added for Hybrid and
                // Developer Investigation, for Support Answer Suggest only when IsApiRelated is
                // set, and never for Ticket Similarity or unrecognised modes.
                if (request.Mode == "Support Answer Suggest" && request.IsApiRelated)
                {
                    collections.Add("api-help");
                }
                else if (request.Mode == "Hybrid")
                {
                    collections.Add("api-help");
                }
                else if (request.Mode == "Developer Investigation")
                {
                    collections.Add("api-help");
                }
            }

            return collections;
        }

        /// <summary>
        /// Returns a constant, so DetermineCollections and VerifyCollectionsAsync both treat
        /// api-help as enabled.
        /// </summary>
        private bool IsApiHelpEnabled()
        {
            return true;
        }

        private Dictionary<string, object> BuildCollectionFilters(string collectionName, SearchRequest request)
        {
            // Copies the caller's filters into a new dictionary, so the per-collection keys added
            // below leave request.Filters unchanged. This matters because all collection searches
            // run concurrently against the same request. A null Filters is treated as empty.
            var filters = new Dictionary<string, object>(request.Filters ?? new Dictionary<string, object>());

            // Apply mode-specific filters
            switch (collectionName)
            {
                // Overrides any doc_type the caller passed, so a request filter doc_type "faq"
                // becomes "help_article" for this collection only.
                case "wj_support_knowledge":
                    // For support answers, prefer help articles
                    filters["doc_type"] = "help_article";
                    break;

                // The reuse flag is added only in Support Answer Suggest mode; Ticket Similarity,
                // Developer Investigation and Hybrid searches see every ticket the caller's
                // filters allow.
                case "wj_ticket_intelligence":
                    // For answer reuse, only safe answers
                    if (request.Mode == "Support Answer Suggest")
                        filters["safe_for_answer_reuse"] = true;
                    break;

                // These collections receive the caller's filters unchanged.
                case "wj_sql_reference":
                    // SQL is already isolated in its collection
                    break;

                case "wj_developer_reference":
                    // Developer reference is already isolated
                    break;

                case "api-help":
                    // API help is already isolated
                    break;
            }

            // An empty dictionary means QueryQdrantAsync sends no filter conditions and
            // FilterPayload is recorded as "none".
            return filters;
        }

        /// <summary>
        /// Turns each entry into a Qdrant "must" condition of the form {key, match: {value}}, so a
        /// point must satisfy all of them. Only bool and string values are converted; numbers,
        /// lists and other types are left out of the request even though they appear in the logged
        /// FilterPayload. If none convert, the filter is sent with an empty must list. Example:
        /// {doc_type: "help_article", safe_for_answer_reuse: true} gives two match conditions.
        /// </summary>
        private object BuildQdrantFilter(Dictionary<string, object> filters)
        {
            // Convert filters to Qdrant filter format
            var mustConditions = new List<object>();

            foreach (var filter in filters)
            {
                if (filter.Value is bool b)
                    mustConditions.Add(new { key = filter.Key, match = new { value = b } });
                else if (filter.Value is string s)
                    mustConditions.Add(new { key = filter.Key, match = new { value = s } });
            }

            return new { must = mustConditions };
        }

    }
}
