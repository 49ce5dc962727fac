/*
 * Runs one support question through search, ranking, deduplication, citation filing, confidence
 * scoring, prompt building and LLM answer generation, and returns everything in a single
 * SuggestionResult. AnalyzeTicketAsync drives the steps in a fixed order. The search response goes
 * to RankingService, and the ranked list, once deduplicated, feeds citations, confidence and
 * escalation. PromptBuilder, by contrast, reads the raw search response. The SuggestionResult is
 * the shared state that each private helper fills in, and failures are recorded in it rather than
 * thrown. AnswerGenerator wraps the Gemini client and turns its errors into placeholder answer
 * text.
 */
using System;
using System.Linq;
using System.Net.Http;
using System.Threading.Tasks;
using System.Collections.Generic;
using System.Diagnostics;
using Newtonsoft.Json;
using com.TheSilentGroup.Fluorine;

namespace GALTEVIO.FrameworkCS.Utility.AI.Tickets
{
    /// <summary>
    /// Orchestrates the full RAG pipeline for support ticket analysis.
    /// Handles: Search → Ranking → Answer Generation → Response Assembly
    /// </summary>
    public class Orchestrator
    {
        /// <summary>
        /// Each service is created once in the constructor and reused for every AnalyzeTicketAsync
        /// call on this instance.
        /// </summary>
        private readonly RetrievalService _retrieval;
        private readonly RankingService _ranking;
        private readonly PromptBuilder _promptBuilder;
        private readonly AnswerGenerator _answerGenerator;

        public Orchestrator(string qdrantUrl = "https://qdrant.example",
                            string embeddingServiceUrl = "https://embed.example/embed",
                            string geminiApiKey = null)
        {
            // Both endpoints go only to RetrievalService. The Gemini key goes to AnswerGenerator,
            // which falls back to the GEMINI_API_KEY environment variable when the key is null.
            _retrieval = new RetrievalService(qdrantUrl, embeddingServiceUrl);
            _ranking = new RankingService();
            _promptBuilder = new PromptBuilder();
            _answerGenerator = new AnswerGenerator(geminiApiKey);
            Debug.WriteLine("[ORCHESTRATOR] Initialized with Gemini LLM answer generation");
        }

