/*
 * Runs AIRetrievalOrchestrator, GeminiClient, RetrievalService and Orchestrator against
 * FakeAIServices, which answers by request path. /embed returns a two-number vector, the
 * collection search and scroll paths return hits or empty lists, and the Gemini generateContent
 * path returns a canned answer. Any other path gets 404. Each test checks the returned result and,
 * through PromptSent, the prompt sent to Gemini.
 */
using System.Linq;
using System.Threading.Tasks;
using GALTEVIO.FrameworkCS.Utility.AI;
using GALTEVIO.FrameworkCS.Utility.AI.Tickets;
using Newtonsoft.Json.Linq;
using Xunit;

namespace GALTEVIOFrameworkCSUtilityAI.Tests
{
    /// <summary>The jobs that call Qdrant, the embedder and Gemini, all on one local listener (run one at a time).</summary>
    public class RemoteServiceTests
    {
        /// <summary>
        /// Builds a scroll-style reply. A null payload gives an empty points list. The payload
        /// {"a":1} gives {"result":{"points":[{"id":1,"payload":{"a":1}}]}}.
        /// </summary>
        private static string Points(string payload = null)
        {
            return "{\"result\":{\"points\":[" + (payload == null ? "" : "{\"id\":1,\"payload\":" + payload + "}") + "]}}";
        }

        /// <summary>
        /// The text goes into the JSON string as-is, so it must not contain quotes or backslashes.
        /// The token counts are fixed at 11 in and 7 out, which is what the GeminiClient test
        /// expects back.
        /// </summary>
        private static string Gemini(string text)
        {
            return "{\"candidates\":[{\"content\":{\"parts\":[{\"text\":\"" + text + "\"}]}}],"
                 + "\"usageMetadata\":{\"promptTokenCount\":11,\"candidatesTokenCount\":7}}";
        }

        private static string PromptSent(FakeAIServices fake)
        {
            // Takes the last generateContent request and reads contents[0].parts[0].text from its
            // body. Last throws if Gemini was never called.
            string body = fake.Requests.Last(r => r.Key.Contains(":generateContent?key=")).Value;
            return (string)JObject.Parse(body)["contents"][0]["parts"][0]["text"];
        }

        [Fact]
        public void ProjectQuestionIsAnsweredFromItsRetrievedSections()
        {
            using (var fake = new FakeAIServices())
            {
                fake.Answer = (path, body) =>
                {
                    if (path == "/embed") return "[0.1, 0.2]";
                    if (path == "/collections/localhost_372_pm/points/search") return "{\"result\":[]}";
                    // Scroll requests are told apart by the "value" filter in their body. Only
                    // project and project_budget get a point, and any other section gets an empty
                    // list.
                    if (path == "/collections/localhost_372_pm/points/scroll")
                    {
                        if (body.Contains("\"value\":\"project\""))
                            return Points("{\"project_number\":\"25.001.001\",\"project_name\":\"Harbor Launch\",\"markdown\":\"Status: active\"}");
                        if (body.Contains("\"value\":\"project_budget\""))
                            return Points("{\"title\":\"Budget\",\"markdown\":\"Fee: 12,000\"}");
                        return Points();
                    }
                    // Only key k1 is answered. Any other key falls through to null, which gives
                    // 404.
                    if (path == "/v1beta/models/gemini-3.8-flash:generateContent?key=k1") return Gemini("The fee is 12,000.");
                    return null;
                };

                var orchestrator = new AIRetrievalOrchestrator("tenant1", 1, 2, "k1");
                Assert.Equal("The fee is 12,000.", orchestrator.GetSynthesizedAnswer("What is the fee on 25.001.001?"));

                string prompt = PromptSent(fake);
                // Sections that returned points appear under their headings. The schedule heading
                // must be absent when there are no points, whereas missing billing data must still
                // produce a "No billing records were retrieved" line. The question has to end the
                // prompt.
                Assert.Contains("## Project Overview", prompt);
                Assert.Contains("### Harbor Launch", prompt);
                Assert.Contains("## Budget Summary", prompt);
                Assert.Contains("Fee: 12,000", prompt);
                Assert.DoesNotContain("## Schedule Summary", prompt);
                Assert.Contains("No billing records were retrieved", prompt);
                Assert.EndsWith("What is the fee on 25.001.001?", prompt.TrimEnd());
            }
        }

