' Holds the helper types and the timer, suggestion and timesheet-copy methods of the Time request
' handler. Each public method starts with initRequest and returns response unchanged when that
' fails. It then reads client values from the parms hashtable, clears and refills the parameter
' list of the shared data object d, and runs one or more stored procedures. It ends with
' setResponse, which returns whatever was placed in data or added through appendError. Because d's
' parameters are shared, every query must start with RemoveParameters(False) and must finish
' before the next helper call reuses d.
#Region "Imports"

Imports System.Collections.Generic
Imports System.Web.HttpContext
Imports System.Web.Mail
Imports GALTEVIO.Framework
Imports System.Collections
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework.Constants
Imports System.Web
Imports GALTEVIO.Framework.Utilities
Imports GALTEVIO.Framework.ValueLoader
Imports MELVOTRO
Imports System.Linq

#End Region

Namespace WJAPP.Framework.CommonObjects
    Partial Public Class Time
        Inherits TransactionEntryBase
        Implements GALTEVIO.Framework.IValidation


#Region "Descendents "

        Private Class LocalDM
            Public insertedItems As New ArrayList
            Public updatedItems As New ArrayList
            Public deletedItems As New ArrayList
        End Class

        ''' <summary>
        ''' Wraps an array of entry ASObjects and the date range they belong to. On construction it
        ''' flags entries that fall on locked days.
        ''' </summary>
        Private Class PhoneEntryList
            Implements IEntryList
            Private u As New GALTEVIO.Framework.Utilities
            Private startDate As DateTime
            Private endDate As DateTime
            Private allowOverlap As Boolean
            ''' <summary>
            ''' Keys are a day's DateTime.Ticks rendered as a string, matching the lookup in the
            ''' constructor. It must not be Nothing, because Contains is called on it for every
            ''' entry.
            ''' </summary>
            Private lockedDays As Hashtable
            Dim list As Array
            Sub New(ByVal list As Array, ByVal startDate As DateTime, ByVal endDate As DateTime, ByVal allowOverlap As Boolean, ByVal lockedDays As Hashtable)
                Me.startDate = startDate
                Me.endDate = endDate
                Me.allowOverlap = allowOverlap
                Me.lockedDays = lockedDays
                Dim wd As DateTime
                Me.list = list
                ' Every element must be an ASObject whose WorkDate converts to DateTime. The flag
                ' is set on the element object itself, so the array returned later by toArray
                ' carries the "locked" marks. Entries on unlocked days get no "locked" key at all
                ' rather than False.
                For Each h As ASObject In list
                    wd = h("WorkDate")
                    If lockedDays.Contains(wd.Ticks.ToString) Then
                        h("locked") = True
                    End If
                Next
            End Sub
            Function toArray() As Array Implements IEntryList.toArray
                Return Me.list
            End Function
            ''' <summary>
            ''' Builds a new ASObject on each call holding the range passed to the constructor, so
            ''' callers can change it without affecting the list.
            ''' </summary>
            Function getDates() As ASObject Implements IEntryList.getDates
                Dim o As New ASObject
                o("StartDate") = startDate
                o("EndDate") = endDate
                Return o
            End Function
            Sub addUserTasks(ByVal list As Array) Implements IEntryList.addUserTasks

            End Sub

        End Class

        ''' <summary>
        ''' Groups the entries of one calendar day with a per-day locked flag. locked stays False
        ''' until a caller sets it.
        ''' </summary>
        Private Class PhoneDateItem
            Sub New(ByVal dte As DateTime)
                Me.dte = dte
            End Sub
            Public entries As New ArrayList
            Public dte As DateTime
            Public locked As Boolean
        End Class


        Partial Private Class TimeEntryList
            Implements IEntryList
            Private startDate As DateTime
            Private endDate As DateTime
            Private allowOverlap As Boolean
            Private lockedDays As Hashtable
            Private editAnyTime As Boolean
            Private hideWeekend As Boolean
        End Class


#End Region

#Region "Timer Functions"

        Private Sub insertCopyTemp(ByVal copyTimeSheetKey As Long, ByVal userKey As Long, ByVal line As Integer, ByVal projectKey As Object, ByVal taskKey As Object, ByVal serviceKey As Object, ByVal workDate As Object, ByVal startTime As Object, ByVal endTime As Object, ByVal actualHours As Object, ByVal pauseHours As Object, ByVal comments As Object, ByVal rateLevel As Object, ByVal copyComments As Long)

            d.RemoveParameters(False)

            d.AddParameter("@RowNumber", SqlDbType.Int, line)
            d.AddParameter("@TimeSheetKey", SqlDbType.Int, copyTimeSheetKey)
            d.AddParameter("@UserKey", SqlDbType.Int, userKey)
            d.AddParameter("@ProjectKey", SqlDbType.Int, u.DBValue(projectKey, 0L))
            d.AddParameter("@TaskKey", SqlDbType.Int, u.DBValue(taskKey, 0L))
            d.AddParameter("@ServiceKey", SqlDbType.Int, u.DBValue(serviceKey, 0L))
            d.AddParameter("@WorkDate", SqlDbType.SmallDateTime, u.DBValue(workDate))

            ' Start and end times arrive separately from the date. When present, they are joined
            ' as the text "<workDate> <time>" so that SQL Server parses a full SmallDateTime. An
            ' empty or missing time is sent as NULL instead.
            If Len(startTime) > 0 Then
                d.AddParameter("@StartTime", SqlDbType.SmallDateTime, workDate & " " & startTime)
            Else
                d.AddParameter("@StartTime", SqlDbType.SmallDateTime, DBNull.Value)
            End If

            If Len(endTime) > 0 Then
                d.AddParameter("@EndTime", SqlDbType.SmallDateTime, workDate & " " & endTime)
            Else
                d.AddParameter("@EndTime", SqlDbType.SmallDateTime, DBNull.Value)
            End If

            d.AddParameterDec("@ActualHours", u.DBValue(actualHours))
            d.AddParameterDec("@PauseHours", u.DBValue(pauseHours))

            ' Comments are carried over only when copyComments is exactly 1. Any other value,
            ' including 0, stores NULL.
            If copyComments = 1 Then
                d.AddParameter("@Comments", u.DBValue(comments), 0, 0)
            Else
                d.AddParameter("@Comments", DBNull.Value, 0, 0)
            End If

            d.AddParameter("@RateLevel", SqlDbType.Int, 16, u.DBValue(rateLevel), 0, 0)
            ' Always 1 here, telling the procedure that the row comes from a copy rather than from
            ' user entry.
            d.AddParameter("@Copying", SqlDbType.TinyInt, 16, 1, 0, 0)

            'these need to be retained because of the way that the stored procedures work
            d.AddParameter("@DetailTaskKey", DBNull.Value, 0, 0)

            d.ExecNonQuery("sptTimeInsertTemp")

            ' A failed insert does not throw. It adds one generic row-level error, and the caller
            ' keeps going, so several failed rows can produce several identical errors.
            If d.ErrorCount > 0 Then
                appendError("An error occurred while saving timesheet", "row", "", "")
            End If

        End Sub

        Function getSuggestions(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then Return response

            ' timeEnabled is True only when both the current userKey and companyKey equal the
            ' fixed values tested here. Every other user gets False.
            If userKey = 82137 And companyKey = 3 Then
                CType(data, Hashtable).Add("timeEnabled", True)
            Else
                CType(data, Hashtable).Add("timeEnabled", False)
            End If
            If CType(parms, Hashtable)("viewMode") = "weekView" Then
                Dim dateToday As Date = Date.Today
                ' Counts how many days back the configured first day of the week lies. Adding 7
                ' before Mod 7 keeps the result in 0–6. For example, with today Wednesday (3) and
                ' Monday (1) as the first day: (3 - 1 + 7) Mod 7 = 2, so weekStart is two days
                ' earlier.
                Dim diff As Integer = (dateToday.DayOfWeek - CInt(getFirstDayOfWeek()) + 7) Mod 7
                Dim weekStart As Date = dateToday.AddDays(-diff)
                d.RemoveParameters(False)
                d.AddParameter("@CompanyKey", companyKey, 0, 0)
                d.AddParameter("@UserKey", userKey, 0, 0)
                ' The weekly procedure receives the client's workDate as the week start, so the
                ' client is expected to send the first day of the week in weekView.
                d.AddParameter("@WeekStartDate", CType(parms, Hashtable)("workDate"), 0, 0)
                ' Both branches return their rows to the client under the same "suggestions" key,
                ' so the client reads one shape for either view.
                addTable(d.ExecuteDataTable("sptTimeSuggestWeekly"), "suggestions", "")
            Else
                d.RemoveParameters(False)
                d.AddParameter("@CompanyKey", companyKey, 0, 0)
                d.AddParameter("@UserKey", userKey, 0, 0)
                d.AddParameter("@WorkDate", CType(parms, Hashtable)("workDate"), 0, 0)
                addTable(d.ExecuteDataTable("sptTimeSuggestDaily"), "suggestions", "")
            End If
            Return setResponse()
        End Function
        ''' <summary>
        ''' Checks ownership by loading the current user's timer list and scanning it for the key. A
        ''' key of zero or less returns False without querying. This call clears d's parameters, so
        ''' callers must run it before building their own parameter list.
        ''' </summary>
        Private Function isOwnTimer(ByVal timerKey As Long) As Boolean
            If timerKey <= 0 Then Return False
            d.RemoveParameters(False)
            d.AddParameter("@UserKey", userKey, 0, 0)
            For Each dr As DataRow In d.ExecuteDataTable("sptTimerGetList").Rows
                If u.OverrideBlank(dr("TimerKey"), 0L, "") = timerKey Then
                    Return True
                End If
            Next
            Return False
        End Function
        Function newTimer(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then Return response

            ' A TimerKey above zero means an existing timer is being saved again. Only the timer's
            ' owner may do that; a zero or missing key skips the check.
            If u.OverrideBlank(CType(parms, Hashtable)("TimerKey"), 0L, "") > 0 Then
                'this is an update request, only authorized user can update.
                If Not isOwnTimer(u.OverrideBlank(CType(parms, Hashtable)("TimerKey"), 0L, "")) Then
                    Return setResponseAccessDenied()
                End If
            End If
            ' Project, task, service and rate are resolved from one source in priority order: a
            ' task assignment, then a review deliverable, then an activity, and otherwise the
            ' user's own defaults. Only the first positive key among TaskUserKey,
            ' ReviewDeliverableKey and ActivityKey is used.
            If u.OverrideBlank(CType(parms, Hashtable)("TaskUserKey"), 0L, "") > 0 Then
                d.RemoveParameters(False)
                d.AddParameter("@TaskUserKey", CType(parms, Hashtable)("TaskUserKey"), 0, 0)
                Dim dr As DataRow = d.ExecuteDataRow("sptTaskUserGet")
                If d.Populated Then
                    ' An assignment flagged NoTimeEntry = 1 stops the request with error -625
                    ' before any timer is saved.
                    If u.OverrideNull(dr("NoTimeEntry"), 0L) = 1 Then
                        appendError("-625", "row", "", "time")
                        Return setResponse()
                    Else
                        CType(parms, Hashtable)("ProjectKey") = dr("ProjectKey")
                        CType(parms, Hashtable)("UserKey") = dr("UserKey")
                        If dr.Table.Columns.Contains("TaskKey") Then
                            CType(parms, Hashtable)("TaskKey") = dr("TaskKey")
                        End If
                        If dr.Table.Columns.Contains("DetailTaskKey") Then
                            CType(parms, Hashtable)("DetailTaskKey") = dr("DetailTaskKey")
                        End If
                        If u.OverrideBlank(dr("ReviewDeliverableKey"), 0L, "") > 0 Then
                            CType(parms, Hashtable)("ReviewDeliverableKey") = dr("ReviewDeliverableKey")
                        End If

                        Dim userRow As DataRow = f.GetUserRow(userKey)
                        ' In this branch the assignment's service replaces any ServiceKey the
                        ' client sent, falling back to the user's default only when the assignment
                        ' has none. The other branches keep a client-supplied ServiceKey.
                        If IsDBNull(dr("ServiceKey")) Then
                            CType(parms, Hashtable)("ServiceKey") = userRow("DefaultServiceKey")
                        Else
                            CType(parms, Hashtable)("ServiceKey") = dr("ServiceKey")
                        End If
                        CType(parms, Hashtable)("RateLevel") = userRow("RateLevel")
                    End If
                End If
            ElseIf u.OverrideBlank(CType(parms, Hashtable)("ReviewDeliverableKey"), 0L, "") > 0 Then
                d.RemoveParameters(False)
                d.AddParameter("@ReviewDeliverableKey", CType(parms, Hashtable)("ReviewDeliverableKey"), 0, 0)
                Dim dr As DataRow = d.ExecuteDataRow("sptReviewDeliverableGet")
                If d.Populated Then
                    CType(parms, Hashtable)("ProjectKey") = dr("ProjectKey")
                    CType(parms, Hashtable)("UserKey") = userKey
                    If dr.Table.Columns.Contains("BudgetTaskKey") Then
                        CType(parms, Hashtable)("TaskKey") = dr("BudgetTaskKey")
                    End If
                    If dr.Table.Columns.Contains("TaskKey") Then
                        CType(parms, Hashtable)("DetailTaskKey") = dr("TaskKey")
                    End If
                    Dim userRow As DataRow = f.GetUserRow(userKey)
                    ' A client ServiceKey wins here. The user's default fills in only when no
                    ' ServiceKey was sent and the default is positive.
                    If u.OverrideBlank(CType(parms, Hashtable)("ServiceKey"), 0L, "") = 0 And u.OverrideBlank(userRow("DefaultServiceKey"), 0L, "") > 0 Then
                        CType(parms, Hashtable)("ServiceKey") = userRow("DefaultServiceKey")
                    End If
                    CType(parms, Hashtable)("RateLevel") = userRow("RateLevel")
                End If
            ElseIf u.OverrideBlank(CType(parms, Hashtable)("ActivityKey"), 0L, "") > 0 Then
                d.RemoveParameters(False)
                d.AddParameter("@ActivityKey", CType(parms, Hashtable)("ActivityKey"), 0, 0)
                Dim ds As DataSet = d.ExecuteDataset("sptActivityGetToDoDetailPlat")
                ' The first row of the to-do detail is converted to an ASObject. Nothing means no
                ' row was found, and then only the user defaults below are applied.
                Dim oToDo As ASObject = u.getASObjectFromDataRow(ds.Tables(0))
                If Not oToDo Is Nothing Then
                    If u.OverrideBlank(oToDo("ProjectKey"), 0L, "") > 0 Then
                        CType(parms, Hashtable)("ProjectKey") = oToDo("ProjectKey")
                    End If
                    CType(parms, Hashtable)("UserKey") = userKey
                    If u.OverrideBlank(oToDo("BudgetTaskKey"), 0L, "") > 0 Then
                        CType(parms, Hashtable)("TaskKey") = oToDo("BudgetTaskKey")
                    End If
                    If u.OverrideBlank(oToDo("TaskKey"), 0L, "") > 0 Then
                        CType(parms, Hashtable)("DetailTaskKey") = oToDo("TaskKey")
                    End If
                End If
                ' Runs even when no to-do was found, so service and rate still come from the user
                ' record.
                Dim userRow As DataRow = f.GetUserRow(userKey)
                If u.OverrideBlank(CType(parms, Hashtable)("ServiceKey"), 0L, "") = 0 And u.OverrideBlank(userRow("DefaultServiceKey"), 0L, "") > 0 Then
                    CType(parms, Hashtable)("ServiceKey") = userRow("DefaultServiceKey")
                End If
                CType(parms, Hashtable)("RateLevel") = userRow("RateLevel")
            Else
                Dim userRow As DataRow = f.GetUserRow(userKey)
                If u.OverrideBlank(CType(parms, Hashtable)("ServiceKey"), 0L, "") = 0 And u.OverrideBlank(userRow("DefaultServiceKey"), 0L, "") > 0 Then
                    CType(parms, Hashtable)("ServiceKey") = userRow("DefaultServiceKey")
                End If
                CType(parms, Hashtable)("RateLevel") = userRow("RateLevel")
            End If

            Dim timerKey As Long

            d.RemoveParameters(False)
            d.AddParameter("@TimerKey", u.OverrideBlank(CType(parms, Hashtable)("TimerKey"), 0L, ""), 0, 0)
            d.AddParameter("@CompanyKey", companyKey, 0, 0)
            d.AddParameter("@UserKey", userKey, 0, 0)
            d.AddParameter("@ProjectKey", u.DBValue(u.OverrideBlank(CType(parms, Hashtable)("ProjectKey"), 0L, ""), 0L), 0, 0)
            d.AddParameter("@TaskKey", u.DBValue(u.OverrideBlank(CType(parms, Hashtable)("TaskKey"), 0L, ""), 0L), 0, 0)
            d.AddParameter("@DetailTaskKey", u.DBValue(u.OverrideBlank(CType(parms, Hashtable)("DetailTaskKey"), 0L, ""), 0L), 0, 0)
            d.AddParameter("@TaskUserKey", u.DBValue(u.OverrideBlank(CType(parms, Hashtable)("TaskUserKey"), 0L, ""), 0L), 0, 0)
            d.AddParameter("@ServiceKey", u.DBValue(u.OverrideBlank(CType(parms, Hashtable)("ServiceKey"), 0L, ""), 0L), 0, 0)
            ' RateLevel falls back to 1 when no value was resolved, which happens when a lookup
            ' branch found no row.
            d.AddParameter("@RateLevel", u.OverrideBlank(CType(parms, Hashtable)("RateLevel"), 1L, ""), 0, 0)
            d.AddParameter("@Comments", u.DBValue(CType(parms, Hashtable)("Comments")), 0, 0)
            d.AddParameter("@Paused", 0L, 0, 0)
            d.AddParameter("@StartTime", u.DBValue(CType(parms, Hashtable)("StartTime")), 0, 0)
            d.AddParameter("@DeliverableKey", u.DBValue(u.OverrideBlank(CType(parms, Hashtable)("ReviewDeliverableKey"), 0L, ""), 0L), 0, 0)
            d.AddParameter("@ActivityKey", u.DBValue(u.OverrideBlank(CType(parms, Hashtable)("ActivityKey"), 0L, ""), 0L), 0, 0)

            ' The procedure's return value is the key of the timer just saved.
            d.ExecNonQuery("sptTimerUpdate")
            ' The saved timer's key is needed because for a new timer it is not known until the
            ' procedure returns.
            timerKey = d.ReturnValue

            d.RemoveParameters(False)
            d.AddParameter("@TimerKey", timerKey, 0, 0)
            d.AddParameter("@Paused", 0L, 0, 0)
            ' Paused = 0 is sent straight after saving, so a timer created or re-saved here is
            ' left running.
            d.ExecNonQuery("sptTimerPause")

            Return setResponse()

        End Function
        ''' <summary>
        ''' Saves changes to a timer without the lookups done in newTimer, passing the client's keys
        ''' through as sent.
        ''' </summary>
        Function updateTimer(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then Return response

            If u.OverrideBlank(CType(parms, Hashtable)("TimerKey"), 0L, "") > 0 Then
                'this is an update request, only authorized user can update.
                If Not isOwnTimer(u.OverrideBlank(CType(parms, Hashtable)("TimerKey"), 0L, "")) Then
                    Return setResponseAccessDenied()
                End If
            End If

            d.RemoveParameters(False)
            d.AddParameter("@TimerKey", u.OverrideBlank(CType(parms, Hashtable)("TimerKey"), 0L, ""), 0, 0)
            d.AddParameter("@CompanyKey", companyKey, 0, 0)
            d.AddParameter("@UserKey", userKey, 0, 0)
            d.AddParameter("@ProjectKey", u.DBValue(u.OverrideBlank(CType(parms, Hashtable)("ProjectKey"), 0L, ""), 0L), 0, 0)
            ' The client must send BudgetTaskKey and DeliverableKey here, not the TaskKey and
            ' ReviewDeliverableKey names read by newTimer.
            d.AddParameter("@TaskKey", u.DBValue(u.OverrideBlank(CType(parms, Hashtable)("BudgetTaskKey"), 0L, ""), 0L), 0, 0)
            d.AddParameter("@DetailTaskKey", u.DBValue(u.OverrideBlank(CType(parms, Hashtable)("DetailTaskKey"), 0L, ""), 0L), 0, 0)
            d.AddParameter("@TaskUserKey", u.DBValue(u.OverrideBlank(CType(parms, Hashtable)("TaskUserKey"), 0L, ""), 0L), 0, 0)
            d.AddParameter("@ServiceKey", u.DBValue(u.OverrideBlank(CType(parms, Hashtable)("ServiceKey"), 0L, ""), 0L), 0, 0)
            d.AddParameter("@RateLevel", u.OverrideBlank(CType(parms, Hashtable)("RateLevel"), 1L, ""), 0, 0)
            d.AddParameter("@Comments", u.DBValue(CType(parms, Hashtable)("Comments")), 0, 0)
            ' Unlike newTimer, the paused state comes from the client, and no separate
            ' sptTimerPause call follows.
            d.AddParameter("@Paused", u.DBValue(CType(parms, Hashtable)("Paused")), 0, 0)
            d.AddParameter("@DeliverableKey", u.DBValue(u.OverrideBlank(CType(parms, Hashtable)("DeliverableKey"), 0L, ""), 0L), 0, 0)
            d.AddParameter("@ActivityKey", u.DBValue(u.OverrideBlank(CType(parms, Hashtable)("ActivityKey"), 0L, ""), 0L), 0, 0)
            d.ExecNonQuery("sptTimerUpdate")

            Return setResponse()

        End Function
        ''' <summary>
        ''' Pauses or resumes a timer. Ownership is always checked, so a missing or zero TimerKey is
        ''' denied.
        ''' </summary>
        Function toggleTimer(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then Return response

            If Not isOwnTimer(u.OverrideBlank(CType(parms, Hashtable)("TimerKey"), 0L, "")) Then
                Return setResponseAccessDenied()
            End If

            d.RemoveParameters(False)
            d.AddParameter("@TimerKey", CType(parms, Hashtable)("TimerKey"), 0, 0)
            d.AddParameter("@Paused", CType(parms, Hashtable)("Paused"), 0, 0)
            d.AddParameter("@PauseTime", u.DBValue(CType(parms, Hashtable)("PauseTime")), 0, 0)
            ' PauseSecs defaults to 0 when blank, while PauseTime becomes NULL when absent.
            d.AddParameter("@PauseSecs", u.OverrideBlank(CType(parms, Hashtable)("PauseSecs"), 0L, ""), 0, 0)
            d.ExecNonQuery("sptTimerPause")

            Return setResponse()

        End Function

        ''' <summary>
        ''' Ownership is checked before deletion, so a user can delete only keys found in their own
        ''' timer list. A zero or missing key is denied.
        ''' </summary>
        Function deleteTimer(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then Return response

            If Not isOwnTimer(u.OverrideBlank(CType(parms, Hashtable)("TimerKey"), 0L, "")) Then
                Return setResponseAccessDenied()
            End If

            d.RemoveParameters(False)
            d.AddParameter("@TimerKey", CType(parms, Hashtable)("TimerKey"), 0, 0)
            d.ExecNonQuery("sptTimerDelete")

            Return setResponse()
        End Function
#End Region


    End Class

End Namespace