        /// <summary>
        /// Execute the full RAG pipeline: Search → Rank → Synthesize → Answer
        /// </summary>
        public async Task<SuggestionResult> AnalyzeTicketAsync(string ticketQuery,
                                                               string mode = "Hybrid",
                                                               bool isDeveloperUser = false,
                                                               string contextSummary = null)
        {
            // Created before the try block so every exit path, including the catch, returns a
            // populated object and never null.
            var result = new SuggestionResult();
            // total_latency_ms is first set from the search response and then overwritten with
            // this elapsed time, but only when the pipeline reaches its last step.
            var startTime = DateTime.UtcNow;

            try
            {
                Debug.WriteLine($"[ORCHESTRATOR] Starting analysis");
                Debug.WriteLine($"[ORCHESTRATOR] Query: {ticketQuery}");
                Debug.WriteLine($"[ORCHESTRATOR] Mode: {mode}");
                Debug.WriteLine($"[ORCHESTRATOR] IsDeveloperUser: {isDeveloperUser}");
                // Only the length of the summary is logged, with null counted as zero.
                Debug.WriteLine($"[ORCHESTRATOR] ContextSummary length: {(contextSummary ?? "").Length}");

                // Step 1: Search and collect results from all relevant collections
                var searchRequest = new SearchRequest
                {
                    Query = ticketQuery,
                    Mode = mode,
                    IncludeDiagnostics = true,
                    IsDeveloperUser = isDeveloperUser
                };

                // The whole search response is stored in the diagnostics dictionary, so callers
                // can inspect per-collection results and failures alongside the answer.
                var searchResults = await _retrieval.SearchAllCollectionsAsync(searchRequest);
                result.RawRetrievalDiagnostics["search_response"] = searchResults;
                result.RawRetrievalDiagnostics["total_latency_ms"] = searchResults.TotalLatencyMs;

                // Handle total search failure
                if (searchResults.HasErrors)
                {
                    // HasErrors counts as a total failure. The result gets score 0, label
                    // insufficient and an escalation whose reason is the ErrorLog entries joined
                    // with "; ". Ranking, prompt building and answer generation are all skipped.
                    result.ConfidenceLabel = "insufficient";
                    result.ConfidenceScore = 0;
                    result.EscalationRecommended = true;
                    var errorDetails = string.Join("; ", searchResults.ErrorLog);
                    Debug.WriteLine($"[ORCHESTRATOR] Fatal error: {errorDetails}");
                    Debug.WriteLine($"[ORCHESTRATOR] Diagnostic: Verify embedding service at https://embed.example/embed is running");
                    result.EscalationReason = errorDetails;
                    result.MissingInformation.Add($"Search failed: {errorDetails}");
                    return result;
                }

                // Handle partial failure: some collections failed but we have results
                if (searchResults.HasPartialResults)
                {
                    // A partial failure does not stop the pipeline. It only appends one note
                    // naming the failed collections, for example "Search partially failed for
                    // api-help, wj_sql_reference".
                    var failedCollections = string.Join(", ", searchResults.FailedCollections.Keys);
                    Debug.WriteLine($"[ORCHESTRATOR] ⚠ Partial failure: {failedCollections} failed to search");
                    foreach (var failed in searchResults.FailedCollections)
                    {
                        Debug.WriteLine($"[ORCHESTRATOR]   - {failed.Key}: {failed.Value}");
                    }
                    result.MissingInformation.Add($"Note: Search partially failed for {failedCollections}. Results shown are from available collections.");
                }

                // Handle the case where every collection search failed
                if (searchResults.ResultsByCollection.Count == 0 && searchResults.FailedCollections.Count > 0)
                {
                    // Reached when no collection returned results but at least one failed. If
                    // nothing failed and nothing came back, the pipeline continues and
                    // CalculateConfidence reports "No relevant evidence found" instead.
                    result.ConfidenceLabel = "insufficient";
                    result.ConfidenceScore = 0;
                    result.EscalationRecommended = true;
                    result.EscalationReason = $"All collection searches failed: {string.Join("; ", searchResults.FailedCollections.Values)}";
                    result.MissingInformation.Add($"All searches failed: {result.EscalationReason}");
                    return result;
                }

                // Step 2: Rank and deduplicate results
                var rankedResults = _ranking.RankResultsForMode(searchResults, mode);
                // Deduplication must run after ranking because it keeps the highest RankScore per
                // key and sorts again. Surviving entries keep the RankPosition set before removal,
                // so the positions can skip numbers.
                rankedResults = DeduplicateResults(rankedResults);
                // Everything below uses this deduplicated list, while the prompt is built from the
                // full search response.
                Debug.WriteLine($"[ORCHESTRATOR] After deduplication: {rankedResults.Count} results");

                // Step 3: Populate source citations
                PopulateSourceCitations(result, rankedResults, mode, isDeveloperUser);

                // Step 4: Calculate confidence
                CalculateConfidence(result, rankedResults, mode);

                // Step 5: Build synthesis prompt
                var prompt = _promptBuilder.BuildPrompt(ticketQuery, searchResults, mode, isDeveloperUser, contextSummary);

                // Step 6: Generate answer using LLM
                var (answer, promptTokens, responseTokens) = await _answerGenerator.GenerateAnswerAsync(prompt, result);
                // A Gemini failure yields placeholder text here, not an exception, so the
                // escalation check below still runs.
                result.SuggestedAnswer = answer;

                // Step 7: Check for escalation signals
                CheckEscalationSignals(result, rankedResults, mode);

                // Step 8: Populate diagnostics
                result.RawRetrievalDiagnostics["total_latency_ms"] = (DateTime.UtcNow - startTime).TotalMilliseconds;
                // This is the count after deduplication, not the number of raw hits.
                result.RawRetrievalDiagnostics["ranked_results_count"] = rankedResults.Count;
            }
            catch (Exception ex)
            {
                // Any exception from the steps above ends up here. Fields already filled, such as
                // citations, are kept, while confidence and escalation are overwritten with the
                // failure values.
                result.ConfidenceLabel = "insufficient";
                result.ConfidenceScore = 0;
                result.EscalationRecommended = true;
                result.EscalationReason = $"{ex.GetType().Name}: {ex.Message}";
                Debug.WriteLine($"[ORCHESTRATOR] FAILED: {ex.GetType().Name}");
                Debug.WriteLine($"[ORCHESTRATOR] Message: {ex.Message}");
                Debug.WriteLine($"[ORCHESTRATOR] Stack: {ex.StackTrace}");
                result.MissingInformation.Add($"Orchestration error: {ex.GetType().Name}: {ex.Message}");
            }

            return result;
        }

