' Serves timesheet and time-entry requests: reading timesheets and time, creating timesheets with
' their time lines, status changes (submit, approve, reject, mark downloaded), bulk import and
' deletion. Each verb handler picks its action from the last segment of the request path and calls
' the Time remote object or named stored procedures. Per-item outcomes go into the inherited
' success and errors collections, so one bad item usually does not stop the batch. Keys are
' generally sent out encrypted with Encrypt and taken in encrypted through Decrypt. Creation runs
' from postHandler or importFile into addTimeSheet, which finds or creates a sheet per entry and
' hands each time line to addTime; addTime runs its checks in a fixed order and returns the first
' failure.
Imports com.TheSilentGroup.Fluorine
Imports System.Web

Imports GALTEVIO.Framework

Namespace WJAPP.API
	Public Class Timesheets : Inherits APIBase

#Region "Constants"

		'Timesheet Status
		Const STATUS_UNSUBMITTED As Int16 = 1
		''' <summary>
		''' Stored status numbers for a timesheet row. The same numbers also appear as literals
		''' elsewhere: processSubmit sends 2, processApprove sends 4, new sheets are inserted with
		''' 1, and an existing sheet is reused for new time only while its status is 1.
		''' </summary>
		Const STATUS_SUBMITTED As Int16 = 2
		Const STATUS_REJECTED As Int16 = 3
		Const STATUS_APPROVED As Int16 = 4
#End Region

		''' <summary>
		''' The path is kept for the verb handlers, which split it on "/" and switch on the last
		''' segment in lower case, so "api/timesheets/Time" selects "time".
		''' </summary>
		Sub New(path As String)
			Me.path = path
		End Sub

		Public Overrides Sub getHandler()
			' For a path such as "x/timesheets" the last element is "timesheets", which falls
			' through to Case Else and the default listing. Only a trailing "time" segment runs
			' the work-date search.
			Dim apiPath As Array = u.OverrideBlank(path).Split("/")
			Select Case apiPath(apiPath.Length - 1).ToLower
				Case "time"
					Dim remoteObj As New WJAPP.Framework.CommonObjects.Time
					Dim searchParams As New ASObject
					Dim asRep As New ASObject

					' A request with no query string at all is refused here. The next check also
					' requires at least one of the two work-date bounds, so a request that carries
					' only other parameters fails too.
					If request.QueryString.Count = 0 Then
						asRep.Clear()
						asRep.Add("error", "must have a least one supported parameter - none supplied")
						Me.appendError(asRep)
						Exit Sub
					End If

					If String.IsNullOrEmpty(request.QueryString("workdatemin")) And String.IsNullOrEmpty(request.QueryString("workdatemax")) Then
						asRep.Clear()
						asRep.Add("error", "must have a least one supported parameter. all others will be ignored.")
						Me.appendError(asRep)
						Exit Sub
					End If

					' Both bounds are passed even when one is empty, and they are passed as raw
					' strings with no date parsing at this point.
					searchParams.Add("workDateMin", request.QueryString("workdatemin"))
					searchParams.Add("workDateMax", request.QueryString("workdatemax"))

					remoteObj.companyKey = companyKey
					remoteObj.userKey = userKey
					' The search result is typed Object because it is either a DataTable of time
					' rows or an Exception that is returned rather than thrown.
					Dim resp As Object = remoteObj.search(searchParams)
					'Check for errors in the response.  If no errors, set the response data
					If TypeOf resp Is Exception Then
						asRep.Clear()
						asRep.Add("error", resp.Message)
						Me.appendError(asRep)
						Exit Sub
					End If

					'set the response data
					data.Item("time") = u.getArrayFromDataTable(generateTimeResponse(resp))

				Case Else
					Me.getDefaultHandler()
			End Select

		End Sub

		''' <summary>
		''' Fetches one timesheet or lists several, then reshapes the rows for the response. A
		''' timesheetKey query value selects the single-sheet lookup and ignores status, userKey and
		''' the dates; otherwise those filters together drive a list query. Output rows carry an
		''' encrypted TimeSheetKey and EmployeeKey and the status as a word, and can optionally
		''' include nested time entries and a service table.
		''' </summary>
		Sub getDefaultHandler()
			Dim timeSheetKey As Long = 0
			Dim uKey As Long = 0
			Dim retValue As ASObject

			Dim remoteObj As New WJAPP.Framework.CommonObjects.Time
			Dim timeSheetKeyString As String = u.OverrideNull(request.QueryString("timesheetKey"), "")
			Dim status As String = u.OverrideNull(request.QueryString("status".ToLower), "")
			Dim userKeyString As String = u.OverrideNull(request.QueryString("userKey"), "")
			Dim startDate As String = u.OverrideNull(request.QueryString("startdate".ToLower), "")
			Dim endDate As String = u.OverrideNull(request.QueryString("enddate".ToLower), "")
			' The query text is converted to Boolean by VB's implicit conversion, and an absent
			' parameter gives 0, which is False.
			Dim includeService As Boolean = u.OverrideNull(request.QueryString("includeService".ToLower), 0)
			Dim includeTime As Boolean = u.OverrideNull(request.QueryString("includeTime".ToLower), 0)

			Dim asRep As New ASObject
			Dim dtStart, dtEnd As DateTime
			dtStart = DateTime.MinValue
			dtEnd = DateTime.MinValue

			' Only exact lowercase words map to 1–4. Any other text, including an empty value or
			' "Approved" with a capital letter, becomes "0".
			Select Case status
				Case Is = "unsubmitted"
					status = "1"
				Case Is = "submitted"
					status = "2"
				Case Is = "rejected"
					status = "3"
				Case Is = "approved"
					status = "4"
				Case Else
					status = "0"
			End Select


			' Accepted inputs include "03/15/2024", "03152024" and "3/15/2024". A Nothing provider
			' means parsing uses the current culture, and the value is then rewritten in that
			' culture's short date form, for example "3/15/2024" under en-US.
			Dim formats As String() = New String() {"MM/dd/yyyy", "MMddyyyy", "M/d/yyyy"}

			' The start and end checks both run, so two bad dates add two -600 errors before the
			' exit check.
			If Len(startDate) > 0 And Not DateTime.TryParseExact(startDate, formats, Nothing, System.Globalization.DateTimeStyles.None, dtStart) Then
				asRep.Clear()
				asRep.Add("error", responseErrors("-600", "time"))
				Me.appendError(asRep)
			ElseIf Len(startDate) > 0 Then
				startDate = FormatDateTime(dtStart, DateFormat.ShortDate).ToString
			End If

			If Len(endDate) > 0 And Not DateTime.TryParseExact(endDate, formats, Nothing, System.Globalization.DateTimeStyles.None, dtEnd) Then
				asRep.Clear()
				asRep.Add("error", responseErrors("-600", "time"))
				Me.appendError(asRep)
			ElseIf Len(endDate) > 0 Then
				endDate = FormatDateTime(dtEnd, DateFormat.ShortDate).ToString
			End If

			'If we have errors, get out.
			If errors.Count > 0 Then
				' Any entry in the inherited errors collection, including entries added before
				' this method ran, ends the request here before any remote lookup.
				Exit Sub
			End If

			Dim rq As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
			rq.clearParams()
			If timeSheetKeyString <> "" Then
				timeSheetKey = Decrypt(timeSheetKeyString)
				rq.addParam("timesheetKey", u.OverrideBlank(timeSheetKey))
				retValue = remoteObj.getTimesheet(rq)
				' An empty result adds -702 but execution continues. The data check below then
				' skips the shaping, so the response holds the error and no timesheet.
				If retValue.Item("data").Count <= 0 Then
					asRep.Clear()
					asRep.Add("error", responseErrors("-702", "time"))
					Me.appendError(asRep)
				End If

			Else
				' The user filter is decrypted only when it was supplied; otherwise uKey stays 0.
				If userKeyString <> "" Then
					uKey = Decrypt(userKeyString)
				End If
				rq.addParam("TimesheetStatus", u.OverrideBlank(status))
				rq.addParam("SearchUserKey", u.OverrideBlank(uKey, 0, ""))
				rq.addParam("TimesheetStartDate", u.OverrideNull(startDate, ""))
				rq.addParam("TimesheetEndDate", u.OverrideNull(endDate, ""))
				retValue = remoteObj.getTimesheets(rq)
				' An empty list adds -608 and, as in the single-sheet branch, leaves no timesheet
				' data.
				If retValue.Item("data").Count <= 0 Then
					asRep.Clear()
					asRep.Add("error", responseErrors("-608", "time"))
					Me.appendError(asRep)
				End If

			End If

			'Check for errors in the response.  If no errors, set the response data
			If retValue.Item("data").Count > 0 Then
				' Clone copies only the schema. TimeSheetKey and Status are retyped to String
				' before Load so that the loop below can store encrypted keys and status words in
				' them; Load then converts the original values into strings.
				Dim dtTest As New DataTable
				dtTest = retValue.Item("data")("tTimeSheet").Clone()
				dtTest.Columns("TimeSheetKey").DataType = System.Type.GetType("System.String")
				dtTest.Columns("Status").DataType = System.Type.GetType("System.String")
				dtTest.Load(retValue.Item("data")("tTimeSheet").CreateDataReader)
				' Time entries are fetched while TimeSheetKey still holds the plain key.
				' Encryption happens afterwards in the While loop, so moving this block after that
				' loop would hand encrypted keys to getTimesheetEntries.
				If includeTime Then
					Dim dtTime As New DataTable
					dtTest.Columns.Add("TimeEntries", GetType(System.Object))
					For Each dr As Data.DataRow In dtTest.Rows
						dtTime = remoteObj.getTimesheetEntries(dr("TimeSheetKey"))
						dr("TimeEntries") = u.getArrayFromDataTable(generateTimeResponse(dtTime))
					Next
					u.filterTableColumns(dtTest, "TimeSheetKey,TimeKey,StartDate,EndDate,Status,ApprovalComments,DateCreated,DateSubmitted,DateApproved,UserName,UserEmail,UserKey,RateLevel,ApproverName,ApproverEmail,TimeEntries")
				Else
					u.filterTableColumns(dtTest, "TimeSheetKey,TimeKey,StartDate,EndDate,Status,ApprovalComments,DateCreated,DateSubmitted,DateApproved,UserName,UserEmail,UserKey,RateLevel,ApproverName,ApproverEmail")
				End If
				Dim i As Integer = 0
				' EmployeeKey is added after the column-filter call and is filled from UserKey,
				' which is included in both filter lists.
				dtTest.Columns.Add("EmployeeKey", GetType(System.String))
				While i < dtTest.Rows.Count
					dtTest.Rows(i)("TimeSheetKey") = Encrypt(dtTest.Rows(i)("TimeSheetKey"))
					dtTest.Rows(i)("EmployeeKey") = Encrypt(dtTest.Rows(i)("UserKey"))
					' Status now holds a string such as "2", and VB compares it numerically
					' against the Int16 constants. A value outside 1–4 stays as its digit string.
					Select Case dtTest.Rows(i)("Status")
						Case Is = STATUS_UNSUBMITTED
							dtTest.Rows(i)("Status") = "unsubmitted"
						Case Is = STATUS_SUBMITTED
							dtTest.Rows(i)("Status") = "submitted"
						Case Is = STATUS_REJECTED
							dtTest.Rows(i)("Status") = "rejected"
						Case Is = STATUS_APPROVED
							dtTest.Rows(i)("Status") = "approved"
					End Select
					i += 1
				End While
				data("timesheet") = u.getArrayFromDataTable(dtTest)
				' The service table is added only when includeService is set and the result
				' carries tService. Its ServiceKey is retyped to String in the same way and then
				' encrypted row by row.
				If (includeService And retValue.Item("data")("tService") IsNot Nothing) Then
					Dim dtService As New DataTable
					dtService = retValue.Item("data")("tService").Clone()
					dtService.Columns("ServiceKey").DataType = System.Type.GetType("System.String")
					dtService.Load(retValue.Item("data")("tService").CreateDataReader)
					For i = 0 To dtService.Rows.Count - 1
						dtService.Rows(i)("ServiceKey") = Encrypt(dtService.Rows(i)("ServiceKey"))
					Next
					u.filterTableColumns(dtService, "ServiceKey,ServiceCode,Description")
					data("service") = u.getArrayFromDataTable(dtService)
				End If

			End If

		End Sub

		''' <summary>
		''' Builds a single timesheet detail with its time entries after a rights check. The result
		''' is Denied when checkAccess fails for tTimesheet against the listed billing rights, and
		''' NotFound when the remote lookup returns no data or no tTimeSheet row. Otherwise it is
		''' Allowed and carries a flat object made from the first row, with the status as a word and
		''' TimeEntries fetched using the plain numeric key.
		''' </summary>
		Friend Function LoadAPIDetail(timesheetKey As Long) As APIEntityDetailResult
			Dim r As New GALTEVIO.Framework.Rights(userKey, companyKey, True)
			If Not r.checkAccess(companyKey, "tTimesheet", timesheetKey, "billingeditanyone,billingeditusersiapprove,billingviewalltime,billingviewusersiapprove", True, False, False, "") Then
				Return APIEntityDetailResult.DeniedResult("timesheets", timesheetKey)
			End If

			Dim remoteObj As New WJAPP.Framework.CommonObjects.Time
			Dim rq As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
			rq.addParam("timesheetKey", timesheetKey)
			Dim retValue = remoteObj.getTimesheet(rq)
			' Every empty shape counts as not found: a null result, a missing or null "data"
			' entry, or data with no items.
			If retValue Is Nothing OrElse Not retValue.ContainsKey("data") OrElse retValue("data") Is Nothing OrElse retValue?.Item("data").Count <= 0 Then
				Return APIEntityDetailResult.NotFoundResult("timesheets", timesheetKey)
			End If

			Dim dt As DataTable = retValue?.Item("data")("tTimeSheet")
			If dt Is Nothing OrElse dt.Rows.Count = 0 Then
				Return APIEntityDetailResult.NotFoundResult("timesheets", timesheetKey)
			End If

			Dim objDetail As ASObject = u.getASObjectFromDataRow(dt.Rows(0), False)
			'remove/change some field(s)
			objDetail("TimeSheetKey") = Encrypt(timesheetKey.ToString)
			If objDetail.ContainsKey("UserKey") Then
				' EmployeeKey is added only when the row has a UserKey column.
				objDetail("EmployeeKey") = Encrypt(Convert.ToString(objDetail("UserKey")))
			End If

			' A status outside 1–4 leaves the Status field as it was read.
			Dim status As Long = u.OverrideBlank(objDetail("Status"), 0, "")
			Select Case status
				Case Is = STATUS_UNSUBMITTED
					objDetail("Status") = "unsubmitted"
				Case Is = STATUS_SUBMITTED
					objDetail("Status") = "submitted"
				Case Is = STATUS_REJECTED
					objDetail("Status") = "rejected"
				Case Is = STATUS_APPROVED
					objDetail("Status") = "approved"
			End Select

			'Add time entries
			objDetail("TimeEntries") = u.getArrayFromDataTable(generateTimeResponse(remoteObj.getTimesheetEntries(timesheetKey)))

			Return APIEntityDetailResult.AllowedResult("timesheets", timesheetKey, objDetail)
		End Function

		''' <summary>
		''' Narrows a time table to the client fields and returns a copy in which six key columns
		''' (TimeSheetKey, ServiceKey, ProjectKey, TaskKey, TimeKey and InvoiceLineKey) hold
		''' encrypted strings. The input table must still have all six columns after filtering,
		''' because the retyping lines index those columns by name. Load fills the copy from the
		''' input in row order, so row i of the copy is encrypted from row i of the input.
		''' </summary>
		Private Function generateTimeResponse(dtTime As DataTable) As DataTable
			u.filterTableColumns(dtTime, "ActualHours,ActualRate,ProjectNumber,ServiceCode,ServiceDescription,TimeKey,TaskID," &
										 "ServiceKey,ProjectKey,TaskKey,TaskName,ProjectName,WorkDate,TimeSheetKey,Comments,StartTime,EndTime,Comments," &
										 "BilledHours,WriteOff,BilledRate,InvoiceLineKey,DateBilled")
			Dim dtRet As New DataTable
			dtRet = dtTime.Clone()
			dtRet.Columns("TimeSheetKey").DataType = System.Type.GetType("System.String")
			dtRet.Columns("ServiceKey").DataType = System.Type.GetType("System.String")
			dtRet.Columns("ProjectKey").DataType = System.Type.GetType("System.String")
			dtRet.Columns("TaskKey").DataType = System.Type.GetType("System.String")
			dtRet.Columns("TimeKey").DataType = System.Type.GetType("System.String")
			dtRet.Columns("InvoiceLineKey").DataType = System.Type.GetType("System.String")
			dtRet.Load(dtTime.CreateDataReader)
			For i = 0 To dtRet.Rows.Count - 1
				' Each key is read from the original dtTime, where it still has its source type,
				' rather than from the retyped copy.
				dtRet.Rows(i)("TimeSheetKey") = Encrypt(u.OverrideNull(dtTime.Rows(i)("TimeSheetKey")))
				dtRet.Rows(i)("ServiceKey") = Encrypt(u.OverrideNull(dtTime.Rows(i)("ServiceKey")))
				dtRet.Rows(i)("ProjectKey") = Encrypt(u.OverrideNull(dtTime.Rows(i)("ProjectKey")))
				dtRet.Rows(i)("TaskKey") = Encrypt(u.OverrideNull(dtTime.Rows(i)("TaskKey")))
				dtRet.Rows(i)("TimeKey") = Encrypt(u.OverrideNull(dtTime.Rows(i)("TimeKey")))
				dtRet.Rows(i)("InvoiceLineKey") = Encrypt(u.OverrideNull(dtTime.Rows(i)("InvoiceLineKey")))
			Next

			Return dtRet
		End Function

		''' <summary>
		''' Creates timesheets from a JSON array of 1 to 100 entries, each of which may carry time
		''' lines. More than 100 entries gives -700 with status 429, and an empty array gives -701.
		''' After addTimeSheet runs, each success entry that has failed time lines is folded into
		''' one extra error object, so the caller sees that the sheet exists but some lines failed.
		''' </summary>
		Public Overrides Sub postHandler()
			Dim remoteObj As New WJAPP.Framework.CommonObjects.Time
			Dim ro As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
			Dim asRep As New ASObject
			If parms("array").Length > 100 Then
				asRep.Clear()
				asRep.Add("error", responseErrors("-700", "time"))
				Me.appendError(asRep)
				Me.setupResponse(context, StatusCodes.TOO_MANY_REQUESTS)
				Exit Sub
			ElseIf parms("array").Length = 0 Then
				asRep.Clear()
				asRep.Add("error", responseErrors("-701", "time"))
				Me.appendError(asRep)
				Exit Sub
			End If
			' addTimeSheet fills success and errors; the loop below inspects only the success
			' entries.
			Call addTimeSheet(remoteObj, ro, asRep)
			Dim hasError As Boolean = False
			For i = 0 To Me.success.Count - 1
				Dim resp As ASObject = Me.success(i)

				' The "errors" key is set by addTimeSheet only when at least one time line of that
				' entry failed.
				If resp.Contains("errors") Then
					'this is when there are errors in adding time.
					'the timesheet is created
					'the errors are added into an array to pass back to the api response later
					Dim collError As ASObject
					Dim collErrors = New ArrayList()
					Dim counter As Integer = 0
					Dim collErrorsDetail As New ArrayList

					' Failed lines are numbered 1, 2 and so on into keys errorDetailLine1,
					' errorDetailLine2. collErrorsDetail is rebuilt for each failed line, while
					' collErrors is created once, so every pair points to the same growing list.
					For Each er As ASObject In resp("errors")
						collError = New ASObject
						collErrorsDetail = New ArrayList
						counter = counter + 1


						' A plain string in "errors" is used directly as the detail. Otherwise
						' "errors" is walked as a list of objects, each with an optional
						' "message".
						If er("errors").GetType().ToString = "System.String" Then
							collError.Add("errorDetailLine" + counter.ToString, er("errors"))
							'add childgrid key for UI
							If er("childGridKey") IsNot Nothing Then collError.Add("ChildGridKey", er("childGridKey"))
							collErrors.Add(collError)
							collErrorsDetail.Add("Time sheet imported but time had an error")
							collErrorsDetail.Add(collErrors)
						Else
							'Create errorDetail tied to a errorDetailLine

							For Each ed As ASObject In er("errors")
								Dim errDetail As New ArrayList
								collError = New ASObject

								If Not IsNothing(ed("message")) Then
									errDetail.Add(ed("message"))
								End If
								collError.Add("errorDetailLine" + counter.ToString, errDetail.ToArray)
								'add childgrid key for UI
								If er("childGridKey") IsNot Nothing Then collError.Add("ChildGridKey", er("childGridKey"))
								collErrors.Add(collError)
								collErrorsDetail.Add("Time sheet imported but time had an error")
								collErrorsDetail.Add(collErrors)

							Next

						End If
					Next
					Dim errFinal = New ASObject
					errFinal.Add("error", collErrorsDetail.ToArray)

					' One combined error is added per success entry that has failures, and that
					' success entry also stays in success.
					Me.appendError(errFinal)

					hasError = True

				End If
			Next
		End Sub

		''' <summary>
		''' Import requests go to importFile without the size checks below; a request is an import
		''' when the first array element sets isImport or the instance flag is already on. Other
		''' requests need 1 to 100 entries and are routed by the last path segment to complete,
		''' timeHandler, setDownloadedHandler or reject. Any other segment does nothing.
		''' </summary>
		Public Overrides Sub putHandler()
			Dim apiPath As Array = u.OverrideBlank(path).Split("/")
			Dim importFlag As Boolean = False

			If (parms("array").Length > 0) Then
				' Only the first element's isImport decides import mode for the whole batch.
				importFlag = u.convertBoolean(parms("array")(0)("isImport"))
			End If
			If isImport Or importFlag Then
				isImport = True
				importFile()
			Else
				If parms("array").Length > 100 Then
					' Here the raw code string goes straight into errors with status 429, while an
					' empty array gets a responseErrors result with status 400.
					errors.Add("-700")
					Me.setupResponse(context, StatusCodes.TOO_MANY_REQUESTS)
					Exit Sub
				ElseIf parms("array").Length = 0 Then
					errors.Add(responseErrors("-701", "time"))
					Me.setupResponse(context, StatusCodes.BAD_REQUEST)
					Exit Sub
				End If

				Select Case apiPath(apiPath.Length - 1).ToLower
					Case "complete"
						Me.complete(parms)
					Case "time"
						'Add the time entry
						'It will also check and add the timesheet if one doesn't exist
						Me.timeHandler(parms)
					Case "setdownloaded"
						Me.setDownloadedHandler(parms)
					Case "reject"
						Me.reject(parms)
				End Select
			End If
		End Sub

		''' <summary>
		''' For each entry in parms("array"), resolves the user, validates the sheet's date range,
		''' finds an unsubmitted sheet for the first time line's date or creates a sheet, then adds
		''' each time line through addTime. A validation failure on one entry is reported with that
		''' entry's dates and the loop moves on to the next entry. An error recorded while finding
		''' or creating a sheet stops all remaining entries. Each processed entry ends as one
		''' success object (sheet key, line successes and errors, and the input echoed under "data")
		''' or as one error object.
		''' </summary>
		Private Sub addTimeSheet(t As WJAPP.Framework.CommonObjects.Time, ro As GALTEVIO.Framework.RemoteObjectRequest, addResponse As ASObject)
			Dim userKey As Long
			Dim dtStart, dtEnd, dtDateWork As DateTime
			Dim startDate, endDate, dateWork As String
			startDate = String.Empty
			endDate = String.Empty
			dateWork = String.Empty
			Dim formats As String() = New String() {"MM/dd/yyyy", "MMddyyyy", "M/d/yyyy", "MMddyyyy"}

			For Each s As Object In parms("array")
				'Get userKey from userID if userKey isn't passed in
				userKey = 0
				startDate = String.Empty
				endDate = String.Empty
				dateWork = String.Empty
				' This is the error count before this entry. It is compared after the sheet lookup
				' or creation to detect errors added for this entry alone.
				Dim errCount As Integer = Me.errors.Count
				' An encrypted userKey wins. When it is empty or missing, userID is resolved
				' instead, and it must then be present because ToString is called on it.
				If s("userKey") IsNot Nothing Then
					If s("userKey") <> "" Then
						userKey = Decrypt(s("userKey"))
					End If
				End If
				If userKey = 0 Then
					Dim uName As String = s("userID").ToString
					userKey = ag.validUserID(companyKey, uName, -1)
				End If


				' A bad start date gives -600, a bad end date -601, and a start after the end -604
				' (for example "03/20/2024" to "03/15/2024"). Each case reports both raw dates and
				' skips the entry.
				If Len(s("startDate")) > 0 And Not DateTime.TryParseExact(s("startDate"), formats, Nothing, System.Globalization.DateTimeStyles.None, dtStart) Then
					addResponse.Clear()
					addResponse.Add("startdate", s("startDate"))
					addResponse.Add("enddate", s("endDate"))
					addResponse.Add("error", responseErrors("-600", "time"))
					Me.appendError(addResponse)
					Continue For
				ElseIf Len(s("startDate")) > 0 Then
					startDate = FormatDateTime(dtStart, DateFormat.ShortDate).ToString
				End If

				If Len(s("endDate")) > 0 And Not DateTime.TryParseExact(s("endDate"), formats, Nothing, System.Globalization.DateTimeStyles.None, dtEnd) Then
					addResponse.Clear()
					addResponse.Add("startdate", s("startDate"))
					addResponse.Add("enddate", s("endDate"))
					addResponse.Add("error", responseErrors("-601", "time"))
					Me.appendError(addResponse)
					Continue For
				ElseIf Len(s("endDate")) > 0 Then
					endDate = FormatDateTime(dtEnd, DateFormat.ShortDate).ToString
				End If
				If Len(s("startDate")) > 0 And Len(s("endDate")) > 0 Then
					If dtStart > dtEnd Then
						addResponse.Clear()
						addResponse.Add("startdate", s("startDate"))
						addResponse.Add("enddate", s("endDate"))
						addResponse.Add("error", responseErrors("-604", "time"))
						Me.appendError(addResponse)
						Continue For
					End If
				End If


				If r Is Nothing Then
					r = New GALTEVIO.Framework.Rights(Me.userKey, True)
				End If
				' Unless the caller has the apiInactiveTimeAdd customization, time for a user
				' whose Active field is 0 is refused with -624.
				If Not r.hasCustomization("apiInactiveTimeAdd") Then
					Dim drUser As DataRow = ag.GetUserRow(userKey)
					If u.OverrideBlank(drUser("Active"), 0, "") = 0 Then
						addResponse.Clear()
						addResponse.Add("error", responseErrors("-624", "time"))
						Me.appendError(addResponse)
						Continue For
					End If
				End If

				Dim invoiceKey As Long = 0

				' Only entries with time lines look for an existing sheet, and the first line's
				' workDate selects it. Entries without time lines always go to insertTimesheet.
				' Despite its name, invoiceKey holds the timesheet key that was found.
				If u.OverrideBlank(s("time")).Length > 0 Then
					Dim workDateValid As Boolean = DateTime.TryParseExact(s("time")(0)("workDate"), formats, Nothing, System.Globalization.DateTimeStyles.None, dtDateWork)
					If Len(s("time")(0)("workDate")) > 0 And Not workDateValid Then
						addResponse.Clear()
						addResponse.Add("startdate", s("startDate"))
						addResponse.Add("enddate", s("endDate"))
						addResponse.Add("workDate", s("time")(0)("workDate"))
						addResponse.Add("error", responseErrors("-623", "time"))
						Me.appendError(addResponse)
						Continue For
					End If
					If Len(s("time")(0)("workDate")) > 0 Then
						dateWork = FormatDateTime(dtDateWork, DateFormat.ShortDate).ToString
					End If

					d.RemoveParameters()
					d.AddParameter("@CompanyKey", companyKey)
					d.AddParameter("@UserKey", userKey)
					d.AddParameter("@Date", SqlDbType.SmallDateTime, 16, u.DBValue(dateWork))
					d.AddParameter("@TimeSheetKey", SqlDbType.Int, ParameterDirection.Output)
					' Imports pass 1 for @CreateNewTimeSheet and other requests pass 0. The key
					' comes back in the @TimeSheetKey output parameter, and a result of 0 sends
					' the entry to insertTimesheet below.
					If isImport Then
						d.AddParameter("@CreateNewTimeSheet", 1)
					Else
						d.AddParameter("@CreateNewTimeSheet", 0)
					End If

					d.ExecNonQuery("sptTimeSheetGetByDate")
					invoiceKey = u.OverrideNull(d.GetParameterValue("@TimeSheetKey"), 0)
				End If

				Dim timeSheetKey As Long = invoiceKey
				Dim msResp As ASObject
				' An existing sheet is reused only while its status is 1. Otherwise -510 is
				' recorded and msResp keeps no data, which makes the entry fail the check that
				' follows.
				If timeSheetKey > 0 Then
					msResp = New ASObject
					Dim data As New ASObject
					'Make sure the timesheet is in unsubmitted state
					d.RemoveParameters()
					d.AddParameter("@TimeSheetKey", SqlDbType.Int, timeSheetKey)
					Dim timeSheetStatusDetail = d.ExecuteDataRow("sptTimeSheetGet")
					If u.OverrideNull(timeSheetStatusDetail("Status"), 0) = 1 Then
						data.Add("TimesheetKey", timeSheetKey)
						msResp.Add("data", data)
					Else
						Dim errors As New ASObject
						errors.Add("error", responseErrors(-510, "time"))
						If (u.OverrideBlank(s("gridKey")).Length > 0) Then
							Me.gridKey = s("gridKey")
						End If
						Me.appendError(errors)
					End If
				Else
					'Create and return the response from the remote object
					ro.clearParams()
					ro.addParam("CompanyKey", companyKey)
					ro.addParam("UserKey", userKey)
					ro.addParam("StartDate", u.OverrideBlank(startDate))
					ro.addParam("EndDate", u.OverrideBlank(endDate))
					ro.addParam("Status", 1)
					ro.addParam("ApprovalComments", "")
					ro.addParam("DateCreated", Now.ToUniversalTime())
					ro.addParam("DateSubmitted", "")
					ro.addParam("DateApproved", "")
					msResp = t.insertTimesheet(ro)
				End If


				'Set the response data
				'check for a time sheet creation error
				If Me.errors.Count > errCount Then
					' Errors added for this entry during the lookup or creation stop all remaining
					' entries. The message of the first such error, when present, is appended
					' again as a plain string.
					If Not IsNothing(Me.errors(errCount)("error")(0)("message")) Then

						Dim errorMessage As String = Me.errors(errCount)("error")(0)("message").ToString()
						Me.appendError(errorMessage)
					End If
					Exit For
				End If


				' Success requires a TimesheetKey inside msResp("data"), which comes either from
				' the reused sheet or from insertTimesheet.
				If msResp IsNot Nothing AndAlso msResp("data") IsNot Nothing AndAlso msResp("data")("TimesheetKey") IsNot Nothing Then
					Dim tsResp As New ASObject
					tsResp.Add("startdate", s("startDate"))
					tsResp.Add("enddate", s("endDate"))
					tsResp.Add("timesheetkey", Encrypt(msResp("data")("TimesheetKey")))
					'Time sheet created and do we have time entries to create?
					If msResp("data")("TimesheetKey") IsNot Nothing Then
						If s("time") IsNot Nothing Then
							If s("time").Length > 0 Then
								'We have time.  So, let's add it.
								Dim newTime As New ASObject
								Dim timeErrors = New ArrayList()
								Dim timeSuccess = New ArrayList()
								For Each st As Object In s("time")
									' add time
									Dim entryDateValid As Boolean = DateTime.TryParseExact(st("workDate"), formats, Nothing, System.Globalization.DateTimeStyles.None, dtDateWork)
									' A line with a bad workDate is reported as -623 together with
									' the entry's dates and is skipped; the remaining lines still
									' run.
									If Len(st("workDate")) > 0 And Not entryDateValid Then
										addResponse.Clear()
										addResponse.Add("startdate", s("startdate"))
										addResponse.Add("enddate", s("enddate"))
										addResponse.Add("workDate", st("workDate"))
										addResponse.Add("error", responseErrors("-623", "time"))
										Me.appendError(addResponse)
									Else
										If Len(st("workDate")) > 0 Then
											' The normalized date is written back into the line,
											' so both addTime and the echoed "data" see the
											' reformatted value.
											st("workDate") = FormatDateTime(dtDateWork, DateFormat.ShortDate).ToString
										End If

										' Each line looks up the sheet for its own work date, so
										' lines in one entry can land on different sheets. When no
										' sheet comes back, the line goes to the sheet found or
										' created for the entry.
										d.RemoveParameters()
										d.AddParameter("@CompanyKey", companyKey)
										d.AddParameter("@UserKey", userKey)
										d.AddParameter("@Date", SqlDbType.SmallDateTime, 16, u.DBValue(st("workDate")))
										d.AddParameter("@TimeSheetKey", SqlDbType.Int, ParameterDirection.Output)
										If isImport Then
											d.AddParameter("@CreateNewTimeSheet", 1)
										Else
											d.AddParameter("@CreateNewTimeSheet", 0)
										End If

										d.ExecNonQuery("sptTimeSheetGetByDate")
										invoiceKey = u.OverrideNull(d.GetParameterValue("@TimeSheetKey"), 0)
										If invoiceKey > 0 Then
											st.Add("timesheetKey", Encrypt(invoiceKey))
										Else  'create timesheet if needed
											st.Add("timesheetKey", Encrypt(msResp("data")("TimesheetKey")))
										End If
										' Non-import lines carry the resolved user as an encrypted
										' timesheetUserKey. Import lines carry userID instead, set
										' by importFile, and addTime resolves that.
										If isImport = False Then
											st.add("timesheetUserKey", Encrypt(userKey))
										End If

										' addTime returns an empty object when validateTimeEntry
										' failed, having already appended its own error, so such a
										' line lands in neither timeErrors nor timeSuccess.
										Dim tRes As ASObject = Me.addTime(st)

										If tRes("errors") IsNot Nothing Then
											'errors are added into arraylist
											'to pass back to api response
											If tRes("error").Length > 0 Then
												timeErrors.Add(tRes)
												Continue For
											End If
										End If

										If tRes("timeKey") IsNot Nothing Then
											If tRes("timeKey").Length > 0 Then
												' The new time key is encrypted before it is
												' reported.
												tRes("timeKey") = Encrypt(tRes("timeKey"))

												timeSuccess.Add(tRes)
											End If
										End If
									End If
								Next
								If (u.OverrideBlank(s("gridKey")).Length > 0) Then
									Me.gridKey = s("gridKey")
								End If

								If timeErrors.Count > 0 Then tsResp.Add("errors", timeErrors)


								If timeSuccess.Count > 0 Then tsResp.Add("success", timeSuccess)

							End If
						End If
					End If

					'Set the data passed in back to the front end app for processing that information as well
					tsResp.Add("data", s)
					' The input entry is echoed under "data" so the caller can match results to
					' what it sent.
					Me.appendSuccess(tsResp)
				Else
					' When no sheet key came back, the error codes are taken from msResp, with
					' -400 as the fallback, and are stored under both "Error" and "error".
					Dim e As New ASObject
					Dim errorTemp As System.Array = Nothing
					If msResp IsNot Nothing Then errorTemp = Me.responseErrors(msResp) ' return api error code

					If errorTemp Is Nothing OrElse errorTemp.Length = 0 Then
						errorTemp = Me.responseErrors("-400", "time")
					End If
					e.Add("Error", errorTemp)
					e.Add("error", errorTemp)
					e.Add("startdate", s("startDate"))
					e.Add("enddate", s("endDate"))
					If (u.OverrideBlank(s("gridKey")).Length > 0) Then
						Me.gridKey = s("gridKey")
					End If
					Me.appendError(e)
				End If
			Next
		End Sub

		''' <summary>
		''' Prepares an import batch, runs addTimeSheet, then approves the sheets flagged as
		''' approved. Every entry's userID must resolve to a user, and the first one that does not
		''' ends the import with -622 before anything is created. Each time line receives the
		''' entry's userID and, when hours are missing, hours computed from its start and end times.
		''' Approvals happen only when no errors were recorded and no time line failed.
		''' </summary>
		Private Sub importFile()
			Dim parmsArray() As Object = parms("array")
			Dim userKey As Long
			For i = 0 To parmsArray.Length - 1
				Dim unameKey As String = parms("array")(i)("userID")
				' A result of 0 means the userID did not match a user.
				userKey = ag.validUser(companyKey, unameKey, UserType.All, -1, 0)
				If userKey = 0 Then
					Dim errResp As ASObject
					errResp = New ASObject
					If parmsArray.Length > 0 Then
						If u.OverrideBlank(parmsArray(0)("gridKey")).Length > 0 Then Me.gridKey = parmsArray(0)("gridKey")
					End If
					errResp.Add("error", responseErrors("-622", "time"))
					Me.appendError(errResp)
					Exit Sub
				Else
					' The encrypted key is stored back as userKey so that addTimeSheet takes its
					' decrypt path for this entry.
					Dim encryptedKey = u.Encrypt(userKey, True, True, True)
					parms("array")(i)("userKey") = encryptedKey
					For j = 0 To parms("array")(i)("time").Length - 1
						parms("array")(i)("time")(j)("userID") = unameKey

						' For example, startTime "8:00 AM" and endTime "12:30 PM" give 4.5 hours.
						' DateTime.Parse uses the current culture and throws on text it cannot
						' read.
						If IsNothing(parms("array")(i)("time")(j)("hours")) Then
							Dim startTime As DateTime = DateTime.Parse(parms("array")(i)("time")(j)("startTime"))
							Dim EndTime As DateTime = DateTime.Parse(parms("array")(i)("time")(j)("endTime"))
							Dim elapsedTime = EndTime - startTime
							Dim convHours = CDbl(elapsedTime.TotalHours)
							parms("array")(i)("time")(j)("hours") = convHours
						End If
					Next
				End If
			Next

			Dim t As New WJAPP.Framework.CommonObjects.Time
			Dim ro As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, Me.userKey)
			' The whole parms payload travels inside the request object handed to addTimeSheet.
			ro.addParam("parms", parms)
			Dim resp As New ASObject
			Me.addTimeSheet(t, ro, resp)

			Dim re As ASObject
			' Any recorded error, even one from a single entry, prevents approval of every sheet.
			' gridKey is taken from the first entry.
			If Me.errors.Count > 0 Then
				Me.gridKey = u.OverrideBlank(parmsArray(0)("gridKey"), String.Empty)
				Exit Sub
			End If
			Dim hasError As Boolean = False
			For i = 0 To Me.success.Count - 1
				re = Me.success(i)

				If re.Contains("errors") Then
					'this is when there are errors in adding time.
					'the timesheet is created
					'the errors are added into an array to pass back to the api response later
					Dim collError As ASObject
					Dim collErrors = New ArrayList()
					Dim counter As Integer = 0
					Dim collErrorsDetail As New ArrayList

					' This is the same folding as in postHandler, with three differences:
					' non-string details are read from er("error"), each message is wrapped as
					' {message} and added twice, and a line's own childGridKey replaces the
					' entry-level one.
					For Each er As ASObject In re("errors")
						collError = New ASObject
						collErrorsDetail = New ArrayList
						counter = counter + 1


						If er("errors").GetType().ToString = "System.String" Then
							collError.Add("errorDetailLine" + counter.ToString, er("errors"))
							'add child Grid Key for the UI ( importer )
							If er("childGridKey") IsNot Nothing Then collError.Add("ChildGridKey", er("childGridKey"))
							collErrors.Add(collError)
							collErrorsDetail.Add("Time sheet imported but time had an error")
							collErrorsDetail.Add(collErrors)

						Else
							'Create errorDetail tied to a errorDetailLine


							For Each ed As ASObject In er("error")
								Dim errDetail As New ArrayList
								Dim xx As New ASObject
								collError = New ASObject
								If Not IsNothing(ed("message")) Then

									xx.Add("message", ed("message"))
									errDetail.Add(xx)
									errDetail.Add(xx)

								End If
								collError.Add("errorDetailLine" + counter.ToString, errDetail.ToArray)
								'add child Grid Key for the UI ( importer )
								If er("childGridKey") IsNot Nothing Then collError.Add("ChildGridKey", er("childGridKey"))
								If Not IsNothing(ed("childGridKey")) Then collError("ChildGridKey") = ed("childGridKey")
								collErrors.Add(collError)
								collErrorsDetail.Add("Time sheet imported but time had an error")
								collErrorsDetail.Add(collErrors)

							Next

						End If

					Next
					Dim errFinal = New ASObject

					errFinal.Add("error", collErrorsDetail.ToArray)

					Me.appendError(errFinal)

					hasError = True
				End If

			Next

			If Not hasError Then
				' The count is fixed before the loop because processApprove appends to success, so
				' the entries it adds are not revisited.
				Dim tot = Me.success.Count

				For i = 0 To tot - 1
					Dim successResp As ASObject = Me.success(i)
					' Success entries store the already encrypted key as "timesheetkey". It is
					' copied under "timesheetKey", the name processApprove reads and decrypts.
					Dim tsKey = Me.success(i)("timesheetkey").ToString

					' The approved flag comes from the echoed input entry.
					Dim shouldApprove = u.convertBoolean(u.OverrideBlank(successResp("data")("approved")))
					If (shouldApprove) Then
						successResp("timesheetKey") = tsKey
						Me.processApprove(successResp)
					End If

				Next
			End If


		End Sub

		''' <summary>
		''' Deletes time lines when the path ends in "time" (the body is required) or timesheets
		''' when it ends in "timesheets". Timesheets come either from one timesheetKey query value
		''' or from an array in the body; a query key takes precedence and the body is then not
		''' read. Any other segment does nothing.
		''' </summary>
		Public Overrides Sub deleteHandler()
			Dim timeSheetKey As Long
			Dim resp As ASObject = Nothing
			Dim remoteObj As New WJAPP.Framework.CommonObjects.Time
			Dim retObj As New ASObject
			Dim parms As ASObject = New ASObject
			Dim apiPath As Array = u.OverrideBlank(path).Split("/")

			Select Case apiPath(apiPath.Length - 1).ToLower
				Case Is = "time"
					parms = jsonSer.DeserializeObject(u.OverrideBlank(body))
					timeEntryDelete(parms)
				Case Is = "timesheets"
					Dim timeSheetKeyString As String = u.OverrideNull(request.QueryString("timesheetKey"), "")
					If timeSheetKeyString.Length = 0 Then
						parms = jsonSer.DeserializeObject(u.OverrideBlank(body))
					Else
						' Setting "array" to Nothing forces the single-key branch below.
						parms.Add("array", Nothing)
					End If
					' A body without an array also lands here, and with no query key it reports
					' -702.
					If u.OverrideBlank(parms("array")).Length = 0 Then
						Dim request As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
						request.clearParams()
						If timeSheetKeyString <> "" Then
							timeSheetKey = Decrypt(timeSheetKeyString)
							request.addParam("timesheetKey", u.OverrideBlank(timeSheetKey))
							' The sheet is fetched first to confirm it exists; a missing sheet
							' gives -702 and nothing is deleted.
							resp = remoteObj.getTimesheet(request)
							If resp("data").Count > 0 Then
								u.filterTableColumns(resp("data")("tTimeSheet"), "StartDate, endDate, Status, ApprovalComments, DateCreated, DateSubmitted, DateApproved, UserName, UserEmail, RateLevel, ApproverName, ApproverEmail, Billed, WipPost, BillingDetail, RegisteredUser")
							Else
								retObj.Clear()
								retObj.Add("timesheetkey", timeSheetKeyString)
								retObj.Add("Error", responseErrors("-702", "time"))
								Me.appendError(retObj)
								Exit Sub
							End If
							request.clearParams()
							request.addParam("TimeSheetKey", u.OverrideBlank(timeSheetKey))
							resp = remoteObj.deleteTimesheet(request)
						Else
							retObj.Clear()
							retObj.Add("timesheetkey", timeSheetKeyString)
							retObj.Add("Error", responseErrors("-702", "time"))
							Me.appendError(retObj)
							Exit Sub
						End If
						' The remote error message is itself treated as an error code and passed
						' to responseErrors.
						If resp("errors") IsNot Nothing Then
							retObj.Clear()
							retObj.Add("Error", responseErrors(resp("errors")(0)("message").ToString(), "time"))
							Me.appendError(retObj)
						Else
							Dim data As New ASObject
							data.Add("timesheetkey", timeSheetKeyString)
							Me.appendSuccess(data)
						End If

					Else
						' The array size limit comes from the APIArrayMaximum app setting, with
						' 1000 as the fallback argument. A larger array gets -700 here with status
						' 400, not 429.
						If u.OverrideBlank(parms("array")).Length > u.OverrideBlank(u.GetAppSetting("APIArrayMaximum"), 1000, "") Then
							Me.errors.Add("-700")
							Me.setupResponse(context, StatusCodes.BAD_REQUEST)
							Exit Sub
						End If
						' Each element is deleted independently. An element without a key gets
						' -702 and the loop continues.
						For Each t As Object In parms("array")
							timeSheetKeyString = u.OverrideNull(t("timesheetKey"), "")
							Dim request As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
							request.clearParams()
							If timeSheetKeyString <> "" Then
								timeSheetKey = Decrypt(timeSheetKeyString)
								request.clearParams()
								request.addParam("TimeSheetKey", u.OverrideBlank(timeSheetKey))
								resp = remoteObj.deleteTimesheet(request)
							Else
								retObj.Clear()
								retObj.Add("timesheetkey", timeSheetKeyString)
								retObj.Add("Error", responseErrors("-702", "time"))
								Me.appendError(retObj)
								Continue For
							End If
							If resp("errors") IsNot Nothing Then
								Dim errorData As New ASObject
								errorData.Add("Error", responseErrors(resp("errors")(0)("message").ToString(), "time"))
								Me.appendError(errorData)
							Else
								Dim successData As New ASObject
								successData.Add("timesheetkey", timeSheetKeyString)
								Me.appendSuccess(successData)
							End If

						Next

					End If
			End Select
		End Sub

		''' <summary>
		''' For each element, removes the listed time keys from one timesheet with a single
		''' updateData call. Lines are sent as {TimeSheetKey, TimeKey} pairs in the third list
		''' position of addParamDM, whereas addTime puts new lines in the first position. Access
		''' denial is reported per sheet, and any other outcome counts as success.
		''' </summary>
		Private Sub timeEntryDelete(parms As Object)
			Dim remoteObj As New WJAPP.Framework.CommonObjects.Time
			Dim request As New ASObject
			Dim timeKeys As New ArrayList
			Dim retObj As New ASObject
			Dim resp As ASObject
			For Each t As Object In parms("array")
				timeKeys.Clear()
				For Each k As Object In t("timeKeys")
					request = New ASObject
					request.Add("TimeSheetKey", Decrypt(t("timesheetKey")))
					Dim timeKey As String
					Try
						' Keys longer than 40 characters are treated as encrypted and decrypted;
						' shorter keys pass through as given. A decrypt failure is rethrown as
						' "Cannot resolve timeKey", and nothing here catches it, so the whole
						' request ends.
						If u.OverrideBlank(k).Length > 40 Then
							timeKey = Decrypt(k)
						Else
							timeKey = k
						End If
					Catch ex As Exception
						Throw New Exception("Cannot resolve timeKey")
					End Try
					request.Add("TimeKey", timeKey)
					timeKeys.Add(request)
				Next
				Dim ro As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
				ro.clearParams()
				ro.addParam("userKey", userKey)
				ro.addParam("timesheetKey", Decrypt(t("timesheetKey")))
				ro.addParamDM("lines", Nothing, Nothing, timeKeys.ToArray)
				resp = remoteObj.updateData(ro)
				retObj = New ASObject
				If resp("accessDenied") Then
					retObj.Add("errors", "Access Denied - user does Not have the proper security rights")
					retObj.Add("timesheetKey", t("timesheetKey"))
					Me.appendError(retObj)
				Else
					retObj.Add("timesheetKey", t("timesheetKey"))
					Me.success.Add(retObj)
				End If
			Next
		End Sub

		''' <summary>
		''' Moves each timesheet forward one step. It approves when the caller is entitled to or the
		''' sheet is already submitted, and otherwise submits when the sheet is unsubmitted or
		''' rejected. The approver rules read the caller's own user row, not the sheet owner's.
		''' Trace: caller 12 with TimeApprover 57, a backup other than 12, no approverKey and sheet
		''' status 1 gives no error and fails the approve test, so the sheet is submitted; with
		''' status 2 it is approved instead. An approved sheet (4) with no matching approver gets
		''' neither.
		''' </summary>
		Private Sub complete(parms As Object)
			Dim tLib As New GALTEVIO.Framework.Functions
			Dim timeSheetKey As Long

			For Each Item As Object In parms("array")
				'get information from timesheet to check whether approver, approve else submit
				Dim ts As DataRow = Nothing
				timeSheetKey = Decrypt(Item("timesheetKey"))
				d.RemoveParameters()
				d.AddParameter("@TimeSheetKey", SqlDbType.Int, timeSheetKey)
				ts = d.ExecuteDataRow("sptTimeSheetGet")
				If ts Is Nothing Then
					Dim msResp As New ASObject
					msResp.Add("timesheetKey", Item("timesheetKey"))
					msResp.Add("error", responseErrors("-609", "time"))
					' A missing sheet is added straight to errors with both a short "error" and a
					' detailed "errors".
					msResp.Add("errors", responseErrors("-609", "time", 99))
					Me.errors.Add(msResp)
				Else
					'get user information for approver
					Dim dobj As DataRow = tLib.GetUserRow(Me.userKey)
					' A caller with no TimeApprover (0) cannot complete any sheet and gets -610.
					If u.OverrideBlank(dobj("TimeApprover"), 0, "") = 0 Then
						Dim msResp As New ASObject
						msResp.Add("timesheetKey", Item("timesheetKey"))
						msResp.Add("error", Me.responseErrors("-610", "time"))
						Me.appendError(msResp)
					ElseIf u.OverrideBlank(Item("approverKey"), 0, "") <> u.OverrideBlank(dobj("TimeApprover"), 0, "") And u.OverrideBlank(Item("approverKey"), 0, "") > 0 Then
						Dim msResp As New ASObject
						msResp.Add("timesheetKey", Item("timesheetKey"))
						msResp.Add("error", Me.responseErrors("-704", "time"))
						Me.appendError(msResp)
					ElseIf (u.OverrideBlank(Item("approverKey"), 0, "") = u.OverrideBlank(dobj("TimeApprover"), 0, "") And u.OverrideBlank(Item("approverKey"), 0, "") > 0) Or (u.OverrideBlank(dobj("TimeApprover"), 0, "") = Me.userKey Or u.OverrideBlank(dobj("BackupApprover"), 0, "") = Me.userKey Or u.OverrideBlank(ts("Status"), 0, "") = 2) Then
						Me.processApprove(Item)
					ElseIf (u.OverrideBlank(ts("Status"), 0, "") = 1 Or u.OverrideBlank(ts("Status"), 0, "") = 3) Then
						'Submit Timesheet
						Me.processSubmit(Item)
					End If
				End If
			Next
		End Sub

		''' <summary>
		''' Approves every element of the array in turn through processApprove.
		''' </summary>
		Private Sub approve(parms As Object)
			For Each Item As Object In parms("array")
				processApprove(Item)
			Next
		End Sub

		''' <summary>
		''' Sets one timesheet to status 4 through changeTimesheetStatus. The optional date must be
		''' MMddyyyy, such as "03152024", and is sent as workDate in the current culture's short
		''' form. Any other date form adds a plain message to errors and sends nothing. ApproverKey
		''' comes from approverKey, with the caller's userKey as the fallback argument, and the
		''' outcome is reported under the timesheetKey as received.
		''' </summary>
		Private Sub processApprove(item As Object)
			Dim remoteObj As New WJAPP.Framework.CommonObjects.Time
			Dim resp As ASObject
			Dim msResp As ASObject
			Dim dateApprove As DateTime
			Dim rq As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
			rq.clearParams()
			' A missing timesheetKey is simply not sent.
			If u.OverrideBlank(item("timesheetKey")).Length > 0 Then
				rq.addParam("timesheetKey", Decrypt(item("timesheetKey")))
			End If
			If u.OverrideBlank(item("Date")).Length > 0 And Not DateTime.TryParseExact(item("Date"), "MMddyyyy", Nothing, System.Globalization.DateTimeStyles.None, dateApprove) Then
				errors.Add("You must enter a valid Date For the start Date parameter.  '" & item("date") & "' is not valid.")
				Exit Sub
			Else
				'format date correctly
				If u.OverrideBlank(item("date")).Length > 0 Then
					rq.addParam("workDate", FormatDateTime(dateApprove, DateFormat.ShortDate).ToString)
				End If
			End If
			rq.addParam("status", 4)
			If u.OverrideBlank(item("comments")).Length > 0 Then
				rq.addParam("comments", item("comments"))
			End If
			rq.addParam("ApproverKey", u.OverrideBlank(item("approverKey"), userKey, ""))
			rq.addParam("doProjectRollup", 0)

			msResp = New ASObject
			resp = remoteObj.changeTimesheetStatus(rq)
			If resp("errors") IsNot Nothing Then
				msResp.Clear()
				msResp.Add("errors", responseErrors(resp))
				msResp.Add("error", responseErrors(resp))
				msResp.Add("timesheetKey", item("timesheetKey"))
				Me.appendError(msResp)
			Else

				msResp.Add("timesheetKey", item("timesheetKey"))
				Me.success.Add(msResp)

			End If

		End Sub

		Private Sub reject(parms As Object)
			For Each Item As Object In parms("array")
				Me.processReject(Item)
			Next
		End Sub

		''' <summary>
		''' Works like processApprove but sends STATUS_REJECTED, so a reject carries the same
		''' optional date, comments and approver.
		''' </summary>
		Private Sub processReject(item As Object)
			Dim rq As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
			Dim remoteObj As New WJAPP.Framework.CommonObjects.Time
			Dim resp As ASObject
			Dim msResp As ASObject
			Dim dateApprove As DateTime

			rq.clearParams()
			If u.OverrideBlank(item("timesheetKey")).Length > 0 Then
				rq.addParam("timesheetKey", Decrypt(item("timesheetKey")))
			End If
			If u.OverrideBlank(item("Date")).Length > 0 And Not DateTime.TryParseExact(item("Date"), "MMddyyyy", Nothing, System.Globalization.DateTimeStyles.None, dateApprove) Then
				errors.Add("You must enter a valid Date For the start Date parameter.  '" & item("date") & "' is not valid.")
				Exit Sub
			Else
				'format date correctly
				If u.OverrideBlank(item("date")).Length > 0 Then
					rq.addParam("workDate", FormatDateTime(dateApprove, DateFormat.ShortDate).ToString)
				End If
			End If
			' This sends status 3, the same number that complete treats as resubmittable.
			rq.addParam("status", STATUS_REJECTED)
			If u.OverrideBlank(item("comments")).Length > 0 Then
				rq.addParam("comments", item("comments"))
			End If
			rq.addParam("ApproverKey", u.OverrideBlank(item("approverKey"), userKey, ""))
			rq.addParam("doProjectRollup", 0)

			msResp = New ASObject
			resp = remoteObj.changeTimesheetStatus(rq)
			If resp("errors") IsNot Nothing Then
				msResp.Clear()
				msResp.Add("errors", responseErrors(resp))
				msResp.Add("error", responseErrors(resp))
				msResp.Add("timesheetKey", item("timesheetKey"))
				Me.appendError(msResp)
			Else
				msResp.Add("timesheetKey", item("timesheetKey"))
				Me.success.Add(msResp)
			End If
		End Sub

		Private Sub submit(parms As Object)
			For Each Item As Object In parms("array")
				Me.processSubmit(Item)
			Next
		End Sub

		''' <summary>
		''' Sets one timesheet to status 2 with the same date rules as processApprove but without
		''' comments or an approver. Its errors carry only "errors", not "error".
		''' </summary>
		Private Sub processSubmit(item As Object)
			Dim remoteObj As New WJAPP.Framework.CommonObjects.Time
			Dim resp As ASObject
			Dim msResp As ASObject
			Dim dateApprove As DateTime

			Dim rq As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
			rq.clearParams()
			If u.OverrideBlank(item("timesheetKey")).Length > 0 Then
				rq.addParam("timesheetKey", Decrypt(item("timesheetKey")))
			End If
			If u.OverrideBlank(item("date")).Length > 0 And Not DateTime.TryParseExact(item("date"), "MMddyyyy", Nothing, System.Globalization.DateTimeStyles.None, dateApprove) Then
				errors.Add("You must enter a valid date for the start date parameter.  '" & item("date") & "' is not valid.")
				Exit Sub
			Else
				'format date correctly
				If u.OverrideBlank(item("date")).Length > 0 Then
					rq.addParam("workDate", FormatDateTime(dateApprove, DateFormat.ShortDate).ToString)
				End If
			End If
			' This sends status 2, which complete later treats as ready to approve.
			rq.addParam("status", 2)
			rq.addParam("doProjectRollup", 0)

			msResp = New ASObject
			resp = remoteObj.changeTimesheetStatus(rq)
			If resp("errors") IsNot Nothing Then
				msResp.Clear()
				msResp.Add("errors", responseErrors(resp))
				msResp.Add("timesheetKey", item("timesheetKey"))
				Me.appendError(msResp)
			Else
				msResp.Add("timesheetKey", item("timesheetKey"))
				Me.success.Add(msResp)

			End If
		End Sub

		''' <summary>
		''' Adds each time line through addTime. The first element's isImport sets the instance-wide
		''' isImport, which addTime also reads. A result with a non-empty "error" goes to errors,
		''' one with a timeKey goes to success (the key is not encrypted here), and otherwise a
		''' non-empty "errors" goes to errors. The empty result returned after a failed
		''' validateTimeEntry matches none of these.
		''' </summary>
		Private Sub timeHandler(parms As Object)
			Dim isImportStr As String = u.OverrideNull(parms("array")(0)("isImport"), False.ToString)
			isImport = u.convertBoolean(isImportStr, False)
			For Each Item As Object In parms("array")
				Dim resp As ASObject
				resp = Me.addTime(Item)
				If resp IsNot Nothing Then
					If resp("error") IsNot Nothing Then
						If resp("error").Length > 0 Then
							' gridKey is read from the request root here, not from the item.
							If u.OverrideBlank(parms("gridKey")).Length > 0 Then
								Me.gridKey = parms("gridKey")
							End If
							Me.errors.Add(resp)
							Continue For
						End If
					End If
					If resp("timeKey") IsNot Nothing Then
						'time was added
						If resp("timeKey").Length > 0 Then
							Me.success.Add(resp)
							Continue For
						End If
					End If
					If resp("errors") IsNot Nothing Then
						If resp("errors").Length > 0 Then
							Me.errors.Add(resp)
						End If
					End If
				End If
			Next
		End Sub

		''' <summary>
		''' For each element, calls updateTimeDownloaded with the startDate and endDate exactly as
		''' received, without parsing. A result with errors goes to errors, and one with a non-empty
		''' timeKey goes to success.
		''' </summary>
		Private Sub setDownloadedHandler(parms As Object)
			Dim remoteObj As New WJAPP.Framework.CommonObjects.Time
			Dim respSet As ASObject
			For Each Item As Object In parms("array")
				Dim ro As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
				ro.clearParams()
				ro.addParam("StartDate", Item("startDate"))
				ro.addParam("EndDate", Item("endDate"))
				respSet = remoteObj.updateTimeDownloaded(ro)
				If respSet("errors") IsNot Nothing Then
					If respSet("errors").Length > 0 Then
						If u.OverrideBlank(Item("gridKey")).Length > 0 Then
							Me.gridKey = Item("gridKey")
						End If
						Me.appendError(respSet)
						Continue For
					End If
				End If
				If respSet("timeKey") IsNot Nothing Then
					'update successful
					If respSet("timeKey").Length > 0 Then
						Me.success.Add(respSet)
					End If
				End If
			Next
		End Sub

#Region "private methods"
		''' <summary>
		''' Validates and saves one time line and returns an object describing the outcome. Checks
		''' run in this order and the first failure returns: basic fields, user, workDate (-620),
		''' project (-615), task (-616), service (-617), service assignment (-1006), numeric hours,
		''' task assignment (-1007), predecessors (-1008), required comments (-202), project
		''' assignment (-1005), bypass code and registered user (-302). Failures echo the item
		''' fields with "error" and "errors". Success carries an unencrypted timeKey plus the echoed
		''' fields.
		''' </summary>
		Private Function addTime(item As Object) As ASObject
			Dim tLib As New GALTEVIO.Framework.Functions
			Dim timeEntry As New ASObject
			Dim errResp As New ASObject
			Dim remoteObj As New WJAPP.Framework.CommonObjects.Time
			Dim timeCollection As New ArrayList
			Dim userKey As Long = 0

			Dim taskKey, projectKey, serviceKey As Long
			Dim actualHours As String
			Dim comments As String = ""

			'Step 1 - validate time entry object
			If Me.validateTimeEntry(item) Then
				actualHours = item("hours")
				comments = item("comments")
				' Step 1 - Get/Resolve the userKey
				'			user can send their userKey or they can send their userID
				'           if they send their userID, we need to resolve their userKey
				'			if not succesful, return an error response about an invalid userID
				APIBase.writeToFileLog("check for userID ")
				' The user comes from a decrypted timesheetUserKey first. Failing that, userID is
				' resolved, with -622 when it matches no user. With neither value, the caller's
				' own key is used.
				If u.OverrideBlank(item("timesheetUserKey")).Length = 0 And u.OverrideBlank(item("userID")).Length > 0 Then
					userKey = tLib.validUser(companyKey, u.OverrideBlank(item("userID")), UserType.All, -1, 0)
					If Not userKey > 0 Then
						Dim eResponse As New ASObject
						eResponse.Add("error", responseErrors("-622", "time"))
						eResponse.Add("errors", responseErrors("-622", "time", 99))
						Return eResponse
					End If
				ElseIf u.OverrideBlank(item("timesheetUserKey")).Length > 0 Then
					userKey = Decrypt(item("timesheetUserKey"))
				End If
				If userKey = 0 Then
					userKey = Me.userKey
				End If

				APIBase.writeToFileLog("check for workDate")
				If u.OverrideBlank(item("workDate")).Length = 0 Then
					Dim msResp As New ASObject
					msResp.Add("timesheetUserKey", item("timesheetUserKey"))
					msResp.Add("date", item("date"))
					msResp.Add("taskId", item("taskId"))
					msResp.Add("serviceCode", item("serviceCode"))
					msResp.Add("timesheetKey", item("timesheetKey"))
					msResp.Add("projectNumber", item("projectNumber"))
					msResp.Add("hours", item("hours"))
					msResp.Add("comments", item("comments"))
					msResp.Add("error", responseErrors("-620", "time"))
					msResp.Add("errors", responseErrors("-620", "time", 99))
					If Not IsNothing(item("childGridKey")) Then
						msResp.Add("childGridKey", item("childGridKey"))
					End If
					Return msResp
				End If

				APIBase.writeToFileLog("check for projectNumber or projectKey")
				' A supplied project key wins; otherwise the project is looked up by projectNumber
				' within the company.
				If u.OverrideBlank(item("projectKey")).Length > 0 Then
					projectKey = Decrypt(item("projectKey"))
				Else
					d.RemoveParameters()
					d.AddParameter("CompanyKey", companyKey)
					d.AddParameter("ProjectNumber", item("projectNumber"))
					Dim drProject = d.ExecuteDataRow("sptProjectGetbyProjectNumber")
					If drProject Is Nothing Then
						Dim msResp As New ASObject
						msResp.Add("timesheetUserKey", item("timesheetUserKey"))
						msResp.Add("date", item("date"))
						msResp.Add("taskId", item("taskId"))
						msResp.Add("serviceCode", item("serviceCode"))
						msResp.Add("timesheetKey", item("timesheetKey"))
						msResp.Add("projectNumber", item("projectNumber"))
						msResp.Add("hours", item("hours"))
						msResp.Add("comments", item("comments"))
						msResp.Add("error", responseErrors("-615", "time"))
						msResp.Add("errors", responseErrors("-615", "time", 99))
						If Not IsNothing(item("childGridKey")) Then
							msResp.Add("childGridKey", item("childGridKey"))
						End If
						Return msResp
					Else
						projectKey = drProject("ProjectKey")
					End If
				End If

				APIBase.writeToFileLog("check for taskKey or taskId")
				' A task given by taskId is resolved within the project found above.
				If u.OverrideBlank(item("taskKey")).Length > 0 Then
					taskKey = Decrypt(item("taskKey"))
				Else
					d.RemoveParameters()
					d.AddParameter("ProjectKey", projectKey)
					d.AddParameter("TaskID", u.OverrideBlank(item("taskId")))
					Dim drTask As DataRow = d.ExecuteDataRow("sptTaskGetbyTaskID")
					If drTask Is Nothing Then
						Dim msResp As New ASObject
						msResp.Add("timesheetUserKey", item("timesheetUserKey"))
						msResp.Add("date", item("date"))
						msResp.Add("taskId", item("taskId"))
						msResp.Add("serviceCode", item("serviceCode"))
						msResp.Add("timesheetKey", item("timesheetKey"))
						msResp.Add("projectNumber", item("projectNumber"))
						msResp.Add("hours", item("hours"))
						msResp.Add("comments", item("comments"))
						msResp.Add("error", responseErrors("-616", "time"))
						msResp.Add("errors", responseErrors("-616", "time", 99))
						If Not IsNothing(item("childGridKey")) Then
							msResp.Add("childGridKey", item("childGridKey"))
						End If
						Return msResp
					Else
						taskKey = drTask("TaskKey")
					End If
				End If

				APIBase.writeToFileLog("check for serviceKey")
				If u.OverrideBlank(item("serviceKey")).Length > 0 Then
					serviceKey = Decrypt(item("serviceKey"))
				Else
					d.RemoveParameters()
					d.AddParameter("ServiceCode", item("serviceCode"))
					d.AddParameter("CompanyKey", companyKey)
					Dim drService As DataRow = d.ExecuteDataRow("sptServiceGet")
					If drService Is Nothing Then
						Dim msResp As New ASObject
						msResp.Add("timesheetUserKey", item("timesheetUserKey"))
						msResp.Add("date", item("date"))
						msResp.Add("taskId", item("taskId"))
						msResp.Add("serviceCode", item("serviceCode"))
						msResp.Add("timesheetKey", item("timesheetKey"))
						msResp.Add("projectNumber", item("projectNumber"))
						msResp.Add("hours", item("hours"))
						msResp.Add("comments", item("comments"))
						msResp.Add("error", responseErrors("-617", "time"))
						msResp.Add("errors", responseErrors("-617", "time", 99))
						If Not IsNothing(item("childGridKey")) Then
							msResp.Add("childGridKey", item("childGridKey"))
						End If
						Return msResp
					Else
						serviceKey = drService("ServiceKey")
					End If
				End If

				' The return value of sptUserGetRight is the answer, and 0 is treated as lacking
				' the right (the prjChargeAny check below treats 1 as having it). Without
				' timeallservices, the service must appear among the user's services with Assigned
				' nonzero; for example, serviceKey 42 filters on "ServiceKey = 42".
				d.RemoveParameters()
				d.AddParameter("@UserKey", userKey)
				d.AddParameter("@RightID", "timeallservices")
				d.ExecNonQuery("sptUserGetRight")
				If d.ReturnValue = 0 Then
					Dim dtUsersTasks As DataTable = remoteObj.getServiceForUserTime(companyKey, userKey)
					Dim dvUsersTasks As New DataView(dtUsersTasks)
					dvUsersTasks.RowFilter = "ServiceKey = " & serviceKey

					If dvUsersTasks.Count = 0 OrElse u.OverrideBlank(dvUsersTasks.Item(0)("Assigned"), 0, "") = 0 Then
						Dim resp As New ASObject
						resp.Add("timesheetUserKey", item("timesheetUserKey"))
						resp.Add("date", item("date"))
						resp.Add("taskId", item("taskId"))
						resp.Add("serviceCode", item("serviceCode"))
						resp.Add("timesheetKey", item("timesheetKey"))
						resp.Add("projectNumber", item("projectNumber"))
						resp.Add("hours", item("hours"))
						resp.Add("comments", item("comments"))
						resp.Add("errors", responseErrors("-1006", "time", 99))
						resp.Add("error", responseErrors("-1006", "time"))
						If Not IsNothing(item("childGridKey")) Then
							resp.Add("childGridKey", item("childGridKey"))
						End If
						Return resp
					End If
				End If


				' Hours are checked only after all the lookups, and this failure carries a message
				' object instead of a coded error.
				If Not u.ValidateNumber(item("hours"), "") Then
					Dim resp As New ASObject
					Dim errRes As New ArrayList
					Dim errObj As New ASObject
					errObj.Add("message", "The value '" & item("hours") & "' in field hours is not a valid number")
					If Not IsNothing(item("childGridKey")) Then
						errObj.Add("childGridKey", item("childGridKey"))
					End If
					errRes.Add(errObj)
					resp.Add("errors", errRes.ToArray)
					resp.Add("error", errRes.ToArray)
					Return resp
				End If
				Dim drTaskOnTime As DataRow = tLib.GetTaskRow(taskKey)
				Dim taskBillingAnyone As Boolean = u.OverrideBlank(drTaskOnTime("AllowAnyone"), False, "")
				Dim drProjectOnTime As DataRow = tLib.GetProjectRow(projectKey)
				Dim projectNonBillable As Boolean = u.convertBoolean(u.OverrideNull(drProjectOnTime("NonBillable"), 0))
				' BUG # 3541
				d.RemoveParameters()
				d.AddParameter("@UserKey", userKey)
				d.AddParameter("@RightID", "timealltasks")
				d.ExecNonQuery("sptUserGetRight")
				' This applies only to users without timealltasks, with a task key, on a
				' NonBillable project. The user must then be valid for the task by taskId, unless
				' the task has AllowAnyone set.
				If d.ReturnValue = 0 And taskKey > 0 And projectNonBillable Then
					Dim intTasValid As Integer = tLib.ValidUserTask(projectKey, u.OverrideBlank(item("taskId")), userKey, -1)
					If intTasValid = 0 And taskBillingAnyone = False Then
						Dim resp As New ASObject
						resp.Add("timesheetUserKey", item("timesheetUserKey"))
						resp.Add("date", item("date"))
						resp.Add("taskId", item("taskId"))
						resp.Add("serviceCode", item("serviceCode"))
						resp.Add("timesheetKey", item("timesheetKey"))
						resp.Add("projectNumber", item("projectNumber"))
						resp.Add("hours", item("hours"))
						resp.Add("comments", item("comments"))
						resp.Add("error", responseErrors("-1007", "time"))
						resp.Add("errors", responseErrors("-1007", "time", 99))
						If Not IsNothing(item("childGridKey")) Then
							resp.Add("childGridKey", item("childGridKey"))
						End If
						Return resp
					End If
				End If


				' BUG # 3789
				d.RemoveParameters()
				d.AddParameter("@UserKey", userKey)
				d.AddParameter("@RightID", "timetotasksnocompletedpreds")
				d.ExecNonQuery("sptUserGetRight")
				' Without timetotasksnocompletedpreds, a scheduled task (ScheduleTask 1) whose
				' PredecessorsComplete is 0 refuses time.
				If d.ReturnValue = 0 And taskKey > 0 Then
					Dim drTask As DataRow = tLib.GetTaskRow(taskKey)
					If u.OverrideBlank(drTask("ScheduleTask"), 0, "") = 1 And u.OverrideBlank(drTask("PredecessorsComplete"), 0, "") = 0 Then
						Dim resp As New ASObject
						resp.Add("timesheetUserKey", item("timesheetUserKey"))
						resp.Add("date", item("date"))
						resp.Add("taskId", item("taskId"))
						resp.Add("serviceCode", item("serviceCode"))
						resp.Add("timesheetKey", item("timesheetKey"))
						resp.Add("projectNumber", item("projectNumber"))
						resp.Add("hours", item("hours"))
						resp.Add("comments", item("comments"))
						resp.Add("error", responseErrors("-1008", "time"))
						resp.Add("errors", responseErrors("-1008", "time", 99))
						If Not IsNothing(item("childGridKey")) Then
							resp.Add("childGridKey", item("childGridKey"))
						End If
						Return resp
					End If
				End If

				' BUG # 3755 
				If r.Pref("RequireCommentsOnTime") = "1" Then
					If Len(item("comments")) = 0 Then
						Dim resp As New ASObject
						resp.Add("timesheetUserKey", item("timesheetUserKey"))
						resp.Add("date", item("date"))
						resp.Add("taskId", item("taskId"))
						resp.Add("serviceCode", item("serviceCode"))
						resp.Add("timesheetKey", item("timesheetKey"))
						resp.Add("projectNumber", item("projectNumber"))
						resp.Add("hours", item("hours"))
						resp.Add("comments", item("comments"))
						resp.Add("error", responseErrors("-202", "time"))
						resp.Add("errors", responseErrors("-202", "time", 99))
						If Not IsNothing(item("childGridKey")) Then
							resp.Add("childGridKey", item("childGridKey"))
						End If
						Return resp
					End If
				End If

				'BUG # 4169
				d.RemoveParameters()
				d.AddParameter("@UserKey", userKey)
				d.AddParameter("@RightID", "prjChargeAny")
				d.ExecNonQuery("sptUserGetRight")
				Dim prjChargeAnyone As Boolean = False
				' A result of 1 for prjChargeAny lets the user charge any project. Otherwise a
				' project with AnyoneChargeTime 0 requires at least one tAssignment row for this
				' user and project.
				If d.ReturnValue = 1 Then
					prjChargeAnyone = True
				End If
				If prjChargeAnyone = False And u.OverrideNull(drProjectOnTime("AnyoneChargeTime"), 0) = 0 Then
					Dim strSQL As String = "SELECT count(*) from tAssignment WHERE UserKey = " & userKey & " and ProjectKey = " & projectKey
					Dim ret As Object = d.ExecScalar(CommandType.Text, strSQL)
					If u.OverrideBlank(ret, 0, "") = 0 Then
						Dim resp As New ASObject
						resp.Add("timesheetUserKey", item("timesheetUserKey"))
						resp.Add("date", item("date"))
						resp.Add("taskId", item("taskId"))
						resp.Add("serviceCode", item("serviceCode"))
						resp.Add("timesheetKey", item("timesheetKey"))
						resp.Add("projectNumber", item("projectNumber"))
						resp.Add("hours", item("hours"))
						resp.Add("comments", item("comments"))
						resp.Add("error", responseErrors("-1005", "time"))
						resp.Add("errors", responseErrors("-1005", "time", 99))
						If Not IsNothing(item("childGridKey")) Then
							resp.Add("childGridKey", item("childGridKey"))
						End If
						Return resp
					End If
				End If
				timeEntry.Clear()
				' CDate uses the current culture. Lines coming through addTimeSheet have already
				' been rewritten in the short date form.
				timeEntry.Add("WorkDate", CDate(item("workDate")))
				timeEntry.Add("ProjectKey", projectKey)
				timeEntry.Add("TaskKey", taskKey)
				timeEntry.Add("ServiceKey", serviceKey)
				timeEntry.Add("ActualHours", actualHours)
				timeEntry.Add("Comments", comments)
				If u.OverrideBlank(item("startTime")).Length > 0 Then
					timeEntry.Add("StartTime", item("startTime"))
					APIBase.writeToFileLog("Add start time")
				End If
				If u.OverrideBlank(item("endTime")).Length > 0 Then
					timeEntry.Add("EndTime", item("endTime"))
					APIBase.writeToFileLog("Add end time")
				End If
				If u.OverrideBlank(item("hoursPaused")).Length > 0 Then
					timeEntry.Add("PauseHours", item("hoursPaused"))
					APIBase.writeToFileLog("Add hours paused")
				End If
				If u.OverrideBlank(item("rateLevel")).Length > 0 Then
					timeEntry.Add("RateLevel", item("rateLevel"))
					APIBase.writeToFileLog("Add rate Level")
				End If
				' A bypass code that fails to decrypt returns status 400 and an error, and nothing
				' is saved.
				If u.OverrideBlank(item("apiBypassCode")).Length > 0 Then
					Try
						timeEntry.Add("APIBypassCode", Decrypt(item("apiBypassCode")))
						APIBase.writeToFileLog("Add api by pass code")
					Catch ex As Exception
						Dim msRep As New ASObject
						msRep.Add("error", "There is a problem with apiBypassCode. Please verify the value you're passing in.")
						Me.appendError(msRep)
						Me.setupResponse(context, StatusCodes.BAD_REQUEST)
						APIBase.writeToFileLog("ERROR - api bypass code error")
						Return msRep
					End Try
				End If

				'registered user validation - send in the userKey, not timesheetUserKey
				If Not tLib.RegisteredUser(userKey) Then
					Dim msRep As New ASObject
					msRep.Add("error", responseErrors("-302", "time"))
					msRep.Add("errors", responseErrors("-302", "time", 99))
					If Not IsNothing(item("childGridKey")) Then
						msRep.Add("childGridKey", item("childGridKey"))
					End If
					Return msRep

				End If
				timeCollection.Clear()
				timeCollection.Add(timeEntry)
				' The request is built with the caller's key, while its "userKey" parameter names
				' the user whose time is saved.
				Dim ro As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, Me.userKey)
				ro.clearParams()
				ro.addParam("userKey", userKey)
				ro.addParamDM("lines", timeCollection.ToArray, Nothing, Nothing)
				ro.addParam("source", "Platinum API addTime")
				APIBase.writeToFileLog("Calling time update data")
				Dim respSet As ASObject = remoteObj.updateData(ro)
				' accessDenied returns status 401 and stops. timesheetError sets status 400 but
				' execution continues to the keyMap handling below.
				If u.OverrideBlank(respSet("accessDenied"), False, "") Then
					Dim msRep As New ASObject
					msRep.Add("error", "You do not have permission to add time.  Please check your Evrebex configuration.")
					Me.appendError(msRep)
					Me.setupResponse(context, StatusCodes.UNAUTHORIZED)
					APIBase.writeToFileLog("ERROR - You do not have permission to add time.  Please check your Evrebex configuration.")
					Return msRep
				End If
				If u.OverrideBlank(respSet("timesheetError"), False, "") Then
					Dim msRep As New ASObject
					If respSet.Contains("errors") Then
						msRep.Add("error", responseErrors(respSet("errors")(0)("message"), respSet("errors")(0)("errorType")))
					Else
						msRep.Add("error", "There was an error in your request.  Please validate your data.")
					End If
					Me.appendError(msRep)
					Me.setupResponse(context, StatusCodes.BAD_REQUEST)
					APIBase.writeToFileLog("ERROR - There was an error in your request.  Please validate your data.")
				End If
				' Billing fields are set after the save by an update on the new TimeKey. With
				' dateBilled only, the update sets "BilledHours = ActualHours, InvoiceLineKey = 0,
				' DateBilled = @DateBilled, BilledRate = ActualRate". With both fields it sets
				' "..., DateBilled = @DateBilled, ActualRate = @ActualRate, BilledRate =
				' @ActualRate". With actualRate only it sets "ActualRate = @ActualRate".
				Dim sql As String = String.Empty
				If u.OverrideBlank(item("dateBilled")).Length > 0 Then
					sql = "BilledHours = ActualHours, InvoiceLineKey = 0, DateBilled = @DateBilled"
					If u.OverrideBlank(item("actualRate")).Length = 0 Then
						sql &= ", BilledRate = ActualRate"
					End If
				End If
				If u.OverrideBlank(item("actualRate")).Length > 0 Then
					If sql.Length > 0 Then
						sql &= ", "
					End If
					sql &= "ActualRate = @ActualRate"
					If u.OverrideBlank(item("dateBilled")).Length > 0 Then
						sql &= ", BilledRate = @ActualRate"
					End If
				End If
				' The update runs only when there is something to set and the save returned at
				' least one key mapping.
				If sql.Length > 0 And respSet("keyMap").Length > 0 Then
					d.RemoveParameters()
					If u.OverrideBlank(item("dateBilled")).Length > 0 Then
						d.AddParameter("@DateBilled", u.OverrideBlank(item("dateBilled")))
					End If
					If u.OverrideBlank(item("actualRate")).Length > 0 Then
						d.AddParameter("@ActualRate", u.OverrideBlank(item("actualRate"), 0, "", 2))
					End If
					d.ExecNonQuery(CommandType.Text, "UPDATE tTime SET " & sql & " WHERE TimeKey = '" & respSet("keyMap")(0)("NewKey") & "'", True)
				End If
				' The first keyMap NewKey is the new time key, and its presence is what counts as
				' success.
				If u.OverrideBlank(respSet("keyMap")).Length > 0 Then
					If respSet("keyMap").Length > 0 Then
						Dim msResp As New ASObject
						msResp.Add("timeKey", respSet("keyMap")(0)("NewKey"))
						msResp.Add("timesheetUserKey", item("timesheetUserKey"))
						msResp.Add("date", u.OverrideBlank(item("date")))
						msResp.Add("taskId", u.OverrideBlank(item("taskId")))
						msResp.Add("serviceCode", item("serviceCode"))
						msResp.Add("timesheetKey", u.OverrideBlank(item("timesheetKey")))
						msResp.Add("projectNumber", item("projectNumber"))
						msResp.Add("hours", item("hours"))
						msResp.Add("comments", item("comments"))
						If Not IsNothing(item("childGridKey")) Then
							msResp.Add("childGridKey", item("childGridKey"))
						End If
						Return msResp
					End If
				End If
				' Without a keyMap, the first remote error decides the result. "-202" becomes a
				' fixed comment message; any other error reuses the remote error object, adding
				' codes and a message from getErrorString. With no errors either, the empty
				' errResp is returned.
				If respSet("errors").Count > 0 Then
					Dim msResp As New ASObject
					Dim errorParse As String = ""
					Dim t As Object
					t = respSet("errors")(0)("message")
					If t = "-202" Then
						errorParse = "Require comments is turned on and no comment exists.  Please add a comment to your request."
						APIBase.writeToFileLog("ERROR - " & errorParse)
						If Not IsNothing(item("childGridKey")) Then
							msResp.Add("childGridKey", item("childGridKey"))
						End If
						msResp.Add("error", errorParse)
					Else
						msResp = respSet("errors")(0)
						If Not IsNothing(item("childGridKey")) Then
							msResp.Add("childGridKey", item("childGridKey"))
						End If
						Dim msError As String = respSet("errors")(0)("message")
						Dim errorType = u.OverrideBlank(respSet("errors")(0)("errorType"), "time")
						Dim errorDesc = getErrorString(errorType, msError)
						Dim rep As New ASObject

						rep.Add("error", errorDesc)
						msResp.Add("errors", responseErrors(msError, errorType))
						msResp.Add("error", responseErrors(msError, errorType))
						If IsNothing(msResp("message")) Then
							msResp.Add("message", errorDesc)
						Else
							msResp("message") = errorDesc
						End If
					End If
					Return msResp
				Else
					Return errResp
				End If
			Else
				Return errResp
			End If
		End Function


		''' <summary>
		''' Checks the required fields in order, appends the first failure itself and returns False.
		''' The order is: user identity when no timesheetKey is given (-611), project (-612), task
		''' (-613) and hours (-614). Only presence is checked; addTime resolves and validates the
		''' values.
		''' </summary>
		Private Function validateTimeEntry(item As Object) As Boolean
			Dim response As New ASObject

			If u.OverrideBlank(item("timesheetKey")).Length = 0 Then
				'either timesheetUserKey or userID is needed to move on
				If u.OverrideBlank(item("timesheetUserKey")).Length = 0 And u.OverrideBlank(item("userID")).Length = 0 Then
					response.Clear()
					response.Add("error", responseErrors("-611", "time"))
					Me.appendError(response)
					Return False
				End If
			End If
			'Simple validation.   time entry must either have a projectNumber or projectKey passed in
			If u.OverrideBlank(item("projectKey")).Length = 0 And u.OverrideBlank(item("projectNumber")).Length = 0 Then
				'Append error:
				response.Clear()
				response.Add("error", responseErrors("-612", "time"))
				Me.appendError(response)
				Return False
			End If
			'simple validation.   time entry must either have a taskId or taskKey passed in
			If u.OverrideBlank(item("taskKey")).Length = 0 And u.OverrideBlank(item("taskId")).Length = 0 Then
				response.Clear()
				response.Add("error", responseErrors("-613", "time"))
				Me.appendError(response)
				Return False
			End If
			'simple validation.   time entry must have hours passed in
			If u.OverrideBlank(item("hours")).Length = 0 Then
				response.Clear()
				response.Add("error", responseErrors("-614", "time"))
				Me.appendError(response)
				Return False
			End If
			Return True
		End Function
#End Region

	End Class
End Namespace