        [Fact]
        public void GeminiClientSendsThePromptAndReadsTextAndTokens()
        {
            using (var fake = new FakeAIServices())
            {
                // Only the k2 generateContent path is answered, so the client must build that
                // exact path from its key.
                fake.Answer = (path, body) => path == "/v1beta/models/gemini-3.8-flash:generateContent?key=k2" ? Gemini("Short summary.") : null;

                var (text, inputTokens, outputTokens) = new GeminiClient("k2").Summarize("Summarize ticket 42");

                // The reply's text and its 11 and 7 token counts come back as one tuple.
                Assert.Equal(("Short summary.", 11, 7), (text, inputTokens, outputTokens));
                Assert.Equal("Summarize ticket 42", PromptSent(fake));
            }
        }

        [Fact]
        public async Task RefusedSearchIsReportedAsFailedCollection()
        {
            using (var fake = new FakeAIServices())
            {
                fake.Answer = (path, body) =>
                {
                    if (path == "/embed") return "[0.1, 0.2]";
                    // Only the support-knowledge search is answered. The wj_ticket_intelligence
                    // search gets 404.
                    if (path == "/collections/wj_support_knowledge/points/search") return "{\"result\":[]}";
                    return null;
                };

                SearchResponse found = await new RetrievalService(FakeAIServices.Url, FakeAIServices.Url + "/embed")
                    .SearchAllCollectionsAsync(new SearchRequest { Query = "Reset?", Mode = "Support Answer Suggest" });

                // The 404 collection must not throw. It must be left out of ResultsByCollection
                // and appear in FailedCollections, with a message containing "HTTP 404".
                Assert.Equal(new[] { "wj_support_knowledge" }, found.ResultsByCollection.Keys);
                Assert.Contains("HTTP 404", found.FailedCollections["wj_ticket_intelligence"]);
            }
        }

        [Fact]
        public async Task TicketIsAnsweredFromRankedHelpArticle()
        {
            using (var fake = new FakeAIServices())
            {
                fake.Answer = (path, body) =>
                {
                    if (path == "/embed") return "[0.1, 0.2]";
                    if (path == "/collections/wj_support_knowledge/points/search")
                        return "{\"result\":[{\"id\":5,\"score\":0.9,\"payload\":{\"doc_id\":\"a1\",\"article_id\":\"77\",\"title\":\"Reset a password\",\"markdown\":\"Open Settings and choose Reset.\"}}]}";
                    // Every other collection's search returns an empty list, so article 77 is the
                    // only hit.
                    if (path.EndsWith("/points/search")) return "{\"result\":[]}";
                    // StartsWith here, rather than equality, still accepts the path if more query
                    // text follows the key.
                    if (path.StartsWith("/v1beta/models/gemini-3.8-flash:generateContent?key=k3")) return Gemini("Use Settings, then Reset.");
                    return null;
                };

                var orchestrator = new Orchestrator(FakeAIServices.Url, FakeAIServices.Url + "/embed", "k3");
                SuggestionResult result = await orchestrator.AnalyzeTicketAsync("How do I reset my password?", "Support Answer Suggest");

                Assert.Equal("Use Settings, then Reset.", result.SuggestedAnswer);
                Assert.Equal("Reset a password", result.RelevantHelpArticles.Single().Title);
                // A single hit scoring 0.9 is expected to be labelled "high".
                Assert.Equal("high", result.ConfidenceLabel);
                // The article's markdown must reach the Gemini prompt.
                Assert.Contains("Open Settings and choose Reset.", PromptSent(fake));
            }
        }
    }
}
