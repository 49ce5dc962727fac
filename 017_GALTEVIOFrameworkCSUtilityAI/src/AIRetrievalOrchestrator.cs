/*
 * Answers a question about projects by retrieving documents from a Qdrant collection, grouping
 * them into labelled AIContextPackage sections, and asking a Gemini model to write the answer.
 * BuildContextForQuestion parses the question into an AIQueryIntent, tries each detected project
 * number in up to three progressively looser metadata scrolls, and embeds the question. A resolved
 * project gets a fixed sequence of tenant, doc-type and project-filtered scrolls plus intent-gated
 * similarity searches; otherwise one similarity search runs per intent doc type. One HttpClient
 * and one per-doc-type count dictionary are shared across a build and feed the closing diagnostic
 * log. GetSynthesizedAnswer sends the package's prompt to Gemini; BuildPromptForQuestion stops
 * before that.
 */
using System;
using System.Collections.Generic;
using System.Configuration;
using System.Diagnostics;
using System.Linq;
using System.Net.Http;
using System.Text;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace GALTEVIO.FrameworkCS.Utility.AI
{
    /// <summary>
    /// Central retrieval and answer-synthesis orchestrator for the Evrebex AI assistant.
    ///
    /// Pipeline per request
    /// ────────────────────
    ///  1. Parse intent     → AIQueryIntent.Parse(question)
    ///  2. Resolve project  → metadata scroll keyed on "project_number" (project_name is NEVER used as a filter key)
    ///  3. Scroll anchors   → deterministic metadata fetch for project overview, budget summary, schedule summary
    ///  4. Embed query      → vector for semantic refinement on applicable doc types
    ///  5. Retrieve sections → one Qdrant call per doc type, both scroll (Step 3) and vector (Step 4)
    ///  6. Package          → AIContextPackage holds labelled, ordered sections keyed by doc_type
    ///  7. Synthesize       → Gemini receives the full structured prompt, not raw chunk snippets
    /// </summary>
    public class AIRetrievalOrchestrator
    {
        // ── Config ────────────────────────────────────────────────────────────

        private static readonly string EMBEDDING_URL = ConfigurationManager.AppSettings["AIEmbeddingUrl"] ?? "https://embed.ai-services.example/embed";
        /// <summary>
        /// Both service hosts are read from appSettings once, when the type is first used, and fall
        /// back to built-in defaults when the key is missing; a later config change is not picked
        /// up by this class while the type stays loaded.
        /// </summary>
        private static readonly string QDRANT_HOST = ConfigurationManager.AppSettings["AIQdrantUrl"] ?? "https://qdrant.ai-services.example";
        /// <summary>
        /// Every scroll and search in this class targets this one collection, escaped into the URL
        /// path before use.
        /// </summary>
        private const string COLLECTION_NAME = "localhost_372_pm";
        /// <summary>
        /// TOP_K sizes only the per-doc-type similarity searches of the general, non-project path;
        /// project sections pass their own limits.
        /// </summary>
        private const int    TOP_K           = 5;   // hard cap per vector query

        // Gemini synthesis
        private const string GEMINI_SYNTHESIS_MODEL = "gemini-3.8-flash";
        /// <summary>
        /// The model name and the ":generateContent" method are appended directly to this base in
        /// CallGeminiForSynthesis, so the base must end with a slash, as the default does.
        /// </summary>
        private static readonly string GEMINI_BASE_URL =
            ConfigurationManager.AppSettings["AIGeminiBaseUrl"] ?? "https://generativelanguage.googleapis.com/v1beta/models/";

        // ── Instance state ────────────────────────────────────────────────────

        private readonly string _tenantId;
        private readonly long   _userKey;
        private readonly long   _companyKey;
        /// <summary>
        /// May be null; only GetSynthesizedAnswer checks it, so retrieval and prompt building still
        /// work without a key.
        /// </summary>
        private readonly string _geminiApiKey;

        // ── Doc-type label map ────────────────────────────────────────────────

        private static readonly Dictionary<string, string> DocTypeLabels =
            new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase)
            {
                { "project",               "Project Overview" },
                { "project_snapshot",      "Project Snapshot" },
                { "project_budget",        "Budget & Estimates" },
                { "schedule",              "Schedule & Timeline" },
                { "timesheets",            "Time & Hours" },
                { "project_profitability", "Project Profitability" },
                { "project_burn",          "Project Burn / Forecast" },
                { "spec_sheet",            "Spec Sheets" },
                { "daily_feed",            "Recent Activity (Daily Feed)" },
                { "activity",              "Recent Activity (Log)" },
                { "misc_cost",             "Misc Costs" },
                { "purchase_orders",       "Purchase Orders" },
                { "insertion_orders",      "Insertion Orders (Media)" },
                { "broadcast_orders",      "Broadcast Orders (Media)" }
            };

        // ── Constructor ───────────────────────────────────────────────────────

        public AIRetrievalOrchestrator(string tenantId, long userKey, long companyKey,
                                       string geminiApiKey = null)
        {
            // Null, empty and whitespace tenant ids are all rejected with ArgumentNullException,
            // because every first-pass Qdrant filter below matches on tenant_id.
            if (string.IsNullOrWhiteSpace(tenantId))
                throw new ArgumentNullException(nameof(tenantId));
            _tenantId      = tenantId;
            _userKey       = userKey;
            _companyKey    = companyKey;
            _geminiApiKey  = geminiApiKey;
        }

        // ═════════════════════════════════════════════════════════════════════
        // Public API
        // ═════════════════════════════════════════════════════════════════════

        /// <summary>
        /// Full pipeline: retrieval → intent-aware context package → labelled prompt →
        /// Gemini synthesized answer.
        /// Returns a plain-paragraph answer; no SQL, no hallucinated numbers.
        /// </summary>
        public string GetSynthesizedAnswer(string question)
        {
            // Checked before any retrieval, so a missing key costs no Qdrant or embedding calls;
            // the message is returned as the answer text rather than thrown.
            if (string.IsNullOrWhiteSpace(_geminiApiKey))
                return "[AIRetrievalOrchestrator] Gemini API key not configured. " +
                       "Pass geminiApiKey as the 4th constructor argument.";

            // Retrieval uses its own HttpClient inside BuildContextForQuestion, which is disposed
            // before the synthesis client below is created.
            AIContextPackage package = BuildContextForQuestion(question);

            // HasContext is computed by AIContextPackage; when it is false no model call is made
            // and a fixed explanation is returned instead.
            if (!package.HasContext)
                return "No project data was found for this question. " +
                       "The project may not be ingested yet, or no matching documents " +
                       "were retrieved.";

            // BuildPrompt receives the original question together with the collected sections;
            // BuildPromptForQuestion goes through the same prompt-building path.
            string prompt = package.BuildPrompt(question);

            System.Diagnostics.Debug.WriteLine(
                "[AIRetrievalOrchestrator] Synthesis prompt length: " +
                prompt.Length + " chars");

            string response;
            // A fresh client is created for the single Gemini POST and disposed as soon as it
            // returns; the call blocks this thread until the whole response is read.
            using (HttpClient http = new HttpClient())
                response = CallGeminiForSynthesis(http, prompt);

            // CallGeminiForSynthesis returns non-empty error text on every failure path, so this
            // branch is hit only when the model's text parts were empty or whitespace after
            // trimming.
            if (string.IsNullOrWhiteSpace(response))
                return "No response was returned from the language model. Please try again.";

            // The pipe check only logs; the response is returned unchanged either way. Example: a
            // line such as "a | b | c" has two pipes and triggers the warning.
            if (ContainsPipeTable(response))
                System.Diagnostics.Debug.WriteLine(
                    "[AIRetrievalOrchestrator] WARNING: Synthesized response contains " +
                    "pipe-table patterns (|---|). Review synthesis prompt effectiveness.");
            else
                System.Diagnostics.Debug.WriteLine(
                    "[AIRetrievalOrchestrator] Synthesis complete — response length: " +
                    response.Length + " chars");

            return response;
        }

        /// <summary>
        /// Public debug/inspection method.
        /// Returns the fully assembled synthesis prompt for a question without calling Gemini.
        /// </summary>
        public string BuildPromptForQuestion(string question)
        {
            // Runs the full retrieval, including embedding and Qdrant calls, but never calls
            // Gemini, so it works without an API key.
            AIContextPackage package = BuildContextForQuestion(question);
            return package.BuildPrompt(question);
        }

        /// <summary>
        /// Main retrieval entry point.
        /// Builds a structured AIContextPackage from project anchors and semantically-ranked chunks.
        ///
        /// Scroll anchors (always, when project known, no filter on detail flags):
        ///   project · project_snapshot · project_budget · schedule · timesheets · project_profitability · project_burn
        ///
        /// Conditional budget detail : NeedsBudgetDetail  → budget vector chunks
        /// Conditional schedule detail: NeedsScheduleDetail → schedule vector chunks
        /// Conditional time detail    : NeedsTimeDetail      → timesheet vector chunks
        ///
        /// General (no project number):
        ///   One vector query per entry in intent.DocTypes using TOP_K.
        /// </summary>
        public AIContextPackage BuildContextForQuestion(string question)
        {
            // Intent is parsed and stored before the blank-question check, so even the early
            // return below carries an intent.
            AIQueryIntent   intent  = AIQueryIntent.Parse(question);
            AIContextPackage package = new AIContextPackage();
            package.Intent = intent;

            // A blank question returns an empty package without any network call.
            if (string.IsNullOrWhiteSpace(question))
                return package;

            // One client serves project resolution, embedding and every section query of this
            // request, and is disposed when retrieval finishes.
            using (HttpClient http = new HttpClient())
            {
                // ── Step 1: resolve project number via structured metadata scroll ──

                string resolvedProject = null;
                if (intent.HasProjectScope)
                {
                  // Candidates are tried in the order the intent lists them and the first one
                  // Qdrant confirms wins; later numbers are not queried. Example: for ["12",
                  // "34"], if "12" resolves, "34" is never looked up.
                  foreach (string token in intent.ProjectNumbers)
                  {
                    // Null means all resolution passes for this token found nothing or failed, so
                    // the loop moves to the next token.
                    resolvedProject = TryResolveProjectNumber(http, token);
                    if (resolvedProject != null)
                      break;
                  }
                }

                float[] vector = null;
                // Embedding failures are caught so a resolved project can still be answered from
                // scroll sections alone, which need no vector.
                try
                {
                    vector = GetEmbedding(http, question);
                }
                catch (Exception err)
                {
                    Debug.WriteLine("[AIRetrievalOrchestrator] WARNING: embedding failed — " + err.Message);
                    // Proceed to scroll-only retrieval if project is resolved.
                }

                // If we can't embed and can't resolve a project, it's a dead end.
                if ((vector == null || vector.Length == 0) && resolvedProject == null)
                    return package;

                // Reaching here means a project resolved or a non-empty vector exists; the general
                // branch therefore always gets a usable vector, while the project branch may get
                // null and gates its vector sections on it.
                Dictionary<string, int> docCounts;

                // A resolved project takes priority over the intent's doc-type list: the project
                // branch runs its own fixed sequence and never reads intent.DocTypes.
                if (resolvedProject != null)
                    docCounts = BuildProjectContextPackage(http, vector, resolvedProject, intent, package);
                else
                    docCounts = BuildGeneralContextPackage(http, vector, intent, package);

                // Diagnostics run only after one of the two builders ran, so the early returns
                // above log no summary.
                LogDiagnostics(intent, resolvedProject, package, docCounts);
            }

            // The same package object is returned on every path; the builders appended sections to
            // it in place.
            return package;
        }

        // ═════════════════════════════════════════════════════════════════════
        // Project-scoped context assembly
        //
        // Scroll anchors always run when the project is known — no question
        // signals gate whether project overview / budget / schedule / time are
        // included.  The detail-flags only gate the optional vector-chunk layer.
        // ═════════════════════════════════════════════════════════════════════

        private Dictionary<string, int> BuildProjectContextPackage(
            HttpClient http,
            float[]    vector,
            string     projectNumber,
            AIQueryIntent intent,
            AIContextPackage package)
        {
            // Keys are doc types, summed across every scroll and vector call for the same type;
            // the case-insensitive comparer merges keys that differ only in casing.
            Dictionary<string, int> counts =
                new Dictionary<string, int>(StringComparer.OrdinalIgnoreCase);

            // ── 2472.4-CAST special debug tracking ───────────────────────────────
            bool isDebugProject = projectNumber.Contains("2472");
            
            // Any project number containing the substring "2472" turns on extra logging here and
            // in ScrollSectionWithCount; what is retrieved is the same either way.
            if (isDebugProject)
            {
                Debug.WriteLine("[BuildProjectContextPackage] *** DEBUG: Building context for project: " + projectNumber + " ***");
            }

            // ── Anchor fields — always scrolled, unconditional ────────────────

            AddScrollSection(http, package, "Project Overview",    "project",               projectNumber, 10, counts);
            // Sections are appended to package.Sections in exactly this call order, so reordering
            // these calls reorders the package. The overview scroll takes up to 10 points;
            // snapshot and budget summary take up to 3 each.
            AddScrollSection(http, package, "Project Snapshot",    "project_snapshot",      projectNumber, 3,  counts);
            // The budget summary scroll and the optional budget detail search share doc type
            // project_budget, so counts["project_budget"] can reach 3 + 15 = 18 and both sections
            // may hold the same documents.
            AddScrollSection(http, package, "Budget Summary",      "project_budget",        projectNumber, 3,  counts);

            // Budget detail — vector, gated on NeedsBudgetDetail only
            if (intent.NeedsBudgetDetail && vector != null)
                AddVectorSection(http, package, "Budget Detail",
                                  "project_budget", projectNumber,
                                  vector, 15, counts);

            // ── Billing — scroll anchors always, detail vector conditional ──

            AddScrollSection(http, package, "Bill Actuals",         "bill_actuals",          projectNumber, 3,  counts);
            // The fixed-fee detail search below reuses the budget flag, so a question needing
            // budget detail also pulls up to 15 fixed-fee billing chunks.
            AddScrollSection(http, package, "Fixed Fee Billing",    "bill_fixed_fee",        projectNumber, 3,  counts);

            // Bill detail — vector, gated on NeedsBudgetDetail (billing is budget-adjacent)
            if (intent.NeedsBudgetDetail && vector != null)
                AddVectorSection(http, package, "Fixed Fee Billing Detail",
                                  "bill_fixed_fee", projectNumber,
                                  vector, 15, counts);

            // The schedule summary takes up to 5 points; when flagged, the detail search adds up
            // to 15 more under the same schedule key.
            AddScrollSection(http, package, "Schedule Summary",     "schedule",              projectNumber, 5,  counts);

            // Schedule detail — vector, gated on NeedsScheduleDetail only
            if (intent.NeedsScheduleDetail && vector != null)
                AddVectorSection(http, package, "Schedule Details",
                                  "schedule", projectNumber,
                                  vector, 15, counts);

            // Time detail is capped at 10 rather than the 15 used by most other detail searches.
            AddScrollSection(http, package, "Time Summary",         "timesheets",            projectNumber, 3,  counts);

            // Time detail — vector, gated on NeedsTimeDetail only
            if (intent.NeedsTimeDetail && vector != null)
                AddVectorSection(http, package, "Recent Time Entries",
                                  "timesheets", projectNumber,
                                  vector, 10, counts);

            // Profitability and burn are scroll-only at this point; burn gets a vector layer
            // further down only when NeedsBurnDetail is set.
            AddScrollSection(http, package, "Project Profitability", "project_profitability", projectNumber, 3, counts);
            AddScrollSection(http, package, "Project Burn",           "project_burn",          projectNumber, 3, counts);
            // Spec sheets and both activity feeds are scrolled for every project question
            // regardless of intent; the two activity scrolls allow up to 20 points each, the
            // largest caps in this method.
            AddScrollSection(http, package, "Spec Sheets",            "spec_sheet",            projectNumber, 10, counts);
            AddScrollSection(http, package, "Recent Activity (Daily Feed)", "daily_feed",      projectNumber, 20, counts);
            AddScrollSection(http, package, "Recent Activity (Log)", "activity",              projectNumber, 20, counts);
            AddScrollSection(http, package, "Misc Costs",             "misc_cost",             projectNumber, 10, counts);
            // The three order types are scrolled unconditionally with a cap of 10 each; their
            // vector detail sections come later, after every scroll section.
            AddScrollSection(http, package, "Purchase Orders",        "purchase_orders",       projectNumber, 10, counts);
            AddScrollSection(http, package, "Insertion Orders",       "insertion_orders",      projectNumber, 10, counts);
            AddScrollSection(http, package, "Broadcast Orders",       "broadcast_orders",      projectNumber, 10, counts);

            // Procurement detail — vector, gated on procurement intent flags
            if (intent.NeedsProcurementDetail && vector != null)
                AddVectorSection(http, package, "Purchase Order Details",
                                  "purchase_orders", projectNumber, vector, 15, counts);
            // Each procurement search is a separate Qdrant call, so the one flag adds up to three
            // requests and up to 45 chunks.
            if (intent.NeedsProcurementDetail && vector != null)
                AddVectorSection(http, package, "Insertion Order Details",
                                  "insertion_orders", projectNumber, vector, 15, counts);
            if (intent.NeedsProcurementDetail && vector != null)
                AddVectorSection(http, package, "Broadcast Order Details",
                                  "broadcast_orders", projectNumber, vector, 15, counts);

            // Burn detail — vector, gated on NeedsBurnDetail flag
            if (intent.NeedsBurnDetail && vector != null)
                AddVectorSection(http, package, "Project Burn Detail",
                                  "project_burn", projectNumber,
                                  vector, 10, counts);

            // Log final doc counts for debugging
            if (isDebugProject)
            {
                Debug.WriteLine("[BuildProjectContextPackage] *** DEBUG 2472.4-CAST: Final document counts by docType ***");
                // These totals already combine scroll and vector results for each doc type.
                foreach (var kvp in counts)
                {
                    Debug.WriteLine("[BuildProjectContextPackage] *** " + kvp.Key + ": " + kvp.Value + " docs ***");
                }
            }

            // The counts go back to BuildContextForQuestion and on to LogDiagnostics; they are not
            // stored on the package.
            return counts;
        }

        // ═════════════════════════════════════════════════════════════════════
        // General (non-project-scoped) context assembly
        // ═════════════════════════════════════════════════════════════════════

        private Dictionary<string, int> BuildGeneralContextPackage(
            HttpClient http,
            float[]    vector,
            AIQueryIntent intent,
            AIContextPackage package)
        {
            Dictionary<string, int> counts =
                new Dictionary<string, int>(StringComparer.OrdinalIgnoreCase);

            // One search per doc type in the intent's list, in list order; a doc type listed twice
            // gets two sections and its counts are added together.
            foreach (string dt in intent.DocTypes)
            {
                string label;
                // Doc types missing from DocTypeLabels use the raw doc type string as their label;
                // the lookup ignores case because the map is built with OrdinalIgnoreCase.
                if (!DocTypeLabels.TryGetValue(dt, out label))
                    label = dt;

                int docCount;
                // Passing null as the project number leaves project_number out of the filter, so
                // matches can come from any project of this tenant, capped at TOP_K = 5.
                string content = RetrieveSectionWithCount(
                    http, vector, dt, null, TOP_K, out docCount);

                // A section is added even when the search returned nothing, so empty sections
                // still appear in the package and in the diagnostic listing.
                AIContextSection section = new AIContextSection();
                section.Label      = label;
                section.DocType    = dt;
                section.Content    = content;
                package.Sections.Add(section);

                int prev;
                // TryGetValue leaves prev at 0 for a new key, so the first call stores docCount
                // and later ones accumulate; for example 5 then 3 gives 8.
                counts.TryGetValue(dt, out prev);
                counts[dt] = prev + docCount;
            }

            return counts;
        }

        // ═════════════════════════════════════════════════════════════════════
        // Thin wrappers — each delegates to the appropriate method and updates
        // the shared counts dictionary.
        // ═════════════════════════════════════════════════════════════════════

        private void AddScrollSection(
            HttpClient http,
            AIContextPackage package,
            string label,
            string docType,
            string projectNumber,
            int limit,
            Dictionary<string, int> counts)
        {
            int    docCount;
            // ScrollSectionWithCount returns an empty string with docCount 0 on any miss or error,
            // and that empty result is still added as a section.
            string content = ScrollSectionWithCount(http, docType, projectNumber, limit, out docCount);

            AIContextSection section = new AIContextSection();
            section.Label      = label;
            section.DocType    = docType;
            section.Content    = content;
            package.Sections.Add(section);

            int prev;
            // This dictionary is shared with AddVectorSection, so a doc type fetched both ways
            // reports the sum of both fetches.
            counts.TryGetValue(docType, out prev);
            counts[docType] = prev + docCount;

            // PadRight only pads; doc types longer than 24 characters are printed in full and
            // shift the log columns.
            Debug.WriteLine(
                "[AIRetrievalOrchestrator] Scroll  " +
                PadRight(docType, 24) + " → " + docCount + " doc(s)  [" + label + "]");
        }

        /// <summary>
        /// Differs from AddScrollSection only in running a similarity search with the query vector;
        /// callers must pass a non-null vector, because RetrieveSectionWithCount reads it while
        /// building the body, outside its try block.
        /// </summary>
        private void AddVectorSection(
            HttpClient http,
            AIContextPackage package,
            string label,
            string docType,
            string projectNumber,
            float[] vector,
            int limit,
            Dictionary<string, int> counts)
        {
            int    docCount;
            string content = RetrieveSectionWithCount(
                http, vector, docType, projectNumber, limit, out docCount);

            AIContextSection section = new AIContextSection();
            section.Label      = label;
            section.DocType    = docType;
            section.Content    = content;
            package.Sections.Add(section);

            int prev;
            counts.TryGetValue(docType, out prev);
            counts[docType] = prev + docCount;

            Debug.WriteLine(
                "[AIRetrievalOrchestrator] Vector  " +
                PadRight(docType, 24) + " → " + docCount + " doc(s)  [" + label + "]");
        }

        // ═════════════════════════════════════════════════════════════════════
        // Project number resolution
        // Metadata field "project_number" is the ONLY valid filter key for project scope.
        // "project_name" must NEVER be used as a Qdrant filter key.
        //
        // Resolution logic
        // ────────────────
        //  1. Normalise the candidate via NormalizeProjectNumber.
        //  2. Scroll with tenant_id + doc_type="project" + project_number filters.
        //  3. On any HTTP exception or zero results, retry scroll without tenant_id
        //     so a tenant-mismatch or missing doc_type filter doesn't silently
        //     fail a resolution that might otherwise succeed.
        //  4. Log every attempt including Qdrant payloads and parsed fields.
        //  5. Return null (propagated as resolvedProject == null) on total failure.
        // ═════════════════════════════════════════════════════════════════════

        private string TryResolveProjectNumber(HttpClient http, string candidate)
        {
            // NormalizeProjectNumber is applied here for logging and again inside RunScroll before
            // the value goes into the filter.
            string normalized = AIQueryIntent.NormalizeProjectNumber(candidate);

            Debug.WriteLine(
                "[AIRetrievalOrchestrator] Resolving project-number candidate: " +
                " raw=\"" + candidate + "\"" +
                "  normalized=\"" + normalized + "\"");

            // The number returned is the one stored on the matched point, which can differ in form
            // from the normalized candidate; it becomes the project filter for every section query
            // of this request.
            string result = ScrollForProjectNumber(http, normalized);
            if (result != null)
            {
                Debug.WriteLine(
                    "[AIRetrievalOrchestrator] Metadata match SUCCESS: \"" + result + "\"");
                return result;
            }

            Debug.WriteLine(
                "[AIRetrievalOrchestrator] Project-number resolution FAILED for: \"" + normalized + "\"");
            return null;
        }

        /// <summary>
        /// Three-pass scroll for project resolution, each pass dropping one filter condition
        /// so a tenant mismatch or doc_type mismatch doesn't silently fail an attempt
        /// that would otherwise succeed.
        /// </summary>
        private string ScrollForProjectNumber(HttpClient http, string projectNumber)
        {
            // Passes run from strictest to loosest and stop at the first hit, so at most three
            // scroll requests are sent per candidate.
            Debug.WriteLine("[ScrollForProjectNumber] ─────────────────────────────────────────────");
            Debug.WriteLine("[ScrollForProjectNumber] Collection : " + COLLECTION_NAME);
            Debug.WriteLine("[ScrollForProjectNumber] Tenant ID  : " + _tenantId);
            Debug.WriteLine("[ScrollForProjectNumber] Project#   : \"" + projectNumber + "\"");

            // Pass 1 — full filter: tenant + doc_type + project_number
            string result = RunScroll(http, projectNumber, includeTenant: true, includeDocType: true);
            if (result != null) return result;

            // Pass 2 — drop tenant: catches tenant_id mismatch between config and Qdrant payload
            Debug.WriteLine("[ScrollForProjectNumber] Pass 1 failed — retrying without tenant_id filter");
            // Pass 2 keeps doc_type = project but drops tenant_id, so the match may come from
            // points stored under another tenant id; the number is still returned, and the section
            // queries filter by this tenant on their first attempt.
            result = RunScroll(http, projectNumber, includeTenant: false, includeDocType: true);
            if (result != null)
            {
                Debug.WriteLine(
                    "[ScrollForProjectNumber] TENANT MISMATCH — project found without tenant filter.");
                Debug.WriteLine(
                    "[ScrollForProjectNumber] Orchestrator tenant_id=\"" + _tenantId +
                    "\" does not match stored value. Returning resolved number anyway.");
                return result;
            }

            // Pass 3 — drop doc_type: catches projects stored under an unexpected doc_type label
            Debug.WriteLine("[ScrollForProjectNumber] Pass 2 failed — retrying without doc_type filter");
            // Pass 3 keeps only the project_number condition, so a point of any doc type carrying
            // that number counts as a match.
            result = RunScroll(http, projectNumber, includeTenant: false, includeDocType: false);
            if (result != null)
            {
                Debug.WriteLine(
                    "[ScrollForProjectNumber] DOC_TYPE MISMATCH — found under a different doc_type. " +
                    "Returning resolved number.");
                return result;
            }

            Debug.WriteLine(
                "[ScrollForProjectNumber] All three passes returned 0 points. Project not found.");
            // Null sends the caller on to the next candidate; after the last one, the request
            // takes the general path if a vector exists.
            return null;
        }

        /// <summary>
        /// Sends one scroll request to the Qdrant scroll endpoint with an optional filter subset.
        /// Uses a limit of 5 and logs every returned point.
        /// Returns the resolved project_number string, or null on any failure / empty result.
        /// Does NOT fall back to project_name — that would be treated as a project number.
        /// </summary>
        private string RunScroll(HttpClient http, string projectNumber,
                                  bool includeTenant, bool includeDocType)
        {
            // Normalizing here means every pass filters on the same value whatever form the caller
            // passed in.
            projectNumber = AIQueryIntent.NormalizeProjectNumber(projectNumber);

            // Build must-conditions list — omit tenant and/or doc_type when relaxing
            JArray must = new JArray();

            // Conditions under must are combined with AND by Qdrant, so every entry has to match
            // for a point to be returned; their order does not matter.
            if (includeTenant)
            {
                must.Add(new JObject
                {
                    ["key"]   = "tenant_id",
                    ["match"] = new JObject { ["value"] = _tenantId }
                });
            }

            // project_number is ALWAYS the filter key — this is the structured metadata field
            must.Add(new JObject
            {
                ["key"]   = "project_number",
                ["match"] = new JObject { ["value"] = projectNumber }
            });

            if (includeDocType)
            {
                must.Add(new JObject
                {
                    ["key"]   = "doc_type",
                    ["match"] = new JObject { ["value"] = "project" }
                });
            }

            JObject filter = new JObject { ["must"] = must };

            // A limit of 5 is enough because only the first point's number is used; the others are
            // fetched only to be logged.
            JObject requestBody = new JObject
            {
                ["filter"]       = filter,
                ["limit"]        = 5,
                ["with_payload"] = true
            };

            Debug.WriteLine("[RunScroll] Request (tenant=" + includeTenant +
                            " docType=" + includeDocType + "):");
            Debug.WriteLine(requestBody.ToString(Formatting.Indented));

            string raw;
            try
            {
                // The scroll endpoint returns unscored points under result.points, which suits
                // exact metadata lookups.
                string url = QDRANT_HOST + "/collections/" +
                    Uri.EscapeDataString(COLLECTION_NAME) + "/points/scroll";

                StringContent content = new StringContent(
                    requestBody.ToString(Formatting.None), Encoding.UTF8, "application/json");
                // The status code is logged but not checked; a non-success body goes through the
                // same parse below.
                HttpResponseMessage response = http.PostAsync(url, content).GetAwaiter().GetResult();
                raw = response.Content.ReadAsStringAsync().GetAwaiter().GetResult();

                Debug.WriteLine("[RunScroll] HTTP " + (int)response.StatusCode + " — raw response:");
                Debug.WriteLine(Truncate(raw, 2000));
            }
            catch (Exception ex)
            {
                Debug.WriteLine("[RunScroll] HTTP error: " + ex.Message);
                return null;
            }

            // ── Parse response ────────────────────────────────────────────────
            try
            {
                // Parsing has its own try so malformed JSON returns null just like a network
                // failure, letting the next pass run.
                JObject root = JObject.Parse(raw);

                JObject result = root["result"] as JObject;
                if (result == null)
                {
                    Debug.WriteLine("[RunScroll] Response has no 'result' object.");
                    return null;
                }

                JArray points = result["points"] as JArray;
                int pointCount = points != null ? points.Count : 0;
                Debug.WriteLine("[RunScroll] Points returned: " + pointCount);

                // Zero points is the normal miss that makes ScrollForProjectNumber try the next,
                // looser pass.
                if (pointCount == 0)
                    return null;

                // Log ALL points returned, not just the first one
                for (int i = 0; i < pointCount; i++)
                {
                    // Points without a payload object are noted in the log and skipped; only
                    // points[0] decides the result.
                    JObject p = points[i]["payload"] as JObject;
                    if (p == null)
                    {
                        Debug.WriteLine("[RunScroll]   [" + i + "] (no payload)");
                        continue;
                    }
                    Debug.WriteLine(
                        "[RunScroll]   [" + i + "]" +
                        "  doc_id="         + (GetPayloadString(p, "doc_id")         ?? "(null)") +
                        "  doc_type="       + (GetPayloadString(p, "doc_type")       ?? "(null)") +
                        "  project_number=" + (GetPayloadString(p, "project_number") ?? "(null)") +
                        "  tenant_id="      + (GetPayloadString(p, "tenant_id")      ?? "(null)"));
                }

                // Extract project_number from the first matching point
                JObject payload0 = points[0]["payload"] as JObject;
                // With several matches, whichever point Qdrant's scroll returns first supplies the
                // stored number.
                JToken   parsedNumber = payload0 != null ? payload0["project_number"] : null;

                // A JSON null value is treated the same as a missing key.
                if (parsedNumber != null && parsedNumber.Type != JTokenType.Null)
                    return parsedNumber.ToString();

                // Point found but project_number absent from its payload
                Debug.WriteLine(
                    "[RunScroll] WARNING: point found but project_number absent from payload.");
                // The point was matched on project_number, so the normalized query value is
                // returned in its place when the payload does not carry the field.
                return projectNumber;   // return the normalised query number as a soft fallback
            }
            catch (Exception ex)
            {
                Debug.WriteLine("[RunScroll] Response parse error: " + ex.Message);
                return null;
            }
        }

        /// <summary>
        /// Returns the string value of a payload key, or null if absent / null.
        /// </summary>
        private static string GetPayloadString(JObject payload, string key)
        {
            // Missing keys and JSON nulls both give null; any other token, numbers and objects
            // included, is returned as its ToString text.
            JToken t = payload[key];
            return (t != null && t.Type != JTokenType.Null) ? t.ToString() : null;
        }

        // ═════════════════════════════════════════════════════════════════════
        // Scroll section — structured metadata fetch (no embedding, no similarity)
        // Returns both the joined markdown AND out-param with the actual doc count.
        // ═════════════════════════════════════════════════════════════════════

        private string ScrollSectionWithCount(
            HttpClient http,
            string docType,
            string projectNumber,
            int limit,
            out int docCount)
        {
            // docCount starts at 0 so every exit that does not reach a successful first attempt
            // reports no documents.
            docCount = 0;

            // Normalize BEFORE filtering
            string originalProjectNumber = projectNumber;
            // The filters use the normalized number; the original is kept only for the debug
            // substring check.
            projectNumber = AIQueryIntent.NormalizeProjectNumber(projectNumber);
            
            bool isDebugProject = originalProjectNumber.Contains("2472") || projectNumber.Contains("2472");
            
            Debug.WriteLine("[ScrollSectionWithCount] ────────────────────────────────────────────────");
            Debug.WriteLine("[ScrollSectionWithCount] Retrieving: " + PadRight(docType, 24) + 
                            " for project: " + projectNumber);
            Debug.WriteLine("[ScrollSectionWithCount] Collection: " + COLLECTION_NAME);
            Debug.WriteLine("[ScrollSectionWithCount] Tenant ID : " + _tenantId);
            Debug.WriteLine("[ScrollSectionWithCount] Limit     : " + limit);
            
            if (isDebugProject)
            {
                Debug.WriteLine("[ScrollSectionWithCount] *** DEBUG PROJECT DETECTED: 2472.4-CAST ***");
                Debug.WriteLine("[ScrollSectionWithCount] *** Original: \"" + originalProjectNumber + 
                                "\" -> Normalized: \"" + projectNumber + "\" ***");
                Debug.WriteLine("[ScrollSectionWithCount] *** DocType: \"" + docType + "\" ***");
                Debug.WriteLine("[ScrollSectionWithCount] *** Tenant: \"" + _tenantId + "\" ***");
            }

            // ── Attempt 1: Full filter (tenant + doc_type + project) ──────────
            Debug.WriteLine("[ScrollSectionWithCount] ATTEMPT 1: Full filter (tenant + doc_type + project)");
            
            // Qdrant scroll filter with separate match keys
            JArray must = new JArray();

            // Attempt 1 is the only query whose results are returned: tenant, doc type and project
            // number must all match.
            must.Add(new JObject
            {
                ["key"] = "tenant_id",
                ["match"] = new JObject
                {
                    ["value"] = _tenantId
                }
            });

            must.Add(new JObject
            {
                ["key"] = "doc_type",
                ["match"] = new JObject
                {
                    ["value"] = docType
                }
            });

            must.Add(new JObject
            {
                ["key"] = "project_number",
                ["match"] = new JObject
                {
                    ["value"] = projectNumber
                }
            });

            JObject filter = new JObject { ["must"] = must };

            // Only payloads are requested; the caller's limit caps how many points, and so how
            // many markdown blocks, come back.
            JObject requestBody = new JObject
            {
                ["filter"]       = filter,
                ["limit"]        = limit,
                ["with_payload"] = true
                // NOTE: with_vectors is intentionally omitted
            };

            try
            {
                string url = QDRANT_HOST + "/collections/" +
                    Uri.EscapeDataString(COLLECTION_NAME) + "/points/scroll";
                Debug.WriteLine("[ScrollSectionWithCount] POST " + url);
                
                if (isDebugProject)
                {
                    Debug.WriteLine("[ScrollSectionWithCount] *** DEBUG REQUEST JSON FOR 2472.4-CAST ***");
                }
                
                Debug.WriteLine("[ScrollSectionWithCount] Request body:");
                Debug.WriteLine(requestBody.ToString(Formatting.Indented));

                StringContent content = new StringContent(
                    requestBody.ToString(Formatting.None), Encoding.UTF8, "application/json");
                // Blocks until the body is read; HTTP status is not inspected, only the parsed
                // point count decides success.
                HttpResponseMessage response = http.PostAsync(url, content).GetAwaiter().GetResult();
                string raw = response.Content.ReadAsStringAsync().GetAwaiter().GetResult();
                
                Debug.WriteLine("[ScrollSectionWithCount] HTTP " + (int)response.StatusCode);
                
                if (isDebugProject)
                {
                    Debug.WriteLine("[ScrollSectionWithCount] *** DEBUG RESPONSE JSON FOR 2472.4-CAST ***");
                    Debug.WriteLine(raw.Substring(0, Math.Min(500, raw.Length)) + 
                                   (raw.Length > 500 ? "..." : ""));
                }

                // docCount is the number of points returned, not the number of text blocks, so a
                // point with neither markdown nor a heading field still counts.
                string result = ExtractMarkdownFromScrollWithCount(raw, out docCount);
                
                Debug.WriteLine("[ScrollSectionWithCount] RESULT: " + docCount + 
                                " doc(s) with markdown content");
                
                if (isDebugProject)
                {
                    Debug.WriteLine("[ScrollSectionWithCount] *** ATTEMPT 1 RESULT FOR 2472.4-CAST: " + 
                                   docCount + " docs ***");
                }
                
                // Any hit ends the method here; everything after this block runs only when attempt
                // 1 found no points.
                if (docCount > 0)
                {
                    Debug.WriteLine("[ScrollSectionWithCount] SUCCESS — extracted " + docCount + " doc(s)");
                    Debug.WriteLine("[ScrollSectionWithCount] ────────────────────────────────────────────────");
                    return result;
                }

                // ATTEMPT 1 returned 0 docs. Try diagnostics.
                Debug.WriteLine("[ScrollSectionWithCount] ATTEMPT 1 returned 0 docs. Parsing response to diagnose...");
                
                // Parse response to check if any points exist at all
                try
                {
                    // This second parse only feeds the log, and its empty catch keeps a malformed
                    // body from skipping attempts 2 and 3.
                    JObject rootDiag = JObject.Parse(raw);
                    JObject resultDiag = rootDiag["result"] as JObject;
                    
                    if (resultDiag != null)
                    {
                        JArray pointsDiag = resultDiag["points"] as JArray;
                        Debug.WriteLine("[ScrollSectionWithCount] Qdrant returned " + 
                                      ((pointsDiag != null) ? pointsDiag.Count : 0) + " points");
                        
                        if (pointsDiag != null && pointsDiag.Count > 0)
                        {
                            // Log actual project numbers in payloads for debugging
                            for (int i = 0; i < Math.Min(3, pointsDiag.Count); i++)
                            {
                                JObject p = pointsDiag[i]["payload"] as JObject;
                                if (p != null)
                                {
                                    Debug.WriteLine("[ScrollSectionWithCount]   Point " + i + ":");
                                    Debug.WriteLine("[ScrollSectionWithCount]     project_number = " + 
                                                  GetPayloadString(p, "project_number"));
                                    Debug.WriteLine("[ScrollSectionWithCount]     doc_type       = " + 
                                                  GetPayloadString(p, "doc_type"));
                                    Debug.WriteLine("[ScrollSectionWithCount]     tenant_id      = " + 
                                                  GetPayloadString(p, "tenant_id"));
                                    Debug.WriteLine("[ScrollSectionWithCount]     has markdown   = " + 
                                                  (p["markdown"] != null ? "yes" : "no"));
                                }
                            }
                        }
                    }
                }
                catch { }

                // ── Attempt 2: No tenant filter (test tenant_id mismatch) ───────
                Debug.WriteLine("[ScrollSectionWithCount] ATTEMPT 2: No tenant filter (test for tenant_id mismatch)");
                
                if (isDebugProject)
                {
                    Debug.WriteLine("[ScrollSectionWithCount] *** ATTEMPT 2 FOR 2472.4-CAST: Querying WITHOUT tenant filter ***");
                }
                
                // Filter structure without tenant
                JArray must2 = new JArray();

                // Attempts 2 and 3 only log what they find; their points are never turned into
                // content, and the method still returns an empty string afterwards.
                must2.Add(new JObject
                {
                    ["key"] = "doc_type",
                    ["match"] = new JObject
                    {
                        ["value"] = docType
                    }
                });

                must2.Add(new JObject
                {
                    ["key"] = "project_number",
                    ["match"] = new JObject
                    {
                        ["value"] = projectNumber
                    }
                });

                JObject filter2 = new JObject { ["must"] = must2 };

                JObject requestBody2 = new JObject
                {
                    ["filter"]       = filter2,
                    ["limit"]        = limit,
                    ["with_payload"] = true
                };

                StringContent content2 = new StringContent(
                    requestBody2.ToString(Formatting.None), Encoding.UTF8, "application/json");
                HttpResponseMessage response2 = http.PostAsync(url, content2).GetAwaiter().GetResult();
                string raw2 = response2.Content.ReadAsStringAsync().GetAwaiter().GetResult();
                
                // Unlike the diagnostic parse above, a malformed body here throws into the outer
                // catch, which also returns an empty string.
                JObject root2 = JObject.Parse(raw2);
                JObject result2 = root2["result"] as JObject;
                JArray points2 = (result2 != null) ? result2["points"] as JArray : null;
                int attempt2Count = (points2 != null) ? points2.Count : 0;
                
                Debug.WriteLine("[ScrollSectionWithCount] ATTEMPT 2 result: " + attempt2Count + " point(s)");
                
                if (isDebugProject)
                {
                    Debug.WriteLine("[ScrollSectionWithCount] *** ATTEMPT 2 FOR 2472.4-CAST: " + 
                                   attempt2Count + " docs found without tenant filter ***");
                }
                
                // Only the first point's tenant_id is logged, even if points from several tenant
                // ids match.
                if (attempt2Count > 0)
                {
                    Debug.WriteLine("[ScrollSectionWithCount] ⚠ TENANT MISMATCH: docs exist but tenant_id=\"" +
                                   _tenantId + "\" doesn't match");
                    if (points2 != null && points2.Count > 0)
                    {
                        JObject p = points2[0]["payload"] as JObject;
                        if (p != null)
                            Debug.WriteLine("[ScrollSectionWithCount]   Actual tenant_id in Qdrant: " + 
                                          GetPayloadString(p, "tenant_id"));
                    }
                }

                // ── Attempt 3: Doc type only (test project_number mismatch) ────
                Debug.WriteLine("[ScrollSectionWithCount] ATTEMPT 3: Doc type only (test for project_number mismatch)");
                
                if (isDebugProject)
                {
                    Debug.WriteLine("[ScrollSectionWithCount] *** ATTEMPT 3 FOR 2472.4-CAST: Querying by docType ONLY ***");
                }
                
                // Filter structure - only doc_type
                JArray must3 = new JArray();
                must3.Add(new JObject
                {
                    ["key"] = "doc_type",
                    ["match"] = new JObject
                    {
                        ["value"] = docType
                    }
                });

                JObject filter3 = new JObject { ["must"] = must3 };

                // One point is enough to show whether this doc type exists at all and what
                // project_number it carries.
                JObject requestBody3 = new JObject
                {
                    ["filter"]       = filter3,
                    ["limit"]        = 1,
                    ["with_payload"] = true
                };

                StringContent content3 = new StringContent(
                    requestBody3.ToString(Formatting.None), Encoding.UTF8, "application/json");
                HttpResponseMessage response3 = http.PostAsync(url, content3).GetAwaiter().GetResult();
                string raw3 = response3.Content.ReadAsStringAsync().GetAwaiter().GetResult();
                
                JObject root3 = JObject.Parse(raw3);
                JObject result3 = root3["result"] as JObject;
                JArray points3 = (result3 != null) ? result3["points"] as JArray : null;
                int attempt3Count = (points3 != null) ? points3.Count : 0;
                
                Debug.WriteLine("[ScrollSectionWithCount] ATTEMPT 3 result: " + attempt3Count + " point(s)");
                
                if (isDebugProject)
                {
                    Debug.WriteLine("[ScrollSectionWithCount] *** ATTEMPT 3 FOR 2472.4-CAST: " + 
                                   attempt3Count + " docs found with docType ONLY ***");
                }
                
                // The logged project_number comes from the first point in scroll order, not from
                // the one closest to the expected number.
                if (attempt3Count > 0)
                {
                    JObject p = points3[0]["payload"] as JObject;
                    if (p != null)
                    {
                        string actualPN = GetPayloadString(p, "project_number");
                        Debug.WriteLine("[ScrollSectionWithCount] ⚠ PROJECT MISMATCH: docs exist with project_number=\"" +
                                       actualPN + "\" (expected \"" + projectNumber + "\")");
                        
                        if (isDebugProject)
                        {
                            Debug.WriteLine("[ScrollSectionWithCount] *** DEBUG 2472.4-CAST: Found project \"" +
                                           actualPN + "\" instead of \"" + projectNumber + "\" ***");
                        }
                    }
                }
                else
                {
                    Debug.WriteLine("[ScrollSectionWithCount] ⚠ NO DOCS: doc_type=\"" + docType + 
                                   "\" has no documents at all in Qdrant");
                    
                    if (isDebugProject)
                    {
                        Debug.WriteLine("[ScrollSectionWithCount] *** DEBUG 2472.4-CAST: NO DOCS FOUND AT ALL FOR docType=\"" + 
                                       docType + "\" ***");
                    }
                }

                Debug.WriteLine("[ScrollSectionWithCount] ────────────────────────────────────────────────");
                
                if (isDebugProject)
                {
                    Debug.WriteLine("[ScrollSectionWithCount] *** END DEBUG FOR 2472.4-CAST ***");
                }
                
                // An empty string with docCount 0 is the miss result; the calling wrapper still
                // adds it as an empty section.
                return ""; // Return empty when no results found
            }
            catch (Exception ex)
            {
                // Network errors, and parse failures in attempts 2 and 3, land here; docCount is
                // always 0 on this path, since any earlier exit with documents already returned.
                Debug.WriteLine("[AIRetrievalOrchestrator] ScrollSection error doc_type=" + docType +
                                ": " + ex.Message);
                return "";
            }
        }

        // ═════════════════════════════════════════════════════════════════════
        // Vector section — semantic refinement over scroll results
        // ═════════════════════════════════════════════════════════════════════

        private string RetrieveSectionWithCount(
            HttpClient http,
            float[]    vector,
            string     docType,
            string     projectNumber,
            int        limit,
            out int    docCount)
        {
            docCount = 0;

            // A blank project number skips both normalization and the project_number condition,
            // which is how the general path searches across all projects of the tenant.
            if (!string.IsNullOrWhiteSpace(projectNumber))
                projectNumber = AIQueryIntent.NormalizeProjectNumber(projectNumber);

            JArray must = new JArray();

            must.Add(new JObject
            {
                ["key"]   = "tenant_id",
                ["match"] = new JObject { ["value"] = _tenantId }
            });

            must.Add(new JObject
            {
                ["key"]   = "doc_type",
                ["match"] = new JObject { ["value"] = docType }
            });

            if (!string.IsNullOrWhiteSpace(projectNumber))
            {
                must.Add(new JObject
                {
                    ["key"]   = "project_number",
                    ["match"] = new JObject { ["value"] = projectNumber }
                });
            }

            JObject filter = new JObject();
            filter["must"] = must;

            JObject body = new JObject();
            // Floats are widened to doubles for the JSON body; this runs outside the try, so a
            // null vector throws to the caller instead of yielding an empty section.
            body["vector"]       = new JArray(vector.Select(f => (double)f));
            body["limit"]        = limit;
            body["with_payload"] = true;
            body["filter"]       = filter;

            try
            {
                // The search endpoint ranks points by similarity to the vector within the filter
                // and returns result as an array, which is why it needs a different parser from
                // scroll.
                string url      = QDRANT_HOST + "/collections/" + Uri.EscapeDataString(COLLECTION_NAME) + "/points/search";
                StringContent c = new StringContent(body.ToString(Formatting.None), Encoding.UTF8, "application/json");
                HttpResponseMessage r = http.PostAsync(url, c).GetAwaiter().GetResult();
                string raw            = r.Content.ReadAsStringAsync().GetAwaiter().GetResult();
                // The limit bounds docCount; for example, a limit of 15 against 40 matching budget
                // chunks yields the 15 highest-scored.
                return ExtractMarkdownFromSearchWithCount(raw, out docCount);
            }
            catch (Exception ex)
            {
                System.Diagnostics.Debug.WriteLine(
                    "[AIRetrievalOrchestrator] RetrieveSection error doc_type=" + docType + ": " + ex.Message);
                // Errors become an empty section rather than failing the whole request.
                return "";
            }
        }

        // ═════════════════════════════════════════════════════════════════════
        // Response parsing — scroll endpoint (points[].payload)
        // ═════════════════════════════════════════════════════════════════════

        /// <summary>
        /// Parses scroll response and returns joined markdown plus the count of documents.
        /// </summary>
        private static string ExtractMarkdownFromScrollWithCount(string json, out int docCount)
        {
            docCount = 0;
            List<string> parts = new List<string>();

            try
            {
                JObject root   = JObject.Parse(json);
                JObject result = root["result"] as JObject;
                // Scroll responses nest points under a result object; any other shape, or
                // malformed JSON caught below, yields an empty string with docCount 0.
                if (result == null) return "";

                JArray points = result["points"] as JArray;
                if (points == null) return "";

                // Set before the loop, so the count reflects every returned point even if some
                // produce no text.
                docCount = points.Count;

                // Blocks keep Qdrant's return order and are joined below with a blank line between
                // each pair.
                foreach (JToken point in points)
                    AppendPayloadMarkdown(point["payload"] as JObject, parts);
            }
            catch
            {
            }

            // With no usable payloads the join of an empty list gives an empty string.
            return string.Join(Environment.NewLine + Environment.NewLine, parts);
        }

        // ═════════════════════════════════════════════════════════════════════
        // Response parsing — search endpoint (result[].payload)
        // ═════════════════════════════════════════════════════════════════════

        /// <summary>
        /// Parses search response and returns joined markdown plus the count of documents.
        /// </summary>
        private static string ExtractMarkdownFromSearchWithCount(string json, out int docCount)
        {
            docCount = 0;
            List<string> parts = new List<string>();

            try
            {
                JObject root = JObject.Parse(json);
                // Search responses put the scored points directly in result as an array; a
                // scroll-shaped object here makes this cast null and returns empty.
                JArray results = root["result"] as JArray;
                if (results == null) return "";

                docCount = results.Count;

                foreach (JToken result in results)
                    AppendPayloadMarkdown(result["payload"] as JObject, parts);
            }
            catch
            {
            }

            return string.Join(Environment.NewLine + Environment.NewLine, parts);
        }

        /// <summary>
        /// Appends a labelled markdown block to parts.
        /// Used by both scroll and search extraction paths.
        /// </summary>
        private static void AppendPayloadMarkdown(JObject payload, List<string> parts)
        {
            // Null payloads add nothing, which is one way docCount can exceed the number of
            // blocks.
            if (payload == null) return;
            StringBuilder sb = new StringBuilder();

            // The heading prefers project_name and uses title only when project_name is absent; a
            // project_name present as JSON null prevents the fallback, and then no heading is
            // written.
            JToken label = payload["project_name"] ?? payload["title"];
            if (label != null && label.Type != JTokenType.Null)
                sb.AppendLine("### " + label);

            JToken markdown = payload["markdown"];
            // Markdown is appended straight after the heading line, which AppendLine already
            // terminated.
            if (markdown != null && markdown.Type != JTokenType.Null)
                sb.Append(markdown.ToString());

            // TrimEnd drops the heading's trailing newline when there was no markdown, so a
            // heading-only payload becomes one line; payloads with neither field add no block.
            if (sb.Length > 0)
                parts.Add(sb.ToString().TrimEnd());
        }

        // ═════════════════════════════════════════════════════════════════════
        // Embedding
        // ═════════════════════════════════════════════════════════════════════

        private static float[] GetEmbedding(HttpClient http, string text)
        {
            // The request body carries only the text field; the response shape is detected below.
            JObject body    = new JObject();
            body["text"]    = text;

            StringContent sc = new StringContent(body.ToString(Formatting.None),
                                                 Encoding.UTF8, "application/json");
            // The status code is not checked; an error body goes through the same shape checks,
            // and anything unrecognised throws to the caller, which logs it and continues without
            // a vector.
            HttpResponseMessage r = http.PostAsync(EMBEDDING_URL, sc).GetAwaiter().GetResult();

            string raw = r.Content.ReadAsStringAsync().GetAwaiter().GetResult();

            // First: parse whatever shape we got.
            JToken parsed;
            try
            {
                // Non-JSON responses throw with up to 500 characters of the body attached;
                // BuildContextForQuestion catches this.
                parsed = JToken.Parse(raw);
            }
            catch (Exception parseError)
            {
                throw new InvalidOperationException(
                    "Embedding endpoint returned non-JSON response: " + Truncate(raw, 500),
                    parseError);
            }

            // A) Bare JSON array: [0.12, -0.34, ...]
            if (parsed.Type == JTokenType.Array)
                return parsed.Select(t => t.Value<float>()).ToArray();

            // B) Wrapped object
            if (parsed.Type == JTokenType.Object)
            {
                // Objects are checked for an embedding array first, then embeddings; with
                // embeddings only the first inner array is used, so a batch response yields the
                // vector for its first input. Non-numeric elements make Value<float> throw.
                JObject obj = (JObject)parsed;

                // { "embedding": [0.12, ...] }
                JToken embeddingToken = obj["embedding"];
                if (embeddingToken != null && embeddingToken.Type == JTokenType.Array)
                    return embeddingToken.Select(t => t.Value<float>()).ToArray();

                // { "embeddings": [[0.12, ...]] }
                JToken embeddingsToken = obj["embeddings"];
                if (embeddingsToken != null && embeddingsToken.Type == JTokenType.Array)
                {
                    JToken first = embeddingsToken.First;
                    if (first != null && first.Type == JTokenType.Array)
                        return first.Select(t => t.Value<float>()).ToArray();
                }
            }

            // Any other shape, including an object whose embedding key is not an array, throws
            // rather than returning an empty vector.
            throw new InvalidOperationException(
                "Unrecognised embedding response shape. Expected a JSON array, " +
                "{ \"embedding\": [...] }, or { \"embeddings\": [[...]] }. " +
                "Response (first 500 chars): " + Truncate(raw, 500));
        }

        // ═════════════════════════════════════════════════════════════════════
        // Gemini synthesis
        // ═════════════════════════════════════════════════════════════════════

        private string CallGeminiForSynthesis(HttpClient http, string prompt)
        {
            // The API key travels as the key query parameter on the URL built from base, model
            // name and method.
            string url =
                GEMINI_BASE_URL + GEMINI_SYNTHESIS_MODEL + ":generateContent" +
                "?key=" + _geminiApiKey;

            // The body holds one contents entry with a single text part containing the whole
            // prompt; no role, system instruction or generation settings are sent.
            JObject requestBody = new JObject();
            {
                JArray contents = new JArray();
                JObject part = new JObject();
                part["text"] = prompt;
                JArray parts = new JArray();
                parts.Add(part);
                JObject content = new JObject();
                content["parts"]   = parts;
                contents.Add(content);
                requestBody["contents"] = contents;
            }

            // Declared outside the try so the finally block can dispose it whether the call
            // succeeds, fails or returns early.
            StringContent httpContent = null;
            try
            {
                httpContent = new StringContent(
                    requestBody.ToString(Formatting.None), Encoding.UTF8, "application/json");
                HttpResponseMessage response =
                    http.PostAsync(url, httpContent).GetAwaiter().GetResult();
                string raw = response.Content.ReadAsStringAsync().GetAwaiter().GetResult();

                // Rate limiting is detected by searching the raw body for a 429 code, with or
                // without a space after the colon, before any JSON parsing; other error bodies
                // fall through to the candidate checks.
                if (raw.IndexOf("\"code\": 429", StringComparison.Ordinal) >= 0 ||
                    raw.IndexOf("\"code\":429",  StringComparison.Ordinal) >= 0)
                    return "Rate limit exceeded. Please try again in a moment.";

                JObject rootObj;
                // Every failure in this method returns readable text instead of throwing, so
                // callers receive the message as the answer.
                try { rootObj = JObject.Parse(raw); }
                catch (Exception parseEx)
                {
                    System.Diagnostics.Debug.WriteLine(
                        "[AIRetrievalOrchestrator] Gemini response is not valid JSON: " +
                        parseEx.Message + " — raw: " + Truncate(raw, 300));
                    return "Error parsing language model response.";
                }

                // Candidates are looked up under result first and candidates second; the
                // generateContent response uses candidates.
                JArray candidates = rootObj["result"]    as JArray
                                 ?? rootObj["candidates"] as JArray;
                if (candidates == null || candidates.Count == 0)
                {
                    System.Diagnostics.Debug.WriteLine(
                        "[AIRetrievalOrchestrator] Gemini returned no candidates. " +
                        "Response: " + Truncate(raw, 500));
                    return "No response content returned from the language model.";
                }

                // Only the first candidate is read; a missing content or parts object is treated
                // like an empty parts list.
                JObject  first   = candidates[0] as JObject;
                JObject  content = first    != null ? first["content"]   as JObject : null;
                JArray   parts   = content  != null ? content["parts"]   as JArray  : null;

                if (parts == null || parts.Count == 0)
                    return "Language model response contained no text parts.";

                StringBuilder sb = new StringBuilder();
                // All text parts are concatenated with no separator, skipping non-text and empty
                // parts. Example: parts "Budget is " and "on track." give "Budget is on track.".
                foreach (JToken part in parts)
                {
                    JToken textToken = part["text"];
                    if (textToken != null && textToken.Type != JTokenType.Null)
                    {
                        string segment = textToken.ToString();
                        if (!string.IsNullOrEmpty(segment))
                            sb.Append(segment);
                    }
                }

                // Token usage is logged when present and never affects the returned answer.
                JObject metaData = rootObj["usageMetadata"] as JObject;
                if (metaData != null)
                {
                    System.Diagnostics.Debug.WriteLine(
                        "[AIRetrievalOrchestrator] Gemini token usage: " +
                        " prompt=" +
                        (metaData["promptTokenCount"]    != null ? metaData["promptTokenCount"].ToString()   : "?") +
                        "  response=" +
                        (metaData["candidatesTokenCount"] != null ? metaData["candidatesTokenCount"].ToString() : "?"));
                }

                // Trim can leave an empty string, which GetSynthesizedAnswer treats as no
                // response.
                return sb.ToString().Trim();
            }
            catch (Exception ex)
            {
                System.Diagnostics.Debug.WriteLine(
                    "[AIRetrievalOrchestrator] Gemini call error: " + ex.Message);
                // The exception message is embedded in the returned answer text.
                return "Error calling language model: " + ex.Message;
            }
            finally
            {
                if (httpContent != null)
                    httpContent.Dispose();
            }
        }

        // ═════════════════════════════════════════════════════════════════════
        // Table detection — diagnostic only
        // ═════════════════════════════════════════════════════════════════════

        /// <summary>
        /// Detects classic pipe-delimited table patterns like <c>|---|</c> or <c>|x|x|</c>.
        /// This is a diagnostic check — a true result logs a warning indicating the synthesis
        /// prompt's instruction to avoid tables was not followed by the model.
        /// </summary>
        private static bool ContainsPipeTable(string text)
        {
            if (string.IsNullOrEmpty(text))
                return false;

            // Splitting on both Windows and Unix line endings lets each line be checked on its
            // own.
            string[] lines = text.Split(new string[] { "\r\n", "\n" }, StringSplitOptions.None);
            foreach (string line in lines)
            {
                // Any line with two or more pipe characters counts, so ordinary text like "a | b |
                // c" triggers it as well as markdown table rows.
                int pipeCount = 0;
                foreach (char c in line)
                    if (c == '|') pipeCount++;

                // 2 or more pipes on one line is a strong indicator of a table row.
                if (pipeCount >= 2)
                    return true;
            }
            // No line reached two pipes, including the case of text with no line breaks and at
            // most one pipe.
            return false;
        }

        // ═════════════════════════════════════════════════════════════════════
        // Diagnostic logging
        // ═════════════════════════════════════════════════════════════════════

        /// <summary>
        /// Emits a single structured diagnostic block after retrieval, naming:
        ///   - detected / resolved project numbers
        ///   - active detail flags
        ///   - per-section content status and doc counts (from docCounts dict)
        ///   - procurement and burn doc-count summaries
        ///   - evidence mapping status (Billing/Procurement/Burn)
        /// </summary>
        private static void LogDiagnostics(
            AIQueryIntent intent,
            string resolvedProjectNumber,
            AIContextPackage package,
            Dictionary<string, int> docCounts)
        {
            // The summary is built into one string and written with a single Debug.WriteLine,
            // keeping the block contiguous; like the other Debug.WriteLine calls, it is left out
            // of builds without the DEBUG symbol.
            StringBuilder sb = new StringBuilder();
            sb.AppendLine("[AIRetrievalOrchestrator] ── Retrieval Diagnostic Summary ─────────────────────");
            sb.AppendLine("  Project detected : " +
                          (intent.HasProjectScope
                              ? string.Join(", ", intent.ProjectNumbers.ToArray())
                              : "(none)"));
            sb.AppendLine("  Project resolved : " +
                          (resolvedProjectNumber ?? "FAILED"));

            // Flags are listed in this fixed order, independent of how the intent set them.
            List<string> flags = new List<string>();
            if (intent.NeedsBudgetDetail)   flags.Add("budget");
            if (intent.NeedsScheduleDetail) flags.Add("schedule");
            if (intent.NeedsTimeDetail)     flags.Add("time");
            if (intent.NeedsFinancialDetail) flags.Add("financial");
            if (intent.NeedsProcurementDetail) flags.Add("procurement");

            sb.AppendLine("  Detail flags     : " +
                          (flags.Count > 0 ? string.Join(", ", flags.ToArray()) : "(none)"));

            // HasContent is defined on AIContextSection; both this tally and the per-section
            // OK/empty lines depend on it.
            int withContent = 0;
            foreach (AIContextSection sec in package.Sections)
                if (sec.HasContent) withContent++;

            sb.AppendLine("  Sections         : " +
                          package.Sections.Count + " total, " +
                          withContent + " with content");

            foreach (AIContextSection sec in package.Sections)
            {
                sb.AppendLine("    " +
                              PadRight(sec.Label, 32) +
                              " [" + PadRight(sec.DocType, 22) + "] " +
                              (sec.HasContent ? "OK" : "empty"));
            }

            // The doc-count block is skipped when no builder recorded any doc type, for example a
            // general request whose intent listed none.
            if (docCounts.Count > 0)
            {
                sb.AppendLine("  Doc counts by doc_type:");
                
                // Special focus on procurement doc types
                int purchaseOrderCount = 0;
                int insertionOrderCount = 0;
                int broadcastOrderCount = 0;
                int projectBurnCount = 0;
                
                // TryGetValue leaves missing types at 0, so the total sums only what was queried;
                // for example 4 purchase, 0 insertion and 2 broadcast orders give 6.
                docCounts.TryGetValue("purchase_orders", out purchaseOrderCount);
                docCounts.TryGetValue("insertion_orders", out insertionOrderCount);
                docCounts.TryGetValue("broadcast_orders", out broadcastOrderCount);
                docCounts.TryGetValue("project_burn", out projectBurnCount);
                
                int totalProcurementCount = purchaseOrderCount + insertionOrderCount + broadcastOrderCount;
                
                foreach (KeyValuePair<string, int> kvp in docCounts)
                {
                    // Procurement and burn doc types are tagged in the per-type listing so they
                    // stand out in the log.
                    bool isProcurement = (kvp.Key == "purchase_orders" || 
                                         kvp.Key == "insertion_orders" || 
                                         kvp.Key == "broadcast_orders");
                    bool isBurn = (kvp.Key == "project_burn");
                    
                    string marker = isProcurement ? " [PROCUREMENT]" : (isBurn ? " [BURN]" : "");
                    sb.AppendLine("    " + PadRight(kvp.Key, 24) + " : " + kvp.Value + marker);
                }
                
                // Log procurement subtotal
                if (totalProcurementCount > 0)
                {
                    sb.AppendLine("  Procurement summary:");
                    if (purchaseOrderCount > 0)
                        sb.AppendLine("    purchase_orders       : " + purchaseOrderCount);
                    if (insertionOrderCount > 0)
                        sb.AppendLine("    insertion_orders       : " + insertionOrderCount);
                    if (broadcastOrderCount > 0)
                        sb.AppendLine("    broadcast_orders       : " + broadcastOrderCount);
                    sb.AppendLine("    TOTAL PROCUREMENT      : " + totalProcurementCount);
                }
                
                // Log burn doc count explicitly
                if (projectBurnCount > 0)
                {
                    sb.AppendLine("  Burn summary:");
                    sb.AppendLine("    project_burn           : " + projectBurnCount);
                }
            }

            // Evidence mapping status
            sb.AppendLine("  Evidence mapping status:");
            // Evidence flags are computed by AIContextPackage; the three per-order flags are
            // printed only when the overall procurement flag is true.
            sb.AppendLine("    hasBillingEvidence       : " + package.HasBillingEvidence);
            
            sb.AppendLine("    hasProcurementEvidence   : " + package.HasProcurementEvidence);
            if (package.HasProcurementEvidence)
            {
                sb.AppendLine("    ├─ hasPurchaseOrdersEvidence : " + package.HasPurchaseOrdersEvidence);
                sb.AppendLine("    ├─ hasInsertionOrdersEvidence: " + package.HasInsertionOrdersEvidence);
                sb.AppendLine("    └─ hasBroadcastOrdersEvidence: " + package.HasBroadcastOrdersEvidence);
            }
            
            sb.AppendLine("    hasProjectBurnEvidence   : " + package.HasProjectBurnEvidence);
            sb.Append("──────────────────────────────────────────────────────────────────────");

            System.Diagnostics.Debug.WriteLine(sb.ToString());
        }

        // ═════════════════════════════════════════════════════════════════════
        // Utilities
        // ═════════════════════════════════════════════════════════════════════

        private static string Truncate(string s, int max)
        {
            // Null or empty input gives an empty string; otherwise the first max characters are
            // kept with no ellipsis, e.g. Truncate("abcdef", 4) gives "abcd".
            if (string.IsNullOrEmpty(s)) return "";
            return s.Length <= max ? s : s.Substring(0, max);
        }

        private static string PadRight(string s, int width)
        {
            // Null becomes a string of spaces of the full width; longer strings come back
            // untouched, e.g. PadRight("schedule", 10) adds two spaces.
            if (s == null) s = "";
            return s.Length >= width ? s : s + new string(' ', width - s.Length);
        }
    }
}
