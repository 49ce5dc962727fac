' Works out how many hours each user is committed to per day, from task assignments and calendar
' events, and returns the result as a Double array, DataSets, DataTables or HTML grids; it also
' draws an HTML Gantt chart of a project's tasks. Each public method replaces moDayMgr and loads
' the company's idle days into it, then the user's. It fills mcolUserEvent with per-slot event
' hours from sptCalendarUserTrafficDay, and only then asks TotalHours, TotalHoursFromToday or
' their Detail variants for each day, because those helpers read both fields. The FromToday
' helpers also need moDayMgrProject loaded, and AvailableHours needs LoadMonthAvgAvailableHours to
' have run for the current user. All of this state lives in instance fields, so each public call
' overwrites what the previous call loaded.
#Region "Option Statements"
Option Explicit On
#End Region

#Region "Imports Statements"
Imports System.Data.SqlClient
Imports System.Text
Imports System.Web
Imports GALTEVIO.Framework
#End Region

Namespace Common
	Public Class TrafficMgr

		'**********Class Level Structures, Datasets, Datatables Collections and Variables*******
		Private mdvCalUserTraffic			As DataView
		''' <summary>
		''' Calendar checker for the user being totalled. Each public method replaces it, loads the
		''' company's idle days (flag True) and then the user's (flag False). PersonalDaysOff,
		''' AvailableHours, CalcLaborBudgetAvg and the TotalHours helpers query it, so it must hold
		''' the right user before they run.
		''' </summary>
		Private moDayMgr					As New DayMgr
		''' <summary>
		''' Second calendar object that gets only company idle days. The FromToday helpers call
		''' LoadProjectWorkDays and CalcDuration on it with one task's weekday flags at a time, so
		''' that per-task setup goes here and not onto moDayMgr.
		''' </summary>
		Private moDayMgrProject				As New DayMgr
		Private d							As New DAL
		Private u							As New Utilities
		Private f							As New Functions
		''' <summary>
		''' Maps a user key (boxed Long) to a Double array indexed by slot 1..NumSlots, holding
		''' calendar-event hours per day; element 0 is never written. Lookups also use Long keys,
		''' which matters because a boxed Integer would not match a boxed Long key in a Hashtable.
		''' </summary>
		Private mcolUserEvent				As Hashtable
		''' <summary>
		''' Task tree for DisplayTasks; that method reassigns its RowFilter and Sort several times
		''' while drawing.
		''' </summary>
		Private mdvTasks					As DataView
		''' <summary>
		''' Month number 1..12 mapped to hours. LoadMonthAvgAvailableHours first fills it with
		''' budget totals, then replaces the months inside the window with per-workday averages, and
		''' AvailableHours reads those averages.
		''' </summary>
		Private mhMonthAvgAvailableHours	As Hashtable
		''' <summary>
		''' Prefix for blank.gif and themed images in DisplayTrafficAvailability and
		''' DisplayAvailability; DisplayTasks, GetTaskBarImages and a few other tags write
		''' "../images/" directly.
		''' </summary>
		Public	ImagePath					As String = "../images/"
		'****************************************************************************************

		'****************************************************************************************
		Public Function DisplayTrafficAvailability _
			(ByVal lCompanyKey As Long, _
			 ByVal lUserKey As Long, _
			 ByVal lExcludeProjectKey As Long, _
			 ByVal TodayDate As Date, _
			 ByVal StartDate As Date, _
			 ByVal NumSlots As Long, _
			 ByRef aBlockOutOnSchedule As Object(), _
			 ByRef aDynamicTask As Object()) As System.Array

			' Returns a Double array whose entries 1..NumSlots are one user's projected remaining
			' hours per day, starting at StartDate. It covers saved tasks from spTrafficGetTasks
			' plus the unsaved tasks in aDynamicTask, leaves out lExcludeProjectKey, and adds that
			' day's calendar-event hours.
			Dim dv					As DataView
			Dim dt					As DataTable
			Dim row					As DataRowView
			Dim drNew				As DataRow
			Dim i					As Short
			Dim dtDate				As Date
			Dim sDate				As String
			Dim dteDay				As Integer
			' An upper bound of NumSlots + 1 gives NumSlots + 2 elements, so slots 1..NumSlots can
			' be indexed directly; for example NumSlots 14 gives indices 0..15, and 0 and 15 stay
			' at zero.
			Dim bPersonalDayOff()	As Boolean = New Boolean(CInt(NumSlots + 1)) {}
			Dim dProjectHours()		As Double = New Double(CInt(NumSlots + 1)) {}
			Dim dUserHours()		As Double = New Double(CInt(NumSlots + 1)) {}
			' For example lExcludeProjectKey 0 gives "ProjectKey <> 0". Dynamic tasks carry
			' ProjectKey -1, so they pass this filter unless -1 itself is excluded.
			Dim sProjectFilter		As String = "ProjectKey <> " & lExcludeProjectKey
			Dim lTimeZoneIndex As Long

			'***************************************

			For i = 1 To NumSlots
				' dUserHours is the all-zero template that is cloned for the user in mcolUserEvent
				' below.
				dUserHours(i) = 0
			Next

			' The same blockout array goes to both calendar objects, so the user totals and the
			' project-duration recalculation see the same company idle days.
			moDayMgr = New DayMgr
			moDayMgr.LoadIdleDays(lCompanyKey, True, aBlockOutOnSchedule)

			moDayMgrProject = New DayMgr
			moDayMgrProject.LoadIdleDays(lCompanyKey, True, aBlockOutOnSchedule)

			'Load User Events
			d.RemoveParameters(False)
			' Event hours for this one user over NumSlots days from StartDate; each row is
			' bucketed into a slot below.
			d.AddParameter("@StartDate", SqlDbType.SmallDateTime, StartDate)
			d.AddParameter("@NumDays", SqlDbType.Int, 16, NumSlots, 0, 0)
			d.AddParameter("@UserKey", SqlDbType.Int, 16, lUserKey, 0, 0)
			d.AddParameter("@CompanyKey", SqlDbType.Int, 16, lCompanyKey, 0, 0)
			mdvCalUserTraffic = d.ExecuteDataView("sptCalendarUserTrafficDay")

			' Rebuilt on every call so event hours from an earlier call never leak into this one.
			mcolUserEvent = New Hashtable
			If Not mdvCalUserTraffic Is Nothing Then
				' Clone gives the user a private zero array, so adding hours to it leaves the
				' template untouched.
				If Not mcolUserEvent.ContainsKey(lUserKey) Then mcolUserEvent.Add(lUserKey, dUserHours.Clone)
				For Each row In mdvCalUserTraffic
					' The row's own TimeZoneIndex is used when present; the TimeZoneIndex app
					' setting and TimeZoneType.MountainTime are passed as fallbacks.
					lTimeZoneIndex = u.OverrideNull(row.Item("TimeZoneIndex"), u.OverrideBlank(u.GetAppSetting("TimeZoneIndex"), TimeZoneType.MountainTime, ""))
					dtDate = f.ToLocalTime(CDate(row.Item("EventStart")), lTimeZoneIndex, -1, #1/1/1900#)
					' Going through the short date string drops the time of day, so the DateDiff
					' below measures whole calendar days in local time.
					sDate = dtDate.ToShortDateString
					dtDate = CDate(sDate)
					' Slots are 1-based: an event on StartDate lands in slot 1, and with StartDate
					' 3/1 an event on 3/4 lands in slot 4.
					dteDay = DateDiff(DateInterval.Day, StartDate, dtDate) + 1
					' Events outside the window, such as on the day before StartDate (slot 0), are
					' dropped.
					If dteDay >= 1 And dteDay <= NumSlots Then
						If mcolUserEvent.ContainsKey(lUserKey) Then
							' Hashtable.Item returns the stored array by reference, so this
							' late-bound += changes the array that TotalHoursFromToday later
							' reads.
							mcolUserEvent.Item(lUserKey)(dteDay) += CDbl(u.OverrideNull(row.Item("TotalHours"), 0, 2))
						End If
					End If
				Next
			End If

			' Personal days off are loaded on top of the company calendar before any daily totals
			' are worked out, because PersonalDaysOff and IsWorkDay depend on them.
			moDayMgr.LoadIdleDays(lUserKey, False, aBlockOutOnSchedule)

			d.RemoveParameters(False)
			d.AddParameter("@CompanyKey", SqlDbType.Int, 16, lCompanyKey, 0, 0)
			d.AddParameter("@UserKey", SqlDbType.Int, 16, lUserKey, 0, 0)
			d.AddParameter("@ProjectStatusKey", SqlDbType.Int, -1)
			d.AddParameter("@StartDate", SqlDbType.SmallDateTime, StartDate)
			d.AddParameter("@EndDate", SqlDbType.SmallDateTime, StartDate.AddDays(NumSlots))
			' @ProjectStatusKey -1 is passed, and the end date is NumSlots days after StartDate,
			' one day past the last slot.
			dt = d.ExecuteDataTable("spTrafficGetTasks")

			' Dynamic rows are appended before the view is taken, so the project filter and the
			' per-day totals treat them like saved tasks.
			AddDynamicTasks(dt, aDynamicTask)

			' dv reads the same table that AddDynamicTasks changed, including the new rows.
			dv = dt.DefaultView

			' The helper receives dv.Table.Copy.DefaultView, a fresh view over a copy without this
			' filter, so sProjectFilter is also passed and applied again there.
			dv.RowFilter = sProjectFilter

			For i = 1 To NumSlots
				'IF Day is not available return 0 for all employees
				bPersonalDayOff(i) = moDayMgr.IsPersonalDayOff(DateAdd("d", i - 1, StartDate))
				' Both branches pass the same arguments, so the total for a personal day off comes
				' from the per-task rules inside TotalHoursFromToday. Each call gets its own copy
				' of the table, so filtering and disposing there leave dt intact.
				If bPersonalDayOff(i) = False Then		'Calculating the total project hours
					dProjectHours(i) = TotalHoursFromToday(dv.Table.Copy.DefaultView, TodayDate, DateAdd("d", i - 1, StartDate), lUserKey, i, sProjectFilter)
				Else	'Calculating the side by side totals
					dProjectHours(i) = TotalHoursFromToday(dv.Table.Copy.DefaultView, TodayDate, DateAdd("d", i - 1, StartDate), lUserKey, i, sProjectFilter)
				End If
			Next

			' Index 0 and the last index are 0; callers read 1..NumSlots.
			DisplayTrafficAvailability = dProjectHours

		End Function

		''' <summary>
		''' Appends one row with ProjectKey -1 to dtStaticTask for each element of aDynamicTask;
		''' each element is read late-bound by column name. ActualHours is copied from a saved row
		''' with the same positive TaskKey, and is 0 otherwise.
		''' </summary>
		Private Sub AddDynamicTasks(ByRef dtStaticTask As DataTable, ByRef aDynamicTask As Object())

			Dim drNew				As DataRow
			Dim lTaskKey As Long
			Dim dActualHours As Double

			' The lookup view sits over a copy taken before any rows are added, so matches come
			' only from saved tasks and never from dynamic rows appended earlier in the loop.
			Dim dvStaticTask As DataView = dtStaticTask.Copy.DefaultView

			' An empty aDynamicTask adds nothing.
			For Index As Integer = 0 To aDynamicTask.Length - 1
				drNew = dtStaticTask.NewRow
				' -1 marks rows that did not come from the database. DayUserTrafficAvailability's
				' "ProjectKey = -1" filter depends on this value.
				drNew.Item("ProjectKey") = -1
				drNew.Item("TaskKey") = aDynamicTask(Index)("TaskKey")
				drNew.Item("PlanStart") = aDynamicTask(Index)("PlanStart")
				drNew.Item("PlanComplete") = aDynamicTask(Index)("PlanComplete")
				drNew.Item("PlanDuration") = aDynamicTask(Index)("PlanDuration")
				drNew.Item("Hours") = aDynamicTask(Index)("Hours")
				drNew.Item("WorkAnyDay") = aDynamicTask(Index)("WorkAnyDay")
				drNew.Item("WorkSun") = aDynamicTask(Index)("WorkSun")
				drNew.Item("WorkMon") = aDynamicTask(Index)("WorkMon")
				drNew.Item("WorkTue") = aDynamicTask(Index)("WorkTue")
				drNew.Item("WorkWed") = aDynamicTask(Index)("WorkWed")
				drNew.Item("WorkThur") = aDynamicTask(Index)("WorkThur")
				drNew.Item("WorkFri") = aDynamicTask(Index)("WorkFri")
				drNew.Item("WorkSat") = aDynamicTask(Index)("WorkSat")
				drNew.Item("WorkSun") = aDynamicTask(Index)("WorkSun")
				drNew.Item("PercComp") = aDynamicTask(Index)("PercComp")

				' Defaults to 0 and is overwritten only when a saved row with the same TaskKey is
				' found.
				drNew.Item("ActualHours") = 0

				' For example TaskID "T1" and TaskName "Design" give "T1 - Design"; an empty
				' TaskID gives just "Design".
				If Len(aDynamicTask(Index)("TaskID")) = 0 Then
					drNew.Item("formattedName") = aDynamicTask(Index)("TaskName")
				Else
					drNew.Item("formattedName") = aDynamicTask(Index)("TaskID") + " - " + aDynamicTask(Index)("TaskName")
				End If
				drNew.Item("ProjectFullName") = aDynamicTask(Index)("ProjectNumber") + " - " + aDynamicTask(Index)("ProjectName")

				' A TaskKey of 0 or less has no saved counterpart, so its ActualHours stays 0.
				lTaskKey = CLng(aDynamicTask(Index)("TaskKey"))

				' For example TaskKey 42 gives the filter "TaskKey = 42", and the first match
				' supplies ActualHours.
				If lTaskKey > 0 Then
					dvStaticTask.RowFilter = "TaskKey = " & lTaskKey
					If dvStaticTask.Count > 0 Then
						dActualHours = u.OverrideNull(dvStaticTask(0).Item("ActualHours"), 0, 2)
						drNew.Item("ActualHours") = dActualHours
					End If
				End If
				' Added to the caller's table, which the caller then views and filters.
				dtStaticTask.Rows.Add(drNew)
			Next
		End Sub

		'****************************************************************************************
		Public Function DisplayTrafficAvailability _
			(ByVal lCompanyKey As Long, _
			 ByVal sUserKeys As String, _
			 ByVal lExcludeProjectKey As Long, _
			 ByVal StartDate As Date, _
			 ByVal NumSlots As Long) As DataSet

			'***********Declaration Block*******************************************************
			Dim dv					As DataView
			' Returns a DataSet with one table of UserKey, Day, Hours and PersonalDayOff rows, one
			' per listed user per slot. Hours are whole-plan task hours from
			' spvTaskAssignmentGetList, excluding one project, plus calendar-event hours.
			Dim row					As DataRowView
			Dim i					As Short
			Dim dtDate				As Date
			Dim sDate				As String
			Dim dteDay				As Integer
			' All three arrays are sized NumSlots + 2 so slots 1..NumSlots index directly.
			' dTotalHours is reused for each user and overwritten slot by slot.
			Dim bPersonalDayOff()	As Boolean = New Boolean(CInt(NumSlots + 1)) {}
			Dim dTotalHours()		As Double = New Double(CInt(NumSlots + 1)) {}
			Dim dHours()			As Double = New Double(CInt(NumSlots + 1)) {}
			Dim ds					As New DataSet
			Dim dt					As DataTable
			Dim dr					As DataRow
			Dim sProjectFilter		As String
			Dim lUserKey As Long
			Dim lTimeZoneIndex As Long
			Dim a() As String
			Dim iUser As Integer
			'***********************************************************************************

			sUserKeys = sUserKeys.Replace("|", ",")
			' Pipes and commas both work as separators: "3|7,9" becomes the keys 3, 7 and 9, and
			' the comma form is reused in the IN filter below.
			a = sUserKeys.Split(","c)

			' The exclusion is applied again inside TotalHours for each day.
			sProjectFilter = "ProjectKey <> " & lExcludeProjectKey

			' Output schema: Int64 UserKey and Day (the slot number), Decimal Hours, and Int64
			' PersonalDayOff holding 1 or 0.
			dt = New DataTable
			With dt.Columns
				.Add("UserKey", Type.GetType("System.Int64"))
				.Add("Day", Type.GetType("System.Int64"))
				.Add("Hours", Type.GetType("System.Decimal"))
				.Add("PersonalDayOff", Type.GetType("System.Int64"))
			End With

			For i = 1 To NumSlots
				dHours(i) = 0
			Next

			' Only company idle days go in here; each user's personal days are added inside the
			' user loop below.
			moDayMgr = New DayMgr
			moDayMgr.LoadIdleDays(lCompanyKey, True, 0)

			' An empty sUserKeys still splits into one empty element, so it goes past this check
			' and on to the key loop.
			If a.Length = 0 Then
				ds.Tables.Add(dt)
				Return ds
			End If

			'Load User Events
			d.RemoveParameters(False)
			d.AddParameter("@StartDate", SqlDbType.SmallDateTime, StartDate)
			d.AddParameter("@NumDays", SqlDbType.Int, 16, NumSlots, 0, 0)
			' The user parameter does not carry the requested keys; the RowFilter on the next step
			' limits the events to them.
			d.AddParameter("@UserKey", SqlDbType.Int, 16, u.DBValue(""), 0, 0)
			d.AddParameter("@CompanyKey", SqlDbType.Int, 16, lCompanyKey, 0, 0)
			mdvCalUserTraffic = d.ExecuteDataView("sptCalendarUserTrafficDay")

			'*****************************************************************************************************************************
			mdvCalUserTraffic.RowFilter = "UserKey In (" & sUserKeys & ")"
			mcolUserEvent = New Hashtable
			If Not mdvCalUserTraffic Is Nothing Then
				For iUser = 0 To a.Length - 1
					lUserKey = CLng(a(iUser))
					' Every requested user gets a zero array even with no events, so the
					' ContainsKey test in TotalHours finds them.
					If Not mcolUserEvent.ContainsKey(lUserKey) Then mcolUserEvent.Add(lUserKey, dHours.Clone)
				Next
				' Same local-date bucketing as the single-user overload, but keyed by each row's
				' UserKey.
				For Each row In mdvCalUserTraffic
					lUserKey = CLng(row.Item("UserKey"))
					lTimeZoneIndex = u.OverrideNull(row.Item("TimeZoneIndex"), u.OverrideBlank(u.GetAppSetting("TimeZoneIndex"), TimeZoneType.MountainTime, ""))
					dtDate = f.ToLocalTime(CDate(row.Item("EventStart")), lTimeZoneIndex, -1, #1/1/1900#)
					sDate = dtDate.ToShortDateString
					dtDate = CDate(sDate)
					dteDay = DateDiff(DateInterval.Day, StartDate, dtDate) + 1
					If dteDay >= 1 And dteDay <= NumSlots Then
						If mcolUserEvent.ContainsKey(lUserKey) Then
							mcolUserEvent.Item(lUserKey)(dteDay) += CDbl(u.OverrideNull(row.Item("TotalHours"), 0, 2))
						End If
					End If
				Next
			End If
			'******************************************************************************************************************************

			For iUser = 0 To a.Length - 1
				' Each pass handles one user, and every row it writes carries this key.
				lUserKey = CLng(a(iUser))
				' Loads this user's personal days off before any of their days are totalled.
				moDayMgr.LoadIdleDays(lUserKey, False, 0)

				'load tasks for each unit. Two part join asks for tables task, and taskassignment
				'-Passing project status key as -1 in order to avoid planned and futured projects
				d.RemoveParameters(False)
				d.AddParameter("@UserKey", SqlDbType.Int, lUserKey)
				d.AddParameter("@ProjectStatusKey", SqlDbType.Int, -1)
				d.AddParameter("@EndDate", SqlDbType.SmallDateTime, StartDate.AddDays(NumSlots))
				d.AddParameter("@DateOption", SqlDbType.SmallInt, 16, 2, 0, 0)
				' @DateOption 2 and the end date bound the assignments; no start date is passed,
				' so the per-day filter in TotalHours does the narrowing.
				dv = d.ExecuteDataView("spvTaskAssignmentGetList")

				' As in the first overload, TotalHours receives a copy without this filter and
				' applies sProjectFilter again itself.
				dv.RowFilter = sProjectFilter
				For i = 1 To NumSlots
					'IF Day is not available return 0 for all employees
					bPersonalDayOff(i) = moDayMgr.IsPersonalDayOff(CDate(DateAdd("d", i - 1, StartDate)))
					If bPersonalDayOff(i) = False Then
						' TotalHours spreads each assignment's AssignedHours over its whole plan
						' and then adds this slot's event hours.
						dTotalHours(i) = TotalHours(dv.Table.Copy.DefaultView, CDate(DateAdd("d", i - 1, StartDate)), lUserKey, i, sProjectFilter)
					Else
						dTotalHours(i) = TotalHours(dv.Table.Copy.DefaultView, CDate(DateAdd("d", i - 1, StartDate)), lUserKey, i, sProjectFilter)
					End If
					'Creating a Dtaabase value pair
					dr = dt.NewRow()
					dr.Item("UserKey") = lUserKey
					dr.Item("Day") = i
					dr.Item("Hours") = dTotalHours(i)

					' Stored as 1 or 0 so the Int64 column holds a plain flag.
					If bPersonalDayOff(i) Then
						dr.Item("PersonalDayOff") = 1
					Else
						dr.Item("PersonalDayOff") = 0
					End If
					dt.Rows.Add(dr)
				Next
			Next
			' An empty user list still returns the table with its columns and no rows.
			ds.Tables.Add(dt)
			Return ds

		End Function

		'****************************************************************************************
		Public Function DisplayTrafficAvailability _
			(ByVal lCompanyKey As Long, _
			 ByVal lExcludeProjectKey As Long, _
			 ByVal StartDate As Date, _
			 ByVal NumSlots As Long) As DataSet

			'***********Declaration Block*******************************************************
			Dim dv					As DataView
			' Same output as the key-list overload, but for every user returned by
			' sptUserGetProjectAvailableList for the company.
			Dim row					As DataRowView
			Dim i					As Short
			Dim dtDate				As Date
			Dim sDate				As String
			Dim dteDay				As Integer
			Dim bPersonalDayOff()	As Boolean = New Boolean(CInt(NumSlots + 1)) {}
			Dim dTotalHours()		As Double = New Double(CInt(NumSlots + 1)) {}
			' dHours receives each user's per-slot totals here, while dTotalHours stays all zero
			' and serves as the template cloned into mcolUserEvent.
			Dim dHours()			As Double = New Double(CInt(NumSlots + 1)) {}
			Dim ds					As New DataSet
			Dim dt					As DataTable
			Dim dr					As DataRow
			Dim sProjectFilter		As String
			Dim lUserKey As Long
			Dim lTimeZoneIndex As Long
			Dim dvUsers				As DataView
			'***********************************************************************************

			sProjectFilter = "ProjectKey <> " & lExcludeProjectKey

			' Same four-column schema as the key-list overload.
			dt = New DataTable
			With dt.Columns
				.Add("UserKey", Type.GetType("System.Int64"))
				.Add("Day", Type.GetType("System.Int64"))
				.Add("Hours", Type.GetType("System.Decimal"))
				.Add("PersonalDayOff", Type.GetType("System.Int64"))
			End With

			For i = 1 To NumSlots
				dHours(i) = 0
			Next

			moDayMgr = New DayMgr
			moDayMgr.LoadIdleDays(lCompanyKey, True, 0)

			'Gets all users regardless of access
			d.RemoveParameters(False)
			d.AddParameter("@CompanyKey", lCompanyKey, 0, 0)
			' The company's user list drives both the event hashtable keys and the per-user loop.
			dvUsers = d.ExecuteDataView("sptUserGetProjectAvailableList")

			' When d.Populated is False, the DataSet holds only the empty table.
			If Not d.Populated Then
				ds.Tables.Add(dt)
				Return ds
			End If

			'Load User Events
			d.RemoveParameters(False)
			d.AddParameter("@StartDate", SqlDbType.SmallDateTime, StartDate)
			d.AddParameter("@NumDays", SqlDbType.Int, 16, NumSlots, 0, 0)
			d.AddParameter("@UserKey", SqlDbType.Int, 16, u.DBValue(""), 0, 0)
			d.AddParameter("@CompanyKey", SqlDbType.Int, 16, lCompanyKey, 0, 0)
			' Events for the whole company come back in one result and are keyed by each row's
			' UserKey below.
			mdvCalUserTraffic = d.ExecuteDataView("sptCalendarUserTrafficDay")

			'*****************************************************************************************************************************
			mcolUserEvent = New Hashtable
			If Not mdvCalUserTraffic Is Nothing Then
				For Each row In dvUsers
					lUserKey = CLng(row.Item("UserKey"))
					' dTotalHours has not been written yet at this point, so each clone is a zero
					' array.
					If Not mcolUserEvent.ContainsKey(lUserKey) Then mcolUserEvent.Add(lUserKey, dTotalHours.Clone)
				Next
				For Each row In mdvCalUserTraffic
					lUserKey = CLng(row.Item("UserKey"))
					lTimeZoneIndex = u.OverrideNull(row.Item("TimeZoneIndex"), u.OverrideBlank(u.GetAppSetting("TimeZoneIndex"), TimeZoneType.MountainTime, ""))
					dtDate = f.ToLocalTime(CDate(row.Item("EventStart")), lTimeZoneIndex, -1, #1/1/1900#)
					sDate = dtDate.ToShortDateString
					dtDate = CDate(sDate)
					dteDay = DateDiff(DateInterval.Day, StartDate, dtDate) + 1
					If dteDay >= 1 And dteDay <= NumSlots Then
						If mcolUserEvent.ContainsKey(lUserKey) Then
							mcolUserEvent.Item(lUserKey)(dteDay) += CDbl(u.OverrideNull(row.Item("TotalHours"), 0, 2))
						End If
					End If
				Next
			End If
			'******************************************************************************************************************************


			For Each row In dvUsers
				lUserKey = CLng(row.Item("UserKey"))
				' Personal days off for this user are loaded before their days are totalled.
				moDayMgr.LoadIdleDays(lUserKey, False, 0)

				'load tasks for each unit. Two part join asks for tables task, and taskassignment
				'-Passing project status key as -1 in order to avoid planned and futured projects
				d.RemoveParameters(False)
				d.AddParameter("@UserKey", SqlDbType.Int, lUserKey)
				d.AddParameter("@ProjectStatusKey", SqlDbType.Int, -1)
				d.AddParameter("@EndDate", SqlDbType.SmallDateTime, StartDate.AddDays(NumSlots))
				d.AddParameter("@DateOption", SqlDbType.SmallInt, 16, 2, 0, 0)
				dv = d.ExecuteDataView("spvTaskAssignmentGetList")

				dv.RowFilter = sProjectFilter
				For i = 1 To NumSlots
					'IF Day is not available return 0 for all employees
					bPersonalDayOff(i) = moDayMgr.IsPersonalDayOff(CDate(DateAdd("d", i - 1, StartDate)))
					If bPersonalDayOff(i) = False Then
						' Results go to dHours and straight into the output row, so nothing
						' carries over between users.
						dHours(i) = TotalHours(dv.Table.Copy.DefaultView, CDate(DateAdd("d", i - 1, StartDate)), lUserKey, i, sProjectFilter)
					Else
						dHours(i) = TotalHours(dv.Table.Copy.DefaultView, CDate(DateAdd("d", i - 1, StartDate)), lUserKey, i, sProjectFilter)
					End If
					'Creating a Dtaabase value pair
					dr = dt.NewRow()
					dr.Item("UserKey") = lUserKey
					dr.Item("Day") = i
					dr.Item("Hours") = dHours(i)

					If bPersonalDayOff(i) Then
						dr.Item("PersonalDayOff") = 1
					Else
						dr.Item("PersonalDayOff") = 0
					End If
					' Rows come out grouped by user in dvUsers order, then by slot.
					dt.Rows.Add(dr)
				Next
			Next
			ds.Tables.Add(dt)
			Return ds
		End Function

		'****************************************************************************************
		Public Function DayUserTrafficAvailability _
			(ByVal lCompanyKey As Long, _
			 ByVal lUserKey As Long, _
			 ByVal lExcludeProjectKey As Long, _
			 ByVal CurrSlot As Long, _
			 ByVal StartDate As Date, _
			 ByVal NumSlots As Long) As DataSet

			'***********Declaration Block*******************************************************
			Dim dv					As DataView
			' Returns a DataSet holding TotalHoursDetail's table: the tasks that put hours on day
			' CurrSlot for the user, leaving out lExcludeProjectKey. Calendar events are not
			' included.
			Dim dt					As DataTable
			Dim ds					As New DataSet
			Dim dHours()			As Double = New Double(CInt(NumSlots + 1)) {}
			Dim row					As DataRowView
			Dim i					As Short
			Dim lProjectStatusKey	As Long = -1
			Dim sProjectFilter As String
			'***********************************************************************************


			'DISPLAY THE TASKS FOR THE SELECTED DAY ONLY!

			moDayMgr = New DayMgr
			' Company idle days are loaded first, then the user's personal days on the same
			' object, which is the order every method here uses.
			moDayMgr.LoadIdleDays(lCompanyKey, True, 0)

			'added condition to check against Employee's personal dates off.
			moDayMgr.LoadIdleDays(lUserKey, False, 0)

			d.RemoveParameters(False)
			d.AddParameter("@UserKey", SqlDbType.Int, lUserKey)
			d.AddParameter("@ProjectStatusKey", SqlDbType.Int, lProjectStatusKey)
			d.AddParameter("@EndDate", SqlDbType.SmallDateTime, StartDate.AddDays(NumSlots))
			d.AddParameter("@DateOption", SqlDbType.SmallInt, 16, 2, 0, 0)
			dv = d.ExecuteDataView("spvTaskAssignmentGetList")

			' TotalHoursDetail receives a fresh copy, so the exclusion goes in as a filter
			' argument and not as a RowFilter on dv.
			sProjectFilter = "ProjectKey <> " & lExcludeProjectKey

			' For example CurrSlot 3 with StartDate 3/1 asks about 3/3.
			dt = TotalHoursDetail(dv.Table.Copy.DefaultView, CDate(DateAdd("d", CurrSlot - 1, StartDate)), lUserKey, sProjectFilter)
			ds.Tables.Add(dt)

			Return ds

		End Function

		''' <summary>
		''' Returns a DataSet of the user's events whose local start falls on CurrentDate, with
		''' EventStart and EventEnd converted to local time. Returns Nothing when there are no
		''' results or none fall on that day.
		''' </summary>
		Public Function CalendarUserTrafficAvailability(ByVal lUserKey As Long, ByVal CurrentDate As Date) As DataSet

			Dim dv				As DataView
			Dim row				As DataRowView
			Dim drNew			As DataRow
			Dim dt				As DataTable
			Dim ds				As New DataSet
			Dim lTimeZoneIndex As Long

			' @Date carries the requested day; the rows returned may start on other local days and
			' are screened below.
			d.RemoveParameters(False)
			d.AddParameter("@UserKey", SqlDbType.Int, 16, lUserKey, 0, 0)
			d.AddParameter("@Date", SqlDbType.SmallDateTime, CurrentDate)
			dv = d.ExecuteDataView("sptCalendarUserTrafficDetails")

			' When d.Populated is False, the method returns Nothing without building a table.
			If d.Populated Then
				For Each row In dv
					row.BeginEdit()
					' The row's own TimeZoneIndex is used when present; the TimeZoneIndex app
					' setting and TimeZoneType.MountainTime are passed as fallbacks. The
					' comparison is by short date string, so an event stored late on 3/5 whose
					' converted start reads 3/6 counts as 3/6.
					lTimeZoneIndex = u.OverrideNull(row.Item("TimeZoneIndex"), u.OverrideBlank(u.GetAppSetting("TimeZoneIndex"), TimeZoneType.MountainTime, ""))
					'Multiple TimeZone Code
					If f.ToLocalTime(CDate(row.Item("EventStart")), lTimeZoneIndex, -1, #1/1/1900#).ToShortDateString = CurrentDate.ToShortDateString Then
						' Only rows that match the day get their times converted; rows marked Hide
						' keep their stored values.
						row.Item("EventStart") = f.ToLocalTime(CDate(row.Item("EventStart")), lTimeZoneIndex, -1, #1/1/1900#)
						row.Item("EventEnd") = f.ToLocalTime(CDate(row.Item("EventEnd")), lTimeZoneIndex, -1, #1/1/1900#)
					Else
						' The "Hide = 0" filter below requires the result to have a Hide column
						' that is 0 for rows left unmarked.
						row.Item("Hide") = 1
					End If
					row.EndEdit()
				Next

				dt = New DataTable
				With dt.Columns
					.Add("Subject", Type.GetType("System.String"))
					.Add("Description", Type.GetType("System.String"))
					.Add("Organizer", Type.GetType("System.String"))
					.Add("Duration", Type.GetType("System.Decimal"))
					.Add("EventStart", Type.GetType("System.DateTime"))
					.Add("EventEnd", Type.GetType("System.DateTime"))
					.Add("Hide", Type.GetType("System.Int16"))
				End With
				' Only rows not marked here are copied into the output table.
				dv.RowFilter = "Hide = 0"
				For Each row In dv
					drNew = dt.NewRow
					drNew.Item("Subject") = u.OverrideNull(row.Item("Subject"), "")
					drNew.Item("Description") = u.OverrideNull(row.Item("Description"), "")
					drNew.Item("Organizer") = u.OverrideNull(row.Item("Organizer"), "")
					drNew.Item("Duration") = u.OverrideNull(row.Item("Duration"), "")
					drNew.Item("EventStart") = u.OverrideNull(row.Item("EventStart"), "")
					drNew.Item("EventEnd") = u.OverrideNull(row.Item("EventEnd"), "")
					drNew.Item("Hide") = u.OverrideNull(row.Item("Hide"), 0)
					dt.Rows.Add(drNew)
				Next

				' Nothing, not an empty DataSet, comes back when no event falls on the day, so
				' callers must test for Nothing.
				If dv.Count > 0 Then
					ds.Tables.Add(dt)
					Return ds
				Else
					Return Nothing
				End If
			Else
				Return Nothing
			End If

		End Function

		'****************************************************************************************
		Public Function CalendarUserTrafficAvailability(ByVal lUserKey As Long, ByVal StartDate As Date, ByVal NumDays As Integer) As DataTable
			' Returns a DataTable of the user's events whose local start lies in StartDate through
			' StartDate + NumDays − 1, each tagged Type "Calendar". Returns Nothing when there are
			' no results or none fall in range.
			Dim dv				As DataView
			Dim row				As DataRowView
			Dim drNew			As DataRow
			Dim dt				As DataTable
			Dim lTimeZoneIndex As Long
			Dim dtLocal			As Date
			' The range is inclusive: NumDays 7 from 3/1 gives an end of 3/7, and NumDays 1 gives
			' StartDate itself.
			Dim dtEnd			As Date = DateAdd(DateInterval.Day, NumDays - 1, StartDate)

			d.RemoveParameters(False)
			d.AddParameter("@StartDate", SqlDbType.SmallDateTime, StartDate)
			d.AddParameter("@NumDays", SqlDbType.Int, 16, NumDays, 0, 0)
			d.AddParameter("@UserKey", SqlDbType.Int, 16, lUserKey, 0, 0)
			' No company is passed, so the user key alone selects the events.
			d.AddParameter("@CompanyKey", SqlDbType.Int, 16, DBNull.Value, 0, 0)
			dv = d.ExecuteDataView("sptCalendarUserTrafficDay")

			If d.Populated Then
				For Each row In dv
					row.BeginEdit()
					lTimeZoneIndex = u.OverrideNull(row.Item("TimeZoneIndex"), u.OverrideBlank(u.GetAppSetting("TimeZoneIndex"), TimeZoneType.MountainTime, ""))
					dtLocal = f.ToLocalTime(CDate(row.Item("EventStart")), lTimeZoneIndex, -1, #1/1/1900#)
					' DateDiff(local, StartDate) <= 0 means the event starts on or after
					' StartDate, and DateDiff(local, dtEnd) >= 0 means on or before the end; rows
					' inside the range are left as they are, rows outside are marked Hide.
					If DateDiff(DateInterval.Day, dtLocal, StartDate) <= 0 And DateDiff(DateInterval.Day, dtLocal, dtEnd) >= 0 Then
					Else
						row.Item("Hide") = 1
					End If
					row.EndEdit()
				Next

				' Unlike the single-day overload, EventStart and EventEnd are copied as returned;
				' the local time is used only for the range test.
				dt = New DataTable
				With dt.Columns
					.Add("Type", Type.GetType("System.String"))
					.Add("Subject", Type.GetType("System.String"))
					.Add("Organizer", Type.GetType("System.String"))
					.Add("TotalHours", Type.GetType("System.Decimal"))
					.Add("EventStart", Type.GetType("System.DateTime"))
					.Add("EventEnd", Type.GetType("System.DateTime"))
					.Add("Hide", Type.GetType("System.Int16"))
				End With
				dv.RowFilter = "Hide = 0"
				For Each row In dv
					drNew = dt.NewRow
					' "Calendar" here and "Task" in TotalHoursFromTodayDetail tell event rows from
					' task rows in a Type column.
					drNew.Item("Type") = "Calendar"
					drNew.Item("Subject") = u.OverrideNull(row.Item("Subject"), "")
					drNew.Item("Organizer") = u.OverrideNull(row.Item("Organizer"), "")
					drNew.Item("TotalHours") = u.OverrideNull(row.Item("TotalHours"), "")
					drNew.Item("EventStart") = u.OverrideNull(row.Item("EventStart"), "")
					drNew.Item("EventEnd") = u.OverrideNull(row.Item("EventEnd"), "")
					drNew.Item("Hide") = u.OverrideNull(row.Item("Hide"), 0)
					dt.Rows.Add(drNew)
				Next

				' Nothing comes back when every row was hidden, so callers must test for Nothing
				' as well as for an empty table.
				If dv.Count > 0 Then
					Return dt
				Else
					Return Nothing
				End If
			Else
				Return Nothing
			End If
		End Function

		'****************************************************************************************
		Public Function DayUserTrafficAvailability _
			(ByVal lCompanyKey As Long, _
			 ByVal lUserKey As Long, _
			 ByVal lExcludeProjectKey As Long, _
			 ByVal lFilterProjectKey As Long, _
			 ByVal TodayDate As Date, _
			 ByVal StartDate As Date, _
			 ByVal NumSlots As Long, _
			 ByRef aDynamicTask As Object()) As DataTable

			'***********Declaration Block*******************************************************
			Dim dv					As DataView
			' Returns TotalHoursFromTodayDetail's table: one row per task (saved or dynamic) with
			' remaining hours and per-day hours over StartDate through StartDate + NumSlots − 1,
			' with one project excluded and optionally one project kept.
			Dim dt, dtTask					As DataTable
			Dim dHours()			As Double = New Double(CInt(NumSlots + 1)) {}
			Dim row					As DataRowView
			Dim i					As Short
			Dim lProjectStatusKey	As Long = -1
			Dim sProjectFilter As String = ""
			' The end is inclusive: NumSlots 1 gives StartDate itself, and that single-day case is
			' the one where the detail helper applies weekday and work-day checks.
			Dim dtEndDate As DateTime = StartDate.AddDays(NumSlots - 1)
			'***********************************************************************************


			'DISPLAY THE TASKS FOR THE SELECTED DAY ONLY!

			moDayMgr = New DayMgr
			' Company idle days first, then the user's personal days, on the calendar that
			' PersonalDaysOff and the IsWorkDay checks use.
			moDayMgr.LoadIdleDays(lCompanyKey, True, 0)

			'added condition to check against Employee's personal dates off.
			moDayMgr.LoadIdleDays(lUserKey, False, 0)

			' The detail helper calls LoadProjectWorkDays and CalcDuration on moDayMgrProject, so
			' it must be set up before that call.
			moDayMgrProject = New DayMgr
			moDayMgrProject.LoadIdleDays(lCompanyKey, True, 0)

			d.RemoveParameters(False)
			d.AddParameter("@CompanyKey", SqlDbType.Int, 16, lCompanyKey, 0, 0)
			d.AddParameter("@UserKey", SqlDbType.Int, 16, lUserKey, 0, 0)
			d.AddParameter("@ProjectStatusKey", SqlDbType.Int, -1)
			d.AddParameter("@StartDate", SqlDbType.SmallDateTime, StartDate)
			d.AddParameter("@EndDate", SqlDbType.SmallDateTime, dtEndDate)
			' Both ends of the range are passed here, unlike spvTaskAssignmentGetList, which gets
			' only an end date.
			dtTask = d.ExecuteDataTable("spTrafficGetTasks")
			' Dynamic rows get ProjectKey -1 so the filters built below can keep or drop them.
			AddDynamicTasks(dtTask, aDynamicTask)
			dv = dtTask.DefaultView

			' The exclusion always applies; the optional project filter is added to it.
			sProjectFilter = "ProjectKey <> " & lExcludeProjectKey

			' A filter key of 0 or less leaves only the exclusion, for example "ProjectKey <> 5".
			If lFilterProjectKey > 0 Then
				' Filtering on the excluded project itself would match nothing, so the filter
				' switches to -1 and keeps only dynamic rows: exclude 5 and filter 5 give
				' "ProjectKey <> 5 AND ProjectKey = -1". Exclude 5 and filter 8 give "ProjectKey
				' <> 5 AND ProjectKey = 8".
				If lFilterProjectKey = lExcludeProjectKey Then
					sProjectFilter = sProjectFilter + " AND ProjectKey = -1 "
				Else
					sProjectFilter = sProjectFilter _
						+ " AND ProjectKey = " & lFilterProjectKey
				End If
			End If
			' The helper gets a copy without this filter and applies sProjectFilter to it again.
			dv.RowFilter = sProjectFilter

			' TodayDate lets the helper count only work still left from today onward.
			dt = TotalHoursFromTodayDetail(dv.Table.Copy.DefaultView, TodayDate, StartDate, dtEndDate,  lUserKey, sProjectFilter)


			Return dt

		End Function

		'****************************************************************************************
		Public Function DisplayTrafficAvailability(ByVal lCompanyKey As Long, _
												   ByVal mltheme As Long, _
												   ByVal dvUsers As DataView, _
												   ByVal StartDate As Date, _
												   ByVal lProjectStatusKey As Long, _
												   ByVal NumSlots As Long, _
												   ByVal lLaborBudgetKey As Long, _
												   ByVal lOverAllocatedHours As Long, _
												   ByVal TimeZoneIndex As Short) As String

			'****Declaration Block************************************************************************************
			Dim sb			As New StringBuilder
			' Builds an HTML grid with one block per user in dvUsers: day columns, then Totals, %
			' Util and Remaining. Without a labor budget each user has one row of allocated hours,
			' highlighted when they exceed lOverAllocatedHours on a work weekday. With a budget
			' each user has three rows: available hours, allocated hours, and their difference. A
			' totals block in the same layout ends the grid.
			Dim row			As DataRowView
			Dim dv			As DataView
			Dim lUserKey, lTimeZoneIndex	As Long
			Dim sName, sRowspan, sTemp	As String
			Dim nCellWidth			As Integer
			' ct indexes the per-person arrays in dvUsers order; it starts at 0 and moves on after
			' each user's rows are written.
			Dim i, ct				As Int32		'used for looping through datarows in dataview
			Dim iDay				As Integer
			Dim dUserHours()		As Double = New Double(CInt(NumSlots + 1)) {}
			Dim dAvailableHours()	As Double = New Double(CInt(NumSlots + 1)) {}
			Dim dAvailPerDay()		As Double = New Double(CInt(NumSlots + 1)) {}
			Dim bPersonalDayOff()	As Boolean = New Boolean(CInt(NumSlots + 1)) {}
			Dim dTotalAllocatedHours()	As Double = New Double(CInt(NumSlots + 1)) {}
			Dim dTotalAvailableHours()	As Double = New Double(CInt(NumSlots + 1)) {}
			Dim dTotalAvailPerDay()	As Double = New Double(CInt(NumSlots + 1)) {}
			Dim dAllocatedHoursPerPerson()	As Double
			Dim dAvailableHoursPerPerson()	As Double
			Dim dTotalAvailPerPerson()	As Double
			Dim dAllocatedHoursTotal As Double
			Dim dAvailableHoursTotal As Double
			Dim dTotalAvailPerDayTotal As Double
			Dim dProjectTotalHours() As Double = New Double(CInt(NumSlots + 1)) {}
			Dim colDate	As Integer

			Dim sHours As String
			'***********************************************************************************************************

			If dvUsers Is Nothing Then Return ""
			' A missing or empty user list yields an empty string and no table at all.
			If dvUsers.Count = 0 Then Return ""

			moDayMgr = New DayMgr
			moDayMgr.LoadIdleDays(lCompanyKey, True, 0)
			' Without a budget sRowspan stays Nothing, which concatenates as "", so the name and
			' summary cells span a single row.
			If lLaborBudgetKey > 0 Then sRowspan = "rowspan='3'"

			' Width of each day header cell in pixels.
			nCellWidth = 33
			' The outer table's single cell wraps the grid so the 'listborder' class can frame it.
			sb.Append("<table border=0 cellpadding=0 cellspacing=0><tr><td class='listborder'>")
			sb.Append("<table border=0 cellpadding=0 cellspacing=0>")

			sb.Append("<tr>")
			sb.Append("<td class='ganttheader' width=20>&nbsp;</td>")
			sb.Append("<td class='ganttheader' width=100>&nbsp;Name</td>")
			' Holidays are tested first, so a company holiday on a Saturday gets the holiday class
			' and not the weekend class. Weekday's default numbering gives Sunday 1 and Saturday
			' 7, matching the FirstDayOfWeek values compared.
			For colDate = 1 To NumSlots
				If moDayMgr.IsWorkDay(DateAdd("d", colDate - 1, StartDate), True, False, False) = False Then
					sb.Append("<td class='ganttheader_hol' align=center width=" & nCellWidth & ">" & Day(DateAdd("d", colDate - 1, StartDate)) & "</td>")
				ElseIf Weekday(DateAdd("d", colDate - 1, StartDate)) = FirstDayOfWeek.Sunday Or Weekday(DateAdd("d", colDate - 1, StartDate)) = FirstDayOfWeek.Saturday Then
					sb.Append("<td class='ganttheader_we' align=center width=" & nCellWidth & ">" & Day(DateAdd("d", colDate - 1, StartDate)) & "</td>")
				Else
					sb.Append("<td class='ganttheader' align=center width=" & nCellWidth & ">" & Day(DateAdd("d", colDate - 1, StartDate)) & "</td>")
				End If
			Next
			' These three headers match the three summary cells written for each user row.
			sb.Append("<td class='ganttheader' width='50' align='center'>Totals</td>")
			sb.Append("<td class='ganttheader' width='50'  align='center'>% Util</td>")
			sb.Append("<td class='ganttheader' width='60'  align='center'>Remaining</td>")
			sb.Append("</tr>")

			'Below are 3 spacer rows (a top border for the table)
			sb.Append("<tr>")
			' The spacer row has one cell per header column (icon, name, NumSlots days and three
			' summaries), keeping column widths aligned.
			sb.Append("<td class='list1_np'><img height=1 border=0 src='" & ImagePath & "blank.gif'></td>")
			sb.Append("<td class='list1_np'><img height=1 border=0 src='" & ImagePath & "blank.gif'></td>")
			For colDate = 1 To NumSlots
				sb.Append("<td class='list1_np'><img height=1 border=0 src='" & ImagePath & "blank.gif'></td>")
			Next
			sb.Append("<td class='list1_np'><img height=1 border=0 src='" & ImagePath & "blank.gif'></td>")
			sb.Append("<td class='list1_np'><img height=1 border=0 src='" & ImagePath & "blank.gif'></td>")
			sb.Append("<td class='list1_np'><img height=1 border=0 src='" & ImagePath & "blank.gif'></td>")
			sb.Append("</tr>")

			d.RemoveParameters(False)
			d.AddParameter("@StartDate", SqlDbType.SmallDateTime, StartDate)
			d.AddParameter("@NumDays", SqlDbType.Int, 16, NumSlots, 0, 0)
			' No single user is passed; event rows for the whole company are keyed below by each
			' row's UserKey.
			d.AddParameter("@UserKey", SqlDbType.Int, 16, u.DBValue(""), 0, 0)
			d.AddParameter("@CompanyKey", SqlDbType.Int, 16, lCompanyKey, 0, 0)
			mdvCalUserTraffic = d.ExecuteDataView("sptCalendarUserTrafficDay")

			'****************************************************************************************************************************************************************
			mcolUserEvent = New Hashtable
			' The template is zeroed and cloned once per user so every listed user has an entry
			' even with no events.
			If Not mdvCalUserTraffic Is Nothing Then
				For i = 1 To NumSlots
					dProjectTotalHours(i) = 0

				Next
				For Each row In dvUsers
					lUserKey = CLng(row.Item("UserKey"))
					' Keys come from dvUsers, so events for users not in the list are skipped by
					' the ContainsKey test.
					If Not mcolUserEvent.ContainsKey(lUserKey) Then mcolUserEvent.Add(lUserKey, dProjectTotalHours.Clone)
				Next
				For Each row In mdvCalUserTraffic
					lUserKey = CLng(row.Item("UserKey"))
					lTimeZoneIndex = u.OverrideNull(row.Item("TimeZoneIndex"), u.OverrideBlank(u.GetAppSetting("TimeZoneIndex"), TimeZoneType.MountainTime, ""))
					Dim dtDate As Date = f.ToLocalTime(CDate(row.Item("EventStart")), lTimeZoneIndex, -1, #1/1/1900#)
					sTemp = dtDate.ToShortDateString
					dtDate = CDate(sTemp)
					iDay = CInt(DateDiff(DateInterval.Day, StartDate, dtDate) + 1)
					If iDay >= 1 And iDay <= NumSlots Then
						If mcolUserEvent.ContainsKey(lUserKey) Then
							mcolUserEvent.Item(lUserKey)(iDay) += CDbl(u.OverrideNull(row.Item("TotalHours"), 0, 2))
						End If
					End If
				Next
			End If
			'****************************************************************************************************************************************************************
			If dvUsers.Count > 0 Then
				' ReDim to Count gives Count + 1 elements, enough for ct from 0 to Count − 1.
				ReDim dAllocatedHoursPerPerson(dvUsers.Count)
				ReDim dAvailableHoursPerPerson(dvUsers.Count)
				ReDim dTotalAvailPerPerson(dvUsers.Count)
			End If

			' Everything for one user, including the task fetch, the budget table and all of their
			' rows, happens inside this loop.
			For Each row In dvUsers
				lUserKey = CLng(row.Item("UserKey"))
				' The name is HTML-encoded before being put into the cell.
				sName = HtmlText(u.OverrideNull(row.Item("UserName"), ""))
				moDayMgr.LoadIdleDays(lUserKey, False, 0)

				'load tasks for each unit
				d.RemoveParameters(False)
				d.AddParameter("@UserKey", SqlDbType.Int, lUserKey)
				d.AddParameter("@ProjectStatusKey", SqlDbType.Int, lProjectStatusKey)
				d.AddParameter("@EndDate", SqlDbType.SmallDateTime, StartDate.AddDays(NumSlots))
				d.AddParameter("@DateOption", SqlDbType.SmallInt, 16, 2, 0, 0)
				dv = d.ExecuteDataView("spvTaskAssignmentGetList")

				'PopulateMonthAvgAvailableHours
				LoadMonthAvgAvailableHours(StartDate, CInt(NumSlots), lUserKey, lLaborBudgetKey)
				sb.Append("<tr>")
				sb.Append("<td class='listgroupheader_traffic' " & sRowspan & ">")
				' The row's UserKey goes into the popup call, and mltheme selects the image
				' folder.
				sb.Append("<a href='javascript:TrafficStaffPopup(" & row.Item("UserKey") & ")'><img border='0' src=""../images/" & mltheme & "/icon_view.gif""></a></td>")
				sb.Append("<td class='listgroupheader_traffic' " & sRowspan & ">&nbsp;" & sName & "</td>")

				'***60 Days Section
				For colDate = 1 To NumSlots
					'Calculate Available Hours
					bPersonalDayOff(colDate) = moDayMgr.IsPersonalDayOff(DateAdd("d", colDate - 1, StartDate))
					' Without a budget, available hours are the flat lOverAllocatedHours on
					' company work days that are neither personal days off nor weekends: with 8, a
					' Wednesday work day gives 8 and a Saturday gives 0.
					If lLaborBudgetKey = 0 Then
						dAvailableHours(colDate) = lOverAllocatedHours
						If moDayMgr.IsWorkDay(DateAdd("d", colDate - 1, StartDate), True, False, False) = False Then dAvailableHours(colDate) = 0
						If bPersonalDayOff(colDate) Then dAvailableHours(colDate) = 0
						If Weekday(DateAdd("d", colDate - 1, StartDate)) = FirstDayOfWeek.Sunday Or Weekday(DateAdd("d", colDate - 1, StartDate)) = FirstDayOfWeek.Saturday Then dAvailableHours(colDate) = 0
					Else
						' With a budget, the day's available hours are the per-workday average for
						' its month, or 0 on weekends and non-work days.
						dAvailableHours(colDate) = AvailableHours(DateAdd("d", colDate - 1, StartDate))
					End If

					'Calculate User Alloc Hours
					If Not bPersonalDayOff(colDate) Then
						' No project filter is passed here, so every assignment returned for the
						' status counts, plus the slot's event hours.
						dUserHours(colDate) = TotalHours(dv.Table.Copy.DefaultView, DateAdd("d", colDate - 1, StartDate), lUserKey, colDate)
					Else
						dUserHours(colDate) = TotalHours(dv.Table.Copy.DefaultView, DateAdd("d", colDate - 1, StartDate), lUserKey, colDate)
					End If

					' Positive means over-allocated: 10 allocated against 8 available gives 2.
					dAvailPerDay(colDate) = dUserHours(colDate) - dAvailableHours(colDate)
					' Column totals across all users, used by the totals block.
					dTotalAllocatedHours(colDate) += dUserHours(colDate)
					dTotalAvailableHours(colDate) += dAvailableHours(colDate)
					'Calculate Hours
					dAllocatedHoursPerPerson(ct) += dUserHours(colDate)
					dAvailableHoursPerPerson(ct) += dAvailableHours(colDate)
				Next
				' Per-person difference over the whole window: 30 allocated against 40 available
				' gives −10, which the Remaining cell shows negated as 10.
				dTotalAvailPerPerson(ct) = dAllocatedHoursPerPerson(ct) - dAvailableHoursPerPerson(ct)

				' In budget mode this first row shows available hours; the allocated and
				' difference rows follow after the row closes.
				If lLaborBudgetKey > 0 Then
					For colDate = 1 To NumSlots
						' Personal days off show an empty vacation cell in the available row.
						If bPersonalDayOff(colDate) Then
							sb.Append("<td class='ganttheader_vac_traffic' align=center>&nbsp;</td>")
						Else
							sb.Append("<td class='available_hrs_traffic' align=center>")
							sb.Append(FormatTrafficHrs(dAvailableHours(colDate)))
							sb.Append("</td>")
						End If
					Next

					'Display Total Avail Hours for each Person
					sb.Append("<td class='available_hrs_traffic' align=center>")
					sHours = FormatTrafficHrs(dAvailableHoursPerPerson(ct))
					sb.Append(sHours)
					sb.Append("</td>")

					'Display Allocated Hours % for each person
					sb.Append("<td class='allocated_hrs_traffic' " & sRowspan & " align='center' >")
					' The % Util and Remaining cells span all three budget rows through sRowspan.
					sHours = FormatPercentUtilization(dAllocatedHoursPerPerson(ct), dAvailableHoursPerPerson(ct))
					sb.Append(sHours)
					sb.Append("</td>")

					'Display Difference for each Person
					sb.Append("<td class='allocated_hrs_traffic' " & sRowspan & " align='center' >")
					' Remaining is available minus allocated, shown with its sign flipped from the
					' difference.
					sHours = FormatTrafficHrs(-dTotalAvailPerPerson(ct))
					sb.Append(sHours)
					sb.Append("</td>")

				Else
					' Without a budget the single row shows allocated hours, with popup links on
					' days that have any.
					For colDate = 1 To NumSlots
						If bPersonalDayOff(colDate) Then
							sb.Append("<td class='ganttheader_vac_traffic' align=center>")
							sHours = FormatTrafficHrs(dUserHours(colDate))
							' FormatTrafficHrs returns "&nbsp;" for zero, so empty days get no
							' link.
							If sHours = "&nbsp;" Then
								sb.Append(sHours)
							Else
								sb.Append("<a class='ul' href='javascript:TrafficStaffDetailPopup(" & row.Item("UserKey") & "," & colDate & ")'>")
								sb.Append(sHours)
								sb.Append("</a>")
							End If
							sb.Append("</td>")
						Else
							' Available is 0 on weekends and holidays in the flat mode, so any
							' hours booked there are marked over-allocated.
							If dUserHours(colDate) > dAvailableHours(colDate) Then
								sb.Append("<td class='over_allocated_traffic' align=center>")
							Else
								sb.Append("<td class='allocated_hrs_traffic' align=center>")
							End If
							sHours = FormatTrafficHrs(dUserHours(colDate))
							If sHours = "&nbsp;" Then
								sb.Append(sHours)
							Else
								sb.Append("<a class='ul' href='javascript:TrafficStaffDetailPopup(" & row.Item("UserKey") & "," & colDate & ")'>")
								sb.Append(sHours)
								sb.Append("</a>")
							End If
							sb.Append("</td>")
						End If
					Next

					'Display Total Alloc Hours for each Person
					If dAllocatedHoursPerPerson(ct) > dAvailableHoursPerPerson(ct) Then
						sb.Append("<td class='over_allocated_traffic' align=center>")
					Else
						sb.Append("<td class='allocated_hrs_traffic' align=center>")
					End If
					' The per-person total cell uses the same over-allocation test, applied to the
					' window sums.
					sHours = FormatTrafficHrs(dAllocatedHoursPerPerson(ct))
					sb.Append(sHours)
					sb.Append("</td>")

					'Display Allocated Hours % for each person
					sb.Append("<td class='allocated_hrs_traffic' " & sRowspan & " align='center' >")
					sHours = FormatPercentUtilization(dAllocatedHoursPerPerson(ct), dAvailableHoursPerPerson(ct))
					sb.Append(sHours)
					sb.Append("</td>")

					'Display Difference for each Person
					sb.Append("<td class='allocated_hrs_traffic' " & sRowspan & " align='center' >")
					sHours = FormatTrafficHrs(-dTotalAvailPerPerson(ct))
					sb.Append(sHours)
					sb.Append("</td>")

				End If
				' In budget mode two more rows follow for the same user: allocated hours, then the
				' difference.
				sb.Append("</tr>")
				'First Row Summary Done Here if labor budget finds
				If lLaborBudgetKey > 0 Then
					' Allocated-hours row, formatted like the single row of the non-budget layout
					' but without the two summary cells, which the rowspan already covers.
					sb.Append("<tr>")
					For colDate = 1 To NumSlots
						If bPersonalDayOff(colDate) Then
							sb.Append("<td class='ganttheader_vac_traffic' align='center'>")
							sHours = FormatTrafficHrs(dUserHours(colDate))
							If sHours = "&nbsp;" Then
								sb.Append(sHours)
							Else
								sb.Append("<a class='ul' href='javascript:TrafficStaffDetailPopup(" & row.Item("UserKey") & "," & colDate & ")'>")
								sb.Append(sHours)
								sb.Append("</a>")
							End If
							sb.Append("</td>")
						Else
							If dUserHours(colDate) > dAvailableHours(colDate) Then
								sb.Append("<td class='over_allocated_traffic' align=center>")
							Else
								sb.Append("<td class='allocated_hrs_traffic' align=center>")
							End If
							sHours = FormatTrafficHrs(dUserHours(colDate))
							If sHours = "&nbsp;" Then
								sb.Append(sHours)
							Else
								sb.Append("<a class='ul' href='javascript:TrafficStaffDetailPopup(" & row.Item("UserKey") & "," & colDate & ")'>")
								sb.Append(sHours)
								sb.Append("</a>")
							End If
							sb.Append("</td>")
						End If
					Next

					'Display Total Alloc Hours for each Person
					If dAllocatedHoursPerPerson(ct) > dAvailableHoursPerPerson(ct) Then
						sb.Append("<td class='over_allocated_traffic' align=center>")
					Else
						sb.Append("<td class='allocated_hrs_traffic' align=center>")
					End If
					sHours = FormatTrafficHrs(dAllocatedHoursPerPerson(ct))
					sb.Append(sHours)
					sb.Append("</td>")
					sb.Append("</tr>")

					'Second Row Summary Done Here if labor budget finds
					sb.Append("<tr>")
					' Difference row: allocated minus available per day, blank on personal days
					' off.
					For colDate = 1 To NumSlots
						If bPersonalDayOff(colDate) Then
							sb.Append("<td class='ganttheader_vac_traffic'>&nbsp;</td>")
						Else
							sb.Append("<td class='difference_hrs_traffic' align=center>")
							sHours = FormatTrafficHrs(dAvailPerDay(colDate))
							sb.Append(sHours)
							sb.Append("</td>")
						End If
					Next

					sb.Append("<td class='difference_hrs_traffic' align=center>")
					sHours = FormatTrafficHrs(dTotalAvailPerPerson(ct))
					sb.Append(sHours)
					sb.Append("</td>")

					sb.Append("</tr>")
				End If
				' Moves to the next person's slot in the per-person arrays.
				ct = CInt(ct + 1)  'Increment Index(i)
			Next
			'******************End of the main For loop************************************************************************************

			'Summary Row FOR 60 days Done Here
			For colDate = 1 To NumSlots
				' Daily team difference: total allocated minus total available for each slot.
				dTotalAvailPerDay(colDate) = dTotalAllocatedHours(colDate) - dTotalAvailableHours(colDate)
			Next

			For colDate = 1 To NumSlots
				' Grand totals over all slots, feeding the last three summary cells.
				dAllocatedHoursTotal += dTotalAllocatedHours(colDate)
				dAvailableHoursTotal += dTotalAvailableHours(colDate)
				dTotalAvailPerDayTotal += dTotalAvailPerDay(colDate)
			Next

			' The totals block mirrors a user block; TrafficStaffPopup(0) is the link for the
			' whole team.
			sb.Append("<tr>")
			sb.Append("<td class='listgroupheader_traffic' " & sRowspan & ">")
			sb.Append("<a href='javascript:TrafficStaffPopup(0)'><img border='0' src=""../images/" & mltheme & "/icon_view.gif""></a></td>")
			sb.Append("<td class='listgroupheader_traffic' " & sRowspan & ">&nbsp;Totals</td>")
			' With a budget the first totals row shows available hours, matching the first row of
			' each user.
			If lLaborBudgetKey > 0 Then
				For colDate = 1 To NumSlots
					sb.Append("<td class='available_hrs_traffic' align=center>")
					sHours = FormatTrafficHrs(dTotalAvailableHours(colDate))
					sb.Append(sHours)
					sb.Append("</td>")
				Next
				sb.Append("<td class='available_hrs_traffic' align=center>")
				sHours = FormatTrafficHrs(dAvailableHoursTotal)
				sb.Append(sHours)
				sb.Append("</td>")
			Else
				' Without a budget the totals row shows allocated hours, marked over-allocated
				' when they exceed the day's total available.
				For colDate = 1 To NumSlots
					If dTotalAllocatedHours(colDate) > dTotalAvailableHours(colDate) Then
						sb.Append("<td class='over_allocated_traffic' align=center>")
					Else
						sb.Append("<td class='allocated_hrs_traffic' align=center>")
					End If
					sHours = FormatTrafficHrs(dTotalAllocatedHours(colDate))
					sb.Append(sHours)
					sb.Append("</td>")
				Next


				'Display Total Alloc Hours for each Person
				If dAllocatedHoursTotal > dAvailableHoursTotal Then
					sb.Append("<td class='over_allocated_traffic' align=center>")
				Else
					sb.Append("<td class='allocated_hrs_traffic' align=center>")
				End If
				sHours = FormatTrafficHrs(dAllocatedHoursTotal)
				sb.Append(sHours)
				sb.Append("</td>")
			End If

			'Display Allocated Hours % for each person
			sb.Append("<td class='allocated_hrs_traffic' " & sRowspan & " align='center' >")
			' Team utilization, for example 300 allocated of 400 available gives 75.
			sHours = FormatPercentUtilization(dAllocatedHoursTotal, dAvailableHoursTotal)
			sb.Append(sHours)
			sb.Append("</td>")

			'Total the values
			sb.Append("<td class='allocated_hrs_traffic' " & sRowspan & " align='center' >")
			' The negation turns the summed differences into remaining hours, available minus
			' allocated.
			sb.Append(FormatTrafficHrs(-dTotalAvailPerDayTotal))
			sb.Append("</td>")
			sb.Append("</tr>")

			'2nd and 3rd summary row done here incase of labor budget avaibale
			If lLaborBudgetKey > 0 Then
				' The second and third totals rows repeat the allocated and difference layout of
				' each user's budget rows.
				sb.Append("<tr>")
					For colDate = 1 To NumSlots
						If dTotalAllocatedHours(colDate) > dTotalAvailableHours(colDate) Then
							sb.Append("<td class='over_allocated_traffic' align=center>")
						Else
							sb.Append("<td class='allocated_hrs_traffic' align=center>")
						End If
						sHours = FormatTrafficHrs(dTotalAllocatedHours(colDate))
						sb.Append(sHours)
					sb.Append("</td>")
				Next
				sb.Append("<td class='allocated_hrs_traffic' align=center>")
				sHours = FormatTrafficHrs(dAllocatedHoursTotal)
				sb.Append(sHours)
				sb.Append("</td>")
				sb.Append("</tr>")
				' Difference cells in the totals block are shown for every day, since no single
				' user's days off apply.
				sb.Append("<tr>")
				For colDate = 1 To NumSlots
					sb.Append("<td class='difference_hrs_traffic' align=center>")
					sHours = FormatTrafficHrs(dTotalAvailPerDay(colDate))
					sb.Append(sHours)
					sb.Append("</td>")
				Next
				sb.Append("<td class='difference_hrs_traffic' align='center' >")
				sHours = FormatTrafficHrs(dTotalAvailPerDayTotal)
				sb.Append(sHours)
				sb.Append("</td>")
				sb.Append("</tr>")
			End If

			' Closes the inner grid and then the framing table opened at the start.
			sb.Append("</table>")
			sb.Append("</td></tr></table>")
			Return sb.ToString


		End Function


		Public Function DayUserTrafficAvailability(ByVal lCompanyKey As Long, _
												   ByVal lUserKey As Long, _
												   ByVal CurrSlot As Long, _
												   ByVal StartDate As Date, _
												   ByVal lProjectStatusKey As Long, _
												   ByVal NumSlots As Long, _
												   ByVal TimeZoneIndex As Short) As DataView

			' Returns a view over TotalHoursDetail's table for day CurrSlot, using the given
			' status key and no project filter.
			Dim dv					As DataView
			Dim dt					As DataTable
			Dim dHours()			As Double = New Double(CInt(NumSlots + 1)) {}
			Dim row					As DataRowView
			Dim i					As Short

			moDayMgr = New DayMgr
			moDayMgr.LoadIdleDays(lCompanyKey, True, 0)

			'added condition to check against Employee's personal dates off.
			moDayMgr.LoadIdleDays(lUserKey, False, 0)

			d.RemoveParameters(False)
			d.AddParameter("@UserKey", SqlDbType.Int, lUserKey)
			d.AddParameter("@ProjectStatusKey", SqlDbType.Int, lProjectStatusKey)
			d.AddParameter("@EndDate", SqlDbType.SmallDateTime, StartDate.AddDays(NumSlots))
			d.AddParameter("@DateOption", SqlDbType.SmallInt, 16, 2, 0, 0)
			dv = d.ExecuteDataView("spvTaskAssignmentGetList")

			' CurrSlot is 1-based: slot 1 is StartDate.
			dt = TotalHoursDetail(dv.Table.Copy.DefaultView, DateAdd("d", CurrSlot - 1, StartDate), lUserKey)
			Return dt.DefaultView
		End Function
		''' <summary>
		''' Renders one user's assignments as HTML: day headers and, when ShowGantt is set, one row
		''' per visible task grouped under project header rows with status tooltips and bar images.
		''' A final row shows daily hours as bars and links.
		''' </summary>
		Public Function DisplayAvailability(ByVal mltheme As Long, _
										ByVal UserKey As Long, _
									   Optional ByVal ProjectStatusKey As Long = 0, _
									   Optional ByVal Title As String = "", _
									   Optional ByVal StartDate As Date = Nothing, _
									   Optional ByVal NumSlots As Long = 0, _
									   Optional ByVal ShowGantt As Boolean = False, _
									   Optional ByVal ShowEditLinks As Boolean = False, _
									   Optional ByVal TimeZoneIndex As Short = 0, _
									   Optional ByVal iCultureIndex As Integer = -1) As String

			'*********Declaration Block*********************************************************************
			Dim sb					As New StringBuilder
			' Spacer cells below are 21 px wide, and lCol uses the same width per day so bars line
			' up with the day columns.
			Dim row					As DataRowView
			Dim dv2					As DataView
			Dim i					As Short
			'set up dates to cover entire range for length of the gantt
			Dim EndDate				As Date = DateAdd("d", NumSlots - 1, StartDate)
			Dim lTaskKey			As Long

			Dim lDay				As Long = 15
			Dim lStartDay			As Long
			Dim lDate				As Long = 10
			Dim lProjectLabel		As Long = 5
			Dim lLastProjectKey		As Long = 0

			Dim x, y				As Double
			Dim dteStartDate		As Date
			Dim dteEndDate			As Date
			Dim lPlanStart			As Long
			' Pixel width of one day in the bars.
			Dim lCol				As Long = 21
			Dim dCompleteAvail		As Double
			Dim lBarRow				As Long
			Dim lDuration			As Long
			Dim dCompletedWork		As Double
			Dim dRemainingWork		As Double
			Dim sProjectLabel		As String
			Dim sTempHTML			As String
			Dim sTaskID As String
			Dim sTaskName As String
			Dim sStartDate As String
			Dim sFinishDate As String
			'Below was added for traffic day
			Dim dUserHours()			As Double = New Double(CInt(NumSlots + 1)) {}
			'************************************************************************************************

			'Added For Traffic day
			d.RemoveParameters(False)
			' Assignments for the user up to StartDate + NumSlots; the Gantt loop and the hours
			' row both read this one result.
			d.AddParameter("@UserKey", SqlDbType.Int, UserKey)
			d.AddParameter("@ProjectStatusKey", SqlDbType.Int, ProjectStatusKey)
			d.AddParameter("@EndDate", SqlDbType.SmallDateTime, StartDate.AddDays(NumSlots))
			d.AddParameter("@DateOption", SqlDbType.SmallInt, 16, 2, 0, 0)
			dv2 = d.ExecuteDataView("spvTaskAssignmentGetList")

			' When d.Populated is False, an empty string comes back before any table is written.
			If d.Populated = False Then Return ""	'nothing need go further if no datarows

			Dim drUser As DataRow

			'load user/unit to test against project calendar
			moDayMgr = New DayMgr
			d.RemoveParameters(False)
			d.AddParameter("@UserKey", SqlDbType.Int, UserKey)
			' The user's company key is looked up so the company calendar can be loaded; a null
			' key is passed as 0.
			drUser = d.ExecuteDataRow("sptUserGet")
			' Company idle days go in before the user's personal days, the same order as
			' elsewhere.
			moDayMgr.LoadIdleDays(u.OverrideNull(drUser.Item("CompanyKey"), 0), True, 0)
			'added condition to check against Employee's personal dates off.
			moDayMgr.LoadIdleDays(UserKey, False, 0)

			'Filling hashtable with current default agenda user events
			d.RemoveParameters(False)
			d.AddParameter("@StartDate", SqlDbType.SmallDateTime, StartDate)
			d.AddParameter("@NumDays", SqlDbType.Int, 16, NumSlots, 0, 0)
			d.AddParameter("@UserKey", SqlDbType.Int, 16, UserKey, 0, 0)
			d.AddParameter("@CompanyKey", SqlDbType.Int, 16, DBNull.Value, 0, 0)
			' No company is passed, so only this user's events come back.
			mdvCalUserTraffic = d.ExecuteDataView("sptCalendarUserTrafficDay")

			'****************************************************************************************************************************************************************
			mcolUserEvent = New Hashtable
			If Not mdvCalUserTraffic Is Nothing Then
				For i = 1 To NumSlots
					dUserHours(i) = 0
				Next
				' One user, one zero array; TotalHours adds its slot value below.
				mcolUserEvent.Add(UserKey, dUserHours.Clone)
				Dim dtDate As Date
				Dim lTimeZoneIndex As Long
				Dim ct As Integer
				' Events are bucketed by local start as in the other methods.
				For Each row In mdvCalUserTraffic
					lTimeZoneIndex = u.OverrideNull(row.Item("TimeZoneIndex"), u.OverrideBlank(u.GetAppSetting("TimeZoneIndex"), TimeZoneType.MountainTime, ""))
					dtDate = f.ToLocalTime(CDate(row.Item("EventStart")), lTimeZoneIndex, -1, #1/1/1900#)
					' Here the local start keeps its time of day when DateDiff counts days from
					' StartDate.
					ct = CInt(DateDiff(DateInterval.Day, StartDate, dtDate) + 1)
					If ct >= 1 And ct <= NumSlots Then
						If mcolUserEvent.ContainsKey(UserKey) Then
							mcolUserEvent.Item(UserKey)(ct) += CDbl(u.OverrideNull(row.Item("TotalHours"), 0, 2))
						End If
					End If
				Next
			End If

			' Same framing table as the other grids.
			sb.Append("<table border=0 cellpadding=0 cellspacing=0><tr><td class='listborder'>")
			sb.Append("<table border=0 cellpadding=0 cellspacing=0>")

			sb.Append("<tr>")
			' The five task columns appear only with the Gantt; the day columns always appear.
			If ShowGantt Then
				sb.Append("<td class='ganttheader' width=20>&nbsp;</td>")
				sb.Append("<td class='ganttheader' width=200>&nbsp;Task</td>")
				sb.Append("<td class='ganttheader' width=20 align=center>&nbsp;</td>")
				sb.Append("<td class='ganttheader' width=70 align=center>Start</td>")
				sb.Append("<td class='ganttheader' width=70 align=center>Due</td>")
			End If

			For i = 1 To NumSlots
				' Order of tests: company holiday, then the user's own days off (vacation class),
				' then weekend, then a normal day.
				If moDayMgr.IsWorkDay(DateAdd("d", i - 1, StartDate), True, False, False) = False Then
					sb.Append("<td class='ganttheader_hol' align=center width=20>" & Day(DateAdd("d", i - 1, StartDate)) & "</td>")
				ElseIf moDayMgr.IsWorkDay(DateAdd("d", i - 1, StartDate), False, False, True) = False Then
					sb.Append("<td class='ganttheader_vac' align=center width=20>" & Day(DateAdd("d", i - 1, StartDate)) & "</td>")
				ElseIf Weekday(DateAdd("d", i - 1, StartDate)) = FirstDayOfWeek.Sunday Or Weekday(DateAdd("d", i - 1, StartDate)) = FirstDayOfWeek.Saturday Then
					sb.Append("<td class='ganttheader_we' align=center width=20>" & Day(DateAdd("d", i - 1, StartDate)) & "</td>")
				Else
					sb.Append("<td class='ganttheader' align=center width=20>" & Day(DateAdd("d", i - 1, StartDate)) & "</td>")
				End If
			Next
			sb.Append("</tr>")

			'Below are 2 spacer rows (not sure sure why sizes are different from usual methods)
			sb.Append("<tr>")
			If ShowGantt Then
				sb.Append("<td class='list1_np' width=20 align=center><img height=1 width=20 border=0 src='" & ImagePath & "blank.gif'></td>")
				sb.Append("<td class='list1_np' width=200><img height=1 width=200 border=0 src='" & ImagePath & "blank.gif'></td>")
				sb.Append("<td class='list1_np' width=20 align=center><img height=1 width=20 border=0 src='" & ImagePath & "blank.gif'></td>")
				sb.Append("<td class='list1_np' width=70 align=center><img height=1 width=70 border=0 src='" & ImagePath & "blank.gif'></td>")
				sb.Append("<td class='list1_np' width=70 align=center><img height=1 width=70 border=0 src='" & ImagePath & "blank.gif'></td>")
			End If
			For i = 1 To NumSlots
				' One 21 px spacer per day so the bar widths (lCol per day) match the columns.
				sb.Append("<td class='list1_np' align=center width=21><img height=1 width=21 border=0 src='" & ImagePath & "blank.gif'></td>")
			Next
			sb.Append("</tr>")

			If ShowGantt Then
				' The title spans the five task columns plus every day column.
				If Title.Length > 0 Then
					sb.Append("<tr><td class='listgroupheader' colspan=" & CStr(5 + NumSlots) & ">" & Title & "</td></tr>")
				End If

				' -2 never equals a real key or the -1 used for a blank ProjectKey, so the first
				' visible row always writes a project header.
				lLastProjectKey = -2
				For Each row In dv2 ' <-- dv is ALREADY FILTERED BY StartDate, 60
					' Rows without both plan dates are skipped, since the bar needs both ends.
					If IsDBNull(row.Item("PlanStart")) = False Then
						If IsDBNull(row.Item("PlanComplete")) = False Then
							lTaskKey = CLng(row.Item("TaskKey"))
							' Visible when the task starts on or before the window end and ends on
							' or after the window start; for example a window of 3/1–3/14 shows a
							' task of 2/20–3/2.
							dteStartDate = u.OverrideNull(row.Item("PlanStart"), Now)
							dteEndDate = u.OverrideNull(row.Item("PlanComplete"), Now)
							lDuration = CLng(u.OverrideNull(row.Item("PlanDuration"), 0))

							sProjectLabel = ""

							'this is a sliding filter that displays only activities which will occur within the current calendar bounds
							' [that is, plan start of activity < [end of current calendar] AND] and plan end of activity > [beginning of the current plan]
							If DateTime.Compare(dteStartDate, EndDate) <= 0 And DateTime.Compare(dteEndDate, StartDate) >= 0 Then
								'Project Row Here
								'represents a new project row with each increment.
								If CLng(u.OverrideBlank(row.Item("ProjectKey"), -1, "")) <> lLastProjectKey Then
									lLastProjectKey = CLng(row.Item("ProjectKey"))
									sProjectLabel = HtmlText(u.OverrideNull(row.Item("CustomerID"), ""))
									If Len(sProjectLabel) > 0 Then sProjectLabel = sProjectLabel & " \ "
									sProjectLabel = sProjectLabel & HtmlText(u.OverrideNull(row.Item("ProjectNumber"), "")) & " \ " & HtmlText(u.OverrideNull(row.Item("ProjectName"), ""))

									sTempHTML = "<tr><td class='list1'>"
									sTempHTML = sTempHTML & "<a href='javascript:Reassign(" & lLastProjectKey & "," & UserKey & ");'><img src='..\images\" & mltheme & "\icon_edit.gif' border=0></a>"
									sTempHTML = sTempHTML & "</td><td class='list1' colspan=" _
										& CStr(4 + NumSlots) & "><b>"
									sb.Append(sTempHTML & sProjectLabel & "</b></td></tr>")
								End If


								sb.Append("<tr>")
								sb.Append("<td class='list1'>&nbsp;</td>")

								sb.Append("<td class='list1' height='20'>")
								' An empty TaskID shows just the name; otherwise "ID-Name" is
								' shown, HTML-encoded.
								sTaskID = u.OverrideNull(row.Item("TaskID"), "")
				'**********************************************
								If Len(sTaskID) = 0 Then
									sTaskName = HtmlText(u.OverrideNull(row.Item("TaskName"), ""))
								Else
									sTaskName = HtmlText(sTaskID & "-" & u.OverrideNull(row.Item("TaskName"), ""))
								End If
								' With edit links the name opens task_detail.aspx in a window
								' named after the task key.
								If ShowEditLinks Then
									sb.Append("<a class='ul' href=""" & u.BuildLink("task_detail.aspx", "ProjectKey=" & row.Item("ProjectKey") & "&TaskKey=" & row.Item("TaskKey") & "&TaskAssignmentKey=" & row.Item("TaskAssignmentKey"), False) & """ target='_" & row.Item("TaskKey") & "' >" & sTaskName & "</a></td>")
								Else
									sb.Append(sTaskName & "</td>")
								End If

				'***********************************************
								sStartDate = u.OverrideNull(row.Item("PlanStart"))
								' Plan dates are formatted for the culture in iCultureIndex before
								' going into the tooltip and cells.
								sStartDate = u.ToLocalDate(sStartDate, iCultureIndex)
								sFinishDate = u.OverrideNull(row.Item("PlanComplete"))
								sFinishDate = u.ToLocalDate(sFinishDate, iCultureIndex)

				'2 more columns in calendar to show assignment planstart and planfinish
								sb.Append("<td class='list1_np' align=center><a href='javascript:void(0);' onmouseout='return nd()' onmouseover=""return overlib('Assignment Start: " _
		& sStartDate & " <br>Assignment Finish: " & sFinishDate & " <br>Assignment Complete: " _
		& u.OverrideNull(row.Item("PercComp"), 0) & "% <br>Hours Assigned to Task: " & Math.Round(CDbl(u.OverrideNull(row.Item("AssignedHours"), 0, 2)), 0) _
		                & "<br>Task ID: " & TooltipText(u.OverrideNull(row.Item("TaskID"), "")) _
		                & "<br>Task Name: " & TooltipText(row.Item("TaskName")) _
                        & "<br>" & TooltipText(u.OverrideNull(row.Item("ScheduleNote"), "")) _
							& "', CAPTION, 'Task Status')""><img border=0 src='" & ImagePath & mltheme & "/status_" _
							& row.Item("TaskStatus") & ".gif'>" _
							& "</a></td>")

								' Empty dates become "&nbsp;" so the cells keep their height.
								sStartDate = u.OverrideBlank(sStartDate, "&nbsp;")
								sFinishDate = u.OverrideBlank(sFinishDate, "&nbsp;")
								sb.Append("<td class='list1_np' align=center>" & sStartDate & "</td>")
								sb.Append("<td class='list1_np' align=center>" & sFinishDate & "</td>")

								' The bar cell spans every day column.
								sb.Append("<td class='list1_np' colspan='" & NumSlots & "'>")
								' x is the day offset of the task start from StartDate (positive
								' means it starts inside the window) and y is the overrun of the
								' task end past EndDate (positive means it runs past the window).
								' The inclusive span comes next.
								x = DateDiff("d", StartDate, row.Item("PlanStart"))
								y = DateDiff("d", EndDate, row.Item("PlanComplete"))
								' Inclusive length in days: 3/1–3/5 gives 5.
								dCompleteAvail = DateDiff("d", dteStartDate, dteEndDate) + 1
								' Split into completed and remaining parts. For example, with the
								' window 3/1–3/14 and a task of 2/27–3/5 at 40%: x = −2, y = −9,
								' span 7, completed 2.8, remaining 4.2.
								If u.OverrideNull(row.Item("PercComp"), 0) > 0 Then
									dCompletedWork = CDbl(dCompleteAvail * (u.OverrideNull(row.Item("PercComp"), 0) / 100))
									dRemainingWork = CDbl(dCompleteAvail - dCompletedWork)


									'gets the blank image for beginning of gantt
									If x > 0 Then
										sb.Append("<img height=20 width=" & CStr(lCol * x) & " border=0 src='" & ImagePath & "blank.gif'>")
									Else
										' Days before the window are cut off the front, first from
										' the completed part: in the example the span becomes 5
										' and completed 0.8, which draw 16.8 px and 88.2 px at 21
										' px per day.
										dCompleteAvail = dCompleteAvail + x
										dCompletedWork = dCompletedWork + x
										If dCompletedWork < 0 Then dRemainingWork = dRemainingWork + dCompletedWork
									End If

									' Days past the window end are cut from the span and from the
									' remaining part.
									If y > 0 Then
										dCompleteAvail = dCompleteAvail - y
										dRemainingWork = dRemainingWork - y
									End If

									' Keeps both parts between 0 and the visible span after
									' trimming.
									If dCompletedWork > dCompleteAvail Then
										dCompletedWork = dCompleteAvail
										dRemainingWork = 0
									ElseIf dCompletedWork < 0 Then
										dCompletedWork = 0
										dRemainingWork = dCompleteAvail
									End If

									'milestone
									If lDuration = 0 Then
										If u.OverrideNull(row.Item("PercComp"), 0) = 100 Then
											sb.Append("<img height=20 width=20 border=0 src='" & ImagePath & mltheme & "/gantt_milestonecomp.gif'>")
										Else
											sb.Append("<img height=20 width=20 border=0 src='" & ImagePath & mltheme & "/gantt_milestone.gif'>")
										End If
									Else
										'displays the end line, if it is blank image bar
										If x >= 0 Then
											' End caps are drawn only where the task's own start
											' and end fall inside the window.
											sb.Append("<img height=20 width=1 border=0 src='" & ImagePath & mltheme & "/gantt_lineend.gif'>")
										End If
										'completed work bar
										If dCompletedWork > 0 Then
											' Widths are days times lCol and may be fractional,
											' for example 2.8 days give 58.8 px.
											sb.Append("<img height=20 width=" & CStr(dCompletedWork * lCol) & " border=0 src='" & ImagePath & mltheme & "/gantt_line2.gif'>")
										End If
										'not completed work bar
										If dRemainingWork > 0 Then
											sb.Append("<img height=20 width=" & CStr(dRemainingWork * lCol) & " border=0 src='" & ImagePath & mltheme & "/gantt_line1.gif'>")
										End If
										If y <= 0 Then
											sb.Append("<img height=20 width=1 border=0 src='" & ImagePath & mltheme & "/gantt_lineend.gif'>")
										End If
									End If
									sb.Append("</td>")
								Else
									'when % comp =0
									If x > 0 Then
										'gets the blank image for beginning of gantt
										sb.Append("<img height=20 width=" & CStr(lCol * x) & " border=0 src='" & ImagePath & "blank.gif'>")
									Else
										' With 0% the whole visible span is drawn as remaining
										' work.
										dCompleteAvail = dCompleteAvail + x
									End If

									'check to see if the plan complete is outside of the plan column for the gantt.
									'if so, subtract those values away
									If y > 0 Then dCompleteAvail = dCompleteAvail - y

									'milestone
									If lDuration = 0 Then
										If u.OverrideNull(row.Item("PercComp"), 0) = 100 Then
											sb.Append("<img height=20 width=20 border=0 src='" & ImagePath & mltheme & "/gantt_milestonecomp.gif'>")
										Else
											sb.Append("<img height=20 width=20 border=0 src='" & ImagePath & mltheme & "/gantt_milestone.gif'>")
										End If
									Else
										'displays the end line, if it is blank image bar
										If x >= 0 Then
											sb.Append("<img height=20 width=1 border=0 src='" & ImagePath & mltheme & "/gantt_lineend.gif'>")
										End If
										' This bar draws the trimmed span as a single image.
										sb.Append("<img height=20 width=" & CStr(dCompleteAvail * lCol) & " border=0 src='" & ImagePath & mltheme & "/gantt_line1.gif'>")
										If y <= 0 Then
											sb.Append("<img height=20 width=1 border=0 src='" & ImagePath & mltheme & "/gantt_lineend.gif'>")
										End If
									End If
									sb.Append("</td>")
								End If
								sb.Append("</tr>")

								' Non-empty comments get their own full-width row under the task.
								If Len(u.OverrideNull(row.Item("Comments"))) > 0 Then
									sb.Append("<tr><td class='list1' colspan=" & CStr(5 + NumSlots) & ">" _
										& u.ToHTML(row.Item("Comments"), Nothing) & "</td></tr>")
								End If
							End If
						End If
					End If
				Next
			End If

			'Below is the display of hours assigned to the user

			sb.Append("<tr>")

			If ShowGantt Then
				sb.Append("<td class='list1_np' colspan=5 align=right><b>Hours</b>&nbsp;</td>")
			End If

			' The hours row always appears, with the Gantt or without it.
			Dim dHours As Double
			For i = 1 To NumSlots
				' TotalHours adds the slot's event hours to the spread task hours.
				dHours = TotalHours(dv2.Table.Copy.DefaultView, DateAdd("d", i - 1, StartDate), UserKey, i)
				' Up to 8 hours draw a dark bar and more draw a red one. Height is hours × 1.5 + 1
				' px, so 8 hours give 13 px; the label is truncated, so 7.9 shows 7.
				If dHours <= 8 Then
					sb.Append("<td class='list1_np' align=center valign=bottom><a href=""javascript:TrafficStaffDetailPopup(" & UserKey & "," & CStr(i) & ");"" onmouseout=""return nd()"" onmouseover=""return overlib('Hours: " & Math.Round(dHours, 2) & "', WIDTH, 100)""><img height=" & CStr(Math.Round((dHours * 1.5), 2) + 1) & " width=20 border=0 src='" & ImagePath & mltheme & "/darkspacer.gif'><br>" & Fix(dHours) & "</td>")
				Else
					sb.Append("<td class='list1_np' align=center valign=bottom><a href=""javascript:TrafficStaffDetailPopup(" & UserKey & "," & CStr(i) & ");"" onmouseout=""return nd()"" onmouseover=""return overlib('Hours: " & Math.Round(dHours, 2) & "', WIDTH, 100)""><img height=" & CStr(Math.Round((dHours * 1.5), 2) + 1) & " width=20 border=0 src='" & ImagePath & mltheme & "/redspacer.gif'><br>" & Fix(dHours) & "</td>")
				End If
			Next


			sb.Append("</tr>")
			sb.Append("</table>")
			sb.Append("</td></tr></table>")

			' The result view is disposed once both the Gantt and the hours row are built.
			dv2.Dispose()
			dv2 = Nothing

			Return sb.ToString

		End Function

		'****************************************************************************************
		Public Function DisplayTasks _
			(ByVal lTheme As Long, _
			 ByVal lProjectKey As Long, _
			 ByVal lZoom As Long, _
			 ByVal lNumSlots As Long, _
			 ByVal dteStartDate As Date, _
			 ByVal bShowBaseLine As Boolean, _
			 ByVal bHideDetail As Boolean, _
			 ByVal bAddLinks As Boolean, _
			 ByVal iTimeZoneIndex As Short, _
			 Optional ByVal bHideFromClient As Boolean = False, _
			 Optional ByVal iCultureIndex As Integer = -1) As String

			'Displays the tasks in a project on a GANTT

			'******************Declaration block************************************************************************************
			Dim dteBegin			As Date
			' Renders a project's scheduled tasks as an HTML Gantt at one of three zooms: days
			' (lZoom 1), weeks (lZoom 2) or months of StartDate's year (anything else). Optional
			' baseline bars and edit links are added, and GetTaskBarImages draws each bar.
			Dim dteEnd				As Date
			Dim dteTaskStart		As Date
			Dim dteTaskEnd			As Date
			Dim lPercComp			As Long
			Dim lTaskKey			As Long
			Dim lSummaryTaskKey		As Long
			Dim dDayInc				As Double
			Dim lDur				As Long
			Dim lTaskLevel			As Long
			Dim lTaskType			As Long
			Dim sHTML				As String
			Dim nTaskNameWidth		As Int32
			Dim sTaskType			As String
			Dim sTempHTML			As String
			Dim row					As DataRowView

			Dim sb					As New StringBuilder
			'****************************************************************************

			If lZoom = 1 Then
				' Pixels per day: 21 for the day view, 10 for the week view, 2 for the year view,
				' so a 31-day month is 62 px wide.
				dDayInc = 21
			ElseIf lZoom = 2 Then
				dDayInc = 10
			Else
				dDayInc = 2
			End If

			' @ProjectKey is the only parameter for the task tree fetch.
			d.RemoveParameters(False)
			d.AddParameter("@ProjectKey", SqlDbType.Int, lProjectKey)
			mdvTasks = d.ExecuteDataView("sptTaskGetTree")
			' This filter is replaced later when the ScheduleTask filter is set, and
			' HideFromClient is added back to it there.
			If bHideFromClient Then mdvTasks.RowFilter = "HideFromClient = 0"

			' When d.Populated is False, an empty string comes back.
			If Not d.Populated Then Return ""

			Dim drProject As DataRow
			' No RemoveParameters call comes between the task tree fetch and this one.
			drProject = d.ExecuteDataRow("sptProjectGet")
			moDayMgr = New DayMgr
			' Holidays in the day-view header come from the project company's calendar.
			moDayMgr.LoadIdleDays(u.OverrideNull(drProject.Item("CompanyKey"), 0), True, 0)


			dteBegin = dteStartDate
			Dim dteBeginCol As Date

			' Day view: NumSlots days inclusive. Week view: the end is NumSlots whole weeks after
			' the start. Year view: 1 January to 31 December of StartDate's year.
			If lZoom = 1 Then
				dteBeginCol = dteBegin
				dteEnd = DateAdd("d", lNumSlots - 1, dteBegin)
			ElseIf lZoom = 2 Then
				dteBeginCol = dteBegin
				dteEnd = DateAdd("ww", lNumSlots, dteBegin)
			Else
				' Dates are built from month/day/year text, for example "1/1/2024" and
				' "12/31/2024".
				dteBeginCol = CDate("1/1/" & CStr(dteStartDate.Year))
				dteEnd = CDate("12/31/" & CStr(dteStartDate.Year))
			End If

			sb.Append("<table border=0 cellpadding=0 cellspacing=0>")
			sb.Append("<tr>")

			' The link and forms columns appear only with bAddLinks, which changes the fixed
			' column count from 2 to 4.
			If bAddLinks Then sb.Append("<td class='ganttheader' align=center height=20>&nbsp;</td>")
			sb.Append("<td class='ganttheader' align=center height=20>Task</td>")
			sb.Append("<td class='ganttheader' align='center'>&nbsp;</td>")
			If bAddLinks Then sb.Append("<td class='ganttheader' align='center' width='30'>A</td>")

			Dim lSlot As Long
			Dim dInc As Object
			Dim dtWeekEnd As Object
			Dim sStartRange, sEndRange As String
			' Day headers use the same holiday-then-weekend precedence as the traffic grid.
			If lZoom = 1 Then
				For lSlot = 1 To lNumSlots
					If moDayMgr.IsWorkDay(DateAdd("d", lSlot - 1, dteBegin), True, False, False) = False Then
						sb.Append("<td class='ganttheader_hol' align=center width=20>" & CStr(Day(DateAdd("d", lSlot - 1, dteBegin))) & "</td>")
					ElseIf Weekday(DateAdd("d", lSlot - 1, dteBegin)) = FirstDayOfWeek.Sunday Or Weekday(DateAdd("d", lSlot - 1, dteBegin)) = FirstDayOfWeek.Saturday Then
						sb.Append("<td class='ganttheader_we' align=center width=20>" & CStr(Day(DateAdd("d", lSlot - 1, dteBegin))) & "</td>")
					Else
						sb.Append("<td class='ganttheader' align=center width=20>" & CStr(Day(DateAdd("d", lSlot - 1, dteBegin))) & "</td>")
					End If
				Next
			ElseIf lZoom = 2 Then
				For lSlot = 1 To lNumSlots
					' Each week header reads "start-end", with the end six days after the start.
					dInc = DateAdd("ww", lSlot - 1, dteBegin)
					dtWeekEnd = DateAdd("d", 6, dInc)
					sStartRange = u.FormatMonthDay(dInc, iCultureIndex)
					sEndRange = u.FormatMonthDay(dtWeekEnd, iCultureIndex)

					sb.Append("<td class='ganttheader' align=center width=70>" & sStartRange & "-" & sEndRange & "</td>")
				Next
			Else 'Display by Month
				' The year view always has 12 columns; the reassignment also sets the colspans
				' written for each row.
				lNumSlots = 12
				For lSlot = 1 To lNumSlots
					sb.Append("<td class='ganttheader' align='center'>" & MonthName(CInt(lSlot), True) & "</td>")
				Next
			End If
			sb.Append("</tr>")

			sb.Append("<tr>")
			' Spacer widths fix the task and status columns to match the header.
			If bAddLinks Then
				sb.Append("<td class='list1_np'><img src='../images/blank.gif' height='1' width='20'></td>")
				sb.Append("<td class='list1_np'><img src='../images/blank.gif' height='1' width='200'></td>")
				sb.Append("<td class='list1_np'><img src='../images/blank.gif' height='1' width='20'></td>")
				sb.Append("<td class='list1_np'><img src='../images/blank.gif' height='1' width='30'></td>")
			Else
				sb.Append("<td class='list1_np'><img src='../images/blank.gif' height='1' width='200'></td>")
				sb.Append("<td class='list1_np'><img src='../images/blank.gif' height='1' width='30'></td>")
			End If
			If lZoom = 1 Then
				For lSlot = 1 To lNumSlots
					sb.Append("<td class='list1_np'>" & "<img src='../images/blank.gif' height=5 width=20></td>")
				Next
			ElseIf lZoom = 2 Then
				For lSlot = 1 To lNumSlots
					sb.Append("<td class='list1_np'>" & "<img src='../images/blank.gif' height=5 width=70></td>")
				Next
			Else
				For lSlot = 1 To 12
					sb.Append("<td class='list1_np'>" & "<img src='../images/blank.gif' height=5 width=60></td>")
				Next
			End If
			sb.Append("</tr>")

			'Roll the dates from children to sumamry tasks.
			u.RollupDates(mdvTasks, "TaskKey", "SummaryTaskKey", "PlanStart", GALTEVIO.Framework.Utilities.DateDirection.MinDate)
			u.RollupDates(mdvTasks, "TaskKey", "SummaryTaskKey", "PlanComplete", GALTEVIO.Framework.Utilities.DateDirection.MaxDate)

			' Baseline dates are rolled up only when baselines will be drawn.
			If bShowBaseLine Then
				u.RollupDates _
					(mdvTasks, "TaskKey", "SummaryTaskKey", "BaseStart", _
					 GALTEVIO.Framework.Utilities.DateDirection.MinDate)
				u.RollupDates _
					(mdvTasks, "TaskKey", "SummaryTaskKey", "BaseComplete", _
					 GALTEVIO.Framework.Utilities.DateDirection.MaxDate)
			End If

			'process dataview
			'Display only summary tasks and sub milestones
			If bHideDetail Then
				' Only rows with ScheduleTask = 1 are drawn; bHideDetail also keeps only TaskType
				' = 1.
				mdvTasks.RowFilter = "TaskType = 1 and ScheduleTask = 1"
			Else
				mdvTasks.RowFilter = "ScheduleTask = 1"
			End If

			' Added after the filter is replaced above, so hiding from clients still applies.
			If bHideFromClient Then mdvTasks.RowFilter = mdvTasks.RowFilter & " and HideFromClient = 0 "

			' Rows are drawn in ProjectOrder.
			mdvTasks.Sort = "ProjectOrder"

			For Each row In mdvTasks
				lTaskKey = CLng(row.Item("TaskKey"))
				' TaskType 1 gets duration 1 so it never takes the zero-duration milestone path.
				If row.Item("TaskType") = 1 Then
					lDur = 1
				Else
					lDur = CLng(u.OverrideNull(row.Item("PlanDuration"), 0))
				End If

				' Image prefix: "s_" for TaskType 1 in detail mode, otherwise none.
				If bHideDetail Then
					sTempHTML = ""
				Else
					If row.Item("TaskType") = 1 Then
						sTempHTML = "s_"
					Else
						sTempHTML = ""
					End If
				End If

				sb.Append("<tr>")

				If bAddLinks Then
					sb.Append("<td class='list1' align=center><a href=""" _
						& u.BuildLink("task_detail.aspx", "ProjectKey=" & lProjectKey & "&TaskKey=" & lTaskKey, False) _
						& """><img src=""../images/" & lTheme & "/icon_edit.gif"" border=0 align=absmiddle></a></td>")
				End If
				If bHideDetail Then
					' Names are indented 10 px per TaskLevel; for example level 3 gives 30 px.
					sb.Append("<td class='list1' height='20'><div style=""margin-left:" _
						& CStr(10 * u.OverrideNull(row.Item("TaskLevel"), 0)) & "px"">" _
						& HtmlText(u.OverrideNull(row.Item("TaskID"), "")) _
						& " - " & HtmlText(row.Item("TaskName")) & "</div></td>")
				Else
					If row.Item("TaskType") = 1 Then
						sb.Append("<td class='list1' height='20'><div style=""font-weight:bold; margin-left:" _
							& CStr(10 * u.OverrideNull(row.Item("TaskLevel"), 0)) & "px"">" _
							& HtmlText(u.OverrideNull(row.Item("TaskID"), "")) _
							& " - " & HtmlText(row.Item("TaskName")) & "</div></td>")
					Else
						sb.Append("<td class='list1' height='20'><div style=""margin-left:" _
							& CStr(10 * u.OverrideNull(row.Item("TaskLevel"), 0)) _
							& "px"">" _
							& HtmlText(u.OverrideNull(row.Item("TaskID"), "")) _
							& " - " & HtmlText(row.Item("TaskName")) & "</div></td>")
					End If
				End If

				' TaskType 1 rows leave the status and forms cells empty, which keeps the column
				' count the same.
				If bAddLinks Then
					If row.Item("TaskType") = 1 Then
						sb.Append("<td class='list1_np' colspan=2 align=center>&nbsp;</td>")
					Else
						sStartRange = u.OverrideNull(row.Item("PlanStart"), "")
						sStartRange = u.ToLocalDate(sStartRange, iCultureIndex)

						sEndRange = u.OverrideNull(row.Item("PlanComplete"), "")
						sEndRange = u.ToLocalDate(sEndRange, iCultureIndex)

						sb.Append("<td class='list1_np' align=center><a href='javascript:void(0);' onmouseout='return nd()' onmouseover=""return overlib('" _
							& "Start: " & sStartRange _
							& " <br>" & "Finish: " & sEndRange _
							& " <br>" & "Complete: " _
							& u.OverrideNull(row.Item("PercComp"), 0) _
							& "% <br>" _
							& TooltipText(u.OverrideNull(row.Item("ScheduleNote"), "")) _
							& "', CAPTION, 'Task Status')""><img border=0 src='../images/" _
							& lTheme & "/status_" & row.Item("TaskStatus") _
							& ".gif'></a></td>")
						' The forms count links to ShowForms for this task.
						sb.Append("<td class='list1_np' align=center>" _
							& "<a href=javascript:ShowForms(" & lTaskKey & ")>" _
							& row.Item("FormCount") _
							& "</a></td>")
					End If
				Else
					If row.Item("TaskType") = 1 Then
						sb.Append("<td class='list1_np' align=center>&nbsp;</td>")
					Else
						sStartRange = u.OverrideNull(row.Item("PlanStart"), "")
						sStartRange = u.ToLocalDate(sStartRange, iCultureIndex)

						sEndRange = u.OverrideNull(row.Item("PlanComplete"), "")
						sEndRange = u.ToLocalDate(sEndRange, iCultureIndex)

						sb.Append("<td class='list1_np' align=center><a href='javascript:void(0);' onmouseout='return nd()' onmouseover=""return overlib('" _
							& "Start: " & sStartRange _
							& " <br>" & "Finish: " & sEndRange _
							& " <br>" & "Complete: " _
							& u.OverrideNull(row.Item("PercComp"), 0) _
							& "% <br>" _
							& TooltipText(u.OverrideNull(row.Item("ScheduleNote"), "")) _
							& "', CAPTION, 'Task Status')""><img border=0 src='../images/" _
							& lTheme & "/status_" & row.Item("TaskStatus") _
							& ".gif'></a></td>")
					End If
				End If

				' Now.ToShortDateString is the fallback passed for missing dates. The visibility
				' test that follows draws the bar when the start is in [begin, end) (or exactly on
				' the end in the day view), when the end is in [begin, end), or when the task
				' spans the whole window.
				dteTaskStart = u.OverrideNull(row.Item("PlanStart"), Now.ToShortDateString)
				dteTaskEnd = u.OverrideNull(row.Item("PlanComplete"), Now.ToShortDateString)
				lPercComp = u.OverrideNull(row.Item("PercComp"), 0)

				'this is a sliding filter that displays only activities
				'which will occur within the current calendar bounds

				'plan start of activity is >= beginning of current calendar AND
				'	 [start of activity is < end of current calendar OR
				'	  end of activity is >= beginning of current calendar OR
				'	  end of activity is <= end of current calendar]

				'OR..

				' plan start of activity <= beginning of current cal and
				' plan end of activity is >= end of current cal
				If (DateTime.Compare(dteTaskStart, dteBeginCol) >= 0 And (DateTime.Compare(dteTaskStart, dteEnd) < 0 Or (lZoom = 1 And DateTime.Compare(dteTaskStart, dteEnd) = 0))) _
					Or (DateTime.Compare(dteTaskEnd, dteBeginCol) >= 0 And DateTime.Compare(dteTaskEnd, dteEnd) < 0) _
					Or (DateTime.Compare(dteTaskStart, dteBeginCol) <= 0 And DateTime.Compare(dteTaskEnd, dteEnd) >= 0) Then
					sb.Append("<td class='list1_np' colspan='" & CStr(lNumSlots) & "'>")
					sHTML = GetTaskBarImages _
						(dteBeginCol, dteEnd, dteTaskStart, dteTaskEnd, _
						 lPercComp, dDayInc, lDur, lTheme, sTempHTML)
					sb.Append(sHTML)
					sb.Append("</td>")
				Else
					If bAddLinks Then
						' A hidden task still fills the row: the colspan covers the day columns
						' plus the fixed columns.
						sb.Append("<td class='list1_np' colspan='" & CStr(lNumSlots + 4) & "'>&nbsp;</td>")
					Else
						sb.Append("<td class='list1_np' colspan='" & CStr(lNumSlots + 2) & "'>&nbsp;</td>")
					End If
				End If

				If bShowBaseLine Then
					If bHideDetail Then
						' Baseline bars use the "bl_" or "sbl_" prefix; GetTaskBarImages draws
						' baseline milestones with the completed milestone image.
						sTempHTML = "bl_"
					Else
						If row.Item("TaskType") = 1 Then
							sTempHTML = "sbl_"
						Else
							sTempHTML = "bl_"
						End If
					End If

					' Baselines are drawn only when both baseline dates exist, and always as 0%
					' complete.
					If IsDBNull(row.Item("BaseStart")) = False And IsDBNull(row.Item("BaseComplete")) = False Then
						dteTaskStart = CDate(row.Item("BaseStart"))
						dteTaskEnd = CDate(row.Item("BaseComplete"))
						lPercComp = 0

						'this is a sliding filter that displays only activities
						'which will occur within the current calendar bounds

						'plan start of activity is >= beginning of current calendar AND
						'	 [start of activity is < end of current calendar OR
						'	  end of activity is >= beginning of current calendar OR
						'	  end of activity is <= end of current calendar]

						'OR..

						' plan start of activity <= beginning of current cal and
						' plan end of activity is >= end of current cal
						If (DateTime.Compare(dteTaskStart, dteBeginCol) >= 0 And (DateTime.Compare(dteTaskStart, dteEnd) < 0 Or (lZoom = 1 And DateTime.Compare(dteTaskStart, dteEnd) = 0))) _
							Or (DateTime.Compare(dteTaskEnd, dteBeginCol) >= 0 And DateTime.Compare(dteTaskEnd, dteEnd) < 0) _
							Or (DateTime.Compare(dteTaskStart, dteBeginCol) <= 0 And DateTime.Compare(dteTaskEnd, dteEnd) >= 0) Then
							' The baseline goes on its own row, with an empty cell under the fixed
							' columns.
							sb.Append("</tr>")
							sb.Append("<tr>")
							If bAddLinks Then
								sb.Append("<td class='list1_np' colspan=4 align=center>&nbsp;</td>")
							Else
								sb.Append("<td class='list1_np' colspan=2 align=center>&nbsp;</td>")
							End If
							sb.Append("<td class='list1_np' colspan='" & CStr(lNumSlots) & "'>")
							sHTML = GetTaskBarImages _
								(dteBeginCol, dteEnd, dteTaskStart, dteTaskEnd, lPercComp, dDayInc, lDur, lTheme, sTempHTML)
							sb.Append(sHTML)
							sb.Append("</td>")
						End If
					End If
					If bAddLinks Then
						' With baselines, a one-pixel line row separates each task from the next.
						sb.Append("</tr><tr><td class='line' colspan='" & CStr(lNumSlots + 4) & "'>" _
							& "<img height=1 width=1 src='../images/blank.gif'></td>")
					Else
						sb.Append("</tr><tr><td class='line' colspan='" & CStr(lNumSlots + 2) & "'>" _
							& "<img height=1 width=1 src='../images/blank.gif'></td>")
					End If
				End If

				sb.Append("</tr>")
			Next
			sb.Append("</table>")

			' The complete chart is returned as one string.
			DisplayTasks = sb.ToString

		End Function

		''' <summary>
		''' Convert.ToString turns DBNull and Nothing into "", so null database values encode to an
		''' empty string.
		''' </summary>
		Private Function HtmlText(ByVal value As Object) As String
			Return HttpUtility.HtmlEncode(Convert.ToString(value))
		End Function

		''' <summary>
		''' Encoded for HTML first and then for JavaScript, because the text sits in a single-quoted
		''' overlib string inside a double-quoted HTML attribute.
		''' </summary>
		Private Function TooltipText(ByVal value As Object) As String
			Return HttpUtility.JavaScriptStringEncode(HtmlText(value))
		End Function

		''' <summary>
		''' Formats hours for the grid cells: one decimal place, no trailing ".0", and "&amp;nbsp;"
		''' for anything that shows as zero.
		''' </summary>
		Private Function FormatTrafficHrs(ByVal dHrs As Double) As String

			'used to format hours displayed in traffic availability
			Dim dHoursRounded As Double
			Dim sHours As String


			' Zero shows as a blank cell, not "0".
			If dHrs = 0 Then
				sHours = "&nbsp;"
			Else
				' For example 7.46 becomes 7.5 and 7.04 becomes 7.
				dHoursRounded = Math.Round(dHrs, 1)
				sHours = dHoursRounded
				' Trailing zeros are stripped only when a "." is present, so whole numbers such as
				' 10 keep their zero.
				If InStr(sHours, ".") <> 0 Then
					If sHours.EndsWith("0") Then	'removes .0's from display
						sHours = sHours.Substring(0, sHours.Length - 1)
					End If
					If sHours.EndsWith(".") Then
						sHours = sHours.Substring(0, sHours.Length - 1)
					End If
				End If
				' A value that rounds to zero, such as 0.04, becomes "0" and is blanked here.
				If sHours = "" Then sHours = "&nbsp;"
				If sHours = "0" Then sHours = "&nbsp;"
			End If
			Return sHours
		End Function

		''' <summary>
		''' Returns allocated as a whole-number percentage of available, or "&amp;nbsp;" when the
		''' result is 0.
		''' </summary>
		Private Function FormatPercentUtilization(ByVal dAllocated As Double, ByVal dAvailable As Double) As String

			'Used to calculate Utilization percentage
			Dim dPercentUtil As Double

			' Zero available yields 0 and so a blank cell, with no division.
			If dAvailable <> 0 Then
				 dPercentUtil = dAllocated / dAvailable
			Else
				dPercentUtil = 0
			End If
			dPercentUtil *= 100  'convert to percentage
			dPercentUtil = Math.Round(dPercentUtil, 0)   'round decimal
			' For example 30 of 40 gives 75, and 0.2 of 100 rounds to 0 and is blanked.
			If dPercentUtil = 0 Then Return "&nbsp;" 'make sure zeros are not displayed
			Return dPercentUtil

		End Function

		''' <summary>
		''' Fills mhMonthAvgAvailableHours for one user: the twelve budget totals are keyed by month
		''' starting at FirstMonth, then each month the window touches is replaced by total hours
		''' divided by that month's work weekdays.
		''' </summary>
		Private Sub LoadMonthAvgAvailableHours(ByVal StartDate As Date, ByVal iNumSlots As Integer, ByVal lUserKey As Long, ByVal lLaborBudgetKey As Long)

			'added this functionality for traffic calendar
			Dim dv As DataView
			Dim row As DataRowView
			Dim i As Integer
			Dim dMonthTotal As Double
			Dim dAvgPerMonth As Double

			' Rebuilt for every user, so one user's figures never carry over to the next.
			mhMonthAvgAvailableHours = New Hashtable

			d.RemoveParameters(False)
			d.AddParameter("@LaborBudgetKey", lLaborBudgetKey, 0, 0)
			d.AddParameter("@UserKey", lUserKey, 0, 0)
			' Only the first returned row is read.
			dv = d.ExecuteDataView("sptLaborBudgetDetailGet")

			'SUMMARY STARTS HERE. THE EMPTY CELLS BECOME THE MONTH NUMBER AND TOTAL PER MONTH PER PERSON
			If dv.Count = 0 Then
				' With no budget row every month gets 0, so AvailableHours returns 0 for every
				' day.
				mhMonthAvgAvailableHours.Add(1, 0)
				mhMonthAvgAvailableHours.Add(2, 0)
				mhMonthAvgAvailableHours.Add(3, 0)
				mhMonthAvgAvailableHours.Add(4, 0)
				mhMonthAvgAvailableHours.Add(5, 0)
				mhMonthAvgAvailableHours.Add(6, 0)
				mhMonthAvgAvailableHours.Add(7, 0)
				mhMonthAvgAvailableHours.Add(8, 0)
				mhMonthAvgAvailableHours.Add(9, 0)
				mhMonthAvgAvailableHours.Add(10, 0)
				mhMonthAvgAvailableHours.Add(11, 0)
				mhMonthAvgAvailableHours.Add(12, 0)
			Else
				'This is meant to be the labor budget month
				Dim iMonth As Integer = u.OverrideNull(dv.Item(0).Item("FirstMonth"), 1)

				' The budget columns are relative to FirstMonth: with FirstMonth 7,
				' AvailableHours1 is July, AvailableHours6 is December and AvailableHours7 wraps
				' to January.
				mhMonthAvgAvailableHours.Add(iMonth, u.OverrideNull(dv.Item(0).Item("AvailableHours1"), 0, 2))
				' IncMonth wraps 12 back to 1, so the twelve columns fill all twelve keys exactly
				' once.
				iMonth = IncMonth(iMonth)
				mhMonthAvgAvailableHours.Add(iMonth, u.OverrideNull(dv.Item(0).Item("AvailableHours2"), 0, 2))
				iMonth = IncMonth(iMonth)
				mhMonthAvgAvailableHours.Add(iMonth, u.OverrideNull(dv.Item(0).Item("AvailableHours3"), 0, 2))
				iMonth = IncMonth(iMonth)
				mhMonthAvgAvailableHours.Add(iMonth, u.OverrideNull(dv.Item(0).Item("AvailableHours4"), 0, 2))
				iMonth = IncMonth(iMonth)
				mhMonthAvgAvailableHours.Add(iMonth, u.OverrideNull(dv.Item(0).Item("AvailableHours5"), 0, 2))
				iMonth = IncMonth(iMonth)
				mhMonthAvgAvailableHours.Add(iMonth, u.OverrideNull(dv.Item(0).Item("AvailableHours6"), 0, 2))
				iMonth = IncMonth(iMonth)
				mhMonthAvgAvailableHours.Add(iMonth, u.OverrideNull(dv.Item(0).Item("AvailableHours7"), 0, 2))
				iMonth = IncMonth(iMonth)
				mhMonthAvgAvailableHours.Add(iMonth, u.OverrideNull(dv.Item(0).Item("AvailableHours8"), 0, 2))
				iMonth = IncMonth(iMonth)
				mhMonthAvgAvailableHours.Add(iMonth, u.OverrideNull(dv.Item(0).Item("AvailableHours9"), 0, 2))
				iMonth = IncMonth(iMonth)
				mhMonthAvgAvailableHours.Add(iMonth, u.OverrideNull(dv.Item(0).Item("AvailableHours10"), 0, 2))
				iMonth = IncMonth(iMonth)
				mhMonthAvgAvailableHours.Add(iMonth, u.OverrideNull(dv.Item(0).Item("AvailableHours11"), 0, 2))
				iMonth = IncMonth(iMonth)
				mhMonthAvgAvailableHours.Add(iMonth, u.OverrideNull(dv.Item(0).Item("AvailableHours12"), 0, 2))

				Dim e As Date
				' The last day in the window, inclusive.
				e = DateAdd(DateInterval.Day, iNumSlots - 1, StartDate)
				Dim iBeginMonth As Integer = DatePart(DateInterval.Month, StartDate)  'Beginning month in calendar
				Dim iBeginYear As Integer = DatePart(DateInterval.Year, StartDate)  'Beginning year in calendar
				Dim iEndMonth As Integer = DatePart(DateInterval.Month, e)         'Ending month in calendar

				' The window stays inside one year, so only the months from the start month to the
				' end month are averaged, all in the start year.
				If iBeginMonth <= iEndMonth Then
					For i = iBeginMonth To iEndMonth
						dMonthTotal = CDbl(mhMonthAvgAvailableHours.Item(i))
						dAvgPerMonth = CalcLaborBudgetAvg(dMonthTotal, i, iBeginYear)
						mhMonthAvgAvailableHours.Item(i) = dAvgPerMonth
					Next
				Else
					' The window crosses a year end: months from the start month to December use
					' the start year.
					For i = iBeginMonth To 12
						dMonthTotal = CDbl(mhMonthAvgAvailableHours.Item(i))
						dAvgPerMonth = CalcLaborBudgetAvg(dMonthTotal, i, iBeginYear)
						mhMonthAvgAvailableHours.Item(i) = dAvgPerMonth
					Next
					' January to the end month use the following year: with a window of 11/20 to
					' 1/18, November and December use the start year and January the next.
					For i = 1 To iEndMonth
						dMonthTotal = CDbl(mhMonthAvgAvailableHours.Item(i))
						dAvgPerMonth = CalcLaborBudgetAvg(dMonthTotal, i, iBeginYear + 1)
						mhMonthAvgAvailableHours.Item(i) = dAvgPerMonth
					Next
				End If
			End If

		End Sub

		''' <summary>
		''' Next month number, wrapping 12 to 1.
		''' </summary>
		Private Function IncMonth(ByVal iMonth As Integer) As Integer

			If iMonth < 12 Then
				Return iMonth + 1
			Else
				Return 1
			End If

		End Function

		''' <summary>
		''' Divides a month's budget hours by its work weekdays, for example 160 hours over 20 days
		''' gives 8, and returns 0 when no day qualifies.
		''' </summary>
		Private Function CalcLaborBudgetAvg(ByVal dMonthTotal As Double, ByVal iMonth As Integer, ByVal iYear As Integer) As Double

			' The first of the month is built from month/day/year text; adding one month gives the
			' exclusive end.
			Dim dtMonth As Date = CDate(CStr(iMonth) & "/1/" & CStr(iYear))
			Dim dtEnd As Date = DateAdd(DateInterval.Month, 1, dtMonth)
			Dim dtDay As Date
			Dim nDays As Integer = 0
			Dim iWeekday As Integer
			Dim bWorkDay As Boolean

			dtDay = dtMonth
			' Each day of the month is visited once.
			Do While dtDay < dtEnd
				bWorkDay = False
				iWeekday = Weekday(dtDay, FirstDayOfWeek.Sunday)
				If iWeekday <> FirstDayOfWeek.Sunday And iWeekday <> FirstDayOfWeek.Saturday Then
					' Weekends are skipped first; the remaining days must also pass IsWorkDay on
					' the loaded calendar.
					bWorkDay = moDayMgr.IsWorkDay(dtDay, True, False, True)
				End If
				If bWorkDay Then nDays += 1
				dtDay = DateAdd(DateInterval.Day, 1, dtDay)
			Loop

			' A month with no qualifying day returns 0, never a division by zero.
			If nDays = 0 Then
				Return 0
			Else
				Return dMonthTotal / nDays
			End If

		End Function

		''' <summary>
		''' Daily available hours for a date under a labor budget: the month's per-workday average
		''' on work weekdays, otherwise 0.
		''' </summary>
		Private Function AvailableHours(ByVal StartDate As Date) As Double

			Dim iMonth As Integer
			Dim dAvailHoursPerDay As Double
			Dim bWorkDay As Boolean

			iMonth = DatePart(DateInterval.Month, StartDate)
			' The lookup uses the month as an Integer key, the same type the table was filled
			' with; CDbl turns a missing key's Nothing into 0.
			dAvailHoursPerDay = CDbl(mhMonthAvgAvailableHours.Item(iMonth))

			bWorkDay = False
			' Same weekday and IsWorkDay test as CalcLaborBudgetAvg, so the days receiving the
			' average are the days it was spread over.
			If Weekday(StartDate, FirstDayOfWeek.Sunday) <> FirstDayOfWeek.Sunday And Weekday(StartDate, FirstDayOfWeek.Sunday) <> FirstDayOfWeek.Saturday Then
				bWorkDay = moDayMgr.IsWorkDay(StartDate, True, False, True)
			End If
			If bWorkDay Then
				Return dAvailHoursPerDay
			Else
				Return 0
			End If

		End Function

		''' <summary>
		''' Hours one user carries on a date: for each assignment covering the date, AssignedHours
		''' divided by its plan duration less personal days off, added only when the task may be
		''' worked that weekday and the date passes IsWorkDay. That slot's calendar-event hours are
		''' added at the end.
		''' </summary>
		Private Function TotalHours _
			(ByVal oDV As DataView, _
			 ByVal StartDate As Date, _
			 ByVal UserKey As Long, _
			 ByVal Slot As Integer, _
			 Optional ByVal sFilter As String = "") As Double

			'Used for creating/totaling task hours labor loading
			'formula for determining hours available for day based
			'on day is in the middel of the task
			'messed with so don't change
			'added onto f personal days off

			Dim dDailyHours		As Double
			Dim dTaskDaily		As Double
			Dim dTaskDur			As Double
			Dim dUserWorkDays		As Double
			Dim dDaysOff As Double
			Dim row				As DataRowView
			Dim lTaskKey			As Long
			Dim bIncludeHolidays	As Boolean

			' Only rows whose plan covers the date take part, with the caller's project filter
			' added when there is one.
			If Len(sFilter) > 0 Then
				oDV.RowFilter = sFilter & " AND PlanStart <= '" & StartDate & "' and PlanComplete >= '" & StartDate & "'"
			Else
				oDV.RowFilter = "PlanStart <= '" & StartDate & "' and PlanComplete >= '" & StartDate & "'"
			End If

			TotalHours = 0

			If oDV.Count > 0 Then
				For Each row In oDV
					bIncludeHolidays = True
					lTaskKey = CLng(u.OverrideNull(row.Item("TaskKey")))
					' AssignedHours is treated as the assignment's total for the whole plan.
					dTaskDaily = CDbl(u.OverrideNull(row.Item("AssignedHours"), 0, 2))   'Changed rounding from 1 to 2
					dTaskDur = CDbl(u.OverrideNull(row.Item("PlanDuration"), 0, 2))
					' A zero duration counts as one day.
					If dTaskDur = 0 Then dTaskDur = 1

					'used in calculation of available hours.
					dUserWorkDays = CDbl(PersonalDaysOff(CDate(u.OverrideNull(row.Item("PlanStart"), "")), CDate(u.OverrideNull(row.Item("PlanComplete"), ""))))
					' PersonalDaysOff counts the user's days off in the plan. When that equals the
					' duration, the divisor stays the full duration and holidays are ignored in
					' the IsWorkDay check.
					If dTaskDur = dUserWorkDays Then
						dDaysOff = dTaskDur
						bIncludeHolidays = False
					Else
						' Otherwise each day off shortens the divisor: 40 hours over 5 days with
						' one day off give 40 / 4 = 10 per day. A negative result is held at 0.
						dDaysOff = dTaskDur - dUserWorkDays
						If dDaysOff < 0 Then dDaysOff = 0
					End If

					'added the below line to protect against attempting to divide by zero
					dDailyHours = CDbl(u.SafeDiv(dTaskDaily, dDaysOff, dTaskDaily))

					'take the remaining task for day and see if it applies for the day's current hours
					If dDailyHours > 0 And dDaysOff > 0 Then
						' A zero divisor fails the dDaysOff > 0 test, so that task adds nothing.
						' With WorkAnyDay set, any day that passes IsWorkDay counts.
						If u.OverrideNull(row.Item("WorkAnyDay"), 0) = 1 Then
							If moDayMgr.IsWorkDay(StartDate, False, False, bIncludeHolidays) Then TotalHours += dDailyHours
						Else
							' Otherwise the task's own flag for the weekday must be 1; Weekday
							' numbers Sunday 1 through Saturday 7.
							Select Case Weekday(StartDate)
								Case 1
									If row.Item("WorkSun") = 1 And moDayMgr.IsWorkDay(StartDate, True, False, bIncludeHolidays) Then TotalHours += dDailyHours
								Case 2
									If row.Item("WorkMon") = 1 And moDayMgr.IsWorkDay(StartDate, True, False, bIncludeHolidays) Then TotalHours += dDailyHours
								Case 3
									If row.Item("WorkTue") = 1 And moDayMgr.IsWorkDay(StartDate, True, False, bIncludeHolidays) Then TotalHours += dDailyHours
								Case 4
									If row.Item("WorkWed") = 1 And moDayMgr.IsWorkDay(StartDate, True, False, bIncludeHolidays) Then TotalHours += dDailyHours
								Case 5
									If row.Item("WorkThur") = 1 And moDayMgr.IsWorkDay(StartDate, True, False, bIncludeHolidays) Then TotalHours += dDailyHours
								Case 6
									If row.Item("WorkFri") = 1 And moDayMgr.IsWorkDay(StartDate, True, False, bIncludeHolidays) Then TotalHours += dDailyHours
								Case 7
									If row.Item("WorkSat") = 1 And moDayMgr.IsWorkDay(StartDate, True, False, bIncludeHolidays) Then TotalHours += dDailyHours
							End Select
						End If
					End If
				Next
			End If
			' Disposes the copied view the caller made for this one call.
			oDV.Dispose()

			' The caller must have built mcolUserEvent before calling; the slot's event hours are
			' added once per call, after all tasks.
			If mcolUserEvent.ContainsKey(UserKey) Then
				TotalHours += mcolUserEvent.Item(UserKey)(Slot)
			End If

		End Function

		''' <summary>
		''' Like TotalHours, but spreads only the work still left: Hours reduced by progress, over
		''' the days from TodayDate (or the plan start, if later) to the plan end, still less
		''' personal days off. The slot's event hours are added at the end.
		''' </summary>
		Private Function TotalHoursFromToday _
			(ByVal oDV As DataView, _
			 ByVal TodayDate As Date, _
			 ByVal StartDate As Date, _
			 ByVal UserKey As Long, _
			 ByVal Slot As Integer, _
			 Optional ByVal sFilter As String = "") As Double

			'Used for creating/totaling task hours labor loading
			'formula for determining hours available for day based
			'on day is in the middel of the task
			'messed with so don't change
			'added onto f personal days off

			Dim dDailyHours		As Double
			Dim dTaskDur			As Double
			Dim dUserWorkDays		As Double
			Dim dDaysOff As Double
			Dim row				As DataRowView
			Dim lTaskKey			As Long
			Dim bIncludeHolidays	As Boolean

			Dim dHours, dActualHours, dRemainHours As Double
			Dim dtStart, dtEnd As Date
			Dim bWorkAnyDay As Boolean
			Dim dPercComp As Double
			' Indices 1..7 follow Weekday numbering (Sunday 1); index 0 is not set.
			Dim bWorkDay(7) As Boolean


			' Same date-coverage filter as TotalHours.
			If Len(sFilter) > 0 Then
				oDV.RowFilter = sFilter & " AND PlanStart <= '" & StartDate & "' and PlanComplete >= '" & StartDate & "'"
			Else
				oDV.RowFilter = "PlanStart <= '" & StartDate & "' and PlanComplete >= '" & StartDate & "'"
			End If

			TotalHoursFromToday = 0

			If oDV.Count > 0 Then
				For Each row In oDV
					bIncludeHolidays = True
					lTaskKey = CLng(u.OverrideNull(row.Item("TaskKey")))
					' Hours, not AssignedHours, is the base here.
					dHours = CDbl(u.OverrideNull(row.Item("Hours"), 0, 2))   'Changed rounding from 1 to 2
					dActualHours = CDbl(u.OverrideNull(row.Item("ActualHours"), 0, 2))
					dTaskDur = CDbl(u.OverrideNull(row.Item("PlanDuration"), 0, 2))
					dtStart = CDate(u.OverrideNull(row.Item("PlanStart"), Now.ToShortDateString))
					dtEnd = CDate(u.OverrideNull(row.Item("PlanComplete"), Now.ToShortDateString))
					bWorkAnyDay = IIf(u.OverrideNull(row.Item("WorkAnyDay"), 0) = 1, True, False)
					dPercComp = u.OverrideNull(row.Item("PercComp"), 0, 2)

					' PercComp wins over ActualHours: 40 hours at 25% leave 30; 0% with 12 actual
					' leave 28; neither leaves all 40. A negative result is held at 0.
					If dPercComp = 0 And dActualHours = 0 Then
						dRemainHours = dHours
					Else
						If dPercComp > 0 Then
							dRemainHours = dHours * (100 - dPercComp) / 100
						Else
							dRemainHours = dHours - dActualHours
						End If
					End If
					If dRemainHours < 0 Then dRemainHours = 0

					' Only plans that began before TodayDate are adjusted.
					If DateDiff(DateInterval.Day, dtStart, TodayDate) > 0 Then
						bWorkDay(1) = IIf(row.Item("WorkSun") = 1, True, False)
						bWorkDay(2) = IIf(row.Item("WorkMon") = 1, True, False)
						bWorkDay(3) = IIf(row.Item("WorkTue") = 1, True, False)
						bWorkDay(4) = IIf(row.Item("WorkWed") = 1, True, False)
						bWorkDay(5) = IIf(row.Item("WorkThur") = 1, True, False)
						bWorkDay(6) = IIf(row.Item("WorkFri") = 1, True, False)
						bWorkDay(7) = IIf(row.Item("WorkSat") = 1, True, False)
						' The task's weekday flags go to the separate project calendar so
						' CalcDuration counts only the days the task may be worked.
						moDayMgrProject.LoadProjectWorkDays(bWorkDay)
						' Remaining work is spread from today: for example, if CalcDuration
						' returns 3 for today through the plan end and 30 hours remain, the rate
						' is 10 per day.
						dtStart = TodayDate
						dTaskDur = moDayMgrProject.CalcDuration(dtStart, dtEnd, dTaskDur, bWorkAnyDay)
					End If

					' Zero duration counts as one day, as in TotalHours.
					If dTaskDur = 0 Then dTaskDur = 1
					' Personal days are counted over the possibly moved start through the plan
					' end, so they match the recalculated duration.
					dUserWorkDays = PersonalDaysOff(dtStart, dtEnd)

					' Same divisor rule as TotalHours, applied to the remaining hours.
					If dTaskDur = dUserWorkDays Then
						dDaysOff = dTaskDur
						bIncludeHolidays = False
					Else
						dDaysOff = dTaskDur - dUserWorkDays
						If dDaysOff < 0 Then dDaysOff = 0
					End If

					'added the below line to protect against attempting to divide by zero
					dDailyHours = CDbl(u.SafeDiv(dRemainHours, dDaysOff, dRemainHours))

					'take the remaining task for day and see if it applies for the day's current hours
					If dDailyHours > 0 And dDaysOff > 0 Then
						If u.OverrideNull(row.Item("WorkAnyDay"), 0) = 1 Then
							' Same weekday and IsWorkDay test as TotalHours, checked against the
							' user's calendar.
							If moDayMgr.IsWorkDay(StartDate, False, False, bIncludeHolidays) Then TotalHoursFromToday += dDailyHours
						Else
							Select Case Weekday(StartDate)
								Case 1
									If row.Item("WorkSun") = 1 And moDayMgr.IsWorkDay(StartDate, True, False, bIncludeHolidays) Then TotalHoursFromToday += dDailyHours
								Case 2
									If row.Item("WorkMon") = 1 And moDayMgr.IsWorkDay(StartDate, True, False, bIncludeHolidays) Then TotalHoursFromToday += dDailyHours
								Case 3
									If row.Item("WorkTue") = 1 And moDayMgr.IsWorkDay(StartDate, True, False, bIncludeHolidays) Then TotalHoursFromToday += dDailyHours
								Case 4
									If row.Item("WorkWed") = 1 And moDayMgr.IsWorkDay(StartDate, True, False, bIncludeHolidays) Then TotalHoursFromToday += dDailyHours
								Case 5
									If row.Item("WorkThur") = 1 And moDayMgr.IsWorkDay(StartDate, True, False, bIncludeHolidays) Then TotalHoursFromToday += dDailyHours
								Case 6
									If row.Item("WorkFri") = 1 And moDayMgr.IsWorkDay(StartDate, True, False, bIncludeHolidays) Then TotalHoursFromToday += dDailyHours
								Case 7
									If row.Item("WorkSat") = 1 And moDayMgr.IsWorkDay(StartDate, True, False, bIncludeHolidays) Then TotalHoursFromToday += dDailyHours
							End Select
						End If
					End If
				Next
			End If
			oDV.Dispose()

			' Event hours are added as in TotalHours, which again needs mcolUserEvent already
			' built.
			If mcolUserEvent.ContainsKey(UserKey) Then
				TotalHoursFromToday += mcolUserEvent.Item(UserKey)(Slot)
			End If

		End Function
		''' <summary>
		''' Returns one row for each assignment that puts hours on the date, using TotalHours's
		''' rules and carrying AssignedHours and the daily share; calendar events are not included.
		''' </summary>
		Private Function TotalHoursDetail _
			(ByVal oDV As DataView, _
			 ByVal StartDate As Date, _
			 ByVal UserKey As Long, _
			 Optional ByVal sFilter As String = "") As DataTable

			'Used to create tooltip detail in Traffic Across
			'formula for determining hours available for day based
			'on day is in the middel of the task
			'messed with so don't change
			'added onto f personal days off
			'******* Declaration block ***************************************************************************

			Dim dDailyHours		As Double
			Dim dTaskDaily		As Double

			Dim dTaskDur			As Double
			Dim dUserWorkDays		As Double
			Dim dDaysOff As Double
			Dim row				As DataRowView
			Dim lTaskKey			As Long
			Dim bShowRecord As Boolean
			Dim bIncludeHolidays As Boolean

			Dim dt As DataTable
			Dim drNew As DataRow

			'**************************************************************************************************************

			dt = New DataTable
			' Column names match the assignment result, with Hours holding the daily share.
			With dt.Columns
				.Add("ProjectKey", Type.GetType("System.Int64"))
				.Add("ProjectNumber", Type.GetType("System.String"))
				.Add("ProjectName", Type.GetType("System.String"))
				.Add("TaskKey", Type.GetType("System.Int64"))
				.Add("TaskID", Type.GetType("System.String"))
				.Add("TaskName", Type.GetType("System.String"))
				.Add("Description", Type.GetType("System.String"))
				.Add("PlanDuration", Type.GetType("System.Decimal"))
				.Add("PlanStart", Type.GetType("System.DateTime"))
				.Add("PlanComplete", Type.GetType("System.DateTime"))
				.Add("AssignedHours", Type.GetType("System.Decimal"))
				.Add("Hours", Type.GetType("System.Decimal"))
			End With

			' Same date-coverage filter as TotalHours.
			If Len(sFilter) > 0 Then
				oDV.RowFilter = sFilter & " AND PlanStart <= '" & StartDate & "' and PlanComplete >= '" & StartDate & "'"
			Else
				oDV.RowFilter = "PlanStart <= '" & StartDate & "' and PlanComplete >= '" & StartDate & "'"
			End If

			If oDV.Count > 0 Then
				For Each row In oDV
					bIncludeHolidays = True
					lTaskKey = CLng(u.OverrideNull(row.Item("TaskKey")))
					dTaskDaily = CDbl(u.OverrideNull(row.Item("AssignedHours"), 0, 2))   'Changed rounding from 1 to 2
					dTaskDur = CDbl(u.OverrideNull(row.Item("PlanDuration"), 0, 2))
					' A zero duration counts as one day.
					If dTaskDur = 0 Then dTaskDur = 1

					'used in calculation of available hours.
					dTaskDaily = CDbl(u.SafeDiv(dTaskDaily, dTaskDur, dTaskDaily))  'Daily
					dTaskDaily *= dTaskDur

					' Same days-off divisor rule as TotalHours.
					dUserWorkDays = CDbl(PersonalDaysOff(CDate(u.OverrideNull(row.Item("PlanStart"), "")), CDate(u.OverrideNull(row.Item("PlanComplete"), ""))))

					If dTaskDur = dUserWorkDays Then
						dDaysOff = dTaskDur
						bIncludeHolidays = False
					Else
						dDaysOff = dTaskDur - dUserWorkDays
						If dDaysOff < 0 Then dDaysOff = 0
					End If
					'added the below line to protect against attempting to divide by zero
					dDailyHours = CDbl(u.SafeDiv(dTaskDaily, dDaysOff, dTaskDaily))  'Daily

					'take the remaining task for day and see if it applies for the day's current hours
					If dDailyHours > 0 And dDaysOff > 0 Then
						' A row is written only when the task passes the same weekday and
						' IsWorkDay test that would add its hours in TotalHours.
						bShowRecord = False
						If u.OverrideNull(row.Item("WorkAnyDay"), 0) = 1 Then
							If moDayMgr.IsWorkDay(StartDate, False, False, bIncludeHolidays) Then bShowRecord = True
						Else
							Select Case Weekday(StartDate)
								Case 1
									If row.Item("WorkSun") = 1 And moDayMgr.IsWorkDay(StartDate, True, False, bIncludeHolidays) Then bShowRecord = True
								Case 2
									If row.Item("WorkMon") = 1 And moDayMgr.IsWorkDay(StartDate, True, False, bIncludeHolidays) Then bShowRecord = True
								Case 3
									If row.Item("WorkTue") = 1 And moDayMgr.IsWorkDay(StartDate, True, False, bIncludeHolidays) Then bShowRecord = True
								Case 4
									If row.Item("WorkWed") = 1 And moDayMgr.IsWorkDay(StartDate, True, False, bIncludeHolidays) Then bShowRecord = True
								Case 5
									If row.Item("WorkThur") = 1 And moDayMgr.IsWorkDay(StartDate, True, False, bIncludeHolidays) Then bShowRecord = True
								Case 6
									If row.Item("WorkFri") = 1 And moDayMgr.IsWorkDay(StartDate, True, False, bIncludeHolidays) Then bShowRecord = True
								Case 7
									If row.Item("WorkSat") = 1 And moDayMgr.IsWorkDay(StartDate, True, False, bIncludeHolidays) Then bShowRecord = True
							End Select
						End If
						If bShowRecord Then
							drNew = dt.NewRow
							drNew.Item("ProjectKey") = u.OverrideNull(row.Item("ProjectKey"), 0)
							drNew.Item("ProjectNumber") = u.OverrideNull(row.Item("ProjectNumber"), "")
							drNew.Item("ProjectName") = u.OverrideNull(row.Item("ProjectName"), "")
							drNew.Item("TaskKey") = u.OverrideNull(row.Item("TaskKey"), 0)
							drNew.Item("TaskID") = u.OverrideNull(row.Item("TaskID"), "")
							drNew.Item("TaskName") = u.OverrideNull(row.Item("TaskName"), "")
							drNew.Item("Description") = u.OverrideNull(row.Item("Description"), "")
							drNew.Item("PlanDuration") = u.OverrideNull(row.Item("PlanDuration"), "")
							drNew.Item("PlanStart") = u.OverrideNull(row.Item("PlanStart"), "")
							drNew.Item("PlanComplete") = u.OverrideNull(row.Item("PlanComplete"), "")
							' AssignedHours holds the plan total and Hours the daily share; for
							' example 40 and 10 when one of five days is off.
							drNew.Item("AssignedHours") = dTaskDaily
							drNew.Item("Hours") = dDailyHours
							dt.Rows.Add(drNew)
						End If
					End If
				Next
			End If
			' The copied view is disposed here; the new table is returned.
			oDV.Dispose()
			Return dt

		End Function
		''' <summary>
		''' Returns one row for each task that passes sFilter, with its remaining hours and daily
		''' share, worked out as in TotalHoursFromToday. With a single-day range a row must also
		''' pass the weekday and IsWorkDay test for that day; with a longer range every task with a
		''' positive divisor is listed.
		''' </summary>
		Private Function TotalHoursFromTodayDetail _
			(ByVal oDV As DataView, _
			 ByVal TodayDate As Date, _
			 ByVal StartDate As Date, _
			 ByVal EndDate As Date, _
			 ByVal UserKey As Long, _
			 Optional ByVal sFilter As String = "") As DataTable

			'Used for creating/totaling task hours labor loading
			'formula for determining hours available for day based
			'on day is in the middel of the task
			'messed with so don't change
			'added onto f personal days off

			Dim dDailyHours		As Double
			Dim dHours		As Double

			Dim dTaskDur			As Double
			Dim dUserWorkDays		As Double
			Dim dDaysOff As Double
			Dim row				As DataRowView
			Dim lTaskKey			As Long
			Dim bShowRecord As Boolean
			Dim bIncludeHolidays As Boolean

			Dim dt As DataTable
			Dim drNew As DataRow

			Dim dActualHours, dRemainHours As Double
			Dim dtStart, dtEnd As Date
			Dim bWorkAnyDay As Boolean
			Dim dPercComp As Double
			Dim bWorkDay(7) As Boolean

			' Type is always "Task" here, matching the "Calendar" rows built elsewhere.
			dt = New DataTable
			With dt.Columns
				.Add("Type", Type.GetType("System.String"))
				.Add("ProjectKey", Type.GetType("System.Int64"))
				.Add("ProjectFullName", Type.GetType("System.String"))
				.Add("TaskKey", Type.GetType("System.Int64"))
				.Add("FormattedName", Type.GetType("System.String"))
				.Add("Description", Type.GetType("System.String"))
				.Add("PlanDuration", Type.GetType("System.Decimal"))
				.Add("PlanStart", Type.GetType("System.DateTime"))
				.Add("PlanComplete", Type.GetType("System.DateTime"))
				.Add("AssignedHours", Type.GetType("System.Decimal"))
				.Add("Hours", Type.GetType("System.Decimal"))
			End With

			' There is no date filter: the task fetch already bounds the range, and the view
			' arrives fresh from a table copy.
			If Len(sFilter) > 0 Then
				oDV.RowFilter = sFilter
			End If

			' Remaining hours, start moving and divisor follow TotalHoursFromToday step by step.
			If oDV.Count > 0 Then
				For Each row In oDV
					bIncludeHolidays = True
					lTaskKey = CLng(u.OverrideNull(row.Item("TaskKey")))
					dHours = CDbl(u.OverrideNull(row.Item("Hours"), 0, 2))   'Changed rounding from 1 to 2
					dActualHours = CDbl(u.OverrideNull(row.Item("ActualHours"), 0, 2))
					dTaskDur = CDbl(u.OverrideNull(row.Item("PlanDuration"), 0, 2))
					dtStart = CDate(u.OverrideNull(row.Item("PlanStart"), Now.ToShortDateString))
					dtEnd = CDate(u.OverrideNull(row.Item("PlanComplete"), Now.ToShortDateString))
					bWorkAnyDay = IIf(u.OverrideNull(row.Item("WorkAnyDay"), 0) = 1, True, False)
					dPercComp = u.OverrideNull(row.Item("PercComp"), 0, 2)

					' PercComp wins over ActualHours, as in TotalHoursFromToday.
					If dPercComp = 0 And dActualHours = 0 Then
						dRemainHours = dHours
					Else
						If dPercComp > 0 Then
							dRemainHours = dHours * (100 - dPercComp) / 100
						Else
							dRemainHours = dHours - dActualHours
						End If
					End If
					If dRemainHours < 0 Then dRemainHours = 0

					' Plans that began before today are measured from TodayDate on the project
					' calendar.
					If DateDiff(DateInterval.Day, dtStart, TodayDate) > 0 Then
						bWorkDay(1) = IIf(row.Item("WorkSun") = 1, True, False)
						bWorkDay(2) = IIf(row.Item("WorkMon") = 1, True, False)
						bWorkDay(3) = IIf(row.Item("WorkTue") = 1, True, False)
						bWorkDay(4) = IIf(row.Item("WorkWed") = 1, True, False)
						bWorkDay(5) = IIf(row.Item("WorkThur") = 1, True, False)
						bWorkDay(6) = IIf(row.Item("WorkFri") = 1, True, False)
						bWorkDay(7) = IIf(row.Item("WorkSat") = 1, True, False)
						moDayMgrProject.LoadProjectWorkDays(bWorkDay)
						dtStart=TodayDate
						dTaskDur = moDayMgrProject.CalcDuration(dtStart, dtEnd, dTaskDur, bWorkAnyDay)
					End If

					' Zero duration counts as one day.
					If dTaskDur = 0 Then dTaskDur = 1
					dUserWorkDays = PersonalDaysOff(dtStart, dtEnd)

					If dTaskDur = dUserWorkDays Then
						dDaysOff = dTaskDur
						bIncludeHolidays = False
					Else
						dDaysOff = dTaskDur - dUserWorkDays
						If dDaysOff < 0 Then dDaysOff = 0
					End If
					'added the below line to protect against attempting to divide by zero
					dDailyHours = CDbl(u.SafeDiv(dRemainHours, dDaysOff, dRemainHours))

					'take the remaining task for day and see if it applies for the day's current hours
					If dDaysOff > 0 Then
						' Unlike TotalHoursDetail, a task with zero remaining hours is still
						' listed when the divisor is positive.
						bShowRecord = False
						' A zero-day range means one day, so the weekday and IsWorkDay test
						' applies; any longer range skips it.
						If DateDiff(DateInterval.Day, StartDate, EndDate) = 0 Then
							If u.OverrideNull(row.Item("WorkAnyDay"), 0) = 1 Then
								If moDayMgr.IsWorkDay(StartDate, False, False, bIncludeHolidays) Then bShowRecord = True
							Else
								Select Case Weekday(StartDate)
									Case 1
										If row.Item("WorkSun") = 1 And moDayMgr.IsWorkDay(StartDate, True, False, bIncludeHolidays) Then bShowRecord = True
									Case 2
										If row.Item("WorkMon") = 1 And moDayMgr.IsWorkDay(StartDate, True, False, bIncludeHolidays) Then bShowRecord = True
									Case 3
										If row.Item("WorkTue") = 1 And moDayMgr.IsWorkDay(StartDate, True, False, bIncludeHolidays) Then bShowRecord = True
									Case 4
										If row.Item("WorkWed") = 1 And moDayMgr.IsWorkDay(StartDate, True, False, bIncludeHolidays) Then bShowRecord = True
									Case 5
										If row.Item("WorkThur") = 1 And moDayMgr.IsWorkDay(StartDate, True, False, bIncludeHolidays) Then bShowRecord = True
									Case 6
										If row.Item("WorkFri") = 1 And moDayMgr.IsWorkDay(StartDate, True, False, bIncludeHolidays) Then bShowRecord = True
									Case 7
										If row.Item("WorkSat") = 1 And moDayMgr.IsWorkDay(StartDate, True, False, bIncludeHolidays) Then bShowRecord = True
								End Select
							End If
						Else
							' For a multi-day range the task is listed without checking a
							' particular day.
							bShowRecord = True
						End If

						If bShowRecord Then
							drNew = dt.NewRow
							drNew.Item("Type") = "Task"
							drNew.Item("ProjectKey") = u.OverrideNull(row.Item("ProjectKey"), 0)
							drNew.Item("ProjectFullName") = u.OverrideNull(row.Item("ProjectFullName"), "")
							drNew.Item("TaskKey") = u.OverrideNull(row.Item("TaskKey"), 0)
							drNew.Item("FormattedName") = u.OverrideNull(row.Item("FormattedName"), "")
							drNew.Item("Description") = u.OverrideNull(row.Item("Description"), "")
							drNew.Item("PlanDuration") = u.OverrideNull(row.Item("PlanDuration"), "")
							drNew.Item("PlanStart") = u.OverrideNull(row.Item("PlanStart"), "")
							drNew.Item("PlanComplete") = u.OverrideNull(row.Item("PlanComplete"), "")
							' AssignedHours holds the remaining hours and Hours the daily share.
							drNew.Item("AssignedHours") = dRemainHours
							drNew.Item("Hours") = dDailyHours
							dt.Rows.Add(drNew)
						End If
					End If
				Next
			End If
			oDV.Dispose()
			Return dt

		End Function

		''' <summary>
		''' Counts the user's personal days off between two dates inclusive, only on company work
		''' days from Monday to Friday. Despite the variable names at the call sites, the callers
		''' treat this count as days to subtract.
		''' </summary>
		Private Function PersonalDaysOff(ByVal StartDate As Date, ByVal EndDate As Date) As Long

			Dim dClock As Date
			Dim sDate As String
			Dim lDayOfWeek As Integer
			Dim lDayCount As Long
			Dim sStartDate As String = CStr(StartDate)
			Dim sEndDate As String = CStr(EndDate)

			' A reversed range counts as 0.
			If StartDate > EndDate Then Return 0 'exit since this is not possible
			dClock = StartDate 'Initialize the variable

			' A single day counts 1 only when it is a personal day off, a work day and not a
			' weekend.
			If StartDate = EndDate Then
				sDate = dClock.ToShortDateString
				If moDayMgr.IsPersonalDayOff(sDate) And moDayMgr.IsWorkDay(sDate, True, False, False) Then
					lDayOfWeek = CInt(dClock.DayOfWeek)
					If lDayOfWeek <> 6 And lDayOfWeek <> 0 Then
						PersonalDaysOff = 1
					Else
						PersonalDaysOff = 0
					End If
				Else
					PersonalDaysOff = 0
				End If
				Return PersonalDaysOff
			End If

			lDayCount = 0
			' The loop visits every date from start to end inclusive; for example Monday 3/3 to
			' Sunday 3/9 with Wednesday off gives 1.
			Do
				sDate = dClock.ToShortDateString

				'**** February 18, 2008 lost vacation day fix-- QA satisfied *********
				If moDayMgr.IsPersonalDayOff(sDate) And (moDayMgr.IsWorkDay(sDate, True, False, False)) Then
					lDayOfWeek = CInt(dClock.DayOfWeek)
					' DayOfWeek numbers Sunday 0 and Saturday 6, unlike Weekday's 1 and 7 used
					' elsewhere.
					If lDayOfWeek <> 6 And lDayOfWeek <> 0 Then
						lDayCount = lDayCount + 1
					End If
				End If
				dClock = dClock.AddDays(1)
			Loop Until dClock > EndDate
			Return lDayCount

		End Function

		''' <summary>
		''' Builds the image sequence for one bar: a blank lead-in, optional end caps, and completed
		''' and remaining segments, or a milestone. dDayInc sets pixels per day and sImgType sets
		''' the image prefix.
		''' </summary>
		Private Function GetTaskBarImages _
			 (ByVal dteBegin As Date, ByVal dteEnd As Date, _
			 ByVal dteTaskStart As Date, ByVal dteTaskEnd As Date, _
			 ByVal lPercComp As Long, ByVal dDayInc As Double, _
			 ByVal lDur As Long, ByVal lTheme As Long, _
			 ByVal sImgType As String) As String

			Dim sb					As New StringBuilder
			Dim x, y, dCompleteAvail As Double
			Dim dCompletedWork		As Double
			Dim dRemainingWork		As Double

			' x is the day offset of the task start from the window start and y is the task end's
			' overrun past the window end; the inclusive span comes next.
			x = DateDiff("d", dteBegin, dteTaskStart)
			y = DateDiff("d", dteEnd, dteTaskEnd)
			dCompleteAvail = DateDiff("d", dteTaskStart, dteTaskEnd) + 1
			' With progress, completed = span × percent. For example a 10-day task at 50% starting
			' three days before the window gives x = −3, so the span becomes 7 and completed 2,
			' leaving 2 days completed and 5 remaining to draw.
			If lPercComp > 0 Then
				dCompletedWork = CDbl(dCompleteAvail * (lPercComp / 100))
				dRemainingWork = CDbl(dCompleteAvail - dCompletedWork)
				' A start inside the window gets a blank lead-in x days wide; in the month view a
				' task starting 1 March of a non-leap year gets 59 × 2 = 118 px.
				If x > 0 Then
					sb.Append("<img alt='' height=20 width=" & CStr(dDayInc * x) & " border=0 src='../images/blank.gif'>")
				Else
					dCompleteAvail += x
					dCompletedWork += x
					If dCompletedWork < 0 Then dRemainingWork += dCompletedWork
				End If
				If y > 0 Then
					dCompleteAvail -= y
					dRemainingWork -= y
				End If
				' Trimming can push completed past the span or below zero; both are clamped.
				If dCompletedWork > dCompleteAvail Then
					dCompletedWork = dCompleteAvail
					dRemainingWork = 0
				ElseIf dCompletedWork < 0 Then
					dCompletedWork = 0
					dRemainingWork = dCompleteAvail
				End If

				'milestone
				If lDur = 0 Then
					' Zero duration draws a 20 px milestone, the completed image at 100%.
					If lPercComp = 100 Then
						sb.Append("<img alt='' height=20 width=20 border=0 src='../images/" _
							& lTheme & "/gantt_" & sImgType & "milestonecomp.gif'>")
					Else
						sb.Append("<img alt='' height=20 width=20 border=0 src='../images/" _
							& lTheme & "/gantt_" & sImgType & "milestone.gif'>")
					End If
				Else
					'displays the end line, if it is blank image bar
					If x >= 0 Then
						sb.Append("<img alt='' height=20 width=1 border=0 src='../images/" _
							& lTheme & "/gantt_" & sImgType & "lineend.gif'>")
					End If

					'completed work bar
					If dCompletedWork > 0 Then
						' Segment widths are days × dDayInc and may be fractional.
						sb.Append("<img alt='' height=20 width=" & CStr(dCompletedWork * dDayInc) _
							& " border=0 src='../images/" _
							& lTheme & "/gantt_" & sImgType & "line2.gif'>")
					End If

					'not completed work bar
					If dRemainingWork > 0 Then
						sb.Append("<img alt='' height=20 width=" & CStr(dRemainingWork * dDayInc) _
							& " border=0 src='../images/" _
							& lTheme & "/gantt_" & sImgType & "line1.gif'>")
					End If

					If y <= 0 Then
						sb.Append("<img alt='' height=20 width=1 border=0 src='../images/" _
							& lTheme & "/gantt_" & sImgType & "lineend.gif'>")
					End If
				End If
			Else 'when % comp = 0 then
				' With 0%, including every baseline, the visible span is one remaining-work
				' segment: a March task in the month view draws 31 × 2 = 62 px.
				If x > 0 Then
					sb.Append("<img alt='' height=20 width=" & CStr(dDayInc * x) _
						& " border=0 src='../images/blank.gif'>")
				Else
					dCompleteAvail += x
				End If

				If y > 0 Then
					dCompleteAvail -= y
				End If

				' Zero-duration tasks draw a milestone instead of a bar.
				If lDur = 0 Then
					' Baseline milestones always use the unprefixed completed milestone image.
					If sImgType = "bl_" Or sImgType = "sbl_" Then
						sb.Append("<img alt='' height=20 width=20 border=0 src='../images/" _
							& lTheme & "/gantt_" & "milestonecomp.gif'>")
					Else
						If lPercComp = 100 Then
							sb.Append("<img alt='' height=20 width=20 border=0 src='../images/" _
								& lTheme & "/gantt_" & sImgType & "milestonecomp.gif'>")
						Else
							sb.Append("<img alt='' height=20 width=20 border=0 src='../images/" _
								& lTheme & "/gantt_" & sImgType & "milestone.gif'>")
						End If
					End If
				Else
					'displays the end line, if it is blank image bar
					If x >= 0 Then
						sb.Append("<img alt='' height=20 width=1 border=0 src='../images/" _
							& lTheme & "/gantt_" & sImgType & "lineend.gif'>")
					End If
					' The trimmed span is drawn as one segment.
					sb.Append("<img alt='' height=20 width=" & CStr(dCompleteAvail * dDayInc) _
						& " border=0 src='../images/" _
						& lTheme & "/gantt_" & sImgType & "line1.gif'>")
					If y <= 0 Then
						sb.Append("<img alt='' height=20 width=1 border=0 src='../images/" _
							& lTheme & "/gantt_" & sImgType & "lineend.gif'>")
					End If
				End If
			End If

			' The markup goes into the bar's table cell in DisplayTasks.
			GetTaskBarImages = sb.ToString

		End Function

	End Class
End Namespace
