''' <summary>What the page and control tests share: running code inside a request on 127.0.0.1.</summary>
Friend Module Requests

    ''' <summary>The work's result, run with a request on 127.0.0.1 as HttpContext.Current.</summary>
    Friend Function InRequest(Of T)(work As Func(Of T)) As T
        ' Mono's System.Web swaps in its web configuration when first touched; App.config's is put back after.
        Dim configSystem As FieldInfo = GetType(System.Configuration.ConfigurationManager).GetField("configSystem", BindingFlags.NonPublic Or BindingFlags.Static)
        Dim appConfig As Object = configSystem.GetValue(Nothing)
        HttpContext.Current = New HttpContext(New HttpRequest("", "http://127.0.0.1/", ""), New HttpResponse(New StringWriter()))
        Try
            Return work()
        Finally
            HttpContext.Current = Nothing
            configSystem.SetValue(Nothing, appConfig)
        End Try
    End Function

End Module
