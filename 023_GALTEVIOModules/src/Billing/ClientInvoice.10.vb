' Approves a batch of client invoices passed as a comma-separated key list. The keys are loaded
' into a session temp table, a stored procedure fills each row's outcome code, and the rows are
' returned with a readable message. Each row with a positive code has its invoice fetched and an
' event logged, and an approval may also send an email if the company preference is set. The
' connection stays open through every step because the temp table exists only on that connection.
Option Strict Off
Option Explicit On

Imports GALTEVIO.Framework
Imports System.Data.SqlClient
Imports System.Linq
Imports com.TheSilentGroup.Fluorine

Namespace Billing
Partial Public Class ClientInvoice
    Inherits TransactionEntryBase
    Implements GALTEVIO.Framework.IValidation

    Private Const ACTION_SUBMITTED As String = "Submitted"

    ''' <summary>
    ''' Replaces any "parameters" entry on the caller's request with one holding the key. It then
    ''' runs the billing invoice report without URL encoding and returns the file name the report
    ''' gives back.
    ''' </summary>
    Private Function RunEmailReport(ByVal request As ASObject, ByVal Key As String) As String

        Dim ro As New ASObject
        ro.Item("InvoiceKeys") = Key
        request.Item("parameters") = ro

        Dim report As New GALTEVIO.Reports.StandardReports.BillingInvoice
        report.DoNotUseURLEncoding = True
        Dim reportObject As ASObject = report.run(request)

        Return reportObject("fileName")

    End Function

    Private Sub UpdateEmailedFlag(ByVal Key As String)

        ' Clears parameters left from earlier calls so they are not sent with this procedure.
        d.RemoveParameters(False)
        d.AddParameter("@InvoiceKey", Key)
        d.ExecNonQuery("sptInvoiceUpdateEmailedFlag")

    End Sub

    Public Function approveInvoices(ByVal request As ASObject) As ASObject

        If Not initRequest(request, True) Then
            Return response
        End If

        Dim Session As New GALTEVIO.Framework.DBSession
        Session.Load("user", userKey)

        Dim invoiceKeys As String = parms("invoiceKeys")
        ' An empty key list ends here with an error message, before any database work.
        If invoiceKeys.Length = 0 Then
            data.Item("error") = "No Invoices have been selected"
            Return response
        End If

        ' Keeps one connection open so #tInvoice stays alive between calls; the Finally block
        ' restores the setting.
        d.AutoCloseConnection = False
        Try

        d.RemoveParameters(False)
        ' A failed CREATE is ignored so an existing table on this connection is reused, and
        ' TRUNCATE empties any rows left in it.
        Try : d.ExecNonQuery(CommandType.Text, "CREATE TABLE #tInvoice (InvoiceKey int null, ClientFullName varchar(250) null, InvoiceNumber varchar(35) null, InvoiceTotalAmount money null, InvoiceStatus int null, ApprovedByKey int null, ErrorNum int null)", True) : Catch : End Try
        Try : d.ExecNonQuery(CommandType.Text, "TRUNCATE TABLE #tInvoice", True) : Catch : End Try

        Dim invoiceKey As String
        Dim Keys() As String = Split(invoiceKeys, ",")
        For Each invoiceKey In Keys
            ' CLng turns each key into a number, so "12,7" inserts rows 12 and 7 and a non-numeric
            ' entry throws.
            d.ExecNonQuery(CommandType.Text, "INSERT #tInvoice (InvoiceKey) VALUES (" & CLng(invoiceKey) & ")", True)
        Next

        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@UserKey", userKey)
        d.AddParameter("@ApprovalComments", DBNull.Value)
        ' The inserts leave ErrorNum null, so any code read back below comes from this procedure.
        d.ExecNonQuery("sptInvoiceChangeStatusMultiple")

        Dim strSql As String
        strSql = "SELECT * "
        ' Codes 1 and 2 are successes and the negative codes are specific refusals; null and every
        ' other value get the generic error text.
        strSql &= " ,CASE "
        strSql &= " WHEN ErrorNum = 1 THEN 'Approved' "
        strSql &= " WHEN ErrorNum = 2 THEN 'Submitted for Approval' "
        strSql &= " WHEN ErrorNum = -99 THEN 'You are not the approver of the invoice' "
        strSql &= " WHEN ErrorNum = -999 THEN 'The invoice is already approved' "
        strSql &= " ELSE 'There was an error approving the invoice' "
        strSql &= " END AS ErrorMessage "
        strSql &= " FROM #tInvoice "

        d.RemoveParameters(False)
        Dim dt = d.ExecuteDataTable(CommandType.Text, strSql)
        data.Add("invoice", dt)

        Dim projectKey As Long, ClientID As String, invoiceNumber As String
        Dim creatorKey As Long = 0

        Dim ds As DataSet
        Dim invoice As ASObject

        Dim actionText As String = ""

        For Each dr As DataRow In dt.Rows

            projectKey = 0 : invoiceNumber = "" : ClientID = ""

            ' Only positive codes are processed further; a null code counts as 0 and is only
            ' reported in the returned table.
            If OverrideNull(dr("ErrorNum"), 0) > 0 Then

                invoiceKey = OverrideNull(dr("InvoiceKey"))

                d.RemoveParameters(False)
                d.AddParameter("@InvoiceKey", invoiceKey)

                ds = d.ExecuteDataset("sptInvoiceGet")
                ' Uses the first row of the first result table.
                invoice = getASObjectFromDataRow(ds.Tables(0).Rows(0))

                If Not IsNothing(invoice) Then
                    projectKey = invoice("ProjectKey")
                    invoiceNumber = invoice("InvoiceNumber")
                    ClientID = OverrideBlank(invoice("ClientID"))
                    creatorKey = OverrideBlank(invoice("CreatedByKey"), 0, "")

                    If OverrideNull(dr("ErrorNum"), 0) = 1 Then

                        actionText = "Invoice " & invoiceNumber & " was approved"

                        ' A blank preference counts as 0, so mail goes out only when the
                        ' preference equals 1.
                        If OverrideBlank(f.GetPreference(companyKey, "ClientInvoiceApproverNotification"), 0, "") = 1 Then
                            sendClientInvoiceEmail(invoiceKey, creatorKey, 2, Session, invoiceNumber)
                        End If

                    Else

                        actionText = "Invoice " & invoiceNumber & " was submitted for approval"

                    End If

                End If

                ' Both outcomes are logged under the same action, and only the text tells them
                ' apart.
                f.LogEvent(Session, "Client Invoice", invoiceKey, ACTION_SUBMITTED, projectKey, actionText, invoiceNumber, ClientID)

            End If

        Next

        Finally
        Try : d.ExecNonQuery(CommandType.Text, "DROP TABLE #tInvoice", True) : Catch : End Try
        d.AutoCloseConnection = True
        End Try

        Return setResponse()


    End Function

End Class
End Namespace
