' Serves a project diary to remote callers that send and receive ASObject requests: it lists diary
' entries, returns one entry's details, its replies and its email recipients, saves notes and
' replies, sends notifications and handles subscriptions. Each public function first calls
' initRequest and returns the bare response if that fails. It then loads parameters onto the
' shared dal object, runs stored procedures or text SQL, and attaches the result tables with
' addTable before calling setResponse. The update function keeps the connection open so the
' temporary tables #links and #UserKeys still exist when its later stored procedure calls run. The
' getUserNames function turns recipient rows into the comma-separated names used by several
' readers.
Imports System.Web.HttpUtility
Imports System.Data.SqlClient
Imports com.TheSilentGroup.Fluorine
Imports System.Web.Mail
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Globals.DateUtils

Namespace Project

Partial Public Class Diary
	Inherits sales.Activity

	''' <summary>
	''' Gives "Diary" to any code that reads activityEntity on this class.
	''' </summary>
	Protected Overrides ReadOnly Property activityEntity() As String
		Get
			Return "Diary"
		End Get
	End Property

	Public Function getDiaryHistory(ByVal request As ASObject) As ASObject
		''*****************************************************
		''	Retrieves given entity history
		''*****************************************************

		If Not initRequest(request, True) Then Return response

		Dim dsDiary As DataSet
		Dim drDiary As DataRow
		' An ActivityKey of 0 means no single activity was asked for; the check near the end uses
		' it to decide whether the meetings table is returned.
		Dim activityKey As Long = OverrideBlank(parms("ActivityKey"), 0)

		' The dal object is shared across calls, so parameters left by earlier commands are
		' cleared before this procedure's list is built.
		dal.RemoveParameters()

		dal.AddParameter("@CompanyKey", companyKey)
		dal.AddParameter("@Entity", parms("Entity"))
		dal.AddParameter("@EntityKey", parms("EntityKey"))
		dal.AddParameter("@StartDate", SqlDbType.SmallDateTime, DBValue(parms("StartDate")))
		dal.AddParameter("@EndDate", SqlDbType.SmallDateTime, DBValue(parms("EndDate")))

		' A client or vendor login asks the procedure for VisibleToClient 1; any other caller
		' sends 0.
		If OverrideBlank(parms("ClientVendorLogin"), False) = True Then
			dal.AddParameter("@VisibleToClient", SqlDbType.TinyInt, 1)
		Else
			dal.AddParameter("@VisibleToClient", SqlDbType.TinyInt, 0)
		End If

		' The user filter is applied only for a positive key; otherwise DBNull is sent.
		If OverrideBlank(parms("UserKey"), 0) > 0 Then
			dal.AddParameter("@UserKey", DBValue(parms("UserKey")))
		Else
			dal.AddParameter("@UserKey", DBNull.Value)
		End If
		' The caller's own key goes in separately from the optional UserKey filter above.
		dal.AddParameter("@SubscribedUserKey", userKey)
		dal.AddParameter("@ActivityKey", DBValue(activityKey, 0))
		dsDiary = dal.ExecuteDataset("sptActivityGetDiary")

		' The column is added before the loop so each row can be given its recipient names.
		dsDiary.Tables(0).Columns.Add("EmailRecipients", GetType(String))

		' One extra query runs per diary row, so 20 entries cost 21 procedure calls in all.
		For Each drDiary In dsDiary.Tables(0).Rows
			dal.RemoveParameters()
			dal.AddParameter("ActivityKey", drDiary("ActivityKey"))

			Dim dtEmailTo As DataTable = dal.ExecuteDataTable("sptActivityGetDetailDiaryEmails")
			Dim strEmailNames As String = getUserNames(dtEmailTo)

			' BeginEdit and EndEdit wrap the change to the row.
			drDiary.BeginEdit()
			drDiary("EmailRecipients") = strEmailNames
			drDiary.EndEdit()
		Next

		addTable(dsDiary.Tables(0), "activities")
		' The second result table is returned as meetings only when no specific activity was
		' requested.
		If activityKey = 0 Then addTable(dsDiary.Tables(1), "meetings")

		setEndTime()

		Return response
	End Function

	Public Function getDetails(ByVal request As ASObject) As ASObject
		''*****************************************************
		''	Retrieves diary detail for given ActivityKey and ProjectKey
		''*****************************************************
		If Not initRequest(request, True) Then Return response

		Dim cf As New Framework.CustomFields
		Dim ds As DataSet
		Dim rootActivityKey As Long = 0
		Dim activityKey As Long = OverrideBlank(parms.Item("ActivityKey"), 0)
		Dim clientVendorLogin As Integer = OverrideBlank(parms.Item("ClientVendorLogin"), 0)

		dal.RemoveParameters()
		dal.AddParameter("@ActivityKey", OverrideBlank(parms("ActivityKey"), 0))
		dal.AddParameter("@ProjectKey", OverrideBlank(parms("ProjectKey"), 0))
		dal.AddParameter("@UserKey", userKey)

		ds = dal.ExecuteDataset("sptActivityGetDiaryDetail")
		' When the procedure returns no DataSet, only the custom field data is filled in, using an
		' empty table.
		If Not ds Is Nothing Then
			' Any error while reading RootActivityKey is ignored, leaving it 0; the replies lookup
			' below then uses 0 as the root.
			Try
				Dim dv As DataView = ds.Tables(0).DefaultView
				If dv.Count > 0 Then
					rootActivityKey = OverrideNull(dv(0)("RootActivityKey"), 0)
				End If
			Catch ex As Exception
			End Try

			' The seven result tables are mapped by position, so the procedure's result order must
			' match these names exactly.
			addTable(ds.Tables(0), "activity")
			addTable(ds.Tables(1), "attachments")
			addTable(ds.Tables(2), "emailTo")
			addTable(ds.Tables(3), "employees")
			addTable(ds.Tables(4), "clientContacts")
			addTable(ds.Tables(5), "team")
			addTable(ds.Tables(6), "links")
			' Replies are fetched only for an existing activity; that query leaves out the root
			' and this activity itself.
			If activityKey > 0 Then addTable(getOtherReplies(rootActivityKey, activityKey, clientVendorLogin), "replies")
			cf.getData(data, "Activity", ds.Tables(0), "ActivityKey", , companyKey)
		Else
			cf.getData(data, "Activity", New DataTable, "ActivityKey", , companyKey)
		End If

		' Without a DataSet the empty table gives an EmailToNames value of "".
		Dim dtEmailTo As New DataTable
		If Not ds Is Nothing Then dtEmailTo = ds.Tables(2)
		Dim strEmailToNames As String = getUserNames(dtEmailTo)
		response("EmailToNames") = strEmailToNames

		Return setResponse()
	End Function

	Public Function getEmailToNames(ByVal request As ASObject) As ASObject
		''*****************************************************
		''	Retrieves a name list of the email recipients of given activity
		''*****************************************************
		If Not initRequest(request, True) Then Return response

		' The key goes through CLng before it is joined into the text, so only a number reaches
		' the WHERE clause.
		Dim sql As String = _
			"SELECT ae.*, v.UserName, ISNULL(v.ClientVendorLogin, 0) AS ClientVendorLogin " & _
			"FROM	tActivityEmail ae (nolock) INNER JOIN vUserName v (nolock) ON ae.UserKey = v.UserKey " & _
			"WHERE	ActivityKey = " & CLng(OverrideBlank(parms("ActivityKey"), 0))
		Dim dt As DataTable = dal.ExecuteDataTable(CommandType.Text, sql)
		If Not dt Is Nothing Then
			response("EmailToNames") = getUserNames(dt)
		End If
		Return setResponse()

	End Function

	''' <summary>
	''' Returns the other rows under the same root, leaving out both the root and the given
	''' activity, oldest update first. Example: root 10, current 12, rows 10, 11, 12 and 13 give
	''' rows 11 and 13.
	''' </summary>
	Private Function getOtherReplies(ByVal RootActivityKey As Long, ByVal ActivityKey As Long, ByVal clientVendorLogin As Integer) As DataTable
		Dim strSubSQL As String = ""
		Dim visibleToClient As Integer

		' The login flag becomes the lowest VisibleToClient value a row must have.
		If OverrideBlank(clientVendorLogin, False) = True Then
			visibleToClient = 1
		Else
			visibleToClient = 0
		End If

		' The text query takes no parameters, but the list is cleared so none are left over from
		' an earlier command.
		dal.RemoveParameters()

		strSubSQL = "select a.* "
		strSubSQL = strSubSQL & "  ,isnull(uadd.FirstName + ' ', '') + isnull(uadd.LastName, '') as AddedByUserName"
		strSubSQL = strSubSQL & " from   tActivity a (nolock)"
		strSubSQL = strSubSQL & " left outer join tUser uadd (nolock) on a.AddedByKey = uadd.UserKey"

		strSubSQL = strSubSQL & " where  RootActivityKey = " & RootActivityKey
		strSubSQL = strSubSQL & " and    ActivityKey <> " & RootActivityKey
		strSubSQL = strSubSQL & " and    ActivityKey <> " & ActivityKey

		' With visibleToClient 0 every row passes, because ISNULL turns a null flag into 0. With
		' 1, only rows flagged 1 or higher are returned.
		strSubSQL = strSubSQL & " and ISNULL(a.VisibleToClient, 0) >= " & visibleToClient

		strSubSQL = strSubSQL & " order by a.DateUpdated"
		Return dal.ExecuteDataTable(CommandType.Text, strSubSQL)
	End Function

	Public Function getOtherReplies(ByVal request As ASObject) As ASObject
		''*****************************************************
		''	Retrieves replies to given root activity
		''*****************************************************

		If Not initRequest(request, True) Then Return response

		' Wraps the private overload for remote callers, with missing keys and login flag
		' defaulting to 0.
		Dim replies As DataTable = getOtherReplies(OverrideBlank(parms("RootActivityKey"), 0), OverrideBlank(parms("ActivityKey"), 0), CInt(OverrideBlank(parms("ClientVendorLogin"), 0)))
		addTable(replies, "replies")
		Return setResponse()
	End Function

	Public Function getEmailToList(ByVal request As ASObject) As ASObject
		If Not initRequest(request, True) Then Return response

		dal.RemoveParameters()
		dal.AddParameter("@ProjectKey", OverrideBlank(parms("ProjectKey"), 0))
		dal.AddParameter("@CompanyKey", companyKey)
		Dim ds As DataSet = dal.ExecuteDataset("sptActivityGetDiaryEmailList")

		' Only groups with rows are added, in a fixed order. If the second table is empty, the
		' list holds just Project Team and Client Contacts.
		Dim list As New ArrayList
		If Not ds Is Nothing Then
			If ds.Tables(0).Rows.Count > 0 Then
				Dim o1 As New ASObject
				o1("label") = "Project Team"
				o1("items") = ds.Tables(0)
				list.Add(o1)
			End If
			If ds.Tables(1).Rows.Count > 0 Then
				Dim o2 As New ASObject
				o2("label") = "Other Employees"
				o2("items") = ds.Tables(1)
				list.Add(o2)
			End If
			If ds.Tables(2).Rows.Count > 0 Then
				Dim o2 As New ASObject
				o2("label") = "Client Contacts"
				o2("items") = ds.Tables(2)
				list.Add(o2)
			End If
		End If
		' When no DataSet comes back, an empty list is still set.
		data("list") = list

		Return setResponse()
	End Function

	''*****************************************************	
	''
	''  Returns list of user names as string from a collection of tActivityEmail/tActivityDiaryEmail records 
	''
	''*****************************************************
	Protected Function getUserNames(ByRef dtEmailTo As DataTable) As String
		' Names are joined with ", " and a null UserName counts as "". A null in the first row
		' leaves the string empty, so null then "Bob" gives "Bob", while "Ann", null, "Bob" gives
		' "Ann, , Bob".
		Dim strEmailToNames As String = ""
		Dim dr As DataRow

		If dtEmailTo Is Nothing Then Return strEmailToNames

		For Each dr In dtEmailTo.Rows
			If Len(strEmailToNames) = 0 Then
				strEmailToNames = OverrideNull(dr("UserName"), "")
			Else
				strEmailToNames = strEmailToNames + ", " + OverrideNull(dr("UserName"), "")
			End If
		Next
		Return strEmailToNames
	End Function

	Public Overrides Function update(ByVal request As ASObject) As ASObject
		If Not initRequest(request, True) Then Return response

		Dim aData As ASObject = parms.Item("data")
		Dim projectKey As Long = OverrideBlank(aData("ProjectKey"), 0)
		Dim taskKey As Long = OverrideBlank(aData("TaskKey"), 0)
		Dim aEmailToKeys As Array = parms.Item("emailTo")
		Dim aLinks As Array = parms.Item("links")
		Dim fn As New Functions
		Dim dbs As New DBSession
		dbs.Load("user", userKey)

		Dim sql As String = ""
		Dim i As Integer
		' The project row supplies ProjectNumber for the event log below.
		Dim dr As DataRow = fn.GetProjectRow(projectKey)

		' The connection stays open across the next commands because SQL Server temporary tables
		' last only as long as the session that created them.
		dal.AutoCloseConnection = False

		sql = "CREATE TABLE #links " : sql += "(Entity varchar(50) NULL, EntityKey int NULL, UpdateFlag int NULL, " : sql += "WebDavPath varchar(2000) NULL, WebDavFileName varchar(500) NULL)"
		dal.RemoveParameters()
		dal.ExecNonQuery(CommandType.Text, sql, True)

		' Links whose EntityKey is not positive are skipped; a missing Entity defaults to
		' "tProject".
		For i = 0 To aLinks.Length - 1
			Dim oLink As ASObject = aLinks(i)
			Dim entityKey As Long = OverrideBlank(oLink("EntityKey"), 0)
			Dim entity As String = OverrideBlank(oLink("Entity"), "tProject")
			If entityKey > 0 Then
				dal.RemoveParameters()
				dal.AddParameter("@Entity", entity)
				dal.AddParameter("@EntityKey", entityKey)
				dal.AddParameter("@WebDavPath", OverrideBlank(oLink("WebDavFilePath")))
				dal.AddParameter("@WebDavFileName", OverrideBlank(oLink("WebDavFileName")))
				sql = "INSERT #links (Entity, EntityKey, WebDavPath, WebDavFileName) VALUES (@Entity, @EntityKey, @WebDavPath, @WebDavFileName)"
				dal.ExecNonQuery(CommandType.Text, sql, True)
			End If
		Next

		dal.RemoveParameters()
		' An ActivityKey of 0 asks the procedure to add a new diary note, and its key is read back
		' from ReturnValue.
		dal.AddParameter("@ActivityKey", OverrideBlank(aData("ActivityKey"), 0))
		dal.AddParameter("@CompanyKey", companyKey)
		dal.AddParameter("@UserKey", userKey)
		dal.AddParameter("@ProjectKey", projectKey)
		dal.AddParameter("@TaskKey", DBValue(taskKey, 0))
		dal.AddParameter("@ActivityTypeKey", OverrideBlank(aData("ActivityTypeKey"), 0))
		dal.AddParameter("@VisibleToClient", OverrideBlank(aData("VisibleToClient"), 0))
		dal.AddParameter("@Subject", DBValue(OverrideBlank(aData("Subject"))))
		dal.AddParameter("@Notes", DBValue(OverrideBlank(aData("Notes"))))
		dal.AddParameter("@RootActivityKey", OverrideBlank(aData("RootActivityKey"), 0))
		dal.ExecNonQuery("sptActivityUpdateDiary")
		Dim ActivityKey As Long = dal.ReturnValue
		response("ActivityKey") = ActivityKey

		' Only newly added notes are logged; edits are not.
		If OverrideBlank(aData("ActivityKey"), 0) = 0 Then
			fn.LogEvent(userKey, "Activity", ActivityKey, "Diary Added", projectKey, "Diary Note " & OverrideBlank(aData("Subject")) & " was added", OverrideBlank(dr("ProjectNumber"), ""))
		End If

		' IsClient is left null; only UserKey is filled below.
		sql = "CREATE TABLE #UserKeys " : sql += "(UserKey int NULL, IsClient int NULL)"
		dal.RemoveParameters()
		dal.ExecNonQuery(CommandType.Text, sql, True)

		' Recipients whose UserKey is not positive are skipped.
		For i = 0 To aEmailToKeys.Length - 1
			Dim oEmailKey As ASObject = aEmailToKeys(i)
			Dim emailUserKey As Long = OverrideBlank(oEmailKey("UserKey"), 0)
			If emailUserKey > 0 Then
				sql = "INSERT #UserKeys (UserKey) VALUES (" & emailUserKey & ")"
				dal.ExecNonQuery(CommandType.Text, sql, True)
			End If
		Next

		dal.RemoveParameters()
		dal.AddParameter("@ActivityKey", ActivityKey)
		' This procedure runs on the same open connection after #UserKeys has been filled.
		dal.ExecNonQuery("sptActivityEmailUpdateFromDiary")

		' Automatic closing is switched back on once the temporary tables are no longer needed.
		dal.AutoCloseConnection = True

		Dim cf As New Framework.CustomFields
		If Not parms("cfData") Is Nothing Then
			cf.saveDataInit(dal, parms("cfData"))
			' Maps the key the client sent, which is 0 for a new note, to the key just saved, so
			' the custom field values attach to the right activity.
			cf.setNewEntityKey(parms("data")("ActivityKey"), ActivityKey)
			cf.saveData()
			cf.saveDataComplete("Activity", "tActivity", "ActivityKey", response)
		End If

		Return setResponse()
	End Function

	Public Function updateReply(ByVal request As ASObject) As ASObject
		''*****************************************************
		''	Add/Update a diary reply
		''*****************************************************

		If Not initRequest(request, True) Then Return response

		Dim replyData As ASObject = parms("data")

		Dim strSQL As String = ""
		Dim ActivityKey As Long = OverrideBlank(replyData("ActivityKey"), 0)

		Dim fn As New Functions
		Dim dbs As New DBSession
		dbs.Load("user", userKey)

		Dim drRoot As DataRow
		' The parent row is loaded only for a positive ParentActivityKey; the logging of a new
		' reply reads ProjectKey, Subject and ProjectNumber from it.
		If OverrideBlank(replyData("ParentActivityKey"), 0) > 0 Then
			drRoot = fn.GetActivityRow(OverrideBlank(replyData("ParentActivityKey"), 0))
		End If

		' A key of 0 adds a reply under the parent; any other key edits that reply's notes.
		If ActivityKey = 0 Then
			dal.RemoveParameters()
			dal.AddParameter("@ParentActivityKey", OverrideBlank(replyData("ParentActivityKey"), 0))
			dal.AddParameter("@UserKey", userKey)
			dal.AddParameter("@Notes", DBValue(replyData("Notes")))
			dal.ExecNonQuery("sptActivityReply")
			ActivityKey = dal.ReturnValue
			' A negative ReturnValue means the parent was not found. The error is logged and
			' appended, and the response is returned without an ActivityKey.
			If ActivityKey < 0 Then
				logError("Error duing Diary reply. Unable to find parent. ParentActivityKey = " & OverrideBlank(replyData("ParentActivityKey"), 0))
				appendError("Error duing Diary reply. Unable to find parent. ParentActivityKey = " & OverrideBlank(replyData("ParentActivityKey"), 0), "row")
				Return setResponse()
			End If
			fn.LogEvent(userKey, "Activity", ActivityKey, "Diary Reply Added", CLng(drRoot("ProjectKey")), "Diary Reply was added to diary note " & OverrideBlank(drRoot("Subject")), OverrideBlank(drRoot("ProjectNumber"), ""))
		Else
			dal.RemoveParameters()
			dal.AddParameter("@ActivityKey", ActivityKey)
			dal.AddParameter("@UserKey", userKey)
			dal.AddParameter("@Notes", DBValue(replyData("Notes")))
			dal.ExecNonQuery("sptActivityUpdateReply")
		End If

		response("ActivityKey") = ActivityKey
		Return setResponse()

	End Function

	Public Function sendDiaryEmailNotification(ByVal request As ASObject) As ASObject
		Dim ASOBJ As ASObject

		If Not initRequest(request, True) Then
			Return response
		Else
			Dim activityKey As Long = OverrideNull(parms("ActivityKey"), 0)
			' Access to the activity is checked before any notification is sent.
			If Not checkAccess("tActivity", activityKey) Then Return setResponseAccessDenied()
			' With no Action given, "update" is used.
			Dim Action As String = OverrideNull(parms("Action"), "update")
			Dim newMsg As String = ""
			Dim newEmailData As DataTable = Nothing

			' The message text starts empty and the email data starts as Nothing.
			sendEmailNotification(activityKey, Action, newMsg, newEmailData)

			ASOBJ = setResponse()
			Return ASOBJ
		End If
	End Function

	Public Function subscribeDiary(ByVal request As ASObject) As ASObject
		''*****************************************************
		'' Subscribe to Diary
		''*****************************************************
		If Not initRequest(request, True) Then Return response
		If Not checkAccess("tActivity", OverrideBlank(parms("activityKey"), 0)) Then Return setResponseAccessDenied()

		dal.RemoveParameters()
		dal.AddParameter("@ActivityKey", OverrideBlank(parms("activityKey"), 0))
		' A userKey in the request takes the place of the caller's key, so one caller can
		' subscribe or unsubscribe another user. Without it the caller's own key is used.
		dal.AddParameter("@UserKey", OverrideBlank(parms("userKey"), userKey))
		' The default of 0 for unsubscribe is passed to the procedure when the request leaves it
		' out.
		dal.AddParameter("@Unsubscribe", OverrideBlank(parms("unsubscribe"), 0))
		dal.ExecNonQuery("sptActivitySubscribeDiary")

		Return setResponse()

	End Function

End Class

End Namespace
