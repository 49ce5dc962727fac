' Serves remote requests that load, list, save and delete record folders for companies, contacts,
' leads, opportunities and activities. Each public method first calls initRequest, maps the
' request's entity to a right and a preference, denies access when the caller lacks that right,
' and runs packageSetup only while the client has not flagged "loaded". Results go into the shared
' data object through addTable or data.Add and are returned by setResponse. Before an existing
' folder is written or deleted, folderInEntity confirms that it belongs to the caller's company
' and entity. Every database call goes through the one SQL object, so each query clears its
' parameters before adding new ones.
Imports System.Web
Imports System.Data
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.RemoteObjectHandler
Imports GALTEVIO.Framework.Functions
Imports com.TheSilentGroup.Fluorine
Imports WJAPP.Framework
Imports WJAPP.Framework.Functions
Imports WJAPP.Framework.Constants
Imports nsoftware.IPWorksSSL
Imports WJAPP.Modules.CM
Imports System.Web.Script.Serialization
Imports System.Security.Cryptography

Namespace WJAPP.Modules.Admin

	Public Class Folders

		Inherits GALTEVIO.Framework.RemoteObjectHandler

		''' <summary>
		''' Prepares the form for a new folder. It sends an empty tCMFolder object and the company's
		''' security groups. sptCMFolderGet is reused for the groups, and its folder table is
		''' ignored. A missing CMFolderKey is sent to it as 0.
		''' </summary>
		Public Function loadAddFolder(ByVal request As ASObject) As ASObject

			If Not initRequest(request, True) Then Return response

			Dim rightID As String = ""
			Dim prefID As String = ""
			Dim entity As String = ""
			' The entity defaults to tUser. The chain below picks the right and preference for it.
			' An entity outside these five leaves rightID blank, so the result then rests on
			' hasRight("").
			entity = OverrideBlank(parms("entity"), "tUser")
			If entity = "tCompany" Then

				rightID = "foldersCompanies"
				prefID = "UseCompanyFolders"

			ElseIf entity = "tUser" Then

				rightID = "foldersContacts"
				prefID = "UseContactFolders"

			ElseIf entity = "tUserLead" Then

				rightID = "foldersLeads"
				prefID = "UseLeadFolders"

			ElseIf entity = "tLead" Then

				rightID = "foldersOpp"
				prefID = "UseOppFolders"

			ElseIf entity = "tActivity" Then

				rightID = "foldersActivities"
				prefID = "UseActivityFolders"

			End If

			If Not hasRight(rightID) Then Return setResponseAccessDenied()

			' The client sets "loaded" after its first call. Later calls skip packageSetup, so the
			' rights list and the preference are not sent again.
			If Not loaded("loaded") Then
				packageSetup(data, "", "useContacts,addContacts,viewOtherContacts,foldersContacts,foldersCompanies,foldersLeads,foldersOpp,foldersActivities,moveFoldersContacts", prefID)
			End If

			' The client receives a blank folder to fill in. Only a later updateFolder call with
			' CMFolderKey 0 creates the row.
			data("tCMFolder") = New ASObject

			SQL.RemoveParameters()
			SQL.AddParameter("@CMFolderKey", OverrideBlank(parms("CMFolderKey"), 0, ""))
			SQL.AddParameter("@CompanyKey", companyKey)
			Dim ds As DataSet = SQL.ExecuteDataset("sptCMFolderGet")

			' The second result table holds the security groups. The first table, the folder row,
			' is only needed by getFolder.
			addTable(ds.Tables(1), "tSecurityGroup")

			Return setResponse()

		End Function

		''' <summary>
		''' Returns the folder list for one entity. The list is built by LookupUtils.initLoadTable
		''' from the lookup name chosen for that entity.
		''' </summary>
		Public Function getList(ByVal request As ASObject) As ASObject

			If Not initRequest(request, True) Then Return response

			Dim rightID As String = ""
			Dim prefID As String = ""
			Dim entity As String = ""
			Dim fromTable As String = ""

			entity = OverrideBlank(parms("entity"), "tUser")

			If entity = "tCompany" Then

				rightID = "foldersCompanies"
				prefID = "UseCompanyFolders"
				' This is the lookup name later passed to initLoadTable. For example, tCompany
				' maps to tCMFolderCompany, and an unknown entity leaves the name blank.
				fromTable = "tCMFolderCompany"

			ElseIf entity = "tUser" Then

				rightID = "foldersContacts"
				prefID = "UseContactFolders"
				fromTable = "tCMFolderContact"

			ElseIf entity = "tUserLead" Then

				rightID = "foldersLeads"
				prefID = "UseLeadFolders"
				fromTable = "tCMFolderLead"

			ElseIf entity = "tLead" Then

				rightID = "foldersOpp"
				prefID = "UseOppFolders"
				fromTable = "tCMFolderOpportunity"

			ElseIf entity = "tActivity" Then

				rightID = "foldersActivities"
				prefID = "UseActivityFolders"
				fromTable = "tCMFolderActivity"

			End If

			If Not hasRight(rightID) Then Return setResponseAccessDenied()

			If Not loaded("loaded") Then
				packageSetup(data, "", "useContacts,addContacts,viewOtherContacts,foldersContacts,foldersCompanies,foldersLeads,foldersOpp,foldersActivities,moveFoldersContacts", prefID)
			End If

			' dt is not declared in this method, so this table is stored in a member shared with
			' the handler.
			dt = LookupUtils.initLoadTable(fromTable, userKey, companyKey, Nothing)
			addTable(dt, "folderList", "")

			Return setResponse()

		End Function

		''' <summary>
		''' Loads one folder for editing. It combines the folder row and security groups from
		''' sptCMFolderGet with the same folder list that getList returns.
		''' </summary>
		Public Function getFolder(ByVal request As ASObject) As ASObject

			If Not initRequest(request, True) Then Return response

			Dim rightID As String = ""
			Dim prefID As String = ""
			Dim entity As String = ""
			Dim fromTable As String = ""

			entity = OverrideBlank(parms("entity"), "tUser")

			If entity = "tCompany" Then

				rightID = "foldersCompanies"
				prefID = "UseCompanyFolders"
				fromTable = "tCMFolderCompany"

			ElseIf entity = "tUser" Then

				rightID = "foldersContacts"
				prefID = "UseContactFolders"
				fromTable = "tCMFolderContact"

			ElseIf entity = "tUserLead" Then

				rightID = "foldersLeads"
				prefID = "UseLeadFolders"
				fromTable = "tCMFolderLead"

			ElseIf entity = "tLead" Then

				rightID = "foldersOpp"
				prefID = "UseOppFolders"
				fromTable = "tCMFolderOpportunity"

			ElseIf entity = "tActivity" Then

				rightID = "foldersActivities"
				prefID = "UseActivityFolders"
				fromTable = "tCMFolderActivity"

			End If

			If Not hasRight(rightID) Then Return setResponseAccessDenied()

			If Not loaded("loaded") Then
				packageSetup(data, "", "useContacts,addContacts,viewOtherContacts,foldersContacts,foldersCompanies,foldersLeads,foldersOpp,foldersActivities,moveFoldersContacts", prefID)
			End If

			SQL.RemoveParameters()
			SQL.AddParameter("@CMFolderKey", OverrideBlank(parms("CMFolderKey"), 0, ""))
			SQL.AddParameter("@CompanyKey", companyKey)
			Dim ds As DataSet = SQL.ExecuteDataset("sptCMFolderGet")

			' The result tables are read by position: table 0 is the folder and table 1 is its
			' security groups. Changing the order of the procedure's selects would swap what the
			' client receives.
			addTable(ds.Tables(0), "tCMFolder")
			addTable(ds.Tables(1), "tSecurityGroup")

			dt = LookupUtils.initLoadTable(fromTable, userKey, companyKey, Nothing)
			addTable(dt, "folderList", "")

			Return setResponse()

		End Function

		''' <summary>
		''' Returns the company's folders of one entity together with the security groups, for a
		''' grid. It gets the right and preference from folderEntityRight, so an unknown entity is
		''' denied here instead of reaching hasRight with a blank right.
		''' </summary>
		Public Function getFolderGrid(ByVal request As ASObject) As ASObject

			If Not initRequest(request, True) Then Return response

			Dim entity As String = OverrideBlank(parms("entity"), "tUser")
			Dim right As String = ""
			Dim prefId As String = ""
			If Not folderEntityRight(entity, right, prefId) OrElse Not hasRight(right) Then
				Return setResponseAccessDenied()
			End If
			If Not loaded("loaded") Then
				packageSetup(data, "", "useContacts,addContacts,viewOtherContacts,foldersContacts,foldersCompanies,foldersLeads,foldersOpp,foldersActivities,moveFoldersContacts", prefId)
			End If

			SQL.RemoveParameters()
			SQL.AddParameter("@CompanyKey", companyKey)
			SQL.AddParameter("@Entity", entity)
			' sptCMFolderGetSecurityList is expected to return two tables, the folders first and
			' then the groups, and both are added by position.
			Dim ds As DataSet = SQL.ExecuteDataset("sptCMFolderGetSecurityList")

			addTable(ds.Tables(0), "folders")
			addTable(ds.Tables(1), "securityGroups")

			Return setResponse()

		End Function

		''' <summary>
		''' Fills right and pref through ByRef for the five known entities. For example, "tLead"
		''' gives foldersOpp and UseOppFolders. Any other value returns False and leaves both
		''' outputs unchanged.
		''' </summary>
		Private Function folderEntityRight(ByVal entity As String, ByRef right As String, ByRef pref As String) As Boolean

			Select Case entity
				Case "tCompany"
					right = "foldersCompanies"
					pref = "UseCompanyFolders"
				Case "tUser"
					right = "foldersContacts"
					pref = "UseContactFolders"
				Case "tUserLead"
					right = "foldersLeads"
					pref = "UseLeadFolders"
				Case "tLead"
					right = "foldersOpp"
					pref = "UseOppFolders"
				Case "tActivity"
					right = "foldersActivities"
					pref = "UseActivityFolders"
				Case Else
					Return False
			End Select

			Return True

		End Function

		''' <summary>
		''' Returns True only when a tCMFolder row has this key and the caller's company, whatever
		''' its entity. deleteFolder uses it to check the target folders for moved records. Both an
		''' empty result and Nothing give False.
		''' </summary>
		Private Function folderInCompany(ByVal cmFolderKey As Long) As Boolean
			SQL.RemoveParameters()
			SQL.AddParameter("@CMFolderKey", cmFolderKey)
			SQL.AddParameter("@CompanyKey", companyKey)
			Dim dtCompany As DataTable = SQL.ExecuteDataTable(CommandType.Text, "Select CMFolderKey From tCMFolder (nolock) Where CMFolderKey = @CMFolderKey And CompanyKey = @CompanyKey")
			Return (dtCompany IsNot Nothing AndAlso dtCompany.Rows.Count > 0)
		End Function

		''' <summary>
		''' Like folderInCompany, with the folder's Entity also required to match.
		''' </summary>
		Private Function folderInEntity(ByVal cmFolderKey As Long, ByVal entity As String) As Boolean
			' updateFolder and deleteFolder call this before touching an existing folder. A key
			' from another company, or a folder of a different type, makes it return False.
			SQL.RemoveParameters()
			SQL.AddParameter("@CMFolderKey", cmFolderKey)
			SQL.AddParameter("@CompanyKey", companyKey)
			SQL.AddParameter("@Entity", entity)
			Dim dtEntity As DataTable = SQL.ExecuteDataTable(CommandType.Text, "Select CMFolderKey From tCMFolder (nolock) Where CMFolderKey = @CMFolderKey And CompanyKey = @CompanyKey And Entity = @Entity")
			Return (dtEntity IsNot Nothing AndAlso dtEntity.Rows.Count > 0)
		End Function

		''' <summary>
		''' Saves a folder. A blank or 0 CMFolderKey inserts a new row, and any other key updates
		''' the row after folderInEntity confirms it. Afterwards the method may rewrite the folder's
		''' security-group rows using the key it obtained.
		''' </summary>
		Public Function updateFolder(ByVal request As ASObject) As ASObject

			If Not initRequest(request, True) Then Return response

			Dim cmFolderKey As Long
			Dim folder As ASObject = parms("folder")
			Dim rightID As String = ""
			Dim prefID As String = ""
			Dim entity As String = ""
			entity = OverrideBlank(parms("entity"), "tUser")
			If entity = "tCompany" Then

				rightID = "foldersCompanies"
				prefID = "UseCompanyFolders"

			ElseIf entity = "tUser" Then

				rightID = "foldersContacts"
				prefID = "UseContactFolders"

			ElseIf entity = "tUserLead" Then

				rightID = "foldersLeads"
				prefID = "UseLeadFolders"

			ElseIf entity = "tLead" Then

				rightID = "foldersOpp"
				prefID = "UseOppFolders"

			ElseIf entity = "tActivity" Then

				rightID = "foldersActivities"
				prefID = "UseActivityFolders"

			End If

			If Not hasRight(rightID) Then Return setResponseAccessDenied()

			If Not loaded("loaded") Then
				packageSetup(data, "", "useContacts,addContacts,viewOtherContacts,foldersContacts,foldersCompanies,foldersLeads,foldersOpp,moveFoldersContacts", prefID)
			End If

			Dim I As Integer

			' A negative GoogleSyncFolderKey means the sync folder must be created first, so its
			' key can be stored with the insert below. For example, -1 is replaced by
			' sptSyncFolderUpdate's return value, but only when SQL reports no errors; otherwise
			' the negative value stays.
			If OverrideBlank(folder("GoogleSyncFolderKey"), 0, "") < 0 Then

				SQL.RemoveParameters()
				' Here a blank UserKey falls back to the logged-in user, while the folder insert
				' and update below send 0 instead.
				SQL.AddParameter("@userKey", OverrideBlank(folder("UserKey"), userKey, ""))
				SQL.AddParameter("@companyKey", companyKey)
				SQL.AddParameter("@name", folder("GoogleSyncFolderName"))
				SQL.AddParameter("@entity", folder("Entity"))
				SQL.AddParameter("@folderID", folder("FolderID"))
				SQL.AddParameter("@syncApp", 1)
				Dim ds As DataSet = SQL.ExecuteDataset("sptSyncFolderUpdate")

				If SQL.ErrorCount = 0 Then
					folder("GoogleSyncFolderKey") = SQL.ReturnValue
				End If

			End If
			' Only a non-blank new password replaces GooglePassword, and it is encrypted first.
			' Only sptCMFolderInsert receives the Google fields; the update call does not send
			' them.
			If OverrideBlank(folder("NewGooglePassword")) <> "" Then
				folder("GooglePassword") = Encrypt(folder("NewGooglePassword"), True)
			End If
			' A new access code also clears the refresh token, so the insert stores the new code
			' with an empty token.
			If OverrideBlank(folder("NewGoogleAccessCode")) <> "" Then
				folder("GoogleAccessCode") = folder("NewGoogleAccessCode")
				folder("GoogleRefreshToken") = ""
			End If

			' Only new folders whose Section is "public calendars", compared in lower case, are
			' forced to block out attendees. Existing folders keep whatever value the client
			' sends.
			If OverrideBlank(folder("CMFolderKey"), 0, "") = 0 And OverrideBlank(folder("Section")).ToString.ToLower = "public calendars" Then
				folder("BlockoutAttendees") = 1
			End If

			' Insert and update take Entity from the request's entity parameter, not from the folder
			' object.
			If OverrideBlank(folder("CMFolderKey"), 0, "") = 0 Then

				SQL.RemoveParameters()
				SQL.AddParameter("@FolderName", folder("FolderName"))
				SQL.AddParameter("@ParentFolderKey", OverrideBlank(folder("ParentFolderKey"), 0, ""))
				SQL.AddParameter("@UserKey", OverrideBlank(folder("UserKey"), 0, ""))
				SQL.AddParameter("@CompanyKey", companyKey)
				SQL.AddParameter("@Entity", entity)
				SQL.AddParameter("@SyncFolderKey", DBValue(folder("SyncFolderKey"), 0))
				SQL.AddParameter("@SyncDirection", DBValue(folder("SyncDirection"), 0))
				SQL.AddParameter("@IncludeInSync", OverrideBlank(folder("IncludeInSync"), 0, ""))
				SQL.AddParameter("@LoggedUserKey", userKey)
				SQL.AddParameter("@BlockoutAttendees", OverrideBlank(folder("BlockoutAttendees"), 0, ""))
				SQL.AddParameter("@CalendarColor", OverrideBlank(folder("CalendarColor")))
				SQL.AddParameter("@GoogleUserID", DBValue(folder("GoogleUserID")))
				SQL.AddParameter("@GooglePassword", DBValue(folder("GooglePassword")))
				SQL.AddParameter("@GoogleSyncFolderKey", DBValue(folder("GoogleSyncFolderKey"), 0))
				SQL.AddParameter("@GoogleSyncDirection", DBValue(folder("GoogleSyncDirection"), 0))
				SQL.AddParameter("@GoogleAccessCode", OverrideBlank(folder("GoogleAccessCode")))
				SQL.AddParameter("@GoogleRefreshToken", OverrideBlank(folder("GoogleRefreshToken")))
				SQL.AddParameter("@GoogleCalDAVEnabled", OverrideBlank(folder("GoogleCalDAVEnabled"), 0, ""))
				' The new folder key comes back through the @oIdentity output. It is read once for
				' the security rows below and once more for addIdentity in the response.
				SQL.AddIdentity("@oIdentity")
				SQL.ExecNonQuery("sptCMFolderInsert")

				cmFolderKey = SQL.GetIdentity("@oIdentity")
				addIdentity(SQL.GetIdentity("@oIdentity"))

			Else

				' If folder isn't in Company or is of another entity then access denied
				If Not folderInEntity(folder("CMFolderKey"), entity) Then
					Return setResponseAccessDenied()
				End If

				SQL.RemoveParameters()
				SQL.AddParameter("@CMFolderKey", folder("CMFolderKey"))
				SQL.AddParameter("@FolderName", folder("FolderName"))
				SQL.AddParameter("@ParentFolderKey", OverrideBlank(folder("ParentFolderKey"), 0, ""))
				SQL.AddParameter("@UserKey", OverrideBlank(folder("UserKey"), 0, ""))
				SQL.AddParameter("@CompanyKey", companyKey)
				SQL.AddParameter("@Entity", entity)
				SQL.AddParameter("@SyncFolderKey", DBValue(folder("SyncFolderKey"), 0))
				SQL.AddParameter("@SyncDirection", DBValue(folder("SyncDirection"), 0))
				SQL.AddParameter("@IncludeInSync", OverrideBlank(folder("IncludeInSync"), 0, ""))
				SQL.AddParameter("@LoggedUserKey", userKey)
				SQL.AddParameter("@BlockoutAttendees", OverrideBlank(folder("BlockoutAttendees"), 0, ""))
				SQL.AddParameter("@CalendarColor", OverrideBlank(folder("CalendarColor")))
				SQL.ExecNonQuery("sptCMFolderUpdate")

				' The client's key is reused here because folderInEntity has already accepted it.
				cmFolderKey = folder("CMFolderKey")

			End If

			' The key of the saved folder, new or existing, is returned to the client.
			data.Add("CMFolderKey", cmFolderKey)

			' Security rows are rewritten when the folder has no UserKey or the client sets
			' saveSecurity. Both conditions are evaluated because Or does not short-circuit.
			If OverrideBlank(folder("UserKey"), 0, "") = 0 Or OverrideBlank(parms("saveSecurity"), False, "") Then

				Dim securityGroups As Array = parms("securityGroups")
				Dim securityGroup As ASObject

				SQL.RemoveParameters()
				SQL.AddParameter("@CompanyKey", companyKey)
				Dim securityGroupKeys As New HashSet(Of Long)
				' The company's group keys are loaded once into a HashSet, so each submitted group
				' is checked in memory instead of by one query per group.
				For Each drSecGroup As DataRow In SQL.ExecuteDataTable(CommandType.Text, "Select SecurityGroupKey From tSecurityGroup (nolock) Where CompanyKey = @CompanyKey").Rows
					securityGroupKeys.Add(CLng(drSecGroup("SecurityGroupKey")))
				Next

				For I = 0 To securityGroups.Length - 1

					securityGroup = securityGroups(I)

					Dim securityGroupKey As Long
					' Entries whose key does not parse as a Long, or is not one of this company's
					' groups, are skipped without an error. For example, key "12" is written only
					' if group 12 was loaded above.
					If Not Long.TryParse(OverrideBlank(securityGroup("SecurityGroupKey"), 0, "").ToString(), securityGroupKey) OrElse Not securityGroupKeys.Contains(securityGroupKey) Then Continue For

					SQL.RemoveParameters()
					SQL.AddParameter("@CMFolderKey", cmFolderKey)
					SQL.AddParameter("@Entity", "tSecurityGroup")
					SQL.AddParameter("@EntityKey", securityGroup("SecurityGroupKey"))
					SQL.AddParameter("@CanView", OverrideBlank(securityGroup("CanView"), 0, ""))
					SQL.AddParameter("@CanAdd", OverrideBlank(securityGroup("CanAdd"), 0, ""))
					' Writes one row per accepted group. CanView and CanAdd default to 0 when they
					' are blank.
					SQL.ExecNonQuery("sptCMFolderSecurityUpdate")

				Next

			End If

			Return setResponse()

		End Function

		''' <summary>
		''' Validates the folder and the delete options, then hands off to the routine for the
		''' entity. Each routine rereads parms and deletes the folder itself.
		''' </summary>
		Public Function deleteFolder(ByVal request As ASObject) As ASObject

			If Not initRequest(request, True) Then Return response

			Dim rightID As String = ""
			Dim prefID As String = ""
			Dim entity As String = ""
			entity = OverrideBlank(parms("entity"), "tUser")
			If entity = "tCompany" Then

				rightID = "foldersCompanies"
				prefID = "UseCompanyFolders"

			ElseIf entity = "tUser" Then

				rightID = "foldersContacts"
				prefID = "UseContactFolders"

			ElseIf entity = "tUserLead" Then

				rightID = "foldersLeads"
				prefID = "UseLeadFolders"

			ElseIf entity = "tLead" Then

				rightID = "foldersOpp"
				prefID = "UseOppFolders"

			ElseIf entity = "tActivity" Then

				rightID = "foldersActivities"
				prefID = "UseActivityFolders"

			End If

			If Not hasRight(rightID) Then Return setResponseAccessDenied()

			If Not loaded("loaded") Then
				packageSetup(data, "", "useContacts,addContacts,viewOtherContacts,foldersContacts,foldersCompanies,foldersLeads,foldersOpp,moveFoldersContacts", prefID)
			End If

			Dim folder As ASObject = parms("folder")
			Dim deleteOptions As ASObject = parms("deleteOptions")
			Dim cmFolderKey As Long

			' The folder object must be present, its key must parse as a Long, and folderInEntity
			' must find it in the caller's company and entity. Otherwise access is denied before
			' anything changes.
			If folder Is Nothing OrElse Not Long.TryParse(OverrideBlank(folder("CMFolderKey")).ToString(), cmFolderKey) OrElse Not folderInEntity(cmFolderKey, entity) Then
				Return setResponseAccessDenied()
			End If
			' The parsed key is written back because the delete routines reread parms("folder")
			' and build their queries from it.
			folder("CMFolderKey") = cmFolderKey
			If deleteOptions IsNot Nothing Then
				' Both target keys must parse. A blank key becomes 0, meaning no target. A nonzero
				' key must be a folder of the caller's company, of any entity. For example, "57"
				' is accepted only if folder 57 is in the company, and "abc" is denied.
				For Each key As String In {"MoveToFolderKey", "DeleteToFolderKey"}
					Dim folderValue As Long
					If Not Long.TryParse(OverrideBlank(deleteOptions(key), 0, "").ToString(), folderValue) OrElse (folderValue <> 0 AndAlso Not folderInCompany(folderValue)) Then
						Return setResponseAccessDenied()
					End If
					deleteOptions(key) = folderValue
				Next
			End If

			Select Case entity
				Case "tUserLead"
					deleteFolderUserLead()
				Case "tUser"
					deleteFolderContacts()
				Case "tCompany"
					deleteFolderCompanies()
				' tCalendar matches but has no routine, so for it, as for any unlisted entity, the
				' response returns without deleting anything.
				Case "tCalendar"
				Case "tLead" 'opportunites
					deleteFolderOpportunities()
				Case "tActivity"
					deleteFolderActivities()
			End Select

			Return setResponse()

		End Function

		''' <summary>
		''' Removes a contact folder. It loads the folder's contacts and checks the
		''' editOtherContacts right against ownership. It then either moves every contact or deletes
		''' each one, and finally deletes the folder row. Each early return after appendError leaves
		''' the contacts and the folder untouched.
		''' </summary>
		Private Sub deleteFolderContacts()

			Dim deleteOptions As New ASObject
			Dim folder As New ASObject

			deleteOptions = parms("deleteOptions")
			folder = parms("folder")

			Dim dvContact As DataView = SQL.ExecuteDataView(CommandType.Text, "Select UserKey, OwnerKey  from tUser (nolock) Where CMFolderKey = " & SQLKey(folder("CMFolderKey")))
			Dim drvContact As DataRowView
			Dim otherContacts As Boolean
			Dim deleteContacts As Boolean
			Dim moveToFolderKey As String
			Dim request As RemoteObjectRequest = New RemoteObjectRequest(companyKey, userKey)

			SQL.RemoveParameters()

			' A blank or 0 target becomes the SQL literal NULL, so moved records end up with no
			' folder. Any other value is the key validated in deleteFolder.
			If OverrideBlank(deleteOptions("MoveToFolderKey"), 0, "") = 0 Then
				moveToFolderKey = "NULL"
			Else
				moveToFolderKey = deleteOptions("MoveToFolderKey")
			End If

			' Check Folder Right
			SQL.RemoveParameters()
			SQL.AddParameter("@UserKey", userKey)
			SQL.AddParameter("@RightID", "editOtherContacts")
			' sptUserGetRight reports the right through its return value, which DBBool turns into
			' a Boolean.
			SQL.ExecNonQuery("sptUserGetRight")
			otherContacts = DBBool(SQL.ReturnValue)
			If Not otherContacts Then
				' Without the right, any contact owned by someone else blocks the whole delete.
				' The filter is cleared afterwards so the delete loop below sees every row.
				dvContact.RowFilter = "OwnerKey <> " & userKey
				If dvContact.Count > 0 Then
					appendError("The folder could not be deleted because it contains contacts that you do not own and you do not have the right to modify contacts you do not own.")
					Return
				End If
				dvContact.RowFilter = ""
			End If

			' DeleteAction 0 moves all the folder's contacts with one update. Values other than 0
			' and 1 skip both branches and go straight to deleting the folder.
			If deleteOptions("DeleteAction") = 0 Then
				SQL.RemoveParameters()
				SQL.ExecNonQuery(CommandType.Text, "Update tUser Set CMFolderKey = " & moveToFolderKey & " Where CMFolderKey = " & SQLKey(folder("CMFolderKey")), True)
			End If
			If deleteOptions("DeleteAction") = 1 Then
				SQL.RemoveParameters()
				SQL.AddParameter("@UserKey", userKey)
				SQL.AddParameter("@RightID", "deleteContacts")
				SQL.ExecNonQuery("sptUserGetRight")
				deleteContacts = DBBool(SQL.ReturnValue)
				If Not deleteContacts Then
					appendError("You do not have the right to delete contacts")
					Return
				Else
					Dim contact As New Contact(companyKey, userKey)
					Dim f As New GALTEVIO.Framework.Functions
					For Each drvContact In dvContact
						' A contact that deleteContactsByKey does not delete is moved to the
						' target folder instead, so it is not left in the folder about to be
						' removed.
						If Not contact.deleteContactsByKey(drvContact("UserKey"), "UI") Then
							SQL.RemoveParameters()
							SQL.ExecNonQuery(CommandType.Text, "Update tUser Set CMFolderKey = " & moveToFolderKey & " Where UserKey = " & drvContact("UserKey"), True)
						End If
					Next
				End If
			End If

			SQL.RemoveParameters()
			SQL.AddParameter("@CMFolderKey", folder("CMFolderKey"))
			' The folder row is deleted last, after all of its records have been moved or deleted.
			SQL.ExecNonQuery("sptCMFolderDelete")

		End Sub

		''' <summary>
		''' Removes a company folder with the same flow as the contact folder. Ownership is judged
		''' by ContactOwnerKey, the rights checked are editOtherCompanies and deleteCompanies, and
		''' each company is deleted through Company.deleteCompanyByKey.
		''' </summary>
		Private Sub deleteFolderCompanies()

			Dim deleteOptions As New ASObject
			Dim folder As New ASObject

			deleteOptions = parms("deleteOptions")
			folder = parms("folder")

			Dim dvCompany As DataView = SQL.ExecuteDataView(CommandType.Text, "Select CompanyKey, ContactOwnerKey from tCompany (nolock) Where CMFolderKey = " & SQLKey(folder("CMFolderKey")))
			Dim drvCompany As DataRowView
			Dim otherCompanies As Boolean
			Dim deleteCompanies As Boolean
			Dim moveToFolderKey As String

			SQL.RemoveParameters()

			If OverrideBlank(deleteOptions("MoveToFolderKey"), 0, "") = 0 Then
				moveToFolderKey = "NULL"
			Else
				moveToFolderKey = deleteOptions("MoveToFolderKey")
			End If

			' Check Folder Right
			SQL.RemoveParameters()
			SQL.AddParameter("@UserKey", userKey)
			SQL.AddParameter("@RightID", "editOtherCompanies")
			SQL.ExecNonQuery("sptUserGetRight")
			otherCompanies = DBBool(SQL.ReturnValue)
			If Not otherCompanies Then
				dvCompany.RowFilter = "ContactOwnerKey <> " & userKey
				If dvCompany.Count > 0 Then
					appendError("The folder could not be deleted because it contains companies that you do not own and you do not have the right to modify companies you do not own.")
					Return
				End If
				dvCompany.RowFilter = ""
			End If

			If deleteOptions("DeleteAction") = 0 Then
				SQL.RemoveParameters()
				SQL.ExecNonQuery(CommandType.Text, "Update tCompany Set CMFolderKey = " & moveToFolderKey & " Where CMFolderKey = " & SQLKey(folder("CMFolderKey")), True)
			End If
			If deleteOptions("DeleteAction") = 1 Then
				SQL.RemoveParameters()
				SQL.AddParameter("@UserKey", userKey)
				SQL.AddParameter("@RightID", "deleteCompanies")
				SQL.ExecNonQuery("sptUserGetRight")
				deleteCompanies = DBBool(SQL.ReturnValue)
				If Not deleteCompanies Then
					appendError("You do not have the right to delete companies")
					Return
				Else
					Dim Company As New WJAPP.Modules.CM.Company
					Dim f As New GALTEVIO.Framework.Functions
					Dim request As RemoteObjectRequest = New RemoteObjectRequest(companyKey, userKey)
					For Each drvCompany In dvCompany
						' One request object is reused for every company. Its parameters are
						' cleared after each pass so the next company's key does not stack on the
						' previous one.
						request.addParam("CompanyKey", drvCompany("CompanyKey"))
						If Not Company.deleteCompanyByKey(request) Then
							SQL.RemoveParameters()
							SQL.ExecNonQuery(CommandType.Text, "Update tCompany Set CMFolderKey = " & moveToFolderKey & " Where CompanyKey = " & drvCompany("CompanyKey"), True)
						End If
						request.clearParams()
					Next
				End If
			End If

			SQL.RemoveParameters()
			SQL.AddParameter("@CMFolderKey", folder("CMFolderKey"))
			SQL.ExecNonQuery("sptCMFolderDelete")

		End Sub

		''' <summary>
		''' Removes a lead folder with the same flow as the contact folder. It uses tUserLead,
		''' ownership by OwnerKey, the rights editOtherLeads and deleteLeads, and Leads.deleteByKey
		''' for each lead.
		''' </summary>
		Private Sub deleteFolderUserLead()

			Dim deleteOptions As New ASObject
			Dim folder As New ASObject

			deleteOptions = parms("deleteOptions")
			folder = parms("folder")

			Dim dvLead As DataView = SQL.ExecuteDataView(CommandType.Text, "Select UserLeadKey, OwnerKey  from tUserLead (nolock) Where CMFolderKey = " & SQLKey(folder("CMFolderKey")))
			Dim drvLead As DataRowView
			Dim otherContacts As Boolean
			Dim deleteContacts As Boolean
			Dim moveToFolderKey As String

			SQL.RemoveParameters()

			If OverrideBlank(deleteOptions("MoveToFolderKey"), 0, "") = 0 Then
				moveToFolderKey = "NULL"
			Else
				moveToFolderKey = deleteOptions("MoveToFolderKey")
			End If

			' Check Folder Right
			SQL.RemoveParameters()
			SQL.AddParameter("@UserKey", userKey)
			SQL.AddParameter("@RightID", "editOtherLeads")
			SQL.ExecNonQuery("sptUserGetRight")
			otherContacts = DBBool(SQL.ReturnValue)
			If Not otherContacts Then
				dvLead.RowFilter = "OwnerKey <> " & userKey
				If dvLead.Count > 0 Then
					appendError("The folder could not be deleted because it contains contacts that you do not own and you do not have the right to modify contacts you do not own.")
					Return
				End If
				dvLead.RowFilter = ""
			End If

			If deleteOptions("DeleteAction") = 0 Then
				SQL.RemoveParameters()
				SQL.ExecNonQuery(CommandType.Text, "Update tUserLead Set CMFolderKey = " & moveToFolderKey & " Where CMFolderKey = " & SQLKey(folder("CMFolderKey")), True)
			End If
			If deleteOptions("DeleteAction") = 1 Then
				SQL.RemoveParameters()
				SQL.AddParameter("@UserKey", userKey)
				SQL.AddParameter("@RightID", "deleteLeads")
				SQL.ExecNonQuery("sptUserGetRight")
				deleteContacts = DBBool(SQL.ReturnValue)
				If Not deleteContacts Then
					appendError("You do not have the right to delete contacts")
					Return
				Else
					Dim lead As New Leads
					Dim f As New GALTEVIO.Framework.Functions
					For Each drvLead In dvLead
						' A lead that deleteByKey does not delete is moved to the target folder
						' before the folder row is removed.
						If Not lead.deleteByKey(drvLead("UserLeadKey"), userKey, companyKey) Then
							SQL.RemoveParameters()
							SQL.ExecNonQuery(CommandType.Text, "Update tUserLead Set CMFolderKey = " & moveToFolderKey & " Where UserLeadKey = " & drvLead("UserLeadKey"), True)
						End If
					Next
				End If
			End If

			SQL.RemoveParameters()
			SQL.AddParameter("@CMFolderKey", folder("CMFolderKey"))
			SQL.ExecNonQuery("sptCMFolderDelete")

		End Sub

		''' <summary>
		''' Removes an opportunity folder. Ownership is judged by AccountManagerKey, and both rights
		''' are read through GetUserRight instead of sptUserGetRight. The move, delete and fallback
		''' steps match the other routines.
		''' </summary>
		Private Sub deleteFolderOpportunities()

			Dim deleteOptions As New ASObject
			Dim folder As New ASObject

			deleteOptions = parms("deleteOptions")
			folder = parms("folder")

			Dim dvOpp As DataView = SQL.ExecuteDataView(CommandType.Text, "Select LeadKey, AccountManagerKey  from tLead (nolock) Where CMFolderKey = " & SQLKey(folder("CMFolderKey")))
			Dim drvOpp As DataRowView
			Dim otherOpp As Boolean
			Dim deleteOpp As Boolean
			Dim moveToFolderKey As String

			Dim f As New GALTEVIO.Framework.Functions

			SQL.RemoveParameters()

			If OverrideBlank(deleteOptions("MoveToFolderKey"), 0, "") = 0 Then
				moveToFolderKey = "NULL"
			Else
				moveToFolderKey = deleteOptions("MoveToFolderKey")
			End If

			otherOpp = f.GetUserRight(userKey, "editOtherOpp")
			If Not otherOpp Then
				dvOpp.RowFilter = "AccountManagerKey <> " & userKey
				If dvOpp.Count > 0 Then
					appendError("The folder could not be deleted because it contains opportunities that you do not own and you do not have the right to modify opportunities you do not own.")
					Return
				End If
				dvOpp.RowFilter = ""
			End If

			If deleteOptions("DeleteAction") = 0 Then
				SQL.RemoveParameters()
				SQL.ExecNonQuery(CommandType.Text, "Update tLead Set CMFolderKey = " & moveToFolderKey & " Where CMFolderKey = " & SQLKey(folder("CMFolderKey")), True)
			End If
			If deleteOptions("DeleteAction") = 1 Then
				deleteOpp = f.GetUserRight(userKey, "deleteOpp")
				If Not deleteOpp Then
					appendError("You do not have the right to delete opportunities")
					Return
				Else
					Dim opportunity As New Opportunity
					For Each drvOpp In dvOpp
						' Opportunities that deleteOpportunityByKey does not delete are moved to
						' the target folder, the same as with contacts.
						If Not opportunity.deleteOpportunityByKey(drvOpp("LeadKey")) Then
							SQL.RemoveParameters()
							SQL.ExecNonQuery(CommandType.Text, "Update tLead Set CMFolderKey = " & moveToFolderKey & " Where LeadKey = " & drvOpp("LeadKey"), True)
						End If
					Next
				End If
			End If

			SQL.RemoveParameters()
			SQL.AddParameter("@CMFolderKey", folder("CMFolderKey"))
			SQL.ExecNonQuery("sptCMFolderDelete")

		End Sub

		''' <summary>
		''' Removes an activity folder. Ownership is judged by OriginatorUserKey, and the rights
		''' checked are editOtherActivities and deleteActivities, read through GetUserRight.
		''' </summary>
		Private Sub deleteFolderActivities()

			Dim deleteOptions As New ASObject
			Dim folder As New ASObject

			deleteOptions = parms("deleteOptions")
			folder = parms("folder")

			Dim dvActivity As DataView = SQL.ExecuteDataView(CommandType.Text, "Select ActivityKey, OriginatorUserKey from tActivity (nolock) Where CMFolderKey = " & SQLKey(folder("CMFolderKey")))
			Dim drvActivity As DataRowView
			Dim otherActivities As Boolean
			Dim deleteActivities As Boolean
			Dim moveToFolderKey As String
			Dim f As New GALTEVIO.Framework.Functions

			SQL.RemoveParameters()

			If OverrideBlank(deleteOptions("MoveToFolderKey"), 0, "") = 0 Then
				moveToFolderKey = "NULL"
			Else
				moveToFolderKey = deleteOptions("MoveToFolderKey")
			End If

			otherActivities = f.GetUserRight(userKey, "editOtherActivities")
			If Not otherActivities Then
				dvActivity.RowFilter = "OriginatorUserKey <> " & userKey
				If dvActivity.Count > 0 Then
					appendError("The folder could not be deleted because it contains activities that you do not own and you do not have the right to modify activities you do not own.")
					Return
				End If
				dvActivity.RowFilter = ""
			End If

			If deleteOptions("DeleteAction") = 0 Then
				SQL.RemoveParameters()
				SQL.ExecNonQuery(CommandType.Text, "Update tActivity Set CMFolderKey = " & moveToFolderKey & " Where CMFolderKey = " & SQLKey(folder("CMFolderKey")), True)
			End If
			If deleteOptions("DeleteAction") = 1 Then
				deleteActivities = f.GetUserRight(userKey, "deleteActivities")
				If Not deleteActivities Then
					appendError("You do not have the right to delete activities")
					Return
				Else
					Dim activity As New Activity
					' The Activity object receives the caller's user and company before the loop,
					' and the same keys are passed again to each deleteActivityByKey call.
					activity.userKey = userKey
					activity.companyKey = companyKey
					For Each drvActivity In dvActivity
						If Not activity.deleteActivityByKey(drvActivity("ActivityKey"), userKey, companyKey) Then
							SQL.RemoveParameters()
							SQL.ExecNonQuery(CommandType.Text, "Update tActivity Set CMFolderKey = " & moveToFolderKey & " Where ActivityKey = " & drvActivity("ActivityKey"), True)
						End If
					Next
				End If
			End If

			' This runs only when no rights check returned early, so a folder is never removed
			' while records it blocked remain.
			SQL.RemoveParameters()
			SQL.AddParameter("@CMFolderKey", folder("CMFolderKey"))
			SQL.ExecNonQuery("sptCMFolderDelete")

		End Sub

	End Class

End Namespace
