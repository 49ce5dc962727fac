' Serves admin-setup requests for company-scoped lists: servers, deliverable statuses and types,
' to-do statuses and types, timeline segments, per-group status defaults and grid column sets.
' Each public entry point first calls initRequest and returns the prepared response if that fails.
' It may then check a right, runs stored procedures with companyKey and userKey, and writes
' results into data or response before returning setResponse. The grid-style saves share one
' pattern: a DataManager built from parms("lines") goes to updateDM together with the key column
' name and insert, update and delete callbacks, and the result is stored as response("keyMap").
' copyDeliverableType is the longest path, chaining a type insert, an approval-step copy and a
' custom field-set copy.
Option Strict Off

Imports System.Collections.Generic
Imports System.Data.SqlClient
Imports GALTEVIO.Framework
Imports MELVOTRO
Imports com.TheSilentGroup.Fluorine
Imports MELVOTRO.u

Namespace WJAPP.Modules.Admin
''' <summary>
''' Inherits TransactionEntryBase, which supplies initRequest, hasRight, checkAccess, parms, data,
''' response, companyKey, userKey, appendError and updateDM; none of these are declared in this
''' class.
''' </summary>
Public Class Project
	Inherits GALTEVIO.Framework.TransactionEntryBase

#Region "Server"

	''' <summary>
	''' Saves the edited server grid. Only holders of the sys_admin right get past the check. One
	''' function serves as both the insert and update callback, and deleteLine handles removals;
	''' rows are matched on ServerKey.
	''' </summary>
	Public Overrides Function updateData(ByVal request As ASObject) As ASObject

		'init
		If Not initRequest(request) Then Return response

		' The right is checked after initRequest but before any database call, so a denied caller
		' causes no writes.
		If Not hasRight("sys_admin") Then
			Return setResponseAccessDenied()
		End If

		Dim dmServer As DataManager = New DataManager(CType(parms("lines"), ASObject))

		' Passing updateLine twice means new and changed rows take the same path; a new row's
		' blank ServerKey is sent as 0.
		response("keyMap") = updateDM(dmServer, "lines", "ServerKey", AddressOf updateLine, AddressOf updateLine, AddressOf deleteLine)

		Return setResponse()

	End Function

	''' <summary>
	''' Writes one server row through sptServerUpdate. A negative return value is recorded as a
	''' duplicate-name error on the row. The function returns 0 in every case, unlike the other line
	''' savers here, which return the stored key.
	''' </summary>
	Private Function updateLine(ByVal item As ASObject) As Long

		'update
		d.RemoveParameters()

		' A blank ServerKey becomes 0, the value sent for a row that has no key yet.
		d.AddParameter("@ServerKey", SqlDbType.Int, 16, OverrideBlank(item("ServerKey"), 0))
		d.AddParameter("@ServerName", SqlDbType.VarChar, 200, DBValue(item("ServerName")))
		d.AddParameter("@Address", SqlDbType.VarChar, 500, DBValue(item("Address")))
		d.AddParameter("@Active", SqlDbType.TinyInt, 16, DBValue(item("Active")))

		d.AddParameter("@IncludeInBilling", SqlDbType.TinyInt, 16, DBValue(item("IncludeInBilling")))
		' Port, UseSSL and their secondary counterparts are passed as received, without the
		' DBValue conversion applied to the name, address and flag fields.
		d.AddParameter("@Port", SqlDbType.Int, 16, item("Port"))
		d.AddParameter("@UseSSL", SqlDbType.TinyInt, 16, item("UseSSL"))
		d.AddParameter("@SecondaryAddress", SqlDbType.VarChar, 500, DBValue(item("SecondaryAddress")))
		d.AddParameter("@SecondaryPort", SqlDbType.Int, 16, item("SecondaryPort"))
		d.AddParameter("@SecondaryUseSSL", SqlDbType.TinyInt, 16, item("SecondaryUseSSL"))

		' Audit fields: the signed-in userKey and the fixed component tag "wjapp".
		d.AddParameter("@UserKey", SqlDbType.Int, 16, userKey)
		d.AddParameter("@UpdatedByComponent", SqlDbType.VarChar, 200, "wjapp")

		d.ExecNonQuery("sptServerUpdate")
		If d.ReturnValue < 0 Then
			appendError("This server name already exists", item, "row")
		End If

		Return 0
	End Function

	''' <summary>
	''' Does no work. It skips initRequest and returns setResponse directly; server deletes go
	''' through deleteLine from updateData instead.
	''' </summary>
	Public Overrides Function deleteData(ByVal request As ASObject) As ASObject

		Return setResponse()

	End Function

	''' <summary>
	''' Removes one server via sptServerDelete, passing ServerKey with no blank default. A negative
	''' return is appended as a row error rather than raised.
	''' </summary>
	Public Sub deleteLine(ByVal item As ASObject)

		d.RemoveParameters()

		d.AddParameter("@ServerKey", item("ServerKey"))

		d.ExecNonQuery("sptServerDelete")
		If d.ReturnValue < 0 Then
			appendError("This server can not be deleted", item, "row")
		End If

	End Sub

#End Region

#Region "Deliverable Status"


	''' <summary>
	''' Returns the company's deliverable statuses as the "list" table. No right is checked beyond
	''' initRequest.
	''' </summary>
	Public Function loadDeliverableStatus(ByVal request As ASObject) As ASObject

		'init
		If Not initRequest(request) Then Return response

		d.RemoveParameters()
		d.AddParameter("@CompanyKey", companyKey)
		addTable(d.ExecuteDataTable("sptDeliverableStatusGetList"), "list")
		Return setResponse()

	End Function

	''' <summary>
	''' Saves the deliverable-status grid by the same updateDM pattern as updateData, keyed on
	''' DeliverableStatusKey, with no right check.
	''' </summary>
	Public Function updateDeliverableStatus(ByVal request As ASObject) As ASObject

		'init
		If Not initRequest(request) Then Return response

		Dim dm As DataManager = New DataManager(CType(parms("lines"), ASObject))
		response("keyMap") = updateDM(dm, "lines", "DeliverableStatusKey", AddressOf updateDeliverableStatusLine, AddressOf updateDeliverableStatusLine, AddressOf deleteDeliverableStatusLine)

		Return setResponse()

	End Function

	''' <summary>
	''' Inserts or updates one deliverable status. key starts as the row's DeliverableStatusKey, or
	''' 0 when blank. On success it is replaced by the procedure's return value, so a new row comes
	''' back with the stored key. On a negative return the incoming key is kept and error "-1" is
	''' logged.
	''' </summary>
	Private Function updateDeliverableStatusLine(ByVal item As ASObject) As Long


		Dim key As Long = OverrideBlank(item("DeliverableStatusKey"), 0)


		d.RemoveParameters()
		d.AddParameter("@DeliverableStatusKey", key)
		d.AddParameter("@CompanyKey", companyKey)
		d.AddParameter("@StatusName", DBValue(item("StatusName")))
		' Blank IsCompleted, DisplayOrder and IsDefault default to 0, and a blank colour defaults
		' to #E1E1E1.
		d.AddParameter("@IsCompleted", OverrideBlank(item("IsCompleted"), 0))
		d.AddParameter("@DisplayOrder", OverrideBlank(item("DisplayOrder"), 0))
		d.AddParameter("@IsDefault", OverrideBlank(item("IsDefault"), 0))
		d.AddParameter("@StatusColor", OverrideBlank(item("StatusColor"), "#E1E1E1"))
		
		d.ExecNonQuery("sptDeliverableStatusUpdate")
		If d.ReturnValue < 0 Then
			appendError("-1", "row", OverrideBlank(item("DeliverableStatusKey"), 0))
		Else
			key = d.ReturnValue
		End If

		Return key
	End Function

	''' <summary>
	''' Deletes one status through sptDeliverableStatusDelete. A negative return becomes error "-2"
	''' against the row's key, read with OverrideBlank and no default value.
	''' </summary>
	Public Sub deleteDeliverableStatusLine(ByVal item As ASObject)
		d.RemoveParameters()
		d.AddParameter("DeliverableStatusKey", item("DeliverableStatusKey"))
		d.ExecNonQuery("sptDeliverableStatusDelete")
		If d.ReturnValue < 0 Then
			appendError("-2", "row", OverrideBlank(item("DeliverableStatusKey")))
		End If
	End Sub

	''' <summary>
	''' Handles a drag reorder: dragKey is the moved status and displayOrder its new position. The
	''' table returned by sptDeliverableStatusUpdateDisplayOrder goes back as "list".
	''' </summary>
	Public Function updateDeliverableStatusOrder(ByVal request As ASObject) As ASObject
		If Not initRequest(request) Then Return response
		d.RemoveParameters()
		d.AddParameter("@CompanyKey", companyKey)
		d.AddParameter("@InsertedDeliverableStatusKey", parms("dragKey"))
		d.AddParameter("@InsertedDisplayOrder", parms("displayOrder"))
		addTable(d.ExecuteDataTable("sptDeliverableStatusUpdateDisplayOrder"), "list")

		Return setResponse()
	End Function

#End Region

#Region "Deliverable Type"

	''' <summary>
	''' Returns the company's deliverable types with two added text columns naming the approvers and
	''' notify users from all approval steps. For each type row it runs sptApprovalGetGenericList,
	''' which is one extra call per type. It reads tables 1 and 2 of the returned set; table 0 is
	''' not used here.
	''' </summary>
	Public Function loadDeliverableType(ByVal request As ASObject) As ASObject

		'init
		If Not initRequest(request) Then Return response

		d.RemoveParameters()
		d.AddParameter("@CompanyKey", companyKey)
		Dim objTable As DataTable = d.ExecuteDataTable("sptDeliverableTypeGetList")
		' The two columns are added only when rows exist, so an empty list is returned without
		' them.
		If objTable.Rows.Count > 0 Then
			objTable.Columns.Add("ApproversFromAllSteps", System.Type.GetType("System.String"))
			objTable.Columns.Add("NotifyFromAllSteps", System.Type.GetType("System.String"))
			For Each row In objTable.Rows
				d.RemoveParameters()
				d.AddParameter("@Entity", "DeliverableType")
				d.AddParameter("@EntityKey", row.Item("DeliverableTypeKey"))
				Dim ds As DataSet = d.ExecuteDataset("sptApprovalGetGenericList")
				Dim ApprovalUserString As String = ""
				' Names are joined with ", " and the last two characters are cut off. For example,
				' rows X and Y give "X, Y, " and then "X, Y". With no rows the string stays empty
				' and the cut is skipped, which avoids a negative Substring length.
				For Each appRow In ds.Tables(1).Rows
					ApprovalUserString = ApprovalUserString & appRow.Item("UserName") & ", "
				Next
				If ApprovalUserString.Length <> 0 Then
					ApprovalUserString = ApprovalUserString.Substring(0, ApprovalUserString.Length - 2)
				End If
				row.Item("ApproversFromAllSteps") = ApprovalUserString
				Dim NotifyUserString As String = ""
				' Same join-and-trim as above, over the notify table.
				For Each appRow In ds.Tables(2).Rows
					NotifyUserString = NotifyUserString & appRow.Item("UserName") & ", "
				Next
				If NotifyUserString.Length <> 0 Then
					NotifyUserString = NotifyUserString.Substring(0, NotifyUserString.Length - 2)
				End If
				row.Item("NotifyFromAllSteps") = NotifyUserString
			Next
		End If
		addTable(objTable, "list")
		Return setResponse()

	End Function


	''' <summary>
	''' Saves the deliverable-type grid through updateDM, keyed on DeliverableTypeKey.
	''' </summary>
	Public Function updateDeliverableType(ByVal request As ASObject) As ASObject

		'init
		If Not initRequest(request) Then Return response

		Dim dm As DataManager = New DataManager(CType(parms("lines"), ASObject))
		response("keyMap") = updateDM(dm, "lines", "DeliverableTypeKey", AddressOf updateDeliverableTypeLine, AddressOf updateDeliverableTypeLine, AddressOf deleteDeliverableTypeLine)

		Return setResponse()

	End Function

	''' <summary>
	''' Inserts or updates one deliverable type, following the same key handling as
	''' updateDeliverableStatusLine. A blank colour defaults to #ffffff and a blank Active defaults
	''' to 1.
	''' </summary>
	Private Function updateDeliverableTypeLine(ByVal item As ASObject) As Long

		Dim key As Long = OverrideBlank(item("DeliverableTypeKey"), 0)

		d.RemoveParameters()
		d.AddParameter("@DeliverableTypeKey", key)
		d.AddParameter("@CompanyKey", companyKey)
		d.AddParameter("@TypeName", DBValue(item("TypeName")))
		d.AddParameter("@DisplayOrder", OverrideBlank(item("DisplayOrder"), 0))
		d.AddParameter("@TypeColor", OverrideBlank(item("TypeColor"), "#ffffff"))
		d.AddParameter("@Description", DBValue(item("Description")))
		d.AddParameter("@Active", OverrideBlank(item("Active"), 1))

		d.ExecNonQuery("sptDeliverableTypeUpdate")
		If d.ReturnValue < 0 Then
			appendError("-1", "row", OverrideBlank(item("DeliverableTypeKey"), 0))
		Else
			key = d.ReturnValue
		End If

		Return key
	End Function

	''' <summary>
	''' Deletes one type for this company. A return of -5 gets a readable "in use on deliverables"
	''' message; any other negative value gets code "-2".
	''' </summary>
	Public Sub deleteDeliverableTypeLine(ByVal item As ASObject)
		d.RemoveParameters()
		d.AddParameter("DeliverableTypeKey", item("DeliverableTypeKey"))
		d.AddParameter("CompanyKey", companyKey)
		d.ExecNonQuery("sptDeliverableTypeDelete")
		If d.ReturnValue < 0 Then
			If d.ReturnValue = -5 Then
				appendError("This Type is currently on Deliverable(s) and can not be deleted", "row", OverrideBlank(item("DeliverableTypeKey")))
			Else
				appendError("-2", "row", OverrideBlank(item("DeliverableTypeKey")))
			End If

		End If
	End Sub

	''' <summary>
	''' Drag reorder for types, the same as updateDeliverableStatusOrder but against the type
	''' procedure.
	''' </summary>
	Public Function updateDeliverableTypeOrder(ByVal request As ASObject) As ASObject
		If Not initRequest(request) Then Return response
		d.RemoveParameters()
		d.AddParameter("@CompanyKey", companyKey)
		d.AddParameter("@InsertedDeliverableTypeKey", parms("dragKey"))
		d.AddParameter("@InsertedDisplayOrder", parms("displayOrder"))
		addTable(d.ExecuteDataTable("sptDeliverableTypeUpdateDisplayOrder"), "list")

		Return setResponse()
	End Function

	''' <summary>
	''' Returns the approval steps of one deliverable type, whose key comes from parms, under
	''' data("approvalSteps").
	''' </summary>
	Public Function getApprovalSteps(ByVal request As ASObject) As ASObject
		If Not initRequest(request) Then Return response
		d.RemoveParameters()
		d.AddParameter("@Entity", "DeliverableType")
		d.AddParameter("@EntityKey", parms("DeliverableTypeKey"))
		
		Dim approvalSteps As DataTable = d.ExecuteDataTable("sptApprovalGetGenericList")
		data.Add("approvalSteps", approvalSteps)

		Return setResponse()
	End Function

	''' <summary>
	''' Creates a new deliverable type from an existing one. It reads the source row, inserts the
	''' copy one display slot later, and creates a field set for the copy through CFManager. It then
	''' copies each approval step with its assigned and notify users, and finally copies the source
	''' field set's fields into the new set. Failures along the way are appended as error codes and
	''' the copy continues; a failed step insert skips only that step's users and notifications.
	''' </summary>
	Public Function copyDeliverableType(ByVal request As ASObject) As ASObject

		If Not initRequest(request) Then Return response

		Dim copyDeliverableTypeKey As Integer = parms("copyDeliverableTypeKey")
		Dim typeName As String = OverrideBlank(parms("typeName"), "")
		Dim copyTypeName As String = OverrideBlank(parms("copyTypeName"), "")
		' The copy takes the slot after the number the client sends. For example, 4 becomes 5, and
		' a blank value gives 1.
		Dim currentDisplayNumber As Short = OverrideBlank(parms("currentDisplayNumber"), 0)
		currentDisplayNumber = currentDisplayNumber + 1

		d.RemoveParameters()
		d.AddParameter("@CompanyKey", companyKey)
		d.AddParameter("@TypeName", copyTypeName)
		d.AddParameter("@DeliverableTypeKey", copyDeliverableTypeKey)
		' The source row is looked up by copyTypeName plus key. Its FieldSetKey, colour,
		' description and Active flag feed the copy.
		Dim TaskSetup = getASObjectFromDataRow(d.ExecuteDataRow("sptDeliverableTypeGetByTypeName"))
		Dim TypeFieldSetKey As Long = TaskSetup("FieldSetKey")

		Dim cf As New CFManager()

		' Used only when typeName is blank. For example, copying "Design" with no new name gives
		' "Copy Of Design".
		Dim newTypeName As String = "Copy Of " & copyTypeName

		' An exception from the insert is logged, and execution then continues to the return-value
		' check.
		Try
			d.RemoveParameters()
			' Key 0 is sent, the same value a keyless grid row sends in updateDeliverableTypeLine.
			' A non-negative return is taken as the new type's key.
			d.AddParameter("@DeliverableTypeKey", 0)
			d.AddParameter("@CompanyKey", companyKey)
			d.AddParameter("@TypeName", DBValue(OverrideBlank(typeName, newTypeName)))
			d.AddParameter("@DisplayOrder", currentDisplayNumber)
			d.AddParameter("@TypeColor", OverrideBlank(TaskSetup("TypeColor"), "#ffffff"))
			d.AddParameter("@Description", DBValue(TaskSetup("Description")))
			d.AddParameter("@Active", OverrideBlank(TaskSetup("Active"), 1))

			d.ExecNonQuery("sptDeliverableTypeUpdate")
		Catch ex As Exception
			appendError(ex.Message, "row", "", "")
		End Try

		' Returns of -1 and -2 get matching error codes. Any other negative value returns without
		' adding an error.
		If d.ReturnValue < 0 Then
			If d.ReturnValue = -1 Then
				appendError("-1", "row", "", "")
			End If
			If d.ReturnValue = -2 Then
				appendError("-2", "row", "", "")
			End If
			Return setResponse()
		Else
			Dim newDeliverableTypeKey As Integer = d.ReturnValue
			data("DeliverableTypeKey") = newDeliverableTypeKey

			' A fresh field set is created for the new type here; the fields are copied into it at
			' the end.
			Dim newTypeFieldSetKey As Long = cf.GetNewFieldSetKey("DeliverableType", newDeliverableTypeKey, "DeliverableType", Me.userKey)

			d.RemoveParameters()
			' now copy the approval steps
			Dim stepQueryStr As String = " SELECT * "
			' ActionText labels Action values 1 to 3. Users is built with FOR XML PATH,
			' concatenating ", First Last" per assigned user in DisplayOrder; Substring from
			' position 3 drops the leading ", ".
			stepQueryStr &= " ,(Case Action When 1 then 'Edit' when 2 then 'Approve' when 3 then 'Notify' end) as ActionText "
			stepQueryStr &= " , Substring((Select ', '+u.FirstName + ' ' + u.LastName AS [text()] From tApprovalStepUserDef asud (nolock) inner join tUser u (nolock) on asud.AssignedUserKey = u.UserKey "
			stepQueryStr &= " Where asud.ApprovalStepDefKey = asd.ApprovalStepDefKey ORDER BY asud.DisplayOrder For XML PATH ('') ), 3, 4000) as Users "
			stepQueryStr &= " from tApprovalStepDef asd (nolock) WHERE Entity = 'DeliverableType' and EntityKey = " & copyDeliverableTypeKey & " "
			stepQueryStr &= " Order By asd.DisplayOrder"
			' Steps are read in DisplayOrder and re-inserted in that order under the new type's
			' key.
			Dim ApprovalSteps = u.getArrayFromDataTable(d.ExecuteDataTable(CommandType.Text, stepQueryStr))
			For i As Integer = 0 To ApprovalSteps.Length - 1
				' The old step key is kept so that this step's users and notifications can be read
				' after the new step exists.
				Dim oldApprovalStepDefKey = ApprovalSteps(i)("ApprovalStepDefKey")
				d.RemoveParameters()
				d.AddParameter("@CompanyKey", SqlDbType.Int, 16, DBValue(companyKey))
				d.AddParameter("@Entity", SqlDbType.VarChar, 50, DBValue(ApprovalSteps(i)("Entity")))
				d.AddParameter("@EntityKey", SqlDbType.Int, 16, DBValue(newDeliverableTypeKey))
				d.AddParameter("@Subject", DBValue(ApprovalSteps(i)("Subject")))
				d.AddParameter("@Action", SqlDbType.SmallInt, 16, DBValue(ApprovalSteps(i)("Action")))
				d.AddParameter("@Instructions", DBValue(ApprovalSteps(i)("Instructions")))
				d.AddParameter("@EnableRouting", SqlDbType.TinyInt, 16, DBValue(ApprovalSteps(i)("EnableRouting")))
				d.AddParameter("@AllApprove", SqlDbType.TinyInt, 16, DBValue(ApprovalSteps(i)("AllApprove")))
				' @oIdentity is an output parameter. After the insert it yields the new step's
				' key, which is used for the child rows.
				d.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output)
				d.AddParameter("@DaysToApprove", SqlDbType.Int, 16, DBValue(ApprovalSteps(i)("DaysToApprove")))
				d.AddParameter("@ApprovalUsers", DBValue(ApprovalSteps(i)("ApprovalUsers")))
				d.AddParameter("@NotifyUsers", DBValue(ApprovalSteps(i)("NotifyUsers")))
				d.AddParameter("@AlwaysContinueToNext", SqlDbType.TinyInt, 16, OverrideBlank(ApprovalSteps(i)("AlwaysContinueToNext"), 0))
				d.ExecNonQuery("sptApprovalStepDefInsert")
				' On a negative return, that step's users and notifications are skipped. Only -1
				' adds error "-4".
				If d.ReturnValue < 0 Then
					If d.ReturnValue = -1 Then
						appendError("-4", "row", "", "")
					End If
					Continue For
				End If
				Dim approvalStepDefKey = CType(d.GetParameterValue("@oIdentity"), Long)
				' now add the approval users associated with this step

				d.RemoveParameters()
				d.AddParameter("@CompanyKey", companyKey)
				d.AddParameter("@ApprovalStepDefKey", oldApprovalStepDefKey)
				' Assigned users are read from the old step and inserted against the new one. They
				' are renumbered 1, 2, 3 in the order returned, and a blank Entity defaults to
				' "User".
				Dim ApprovalUsers = u.getArrayFromDataTable(d.ExecuteDataTable("sptApprovalStepUserDefGetList"))

				Dim users As Integer = 1
				For Each childRow In ApprovalUsers
					d.RemoveParameters()
					d.AddParameter("@ApprovalStepDefKey", SqlDbType.Int, 16, DBValue(approvalStepDefKey))
					d.AddParameter("@AssignedUserKey", SqlDbType.Int, 16, DBValue(childRow("AssignedUserKey")))
					d.AddParameter("@DisplayOrder", users)
					d.AddParameter("@Entity", OverrideBlank(childRow("Entity"), "User"))
					d.ExecNonQuery("sptApprovalStepUserDefInsert")
					' The counter advances even when an insert fails, so a failed row leaves a gap
					' in DisplayOrder.
					users = users + 1
					If d.ReturnValue < 0 Then
						If d.ReturnValue = -1 Then
							appendError("-5", "row", "", "")
						End If
					End If
				Next

				' now add the approval notifications associated with this step
				d.RemoveParameters()
				d.AddParameter("@CompanyKey", companyKey)
				d.AddParameter("@ApprovalStepDefKey", SqlDbType.Int, 16, oldApprovalStepDefKey)
				' Notify users are read as a DataView rather than an array, which is why the loop
				' below iterates DataRowView items. Numbering restarts at 1.
				Dim NotifyUsers = d.ExecuteDataView("sptApprovalStepNotifyDefGetList")

				users = 1
				For Each childRow As DataRowView In NotifyUsers
					d.RemoveParameters()
					d.AddParameter("@ApprovalStepDefKey", SqlDbType.Int, 16, approvalStepDefKey)
					d.AddParameter("@AssignedUserKey", SqlDbType.Int, 16, DBValue(childRow("AssignedUserKey")))
					d.AddParameter("@DisplayOrder", users)
					d.AddParameter("@Entity", OverrideBlank(childRow("Entity"), "User"))
					d.ExecNonQuery("[sptApprovalStepNotifyDefInsert]")
					users = users + 1
					If d.ReturnValue < 0 Then
						If d.ReturnValue = -1 Then
							appendError("-1015", "row", "", "")
						End If
					End If
				Next
			Next

			' Each source field becomes one INSERT into tFieldSetField under the new field set
			' key, keeping its FieldDefKey and DisplayOrder. All statements run as a single text
			' batch. Nothing runs when the source set has no fields.
			d.RemoveParameters()
			d.AddParameter("@FieldSetKey", TypeFieldSetKey)
			Dim fields = u.getArrayFromDataTable(d.ExecuteDataTable("spCF_GetFieldSetFields"))
			Dim sqlStr As String = ""
			For Each item As ASObject In fields
				sqlStr &= "INSERT INTO tFieldSetField (FieldSetKey, FieldDefKey, DisplayOrder) VALUES (" & newTypeFieldSetKey & "," & SQLKey(item("FieldDefKey")) & "," & SQLNumber(item("DisplayOrder")) & ");"
			Next
			If sqlStr <> "" Then
				d.ExecNonQuery(CommandType.Text, sqlStr, True)
			End If
			Return setResponse()
		End If


	End Function

