''' <summary>The start page's sign-in by client certificate (UseCertToAuthenticate).</summary>
Public Class LoginTests

    ''' <summary>A GET from 127.0.0.1 that brings no client certificate but names one in the clientDN header.</summary>
    Private Class NamedRequest
        Inherits SimpleWorkerRequest
        Public Sub New(output As TextWriter)
            MyBase.New("/", Path.GetTempPath(), "default.aspx", "", output)
        End Sub
        Public Overrides Function GetUnknownRequestHeaders() As String()()
            Return {New String() {"clientDN", "CN=Pat Lee, O=Example"}}
        End Function
    End Class

    ''' <summary>The start page with the request handed to it as Mono's Page keeps it when it serves one.</summary>
    Private Class StartPage
        Inherits WJAPP._Default
        Public Sub Attach(context As HttpContext)
            For Each name In {"_context", "_request", "_response", "_application"}
                Dim field = GetType(System.Web.UI.Page).GetField(name, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
                Dim value As Object = If(name = "_context", context, If(name = "_request", context.Request, If(name = "_response", CObj(context.Response), context.Application)))
                If field IsNot Nothing Then field.SetValue(Me, value)
            Next
        End Sub
        Public Sub Serve()
            handleGet()
        End Sub
        Public ReadOnly Property Db As GALTEVIO.Framework.DAL
            Get
                Return d
            End Get
        End Property
    End Class

    <Fact>
    Public Sub DistinguishedNameHeaderWithoutAClientCertificateLooksUpNoUser()
        Dim page As New StartPage()
        Dim context As New HttpContext(New NamedRequest(New StringWriter()))
        HttpContext.Current = context
        context.Application("UseCertToAuthenticate") = "1"
        Try
            page.Attach(context)
            Record.Exception(Sub() page.Serve())
            Assert.Equal(DBNull.Value, page.Db.GetParameterValue("@SystemID"))
        Finally
            context.Application.Remove("UseCertToAuthenticate")
            HttpContext.Current = Nothing
        End Try
    End Sub

End Class
