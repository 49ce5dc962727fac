using System;
using System.Collections.Generic;
using System.Linq;

namespace GALTEVIO.FrameworkCS.Utility.AI.Tickets
{
    /// <summary>
    /// Initial ranking of retrieval results by collection authority and similarity.
    /// Lightweight boost-based ranking to guide result selection and confidence calculation.
    /// </summary>
    public class RankingService
    {
        /// <summary>
        /// Rank all results from a search response
        /// </summary>
        public List<RankedResult> RankResultsForMode(SearchResponse response, string mode)
        {
            var ranked = new List<RankedResult>();

            // Collect all results from all collections
            foreach (var collSearch in response.ResultsByCollection.Values)
            {
                foreach (var result in collSearch.Results)
                {
                    var score = CalculateScore(result, mode);
                    var reason = ExplainScore(result, score, mode);
                    var authority = GetAuthorityLevel(result, mode);

                    ranked.Add(new RankedResult
                    {
                        OriginalResult = result,
                        RankScore = score,
                        ScoreReason = reason,
                        AuthorityLevel = authority
                    });
                }
            }

            // Sort by score descending
            ranked = ranked.OrderByDescending(r => r.RankScore).ToList();

            // Update rank positions
            for (int i = 0; i < ranked.Count; i++)
            {
                ranked[i].RankPosition = i + 1;
            }

            return ranked;
        }

        /// <summary>
        /// Calculate ranking score with collection-specific boosts
        /// </summary>
        private double CalculateScore(RetrievalResult result, string mode)
        {
            // Base score from vector similarity (0-100 scale)
            double baseScore = Math.Min(result.VectorScore * 100, 100);

            // Apply collection boosts
            double boost = 0;

            if (result.Collection == "wj_support_knowledge")
            {
                boost += 30; // Strong boost: help articles are authoritative
            }
            else if (result.Collection == "wj_ticket_intelligence")
            {
                bool? ticketSafeForReuse = PayloadAccessor.GetBool(result.Payload, "safe_for_answer_reuse");
                if (ticketSafeForReuse == true)
                {
                    boost += 20; // Safe resolved ticket: good source
                }
                else
                {
                    boost -= 50; // Unresolved ticket: penalized (keep as hint only)
                }
            }
            else if (result.Collection == "wj_developer_reference")
            {
                boost += 10; // Code reference: useful for developer investigation
            }

            // Mode-specific boosts
            if (mode == "Developer Investigation")
            {
                if (result.Collection == "wj_developer_reference")
                    boost += 20; // Extra boost for code in dev mode
                if (result.Collection == "wj_sql_reference")
                    boost += 15; // Extra boost for DB in dev mode
            }

            // Clamp to 0-100
            return Math.Max(0, Math.Min(baseScore + boost, 100));
        }

        /// <summary>
        /// Explain the score for debugging and user understanding
        /// </summary>
        private string ExplainScore(RetrievalResult result, double score, string mode)
        {
            var reasons = new List<string>();

            if (result.Collection == "wj_support_knowledge")
                reasons.Add("Help article (authoritative)");
            else if (result.Collection == "wj_ticket_intelligence")
            {
                bool? ticketSafeForReuse = PayloadAccessor.GetBool(result.Payload, "safe_for_answer_reuse");
                reasons.Add(ticketSafeForReuse == true ? "Safe resolved ticket" : "Unresolved ticket");
            }
            else if (result.Collection == "wj_sql_reference")
                reasons.Add("SQL reference");
            else if (result.Collection == "wj_developer_reference")
                reasons.Add("Code reference");

            if (score >= 80)
                reasons.Add("High vector relevance");
            else if (score >= 50)
                reasons.Add("Medium relevance");
            else
                reasons.Add("Low relevance");

            return string.Join(", ", reasons);
        }

        private string GetAuthorityLevel(RetrievalResult result, string mode)
        {
            if (result.Collection == "wj_support_knowledge")
                return "authoritative";

            if (result.Collection == "wj_ticket_intelligence")
            {
                bool? ticketSafeForReuse = PayloadAccessor.GetBool(result.Payload, "safe_for_answer_reuse");
                return ticketSafeForReuse == true ? "safe" : "unresolved";
            }

            return "hint";
        }
    }

    /// <summary>
    /// Retrieval result with ranking information
    /// </summary>
    public class RankedResult
    {
        public RetrievalResult OriginalResult { get; set; }
        public double RankScore { get; set; }
        public string ScoreReason { get; set; }
        public string AuthorityLevel { get; set; }
        public int RankPosition { get; set; }
    }
}
