' Lists unposted vendor invoices, credit card charges, vendor payments, client invoices, receipts
' and journal entries, then posts one chosen item to the general ledger. getData reads flags from
' parms and runs one text query per enabled kind, passing each result to addTable under its own
' name. postData takes one item from parms("Selected") and calls the stored procedure for its
' Entity value. Because postData branches on the literal Entity text that getData writes into
' every row, the two methods must keep those strings identical. Both methods start with
' initRequest and end with setResponse.
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.Mail
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine

Namespace GL
''' <summary>
''' The two public functions share no fields of their own; each call loads its own DBSession for the
''' user's company and session settings.
''' </summary>
Public Class PostSubLedgers
    Inherits RemoteObjectHandler

    ''' <summary>
    ''' Builds up to six result sets, one for each kind whose flag in parms equals 1. A kind whose
    ''' flag is anything else adds no table at all, rather than an empty one. The rows share one
    ''' column order, with the seventh column named VendorKey or ClientKey depending on the kind.
    ''' </summary>
    Public Function getData(ByVal request As ASObject) As ASObject

        ' When initRequest returns False, the response as it stands goes back and no query runs.
        If Not initRequest(request, True, False) Then
            Return response
        End If

        Dim f As New GALTEVIO.Framework.Functions
        Dim query As String
        ' Computed once and reused by every block below; when True, each query gets a subquery on
        ' tUserGLCompanyAccess for this userKey.
        Dim bGLRestricted As Boolean = f.restrictToGLCompany(userKey)

        Dim dbLocal As New DBSession
        dbLocal.Load("user", userKey, False)
        ' Every query below, except the receipts query, filters on this company key; the receipts
        ' query filters on the client's OwnerCompanyKey instead.
        Dim lCompanyKey As Long = CLng(dbLocal.CompanyKey)

        db.RemoveParameters(False)

        ' Vendor invoices and credit card charges read the same tVoucher rows and differ only in
        ' the CreditCard test, so a voucher lands in exactly one of the two lists; a null
        ' CreditCard counts as 0, which puts it with vendor invoices.
        If parms("VendorInvoices") = 1 Then
            ' selected = 1 and Status 'Unposted' are constants on every row. Only vouchers with
            ' Posted = 0 and Status = 4 qualify, and inner joining tCompany on VendorKey drops any
            ' voucher whose vendor has no tCompany row.
            query = "select v.VoucherKey as EntityKey,'Vendor Invoices' as Entity, v.InvoiceNumber as Reference, 1 as selected, 'Unposted' as Status, " _
                & "v.PostingDate as PostingDate, " _
                & "v.VendorKey, c.VendorID as Company, v.GLCompanyKey, glc.GLCompanyID as GLCompanyID, " _
                & "v.ClassKey, cl.ClassID as ClassID, v.OfficeKey, vo.OfficeID as OfficeID, v.ProjectKey, p.ProjectNumber + ' - ' + p.ProjectName as Project, VoucherTotal as Amount, " _
                & "v.VoucherID " _
                & "from tVoucher v (nolock) " _
                & "inner join tCompany c (nolock) on v.VendorKey = c.CompanyKey " _
                & "left outer join tClass cl (nolock) on v.ClassKey = cl.ClassKey " _
                & "left outer join tOffice vo (nolock) on v.OfficeKey = vo.OfficeKey " _
                & "left outer join tGLCompany glc (nolock) on v.GLCompanyKey = glc.GLCompanyKey " _
                & "left outer join tProject p (nolock) on v.ProjectKey = p.ProjectKey " _
                & "Where v.CompanyKey = " & lCompanyKey _
                & " and v.Posted = 0 and v.Status = 4" _
                & " and isnull(v.CreditCard,0) = 0 "

            'Optional Filters
            If OverrideBlank(parms("StartDate"), "").Length > 0 Then query &= " and v.PostingDate >= '" & Replace(CStr(parms("StartDate")), "'", "''") & "'"
            ' Both date bounds are inclusive. Any single quote in the value is doubled so the
            ' value stays inside its one quoted literal, so a'b is sent as 'a''b'.
            If OverrideBlank(parms("EndDate"), "").Length > 0 Then query &= " and v.PostingDate <= '" & Replace(CStr(parms("EndDate")), "'", "''") & "'"
            ' Only a key greater than zero adds this filter; for example, GLCompanyKey 7 appends "
            ' and v.GLCompanyKey = '7'", while a key of 0 leaves all GL companies in the list.
            If OverrideBlank(parms("GLCompanyKey"), -1, "") > 0 Then query &= " and v.GLCompanyKey = '" & Replace(CStr(parms("GLCompanyKey")), "'", "''") & "'"
            ' This applies on top of any single GLCompanyKey filter, so a restricted user who
            ' picks a GL company without access gets no rows.
            If bGLRestricted Then query &= " and v.GLCompanyKey in (SELECT GLCompanyKey FROM tUserGLCompanyAccess (NOLOCK) WHERE UserKey = " & userKey & ") "

            db.RemoveParameters(False)
            ' The table name is what the client reads the list by; the other blocks use
            ' creditCardCharges, payments, clientInvoices, receipts and journalEntries.
            addTable(db.ExecuteDataTable(CommandType.Text, query), "vendorInvoices", "")

        End If

        If parms("CreditCardCharges") = 1 Then
            ' Same columns and filters as the vendor invoice query, but only vouchers whose
            ' CreditCard flag is 1.
            query = "select v.VoucherKey as EntityKey,'Credit Card Charges' as Entity, v.InvoiceNumber as Reference, 1 as selected, 'Unposted' as Status, " _
                & "v.PostingDate as PostingDate, " _
                & "v.VendorKey, c.VendorID as Company, v.GLCompanyKey, glc.GLCompanyID as GLCompanyID, " _
                & "v.ClassKey, cl.ClassID as ClassID, v.OfficeKey, vo.OfficeID as OfficeID, v.ProjectKey, p.ProjectNumber + ' - ' + p.ProjectName as Project, VoucherTotal as Amount, " _
                & "v.VoucherID " _
                & "from tVoucher v (nolock) " _
                & "inner join tCompany c (nolock) on v.VendorKey = c.CompanyKey " _
                & "left outer join tClass cl (nolock) on v.ClassKey = cl.ClassKey " _
                & "left outer join tOffice vo (nolock) on v.OfficeKey = vo.OfficeKey " _
                & "left outer join tGLCompany glc (nolock) on v.GLCompanyKey = glc.GLCompanyKey " _
                & "left outer join tProject p (nolock) on v.ProjectKey = p.ProjectKey " _
                & "Where v.CompanyKey = " & lCompanyKey _
                & " and v.Posted = 0 and v.Status = 4" _
                & " and isnull(v.CreditCard,0) = 1 "

            'Optional Filters
            If OverrideBlank(parms("StartDate"), "").Length > 0 Then query &= " and v.PostingDate >= '" & Replace(CStr(parms("StartDate")), "'", "''") & "'"
            If OverrideBlank(parms("EndDate"), "").Length > 0 Then query &= " and v.PostingDate <= '" & Replace(CStr(parms("EndDate")), "'", "''") & "'"
            If OverrideBlank(parms("GLCompanyKey"), -1, "") > 0 Then query &= " and v.GLCompanyKey = '" & Replace(CStr(parms("GLCompanyKey")), "'", "''") & "'"
            If bGLRestricted Then query &= " and v.GLCompanyKey in (SELECT GLCompanyKey FROM tUserGLCompanyAccess (NOLOCK) WHERE UserKey = " & userKey & ") "

            db.RemoveParameters(False)
            addTable(db.ExecuteDataTable(CommandType.Text, query), "creditCardCharges", "")

        End If

        ' Payments have no office or project, so those four columns come back as nulls to keep the
        ' shared column order.
        If parms("Payments") = 1 Then
            ' Only payments with a CheckNumber are listed; an unposted payment whose CheckNumber
            ' is null never appears. The check number becomes the Reference shown and later echoed
            ' into error text.
            query = "Select pm.PaymentKey as EntityKey,'Payments' as Entity, pm.CheckNumber as Reference, 1 as selected, 'Unposted' as Status, " _
                & "pm.PostingDate as PostingDate, " _
                & "pm.VendorKey, c.VendorID as Company, pm.GLCompanyKey, glc.GLCompanyID as GLCompanyID, " _
                & "pm.ClassKey, cl.ClassID as ClassID, null as OfficeKey, null as OfficeID, null as ProjectKey, null as Project, pm.PaymentAmount as Amount, " _
                & "null as VoucherID " _
                & "from tPayment pm (nolock) " _
                & "inner join tCompany c (nolock) on pm.VendorKey = c.CompanyKey " _
                & "left outer join tClass cl (nolock) on pm.ClassKey = cl.ClassKey " _
                & "left outer join tGLCompany glc (nolock) on pm.GLCompanyKey = glc.GLCompanyKey " _
                & "Where pm.CompanyKey = " & lCompanyKey _
                & " and pm.Posted = 0 and pm.CheckNumber IS NOT NULL"

            'Optional Filters
            If OverrideBlank(parms("StartDate"), "").Length > 0 Then query &= " and pm.PostingDate >= '" & Replace(CStr(parms("StartDate")), "'", "''") & "'"
            If OverrideBlank(parms("EndDate"), "").Length > 0 Then query &= " and pm.PostingDate <= '" & Replace(CStr(parms("EndDate")), "'", "''") & "'"
            If OverrideBlank(parms("GLCompanyKey"), -1, "") > 0 Then query &= " and pm.GLCompanyKey = '" & Replace(CStr(parms("GLCompanyKey")), "'", "''") & "'"
            If bGLRestricted Then query &= " and pm.GLCompanyKey in (SELECT GLCompanyKey FROM tUserGLCompanyAccess (NOLOCK) WHERE UserKey = " & userKey & ") "

            db.RemoveParameters(False)
            addTable(db.ExecuteDataTable(CommandType.Text, query), "payments", "")

        End If

        If parms("ClientInvoices") = 1 Then
            ' Client invoices use ClientKey in the seventh column and need InvoiceStatus = 4 as
            ' well as Posted = 0.
            query = "select i.InvoiceKey as EntityKey, 'Client Invoices' as Entity, i.InvoiceNumber as Reference, 1 as selected, 'Unposted' as Status, " _
                & "i.PostingDate as PostingDate, " _
                & "i.ClientKey, c.CustomerID as Company, i.GLCompanyKey, glc.GLCompanyID as GLCompanyID, " _
                & "i.ClassKey, cl.ClassID as ClassID, i.OfficeKey, ivo.OfficeID as OfficeID, i.ProjectKey, p.ProjectNumber + ' - ' + p.ProjectName as Project, i.InvoiceTotalAmount as Amount, " _
                & "null as VoucherID " _
                & "from tInvoice i (nolock) " _
                & "inner join tCompany c (nolock) on i.ClientKey = c.CompanyKey " _
                & "left outer join tClass cl (nolock) on i.ClassKey = cl.ClassKey " _
                & "left outer join tOffice ivo (nolock) on i.OfficeKey = ivo.OfficeKey " _
                & "left outer join tGLCompany glc (nolock) on i.GLCompanyKey = glc.GLCompanyKey " _
                & "left outer join tProject p (nolock) on i.ProjectKey = p.ProjectKey " _
                & "Where i.CompanyKey = " & lCompanyKey _
                & " and i.Posted = 0 and i.InvoiceStatus = 4"

            'Optional Filters
            If OverrideBlank(parms("StartDate"), "").Length > 0 Then query &= " and i.PostingDate >= '" & Replace(CStr(parms("StartDate")), "'", "''") & "'"
            If OverrideBlank(parms("EndDate"), "").Length > 0 Then query &= " and i.PostingDate <= '" & Replace(CStr(parms("EndDate")), "'", "''") & "'"
            If OverrideBlank(parms("GLCompanyKey"), -1, "") > 0 Then query &= " and i.GLCompanyKey = '" & Replace(CStr(parms("GLCompanyKey")), "'", "''") & "'"
            If bGLRestricted Then query &= " and i.GLCompanyKey in (SELECT GLCompanyKey FROM tUserGLCompanyAccess (NOLOCK) WHERE UserKey = " & userKey & ") "

            db.RemoveParameters(False)
            addTable(db.ExecuteDataTable(CommandType.Text, query), "clientInvoices", "")

        End If

        If parms("Receipts") = 1 Then
            ' Entity is the singular 'Receipt', which is the exact text postData matches. The
            ' company scope comes from the joined client's OwnerCompanyKey rather than a column on
            ' tCheck.
            query = "select ck.CheckKey as EntityKey, 'Receipt' as Entity, ck.ReferenceNumber as Reference, 1 as selected, 'Unposted' as Status, " _
                & "ck.PostingDate as PostingDate, " _
                & "ck.ClientKey, c.CustomerID as Company, ck.GLCompanyKey, glc.GLCompanyID as GLCompanyID, " _
                & "ck.ClassKey, cl.ClassID as ClassID, null as OfficeKey, null as OfficeID, null as ProjectKey, null as Project, ck.CheckAmount as Amount, " _
                & "null as VoucherID " _
                & "from tCheck ck (nolock) " _
                & "inner join tCompany c (nolock) on ck.ClientKey = c.CompanyKey " _
                & "left outer join tClass cl (nolock) on ck.ClassKey = cl.ClassKey " _
                & "left outer join tGLCompany glc (nolock) on ck.GLCompanyKey = glc.GLCompanyKey " _
                & "Where c.OwnerCompanyKey = " & lCompanyKey _
                & " and ck.Posted = 0"

            'Optional Filters
            If OverrideBlank(parms("StartDate"), "").Length > 0 Then query &= " and ck.PostingDate >= '" & Replace(CStr(parms("StartDate")), "'", "''") & "'"
            If OverrideBlank(parms("EndDate"), "").Length > 0 Then query &= " and ck.PostingDate <= '" & Replace(CStr(parms("EndDate")), "'", "''") & "'"
            If OverrideBlank(parms("GLCompanyKey"), -1, "") > 0 Then query &= " and ck.GLCompanyKey = '" & Replace(CStr(parms("GLCompanyKey")), "'", "''") & "'"
            If bGLRestricted Then query &= " and ck.GLCompanyKey in (SELECT GLCompanyKey FROM tUserGLCompanyAccess (NOLOCK) WHERE UserKey = " & userKey & ") "

            db.RemoveParameters(False)
            addTable(db.ExecuteDataTable(CommandType.Text, query), "receipts", "")

        End If

        If parms("JournalEntries") = 1 Then
            ' Journal entries carry no client, class, office or project, so those columns are
            ' null, and the GL company join is outer, so entries without one still list.
            query = "select je.JournalEntryKey as EntityKey, 'Journal Entries' as Entity, je.JournalNumber as Reference, 1 as selected, 'Unposted' as Status, " _
                & "je.PostingDate as PostingDate, " _
                & "null as ClientKey, null as Company, je.GLCompanyKey,glc.GLCompanyID as GLCompanyID, " _
                & "null as ClassKey, null as ClassID, null as OfficeKey, null as OfficeID, null as ProjectKey, null as Project, " _
                & "(Select Sum(DebitAmount) from tJournalEntryDetail jd (nolock) Where JournalEntryKey = je.JournalEntryKey) as Amount, " _
                & "null as VoucherID " _
                & "from tJournalEntry je (nolock) " _
                & "left outer join tGLCompany glc (nolock) on je.GLCompanyKey = glc.GLCompanyKey " _
                & "where je.CompanyKey = " & lCompanyKey _
                & " and je.Posted = 0"

            'Optional Filters
            If OverrideBlank(parms("StartDate"), "").Length > 0 Then query &= " and je.PostingDate >= '" & Replace(CStr(parms("StartDate")), "'", "''") & "'"
            If OverrideBlank(parms("EndDate"), "").Length > 0 Then query &= " and je.PostingDate <= '" & Replace(CStr(parms("EndDate")), "'", "''") & "'"
            If OverrideBlank(parms("GLCompanyKey"), -1, "") > 0 Then query &= " and je.GLCompanyKey = '" & Replace(CStr(parms("GLCompanyKey")), "'", "''") & "'"
            If bGLRestricted Then query &= " and je.GLCompanyKey in (SELECT GLCompanyKey FROM tUserGLCompanyAccess (NOLOCK) WHERE UserKey = " & userKey & ") "

            db.RemoveParameters(False)
            addTable(db.ExecuteDataTable(CommandType.Text, query), "journalEntries", "")

        End If

        ' Every enabled list has been added by this point; setResponse builds the reply from them.
        Return setResponse()

    End Function

    ''' <summary>
    ''' Posts exactly one item per call, taken from parms("Selected"), so a client posting many rows
    ''' calls this once per row. On success the reply echoes Entity and EntityKey; on failure it
    ''' carries an error naming the item.
    ''' </summary>
    Public Function postData(ByVal request As ASObject) As ASObject

        If Not initRequest(request, True, False) Then
            Return response
        End If

        Dim dbLocal As New DBSession
        dbLocal.Load("user", userKey, False)
        Dim f As New GALTEVIO.Framework.Functions

        Dim row As DataRow, errorMessage As String
        Dim iCompanyKey As Integer = dbLocal.CompanyKey

        ' entity picks the branch below; text that matches no Case runs no procedure and raises no
        ' error.
        Dim selected As ASObject = parms("Selected"), entity As String = OverrideBlank(selected("Entity"))
        Dim entityKey As Integer = OverrideBlank(selected("EntityKey"), 0, "")
        ' A missing or blank GLCompanyKey falls back to 0, which sends the closing-date lookup to
        ' the session value below.
        Dim GLCompanyKey As Long = OverrideBlank(selected("GLCompanyKey"), 0, "")

        Try
            ' The closing date is only used inside error messages. With MultiCompanyClosingDate =
            ' 1 and GLCompanyKey 12, it is GLCloseDate from GL company 12's row, or "" when that
            ' is null; with GLCompanyKey 0 it is the session's GL_GLClosedDate.
            Dim closingDate As String

            'Get Closing Date
            If dbLocal.Session("MultiCompanyClosingDate") = 1 And GLCompanyKey > 0 Then
                row = f.GetGLCompanyRow(GLCompanyKey)
                closingDate = OverrideNull(row("GLCloseDate"), "")
            Else
                closingDate = dbLocal.Session("GL_GLClosedDate")
            End If

            ' The Case labels must match the Entity strings written by getData character for
            ' character.
            Select Case entity

                ' Each branch passes the session's company key and the item key, runs one stored
                ' procedure, then reads db.ReturnValue.
                Case "Vendor Invoices"
                    db.RemoveParameters(False)
                    db.AddParameter("@CompanyKey", iCompanyKey, 0, 0)
                    db.AddParameter("@VoucherKey", entityKey, 0, 0)
                    db.ExecNonQuery("spGLPostVoucher")
                    ' A return value below 1 is a failure: 1 passes, while 0 or -3 is handed to
                    ' GetPostingErrorMessage with the "VOUCHER" code and the closing date in the
                    ' user's culture.
                    If db.ReturnValue < 1 Then
                        errorMessage = f.GetPostingErrorMessage("VOUCHER", CInt(db.ReturnValue), ToLocalDate(closingDate, dbLocal.Culture))
                        appendError("Vendor Invoice: " & OverrideNull(selected("Reference")) & " Vendor ID: " & OverrideNull(selected("Company")) & " " & errorMessage, entity, entityKey, "")
                    End If

                ' Credit card charges post through the same spGLPostVoucher and "VOUCHER" code as
                ' vendor invoices; only the label in the error text differs.
                Case "Credit Card Charges"
                    db.RemoveParameters(False)
                    db.AddParameter("@CompanyKey", iCompanyKey, 0, 0)
                    db.AddParameter("@VoucherKey", entityKey, 0, 0)
                    db.ExecNonQuery("spGLPostVoucher")
                    If db.ReturnValue < 1 Then
                        errorMessage = f.GetPostingErrorMessage("VOUCHER", CInt(db.ReturnValue), ToLocalDate(closingDate, dbLocal.Culture))
                        appendError("Credit Card Charge: " & OverrideNull(selected("Reference")) & " Vendor ID: " & OverrideNull(selected("Company")) & " " & errorMessage, entity, entityKey, "")
                    End If

                ' Journal entries use the "GENJRNL" code, and their message has no company ID
                ' because getData returns a null Company for them.
                Case "Journal Entries"
                    db.RemoveParameters(False)
                    db.AddParameter("@CompanyKey", iCompanyKey, 0, 0)
                    db.AddParameter("@JournalEntryKey", entityKey, 0, 0)
                    db.ExecNonQuery("spGLPostJournalEntry")
                    If db.ReturnValue < 1 Then
                        errorMessage = f.GetPostingErrorMessage("GENJRNL", CInt(db.ReturnValue), ToLocalDate(closingDate, dbLocal.Culture))
                        appendError("Journal Entry: " & OverrideNull(selected("Reference")) & " " & errorMessage, entity, entityKey, "")
                    End If

                ' Receipts are posted by spGLPostCheck with the entity key passed as @CheckKey,
                ' and failures use the "RECEIPT" code.
                Case "Receipt"
                    db.RemoveParameters(False)
                    db.AddParameter("@CompanyKey", iCompanyKey, 0, 0)
                    db.AddParameter("@CheckKey", entityKey, 0, 0)
                    db.ExecNonQuery("spGLPostCheck")
                    If db.ReturnValue < 1 Then
                        errorMessage = f.GetPostingErrorMessage("RECEIPT", CInt(db.ReturnValue), ToLocalDate(closingDate, dbLocal.Culture))
                        ' The word for client comes from dbLocal.LangS, so the error text follows
                        ' the user's language setting while the rest of the label stays fixed.
                        appendError(dbLocal.LangS("Client") & " Receipt: " & OverrideNull(selected("Reference")) & " " & dbLocal.LangS("Client") & " ID: " & OverrideNull(selected("Company")) & " " & errorMessage, entity, entityKey, "")
                    End If

                Case "Client Invoices"
                    db.RemoveParameters(False)
                    db.AddParameter("@CompanyKey", iCompanyKey, 0, 0)
                    db.AddParameter("@InvoiceKey", entityKey, 0, 0)
                    db.ExecNonQuery("spGLPostInvoice")
                    If db.ReturnValue < 1 Then
                        errorMessage = f.GetPostingErrorMessage("INVOICE", CInt(db.ReturnValue), ToLocalDate(closingDate, dbLocal.Culture))
                        appendError(dbLocal.LangS("Client") & " Invoice: " & OverrideNull(selected("Reference")) & " " & dbLocal.LangS("Client") & " ID: " & OverrideNull(selected("Company")) & " " & errorMessage, entity, entityKey, "")
                    End If

                ' Payments post through spGLPostPayment, and their messages use the "PAYMENT" code
                ' with a Vendor Payment label.
                Case "Payments"
                    db.RemoveParameters(False)
                    db.AddParameter("@CompanyKey", iCompanyKey, 0, 0)
                    db.AddParameter("@PaymentKey", entityKey, 0, 0)
                    db.ExecNonQuery("spGLPostPayment")
                    If db.ReturnValue < 1 Then
                        errorMessage = f.GetPostingErrorMessage("PAYMENT", CInt(db.ReturnValue), ToLocalDate(closingDate, dbLocal.Culture))
                        appendError("Vendor Payment: " & OverrideNull(selected("Reference")) & " Vendor ID: " & OverrideNull(selected("Company")) & " " & errorMessage, entity, entityKey, "")
                    End If

            End Select

            ' Entity and EntityKey go back only when no error was appended, so their presence
            ' tells the client that this item posted.
            If Not errorsExist Then
                response("Entity") = entity
                response("EntityKey") = entityKey
            End If

        Catch ex As Exception
            ' Any exception, including one from the closing-date lookup before any posting,
            ' becomes an error tied to the same entity and key, so the reply still names the item.
            appendError(ex.Message, entity, entityKey, "")
        End Try

        ' Runs whether posting succeeded, failed or threw, so every call returns a built response.
        Return setResponse()

    End Function

End Class
End Namespace
