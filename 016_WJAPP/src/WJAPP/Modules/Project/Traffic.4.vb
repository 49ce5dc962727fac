' Serves staff-schedule requests from a remote client. It loads task-user assignments with their
' hour buckets for a date range, builds day or week grid column descriptors, and saves edits to
' one assignment. Each public function starts with initRequest, writes its results into the shared
' data collection and returns setResponse. getSelectedBuckets turns off AutoCloseConnection so the
' #temp tables it creates last across its later statements, and turns it back on at the end.
' getGridCols relies on calcPeriodStartDate, calcPeriodEndDate and getDayDataField to align
' columns to Monday-started weeks and name each slot.
Imports System.Transactions
Imports WJAPP
Imports AuthorizeNet
Imports nsoftware.IPWorks
Imports System.Linq
Imports System.Data
Imports System.Data.SqlClient
Imports System.Math
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports System.Web
Imports System.Web.HttpContext

Namespace WJAPP.Modules.Project

Partial Public Class Traffic
	Inherits GALTEVIO.Framework.RemoteObjectHandler


	''' <summary>
	''' Reorders the caller's ArrayList in place with a DateComparer.
	''' </summary>
	Private Sub sortEventsByDate(ByRef al As ArrayList)
		al.Sort(New DateComparer())
	End Sub


	''' <summary>
	''' Fills #taskUserKeys from the pipe-delimited keys and runs the staff-schedule procedure. It
	''' recalculates buckets for the tasks that procedure returns, then re-reads the bucket rows.
	''' For retainer projects it overwrites hours with adjusted values, then returns the task users
	''' and buckets to the client.
	''' </summary>
	Function getSelectedBuckets(ByVal request As ASObject) As ASObject
		If Not initRequest(request, True, False) Then Return response
		Dim r As New GALTEVIO.Framework.Rights(userKey, companyKey, True)
		r.loadPreferences(companyKey, "")


		Dim startDate As String = ""
		Dim endDate As String = ""
		Dim aKeys As String
		Dim arr As Array
		Dim sql As String
		Dim ds As DataSet
		Dim i As Integer
		Dim keyList As String = ""

		startDate = parms("startDate")
		endDate = parms("endDate")
		aKeys = OverrideBlank(parms("taskUserKeys"), "")
		' Sends the client's updateSchedule flag back unchanged in the response.
		data.Add("updateSchedule", parms("updateSchedule"))
		' Temp tables last only while their connection stays open, so the connection must not
		' close between the CREATE, the INSERTs and the procedure call.
		db.AutoCloseConnection = False
		db.RemoveParameters(False)

		sql = "create table #taskUserKeys (TaskUserKey int null)"
		db.ExecNonQuery(CommandType.Text, sql, True)
		If Len(aKeys) > 0 Then
			' Normalizes delimiters before splitting. For example, "12||15|" becomes "12|15|" and
			' then "12,15,", which splits into "12", "15" and a blank entry that the length check
			' skips.
			aKeys = Replace(Replace(aKeys, "||", "|"), "|", ",")
			arr = aKeys.Split(",")
			For i = 0 To arr.Length - 1
				If OverrideBlank(arr(i)).Length > 0 Then
					sql = "insert #taskUserKeys (TaskUserKey) "
					sql &= " values (" & OverrideBlank(arr(i), 0L, "") & ") "
					db.ExecNonQuery(CommandType.Text, sql, True)
					' keyList collects the same keys as a comma list for the IN clause of the
					' later vTaskUserHour query.
					If keyList.Length > 0 Then keyList &= ","
					keyList &= OverrideBlank(arr(i), 0L, "").ToString
				End If
			Next
		End If
		db.RemoveParameters(False)
		db.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
		db.AddParameter("@StartDate", SqlDbType.DateTime, startDate)
		db.AddParameter("@EndDate", SqlDbType.DateTime, endDate)
		' The result is read by index: table 0 is task users, 1 is tasks to recalculate, 2 is
		' bucket rows and 3 is passed to loadForAssignmentFromList.
		ds = db.ExecuteDataset("spTrafficStaffScheduleGetTaskUsers")

		If db.Populated Then
			' dv starts as the procedure's bucket rows and is replaced by a fresh query only if
			' any tasks were recalculated.
			Dim dv As DataView = ds.Tables(2).DefaultView
			Dim app As String = OverrideBlank(parms("application"))
			If app.Length = 0 Then
				Throw New Exception("Application parameter not set")
			End If

			Dim dtTaskUser As DataTable = ds.Tables(0)
			Dim hashAllTasks As New Hashtable()
			'for every task update buckets calculation
			'to ensure buckets are updated before populating trafficBuckets
			Dim dtGettingTask As DataTable = ds.Tables(1)
			Dim ticksAll As Long
			Dim tuh As New TaskUserHour(app, companyKey, userKey, "", Nothing)
			ticksAll = 0
			If dtGettingTask.Rows.Count > 0 Then
				' With batch saving on, each recalcBuckets call defers its writes, and the single
				' saveBatch call after the loop stores them all.
				tuh.useBatchSave = True
				For Each dr As DataRow In dtGettingTask.Rows
					Dim taskKey As String = OverrideBlank(dr("TaskKey"), 0L, "").ToString
					Dim started, ended As DateTime
					started = Now
					Try
						' An exception for one task is only written to debug output, so the
						' remaining tasks are still recalculated.
						tuh.recalcBuckets(CLng(taskKey), True, Nothing)
					Catch ex As Exception
						System.Diagnostics.Debug.WriteLine(ex.Message + " " + ex.StackTrace)
					End Try
					ended = Now
					' A tick is 100 nanoseconds, so dividing by 10,000,000 gives seconds; for
					' example, 25,000,000 ticks prints 2.5.
					System.Diagnostics.Debug.WriteLine("Task:" + taskKey + " " + ((ended.Ticks - started.Ticks) / (10000 * 1000)).ToString)
				Next
				tuh.saveBatch()
				db.RemoveParameters(False)
				' Re-reads buckets after recalculation. Retainer-project rows are kept whatever
				' their date, and other rows only when BucketStart falls in the requested range
				' widened by seven days on each side.
				dv = db.ExecuteDataView(CommandType.Text, "SELECT	v.*, p.Retainer, p.RetainerKey FROM vTaskUserHour v INNER JOIN tProject p (nolock) ON v.ProjectKey = p.ProjectKey WHERE TaskUserKey IN (" & keyList & ") AND (p.Retainer = 1 OR " & getSQLDateRange(DateAdd(DateInterval.Day, -7, CDate(parms("startDate"))), DateAdd(DateInterval.Day, 7, CDate(parms("endDate"))), "BucketStart", False) & ")")
			End If
			'need to force these over saved dates so that database values which may have already been updated
			'when they were saved are converted to the proper list values
			Dim hashRetainerTasks As ASObject = New ASObject()
			dv.RowFilter = "Retainer = 1"
			If dv.Count > 0 Then
				' The retainer procedure is queried from the Monday on or before today, not from
				' the requested startDate.
				Dim dtMonday As Date = TaskUserHour.getPreviousMonday(Today)
				For Each drv As DataRowView In dv
					' Keying by RetainerKey makes the hashtable a set, so each retainer is
					' inserted once even when many bucket rows share it.
					hashRetainerTasks(OverrideNull(drv("RetainerKey"), 0L).ToString) = True
				Next
				sql = "CREATE TABLE #RetainerKeys(RetainerKey int NULL)"
				db.AutoCloseConnection = False
				db.RemoveParameters(False)
				db.ExecNonQuery(CommandType.Text, sql, True)
				Dim enumer As IDictionaryEnumerator = hashRetainerTasks.GetEnumerator()
				While enumer.MoveNext
					Dim de As DictionaryEntry = enumer.Current
					db.ExecNonQuery(CommandType.Text, "INSERT #RetainerKeys (RetainerKey) VALUES (" & de.Key & ")", True)
				End While

				db.RemoveParameters(False)
				db.AddParameter("@StartDate", dtMonday, 0, 0)
				' Table 0 holds adjusted hours per retainer bucket, and table 1 holds total
				' adjusted hours per task user.
				Dim retainerData As DataSet = db.ExecuteDataset("sptTaskUserHourGetForRetainerList")
				Dim dtRetainer As DataTable = retainerData.Tables(0)
				Dim dtRetainerScheds As DataTable = retainerData.Tables(1)
				Dim taskKey As String
				Dim rFilter As String
				For Each drv As DataRowView In dv
					taskKey = OverrideNull(drv("TaskUserKey"), 0L).ToString
					drv.BeginEdit()
					Try
						' Matches on retainer, bucket start, user and service. If no row matches,
						' or the filter throws, the bucket keeps its existing Hours.
						rFilter = "RetainerKey = " + OverrideNull(drv("RetainerKey"), 0L).ToString + " And BucketStart = '" & drv("BucketStart") & "' AND UserKey = " & OverrideNull(drv("UserKey"), 0L).ToString & " AND ServiceKey = " & OverrideNull(drv("ServiceKey"), 0L).ToString
						Dim drs As DataRow() = dtRetainer.Select(rFilter)
						If drs.Length > 0 Then
							Dim dr As DataRow = drs(0)
							If Not dr Is Nothing Then
								drv("Hours") = OverrideNull(dr("AdjustedHours"), 0.0, 2)
							End If
						End If
					Catch ex As Exception
					End Try
					drv.EndEdit()
				Next
				' Replaces each matching task user's Hours in table 0 with the retainer total, so
				' the task list agrees with the adjusted buckets.
				For Each dr As DataRow In dtRetainerScheds.Rows
					Dim taskUserKey As Long = OverrideNull(dr("TaskUserKey"), 0L)
					Dim drs As DataRow() = dtTaskUser.Select("TaskUserKey = " & CStr(taskUserKey))
					If drs.Length > 0 Then
						Dim dr2 As DataRow = drs(0)
						If Not dr2 Is Nothing Then
							Try
								dr2.BeginEdit()
								dr2("Hours") = OverrideNull(dr("TotalAdjustedHours"), 0.0, 2)
								dr2.EndEdit()
							Catch ex As Exception

							End Try
						End If
					End If
				Next
			End If
			' Clears the retainer filter so the following steps see every bucket row again.
			dv.RowFilter = ""
			Dim workingBuckets As New ASObject
			workingBuckets("rows") = getArrayFromDataTable(dtTaskUser, False)
			data.Add("trafficTasks", workingBuckets)
			GALTEVIO.Framework.TaskUserHour.loadForAssignmentFromList(companyKey, workingBuckets("rows"), dv, ds.Tables(3).DefaultView, startDate, Date.MinValue)
			' Returns the whole underlying table, not the filtered view, as trafficBuckets.
			data.Item("trafficBuckets") = dv.Table
		End If

		db.AutoCloseConnection = True

		Return setResponse()
	End Function
	''' <summary>
	''' Builds one column descriptor per grid slot. In day mode it makes one column per day,
	''' starting at the Monday on or before startDate, and each column carries its week's range as a
	''' header label. In week mode it makes one column per Monday-to-Sunday week.
	''' </summary>
	Private Function getGridCols(ByVal startDate As Date, ByVal endDate As Date, ByVal getDayCols As Boolean, ByVal r As GALTEVIO.Framework.Rights) As Array
		Dim periods As Integer = 16

		Dim days As Integer
		Dim cols As New ArrayList()
		Dim currentDate As Date
		Dim currentEndDate As Date
		Dim col As ASObject
		Dim i As Integer
		Dim dataField As String
		Dim adjPeriods As Integer
		Dim shortDateFormat As String = r.shortDayMonthFormat
		Dim minHoursWeeklyField As String = "HoursWeekly"
		Dim minDayHoursField As String
		If getDayCols Then
			Dim offset As Integer = 0
			Dim periodStartDate As Date = calcPeriodStartDate(StartDate, 0)
			Dim periodEndDate As Date = calcPeriodEndDate(periodStartDate)
			Dim adjEndDate As Date
			minDayHoursField = ""
			' Counts days inclusive, then adds the days back to Monday. For example, a Wednesday
			' start and a Tuesday end six days later give 7, plus an offset of 2, which is 9
			' columns from the earlier Monday. A Sunday start adds 6.
			adjPeriods = DateDiff(DateInterval.DayOfYear, startDate, endDate, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
			adjPeriods += 1
			If startDate.DayOfWeek <> DayOfWeek.Monday Then
				If startDate.DayOfWeek > DayOfWeek.Monday Then
					offset = startDate.DayOfWeek - 1
				Else
					offset = 6
				End If
				adjPeriods += offset
			End If
			adjEndDate = New Date(2015, 1, 1)
			For i = 0 To adjPeriods - 1
				col = New ASObject
				currentDate = calcPeriodStartDate(StartDate, i, True)
				' The loop moves one day at a time, so days turns negative first on the next
				' Monday, which then starts the new header week.
				days = DateDiff(DateInterval.Day, currentDate, periodEndDate, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
				If days < 0 Then
					periodStartDate = currentDate
					periodEndDate = calcPeriodEndDate(periodStartDate)
				End If
				If currentDate.DayOfWeek = DayOfWeek.Monday Then minDayHoursField = "HoursMonday"
				If currentDate.DayOfWeek = DayOfWeek.Tuesday Then minDayHoursField = "HoursTuesday"
				If currentDate.DayOfWeek = DayOfWeek.Wednesday Then minDayHoursField = "HoursWednesday"
				If currentDate.DayOfWeek = DayOfWeek.Thursday Then minDayHoursField = "HoursThursday"
				If currentDate.DayOfWeek = DayOfWeek.Friday Then minDayHoursField = "HoursFriday"
				If currentDate.DayOfWeek = DayOfWeek.Saturday Then minDayHoursField = "HoursSaturday"
				If currentDate.DayOfWeek = DayOfWeek.Sunday Then minDayHoursField = "HoursSunday"
				dataField = "Slot_" & getDayDataField(currentDate)
				col("startDate") = currentDate
				col("endDate") = currentDate
				col("dataField") = dataField
				col("monthData") = currentDate.Month
				col("labelData") = currentDate.Day.ToString
				col("labelHeaderData") = periodStartDate.Month.ToString & "/" & periodStartDate.Day.ToString & " - " & periodEndDate.Month.ToString & "/" & periodEndDate.Day.ToString
				' This formatted label, in the user's short day/month format, replaces the one set
				' on the line above.
				col("labelHeaderData") = Format(periodStartDate, shortDateFormat) & " - " & Format(periodEndDate, shortDateFormat)
				col("adjPeriods") = adjPeriods
				col("minDayHoursField") = minDayHoursField
				col("minHoursWeeklyField") = minHoursWeeklyField
				cols.Add(col)
			Next
		Else
			' Counts the Sundays after startDate up to and including endDate, and adds one when
			' endDate is not a Sunday. For example, a Monday start and a Sunday end thirteen days
			' later give 2 full-week columns.
			adjPeriods = DateDiff(DateInterval.WeekOfYear, StartDate, EndDate, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
			If EndDate.DayOfWeek <> DayOfWeek.Sunday Then
				adjPeriods += 1
			End If

			For i = 0 To adjPeriods - 1
				col = New ASObject
				currentDate = calcPeriodStartDate(StartDate, i)
				currentEndDate = calcPeriodEndDate(currentDate)
				dataField = "Slot_" & getDayDataField(currentDate)

				col("startDate") = currentDate
				col("endDate") = currentEndDate
				col("dataField") = dataField
				col("monthData") = currentDate.Month
				col("labelData") = currentDate.Month.ToString & "/" & currentDate.Day.ToString & " - " & currentEndDate.Month.ToString & "/" & currentEndDate.Day.ToString
				col("labelData") = Format(currentDate, shortDateFormat) & " - " & Format(currentEndDate, shortDateFormat)
				col("adjPeriods") = adjPeriods
				col("minHoursWeeklyField") = minHoursWeeklyField
				cols.Add(col)
			Next

			' Adds one more week column when the last computed week still ends before EndDate.
			If currentEndDate < EndDate Then
				col = New ASObject
				currentDate = calcPeriodStartDate(StartDate, adjPeriods)
				currentEndDate = calcPeriodEndDate(currentDate)
				dataField = "Slot_" & getDayDataField(currentDate)

				col("startDate") = currentDate
				col("endDate") = currentEndDate
				col("dataField") = dataField
				col("monthData") = currentDate.Month
				col("labelData") = currentDate.Month.ToString & "/" & currentDate.Day.ToString & " - " & currentEndDate.Month.ToString & "/" & currentEndDate.Day.ToString
				col("labelData") = Format(currentDate, shortDateFormat) & " - " & Format(currentEndDate, shortDateFormat)
				col("adjPeriods") = adjPeriods
				col("minHoursWeeklyField") = minHoursWeeklyField
				cols.Add(col)
			End If
		End If

		Return cols.ToArray
	End Function
	''' <summary>
	''' Returns one object per calendar day, with both ends included. Equal dates give one entry,
	''' and an end before the start gives none.
	''' </summary>
	Private Function getStaffScheduleDays(ByVal startDate As Date, ByVal endDate As Date) As Array
		Dim days As Integer = DateDiff(DateInterval.Day, startDate, endDate) + 1
		Dim cols As New ArrayList()
		Dim currentDate As Date
		Dim i As Integer
		Dim col As ASObject

		For i = 0 To days - 1
			col = New ASObject
			currentDate = DateAdd(DateInterval.Day, i, startDate)
			col("Day") = currentDate
			cols.Add(col)
		Next

		Return cols.ToArray
	End Function
	''' <summary>
	''' Moves startDate back to the Monday on or before it, with Sunday going back six days. It then
	''' adds period days in day mode or period weeks otherwise. For example, a Thursday with period
	''' 2 in week mode gives the Monday two weeks after that Thursday's Monday.
	''' </summary>
	Private Function calcPeriodStartDate(ByVal startDate As Date, Optional ByVal period As Integer = 0, Optional ByVal getDayCols As Boolean = False) As Date
		Dim offset As Integer

		If getDayCols Then
			If startDate.DayOfWeek > DayOfWeek.Monday Then
				offset = 0 - startDate.DayOfWeek + 1
			ElseIf startDate.DayOfWeek = DayOfWeek.Monday Then
				offset = 0
			Else
				offset = -6
			End If
			Return DateAdd(DateInterval.Day, offset + period, startDate)
		Else
			If startDate.DayOfWeek > DayOfWeek.Monday Then
				offset = 0 - startDate.DayOfWeek + 1
			ElseIf startDate.DayOfWeek = DayOfWeek.Monday Then
				offset = 0
			Else
				offset = -6
			End If
			Return DateAdd(DateInterval.Day, offset + (period * 7), startDate)
		End If
	End Function
	''' <summary>
	''' Adds six days, so a Monday passed in returns the Sunday that ends the same week.
	''' </summary>
	Private Function calcPeriodEndDate(ByVal endDate As Date) As Date
		Return DateAdd(DateInterval.Day, 6, endDate)
	End Function

	''' <summary>
	''' Builds the slot key as the four-digit year, two-digit month and day, then "0000". For
	''' example, month 3 and day 5 give year followed by "03050000".
	''' </summary>
	Private Function getDayDataField(ByVal currentDate As Date) As String
		Return currentDate.Year.ToString() + padZero(currentDate.Month) + padZero(currentDate.Day) + "0000"
	End Function
	Private Function padZero(ByVal val As Short) As String
		If val < 10 Then
			Return "0" + val.ToString()
		Else
			Return val.ToString()
		End If
	End Function

	''' <summary>
	''' Package setup runs only until the loaded flag is set, while blockout days are reloaded on
	''' every call.
	''' </summary>
	Function initStaffScheduleDetail(ByVal request As ASObject) As ASObject
		If Not initRequest(request, True, False) Then Return response
		Dim moduleAbbrs As String = "adminUserSettings,prjedittasks"
		Dim componentAbbrs As String = ""
		If Not loaded("loaded") Then
			packageSetup(data, "", moduleAbbrs, componentAbbrs, "staffScheduleWeekDetail", "")
		End If
		data("blockoutDays") = TaskUserHour.getBlockoutDays(companyKey, userKey)
		Return setResponse()
	End Function

	Function getStaffDetailReassignData(ByVal request As ASObject) As ASObject
		If Not initRequest(request, True, False) Then Return response
		Dim dt As DataTable
		db.RemoveParameters(False)
		db.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
		dt = db.ExecuteDataTable("sptServiceGetCompanyList")
		Me.addTable(dt, "companyServices", "")
		db.RemoveParameters(False)
		db.AddParameter("@List", "tUser", 0, 0)
		db.AddParameter("@CheckTime", DBNull.Value, 0, 0)
		db.AddParameter("@CompanyKey", companyKey, 0, 0)
		db.AddParameter("@UserKey", userKey, 0, 0)
		dt = db.ExecuteDataTable("spInitLoad")
		Me.addTable(dt, "employeeList", "")
		Return setResponse()

	End Function

	''' <summary>
	''' Updates a single task-user row and then saves its bucket slots through TaskUserHour. It then
	''' runs the bucket-count procedure for the project. Nothing is written when ProjectKey is
	''' missing or 0, and access to both the project and the task user is checked first.
	''' </summary>
	Function updateStaffScheduleDetail(ByVal request As ASObject) As ASObject
		If Not initRequest(request, True, False) Then Return response
		Dim app As String = OverrideBlank(parms("application"))
		If app.Length = 0 Then
			Throw New Exception("Application parameter not set")
		End If
		Dim obj As ASObject = parms("detailItem")
		If Not obj Is Nothing Then
			Dim dateChanged As Boolean = DBBool(OverrideBlank(obj("DateChanged"), 0L, ""))
			Dim descriptionChanged As Boolean = DBBool(OverrideBlank(obj("DescriptionChanged"), 0L, ""))
			Dim projKey As Long = OverrideBlank(obj("ProjectKey"), 0L, "")
			If projKey > 0 Then
				If Not checkAccess("tProject", projKey, "", True, False, False, "") Then
					Return setResponseAccessDenied()
				End If
				If Not checkAccess("tTaskUser", OverrideBlank(obj("TaskUserKey"), 0L, ""), "", True, False, False, "") Then
					Return setResponseAccessDenied()
				End If
				Dim sql As String
				sql = "UPDATE tTaskUser SET Hours = "
				sql &= OverrideBlank(obj("Hours"), 0.0, "", 2).ToString
				sql &= ", PercComp = "
				sql &= OverrideBlank(obj("PercComp"), 0.0, "", 2).ToString
				sql &= ", ManualAdjustment = "
				sql &= OverrideBlank(obj("ManualAdjustment"), 0L, "").ToString
				' Date columns change only when the client set DateChanged. A value that is not a
				' date clears the column to NULL instead of binding a parameter.
				If dateChanged Then
					If IsDate(obj("APlanStart")) Then
						sql &= ", APlanStart = @APlanStart"
					Else
						sql &= ", APlanStart = NULL"
					End If
					If IsDate(obj("APlanComplete")) Then
						sql &= ", APlanComplete = @APlanComplete"
					Else
						sql &= ", APlanComplete = NULL"
					End If
				End If
				If descriptionChanged Then
					sql &= ", ADescription = @ADescription"
				End If
				sql &= " WHERE TaskUserKey = " & OverrideBlank(obj("TaskUserKey"), 0L, "").ToString
				db.RemoveParameters(False)
				' These conditions must match the ones used when building the SQL text, so that
				' every @ placeholder has a parameter and no extra ones are added.
				If dateChanged Then
					If IsDate(obj("APlanStart")) Then
						db.AddParameter("@APlanStart", CStr(obj("APlanStart")), 0, 0)
					End If
					If IsDate(obj("APlanComplete")) Then
						db.AddParameter("@APlanComplete", CStr(obj("APlanComplete")), 0, 0)
					End If
				End If
				If descriptionChanged Then
					db.AddParameter("@ADescription", OverrideBlank(obj("ADescription")), 0, 0)
				End If

				db.ExecNonQuery(CommandType.Text, sql, True)

				Dim bucketSlots As Array = CType(obj("buckets"), Array)
				' The buckets are saved after the tTaskUser row has been updated. The verify
				' procedure runs last, once the bucket rows exist.
				Dim tuh As New TaskUserHour(app, obj, bucketSlots, companyKey, userKey)
				tuh.save(Nothing, CType(obj("updatedIndexList"), ASObject))
				db.RemoveParameters(False)
				db.AddParameter("@ProjectKey", projKey, 0, 0)
				db.ExecNonQuery("sptTaskUserVerifyBucketCount")
			End If
		End If
		Return setResponse()
	End Function
End Class
End Namespace
