// Plain stand-in for the AI activity summary (Brain, which hands an activity's conversation to Google's Gemini,
// a remote AI service; no part holds it and the service cannot be reached here): every summary request is
// answered with an error, so callers take their error path.
using com.TheSilentGroup.Fluorine;
using GALTEVIO.Framework;

namespace MELVOTRO.Modules.JaldeLio
{
    public class Brain : RemoteObjectHandler
    {
        public ASObject geminiSummarizeActivity(RemoteObjectRequest rom, bool internalCall)
        {
            appendError("The AI summary service is not available here.");
            return response;
        }
    }
}
