/*
 * Handles MCP JSON-RPC posts: the first element of the parsed body array is read as the envelope,
 * checked for an access-denied flag and for version "2.0", then dispatched by its method name.
 * Every outcome, including errors and exceptions, is stored as a string in pollingData instead of
 * being returned. The initialize, tools/list and tools/call handlers build their replies through
 * McpResult and McpError.
 */
using System;
using System.Collections;
using System.Web;
using com.TheSilentGroup.Fluorine;
using GALTEVIO;
using GALTEVIO.Framework;

namespace WJAPI.API
{
	/// <summary>Model Context Protocol (MCP) 2024-11-05 server for Workamajig.
	/// Answers JSON-RPC 2.0 requests sent by HTTP POST.</summary>
	public partial class MCPHandler : APIBase
	{
		/// <summary>Handle JSON-RPC 2.0 requests posted to the MCP endpoint.</summary>
		public override void postHandler()
		{
			// Set before the try block, so it holds on every path, including the early error
			// returns.
			isPolling = true;

			try
			{
				writeToLog("MCPHandler.postHandler: Request received");

				if (parms == null || parms["array"] == null)
				{
					writeToLog("MCPHandler.postHandler: Parse error - empty body");
					pollingData = McpError(null, -32700, "Parse error — empty body");
					return;
				}

				// Only the first element of the posted array is handled as the envelope; any later
				// elements are ignored.
				dynamic envelope = ((IList)parms["array"])[0];

				// The as bool? == true test treats a missing or non-boolean item as allowed, and
				// it runs before version validation, so a denied caller gets this error even for a
				// malformed request.
				if (System.Web.HttpContext.Current?.Items["MCPAccessDenied"] as bool? == true)
				{
					object deniedId = envelope != null ? envelope["id"] : null;
					writeToLog("MCPHandler.postHandler: EnableAPIMCPUse not set for userKey=" + userKey);
					pollingData = McpError(deniedId, -32603, "access denied - API/MCP access is not enabled for this user");
					return;
				}

				string jsonrpc = u.OverrideBlank(envelope["jsonrpc"]);
				string method = u.OverrideBlank(envelope["method"]);
				object id = envelope["id"];
				dynamic prms = envelope["params"];

				writeToLog(string.Format("MCPHandler.postHandler: jsonrpc={0}, method={1}, id={2}", jsonrpc, method, id));

				if (jsonrpc != "2.0")
				{
					writeToLog("MCPHandler.postHandler: Invalid jsonrpc version");
					pollingData = McpError(id, -32600, "Invalid Request — jsonrpc must be \"2.0\"");
					return;
				}

				// Matching is exact and case-sensitive, so an absent method reaches the default
				// branch as "Method not found".
				switch (method)
				{
					case "initialize":
						writeToLog("MCPHandler.postHandler: Dispatching to HandleInitialize");
						pollingData = HandleInitialize(id, prms);
						break;
					case "initialized":
					case "notifications/initialized":
						writeToLog("MCPHandler.postHandler: Notification 'initialized' received");
						// Notification (no id) — emit nothing per JSON-RPC 2.0
						pollingData = "";
						break;
					case "ping":
						writeToLog("MCPHandler.postHandler: Ping received");
						pollingData = McpResult(id, new ASObject());
						break;
					case "tools/list":
						writeToLog("MCPHandler.postHandler: Dispatching to HandleToolsList");
						pollingData = HandleToolsList(id);
						break;
					case "tools/call":
						writeToLog("MCPHandler.postHandler: Dispatching to HandleToolsCall");
						pollingData = HandleToolsCall(id, prms);
						break;
					default:
						writeToLog("MCPHandler.postHandler: Unknown method: " + method);
						pollingData = McpError(id, -32601, "Method not found: " + method);
						break;
				}

				writeToLog("MCPHandler.postHandler: Request completed successfully");
			}
			catch (Exception ex)
			{
				writeToLog("MCPHandler.postHandler: Exception - " + ex.GetType().Name + ": " + ex.Message);
				writeToLog("MCPHandler.postHandler: StackTrace - " + ex.StackTrace);
				// The id is null here because the exception may come before the envelope was read.
				pollingData = McpError(null, -32603, "Internal error: " + ex.Message);
			}
		}

		// ---------------------------------------------------------------------
		// initialize
		// ---------------------------------------------------------------------
		private string HandleInitialize(object id, object prms)
		{
			ASObject serverInfo = new ASObject();
			serverInfo.Add("name", SERVER_NAME);
			serverInfo.Add("version", SERVER_VERSION);

			ASObject tools = new ASObject();
			ASObject toolsObj = new ASObject();
			tools.Add("tools", toolsObj);

			// The prms argument is not read, and capabilities becomes {"tools": {}}, which
			// advertises tool support with no further options.
			ASObject result = new ASObject();
			result.Add("protocolVersion", PROTOCOL_VERSION);
			result.Add("capabilities", tools);
			result.Add("serverInfo", serverInfo);

			return McpResult(id, result);
		}
	}
}
