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

    ''' <summary>A page of this type serving the context's request, made without its constructor (Mono's Page reads the
    ''' web configuration there), with the Utilities it reads the request with.</summary>
    Private Shared Function ServingPage(pageType As Type, context As HttpContext) As Object
        Dim page As Object = Runtime.Serialization.FormatterServices.GetUninitializedObject(pageType)
        GetType(GALTEVIO.Framework.Page).GetField("u", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(page, New GALTEVIO.Framework.Utilities())
        HttpContext.Current = context
        ' Mono's Page keeps the request it is handed when it serves one.
        For Each name In {"_context", "_request", "_response"}
            Dim field = GetType(System.Web.UI.Page).GetField(name, BindingFlags.Instance Or BindingFlags.NonPublic)
            Dim value As Object = If(name = "_context", context, If(name = "_request", CObj(context.Request), context.Response))
            If field IsNot Nothing Then field.SetValue(page, value)
        Next
        Return page
    End Function

    ''' <summary>The user key an e-mail body page takes from a GET with this query string.</summary>
    Private Shared Function EmailUserKey(pageType As Type, query As String) As Long
        Dim page As Object = ServingPage(pageType, New HttpContext(New HttpRequest("", "http://127.0.0.1/email.aspx", query), New HttpResponse(New StringWriter())))
        ' The other fields the keys are read with.
        Dim flags As BindingFlags = BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public
        GetType(GALTEVIO.Framework.Page).GetField("s", flags).SetValue(page, New GALTEVIO.Framework.DBSession())
        GetType(GALTEVIO.Framework.Page).GetField("DualModeQS", flags).SetValue(page, True)
        pageType.GetField("moCF", flags)?.SetValue(page, New CustomFields())
        ' With no database the session load after the keys fails; the keys read before it are what counts.
        Record.Exception(Sub() pageType.GetMethod("Page_Load", flags).Invoke(page, New Object() {page, EventArgs.Empty}))
        Return CLng(pageType.GetField("mlUserKey", flags).GetValue(page))
    End Function

    ' The e-mail body pages name their user by the link the server encrypts for them, not by a plain query string.
    <Fact>
    Public Sub EmailPages_TakeTheUserOnlyFromTheEncryptedLink()
        Assert.True(GALTEVIO.Framework.KeyRing.IsConfigured)
        Dim keys As String = "UserKey=5&CompanyKey=7&ExpenseEnvelopeKey=9&FormKey=9&ProjectKey=9&ApprovalKey=9&RequestKey=9" &
            "&InvoiceKey=9&PurchaseOrderKey=9&TimeSheetKey=9&QuoteKey=9&VoucherKey=9"
        Dim link As String = New GALTEVIO.Framework.Utilities().EncryptQS(keys)
        For Each pageType In {GetType(GALTEVIO.Modules.ExpenseReport.email_expensereport), GetType(GALTEVIO.Modules.Forms.email_form),
                              GetType(GALTEVIO.Modules.Project.email_projectsetup), GetType(GALTEVIO.Modules.ProjectReview.email_review),
                              GetType(GALTEVIO.Modules.Requests.email_request), GetType(GALTEVIO.Modules.Billing.email_invoice),
                              GetType(GALTEVIO.Modules.Media.email_bc), GetType(GALTEVIO.Modules.Media.email_io),
                              GetType(GALTEVIO.Modules.Time.emailtimesheet), GetType(GALTEVIO.Modules.Purchasing.email_quote),
                              GetType(GALTEVIO.Modules.Purchasing.email_po), GetType(GALTEVIO.Modules.Purchasing.email_voucher),
                              GetType(GALTEVIO.Modules.Purchasing.email_reply)}
            Assert.Equal(5L, InRequest(Function() EmailUserKey(pageType, link)))
            Assert.Equal(0L, InRequest(Function() EmailUserKey(pageType, keys)))
        Next
    End Sub

    ''' <summary>A POST of site_admin.aspx from 127.0.0.1 with this form body.</summary>
    Private Class SiteAdminPost
        Inherits Hosting.SimpleWorkerRequest
        Private ReadOnly body As Byte()
        Public Sub New(form As String, output As TextWriter)
            MyBase.New("/", Path.GetTempPath(), "site_admin.aspx", "", output)
            body = Text.Encoding.UTF8.GetBytes(form)
        End Sub
        Public Overrides Function GetHttpVerbName() As String
            Return "POST"
        End Function
        Public Overrides Function GetKnownRequestHeader(index As Integer) As String
            If index = HeaderContentType Then Return "application/x-www-form-urlencoded"
            If index = HeaderContentLength Then Return body.Length.ToString()
            Return MyBase.GetKnownRequestHeader(index)
        End Function
        Public Overrides Function GetPreloadedEntityBody() As Byte()
            Return body
        End Function
        Public Overrides Function IsEntireEntityBodyIsPreloaded() As Boolean
            Return True
        End Function
    End Class

    ' The site administration service answers only a request the admin site signed: an unsigned one,
    ' here for the user list with its passwords, is refused before anything is read.
    <Fact>
    Public Sub SiteAdmin_RefusesAnUnsignedRequest()
        Assert.True(GALTEVIO.Framework.KeyRing.IsConfigured)
        ' The site's web.config turns request validation to 2.0 mode (the form carries XML); outside a host the same setting is made here.
        Dim validation As FieldInfo = GetType(HttpRequest).GetField("validateRequestNewMode", BindingFlags.NonPublic Or BindingFlags.Static)
        Dim mode As Object = validation.GetValue(Nothing)
        validation.SetValue(Nothing, False)
        Dim status As Integer
        Try
            status = InRequest(Function()
                                   Dim context As New HttpContext(New SiteAdminPost("xml=" & HttpUtility.UrlEncode("<Request Type=""UpdateUsers"" />"), New StringWriter()))
                                   Dim page As Object = ServingPage(GetType(GALTEVIO.Modules.Services.site_admin), context)
                                   GetType(GALTEVIO.Modules.Services.site_admin).GetField("xResponseDoc", BindingFlags.Instance Or BindingFlags.NonPublic).SetValue(page, New Xml.XmlDocument())
                                   Record.Exception(Sub() GetType(GALTEVIO.Modules.Services.site_admin).GetMethod("Page_Load", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(page, New Object() {page, EventArgs.Empty}))
                                   Return context.Response.StatusCode
                               End Function)
        Finally
            validation.SetValue(Nothing, mode)
        End Try
        Assert.Equal(403, status)
    End Sub

    ' A failed login on the start page goes back to the error return page only when that page is on this site.
    <Fact>
    Public Sub Default_FailedLoginReturnsOnlyToAPageOfThisSite()
        Assert.True(GALTEVIO.Framework.KeyRing.IsConfigured)
        Dim statuses As New List(Of Integer)
        For Each returnPage In {"elsewhere.example/login.htm", "127.0.0.1/login.htm"}
            ' A form post from 127.0.0.1 (the start page does not read its own name). The new password and its
            ' confirmation differ, so the login fails before it reads the database.
            ' (Outside a site Mono sets the redirect's status and then fails to read the site's path for its location.)
            statuses.Add(InRequest(Function()
                                       Dim context As New HttpContext(New SiteAdminPost("UserID=pat&Password=a&NewPassword=b&ConfirmPassword=c&ErrorReturnPage=" & returnPage, New StringWriter()))
                                       Dim page As Object = ServingPage(GetType(GALTEVIO.Modules.Root._default), context)
                                       Record.Exception(Sub() GetType(GALTEVIO.Modules.Root._default).GetMethod("Page_Load", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(page, New Object() {page, EventArgs.Empty}))
                                       Return context.Response.StatusCode
                                   End Function))
        Next
        Assert.Equal({200, 302}, statuses)
    End Sub

End Class
