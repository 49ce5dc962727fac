' Serves a retainer diary: conversation threads whose activities are linked to a retainer, for a
' client that calls the public request functions with ASObject parameters. Each request function
' starts with initRequest, reads its inputs from parms, runs stored procedures through the shared
' d helper, fills data or response, and ends with setResponse. The loading functions (loadNewPost,
' loadThread, getDetails, initReply) build form defaults from the retainer row that sptRetainerGet
' returns. The saving functions (update, updateReply, addEmails) write the activity first and then
' its links and email recipients. d is reused by every query, so each query first clears its
' parameters with RemoveParameters.
Imports System.Data.SqlClient
Imports GALTEVIO.Framework.Utilities
Imports GALTEVIO.Framework.Functions
Imports GALTEVIO.Framework.Constants
Imports com.TheSilentGroup.Fluorine

Imports GALTEVIO.Framework
Imports System.IO
Imports System.Web
Imports System.Web.Script.Serialization

Imports MELVOTRO
Imports WJAPP.Framework

Namespace WJAPP.Modules.Billing

''' <summary>
''' Diary request handlers built on ActivityCore; d, u, f, parms, data, response, userKey and
''' companyKey are used throughout but are not declared in this class.
''' </summary>
Public Class Diary
    Inherits Framework.CommonObjects.ActivityCore

    ''' <summary>
    ''' Options string read by loadServerOptions; when it is non-empty, it is turned into a
    ''' WebDAVServerOptions instead of the company's settings being looked up. It starts empty.
    ''' </summary>
    Private webDAVServerOptions As String = ""
    ''' <summary>
    ''' WebDAV helper that uploadComplete creates through getWebDAV and uses to rename files.
    ''' </summary>
    Private wd As WebDAV
    ''' <summary>
    ''' Read by getWebDAV to choose the project-scoped WebDAV constructor; update declares its own
    ''' local projectKey and does not set this field.
    ''' </summary>
    Dim projectKey As Long = 0

    Public Function loadNewPost(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then Return MyBase.response

        ' Setup data and WebDAV settings are added only when MyBase.loaded("loaded") is False, so
        ' repeat calls skip them.
        If Not MyBase.loaded("loaded") Then
            MyBase.packageSetup(data, "", "", "", "activitySettings", "")
            WebDAVUtils.initWebdav(companyKey, userKey, data, 0)
        End If

        ' A blank or missing retainerKey becomes 0.
        Dim retainerKey As Long = u.OverrideBlank(parms("retainerKey"), 0, "")

        d.RemoveParameters(False)
        d.AddParameter("@RetainerKey", u.OverrideBlank(parms("retainerKey"), 0, ""), 0, 0)
        ' The retainer row supplies the client, contact and GL company defaults; dr is read
        ' directly below, so the key must match a retainer.
        Dim dr As DataRow = d.ExecuteDataRow(CommandType.StoredProcedure, "sptRetainerGet")

        ' Defaults for a new post: not visible to the client, not private, medium priority, no
        ' reminder, and already completed by the current user. ClientName joins the customer ID
        ' and company name, e.g. "C01 - Client Co".
        Dim activity As New ASObject
        activity("RetainerKey") = retainerKey
        activity("RetainerID") = u.OverrideNull(dr("RetainerID"), "")
        activity("Title") = u.OverrideNull(dr("Title"), "")
        activity("ClientName") = u.OverrideNull(dr("CustomerID"), "") & " - " & u.OverrideNull(dr("CompanyName"), "")
        activity("ContactCompanyKey") = u.OverrideNull(dr("ClientKey"), 0)
        activity("ContactKey") = u.OverrideNull(dr("ContactKey"), 0)
        activity("GLCompanyKey") = u.OverrideNull(dr("GLCompanyKey"), 0)
        activity("VisibleToClient") = 0
        activity("Private") = 0
        activity("Priority") = "2-Medium"
        activity("ReminderMinutes") = 0
        activity("OriginatorUserKey") = userKey
        activity("ActivityDate") = Now.ToUniversalTime
        activity("DateCompleted") = Now
        activity("Completed") = 1

        data("retainer") = activity

        Dim cf As New CFManager()
        ' Custom field key 0 loads the company's activity field set with no saved values.
        activity("CF") = cf.loadCF(cf.getFieldSetKey(ACTIVITY_ENTITY_ACTIVITY, companyKey, 0), 0, False, userKey, "", False, 0)


        Dim emailQuery As String
        d.AutoCloseConnection = False
        ' Projects under this retainer; the diary subscribers of each project are merged below.
        emailQuery = "select ProjectKey from tProject (nolock) where RetainerKey = " & retainerKey

        ' Keyed by the UserKey string, so a user subscribed to several projects appears once and
        ' the first row seen is kept; e.g. user 15 on projects 3 and 8 yields one entry, taken
        ' from project 3's rows.
        Dim emailToList As New ASObject 'hashtable
        d.RemoveParameters(False)
        For Each row In d.ExecuteDataView(CommandType.Text, emailQuery)
            d.RemoveParameters(False)
            d.AddParameter("@ProjectKey", u.OverrideBlank(row("projectKey"), 0, ""), 0, 0)
            d.AddParameter("@Type", "diary", 0, 0)
            d.AddParameter("@UserKey", userKey, 0, 0)
            d.AddParameter("@ActiveOnly", 1, 0, 0)

            ' Active diary subscribers of one project, converted to ASObjects by
            ' getArrayFromDataTable.
            Dim dtResults As DataTable = d.ExecuteDataTable("sptActivityGetSubscribers")
            Dim addresses As Array = MyBase.getArrayFromDataTable(dtResults, False)

            For index As Integer = 0 To addresses.Length - 1
                If emailToList(addresses(index)("UserKey").ToString()) Is Nothing Then
                    emailToList(addresses(index)("UserKey").ToString()) = addresses(index)
                End If
            Next
        Next

        ' The hashtable values are copied into an ArrayList so the client gets a plain list; the
        ' order follows the hashtable, not the project order.
        Dim rowList As New ArrayList
        For Each de As DictionaryEntry In emailToList
            rowList.Add(de.Value)
        Next
        data.Add("emails", rowList)

        Return setResponse()

    End Function


    Public Function getConversations(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then Return MyBase.response

        Dim retainerKey As Long = u.OverrideBlank(parms("retainerKey"), 0, "")
        Dim max As Integer = u.OverrideBlank(parms("max"), 1, "")

        Dim userList As New ArrayList

        Dim userRow = f.GetUserRow(userKey)

        ' Diary query for the retainer entity with @RootOnly 1 and the current user as
        ' @SubscribedUserKey, returning thread-starting posts.
        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", companyKey, 0, 0)
        d.AddParameter("@Entity", "tRetainer", 0, 0)
        d.AddParameter("@EntityKey", retainerKey, 0, 0)

        d.AddParameter("@StartDate", SqlDbType.SmallDateTime, DBNull.Value)
        d.AddParameter("@EndDate", SqlDbType.SmallDateTime, DBNull.Value)
        d.AddParameter("@VisibleToClient", SqlDbType.TinyInt, 0)
        d.AddParameter("@UserKey", DBNull.Value, 0, 0)
        d.AddParameter("@SubscribedUserKey", userKey, 0, 0)
        d.AddParameter("@ActivityKey", DBNull.Value, 0, 0)
        d.AddParameter("@RootOnly", 1, 0, 0)
        d.AddParameter("@Max", 1, 0, 0)
        d.AddParameter("@ProjectDiary", 0, 0, 0)
        d.AddParameter("@IncludeActivities", 0, 0, 0)

        Dim dt As DataTable = d.ExecuteDataTable("sptActivityGetDiary")
        ' Stored times are shifted to the time zone in the current user's row before they are
        ' sent.
        u.TableToLocalTime(dt, "DateUpdated", userRow("TimeZone"), 0, Nothing)
        u.TableToLocalTime(dt, "DateAdded", userRow("TimeZone"), 0, Nothing)
        u.TableToLocalTime(dt, "ThreadSort", userRow("TimeZone"), 0, Nothing)

        MyBase.addTable(dt, "diary", "")

        Return setResponse()

    End Function

    Public Function loadThread(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then Return MyBase.response

        Dim activityKey As Long = u.OverrideBlank(parms("ActivityKey"), 0, "")
        Dim retainerKey As Long = u.OverrideBlank(parms("retainerKey"), 0, "")

        'need the client info
        d.RemoveParameters(False)
        d.AddParameter("@RetainerKey", u.OverrideBlank(parms("retainerKey"), 0, ""), 0, 0)
        Dim dr As DataRow = d.ExecuteDataRow(CommandType.StoredProcedure, "sptRetainerGet")

        ' Same default activity as loadNewPost, returned as data("retainer").
        Dim activity As New ASObject
        activity("RetainerKey") = retainerKey
        activity("RetainerID") = u.OverrideNull(dr("RetainerID"), "")
        activity("Title") = u.OverrideNull(dr("Title"), "")
        activity("ClientName") = u.OverrideNull(dr("CustomerID"), "") & " - " & u.OverrideNull(dr("CompanyName"), "")
        activity("ContactCompanyKey") = u.OverrideNull(dr("ClientKey"), 0)
        activity("ContactKey") = u.OverrideNull(dr("ContactKey"), 0)
        activity("GLCompanyKey") = u.OverrideNull(dr("GLCompanyKey"), 0)
        activity("VisibleToClient") = 0
        activity("Private") = 0
        activity("Priority") = "2-Medium"
        activity("ReminderMinutes") = 0
        activity("OriginatorUserKey") = userKey
        activity("ActivityDate") = Now.ToUniversalTime
        activity("DateCompleted") = Now
        activity("Completed") = 1

        data("retainer") = activity

        ' Access is checked on the retainer, not on the activity key.
        If Not MyBase.checkAccess("tRetainer", retainerKey, "", True, False, False, "") Then Return MyBase.setResponseAccessDenied()

        If Not MyBase.loaded("loaded") Then
            ' Requests the permission codes for notes, for editing other users' diary posts and
            ' for deleting activities.
            MyBase.packageSetup(data, "", "prjnotes,prjnotesedit,prjEditOthersDiary,deleteActivities", "", "", "")
            WebDAVUtils.initWebdav(companyKey, userKey, data, 0)
        End If

        Dim attachments As New ArrayList

        Dim userRow = f.GetUserRow(userKey)

        ' Same diary query as getConversations, but with @ActivityKey set and @RootOnly 0, so the
        ' rows are the posts of one thread.
        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", companyKey, 0, 0)
        d.AddParameter("@Entity", "tRetainer", 0, 0)
        d.AddParameter("@EntityKey", retainerKey, 0, 0)

        d.AddParameter("@StartDate", SqlDbType.SmallDateTime, DBNull.Value)
        d.AddParameter("@EndDate", SqlDbType.SmallDateTime, DBNull.Value)
        d.AddParameter("@VisibleToClient", SqlDbType.TinyInt, 0)
        d.AddParameter("@UserKey", DBNull.Value, 0, 0)
        d.AddParameter("@SubscribedUserKey", userKey, 0, 0)
        d.AddParameter("@ActivityKey", activityKey, 0, 0)
        d.AddParameter("@RootOnly", 0, 0, 0)
        d.AddParameter("@Max", 1, 0, 0)
        d.AddParameter("@ProjectDiary", 0, 0, 0)
        d.AddParameter("@IncludeActivities", 0, 0, 0)

        Dim dsActivities As DataSet = d.ExecuteDataset("sptActivityGetDiary")
        Dim desktop As New Framework.Desktop

        ' Two computed columns, filled per row below.
        dsActivities.Tables(0).Columns.Add("EmailRecipients", GetType(System.String))
        dsActivities.Tables(0).Columns.Add("CurrentReplyList", GetType(System.String))

        For Each dr2 As DataRow In dsActivities.Tables(0).Rows

            u.RowToLocalTime(dr2, "DateUpdated", userRow("TimeZone"))

            'lets determine email recipients
            d.RemoveParameters(False)
            d.AddParameter("ActivityKey", dr2("ActivityKey"), 0, 0)
            ' Per post, Tables(1) of the detail result holds its recipients and Tables(2) its
            ' attachments.
            Dim dsUserList As DataSet = d.ExecuteDataset("sptActivityGetDetail")

            Dim dtEmailTo As New DataTable 'contains the to email
            dtEmailTo = dsUserList.Tables(1)
            ' A comma-joined name list, e.g. "Ann Lee, Bo Chan".
            Dim sEmailRecipientList As String = getUserNames(dtEmailTo)

            ' Older posts that sent notifications but stored no OriginalEmailsSent get the current
            ' recipient list; posts that already have a list, or whose SendNotification is not 1,
            ' keep theirs.
            If (u.OverrideBlank(dr2("OriginalEmailsSent"), "").Length = 0) And (u.OverrideBlank(dr2("SendNotification"), 0, "") = 1) Then 'backwards compatibility....
                dr2("OriginalEmailsSent") = sEmailRecipientList
            End If


            'lets determine current email recipients
            dr2.BeginEdit()
            dr2("EmailRecipients") = sEmailRecipientList
            ' Only the root post (ParentActivityKey 0) gets the recipient list as its
            ' CurrentReplyList; every reply gets an empty string.
            If dr2("ParentActivityKey") = 0 Then 'root activity
                dr2("CurrentReplyList") = sEmailRecipientList
            Else
                dr2("CurrentReplyList") = ""
            End If
            dr2.EndEdit()

            ' Opening a thread marks each unread post as read for the current user; a null IsRead
            ' counts as unread.
            If u.OverrideNull(dr2("IsRead"), 0) = 0 Then
                desktop.markRead("tActivity", dr2("ActivityKey"), userKey)
            End If

            ' Attachments from all posts go into one flat list, and each gets a thumbnail URL
            ' built from its path under attachments/ with size "200".
            For Each drAttachment As DataRow In dsUserList.Tables(2).Rows
                Dim row As ASObject = MyBase.getASObjectFromDataRow(drAttachment, False)
                row("preview") = WebDAVUtils.getThumbnailURL("attachments/" & row("Path"), row("FileName"), "200", userKey, companyKey, 0, "resource")
                attachments.Add(row)
            Next
        Next

        data.Add("attachments", attachments)
        data.Add("thread", dsActivities.Tables(0))
        Dim cf As New CFManager()
        ' Custom fields come from the first row only, and only when its CustomFieldKey is above 0;
        ' otherwise data has no CF entry.
        If dsActivities.Tables(0).Rows.Count > 0 Then
            Dim dr3 As DataRow = dsActivities.Tables(0).Rows(0)
            If u.OverrideNull(dr3("CustomFieldKey"), 0) > 0 Then
                data("CF") = cf.loadCF(cf.getFieldSetKey(ACTIVITY_ENTITY_ACTIVITY, companyKey, 0), dr3("CustomFieldKey"), False, userKey, "", False, 0)
            End If
        End If
        Return setResponse()
    End Function

    Public Function update(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then Return MyBase.response

        ' data holds the activity fields; emailTo holds the recipients, each an ASObject with a
        ' UserKey.
        Dim activity As ASObject = parms("data")
        Dim retainerKey As Long = u.OverrideBlank(activity("RetainerKey"), 0, "")
        Dim projectKey As Long = u.OverrideBlank(activity("ProjectKey"), 0, "")
        Dim taskKey As Long = u.OverrideBlank(activity("TaskKey"), 0, "")
        Dim contactCompanyKey As Long = u.OverrideBlank(activity("ContactCompanyKey"), 0, "")
        Dim contactKey As Long = u.OverrideBlank(activity("ContactKey"), 0, "")
        Dim emailTo As Array = parms("emailTo")

        Dim resendNotifications As Boolean = u.OverrideBlank(parms("resendNotifications"), False, "")

        Dim f As New GALTEVIO.Framework.Functions

        If Not MyBase.checkAccess("tRetainer", retainerKey, "", True, False, False, "") Then Return MyBase.setResponseAccessDenied()

        Dim s As String = ""

        Dim cf As New CFManager()
        ' Nothing is written unless the custom fields validate; on failure the response carries
        ' cf.errors instead.
        If cf.validate(activity("CF"), False) Then
            ' SQL Server temp tables last for one session, so #UserKeys created below must be on
            ' the same connection as sptActivityEmailUpdateFromDiary; AutoCloseConnection is set
            ' back to True after that call.
            d.AutoCloseConnection = False

            d.RemoveParameters(False)
            ' An ActivityKey of 0 is the new-post case, which is logged as added below.
            d.AddParameter("@ActivityKey", u.OverrideNull(activity("ActivityKey"), 0), 0, 0)
            d.AddParameter("@CompanyKey", companyKey, 0, 0)
            d.AddParameter("@UserKey", userKey, 0, 0)

            d.AddParameter("@ParentActivityKey", u.OverrideNull(activity("ParentActivityKey"), 0), 0, 0)
            d.AddParameter("@RootActivityKey", u.OverrideNull(activity("RootActivityKey"), 0), 0, 0)
            d.AddParameter("@Private", u.OverrideNull(activity("Private"), 0), 0, 0)
            d.AddParameter("@Type", u.DBValue(activity("Type")), 0, 0)
            d.AddParameter("@Priority", u.DBValue(activity("Priority")), 0, 0)
            d.AddParameter("@Subject", u.DBValue(activity("Subject")), 0, 0)
            d.AddParameter("@ContactCompanyKey", u.DBValue(activity("ContactCompanyKey"), 0), 0, 0)
            d.AddParameter("@ContactKey", u.DBValue(activity("ContactKey"), 0), 0, 0)

            d.AddParameter("@UserLeadKey", u.DBValue(activity("UserLeadKey"), 0), 0, 0)
            d.AddParameter("@LeadKey", u.DBValue(activity("LeadKey"), 0), 0, 0)
            d.AddParameter("@ProjectKey", u.DBValue(activity("ProjectKey"), 0), 0, 0)
            d.AddParameter("@TaskKey", u.DBValue(activity("TaskKey"), 0), 0, 0)
            d.AddParameter("@CMFolderKey", u.DBValue(activity("CMFolderKey"), 0), 0, 0)
            d.AddParameter("@StandardActivityKey", u.DBValue(activity("StandardActivityKey"), 0), 0, 0)
            d.AddParameter("@ActivityTypeKey", u.DBValue(activity("ActivityTypeKey"), 0), 0, 0)

            d.AddParameter("@AssignedUserKey", u.DBValue(activity("AssignedUserKey"), 0), 0, 0)
            d.AddParameter("@OriginatorUserKey", u.DBValue(activity("OriginatorUserKey"), 0), 0, 0)
            d.AddParameter("@VisibleToClient", u.OverrideBlank(activity("VisibleToClient"), 0, ""), 0, 0)

            d.AddParameter("@Outcome", u.OverrideNull(activity("Outcome"), 1), 0, 0)
            d.AddParameter("@ActivityDate", u.DBDateValue(activity("ActivityDate"), False), 0, 0)
            d.AddParameter("@StartTime", u.DBDateValue(activity("StartTime"), False), 0, 0)
            d.AddParameter("@EndTime", u.DBDateValue(activity("EndTime"), False), 0, 0)
            d.AddParameter("@ReminderMinutes", u.OverrideNull(activity("ReminderMinutes"), 0), 0, 0)
            d.AddParameter("@Completed", u.OverrideNull(activity("Completed"), 0), 0, 0)
            d.AddParameter("@DateCompleted", u.DBValue(activity("DateCompleted")), 0, 0)

            d.AddParameter("@Notes", u.DBValue(activity("Notes")), 0, 0)
            d.AddParameter("@ActivityEntity", ACTIVITY_ENTITY_DIARY, 0, 0)  'tags all activities created in MI with app diary

            d.AddParameter("@GLCompanyKey", u.DBValue(activity("GLCompanyKey"), 0), 0, 0)

            d.ExecNonQuery("sptActivityUpdate")
            ' The procedure's return value is used as the saved activity's key for both new and
            ' existing posts, and is sent back to the client.
            Dim activityKey As Long = d.ReturnValue
            response("ActivityKey") = activityKey

            If retainerKey > 0 Then
                addLink(activityKey, retainerKey, "tRetainer", False)
            End If

            ' Only new posts are logged; the test uses the incoming ActivityKey, not the returned
            ' one.
            If u.OverrideBlank(activity("ActivityKey"), 0, "") = 0 Then
                f.LogEvent(userKey, ACTIVITY_ENTITY_ACTIVITY, activityKey, "Activity Added", projectKey, "Conversation " & u.OverrideBlank(activity("Subject")) & " was added", u.OverrideBlank(activity("RetainerID"), ""), "", retainerKey)
            End If

            Dim desktop As New Framework.Desktop
            ' The author's own post is marked as read.
            desktop.markRead("tActivity", activityKey, userKey) 'mark read

            'need to add emails here
            s = "CREATE TABLE #UserKeys (UserKey int NULL, IsClient int NULL)"
            d.RemoveParameters(False)
            d.ExecNonQuery(CommandType.Text, s, True)

            For index As Integer = 0 To emailTo.Length - 1
                Dim user As ASObject = emailTo(index)

                ' This local userKey shadows the requester's key only inside the loop; cf.save and
                ' the notification code below see the requester's key again.
                Dim userKey As Long = u.OverrideBlank(user("UserKey"), 0, "")

                If userKey > 0 Then
                    s = "INSERT #UserKeys (UserKey) VALUES (" & userKey & ")"
                    d.ExecNonQuery(CommandType.Text, s, True)
                End If
            Next

            d.RemoveParameters(False)
            d.AddParameter("@ActivityKey", activityKey, 0, 0)
            d.ExecNonQuery("sptActivityEmailUpdateFromDiary")
            d.AutoCloseConnection = True

            cf.save(activity("CF"), ACTIVITY_ENTITY_ACTIVITY, activityKey, userKey)

            ' Company and contact links pass updateEntity False, so updateEntityLatest does not
            ' run for them.
            If contactCompanyKey > 0 Then
                addLink(activityKey, contactCompanyKey, "tCompany", False)
            End If
            If contactKey > 0 Then
                addLink(activityKey, contactKey, "tUser", False)
            End If

            If resendNotifications Then
                ' When the client asks to resend, a separate ActivityCore given this request's
                ' user and company sends the "update" notification.
                Dim cwCore As New Framework.CommonObjects.ActivityCore
                cwCore.userKey = userKey
                cwCore.companyKey = companyKey
                cwCore.sendEmailNotification(u.OverrideNull(activityKey, 0), "update", "", Nothing, False, "", Nothing)
            End If
        Else
            response("errors") = cf.errors.ToArray()
        End If

        Return setResponse()
    End Function
    ''' <summary>
    ''' Inserts one link from the activity to an entity of any type; despite its name, userKey is
    ''' the linked entity's key (retainer, company or user). When updateEntity is True, it also
    ''' refreshes that key's latest-activity pointers, always as a "tUser" entity.
    ''' </summary>
    Private Sub addLink(ByVal activityKey As Long, ByVal userKey As Long, Optional ByVal entity As String = "tUser", Optional ByVal updateEntity As Boolean = True)
        d.RemoveParameters(False)
        d.AddParameter("@ActivityKey", activityKey, 0, 0)
        d.AddParameter("@Entity", entity, 0, 0)
        d.AddParameter("@EntityKey", userKey, 0, 0)
        d.AddParameter("@Action", "insert", 0, 0)
        d.ExecNonQuery("sptActivityLinkUpdate")

        If updateEntity Then updateEntityLatest(userKey)
    End Sub
    ''' <summary>
    ''' nextKey becomes the open activity with the earliest non-null ActivityDate, and lastKey the
    ''' activity with the latest DateCompleted among all rows. E.g. open activities dated day 3 and
    ''' day 1 plus one with no date give the key of day 1; an ascending DataView sort puts null
    ''' dates first, which is why the loop skips DBNull.
    ''' </summary>
    Private Sub updateEntityLatest(ByVal entityKey As Long)
        Dim nextKey As Long = 0
        Dim lastKey As Long = 0
        d.RemoveParameters(False)
        d.AddParameter("@Entity", "tUser", 0, 0)
        d.AddParameter("@EntityKey", entityKey, 0, 0)
        Dim dv As DataView = d.ExecuteDataView("sptActivityGetAllForEntity")

        dv.Sort = "ActivityDate"
        dv.RowFilter = "ISNULL(Completed, 0) = 0" 'only open activities...
        For Each row As DataRowView In dv
            If Not IsDBNull(row("ActivityDate")) Then
                nextKey = row("ActivityKey")
                Exit For
            End If
        Next

        ' The filter is cleared so completed activities count for lastKey; with the DESC sort,
        ' rows without a DateCompleted come last.
        dv.RowFilter = "" 'ok, now what about the last activity?
        dv.Sort = "DateCompleted DESC"
        If dv.Count > 0 Then lastKey = dv(0)("ActivityKey")

        d.RemoveParameters(False)
        d.AddParameter("@Entity", "tUser", 0, 0)
        d.AddParameter("@EntityKey", entityKey, 0, 0)
        ' Both keys stay 0 when no row qualified.
        d.AddParameter("@NextKey", u.DBValue(nextKey, 0), 0, 0)
        d.AddParameter("@LastKey", u.DBValue(lastKey, 0), 0, 0)
        d.ExecNonQuery("sptActivityUpdateLatest")

    End Sub
    Public Function getDetails(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then Return MyBase.response

        ' Access is checked on the activity itself.
        If Not MyBase.checkAccess("tActivity", u.OverrideBlank(parms("ActivityKey"), 0, ""), "", True, False, False, "") Then Return MyBase.setResponseAccessDenied()

        If Not MyBase.loaded("loaded") Then
            MyBase.packageSetup(data, "", "prjnotes,prjnotesedit,prjEditOthersDiary,deleteActivities", "", "activitySettings", "")
            WebDAVUtils.initWebdav(companyKey, userKey, data, 0)
        End If

        Dim rootActivityKey As Long = 0, activityKey As Long = u.OverrideBlank(parms("ActivityKey"), 0, "")

        Dim activityRow As DataRow = Nothing

        d.RemoveParameters(False)
        d.AddParameter("@ActivityKey", u.OverrideBlank(parms("ActivityKey"), 0, ""), 0, 0)
        d.AddParameter("@ProjectKey", DBNull.Value, 0, 0)
        d.AddParameter("@UserKey", userKey, 0, 0)

        ' Result tables: 0 is the activity row, 1 its attachments, 2 its email recipients, 4 its
        ' files.
        Dim ds As DataSet = d.ExecuteDataset("sptActivityGetDiaryDetail")

        If Not ds Is Nothing Then
            ' An exception while reading table 0 is swallowed and leaves activityRow Nothing, so
            ' the call returns only the setup data.
            Try
                If ds.Tables(0).Rows.Count > 0 Then
                    activityRow = ds.Tables(0).Rows(0)
                    rootActivityKey = u.OverrideNull(activityRow("RootActivityKey"), 0)
                End If
            Catch ex As Exception
                'ok, even if project has been deleted...
            End Try

            If activityRow Is Nothing Then Return setResponse()

            Dim activity As ASObject = u.getASObjectFromDataRow(activityRow, False)
            ' RetainerKey is not read from the row; it echoes the request's retainerKey, or 0 if
            ' absent.
            activity("RetainerKey") = u.OverrideBlank(parms("retainerKey"), 0, "")

            data.Add("activity", activity)

            MyBase.addTable(ds.Tables(1), "attachments", "")
            MyBase.addTable(ds.Tables(2), "emailTo", "")
            MyBase.addTable(ds.Tables(4), "files", "")

            Dim cf As New CFManager()
            ' The row's CustomFieldKey selects the saved values; a key of 0 gives empty fields.
            data("activity")("CF") = cf.loadCF(cf.getFieldSetKey(ACTIVITY_ENTITY_ACTIVITY, companyKey, 0), u.OverrideNull(activityRow("CustomFieldKey"), 0), False, userKey, "", False, 0)
        End If

        Return setResponse()
    End Function

    Public Function initReply(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then Return MyBase.response

        If Not MyBase.loaded("loaded") Then
            MyBase.packageSetup(data, "", "", "", "", "")
            WebDAVUtils.initWebdav(companyKey, userKey, data, 0)
        End If

        Dim activityKey As Long = u.OverrideBlank(parms("ActivityKey"), 0, "")
        Dim retainerKey As Long = u.OverrideBlank(parms("retainerKey"), 0, "")

        d.RemoveParameters(False)
        d.AddParameter("@ActivityKey", u.OverrideBlank(parms("ActivityKey"), 0, ""), 0, 0)
        ' Parent activity row; its key, subject and notes seed the reply below.
        Dim dr As DataRow = d.ExecuteDataRow("sptActivityGet")

        'need the client info
        d.RemoveParameters(False)
        d.AddParameter("@RetainerKey", retainerKey, 0, 0)
        Dim dr2 As DataRow = d.ExecuteDataRow(CommandType.StoredProcedure, "sptRetainerGet")

        Dim activity As New ASObject
        activity("RetainerKey") = retainerKey
        activity("RetainerID") = u.OverrideNull(dr2("RetainerID"), "")
        activity("Title") = u.OverrideNull(dr2("Title"), "")
        activity("ClientName") = u.OverrideNull(dr2("CustomerID"), "") & " - " & u.OverrideNull(dr2("CompanyName"), "")
        activity("ContactCompanyKey") = u.OverrideNull(dr2("ClientKey"), 0)
        activity("ContactKey") = u.OverrideNull(dr2("ContactKey"), 0)
        activity("GLCompanyKey") = u.OverrideNull(dr2("GLCompanyKey"), 0)
        activity("VisibleToClient") = 0
        activity("Private") = 0
        activity("Priority") = "2-Medium"
        activity("ReminderMinutes") = 0
        activity("OriginatorUserKey") = userKey
        activity("ActivityDate") = Now.ToUniversalTime
        activity("DateCompleted") = Now
        activity("Completed") = 1
        ' Same retainer defaults as a new post, plus the parent link, the parent's subject, and
        ' its notes as OriginalPost.
        activity("ParentActivityKey") = dr("ActivityKey")
        activity("Subject") = dr("Subject")
        activity("OriginalPost") = dr("Notes")
        data("reply") = activity

        d.RemoveParameters(False)
        ' The parent's current recipient list is returned as emails.
        d.AddParameter("@ActivityKey", dr("activityKey"), 0, 0)
        MyBase.addTable(d.ExecuteDataTable("sptActivityEmailGetList"), "emails", "")

        Return setResponse()
    End Function
    Public Function updateReply(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then Return MyBase.response

        Dim activity As ASObject = parms("data")
        Dim activityKey As Long = u.OverrideBlank(activity("ActivityKey"), 0, "")
        Dim retainerKey As Long = u.OverrideBlank(activity("RetainerKey"), 0, "")
        Dim parentRow As DataRow = Nothing

        d.RemoveParameters(False)
        d.AddParameter("@RetainerKey", retainerKey, 0, 0)
        ' The retainer row is used only for the RetainerID in the event log entry.
        Dim dr As DataRow = d.ExecuteDataRow(CommandType.StoredProcedure, "sptRetainerGet")

        Dim dbsession As New GALTEVIO.Framework.DBSession()
        dbsession.Load("user", userKey, False)

        If u.OverrideBlank(activity("ParentActivityKey"), 0, "") > 0 Then
            ' The parent row supplies the subject for the log entry and is fetched only when
            ' ParentActivityKey is above 0.
            parentRow = f.GetActivityRow(u.OverrideBlank(activity("ParentActivityKey"), 0, ""))
        End If

        ' Key 0 means a new reply: sptActivityReply creates it under the parent and returns its
        ' key. For an existing reply, sptActivityUpdateReply changes only its notes.
        If activityKey = 0 Then
            d.RemoveParameters(False)
            d.AddParameter("@ParentActivityKey", u.OverrideBlank(activity("ParentActivityKey"), 0, ""), 0, 0)
            d.AddParameter("@UserKey", userKey, 0, 0)
            d.AddParameter("@Notes", u.DBValue(activity("Notes")), 0, 0)
            d.ExecNonQuery("sptActivityReply")

            activityKey = d.ReturnValue

            ' A negative return means the parent was not found; the error is logged and returned,
            ' and no recipients are added.
            If activityKey < 0 Then
                u.logError("Error duing Conversation reply. Unable to find parent. ParentActivityKey = " & u.OverrideBlank(activity("ParentActivityKey"), 0, ""))
                MyBase.appendError("Error duing Conversation reply. Unable to find parent. ParentActivityKey = " & u.OverrideBlank(activity("ParentActivityKey"), 0, ""), "row", "", "")
                Return setResponse()
            End If
            f.LogEvent(userKey, ACTIVITY_ENTITY_ACTIVITY, activityKey, "Conversation Reply Added", 0, "Conversation Reply was added to conversation " & u.OverrideBlank(parentRow("Subject")), u.OverrideBlank(dr("RetainerID")), "", retainerKey)
        Else
            d.RemoveParameters(False)
            d.AddParameter("@ActivityKey", activityKey, 0, 0)
            d.AddParameter("@UserKey", userKey, 0, 0)
            d.AddParameter("@Notes", u.DBValue(activity("Notes")), 0, 0)
            d.ExecNonQuery("sptActivityUpdateReply")
        End If

        ' For both new and edited replies, recipients are added to the parent activity, not to the
        ' reply.
        Dim emailTo As Object() = parms("emails")
        For Each email In emailTo
            updateEmail(email, activity("ParentActivityKey"))
        Next

        response("ActivityKey") = activityKey
        Return setResponse()
    End Function

    ''' <summary>
    ''' Adds recipients to the given parent activity without saving a reply, the same way
    ''' updateReply ends.
    ''' </summary>
    Public Function addEmails(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then Return MyBase.response

        Dim emailTo As Object() = parms("emails")
        For Each email In emailTo
            updateEmail(email, parms("ParentActivityKey"))
        Next

        Return setResponse()
    End Function


    Public Function deleteThread(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then Return MyBase.response

        If Not MyBase.checkAccess("tActivity", u.OverrideBlank(parms("activityKey"), 0, ""), "", True, False, False, "") Then Return MyBase.setResponseAccessDenied()

        ' The inherited permission flags are set True after the access check on the given
        ' activity, before each thread member is deleted.
        canDeleteActivities = True
        canEditOtherActivities = True

        d.RemoveParameters(False)
        d.AddParameter("@ActivityKey", u.OverrideBlank(parms("activityKey"), 0, ""), 0, 0)
        ' Keys of every activity in the thread that contains the given one, deleted one by one;
        ' nothing is deleted when d.Populated is False.
        Dim dv As DataView = d.ExecuteDataView("sptActivityGetThreadKeys")

        If d.Populated Then
            Dim activityKey As Long
            For Each drow As DataRowView In dv
                activityKey = u.OverrideNull(drow("ActivityKey"), 0)
                deleteActivityByKey(activityKey, userKey, companyKey)
            Next
        End If
        Return setResponse()
    End Function

    ''' <summary>
    ''' Returns the client contacts for the request's ProjectKey as clientContacts.
    ''' </summary>
    Public Function getClient(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then Return MyBase.response

        Dim cf As New GALTEVIO.Framework.CustomFields
        Dim retainerKey As Long = 0
        Dim activityKey As Long = u.OverrideBlank(parms("ActivityKey"), 0, "")
        Dim ClientVendorLogin As Integer = u.OverrideBlank(parms("ClientVendorLogin"), 0, "")

        d.RemoveParameters(False)
        d.AddParameter("@ProjectKey", u.OverrideBlank(parms("ProjectKey"), 0, ""), 0, 0)
        MyBase.addTable(d.ExecuteDataTable("sptActivityGetDiaryClient"), "clientContacts", "")

        Return setResponse()
    End Function

    ''' <summary>
    ''' Joins the UserName column with ", "; Nothing or an empty table gives an empty string.
    ''' </summary>
    Public Shared Function getUserNames(ByRef dtEmailTo As DataTable) As String
        Dim s As String = ""
        Dim u As New GALTEVIO.Framework.Utilities
        If dtEmailTo Is Nothing Then Return s

        For Each r As DataRow In dtEmailTo.Rows
            ' The separator depends on s still being empty, so an empty or null first name leaves
            ' no leading comma: names null, "Bo", "Cy" give "Bo, Cy".
            If Len(s) = 0 Then
                s = u.OverrideNull(r("UserName"), "") 'name is concredenmt of first/last/middle
            Else
                s = s & ", " & u.OverrideNull(r("UserName"), "")
            End If
        Next

        Return s

    End Function

    ''' <summary>
    ''' Subscribes a user to the activity, or unsubscribes them when unsubscribe is non-zero; the
    ''' user defaults to the caller.
    ''' </summary>
    Public Function subscribeRetainerDiary(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then Return MyBase.response
        If Not checkAccess("tActivity", u.OverrideBlank(parms("activityKey"), 0, ""), "", True, False, True, "") Then Return setResponseAccessDenied()

        d.RemoveParameters(False)
        d.AddParameter("@ActivityKey", u.OverrideBlank(parms("activityKey"), 0, ""), 0, 0)
        d.AddParameter("@UserKey", u.OverrideBlank(parms("userKey"), userKey, ""), 0, 0)
        d.AddParameter("@Unsubscribe", u.OverrideBlank(parms("unsubscribe"), 0, ""), 0, 0)
        d.ExecNonQuery("sptActivitySubscribe")

        Return setResponse()
    End Function
    Public Function sendDiaryEmailNotification(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then Return setResponse()

        Dim activityKey As Long = u.OverrideNull(parms("ActivityKey"), 0)
        Dim Action As String = u.OverrideNull(parms("Action"), "update") 'insert, update, reply

        ' Sends the notification for the given activity through the inherited
        ' sendEmailNotification, with Action defaulting to "update".
        sendEmailNotification(activityKey, Action, "", Nothing, False, "", Nothing)

        Return setResponse()
    End Function

    ''' <summary>
    ''' Inserts one recipient, a user or a user lead, on the activity; both keys go through
    ''' u.DBValue, so either may be absent.
    ''' </summary>
    Private Sub updateEmail(ByVal email As Object, ByVal parentActivityKey As Long)
        d.RemoveParameters(False)
        d.AddParameter("@ActivityKey", parentActivityKey, 0, 0)
        d.AddParameter("@UserKey", u.DBValue(email("UserKey")), 0, 0)
        d.AddParameter("@UserLeadKey", u.DBValue(email("UserLeadKey")), 0, 0)
        d.AddParameter("@Action", "insert", 0, 0)
        d.AddParameter("@OriginalUser", 0, 0, 0) 'do not update original list
        d.ExecNonQuery("sptActivityEmailUpdate")
    End Sub

    Public Function uploadComplete(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then Return MyBase.response

        Dim server As WebDAVServerOptions = Me.loadServerOptions(0)
        wd = getWebDAV()

        For Each fi As ASObject In parms("uploadedFiles")
            ' A safe name is computed for each uploaded file under the server options.
            Dim newName As String = WebDAV.safeFileName(u.OverrideBlank(fi("name")), server)

            ' Renaming happens only when the server enforces safe names and the name changed; the
            ' stored file is addressed as attachments/ plus the path from pathEndsWith plus the
            ' URL-encoded original name.
            If server.useSafeFileName And u.OverrideBlank(fi("name")) <> newName Then
                wd.renameFile("attachments/" + wd.pathEndsWith(fi("Path"), False) + HttpUtility.UrlEncode(u.OverrideBlank(fi("name"))), parms("itemID"), newName, True)
            End If

        Next
        Return setResponse()

    End Function


    Private Function loadServerOptions(Optional ByVal projectKey As Long = 0) As WebDAVServerOptions
        ' A cached options string is used when set; otherwise the options are looked up by company
        ' and office.
        If webDAVServerOptions.Length > 0 Then Return New WebDAVServerOptions(webDAVServerOptions)

        Dim f As New GALTEVIO.Framework.Functions()

        Dim officeKey As Long = 0
        ' officeKey stays 0 when no project key is given or the project row is not found.
        If projectKey > 0 Then
            Dim drProject As DataRow = f.GetProjectRow(projectKey)
            If Not drProject Is Nothing Then
                officeKey = u.OverrideNull(drProject("OfficeKey"), 0)
            End If
        End If
        Return f.GetWebDAVServerOptions(companyKey, officeKey)
    End Function
    Private Function getWebDAV() As WebDAV
        ' The class-level projectKey chooses the project-scoped constructor; options are always
        ' loaded with project 0.
        If projectKey > 0 Then
            Return New WebDAV(userKey, companyKey, HttpContext.Current.Server, response, projectKey, loadServerOptions(0).optionsString, 0)
        Else
            Return New WebDAV(userKey, companyKey, HttpContext.Current.Server, response, loadServerOptions(0).optionsString)
        End If
    End Function

End Class

End Namespace
