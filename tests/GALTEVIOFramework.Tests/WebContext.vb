''' <summary>
''' A request context on 127.0.0.1 for code that reads HttpContext.Current; Application-state values
''' override appSettings there, as GetAppSetting reads them.
''' </summary>
Friend Module WebContext
    ' Mono's System.Web swaps the process's configuration system for its web one once, when it is
    ' first touched; without a hosted site that one cannot read App.config (appSettings, mail
    ' settings). The collection fixture lets the swap happen first and puts App.config's back.
    Private ReadOnly ConfigSystem As FieldInfo = GetType(ConfigurationManager).GetField("configSystem", BindingFlags.NonPublic Or BindingFlags.Static)
    Private appConfigSystem As Object

    ''' <summary>
    ''' KeyRing reads WJKeyRing (App.config) once and keeps it.
    ''' </summary>
    Friend Sub EnsureKeyRing()
        Assert.True(GALTEVIO.Framework.KeyRing.IsConfigured)
    End Sub

    Friend Sub Init()
        EnsureKeyRing()
        appConfigSystem = ConfigSystem.GetValue(Nothing)
        Begin()
        [End]()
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
        If appConfigSystem IsNot Nothing Then ConfigSystem.SetValue(Nothing, appConfigSystem)
    End Sub
End Module

<CollectionDefinition("web context")>
Public Class WebContextCollection
    Implements ICollectionFixture(Of WebContextSetup)
End Class

Public Class WebContextSetup
    Public Sub New()
        WebContext.Init()
    End Sub
End Class
