' Prepares an invoices-ready-to-pay email. It loads the invoice by key and builds credit card and
' ACH receipt links that expire in 30 days, enabling each link from flags on the invoice detail.
' It then resolves the sender's name, address and logo from a GL company or the main company, and
' merges the attachments of each invoice in invoiceKeys. companyInfo's useGLCompanyMessage flag
' chooses the identity source.
Imports Core = MELVOTRO.MELVOTRO
Imports com.TheSilentGroup

Namespace WJAPP.EmailDesigns
    Public Class credit_card_receipt
        Inherits WJAPP.EmailBase


        Protected expiration As String
        Protected editLink As String
        Protected achLink As String
        Protected body As String
        Protected footer As String
        Protected invoiceKeys As String
        ''' <summary>
        ''' Both flags start False and become True only when the matching detail column equals 1.
        ''' </summary>
        Protected showCCLink As Boolean = False
        Protected showACHLink As Boolean = False
        Protected companyInfo As Fluorine.ASObject
        Protected companyAddress As String = ""
        Protected companyName As String = ""
        Protected compLogo As String
        Protected dtAllAttachments As New DataTable
        Protected includeInvoiceAttachments As Integer

        Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
            If Not initRequest(True) Then
                setResponseAccessDenied()
            End If
            body = u.OverrideBlank(emailData("body"))
            footer = u.OverrideBlank(emailData("footer"))
            invoiceKeys = u.OverrideBlank(emailData("invoiceKeys"))
            companyInfo = emailData("companyInfo")
            includeInvoiceAttachments = u.OverrideBlank(emailData("includeInvoiceAttachments"), 0, "")
            ' A zero key calls responseEnd after the emailData fields are read but before any
            ' query.
            If key = 0 Then
                responseEnd()
            End If
            d.RemoveParameters(False)
            d.AddParameter("@InvoiceKey", key, 0, 0)
            row = d.ExecuteASObject("sptInvoiceGet")
            ' The expiry is the server's local time plus 30 days, formatted with the current
            ' culture's default format, and is passed into both links.
            expiration = DateTime.Now.AddDays(30).ToString

            Dim viewerUserKey As Long = u.OverrideBlank(io("loginUserKey"), 0, "")
            ' Both links are built for the whole invoiceKeys string and for the viewer taken from
            ' io loginUserKey, not for the single key.
            editLink = appLink("billing.creditcardreceipt.show", invoiceKeys, "", viewerUserKey, companyKey, expiration, "")
            achLink = appLink("billing.achreceipt.show", invoiceKeys, "", viewerUserKey, companyKey, expiration, "")
            emailHeading = "|0|Invoices are ready to be paid|"

            d.RemoveParameters(False)
            d.AddParameter("@InvoiceKey", key, 0, 0)
            d.AddParameter("@AllDetails", 1, 0, 0)
            d.AddParameter("@Platinum", 1, 0, 0)
            Dim dsInv As DataSet = d.ExecuteDataset("sptInvoiceGetDetail")
            ' Reads the first row of the first result table; @AllDetails and @Platinum are both
            ' sent as 1.
            Dim drInv As DataRow = dsInv.Tables(0).Rows(0)
            If u.OverrideBlank(drInv("CCReceipts"), 0, "") = 1 Then
                showCCLink = True
            End If
            If u.OverrideBlank(drInv("ACHReceipts"), 0, "") = 1 Then
                showACHLink = True
            End If
            ' If the flag is set, the GL company supplies the name, address and logo. Otherwise
            ' the main company supplies the name, the preference supplies the logo, and the
            ' default address is used when its key is above 0.
            If companyInfo("useGLCompanyMessage") Then
                companyName = companyInfo("useGLCompanyName")
                Dim glCompany As DataRow = f.GetGLCompanyRow(companyInfo("useGLCompanyKey"))
                companyAddress = u.FormatAddress(glCompany("Address1"), glCompany("Address2"), glCompany("Address3"),
                                                 glCompany("City"), glCompany("State"), glCompany("PostalCode"), glCompany("Country"))
                compLogo = u.OverrideBlank(glCompany("ReportLogo"))
            Else
                compLogo = f.GetPreference(companyKey, "ReportLogo")
                Dim company As DataRow = f.GetCompanyRow(companyKey)
                companyName = company("CompanyName")
                Dim addressKey = u.OverrideBlank(company("DefaultAddressKey"), 0, "")
                If addressKey > 0 Then
                    d.RemoveParameters(False)
                    d.AddParameter("@AddressKey", addressKey, 0, 0)
                    Dim addressInfo = d.ExecuteDataRow("sptAddressGet")
                    If Not IsNothing(addressInfo) Then
                        companyAddress = u.FormatAddress(addressInfo("Address1"), addressInfo("Address2"), addressInfo("Address3"),
                        addressInfo("City"), addressInfo("State"), addressInfo("PostalCode"), addressInfo("Country"))
                    End If
                End If
            End If

            If compLogo.Length > 0 Then
                compLogo = logo(compLogo)
            End If

            ' Empty entries are dropped, and each entry must parse as a positive Integer after
            ' trimming, so "12,,abc, 15" queries 12 and 15.
            Dim invoiceArray As String() = invoiceKeys.Split(New Char() {","c}, System.StringSplitOptions.RemoveEmptyEntries)
            If invoiceArray.Length > 0 Then
                For i As Integer = 0 To invoiceArray.Length - 1
                    Dim invoiceKey As Integer = 0
                    If Integer.TryParse(invoiceArray(i).Trim(), invoiceKey) AndAlso invoiceKey > 0 Then
                        d.RemoveParameters(False)
                        d.AddParameter("@AssociatedEntity", "tInvoice", 0, 0)
                        d.AddParameter("@EntityKey", invoiceKey, 0, 0)
                        Dim dtAttachments As DataTable = d.ExecuteDataTable("sptAttachmentGetEntityList")
                        ' The first result replaces the initial table and later ones are appended
                        ' by ItemArray. A first invoice with no attachments is replaced by the
                        ' next result rather than appended to.
                        If (dtAllAttachments.Rows.Count = 0) Then
                            dtAllAttachments = dtAttachments
                        Else
                            For Each dr As DataRow In dtAttachments.Rows
                                dtAllAttachments.Rows.Add(dr.ItemArray)
                            Next
                        End If
                    End If
                Next
            End If

        End Sub

    End Class
End Namespace
