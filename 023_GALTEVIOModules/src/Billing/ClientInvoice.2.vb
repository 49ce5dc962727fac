' Handles client invoice status changes requested over Fluorine remoting, plus two lookups for
' unapplied invoices and client details. Each public function starts with initRequest, reads its
' inputs from parms, reuses the shared d helper by clearing its parameters before each stored
' procedure call, and fills data for setResponse. Approve, reject and unapprove each call
' sptInvoiceChangeStatus and sptInvoiceGet and log an event through a DBSession loaded for the
' current user when the change goes through. Approve and reject also email the invoice creator
' through sendClientInvoiceEmail when the company preference is 1.
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine

Namespace Billing
Partial Public Class ClientInvoice
    Inherits TransactionEntryBase
    Implements GALTEVIO.Framework.IValidation

#Region "Constants"
    ''' <summary>
    ''' Action names recorded in the event log; each status-changing function passes one of them to
    ''' LogEvent.
    ''' </summary>
    Private Const ACTION_APPROVED As String = "Approved"
    Private Const ACTION_REJECTED As String = "Rejected"
    Private Const ACTION_UNAPPROVED As String = "Unapproved"
#End Region

    ''' <summary>
    ''' Requests status 4 with the caller's comments, then rereads the invoice. On failure the
    ''' response carries only the stored status. On success it carries the full header table, after
    ''' an optional email and an event log entry.
    ''' </summary>
    Function approve(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then Return response
        ' A missing or blank InvoiceKey becomes 0 and is still sent to the procedure.
        Dim invoiceKey As Long = u.OverrideBlank(parms("InvoiceKey"), 0L, "")
        Dim approvalComments = CStr(u.OverrideBlank(parms("ApprovalComments"), ""))
        Dim errMessage = ""

        ' The session supplies the user and company for LogEvent and for the email link.
        Dim s As New DBSession
        s.Load("user", userKey, False)

        d.RemoveParameters(False)
        d.AddParameter("@InvoiceKey", invoiceKey, 0, 0)
        d.AddParameter("@Status", 4, 0, 0)
        d.AddParameter("@ApprovalComments", approvalComments, 0, 0)

        d.ExecNonQuery("sptInvoiceChangeStatus")

        ' Only return values of -10 or lower count as a failure here. The code and the -10 base go
        ' to getApprovalErrorMsg to build the message text.
        If d.ReturnValue <= -10 Then
            errMessage = getApprovalErrorMsg(CInt(d.ReturnValue), -10)
            appendError(errMessage, "row", "", "")
        End If

        d.RemoveParameters(False)
        d.AddParameter("@InvoiceKey", invoiceKey, 0, 0)

        Dim ds As DataSet = d.ExecuteDataset("sptInvoiceGet")

        ' Expects sptInvoiceGet to return at least one row. The first row is converted so its
        ' fields can be read by name.
        Dim row As ASObject = getASObjectFromDataRow(ds.Tables(0).Rows(0))
        Dim status As Long = u.OverrideBlank(row("InvoiceStatus"), 0L, "")

        If errMessage.Length > 0 Then
            data.Add("status", status) 'DevNote: We'll return the original status anyway in case there is an error.
            Return setResponse()
        End If

        Dim invNumber As String = ""
        Dim clientID As String = ""
        Dim description As String = ""
        Dim userCreatedBy As Long = 0
        Dim projectKey As Long = 0

        If Not IsNothing(row) Then
            invNumber = u.OverrideBlank(row("InvoiceNumber")).Trim
            clientID = u.OverrideBlank(row("ClientID"))
            projectKey = u.OverrideBlank(row("ProjectKey"), 0L, "")
            ' The email goes out only when the company preference converts to exactly 1. Action 2
            ' selects the approved subject in sendClientInvoiceEmail.
            If u.OverrideBlank(f.GetPreference(companyKey, "ClientInvoiceApproverNotification"), 0L, "") = 1 Then
                userCreatedBy = u.OverrideBlank(row("CreatedByKey"), 0L, "")
                sendClientInvoiceEmail(CInt(invoiceKey), userCreatedBy, 2, s, invNumber)
            End If
        End If

        ' With number INV-7 and comment " late ", the description becomes "Invoice INV-7 was
        ' approved with this comment: late".
        If approvalComments.Length > 0 Then
            description = "Invoice " & invNumber & " was approved with this comment: " & approvalComments.Trim
        Else
            description = "Invoice " & invNumber & " was approved"
        End If

        f.LogEvent(s, "Client Invoice", invoiceKey, ACTION_APPROVED, projectKey, description, invNumber, clientID, 0L)

        data.Add("header", ds.Tables(0))

        Return setResponse()
    End Function

    ''' <summary>
    ''' Works like approve but requests status 3 and reads the invoice as a single DataRow. It
    ''' returns status 3 and the comments instead of the header table.
    ''' </summary>
    Function reject(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then Return response
        Dim invoiceKey As Long = u.OverrideBlank(parms("InvoiceKey"), 0L, "")
        Dim approvalComments = CStr(u.OverrideBlank(parms("ApprovalComments"), ""))
        Dim invoiceNumber As String = ""
        Dim clientID As String = ""
        Dim projectKey As Long = 0
        Dim description As String = ""
        Dim row As DataRow
        Dim userCreatedBy As Long = 0

        Dim s As New DBSession
        s.Load("user", userKey, False)

        d.RemoveParameters(False)
        d.AddParameter("@InvoiceKey", invoiceKey, 0, 0)
        ' A negative return value means the status change was refused, so the stored status is
        ' returned and no event is logged.
        d.AddParameter("@Status", 3, 0, 0) 'Rejected
        d.AddParameter("@ApprovalComments", approvalComments, 0, 0)

        d.ExecNonQuery("sptInvoiceChangeStatus")
        ' The code is captured here so the check below uses the status-change result rather than
        ' whatever d holds after sptInvoiceGet runs.
        Dim changeResult As Integer = CInt(d.ReturnValue)

        d.RemoveParameters(False)
        d.AddParameter("@InvoiceKey", invoiceKey, 0, 0)

        row = d.ExecuteDataRow(CommandType.StoredProcedure, "sptInvoiceGet")

        If changeResult < 0 Then
            appendError("The invoice could not be rejected.", "row", "", "")
            ' Status is added only when the invoice row was found; a null status reads as 0.
            If Not IsNothing(row) Then data.Add("status", u.OverrideNull(row("InvoiceStatus"), 0L))
            Return setResponse()
        End If

        If Not IsNothing(row) Then
            invoiceNumber = CStr(u.OverrideNull(row("InvoiceNumber"), "")).Trim
            clientID = CStr(u.OverrideNull(row("ClientID"), ""))
            projectKey = u.OverrideNull(row("ProjectKey"), 0L)
            If u.OverrideBlank(f.GetPreference(companyKey, "ClientInvoiceApproverNotification"), 0L, "") = 1 Then
                userCreatedBy = u.OverrideBlank(row("CreatedByKey"), 0L, "")
                sendClientInvoiceEmail(CInt(invoiceKey), userCreatedBy, 3, s, invoiceNumber)
            End If
        End If

        If approvalComments.Length > 0 Then
            description = "Invoice " & invoiceNumber & " was rejected with this comment: " & approvalComments.Trim
        Else
            description = "Invoice " & invoiceNumber & " was rejected"
        End If
        f.LogEvent(s, "Client Invoice", invoiceKey, ACTION_REJECTED, projectKey, description, invoiceNumber, clientID, 0L)

        data.Add("status", 3) 'status key for the rejected state

        data.Add("ApprovalComments", approvalComments)
        Return setResponse()
    End Function

    ''' <summary>
    ''' Reads the invoice first so its number, client and current status are known, then requests
    ''' status 1. On refusal the stored status is returned with a message. On success the event is
    ''' logged and status 1 is returned. Comments come back empty in both cases.
    ''' </summary>
    Function unapprove(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then Return response
        Dim f As New Framework.Functions
        Dim s As New DBSession
        s.Load("user", userKey, False)
        Dim invoiceKey As Long = u.OverrideBlank(parms("InvoiceKey"), 0L, "")
        Dim invoiceNumber As String = ""
        Dim clientID As String = ""
        Dim projectKey As Long = 0
        ' Stays 1 when the invoice row is missing or its status is null.
        Dim status As Integer = 1

        d.RemoveParameters(False)
        d.AddParameter("@InvoiceKey", invoiceKey, 0, 0)


        Dim row As DataRow

        row = d.ExecuteDataRow(CommandType.StoredProcedure, "sptInvoiceGet")

        If Not IsNothing(row) Then
            invoiceNumber = CStr(u.OverrideNull(row("InvoiceNumber"), "")).Trim
            clientID = CStr(u.OverrideNull(row("ClientID"), ""))
            projectKey = u.OverrideNull(row("ProjectKey"), 0L)
            status = CInt(u.OverrideNull(row("InvoiceStatus"), 1L))
        End If

        d.RemoveParameters(False)
        d.AddParameter("@InvoiceKey", invoiceKey, 0, 0)
        d.AddParameter("@Status", 1, 0, 0)
        d.ExecNonQuery("sptInvoiceChangeStatus")

        If d.ReturnValue < 0 Then
            ' Codes -1 to -5 map to specific messages. Any other negative code adds no error, but
            ' it still skips logging and returns the stored status.
            Select Case d.ReturnValue
                Case -1
                    appendError("You can not unapprove an invoice that has been applied as an advance billing to other invoices", "row", "", "")
                Case -2
                    appendError("You can not unapprove an invoice that has been applied as a credit to other invoices", "row", "", "")
                Case -3
                    appendError("You can not unapprove an invoice that has approved child invoices.", "row", "", "")
                Case -4
                    appendError("You can not unapprove an invoice with applied payments.", "row", "", "")
                Case -5
                    appendError("You can not unapprove a posted invoice.", "row", "", "")
            End Select
        Else
            f.LogEvent(s, "Client Invoice", invoiceKey, ACTION_UNAPPROVED, projectKey, "Invoice " & invoiceNumber & " was unapproved", invoiceNumber, clientID, 0L)
            status = 1
        End If

        data.Add("status", status)
        data.Add("ApprovalComments", "")

        Return setResponse()
    End Function

    ''' <summary>
    ''' Emails the invoice creator from the acting user's address. fromTo ends up holding the
    ''' creator's email and fullMessage the current user's. Mail is sent only when the creator has
    ''' an address that differs from the acting user's, so nobody is notified of their own action.
    ''' </summary>
    Public Sub sendClientInvoiceEmail(ByVal invoiceKey As Integer, ByVal createdByKey As Long, ByVal actionType As Integer, ByRef s As Framework.DBSession, Optional ByVal invoiceNumber As String = "")
        Dim fromTo As String = String.Empty
        Dim fullMessage As String = String.Empty
        Dim subject As String = String.Empty
        Dim row As DataRow = f.GetUserRow(createdByKey)
        If Not IsNothing(row) Then
            fromTo = u.OverrideNull(row("Email"), "")
        End If
        row = f.GetUserRow(userKey)
        If Not IsNothing(row) Then
            fullMessage = u.OverrideNull(row("Email"), "")
        End If

        ' Only actions 2 and 3 set a subject. For example, action 3 with number 1042 gives "A
        ' client invoice has been rejected (1042)".
        If actionType = 2 Then
            subject = "A client invoice has been approved"
        ElseIf actionType = 3 Then
            subject = "A client invoice has been rejected"
        End If

        If invoiceNumber.Length > 0 Then
            subject = subject & " (" & invoiceNumber & ")"
        End If

        Dim smtp As New SMTP(companyKey)
        If fromTo.Length > 0 Then
            If fromTo <> fullMessage Then
                With smtp
                    ' The body is rendered from email_invoice.aspx, with the user, invoice,
                    ' company and action in the query string, for example InvoiceKey=55&Action=2.
                    ' Nothing is sent if that call returns False.
                    If .GetBodyFromPage(s.CompanyKey, "billing", u.BuildLink("email_invoice.aspx", "UserKey=" & s.UserKey & "&InvoiceKey=" & invoiceKey & "&CompanyKey=" & s.CompanyKey & "&Action=" & actionType, False), True, True) Then
                        .Subject = subject
                        .AddTo(fromTo, "")
                        .From = fullMessage
                        .SendMail("", "", 0L)
                    End If
                End With
            End If

        End If
    End Sub

    ''' <summary>
    ''' Returns the rows of sptInvoiceGetUnappliedInvoice for the given client, invoice and GL
    ''' company as the UnappliedInvoices table. Each missing key is sent as 0.
    ''' </summary>
    Function getUnbilledTransactions(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then Return response
        'Prepare parameters to be passed to the stored procedure
        d.RemoveParameters(False)
        d.AddParameter("@ClientKey", u.DBValue(parms("ClientKey"), 0L), 0, 0)
        d.AddParameter("@InvoiceKey", u.DBValue(parms("InvoiceKey"), 0L), 0, 0)
        d.AddParameter("@GLCompanyKey", u.DBValue(parms("GLCompanyKey"), 0L), 0, 0)

        dt = d.ExecuteDataTable("sptInvoiceGetUnappliedInvoice")
        addTable(dt, "UnappliedInvoices", "")

        Return setResponse()
    End Function

    Function getClientInfo(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then Return response
        d.RemoveParameters(False)
        ' The lowercase clientKey parameter is passed as @CompanyKey, so the client is read
        ' through sptCompanyGet. A blank value becomes 0.
        d.AddParameter("@CompanyKey", u.OverrideBlank(parms("clientKey"), 0L, ""), 0, 0)

        dt = d.ExecuteDataTable("sptCompanyGet")
        addTable(dt, "ClientInfo", "")

        Return setResponse()
    End Function

End Class
End Namespace
