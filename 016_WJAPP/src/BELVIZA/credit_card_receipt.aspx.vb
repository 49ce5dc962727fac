' Loads one invoice row and the company's culture for a credit card receipt email, then builds
' msEditLink back into the application. Page_Load stops early when the first invoice key is 0, and
' otherwise sets companyKey before GetCulture, which queries by it.
Namespace WJAPP
Namespace Emails
Public Class CreditCardReceipt
    Inherits Framework.MobilePage


    Protected drInvoice As DataRow

    Protected dtExpeneses, dtInvoices As DataTable
    Protected msErrors As String
    Protected msEditLink As String
    Protected f As New GALTEVIO.Framework.Functions
    Protected msBody, msExpiration, msFooter As String
    Protected miCulture As Long

    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load

        Dim sInvoiceKeys As String = u.OverrideBlank(QS("InvoiceKeys"), "")

        ' Only the first comma-separated key is loaded, but the whole list goes into the link; for
        ' InvoiceKeys=12,15 the row for 12 is read and the link carries k=12,15.
        Dim sInvoiceKeysList() = sInvoiceKeys.Split(",")
        Dim lInvoiceKey As Long = u.OverrideBlank(sInvoiceKeysList(0), 0)

        msBody = Request.Form("Body")
        msFooter = Request.Form("Footer")

        If lInvoiceKey = 0 Then
            Exit Sub
        End If
        companyKey = u.OverrideBlank(QS("CompanyKey"), 0)
        GetInvoiceData(lInvoiceKey)

        GetCulture()

        ' The fallback given here is now plus 30 days as a string, and the same value feeds the
        ' auth token.
        msExpiration = u.OverrideBlank(QS("ExpiresTime"), Date.Now.AddDays(30).ToString)
        Dim sSettingKey As String = "&a=" & u.getEncryptedAuthToken(u.OverrideBlank(QS("UserKey"), 0), companyKey, msExpiration)
        ' The &a= token is appended outside the encrypted part.
        Dim sQS As String = u.Encrypt("aid=billing.creditcardreceipt.show&k=" & sInvoiceKeys) + sSettingKey

        If u.GetAppSetting("InstallLocation").ToUpper = "DEVELOPMENT" Then
            msEditLink = f.insertUrl(companyKey, u.OverrideBlank(QS("UserKey"), 0), "http://localhost/WJAPP?QS=" & sQS)
        Else
            msEditLink = f.insertUrl(companyKey, u.OverrideBlank(QS("UserKey"), 0), u.EndsWith(u.GetAppSetting("PublicSiteAddress"), "/") & "platinum?QS=" & sQS)
        End If

    End Sub

    Private Sub GetInvoiceData(ByVal invoiceKey As Long)

            d.RemoveParameters()
        d.AddParameter("@InvoiceKey", invoiceKey)

        drInvoice = d.ExecuteDataRow("sptInvoiceGet")

    End Sub

        Private Sub GetCulture()
            d.RemoveParameters()
            d.AddParameter("@companyKey", companyKey)

            ' With no tPreference row miCulture keeps 0; a NULL Culture comes back as 1033.
            Dim r As DataRow = d.ExecuteDataRow(CommandType.Text, "SELECT ISNULL(Culture, 1033) AS Culture FROM tPreference (NOLOCK) WHERE CompanyKey = @companyKey")
            If d.Populated Then
                miCulture = r("Culture")
            End If
        End Sub

    End Class
End Namespace
End Namespace
