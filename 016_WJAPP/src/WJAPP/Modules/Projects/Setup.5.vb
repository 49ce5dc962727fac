' Server-side request handlers for a project setup screen that mostly copy data from an existing
' project, request or lead into a new project and email users about it. Most public functions that
' take an ASObject follow one pattern: initRequest fills parms, checkAccess guards each project
' key, the work goes to a private overload, and setResponse builds the reply. Errors and warnings
' are appended to the response rather than thrown. Database calls go through the shared helper d,
' whose parameter list is cleared with RemoveParameters before each new call because it is reused.
' File copying takes either a WebDAV route or a local disk route, depending on the company
' setting.
Imports GALTEVIO.Framework
Imports System.IO
Imports Google.Dfa.SharpZipLibExtensions
Imports System.Web
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.Projects
Partial Public Class Setup
  Inherits GALTEVIO.Framework.RemoteObjectHandler

  Implements GALTEVIO.Framework.IValidation

  ''' <summary>
  ''' Copies every spec sheet attached to the given entity onto the project. Each sheet's custom
  ''' field set is re-keyed through copyCustomFields so the project gets its own copy, and
  ''' checkNoCopyCF is passed straight through to that copy.
  ''' </summary>
  Private Sub copySpecs(entity As String, entityKey As Long, projectKey As Long, Optional checkNoCopyCF As Boolean = False)
    d.RemoveParameters()
    d.AddParameter("@Entity", SqlDbType.VarChar, 50, entity)
    d.AddParameter("@EntityKey", SqlDbType.Int, entityKey)
    ' The source list is fully read into a DataView before the loop, so reusing d for the inserts
    ' inside the loop does not disturb the iteration.
    Dim data As DataView = d.ExecuteDataView("sptSpecSheetGetList")
    If d.Populated Then
      For Each row As DataRowView In data
        Dim customFieldKey As Long = row("CustomFieldKey")
        ' This is called even for a zero key, in which case copyCustomFields returns 0 without
        ' touching the database. A failed copy also yields 0, and the sheet is still inserted with
        ' that key.
        Dim newCustomFieldKey As Long = copyCustomFields(customFieldKey, entity, checkNoCopyCF)
        ' Only sheets that had a custom field set in the source are copied; rows with
        ' CustomFieldKey 0 or below are skipped.
        If customFieldKey > 0 Then
          ' Clears the parameters left from the list query or from the previous insert before this
          ' insert is built.
          d.RemoveParameters()
          ' The copy is always owned by the project, whatever entity it came from.
          d.AddParameter("@Entity", SqlDbType.VarChar, 50, "Project")
          d.AddParameter("@EntityKey", SqlDbType.Int, projectKey)
          d.AddParameter("@FieldSetKey", SqlDbType.Int, row("FieldSetKey"))
          d.AddParameter("@CustomFieldKey", SqlDbType.Int, newCustomFieldKey)
          d.AddParameter("@Subject", SqlDbType.VarChar, 200, row("Subject"))
          ' The text parameter size is the description's length, so an empty description gives
          ' size 0.
          d.AddParameter("@Description", SqlDbType.Text, Len(OverrideNull(row("Description"))), row("Description"))
          d.AddParameter("@UserKey", SqlDbType.Int, userKey)
          d.AddParameter("@DraftMode", OverrideBlank(row("DraftMode"), 0, ""))
          ' Registers an output parameter for the new row's identity; its value is not read
          ' afterwards.
          d.AddIdentity("@oIdentity")
          d.ExecNonQuery("sptSpecSheetInsert")
        End If
      Next
    End If
  End Sub

  ''' <summary>
  ''' Turns the DefaultEstimateApprover preference into an approver key. Preference 0 gives the
  ''' current user, 2 gives the user stored in DefaultEstimateApproverKey, and 1, 3 and 4 map to -1,
  ''' -3 and -4. Any other value leaves the result at 0. For example, preference 2 with a stored key
  ''' of 57 returns 57, and preference 0 for user 12 returns 12.
  ''' </summary>
  Private Function getEstimateApproverFromTransPrefs() As Long
    Dim estimateApprover As Long = 0
    Dim transApprover As Integer = f.GetPreference(companyKey, "DefaultEstimateApprover")
    ' A missing custom approver key falls back to 0, so preference 2 with no stored key also
    ' returns 0.
    Dim customApprover As Long = OverrideNull(f.GetPreference(companyKey, "DefaultEstimateApproverKey"), 0)
    If transApprover = 0 Then estimateApprover = userKey
    If transApprover = 1 Then estimateApprover = -1
    If transApprover = 2 Then estimateApprover = customApprover
    If transApprover = 3 Then estimateApprover = -3
    If transApprover = 4 Then estimateApprover = -4

    Return estimateApprover
  End Function

  ''' <summary>
  ''' Returns the key of a new copy of the custom field set, or 0 when there is nothing to copy or
  ''' the copy fails. A failure becomes a warning on the response instead of an exception, so
  ''' callers such as copySpecs carry on with key 0.
  ''' </summary>
  Public Function copyCustomFields(customFieldKey As Long, entity As String, Optional checkNoCopyCF As Boolean = False) As Long
    Dim cf As New CFManager

    If customFieldKey > 0 Then

      Try
        ' Assigning to the function name sets its return value.
        copyCustomFields = cf.Copy(customFieldKey, userKey, checkNoCopyCF)
      Catch ex As Exception
        appendWarning("There was a problem copying the Custom Fields")
        copyCustomFields = 0
      End Try

    Else
      copyCustomFields = 0
    End If

  End Function

  ''' <summary>
  ''' Marks the whole project as billed through a stored procedure. The bill date from the request
  ''' is passed on unchanged, together with the current user's key and name.
  ''' </summary>
  Public Function markAllAsBilled(request As ASObject) As ASObject

    ' When initialization fails, the prepared response is returned as it is.
    If Not initRequest(request) Then Return response

    Dim projectKey As Long = OverrideBlank(parms("projectKey"), 0)
    ' A missing projectKey becomes 0 and still goes through the access check before anything is
    ' written.
    If Not checkAccess("tProject", projectKey, , True) Then Return setResponseAccessDenied()

    d.RemoveParameters()
    d.AddParameter("@CompanyKey", companyKey)
    d.AddParameter("@ProjectKey", projectKey)
    d.AddParameter("@BillDate", parms("billedDate"))
    d.AddParameter("@UserKey", SqlDbType.Int, 16, userKey)
    d.AddParameter("@UserName", SqlDbType.NVarChar, 512, f.GetUserName(userKey))
    d.ExecNonQuery("spMarkProjectAsBilled")


    Return setResponse()
  End Function

