' Serves activity records (plain activities, to-dos and diary posts) to remote callers. Each
' request method first runs initRequest, reads its inputs from parms, runs a stored procedure or
' an assembled SQL statement, and puts result tables into response through addTable before
' finishing with setEndTime or setResponse. Deletion, bulk update and copying share the instance's
' userKey, companyKey, canDeleteActivities and canEditOtherActivities, so these must be set before
' deleteActivityByKey runs. Import rows go through prepImport and then validateData. Both
' notification senders read the numbered tables of one activity-detail dataset: 0 activity, 1
' recipients, 2 attachments, 3 to 8 links, 10 campaign.
Imports com.TheSilentGroup.Fluorine, GALTEVIO.Framework

Imports System.Web

Namespace sales

''' <summary>
''' Subclasses can override activityEntity. That one value makes addMultipleFromHistoryInternal
''' create to-do objects instead of activities, and makes getEmailSubject word default subjects for
''' diaries or to-dos.
''' </summary>
Public Class Activity

    Inherits GALTEVIO.Framework.ActivityBase
    Implements GALTEVIO.Framework.IValidation

    ''' <summary>
    ''' When True, sendEmailNotification builds each body itself with getActivityMailBody and groups
    ''' recipients by client-vendor flag and time zone. When False, it renders activity_email.aspx
    ''' once for each distinct link.
    ''' </summary>
    Public mobile As Boolean = False
    Private activityItem As ASObject
    Protected Overridable ReadOnly Property activityEntity() As String
        Get
            Return "Activity"
        End Get
    End Property

    ''' <summary>
    ''' Returns the activity and its related records for a detail view. One procedure call yields
    ''' six result sets, and each one is added under a fixed name in fixed order: activity, company,
    ''' contact, lead, opportunity, thread. A missing or non-positive ActivityKey skips the query,
    ''' so the response carries no tables.
    ''' </summary>
    Public Function getViewDetail(ByVal request As ASObject) As ASObject

        ' When initRequest refuses the request, the response is returned as it stands and nothing
        ' is read or written. Every public method in this class that takes a request object starts
        ' with this guard.
        If Not initRequest(request, True, False) Then
            Return response
        End If

        If u.OverrideNull(parms("ActivityKey"), 0L) > 0 Then

            ' The parameter list is cleared before each command. This keeps values added for an
            ' earlier command on the same object from going out with this procedure. The same
            ' pattern comes before every parameterised call below.
            d.RemoveParameters()
            d.AddParameter("@ActivityKey", parms("ActivityKey"))

            Dim ds As DataSet = d.ExecuteDataset("sptActivityGetViewDetail")

            ' The table indexes are positional. If the procedure reorders or drops a result set,
            ' the wrong data lands under these names, or the index access throws.
            addTable(ds.Tables(0), "activity")
            addTable(ds.Tables(1), "company")
            addTable(ds.Tables(2), "contact")
            addTable(ds.Tables(3), "lead")
            addTable(ds.Tables(4), "opportunity")
            addTable(ds.Tables(5), "thread")

        End If

        Me.setEndTime()

        Return response

    End Function

    ''' <summary>
    ''' Lists the activities and meetings linked to one entity within a date range. It then blanks
    ''' the subject and notes of private items that the current user may not see. The filters come
    ''' from the caller's parameters, the rest from the instance's companyKey and userKey.
    ''' </summary>
    Public Function getHistory(ByVal request As ASObject) As ASObject

        If Not initRequest(request, True, False) Then
            Return response
        End If

        d.RemoveParameters()
        d.AddParameter("@CompanyKey", Me.companyKey)
        d.AddParameter("@Entity", parms("Entity"))
        d.AddParameter("@EntityKey", parms("EntityKey"))
        ' ExcludeProjects falls back to 0 when absent. StartDate and EndDate are passed as
        ' SmallDateTime, so the procedure receives them at minute precision.
        d.AddParameter("@ExcludeProjects", u.OverrideNull(parms("ExcludeProjects"), 0L))
        d.AddParameter("@StartDate", SqlDbType.SmallDateTime, u.DBValue(parms("StartDate")))
        d.AddParameter("@EndDate", SqlDbType.SmallDateTime, u.DBValue(parms("EndDate")))

        ' Any true ClientVendorLogin value sends VisibleToClient = 1, and anything else sends 0.
        ' This lets the procedure narrow the history for client or vendor logins.
        If u.OverrideBlank(parms("ClientVendorLogin"), False, "") Then
            d.AddParameter("@VisibleToClient", SqlDbType.TinyInt, 1)
        Else
            d.AddParameter("@VisibleToClient", SqlDbType.TinyInt, 0)
        End If

        ' A positive UserKey narrows the history to that user. Zero, blank or missing sends DBNull
        ' instead of a key.
        If u.OverrideBlank(parms("UserKey"), 0L, "") > 0L Then
            d.AddParameter("@UserKey", u.DBValue(parms("UserKey")))
        Else
            d.AddParameter("@UserKey", DBNull.Value)
        End If

        d.AddParameter("@CurrentUserKey", Me.userKey)

        Dim ds As DataSet = d.ExecuteDataset("sptActivityGetHistory")

        addTable(ds.Tables(0), "activities", "")
        addTable(ds.Tables(1), "meetings", "")

        Dim dt As DataTable
        dt = ds.Tables(0)
        If Not dt Is Nothing Then
            ' A private activity stays readable only to its assigned user or its originator. For
            ' example, with userKey 7, a row assigned to 5 and originated by 9 gets the
            ' replacement subject and null notes. The same row with originator 7 is left as is.
            For Each row In dt.Rows
                If u.OverrideNull(row("Private"), 0L) = 1 Then
                    If (userKey <> u.OverrideNull(row("AssignedUserKey"), 0L)) And (userKey <> u.OverrideNull(row("OriginatorUserKey"), 0L)) Then
                        row("Subject") = "You can not view other people's private activities"
                        row("Notes") = DBNull.Value
                    End If
                End If
            Next
        End If

        dt = ds.Tables(1)
        If Not dt Is Nothing Then
            For Each row In dt.Rows
                ' Private meetings are judged only by the IsAttendee flag, not by who assigned or
                ' created them. A private row with IsAttendee 0 is masked for every caller, and
                ' its Description is nulled instead of Notes.
                If u.OverrideNull(row("Private"), 0L) = 1 And u.OverrideNull(row("IsAttendee"), 0L) = 0 Then
                    row("Subject") = "You can not view other people's private meetings"
                    row("Description") = DBNull.Value
                End If
            Next
        End If

        Me.setEndTime()

        Return response

    End Function

    ''' <summary>
    ''' Returns the rows of one activity's thread. The table is added to the response only when the
    ''' command reports data, so an unknown key yields a response with no table.
    ''' </summary>
    Public Function getThread(ByVal request As ASObject) As ASObject

        If Not initRequest(request, True, False) Then
            Return response
        End If

        d.RemoveParameters()
        d.AddParameter("@ActivityKey", parms("ActivityKey"))

        Dim dt As DataTable = d.ExecuteDataTable("sptActivityGetThread")

        If d.Populated Then
            addTable(dt)
        End If

        Me.setEndTime()

        Return response

    End Function

    ''' <summary>
    ''' Collects the email-bearing users who belong to the selected distribution groups, leaving out
    ''' users already in the caller's list. Without any selected group, no query runs and the
    ''' response has no table.
    ''' </summary>
    Public Function getDistributionGroupUsers(ByVal request As ASObject) As ASObject

        If Not initRequest(request, True, False) Then
            Return response
        End If

        Dim excludeUserKeys As String = ""
        Dim arUserKeys As Array = parms("currentList")
        If Not arUserKeys Is Nothing Then
            If arUserKeys.Length > 0 Then
                Dim al As New ArrayList
                ' Builds the exclusion list from each currentList entry's UserKey and skips
                ' entries whose key reads "0". For example, keys 12, 0 and 15 give "12,15".
                For i = 0 To arUserKeys.Length - 1
                    If Not u.OverrideBlank(arUserKeys(i)("UserKey")) = "0" Then
                        al.Add(u.OverrideBlank(arUserKeys(i)("UserKey")))
                    End If
                Next
                ' The ArrayList is turned into a String array so that Join can make a
                ' comma-separated list. safeKeyList then strips everything except digits, commas
                ' and spaces.
                Dim arr = DirectCast(al.ToArray(GetType(String)), String())
                excludeUserKeys = safeKeyList(Join(arr, ","))
            End If
        End If

        Dim groupKeys As String = ""
        Dim arGroupKeys As Array = parms("selectedGroups")
        If Not arGroupKeys Is Nothing Then
            If arGroupKeys.Length > 0 Then
                Dim al As New ArrayList
                For i = 0 To arGroupKeys.Length - 1
                    al.Add(u.OverrideBlank(arGroupKeys(i)("DistributionGroupKey")))
                Next
                Dim arr = DirectCast(al.ToArray(GetType(String)), String())
                Dim acKeys As String = safeKeyList(Join(arr, ","))

                ' If filtering leaves nothing of the group keys, the query is skipped. Groups 3
                ' and 4 give IN (3,4), and DISTINCT keeps a user who is in both groups from
                ' appearing twice.
                If acKeys.Length > 0 Then
                    Dim sql As String = "SELECT DISTINCT u.UserKey, u.UserName, u.Phone1, u.Email"
                    sql &= " FROM tDistributionGroupUser dgu (nolock)"
                    sql &= " INNER JOIN tDistributionGroup dg (nolock) ON dgu.DistributionGroupKey = dg.DistributionGroupKey"
                    sql &= " INNER JOIN vUserName u (nolock) ON dgu.UserKey = u.UserKey"
                    sql &= " WHERE dgu.DistributionGroupKey IN (" & acKeys & ")"
                    sql &= " and u.Email is not null"
                    If excludeUserKeys.Length > 0 Then
                        sql &= " AND u.UserKey NOT IN (" & excludeUserKeys & ")"
                    End If
                    sql &= " ORDER BY u.UserName"

                    d.RemoveParameters()
                    addTable(d.ExecuteDataTable(CommandType.Text, sql))
                End If
            End If
        End If

        Me.setEndTime()

        Return response

    End Function

    ''' <summary>
    ''' Looks up activities by subject and date for the instance's companyKey and returns the table
    ''' directly, not through response. No initRequest runs, so companyKey must already be set by
    ''' the caller.
    ''' </summary>
    Public Function findActivity(ByVal Subject As String, ActivityDate As Date) As DataTable

        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@ActivityDate", ActivityDate)
        d.AddParameter("@Subject", Subject)
        Return d.ExecuteDataTable("sptActivityFindActivity")

    End Function


    ''' <summary>
    ''' Saves custom field values only when the request carries cfData. The calls run in a fixed
    ''' order: init with the data object, map the submitted activity's ActivityKey to the key now
    ''' held in data, save, then complete against tActivity so the results land in response.
    ''' </summary>
    Protected Sub updateCF()

        Dim cf As New Framework.CustomFields

        If Not parms("cfData") Is Nothing Then
            cf.saveDataInit(d, parms("cfData"))
            cf.setNewEntityKey(parms("activity")("ActivityKey"), data("ActivityKey"))
            cf.saveData()
            cf.saveDataComplete("Activity", "tActivity", "ActivityKey", response, "CustomFieldKey")
        End If

    End Sub

    ''' <summary>
    ''' Updates one field of an activity from the history view. UpdateField names which value the
    ''' procedure should apply. Numeric inputs fall back to 0 when blank, and the acting user is
    ''' always the instance's userKey.
    ''' </summary>
    Public Function updateActivityFromHistory(ByVal request As ASObject) As ASObject

        If Not initRequest(request, True, False) Then
            Return response
        End If

        d.RemoveParameters()

        d.AddParameter("@ActivityKey", u.OverrideBlank(parms("ActivityKey"), 0L, ""))
        d.AddParameter("@UpdateField", u.OverrideBlank(parms("UpdateField")))
        d.AddParameter("@Completed", u.OverrideBlank(parms("Completed"), 0L, ""))
        d.AddParameter("@UserKey", userKey)
        d.AddParameter("@Subject", u.DBValue(u.OverrideBlank(parms("Subject"))))
        d.AddParameter("@AssignedUserKey", u.DBValue(u.OverrideBlank(parms("AssignedUserKey"), 0L, ""), 0L))
        d.AddParameter("@ActivityTypeKey", u.DBValue(u.OverrideBlank(parms("ActivityTypeKey"), 0L, ""), 0L))
        d.AddParameter("@ActivityDate", u.DBDateValue(parms("ActivityDate"), False))
        d.AddParameter("@Notes", u.DBValue(u.OverrideBlank(parms("Notes"))))
        d.AddParameter("@TaskKey", u.DBValue(u.OverrideBlank(parms("TaskKey"), 0L, ""), 0L))
        d.AddParameter("@DisplayOrder", u.DBValue(u.OverrideBlank(parms("DisplayOrder"), 0L, ""), 0L))

        d.ExecNonQuery("sptActivityUpdateFromHistory")

        Return setResponse()

    End Function

    ''' <summary>
    ''' Delegates to updateLatestByKey only when a positive ActivityKey is supplied. Otherwise it
    ''' just stamps the end time and returns the response.
    ''' </summary>
    Public Function updateLatest(ByVal request As ASObject) As ASObject

        If Not initRequest(request, True, False) Then
            Return response
        End If

        If u.OverrideNull(parms("ActivityKey"), 0L) > 0L Then
            updateLatestByKey(parms("ActivityKey"))
        End If

        Me.setEndTime()

        Return response

    End Function

    ''' <summary>
    ''' Applies one set of field changes to many activities at once. First it checks the user's
    ''' right to edit every selected row. Then it checks folder privacy, builds a single UPDATE
    ''' statement with the chosen assignments, and finally upserts custom field values for each
    ''' activity and field. Any failure ends up as a row error.
    ''' </summary>
    Public Function updateMultiple(ByVal request As ASObject) As ASObject

        If Not initRequest(request, True, False) Then
            Return response
        End If

        Try
            ' The session object is used only further down, for its time zone index when
            ' DateUpdated is converted to UTC.
            Dim s As New DBSession()
            Dim options As ASObject = parms("options")
            ' The cleaned key list is reused in every statement of this method: the rights query,
            ' the folder check, the UPDATE and the custom-field loop.
            Dim keys As String = safeKeyList(options("keys"))
            Dim FolderKey As Long = 0L

            Dim sql As String = "Select ActivityKey, AssignedUserKey, OriginatorUserKey, CMFolderKey from tActivity (nolock) Where ActivityKey in (" & keys & ")"
            Dim dv As DataView = d.ExecuteDataView(CommandType.Text, sql)

            ' Without the editOtherActivities right, the view is filtered to rows where the user
            ' is neither assigned nor originator. For example, user 5 with keys 10 and 11, where
            ' activity 11 is assigned to 4 and originated by 6, leaves one row. That row stops the
            ' whole update before anything is written.
            If Not f.GetUserRight(userKey, "editOtherActivities") Then
                dv.RowFilter = "AssignedUserKey <> " & userKey & " and OriginatorUserKey <> " & userKey
                If dv.Count > 0 Then
                    appendError("You do not have the right to update all of the selected users", "row")
                    Return response
                End If
            End If

            Dim selectedFolderPrivate As Boolean = False
            ' This block runs when updateFolder is False. It looks up the CMFolderKey option in
            ' the client-sent folders map by its string form, and a folder with a positive UserKey
            ' marks the target as private.
            If options("updateFolder") = False Then
                FolderKey = u.OverrideBlank(options("CMFolderKey"), 0L, "")
                'See if folder is private
                Dim folder As ASObject = parms("folders")(FolderKey.ToString)
                If Not IsNothing(folder) Then
                    If folder("UserKey") > 0 Then
                        selectedFolderPrivate = True
                    End If
                End If
                'if contact should be be public but folder selected is private, show error
                If parms("moveToPrivate") = False Then
                    If Not IsNothing(folder) Then
                        If u.OverrideNull(folder("UserKey"), 0L) > 0L Then
                            d.RemoveParameters()
                            dv = d.ExecuteDataView(CommandType.Text, "Select CMFolderKey from tCMFolder (nolock) Where ISNULL(UserKey, 0) = 0 and CMFolderKey in (Select CMFolderKey from tActivity (nolock) Where ActivityKey in (" & keys & "))")
                            If d.Populated Then
                                appendError("You do not have the right to move public contacts to a private folder", "row")
                                Return response
                            End If
                        End If
                    End If
                End If
            End If

            Dim FieldList As String = ""
            Dim Comma As String = ""

            ' Comma starts empty, so the first assignment gets no separator, and each added clause
            ' then sets it to ", ". When the selected folder is private, the assignment goes to
            ' the current user instead of the requested AssignedUserKey.
            If (options("updateAssignedUserKey") And u.OverrideBlank(options("AssignedUserKey"), 0L, "") > 0L) Then
                If selectedFolderPrivate Then
                    FieldList &= Comma & "AssignedUserKey = " & userKey
                Else
                    FieldList &= Comma & "AssignedUserKey = " & u.SQLValue(options("AssignedUserKey"), False)
                End If
                Comma = ", "
            End If

            If (options("updateOriginatorKey") And u.OverrideBlank(options("OriginatorUserKey"), 0L, "") > 0L) Then
                FieldList &= Comma & "OriginatorUserKey = " & u.SQLValue(options("OriginatorUserKey"), False)
                Comma = ", "
            End If

            If options("updateFolder") Then
                FolderKey = u.OverrideBlank(options("CMFolderKey"), 0L, "")
                FieldList &= Comma & "CMFolderKey = " & u.SQLValue(FolderKey, 0L)
                Comma = ", "
            End If

            If options("updateCompleted") Then
                ' Marking complete sets two columns. DateCompleted gets the server's short date
                ' string at that moment, quoted as text.
                FieldList &= Comma & "Completed = 1, " & "DateCompleted = '" & Now.ToShortDateString & "'"
                Comma = ", "
            End If

            If options("updateActivityType") Then
                FieldList &= Comma & "ActivityTypeKey = " & u.OverrideBlank(options("ActivityTypeKey"), 0L, "")
                Comma = ", "
            End If

            ' GLCompany changes only when the flag is set and the supplied key is positive.
            ' ActivityTypeKey, by contrast, is written whenever its flag is set, even if the key
            ' is 0.
            If options("updateGLCompany") And u.OverrideBlank(options("GLCompanyKey"), 0L, "") > 0 Then
                FieldList &= Comma & "GLCompanyKey = " & u.OverrideBlank(options("GLCompanyKey"), 0L, "")
                Comma = ", "
            End If

            ' UpdatedByKey and DateUpdated are appended in every case, so each bulk update records
            ' who made it and when, in UTC by the session's time zone.
            FieldList &= Comma & "UpdatedByKey = " & u.SQLValue(userKey, 0L)
            Comma = ", "
            FieldList &= Comma & "DateUpdated = '" & u.ToUTCTime(Now, s.TimeZoneIndex) & "'"
            Comma = ", "

            If FieldList.Length > 0 Then
                d.RemoveParameters()
                d.ExecNonQuery(CommandType.Text, "Update tActivity Set " & FieldList & " Where ActivityKey in (" & keys & ")", True)
            End If

            'update custom fields
            Dim cfValues As ASObject = options("CustomFields")
            ' Custom field definitions come keyed by field-definition key in CustomFields. The
            ' field set key is read from the "-1" entry of CustomFieldData.
            Dim data As ASObject = options("CustomFieldData")
            Dim fieldData As ASObject = data("-1")

            ' One upsert call runs for each activity and each custom field. For example, three
            ' selected activities and two changed fields make six calls.
            If cfValues.Count > 0 Then
                Dim fsKey As Long = fieldData("fieldSetKey")
                Dim arKeys As String() = keys.Split(","c)
                For thisKey As Long = 0 To arKeys.Length - 1
                    Dim LineKey As Long = arKeys.GetValue(thisKey)
                    If cfValues.Count > 0 Then
                        For Each fcdKey In cfValues.Keys
                            d.RemoveParameters()
                            d.AddParameter("@Entity", "tActivity")
                            d.AddParameter("@EntityKey", LineKey)
                            d.AddParameter("@FieldSetKey", fsKey)
                            d.AddParameter("@FieldDefKey", fcdKey)
                            d.AddParameter("@FieldValue", u.DBValue(cfValues(fcdKey)))
                            d.AddParameter("@UserKey", userKey)
                            d.ExecNonQuery("spCF_tFieldValueInsertUpdate")
                        Next
                    End If
                Next
            End If

        Catch ex As Exception
            ' Any exception, including a missing option key, becomes a row error. The method still
            ' falls through to stamp the end time and return the response.
            appendError(ex.Message, "row")
        End Try

        Me.setEndTime()

        Return response

    End Function

    ''' <summary>
    ''' Overridable entry point. It validates the request, creates one item per line of notes
    ''' through the internal routine, and returns through setResponse.
    ''' </summary>
    Public Overridable Function addMultipleFromHistory(ByVal request As ASObject) As ASObject

        If Not initRequest(request, True, False) Then
            Return response
        End If

        Me.addMultipleFromHistoryInternal()

        Return Me.setResponse()

    End Function

    Protected Sub addMultipleFromHistoryInternal()

        Dim notes As String = u.OverrideBlank(parms("notes"))
        Dim source As ASObject = parms("item")
        Dim newItem As ASObject
        Dim activityObj As Activity

        Dim returnList As ArrayList = New ArrayList
        Dim userName As String = u.OverrideBlank(parms("userName"))
        Dim links As ASObject = parms("links")
        Dim emailTo As Object = parms("emailTo")
        Dim newApp As Integer = u.OverrideBlank(parms("newApp"), 0L, "")

        If notes.Length > 0 Then

            Dim nArray As String()
            ' The line separator depends on newApp. A value of 1 splits on line feed; anything
            ' else splits on carriage return. For example, "A\nB\n" with newApp 1 gives "A", "B"
            ' and an empty last piece, which the length check then skips.
            If newApp = 1 Then
                nArray = notes.Split(Chr(10))
            Else
                nArray = notes.Split(Chr(13))
            End If

            Dim note As String
            Dim i As Int16

            For i = 0 To nArray.Length - 1

                note = u.OverrideBlank(nArray(i))

                If note.Length > 0 Then

                    newItem = New ASObject()
                    newItem("AssignedUserKey") = source("AssignedUserKey")
                    newItem("ActivityTypeKey") = source("ActivityTypeKey")
                    newItem("ActivityDate") = source("ActivityDate")
                    newItem("Priority") = source("Priority")
                    newItem("OriginatorUserKey") = source("OriginatorUserKey")
                    newItem("OriginatorUserName") = source("OriginatorUserName")
                    newItem("AllDayEvent") = source("AllDayEvent")
                    newItem("CMFolderKey") = source("CMFolderKey")
                    newItem("VisibleToClient") = source("VisibleToClient")
                    newItem("ReminderMinutes") = source("ReminderMinutes")
                    newItem("ProjectKey") = source("ProjectKey")
                    newItem("ProjectNumber") = source("ProjectNumber")
                    newItem("ProjectName") = source("ProjectName")
                    newItem("TaskKey") = source("TaskKey")
                    newItem("AssignedUserName") = u.OverrideBlank(source("AssignedUserName"), "")
                    newItem("TaskID") = u.OverrideBlank(source("TaskID"), "")
                    newItem("TaskName") = u.OverrideBlank(source("TaskName"), "")
                    ' A line longer than 2000 characters is divided between two fields. The first
                    ' 2000 characters go to Subject and the rest to Notes, so a 2500-character
                    ' line gives a 2000-character subject and 500 characters of notes. This
                    ' matches the 2000 limit that prepImport enforces on Subject.
                    If note.Length > 2000 Then
                        newItem("Subject") = note.Substring(0, 2000)
                        newItem("Notes") = note.Substring(2000)
                    Else
                        newItem("Subject") = note
                    End If

                    ' A new object and a new request are made for every line, so no state carries
                    ' between saves. The same links and emailTo values are attached to every item
                    ' created from the block.
                    If activityEntity = "ToDo" Then
                        activityObj = New Project.ToDo()
                    Else
                        activityObj = New Activity()
                    End If

                    Dim request As RemoteObjectRequest = New RemoteObjectRequest(companyKey, userKey)
                    request.clearParams()
                    request.addParam("activity", newItem)
                    If Not links Is Nothing Then
                        request.addParam("links", links)
                    End If
                    If Not emailTo Is Nothing Then
                        request.addParam("emailTo", emailTo)
                    End If

                    ' This local response hides the instance field inside the loop. Only the
                    ' update's own result is inspected here, and the returnList written after the
                    ' loop goes to the instance's response.
                    Dim response As ASObject
                    response = activityObj.update(request)

                    If response.Contains("data") Then
                        Dim lActivityKey As Long
                        ' The new key is read from response("data"), and if that is blank, from a
                        ' top-level ActivityKey. An item is still added to the list when no
                        ' positive key came back, as long as "data" exists.
                        lActivityKey = u.OverrideBlank(response("data")("ActivityKey"), u.OverrideBlank(response("ActivityKey"), 0L, ""), "")
                        If lActivityKey > 0 Then
                            newItem("ActivityKey") = lActivityKey
                            newItem("EntityKey") = lActivityKey
                        End If
                        returnList.Add(newItem)
                    End If

                End If

            Next

        End If

        ' returnList is set even when no line produced an item, in which case it is an empty
        ' array.
        response("returnList") = returnList.ToArray

    End Sub

    ''' <summary>
    ''' Deletes every activity linked to one entity. The user and company come from the arguments,
    ''' not from a request, and the delete right is loaded fresh. For each linked row, the full
    ''' record is read for logging, then the delete procedure is called with the rights flags.
    ''' Logging and attachment removal happen only when the procedure returns 1.
    ''' </summary>
    Public Overloads Function deleteAllForAnEntity(ByVal Entity As String, ByVal EntityKey As Long, ByVal lUserKey As Long, ByVal lCompanyKey As Long)

        userKey = lUserKey
        companyKey = lCompanyKey

        Dim f As New Functions
        ' canDeleteActivities is set on the instance here and stays that way afterwards.
        ' canEditOtherActivities is read further down but is not set in this method.
        canDeleteActivities = f.GetUserRight(userKey, "deleteActivities")

        d.RemoveParameters()

        Dim dt As DataTable
        Dim row As DataRow
        Dim fullrecord As DataRow
        Dim projectNumber As String = ""
        Dim Subject As String = ""
        Dim actEntity As String = "Activity"
        Dim TaskKey As Integer = 0
        Dim ProjectKey As Integer = 0

        d.AddParameter("@Entity", Entity)
        d.AddParameter("@EntityKey", EntityKey)
        ' The loop below runs the procedure once for each row, even when the row's key is 0. In
        ' that case the record lookup is skipped and 0 is passed as the key.
        dt = d.ExecuteDataTable("sptActivityGetAllForEntity")
        For Each row In dt.Rows
            Dim ActivityKey As Long = u.OverrideNull(row("ActivityKey"), 0L)
            If ActivityKey > 0 Then
                d.RemoveParameters()
                d.AddParameter("@ActivityKey", ActivityKey)
                fullrecord = d.ExecuteDataRow("sptActivityGet")
                TaskKey = u.OverrideBlank(fullrecord("TaskKey"), 0L, "")
                ProjectKey = u.OverrideBlank(fullrecord("ProjectKey"), 0L, "")
                If ProjectKey > 0 Then
                    projectNumber = f.GetProjectNumber(u.OverrideBlank(fullrecord("ProjectKey"), 0L, ""))
                End If
                Subject = u.OverrideBlank(fullrecord("Subject"))
                actEntity = u.OverrideBlank(fullrecord("ActivityEntity"), "Activity")
            End If
            d.RemoveParameters()
            d.AddParameter("@ActivityKey", ActivityKey)
            d.AddParameter("@Entity", Entity)
            d.AddParameter("@EntityKey", EntityKey)
            d.AddParameter("@UserKey", userKey)

            If canDeleteActivities Then
                d.AddParameter("@CanDelete", 1)
            Else
                d.AddParameter("@CanDelete", 0)
            End If
            If canEditOtherActivities Then
                d.AddParameter("@CanEditOthers", 1)
            Else
                d.AddParameter("@CanEditOthers", 0)
            End If

            d.ExecNonQuery("sptActivityDeleteForEntity")

            Dim retValue As Long
            retValue = d.ReturnValue

            If retValue = 1 Then
                If actEntity = "ToDo" Then
                    If TaskKey > 0 Then
                        f.LogEvent(userKey, "Activity", ActivityKey, "Deleted ToDo", ProjectKey, "ToDo deleted Subject: " & Subject, projectNumber)
                    Else
                        f.LogEvent(userKey, "Activity", ActivityKey, "Deleted Project ToDo", ProjectKey, "Project ToDo deleted Subject: " & Subject, projectNumber)
                    End If
                Else
                    If actEntity = "Diary" Then
                        f.LogEvent(userKey, "Activity", ActivityKey, "Deleted Diary", ProjectKey, "Diary deleted Subject: " & Subject, projectNumber)
                    Else
                        f.LogEvent(userKey, "Activity", ActivityKey, "Deleted Activity", ProjectKey, "Activity deleted Subject: " & Subject)
                    End If
                End If
                f.DeleteAttachments("tActivity", row("ActivityKey"), companyKey, userKey)
            End If
        Next

    End Function

    ''' <summary>
    ''' Deletes one activity if the instance's rights allow it. canDeleteActivities must be True.
    ''' With canEditOtherActivities set, any activity may go; otherwise only one whose originator is
    ''' lUserKey. The event is logged first, then the row is deleted, then its attachments are
    ''' removed. A refused ownership check appends an error and returns False.
    ''' </summary>
    Public Function deleteActivityByKey(ByVal activityKey As Long, ByVal lUserKey As Long, ByVal lCompanyKey As Long) As Boolean

        d.RemoveParameters()
        d.AddParameter("@ActivityKey", activityKey)

        Dim row As DataRow = d.ExecuteDataRow("sptActivityGet")
        Dim f As New Functions
        Dim canDelete As Boolean
        Dim projectNumber As String = ""

        If u.OverrideBlank(row("ProjectKey"), 0L, "") > 0L Then
            projectNumber = f.GetProjectNumber(u.OverrideBlank(row("ProjectKey"), 0L, ""))
        End If

        ' When canDeleteActivities is False, nothing is deleted and the function reaches its end
        ' without a Return, so it yields the default value, False.
        If Not canDeleteActivities Then
        Else
            ' An activity key with no record skips all deletion but still returns True below.
            If d.Populated Then

                If canEditOtherActivities Then
                    canDelete = True
                Else
                    If u.OverrideNull(row("OriginatorUserKey"), 0L) = lUserKey Then
                        canDelete = True
                    Else
                        canDelete = False
                    End If
                End If

                If canDelete Then

                    ' The subject for the log text is fetched by key at this point, before
                    ' sptActivityDelete runs. Plain activities are logged with project key 0 and
                    ' no project number.
                    If row("ActivityEntity") = "ToDo" Then
                        If u.OverrideBlank(row("TaskKey"), 0L, "") > 0L Then
                            f.LogEvent(userKey, "Activity", activityKey, "Deleted ToDo", u.OverrideBlank(row("ProjectKey"), 0L, ""), "ToDo deleted Subject: " & f.GetActivitySubject(activityKey), projectNumber)
                        Else
                            f.LogEvent(userKey, "Activity", activityKey, "Deleted Project ToDo", u.OverrideBlank(row("ProjectKey"), 0L, ""), "Project ToDo deleted Subject: " & f.GetActivitySubject(activityKey), projectNumber)
                        End If
                    Else
                        If row("ActivityEntity") = "Diary" Then
                            f.LogEvent(userKey, "Activity", activityKey, "Deleted Diary", u.OverrideBlank(row("ProjectKey"), 0L, ""), "Diary deleted Subject: " & f.GetActivitySubject(activityKey), projectNumber)
                        Else
                            f.LogEvent(userKey, "Activity", activityKey, "Deleted Activity", 0L, "Activity deleted Subject: " & f.GetActivitySubject(activityKey))
                        End If
                    End If

                    d.RemoveParameters()
                    d.AddParameter("@ActivityKey", activityKey)
                    d.ExecNonQuery("sptActivityDelete")

                    f.DeleteAttachments("tActivity", activityKey, lCompanyKey, lUserKey)

                Else
                    appendError("You can not delete activities you do not own")
                    Return False
                End If

            End If

            Return True

        End If

    End Function

    ''' <summary>
    ''' Searches for records an activity can be linked to. The numeric area chooses the entity: 1
    ''' project, 2 company, 3 contact, 4 opportunity, 5 lead, 6 task, 8 campaign, 9 campaign
    ''' segment. Every branch returns Type, Entity, EntityKey and LinkDescription, plus extra
    ''' columns where useful.
    ''' </summary>
    Public Function searchAddLink(ByVal request As ASObject) As ASObject

        If Not initRequest(request, True, False) Then
            Return response
        End If

        Dim area As Integer = parms("area")
        Dim projectKey As Integer = parms("projectKey")
        Dim folderKeys As String = safeKeyList(parms("folderKeys"))
        Dim searchText As String = u.DBSafe(parms("searchText"))
        ' The flag is inverted. A caller sending prjChargeAny = True gets False here, which skips
        ' the assignment join. Blank or False adds the join, so the list keeps only projects the
        ' user is assigned to.
        Dim prjChargeAny As Boolean = Not u.OverrideBlank(parms("prjChargeAny"), False, "")

        Dim sql As String

        Dim f As New Functions

        Select Case area
            Case 1
                sql = "Select 'Project' as Type, 'tProject' as Entity, p.ProjectKey as EntityKey, p.ProjectNumber + ' ' + p.ProjectName as LinkDescription, p.ClientKey, c.CompanyName, p.BillingContact, u.FirstName + ' ' + u.LastName as PrimaryContactName"
                sql &= " from tProject p (nolock) "

                ' The join and the a.UserKey condition further down are added under the same flag
                ' and only make sense together.
                If prjChargeAny Then
                    sql &= " inner join tAssignment a (nolock) on p.ProjectKey = a.ProjectKey "
                End If

                sql &= " left outer join tCompany c (nolock) on p.ClientKey = c.CompanyKey"
                sql &= " left outer join tUser u (nolock) on p.BillingContact = u.UserKey"
                sql &= " Where p.Active = 1 AND p.CompanyKey = " & companyKey

                If prjChargeAny Then
                    sql &= " AND a.UserKey = " & userKey
                End If

                sql &= " AND ( UPPER(ProjectNumber) like '%" & searchText.ToUpper() & "%' "
                sql &= " OR UPPER(ProjectName) like '%" & searchText.ToUpper() & "%' "
                sql &= " OR Description like '%" & searchText & "%' )"
                sql &= " Order By ProjectNumber"
            Case 2
                sql = "Select 'Company' as Type, 'tCompany' as Entity, CompanyKey as EntityKey, CompanyName as LinkDescription from tCompany (nolock) Where Active = 1 and OwnerCompanyKey = " & companyKey
                ' With no folder keys, only records outside any folder are returned. With keys
                ' "4,9", records in folders 4 or 9 are returned as well. Areas 2 to 5 use this
                ' same folder rule.
                If folderKeys.Length > 0 Then
                    sql &= " AND (CMFolderKey is null OR CMFolderKey in (" & folderKeys & "))"
                Else
                    sql &= " AND CMFolderKey is null"
                End If
                ' Users without the viewOther right for the area see only records they manage or
                ' own. The right name changes per area: companies, contacts, opportunities or
                ' leads.
                If Not f.GetUserRight(userKey, "viewOtherCompanies") Then
                    sql &= " AND AccountManagerKey = " & userKey
                End If
                sql &= " AND UPPER(CompanyName) like '%" & searchText.ToUpper() & "%' "
                sql &= " Order By CompanyName"
            Case 3
                sql = "Select 'Contact' as Type, 'tUser' as Entity, UserKey as EntityKey, UserName as LinkDescription, CompanyName from vUserName u (nolock) Where u.OwnerCompanyKey = " & companyKey
                If folderKeys.Length > 0 Then
                    sql &= " AND (u.CMFolderKey is null OR u.CMFolderKey in (" & folderKeys & "))"
                Else
                    sql &= " AND u.CMFolderKey is null"
                End If
                If Not f.GetUserRight(userKey, "viewOtherContacts") Then
                    sql &= " AND u.OwnerKey = " & userKey
                End If
                sql &= " AND ( UPPER(UserName) like '%" & searchText.ToUpper() & "%' "
                sql &= " OR UPPER(CompanyName) like '%" & searchText.ToUpper() & "%' )"
                sql &= " Order By UserName"
            Case 4
                sql = "Select 'Opportunity' as Type, 'tLead' as Entity, l.LeadKey as EntityKey, l.Subject as LinkDescription, c.CompanyName from tLead l (nolock) inner join tLeadStatus ls (nolock) on l.LeadStatusKey = ls.LeadStatusKey "
                sql &= " inner join tCompany c (nolock) on l.ContactCompanyKey = c.CompanyKey "
                sql &= " Where ls.Active = 1 AND l.CompanyKey = " & companyKey
                If folderKeys.Length > 0 Then
                    sql &= " AND (l.CMFolderKey is null OR l.CMFolderKey in (" & folderKeys & "))"
                Else
                    sql &= " AND l.CMFolderKey is null"
                End If
                sql &= " AND (UPPER(Subject) like '%" & searchText.ToUpper() & "%' "
                sql &= " OR UPPER(CompanyName) like '%" & searchText.ToUpper() & "%' )"
                If Not f.GetUserRight(userKey, "viewOtherOpp") Then
                    sql &= " AND l.AccountManagerKey = " & userKey
                End If
                sql &= " Order By CompanyName, Subject"
            Case 5
                sql = "Select 'Lead' as Type, 'tUserLead' as Entity, UserLeadKey as EntityKey, FirstName + ' ' + LastName as LinkDescription from tUserLead (nolock) Where CompanyKey = " & companyKey
                If folderKeys.Length > 0 Then
                    sql &= " AND (CMFolderKey is null OR CMFolderKey in (" & folderKeys & "))"
                Else
                    sql &= " AND CMFolderKey is null"
                End If
                If Not f.GetUserRight(userKey, "viewOtherLeads") Then
                    sql &= " AND OwnerKey = " & userKey
                End If
                sql &= " AND (UPPER(FirstName) like '%" & searchText.ToUpper() & "%' "
                sql &= " OR UPPER(LastName) like '%" & searchText.ToUpper() & "%' "
                sql &= " OR UPPER(CompanyName) like '%" & searchText.ToUpper() & "%' )"
                sql &= " Order By FirstName, LastName, CompanyName"
            Case 6
                ' The task search ignores searchText and companyKey. It lists every task of the
                ' given projectKey in ProjectOrder, and shows the TaskID in the description only
                ' when the task has one.
                sql = "Select 'Task' as Type, 'tTask' as Entity, TaskKey as EntityKey, case when t.TaskID is null then p.ProjectNumber + ' - ' + t.TaskName else p.ProjectNumber + ' - ' + t.TaskID + ' - ' + t.TaskName end as LinkDescription from tTask t (nolock) "
                sql &= " inner join tProject p (nolock) on p.ProjectKey = t.ProjectKey "
                sql &= " Where t.ProjectKey = " & projectKey
                sql &= " Order By ProjectOrder"
            Case 7
            Case 8
                ' Campaign descriptions join ID and name with ISNULL, so a missing part shows as
                ' an empty string instead of nulling the whole text.
                sql = "Select 'Campaign' as Type, 'tCampaign' as Entity, c.CampaignKey as EntityKey, ISNULL(c.CampaignID, '') + '-' + ISNULL(c.CampaignName, '') as LinkDescription, c.ClientKey, comp.CompanyName"
                sql &= " from tCampaign c (nolock)"
                sql &= " left join tCompany comp (nolock) on c.ClientKey = comp.CompanyKey"
                sql &= " Where c.Active = 1 AND c.CompanyKey = " & companyKey
                sql &= " AND (UPPER(c.CampaignID) like '%" & searchText.ToUpper() & "%' "
                sql &= " OR UPPER(c.CampaignName) like '%" & searchText.ToUpper() & "%' "
                sql &= " OR c.Description like '%" & searchText & "%')"
                sql &= " Order By c.CampaignID, c.CampaignName"
            Case 9
                sql = "Select 'Campaign Segment' as Type, 'tCampaignSegment' as Entity, cs.CampaignSegmentKey as EntityKey, ISNULL(cs.SegmentName, '') + ' (' + ISNULL(c.CampaignID, '') + '-' + ISNULL(c.CampaignName, '') + ')' as LinkDescription, c.ClientKey, comp.CompanyName, cs.CampaignKey"
                sql &= " from tCampaignSegment cs (nolock)"
                sql &= " inner join tCampaign c (nolock) ON cs.CampaignKey = c.CampaignKey"
                sql &= " left join tCompany comp (nolock) on c.ClientKey = comp.CompanyKey"
                sql &= " Where c.Active = 1 AND c.CompanyKey = " & companyKey
                sql &= " AND (UPPER(cs.SegmentName) like '%" & searchText.ToUpper() & "%' "
                sql &= " OR UPPER(c.CampaignID) like '%" & searchText.ToUpper() & "%' "
                sql &= " OR UPPER(c.CampaignName) like '%" & searchText.ToUpper() & "%' "
                sql &= " OR c.Description like '%" & searchText & "%')"
                sql &= " Order By cs.SegmentName, c.CampaignID, c.CampaignName"
        End Select

        addTable(d.ExecuteDataTable(CommandType.Text, sql))

        Me.setEndTime()

        Return response

    End Function

    ''' <summary>
    ''' Searches for email recipients. The area decides the source: -2 project assignees, -1
    ''' contacts of the activity's contact company, 1 users of the current company, 2 contacts owned
    ''' by the company, 3 leads. Only active rows with an email are returned, and keys already in
    ''' emailTo are left out.
    ''' </summary>
    Public Function searchAddEmail(ByVal request As ASObject) As ASObject

        If Not initRequest(request, True, False) Then
            Return response
        End If

        Dim area As Integer = parms("area")
        Dim useActivityFolders As Integer = parms("useActivityFolders")
        Dim projectKey As Integer = parms("projectKey")
        Dim activityContactCompanyKey As Integer = parms("activityContactCompanyKey")
        Dim emailTo As String = safeKeyList(parms("emailTo"))
        Dim folderKeys As String = safeKeyList(parms("folderKeys"))
        Dim searchText As String = u.DBSafe(parms("searchText"))

        Dim sql As String

        Select Case area
            Case -2
                sql = "Select u.UserKey, UserName, u.Email"
                sql &= " from vUserName u (nolock) "
                sql &= " inner join tAssignment a (nolock) on u.UserKey = a.UserKey"
                sql &= " Where u.Active = 1 AND (u.OwnerCompanyKey = " & companyKey & " OR u.CompanyKey = " & companyKey & ")"
                sql &= " and a.ProjectKey = " & projectKey
                sql &= " and u.Email is not null"
                ' The folder rule applies only when useActivityFolders is nonzero, and never in
                ' area 1. An empty folder list then means only unfoldered records.
                If useActivityFolders <> 0 Then
                    If folderKeys.Length > 0 Then
                        sql &= " AND (CMFolderKey is null OR CMFolderKey in (" & folderKeys & "))"
                    Else
                        sql &= " AND CMFolderKey is null"
                    End If
                End If
                ' A blank search adds no name filter, so the whole eligible list is returned.
                If searchText.Length > 0 Then
                    sql &= " AND UPPER(UserName) like '%" & searchText.ToUpper() & "%' "
                End If
                If emailTo.Length > 0 Then
                    sql &= " AND u.UserKey not in (" & emailTo & ")"
                End If
                sql &= " Order By UserName"
            Case -1
                sql = "Select u.UserKey, UserName, u.Email"
                sql &= " from vUserName u (nolock) "
                sql &= " Where u.Active = 1 AND u.CompanyKey = " & activityContactCompanyKey
                sql &= " and u.Email is not null"
                If useActivityFolders <> 0 Then
                    If folderKeys.Length > 0 Then
                        sql &= " AND (CMFolderKey is null OR CMFolderKey in (" & folderKeys & "))"
                    Else
                        sql &= " AND CMFolderKey is null"
                    End If
                End If
                If searchText.Length > 0 Then
                    sql &= " AND UPPER(UserName) like '%" & searchText.ToUpper() & "%' "
                End If
                If emailTo.Length > 0 Then
                    sql &= " AND u.UserKey not in (" & emailTo & ")"
                End If
                sql &= " Order By UserName"
            Case 1
                sql = "Select u.UserKey, u.UserName, u.Email"
                sql &= " from vUserName u (nolock) "
                sql &= " Where u.Active = 1 AND u.CompanyKey = " & companyKey
                sql &= " and u.Email is not null"
                If searchText.Length > 0 Then
                    sql &= " AND UPPER(UserName) like '%" & searchText.ToUpper() & "%' "
                End If
                If emailTo.Length > 0 Then
                    sql &= " AND u.UserKey not in (" & emailTo & ")"
                End If
                sql &= " Order By UserName"
            Case 2
                sql = "Select u.UserKey, UserName, u.Email, u.CompanyName"
                sql &= " from vUserName u (nolock) "
                sql &= " Where u.Active = 1 AND u.OwnerCompanyKey = " & companyKey
                sql &= " and u.Email is not null"
                If useActivityFolders <> 0 Then
                    If folderKeys.Length > 0 Then
                        sql &= " AND (CMFolderKey is null OR CMFolderKey in (" & folderKeys & "))"
                    Else
                        sql &= " AND CMFolderKey is null"
                    End If
                End If
                If searchText.Length > 0 Then
                    sql &= " AND UPPER(UserName) like '%" & searchText.ToUpper() & "%' "
                End If
                If emailTo.Length > 0 Then
                    sql &= " AND u.UserKey not in (" & emailTo & ")"
                End If
                sql &= " Order By UserName"
            Case 3
                ' Lead rows return UserKey as a constant 0 beside their UserLeadKey, so the column
                ' set matches the user-based areas. The emailTo exclusion in this branch is
                ' checked against UserLeadKey instead.
                sql = "select 0 as UserKey, u.UserLeadKey, LTRIM(RTRIM(ISNULL(FirstName,'') + ' ' + ISNULL(LastName,''))) AS UserName, u.Email, u.CompanyName"
                sql &= " from tUserLead u (nolock)"
                sql &= " where u.Active = 1 AND u.CompanyKey = " & companyKey
                sql &= " and u.Email is not null"
                If useActivityFolders <> 0 Then
                    If folderKeys.Length > 0 Then
                        sql &= " AND (CMFolderKey is null OR CMFolderKey in (" & folderKeys & "))"
                    Else
                        sql &= " AND CMFolderKey is null"
                    End If
                End If
                If searchText.Length > 0 Then
                    sql &= " AND UPPER(LTRIM(RTRIM(ISNULL(FirstName,'') + ' ' + ISNULL(LastName,'')))) like '%" & searchText.ToUpper() & "%' "
                End If
                If emailTo.Length > 0 Then
                    sql &= " AND u.UserLeadKey not in (" & emailTo & ")"
                End If
                sql &= " Order By UserName"
        End Select

        addTable(d.ExecuteDataTable(CommandType.Text, sql))
        Me.setEndTime()

        Return response

    End Function

    ''' <summary>
    ''' Returns recipients tied to one entity: project assignees, task users, a single contact or
    ''' lead, or the assigned or originator user. The folder rule applies only when
    ''' useActivityFolders is nonzero, and is skipped for the assigned and originator cases.
    ''' </summary>
    Public Function addEmail(ByVal request As ASObject) As ASObject

        If Not initRequest(request, True, False) Then
            Return response
        End If

        Dim entity As String = parms("entity")
        Dim useActivityFolders As Integer = parms("useActivityFolders")
        Dim entityKey As Integer = parms("entityKey")
        Dim folderKeys As String = safeKeyList(parms("folderKeys"))

        Dim sql As String

        Select Case entity
            Case "project"
                sql = "Select u.UserKey, UserName, u.Email"
                sql &= " from vUserName u (nolock) "
                sql &= " inner join tAssignment a (nolock) on u.UserKey = a.UserKey"
                sql &= " Where u.Active = 1 AND (u.OwnerCompanyKey = " & companyKey & " OR u.CompanyKey = " & companyKey & ")"
                sql &= " and a.ProjectKey = " & entityKey
                If useActivityFolders Then
                    If folderKeys.Length > 0 Then
                        sql &= " AND (CMFolderKey is null OR CMFolderKey in (" & folderKeys & "))"
                    Else
                        sql &= " AND CMFolderKey is null"
                    End If
                End If
            Case "task"
                sql = "Select u.UserKey, UserName, u.Email"
                sql &= " from vUserName u (nolock) "
                sql &= " inner join tTaskUser a (nolock) on u.UserKey = a.UserKey"
                sql &= " Where u.Active = 1 AND (u.OwnerCompanyKey = " & companyKey & " OR u.CompanyKey = " & companyKey & ")"
                sql &= " and a.TaskKey = " & entityKey
                If useActivityFolders Then
                    If folderKeys.Length > 0 Then
                        sql &= " AND (CMFolderKey is null OR CMFolderKey in (" & folderKeys & "))"
                    Else
                        sql &= " AND CMFolderKey is null"
                    End If
                End If
            Case "contact"
                sql = "Select u.UserKey, UserName, u.Email, u.CompanyName"
                sql &= " from vUserName u (nolock) "
                sql &= " Where u.UserKey = " & entityKey
                If useActivityFolders Then
                    If folderKeys.Length > 0 Then
                        sql &= " AND (CMFolderKey is null OR CMFolderKey in (" & folderKeys & "))"
                    Else
                        sql &= " AND CMFolderKey is null"
                    End If
                End If
            Case "lead"
                sql = "Select ul.UserLeadKey, ul.FirstName +  ' ' +  ul.LastName as UserName , ul.Email, ul.CompanyName"
                sql &= " from tUserLead ul (nolock) "
                sql &= " Where ul.UserLeadKey = " & entityKey
                If useActivityFolders Then
                    If folderKeys.Length > 0 Then
                        sql &= " AND (CMFolderKey is null OR CMFolderKey in (" & folderKeys & "))"
                    Else
                        sql &= " AND CMFolderKey is null"
                    End If
                End If
            Case "assigned"
                sql = "Select u.UserKey, UserName, u.Email, u.CompanyName"
                sql &= " from vUserName u (nolock) "
                sql &= " Where u.UserKey = " & entityKey
            Case "originator"
                sql = "Select u.UserKey, UserName, u.Email, u.CompanyName"
                sql &= " from vUserName u (nolock) "
                sql &= " Where u.UserKey = " & entityKey
        End Select

        addTable(d.ExecuteDataTable(CommandType.Text, sql))
        Me.setEndTime()

        Return response

    End Function

    ''' <summary>
    ''' Lists active opportunities for one contact company within the current company. Users without
    ''' viewOtherOpp see only those they manage. The company key is reduced to digits, commas and
    ''' spaces before it is put into the SQL.
    ''' </summary>
    Public Function checkForOpps(ByVal request As ASObject) As ASObject

        If Not initRequest(request, True, False) Then
            Return response
        End If

        Dim contactCompanyKey As String = safeKeyList(parms("contactCompanyKey"))

        Dim f As New Functions

        Dim sql As String
        sql = "Select 'Opportunity' as Type, 'tLead' as Entity, l.LeadKey as EntityKey, l.Subject as LinkDescription from tLead l (nolock) inner join tLeadStatus ls (nolock) on l.LeadStatusKey = ls.LeadStatusKey "
        sql &= " Where ls.Active = 1 AND l.CompanyKey = " & companyKey
        sql &= " AND l.ContactCompanyKey = " & contactCompanyKey
        If Not f.GetUserRight(userKey, "viewOtherOpp") Then
            sql &= " AND AccountManagerKey = " & userKey
        End If
        sql &= " Order By Subject"

        addTable(d.ExecuteDataTable(CommandType.Text, sql))
        Me.setEndTime()

        Return response

    End Function

    Protected Function getEmailSubject(ByVal action As String, Optional fullProjectName As String = "") As String

        Dim subject As String = ""

        If fullProjectName.Length > 0 Then
            subject = " [" & fullProjectName & "] "
        End If

        Select Case Me.activityEntity
            Case "Diary"
                subject &= "A diary item has been "
            Case "ToDo"
                subject &= "A to-do item has been "
            Case Else
                subject &= "An activity has been "
        End Select

        If action = "update" Then
            subject &= "Updated"
        Else
            subject &= "Added"
        End If

        Return subject

    End Function

    ''' <summary>
    ''' Subscribes or unsubscribes a user to an activity. The user falls back to the current
    ''' userKey, and the unsubscribe flag falls back to 0.
    ''' </summary>
    Public Function subscribe(ByVal request As ASObject) As ASObject

        If Not initRequest(request, True, False) Then
            Return response
        End If

        d.RemoveParameters()
        d.AddParameter("@ActivityKey", u.OverrideBlank(parms("activityKey"), 0L, ""))
        d.AddParameter("@UserKey", u.OverrideBlank(parms("userKey"), userKey, ""))
        d.AddParameter("@Unsubscribe", u.OverrideBlank(parms("unsubscribe"), 0L, ""))
        d.ExecNonQuery("sptActivitySubscribe")

        Return setResponse()

    End Function

    ''' <summary>
    ''' Posts a reply under a parent activity. The procedure's return value is the new activity key,
    ''' and a negative value means the parent was not found, which is logged and reported. On
    ''' success the new key and its child comments are returned. Optionally the project's
    ''' auto-subscribers are added too, and a notification is sent.
    ''' </summary>
    Public Function reply(ByVal request As ASObject) As ASObject

        If Not initRequest(request, True, False) Then
            Return response
        End If

        d.RemoveParameters()
        d.AddParameter("@ParentActivityKey", u.OverrideBlank(parms("parentActivityKey"), 0L, ""))
        d.AddParameter("@UserKey", userKey)
        d.AddParameter("@Notes", u.DBValue(parms("notes")))
        d.ExecNonQuery("sptActivityReply")
        Dim activityKey As Long = d.ReturnValue
        ' The error text is logged and also appended to the response, so the caller sees the
        ' missing parent key.
        If activityKey < 0 Then
            u.logError("Error duing Diary reply. Unable to find parent. ParentActivityKey = " & u.OverrideBlank(parms("parentActivityKey"), 0L, ""))
            appendError("Error duing Diary reply. Unable to find parent. ParentActivityKey = " & u.OverrideBlank(parms("parentActivityKey"), 0L, ""))
            Return setResponse()
        Else

            response("activityKey") = activityKey

            d.RemoveParameters()
            d.AddParameter("@ActivityKey", activityKey)
            d.AddParameter("@ChildOnly", 1)
            addTable(d.ExecuteDataTable("sptActivityGetToDoComments"))

            ' Lists assigned users on the reply's project who subscribe to the reply's entity
            ' type: diary subscribers for diary items, to-do subscribers for to-dos.
            If u.OverrideBlank(parms("returnProjectAutoSubscribe"), False, "") Then

                'Check the project for auto subscribe people
                Dim sql As String = "SELECT a.UserKey " &
                                    "FROM tAssignment a (nolock) " &
                                    "INNER JOIN tActivity act (nolock) ON a.ProjectKey = act.ProjectKey " &
                                    "WHERE act.ActivityKey = " & activityKey.ToString & " " &
                                    "AND ((act.ActivityEntity = 'Diary' AND a.SubscribeDiary = 1) " &
                                    "    OR " &
                                    "    (act.ActivityEntity = 'ToDo' AND a.SubscribeToDo = 1))"

                addTable(d.ExecuteDataTable(CommandType.Text, sql), "autoSubscribe")

            End If

            If u.OverrideBlank(parms("SendCommentNotification"), False, "") Then
                ' The fixed text is passed as the action argument with an empty custom subject. It
                ' therefore affects only the default subject that getEmailSubject builds when the
                ' activity has no subject.
                sendEmailNotification(activityKey, "A to-do item has been Commented On", "")
            End If

            Return setResponse()

        End If

    End Function

    ''' <summary>
    ''' Deletes every activity key that the thread procedure returns for the given activity. Both
    ''' rights flags are forced True first, so deleteActivityByKey's ownership checks pass for each
    ''' key. The flags remain True on this instance afterwards.
    ''' </summary>
    Public Function deleteThread(ByVal request As ASObject) As ASObject

        If Not initRequest(request, True, False) Then
            Return response
        End If

        canDeleteActivities = True
        canEditOtherActivities = True

        d.RemoveParameters()
        d.AddParameter("@ActivityKey", u.OverrideBlank(parms("activityKey"), 0L, ""))

        Dim dv As DataView = d.ExecuteDataView("sptActivityGetThreadKeys")

        If d.Populated Then
            For Each drv As DataRowView In dv
                Dim childActivityKey As Long = 0L
                childActivityKey = u.OverrideNull(drv("ActivityKey"), 0L)
                deleteActivityByKey(childActivityKey, userKey, companyKey)
            Next
        End If

        Return setResponse()

    End Function

    ''' <summary>
    ''' Deletes a single reply by key. Like deleteThread, it forces both rights flags True on the
    ''' instance first.
    ''' </summary>
    Public Function deleteReply(ByVal request As ASObject) As ASObject

        If Not initRequest(request, True, False) Then
            Return response
        End If

        canDeleteActivities = True
        canEditOtherActivities = True

        Dim activityKey As Long = u.OverrideBlank(parms("activityKey"), 0L, "")

        deleteActivityByKey(activityKey, userKey, companyKey)

        Return setResponse()

    End Function

    ''' <summary>
    ''' Validates and converts one import row. It checks lengths, dates and booleans, turns names
    ''' into keys for users, folders, activity types, projects, tasks, companies, contacts,
    ''' opportunities and leads, and normalizes reminder, priority, outcome and view-as values. It
    ''' then builds a links object from the resolved keys and returns True only when the row has no
    ''' errors.
    ''' </summary>
    Public Function prepImport(ByRef validation As Validation) As Boolean Implements IValidation.prepImport

        Dim f As New Functions
        Dim projectKey As Long = 0L
        Dim taskKey As Long = 0L
        Dim contactCompanyKey As Long = 0L
        Dim contactKey As Long = 0L
        Dim leadKey As Long = 0L
        Dim userLeadKey As Long = 0L
        Dim glCompanyKey As Long
        Dim valid As Boolean
        Dim reminderMinutes As Integer
        Dim newLinks As ASObject
        Dim newLink As ASObject
        Dim arNewLinks As New ArrayList


        With validation

            .validLength("Subject", 2000)

            .validDate("DateCompleted")

            valid = .validDate("ActivityDate")

            ' A DateCompleted column without a Completed column marks the row completed. In the
            ' reverse case, a completed row without a DateCompleted column gets ActivityDate, or
            ' today when that is blank.
            If .columnExists("DateCompleted") And Not .columnExists("Completed") Then .setFieldValue("Completed", 1)

            .validBoolean("Completed")

            If .getFieldValue("Completed") And Not .columnExists("DateCompleted") Then .setFieldValue("DateCompleted", u.OverrideBlank(.getFieldValue("ActivityDate"), Date.Today, ""))

            .validLength("AssignedUserKey", 200)
            .setEntityKey("AssignedUserKey", f.validUser(.companyKey, .getFieldValue("AssignedUserKey"), UserType.All, -1L))

            .validBoolean("Private")

            ' A folder name needs an assigned user, because folder access is checked against that
            ' user. Without one, the row gets an error and the folder is left unresolved.
            If .getFieldValue("CMFolderKey").Length > 0 Then
                If u.OverrideBlank(.getFieldValue("AssignedUserKey"), 0L, "") = 0L Then
                    .addRowError("Assigned To field is required to determine folder access")
                Else
                    .setFolderEntityKey("CMFolderKey", f.validFolderAdd(.getFieldValue("AssignedUserKey"), .getFieldValue("CMFolderKey"), "tActivity", -1L), "Activity")
                End If
            End If

            .validLength("ActivityTypeKey", 200)
            .setEntityKey("ActivityTypeKey", f.ValidActivityTypeName(.companyKey, .getFieldValue("ActivityTypeKey"), -1L))

            projectKey = f.ValidProjectNumber(.companyKey, .getFieldValue("ProjectKey"), -1L)

            .setEntityKey("ProjectKey", projectKey)

            ' Task IDs are checked only within a project. A project key below 0 adds an error, a
            ' key of 0 skips task validation, and a positive key resolves the TaskID inside that
            ' project.
            If .columnExists("TaskKey") Then
                If projectKey < 0L Then
                    .addRowError("You must specify a Project Number in order to validate the Task ID")
                ElseIf projectKey > 0L Then
                    taskKey = f.ValidTaskID(projectKey, .getFieldValue("TaskKey"), -1L)
                    .setEntityKey("TaskKey", taskKey)
                End If
            End If

            contactCompanyKey = f.validCompanyName(.companyKey, .getFieldValue("ContactCompanyKey"), -1L, 0L)

            .setEntityKey("ContactCompanyKey", contactCompanyKey, False, "")

            .validLength("ContactKey", 100)
            contactKey = f.validUser(.companyKey, .getFieldValue("ContactKey"), UserType.Contact, -1L)
            .setEntityKey("ContactKey", contactKey, .companyKey <> 0)

            leadKey = f.validLeadSubject(.companyKey, .getFieldValue("LeadKey"), -1L, contactCompanyKey)

            .setEntityKey("LeadKey", leadKey)

            userLeadKey = f.validUserLead(.companyKey, .getFieldValue("UserLeadKey"), -1L, 0L)

            .setEntityKey("UserLeadKey", userLeadKey)

            ' The start time is combined with ActivityDate into one DateTime only when the time is
            ' valid, the date passed validDate and the column exists. CDate then parses the date
            ' text, a space and the time text together.
            If .validTime("StartTime") And valid And .columnExists("StartTime") Then
                .setFieldValue("StartTime", CDate(.getFieldValue("ActivityDate") & " " & .getFieldValue("StartTime")))
            End If

            If .validTime("EndTime") And valid And .columnExists("EndTime") Then
                .setFieldValue("EndTime", CDate(.getFieldValue("ActivityDate") & " " & .getFieldValue("EndTime")))
            End If

            ' A reminder value that validReminder cannot map (a negative result) is accepted as a
            ' plain non-negative number of minutes. If it is not one, -2 is stored as the list
            ' key.
            If .columnExists("ReminderMinutes") Then
                reminderMinutes = f.validReminder(.getFieldValue("ReminderMinutes"))
                If reminderMinutes < 0 Then
                    If .validNumber("ReminderMinutes", 0, False) Then
                        reminderMinutes = .getFieldValue("ReminderMinutes")
                    Else
                        reminderMinutes = -2
                    End If
                End If
                .setListEntityKey("ReminderMinutes", reminderMinutes)
            End If

            ' A blank priority is stored as DBNull. Any other value must match one of
            ' validActivityPriority's exact strings, or the row gets an error.
            If .columnExists("Priority") Then
                If .getFieldValue("Priority").Length = 0 Then
                    .setFieldValue("Priority", DBNull.Value)
                Else
                    If Not validActivityPriority(.getFieldValue("Priority")) Then
                        .addRowError("The value " & .getFieldValue("Priority") & " in the field Priority is not valid")
                    End If
                End If
            End If

            .setEntityKey("OriginatorUserKey", f.validUser(.companyKey, .getFieldValue("OriginatorUserKey"), UserType.All, -1L))

            If .columnExists("ActivityEntity") Then
                Dim viewAsEntity As String = validActivityEntity(.getFieldValue("ActivityEntity"))
                If projectKey <= 0L And viewAsEntity <> "Activity" Then
                    .addRowError("The View As field requires a valid Project Number")
                Else
                    If viewAsEntity.Length = 0 Then
                        .addRowError("The value " & .getFieldValue("ActivityEntity") & " in the field View As is not valid")
                    Else
                        .setFieldValue("ActivityEntity", viewAsEntity)
                    End If
                End If
            End If

            .validBoolean("VisibleToClient")

            .validLength("Type", 200)
            .setEntityKey("Type", f.ValidActivityTypeName(.companyKey, .getFieldValue("Type"), -1L))

            If .columnExists("Outcome") Then
                If .getFieldValue("Outcome").Length = 0 Then
                    .setFieldValue("Outcome", DBNull.Value)
                Else
                    If Not validActivityOutcome(.getFieldValue("Outcome")) Then
                        .addRowError("The value " & .getFieldValue("Outcome") & " in the field Outcome is not valid")
                    End If
                End If
            End If

            ' Links are added in a fixed order for each positive key: project, task, contact,
            ' company, opportunity, lead. They are wrapped as insertedItems under the links field
            ' only when at least one exists.
            If projectKey > 0L Then
                newLink = New ASObject
                newLink.Add("Entity", "tProject")
                newLink.Add("EntityKey", projectKey)
                newLink.Add("Type", "Project")
                arNewLinks.Add(newLink)
            End If

            If taskKey > 0L Then
                newLink = New ASObject
                newLink.Add("Entity", "tTask")
                newLink.Add("EntityKey", taskKey)
                newLink.Add("Type", "Task")
                arNewLinks.Add(newLink)
            End If

            If contactKey > 0L Then
                newLink = New ASObject
                newLink.Add("Entity", "tUser")
                newLink.Add("EntityKey", contactKey)
                newLink.Add("Type", "Contact")
                arNewLinks.Add(newLink)
            End If

            If contactCompanyKey > 0L Then
                newLink = New ASObject
                newLink.Add("Entity", "tCompany")
                newLink.Add("EntityKey", contactCompanyKey)
                newLink.Add("Type", "Company")
                arNewLinks.Add(newLink)
            End If

            If leadKey > 0L Then
                newLink = New ASObject
                newLink.Add("Entity", "tLead")
                newLink.Add("EntityKey", leadKey)
                newLink.Add("Type", "Opportunity")
                arNewLinks.Add(newLink)
            End If

            If userLeadKey > 0L Then
                newLink = New ASObject
                newLink.Add("Entity", "tUserLead")
                newLink.Add("EntityKey", userLeadKey)
                newLink.Add("Type", "Lead")
                arNewLinks.Add(newLink)
            End If

            If arNewLinks.Count > 0 Then
                newLinks = New ASObject
                newLinks.Add("insertedItems", arNewLinks.ToArray)
                .setFieldValue("links", newLinks)
            End If

            ' When the session restricts GL companies, the key is resolved against what this user
            ' may use. Otherwise any GL company of the company is accepted.
            If .s.RestrictToGLCompany Then
                glCompanyKey = f.ValidGLCompanyRestrict(.companyKey, .getFieldValue("GLCompanyKey"), .userKey)
            Else
                glCompanyKey = f.ValidGLCompany(.companyKey, .getFieldValue("GLCompanyKey"))
            End If
            .setEntityKey("GLCompanyKey", glCompanyKey, False, "")


            Return Not .rowErrorsExist

        End With

    End Function

    ''' <summary>
    ''' Second validation pass. GLCompanyKey becomes required only when the session restricts GL
    ''' companies, and the result is True when the row has no errors.
    ''' </summary>
    Public Function validateData(ByRef validation As Validation) As Boolean Implements IValidation.validateData

        With validation
            If .s.RestrictToGLCompany Then
                .required("GLCompanyKey")
            End If
            Return Not .rowErrorsExist

        End With

    End Function

    ''' <summary>
    ''' The match is exact and case-sensitive. "1-High" passes, but "1-high" or "High" fails.
    ''' </summary>
    Private Function validActivityPriority(ByVal value As String) As Boolean
        Select Case value
            Case "1-High", "2-Medium", "3-Low"
                Return True
        End Select
        Return False
    End Function

    ''' <summary>
    ''' Only "Successful" and "Unsuccessful" pass, in exactly that case.
    ''' </summary>
    Public Function validActivityOutcome(ByVal value As String) As Boolean
        Select Case value
            Case "Successful", "Unsuccessful"
                Return True
        End Select
        Return False
    End Function

    Private Function validActivityEntity(ByVal value As String) As String
        Select Case value.ToLower()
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

    ''' <summary>
    ''' Keeps only digits, commas and spaces from any value before it is placed into an IN list. For
    ''' example, "12, 15a,x7" becomes "12, 157". Nothing gives an empty string, because
    ''' Convert.ToString returns String.Empty for a null object.
    ''' </summary>
    Private Function safeKeyList(ByVal value As Object) As String
        Dim text As String = Convert.ToString(value)
        Dim sb As New System.Text.StringBuilder
        For Each ch As Char In text
            If Char.IsDigit(ch) OrElse ch = ","c OrElse ch = " "c Then
                sb.Append(ch)
            End If
        Next
        Return sb.ToString
    End Function

    ''' <summary>
    ''' Request wrapper for the notification sender. The activity key falls back to 0 and the action
    ''' to "update" when absent.
    ''' </summary>
    Public Overloads Function sendEmailNotification(ByVal request As ASObject) As ASObject

        If Not initRequest(request, True, False) Then
            Return response
        End If

        Dim activityKey As Long = u.OverrideNull(parms("activityKey"), 0L)
        Dim action As String = u.OverrideNull(parms("Action"), "update")

        Call sendEmailNotification(activityKey, action, "")

        Return setResponse()

    End Function

    ''' <summary>
    ''' Sends the notification for one activity to every valid recipient, one message each. It loads
    ''' the sending user's session and the company preferences to choose the sender and reply-to,
    ''' reads the activity detail dataset, composes the subject and attachment links, then builds a
    ''' body for each distinct recipient group and caches it. A non-empty customSubject sets sendTo,
    ''' which skips the PopEmail reply-to choice.
    ''' </summary>
    Public Overloads Function sendEmailNotification(ByVal activityKey As Long, ByVal action As String, Optional customSubject As String = "", Optional ByRef dtEmailTo As DataTable = Nothing, Optional ByVal sUserKey As String = "")

        Dim sendTo As Boolean = customSubject.Length > 0

        Dim ss As New DBSession()
        Dim myParams As New ASObject
        ' When called with no request parameters, FromPhone defaults to 1. That selects the
        ' page-rendering call with the extra path arguments further down.
        If Not parms Is Nothing Then
            myParams.Add("FromPhone", u.OverrideNull(parms("FromPhone"), 0L))
        Else
            myParams.Add("FromPhone", 1L)
        End If

        ' A supplied sUserKey loads that user's session and replaces the instance's userKey and
        ' companyKey. Calls made on this object later run as that user.
        If sUserKey.Length > 0 Then
            ss.Load("user", CLng(sUserKey))
            userKey = ss.UserKey
            companyKey = ss.CompanyKey
        Else
            ss.Load("user", userKey)
        End If

        Dim smtp As New SMTP(companyKey, userKey)
        Dim f As New Functions
        Dim atl As New Hashtable()
        Dim mailBody As String = ""
        Dim subject As String = ""
        Dim mailTo As String = ""
        Dim mailFrom As String = String.Empty
        Dim url As String
        Dim ProjectNumber As String = ""
        Dim ProjectName As String = ""
        Dim ProjectFullName As String = ""
        Dim TaskInfo As String = "-"
        Dim ContactName As String = ""
        Dim UserLeadName As String = ""
        Dim CompanyName As String = ""
        Dim OpportunitySubject As String = ""
        Dim Campaign As String = ""
        Dim AssignedUserName As String = ""
        Dim entityName As String = ""
        Dim ActivityCompleted As Boolean = False
        Dim completedMessage As String = String.Empty

        Dim AddAttachmentsToEmail As Boolean = ss.Session("ActivityAddAttachmentsToEmail")
        Dim AddAttachmentsToEmailDiary As Boolean = ss.Session("DiaryAddAttachmentsToEmail")

        Dim gr As DataRow
        gr = f.GetPreferenceRow(companyKey)
        ' The sender starts as the user's own email, falling back to the preference SystemEmail.
        ' When ForceSystemAsFrom is 1, SystemEmail replaces it outright.
        Dim SystemEmail As String = u.OverrideBlank(ss.UserEmail, u.OverrideNull(gr("SystemEmail")))
        Dim usingDefaultSmtpSender As Boolean = (u.OverrideBlank(gr("ActivityEmailSender"), 0L, "") = 1)
        Dim emailSubjectFormat As Integer = u.OverrideBlank(gr("EmailSubjectFormat"), 0L, "")

        ' The reply-to starts as the preference PopEmail. If that is blank and the system address
        ' is forced, it uses SystemEmail instead. Any still-blank value is later filled from the
        ' user's email, then the session's system email.
        If Not sendTo Then
            mailTo = u.OverrideNull(gr("PopEmail"))
            If mailTo.Length = 0 Then
                If u.OverrideNull(gr("ForceSystemAsFrom"), 0L) = 1 Then
                    mailTo = u.OverrideBlank(gr("SystemEmail"))
                End If
            End If
        End If

        If u.OverrideNull(gr("ForceSystemAsFrom"), 0L) = 1 Then
            SystemEmail = u.OverrideNull(gr("SystemEmail"))
        End If

        d.RemoveParameters()
        d.AddParameter("ActivityKey", activityKey)
        Dim ds As DataSet = d.ExecuteDataset("sptActivityGetDetail")

        Dim row As DataRow
        If ds.Tables(0).Rows.Count > 0 Then
            row = ds.Tables(0).Rows(0)
            AssignedUserName = u.OverrideBlank(row("AssignedUserName"), "")
            ProjectNumber = u.OverrideBlank(row("ProjectNumber"), "")
            ProjectName = u.OverrideBlank(row("ProjectName"), "")
            subject = u.OverrideBlank(row("Subject"), "")
            TaskInfo = u.OverrideBlank(row("TaskID"), "") & "-" & u.OverrideBlank(row("TaskName"), "")
            ContactName = u.OverrideBlank(row("ContactName"), "")
            UserLeadName = u.OverrideBlank(row("UserLeadName"), "")
            CompanyName = u.OverrideBlank(row("CompanyName"), "")
            OpportunitySubject = u.OverrideBlank(row("OpportunitySubject"), "")
            entityName = u.OverrideBlank(row("ActivityEntity"), "")
            ActivityCompleted = (u.OverrideBlank(row("Completed"), 0L, "") = 1)
        End If

        ProjectFullName = String.Empty
        If ProjectNumber.Length > 0 Then
            ProjectFullName = ProjectNumber & "-" & ProjectName
        End If

        ' An existing subject gets the project added by EmailSubjectFormat. With project 1001
        ' "Web" and subject "Kickoff": 0 gives " [1001-Web] Kickoff", 1 gives " [1001] Kickoff
        ' (Web)", 2 gives "Kickoff [1001-Web]", and any other format leaves it unchanged. With no
        ' subject at all, getEmailSubject supplies one.
        If subject.Length > 0 Then
            If ProjectFullName.Length > 0 Then
                Select Case emailSubjectFormat
                    Case 0
                        subject = " [" & ProjectFullName & "] " & subject
                    Case 1
                        subject = " [" + ProjectNumber & "] " & subject & " (" & ProjectName & ")"
                    Case 2
                        subject = subject & " [" & ProjectFullName & "]"
                End Select
            End If
        Else
            subject = getEmailSubject(action, ProjectFullName)
        End If

        ' Table 10 holds the campaign link. Only its first row's description is shown in the body.
        If ds.Tables(10).Rows.Count > 0 Then
            row = ds.Tables(10).Rows(0)
            Campaign = u.OverrideBlank(row("LinkDescription"), "")
        End If

        Dim activityLink As String = ""
        smtp.Subject = subject
        mailTo = u.OverrideBlank(mailTo, u.OverrideBlank(ss.UserEmail, ss.SystemEmail))
        smtp.SetFrom(SystemEmail, ss.UserName)
        smtp.ReplyTo = mailTo
        Dim smtpHeader As New Hashtable

        '######################################################################
        'Add attachments
        '######################################################################
        If ds.Tables(2).Rows.Count > 0 Then

            Dim usingWebDAV As Boolean = f.usingWebDAV(companyKey)
            If usingWebDAV Then

                Dim wdo As WebDAVServerOptions = f.GetWebDAVServerOptions(companyKey)
                Dim webDavUrlBase As String = wdo.serverURL

                Dim oBox As BoxWebDav
                Dim oAmazon As AmazonWebDAV


                For Each row In ds.Tables(2).Rows

                    If activityLink.Length = 0 Then
                        activityLink = "<div style=""font-family:Arial;padding-top:15px;"">To view the attachments, click the following link(s):</div>"
                    End If

                    Dim url1 As String
                    Select Case wdo.type
                        ' Each storage type builds its URL differently. The Box and Amazon helper
                        ' objects are created on first use and reused for the rest of the loop.
                        Case WebDAV.ServerType.host, WebDAV.ServerType.Dropbox
                            url1 = u.EndsWith(webDavUrlBase, "/") & "attachments/" & u.OverrideNull(row("Path")) & "/" & HttpContext.Current.Server.UrlEncode(u.OverrideNull(row("FileName"))) & "?a=" & u.getEncryptedAuthToken(userKey, companyKey, 5L)
                        Case WebDAV.ServerType.Box
                            If oBox Is Nothing Then oBox = New BoxWebDav(ss.UserKey, ss.CompanyKey, HttpContext.Current.Server, wdo)
                            url1 = oBox.getDownloadLink(u.OverrideNull(row("FileID")))
                        Case WebDAV.ServerType.DropBox_Dev
                            url1 = DropBoxWebDAV.downloadURL("attachments/" & u.OverrideNull(row("Path")) & "/" & HttpContext.Current.Server.UrlEncode(u.OverrideNull(row("FileName"))), wdo)
                        Case WebDAV.ServerType.Amazon, Is >= WebDAV.ServerType.Custom
                            If oAmazon Is Nothing Then oAmazon = New AmazonWebDAV(ss.UserKey, ss.CompanyKey, HttpContext.Current.Server, wdo)
                            ' Double quotes in the returned link are encoded as %22 so the link
                            ' cannot close the href attribute it is placed in.
                            url1 = oAmazon.getDownloadLink("attachments/" & u.OverrideNull(row("Path")) & "/" & u.OverrideNull(row("FileName"))).Replace("""", "%22")
                    End Select

                    activityLink &= "<div style=""font-family:Arial;""><a href=""" & url1 & """>" & u.OverrideNull(row("FileName")) & "</a></div>"

                Next

            Else

                Dim fileLinkBase As String = u.GetAppSetting("PublicSiteAddress") & "/commonPages/attachment_download.aspx?AttachmentKey="
                For Each row In ds.Tables(2).Rows

                    If activityLink.Length = 0 Then
                        activityLink = "<div style=""font-family:Arial;padding-top:15px;"">To view the attachments, click the following link(s):</div>"
                    End If
                    url = fileLinkBase & row("AttachmentKey") & "&a=" & u.getEncryptedAuthToken(0, companyKey, 5L)
                    activityLink &= "<div style=""font-family:Arial;""><a href=""" & url & """>" & row("FileName") & "</a></div>"
                Next
            End If

        End If


        Dim at As New DataTable
        ' A caller-supplied recipient table replaces table 1. The "Email Recipients" name list in
        ' every body comes from that same table.
        If dtEmailTo Is Nothing Then
            at = ds.Tables(1)
        Else
            at = dtEmailTo
        End If
        Dim ToList As String
        ToList = getUserNames(at)
        Dim email As String
        Dim completedUser As String = String.Empty

        ' In mobile mode, bodies are cached under "ClientVendorLogin|TimeZoneIndex". Recipients
        ' who share both values get the same body, built once. For example, two internal users in
        ' one zone and one client user produce two bodies for three sends.
        If mobile Then

            For Each row In at.Rows
                email = u.OverrideNull(row("Email"), "")
                'if email is valid and email is not sender
                If u.ValidateEMail(email, "") And (email.ToLower <> ss.UserEmail.ToLower Or usingDefaultSmtpSender) Then
                    url = row("ClientVendorLogin") & "|" & u.OverrideBlank(row("TimeZoneIndex"), 35, "").ToString '35 = Eastern
                    If Not atl.ContainsKey(url) Then
                        mailBody = getActivityMailBody(activityKey, "", row("ClientVendorLogin"), u.OverrideBlank(row("TimeZoneIndex"), 35, ""), companyKey, ss)
                        If Campaign.Length > 0 Then
                            mailBody &= "<div style=""font-family:Arial;"">Campaign: " & Campaign & "</div>"
                        End If
                        If UserLeadName.Length > 0 Then
                            mailBody &= "<div style=""font-family:Arial;"">Lead: " & UserLeadName & "</div>"
                        End If
                        If ContactName.Length > 0 Then
                            mailBody &= "<div style=""font-family:Arial;"">Contact: " & ContactName & "</div>"
                        End If
                        If CompanyName.Length > 0 Then
                            mailBody &= "<div style=""font-family:Arial;"">Company: " & CompanyName & "</div>"
                        End If
                        If OpportunitySubject.Length > 0 Then
                            mailBody &= "<div style=""font-family:Arial;"">Opportunity: " & OpportunitySubject & "</div>"
                        End If
                        If entityName = "ToDo" And ActivityCompleted Then
                            completedUser = " (who has completed this To Do)"
                        End If
                        If AssignedUserName.Length > 0 Then
                            mailBody &= "<div style=""font-family:Arial;"">Assigned To: " & AssignedUserName & completedUser & "</div>"
                        Else
                            If completedUser.Length > 0 Then
                                mailBody &= "<div style=""font-family:Arial;"">Assigned To: Unknown" & completedUser & "</div>"
                            End If
                        End If
                        If activityLink.Length > 0 Then
                            mailBody &= activityLink
                        End If
                        mailBody &= "<div style=""font-family:Arial;""><br>Email Recipients:<br>" & ToList & "</div>"
                        atl.Add(url, mailBody)
                    End If
                    mailBody = atl(url)
                    ' Recipients are cleared before each send, so every message goes to exactly
                    ' one address.
                    smtp.Recipients.Clear()
                    smtp.AddTo(row("Email"))
                    smtp.SetHTMLBody(mailBody)
                    smtp.SendMail()
                End If
            Next

        Else

            For Each row In at.Rows
                email = u.OverrideNull(row("Email"), "")
                'if email is valid and email is not sender
                If u.ValidateEMail(email, "") And (email.ToLower <> ss.UserEmail.ToLower Or usingDefaultSmtpSender) Then
                    ' The page link carries the activity key, client-vendor flag, reply-message
                    ' flag, time zone and the encoded custom subject. It is both the rendered
                    ' page's address and the cache key, so recipients whose links match share one
                    ' rendered body.
                    url = u.BuildLink("activity_email.aspx", "ActivityKey=" & activityKey.ToString() & "&ToClientVendor=" & IIf(row("ClientVendorLogin") = 1, "True", "False") & "&HideReplyMessage=" & IIf(mailFrom.Length > 0, "True", "False") & "&TimeZoneIndex=" & u.OverrideBlank(row("TimeZoneIndex"), ss.TimeZoneIndex, "") & "&CustomSubject=" & System.Web.HttpUtility.UrlEncode(customSubject), False)
                    If Not atl.ContainsKey(url) Then
                        ' FromPhone = 1 calls the page renderer with two extra arguments, one of
                        ' them a "../" path. Other values use the three-argument form.
                        If u.OverrideNull(myParams("FromPhone"), 0L) = 1 Then
                            mailBody = smtp.GetHtmlBodyFromPage(companyKey, ".", url, False, "../")
                        Else
                            mailBody = smtp.GetHtmlBodyFromPage(companyKey, ".", url)
                        End If
                        If Campaign.Length > 0 Then
                            mailBody &= "<div style=""font-family:Arial;"">Campaign: " & Campaign & "</div>"
                        End If
                        If UserLeadName.Length > 0 Then
                            mailBody &= "<div style=""font-family:Arial;"">Lead: " & UserLeadName & "</div>"
                        End If
                        If ContactName.Length > 0 Then
                            mailBody &= "<div style=""font-family:Arial;"">Contact: " & ContactName & "</div>"
                        End If
                        If CompanyName.Length > 0 Then
                            mailBody &= "<div style=""font-family:Arial;"">Company: " & CompanyName & "</div>"
                        End If
                        If OpportunitySubject.Length > 0 Then
                            mailBody &= "<div style=""font-family:Arial;"">Opportunity: " & OpportunitySubject & "</div>"
                        End If
                        If entityName = "ToDo" And ActivityCompleted Then
                            completedUser = " (who has completed this To Do)"
                        End If
                        If AssignedUserName.Length > 0 Then
                            mailBody &= "<div style=""font-family:Arial;"">Assigned To: " & AssignedUserName & completedUser & "</div>"
                        Else
                            If completedUser.Length > 0 Then
                                mailBody &= "<div style=""font-family:Arial;"">Assigned To: Unknown" & completedUser & "</div>"
                            End If
                        End If
                        If activityLink.Length > 0 Then
                            mailBody &= activityLink
                        End If
                        mailBody &= "<div style=""font-family:Arial;""><br>Email Recipients:<br>" & ToList & "</div>"
                        atl.Add(url, mailBody)
                    End If
                    smtp.SetHTMLBody(atl(url))
                    smtp.Recipients.Clear()
                    smtp.AddTo(row("Email"))
                    smtp.SendMail()
                End If
            Next
        End If

    End Function

    ''' <summary>
    ''' Builds an HTML body from the activity's thread. The first thread row gives the header,
    ''' project, subject and notes. Diaries then list top-level posts, and other entities list child
    ''' comments newest first. Times are shown in the recipient's time zone.
    ''' </summary>
    Private Function getActivityMailBody(ByVal ActivityKey As Long, ByVal OriginalBody As String, ByVal ClientVendor As Boolean, ByVal TimeZoneIndex As Integer, ByVal actCompanyKey As Long, ByVal s As DBSession) As String

        Dim mailBody As String = "<table style=""width:100%;font-family:Arial;""><tr><td>"
        Dim PostAction As String = ""
        Dim ActivityLink As String = ""

        d.RemoveParameters()
        d.AddParameter("@ActivityKey", ActivityKey)
        Dim dv2 As DataView
        dv2 = d.ExecuteDataView("sptActivityGetThread")
        If dv2.Count > 0 Then
            Dim drc As DataRow
            Dim dt As DataTable
            drc = dv2.ToTable.Rows(0)
            ' A thread with a single row is described as "posted"; more rows make it "replied".
            Dim replied As String = IIf(dv2.Count = 1, "posted", "replied")
            ' When the original body holds a launch.aspx anchor, its tag and text are cut out, its
            ' href is replaced with a link to the project page (the client page for client-vendor
            ' recipients), and that link is used for the project title below.
            If OriginalBody.Contains("launch.aspx") Then
                Dim pos As Integer
                pos = OriginalBody.IndexOf("launch.aspx")
                pos = OriginalBody.Substring(0, pos).LastIndexOf("<")
                PostAction = OriginalBody.Substring(pos, OriginalBody.IndexOf(">", pos) - pos + 1)
                pos += PostAction.Length
                PostAction &= OriginalBody.Substring(pos, OriginalBody.IndexOf("</a>", pos) - pos + 4)
                pos = PostAction.IndexOf("href")
                pos = PostAction.IndexOf("""", pos)
                ActivityLink = PostAction.Substring(pos, PostAction.IndexOf("""", pos + 2) - pos)
                PostAction = PostAction.Replace(ActivityLink, "#")
                pos = ActivityLink.IndexOf("launch.aspx") + 11
                ActivityLink = ActivityLink.Substring(0, pos)
                If ClientVendor Then
                    ActivityLink = u.BuildLink(ActivityLink, "actionid=clientProjectCentral&actionkey=" & drc("ProjectKey"), False) & """"
                Else
                    ActivityLink = u.BuildLink(ActivityLink, "actionid=pmProjectEdit&actionkey=" & drc("ProjectKey"), False) & """"
                End If
                PostAction = PostAction.Replace("#", ActivityLink)
            End If
            ' The first line of the body marks where a reply ends. It tells recipients that text
            ' above it becomes a comment on this item, naming the item's type through
            ' GetActivityType and the activity key.
            mailBody &= "<table style=""width:100%;color:#666666;""><tr><td style=""padding-bottom:30px;"">## All text above this line will be posted as a comment on this " & GetActivityType(drc("ActivityEntity")) & " item [" & ActivityKey.ToString & "] ##</td></tr></table>"
            If u.OverrideBlank(drc("ProjectFullName")).Length > 0 Then
                mailBody &= "<table style=""width:100%;font-weight: bold;font-size:14pt;""><tr><td>"
                If ActivityLink.Length > 0 Then
                    mailBody &= "<a id=""projectLink"" href=" & ActivityLink & ">" & drc("ProjectFullName") & "</a>"
                Else
                    mailBody &= drc("ProjectFullName")
                End If
                If u.OverrideBlank(drc("TaskName")).Length > 0 Then
                    mailBody &= "<tr><td>" & u.OverrideBlank(drc("TaskName"))
                End If
                mailBody &= "</td></tr></table>"
            End If
            mailBody &= "<table style=""width:100%;color:#c53727""><tr><td><h2>"
            mailBody &= u.OverrideBlank(drc("Subject"))
            mailBody &= "</h2></td></tr></table>"
            mailBody &= "<table style=""width:100%;background-color:#eee;border-radius:15px 15px;""><tr><td>"
            ' For diaries, the header row is re-selected by the activity's own key, and the list
            ' is switched to top-level posts (ParentActivityKey = 0) with the poster's name and
            ' time. Other entities list only child rows, sorted by descending key so the newest
            ' comment comes first.
            If u.OverrideBlank(drc("ActivityEntity")) = "Diary" Then
                'Thread of comments
                dv2.RowFilter = "ActivityKey = " & ActivityKey.ToString
                drc = dv2.ToTable.Rows(0)
                dv2.RowFilter = ""
                dv2.RowFilter = "ParentActivityKey = 0"
                dt = dv2.ToTable
                mailBody &= "<table style=""width:100%;font-weight:bold;""><tr><td>"
                mailBody &= "<span style=""color:#0066FF;"">" & drc("AddedByUserName") & "</span> " & replied & " on " & u.ToLocalTime(u.OverrideBlank(drc("DateAdded"), Now, ""), TimeZoneIndex)
                mailBody &= "</td></tr></table>"
            Else
                'Flat list of comments
                dv2.RowFilter = "ParentActivityKey > 0"
                dv2.Sort = "ActivityKey DESC"
                dt = dv2.ToTable
            End If
            ' Notes have CRLF pairs and empty paragraphs turned into <br /> so line breaks survive
            ' in the HTML body.
            mailBody &= "<table style=""width:100%;""><tr><td>" & u.OverrideBlank(drc("Notes")).Replace(Chr(13) & Chr(10), "<br />").Replace("<p></p>", "<br />") & "</td></tr></table>"
            If u.OverrideBlank(drc("ActivityDate")).Length > 0 And u.OverrideBlank(drc("ActivityEntity")) <> "Diary" Then
                mailBody &= "<table style=""width:100%;""><tr><td><span style=""color:#666666;"">Due: </span>" & u.ToLocalDate(drc("ActivityDate"), s.Culture) & "</td></tr></table>"
            End If
            If u.OverrideBlank(drc("ActivityEntity")) <> "Diary" Then
                mailBody &= "<table style=""width:100%;color:#666666;""><tr><td>Comments:</td></tr></table>"
            End If
            If dt.Rows.Count > 0 Then
                mailBody &= "<table style=""width:100%;"">"
                ' Non-diary comments are separated by horizontal rules. Diary posts each get a "To
                ' this diary post:" heading above the poster's name and time.
                For Each rw As DataRow In dt.Rows
                    If u.OverrideBlank(drc("ActivityEntity")) <> "Diary" Then
                        mailBody &= "<tr><td><hr /></td></tr>"
                    Else
                        mailBody &= "<tr><td style=""font-weight:bold;"">"
                        mailBody &= "To this diary post:"
                        mailBody &= "</td></tr>"
                    End If
                    mailBody &= "<tr><td style=""font-weight: bold;""><span style=""color:#0066FF;"">" & u.OverrideBlank(rw("AddedByUserName")) & "</span> on " & u.ToLocalTime(u.OverrideBlank(rw("DateAdded"), Now, ""), TimeZoneIndex) & "</td></tr>"
                    mailBody &= "<tr><td>" & u.OverrideBlank(rw("Notes")).Replace(Chr(13) & Chr(10), "<br />").Replace("<p></p>", "<br />") & "</td></tr>"
                Next
                mailBody &= "</table>"
            End If
            mailBody &= "</td></tr></table>"
        End If
        mailBody &= "</td></tr></table>"

        Return mailBody

    End Function

    ''' <summary>
    ''' Joins the UserName of each row with &lt;br&gt;, so rows "first" and "second" give
    ''' "first&lt;br&gt;second". A null table or a table with no rows gives an empty string.
    ''' </summary>
    Protected Function getUserNames(ByRef dtEmailTo As DataTable) As String
        Dim td As String = ""
        If Not dtEmailTo Is Nothing Then
            Dim rw As DataRow
            For Each rw In dtEmailTo.Rows
                If Len(td) = 0 Then
                    td = u.OverrideNull(rw("UserName"), "")
                Else
                    td &= "<br>" & u.OverrideNull(rw("UserName"), "")
                End If
            Next
        End If
        Return td
    End Function

    Protected Function GetActivityType(ByVal Entity As String) As String
        Select Case Entity
            Case "ToDo"
                Return "To Do"
            Case Else
                Return Entity
        End Select
    End Function

    ''' <summary>
    ''' Sends one message, with a plain-text and an HTML body, to every recipient of an activity.
    ''' The userKey parameter hides the field and falls back to it when 0. Nothing is sent when the
    ''' detail query is empty or the recipient table has no rows.
    ''' </summary>
    Public Sub sendEmailNotificationInternal(ByVal activityKey As Long, Optional ByVal userKey As Long = 0, Optional ByRef dtEmailTo As DataTable = Nothing)

        If userKey = 0 Then userKey = Me.userKey

        Dim ds As DataSet
        Dim row As DataRow

        Dim ProjectKey As Long = 0
        Dim Project As String
        Dim ProjectNumber As String
        Dim ProjectName As String
        Dim Contact As String = ""
        Dim ContactKey As Long = 0
        Dim UserLead As String = ""
        Dim UserLeadKey As Long = 0
        Dim contactCompanyKey As Long = 0
        Dim OpportunityOwnerKey As Long = 0
        Dim Company As String = ""
        Dim CompanyDetail As String = ""
        Dim TaskKey As Long = 0
        Dim TaskDetail As String = ""

        Dim dtToDetail As DataTable

        Dim dt As DataTable
        Dim dr As DataRow

        Dim phones1 As String = ""
        Dim phones2 As String = ""
        Dim activityDateDetail As String = ""
        Dim activityStartEndTime As String = ""
        Dim activityAssignedTo As String = ""

        Dim smtp As SMTP
        Dim notes As String = ""
        Dim body1 As String = ""
        Dim body2 As String = ""

        Dim subject As String = ""

        Dim f As New Functions
        Dim bd As DBSession = New DBSession
        bd.Load("user", userKey)

        d.RemoveParameters()
        d.AddParameter("@ActivityKey", activityKey)
        ds = d.ExecuteDataset("sptActivityGetDetail")
        If Not d.Populated Then Exit Sub

        Dim AddAttachmentsToEmail As Boolean = bd.Session("ActivityAddAttachmentsToEmail")

        row = ds.Tables(0).Rows(0)
        If dtEmailTo Is Nothing Then
            dtToDetail = ds.Tables(1)
        Else
            dtToDetail = dtEmailTo
        End If

        dt = ds.Tables(2)

        ' The assigned user's display name is read from the user row, but only when the activity
        ' has a positive AssignedUserKey.
        If u.OverrideNull(row("AssignedUserKey"), 0L) > 0L Then
            dr = f.GetUserRow(row("AssignedUserKey"))
            activityAssignedTo = "Assigned To: " & u.OverrideNull(dr("FirstName")) & " " & u.OverrideNull(dr("LastName"))
        End If

        activityDateDetail = "Activity Date: " & u.FormatDate(u.OverrideNull(row("ActivityDate")), bd.Culture)

        If u.OverrideNull(row("StartTime")) <> "" Then
            activityStartEndTime = "Activity Time: " & u.FormatTime(u.OverrideNull(row("StartTime")), bd.Culture)
            If u.OverrideNull(row("EndTime")) <> "" Then activityStartEndTime &= " - " & u.FormatTime(u.OverrideNull(row("EndTime")), bd.Culture)
        End If

        ' The completion date is appended to the date line only for completed activities, giving
        ' e.g. "Activity Date: …, Completed: …".
        If u.OverrideNull(row("Completed"), 0L) = 1 Then
            activityDateDetail &= ", Completed: " & u.FormatDate(u.OverrideNull(row("DateCompleted")), bd.Culture)
        End If

        If dtToDetail.Rows.Count > 0 Then

            Dim usersDetail As New DataTable
            usersDetail.Columns.Add("Type")
            usersDetail.Columns.Add("Entity")
            usersDetail.Columns.Add("EntityKey")
            usersDetail.Columns.Add("LinkDescription")
            Dim dr2 As DataRow

            ProjectKey = u.OverrideNull(row("ProjectKey"), 0L)
            ProjectNumber = u.OverrideNull(row("ProjectNumber"), "")
            ProjectName = u.OverrideNull(row("ProjectName"), "")
            Project = String.Empty
            If ProjectNumber.Length > 0 Then
                Project = ProjectNumber & "-" & ProjectName
            End If
            subject = u.OverrideNull(row("Subject"), "")
            ContactKey = u.OverrideNull(row("ContactKey"), 0L)
            UserLeadKey = u.OverrideNull(row("UserLeadKey"), 0L)
            contactCompanyKey = u.OverrideNull(row("ContactCompanyKey"), 0L)
            OpportunityOwnerKey = u.OverrideNull(row("OpportunityOwnerKey"), 0L)
            TaskKey = u.OverrideNull(row("TaskKey"), 0L)

            ' Link tables 3 to 8 are merged into usersDetail. Rows that match the activity's own
            ' contact, lead or company are taken out and shown as dedicated lines instead. A
            ' contact or company matches only when the activity has no lead.
            dt = ds.Tables(3)
            For Each dr2 In dt.Rows
                dr = usersDetail.NewRow()
                dr("Type") = dr2("Type")
                dr("Entity") = dr2("Entity")
                dr("EntityKey") = dr2("EntityKey")
                dr("LinkDescription") = dr2("LinkDescription")
                usersDetail.Rows.Add(dr)
            Next

            dt = ds.Tables(4)
            For Each dr2 In dt.Rows
                ' The matching contact contributes its name and, when present, office and cell
                ' phone lines, instead of a link row.
                If ContactKey = u.OverrideNull(dr2("EntityKey"), 0L) And UserLeadKey = 0 Then
                    Contact = "Contact: " & u.OverrideNull(dr2("LinkDescription"))
                    If u.OverrideNull(dr2("Phone1")) <> "" Then
                        phones1 = "Phone: " & dr2("Phone1")
                    End If
                    If u.OverrideNull(dr2("Cell")) <> "" Then
                        phones2 = "Cell Phone: " & dr2("Cell")
                    End If
                Else
                    dr = usersDetail.NewRow()
                    dr("Type") = dr2("Type")
                    dr("Entity") = dr2("Entity")
                    dr("EntityKey") = dr2("EntityKey")
                    dr("LinkDescription") = dr2("LinkDescription")
                    usersDetail.Rows.Add(dr)
                End If
            Next

            dt = ds.Tables(5)
            For Each dr2 In dt.Rows
                ' The matching lead supplies the lead line, extended with the lead's title, and
                ' the company line taken from the lead's company field.
                If UserLeadKey = u.OverrideNull(dr2("EntityKey"), 0L) Then
                    UserLead = "Lead: " & u.OverrideNull(dr2("LinkDescription"))
                    If u.OverrideNull(row("UserLeadTitle")) <> "" Then
                        UserLead &= ", " & row("UserLeadTitle")
                    End If
                    If u.OverrideNull(row("UserLeadCompany")) <> "" Then
                        Company = "Company: " & row("UserLeadCompany")
                    End If
                Else
                    dr = usersDetail.NewRow()
                    dr("Type") = dr2("Type")
                    dr("Entity") = dr2("Entity")
                    dr("EntityKey") = dr2("EntityKey")
                    dr("LinkDescription") = dr2("LinkDescription")
                    usersDetail.Rows.Add(dr)
                End If
            Next

            dt = ds.Tables(6)
            For Each dr2 In dt.Rows
                If contactCompanyKey = u.OverrideNull(dr2("EntityKey"), 0L) And UserLeadKey = 0 Then
                    Company = "Company: " & u.OverrideNull(dr2("LinkDescription"))
                Else
                    dr = usersDetail.NewRow()
                    dr("Type") = dr2("Type")
                    dr("Entity") = dr2("Entity")
                    dr("EntityKey") = dr2("EntityKey")
                    dr("LinkDescription") = dr2("LinkDescription")
                    usersDetail.Rows.Add(dr)
                End If
            Next

            dt = ds.Tables(7)
            For Each dr2 In dt.Rows
                dr = usersDetail.NewRow()
                dr("Type") = dr2("Type")
                dr("Entity") = dr2("Entity")
                dr("EntityKey") = dr2("EntityKey")
                dr("LinkDescription") = dr2("LinkDescription")
                usersDetail.Rows.Add(dr)
            Next

            dt = ds.Tables(8)
            For Each dr2 In dt.Rows
                dr = usersDetail.NewRow()
                dr("Type") = dr2("Type")
                dr("Entity") = dr2("Entity")
                dr("EntityKey") = dr2("EntityKey")
                dr("LinkDescription") = dr2("LinkDescription")
                usersDetail.Rows.Add(dr)
            Next

            smtp = New SMTP(Me.companyKey)

            notes = u.OverrideNull(row("Notes"), "")
            notes = u.Replace(notes, "&apos;", "'")

            body1 = u.AppendText(body1, "Activity Notes: ", notes, Chr(13) & Chr(10), Chr(13) & Chr(10))
            body2 = u.AppendText(body2, "Activity Notes:<br />", "<blockquote>" & notes & "</blockquote>", "</p><p>")

            'Link 1: Mobile link
            Dim l As String
            l = u.BuildLink(u.EndsWith(u.GetAppSetting("PublicSiteAddress"), "/") & "mobile/activities_detail.aspx", "ActivityKey=" & activityKey, False)

            body1 = u.AppendText(body1, "View this activity: ", l, Chr(13) & Chr(10), Chr(13) & Chr(10))
            body2 = u.AppendText(body2, "", "<a href=""" & l & """ >Click here to view this activity in the mobile interface</a>", "</p><p>")

            'Link 2: Activity
            If bd.ClientVendorLogin Then
                l = u.BuildLink(u.EndsWith(u.GetAppSetting("PublicSiteAddress"), "/") & "launch.aspx", "actionid=cmActivityEdit&actionkey=" & activityKey, False)
            Else
                l = u.BuildLink(u.EndsWith(u.GetAppSetting("PublicSiteAddress"), "/") & "launch.aspx", "actionid=cmActivityEdit&actionkey=" & activityKey, False)
            End If

            body1 = u.AppendText(body1, "Edit this activity in Evrebex: ", l, Chr(13) & Chr(10), Chr(13) & Chr(10))
            body2 = u.AppendText(body2, "", "<a href=""" & l & """ >Click here to edit this activity in Evrebex</a>", "</p><p>")

            'Link 3: Project
            If ProjectKey > 0L Then
                If bd.ClientVendorLogin Then
                    l = u.BuildLink(u.EndsWith(u.GetAppSetting("PublicSiteAddress"), "/") & "launch.aspx", "actionid=clientProjectCentral&actionkey=" & ProjectKey, False)
                Else
                    l = u.BuildLink(u.EndsWith(u.GetAppSetting("PublicSiteAddress"), "/") & "launch.aspx", "actionid=pmProjectEdit&actionkey=" & ProjectKey, False)
                End If

                body1 = u.AppendText(body1, "Open the project in Evrebex: ", l, Chr(13) & Chr(10), Chr(13) & Chr(10))
                body2 = u.AppendText(body2, "", "<a href=""" & l & """ >Click here to open the project in Evrebex</a>", "</p><p>")
            End If

            body2 &= "<p>"

            ' Activities with a lead show only the lead and company lines. Others show the contact
            ' and company, then every remaining link in a blockquote, with the activity's own
            ' project written as "[[number]] name".
            If UserLeadKey > 0 Then

                If UserLead <> "" Then
                    body1 = u.AppendText(body1, "", UserLead, "", Chr(13) & Chr(10))
                    body2 = u.AppendText(body2, "", UserLead, "", "<br />")
                End If

                If Company <> "" Then
                    body1 = u.AppendText(body1, "", Company, "", Chr(13) & Chr(10))
                    body2 = u.AppendText(body2, "", Company, "", "<br />")
                End If

                body1 &= Chr(13) & Chr(10)

            Else
                If Contact <> "" Then
                    body1 = u.AppendText(body1, "", Contact, "", Chr(13) & Chr(10))
                    body2 = u.AppendText(body2, "", Contact, "", "<br />")
                End If

                If Company <> "" Then
                    body1 = u.AppendText(body1, "", Company, "", Chr(13) & Chr(10))
                    body2 = u.AppendText(body2, "", Company, "", "<br />")
                End If

                body2 &= "<blockquote>"

                For Each dr In usersDetail.Rows
                    If u.OverrideNull(dr("Entity")) = "tProject" And u.OverrideNull(dr("EntityKey"), 0L) = ProjectKey Then
                        TaskDetail = "[[" & ProjectNumber & "]] " & ProjectName
                    Else
                        TaskDetail = u.OverrideNull(dr("LinkDescription"))
                    End If
                    body1 = u.AppendText(body1, u.OverrideNull(dr("Type")) & ": ", TaskDetail, vbTab, Chr(13) & Chr(10))
                    body2 = u.AppendText(body2, u.OverrideNull(dr("Type")) & ": ", TaskDetail, "", "<br />")
                Next

                body1 &= Chr(13) & Chr(10)

                body2 &= "</blockquote>"

            End If

            body2 &= "</p><p>"

            If phones1 <> "" Then
                body1 = u.AppendText(body1, "", phones1, "", Chr(13) & Chr(10))
                body2 = u.AppendText(body2, "", phones1, "", "<br />")
            End If

            If phones2 <> "" Then
                body1 = u.AppendText(body1, "", phones2, "", Chr(13) & Chr(10))
                body2 = u.AppendText(body2, "", phones2, "", "<br />")
            End If

            body1 &= Chr(13) & Chr(10)

            body2 &= "</p><p>"

            If activityDateDetail <> "" Then
                body1 = u.AppendText(body1, "", activityDateDetail, "", Chr(13) & Chr(10))
                body2 = u.AppendText(body2, "", activityDateDetail, "", "<br />")
            End If

            If activityStartEndTime <> "" Then
                body1 = u.AppendText(body1, "", activityStartEndTime, "", Chr(13) & Chr(10))
                body2 = u.AppendText(body2, "", activityStartEndTime, "", "<br />")
            End If

            If activityAssignedTo <> "" Then
                body1 = u.AppendText(body1, "", activityAssignedTo, "", Chr(13) & Chr(10))
                body2 = u.AppendText(body2, "", activityAssignedTo, "", "<br />")
            End If

            Dim activityLink As String = ""

            ' Attachment links are built with the same provider-by-provider rules as in
            ' sendEmailNotification, but use this instance's companyKey and the loaded session.
            If ds.Tables(2).Rows.Count > 0 Then


                Dim usingWebDAV As Boolean = f.usingWebDAV(Me.companyKey)
                If usingWebDAV Then

                    Dim wdo As WebDAVServerOptions = f.GetWebDAVServerOptions(Me.companyKey)
                    Dim webDavUrlBase As String = wdo.serverURL

                    Dim oBox As BoxWebDav
                    Dim oAmazon As AmazonWebDAV

                    For Each dr In ds.Tables(2).Rows

                        If activityLink.Length = 0 Then
                            activityLink = "<div style=""font-family:Arial;padding-top:15px;"">To view the attachments, click the following link(s):</div>"
                        End If

                        Dim url1 As String
                        Select Case wdo.type
                            Case WebDAV.ServerType.host, WebDAV.ServerType.Dropbox
                                url1 = u.EndsWith(webDavUrlBase, "/") & "attachments/" & u.OverrideNull(dr("Path")) & "/" & HttpContext.Current.Server.UrlEncode(u.OverrideNull(dr("FileName"))) & "?a=" & u.getEncryptedAuthToken(userKey, Me.companyKey, 5L)
                            Case WebDAV.ServerType.Box
                                If oBox Is Nothing Then oBox = New BoxWebDav(bd.UserKey, bd.CompanyKey, HttpContext.Current.Server, wdo)
                                url1 = oBox.getDownloadLink(u.OverrideNull(dr("FileID")))
                            Case WebDAV.ServerType.DropBox_Dev
                                url1 = DropBoxWebDAV.downloadURL("attachments/" & u.OverrideNull(dr("Path")) & "/" & HttpContext.Current.Server.UrlEncode(u.OverrideNull(dr("FileName"))), wdo)
                            Case WebDAV.ServerType.Amazon, Is >= WebDAV.ServerType.Custom
                                If oAmazon Is Nothing Then oAmazon = New AmazonWebDAV(bd.UserKey, bd.CompanyKey, HttpContext.Current.Server, wdo)
                                url1 = oAmazon.getDownloadLink("attachments/" & u.OverrideNull(dr("Path")) & "/" & u.OverrideNull(dr("FileName"))).Replace("""", "%22")
                        End Select

                        activityLink &= "<div style=""font-family:Arial;""><a href=""" & url1 & """>" & u.OverrideNull(dr("FileName")) & "</a></div>"

                    Next

                Else


                    Dim fileLinkBase As String = u.GetAppSetting("PublicSiteAddress") & "/commonPages/attachment_download.aspx?AttachmentKey="
                    Dim url As String
                    For Each dr In ds.Tables(2).Rows

                        If activityLink.Length = 0 Then
                            activityLink = "<div style=""font-family:Arial;padding-top:15px;"">To view the attachments, click the following link(s):</div>"
                        End If
                        url = fileLinkBase & dr("AttachmentKey") & "&a=" & u.getEncryptedAuthToken(0, Me.companyKey, 5L)
                        activityLink &= "<div style=""font-family:Arial;""><a href=""" & url & """>" & dr("FileName") & "</a></div>"

                    Next

                End If

            End If

            body1 &= activityLink

            body1 = u.AppendText(body1, "", "Email Update Recipients:", Chr(13) & Chr(10), Chr(13) & Chr(10))
            body2 = u.AppendText(body2, "", "<p>Email Update Recipients:", "", "<blockquote>")

            ' Every recipient is listed in both bodies, and those with an email are all added to
            ' the To list of this one message.
            For Each dr In dtToDetail.Rows
                body1 = u.AppendText(body1, u.OverrideNull(dr("UserName")), " <" & u.OverrideNull(dr("Email")) & ">", "", Chr(13) & Chr(10))
                body2 = u.AppendText(body2, u.OverrideNull(dr("UserName")), " (<a href='mailto: " & u.OverrideNull(dr("Email")) & "'>" & u.OverrideNull(dr("Email")) & "</a>)", "", "<br/li>")
                If u.OverrideNull(dr("Email")) <> "" Then
                    smtp.AddTo(u.OverrideNull(dr("Email")))
                End If
            Next

            body2 &= "</blockquote></p>"

            ' Subject rules: no subject and no project gives a fixed default title; no subject
            ' with project "1001-Web" gives " [1001-Web] Activity"; a subject with a project gets
            ' the bracketed project prefix.
            If subject.Length = 0 Then
                If Project.Length = 0 Then
                    subject = "Evrebex Activity"
                Else
                    subject = " [" & Project & "] Activity"
                End If
            Else
                If Project.Length > 0 Then
                    subject = " [" & Project & "] " & subject
                End If
            End If


            smtp.Subject = subject
            smtp.Body = body1
            smtp.SetHTMLBody(body2)
            ' The sender is the loaded user's email, falling back to the session's system email.
            smtp.From = u.OverrideBlank(bd.UserEmail, bd.SystemEmail())
            smtp.SendMail()

        End If

    End Sub

    ''' <summary>
    ''' Duplicates an activity. It loads the activity through getData, sets the row's ActivityKey to
    ''' 0, gathers the nine link lists into one links parameter and the email list into emailto,
    ''' then calls update. The key that update returns goes into data. An error from either call is
    ''' appended and the copy stops there.
    ''' </summary>
    Public Function copy(ByVal activityKey As Long) As ASObject

        Dim r As New RemoteObjectRequest(Me.companyKey, Me.userKey)

        With r

            .clearParams()
            .addParam("ActivityKey", activityKey)

            Dim obj As ASObject
            obj = getData(r)

            If RemoteObjectRequest.responseErrorsExist(obj) Then
                Me.appendError(RemoteObjectRequest.getResponseErrorMessage(obj))
            Else

                Dim activityRow As ASObject = RemoteObjectRequest.getASObjectFromFirstRow(obj, "activity")
                Dim email As Array = RemoteObjectRequest.getArrayFromDataTable(obj, "email")
                Dim linksProject As Array = RemoteObjectRequest.getArrayFromDataTable(obj, "linksProject")
                Dim linksUser As Array = RemoteObjectRequest.getArrayFromDataTable(obj, "linksUser")
                Dim linksUserLead As Array = RemoteObjectRequest.getArrayFromDataTable(obj, "linksUserLead")
                Dim linksCompany As Array = RemoteObjectRequest.getArrayFromDataTable(obj, "linksCompany")
                Dim linksOpportunity As Array = RemoteObjectRequest.getArrayFromDataTable(obj, "linksOpportunity")
                Dim linksTask As Array = RemoteObjectRequest.getArrayFromDataTable(obj, "linksTask")
                Dim linksProjectFile As Array = RemoteObjectRequest.getArrayFromDataTable(obj, "linksProjectFile")
                Dim linksCampaign As Array = RemoteObjectRequest.getArrayFromDataTable(obj, "linksCampaign")
                Dim linksCampaignSegment As Array = RemoteObjectRequest.getArrayFromDataTable(obj, "linksCampaignSegment")

                activityRow("ActivityKey") = 0

                .clearParams()
                .addParam("activity", activityRow)

                ' The combined length decides whether links are passed. With no links, the
                ' parameter is added without a value.
                Dim totalLinksToAdd As Integer = linksProject.Length +
                                        linksUser.Length +
                                        linksUserLead.Length +
                                        linksCompany.Length +
                                        linksOpportunity.Length +
                                        linksTask.Length +
                                        linksProjectFile.Length +
                                        linksCampaign.Length +
                                        linksCampaignSegment.Length

                If totalLinksToAdd > 0 Then
                    Dim links As Array = u.concatArrays(New Array() {
                                                        linksProject,
                                                        linksUser,
                                                        linksUserLead,
                                                        linksCompany,
                                                        linksOpportunity,
                                                        linksTask,
                                                        linksProjectFile,
                                                        linksCampaign,
                                                        linksCampaignSegment
                                                        })
                    .addParam("links", links)
                Else
                    .addParam("links")
                End If

                .addParam("emailto", email)

                obj = update(r)

                If RemoteObjectRequest.responseErrorsExist(obj) Then
                    Me.appendError(RemoteObjectRequest.getResponseErrorMessage(obj))
                Else
                    Me.data("ActivityKey") = obj("data")("ActivityKey")
                End If

            End If

        End With

        Return setResponse()

    End Function

End Class

End Namespace
