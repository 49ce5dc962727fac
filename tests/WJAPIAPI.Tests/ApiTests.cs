/*
 * Exercises API endpoints directly through their handlers. Each endpoint is readied by
 * Endpoint.Ready on a context from ApiRequest.Plain, whose extra name/value pairs become
 * application settings. The tests check status codes and the error text that Endpoint.Errors
 * flattens, covering the delete switch, the isZap default and the per-minute rate limit. Dispose
 * clears HttpContext.Current, which ApiRequest sets, so no context carries over between tests.
 */
using System;
using System.Web;
using com.TheSilentGroup.Fluorine;
using WJAPI.API;
using Xunit;

namespace WJAPIAPI.Tests
{
    /// <summary>
    /// Tests in one xUnit collection do not run in parallel, so the shared static
    /// HttpContext.Current is not set by two tests at once.
    /// </summary>
    [Collection("web context")]
    public class ApiTests : IDisposable
    {
        public void Dispose() => HttpContext.Current = null;

        [Fact]
        public void Delete_RefusedUnlessAllowAPIDeletes()
        {
            // One row shaped as a delete body; Ready places it under parms "array".
            var rows = new object[] { new ASObject { ["officeKey"] = "x" } };
            // No AllowAPIDeletes setting is passed here, so the delete must be refused.
            HttpContext off = ApiRequest.Plain("api/beta1/offices");
            var refused = Endpoint.Ready(new Offices("api/beta1/offices"), off, rows);
            refused.deleteHandler();
            Assert.Equal(400, off.Response.StatusCode);
            Assert.Contains("unsupported method - invalid Request", Endpoint.Errors(refused));

            // Allowed, the delete goes on to the office module and the database, which stop it here.
            var allowed = Endpoint.Ready(new Offices("api/beta1/offices"), ApiRequest.Plain("api/beta1/offices", "AllowAPIDeletes", "true"), rows);
            // Record.Exception absorbs the failure from the office module and database, so only
            // the absence of the refusal error is checked.
            Record.Exception(() => allowed.deleteHandler());
            Assert.DoesNotContain("unsupported method", Endpoint.Errors(allowed));
        }

        [Fact]
        public void Get_WithoutIsZapAnswersThePlainList()
        {
            var reasons = Endpoint.Ready(new WriteOffReasons("api/beta1/writeoffreasons"), ApiRequest.Plain("api/beta1/writeoffreasons"));
            reasons.getHandler();
            // A missing isZap counts as 0, so the list comes back without an error.
            Assert.Equal("", Endpoint.Errors(reasons));
            Assert.True(reasons.data.ContainsKey("writeOffReason"));
        }

        [Fact]
        public void RateLimit_OverTheLimitAnswers429_ReportsAreCountedApart()
        {
            // A limit of -1 calls a minute is passed by any count, the database's included.
            HttpContext context = ApiRequest.Plain("api/beta1/offices", "APINoDatasetRateLimit", "-1");
            var offices = Endpoint.Ready(new Offices("api/beta1/offices"), context);
            // validRateLimit is non-public, so it is reached by reflection; false means the
            // request is stopped.
            Assert.False((bool)Endpoint.Call(typeof(APIBase), "validRateLimit", offices));
            Assert.Equal(429, context.Response.StatusCode);
            Assert.Contains("exceeded the allowed number of requests", Endpoint.Errors(offices));

            var reports = Endpoint.Ready(new Reports("api/beta1/reports"), ApiRequest.Plain("api/beta1/reports", "APINoDatasetRateLimit", "-1"));
            // Reports pass with the same -1 limit, so their calls are counted apart from the other
            // endpoints.
            Assert.True((bool)Endpoint.Call(typeof(APIBase), "validRateLimit", reports));
        }
    }
}
