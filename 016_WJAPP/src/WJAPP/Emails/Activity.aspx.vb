' Loads one activity for display on an email-style page. Page_Load reads keys and flags from the
' query string, and GetData fetches the activity row through the sptActivityGet procedure and
' prepares its text. Page_Load then builds an encrypted link back to the activity's edit screen.
' Links point to localhost when the InstallLocation setting is DEVELOPMENT, and otherwise to the
' PublicSiteAddress followed by "platinum". The protected fields hold the values the markup
' renders.
Imports GALTEVIO.Framework
Imports WJAPP.Framework
Imports System.Data.SqlClient
Imports System.Web.UI

Namespace WJAPP.Emails
Public Class Activity
    Inherits MobilePage

    Protected activityKey As Long
    Protected rowActivity As DataRow
    Protected dtComments As DataTable
    Protected projectLink As String = "#"
    Protected msActivityLink As String = "#"
    Protected activityLinkMobile As String = "#'"
    Protected recipientIsClientVendor As Boolean = False
    Protected replyMessageVisible As Boolean = False
    Protected sendAsEmail As Boolean = False
    Protected postLabel As String = "replied"
    Protected notes As String = ""
    Protected userSignature As String = ""
    Protected s As New DBSession
    Protected timeZoneIndex As Integer = s.Culture
    Protected mlUserKey As Long
    Protected mlCompanyKey As Long
    Protected msInvoiceLink As String = ""
    Protected msInvoiceNumber As String = ""

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        mlUserKey = u.OverrideBlank(QS("UserKey", False), 0, "")
        mlCompanyKey = u.OverrideBlank(QS("CompanyKey", False), 0, "")
        activityKey = u.OverrideBlank(QS("ActivityKey", False), 0, "")
        recipientIsClientVendor = u.OverrideBlank(QS("ToClientVendor", False), False, "")
        replyMessageVisible = u.OverrideBlank(QS("HideReplyMessage", False), False, "")
        timeZoneIndex = u.OverrideBlank(QS("TimeZoneIndex", False), s.TimeZoneIndex, "")
        sendAsEmail = u.OverrideBlank(QS("SendAsEmail", False), False, "")

        ' GetData runs only after every query-string value is read, because it queries by
        ' activityKey.
        GetData()

        ' The encrypted query string carries the action id and the activity key; key 57, for
        ' example, gives "aid=cm.activities.edit&k=57" before encryption.
        Dim encryptedQS As String = u.Encrypt("aid=cm.activities.edit&k=" & activityKey, True, False, False)
        If u.GetAppSetting("InstallLocation").ToUpper = "DEVELOPMENT" Then
            msActivityLink = "http://localhost/WJAPP?QS=" & encryptedQS
        Else
            msActivityLink = u.EndsWith(u.GetAppSetting("PublicSiteAddress"), "/") & "platinum?QS=" & encryptedQS
        End If

    End Sub
    Protected Sub GetData()

        d.RemoveParameters(False)
        d.AddParameter("@ActivityKey", activityKey, 0, 0)
        rowActivity = d.ExecuteDataRow("sptActivityGet")

        notes = u.OverrideNull(rowActivity.Item("Notes"))
        notes = formatText(notes)

        userSignature = u.OverrideNull(rowActivity.Item("Signature"))
        userSignature = formatText(userSignature)

        ' The invoice link and number are built only when the row has an InvoiceKey above zero;
        ' otherwise msInvoiceLink and msInvoiceNumber stay empty strings.
        If u.OverrideNull(rowActivity.Item("InvoiceKey"), 0) > 0 Then
            Dim qs As String = u.Encrypt("aid=billing.invoices.edit&k=" & u.OverrideNull(rowActivity.Item("InvoiceKey")), True, False, False)
            msInvoiceNumber = u.OverrideNull(rowActivity.Item("InvoiceNumber"), "Invoice")
            If u.GetAppSetting("InstallLocation").ToUpper = "DEVELOPMENT" Then
                msInvoiceLink = "http://localhost/WJAPP?QS=" & qs
            Else
                msInvoiceLink = u.EndsWith(u.GetAppSetting("PublicSiteAddress"), "/") & "platinum?QS=" & qs
            End If
        End If
    End Sub
    ''' <summary>
    ''' Turns the "&amp;apos;" entity back into an apostrophe, so "It&amp;apos;s" becomes "It's"; no
    ''' other entity is changed.
    ''' </summary>
    Protected Function formatText(ByVal text As String) As String

        Dim formattedText As String = text

        formattedText = u.Replace(formattedText, "&apos;", "'")

        Return formattedText

    End Function

End Class
End Namespace
