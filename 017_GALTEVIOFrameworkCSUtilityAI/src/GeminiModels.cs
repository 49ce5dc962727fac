/*
 * Newtonsoft-mapped classes for the generateContent request and response JSON, where each property
 * binds to the JSON field of the same name. GeminiClient deserializes GeminiResponse and reads
 * candidates[0].content.parts[0].text and usageMetadata from it.
 */
using System.Collections.Generic;
using Newtonsoft.Json;

namespace GALTEVIO.FrameworkCS.Utility.AI
{
    public class GeminiRequest
    {
        [JsonProperty("contents")]
        public List<GeminiContent> contents { get; set; }

        public GeminiRequest()
        {
            contents = new List<GeminiContent>();
        }
    }

    public class GeminiContent
    {
        [JsonProperty("parts")]
        public List<GeminiPart> parts { get; set; }

        public GeminiContent()
        {
            parts = new List<GeminiPart>();
        }
    }

    public class GeminiPart
    {
        [JsonProperty("text")]
        public string text { get; set; }
    }

    public class GeminiResponse
    {
        [JsonProperty("candidates")]
        public List<GeminiCandidate> candidates { get; set; }

        [JsonProperty("usageMetadata")]
        public GeminiUsage usageMetadata { get; set; }

        /// <summary>
        /// If the JSON has no candidates field, the list stays empty and non-null. An explicit JSON
        /// null still replaces it, which is why callers check for null.
        /// </summary>
        public GeminiResponse()
        {
            candidates = new List<GeminiCandidate>();
        }
    }

    public class GeminiCandidate
    {
        [JsonProperty("content")]
        public GeminiContent content { get; set; }
    }

    /// <summary>
    /// When usageMetadata lacks a field, the matching count stays at its default of 0.
    /// </summary>
    public class GeminiUsage
    {
        [JsonProperty("promptTokenCount")]
        public int promptTokenCount { get; set; }

        [JsonProperty("candidatesTokenCount")]
        public int candidatesTokenCount { get; set; }
    }
}
