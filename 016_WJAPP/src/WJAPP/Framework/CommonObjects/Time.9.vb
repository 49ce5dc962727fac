' Copies one user's time entries to another week (copyWeek) or another day (copyDay) and saves the
' copies as new time sheets. Both methods follow one path: initRequest checks the call, then a
' fresh Time instance's getData reads the source entries. Each entry is shifted by the day gap and
' staged through insertCopyTemp, and the error codes found in the #tTime temp table become
' messages through appendError. Only if errorsExist is false is sptTimeSheetCopy called, once per
' distinct source time sheet. The data helper d keeps its connection open throughout, because
' #tTime lives only as long as that connection.
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Framework.CommonObjects

    Partial Public Class Time
        Inherits GALTEVIO.Framework.TransactionEntryBase
        Implements GALTEVIO.Framework.IValidation

        ''' <summary>
        ''' Copies the entries of the week containing copyDate into the week containing copyToDate.
        ''' Both dates are first moved back to the start day given by getFirstDayOfWeek, so every
        ''' entry keeps its weekday. Returns setResponse(), which carries newDate only when the copy
        ''' was saved.
        ''' </summary>
        Public Function copyWeek(ByVal request As ASObject) As ASObject

            ' When initRequest returns False, the response object is returned as it stands and
            ' nothing is read or written.
            If Not initRequest(request, True, False) Then
                Return response
            End If
            
            ' Without a usable copyDate the method returns at once with no database work; only
            ' copyDate is checked here.
            If Not IsDate(parms("copyDate")) Then
                Return setResponse()
            End If

            'stamp the request
            Dim weekStartDayOfWeek As DayOfWeek = getFirstDayOfWeek()
            Dim currentDate As Date = parms("copyDate")
            Dim copyToDate As Date = parms("copyToDate")

            'make sure that the current date is aligned correctly with the end of the week
            If currentDate.DayOfWeek > weekStartDayOfWeek Then
                ' The date falls later in the week than the start day, so step back by the gap
                ' (DayOfWeek runs Sunday = 0 to Saturday = 6). With weeks starting Monday (1), a
                ' Thursday (4) moves by 1 - 4 = -3 days to that Monday. A date already on the
                ' start day matches neither branch and is kept.
                currentDate = currentDate.AddDays(weekStartDayOfWeek - currentDate.DayOfWeek)
            ElseIf currentDate.DayOfWeek < weekStartDayOfWeek Then
                ' The date's enum value is below the start day, so its week began in the previous
                ' calendar week. With weeks starting Monday (1), a Sunday (0) moves by 1 - 7 - 0 =
                ' -6 days to the Monday before it.
                currentDate = currentDate.AddDays(weekStartDayOfWeek - 7 - currentDate.DayOfWeek)
            End If

            'make sure that the new date is aligned correctly with the end of the week
            If copyToDate.DayOfWeek > weekStartDayOfWeek Then
                ' copyToDate is aligned the same way, so for date-only values the DateDiff that
                ' follows is a whole number of weeks. Copying from a week starting on a Monday to
                ' the Monday two weeks later gives numDays = 14; a target in an earlier week gives
                ' a negative count and shifts entries backwards.
                copyToDate = copyToDate.AddDays(weekStartDayOfWeek - copyToDate.DayOfWeek)
            ElseIf copyToDate.DayOfWeek < weekStartDayOfWeek Then
                copyToDate = copyToDate.AddDays(weekStartDayOfWeek - 7 - copyToDate.DayOfWeek)
            End If

            'calculate the number of days difference between the newDate and currentDate
            Dim numDays As Integer = DateDiff(DateInterval.Day, currentDate, copyToDate)

            'are we updating the comments for the copy?
            Dim copyComments As Long = u.OverrideBlank(parms("copyComments"), 0L, "")

            ' Whenever the selectedUser parameter (blank read as 0) differs from the current
            ' userKey, userKey is replaced. From then on the fetch, the #tTime cleanup, the error
            ' query and the saved time sheets all use that user.
            If u.OverrideBlank(parms("selectedUser"), 0L, "") <> userKey Then
                userKey = parms("selectedUser")
            End If

            'retrieve the timesheet values
            Dim timeService As Time = New Time
            ' The getData request is built for the same company and the possibly switched user,
            ' with StartDate set to the aligned week start and rawTimeOnly set. The data table
            ' found under data/table in its result becomes the array looped over below.
            Dim gdr As GALTEVIO.Framework.RemoteObjectRequest = New RemoteObjectRequest(companyKey, userKey)
            gdr.clearParams()
            gdr.addParam("StartDate", currentDate)
            gdr.addParam("rawTimeOnly", True)
            Dim gdo As ASObject = timeService.getData(gdr)
            
            'put the data into an array
            Dim typeArray1 As Array = Me.getArrayFromDataTable(gdo.Item("data")("table"), False)

            'prepare a temp table for processing this information
            Dim Query As String
            Dim workDate As String
            Dim startTime As String
            Dim endTime As String
            Dim projectNum As String
            Dim errorNum As Integer

            Dim tempID As Guid = Guid.NewGuid
            ' Column layout of the staging table that the error and time-sheet queries below read.
            ' The '#' prefix makes it a SQL Server temporary table, private to this connection and
            ' dropped when the connection closes.
            Query = "CREATE TABLE #tTime ( "
            Query &= "		 RowNumber INT NULL"
            Query &= "		,ProjectNumber VARCHAR(100) NULL"
            Query &= "		,ErrorNumber INT NULL"
            Query &= "		,TimeKey uniqueidentifier NULL"
            Query &= "		,TimeSheetKey INT NULL"
            Query &= "		,UserKey INT NULL"
            Query &= "		,ProjectKey INT NULL"
            Query &= "		,TaskKey INT NULL"
            Query &= "		,ServiceKey INT NULL"
            Query &= "		,RateLevel int NULL"
            Query &= "		,WorkDate smalldatetime NULL"
            Query &= "		,StartTime smalldatetime NULL"
            Query &= "		,EndTime smalldatetime NULL"
            Query &= "		,ActualHours decimal(24,4) NULL"
            Query &= "		,PauseHours decimal(24,4) NULL"
            Query &= "		,ActualRate money NULL"
            Query &= "		,Comments nvarchar(2000) NULL"
            Query &= "		,CostRate money NULL"
            Query &= "		,DetailTaskKey INT NULL"
            Query &= "       ,DepartmentKey INT NULL  "
            Query &= "		,CurrencyID varchar(10) NULL"
            Query &= "		,ExchangeRate decimal(24,7) NULL"
            Query &= "		,HCostRate money NULL"
            Query &= "		,CompanyKey INT NULL"
            Query &= "		) 	"
            
            ' Keeping the connection open is what lets #tTime survive between the separate
            ' commands that follow. It is switched back to True just before the method returns.
            d.AutoCloseConnection = False
            d.RemoveParameters(False)
            Try
                d.ExecNonQuery(CommandType.Text, Query, True)
            Catch ex As Exception
                'only thrown here if the table already exists
            End Try
            'delete data from temp table associated with this request
            d.ExecNonQuery(CommandType.Text, "DELETE #tTime WHERE UserKey = " & userKey, True)

            ' The table may survive from an earlier call on the same connection, which is why rows
            ' for this userKey were deleted just above. Each source entry is then shifted by
            ' numDays and passed to insertCopyTemp together with copyComments; the third argument
            ' is always 0.
            For Each itm As ASObject In typeArray1
            
                ' A missing WorkDate falls back to today before being shifted. The result is a
                ' culture-formatted short date string: with numDays = 7, each entry lands on the
                ' same weekday one week later.
                workDate = u.OverrideNull(itm("WorkDate"), Today.ToShortDateString)
                startTime = u.OverrideNull(itm("StartTime"), "")
                endTime = u.OverrideNull(itm("EndTime"), "")

                'get the new work date
                workDate = (DateAdd(DateInterval.Day, numDays, CDate(workDate))).ToShortDateString


                'if start time is a date then format the time
                If startTime.Length > 0 Then
                    ' A time that parses is reduced to its short time-of-day text, dropping any
                    ' date part, so insertCopyTemp receives only the time. Text that does not
                    ' parse is blanked rather than passed on, and an empty value skips both
                    ' checks.
                    If IsDate(startTime) Then
                        startTime = (CDate(startTime)).ToShortTimeString
                    Else
                        startTime = ""
                    End If
                End If

                'if end time is a date then format the time
                If endTime.Length > 0 Then
                    ' Same rule as startTime: a parseable end time keeps only the time of day, and
                    ' anything else becomes empty.
                    If IsDate(endTime) Then
                        endTime = (CDate(endTime)).ToShortTimeString
                    Else
                        endTime = ""
                    End If
                End If 

                ' Null hours default to 0.0. The TimeSheetKey passed here is the source sheet's
                ' key, and the save step later copies one sheet per distinct TimeSheetKey found in
                ' #tTime.
                insertCopyTemp _
                    (itm("TimeSheetKey") _
                    , userKey _
                    , 0 _
                    , itm("ProjectKey") _
                    , itm("TaskKey") _
                    , itm("ServiceKey") _
                    , workDate _
                    , startTime _
                    , endTime _
                    , u.OverrideNull(itm("ActualHours"), 0.0, 3) _
                    , u.OverrideNull(itm("PauseHours"), 0.0, 3) _
                    , itm("Comments") _
                    , itm("RateLevel") _
                    , copyComments)
            Next
            '1) generate the error messages for those entries in error
            'exec and convert the errors
            d.RemoveParameters(False)

            ' This yields one message per distinct ProjectNumber/ErrorNumber pair for this user,
            ' so three entries failing with the same code on one project produce a single message.
            ' Rows with ErrorNumber 0 are excluded, so zero means the entry had no error.
            Dim errorDataView As DataView = d.ExecuteDataView(CommandType.Text, "SELECT DISTINCT ProjectNumber, ErrorNumber FROM #tTime WHERE ErrorNumber <> 0 AND UserKey = " & userKey)
            For Each itm As Object In errorDataView
                projectNum = u.OverrideNull(itm("ProjectNumber"), "")
                errorNum = u.OverrideNull(itm("ErrorNumber"), 0L)

                ' The codes are negative, although the label comments below name them without the
                ' minus sign. Each known code jumps to a label that appends its message and
                ' continues with the next row, so no label falls through into the next one.
                Select Case errorNum
                    Case -200 : GoTo RateTypeMissingStartTime
                    Case -201 : GoTo RateTypeMissingEndTime
                    Case -202 : GoTo RateTypeMissingComments
                    Case -309 : GoTo AssignedTitleNotFound
                    Case -310 : GoTo AssignedTitleRateSheetNotFound
                    Case -311 : GoTo AssignedTitleNotOnUser
                    Case -1 : GoTo RateTypeClientWithoutRate
                    Case -2 : GoTo RateTypeProjectWithoutRate
                    Case -3 : GoTo RateTypeProjectUserWithoutRate
                    Case -4 : GoTo RateTypeUserServiceWithoutService
                    Case -5 : GoTo RateTypeProjectRateSheetWithoutService
                    Case -6 : GoTo RateTypeProjectTaskWithoutService
                    Case -7 : GoTo RateTypeServiceOnTaskWithoutService
                    Case -8 : GoTo RateTypeRatesheetServiceOnTaskWithoutService
                    Case -9 : GoTo ProjectStatusNotCurrent
                    Case -100 : GoTo UserServicesWithoutServices
                    Case Else : GoTo Cleanup1
                End Select
