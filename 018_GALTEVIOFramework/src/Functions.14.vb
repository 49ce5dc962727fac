' Shared helpers of the Functions class: office and department dropdowns, messages for negative
' posting result codes, a per-user GL company restriction flag, time-zone conversion, a
' year-by-year time-zone shift of a user's calendar events, and culture and font lists as tables.
' The time-zone methods share the tzs table, which LoadTimeZones fills with Win32TimeZone objects
' keyed by Index. The lookup methods fill it the first time they find it Nothing. For an index not
' in tzs they fall back rather than throw: the input date unchanged, a zero TimeSpan, "???" or
' Nothing. GetOfficeDD reads the restriction flag from the session and either delegates to the
' overload that takes a company key or runs the restricted office query.
Imports System.Drawing.Text
Imports System.Web.Security

Imports EWSoftware.PDI
Imports nsoftware.InPayWeb
Imports System.Text.RegularExpressions
Imports nsoftware.IPWorksSSL
Imports DDay.iCal
Imports PreMailer.Net
Imports Aspose.Pdf
Imports Aspose.Pdf.Text
Imports System.Drawing.Printing
Imports Image = Aspose.Pdf.Image
Imports System.Web
Imports Newtonsoft.Json
Imports ChilkatDotNet45
Imports ITHit.WebDAV.Client
Imports Google.GData.Client
Imports Google.GData.Calendar
Imports ITHit.WebDAV.Client.Exceptions

Partial Public Class Functions

#Region " Variables "

