' Server-side request handlers for activities, conversations, to-dos and diary entries, exchanged
' as ASObject payloads. Each public handler calls initRequest first to fill the shared parms, data
' and response, then checks rights with hasRight and record access with checkAccess before it runs
' stored procedures or built SQL. Results go into data or response and are returned through
' setResponse or response. Loaders build activity objects, recipient lists, links and threads for
' the client. Save paths write the activity, rebuild its entity links, save custom fields through
' CFManager and send notifications through ActivityCore. prepImport and validateData serve the
' IValidation import flow, turning names into keys and building the same links payload that
' updateLink consumes.
Imports GALTEVIO.Framework
Imports WJAPP.Framework
Imports WJAPP.Framework.CommonObjects
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.CM
''' <summary>
''' Holds no fields of its own: activity, dt, parms, data and response are shared across handlers,
''' so a handler that calls another (updateData calls updateLink, deleteReply calls
''' deleteActivityByKey) works on the same state. The IValidation members run per imported row:
''' prepImport resolves values first, then validateData applies the final required checks.
''' </summary>
Public Class Activity
    Inherits GALTEVIO.Framework.ActivityBase
    Implements GALTEVIO.Framework.IValidation

    ''' <summary>
    ''' Prepares a blank activity for the add form. A client or vendor login needs
    ''' client_editconversations; any other login needs the combined "useActivities,editActivities"
    ''' string passed to hasRight. The new activity is dated today, is assigned to and originated by
    ''' the current user, takes its GL company from the user's row, and starts with an empty custom
    ''' field set. When followUpKey is positive, the recipient table of that earlier activity comes
    ''' back as the starting email list.
    ''' </summary>
    Public Function loadAddModule(ByVal request As ASObject) As ASObject
        If initRequest(request) = False Then
            Return response
        End If

        If isClientVendorLogin Then
            If hasRight("client_editconversations") = False Then
                Return setResponseAccessDenied()
            End If
        Else
            If hasRight("useActivities,editActivities") = False Then
                Return setResponseAccessDenied()
            End If
        End If


        ' A missing or blank followUpKey falls back to 0, which skips the follow-up recipient
        ' lookup below.
        Dim followUpKey As Long = Utilities.OverrideBlank(parms("followUpKey"), 0, "")

        packageSetup(data, "", "useActivities,editActivities,viewOtherActivities,editOtherActivities,deleteActivities,foldersActivities,moveFoldersActivities,activityAllwaysCheckOpp,prjnotes,moveFoldersActivities")

        'get email template if followupkey is passed
        If followUpKey > 0 Then
            dm.RemoveParameters()
            dm.AddParameter("@ActivityKey", followUpKey)
            Dim ds As DataSet = dm.ExecuteDataset("sptActivityGetDetail")

            ' Only the second result set of sptActivityGetDetail is used here, and it is sent to
            ' the client under the name email. Every other table from the detail call is ignored
            ' for a new activity.
            addTable(ds.Tables(1), "email")
        End If

        activity = New ASObject
        ' Round-tripping through the short date string strips the time. A request at 14:35 gives
        ' today's date at 00:00, so new activities always start at midnight of the current day.
        activity("ActivityDate") = CDate(Now.ToShortDateString)
        activity("AssignedUserKey") = userKey
        activity("AssignedTo") = f.GetUserName(userKey)
        activity("OriginatorUserKey") = userKey
        activity("Originator") = f.GetUserName(userKey)
        activity("OriginatorEmail") = userEmail
        ' No reminder is set by default. The reminder dropdown values are still sent so the form
        ' can offer a choice.
        activity("ReminderLabel") = "No Reminder"
        data.Item("reminderList") = CommonObjects.Calendar.reminderDD
        ' The GL company defaults to the one stored on the current user's own row, not a company
        ' chosen on the form.
        Dim dRow As DataRow = f.GetUserRow(userKey)
        activity("GLCompanyKey") = dRow("GLCompanyKey")
        activity("GLCompanyID") = dRow("GLCompanyID")
        activity("GLCompanyName") = dRow("GLCompanyName")

        Dim cf As New CFManager
        Dim fieldSetKey As Long = cf.getFieldSetKey("Activity", companyKey)
        ' Custom field key 0 is passed because a new activity has no saved values yet, so the
        ' field set loads with its definitions only.
        activity("CF") = cf.loadCF(fieldSetKey, 0, False, userKey)

        data.Add("activity", activity)

        'check to see if we have picklist values set up
        dm.RemoveParameters()
        dm.AddParameter("@List", "tActivityType")
        dm.AddParameter("@CompanyKey", companyKey)
        dm.AddParameter("@UserKey", userKey)
        ' spInitCountLoad reports how many activity types are selected for this company and user.
        ' hasTypes tells the client whether a type picklist exists, and it becomes 0 when
        ' SelectedCount is blank.
        Dim dr As DataRow = dm.ExecuteDataRow("spInitCountLoad")
        data("hasTypes") = Utilities.OverrideBlank(dr("SelectedCount"), 0, "")

        'to trigger initialization of webdav since we do not initialize it on startup
        If loaded("loaded") = False Then
            ' WebDAV is not set up at startup, so this runs only when the client reports that it
            ' has not loaded yet (loaded("loaded") is False).
            WJAPP.Framework.CommonObjects.WebDAVUtils.initWebdav(companyKey, userKey, data)
        End If

        Return setResponse()
    End Function


    ''' <summary>
    ''' Builds a new activity for a client login that is raised from a project request or a change
    ''' request. Only client_editconversations is checked. The assignee and the account and project
    ''' manager details come from the client company of the request or change. The GL company still
    ''' comes from the current user's own row.
    ''' </summary>
    Public Function loadAddClientModule(ByVal request As ASObject) As ASObject
        If initRequest(request) = False Then
            Return response
        End If

        Dim strRight As String = ""
        strRight = "client_editconversations"
        If Me.hasRight(strRight) = False Then
            Return setResponseAccessDenied()
        End If

        Dim followUpKey As Long = Utilities.OverrideBlank(parms("followUpKey"), 0, "")
        ' entity defaults to tRequest, so only an explicit tChange switches the source row.
        Dim entity As String = Utilities.OverrideBlank(parms("entity"), "tRequest")
        Dim entityKey As Long = Utilities.OverrideBlank(parms("entityKey"), 0, "")

        packageSetup(data, "", "useActivities,editActivities,viewOtherActivities,editOtherActivities,deleteActivities,foldersActivities,moveFoldersActivities,activityAllwaysCheckOpp,prjnotes,moveFoldersActivities")

        'get email template if followupkey is passed
        If followUpKey > 0 Then
            dm.RemoveParameters()
            dm.AddParameter("@ActivityKey", followUpKey)
            Dim ds As DataSet = dm.ExecuteDataset("sptActivityGetDetail")

            addTable(ds.Tables(1), "email")
        End If

        Dim dr As DataRow
        ' The project request row is always read first. For tChange it is then replaced by the
        ' change request row, and that row's ClientKey decides which company supplies the
        ' managers.
        dr = f.GetProjectRequestRow(entityKey)
        Dim drCompany As DataRow = f.GetCompanyRow(CLng(dr("ClientKey")))

        If entity = "tChange" Then
            dr = f.GetChangeRequestRow(entityKey)
            drCompany = f.GetCompanyRow(CLng(dr("ClientKey")))
        End If

        activity = New ASObject
        activity("ActivityDate") = CDate(Now.ToShortDateString)
        ' The project manager wins over the account manager. With ProjectManagerKey 12 the
        ' activity goes to user 12. With that key blank or 0 and AccountManagerKey 7 it goes to
        ' user 7. When both are 0, AssignedUserKey and AssignedTo are left unset.
        If Utilities.OverrideBlank(drCompany("ProjectManagerKey"), 0, "") > 0 Then
            activity("AssignedUserKey") = drCompany("ProjectManagerKey")
            activity("AssignedTo") = f.GetUserName(drCompany("ProjectManagerKey"))
        Else
            If Utilities.OverrideBlank(drCompany("AccountManagerKey"), 0, "") > 0 Then
                activity("AssignedUserKey") = drCompany("AccountManagerKey")
                activity("AssignedTo") = f.GetUserName(drCompany("AccountManagerKey"))
            End If
        End If


        ' Account manager details are filled separately from the assignee. When no account manager
        ' exists, the key is DBNull and the name and email are empty strings, so the client always
        ' receives all three fields.
        If Utilities.OverrideBlank(drCompany("AccountManagerKey"), 0, "") > 0 Then
            Dim dr1 As DataRow = f.GetUserRow(drCompany("AccountManagerKey"))
            activity("AccountManagerKey") = drCompany("AccountManagerKey")
            ' The display name is first and last name joined by one space. Blank parts become
            ' empty strings, so only a first name of Ann gives "Ann " with a trailing space.
            activity("AccountManagerName") = Utilities.OverrideBlank(dr1("FirstName"), "") & " " & Utilities.OverrideBlank(dr1("LastName"), "")
            activity("AccountManagerEmail") = Utilities.OverrideBlank(dr1("Email"), "")
        Else
            activity("AccountManagerKey") = DBNull.Value
            activity("AccountManagerName") = ""
            activity("AccountManagerEmail") = ""
        End If

        ' Mirrors the account manager block for the project manager, with the same DBNull and
        ' empty-string fallback when no manager is set.
        If Utilities.OverrideBlank(drCompany("ProjectManagerKey"), 0, "") > 0 Then
            Dim dr1 As DataRow = f.GetUserRow(drCompany("ProjectManagerKey"))
            activity("ProjectManagerKey") = drCompany("ProjectManagerKey")
            activity("ProjectManagerName") = Utilities.OverrideBlank(dr1("FirstName"), "") & " " & Utilities.OverrideBlank(dr1("LastName"), "")
            activity("ProjectManagerEmail") = Utilities.OverrideBlank(dr1("Email"), "")
        Else
            activity("ProjectManagerKey") = DBNull.Value
            activity("ProjectManagerName") = ""
            activity("ProjectManagerEmail") = ""
        End If

        activity("OriginatorUserKey") = userKey
        activity("Originator") = f.GetUserName(userKey)
        activity("OriginatorEmail") = userEmail
        activity("ReminderLabel") = "No Reminder"
        data.Item("reminderList") = CommonObjects.Calendar.reminderDD
        Dim dRow As DataRow = f.GetUserRow(userKey)
        activity("GLCompanyKey") = dRow("GLCompanyKey")
        activity("GLCompanyID") = dRow("GLCompanyID")
        activity("GLCompanyName") = dRow("GLCompanyName")
        ' ClientKey is taken from the current user's CompanyKey, not from the request's client row
        ' read above.
        activity("ClientKey") = dRow("CompanyKey")

        data.Add("activity", activity)

        'check to see if we have picklist values set up
        dm.RemoveParameters()
        dm.AddParameter("@List", "tActivityType")
        dm.AddParameter("@CompanyKey", companyKey)
        dm.AddParameter("@UserKey", userKey)
        ' A separate local name (drCount) is used because dr still holds the request or change
        ' row.
        Dim drCount As DataRow = dm.ExecuteDataRow("spInitCountLoad")
        data("hasTypes") = Utilities.OverrideBlank(drCount("SelectedCount"), 0, "")


        'to trigger initialization of webdav since we do not initialize it on startup
        If loaded("loaded") = False Then
            WJAPP.Framework.CommonObjects.WebDAVUtils.initWebdav(companyKey, userKey, data)
        End If
        Return setResponse()
    End Function

    ''' <summary>
    ''' Loads an existing activity for editing. After the login-type right check it checks record
    ''' access, then loads the detail tables. If the user is neither the assignee nor the
    ''' originator, viewOtherActivities is also required. It then adds campaign, email, attachment,
    ''' custom field, type and link data, marks the activity read for this user and writes an edit
    ''' entry to the app history.
    ''' </summary>
    Public Function loadEditModule(ByVal request As ASObject) As ASObject
        If initRequest(request) = False Then
            Return response
        End If

        If isClientVendorLogin Then
            If hasRight("client_editconversations") = False Then
                Return setResponseAccessDenied()
            End If
        Else
            If hasRight("useActivities,editActivities") = False Then
                Return setResponseAccessDenied()
            End If
        End If


        Dim activityKey As Long = Utilities.OverrideBlank(parms("activityKey"), 0, "")

        ' A key of 0 skips the record check here. Such a request then depends on the Populated
        ' test after the detail call.
        If activityKey > 0 Then
            If checkAccess("tActivity", activityKey) = False Then
                Return setResponseAccessDenied()
            End If
        End If

        ' This call adds a second list of company settings, returned under activitySettings, which
        ' the edit form needs on top of the right flags.
        packageSetup(data, "", "useActivities,editActivities,viewOtherActivities,editOtherActivities,deleteActivities,foldersActivities,moveFoldersActivities,activityAllwaysCheckOpp,prjnotes,moveFoldersActivities", "UseActivityFolders,RestrictToGLCompany,ShowICTSetup,DefaultActivityTypeKey,DefaultActivityTypeName,RequireActivityType,UseDraftsWithConversations", "activitySettings")

        'to trigger initialization of webdav since we do not initialize it on startup
        If loaded("loaded") = False Then
            WJAPP.Framework.CommonObjects.WebDAVUtils.initWebdav(companyKey, userKey, data)
        End If

        dm.RemoveParameters()
        dm.AddParameter("@ActivityKey", activityKey)
        dm.AddParameter("@UserKey", userKey)
        Dim ds As DataSet = dm.ExecuteDataset("sptActivityGetDetail")
        ' An activity that returns no detail rows is answered as access denied rather than as a
        ' not-found error.
        If Not dm.Populated Then
            Return setResponseAccessDenied()
        End If

        ' The subject is read before the ownership check so that it can be used in the history
        ' entry at the end.
        Dim subject As String = Utilities.OverrideNull(ds.Tables(0).Rows(0)("Subject"))

        ' Access is refused only when the user is neither the assignee nor the originator and also
        ' lacks viewOtherActivities. For example, user 5 on an activity assigned to 5 passes
        ' without the right. With And, both comparisons always run.
        If userKey <> Utilities.OverrideNull(ds.Tables(0).Rows(0)("AssignedUserKey"), 0) And _
           userKey <> Utilities.OverrideNull(ds.Tables(0).Rows(0)("OriginatorUserKey"), 0) Then
            If hasRight("viewOtherActivities") = False Then
                Return setResponseAccessDenied()
            End If
        End If
        'activity info
        addTable(ds.Tables(10), "campaign")
        Dim cf As New CFManager
        Dim fieldSetKey As Long = cf.getFieldSetKey("Activity", companyKey)
        ' The first row of the main detail table becomes the activity object. Its CustomFieldKey
        ' then selects which saved custom field values loadCF fills in, with 0 used when it is
        ' null.
        activity = Utilities.getASObjectFromDataRow(ds.Tables(0).Rows(0))
        activity("CF") = cf.loadCF(fieldSetKey, Utilities.OverrideNull(activity("CustomFieldKey"), 0), False, userKey)


        ' DateUpdated is turned into the current user's local time before it reaches the client.
        Utilities.ASObjectToLocalTime(activity, "DateUpdated", 0, userKey)

        data.Add("activity", activity)
        addTable(ds.Tables(1), "email")
        addTable(ds.Tables(2), "attachments")

        'check to see if we have picklist values set up
        dm.RemoveParameters()
        dm.AddParameter("@List", "tActivityType")
        ' A null CheckTime requests the full type list rather than only recent changes.
        dm.AddParameter("@CheckTime", System.DBNull.Value)
        dm.AddParameter("@CompanyKey", companyKey)
        dm.AddParameter("@UserKey", userKey)
        ' hasTypes here reflects whether spInitLoad returned anything. activityList is sent only
        ' when rows exist, so the client must cope with the key being absent.
        dt = dm.ExecuteDataTable("spInitLoad")
        data("hasTypes") = dm.Populated

        If dt.Rows.Count > 0 Then
            data("activityList") = dt
        End If

        'links
        loadActivityLinks(activityKey)

        Dim favorite As New AppFavorite
        ' Opening the edit form counts as reading the activity for this user.
        favorite.markRead("tActivity", CStr(activityKey), userKey)


        ' Client and vendor logins are logged under a separate history route from internal users.
        If isClientVendorLogin Then
            logAppHistory(companyKey, userKey, "Activities", "client.activities.edit", activityKey, subject, "", "i-activities")
        Else
            logAppHistory(companyKey, userKey, "Activities", "cm.activities.edit", activityKey, subject, "", "i-activities")
        End If

        Return setResponse()
    End Function

    ''' <summary>
    ''' Sets up the activity dashboard for one entity. Beyond initRequest no right is checked. A
    ''' blank entity is refused as access denied. Entity details are fetched only when entityKey is
    ''' positive, so a key of 0 returns the settings without entityData.
    ''' </summary>
    Public Function loadDashModule(ByVal request As ASObject) As ASObject
        If initRequest(request) = False Then
            Return response
        End If

        packageSetup(data, "", "useActivities,editActivities,viewOtherActivities,editOtherActivities,deleteActivities,foldersActivities,moveFoldersActivities,activityAllwaysCheckOpp,prjnotes,moveFoldersActivities")

        'to trigger initialization of webdav since we do not initialize it on startup
        If loaded("loaded") = False Then
            WJAPP.Framework.CommonObjects.WebDAVUtils.initWebdav(companyKey, userKey, data)
        End If

        Dim entityKey As Long = Utilities.OverrideBlank(parms("entityKey"), 0, "")
        Dim entity As String = Utilities.OverrideBlank(parms("entity"), "")

        If entity.Length = 0 Then
            Return setResponseAccessDenied()
        End If

        If entityKey > 0 Then
            dm.RemoveParameters()
            dm.AddParameter("@Entity", entity)
            dm.AddParameter("@EntityKey", entityKey)
            data("entityData") = dm.ExecuteASObject("sptActivityGetEntityDetail")
        End If

        Return setResponse()
    End Function


    ''' <summary>
    ''' Returns the links of one activity. Passing False as the third initRequest argument sets up
    ''' the request differently from the main loaders. Record access is checked only for a positive
    ''' activityKey.
    ''' </summary>
    Public Function loadConnectionsModule(ByVal request As ASObject) As ASObject
        If initRequest(request, , False) = False Then
            Return response
        End If

        If parms("activityKey") > 0 And Not checkAccess("tActivity", CLng(parms("activityKey"))) Then
            Return setResponseAccessDenied()
        End If


        'activity info
        loadActivityLinks(parms("activityKey"))

        Return setResponse()
    End Function

    ''' <summary>
    ''' Shared helper that puts the activity's link list into data under activityLinks and also
    ''' overwrites the shared dt. Callers ignore its setResponse result, because their own final
    ''' setResponse builds the reply.
    ''' </summary>
    Private Function loadActivityLinks(ByVal activityKey As Object)
        dm.RemoveParameters()
        dm.AddParameter("@ActivityKey", activityKey)
        dt = dm.ExecuteDataTable("sptActivityLinkGetList")
        addTable(dt, "activityLinks")
        Return setResponse()
    End Function

    ''' <summary>
    ''' Removes private rows that the given user did not create or is not assigned to. uniqueCol
    ''' becomes the table's primary key so that rows can be found by value, and it stays set after
    ''' return. Its values must be unique, or setting PrimaryKey fails. Matches are looked up by the
    ''' EntityKey column, so callers pass the EntityKey column as uniqueCol, as getConversations
    ''' does.
    ''' </summary>
    Public Shared Sub removePrivate(ByVal tbl As DataTable, ByVal userKey As Long, ByVal uniqueCol As DataColumn)

        'Remove all private items from the incoming datatable unless you are 
        'the Assigned or Originator user (which should be the same person)

        Dim u As New Utilities
        Dim rowColl As DataRowCollection = tbl.Rows
        Dim dr As DataRow = Nothing
        Dim alDelete As New ArrayList
        Dim uniqueCols(0) As DataColumn
        uniqueCols(0) = uniqueCol
        tbl.PrimaryKey = uniqueCols
        For Each item In tbl.Rows
            ' A Private value of 1 marks a hidden row. Null counts as 0, so such a row is always
            ' kept.
            If u.OverrideNull(item("Private"), 0) = 1 Then
                If userKey <> u.OverrideNull(item("AssignedUserKey"), 0) And _
                   userKey <> u.OverrideNull(item("OriginatorUserKey"), 0) Then
                    ' Rows are only collected here. Removing them while looping over the same Rows
                    ' collection would break the For Each enumeration, so deletion waits until the
                    ' loop ends.
                    dr = rowColl.Find(item("EntityKey"))
                    alDelete.Add(dr)
                End If
            End If
        Next

        ' A non-zero count converts to True, so the removal loop runs only when something was
        ' marked.
        If alDelete.Count Then
            For Each item In alDelete
                rowColl.Remove(item)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Prepares the form for replying to a conversation. The parent activity's ContactCompanyKey,
    ''' ProjectKey and GLCompanyKey are copied only when positive, its subject is reused, and the
    ''' notes start empty. The parent's recipient list comes back with every row marked Editable =
    ''' 0.
    ''' </summary>
    Public Function loadReplyModule(ByVal request As ASObject) As ASObject
        If initRequest(request) = False Then
            Return response
        End If

        Dim strRight As String = ""
        If isClientVendorLogin Then
            strRight = "client_editconversations"
        Else
            strRight = "useActivities,editActivities"
        End If
        If Me.hasRight(strRight) = False Then
            Return setResponseAccessDenied()
        End If

        Dim parentActivityKey As Long = Utilities.OverrideBlank(parms("parentActivityKey"), 0, "")
        If parentActivityKey > 0 Then
            If checkAccess("tActivity", parentActivityKey) = False Then
                Return setResponseAccessDenied()
            End If
        End If

        ' The reply form needs a smaller set of rights than add or edit, plus the
        ' UseDraftsWithConversations setting.
        packageSetup(data, "", "useActivities,editActivities,viewOtherActivities,editOtherActivities,moveFoldersActivities", "UseDraftsWithConversations")

        'to trigger initialization of webdav since we do not initialize it on startup
        If loaded("loaded") = False Then
            WJAPP.Framework.CommonObjects.WebDAVUtils.initWebdav(companyKey, userKey, data)
        End If

        dm.RemoveParameters()
        dm.AddParameter("@ActivityKey", parentActivityKey)
        Dim ds As DataSet = dm.ExecuteDataset("sptActivityGetDetail")

        Dim tempASO As New ASObject

        tempASO("parentActivityKey") = parentActivityKey

        ' Each parent key is copied only when above 0, so a reply never carries a zero project,
        ' company or GL company key.
        If CLng(ds.Tables(0).Rows(0)("ContactCompanyKey")) > 0 Then
            tempASO("ContactCompanyKey") = CLng(ds.Tables(0).Rows(0)("ContactCompanyKey"))
        End If

        If CLng(ds.Tables(0).Rows(0)("ProjectKey")) > 0 Then
            tempASO("ProjectKey") = CLng(ds.Tables(0).Rows(0)("ProjectKey"))
        End If

        If CLng(ds.Tables(0).Rows(0)("GLCompanyKey")) > 0 Then
            tempASO("GLCompanyKey") = CLng(ds.Tables(0).Rows(0)("GLCompanyKey"))
        End If

        tempASO("subject") = Utilities.OverrideNull(ds.Tables(0).Rows(0)("Subject"))
        tempASO("notes") = ""
        data.Add("activity", tempASO)

        Dim dtEmail As DataTable = ds.Tables(1)
        ' Recipient rows are changed in place before being returned, so the client gets each
        ' inherited recipient with Editable set to 0.
        For Each dr As DataRow In dtEmail.Rows
            dr("Editable") = 0
        Next
        data.Add("email", dtEmail)
        Return setResponse()
    End Function

    ''' <summary>
    ''' Applies a client-side list of added, changed and removed links to an activity. updateDM
    ''' processes parms("lines"), with addLinkLine passed in two handler slots and deleteLinkLine in
    ''' the last. The keys that come back are returned as keyMap. updateData and updateClientData
    ''' call this with the same request when updateLinks is 1.
    ''' </summary>
    Public Function updateLink(ByVal request As ASObject) As ASObject
        If initRequest(request, , False) = False Then
            Return response
        End If

        response("keyMap") = updateDM(parms("lines"), "lines", "", AddressOf addLinkLine, AddressOf addLinkLine, AddressOf deleteLinkLine)

        Return setResponse()
    End Function

    ''' <summary>
    ''' Inserts one link through sptActivityLinkUpdatePlat with Action "insert". Blank ActivityKey
    ''' or EntityKey values are sent as 0, and the procedure's return value becomes the Long handed
    ''' back to updateDM.
    ''' </summary>
    Private Function addLinkLine(ByVal item As ASObject) As Long
        dm.RemoveParameters()
        dm.AddParameter("@ActivityKey", Utilities.OverrideBlank(item("ActivityKey"), 0, ""))
        dm.AddParameter("@Entity", Utilities.OverrideBlank(item("Entity")))
        dm.AddParameter("@EntityKey", Utilities.OverrideBlank(item("EntityKey"), 0, ""))
        dm.AddParameter("@Action", "insert")
        dm.ExecNonQuery("sptActivityLinkUpdatePlat")

        Return dm.ReturnValue
    End Function


    ''' <summary>
    ''' Deletes one link through the same procedure with Action "delete". There is no Return
    ''' statement, so the Long result is always 0.
    ''' </summary>
    Public Function deleteLinkLine(ByVal item As ASObject) As Long
        dm.RemoveParameters()
        dm.AddParameter("@ActivityKey", Utilities.OverrideBlank(item("ActivityKey"), 0, ""))
        dm.AddParameter("@Entity", Utilities.OverrideBlank(item("Entity")))
        dm.AddParameter("@EntityKey", Utilities.OverrideBlank(item("EntityKey"), 0, ""))
        dm.AddParameter("@Action", "delete")
        dm.ExecNonQuery("sptActivityLinkUpdatePlat")

    End Function

    ''' <summary>
    ''' Inserts a link for each key field on the activity that is positive. There are fifteen such
    ''' checks, one per entity type. ActivityKey must already hold the saved key, which updateData
    ''' and updateClientData set just before calling this. The parameter is untyped, so member
    ''' access is late-bound.
    ''' </summary>
    Public Function addAdditionalLinks(ByVal activity) As ASObject

        ' The entity name follows the field: ContactCompanyKey links to tCompany. For example,
        ' ProjectKey 42 with every other key 0 or null adds exactly one tProject link.
        If Utilities.OverrideNull(activity("ContactCompanyKey"), 0) > 0 Then
            dm.RemoveParameters()
            dm.AddParameter("@ActivityKey", Utilities.OverrideNull(activity("ActivityKey"), 0))
            dm.AddParameter("@Entity", "tCompany")
            dm.AddParameter("@EntityKey", Utilities.OverrideNull(activity("ContactCompanyKey"), 0))
            dm.AddParameter("@Action", "insert")
            dm.ExecNonQuery("sptActivityLinkUpdatePlat")
        End If

        If Utilities.OverrideNull(activity("TaskKey"), 0) > 0 Then
            dm.RemoveParameters()
            dm.AddParameter("@ActivityKey", Utilities.OverrideNull(activity("ActivityKey"), 0))
            dm.AddParameter("@Entity", "tTask")
            dm.AddParameter("@EntityKey", Utilities.OverrideNull(activity("TaskKey"), 0))
            dm.AddParameter("@Action", "insert")
            dm.ExecNonQuery("sptActivityLinkUpdatePlat")
        End If

        ' ContactKey links to tUser, UserLeadKey to tUserLead and LeadKey to tLead. These pairings
        ' must match the entity strings that prepImport and the link list use.
        If Utilities.OverrideNull(activity("ContactKey"), 0) > 0 Then
            dm.RemoveParameters()
            dm.AddParameter("@ActivityKey", Utilities.OverrideNull(activity("ActivityKey"), 0))
            dm.AddParameter("@Entity", "tUser")
            dm.AddParameter("@EntityKey", Utilities.OverrideNull(activity("ContactKey"), 0))
            dm.AddParameter("@Action", "insert")
            dm.ExecNonQuery("sptActivityLinkUpdatePlat")
        End If

        If Utilities.OverrideNull(activity("UserLeadKey"), 0) > 0 Then
            dm.RemoveParameters()
            dm.AddParameter("@ActivityKey", Utilities.OverrideNull(activity("ActivityKey"), 0))
            dm.AddParameter("@Entity", "tUserLead")
            dm.AddParameter("@EntityKey", Utilities.OverrideNull(activity("UserLeadKey"), 0))
            dm.AddParameter("@Action", "insert")
            dm.ExecNonQuery("sptActivityLinkUpdatePlat")
        End If

        If Utilities.OverrideNull(activity("LeadKey"), 0) > 0 Then
            dm.RemoveParameters()
            dm.AddParameter("@ActivityKey", Utilities.OverrideNull(activity("ActivityKey"), 0))
            dm.AddParameter("@Entity", "tLead")
            dm.AddParameter("@EntityKey", Utilities.OverrideNull(activity("LeadKey"), 0))
            dm.AddParameter("@Action", "insert")
            dm.ExecNonQuery("sptActivityLinkUpdatePlat")
        End If

        If Utilities.OverrideNull(activity("ProjectKey"), 0) > 0 Then
            dm.RemoveParameters()
            dm.AddParameter("@ActivityKey", Utilities.OverrideNull(activity("ActivityKey"), 0))
            dm.AddParameter("@Entity", "tProject")
            dm.AddParameter("@EntityKey", Utilities.OverrideNull(activity("ProjectKey"), 0))
            dm.AddParameter("@Action", "insert")
            dm.ExecNonQuery("sptActivityLinkUpdatePlat")
        End If

        If Utilities.OverrideNull(activity("InvoiceKey"), 0) > 0 Then
            dm.RemoveParameters()
            dm.AddParameter("@ActivityKey", Utilities.OverrideNull(activity("ActivityKey"), 0))
            dm.AddParameter("@Entity", "tInvoice")
            dm.AddParameter("@EntityKey", Utilities.OverrideNull(activity("InvoiceKey"), 0))
            dm.AddParameter("@Action", "insert")
            dm.ExecNonQuery("sptActivityLinkUpdatePlat")
        End If

        If Utilities.OverrideNull(activity("VoucherKey"), 0) > 0 Then
            dm.RemoveParameters()
            dm.AddParameter("@ActivityKey", Utilities.OverrideNull(activity("ActivityKey"), 0))
            dm.AddParameter("@Entity", "tVoucher")
            dm.AddParameter("@EntityKey", Utilities.OverrideNull(activity("VoucherKey"), 0))
            dm.AddParameter("@Action", "insert")
            dm.ExecNonQuery("sptActivityLinkUpdatePlat")
        End If

        If Utilities.OverrideNull(activity("CampaignKey"), 0) > 0 Then
            dm.RemoveParameters()
            dm.AddParameter("@ActivityKey", Utilities.OverrideNull(activity("ActivityKey"), 0))
            dm.AddParameter("@Entity", "tCampaign")
            dm.AddParameter("@EntityKey", Utilities.OverrideNull(activity("CampaignKey"), 0))
            dm.AddParameter("@Action", "insert")
            dm.ExecNonQuery("sptActivityLinkUpdatePlat")
        End If

        If Utilities.OverrideNull(activity("RequestKey"), 0) > 0 Then
            dm.RemoveParameters()
            dm.AddParameter("@ActivityKey", Utilities.OverrideNull(activity("ActivityKey"), 0))
            dm.AddParameter("@Entity", "tRequest")
            dm.AddParameter("@EntityKey", Utilities.OverrideNull(activity("RequestKey"), 0))
            dm.AddParameter("@Action", "insert")
            dm.ExecNonQuery("sptActivityLinkUpdatePlat")
        End If

        If Utilities.OverrideNull(activity("ChangeKey"), 0) > 0 Then
            dm.RemoveParameters()
            dm.AddParameter("@ActivityKey", Utilities.OverrideNull(activity("ActivityKey"), 0))
            dm.AddParameter("@Entity", "tChange")
            dm.AddParameter("@EntityKey", Utilities.OverrideNull(activity("ChangeKey"), 0))
            dm.AddParameter("@Action", "insert")
            dm.ExecNonQuery("sptActivityLinkUpdatePlat")
        End If

        If Utilities.OverrideNull(activity("BillingKey"), 0) > 0 Then
            dm.RemoveParameters()
            dm.AddParameter("@ActivityKey", Utilities.OverrideNull(activity("ActivityKey"), 0))
            dm.AddParameter("@Entity", "tBilling")
            dm.AddParameter("@EntityKey", Utilities.OverrideNull(activity("BillingKey"), 0))
            dm.AddParameter("@Action", "insert")
            dm.ExecNonQuery("sptActivityLinkUpdatePlat")
        End If


        If Utilities.OverrideNull(activity("PurchaseOrderKey"), 0) > 0 Then
            dm.RemoveParameters()
            dm.AddParameter("@ActivityKey", Utilities.OverrideNull(activity("ActivityKey"), 0))
            dm.AddParameter("@Entity", "tPurchaseOrder")
            dm.AddParameter("@EntityKey", Utilities.OverrideNull(activity("PurchaseOrderKey"), 0))
            dm.AddParameter("@Action", "insert")
            dm.ExecNonQuery("sptActivityLinkUpdatePlat")
        End If

        If Utilities.OverrideNull(activity("MediaBOKey"), 0) > 0 Then
            dm.RemoveParameters()
            dm.AddParameter("@ActivityKey", Utilities.OverrideNull(activity("ActivityKey"), 0))
            dm.AddParameter("@Entity", "tMediaBO")
            dm.AddParameter("@EntityKey", Utilities.OverrideNull(activity("MediaBOKey"), 0))
            dm.AddParameter("@Action", "insert")
            dm.ExecNonQuery("sptActivityLinkUpdatePlat")
        End If
        If Utilities.OverrideNull(activity("MediaIOKey"), 0) > 0 Then
            dm.RemoveParameters()
            dm.AddParameter("@ActivityKey", Utilities.OverrideNull(activity("ActivityKey"), 0))
            dm.AddParameter("@Entity", "tMediaIO")
            dm.AddParameter("@EntityKey", Utilities.OverrideNull(activity("MediaIOKey"), 0))
            dm.AddParameter("@Action", "insert")
            dm.ExecNonQuery("sptActivityLinkUpdatePlat")
        End If
        ' The setResponse result is ignored by the callers shown, which build their own response
        ' afterwards.
        Return setResponse()
    End Function

    ''' <summary>
    ''' Saves an internal user's activity. Custom fields are validated first, and if that fails the
    ''' CF errors are returned and nothing is written. Otherwise record access is checked, the
    ''' existing links are deleted, updateActivity saves the row and returns its key, and links are
    ''' rebuilt from the key fields (plus explicit lines when updateLinks is 1). After that, custom
    ''' fields and the notification flag are saved, an update email is sent if resendNotifications
    ''' is set, and the latest-change data, history and activityUpdatedRTN are updated.
    ''' </summary>
    Public Function updateData(ByVal request As ASObject) As ASObject
        If initRequest(request) = False Then
            Return response
        Else
            activity = parms("activity")
        End If

        Dim oldCKey As Object = activity("ContactCompanyKey")
        ' resendNotifications is a separate flag from sendNotifications. It alone decides whether
        ' an update email goes out on this save.
        Dim bResend As Boolean = Utilities.OverrideBlank(parms("resendNotifications"), False, "")


        Try
            'Validate CF
            Dim cf As New CFManager
            If cf.validate(activity("CF")) Then

                Dim activityKey As Long = Utilities.OverrideNull(activity("ActivityKey"), 0)

                ' And does not short-circuit, so checkAccess also runs for a new activity with key
                ' 0. Its result only causes a denial when the key is positive.
                If activityKey > 0 And checkAccess("tActivity", activityKey) = False Then
                    Return setResponseAccessDenied()
                End If


                'remove all links so we can insert the new ones
                dm.RemoveParameters()
                dm.AddParameter("@ActivityKey", activityKey)
                dm.ExecNonQuery("sptActivityLinkDelete")

                ' updateActivity works from the shared activity set from parms above and returns
                ' the saved key, which is new for an insert.
                activityKey = updateActivity()

                data("ActivityKey") = activityKey
                ' The key is written back to the activity because addAdditionalLinks and the
                ' history entry read it from there.
                activity("ActivityKey") = activityKey

                addAdditionalLinks(activity)

                If Utilities.OverrideBlank(parms("updateLinks"), 0, "") = 1 Then
                    ' updateLink calls initRequest again with the same request and replaces the
                    ' response, so any data set earlier must also survive that call.
                    response = updateLink(request)
                End If

                cf.save(activity("CF"), "Activity", activityKey, userKey)

                dm.RemoveParameters()
                dm.AddParameter("@ActivityKey", activityKey)
                ' sendNotifications defaults to 1 when blank, so unless the client sends 0 the
                ' activity stays marked to send notifications.
                dm.AddParameter("@SendNotification", Utilities.OverrideBlank(activity("sendNotifications"), 1, ""))
                dm.ExecNonQuery("sptActivityUpdateSendNotification")

                If bResend = True Then
                    Dim ac As New CommonObjects.ActivityCore
                    ac.userKey = userKey
                    ac.companyKey = companyKey
                    ac.sendEmailNotification(activityKey, "update")
                End If

                updateLatestByKey(activityKey)
                If isClientVendorLogin Then
                    logAppHistory(companyKey, userKey, "Activities", "client.activities.edit", activityKey, activity("Subject"), "", "i-activities")
                Else
                    logAppHistory(companyKey, userKey, "Activities", "cm.activities.edit", activityKey, activity("Subject"), "", "i-activities")
                End If
                activityUpdatedRTN(companyKey, userKey, activityKey)

            Else
                response("errors") = cf.errors.ToArray
            End If
        Catch ex As Exception
            ' Any exception becomes a generic "-1" row error. Steps already run before the
            ' failure, such as the link deletion, are not undone here.
            appendError("-1", "row")
        End Try


        Return setResponse()
    End Function

    ''' <summary>
    ''' Client-login version of updateData. It follows the same access, link, notification and
    ''' history steps, but it skips custom field validation and saving entirely, and it always logs
    ''' under the client history route.
    ''' </summary>
    Public Function updateClientData(ByVal request As ASObject) As ASObject
        If initRequest(request) = False Then
            Return response
        Else
            activity = parms("activity")
        End If

        Dim oldCKey As Object = activity("ContactCompanyKey")
        Dim bResend As Boolean = Utilities.OverrideBlank(parms("resendNotifications"), False, "")
        Try
            Dim activityKey As Long = Utilities.OverrideNull(activity("ActivityKey"), 0)

            If activityKey > 0 And checkAccess("tActivity", activityKey) = False Then
                Return setResponseAccessDenied()
            End If

            'remove all links so we can insert the new ones
            dm.RemoveParameters()
            dm.AddParameter("@ActivityKey", activityKey)
            dm.ExecNonQuery("sptActivityLinkDelete")

            activityKey = updateActivity()

            data("ActivityKey") = activityKey
            activity("ActivityKey") = activityKey

            addAdditionalLinks(activity)

            If Utilities.OverrideBlank(parms("updateLinks"), 0, "") = 1 Then
                response = updateLink(request)
            End If

            'custom fields are not saved for the client

            dm.RemoveParameters()
            dm.AddParameter("@ActivityKey", activityKey)
            dm.AddParameter("@SendNotification", Utilities.OverrideBlank(activity("sendNotifications"), 1, ""))
            dm.ExecNonQuery("sptActivityUpdateSendNotification")

            If bResend = True Then
                Dim ac As New CommonObjects.ActivityCore
                ac.userKey = userKey
                ac.companyKey = companyKey
                ac.sendEmailNotification(activityKey, "update")
            End If

            updateLatestByKey(activityKey)
            logAppHistory(companyKey, userKey, "Activities", "client.activities.edit", activityKey, activity("Subject"), "", "i-activities")
            activityUpdatedRTN(companyKey, userKey, activityKey)

        Catch ex As Exception
            appendError("-1", "row")
        End Try


        Return setResponse()
    End Function

    Public Function updateEDI(ByVal request As ASObject) As ASObject
        If initRequest(request, , False) = False Then Return response

        ' A non-blank ActivityKey means an existing record, which goes through the normal single
        ' save. A new record is instead placed under parameters.data of the same request and
        ' handed to AddMultiple.updateMultiple.
        If Utilities.OverrideBlank(parms("activity")("ActivityKey")).Length > 0 Then
            'just pass it along to regular update data
            Return updateData(request)
        Else
            request("parameters").Add("data", parms("activity"))
            Dim multiAdd As New AddMultiple
            Return multiAdd.updateMultiple(request)
        End If

    End Function

    ''' <summary>
    ''' Creates one activity per non-blank line of the notes text, each copying shared fields from a
    ''' template item, and returns the created items as returnList.
    ''' </summary>
    Public Function addMultipleFromHistory(ByVal request As ASObject) As ASObject
        If initRequest(request, , False) = False Then Return response
        addMultipleFromHistoryInternal()
        Return setResponse()
    End Function

    Protected Sub addMultipleFromHistoryInternal()
        ' notes holds one activity per line. The template item supplies the assignee, type, date,
        ' priority, originator, folder, client visibility, reminder, project and task for every
        ' created activity.
        Dim notes As String = Utilities.OverrideBlank(parms("notes"))
        Dim copyItem As ASObject = parms("item")

        Dim item As ASObject
        Dim sp As Activity
        Dim rro As RemoteObjectRequest
        Dim roResponse As ASObject

        Dim activityKey As Long

        Dim alReturn As New ArrayList
        Dim links As ASObject
        Dim emailTo As Object
        links = parms("links")
        emailTo = parms("emailTo")
        Dim entity As String
        entity = Utilities.OverrideBlank(parms("activityEntity"), "Activity")
        If notes.Length > 0 Then
            ' The text is split on line feeds only, and blank lines are skipped. For example,
            ' "Call A", "Call B", an empty line and "Call C" give three activities.
            Dim aNotes() As String = notes.Split(vbLf)
            Dim note As String
            For i As Int16 = 0 To aNotes.Length - 1
                note = Utilities.OverrideBlank(aNotes(i))

                If note.Length > 0 Then
                    item = New ASObject
                    item("AssignedUserKey") = copyItem("AssignedUserKey")
                    item("ActivityTypeKey") = copyItem("ActivityTypeKey")
                    item("ActivityDate") = copyItem("ActivityDate")
                    item("Priority") = copyItem("Priority")
                    item("OriginatorUserKey") = copyItem("OriginatorUserKey")
                    item("OriginatorUserName") = copyItem("OriginatorUserName")
                    item("AllDayEvent") = copyItem("AllDayEvent")
                    item("CMFolderKey") = copyItem("CMFolderKey")
                    item("VisibleToClient") = copyItem("VisibleToClient")

                    item("ReminderMinutes") = copyItem("ReminderMinutes")

                    item("ProjectKey") = copyItem("ProjectKey")
                    item("ProjectNumber") = copyItem("ProjectNumber")
                    item("ProjectName") = copyItem("ProjectName")

                    item("TaskKey") = copyItem("TaskKey")
                    item("AssignedUserName") = Utilities.OverrideBlank(copyItem("AssignedUserName"), "")
                    item("TaskID") = Utilities.OverrideBlank(copyItem("TaskID"), "")
                    item("TaskName") = Utilities.OverrideBlank(copyItem("TaskName"), "")
                    Dim cf As New CFManager
                    Dim fieldSetKey As Long = cf.getFieldSetKey("Activity", companyKey)
                    ' Each created activity gets a freshly loaded, empty custom field set for the
                    ' company's Activity field set.
                    item("CF") = cf.loadCF(fieldSetKey, 0, , userKey)

                    ' A note longer than 2000 characters is split: a 2500-character line gives a
                    ' 2000-character subject and the remaining 500 characters as Notes. A shorter
                    ' line becomes the subject alone, with no Notes set.
                    If note.Length > 2000 Then
                        item("Subject") = note.Substring(0, 2000)
                        item("Notes") = note.Substring(2000)

                    Else
                        item("Subject") = note
                    End If

                    ' Each activity is saved through a new RemoteObjectRequest carrying the
                    ' current company and user, so the nested handler runs its own request setup
                    ' instead of sharing this instance's parms.
                    rro = New RemoteObjectRequest(companyKey, userKey)
                    rro.clearParams()
                    rro.addParam("activity", item)
                    If links IsNot Nothing Then
                        rro.addParam("links", links)
                    End If
                    If emailTo IsNot Nothing Then
                        rro.addParam("emailTo", emailTo)
                    End If
                    If entity = "ToDo" Then
                        Dim prod As New Projects.Production
                        prod.userKey = userKey
                        prod.companyKey = companyKey
                        roResponse = prod.updateToDo(rro)
                    Else
                        sp = New Activity
                        roResponse = sp.update(rro)
                    End If
                    If roResponse.Contains("data") Then
                        ' The new key is taken from data.ActivityKey when present, otherwise from
                        ' a top-level ActivityKey, otherwise 0. An item is returned whenever the
                        ' response has data, even when no positive key was found.
                        activityKey = Utilities.OverrideBlank(roResponse("data")("ActivityKey"), Utilities.OverrideBlank(roResponse("ActivityKey"), 0, ""), "")
                        If activityKey > 0 Then
                            item("ActivityKey") = activityKey
                            item("EntityKey") = activityKey
                        End If
                        alReturn.Add(item)
                    End If
                End If
            Next
        End If

        response("returnList") = alReturn.ToArray

    End Sub

    ''' <summary>
    ''' Adds email recipients to an activity from one related entity: the project team, task users,
    ''' one contact, one lead, or the assignee or originator. Each matching row is inserted through
    ''' sptActivityEmailUpdate, and the activity's refreshed recipient table is returned. It returns
    ''' response directly rather than through setResponse.
    ''' </summary>
    Public Function addEmail(ByVal request As ASObject) As ASObject
        If initRequest(request, , False) = False Then
            Return response
        End If

        Dim activityKey As Long = parms("ActivityKey")
        Dim entity As String = parms("Entity")
        Dim useFolders As Integer = parms("UseActivityFolders")
        Dim sKey As Integer = parms("EntityKey")
        Dim sAllFoldersKeys As String = ""
        ' Only folders with CanView = 1 count. Their keys are joined with ", ", so visible folders
        ' 3 and 8 give "3, 8" for the IN filter below.
        Dim al As ArrayList = New ArrayList(getArrayFromDataTable(LookupUtils.initLoadTable("tCMFolderContact", userKey, companyKey)))
        Dim alreturn As ArrayList = New ArrayList
        Dim returnSA As String()

        For Each item In al
            If item("CanView") = 1 Then
                alreturn.Add(item("CMFolderKey").ToString)
            End If
        Next
        returnSA = alreturn.ToArray(GetType(String))

        sAllFoldersKeys = Join(returnSA, ", ")

        Dim sql As String = Nothing
        '00=project, 01=task, 02=contact, 03=lead, 04=Assigned, 05=originator

        Select Case entity.ToLower
            ' The project, task, contact and lead cases apply the folder filter only when
            ' UseActivityFolders is non-zero. With no visible folders, only rows with a null
            ' CMFolderKey match.
            Case "project"
                sql = "Select u.UserKey"
                sql &= " from vUserName u (nolock) "
                sql &= " inner join tAssignment a (nolock) On u.UserKey = a.UserKey"
                ' Candidates must be active and either owned by or belonging to the current
                ' company.
                sql &= " Where u.Active = 1 And (u.OwnerCompanyKey = " & companyKey & " Or u.CompanyKey = " & companyKey & ")"
                sql &= " And a.ProjectKey = " & sKey
                If useFolders Then
                    If sAllFoldersKeys.Length > 0 Then
                        sql &= " And (CMFolderKey Is null Or CMFolderKey In (" & sAllFoldersKeys & "))"
                    Else
                        sql &= " And CMFolderKey Is null"
                    End If
                End If
            Case "task"
                sql = "Select u.UserKey"
                sql &= " from vUserName u (nolock) "
                sql &= " inner join tTaskUser a (nolock) On u.UserKey = a.UserKey"
                sql &= " Where u.Active = 1 And (u.OwnerCompanyKey = " & companyKey & " Or u.CompanyKey = " & companyKey & ")"
                sql &= " And a.TaskKey = " & sKey
                If useFolders Then
                    If sAllFoldersKeys.Length > 0 Then
                        sql &= " And (CMFolderKey Is null Or CMFolderKey In (" & sAllFoldersKeys & "))"
                    Else
                        sql &= " And CMFolderKey Is null"
                    End If
                End If

            Case "contact"
                sql = "Select u.UserKey"
                sql &= " from vUserName u (nolock) "
                sql &= " Where u.UserKey = " & sKey
                If useFolders Then
                    If sAllFoldersKeys.Length > 0 Then
                        sql &= " And (CMFolderKey Is null Or CMFolderKey In (" & sAllFoldersKeys & "))"
                    Else
                        sql &= " And CMFolderKey Is null"
                    End If
                End If

            Case "lead"
                sql = "Select ul.UserLeadKey"
                sql &= " from tUserLead ul (nolock) "
                sql &= " Where ul.UserLeadKey = " & sKey
                If useFolders Then
                    If sAllFoldersKeys.Length > 0 Then
                        sql &= " And (CMFolderKey Is null Or CMFolderKey In (" & sAllFoldersKeys & "))"
                    Else
                        sql &= " And CMFolderKey Is null"
                    End If
                End If

            ' Assigned and originator resolve to the single user whose key was passed, with no
            ' folder filter.
            Case "assigned"
                sql = "Select u.UserKey"
                sql &= " from vUserName u (nolock) "
                sql &= " Where u.UserKey = " & sKey
            Case "originator"
                sql = "Select u.UserKey"
                sql &= " from vUserName u (nolock) "
                sql &= " Where u.UserKey = " & sKey
            Case Else
        End Select

        dt = dm.ExecuteDataTable(CommandType.Text, sql)


        For Each dr As DataRow In dt.Rows
            dm.RemoveParameters()
            dm.AddParameter("@ActivityKey", activityKey)
            ' Which column exists decides the recipient kind. The lead query returns only
            ' UserLeadKey, so UserKey is sent as 0, and the user queries send UserLeadKey as 0.
            dm.AddParameter("@UserKey", If(dt.Columns.Contains("UserKey"), dr("UserKey"), 0))
            dm.AddParameter("@UserLeadKey", If(dt.Columns.Contains("UserLeadKey"), dr("UserLeadKey"), 0))
            dm.AddParameter("@Action", "insert")
            dm.ExecNonQuery(CommandType.StoredProcedure, "sptActivityEmailUpdate")
        Next


        dm.RemoveParameters()
        dm.AddParameter("@ActivityKey", activityKey)

        ' The detail procedure is read again so that the returned email table includes the
        ' recipients just inserted.
        Dim ds As DataSet = dm.ExecuteDataset("sptActivityGetDetail")
        addTable(ds.Tables(1), "email")

        Return response

    End Function

    ''' <summary>
    ''' Deletes every activity linked to one entity, as far as the current user's rights allow. For
    ''' each activity it reads the details used for logging, then calls sptActivityDeleteForEntity
    ''' with the user's delete and edit-others rights as flags. Only when that procedure returns 1
    ''' does it log the deletion and remove the activity's attachments.
    ''' </summary>
    Public Sub deleteAllForAnEntity(ByVal Entity As String, ByVal EntityKey As Long)
        dm.RemoveParameters()

        Dim drTable As DataTable
        Dim dRow As DataRow
        Dim dr As DataRow
        Dim activityKey As Long
        Dim projectNumber As String = ""
        Dim sSubject As String = ""
        Dim sActivityEntity As String = "Activity"
        Dim taskKey As Integer = 0
        Dim projectKey As Integer = 0

        dm.AddParameter("@Entity", Entity)
        dm.AddParameter("@EntityKey", EntityKey)
        drTable = dm.ExecuteDataTable("sptActivityGetAllForEntity")

        For Each dRow In drTable.Rows
            ' A row with a null ActivityKey becomes 0. The lookup is skipped, and the variables
            ' keep the values they held before.
            activityKey = Utilities.OverrideNull(dRow.Item("ActivityKey"), 0)
            If activityKey > 0 Then
                dm.RemoveParameters()
                dm.AddParameter("@ActivityKey", activityKey)
                dr = dm.ExecuteDataRow("sptActivityGet")
                taskKey = Utilities.OverrideBlank(dr("TaskKey"), 0, "")
                projectKey = Utilities.OverrideBlank(dr("ProjectKey"), 0, "")
                projectNumber = ""
                If projectKey > 0 Then
                    projectNumber = f.GetProjectNumber(Utilities.OverrideBlank(dr("ProjectKey"), 0, ""))
                End If
                sSubject = Utilities.OverrideBlank(dr("Subject"))
                sActivityEntity = Utilities.OverrideBlank(dr("ActivityEntity"), "Activity")
            End If


            dm.RemoveParameters()
            dm.AddParameter("@ActivityKey", activityKey)
            dm.AddParameter("@Entity", Entity)
            dm.AddParameter("@EntityKey", EntityKey)
            dm.AddParameter("@UserKey", userKey)

            ' The rights are checked per row and passed as 0 or 1 flags, so the procedure receives
            ' the decision as data.
            If hasRight("deleteActivities") Then
                dm.AddParameter("@CanDelete", 1)
            Else
                dm.AddParameter("@CanDelete", 0)
            End If

            If hasRight("editOtherActivities") Then
                dm.AddParameter("@CanEditOthers", 1)
            Else
                dm.AddParameter("@CanEditOthers", 0)
            End If

            dm.ExecNonQuery("sptActivityDeleteForEntity")

            ' Only a return value of 1 counts as deleted. Any other value leaves the activity
            ' unlogged and its attachments in place.
            If dm.ReturnValue = 1 Then
                If sActivityEntity = "ToDo" Then
                    If taskKey > 0 Then
                        LogEvent(userKey, "Activity", activityKey, "Deleted ToDo", projectKey, "To Do deleted Subject """ & sSubject & """", projectNumber)
                    Else
                        LogEvent(userKey, "Activity", activityKey, "Deleted Project ToDo", projectKey, "Project To Do deleted Subject """ & sSubject & """", projectNumber)
                    End If
                Else
                    If sActivityEntity = "Diary" Then
                        LogEvent(userKey, "Activity", activityKey, "Deleted Conversation", projectKey, "Conversation deleted Subject: " & sSubject, projectNumber)
                    Else
                        LogEvent(userKey, "Activity", activityKey, "Deleted Activity", projectKey, "Activity deleted Subject: " & sSubject)
                    End If
                End If

                'delete the attachments
                DeleteAttachments("tActivity", dRow("ActivityKey"), companyKey, userKey)
            End If
        Next

    End Sub

    ''' <summary>
    ''' This functtion is called when u reply on a conversation
    ''' </summary>
    ''' <param name="request"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function reply(ByVal request As ASObject) As ASObject
        If initRequest(request) = False Then
            Return response
        End If

        Dim oData As ASObject = parms("data")

        Dim sEntity As String = Utilities.OverrideBlank(parms("activityEntity"), "ToDo")

        If checkAccess("tActivity", Utilities.OverrideBlank(oData("parentActivityKey"), 0, "")) = False Then
            Return setResponseAccessDenied()
        End If

        dm.RemoveParameters()
        dm.AddParameter("@ParentActivityKey", Utilities.OverrideBlank(oData("parentActivityKey"), 0, ""))
        dm.AddParameter("@UserKey", userKey)
        dm.AddParameter("@Notes", Utilities.DBValue(oData("notes")))

        dm.ExecNonQuery("sptActivityReply")

        Dim activityKey As Long = dm.ReturnValue

        If activityKey < 0 Then
            Utilities.logError("Error duing Conversation reply. Unable to find parent. ParentActivityKey = " & Utilities.OverrideBlank(oData("parentActivityKey"), 0, ""))
            appendError("Error duing Conversation reply. Unable to find parent. ParentActivityKey = " & Utilities.OverrideBlank(oData("parentActivityKey"), 0, ""), "row")
            Return setResponse()
        End If

        data("activityKey") = activityKey

        'Return boards for actvity
        If sEntity = "ToDo" Then
            ' ChildOnly = 1 asks sptActivityGetToDoComments for the replies rather than the parent
            ' item, and the rows are returned under the name table.
            dm.RemoveParameters()
            dm.AddParameter("@ActivityKey", activityKey)
            dm.AddParameter("@ChildOnly", 1)
            addTable(dm.ExecuteDataTable("sptActivityGetToDoComments"), "table")
            If Utilities.OverrideBlank(parms("returnProjectAutoSubscribe"), False, "") Then
                Dim sSql As String = "SELECT a.UserKey " &
                                     "FROM tAssignment a (nolock) " &
                                     "INNER JOIN tActivity act (nolock) ON a.ProjectKey = act.ProjectKey " &
                                     "WHERE act.ActivityKey = " & activityKey.ToString & " AND ((act.ActivityEntity = 'Diary' AND a.SubscribeDiary = 1) " &
                                            "    OR     (act.ActivityEntity = 'ToDo' AND a.SubscribeToDo = 1))"

                addTable(dm.ExecuteDataTable(CommandType.Text, sSql), "autoSubscribe")
            End If
        End If

        Dim aEmails As Object() = parms("emails")
        If aEmails IsNot Nothing Then
            For Each email In aEmails
                dm.RemoveParameters()
                dm.AddParameter("@ActivityKey", activityKey)
                dm.AddParameter("@UserKey", Utilities.DBValue(email("UserKey")))
                dm.AddParameter("@UserLeadKey", Utilities.DBValue(email("UserLeadKey")))
                dm.AddParameter("@Action", "insert")
                ' OriginalUser 0 is sent with every added recipient, on the reply and on no other
                ' path here.
                dm.AddParameter("@OriginalUser", 0)
                dm.ExecNonQuery("sptActivityEmailUpdate")
            Next
        End If

        dm.RemoveParameters()
        dm.AddParameter("@ActivityKey", activityKey)
        dm.AddParameter("@SendNotification", Utilities.OverrideBlank(parms("sendNotification"), 1, ""))
        dm.ExecNonQuery("sptActivityUpdateSendNotification")


        If Utilities.OverrideBlank(oData("SendCommentNotification"), 1, "") > 0 Or Utilities.OverrideBlank(parms("sendNotification"), 1, "") > 0 Or sEntity = "Activity" Then
            Dim ac As New CommonObjects.ActivityCore
            ac.userKey = userKey
            ac.companyKey = companyKey
            ac.sendEmailNotification(activityKey, "Added")
        End If

        activityUpdatedRTN(companyKey, userKey, activityKey)

        Return setResponse()

    End Function

    ''' <summary>
    ''' Deletes one reply after a record access check. The Boolean from deleteActivityByKey is not
    ''' checked, so a refusal reaches the client only through any error it appended.
    ''' </summary>
    Public Function deleteReply(ByVal request As ASObject) As ASObject
        If initRequest(request) = False Then
            Return response
        End If


        Dim activityKey As Long

        activityKey = Utilities.OverrideBlank(parms("activityKey"), 0, "")
        If checkAccess("tActivity", activityKey) = False Then
            Return setResponseAccessDenied()
        End If
        deleteActivityByKey(activityKey, userKey, companyKey)

        Return setResponse()

    End Function

    ''' <summary>
    ''' Deletes one activity when the user holds the delete right for the login type and either has
    ''' editOtherActivities or is the originator. Being the assignee alone is not enough. It logs
    ''' the deletion by kind, reads the links before the delete call and passes them to
    ''' updateLatestByLinks afterwards, and removes attachments. It returns False on refusal, and
    ''' True on success or when no activity row was found.
    ''' </summary>
    Public Function deleteActivityByKey(ByVal activityKey As Long, ByVal lUserKey As Long, ByVal lCompanyKey As Long) As Boolean

        dm.RemoveParameters()
        dm.AddParameter("@ActivityKey", activityKey)
        Dim dr As DataRow = dm.ExecuteDataRow("sptActivityGet")
        Dim bCanDelete As Boolean
        Dim sProjectNumber As String = ""

        ' The project number is looked up only for activities tied to a project, because it is
        ' used only in the log text.
        If dr IsNot Nothing AndAlso Utilities.OverrideBlank(dr("ProjectKey"), 0, "") > 0 Then
            sProjectNumber = f.GetProjectNumber(Utilities.OverrideBlank(dr("ProjectKey"), 0, ""))
        End If

        Dim sRight As String = ""
        If isClientVendorLogin Then
            sRight = "client_editconversations"
        Else
            sRight = "deleteActivities"
        End If
        ' The right check comes after the activity read, so the read happens even for users who
        ' are then refused. A refusal here returns False without adding the "-2" error.
        If hasRight(sRight, True) = False Then
            Return False
        End If

        ' When no row came back, the method skips everything and still returns True.
        If dm.Populated Then
            If hasRight("editOtherActivities") Then
                bCanDelete = True
            Else
                If Utilities.OverrideNull(dr("OriginatorUserKey"), 0) = lUserKey Then
                    bCanDelete = True
                Else
                    bCanDelete = False
                End If
            End If

            ' Logging happens before sptActivityDelete, and each message uses the subject looked
            ' up by activity key at that moment.
            If bCanDelete Then
                'delete It
                If dr("ActivityEntity") = "ToDo" Then
                    If Utilities.OverrideBlank(dr("TaskKey"), 0, "") > 0 Then
                        LogEvent(userKey, "Activity", activityKey, "Deleted ToDo", Utilities.OverrideBlank(dr("ProjectKey"), 0, ""), "To Do deleted Subject """ & f.GetActivitySubject(activityKey) & """", sProjectNumber)
                    Else
                        LogEvent(userKey, "Activity", activityKey, "Deleted Project ToDo", Utilities.OverrideBlank(dr("ProjectKey"), 0, ""), "Project To Do deleted Subject """ & f.GetActivitySubject(activityKey) & """", sProjectNumber)
                    End If
                Else
                    If dr("ActivityEntity") = "Diary" Then
                        LogEvent(userKey, "Activity", activityKey, "Deleted Conversation", Utilities.OverrideBlank(dr("ProjectKey"), 0, ""), "Conversation deleted Subject: " & f.GetActivitySubject(activityKey), sProjectNumber)
                    Else
                        LogEvent(userKey, "Activity", activityKey, "Deleted Activity", 0, "Activity deleted Subject: " & f.GetActivitySubject(activityKey))
                    End If
                End If

                'delete the links
                dm.RemoveParameters()
                dm.AddParameter("@ActivityKey", activityKey)
                Dim links As DataTable
                ' The links are captured before the delete so they can be handed to
                ' updateLatestByLinks after the activity is gone.
                links = dm.ExecuteDataTable("sptActivityGetLinks")
                dm.RemoveParameters()
                dm.AddParameter("@ActivityKey", activityKey)
                dm.ExecNonQuery("sptActivityDelete")

                'delete the attachments
                DeleteAttachments("tActivity", activityKey, lCompanyKey, lUserKey)

                updateLatestByLinks(links)

            Else
                appendError("-2", "row")
                Return False
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Returns candidate email recipients by type: staff of the current company, contacts it owns
    ''' (optionally of one client company, limited to visible contact folders), a project team, or
    ''' the users of a task. Results are ordered by UserName under the name table. An unknown type
    ''' runs no query and adds no table.
    ''' </summary>
    Public Function getEmailToList(ByVal request As ASObject) As ASObject
        If initRequest(request, , False) = False Then
            Return response
        End If

        Dim dbSession As New DBSession
        dbSession.Load("user", userKey, False)
        Dim lCompanyKey As Long = Utilities.OverrideBlank(parms("salesCompanyKey"), 0, "")
        Dim projectKey As Long = Utilities.OverrideBlank(parms("projectKey"), 0, "")
        Dim taskKey As Long = Utilities.OverrideBlank(parms("taskKey"), 0, "")
        Dim sUserType As String = Utilities.OverrideBlank(parms("type"))
        Dim sAllFoldersKeys As String = ""

        Dim isOnTeam As Boolean = False
        ' When the task check for taskKey returns False, a task request falls back to the full
        ' staff list.
        If taskKey > 0 Then
            isOnTeam = f.GetTaskUserHasAssigned(taskKey)
            If isOnTeam = False Then
                If sUserType = "task" Then
                    sUserType = "staff"
                End If
            End If
        End If

        ' With contact folders in use, a synthetic "No Folder" entry with key 0 is put first, so
        ' the key list always starts with 0. Visible folders 4 and 9 give "0,4,9". Without contact
        ' folders the list stays empty, and contacts are limited to a null CMFolderKey.
        If dbSession.UseContactFolders = True Then
            Dim al As ArrayList = New ArrayList(getArrayFromDataTable(LookupUtils.initLoadTable("tCMFolderContact", userKey, companyKey)))
            Dim aso As New ASObject

            aso("FolderName") = "No Folder"
            aso("CMFolderKey") = 0
            aso("Entity") = "tCompany"
            aso("FolderType") = "Public"
            aso("CanView") = 1
            aso("CanAdd") = 1

            al.Insert(0, aso)

            For Each item As ASObject In al
                If item("CanView") = 1 Then
                    If sAllFoldersKeys.Length = 0 Then
                        sAllFoldersKeys = item("CMFolderKey").ToString
                    Else
                        sAllFoldersKeys &= "," & item("CMFolderKey").ToString
                    End If
                End If

            Next


        End If

        Dim sql As String = ""
        '00=project, 01=task, 02=contact, 03=lead, 04=Assigned, 05=originator

        Select Case sUserType
            Case "staff"
                sql = "Select UserKey, u.UserName, ISNULL(u.Email, '') as Email, u.UserRole as Role, u.CompanyName, 1 as Editable"
                sql &= " from vUserName u (nolock) "
                sql &= " Where u.Active = 1 AND u.CompanyKey = " & companyKey.ToString
            ' contacts and nonclientcontact run the same query. A positive salesCompanyKey narrows
            ' it to one client company.
            Case "contacts", "nonclientcontact"
                sql = "Select UserKey, UserName, ISNULL(u.Email, '') as Email, u.UserRole as Role, u.CompanyName, 1 as Editable"
                sql &= " from vUserName u (nolock) "
                sql &= " Where u.Active = 1 AND u.OwnerCompanyKey = " & companyKey.ToString
                If lCompanyKey > 0 Then
                    sql &= " AND u.CompanyKey = " & lCompanyKey.ToString
                End If
                If sAllFoldersKeys.Length > 0 Then
                    sql &= " AND (CMFolderKey is null OR CMFolderKey in (" & sAllFoldersKeys & "))"
                Else
                    sql &= " AND CMFolderKey is null"
                End If
            Case "team"
                sql = "Select u.UserKey, UserName, ISNULL(u.Email, '') as Email, 1 as Editable"
                sql &= " from vUserName u (nolock) "
                sql &= " inner join tAssignment a (nolock) on u.UserKey = a.UserKey"
                sql &= " Where u.Active = 1 AND (u.OwnerCompanyKey = " & companyKey.ToString & " OR u.CompanyKey = " & companyKey.ToString & ")"
                sql &= " and a.ProjectKey = " & projectKey.ToString
            ' DISTINCT keeps one row per user even if they are attached to the task more than
            ' once.
            Case "task"
                sql = "Select DISTINCT u.UserKey, UserName, ISNULL(u.Email, '') as Email, 1 as Editable"
                sql &= " from vUserName u (nolock) "
                sql &= " inner join tTaskUser tu (nolock) on u.UserKey = tu.UserKey"
                sql &= " Where u.Active = 1 AND tu.TaskKey = " & taskKey.ToString

        End Select

        If sql.Length > 0 Then
            sql &= " Order By UserName"
            dm.RemoveParameters()
            dt = dm.ExecuteDataTable(CommandType.Text, sql)
            addTable(dt, "table")
        End If

        Return response
    End Function

    ''' <summary>
    ''' Applies the given Action to each user or lead in EmailToList through sptActivityEmailUpdate.
    ''' Blank keys are sent as 0, and an empty list does nothing. Record access is checked only for
    ''' a positive ActivityKey.
    ''' </summary>
    Public Function updateEmailToList(ByVal request As ASObject) As ASObject
        If initRequest(request, , False) = False Then
            Return response
        End If

        Dim activityKey As Long = Utilities.OverrideBlank(parms("ActivityKey"), 0, "")
        If activityKey > 0 And checkAccess("tActivity", activityKey) = False Then
            Return setResponseAccessDenied()
        End If
        Dim emailToList As Array = parms("EmailToList")
        Dim action As String = parms("Action")
        Dim l As Long
        Dim sSQL As String = ""

        If emailToList.Length > 0 Then

            For l = 0 To emailToList.Length - 1
                Dim item As ASObject = emailToList(l)

                dm.RemoveParameters()
                dm.AddParameter("@ActivityKey", activityKey)
                dm.AddParameter("@UserKey", Utilities.OverrideBlank(item("UserKey"), 0, ""))
                dm.AddParameter("@UserLeadKey", Utilities.OverrideBlank(item("UserLeadKey"), 0, ""))
                dm.AddParameter("@Action", action)
                dm.ExecNonQuery(CommandType.StoredProcedure, "sptActivityEmailUpdate")
            Next
        End If

        Return setResponse()

    End Function

    ''' <summary>
    ''' Returns an empty custom field set for the Activity field set under data.activity.CF, for
    ''' forms that edit several activities at once.
    ''' </summary>
    Public Function getMultipleActivityCustomFields(ByVal request As ASObject) As ASObject
        If initRequest(request, , False) = False Then
            Return response
        End If
        Dim fieldSetKey As Long
        Dim cf As New CFManager
        Dim sValues As ArrayList = New ArrayList

        fieldSetKey = cf.getFieldSetKey("Activity", companyKey)
        Dim cfValues As New ASObject
        cfValues("CF") = cf.loadCF(fieldSetKey, 0, , userKey)
        data.Add("activity", cfValues)

        Return response
    End Function

    ''' <summary>
    ''' Applies one set of changes to many activities at once. Every key must pass checkAccess, and
    ''' without editOtherActivities the user must be assignee or originator on all of them. A folder
    ''' move may need moveFoldersActivities. The allowed changes are written in one UPDATE joined to
    ''' a temporary key table, then custom fields are saved per activity. Any exception returns its
    ''' message as a row error.
    ''' </summary>
    Public Function updateMultiple(ByVal request As ASObject) As ASObject
        If initRequest(request, , False) = False Then
            Return response
        End If

        Try
            Dim dbSession As New DBSession
            Dim options As ASObject = parms("options")

            ' keys is a comma-separated list of activity keys, such as "12,15,40". One failed
            ' access check refuses the whole batch.
            Dim sKeys As String = parms("keys")
            Dim CMFolderKey As Long = Utilities.OverrideBlank(options("CMFolderKey"), 0, "")
            Dim aKeys() As String = sKeys.Split(",")
            Dim sSQL As String = ""
            For Each key In aKeys
                If checkAccess("tActivity", key) = False Then
                    Return setResponseAccessDenied()
                End If
            Next
            ' The connection is kept open because the temporary table #EntityKeys exists only for
            ' the connection that created it. Every later statement that joins to it needs that
            ' same connection.
            dm.AutoCloseConnection = False
            'create temp table for ids passed in
            sSQL = "if object_id('tempdb.dbo.#EntityKeys', 'U') is not null drop table #EntityKeys"
            dm.RemoveParameters()
            dm.ExecNonQuery(CommandType.Text, sSQL, True)

            sSQL = "create table #EntityKeys (EntityKey int not null)"
            dm.ExecNonQuery(CommandType.Text, sSQL, True)
            If aKeys.Length > 0 Then
                sSQL = ""
                For i = 0 To aKeys.Length - 1
                    ' Each key is converted with CLng before it goes into the INSERT text, so
                    ' every value added is a whole number.
                    sSQL &= "INSERT INTO #EntityKeys (EntityKey) VALUES (" & CLng(aKeys.GetValue(i)) & ") " & vbCrLf
                Next
                dm.ExecNonQuery(CommandType.Text, sSQL, True)
            End If
            sSQL = "Select a.ActivityKey, a.AssignedUserKey, a.OriginatorUserKey, a.CMFolderKey "
            sSQL &= "from tActivity a (nolock) INNER JOIN #EntityKeys k ON (a.ActivityKey = k.EntityKey)"


            Dim dvRights As DataView = dm.ExecuteDataView(CommandType.Text, sSQL)
            If hasRight("editOtherActivities") = False Then
                ' The filter keeps rows the user neither is assigned to nor created. One such row
                ' blocks the whole batch with error "-3", and the connection is set back to
                ' auto-close before returning.
                dvRights.RowFilter = "AssignedUserKey <> " & userKey & " and OriginatorUserKey <> " & userKey
                If dvRights.Count > 0 Then
                    appendError("-3", "row")
                    dm.AutoCloseConnection = True
                    Return response
                End If
            End If

            'check to see if we have the necessary rights to move files to this folder
            Dim bMoveForAll As Boolean = False
            ' The target folder is looked up in the activity folder list, with a "No Folder" entry
            ' of key 0 put first so that moving to no folder also finds a match.
            If options("changeActivityFolder") Then
                Dim al As ArrayList = New ArrayList(getArrayFromDataTable(LookupUtils.initLoadTable("tCMFolderActivity", userKey, companyKey)))
                Dim aso As ASObject = Nothing
                Dim so As ASObject
                so = New ASObject
                so("FolderName") = "No Folder"
                so("CMFolderKey") = 0
                so("Entity") = "tActivity"
                so("FolderType") = "Public"
                so("CanView") = 1
                so("CanAdd") = 1
                al.Insert(0, so)

                For Each item In al
                    If item("CMFolderKey") = CMFolderKey Then
                        aso = item
                        Exit For
                    End If
                Next
                If Not IsNothing(aso) Then
                    ' A target folder with a positive UserKey counts as a personal folder. In that
                    ' case a requested assignee change gives the activities to the current user
                    ' instead of the chosen one.
                    If aso.Item("UserKey") > 0 Then
                        bMoveForAll = True
                    End If
                    If hasRight("moveFoldersActivities") = False Then
                        If Utilities.OverrideNull(aso.Item("UserKey"), 0) > 0 Then
                            dm.RemoveParameters()
                            ' Without moveFoldersActivities, moving into a personal folder is
                            ' refused with "-4" if any selected activity is now in a folder whose
                            ' UserKey is 0 or null.
                            dvRights = dm.ExecuteDataView(CommandType.Text, "Select f.CMFolderKey from tActivity a (nolock) INNER JOIN #EntityKeys k On (a.ActivityKey = k.EntityKey) INNER JOIN tCMFolder f (nolock) On (a.CMFolderKey = f.CMFolderKey) Where ISNULL(f.UserKey, 0) = 0 ")
                            If dm.Populated Then
                                appendError("-4", "row")
                                dm.AutoCloseConnection = True
                                Return response
                            End If
                        End If
                    End If
                End If

            End If

            'begin looking at individual updates

            Dim updateSQL As String = ""
            ' comma starts empty and becomes ", " after the first part, so separators go only
            ' between assignments. Originator 15 plus Completed gives "a.OriginatorUserKey = 15,
            ' a.Completed = 1, a.DateCompleted = '…'", followed by the updater and date parts.
            Dim comma As String = ""
            ' Assignee, originator and GL company are changed only when their flag is set and the
            ' new key is positive, so these options cannot clear those fields to 0.
            If options("changeAssignedTo") And Utilities.OverrideBlank(options("AssignedUserKey"), 0, "") > 0 Then
                If bMoveForAll Then
                    updateSQL &= comma & "a.AssignedUserKey = " & userKey
                Else
                    updateSQL &= comma & "a.AssignedUserKey = " & Utilities.SQLValue(options("AssignedUserKey"))
                End If
                comma = ", "
            End If

            If options("changeOriginator") And Utilities.OverrideBlank(options("OriginatorUserKey"), 0, "") > 0 Then
                updateSQL &= comma & "a.OriginatorUserKey = " & Utilities.SQLValue(options("OriginatorUserKey"))
                comma = ", "
            End If

            If CBool(options("changeActivityFolder")) Then
                CMFolderKey = Utilities.OverrideBlank(options("CMFolderKey"), 0, "")
                updateSQL &= comma & "a.CMFolderKey = " & Utilities.SQLValue(CMFolderKey, 0)
                comma = ", "
            End If

            If CBool(options("Completed")) Then
                ' Completing stamps today's short date string as DateCompleted, not the UTC
                ' timestamp used for DateUpdated.
                updateSQL &= comma & "a.Completed = 1, a.DateCompleted = '" & Now.ToShortDateString & "'"
                comma = ", "
            End If

            If CBool(options("changeActivityType")) Then
                updateSQL &= comma & "a.ActivityTypeKey = " & Utilities.OverrideBlank(options("ActivityTypeKey"), 0, "").ToString
                comma = ", "
            End If

            If options("changeGLCompany") And Utilities.OverrideBlank(options("GLCompanyKey"), 0, "") > 0 Then
                updateSQL &= comma & "a.GLCompanyKey = " & Utilities.OverrideBlank(options("GLCompanyKey"), 0, "").ToString
                comma = ", "
            End If

            ' The updater and the UTC update time are always added, whatever options were chosen.
            updateSQL &= comma & "a.UpdatedByKey = " & Utilities.SQLValue(userKey, 0)
            comma = ", "
            updateSQL &= comma & "a.DateUpdated = '" & Utilities.ToUTCTime(Now, dbSession.TimeZoneIndex) & "'"


            comma = ", "
            If updateSQL.Length > 0 Then
                dm.RemoveParameters()
                dm.ExecNonQuery(CommandType.Text, "Update a Set " & updateSQL & " From tActivity a Inner Join #EntityKeys k On (a.ActivityKey = k.EntityKey)", True)
            End If


            ' Auto-close is restored once the temporary table is no longer needed, before the
            ' custom field calls, which do not use it.
            dm.AutoCloseConnection = True

            'custom fields
            If options.ContainsKey("CF") Then
                ' fields holds the field definitions and values holds the entered values, keyed as
                ' "f" plus FieldDefKey.
                Dim cfields As Object = options("CF")("fields")
                Dim cvalues As ASObject = options("CF")("values")

                If cfields.Length > 0 Then
                    Dim tk As Long
                    Dim key As String

                    Dim sField As String = ""
                    For t = 0 To aKeys.Length - 1
                        tk = CLng(aKeys.GetValue(t))
                        For Each field In cfields
                            ' A field is written only when options holds 1 under "change" plus its
                            ' FieldDefKey. For example, FieldDefKey 7 needs change7 = 1, and the
                            ' value is read from f7 for every selected activity.
                            sField = "change" & field("FieldDefKey").ToString
                            If options(sField) = 1 Then
                                dm.RemoveParameters()
                                dm.AddParameter("@Entity", "tActivity")
                                dm.AddParameter("@EntityKey", tk)
                                dm.AddParameter("@FieldSetKey", field("FieldSetKey"))
                                dm.AddParameter("@FieldDefKey", field("FieldDefKey"))
                                dm.AddParameter("@FieldValue", Utilities.DBValue(cvalues("f" & field("FieldDefKey"))))
                                dm.AddParameter("@UserKey", userKey)
                                dm.ExecNonQuery("spCF_tFieldValueInsertUpdate")
                            End If
                        Next
                    Next
                End If
            End If

        Catch ex As Exception
            appendError(ex.Message, "row")
        End Try
        setEndTime()
        Return response

    End Function

    ''' <summary>
    ''' Returns the thread of one activity as seen by the current user, under the name replies.
    ''' </summary>
    Public Function getReplies(ByVal request As ASObject) As ASObject
        If initRequest(request, , False) = False Then
            Return response
        End If

        dm.RemoveParameters()
        dm.AddParameter("@ActivityKey", parms("ActivityKey"))
        dm.AddParameter("@UserKey", userKey)
        addTable(dm.ExecuteDataTable("sptActivityGetThread"), "replies")
        Return setResponse()
    End Function

    Public Function loadHistory(ByVal request As ASObject) As ASObject
        If initRequest(request, , False) = False Then
            Return response
        End If

        getHistory(parms)

        Return setResponse()
    End Function

    ''' <summary>
    ''' Fills history, unreadCount, activityCount and conversationHasMore for the diary panel of an
    ''' entity. The first positive key wins, in this order: ProjectKey, ContactCompanyKey,
    ''' ContactKey, LeadKey, then the activity itself. When none is positive, history is left out
    ''' but the counts are still added as 0.
    ''' </summary>
    Public Sub getHistory(ByVal parms As ASObject)

        ' conversationMax must fit a Byte (0 to 255). A value of 0 means the default limit of 10
        ' is used for the has-more test.
        Dim activityMax As Byte = Utilities.OverrideBlank(parms("conversationMax"), 0, "")
        Dim replyOnly As Boolean = Utilities.OverrideBlank(parms("replyOnly"), False, "")
        Dim thisActivityKey As Long = Utilities.OverrideBlank(parms("activityKey"), 0, "")
        Dim search As String = Utilities.OverrideBlank(parms("searchText"))
        Dim isSearch As Boolean = False
        If search.Length > 0 Then
            isSearch = True
        End If

        Dim activityCount As Integer = 0
        Dim unreadCount As Integer = 0
        Dim entityASO As ASObject = parms("data")
        If Utilities.OverrideBlank(entityASO("ProjectKey"), 0, "") > 0 Then
            ' unreadCount and activityCount are passed into getDiary and read afterwards for the
            ' flags below.
            data.Add("history", ActivityCore.getDiary(companyKey, userKey, "tProject", entityASO("ProjectKey"), unreadCount, activityMax, activityCount, search,,, replyOnly, thisActivityKey).ToArray)
        ElseIf Utilities.OverrideBlank(entityASO("ContactCompanyKey"), 0, "") > 0 Then
            data.Add("history", ActivityCore.getDiary(companyKey, userKey, "tCompany", entityASO("ContactCompanyKey"), unreadCount, activityMax, activityCount, search,,, replyOnly, thisActivityKey).ToArray)
        ElseIf Utilities.OverrideBlank(entityASO("ContactKey"), 0, "") > 0 Then
            data.Add("history", ActivityCore.getDiary(companyKey, userKey, "tUser", entityASO("ContactKey"), unreadCount, activityMax, activityCount, search,,, replyOnly, thisActivityKey).ToArray)
        ElseIf Utilities.OverrideBlank(entityASO("LeadKey"), 0, "") > 0 Then
            data.Add("history", ActivityCore.getDiary(companyKey, userKey, "tLead", entityASO("LeadKey"), unreadCount, activityMax, activityCount, search,,, replyOnly, thisActivityKey).ToArray)
        ElseIf thisActivityKey > 0 Then
            data.Add("history", ActivityCore.getDiary(companyKey, userKey, "tActivity", thisActivityKey, unreadCount, activityMax, activityCount, search,,, replyOnly, thisActivityKey).ToArray)
        End If
        If activityCount > 0 Then
            ' More exists when the total exceeds the limit. With a max of 0 and 14 items, 14 > 10
            ' gives True. With a max of 20 and 14 items, it gives False.
            If activityCount > If(activityMax > 0, activityMax, 10) Then
                data.Add("conversationHasMore", True)
            Else
                data.Add("conversationHasMore", False)
            End If
        Else
            data.Add("conversationHasMore", False)
        End If

        data.Add("isASearch", isSearch)
        data.Add("unreadCount", unreadCount)
        data.Add("activityCount", activityCount)

    End Sub

    ''' <summary>
    ''' Stores the activity's notification flag and, when it is positive (1 when blank), sends a
    ''' notification email through ActivityCore. Action defaults to update. An explicit emails array
    ''' becomes the recipient table; otherwise Nothing is passed.
    ''' </summary>
    Public Function sendDiaryEmailNotification(ByVal request As ASObject) As ASObject
        If initRequest(request, , False) = False Then
            Return setResponse()
        End If

        Dim lSendAsEmail As Boolean = Utilities.OverrideBlank(parms("sendAsEmail"), False, "")

        Dim aEmails As Array
        aEmails = New Object() {}
        If Not parms("emails") Is Nothing Then
            aEmails = CType(parms("emails"), Array)
        End If
        Dim dtEmailTo As DataTable
        dtEmailTo = New DataTable
        If aEmails.Length > 0 Then
            ' Each listed user becomes one row. CompanyKey, Email, ClientVendorLogin and
            ' TimeZoneIndex come from that user's own record, and UserLeadKey is fixed at 0.
            dtEmailTo.Columns.Add("UserKey", GetType(Integer))
            dtEmailTo.Columns.Add("CompanyKey", GetType(Long))
            dtEmailTo.Columns.Add("UserLeadKey", GetType(Integer))
            dtEmailTo.Columns.Add("UserName", GetType(String))
            dtEmailTo.Columns.Add("Email", GetType(String))
            dtEmailTo.Columns.Add("ClientVendorLogin", GetType(Integer))
            dtEmailTo.Columns.Add("TimeZoneIndex", GetType(Integer))
            dtEmailTo.Columns.Add("Editable ", GetType(Integer))
            For Each item As Object In aEmails
                Dim dr As DataRow = f.GetUserRow(item("UserKey"))
                dtEmailTo.Rows.Add(item("UserKey"), dr("CompanyKey"), 0, item("UserName"), dr("Email"), dr("ClientVendorLogin"), dr("TimeZoneIndex"), 1)
            Next
        Else
            dtEmailTo = Nothing
        End If
        dm.RemoveParameters()
        dm.AddParameter("@ActivityKey", Utilities.OverrideBlank(parms("ActivityKey"), 0, ""))
        dm.AddParameter("@SendNotification", Utilities.OverrideBlank(parms("sendNotification"), 1, ""))
        dm.ExecNonQuery("sptActivityUpdateSendNotification")

        If Utilities.OverrideBlank(parms("sendNotification"), 1, "") > 0 Then
            Dim ac As New CommonObjects.ActivityCore
            ac.userKey = userKey
            ac.companyKey = companyKey
            ac.sendEmailNotification(Utilities.OverrideNull(parms("ActivityKey"), 0), Utilities.OverrideNull(parms("Action"), "update"), "", dtEmailTo, lSendAsEmail)
        End If

        Return setResponse()

    End Function

    ''' <summary>
    ''' Returns the root conversation items of an entity for the current user, with private items
    ''' hidden, times shown in the user's zone, and the attachments of every returned item merged
    ''' into one table.
    ''' </summary>
    Public Function getConversations(ByVal request As ASObject) As ASObject
        If initRequest(request) = False Then
            Return response
        Else
            Dim Entity As String = Utilities.OverrideBlank(parms("Entity"), String.Empty)
            Dim EntityKey As Long = Utilities.OverrideBlank(parms("EntityKey"), 0, "")

            ' Media BO and IO conversations are checked against tPurchaseOrder access rather than
            ' their own entity names.
            If Entity = "tMediaBO" Or Entity = "tMediaIO" Then
                If checkAccess("tPurchaseOrder", EntityKey) = False Then
                    Return setResponseAccessDenied()
                End If
            Else
                If checkAccess(Entity, EntityKey) = False Then
                    Return setResponseAccessDenied()
                End If
            End If

            If loaded("loaded") = False Then
                packageSetup(data, "", "prjnotes,prjnotesedit,prjEditOthersDiary,deleteActivities,client_editconversations", , "projectDashBoard")
            End If

            'company visibility
            Dim visibleToClient As Long = Utilities.OverrideBlank(parms("VisibleToClient"), 0, "")
            Dim forProject As Integer = Utilities.OverrideBlank(parms("forProject"), 0, "")
            Dim includeActivities As Integer = Utilities.OverrideBlank(parms("includeActivities"), 0, "")
            ' A client or vendor login always gets only client-visible items, whatever the request
            ' asked for.
            If isClientVendorLogin Then
                visibleToClient = 1
            End If

            Dim r As New Rights(userKey)

            dm.RemoveParameters()
            dm.AddParameter("@CompanyKey", companyKey)
            dm.AddParameter("@Entity", Entity)
            dm.AddParameter("@EntityKey", EntityKey)
            dm.AddParameter("@StartDate", SqlDbType.SmallDateTime, System.DBNull.Value)
            dm.AddParameter("@EndDate", SqlDbType.SmallDateTime, System.DBNull.Value)
            dm.AddParameter("@VisibleToClient", visibleToClient)
            dm.AddParameter("@UserKey", DBNull.Value)
            dm.AddParameter("@SubscribedUserKey", userKey)
            dm.AddParameter("@ActivityKey", DBNull.Value)
            dm.AddParameter("@RootOnly", 1)
            dm.AddParameter("@ProjectDiary", forProject)
            dm.AddParameter("@IncludeActivities", includeActivities)
            dt = dm.ExecuteDataTable("sptActivityGetDiary")        'get root diary items
            ' Private items are removed after the query and before time conversion and attachment
            ' loading, so hidden items contribute no attachments.
            removePrivate(dt, userKey, dt.Columns("EntityKey"))

            ' DateUpdated, DateAdded and ThreadSort are all converted so the client compares them
            ' in the same zone.
            utilities.TableToLocalTime(dt, "DateUpdated", r.TimeZoneIndex)
            utilities.TableToLocalTime(dt, "DateAdded", r.TimeZoneIndex)
            utilities.TableToLocalTime(dt, "ThreadSort", r.TimeZoneIndex)


            If Utilities.OverrideBlank(parms("loadWebDav"), 0, "") = 1 Then
                WJAPP.Framework.CommonObjects.WebDAVUtils.initWebdav(companyKey, userKey, data)
            End If

            Dim dtAtt As DataTable = Nothing
            ' The merged table takes its columns from the first non-empty attachment result. If no
            ' item has attachments it stays Nothing, and that is what is added under attachments.
            For Each dr In dt.Rows
                Dim t As New DataTable
                t = ActivityCore.getAttachments(dr.Item("EntityKey"), companyKey, userKey, "tActivity")
                For Each item In t.Rows
                    If dtAtt Is Nothing Then
                        dtAtt = t.Clone
                    End If
                    dtAtt.ImportRow(item)
                Next
            Next

            addTable(dt, "diary")
            addTable(dtAtt, "attachments")

            Return setResponse()
        End If
    End Function

    ''' <summary>
    ''' Returns all activities linked to an entity, from the same procedure used by
    ''' deleteAllForAnEntity.
    ''' </summary>
    Friend Function getConversationsForEntity(ByVal entity As String, ByVal entityKey As Long) As DataTable
        dm.RemoveParameters()
        dm.AddParameter("@Entity", entity)
        dm.AddParameter("@EntityKey", entityKey)
        Return dm.ExecuteDataTable("sptActivityGetAllForEntity")
    End Function
    ''' <summary>
    ''' Loads the full thread of one activity. The requested activity always comes first and the
    ''' rest follow in result order. Each entry gets its email recipients as a comma-separated
    ''' string, is marked read if unread, and has its attachments collected. Entity details and
    ''' custom fields are added when available.
    ''' </summary>
    Public Function loadThread(ByVal request As ASObject) As ASObject
        If initRequest(request) = False Then
            Return response
        End If

        'only allow on ActivityKey right now
        Dim activityKey As Long = Utilities.OverrideBlank(parms("ActivityKey"), 0, "")

        If checkAccess("tActivity", Utilities.OverrideBlank(activityKey, 0, "")) = False Then
            Return setResponseAccessDenied()
        End If

        dm.RemoveParameters()
        dm.AddParameter("@ActivityKey", activityKey)
        Dim drActivity As DataRow = dm.ExecuteDataRow("sptActivityGet")

        Dim editRight As String = String.Empty
        If isClientVendorLogin Then
            editRight = "client_notes"
        Else
            editRight = "prjnotes"
        End If

        ' No RemoveParameters call sits between the two procedures, so sptActivityGetLinks runs
        ' with the parameters set up for sptActivityGet.
        Dim dtLinks As DataTable = dm.ExecuteDataTable("sptActivityGetLinks")
        Dim entity As String = String.Empty
        Dim entityKey As Long

        ' Only the last link row is kept. With several links, the final row's entity and key
        ' choose the thread source and entityData.
        For Each dr As DataRow In dtLinks.Rows
            entity = dr("Entity")
            entityKey = dr("EntityKey")
        Next

        If loaded("loaded") = False Then
            packageSetup(data, "", "prjnotesedit,prjEditOthersDiary,deleteActivities")
            WJAPP.Framework.CommonObjects.WebDAVUtils.initWebdav(companyKey, userKey, data)
        End If

        Dim attArray As New ArrayList
        Dim r As New Rights(userKey)
        dm.RemoveParameters()
        dm.AddParameter("@CompanyKey", companyKey)
        dm.AddParameter("@Entity", entity)
        dm.AddParameter("@EntityKey", entityKey)
        dm.AddParameter("@StartDate", SqlDbType.SmallDateTime, System.DBNull.Value)
        dm.AddParameter("@EndDate", SqlDbType.SmallDateTime, System.DBNull.Value)
        dm.AddParameter("@VisibleToClient", SqlDbType.TinyInt, 0)
        dm.AddParameter("@UserKey", DBNull.Value)
        dm.AddParameter("@SubscribedUserKey", userKey)
        dm.AddParameter("@ActivityKey", activityKey)
        dm.AddParameter("@IncludeActivities", 1)
        Dim ds As DataSet = dm.ExecuteDataset("sptActivityGetDiary")      'get activitykey diary item
        Dim fav As New Desktop
        Dim alThread As New ArrayList
        Dim drO As ASObject
        ' A first pass over the rows picks only the requested activity, and a second pass adds the
        ' others. This order puts the requested item at the start of thread.
        With ds.Tables(0)
            .Columns.Add("EmailRecipients", GetType(String))

            For Each drd As DataRow In .Rows
                If drd("ActivityKey") = activityKey Then
                    drO = New ASObject
                    'get the Email Recipients
                    utilities.RowToLocalTime(drd, "DateUpdated,LastReplyDate", r.TimeZoneIndex)

                    dm.RemoveParameters()
                    dm.AddParameter("ActivityKey", drd("ActivityKey"))
                    Dim dsE As DataSet = dm.ExecuteDataset("sptActivityGetDetail")
                    Dim dt As DataTable = New DataTable
                    dt = dsE.Tables(1)
                    ' The recipient names come from the second detail table of each row's own
                    ' sptActivityGetDetail call, one call per thread entry.
                    Dim sEmailRecs As String = getUserNames(dt)

                    drd.BeginEdit()
                    drd("EmailRecipients") = sEmailRecs
                    drd.EndEdit()
                    If Utilities.OverrideNull(drd("IsRead"), 0) = 0 Then
                        fav.markRead("tActivity", drd("ActivityKey"), userKey)
                    End If
                    'add attachments

                    For Each drA As DataRow In dsE.Tables(2).Rows
                        Dim a As ASObject = utilities.getASObjectFromDataRow(drA)

                        attArray.Add(a)
                    Next

                    drO = utilities.getASObjectFromDataRow(drd)
                    alThread.Add(drO)

                End If
            Next
        End With

        ' Same steps as the first pass for every other entry: local times, recipient names, read
        ' marking and attachments.
        For Each drd As DataRow In ds.Tables(0).Rows
            If drd("ActivityKey") <> activityKey Then
                drO = New ASObject
                'get the Email Recipients
                utilities.RowToLocalTime(drd, "DateUpdated,LastReplyDate", r.TimeZoneIndex)

                dm.RemoveParameters()
                dm.AddParameter("ActivityKey", drd("ActivityKey"))
                Dim dsE As DataSet = dm.ExecuteDataset("sptActivityGetDetail")
                Dim dt As DataTable = New DataTable
                dt = dsE.Tables(1)
                Dim sEmailRecs As String = getUserNames(dt)

                drd.BeginEdit()
                drd("EmailRecipients") = sEmailRecs
                drd.EndEdit()
                If Utilities.OverrideNull(drd("IsRead"), 0) = 0 Then
                    fav.markRead("tActivity", drd("ActivityKey"), userKey)
                End If

                For Each drA As DataRow In dsE.Tables(2).Rows
                    Dim a As ASObject = utilities.getASObjectFromDataRow(drA)

                    attArray.Add(a)
                Next

                drO = utilities.getASObjectFromDataRow(drd)
                alThread.Add(drO)

            End If
        Next

        data.Add("attachments", attArray)
        data.Add("thread", alThread.ToArray())
        ' Without a positive linked key, entity and entityKey are still sent, as "" and 0, so the
        ' client always receives both.
        If Utilities.OverrideBlank(entityKey, 0, "") > 0 Then
            data.Add("entityKey", entityKey)
            data.Add("entity", entity)

            dm.RemoveParameters()
            dm.AddParameter("@Entity", entity)
            dm.AddParameter("@EntityKey", entityKey)
            Me.data("entityData") = dm.ExecuteASObject("sptActivityGetEntityDetail")
        Else
            data.Add("entityKey", 0)
            data.Add("entity", "")
        End If

        Dim cf As New cfmanager
        ' Custom fields are loaded from the first row of the diary result, and only when that row
        ' has a positive CustomFieldKey.
        If ds.Tables(0).Rows.Count > 0 Then
            Dim dr As DataRow = ds.Tables(0).Rows(0)
            If Utilities.OverrideNull(dr("CustomFieldKey"), 0) > 0 Then
                data("CF") = cf.loadCF(cf.getFieldSetKey("Activity", companyKey), dr("CustomFieldKey"), , userKey)
            End If
        End If

        Return setResponse()
    End Function

    ''' <summary>
    ''' Subscribes or unsubscribes a user to an activity's diary after a record access check.
    ''' userKey defaults to the current user and unsubscribe defaults to 0, which means subscribe.
    ''' </summary>
    Public Function subscribeDiary(ByVal request As ASObject) As ASObject
        If initRequest(request) = False Then
            Return response
        End If

        If checkAccess("tActivity", Utilities.OverrideBlank(parms("activityKey"), 0, "")) = False Then
            Return setResponseAccessDenied()
        End If

        dm.RemoveParameters()
        dm.AddParameter("@ActivityKey", Utilities.OverrideBlank(parms("activityKey"), 0, ""))
        dm.AddParameter("@UserKey", Utilities.OverrideBlank(parms("userKey"), userKey, ""))
        dm.AddParameter("@Unsubscribe", Utilities.OverrideBlank(parms("unsubscribe"), 0, ""))
        dm.ExecNonQuery("sptActivitySubscribeDiary")
        Return setResponse()

    End Function

    ''' <summary>
    ''' Joins the UserName of every row with ", ". Ann and Bob give "Ann, Bob". Nothing gives an
    ''' empty string, and a null name adds an empty entry.
    ''' </summary>
    Public Shared Function getUserNames(ByRef dtEmailTo As DataTable) As String
        Dim sEmailRecs As String = ""

        If dtEmailTo Is Nothing Then
            Return sEmailRecs
        End If
        Dim dr As DataRow
        Dim u As New Utilities
        For Each dr In dtEmailTo.Rows
            If Len(sEmailRecs) = 0 Then
                sEmailRecs = u.OverrideNull(dr("UserName"), "")
            Else
                sEmailRecs = sEmailRecs & ", " & u.OverrideNull(dr("UserName"), "")
            End If
        Next
        Return sEmailRecs
    End Function

    ''' <summary>
    ''' Checks and converts one import row before it is saved as an activity. Names and IDs are
    ''' resolved to keys, completion, time and reminder values are normalised, and the allowed value
    ''' lists are enforced. A links payload with insertedItems is built for each positive project,
    ''' task, contact, company, opportunity or lead key. It returns True only when the row collected
    ''' no errors.
    ''' </summary>
    Public Function prepImport(ByRef validation As Validation) As Boolean Implements IValidation.prepImport
        Dim f As New Functions
        Dim projectKey As Long = 0
        Dim taskKey As Long = 0
        Dim companyKey As Long = 0
        Dim contactKey As Long = 0
        Dim leadKey As Long = 0
        Dim userLeadKey As Long = 0
        Dim GLCompanyKey As Long
        Dim useGL As Boolean

        Dim reminderMins As Integer
        Dim oLink As ASObject
        Dim alLinks As New ArrayList

        With validation
            .validLength("Subject", 2000)
            .validDate("DateCompleted")
            Dim actDate As Boolean = .validDate("ActivityDate")

            ' A completion date without a Completed column implies the activity is completed.
            If .columnExists("DateCompleted") = True And .columnExists("Completed") = False Then
                .setFieldValue("Completed", 1)
            End If

            If .validBoolean("Completed", False) = True Then
                ' A completed row with no DateCompleted column takes its completion date from
                ' ActivityDate, or today when that is blank.
                If CBool(.getFieldValue("Completed")) And .columnExists("DateCompleted") = False Then
                    .setFieldValue("DateCompleted", Utilities.OverrideBlank(.getFieldValue("ActivityDate"), Today, ""))
                End If
            End If

            .validLength("AssignedUserKey", 200)
            .setEntityKey("AssignedUserKey", f.validUser(.companyKey, .getFieldValue("AssignedUserKey"), UserType.All, -1, 0))
            .validBoolean("Private", False)

            ' Folder access depends on the assignee, so a folder name with no valid assignee is a
            ' row error rather than a silent skip.
            If .getFieldValue("CMFolderKey").Length > 0 Then
                If Utilities.OverrideBlank(.getFieldValue("AssignedUserKey"), 0, "") = 0 Then
                    .addRowError("Assigned To field is required to determine folder access")
                Else
                    .setFolderEntityKey("CMFolderKey", f.validFolderAdd(CLng(.getFieldValue("AssignedUserKey")), .getFieldValue("CMFolderKey"), "tActivity", -1), "Activity")
                End If
            End If

            .validLength("ActivityTypeKey", 200)
            .setEntityKey("ActivityTypeKey", f.ValidActivityTypeName(.companyKey, .getFieldValue("ActivityTypeKey"), -1))


            projectKey = f.ValidProjectNumber(.companyKey, .getFieldValue("ProjectKey"), -1)
            .setEntityKey("ProjectKey", projectKey)

            If .columnExists("TaskKey") Then
                ' A task can only be resolved within a project. A negative project result with a
                ' task column present adds an error, and a project result of 0 leaves the task
                ' unresolved.
                If projectKey < 0 Then
                    .addRowError("You must specify a Project Number in order to validate the Task ID")
                ElseIf projectKey > 0 Then
                    taskKey = f.ValidTaskID(projectKey, .getFieldValue("TaskKey"), -1)
                    .setEntityKey("TaskKey", taskKey)
                End If
            End If


            companyKey = f.validCompanyName(.companyKey, .getFieldValue("LinkedCompany"), -1, Utilities.OverrideBlank(.getFieldValue("ContactCompanyKey"), 0, ""))
            .setEntityKey("LinkedCompanyKey", companyKey, , "Company")

            .validLength("ContactKey", 100)
            contactKey = f.validUser(.companyKey, .getFieldValue("LinkedContact"), UserType.Contact, -1, Utilities.OverrideBlank(.getFieldValue("ContactKey"), 0, ""))
            .setEntityKey("ContactKey", contactKey, .companyKey <> 0)


            leadKey = f.validLeadSubject(.companyKey, .getFieldValue("LinkedLead"), -1, -1, Utilities.OverrideBlank(.getFieldValue("OpportunityKey"), 0, ""))
            .setEntityKey("LeadKey", leadKey)

            userLeadKey = f.validUserLead(.companyKey, .getFieldValue("LinkedUserLead"), -1)
            .setEntityKey("UserLeadKey", userLeadKey)

            ' A valid time is joined to the activity date into one DateTime. For example,
            ' ActivityDate with StartTime "09:30" gives that day at 09:30. This happens only when
            ' the date itself validated.
            If .validTime("StartTime") = True And actDate = True And .columnExists("StartTime") Then
                .setFieldValue("StartTime", CDate(.getFieldValue("ActivityDate") & " " & .getFieldValue("StartTime")))
            End If
            If .validTime("EndTime") = True And actDate = True And .columnExists("EndTime") Then
                .setFieldValue("EndTime", CDate(.getFieldValue("ActivityDate") & " " & .getFieldValue("EndTime")))
            End If
            If .columnExists("ReminderMinutes") = True Then
                'does a check on the list values, old values and forumla minutes
                ' DOESNOT CONVERT THE FORMAT BACK TO THE OLD FORMAT
                reminderMins = f.validReminder(.getFieldValue("ReminderMinutes"))
                ' When validReminder returns a negative value, the raw value is kept if
                ' validNumber accepts it. Otherwise -2 is stored.
                If reminderMins < 0 Then
                    If .validNumber("ReminderMinutes", 0, False) = True Then
                        reminderMins = .getFieldValue("ReminderMinutes")
                    Else
                        reminderMins = -2
                    End If
                End If

                .setListEntityKey("ReminderMinutes", reminderMins)
            End If

            If .columnExists("Priority") Then
                ' A blank priority is stored as null. Any other value must be one of the three
                ' exact labels.
                If .getFieldValue("Priority").Length = 0 Then
                    .setFieldValue("Priority", System.DBNull.Value)
                Else
                    If validActivityPriority(.getFieldValue("Priority")) = False Then
                        .addRowError("The value " & .getFieldValue("Priority") & " in the field Priority is not valid")
                    End If
                End If
            End If

            .setEntityKey("OriginatorUserKey", f.validUser(.companyKey, .getFieldValue("OriginatorUserKey"), UserType.All, -1, 0))
            'ActivityEntity
            If .columnExists("ActivityEntity") Then
                Dim ActivityEntity As String = validActivityEntity(.getFieldValue("ActivityEntity"))

                If projectKey <= 0 And ActivityEntity <> "Activity" Then
                    .addRowError("The View As field requires a valid Project Number")
                Else

                    If ActivityEntity.Length = 0 Then
                        .addRowError("The value " & .getFieldValue("ActivityEntity") & " in the field View As is not valid")
                    Else
                        .setFieldValue("ActivityEntity", ActivityEntity)
                    End If
                End If
            End If

            .validBoolean("VisibleToClient", False)

            .validLength("Type", 200)
            ' The Type column is resolved against activity type names just as ActivityTypeKey is,
            ' with an empty entity label.
            .setEntityKey("Type", f.ValidActivityTypeName(.companyKey, .getFieldValue("Type"), -1), , "")
            ' A blank outcome is stored as null. Any other value must be one of the four accepted
            ' outcomes.
            If .columnExists("Outcome") Then
                If .getFieldValue("Outcome").Length = 0 Then
                    .setFieldValue("Outcome", System.DBNull.Value)
                Else
                    If validActivityOutcome(.getFieldValue("Outcome")) = False Then
                        .addRowError("The value " & .getFieldValue("Outcome") & " in the field Outcome is not valid")
                    End If
                End If
            End If

            If projectKey > 0 Then
                oLink = New ASObject
                oLink.Add("Entity", "tProject")
                oLink.Add("EntityKey", projectKey)
                oLink.Add("Type", "Project")
                alLinks.Add(oLink)
            End If

            If taskKey > 0 Then
                oLink = New ASObject
                oLink.Add("Entity", "tTask")
                oLink.Add("EntityKey", taskKey)
                oLink.Add("Type", "Task")
                alLinks.Add(oLink)
            End If

            If contactKey > 0 Then
                oLink = New ASObject
                oLink.Add("Entity", "tUser")
                oLink.Add("EntityKey", contactKey)
                oLink.Add("Type", "Contact")
                alLinks.Add(oLink)
            End If

            If companyKey > 0 Then
                oLink = New ASObject
                oLink.Add("Entity", "tCompany")
                oLink.Add("EntityKey", companyKey)
                oLink.Add("Type", "Company")
                alLinks.Add(oLink)
            End If

            If leadKey > 0 Then
                oLink = New ASObject
                oLink.Add("Entity", "tLead")
                oLink.Add("EntityKey", leadKey)
                ' tLead links are labelled Opportunity and tUserLead links Lead, matching the
                ' entity names addAdditionalLinks uses for LeadKey and UserLeadKey.
                oLink.Add("Type", "Opportunity")
                alLinks.Add(oLink)
            End If

            If userLeadKey > 0 Then
                oLink = New ASObject
                oLink.Add("Entity", "tUserLead")
                oLink.Add("EntityKey", userLeadKey)
                oLink.Add("Type", "Lead")
                alLinks.Add(oLink)
            End If

            If alLinks.Count > 0 Then
                'add in links
                Dim linSO As New ASObject
                ' The links are wrapped as insertedItems, the same shape updateLink reads as
                ' lines, so the saved row creates them as additions.
                linSO.Add("insertedItems", alLinks.ToArray)
                .setFieldValue("links", linSO)
            End If

            ' With RestrictToGLCompany on, the GL company is checked against what the importing
            ' user may use. Otherwise any GL company of the company is accepted.
            If .s.RestrictToGLCompany Then
                useGL = True
                GLCompanyKey = f.ValidGLCompanyRestrict(.companyKey, .getFieldValue("GLCompanyKey"), .userKey)
            Else
                useGL = False
                GLCompanyKey = f.ValidGLCompany(.companyKey, .getFieldValue("GLCompanyKey"))
            End If
            .setEntityKey("GLCompanyKey", GLCompanyKey)


            Return Not .rowErrorsExist
        End With
    End Function

    ''' <summary>
    ''' Final per-row check after prepImport: when RestrictToGLCompany is on, GLCompanyKey must be
    ''' present.
    ''' </summary>
    Public Function validateData(ByRef validation As Validation) As Boolean Implements GALTEVIO.Framework.IValidation.validateData

        With validation
            If .s.RestrictToGLCompany Then
                .required("GLCompanyKey")
            End If
            Return Not .rowErrorsExist
        End With
    End Function

    Private Function validActivityPriority(ByVal value As String) As Boolean
        ' The match is exact and case-sensitive, so "1-high" or "High" is rejected.
        Select Case value
            Case "1-High", "2-Medium", "3-Low"
                Return True
        End Select
        Return False
    End Function

    Public Function validActivityOutcome(ByVal value As String) As Boolean
        ' Accepts the two outcome words or their numeric forms 1 and 2, with an exact,
        ' case-sensitive match.
        Select Case value
            Case "Successful", "Unsuccessful", "1", "2"
                Return True
        End Select
        Return False
    End Function

    Private Function validActivityEntity(ByVal value As String) As String
        Select Case value.ToLower
            Case "activity"
                Return "Activity"
            Case "to do", "todo"
                Return "ToDo"
            Case "diary"
                Return "Diary"
            Case Else
                Return ""
        End Select

    End Function

End Class
End Namespace
