using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Text.RegularExpressions;

namespace GALTEVIO.FrameworkCS.Utility.AI
{
	/// <summary>
	/// Represents what information the user is asking about, parsed from a natural
	/// language question. Used to drive Lucene filtering so that only relevant
	/// documents (specific project, specific doc types) are sent to the model.
	/// </summary>
	public class AIQueryIntent
	{
		/// <summary>Project numbers mentioned in the question (e.g., 25.001.001).</summary>
		public List<string> ProjectNumbers { get; set; }

		/// <summary>Document types to include (project, budget, schedule, timesheets, etc.).</summary>
		public List<string> DocTypes { get; set; }

		/// <summary>The original question text, preserved for traceability.</summary>
		public string OriginalQuestion { get; set; }

		/// <summary>True if the question is project-scoped (a project number was found).</summary>
		public bool HasProjectScope
		{
			// ProjectNumbers has a public setter and may be assigned null, so the null check is
			// needed here.
			get { return ProjectNumbers != null && ProjectNumbers.Count > 0; }
		}

		/// <summary>Set by Parse() when budget-related keywords are present.</summary>
		public bool NeedsBudgetDetail { get; set; }

		/// <summary>Set by Parse() when schedule/task-related keywords are present.</summary>
		public bool NeedsScheduleDetail { get; set; }

		/// <summary>Set by Parse() when time/hours-related keywords are present.</summary>
		public bool NeedsTimeDetail { get; set; }

		/// <summary>Set by Parse() when financial/profitability keywords are present.</summary>
		public bool NeedsFinancialDetail { get; set; }

		/// <summary>Set by Parse() when procurement/purchase-order keywords are present.</summary>
		public bool NeedsProcurementDetail { get; set; }

		/// <summary>Set by Parse() when burn-chart related keywords are present.</summary>
		public bool NeedsBurnDetail { get; set; }

		public AIQueryIntent()
		{
			// Both lists start empty, so Parse and callers can Add without null checks.
			ProjectNumbers = new List<string>();
			DocTypes = new List<string>();
		}