#End Region

    ''' <summary>
    ''' Builds the office dropdown string for the session's company, using the restricted query only
    ''' when the session says the user is limited to GL companies; OfficeKey both filters the list
    ''' and picks the selected entry.
    ''' </summary>
    Public Function GetOfficeDD(ByRef s As DBSession, Optional ByVal Active As Integer = 1, Optional ByVal PromptText As String = "", Optional ByVal OfficeKey As Long = 0, Optional ByVal glCompanyKey As Long = 0, Optional ByVal searchMode As String = "reports") As String

        Dim CompanyKey As Long = s.CompanyKey
        Dim UserKey As Long = s.UserKey
        Dim restrictToGLCompany As Boolean = s.RestrictToGLCompany

        ' Unrestricted sessions ignore glCompanyKey and searchMode, because the overload that
        ' takes the company key receives only CompanyKey, Active, PromptText and OfficeKey.
        If restrictToGLCompany = False Then
            Return GetOfficeDD(CompanyKey, Active, PromptText, OfficeKey)
        Else
            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", CompanyKey, 0, 0)
            d.AddParameter("@Active", Active, 0, 0)
            d.AddParameter("@OfficeKey", OfficeKey, 0, 0)
            d.AddParameter("@GLCompanyKey", glCompanyKey, 0, 0)
            ' The user key and search mode are passed only on this branch, so the restricted
            ' procedure can narrow the offices per user and per mode, with "reports" as the
            ' default mode.
            d.AddParameter("@UserKey", UserKey, 0, 0)
            d.AddParameter("@SearchMode", searchMode, 0, 0)
            ' The rows are turned into a dropdown with OfficeName as the text and OfficeKey as the
            ' value, and OfficeKey is then passed again to mark the matching entry as selected.
            Return u.DDSetSelected(u.DDBuildDropDown(d.ExecuteDataView("sptOfficeRestrictGetList"), "OfficeName", "OfficeKey", PromptText), OfficeKey)
        End If
    End Function


    ''' <summary>
    ''' Builds the department dropdown for one company in the same way as the office list, with
    ''' DepartmentName as the text, DepartmentKey as the value, and DepartmentKey as both a filter
    ''' parameter and the selected entry.
    ''' </summary>
    Public Function GetDepartmentDD(ByVal CompanyKey As Long, Optional ByVal Active As Integer = 1, Optional ByVal PromptText As String = "", Optional ByVal DepartmentKey As Long = 0) As String
        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", CompanyKey, 0, 0)
        d.AddParameter("@Active", Active, 0, 0)
        d.AddParameter("@DepartmentKey", DepartmentKey, 0, 0)
        Return u.DDSetSelected(u.DDBuildDropDown(d.ExecuteDataView("sptDepartmentGetList"), "DepartmentName", "DepartmentKey", PromptText), DepartmentKey)
    End Function

    ''' <summary>
    ''' Turns a posting result code into a user message. Codes shared by all entities are tested
    ''' first, and entity-specific codes only after that. For example, -200 gives the
    ''' missing-Company message for any entity, while -101 with "receipt" reaches the RECEIPT block
    ''' and gives the already-posted message. The entity name is upper-cased first, so case does not
    ''' matter.
    ''' </summary>
    Public Function GetPostingErrorMessage(ByVal sEntity As String, ByVal iErrNumber As Integer, ByVal sGLCLosedDate As String) As String

        ' Positive codes mean no error and give an empty string. Zero is not caught here: for one
        ' of the five known entities it falls through to that entity's generic problem message.
        If iErrNumber > 0 Then Return ""

        ' The closing date only fills the -100 messages of each entity, so an empty date is
        ' replaced with generic wording and the sentence still reads as a whole.
        If Len(sGLCLosedDate) = 0 Then sGLCLosedDate = " the GL closing date"
        ' The general cases come first, so a general code such as -350 never reaches an entity
        ' block, even where an entity also lists a related code such as -10350.
        Select Case iErrNumber

            'General errors ------------------------------------------------------------------------------------------------------------
            Case -102
                Return "The General Ledger is not balanced"

            Case -103
                Return "A problem occurred with an inter company transaction. Double check the GL companies entered on your transactions"

            Case -200
                Return "A GL transaction is missing a Company"

            Case -201
                Return "A GL transaction is missing an Office"

            Case -202
                Return "A GL transaction is missing a Department"

            Case -203
                Return "A GL transaction is missing a Class"

            Case -204
                Return "One of the GL accounts used is a rollup account"

            Case -205
                Return "The record cannot be posted because of a Closing Date of a Target GL Company on a line"

            Case -300
                Return "The AP Due To GL Account is invalid (used in Inter Company Transactions)"

            Case -301
                Return "The AP Due From GL Account is invalid (used in Inter Company Transactions)"

            Case -302
                Return "The AR Due To GL Account is invalid (used in Inter Company Transactions)"

            Case -303
                Return "The AR Due From GL Account is invalid (used in Inter Company Transactions)"

            Case -304
                Return "The JE Due To GL Account is invalid (used in Inter Company Transactions)"

            Case -305
                Return "The JE Due From GL Account is invalid (used in Inter Company Transactions)"

            Case -350
                Return "The rounding account is invalid (used in Multi Currency Transactions)"

            Case -351
                Return "The realized gain/loss account is invalid (used in Multi Currency Transactions)"

            Case -10300
                Return "The GL Company for the AP Due To GL Account is invalid (used in Inter Company Transactions)"

            Case -10301
                Return "The GL Company for the AP Due From GL Account is invalid (used in Inter Company Transactions)"

            Case -10302
                Return "The GL Company for the AR Due To GL Account is invalid (used in Inter Company Transactions)"

            Case -10303
                Return "The GL Company for the AR Due From GL Account is invalid (used in Inter Company Transactions)"

            Case -10304
                Return "The GL Company for the JE Due To GL Account is invalid (used in Inter Company Transactions)"

            Case -10305
                Return "The GL Company for the JE Due From GL Account is invalid (used in Inter Company Transactions)"


            ' Only codes that are not general reach this point. The same number can mean different
            ' things per entity: -4 is the advance billing account for INVOICE but the Bank Fee
            ' account for RECEIPT.
            Case Else
                ' Each recognised entity ends in its own Case Else with a generic message. An
                ' entity name outside these five gets no message and falls to the empty string at
                ' the end.
                Select Case UCase(sEntity)
                    Case "INVOICE"
                        Select Case iErrNumber
                            Case -101
                                Return "This invoice has already been posted"
                            Case -100
                                Return "You can not post an invoice earlier than " & sGLCLosedDate
                            Case -1
                                Return "You can not post an invoice which is not approved"
                            Case -2
                                Return "The header is missing a GL account"
                            Case -3
                                Return "A line is missing a GL account"
                            Case -4
                                Return "There was an advance billing amount specified, but there is no advance billing account"
                            Case -5
                                Return "There is no GL account for sales tax 1"
                            Case -6
                                Return "There is no GL account for sales tax 2"
                            Case -7
                                Return "There is no account for sales taxes other than Sales Tax 1 and 2"
                            Case -8
                                Return "Checks were selected for prepayment that do not have an Unapplied Cash Account specified"
                            Case -9
                                Return "You selected to post to sales using detail and not all detail items are set up to point to GL accounts"
                            Case -10
                                Return "You selected to accrue cost to item expense accounts, but an expense account is missing"
                            Case -11
                                Return "You selected to track over/under standard sales and did not specify an over under account for labor and expense"
                            Case -12
                                Return "There is no accrued cost account"
                            Case -13
                                Return "There is no prebilled accrual account"
                            Case -14
                                Return "The currencies on the invoice and the AR account do not match"
                            Case -15
                                Return "The invoice number is missing"
                            Case -16
                                Return "The invoice is overapplied"
                            Case -10002
                                Return "The GL Company for the GL account on the header is invalid"
                            Case -10003
                                Return "The GL Company for the GL account on a line is invalid"
                            Case -10004
                                Return "The GL Company for the advance billing account is invalid"
                            Case -10005
                                Return "The GL Company for the sales tax 1 account is invalid"
                            Case -10006
                                Return "The GL Company for the sales tax 2 account is invalid"
                            Case -10007
                                Return "The GL Company for a sales tax account is invalid"
                            Case -10008
                                Return "The GL Company for an Unapplied Cash Account is invalid"
                            Case -10009
                                Return "The GL Company for an item sales account is invalid (post to sales using detail)"
                            Case -10010
                                Return "The GL Company for an item expense account is invalid"
                            Case -10011
                                Return "The GL Company for an over under account for labor and expense is invalid"
                            Case -10012
                                Return "The GL Company for an accrued cost account in invalid"
                            Case -10013
                                Return "The GL Company for a prebilled accrual account is invalid"

                            Case Else
                                Return "There was a problem posting the invoice"
                        End Select
                    ' VOUCHER numbers its codes apart from INVOICE, so the same code maps to
                    ' different accounts. For example, -5 here is the Accrued Cost Account, while
                    ' for INVOICE it is the sales tax 1 account.
                    Case "VOUCHER"
                        Select Case iErrNumber
                            Case -101
                                Return "This invoice has already been posted"
                            Case -100
                                Return "You can not post an invoice earlier than " & sGLCLosedDate
                            Case -2
                                Return "The header is missing a GL account"
                            Case -3
                                Return "A line is missing a GL account"
                            Case -4
                                Return "The Prebilled Accrual Account is missing in System Setup/Control Accounts"
                            Case -5
                                Return "The Accrued Cost Account (Expense) is missing in System Setup/Control Accounts"
                            Case -6
                                Return "The Production Expense Account (Asset) is missing in System Setup/Control Accounts"
                            Case -7
                                Return "The Media Accrual Account (Asset) is missing in System Setup/Control Accounts"
                            Case -8
                                Return "An item is missing an expense account on a Prebilled Order Accrual"
                            Case -9
                                Return "An item is missing a sales account on a Prebilled Order Accrual"
                            Case -10
                                Return "An unapplied account is missing on a prepayment for a Prepayment Accrual reversal"
                            Case -11
                                Return "The sales tax rate is missing a GL account"
                            Case -12
                                Return "The sales tax rate (2) is missing a GL account"
                            Case -13
                                Return "A posting date is missing"
                            Case -14
                                Return "There are some prepayments and some vendor invoices are not posted"
                            Case -15
                                Return "The currencies on the invoice and the AP account do not match"
                            Case -16
                                Return "The discount account is invalid"
                            Case -17
                                Return "The invoice is overapplied"
                            Case -10002
                                Return "The GL Company for the GL account on the header is invalid"
                            Case -10003
                                Return "The GL Company for the GL account on a line is invalid"
                            Case -10004
                                Return "The GL Company for the Prebilled Accrual Account is invalid"
                            Case -10005
                                Return "The GL Company for the Accrued Cost Account (Expense) is invalid"
                            Case -10006
                                Return "The GL Company for the Production Expense Account (Asset) is invalid"
                            Case -10007
                                Return "The GL Company for the Media Accrual Account (Asset) is invalid"
                            Case -10008
                                Return "The GL Company for an expense account of an item is invalid (Prebilled Order Accrual)"
                            Case -10009
                                Return "The GL Company for a sales account of an item is invalid (Prebilled Order Accrual)"
                            Case -10010
                                Return "The GL Company for an unapplied account of a prepayment is invalid (Prepayment Accrual reversal)"
                            Case -10011
                                Return "The GL Company for the account of the sales tax rate is invalid"
                            Case -10012
                                Return "The GL Company for the account of the sales tax rate (2) is invalid"

                            Case Else
                                Return "There was a problem posting the invoice"
                        End Select

                    Case "RECEIPT"
                        Select Case iErrNumber
                            Case -105
                                Return "A department or office is missing on the header for the Fee Amount"
                            Case -104
                                Return "This receipt is applied to unposted invoices where Opening Transaction is set"
                            Case -101
                                Return "This receipt has already been posted"
                            Case -100
                                Return "You can not post a receipt earlier than " & sGLCLosedDate
                            Case -4
                                Return "The Bank Fee account is invalid"
                            Case -3
                                Return "The Prepay account is invalid"
                            Case -2
                                Return "A GL Account is required on a detail line in order to post the transaction"
                            Case -1
                                Return "A GL Account is required on the header in order to post the transaction"
                            Case -10003
                                Return "The GL Company for the Prepay account is invalid"
                            Case -10002
                                Return "The GL company for the GL Account on a detail line is invalid"
                            Case -10001
                                Return "The GL company for the GL Account on the header is invalid"
                            Case Else
                                Return "There was a problem posting the receipt"
                        End Select

                    Case "PAYMENT"
                        Select Case iErrNumber
                            Case -104
                                Return "This payment is applied to unposted invoices where Opening Transaction is set"
                            Case -101
                                Return "This payment has already been posted"
                            Case -100
                                Return "You can not post a payment earlier than " & sGLCLosedDate
                            Case -10004
                                Return "The GL Company for the unapplied payment account is invalid"
                            Case -10003
                                Return "The GL Company for the discount account is invalid"
                            Case -10002
                                Return "The GL Company for the GL Account on a detail line is invalid"
                            Case -10001
                                Return "The GL Company for the GL Account on the header is invalid"

                            Case -5
                                Return "The check number is required before posting"
                            Case -4
                                Return "You have not applied the entire payment and there is no unapplied payment account"
                            Case -3
                                Return "You have specified discounts on the payment, but there is no discount account specified"
                            Case -2
                                Return "A GL Account is missing on a detail line"
                            Case -1
                                Return "A GL Account is required for the header"
                            ' These codes are separate from the general -350 and -351, so only
                            ' payments get the GL Company wording for the rounding and realized
                            ' gain/loss accounts.
                            Case -10350
                                Return "The GL Company for the rounding account is invalid"
                            Case -10351
                                Return "The GL Company for the realized gain/loss account is invalid"
                            Case Else
                                Return "There was a problem posting the payment"
                        End Select


                    Case "GENJRNL"
                        Select Case iErrNumber
                            Case -100
                                Return "You can not post a journal entry earlier than " & sGLCLosedDate
                            Case -101
                                Return "This journal entry has already been posted"
                            Case -1
                                Return "GL Accounts are required"
                            Case -10001
                                Return "The GL company for a GL Account is invalid"
                            Case Else
                                Return "There was a problem posting the journal entry"
                        End Select


                End Select
        End Select

        ' Reached only when sEntity matches none of the five entity names and the code is not
        ' general, so the caller gets an empty message.
        Return ""
    End Function


    ''' <summary>
    ''' Reads the user's RestrictToGLCompany preference and returns True only when the query gives
    ''' exactly 1. ISNULL turns a missing setting into 0, that is False.
    ''' </summary>
    Public Function restrictToGLCompany(ByVal userKey As Long) As Boolean

        Dim sSQL As String
        Dim result As Integer

        sSQL = "Select ISNULL(RestrictToGLCompany, 0) as restrictToGLCompany "
        sSQL = sSQL & " from tUser u (nolock) "
        ' The preference row is found by the user's owner company when one is set, and by the
        ' user's own company otherwise.
        sSQL = sSQL & " inner join tPreference p (nolock) on p.CompanyKey = ISNULL(u.OwnerCompanyKey, u.CompanyKey)"
        sSQL = sSQL & " Where u.UserKey = " & userKey

        d.RemoveParameters(False)

        ' Existing parameters are cleared first because this query is plain text with the key
        ' built into the SQL, so nothing should be sent alongside it.
        result = d.ExecScalar(CommandType.Text, sSQL)

        If result = 1 Then Return True
        Return False
    End Function


    ''' <summary>
    ''' Converts dteTime to the time zone at TimeZoneIndex. When an organizer zone is given and
    ''' differs from it, the result keeps the organizer's wall-clock time shifted by the difference
    ''' in UTC offsets. If either index is not in tzs, the difference is zero and the plain
    ''' conversion applies.
    ''' </summary>
    Public Function ToLocalTime(ByVal dteTime As Date, ByVal TimeZoneIndex As Integer, Optional ByVal organizerTimeZoneIndex As Integer = -1, Optional ByVal daylightCheckDate As Date = #1/1/1900#) As Date
        If tzs Is Nothing Then LoadTimeZones()
        ' A negative organizer index, the default, skips the organizer path. An organizer equal to
        ' the local zone skips it too, because the delta would be zero.
        If organizerTimeZoneIndex >= 0 And organizerTimeZoneIndex <> TimeZoneIndex Then

            'dte property is needed to compare offsets, and if it is not given, compare using the start datetime.
            If daylightCheckDate = #1/1/1900# Then
                ' The sentinel default means no check date was given. The event time itself then
                ' decides whether daylight saving applies to each zone.
                daylightCheckDate = dteTime
            End If

            ' The delta is the local offset minus the organizer offset. For example, organizer at
            ' -5h and local at -8h give -3h. The recursive call converts into the organizer zone,
            ' without an organizer argument so the path cannot recurse again, and the -3h is added
            ' to that result.
            Dim tsOffset As TimeSpan = Me.getTimeZoneDelta(daylightCheckDate, organizerTimeZoneIndex, TimeZoneIndex)
            'if the UTC offsets between the organizer and the locals are different, "convert" the deadline to the locals'
            'conversion is done in function that will convert dates specifying the organizer's time zone to UTC
            If tsOffset.Ticks <> 0 Then
                'apply the UTC offset difference to UTC converted time to land at the correct date/time in the local
                Return Me.ToLocalTime(dteTime, organizerTimeZoneIndex).Add(tsOffset)
            End If
        End If

        Dim tmLocal As Date
        Dim tz As Win32TimeZone
        ' An unknown zone index returns the input unchanged instead of throwing. Callers therefore
        ' cannot tell a failed lookup from a conversion that changed nothing.
        If tzs.ContainsKey(TimeZoneIndex) Then
            tz = tzs(TimeZoneIndex)
        Else
            Return dteTime
        End If

        ' Win32TimeZone.ToLocalTime treats dteTime as UTC and applies this zone's offset,
        ' including daylight saving where the zone observes it at that moment.
        tmLocal = tz.ToLocalTime(dteTime)
        tz = Nothing
        Return tmLocal
    End Function

    ''' <summary>
    ''' Returns the offset of the second zone minus the offset of the first at the moment dte. For
    ''' example, first zone standard at -5h and second zone in daylight time at -7h give -2h. If
    ''' either index is unknown the result is zero.
    ''' </summary>
    Public Function getTimeZoneDelta(ByVal dte As Date, ByVal timeZoneIndex1 As Integer, ByVal timeZoneIndex2 As Integer) As System.TimeSpan
        If tzs Is Nothing Then LoadTimeZones()

        Dim tz1 As Win32TimeZone
        If tzs.ContainsKey(timeZoneIndex1) Then
            tz1 = tzs(timeZoneIndex1)
        Else
            Return New TimeSpan(0)
        End If
        Dim tz2 As Win32TimeZone
        If tzs.ContainsKey(timeZoneIndex2) Then
            tz2 = tzs(timeZoneIndex2)
        Else
            Return New TimeSpan(0)
        End If

        Dim tsOffset1 As TimeSpan
        Dim tsOffset2 As TimeSpan
        ' Daylight saving is checked for each zone separately at the same dte, because the two
        ' zones may switch on different dates. The delta can therefore vary through the year.
        If tz1.IsDaylightSavingTime(dte) Then
            tsOffset1 = tz1.DaylightOffset
        Else
            tsOffset1 = tz1.StandardOffset
        End If
        If tz2.IsDaylightSavingTime(dte) Then
            tsOffset2 = tz2.DaylightOffset
        Else
            tsOffset2 = tz2.StandardOffset
        End If

        Return tsOffset2 - tsOffset1
    End Function

    ''' <summary>
    ''' Converts a local time in the given zone to UTC. Whether daylight saving applies is judged on
    ''' dteTime itself. An unknown index returns dteTime unchanged.
    ''' </summary>
    Public Function ToUTCTime(ByVal dteTime As Date, ByVal TimeZoneIndex As Integer) As Date
        If tzs Is Nothing Then LoadTimeZones()

        Dim tmUTC As Date
        Dim tz As Win32TimeZone
        If tzs.ContainsKey(TimeZoneIndex) Then
            tz = tzs(TimeZoneIndex)
        Else
            Return dteTime
        End If
        ' The daylight flag is passed in explicitly so the conversion uses the same rule for this
        ' instant as IsDaylightSavingTime reports.
        tmUTC = tz.ToUniversalTime(dteTime, tz.IsDaylightSavingTime(dteTime))
        tz = Nothing
        Return tmUTC
    End Function

    ''' <summary>
    ''' Returns the zone's display name, or "???" for an index not in tzs.
    ''' </summary>
    Public Function TimeZoneName(ByVal TimeZoneIndex As Integer) As String
        If tzs Is Nothing Then LoadTimeZones()

        Dim tz As Win32TimeZone
        If tzs.ContainsKey(TimeZoneIndex) Then
            tz = tzs(TimeZoneIndex)
        Else
            Return "???"
        End If
        ' The name is taken for the current moment. It reflects whether daylight saving is in
        ' effect now, not at any particular event time.
        Return tz.GetNameLocalTime(Now)
    End Function

    ''' <summary>
    ''' Returns the Win32TimeZone for the index, or Nothing when the index is unknown.
    ''' ChangeTimeZoneCalendarEvents checks for Nothing before using the result.
    ''' </summary>
    Public Function TimeZone(ByVal TimeZoneIndex As Integer) As Win32TimeZone
        If tzs Is Nothing Then LoadTimeZones()

        If tzs.ContainsKey(TimeZoneIndex) Then
            Return tzs(TimeZoneIndex)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Rebuilds tzs from every zone that TimeZones.GetTimeZones reports, replacing any earlier
    ''' table. The other time-zone methods call this only when tzs is Nothing.
    ''' </summary>
    Public Sub LoadTimeZones()
        ' get timezones - make hash table for verification and quick lookup
        tzs = New Hashtable
        Dim aTzs() As Win32TimeZone = TimeZones.GetTimeZones
        Dim tz As Win32TimeZone
        For Each tz In aTzs
            ' When two zones share an Index, the first one listed is kept. Adding a duplicate key
            ' to a Hashtable would otherwise throw.
            If Not tzs.ContainsKey(tz.Index) Then tzs.Add(tz.Index, tz)
        Next
    End Sub
    ''' <summary>
    ''' Shifts a user's calendar events from the old zone to the new one, one year at a time, from
    ''' today to the latest year returned for the user. For each year it sends both zones' standard
    ''' and daylight offsets and daylight date ranges to sptCalendarChangeTimeZone.
    ''' </summary>
    Public Sub ChangeTimeZoneCalendarEvents(ByVal UserKey As Long, ByVal OldTimeZoneIndex As Integer, ByVal NewTimeZoneIndex As Integer)
        'get past and future events for a user where Modified and not dirty
        d.RemoveParameters(False)
        d.AddParameter("@UserKey", UserKey, 0, 0)
        Dim dr As DataRow = d.ExecuteDataRow("sptCalendarGetUserLatest")
        'loop thru years, add dst offsets and go to end of latest/max year by checking each date
        Dim latestYear As Integer = CInt(u.OverrideNull(dr("LatestYear"), Now.Year))
        ' The table is reloaded unconditionally here, not lazily, before both zones are looked up
        ' through TimeZone.
        LoadTimeZones()
        Dim oldTimeZone As Win32TimeZone = TimeZone(OldTimeZoneIndex)
        Dim newTimeZone As Win32TimeZone = TimeZone(NewTimeZoneIndex)
        Dim yr As Integer

        ' If either index is unknown the method stops without changing any event, though the
        ' latest-year query has already run.
        If IsNothing(oldTimeZone) Or IsNothing(newTimeZone) Then Exit Sub
        Dim oldDst As System.Globalization.DaylightTime
        Dim newDst As System.Globalization.DaylightTime
        Dim OldDaylightStart, OldDaylightEnd, NewDaylightStart, NewDaylightEnd As Date
        ' For example, when the latest year is two years ahead there are three calls: the current
        ' year from today, then the next two years, each from its first day.
        For yr = Now.Year To latestYear
            Dim startDate As Date
            ' The current year starts at today, so events earlier this year are not shifted. Later
            ' years start at their first day.
            If yr = Now.Year Then
                startDate = Today
            Else
                ' The day and month are both 1, so the string gives the same date whether the
                ' culture reads day-first or month-first.
                startDate = CDate("1/1/" & yr.ToString)
            End If

            oldDst = oldTimeZone.GetDaylightChanges(yr)
            ' GetDaylightChanges can give Nothing for a zone without daylight saving. Both bounds
            ' are then set to the same sentinel, an empty range that no event date falls inside.
            If Not IsNothing(oldDst) Then
                With oldDst
                    OldDaylightStart = .Start
                    OldDaylightEnd = .End
                End With
            Else
                OldDaylightStart = CDate("1/1/1900")
                OldDaylightEnd = OldDaylightStart
            End If

            newDst = newTimeZone.GetDaylightChanges(yr)

            If Not IsNothing(newDst) Then
                With newDst
                    NewDaylightStart = .Start
                    NewDaylightEnd = .End
                End With
            Else
                NewDaylightStart = CDate("1/1/1900")
                NewDaylightEnd = NewDaylightStart
            End If

            d.RemoveParameters(False)
            d.AddParameter("@UserKey", u.DBValue(UserKey), 0, 0)
            d.AddParameter("@StartDate", u.DBValue(startDate), 0, 0)
            ' The offsets are sent as minutes, for example -300 for a -5h standard offset, so the
            ' procedure can work with plain numbers.
            d.AddParameter("@OldStdOffset", u.DBValue(oldTimeZone.StandardOffset.TotalMinutes), 0, 0)
            d.AddParameter("@OldDaylightOffset", u.DBValue(oldTimeZone.DaylightOffset.TotalMinutes), 0, 0)
            d.AddParameter("@NewStdOffset", u.DBValue(newTimeZone.StandardOffset.TotalMinutes), 0, 0)
            d.AddParameter("@NewDaylightOffset", u.DBValue(newTimeZone.DaylightOffset.TotalMinutes), 0, 0)

            ' The daylight ranges go with the offsets so each event can be matched to the standard
            ' or daylight offset of its own date, in both the old and the new zone.
            d.AddParameter("@OldDaylightStart", u.DBValue(OldDaylightStart), 0, 0)
            d.AddParameter("@OldDaylightEnd", u.DBValue(OldDaylightEnd), 0, 0)
            d.AddParameter("@NewDaylightStart", u.DBValue(NewDaylightStart), 0, 0)
            d.AddParameter("@NewDaylightEnd", u.DBValue(NewDaylightEnd), 0, 0)
            ' The parameters are cleared and rebuilt on every pass, because the start date and
            ' daylight ranges change from year to year.
            d.ExecNonQuery("sptCalendarChangeTimeZone")

        Next
    End Sub

    ''' <summary>
    ''' Maps a three-letter month name to 1 through 12. It returns 0 for "all" in any case, and -1
    ''' for any text that does not parse.
    ''' </summary>
    Public Function getMonthNumberFromName(ByVal monthName As String) As Integer
        If monthName.ToLower = "all" Then Return 0
        'leverage parse to str type: MMM
        Try

            ' The invariant culture fixes the English abbreviations whatever the server culture
            ' is. For example, "Mar" gives 3.
            Return System.DateTime.ParseExact(monthName, "MMM", System.Globalization.CultureInfo.InvariantCulture).Month
        Catch ex As Exception
            ' Parse failures are caught and turned into -1, so callers can tell a failure apart
            ' from 0, which means "all".
            Return -1
        End Try
    End Function
    ''' <summary>
    ''' Lists each installed Win32 culture as a row with its LCID in data, its English name in
    ''' label, and its short date and short time patterns.
    ''' </summary>
    Public Function getCultureList() As System.Data.DataTable
        Dim dt As New DataTable
        With dt
            .Columns.Add(New DataColumn("data"))
            .Columns.Add(New DataColumn("label"))
            .Columns.Add(New DataColumn("ShortDatePattern"))
            .Columns.Add(New DataColumn("TimePattern"))
        End With
        Dim tmpObj As System.Globalization.CultureInfo

        For Each ci As System.Globalization.CultureInfo In System.Globalization.CultureInfo.GetCultures(System.Globalization.CultureTypes.InstalledWin32Cultures)

            ' The row values are read from the object returned by u.ci for the LCID, not from the
            ' enumerated CultureInfo itself.
            tmpObj = u.ci(ci.LCID)
            Dim dr As DataRow = dt.NewRow()
            ' The value column holds the LCID number, while the visible label is the English
            ' culture name.
            dr("data") = tmpObj.LCID
            dr("label") = tmpObj.EnglishName
            dr("ShortDatePattern") = tmpObj.DateTimeFormat.ShortDatePattern
            dr("TimePattern") = tmpObj.DateTimeFormat.ShortTimePattern
            dt.Rows.Add(dr)
        Next

        Return dt

    End Function
    ''' <summary>
    ''' Lists the installed font families as data and label rows, with the family name in both
    ''' columns.
    ''' </summary>
    Public Function getFontList() As System.Data.DataTable

        Dim familyCollection As InstalledFontCollection = New InstalledFontCollection()
        Dim dt As New DataTable
        With dt
            .Columns.Add(New DataColumn("data"))
            .Columns.Add(New DataColumn("label"))
        End With

        For Each fam As System.Drawing.FontFamily In familyCollection.Families
            Dim dr As DataRow = dt.NewRow()
            ' The value and the display text are the same family name, so a stored selection is
            ' the name itself.
            dr("data") = fam.Name
            dr("label") = fam.Name
            dt.Rows.Add(dr)
        Next
        ' The font collection is disposed once its names have been copied into the table, because
        ' nothing in the returned rows refers back to it.
        familyCollection.Dispose()
        Return dt
    End Function

End Class