        /// <summary>
        /// Extract source citations from ranked results
        /// </summary>
        private void PopulateSourceCitations(SuggestionResult result, List<RankedResult> rankedResults, string mode, bool isDeveloperUser)
        {
            // Builds one citation per deduplicated result in rank order, numbered from 1. Whenever
            // Payload is non-null, title, URL and code metadata come only from payload keys, and
            // the result's own Title is used only when Payload is null. Previews keep the first
            // 200 characters plus "...", so 250 characters of content become 203. Code excerpts
            // are built only for wj_developer_reference, with "csharp" as the default language.
            // Any exception is logged and noted in MissingInformation, leaving earlier fields as
            // they were.
            try
            {
                // Create citations for all results
                var allCitations = rankedResults.Select((r, index) => new SourceCitation
                {
                    DocId = r.OriginalResult.DocId,
                    DocType = r.OriginalResult.DocType,
                    Collection = r.OriginalResult.Collection,
                    Title = r.OriginalResult.Payload != null ? PayloadAccessor.GetString(r.OriginalResult.Payload, "title", "file_name", "source_path") : r.OriginalResult.Title ?? "(untitled)",
                    Url = r.OriginalResult.Payload != null ? (PayloadAccessor.GetString(r.OriginalResult.Payload, "source_url", "url", "html_url")
                        ?? BuildHelpArticleUrl(PayloadAccessor.GetString(r.OriginalResult.Payload, "article_id"))) : null,
                    ContentPreview = r.OriginalResult.Content.Length > 200
                        ? r.OriginalResult.Content.Substring(0, 200) + "..."
                        : r.OriginalResult.Content,
                    RelevanceScore = r.RankScore,
                    OrderInResults = index + 1,
                    // Code metadata from Qdrant payload
                    FileName = r.OriginalResult.Payload != null ? PayloadAccessor.GetString(r.OriginalResult.Payload, "file_name") : null,
                    SourcePath = r.OriginalResult.Payload != null ? PayloadAccessor.GetString(r.OriginalResult.Payload, "source_path", "relative_path") : null,
                    Language = r.OriginalResult.Payload != null ? PayloadAccessor.GetString(r.OriginalResult.Payload, "language") : null,
                    ClassName = r.OriginalResult.Payload != null ? PayloadAccessor.GetString(r.OriginalResult.Payload, "class_name") : null,
                    MethodName = r.OriginalResult.Payload != null ? PayloadAccessor.GetString(r.OriginalResult.Payload, "method_name") : null,
                    // Code excerpt for developer references
                    CodeExcerpt = r.OriginalResult.Collection == "wj_developer_reference"
                        ? CodeReferenceFormatter.ExtractCodeExcerpt(r.OriginalResult.Content, r.OriginalResult.Payload != null ? PayloadAccessor.GetString(r.OriginalResult.Payload, "language") ?? "csharp" : "", 8)
                        : null
                }).ToList();

                // The full list is assigned before filing by collection, so SourceCitations holds
                // code citations even when the developer check below keeps them out of
                // CodeReferences.
                result.SourceCitations = allCitations;

                // Filter and arrange by collection
                foreach (var citation in allCitations)
                {
                    // A citation from a collection not named in these cases appears only in
                    // SourceCitations.
                    switch (citation.Collection)
                    {
                        case "wj_support_knowledge":
                            result.RelevantHelpArticles.Add(citation);
                            break;
                        case "api-help":
                            result.ApiHelpResults.Add(citation);
                            break;
                        case "wj_ticket_intelligence":
                            result.SimilarTickets.Add(citation);
                            break;
                        case "wj_sql_reference":
                            result.SqlReferences.Add(citation);
                            break;
                        case "wj_developer_reference":
                            // SECURITY: Only include code references for Developer/Hybrid mode + developer user
                            if (isDeveloperUser && (mode == "Developer Investigation" || mode == "Hybrid"))
                            {
                                // Code citations reach CodeReferences only for a developer user in
                                // "Developer Investigation" or "Hybrid" mode. SQL references are
                                // filed for every user.
                                result.CodeReferences.Add(citation);
                            }
                            break;
                    }
                }
            }
            catch (Exception ex)
            {
                Debug.WriteLine($"[ORCHESTRATOR] Error in PopulateSourceCitations: {ex.Message}");
                result.MissingInformation.Add($"Error processing citations: {ex.Message}");
            }
        }

        private static string BuildHelpArticleUrl(string articleId)
        {
            // A missing or blank id returns null, so the citation's Url stays null when no URL key
            // was found in the payload either.
            if (string.IsNullOrWhiteSpace(articleId))
            {
                return null;
            }

            // Otherwise the id is inserted unchanged into a fixed help-article path.
            return $"https://help.example/hc/en-us/articles/{articleId}";
        }

