Imports System.IO
Imports System.Web
Imports Xunit

''' <summary>
''' A request context on 127.0.0.1 for code that reads HttpContext.Current; Application-state values
''' override appSettings there, as GetAppSetting reads them.
''' </summary>
Friend Module WebContext
    ''' <summary>
    ''' KeyRing reads WJKeyRing (App.config) once and keeps it; read it before a request context
    ''' switches the configuration system to web.config.
    ''' </summary>
    Friend Sub EnsureKeyRing()
        Assert.True(GALTEVIO.Framework.KeyRing.IsConfigured)
    End Sub

    Friend Function Begin(ParamArray settings As String()) As HttpContext
        Dim context As New HttpContext(New HttpRequest("", "http://127.0.0.1/", ""), New HttpResponse(New StringWriter()))
        HttpContext.Current = context
        For i As Integer = 0 To settings.Length - 2 Step 2
            context.Application(settings(i)) = settings(i + 1)
        Next
        Return context
    End Function

    Friend Sub [End](ParamArray keys As String())
        If HttpContext.Current IsNot Nothing Then
            For Each key As String In keys
                HttpContext.Current.Application.Remove(key)
            Next
        End If
        HttpContext.Current = Nothing
    End Sub
End Module