UserServicesWithoutServices:
                'error number 100 relates to no rate being returned for employees without projects that use user services
                appendError("No rate could be found for the Service or a Service was not selected on a time entry without project, and no rate was found for the User.", "row", "", "")
                Continue For

RateTypeMissingStartTime: 'error number 200
                appendError("Missing Start Time on a time entry", "row", "", "")
                Continue For

RateTypeMissingEndTime: 'error number 201
                appendError("Missing End Time on a time entry", "row", "", "")
                Continue For

RateTypeMissingComments: 'error number 202
                appendError("Missing Comments on a time entry", "row", "", "")
                Continue For

AssignedTitleNotFound: 'error number 309
                appendError("The Project " & projectNum & " is set to get the rate from the Title, however no rate was found for the Title, or a Title could not be found.", "row", "", "")
                Continue For

AssignedTitleRateSheetNotFound: 'error number 310
                appendError("The Project " & projectNum & " is set to get the rate from a Title Rate Sheet, however no rate was found for the Title Rate Sheet, or a Title Rate Sheet could not be found.", "row", "", "")
                Continue For

AssignedTitleNotOnUser: 'error number 311
                appendError("The Project is set to get the rate from a Title or Title Rate Sheet, however the user does not have a title.", "row", "", "")
                Continue For

