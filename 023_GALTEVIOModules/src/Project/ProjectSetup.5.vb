' Handles server requests for setting up projects: default users for a project type, copying
' files, attachments, file security and custom fields from an existing project, request or lead
' into a new project, and loading data to copy a project or a request's custom fields. Each public
' handler takes an ASObject request and first calls initRequest, returning early if it fails. It
' then reads values from parms, runs stored procedures and builds its reply through setResponse.
' File copies follow one of two paths, chosen by whether the company uses WebDAV: a WebDAV copy,
' or a folder copy under the FileRoot app setting plus database records. A WebDAV copy may run as
' a client-driven dialog, where copyProjectFiles returns a list and copyProjectFilesNextItem is
' called once per item.
Imports GALTEVIO.Framework
Imports System.IO
Imports com.TheSilentGroup.Fluorine

Namespace Project

Partial Public Class ProjectSetup
    Inherits GALTEVIO.Framework.RemoteObjectHandler
    Implements GALTEVIO.Framework.IValidation


    ''' <summary>
    ''' Returns the users linked to the given ProjectTypeKey as a table named "table", loaded by
    ''' sptProjectTypeUserGet.
    ''' </summary>
    Public Function getDefaultUsers(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        If initRequest(request, True, False) = False Then
            Return response
        End If

        ' Call DB intent to load needed data
        d.RemoveParameters(False)
        d.AddParameter("@ProjectTypeKey", u.OverrideBlank(parms("ProjectTypeKey")), 0, 0)

        dt = d.ExecuteDataTable("sptProjectTypeUserGet")
        Me.addTable(dt, "table")

        ' Build the response
        Return Me.setResponse()
    End Function

    ''' <summary>
    ''' Copies attachments into projectKey from a request, a lead, or both in one call, request
    ''' first; each source runs only when its key is positive. For example, requestKey 0 and leadKey
    ''' 12 copy only the lead's attachments, and a missing copyAttData copies nothing.
    ''' </summary>
    Public Function copyProjectAttFiles(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        If initRequest(request, True, False) = False Then
            Return response
        End If

        Dim data As ASObject = parms("copyAttData")
        If data Is Nothing Then
            Return Me.setResponse()
        End If

        Dim projectKey As Long = u.OverrideBlank(data("projectKey"), 0, "")
        Dim requestKey As Long = u.OverrideBlank(data("requestKey"), 0, "")
        Dim leadKey As Long = u.OverrideBlank(data("leadKey"), 0, "")

        If requestKey > 0 Then
            copyRequestAttachments(projectKey, requestKey)
        End If
        If leadKey > 0 Then
            copyOpportunityAttachments(projectKey, leadKey)
        End If

        Return Me.setResponse()
    End Function

    ''' <summary>
    ''' Copies the folder tree of copyProjectKey into projectKey. Its WebDAV path needs both offices
    ''' to resolve to the same server; its other path copies on disk and then in the database.
    ''' </summary>
    Public Function copyProjectFiles(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        If initRequest(request, True, False) = False Then
            Return response
        End If

        Dim f As New GALTEVIO.Framework.Functions()

        Dim data As ASObject = parms("copyData")
        If IsNothing(data) Then
            Return Me.setResponse()
        End If
        Dim copyProjectKey As Long = u.OverrideBlank(data("copyProjectKey"), 0, "")
        Dim destOfficeKey As Long = u.OverrideBlank(data("destOfficeKey"), 0, "")
        Dim projectKey As Long = u.OverrideBlank(data("projectKey"), 0, "")

        Try
            If f.usingWebDAV(companyKey) Then
                Dim officeKey As Long
                ' If the source project row is not found, officeKey stays 0, so the source server
                ' options are looked up for office 0.
                Dim fromRow As DataRow = f.GetProjectRow(copyProjectKey)
                If fromRow IsNot Nothing Then
                    officeKey = u.OverrideNull(fromRow("OfficeKey"), 0)
                End If
                Dim opts As GALTEVIO.Framework.WebDAVServerOptions = f.GetWebDAVServerOptions(companyKey, officeKey)
                Dim destOpts As GALTEVIO.Framework.WebDAVServerOptions = f.GetWebDAVServerOptions(companyKey, destOfficeKey)
                ' Files are copied only when source and destination share a server URL; otherwise
                ' only a warning is added, and file security is not copied either.
                If opts.serverURL <> destOpts.serverURL Then
                    appendWarning("The WebDAV server URL for the new project is different from the project being copied, so the files could not be copied to the new project")
                Else
                    Dim srcProject As New WebDAV(Me.userKey, Me.companyKey, System.Web.HttpContext.Current.Server, Nothing, copyProjectKey, "")
                    Dim destProject As New WebDAV(Me.userKey, Me.companyKey, System.Web.HttpContext.Current.Server, Nothing, projectKey, "")
                    ' In dialog mode the handler returns the item list and echoes copyData and
                    ' both option strings to the client, which then sends each item to
                    ' copyProjectFilesNextItem. This path returns before copyProjectFileSecurity
                    ' runs; the public copyProjectFileSecurity request accepts the same copyData
                    ' echoed here.
                    If WebDAV.requiresDialog(opts) Then
                        response("copyList") = srcProject.copyProjectFolderDialogInit(destProject)
                        response("copyData") = data
                        response("sourceOptionsString") = opts.optionsString
                        response("destOptionsString") = destOpts.optionsString
                        Return Me.setResponse()
                    Else
                        ' Here the copy is called on the destination with the source as its
                        ' argument, the reverse of the dialog calls. Security is copied even when
                        ' the copy reports failure, which only adds a warning.
                        If destProject.copyProjectFolder(srcProject) = False Then
                            appendWarning("An error occurred copying the project files to the new project")
                        End If

                        Me.copyProjectFileSecurity(copyProjectKey, projectKey)
                    End If
                End If
            Else
                ' Disk path: for example, with a root of D:\Data\, companyKey 5, copyProjectKey
                ' 100 and projectKey 200, D:\Data\5\Files\100 is copied into D:\Data\5\Files\200,
                ' replacing existing files.
                Dim fileRoot As String
                ' Get the file root
                fileRoot = u.EndsWith(u.GetAppSetting("FileRoot"), "\")
                copyDirectory(fileRoot & companyKey & "\Files\" & copyProjectKey, fileRoot & companyKey & "\Files\" & projectKey, True)

                ' After the disk copy, the matching folder records are copied in the database
                ' under the current user.
                d.RemoveParameters(False)
                d.AddParameter("@SrcProjectKey", copyProjectKey, 0, 0)
                d.AddParameter("@DestProjectKey", projectKey, 0, 0)
                d.AddParameter("@UserKey", Me.userKey, 0, 0)
                d.ExecNonQuery("sptDAFolderCopyProject")
            End If
        Catch ex As Exception
            appendWarning("An error occurred copying the project files to the new project: " & ex.Message)
        End Try

        Return Me.setResponse()
    End Function

    ''' <summary>
    ''' Handles one dialog item per call. The source and destination WebDAV objects are rebuilt from
    ''' the keys in copyData each time, because nothing is held between requests.
    ''' </summary>
    Public Function copyProjectFilesNextItem(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        If initRequest(request, True, False) = False Then
            Return response
        End If

        Dim data As ASObject = parms("copyData")
        If IsNothing(data) Then
            Return Me.setResponse()
        End If

        Try
            Dim copyProjectKey As Long = u.OverrideBlank(data("copyProjectKey"), 0, "")
            Dim projectKey As Long = u.OverrideBlank(data("projectKey"), 0, "")
            Dim srcOpts As New WebDAVServerOptions(u.OverrideBlank(parms("sourceOptionsString")))
            Dim destOpts As New WebDAVServerOptions(u.OverrideBlank(parms("destOptionsString")))
            Dim srcProject As New WebDAV(Me.userKey, Me.companyKey, System.Web.HttpContext.Current.Server, Nothing, copyProjectKey, "")
            Dim destProject As New WebDAV(Me.userKey, Me.companyKey, System.Web.HttpContext.Current.Server, Nothing, projectKey, "")
            ' A false result or an exception only adds a warning, so the client can go on with the
            ' next item.
            If srcProject.copyProjectFolderDialogNextItem(destProject, parms("item")) = False Then
                appendWarning("An error occurred copying the project files to the new project")
            End If
        Catch ex As Exception
            appendWarning("An error occurred copying the project files to the new project: " & ex.Message)
        End Try
        Return Me.setResponse()
    End Function

    ''' <summary>
    ''' Request wrapper that reads the source and destination keys from copyData and copies the
    ''' WebDAV file security between them.
    ''' </summary>
    Public Function copyProjectFileSecurity(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        If initRequest(request, True, False) = False Then
            Return response
        End If

        Dim data As ASObject = parms("copyData")
        If IsNothing(data) Then
            Return Me.setResponse()
        End If
        Dim copyProjectKey As Long = u.OverrideBlank(data("copyProjectKey"), 0, "")
        Dim projectKey As Long = u.OverrideBlank(data("projectKey"), 0, "")

        Me.copyProjectFileSecurity(copyProjectKey, projectKey)

        Return Me.setResponse()
    End Function
    Private Sub copyProjectFileSecurity(ByVal copyProjectKey As Long, ByVal projectKey As Long)
        d.RemoveParameters(False)
        d.AddParameter("@ProjectKey", copyProjectKey, 0, 0)
        d.AddParameter("@CopyToProjectKey", projectKey, 0, 0)
        d.ExecNonQuery("sptWebDavSecurityCopyProject")
    End Sub
    ''' <summary>
    ''' Lists the spec sheets of entity/entityKey. For each one it copies the linked custom field
    ''' set and inserts a new Project spec sheet for projectKey that points at the copy, keeping the
    ''' row's field set, subject and description.
    ''' </summary>
    Private Function copySpecs(ByVal entity As String, ByVal entityKey As Long, ByVal projectKey As Long)
        d.RemoveParameters(False)
        d.AddParameter("@Entity", SqlDbType.VarChar, 50, entity, 0, 0)
        d.AddParameter("@EntityKey", SqlDbType.Int, entityKey)
        Dim oIdentity
        Dim dv As DataView = d.ExecuteDataView("sptSpecSheetGetList")
        If Me.d.Populated Then
            For Each r As DataRowView In dv
                Dim fieldKey As Long = r("CustomFieldKey")
                ' copyCustomFields runs before the key check, but for a key of 0 it returns 0
                ' without copying, and the row is then skipped by the check below.
                Dim copyKey As Long = Me.copyCustomFields(fieldKey, entity)

                If fieldKey > 0 Then
                    ' Parameters are reset for each row so that each insert carries only this
                    ' row's values.
                    d.RemoveParameters(False)
                    d.AddParameter("@Entity", SqlDbType.VarChar, 50, "Project", 0, 0)
                    d.AddParameter("@EntityKey", SqlDbType.Int, projectKey)
                    d.AddParameter("@FieldSetKey", SqlDbType.Int, r("FieldSetKey"))
                    d.AddParameter("@CustomFieldKey", SqlDbType.Int, copyKey)

                    d.AddParameter("@Subject", SqlDbType.VarChar, 200, r("Subject"), 0, 0)
                    ' The declared length comes from the same null-handled description text, so an
                    ' empty description gets length 0.
                    d.AddParameter("@Description", SqlDbType.Text, Len(u.OverrideNull(r("Description"))), r("Description"), 0, 0)

                    d.AddParameter("@UserKey", SqlDbType.Int, Me.userKey)
                    d.AddIdentity("@oIdentity")
                    d.ExecNonQuery("sptSpecSheetInsert")
                End If

            Next
        End If

        Return oIdentity
    End Function
    ''' <summary>
    ''' Copies a custom field set through a CustomFields control, using a session loaded for the
    ''' current user. It returns the new key, or 0 when customFieldKey is not positive or the copy
    ''' throws. Error text from the control is added as a warning, but the key it returned is still
    ''' passed back.
    ''' </summary>
    Public Function copyCustomFields(ByVal customFieldKey As Long, ByVal entity As String) As Long
        Dim cf As New GALTEVIO.Framework.Controls.CustomFields
        Dim retKey As Long
        Dim errors As String
        Dim s As New GALTEVIO.Framework.DBSession()
        s.Load("user", Me.userKey)

        If customFieldKey > 0 Then
            Try
                cf.Session = s
                retKey = cf.Copy(customFieldKey)
                errors = cf.ErrorGetHTML()
                If Len(errors) > 0 Then
                    appendWarning(errors)
                End If
            Catch rollbackEx As Exception
                appendWarning("An error occurred copying custom fields: " & rollbackEx.Message)
                retKey = 0
            End Try
            Return retKey
        Else
            Return 0
        End If

    End Function

    ''' <summary>
    ''' Recursively copies a directory tree and does nothing when the source is missing. Destination
    ''' folders are created as needed. With overwrite False, files already at the destination are
    ''' kept.
    ''' </summary>
    Private Sub copyDirectory(ByVal sourcePath As String, ByVal destPath As String, ByVal overwrite As Boolean)
        Dim srcdir As New System.IO.DirectoryInfo(sourcePath)
        Dim dstdir As New System.IO.DirectoryInfo(destPath)
        If srcdir.Exists Then
            ' need the dest directory to exist first
            If dstdir.Exists = False Then
                dstdir.Create()
            End If
            ' copy files
            Dim file As System.IO.FileInfo
            Dim filepath As String
            For Each file In srcdir.GetFiles
                ' Upper-casing makes the extension test case-insensitive, so notes.log and a.Log
                ' are both skipped while readme.txt is copied. FullName includes the directory, so
                ' it is longer than four characters.
                filepath = file.FullName.ToUpper()
                If filepath.Substring(filepath.Length - 4) <> ".LOG" Then
                    If overwrite = True Then
                        file.CopyTo(System.IO.Path.Combine(dstdir.FullName, file.Name), True)
                    Else
                        If Not System.IO.File.Exists(System.IO.Path.Combine(dstdir.FullName, file.Name)) Then
                            file.CopyTo(System.IO.Path.Combine(dstdir.FullName, file.Name), False)
                        End If
                    End If
                End If
            Next

            Dim subDir As System.IO.DirectoryInfo
            ' copy subdirectories (recursively)
            For Each subDir In srcdir.GetDirectories
                ' Each subdirectory keeps the same overwrite flag, and the recursive call creates
                ' its destination folder.
                Me.copyDirectory(subDir.FullName, System.IO.Path.Combine(dstdir.FullName, subDir.Name), overwrite)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Emails the company's NEWPROJECT notification list a plain-text summary of the new project.
    ''' Dates use the current user's session culture. Client, due date and description lines appear
    ''' only when those fields are not empty.
    ''' </summary>
    Private Sub notifyUsersOfAdd(ByVal projectKey As Long, ByVal clientLabel As String, ByVal userName As String, ByVal userEmail As String)
        Dim s As New GALTEVIO.Framework.DBSession()
        Dim f As New GALTEVIO.Framework.Functions()
        Dim dv As DataView
        Dim dr As DataRowView
        Dim row As DataRow = f.GetProjectRow(projectKey)
        s.Load("user", Me.userKey)

        d.RemoveParameters(False)
        d.AddParameter("@NotificationID", SqlDbType.VarChar, 20, "NEWPROJECT", 0, 0)
        d.AddParameter("@CompanyKey", SqlDbType.Int, Me.companyKey)
        d.AddParameter("@ProjectKey", SqlDbType.Int, projectKey)
        ' The recipient list comes from sptNotificationIDCompanyList for this company, project and
        ' notification ID; if it returns no rows, no mail is built.
        dv = d.ExecuteDataView("sptNotificationIDCompanyList")

        If Me.d.Populated Then
            Dim mail As New GALTEVIO.Framework.SMTP(Me.companyKey)
            Dim msg As String
            msg = "The following project was added by " & userName & " on " & u.ToLocalDate(Now.ToShortDateString, s.Culture) & vbCrLf
            msg = msg & "Project  : " & Trim(row("ProjectNumber")) & " - " & Trim(row("ProjectName")) & vbCrLf
            If u.OverrideNull(row("ClientName")).Length > 0 Then
                msg = msg & clientLabel & "   : " & u.OverrideNull(row("ClientName")) & vbCrLf
            End If
            msg = msg & "Status   : " & row("ProjectStatus") & vbCrLf
            If u.OverrideNull(row("CompleteDate")).Length > 0 Then
                msg = msg & "Due Date : " & u.ToLocalDate(row("CompleteDate"), s.Culture) & vbCrLf
            End If
            If u.OverrideNull(row("Description")).Length > 0 Then
                msg = msg & "Project Description   : " & row("Description") & vbCrLf
            End If
            With mail
                .Subject = "A new project was added"
                .Body = msg
                .From = userEmail
                ' Each address must pass ValidateEMail; failing ones are left off rather than
                ' stopping the send.
                For Each dr In dv
                    If u.ValidateEMail(u.OverrideNull(dr("Email"))) Then
                        .AddTo(dr("Email"))
                    End If
                Next dr
                .SendMail("newItems")
            End With
        End If
    End Sub 'notifyUsersOfAdd

    ' Used by RequestDialog.mxml
    Public Function copyRequestAttachments(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        ' On a failed initRequest this handler returns setResponse rather than the raw response
        ' used by the other handlers.
        If Me.initRequest(request, True, False) = False Then
            Return Me.setResponse()
        End If

        ' Forwards the ProjectKey and RequestKey values from parms to the private overload below.
        copyRequestAttachments(u.OverrideBlank(parms("ProjectKey"), 0, ""), u.OverrideBlank(parms("RequestKey"), 0, ""))

        Return Me.setResponse()
    End Function
    ''' <summary>
    ''' Copies a request's attachments into the project. With WebDAV it copies each file into the
    ''' project's WebDAV folder and then checks the result. Without WebDAV it adds folder and file
    ''' records that point at the stored attachment files.
    ''' </summary>
    Private Sub copyRequestAttachments(ByVal projectKey As Long, ByVal requestKey As Long)
        Dim f As New Functions
        Dim useWebDAV As Boolean = f.usingWebDAV(companyKey)
        Dim projectDAV As WebDAV = Nothing
        If useWebDAV = True Then
            projectDAV = New WebDAV(userKey, companyKey, System.Web.HttpContext.Current.Server, Nothing, projectKey, "")
        End If

        Dim s As New GALTEVIO.Framework.DBSession()
        s.Load("user", Me.userKey)
        Dim fileObj As New GALTEVIO.Modules.DigitalAssets.File(s)
        Dim folderObj As New GALTEVIO.Modules.DigitalAssets.Folder(s)
        Dim folderID As Long

        ' Without WebDAV, a folder named after the project key is added, and the current folder
        ' key is taken from the project's folder list; if that key is not positive, nothing is
        ' copied.
        If useWebDAV = False Then
            folderObj.AddNew(projectKey, 0, projectKey.ToString(), s.UserKey)
            folderObj.GetFolders(projectKey, s.UserKey)
            folderID = folderObj.CurrentFolderKey
        End If

        If useWebDAV = True Or folderID > 0 Then
            Dim dv As DataView
            Dim dr As DataRowView
            Dim fileRoot As String
            Dim attKey As Long
            Dim fileName As String

            d.RemoveParameters(False)
            d.AddParameter("@AssociatedEntity", "ProjectRequest", 0, 0)
            d.AddParameter("@EntityKey", requestKey, 0, 0)
            dv = d.ExecuteDataView("sptAttachmentGetEntityList")
            If Me.d.Populated Then
                For Each dr In dv
                    attKey = u.OverrideNull(dr("AttachmentKey"), 0)
                    fileName = u.OverrideNull(dr("FileName"))

                    ' Rows without an attachment key or file name are skipped in the copy.
                    If attKey > 0 And fileName.Length > 0 Then
                        If useWebDAV = True Then
                            projectDAV.copyAttachmentToProject(u.OverrideNull(dr("Path")), fileName, u.OverrideNull(dr("FileID")), "")
                        Else
                            ' The stored file is found by attachment key, not by name. For
                            ' example, root D:\Data\, company 5, attachment 42 and file plan.pdf
                            ' with extension pdf give D:\Data\5\Attachments\42.pdf, registered
                            ' under the name plan.pdf with its comments.
                            fileRoot = u.GetAppSetting("FileRoot")
                            If fileRoot.EndsWith("\") = False Then
                                fileRoot = fileRoot & "\"
                            End If
                            fileRoot = fileRoot & companyKey & "\Attachments\"
                            fileRoot = fileRoot & attKey & "." & u.FileExtension(fileName)
                            fileObj.AddFile(folderID, fileRoot, fileName, False, 0, False, 0, u.OverrideNull(dr("Comments"), ""))
                        End If
                    End If
                Next dr

                ' The WebDAV result is checked in up to two passes. Pass 0 lists the folder's
                ' resources and copies again any request file whose name is missing. Pass 1 lists
                ' again and reports an error for each file still missing. If pass 0 finds nothing
                ' missing, the loop ends at once. The check covers every row, including ones
                ' skipped above.
                If useWebDAV Then
                    Dim existingFiles As New Hashtable
                    Dim files As Array
                    Dim file As ASObject
                    Dim i As Integer
                    Dim nm As String
                    Dim missingFilesCopied As Boolean

                    For i = 0 To 1
                        missingFilesCopied = False
                        files = projectDAV.getFolderItems("", "", True, False)
                        ' The name set is rebuilt on each pass, so pass 1 sees the folder as it is
                        ' after the second copy attempt.
                        existingFiles.Clear()
                        For Each file In files
                            If u.OverrideBlank(file("Type")) = "resource" Then
                                nm = u.OverrideBlank(file("Name")).ToLower
                                ' Hashtable.Add throws on a duplicate key, so names already seen
                                ' are not added again.
                                If existingFiles.Contains(nm) = False Then
                                    existingFiles.Add(nm, nm)
                                End If
                            End If
                        Next

                        For Each dr In dv
                            fileName = u.OverrideNull(dr("FileName"))
                            ' Both sides are lowercased, so a.PDF in the list matches a.pdf in the
                            ' request.
                            If existingFiles.Contains(fileName.ToLower) = False Then
                                ' File did not get copied
                                If i = 0 Then
                                    ' on first time through this block, attempt to copy the missing file
                                    missingFilesCopied = True
                                    projectDAV.copyAttachmentToProject(u.OverrideNull(dr("Path")), fileName, "")
                                Else
                                    ' on second pass, have already copied the file so assume something went wrong
                                    appendError("Request file: " & fileName & " could not be copied to project", "row")
                                End If
                            End If
                        Next
                        If missingFilesCopied = False Then
                            Exit For
                        End If
                    Next
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Same copy as the request version, but for the Lead entity. It passes no comments with the
    ''' files and does no missing-file check afterward.
    ''' </summary>
    Private Sub copyOpportunityAttachments(ByVal projectKey As Long, ByVal leadKey As Long)
        Dim s As New GALTEVIO.Framework.DBSession()
        s.Load("user", Me.userKey)
        Dim f As New Functions
        Dim useWebDAV As Boolean = f.usingWebDAV(companyKey)
        Dim projectDAV As WebDAV = Nothing
        If useWebDAV = True Then
            projectDAV = New WebDAV(userKey, companyKey, System.Web.HttpContext.Current.Server, Nothing, projectKey, "")
        End If

        Dim fileObj As New GALTEVIO.Modules.DigitalAssets.File(s)
        Dim folderObj As New GALTEVIO.Modules.DigitalAssets.Folder(s)
        Dim folderID As Long

        If useWebDAV = False Then
            folderObj.AddNew(projectKey, 0, projectKey.ToString(), s.UserKey)
            folderObj.GetFolders(projectKey, s.UserKey)
            folderID = folderObj.CurrentFolderKey
        End If

        If useWebDAV = True Or folderID > 0 Then
            Dim dv As DataView
            Dim dr As DataRowView
            Dim fileRoot As String
            Dim attKey As Long
            Dim fileName As String

            d.RemoveParameters(False)
            d.AddParameter("@AssociatedEntity", "Lead", 0, 0)
            d.AddParameter("@EntityKey", leadKey, 0, 0)
            dv = d.ExecuteDataView("sptAttachmentGetEntityList")
            If Me.d.Populated Then
                For Each dr In dv
                    attKey = u.OverrideNull(dr("AttachmentKey"), 0)
                    fileName = u.OverrideNull(dr("FileName"))
                    If attKey > 0 And fileName.Length > 0 Then
                        If useWebDAV Then
                            projectDAV.copyAttachmentToProject(u.OverrideNull(dr("Path")), fileName, u.OverrideNull(dr("FileID")), "")
                        Else
                            fileRoot = u.GetAppSetting("FileRoot")
                            If fileRoot.EndsWith("\") = False Then
                                fileRoot = fileRoot & "\"
                            End If
                            fileRoot = fileRoot & companyKey & "\Attachments\"
                            fileRoot = fileRoot & attKey & "." & u.FileExtension(fileName)
                            fileObj.AddFile(folderID, fileRoot, fileName, False, 0, False, 0)
                        End If
                    End If
                Next dr
            End If
        End If

    End Sub

    ''' <summary>
    ''' Looks up the project with the given number for this company and user, and returns the
    ''' matching row as "table". If one is found, the full project and its custom field data are
    ''' added to response("data"). The response is returned as is, without setResponse.
    ''' </summary>
    Public Function getCopyProjectDefaults(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        If initRequest(request, True, False) = False Then
            Return response
        End If

        ' check if the project exists by looking for the project number and return the row
        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", companyKey, 0, 0)

        d.AddParameter("@ProjectNumber", u.OverrideBlank(parms("ProjectNumber")), 0, 0)
        d.AddParameter("@UserKey", Me.userKey, 0, 0)
        Dim dt As DataTable = d.ExecuteDataTable("sptProjectValidNumberRow")
        Dim projectKey As Long
        Me.addTable(dt, "table")

        If dt.Rows.Count > 0 Then
            ' Only the first matching row is used to load the project.
            projectKey = u.OverrideNull(dt.Rows(0)("ProjectKey"), 0)
            d.RemoveParameters(False)
            d.AddParameter("@ProjectKey", projectKey, 0, 0)
            dt = d.ExecuteDataTable("spProjectLoadProject")
            Dim cf As New GALTEVIO.Framework.CustomFields()
            cf.getData(Me.response("data"), "project", dt, "ProjectKey", , companyKey, "CustomFieldKey")
        End If

        Return response
    End Function

    ''' <summary>
    ''' Loads the request row as "requestData". When that row has a positive CustomFieldKey, it also
    ''' adds the field data as "requestCF". A RequestKey that is not positive adds nothing.
    ''' </summary>
    Public Function getRequestCFInfo(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        If initRequest(request, True, False) = False Then
            Return response
        End If

        Dim requestKey As Long = u.OverrideBlank(parms("RequestKey"), 0, "")
        If requestKey > 0 Then
            d.RemoveParameters(False)
            d.AddParameter("@RequestKey", SqlDbType.Int, 16, requestKey, 0, 0)
            Dim dt As DataTable = d.ExecuteDataTable("sptRequestGet")
            addTable(dt, "requestData")
            If dt.Rows.Count > 0 Then
                Dim cfKey As Long = u.OverrideNull(dt.Rows(0)("CustomFieldKey"), 0)
                If cfKey > 0 Then
                    d.RemoveParameters(False)
                    d.AddParameter("@ObjectFieldSetKey", SqlDbType.Int, 16, u.DBValue(cfKey), 0, 0)
                    dt = d.ExecuteDataTable("spCF_GetFieldData")
                    Me.data.Add("requestCF", dt)
                End If
            End If

        End If
        Return setResponse()
    End Function
End Class

End Namespace
