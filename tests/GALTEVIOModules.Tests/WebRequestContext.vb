Imports System.Configuration
Imports System.IO
Imports System.Reflection
Imports System.Web
Imports System.Web.Configuration

''' <summary>Runs code inside a request on 127.0.0.1, with Application-state settings.</summary>
Friend Module WebRequestContext

    Friend Sub InRequest(ByVal body As Action, ParamArray settings As String())
        ' Mono's System.Web keeps the web configuration it first reads, and swaps in its own
        ' configuration system: read it outside a request first (as Page does), put App.config's back after.
        WebConfigurationManager.GetSection("system.web/pages")
        Dim configSystem As FieldInfo = GetType(ConfigurationManager).GetField("configSystem", BindingFlags.NonPublic Or BindingFlags.Static)
        Dim appConfig As Object = configSystem.GetValue(Nothing)
        HttpContext.Current = New HttpContext(New HttpRequest("", "http://127.0.0.1/", ""), New HttpResponse(New StringWriter()))
        Try
            For i As Integer = 0 To settings.Length - 2 Step 2
                HttpContext.Current.Application(settings(i)) = settings(i + 1)
            Next
            body()
        Finally
            HttpContext.Current = Nothing
            configSystem.SetValue(Nothing, appConfig)
        End Try
    End Sub

End Module