RateTypeClientWithoutRate: 'error number 1
                appendError("The Project " & projectNum & " is set to get the rate from the Client, however no rate was found for the Client.", "row", "", "")
                Continue For

RateTypeProjectWithoutRate: 'error number 2
                appendError("The Project " & projectNum & "  is set to get the rate from the Project, however no rate was found for the Project.", "row", "", "")
                Continue For

RateTypeProjectUserWithoutRate: 'error number 3
                appendError("The Project " & projectNum & "  is set to get the rate from the Project/User, however no rate was found for the Project/User.", "row", "", "")
                Continue For

RateTypeUserServiceWithoutService: 'error number 4
                appendError("The Project " & projectNum & "  is set to get the rate from the Service, however no rate was found for the Service, or a Service was not selected.", "row", "", "")
                Continue For

RateTypeProjectRateSheetWithoutService: 'error number 5
                appendError("There is no rate sheet specified for the project " & projectNum & ", or a Service was not selected.", "row", "", "")
                Continue For

RateTypeProjectTaskWithoutService: 'error number 6
                appendError("There is no task specified for the project " & projectNum & ", or a Service was not selected.", "row", "", "")
                Continue For

RateTypeServiceOnTaskWithoutService: 'error number 7
                appendError("The Project " & projectNum & "  is set to get the rate from the Service on Task, however no rate was found for the Service, or a Service was not selected.", "row", "", "")
                Continue For

