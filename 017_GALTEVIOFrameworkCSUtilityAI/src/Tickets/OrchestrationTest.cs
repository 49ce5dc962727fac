/*
 * Runs a manual smoke test that writes only to the debug output, with no assertions. It first
 * samples stored payloads through PayloadDiagnostics and prints a structure report, then sends one
 * fixed question through Orchestrator.AnalyzeTicketAsync and prints each part of the returned
 * SuggestionResult. Both steps run inside one try block, so any exception is caught and printed
 * rather than passed to the caller. Because System.Diagnostics.Debug calls are compiled only when
 * DEBUG is defined, a release build prints nothing.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using GALTEVIO.FrameworkCS.Utility.AI.Tickets;
using System.Threading.Tasks;

namespace GALTEVIO.FrameworkCS.Utility.AI.Tickets
{
    /// <summary>
    /// Flat record of string fields describing one sampled point; SampleAllCollectionsAsync returns
    /// lists of these grouped under string keys. PayloadKeys is a single string, not a collection.
    /// </summary>
    public class PayloadSample
    {
        public string Collection { get; set; }
        public string PointId { get; set; }
        public string PayloadKeys { get; set; }
        public string DocId { get; set; }
        public string DocType { get; set; }
        public string ArticleId { get; set; }
        public string SourceArticleId { get; set; }
        public string TicketId { get; set; }
        public string ObjectName { get; set; }
        public string FileName { get; set; }
    }

    public static class OrchestrationTest
    {
        /// <summary>
        /// Callers must await the returned Task to be sure the END banner has been written.
        /// </summary>
        public static async Task RunOrchestrationTest()
        {
            System.Diagnostics.Debug.WriteLine("\n========== ORCHESTRATION TEST START ==========\n");

            try
            {
                // STEP 1: Sample real payloads from each collection
                System.Diagnostics.Debug.WriteLine("[TEST] Step 1: Sampling payload structures from Qdrant...\n");
                
                // The samples from this step are only printed and are never passed to the
                // orchestrator in step two, so the two steps share nothing but the host address.
                PayloadDiagnostics diagnostics = new PayloadDiagnostics("https://qdrant.sample-host.example");
                Dictionary<string, List<PayloadSample>> samples = await diagnostics.SampleAllCollectionsAsync();
                
                // Print structure report
                diagnostics.PrintDiagnosticReport(samples);

                // STEP 2: Run orchestration test
                System.Diagnostics.Debug.WriteLine("\n[TEST] Step 2: Running orchestration test...\n");
                
                Orchestrator orchestrator = new Orchestrator(
                    "https://qdrant.sample-host.example",
                    "https://embed.sample-host.example/embed",
                    null
                );

                string query = "How do I reset a user password?";
                System.Diagnostics.Debug.WriteLine("[TEST] Query: " + query + "\n");

                // Whatever the orchestrator throws here ends the run at the catch block, skipping
                // every result line below.
                SuggestionResult result = await orchestrator.AnalyzeTicketAsync(query, "Support Answer Suggest", false, null);

                // STEP 3: Print test results
                System.Diagnostics.Debug.WriteLine("\n[TEST] ORCHESTRATION RESULT:\n");
                System.Diagnostics.Debug.WriteLine(string.Format("[TEST] Confidence Score: {0}", result.ConfidenceScore));
                System.Diagnostics.Debug.WriteLine("[TEST] Confidence Label: " + result.ConfidenceLabel);
                System.Diagnostics.Debug.WriteLine(string.Format("[TEST] Escalation Recommended: {0}", result.EscalationRecommended));
                System.Diagnostics.Debug.WriteLine("[TEST] Escalation Reason: " + result.EscalationReason);

                // A null list prints as 0 through the null-conditional and ?? fallback, and the
                // loop below iterates an empty list instead of throwing.
                System.Diagnostics.Debug.WriteLine(string.Format("\n[TEST] Help Articles Found: {0}", result.RelevantHelpArticles?.Count ?? 0));
                foreach (SourceCitation citation in result.RelevantHelpArticles ?? new List<SourceCitation>())
                {
                    // F1 rounds the score to one decimal place, so 0.8734 prints as 0.9, using the
                    // current culture's decimal separator.
                    System.Diagnostics.Debug.WriteLine(string.Format("  - {0} ({1}, Score: {2:F1})", citation.Title, citation.Collection, citation.RelevanceScore));
                }

                System.Diagnostics.Debug.WriteLine(string.Format("\n[TEST] Similar Tickets Found: {0}", result.SimilarTickets?.Count ?? 0));
                foreach (SourceCitation citation in result.SimilarTickets ?? new List<SourceCitation>())
                {
                    System.Diagnostics.Debug.WriteLine(string.Format("  - {0} ({1}, Score: {2:F1})", citation.Title, citation.Collection, citation.RelevanceScore));
                }

                System.Diagnostics.Debug.WriteLine(string.Format("\n[TEST] SQL References Found: {0}", result.SqlReferences?.Count ?? 0));
                foreach (SourceCitation citation in result.SqlReferences ?? new List<SourceCitation>())
                {
                    // SQL and code references print DocType in the parentheses, where help
                    // articles and tickets print Collection.
                    System.Diagnostics.Debug.WriteLine(string.Format("  - {0} ({1}, Score: {2:F1})", citation.Title, citation.DocType, citation.RelevanceScore));
                }

                System.Diagnostics.Debug.WriteLine(string.Format("\n[TEST] Code References Found: {0}", result.CodeReferences?.Count ?? 0));
                foreach (SourceCitation citation in result.CodeReferences ?? new List<SourceCitation>())
                {
                    System.Diagnostics.Debug.WriteLine(string.Format("  - {0} ({1}, Score: {2:F1})", citation.Title, citation.DocType, citation.RelevanceScore));
                }

                // Keeps at most the first 100 characters and always appends "...", so a
                // 40-character answer prints whole followed by "..."; a null or empty answer
                // prints "(empty)".
                System.Diagnostics.Debug.WriteLine("\n[TEST] Suggested Answer: " + (string.IsNullOrEmpty(result.SuggestedAnswer) ? "(empty)" : result.SuggestedAnswer.Substring(0, Math.Min(100, result.SuggestedAnswer.Length)) + "..."));

                // When MissingInformation is null, the lifted comparison null > 0 is false, so the
                // section is skipped.
                if (result.MissingInformation?.Count > 0)
                {
                    System.Diagnostics.Debug.WriteLine("\n[TEST] Missing Information:");
                    foreach (string info in result.MissingInformation)
                    {
                        System.Diagnostics.Debug.WriteLine("  - " + info);
                    }
                }

                // Success here means only that no exception was thrown; no returned value is
                // checked.
                System.Diagnostics.Debug.WriteLine("\n[TEST] SUCCESS - No exceptions thrown!");
            }
            catch (Exception ex)
            {
                // The exception is swallowed after its type, message and stack trace are printed,
                // so the caller cannot tell a failed run from a passing one.
                System.Diagnostics.Debug.WriteLine("\n[TEST] FAILED with exception:");
                System.Diagnostics.Debug.WriteLine("  Type: " + ex.GetType().Name);
                System.Diagnostics.Debug.WriteLine("  Message: " + ex.Message);
                System.Diagnostics.Debug.WriteLine("  Stack: " + ex.StackTrace);
            }

            // Runs on both the success path and the failure path, so every run ends with this
            // banner.
            System.Diagnostics.Debug.WriteLine("\n========== ORCHESTRATION TEST END ==========\n");
        }
    }
}
