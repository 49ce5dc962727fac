' Serves the journal entry editor and the journal entry import. It loads an entry with its lines
' and lookups, saves headers and lines, copies, posts and unposts entries, and moves them through
' an approval workflow. Each public method that takes a request starts with initRequest and
' returns through setResponse, and usually calls RemoveParameters before filling parameters for
' one stored procedure. Header saves compare the stored exchange rates with the sent ones and,
' when they differ, call spCurrencyRefreshExchangeRateOnLines after the save. prepImport and
' validateData work on the header or detail row that the Validation object holds.
Option Explicit On
Imports System.Data.SqlClient
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Imports WJAPP.Framework

Namespace WJAPP.Modules.GL
Public Class JournalEntry
    Inherits TransactionEntryBase
    Implements IValidation

    ''' <summary>
    ''' Action names passed to LogEvent by the approval methods: submitForApproval uses
    ''' ACTION_SUBMITTED, approve uses ACTION_APPROVED, reject uses ACTION_REJECTED and unapprove
    ''' uses ACTION_UNAPPROVED.
    ''' </summary>
    Private Const ACTION_APPROVED As String = "Approved"
    Private Const ACTION_REJECTED As String = "Rejected"
    Private Const ACTION_SUBMITTED As String = "Submitted"
    Private Const ACTION_UNAPPROVED As String = "Unapproved"

    ''' <summary>
    ''' Status codes written to the entry's Status and returned as data("status"). updateData writes
    ''' 1 or 4, or 0 when JEApprovalEnabled is not 1. updateHeader fills in 1 when the stored status
    ''' is empty. submitForApproval writes 2, reject writes 3 and approve writes 4, and unapprove
    ''' reports 1 on success.
    ''' </summary>
    Private Const NOT_SUBMITTED = 1
    Private Const SUBMITTED = 2
    Private Const REJECTED = 3
    Private Const APPROVED = 4

    Public Sub New()
        MyBase.new()
    End Sub

    Public Sub New(ByVal companyKey As Integer, ByVal userKey As Integer)
        MyBase.new(companyKey, userKey)
    End Sub

    ''' <summary>
    ''' Raises the "journalEntryUpdated" real-time event carrying the entry key. It is called after
    ''' an insert in updateHeader and after updateData, a successful delete, post or unpost, and
    ''' logUpdate, but not by the approval methods.
    ''' </summary>
    Private Sub journalEntryUpdatedRTN(ByVal journalEntryKey As Long)
        Dim eventInfo As New ASObject
        eventInfo("journalEntryKey") = journalEntryKey
        Utilities.realTimeNotification(companyKey, loggedUserKey, "journalEntryUpdated", eventInfo)
    End Sub

    ''' <summary>
    ''' Builds everything the editor needs. For an existing key that means the header, lines and
    ''' attachments. For every request it adds the requested lookup lists, the approvers, the
    ''' intercompany map count and GL company access. A key of 0 returns only the shared data for a
    ''' new entry.
    ''' </summary>
    Public Overrides Function getData(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then
            Return response
        End If

        Dim journalEntryKey As Long = OverrideBlank(parms.Item("JournalEntryKey"), CLng(0), "")
        If journalEntryKey > 0 Then
            ' An existing entry needs record access under either the edit or the view right, and a
            ' new entry (key 0) needs either right in general. updateHeader and updateData apply
            ' the same rule.
            If Not checkAccess("tJournalEntry", journalEntryKey, "gl_journalentry") And Not checkAccess("tJournalEntry", journalEntryKey, "gl_view_journalentry") Then
                Return setResponseAccessDenied()
            End If
        Else
            If Not hasRight("gl_journalentry") And Not hasRight("gl_view_journalentry") Then
                Return setResponseAccessDenied()
            End If
        End If

        Dim prefs As String = ""
        Dim jeRights As String = "gl_journalentry,gl_view_journalentry,gl_currencyrates,adminUserSettings,accteditanytime,gl_postjournalentry,gl_unpost,gl_approvejournalentry,adminsetup_GLSettings,menu_todayAccounting,useActivities"
        Dim jePrefs As String = "MultiCurrency,CurrencyID,RestrictToGLCompany,RequireGLCompany,RequireClasses,RequireOffice,RequireDepartment"
        jePrefs &= ",UseGLCompany,UseClass,UseOffice,UseDepartment"
        jePrefs &= ",DefaultGLCompanyKey,DefaultGLCompanyID,DefaultGLCompanyName,DefaultGLCCurrencyID"
        jePrefs &= ",DefaultClassKey,DefaultClassID,DefaultClassName,UseApprovalComments"
        jePrefs &= ",JEApprovalEnabled"

        ' Rights, preferences and WebDAV setup are packaged only while loaded("loaded") is false,
        ' so a reload of an already loaded editor skips them. userRow, just below, is added on
        ' every call.
        If Not loaded("loaded") Then
            packageSetup(data, prefs, jeRights, jePrefs, "jeEdit")
            WebDAVUtils.initWebdav(companyKey, userKey, data)
        End If

        Dim userRow As ASObject = Utilities.getASObjectFromDataRow(fnc.GetUserRow(userKey))
        data.Add("userRow", userRow)

        Dim journalEntry As ASObject = Nothing
        ' The header row is kept in journalEntry because the app history title below is built from
        ' it.
        If journalEntryKey > 0 Then
            db.RemoveParameters()
            db.AddParameter("@JournalEntryKey", journalEntryKey)
            Dim jeRow As DataRow = db.ExecuteDataRow("sptJournalEntryGet")
            journalEntry = getASObjectFromDataRow(jeRow)
            data("header") = journalEntry

            db.RemoveParameters()
            db.AddParameter("@JournalEntryKey", journalEntryKey)
            addTable(db.ExecuteDataTable("sptJournalEntryDetailGetList"), "lines")

            If journalEntryKey > 0 Then
                db.RemoveParameters()
                db.AddParameter("@JournalEntryKey", journalEntryKey)
                addTable(db.ExecuteDataTable("sptJournalEntryGetAttachments"), "attachments")
            End If
        End If

        data.Add("lists", New ASObject)

        ' lists is a pipe-separated string of list names. For example, "A|tCurrencyCompany" runs
        ' spInitLoad twice. Each list sends its own CheckTime_<name> value, and a list is added to
        ' data("lists") only when Populated is set after the call.
        Dim strList As String() = parms.Item("lists").ToString.Split("|"c)
        For i As Integer = 0 To strList.Length - 1
            Dim listKey As String = strList(i)

            db.RemoveParameters()
            db.AddParameter("@List", listKey)
            db.AddParameter("@CheckTime", DBValue(OverrideBlank(parms.Item("CheckTime_" & strList(i)))))
            db.AddParameter("@CompanyKey", companyKey)
            db.AddParameter("@UserKey", userKey)
            dt = db.ExecuteDataTable("spInitLoad")
            If db.Populated Then
                ' tCurrencyCompany is reshaped into a lookup with Description as text and
                ' CurrencyID as value; every other list is sent as the raw table.
                If strList(i) = "tCurrencyCompany" Then
                    data("lists").Add(strList(i), LookupUtils.packageLookupList(dt, "Description", "CurrencyID"))
                Else
                    data("lists").Add(strList(i), dt)
                End If
            End If
        Next

        ' approvers holds the users assigned the gl_approvejournalentry right in this company.
        db.RemoveParameters()
        db.AddParameter("@CompanyKey", companyKey)
        db.AddParameter("@RightID", "gl_approvejournalentry")
        data.Add("approvers", db.ExecuteDataTable("sptRightAssignedGetUsers"))

        Dim jeTitle As String = ""
        Dim usrActDescription As String = ""

        ' The title is the journal number, or "Journal Entry" when blank, plus the description cut
        ' to 40 characters. For example, a 55-character description becomes its first 40
        ' characters plus "...", giving "JE-100 - <first 40>...". With no description the title is
        ' the number alone.
        If journalEntryKey > 0 And Not journalEntry Is Nothing Then
            jeTitle = OverrideBlank(journalEntry("JournalNumber"), "Journal Entry")
            usrActDescription = OverrideBlank(journalEntry("Description"), "")

            If usrActDescription.Length > 0 Then
                If usrActDescription.Length > 40 Then
                    usrActDescription = usrActDescription.Substring(0, 40) & "..."
                End If

                jeTitle &= " - " & usrActDescription

            End If

            ' History is recorded only when an existing entry was found, under the
            ' "gl.journalentry.edit" key, using the raw JournalEntryKey from the request.
            fnc.logAppHistory(companyKey, userKey, "Purchasing", "gl.journalentry.edit", OverrideBlank(parms.Item("JournalEntryKey"), CLng(0), ""), jeTitle)
        End If

        db.RemoveParameters()
        ' Counts GL company maps whose source GL company belongs to the current company; the
        ' client receives the count as ICTMapCount.
        Dim sqlICTMap As String = "select count(map.GLCompanyMapKey) as ICTMapCount from tGLCompanyMap map (nolock) "
        sqlICTMap &= "inner join tGLCompany glc (nolock) on map.SourceGLCompanyKey = glc.GLCompanyKey "
        sqlICTMap &= "where glc.CompanyKey = " & companyKey

        Dim ICTMapCount As Integer = db.ExecScalar(CommandType.Text, sqlICTMap)
        data("ICTMapCount") = ICTMapCount

        ' glcompanyaccess comes from sptGLCompanyAccessGetList with tCompany and tOffice as the
        ' entity pair.
        Call db.RemoveParameters()
        db.AddParameter("@CompanyKey", companyKey)
        db.AddParameter("@Entity1", "tCompany")
        db.AddParameter("@Entity2", "tOffice")
        addTable(db.ExecuteDataTable("sptGLCompanyAccessGetList"), "glcompanyaccess")
        Return setResponse()
    End Function

    ''' <summary>
    ''' Moves the dragged line (dragKey) to displayOrder within the entry through
    ''' sptJournalEntryDetailUpdateDisplayOrder and returns the resulting rows as "list".
    ''' </summary>
    Public Function updateJournalEntryOrder(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then
            Return response
        End If
        db.RemoveParameters()
        db.AddParameter("@InsertedKey", parms.Item("dragKey"))
        db.AddParameter("@InsertedDisplayOrder", parms.Item("displayOrder"))
        db.AddParameter("@JournalEntryKey", parms.Item("journalEntryKey"))
        addTable(db.ExecuteDataTable("sptJournalEntryDetailUpdateDisplayOrder"), "list")
        Return setResponse()
    End Function

    ''' <summary>
    ''' Returns the same "lines" table that getData builds, without the header, lists or lookups.
    ''' </summary>
    Public Function getLineData(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then
            Return response
        End If

        Dim jeKey As Long = OverrideBlank(parms.Item("JournalEntryKey"), CLng(0), "")
        db.RemoveParameters()
        db.AddParameter("@JournalEntryKey", jeKey)
        addTable(db.ExecuteDataTable("sptJournalEntryDetailGetList"), "lines")
        Return setResponse()
    End Function

    ''' <summary>
    ''' Returns the same "attachments" table that getData builds for an existing entry.
    ''' </summary>
    Public Function getAttachments(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then
            Return response
        End If

        Dim jeKey As Long = OverrideBlank(parms.Item("JournalEntryKey"), CLng(0), "")
        db.RemoveParameters()
        db.AddParameter("@JournalEntryKey", jeKey)
        addTable(db.ExecuteDataTable("sptJournalEntryGetAttachments"), "attachments")
        Return setResponse()

    End Function

    ''' <summary>
    ''' Saves only the header fields in je and keeps the stored Status and ApprovedByKey.
    ''' updateData, by contrast, also saves lines and recomputes the status. The response carries
    ''' the saved key and refreshLines.
    ''' </summary>
    Public Function updateHeader(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then
            Return response
        End If

        Dim je As ASObject = parms.Item("je")
        Dim journalEntryKey As Long = OverrideBlank(je.Item("JournalEntryKey"), CLng(0), "")

        If journalEntryKey > 0 Then
            If Not checkAccess("tJournalEntry", journalEntryKey, "gl_journalentry") And Not checkAccess("tJournalEntry", journalEntryKey, "gl_view_journalentry") Then
                Return setResponseAccessDenied()
            End If
        Else
            If Not hasRight("gl_journalentry") And Not hasRight("gl_view_journalentry") Then
                Return setResponseAccessDenied()
            End If
        End If

        Dim refreshLines As Integer

        Dim jeStatus As Object = 0
        Dim jeApprover As Object = 0

        ' For an existing entry, the stored rates, status and approver are read first. The query
        ' is limited to this company, so a key from another company finds no row and leaves status
        ' and approver at 0.
        If journalEntryKey > 0 Then
            Dim sqlSelect As String = "select ExchangeRate, GLCExchangeRate, Status, ApprovedByKey from tJournalEntry (nolock) where JournalEntryKey = " & journalEntryKey & " and CompanyKey = " & companyKey
            db.RemoveParameters()

            Dim jeRow As DataRow = db.ExecuteDataRow(CommandType.Text, sqlSelect)
            If db.Populated Then
                ' If either the sent ExchangeRate or the sent GLCExchangeRate differs from the
                ' stored value (for example, 1.25 stored and 1.3 sent), refreshLines becomes 1.
                ' The empty Then branch leaves it at 0 when both rates match.
                If OverrideBlank(je.Item("ExchangeRate"), CDbl(0), "", 7) = OverrideNull(jeRow("ExchangeRate"), CDbl(0), 7) _
                    And OverrideBlank(je.Item("GLCExchangeRate"), CDbl(0), "", 7) = OverrideNull(jeRow("GLCExchangeRate"), CDbl(0), 7) Then

                Else

                    refreshLines = 1

                End If

                jeStatus = jeRow.Item("Status")

                jeApprover = jeRow.Item("ApprovedByKey")

            End If
        End If

        ' With approval enabled, an empty or zero status becomes NOT_SUBMITTED. A
        ' DefaultJEApproverKey preference above 0 replaces the stored approver on every header
        ' save.
        Dim jeApprovalEnabled As Long = OverrideBlank(fnc.GetPreference(companyKey, "JEApprovalEnabled"), 0, "")
        If jeApprovalEnabled = 1 Then
            If OverrideNull(jeStatus, 0) = 0 Then
                jeStatus = NOT_SUBMITTED
            End If
            Dim journalEntryApprover As Long = OverrideBlank(fnc.GetPreference(companyKey, "DefaultJEApproverKey"), 0, "")
            If journalEntryApprover > 0 Then
                jeApprover = fnc.GetPreference(companyKey, "DefaultJEApproverKey")
            End If
        End If

        ' Today is the fallback posting date when none is sent.
        Dim postingDate As String = OverrideBlank(je.Item("PostingDate"), Today)
        db.RemoveParameters()
        db.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey)
        db.AddParameter("@JournalEntryKey", SqlDbType.Int, 16, OverrideBlank(je.Item("JournalEntryKey"), CLng(0), ""))
        db.AddParameter("@PostingDate", postingDate)
        db.AddParameter("@JournalNumber", SqlDbType.VarChar, 50, DBValue(je.Item("JournalNumber")))
        db.AddParameter("@Description", DBValue(je.Item("Description")))
        db.AddParameter("@AutoReverse", SqlDbType.TinyInt, 16, OverrideBlank(je.Item("AutoReverse"), CLng(0), ""))
        db.AddParameter("@GLCompanyKey", DBValue(je.Item("GLCompanyKey"), CLng(0)))
        db.AddParameter("@ExcludeCashBasis", SqlDbType.TinyInt, 16, OverrideBlank(je.Item("ExcludeCashBasis"), CLng(0), ""))
        db.AddParameter("@ExcludeAccrualBasis", SqlDbType.TinyInt, 16, OverrideBlank(je.Item("ExcludeAccrualBasis"), CLng(0), ""))
        db.AddParameter("@EnteredBy", SqlDbType.Int, 16, OverrideBlank(je.Item("EnteredBy"), CLng(0), ""))
        db.AddParameter("@GLAccountRecKey", SqlDbType.Int, 16, DBValue(je.Item("GLAccountRecKey"), CLng(0)))
        ' A blank IntercompanyAccountSource is sent as 3, the value prepImport assigns to "JE" and
        ' to unrecognized sources.
        db.AddParameter("@IntercompanyAccountSource", SqlDbType.TinyInt, 1, OverrideBlank(je.Item("IntercompanyAccountSource"), 3, ""))
        db.AddParameter("@PostedByKey", SqlDbType.Int, 16, DBValue(je.Item("PostedByKey")))
        db.AddParameter("@CurrencyID", SqlDbType.VarChar, 10, DBValue(OverrideBlank(je.Item("CurrencyID"), "")))
        db.AddParameter("@ExchangeRate", SqlDbType.Decimal, 16, OverrideBlank(je.Item("ExchangeRate"), CDbl(1), "", 6), 24, 7)
        db.AddParameter("@ClassKey", SqlDbType.Int, 16, DBValue(je.Item("ClassKey")))
        db.AddParameter("@GLCExchangeRate", SqlDbType.Decimal, 16, OverrideBlank(je.Item("GLCExchangeRate"), CDbl(1), "", 6), 24, 7)
        ' Status and approver are the stored or preference-derived values from above; nothing in
        ' je can change them.
        db.AddParameter("@Status", SqlDbType.TinyInt, 16, DBValue(jeStatus))
        db.AddParameter("@ApprovedByKey", SqlDbType.BigInt, 16, DBValue(jeApprover))

        db.ExecNonQuery("sptJournalEntryUpdate")
        ' A negative return from sptJournalEntryUpdate is an error code. -1 to -3 pass through as
        ' strings, and anything lower, such as -7, is reported as "-4". A zero or positive return
        ' is the saved entry's key, which is the new key for an insert.
        If db.ReturnValue < 0 Then
            Select Case db.ReturnValue
                Case -1
                    appendError("-1", "row")
                Case -2
                    appendError("-2", "row")
                Case -3
                    appendError("-3", "row")
                Case Is < -3
                    appendError("-4", "row")
            End Select
        Else
            response("JournalEntryKey") = db.ReturnValue
        End If

        Dim jeJournalNumber As String = ""
        Dim endDescription As String = ""
        ' The insert log, history entry and real-time event happen only when the key was 0 before
        ' the save and no error was recorded. Edits of an existing header are not logged here.
        If journalEntryKey = 0 And Not errorsExist Then
            'was inserted
            journalEntryKey = OverrideBlank(response("JournalEntryKey"), CLng(0), "")
            If journalEntryKey > 0 Then

                db.RemoveParameters()
                db.AddParameter("@JournalEntryKey", journalEntryKey)
                Dim jeRow As DataRow = db.ExecuteDataRow("sptJournalEntryGet")
                If db.Populated Then
                    jeJournalNumber = OverrideNull(jeRow("JournalNumber"), "Journal Entry")
                    endDescription = OverrideBlank(jeRow("Description"), "")
                    ' Builds the same "number - description" title as getData, with the
                    ' description cut to 40 characters plus "...".
                    If endDescription.Length > 0 Then
                        If endDescription.Length > 40 Then
                            'shorten the description string and append "..."
                            endDescription = endDescription.Substring(0, 40) & "..."
                        End If
                        'append the description to the new user activity value
                        jeJournalNumber &= " - " & endDescription
                    End If
                    fnc.logAppHistory(companyKey, userKey, "Purchasing", "gl.journalentry.edit", journalEntryKey, jeJournalNumber)
                    fnc.LogEvent(userKey, "Journal Entry", journalEntryKey, "Inserted", CLng(0), "Journal number " & jeJournalNumber & " was inserted", jeJournalNumber)

                    journalEntryUpdatedRTN(journalEntryKey)

                End If

            End If
        End If

        ' The refresh runs after the header save, so the stored header already carries the new
        ' rates when the lines are repriced. For a new entry, journalEntryKey here is the inserted
        ' key.
        If refreshLines = 1 Then
            db.RemoveParameters()
            db.AddParameter("@Entity", "tJournalEntry")
            db.AddParameter("@EntityKey", journalEntryKey)
            db.ExecNonQuery("spCurrencyRefreshExchangeRateOnLines")
        End If

        ' refreshLines is sent even when it is 0, so the client always learns whether lines were
        ' repriced.
        response("refreshLines") = refreshLines

        Return setResponse()
    End Function

    ''' <summary>
    ''' Deleting needs record access under gl_journalentry only; the view right that lets getData
    ''' and updateHeader through is not enough here.
    ''' </summary>
    Public Overrides Function deleteData(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then
            Return response
        End If

        ' The journal number is taken from the request, not read from the database, and is used
        ' only in the delete log message.
        Dim journalNumber As String = OverrideBlank(parms.Item("JournalNumber"))
        If Not checkAccess("tJournalEntry", OverrideBlank(parms.Item("JournalEntryKey"), CLng(0), ""), "gl_journalentry") Then Return setResponseAccessDenied()

        db.RemoveParameters()
        db.AddParameter("@JournalEntryKey", OverrideBlank(parms.Item("JournalEntryKey"), CLng(0), ""))
        db.ExecNonQuery("sptJournalEntryDelete")
        ' Only -1 and -2 keep their codes; any other negative return becomes a generic message. A
        ' non-negative return logs the delete, raises the real-time event and sends the "deleted"
        ' approval notification.
        If db.ReturnValue < 0 Then
            Select Case db.ReturnValue
                Case -1
                    appendError("-1", "row")
                Case -2
                    appendError("-2", "row")
                Case Else
                    appendError("An unknown error occurred", "row")
            End Select
        Else
            Dim fnc As New Functions
            fnc.LogEvent(userKey, "Journal Entry", 0, "Deleted", 0, "Journal " & journalNumber & " was deleted", journalNumber)

            journalEntryUpdatedRTN(parms.Item("JournalEntryKey"))

            Utilities.notificationApprovalStatusUpdate(companyKey, userKey, NotificationType.JournalEntry, OverrideBlank(parms.Item("JournalEntryKey"), CLng(0), ""), "deleted", True)
        End If

        Return setResponse()
    End Function

    ''' <summary>
    ''' Saves the header from JournalEntry, then the lines through updateDM, and logs an Inserted or
    ''' Updated event. It posts the entry when Posted is true and no errors were recorded.
    ''' </summary>
    Public Overrides Function updateData(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then
            Return response
        End If

        Dim isCreate As Boolean = True

        Dim je As ASObject = parms.Item("JournalEntry")
        Dim journalEntryKey As Long = OverrideBlank(je.Item("JournalEntryKey"), CLng(0), "")

        Dim iStatus As Integer = 0

        If journalEntryKey > 0 Then
            isCreate = False
            If Not checkAccess("tJournalEntry", journalEntryKey, "gl_journalentry") And Not checkAccess("tJournalEntry", journalEntryKey, "gl_view_journalentry") Then
                Return setResponseAccessDenied()
            End If
        Else
            If Not hasRight("gl_journalentry") And Not hasRight("gl_view_journalentry") Then
                Return setResponseAccessDenied()
            End If
        End If

        Dim refreshLines As Integer

        ' Only ExchangeRate is compared here; a changed GLCExchangeRate alone does not set
        ' refreshLines, unlike in updateHeader.
        If journalEntryKey > 0 Then
            Dim sqlSelect As String = "SELECT ExchangeRate FROM tJournalEntry (nolock) WHERE JournalEntryKey = " & journalEntryKey
            db.RemoveParameters()
            Dim jeRow As DataRow = db.ExecuteDataRow(CommandType.Text, sqlSelect)
            If db.Populated Then
                If OverrideBlank(je.Item("ExchangeRate"), CDbl(0), "", 7) = OverrideNull(jeRow("ExchangeRate"), CDbl(0), 7) Then
                Else
                    refreshLines = 1
                End If
            End If
        End If

        ' A blank JournalNumber is replaced with the NextJournalNumber preference before the save
        ' and echoed back as autoJournalNumber.
        If OverrideBlank(je.Item("JournalNumber")).Length = 0 Then
            je("JournalNumber") = fnc.GetPreference(companyKey, "NextJournalNumber")
            response("autoJournalNumber") = je.Item("JournalNumber")
        End If

        Dim jeApprovalEnabled = OverrideBlank(fnc.GetPreference(companyKey, "JEApprovalEnabled"), 0, "")

        ' With approval enabled, a save by a user holding gl_approvejournalentry is stored as
        ' APPROVED (4) and any other save as NOT_SUBMITTED (1), whatever the entry's current
        ' status. With approval off, the status sent is 0.
        If jeApprovalEnabled = 1 Then
            If hasRight("gl_approvejournalentry") Then
                iStatus = APPROVED
            Else
                iStatus = NOT_SUBMITTED
            End If
        End If

        db.RemoveParameters()
        db.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey)
        db.AddParameter("@JournalEntryKey", SqlDbType.Int, 16, OverrideBlank(je.Item("JournalEntryKey"), CLng(0), ""))
        db.AddParameter("@PostingDate", SqlDbType.SmallDateTime, 16, DBDateValue(je.Item("PostingDate")))
        db.AddParameter("@JournalNumber", SqlDbType.VarChar, 50, DBValue(je.Item("JournalNumber")))
        db.AddParameter("@Description", DBValue(je.Item("Description")))
        db.AddParameter("@AutoReverse", SqlDbType.TinyInt, 16, OverrideBlank(je.Item("AutoReverse"), CLng(0), ""))
        db.AddParameter("@GLCompanyKey", DBValue(je.Item("GLCompanyKey"), CLng(0)))
        db.AddParameter("@ExcludeCashBasis", SqlDbType.TinyInt, 16, OverrideBlank(je.Item("ExcludeCashBasis"), CLng(0), ""))
        db.AddParameter("@ExcludeAccrualBasis", SqlDbType.TinyInt, 16, OverrideBlank(je.Item("ExcludeAccrualBasis"), CLng(0), ""))
        db.AddParameter("@EnteredBy", SqlDbType.Int, 16, OverrideBlank(je.Item("EnteredBy"), CLng(0), ""))
        db.AddParameter("@GLAccountRecKey", SqlDbType.Int, 16, DBValue(je.Item("GLAccountRecKey"), CLng(0)))
        db.AddParameter("@IntercompanyAccountSource", SqlDbType.TinyInt, 1, OverrideBlank(je.Item("IntercompanyAccountSource"), 3, ""))
        db.AddParameter("@PostedByKey", SqlDbType.Int, 16, DBValue(je.Item("PostedByKey")))
        db.AddParameter("@CurrencyID", SqlDbType.VarChar, 10, DBValue(OverrideBlank(je.Item("CurrencyID"), "")))
        db.AddParameter("@ExchangeRate", SqlDbType.Decimal, 16, OverrideBlank(je.Item("ExchangeRate"), CDbl(1), "", 6), 24, 7)
        db.AddParameter("@GLCExchangeRate", SqlDbType.Decimal, 16, OverrideBlank(je.Item("GLCExchangeRate"), CDbl(1), "", 6), 24, 7)
        db.AddParameter("@ClassKey", SqlDbType.Int, 16, DBValue(je.Item("ClassKey")))
        db.AddParameter("@Status", SqlDbType.TinyInt, 16, DBValue(iStatus))
        db.ExecNonQuery("sptJournalEntryUpdate")

        ' Only -1 and -2 keep their codes; any other negative return becomes a generic message. On
        ' success the return value is the entry key, which replaces the 0 read from the request
        ' for a create and is used by the line and post steps below.
        If db.ReturnValue < 0 Then
            Select Case db.ReturnValue
                Case -1
                    appendError("-1", "row")
                Case -2
                    appendError("-2", "row")
                Case Else
                    appendError("This Journal Entry could not be updated", "row")
            End Select
        Else
            journalEntryKey = db.ReturnValue
            response("JournalEntryKey") = journalEntryKey
        End If

        If refreshLines = 1 Then
            db.RemoveParameters()
            db.AddParameter("@Entity", "tJournalEntry")
            db.AddParameter("@EntityKey", journalEntryKey)
            db.ExecNonQuery("spCurrencyRefreshExchangeRateOnLines")
        End If
        'UPDATE LINES
        For Each l As ASObject In parms("lines")("insertedItems")
            l.Item("JournalEntryKey") = journalEntryKey
        Next
        ' updateDM sends inserted and updated lines to updateLine and deleted lines to deleteLine,
        ' identified by JournalEntryDetailKey; its result is returned as keyMap.
        response("keyMap") = updateDM(parms("lines"), "lines", "JournalEntryDetailKey", New DataManager.UpdateMethodCall(AddressOf updateLine), New DataManager.UpdateMethodCall(AddressOf updateLine), New DataManager.DeleteMethodCall(AddressOf deleteLine))


        ' The event is Inserted when the request carried no key and Updated otherwise, and the
        ' journal number comes from je (after any automatic numbering above).
        If isCreate = True Then
            fnc.LogEvent(userKey, "Journal Entry", journalEntryKey, "Inserted", CLng(0), "Journal number " & OverrideBlank(je.Item("JournalNumber")) & " was inserted from the api/import", OverrideBlank(je.Item("JournalNumber")))
        Else
            fnc.LogEvent(userKey, "Journal Entry", journalEntryKey, "Updated", CLng(0), "Journal number " & OverrideBlank(je.Item("JournalNumber")) & " was updated from the api/import", OverrideBlank(je.Item("JournalNumber")))
        End If

        journalEntryUpdatedRTN(journalEntryKey)

        ' post runs initRequest and setResponse on its own, so the update response is held in
        ' updateResp and restored afterwards. Only the errors entry of post's result is copied
        ' into it.
        Dim updateResp As ASObject = response
        'When POSTED = true and no errors we will post this journal entry.

        If Not errorsExist Then

            If OverrideBlank(je.Item("Posted"), False, "") Then

                ' post reads JournalEntryKey from the request parameters, so the key (new, for a
                ' create) is added there before the call.
                request("parameters").Add("JournalEntryKey", journalEntryKey)

                Dim postResults As ASObject = post(request)
                If postResults.ContainsKey("errors") Then
                    updateResp("errors") = postResults.Item("errors")
                End If
            End If
        End If

        response = updateResp
        Return setResponse()
    End Function

    Public Function copyData(ByVal request As Object) As Object
        If Not initRequest(request) Then
            Return response
        End If

        Dim journalEntryKey As Long = OverrideBlank(parms.Item("JournalEntryKey"), CLng(0), "")
        ' PostingDate is converted straight to Date with no fallback and becomes the copy's
        ' @TranDate.
        Dim postingDate As Date = parms.Item("PostingDate")

        db.RemoveParameters()
        db.AddParameter("@JournalEntryKey", SqlDbType.Int, 16, journalEntryKey)
        db.AddParameter("@TranDate", SqlDbType.SmallDateTime, 16, postingDate)
        db.AddParameter("@EnteredBy", SqlDbType.Int, 16, DBValue(userKey))
        ' The new entry's key comes back in the @oIdentity output parameter and is read only when
        ' the return value is not negative.
        db.AddIdentity("@oIdentity")
        db.ExecNonQuery("sptJournalEntryCopy")

        ' The response gets NewKey only when ErrorCount is 0 and the return is not negative; -1
        ' means a line uses an inactive GL account.
        If db.ErrorCount = 0 Then
            If db.ReturnValue < 0 Then
                Select Case db.ReturnValue
                    Case -1
                        appendError("You can not copy a journal entry that contains an inactive GL account.  One or more of the line items on this journal entry has an inactive account.", "row")
                End Select
            Else
                response("NewKey") = db.GetParameterValue("@oIdentity")
            End If
        End If

        Return setResponse()
    End Function

    Public Function copyDataMultiple(ByVal request As Object) As Object
        If Not initRequest(request) Then
            Return response
        End If

        Dim journalEntryKey As Long = OverrideBlank(parms.Item("JournalEntryKey"), CLng(0), "")
        Dim postingDate As Date = parms.Item("PostingDate")
        ' NumberCopies of 0 or less makes the loop below run no times. Posted and EndMonth act
        ' only when they equal 1.
        Dim numberCopies As Long = OverrideBlank(parms.Item("NumberCopies"), CLng(0), "")
        Dim posted As Long = OverrideBlank(parms.Item("Posted"), CLng(0), "")
        Dim endMonth As Long = OverrideBlank(parms.Item("EndMonth"), CLng(0), "")
        Dim newKey As Long = 0

        ' With EndMonth = 1, the first copy moves to the last day of the posting month, and every
        ' later copy is moved to a month end as well.
        If endMonth = 1 Then
            Dim postedDate As Date = endOfMonth(postingDate)
            postingDate = postedDate
        End If

        ' Every pass copies the same source entry, each one month later than the previous copy.
        For num As Long = 1 To numberCopies

            db.RemoveParameters()
            db.AddParameter("@JournalEntryKey", SqlDbType.Int, 16, journalEntryKey)
            db.AddParameter("@TranDate", SqlDbType.SmallDateTime, 16, postingDate)
            db.AddParameter("@EnteredBy", SqlDbType.Int, 16, DBValue(userKey))
            db.AddIdentity("@oIdentity")
            db.ExecNonQuery("sptJournalEntryCopy")

            If db.ErrorCount = 0 Then
                If db.ReturnValue < 0 Then
                    Select Case db.ReturnValue
                        Case -1
                            appendError("You can not copy a journal entry that contains an inactive GL account.  One or more of the line items on this journal entry has an inactive account.", "row")
                            ' A -1 on any copy stops the loop and returns; copies made in earlier
                            ' passes remain.
                            Return setResponse()
                    End Select
                Else
                    newKey = db.GetParameterValue("@oIdentity")

                    ' With Posted = 1, each new copy is posted directly through
                    ' spGLPostJournalEntry. The rounding check and the post stamp that post
                    ' performs are not run here.
                    If newKey > 0 And posted = 1 Then

                        db.RemoveParameters()
                        db.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey)
                        db.AddParameter("@JournalEntryKey", SqlDbType.Int, 16, newKey)
                        db.AddParameter("@UserKey", userKey)
                        db.ExecNonQuery("spGLPostJournalEntry")

                    End If

                End If
            End If

            ' Adding a month keeps the day where it exists and otherwise clamps to the month's
            ' last day. With EndMonth = 1 and a start in month 4, the copies fall on day 30, then
            ' day 30 of month 5 moved to 31, then day 31 clamped to 30 in month 6. Without the
            ' endOfMonth step, every copy after month 4 would stay on day 30.
            postingDate = DateAdd(DateInterval.Month, 1, postingDate)

            If endMonth = 1 Then
                Dim postedDate As Date = endOfMonth(postingDate)
                postingDate = postedDate
            End If

        Next

        Return setResponse()
    End Function

    ''' <summary>
    ''' Returns the last day of the given date's month as a Date with no time part. Month 2 uses
    ''' Date.DaysInMonth, so a leap year gives 29 and other years 28; every other month uses a fixed
    ''' 30 or 31.
    ''' </summary>
    Private Function endOfMonth(ByVal postingDate As Date) As Object
        Dim selectMonth As Long = postingDate.Month
        Dim selectedDate As Date
        Select Case selectMonth
            Case 1
                selectedDate = New Date(postingDate.Year, postingDate.Month, 31)
            Case 2
                selectedDate = New Date(postingDate.Year, postingDate.Month, Date.DaysInMonth(postingDate.Year, postingDate.Month))
            Case 3
                selectedDate = New Date(postingDate.Year, postingDate.Month, 31)
            Case 4
                selectedDate = New Date(postingDate.Year, postingDate.Month, 30)
            Case 5
                selectedDate = New Date(postingDate.Year, postingDate.Month, 31)
            Case 6
                selectedDate = New Date(postingDate.Year, postingDate.Month, 30)
            Case 7
                selectedDate = New Date(postingDate.Year, postingDate.Month, 31)
            Case 8
                selectedDate = New Date(postingDate.Year, postingDate.Month, 31)
            Case 9
                selectedDate = New Date(postingDate.Year, postingDate.Month, 30)
            Case 10
                selectedDate = New Date(postingDate.Year, postingDate.Month, 31)
            Case 11
                selectedDate = New Date(postingDate.Year, postingDate.Month, 30)
            Case 12
                selectedDate = New Date(postingDate.Year, postingDate.Month, 31)
            Case Else
                selectedDate = New Date(postingDate.Year, postingDate.Month, postingDate.Day)
        End Select

        Return selectedDate
    End Function

    ''' <summary>
    ''' Changes one rate on one detail line directly in tJournalEntryDetail, without going through
    ''' sptJournalEntryDetailUpdate.
    ''' </summary>
    Public Function updateLineExchangeRate(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then
            Return response
        End If

        Dim lineKey As Long = OverrideBlank(parms.Item("JournalEntryDetailKey"), CLng(0), "")
        Dim exchangeRate As Double = OverrideBlank(parms.Item("ExchangeRate"), CDbl(1), "", 6)
        Dim glcExchangeRate As Double = OverrideBlank(parms.Item("GLCExchangeRate"), CDbl(1), "", 6)
        Dim isGLCRate As Long = OverrideBlank(parms.Item("IsGLCRate"), CLng(0), "")

        ' A rate of 0 or less is forced to 1, so a sent -2 is written as 1.
        If exchangeRate <= 0 Then exchangeRate = 1
        If glcExchangeRate <= 0 Then glcExchangeRate = 1

        Dim sql As String = ""
        ' A lineKey of 0 or less skips the update and still returns success. canEditLine finds the
        ' line's entry and checks access on it.
        If lineKey > 0 Then
            If Not canEditLine(lineKey) Then Return setResponseAccessDenied()

            ' A nonzero IsGLCRate updates only GLCExchangeRate; otherwise only ExchangeRate is
            ' updated, so one call changes one column.
            If isGLCRate Then
                sql = "update tJournalEntryDetail set "
                ' InvariantCulture prints the rate with a period (1.5, not 1,5), so the SQL text
                ' stays valid whatever the server culture is.
                sql &= "GLCExchangeRate = " & glcExchangeRate.ToString(System.Globalization.CultureInfo.InvariantCulture)
                sql &= " where JournalEntryDetailKey = " & lineKey
            Else
                sql = "update tJournalEntryDetail set "
                sql &= "ExchangeRate = " & exchangeRate.ToString(System.Globalization.CultureInfo.InvariantCulture)
                sql &= " where JournalEntryDetailKey = " & lineKey
            End If

            db.ExecNonQuery(CommandType.Text, sql)
        End If

        Return setResponse()
    End Function

    ''' <summary>
    ''' Returns one project as "project". Minimal = 1 uses sptProjectGetMinimal; any other value
    ''' uses sptProjectGetBasic.
    ''' </summary>
    Public Function getProject(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then
            Return response
        End If

        Dim projectKey As Long = OverrideBlank(parms.Item("ProjectKey"), CLng(0), "")
        Dim minimal As Long = OverrideBlank(parms.Item("Minimal"), CLng(0), "")

        db.RemoveParameters()
        db.AddParameter("@ProjectKey", SqlDbType.Int, projectKey)
        If minimal = 1 Then
            dt = db.ExecuteDataTable("sptProjectGetMinimal")
        Else
            dt = db.ExecuteDataTable("sptProjectGetBasic")
        End If

        addTable(dt, "project")
        Return setResponse()
    End Function

    ''' <summary>
    ''' Record-level access check on the entry, with the edit and view right names given as one
    ''' comma-separated string; updateLine and canEditLine rely on it.
    ''' </summary>
    Private Function canEditEntry(ByVal journalEntryKey As Long) As Boolean
        Return checkAccess("tJournalEntry", journalEntryKey, "gl_journalentry,gl_view_journalentry")
    End Function

    ''' <summary>
    ''' Finds the entry that owns the detail line and checks access on it; a line that is not found
    ''' passes key 0 to canEditEntry.
    ''' </summary>
    Private Function canEditLine(ByVal journalEntryDetailKey As Long) As Boolean
        db.RemoveParameters()
        db.AddParameter("@JournalEntryDetailKey", journalEntryDetailKey)
        Return canEditEntry(OverrideNull(db.ExecScalar(CommandType.Text, "select JournalEntryKey from tJournalEntryDetail (nolock) where JournalEntryDetailKey = @JournalEntryDetailKey"), CLng(0)))
    End Function

    ''' <summary>
    ''' Called by updateDM for both inserted and updated lines. It returns the procedure's return
    ''' value, or 0 when access is denied.
    ''' </summary>
    Private Function updateLine(ByVal item As ASObject) As Long
        ' Access is checked against the header key carried by the line, which updateData stamps
        ' onto inserted lines. A denial is recorded against the line's own key under
        ' "journalEntryDetail".
        If Not canEditEntry(OverrideBlank(item.Item("JournalEntryKey"), CLng(0), "")) Then
            appendError("You do not have access to this journal entry", "row", OverrideBlank(item.Item("JournalEntryDetailKey"), CLng(0), ""), "journalEntryDetail")
            Return 0
        End If
        db.RemoveParameters()
        db.AddParameter("@JournalEntryDetailKey", SqlDbType.Int, 16, DBValue(item.Item("JournalEntryDetailKey")))
        db.AddParameter("@JournalEntryKey", SqlDbType.Int, 16, DBValue(item.Item("JournalEntryKey")))
        db.AddParameter("@GLAccountKey", SqlDbType.Int, 16, DBValue(item.Item("GLAccountKey"), CLng(0)))
        db.AddParameter("@ClassKey", SqlDbType.Int, 16, DBValue(item.Item("ClassKey"), CLng(0)))
        db.AddParameter("@ClientKey", SqlDbType.Int, 16, DBValue(item.Item("ClientKey"), CLng(0)))
        db.AddParameter("@ProjectKey", SqlDbType.Int, 16, DBValue(item.Item("ProjectKey"), CLng(0)))
        db.AddParameter("@Memo", SqlDbType.VarChar, 500, DBValue(item.Item("Memo")))
        db.AddParameter("@DebitAmount", SqlDbType.Money, 16, OverrideBlank(item.Item("DebitAmount"), CDbl(0), "", 2))
        db.AddParameter("@CreditAmount", SqlDbType.Money, 16, OverrideBlank(item.Item("CreditAmount"), CDbl(0), "", 2))
        db.AddParameter("@OfficeKey", DBValue(item.Item("OfficeKey"), CLng(0)))
        db.AddParameter("@DepartmentKey", DBValue(item.Item("DepartmentKey"), CLng(0)))
        db.AddParameter("@TargetGLCompanyKey", DBValue(item.Item("TargetGLCompanyKey"), CLng(0)))
        db.AddParameter("@ExchangeRate", SqlDbType.Decimal, 16, OverrideBlank(item.Item("ExchangeRate"), CDbl(1), "", 6), 24, 7)
        db.AddParameter("@GLCExchangeRate", SqlDbType.Decimal, 16, OverrideBlank(item.Item("GLCExchangeRate"), CDbl(1), "", 6), 24, 7)
        db.ExecNonQuery("sptJournalEntryDetailUpdate")
        ' Any return that is not positive counts as a failure. Only -1 and -2 add an error here,
        ' tagged with the line key so the client can mark that row.
        If Not db.ReturnValue > 0 Then
            Select Case db.ReturnValue
                Case -1
                    appendError("-1", "row", OverrideBlank(item.Item("JournalEntryDetailKey"), CLng(0), ""), "journalEntryDetail")
                Case -2
                    appendError("-2", "row", OverrideBlank(item.Item("JournalEntryDetailKey"), CLng(0), ""), "journalEntryDetail")
            End Select
        End If
        Return db.ReturnValue
    End Function

    ''' <summary>
    ''' Called by updateDM for deleted lines. The access check resolves the owning entry from the
    ''' line key, because a deleted line carries no trusted header key.
    ''' </summary>
    Public Sub deleteLine(ByVal item As ASObject)
        If Not canEditLine(OverrideBlank(item.Item("JournalEntryDetailKey"), CLng(0), "")) Then
            appendError("You do not have access to this journal entry", "row", OverrideBlank(item.Item("JournalEntryDetailKey"), CLng(0), ""), "journalEntryDetail")
            Exit Sub
        End If
        db.RemoveParameters()
        db.AddParameter("@JournalEntryDetailKey", OverrideBlank(item.Item("JournalEntryDetailKey"), CLng(0), ""))
        db.ExecNonQuery("sptJournalEntryDetailDelete")
        ' A -1 from sptJournalEntryDetailDelete is reported with the code "-3".
        Select Case db.ReturnValue
            Case -1
                appendError("-3", "row", OverrideBlank(item.Item("JournalEntryDetailKey"), CLng(0), ""), "journalEntryDetail")
        End Select
    End Sub

    ''' <summary>
    ''' Saves lines without touching the header and needs only the gl_journalentry right; updateLine
    ''' still checks each line's entry. Inserted lines are not stamped with a header key here,
    ''' unlike in updateData.
    ''' </summary>
    Public Function updateLineData(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then
            Return response
        End If

        If Not hasRight("gl_journalentry") Then
            Return setResponseAccessDenied()
        End If
        response("keyMap") = updateDM(parms("lines"), "lines", "JournalEntryDetailKey", New DataManager.UpdateMethodCall(AddressOf updateLine), New DataManager.UpdateMethodCall(AddressOf updateLine), New DataManager.DeleteMethodCall(AddressOf deleteLine))
        Return setResponse()

    End Function

    ''' <summary>
    ''' Posts one entry. When asked, it first checks for a rounding difference; it then runs
    ''' spGLPostJournalEntry and, on success, stamps who posted the entry and when. Posting needs
    ''' gl_postjournalentry access to the record.
    ''' </summary>
    Public Function post(ByVal request As ASObject) As ASObject

        If Not initRequest(request) Then
            Return response
        End If

        Dim journalEntryKey As Long = OverrideBlank(parms("JournalEntryKey"), CLng(0), "")
        Dim checkMCRounding As Integer = OverrideBlank(parms("CheckMCRounding"), CLng(0), "")
        Dim journalNumber As String = OverrideBlank(parms("JournalNumber"), "")
        Dim glCompanyKey As Long = OverrideBlank(parms("GLCompanyKey"), CLng(0), "")
        If Not checkAccess("tJournalEntry", journalEntryKey, "gl_postjournalentry") Then Return setResponseAccessDenied()

        Dim MCRoundingError As Double = 0
        Dim MCRoundingType As String = ""

        ' With CheckMCRounding = 1, sptJournalEntryCalcRoundingDiff runs before anything is
        ' posted.
        If checkMCRounding = 1 Then
            db.RemoveParameters()
            db.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey)
            db.AddParameter("@JournalEntryKey", SqlDbType.Int, 16, journalEntryKey)
            db.AddParameter("@UserKey", SqlDbType.Int, userKey)

            Dim result As DataRow = db.ExecuteDataRow(CommandType.StoredProcedure, "sptJournalEntryCalcRoundingDiff")
            If db.Populated And result IsNot Nothing Then
                MCRoundingError = OverrideNull(result.Item("MCRoundingError"), CDbl(0), 2)
                MCRoundingType = OverrideNull(result.Item("MCRoundingType"), "")
            End If

            ' A nonzero difference, such as 0.01, is returned as MCRoundingError and
            ' MCRoundingType without posting. A later request with CheckMCRounding 0 skips the
            ' check and posts.
            If MCRoundingError <> 0 Then
                response("MCRoundingError") = MCRoundingError
                response("MCRoundingType") = MCRoundingType
                Return setResponse()
            End If
        End If

        ' An exception from spGLPostJournalEntry becomes a row error and ends the call; a negative
        ' return value is handled further down.
        Try
            db.RemoveParameters()
            db.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey)
            db.AddParameter("@JournalEntryKey", SqlDbType.Int, 16, journalEntryKey)
            db.AddParameter("@UserKey", userKey)
            db.ExecNonQuery("spGLPostJournalEntry")
        Catch ex As Exception
            appendError(ex.Message, "row")
            Return setResponse()
        End Try

        Dim fnc As New Functions

        ' The closing date is the GL company's GLCloseDate when MultiCompanyClosingDate is 1 and a
        ' GLCompanyKey was sent, otherwise the company's GLClosedDate. Culture, defaulting to
        ' 1033, is passed to ToLocalDate.
        Dim prefRow As DataRow = fnc.GetPreferenceRow(companyKey)
        Dim culture As Long = OverrideNull(prefRow("Culture"), CLng(1033))
        Dim closingDate As String = ""

        If OverrideNull(prefRow("MultiCompanyClosingDate"), CLng(0)) = 1 And glCompanyKey > 0 Then
            prefRow = fnc.GetGLCompanyRow(glCompanyKey)
            closingDate = OverrideNull(prefRow("GLCloseDate"), "")
        Else
            closingDate = OverrideNull(prefRow("GLClosedDate"), "")
        End If

        ' A negative code from spGLPostJournalEntry selects its message through
        ' GetPostingErrorMessage under "GENJRNL", together with the localized closing date.
        If db.ReturnValue < 0 Then
            appendError(fnc.GetPostingErrorMessage("GENJRNL", CInt(db.ReturnValue), ToLocalDate(closingDate, culture)), "row")
        Else
            db.RemoveParameters()
            ' Success stamps PostCreatedDate with the UTC time and PostedByKey with the posting
            ' user; unpost sets both back to null.
            Dim postUpdate As String = "Update tJournalEntry set PostCreatedDate = GETUTCDATE(), PostedByKey = " & userKey.ToString & " where JournalEntryKey = " & journalEntryKey.ToString
            db.ExecNonQuery(CommandType.Text, postUpdate)

            fnc.LogEvent(userKey, "Journal Entry", journalEntryKey, "Posted", 0, "Journal Number " & journalNumber & " was posted", journalNumber)

            journalEntryUpdatedRTN(journalEntryKey)

        End If

        Return setResponse()

    End Function

    ''' <summary>
    ''' Unposts one entry, which needs gl_unpost access to the record. On success it logs the
    ''' unpost, raises the real-time event and clears the post stamp.
    ''' </summary>
    Public Function unpost(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then
            Return response
        End If

        Dim journalEntryKey As Long = OverrideBlank(parms.Item("JournalEntryKey"), CLng(0), "")
        Dim journalNumber As String = OverrideBlank(parms.Item("JournalNumber"))
        Dim glCompanyKey As Long = OverrideBlank(parms.Item("GLCompanyKey"), CLng(0), "")
        If Not checkAccess("tJournalEntry", journalEntryKey, "gl_unpost") Then Return setResponseAccessDenied()

        db.RemoveParameters()
        db.AddParameter("@JournalEntryKey", SqlDbType.Int, 16, journalEntryKey)
        db.AddParameter("@UserKey", SqlDbType.Int, 16, userKey)
        db.ExecNonQuery("spGLUnPostJournalEntry")
        Dim fnc As New Functions

        ' The closing date is chosen the same way as in post and appears only in the -1 message.
        Dim prefRow As DataRow = fnc.GetPreferenceRow(companyKey)
        Dim culture As Long = OverrideNull(prefRow("Culture"), 1033)

        Dim closingDate As String = ""
        If OverrideNull(prefRow("MultiCompanyClosingDate"), CLng(0)) = 1 And glCompanyKey > 0 Then
            prefRow = fnc.GetGLCompanyRow(glCompanyKey)
            closingDate = OverrideNull(prefRow("GLCloseDate"), "")
        Else
            closingDate = OverrideNull(prefRow("GLClosedDate"), "")
        End If
        ' Only a non-negative return reaches the success branch. Codes other than -1 and -3 add no
        ' error message.
        If db.ReturnValue < 0 Then
            'Return Failure Result
            Select Case db.ReturnValue
                Case -1 'Date is prior to set closing date
                    appendError("You can not unpost a journal entry prior to " & ToLocalDate(closingDate, culture), "row")
                Case -3 'Line Entry has been cleared
                    appendError("One or more of the line items on this journal entry have been cleared.", "row")
            End Select
        Else

            fnc.LogEvent(userKey, "Journal Entry", journalEntryKey, "Unposted", 0, "Journal number " & journalNumber & " was unposted", journalNumber)

            journalEntryUpdatedRTN(journalEntryKey)

            Dim postUpdate As String = "Update tJournalEntry set PostCreatedDate = null, PostedByKey = null where JournalEntryKey = " & journalEntryKey.ToString
            db.RemoveParameters()
            db.ExecNonQuery(CommandType.Text, postUpdate)
        End If
        Return setResponse()
    End Function

    ''' <summary>
    ''' Records an Updated event and raises the real-time event without saving anything. For
    ''' example, a je with JournalNumber "JE-100" logs "Journal Entry JE-100 was updated", and a
    ''' blank number gives "Journal Entry was updated".
    ''' </summary>
    Public Function logUpdate(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then
            Return response
        End If

        Dim journalEntryKey As Long = OverrideBlank(parms.Item("JournalEntryKey"), CLng(0), "")
        Dim je As ASObject = parms.Item("je")

        Dim journalNumber As String = ""
        Dim logMsg As String = ""
        Dim action As String = ""
        Dim relatedKey As Long = 0

        journalNumber = OverrideBlank(je.Item("JournalNumber"), "")
        If journalNumber.Length > 0 Then
            logMsg = "Journal Entry " & journalNumber & " was updated"
        Else
            logMsg = "Journal Entry was updated"
        End If

        fnc.LogEvent(userKey, "Journal Entry", journalEntryKey, "Updated", relatedKey, logMsg, journalNumber, action, 0)

        journalEntryUpdatedRTN(journalEntryKey)

        Return setResponse()
    End Function

    ''' <summary>
    ''' Stores ApprovedByKey for the entry with a parameterized update, after a record access check
    ''' that names no right.
    ''' </summary>
    Public Function setApprover(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then
            Return response
        End If

        Dim journalEntryKey As Long = OverrideBlank(parms.Item("JournalEntryKey"), CLng(0), "")
        If Not checkAccess("tJournalEntry", journalEntryKey) Then Return setResponseAccessDenied()

        Dim approvedByKey As Long = OverrideBlank(parms.Item("ApprovedByKey"), CLng(0), "")

        db.RemoveParameters()
        Dim sqlUpdate As String = "update tJournalEntry set ApprovedByKey = @approvedByKey where JournalEntryKey = @jeKey"

        db.AddParameter("@approvedByKey", approvedByKey)
        db.AddParameter("@jeKey", journalEntryKey)
        db.ExecNonQuery(CommandType.Text, sqlUpdate)
        Return setResponse()
    End Function

    ''' <summary>
    ''' Marks the entry SUBMITTED and notifies its approver. The approver is the ApprovedByKey
    ''' already stored on the entry, for example by setApprover or updateHeader.
    ''' </summary>
    Public Function submitForApproval(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then
            Return response
        End If

        Dim journalEntryKey As Long = OverrideBlank(parms.Item("JournalEntryKey"), CLng(0), "")
        If Not checkAccess("tJournalEntry", journalEntryKey) Then Return setResponseAccessDenied()

        Dim approvedByKey As Long

        Dim jeNumber As String = ""
        Dim approverEmail As String = ""

        db.RemoveParameters()
        db.AddParameter("@JournalEntryKey", journalEntryKey)
        Dim drEntry As DataRow = db.ExecuteDataRow(CommandType.StoredProcedure, "sptJournalEntryGet")
        If Not IsNothing(drEntry) Then
            approvedByKey = OverrideNull(drEntry.Item("ApprovedByKey"), CLng(0))
            jeNumber = OverrideBlank(drEntry.Item("JournalNumber"), "")
        End If

        ' A missing entry leaves approvedByKey at 0, and the approver email is then taken from
        ' whatever GetUserRow returns for that key.
        Dim drApprover As DataRow = fnc.GetUserRow(approvedByKey)
        If Not IsNothing(drApprover) Then
            approverEmail = OverrideNull(drApprover.Item("Email"), "")
        End If

        ' Sets status SUBMITTED (2), clears ApprovedDate and saves the submitter's comments. A -1
        ' return means the entry is posted and stops before any log, email or notification.
        db.RemoveParameters()
        db.AddParameter("@JournalEntryKey", SqlDbType.Int, journalEntryKey)
        db.AddParameter("@Status", SqlDbType.SmallInt, SUBMITTED)
        db.AddParameter("@ApprovedDate", DBNull.Value)
        db.AddParameter("@ApprovalComments", OverrideBlank(parms.Item("ApprovalComments"), ""))
        db.ExecNonQuery("sptJournalEntryUpdateStatus")
        Select Case db.ReturnValue
            Case -1
                appendError("The Journal Entry is posted", "row")
                Return setResponse()
            Case Else
        End Select

        fnc.LogEvent(companyKey, userKey, "Journal Entry", journalEntryKey, ACTION_SUBMITTED, journalEntryKey, "Journal Entry " & jeNumber & " was submitted for approval", jeNumber)

        Dim statusOut As Integer = SUBMITTED

        ' An email is sent only when the VendorInvoiceApproverNotification preference is 1, the
        ' approver has an email that differs from the submitting user's, and processEmailPage
        ' returns more than 0.
        If OverrideBlank(fnc.GetPreference(companyKey, "VendorInvoiceApproverNotification"), 0, "") = 1 Then
            Dim e As New EmailV2(companyKey, userKey)

            Dim eParams As New ASObject
            If approverEmail.Length > 0 Then
                If approverEmail <> userEmail Then

                    With e
                        eParams.Item("action") = 1
                        If .processEmailPage(EmailV2.EmailType.JournalEntry, journalEntryKey, eParams) > 0 Then
                            .subject = .localizeSubject("|42447|A journal entry has been sent to you for your approval (|", EmailV2.EmailType.JournalEntry) & jeNumber & ")"
                            .addTo(OverrideNull(approverEmail))
                            .from = userEmail
                            .sendMail("approvals")
                        End If
                    End With

                End If
            End If
        End If

        ' Both notifications go to the approver key read from the entry, whether or not an email
        ' was sent.
        Utilities.notificationCountUpdate(companyKey, userKey, NotificationType.JournalEntry, journalEntryKey, approvedByKey)
        Utilities.publishAPINotification(companyKey, userKey, NotificationType.JournalEntry, journalEntryKey, approvedByKey)

        ' The client gets status 2 and an empty ApprovalComments.
        data.Add("status", statusOut)
        data.Add("ApprovalComments", "")

        Return setResponse()
    End Function

    Public Function approve(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then
            Return response
        End If

        Dim je As ASObject = parms.Item("JournalEntry")
        Dim journalEntryKey As Long = OverrideBlank(je.Item("JournalEntryKey"), CLng(0), "")
        ' Approval needs a positive key, record access and the gl_approvejournalentry right. Or
        ' evaluates both sides, so checkAccess runs even for a key of 0.
        If Not checkAccess("tJournalEntry", journalEntryKey) Or journalEntryKey <= 0 Then Return setResponseAccessDenied()
        If Not hasRight("gl_approvejournalentry") Then Return setResponseAccessDenied()

        Dim approvalComments As String = OverrideBlank(je.Item("ApprovalComments"), "")
        Dim journalLog As String = ""
        Dim statusOut As Integer
        Dim jeNumber As String = ""

        ' Sets status APPROVED (4) with today's short date string as ApprovedDate and the
        ' approver's comments. A -1 return stops before logging.
        db.RemoveParameters()
        db.AddParameter("@JournalEntryKey", SqlDbType.Int, journalEntryKey)
        db.AddParameter("@Status", SqlDbType.SmallInt, APPROVED)
        db.AddParameter("@ApprovedDate", Now.ToShortDateString)
        db.AddParameter("@ApprovalComments", approvalComments)
        db.ExecNonQuery("sptJournalEntryUpdateStatus")
        Select Case db.ReturnValue
            Case -1
                appendError("there was an error updating journal entry status", "row")
                Return setResponse()
            Case Else
        End Select

        statusOut = APPROVED

        db.RemoveParameters()
        db.AddParameter("@JournalEntryKey", journalEntryKey)
        ' The entry is read after the status change only to get its number for the log message.
        Dim jeRow As DataRow = db.ExecuteDataRow(CommandType.StoredProcedure, "sptJournalEntryGet")
        If Not IsNothing(jeRow) Then
            jeNumber = OverrideNull(jeRow.Item("JournalNumber"), CLng(0))
        End If

        ' With comments the log reads "Journal Entry JE-100 was approved with comments: ok";
        ' without comments it reads "... was approved.".
        If approvalComments.Length > 0 Then
            journalLog = "Journal Entry " & jeNumber & " was approved with comments: " & approvalComments
        Else
            journalLog = "Journal Entry  " & jeNumber & " was approved."
        End If

        fnc.LogEvent(userKey, "Journal Entry", journalEntryKey, ACTION_APPROVED, 0, journalLog, jeNumber)

        ' approve returns an empty ApprovalComments, while reject returns the comments it saved.
        data.Add("status", statusOut)
        data.Add("ApprovalComments", "")
        Return setResponse()
    End Function

    Public Function reject(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then
            Return response
        End If

        Dim je As ASObject = parms.Item("JournalEntry")

        Dim journalEntryKey As Long = OverrideBlank(je.Item("JournalEntryKey"), CLng(0), "")
        ' Rejecting needs only record access and a positive key; unlike approve, it does not check
        ' the approve right.
        If Not checkAccess("tJournalEntry", journalEntryKey) Or journalEntryKey <= 0 Then Return setResponseAccessDenied()

        Dim approvalComments As String = OverrideBlank(je.Item("ApprovalComments"), "")
        Dim journalLog As String = ""

        Dim send_to As String = ""
        Dim send_from As String = ""
        Dim jeNumber As String = ""
        Dim statusOut As Integer

        db.RemoveParameters()

        db.AddParameter("@JournalEntryKey", journalEntryKey)
        ' EnteredBy and JournalNumber are read before the status change. The entering user's email
        ' is the recipient, and the current user's email is the sender.
        Dim drEntry As DataRow = db.ExecuteDataRow(CommandType.StoredProcedure, "sptJournalEntryGet")
        Dim enteredByKey As Long
        If Not IsNothing(drEntry) Then
            enteredByKey = OverrideNull(drEntry.Item("EnteredBy"), CLng(0))
            jeNumber = OverrideNull(drEntry.Item("JournalNumber"), "")
        End If

        Dim enteredBy As String = ""
        Dim drEnteredBy As DataRow = fnc.GetUserRow(enteredByKey)
        If Not IsNothing(drEnteredBy) Then
            enteredBy = OverrideNull(drEnteredBy.Item("Email"), "")
        End If

        Dim fromEmail As String = ""
        Dim drApprover As DataRow = fnc.GetUserRow(userKey)
        If Not IsNothing(drApprover) Then
            fromEmail = OverrideNull(drApprover.Item("Email"), "")
        End If

        ' Sets status REJECTED (3) and clears ApprovedDate. Any negative return stops before
        ' logging, email and notification.
        db.RemoveParameters()
        db.AddParameter("@JournalEntryKey", SqlDbType.Int, journalEntryKey)
        db.AddParameter("@Status", SqlDbType.SmallInt, REJECTED)
        db.AddParameter("@ApprovedDate", DBNull.Value)
        db.AddParameter("@ApprovalComments", approvalComments)
        db.ExecNonQuery("sptJournalEntryUpdateStatus")
        If db.ReturnValue < 0 Then
            appendError("there was an error updating journal entry status", "row")
            Return setResponse()
        End If

        If approvalComments.Length > 0 Then
            journalLog = "Journal entry " & jeNumber & " was rejected with comments: " & approvalComments
        Else
            journalLog = "Journal entry  " & jeNumber & " was rejected."
        End If

        fnc.LogEvent(userKey, "Journal Entry", journalEntryKey, ACTION_REJECTED, 0, journalLog, jeNumber, send_to)
        statusOut = REJECTED

        Dim eOut As EmailV2 = New EmailV2(companyKey, userKey)

        Dim eInit As New ASObject
        ' The rejection email is skipped when the entering user has no email, or when the
        ' rejecting user entered the entry, judged by equal email addresses.
        If enteredBy.Length > 0 Then
            If enteredBy <> fromEmail Then

                With eOut
                    eInit("jeKey") = journalEntryKey
                    If .processEmailPage(EmailV2.EmailType.JournalEntryRejected, journalEntryKey, eInit) > 0 Then
                        .subject = .localizeSubject("|42448|Your journal entry has been rejected (|", EmailV2.EmailType.JournalEntryRejected) & jeNumber & ")"
                        .addTo(OverrideNull(enteredBy))
                        .from = fromEmail
                        .sendMail("approvals")
                    End If
                End With

            End If
        End If

        ' The saved comments are echoed back. The approval status notification is sent only if no
        ' error was recorded during this request.
        data.Add("status", statusOut)
        data.Add("ApprovalComments", approvalComments)
        If Not errorsExist Then
            Utilities.notificationApprovalStatusUpdate(companyKey, userKey, NotificationType.JournalEntry, journalEntryKey, "rejected", False)
        End If

        Return setResponse()
    End Function

    ''' <summary>
    ''' Reverts an approved entry through sptJournalEntryUnApprove and reports the resulting status.
    ''' </summary>
    Public Function unapprove(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then
            Return response
        End If

        Dim journalEntryKey As Long = OverrideBlank(parms.Item("JournalEntryKey"), CLng(0), "")
        If Not checkAccess("tJournalEntry", journalEntryKey) Then Return setResponseAccessDenied()

        Dim jeNumber As String = ""
        Dim statusOut As Integer = NOT_SUBMITTED

        db.RemoveParameters()
        db.AddParameter("@JournalEntryKey", journalEntryKey)
        ' The stored status is read first and returned unchanged if the unapprove fails; a missing
        ' entry leaves it at NOT_SUBMITTED.
        Dim jeRow As DataRow = db.ExecuteDataRow(CommandType.StoredProcedure, "sptJournalEntryGet")
        If Not IsNothing(jeRow) Then
            jeNumber = OverrideNull(jeRow.Item("JournalNumber"), "")
            statusOut = OverrideNull(jeRow.Item("Status"), CLng(NOT_SUBMITTED))
        End If

        db.RemoveParameters()
        db.AddParameter("@JEKey", SqlDbType.Int, journalEntryKey)
        ' The procedure takes @JEKey rather than @JournalEntryKey. Its codes -1 to -6 each go to
        ' appendError as the matching string.
        db.ExecNonQuery("sptJournalEntryUnApprove")
        If db.ReturnValue < 0 Then
            Select Case db.ReturnValue
                Case -1
                    appendError("-1", "row")
                Case -2
                    appendError("-2", "row")
                Case -3
                    appendError("-3", "row")
                Case -4
                    appendError("-4", "row")
                Case -5
                    appendError("-5", "row")
                Case -6
                    appendError("-6", "row")

            End Select
        Else

            fnc.LogEvent(userKey, "Journal Entry", journalEntryKey, ACTION_UNAPPROVED, 0, "Journal Entry " & jeNumber & " was unapproved", jeNumber)

            statusOut = NOT_SUBMITTED

        End If

        data.Add("status", statusOut)
        Return setResponse()
    End Function

    ''' <summary>
    ''' Works on the header or detail row held by validation, as fieldScope says. It turns imported
    ''' values into keys with setEntityKey, fixes non-positive rates and pushes header values down
    ''' to detail rows. It returns True when the row has no errors.
    ''' </summary>
    Public Function prepImport(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements GALTEVIO.Framework.IValidation.prepImport
        Dim fnc As New Functions
        Dim lTemp As Long = 0
        Dim lGLCompanyKey As Long = 0
        Dim lTempGLCompanyKey As Long = 0
        Dim lGLAcctKey As Long = 0
        Dim lOffice As Long = 0
        Dim bRestrict As Boolean = False
        Dim lClientKey As Long = 0
        Dim lClassKey As Long = 0
        Dim sCurrencyID As String = ""
        Dim dTemp As Double = 0

        With validation
            ' RestrictToGLCompany decides whether the GL company, office and client lookups below
            ' use their restricted forms.
            bRestrict = convertBoolean(.rights.Pref("RestrictToGLCompany"), False)
            If .fieldScope = Validation.ValidationFieldScope.Header Then
                ' Validate Journal Entry fields
                Call .validDate("PostingDate")

                Call .validLength("JournalNumber", 50)
                If .columnExists("JournalNumber") Then
                    lTemp = fnc.validJournalEntry(.companyKey, .getFieldValue("JournalNumber"))
                    ' If no journal key is found we will get a value as zero. 
                    ' This is valid for a new journal entry 
                    ' If a journal key is found and it matches our journalkey 
                    ' we are attempting to update an entry
                    If lTemp > 0 Then
                        ' lTempGLCompanyKey holds the row's JournalEntryKey here. A row without a
                        ' key whose number matches an existing entry becomes an update of that
                        ' entry. A row whose key points at a different entry is rejected. For
                        ' example, if the number is found as key 12, row key 0 becomes 12, while
                        ' row key 15 gets the duplicate error.
                        lTempGLCompanyKey = .getFieldValue("JournalEntryKey", CLng(0))
                        If lTempGLCompanyKey = 0 Then
                            .setEntityKey("JournalEntryKey", lTemp)
                        ElseIf lTemp <> lTempGLCompanyKey Then
                            .addRowError("This Journal Number has already been used")
                        End If
                    End If
                End If
                If bRestrict Then
                    lGLCompanyKey = fnc.ValidGLCompanyRestrict(.companyKey, .getFieldValue("GLCompanyKey"), .userKey)
                Else
                    lGLCompanyKey = fnc.ValidGLCompany(.companyKey, .getFieldValue("GLCompanyKey"))
                End If

                ' specific scenario where ImportHelper.readExcel() is not setting a new column GLCompanyID when importing a GLCompanyKey
                .setEntityKey("GLCompanyKey", lGLCompanyKey)
                ' EnteredBy is always set to the importing user, whatever the file contains.
                .setEntityKey("EnteredBy", .userKey)

                ' The currency and rate rules run only when the MultiCurrency preference is 1;
                ' otherwise the header rate fields are left as imported.
                If .rights.Pref("MultiCurrency") = 1 Then
                    'VMP-5420 Bulk import of cashreceipts, bank txns, journal entries with a blank current should not populate those fields.
                    sCurrencyID = UCase(.getFieldValue("CurrencyID"))
                    If sCurrencyID.Length > 0 Then
                        ' -1 and -3 are row errors, and -2 clears the currency and resets the rate
                        ' to 1; any other result keeps the currency as given.
                        Select Case fnc.validCurrency(.companyKey, sCurrencyID)
                            Case -1
                                .addRowError("Invalid currency")
                            Case -2
                                .setFieldValue("CurrencyID", "")
                                .setFieldValue("ExchangeRate", 1)
                            Case -3
                                .addRowError("You must have a bank account for this currency")
                        End Select
                    Else
                        ' A blank currency always gets an ExchangeRate of 1.
                        .setFieldValue("ExchangeRate", 1)
                    End If

                    ' A valid header rate of 0 or less is replaced with 1.
                    If .validNumber("ExchangeRate") Then
                        dTemp = .getFieldValue("ExchangeRate", CDbl(1))
                        If dTemp <= 0 Then
                            .setFieldValue("ExchangeRate", 1)
                        End If
                    End If

                    ' A valid GLCExchangeRate is copied to every detail row; a value of 0 or less
                    ' is replaced with 1 on the header and on all detail rows.
                    If .validNumber("GLCExchangeRate", 0, False) Then
                        dTemp = .getFieldValue("GLCExchangeRate", CDbl(1), 6)
                        .setValueOnEveryDetailRow("GLCExchangeRate", dTemp)
                        If dTemp <= 0 Then
                            .setFieldValue("GLCExchangeRate", 1)
                            .setValueOnEveryDetailRow("GLCExchangeRate", 1)
                        End If
                    End If
                End If

                Call .validLength("Description", 1000)
                Call .validBoolean("AutoReverse")
                Call .validBoolean("ExcludeCashBasis")
                Call .validBoolean("ExcludeAccrualBasis")
                Call .validBoolean("Posted")

                ' Set the IntercompanyAccountSource
                If .columnExists("IntercompanyAccountSource") Then
                    ' AR maps to 1, AP to 2 and JE to 3. Any other text, blank included, also maps
                    ' to 3.
                    Dim sSource As String = .getFieldValue("IntercompanyAccountSource")
                    Select Case sSource
                        Case "AR"
                            lTemp = 1
                        Case "AP"
                            lTemp = 2
                        Case "JE"
                            lTemp = 3
                        Case Else
                            lTemp = 3
                    End Select
                    .setEntityKey("IntercompanyAccountSource", lTemp)
                End If

                ' Copying the resolved GLCompanyKey onto every detail row lets the detail branch
                ' read it back with getFieldValue.
                .setValueOnEveryDetailRow("GLCompanyKey", lGLCompanyKey)


            Else
                ' Validate detail fields
                Call .validNumber("DebitAmount")
                Call .validNumber("CreditAmount")

                ' Retrieve the the GLCompanyKey from the header row
                lGLCompanyKey = .getFieldValue("GLCompanyKey", CLng(0))


                ' Validate the target gl company on the detail
                lTemp = fnc.ValidGLCompany(.companyKey, .getFieldValue("TargetGLCompanyKey"))
                ' if the TargetGLCompanyKey is same as GLCompanyKey, then set the TargetGLCompanyKey to -1,
                ' Note that the lTemp is initialized to 0 by default.
                If lTemp = lGLCompanyKey Then lTemp = -1
                ' Check if the detail line has a target GLCompanyKey that is same as GLCompanyKey then save it,
                ' otherwise save the source GLCompanyKey in the Detail line also
                If lTemp > 0 Then lGLCompanyKey = lTemp
                ' For example, with header GL company 5, a target of 5 is stored as -1 and the
                ' lookups use 5. A target of 7 is stored as 7 and the lookups use 7. A blank
                ' target stores 0 and keeps 5.
                .setEntityKey("TargetGLCompanyKey", lTemp)

                ' Restricted office and client lookups need a positive effective GL company; a
                ' line without one falls back to the unrestricted lookup.
                If bRestrict And lGLCompanyKey > 0 Then
                    lOffice = fnc.ValidOfficeRestrict(.companyKey, .getFieldValue("OfficeKey"), -1, lGLCompanyKey)
                Else
                    lOffice = fnc.ValidOffice(.companyKey, .getFieldValue("OfficeKey"), -1)
                End If
                .setEntityKey("OfficeKey", lOffice)

                ' Validate GLAccountKey
                lGLAcctKey = fnc.ValidGLAccount(.companyKey, .getFieldValue("GLAccountKey"), , False, -1, .userKey, lGLCompanyKey)
                .setEntityKey("GLAccountKey", lGLAcctKey)

                ' Validate the Class
                lClassKey = fnc.ValidClassID(.companyKey, .getFieldValue("ClassKey"), -1)
                .setEntityKey("ClassKey", lClassKey)


                ' Validate the Client
                If bRestrict And lGLCompanyKey > 0 Then
                    lClientKey = fnc.ValidClientRestrict(.companyKey, .getFieldValue("ClientKey"), 0, -1, lGLCompanyKey, .userKey)
                Else
                    lClientKey = fnc.ValidClient(.companyKey, .getFieldValue("ClientKey"), 0, -1)
                End If
                .setEntityKey("ClientKey", lClientKey)

                ' Validate the Department
                lTemp = fnc.ValidDepartment(.companyKey, .getFieldValue("DepartmentKey"), -1)
                .setEntityKey("DepartmentKey", lTemp)

                ' Validate the Project
                .setEntityKey("ProjectKey", fnc.ValidProject(.companyKey, .getFieldValue("ProjectKey"), .s.UserKey, ProjectActiveStatus.AllProjects, -1, 1))

                ' Detail rates of 0 or less become 1, as on the header.
                If .validNumber("ExchangeRate", 0, False) Then
                    dTemp = .getFieldValue("ExchangeRate", CDbl(1))
                    If dTemp <= 0 Then .setFieldValue("ExchangeRate", 1)
                End If

                If .validNumber("GLCExchangeRate", 0, False) Then
                    dTemp = .getFieldValue("GLCExchangeRate", CDbl(1))
                    If dTemp <= 0 Then .setFieldValue("GLCExchangeRate", 1)
                End If
            End If

            Return Not .rowErrorsExist
        End With
    End Function


    ''' <summary>
    ''' Checks required fields on the row. Header rows need PostingDate and JournalNumber, plus
    ''' GLCompanyKey when RequireGLCompany is set. Detail rows need GLAccountKey, plus ClassKey,
    ''' DepartmentKey and OfficeKey when RequireClasses, RequireDepartment and RequireOffice are on.
    ''' </summary>
    Public Function validateData(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements GALTEVIO.Framework.IValidation.validateData
        With validation
            If .fieldScope = Validation.ValidationFieldScope.Header Then
                ' Validate Journal Entry fields
                .required("PostingDate")
                .required("JournalNumber")
                If convertBoolean(.rights.Pref("RequireGLCompany"), False) Then
                    .required("GLCompanyKey")
                End If
            Else
                ' Validate detail fields
                .required("GLAccountKey")
                If OverrideBlank(.rights.Pref("RequireClasses"), False) Then .required("ClassKey")
                If OverrideBlank(.rights.Pref("RequireDepartment"), False) Then .required("DepartmentKey")
                If OverrideBlank(.rights.Pref("RequireOffice"), False) Then .required("OfficeKey")
            End If
            Return Not .rowErrorsExist
        End With
    End Function


End Class
End Namespace