#End Region

#Region "Timeline Statuses"


	Public Function loadToDoStatus(ByVal request As ASObject) As ASObject

		'init
		If Not initRequest(request) Then Return response

		d.RemoveParameters()
		d.AddParameter("@CompanyKey", companyKey)
		d.AddParameter("@Entity", "ToDo")
		d.AddParameter("@Mode", OverrideBlank(parms("Mode"), 1))
		addTable(d.ExecuteDataTable("sptActivityStatusGetList"), "list")
		Return setResponse()

	End Function

	''' <summary>
	''' Saves the to-do status grid through updateDM, keyed on ActivityStatusKey.
	''' </summary>
	Public Function updateToDoStatus(ByVal request As ASObject) As ASObject

		If Not initRequest(request) Then Return response

		Dim dmEntities As DataManager = New DataManager(CType(parms("lines"), ASObject))
		response("keyMap") = updateDM(dmEntities, "lines", "ActivityStatusKey", AddressOf updateIssueStatusLine, AddressOf updateIssueStatusLine, AddressOf deleteIssueStatusLine)

		Return setResponse()

	End Function

	Private Function updateIssueStatusLine(ByVal item As ASObject) As Long

		Dim entityKey As Long = OverrideBlank(item("ActivityStatusKey"), 0)

		d.RemoveParameters()
		d.AddParameter("@ActivityStatusKey", entityKey)
		d.AddParameter("@CompanyKey", companyKey)
		d.AddParameter("@StatusName", DBValue(item("StatusName")))
		d.AddParameter("@ActivityTypeKey", DBValue(item("ActivityTypeKey"), 0))
		d.AddParameter("@AssignToKey", DBValue(item("AssignToKey"), 0))
		d.AddParameter("@IsCompleted", OverrideBlank(item("IsCompleted"), 0))
		d.AddParameter("@DisplayOrder", OverrideBlank(item("DisplayOrder"), 0))
		d.AddParameter("@IsDefault", OverrideBlank(item("IsDefault"), 0))
		d.AddParameter("@StatusColor", OverrideBlank(item("StatusColor"), ""))
		d.AddParameter("@Entity", "ToDo")

		d.ExecNonQuery("sptActivityStatusUpdate")
		If d.ReturnValue < 0 Then
			appendError("-1", "row", OverrideBlank(item("ActivityStatusKey"), 0))
		Else
			entityKey = d.ReturnValue
		End If

		Return entityKey
	End Function

	''' <summary>
	''' Any negative return is reported with the default-status message, whatever the actual code
	''' is.
	''' </summary>
	Public Sub deleteIssueStatusLine(ByVal item As ASObject)
		d.RemoveParameters()
		d.AddParameter("@ActivityStatusKey", item("ActivityStatusKey"))
		d.AddParameter("@Entity", "ToDo")
		d.ExecNonQuery("sptActivityStatusDelete")
		If d.ReturnValue < 0 Then
			appendError("This status can not be deleted because it is the default status", "row", OverrideBlank(item("ActivityStatusKey"), 0))
		End If
	End Sub

	Public Function updateToDoStatusOrder(ByVal request As ASObject) As ASObject
		If Not initRequest(request) Then Return response
		d.RemoveParameters()
		d.AddParameter("@CompanyKey", companyKey)
		d.AddParameter("@InsertedActivityStatusKey", parms("dragKey"))
		d.AddParameter("@InsertedDisplayOrder", parms("displayOrder"))
		d.AddParameter("@Entity", "ToDo")
		addTable(d.ExecuteDataTable("sptActivityStatusUpdateDisplayOrder"), "list")

		Return setResponse()
	End Function

#End Region

#Region "Timeline Types"


	Public Function loadToDoType(ByVal request As ASObject) As ASObject

		'init
		If Not initRequest(request) Then Return response

		d.RemoveParameters()
		d.AddParameter("@CompanyKey", companyKey)
		d.AddParameter("@Entity", "ToDo")
		addTable(d.ExecuteDataTable("sptActivityTypeGetList"), "list")
		Return setResponse()

	End Function

	''' <summary>
	''' Saves the to-do type grid through updateDM, keyed on ActivityTypeKey.
	''' </summary>
	Public Function updateToDoType(ByVal request As ASObject) As ASObject

		'init
		If Not initRequest(request) Then Return response

		Dim dm As DataManager = New DataManager(CType(parms("lines"), ASObject))
		response("keyMap") = updateDM(dm, "lines", "ActivityTypeKey", AddressOf updateToDoTypeLine, AddressOf updateToDoTypeLine, AddressOf deleteToDoTypeLine)

		Return setResponse()

	End Function

	''' <summary>
	''' A blank Active defaults to 0 here, whereas deliverable types default it to 1. TypeColor and
	''' DefaultStatusKey pass through DBValue with no default.
	''' </summary>
	Private Function updateToDoTypeLine(ByVal item As ASObject) As Long

		Dim key As Long = OverrideBlank(item("ActivityTypeKey"), 0)

		d.RemoveParameters()
		d.AddParameter("@ActivityTypeKey", key)
		d.AddParameter("@CompanyKey", companyKey)
		d.AddParameter("@TypeName", DBValue(item("TypeName")))
		d.AddParameter("@Active", OverrideBlank(item("Active"), 0))
		d.AddParameter("@AutoRollDate", OverrideBlank(item("AutoRollDate"), 0))
		d.AddParameter("@TypeColor", DBValue(item("TypeColor")))
		d.AddParameter("@DefaultStatusKey", DBValue(item("DefaultStatusKey")))
		d.AddParameter("@Entity", "ToDo")

		d.ExecNonQuery("sptActivityTypeUpdate")
		If d.ReturnValue < 0 Then
			appendError("-1", "row", OverrideBlank(item("ActivityTypeKey"), 0))
		Else
			key = d.ReturnValue
		End If

		Return key
	End Function

	''' <summary>
	''' Deletes one to-do type. Any negative return becomes code "-2" against the row's key.
	''' </summary>
	Public Sub deleteToDoTypeLine(ByVal item As ASObject)
		d.RemoveParameters()
		d.AddParameter("@ActivityTypeKey", item("ActivityTypeKey"))
		d.ExecNonQuery("sptActivityTypeDelete")
		If d.ReturnValue < 0 Then
			appendError("-2", "row", OverrideBlank(item("ActivityTypeKey"), 0))
		End If
	End Sub

#End Region

#Region "RM Settings"

	''' <summary>
	''' Builds the group list for per-group status defaults. The first entry is "Company Defaults",
	''' keyed by companyKey, and one entry follows for each row of the "groups" table from
	''' sptTaskUserStatusLoadDefaults. Table 0 holds the saved statuses and is also sent as
	''' data("statuses").
	''' </summary>
	Public Function loadRMSettings(ByVal request As ASObject) As ASObject
		'init
		If Not initRequest(request) Then Return response

		Dim groupsAL As New System.Collections.ArrayList()

		Dim group As ASObject = New ASObject()

		d.RemoveParameters()
		d.AddParameter("@EntityKey", companyKey)
		d.AddParameter("@ReturnAll", 1)
		Dim ds As DataSet = d.ExecuteDataset("sptTaskUserStatusLoadDefaults")

		data("statuses") = ds.Tables(0)

		Dim groupTable As DataTable = ds.Tables("groups")

		Dim groupView As DataView = ds.Tables(0).DefaultView

		group("GroupKey") = companyKey
		group("Label") = "Company Defaults"
		group("OverrideCompany") = 0
		groupsAL.Add(group)

		Dim item As ASObject

		' Each group entry starts from a new ASObject merged with the company entry. Its GroupKey
		' and Label are then set from the row, and OverrideCompany is set to 1 when matching
		' statuses exist.
		For Each row As DataRow In groupTable.Rows
			item = New ASObject()
			mergeASObjects(group, item)
			' RowFilter is reassigned for every group, so Count covers only statuses saved for
			' that SecurityGroupKey. For example, a group with two saved rows gives Count 2 and
			' OverrideCompany 1.
			groupView.RowFilter = "EntityKey = " & row("SecurityGroupKey")
			If groupView.Count > 0 Then
				item("OverrideCompany") = 1
			End If
			item("GroupKey") = row("SecurityGroupKey")
			item("Label") = row("GroupName")
			groupsAL.Add(item)
		Next

		data("groups") = groupsAL.ToArray()

		Return setResponse()

	End Function


#End Region

#Region "Timeline Segments"

	''' <summary>
	''' Requires adminsetup_globaloptionslists through checkAccess. It then calls packageSetup with
	''' adminsetup_billing and timelineSegmentsSetup, and loads tTimelineSegment through spInitLoad
	''' with a null CheckTime.
	''' </summary>
	Public Function loadTimelineSegments(ByVal request As ASObject) As ASObject

		'init
		If Not initRequest(request) Then Return response

		If Not checkAccess("", 0, "adminsetup_globaloptionslists") Then
			Return setResponseAccessDenied()
		End If

		packageSetup(data, , "adminsetup_billing", , "timelineSegmentsSetup")

		d.RemoveParameters()
		d.AddParameter("@List", "tTimelineSegment")

		d.AddParameter("@CheckTime", DBNull.Value)
		d.AddParameter("@CompanyKey", companyKey)
		d.AddParameter("@UserKey", userKey)
		addTable(d.ExecuteDataTable("spInitLoad"), "list")

		Return setResponse()

	End Function

	''' <summary>
	''' Saves the segment grid through updateDM. This method checks the right with hasRight, whereas
	''' the loader uses checkAccess.
	''' </summary>
	Public Function updateTimelineSegment(ByVal request As ASObject) As ASObject

		'init
		If Not initRequest(request) Then Return response

		If Not hasRight("adminsetup_globaloptionslists") Then
			Return setResponseAccessDenied()
		End If

		Dim dmSegments As DataManager = New DataManager(CType(parms("lines"), ASObject))

		response("keyMap") = updateDM(dmSegments, "lines", "TimelineSegmentKey", AddressOf updateTimelineSegmentLine, AddressOf updateTimelineSegmentLine, AddressOf deleteTimelineSegmentLine)

		Return setResponse()

	End Function

	''' <summary>
	''' Rejects a SegmentName that fails SpecialCharacters before any database call, returning -1. A
	''' negative TimelineSegmentKey is logged with the "insert" tag, and any other key with
	''' "update".
	''' </summary>
	Private Function updateTimelineSegmentLine(ByVal dataItem As ASObject) As Long

		Try

			If Not SpecialCharacters(OverrideBlank(dataItem("SegmentName"))) Then

				If OverrideBlank(dataItem("TimelineSegmentKey"), 0) < 0 Then
					appendError("The Segment Name cannot contain any special characters '@#$%^&*(){}[];?", "insert", dataItem("TimelineSegmentKey"))
					Return -1
				End If

				appendError("The Segment Name cannot contain any special characters '@#$%^&*(){}[];?", "update", dataItem("TimelineSegmentKey"))
				Return -1

			End If

			d.RemoveParameters()

			d.AddParameter("@TimelineSegmentKey", OverrideBlank(dataItem("TimelineSegmentKey"), 0))
			d.AddParameter("@CompanyKey", companyKey)
			' The stored name is first passed through FileSystemSafe, and a blank colour becomes
			' 0.
			d.AddParameter("@SegmentName", DBValue(OverrideBlank(FileSystemSafe((dataItem("SegmentName"))))))
			d.AddParameter("@SegmentColor", DBValue(OverrideBlank(dataItem("SegmentColor"), 0)))
			d.AddParameter("@DisplayName", DBValue(OverrideBlank(dataItem("DisplayName"))))
			d.AddParameter("@Description", DBValue(OverrideBlank(dataItem("Description"))))


			d.ExecNonQuery("sptTimelineSegmentUpdate")

			' The raw return value is returned even when it is negative, unlike the other savers,
			' which keep the incoming key on failure. Only -1 adds an error, tagged
			' adminTimelineSectionUpdate.
			Dim returnValue As Long = d.ReturnValue

			If returnValue < 0 Then
				If returnValue = -1 Then
					appendError(d.ReturnValue.ToString(), "row", dataItem("TimelineSegmentKey"), "adminTimelineSectionUpdate")
				End If
			End If

			Return returnValue

		Catch ex As Exception
			appendError(ex.Message)
			Return -1
		End Try

	End Function

	''' <summary>
	''' Deletes one segment by key through sptTimelineSegmentDelete. The key is cast to Long first,
	''' so a non-numeric value throws here.
	''' </summary>
	Private Sub deleteTimelineSegmentLine(ByVal dataItem As ASObject)
		Dim key As Long = CType(dataItem("TimelineSegmentKey"), Long)
		d.RemoveParameters()
		d.AddParameter("@TimelineSegmentKey", key)
		d.ExecNonQuery("sptTimelineSegmentDelete")
	End Sub

	''' <summary>
	''' Sets TimelineSegmentKey on every company task whose TaskID or TaskName matches the criteria,
	''' and reports the number matched in data("count"). Matching keys are gathered in the temp
	''' table #TaskKeys. A SQL Server #table lives only in its session, so AutoCloseConnection is
	''' turned off for the run and turned back on before the final return.
	''' </summary>
	Public Function assignTimelineSegmentLine(ByVal request As ASObject) As ASObject
		If Not initRequest(request) Then
			Return Me.setResponse()
		End If
		If Not hasRight("adminsetup_globaloptionslists") Then
			Return Me.setResponseAccessDenied()
		End If

		Dim item As ASObject = CType(Me.parms("item"), ASObject)

		d.AutoCloseConnection = False

		d.RemoveParameters()
		Try
			' If CREATE fails, the table is treated as left over in this session and emptied
			' instead. If that also fails, the request ends with an error.
			d.ExecNonQuery(CommandType.Text, "CREATE TABLE #TaskKeys (TaskKey int null)", True)
		Catch exCreate As Exception

			Try
				d.ExecNonQuery(CommandType.Text, "DELETE #TaskKeys", True)
			Catch exDelete As Exception
				appendError("Error assigning timeline segments", "row", "", "")
				Return Me.setResponse()
			End Try
		End Try
		d.RemoveParameters()
		d.AddParameter("@companyKey", Me.companyKey.ToString())

		Dim sql As String = "INSERT #TaskKeys SELECT t.TaskKey FROM tTask t (nolock) INNER JOIN tProject p (nolock) ON t.ProjectKey = p.ProjectKey WHERE p.CompanyKey = @companyKey"
		' AssignTo 1, the default, matches on TaskID; any other value matches on TaskName. The
		' column and the criteria are both upper-cased, so matching ignores case.
		If OverrideBlank(item("AssignTo"), 1) = 1 Then
			sql &= " AND UPPER(t.TaskID)"
		Else
			sql &= " AND UPPER(t.TaskName)"
		End If

		Dim sCriteria As String = OverrideBlank(item("Criteria")).ToUpper()
		d.AddParameter("@criteria", sCriteria)
		Dim searchTypeKey As Long = OverrideBlank(item("SearchTypeKey"), 1)
		' SearchTypeKey 1 is an exact match, 2 a prefix match and 3 a contains match. For example,
		' criteria "des" with type 2 matches "DESIGN" but not "REDESIGN".
		Select Case searchTypeKey
			Case 1
				sql &= " = @criteria"
			Case 2
				sql &= " LIKE @criteria + '%'"
			Case 3
				sql &= " LIKE '%' + @criteria + '%'"
		End Select

		' The project-type filter applies only when both ProjectType and ProjectTypeKey are
		' non-zero.
		If OverrideBlank(item("ProjectType"), 0) <> 0 AndAlso OverrideBlank(item("ProjectTypeKey"), 0) <> 0 Then
			d.AddParameter("@projectTypeKey", item("ProjectTypeKey"))
			sql &= " AND ProjectTypeKey = @projectTypeKey"
		End If
		d.ExecNonQuery(CommandType.Text, sql, True)
		Dim record As Long = 0
		' The count is read from the temp table after the insert, and record stays 0 when no row
		' comes back.
		Dim countDataRow As DataRow = d.ExecuteDataRow(CommandType.Text, "SELECT COUNT(*) AS TaskCount FROM #TaskKeys")
		If d.Populated Then
			record = OverrideNull(countDataRow("TaskCount"), 0)
		End If
		data("count") = record

		d.RemoveParameters()
		d.AddParameter("@timelineSegmentKey", OverrideBlank(item("TimelineSegmentKey"), 0).ToString())
		' Joining tTask to #TaskKeys means exactly the counted tasks receive the segment key.
		sql = "UPDATE tTask SET TimelineSegmentKey = @timelineSegmentKey from tTask t (nolock) INNER JOIN #TaskKeys ON t.TaskKey = #TaskKeys.TaskKey"
		d.ExecNonQuery(CommandType.Text, sql, True)
		d.AutoCloseConnection = True
		Return Me.setResponse()
	End Function

#End Region

#Region "Column Sets"

	''' <summary>
	''' Builds a grid's column list. It reads ValueList from tAppSetting for the entity and session
	''' group, and appends one entry for each eligible custom field. It then returns the saved
	''' column sets, their security rows and the user's preference row.
	''' </summary>
	Public Function loadGridColSets(ByVal request As ASObject) As ASObject

		'init
		If Not initRequest(request) Then Return response
		packageSetup(data, , , , parms.Item("sessionGroup"))

		'CREATE TO GET LIST OF CUSTOM FIELDS AND ADD BACK IN THE customfieldGroups array to the structure 
		d.RemoveParameters()
		d.AddParameter("@SessionID", OverrideBlank(parms("entity")))
		d.AddParameter("@GroupID", OverrideBlank(parms("sessionGroup")))
		Dim sessionRow As DataRow = d.ExecuteDataRow(CommandType.Text,
		 "Select ValueList, CFEntity1, CFPrefix1 from tAppSetting Where SessionID = @SessionID AND GroupID = @GroupID")
		Dim columnList = CType(sessionRow("ValueList"), String)
		' Custom fields are added only when CFEntity1 is set. keyCheck skips any FieldDefKey
		' already seen.
		If OverrideNull(sessionRow("CFEntity1")).Length > 0 Then

			d.RemoveParameters()
			d.AddParameter("@Entity", sessionRow("CFEntity1"))
			d.AddParameter("@EntityKey", companyKey)
			Dim customFieldTable As DataTable = d.ExecuteDataTable("spCF_GetFieldDefs")
			Dim keyCheck As ASObject = New ASObject()
			Dim cfString As String = ""
			For Each customFieldRow As DataRow In customFieldTable.Rows
				If Not keyCheck.ContainsKey(customFieldRow("FieldDefKey")) Then
					keyCheck(customFieldRow("FieldDefKey")) = 1
					' And binds tighter than Or, so this reads (DisplayType < 11 And not 8) Or
					' DisplayType > 12. Display types 8, 11 and 12 are therefore left out.
					If customFieldRow("DisplayType") < 11 And customFieldRow("DisplayType") <> 8 Or customFieldRow("DisplayType") > 12 Then
						Dim fieldName As String = "CF_"
						If OverrideNull(sessionRow("CFPrefix1")).Length > 0 Then
							fieldName &= sessionRow("CFPrefix1") & "_"
						End If
						fieldName &= customFieldRow("FieldName")
						' Each field adds {id: "CF_prefix_Name", label: same}. For example, prefix
						' P and field Cost give CF_P_Cost. The block is inserted before every "]"
						' in ValueList, so with no "]" nothing is added.
						cfString &= ControlChars.CrLf & ",{id:  """ & fieldName & """, label:""" & fieldName & """}"
					End If
				End If
			Next
			If cfString.Length > 0 Then
				columnList = columnList.Replace("]", cfString & "]")
			End If
		End If

		data.Item("columns") = columnList


		d.RemoveParameters()
		' Parameters are not cleared between the two calls below, so the security procedure
		' receives the same @Entity and @EntityKey.
		d.AddParameter("@Entity", parms.Item("entity"))
		d.AddParameter("@EntityKey", companyKey)
		addTable(d.ExecuteDataTable("sptGridColSetGet"), "list")
		addTable(d.ExecuteDataTable("sptGridColSetSecurityGet"), "security")

		'check/get user's default
		data("preference") = u.getASObjectFromDataRow(f.GetPreferenceRow(companyKey))

		Return setResponse()

	End Function

	''' <summary>
	''' Returns the company's active security groups that are not already listed in
	''' existingSecurityGroups. Existing keys are stored as "sg" plus the key in a Hashtable for
	''' lookup; for example, key 7 becomes "sg7" and a blank key becomes "sg0". The result goes into
	''' response("SecurityGroups"), not data.
	''' </summary>
	Public Function getAvailableSecurityList(ByVal request As ASObject) As ASObject
		If Not initRequest(request) Then Return response
		Dim existingSecurityGroups As Array = CType(parms("existingSecurityGroups"), Array)
		Dim existingSecurityGroupKeys As Hashtable = New Hashtable()
		Dim itemKey As String
		For Each item As ASObject In existingSecurityGroups
			itemKey = "sg" & OverrideBlank(item("SecurityGroupKey"), 0)
			If Not existingSecurityGroupKeys.Contains(itemKey) Then
				existingSecurityGroupKeys.Add(itemKey, True)
			End If
		Next
		d.RemoveParameters()
		d.AddParameter("@CompanyKey", companyKey)
		d.AddParameter("@Active", 1)
		Dim allSecurityGroups As Array = getArrayFromDataTable(d.ExecuteDataTable("sptSecurityGroupGetCompanyList"))
		Dim securityGroupsAL As New Collections.ArrayList()
		Dim group As ASObject
		For Each item As ASObject In allSecurityGroups
			If Not existingSecurityGroupKeys.Contains("sg" & OverrideBlank(item("SecurityGroupKey"), 0)) Then
				group = New ASObject()
				group("SecurityGroupKey") = OverrideBlank(item("SecurityGroupKey"), 0)
				group("GroupName") = OverrideBlank(item("GroupName"))
				securityGroupsAL.Add(group)
			End If
		Next
		response("SecurityGroups") = securityGroupsAL.ToArray()
		Return setResponse()
	End Function

	''' <summary>
	''' Inserts one sptGridColSetSecurityInsert row for each group in parms("groups") against the
	''' given column set.
	''' </summary>
	Public Function addSecurityAccess(ByVal request As ASObject) As ASObject
		If Not initRequest(request) Then Return response
		Dim groups As Array = CType(parms("groups"), Array)

		Dim gridColSetKey As Long = CType(parms("gridColSetKey"), Long)
		For Each item As ASObject In groups
			d.RemoveParameters()
			d.AddParameter("@GridColSetKey", gridColSetKey)
			d.AddParameter("@SecurityGroupKey", item("SecurityGroupKey"))
			d.ExecNonQuery("sptGridColSetSecurityInsert")
		Next
		Return setResponse()
	End Function

	''' <summary>
	''' Removes one group's access to one column set, with both keys taken from parms.
	''' </summary>
	Public Function deleteSecurityAccess(ByVal request As ASObject) As ASObject
		If Not initRequest(request) Then Return response
		d.RemoveParameters()
		d.AddParameter("@GridColSetKey", parms("gridColSetKey"))
		d.AddParameter("@SecurityGroupKey", parms("securityGroupKey"))
		d.ExecNonQuery("sptGridColSetSecurityDelete")
		Return setResponse()
	End Function

	''' <summary>
	''' Creates a column set by calling sptGridColSetUpdate with a null key. The returned row is
	''' sent as data("newItem"), and its GridColSetKey is used to attach security. If a groups
	''' parameter is present, each listed group is inserted. Without it, a single call passes
	''' SecurityGroupKey 0 plus CompanyKey, and its result is returned as "groups".
	''' </summary>
	Public Function addColumnSet(ByVal request As ASObject) As ASObject

		If Not initRequest(request) Then Return response

		If Not checkAccess("", 0, "adminsetup_globaloptionslists") Then
			Return setResponseAccessDenied()
		End If

		d.RemoveParameters()
		d.AddParameter("@GridColSetKey", DBNull.Value)
		d.AddParameter("@CompanyKey", companyKey)
		d.AddParameter("@Entity", (parms("entity")))
		d.AddParameter("@EntityKey", companyKey)
		d.AddParameter("@SetName", (parms("setName")))
		d.AddParameter("@Columns", DBValue(parms("fields")))
		d.AddParameter("@LockedCols", OverrideBlank(parms("lockedCols"), 0))
		data("newItem") = d.ExecuteASObject("sptGridColSetUpdate")
		Dim newgridColSetKey As Long = CType(data("newItem")("GridColSetKey"), Long)
		If parms.ContainsKey("groups") Then
			Dim groups As Array = CType(parms("groups"), Array)
			For Each item As ASObject In groups
				d.RemoveParameters()
				d.AddParameter("@GridColSetKey", newgridColSetKey)
				d.AddParameter("@SecurityGroupKey", item("SecurityGroupKey"))
				d.ExecNonQuery("sptGridColSetSecurityInsert")
			Next
		Else
			d.RemoveParameters()
			d.AddParameter("@GridColSetKey", newgridColSetKey)
			d.AddParameter("@SecurityGroupKey", 0)
			d.AddParameter("@CompanyKey", companyKey)
			addTable(d.ExecuteDataTable("sptGridColSetSecurityInsert"), "groups")
		End If
		Return setResponse()
	End Function

	''' <summary>
	''' Uses the same procedure as addColumnSet but passes the client's GridColSetKey. Security rows
	''' are not touched, and fields are passed without DBValue.
	''' </summary>
	Public Function updateColumnSet(ByVal request As ASObject) As ASObject

		If Not initRequest(request) Then Return response

		If Not checkAccess("", 0, "adminsetup_globaloptionslists") Then
			Return setResponseAccessDenied()
		End If

		d.RemoveParameters()
		d.AddParameter("@GridColSetKey", parms("GridColSetKey"))
		d.AddParameter("@CompanyKey", companyKey)
		d.AddParameter("@Entity", parms("entity"))
		d.AddParameter("@EntityKey", companyKey)
		d.AddParameter("@SetName", parms("setName"))
		d.AddParameter("@Columns", (parms("fields")))
		d.AddParameter("@LockedCols", OverrideBlank(parms("lockedCols"), 0))
		data("newItem") = d.ExecuteASObject("sptGridColSetUpdate")
		Return setResponse()
	End Function

	''' <summary>
	''' Deletes a column set by key after the same access check used by add and update.
	''' </summary>
	Public Function deleteColumnSet(ByVal request As ASObject) As ASObject
		If Not initRequest(request) Then Return response

		If Not checkAccess("", 0, "adminsetup_globaloptionslists") Then
			Return setResponseAccessDenied()
		End If

		d.RemoveParameters()
		d.AddParameter("@GridColSetKey", parms("GridColSetKey"))
		d.ExecNonQuery("sptGridColSetDelete")
		Return setResponse()

	End Function

#End Region

End Class
End Namespace
