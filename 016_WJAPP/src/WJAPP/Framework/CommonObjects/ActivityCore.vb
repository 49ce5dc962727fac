' Serves activity and diary data to remote clients. It deletes activities with audit logging and a
' diary refresh, builds notification subjects and recipient name lists, and assembles a diary feed
' that merges activities with meetings. getDiary loads rows through stored procedures, then
' filters and sorts activities in a DataView. It then calls getNextDiaryEntry repeatedly, which
' advances one of two by-reference cursors and turns the chosen row into an ASObject, masking
' private or unauthorised content and attaching email lists, attendees and attachments.
' foundInDiary applies the search term, and applyDiaryFilter can later drop entries by type or
' flags.
Imports com.TheSilentGroup.Fluorine
Imports System.Web
Imports GALTEVIO

Namespace WJAPP.Framework.CommonObjects
	Public Class ActivityCore
		Inherits GALTEVIO.Framework.RemoteObjectHandler

		''' <summary>
		''' Entity type names compared against the ActivityEntity and Entity columns and written
		''' into diary entries.
		''' </summary>
		Public Const ACTIVITY_ENTITY_ACTIVITY = "Activity"
		Public Const ACTIVITY_ENTITY_DIARY = "Diary"
		Public Const ACTIVITY_ENTITY_TO_DO = "ToDo"
		Public Const ACTIVITY_ENTITY_ISSUE = "Issue"
		Public Const ACTIVITY_ENTITY_TO_DO_COMPLETION_MSG = " (who has completed this To Do)"

		''' <summary>
		''' Read by deleteActivityByKey; it defaults to False, which makes the delete return False
		''' for any activity row that is found.
		''' </summary>
		Public canDeleteActivities As Boolean
		''' <summary>
		''' When True the user may delete activities originated by anyone; otherwise only rows whose
		''' OriginatorUserKey equals the passed lUserKey.
		''' </summary>
		Public canEditOtherActivities As Boolean

		''' <summary>
		''' Overridable so a subclass picks the entity type, which changes both the getEmailSubject
		''' wording and the entity sent with notifications.
		''' </summary>
		Protected Overridable ReadOnly Property activityEntity As String
			Get
				Return ACTIVITY_ENTITY_ACTIVITY
			End Get
		End Property

		''' <summary>
		''' Passes straight through to the framework's ActivityBase; deleteActivityByKey calls it
		''' with threadDeleted True when the removed item was a thread root.
		''' </summary>
		Public Shared Sub diaryUpdatedRTN(ByVal companyKey As Long, loggedUserKey As Long, ByVal activityKey As Long, entity As String, ByVal entityKey As Long, Optional ByVal threadDeleted As Boolean = False)
			GALTEVIO.Framework.ActivityBase.diaryUpdatedRTN(companyKey, loggedUserKey, activityKey, entity, entityKey, threadDeleted)
		End Sub

		''' <summary>
		''' The row is read before anything is deleted, so its project, parent and entity type are
		''' still available afterwards for logging and for refreshing diaries.
		''' </summary>
		Public Function deleteActivityByKey(activityKey As Long, lUserKey As Long, lCompanyKey As Long) As Boolean
			d.RemoveParameters(False)
			d.AddParameter("@ActivityKey", activityKey, 0, 0)
			Dim dr As DataRow = d.ExecuteDataRow("sptActivityGet")
			' With no row found, the permission flag itself is returned and nothing is deleted.
			If dr Is Nothing Then Return canDeleteActivities

			Dim func As New GALTEVIO.Framework.Functions
			Dim allowDelete As Boolean
			Dim projectNumber As String = ""
			' A null or zero parent marks a thread root; for example, a null ParentActivityKey
			' becomes 0, so isFirstInThread is True.
			Dim parentActivityKey As Long = u.OverrideNull(dr("ParentActivityKey"), 0)
			Dim isFirstInThread As Boolean = (parentActivityKey = 0)
			' The project number is only looked up for a positive ProjectKey; a null or blank key
			' becomes 0 and leaves projectNumber empty.
			If u.OverrideBlank(dr("ProjectKey"), 0, "") > 0 Then projectNumber = func.GetProjectNumber(u.OverrideBlank(dr("ProjectKey"), 0, ""))

			If Not canDeleteActivities Then
				Return False
			Else
				If d.Populated Then
					Dim deleteDiaryItem As Boolean = False

					' The permission rule: editing others' activities allows any delete, otherwise
					' only the originator may delete.
					If canEditOtherActivities Then
						allowDelete = True
					Else
						If u.OverrideNull(dr("OriginatorUserKey"), 0) = lUserKey Then
							allowDelete = True
						Else
							allowDelete = False
						End If
					End If

					If allowDelete Then
						If dr("ActivityEntity") = ACTIVITY_ENTITY_TO_DO Then
							If u.OverrideBlank(dr("TaskKey"), 0, "") > 0 Then
								func.LogEvent(userKey, ACTIVITY_ENTITY_ACTIVITY, activityKey, "Deleted ToDo", u.OverrideBlank(dr("ProjectKey"), 0, ""), "ToDo deleted Subject " + Chr(34) + func.GetActivitySubject(activityKey) + Chr(34), projectNumber, "", 0)
							Else
								func.LogEvent(userKey, ACTIVITY_ENTITY_ACTIVITY, activityKey, "Deleted Project ToDo", u.OverrideBlank(dr("ProjectKey"), 0, ""), "Project ToDo deleted Subject " + Chr(34) + func.GetActivitySubject(activityKey) + Chr(34), projectNumber, "", 0)
							End If
						ElseIf dr("ActivityEntity") = ACTIVITY_ENTITY_DIARY Then
							func.LogEvent(userKey, ACTIVITY_ENTITY_ACTIVITY, activityKey, "Deleted Conversation", u.OverrideBlank(dr("ProjectKey"), 0, ""), "Conversation deleted Subject: " + func.GetActivitySubject(activityKey), projectNumber, "", 0)
							' Only conversation (diary) deletions go on to the campaign lookup and
							' the diary refresh below.
							deleteDiaryItem = True
						Else
							func.LogEvent(userKey, ACTIVITY_ENTITY_ACTIVITY, activityKey, "Deleted Activity", 0, "Activity deleted Subject: " + func.GetActivitySubject(activityKey), "", "", 0)
						End If
						' Campaign links are read by activity key, so they must be collected
						' before the delete; only links whose Entity is "tCampaign" are kept.
						Dim campaignKeys As New ArrayList
						If deleteDiaryItem Then
							'---------------------------------------------------------------
							'Get a list of all campaigns which have this activity attached
							'---------------------------------------------------------------
							d.RemoveParameters(False)
							d.AddParameter("@ActivityKey", activityKey, 0, 0)
							Dim dtCampaigns As DataTable = d.ExecuteDataTable("sptActivityLinkGetList")
							If dtCampaigns IsNot Nothing Then
								For Each drLink As DataRow In dtCampaigns.Rows
									If u.OverrideNull(drLink("Entity")) = "tCampaign" Then campaignKeys.Add(u.OverrideNull(drLink("EntityKey"), 0))
								Next
							End If
						End If
						d.RemoveParameters(False)
						d.AddParameter("@ActivityKey", activityKey, 0, 0)
						d.ExecNonQuery("sptActivityDelete")
						' Attachments stored under "tActivity" for this key are removed using the
						' caller-supplied company and user keys.
						func.DeleteAttachments("tActivity", activityKey, lCompanyKey, lUserKey)

						If deleteDiaryItem Then
							' For a root item the deleted key itself is refreshed with
							' threadDeleted True. For a reply the parent key is refreshed with
							' False, so deleting reply 42 under root 10 refreshes thread 10 on the
							' project and on each linked campaign.
							If u.OverrideBlank(dr("ProjectKey"), 0, "") > 0 Then diaryUpdatedRTN(companyKey, userKey, IIf(isFirstInThread, activityKey, parentActivityKey), "tProject", u.OverrideBlank(dr("ProjectKey"), 0, ""), isFirstInThread)
							For Each campaignKey As Long In campaignKeys
								diaryUpdatedRTN(companyKey, userKey, IIf(isFirstInThread, activityKey, parentActivityKey), "tCampaign", campaignKey, isFirstInThread)
							Next
						End If
					Else
						' The caller lacks permission for this row: error code -2 is recorded and
						' False is returned.
						appendError("-2", "row", "", "")
						Return False
					End If
				End If
				Return True
			End If
		End Function

		Public Sub sendEmailNotification(activityKey As Long, action As String, Optional ByVal customSubject As String = "", Optional ByRef dtEmailTo As DataTable = Nothing, Optional ByVal sendAsEmail As Boolean = False, Optional ByVal overrideFromEmail As String = "", Optional ByVal options As ASObject = Nothing)
			' The inherited company, user and time zone are passed along with this class's
			' activityEntity, so a subclass override changes the notification type.
			GALTEVIO.Framework.BusinessObjects.Notifications.sendEmailNotification(companyKey, userKey, timeZoneIndex, activityEntity, activityKey, action, customSubject, dtEmailTo, sendAsEmail, overrideFromEmail, options)
		End Sub

		''' <summary>
		''' Scans the Hashtable for the first entry whose value equals serEmailData and returns its
		''' key, or 0 when none matches. Hashtable order is not defined, so with duplicate values
		''' any one matching key may come back.
		''' </summary>
		Private Function getPageID(pages As Hashtable, serEmailData As String) As Integer
			Dim allPages As IDictionaryEnumerator = pages.GetEnumerator
			While allPages.MoveNext
				Dim page As DictionaryEntry = allPages.Current
				If page.Value = serEmailData Then Return page.Key
			End While
			Return 0
		End Function

		Protected Function getEmailSubject(action As String, Optional fullProjectName As String = "") As String
			Dim subject As String = ""
			If fullProjectName.Length > 0 Then subject = " [" & fullProjectName & "] "

			Select Case activityEntity
				Case ACTIVITY_ENTITY_DIARY
					subject &= "A diary item has been "
				Case ACTIVITY_ENTITY_TO_DO
					subject &= "A to-do item has been "
				Case Else
					subject &= "An activity has been "
			End Select

			If action = "update" Then
				subject &= "Updated"
			Else
				If action = "completed" Then
					subject &= "Completed"
				Else
					subject &= "Added"
				End If
			End If
			Return subject
		End Function

		''' <summary>
		''' Joins the UserName values with a bare comma, and null names become empty strings. A
		''' Nothing table returns "", and the ByRef table is never reassigned.
		''' </summary>
		Protected Function getUserNames(ByRef dtEmailTo As DataTable) As String
			Dim foreName As String = ""
			If dtEmailTo Is Nothing Then Return foreName
			For Each dr As DataRow In dtEmailTo.Rows
				If foreName.Length > 0 Then foreName &= ","
				foreName &= u.OverrideNull(dr("UserName"), "")
			Next
			Return foreName
		End Function

		''' <summary>
		''' Same as getUserNames, but uses a ", " separator for display.
		''' </summary>
		Protected Function getUserNamesDisplay(ByRef dtEmailTo As DataTable) As String
			Dim foreName As String = ""
			If dtEmailTo Is Nothing Then Return foreName
			For Each dr As DataRow In dtEmailTo.Rows
				If foreName.Length > 0 Then foreName &= ", "
				foreName &= u.OverrideNull(dr("UserName"), "")
			Next
			Return foreName
		End Function

		''' <summary>
		''' For entity "tActivity", one thread is loaded with ReplySortDate shifted to the user's
		''' time zone, and there are no meetings. Otherwise the entity's history returns two tables,
		''' activities then meetings. totalUnread and totalRows are added to rather than reset, so
		''' the caller supplies their starting values. Any exception is caught, and the entries
		''' built so far are returned.
		''' </summary>
		Public Shared Function getDiary(companyKey As Long, userKey As Long, entity As String, entityKey As Long, ByRef totalUnread As Integer, Optional diaryRowMax As Integer = 0, Optional ByRef totalRows As Integer = 0, Optional searchTerm As String = "", Optional startDate As String = Nothing, Optional endDate As String = Nothing, Optional onlyReplies As Boolean = False, Optional currentActivityKey As Long = 0, Optional assignedToKey As Long = 0) As ArrayList

			Dim d As New GALTEVIO.Framework.DAL
			Dim ds As DataSet
			Dim dtActivities As DataTable
			' -1 marks a cursor with no rows left; getNextDiaryEntry sets it to -1 once it passes
			' the last row.
			Dim activityCurrentRowIndex As Integer = -1
			Dim dtMeetings As DataTable = Nothing
			Dim meetingCurrentRowIndex As Integer = -1
			Dim filteredDiary As New ArrayList
			Dim finalRowIndex As Integer = -1
			Dim hashEntry As ASObject
			Dim dv As DataView
			Dim utility As New GALTEVIO.Framework.Utilities
			Dim r As New GALTEVIO.Framework.Rights(userKey, True)

			Try
				If entity = "tActivity" Then
					d.RemoveParameters(False)
					d.AddParameter("@ActivityKey", currentActivityKey, 0, 0)
					d.AddParameter("@UserKey", userKey, 0, 0)
					dtActivities = d.ExecuteDataTable("sptActivityGetThread")
					utility.TableToLocalTime(dtActivities, "ReplySortDate", r.TimeZoneIndex, 0, Nothing)
				Else
					d.RemoveParameters(False)
					d.AddParameter("@CompanyKey", companyKey, 0, 0)
					d.AddParameter("@Entity", entity, 0, 0)
					d.AddParameter("@EntityKey", entityKey, 0, 0)
					d.AddParameter("@ExcludeProjects", 0, 0, 0)
					' Missing dates become bounds at the edges of the SmallDateTime range.
					d.AddParameter("@StartDate", SqlDbType.SmallDateTime, utility.OverrideBlank(startDate, "1/1/1900"))
					d.AddParameter("@EndDate", SqlDbType.SmallDateTime, utility.OverrideBlank(endDate, "1/1/2079"))
					d.AddParameter("@VisibleToClient", SqlDbType.TinyInt, 0)
					' An assignedToKey of 0 is sent as DBNull rather than as a key.
					d.AddParameter("@UserKey", IIf(assignedToKey = 0, DBNull.Value, assignedToKey), 0, 0)
					d.AddParameter("@CurrentUserKey", userKey, 0, 0)
					ds = d.ExecuteDataset("sptActivityGetHistory")
					dtActivities = ds.Tables(0)
					dtMeetings = ds.Tables(1)
				End If

				If dtActivities IsNot Nothing Then

					' Computed column that is 1 when UnreadCount is positive; it drives the sort
					' below and is read back in getNextDiaryEntry.
					Dim unreadSortOrder As New DataColumn("UnreadSort", Type.GetType("System.Byte"), "IIF(UnreadCount > 0, 1, 0)")
					dtActivities.Columns.Add(unreadSortOrder)

					dv = dtActivities.DefaultView
					' Normal mode keeps only thread roots (a row that is its own root, or has root
					' 0). onlyReplies keeps the non-root rows of the currentActivityKey thread.
					If Not onlyReplies Then
						dv.RowFilter = "ActivityKey = RootActivityKey OR RootActivityKey = 0"
					Else
						dv.RowFilter = "RootActivityKey = " & currentActivityKey.ToString & " AND ParentActivityKey <> 0"
					End If
					' Favourites first, then unread items, then the newest by SortDate, with
					' DateUpdated breaking ties.
					dv.Sort = "IsFavorite DESC, UnreadSort DESC, SortDate DESC, DateUpdated DESC"

					' Materialising the view makes the row indexes used by getNextDiaryEntry
					' follow this filter and sort order.
					dtActivities = dv.ToTable
					' Rows are counted before the search term is applied; each entry the search
					' rejects is subtracted again below.
					totalRows += dtActivities.Rows.Count
					If dtActivities.Rows.Count > 0 Then activityCurrentRowIndex = 0
				Else
					activityCurrentRowIndex = -1
				End If

				' Meetings are left out in onlyReplies mode, and dtMeetings stays Nothing for the
				' single-thread load.
				If dtMeetings IsNot Nothing And Not onlyReplies Then
					totalRows += dtMeetings.Rows.Count
					If dtMeetings.Rows.Count > 0 Then meetingCurrentRowIndex = 0
				Else
					meetingCurrentRowIndex = -1
				End If

				' Each pass takes one entry from whichever cursor getNextDiaryEntry chooses and
				' advances that cursor.
				While activityCurrentRowIndex >= 0 Or meetingCurrentRowIndex >= 0
					hashEntry = getNextDiaryEntry(userKey, companyKey, dtActivities, activityCurrentRowIndex, dtMeetings, meetingCurrentRowIndex)
					If foundInDiary(hashEntry, searchTerm) Then
						' Unread counts only come from activity entries. In onlyReplies mode each
						' matching reply is also marked read for this user as it is listed.
						If hashEntry("Entity") = ACTIVITY_ENTITY_ACTIVITY Then
							totalUnread += hashEntry("UnreadCount")
							If onlyReplies Then
								Dim favorite As New GALTEVIO.Framework.AppFavorite
								favorite.markRead("tActivity", hashEntry("EntityKey"), userKey)
							End If
						End If
						finalRowIndex += 1
						' A diaryRowMax of 0 means no limit. Otherwise only the first diaryRowMax
						' matches are kept, but the loop still runs to the end so the counts cover
						' every match; 35 matches with a limit of 20 return 20 entries and a
						' totalRows of 35 when it started at 0.
						If diaryRowMax = 0 Or finalRowIndex < diaryRowMax Then filteredDiary.Add(hashEntry)
					Else
						totalRows -= 1
					End If
				End While
			Catch ex As Exception

			End Try
			Return filteredDiary
		End Function

		''' <summary>
		''' A flag value of 1 means exclude. With every flag at 0, the same list instance is
		''' returned unfiltered.
		''' </summary>
		Public Shared Function applyDiaryFilter(conversations As ArrayList, userKey As Long, Optional ByVal excludeActivity As Integer = 0, Optional ByVal excludeOpenActivity As Integer = 0, Optional ByVal excludeCompletedActivity As Integer = 0, Optional ByVal excludeMeetings As Integer = 0, Optional ByVal excludeProjectItems As Integer = 0, Optional ByVal excludeTaskItems As Integer = 0, Optional excludePastCompanies As Integer = 0) As ArrayList
			Dim filteredConversations As New ArrayList
			If excludeActivity = 0 And excludeOpenActivity = 0 And excludeCompletedActivity = 0 And excludeMeetings = 0 And excludeProjectItems = 0 And excludeTaskItems = 0 And excludePastCompanies = 0 Then Return conversations
			For Each conv As ASObject In conversations
				Dim includeItem As Boolean = True
				Select Case conv("Entity")
					' The activity flags apply only to Activity entries, and excludeMeetings only
					' to "Meeting" entries; any other entity type faces just the past-company
					' check.
					Case ACTIVITY_ENTITY_ACTIVITY
						If excludeActivity = 1 Then includeItem = False
						' Completed is compared as 0 for open and 1 for completed.
						If excludeOpenActivity = 1 And conv("Completed") = 0 Then includeItem = False
						If excludeCompletedActivity = 1 And conv("Completed") = 1 Then includeItem = False
						If excludeTaskItems = 1 And conv("TaskID") <> "" Then includeItem = False
						If excludeProjectItems = 1 And conv("ProjectNumber") <> "" Then includeItem = False
					Case "Meeting"
						If excludeMeetings = 1 Then includeItem = False
				End Select
				' Drops entries whose ContactCompanyKey is 0 while LinkedCompanyKey is not; for
				' example, contact company 0 with linked company 57 is excluded. This check runs
				' for every entity type.
				If excludePastCompanies = 1 And (conv("ContactCompanyKey") <> conv("LinkedCompanyKey") And conv("ContactCompanyKey") = 0) Then
					includeItem = False
				End If
				If includeItem Then filteredConversations.Add(conv)
			Next
			Return filteredConversations
		End Function

		''' <summary>
		''' A case-insensitive substring match over the listed fields that exist on the entry, and
		''' an empty term matches everything. With no match the function ends without a Return and
		''' so yields False. Entries built by getNextDiaryEntry have no ProjectName key, so for them
		''' only Subject and Notes are searched.
		''' </summary>
		Private Shared Function foundInDiary(diaryEntry As ASObject, searchTerm As String) As Boolean
			Dim searchFields() As String = {"Subject", "Notes", "ProjectName"}
			If searchTerm.Length = 0 Then
				Return True
			Else
				For Each searchField As String In searchFields
					If diaryEntry.ContainsKey(searchField) Then
						If diaryEntry(searchField).ToString.ToLower.Contains(searchTerm.ToLower) Then Return True
					End If
				Next
			End If
		End Function

		''' <summary>
		''' One merge step: it inspects the current row of each table, picks one, advances that
		''' cursor and returns it as an ASObject. Masking writes placeholder text into the DataRow
		''' itself, so the masked values flow into the entry.
		''' </summary>
		Private Shared Function getNextDiaryEntry(userKey As Long, companyKey As Long, ByRef activities As DataTable, ByRef currentActivityIndex As Integer, ByRef meetings As DataTable, ByRef currentMeetingIndex As Integer) As ASObject
			Dim diaryEntry As New ASObject()
			Dim activityRow As DataRow = Nothing
			Dim meetingRow As DataRow = Nothing
			' A cursor with no rows left keeps this earliest date, so it loses the date comparison
			' below.
			Dim activitySortDate As DateTime = "1/1/1900"
			Dim meetingSortDate As DateTime = "1/1/1900"
			Dim activityTotalReplies As Integer = 0
			Dim meetingTotalReplies As Integer = 0
			Dim unreadSort As Byte = 0
			Dim favoriteSort As Byte = 0
			Dim utility As New GALTEVIO.Framework.Utilities
			Dim r As New GALTEVIO.Framework.Rights(userKey, True)
			Dim user As New GALTEVIO.Framework.DBSession()
			' The user's session is loaded for the time zone used to convert meeting dates.
			user.Load("user", userKey, False)

			If currentActivityIndex >= 0 Then
				activityRow = activities.Rows(currentActivityIndex)

				'---------------------------------------
				'handle PRIVATE activities
				'---------------------------------------
				If utility.OverrideNull(activityRow("Private"), 0) = 1 Then
					' Private activities are masked unless the caller is the assignee or
					' originator: the subject is replaced, the notes cleared and the replies
					' zeroed.
					If userKey <> utility.OverrideBlank(activityRow("AssignedUserKey"), 0, "") And userKey <> utility.OverrideBlank(activityRow("OriginatorUserKey"), 0, "") Then
						activityRow("Subject") = "This activity is owned by someone else who has marked it as private"
						activityRow("Notes") = DBNull.Value
						activityRow("ReplyCount") = 0
					End If
				End If

				'---------------------------------------
				'handle users without view rights
				'---------------------------------------
				If Not r.hasRight("viewOtherActivities", True) And userKey <> utility.OverrideBlank(activityRow("AssignedUserKey"), 0, "") And userKey <> utility.OverrideBlank(activityRow("OriginatorUserKey"), 0, "") Then
					' Without the viewOtherActivities right, activities the caller neither owns
					' nor is assigned get the same masking.
					activityRow("Subject") = "You do not have rights to view other people's activities"
					activityRow("Notes") = DBNull.Value
					activityRow("ReplyCount") = 0
				End If

				activitySortDate = activityRow("SortDate")
				unreadSort = activityRow("UnreadSort")
				favoriteSort = utility.OverrideBlank(activityRow("IsFavorite"), 0, "")
			End If

			If currentMeetingIndex >= 0 Then
				meetingRow = meetings.Rows(currentMeetingIndex)

				'---------------------------------------
				'handle PRIVATE meetings
				'---------------------------------------
				If utility.OverrideBlank(meetingRow("Private"), 0, "") = 1 And utility.OverrideBlank(meetingRow("IsAttendee"), 0, "") = 0 Then
					' A private meeting is masked for anyone the row does not mark as an attendee.
					meetingRow("Subject") = "This meeting is owned by someone else who has marked it as private"
					meetingRow("Description") = DBNull.Value
				End If

				meetingSortDate = meetingRow("SortDate")
			End If

			' An activity wins when it is newer, unread or a favourite. Because unread items and
			' favourites sort first, they are all emitted before any meeting. Example: a plain
			' activity dated 5 March against a meeting dated 7 March emits the meeting and leaves
			' the activity cursor where it is.
			If (activitySortDate > meetingSortDate Or unreadSort = 1 Or favoriteSort = 1) And currentActivityIndex >= 0 Then
				currentActivityIndex += 1
				' Trusted means having the right on a non-private activity, or being the assignee
				' or originator; this decides whether the email list and attachments are included.
				Dim trustedForActivity As Boolean = (r.hasRight("viewOtherActivities", True) And utility.OverrideNull(activityRow("Private"), 0) <> 1) Or userKey = utility.OverrideBlank(activityRow("AssignedUserKey"), 0, "") Or userKey = utility.OverrideBlank(activityRow("OriginatorUserKey"), 0, "")
				diaryEntry("Entity") = utility.OverrideBlank(activityRow("Entity"), ACTIVITY_ENTITY_ACTIVITY)
				diaryEntry("EntityKey") = activityRow("EntityKey")
				diaryEntry("Subject") = utility.OverrideBlank(activityRow("Subject"))
				diaryEntry("Notes") = utility.OverrideBlank(activityRow("Notes"))
				diaryEntry("SortDate") = activityRow("SortDate")
				diaryEntry("ReplySortDate") = IIf(utility.OverrideBlank(activityRow("ReplySortDate")) <> "", activityRow("ReplySortDate"), "")
				diaryEntry("StartTime") = IIf(utility.OverrideBlank(activityRow("StartTime")) <> "", activityRow("StartTime"), "")
				diaryEntry("EndTime") = IIf(utility.OverrideBlank(activityRow("EndTime")) <> "", activityRow("EndTime"), "")
				diaryEntry("ReplyCount") = utility.OverrideBlank(activityRow("ReplyCount"), 0, "")
				diaryEntry("UnreadCount") = utility.OverrideBlank(activityRow("UnreadCount"), 0, "")
				diaryEntry("AssignedUserKey") = utility.OverrideBlank(activityRow("AssignedUserKey"), 0, "")
				diaryEntry("AssignedUserName") = utility.OverrideBlank(activityRow("AssignedUserName"))
				' Hidden private activities get an empty list, and their EmailCount stays 0.
				' Otherwise getEmailList fills activityTotalReplies by reference with the number
				' of recipients.
				diaryEntry("EmailList") = If(utility.OverrideNull(activityRow("Private"), 0) = 1 And Not trustedForActivity, "", getEmailList(activityRow("EntityKey"), emailCount:=activityTotalReplies))
				diaryEntry("EmailCount") = activityTotalReplies
				diaryEntry("ShowReplyToolbar") = 1
				diaryEntry("ParentActivityKey") = utility.OverrideBlank(activityRow("ParentActivityKey"), 0, "")
				diaryEntry("ContactKey") = utility.OverrideBlank(activityRow("ContactKey"), 0, "")
				diaryEntry("ContactCompanyKey") = utility.OverrideBlank(activityRow("ContactCompanyKey"), 0, "")
				diaryEntry("ContactName") = utility.OverrideBlank(activityRow("ContactName"), "")
				diaryEntry("LeadKey") = utility.OverrideBlank(activityRow("LeadKey"), 0, "")
				diaryEntry("ProjectKey") = utility.OverrideBlank(activityRow("ProjectKey"), 0, "")
				diaryEntry("AddedByKey") = utility.OverrideBlank(activityRow("AddedByKey"), 0, "")
				diaryEntry("Completed") = utility.OverrideBlank(activityRow("Completed"), 0, "")
				diaryEntry("ProjectNumber") = utility.OverrideBlank(activityRow("ProjectNumber"), "")
				diaryEntry("TaskID") = utility.OverrideBlank(activityRow("TaskID"), "")
				diaryEntry("LinkedCompanyKey") = utility.OverrideBlank(activityRow("LinkedCompanyKey"), 0, "")
				diaryEntry("DateCompleted") = activityRow("DateCompleted")
				diaryEntry("IsFavorite") = utility.OverrideBlank(activityRow("IsFavorite"), 0, "")
				diaryEntry("IsFavoriteFrom") = utility.OverrideBlank(activityRow("IsFavoriteFrom"), "")
				'hide attachments if user not trusted for activity.
				If trustedForActivity Then diaryEntry("Attachments") = getAttachments(activityRow("EntityKey"), companyKey, userKey, "tActivity", True)

				' Moving past the last row ends the activity side by setting its cursor to -1.
				If currentActivityIndex > (activities.Rows.Count - 1) Then currentActivityIndex = -1
			ElseIf currentMeetingIndex >= 0 Then
				currentMeetingIndex += 1
				diaryEntry("Entity") = utility.OverrideBlank(meetingRow("Entity"), "Meeting")
				diaryEntry("EntityKey") = meetingRow("EntityKey")
				diaryEntry("Subject") = utility.OverrideBlank(meetingRow("Subject"))
				' The meeting's Description column feeds Notes, so it is searched and displayed as
				' notes; the Notes column goes to Description.
				diaryEntry("Notes") = utility.OverrideBlank(meetingRow("Description"))
				diaryEntry("Description") = utility.OverrideBlank(meetingRow("Notes"))
				' Meeting dates are converted to the user's time zone here, while activity dates
				' are passed through unchanged.
				diaryEntry("SortDate") = utility.ToLocalTime(CDate(meetingRow("SortDate")), CInt(user.TimeZoneIndex), -1, #1/1/1900#, False)
				diaryEntry("EventEnd") = utility.ToLocalTime(CDate(meetingRow("EventEnd")), CInt(user.TimeZoneIndex), -1, #1/1/1900#, False)
				diaryEntry("AllDayEvent") = meetingRow("AllDayEvent")
				diaryEntry("ReplyCount") = 0
				diaryEntry("AssignedUserKey") = utility.OverrideBlank(meetingRow("AssignedUserKey"), 0, "")
				diaryEntry("AssignedUserName") = utility.OverrideBlank(meetingRow("AssignedUserName"))
				diaryEntry("ShowReplyToolbar") = 0
				diaryEntry("Attendees") = getAttendees(meetingRow("EntityKey"), companyKey, attendeeCount:=meetingTotalReplies)
				diaryEntry("AttendeeCount") = meetingTotalReplies
				diaryEntry("LinkedCompanyKey") = utility.OverrideBlank(meetingRow("LinkedCompanyKey"), 0, "")
				diaryEntry("ContactCompanyKey") = utility.OverrideBlank(meetingRow("ContactCompanyKey"), 0, "")
				diaryEntry("ContactName") = utility.OverrideBlank(meetingRow("ContactName"), "")
				'Ensure that the object properties are there so that filteredDiary object is always the same (to avoid AMF3 transient behaviour)
				diaryEntry("IsFavorite") = 0
				diaryEntry("IsFavoriteFrom") = ""
				' Private meetings the caller does not attend get no attachments; the others load
				' attachments stored under "Calendar".
				diaryEntry("Attachments") = If(utility.OverrideBlank(meetingRow("Private"), 0, "") = 1 And utility.OverrideBlank(meetingRow("IsAttendee"), 0, "") = 0, Nothing, getAttachments(meetingRow("EntityKey"), companyKey, userKey, "Calendar", True))

				If currentMeetingIndex > meetings.Rows.Count - 1 Then currentMeetingIndex = -1
			End If
			Return diaryEntry
		End Function

		''' <summary>
		''' Joins attendee user names with ", ". attendeeCount is assigned only inside the Populated
		''' branch; otherwise it keeps the caller's value.
		''' </summary>
		Private Shared Function getAttendees(calendarKey As Long, companyKey As Long, ByRef attendeeCount As Integer) As String
			Dim attendees As String = ""
			Dim d As New GALTEVIO.Framework.DAL
			Dim dt As DataTable
			Dim utility As New GALTEVIO.Framework.Utilities
			d.RemoveParameters(False)
			d.AddParameter("@CompanyKey", companyKey, 0, 0)
			d.AddParameter("@CalendarKey", calendarKey, 0, 0)
			dt = d.ExecuteDataTable("spCalendarManagerGetEventAttendees")

			If d.Populated Then
				attendeeCount = dt.Rows.Count
				For Each dr As DataRow In dt.Rows
					If attendees.Length > 0 Then attendees &= ", "
					attendees &= utility.OverrideBlank(dr("UserName"))
				Next
			End If

			Return attendees
		End Function

		''' <summary>
		''' Joins the UserName values of the activity's email rows with ", ". emailCount is assigned
		''' only inside the Populated branch and otherwise keeps the caller's value.
		''' </summary>
		Private Shared Function getEmailList(activityKey As Long, ByRef emailCount As Integer) As String
			Dim emailAddresses As String = ""
			Dim d As New GALTEVIO.Framework.DAL
			Dim dt As DataTable
			Dim utility As New GALTEVIO.Framework.Utilities

			d.RemoveParameters(False)
			d.AddParameter("@ActivityKey", activityKey, 0, 0)
			dt = d.ExecuteDataTable("sptActivityEmailGetList")

			If d.Populated Then
				emailCount = dt.Rows.Count
				For Each dr As DataRow In dt.Rows
					If emailAddresses.Length > 0 Then emailAddresses &= ", "
					emailAddresses &= utility.OverrideBlank(dr("UserName"))
				Next
			End If

			Return emailAddresses
		End Function

		''' <summary>
		''' The key belongs to whatever entity is given, for example "Calendar" for meetings. With
		''' loadThumbnailPath True and rows present, a ThumbnailPath column is added, built from
		''' "attachments/" plus each row's Path and FileName at size 140; otherwise the table is
		''' returned as loaded.
		''' </summary>
		Public Shared Function getAttachments(activityKey As Long, companyKey As Long, userKey As Long, Optional ByVal entity As String = "tActivity", Optional ByVal loadThumbnailPath As Boolean = True) As DataTable
			Dim d As New GALTEVIO.Framework.DAL()
			d.RemoveParameters(False)
			d.AddParameter("@AssociatedEntity", entity, 0, 0)
			d.AddParameter("@EntityKey", activityKey, 0, 0)
			Dim dtAttachments As DataTable = d.ExecuteDataTable("sptAttachmentGetEntityList")

			If d.Populated And loadThumbnailPath Then
				dtAttachments.Columns.Add("ThumbnailPath", Type.GetType("System.String"))
				For Each drAttachment In dtAttachments.Rows
					drAttachment("ThumbnailPath") = GALTEVIO.Framework.WebDAVUtils.getThumbnailURL("attachments/" & drAttachment("Path"), drAttachment("FileName"), "140", userKey, companyKey, 0, "resource")
				Next
			End If

			Return dtAttachments
		End Function
	End Class
End Namespace