RateTypeRatesheetServiceOnTaskWithoutService: 'error number 8
                appendError("The Project " & projectNum & "  is set to get the rate from the Rate Sheet - Get Service on Task, however no rate was found for the Service, or a Service was not selected.", "row", "", "")
                Continue For

ProjectStatusNotCurrent: 'error number 9
                appendError("The Project " & projectNum & "  is set to a status that is not currently allowing time entries", "row", "", "")
                Continue For

' Codes not listed above still produce a generic message when negative: -42 gives "an error number
' -42 occurred". Positive codes produce no message at all.
Cleanup1:
                'cleanup, set any left over error numbers to 'timeEntryCouldNotBeSaved'
                If errorNum < 0 Then appendError("A time entry could not be saved, an error number " & errorNum & " occurred", "row", "", "")
            Next

            ' Nothing is copied when errorsExist is true. In that case newDate is left out of the
            ' response, which setResponse still returns.
            If Not errorsExist Then

                '2) If there are no errors then save all of the records to the db
                d.RemoveParameters(False)
                ' Each distinct source TimeSheetKey staged in #tTime becomes one sptTimeSheetCopy
                ' call, so a week whose entries span two sheets produces two copies.
                Dim timeSheets As Array = getArrayFromDataTable(d.ExecuteDataTable(CommandType.Text, "SELECT DISTINCT TimeSheetKey FROM #tTime"), False)
                For Each ts As ASObject In timeSheets
                    ' A blank key reads as 0 and is still passed on as @CopyTimeSheetKey.
                    Dim origKey As Long = u.OverrideBlank(ts("TimeSheetKey"), 0L, "")

                    d.RemoveParameters(False)
                    d.AddParameter("@CopyTimeSheetKey", SqlDbType.Int, origKey)
                    d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
                    d.AddParameter("@UserKey", SqlDbType.Int, userKey)
                    ' The new sheet covers seven days from the aligned target date: StartDate is
                    ' copyToDate and EndDate is copyToDate plus 6.
                    d.AddParameter("@StartDate", SqlDbType.SmallDateTime, copyToDate)
                    d.AddParameter("@EndDate", SqlDbType.SmallDateTime, copyToDate.AddDays(6))
                    ' The creation stamp is stored in UTC, whatever the server's time zone.
                    d.AddParameter("@DateCreated", SqlDbType.SmallDateTime, Now.ToUniversalTime)
                    d.AddParameter("@MultipleTimeSheetKeys", 1, 0, 0)
                    ' The stored procedure runs once per source sheet with the parameters added
                    ' just before it, including the @oIdentity output registered here.
                    d.AddIdentity("@oIdentity")
                    d.ExecNonQuery("sptTimeSheetCopy")
                Next
                ' newDate is the aligned target week start, not the raw copyToDate the caller
                ' sent, so it can differ from the request value by up to six days.
                response.Item("newDate") = copyToDate
            End If
            ' Restores automatic closing; once the connection closes, #tTime and its rows go away.
            d.AutoCloseConnection = True
            Return setResponse()

        End Function

        ''' <summary>
        ''' Copies the entries of the single day copyDate to copyToDate. It follows the same
        ''' staging, error and save path as copyWeek, but neither date is aligned to a week start.
        ''' </summary>
        Public Function copyDay(ByVal request As ASObject) As ASObject

            If Not initRequest(request, True, False) Then
                Return response
            End If
            
            If Not IsDate(parms("copyDate")) Then
                Return setResponse()
            End If

            'stamp the request
            Dim currentDate As Date = parms("copyDate")
            ' There is no alignment here, so numDays is the plain day difference: copying a
            ' Tuesday to the following week's Wednesday gives 8.
            Dim copyToDate As Date = parms("copyToDate")

            'calculate the number of days difference between the newDate and currentDate
            Dim numDays As Integer = DateDiff(DateInterval.Day, currentDate, copyToDate)

            'are we updating the comments for the copy?
            Dim copyComments As Long = u.OverrideBlank(parms("copyComments"), 0L, "")

            If u.OverrideBlank(parms("selectedUser"), 0L, "") <> userKey Then
                userKey = parms("selectedUser")
            End If

            'retrieve the timesheet values
            Dim timeService As Time = New Time
            Dim gdr As GALTEVIO.Framework.RemoteObjectRequest = New RemoteObjectRequest(companyKey, userKey)
            gdr.clearParams()
            gdr.addParam("StartDate", currentDate)
            ' NumberOfDays = 1 asks getData for a single day starting at copyDate.
            gdr.addParam("NumberOfDays", 1)
            gdr.addParam("rawTimeOnly", True)
            Dim gdo As ASObject = timeService.getData(gdr)
            
            'put the data into an array
            Dim typeArray1 As Array = Me.getArrayFromDataTable(gdo.Item("data")("table"), False)

            'prepare a temp table for processing this information
            Dim Query As String
            Dim workDate As String
            Dim startTime As String
            Dim endTime As String
            Dim projectNum As String
            Dim errorNum As Integer

            ' This definition must stay identical to copyWeek's. If the table already exists on
            ' the connection, the failed CREATE is ignored and the existing columns are used.
            Query = "CREATE TABLE #tTime ( "
            Query &= "		 RowNumber INT NULL"
            Query &= "		,ProjectNumber VARCHAR(100) NULL"
            Query &= "		,ErrorNumber INT NULL"
            Query &= "		,TimeKey uniqueidentifier NULL"
            Query &= "		,TimeSheetKey INT NULL"
            Query &= "		,UserKey INT NULL"
            Query &= "		,ProjectKey INT NULL"
            Query &= "		,TaskKey INT NULL"
            Query &= "		,ServiceKey INT NULL"
            Query &= "		,RateLevel int NULL"
            Query &= "		,WorkDate smalldatetime NULL"
            Query &= "		,StartTime smalldatetime NULL"
            Query &= "		,EndTime smalldatetime NULL"
            Query &= "		,ActualHours decimal(24,4) NULL"
            Query &= "		,PauseHours decimal(24,4) NULL"
            Query &= "		,ActualRate money NULL"
            Query &= "		,Comments nvarchar(2000) NULL"
            Query &= "		,CostRate money NULL"
            Query &= "		,DetailTaskKey INT NULL"
            Query &= "       ,DepartmentKey INT NULL  "
            Query &= "		,CurrencyID varchar(10) NULL"
            Query &= "		,ExchangeRate decimal(24,7) NULL"
            Query &= "		,HCostRate money NULL"
            Query &= "		,CompanyKey INT NULL"
            Query &= "		) 	"
            
            ' As in copyWeek, the connection stays open until the end so that #tTime persists
            ' between the commands.
            d.AutoCloseConnection = False
            d.RemoveParameters(False)
            Try
                d.ExecNonQuery(CommandType.Text, Query, True)
            Catch ex As Exception
                'only thrown here if the table already exists
            End Try
            'delete data from temp table associated with this request
            d.ExecNonQuery(CommandType.Text, "DELETE #tTime WHERE UserKey = " & userKey, True)

            For Each itm As ASObject In typeArray1
            
                ' Entries are shifted by the raw day gap: with numDays = 8, an entry dated on a
                ' Tuesday lands on the Wednesday of the next week.
                workDate = u.OverrideNull(itm("WorkDate"), Today.ToShortDateString)
                startTime = u.OverrideNull(itm("StartTime"), "")
                endTime = u.OverrideNull(itm("EndTime"), "")

                'get the new work date
                workDate = (DateAdd(DateInterval.Day, numDays, CDate(workDate))).ToShortDateString

                'if start time is a date then format the time
                If startTime.Length > 0 Then
                    If IsDate(startTime) Then
                        startTime = (CDate(startTime)).ToShortTimeString
                    Else
                        startTime = ""
                    End If
                End If

                'if end time is a date then format the time
                If endTime.Length > 0 Then
                    If IsDate(endTime) Then
                        endTime = (CDate(endTime)).ToShortTimeString
                    Else
                        endTime = ""
                    End If
                End If 

                ' Same arguments as in copyWeek, so any change to insertCopyTemp's parameters must
                ' be made in both loops.
                insertCopyTemp _
                    (itm("TimeSheetKey") _
                    , userKey _
                    , 0 _
                    , itm("ProjectKey") _
                    , itm("TaskKey") _
                    , itm("ServiceKey") _
                    , workDate _
                    , startTime _
                    , endTime _
                    , u.OverrideNull(itm("ActualHours"), 0.0, 3) _
                    , u.OverrideNull(itm("PauseHours"), 0.0, 3) _
                    , itm("Comments") _
                    , itm("RateLevel") _
                    , copyComments)
            Next
            '1) generate the error messages for those entries in error
            'exec and convert the errors
            d.RemoveParameters(False)

            ' The error handling below duplicates copyWeek's. A message added for a new code must
            ' be added in both Select Case blocks to keep the two methods consistent.
            Dim errorDataView As DataView = d.ExecuteDataView(CommandType.Text, "SELECT DISTINCT ProjectNumber, ErrorNumber FROM #tTime WHERE ErrorNumber <> 0 AND UserKey = " & userKey)
            For Each itm As Object In errorDataView
                projectNum = u.OverrideNull(itm("ProjectNumber"), "")
                errorNum = u.OverrideNull(itm("ErrorNumber"), 0L)

                Select Case errorNum
                    Case -200 : GoTo RateTypeMissingStartTime
                    Case -201 : GoTo RateTypeMissingEndTime
                    Case -202 : GoTo RateTypeMissingComments
                    Case -309 : GoTo AssignedTitleNotFound
                    Case -310 : GoTo AssignedTitleRateSheetNotFound
                    Case -311 : GoTo AssignedTitleNotOnUser
                    Case -1 : GoTo RateTypeClientWithoutRate
                    Case -2 : GoTo RateTypeProjectWithoutRate
                    Case -3 : GoTo RateTypeProjectUserWithoutRate
                    Case -4 : GoTo RateTypeUserServiceWithoutService
                    Case -5 : GoTo RateTypeProjectRateSheetWithoutService
                    Case -6 : GoTo RateTypeProjectTaskWithoutService
                    Case -7 : GoTo RateTypeServiceOnTaskWithoutService
                    Case -8 : GoTo RateTypeRatesheetServiceOnTaskWithoutService
                    Case -9 : GoTo ProjectStatusNotCurrent
                    Case -100 : GoTo UserServicesWithoutServices
                    Case Else : GoTo Cleanup1
                End Select
