' Handles remote requests for timeline setup, timer and daily event lists, task status defaults,
' finding duplicate records and merging them. Each public function first calls initRequest and
' returns the response it left if that fails. It then fills the shared data object from parms, the
' current userKey and companyKey, and queries run through the shared d command object, and returns
' setResponse(). Because d keeps its parameter list between calls, queries clear it with
' RemoveParameters before adding their own. mergeDuplicates confirms with mergeKeysOwned that
' every submitted key belongs to the company before it calls a merge routine.
Imports Microsoft.VisualBasic
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Imports WJAPP.Framework
Imports WJAPP.Framework.CommonObjects

Namespace WJAPP.Modules.Common
	Partial Public Class Common
		Inherits RemoteObjectHandler

#Region "Timers"

		''' <summary>
		''' Initialize the time screen with the necessary data
		''' </summary>
		Public Function initTimeline(request As ASObject) As ASObject
			' When initRequest fails, the response it already built is returned unchanged, so no
			' access check or data loading happens.
			If Not initRequest(request, True, False) Then
				Return response
			End If

			' A caller without "CLIENT" access gets the access-denied response before any data is
			' loaded.
			If Not checkAccess("CLIENT", 0, "", True, False, False, "") Then
				Return setResponseAccessDenied()
			End If

			' The lines below read and overwrite data("init")("session") and
			' data("init")("rights"), so this call has to run before them.
			packageSetup(data, "w_zipcode,w_citycode,w_unittype,w_location", "billingusetimesheet,accteditanytime,adminUserSettings,caladdmeetings", "RequireUserTimeDetails,RequireTimeDetails,RequireCommentsOnTime,UseMilitaryTime,TimerInterval,TimerRounding,ReqProjectOnTime,ReqServiceOnTime,ShowServicesOnGrid,TimeSheetPeriod", "commonTimeLine", "")

			'default service for when the user starts a new timer
			Dim userInfo As DataRow = permissions.user
			data("defaultServiceKey") = userInfo("ServiceKey")
			data("defaultServiceName") = userInfo("ServiceDescription")
			' A blank RateLevel falls back to 1 and a null SecurityGroupKey falls back to 0, so
			' the client always gets a number.
			data("rateLevel") = u.OverrideBlank(userInfo("RateLevel"), 1, "")
			data("securityGroupKey") = u.OverrideNull(userInfo("SecurityGroupKey"), 0)

			data("init")("session")("RequireUserTimeDetails") = userInfo("RequireUserTimeDetails")

			' canApprove is set to True only when the user is listed as their own time approver;
			' otherwise the value stays as packageSetup left it.
			If u.OverrideNull(userInfo("TimeApprover"), 0) = userKey Then
				data("init")("rights")("canApprove") = True
			End If

			'set up the default location if it isn't set
			If u.OverrideBlank(data("init")("session")("w_zipcode")).Length = 0 Then
				' This only runs when the session has no zip code, and it takes the location from
				' the company's postal code, city and state.
				Dim companyRow As DataRow = f.GetCompanyRow(companyKey)

				If u.OverrideNull(companyRow("DPostalCode")).Length > 0 Then
					data("init")("session")("w_zipcode") = u.OverrideNull(companyRow("DPostalCode"))
					' For example, city "Boise" and state "ID" give the location "Boise, ID".
					data("init")("session")("w_location") = u.OverrideNull(companyRow("DCity")) & ", " & u.OverrideNull(companyRow("DState"))
				Else
					data("init")("session")("w_zipcode") = ""
					data("init")("session")("w_location") = "Location Not Set"
				End If

				' City code and unit type are reset in both branches, so they always match the
				' location that was just chosen.
				data("init")("session")("w_citycode") = ""
				data("init")("session")("w_unittype") = 0
			End If

			Return setResponse()

		End Function

		''' <summary>
		''' Returns a list of all current timers
		'''   for the user
		''' </summary>
		Public Function loadTimers(request As ASObject) As ASObject
			If Not initRequest(request, True, False) Then
				Return response
			End If

			' The timer list depends only on the current user and is returned under the name
			' "table".
			With parms
				d.RemoveParameters(False)
				d.AddParameter("@UserKey", userKey, 0, 0)
				addTable(d.ExecuteDataTable("sptTimerGetList"), "table", "")
			End With

			Return setResponse()
		End Function

#End Region

		''' <summary>
		''' Returns a list of the events for the given date
		''' </summary>
		Public Function loadEvents(request As ASObject) As ASObject
			If Not initRequest(request, True, False) Then Return response


			Dim workDate As String
			' A blank currentDate becomes today's short date string, and that same string feeds
			' CDate and the @WorkDate parameter.
			workDate = u.OverrideBlank(parms("currentDate"), Today.ToShortDateString)

			'calendar structure
			Dim cal As New Calendar(userKey, companyKey, "WJApp")

			'get the meetings
			Dim meetingTypes(-1) As String
			' excludeCalendarKeys is a comma list; when it is blank, meetingTypes stays a
			' zero-length array.
			If u.OverrideBlank(parms("excludeCalendarKeys"), "").Length > 0 Then
				meetingTypes = parms("excludeCalendarKeys").Split(",")
			End If

			' The meeting window covers the whole day: a work date of 3/5 gives 3/5 00:00 through
			' 3/5 23:59. Meetings go into the list first, and time records are added after them.
			Dim events As New ArrayList(cal.getAllUserMeetings(CDate(workDate), CDate(workDate).AddDays(1).AddMinutes(-1), -1, False, u.OverrideBlank(parms("includePublicMeetings"), False, ""), "user", TriState.UseDefault, False, False, True, False, meetingTypes, False, Nothing))
			' lastCalendarList is read right after getAllUserMeetings, so it reflects that call.
			data("calendarList") = cal.lastCalendarList

			'get the timerecords
			d.RemoveParameters(False)
			d.AddParameter("@UserKey", userKey, 0, 0)
			d.AddParameter("@WorkDate", workDate, 0, 0)
			Dim tData As DataView = d.ExecuteDataView("sptTimeGetUserForWorkDate")

			For Each row In tData
				Dim [event] As New ASObject
				[event]("TimeKey") = row("TimeKey")
				[event]("ProjectNumber") = row("ProjectNumber")
				[event]("ProjectName") = row("ProjectName")
				[event]("TaskName") = row("TaskName")
				[event]("ServiceName") = row("ServiceName")
				[event]("Comments") = row("Comments")
				[event]("ActualHours") = row("ActualHours")
				[event]("Status") = row("Status")
				[event]("ApprovalComments") = row("ApprovalComments")
				[event]("TimeSheetKey") = row("TimeSheetKey")

				' A time record with no StartTime becomes an all-day event that starts on workDate
				' and has no EventEnd.
				If IsDBNull(row("StartTime")) Then
					[event]("IsAllDay") = 1
					[event]("EventStart") = workDate
				Else
					[event]("IsAllDay") = 0
					[event]("EventStart") = row("StartTime")
					[event]("EventEnd") = row("EndTime")
				End If

				events.Add([event])
			Next

			data("events") = events.ToArray()
			Return setResponse()
		End Function

		Public Function getTaskUserStatuses(request As ASObject) As ASObject
			If Not initRequest(request, True, False) Then Return response

			' A blank currentAssignedKey is sent as 0, and @ReturnAll is fixed at 0.
			Dim assignedKey As Long = u.OverrideBlank(parms("currentAssignedKey"), 0, "")
			d.RemoveParameters(False)
			d.AddParameter("@EntityKey", assignedKey, 0, 0)
			d.AddParameter("@Entity", "user", 0, 0)
			d.AddParameter("@UserKey", userKey, 0, 0)
			d.AddParameter("@ReturnAll", 0, 0, 0)
			addTable(d.ExecuteDataTable("sptTaskUserStatusLoadDefaults"), "taskUserStatus", "")

			Return setResponse()
		End Function

		Public Function getDuplicateHeaders(request As ASObject) As ASObject
			If Not initRequest(request, True, False) Then Return response

			'**** Get the Folder list from Caller ***
			Dim cmfKeys As String = (parms("headerFilter")("CMFolderKeys"))
			Dim mydbt As DataTable
			Dim fdt As New DataTable("dupeDetails")
			Dim m_Item As ASObject
			With parms("headerFilter")
				' InStr returns a nonzero position when "-1" appears anywhere in the folder list.
				' In that case, or when the list is blank, the list is rebuilt from every folder
				' that spInitLoad returns.
				If (InStr(1, u.OverrideBlank(.Item("CMFolderKeys"), ""), "-1") _
					Or u.OverrideBlank(.Item("CMFolderKeys"), "").Length = 0) Then
					Dim tableName As String = String.Empty
					' Only tcompany, tcontact and tlead map to a folder table; any other entity
					' leaves tableName empty.
					Dim folderType As String = parms("entity").ToString.ToLower()
					Select Case folderType
						Case "tcompany"
							tableName = "tCMFolderCompany"
						Case "tcontact"
							tableName = "tCMFolderContact"
						Case "tlead"
							tableName = "tCMFolderLead"
					End Select
					d.AddParameter("@List", tableName, 0, 0)
					d.AddParameter("@CheckTime", DBNull.Value, 0, 0)
					d.AddParameter("@CompanyKey", companyKey, 0, 0)
					d.AddParameter("@UserKey", userKey, 0, 0)
					mydbt = d.ExecuteDataTable("spInitLoad")
					' The rebuilt list starts with "0" and each folder key is appended, so folders
					' 4 and 9 give "0,4,9".
					cmfKeys = 0
					For Each mydbr As DataRow In mydbt.Rows
						cmfKeys = cmfKeys & "," & u.OverrideNull(mydbr("CMFolderKey").ToString, "")
					Next
				End If
			End With

			'*** Get header list with duplicate rows ***
			d.AutoCloseConnection = False
			d.RemoveParameters(False)
			d.AddParameter("@UserKey", userKey, 0, 0)
			d.AddParameter("@CompanyKey", companyKey, 0, 0)
			d.AddParameter("@Entity", u.OverrideBlank(parms("entity")), 0, 0)
			' Blank filter fields are sent as 0 rather than as empty strings.
			d.AddParameter("@MergeDirection", u.OverrideBlank(parms("headerFilter")("MergeDirection"), 0, ""), 0, 0)
			d.AddParameter("@FirstName", u.OverrideBlank(parms("headerFilter")("FirstName"), 0, ""), 0, 0)
			d.AddParameter("@LastName", u.OverrideBlank(parms("headerFilter")("LastName"), 0, ""), 0, 0)
			d.AddParameter("@CompanyName", u.OverrideBlank(parms("headerFilter")("CompanyName"), 0, ""), 0, 0)
			d.AddParameter("@Phone", u.OverrideBlank(parms("headerFilter")("Phone"), 0, ""), 0, 0)
			d.AddParameter("@Email", u.OverrideBlank(parms("headerFilter")("Email"), 0, ""), 0, 0)
			d.AddParameter("@Address1", u.OverrideBlank(parms("headerFilter")("Address1"), 0, ""), 0, 0)
			d.AddParameter("@Address2", u.OverrideBlank(parms("headerFilter")("Address2"), 0, ""), 0, 0)
			d.AddParameter("@Address3", u.OverrideBlank(parms("headerFilter")("Address3"), 0, ""), 0, 0)
			d.AddParameter("@City", u.OverrideBlank(parms("headerFilter")("City"), 0, ""), 0, 0)
			d.AddParameter("@State", u.OverrideBlank(parms("headerFilter")("State"), 0, ""), 0, 0)
			d.AddParameter("@PostalCode", u.OverrideBlank(parms("headerFilter")("PostalCode"), 0, ""), 0, 0)
			d.AddParameter("@CMFolderKeys", cmfKeys, 0, 0)
			d.AddParameter("@CompanyKeys", u.OverrideBlank(parms("headerFilter")("ContactCompanyKeys")), 0, 0)
			mydbt = d.ExecuteDataTable("sptGetDuplicateHeaders")
			data.Add("dupeHeaders", mydbt)

			'*** Get the each header detailed information ***
			For Each mydbr As DataRow In mydbt.Rows
				' Each header row is converted to an ASObject, and its own field values become the
				' criteria for its detail query.
				m_Item = u.getASObjectFromDataRow(mydbr, False)
				d.RemoveParameters(False)
				d.AddParameter("@RowKey", m_Item("RowKey"), 0, 0)
				d.AddParameter("@UserKey", userKey, 0, 0)
				d.AddParameter("@CompanyKey", companyKey, 0, 0)
				d.AddParameter("@Entity", u.OverrideBlank(parms("entity")), 0, 0)
				d.AddParameter("@MergeDirection", u.OverrideBlank(m_Item("MergeDirection"), 0, ""), 0, 0)
				d.AddParameter("@FirstName", u.DBValue(u.OverrideBlank(m_Item("FirstName"))), 0, 0)
				d.AddParameter("@LastName", u.DBValue(u.OverrideBlank(m_Item("LastName"))), 0, 0)
				d.AddParameter("@CompanyName", u.DBValue(u.OverrideBlank(m_Item("CompanyName"))), 0, 0)
				d.AddParameter("@Phone", u.DBValue(u.OverrideBlank(m_Item("Phone"))), 0, 0)
				d.AddParameter("@Email", u.DBValue(u.OverrideBlank(m_Item("Email"))), 0, 0)
				d.AddParameter("@Address1", u.DBValue(u.OverrideBlank(m_Item("Address1"))), 0, 0)
				d.AddParameter("@Address2", u.DBValue(u.OverrideBlank(m_Item("Address2"))), 0, 0)
				d.AddParameter("@Address3", u.DBValue(u.OverrideBlank(m_Item("Address3"))), 0, 0)
				d.AddParameter("@City", u.DBValue(u.OverrideBlank(m_Item("City"))), 0, 0)
				d.AddParameter("@State", u.DBValue(u.OverrideBlank(m_Item("State"))), 0, 0)
				d.AddParameter("@PostalCode", u.DBValue(u.OverrideBlank(m_Item("PostalCode"))), 0, 0)
				d.AddParameter("@CMFolderKeys", cmfKeys, 0, 0)
				d.AddParameter("@CompanyKeys", u.OverrideBlank(parms("headerFilter")("ContactCompanyKeys")), 0, 0)
				' Detail rows for every header are merged into the single fdt table, which is
				' returned as "dupeDetails".
				fdt.Merge(d.ExecuteDataTable("sptGetDuplicateDetails"))

			Next
			data.Add("dupeDetails", fdt)
			d.AutoCloseConnection = True

			Return setResponse()
		End Function

		Public Function mergeDuplicates(request As ASObject) As ASObject
			If Not initRequest(request, True, False) Then Return response

			Dim entityType As String = parms("Entity")
			' No merge routine runs unless every submitted key belongs to the caller's company.
			If Not mergeKeysOwned(entityType, parms("MergeDS")) Then
				Return setResponseAccessDenied()
			End If

			Select Case entityType
				Case "tCompany"
					mergeCompanies(request)
				Case "tContact"
					mergeContacts(request)
				Case "tLead"
					mergeLeads(request)
				Case Else
					' An unknown entity only records an error; the response is still returned
					' through setResponse.
					appendError("Unknown Entity Type of " & entityType, "row", "", "")
			End Select

			Return setResponse()
		End Function

		''' <summary>
		''' Collects the entity keys from the merge rows and counts how many of them the current
		''' company owns. An unknown entity type or a Nothing row array returns True. An error while
		''' reading keys, or a key of 0 (also a blank one), returns False.
		''' </summary>
		Private Function mergeKeysOwned(entityType As String, mergeRows As Array) As Boolean
			Dim entityKeyName As String
			Dim queryFormat As String
			Select Case entityType
				Case "tCompany"
					entityKeyName = "CompanyKey"
					queryFormat = "SELECT COUNT(*) FROM tCompany (nolock) WHERE OwnerCompanyKey = @CompanyKey AND CompanyKey IN ({0})"
				Case "tContact"
					entityKeyName = "ContactKey"
					queryFormat = "SELECT COUNT(*) FROM tUser (nolock) WHERE ISNULL(OwnerCompanyKey, CompanyKey) = @CompanyKey AND UserKey IN ({0})"
				Case "tLead"
					entityKeyName = "UserLeadKey"
					queryFormat = "SELECT COUNT(*) FROM tUserLead (nolock) WHERE CompanyKey = @CompanyKey AND UserLeadKey IN ({0})"
				Case Else
					Return True
			End Select

			If mergeRows Is Nothing Then Return True

			Dim allKeysHash As New HashSet(Of Long)
			Try
				For index As Integer = 0 To mergeRows.Length - 1
					' The HashSet drops repeated keys, so rows with keys 12, 15 and 12 produce the
					' set {12, 15}, and the query must then count 2.
					allKeysHash.Add(u.OverrideBlank(mergeRows(index)(entityKeyName), 0, ""))
				Next
			Catch ex As Exception
				Return False
			End Try

			If allKeysHash.Count = 0 Then Return True
			If allKeysHash.Contains(0) Then Return False

			d.RemoveParameters(False)
			d.AddParameter("@CompanyKey", companyKey, 0, 0)

			Dim ownedRowsCount As Long = u.OverrideNull(d.ExecScalar(
																	  CommandType.Text,
																	  String.Format(queryFormat, String.Join(",", allKeysHash))), 0)

			' Ownership passes only when the number of owned rows equals the number of distinct
			' keys submitted.
			Return ownedRowsCount = allKeysHash.Count
		End Function

		Private Sub logMergeDelete(
			entity As String,
			deletedKey As Long,
			deletedName As String,
			mergedIntoKey As Long,
			mergedIntoName As String
		)
			' The message names both records, for example "tCompany Acme was deleted. It was
			' merged into tCompany Beta (42)".
			f.LogEvent(companyKey, userKey, entity, deletedKey, "Deleted", 0, entity & " " & deletedName & " was deleted. It was merged into " & entity & " " & mergedIntoName & " (" & mergedIntoKey & ")", "", "", 0)

		End Sub

		'Takes a clientKey and returns 1 if there is an active project using that client or if it is used on a check or invoice. Otherwise returns 0
		Private Function clientIsInUse(clientKey As Long) As Boolean
			d.RemoveParameters(False)
			d.AddParameter("@CompanyKey", companyKey, 0, 0)
			d.AddParameter("@ClientKey", clientKey, 0, 0)
			' The query returns 1 when any of the three EXISTS checks matches; a null result
			' counts as 0. The tCheck check filters on client only, not on company.
			Return (u.OverrideNull(
						d.ExecScalar(
						System.Data.CommandType.Text,
						"SELECT CASE WHEN EXISTS (" &
							"SELECT 1 FROM tProject (nolock) " &
							"WHERE CompanyKey = @CompanyKey " &
								"AND ClientKey = @ClientKey " &
								"AND Active = 1" &
						") OR EXISTS (" &
							"SELECT 1 FROM tInvoice (nolock) " &
							"WHERE CompanyKey = @CompanyKey " &
								"AND ClientKey = @ClientKey" &
						") OR EXISTS (" &
							"SELECT 1 FROM tCheck (nolock) " &
							"WHERE ClientKey = @ClientKey" &
						") THEN 1 ELSE 0 END"), 0
						) = 1)
		End Function

	End Class
End Namespace
