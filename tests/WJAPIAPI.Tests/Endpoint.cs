using System;
using System.Collections;
using System.Reflection;
using System.Web;
using com.TheSilentGroup.Fluorine;
using WJAPI.API;

namespace WJAPIAPI.Tests
{
    /// <summary>
    /// An endpoint as 016's HttpHandler hands it on (keys, context, tokens) and as processRequest
    /// readies it (result lists, body as "array"). processRequest itself first writes the API log
    /// to SQL Server, which does not run here, so the tests start at the handler it dispatches to.
    /// </summary>
    internal static class Endpoint
    {
        private const BindingFlags Any = BindingFlags.Instance | BindingFlags.Static | BindingFlags.Public | BindingFlags.NonPublic;

        public static T Ready<T>(T endpoint, HttpContext context, params object[] rows) where T : APIBase
        {
            endpoint.guid = Guid.NewGuid().ToString();
            endpoint.userKey = 42;
            endpoint.companyKey = 7;
            endpoint.context = context;
            endpoint.request = context.Request;
            endpoint.response = context.Response;
            endpoint.ip = "127.0.0.1";
            foreach (string list in new[] { "errors", "success", "failure" })
                typeof(APIBase).GetField(list, Any).SetValue(endpoint, new ArrayList());
            endpoint.data = new ASObject();
            if (rows.Length > 0)
                endpoint.parms = new ASObject { ["array"] = rows };
            return endpoint;
        }

        public static string Errors(APIBase endpoint)
        {
            var text = new System.Text.StringBuilder();
            foreach (Hashtable error in (ArrayList)typeof(APIBase).GetField("errors", Any).GetValue(endpoint))
                foreach (DictionaryEntry entry in error)
                    text.Append(entry.Key).Append('=').Append(entry.Value is Array a ? string.Join(";", ToStrings(a)) : entry.Value).Append('\n');
            return text.ToString();
        }

        private static string[] ToStrings(Array a)
        {
            var s = new string[a.Length];
            for (int i = 0; i < a.Length; i++) s[i] = a.GetValue(i) is Hashtable h ? string.Join(",", ToStrings(new ArrayList(h.Values).ToArray())) : Convert.ToString(a.GetValue(i));
            return s;
        }

        public static object Field(object target, string name) => typeof(APIBase).GetField(name, Any).GetValue(target);

        public static object Call(Type type, string method, object target, params object[] args) => type.GetMethod(method, Any).Invoke(target, args);
    }
}