        /// <summary>
        /// Calculate confidence score based on evidence quality
        /// </summary>
        private void CalculateConfidence(SuggestionResult result, List<RankedResult> rankedResults, string mode)
        {
            // With no evidence the score is 0, the label is insufficient and a note is added, and
            // the rest of the calculation is skipped.
            if (!rankedResults.Any())
            {
                result.ConfidenceScore = 0;
                result.ConfidenceLabel = "insufficient";
                result.MissingInformation.Add("No relevant evidence found");
                return;
            }

            var topResult = rankedResults.First();

            // Confidence starts from the raw VectorScore of the top item, clamped to 0..1 and
            // scaled to 0..100, not from its boosted RankScore.
            var topScore = Math.Max(0, Math.Min(topResult.OriginalResult.VectorScore, 1.0));
            var confidence = topScore * 100;

            // The top item's authority adjusts the score: authoritative adds 8, safe adds 3,
            // unresolved subtracts 15, and "hint" leaves it unchanged.
            switch (topResult.AuthorityLevel)
            {
                case "authoritative":
                    confidence += 8;
                    break;

                case "safe":
                    confidence += 3;
                    break;

                case "unresolved":
                    confidence -= 15;
                    break;
            }

            // Only results two to four are checked, and each one with a VectorScore of at least
            // 0.6 counts as corroboration.
            var corroboratingCount = rankedResults
                .Skip(1)
                .Take(3)
                .Count(r => r.OriginalResult.VectorScore >= 0.6);

            // Each corroborating result adds 3, up to 9. For example, a top authoritative hit at
            // 0.72 gives 72 + 8 = 80, and two corroborating results bring it to 86.
            confidence += Math.Min(corroboratingCount * 3, 9);
            confidence = Math.Max(0, Math.Min(confidence, 100));

            // The score is rounded after clamping to 0..100. The label bands are 80+ high, 60–79
            // medium, 40–59 low and below 40 insufficient, so the 86 above is "high".
            result.ConfidenceScore = (int)Math.Round(confidence);
            result.ConfidenceLabel = result.ConfidenceScore switch
            {
                >= 80 => "high",
                >= 60 => "medium",
                >= 40 => "low",
                _ => "insufficient"
            };

            // Track missing info
            if (string.IsNullOrWhiteSpace(result.SuggestedAnswer) ||
                result.SuggestedAnswer.Contains("Answer generation not yet implemented"))
            {
                result.MissingInformation.Add("Answer generation not yet implemented - confidence reflects evidence quality only");
            }
        }

        /// <summary>
        /// Check for conditions that should trigger escalation
        /// </summary>
        private void CheckEscalationSignals(SuggestionResult result, List<RankedResult> rankedResults, string mode)
        {
            // Every matching condition is collected rather than stopping at the first. Both
            // escalation fields are overwritten, so the reason becomes an empty string when
            // nothing matches.
            var escalationConditions = new List<string>();

            // Condition 1: Low confidence
            if (result.ConfidenceScore < 50)
            {
                // The threshold of 50 falls inside the "low" band, so a score of 40–49 escalates
                // here while a score of 50–59 does not.
                escalationConditions.Add("Low confidence score");
            }

            // Condition 2: Not enough authoritative evidence
            if (mode == "Support Answer Suggest" && !rankedResults.Any(r => r.AuthorityLevel == "authoritative"))
            {
                // This check and the next apply only in "Support Answer Suggest" mode. Both read
                // AuthorityLevel as set by RankingService.
                escalationConditions.Add("No authoritative sources (help articles) found");
            }

            // Condition 3: Poor quality evidence
            if (mode == "Support Answer Suggest" && rankedResults.FirstOrDefault()?.AuthorityLevel == "unresolved")
            {
                // FirstOrDefault yields null on an empty list, so this check simply does not match
                // when there are no results.
                escalationConditions.Add("Top result is unresolved ticket (not authoritative)");
            }

            // Condition 4: Few results overall
            if (rankedResults.Count < 2)
            {
                // A single result left after deduplication is enough to escalate.
                escalationConditions.Add("Limited evidence available");
            }

            // The flag is true whenever at least one condition was added.
            result.EscalationRecommended = escalationConditions.Any();
            result.EscalationReason = string.Join("; ", escalationConditions);
        }

