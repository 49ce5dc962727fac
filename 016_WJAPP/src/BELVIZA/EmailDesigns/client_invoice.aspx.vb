' Prepares a client invoice email. The body, footer and company details come from emailData. The
' sender's name, address and logo are taken either from a GL company or from the main company and
' its default address, and the attachments of each listed invoice are merged into one table.
' companyInfo's useGLCompanyMessage flag chooses the identity source, and the logo path is passed
' through logo only when it is nonempty.
Imports Core = MELVOTRO.MELVOTRO
Imports com.TheSilentGroup

Namespace WJAPP.EmailDesigns
    Public Class client_invoice
        Inherits WJAPP.EmailBase

        Protected body As String
        Protected footer As String
        Protected invoiceKeys As String
        Protected companyInfo As Fluorine.ASObject
        Protected companyAddress As String = ""
        Protected companyName As String = ""
        Protected compLogo As String
        ''' <summary>
        ''' Starts as an empty table. The first attachment result replaces it and later results are
        ''' appended row by row, so every row follows the columns of the table that replaced it.
        ''' </summary>
        Protected dtAllAttachments As New DataTable
        Protected includeInvoiceAttachments As Integer

        Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
            If Not initRequest(True) Then
                setResponseAccessDenied()
            End If
            body = u.OverrideBlank(emailData("body"))
            footer = u.OverrideBlank(emailData("footer"))
            companyInfo = emailData("companyInfo")
            includeInvoiceAttachments = emailData("includeInvoiceAttachments")
            Dim invoiceArray As String() = Nothing
            ' invoiceArray stays Nothing when invoiceKeys is blank, which skips the attachment
            ' loop; "12,15" gives two entries.
            If u.OverrideBlank(emailData("invoiceKeys")).Length > 0 Then
                invoiceArray = emailData("invoiceKeys").ToString.Split(","c)
            End If
            ' In the GL branch the name comes from companyInfo, while the address and logo come
            ' from the GL company row.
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
                ' The default address is looked up only for a key above 0; otherwise
                ' companyAddress keeps its empty default.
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

            If invoiceArray IsNot Nothing AndAlso invoiceArray.Length > 0 Then
                For i As Integer = 0 To invoiceArray.Length - 1
                    ' Only entries above 0 query attachments; for example, "12,0" queries invoice
                    ' 12 only.
                    If invoiceArray(i) > 0 Then
                        d.RemoveParameters(False)
                        d.AddParameter("@AssociatedEntity", "tInvoice", 0, 0)
                        d.AddParameter("@EntityKey", Convert.ToInt32(invoiceArray(i)), 0, 0)
                        Dim dtAttachments As DataTable = d.ExecuteDataTable("sptAttachmentGetEntityList")
                        ' Example: with invoices 12 and 15 having 2 and 3 attachments, 12's table
                        ' becomes dtAllAttachments and 15's rows are added, giving 5. If the first
                        ' invoice has no attachments, the count stays 0, so the next result
                        ' replaces it instead of being appended.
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

            If compLogo.Length > 0 Then
                compLogo = logo(compLogo)
            End If
        End Sub

    End Class
End Namespace
