' Serves time-sheet requests passed in as ASObject dictionaries. It deletes single time rows after
' a chain of lock checks, marks time as downloaded for a date range, lists a user's open
' timesheets with daily hours next to preferred hours, and copies time entries onto the sheet
' covering a target date. Request methods call initRequest first and return its response early
' when it fails, then read parms, write results into data and finish with setResponse. The db
' object is shared by all methods, so each call clears earlier parameters before adding its own.
Imports com.TheSilentGroup.Fluorine
Imports WJFramework
Namespace WJAPP.Framework.CommonObjects
Partial Public Class Time
    Inherits GALTEVIO.Framework.TransactionEntryBase
    Implements GALTEVIO.Framework.IValidation


#Region "Trasaction Methods"


#Region "Line Item"

  ''' <summary>
  ''' Checks run in a fixed order, and the first failure records one error and stops. The order is:
  ''' approved time without the accteditanytime right (-900), billed (-300), posted to WIP (-301),
  ''' RegisteredUser of 0 (-302), paid (-308), then the percent-complete procedure (-803). The row
  ''' is deleted only when every check passes.
  ''' </summary>
  Public Sub deleteLine(item As ASObject)

    'delete detail
    Dim detail As New ASObject
    ' This TimeSheetKey from the caller is only a fallback. When the stored time row is found, its
    ' own TimeSheetKey replaces it.
    Dim key As Int64 = ut.OverrideBlank(item.Item("TimeSheetKey"), 0)
    Dim rowKey As String = ut.OverrideBlank(item.Item("TimeKey"))
    'save off current key. better be handled in TransactionEntryBase
    detail.Item("oldKey") = rowKey


    ' Blank or short keys return quietly, and no error is appended.
    If rowKey.Length < 5 Then
      Return
    End If
    'check for locked time entry
    System.Diagnostics.Debug.WriteLine("lock check")
    db.RemoveParameters()
    db.AddParameter("@TimeKey", SqlDbType.UniqueIdentifier, ut.cGUID(rowKey))
    Dim timeRow As DataRow = db.ExecuteDataRow("sptTimeGet")
    If db.Populated Then
      key = ut.OverrideNull(timeRow("TimeSheetKey"), 0)
      If timeRow("Status") = 4 Then   'timesheet Approved
        Dim right As New GALTEVIO.Framework.Rights(userKey, False)
        If right.hasRight("accteditanytime", True) Then
          'cool.. let them through
        Else
          appendError("-900", "row", rowKey, "time")  'approved
          Return
        End If
      End If
    End If
    ' If sptTimeGet found no row, key keeps the caller's value, which defaults to 0, for the sheet
    ' lookup.
    db.RemoveParameters()
    db.AddParameter("@TimeSheetKey", key)
    Dim row As DataRow = db.ExecuteDataRow("sptTimeSheetGet")
    If db.Populated Then
      If ut.OverrideNull(row("Billed"), 0) = 1 Then
        appendError("-300", "row", rowKey, "time")  'already billed
        Return
      End If
      If ut.OverrideNull(row("WipPost"), 0) = 1 Then
        appendError("-301", "row", rowKey, "time")  'posted to WIP
        Return
      End If

      If row("RegisteredUser") = 0 Then
        appendError("-302", "row", rowKey, "time")  'registered user
        Return
      End If

      If row("Paid") = 1 Then
        appendError("-308", "row", rowKey, "time")
        Return
      End If
    End If

    'check percent completes
    db.RemoveParameters()
    db.AddParameter("@Entity", "tTime")
    ' The row is identified by GUID only, so the numeric EntityKey is passed as null.
    db.AddParameter("@EntityKey", DBNull.Value)
    db.AddParameter("@EntityGUID", SqlDbType.UniqueIdentifier, ut.cGUID(rowKey))
    db.AddParameter("@UserKey", -1)
    'add in entity check to make sure that all rows belong to the timesheet
    db.ExecNonQuery("spTaskValidatePercCompDelete")
    'now check to see if any of the tasks are closed
    System.Diagnostics.Debug.WriteLine(db.ReturnValue)
    ' A negative return value keeps the row and reports -803. Only a non-negative value lets the
    ' delete run.
    If db.ReturnValue < 0 Then
      appendError("-803", "row", rowKey, "time")
    Else
      System.Diagnostics.Debug.WriteLine("delete row")
      db.RemoveParameters()
      db.AddParameter("@TimeKey", SqlDbType.UniqueIdentifier, ut.cGUID(rowKey))
      db.ExecNonQuery("sptTimeDelete")
      ' A failed delete is reported as -999 against the same row key.
      If db.ReturnValue < 0 Then
        appendError("-999", "row", rowKey, "time")
      End If
    End If

  End Sub


  ''' <summary>
  ''' Returns Nothing without touching the database.
  ''' </summary>
  Public Overrides Function deleteData(request As ASObject) As ASObject
    Return Nothing
  End Function


  Public Function updateTimeDownloaded(request As ASObject) As ASObject
    If initRequest(request, True) = False Then Return response
    ' The CLIENT access check happens before anything is written. Denied callers get the
    ' access-denied response.
    If Not checkAccess("CLIENT") Then Return setResponseAccessDenied()

    db.RemoveParameters()
    db.AddParameter("@CompanyKey", companyKey)
    db.AddParameter("@StartDate", ut.DBValue(parms.Item("StartDate")))
    db.AddParameter("@EndDate", ut.DBValue(parms.Item("EndDate")))

    db.ExecNonQuery("sptTimeUpdateDownloaded")

    Return setResponse()
  End Function

  ''' <summary>
  ''' sptTimesheetGetOpen returns two tables: open sheets, and per-day detail rows linked by
  ''' TimeSheetKey. The ret object maps weekday numbers 1 to 7 to the user's preferred hours, so
  ''' each detail row can carry its required hours.
  ''' </summary>
  Public Function getOpenTimesheets(request As ASObject) As ASObject

    If initRequest(request, True) = False Then Return response

    Dim ret As New ASObject
    Dim ds As DataSet
    db.RemoveParameters()
    db.AddParameter("@UserKey", userKey)
    ds = db.ExecuteDataset("sptTimesheetGetOpen")
    'now grab the hours per days for the user
    Dim tsTable As DataTable = ds.Tables(0)
    Dim tsDetail As DataTable = ds.Tables(1)
    Dim tsTimeDetail As DataView = tsDetail.DefaultView

    If tsTable.Rows.Count > 0 Then
      'set defaults for hours from user preferences
      ret.Item(0) = 0         'start monday - new company 
      ret.Item(1) = 0         'Sunday
      ret.Item(2) = 0         'Monday
      ret.Item(3) = 0         'Tuesday
      ret.Item(4) = 0         'Wednesday
      ret.Item(5) = 0         'Thursday
      ret.Item(6) = 0         'Friday
      ret.Item(7) = 0         'Saturday
      ' No parameters are cleared here, so @UserKey from the previous call is reused for the
      ' preference lookup.
      Dim userRow As DataRow = db.ExecuteDataRow("sptUserPreferenceGet")
      If db.Populated Then
        ret.Item(1) = ut.OverrideNull(userRow("HoursSunday"), 0.0, 2)  'Sunday
        ret.Item(2) = ut.OverrideNull(userRow("HoursMonday"), 0.0, 2)  'Monday
        ret.Item(3) = ut.OverrideNull(userRow("HoursTuesday"), 0.0, 2)   'Tuesday
        ret.Item(4) = ut.OverrideNull(userRow("HoursWednesday"), 0.0, 2)  'Wednesday
        ret.Item(5) = ut.OverrideNull(userRow("HoursThursday"), 0.0, 2)   'Thursday
        ret.Item(6) = ut.OverrideNull(userRow("HoursFriday"), 0.0, 2)    'Friday
        ret.Item(7) = ut.OverrideNull(userRow("HoursSaturday"), 0.0, 2)  'Saturday
      End If

    End If

    Dim timesheets As New ArrayList
    For Each tsRow As DataRow In tsTable.Rows
      ' Sheets whose Hours is zero or null are left out of the result.
      If ut.OverrideNull(tsRow.Item("Hours"), 0) <> 0 Then
        Dim tsData As New ASObject
        tsData("TimeSheetKey") = tsRow("TimeSheetKey")
        tsData("StartDate") = tsRow("StartDate")
        tsData("EndDate") = tsRow("EndDate")
        tsData("Status") = tsRow("Status")
        tsData("ApprovalComments") = tsRow("ApprovalComments")
        ' The shared view is filtered again for each sheet, so the inner loop sees only that
        ' sheet's detail rows.
        tsTimeDetail.RowFilter = "TimeSheetKey = " & tsRow("TimeSheetKey")
        Dim tsHours As Double = 0
        Dim time As New ArrayList
        For Each tsDetailData As DataRowView In tsTimeDetail
          Dim timedetail As New ASObject
          timedetail("WorkDate") = tsDetailData("WorkDate")
          timedetail("Hours") = tsDetailData("Hours")
          ' DatePart's weekday numbers start with Sunday as 1. For example, a Wednesday WorkDate
          ' gives 4 and picks ret(4), which holds HoursWednesday.
          timedetail("Required") = ret.Item(DatePart(DateInterval.Weekday, CDate(tsDetailData("WorkDate"))))
          ' Total is the sum of the detail hours. For example, detail rows of 8 and 7.5 give 15.5.
          tsHours += tsDetailData("Hours")
          time.Add(timedetail)
        Next

        tsData("Total") = tsHours
        tsData("children") = time.ToArray
        timesheets.Add(tsData)
      End If

    Next

    ' An empty array is returned when no sheet qualifies.
    data.Item("timesheets") = timesheets.ToArray


    Return setResponse()
  End Function

  ''' <summary>
  ''' The target sheet is found for copyToDate, which defaults to today. Every copied entry is then
  ''' inserted on that sheet with copyToDate as its WorkDate.
  ''' </summary>
  Public Function copyTime(request As ASObject) As ASObject

    If initRequest(request) = False Then Return response


    Dim timeSheetKey As Int64

    Dim copyToDate As Date

    If IsDate(parms.Item("copyToDate")) Then
      copyToDate = parms.Item("copyToDate")
    Else
      copyToDate = Today
    End If

    Dim timeEntries As Object() = parms.Item("timeEntries")
    Dim copyUser As Int64

    If timeEntries IsNot Nothing AndAlso timeEntries.Length > 0 Then
      ' The sheet is looked up for the first entry's user. Each insert still passes its own
      ' entry's UserKey.
      copyUser = ut.DBValue(timeEntries(0).Item("UserKey"))
    Else
      copyUser = userKey
    End If
    db.RemoveParameters()
    db.AddParameter("@CompanyKey", companyKey)
    db.AddParameter("@UserKey", copyUser)
    db.AddParameter("@Date", copyToDate)
    db.AddParameter("@TimeSheetKey", SqlDbType.Int, ParameterDirection.Output)
    db.ExecNonQuery("sptTimeSheetGetByDate")
    ' A negative return stops the copy with -210, and no entries are inserted.
    If db.ReturnValue < 0 Then
      appendError("-210", "row", 0, "time")
      Return setResponse()
    Else
      timeSheetKey = db.GetParameterValue("@TimeSheetKey")
    End If

    ' A key of 0 means no sheet came back. Nothing is inserted and no error is added.
    If timeSheetKey > 0 AndAlso timeEntries IsNot Nothing Then
      'tweaked to handle both task and timesheet copies in one request
      Dim validateTimes As Boolean = ut.DBBool(Me.permissions.user.Item("RequireUserTimeDetails"))
      loadPreferences(companyKey)

      ' Comments are copied only when copyComments is exactly 1. The default is 0.
      Dim copyComments = ut.OverrideBlank(parms.Item("copyComments"), 0)


      For Each timeEntry As Object In timeEntries
        db.RemoveParameters()
        db.AddParameter("@TimeSheetKey", timeSheetKey)
        db.AddParameter("@UserKey", ut.DBValue(timeEntry.Item("UserKey")))
        db.AddParameter("@ProjectKey", ut.DBValue(timeEntry.Item("ProjectKey")))
        db.AddParameter("@TaskKey", ut.DBValue(timeEntry.Item("TaskKey")))
        db.AddParameter("@ServiceKey", ut.DBValue(timeEntry.Item("ServiceKey")))
        db.AddParameter("@WorkDate", copyToDate)

        If validateTimes Then


          Dim startTime, endTime As String

          startTime = ""
          endTime = ""

          Dim timeValue As String = ut.OverrideBlank(timeEntry.Item("StartTime"))
          ' Only the time of day after the T is kept, and it is joined to today's year, month and
          ' day. For example, a value ending in T09:30:00 becomes today's date with T09:30:00.
          ' Month and day are not zero-padded.
          If timeValue.Length > 0 And timeValue.IndexOf("T") > -1 Then startTime = Today.Year & "-" & Today.Month & "-" & Today.Day & "T" & timeValue.Split("T")(1)
          timeValue = ut.OverrideBlank(timeEntry.Item("EndTime"))
          If timeValue.Length > 0 And timeValue.IndexOf("T") > -1 Then endTime = Today.Year & "-" & Today.Month & "-" & Today.Day & "T" & timeValue.Split("T")(1)
          ' An entry missing either time gets -500 and is skipped. The remaining entries are still
          ' copied.
          If (startTime.Length = 0) Or (endTime.Length = 0) Then
            appendError("-500", "row", 0, "time")   'incomplete times
            Continue For
          End If
          db.AddParameter("@StartTime", CDate(startTime))
          db.AddParameter("@EndTime", CDate(endTime))

          db.AddParameter("@ActualHours", ut.DBValue(timeEntry.Item("ActualHours")))

        Else

          'handle null times
          db.AddParameter("@StartTime", DBNull.Value)
          db.AddParameter("@EndTime", DBNull.Value)
          ' Without required time details, start and end stay null and the hours are stored as
          ' zero.
          db.AddParameter("@ActualHours", 0.0R)

        End If

        db.AddParameter("@PauseHours", 0.0R)

        If copyComments = 1 Then
          db.AddParameter("@Comments", ut.DBValue(timeEntry.Item("Comments")))
        Else
          db.AddParameter("@Comments", DBNull.Value)
        End If
        ' RateLevel defaults to 1 when the entry leaves it blank.
        db.AddParameter("@RateLevel", ut.OverrideBlank(timeEntry.Item("RateLevel"), 1))
        db.AddParameter("@DetailTaskKey", ut.DBValue(timeEntry.Item("DetailTaskKey")))

        'batch methods
        db.AddParameter("@TimeKey", SqlDbType.UniqueIdentifier, ParameterDirection.Output)
        db.ExecNonQuery("sptTimeInsert")
        ' The procedure's own negative return value is used as the error code.
        If db.ReturnValue < 0 Then appendError(db.ReturnValue.ToString, "row", 0, "time")
      Next
    End If
    Return setResponse()

  End Function

