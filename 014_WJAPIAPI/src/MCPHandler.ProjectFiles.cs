/*
 * Implements two MCP tool handlers and the assignedTo argument normalizer. ToolGetProjectFiles
 * runs spApiAIgetProjectFiles, turns the file rows into ASObjects and then tries to add a
 * downloadLink to each one through WebDAV. There are three link paths: DORLEMEX auth-ticket URLs,
 * Box file-ID lookups cached per folder, or a plain WebDAV path. ToolGetConversations runs
 * spApiAIGetConversations and threads the flat activity rows into root conversations with replies
 * arrays. Both handlers reset the parameters on d before adding their own, and both turn any
 * exception into a ToolErrorResult rather than throwing.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using com.TheSilentGroup.Fluorine;
using GALTEVIO.Framework;

namespace WJAPI.API {
	public partial class MCPHandler : APIBase {
		//TOOL: GetProjectFiles
		private string ToolGetProjectFiles(object id, ASObject args) {
			try {
				writeToLog("ToolGetProjectFiles: Method started");
				// OverrideBlank turns a missing key into a string, so the length check below
				// catches both an absent and an empty projectNumber.
				string projectNumber = u.OverrideBlank(((Hashtable)args)["projectNumber"]);
				writeToLog("ToolGetProjectFiles: Parameters - projectNumber='" + projectNumber + "'");

				if (projectNumber.Length == 0) {
					writeToLog("ToolGetProjectFiles: projectNumber is required");
					return ToolErrorResult(id, "projectNumber is required.");
				}

				// Parameters added by an earlier call would otherwise be sent along with this
				// procedure's three.
				d.RemoveParameters(false);
				d.AddParameter("@CompanyKey", companyKey, (short)SqlDbType.Int, (short)0);
				d.AddParameter("@UserKey", userKey, (short)SqlDbType.Int, (short)0);
				d.AddParameter("@ProjectNumber", projectNumber, (short)SqlDbType.VarChar, (short)0);

				writeToLog("ToolGetProjectFiles: Executing spApiAIgetProjectFiles");
				DataSet ds = d.ExecuteDataset("spApiAIgetProjectFiles");
				int tableCount = ds?.Tables.Count ?? 0;
				// A null DataSet and a DataSet with zero tables both give the same error result.
				if (ds == null || tableCount == 0) return ToolErrorResult(id, "No response from database.");

				DataTable firstTable = ds.Tables[0];
				// When the first table reports errors, the handler stops here and returns nothing
				// from the other tables.
				if (AItableErrorsExist(firstTable)) {
					string errorMsg = getCombinedErrorMessage("Project files query failed.");
					return ToolErrorResult(id, errorMsg);
				}

				bool hasErrorType = firstTable.Columns.Contains("errorType");
				// An errorType column marks the first table as warnings, so the data comes from
				// the second table when there is one. For example, with two tables and errorType
				// present, the files are Tables[1] and the warnings are Tables[0]. Without that
				// column, Tables[0] is the data.
				DataTable tableData = hasErrorType && tableCount > 1 ? ds.Tables[1] : firstTable;
				int returnRows = tableData?.Rows.Count ?? 0;
				writeToLog(string.Format("ToolGetProjectFiles: returned {0} files", returnRows));

				// Build file rows
				ArrayList files = (tableData != null && tableData.Rows.Count > 0)
					? McpGetRows(tableData, getKeyIgnoreList(tableData)) : new ArrayList();

				// Generate download links for file rows via WebDAV
				if (files.Count > 0) {
					object firstProjectKeyObj = tableData.Rows[0]["projectKey"];
					// The project key is read from the first row only and applied to the whole
					// list. A DBNull value gives 0, which skips every download link.
					int projectKey = firstProjectKeyObj != DBNull.Value ? Convert.ToInt32(firstProjectKeyObj) : 0;
					if (projectKey > 0) {
						try {
							WebDAVServerOptions webDAVServerOptions = dw.GetWebDAVServerOptions(companyKey, 0L);
							System.Web.HttpServerUtility httpServerUtility = System.Web.HttpContext.Current.Server;
							ASObject serverTreeObject = null;
							// The WebDAV object is built once for the project and reused for every
							// file row in the loop below.
							WebDAV webDAVFrameWork = new WebDAV(userKey, companyKey, ref httpServerUtility, ref serverTreeObject, projectKey, webDAVServerOptions.optionsString, 0L);
							bool isDORLEMEX = webDAVFrameWork.serverOptions != null && webDAVFrameWork.serverOptions.isDORLEMEX;
							bool isBox = webDAVFrameWork.serverOptions != null && webDAVFrameWork.serverOptions.isBox;
							// DORLEMEX needs the project/client node path prefix + an AuthTicket per file.
							// Box needs a per-file file-ID lookup via getFolderItems; cache results by path.
							Dictionary<string, Array> boxFolderItemsCache = new Dictionary<string, Array>(StringComparer.OrdinalIgnoreCase);
							string dorlemexBaseUrl = null, dorlemexPathPrefix = null;
							if (isDORLEMEX) {
								dorlemexBaseUrl = webDAVFrameWork.webDAVServerURL;
								if (!string.IsNullOrEmpty(dorlemexBaseUrl) && !dorlemexBaseUrl.EndsWith("/")) dorlemexBaseUrl += "/";
								// The DORLEMEX path is archive-or-active folder, then client node, then
								// project node, then the file path. The base URL is forced to end
								// in "/" so the pieces join cleanly.
								string dorlemexArchiveSegment = (webDAVFrameWork.filesArchived ? WebDAV.ARCHIVE_FOLDER : WebDAV.ACTIVE_FOLDER) + "/";
								string dorlemexClientNode = webDAVFrameWork.serverOptions.getClientNode(webDAVFrameWork.clientID, webDAVFrameWork.clientName);
								string dorlemexProjectNode = webDAVFrameWork.serverOptions.getProjectNode(webDAVFrameWork.projectNumber, webDAVFrameWork.projectName);
								// The three pieces are joined with no separator added between the
								// client node and the project node, so they are used exactly as
								// getClientNode and getProjectNode return them.
								dorlemexPathPrefix = dorlemexArchiveSegment + dorlemexClientNode + dorlemexProjectNode;
							}
							for (int i = 0; i < files.Count; i++) {
								ASObject fileRow = (ASObject)files[i];
								string folderPath = u.OverrideBlank(((Hashtable)fileRow)["path"]);
								string fileName = u.OverrideBlank(((Hashtable)fileRow)["fileName"]);
								// For example, path "Docs" and fileName "a.pdf" give "Docs/a.pdf",
								// while a blank path gives just "a.pdf".
								string webDavPath = folderPath.Length > 0 ? folderPath + "/" + fileName : fileName;
								if (isDORLEMEX) {
									string relativePath = dorlemexPathPrefix + webDavPath;
									// The ticket has no expiry and is scoped to the same relative
									// path that appears in the link, and it is appended as the "a"
									// query value.
									string authTicket = u.getAuthTicket(userKey, companyKey, "webdav", AuthTicket.NO_EXPIRY, relativePath, u.getLegacyAuthToken(userKey, companyKey, 5L, relativePath));
									((Hashtable)fileRow)["downloadLink"] = dorlemexBaseUrl + relativePath + "?a=" + authTicket;
								} else if (isBox) {
									Array folderItems;
									// Files in the same folder share one getFolderItems call, and
									// paths that differ only in letter case hit the same cache
									// entry.
									if (!boxFolderItemsCache.TryGetValue(folderPath, out folderItems)) {
										try {
											folderItems = webDAVFrameWork.getFolderItems(folderPath);
										} catch (Exception boxEx) {
											writeToLog("ToolGetProjectFiles: Box getFolderItems error for path '" + folderPath + "' - " + boxEx.Message);
											// A failed lookup is cached as an empty array, so
											// later files in that folder skip the call and simply
											// get no link.
											folderItems = new object[0];
										}
										boxFolderItemsCache[folderPath] = folderItems;
									}
									string fileID = "";
									if (folderItems != null) {
										foreach (object folderItem in folderItems) {
											ASObject folderItemAS = folderItem as ASObject;
											if (folderItemAS == null) continue;
											// Only entries whose Type is "resource" can match, so
											// a folder with the same name as the file is ignored.
											if (u.OverrideBlank(((Hashtable)folderItemAS)["Type"]) != "resource") continue;
											if (!string.Equals(u.OverrideBlank(((Hashtable)folderItemAS)["Name"]), fileName, StringComparison.OrdinalIgnoreCase)) continue;
											// The first case-insensitive name match wins and the
											// search stops.
											fileID = u.OverrideBlank(((Hashtable)folderItemAS)["ID"]);
											break;
										}
									}
									if (fileID.Length > 0) {
										((Hashtable)fileRow)["downloadLink"] = webDAVFrameWork.getDownloadLink(fileID);
									} else {
										// The row is still returned, just without a downloadLink
										// key.
										writeToLog("ToolGetProjectFiles: could not resolve Box file ID for '" + webDavPath + "'");
									}
								} else {
									((Hashtable)fileRow)["downloadLink"] = webDAVFrameWork.getDownloadLink(webDAVFrameWork.setPath(webDavPath));
								}
							}
						} catch (Exception wdEx) {
							// This catch covers the whole loop, so a failure partway through keeps
							// the links already set and leaves the later rows without one.
							writeToLog("ToolGetProjectFiles: WebDAV download link error - " + wdEx.Message);
							//Download links are best-effort. Files are still returned without links.
						}
					}
				}

				ASObject toolDataObject = new ASObject();
				// Warnings are added only when the first table is the warnings table and actually
				// has rows.
				if (hasErrorType && firstTable.Rows.Count > 0) toolDataObject.Add("warnings", McpGetRows(firstTable));
				toolDataObject.Add("files", files);

				// Build display reference for path/subfolder grouping
#pragma warning disable CS0618
				var displayReference = new ASObject();
				// These hints ask the client to group files by path and list the newest first
				// within each folder.
				displayReference.Add("layout", "list");
				displayReference.Add("groupBy", "path");
				displayReference.Add("sortBy", "lastModified");
				displayReference.Add("sortOrder", "desc");
				displayReference.Add("groupHeader", "Show the folder path as a level-3 heading. Use 'Root Folder' for blank/empty paths.");
				displayReference.Add("instructions", "Render project files grouped by folder path. Show each folder as a level-3 heading (use 'Root Folder' for files in the project root). Under each folder, list files as a bulleted list showing: fileName (bold), lastModified date/time, and lastModifiedName (if available). If downloadLink is present, make the fileName a clickable hyperlink using the downloadLink value. If description is present, show it in italics below the file name. Sort files within each folder by lastModified (most recent first). If no files are found, say 'No files found for this project or you do not have access to any files.'");
#pragma warning restore CS0618

				writeToLog(string.Format("ToolGetProjectFiles: Returning {0} files", returnRows));
				// The tool returns files even when no links could be built.
				return ToolSuccessResult(id, toolDataObject, "Project files retrieved successfully.", displayReference);
			} catch (Exception ex) {
				writeToLog("ToolGetProjectFiles: Exception - " + ex.GetType().Name + ": " + ex.Message);
				writeToLog("ToolGetProjectFiles: StackTrace - " + ex.StackTrace);
				// The exception message is passed through to the caller's error result.
				return ToolErrorResult(id, "Internal error: " + ex.Message);
			}
		}

		//TOOL: GetConversations
		//Returns activity/conversation history linked to an entity, threaded into root
		//conversations with their replies.
		private string ToolGetConversations(object id, ASObject args) {
			try {
				writeToLog("ToolGetConversations: Method started");
				string entity = u.OverrideBlank(((Hashtable)args)["entity"]);
				string entityIDstr = u.OverrideBlank(((Hashtable)args)["entityID"]);
				string startDate = u.OverrideBlank(((Hashtable)args)["startDate"]);
				string endDate = u.OverrideBlank(((Hashtable)args)["endDate"]);
				// A blank or missing maxRows becomes 500 before being cast to int.
				int maxRows = (int)u.OverrideBlank(((Hashtable)args)["maxRows"], (long)500, "");
				writeToLog(string.Format(
					"ToolGetConversations: entity='{0}', entityID='{1}', startDate='{2}', endDate='{3}', maxRows={4}",
					entity, entityIDstr, startDate, endDate, maxRows));

				// entity and entityID are both required, and the database query runs only when
				// both are present.
				if (entity.Length == 0) return ToolErrorResult(id, "entity is required (Project, Opportunity, Company, Campaign, Voucher, Invoice, Contact, or User).");
				if (entityIDstr.Length == 0) return ToolErrorResult(id, "entityID is required.");

				d.RemoveParameters(false);
				d.AddParameter("@CompanyKey", companyKey, (short)0, (short)0);
				d.AddParameter("@UserKey", userKey, (short)0, (short)0);
				d.AddParameter("@Entity", entity, (short)0, (short)0);
				d.AddParameter("@EntityID", entityIDstr, (short)0, (short)0);
				// The date filters are sent only when given, so an absent date leaves the
				// procedure to handle that side of the window.
				if (startDate.Length > 0) d.AddParameter("@StartDate", startDate, (short)0, (short)0);
				if (endDate.Length > 0) d.AddParameter("@EndDate", endDate, (short)0, (short)0);
				// maxRows is passed as a long, matching the type OverrideBlank produced it as.
				d.AddParameter("@MaxRows", (long)maxRows, (short)0, (short)0);

				writeToLog("ToolGetConversations: Executing spApiAIGetConversations");
				DataSet ds = d.ExecuteDataset("spApiAIGetConversations");
				int tableCount = ds?.Tables.Count ?? 0;
				if (ds == null || tableCount == 0) return ToolErrorResult(id, "No response from database.");

				DataTable firstTable = ds.Tables[0];
				if (AItableErrorsExist(firstTable)) {
					string errorMsg = getCombinedErrorMessage("Conversations query failed.");
					writeToLog("ToolGetConversations: Error returned - " + errorMsg);
					return ToolErrorResult(id, errorMsg);
				}

				bool hasErrorType = firstTable.Columns.Contains("errorType");
				DataTable tableData = hasErrorType && tableCount > 1 ? ds.Tables[1] : firstTable;
				int returnRows = tableData?.Rows.Count ?? 0;
				writeToLog(string.Format("ToolGetConversations: returned {0} rows", returnRows));

				ASObject toolDataObject = new ASObject();
				// This warnings step works the same way as in ToolGetProjectFiles and runs before
				// any threading.
				if (hasErrorType && firstTable.Rows.Count > 0) toolDataObject.Add("warnings", McpGetRows(firstTable));

				// Build flat rows (tableData == null/0 rows => empty list)
				ArrayList flatRows = (tableData != null && tableData.Rows.Count > 0)
					? McpGetRows(tableData, new ArrayList { "parentactivitykey", "rootactivitykey" })
					: new ArrayList();

				//Thread the flat activity rows into a conversation tree using ActivityKey ->
				//ParentActivityKey, with RootActivityKey as a fallback anchor. Rows are already
				//ordered most-recent-first by the sproc, so the outer list stays newest-first.
				ArrayList threads = new ArrayList();
				// This map is keyed by ActivityKey and holds only root conversations, because only
				// the first pass adds to it.
				Dictionary<long, ASObject> byActivityKey = new Dictionary<long, ASObject>();

				for (int i = 0; i < flatRows.Count; i++) {
					// The key columns are read from tableData.Rows[i] rather than from the output
					// row, because the flat rows drop them. The index must line up one-to-one with
					// flatRows for this to work.
					long parentKey = u.OverrideBlank(tableData.Rows[i]["ParentActivityKey"], (long)0, "");
					if (parentKey != (long)0) continue; //replies get attached below
					ASObject convo = (ASObject)flatRows[i];
					((Hashtable)convo).Add("replies", new ArrayList());
					// Each root gets an empty replies list before any reply is attached, so the
					// second pass can always cast it to ArrayList.
					byActivityKey[Convert.ToInt64(tableData.Rows[i]["ActivityKey"])] = convo;
					threads.Add(convo);
				}
				//Walk in reverse so replies keep chronological order
				for (int i = flatRows.Count - 1; i >= 0; i--) {
					// The rows arrive newest first, so walking backwards adds each root's replies
					// oldest first.
					long parentKey = u.OverrideBlank(tableData.Rows[i]["ParentActivityKey"], (long)0, "");
					if (parentKey == (long)0) continue; //roots already placed above
					ASObject row = (ASObject)flatRows[i];
					long rootKey = u.OverrideBlank(tableData.Rows[i]["RootActivityKey"], (long)0, "");
					ASObject parent;
					// RootActivityKey is tried before ParentActivityKey, so nested replies are
					// placed flat under their root. For example, if root 1 has reply 2 and reply 3
					// answers 2, both 2 and 3 land in root 1's replies.
					if (byActivityKey.TryGetValue(rootKey, out parent) || byActivityKey.TryGetValue(parentKey, out parent)) {
						((ArrayList)((Hashtable)parent)["replies"]).Add(row);
					} else {
						((Hashtable)row).Add("replies", new ArrayList());
						// Orphans are appended after all the roots, and because of the reverse
						// walk they appear oldest first among themselves.
						threads.Add(row); //orphan reply whose root fell outside the date window / truncation
					}
				}

				toolDataObject.Add("conversations", threads);

				var displayReference = makeListDisplay("subject",
					"Render conversations as a threaded email-style list, most recent thread first.",
					new object[0],
					new object[0],
					"Each item in conversations[] is a root conversation (or a reply whose root fell outside the date window). Render it like an email: bold subject heading, createdByName (with createdByEmail) as the sender, activityDate as the sent date, notes as the body. Its replies[] array holds the responses, oldest first — indent each under the root, same email format (sender, date, body). Root conversations are already ordered newest first; keep that order. If conversations is empty, say 'No conversations found matching the criteria.'");

				// The thread count can be smaller than the row count, because replies are counted
				// in the total but are not threads of their own.
				string returnMessage = returnRows > 0
					? string.Format("Retrieved {0} conversation thread(s) ({1} message(s) total).", threads.Count, returnRows)
					: "No conversations found.";
				writeToLog(string.Format("ToolGetConversations: Returning {0} threads / {1} messages", threads.Count, returnRows));
				return ToolSuccessResult(id, toolDataObject, returnMessage, displayReference);
			} catch (Exception ex) {
				writeToLog("ToolGetConversations: Exception - " + ex.GetType().Name + ": " + ex.Message);
				writeToLog("ToolGetConversations: StackTrace - " + ex.StackTrace);
				return ToolErrorResult(id, "Internal error: " + ex.Message);
			}
		}
	}

	public partial class MCPHandler {
		//Normalizes the assignedTo argument to an array of {"group":..} / {"user":..} objects.
		//Clients may send it as an array, a single object literal, a serialized array literal,
		//or a plain comma-separated list of user names.
		private object mcpNormalizeAssignedTo(object raw) {
			var asString = raw as string;
			if (asString != null) {
				// Only string input is trimmed and parsed here. Arrays and objects skip this block
				// and go to the checks further down.
				asString = asString.Trim();
				if (asString.Length == 0) return null;
				// A single object literal is only bracketed and returned as a string. It is not
				// parsed.
				if (asString.StartsWith("{")) return "[" + asString + "]"; //single {"group":..}/{"user":..} passes through
				if (!asString.StartsWith("[")) {
					//Plain comma-separated user name(s)
					var users = new ArrayList();
					// For example, "ann, bob," gives two user objects, and the empty entry after
					// the trailing comma is skipped.
					foreach (string userName in asString.Split(','))
						if (userName.Trim().Length > 0) users.Add(mcpUserAssignment(userName));
					// A string made only of commas or spaces returns null, the same as an empty
					// string.
					return users.Count > 0 ? users : null;
				}
				try {
					//A serialized array literal deserializes to a {"array":...} wrap; unwrap it
					var parsed = jsonSer.DeserializeObject(asString);
					// parsed is read like a dictionary, so only the "array" wrap counts as a list.
					// Any other parsed object returns the original string.
					if (parsed == null || !parsed.ContainsKey("array")) return asString; //not a recognized shape: pass through, existing behavior
					raw = parsed["array"];
				} catch (Exception) {
					return asString; //not valid JSON either: pass through, existing behavior
				}
			}
			// A string here can only come from the unwrapped "array" value, because plain string
			// input has already returned above.
			if (raw is string || raw is IDictionary) return raw; //already a single object literal
			var enumerable = raw as System.Collections.IEnumerable;
			if (enumerable == null) return raw; //leave other kinds alone, existing behavior
			var result = new ArrayList();
			// Unlike the comma path, this loop can return an empty list instead of null when every
			// entry is blank.
			foreach (object row in enumerable) {
				var rowStr = row as string;
				if (rowStr != null) {
					if (rowStr.Trim().Length > 0) result.Add(mcpUserAssignment(rowStr));
				} else {
					// Items that are not strings, such as group or user objects, are kept exactly
					// as received.
					result.Add(row);
				}
			}
			return result;
		}

		//Wraps a user name in the {"user":..} assignment shape.
		private static ASObject mcpUserAssignment(string name) {
			var a = new ASObject();
			// The trim here means the names from both callers are stored without surrounding
			// spaces.
			a.Add("user", name.Trim());
			return a;
		}
	}
}