#Region " Notifications "
  ''' <summary>
  ''' Request entry point: unpacks the project object sent by the client and hands its key and
  ''' client label to the private overload.
  ''' </summary>
  Public Function notifyUsersOfAdd(request As ASObject) As ASObject
    If Not initRequest(request) Then Return response

    Dim project As ASObject = parms("project")
    Dim projectKey As Long = OverrideBlank(project("ProjectKey"), 0)
    Dim clientLabel As String = OverrideBlank(project("clientLabel"))

    notifyUsersOfAdd(projectKey, clientLabel)

    Return setResponse()
  End Function

  ''' <summary>
  ''' Emails the users subscribed to the NEWPROJECT notification for this company. Each recipient
  ''' row's Value decides whether the user always gets the mail or gets it only as the project's
  ''' manager or account manager.
  ''' </summary>
  Private Sub notifyUsersOfAdd(projectKey As Long, clientLabel As String)

    Dim db As New GALTEVIO.Framework.DBSession
    Dim func As New GALTEVIO.Framework.Functions

    ' Get a row with a pm and account manager
    Dim projectRow As DataRow = func.GetProjectRow(projectKey)

    d.RemoveParameters()
    d.AddParameter("@NotificationID", SqlDbType.VarChar, 20, "NEWPROJECT")
    d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
    d.AddParameter("@EntityKey", SqlDbType.Int, projectKey)
    Dim userData As DataView = d.ExecuteDataView("sptNotificationIDCompanyList")

    ' With no subscribers, no email object is built and nothing is sent.
    If d.Populated Then
      Dim params As New ASObject
      Dim email As New GALTEVIO.Framework.EmailV2(companyKey, userKey)
      With email

        params.Item("clientLabel") = clientLabel
        ' The body is built first, and a result of 0 or less skips the send entirely, so subject,
        ' sender and recipients are set only when there is content.
        If .processEmailPage(GALTEVIO.Framework.EmailV2.EmailType.ProjectAdd, projectKey, params) > 0 Then
          .subject = .localizeSubject("|36869|A new project was added|", GALTEVIO.Framework.EmailV2.EmailType.ProjectAdd)
          .from = userEmail
          ' Rows with an invalid address are skipped before the Value check. For example, a row
          ' with Value 2 and UserKey 8 is added only when the project's ProjectManager is 8.
          For Each row As DataRowView In userData
            If ValidateEMail(OverrideNull(row("Email"))) Then
              Select Case OverrideNull(row("Value"), 0)
                Case 0, 1
                  ' All company users or all assigned users
                  .addTo(OverrideNull(row("Email")))
                Case 2
                  ' Only if selected as PM
                  If OverrideNull(row("UserKey"), 0) = OverrideNull(projectRow("ProjectManager"), 0) Then
                    .addTo(OverrideNull(row("Email")))
                  End If
                Case 3
                  ' Only if selected as AM
                  If OverrideNull(row("UserKey"), 0) = OverrideNull(projectRow("AccountManager"), 0) Then
                    .addTo(OverrideNull(row("Email")))
                  End If
                ' Any other Value adds no recipient.
                Case Else

              End Select

            End If
          Next

          ' All recipients go into one message, sent after the loop.
          .sendMail("newItems", , 0, , 0, True)
        End If
      End With

    End If

  End Sub

  ''' <summary>
  ''' Sends the new-project email to the single user who made the request, with the request ID
  ''' appended to the localized subject. If the requester's user row is not found, nothing is sent.
  ''' </summary>
  Private Sub notifyRequesterOfAdd(projectKey As Long, clientLabel As String, requesterKey As Long, requestID As String)

    Dim projectRow As DataRow = f.GetProjectRow(projectKey)

    Dim params As New ASObject
    Dim email As New GALTEVIO.Framework.EmailV2(companyKey, userKey)
    With email
      'Get the user data for the requester passed in
      Dim userRow As DataRow = f.GetUserRow(requesterKey)
      If Not userRow Is Nothing Then


        ' The recipient is added before the body is built; if processEmailPage returns 0 or less,
        ' the mail is not sent.
        .addTo(OverrideNull(userRow("Email")))

        params.Item("clientLabel") = clientLabel
        If .processEmailPage(GALTEVIO.Framework.EmailV2.EmailType.ProjectAdd, projectKey, params) > 0 Then
          .subject = .localizeSubject("|41127|A new project was added from request |", GALTEVIO.Framework.EmailV2.EmailType.ProjectAdd) & requestID
          .from = userEmail
          .sendMail("newItems", , , , , True)
        End If
      End If
    End With
  End Sub

  ''' <summary>
  ''' Copies team assignments from copyProjectKey to projectKey, but only for active users. Both
  ''' queries left-join tProjectUserServices, so each row carries the user's service key for that
  ''' project, or null.
  ''' </summary>
  Friend Sub copyAssignments(copyProjectKey As Long, projectKey As Long)

    ' select all the assignments from the project to copy from
    ' that are not inactive (user.Active = 1)
    Dim sql As String = "select tAssignment.*, tProjectUserServices.ServiceKey from tAssignment (nolock)"
    sql &= vbCrLf & " inner join tUser (nolock) on tAssignment.UserKey = tUser.UserKey"
    sql &= vbCrLf & " Left outer join tProjectUserServices (nolock) on tAssignment.UserKey = tProjectUserServices.UserKey And tAssignment.ProjectKey = tProjectUserServices.ProjectKey"
    sql &= vbCrLf & " Where tAssignment.ProjectKey = " & copyProjectKey & " and tUser.Active = 1 order by tAssignment.UserKey"

    Dim assignments As String = "select tAssignment.*, tProjectUserServices.ServiceKey from tAssignment (nolock)"
    assignments &= vbCrLf & " Left outer join tProjectUserServices (nolock) on tAssignment.UserKey = tProjectUserServices.UserKey And tAssignment.ProjectKey = tProjectUserServices.ProjectKey"
    assignments &= vbCrLf & " Where tAssignment.ProjectKey = " & projectKey & " order by tAssignment.UserKey"

    ' The view holds the active users of the project being copied, and projectUsers holds whatever
    ' is already assigned to the new project.
    Dim view As DataView = d.ExecuteDataView(CommandType.Text, sql)
    Dim projectUsers As DataView = d.ExecuteDataView(CommandType.Text, assignments)
    Dim added As Boolean
    ' setupList records the users whose service has already been updated, so a user who appears in
    ' several destination rows is updated at most once.
    Dim setupList As New ArrayList()
    For Each copyRow As DataRowView In view
      added = False

      ' Scans linearly for the same user already on the new project; the first match ends the
      ' scan.
      For Each projectRow As DataRowView In projectUsers
        If copyRow("UserKey") = projectRow("UserKey") Then
          ' When both sides have a service, the existing service row is overwritten with the
          ' source's service key. For example, source service 5 and destination service 9 leave
          ' the destination at 5.
          If OverrideNull(copyRow("ServiceKey"), 0) > 0 And OverrideNull(projectRow("ServiceKey"), 0) > 0 And Not setupList.Contains(projectRow("UserKey")) Then
            ' service key was previously added and the service configured for the project
            ' update the service not insert
            Dim updateService As String = "Update tProjectUserServices set ServiceKey = " & copyRow("ServiceKey")
            updateService &= " WHERE ProjectKey = " & projectKey & " AND UserKey = " & projectRow("UserKey")
            d.execNonQuery(CommandType.Text, updateService, True)
            setupList.Add(projectRow("UserKey"))
          ElseIf OverrideNull(copyRow("ServiceKey"), 0) > 0 Then
            Dim insertService As String = "INSERT tProjectUserServices (ProjectKey, UserKey, ServiceKey) "
            insertService &= "VALUES(" & projectKey & "," & OverrideBlank(projectRow("UserKey"), 0, "") & "," & OverrideBlank(copyRow("ServiceKey"), 0, "") & ")"

            d.execNonQuery(CommandType.Text, insertService, True)
          End If
          ' The user counts as present even when neither branch ran, so no assignment is inserted
          ' for them below.
          added = True
          Exit For
        End If
      Next
      ' Users not yet on the new project are copied only when they have a service in the source;
      ' an assignment without a service is not copied here. The new assignment takes its rate and
      ' subscription flags from the source row, with blanks written as 0.
      If OverrideNull(copyRow("ServiceKey"), 0) > 0 And Not added Then
        ' the service key selected and the user assignment was not inserted
        ' insert assignment tables then insert tProjectUserServices with the
        ' service key and project key.
        Dim insertAssignment As String = "INSERT tAssignment (ProjectKey, UserKey, HourlyRate, SubscribeDiary, SubscribeToDo, "
        insertAssignment &= "DeliverableReviewer, DeliverableNotify, SubscribeFileUpload) "
        insertAssignment &= "VALUES(" & projectKey & "," & OverrideBlank(copyRow("UserKey")) & "," & OverrideBlank(copyRow("HourlyRate"), 0, "") & "," & OverrideBlank(copyRow("SubscribeDiary"), 0, "")
        insertAssignment &= "," & OverrideBlank(copyRow("SubscribeToDo"), 0, "") & "," & OverrideBlank(copyRow("DeliverableReviewer"), 0, "") & "," & OverrideBlank(copyRow("DeliverableNotify"), 0, "") & "," & OverrideBlank(copyRow("SubscribeFileUpload"), 0, "") & ")"
        d.execNonQuery(CommandType.Text, insertAssignment, True)

        Dim insertService As String = "INSERT tProjectuserServices (ProjectKey, UserKey, ServiceKey) "
        insertService &= "VALUES(" & projectKey & "," & OverrideBlank(copyRow("UserKey"), 0, "") & "," & OverrideBlank(copyRow("ServiceKey"), 0, "") & ")"
        d.execNonQuery(CommandType.Text, insertService, True)
      End If
    Next
  End Sub

