''' <summary>The REST handler's way in (/api/{version}/{endpoint}): what it does before it picks the endpoint class.</summary>
Public Class ApiRoutingTests

    ''' <summary>Runs the handler for one request from 127.0.0.1; returns what it wrote, its status and what it threw.</summary>
    Private Shared Function Serve(page As String, blockedIPs As String, ByRef thrown As Exception) As String
        Dim output As New StringWriter()
        Dim context As New HttpContext(New SimpleWorkerRequest("/", Path.GetTempPath(), page, "", output))
        HttpContext.Current = context
        context.Application("APIBlockIPs") = blockedIPs
        Try
            thrown = Record.Exception(Sub() Call New WJAPP.API.HttpHandler().ProcessRequest(context))
            context.Response.Flush()
            Return context.Response.StatusCode & " " & output.ToString()
        Finally
            context.Application.Remove("APIBlockIPs")
            HttpContext.Current = Nothing
        End Try
    End Function

    <Fact>
    Public Sub HandlerRefusesBlockedAddressesAndLogsEveryOtherRequestToTheDatabaseBeforeItRoutes()
        Dim thrown As Exception = Nothing
        Assert.Equal("403 { ACCESS DENIED }", Serve("api/beta1/projects", "10.0.0.9,127.0.0.1", thrown))
        Assert.Null(thrown)

        ' Every other request is written to sptApiLogInsert first; without SQL Server it stops there, before a route is chosen.
        Dim reply = Serve("api/beta1/projects", "10.0.0.9", thrown)
        Assert.IsType(Of InvalidOperationException)(thrown)
        Assert.Contains("WJAPP.API.HttpHandler.Log", thrown.StackTrace)
        Assert.Equal("200 ", reply)
    End Sub

End Class
