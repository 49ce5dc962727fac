' Builds and runs the traffic hot sheet report. run puts together a task query from buildSelect,
' buildRestrict and buildWhere, adds two grouping columns and an order, and loads the matching
' tasks. It then walks up the summary-task chain, fetching missing parent rows for up to five
' passes and merging them into the same table. When showOnKey is 2, each task is expanded into one
' row per weekday it spans. A timeline-segment row filter may follow, and the sorted view is
' handed to rptTrafficHotSheet. buildWhere turns pipe-delimited criteria into SQL conditions, and
' restrictToGLCompany adds a per-user GL company restriction.
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Imports System.Web

Namespace Reports.StandardReports
''' <summary>
''' run is the entry point. The Shared builder functions take all their inputs as arguments, so they
''' can be called without an instance of the report.
''' </summary>
Public Class TrafficHotSheet
	Inherits GALTEVIO.Reports.Framework.StandardReportBase

	''' <summary>
	''' Every path returns the base-class response. Report rows go to rpt, and the no-data cases are
	''' recorded through appendError.
	''' </summary>
	Public Overrides Function run(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
		' When initReport fails, the method returns before reading parms, so criteria and options
		' are only read after initialization succeeds.
		If Not initReport(request) Then
			Return Me.response
		End If

		Dim loopCount As Integer
		Dim whereClause, selectClause, restrictClause As String
		Dim groupByKey1, groupByKey2, showOnKey As Long
		Dim removeSegmentFilter As Short

		'Report Parameters from the request collection
		Dim criteria As ASObject = parms("criteria")
		Dim options As ASObject = parms("options")

		'These report options must have values (options)
		groupByKey1 = u.OverrideBlank(options("GroupByKey1"), 0, "")
		groupByKey2 = u.OverrideBlank(options("GroupByKey2"), 0, "")
		' showOnKey picks the date used for month grouping and ordering. A value of 1 uses
		' PlanComplete and any other value uses PlanStart; 2 also triggers the one-row-per-weekday
		' expansion further down.
		showOnKey = u.OverrideBlank(options("ShowOnKey"), 0, "")
		removeSegmentFilter = u.OverrideBlank(options("removeSegmentFilter"), 0, "") 'Show tasks regardless of templates when 1
		' loopCount caps the summary-task walk below at five passes.
		loopCount = 0

		Dim sql As String = ""
		selectClause = buildSelect()
		' restrictClause is either empty or an INNER JOIN fragment, so it must sit between the
		' FROM/JOIN text of selectClause and the WHERE text.
		restrictClause = buildRestrict(criteria, companyKey, userKey)
		whereClause = buildWhere(criteria, companyKey, userKey)
		Dim orderBy As String = ""

		Dim timelines As New Hashtable
		Dim tasks As New Hashtable

		reportName = "TrafficHotsheet"
		rpt = New rptTrafficHotSheet

		Dim row As DataRow
		Dim GroupByCode1, GroupByCode2 As String

		GroupByCode1 = ""
		' Both Select Case blocks always assign a value, with Case Else giving an empty string
		' column. That way GroupHeader1 and GroupHeader2 exist in every result, and the later sort
		' on them always finds its columns. Each fragment starts with a comma because it is
		' appended after the last select column.
		Select Case groupByKey1
			Case 0		'Group By Project
				GroupByCode1 = ", ProjectNumber + ' - ' + ProjectName AS GroupHeader1"
			Case 1		'Group By Segment
				GroupByCode1 = ", CASE WHEN ISNULL(t.TimelineSegmentKey, 0) > 0 THEN ts.SegmentName ELSE 'No Segment' END AS GroupHeader1"
			Case 2		'Month / Year
				If showOnKey = 1 Then
					GroupByCode1 = ", t.PlanComplete AS GroupHeader1"
				Else
					GroupByCode1 = ", t.PlanStart AS GroupHeader1"
				End If
			Case Else
				GroupByCode1 = ", '' AS GroupHeader1"
		End Select
		GroupByCode2 = ""
		Select Case groupByKey2
			Case 0		'Group By Project
				GroupByCode2 = ", ProjectNumber + ' - ' + ProjectName AS GroupHeader2"
			Case 1		'Group By Segment
				GroupByCode2 = ", CASE WHEN ISNULL(t.TimelineSegmentKey, 0) > 0 THEN ts.SegmentName ELSE 'No Segment' END AS GroupHeader2"
			Case 2		'Month / Year
				If showOnKey = 1 Then
					GroupByCode2 = ", t.PlanComplete AS GroupHeader2"
				Else
					GroupByCode2 = ", t.PlanStart AS GroupHeader2"
				End If
			Case Else
				GroupByCode2 = ", '' AS GroupHeader2"
		End Select

		' Splices the two group columns in front of the main FROM. The match relies on buildSelect
		' producing the text "FROM tTask t (nolock)"; the tActivity subqueries do not match it.
		' Because selectClause is reused for the parent-task fetches below, those rows also carry
		' the group columns when merged.
		selectClause = selectClause.Replace("FROM tTask t (nolock)", GroupByCode1 & GroupByCode2 & " FROM tTask t (nolock)")

		' This orders only the SQL result, and a groupByKey1 outside 0 to 2 leaves it empty.
		' DisplaySegmentName is a select alias, which SQL Server accepts in ORDER BY.
		Select Case groupByKey1
			Case 0
				orderBy = " Order By ProjectNumber DESC"
			Case 1
				orderBy = " Order By DisplaySegmentName DESC"
			Case 2
				If showOnKey = 1 Then
					orderBy = " Order By t.PlanComplete ASC"
				Else
					orderBy = " Order By t.PlanStart ASC"
				End If
		End Select

		' The parts go in the order select, team join, where, order. Swapping restrict and where
		' would place a JOIN after WHERE.
		sql = selectClause & restrictClause & whereClause & orderBy

		d.RemoveParameters(False)
		dt = d.ExecuteDataTable(CommandType.Text, sql)
		If d.Populated Then

			' Seeding timelines with key 0 makes the While condition true for the first pass. 0 is
			' also the SummaryTaskKey of tasks without a scheduled summary, and it is removed
			' again after the rows are scanned.
			timelines.Add(0L, 0)

			' Walks up the summary-task hierarchy one level per pass. Each pass collects the
			' SummaryTaskKey of every loaded row, drops keys whose task is already loaded, fetches
			' the rest one by one and queues their own parents. It stops when nothing is left or
			' after five passes. Example: task 10 sits under 7, which sits under 3, and 3 has no
			' summary. Pass 1 fetches 7 and queues 3. Pass 2 finds 7 loaded, fetches 3, whose -1
			' queues nothing, and timelines ends empty.
			While timelines.Count > 0 And loopCount < 5
				' tasks maps every loaded TaskKey to 0. dt includes rows merged in earlier passes,
				' which is how already fetched parents are recognized.
				For Each row In dt.Rows ' Mark all tasks already loaded
					tasks.Add(CType(row("TaskKey"), Long), 0)
					If Not timelines.ContainsKey(u.OverrideNull(row("SummaryTaskKey"), 0)) Then
						timelines.Add(u.OverrideNull(row("SummaryTaskKey"), 0), 0)
					End If
				Next
				timelines.Remove(0L)

				Dim timeline As DictionaryEntry
				For Each timeline In timelines
					' A queued summary key that is itself a loaded row is flagged -1, and the next
					' loop drops it from timelines so it is not fetched again.
					If tasks.ContainsKey(CType(timeline.Key, Long)) Then
						tasks(CType(timeline.Key, Long)) = -1
					End If
				Next
				Dim task As DictionaryEntry
				For Each task In tasks
					If task.Value < 0 Then
						timelines.Remove(CType(task.Key, Long))
					End If
				Next

				' The fetch uses only selectClause and a TaskKey condition, with no team join,
				' criteria or company filter. A parent is therefore loaded even when it would not
				' match the report criteria itself.
				For Each timeline In timelines

					'Get the task row.
					whereClause = " WHERE t.TaskKey = " & CStr(timeline.Key)
					sql = selectClause & whereClause
					d.RemoveParameters(False)
					row = d.ExecuteDataRow(CommandType.Text, sql)

					If d.Populated Then
						' Merge appends the fetched row to the report table, so the next pass sees
						' it as loaded and it reaches the report output.
						Me.dt.Merge(row.Table)
						' The value is the fetched task's own summary key, or -1 when that key is
						' null or 0. A value other than 0 marks a row fetched in this pass.
						tasks.Add(CLng(timeline.Key), CLng(IIf(u.OverrideNull(row("SummaryTaskKey"), -1) = 0, -1, u.OverrideNull(row("SummaryTaskKey"), -1))))
					End If
				Next

				' Remove all tasks that are already loaded
				For Each task In tasks
					' Fetched tasks leave the queue. A positive value queues that parent for the
					' next pass, and -1 queues nothing.
					If task.Value <> 0 Then
						timelines.Remove(CLng(task.Key))
						If task.Value > 0 And Not timelines.ContainsKey(CLng(task.Value)) Then
							timelines.Add(CLng(task.Value), 0)
						End If
					End If
				Next

				' Clear the tasks Hashtable. We are going to refill it with the next add to timeleine Hashtable
				tasks.Clear()
				' The clear is needed because the next pass re-adds every row of dt, and
				' Hashtable.Add throws on a key already present.
				loopCount += 1
			End While
		Else
			' No task matched the main query, so the hierarchy walk is skipped.
			appendError("No Data Found", "row", "", "")
		End If


		If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then

			' Multi-Month Expansion
			If showOnKey = 2 Then
				' Despite its name, months holds a day count: the days between the start and end
				' criteria, each falling back to the same defaults buildWhere uses. The inner loop
				' runs months + 1 times, visiting each day from the start criterion through the
				' end criterion.
				Dim months As Integer = DateDiff(DateInterval.Day, u.OverrideBlank(criteria("TaskStartDate"), #1/2/1900#, ""), u.OverrideBlank(criteria("TaskEndDate"), #1/1/2079#, ""))
				Dim dtTemp As New DataTable
				' GroupHeader1 is typed DateTime so the later sort on it is chronological.
				dtTemp.Columns.Add(New DataColumn("GroupHeader1", Type.GetType("System.DateTime")))

				dtTemp.Columns.Add(New DataColumn("GroupHeader2"))
				dtTemp.Columns.Add(New DataColumn("Project"))
				dtTemp.Columns.Add(New DataColumn("ProjectColor"))
				dtTemp.Columns.Add(New DataColumn("AssignedNames"))
				dtTemp.Columns.Add(New DataColumn("TaskID"))
				dtTemp.Columns.Add(New DataColumn("TaskName"))
				dtTemp.Columns.Add(New DataColumn("TaskType"))
				dtTemp.Columns.Add(New DataColumn("SummaryTaskName"))
				dtTemp.Columns.Add(New DataColumn("DisplaySegmentName"))
				dtTemp.Columns.Add(New DataColumn("TimelineSegmentKey"))
				dtTemp.Columns.Add(New DataColumn("PlanStart", Type.GetType("System.DateTime")))
				dtTemp.Columns.Add(New DataColumn("PlanComplete", Type.GetType("System.DateTime")))
				Dim drow As DataRow

				For Each row In dt.Rows
					' elseDate starts one day before the start criterion because the loop adds a
					' day before testing it.
					Dim elseDate As Date = DateAdd(DateInterval.Day, -1, u.OverrideBlank(criteria("TaskStartDate"), #1/2/1900#, ""))
					Dim start As Date = row("PlanStart")
					Dim finish As Date = row("PlanComplete")
					For dayIndex As Integer = 0 To months
						elseDate = DateAdd(DateInterval.Day, 1, elseDate)
						' A day is emitted only when it lies within PlanStart to PlanComplete and
						' Weekday gives 2 to 6, which is Monday to Friday with the default
						' Sunday-first week. Example: a task planned from a Friday through the
						' next Tuesday, fully inside the criteria, yields rows for Friday, Monday
						' and Tuesday.
						If elseDate >= start And elseDate <= finish Then
							If Weekday(elseDate) > 1 And Weekday(elseDate) < 7 Then
								drow = dtTemp.NewRow()
								drow("GroupHeader1") = elseDate
								drow("GroupHeader2") = row("GroupHeader2")
								drow("Project") = row("Project")
								drow("ProjectColor") = row("ProjectColor")
								drow("TaskID") = row("TaskID")
								drow("TaskName") = row("TaskName")
								drow("TaskType") = row("TaskType")
								drow("SummaryTaskName") = row("SummaryTaskName")
								drow("DisplaySegmentName") = row("DisplaySegmentName")
								drow("TimelineSegmentKey") = row("TimelineSegmentKey")
								' PlanStart is overwritten with the day itself, while PlanComplete
								' keeps the task's real finish.
								drow("PlanStart") = elseDate
								drow("PlanComplete") = row("PlanComplete")
								drow("AssignedNames") = row("AssignedNames")
								dtTemp.Rows.Add(drow)
							End If
						End If
					Next

				Next
				' The expanded table replaces the query result for display. Columns not copied,
				' such as TaskKey or ProjectNumber, are absent from this view.
				dv = dtTemp.DefaultView
			Else
				dv = dt.DefaultView
			End If


			' Get timelines
			Dim sqlTimeline As String = "SELECT * From tTimelineSegment WHERE CompanyKey = " & companyKey
			d.RemoveParameters(False)
			Dim dttimeline As DataTable = d.ExecuteDataTable(CommandType.Text, sqlTimeline)
			Dim hasTimeLine As Boolean = False
			If dttimeline IsNot Nothing Then
				If dttimeline.Rows.Count > 0 Then hasTimeLine = True
			End If
			If hasTimeLine And removeSegmentFilter = 1 Then hasTimeLine = False     ' With multiple templates, removing the filter will show data in a degenerate way. Remove the filter.
			If hasTimeLine Then
				' With ShowSummaryTasks at 0, only rows linked to a segment remain. Any other
				' value also requires TaskType 2, which removes merged parent rows of another
				' TaskType, since only the main query filtered on TaskType.
				If u.OverrideBlank(options("ShowSummaryTasks"), 0, "") = 0 Then
					dv.RowFilter = "TimelineSegmentKey > 0"
				Else
					dv.RowFilter = "TaskType = 2 AND TimelineSegmentKey > 0"
				End If
			End If

			' This sort, not the SQL ORDER BY, sets the order the report sees. With showOnKey 2,
			' GroupHeader1 is the expanded day.
			dv.Sort = " GroupHeader1 ASC, GroupHeader2 ASC"
			rpt.DataSource = dv
			' The report gets the raw option values, apart from showOnKey, which was already
			' converted.
			rpt.calendarName = options("CalendarName")
			rpt.groupByKey1 = options("GroupByKey1")
			rpt.groupByKey2 = options("GroupByKey2")
			rpt.showOnKey = showOnKey
			rpt.showSummaryTasks = options("ShowSummaryTasks")
		ElseIf errorsExist = False Then
			' The message is added only while errorsExist is False, so an earlier recorded error
			' suppresses it.
			appendError("No Data Found", "row", "", "")
		End If

		' runReport is skipped once an error is recorded, but setEndTime and the response return
		' still happen.
		If errorsExist = False Then runReport()

		setEndTime()
		Return Me.response

	End Function

	''' <summary>
	''' The three optional lengths cap ProjectName, TaskName and SummaryTaskName, and the segment
	''' names through LEFT. run uses the defaults 100, 500 and 200.
	''' </summary>
	Public Shared Function buildSelect(Optional ByVal ProjectNameLength = 100, Optional ByVal TaskNameLength = 500, Optional ByVal TimelineNameLength = 200) As String
		Dim s As String
		' SummaryTaskKey is 0 unless the summary task has ScheduleTask = 1, which limits the
		' hierarchy walk in run to scheduled parents. TimelineProjectKey joins the segment and
		' project keys with an underscore, with null read as 0: segment 4 on project 12 gives
		' "4_12", and no segment gives "0_12". The INNER JOINs to tProject and tProjectStatus drop
		' tasks lacking either, and run matches the FROM text here, so keep it unchanged.
		s = "SELECT   ISNULL(c.CompanyName, 'No Client') AS CompanyName," & _
			"   CustomerID," & _
			"   LEFT(ProjectName," & ProjectNameLength & ") AS ProjectName," & _
			"   ProjectNumber," & _
			"   ProjectNumber + ' - ' + LEFT(ProjectName," & ProjectNameLength & ") AS Project," & _
			"   t.TaskKey," & _
			"   LEFT(t.TaskName," & TaskNameLength & ") AS TaskName," & _
			"   t.TaskLevel + 2 AS TaskLevel," & _
			"   t.TaskType," & _
			"   CASE t2.ScheduleTask WHEN 1 THEN t.SummaryTaskKey ELSE 0 END AS SummaryTaskKey," & _
			"   LEFT(t2.TaskName," & TaskNameLength & ") AS SummaryTaskName," & _
			"   t2.TaskID AS SummaryTaskID," & _
			"   t.PlanStart," & _
			"   t.PlanComplete," & _
			"   t.PercComp," & _
			"   t.TrackBudget," & _
			"   t.ScheduleTask," & _
			"   t.ConstraintDayOfTheWeek," & _
			"   t.TCProjectStatusKey," & _
			"   pst.ProjectStatusID as TCProjectStatusID," & _
			"   t.ShowDescOnEst," & _
			"   LEFT(t.TimelineSegmentDisplayName," & TimelineNameLength & ") AS TimelineSegmentDisplayName," & _
			"   t.WorkTypeKey," & _
			"   wt.WorkTypeID," & _
			"   wt.WorkTypeName," & _
			"   t.HourlyRate," & _
			"   t.Markup," & _
			"   t.IOCommission," & _
			"   t.BCCommission," & _
			"   t.ScheduleTask," & _
			"   t.WorkAnyDay," & _
			"   t.AllowAnyone," & _
			"   t.ExcludeFromStatus," & _
			"   t.AllowAllocatedHours," & _
			"   t.TaskAssignmentTypeKey," & _
			"   t.TaskID, " & _
			"   ISNULL(t.TaskConstraint, 0) AS TaskConstraint," & _
			"   Case When ISNULL(t.TaskConstraint, 0) = 1 Then 'Must Start On' WHEN ISNULL(t.TaskConstraint, 0) = 2 THEN 'Must Finish On' WHEN ISNULL(t.TaskConstraint, 0) = 3 THEN 'Finish No Earlier Than' WHEN ISNULL(t.TaskConstraint, 0) = 4 THEN 'Finish No Later Than' WHEN ISNULL(t.TaskConstraint, 0) = 5 THEN 'Start No Earlier Than' WHEN ISNULL(t.TaskConstraint, 0) = 6 THEN 'Start no Later Than' WHEN ISNULL(t.TaskConstraint, 0) = 7 THEN 'Duration Of Project' Else 'As Soon As Possible' END AS ConstraintName," & _
			"   t.EstHours," & _
			"   t.ProjectOrder," & _
			"   t.ProjectKey," & _
			"   t.TaskStatus," & _
			"   t.TotalActualHours," & _
			"   t.TotalAllocatedHours," & _
			"   t.AssignedNames," & _
			"   t.PlanDuration," & _
			"   t.ActStart," & _
			"   t.ActComplete," & _
			"   t.BaseStart," & _
			"   t.BaseComplete," & _
			"   t.HideFromClient," & _
			"   t.TaskPriorityKey," & _
			"   tp.PriorityName," & _
			"   t.Description," & _
			"   t.ConstraintDate," & _
			"   t.DueBy," & _
			"   t.ShowOnCalendar," & _
			"   t.EventStart," & _
			"   t.EventEnd," & _
			"   t.PercCompSeparate," & _
			"   t.Comments," & _
			"   p.ClientKey," & _
			"   p.StartDate as ProjectStartDate," & _
			"   p.CompleteDate as ProjectCompleteDate," & _
			"   p.PercComp as ProjectPercComp," & _
			"   p.WorkMon," & _
			"   p.WorkTue," & _
			"   p.WorkWed," & _
			"   p.WorkThur," & _
			"   p.WorkFri," & _
			"   p.WorkSat," & _
			"   p.WorkSun," & _
			"   p.StatusNotes," & _
			"   p.DetailedNotes," & _
			"   ps.Locked," & _
			"   p.ProjectColor," & _
			"   p.ScheduleLockedByKey," & _
			"   p.ScheduleDirection," & _
			"   t.DisplayOrder," & _
			"   p.ProjectStatusKey," & _
			"   ps.ProjectStatus," & _
			"   ps.ProjectStatusID," & _
			"   pbs.ProjectBillingStatusKey, pbs.ProjectBillingStatus, pbs.ProjectBillingStatusID," & _
			"   ISNULL(u.UserName, 'No Account Manager') AS UserName," & _
			"   u.UserKey as AccountManager," & _
			"   ISNULL(upm.UserName, 'No Project Manager') AS ProjectManagerName," & _
			"   upm.UserKey as ProjectManager," & _
			"   ISNULL(pt.ProjectTypeName, 'No Project Type') AS ProjectTypeName," & _
			"   pt.ProjectTypeKey," & _
			"   ISNULL(ca.CampaignName, 'No Campaign') AS CampaignName," & _
			"   ca.CampaignKey," & _
			"   ISNULL(cps.SegmentName, 'No Campaign Segment') AS CampaignSegmentName," & _
			"   cps.CampaignSegmentKey," & _
			"   ts.SegmentName," & _
			"   ts.TimelineSegmentKey," & _
			"   CAST(ISNULL(ts.TimelineSegmentKey, 0) as varchar) + '_' + CAST(ISNULL(p.ProjectKey, 0) as varchar) AS TimelineProjectKey," & _
			"   CASE" & _
			"      WHEN ISNULL(t.TimelineSegmentKey, 0) > 0 THEN LEFT(ts.SegmentName," & TimelineNameLength & ")" & _
			"      ELSE 'No Segment'" & _
			"   END AS DisplaySegmentName," & _
			"   ts.SegmentColor," & _
			"   p.ProjectColor," & _
			"   g.GLCompanyKey," & _
			"   g.GLCompanyName," & _
			"   g.GLCompanyID," & _
			"   g.ReportLogo," & _
			"   (SELECT COUNT(*) FROM tActivity (nolock) WHERE TaskKey = t.TaskKey AND ActivityEntity = 'ToDo' AND ParentActivityKey = 0) AS AllToDos," & _
			"   (SELECT COUNT(*) FROM tActivity (nolock) WHERE TaskKey = t.TaskKey AND ActivityEntity = 'ToDo' AND Completed = 0 AND ParentActivityKey = 0) AS OpenToDos" & _
			" FROM" & _
			" tTask t (nolock)" & _
			" INNER JOIN tProject p (nolock) ON t.ProjectKey = p.ProjectKey" & _
			" INNER JOIN tProjectStatus ps (nolock) on p.ProjectStatusKey = ps.ProjectStatusKey " & _
			" LEFT OUTER JOIN tTimelineSegment ts (nolock) ON t.TimelineSegmentKey = ts.TimelineSegmentKey" & _
			" LEFT OUTER JOIN tProjectBillingStatus pbs (nolock) on p.ProjectBillingStatusKey = pbs.ProjectBillingStatusKey " & _
			" LEFT OUTER JOIN tTask t2 (nolock) ON t.SummaryTaskKey = t2.TaskKey" & _
			" LEFT OUTER JOIN tTimelineSegment ts2 (nolock) ON t2.TimelineSegmentKey = ts2.TimelineSegmentKey" & _
			" LEFT OUTER JOIN tCompany c (nolock) ON p.ClientKey = c.CompanyKey " & _
			" LEFT OUTER JOIN vUserName u (nolock) ON p.AccountManager = u.UserKey " & _
			" LEFT OUTER JOIN vUserName upm (nolock) ON p.ProjectManager = upm.UserKey " & _
			" LEFT OUTER JOIN tProjectType pt (nolock) ON p.ProjectTypeKey = pt.ProjectTypeKey " & _
			" Left OUTER JOIN tWorkType wt (nolock) On t.WorkTypeKey = wt.WorkTypeKey " & _
			" Left OUTER JOIN tProjectStatus pst (nolock) On t.TCProjectStatusKey = pst.ProjectStatusKey " & _
			" LEFT OUTER JOIN tCampaign ca (nolock) On p.CampaignKey = ca.CampaignKey " & _
			" LEFT OUTER JOIN tCampaignSegment cps (nolock) On p.CampaignSegmentKey = cps.CampaignSegmentKey " & _
			" LEFT OUTER JOIN tGLCompany g (nolock) On p.GLCompanyKey = g.GLCompanyKey " & _
			" LEFT OUTER JOIN tTaskPriority tp (nolock) ON t.TaskPriorityKey = tp.TaskPriorityKey"

		Return s
	End Function

	Public Shared Function buildWhere(ByVal criteria As ASObject, ByVal companyKey As Long, ByVal userKey As Long, Optional ByVal isTrafficCalendarData As Short = 0) As String
		Dim s As String
		' Each criterion that ends up 0 or empty adds no condition below; only the base conditions
		' are always present. The fragments use buildSelect's aliases t, p and c.
		Dim u As New GALTEVIO.Framework.Utilities
		'Criteria (this controls UI selections)
		Dim sProjectNameContains As String = u.OverrideBlank(criteria("ProjectNameContains"), "")
		Dim lClientKey As Long = u.OverrideBlank(criteria("ClientKey"), 0, "")
		Dim clientKeys As String = u.OverrideBlank(criteria("ClientKeys"))
		Dim lUserKey As Long = u.OverrideBlank(criteria("UserKey"), 0, "")
		Dim userKeys As String = u.OverrideBlank(criteria("UserKeys"))
		Dim lPMKey As Long = u.OverrideBlank(criteria("PMKey"), 0, "")
		Dim pmKeys As String = u.OverrideBlank(criteria("PMKeys"))
		Dim lProjectStatusKey As Long = u.OverrideBlank(criteria("ProjectStatusKey"), 0, "")
		Dim projectStatusKeys As String = u.OverrideBlank(criteria("ProjectStatusKeys"))
		Dim iDateRangeType As Byte = u.OverrideBlank(criteria("DateRangeType"), 1, "")
		Dim dtStartDate As String = u.OverrideBlank(criteria("TaskStartDate"), #1/2/1900#, "")
		Dim dtEndDate As String = u.OverrideBlank(criteria("TaskEndDate"), #1/1/2079#, "")
		Dim lVisibleToClient As Integer = u.OverrideBlank(criteria("VisibleToClient"), 0, "")
		Dim lPriority As Integer = u.OverrideBlank(criteria("Priority"), 0, "")
		Dim PriorityKeys As String = u.OverrideBlank(criteria("PriorityKeys"))
		Dim lUncompletedTasks As Integer = u.OverrideBlank(criteria("UncompletedTasks"), 0, "")
		Dim lCompletedTasks As Integer = u.OverrideBlank(criteria("CompletedTasks"), 0, "")
		Dim lAssignedUserKey As Long = u.OverrideBlank(criteria("AssignedUserKey"), 0, "")
		Dim assignedUserKeys As String = u.OverrideBlank(criteria("AssignedUserKeys"))
		Dim sServiceKeys As String = u.OverrideBlank(criteria("ServiceKeys"), "")
		Dim lTaskStatus As Long = u.OverrideBlank(criteria("TaskStatus"), 0, "")
		Dim TaskStatuses As String = u.OverrideBlank(criteria("TaskStatuses"))
		Dim lPredecessorsComplete As Integer = u.OverrideBlank(criteria("PredecessorsComplete"), 0, "")
		Dim lCampaignKey As Long = u.OverrideBlank(criteria("CampaignKey"), 0, "")
		Dim CampaignKeys As String = u.OverrideBlank(criteria("CampaignKeys"))
		Dim lParentClientKey As Long = u.OverrideBlank(criteria("ParentClientKey"), 0, "")
		Dim lProjectKey As Long = u.OverrideBlank(criteria("ProjectKey"), 0, "")
		Dim lOfficeKey As Long = u.OverrideBlank(criteria("OfficeKey"), 0, "")
		Dim sTaskNameContains As String = u.OverrideBlank(criteria("TaskNameContains"), "")
		Dim lOnlyOpenActivities As Long = u.OverrideBlank(criteria("OnlyOpenActivities"), 0, "")
		Dim ProjectTypeKeys As String = u.OverrideBlank(criteria("ProjectTypeKeys"))
		Dim TimelineSegmentKeys As String = u.OverrideBlank(criteria("TimelineSegmentKeys"))
		Dim lGLCompanyKey As Long = u.OverrideBlank(criteria("GLCompanyKey"), 0, "")
		Dim includeOpportunity As Integer = u.OverrideBlank(criteria("IncludeOpportunityProjects"), 0, "")
		Dim departmentKeys As String = u.OverrideBlank(criteria("DepartmentKeys"), "")

		' Pipe lists become comma lists: a trailing pipe is cut, doubled pipes collapse, then
		' pipes turn into commas. For example, "3|5||7|" gives "3|5||7", then "3|5|7", then
		' "3,5,7".
		If PriorityKeys.EndsWith("|") Then PriorityKeys = PriorityKeys.Remove(PriorityKeys.Length - 1)
		If Len(PriorityKeys) > 0 Then PriorityKeys = u.Replace(u.Replace(PriorityKeys, "||", "|"), "|", ",")
		If TaskStatuses.EndsWith("|") Then TaskStatuses = TaskStatuses.Remove(TaskStatuses.Length - 1)
		If Len(TaskStatuses) > 0 Then TaskStatuses = u.Replace(u.Replace(TaskStatuses, "||", "|"), "|", ",")

		' The parent client filter is dropped whenever a client list or a single client is given,
		' so those criteria never combine.
		If clientKeys.Length > 0 And lParentClientKey > 0 Then lParentClientKey = 0
		If lClientKey > 0 And lParentClientKey > 0 Then lParentClientKey = 0

		' The base conditions keep TaskType 2 scheduled tasks where Template is 0 or null, for the
		' caller's company. Every later fragment starts with AND, so their order does not matter.
		s = " WHERE t.TaskType = 2 AND t.ScheduleTask = 1 AND ISNULL(Template, 0) = 0 AND p.CompanyKey = " & companyKey
		' Opportunity projects are excluded unless IncludeOpportunityProjects is set or a single
		' project is requested.
		If includeOpportunity = 0 And lProjectKey = 0 Then
			s = s & " AND ISNULL(p.Opportunity, 0) = 0 "
		End If

		If ProjectTypeKeys.EndsWith("|") Then ProjectTypeKeys = ProjectTypeKeys.Remove(ProjectTypeKeys.Length - 1)
		If CampaignKeys.EndsWith("|") Then CampaignKeys = CampaignKeys.Remove(CampaignKeys.Length - 1)
		If TimelineSegmentKeys.EndsWith("|") Then TimelineSegmentKeys = TimelineSegmentKeys.Remove(TimelineSegmentKeys.Length - 1)

		If Len(ProjectTypeKeys) > 0 Then ProjectTypeKeys = u.Replace(u.Replace(ProjectTypeKeys, "||", "|"), "|", ",")
		If Len(CampaignKeys) > 0 Then CampaignKeys = u.Replace(u.Replace(CampaignKeys, "||", "|"), "|", ",")
		If Len(TimelineSegmentKeys) > 0 Then TimelineSegmentKeys = u.Replace(u.Replace(TimelineSegmentKeys, "||", "|"), "|", ",")
		If Len(departmentKeys) > 0 Then departmentKeys = u.Replace(u.Replace(departmentKeys, "||", "|"), "|", ",")

		If Len(sServiceKeys) > 0 Then sServiceKeys = u.Replace(u.Replace(sServiceKeys, "||", "|"), "|", ",")

		'- Set up selection criteria
		If sProjectNameContains.Length > 0 Then s = s & " AND UPPER(p.ProjectName) like '%" & sProjectNameContains.ToUpper.Replace("'", "''") & "%' "
		If lClientKey > 0 Then s = s & " AND p.ClientKey = " & lClientKey.ToString
		If clientKeys.Length > 0 Then s = s & " AND p.ClientKey IN (" & sqlKeyList(clientKeys) & ")"
		If lUserKey > 0 Then s = s & " AND p.AccountManager = " & lUserKey.ToString
		If userKeys.Length > 0 Then s = s & " AND p.AccountManager IN (" & sqlKeyList(userKeys) & ")"
		If lPMKey > 0 Then s = s & " AND p.ProjectManager = " & lPMKey.ToString
		If pmKeys.Length > 0 Then s = s & " AND p.ProjectManager IN (" & sqlKeyList(pmKeys) & ")"

		If ProjectTypeKeys.Length > 0 Then s = s & " AND p.ProjectTypeKey in (" & sqlKeyList(ProjectTypeKeys) & ")"
		If projectStatusKeys.Length > 0 Then
			' A special code anywhere in the status list replaces the list: -1 adds p.Active = 1,
			' -2 adds p.Active = 0, and -3 adds nothing. Each match empties the list, so when
			' several codes are present the earliest in the order -1, -2, -3 wins.
			If InStr(1, projectStatusKeys, "-1") Then lProjectStatusKey = -1 : projectStatusKeys = ""
			If InStr(1, projectStatusKeys, "-2") Then lProjectStatusKey = -2 : projectStatusKeys = ""
			If InStr(1, projectStatusKeys, "-3") Then lProjectStatusKey = -3 : projectStatusKeys = ""
		End If

		If lProjectStatusKey > 0 Then s = s & " AND p.ProjectStatusKey = " & lProjectStatusKey.ToString
		If projectStatusKeys.Length > 0 Then s = s & " AND p.ProjectStatusKey in (" & sqlKeyList(projectStatusKeys) & ")"
		If lProjectStatusKey = -1 Then s = s & " AND p.Active = 1 "
		If lProjectStatusKey = -2 Then s = s & " AND p.Active = 0 "

		If isTrafficCalendarData = 1 Then
			s = s & " AND ISNULL(p.ExcludeFromRM, 0) = 0 "
		End If

		If lProjectStatusKey = -3 Then
			'-- Prospect only 
		End If

		' Dates filter only when at least one bound differs from its default, and other range
		' types add nothing. Type 3 is an overlap test: with a range of 1 to 31 March, a task
		' planned from 20 February to 3 March passes.
		If dtStartDate > #1/2/1900# Or dtEndDate < #1/1/2079# Then

			Select Case iDateRangeType
				Case 1 ' Activity Date
					s = s & u.getSQLDateRange(dtStartDate, dtEndDate, "t.PlanStart", True)
				Case 2 ' Completed Date
					s = s & u.getSQLDateRange(dtStartDate, dtEndDate, "t.PlanComplete", True)
				Case 3
					s = s & " AND t.PlanStart <= '" & u.getSQLDate(dtEndDate, False) & "' AND t.PlanComplete >= '" & u.getSQLDate(dtStartDate, False) & "'"
			End Select
		End If

		If lVisibleToClient = 1 Then s = s & " AND t.HideFromClient = 0"
		' For priority, and for task status below, a list takes precedence over the single key.
		If PriorityKeys.Length > 0 Then
			s = s & " AND t.TaskPriorityKey IN (" & sqlKeyList(PriorityKeys) & ")"
		Else
			If lPriority > 0 Then s = s & " AND t.Priority = " & lPriority.ToString
		End If

		' Completion filters apply only when exactly one of the two flags is set. Both or neither
		' leave PercComp unfiltered.
		If lUncompletedTasks > 0 And lCompletedTasks = 0 Then s = s & " AND ISNULL(t.PercComp, 0) < 100 "
		If lCompletedTasks > 0 And lUncompletedTasks = 0 Then s = s & " AND ISNULL(t.PercComp, 0) = 100 "

		If lAssignedUserKey > 0 Then s = s & " AND t.TaskKey IN (SELECT TaskKey FROM tTaskUser (nolock) WHERE UserKey = " & lAssignedUserKey.ToString & ")"
		If assignedUserKeys.Length > 0 Then s = s & " AND t.TaskKey IN (SELECT TaskKey FROM tTaskUser (nolock) WHERE UserKey IN (" & sqlKeyList(assignedUserKeys) & "))"
		' A service list of just "0" adds no condition.
		If sServiceKeys.Length > 0 And sServiceKeys <> "0" Then s = s & " AND t.TaskKey IN (SELECT TaskKey FROM tTaskUser a (nolock) WHERE a.ServiceKey IN (" & sqlKeyList(sServiceKeys) & "))"
		If departmentKeys.Length > 0 Then s = s & " AND t.TaskKey IN (SELECT TaskKey FROM tTaskUser (nolock) WHERE UserKey IN ( SELECT UserKey FROM tUser (nolock) WHERE DepartmentKey in (" & sqlKeyList(departmentKeys) & ")))"

		If TaskStatuses.Length > 0 Then
			s = s & " AND t.TaskStatus IN (" & sqlKeyList(TaskStatuses) & ")"
		Else
			If lTaskStatus > 0 Then s = s & " AND t.TaskStatus = " & lTaskStatus.ToString
		End If

		If lPredecessorsComplete = 1 Then s = s & " AND t.PredecessorsComplete = 1"

		If CampaignKeys.Length > 0 Then s = s & " AND p.CampaignKey in (" & sqlKeyList(CampaignKeys) & ")"

		' Matches projects of that client or of any company whose ParentCompanyKey is that client.
		' c comes from the outer join to tCompany in buildSelect.
		If lParentClientKey > 0 Then s = s & " AND ( p.ClientKey = " & lParentClientKey.ToString & " OR c.ParentCompanyKey = " & lParentClientKey.ToString & ")"
		If lProjectKey > 0 Then s = s & " And p.ProjectKey = " & lProjectKey.ToString
		If lOfficeKey > 0 Then s = s & " And p.OfficeKey = " & lOfficeKey.ToString

		If TimelineSegmentKeys.Length > 0 Then s = s & " And t.TimelineSegmentKey In (" & sqlKeyList(TimelineSegmentKeys) & ")"
		If lGLCompanyKey > 0 Then s = s & " And p.GLCompanyKey = " & lGLCompanyKey.ToString

		If sTaskNameContains.Length > 0 Then s = s & " And UPPER(t.TaskName) Like '%" & sTaskNameContains.ToUpper.Replace("'", "''") & "%' "

		If lOnlyOpenActivities > 0 Then
			s = s & " AND t.TaskKey IN (SELECT EntityKey FROM tActivity a (nolock) INNER JOIN tActivityLink al (nolock) ON a.ActivityKey = al.ActivityKey "
			' Filter by ToDos
			s = s & " WHERE ActivityEntity = 'ToDo' and a.Completed = 0 and a.ParentActivityKey = 0 and a.CompanyKey = " & companyKey
			s = s & ")"
		End If

		' This check runs a query on every call. When the user's preference is set, projects are
		' limited to the GL companies listed for that user, with a null GLCompanyKey compared as
		' 0.
		If restrictToGLCompany(userKey) Then
			s = s & vbCrLf & " AND ISNULL(p.GLCompanyKey, 0) IN (SELECT GLCompanyKey FROM tUserGLCompanyAccess (nolock) WHERE UserKey =" & userKey & ") " & vbCrLf
		End If

		Return s
	End Function

	''' <summary>
	''' Returns an empty string when no teams are given. Otherwise it yields an INNER JOIN to the
	''' distinct tasks assigned to a member of any listed team. DISTINCT keeps a task with several
	''' such members from appearing more than once. The ByRef parameters are not changed.
	''' </summary>
	Public Shared Function buildRestrict(ByRef criteria As ASObject, ByRef companyKey As Long, ByRef userKey As Long) As String
		Dim s As String = ""
		Dim u As New GALTEVIO.Framework.Utilities

		Dim TeamKeys As String = u.OverrideBlank(criteria("TeamKeys"))
		If TeamKeys.EndsWith("|") Then TeamKeys = TeamKeys.Remove(TeamKeys.Length - 1)
		If Len(TeamKeys) > 0 Then TeamKeys = u.Replace(u.Replace(TeamKeys, "||", "|"), "|", ",")

		If TeamKeys.Length > 0 Then s &= " inner join (Select Distinct ta.TaskKey from tTaskUser ta (nolock) inner join tTeamUser tu (nolock) on ta.UserKey = tu.UserKey Where tu.TeamKey in (" & sqlKeyList(TeamKeys) & ")) as team on team.TaskKey = t.TaskKey "

		Return s
	End Function

	''' <summary>
	''' The preference is read from the user's owner company when OwnerCompanyKey is set, otherwise
	''' from the user's own company. A null setting reads as 0, and only exactly 1 returns True.
	''' </summary>
	Private Shared Function restrictToGLCompany(ByRef userKey As Long) As Boolean
		Dim sql As String
		Dim da As New GALTEVIO.Framework.DAL
		Dim restrict As Integer

		sql = "Select ISNULL(RestrictToGLCompany, 0) as restrictToGLCompany "
		sql &= " from tUser u (nolock) "
		sql &= " inner join tPreference p (nolock) on p.CompanyKey = ISNULL(u.OwnerCompanyKey, u.CompanyKey)"
		sql &= " Where u.UserKey = " & userKey
		da.RemoveParameters(False)
		restrict = da.ExecScalar(CommandType.Text, sql)
		If restrict = 1 Then Return True Else Return False
	End Function

	' Keeps only the characters of a numeric key list so it can be placed in an IN clause.
	Private Shared Function sqlKeyList(ByVal keys As String) As String
		Dim sb As New System.Text.StringBuilder
		For Each ch As Char In keys
			' Example: "12, -3" passes unchanged, while letters, quotes and pipes are dropped.
			If Char.IsDigit(ch) OrElse ch = ","c OrElse ch = "-"c OrElse ch = " "c Then sb.Append(ch)
		Next
		Return sb.ToString
	End Function

End Class
End Namespace
