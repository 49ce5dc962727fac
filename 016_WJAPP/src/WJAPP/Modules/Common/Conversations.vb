' Serves remote calls for conversation threads stored as activity rows: listing and counting them,
' reading messages, creating, editing and replying, deleting, printing, marking read, subscribing,
' favoriting, and supplying project defaults for a new thread. Each public function starts with
' initRequest, reads its inputs from parms, checks access, runs stored procedures through the
' shared db object, puts its results into data and returns setResponse. Lists are handed to stored
' procedures through temporary tables (#ActivityKeys, #CurrentUserKeys, #CurrentLinks). That works
' only while AutoCloseConnection is False, so one connection stays open from creating the table to
' calling the procedure. After the rows are written, create and reply send email notifications,
' change notifications and history entries.
Imports System.Text.RegularExpressions
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.BusinessObjects
Imports com.TheSilentGroup.Fluorine
Imports WJAPP.Framework.CommonObjects

Namespace WJAPP.Modules.Common
    ''' <summary>
    ''' Every public function returns early with the untouched response when initRequest fails, and
    ''' returns setResponseAccessDenied as soon as any access or right check fails, before anything
    ''' is written.
    ''' </summary>
    Public Class Conversations
        Inherits RemoteObjectHandler

        ''' <summary>
        ''' Maximum number of characters kept in a list snippet after HTML is stripped and
        ''' whitespace is collapsed. buildSnippets cuts longer text to its first 200 characters and
        ''' adds no ellipsis.
        ''' </summary>
        Const SNIPPET_LENGTH As Integer = 200
        ''' <summary>
        ''' ActionID under which a conversation is stored as a favorite. setFavorite uses it for
        ''' both insert and delete, so the two stay matched.
        ''' </summary>
        Const FAVORITE_ACTION_ID As String = "cm.activities"

        ''' <summary>
        ''' Returns one page of conversations, optionally limited to those linked to a single
        ''' entity, as the "conversations" table, with snippets built and dates shifted to the
        ''' caller's time zone.
        ''' </summary>
        Public Function getList(request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            ' Entity names such as "project" are normalised to table names by mapEntity, so
            ' "project" becomes "tProject" before the access check and the procedure call.
            Dim entity As String = mapEntity(u.OverrideBlank(parms("Entity"), ""))
            Dim entityKey As Long = u.OverrideBlank(parms("EntityKey"), 0L)
            ' The entity access check runs only when both an entity and a positive key are given.
            ' A key with no entity, or an entity with key 0, lists without an entity check. Media
            ' BO/IO entities are checked as purchase orders, and only tActivity disallows client
            ' access.
            If entityKey > 0 AndAlso entity.Length > 0 Then
                If Not checkAccess(accessEntity(entity), entityKey, "", True, False, allowClientFor(accessEntity(entity))) Then
                    Return setResponseAccessDenied()
                End If
            End If

            ' Setup data (settings and the tActivityType list) is packaged only when
            ' loaded("loaded") is false, so callers that already hold it avoid the extra load.
            If Not loaded("loaded") Then
                packageSetup(data, "", "", "EmailsVisibleToClient,UseDraftsWithConversations,RequireActivityType,DefaultActivityTypeKey,DefaultActivityTypeName", "", "tActivityType")
            End If

            db.RemoveParameters()
            db.AddParameter("@CompanyKey", companyKey)
            db.AddParameter("@UserKey", userKey)
            db.AddParameter("@Entity", entity)
            db.AddParameter("@EntityKey", entityKey)
            ' Client/vendor logins always pass 1 here, so the procedure gets no value from the
            ' caller that could widen what such a user sees.
            db.AddParameter("@VisibleToClient", visibleToClient())
            ' Paging and filter defaults when not posted: activities included, no user filter,
            ' empty search, newest first (DESC), offset 0, 50 rows, own thread included.
            db.AddParameter("@IncludeActivities", u.OverrideBlank(parms("IncludeActivities"), 1L))
            db.AddParameter("@FilterToUser", u.OverrideBlank(parms("FilterToUser"), 0L))
            db.AddParameter("@SearchText", u.OverrideBlank(parms("SearchText"), ""))
            db.AddParameter("@SortDirection", u.OverrideBlank(parms("SortDirection"), "DESC"))
            db.AddParameter("@CurrentOffset", u.OverrideBlank(parms("CurrentOffset"), 0L))
            db.AddParameter("@FetchCount", u.OverrideBlank(parms("FetchCount"), 50L))
            db.AddParameter("@Mode", u.OverrideBlank(parms("Mode"), ""))
            ' CurrentDate defaults to the server's date when the client does not send one.
            db.AddParameter("@CurrentDate", u.DBDateValue(u.OverrideBlank(parms("CurrentDate"), Today)))
            db.AddParameter("@IncludeOwnThread", u.OverrideBlank(parms("IncludeOwnThread"), 1L))
            Dim dt As DataTable = db.ExecuteDataTable("sptConversationGetList")
            ' Snippets are built before the time conversion. buildSnippets replaces the RawSnippet
            ' column with Snippet, so the client never receives raw HTML in the list.
            buildSnippets(dt)
            u.TableToLocalTime(dt, "ActivityDate", timeZoneIndex)
            u.TableToLocalTime(dt, "LastMessageAt", timeZoneIndex)
            u.TableToLocalTime(dt, "DateAdded", timeZoneIndex)
            addTable(dt, "conversations")

            Return setResponse()
        End Function

        ''' <summary>
        ''' Returns the counters from sptConversationGetCounts as one object under "counts". The
        ''' only input that changes them is FilterToUser, besides the fixed company, user, client
        ''' visibility and date.
        ''' </summary>
        Public Function getCounts(request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            db.RemoveParameters()
            db.AddParameter("@CompanyKey", companyKey)
            db.AddParameter("@UserKey", userKey)
            db.AddParameter("@VisibleToClient", visibleToClient())
            db.AddParameter("@FilterToUser", u.OverrideBlank(parms("FilterToUser"), 0L))
            db.AddParameter("@CurrentDate", u.DBDateValue(u.OverrideBlank(parms("CurrentDate"), Today)))
            data("counts") = db.ExecuteASObject("sptConversationGetCounts")

            Return setResponse()
        End Function

        ''' <summary>
        ''' Loads a whole thread for one activity. Result sets are taken by position: 0 messages, 1
        ''' recipients, 2 attachments (with thumbnails added), 3 links. Any trailing set that is
        ''' missing is simply left out of the response.
        ''' </summary>
        Public Function getMessages(request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim activityKey As Long = u.OverrideBlank(parms("ActivityKey"), 0L)
            If Not checkAccess("tActivity", activityKey) Then Return setResponseAccessDenied()

            db.RemoveParameters()
            db.AddParameter("@CompanyKey", companyKey)
            db.AddParameter("@UserKey", userKey)
            db.AddParameter("@ActivityKey", activityKey)
            db.AddParameter("@VisibleToClient", visibleToClient())
            db.AddParameter("@IncludeNotes", u.OverrideBlank(parms("IncludeNotes"), 1L))
            db.AddParameter("@MaxBodies", u.OverrideBlank(parms("MaxBodies"), 50L))
            ' Reading a thread marks it read unless MarkRead=0 is posted, and at most MaxBodies
            ' (default 50) message bodies are requested.
            db.AddParameter("@MarkRead", u.OverrideBlank(parms("MarkRead"), 1L))
            Dim ds As DataSet = db.ExecuteDataset("sptConversationGetMessages")
            ' An empty dataset is reported as a user-facing error with an ordinary response, not
            ' as access denied.
            If ds Is Nothing OrElse ds.Tables.Count = 0 Then
                appendError("|0|That conversation could not be found.|")
                Return setResponse()
            End If

            Dim dt As DataTable = ds.Tables(0)
            buildSnippets(dt)
            u.TableToLocalTime(dt, "SortDate", timeZoneIndex)
            u.TableToLocalTime(dt, "DateAdded", timeZoneIndex)
            u.TableToLocalTime(dt, "DateUpdated", timeZoneIndex)

            addTable(dt, "messages")
            If ds.Tables.Count > 1 Then addTable(ds.Tables(1), "recipients")
            If ds.Tables.Count > 2 Then addTable(addThumbnails(ds.Tables(2)), "attachments")
            If ds.Tables.Count > 3 Then addTable(ds.Tables(3), "links")

            Return setResponse()
        End Function

        ''' <summary>
        ''' Loads a single message into "message" plus its recipients and attachments. Unlike
        ''' getMessages, it does not mark the message read unless MarkRead=1 is posted.
        ''' </summary>
        Public Function getMessage(request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim activityKey As Long = u.OverrideBlank(parms("ActivityKey"), 0L)
            If Not checkAccess("tActivity", activityKey) Then Return setResponseAccessDenied()

            db.RemoveParameters()
            db.AddParameter("@CompanyKey", companyKey)
            db.AddParameter("@UserKey", userKey)
            db.AddParameter("@ActivityKey", activityKey)
            db.AddParameter("@MarkRead", u.OverrideBlank(parms("MarkRead"), 0L))
            db.AddParameter("@VisibleToClient", visibleToClient())
            Dim ds As DataSet = db.ExecuteDataset("sptConversationGetMessage")
            ' A dataset whose first table has no rows counts as not found, the same as no dataset
            ' at all.
            If ds Is Nothing OrElse ds.Tables.Count = 0 OrElse ds.Tables(0).Rows.Count = 0 Then
                appendError("|0|That message could not be found.|")
                Return setResponse()
            End If

            ' Only the first row is used, so its three date columns are converted to local time
            ' before it is turned into the message object.
            u.RowToLocalTime(ds.Tables(0).Rows(0), "SortDate,DateAdded,DateUpdated", timeZoneIndex)
            data("message") = u.getASObjectFromDataRow(ds.Tables(0).Rows(0))

            If ds.Tables.Count > 1 Then addTable(ds.Tables(1), "recipients")
            If ds.Tables.Count > 2 Then addTable(addThumbnails(ds.Tables(2)), "attachments")

            Return setResponse()
        End Function

        ''' <summary>
        ''' Returns the Activity custom-field set, filled with an existing activity's values when
        ''' ActivityKey is positive. With no key, cfKey stays 0, which is what a form for a new
        ''' conversation gets.
        ''' </summary>
        Public Function getCustomFields(request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim activityKey As Long = u.OverrideBlank(parms("ActivityKey"), 0L)
            Dim cfKey As Long = 0
            If activityKey > 0 Then
                If Not checkAccess("tActivity", activityKey) Then Return setResponseAccessDenied()

                Dim afRow As DataRow = GetActivityRow(activityKey)
                If afRow Is Nothing Then
                    appendError("|0|That message could not be found.|")
                    Return setResponse()
                End If
                ' A row whose CustomFieldKey is null also yields 0, so an activity that never had
                ' custom fields loads the same way as a new one.
                cfKey = u.OverrideNull(afRow("CustomFieldKey"), 0L)
            End If

            Dim cfManager As New CFManager
            data("CF") = cfManager.loadCF(
                cfManager.getFieldSetKey("Activity", companyKey), cfKey, False, userKey)
            Return setResponse()
        End Function

        ''' <summary>
        ''' Creates a new thread root: it validates input and access, inserts the header through
        ''' sptActivityUpdate, then adds recipients, links, custom fields, notifications, event log
        ''' and app history in that order. The new key is returned as data("activityKey").
        ''' </summary>
        Public Function create(request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim subject As String = u.OverrideBlank(parms("Subject"), "")
            If subject.Trim.Length = 0 Then
                appendError("|0|A conversation needs a subject.|")
                Return setResponse()
            End If

            Dim projectKey As Long = u.OverrideBlank(parms("ProjectKey"), 0L)
            Dim taskKey As Long = u.OverrideBlank(parms("TaskKey"), 0L)
            ' When a task is given, only the task is checked, not the project. Client/vendor
            ' logins need the client_notes right on it and staff need prjnotes.
            If projectKey > 0 Then
                Dim cf As String = IIf(isClientVendorLogin, "client_notes", "prjnotes")
                If taskKey > 0 Then
                    If Not checkAccess("tTask", taskKey, cf, True, False, True) Then Return setResponseAccessDenied()
                Else
                    If Not checkAccess("tProject", projectKey, cf, True, False, True) Then Return setResponseAccessDenied()
                End If
            End If

            Dim entity As String = mapEntity(u.OverrideBlank(parms("Entity"), ""))
            ' For an entity of tCampaign, EntityKey is the campaign, and any posted CampaignKey is
            ' ignored. For example Entity="campaign", EntityKey=12 gives campaignKey 12.
            Dim campaignKey As Long = If(entity = "tCampaign", u.OverrideBlank(parms("EntityKey"), 0L), u.OverrideBlank(parms("CampaignKey"), 0L))
            ' The general conversation right is required only for threads tied to neither a
            ' project nor a campaign. Those two cases rely on the project/task check above and the
            ' campaign check below.
            If projectKey = 0 AndAlso campaignKey = 0 Then If Not hasRight(IIf(isClientVendorLogin, "client_editconversations", "useActivities,editActivities")) Then Return setResponseAccessDenied()
            ' Each checkConnection passes when its key is below 1, so only the entities actually
            ' supplied are checked.
            If Not checkConnection("tCampaign", campaignKey) Then Return setResponseAccessDenied()
            If Not checkConnection("tCompany", u.OverrideBlank(parms("ContactCompanyKey"), 0L)) Then Return setResponseAccessDenied()
            If Not checkConnection("tUser_Contact", u.OverrideBlank(parms("ContactKey"), 0L)) Then Return setResponseAccessDenied()
            If Not checkConnection("tLead", u.OverrideBlank(parms("LeadKey"), 0L)) Then Return setResponseAccessDenied()
            If mapEntity(u.OverrideBlank(parms("Entity"), "")) = "tActivity" Then If Not checkConnection("tActivity", u.OverrideBlank(parms("EntityKey"), 0L)) Then Return setResponseAccessDenied()

            ' Originator defaults to the calling user when none is posted or it is 0.
            Dim originatorUserKey As Long = u.OverrideBlank(parms("OriginatorUserKey"), 0L)
            If originatorUserKey < 1 Then originatorUserKey = userKey
            ' Project threads are stored with ActivityEntity "Diary" and all others with
            ' "Activity". This choice later selects the notification path in
            ' sendReplyNotification.
            Dim activityEntity As String = IIf(projectKey > 0, "Diary", "Activity")

            ' Validate the CF data before saving anything.
            Dim cfManager As New CFManager
            ' Custom fields are validated before any row is written, so a validation failure
            ' leaves no half-created conversation behind.
            Dim cfData As ASObject = CType(parms("CF"), ASObject)
            If cfData IsNot Nothing AndAlso Not cfManager.validate(cfData) Then
                response("errors") = cfManager.errors.ToArray
                Return setResponse()
            End If

            ' Create the header row.
            db.AutoCloseConnection = False

            ' The connection is kept open from here until the links are written so setRecipients'
            ' temporary table and the following calls share it. Every early exit below must
            ' restore AutoCloseConnection to True.
            db.RemoveParameters()
            ' ActivityKey 0 with no parent or root asks sptActivityUpdate for a new thread root.
            ' Its new key comes back as the return value.
            db.AddParameter("@ActivityKey", 0L)
            db.AddParameter("@CompanyKey", companyKey)
            db.AddParameter("@UserKey", userKey)
            db.AddParameter("@ParentActivityKey", 0L)
            db.AddParameter("@RootActivityKey", 0L)
            db.AddParameter("@Private", u.OverrideBlank(parms("Private"), 0L))
            db.AddParameter("@Type", u.DBValue(u.OverrideBlank(parms("Type"), "")))
            db.AddParameter("@Priority", u.DBValue(u.OverrideBlank(parms("Priority"), "")))
            db.AddParameter("@Subject", u.DBValue(subject))
            db.AddParameter("@ContactCompanyKey", u.DBValue(parms("ContactCompanyKey"), 0L))
            db.AddParameter("@ContactKey", u.DBValue(parms("ContactKey"), 0L))
            db.AddParameter("@UserLeadKey", u.DBValue(parms("UserLeadKey"), 0L))
            db.AddParameter("@LeadKey", u.DBValue(parms("LeadKey"), 0L))
            db.AddParameter("@ProjectKey", u.DBValue(parms("ProjectKey"), 0L))
            db.AddParameter("@TaskKey", u.DBValue(parms("TaskKey"), 0L))
            db.AddParameter("@CMFolderKey", u.DBValue(parms("CMFolderKey"), 0L))
            db.AddParameter("@StandardActivityKey", u.DBValue(0L, 0L))
            db.AddParameter("@ActivityTypeKey", u.DBValue(parms("ActivityTypeKey"), 0L))
            db.AddParameter("@AssignedUserKey", u.DBValue(parms("AssignedUserKey"), 0L))
            db.AddParameter("@OriginatorUserKey", originatorUserKey)
            db.AddParameter("@VisibleToClient", postedVisibleToClient())
            db.AddParameter("@Outcome", 1L)
            ' The activity date is computed once so the same value is used for ActivityDate and,
            ' when completed, for DateCompleted.
            Dim activityDateTime As DateTime = activityDateParm()
            db.AddParameter("@ActivityDate", activityDateTime)
            db.AddParameter("@StartTime", u.DBDateValue(u.ParseStringToDate(parms("StartTime"))))
            db.AddParameter("@EndTime", u.DBDateValue(u.ParseStringToDate(parms("EndTime"))))
            db.AddParameter("@ReminderMinutes", u.OverrideBlank(parms("ReminderMinutes"), 0L))
            ' Only a posted value of exactly 1 marks the activity completed. Any other number is
            ' stored as 0.
            Dim completed As Integer = IIf(u.OverrideBlank(parms("Completed"), 0L) = 1, 1, 0)
            db.AddParameter("@Completed", completed)
            db.AddParameter("@DateCompleted", IIf(completed = 1, activityDateTime, DBNull.Value))
            db.AddParameter("@Notes", u.DBValue(u.OverrideBlank(parms("Notes"), "")))
            db.AddParameter("@ActivityEntity", activityEntity)
            db.AddParameter("@GLCompanyKey", u.DBValue(parms("GLCompanyKey"), 0L))
            db.AddParameter("@CampaignKey", u.DBValue(campaignKey, 0L))
            Dim entityKey As Long = u.OverrideBlank(parms("EntityKey"), 0L)
            ' These keys follow the same rule as the campaign: when Entity names that table,
            ' EntityKey wins over the separately posted key. For example Entity="invoice",
            ' EntityKey=7 sends InvoiceKey 7.
            db.AddParameter("@InvoiceKey", u.DBValue(If(entity = "tInvoice", entityKey, u.OverrideBlank(parms("InvoiceKey"), 0L)), 0L))
            db.AddParameter("@VoucherKey", u.DBValue(If(entity = "tVoucher", entityKey, u.OverrideBlank(parms("VoucherKey"), 0L)), 0L))
            db.AddParameter("@RequestKey", u.DBValue(If(entity = "tRequest", entityKey, u.OverrideBlank(parms("RequestKey"), 0L)), 0L))
            db.AddParameter("@ChangeKey", u.DBValue(If(entity = "tChange", entityKey, u.OverrideBlank(parms("ChangeKey"), 0L)), 0L))
            db.AddParameter("@BillingKey", u.DBValue(If(entity = "tBilling", entityKey, u.OverrideBlank(parms("BillingKey"), 0L)), 0L))
            db.ExecNonQuery("sptActivityUpdate")
            ' A return value below 1 means no row was created. The error is logged with the
            ' subject and shown to the user, and nothing else is written.
            Dim activityKey As Long = db.ReturnValue
            If activityKey < 1 Then
                db.AutoCloseConnection = True
                u.logError("Error creating a Conversation. Subject = " & subject)
                appendError("|0|The conversation could not be created.|")
                Return setResponse()
            End If

            ' originalUser=1 is passed only here, when the thread is first created. Edits and
            ' replies use the default 0.
            setRecipients(activityKey, 1)

            ' One link is added for the posted Entity plus one for each explicit key. addLink
            ' skips any with key below 1. When Entity repeats one of the explicit keys,
            ' sptActivityLinkUpdate receives the same pair twice.
            addLink(activityKey, mapEntity(u.OverrideBlank(parms("Entity"), "")), u.OverrideBlank(parms("EntityKey"), 0L))
            addLink(activityKey, "tProject", projectKey)
            addLink(activityKey, "tTask", taskKey)
            addLink(activityKey, "tCompany", u.OverrideBlank(parms("ContactCompanyKey"), 0L))
            addLink(activityKey, "tUser", u.OverrideBlank(parms("ContactKey"), 0L))
            addLink(activityKey, "tUserLead", u.OverrideBlank(parms("UserLeadKey"), 0L))
            addLink(activityKey, "tLead", u.OverrideBlank(parms("LeadKey"), 0L))
            addLink(activityKey, "tCampaign", u.OverrideBlank(parms("CampaignKey"), 0L))

            ' Custom-field saving and notifications run after the connection is allowed to close
            ' again.
            db.AutoCloseConnection = True

            If cfData IsNot Nothing Then cfManager.save(cfData, "Activity", activityKey, userKey)

            ' SendNotification defaults to 1. Posting 0 stores the flag as off and skips both the
            ' email and the later change notification.
            Dim sendNotification As Integer = u.OverrideBlank(parms("SendNotification"), 1L)
            If sendNotification = 0 Then
                db.RemoveParameters()
                db.AddParameter("@ActivityKey", activityKey)
                db.AddParameter("@SendNotification", 0L)
                db.ExecNonQuery("sptActivityUpdateSendNotification")
            Else
                BusinessObjects.Notifications.sendEmailNotification(companyKey, userKey, timeZoneIndex, activityEntity, activityKey)
            End If

            ' The event log records the project key, which is 0 for non-project threads.
            LogEvent(userKey, "Activity", activityKey, "Conversation Added", projectKey, "Conversation " & subject & " was added")

            Dim bo As New ActivityBase With {
                .userKey = userKey,
                .companyKey = companyKey
            }
            ' updateLatestByKey runs on a fresh ActivityBase that carries the caller's user and
            ' company keys.
            bo.updateLatestByKey(activityKey)

            ' The app-history route follows the same priority as the rest of create: project
            ' first, then campaign (whose key is passed as JSON-like extra data), then
            ' client/vendor versus staff edit screens.
            If projectKey > 0 Then
                logAppHistory(companyKey, userKey, "Activities", "projects.diary.thread", activityKey, subject, "", "i-activities", False)
            ElseIf campaignKey > 0 Then
                logAppHistory(companyKey, userKey, "Activities", "campaigns.diary.thread", activityKey, subject, "", "i-activities", False, "{'campaignKey':" & campaignKey & "}")
            Else
                If isClientVendorLogin Then
                    logAppHistory(companyKey, userKey, "Activities", "client.activities.edit", activityKey, subject, "", "i-activities", False)
                Else
                    logAppHistory(companyKey, userKey, "Activities", "cm.activities.edit", activityKey, subject, "", "i-activities", False)
                End If
            End If

            ' For a new root the activity is its own parent, so the same key is passed twice.
            If sendNotification > 0 Then sendReplyNotification(activityKey, activityKey, activityEntity, projectKey)

            data("activityKey") = activityKey
            Return setResponse()
        End Function

        ''' <summary>
        ''' Edits one message. Only the user recorded in AddedByKey may do so. Links and custom
        ''' fields are changed only when the message is its thread's root.
        ''' </summary>
        Public Function update(request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim activityKey As Long = u.OverrideBlank(parms("ActivityKey"), 0L)
            If Not checkAccess("tActivity", activityKey) Then Return setResponseAccessDenied()

            Dim activityRow As DataRow = GetActivityRow(activityKey)
            If activityRow Is Nothing Then
                appendError("|0|That message could not be found.|")
                Return setResponse()
            End If

            ' Authorship is checked after the generic access check, so a user with access to the
            ' thread still cannot edit someone else's message.
            If u.OverrideNull(activityRow("AddedByKey"), 0L) <> userKey Then Return setResponseAccessDenied()

            Dim subject As String = u.OverrideBlank(parms("Subject"), "")
            If subject.Trim.Length = 0 Then
                appendError("|0|A conversation needs a subject.|")
                Return setResponse()
            End If

            ' Project and task come from the stored row, not from the request, so an edit cannot
            ' move a message into another project to gain access.
            Dim projectKey As Long = u.OverrideNull(activityRow("ProjectKey"), 0L)
            Dim taskKey As Long = u.OverrideNull(activityRow("TaskKey"), 0L)
            If projectKey > 0 Then
                Dim cf As String = IIf(isClientVendorLogin, "client_notes", "prjnotes")
                If taskKey > 0 Then
                    If Not checkAccess("tTask", taskKey, cf, True, False, True) Then Return setResponseAccessDenied()
                Else
                    If Not checkAccess("tProject", projectKey, cf, True, False, True) Then Return setResponseAccessDenied()
                End If
            End If

            ' Originator falls back first to the stored originator and then to the calling user.
            ' Assigned user falls back only to the stored value, which may be 0.
            Dim originatorUserKey As Long = u.OverrideBlank(parms("OriginatorUserKey"), 0L)
            If originatorUserKey < 1 Then originatorUserKey = u.OverrideNull(activityRow("OriginatorUserKey"), 0L)
            If originatorUserKey < 1 Then originatorUserKey = userKey

            Dim assignedUserKey As Long = u.OverrideBlank(parms("AssignedUserKey"), 0L)
            If assignedUserKey < 1 Then assignedUserKey = u.OverrideNull(activityRow("AssignedUserKey"), 0L)

            ' A message is the root when its RootActivityKey equals its own key. Replies fail this
            ' test and skip link checks, custom fields and setLinks.
            Dim isRootActivity As Boolean = (u.OverrideNull(activityRow("RootActivityKey"), 0L) = activityKey)
            ' Only links not already on the root are access-checked, so keeping an existing link
            ' the caller could not add today is allowed.
            If isRootActivity AndAlso Not checkNewLinks(activityKey) Then Return setResponseAccessDenied()

            ' Validate the CF data before saving anything.
            Dim cfManager As New CFManager
            Dim cfData As ASObject = Nothing
            If isRootActivity Then
                cfData = CType(parms("CF"), ASObject)
            End If
            If cfData IsNot Nothing AndAlso Not cfManager.validate(cfData) Then
                response("errors") = cfManager.errors.ToArray
                Return setResponse()
            End If

            ' Update the header row.
            db.AutoCloseConnection = False

            ' The connection stays open through setRecipients and setLinks so their temporary
            ' tables live on the same connection as their procedure calls.
            db.RemoveParameters()
            db.AddParameter("@CompanyKey", companyKey)
            db.AddParameter("@UserKey", userKey)
            db.AddParameter("@ActivityKey", activityKey)
            db.AddParameter("@Subject", u.DBValue(subject))
            db.AddParameter("@Notes", u.DBValue(u.OverrideBlank(parms("Notes"), "")))
            db.AddParameter("@Private", u.OverrideBlank(parms("Private"), 0L))
            db.AddParameter("@VisibleToClient", postedVisibleToClient())
            db.AddParameter("@Priority", u.DBValue(u.OverrideBlank(parms("Priority"), "")))
            db.AddParameter("@ReminderMinutes", u.OverrideBlank(parms("ReminderMinutes"), 0L))
            db.AddParameter("@AssignedUserKey", assignedUserKey)
            db.AddParameter("@OriginatorUserKey", originatorUserKey)
            db.AddParameter("@StartTime", u.DBDateValue(u.ParseStringToDate(parms("StartTime"))))
            db.AddParameter("@EndTime", u.DBDateValue(u.ParseStringToDate(parms("EndTime"))))
            db.AddParameter("@SendNotification", u.OverrideBlank(parms("SendNotification"), 1L))
            ' ActivityDate is sent only when posted. Omitting the parameter leaves the choice of
            ' the stored value to the procedure.
            If u.OverrideBlank(parms("ActivityDate"), "").Length > 0 Then db.AddParameter("@ActivityDate", activityDateParm())
            ' Completion is touched only when Completed is present in the request.
            If parms("Completed") IsNot Nothing Then
                Dim completed As Integer = IIf(u.OverrideBlank(parms("Completed"), 0L) = 1, 1, 0)
                Dim dateCompleted As Object = DBNull.Value
                ' Re-saving an already completed message keeps its original DateCompleted. A
                ' message that newly becomes completed gets today's date, and uncompleting sends
                ' null.
                If completed = 1 Then dateCompleted = IIf(u.OverrideNull(activityRow("Completed"), 0L) = 1 AndAlso Not IsDBNull(activityRow("DateCompleted")), activityRow("DateCompleted"), Date.Today)
                db.AddParameter("@Completed", completed)
                db.AddParameter("@DateCompleted", dateCompleted)
            End If
            db.ExecNonQuery("sptConversationUpdateMessage")
            ' A return value below 1 counts as a failed update. Recipients and links are then not
            ' touched.
            If db.ReturnValue < 1 Then
                db.AutoCloseConnection = True
                appendError("|0|That message could not be updated.|")
                Return setResponse()
            End If
            setRecipients(activityKey)
            If isRootActivity Then setLinks(activityKey)

            db.AutoCloseConnection = True

            If cfData IsNot Nothing Then cfManager.save(cfData, "Activity", activityKey, userKey)
            LogEvent(userKey, "Activity", activityKey, "Conversation Edited", projectKey, "Conversation " & subject & " was edited")

            data("activityKey") = activityKey
            Return setResponse()
        End Function

        ''' <summary>
        ''' Adds a reply under ParentActivityKey through sptActivityReply. It then sets recipients,
        ''' stores the notification flag, and sends email and change notifications with the reply's
        ''' own key.
        ''' </summary>
        Public Function reply(request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim parentActivityKey As Long = u.OverrideBlank(parms("ParentActivityKey"), 0L)
            If Not checkAccess("tActivity", parentActivityKey) Then Return setResponseAccessDenied()

            Dim parentRow As DataRow = GetActivityRow(parentActivityKey)
            If parentRow Is Nothing Then
                appendError("|0|That conversation could not be found.|")
                Return setResponse()
            End If

            ' Access to a reply follows the parent's project or task, using the same notes rights
            ' as create and update.
            Dim projectKey As Long = u.OverrideNull(parentRow("ProjectKey"), 0L)
            Dim taskKey As Long = u.OverrideNull(parentRow("TaskKey"), 0L)
            If projectKey > 0 Then
                Dim cf As String = IIf(isClientVendorLogin, "client_notes", "prjnotes")
                If taskKey > 0 Then
                    If Not checkAccess("tTask", taskKey, cf, True, False, True) Then Return setResponseAccessDenied()
                Else
                    If Not checkAccess("tProject", projectKey, cf, True, False, True) Then Return setResponseAccessDenied()
                End If
            End If

            db.RemoveParameters()
            db.AddParameter("@ParentActivityKey", parentActivityKey)
            db.AddParameter("@UserKey", userKey)
            db.AddParameter("@Notes", u.DBValue(u.OverrideBlank(parms("Notes"))))
            db.AddParameter("@SentToSlack", u.OverrideBlank(parms("SentToSlack"), 0L))
            db.AddParameter("@CreatedFromSlack", u.OverrideBlank(parms("CreatedFromSlack"), 0L))
            db.ExecNonQuery("sptActivityReply")
            Dim replyKey As Long = db.ReturnValue
            If replyKey < 1 Then
                u.logError("Error during Conversation reply. Unable to find parent. ParentActivityKey = " & parentActivityKey)
                appendError("|0|The reply could not be added to this conversation.|")
                Return setResponse()
            End If

            setRecipients(replyKey)
            ' The reply inherits the parent's ActivityEntity, defaulting to "Activity", so replies
            ' in a project diary follow the Diary notification path.
            Dim activityEntity As String = u.OverrideNull(parentRow("ActivityEntity"), "Activity")
            ' Unlike create, the flag is always written for a reply, whether it is 1 or 0.
            Dim sendNotification As Integer = u.OverrideBlank(parms("SendNotification"), 1L)
            db.RemoveParameters()
            db.AddParameter("@ActivityKey", replyKey)
            db.AddParameter("@SendNotification", sendNotification)
            db.ExecNonQuery("sptActivityUpdateSendNotification")
            If sendNotification > 0 Then BusinessObjects.Notifications.sendEmailNotification(companyKey, userKey, timeZoneIndex, activityEntity, replyKey)

            LogEvent(userKey, "Activity", replyKey, "Conversation Reply Added", projectKey, "Conversation Reply was added to conversation " & u.OverrideBlank(parentRow("Subject")), u.OverrideBlank(parentRow("ProjectNumber"), ""))
            ' The parent key is passed so diary notifications name the thread the reply belongs
            ' to.
            If sendNotification > 0 Then sendReplyNotification(replyKey, parentActivityKey, activityEntity, projectKey)

            data("activityKey") = replyKey
            Return setResponse()
        End Function

        ''' <summary>
        ''' Resends notifications for an existing message. It forces the stored SendNotification
        ''' flag to 1 and then sends both the email and the change notification.
        ''' </summary>
        Public Function sendNotification(request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim activityKey As Long = u.OverrideBlank(parms("ActivityKey"), 0L)
            If Not checkAccess("tActivity", activityKey) Then Return setResponseAccessDenied()

            Dim activityRow As DataRow = GetActivityRow(activityKey)
            If activityRow Is Nothing Then
                appendError("|0|That message could not be found.|")
                Return setResponse()
            End If

            Dim entity As String = u.OverrideNull(activityRow("ActivityEntity"), "Activity")
            Dim projectKey As Long = u.OverrideNull(activityRow("ProjectKey"), 0L)
            ' ParentActivityKey is 0 when the message is a thread root.
            Dim parentActivityKey As Long = u.OverrideNull(activityRow("ParentActivityKey"), 0L)

            db.RemoveParameters()
            db.AddParameter("@ActivityKey", activityKey)
            db.AddParameter("@SendNotification", 1L)
            db.ExecNonQuery("sptActivityUpdateSendNotification")

            BusinessObjects.Notifications.sendEmailNotification(companyKey, userKey, timeZoneIndex, entity, activityKey)
            sendReplyNotification(activityKey, parentActivityKey, entity, projectKey)

            Return setResponse()
        End Function

        ''' <summary>
        ''' Marks a set of messages read or unread. IsRead defaults to 1 and WholeThread defaults to
        ''' 1, which asks for the setting to cover each message's thread.
        ''' </summary>
        Public Function setRead(request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim keys() As Object = parms("keys")
            ' An absent or empty key list is a successful call that changes nothing.
            If keys Is Nothing OrElse keys.Length = 0 Then Return setResponse()
            ' The first key is checked on its own and then every positive key in the list. Keys of
            ' 0 or below are skipped in the check and never inserted.
            If Not checkAccess("tActivity", u.OverrideBlank(keys(0), 0L)) Then Return setResponseAccessDenied()
            If Not checkActivityKeys(keys) Then Return setResponseAccessDenied()

            ' #ActivityKeys exists only for this connection, so it must stay open until
            ' sptConversationSetRead has read the table.
            db.AutoCloseConnection = False

            db.RemoveParameters()
            db.ExecNonQuery(CommandType.Text, "CREATE TABLE #ActivityKeys (ActivityKey int NOT NULL PRIMARY KEY)", True)

            ' Keys are converted to Long before being put into the SQL text, so only numeric
            ' values reach the INSERT statement.
            For Each keyObject In keys
                Dim activityKey As Long = u.OverrideBlank(keyObject, 0L)
                If activityKey > 0 Then
                    db.RemoveParameters()
                    db.ExecNonQuery(CommandType.Text, "INSERT #ActivityKeys (ActivityKey) VALUES (" & activityKey & ")", True)
                End If
            Next

            db.RemoveParameters()
            db.AddParameter("@CompanyKey", companyKey)
            db.AddParameter("@UserKey", userKey)
            db.AddParameter("@IsRead", u.OverrideBlank(parms("IsRead"), 1L))
            db.AddParameter("@WholeThread", u.OverrideBlank(parms("WholeThread"), 1L))
            db.ExecNonQuery("sptConversationSetRead")

            db.AutoCloseConnection = True

            Return setResponse()
        End Function

        Public Function deleteMessage(request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim activityKey As Long = u.OverrideBlank(parms("ActivityKey"), 0L)
            ' A key below 1 or an activity that sptActivityGet does not return is treated as
            ' nothing to delete, and the response is an ordinary success.
            If activityKey < 1 Then Return setResponse()

            If Not checkAccess("tActivity", activityKey) Then Return setResponseAccessDenied()

            db.RemoveParameters()
            db.AddParameter("@ActivityKey", activityKey)
            Dim dr As DataRow = db.ExecuteDataRow("sptActivityGet")
            If Not db.Populated Then Return setResponse()

            Dim rootActivityKey As Long = u.OverrideBlank(dr("RootActivityKey"), 0L)
            ' A message with ParentActivityKey 0 is a thread root, so deleting it removes every
            ' activity with that root.
            Dim deletingThread As Boolean = (u.OverrideBlank(dr("ParentActivityKey"), 0L) = 0)
            If deletingThread AndAlso u.OverrideBlank(dr("ActivityEntity"), "") = "ToDo" Then
                appendError("|0|A to do is deleted from the to do itself, not from its conversation.|")
                Return setResponse()
            End If

            ' The delete right depends on login type, and canEditOtherActivities is passed on for
            ' deleteActivityByKey to apply.
            Dim core = New ActivityCore() With {.canDeleteActivities = hasRight(IIf(isClientVendorLogin, "client_editconversations", "deleteActivities")),
                        .canEditOtherActivities = hasRight("editOtherActivities")}

            If Not core.canDeleteActivities Then Return setResponseAccessDenied()

            If deletingThread AndAlso rootActivityKey > 0 Then
                db.RemoveParameters()
                db.AddParameter("@RootActivityKey", rootActivityKey)
                db.AddParameter("@CompanyKey", companyKey)
                ' Thread activities are deleted in descending key order, so higher keys go first.
                ' A failure on any one stops the loop and returns access denied.
                Dim dtActivities = db.ExecuteDataTable(CommandType.Text, "Select ActivityKey From tActivity (nolock) Where RootActivityKey = @RootActivityKey And CompanyKey = @CompanyKey Order By ActivityKey Desc")
                If dtActivities IsNot Nothing Then
                    For Each activityRow As DataRow In dtActivities.Rows
                        Dim currentActivityKey As Long = u.OverrideBlank(activityRow("ActivityKey"), 0L)
                        If currentActivityKey > 0 Then
                            If Not core.deleteActivityByKey(currentActivityKey, userKey, companyKey) Then
                                Return setResponseAccessDenied()
                            End If
                        End If
                    Next
                End If
            Else
                ' A reply, or a root whose RootActivityKey is 0, deletes only the given activity.
                If Not core.deleteActivityByKey(activityKey, userKey, companyKey) Then Return setResponseAccessDenied()
            End If

            ' The flags tell the client whether the whole thread is gone and which root to
            ' refresh.
            data("deletedThread") = IIf(deletingThread, 1, 0)
            data("activityKey") = activityKey
            data("rootActivityKey") = rootActivityKey

            Return setResponse()
        End Function

        ''' <summary>
        ''' Returns printable rows for the listed messages as "printRows". Keys are checked and
        ''' staged in #ActivityKeys exactly as in setRead.
        ''' </summary>
        Public Function getPrint(request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim keys() As Object = parms("keys")
            If keys Is Nothing OrElse keys.Length = 0 Then Return setResponse()
            If Not checkAccess("tActivity", u.OverrideBlank(keys(0), 0L)) Then Return setResponseAccessDenied()
            If Not checkActivityKeys(keys) Then Return setResponseAccessDenied()

            ' The connection is held open across the temporary table and sptConversationGetPrint,
            ' then released before the dates are converted.
            db.AutoCloseConnection = False

            db.RemoveParameters()
            db.ExecNonQuery(CommandType.Text, "CREATE TABLE #ActivityKeys (ActivityKey int NOT NULL PRIMARY KEY)", True)

            For Each keyObject In keys
                Dim activityKey As Long = u.OverrideBlank(keyObject, 0L)
                If activityKey > 0 Then
                    db.RemoveParameters()
                    db.ExecNonQuery(CommandType.Text, "INSERT #ActivityKeys (ActivityKey) VALUES (" & activityKey & ")", True)
                End If
            Next

            db.RemoveParameters()
            db.AddParameter("@CompanyKey", companyKey)
            db.AddParameter("@UserKey", userKey)
            db.AddParameter("@VisibleToClient", visibleToClient())
            Dim dt As DataTable = db.ExecuteDataTable("sptConversationGetPrint")

            db.AutoCloseConnection = True

            u.TableToLocalTime(dt, "DateAdded", timeZoneIndex)
            u.TableToLocalTime(dt, "DateUpdated", timeZoneIndex)
            addTable(dt, "printRows")

            Return setResponse()
        End Function

        ''' <summary>
        ''' Subscribes the caller to an activity's diary updates, or unsubscribes when
        ''' Unsubscribe=1. A key below 1 returns success without any change.
        ''' </summary>
        Public Function subscribe(request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim activityKey As Long = u.OverrideBlank(parms("ActivityKey"), 0L)
            If activityKey < 1 Then Return setResponse()
            If Not checkAccess("tActivity", activityKey) Then Return setResponseAccessDenied()

            db.RemoveParameters()
            db.AddParameter("@ActivityKey", activityKey)
            db.AddParameter("@UserKey", userKey)
            db.AddParameter("@Unsubscribe", u.OverrideBlank(parms("Unsubscribe"), 0L))
            db.ExecNonQuery("sptActivitySubscribeDiary")

            Return setResponse()
        End Function

        ''' <summary>
        ''' Adds or removes the conversation in the caller's favorites under FAVORITE_ACTION_ID.
        ''' Only IsFavorite=1 adds; any other value removes.
        ''' </summary>
        Public Function setFavorite(request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim activityKey As Long = u.OverrideBlank(parms("ActivityKey"), 0L)
            If Not checkAccess("tActivity", activityKey) Then Return setResponseAccessDenied()

            If u.OverrideBlank(parms("IsFavorite"), 0L) = 1 Then
                db.RemoveParameters()
                db.AddParameter("@CompanyKey", companyKey)
                db.AddParameter("@UserKey", userKey)
                db.AddParameter("@ActionID", FAVORITE_ACTION_ID)
                ' The activity key is stored as text in ActionKey, so insert and delete must both
                ' pass it through ToString.
                db.AddParameter("@ActionKey", activityKey.ToString)
                db.AddParameter("@DisplayOrder", 0L)
                ' The subject posted by the client becomes the favorite's display name. It is not
                ' read from the stored activity.
                db.AddParameter("@ActionName", u.DBValue(u.OverrideBlank(parms("Subject"))))
                db.ExecNonQuery("sptAppFavoriteInsert")
            Else
                db.RemoveParameters()
                db.AddParameter("@UserKey", userKey)
                db.AddParameter("@ActionID", FAVORITE_ACTION_ID)
                db.AddParameter("@ActionKey", activityKey.ToString)
                db.ExecNonQuery("sptAppFavoriteDelete")
            End If

            Return setResponse()
        End Function

#Region "Private methods"
        ''' <summary>
        ''' Client/vendor logins always get 1 and staff get 0. The read methods use this so a client
        ''' login never requests staff-only rows by passing a parameter.
        ''' </summary>
        Private Function visibleToClient() As Integer
            Return IIf(isClientVendorLogin, 1, 0)
        End Function

        ''' <summary>
        ''' When saving, client/vendor logins always write 1. Staff write the posted
        ''' VisibleToClient, which defaults to 0.
        ''' </summary>
        Private Function postedVisibleToClient() As Integer
            Return IIf(isClientVendorLogin, 1, u.OverrideBlank(parms("VisibleToClient"), 0L))
        End Function

        ''' <summary>
        ''' Returns False at the first positive key the caller cannot access. Keys of 0 or below are
        ''' ignored, and an empty list returns True.
        ''' </summary>
        Private Function checkActivityKeys(keys() As Object) As Boolean
            For Each keyObject In keys
                Dim activityKey As Long = u.OverrideBlank(keyObject, 0L)
                If activityKey > 0 AndAlso Not checkAccess("tActivity", activityKey) Then Return False
            Next
            Return True
        End Function

        ''' <summary>
        ''' Blank or unparseable ActivityDate yields Nothing and falls back to today. A value with a
        ''' time of day is cut to midnight of that day.
        ''' </summary>
        Private Function activityDateParm() As Date
            Dim activityDate As Date = u.ParseStringToDate(u.OverrideBlank(parms("ActivityDate"), ""))
            Return IIf(activityDate = Nothing, Date.Today, activityDate.Date)
        End Function

        ''' <summary>
        ''' Replaces a message's recipients with the users and leads listed in currentEmails,
        ''' passing them to sptConversationSetRecipients through #CurrentUserKeys on the caller's
        ''' open connection.
        ''' </summary>
        Private Sub setRecipients(activityKey As Long, Optional originalUser As Integer = 0)
            Dim currentEmails() As Object = parms("currentEmails")
            ' When currentEmails is absent, recipients are left as they are. An empty array still
            ' runs the procedure with an empty table.
            If currentEmails Is Nothing Then Return

            ' The caller's AutoCloseConnection is saved and restored, so calling this inside
            ' create or update does not close their open connection early.
            Dim closeConnection As Boolean = db.AutoCloseConnection
            db.AutoCloseConnection = False

            db.RemoveParameters()
            db.ExecNonQuery(CommandType.Text, "CREATE TABLE #CurrentUserKeys (UserKey int NULL, UserLeadKey int NULL)", True)
            ' Entries with neither a positive UserKey nor a positive UserLeadKey are skipped. A
            ' row may carry both keys, and a missing key is written as 0.
            For Each cm As ASObject In currentEmails
                Dim currentUserKey As Long = u.OverrideBlank(cm("UserKey"), 0L)
                Dim currentUserLeadKey As Long = u.OverrideBlank(cm("UserLeadKey"), 0L)
                If currentUserKey > 0 OrElse currentUserLeadKey > 0 Then
                    db.RemoveParameters()
                    db.ExecNonQuery(CommandType.Text, "INSERT #CurrentUserKeys (UserKey, UserLeadKey) VALUES (" &
                        currentUserKey & ", " & currentUserLeadKey & ")", True)
                End If
            Next

            db.RemoveParameters()
            db.AddParameter("@CompanyKey", companyKey)
            db.AddParameter("@ActivityKey", activityKey)
            db.AddParameter("@OriginalUser", originalUser)
            db.ExecNonQuery("sptConversationSetRecipients")

            db.RemoveParameters()
            ' The table is dropped explicitly because the connection may stay open for later calls
            ' that create the same table name.
            db.ExecNonQuery(CommandType.Text, "DROP TABLE #CurrentUserKeys", True)

            db.AutoCloseConnection = closeConnection
        End Sub

        ''' <summary>
        ''' Adds one link from an activity to an entity. Calls with a key below 1 or no entity name
        ''' are ignored, so callers can pass optional keys without checking them.
        ''' </summary>
        Private Sub addLink(activityKey As Long, entity As String, entityKey As Long)
            If entityKey < 1 OrElse entity Is Nothing OrElse entity.Length = 0 Then Return

            db.RemoveParameters()
            db.AddParameter("@ActivityKey", activityKey)
            db.AddParameter("@Entity", entity)
            db.AddParameter("@EntityKey", entityKey)
            db.AddParameter("@Action", "insert")
            db.ExecNonQuery("sptActivityLinkUpdate")
        End Sub

        ''' <summary>
        ''' Checks the caller's access to each link posted in Links that is not already on the root
        ''' activity. Returns True when Links is absent, and False at the first failed check.
        ''' </summary>
        Private Function checkNewLinks(rootActivityKey As Long) As Boolean
            Dim links() As Object = parms("Links")
            If links Is Nothing Then Return True

            db.RemoveParameters()
            db.AddParameter("@ActivityKey", rootActivityKey)
            Dim dtExisting As DataTable = db.ExecuteDataTable("sptActivityGetLinks")

            For Each o In links
                Dim link As ASObject = CType(o, ASObject)
                Dim entity As String = mapEntity(u.OverrideBlank(link("Entity"), ""))
                Dim entityKey As Long = u.OverrideBlank(link("EntityKey"), 0L)
                ' Don't check our inserting links if it was already there.
                If dtExisting IsNot Nothing AndAlso dtExisting.Select("Entity = '" & entity.Replace("'", "''") & "' AND EntityKey = " & entityKey).Length > 0 Then
                    Continue For
                End If
                Dim accessType As String = ""
                ' Only these six entity types are checked. Any other mapped entity, such as
                ' tCampaign or tUserLead, passes without an access check.
                Select Case entity
                    Case "tProject" : accessType = "tProject"
                    Case "tTask" : accessType = "tTask"
                    Case "tCompany" : accessType = "tCompany"
                    Case "tUser" : accessType = "tUser_Contact"
                    Case "tLead" : accessType = "tLead"
                    Case "tActivity" : accessType = "tActivity"
                End Select
                ' checkConnection also passes keys below 1, so a posted link with key 0 never
                ' fails here.
                If accessType.Length > 0 Then
                    If Not checkConnection(accessType, entityKey) Then
                        Return False
                    End If
                End If
            Next
            Return True
        End Function

        ''' <summary>
        ''' Sends the full posted link list for a thread root to sptConversationSetLinks through
        ''' #CurrentLinks. When Links is absent, nothing changes.
        ''' </summary>
        Private Sub setLinks(rootActivityKey As Long)
            Dim links() As Object = parms("Links")
            If links Is Nothing Then Return

            Dim closeConnection As Boolean = db.AutoCloseConnection
            db.AutoCloseConnection = False

            db.RemoveParameters()
            db.ExecNonQuery(CommandType.Text, "CREATE TABLE #CurrentLinks (Entity varchar(50) NOT NULL, EntityKey int NOT NULL, Seq int NOT NULL)", True)

            ' Seq numbers only the links that are kept. For example [project 5, blank entity, task
            ' 9] is inserted as (tProject,5,1) and (tTask,9,2).
            Dim seq As Integer = 0
            For Each o In links
                Dim link As ASObject = CType(o, ASObject)
                Dim entity As String = mapEntity(u.OverrideBlank(link("Entity"), ""))
                Dim entityKey As Long = u.OverrideBlank(link("EntityKey"), 0L)
                If entity.Length > 0 AndAlso entityKey > 0 Then
                    seq += 1
                    db.RemoveParameters()
                    db.AddParameter("@Entity", entity)
                    db.AddParameter("@EntityKey", entityKey)
                    db.AddParameter("@Seq", seq)
                    db.ExecNonQuery(CommandType.Text, "INSERT #CurrentLinks (Entity, EntityKey, Seq) VALUES (@Entity, @EntityKey, @Seq)", True)
                End If
            Next

            db.RemoveParameters()
            db.AddParameter("@CompanyKey", companyKey)
            db.AddParameter("@UserKey", userKey)
            db.AddParameter("@RootActivityKey", rootActivityKey)
            db.ExecNonQuery("sptConversationSetLinks")

            db.RemoveParameters()
            db.ExecNonQuery(CommandType.Text, "DROP TABLE #CurrentLinks", True)

            db.AutoCloseConnection = closeConnection
        End Sub

        ''' <summary>
        ''' Client logins may reach every access type through these checks except tActivity, where
        ''' the client flag passed to checkAccess is False.
        ''' </summary>
        Private Function allowClientFor(accessType As String) As Boolean
            Select Case accessType
                Case "tActivity"
                    Return False
                Case Else
                    Return True
            End Select
        End Function

        ''' <summary>
        ''' Key 0 or below means "not supplied" and passes. Otherwise full access to the entity is
        ''' required, with client access allowed per allowClientFor.
        ''' </summary>
        Private Function checkConnection(accessType As String, entityKey As Long) As Boolean
            Return entityKey < 1 OrElse checkAccess(accessType, entityKey, "", True, False, allowClientFor(accessType))
        End Function

        ''' <summary>
        ''' Turns the short names the client may send into table names. Blank stays blank, and an
        ''' unknown name is returned unchanged.
        ''' </summary>
        Private Function mapEntity(entity As String) As String
            If entity.Length = 0 Then Return ""
            ' A name already in table form, "t" followed by an uppercase letter as in "tProject",
            ' is returned as is. "tx" fails the uppercase test and is treated as a short name.
            If entity.StartsWith("t") AndAlso entity.Length > 1 AndAlso Char.IsUpper(entity(1)) Then Return entity

            Select Case entity.ToLower
                Case "project" : Return "tProject"
                Case "task" : Return "tTask"
                Case "campaign" : Return "tCampaign"
                ' Vendors, clients and companies all map to tCompany. Leads map to tUserLead while
                ' opportunities map to tLead.
                Case "vendor", "client", "company" : Return "tCompany"
                Case "contact" : Return "tUser"
                Case "lead" : Return "tUserLead"
                Case "opportunity" : Return "tLead"
                Case "invoice" : Return "tInvoice"
                Case "voucher" : Return "tVoucher"
            End Select

            Return entity
        End Function

        ''' <summary>
        ''' Supplies defaults for a new project conversation: the project's client and the client's
        ''' active primary contact, plus the project's active diary subscribers.
        ''' </summary>
        Public Function getProjectDefaults(request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim projectKey As Long = u.OverrideBlank(parms("ProjectKey"), 0L)
            ' A missing or non-positive project key is answered with access denied, not with empty
            ' defaults.
            If projectKey <= 0 OrElse Not checkAccess("tProject", projectKey, "", True, False, True) Then Return setResponseAccessDenied()

            db.RemoveParameters()
            db.AddParameter("@CompanyKey", companyKey)
            db.AddParameter("@ProjectKey", projectKey)
            ' Both joins are left joins limited to the caller's company. A project with no client,
            ' or a client with no active primary contact, still returns a row with nulls for those
            ' columns.
            Dim dr As DataRow = db.ExecuteDataRow(CommandType.Text, "select c.CompanyKey as ClientKey, c.CompanyName as ClientName, " &
                       "       pc.UserKey as PrimaryContactKey, pc.UserName as PrimaryContactName, pc.Email as PrimaryContactEmail " &
                       "from tProject p (nolock) " &
                       "left join tCompany c (nolock) on c.CompanyKey = p.ClientKey and c.OwnerCompanyKey = @CompanyKey " &
                       "left join vUserName pc (nolock) on pc.UserKey = c.PrimaryContact and pc.OwnerCompanyKey = @CompanyKey " &
                       "and pc.Active = 1 where p.ProjectKey = @ProjectKey and p.CompanyKey = @CompanyKey")
            Dim defaults As New ASObject
            ' When the project is not found in this company, "defaults" is an empty object.
            ' Otherwise null columns come back as 0 or "".
            If dr IsNot Nothing Then
                defaults("ClientKey") = u.OverrideBlank(dr("ClientKey"), 0L)
                defaults("ClientName") = u.OverrideBlank(dr("ClientName"), "")
                defaults("PrimaryContactKey") = u.OverrideBlank(dr("PrimaryContactKey"), 0L)
                defaults("PrimaryContactName") = u.OverrideBlank(dr("PrimaryContactName"), "")
                defaults("PrimaryContactEmail") = u.OverrideBlank(dr("PrimaryContactEmail"), "")
            End If
            data("defaults") = defaults

            ' Subscribers are copied into plain objects holding only key, name and email, then
            ' sent as an array.
            db.RemoveParameters()
            db.AddParameter("@ProjectKey", projectKey)
            db.AddParameter("@Type", "diary")
            db.AddParameter("@UserKey", userKey)
            db.AddParameter("@ActiveOnly", 1L)
            Dim subscribers As New ArrayList
            For Each sdr As DataRow In db.ExecuteDataTable("sptActivityGetSubscribers").Rows
                Dim subscriber As New ASObject
                subscriber("UserKey") = u.OverrideBlank(sdr("UserKey"), 0L)
                subscriber("UserName") = u.OverrideBlank(sdr("UserName"), "")
                subscriber("Email") = u.OverrideBlank(sdr("Email"), "")
                subscribers.Add(subscriber)
            Next
            data("subscribers") = subscribers.ToArray

            Return setResponse()
        End Function

        ''' <summary>
        ''' Media BO and IO entities are access-checked as purchase orders. Every other entity is
        ''' checked under its own name.
        ''' </summary>
        Private Function accessEntity(entity As String) As String
            If entity = "tMediaBO" Or entity = "tMediaIO" Then Return "tPurchaseOrder"
            Return entity
        End Function

        ''' <summary>
        ''' Replaces the RawSnippet column with a plain-text Snippet column. Tables without
        ''' RawSnippet, or no table at all, are left unchanged.
        ''' </summary>
        Private Sub buildSnippets(ByRef dt As DataTable)
            If dt Is Nothing OrElse Not dt.Columns.Contains("RawSnippet") Then Return
            ' The column is added before the loop so every row, including ones with empty text,
            ' gets a Snippet value ("" for null or empty RawSnippet).
            dt.Columns.Add("Snippet", GetType(String))
            For Each dr As DataRow In dt.Rows
                Dim rawSnippet As String = u.OverrideNull(dr("RawSnippet"), "")
                Dim snippet As String = ""
                If rawSnippet.Length > 0 Then
                    ' After StripHTML, each run of whitespace, including line breaks, becomes one
                    ' space. For example "Hi\n\n  there " becomes "Hi there". Text of 250
                    ' characters is then cut to 200.
                    snippet = Regex.Replace(u.StripHTML(rawSnippet), "\s+", " ").Trim
                    If snippet.Length > SNIPPET_LENGTH Then snippet = snippet.Substring(0, SNIPPET_LENGTH)
                End If
                dr("Snippet") = snippet
            Next
            ' The raw column is removed only after every row has its snippet.
            dt.Columns.Remove("RawSnippet")
        End Sub
        ''' <summary>
        ''' Adds a ThumbnailPath to each attachment row, built from its Path under "attachments/",
        ''' its FileName and size "140".
        ''' </summary>
        Private Function addThumbnails(dt As DataTable) As DataTable
            ' An empty table is returned without the ThumbnailPath column, so clients cannot rely
            ' on that column when there are no attachments.
            If dt Is Nothing OrElse dt.Rows.Count = 0 Then Return dt
            dt.Columns.Add("ThumbnailPath", GetType(String))
            For Each dr As DataRow In dt.Rows
                dr("ThumbnailPath") = WJAPP.Framework.CommonObjects.WebDAVUtils.getThumbnailURL("attachments/" & u.OverrideNull(dr("Path"), ""), u.OverrideNull(dr("FileName"), ""), "140", userKey, companyKey)
            Next
            Return dt
        End Function
        ''' <summary>
        ''' Sends change notifications after a write. Non-diary activities notify on the activity
        ''' itself. Diary threads notify the project, when there is one, and every campaign linked
        ''' to the parent thread.
        ''' </summary>
        Private Sub sendReplyNotification(activityKey As Long, parentActivityKey As Long, activityEntity As String, projectKey As Long)
            ' The Diary branch uses the parent key because project and campaign notifications are
            ' about the thread, not the single reply.
            If activityEntity <> "Diary" Then
                ActivityBase.activityUpdatedRTN(companyKey, userKey, activityKey)
            Else
                If projectKey > 0 Then ActivityBase.diaryUpdatedRTN(companyKey, userKey, parentActivityKey, "tProject", projectKey)
                db.RemoveParameters()
                db.AddParameter("@ActivityKey", parentActivityKey)
                ' Links are read from the parent activity, so a reply notifies the campaigns
                ' linked to its thread root.
                Dim dtLinks As DataTable = db.ExecuteDataTable("sptActivityLinkGetList")
                If dtLinks Is Nothing Then Return
                For Each dr As DataRow In dtLinks.Rows
                    If u.OverrideNull(dr("Entity"), "") = "tCampaign" Then
                        ActivityBase.diaryUpdatedRTN(companyKey, userKey, parentActivityKey, "tCampaign", u.OverrideNull(dr("EntityKey"), 0L))
                    End If
                Next
            End If
        End Sub
#End Region

    End Class
End Namespace
