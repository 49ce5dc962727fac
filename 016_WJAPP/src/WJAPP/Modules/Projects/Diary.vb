' Serves remote requests for project conversation threads: starting a new post, saving posts and
' replies, loading a thread with its recipients, subscribing, sending email and Slack notices, and
' validating import rows through IValidation. Each public handler calls initRequest first and
' returns the prepared response if that fails. It then checks access on the project, task or
' activity, fills data, and ends with setResponse. loadNewPost, getDetails and initReply repeat
' the same Slack block: bot tokens, the user's member ID, a channel ID lookup and store, and a
' membership flag that sendDiaryEmailNotification later needs before it posts. update and
' updateReply turn AutoCloseConnection off around the SQL Server # temp tables they fill, because
' a # table lasts only as long as its session; updateEDI reshapes its request and sends it through
' those same handlers.
Imports System.Web
Imports WJAPI
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.Projects

''' <summary>
''' The request handlers inherit request setup, access checks and response building from
''' ActivityCore; prepImport and validateData serve row-by-row activity import.
''' </summary>
Public Class Diary 
	Inherits WJAPP.Framework.CommonObjects.ActivityCore 
	Implements GALTEVIO.Framework.IValidation

	''' <summary>
	''' Cached options string; loadServerOptions builds options from it only when it is non-empty,
	''' and otherwise reads the company and office settings.
	''' </summary>
	Private webDAVServerOptions As String = ""
	Private wd As GALTEVIO.Framework.WebDAV
	''' <summary>
	''' getWebDAV reads this field and uses the project-scoped WebDAV constructor when it is greater
	''' than zero.
	''' </summary>
	Private projectKey As Long = 0

	''' <summary>
	''' Builds everything the client needs to open a new conversation: the settings package, the
	''' project and task header, a blank custom field set, default recipients and the Slack state.
	''' </summary>
	Public Function loadNewPost(ByVal request As ASObject) As ASObject
		' When initRequest fails it has already built the response, so that response is returned
		' as it is.
		Dim ok As Boolean = initRequest(request, True)
		If Not ok Then
			Return response
		End If

		' Access is checked on the narrowest entity given. With TaskKey 12 the tTask 12 check
		' decides; with TaskKey 0 and ProjectKey 42 the tProject 42 check decides.
		If u.OverrideBlank(parms("TaskKey"), CLng(0)) > 0 Then
			If Not checkAccess("tTask", u.OverrideBlank(parms("TaskKey"), CLng(0))) Then
				Return setResponseAccessDenied()
			End If
		Else
			If Not checkAccess("tProject", u.OverrideBlank(parms("ProjectKey"), CLng(0))) Then
				Return setResponseAccessDenied()
			End If
		End If

		' Settings, activity types and WebDAV setup are packaged only while loaded() is false, so
		' repeat calls on the same session skip that work.
		If Not loaded() Then
			packageSetup(data, , "adminUserSettings", "EmailsVisibleToClient,DefaultActivityTypeKey,DefaultActivityTypeName,RequireActivityType,UseDraftsWithConversations,RestrictClientEmailed", "activitySettings", "tActivityType")
			WebDAVUtils.initWebdav(companyKey, userKey, data)
		End If

		Dim prj As ASObject = New ASObject
		' With no project, the else branch still returns custom fields, a ProjectKey and an empty
		' emails table, so the client receives the same keys either way.
		If u.OverrideBlank(parms("ProjectKey"), CLng(0)) > 0 Then
			Dim r As DataRow = f.GetProjectRow(CLng(parms("ProjectKey")))

			prj("ProjectKey") = r("ProjectKey")
			prj("ProjectNumber") = r("ProjectNumber")
			prj("ProjectName") = r("ProjectName")
			prj("ClientName") = r("ClientName")
			prj("ClientKey") = r("ClientKey")
			prj("AccountManager") = u.OverrideBlank(r("AccountManager"), CLng(0))
			prj("AccountManagerName") = u.OverrideBlank(r("AccountManagerName"), "")
			prj("SlackChannelID") = r("SlackChannelID")

			' Task fields are added to the project header only when a positive TaskKey was sent.
			Dim taskkey As Long = u.OverrideBlank(parms("TaskKey"), CLng(0))
			If taskkey > 0 Then
				Dim t As DataRow = f.GetTaskRow(taskkey)
				prj("TaskKey") = t("TaskKey")
				prj("TaskID") = t("TaskID")
				prj("TaskName") = t("TaskName")
			End If

			' The manager's email is added only when AccountManager is positive and the user row
			' is found.
			Dim managerUserKey As Long = u.OverrideBlank(r("AccountManager"), CLng(0))
			If managerUserKey > 0 Then
				Dim m As DataRow = f.GetUserRow(managerUserKey)
				If Not m Is Nothing Then
					prj("AccountManagerEmail") = u.OverrideBlank(m("Email"), "")
				End If
			End If
			' data("project") is set before the Slack block because that block reads ProjectNumber
			' and SlackChannelID from it and writes its results back into it.
			data("project") = prj

			Dim cfm As GALTEVIO.Framework.CFManager = New GALTEVIO.Framework.CFManager
			' Record key 0 is passed here, while getDetails passes the activity's CustomFieldKey,
			' so a new post gets the company's activity field set without a saved record.
			prj("CF") = cfm.loadCF(cfm.getFieldSetKey(ACTIVITY_ENTITY_ACTIVITY, companyKey), 0, False, userKey, "", False, 0)
			' Default recipients are the project's diary subscribers; TaskKey narrows them only
			' when defaultTaskUsers is true (see getSubscriptions).
			addTable(getSubscriptions(CLng(parms("ProjectKey")), u.OverrideBlank(parms("defaultTaskUsers"), False), taskkey), "emails")

			' The Slack block runs only when the company has both a bot OAuth token and a refresh
			' token and the user has a SlackMemberID. Each failed stage becomes a warning rather
			' than an error, so the rest of the payload is still returned.
			Dim dr As DataRow = f.GetCompanyRow(companyKey)
			If Not dr Is Nothing Then
				'Check for valid authorization
				If u.OverrideBlank(dr("SlackBotUserOAuthToken")) <> "" And u.OverrideBlank(dr("SlackBotUserRefreshToken")) <> "" Then
					'Check if user has a Slack MemberID
					Dim userData As ASObject = u.getASObjectFromDataRow(f.GetUserRow(userKey))
					Dim slackMemberID As String = u.OverrideBlank(userData("SlackMemberID"))

					If slackMemberID <> "" Then
						Dim s As GALTEVIO.Framework.SlackConnect = New GALTEVIO.Framework.SlackConnect(companyKey, timeZoneIndex)
						' The company token is tested first; on failure the warning carries the
						' error field from Slack's reply.
						Dim sr As GALTEVIO.Framework.SlackResponse = s.slackTestAuthToken(timeZoneIndex)

						If sr.hasError = False Then
							'Check if MemberID is valid
							Dim sm As GALTEVIO.Framework.SlackResponse = s.getSlackUserByUserID(slackMemberID)

							' A member ID that Slack cannot find produces the profile warning, and
							' no Slack fields are added.
							If sm.hasError = False Then
								Dim userInChannel As Short = 0

								Dim channelID As String = u.OverrideBlank(data("project")("SlackChannelID"), "")

								' A channel ID already stored on the project is reused. When it is
								' blank, the channel is looked up by project number and, if one is
								' found, saved with sptProjectUpdateSlackChannelID so later loads
								' skip the lookup.
								If channelID.Length = 0 Then
									'Look up the channelID 
									sr = s.getSlackChannelIDFromChannelName(data("project")("ProjectNumber"))
									channelID = u.OverrideBlank(sr.current_id, "")
									If channelID.Length > 0 Then
										'Update project record with channelID
										d.RemoveParameters()
										d.AddParameter("@ProjectKey", parms("ProjectKey"), 0, 0)
										d.AddParameter("@SlackChannelID", channelID, 0, 0)
										d.ExecNonQuery("sptProjectUpdateSlackChannelID")

									End If

								End If

								' Membership is found by scanning the channel's member list for
								' the user's ID. For example, members U1,U2 and member ID U2 give
								' 1. The flag stays 0 when no channel is found, the list is
								' missing, or no entry matches.
								If channelID.Length > 0 Then
									sr = s.getSlackUsersByChannel(data("project")("ProjectNumber"), channelID)
									Dim members As Array = sr.resp("members")

									If Not members Is Nothing Then
										For i As Integer = 0 To members.Length - 1
											If members(i) = slackMemberID Then
												'The user is already a part of this project
												userInChannel = 1

												Exit For

											End If
										Next
									End If

								End If

								'Slack Channel Name / pre-filled in Slack Reply
								data("project")("SlackSafeChannelName") = s.safeSlackChannelName(data("project")("ProjectNumber"))

								' sendDiaryEmailNotification posts to Slack only when the client
								' sends back a non-empty SlackChannelID and SlackUserInChannel 1,
								' so these fields gate that later call.
								data("project")("SlackMemberID") = slackMemberID
								data("project")("SlackChannelID") = channelID
								data("project")("SlackUserInChannel") = userInChannel
							Else
								appendWarning("We were not able to find your Slack Member ID.  Please verify your Slack Member ID is correct in your profile.")
							End If
						Else
							appendWarning("Slack returned an error code: " & sr.resp("error"))
						End If
					End If
				End If
			End If
		Else
			' No project: the custom field set and the ProjectKey sent are still returned, but no
			' Slack data and no recipients.
			Dim cfm As GALTEVIO.Framework.CFManager = New GALTEVIO.Framework.CFManager
			prj("CF") = cfm.loadCF(cfm.getFieldSetKey(ACTIVITY_ENTITY_ACTIVITY, companyKey), 0, False, userKey, "", False, 0)
			prj("ProjectKey") = u.OverrideBlank(parms("ProjectKey"), CLng(0))
			data("project") = prj
			addTable(New DataTable, "emails")
		End If

		Return setResponse()
	End Function

	''' <summary>
	''' Saves a new or edited top-level conversation post, its links and recipients, and its custom
	''' fields; returns the saved ActivityKey.
	''' </summary>
	Public Function update(ByVal request As ASObject) As ASObject
		Dim ok As Boolean = initRequest(request, True)
		If Not ok Then
			Return response
		End If

		' Post fields arrive under data; recipients (emailTo), links (otherlinks) and campaign
		' details (campaignData) are separate parameters.
		Dim vData As ASObject = parms("data")
		Dim projectKey As Long = u.OverrideBlank(vData("ProjectKey"), CLng(0))
		Dim taskKey As Long = u.OverrideBlank(vData("TaskKey"), CLng(0))
		Dim emailTo As Array = parms("emailTo")
		Dim f As Functions = New Functions
		Dim otherLinks As Array = parms("otherlinks")
		Dim campaignData As ASObject = parms("campaignData")
		' Access is checked against the project named in the post data.
		If Not checkAccess("tProject", projectKey) Then
			Return setResponseAccessDenied()
		End If

		Dim sql As String = ""
		Dim subject As String = ""
		Dim cfm As GALTEVIO.Framework.CFManager = New GALTEVIO.Framework.CFManager
		' Or does not short-circuit, so cfm.validate always runs, but a false validateCustomFields
		' lets the save go ahead whatever it returns. When validation blocks the save, nothing is
		' written and cfm.errors comes back under errors.
		If Not u.OverrideBlank(vData("validateCustomFields"), True) Or cfm.validate(vData("CF")) Then

			Dim drProject As DataRow = f.GetProjectRow(projectKey)
			' The connection stays open from here until after sptActivityEmailUpdateFromDiary, so
			' the # temp tables created below stay in the same session as the procedures that
			' follow.
			d.AutoCloseConnection = False

			d.RemoveParameters()
			d.ExecNonQuery(CommandType.Text, "CREATE TABLE #links (Entity varchar(50) NULL, EntityKey int NULL, UpdateFlag int NULL, WebDavPath varchar(2000) NULL, WebDavFileName varchar(500) NULL)", True)

			' Client and vendor logins always save VisibleToClient as 1. For example, a client
			' posting with VisibleToClient 0 still stores 1; other logins use the submitted value.
			Dim visibleToClient = IIf(isClientVendorLogin, 1, u.OverrideBlank(vData("VisibleToClient"), CLng(0)))
			d.RemoveParameters()
			d.AddParameter("@ActivityKey", u.OverrideBlank(vData("ActivityKey"), CLng(0)))
			d.AddParameter("@CompanyKey", companyKey)
			d.AddParameter("@UserKey", userKey)
			d.AddParameter("@ProjectKey", projectKey)
			d.AddParameter("@TaskKey", u.DBValue(taskKey, CLng(0)))
			d.AddParameter("@ActivityTypeKey", u.OverrideBlank(vData("ActivityTypeKey"), CLng(0)))
			d.AddParameter("@VisibleToClient", visibleToClient)
			d.AddParameter("@Subject", u.DBValue(u.OverrideBlank(vData("Subject"))))
			d.AddParameter("@Notes", u.DBValue(u.OverrideBlank(vData("Notes"))))
			d.AddParameter("@RootActivityKey", u.OverrideBlank(vData("RootActivityKey"), CLng(0)))
			d.AddParameter("@CreatedFromSlack", u.OverrideBlank(vData("CreatedFromSlack"), CLng(0)))
			d.AddParameter("@SentToSlack", u.OverrideBlank(vData("SentToSlack"), CLng(0)))

			' ActivityKey 0 in the post data marks a new post.
			d.ExecNonQuery("sptActivityUpdateDiary")
			' The procedure's return value is the saved activity's key; every later step and the
			' response use it, never the key that was sent in.
			Dim activityKey As Long = d.ReturnValue()

			response("ActivityKey") = activityKey

			' Posts created from Slack store the Slack thread timestamp;
			' sendDiaryEmailNotification reads SlackThreadTS from a parent row to thread replies
			' under it.
			If u.OverrideBlank(vData("CreatedFromSlack"), CLng(0)) = 1 Then
				d.RemoveParameters()
				d.AddParameter("@ActivityKey", activityKey)
				d.AddParameter("@SlackThreadTS", u.OverrideBlank(vData("SlackTS")))
				d.ExecNonQuery("sptActivityUpdateSlackThreadTS")
			End If

			' Runs for both new and edited posts, after the saved key is known.
			diaryUpdatedRTN(companyKey, userKey, activityKey, "tProject", projectKey)

			' Event and app-history logging happens only for new posts. A project post's history
			' subject joins number, name and subject, e.g. P100 - Website - Kickoff.
			If u.OverrideBlank(vData("ActivityKey"), CLng(0)) = 0 Then
				If projectKey > 0 Then
					Dim projectNumber As String = u.OverrideBlank(drProject("ProjectNumber"), "")
					Dim projectName As String = u.OverrideBlank(drProject("ProjectName"), "")
					subject = projectNumber + " - " + projectName + " - " + u.OverrideBlank(vData("Subject"))
					f.LogEvent(userKey, ACTIVITY_ENTITY_ACTIVITY, activityKey, "Conversation Added", projectKey, "Conversation " & u.OverrideBlank(vData("Subject")) & " was added", u.OverrideBlank(drProject("ProjectNumber"), ""))
					f.logAppHistory(companyKey, userKey, "Activities", "projects.diary.thread", activityKey, subject, , "i-activities")
				ElseIf u.OverrideBlank(campaignData("CampaignKey")) Then
					f.LogEvent(userKey, ACTIVITY_ENTITY_ACTIVITY, activityKey, "Activity Added", projectKey, "Conversation " & u.OverrideBlank(vData("Subject")) & " was added", u.OverrideBlank(campaignData("CampaignID"), ""), "", campaignData("CampaignKey"))
					f.logAppHistory(companyKey, userKey, "Activities", "campaigns.diary.thread", activityKey, vData("Subject"), , "i-activities", , "{'campaignKey':" & campaignData("CampaignKey") & "}")
				End If
			End If

			'mark the post as read to remove from the desktop
			Dim desk As WJAPP.Framework.Desktop = New WJAPP.Framework.Desktop
			' Marks the new activity read for the author.
			desk.markRead("tActivity", activityKey, userKey)

			' #UserKeys receives one row per recipient with a positive UserKey; recipients without
			' one (UserKey 0 or missing) are skipped before sptActivityEmailUpdateFromDiary runs
			' in the same session.
			sql = "CREATE TABLE #UserKeys (UserKey int NULL, IsClient int NULL)"
			d.RemoveParameters()
			d.ExecNonQuery(CommandType.Text, sql)

			' A missing otherlinks array skips linking; each link is inserted against the saved
			' activity with its Entity and EntityKey.
			If Not otherLinks Is Nothing Then
				Dim link As ASObject
				For Each link In otherLinks
					d.RemoveParameters()
					d.AddParameter("@ActivityKey", activityKey)
					d.AddParameter("@Entity", u.OverrideBlank(link("Entity")))
					d.AddParameter("@EntityKey", u.OverrideBlank(link("EntityKey"), CLng(0)))
					d.AddParameter("@Action", "insert")
					d.ExecNonQuery("sptActivityLinkUpdatePlat")
				Next link
			End If

			' emailTo is read without a null check, so callers must send an array, even an empty
			' one; updateEDI builds it from project subscribers.
			For i As Integer = 0 To emailTo.Length - 1
				Dim a As ASObject = CType(emailTo(i), ASObject)
				Dim emailUserKey As Long = u.OverrideBlank(a("UserKey"), CLng(0))
				If emailUserKey > 0 Then
					sql = "INSERT #UserKeys (UserKey) VALUES (" & emailUserKey & ")"
					d.ExecNonQuery(CommandType.Text, sql)
				End If
			Next

			d.RemoveParameters()
			d.AddParameter("@ActivityKey", activityKey)
			d.ExecNonQuery("sptActivityEmailUpdateFromDiary")

			' Auto close is restored once the last step that follows the temp table inserts has
			' run.
			d.AutoCloseConnection = True

			' The author is added as a recipient with OriginalUser 1, while updateEmail adds other
			' recipients with OriginalUser 0.
			d.RemoveParameters()
			d.AddParameter("@ActivityKey", activityKey)
			d.AddParameter("@UserKey", userKey)
			d.AddParameter("@UserLeadKey", DBNull.Value)
			d.AddParameter("@Action", "insert")
			d.AddParameter("@OriginalUser", 1)
			d.ExecNonQuery("sptActivityEmailUpdate")

			' Custom fields are saved last, keyed to the saved activity.
			cfm.save(vData("CF"), ACTIVITY_ENTITY_ACTIVITY, activityKey, userKey)

		Else
			response("errors") = cfm.errors.toArray
		End If

		Return setResponse()
	End Function

	''' <summary>
	''' Loads one conversation for display: the activity row, attachments, recipients, files, links,
	''' custom fields and the Slack state.
	''' </summary>
	Public Function getDetails(ByVal request As ASObject) As ASObject
		Dim ok As Boolean = initRequest(request, True)
		If Not ok Then
			Return response
		End If

		If Not checkAccess("tActivity", u.OverrideBlank(parms("ActivityKey"), CLng(0))) Then
			Return setResponseAccessDenied()
		End If

		If Not loaded() Then
			' This package adds the rights named in the second string, alongside the activity
			' settings and types.
			packageSetup(data, , "prjnotes,prjnotesedit,prjEditOthersDiary,deleteActivities", "RequireActivityType,UseDraftsWithConversations,RestrictClientEmailed", "activitySettings", "tActivityType")
			WebDAVUtils.initWebdav(companyKey, userKey, data)
		End If

		Dim rootActivityKey As Long = 0
		Dim vRow As DataRow = Nothing
		d.RemoveParameters()
		d.AddParameter("@ActivityKey", u.OverrideBlank(parms("ActivityKey"), CLng(0)))
		d.AddParameter("@ProjectKey", DBNull.Value)
		d.AddParameter("@UserKey", userKey)
		Dim ds As DataSet = d.ExecuteDataset("sptActivityGetDiaryDetail")
		' All detail loading depends on the first result set having rows; otherwise the response
		' carries no activity.
		If Not ds Is Nothing AndAlso ds.Tables(0).Rows.Count > 0 Then
			Try
				If ds.Tables(0).Rows.Count > 0 Then
					vRow = ds.Tables(0).Rows(0)
					rootActivityKey = u.OverrideNull(vRow("RootActivityKey"), CLng(0))
				End If
			Catch x As Exception
			End Try
			' Result sets are read by position: 0 is the activity, 1 attachments, 2 recipients and
			' 4 files. The procedure's result order must stay in step with these indexes.
			data("activity") = u.getASObjectFromDataRow(ds.Tables(0).Rows(0))
			addTable(ds.Tables(1), "attachments")
			addTable(ds.Tables(2), "emailTo")
			addTable(ds.Tables(4), "files")

			d.RemoveParameters()
			d.AddParameter("@ActivityKey", u.OverrideBlank(parms("ActivityKey"), CLng(0)))
			' Links come from a separate procedure keyed by the same ActivityKey.
			addTable(d.ExecuteDataTable("sptActivityGetLinks"), "links")
			Dim cfm As GALTEVIO.Framework.CFManager = New GALTEVIO.Framework.CFManager
			' The activity's own CustomFieldKey selects the saved values; a null key becomes 0.
			data("activity")("CF") = cfm.loadCF(cfm.getFieldSetKey(ACTIVITY_ENTITY_ACTIVITY, companyKey), u.OverrideNull(vRow("CustomFieldKey"), CLng(0)), False, userKey, "", False, 0)

			'Slack Integration
			Dim dr As DataRow = f.GetCompanyRow(companyKey)
			' Same Slack sequence as loadNewPost, but it reads and writes data("activity") and
			' takes ProjectNumber and SlackChannelID from the activity row.
			If Not dr Is Nothing Then
				'Check for valid authorization
				If u.OverrideBlank(dr("SlackBotUserOAuthToken")) <> "" And u.OverrideBlank(dr("SlackBotUserRefreshToken")) <> "" Then
					'Check if user has a Slack MemberID
					Dim userData As ASObject = u.getASObjectFromDataRow(f.GetUserRow(userKey))
					Dim slackMemberID As String = u.OverrideBlank(userData("SlackMemberID"))

					If slackMemberID <> "" Then
						Dim s As GALTEVIO.Framework.SlackConnect = New GALTEVIO.Framework.SlackConnect(companyKey, timeZoneIndex)
						Dim sr As GALTEVIO.Framework.SlackResponse = s.slackTestAuthToken(timeZoneIndex)

						If sr.hasError = False Then
							'Check if MemberID is valid
							Dim sm As GALTEVIO.Framework.SlackResponse = s.getSlackUserByUserID(slackMemberID)

							If sm.hasError = False Then
								Dim userInChannel As Short = 0

								Dim channelID As String = u.OverrideBlank(data("activity")("SlackChannelID"), "")

								If channelID.Length = 0 Then
									'Look up the channelID 
									sr = s.getSlackChannelIDFromChannelName(data("activity")("ProjectNumber"))
									channelID = u.OverrideBlank(sr.current_id, "")
									If channelID.Length > 0 Then
										'Update project record with channelID
										d.RemoveParameters()
										d.AddParameter("@ProjectKey", parms("ProjectKey"), 0, 0)
										d.AddParameter("@SlackChannelID", channelID, 0, 0)
										d.ExecNonQuery("sptProjectUpdateSlackChannelID")

									End If

								End If

								If channelID.Length > 0 Then
									sr = s.getSlackUsersByChannel(data("activity")("ProjectNumber"), channelID)
									Dim members As Array = sr.resp("members")

									If Not members Is Nothing Then
										For i As Integer = 0 To members.Length - 1
											If members(i) = slackMemberID Then
												'The user is already a part of this project
												userInChannel = 1

												Exit For

											End If
										Next
									End If

								End If

								'Slack Channel Name / pre-filled in Slack Reply
								data("activity")("SlackSafeChannelName") = s.safeSlackChannelName(data("activity")("ProjectNumber"))

								data("activity")("SlackMemberID") = slackMemberID
								data("activity")("SlackChannelID") = channelID
								data("activity")("SlackUserInChannel") = userInChannel
							Else
								appendWarning("We were not able to find your Slack Member ID.  Please verify your Slack Member ID is correct in your profile.")
							End If
						Else
							appendWarning("Slack returned an error code: " & sr.resp("error"))
						End If
					End If
				End If
			End If

		End If

		Return setResponse()
	End Function
	''' <summary>
	''' Returns recent activities for the session's company, filtered by the requested
	''' ActivityEntity with ACTIVITY_ENTITY_ACTIVITY as the fallback value.
	''' </summary>
	Public Function getRecentConversations(ByVal request As ASObject) As ASObject

		Dim ok As Boolean = initRequest(request, True, False)
		If Not ok Then
			Return response
		End If

		d.RemoveParameters()
		d.AddParameter("@CompanyKey", companyKey, 0, 0)
		d.AddParameter("@ActivityEntity", u.OverrideBlank(parms("ActivityEntity"), ACTIVITY_ENTITY_ACTIVITY), 0, 0)
		data.Add("activities", d.ExecuteDataTable("spApiActivityGetRecent"))
		Return setResponse()

	End Function


	''' <summary>
	''' Prepares the reply form: parent post fields, current recipients, default project
	''' subscribers, the full thread with recipient names, custom fields and the Slack state.
	''' </summary>
	Public Function initReply(ByVal request As ASObject) As ASObject
		Dim ok As Boolean = initRequest(request, True)
		If Not ok Then
			Return response
		End If

		' The prjnotes right name is passed to the project check only for staff logins; client and
		' vendor logins pass an empty string.
		Dim prjnotes As String = String.Empty
		If Not isClientVendorLogin Then prjnotes = "prjnotes"

		If Not loaded() Then
			packageSetup(data, , , "UseDraftsWithConversations,RestrictClientEmailed", "activitySettings", "")
			WebDAVUtils.initWebdav(companyKey, userKey, data)
		End If
		Dim parentActivityKey As Long = u.OverrideBlank(parms("ActivityKey"), CLng(0))
		Dim projectKey As Long = u.OverrideBlank(parms("LinkedProjectKey"), CLng(0))

		d.RemoveParameters()
		d.AddParameter("@ActivityKey", parentActivityKey)
		Dim dr As DataRow = d.ExecuteDataRow("sptActivityGet")
		' The parent's project wins. The LinkedProjectKey from the request is used only when the
		' parent has none, e.g. a null parent project with LinkedProjectKey 7 resolves to 7.
		Dim vProjectKey As Long = u.OverrideNull(dr("ProjectKey"), CLng(0))
		Dim taskKey As Long = u.OverrideNull(dr("TaskKey"), CLng(0))

		If vProjectKey = 0 Then vProjectKey = projectKey

		' The parent activity and the resolved project must both pass; OrElse skips the project
		' check once the activity check fails.
		If Not checkAccess("tActivity", parentActivityKey) OrElse Not checkAccess("tProject", vProjectKey, prjnotes) Then
			Return setResponseAccessDenied()
		End If

		' reply copies parent fields; its ProjectKey is the parent's value, which can be null even
		' when vProjectKey came from the request.
		Dim reply As ASObject = New ASObject
		reply("ParentActivityKey") = dr("ActivityKey")
		reply("Subject") = dr("Subject")
		reply("OriginalPost") = dr("Notes")
		reply("ProjectKey") = dr("ProjectKey")
		reply("OriginatorUserKey") = dr("OriginatorUserKey")
		reply("AddedByKey") = dr("AddedByKey")
		reply("ContactCompanyKey") = dr("ContactCompanyKey")
		reply("GLCompanyKey") = dr("GLCompanyKey")
		reply("ProjectNumber") = dr("ProjectNumber")
		reply("SlackChannelID") = dr("SlackChannelID")
		data.Add("reply", reply)

		d.RemoveParameters()
		d.AddParameter("@ActivityKey", parentActivityKey)
		' emails holds the parent's current recipients; defaultEmails is added only when a project
		' was resolved.
		addTable(d.ExecuteDataTable("sptActivityEmailGetList"), "emails")

		If vProjectKey > 0 Then
			addTable(getSubscriptions(vProjectKey, False, taskKey), "defaultEmails")
		End If


		'get thread
		d.RemoveParameters()
		d.AddParameter("@ActivityKey", parentActivityKey)
		' The Rights instance supplies the time zone used to convert each thread row's
		' DateUpdated.
		Dim r As Rights = New Rights(userKey, True)
		d.RemoveParameters()
		d.AddParameter("@CompanyKey", companyKey)
		d.AddParameter("@Entity", "tProject")
		d.AddParameter("@EntityKey", vProjectKey)
		d.AddParameter("@StartDate", SqlDbType.SmallDateTime, DBNull.Value)
		d.AddParameter("@EndDate", SqlDbType.SmallDateTime, DBNull.Value)
		d.AddParameter("@VisibleToClient", SqlDbType.TinyInt, 0)
		d.AddParameter("@UserKey", DBNull.Value)
		d.AddParameter("@SubscribedUserKey", userKey)
		d.AddParameter("@ActivityKey", parentActivityKey)
		d.AddParameter("@IncludeActivities", 1)
		' The thread query names the resolved project and the parent ActivityKey, with no date
		' range and the session user as the subscriber.
		Dim ds As DataSet = d.ExecuteDataset("sptActivityGetDiary")
		' An extra string column lets each thread row carry its recipient names to the client.
		ds.Tables(0).Columns.Add("EmailRecipients", GetType(System.String))

		' For each thread row, DateUpdated is shifted to the user's time zone and the recipients
		' are read from the second result set of sptActivityGetDetail. This costs one extra
		' procedure call per row.
		For Each drDiary As DataRow In ds.Tables(0).Rows
			u.RowToLocalTime(drDiary, "DateUpdated", r.TimeZoneIndex)

			d.RemoveParameters()
			d.AddParameter("ActivityKey", drDiary("ActivityKey"))
			Dim dsEmailUsers As DataSet = d.ExecuteDataset("sptActivityGetDetail")

			Dim dtEmailTo As New DataTable
			dtEmailTo = dsEmailUsers.Tables(1)
			Dim emailRecipients As String = getUserNames(dtEmailTo)
			' OriginalEmailsSent is filled from the current recipient names only when it is blank
			' and SendNotification is 1; otherwise the stored value stays.
			If (u.OverrideBlank(drDiary("OriginalEmailsSent"), "").Length = 0 And u.OverrideBlank(drDiary("SendNotification"), CLng(0)) = 1) Then
				drDiary("OriginalEmailsSent") = emailRecipients
			End If

			drDiary.BeginEdit()
			drDiary("EmailRecipients") = emailRecipients
			drDiary.EndEdit()


		Next

		data.Add("thread", ds.Tables(0))
		Dim cfm As GALTEVIO.Framework.CFManager = New GALTEVIO.Framework.CFManager
		' Custom fields come from the first thread row and are added only when its CustomFieldKey
		' is positive, so data("CF") can be absent.
		If ds.Tables(0).Rows.Count > 0 Then
			Dim drActivity As DataRow = ds.Tables(0).Rows(0)
			If u.OverrideNull(drActivity("CustomFieldKey"), CLng(0)) > 0 Then
				data("CF") = cfm.loadCF(cfm.getFieldSetKey(ACTIVITY_ENTITY_ACTIVITY, companyKey), CLng(drActivity("CustomFieldKey")), False, userKey, "", False, 0)
			End If
		End If

		'Slack Integration
		Dim dr2 As DataRow = f.GetCompanyRow(companyKey)
		' Same Slack sequence, on data("reply"). A channel found by name is saved against the
		' parent row's ProjectKey.
		If Not dr2 Is Nothing Then
			'Check for valid authorization
			If u.OverrideBlank(dr2("SlackBotUserOAuthToken")) <> "" And u.OverrideBlank(dr2("SlackBotUserRefreshToken")) <> "" Then
				'Check if user has a Slack MemberID
				Dim userData As ASObject = u.getASObjectFromDataRow(f.GetUserRow(userKey))
				Dim slackMemberID As String = u.OverrideBlank(userData("SlackMemberID"))

				If slackMemberID <> "" Then
					Dim s As GALTEVIO.Framework.SlackConnect = New GALTEVIO.Framework.SlackConnect(companyKey, timeZoneIndex)
					Dim sr As GALTEVIO.Framework.SlackResponse = s.slackTestAuthToken(timeZoneIndex)

					If sr.hasError = False Then
						'Check if MemberID is valid
						Dim sm As GALTEVIO.Framework.SlackResponse = s.getSlackUserByUserID(slackMemberID)

						If sm.hasError = False Then
							Dim userInChannel As Short = 0

							Dim channelID As String = u.OverrideBlank(data("reply")("SlackChannelID"), "")

							If channelID.Length = 0 Then
								'Look up the channelID 
								sr = s.getSlackChannelIDFromChannelName(data("reply")("ProjectNumber"))
								channelID = u.OverrideBlank(sr.current_id, "")
								If channelID.Length > 0 Then
									'Update project record with channelID
									d.RemoveParameters()
									d.AddParameter("@ProjectKey", dr("ProjectKey"), 0, 0)
									d.AddParameter("@SlackChannelID", channelID, 0, 0)
									d.ExecNonQuery("sptProjectUpdateSlackChannelID")

								End If

							End If

							If channelID.Length > 0 Then
								sr = s.getSlackUsersByChannel(data("reply")("ProjectNumber"), channelID)
								Dim members As Array = sr.resp("members")

								If Not members Is Nothing Then
									For i As Integer = 0 To members.Length - 1
										If members(i) = slackMemberID Then
											'The user is already a part of this project
											userInChannel = 1

											Exit For

										End If
									Next
								End If

							End If

							'Slack Channel Name / pre-filled in Slack Reply
							data("reply")("SlackSafeChannelName") = s.safeSlackChannelName(data("reply")("ProjectNumber"))

							data("reply")("SlackMemberID") = slackMemberID
							data("reply")("SlackChannelID") = channelID
							data("reply")("SlackUserInChannel") = userInChannel
						Else
							appendWarning("We were not able to find your Slack Member ID.  Please verify your Slack Member ID is correct in your profile.")
						End If
					Else
						appendWarning("Slack returned an error code: " & sr.resp("error"))
					End If
				End If
			End If
		End If

		Return setResponse()
	End Function

	''' <summary>
	''' Saves a new or edited reply, and before that resets the parent thread's recipient list from
	''' the client's lists.
	''' </summary>
	Public Function updateReply(ByVal request As ASObject) As ASObject
		Dim ok As Boolean = initRequest(request, True)
		If Not ok Then
			Return response
		End If

		Dim prjnotes As String = String.Empty
		If Not isClientVendorLogin Then prjnotes = "prjnotes"

		Dim projectKey As Long = u.OverrideBlank(parms("data")("ProjectKey"), CLng(0))
		Dim taskKey As Long = u.OverrideBlank(parms("data")("TaskKey"), CLng(0))
		' The task is checked when one is given, otherwise the project; staff logins also pass the
		' prjnotes right name.
		If taskKey > 0 Then
			If Not checkAccess("tTask", taskKey, prjnotes) Then
				Return setResponseAccessDenied()
			End If
		Else
			If Not checkAccess("tProject", projectKey, prjnotes) Then
				Return setResponseAccessDenied()
			End If
		End If
		Dim vdata As ASObject = parms("data")
		Dim activityKey As Long = u.OverrideBlank(vdata("ActivityKey"), CLng(0))

		Dim vParentRow As DataRow = Nothing

		Dim db As GALTEVIO.Framework.DBSession = New GALTEVIO.Framework.DBSession
		db.Load("user", userKey)

		' The parent is checked and its row kept; a new reply later logs against this row's
		' ProjectKey, Subject and ProjectNumber, so it needs a positive ParentActivityKey.
		If u.OverrideBlank(vdata("ParentActivityKey"), CLng(0)) > 0 Then
			If Not checkAccess("tActivity", u.OverrideBlank(vdata("ParentActivityKey"), CLng(0))) Then
				Return setResponseAccessDenied()
			End If
			vParentRow = f.GetActivityRow(u.OverrideBlank(vdata("ParentActivityKey"), CLng(0)))
		End If

		' #CurrentUserKeys holds each entry in currentEmails with a positive UserKey.
		' sptActivityEmailDeleteFromReply then runs on the same open connection with the parent's
		' key, after which auto close is restored.
		Dim sql As String = "CREATE TABLE #CurrentUserKeys (UserKey int NULL, IsClient int NULL)"
		d.AutoCloseConnection = False
		d.RemoveParameters()
		d.ExecNonQuery(CommandType.Text, sql)
		Dim currentEmails As Object() = parms("currentEmails")
		For i As Integer = 0 To currentEmails.Length - 1
			Dim email As ASObject = currentEmails(i)
			Dim emailUserKey As Long = u.OverrideBlank(email("UserKey"), CLng(0))
			If emailUserKey > 0 Then
				sql = "INSERT #CurrentUserKeys (UserKey) VALUES (" & emailUserKey & ")"
				d.ExecNonQuery(CommandType.Text, sql)
			End If
		Next


		d.RemoveParameters()
		d.AddParameter("@ActivityKey", u.OverrideBlank(vdata("ParentActivityKey"), CLng(0)))
		d.ExecNonQuery("sptActivityEmailDeleteFromReply")
		d.AutoCloseConnection = True

		' Every entry in emails is added to the parent activity, not to the reply itself.
		Dim emails As Object() = parms("emails")
		For Each email As Object In emails
			updateEmail(email, CLng(vdata("ParentActivityKey")))
		Next

		' ActivityKey 0 creates a reply with sptActivityReply. A negative return value means the
		' parent was not found: the error is logged and returned, and diaryUpdatedRTN is skipped.
		If activityKey = 0 Then
			d.RemoveParameters()
			d.AddParameter("@ParentActivityKey", u.OverrideBlank(vdata("ParentActivityKey"), CLng(0)))
			d.AddParameter("@UserKey", userKey)
			d.AddParameter("@Notes", u.DBValue(vdata("Notes")))
			d.AddParameter("@SentToSlack", u.OverrideBlank(vdata("SentToSlack"), CLng(0)))
			d.AddParameter("@CreatedFromSlack", u.OverrideBlank(vdata("CreatedFromSlack"), CLng(0)))
			d.ExecNonQuery("sptActivityReply")
			activityKey = d.ReturnValue()
			If activityKey < 0 Then
				u.logError("Error during Conversation reply. Unable to find parent. ParentActivityKey = " & u.OverrideBlank(vdata("ParentActivityKey"), CLng(0)))
				appendError("Error during Conversation reply. Unable to find parent. ParentActivityKey = " & u.OverrideBlank(vdata("ParentActivityKey"), CLng(0)), "row")
				Return setResponse() 'invalid parent activity key - should never happen
			End If
			' The event is recorded under the parent's project and subject.
			f.LogEvent(userKey, ACTIVITY_ENTITY_ACTIVITY, activityKey, "Conversation Reply Added", CLng(vParentRow("ProjectKey")), "Conversation Reply was added to conversation " & u.OverrideBlank(vParentRow("Subject")), u.OverrideBlank(vParentRow("ProjectNumber"), ""))

		Else
			' Edits an existing reply's notes and Slack flags in place.
			d.RemoveParameters()
			d.AddParameter("@ActivityKey", activityKey)
			d.AddParameter("@UserKey", userKey)
			d.AddParameter("@Notes", u.DBValue(vdata("Notes")))
			d.AddParameter("@SentToSlack", u.OverrideBlank(vdata("SentToSlack"), CLng(0)))
			d.AddParameter("@CreatedFromSlack", u.OverrideBlank(vdata("CreatedFromSlack"), CLng(0)))
			d.ExecNonQuery("sptActivityUpdateReply")
		End If
		response("ActivityKey") = activityKey

		' Uses the ProjectKey from the request data, the same one the access check used.
		diaryUpdatedRTN(companyKey, userKey, activityKey, "tProject", projectKey)

		Return setResponse()
	End Function

	''' <summary>
	''' Adds each recipient in emails to ParentActivityKey. Existing recipients are kept, because no
	''' delete step runs first as it does in updateReply.
	''' </summary>
	Public Function addEmails(ByVal request As ASObject) As ASObject
		Dim ok As Boolean = initRequest(request, True, False)
		If Not ok Then
			Return response
		End If

		Dim emails As Object() = parms("emails")
		For Each email As Object In emails
			updateEmail(email, CLng(parms("ParentActivityKey")))
		Next

		Return setResponse()
	End Function

	''' <summary>
	''' canDeleteActivities and canEditOtherActivities are set before the access check and the
	''' delete, so both run with these flags on.
	''' </summary>
	Public Function deleteThread(ByVal request As ASObject) As ASObject
		Dim ok As Boolean = initRequest(request, True, False)
		If Not ok Then
			Return response
		End If

		canDeleteActivities = True
		canEditOtherActivities = True
		Dim activityKey As Long = u.OverrideBlank(parms("activityKey"), CLng(0))
		If Not checkAccess("tActivity", activityKey) Then
			Return setResponseAccessDenied()
		End If
		deleteActivityByKey(activityKey, userKey, companyKey)

		Return setResponse()

	End Function

	''' <summary>
	''' Returns the project's client contacts after a project access check.
	''' </summary>
	Public Function getClient(ByVal request As ASObject) As ASObject
		Dim ok As Boolean = initRequest(request, True, False)
		If Not ok Then
			Return response
		End If

		Dim cf As CustomFields = New CustomFields
		Dim tabindex As Long = 0
		Dim activityKey As Long = u.OverrideBlank(parms("ActivityKey"), CLng(0))
		Dim clientVendorLogin As Integer = CInt(u.OverrideBlank(parms("ClientVendorLogin"), CLng(0)))
		If Not checkAccess("tProject", u.OverrideBlank(parms("ProjectKey"), CLng(0))) Then
			Return setResponseAccessDenied()
		End If

		d.RemoveParameters()
		d.AddParameter("@ProjectKey", u.OverrideBlank(parms("ProjectKey"), CLng(0)))
		addTable(d.ExecuteDataTable("sptActivityGetDiaryClient"), "clientContacts")


		Return setResponse()
	End Function

	''' <summary>
	''' Joins UserName values with a comma and a space in row order; a null name adds an empty
	''' string. For example, rows A and B give "A, B", and a Nothing table gives "". It is Shared,
	''' so it makes its own Utilities instance.
	''' </summary>
	Public Shared Function getUserNames(ByRef dtEmailTo As DataTable) As String 'for discussions
		Dim currentRecipients As String = ""
		If dtEmailTo Is Nothing Then Return currentRecipients

		Dim drUser As DataRow
		Dim u As Utilities = New Utilities

		For Each drUser In dtEmailTo.Rows
			If Len(currentRecipients) = 0 Then
				currentRecipients = u.OverrideNull(drUser("UserName"), "")
			Else
				currentRecipients = currentRecipients & ", " & u.OverrideNull(drUser("UserName"), "")
			End If
		Next

		Return currentRecipients
	End Function

	''' <summary>
	''' The userKey parameter lets the caller name the user to subscribe, with the session user as
	''' the fallback value; the unsubscribe flag is passed through to sptActivitySubscribeDiary.
	''' </summary>
	Public Function subscribeDiary(ByVal request As ASObject) As ASObject
		Dim ok As Boolean = initRequest(request, True)
		If Not ok Then
			Return response
		End If

		If Not checkAccess("tActivity", u.OverrideBlank(parms("activityKey"), CLng(0))) Then
			Return setResponseAccessDenied()
		End If

		d.RemoveParameters()
		d.AddParameter("@ActivityKey", u.OverrideBlank(parms("activityKey"), CLng(0)))
		d.AddParameter("@UserKey", u.OverrideBlank(parms("userKey"), userKey))
		d.AddParameter("@Unsubscribe", u.OverrideBlank(parms("unsubscribe"), CLng(0)))
		d.ExecNonQuery("sptActivitySubscribeDiary")

		Return setResponse()
	End Function

	''' <summary>
	''' Stores the SendNotification flag, sends the email notice when it is positive, and can also
	''' post the message to the project's Slack channel.
	''' </summary>
	Public Function sendDiaryEmailNotification(ByVal request As ASObject) As ASObject
		Dim ok As Boolean = initRequest(request, True, False)
		If Not ok Then Return setResponse()

		If Not checkAccess("tActivity", u.OverrideBlank(parms("ActivityKey"), CLng(0))) Then
			Return setResponseAccessDenied()
		End If

		d.RemoveParameters()
		d.AddParameter("@ActivityKey", u.OverrideBlank(parms("ActivityKey"), CLng(0)))
		d.AddParameter("@SendNotification", u.OverrideBlank(parms("sendNotification"), CLng(1)))
		d.ExecNonQuery("sptActivityUpdateSendNotification")

		' The same flag that was just stored decides whether email goes out; the action falls back
		' to update and the personal message is empty.
		If u.OverrideBlank(parms("sendNotification"), CLng(1)) > 0 Then
			Dim activityKey = u.OverrideNull(parms("ActivityKey"), CLng(0))
			Dim action As String = u.OverrideNull(parms("Action"), "update")
			Dim personalMessage As String = ""

			sendEmailNotification(activityKey, action, personalMessage, Nothing, False, u.OverrideBlank(parms("OverrideFromEmail")), Nothing)
		End If

		' All three conditions are needed: a channel ID, SlackUserInChannel 1 and SentToSlack 1,
		' which mirror the fields the load methods return.
		If u.OverrideBlank(parms("SlackChannelID")) <> "" And u.OverrideBlank(parms("SlackUserInChannel"), CLng(0)) = 1 And u.OverrideBlank(parms("SentToSlack"), CLng(0)) = 1 Then
			d.RemoveParameters()
			d.AddParameter("@ActivityKey", parms("ActivityKey"), 0, 0)

			Dim ds = d.ExecuteDataset("sptActivityGetDetail")

			Dim projectKey As Long = 0
			Dim parentThreadTS As String = ""

			Dim slackChannelID As String = u.OverrideBlank(parms("SlackChannelID"))

			' For a reply, the parent's SlackThreadTS is passed so the message lands in the
			' existing Slack thread; a top-level post sends an empty timestamp.
			If ds.Tables(0).Rows.Count > 0 Then
				Dim dr As DataRow = ds.Tables(0).Rows(0)
				projectKey = u.OverrideBlank(dr("ProjectKey"), "")

				If u.OverrideBlank(dr("ParentActivityKey"), CLng(0)) > 0 Then
					'There is a parent, so get the parent Activity Row and find the TS field for this thread
					Dim pr As DataRow = f.GetActivityRow(u.OverrideBlank(dr("ParentActivityKey"), CLng(0)))

					parentThreadTS = u.OverrideBlank(pr("SlackThreadTS"), "")
				End If

			End If


			Dim s As GALTEVIO.Framework.SlackConnect = New GALTEVIO.Framework.SlackConnect(companyKey, timeZoneIndex)
			Dim mesg As String = parms("Message")
			' The subject is wrapped in asterisks, which Slack shows as bold, on its own line;
			' subject Kickoff and message Hi give *Kickoff*, a newline, then Hi.
			mesg = "*" & parms("Subject") & "*" & Environment.NewLine & mesg
			Dim sr = s.getSlackUserByUserID(CStr(parms("SlackMemberID")))

			' The poster shown is the Slack display_name, with real_name as the fallback, plus the
			' image_48 avatar from the same profile.
			Dim sms As GALTEVIO.Framework.SlackResponse = s.createSlackMessage(companyKey, u.OverrideBlank(sr.resp("user")("profile")("display_name"), sr.resp("user")("profile")("real_name")), slackChannelID, parms("ProjectNumber"), sr.resp("user")("profile")("image_48"), u.OverrideBlank(parms("Subject")), mesg, parentThreadTS)
			' On failure a row error is added and the Slack error is logged; on success the sent
			' text is logged.
			If sms.hasError Then
				appendError("Slack was unable to send the message to the channel: " & sms.errorMessage, "row")
				s.insertSlackLog(userKey, companyKey, "CreateMessage", sr.resp("user")("id"), sr.resp("user")("team_id"), "out", , sms.errorMessage, projectKey)
			Else
				s.insertSlackLog(userKey, companyKey, "CreateMessage", sr.resp("user")("id"), sr.resp("user")("team_id"), "out", mesg, , projectKey)
				' When Slack returns a ts, it is stored as this activity's SlackThreadTS, so later
				' replies can be threaded under it.
				If u.OverrideBlank(sms.resp("ts")) <> "" Then
					'Update the TS field in Thread Starter
					d.RemoveParameters()
					d.AddParameter("@ActivityKey", u.OverrideBlank(parms("ActivityKey"), CLng(0)))
					d.AddParameter("@SlackThreadTS", sms.resp("ts"))
					d.ExecNonQuery("sptActivityUpdateSlackThreadTS")
				End If
			End If
		End If


		Return setResponse()
	End Function

	''' <summary>
	''' Adds one recipient, a user or a lead, to the given activity with OriginalUser 0, and shares
	''' the procedure that update uses for the author.
	''' </summary>
	Private Sub updateEmail(ByVal email As Object, ByVal parentActivityKey As Long)
		d.RemoveParameters()
		d.AddParameter("@ActivityKey", parentActivityKey)
		d.AddParameter("@UserKey", u.DBValue(email("UserKey")))
		d.AddParameter("@UserLeadKey", u.DBValue(email("UserLeadKey")))
		d.AddParameter("@Action", "insert")
		d.AddParameter("@OriginalUser", 0)
		d.ExecNonQuery("sptActivityEmailUpdate")
	End Sub 'updateEmail


	''' <summary>
	''' After an upload, each file whose name differs from its safe form is renamed, but only when
	''' the server options ask for safe names.
	''' </summary>
	Public Function uploadComplete(ByVal request As ASObject) As ASObject

		Dim ok As Boolean = initRequest(request, True, False)
		If Not ok Then
			Return response
		End If

		Dim so As GALTEVIO.Framework.WebDAVServerOptions = Me.loadServerOptions()

		wd = Me.getWebDAV()
		Dim newName As String
		For Each file As ASObject In parms("uploadedFiles")
			newName = GALTEVIO.Framework.WebDAV.safeFileName(u.OverrideBlank(file("name")), so)
			If so.useSafeFileName And u.OverrideBlank(file("name")) <> newName Then
				' The old path is "attachments/" plus the file's Path plus the URL-encoded
				' original name; HttpUtility.UrlEncode turns "a b.txt" into "a+b.txt".
				wd.renameFile("attachments/" & wd.pathEndsWith(file("Path"), False) & HttpUtility.UrlEncode(u.OverrideBlank(file("name"))), parms("itemID"), newName)
			End If

		Next
		Return setResponse()
	End Function

	''' <summary>
	''' A cached options string wins. Otherwise the office comes from the project row (0 when there
	''' is no project or no row) and the options come from the company and that office.
	''' </summary>
	Private Function loadServerOptions(Optional projectKey As Long = 0) As GALTEVIO.Framework.WebDAVServerOptions
		If webDAVServerOptions.Length > 0 Then
			Return New GALTEVIO.Framework.WebDAVServerOptions(webDAVServerOptions)
		End If
		Dim f As Functions = New Functions
		' Nothing assigned to a Long gives 0, the office value used when no project is given.
		Dim officeKey As Long = Nothing

		If projectKey > 0 Then
			Dim dr As DataRow = f.GetProjectRow(projectKey)
			If Not dr Is Nothing Then
				officeKey = u.OverrideNull(dr("OfficeKey"), CLng(0))
			End If
		End If
		Return f.GetWebDAVServerOptions(companyKey, officeKey)
	End Function

	''' <summary>
	''' Both constructors receive the serialized server options; the project form is used only when
	''' the projectKey field is positive.
	''' </summary>
	Private Function getWebDAV() As GALTEVIO.Framework.WebDAV
		If projectKey > 0 Then
			Return New GALTEVIO.Framework.WebDAV(userKey, companyKey, HttpContext.Current.Server, response, projectKey, loadServerOptions().optionsString)
		Else
			Return New GALTEVIO.Framework.WebDAV(userKey, companyKey, HttpContext.Current.Server, response, loadServerOptions().optionsString)
		End If
	End Function

	''' <summary>
	''' Lists attachments whose AssociatedEntity is tActivity for the requested key, after an
	''' activity access check.
	''' </summary>
	Public Function getActivityAttachments(ByVal request As ASObject) As ASObject
		Dim ok As Boolean = initRequest(request, True, False)
		If Not ok Then Return setResponse()

		If Not checkAccess("tActivity", u.OverrideBlank(parms("activityKey"), CLng(0))) Then
			Return setResponseAccessDenied()
		End If

		d.RemoveParameters()
		d.AddParameter("@AssociatedEntity", "tActivity")
		d.AddParameter("@EntityKey", u.OverrideBlank(parms("activityKey"), CLng(0)))
		addTable(d.ExecuteDataTable("sptAttachmentGetActivityList"), "attachments")

		Return setResponse()
	End Function

	''' <summary>
	''' Hands the whole request to Setup.copyActivityAttachments and returns this handler's own
	''' response.
	''' </summary>
	Public Function copyActivityAttachments(ByVal request As ASObject) As ASObject
		Dim ok As Boolean = initRequest(request, True, False)
		If Not ok Then Return setResponse()
		Dim s As Setup = New Setup
		s.copyActivityAttachments(request)

		Return setResponse()
	End Function

	''' <summary>
	''' Reshapes an incoming request and runs it through updateReply or update on the same instance,
	''' returning that handler's response.
	''' </summary>
	Public Function updateEDI(ByVal request As ASObject) As ASObject
		Dim ok As Boolean = initRequest(request, True, False)
		If Not ok Then
			Return response
		End If
		' otherlinks is copied up from data because update reads it as a top-level parameter.
		request("parameters")("otherlinks") = request("parameters")("data")("otherlinks")

		Dim parentActivityKey As Long = u.OverrideBlank(request("parameters")("data")("ParentActivityKey"), CLng(0))
		Dim l As List(Of ASObject) = New List(Of ASObject)
		Dim a As ASObject
		Dim r As ASObject = New ASObject
		' For a reply, the parent's current recipient list is used both as currentEmails and as
		' emails, so the reply ends with the same recipient set the parent had.
		If parentActivityKey > 0 Then
			d.RemoveParameters()
			d.AddParameter("@ActivityKey", parentActivityKey)
			dt = d.ExecuteDataTable("sptActivityEmailGetList")
			For Each dr As DataRow In dt.Rows
				a = u.getASObjectFromDataRow(dr)
				l.Add(a)
			Next dr
			request("parameters")("currentEmails") = l.ToArray
			request("parameters")("emails") = l.ToArray
			r = updateReply(request)

		Else
			' For a new post, the project's active diary subscribers become emailTo.
			dt = getSubscriptions(request("parameters")("data")("ProjectKey"), False, 0)
			For Each dr As DataRow In dt.Rows
				a = u.getASObjectFromDataRow(dr)
				l.Add(a)
			Next dr

			request("parameters")("emailTo") = l.ToArray
			r = update(request)


			' After update, a notification request is built with the new ActivityKey and
			' OverrideFromEmail; its response is not merged into the returned one.
			Dim emailRequest As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
			emailRequest.addParam("ActivityKey", r("ActivityKey"))
			emailRequest.addParam("OverrideFromEmail", u.OverrideBlank(request("parameters")("data")("OverrideFromEmail")))
			Dim emailR As ASObject = sendDiaryEmailNotification(emailRequest)
		End If
		Return r

	End Function

	Private Function getSubscriptions(ByVal projectKey As Long, ByVal defaultTaskUsers As Boolean, ByVal taskKey As Long) As DataTable
		Dim r As List(Of ASObject) = New List(Of ASObject)
		d.RemoveParameters()
		d.AddParameter("@ProjectKey", projectKey)
		d.AddParameter("@Type", "diary")
		d.AddParameter("@UserKey", userKey)
		If defaultTaskUsers Then d.AddParameter("@TaskKey", taskKey)
		d.AddParameter("@ActiveOnly", 1)
		Return d.ExecuteDataTable("sptActivityGetSubscribers")

	End Function

	''' <summary>
	''' Turns one import row's text into keys and normalized values, gathers linked entities into
	''' otherlinks in the same shape update reads, and returns False when the row has any error.
	''' </summary>
	Public Function prepImport(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements IValidation.prepImport

		Dim f As Functions = New Functions
		Dim projectKey As Long = 0
		Dim taskKey As Long = 0
		Dim vendorKey As Long = 0
		Dim contactKey As Long = 0
		Dim leadKey As Long = 0
		Dim userLeadKey As Long = 0
		Dim glCompanyKey As Long
		Dim valid As Boolean
		Dim reminder As Integer
		Dim otherLink As ASObject
		Dim otherLinks As ArrayList = New ArrayList
		Dim normalizedActivityTypeKey As Long = 0

		'Start of validation code.

		With validation
			projectKey = f.ValidProjectNumber(.companyKey, .getFieldValue("ProjectKey"), -1)
			.setEntityKey("ProjectKey", projectKey)

			.setEntityKey("TaskKey", f.ValidTaskID(u.OverrideBlank(.getFieldValue("ProjectKey"), CLng(0)), .getFieldValue("TaskKey"), -1), , "TaskKey")


			' The activity type is resolved from the Type column first. If that gives no positive
			' key, the ActivityTypeKey column is length-checked to 200 and resolved instead; the
			' result is stored under ActivityTypeKey against Type.
			normalizedActivityTypeKey = f.ValidActivityTypeName(.s.CompanyKey, .getFieldValue("Type"), -1)
			If normalizedActivityTypeKey <= 0 Then
				.validLength("ActivityTypeKey", 200)
				normalizedActivityTypeKey = f.ValidActivityTypeName(.companyKey, .getFieldValue("ActivityTypeKey"), -1)
			End If
			.setEntityKey("ActivityTypeKey", normalizedActivityTypeKey, , "Type")

			.validLength("Subject", 2000)
			.validDate("DateCompleted")
			valid = .validDate("ActivityDate")

			' A DateCompleted column without a Completed column implies Completed 1. A true
			' Completed without DateCompleted fills DateCompleted from ActivityDate, or from today
			' when ActivityDate is blank.
			If .columnExists("DateCompleted") And Not .columnExists("Completed") Then
				.setFieldValue("Completed", 1)
			End If

			If .validBoolean("Completed", False) Then
				If CBool(.getFieldValue("Completed")) And Not .columnExists("DateCompleted") Then
					.setFieldValue("DateCompleted", u.OverrideBlank(.getFieldValue("ActivityDate"), Today))
				End If
			End If

			.validLength("AssignedUserKey", 200)
			.setEntityKey("AssignedUserKey", f.validUser(.companyKey, .getFieldValue("AssignedUserKey"), UserType.All, CLng(-1), CLng(0)))
			.validBoolean("Private", False)

			'Translate CMFolderPath to CMFolderKey
			If .getFieldValue("CMFolderKey").Length > 0 Then
				' A folder path needs an assigned user, because the folder is resolved among that
				' user's folders for tActivity.
				If u.OverrideBlank(.getFieldValue("AssignedUserKey"), CLng(0)) = 0 Then
					.addRowError("Assigned To field is required to determine folder access")
				Else
					.setFolderEntityKey("CMFolderKey", f.validFolderAdd(CLng(.getFieldValue("AssignedUserKey")), .getFieldValue("CMFolderKey"), "tActivity", -1), ACTIVITY_ENTITY_ACTIVITY)
				End If
			End If

			' The same resolved company key is stored as both LinkedCompanyKey and
			' ContactCompanyKey.
			vendorKey = f.validCompanyName(.companyKey, .getFieldValue("LinkedCompany"), -1, u.OverrideBlank(.getFieldValue("ContactCompanyKey"), CLng(0)))
			.setEntityKey("LinkedCompanyKey", vendorKey)
			.setEntityKey("ContactCompanyKey", vendorKey)

			.validLength("ContactKey", 100)
			contactKey = f.validUser(.companyKey, .getFieldValue("LinkedContact"), UserType.Contact, CLng(-1), u.OverrideBlank(.getFieldValue("ContactKey"), CLng(0)))
			.setEntityKey("ContactKey", contactKey, .companyKey <> 0)

			leadKey = f.validLeadSubject(.companyKey, .getFieldValue("LinkedLead"), -1, -1, u.OverrideBlank(.getFieldValue("OpportunityKey"), CLng(0)))
			.setEntityKey("LeadKey", leadKey)

			userLeadKey = f.validUserLead(.companyKey, .getFieldValue("LinkedUserLead"), -1)
			.setEntityKey("UserLeadKey", userLeadKey)


			' Times are joined to the ActivityDate text with a space and parsed as DateTime, only
			' when the time is valid, ActivityDate validated and the column exists.
			If .validTime("StartTime") And valid And .columnExists("StartTime") Then .setFieldValue("StartTime", CType(.getFieldValue("ActivityDate") & " " & .getFieldValue("StartTime"), DateTime))
			If .validTime("EndTime") And valid And .columnExists("EndTime") Then .setFieldValue("EndTime", CType(.getFieldValue("ActivityDate") & " " & .getFieldValue("EndTime"), DateTime))

			' The validReminder result is used when it is not negative; otherwise a plain number
			' is accepted, and anything else is stored as -2.
			If .columnExists("ReminderMinutes") Then
				reminder = f.validReminder(.getFieldValue("ReminderMinutes"))
				If reminder < 0 Then
					If .validNumber("ReminderMinutes", 0) Then
						reminder = CInt(.getFieldValue("ReminderMinutes"))
					Else
						reminder = -2
					End If
				End If

				.setListEntityKey("ReminderMinutes", reminder)
			End If

			' A blank Priority becomes DBNull; any other value must be one of the three names in
			' validActivityPriority.
			If .columnExists("Priority") Then
				If .getFieldValue("Priority").Length = 0 Then
					.setFieldValue("Priority", DBNull.Value)
				Else
					If Not validActivityPriority(.getFieldValue("Priority")) Then
						.addRowError("The value " & .getFieldValue("Priority") & " in the field Priority is not valid")
					End If
				End If
			End If

			.setEntityKey("OriginatorUserKey", f.validUser(.companyKey, .getFieldValue("OriginatorUserKey"), UserType.All, CLng(-1), CLng(0)))

			' View As is mapped to an entity constant. A value other than diary needs a resolved
			' project, and an unrecognized value adds a row error.
			If .columnExists("ActivityEntity") Then
				Dim activityEntity As String = validActivityEntity(.getFieldValue("ActivityEntity"))
				If projectKey <= 0 And activityEntity <> ACTIVITY_ENTITY_DIARY Then
					.addRowError("The View As field requires a valid Project Number")
				Else
					If activityEntity.Length = 0 Then
						.addRowError("The value " & .getFieldValue("ActivityEntity") & " in the field View As is not valid")
					Else
						.setFieldValue("ActivityEntity", activityEntity)
					End If
				End If
			End If

			.validBoolean("VisibleToClient", False)

			'start of column override
			.validLength("Type", 200)
			' The Type column is replaced by its resolved key.
			.setEntityKey("Type", f.ValidActivityTypeName(.companyKey, .getFieldValue("Type"), -1))
			If .columnExists("Outcome") Then
				If .getFieldValue("Outcome").Length = 0 Then
					.setFieldValue("Outcome", DBNull.Value)
				Else
					If Not validActivityOutcome(.getFieldValue("Outcome")) Then
						.addRowError("The value " & .getFieldValue("Outcome") & " in the field Outcome is not valid")
					End If
				End If
			End If


			' Links are added in a fixed order (project, task, contact, company, opportunity,
			' lead), each only for a positive key, with Entity, EntityKey and Type set.
			If projectKey > 0 Then
				otherLink = New ASObject
				otherLink.Add("Entity", "tProject")
				otherLink.Add("EntityKey", projectKey)
				otherLink.Add("Type", "Project")

				otherLinks.Add(otherLink)
			End If

			If taskKey > 0 Then
				otherLink = New ASObject
				otherLink.Add("Entity", "tTask")
				otherLink.Add("EntityKey", taskKey)
				otherLink.Add("Type", "Task")

				otherLinks.Add(otherLink)
			End If

			If contactKey > 0 Then
				otherLink = New ASObject
				otherLink.Add("Entity", "tUser")
				otherLink.Add("EntityKey", contactKey)
				otherLink.Add("Type", "Contact")

				otherLinks.Add(otherLink)
			End If

			If vendorKey > 0 Then
				otherLink = New ASObject
				otherLink.Add("Entity", "tCompany")
				otherLink.Add("EntityKey", vendorKey)
				otherLink.Add("Type", "Company")

				otherLinks.Add(otherLink)
			End If

			If leadKey > 0 Then
				otherLink = New ASObject
				otherLink.Add("Entity", "tLead")
				otherLink.Add("EntityKey", leadKey)
				otherLink.Add("Type", "Opportunity")

				otherLinks.Add(otherLink)
			End If

			If userLeadKey > 0 Then
				otherLink = New ASObject
				otherLink.Add("Entity", "tUserLead")
				otherLink.Add("EntityKey", userLeadKey)
				otherLink.Add("Type", "Lead")

				otherLinks.Add(otherLink)
			End If

			.setFieldValue("otherlinks", otherLinks.ToArray)

			' When the session restricts users to GL companies, the GL company is resolved within
			' the importing user's allowed set.
			If .s.RestrictToGLCompany Then
				glCompanyKey = f.ValidGLCompanyRestrict(.companyKey, .getFieldValue("GLCompanyKey"), .userKey, -1)
			Else
				glCompanyKey = f.ValidGLCompany(.companyKey, .getFieldValue("GLCompanyKey"), -1)
			End If
			.setEntityKey("GLCompanyKey", glCompanyKey)

			Return Not .rowErrorsExist
		End With
		'end of validation code.

	End Function


	''' <summary>
	''' ProjectKey is always required; GLCompanyKey is required only under GL company restriction.
	''' </summary>
	Public Function validateData(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements IValidation.validateData

		Dim v As GALTEVIO.Framework.Validation = validation
		'Start of field validation code.

		v.required("ProjectKey")
		If v.s.RestrictToGLCompany Then
			v.required("GLCompanyKey")
		End If

		Return Not v.rowErrorsExist


	End Function

	''' <summary>
	''' Exact, case-sensitive match on the three listed names.
	''' </summary>
	Private Function validActivityPriority(ByVal value As String) As Boolean
		Select Case value
			Case "1-High", "2-Medium", "3-Low"
				Return True
			Case Else
				Return False
		End Select
	End Function

	''' <summary>
	''' Accepts either the words or the codes 1 and 2.
	''' </summary>
	Private Function validActivityOutcome(ByVal value As String) As Boolean
		Select Case value
			Case "Successful", "Unsuccessful", "1", "2"
				Return True
			Case Else
				Return False
		End Select
	End Function

	Private Function validActivityEntity(ByVal value As String) As String
		Select Case value.ToLower()
			Case "activity"
				Return ACTIVITY_ENTITY_ACTIVITY
			Case "todo", "to do"
				Return ACTIVITY_ENTITY_TO_DO
			Case "diary"
				Return ACTIVITY_ENTITY_DIARY
			Case Else
				Return ""
		End Select

	End Function

End Class

End Namespace
