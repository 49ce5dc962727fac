' Loads one payment, its GL expense lines and its restricted voucher list for a banking email,
' reads the company culture, and builds msEditLink back into the application. Page_Load stops when
' PaymentKey is 0 and sets companyKey before GetCulture, which queries by it.
Namespace WJAPP
Namespace Emails
Public Class ACH

    Inherits Framework.MobilePage

    Protected drVoucher As DataRow
    Protected drPayment As DataRow

    Protected dtExpeneses, dtInvoices As DataTable
    Protected msErrors As String
    Protected msEditLink As String
    Protected miCulture As Long

    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load

        Dim lPaymentKey As Long = u.OverrideBlank(QS("PaymentKey"), 0)

        If lPaymentKey = 0 Then
            Exit Sub
        End If
        companyKey = u.OverrideBlank(QS("CompanyKey"), 0)
        GetPaymentData(lPaymentKey)

        GetCulture()

        ' The fallback expiry here is five days ahead, shorter than the thirty days used for
        ' credit card receipts.
        Dim sExpiration As String = u.OverrideBlank(QS("ExpiresTime"), Date.Now.AddDays(5).ToString)
        Dim sSettingKey As String = "&a=" & u.getEncryptedAuthToken(u.OverrideBlank(QS("UserKey"), 0), companyKey, sExpiration)
        Dim sQS As String = u.Encrypt("aid=vendors.creditcards.show&k=" & lPaymentKey) + sSettingKey

        If u.GetAppSetting("InstallLocation").ToUpper = "DEVELOPMENT" Then
            msEditLink = bi.insertUrl(companyKey, userKey, "http://localhost/WJAPP?QS=" & sQS)
        Else
            msEditLink = bi.insertUrl(companyKey, userKey, u.EndsWith(u.GetAppSetting("PublicSiteAddress"), "/") & "platinum?QS=" & sQS)
        End If

    End Sub

    Private Sub GetPaymentData(ByVal paymentKey As Long)

        d.RemoveParameters()
        d.AddParameter("@PaymentKey", paymentKey)

        ' sptPaymentGet and the GL list call after it share this @PaymentKey parameter, since
        ' nothing is removed between them.
        drPayment = d.ExecuteDataRow("sptPaymentGet")

        'Get the Expenses (GL)
        dtExpeneses = d.ExecuteDataTable("sptPaymentDetailGetGLList")

        'Get the AP Invoice Payments
        d.RemoveParameters()
        ' After the reset the voucher list gets @PaymentKey again plus @Restrict set to 1.
        d.AddParameter("@PaymentKey", paymentKey)
        d.AddParameter("@Restrict", 1)
        Dim dt As DataTable = d.ExecuteDataTable("sptPaymentDetailGetVoucherList")
        dtInvoices = dt

    End Sub

    Private Sub GetCulture()
        d.RemoveParameters()
        d.AddParameter("@companyKey", companyKey)

        ' With no tPreference row miCulture keeps 0; a NULL Culture becomes 1033.
        Dim r As DataRow = d.ExecuteDataRow(CommandType.Text, "SELECT ISNULL(Culture, 1033) AS Culture FROM tPreference (NOLOCK) WHERE CompanyKey = @companyKey")
        If d.Populated Then
            miCulture = r("Culture")
        End If
    End Sub

End Class
End Namespace
End Namespace
