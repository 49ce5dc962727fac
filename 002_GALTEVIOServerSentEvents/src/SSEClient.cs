/*
 * Represents one connected server-sent-events client. It holds the HTTP response that events are
 * written to and the task source whose completion ends that client's pending async request.
 * IsConnected turns false once a write finds the client gone or fails.
 */
using System;
using System.Collections.Concurrent;
using System.Threading;
using System.Threading.Tasks;
using HttpResponse = System.Web.HttpResponse;
using HttpRequest = System.Web.HttpRequest;
using HttpContext = System.Web.HttpContext;

namespace GALTEVIO.ServerSentEvents
{
    public sealed class SSEClient
    {
        private readonly HttpResponse _response;
        private readonly TaskCompletionSource<bool> _tcs;

        public Guid Id { get; }
        public string UserID { get; }

        public string CompanyID  { get; }
        public bool IsConnected { get; internal set; }
        
        internal SSEClient(string userID, string companyID, HttpResponse response, TaskCompletionSource<bool> tcs)
        {
            Id = Guid.NewGuid();
            UserID = userID;
            CompanyID = companyID;
            _response = response;
            _tcs = tcs;
            IsConnected = true;
        }

        /// <summary>
        /// Writes the preformatted message straight to the response and returns a completed task.
        /// On disconnect or on any write exception it marks the client disconnected and completes
        /// the task source; TrySetResult makes repeated calls harmless.
        /// </summary>
        public Task SendEventAsync(ServerSentEvent serverSentEvent, CancellationToken cancellationToken)
        {
            try
            {
                if (_response.IsClientConnected)
                {
                    _response.Write(serverSentEvent.Message);
                }
                else
                {
                    IsConnected = false;
                    _tcs.TrySetResult(true);
                }
            }
            catch (Exception)
            {
                IsConnected = false;
                _tcs.TrySetResult(true);
            }

            return Task.CompletedTask;
        }
    }
}
