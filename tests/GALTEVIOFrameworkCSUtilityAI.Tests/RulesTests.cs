/*
 * Exercises the AI retrieval layer's rules through its public entry points: query intent parsing,
 * mode-based ranking, prompt assembly with audience filtering, JSON-to-Markdown conversion and
 * code excerpt extraction. Two helpers build the inputs. Hit makes one retrieval result, with a
 * source path and an optional reuse flag in its payload. Found groups those hits into a search
 * response by collection. Each test builds fresh objects, so no state passes between tests.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using GALTEVIO.FrameworkCS.Utility.AI;
using GALTEVIO.FrameworkCS.Utility.AI.Tickets;
using Xunit;

namespace GALTEVIOFrameworkCSUtilityAI.Tests
{
    public class RulesTests
    {
        [Fact]
        public void IntentFindsProjectNumbersAndDocTypes()
        {
            // The lower-case project number comes back upper-cased. The word "Burn" selects the
            // burn doc type and burn detail, but not budget detail.
            AIQueryIntent intent = AIQueryIntent.Parse("Burn forecast for na221-013.");
            Assert.Equal(new[] { "NA221-013" }, intent.ProjectNumbers);
            Assert.Equal(new[] { "project_burn" }, intent.DocTypes);
            Assert.True(intent.NeedsBurnDetail);
            Assert.False(intent.NeedsBudgetDetail);

            // No keyword: the usual project question shape.
            Assert.Equal(new[] { "project", "project_budget", "schedule", "daily_feed" }, AIQueryIntent.Parse("How are we doing?").DocTypes);
        }

        /// <summary>
        /// The payload always holds source_path "src/&lt;title&gt;.cs". safe_for_answer_reuse is
        /// written only when safe has a value, so null leaves the key absent and tests can tell
        /// absent apart from false.
        /// </summary>
        private static RetrievalResult Hit(string collection, double score, string title, bool? safe = null)
        {
            var payload = new Dictionary<string, object> { { "source_path", "src/" + title + ".cs" } };
            if (safe.HasValue) payload["safe_for_answer_reuse"] = safe.Value;
            return new RetrievalResult { DocId = title, Collection = collection, Title = title, Content = title + " text", VectorScore = score, Payload = payload };
        }

        private static SearchResponse Found(params RetrievalResult[] hits)
        {
            var response = new SearchResponse();
            foreach (var hit in hits)
            {
                // The collection entry is created on its first hit, so later hits of the same
                // collection append to one result list in argument order.
                if (!response.ResultsByCollection.ContainsKey(hit.Collection))
                    response.ResultsByCollection[hit.Collection] = new CollectionSearchResult { CollectionName = hit.Collection };
                response.ResultsByCollection[hit.Collection].Results.Add(hit);
            }
            return response;
        }

        [Fact]
        public void RankingWeighsAuthorityAndModeOverRawSimilarity()
        {
            List<RankedResult> ranked = new RankingService().RankResultsForMode(Found(
                Hit("wj_ticket_intelligence", 0.95, "open-ticket", safe: false),
                Hit("wj_sql_reference", 0.6, "sptX"),
                Hit("wj_developer_reference", 0.5, "Billing"),
                Hit("wj_support_knowledge", 0.55, "article")), "Developer Investigation");

            // Vector scores run 0.95, 0.6, 0.55, 0.5, yet the asserted order is article, Billing,
            // sptX, open-ticket. The highest-similarity hit, a ticket flagged not safe, ends last
            // with rank 45 and level "unresolved".
            Assert.Equal(new[] { "article", "Billing", "sptX", "open-ticket" }, ranked.Select(r => r.OriginalResult.Title));
            Assert.Equal(new[] { 85.0, 80, 75, 45 }, ranked.Select(r => r.RankScore));
            Assert.Equal(new[] { "authoritative", "hint", "hint", "unresolved" }, ranked.Select(r => r.AuthorityLevel));
        }

        [Fact]
        public void PromptShowsCodeOnlyToDevelopersAndOnlySafeTickets()
        {
            SearchResponse found = Found(
                Hit("wj_ticket_intelligence", 0.9, "unsafe-ticket", safe: false),
                Hit("wj_ticket_intelligence", 0.8, "safe-ticket", safe: true),
                Hit("wj_developer_reference", 0.7, "Invoice"));
            var builder = new PromptBuilder();

            // For a non-developer, the prompt must show the safe ticket by its bolded title and
            // leave out both the unsafe ticket and the developer reference.
            string forSupport = builder.BuildPrompt("Why?", found, "Hybrid", isDeveloperUser: false);
            Assert.Contains("**safe-ticket**", forSupport);
            Assert.DoesNotContain("unsafe-ticket", forSupport);
            Assert.DoesNotContain("Invoice", forSupport);

            string forDeveloper = builder.BuildPrompt("Why?", found, "Hybrid", isDeveloperUser: true);
            // The developer prompt cites the developer hit by its payload source path, which Hit
            // built as "src/Invoice.cs".
            Assert.Contains("File: src/Invoice.cs", forDeveloper);
        }

        [Fact]
        public void JsonToMarkdownRendersByKeyAndRefusesUnknownKeys()
        {
            string markdown = JsonToMarkdown.Convert(
                "[{\"h2\":\"Budget\"},{\"ul\":[\"a\",{\"p\":[\"b\",\"c\"]}]},{\"table\":{\"headers\":[\"A\",\"B\"],\"rows\":[{\"B\":\"2\",\"A\":\"1\"}]}}]");

            // The ul's second item is an object with key p holding two strings, so it renders as
            // "- b", an indented blank line and an indented "c". The table row lists B before A
            // yet prints "1 | 2", so cells follow the header order. Line endings are normalized
            // before comparing.
            Assert.Equal("## Budget\n\n- a\n- b\n  \n  c\n\n| A | B |\n| --- | --- |\n| 1 | 2 |\n", markdown.Replace("\r\n", "\n"));
            Assert.Throws<InvalidOperationException>(() => JsonToMarkdown.Convert("{\"marquee\":\"x\"}"));

            // A list item {"content": ...} prints its value; any other one-key item runs its converter.
            Assert.Equal("- d\n- ### e", JsonToMarkdown.Convert("{\"ul\":[{\"content\":\"d\"},{\"h3\":\"e\"}]}").Replace("\r\n", "\n").TrimEnd());
        }

        [Fact]
        public void CodeExcerptDropsTableRowsButKeepsCodeWithPipes()
        {
            // The first line is shaped like a table row and is dropped, while "SELECT a || b"
            // keeps its doubled pipe. The kept lines are fenced with the given language tag.
            Assert.Equal("```sql\nSELECT a || b\nFROM t\n```",
                CodeReferenceFormatter.ExtractCodeExcerpt("| Column | Type |\nSELECT a || b\nFROM t", "sql"));
        }
    }
}