		/// <summary>
		/// Parses a natural language question into an intent object. Extracts project
		/// numbers and selects which document types are likely relevant.
		///
		/// This is intentionally simple and rule-based.
		/// </summary>
		public static AIQueryIntent Parse(string question)
		{
			AIQueryIntent intent = new AIQueryIntent();
			// A null question is stored as "" so OriginalQuestion is never null after Parse.
			intent.OriginalQuestion = question ?? "";

			// A blank or null question returns here with no project numbers and an empty DocTypes
			// list, so the Step 3 fallback does not apply to it.
			if (string.IsNullOrWhiteSpace(question))
				return intent;

			// --- Step 1: extract candidate project numbers -----------------
			// Pattern: continuous runs of [A-Za-z0-9] joined by at least one
			// structural separator (. or -). This catches:
			//   - 25.001.001     (three-part, separators between parts)
			//   - 25-JP-001      (mixed)
			//   - NA221-013      (system numbers: letters + hyphen + digits)
			// A candidate is kept only if it has at least one separator AND
			// at least one digit somewhere. This avoids matching common English
			// words in question text while catching the format actual numbers take.
			Regex candidatePattern = new Regex(@"\b([A-Za-z0-9]+(?:[.-][A-Za-z0-9]+)+)\b");
			MatchCollection candidateMatches = candidatePattern.Matches(question);
			foreach (Match match in candidateMatches)
			{
				// Group 1 spans the whole match. Because every separator must be followed by a
				// letter or digit, a sentence-ending period is never captured: "about 25.001.001."
				// yields "25.001.001".
				string candidate = match.Groups[1].Value;

				// Skip candidates with no digit -- pure-letter only matches
				// would mean "SS.SA," from "2 SS, SA, OP.SG" etc. -- noise.
				bool hasDigit = false;
				// The digit test rejects all-letter tokens such as "OP.SG" and keeps "NA221-013"
				// or "25-JP-001".
				string[] partsToCheck = candidate.Split(new char[] { '.', '-' });
				foreach (string tokPart in partsToCheck)
				{
					string copy = tokPart;
					for (int k = 0; k < copy.Length; k++)
					{
						char cc = copy[k];
						if (char.IsDigit(cc)) { hasDigit = true; break; }
					}
					if (hasDigit) break;
				}
				if (!hasDigit) continue;

				// Skip duplicates (case-insensitive).
				bool alreadyAdded = false;
				foreach (string existing in intent.ProjectNumbers)
				{
					// Stored entries are already uppercased, so the case-insensitive compare makes
					// "na221-013" a duplicate of an earlier "NA221-013". The first spelling seen
					// is kept.
					if (string.Compare(existing, candidate, StringComparison.OrdinalIgnoreCase) == 0)
					{
						alreadyAdded = true;
						break;
					}
				}
				if (alreadyAdded) continue;

				// Uppercase the candidate before adding. Project numbers stored
				// in the database are always uppercase ("25.001.001",
				// "NA221-013"); user input arrives in mixed case ("25.001.001-p",
				// "na221-013", etc.). Normalizing here means a single
				// Lucene Term query against "All" with the upper-cased value
				// finds every document that mentions the project, no matter how
				// the user typed it.
				string normalized = NormalizeProjectNumber(candidate);
				intent.ProjectNumbers.Add(normalized);
				// Debug.WriteLine is compiled only when DEBUG is defined, so release builds
				// produce no trace.
				Debug.WriteLine("[AIQueryIntent] Detected project-number candidate: "
					+ " raw=\"" + candidate + "\""
					+ "  normalized=\"" + normalized + "\"");
			}

			if (!intent.HasProjectScope)
				Debug.WriteLine("[AIQueryIntent] No project-number candidates found in: "
					+ Truncate(question, 120));

			// --- Step 2: classify what doc types the question needs --------
			string q = question.ToLowerInvariant();

			// Each document type is selected only by its own keywords; a
			// project number alone never pulls in budget documents.
			if (ContainsAny(q, "budget", "estimate", "fee", "billing")) AddIfMissing(intent.DocTypes, "project_budget");
			// Matching is by substring, not whole word. For example, "timeline" also contains
			// "time", so a schedule question selects timesheets as well.
			if (ContainsAny(q, "schedule", "timeline", "task", "milestone", "deadline")) AddIfMissing(intent.DocTypes, "schedule");
			if (ContainsAny(q, "time", "hours", "timesheet", "worked", "logged")) AddIfMissing(intent.DocTypes, "timesheets");
			if (ContainsAny(q, "financial", "financials", "profitability", "profit", "margin")) AddIfMissing(intent.DocTypes, "project_profitability");
			if (ContainsAny(q, "daily", "activity", "log", "recent", "update", "change")) AddIfMissing(intent.DocTypes, "daily_feed");
			if (ContainsAny(q, "project", "status", "complete", "close", "team", "client", "member")) AddIfMissing(intent.DocTypes, "project");
			if (ContainsAny(q, "cost", "expense", "misc", "miscellaneous")) AddIfMissing(intent.DocTypes, "misc_cost");
			if (ContainsAny(q, "spec", "specification", "brief")) AddIfMissing(intent.DocTypes, "spec_sheet");
			if (ContainsAny(q, "purchase order", "po", "vendor", "procurement", "purchase", "ordered", "supplier")) AddIfMissing(intent.DocTypes, "purchase_orders");
			if (ContainsAny(q, "insertion order", "io", "print media", "media buy", "insertion"))
				AddIfMissing(intent.DocTypes, "insertion_orders");
			if (ContainsAny(q, "broadcast order", "bo", "broadcast buy", "radio", "tv", "broadcast"))
				AddIfMissing(intent.DocTypes, "broadcast_orders");
			if (ContainsAny(q, "burn", "burn rate", "burn chart", "projected hours", "projected completion", "forecast"))
				AddIfMissing(intent.DocTypes, "project_burn");

			// --- Step 3: fallback if nothing matched -----------------------
			if (intent.DocTypes.Count == 0)
			{
				// Question had no obvious document-type keywords. Default to the
				// most common project question shape: project, budget, schedule,
				// daily feed.
				intent.DocTypes.Add("project");
				intent.DocTypes.Add("project_budget");
				intent.DocTypes.Add("schedule");
				intent.DocTypes.Add("daily_feed");
			}

			// Set boolean detail flags before returning so callers can decide
			// which detail blocks to pull from the database.
			//
			// Default to "no line items" on every query unless the question
			// clearly asks for budget/schedule detail, so simple status
			// questions never pay the entity-call cost.
			intent.NeedsBudgetDetail = ContainsAny(q, "budget", "estimate", "cost", "fee", "billing", "invoice");
			intent.NeedsScheduleDetail = ContainsAny(q, "schedule", "timeline", "task", "tasks", "milestone", "deadline");
			intent.NeedsTimeDetail = ContainsAny(q, "time", "hours", "timesheet", "timecard", "worked", "logged");
			intent.NeedsFinancialDetail = ContainsAny(q, "financial", "financials", "profitability", "profit", "margin", "revenue");
			intent.NeedsProcurementDetail = ContainsAny(q, "purchase order", "po", "vendor", "procurement",
				"insertion order", "io", "broadcast order", "bo", "media buy", "line item", "line items", "supplier");
			intent.NeedsBurnDetail = ContainsAny(q, "burn", "burn rate", "burn chart", "projected",
				"forecast", "hours budget", "completion");

			// Risk / blocker / issue questions also pull schedule and budget
			// detail; "full picture" questions pull every kind of detail so the
			// answer covers the project's actual shape, not just metadata.
			if (ContainsAny(q, "risk", "risks", "blocker", "blockers", "issue", "issues"))
			{
				// These overrides only ever set flags to true and never clear one set above. That
				// makes the order of these two blocks irrelevant.
				intent.NeedsScheduleDetail = true;
				intent.NeedsBudgetDetail = true;
			}
			if (ContainsAny(q, "full status", "full picture", "complete picture",
				"everything about", "all about", "entire project"))
			{
				intent.NeedsBudgetDetail = true;
				intent.NeedsScheduleDetail = true;
				intent.NeedsTimeDetail = true;
				intent.NeedsFinancialDetail = true;
				intent.NeedsProcurementDetail = true;
				intent.NeedsBurnDetail = true;
			}

			return intent;
		}

