' Serves client requests for purchase order text defaults, system information, general ledger (GL)
' account data and approval steps. Each public method starts with initRequest and returns the
' existing response unchanged if that fails. Otherwise it reads its inputs from parms, runs stored
' procedures or text queries, puts the results into data or response, and finishes through
' setResponse. The approval methods share one step key across loading, adding notify users and
' deleting them. They convert step dates using the step's own time zone index, or the caller's
' when the step has none.
Imports System.Data.SqlClient
Imports System.Net.Mail
Imports System.Web
Imports com.TheSilentGroup.Fluorine
Imports WJ.Data
Imports GALTEVIO.Framework.WebDAV
Imports WJ.Reporting
Imports WJ.Utility
Namespace WJAPP.Modules.Common
	Partial Public Class Common
		Inherits GALTEVIO.Framework.RemoteObjectHandler

		''' <summary>
		''' Looks up the standard header and footer text configured for a purchase order type and
		''' returns both their keys and names.
		''' </summary>
		Public Function getStandardTextDefault(request As ASObject) As ASObject
			If Not initRequest(request, True, False) Then
				Return response
			End If

			Dim purchaseOrderTypeKey As Long = u.OverrideBlank(parms("purchaseOrderTypeKey"), 0L, "")

			d.RemoveParameters(False)
			d.AddParameter("@PurchaseOrderTypeKey", purchaseOrderTypeKey, 0, 0)
			Dim dataView As DataView = d.ExecuteDataView("sptPurchaseOrderTypeGet")
			' The four keys are added only when exactly one row comes back; zero or several rows
			' leave data without them, but a response is still returned.
			If dataView.Table.Rows.Count = 1 Then
				data("HeaderTextKey") = u.OverrideNull(dataView.Table.Rows(0)("StandardHeaderTextKey"), 0L)
				data("FooterTextKey") = u.OverrideNull(dataView.Table.Rows(0)("StandardFooterTextKey"), 0L)
				data("StandardHeaderTextName") = u.OverrideBlank(dataView.Table.Rows(0)("StandardHeaderTextName"), "")
				data("StandardFooterTextName") = u.OverrideBlank(dataView.Table.Rows(0)("StandardFooterTextName"), "")
			End If

			Return setResponse()
		End Function

		''' <summary>
		''' Gathers system information for administrators only: a missing user row or an
		''' Administrator value other than 1 ends the call with access denied before any other query
		''' runs.
		''' </summary>
		Public Function initSysInfo(request As ASObject) As ASObject
			If Not initRequest(request) Then
				Return response
			End If

			' Verify user is an Administrator
			Dim userRow As DataRow = f.GetUserRow(userKey)

			If userRow Is Nothing Then
				Return setResponseAccessDenied()
			End If

			If u.OverrideNull(userRow("Administrator"), 0L) <> 1 Then
				Return setResponseAccessDenied()
			End If

			Dim webDav As ASObject = New ASObject()
			Dim webDAVOptions As GALTEVIO.Framework.WebDAVServerOptions = f.GetWebDAVServerOptions(companyKey)
			With webDAVOptions
				' Each listed server type fills Type, RootPath, ServerVersion and RequiredVersion;
				' a type not listed leaves those four keys unset, though URL is still copied after
				' the Select.
				Select Case .type
					Case ServerType.WorkamajigDocuBase
						webDav("Type") = "Workamajig"
						webDav("RootPath") = "Not Applicable"
						Dim requiredVersion As String = "1.0.4.8"
						webDav("RequiredVersion") = requiredVersion
						' This is the only branch that contacts the document server; a failure to
						' read its version is caught and replaced by a message, so the rest of the
						' system information is still returned.
						Dim tmpdav As New GALTEVIO.Framework.WebDAV(userKey, companyKey, HttpContext.Current.Server, response, .optionsString)
						Try
							webDav("ServerVersion") = tmpdav.getServerVersion()
						Catch ex As Exception
							webDav("ServerVersion") = "Unable to get server version"
						End Try
						If webDav("RequiredVersion") <> webDav("ServerVersion") Then
							webDav("VersionError") = True
						End If
					Case ServerType.Box
						webDav("Type") = "Box"
						webDav("RootPath") = .rootPath
						webDav("ServerVersion") = "Not Applicable"
						webDav("RequiredVersion") = "Not Applicable"
					Case ServerType.Amazon
						webDav("Type") = "Amazon"
						webDav("RootPath") = .rootPath
						webDav("ServerVersion") = "Not Applicable"
						webDav("RequiredVersion") = "Not Applicable"
					Case ServerType.Mac
						webDav("Type") = "Mac"
						webDav("RootPath") = "Not Applicable"
						webDav("ServerVersion") = "Not Applicable"
						webDav("RequiredVersion") = "Not Applicable"
				End Select
				webDav("URL") = .serverURL
			End With

			data("webdav") = webDav
			data("pref") = getASObjectFromDataRow(d.ExecuteDataRow(CommandType.Text, "SELECT * FROM tPreference WHERE CompanyKey = " & companyKey.ToString()))

			Dim timeOptionPref As ASObject = getASObjectFromDataRow(d.ExecuteDataRow(CommandType.Text, "SELECT * FROM tTimeOption (nolock) WHERE CompanyKey = " & companyKey.ToString()))
			' The time option row and the preference object are passed to mergeASObjects so both
			' reach the client under the single "pref" key.
			mergeASObjects(timeOptionPref, data("pref"))

			d.RemoveParameters()
			d.AddParameter("@CompanyKey", companyKey)
			Dim dataTable As DataTable = d.ExecuteDataTable("sptLabGetCompanyActivateList")
			addTable(dataTable, "labs")

			data("dotnetframework") = versionCheck()

			' OS/Server info
			Dim windowsInfo As New ASObject
			windowsInfo("OSFullName") = My.MyWebExtension.Computer.Info.OSFullName.ToString
			windowsInfo("OSVersion") = My.MyWebExtension.Computer.Info.OSVersion.ToString
			windowsInfo("OSPlatform") = My.MyWebExtension.Computer.Info.OSPlatform.ToString
			' The IIS version comes from the product version of InetMgr.exe in the system
			' directory rather than from a server property.
			windowsInfo("IISVersion") = FileVersionInfo.GetVersionInfo(Environment.SystemDirectory & "\inetsrv\InetMgr.exe").ProductVersion.ToString
			data("windowsInfo") = windowsInfo

			Return setResponse()
		End Function

		''' <summary>
		''' Returns a GL account row and, when GetRates is true, the revaluation rates for the
		''' period ending at EndDate.
		''' </summary>
		Public Function getGLAccountInfo(request As ASObject) As ASObject
			If Not initRequest(request) Then
				Return response
			End If

			Dim endDate As String = u.OverrideBlank(parms("EndDate"), "")
			' EndDate is only converted with CDate inside the rates branch, so it must parse as a
			' date whenever GetRates is true and can be blank otherwise.
			Dim getRates As Boolean = u.OverrideBlank(parms("GetRates"), False)

			d.RemoveParameters()
			d.AddParameter("GLAccountKey", u.OverrideBlank(parms("GLAccountKey"), 0L))
			Dim dataRow As DataRow = d.ExecuteDataRow("sptGLAccountGet")

			Dim previousDate As Date
			data.Add("GLAccount", u.getASObjectFromDataRow(dataRow))

			If getRates Then
				Dim standardReport As New GALTEVIO.Reports.StandardReports.FinancialBalanceSheet
				' The previous period date is computed first because the rate lookup needs both
				' period bounds; it is also returned so the client can show it.
				previousDate = standardReport.getPreviousDate(CDate(endDate), companyKey)
				data.Add("Rates", standardReport.getRevalueRates(CDate(endDate), previousDate, companyKey))
				data.Add("PreviousPeriodDate", previousDate)
			End If

			Return Me.setResponse()
		End Function

		Public Function getApprovalsData(request As ASObject) As ASObject
			If Not initRequest(request, True, False) Then
				Return response
			End If
			Dim entityKey As Long = u.OverrideBlank(parms("EntityKey"), 0L, "")
			Dim entity As String = u.OverrideBlank(parms("Entity"), "")

			Dim approvalSteps As New ArrayList()
			packageSetup(data, "", "cr_editchanges,pr_editrequests", "", "", "")

			data.Add("currentEntity", entity) 'For limiting dropdown options

			d.RemoveParameters(False)
			d.AddParameter("@EntityKey", entityKey, 0, 0)
			d.AddParameter("@Entity", entity, 0, 0)
			' The result sets are read by position: 0 is the entity, 1 the steps, 2 the approval
			' users and 3 the notify users.
			Dim dsGet As DataSet = d.ExecuteDataset("sptApprovalStepEntityGet")

			Dim steps As DataView = dsGet.Tables(1).DefaultView
			Dim approvalUsers As DataView = dsGet.Tables(2).DefaultView
			Dim notifyUsers As DataView = dsGet.Tables(3).DefaultView
			Dim filterKey As Integer
			' The loop walks the underlying table's rows; the two user views are re-filtered on
			' every pass so they only expose users of the current step.
			For Each row As DataRow In steps.Table.Rows
				filterKey = row("ApprovalStepKey")
				approvalUsers.RowFilter = "ApprovalStepKey = " & filterKey.ToString()
				notifyUsers.RowFilter = "ApprovalStepKey = " & filterKey.ToString()

				' A step without a time zone takes the caller's index; SameTimeZone is cleared to
				' 0 only when the two indexes differ.
				row("TimeZoneIndex") = u.OverrideNull(row("TimeZoneIndex"), timeZoneIndex)
				If row("TimeZoneIndex") <> timeZoneIndex Then
					row("SameTimeZone") = 0
				End If
				If IsDate(u.OverrideNull(row("DueDate"))) Then
					row("DueDate") = u.ToLocalTime(row("DueDate"), row("TimeZoneIndex"), -1, #1/1/1900#, False)
				End If

				' Enumerating a filtered DataView visits only matching rows, and assignments
				' through DataRowView write into the underlying table.
				For Each user As DataRowView In approvalUsers
					If u.OverrideBlank(user("DateActivated")).Length > 0 Then
						user("DateActivated") = u.ToLocalTime(user("DateActivated"), row("TimeZoneIndex"), -1, #1/1/1900#, False)
					End If
					If u.OverrideBlank(user("DueDate")).Length > 0 Then
						' The Original columns receive the same converted value as the working
						' columns, giving the client a second copy of each date.
						user("OriginalDueDate") = u.ToLocalTime(user("DueDate"), row("TimeZoneIndex"), -1, #1/1/1900#, False)
						user("DueDate") = u.ToLocalTime(user("DueDate"), row("TimeZoneIndex"), -1, #1/1/1900#, False)
					End If
					If u.OverrideBlank(user("NextReminder")).Length > 0 Then
						user("OriginalNextReminder") = u.ToLocalTime(user("NextReminder"), row("TimeZoneIndex"), -1, #1/1/1900#, False)
						user("NextReminder") = u.ToLocalTime(user("NextReminder"), row("TimeZoneIndex"), -1, #1/1/1900#, False)
					End If
				Next

				'Add data to Step object
				Dim currentStep As New ASObject
				' The ASObject created just above is replaced here by the one built from the row.
				currentStep = getASObjectFromDataRow(row, False)
				' ToTable copies only the rows passing the current RowFilter, so each step carries
				' just its own approval and notify users.
				currentStep.Add("ApprovalUsers", getArrayFromDataTable(approvalUsers.ToTable(), False))
				currentStep.Add("NotifyUsers", getArrayFromDataTable(notifyUsers.ToTable(), False))
				approvalSteps.Add(currentStep)
			Next
			data.Add("entityData", dsGet.Tables(0))
			data.Add("steps", approvalSteps.ToArray())
			Return setResponse()
		End Function

		''' <summary>
		''' Returns one approval step for editing; a stepKey of 0 produces a new step template
		''' filled with default values instead of reading the database.
		''' </summary>
		Public Function loadApprovalStep(request As ASObject) As ASObject
			If Not initRequest(request, True, False) Then
				Return response
			End If

			Dim entityKey As Long = u.OverrideBlank(parms("EntityKey"), 0L, "")
			Dim entity As String = u.OverrideBlank(parms("Entity"), "")

			Dim stepKey As Long = u.OverrideBlank(parms("stepKey"), 0L, "")
			If stepKey = 0 Then
				d.RemoveParameters(False)
				' The always-false WHERE returns the full tApprovalStep schema plus the two
				' description columns with no rows; one row is then added with 0 in its first
				' column.
				Dim dsApprovalStep As DataSet = d.ExecuteDataset(CommandType.Text, "SELECT *, TimeZoneDescription = '', ReminderDescription = '' FROM tApprovalStep WHERE 1 = 2")
				dsApprovalStep.Tables(0).Rows.Add(New Object() {0})
				dsApprovalStep.Tables(0).Rows(0)("EnableRouting") = 0
				dsApprovalStep.Tables(0).Rows(0)("AllApprove") = 1
				dsApprovalStep.Tables(0).Rows(0)("LoginRequired") = 1
				dsApprovalStep.Tables(0).Rows(0)("ReminderType") = 0
				dsApprovalStep.Tables(0).Rows(0)("ReminderDescription") = "Daily"
				' The default time zone index and its description are set together so the template
				' stays consistent with the lookup used for existing steps.
				dsApprovalStep.Tables(0).Rows(0)("TimeZoneIndex") = 35
				dsApprovalStep.Tables(0).Rows(0)("TimeZoneDescription") = "(GMT-05:00) Eastern Time (US & Canada)"
				dsApprovalStep.Tables(0).Rows(0)("EntityKey") = entityKey
				dsApprovalStep.Tables(0).Rows(0)("Entity") = entity
				addTable(dsApprovalStep.Tables(0), "step", "")
			Else
				d.RemoveParameters(False)
				d.AddParameter("ApprovalStepKey", parms("stepKey"), 0, 0)
				Dim getStep As DataTable = d.ExecuteDataTable("sptApprovalStepGet")

				Dim timezoneUtil As New GALTEVIO.Framework.TimeZoneUtil
				' Rows(0) is read directly, so the procedure must return the step. A missing index
				' falls back to 35, the same default as a new step, and the description is derived
				' from that index.
				Dim dateTimeZoneIndex As Integer = u.OverrideNull(getStep.Rows(0)("TimeZoneIndex"), 35L)
				getStep.Rows(0)("TimeZoneDescription") = timezoneUtil.TimeZoneName(dateTimeZoneIndex)
				u.TableToLocalTime(getStep, "DueDate", dateTimeZoneIndex, 0L, Nothing)
				addTable(getStep, "step", "")
			End If

			' Entity data is added only for "tChange" and "ProjectRequest"; any other entity value
			' leaves entityData out of the response.
			If entity = "tChange" Then
				d.RemoveParameters(False)
				d.AddParameter("@ChangeKey", entityKey, 0, 0)
				Dim dataTable As DataTable = d.ExecuteDataTable("sptChangeGet")
				addTable(dataTable, "entityData", "")
			End If

			If entity = "ProjectRequest" Then
				d.RemoveParameters(False)
				d.AddParameter("@RequestKey", entityKey, 0, 0)
				Dim dataTable As DataTable = d.ExecuteDataTable("sptRequestGet")
				addTable(dataTable, "entityData", "")
			End If

			Return setResponse()
		End Function

		''' <summary>
		''' Inserts one notify row per element of notifyUsers for the given step and echoes the step
		''' key back in response.
		''' </summary>
		Public Function addToNotifyList(request As ASObject) As ASObject
			If Not initRequest(request, True, False) Then
				Return response
			End If

			Dim arr As Array = parms("notifyUsers")
			Dim approvalStepKey As Long = u.OverrideBlank(parms("approvalStepKey"), 0L, "")
			' An empty array inserts nothing but still echoes the step key.
			For Each notifyUser As ASObject In arr
				d.RemoveParameters(False)
				d.AddParameter("@ApprovalStepKey", approvalStepKey, 0, 0)
				d.AddParameter("@AssignedUserKey", u.OverrideBlank(notifyUser("UserKey"), 0L, ""), 0, 0) 'Add notifyUser
				d.ExecNonQuery("sptApprovalStepNotifyInsert")
			Next
			response("approvalStepKey") = approvalStepKey

			Return setResponse()
		End Function

		''' <summary>
		''' Deletes one user's notify entry for a step, matching on both the step key and
		''' deleteUserKey, and echoes the step key back.
		''' </summary>
		Public Function deleteNotifyUser(request As ASObject) As ASObject
			If Not initRequest(request, True, False) Then
				Return response
			End If

			Dim approvalStepKey As Long = u.OverrideBlank(parms("approvalStepKey"), 0L, "")
			d.RemoveParameters(False)

			d.ExecNonQuery(CommandType.Text, "Delete tApprovalStepNotify Where ApprovalStepKey = " & approvalStepKey & " And AssignedUserKey = " & u.OverrideBlank(parms("deleteUserKey"), 0L, ""), True)

			response("approvalStepKey") = approvalStepKey
			Return setResponse()
		End Function

	End Class

End Namespace