#End Region

#Region " Copy "

  ''' <summary>
  ''' Copies the files of copyProjectKey into projectKey. With WebDAV in use, the folder is copied
  ''' server to server and then file history sizes and folder security are copied. Otherwise the
  ''' project folder under the FileRoot setting is copied on disk and the folder records are copied
  ''' by a stored procedure.
  ''' </summary>
  Public Function copyProjectFiles(request As ASObject) As ASObject
    If Not initRequest(request) Then Return response

    Dim func As New GALTEVIO.Framework.Functions
    Dim copyData As ASObject = parms("copyData")
    ' A request without copyData is answered normally, with nothing copied.
    If copyData Is Nothing Then Return setResponse()

    Dim copyProjectKey As Long = OverrideBlank(copyData("copyProjectKey"), 0)
    Dim destOfficeKey As Long = OverrideBlank(copyData("destOfficeKey"), 0)
    Dim projectKey As Long = OverrideBlank(copyData("projectKey"), 0)
    If Not checkAccess("tProject", copyProjectKey, , True) Then Return setResponseAccessDenied()
    If Not checkAccess("tProject", projectKey, , True) Then Return setResponseAccessDenied()

    Try
      If func.usingWebDAV(companyKey) Then
        Dim projectRow As DataRow = func.GetProjectRow(copyProjectKey)
        Dim officeKey As Long
        ' If the source project row is missing, the office key stays 0 and the server options are
        ' looked up for office key 0.
        If Not projectRow Is Nothing Then
          officeKey = OverrideNull(projectRow("OfficeKey"), 0)
        End If
        Dim sourceParams As WebDAVServerOptions = func.GetWebDAVServerOptions(companyKey, officeKey)
        Dim destParams As WebDAVServerOptions = func.GetWebDAVServerOptions(companyKey, destOfficeKey)
        ' The copy is attempted only when both offices use the same server URL; otherwise an error
        ' is appended and nothing is copied.
        If sourceParams.serverURL <> destParams.serverURL Then
          appendError("The WebDAV server URL for the new project is different from the project being copied, so the files could not be copied to the new project", "row")
        Else

          Dim sourceDav As New WebDAV(userKey, companyKey, HttpContext.Current.Server, , copyProjectKey)
          Dim destDav As New WebDAV(userKey, companyKey, HttpContext.Current.Server, Nothing, projectKey, , copyProjectKey)
          ' A failed folder copy is reported and logged, but the history and security steps below
          ' still run.
          If Not destDav.copyProjectFolder(sourceDav) Then
            appendError("An error occurred copying the project files to the new project", "row")
            func.LogEvent(userKey, "DORLEMEX-Private", 0, "An error occurred copying the project files to the new project")
          End If

          d.RemoveParameters()
          d.AddParameter("@SourceProjectKey", copyProjectKey)
          d.AddParameter("@DestProjectKey", projectKey)
          d.ExecNonQuery("sptWebDavFileHistoryUpdateFileSize")
          copyProjectFileSecurity(copyProjectKey, projectKey)
        End If
      Else
        ' Both paths have the form FileRoot, company key, Files, project key. Existing destination
        ' files are overwritten, and copyDirectory skips .LOG files.
        copyDirectory(EndsWith(GetAppSetting("FileRoot"), "\") & companyKey & "\Files\" & copyProjectKey, EndsWith(GetAppSetting("FileRoot"), "\") & companyKey & "\Files\" & projectKey, True)
        d.RemoveParameters()
        d.AddParameter("@SrcProjectKey", copyProjectKey)
        d.AddParameter("@DestProjectKey", projectKey)
        d.AddParameter("@UserKey", userKey)
        d.ExecNonQuery("sptDAFolderCopyProject")
      End If
    Catch ex As Exception
      ' Any exception in either route becomes a row error plus a log entry, and the handler still
      ' returns a normal response.
      appendError("An error occurred copying the project files to the new project", "row")
      func.LogEvent(userKey, "DORLEMEX-Private", 0, "An error occurred copying the project files to the new project: " & ex.Message)
    End Try

    Return setResponse()
  End Function

  ''' <summary>
  ''' Copies attachments from the originating request and/or opportunity into the project, skipping
  ''' each source whose key is 0 or missing. Only access to the destination project is checked.
  ''' </summary>
  Public Function copyProjectAttFiles(request As ASObject) As ASObject
    If Not initRequest(request) Then Return response

    Dim copyAttData As ASObject = parms("copyAttData")
    If copyAttData Is Nothing Then Return setResponse()

    Dim projectKey As Long = OverrideBlank(copyAttData("projectKey"), 0)
    Dim requestKey As Long = OverrideBlank(copyAttData("requestKey"), 0)
    Dim leadKey As Long = OverrideBlank(copyAttData("leadKey"), 0)
    If Not checkAccess("tProject", projectKey, , True) Then Return setResponseAccessDenied()

    If requestKey > 0 Then
      copyRequestAttachments(projectKey, requestKey)
    End If
    If leadKey > 0 Then
      copyOpportunityAttachments(projectKey, leadKey)
    End If

    Return setResponse()
  End Function

  ''' <summary>
  ''' Request entry point for copying WebDAV folder security on its own, after checking access to
  ''' both projects.
  ''' </summary>
  Public Function copyProjectFileSecurity(request As ASObject) As ASObject
    If Not initRequest(request) Then Return response

    Dim copyData As ASObject = parms("copyData")
    If copyData Is Nothing Then Return setResponse()

    Dim copyProjectKey As Long = OverrideBlank(copyData("copyProjectKey"), 0)
    Dim projectKey As Long = OverrideBlank(copyData("projectKey"), 0)

    If Not checkAccess("tProject", copyProjectKey, , True) Then Return setResponseAccessDenied()
    If Not checkAccess("tProject", projectKey, , True) Then Return setResponseAccessDenied()
    copyProjectFileSecurity(copyProjectKey, projectKey)

    Return setResponse()
  End Function

  Private Sub copyProjectFileSecurity(copyProjectKey As Long, projectKey As Long)
    d.RemoveParameters()
    d.AddParameter("@ProjectKey", copyProjectKey)
    d.AddParameter("@CopyToProjectKey", projectKey)
    d.ExecNonQuery("sptWebDavSecurityCopyProject")
  End Sub

  ''' <summary>
  ''' Recursively copies a directory tree, creating missing destination folders. When the source
  ''' does not exist, nothing happens and no destination folder is created. With overwrite False,
  ''' files already in the destination are left untouched.
  ''' </summary>
  Private Sub copyDirectory(sourcePath As String, destPath As String, overwrite As Boolean)
    Dim source As New IO.DirectoryInfo(sourcePath)
    Dim dest As New IO.DirectoryInfo(destPath)

    If source.Exists Then
      If dest.Exists = False Then
        dest.Create()
      End If

      For Each sourceFile As FileInfo In source.GetFiles
        Dim sourceFileName As String = sourceFile.FullName.ToUpper()
        ' The extension test compares the last four characters of the upper-cased full path, so
        ' both report.log and REPORT.LOG are skipped.
        If sourceFileName.Substring(sourceFileName.Length - 4) <> ".LOG" Then
          'Don't copy log files as they keep rolling over and get locked which causes this routine to fail
          If overwrite Then
            sourceFile.CopyTo(Path.Combine(dest.FullName, sourceFile.Name), True)
          Else
            If Not IO.File.Exists(Path.Combine(dest.FullName, sourceFile.Name)) Then
              sourceFile.CopyTo(Path.Combine(dest.FullName, sourceFile.Name), False)
            End If
          End If
        End If
      Next

      For Each sourceDir As DirectoryInfo In source.GetDirectories
        ' Each subfolder is copied into a folder of the same name under the destination, carrying
        ' the overwrite choice down.
        copyDirectory(sourceDir.FullName, Path.Combine(dest.FullName, sourceDir.Name), overwrite)
      Next
    End If

  End Sub

  ''' <summary>
  ''' Request wrapper: reads keys from parms, using 0 for missing values, and calls the overload of
  ''' the same name. When initRequest fails it returns setResponse() rather than the prepared
  ''' response.
  ''' </summary>
  Public Function copyRequestAttachments(request As ASObject) As ASObject
    If Not initRequest(request) Then Return setResponse()

    copyRequestAttachments(OverrideBlank(parms("projectKey"), 0), OverrideBlank(parms("requestKey"), 0))

    Return setResponse()
  End Function

  ''' <summary>
  ''' Passes the project key, activity key, file string, attachment key and destination path, in
  ''' that order, to the overload, using 0 or empty text for missing values.
  ''' </summary>
  Public Function copyActivityAttachments(request As ASObject) As ASObject
    If Not initRequest(request) Then Return setResponse()

    copyActivityAttachments(OverrideBlank(parms("projectKey"), 0), OverrideBlank(parms("activityKey"), 0), OverrideBlank(parms("fileString"), ""), OverrideBlank(parms("attachmentKey"), 0), OverrideBlank(parms("destPath"), ""))

    Return setResponse()
  End Function

#End Region

End Class
End Namespace
