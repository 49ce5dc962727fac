// AI activity summary: loads an activity's conversation thread (sptActivityGetThread, as 016's CM.Activity and
// ActivityCore load it) and hands it to Gemini through 017's GeminiClient, whose address is the AIGeminiBaseUrl
// setting and whose key is the GEMINI_API_KEY variable (as 017's AnswerGenerator reads it).
using System;
using System.Data;
using System.Text;
using com.TheSilentGroup.Fluorine;
using GALTEVIO.Framework;
using GALTEVIO.FrameworkCS.Utility.AI;

namespace MELVOTRO.Modules.JaldeLio
{
    public class Brain : RemoteObjectHandler
    {
        /// <summary>
        /// Answers data.summary in plain text under the headings Key Themes, Decisions Made and Open Questions,
        /// which the conversation_summary e-mail template splits on. An internal caller has checked access to
        /// the activity already; any other caller is checked here.
        /// </summary>
        public ASObject geminiSummarizeActivity(RemoteObjectRequest rom, bool internalCall)
        {
            if (!initRequest(rom))
                return response;

            long activityKey = u.OverrideBlank(parms["activityKey"], 0L, "");
            if (!internalCall && !checkAccess("tActivity", activityKey))
                return setResponseAccessDenied();

            d.RemoveParameters(false);
            d.AddParameter("@ActivityKey", activityKey, 0, 0);
            d.AddParameter("@UserKey", userKey, 0, 0);
            DataTable thread = d.ExecuteDataTable("sptActivityGetThread");
            if (thread == null || thread.Rows.Count == 0)
            {
                appendError("The activity was not found.");
                return setResponse();
            }

            StringBuilder prompt = new StringBuilder();
            prompt.AppendLine("Summarize the conversation below. Answer in plain text without Markdown, in exactly three sections,");
            prompt.AppendLine("each starting with its heading on a line of its own, in this order:");
            prompt.AppendLine("Key Themes:");
            prompt.AppendLine("Decisions Made:");
            prompt.AppendLine("Open Questions:");
            prompt.AppendLine("Do not use these three headings anywhere else in the text. Write \"None\" under a heading with nothing to say.");
            prompt.AppendLine();
            prompt.AppendLine("Conversation:");
            foreach (DataRow row in thread.Rows)
            {
                // A private entry is seen only by its assignee and originator, as in ActivityCore's diary.
                if (u.OverrideNull(row["Private"], 0L) == 1 && userKey != u.OverrideBlank(row["AssignedUserKey"], 0L, "")
                    && userKey != u.OverrideBlank(row["OriginatorUserKey"], 0L, ""))
                    continue;
                prompt.AppendLine("---");
                prompt.AppendLine(u.OverrideBlank(row["Subject"], ""));
                prompt.AppendLine(u.OverrideBlank(row["Notes"], ""));
            }

            try
            {
                var (summary, inputTokens, outputTokens) = new GeminiClient(Environment.GetEnvironmentVariable("GEMINI_API_KEY")).Summarize(prompt.ToString());
                // GeminiClient answers every failure as a message with both token counts at zero.
                if (inputTokens == 0 && outputTokens == 0)
                    appendError(summary);
                else
                    data["summary"] = summary;
            }
            catch (Exception ex)
            {
                appendError(ex.Message);
            }

            return setResponse();
        }
    }
}
