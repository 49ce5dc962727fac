' Prepares a credit card voucher email. It loads the voucher header, its detail lines and its card
' rows, then reads the company's culture and builds an encrypted link back to the voucher with an
' auth token appended. Page_Load exits before any of this when VoucherKey is missing or zero.
' companyKey must be set before GetCulture runs, because that query filters on it.
Namespace WJAPP.Emails
Public Class CreditCard
    Inherits Framework.MobilePage

    Protected drVoucher As DataRow
    Protected dtExpeneses As DataTable
    Protected dtInvoices As DataTable
    Protected msErrors As String
    Protected msEditLink As String
    Protected miCulture As Long

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Dim voucherKey As Long = u.OverrideBlank(QS("VoucherKey"), 0)

        If voucherKey = 0 Then Exit Sub

        companyKey = u.OverrideBlank(QS("CompanyKey"), 0)

        GetVoucherData(voucherKey)
        GetCulture()

        ' Without an ExpiresTime value, the token expires five days from now, using the current
        ' culture's date string.
        Dim expireString As String = u.OverrideBlank(QS("ExpiresTime"), Date.Now.AddDays(5).ToString)
        Dim sAuthorizationToken As String = "&a=" & u.getEncryptedAuthToken(u.OverrideBlank(QS("UserKey"), 0), companyKey, expireString)
        ' Only the route and voucher key go through Encrypt; the "&a=" token is appended after the
        ' encrypted text.
        Dim tempEncryptedLink As String = u.Encrypt("aid=vendors.creditcards.show&k=" & voucherKey, True) & sAuthorizationToken
        If u.GetAppSetting("InstallLocation").ToUpper = "DEVELOPMENT" Then
            msEditLink = "http://localhost/WJAPP?QS=" & tempEncryptedLink
        Else
            msEditLink = u.EndsWith(u.GetAppSetting("PublicSiteAddress"), "/") & "platinum?QS=" & tempEncryptedLink
        End If

    End Sub

    Private Sub GetVoucherData(voucherKey As Long)
        d.RemoveParameters()
        d.AddParameter("@VoucherKey", voucherKey)
        ' The single @VoucherKey parameter is not removed between calls, so the header, detail and
        ' card queries all run with it.
        drVoucher = d.ExecuteDataRow("sptVoucherGet")
        dtExpeneses = d.ExecuteDataTable("sptVoucherDetailGetList")
        dtInvoices = d.ExecuteDataTable("sptVoucherCCGetList")
    End Sub

    Private Sub GetCulture()
        d.RemoveParameters()
        d.AddParameter("@companyKey", companyKey)

        ' ISNULL gives 1033 when the preference row has a null Culture; if the company has no row
        ' at all, miCulture keeps its default of 0.
        Dim dr As DataRow = d.ExecuteDataRow(CommandType.Text, "SELECT ISNULL(Culture, 1033) AS Culture FROM tPreference (NOLOCK) WHERE CompanyKey = @companyKey")
        If d.Populated Then
            miCulture = dr("Culture")
        End If
    End Sub

End Class
End Namespace