UserServicesWithoutServices:
                'error number 100 relates to no rate being returned for employees without projects that use user services
                appendError("No rate could be found for the Service or a Service was not selected on a time entry without project, and no rate was found for the User.", "row", "", "")
                Continue For

RateTypeMissingStartTime: 'error number 200
                appendError("Missing Start Time on a time entry", "row", "", "")
                Continue For

RateTypeMissingEndTime: 'error number 201
                appendError("Missing End Time on a time entry", "row", "", "")
                Continue For

RateTypeMissingComments: 'error number 202
                appendError("Missing Comments on a time entry", "row", "", "")
                Continue For

AssignedTitleNotFound: 'error number 309
                appendError("The Project " & projectNum & " is set to get the rate from the Title, however no rate was found for the Title, or a Title could not be found.", "row", "", "")
                Continue For

AssignedTitleRateSheetNotFound: 'error number 310
                appendError("The Project " & projectNum & " is set to get the rate from a Title Rate Sheet, however no rate was found for the Title Rate Sheet, or a Title Rate Sheet could not be found.", "row", "", "")
                Continue For

AssignedTitleNotOnUser: 'error number 311
                appendError("The Project is set to get the rate from a Title or Title Rate Sheet, however the user does not have a title.", "row", "", "")
                Continue For

