' Decides whether a given date is a working day, and counts or steps schedule dates across working
' days. DayMgr keeps two sets of blocked-out dates, one company-wide and one personal, each keyed
' by short date string and built from calendar events or from a supplied row array. It also keeps
' a seven-day project workweek. IsWorkDay combines these, and the counting and date-stepping
' methods all go through it, so the load methods must run before querying. Until then IsWorkDay
' treats each unloaded set as empty and the week as Monday to Friday. TaskMgr is a task record for
' scheduling whose only logic keeps predecessor lists free of duplicate keys.
Option Explicit On

Imports System.Web
Imports System.Math
Imports System.Web.Mail
Imports System.Text.RegularExpressions
Imports GALTEVIO.Framework.Constants
Imports com.TheSilentGroup.Fluorine


Namespace WJAPP.Modules.Common
    ''' <summary>
    ''' Every query method reads the state held here, and each load replaces one whole set, so an
    ''' instance answers for one company, project and user at a time.
    ''' </summary>
    Public Class DayMgr

        ''' <summary>
        ''' Company-wide blocked-out dates, with key and value both the date's ToShortDateString
        ''' text in the current culture; it stays Nothing until a company load runs, which IsWorkDay
        ''' treats as no blockouts.
        ''' </summary>
        Private mhCompanyIdleDay As Hashtable
        ''' <summary>
        ''' Personal blocked-out dates for one user, keyed the same way as the company set;
        ''' IsWorkDay treats Nothing as no blockouts.
        ''' </summary>
        Private mhPersonalIdleDay As Hashtable
        ''' <summary>
        ''' Eight slots, where 1 to 7 are Sunday to Saturday to match Weekday(..., vbSunday); slot 0
        ''' is set by loads but never read by IsWorkDay.
        ''' </summary>
        Private mabProjectWorkDay(7) As Boolean
        ''' <summary>
        ''' Replaced by the connection-string constructor; the other constructors keep this
        ''' instance.
        ''' </summary>
        Private d As New GALTEVIO.Framework.DAL
        Private u As New GALTEVIO.Framework.Utilities
        Private f As New GALTEVIO.Framework.Functions
        ''' <summary>
        ''' Holds the reason for the most recent false result from IsWorkDay; every call resets it
        ''' to empty first.
        ''' </summary>
        Public ErrMsg As String = ""

        ''' <summary>
        ''' Day indexes follow VB's Weekday numbering with Sunday first, so a Weekday result can
        ''' index mabProjectWorkDay directly.
        ''' </summary>
        Private Const kSUN As Integer = 1
        Private Const kMON As Integer = 2
        Private Const kTUE As Integer = 3
        Private Const kWED As Integer = 4
        Private Const kTHU As Integer = 5
        Private Const kFRI As Integer = 6
        Private Const kSAT As Integer = 7

        ''' <summary>
        ''' Builds a blocked-out date set from calendar events. It stores the set as the company set
        ''' when bCompany is True, otherwise as the personal set for user lKey. Each day an event
        ''' spans is added once, so overlapping events do not duplicate keys.
        ''' </summary>
        Public Sub LoadIdleDays(ByVal lKey As Long, ByVal bCompany As Boolean)

            Dim hIdleDay As New Hashtable
            hIdleDay.Clear()

            Dim sDate As String
            Dim lTimeZoneIndex As Long = 0
            Dim iCompanyKey, iUserKey As Int64

            If bCompany Then
                iCompanyKey = lKey
                ' For a company load, the lowest-keyed active administrator is the user the
                ' calendar manager reads as; if there is none, iUserKey stays 0.
                Dim row As DataRow = d.ExecuteDataRow(CommandType.Text, "SELECT MIN(UserKey) AS UserKey FROM tUser (nolock) WHERE CompanyKey=" & iCompanyKey.ToString & " AND Active = 1 AND Administrator = 1")
                If Not row Is Nothing Then
                    iUserKey = u.OverrideNull(row("UserKey"), 0)
                End If
            Else
                'force the code to find the correct company
                'since we are going to need it later to get the calendar info
                iUserKey = lKey

                ' The user's session record supplies the time zone and the company that the
                ' calendar manager needs.
                Dim o As New GALTEVIO.Framework.DBSession
                o.Load("user", lKey, False)

                lTimeZoneIndex = o.TimeZoneIndex
                iCompanyKey = o.CompanyKey
            End If

            'a company blockout calendar is NOT folder specific, so just go after the complete calendar
            Dim oCalMgr As New GALTEVIO.Framework.MobileCalendarManager(iCompanyKey, iUserKey, HttpContext.Current.Application, "DayMgrGetBlockoutDays", lTimeZoneIndex)

            ' Clears parameters left on the shared DAL by any earlier call before adding this
            ' call's.
            d.RemoveParameters()
            d.AddParameter("@CompanyKey", iCompanyKey)
            d.AddParameter("@CompanyOnly", u.DBBoolValue(bCompany))
            d.AddParameter("@UserKey", iUserKey)
            ' Each calendar returned is added to the display list by folder key, and getEvents
            ' below reads from that list.
            Dim aCalList As Array = u.getArrayFromDataTable(d.ExecuteDataTable("spCalendarManagerGetAllCompanyCalendars"))
            Dim colDisplayCalendarList As New ArrayList
            Dim oRecord As ASObject
            For Each oRecord In aCalList
                oCalMgr.updateDisplayCalendar(colDisplayCalendarList, u.OverrideBlank(oRecord("CMFolderKey"), 0, ""), True, oRecord)
            Next

            Dim dtStart, dtEnd As Date
            Dim dtCurrent As Date = Today().AddMonths(-1)

            ' The window starts one month and one day before today. Company loads move the start
            ' back two more years and end ten years after that start, about eight years ahead of
            ' today; personal loads end one year after the start.
            dtStart = (dtCurrent.AddDays(-1))

            'company calendar is only a company wide value
            If bCompany = True Then
                'company wide, go back 2 years to make sure we capture all blockout days.
                dtStart = dtStart.AddYears(-2)
                dtEnd = dtStart.AddYears(10)
            Else
                'personal blockouts are user based
                dtEnd = dtStart.AddYears(1)
            End If

            Dim aCalendars As Array = oCalMgr.getEvents(colDisplayCalendarList.ToArray(), dtStart, dtEnd, True, False, False, False, True)

            Dim aCalendarEvents As Array
            For Each oRecord In aCalendars
                aCalendarEvents = oRecord("events")

                If Not aCalendarEvents Is Nothing Then
                    For Each oCalendarEvent As ASObject In aCalendarEvents
                        Dim oData As ASObject = oCalendarEvent("data")
                        If Not oData Is Nothing Then
                            ' Each event is converted to local time with its own time zone index,
                            ' and a fixed fallback index is used when that field is blank.
                            lTimeZoneIndex = u.OverrideBlank(oData("TimeZoneIndex"), 35)

                            dtStart = f.ToLocalTime(oData("DBEventStart"), lTimeZoneIndex)
                            dtEnd = f.ToLocalTime(oData("DBEventEnd"), lTimeZoneIndex)

                            ' Minutes become whole days when the Double is assigned to a Long,
                            ' which rounds to nearest with ties to even: 1440 gives 1, 2160 (1.5)
                            ' gives 2, and 720 (0.5) gives 0, which the check below raises to 1.
                            Dim lDuration As Long = DateDiff(DateInterval.Minute, dtStart, dtEnd)
                            lDuration = lDuration / 1440.0
                            If lDuration <= 0 Then
                                lDuration = 1
                            End If

                            ' Passing through ToShortDateString drops the time of day, so the loop
                            ' below walks midnight dates and its comparison with dteDate is exact.
                            dtStart = dtStart.ToShortDateString()
                            ' The last covered day is the start plus the day count minus one, so a
                            ' two-day event starting Monday marks Monday and Tuesday.
                            Dim dteDate As Date = DateAdd(DateInterval.Day, (lDuration - 1), dtStart)

                            Dim dteLoopDate As Date = dtStart
                            While dteLoopDate <= dteDate
                                sDate = dteLoopDate.ToShortDateString()

                                ' A day already added by an earlier event is skipped, because
                                ' Hashtable.Add throws on a duplicate key.
                                If Not hIdleDay.ContainsKey(sDate) Then
                                    hIdleDay.Add(sDate, sDate)
                                End If

                                dteLoopDate = DateAdd(DateInterval.Day, 1, dteLoopDate)
                            End While
                        End If
                    Next
                End If
            Next

            'now set it
            If bCompany Then
                ' The finished set replaces any earlier set of the same kind rather than merging
                ' with it.
                mhCompanyIdleDay = hIdleDay
            Else
                mhPersonalIdleDay = hIdleDay
            End If
        End Sub

        ''' <summary>
        ''' Builds the same set from pre-fetched rows instead of calendars. Each element must expose
        ''' CalendarDate as an eight-character yyyyMMdd string, plus a UserKey. Company loads keep
        ''' rows whose UserKey is -1, and personal loads keep rows whose UserKey equals lKey.
        ''' </summary>
        Public Sub LoadIdleDays(ByVal lKey As Long, ByVal bCompany As Boolean, ByRef aBlockedOut() As Object)

            Dim hIdleDay As New Hashtable
            Dim sShortDate As String = ""
            hIdleDay.Clear()

            Dim lUserKey As Long
            Dim o As Object
            Dim lIndex As Long

            For lIndex = 0 To aBlockedOut.Length - 1
                o = aBlockedOut(CInt(lIndex))

                sShortDate = ConvertToShortDateString(CStr(o("CalendarDate")))
                lUserKey = CLng(o("UserKey"))

                If bCompany Then
                    If lUserKey = -1 Then
                        If Not hIdleDay.ContainsKey(sShortDate) Then
                            hIdleDay.Add(sShortDate, sShortDate)
                        End If
                    End If
                Else
                    If lUserKey = lKey Then
                        If Not hIdleDay.ContainsKey(sShortDate) Then
                            hIdleDay.Add(sShortDate, sShortDate)
                        End If
                    End If
                End If
            Next

            If bCompany Then
                mhCompanyIdleDay = hIdleDay
            Else
                mhPersonalIdleDay = hIdleDay
            End If
        End Sub

        ''' <summary>
        ''' Reads the project's weekday flags through sptProjectGet; if no row comes back, the
        ''' current flags stay as they were, which is Monday to Friday after construction.
        ''' </summary>
        Public Sub LoadProjectWorkDays(ByVal lProjectKey As Long)
            Dim drW As DataRow
            Dim l As Long

            d.RemoveParameters()
            d.AddParameter("@ProjectKey", lProjectKey)
            drW = d.ExecuteDataRow("sptProjectGet")
            If drW Is Nothing Then Exit Sub

            mabProjectWorkDay(0) = True
            mabProjectWorkDay(kSUN) = u.DBBool(drW("WorkSun"))
            mabProjectWorkDay(kMON) = u.DBBool(drW("WorkMon"))
            mabProjectWorkDay(kTUE) = u.DBBool(drW("WorkTue"))
            mabProjectWorkDay(kWED) = u.DBBool(drW("WorkWed"))
            mabProjectWorkDay(kTHU) = u.DBBool(drW("WorkThur"))
            mabProjectWorkDay(kFRI) = u.DBBool(drW("WorkFri"))
            mabProjectWorkDay(kSAT) = u.DBBool(drW("WorkSat"))

            ' The flags are summed as numbers, with nulls counted as 0, so a total of 0 means the
            ' project has no working day at all.
            l = u.OverrideNull(drW("WorkSun"), 0) + _
                u.OverrideNull(drW("WorkMon"), 0) + _
                u.OverrideNull(drW("WorkTue"), 0) + _
                u.OverrideNull(drW("WorkWed"), 0) + _
                u.OverrideNull(drW("WorkThur"), 0) + _
                u.OverrideNull(drW("WorkFri"), 0) + _
                u.OverrideNull(drW("WorkSat"), 0)

            ' With no working day, every IsWorkDay-driven search below would never find a stopping
            ' date, so Monday to Friday are switched on; Saturday and Sunday remain as read.
            If l = 0 Then 'changed 11/30/2013 for DUE-958
                'default to normal M-F workweek
                mabProjectWorkDay(kMON) = True
                mabProjectWorkDay(kTUE) = True
                mabProjectWorkDay(kWED) = True
                mabProjectWorkDay(kTHU) = True
                mabProjectWorkDay(kFRI) = True
            End If
        End Sub

        ''' <summary>
        ''' Copies a caller-built flag array, which must have at least eight elements laid out like
        ''' mabProjectWorkDay; the same all-days-off fallback then applies.
        ''' </summary>
        Public Sub LoadProjectWorkDays(ByVal abProjectWorkDay() As Boolean)
            mabProjectWorkDay(0) = abProjectWorkDay(0)
            mabProjectWorkDay(kSUN) = abProjectWorkDay(kSUN)
            mabProjectWorkDay(kMON) = abProjectWorkDay(kMON)
            mabProjectWorkDay(kTUE) = abProjectWorkDay(kTUE)
            mabProjectWorkDay(kWED) = abProjectWorkDay(kWED)
            mabProjectWorkDay(kTHU) = abProjectWorkDay(kTHU)
            mabProjectWorkDay(kFRI) = abProjectWorkDay(kFRI)
            mabProjectWorkDay(kSAT) = abProjectWorkDay(kSAT)

            If Not (mabProjectWorkDay(kSUN) Or _
                    mabProjectWorkDay(kMON) Or _
                    mabProjectWorkDay(kTUE) Or _
                    mabProjectWorkDay(kWED) Or _
                    mabProjectWorkDay(kTHU) Or _
                    mabProjectWorkDay(kFRI) Or _
                    mabProjectWorkDay(kSAT)) Then 'changed 11/30/2013 for DUE-958
                'default to normal M-F workweek
                mabProjectWorkDay(kMON) = True
                mabProjectWorkDay(kTUE) = True
                mabProjectWorkDay(kWED) = True
                mabProjectWorkDay(kTHU) = True
                mabProjectWorkDay(kFRI) = True
            End If
        End Sub

        ''' <summary>
        ''' Turns a yyyyMMdd string into the current culture's short date text, reading characters
        ''' 0–3 as year, 4–5 as month and 6–7 as day. Any other length returns an empty string, and
        ''' parts that do not form a valid date make ParseExact throw a FormatException.
        ''' </summary>
        Private Function ConvertToShortDateString(ByVal sDate As String) As String
            Dim sOutDate As String = ""

            If Len(sDate) <> 8 Then
                Return sOutDate
            End If

            ' The value is rebuilt as month/day/year and parsed in that exact order, then reformatted with
            ' ToShortDateString so it matches the lookup keys.
            sOutDate = sDate.Substring(4, 2) & "/" & sDate.Substring(6, 2) & "/" & sDate.Substring(0, 4)
            sOutDate = DateTime.ParseExact(sOutDate, "MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture).ToShortDateString()

            Return sOutDate
        End Function

        ''' <summary>
        ''' Returns True only when every requested test passes: company blockout, project weekday
        ''' and personal blockout, each skipped (and so passing) when its flag is False. ErrMsg
        ''' keeps the first failure in that order, so a Sunday that is also a company blockout
        ''' reports the company message.
        ''' </summary>
        Public Function IsWorkDay(ByVal dteDate As Date, ByVal bCompany As Boolean, _
                                  ByVal bProject As Boolean, ByVal bPersonal As Boolean) As Boolean
            Dim sDate As String
            Dim iDay As Integer
            Dim bValue As Boolean

            ErrMsg = ""
            If bCompany = True Then
                sDate = dteDate.ToShortDateString
                If Not mhCompanyIdleDay Is Nothing Then
                    If mhCompanyIdleDay.ContainsKey(sDate) = True Then
                        IsWorkDay = False
                    Else
                        IsWorkDay = True
                    End If
                Else
                    IsWorkDay = True
                End If
            Else
                IsWorkDay = True
            End If
            If IsWorkDay = False Then
                ErrMsg = "This date is a company blocked out day."
            End If

            If bProject = True Then
                ' Weekday with vbSunday returns 1 for Sunday through 7 for Saturday, the same
                ' slots the load methods fill.
                iDay = Weekday(dteDate, vbSunday)
                bValue = mabProjectWorkDay(iDay)
            Else
                bValue = True
            End If
            If bValue = False Then
                'project is not working on this day.
                If Len(ErrMsg) = 0 Then ErrMsg = "This date is not a working day for the project."
            End If

            If bPersonal = True Then
                sDate = dteDate.ToShortDateString
                If Not mhPersonalIdleDay Is Nothing Then
                    If mhPersonalIdleDay.ContainsKey(sDate) = True Then
                        ' From here on, bPersonal is reused to hold the personal test's result
                        ' instead of the request flag.
                        bPersonal = False
                    Else
                        bPersonal = True
                    End If
                Else
                    bPersonal = True
                End If
            Else
                bPersonal = True
            End If
            If bPersonal = False Then
                If Len(ErrMsg) = 0 Then ErrMsg = "This date is not a working day for the user."
            End If

            IsWorkDay = IsWorkDay And bValue And bPersonal
        End Function

        ''' <summary>
        ''' Counts the dates from dteStart to dteEnd, inclusive, that pass the company and project
        ''' tests; personal blockouts are not considered. With the default Monday–Friday week and no
        ''' blockouts, Monday to the following Monday counts 6. lOrigDur only matters for the early
        ''' exit.
        ''' </summary>
        Public Function CalcDuration(ByVal dteStart As Date, ByVal dteEnd As Date, _
                                     ByVal lOrigDur As Long, _
                                     Optional ByVal bWorkAnyDay As Boolean = False) As Long
            Dim lCount As Long
            Dim dte As Date
            Dim lLoop As Long
            Dim iDayDiff As Long

            ' A zero original duration over a single day returns 0, where the loop would have
            ' counted 1 for a working day.
            If lOrigDur = 0 And dteStart = dteEnd Then Return 0

            ' When dteEnd is before dteStart, iDayDiff is negative, the loop never runs and the
            ' result is 0.
            iDayDiff = DateDiff(DateInterval.Day, dteStart, dteEnd)
            For lLoop = 0 To iDayDiff
                If bWorkAnyDay Then
                    lCount += 1
                Else
                    If IsWorkDay(DateAdd(DateInterval.Day, CDbl(lLoop), dteStart), True, True, False) Then
                        lCount += 1
                    End If
                End If
            Next
            Return lCount
        End Function

        ''' <summary>
        ''' Steps from dteDate by iDirection days at a time, skipping days that fail the company and
        ''' project tests unless bWorkAnyDay is set. With iPush 0 the start counts as day one, so
        ''' lDur - 1 steps are taken: a 3-day task from Monday ends Wednesday. With iPush 1 and zero
        ''' duration, the result is the next working day. Other pushes take lDur steps and, going
        ''' forward, one more.
        ''' </summary>
        Public Function FindNextDate(ByVal lDur As Long, _
                                     ByVal dteDate As Date, _
                                     ByVal iDirection As Int16, _
                                     ByVal iPush As Int16, _
                                     ByVal bWorkAnyDay As Boolean) As Date
            Dim dte As Date
            Dim lLoop As Long

            dte = dteDate
            If lDur = 0 And iPush = 0 Then
                Return dte
            ElseIf lDur = 0 And iPush = 1 Then
                dte = dte.AddDays(CDbl(iDirection))

                If Not bWorkAnyDay Then
                    Do Until IsWorkDay(dte, True, True, False)
                        dte = dte.AddDays(CDbl(iDirection))
                    Loop
                End If

                Return dte
            ElseIf iPush = 0 Then
                For lLoop = 1 To lDur - 1
                    dte = dte.AddDays(CDbl(iDirection))

                    If Not bWorkAnyDay Then
                        Do Until IsWorkDay(dte, True, True, False)
                            dte = dte.AddDays(CDbl(iDirection))
                        Loop
                    End If
                Next
                Return dte
            Else
                ' This one-day branch takes the same steps as the general branch below would with
                ' lDur of 1.
                If lDur = 1 Then
                    dte = dte.AddDays(CDbl(iDirection))

                    If Not bWorkAnyDay Then
                        Do Until IsWorkDay(dte, True, True, False)
                            dte = dte.AddDays(CDbl(iDirection))
                        Loop
                    End If
                    If iDirection > 0 Then
                        dte = dte.AddDays(iDirection)

                        If Not bWorkAnyDay Then
                            Do Until IsWorkDay(dte, True, True, False)
                                dte = dte.AddDays(iDirection)
                            Loop
                        End If
                    End If
                    Return dte
                Else
                    For lLoop = 1 To lDur
                        dte = dte.AddDays(CDbl(iDirection))

                        If Not bWorkAnyDay Then
                            Do Until IsWorkDay(dte, True, True, False)
                                dte = dte.AddDays(CDbl(iDirection))
                            Loop
                        End If
                    Next
                    ' The extra forward step lands on the first working day after the span: with a
                    ' duration of 2 pushed forward from Thursday in the default week, the steps
                    ' reach Friday, then Monday, then Tuesday.
                    If iDirection > 0 Then
                        dte = dte.AddDays(iDirection)
                        If Not bWorkAnyDay Then
                            Do Until IsWorkDay(dte, True, True, False)
                                dte = dte.AddDays(iDirection)
                            Loop
                        End If
                    End If
                    Return dte
                End If
            End If
        End Function

        ''' <summary>
        ''' Returns text, and counts the start date as day one. Durations 0 and 1 return the start
        ''' unchanged, and longer ones take lDur - 1 steps, skipping non-working days unless
        ''' bWorkAnyDay is set. The start date itself is never tested, and a zero direction is
        ''' treated as forward.
        ''' </summary>
        Public Function FindNextDate(ByVal lDur As Long, _
                                     ByVal dteDate As Date, _
                                     ByVal iDirection As Int16, _
                                     ByVal bWorkAnyDay As Boolean) As String
            Dim dte As Date
            Dim lLoop As Long

            If iDirection = 0 Then iDirection = 1
            dte = dteDate
            Select Case lDur
                Case 0
                    Return dte.ToShortDateString
                Case 1
                    Return dte.ToShortDateString
                Case Else
                    For lLoop = 2 To lDur
                        dte = dte.AddDays(CDbl(iDirection))

                        If Not bWorkAnyDay Then
                            Do Until IsWorkDay(dte, True, True, False)
                                dte = dte.AddDays(CDbl(iDirection))
                            Loop
                        End If
                    Next
                    Return dte.ToShortDateString
            End Select
        End Function

        ''' <summary>
        ''' Always moves at least one day, then keeps going until a date passes the company and
        ''' project tests; there is no work-any-day option here. Directions other than 1 and -1
        ''' become 1.
        ''' </summary>
        Public Function FindNextWorkDate(ByVal dteDate As Date, ByVal iDirection As Integer) As String
            Dim dte As Date

            If iDirection <> 1 And iDirection <> -1 Then iDirection = 1
            dte = dteDate
            dte = dte.AddDays(iDirection)
            Do Until IsWorkDay(dte, True, True, False)
                dte = dte.AddDays(iDirection)
            Loop
            Return dte.ToShortDateString
        End Function

        ''' <summary>
        ''' Moves until lMoveBy days have been counted, where only days passing the company and
        ''' project tests count unless bWorkAnyDay is set. Any lDirection other than 1 moves
        ''' backward. From a Friday in the default week, moving 1 forward passes Saturday and Sunday
        ''' and returns Monday. A negative lMoveBy returns the start, since the loop condition
        ''' already holds.
        ''' </summary>
        Public Function MoveDate(ByVal dteDate As Date, ByVal lMoveBy As Integer, Optional lDirection As Int16 = 1, Optional ByVal bWorkAnyDay As Boolean = False) As String
            Dim iMovedDays As Long
            Dim dte As Date

            dte = dteDate
            If lMoveBy = 0 Then
                Return dte.ToShortDateString
            End If
            iMovedDays = 0
            Do Until iMovedDays >= lMoveBy
                If lDirection = 1 Then
                    dte = dte.AddDays(1)
                Else
                    dte = dte.AddDays(-1)
                End If

                If Not bWorkAnyDay Then
                    If IsWorkDay(dte, True, True, False) Then
                        iMovedDays += 1
                    End If
                Else
                    iMovedDays += 1
                End If
            Loop

            Return dte.ToShortDateString
        End Function

        ''' <summary>
        ''' Returns True for a date in the personal set but not the company set, provided it is not
        ''' a weekend day. Both sets must be loaded before calling. The weekend here is always
        ''' Saturday and Sunday, not the project flags.
        ''' </summary>
        Public Function IsPersonalDayOff(ByVal CurrDate As Date) As Boolean
            Dim sDate As String
            Dim iDayOfWk As Integer

            sDate = CurrDate.ToShortDateString

            If mhPersonalIdleDay.ContainsKey(sDate) = True And Not mhCompanyIdleDay.ContainsKey(sDate) Then
                'personal off, but also need to check if a working day
                iDayOfWk = CurrDate.DayOfWeek()
                If iDayOfWk <> DayOfWeek.Saturday And iDayOfWk <> DayOfWeek.Sunday Then
                    Return True
                End If
            End If

            Return False

        End Function

        ''' <summary>
        ''' Uses a DAL on the given connection with AutoCloseConnection on, and starts from a
        ''' Monday–Friday week, leaving slot 0 False.
        ''' </summary>
        Public Sub New(ByVal sConn As String)
            d = New GALTEVIO.Framework.DAL(sConn)
            d.AutoCloseConnection = True
            mabProjectWorkDay(kSUN) = False
            mabProjectWorkDay(kMON) = True
            mabProjectWorkDay(kTUE) = True
            mabProjectWorkDay(kWED) = True
            mabProjectWorkDay(kTHU) = True
            mabProjectWorkDay(kFRI) = True
            mabProjectWorkDay(kSAT) = False
        End Sub

        ''' <summary>
        ''' Starts from a Monday–Friday week with neither blocked-out set loaded.
        ''' </summary>
        Public Sub New()
            mabProjectWorkDay(kSUN) = False
            mabProjectWorkDay(kMON) = True
            mabProjectWorkDay(kTUE) = True
            mabProjectWorkDay(kWED) = True
            mabProjectWorkDay(kTHU) = True
            mabProjectWorkDay(kFRI) = True
            mabProjectWorkDay(kSAT) = False
        End Sub

        ''' <summary>
        ''' Loads each part whose key is positive, in this order: company blockouts, project
        ''' weekdays, then personal blockouts. A key of 0 or less leaves that part at its default.
        ''' </summary>
        Public Sub New(ByVal lCompanyKey As Long, ByVal lProjectKey As Long, ByVal lUserKey As Long)
            Me.New()
            'this assumes we want to load it all

            If lCompanyKey > 0 Then
                LoadIdleDays(lCompanyKey, True)
            End If

            If lProjectKey > 0 Then
                LoadProjectWorkDays(lProjectKey)
            End If

            If lUserKey > 0 Then
                LoadIdleDays(lUserKey, False)
            End If
        End Sub
    End Class

    ' Defaults TaskMgr's task fields start from: constraint 0 is "As Soon As Possible" (no date
    ' constraint, Schedule's constraint codes), status 1 is the status a blank TaskStatus is saved as,
    ' and budget tracking 0 is off.
    Public Enum appointmentConstraints
        none = 0
    End Enum

    Public Enum taskStatuses
        placeholder = 1
    End Enum

    Public Enum trackBudgetTypes
        none = 0
    End Enum

    ''' <summary>
    ''' Holds one task in a schedule: keys, parent and child links, predecessor lists, date fields
    ''' kept as strings, and scheduling flags. Only AddPredecessor has logic; every other member is
    ''' a public field with a starting value.
    ''' </summary>
    Public Class TaskMgr

        ''' <summary>
        ''' Links to another task by its key, with a lag value.
        ''' </summary>
        Public Class Predecessor
            Public sPredKey As String = ""
            Public lLag As Long
        End Class

        Public sKey As String = ""
        Public bParent As Boolean = False
        Public sParentKey As String = ""
        ''' <summary>
        ''' Regular predecessors, at most one entry per key, as kept by AddPredecessor.
        ''' </summary>
        Public alPreds As New ArrayList
        ''' <summary>
        ''' Second predecessor list, filled when AddPredecessor is called with bEffective True and
        ''' kept to the same one-entry-per-key rule.
        ''' </summary>
        Public alEffPreds As New ArrayList
        Public alChildren As New ArrayList
        Public bScheduled As Boolean = False
        Public iScheduleOrder As Integer = 0
        Public lTaskKey As Long = 0
        Public sTaskName As String = ""
        Public sTaskID As String = ""
        Public iTaskType As Integer = 2
        Public iTaskConstraint As Integer = appointmentConstraints.none
        Public iConstraintDayOfTheWeek As Integer = 0
        Public lDuration As Long = 1
        Public sConstraintDate As String = ""
        Public sMaxDate As String = ""
        Public sActStart As String = ""
        Public sActComplete As String = ""
        Public sPlanStart As String = ""
        Public sPlanComplete As String = ""
        Public bWorkAnyDay As Boolean = False
        Public bExcludeFromStatus As Boolean = False
        Public iPercComp As Integer = 0
        Public bPercCompSeparate As Boolean
        Public bPredecessorsComplete As Boolean
        Public sEventStart As String = ""
        Public sEventEnd As String = ""
        Public iTaskStatus As Integer = taskStatuses.placeholder
        Public sScheduleNote As String = ""
        Public iScheduleTask As Integer = 1
        Public iMoneyTask As Integer = 1
        Public iTrackBudget As Integer = trackBudgetTypes.none
        Public iProjectOrder As Integer = 0
        Public dDisplayOrder As Double = 0
        Public iTaskLevel As Integer = 0
        Public sBudgetTaskKey As String = ""

        ''' <summary>
        ''' Adds to the effective or the regular predecessor list. If the key is already present, no
        ''' entry is added and the stored lag becomes the larger of the old and new values. Adding
        ''' lag 2 then lag 5 leaves 5, and adding 5 then 2 also leaves 5.
        ''' </summary>
        Public Sub AddPredecessor(ByVal sNewPredKey As String, _
                                  ByVal lNewLag As Long, _
                                  Optional ByVal bEffective As Boolean = False)
            Dim bFound As Boolean
            Dim lCount As Long
            Dim l As Long
            Dim x As New Predecessor

            x.sPredKey = sNewPredKey
            x.lLag = lNewLag

            If bEffective Then
                'check if already there
                If alEffPreds.Count = 0 Then
                    alEffPreds.Add(x)
                Else
                    For lCount = 0 To alEffPreds.Count - 1
                        ' On a match, Exit For leaves lCount at the matching index, which the lag
                        ' update below reads.
                        If alEffPreds(CInt(lCount)).sPredKey = sNewPredKey Then
                            bFound = True
                            Exit For
                        End If
                    Next
                    If bFound Then
                        l = alEffPreds(CInt(lCount)).lLag
                        'keep the highest lag
                        If lNewLag > l Then
                            alEffPreds(CInt(lCount)).lLag = lNewLag
                        End If
                    Else
                        alEffPreds.Add(x)
                    End If
                End If
            Else
                'check if already there
                If alPreds.Count = 0 Then
                    alPreds.Add(x)
                Else
                    For lCount = 0 To alPreds.Count - 1
                        ' Same search as for the effective list: on a match, lCount is left at the
                        ' matching index for the lag update.
                        If alPreds(CInt(lCount)).sPredKey = sNewPredKey Then
                            bFound = True
                            Exit For
                        End If
                    Next
                    If bFound Then
                        l = alPreds(CInt(lCount)).lLag
                        'keep the highest lag
                        If lNewLag > l Then
                            alPreds(CInt(lCount)).lLag = lNewLag
                        End If
                    Else
                        alPreds.Add(x)
                    End If
                End If
            End If
        End Sub

    End Class

End Namespace