        /// <summary>
        /// Remove duplicate results from the same collection
        /// For example, multiple chunks from the same resolved ticket
        /// </summary>
        private List<RankedResult> DeduplicateResults(List<RankedResult> rankedResults)
        {
            // seen maps each key to the entry being kept. duplicateCounter only feeds the log line
            // below.
            var seen = new Dictionary<string, RankedResult>();
            var duplicateCounter = new Dictionary<string, int>();

            foreach (var result in rankedResults)
            {
                // Determine deduplication key based on collection type
                string dedupKey = null;

                if (result.OriginalResult.Collection == "wj_support_knowledge")
                {
                    // The key function depends on the collection, and an empty or null key falls
                    // back to DocId. If DocId is also null, the dictionary lookup throws, and
                    // AnalyzeTicketAsync's catch turns that into an insufficient result.
                    dedupKey = PayloadAccessor.GetArticleDedupKey(result.OriginalResult.Payload);
                }
                else if (result.OriginalResult.Collection == "wj_ticket_intelligence")
                {
                    dedupKey = PayloadAccessor.GetTicketDedupKey(result.OriginalResult.Payload);
                }
                else
                {
                    dedupKey = PayloadAccessor.GetReferenceDedupKey(result.OriginalResult.Payload);
                }

                // Fallback to DocId if dedup key missing
                if (string.IsNullOrEmpty(dedupKey))
                {
                    dedupKey = result.OriginalResult.DocId;
                }

                // Track duplicates for diagnostics
                if (!duplicateCounter.ContainsKey(dedupKey))
                    duplicateCounter[dedupKey] = 0;
                duplicateCounter[dedupKey]++;

                // Keep the highest-ranked entry for each unique item
                if (!seen.ContainsKey(dedupKey) || seen[dedupKey].RankScore < result.RankScore)
                {
                    // Strict less-than keeps the first entry when scores tie. For example, two
                    // chunks of one ticket scored 90 and 85 leave only the 90 entry.
                    seen[dedupKey] = result;
                }
            }

            // Log deduplication stats
            var duplicateGroups = duplicateCounter.Values.Count(c => c > 1);
            if (duplicateGroups > 0)
            {
                // The removed count is input size minus unique keys, so 10 results collapsing into
                // 7 keys logs 3 removed.
                Debug.WriteLine($"[ORCHESTRATOR] Deduplication: Removed {rankedResults.Count - seen.Count} duplicates ({duplicateGroups} groups had duplicates)");
            }

            // Return unique results in ranked order
            var deduplicated = seen.Values
                .OrderByDescending(r => r.RankScore)
                .ToList();

            // The order of seen.Values is not a ranking, which is why the list is sorted by
            // RankScore again before being returned.
            return deduplicated;
        }
    }

    /// <summary>
    /// Generates final answers using Gemini LLM based on retrieved context
    /// </summary>
    public class AnswerGenerator
    {
        private readonly GeminiClient _geminiClient;

        public AnswerGenerator(string geminiApiKey = null)
        {
            // The key comes from the argument, else from the environment variable, else from a
            // fixed literal, so the client is always constructed with a non-null string.
            var apiKey = geminiApiKey ?? Environment.GetEnvironmentVariable("GEMINI_API_KEY") ?? "YOUR_GEMINI_API_KEY";
            _geminiClient = new GeminiClient(apiKey);
            Debug.WriteLine("[ANSWER_GENERATOR] Initialized with Gemini API");
        }

        /// <summary>
        /// Generate answer from context using Gemini LLM
        /// Returns (answer, promptTokensUsed, responseTokensUsed)
        /// </summary>
        public async Task<(string answer, int promptTokens, int responseTokens)> GenerateAnswerAsync(string synthesisPrompt, SuggestionResult context)
        {
            // Every exception is caught and returned as placeholder text with zero token counts,
            // so the orchestrator never sees a thrown error from generation.
            try
            {
                Debug.WriteLine($"[ANSWER_GENERATOR] Calling Gemini with synthesis prompt");
                Debug.WriteLine($"[ANSWER_GENERATOR] Prompt length: {synthesisPrompt?.Length ?? 0} chars");

                // Call Gemini for synthesis
                var (answer, promptTokens, responseTokens) = _geminiClient.Summarize(synthesisPrompt);

                if (string.IsNullOrWhiteSpace(answer))
                {
                    // Whitespace-only answers are replaced as well, so the answer returned on this
                    // path is never empty.
                    answer = "(Gemini returned empty response)";
                }

                Debug.WriteLine($"[ANSWER_GENERATOR] Success: {promptTokens} input tokens, {responseTokens} output tokens");
                Debug.WriteLine($"[ANSWER_GENERATOR] Answer length: {answer?.Length ?? 0} chars");

                return (answer, promptTokens, responseTokens);
            }
            catch (Exception ex)
            {
                Debug.WriteLine($"[ANSWER_GENERATOR] Error: {ex.GetType().Name}: {ex.Message}");
                Debug.WriteLine($"[ANSWER_GENERATOR] Stack: {ex.StackTrace}");

                return ("(Error generating answer from Gemini LLM)", 0, 0);
            }
        }
    }
}