#End Region


  ''' <summary>
  ''' When the user holds the timeallservices right, the ServiceKey values from
  ''' sptUserServiceGetList in mode 2 are joined with commas. For example, keys 3 and 7 give "3,7".
  ''' A non-empty list is also stored in data as RestrictKeys. Otherwise an empty string is
  ''' returned.
  ''' </summary>
  Function getServiceRestrictKeys(userKey As Int64) As String

    Dim userRights As New GALTEVIO.Framework.Rights(userKey, False)

    Dim restrictKeys As String = ""

    If userRights.getRight("timeallservices") Then

      db.RemoveParameters()
      db.AddParameter("@UserKey", userKey)
      db.AddParameter("@Mode", 2)
      Dim dt As DataTable = db.ExecuteDataTable("sptUserServiceGetList")

      Dim dr As DataRow

      For Each dr In dt.Rows
        If restrictKeys.Length > 0 Then restrictKeys &= ","
        restrictKeys &= dr("ServiceKey")
      Next

      If restrictKeys.Length > 0 Then
        data.Item("RestrictKeys") = restrictKeys
      End If

    End If

    Return restrictKeys

  End Function


#End Region

  'Combined con for multiple web services for Time
  Function validateProjectService(request As ASObject) As ASObject

    If initRequest(request, True) = False Then Return response

    Dim validProjectService As Boolean = False
    ' A blank key becomes 0, which skips the lookup and reports IsValid as false.
    Dim projectKey As Int64 = ut.OverrideBlank(parms.Item("ProjectKey"), 0)
    Dim serviceKey As Int64 = ut.OverrideBlank(parms.Item("ServiceKey"), 0)
    Dim taskUserKey As Int64 = ut.OverrideBlank(parms.Item("TaskUserKey"), 0)
    ' TaskUserKey is echoed back unchanged so the caller can match the reply.
    data.Item("TaskUserKey") = taskUserKey

    If projectKey > 0 And serviceKey > 0 Then 'use blank to handle ''
      ' Any nonzero lookup result counts as valid.
      validProjectService = f.validProjectService(projectKey, serviceKey) <> 0
    End If

    data.Item("IsValid") = validProjectService

    Return setResponse()

  End Function

  ''' <summary>
  ''' This overload skips request setup and the positive-key guard, and passes the keys straight to
  ''' the lookup.
  ''' </summary>
  Function validateProjectService(projectKey As Int64, serviceKey As Int64) As Boolean

    Dim validProjectService As Boolean = False
    validProjectService = f.validProjectService(projectKey, serviceKey) <> 0
    Return validProjectService

  End Function

End Class
End Namespace
