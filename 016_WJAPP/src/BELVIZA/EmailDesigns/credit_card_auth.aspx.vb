' Builds a card payment thank-you email in two modes chosen by io("checkList"). With no check
' list, one check is loaded by key and a message is resolved from it. With a check list, the
' amount, company name, date, reference and message come straight from io. Both modes then load
' applied invoice rows into dr2 with an inline query, optionally narrowed by an invoice list.
' ToKeyList turns comma lists into numeric-only text for the IN clauses.
Imports Core = MELVOTRO.MELVOTRO

Namespace WJAPP.EmailDesigns
    Public Class credit_card_auth
        Inherits WJAPP.EmailBase

        Protected checkAmount As Double
        Protected companyName As String
        Protected checkDate As DateTime
        Protected refNumber As String
        Protected invoiceList As String
        Protected receiptOrInvoice As String
        Protected emailMessage As String

        Protected dr2 As DataTable

        Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
            If Not initRequest(True) Then
                setResponseAccessDenied()
            End If
            If key = 0 Then
                responseEnd()
            End If
            ' "Invoice" is used only when the io value is exactly "invoice"; anything else,
            ' including no value, gives "Receipt".
            receiptOrInvoice = "Receipt"
            If io("receiptOrInvoice") = "invoice" Then
                receiptOrInvoice = "Invoice"
            End If

            Dim dr As DataRow
            Dim drCompany As DataRow
            dr = f.GetPreferenceRow(companyKey)

            If u.OverrideBlank(io("checkList"), "") = "" Then
                d.RemoveParameters(False)
                d.AddParameter("@CheckKey", key, 0, 0)
                Dim drCheck As DataRow = d.ExecuteDataRow("sptCheckGet")
                If Not IsNothing(drCheck) Then
                    checkAmount = u.OverrideNull(drCheck("CheckAmount"), 0, 2)
                    companyName = u.OverrideBlank(drCheck("GLCompanyName"), f.GetCompanyName(companyKey))
                    checkDate = u.OverrideBlank(io("checkDate"), u.OverrideNull(drCheck("CheckDate"), ""))
                    refNumber = u.OverrideBlank(drCheck("ReferenceNumber"), "")
                    ' Message precedence: an io emailMessage wins. Otherwise, with UseGLCompany =
                    ' 1, the GL company's message is used, falling back to the company default
                    ' when it is blank or the GL row is missing. Without that setting, the company
                    ' default is used directly.
                    If u.OverrideBlank(dr("UseGLCompany"), 0, "") = 1 Then
                        If u.OverrideBlank(io("emailMessage"), "") = "" Then
                            drCompany = f.GetGLCompanyRow(u.OverrideBlank(drCheck("GLCompanyKey"), 0, ""))
                            If Not IsNothing(drCompany) Then
                                emailMessage = u.OverrideBlank(drCompany("GLCoDefaultCCReceiptMessage"), u.OverrideBlank(dr("DefaultCCReceiptMessage"), ""))
                            Else
                                emailMessage = u.OverrideBlank(dr("DefaultCCReceiptMessage"), "")
                            End If
                        Else
                            emailMessage = io("emailMessage")
                        End If
                    Else
                        If u.OverrideBlank(io("emailMessage"), "") = "" Then
                            emailMessage = u.OverrideBlank(dr("DefaultCCReceiptMessage"), "")
                        Else
                            emailMessage = io("emailMessage")
                        End If
                    End If
                End If
                ' This is outside the row check, so an io checkDate sets the date even when no
                ' check row was found.
                If Not IsNothing(io("checkDate")) Then
                    checkDate = io("checkDate")
                End If
                emailHeading = "|36962|Thank you for your payment|"
                d.RemoveParameters(False)
                d.AddParameter("@CheckKey", key, 0, 0)
                ' Applied invoices are joined through tCheckAppl on this check key. A given
                ' invoiceList goes through ToKeyList, so "5, 9" adds i.InvoiceKey in (5,9).
                Dim qry As String = "Select InvoiceNumber As [ReferenceNumber], InvoiceDate As [ReceiptDate],Amount"
                qry += " from tInvoice i (nolock)"
                qry += " INNER Join tCheckAppl ca (nolock) ON i.InvoiceKey = ca.InvoiceKey"
                qry += " And CheckKey = @CheckKey"
                invoiceList = u.OverrideBlank(io("invoiceList"), "")
                If invoiceList.Length > 0 Then
                    qry += " And i.InvoiceKey in (" & ToKeyList(invoiceList) & ")"
                End If
                dr2 = d.ExecuteDataTable(CommandType.Text, qry)
            Else
                ' In list mode the company name falls back to the company's own name when
                ' glCompanyName is blank.
                checkAmount = u.OverrideNull(io("checkAmount"), 0, 2)
                companyName = u.OverrideBlank(io("glCompanyName"), f.GetCompanyName(companyKey))
                checkDate = u.OverrideNull(io("checkDate"), "")
                refNumber = u.OverrideBlank(io("refrenceNumber"), "")
                emailMessage = u.OverrideBlank(io("emailMessage"), "")
                emailHeading = "|36962|Thank you for your payment|"
                d.RemoveParameters(False)
                d.AddParameter("@CheckKey", key, 0, 0)
                Dim qry As String = "Select InvoiceNumber As [ReferenceNumber], InvoiceDate As [ReceiptDate],Amount"
                qry += " from tInvoice i (nolock)"
                qry += " INNER Join tCheckAppl ca (nolock) ON i.InvoiceKey = ca.InvoiceKey"
                ' Every check in the list is matched; for example, "3,4" gives CheckKey in (3,4).
                qry += " And CheckKey in (" & ToKeyList(Convert.ToString(io("checkList"))) & ")"
                invoiceList = u.OverrideBlank(io("invoiceList"), "")
                If invoiceList.Length > 0 Then
                    qry += " And i.InvoiceKey in (" & ToKeyList(invoiceList) & ")"
                End If
                dr2 = d.ExecuteDataTable(CommandType.Text, qry)

            End If
        End Sub

        ''' <summary>
        ''' Keeps only the comma-separated parts that parse as Long after trimming, rewritten in
        ''' invariant form. For example, " 12, x,7" gives "12,7". Nothing, blank or all-invalid
        ''' input gives "0", so the IN clause is never empty.
        ''' </summary>
        Private Shared Function ToKeyList(ByVal value As String) As String
            Dim keys As New List(Of String)
            For Each part As String In If(value, "").Split(","c)
                Dim partKey As Long
                If Long.TryParse(part.Trim(), partKey) Then keys.Add(partKey.ToString(Globalization.CultureInfo.InvariantCulture))
            Next
            If keys.Count = 0 Then Return "0"
            Return String.Join(",", keys)
        End Function

    End Class
End Namespace
