/*
 * Keeps one process-wide registry of connected server-sent-event clients and pushes events to
 * them. The first read of Instance builds it: it reads the highest queue key from the database,
 * then starts two loops that wait 30 seconds before their first pass. One sends a heartbeat to
 * every client every 10 seconds. The other polls the database queue every 5 seconds for rows after
 * that key and sends each row's message to the group named by the row's company key.
 * RegisterClient authenticates a request, writes handshake events and files the client in the flat
 * registry and its company group; SendAsync drops disconnected clients from both.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Data;
using System.Dynamic;
using System.Linq;
using System.Text.Json;
using System.Threading;
using System.Threading.Tasks;
using System.Web;

namespace GALTEVIO.ServerSentEvents
{
    public sealed class SSEService
    {
        Utilities u = new Utilities();
        readonly DAL d = new DAL();
        /// <summary>
        /// Lazy with a factory and no mode argument is thread-safe, so concurrent first reads of
        /// Instance run the constructor once; if the constructor throws, Lazy caches that exception
        /// and rethrows it on every later read.
        /// </summary>
        static readonly Lazy<SSEService> Instancelock = new Lazy<SSEService>(() => new SSEService());
        /// <summary>
        /// Every registered client, keyed by its Id; an empty group name in GetClients means this
        /// whole set.
        /// </summary>
        readonly ConcurrentDictionary<Guid, SSEClient> _clients = new ConcurrentDictionary<Guid, SSEClient>();
        /// <summary>
        /// Group name to the clients in that group; RegisterClient uses the client's CompanyID as
        /// the name, and removals here take clients out of groups but leave the group entries in
        /// place, even when empty.
        /// </summary>
        readonly ConcurrentDictionary<string, ConcurrentDictionary<Guid, SSEClient>> _groups = new ConcurrentDictionary<string, ConcurrentDictionary<Guid, SSEClient>>();
        static readonly IReadOnlyCollection<SSEClient> _emptyGroup = new SSEClient[0];

        /// <summary>
        /// {0} is the event name and {1} the UTC time, as in the heartbeat and the Hello and Ready
        /// handshakes.
        /// </summary>
        private const string SYSTEM_MESSAGE_FORMAT = "GALTEVIO.ServerSentEvents.{0} ({1} UTC)";
        /// <summary>
        /// {0} event name, {1} group name, {2} a label, {3} a space-separated list, {4} the UTC
        /// time.
        /// </summary>
        private const string SYSTEM_HANDSHAKE_FORMAT = "GALTEVIO.ServerSentEvents.{0} CompanyKey {1} {2} {3} ({4} UTC)";

        /// <summary>
        /// Highest queue key already handled; the poll loop passes it to sptRTNQueueGet and moves
        /// it forward row by row.
        /// </summary>
        private Int64 _rtnQueueKey = 0;

        public static SSEService Instance
        {
            get
            {
                return Instancelock.Value;
            }
        }
        /// <summary>
        /// The token source lives only in this constructor and nothing cancels it, so both loops
        /// run for the life of the process.
        /// </summary>
        private SSEService()
        {
            CancellationTokenSource cts = new CancellationTokenSource();
            var stoppingToken = cts.Token;
            // Runs synchronously first, so the poll loop starts with the key read from the
            // database; a DBNull RTNQueueKey makes Convert.ToInt64 throw and construction fails.
            SetMaxKeys();
            // Neither loop is awaited: each runs until its first Task.Delay and returns, and after
            // ConfigureAwait(false) the loops carry on on thread-pool threads.
            ExecuteHeartbeatAsync(stoppingToken);
            ExecutePollDBAsync(stoppingToken);
        }

        private void SetMaxKeys()
        {
            d.RemoveParameters(false);
            DataRow drResult = d.ExecuteDataRow(CommandType.StoredProcedure, "sptRTNQueueGetMaxKey");
            _rtnQueueKey = Convert.ToInt64(drResult["RTNQueueKey"]);
            u.writeToLog(DateTime.Now.ToString() + " setting _rtnQueueKey = " + _rtnQueueKey.ToString(), "SSE", false, "none");
        }

        /// <summary>
        /// Waits 30 seconds, then sends a heartbeat event every 10 seconds; the empty group name
        /// makes GetClients return every client. Any send error is swallowed, so the loop keeps
        /// beating.
        /// </summary>
        protected async Task ExecuteHeartbeatAsync(CancellationToken stoppingToken)
        {
            await Task.Delay(TimeSpan.FromSeconds(30), stoppingToken).ConfigureAwait(false);
            while (!stoppingToken.IsCancellationRequested)
            {
                try
                {
                    u.writeToLog(DateTime.Now.ToString() + " listen to my heartbeat ... thump thump", "SSE", false, "none");
                    // Awaiting here means the next 10-second wait starts only after every pending
                    // client send has finished.
                    await SendEventAsync("",
                        new ServerSentEvent(new
                        {
                            EventID = "system.heartbeat",
                            EventMessage = string.Format(SYSTEM_MESSAGE_FORMAT, "Heartbeat", DateTime.UtcNow)
                        }, "heartbeat", ""));
                }
                catch (Exception)
                {
                }
                await Task.Delay(TimeSpan.FromSeconds(10), stoppingToken).ConfigureAwait(false);
            }
        }

        /// <summary>
        /// Waits 30 seconds, then every 5 seconds asks for queue rows after _rtnQueueKey and sends
        /// them in the order returned. An exception from the query or a send is logged and ends
        /// that pass; keys already advanced stay advanced.
        /// </summary>
        protected async Task ExecutePollDBAsync(CancellationToken stoppingToken)
        {
            await Task.Delay(TimeSpan.FromSeconds(30), stoppingToken).ConfigureAwait(false);
            while (!stoppingToken.IsCancellationRequested)
            {
                try
                {
                    u.writeToLog("-----", "SSE", false, "none");
                    u.writeToLog(DateTime.Now.ToString() + " Beginnging of while loop", "SSE", false, "none");
                    u.writeToLog(DateTime.Now.ToString() + " starting _rtnQueueKey = " + _rtnQueueKey.ToString(), "SSE", false, "none");
                    d.RemoveParameters(false);
                    d.AddParameter("RTNQueueKey", _rtnQueueKey);
                    DataTable dt = d.ExecuteDataTable(CommandType.StoredProcedure, "sptRTNQueueGet");
                    u.writeToLog(DateTime.Now.ToString() + " tRTNQueue Count = " + dt.Rows.Count.ToString(), "SSE", false, "none");
                    foreach(DataRow dr in dt.Rows)
                    {
                        // A DBNull company key converts to an empty string, and an empty group
                        // name sends the message to every connected client.
                        string companyID = Convert.ToString(dr["CompanyKey"]);
                        u.writeToLog(DateTime.Now.ToString() + " companyID = " + companyID, "SSE", false, companyID);
                        string data;
                        try
                        {
                            // A DBNull message fails this cast, so the row is skipped like any
                            // unreadable one.
                            data = (string)dr["Message"];
                            // The stored message must be a JSON object with a "data" object property.
                            // Otherwise the row is logged and skipped.
                            dynamic dynamicData = Newtonsoft.Json.JsonConvert.DeserializeObject<ExpandoObject>(data);
                            // For key 42, the message {"data":{"x":1}} is sent as
                            // {"data":{"x":1,"RTNQueueKey":"42"}}; the key is added as a string.
                            dynamicData.data.RTNQueueKey = dr["RTNQueueKey"].ToString();
                            data = Newtonsoft.Json.JsonConvert.SerializeObject(dynamicData);
                        }
                        catch (Exception ex)
                        {
                            u.writeToLog(DateTime.Now.ToString() + " Skipping unreadable message: " + ex.Message, "SSE", false, companyID);
                            // The key still advances past a skipped row, so it is not read again.
                            _rtnQueueKey = Convert.ToInt64(dr["RTNQueueKey"]);
                            continue;
                        }
                        u.writeToLog(DateTime.Now.ToString() + " data = " + data, "SSE", false, companyID);
                        u.writeToLog(DateTime.Now.ToString() + " Sending Async Event", "SSE", false, companyID);
                        // Each send is awaited, so one slow client delays the rows after it in
                        // this pass.
                        await SendEventAsync(companyID, new ServerSentEvent(data, "", ""));
                        // The key advances only after a row is sent. If sending throws, its key is
                        // not saved and the row is re-read on the next poll, 5 seconds later,
                        // together with every row after it.
                        _rtnQueueKey = Convert.ToInt64(dr["RTNQueueKey"]);
                        u.writeToLog(DateTime.Now.ToString() + " ending _rtnQueueKey = " + _rtnQueueKey.ToString(), "SSE", false, companyID);
                    }
                    u.writeToLog(DateTime.Now.ToString() + " End of while loop", "SSE", false, "none");
                }
                catch (Exception e)
                {
                    u.writeToLog(DateTime.Now.ToString() + " Exception: " + e.Message, "SSE", false, "none");
                }
                await Task.Delay(TimeSpan.FromSeconds(5), stoppingToken).ConfigureAwait(false);
            }
        }

        /// <summary>
        /// Ignores the name; the parameter only matches GetOrAdd's value-factory signature, and
        /// GetOrAdd keeps a single stored group even if this runs more than once under a race.
        /// </summary>
        ConcurrentDictionary<Guid, SSEClient> getNewGroup(string groupName)
        {
            return new ConcurrentDictionary<Guid, SSEClient>();
        }

        /// <summary>
        /// Contains no await, so it runs to the end before returning its Task. After a missing
        /// event-stream Accept header or failed authentication, tcs is completed with true at once.
        /// Otherwise tcs goes to the new SSEClient and stays pending here while the response stays
        /// open.
        /// </summary>
        public async Task RegisterClient(HttpContext context, TaskCompletionSource<bool> tcs)
        {
            if (CheckAcceptHeader(context.Request.Headers))
            {
                var auth = new SSEAuthenticator();
                // Passed by ref; they stay 0 unless AuthenticateRequest sets them.
                uint userKey = 0, companyKey = 0;
                if(auth.AuthenticateRequest(context, ref userKey, ref companyKey))
                {
                    HttpResponse response = context.Response;
                    // With buffering off, each Write then Flush reaches the client straight away
                    // instead of waiting for the response to end.
                    response.BufferOutput = false;
                    response.ContentType = "text/event-stream";
                    response.Expires = -1;
                    response.AppendHeader("Content-Encoding", "identity");
                    response.AppendHeader("Connection", "Keep-Alive");

                    // File time of the current moment; the later handshake ids add 1 to a fresh
                    // reading, so ids read within the same clock tick can repeat.
                    String id = Convert.ToString(DateTime.Now.ToFileTime());
                    String data = JsonSerializer.Serialize(new
                    {
                        EventID = "system.handshake",
                        EventMessage = String.Format(SYSTEM_MESSAGE_FORMAT, "Handshake.Hello", DateTime.UtcNow)
                    });
                    // Event-stream framing: one field per line and a blank line ending the event;
                    // the serialized JSON has no line breaks, so it fits on a single data line.
                    String msg = "id:" + id + "\nevent:handshake" + "\ndata:" + data + "\n\n";
                    response.Write(msg);
                    response.Flush();

                    SSEClient client = new SSEClient(userKey.ToString(), companyKey.ToString(), response, tcs);
                    // The client joins the registries before the group and user lists are written,
                    // so both lists already include it.
                    _clients.TryAdd(client.Id, client);

                    string groupName = client.CompanyID;
                    var group = _groups.GetOrAdd(groupName, getNewGroup);
                    group.TryAdd(client.Id, client);

                    // Lists every group name known so far, including groups whose clients have all
                    // left.
                    string groupKeys = string.Join(" ", _groups.Keys);
                    id = Convert.ToString(DateTime.Now.ToFileTime() + 1);
                    data = System.Text.Json.JsonSerializer.Serialize(new
                    {
                        EventID = "system.handshake",
                        EventMessage = String.Format(SYSTEM_HANDSHAKE_FORMAT, "Handshake.Groups", groupName, "Companies", groupKeys, DateTime.UtcNow)
                    });
                    msg = "id:" + id + "\nevent:handshake" + "\ndata:" + data + "\n\n";
                    response.Write(msg);
                    response.Flush();

                    // User IDs of all clients now in this group, the new one among them.
                    var groupNames = string.Join(" ", group.Values.Select(x => x.UserID));
                    id = Convert.ToString(DateTime.Now.ToFileTime() + 1);
                    data = System.Text.Json.JsonSerializer.Serialize(new
                    {
                        EventID = "system.handshake",
                        EventMessage = String.Format(SYSTEM_HANDSHAKE_FORMAT, "Handshake.Group", groupName, "Users", groupNames, DateTime.UtcNow)
                    });
                    msg = "id:" + id + "\nevent:handshake" + "\ndata:" + data + "\n\n";
                    response.Write(msg);
                    response.Flush();

                    id = Convert.ToString(DateTime.Now.ToFileTime() + 1);
                    data = System.Text.Json.JsonSerializer.Serialize(new
                    {
                        EventID = "system.handshake",
                        EventMessage = String.Format(SYSTEM_MESSAGE_FORMAT, "Handshake.Ready", DateTime.UtcNow)
                    });
                    msg = "id:" + id + "\nevent:handshake" + "\ndata:" + data + "\n\n";
                    response.Write(msg);
                    response.Flush();
                }
                else
                {
                    tcs.SetResult(true);
                }
            }
            else
            {
                tcs.SetResult(true);
            }
        }

        private bool CheckAcceptHeader(NameValueCollection requestHeaders)
        {
            string accept = requestHeaders[Constants.ACCEPT_HTTP_HEADER];
            return !string.IsNullOrEmpty(accept) && accept.Contains("text/event-stream");
        }

        internal void RemoveClientAsync(SSEClient client)
        {
            // Set first, so a SendAsync still holding this client sees it as disconnected and
            // skips it.
            client.IsConnected = false;

            SSEClient c;
            _clients.TryRemove(client.Id, out c);
            // Every group is searched because the client's group is not looked up.
            foreach (var group in _groups.Values)
            {
                if (group.ContainsKey(client.Id))
                    group.TryRemove(client.Id, out c);
            }
        }

        /// <summary>
        /// Returns a snapshot array: every client for a null or empty name, that group's clients
        /// for a known name, otherwise an empty array. Callers can iterate it while clients join or
        /// leave.
        /// </summary>
        public IReadOnlyCollection<SSEClient> GetClients(string groupName)
        {
            if (string.IsNullOrEmpty(groupName))
            {
                return _clients.Values.ToArray();
            }

            if (_groups.TryGetValue(groupName, out ConcurrentDictionary<Guid, SSEClient> clientsArg))
            {
                return clientsArg.Values.ToArray();
            }

            return _emptyGroup.ToArray();
        }

        /// <summary>
        /// Sends only to the first client in the group whose UserID equals userName, comparing
        /// case-sensitively, and returns that send's task; other connections of the same user get
        /// nothing. The IsConnected check and removal done in SendAsync are not applied here.
        /// </summary>
        public Task SendEventAsync(string userName, string groupName, object data, string type = "", string id = "")
        {
            var clients = GetClients(groupName);
            foreach(SSEClient client in clients)
            {
                if (client.UserID == userName)
                {
                    return client.SendEventAsync(new ServerSentEvent(data, type, id), CancellationToken.None);
                }
            }
            return Task.CompletedTask;
        }

        public Task SendEventAsync(string groupName, object data, string type = "", string id = "")
        {
            return SendEventAsync(groupName, new ServerSentEvent(data, type, id));
        }

        public Task SendEventAsync(string groupName, ServerSentEvent serverSentEvent)
        {
            return SendAsync(GetClients(groupName), serverSentEvent, CancellationToken.None);
        }

        /// <summary>
        /// Starts every send without awaiting, keeps the unfinished tasks and then removes clients
        /// that were disconnected, went disconnected during the call or threw while starting. A
        /// fault in a still-pending send surfaces through the returned Task.WhenAll and does not
        /// remove that client here.
        /// </summary>
        internal Task SendAsync(IEnumerable<SSEClient> clients, ServerSentEvent serverSentEvent, CancellationToken cancellationToken)
        {
            List<Task> sendTasks = null;
            List<SSEClient> disconnectedClients = new List<SSEClient>();

            foreach (var client in clients)
            {
                try
                {
                    if (client.IsConnected)
                    {
                        // Every caller in this file passes CancellationToken.None, so this never
                        // throws for them.
                        cancellationToken.ThrowIfCancellationRequested();

                        Task sendTask = client.SendEventAsync(serverSentEvent, cancellationToken);
                        // Re-read after the call, so a client that went disconnected during the
                        // send's synchronous part is dropped.
                        if (!client.IsConnected)
                        {
                            disconnectedClients.Add(client);
                        }
                        else
                        {
                            // Sends that already ran to completion are left out. For example, with
                            // three clients where two finish at once, WhenAll waits on one task;
                            // faulted or cancelled tasks are kept, so their error is rethrown.
                            if (sendTask.Status != TaskStatus.RanToCompletion)
                            {
                                if (sendTasks == null)
                                {
                                    sendTasks = new List<Task>();
                                }
                                sendTasks.Add(sendTask);
                            }
                        }
                    }
                    else
                    {
                        disconnectedClients.Add(client);
                    }
                }
                catch (Exception)
                {
                    disconnectedClients.Add(client);
                }
            }

            // Removal happens after the loop and from every group, since each client's group is
            // not known here.
            foreach (var client in disconnectedClients)
            {
                SSEClient c;
                _clients.TryRemove(client.Id, out c);
                foreach (var group in _groups.Values)
                {
                    group.TryRemove(client.Id, out c);
                }
            }

            return sendTasks == null ? Task.CompletedTask : Task.WhenAll(sendTasks);
        }
    }
}
