/*
 * Sends one prompt to the Gemini generateContent endpoint and returns the first candidate's text
 * along with the prompt and output token counts. Summarize builds the request body from nested
 * ASObject and list values and serializes it with the framework serializer. It posts the body
 * through HTTPService, then parses the reply with Newtonsoft into the GeminiResponse model. An
 * empty reply, a reply containing the 429 code text, or a parse failure is returned as message
 * text with zero token counts rather than thrown.
 */
using System;
using System.Collections.Generic;
using System.Configuration;
using Newtonsoft.Json;
using com.TheSilentGroup.Fluorine;
using GALTEVIO.Framework;
using GALTEVIO.Framework.Converters;


namespace GALTEVIO.FrameworkCS.Utility.AI
{
    public class GeminiClient
    {
        private readonly string _apiKey;
        private readonly WJsonSerializer _jsonSer;
        private readonly string _timeFormat = "yyyy'-'MM'-'dd'T'HH':'mm':'ssZ";

        public GeminiClient(string apiKey)
        {
            _apiKey = apiKey;
            _jsonSer = new WJsonSerializer();
        }

        /// <summary>
        /// The Response element holds either the model's text or a status message, and both have
        /// the same type. Every early return reports 0 input and 0 output tokens.
        /// </summary>
        public (string Response, int InputTokens, int OutputTokens) Summarize(string prompt)
        {
            // The AIGeminiBaseUrl app setting replaces the built-in base when it is present.
            // Because the model path is appended directly, a configured base must end with a
            // slash.
            string url = (ConfigurationManager.AppSettings["AIGeminiBaseUrl"] ?? "https://generativelanguage.googleapis.com/v1beta/models/") + "gemini-3.8-flash:generateContent?key=" + _apiKey;

            // 使用 Framework 的 HTTPService 和 ASObject 來發送 POST
            ASObject root = new ASObject();

            // The nesting built below produces {"contents":[{"parts":[{"text":prompt}]}]}, which
            // is a single turn with one text part.
            List<object> contents = new List<object>();
            ASObject contentObj = new ASObject();

            List<object> parts = new List<object>();
            ASObject textObj = new ASObject();
            textObj["text"] = prompt;
            parts.Add(textObj);
            contentObj["parts"] = parts;
            contents.Add(contentObj);

            root["contents"] = contents;

            // 序列化為 JSON 字符串
            string json = _jsonSer.SerializeASObject(root, _timeFormat);

            // 使用 HTTPService 發送 POST 請求
            string rawResponse = HTTPService.Send(url, json, HTTPService.HTTPMethod.HTTP_POST, "application/json") as string;

            // 檢查是否為空或為錯誤訊息
            if (string.IsNullOrWhiteSpace(rawResponse))
            {
                return ("Empty response from Gemini.", 0, 0);
            }

            // This is a plain substring test on the raw body, so it matches only when the JSON has
            // exactly one space after the colon. Other error bodies go on to parsing.
            if (rawResponse.Contains("\"code\": 429"))
            {
                return ("Rate limit exceeded. Please try again.", 0, 0);
            }

            // 使用強型別模型來解析 JSON 回應
            GeminiResponse resp = null;
            try
            {
                // An error body that still parses gives no candidates, so it falls through to the
                // "Summary unavailable." text.
                resp = JsonConvert.DeserializeObject<GeminiResponse>(rawResponse);
            }
            catch (Exception ex)
            {
                return ("Error parsing Gemini response: " + ex.Message, 0, 0);
            }

            // 取出文字內容
            string summary = "Summary unavailable.";
            // Each level is checked, so a missing or empty candidates, content or parts level
            // keeps the fallback text instead of throwing.
            if (resp != null
                && resp.candidates != null
                && resp.candidates.Count > 0
                && resp.candidates[0].content != null
                && resp.candidates[0].content.parts != null
                && resp.candidates[0].content.parts.Count > 0
                && !string.IsNullOrEmpty(resp.candidates[0].content.parts[0].text))
            {
                summary = resp.candidates[0].content.parts[0].text;
            }

            // 取出 token 使用量
            int inputTokens = 0;
            int outputTokens = 0;
            // If usageMetadata is absent, both counts stay 0. promptTokenCount is reported as
            // input and candidatesTokenCount as output.
            if (resp != null && resp.usageMetadata != null)
            {
                inputTokens = resp.usageMetadata.promptTokenCount;
                outputTokens = resp.usageMetadata.candidatesTokenCount;
            }

            return (summary, inputTokens, outputTokens);
        }
    }
}
