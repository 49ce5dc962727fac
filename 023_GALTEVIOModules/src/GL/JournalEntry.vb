' Serves journal entry requests for the general ledger: loading an entry with its lines and
' attachments, saving it, deleting, posting, unposting, copying, and checking rows during import.
' Each request method starts with initRequest and returns the current response at once if that
' fails; it then clears the parameters before every stored procedure call and ends with
' setResponse. A negative return value from a procedure is an error code, which the methods turn
' into a message with appendError. updateData saves the header first and then hands the lines to
' updateDM, with updateLine for new and changed lines and deleteLine for removed ones, all inside
' one transaction. prepImport and validateData run once per import row and branch on header or
' detail scope; the header branch writes its GL company onto every detail row, and the detail
' branch later reads it.
Imports GALTEVIO.Framework
Imports System.Data.SqlClient
Imports com.TheSilentGroup.Fluorine

Namespace GL
    ''' <summary>
    ''' Methods read request values from parms and build their result in response between
    ''' initRequest and setResponse; updateLine and deleteLine have no initRequest of their own and
    ''' depend on the open connection and transaction that updateData sets up.
    ''' </summary>
    Public Class JournalEntry
        Inherits TransactionEntryBase
        Implements IValidation
        ''' <summary>
        ''' Returns the header under "header", the lines under "lines" and, for a saved entry, the
        ''' attachments under "attachments". A missing key gives 0, so a new entry still runs the
        ''' header and line procedures but skips the attachment lookup.
        ''' </summary>
        Public Overrides Function getData(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            'parms
            Dim journalEntryKey As Int64 = u.OverrideBlank(parms.Item("JournalEntryKey"), 0)

            'get journal entry information
            d.RemoveParameters()
            ' The same key is added again before each of the three calls because the parameter
            ' list is cleared between them.
            d.AddParameter("@JournalEntryKey", journalEntryKey)
            Dim row As DataRow
            row = d.ExecuteDataRow("sptJournalEntryGet")
            Dim journalEntryASO As ASObject
            journalEntryASO = getASObjectFromDataRow(row)
            response.Item("header") = journalEntryASO

            'line items
            d.RemoveParameters()
            d.AddParameter("@JournalEntryKey", journalEntryKey)
            addTable(d.ExecuteDataTable("sptJournalEntryDetailGetList"), "lines")

            'get attachments
            If journalEntryKey > 0 Then
                ' Reached only for a key above 0, so a new entry's response has no "attachments"
                ' item at all.
                d.RemoveParameters()
                d.AddParameter("@JournalEntryKey", journalEntryKey)
                addTable(d.ExecuteDataTable("sptJournalEntryGetAttachments"), "attachments")
            End If
            Return setResponse()

        End Function
        ''' <summary>
        ''' Returns only the attachment list, under "table" rather than "attachments". Unlike
        ''' getData it has no key check, so a key of 0 still runs the procedure.
        ''' </summary>
        Public Function getAttachments(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            'parms
            Dim transactionKey As Int64 = u.OverrideBlank(parms.Item("JournalEntryKey"), 0)
            'get attachments
            d.RemoveParameters()
            d.AddParameter("@JournalEntryKey", transactionKey)
            addTable(d.ExecuteDataTable("sptJournalEntryGetAttachments"), "table")
            Return setResponse()

        End Function
        ''' <summary>
        ''' The order of steps matters: assign a number, mark inserts, open a transaction, save the
        ''' header, save the lines under the returned key, commit or roll back, and only then
        ''' compute the rounding difference on the committed data. The connection is held open for
        ''' the whole sequence and is closed at the end whatever the outcome.
        ''' </summary>
        Public Overrides Function updateData(ByVal request As ASObject) As ASObject
            'get response parms
            If Not initRequest(request) Then Return response
            Dim header As ASObject = parms.Item("header")
            Dim f As New Functions
            ' Chooses between the "Inserted" and "Updated" wording in the event log.
            Dim insert As Boolean = False
            ' These stay 0 and "" unless the rounding calculation returns a row, and they are
            ' written to the response even when the save fails.
            Dim mcROundingError As Double
            Dim mcRoundingType As String = ""
            Try

                'assign the journal entry next number
                If u.OverrideBlank(header.Item("JournalNumber"), "").Length = 0 Then
                    ' A blank JournalNumber is filled from the NextJournalNumber preference and
                    ' echoed back as autoJournalNumber, so the client learns the number it was
                    ' given.
                    header.Item("JournalNumber") = f.GetPreference(companyKey, "NextJournalNumber")
                    response.Item("autoJournalNumber") = header.Item("JournalNumber")
                End If

                'set tracking information if the record is an insert
                If u.OverrideBlank(header.Item("JournalEntryKey"), 0) = 0 Then
                    ' A header key of 0 marks an insert; the creation time in UTC and the entering
                    ' user's name go back in the response.
                    response.Item("createdDate") = DateTime.UtcNow
                    response.Item("userName") = f.GetUserName(u.OverrideBlank(header.Item("EnteredBy"), 0))
                    insert = True
                End If

                'update the journal entry
                d.AutoCloseConnection = False
                ' AutoCloseConnection is turned off before the transaction begins so the
                ' connection survives across the header, line and rounding calls; CloseConnection
                ' below is then required.
                d.BeginTransaction()
                d.RemoveParameters()
                ' Blank flags are sent as 0 and a blank ExchangeRate as 1.0. A blank
                ' IntercompanyAccountSource becomes 3, the same code prepImport gives to "JE" and
                ' to unknown values.
                d.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey)
                d.AddParameter("@JournalEntryKey", SqlDbType.Int, 16, u.OverrideBlank(header.Item("JournalEntryKey"), 0))
                d.AddParameter("@PostingDate", SqlDbType.SmallDateTime, 16, u.DBDateValue(header.Item("PostingDate")))
                d.AddParameter("@JournalNumber", SqlDbType.VarChar, 50, u.DBValue(header.Item("JournalNumber")))
                d.AddParameter("@Description", SqlDbType.VarChar, 1000, u.DBValue(header.Item("Description")))
                d.AddParameter("@AutoReverse", SqlDbType.TinyInt, 16, u.OverrideBlank(header.Item("AutoReverse"), 0))
                d.AddParameter("@GLCompanyKey", u.DBValue(header.Item("GLCompanyKey"), 0))
                d.AddParameter("@ExcludeCashBasis", SqlDbType.TinyInt, 16, u.OverrideBlank(header.Item("ExcludeCashBasis"), 0))
                d.AddParameter("@ExcludeAccrualBasis", SqlDbType.TinyInt, 16, u.OverrideBlank(header.Item("ExcludeAccrualBasis"), 0))
                d.AddParameter("@EnteredBy", SqlDbType.Int, 16, u.OverrideBlank(header.Item("EnteredBy"), 0))
                d.AddParameter("@GLAccountRecKey", SqlDbType.Int, 16, u.DBValue(header.Item("GLAccountRecKey"), 0))
                d.AddParameter("@IntercompanyAccountSource", SqlDbType.TinyInt, 1, u.OverrideBlank(header.Item("IntercompanyAccountSource"), 3L))
                d.AddParameter("@PostedByKey", SqlDbType.Int, 16, u.DBValue(header.Item("PostedByKey")))
                d.AddParameter("@CurrencyID", SqlDbType.VarChar, 10, u.DBValue(u.OverrideBlank(header.Item("CurrencyID"), "")))
                d.AddParameter("@ExchangeRate", SqlDbType.Decimal, 16, u.OverrideBlank(header.Item("ExchangeRate"), 1.0, "", 6), 24, 7)
                d.AddParameter("@ClassKey", SqlDbType.Int, 16, u.DBValue(header.Item("ClassKey")))
                d.ExecNonQuery("sptJournalEntryUpdate")
                ' A negative return is an error code; any other value is the entry's key, which is
                ' used as "key", in the log and as the parent key for new lines.
                If d.ReturnValue < 0 Then
                    Select Case d.ReturnValue
                        Case -1
                            Me.appendError("Journal Number Aleady Exists.")
                        Case -2
                            Me.appendError("Journal Entry has been Reversed Cannot Uncheck Auto Reversing.")
                        ' Every code below -2 falls here, so a new failure code from the procedure
                        ' still gets a generic message.
                        Case Is < -2
                            Me.appendError("This Journal Entry could not be updated")
                    End Select
                Else
                    response.Item("key") = d.ReturnValue

                    'log the event
                    If insert Then
                        ' The key logged is the value just returned, so a new entry is logged
                        ' under its new key and not under 0.
                        f.LogEvent(Me.userKey, "Journal Entry", d.ReturnValue, "Inserted", 0, "Journal number " & u.OverrideBlank(header.Item("JournalNumber"), "") & " was inserted", u.OverrideBlank(header.Item("JournalNumber"), ""))
                    Else
                        f.LogEvent(Me.userKey, "Journal Entry", d.ReturnValue, "Updated", 0, "Journal number " & u.OverrideBlank(header.Item("JournalNumber"), "") & " was updated", u.OverrideBlank(header.Item("JournalNumber"), ""))
                    End If
                End If
                'update detail lines
                If Not errorsExist Then
                    ' Lines are saved only when the header saved without errors. For a new header,
                    ' setParentKey is given the old value 0 and the new key so the lines are tied
                    ' to the row just created.
                    Dim dm As New DataManager(parms.Item("lines"))
                    If u.OverrideBlank(header.Item("JournalEntryKey"), 0) = 0 Then
                        dm.setParentKey("JournalEntryKey", 0, CLng(response.Item("key")))
                    End If
                    ' updateLine is passed for both inserts and updates, because it sends each
                    ' line's own detail key, blank or not, to the same procedure.
                    response.Item("keyMap") = Me.updateDM(dm, "lines", "JournalEntryDetailKey", AddressOf updateLine, AddressOf updateLine, AddressOf deleteLine)
                End If
                ' Header and lines succeed or fail together: an errors entry in the response from
                ' the header or from any single line rolls back the whole save, including a newly
                ' inserted header.
                If response.ContainsKey("errors") Then
                    d.RollbackTransaction()
                Else
                    d.CommitTransaction()
                End If

                ' Runs after the commit and only for a clean save, so the rounding figures reflect
                ' the saved lines. A later failure here cannot undo the save.
                If Not errorsExist Then
                    d.RemoveParameters()
                    d.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey)
                    d.AddParameter("@JournalEntryKey", SqlDbType.Int, 16, u.OverrideBlank(response.Item("key"), 0))
                    Dim row As DataRow = d.ExecuteDataRow(CommandType.StoredProcedure, "sptJournalEntryCalcRoundingDiff")
                    If d.Populated And row IsNot Nothing Then
                        mcROundingError = u.OverrideNull(row("MCRoundingError"), 0.0, 2)
                        mcRoundingType = u.OverrideNull(row("MCRoundingType"), "")
                    End If
                End If
            Catch ex As Exception
                ' On an exception the message is recorded and the transaction rolled back;
                ' execution still continues to the rounding fields and CloseConnection below.
                appendError(ex.Message)
                d.RollbackTransaction()
            End Try

            response.Item("MCRoundingError") = mcROundingError
            response.Item("MCRoundingType") = mcRoundingType
            ' Needed because AutoCloseConnection was switched off at the start of the save.
            d.CloseConnection()
            Return setResponse()

        End Function
        ''' <summary>
        ''' Called by updateDM for each new or changed line inside updateData's transaction. Its
        ''' return value goes back to updateDM, and any message appended here makes updateData roll
        ''' back the header as well.
        ''' </summary>
        Private Function updateLine(ByVal item As ASObject) As Long
            d.RemoveParameters()
            d.AddParameter("@JournalEntryDetailKey", SqlDbType.Int, 16, u.DBValue(item.Item("JournalEntryDetailKey")))
            d.AddParameter("@JournalEntryKey", SqlDbType.Int, 16, u.DBValue(item.Item("JournalEntryKey")))
            d.AddParameter("@GLAccountKey", SqlDbType.Int, 16, u.DBValue(item.Item("GLAccountKey"), 0))
            d.AddParameter("@ClassKey", SqlDbType.Int, 16, u.DBValue(item.Item("ClassKey"), 0))
            d.AddParameter("@ClientKey", SqlDbType.Int, 16, u.DBValue(item.Item("ClientKey"), 0))
            d.AddParameter("@ProjectKey", SqlDbType.Int, 16, u.DBValue(item.Item("ProjectKey"), 0))
            d.AddParameter("@Memo", SqlDbType.VarChar, 500, u.DBValue(item.Item("Memo")))
            ' Blank debit or credit amounts are sent as 0.0, so a line with only a debit reaches
            ' the procedure with a zero credit.
            d.AddParameter("@DebitAmount", SqlDbType.Money, 16, u.OverrideBlank(item.Item("DebitAmount"), 0.0, "", 2))
            d.AddParameter("@CreditAmount", SqlDbType.Money, 16, u.OverrideBlank(item.Item("CreditAmount"), 0.0, "", 2))
            d.AddParameter("@OfficeKey", u.DBValue(item.Item("OfficeKey"), 0))
            d.AddParameter("@DepartmentKey", u.DBValue(item.Item("DepartmentKey"), 0))
            d.AddParameter("@TargetGLCompanyKey", u.DBValue(item.Item("TargetGLCompanyKey"), 0))
            d.AddParameter("@ExchangeRate", SqlDbType.Decimal, 16, u.OverrideBlank(item.Item("ExchangeRate"), 1.0, "", 6), 24, 7)
            d.ExecNonQuery("sptJournalEntryDetailUpdate")
            'handle errors
            Select Case d.ReturnValue
                ' Only -1 and -2 produce a message; the return value is passed back to updateDM in
                ' every case.
                Case -1
                    appendError("The GL Company for the project does not match the company on the header or the target GL company")
                Case -2
                    appendError("The currency on an account does not match the currency on the header")

            End Select
            Return d.ReturnValue
        End Function
        ''' <summary>
        ''' Deletes the entry by key; -1 means posted, -2 reversed, and any other negative value
        ''' gives a generic message. On success the log takes its display text from the request's
        ''' JournalNumber, since the row has just been deleted.
        ''' </summary>
        Public Overrides Function deleteData(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response
            'parms
            d.RemoveParameters()
            d.AddParameter("@JournalEntryKey", u.OverrideBlank(parms.Item("JournalEntryKey"), 0))
            d.ExecNonQuery("sptJournalEntryDelete")
            'handle errors
            Select Case d.ReturnValue
                Case -1
                    Me.appendError("This value can not be deleted because it has been posted")
                Case -2
                    Me.appendError("This value can not be deleted because it has been reversed")
                Case Else
                    If d.ReturnValue < 0 Then
                        Me.appendError("An unknown error occurred")
                    Else
                        'insert log record
                        Dim dbConnect As New DBSession
                        Dim f As New Functions
                        ' This logging path loads the user's session and passes it to LogEvent,
                        ' where updateData passes userKey.
                        dbConnect.Load("user", Me.userKey)
                        Dim displayID As String = u.OverrideBlank(parms.Item("JournalNumber"))
                        f.LogEvent(dbConnect, "Journal Entry", 0, "Deleted", 0, "Journal " & displayID & " was deleted", displayID)
                    End If
            End Select
            'finish
            Return Me.setResponse()

        End Function
        ''' <summary>
        ''' Called by updateDM for each line removed from the entry, inside updateData's
        ''' transaction, so a -1 here rolls back the whole save. Other codes produce no message.
        ''' </summary>
        Public Overloads Sub deleteLine(ByVal item As ASObject)
            d.RemoveParameters()
            d.AddParameter("@JournalEntryDetailKey", u.OverrideBlank(item.Item("JournalEntryDetailKey"), 0))
            d.ExecNonQuery("sptJournalEntryDetailDelete")
            'handle errors
            Select Case d.ReturnValue
                Case -1
                    Me.appendError("This value can not be deleted")
            End Select
        End Sub
        ''' <summary>
        ''' Posts the entry with spGLPostJournalEntry. An exception ends the request at once.
        ''' Otherwise a negative code becomes a posting message that cites the closing date, and
        ''' success stamps the post time and poster and logs the event.
        ''' </summary>
        Public Function postData(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response
            Dim journalEntryKey As Int64 = u.OverrideBlank(parms.Item("JournalEntryKey"), 0)
            Try
                d.RemoveParameters()
                d.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey)
                d.AddParameter("@JournalEntryKey", SqlDbType.Int, 16, journalEntryKey)
                d.ExecNonQuery("spGLPostJournalEntry")
            Catch ex As Exception
                appendError(ex.Message)
                Return Me.setResponse()
            End Try

            ' The closing date is worked out on both paths, although only the error message uses
            ' it.
            Dim dbConnect As New DBSession
            Dim f As New Functions
            dbConnect.Load("user", Me.userKey)

            Dim glCompanyKey As Int64 = u.OverrideBlank(parms.Item("GLCompanyKey"), 0)
            Dim currGLClosedDate As String
            ' Example: with MultiCompanyClosingDate set to 1 and GLCompanyKey 5, the date comes
            ' from GL company 5's GLCloseDate; with GLCompanyKey 0, the session's GL_GLClosedDate
            ' is used.
            If dbConnect.Session("MultiCompanyClosingDate") = 1 And glCompanyKey > 0 Then
                Dim row As DataRow = f.GetGLCompanyRow(glCompanyKey)
                currGLClosedDate = u.OverrideNull(row("GLCloseDate"), "")
            Else
                currGLClosedDate = dbConnect.Session("GL_GLClosedDate")
            End If

            If d.ReturnValue < 0 Then
                ' GetPostingErrorMessage turns the code into text under the "GENJRNL" source, with
                ' the closing date shown in the user's culture.
                appendError(f.GetPostingErrorMessage("GENJRNL", CInt(d.ReturnValue), u.ToLocalDate(currGLClosedDate, dbConnect.Culture)))
            Else
                ' Runs only after a successful post and records the current UTC time and the
                ' session user as the poster.
                Dim sql As String = "Update tJournalEntry set PostCreatedDate = GETUTCDATE(), PostedByKey = " & dbConnect.UserKey.ToString() & " where JournalEntryKey = " & journalEntryKey.ToString()
                d.ExecNonQuery(CommandType.Text, sql, True)
                'log the event
                d.RemoveParameters()
                ' The journal number for the log is read back from the saved header, because
                ' posting works from the key alone.
                d.AddParameter("@JournalEntryKey", journalEntryKey)
                Dim drow As DataRow
                drow = d.ExecuteDataRow("sptJournalEntryGet")
                f.LogEvent(dbConnect, "Journal Entry", journalEntryKey, "Posted", 0, "Journal Number " & u.OverrideNull(drow.Item("JournalNumber"), "") & " was posted", u.OverrideNull(drow.Item("JournalNumber"), ""))
            End If
            'finish
            Return Me.setResponse()

        End Function
        ''' <summary>
        ''' Mirrors postData: unposts with spGLUnPostJournalEntry under the current user's key. -1
        ''' means the entry falls before the closing date and -3 means a line has been cleared. On
        ''' success it logs the event and clears the post stamps; any other negative code adds no
        ''' message.
        ''' </summary>
        Public Function unpostData(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim journalEntryKey As Int64 = u.OverrideBlank(parms.Item("JournalEntryKey"), 0)
            Dim displayID As String = u.OverrideBlank(parms.Item("JournalNumber"))
            Dim glCompanyKey As Int64 = u.OverrideBlank(parms.Item("GLCompanyKey"), 0)
            d.RemoveParameters()
            d.AddParameter("@JournalEntryKey", SqlDbType.Int, 16, journalEntryKey)
            d.AddParameter("@UserKey", SqlDbType.Int, 16, userKey)
            d.ExecNonQuery("spGLUnPostJournalEntry")

            Dim f As New Functions
            Dim dbConnect As New DBSession
            dbConnect.Load("user", Me.userKey)
            Dim currGLClosedDate As String
            ' The same choice as in postData: a per-company closing date when that setting is 1
            ' and a GL company was given, otherwise the session-wide date.
            If dbConnect.Session("MultiCompanyClosingDate") = 1 And glCompanyKey > 0 Then
                Dim row As DataRow = f.GetGLCompanyRow(glCompanyKey)
                currGLClosedDate = u.OverrideNull(row("GLCloseDate"), "")
            Else
                currGLClosedDate = dbConnect.Session("GL_GLClosedDate")
            End If

            If d.ReturnValue < 0 Then
                Select Case d.ReturnValue
                    Case -1
                        appendError("You can not unpost a journal entry prior to " & u.ToLocalDate(currGLClosedDate, dbConnect.Culture))
                    Case -3
                        appendError("One or more of the line items on this journal entry have been cleared.")
                End Select
            Else
                f.LogEvent(dbConnect, "Journal Entry", journalEntryKey, "Unposted", 0, "Journal number " & displayID & " was unposted", displayID)
                ' Undoes the stamp that postData set, so the entry no longer shows a post time or
                ' poster.
                Dim sql As String = "Update tJournalEntry set PostCreatedDate = null, PostedByKey = null where JournalEntryKey = " & journalEntryKey.ToString()
                d.ExecNonQuery(CommandType.Text, sql, True)
            End If
            'finish
            Return Me.setResponse()
        End Function

        Public Function copyData(ByVal request As Object) As Object
            If Not initRequest(request) Then Return response

            Dim journalEntryKey As Int64 = u.OverrideBlank(parms.Item("JournalEntryKey"), 0)
            Dim dbConnect As New DBSession
            dbConnect.Load("user", Me.userKey)
            d.RemoveParameters()
            d.AddParameter("@JournalEntryKey", SqlDbType.Int, 16, journalEntryKey)
            ' Date.Today is the server's local date, so the copy's transaction date does not
            ' follow the client's time zone.
            d.AddParameter("@TranDate", SqlDbType.SmallDateTime, 16, u.DBValue(Date.Today))
            d.AddParameter("@EnteredBy", SqlDbType.Int, 16, u.DBValue(dbConnect.UserKey))
            d.AddIdentity("@oIdentity")
            d.ExecNonQuery("sptJournalEntryCopy")
            'handle errors
            If d.ErrorCount = 0 Then
                ' Only checked when the call raised no errors; -1 means a line uses an inactive GL
                ' account, and other negative values add no message.
                If d.ReturnValue < 0 Then
                    Select Case d.ReturnValue
                        Case -1
                            Me.appendError("You can not copy a journal entry that contains an inactive GL account.  One or more of the line items on this journal entry has an inactive account.")
                    End Select
                Else
                    ' Reads the output parameter declared by AddIdentity before the call.
                    response.Item("newKey") = d.GetParameterValue("@oIdentity")
                End If
            End If
            'finish
            Return Me.setResponse()

        End Function

        ''' <summary>
        ''' Runs for each import row and resolves text values into keys before the required-field
        ''' checks in validateData. Header rows check the date and number, the GL company, currency
        ''' and flags; detail rows resolve their own companies and entities. It returns False when
        ''' this row has errors.
        ''' </summary>
        Public Function prepImport(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements GALTEVIO.Framework.IValidation.prepImport
            Dim f As New GALTEVIO.Framework.Functions
            Dim dataKey As Int64 = 0
            Dim headerGLCompanyKey As Int64 = 0
            Dim lineGLCompanyKey As Int64 = 0
            Dim restrict As Boolean = False
            Dim clientKey As Int64 = 0
            Dim c As String = ""
            Dim exchRate As Double = 0

            Dim v As GALTEVIO.Framework.Validation = validation
            restrict = v.s.RestrictToGLCompany
            If v.fieldScope = Validation.ValidationFieldScope.Header Then
                'Header
                v.validDate("PostingDate")
                v.validLength("JournalNumber", 50)
                If v.columnExists("JournalNumber") Then
                    ' A key above 0 means the journal number is already in use, so the row is
                    ' rejected. dataKey is reused further down for the intercompany source code.
                    dataKey = f.validJournalEntry(v.companyKey, v.getFieldValue("JournalNumber"))
                    If dataKey > 0 Then v.addRowError("This Journal Number has already been used")
                End If

                If restrict Then
                    ' With RestrictToGLCompany on, the lookup also receives the importing user's
                    ' key.
                    headerGLCompanyKey = f.ValidGLCompanyRestrict(v.companyKey, v.getFieldValue("GLCompanyKey"), v.userKey)
                Else
                    headerGLCompanyKey = f.ValidGLCompany(v.companyKey, v.getFieldValue("GLCompanyKey"))
                End If
                v.setEntityKey("GLCompanyKey", headerGLCompanyKey)

                ' Currency and header exchange rate are checked only when MultiCurrency is 1 in
                ' the session.
                If v.s.Session("MultiCurrency") = 1 Then
                    'multicurrency-only fields
                    c = UCase(v.getFieldValue("CurrencyID"))
                    If c.Length > 0 Then
                        Dim currencyKey As Int64
                        currencyKey = f.validCurrency(v.companyKey, c)
                        ' -3 and -1 reject the row, -2 blanks the currency and sets the rate to 1,
                        ' and any other result leaves both fields unchanged.
                        Select Case currencyKey
                            Case -3
                                v.addRowError("You must have a bank account for this currency")
                            Case -2
                                v.setFieldValue("CurrencyID", "")
                                v.setFieldValue("ExchangeRate", 1)
                            Case -1
                                v.addRowError("Invalid currency")
                        End Select
                    Else
                        v.setFieldValue("ExchangeRate", 1)
                    End If
                    ' Example: a rate of "0" or "-2" is replaced by 1, while "1.25" is kept.
                    If v.validNumber("ExchangeRate", 0) Then
                        exchRate = v.getFieldValue("ExchangeRate", 1.0)
                        If exchRate <= 0 Then v.setFieldValue("ExchangeRate", 1)
                    End If
                End If

                v.validLength("Description", 1000)
                v.validBoolean("AutoReverse", False)
                v.validBoolean("ExcludeCashBasis", False)
                v.validBoolean("ExcludeAccrualBasis", False)
                If v.columnExists("IntercompanyAccountSource") Then
                    Dim option1 As String = v.getFieldValue("IntercompanyAccountSource")
                    ' Maps AR to 1, AP to 2, JE to 3 and CS to 4; a blank or any unlisted text
                    ' also becomes 3, the same default updateData uses.
                    Select Case option1
                        Case "AR"
                            dataKey = 1
                        Case "AP"
                            dataKey = 2
                        Case "JE"
                            dataKey = 3
                        Case "CS"
                            dataKey = 4
                        Case Else
                            dataKey = 3
                    End Select
                    v.setEntityKey("IntercompanyAccountSource", dataKey)
                End If

                ' The detail branch below reads this value back as each line's header GL company.
                v.setValueOnEveryDetailRow("GLCompanyKey", headerGLCompanyKey)
            Else
                'Detail
                headerGLCompanyKey = v.getFieldValue("GLCompanyKey", 0L)
                ' Example: header company 5 with target 5 gives -1, so no target is stored and 5
                ' is used; target 7 is kept, and 7 then drives the office, account and client
                ' lookups for this line.
                lineGLCompanyKey = f.ValidGLCompany(v.companyKey, v.getFieldValue("TargetGLCompanyKey"))
                If lineGLCompanyKey = headerGLCompanyKey Then lineGLCompanyKey = -1
                If lineGLCompanyKey > 0 Then headerGLCompanyKey = lineGLCompanyKey
                v.setEntityKey("TargetGLCompanyKey", lineGLCompanyKey)

                ' Restricted office and client lookups happen only when restriction is on and a
                ' positive company is known; otherwise the unrestricted lookups run.
                If restrict And headerGLCompanyKey > 0 Then
                    v.setEntityKey("OfficeKey", f.ValidOfficeRestrict(v.companyKey, v.getFieldValue("OfficeKey"), , headerGLCompanyKey, , "transactions"))
                Else
                    v.setEntityKey("OfficeKey", f.ValidOffice(v.companyKey, v.getFieldValue("OfficeKey")))
                End If
                v.validLength("GLAccountKey", 100)
                ' The account lookup receives the line's company, which is either the target or
                ' the header company, together with the user's key.
                v.setEntityKey("GLAccountKey", f.ValidGLAccount(v.companyKey, v.getFieldValue("GLAccountKey"), , , , v.userKey, headerGLCompanyKey))
                v.setEntityKey("ClassKey", f.ValidClassID(v.companyKey, v.getFieldValue("ClassKey")))

                If restrict And headerGLCompanyKey > 0 Then
                    clientKey = f.ValidClientRestrict(v.companyKey, v.getFieldValue("ClientKey"), , , headerGLCompanyKey, v.userKey, "transactions")
                Else
                    clientKey = f.ValidClient(v.companyKey, v.getFieldValue("ClientKey"))
                End If
                v.setEntityKey("ClientKey", clientKey)
                v.setEntityKey("DepartmentKey", f.ValidDepartment(v.companyKey, v.getFieldValue("DepartmentKey")))

                ' The project lookup receives the session's user key.
                v.setEntityKey("ProjectKey", f.ValidProject(v.companyKey, v.getFieldValue("ProjectKey"), v.s.UserKey))

                ' The line's exchange rate follows the same rule as the header: zero or negative
                ' becomes 1.
                If v.validNumber("ExchangeRate", 0) Then
                    exchRate = v.getFieldValue("ExchangeRate", 1.0)
                    If exchRate <= 0 Then v.setFieldValue("ExchangeRate", 1)
                End If

            End If


            Return Not v.rowErrorsExist
        End Function

        ''' <summary>
        ''' Enforces the required fields for each scope, with the GL company, class, department and
        ''' office required only when the session settings demand them. It returns False when the
        ''' row has any errors.
        ''' </summary>
        Public Function validateData(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements GALTEVIO.Framework.IValidation.validateData

            Dim v As GALTEVIO.Framework.Validation = validation

            If v.fieldScope = Validation.ValidationFieldScope.Header Then
                v.required("PostingDate")
                v.required("JournalNumber")
                If v.s.RequireGLCompanies Then v.required("GLCompanyKey")
            Else
                v.required("GLAccountKey")
                If v.s.RequireClasses Then v.required("ClassKey")
                If v.s.RequireDepartments Then v.required("DepartmentKey")
                If v.s.RequireOffices Then v.required("OfficeKey")
            End If

            Return Not v.rowErrorsExist
        End Function
    End Class
End Namespace
