/*
 * Formats one event in the server-sent-events wire format: an id line, an event line, one or more
 * data lines and a blank line ending the event. The text is built once in the constructor and kept
 * in Message, ready for SSEClient to write.
 */
using System;
using System.Collections.Concurrent;
using System.Text.Json;
using HttpResponse = System.Web.HttpResponse;
using HttpRequest = System.Web.HttpRequest;
using HttpContext = System.Web.HttpContext;


namespace GALTEVIO.ServerSentEvents
{
    public class ServerSentEvent
    {

        public string Id { get; }
        public string Type { get; }
        public string Data { get; }
        public string Message { get; }

        /// <summary>
        /// When no id is given, the current local time as a file-time number is used. Line breaks
        /// are unified to "\n" and each line gets its own "data:" prefix, so "a\r\nb" becomes
        /// "data:a\ndata:b". Null data gives an empty data line.
        /// </summary>
        public ServerSentEvent(string data, string type = "", string id = "")
        {
            Id = string.IsNullOrEmpty(id) ? Convert.ToString(DateTime.Now.ToFileTime()) : id;
            Type = type;
            Data = data;
            Message = $"id:{Id}\nevent:{Type}\ndata:{Data?.Replace("\r\n", "\n").Replace("\r", "\n").Replace("\n", "\ndata:")}\n\n";
        }

        /// <summary>
        /// The object is serialized to JSON without indentation; line breaks inside strings are
        /// escaped, so the result fits on one data line.
        /// </summary>
        public ServerSentEvent(object data, string type = "", string id = "")
        {
            Id = string.IsNullOrEmpty(id) ? Convert.ToString(DateTime.Now.ToFileTime()) : id;
            Type = type;
            Data = System.Text.Json.JsonSerializer.Serialize(data);
            Message = $"id:{Id}\nevent:{Type}\ndata:{Data}\n\n";
        }
    }
}