		/// <summary>
		/// Normalizes a user-supplied project number into the canonical form used by
		/// the database: trimmed and uppercased. Project numbers in storage are
		/// always uppercase, so this lets a Lucene TermQuery against the "All" field
		/// match every document that mentions the relevant project regardless of
		/// how the user typed it.
		///
		/// Examples:
		///   "25.001.001-p"   -> "25.001.001-P"
		///   "na221-013"      -> "NA221-013"
		///   "NA221-013"      -> "NA221-013"   (already canonical)
		/// </summary>
		public static string NormalizeProjectNumber(string value)
		{
			// Null is returned unchanged. A whitespace-only value trims to "".
			if (string.IsNullOrEmpty(value)) return value;
			return value.Trim().ToUpperInvariant();
		}

		private static bool ContainsAny(string text, params string[] tokens)
		{
			foreach (string token in tokens)
			{
				// The OrdinalIgnoreCase comparison makes this independent of the caller
				// lowercasing, but tokens are still matched anywhere inside words.
				if (text.IndexOf(token, StringComparison.OrdinalIgnoreCase) >= 0) return true;
			}
			return false;
		}

		private static void AddIfMissing(List<string> list, string value)
		{
			// Contains uses ordinal, case-sensitive equality, which fits because every doc-type
			// value here is a fixed lowercase literal.
			if (!list.Contains(value)) list.Add(value);
		}

		private static string Truncate(string s, int max)
		{
			if (string.IsNullOrEmpty(s)) return "";
			// A 200-character question is logged as its first 120 characters. Shorter strings are
			// returned as is.
			return s.Length <= max ? s : s.Substring(0, max);
		}
	}
}
