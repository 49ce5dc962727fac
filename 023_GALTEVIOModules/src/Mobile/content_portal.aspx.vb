' Works out which local page the mobile portal shows in its content area (sContentSource) and the
' company name to display. After Page_Load initialises the page, the LoadComplete handler decrypts
' an optional LastPage value, splits its ContentSource path from the remaining query, and
' re-encrypts that query onto the path. A LastPage without ContentSource is redirected to instead.
' Without LastPage, the plain ContentSource and QS parameters are used. Every candidate passes
' IsLocalUrl first; a rejected one leaves sContentSource empty.
Namespace Mobile
Partial Public Class content_portal
    Inherits GALTEVIO.Framework.Page

    Protected sContentSource As String
    Protected sPageTitle As String = "Evrebex"
    Protected sMainNavID As String = ""

    Protected companyName As String

    Protected Sub Page_Load(sender As Object, e As System.EventArgs) Handles Me.Load

        ClientVendorAllowed = True
        InitPage("", QS("a", False))

    End Sub

    Private Sub content_portal_LoadComplete(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LoadComplete

        MobileHeader.s = Me.s
        Dim sQS As String = Me.QS("LastPage", False)
        If sQS.Length > 0 Then
            ' Takes everything after "?QS=" (4 characters from InStr's 1-based position) and
            ' decrypts it.
            sContentSource = Decrypt(Right(sQS, sQS.Length - InStr(sQS, "?QS=") - 3), True, False)
            ' Adding 14, the length of "ContentSource=", points at the value's first character.
            Dim iPath As Integer = InStr(sContentSource, "ContentSource=") + 14
            If InStr(sContentSource, "ContentSource=") > 0 Then
                Dim iLen As Integer = InStr(iPath, sContentSource, "&") - iPath
                ' No later "&" makes InStr return 0, so the value runs to the string's end.
                If iLen < 0 Then
                    iLen = sContentSource.Length - iPath + 1
                End If
                ' E.g. "ContentSource=x.aspx&id=5": iPath 15, "&" at 21, iLen 6, giving "x.aspx".
                Dim sPath As String = Mid(sContentSource, iPath, iLen)
                Dim sContentQS As String = sContentSource.Replace(sPath, "")
                If Left(sContentQS, 1) = "&" Then
                    sContentQS = Right(sContentQS, sContentQS.Length - 1)
                End If
                If IsLocalUrl(sPath) Then
                    sContentSource = sPath & "?QS=" & Encrypt(sContentQS, True, False, False) & "&mobile=1"
                Else
                    sContentSource = ""
                End If
            Else
                If IsLocalUrl(sQS) Then
                    Response.Redirect(sQS)
                Else
                    sContentSource = ""
                End If
            End If

        Else
            Dim sSource As String = Me.QS("ContentSource", False)
            If IsLocalUrl(sSource) Then
                sContentSource = sSource & "?QS=" & Request.QueryString("QS") & "&mobile=1"
            Else
                sContentSource = ""
            End If
        End If

        Dim mobilePreferenceRow As DataRow = f.GetMobilePreferenceRow(Me.s.CompanyKey)
        companyName = OverrideNull(mobilePreferenceRow("CompanyName")).Replace("'", "")

    End Sub

    Private Function IsLocalUrl(ByVal url As String) As Boolean
        If url Is Nothing Then Return False
        Dim sUrl As String = url.Trim()
        ' Protocol-relative and backslash-led forms are refused before the Uri checks.
        If sUrl.StartsWith("//") OrElse sUrl.StartsWith("/\") OrElse sUrl.StartsWith("\") Then Return False
        Dim target As Uri = Nothing
        If Uri.TryCreate(sUrl, UriKind.Relative, target) Then Return True
        If Uri.TryCreate(sUrl, UriKind.Absolute, target) Then
            ' Absolute URLs pass only for http/https on the current request's host.
            Return (target.Scheme = Uri.UriSchemeHttp OrElse target.Scheme = Uri.UriSchemeHttps) AndAlso
                String.Equals(target.Host, Request.Url.Host, StringComparison.OrdinalIgnoreCase)
        End If
        Return False
    End Function

End Class
End Namespace
