/*
 * Keeps each request open as an event stream. BeginProcessRequest creates a task source, passes it
 * with the request context to SSEService.Instance.RegisterClient, and returns the task as the
 * async result. The request ends when that task completes, after which ASP.NET calls
 * EndProcessRequest.
 */
using System;
using System.Collections.Concurrent;
using System.Threading.Tasks;
using System.Web;

namespace GALTEVIO.ServerSentEvents
{
    public class SSEHttpHandler : IHttpAsyncHandler
    {
        public bool IsReusable
        {
            get { return false; }
        }

        public void ProcessRequest(HttpContext context)
        {
        }

        IAsyncResult IHttpAsyncHandler.BeginProcessRequest(HttpContext context, AsyncCallback cb, object extraData)
        {
            // RunContinuationsAsynchronously keeps ASP.NET's callback from running inline on the
            // thread that completes the task, such as the one inside SSEClient.SendEventAsync.
            var tsc = new TaskCompletionSource<bool>(TaskCreationOptions.RunContinuationsAsynchronously);
            var task = tsc.Task;
            if (cb != null)
                task.ContinueWith(_ => cb(task));

            SSEService.Instance.RegisterClient(context, tsc);

            return task;
        }

        /// <summary>
        /// Waits on the finished task and swallows any exception it carries.
        /// </summary>
        void IHttpAsyncHandler.EndProcessRequest(IAsyncResult result)
        {
            if (result == null)
                return;
            try
            {
                ((Task)result).Wait();
            }
            catch (Exception)
            {
            }
        }

    }
}
