Public Class PageTests

    Private Class RegisteredPage
        Inherits GALTEVIO.Framework.Page
        Public ReadOnly Property RegistrationError As String
            Get
                Return msRegistrationError
            End Get
        End Property
    End Class

    <Fact>
    Public Sub ValidateRegistration_RefusesWithoutKey()
        Assert.True(GALTEVIO.Framework.KeyRing.IsConfigured)
        Dim page As New RegisteredPage()
        HttpContext.Current = New HttpContext(New HttpRequest("", "http://127.0.0.1/", ""), New HttpResponse(New StringWriter()))
        ' Mono's Page keeps the application state it is handed when it serves a request.
        Dim field = GetType(System.Web.UI.Page).GetField("_application", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
        If field IsNot Nothing Then field.SetValue(page, HttpContext.Current.Application)
        Try
            Assert.False(page.ValidateRegistration())
            Assert.Equal("Invalid Registration Code", page.RegistrationError)
            Assert.Equal("", CStr(HttpContext.Current.Application("AppRegistrationKey") & ""))
        Finally
            HttpContext.Current = Nothing
        End Try
    End Sub

    ''' <summary>A GET from 127.0.0.1 that brings no client certificate but names one in the clientDN header.</summary>
    Private Class NamedRequest
        Inherits Hosting.SimpleWorkerRequest
        Public Sub New(output As TextWriter)
            MyBase.New("/", Path.GetTempPath(), "default.aspx", "", output)
        End Sub
        Public Overrides Function GetUnknownRequestHeaders() As String()()
            Return {New String() {"clientDN", "CN=Pat Lee, O=Example"}}
        End Function
    End Class

    Private Class StartPage
        Inherits GALTEVIO.Modules.Root._default
        Public ReadOnly Property Db As GALTEVIO.Framework.DAL
            Get
                Return d
            End Get
        End Property
    End Class

    <Fact>
    Public Sub Default_DistinguishedNameHeaderWithoutAClientCertificateLooksUpNoUser()
        Assert.True(GALTEVIO.Framework.KeyRing.IsConfigured)
        Dim page As New StartPage()
        Dim context As New HttpContext(New NamedRequest(New StringWriter()))
        HttpContext.Current = context
        context.Application("UseCertToAuthenticate") = "1"
        ' Mono's Page keeps the request it is handed when it serves one.
        For Each name In {"_context", "_request", "_response", "_application"}
            Dim field = GetType(System.Web.UI.Page).GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic)
            Dim value As Object = If(name = "_context", context, If(name = "_request", context.Request, If(name = "_response", CObj(context.Response), context.Application)))
            If field IsNot Nothing Then field.SetValue(page, value)
        Next
        Try
            Record.Exception(Sub() GetType(GALTEVIO.Modules.Root._default).GetMethod("Page_Load", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(page, New Object() {page, EventArgs.Empty}))
            Assert.Equal(DBNull.Value, page.Db.GetParameterValue("@SystemID"))
        Finally
            context.Application.Remove("UseCertToAuthenticate")
            HttpContext.Current = Nothing
        End Try
    End Sub

End Class
