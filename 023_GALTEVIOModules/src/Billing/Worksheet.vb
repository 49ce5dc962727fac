' Handles remote calls on billing worksheets: loading one worksheet, moving a single worksheet
' between statuses, listing a selection and reassigning its approver, and approving or deleting a
' selection in bulk. Each public entry first runs initRequest and returns the prepared response
' unchanged if that fails. The approve, reject and submit entries all go through changeStatus,
' which calls sptBillingChangeStatus, turns some negative return values into error text and
' otherwise logs an event. The bulk approve and delete paths keep the connection open so that the
' session temp table #tBilling can carry keys into a stored procedure and return per-row results,
' then drop it and turn auto-close back on.
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.u
Imports com.TheSilentGroup.Fluorine
Imports System.Web

Namespace Billing
Public Class Worksheet
	Inherits RemoteObjectHandler

	Private f As New Functions

	''' <summary>
	''' Returns the rows of sptBillingGet under the name tBilling, with BillingKey falling back to 0
	''' through OverrideBlank.
	''' </summary>
	Public Function getData(request As ASObject) As ASObject
		If NOT initRequest(request, True) Then Return response
		d.RemoveParameters()
		d.AddParameter("@BillingKey", OverrideBlank(parms("BillingKey"), 0), , )
		dt = d.ExecuteDataTable("sptBillingGet")
		addTable(dt, "tBilling")
		Return setResponse()
	End Function

	Public Function approve(request As ASObject) As ASObject
		If NOT initRequest(request, True) Then Return response
		' Approve passes status 4, reject passes 3 and submit passes 2, matching the cases
		' changeStatus uses to pick the logged action.
		changeStatus(OverrideBlank(parms("BillingKey"), 0), 4, OverrideBlank(parms("ApprovalComments")), OverrideBlank(parms("BillingID")), OverrideBlank(parms("ProjectKey"), 0))
		Return setResponse()
	End Function

	Public Function reject(request As ASObject) As ASObject
		If NOT initRequest(request, True) Then Return response
		changeStatus(OverrideBlank(parms("BillingKey"), 0), 3, OverrideBlank(parms("ApprovalComments")), OverrideBlank(parms("BillingID")), OverrideBlank(parms("ProjectKey"), 0))
		Return setResponse()
	End Function

	Public Function submitForApproval(request As ASObject) As ASObject
		If NOT initRequest(request, True) Then Return response
		changeStatus(OverrideBlank(parms("BillingKey"), 0), 2, OverrideBlank(parms("ApprovalComments")), OverrideBlank(parms("BillingID")), OverrideBlank(parms("ProjectKey"), 0))
		Return setResponse()
	End Function

	''' <summary>
	''' Runs only one of two outcomes, and only when ErrorCount is zero: a negative ReturnValue adds
	''' an error message, while zero or a positive value writes an event log entry. When ErrorCount
	''' is non-zero, neither happens.
	''' </summary>
	Private Sub changeStatus(ByVal BillingKey As Long, ByVal Status As Byte, Optional ByVal ApprovalComments As String = "", Optional ByVal BillingID As String = "", Optional ByVal ProjectKey As Long = 0)
		Dim session As New DBSession
		session.Load("user", userKey)
		d.RemoveParameters()
		d.AddParameter("@BillingKey", BillingKey)
		' The acting user comes from the DBSession loaded for userKey, not from the request
		' parameters.
		d.AddParameter("@UserKey", SqlDbType.Int, 16, session.UserKey)
		d.AddParameter("@Status", Status)
		d.AddParameter("@ApprovalComments", OverrideNull(ApprovalComments))
		d.ExecNonQuery("sptBillingChangeStatus")
		If d.ErrorCount = 0 Then
			If d.ReturnValue < 0 Then
				Select Case d.ReturnValue
					' Only -6 to -1 have messages, so a value such as -7 adds no error and also
					' writes no log entry, because it still takes the negative branch.
					Case -6 To -1
						Select Case d.ReturnValue
							Case -6
								appendError("An office is required")
							Case -5
								appendError("There is no company specified on the retainer")
							Case -4
								appendError("There is no company specified on the project")
							Case -3
								appendError("An unbilled billing worksheet already exists for this retainer")
							Case -2
								appendError("An unbilled billing worksheet already exists for this project")
							Case -1
								appendError("There is no client specified")
						End Select
				End Select
			Else
				' Status 1 has a case although no caller here passes it. A status with no case
				' leaves both strings empty, and the event is still logged with them.
				Dim event_action As String = ""
				Dim event_description As String = ""
				Select Case Status
					Case 1
						event_action = "Unapproved"
						event_description = "Billing Worksheet " & BillingID & " was unapproved"
					Case 2
						event_action = "Reviewed"
						event_description = "Billing Worksheet " & BillingID & " was reviewed and submitted for approval"
					Case 3
						event_action = "Rejected"
						event_description = "Billing Workshet " & BillingID & " was rejected"
					Case 4
						event_action = "Approved"
						event_description = "Billing Worksheet " & BillingID & " was approved"
				End Select
				' ProjectKey is 0 when the request left it blank, and the ID text is built from
				' the BillingID string as sent.
				f.LogEvent(userKey, "Billing Worksheet", BillingKey, event_action, ProjectKey, event_description, "ID " & BillingID)
			End If
		End If
	End Sub

	''' <summary>
	''' With AfterReassign 0, the status column holds the worksheet status. With any other value,
	''' the raw status moves to WorksheetStatus and status holds a result message for statuses 1, 2
	''' and 3, the same set that reassignWorksheets updates.
	''' </summary>
	Public Function getReassignSelectedList(request As ASObject) As ASObject
		If Not initRequest(request, True) Then Return response

		Dim reassignSelectedList As String = OverrideBlank(parms("BillingKeys"))
		Dim afterReassign As Integer = CInt(OverrideBlank(parms("AfterReassign")))

		'populate the worksheets selected for reassignment
		Dim strSQL As String = ""
		strSQL = "Select [Worksheet ID] AS BillingID "
		strSQL &= " ,[Client Full Name] AS ClientFullName "
		strSQL &= " ,[Project Full Name] AS ProjectFullName "
		strSQL &= " ,[Approver Name] AS ApproverName "
		If afterReassign = 0 Then
			strSQL &= " ,[Worksheet Status] AS status "
		Else
			strSQL &= " ,[Worksheet Status] AS WorksheetStatus "
			strSQL &= " , CASE WHEN b.Status IN (1, 2, 3) THEN 'Successfully reassigned' ELSE 'The worksheet is already approved or billed' END AS status "
		End If
		strSQL &= " from vListing_BillingWorksheet v (nolock) "
		strSQL &= " inner join tBilling b (nolock) on v.BillingKey = b.BillingKey "
		' The keys go into the SQL text only after safeKeyList, so input "12, x,7" becomes IN
		' (12,7).
		strSQL &= " Where v.BillingKey in (" & safeKeyList(reassignSelectedList) & ")"

		d.RemoveParameters()
		Dim dt As DataTable = d.ExecuteDataTable(CommandType.Text, strSQL)
		addTable(dt, "table")
		' Finishes with setEndTime and returns the response directly instead of calling
		' setResponse, as the other list and bulk methods do.
		setEndTime()
		Return response
	End Function

	''' <summary>
	''' Returns early with an error message for an empty key list, an empty user, or a user that
	''' IsNumeric rejects. Past those checks, any exception from the update is reported through
	''' data("error").
	''' </summary>
	Public Function reassignWorksheets(request As ASObject) As ASObject
		If Not initRequest(request, True) Then Return response

		Dim reassignSelectedKeys As String = CStr(parms("BillingKeys"))
		If reassignSelectedKeys.Length = 0 Then
			data("error") = "No Worksheets have been selected"
			Return response
		End If

		Dim reassignUserKey As String = CStr(parms("ReassignUserKey"))
		If reassignUserKey.Length = 0 Then
			data("error") = "No user has been selected"
			Return response
		End If

		'validate reassignUserKey
		If Not IsNumeric(reassignUserKey) Then
			data("error") = "User is not valid"
			Return response
		End If

		Try
			' Only worksheets of the caller's companyKey with status 1, 2 or 3 get the new
			' approver. Others in the list are skipped without any message.
			Dim strSQL As String = "UPDATE tBilling SET Approver = " & reassignUserKey
			strSQL &= " WHERE CompanyKey = " & CStr(companyKey)
			strSQL &= " AND BillingKey IN (" & safeKeyList(reassignSelectedKeys) & ")"
			strSQL &= " AND Status IN (1, 2, 3) "
			d.RemoveParameters()
			d.ExecNonQuery(CommandType.Text, strSQL, True)
		Catch ex As Exception
			data("error") = ex.Message
		End Try

		setEndTime()
		Return response
	End Function

	''' <summary>
	''' Follows this order: keys go into #tBilling, sptBillingChangeStatusMultiple runs with status
	''' 4, then a select over the same table maps each ErrorNum to text. Unlisted codes, including
	''' null, read "Successfully approved".
	''' </summary>
	Public Function approveWorksheets(request As ASObject) As ASObject
		If Not initRequest(request, True) Then Return response
		Dim session As New DBSession
		session.Load("user", userKey)

		Dim billingKeys As String = CStr(parms("billingKeys"))
		If billingKeys.Length = 0 Then
			data("error") = "No Worksheets have been selected"
			Return response
		End If

		' A # temp table belongs to one SQL Server connection, so auto-close stays off until the
		' table is dropped, letting all these calls share it.
		d.AutoCloseConnection = False
		d.RemoveParameters()

		'create temp table to hold billingKeys
		Try : d.ExecNonQuery(CommandType.Text, "CREATE TABLE #tBilling (BillingKey int null, ProjectKey int null, BillingID int null, ParentWorksheet int null, ErrorNum int null)", True) : Catch : End Try
		' Errors from create and truncate are ignored, so a #tBilling left on this connection is
		' reused and emptied of earlier keys.
		Try : d.ExecNonQuery(CommandType.Text, "TRUNCATE TABLE #tBilling", True) : Catch : End Try

		'write billingKeys to temp table
		Dim aryBillingKeys As String()
		aryBillingKeys = Split(billingKeys, ",")
		For Each billingKey In aryBillingKeys
			Dim keyValue As Long
			' Each comma-separated piece is trimmed and inserted only if it parses as a Long, so "
			' 15" is kept and "abc" or an empty piece is skipped.
			If Long.TryParse(Trim(billingKey), keyValue) Then
				d.ExecNonQuery(CommandType.Text, "INSERT #tBilling (BillingKey) VALUES (" & keyValue & ")", True)
			End If
		Next

		'update the status
		d.AddParameter("@UserKey", SqlDbType.Int, 16, session.UserKey)
		d.AddParameter("@CompanyKey", session.CompanyKey)
		d.AddParameter("@Status", 4)
		d.AddParameter("@Comments", DBNull.Value)
		d.CommandTimeOut = 600
		d.ExecNonQuery("sptBillingChangeStatusMultiple")
		Dim strSQL As String = "SELECT * "
		strSQL &= " ,CASE "
		strSQL &= " WHEN ErrorNum = -1 THEN 'You can not apply an advance billing amount greater than the amount to bill' "
		strSQL &= " WHEN ErrorNum = -2 THEN 'The sales tax 1 does not exist' "
		strSQL &= " WHEN ErrorNum = -3 THEN 'The sales tax 2 does not exist' "
		strSQL &= " WHEN ErrorNum = -4 THEN 'The default sales account does not exist' "
		strSQL &= " WHEN ErrorNum = -5 THEN 'The Class ID is invalid' "
		strSQL &= " WHEN ErrorNum = -6 THEN 'A Class ID is required' "
		strSQL &= " WHEN ErrorNum = -7 THEN 'Some children worksheets are not approved' "
		strSQL &= " WHEN ErrorNum = -10 THEN 'You can not change the status of a billing worksheet with an existing invoice' "
		strSQL &= " ELSE 'Successfully approved' "
		strSQL &= " END AS ErrorMessage "
		strSQL &= " FROM #tBilling ORDER BY BillingID "
		d.RemoveParameters()
		Dim dt As DataTable = d.ExecuteDataTable(CommandType.Text, strSQL)
		' Each row carries its ErrorMessage so the caller can show a per-worksheet result.
		data.Add("billing", dt)

		' The table is dropped before auto-close is turned back on, while the connection that owns
		' it is still open.
		Try : d.ExecNonQuery(CommandType.Text, "DROP TABLE #tBilling", True) : Catch : End Try
		d.AutoCloseConnection = True

		'log the approval of each worksheet
		For Each row As DataRow In dt.Rows
			' An "Approved" event is logged for every row returned, whatever its ErrorNum. A null
			' ProjectKey is logged as 0.
			f.LogEvent(userKey, "Billing Worksheet", CLng(row("BillingKey")), "Approved", OverrideNull(row("ProjectKey"), 0), "Billing Worksheet " & row("BillingID") & " was approved", "ID " & row("BillingID"), "", 0)
		Next

		Return setResponse()
	End Function

	''' <summary>
	''' Uses the same temp-table sequence as approveWorksheets, without a ProjectKey column. Here
	''' success needs ErrorNum = 1, and null or any unlisted value reads as a generic failure.
	''' </summary>
	Public Function deleteWorksheets(request As ASObject) As ASObject
		If Not initRequest(request, True) Then Return response
		Dim session As New DBSession
		session.Load("user", userKey)

		Dim billingKeys As String = CStr(parms("billingKeys"))
		If billingKeys.Length = 0 Then
			data("error") = "No Worksheets have been selected"
			Return response
		End If

		d.AutoCloseConnection = False
		d.RemoveParameters()

		'create temp table to hold billingKeys
		Try : d.ExecNonQuery(CommandType.Text, "CREATE TABLE #tBilling (BillingKey int null, BillingID int null, ParentWorksheet int null, ErrorNum int null)", True) : Catch : End Try
		Try : d.ExecNonQuery(CommandType.Text, "TRUNCATE TABLE #tBilling", True) : Catch : End Try

		'write billingKeys to temp table
		Dim aryBillingKeys As String()
		aryBillingKeys = Split(billingKeys, ",")
		For Each billingKey In aryBillingKeys
			Dim keyValue As Long
			If Long.TryParse(Trim(billingKey), keyValue) Then
				d.ExecNonQuery(CommandType.Text, "INSERT #tBilling (BillingKey) VALUES (" & keyValue & ")", True)
			End If
		Next

		'delete the worksheets
		d.AddParameter("@CompanyKey", session.CompanyKey)
		d.ExecNonQuery("sptBillingDeleteMultiple")
		Dim strSQL As String = "SELECT * "
		strSQL &= " ,CASE "
		strSQL &= " WHEN ErrorNum = 1 THEN 'Successfully deleted.' "
		strSQL &= " WHEN ErrorNum = -1 THEN 'The master worksheet could not be deleted because it contains other worksheets.' "
		strSQL &= " WHEN ErrorNum = -2 THEN 'The worksheet could not be deleted because it has been billed.' "
		strSQL &= " WHEN ErrorNum = -4 THEN 'The worksheet could not be deleted because the project has been closed.' "
		strSQL &= " ELSE 'The worksheet could not be deleted' "
		strSQL &= " END AS ErrorMessage "
		strSQL &= " FROM #tBilling ORDER BY BillingID "
		d.RemoveParameters()
		Dim dt As DataTable = d.ExecuteDataTable(CommandType.Text, strSQL)
		data.Add("billing", dt)

		Try : d.ExecNonQuery(CommandType.Text, "DROP TABLE #tBilling", True) : Catch : End Try
		d.AutoCloseConnection = True
		' Returns the response directly, so the billing table and any error are what the caller
		' receives.
		setEndTime()

		Return response
	End Function

	'keep only whole-number keys of a comma-separated list
	Private Function safeKeyList(ByVal keys As String) As String
		Dim safeKeys As New List(Of String)
		Dim keyValue As Long
		For Each item As String In Split(keys, ",")
			If Long.TryParse(Trim(item), keyValue) Then safeKeys.Add(CStr(keyValue))
		Next
		Return String.Join(",", safeKeys)
	End Function

End Class


End Namespace
