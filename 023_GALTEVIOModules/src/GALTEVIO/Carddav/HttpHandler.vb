Imports GALTEVIO.Modules
Namespace Global.GALTEVIO.Carddav
    ''' <summary>
    ''' Http处理程序
    ''' </summary>
    Public Class HttpHandler
        Implements System.Web.IHttpHandler

#Region "IsReusable - 获取一个值，该值指示其他请求是否可以使用 IHttpHandler 实例。"

        ''' <summary>
        ''' 获取一个值，该值指示其他请求是否可以使用 IHttpHandler 实例。
        ''' </summary>
        ''' <returns>为 true，表示 IHttpHandler 实例可以呗其他请求重用；否则为 false</returns>
        Public ReadOnly Property IsReusable() As Boolean Implements System.Web.IHttpHandler.IsReusable
            Get
                ' False makes ASP.NET create a new handler for each request instead of reusing
                ' this one.
                Return False
            End Get
        End Property

#End Region

#Region "ProcessRequest - 通过实现 IHttpHandler 接口的自定义 HttpHandler 启用 HTTP Web 请求的处理。"

        ''' <summary>
        ''' 通过实现 IHttpHandler 接口的自定义 HttpHandler 启用 HTTP Web 请求的处理。
        ''' </summary>
        ''' <param name="context">HttpContext 对象，它提供对用于为 HTTP 请求提供服务的内部服务器对象（如 Request、Response、Session 和 Server）的引用。</param>
        Public Sub ProcessRequest(ByVal context As System.Web.HttpContext) Implements System.Web.IHttpHandler.ProcessRequest
            ' A missing context or request ends processing here, and this handler writes no
            ' response.
            If context Is Nothing Then Return
            If context.Request Is Nothing Then Return

            Dim ua As System.Web.HttpRequest


            ''并调用Carddav处理程序
            Dim cd As CardDAV = New CardDAV()
            ' A fresh CardDAV instance is built on every call, so no processor state carries
            ' between requests.
            cd.processRequest(context)

        End Sub

#End Region

    End Class
End Namespace
