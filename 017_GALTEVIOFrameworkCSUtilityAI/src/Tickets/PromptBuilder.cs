/*
 * Assembles the plain-text prompt for the language model from raw search results. Its sections are
 * an instruction header, user-facing evidence, optional developer evidence, an optional
 * conversation summary, mode-specific questions and finally the user's question. Each section is a
 * Markdown-style heading appended in that fixed order, and a section is left out when its builder
 * returns an empty string. Evidence comes from each collection's results in their stored search
 * order, not from the ranked list, with small per-collection caps. ExtractEvidence trims every
 * item's text to a fixed number of useful lines.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace GALTEVIO.FrameworkCS.Utility.AI.Tickets
{
    /// <summary>
    /// Builds synthesis prompts from retrieved context.
    /// Structures the prompt for Gemini to generate grounded answers.
    /// </summary>
    public class PromptBuilder
    {
        /// <summary>
        /// Build a synthesis prompt from search results and mode.
        /// </summary>
        public string BuildPrompt(string userQuery,
                                 SearchResponse searchResults,
                                 string mode,
                                 bool isDeveloperUser = false,
                                 string contextSummary = null)
        {
            var prompt = new StringBuilder();

            // Header
            prompt.AppendLine("You are a support synthesis analyst. Your role is to:");
            prompt.AppendLine("1. Analyze the provided evidence (help articles, tickets, code references)");
            prompt.AppendLine("2. Synthesize a clear, concise answer to the user's question");
            prompt.AppendLine("3. Cite all sources used in your answer");
            prompt.AppendLine("4. Flag any contradictory evidence or gaps in information");
            prompt.AppendLine();

            // Context section - USER-FACING
            var userContext = BuildUserFacingContext(searchResults, mode);
            // BuildUserFacingContext ignores mode, so help articles and safe tickets are included
            // in every mode.
            if (!string.IsNullOrEmpty(userContext))
            {
                prompt.AppendLine("## User-Facing Evidence");
                prompt.AppendLine(userContext);
                prompt.AppendLine();
            }

            // Context section - DEVELOPER (only if developer user AND mode allows)
            var developerContext = BuildDeveloperContext(searchResults, mode, isDeveloperUser);
            // This section appears only when BuildDeveloperContext produced text. That method
            // returns empty for any mode other than "Developer Investigation" or "Hybrid".
            if (!string.IsNullOrEmpty(developerContext))
            {
                prompt.AppendLine("## Developer Context (Internal Only)");
                prompt.AppendLine(developerContext);
                prompt.AppendLine();
            }

            // Add conversation summary if provided
            if (!string.IsNullOrWhiteSpace(contextSummary))
            {
                // Blank or whitespace summaries are skipped entirely. Anything else is inserted
                // verbatim.
                prompt.AppendLine("## Conversation Summary (full ticket history)");
                prompt.AppendLine(contextSummary);
                prompt.AppendLine();
            }

            // Synthesis question instructions
            prompt.AppendLine("## Answer These Questions");
            // The questions depend only on mode, and any unrecognised mode gets the general set.
            var synthesisQuestions = GetSynthesisQuestions(mode);
            foreach (var q in synthesisQuestions)
            {
                prompt.AppendLine($"- {q}");
            }
            prompt.AppendLine();

            // Query
            prompt.AppendLine("## User Question");
            // The user's question goes last, after all evidence and instructions.
            prompt.AppendLine(userQuery);

            return prompt.ToString();
        }

        private string BuildUserFacingContext(SearchResponse searchResults, string mode)
        {
            var context = new StringBuilder();

            // Help articles (authoritative)
            if (searchResults.ResultsByCollection.TryGetValue("wj_support_knowledge", out var helpCollection))
            {
                context.AppendLine("### Help Articles");
                // Takes the first three help results in the order the search returned them. The
                // heading is written whenever the collection key exists, even when it has zero
                // results.
                foreach (var result in helpCollection.Results.Take(3))  // Top 3
                {
                    context.AppendLine($"**{result.Title}**");
                    context.AppendLine(ExtractEvidence(result.Content, maxLines: 15));
                    context.AppendLine();
                }
            }

            // Safe resolved tickets
            if (searchResults.ResultsByCollection.TryGetValue("wj_ticket_intelligence", out var ticketCollection))
            {
                // A ticket qualifies only when its payload flag safe_for_answer_reuse is true, so
                // missing or false flags exclude it, and at most two are used.
                var safeTickets = ticketCollection.Results
                    .Where(r => PayloadAccessor.GetBool(r.Payload, "safe_for_answer_reuse") == true)
                    .Take(2)
                    .ToList();

                // Unlike help articles, this heading is skipped when no ticket qualifies.
                if (safeTickets.Any())
                {
                    context.AppendLine("### Similar Resolved Tickets");
                    foreach (var result in safeTickets)
                    {
                        context.AppendLine($"**{result.Title}**");
                        context.AppendLine(ExtractEvidence(result.Content, maxLines: 15));
                        context.AppendLine();
                    }
                }
            }

            return context.ToString();
        }

        private string BuildDeveloperContext(SearchResponse searchResults, string mode, bool isDeveloperUser = false)
        {
            // SECURITY: Return empty if the mode does not allow developer context
            if (mode != "Developer Investigation" && mode != "Hybrid")
                return "";

            // Code references also need a developer user, but the database section below is added
            // for every user once the mode check has passed.
            var context = new StringBuilder();

            // Code references (developer users only)
            if (isDeveloperUser && searchResults.ResultsByCollection.TryGetValue("wj_developer_reference", out var codeCollection))
            {
                context.AppendLine("### Related Code");
                foreach (var result in codeCollection.Results.Take(3))  // Top 3
                {
                    // The keys source_path, relative_path and file_name are passed to
                    // PayloadAccessor.GetString. When nothing is found, the path prints as
                    // "unknown".
                    var filePath = result.Payload != null ? PayloadAccessor.GetString(result.Payload, "source_path", "relative_path", "file_name") : null;
                    var className = result.Payload != null ? PayloadAccessor.GetString(result.Payload, "class_name") : null;
                    var methodName = result.Payload != null ? PayloadAccessor.GetString(result.Payload, "method_name") : null;
                    // The location suffix is built from names. A class and method give " -
                    // Orders.Save", a class alone gives " - Orders", and a method without a class
                    // adds nothing.
                    var locationInfo = "";
                    if (!string.IsNullOrEmpty(className) && !string.IsNullOrEmpty(methodName))
                        locationInfo = $" - {className}.{methodName}";
                    else if (!string.IsNullOrEmpty(className))
                        locationInfo = $" - {className}";

                    context.AppendLine($"**{result.Title}**{locationInfo} ({result.DocType})");
                    context.AppendLine($"File: {filePath ?? "unknown"}");
                    context.AppendLine(ExtractEvidence(result.Content, maxLines: 10));
                    context.AppendLine();
                }
            }

            // Database references
            if (searchResults.ResultsByCollection.TryGetValue("wj_sql_reference", out var dbCollection))
            {
                // Database objects get 8 evidence lines, fewer than code (10) or articles and
                // tickets (15).
                context.AppendLine("### Related Database Objects");
                foreach (var result in dbCollection.Results.Take(3))
                {
                    context.AppendLine($"**{result.Title}** ({result.DocType})");
                    context.AppendLine(ExtractEvidence(result.Content, maxLines: 8));
                    context.AppendLine();
                }
            }

            return context.ToString();
        }

        private List<string> GetSynthesisQuestions(string mode)
        {
            // Modes without their own case, including "Hybrid", fall to the general questions.
            return mode switch
            {
                "Support Answer Suggest" => new List<string>
                {
                    "What is the core issue the user is facing?",
                    "What is the recommended solution from the evidence?",
                    "Are there any prerequisites or caveats?",
                    "Is escalation needed if evidence is incomplete?"
                },

                "Ticket Similarity" => new List<string>
                {
                    "What are the most similar tickets in the system?",
                    "Is this likely a duplicate?",
                    "What do previous tickets reveal about the problem?"
                },

                "Developer Investigation" => new List<string>
                {
                    "What code and database objects are involved?",
                    "What are the key dependencies and relationships?",
                    "What does the codebase reveal about the implementation?"
                },

                _ => new List<string>
                {
                    "What evidence is most relevant?",
                    "Are there any conflicts in the evidence?",
                    "What is the recommended next step?"
                }
            };
        }

        /// <summary>
        /// Extract useful evidence from content, filtering tabular data and keeping meaningful lines
        /// </summary>
        private string ExtractEvidence(string text, int maxLines = 15)
        {
            // Null or blank content returns an empty string, which still leaves a blank line under
            // the item's title.
            if (string.IsNullOrWhiteSpace(text)) return "";
            
            // Split by newlines
            var lines = text.Split(new[] { "\r\n", "\r", "\n" }, StringSplitOptions.None)
                .Where(l => 
                    !l.Contains("|")                              // Skip tabular rows
                    && !l.Trim().StartsWith("---")                // Skip separators
                    && !string.IsNullOrWhiteSpace(l)              // Skip empty
                )
                .Take(maxLines)
                .ToList();
            
            // Truncate very long lines at 220 characters
            lines = lines.Select(l => l.Length > 220 ? l.Substring(0, 220) + "..." : l).ToList();
            
            // Lines containing "|" anywhere are dropped, so code such as "a || b" disappears too.
            // Lines starting with "---" and blank lines are dropped as well. maxLines counts only
            // the kept lines, and any line over 220 characters becomes 220 characters plus "...".
            // The result is rejoined with "\n" whatever the original line endings were.
            return string.Join("\n", lines);
        }
    }
}
