' Serves the campaign conversation (diary) screen. Each public function takes a Fluorine ASObject
' request and runs initRequest, and most then check access to the campaign or activity. They read
' or write activities through stored procedures and return the payload gathered in data via
' setResponse. The reads build defaults for a new post or reply, list root conversations with
' their attachments, and assemble one thread with its recipient lists. The writes save posts
' (update) and replies (updateReply), add recipients, link the activity to its campaign, log
' events and can send notifications. Shared helpers (addLink, updateEmail, getUserNames) serve
' several entry points, and the WebDAV helpers resolve server options before uploaded files are
' renamed.
Namespace WJAPP.Modules.Campaigns

''' <summary>
''' Request handlers rely on ActivityCore's initRequest, checkAccess, packageSetup, addTable and
''' response members. The class's own fields hold only WebDAV state.
''' </summary>
Public Class Diary
	Inherits WJAPP.Framework.CommonObjects.ActivityCore

#Region " WebDAV "

  ''' <summary>
  ''' When this string is not empty, loadServerOptions builds options straight from it and skips the
  ''' company and office lookup. It starts out empty.
  ''' </summary>
  Private webDAVServerOptions As String = ""

  ''' <summary>
  ''' Set by uploadComplete from getWebDAV before any file is renamed.
  ''' </summary>
  Private wd As GALTEVIO.Framework.WebDAV
  ''' <summary>
  ''' Decides which WebDAV constructor getWebDAV uses. update declares a local variable with the
  ''' same name, so its value does not reach this field.
  ''' </summary>
  Dim projectKey As Long = 0
#End Region

  ''' <summary>
  ''' Builds what the new-post dialog needs: an activity template based on the campaign, a blank
  ''' custom-field set, and the distinct diary subscribers of every project in the campaign as
  ''' default recipients.
  ''' </summary>
  Public Function loadNewPost(request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
    If Not Me.initRequest(request, True, True) Then Return response
    ' The campaign is checked before anything is loaded, so a denied request gets no settings or
    ' data.
    If Not checkAccess("tCampaign", u.OverrideBlank(parms("campaignKey"), 0, ""), "", True, False, True, "") Then
      Return setResponseAccessDenied()
    End If

    ' Settings and WebDAV setup are added only on the client's first load. Later calls that pass
    ' loaded skip them.
    If Not loaded("loaded") Then
      packageSetup(data, "", "", "EmailsVisibleToClient,DefaultActivityTypeKey,DefaultActivityTypeName,RequireActivityType,UseDraftsWithConversations", "activitySettings", "")
      GALTEVIO.Framework.WebDAVUtils.initWebdav(companyKey, userKey, data, 0)
    End If

    '------------------------start of get list of email keys -----------
    Dim campaignKey As Long = u.OverrideBlank(parms("campaignKey"), 0, "")
    ' The template copies the campaign's identifying and client fields. Everything assigned after
    ' those fields is a fixed default for a new post.
    Dim drCampaign As DataRow = f.GetCampaignRow(CType(parms("campaignKey"), Long))
    Dim Campaign As com.TheSilentGroup.Fluorine.ASObject = New com.TheSilentGroup.Fluorine.ASObject
    Campaign("CampaignKey") = drCampaign("CampaignKey")
    Campaign("CampaignID") = drCampaign("CampaignID")
    Campaign("CampaignName") = drCampaign("CampaignName")
    Campaign("ClientName") = drCampaign("ClientFullName")
    Campaign("ContactCompanyKey") = drCampaign("ClientKey")
    Campaign("ContactKey") = drCampaign("ContactKey")
    Campaign("GLCompanyKey") = drCampaign("GLCompanyKey")
    Campaign("VisibleToClient") = 0
    Campaign("Private") = 0
    Campaign("Priority") = "2-Medium"
    Campaign("ReminderMinutes") = 0
    Campaign("OriginatorUserKey") = userKey
    ' ActivityDate is stored as UTC, while DateCompleted uses local server time. The template
    ' marks the post completed (Completed 1).
    Campaign("ActivityDate") = Now.ToUniversalTime
    Campaign("DateCompleted") = Now
    Campaign("Completed") = 1
    data("campaign") = Campaign

    '------custom fields


    Dim cfManager As GALTEVIO.Framework.CFManager = New GALTEVIO.Framework.CFManager
    ' Custom-field key 0 loads the activity field set with no saved values, which gives a blank
    ' form.
    Campaign("CF") = cfManager.loadCF(cfManager.getFieldSetKey(ACTIVITY_ENTITY_ACTIVITY, companyKey, 0), 0, False, userKey, "", False, 0)
    '-----------------------end custom fields
    '-----------------get subscribers
    d.AutoCloseConnection = False
    d.RemoveParameters(False)
    d.AddParameter("@campaignKey", campaignKey, 0, 0)
    ' Every project attached to the campaign contributes its diary subscribers.
    Dim projectSQL As String = "select ProjectKey from tProject (nolock) where CampaignKey = @campaignKey"
    Dim uniqueSubscribers As com.TheSilentGroup.Fluorine.ASObject = New com.TheSilentGroup.Fluorine.ASObject
    Dim dvProjects As DataView = d.ExecuteDataView(CommandType.Text, projectSQL)
    For Each row In dvProjects
      d.RemoveParameters(False)
      ' The project key is added again after the parameters are cleared, because the subscriber
      ' procedure takes a different parameter set than the project query.
      d.AddParameter("@ProjectKey", u.OverrideBlank(row("projectKey"), 0, ""), 0, 0)
      d.AddParameter("@Type", "diary", 0, 0)
      d.AddParameter("@UserKey", userKey, 0, 0)
      d.AddParameter("@ActiveOnly", 1, 0, 0)
      ' Returns the active diary subscribers of this project, with the current user's key passed
      ' along.
      Dim dt As DataTable = d.ExecuteDataTable("sptActivityGetSubscribers")
      Dim subscribers As Array = Me.getArrayFromDataTable(dt, False)
      For i = 0 To subscribers.Length - 1
        ' Removes duplicates by UserKey, so the first project that lists a user wins. Example:
        ' project A returns users 5 and 7 and project B returns 7 and 9; the keys end up as "5",
        ' "7" and "9", and user 7's row comes from A.
        If uniqueSubscribers(subscribers(i)("UserKey").ToString) Is Nothing Then uniqueSubscribers(subscribers(i)("UserKey").ToString) = subscribers(i)
      Next
    Next

    '-------------------------------

    Dim arrEmails As New ArrayList
    ' Enumerating the ASObject yields DictionaryEntry items, so only the stored subscriber rows
    ' (the Values) go into the list.
    For Each email In uniqueSubscribers

      arrEmails.Add(DirectCast(email, Collections.DictionaryEntry).Value)
    Next
    data.Add("emails", arrEmails)
    '---------------end of get a list of email keys---------------------------
    Return setResponse()
  End Function

  ''' <summary>
  ''' Lists the campaign's conversations for the grid. Dates are moved to the user's time zone, and
  ''' the attachments of every returned post are gathered into one table.
  ''' </summary>
  Public Function getConversations(request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
    If Not Me.initRequest(request, True, False) Then Return response

    Dim campaignKey As Long = u.OverrideBlank(parms("campaignKey"), 0, "")
    Dim max As Integer = CInt(u.OverrideBlank(parms("max"), 1, ""))
    ' Building the table of coordinate and coplannnig and diary conversations

    Dim thread As New ArrayList
    ' The user's row supplies TimeZone for the date conversions below.
    Dim drUser As DataRow = f.GetUserRow(Me.userKey)
    d.RemoveParameters(False)
    d.AddParameter("@CompanyKey", companyKey, 0, 0)
    d.AddParameter("@CampaignKey", campaignKey, 0, 0)
    d.AddParameter("@VisibleToClient", SqlDbType.TinyInt, 0)
    d.AddParameter("@UserKey", DBNull.Value, 0, 0)
    d.AddParameter("@SubscribedUserKey", userKey, 0, 0)
    d.AddParameter("@ActivityKey", DBNull.Value, 0, 0)
    ' RootOnly and GetLatestOnly are both 1 here. loadThread instead passes RootOnly 0 with a
    ' specific ActivityKey.
    d.AddParameter("@RootOnly", 1, 0, 0)
    d.AddParameter("@Max", 1, 0, 0)
    d.AddParameter("@GetLatestOnly", 1, 0, 0)

    Dim dt As DataTable = d.ExecuteDataTable("sptActivityGetCampaignDiary")

    ' ThreadSort is converted as well, so the sort value is in the same zone as the dates shown.
    u.TableToLocalTime(dt, "DateUpdated", drUser("TimeZone"), 0, Nothing)
    u.TableToLocalTime(dt, "DateAdded", drUser("TimeZone"), 0, Nothing)
    u.TableToLocalTime(dt, "ThreadSort", drUser("TimeZone"), 0, Nothing)
    addTable(dt, "diary", "")

    'Get the latest attachment....
    Dim dtAttachmentsLatestOnly As DataTable = Nothing

    ' Each diary row's EntityKey is used to fetch its tActivity attachments, and the results are
    ' merged.
    For Each row As DataRow In dt.Rows
      Dim dtAttachments As New DataTable
      dtAttachments = WJAPP.Framework.CommonObjects.ActivityCore.getAttachments(row("EntityKey"), Me.companyKey, Me.userKey, "tActivity", True)

      For Each item In dtAttachments.Rows
        ' The merged table takes its schema from the first non-empty attachment result. If no row
        ' has attachments, it stays Nothing and is passed to addTable that way.
        If dtAttachmentsLatestOnly Is Nothing Then
          dtAttachmentsLatestOnly = dtAttachments.Clone
        End If

        ' ImportRow copies the row into the merged table, because a DataRow cannot belong to two
        ' tables.
        dtAttachmentsLatestOnly.ImportRow(item)
      Next
    Next

    ' WebDAV settings are added only when the caller asks for them with loadWebDav = 1.
    If u.OverrideBlank(parms("loadWebDav"), 0, "") = 1 Then
      GALTEVIO.Framework.WebDAVUtils.initWebdav(companyKey, userKey, data, 0)
    End If

    addTable(dtAttachmentsLatestOnly, "attachments", "")
    Return setResponse()
  End Function
  ''' <summary>
  ''' Loads one conversation for the thread view. It returns the campaign template, permissions and
  ''' settings, then each thread row with its recipient text, attachments and read state in the
  ''' order set by ShowOriginalPostLast. Custom fields come from the first row.
  ''' </summary>
  Public Function loadThread(request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
    If Not Me.initRequest(request, True, False) Then Return response
    Dim activityKey As Long = u.OverrideBlank(parms("ActivityKey"), 0, "")
    Dim campaignKey As Long = u.OverrideBlank(parms("campaignKey"), 0, "")
    Dim drCampaign As DataRow = f.GetCampaignRow(CType(parms("campaignKey"), Long))
    Dim Campaign As com.TheSilentGroup.Fluorine.ASObject = New com.TheSilentGroup.Fluorine.ASObject
    Campaign("CampaignKey") = drCampaign("CampaignKey")
    Campaign("CampaignID") = drCampaign("CampaignID")
    Campaign("CampaignName") = drCampaign("CampaignName")
    Campaign("ClientName") = drCampaign("ClientFullName")
    Campaign("ContactCompanyKey") = drCampaign("ClientKey")
    Campaign("ContactKey") = drCampaign("ContactKey")
    Campaign("GLCompanyKey") = drCampaign("GLCompanyKey")
    Campaign("VisibleToClient") = 0
    Campaign("Private") = 0
    Campaign("Priority") = "2-Medium"
    Campaign("ReminderMinutes") = 0
    Campaign("OriginatorUserKey") = userKey
    Campaign("ActivityDate") = Now.ToUniversalTime
    Campaign("DateCompleted") = Now
    Campaign("Completed") = 1
    data("campaign") = Campaign


    If Not checkAccess("tCampaign", campaignKey, "", True, False, True, "") Then
      Return Me.setResponseAccessDenied()
    End If

    If Not loaded("loaded") Then
      packageSetup(data, "", "prjnotes,prjnotesedit,prjEditOthersDiary,deleteActivities", "UseDraftsWithConversations,ShowOriginalPostLast", "", "")

      GALTEVIO.Framework.WebDAVUtils.initWebdav(companyKey, userKey, data, 0)
    End If

    'Building the table of coordinate and coplannnig and diary conversations
    Dim attatchments = New ArrayList
    Dim drUser As DataRow = f.GetUserRow(Me.userKey)

    d.RemoveParameters(False)
    d.AddParameter("@CompanyKey", companyKey, 0, 0)
    d.AddParameter("@CampaignKey", campaignKey, 0, 0)
    d.AddParameter("@VisibleToClient", SqlDbType.TinyInt, 0)
    d.AddParameter("@UserKey", DBNull.Value, 0, 0)
    d.AddParameter("@SubscribedUserKey", userKey, 0, 0)
    ' Unlike getConversations, this sends a specific ActivityKey with RootOnly 0 and keeps the
    ' whole DataSet.
    d.AddParameter("@ActivityKey", activityKey, 0, 0)
    d.AddParameter("@RootOnly", 0, 0, 0)
    d.AddParameter("@Max", 1, 0, 0)

    Dim dtSet As DataSet = d.ExecuteDataset("sptActivityGetCampaignDiary")
    Dim desktop As New WJAPP.Framework.Desktop
    Dim thread2 As ArrayList = New ArrayList
    ' Two computed columns are added to the first table so each row can carry its recipient text
    ' to the reply dialog.
    dtSet.Tables(0).Columns.Add("EmailRecipients", GetType(String))
    dtSet.Tables(0).Columns.Add("CurrentReplyList", GetType(String))
    For Each row As DataRow In dtSet.Tables(0).Rows
      ' Two passes over the same rows set the order. With ShowOriginalPostLast = 0, this pass
      ' takes only the requested activity and the second pass adds the rest, so the requested post
      ' comes first. With the preference set to 1, this pass takes every row in returned order and
      ' the second pass takes none. Example: rows 10, 11 and 12 with 11 requested and preference 0
      ' give 11, 10, 12.
      If row("ActivityKey") = activityKey Or (u.OverrideBlank(f.GetPreference(companyKey, "ShowOriginalPostLast"), 0, "") = 1) Then
        Dim activity As com.TheSilentGroup.Fluorine.ASObject = New com.TheSilentGroup.Fluorine.ASObject
        u.RowToLocalTime(row, "DateUpdated", drUser("TimeZone"))

        'Setting Email Recipients For Reply dialog

        d.RemoveParameters(False)
        ' In the detail result, table 1 holds the activity's email recipients and table 2 its
        ' attachments.
        d.AddParameter("ActivityKey", row("ActivityKey"), 0, 0)
        Dim dataSet2 As DataSet = d.ExecuteDataset("sptActivityGetDetail")
        Dim EmailTable As New DataTable
        EmailTable = dataSet2.Tables(1)
        Dim EmailList As String = getUserNames(EmailTable)

        ' OriginalEmailsSent is filled from the current recipients only when it is empty and the
        ' post was sent with notifications.
        If u.OverrideBlank(row("OriginalEmailsSent"), "").Length() = 0 And u.OverrideBlank(row("SendNotification"), 0, "") = 1 Then
          row("OriginalEmailsSent") = EmailList
        End If
        row.BeginEdit()
        row("EmailRecipients") = EmailList

        'Setting Current Reply List so the CC and To line of Reply dialog is populated correctly
        If row("ParentActivityKey") = 0 Then
          row("CurrentReplyList") = EmailList
        Else
          row("CurrentReplyList") = ""
        End If
        row.EndEdit()
        ' Viewing the thread marks each unread row as read for this user.
        If u.OverrideNull(row("IsRead"), 0) = 0 Then
          desktop.markRead("tActivity", row("ActivityKey"), userKey)
        End If

        For Each attachment As DataRow In dataSet2.Tables(2).Rows
          ' Attachments from every included row go into one flat list, not into a list per row.
          attatchments.Add(getASObjectFromDataRow(attachment, False))
        Next

        ' The row is converted after its computed columns are set, so the added values travel with
        ' it.
        activity = u.getASObjectFromDataRow(row, False)
        thread2.Add(activity)
      End If
    Next
    For Each row As DataRow In dtSet.Tables(0).Rows
      ' Mirrors the first pass; the ordering rule is described there.
      If row("ActivityKey") <> activityKey And (u.OverrideBlank(f.GetPreference(companyKey, "ShowOriginalPostLast"), 0, "") = 0) Then
        Dim activity As com.TheSilentGroup.Fluorine.ASObject = New com.TheSilentGroup.Fluorine.ASObject
        u.RowToLocalTime(row, "DateUpdated", drUser("TimeZone"))

        'Setting Email Recipients For Reply dialog

        d.RemoveParameters(False)
        d.AddParameter("ActivityKey", row("ActivityKey"), 0, 0)
        Dim dataSet2 As DataSet = d.ExecuteDataset("sptActivityGetDetail")
        Dim EmailTable As New DataTable
        EmailTable = dataSet2.Tables(1)
        Dim EmailList As String = getUserNames(EmailTable)

        If u.OverrideBlank(row("OriginalEmailsSent"), "").Length() = 0 And u.OverrideBlank(row("SendNotification"), 0, "") = 1 Then
          row("OriginalEmailsSent") = EmailList
        End If
        row.BeginEdit()
        row("EmailRecipients") = EmailList

        'Setting Current Reply List so the CC and To line of Reply dialog is populated correctly
        If row("ParentActivityKey") = 0 Then
          row("CurrentReplyList") = EmailList
        Else
          row("CurrentReplyList") = ""
        End If
        row.EndEdit()
        If u.OverrideNull(row("IsRead"), 0) = 0 Then
          desktop.markRead("tActivity", row("ActivityKey"), userKey)
        End If

        For Each attachment As DataRow In dataSet2.Tables(2).Rows
          attatchments.Add(getASObjectFromDataRow(attachment, False))
        Next

        activity = u.getASObjectFromDataRow(row, False)
        thread2.Add(activity)
      End If
    Next

    data.Add("attachments", attatchments)
    data.Add("thread", thread2.ToArray)

    Dim cfManager As GALTEVIO.Framework.CFManager = New GALTEVIO.Framework.CFManager
    ' Custom fields are loaded only from the first row, and only when its CustomFieldKey is above
    ' 0. Otherwise data gets no CF entry.
    If dtSet.Tables(0).Rows.Count > 0 Then
      With dtSet.Tables(0).Rows(0)
        If u.OverrideNull(.Item("CustomFieldKey"), 0) > 0 Then
          data("CF") = cfManager.loadCF(cfManager.getFieldSetKey(ACTIVITY_ENTITY_ACTIVITY, companyKey, 0), CType(.Item("CustomFieldKey"), Long), False, userKey, "", False, 0)
        End If
      End With

    End If
    Return setResponse()

  End Function

  ''' <summary>
  ''' Saves a new or edited conversation post. It validates custom fields, writes the activity
  ''' through sptActivityUpdate, logs creation, marks the post read, rebuilds its email list from
  ''' emailTo, saves custom fields, links the post to the campaign and can resend notifications. If
  ''' validation fails, only the validator's errors are returned.
  ''' </summary>
  Public Function update(request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
    If Not Me.initRequest(request, True, True) Then Return response

    Dim thisActivity As com.TheSilentGroup.Fluorine.ASObject = parms("data")
    Dim campaignKey As Long = u.OverrideBlank(thisActivity("CampaignKey"), 0, "")
    Dim projectKey As Long = u.OverrideBlank(thisActivity("ProjectKey"), 0, "")
    Dim taskKey As Long = u.OverrideBlank(thisActivity("TaskKey"), 0, "")
    Dim contactCompanyKey As Long = u.OverrideBlank(thisActivity("ContactCompanyKey"), 0, "")
    Dim contactKey As Long = u.OverrideBlank(thisActivity("ContactKey"), 0, "")
    Dim emailTo As Array = parms("emailTo")
    Dim resendNotifications As Boolean = u.OverrideBlank(parms("resendNotifications"), False, "")
    Dim fn As GALTEVIO.Framework.Functions = New GALTEVIO.Framework.Functions

    'confirm access to entity
    If Not Me.checkAccess("tCampaign", campaignKey, "", True, False, True, "") Then Return Me.setResponseAccessDenied()

    Dim sqlStmt As String = ""
    'save custom fields
    Dim index As Integer
    Dim cfManager As GALTEVIO.Framework.CFManager = New GALTEVIO.Framework.CFManager

    ' Validation is skipped when validateCustomFields is False. Or does not short-circuit in VB,
    ' so validate still runs in that case, but its result is ignored.
    If u.OverrideBlank(thisActivity("validateCustomFields"), True, "") = False Or cfManager.validate(thisActivity("CF"), False) Then
      'get parent entity information
      Dim drCampaign As DataRow = fn.GetCampaignRow(campaignKey)

      'setup and execute update statement
      d.AutoCloseConnection = False
      d.RemoveParameters(False)
      ' ActivityKey 0 means insert. Either way, the procedure's return value is taken as the saved
      ' key.
      d.AddParameter("@ActivityKey", u.OverrideNull(thisActivity("ActivityKey"), 0), 0, 0)
      d.AddParameter("@CompanyKey", Me.companyKey, 0, 0)
      d.AddParameter("@UserKey", Me.userKey, 0, 0)
      d.AddParameter("@ParentActivityKey", u.OverrideNull(thisActivity("ParentActivityKey"), 0), 0, 0)
      d.AddParameter("@RootActivityKey", u.OverrideNull(thisActivity("RootActivityKey"), 0), 0, 0)
      d.AddParameter("@Private", u.OverrideNull(thisActivity("Private"), 0), 0, 0)
      d.AddParameter("@Type", u.DBValue(thisActivity("Type")), 0, 0)
      d.AddParameter("@Priority", u.DBValue(thisActivity("Priority")), 0, 0)
      d.AddParameter("@Subject", u.DBValue(thisActivity("Subject")), 0, 0)
      d.AddParameter("@ContactCompanyKey", u.DBValue(thisActivity("ContactCompanyKey"), 0), 0, 0)
      d.AddParameter("@ContactKey", u.DBValue(thisActivity("ContactKey"), 0), 0, 0)
      d.AddParameter("@UserLeadKey", u.DBValue(thisActivity("UserLeadKey"), 0), 0, 0)
      d.AddParameter("@LeadKey", u.DBValue(thisActivity("LeadKey"), 0), 0, 0)
      d.AddParameter("@ProjectKey", u.DBValue(thisActivity("ProjectKey"), 0), 0, 0)
      d.AddParameter("@TaskKey", u.DBValue(thisActivity("TaskKey"), 0), 0, 0)
      d.AddParameter("@CMFolderKey", u.DBValue(thisActivity("CMFolderKey"), 0), 0, 0)
      d.AddParameter("@StandardActivityKey", u.DBValue(thisActivity("StandardActivityKey"), 0), 0, 0)
      d.AddParameter("@ActivityTypeKey", u.DBValue(thisActivity("ActivityTypeKey"), 0), 0, 0)
      d.AddParameter("@AssignedUserKey", u.DBValue(thisActivity("AssignedUserKey"), 0), 0, 0)
      d.AddParameter("@OriginatorUserKey", u.DBValue(thisActivity("OriginatorUserKey"), 0), 0, 0)
      d.AddParameter("@VisibleToClient", u.OverrideBlank(thisActivity("VisibleToClient"), 0, ""), 0, 0)
      d.AddParameter("@Outcome", u.OverrideNull(thisActivity("Outcome"), 1), 0, 0)
      d.AddParameter("@ActivityDate", u.DBDateValue(thisActivity("ActivityDate"), False), 0, 0)
      d.AddParameter("@StartTime", u.DBDateValue(thisActivity("StartTime"), False), 0, 0)
      d.AddParameter("@EndTime", u.DBDateValue(thisActivity("EndTime"), False), 0, 0)
      d.AddParameter("@ReminderMinutes", u.OverrideNull(thisActivity("ReminderMinutes"), 0), 0, 0)
      d.AddParameter("@Completed", u.OverrideNull(thisActivity("Completed"), 0), 0, 0)
      d.AddParameter("@DateCompleted", u.DBValue(thisActivity("DateCompleted")), 0, 0)
      d.AddParameter("@Notes", u.DBValue(thisActivity("Notes")), 0, 0)
      ' ActivityEntity is always the diary constant, whatever the client sends.
      d.AddParameter("@ActivityEntity", ACTIVITY_ENTITY_DIARY, 0, 0)
      d.AddParameter("@GLCompanyKey", u.DBValue(thisActivity("GLCompanyKey"), 0), 0, 0)
      d.AddParameter("@CampaignKey", u.DBValue(thisActivity("CampaignKey"), 0), 0, 0)

      d.ExecNonQuery("sptActivityUpdate")
      ' For a new post this is the newly assigned key. Every later step uses it instead of the
      ' incoming key.
      Dim nedActivityKey As Long = d.ReturnValue
      response("ActivityKey") = nedActivityKey

      ' Runs right after the save, before links and recipients are written.
      WJAPP.Framework.CommonObjects.ActivityCore.diaryUpdatedRTN(companyKey, userKey, nedActivityKey, "tCampaign", campaignKey, False)
      ' ================================== _ Add event Log entry _================================
      If u.OverrideBlank(thisActivity("ActivityKey"), 0, "") = 0 Then
        fn.LogEvent(userKey, ACTIVITY_ENTITY_ACTIVITY, nedActivityKey, "Activity Added", projectKey, "Conversation " & u.OverrideBlank(thisActivity("Subject")) & " was added", u.OverrideBlank(drCampaign("CampaignID"), ""), "", campaignKey)
        ' The last argument is a JSON-like string holding the campaign key, for example
        ' {'campaignKey':42} for campaign 42.
        fn.logAppHistory(companyKey, userKey, "Activities", "campaigns.diary.thread", nedActivityKey, CStr(thisActivity("Subject")), "", "i-activities", False, "{'campaignKey':" & CStr(campaignKey) & "}")
      End If
      ' ================================== _ end Add event Log entry _================================

      Dim desktop As WJAPP.Framework.Desktop = New WJAPP.Framework.Desktop
      ' The author's own post is marked read for them.
      desktop.markRead("tActivity", nedActivityKey, userKey)

      'update emailTo list
      sqlStmt = "CREATE TABLE #UserKeys (UserKey int NULL, IsClient int NULL)"

      d.RemoveParameters(False)
      ' #UserKeys is a session temporary table, so it is visible only on the connection that
      ' created it. It is created, filled and read by sptActivityEmailUpdateFromDiary before
      ' AutoCloseConnection is set back to True.
      d.ExecNonQuery(CommandType.Text, sqlStmt, True)
      ' emailTo must be present in the request. Entries without a positive UserKey are skipped.
      For index = 0 To emailTo.Length - 1
        Dim userKey As Long = u.OverrideBlank(CType(emailTo(index), com.TheSilentGroup.Fluorine.ASObject)("UserKey"), 0, "")

        If userKey > 0 Then
          d.RemoveParameters(False)
          d.AddParameter("@itemUserKey", userKey, 0, 0)
          sqlStmt = "INSERT #UserKeys (UserKey) VALUES (@itemUserKey)"
          d.ExecNonQuery(CommandType.Text, sqlStmt, True)
        End If
      Next index

      d.RemoveParameters(False)
      d.AddParameter("@ActivityKey", nedActivityKey, 0, 0)
      ' This procedure receives only the activity key; the recipients reach it through #UserKeys.
      d.ExecNonQuery("sptActivityEmailUpdateFromDiary")
      d.AutoCloseConnection = True

      ' Custom fields are saved against the saved activity key, so a new post gets its values
      ' after it has been inserted.
      cfManager.save(thisActivity("CF") _
                     , ACTIVITY_ENTITY_ACTIVITY _
                     , nedActivityKey _
                     , Me.userKey)

      If campaignKey > 0 Then
        ' Links the post to the campaign. updateEntity False skips updateEntityLatest, which
        ' always works on tUser.
        addLink(nedActivityKey, campaignKey, "tCampaign", False)
      End If
      'send notification emails to users if nccessary

      If resendNotifications Then
        ' A separate ActivityCore is created and given this request's user and company keys to
        ' send the notification.
        Dim ok As New WJAPP.Framework.CommonObjects.ActivityCore
        ok.userKey = Me.userKey
        ok.companyKey = Me.companyKey

        ok.sendEmailNotification(u.OverrideNull(nedActivityKey, 0), "update", "", Nothing, False, "", Nothing)

      End If
    Else
      ' Nothing is saved when validation fails; the client receives the validator's errors.
      response("errors") = cfManager.errors.ToArray
    End If

    Return setResponse()
  End Function
  ''' <summary>
  ''' Inserts one link from an activity to an entity through sptActivityLinkUpdate. The userKey
  ''' argument is the key of whichever entity is named, such as a campaign key with 'tCampaign'.
  ''' With updateEntity True it then refreshes that key's next and last activity as a user.
  ''' </summary>
  Private Sub addLink(ByVal activityKey As Long, ByVal userKey As Long, Optional ByVal entity As String = "tUser", Optional ByVal updateEntity As Boolean = True)
    'link activity to entity
    d.RemoveParameters(False)
    d.AddParameter("@ActivityKey", activityKey, 0, 0)
    d.AddParameter("@Entity", entity, 0, 0)
    d.AddParameter("@EntityKey", userKey, 0, 0)
    d.AddParameter("@Action", "insert", 0, 0)
    d.ExecNonQuery("sptActivityLinkUpdate")

    'updating next activity date in tuser
    If updateEntity Then
      Me.updateEntityLatest(userKey)
    End If
  End Sub
  ''' <summary>
  ''' Recomputes a user's next and last activity. Next is the earliest-dated incomplete activity and
  ''' last is the one with the latest DateCompleted. Both go to sptActivityUpdateLatest, with 0 when
  ''' none is found.
  ''' </summary>
  Private Sub updateEntityLatest(ByVal entityKey As Long)
    Dim activityKey As Long = 0
    Dim LastKey As Long = 0

    d.RemoveParameters(False)
    d.AddParameter("@Entity", "tUser", 0, 0)
    d.AddParameter("@EntityKey", entityKey, 0, 0)
    Dim dv As DataView = d.ExecuteDataView("sptActivityGetAllForEntity")
    ' An ascending DataView sort puts rows with a null ActivityDate first, so the loop skips them
    ' to reach the earliest real date. Example: incomplete activities 10 (no date), 11 (day 5) and
    ' 12 (day 3) sort as 10, 12, 11, and 12 becomes the next key.
    dv.Sort = "ActivityDate"
    dv.RowFilter = "ISNULL(Completed, 0) = 0"
    For Each row As DataRowView In dv
      If Not IsDBNull(row("ActivityDate")) Then
        activityKey = row("ActivityKey")
        Exit For
      End If
    Next
    ' The filter is cleared so the last key is chosen from all activities. Descending order puts
    ' the most recent DateCompleted first.
    dv.RowFilter = ""
    dv.Sort = "DateCompleted DESC"
    If dv.Count > 0 Then
      LastKey = dv(0)("ActivityKey")
    End If

    d.RemoveParameters(False)
    d.AddParameter("@Entity", "tUser", 0, 0)
    d.AddParameter("@EntityKey", entityKey, 0, 0)
    d.AddParameter("@NextKey", u.DBValue(activityKey, 0), 0, 0)
    d.AddParameter("@LastKey", u.DBValue(LastKey, 0), 0, 0)
    d.ExecNonQuery("sptActivityUpdateLatest")
  End Sub

  ''' <summary>
  ''' Returns one activity for editing: its core row with the request's campaign key added, plus
  ''' attachments, recipients, files and custom fields. Settings are also added on the first load.
  ''' </summary>
  Public Function getDetails(request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
    If Not Me.initRequest(request, True, False) Then Return response

    ' Access is checked on the activity itself, not on the campaign.
    If Not checkAccess("tActivity", u.OverrideBlank(parms("ActivityKey"), 0, ""), "", True, False, True, "") Then
      Return setResponseAccessDenied()
    End If


    If Not loaded("loaded") Then
      packageSetup(data, "", "prjnotes,prjnotesedit,prjEditOthersDiary,deleteActivities", "DefaultActivityTypeKey,DefaultActivityTypeName,RequireActivityType,UseDraftsWithConversations", "activitySettings", "")
      GALTEVIO.Framework.WebDAVUtils.initWebdav(companyKey, userKey, data, 0)
    End If

    Dim rootActivityKey As Long = 0
    Dim activityKey As Long = u.OverrideBlank(parms("ActivityKey"), 0, "")

    Dim activity As DataRow = Nothing
    d.RemoveParameters(False)
    d.AddParameter("@ActivityKey", u.OverrideBlank(parms("ActivityKey"), 0, ""), 0, 0)
    d.AddParameter("@ProjectKey", DBNull.Value, 0, 0)
    d.AddParameter("@UserKey", userKey, 0, 0)
    'loading activity details
    Dim ds As DataSet = d.ExecuteDataset("sptActivityGetDiaryDetail")
    If Not ds Is Nothing Then
      'adding activity core details
      If ds.Tables(0).Rows.Count = 0 Then Return setResponse()
      Try
        activity = ds.Tables(0).Rows(0)
        If ds.Tables(0).Rows.Count > 0 Then
          rootActivityKey = u.OverrideNull(activity("RootActivityKey"), 0)

        End If
      Catch ex As Exception

      End Try

      Dim asActivity As com.TheSilentGroup.Fluorine.ASObject = u.getASObjectFromDataRow(activity, False)
      ' CampaignKey comes from the request, not from the stored row.
      asActivity("CampaignKey") = u.OverrideBlank(parms("campaignKey"), 0, "")
      data.Add("activity", asActivity)
      'adding activity related data
      addTable(ds.Tables(1), "attachments", "")
      addTable(ds.Tables(2), "emailTo", "")
      addTable(ds.Tables(4), "files", "")
      'adding actvity cf
      Dim cfManager As GALTEVIO.Framework.CFManager = New GALTEVIO.Framework.CFManager
      ' A missing CustomFieldKey becomes 0, which loads the field set without values.
      data("activity")("CF") = cfManager.loadCF(cfManager.getFieldSetKey(ACTIVITY_ENTITY_ACTIVITY, companyKey, 0), u.OverrideNull(activity("CustomFieldKey"), 0), False, userKey, "", False, 0)
    End If

    Return setResponse()
  End Function

  ''' <summary>
  ''' Prepares a reply form: the campaign template extended with the parent activity's key, subject
  ''' and notes (shown as the original post). The parent's email list is added as the default
  ''' recipients.
  ''' </summary>
  Public Function initReply(request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
    If Not Me.initRequest(request, True, False) Then Return response

    If Not loaded("loaded") Then
      packageSetup(data, "", "", "UseDraftsWithConversations", "", "")
      GALTEVIO.Framework.WebDAVUtils.initWebdav(companyKey, userKey, data, 0)
    End If

    Dim activityKey As Long = u.OverrideBlank(parms("ActivityKey"), 0, "")
    Dim campaignKey As Long = u.OverrideBlank(parms("campaignKey"), 0, "")

    d.RemoveParameters(False)
    d.AddParameter("@ActivityKey", u.OverrideBlank(parms("ActivityKey"), 0, ""), 0, 0)
    ' The parent is read before the campaign; its ActivityKey, Subject and Notes fill the reply
    ' fields below.
    Dim Parentrow As DataRow = d.ExecuteDataRow("sptActivityGet")

    Dim drCampaign As DataRow = f.GetCampaignRow(campaignKey)
    Dim Campaign As com.TheSilentGroup.Fluorine.ASObject = New com.TheSilentGroup.Fluorine.ASObject
    Campaign("CampaignKey") = drCampaign("CampaignKey")
    Campaign("CampaignID") = drCampaign("CampaignID")
    Campaign("CampaignName") = drCampaign("CampaignName")
    Campaign("ClientName") = drCampaign("ClientFullName")
    Campaign("ContactCompanyKey") = drCampaign("ClientKey")
    Campaign("ContactKey") = drCampaign("ContactKey")
    Campaign("GLCompanyKey") = drCampaign("GLCompanyKey")
    Campaign("VisibleToClient") = 0
    Campaign("Private") = 0
    Campaign("Priority") = "2-Medium"
    Campaign("ReminderMinutes") = 0
    Campaign("OriginatorUserKey") = userKey
    Campaign("ActivityDate") = Now.ToUniversalTime
    Campaign("DateCompleted") = Now
    Campaign("Completed") = 1
    ' ParentActivityKey ties the reply to the post being answered, and updateReply reads it back
    ' when saving.
    Campaign("ParentActivityKey") = Parentrow("ActivityKey")
    Campaign("Subject") = Parentrow("Subject")
    Campaign("OriginalPost") = Parentrow("Notes")

    data("reply") = Campaign

    d.RemoveParameters(False)
    d.AddParameter("@ActivityKey", Parentrow("activityKey"), 0, 0)
    ' The default recipients are the parent's current email list.
    addTable(d.ExecuteDataTable("sptActivityEmailGetList"), "emails", "")

    Return setResponse()
  End Function

  ''' <summary>
  ''' Saves a reply. When ActivityKey is 0 it inserts the reply under its parent; otherwise it
  ''' updates the reply's notes. It then adds each email recipient supplied and raises the diary
  ''' update for the campaign.
  ''' </summary>
  Public Function updateReply(request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
    If Not Me.initRequest(request, True, False) Then Return response

    Dim thisActivity As com.TheSilentGroup.Fluorine.ASObject = parms("data")
    Dim activityKey As Long = u.OverrideBlank(thisActivity("ActivityKey"), 0, "")
    Dim campaignKey As Long = u.OverrideBlank(thisActivity("CampaignKey"), 0, "")
    Dim parentRow As DataRow = Nothing
    If Not checkAccess("tCampaign", campaignKey, "", True, False, True, "") Then Return setResponseAccessDenied()
    ' A new reply has no key yet, so access is checked on its parent; an edit is checked on the
    ' reply itself.
    If Not checkAccess("tActivity", If(activityKey > 0, activityKey, u.OverrideBlank(thisActivity("ParentActivityKey"), 0, "")), "", True, False, True, "") Then Return setResponseAccessDenied()
    Dim drCampaign As DataRow = f.GetCampaignRow(campaignKey)


    Dim functions As GALTEVIO.Framework.DBSession = New GALTEVIO.Framework.DBSession
    functions.Load("user", userKey, False)

    'get parent entity information
    If u.OverrideBlank(thisActivity("ParentActivityKey"), 0, "") > 0 Then
      parentRow = f.GetActivityRow(u.OverrideBlank(thisActivity("ParentActivityKey"), 0, ""))
    End If

    If activityKey = 0 Then

      d.RemoveParameters(False)
      d.AddParameter("@ParentActivityKey", u.OverrideBlank(thisActivity("ParentActivityKey"), 0, ""), 0, 0)
      d.AddParameter("@UserKey", userKey, 0, 0)
      d.AddParameter("@Notes", u.DBValue(thisActivity("Notes")), 0, 0)
      d.ExecNonQuery("sptActivityReply")
      ' A negative return means the parent was not found. In that case the method logs the error,
      ' records it for the client and stops before any recipients are added.
      activityKey = d.ReturnValue
      If activityKey < 0 Then
        u.logError("Error during Conversation reply. Unable to find parent. ParentActivityKey = " & u.OverrideBlank(thisActivity("ParentActivityKey"), 0, ""))
        appendError("Error during Conversation reply. Unable to find parent. ParentActivityKey = " & u.OverrideBlank(thisActivity("ParentActivityKey"), 0, ""), "row", "", "")
        Return setResponse()
      End If
      ' Only new replies are logged; edits made through sptActivityUpdateReply write no event.
      f.LogEvent(userKey, ACTIVITY_ENTITY_ACTIVITY, activityKey, "Conversation Reply Added", 0, "Conversation Reply was added to conversation " & u.OverrideBlank(parentRow("Subject")), u.OverrideBlank(drCampaign("CampaignID")), "", campaignKey)
    Else
      d.RemoveParameters(False)
      d.AddParameter("@ActivityKey", activityKey, 0, 0)
      d.AddParameter("@UserKey", userKey, 0, 0)
      d.AddParameter("@Notes", u.DBValue(thisActivity("Notes")), 0, 0)
      d.ExecNonQuery("sptActivityUpdateReply")
    End If

    Dim items As Object()

    ' Each email object must supply UserKey and UserLeadKey. Each one is inserted against the
    ' reply's key, whether the reply is new or existing.
    items = parms("emails")
    For Each item In items
      updateEmail(item, activityKey)
    Next

    response("ActivityKey") = activityKey
    ' ================================== _ Add Diary event Log entry _================================
    WJAPP.Framework.CommonObjects.ActivityCore.diaryUpdatedRTN(companyKey, userKey, activityKey, "tCampaign", campaignKey, False)
    '================================== _ end Add Diary event Log entry _================================

    Return setResponse()
  End Function
  ''' <summary>
  ''' Adds recipients to the existing activity given by ParentActivityKey, using the same insert as
  ''' updateReply.
  ''' </summary>
  Public Function addEmails(request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
    If Not Me.initRequest(request, True, False) Then Return response
    Dim items As Object()

    items = parms("emails")
    For Each item In items
      updateEmail(item, CType(parms("ParentActivityKey"), Long))
    Next

    Return setResponse()
  End Function

  ''' <summary>
  ''' Deletes the activity named by activityKey after an access check.
  ''' </summary>
  Public Function deleteThread(request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
    If Not Me.initRequest(request, True, False) Then Return response

    If Not checkAccess("tActivity", u.OverrideBlank(parms("activityKey"), 0, ""), "", True, False, True, "") Then Return setResponseAccessDenied()
    ' The delete and edit-others flags are set on this instance just before the delete, and only
    ' after checkAccess has passed.
    Me.canDeleteActivities = True
    Me.canEditOtherActivities = True
    Me.deleteActivityByKey(u.OverrideBlank(parms("activityKey"), 0, ""), Me.userKey, Me.companyKey)

    Return setResponse()
  End Function

  ''' <summary>
  ''' Returns the client contacts of the request's ProjectKey as clientContacts.
  ''' </summary>
  Public Function getClient(request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
    If Not Me.initRequest(request, True, False) Then Return response

    Dim customFields As GALTEVIO.Framework.CustomFields = New GALTEVIO.Framework.CustomFields
    Dim rootActivityKey As Long = 0
    Dim activityKey As Long = u.OverrideBlank(parms("ActivityKey"), 0, "")
    Dim clientVendorLogin As Integer = CInt(u.OverrideBlank(parms("ClientVendorLogin"), 0, ""))

    d.RemoveParameters(False)
    d.AddParameter("@ProjectKey", u.OverrideBlank(parms("ProjectKey"), 0, ""), 0, 0)
    addTable(d.ExecuteDataTable("sptActivityGetDiaryClient"), "clientContacts", "")

    Return setResponse()
  End Function

  ''' <summary>
  ''' Joins the UserName column into one comma-separated string: rows userA and userB give "userA,
  ''' userB". A Nothing or empty table gives an empty string. Being Shared, it needs no request
  ''' state.
  ''' </summary>
  Public Shared Function getUserNames(ByRef dtEmailTo As DataTable) As String
    Dim response As String = ""
    Dim row As DataRow
    Dim fn As GALTEVIO.Framework.Utilities = New GALTEVIO.Framework.Utilities
    If dtEmailTo Is Nothing Then
      Return response
    End If

    'building response
    For Each row In dtEmailTo.Rows
      ' A separator goes before every name unless the text built so far is empty.
      If Len(response) = 0 Then
        response = fn.OverrideNull(row("UserName"), "")
      Else
        response &= ", " & fn.OverrideNull(row("UserName"), "")
      End If
    Next
    Return response

  End Function

  ''' <summary>
  ''' Subscribes a user to a conversation or unsubscribes them. userKey defaults to the caller and
  ''' unsubscribe defaults to 0.
  ''' </summary>
  Public Function subscribeCampaignDiary(request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
    If Not Me.initRequest(request, True, False) Then Return response

    If Not checkAccess("tActivity", u.OverrideBlank(parms("activityKey"), 0, ""), "", True, False, True, "") Then Return setResponseAccessDenied()

    'run update statement
    d.RemoveParameters(False)
    d.AddParameter("@ActivityKey", u.OverrideBlank(parms("activityKey"), 0, ""), 0, 0)
    d.AddParameter("@UserKey", u.OverrideBlank(parms("userKey"), userKey, ""), 0, 0)
    d.AddParameter("@Unsubscribe", u.OverrideBlank(parms("unsubscribe"), 0, ""), 0, 0)
    d.ExecNonQuery("sptActivitySubscribe")

    Return setResponse()
  End Function

  ''' <summary>
  ''' Stores the activity's SendNotification flag (default 1) and, when that flag is above 0, sends
  ''' notifications for the activity with Action defaulting to "update". A failed initRequest skips
  ''' both steps and still returns setResponse.
  ''' </summary>
  Public Function sendDiaryEmailNotification(request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

    If Me.initRequest(request, True, False) Then
      d.RemoveParameters(False)
      d.AddParameter("@ActivityKey", u.OverrideBlank(parms("ActivityKey"), 0, ""), 0, 0)
      d.AddParameter("@SendNotification", u.OverrideBlank(parms("sendNotification"), 1, ""), 0, 0)
      d.ExecNonQuery("sptActivityUpdateSendNotification")


      If u.OverrideBlank(parms("sendNotification"), 1, "") > 0 Then
        Me.sendEmailNotification(u.OverrideNull(parms("ActivityKey"), CType(0, Int64)), u.OverrideNull(parms("Action"), "update"), "", Nothing, False, "", Nothing)
      End If


    End If

    Return setResponse()
  End Function

  ''' <summary>
  ''' Adds one recipient to an activity's email list. email is read late-bound for UserKey and
  ''' UserLeadKey, and OriginalUser is always 0.
  ''' </summary>
  Private Sub updateEmail(ByVal email As Object, ByVal parentActivityKey As Long)
    d.RemoveParameters(False)
    d.AddParameter("@ActivityKey", parentActivityKey, 0, 0)
    d.AddParameter("@UserKey", u.DBValue(email("UserKey")), 0, 0)
    d.AddParameter("@UserLeadKey", u.DBValue(email("UserLeadKey")), 0, 0)
    d.AddParameter("@Action", "insert", 0, 0)
    d.AddParameter("@OriginalUser", 0, 0, 0)
    d.ExecNonQuery("sptActivityEmailUpdate")
  End Sub
  ''' <summary>
  ''' Runs after files reach WebDAV. When the server options require safe names, each uploaded file
  ''' whose name safeFileName would change is renamed.
  ''' </summary>
  Public Function uploadComplete(request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
    If Not Me.initRequest(request, True, False) Then Return response

    ' Options are loaded without a project, so the company-wide lookup in loadServerOptions
    ' applies unless webDAVServerOptions is set.
    Dim options As GALTEVIO.Framework.WebDAVServerOptions = Me.loadServerOptions(0)
    Dim safeFileName As String

    wd = Me.getWebDAV()

    For Each newFile As com.TheSilentGroup.Fluorine.ASObject In parms("uploadedFiles")
      'safe file name
      safeFileName = GALTEVIO.Framework.WebDAV.safeFileName(u.OverrideBlank(newFile("name")), options)
      If options.useSafeFileName And u.OverrideBlank(newFile("name")) <> safeFileName Then
        ' The source path is "attachments/" followed by the file's Path and its URL-encoded
        ' original name. The request's itemID and the safe name are passed along with it.
        wd.renameFile("attachments/" & wd.pathEndsWith(CStr(newFile("Path")), False) & System.Web.HttpUtility.UrlEncode(u.OverrideBlank(newFile("name"))), CStr(parms("itemID")), safeFileName, True)
      End If
    Next

    Return setResponse()
  End Function


  ''' <summary>
  ''' Hands the original request to the projects Setup class. The response returned is this
  ''' instance's, not one built by Setup.
  ''' </summary>
  Public Function copyActivityAttachments(request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
    If Not Me.initRequest(request, True, False) Then Return setResponse()

    Dim setup As New WJAPP.Modules.Projects.Setup
    setup.copyActivityAttachments(request)

    Return setResponse()
  End Function


  ''' <summary>
  ''' Resolves WebDAV options. A stored options string wins. Otherwise, for a positive projectKey,
  ''' the project's OfficeKey (0 when the row or value is missing) is combined with the company key.
  ''' The local f here hides any inherited one.
  ''' </summary>
  Private Function loadServerOptions(Optional ByVal projectKey As Long = 0) As GALTEVIO.Framework.WebDAVServerOptions
    If webDAVServerOptions.Length > 0 Then
      Return New GALTEVIO.Framework.WebDAVServerOptions(webDAVServerOptions)
    Else
      Dim f As New GALTEVIO.Framework.Functions
      Dim OfficeKey As Long = 0
      If projectKey > 0 Then
        Dim drProj As DataRow = f.GetProjectRow(projectKey)
        If Not drProj Is Nothing Then
          OfficeKey = u.OverrideNull(drProj("OfficeKey"), 0)
        End If
      End If
      Return f.GetWebDAVServerOptions(companyKey, OfficeKey)
    End If
  End Function
  ''' <summary>
  ''' Builds a WebDAV object for the current user and company on the current HttpContext. A positive
  ''' projectKey field selects the project-scoped constructor, and the options always come from
  ''' loadServerOptions(0).
  ''' </summary>
  Private Function getWebDAV() As GALTEVIO.Framework.WebDAV
    If projectKey > 0 Then
      Return New GALTEVIO.Framework.WebDAV(Me.userKey, Me.companyKey, System.Web.HttpContext.Current.Server, response, projectKey, Me.loadServerOptions(0).optionsString, 0)
    Else
      Return New GALTEVIO.Framework.WebDAV(Me.userKey, Me.companyKey, System.Web.HttpContext.Current.Server, response, Me.loadServerOptions(0).optionsString)
    End If
  End Function

End Class

End Namespace
