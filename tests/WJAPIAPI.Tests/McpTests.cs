/*
 * Drives the MCP JSON-RPC endpoint by placing a request envelope in parms, calling its post
 * handler and reading the reply text from the non-public pollingData field. The tests cover the
 * initialize handshake, the check of the jsonrpc version, the silent initialized notification, and
 * tool calls whose arguments are refused before any database work. The codes -32600, -32601 and
 * -32602 are JSON-RPC's invalid request, method not found and invalid params errors.
 */
using System;
using System.Web;
using com.TheSilentGroup.Fluorine;
using WJAPI.API;
using Xunit;

namespace WJAPIAPI.Tests
{
    [Collection("web context")]
    public class McpTests : IDisposable
    {
        public void Dispose() => HttpContext.Current = null;

        /// <summary>
        /// id 9 must come back in the reply; jsonrpc defaults to 2.0, and passing another version
        /// tests the invalid request path.
        /// </summary>
        private static string Post(string method, ASObject prms = null, string jsonrpc = "2.0")
        {
            var envelope = new ASObject { ["jsonrpc"] = jsonrpc, ["id"] = 9, ["method"] = method, ["params"] = prms };
            var mcp = Endpoint.Ready(new MCPHandler("api/beta1/mcp"), ApiRequest.Plain("api/beta1/mcp"), envelope);
            mcp.postHandler();
            return (string)Endpoint.Field(mcp, "pollingData");
        }

        /// <summary>
        /// Wraps a tool name and its arguments as the params of a tools/call request.
        /// </summary>
        private static string Call(string tool, ASObject args) => Post("tools/call", new ASObject { ["name"] = tool, ["arguments"] = args });

        [Fact]
        public void Initialize_AnswersProtocolAndServer()
        {
            string reply = Post("initialize", new ASObject());
            Assert.Contains("\"id\":9", reply);
            Assert.Contains("\"protocolVersion\":\"2024-11-05\"", reply);
            Assert.Contains("\"serverInfo\":{", reply);
            Assert.Contains("\"tools\":{}", reply);
            Assert.Contains("\"code\":-32600", Post("initialize", new ASObject(), "1.0"));
            // The client's notification after initialize gets no reply.
            Assert.Equal("", Post("notifications/initialized"));
        }

        [Fact]
        public void ToolsCall_ArgumentsCheckedBeforeTheDatabase()
        {
            // An unaccepted riskType gives a tool result flagged isError, not a protocol error.
            string risk = Call("get_projects_at_risk", new ASObject { ["riskType"] = "late" });
            Assert.Contains("\"isError\":true", risk);
            Assert.Contains("riskType is required and must be one of", risk);

            string client = Call("update_client", new ASObject());
            Assert.Contains("\"isError\":true", client);
            Assert.Contains("companyName or companyKey is required.", client);

            Assert.Contains("\"code\":-32601", Call("no_such_tool", new ASObject()));
            // tools/call with no params at all is refused as invalid params.
            Assert.Contains("\"code\":-32602", Post("tools/call"));
        }
    }
}