RateTypeClientWithoutRate: 'error number 1
                appendError("The Project " & projectNum & " is set to get the rate from the Client, however no rate was found for the Client.", "row", "", "")
                Continue For

RateTypeProjectWithoutRate: 'error number 2
                appendError("The Project " & projectNum & "  is set to get the rate from the Project, however no rate was found for the Project.", "row", "", "")
                Continue For

RateTypeProjectUserWithoutRate: 'error number 3
                appendError("The Project " & projectNum & "  is set to get the rate from the Project/User, however no rate was found for the Project/User.", "row", "", "")
                Continue For

RateTypeUserServiceWithoutService: 'error number 4
                appendError("The Project " & projectNum & "  is set to get the rate from the Service, however no rate was found for the Service, or a Service was not selected.", "row", "", "")
                Continue For

RateTypeProjectRateSheetWithoutService: 'error number 5
                appendError("There is no rate sheet specified for the project " & projectNum & ", or a Service was not selected.", "row", "", "")
                Continue For

RateTypeProjectTaskWithoutService: 'error number 6
                appendError("There is no task specified for the project " & projectNum & ", or a Service was not selected.", "row", "", "")
                Continue For

RateTypeServiceOnTaskWithoutService: 'error number 7
                appendError("The Project " & projectNum & "  is set to get the rate from the Service on Task, however no rate was found for the Service, or a Service was not selected.", "row", "", "")
                Continue For

