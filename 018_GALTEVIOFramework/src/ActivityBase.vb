' Handles activity records (plain activities, diary conversations, to-dos and issues) for remote
' requests. getData loads an activity with its recipients, attachments and entity links, update
' saves it, and delete removes it when the user has the deleteActivities right. update calls
' updateActivity first because updateLinks and updateEmailTo read the saved key from
' data("ActivityKey"). After links change, updateEntityLatest recomputes each linked entity's next
' open and last completed activity. The shared methods send real-time notifications without a
' request, and sendEmailNotification builds one email page per distinct recipient payload and
' mails each eligible recipient.
Imports GALTEVIO.Framework.Converters
Imports com.TheSilentGroup.Fluorine
Imports System.Web
Imports System.Web.HttpServerUtility

''' <summary>
''' Subclasses can override update, delete and activityEntity; activityEntity only affects the
''' wording that getEmailSubject produces.
''' </summary>
Public Class ActivityBase
    Inherits RemoteObjectHandler
    ''' <summary>
    ''' Holds the request's activity object. update sets it from parms("activity") before calling
    ''' updateActivity, which reads it, so updateActivity depends on that assignment having happened
    ''' first.
    ''' </summary>
    Protected activity As ASObject
    ''' <summary>
    ''' These are the values stored in ActivityEntity. updateActivity defaults a blank entity to
    ''' Diary when a project is given and to Activity otherwise.
    ''' </summary>
    Public Const ACTIVITY_ENTITY_ACTIVITY As String = "Activity"
    Public Const ACTIVITY_ENTITY_DIARY As String = "Diary"
    Public Const ACTIVITY_ENTITY_TO_DO As String = "ToDo"
    Public Const ACTIVITY_ENTITY_TO_DO_COMPLETION_MSG As String = " (who has completed this To Do)"
    Public Const ACTIVITY_ENTITY_ISSUE As String = "Issue"

    ''' <summary>
    ''' Set from the deleteActivities user right on every delete call. When it is false, the
    ''' activity is left untouched and the client gets deleted = False.
    ''' </summary>
    Public canDeleteActivities As Boolean
    'variables set via rights
    Public canEditOtherActivities As Boolean

    ''' <summary>
    ''' Builds a diaryUpdated real-time payload. It holds the activity key, the linked entity, the
    ''' thread-deleted flag, the keys of every activity in the thread from sptActivityGetThread, and
    ''' either the project team or campaign AE/PM keys. It is Shared and creates its own objects, so
    ''' it runs without a request or instance state.
    ''' </summary>
    Public Shared Sub diaryUpdatedRTN(ByVal companyKey As Long, ByVal loggedUserKey As Long, ByVal activityKey As Long, ByVal entity As String, ByVal entityKey As Long, Optional ByVal threadDeleted As Boolean = False)
        Dim u As New Utilities
        Dim data As New ASObject
        data("activityKey") = activityKey
        data("entity") = entity
        data("entityKey") = entityKey
        data("threadDeleted") = threadDeleted

        Dim d As New DAL
        Dim al As New ArrayList
        Dim dt As DataTable

        ' Parameters are cleared before each call because the same object is reused for the second
        ' query below.
        d.RemoveParameters(False)
        d.AddParameter("ActivityKey", activityKey, 0, 0)

        dt = d.ExecuteDataTable("sptActivityGetThread")
        ' A missing table still gives an empty threadKeys array, and null keys in the thread
        ' become 0.
        If Not dt Is Nothing Then
            For Each dr As DataRow In dt.Rows
                al.Add(u.OverrideNull(dr("ActivityKey"), 0))
            Next
        End If
        data("threadKeys") = al.ToArray()

        ' Only the exact string tProject gets the team list. Any other entity is looked up as a
        ' campaign by entityKey, and when no campaign row comes back, neither AEKey nor PMKey is
        ' set.
        If entity = "tProject" Then
            d.RemoveParameters(False)
            d.AddParameter("@ProjectKey", entityKey, 0, 0)
            data("projectTeam") = d.ExecuteArrayList("sptAssignmentGetProjectList")
        Else
            Dim f As New Functions
            Dim cr As DataRow = f.GetCampaignRow(entityKey)
            If Not cr Is Nothing Then
                data("AEKey") = u.OverrideNull(cr("AEKey"))
                data("PMKey") = u.OverrideNull(cr("PMKey"))
            End If
        End If
        u.realTimeNotification(companyKey, loggedUserKey, "diaryUpdated", data, 0, Nothing, 0, 0)
    End Sub

    ''' <summary>
    ''' Sends an activityUpdated notification with the assigned and originator users, the activity
    ''' date and, when the activity is linked to a campaign, that campaign's AE and PM keys. To-do
    ''' activities return before anything is sent. If the activity row is missing, the payload holds
    ''' only activityKey.
    ''' </summary>
    Public Shared Sub activityUpdatedRTN(ByVal companyKey As Long, ByVal loggedUserKey As Long, ByVal activityKey As Long)
        Dim u As New Utilities
        Dim d As New DAL
        Dim f As New Functions
        Dim data As New ASObject
        Dim sql As String
        Dim dr As DataRow
        Dim dra As DataRow
        Dim entity As String

        data("activityKey") = activityKey

        dr = f.GetActivityRow(activityKey)
        If Not dr Is Nothing Then
            entity = u.OverrideNull(dr("ActivityEntity"))
            If entity = ACTIVITY_ENTITY_TO_DO Then
                Exit Sub
            End If
            data("assignedUserKey") = u.OverrideNull(dr("AssignedUserKey"), 0)
            data("originatorUserKey") = u.OverrideNull(dr("OriginatorUserKey"), 0)
            data("activityDate") = dr("ActivityDate")
            ' The join keeps only links whose Entity is tCampaign. AE and PM keys come from the
            ' single row read here, and null keys become 0.
            sql = "SELECT cp.AEKey, cp.PMKey " & _
                    "FROM tActivity ca (nolock) " & _
                    "INNER Join tActivityLink al (nolock) on ca.ActivityKey = al.ActivityKey And al.Entity = 'tCampaign' " & _
                    "INNER Join tCampaign cp (nolock) on al.EntityKey = cp.CampaignKey " & _
                    "WHERE ca.ActivityKey = " & activityKey
            dra = d.ExecuteDataRow(CommandType.Text, sql)
            If Not dra Is Nothing Then
                data("AEKey") = u.OverrideNull(dra("AEKey"), 0)
                data("PMKey") = u.OverrideNull(dra("PMKey"), 0)
            End If
        End If
        u.realTimeNotification(companyKey, loggedUserKey, "activityUpdated", data, 0, Nothing, 0, 0)
    End Sub

    ''' <summary>
    ''' With a positive ActivityKey, reads sptActivityGetDetail and maps its first fourteen result
    ''' sets by position to named tables (0 activity through 13 voucher links), so the procedure's
    ''' result order must match these indexes. Custom fields are then loaded against the activity
    ''' table. With no key, an empty table is passed, so a new activity gets a blank custom-field
    ''' set.
    ''' </summary>
    Public Function getData(ByVal request As ASObject) As ASObject
        ' Every request method stops here and returns response unchanged when initRequest reports
        ' failure.
        If Not initRequest(request) Then Return response
        Dim cf As New CustomFields
        Dim ads As DataSet

        'parms
        If u.OverrideNull(parms("ActivityKey"), 0) > 0 Then
            d.RemoveParameters(False)
            d.AddParameter("@ActivityKey", parms("ActivityKey"), 0, 0)
            ads = d.ExecuteDataset("sptActivityGetDetail")
            addTable(ads.Tables(0), "activity", "")
            addTable(ads.Tables(1), "email", "")
            addTable(ads.Tables(2), "attachments", "")
            addTable(ads.Tables(3), "linksProject", "")
            addTable(ads.Tables(4), "linksUser", "")
            addTable(ads.Tables(5), "linksUserLead", "")
            addTable(ads.Tables(6), "linksCompany", "")
            addTable(ads.Tables(7), "linksOpportunity", "")
            addTable(ads.Tables(8), "linksTask", "")
            addTable(ads.Tables(9), "linksProjectFile", "")
            addTable(ads.Tables(10), "linksCampaign", "")
            addTable(ads.Tables(11), "linksCampaignSegment", "")
            addTable(ads.Tables(12), "linksInvoice", "")
            addTable(ads.Tables(13), "linksVoucher", "")
            cf.getData(data, ACTIVITY_ENTITY_ACTIVITY, ads.Tables(0), "ActivityKey", "", companyKey, "CustomFieldKey")
        Else
            cf.getData(data, ACTIVITY_ENTITY_ACTIVITY, New DataTable, "ActivityKey", "", companyKey, "CustomFieldKey")
        End If

        ' Called on each completed path just before response is returned, as in update and delete.
        setEndTime()

        Return response

    End Function

    ''' <summary>
    ''' Saves the activity, then its links, email recipients, latest-activity markers and custom
    ''' fields, in that order. Each later step reads data("ActivityKey"), which updateActivity fills
    ''' with the key from the save, so a new activity has its real key before links or recipients
    ''' are written.
    ''' </summary>
    Public Overridable Function update(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        activity = parms("activity")
        data("ActivityKey") = updateActivity()

        ' Links may arrive nested in the activity. Copying them into parms lets updateLinks find
        ' them; when both are present, the nested links replace a top-level parms("links").
        If activity.ContainsKey("links") Then parms("links") = activity("links")
        updateLinks()
        updateEmailTo()
        ' Runs after updateLinks so the recalculation sees the activity's current links, including
        ' ones just inserted.
        updateLatestByKey(data("ActivityKey"))

        Dim cf As New CustomFields
        'custom fields
        If Not parms("cfData") Is Nothing Then
            cf.saveDataInit(d, parms("cfData"))
            ' Maps the key the client sent (0 for a new activity) to the saved key, so custom
            ' field rows attach to the record just written.
            cf.setNewEntityKey(parms("activity")("ActivityKey"), data("ActivityKey"))
            cf.saveData()
            cf.saveDataComplete(ACTIVITY_ENTITY_ACTIVITY, "tActivity", "ActivityKey", response, "CustomFieldKey")
        End If

        setEndTime()

        Return response

    End Function

    ''' <summary>
    ''' Writes the activity through sptActivityUpdate and returns the key from d.ReturnValue. Before
    ''' saving, it settles the entity type and whether this save completes the activity. After
    ''' saving, it logs one event chosen by new or existing, the UseAdvProjectDiary preference,
    ''' reply or top-level, project and task. It then sets typeColor on the response and may rewrite
    ''' CustomFieldKey.
    ''' </summary>
    Protected Function updateActivity() As Long
        Dim f As New Functions
        Dim user As New DBSession
        user.Load("user", userKey, False)

        Dim projectNumber As String = ""
        Dim projectKey As Long
        Dim taskKey As Long

        ' Blank or null keys become 0, so projectKey > 0 and taskKey > 0 mean the client sent a
        ' real project or task.
        projectKey = u.OverrideBlank(activity("ProjectKey"), 0, "")
        taskKey = u.OverrideBlank(activity("TaskKey"), 0, "")

        Dim activityEntityType As String
        ' An explicit ActivityEntity from the client always wins. Only when it is blank does the
        ' project decide: ProjectKey 12 with no entity gives Diary, and ProjectKey 0 gives
        ' Activity.
        If projectKey > 0 Then
            activityEntityType = u.OverrideBlank(activity("ActivityEntity"), ACTIVITY_ENTITY_DIARY)
        Else
            activityEntityType = u.OverrideBlank(activity("ActivityEntity"), ACTIVITY_ENTITY_ACTIVITY)
        End If

        Dim parentActivityKey As Long = u.OverrideBlank(activity("ParentActivityKey"), 0, "")

        Dim advancedProjectDiary As String = f.GetPreference(companyKey, "UseAdvProjectDiary")
        Dim completingActivity As Boolean = False
        ' An existing activity counts as being completed only on the change from stored Completed
        ' 0 to incoming Completed 1. A new activity saved already completed also counts. In both
        ' cases DateCompleted is taken from ActivityDate, not from the current time.
        If u.OverrideNull(activity("ActivityKey"), 0) > 0 Then
            Dim dr As DataRow = f.GetActivityRow(u.OverrideNull(activity("ActivityKey"), 0))

            If u.OverrideBlank(dr("Completed"), 0, "") = 0 And u.OverrideNull(activity("Completed"), 0) = 1 Then
                completingActivity = True
                activity("DateCompleted") = u.DBDateValue(activity("ActivityDate"), False)
            End If
        Else
            If u.OverrideNull(activity("Completed"), 0) = 1 Then
                completingActivity = True
                activity("DateCompleted") = u.DBDateValue(activity("ActivityDate"), False)
            End If
        End If

        ' The project number is fetched only for project activities and is used only as a
        ' log-event argument.
        If projectKey > 0 Then projectNumber = f.GetProjectNumber(projectKey)

        d.RemoveParameters(False)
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
        d.AddParameter("@VisibleToClient", u.DBValue(activity("VisibleToClient"), 0), 0, 0)
        ' Outcome defaults to 1, not 0, when the client omits it.
        d.AddParameter("@Outcome", u.OverrideNull(activity("Outcome"), 1), 0, 0)
        d.AddParameter("@ActivityDate", u.DBDateValue(activity("ActivityDate"), False), 0, 0)
        d.AddParameter("@StartTime", u.DBDateValue(activity("StartTime"), False), 0, 0)
        d.AddParameter("@EndTime", u.DBDateValue(activity("EndTime"), False), 0, 0)
        d.AddParameter("@ReminderMinutes", u.OverrideNull(activity("ReminderMinutes"), 0), 0, 0)
        d.AddParameter("@Completed", u.OverrideNull(activity("Completed"), 0), 0, 0)
        ' DateCompleted is whatever the client sent unless the completion branch above replaced
        ' it.
        d.AddParameter("@DateCompleted", u.DBValue(activity("DateCompleted")), 0, 0)
        d.AddParameter("@Notes", u.DBValue(activity("Notes")), 0, 0)
        ' Passes the computed entity type rather than the raw field, so a blank entity is saved
        ' with the Diary or Activity default.
        d.AddParameter("@ActivityEntity", activityEntityType, 0, 0)
        d.AddParameter("@GLCompanyKey", u.DBValue(activity("GLCompanyKey"), 0), 0, 0)
        d.AddParameter("@InvoiceKey", u.DBValue(activity("InvoiceKey"), 0), 0, 0)
        d.AddParameter("@VoucherKey", u.DBValue(activity("VoucherKey"), 0), 0, 0)
        d.AddParameter("@CampaignKey", u.DBValue(activity("CampaignKey"), 0), 0, 0)
        d.AddParameter("@RequestKey", u.DBValue(activity("RequestKey"), 0), 0, 0)
        d.AddParameter("@ChangeKey", u.DBValue(activity("ChangeKey"), 0), 0, 0)
        d.AddParameter("@BillingKey", u.DBValue(activity("BillingKey"), 0), 0, 0)

        d.ExecNonQuery("sptActivityUpdate")
        ' The procedure's return value is the saved key; for a new activity this is the newly
        ' created one.
        Dim activityKey As Long = d.ReturnValue
        data("ActivityKey") = activityKey

        ' Events are logged only for new activities, whose incoming key is 0; for existing ones,
        ' only the completion change is logged. Example: a new reply with ParentActivityKey 5 on
        ' project 12, with UseAdvProjectDiary = 1, logs Conversation Reply Added using activity
        ' 5's subject.
        If u.OverrideNull(activity("ActivityKey"), 0) = 0 Then
            If advancedProjectDiary = "1" Then
                If parentActivityKey = 0 Then
                    If projectKey > 0 Then
                        f.LogEvent(userKey, ACTIVITY_ENTITY_ACTIVITY, activityKey, _
                                    "Conversation Added", projectKey, _
                                    "Conversation " & u.OverrideBlank(activity("Subject")) & " was added", _
                                    u.OverrideBlank(projectNumber, ""), "", 0)
                    Else
                        f.LogEvent(userKey, ACTIVITY_ENTITY_ACTIVITY, activityKey, "Activity Added", 0, _
                                        "Activity: " & u.OverrideBlank(activity("Subject")) & " was added", "", "", 0)
                    End If
                Else
                    If projectKey > 0 Then
                        f.LogEvent(userKey, ACTIVITY_ENTITY_ACTIVITY, activityKey, _
                                    "Conversation Reply Added", projectKey, _
                                    "Conversation Reply was added to conversation " & f.GetActivitySubject(parentActivityKey), _
                                    u.OverrideBlank(projectNumber, ""), "", 0)
                    Else
                        f.LogEvent(userKey, ACTIVITY_ENTITY_ACTIVITY, activityKey, _
                                    "Activity Reply Added", 0, _
                                    "Activity Reply was added to Activity: " & f.GetActivitySubject(parentActivityKey), "", "", 0)
                    End If
                End If
            Else
                If parentActivityKey = 0 Then
                    If projectKey > 0 Then
                        If taskKey > 0 Then
                            f.LogEvent(userKey, ACTIVITY_ENTITY_ACTIVITY, activityKey, _
                               "ToDo Added", projectKey, _
                               "To Do added Subject: """ & u.OverrideBlank(activity("Subject")) & """", _
                               u.OverrideBlank(projectNumber, ""), "", 0)
                        Else
                            f.LogEvent(userKey, ACTIVITY_ENTITY_ACTIVITY, activityKey, _
                            "Conversation Added", projectKey, _
                            "Conversation " & u.OverrideBlank(activity("Subject")) & " was added", _
                            u.OverrideBlank(projectNumber, ""), "", 0)
                        End If
                    Else
                        f.LogEvent(userKey, ACTIVITY_ENTITY_ACTIVITY, activityKey, "Activity Added", 0, _
                                        "Activity: " & u.OverrideBlank(activity("Subject")) & " was added", "", "", 0)
                    End If
                Else
                    If projectKey > 0 Then
                        If taskKey = 0 Then
                            f.LogEvent(userKey, ACTIVITY_ENTITY_ACTIVITY, activityKey, _
                                                    "Conversation Added", projectKey, _
                                                    "Conversation Reply was added to conversation " & f.GetActivitySubject(parentActivityKey), _
                                                    u.OverrideBlank(projectNumber, ""), "", 0)
                        End If
                    Else
                        f.LogEvent(userKey, ACTIVITY_ENTITY_ACTIVITY, activityKey, _
                                                "Activity Reply Added", 0, _
                                                "Activity Reply was added to Activity: " & f.GetActivitySubject(parentActivityKey), "", "", 0)
                    End If
                End If
            End If
        ElseIf completingActivity Then
            f.LogEvent(userKey, ACTIVITY_ENTITY_ACTIVITY, activityKey, "Activity Completed", 0, _
                                      "Activity: " & u.OverrideBlank(activity("Subject")) & " was completed", "", "", 0)
        End If

        'ensure the activity type color is set on the response equal to that of the current activity types color (in case it has changed)
        d.RemoveParameters(False)
        d.AddParameter("@ActivityKey", activityKey, 0, 0)
        Dim atrData As DataRow = d.ExecuteDataRow("sptActivityGetTypeColor")
        ' typeColor is set only when d.Populated reports a row; otherwise the response carries no
        ' typeColor.
        If d.Populated Then
            response("typeColor") = u.OverrideNull(atrData("TypeColor"))
        End If

        ' CustomFieldKey is written only when the client sends UpdateCustomFieldKey = 1. It goes
        ' in a separate statement after the main save, keyed by the saved key in data.
        If u.OverrideBlank(activity("UpdateCustomFieldKey"), 0, "") = 1 Then
            d.RemoveParameters(False)
            d.ExecNonQuery(CommandType.Text, "Update tActivity Set CustomFieldKey = " & u.SQLKey(activity("CustomFieldKey")) & " Where ActivityKey = " & u.SQLKey(data("ActivityKey")), True)
        End If

        Return activityKey

    End Function

    ''' <summary>
    ''' Applies the client's link changes in three passes (inserts, then deletes, then updates),
    ''' each through sptActivityLinkUpdate with an Action value. Each touched entity's latest
    ''' markers are recalculated right after its change. A missing list is skipped, and with no
    ''' links object nothing runs.
    ''' </summary>
    Protected Sub updateLinks()
        If parms("links") Is Nothing Then Exit Sub
        Dim links As ASObject = parms("links")
        ' Reads the key from data, so for a new activity updateActivity must already have stored
        ' the saved key.
        Dim activityKey As Long = data("ActivityKey")
        Dim a As Array
        Dim i As Long

        'Inserted Items
        a = links("insertedItems")
        If Not a Is Nothing Then
            For i = 0 To a.Length - 1
                Dim item As ASObject = a.GetValue(i)
                d.RemoveParameters(False)
                d.AddParameter("@ActivityKey", activityKey, 0, 0)
                d.AddParameter("@Entity", item("Entity"), 0, 0)
                d.AddParameter("@EntityKey", item("EntityKey"), 0, 0)
                d.AddParameter("@Action", "insert", 0, 0)
                ' Only inserts pass UpdateLinks, which defaults to 1 when the client omits it.
                d.AddParameter("@UpdateLinks", u.OverrideBlank(parms("updateLinks"), 1, ""), 0, 0)
                d.ExecNonQuery("sptActivityLinkUpdate")
                updateEntityLatest(item("Entity"), item("EntityKey"))
            Next
        End If

        'Deleted Items
        a = links("deletedItems")
        If Not a Is Nothing Then
            For i = 0 To a.Length - 1
                Dim item As ASObject = a.GetValue(i)
                d.RemoveParameters(False)
                d.AddParameter("@ActivityKey", activityKey, 0, 0)
                d.AddParameter("@Entity", item("Entity"), 0, 0)
                d.AddParameter("@EntityKey", item("EntityKey"), 0, 0)
                d.AddParameter("@Action", "delete", 0, 0)
                d.ExecNonQuery("sptActivityLinkUpdate")
                updateEntityLatest(item("Entity"), item("EntityKey"))
            Next
        End If

        'Updated Items
        a = links("updatedItems")
        If Not a Is Nothing Then
            For i = 0 To a.Length - 1
                Dim item As ASObject = a.GetValue(i)
                d.RemoveParameters(False)
                d.AddParameter("@ActivityKey", activityKey, 0, 0)
                d.AddParameter("@Entity", item("Entity"), 0, 0)
                d.AddParameter("@EntityKey", item("EntityKey"), 0, 0)
                d.AddParameter("@NewEntityKey", item("NewEntityKey"), 0, 0)
                d.AddParameter("@Action", "update", 0, 0)
                d.ExecNonQuery("sptActivityLinkUpdate")
                ' Only the old EntityKey is recalculated here. In update, the later
                ' updateLatestByKey pass walks the activity's links as they stand after these
                ' changes.
                updateEntityLatest(item("Entity"), item("EntityKey"))
            Next
        End If

    End Sub

    ''' <summary>
    ''' Inserts and then deletes recipient rows through sptActivityEmailUpdate, one call per item.
    ''' Once emailto is present, both insertedItems and deletedItems must be arrays, possibly empty,
    ''' because the loops read their Length directly.
    ''' </summary>
    Protected Sub updateEmailTo()
        If parms("emailto") Is Nothing Then Exit Sub
        Dim emailto As ASObject = parms("emailto")
        Dim activityKey As Long = data("ActivityKey")
        Dim a As Array
        Dim i As Long
        Dim activity As ASObject = parms("activity")

        'Inserted Items
        a = emailto("insertedItems")
        For i = 0 To a.Length - 1
            Dim item As ASObject = a.GetValue(i)
            d.RemoveParameters(False)
            d.AddParameter("@ActivityKey", activityKey, 0, 0)
            d.AddParameter("@UserKey", u.DBValue(item("UserKey")), 0, 0)
            d.AddParameter("@UserLeadKey", u.DBValue(item("UserLeadKey")), 0, 0)
            d.AddParameter("@Action", "insert", 0, 0)
            d.ExecNonQuery("sptActivityEmailUpdate")
        Next

        'Deleted Items
        a = emailto("deletedItems")
        For i = 0 To a.Length - 1
            Dim item As ASObject = a.GetValue(i)
            d.RemoveParameters(False)
            d.AddParameter("@ActivityKey", activityKey, 0, 0)
            d.AddParameter("@UserKey", u.DBValue(item("UserKey")), 0, 0)
            d.AddParameter("@UserLeadKey", u.DBValue(item("UserLeadKey")), 0, 0)
            d.AddParameter("@Action", "delete", 0, 0)
            d.ExecNonQuery("sptActivityEmailUpdate")
        Next

    End Sub

    ''' <summary>
    ''' Refreshes the next and last markers of every entity linked to the given activity, with one
    ''' updateEntityLatest call per row of sptActivityGetLinks.
    ''' </summary>
    Public Sub updateLatestByKey(ByVal activityKey As Long)
        d.RemoveParameters(False)
        d.AddParameter("@ActivityKey", activityKey, 0, 0)
        Dim dr As DataRow
        Dim dt As DataTable

        dt = d.ExecuteDataTable("sptActivityGetLinks")
        For Each dr In dt.Rows
            updateEntityLatest(dr("Entity"), dr("EntityKey"))
        Next

    End Sub

    ''' <summary>
    ''' For one entity, finds the earliest dated open activity (next) and the most recently
    ''' completed one (last), and stores both through sptActivityUpdateLatest; 0 means none was
    ''' found. Example: open keys 8 (day 3), 9 (day 1) and an undated one give nextKey 9; completed
    ''' keys 4 (day 2) and 7 (day 6) give lastKey 7.
    ''' </summary>
    Public Sub updateEntityLatest(ByVal entity As String, ByVal entityKey As Long)
        Dim nextKey As Long = 0
        Dim lastKey As Long = 0

        d.RemoveParameters(False)
        d.AddParameter("@Entity", entity, 0, 0)
        d.AddParameter("@EntityKey", entityKey, 0, 0)
        Dim dv As DataView = d.ExecuteDataView("sptActivityGetAllForEntity")
        ' Rows are sorted ascending by ActivityDate and limited to open rows. Undated open rows
        ' are skipped by the IsDBNull check, so the first dated row becomes next.
        dv.Sort = "ActivityDate"
        dv.RowFilter = "ISNULL(Completed, 0) = 0"
        For Each drv As DataRowView In dv
            If Not IsDBNull(drv("ActivityDate")) Then
                nextKey = drv("ActivityKey")
                Exit For
            End If
        Next
        ' The same view is reused with a new filter and sort, so its first row is the latest
        ' completion. DateUpdated breaks ties between equal completion dates, and an empty view
        ' leaves lastKey at 0.
        dv.RowFilter = "ISNULL(Completed, 0) = 1"
        dv.Sort = "DateCompleted DESC, DateUpdated DESC"
        If dv.Count > 0 Then
            lastKey = dv(0)("ActivityKey")
        End If
        d.RemoveParameters(False)
        d.AddParameter("@Entity", entity, 0, 0)
        d.AddParameter("@EntityKey", entityKey, 0, 0)
        d.AddParameter("@NextKey", u.DBValue(nextKey, 0), 0, 0)
        d.AddParameter("@LastKey", u.DBValue(lastKey, 0), 0, 0)
        d.ExecNonQuery("sptActivityUpdateLatest")

    End Sub

    ''' <summary>
    ''' Removes one activity when the caller has the deleteActivities right. It reads the row and
    ''' its links, logs an event worded by entity type, runs sptActivityDelete, deletes attachments,
    ''' and then recalculates latest markers from the saved links. data("deleted") tells the client
    ''' whether the delete ran.
    ''' </summary>
    Public Overridable Function delete(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        Dim f As New Functions
        Dim projectNumber As String = ""
        canDeleteActivities = f.GetUserRight(userKey, "deleteActivities")

        If canDeleteActivities Then
            Dim activityKey As Long = u.OverrideBlank(parms("ActivityKey"), 0, "")

            d.RemoveParameters(False)
            d.AddParameter("@ActivityKey", activityKey, 0, 0)
            Dim drd As DataRow = d.ExecuteDataRow("sptActivityGet")
            If u.OverrideBlank(drd("ProjectKey"), 0, "") > 0 Then projectNumber = f.GetProjectNumber(u.OverrideBlank(drd("ProjectKey"), 0, ""))

            d.RemoveParameters(False)
            d.AddParameter("@ActivityKey", activityKey, 0, 0)
            ' Links are captured before sptActivityDelete and replayed by updateLatestByLinks
            ' afterwards. This way the entities that pointed to this activity get their markers
            ' recomputed once it is gone.
            Dim linkData As DataTable = d.ExecuteDataTable("sptActivityGetLinks")

            If drd("ActivityEntity") = ACTIVITY_ENTITY_TO_DO Then
                If u.OverrideBlank(drd("TaskKey"), 0, "") > 0 Then
                    f.LogEvent(userKey, ACTIVITY_ENTITY_ACTIVITY, activityKey, "Deleted ToDo", u.OverrideBlank(drd("ProjectKey"), 0, ""), _
                               "To Do deleted Subject """ & f.GetActivitySubject(activityKey) & """", projectNumber, "", 0)
                Else
                    f.LogEvent(userKey, ACTIVITY_ENTITY_ACTIVITY, activityKey, _
                        "Deleted Project ToDo", u.OverrideBlank(drd("ProjectKey"), 0, ""), _
                        "Project To Do deleted Subject """ & f.GetActivitySubject(activityKey) & """", projectNumber, "", 0)
                End If
            ElseIf drd("ActivityEntity") = ACTIVITY_ENTITY_DIARY Then
                f.LogEvent(userKey, ACTIVITY_ENTITY_ACTIVITY, activityKey, _
                            "Deleted Conversation", u.OverrideBlank(drd("ProjectKey"), 0, ""), _
                            "Conversation deleted Subject: " & f.GetActivitySubject(activityKey), projectNumber, "", 0)
            Else
                f.LogEvent(userKey, ACTIVITY_ENTITY_ACTIVITY, activityKey, "Deleted Activity", 0, _
                              "Activity deleted Subject: " & f.GetActivitySubject(activityKey), "", "", 0)
            End If
            d.RemoveParameters(False)
            d.AddParameter("@ActivityKey", activityKey, 0, 0)
            d.ExecNonQuery("sptActivityDelete")

            'delete attachments
            f.DeleteAttachments("tActivity", activityKey, companyKey, userKey)

            updateLatestByLinks(linkData)
            data.Add("deleted", True)
        Else
            data.Add("deleted", False)
        End If

        setEndTime()
        Return response

    End Function

    ''' <summary>
    ''' Does the same recalculation as updateLatestByKey, but from a links table the caller already
    ''' holds, such as one captured before a delete.
    ''' </summary>
    Public Sub updateLatestByLinks(ByVal links As DataTable)
        Dim entity As String
        Dim entityKey As Long

        For Each dr As DataRow In links.Rows
            entity = dr("Entity")
            entityKey = dr("EntityKey")
            updateEntityLatest(entity, entityKey)
        Next
    End Sub

    ''' <summary>
    ''' Emails an activity to its recipients. It reads the company's email preferences to pick from
    ''' and reply-to addresses, and loads the activity detail, exiting if it is missing or belongs
    ''' to another company. It then builds the subject and stores the recipient display list. For
    ''' each recipient it posts a growl for Diary and Activity entities and mails valid addresses,
    ''' with identical payloads sharing one email page through pageList.
    ''' </summary>
    Public Sub sendEmailNotification(ByVal userKey As Long, ByVal companyKey As Long, ByVal activityKey As Long, ByVal action As String,
                                     Optional customSubject As String = "", Optional dtEmailTo As DataTable = Nothing, Optional sendAsEmail As Boolean = False,
                                     Optional overrideFromEmail As String = "", Optional options As ASObject = Nothing)
        ' The instance's userKey and companyKey are replaced by the arguments for this call and
        ' stay changed afterwards.
        Me.userKey = userKey
        Me.companyKey = companyKey

        Dim useCustomSubject As Boolean = customSubject.Length > 0
        Dim pageList As New Hashtable
        Dim projectNumber As String = ""
        Dim projectName As String = String.Empty
        Dim dr As DataRow
        Dim replyEmail As String = ""
        Dim fromEmail As String = ""
        Dim subject As String = ""
        Dim activityID As String = ""
        Dim billingID As String = ""
        Dim fullProjectName As String = ""
        Dim entityName As String = ""
        Dim senderIfFrom As Boolean = False
        Dim showLastPostAtBottom As Boolean = False
        Dim subjectFormat As Integer
        Dim fromName As String = ""

        ' Defaults to the current user's address and name; ForceSystemAsFrom or overrideFromEmail
        ' may replace them below.
        fromEmail = userEmail
        fromName = userName

        'get project Email preferences
        dr = f.GetPreferenceRow(companyKey)

        senderIfFrom = u.OverrideBlank(dr("ActivityEmailSender"), 0, "") = 1
        subjectFormat = u.OverrideBlank(dr("EmailSubjectFormat"), 0, "")
        If u.OverrideBlank(dr("ShowToDoOriginalPostLast"), 0, "") = 1 Then
            showLastPostAtBottom = True
        End If
        'When the diary post is not being sent by this function, replyEmail can come from diary post otherwise not 
        If Not useCustomSubject Then
            ' The company PopEmail is preferred as reply-to. SystemEmail is used only when
            ' PopEmail is empty and ForceSystemAsFrom is 1. With a custom subject, replyEmail
            ' stays blank and later falls back to userEmail.
            replyEmail = u.OverrideNull(dr("PopEmail"))
            If replyEmail.Length = 0 Then
                If u.OverrideNull(dr("ForceSystemAsFrom"), 0) = 1 Then
                    replyEmail = u.OverrideBlank(dr("SystemEmail"))
                End If
            End If
        End If
        ' ForceSystemAsFrom takes precedence over overrideFromEmail. An override address is also
        ' used as the sender name.
        If u.OverrideNull(dr("ForceSystemAsFrom"), 0) = 1 Then
            fromEmail = u.OverrideNull(dr("SystemEmail"))
        Else
            If overrideFromEmail.Length > 0 Then
                fromEmail = overrideFromEmail
                fromName = overrideFromEmail
            End If
        End If

        d.RemoveParameters(False)
        d.AddParameter("@ActivityKey", activityKey, 0, 0)
        Dim ads As DataSet = d.ExecuteDataset("sptActivityGetDetail")
        ' Stops without sending when the activity has no detail row or when its CompanyKey differs
        ' from the given company.
        If ads.Tables(0).Rows.Count > 0 Then
            dr = ads.Tables(0).Rows(0)
            projectNumber = u.OverrideBlank(dr("ProjectNumber"), "")
            projectName = u.OverrideBlank(dr("ProjectName"), "")
            entityName = u.OverrideBlank(dr("ActivityEntity"), "")
            activityID = u.OverrideBlank(dr("ActivityID"), "")
            billingID = u.OverrideBlank(dr("BillingID"), "")
            If Not u.OverrideBlank(dr("CompanyKey"), 0, "") = companyKey Then Exit Sub
        Else
            Exit Sub
        End If

        'change subject if needed
        If entityName = ACTIVITY_ENTITY_TO_DO And u.OverrideBlank(dr("ActivityID"), "") <> "" Then

            Dim imSubjPrefix As String = ""
            Dim imSubjSuffix As String = ""

            If options IsNot Nothing Then
                If u.OverrideBlank(options("emailSubjectPrefix")).Length > 0 Then imSubjPrefix = options("emailSubjectPrefix") & " - "
                If u.OverrideBlank(options("emailSubjectSuffix")).Length > 0 Then imSubjSuffix = " " & options("emailSubjectSuffix")
            End If
            subject = imSubjPrefix & activityID & " - " & u.OverrideBlank(dr("Subject"), "") & imSubjSuffix

        Else
            subject = u.OverrideBlank(dr("Subject"), "")
        End If
        fullProjectName = String.Empty
        If projectNumber.Length > 0 Then
            fullProjectName = projectNumber & "-" & projectName
        End If
        ' A campaign link (detail table 10) replaces the project parts, so campaign activities use
        ' the link description, campaign ID and campaign name in the subject.
        If ads.Tables(10).Rows.Count > 0 Then
            dr = ads.Tables(10).Rows(0)
            fullProjectName = u.OverrideBlank(dr("LinkDescription"), "")
            projectNumber = u.OverrideBlank(dr("CampaignID"), "")
            projectName = u.OverrideBlank(dr("CampaignName"), "")
        End If

        'update subject if diary post was added/updated
        If entityName <> ACTIVITY_ENTITY_ACTIVITY Then
            If subject.Length > 0 Then
                If fullProjectName.Length > 0 Then
                    ' With project P100 named Site, format 0 gives " [P100-Site] Kickoff", 1 gives
                    ' " [P100] Kickoff (Site)", and 2 gives "Kickoff [P100-Site]". Any other
                    ' format value leaves the subject unchanged.
                    Select Case subjectFormat
                            'Name - Subject
                        Case 0
                            subject = " [" & fullProjectName & "] " & subject
                            'Subject (Name)
                        Case 1
                            subject = " [" & projectNumber & "] " & subject & " (" & projectName & ")"
                            'Subject [Name]
                        Case 2
                            subject = subject & " [" & fullProjectName & "]"
                    End Select
                End If
            Else
                subject = getEmailSubject(action, fullProjectName)
            End If
        End If

        ' A plain activity with a BillingID gets it as a prefix, for example "(B7) Call back".
        If entityName = ACTIVITY_ENTITY_ACTIVITY And u.OverrideBlank(billingID, "") <> "" Then
            subject = "(" & billingID & ") " & u.OverrideBlank(dr("Subject"), "")
        End If

        ' A reply-to that is still blank falls back to the sender's own address.
        replyEmail = u.OverrideBlank(replyEmail, userEmail)

        Dim dtList As DataTable = New DataTable
        ' Recipients come from the activity's stored email list (detail table 1) unless the caller
        ' passes its own table.
        If dtEmailTo Is Nothing Then
            dtList = ads.Tables(1)
        Else
            dtList = dtEmailTo
        End If

        Dim userNames As String = getUserNames(dtList)
        Dim userNamesDisplay As String = getUserNamesDisplay(dtList)
        Dim replyId As Integer
        'save the names to the @OriginalEmailsSent  in diary post(activity) record
        d.RemoveParameters(False)
        d.AddParameter("@ActivityKey", activityKey, 0, 0)
        d.AddParameter("@OriginalEmailsSent", u.DBValue(userNamesDisplay), 0, 0)
        ' The comma-space name list is saved before sending, whether or not any mail goes out
        ' afterwards.
        d.ExecNonQuery("sptActivityUpdateOriginalEmailsSent")
        Dim e1 As New ASObject
        Dim wjsr As New WJsonSerializer
        Dim email As New EmailV2(companyKey, userKey)
        With email
            For Each dr In dtList.Rows
                Dim toEmail As String = u.OverrideNull(dr("Email"), "")

                ' For Diary and Activity entities, every recipient row gets a growl notification,
                ' even one whose address then fails validation. The last argument is true for any
                ' action other than "added", compared case-insensitively.
                If (entityName = ACTIVITY_ENTITY_DIARY) Or (entityName = ACTIVITY_ENTITY_ACTIVITY) Then
                    u.notificationGrowlOnly(companyKey, userKey, Utilities.NotificationType.conversation, activityKey, u.OverrideNull(dr("UserKey"), 0),
                                            False,
                                            Not u.OverrideBlank(action).Equals("added", StringComparison.OrdinalIgnoreCase))
                End If

                ' Mail goes only to valid addresses and, unless ActivityEmailSender is 1, never to
                ' the sender's own address, compared case-insensitively.
                If u.ValidateEMail(toEmail, "") And ((toEmail.ToLower <> userEmail.ToLower) Or senderIfFrom) Then
                    .clearAll(False)
                    .subject = subject
                    .setFrom(fromEmail, userName)
                    .replyTo = replyEmail
                    e1("activityType") = entityName
                    e1("toClientVendor") = (dr("ClientVendorLogin") = 1)
                    e1("replyMessageVisible") = (replyEmail.Length > 0)
                    e1("timeZoneIndex") = u.OverrideBlank(dr("TimeZoneIndex"), timeZoneIndex, "")
                    e1("customSubject") = customSubject
                    e1("userKey") = dr("UserKey")
                    e1("sendAsEmail") = sendAsEmail
                    e1("todoNoteAtBottom") = showLastPostAtBottom
                    If Not entityName = ACTIVITY_ENTITY_ACTIVITY And Not entityName = ACTIVITY_ENTITY_ISSUE Then
                        e1("userNames") = userNames
                    End If
                    e1("companyKey") = dr("CompanyKey")
                    ' The serialized payload is the cache key. A recipient whose payload matches
                    ' an earlier one reuses that page ID instead of building a new page. A page ID
                    ' of 0 means no page was made, and that recipient gets no mail.
                    Dim serEmailData As String = wjsr.SerializeASObject(e1, "yyyy'-'MM'-'dd'T'HH':'mm':'ss")
                    replyId = getPageID(pageList, serEmailData)
                    If replyId = 0 Then
                        replyId = .processEmailPage(EmailV2.EmailType.Activity, activityKey, Nothing, True, e1)
                        If replyId > 0 Then
                            pageList(replyId) = serEmailData
                        End If
                    End If
                    If replyId > 0 Then
                        .addTo(dr("Email"), "")
                        .sendMail("conversations", "tActivity", activityKey, replyId, 0, True, True)
                    End If
                End If
            Next
        End With

    End Sub

    ''' <summary>
    ''' Overridable so subclasses can change the generic wording in getEmailSubject; in this class
    ''' it always returns Activity.
    ''' </summary>
    Protected Overridable ReadOnly Property activityEntity() As String
        Get
            Return ACTIVITY_ENTITY_ACTIVITY
        End Get
    End Property

    ''' <summary>
    ''' Builds a fallback subject from an optional bracketed name, an entity phrase chosen by
    ''' activityEntity, and a verb chosen by action. For example, action update with name P100-Site
    ''' on a Diary override gives " [P100-Site] A diary item has been Updated". Any action other
    ''' than exactly update or completed, including empty, reads Added.
    ''' </summary>
    Protected Function getEmailSubject(ByVal action As String, Optional ByVal fullProjectName As String = "") As String
        Dim subject As String = ""

        If fullProjectName.Length > 0 Then subject = " [" & fullProjectName & "] "

        Select Case activityEntity
            Case ACTIVITY_ENTITY_DIARY
                subject = subject & "A diary item has been "
            Case ACTIVITY_ENTITY_TO_DO
                subject = subject & "A to-do item has been "
            Case Else
                subject = subject & "An activity has been "
        End Select

        If action = "update" Then
            subject = subject & "Updated"
        ElseIf action = "completed" Then
            subject = subject & "Completed"
        Else
            subject = subject & "Added"
        End If

        Return subject

    End Function

    ''' <summary>
    ''' Joins recipient names with a bare comma for the email payload. A null table gives an empty
    ''' string, and a null name adds an empty entry.
    ''' </summary>
    Protected Function getUserNames(ByRef dtEmailTo As DataTable) As String
        Dim userNames As String = ""
        If dtEmailTo Is Nothing Then Return userNames

        For Each dr As DataRow In dtEmailTo.Rows
            If userNames.Length > 0 Then userNames = userNames & ","
            userNames = userNames & u.OverrideNull(dr("UserName"), "")
        Next
        Return userNames
    End Function

    ''' <summary>
    ''' Same as getUserNames but with comma-space, for example "Ann, Bo", which is the text stored
    ''' in OriginalEmailsSent.
    ''' </summary>
    Protected Function getUserNamesDisplay(ByRef dtEmailTo As DataTable) As String
        Dim userNames As String = ""
        If dtEmailTo Is Nothing Then Return userNames

        For Each dr As DataRow In dtEmailTo.Rows
            If userNames.Length > 0 Then userNames = userNames & ", "
            userNames = userNames & u.OverrideNull(dr("UserName"), "")
        Next
        Return userNames
    End Function

    ''' <summary>
    ''' Scans the pages linearly for an identical serialized payload and returns its page ID, or 0
    ''' when none matches.
    ''' </summary>
    Private Function getPageID(pages As Hashtable, serEmailData As String) As Integer
        For Each r As DictionaryEntry In pages
            If r.Value = serEmailData Then
                Return r.Key
            End If
        Next
        Return 0
    End Function

    ''' <summary>
    ''' Asks sptTaskGetNextRecurring for the next task after fromTaskKey. If one exists, copies
    ''' to-dos from fromTaskKey into it through sptActivityCopyFromTask with OnlyIfNewTaskHasNoToDos
    ''' set to 1. A return value of 0 ends the method without copying.
    ''' </summary>
    Public Shared Sub copyRecurringTaskToDos(ByVal userKey As Long, ByVal projectKey As Long, ByVal fromTaskKey As Long)
        Dim d As New DAL
        d.RemoveParameters(False)
        d.AddParameter("@TaskKey", fromTaskKey, 0, 0)
        d.ExecNonQuery("sptTaskGetNextRecurring")
        Dim newTaskKey As Long = d.ReturnValue
        If newTaskKey = 0 Then Exit Sub

        d.RemoveParameters(False)
        d.AddParameter("@CopyProjectKey", 0L, 0, 0)
        d.AddParameter("@CopyFromTaskKey", fromTaskKey, 0, 0)
        d.AddParameter("@NewProjectKey", projectKey, 0, 0)
        d.AddParameter("@NewTaskKey", newTaskKey, 0, 0)
        d.AddParameter("@UserKey", userKey, 0, 0)
        d.AddParameter("@OnlyIfNewTaskHasNoToDos", 1L, 0, 0)
        d.ExecNonQuery("sptActivityCopyFromTask")
    End Sub

End Class
