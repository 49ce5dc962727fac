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

End Class