RateTypeRatesheetServiceOnTaskWithoutService: 'error number 8
                appendError("The Project " & projectNum & "  is set to get the rate from the Rate Sheet - Get Service on Task, however no rate was found for the Service, or a Service was not selected.", "row", "", "")
                Continue For

ProjectStatusNotCurrent: 'error number 9
                appendError("The Project " & projectNum & "  is set to a status that is not currently allowing time entries", "row", "", "")
                Continue For

' Same catch-all as copyWeek: unlisted negative codes get the generic message, and positive ones
' get none.
Cleanup1:
                'cleanup, set any left over error numbers to 'timeEntryCouldNotBeSaved'
                If errorNum < 0 Then appendError("A time entry could not be saved, an error number " & errorNum & " occurred", "row", "", "")
            Next

            If Not errorsExist Then

                '2) If there are no errors then save all of the records to the db
                d.RemoveParameters(False)
                Dim timeSheets As Array = getArrayFromDataTable(d.ExecuteDataTable(CommandType.Text, "SELECT DISTINCT TimeSheetKey FROM #tTime"), False)
                For Each ts As ASObject In timeSheets
                    Dim origKey As Long = u.OverrideBlank(ts("TimeSheetKey"), 0L, "")

                    d.RemoveParameters(False)
                    d.AddParameter("@CopyTimeSheetKey", SqlDbType.Int, origKey)
                    d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
                    d.AddParameter("@UserKey", SqlDbType.Int, userKey)
                    d.AddParameter("@StartDate", SqlDbType.SmallDateTime, copyToDate)
                    ' StartDate and EndDate are both copyToDate, so the new sheet spans that
                    ' single day.
                    d.AddParameter("@EndDate", SqlDbType.SmallDateTime, copyToDate)
                    d.AddParameter("@DateCreated", SqlDbType.SmallDateTime, Now.ToUniversalTime)
                    d.AddParameter("@MultipleTimeSheetKeys", 1, 0, 0)
                    d.AddIdentity("@oIdentity")
                    d.ExecNonQuery("sptTimeSheetCopy")
                Next
                ' Unlike copyWeek, newDate echoes copyToDate exactly as sent, because no alignment
                ' took place.
                response.Item("newDate") = copyToDate
            End If
            ' Restored before returning; by this point any copied sheets have already been saved.
            d.AutoCloseConnection = True
            Return setResponse()

        End Function

    End Class

End Namespace
