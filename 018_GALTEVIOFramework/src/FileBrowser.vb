' Remote-callable file operations on a project's or campaign's document store. It browses folders,
' builds download and attachment links, generates review files, records uploads and emails
' notices, deletes, moves, copies and renames items, and edits per-folder security rights. Most
' public methods first call the overridden initRequest, which reads path, folder ID, server
' options and project key from the request and builds the shared WebDAV client wd. A few call
' MyBase.initRequest instead, so those fields stay unset for them. A project key below zero stands
' for a campaign whose key is its negation, and zero means no project. Delete, move, rename,
' new-folder and security methods check rights with checkAccess and WebDAVUtils.getFolderSecurity
' before touching wd or a stored procedure.
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework.Converters
Imports System.Web

Public Class FileBrowser
    Inherits RemoteObjectHandler

    ''' <summary>
    ''' Per-request location of the current folder, filled by initRequest from the "path" and
    ''' "folderID" parameters. Methods that call MyBase.initRequest directly leave these at their
    ''' initial values.
    ''' </summary>
    Private path As String = "", folderID As String = ""
    ''' <summary>
    ''' Client for the document store, built by initRequest once the fields below are set. Every wd
    ''' call in the public methods relies on that having happened first.
    ''' </summary>
    Private wd As WebDAV
    ''' <summary>
    ''' Raw server options string sent by the client. When it is non-empty, loadServerOptions uses
    ''' it instead of the stored company or office options.
    ''' </summary>
    Private serverOptionsText As String = ""
    Private metaDAta As ASObject
    ''' <summary>
    ''' Positive for a project, negative for a campaign (the campaign key is the absolute value),
    ''' zero when the request is not tied to either.
    ''' </summary>
    Private projectKey As Long

    Public Overrides Function initRequest(ByVal request As ASObject, Optional validateTicket As Boolean = True, Optional validateClientLogin As Boolean = False) As Boolean
        ' The request fields are read only when base initialisation succeeds. Otherwise the method
        ' returns False and the caller hands back the response as the base left it.
        initRequest = MyBase.initRequest(request, validateTicket, validateClientLogin)
        If initRequest Then
            Me.path = u.OverrideBlank(parms("path"))
            Me.folderID = u.OverrideBlank(parms("folderID"))
            Me.serverOptionsText = u.OverrideBlank(parms("webDAVServerOptions"))
            ' The key is read with 0 as its default, so a request without a project gets a WebDAV
            ' client with no project scope.
            Me.projectKey = u.OverrideBlank(parms("projectKey"), 0, "")
            ' This must come last, because getWebDAV reads projectKey and, through
            ' loadServerOptions, serverOptionsText.
            wd = getWebDAV()
        End If
    End Function

    ''' <summary>
    ''' Routes the access check by the sign of the key: -42 checks campaign 42 in tCampaign, and 42
    ''' checks project 42 in tProject. The sixth argument differs between the two calls (False for
    ''' campaigns, True for projects).
    ''' </summary>
    Protected Overloads Function checkAccess(projectKey As Long) As Boolean
        If projectKey < 0 Then
            Return checkAccess("tCampaign", -projectKey, "", True, False, False, "")
        Else
            Return checkAccess("tProject", projectKey, "", True, False, True, "")
        End If
    End Function

    ''' <summary>
    ''' The rights on the folder of a search result that a WebDAV or Mac server reaches by its path (the server URL
    ''' followed by the path the client sends): none when the path leaves this project's folder. Outside a project,
    ''' and on servers that reach the item by its ID, the rights given stand.
    ''' </summary>
    Public Shared Function searchResultSecurity(wd As WebDAV, companyKey As Long, userKey As Long, projectKey As Long, searchResultItemPath As String, sec As WebDAVSecurityItem) As WebDAVSecurityItem
        ' Outside a project, and on servers that are neither isDORLEMEX nor isMac, the rights
        ' passed in are returned unchanged.
        If projectKey = 0 OrElse Not (wd.serverOptions.isDORLEMEX Or wd.serverOptions.isMac) Then Return sec
        Dim projectFolder As Uri = Nothing, item As Uri = Nothing
        ' Both the project folder URL and the item URL must parse as absolute URIs. If either
        ' fails, the item gets an all-denied security item instead of falling back to the rights
        ' passed in.
        If Not Uri.TryCreate(wd.setPath(""), UriKind.Absolute, projectFolder) OrElse Not Uri.TryCreate(wd.pathEndsWith(wd.webDAVServerURL, False) & searchResultItemPath, UriKind.Absolute, item) Then Return New WebDAVSecurityItem(False)
        ' Only scheme, host and path are kept, and percent-escapes are decoded. This lets an
        ' encoded client path such as "Docs%20A/x.pdf" compare against the folder's plain form.
        Dim folderPath As String = Uri.UnescapeDataString(projectFolder.GetLeftPart(UriPartial.Path)), itemPath As String = Uri.UnescapeDataString(item.GetLeftPart(UriPartial.Path))
        ' The comparison ignores case. A path that does not begin inside the project folder gets
        ' no rights, so a client cannot reach another project's files through a crafted search
        ' path.
        If Not itemPath.StartsWith(folderPath, StringComparison.OrdinalIgnoreCase) Then Return New WebDAVSecurityItem(False)
        itemPath = itemPath.Substring(folderPath.Length)
        ' The item's parent folder decides the rights. If folderPath were /dav/P100/ and itemPath
        ' /dav/P100/Docs/a.pdf, the remainder Docs/a.pdf cuts at index 4 to give Docs. A remainder
        ' with no slash, such as a.pdf, gives index -1, clamped to 0, which yields the empty path,
        ' i.e. the project root.
        Return WebDAVUtils.getFolderSecurity(companyKey, userKey, projectKey, itemPath.Substring(0, Math.Max(itemPath.LastIndexOf("/"c), 0)))
    End Function

    Private Function loadServerOptions(Optional projectKey As Long = 0) As WebDAVServerOptions
        ' Options sent with the request take priority over anything stored.
        If serverOptionsText.Length > 0 Then
            Return New WebDAVServerOptions(serverOptionsText)
        Else
            Dim f As New Functions, officeKey As Long = 0
            ' Only positive keys look up a project row, so campaigns (negative keys), requests
            ' without a project and projects without a row all fall back to officeKey 0.
            If projectKey > 0 Then
                Dim row As DataRow = f.GetProjectRow(projectKey)
                If Not row Is Nothing Then
                    officeKey = u.OverrideNull(row("OfficeKey"), 0)
                End If
            End If
            Return f.GetWebDAVServerOptions(companyKey, officeKey)
        End If
    End Function
    Private Function getWebDAV() As WebDAV
        ' Any non-zero key, including a negative campaign key, gets the project-scoped
        ' constructor. For campaigns, loadServerOptions skips the office lookup and loads the
        ' office-0 options.
        If Me.projectKey <> 0 Then
            Return New WebDAV(userKey, companyKey, HttpContext.Current.Server, response, Me.projectKey, loadServerOptions(Me.projectKey).optionsString, 0)
        Else
            Return New WebDAV(userKey, companyKey, HttpContext.Current.Server, response, loadServerOptions().optionsString)
        End If
    End Function

    Public Function getAttachmentURL(request As ASObject) As ASObject
        If initRequest(request) Then
            ' The branch below is chosen from the company-level options (office 0), not from the
            ' options the client sent.
            Dim co As WebDAVServerOptions = f.GetWebDAVServerOptions(companyKey, 0)
            Dim linkType As String = u.OverrideBlank(parms("type"), "standard")
            ' Type "admin" reuses the request's wd. Every other type builds a separate WebDAV with
            ' no response object and an empty options string.
            If linkType = "admin" Then
                response("attachmentURL") = wd.getAttachmentURL(parms("Path"), parms("FileName"), parms("FileID"))
                response("downloadLink") = wd.getDownloadLink(parms("Path"))
            Else
                Dim opt As ASObject = parms("webDAVServerOptions")
                Dim attachmentDav As New WebDAV(userKey, companyKey, HttpContext.Current.Server, Nothing, "")
                ' For Amazon-type storage, the attachment sits under the client's amazonPathPrefix
                ' plus "attachments/" in the client's amazonBucket. The download link comes from
                ' the client's amazonKey template, with "${filename}" replaced by the file name.
                If co.isDORLEMEXAmazon Or co.isAmazon Then
                    response("attachmentURL") = attachmentDav.getAttachmentURL(
                        opt("amazonPathPrefix") & "attachments/" & parms("Path"),
                        u.OverrideNull(parms("FileName")),
                        opt("amazonBucket")
                    )
                    response("downloadLink") = attachmentDav.getDownloadLink(
                        u.OverrideBlank(opt("amazonKey")).Replace("${filename}", u.OverrideNull(parms("FileName")))
                    )
                ElseIf co.isBox Then
                    response("attachmentURL") = attachmentDav.getAttachmentURL(
                        parms("Path"),
                        parms("FileName"),
                        parms("FileID")
                    )
                    response("downloadLink") = attachmentDav.getDownloadLink(
                        parms("FileID")
                    )
                ElseIf opt Is Nothing Then
                    response("attachmentURL") = attachmentDav.getAttachmentURL(
                        parms("Path"),
                        parms("FileName"),
                        parms("FileID")
                    )
                    response("downloadLink") = attachmentDav.getDownloadLink(parms("Path"))
                Else
                    response("attachmentURL") = attachmentDav.getAttachmentURL(parms("Path"), parms("FileName"), parms("FileID"))
                    response("downloadLink") = attachmentDav.getDownloadLink(parms("Path"))
                End If
            End If
            ' Like every public method here, this returns setResponse() after a successful init
            ' and the untouched response when init fails.
            Return setResponse
        End If
        Return response
    End Function

    Public Function getDownloadLink(request As ASObject) As ASObject
        If initRequest(request) Then
            response("link") = wd.getDownloadLink(u.OverrideBlank(parms("path")))
            Return setResponse()
        End If
        Return response
    End Function
    Public Function getFolderZipDownloadUrl(request As ASObject) As ASObject
        If initRequest(request) Then
            response("link") = wd.getFolderZipDownloadUrl(u.OverrideBlank(parms("path")))
            Return setResponse()
        End If
        Return response
    End Function

    Public Function getFolder(request As ASObject) As ASObject
        If initRequest(request) Then
            response("items") = wd.getFolderItems(Me.path, Me.folderID, True, False)
            response("projectNumber") = wd.projectNumber
            response("projectName") = wd.projectName
            response("clientID") = wd.clientID
            response("clientName") = wd.clientName
            response("filesArchived") = wd.filesArchived
            ' The folder's raw security list is added only when the client asks for it with
            ' returnSecurity.
            If u.OverrideBlank(parms("returnSecurity"), False, "") Then
                response("securityList") = wd.secList.rawList
            End If
            Return setResponse()
        End If
        Return response
    End Function

    Public Function getFolderList(request As ASObject) As ASObject
        If initRequest(request) Then
            response("folderList") = wd.getFolderList(Me.path, False, False)
            Return setResponse()
        End If
        Return response
    End Function

    Public Function getFileCount(request As ASObject) As ASObject
        If initRequest(request) Then
            response("fileCount") = wd.getRecursiveFileCount(Me.path)
            Return setResponse()
        End If
        Return response
    End Function

    Public Function getFolderCounts(request As ASObject) As ASObject
        If initRequest(request) Then
            ' The names array is sized to match the client's folderNames array. Each element
            ' passes through u.OverrideBlank before the counts are fetched for the current path.
            Dim folderArray As Array = parms("folderNames"), names(folderArray.Length - 1) As String
            For i As Integer = 0 To folderArray.Length - 1
                names(i) = u.OverrideBlank(folderArray(i))
            Next
            response("counts") = wd.getFolderCounts(path, names)
            Return setResponse()
        End If
        Return response
    End Function

    Public Function generateReviewFile(request As ASObject) As ASObject
        If initRequest(request) Then
            ' prevResp carries the state of the previous call in a multi-step generation.
            ' GenerateReviewResponse wraps it so wd.generateReviewFile can continue from that
            ' step.
            Dim prevResp As ASObject = parms("prevResp")
            Dim prevGenResp As New GenerateReviewResponse(prevResp)

            ' When the client asks to skip images, the empty-file check further down no longer
            ' treats an empty file list as a failure.
            If u.OverrideBlank(parms("skipGenerateImages"), False, "") Then wd.generateImages = False
            ' History processing is switched off on Box for the duration of this one call and
            ' restored immediately after it, because wd is shared state.
            If wd.serverOptions.isBox Then wd.processFileHistory = False
            Dim genResp As GenerateReviewResponse = wd.generateReviewFile(
                u.OverrideBlank(parms("reviewDeliverableKey"), 0, ""),
                u.OverrideBlank(parms("reviewRoundKey"), 0, ""),
                path,
                u.OverrideBlank(parms("isURL"), False, ""),
                u.OverrideBlank(parms("reviewRoundFileKey"), 0, ""),
                prevGenResp
            )
            If wd.serverOptions.isBox Then wd.processFileHistory = True
            Dim Files As String = genResp.fileString

            ' The generation failed when an error string came back, or when it reports Complete
            ' with no files while images were being generated. Either case records an error
            ' instead of returning files.
            If ((genResp.nextStep = WebDAVReview.GENERATE_STEP.Complete And Files.Length = 0) And wd.generateImages) Or genResp.errorString.Length > 0 Then
                If genResp.errorString.Length > 0 Then
                    appendError("Error generating review file. " & vbCrLf & genResp.errorString, "row", "", "")
                Else
                    ' Files will be empty if an error occurred during file generation (file is likely corrupt).
                    appendError("-1", "row", "", "")
                End If
            Else
                Dim serverOpt As New WebDAVServerOptions(parms("webDAVServerOptions"))
                ' The page count is stored when the server is DORLEMEX, when the previous step was
                ' Generate, or when a non-empty path lacks ".pdf" (case-sensitive), provided the
                ' generation produced at least one page.
                If (serverOpt.isDORLEMEX Or prevGenResp.nextStep = WebDAVReview.GENERATE_STEP.Generate Or (Not u.OverrideBlank(parms("path")).Contains(".pdf") And u.OverrideBlank(parms("path")).Length > 0)) And genResp.pageCount > 0 Then
                    Dim reviewRoundFileKey As Long = 0
                    ' The key may arrive inside prevResp instead of at the top level of the
                    ' request.
                    If Not prevResp Is Nothing Then reviewRoundFileKey = prevResp("reviewRoundFileKey") ' Copy for OLD endpoint
                    If reviewRoundFileKey > 0 Or u.OverrideBlank(parms("reviewRoundFileKey"), 0, "") > 0 Then
                        d.RemoveParameters(False)
                        ' A top-level reviewRoundFileKey takes precedence over the one copied from
                        ' prevResp, which serves as the default.
                        d.AddParameter("ReviewRoundFileKey", u.OverrideBlank(parms("reviewRoundFileKey"), reviewRoundFileKey, ""), 0, 0)
                        d.AddParameter("PageCount", CLng(genResp.pageCount), 0, 0)
                        d.ExecNonQuery("sptReviewRoundFileUpdatePageCount")
                    End If
                End If

                response("files") = Files
                response("genResp") = genResp.toASObject
            End If
            Return setResponse()
        End If
        Return response
    End Function

    Public Function getBoxAccessCode(request As ASObject) As ASObject
        ' Only the base initialisation runs here, so wd and the request fields are not set up. The
        ' method builds its own Box clients from the supplied options, or from the stored ones
        ' when none are supplied.
        If MyBase.initRequest(request) Then
            Dim serverOpt As New WebDAVServerOptions(u.OverrideBlank(parms("serverOptions"), loadServerOptions().optionsString))
            Dim box As New BoxWebDav(userKey, companyKey, HttpContext.Current.Server, serverOpt, Nothing)
            ' The current access code goes into the response before the offline-file check below,
            ' which may still end the call with access denied.
            response("accessCode") = box.getCurrentAccessCode(u.OverrideBlank(parms("accessCode")))

            ' update offline file
            Dim fileName As String = u.OverrideBlank(parms("fileName"))
            Dim projKey As Long = u.OverrideBlank(parms("projectKey"), 0, "")
            ' The offline-file check runs only for a positive project key and a non-empty file
            ' name.
            If projKey > 0 And fileName.Length > 0 Then
                Dim folderID As String = u.OverrideBlank(parms("folderID"))
                Dim projectPath As String = u.OverrideBlank(parms("projectPath")).ToLower

                ' Project number, name, client and archive flag come from initWebdav so the
                ' project-scoped Box client can be built without initRequest.
                Dim data As ASObject = WebDAVUtils.initWebdav(companyKey, userKey, projKey)
                Dim projBox As New BoxWebDav(userKey, companyKey, HttpContext.Current.Server, response, projKey, serverOpt,
                    u.OverrideBlank(data("projectNumber")),
                    u.OverrideBlank(data("projectName")),
                    u.OverrideBlank(data("clientID")),
                    u.OverrideBlank(data("clientName")),
                    CShort(u.OverrideBlank(data("projectFilesArchived")))
                )

                ' Both the stored project root and the client's projectPath are lowercased, so the
                ' prefix test ignores case. A client path outside the stored root skips the check
                ' entirely.
                Dim rp As String = u.OverrideBlank(data("projectPath")).ToLower
                If projectPath.StartsWith(rp) Then
                    Dim relativePath As String
                    If projectPath.Length < rp.Length Then
                        relativePath = projectPath
                    Else
                        ' The relative path is what follows the project root. With root
                        ' /projects/p100 and projectPath /projects/p100/docs it is /docs, and that
                        ' folder's rights are then looked up.
                        relativePath = projectPath.Substring(rp.Length)
                    End If
                    Dim sec As WebDAVSecurityItem = WebDAVUtils.getFolderSecurity(companyKey, userKey, projKey, relativePath)
                    ' A user without update rights on the folder is denied only when a file of the
                    ' same name (compared case-insensitively) already exists there. A new file
                    ' name is allowed through.
                    If Not sec.updateFile Then
                        Dim items As Array = projBox.getFolderItems(projBox.formatPath("", folderID), True, False)
                        For Each item As ASObject In items
                            If item("Type") = "resource" Then
                                If u.OverrideBlank(item("Name")).ToLower = fileName.ToLower Then
                                    Return setResponseAccessDenied()
                                End If
                            End If
                        Next
                    End If
                End If
            End If

            Return setResponse()
        End If
        Return response
    End Function

    Public Function uploadComplete(request As ASObject) As ASObject
        If initRequest(request) Then
            Dim path As String = u.OverrideBlank(parms("path"))
            Dim comments As String = u.OverrideBlank(parms("comments"))
            Dim description As String = u.OverrideBlank(parms("description"))
            Dim projectKeyToUse As Long = u.OverrideBlank(parms("projectKey"), 0, "")
            ' A campaign upload arrives with a positive key plus the campaign flag, and is stored
            ' under the negated key.
            If u.OverrideBlank(parms("campaign"), False, "") And projectKeyToUse > 0 Then
                projectKeyToUse = -projectKeyToUse
            End If
            Dim serverOpt As WebDAVServerOptions = loadServerOptions(), emailTo As String = String.Empty

            ' Construct email list
            If Not parms("emailToList") Is Nothing Then
                If parms("emailToList").Length > 0 Then
                    ' iterate through userList
                    For Each user In parms("emailToList")
                        ' Each recipient with an email contributes "address (UserName), ". The
                        ' trailing ", " is cut below, giving e.g. "a@x (Ann), b@y (Bob)".
                        If u.OverrideBlank(user("Email")).Length > 0 Then emailTo += user("Email") + " (" + user("UserName") + ")" + ", "
                    Next
                    If emailTo.Length >= 2 Then emailTo = emailTo.Substring(0, emailTo.Length - 2)
                End If
            End If

            For Each item As ASObject In parms("uploadedFiles")
                Dim fileKey As String = ""
                ' The stored name is the server-safe form of the uploaded name, so records and log
                ' lines match what ends up on the server.
                Dim fileName As String = WebDAV.safeFileName(u.OverrideBlank(item("name")), serverOpt)

                ' Perform check for filename change from safeFileName.
                If serverOpt.useSafeFileName And u.OverrideBlank(item("name")) <> fileName Then
                    ' When safe naming changed the name, the uploaded file is renamed on the
                    ' server from its URL-encoded original name to the safe one. The request-level
                    ' itemID is passed for every file in the loop.
                    wd.renameFile(wd.pathEndsWith(path, False) & HttpUtility.UrlEncode(u.OverrideBlank(item("name"))), parms("itemID"), fileName, True)
                End If

                ' If file exists, update, otherwise insert
                d.RemoveParameters(False)
                d.AddParameter("@ProjectKey", projectKeyToUse, 0, 0)
                d.AddParameter("@Path", path, 0, 0)
                d.AddParameter("@FileName", fileName, 0, 0)
                ' Looks for an existing record at this project, path and name. Its FileKey, if
                ' found, makes the update below change that row. With no match, fileKey stays
                ' blank and is passed through u.DBValue, which the comment above ties to
                ' inserting.
                Dim dv As DataView = d.ExecuteDataView("sptWebDavFileGet")
                If dv.Count > 0 Then
                    fileKey = u.OverrideNull(dv(0)("FileKey"))
                End If
                d.RemoveParameters(False)
                d.AddParameter("@FileKey", u.DBValue(fileKey), 0, 0)
                d.AddParameter("@CompanyKey", companyKey, 0, 0)
                d.AddParameter("@ProjectKey", projectKeyToUse, 0, 0)
                d.AddParameter("@Path", path, 0, 0)
                d.AddParameter("@FileName", fileName, 0, 0)
                d.AddParameter("@ModifiedBy", Me.userKey, 0, 0)
                d.AddParameter("@FileSize", u.OverrideBlank(item.Item("FileSize"), 0, ""), 0, 0)
                d.AddParameter("@Comments", comments, 0, 0)
                d.AddParameter("@Description", u.DBValue(description), 0, 0)
                d.AddParameter("@Action", u.OverrideBlank(parms("Action"), -1, ""), 0, 0)
                d.AddParameter("@EmailedTo", u.DBValue(emailTo), 0, 0)
                d.ExecNonQuery("sptWebDavFileUpdate")
                ' Project uploads with Action below 99 log against the project. Everything else
                ' logs with project 0 and the negated key as the last argument, so campaign -42
                ' logs as 42.
                If projectKeyToUse > 0 And u.OverrideBlank(parms("Action"), -1, "") < 99 Then
                    f.LogEvent(companyKey, userKey, "WebDav", 0, "File Uploaded", projectKeyToUse, fileName & " was added ", fileName, "", 0)
                Else
                    f.LogEvent(companyKey, userKey, "WebDav", 0, "File Uploaded", 0, fileName & " was added ", fileName, "", projectKeyToUse * -1)
                End If
            Next

            Return setResponse()
        End If
        Return response
    End Function

    Public Function uploadNotify(request As ASObject) As ASObject
        Try
            If MyBase.initRequest(request) Then
                ' Only the base initialisation runs, so the client is built below from the
                ' projectKey and serverOptions in the request rather than from initRequest.
                Dim exShort As String = "", emailBody As String = "", exLong As String = u.getEncryptedAuthToken(userKey, companyKey, 1, String.Empty, "session")
                Dim fileUrl As String = "", uploadFolder As String = u.OverrideBlank(parms("uploadPath")), uploadProjectPath As String = u.OverrideBlank(parms("projectPath"))
                Dim description As String = u.OverrideBlank(parms("description")), comments As String = u.OverrideBlank(parms("comments"))
                Dim davClient As New WebDAV(userKey, companyKey, HttpContext.Current.Server, response, u.OverrideBlank(parms("projectKey"), 0, ""), u.OverrideBlank(parms("serverOptions")), 0)
                Dim folderFiles As Hashtable = Nothing
                Dim emailOnly As Boolean = u.OverrideNull(parms("emailOnly"), False)

                ' On Box, the upload folder is listed once so each uploaded file's resource ID can
                ' be found by lowercased name. For duplicate names, the first ID found is kept.
                If davClient.serverOptions.isBox Then
                    Dim webDavFolder As String = davClient.getRelativePath(uploadFolder)
                    Dim items As Array = davClient.getFolderItems(webDavFolder, "", False, True)
                    folderFiles = New Hashtable
                    For Each fileItem As ASObject In items
                        If Not u.OverrideBlank(fileItem("Type")) = "resource" Then Continue For
                        Dim thisName As String = u.OverrideBlank(fileItem("Name")).ToLower
                        If Not folderFiles.Contains(thisName) Then folderFiles.Add(thisName, u.OverrideBlank(fileItem("ID")))
                    Next
                End If

                Dim output As New ASObject
                Dim arr As New ArrayList, ws As New WJsonSerializer
                For Each item As ASObject In parms("uploadedFiles")
                    ' With safe naming on, each name field is rewritten to its server-safe form,
                    ' so links and emails point at the name the file really has on the server.
                    If davClient.serverOptions.useSafeFileName Then
                        item("Src") = u.OverrideBlank(item("Src")).ToString.Replace(item("name"), WebDAV.safeFileName(item("name"), davClient.serverOptions))
                        item("formattedName") = u.OverrideBlank(item("formattedName")).ToString.Replace(item("formattedName"), WebDAV.safeFileName(item("formattedName"), davClient.serverOptions))
                        item("shortName") = u.OverrideBlank(item("shortName")).ToString.Replace(item("shortName"), WebDAV.safeFileName(item("shortName"), davClient.serverOptions))
                        item("FileName") = u.OverrideBlank(item("FileName")).ToString.Replace(item("name"), WebDAV.safeFileName(item("name"), davClient.serverOptions))
                        item("name") = u.OverrideBlank(item("name")).ToString.Replace(item("name"), WebDAV.safeFileName(item("name"), davClient.serverOptions))
                    End If

                    Select Case davClient.serverOptions.type
                        Case WebDAV.ServerType.BOX_NET
                            If Not folderFiles Is Nothing Then
                                If folderFiles.Contains(u.OverrideBlank(item("name")).ToLower) Then
                                    Dim resourceID As String = folderFiles(u.OverrideBlank(item("name")).ToLower)
                                    fileUrl = davClient.getDownloadLink(resourceID)
                                    item("url") = fileUrl
                                End If
                            End If
                        ' For AMAZON and every type value at or above DORLEMEX_AMAZON_BASE, a
                        ' signed download link is built from the project path, upload folder and
                        ' file name. Leading slashes are stripped at each join, so "/docs" becomes
                        ' "docs" before the name is added.
                        Case WebDAV.ServerType.AMAZON, Is >= WebDAV.ServerType.DORLEMEX_AMAZON_BASE
                            Dim amazonPath As String = ""

                            If uploadFolder.StartsWith("/") And uploadFolder.Length > 0 Then uploadFolder = uploadFolder.Substring(1)
                            If uploadFolder = "" Then
                                amazonPath = u.OverrideBlank(item("name"))
                            Else
                                amazonPath = u.EndsWith(uploadFolder, "/") & u.OverrideBlank(item("name"))
                            End If
                            If amazonPath.StartsWith("/") Then amazonPath = amazonPath.Substring(1)
                            amazonPath = u.EndsWith(uploadProjectPath, "/") & amazonPath
                            If amazonPath.StartsWith("/") Then amazonPath = amazonPath.Substring(1)

                            fileUrl = davClient.getDownloadLink(amazonPath, True, True)
                            item("url") = fileUrl

                        ' Non-cloud types keep the client's Src as the link. The file path is the
                        ' upload folder plus the safe name, with "+" turned into "%20" so spaces
                        ' are encoded the same way in the link.
                        Case WebDAV.ServerType.DORLEMEX
                            item("url") = item("Src")
                            fileUrl = u.EndsWith(uploadFolder, "/") & WebDAV.safeFileName(item("name"), davClient.serverOptions).Replace("+", "%20")
                            If fileUrl.StartsWith("/") Then fileUrl = fileUrl.Substring(1)

                        Case Else
                            item("url") = item("Src")
                            fileUrl = u.EndsWith(uploadFolder, "/") & WebDAV.safeFileName(item("name"), davClient.serverOptions).Replace("+", "%20")
                            If fileUrl.StartsWith("/") Then fileUrl = fileUrl.Substring(1)
                    End Select

                    ' For Box and Amazon-type storage, fileUrl now switches from the download link
                    ' (already saved in item("url")) to a path for the review links: the "path"
                    ' parameter on Box and uploadPath on Amazon, each with its leading slash
                    ' removed.
                    If davClient.serverOptions.isBox Then
                        fileUrl = item("name")
                        item("name") = item("name")
                        item("shortName") = item("shortName")
                        item("FileName") = item("FileName")
                        item("formattedName") = item("formattedName")
                        fileUrl = u.EndsWith(CStr(parms("path")), "/") & fileUrl
                        If fileUrl.StartsWith("/") Then fileUrl = fileUrl.Substring(1)
                    ElseIf davClient.serverOptions.isAmazon Or davClient.serverOptions.isDORLEMEXAmazon Then
                        fileUrl = u.EndsWith(CStr(parms("uploadPath")), "/") + item.Item("name")
                        If fileUrl.StartsWith("/") Then fileUrl = fileUrl.Substring(1)
                    End If

                    ' Builds the initial-object payload for the newer review link: the file name,
                    ' the request path and upload folder, and the file's path. It is serialized to
                    ' JSON below with an ISO-style date format.
                    Dim output2 As ASObject = New ASObject
                    Dim fileObj As New ASObject
                    Dim pathObj As New ASObject
                    Dim fileList As ArrayList = New ArrayList
                    Dim pathList As ArrayList = New ArrayList
                    fileObj("Name") = item("name")
                    pathObj("name") = fileUrl
                    fileList.Add(fileObj)
                    pathList.Add(pathObj)
                    output2("files") = fileList
                    output2("path") = parms("path")
                    output2("folder") = parms("uploadPath")
                    output2("fileWithPath") = pathList

                    ' v3
                    Dim sendForReviewLink As String = u.BuildLink(u.EndsWith(u.GetAppSetting("PublicSiteAddress"), "/") & "launch.aspx", "actionid=arRoundEdit&actionkey=0&initobjectparms=ProjectKey~filePath&initobjectvals=" & parms("projectKey") & "~" & fileUrl, False)

                    ' v4
                    Dim sendForReviewLinkPlatinum As String = u.BuildLink(u.AppUrl & "/", "aid=projects.deliverables.review&k=" & parms("projectKey") & "&io=" & ws.SerializeASObject(output2, "yyyy'-'MM'-'dd'T'HH':'mm':'ss"), False)

                    ' Add rather than an indexer assignment is used for these three keys, so the
                    ' item must not already contain them.
                    item.Add("filePath", fileUrl)
                    item.Add("sendForReviewLink", sendForReviewLink)
                    item.Add("sendForReviewLinkPlatinum", sendForReviewLinkPlatinum)
                    arr.Add(item)
                Next

                Dim WebMail As New EmailV2(companyKey, userKey)
                For Each user In parms("emailToList")
                    ' Each recipient's email states whether that user holds the "approveadd"
                    ' right, so the template can offer the add-review action only to those who
                    ' have it.
                    Dim canAddReview As Boolean = f.GetUserRight(user("UserKey"), "approveadd")

                    Dim assets As New ASObject
                    With WebMail
                        Try
                            ' The same EmailV2 instance is reused per recipient, so it is cleared
                            ' first to stop one recipient's addresses or content carrying over to
                            ' the next.
                            .clearAll(False)
                            assets("files") = arr
                            assets("description") = u.OverrideBlank(parms("description"), "")
                            assets("comments") = comments
                            assets("canAddReview") = canAddReview
                            assets("projectNumber") = u.OverrideBlank(parms("projectNumber"))

                            ' Because of batching, the emailToList is no longer being populated.
                            ' There is no harm or loss in passing forward all of the emailtolist.
                            assets("emailToList") = parms("emailToList")

                            .subject = u.OverrideBlank(parms("emailSubject"), u.OverrideBlank(parms("description")))
                            .from = userEmail
                            ' Mail is addressed and sent only when processEmailPage reports a
                            ' positive result for the FileUpload template.
                            If .processEmailPage(EmailV2.EmailType.FileUpload, u.OverrideNull(parms("projectKey"), 0), Nothing, False, assets) > 0 Then
                                .addTo(user("Email"), "")
                                .sendMail("", "", 0, "", 0, True, True)
                            End If
                        Catch emailEx As Exception
                            Dim errorText As String = "There was an error generating the body of this email. In order to clear up this error, please send this message and the URL below to support@helpdesk.example<br><br>"
                            errorText = errorText & "<br><br>  Message:  " & u.Encrypt(emailEx.Message, True, False, False)
                            errorText = errorText & "<br><br>  Stack Trace:  " & u.Encrypt(emailEx.StackTrace, True, False, False)
                            errorText = errorText & "<br><br> Serialized Email: " & u.Encrypt(ws.SerializeASObject(output, "yyyy'-'MM'-'dd'T'HH':'mm':'ss"), True, False, False)
                            emailBody = errorText
                            appendError(errorText, "row", "", "")
                        End Try
                    End With
                Next
            Else
                Return response
            End If
        Catch ex As Exception
            ' Any other failure is recorded with its encrypted stack trace. The method still
            ' returns setResponse(), so the client gets the error in a normal response.
            appendError(ex.Message & "( " & u.Encrypt(ex.StackTrace, True, False, False) & " )", "row", "", "")
        End Try
        Return setResponse()
    End Function

    Public Function delete(request As ASObject) As ASObject
        ' Deleting also validates the client login (third argument True), unlike the plain browse
        ' calls.
        If initRequest(request, True, True) Then
            If projectKey <> 0 Then
                If Not checkAccess(projectKey) Then Return setResponseAccessDenied()
            End If
            Dim sec As WebDAVSecurityItem
            ' Without a project, every right is granted. With one, the rights of the current
            ' folder apply.
            If projectKey <> 0 Then
                sec = WebDAVUtils.getFolderSecurity(companyKey, userKey, projectKey, path)
            Else
                sec = New WebDAVSecurityItem(True)
            End If
            Dim funcs As New Functions()
            Dim itemID As String = u.OverrideBlank(parms("itemID"))

            If u.OverrideBlank(parms("itemType")) = "folder" Then
                ' Folder deletes need a project. Without one, the fixed code "-2" is returned as
                ' the error.
                If projectKey = 0 Then
                    appendError("-2", "row", "", "")
                    Return response
                End If
                If Not sec.deleteFolder Then Return setResponseAccessDenied()
                ' Security rows for the folder's path are removed only after the store reports a
                ' successful delete, followed by an event log entry.
                If wd.deleteFolder(wd.pathEndsWith(Me.path, False) & u.OverrideBlank(parms("itemName")), itemID, True) Then
                    deleteSecurityPath(wd.projectKey, wd.pathEndsWith(Me.path, False) & u.OverrideBlank(parms("itemName")))
                    funcs.LogEvent(userKey, "WebDav", 0, "Folder Deleted", wd.projectKey, "On project: " & wd.projectNumber & ", folder " & wd.pathEndsWith(Me.path, False) & u.OverrideBlank(parms("itemName")) & " was deleted", "", "", 0)
                End If
            Else
                Dim searchResultItemPath As String = u.OverrideBlank(parms("searchResultItemPath")), searchResultItemID As String = u.OverrideBlank(parms("searchResultItemID"))
                ' An item reached from search results may sit in a different folder than the
                ' current path, so its rights are recomputed from its own path by
                ' searchResultSecurity.
                If searchResultItemPath.Length > 0 Or searchResultItemID.Length > 0 Then sec = searchResultSecurity(wd, companyKey, userKey, projectKey, searchResultItemPath, sec)
                If Not sec.deleteFile Then Return setResponseAccessDenied()
                If searchResultItemPath.Length > 0 Or searchResultItemID.Length > 0 Then
                    ' A search-result item is addressed by the server URL plus its path, with
                    ' False as the last argument. A normal item is addressed by the current path
                    ' plus itemName, with True.
                    If wd.deleteFile(wd.pathEndsWith(wd.webDAVServerURL, False) & searchResultItemPath, searchResultItemID, False) Then
                        If projectKey > 0 Then
                            funcs.LogEvent(userKey, "WebDav", 0, "File Deleted", wd.projectKey, "On project " & wd.projectNumber & ", file " & wd.pathEndsWith(wd.webDAVServerURL, False) & searchResultItemPath & " was deleted", "", "", 0)
                        Else
                            funcs.LogEvent(userKey, "WebDav", 0, "File Deleted", 0, "On campaign " & wd.projectNumber & ", file " & wd.pathEndsWith(wd.webDAVServerURL, False) & searchResultItemPath & " was deleted", "", "", projectKey * -1)
                        End If
                    End If
                Else
                    If wd.deleteFile(wd.pathEndsWith(Me.path, False) & u.OverrideBlank(parms("itemName")), itemID, True) Then
                        ' Project deletions log against the project. Campaign deletions log with
                        ' project 0 and the positive campaign key.
                        If projectKey > 0 Then
                            funcs.LogEvent(userKey, "WebDav", 0, "File Deleted", wd.projectKey, "On project " & wd.projectNumber & ", file " & wd.pathEndsWith(Me.path, False) & u.OverrideBlank(parms("itemName")) & " was deleted", "", "", 0)
                        Else
                            funcs.LogEvent(userKey, "WebDav", 0, "File Deleted", 0, "On campaign " & wd.projectNumber & ", file " & wd.pathEndsWith(Me.path, False) & u.OverrideBlank(parms("itemName")) & " was deleted", u.OverrideBlank(parms("itemName")), "", projectKey * -1)
                        End If
                    End If
                End If
            End If

            Return setResponse()
        End If
        Return response
    End Function

    Public Function move(request As ASObject) As ASObject
        If initRequest(request) Then
            Dim itemName As String = u.OverrideBlank(parms("itemName"))
            Dim itemID As String = u.OverrideBlank(parms("itemID"))
            Dim newPath As String = u.OverrideBlank(parms("newPath"))
            Dim newFolderID As String = u.OverrideBlank(parms("newFolderID"))
            Dim moveOrCopy As String = u.OverrideBlank(parms("moveOrCopy"), "move")
            Dim overwrite As WebDAV.OverwriteOption = u.OverrideBlank(parms("overwrite"), 0, "")

            ' sec is the destination folder's rights and srcSec the source folder's. Outside a
            ' project, both grant everything.
            Dim sec As WebDAVSecurityItem, srcSec As WebDAVSecurityItem
            If projectKey <> 0 Then
                If Not checkAccess(projectKey) Then Return setResponseAccessDenied()
                sec = WebDAVUtils.getFolderSecurity(companyKey, userKey, projectKey, newPath)
                srcSec = WebDAVUtils.getFolderSecurity(companyKey, userKey, projectKey, Me.path)
            Else
                sec = New WebDAVSecurityItem(True)
                srcSec = New WebDAVSecurityItem(True)
            End If

            Try
                If u.OverrideBlank(parms("itemType")) = "folder" Then
                    If Not sec.addFolder Then Return setResponseAccessDenied()
                    ' A copy needs only the add right at the destination. A move also needs the
                    ' rename/move right on the source.
                    If moveOrCopy <> "copy" AndAlso Not srcSec.renameMoveFolder Then Return setResponseAccessDenied()
                    If moveOrCopy = "copy" Then
                        wd.copyFolder(wd.pathEndsWith(Me.path, False) & itemName, itemID, itemName, newPath, newFolderID, overwrite, False, True)
                    Else
                        wd.moveFolder(wd.pathEndsWith(Me.path, False) & itemName, itemID, itemName, newPath, newFolderID, overwrite, True)
                    End If

                Else
                    Dim searchResultItemPath As String = u.OverrideBlank(parms("searchResultItemPath")), searchResultItemID As String = u.OverrideBlank(parms("searchResultItemID"))
                    ' For a search-result item, the source rights come from the item's own folder,
                    ' not the current path.
                    If searchResultItemPath.Length > 0 Or searchResultItemID.Length > 0 Then srcSec = searchResultSecurity(wd, companyKey, userKey, projectKey, searchResultItemPath, srcSec)

                    If Not sec.addFile Then Return setResponseAccessDenied()
                    If moveOrCopy <> "copy" AndAlso Not srcSec.renameMoveFile Then Return setResponseAccessDenied()
                    If searchResultItemPath.Length > 0 Or searchResultItemID.Length > 0 Then
                        If moveOrCopy = "copy" Then
                            ' The search-result form addresses the source by full server URL and
                            ' turns the destination into a full path with wd.setPath. The normal
                            ' form passes the current path and newPath as they are.
                            wd.copyFile(wd.pathEndsWith(wd.webDAVServerURL, False) & searchResultItemPath, searchResultItemID, itemName, wd.setPath(newPath), newFolderID, overwrite, False)
                        Else
                            wd.moveFile(wd.pathEndsWith(wd.webDAVServerURL, False) & searchResultItemPath, searchResultItemID, itemName, wd.setPath(newPath), newFolderID, overwrite, False)
                        End If
                    Else
                        If moveOrCopy = "copy" Then
                            wd.copyFile(wd.pathEndsWith(Me.path, False), itemID, itemName, newPath, newFolderID, overwrite, True)
                        Else
                            wd.moveFile(wd.pathEndsWith(Me.path, False), itemID, itemName, newPath, newFolderID, overwrite, True)
                        End If
                    End If
                End If
            Catch ex As Exception
                ' A name clash is sent back to the client as a message, not as an error. Any other
                ' failure becomes the error code "-3". Both return through setResponse.
                If ex.Message = "Item already exists" Then
                    response("message") = ex.Message
                Else
                    appendError("-3", "row", "", "")
                End If
            End Try

            Return setResponse()
        End If
        Return response
    End Function

    Public Function getFullSecurityList(request As ASObject) As ASObject
        ' Only the base initialisation runs, so projectKey is read here and path keeps the value
        ' it had before this call. The security check below uses that path.
        If MyBase.initRequest(request) Then
            projectKey = u.OverrideBlank(parms("projectKey"), 0, "")
            If Not checkAccess(projectKey) Then Return setResponseAccessDenied()
            Dim sec As WebDAVSecurityItem = WebDAVUtils.getFolderSecurity(companyKey, userKey, projectKey, path)
            If Not sec.modifyFolderSecurity Then Return setResponseAccessDenied()

            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", companyKey, 0, 0)
            d.AddParameter("@ProjectKey", projectKey, 0, 0)
            ' The full list of security rows for the project is returned as a table named "table".
            addTable(d.ExecuteDataTable("sptWebDavSecurityGetList"), "table", "")
            Return setResponse()
        End If
        Return response
    End Function

    Public Function newFolder(request As ASObject) As ASObject
        If initRequest(request, True, True) Then
            ' The sixth checkAccess argument is False for projects here too, unlike the
            ' checkAccess(Long) overload, which passes True for projects.
            If projectKey < 0 Then
                If Not checkAccess("tCampaign", -projectKey, "", True, False, False, "") Then Return setResponseAccessDenied()
            Else
                If Not checkAccess("tProject", projectKey, "", True, False, False, "") Then Return setResponseAccessDenied()
            End If
            Dim sec As WebDAVSecurityItem = WebDAVUtils.getFolderSecurity(companyKey, userKey, projectKey, path)
            If Not sec.addFolder Then Return setResponseAccessDenied()
            ' The folder name is made server-safe and trimmed before creation. The event log keeps
            ' the name as the client typed it.
            wd.newFolder(Me.path, WebDAV.safeFileName(u.OverrideBlank(parms("folderName")), loadServerOptions()).Trim(), Me.folderID, True, False)
            Dim funcs As New Functions()
            funcs.LogEvent(userKey, "WebDav", 0, "Folder Created", wd.projectKey, "Folder name: " & u.OverrideBlank(parms("folderName")), "", "", 0)
            Return setResponse()
        End If
        Return response
    End Function

    Public Function renameAttachments(request As ASObject) As ASObject
        If initRequest(request, True, True) Then
            Dim helperRequest As New RemoteObjectRequest(companyKey, userKey)
            Dim arr As Array = parms("files")
            Dim outputArray As New ArrayList()
            ' Each entry is replayed as a separate rename request on a new FileBrowser, so each
            ' rename gets its own request fields, wd and access checks.
            For Each renameObj As ASObject In arr
                With helperRequest
                    .clearParams()
                    .addParam("itemType", renameObj("itemType"))
                    .addParam("path", renameObj("path"))
                    .addParam("itemName", renameObj("itemName"))
                    .addParam("newName", renameObj("newName"))
                    .addParam("relativePath", renameObj("relativePath"))
                    .addParam("attachmentKey", renameObj("attachmentKey"))
                    .addParam("entityKey", renameObj("entityKey"))
                    .addParam("projectKey", renameObj("projectKey"))
                    .addParam("webDAVServerOptions", renameObj("webDAVServerOptions"))
                End With
                Dim browser As New FileBrowser
                Dim result As ASObject = browser.rename(helperRequest)
                Dim data As ASObject = result("data")
                ' Only renames that produced a new image tag are reported back, with the
                ' attachment key and old name so the client can update the matching embedded
                ' images.
                Dim newTag As String = If(data Is Nothing, "", u.OverrideBlank(data("newImageTag")))
                If newTag.Length > 0 Then
                    Dim item As New ASObject
                    item("attachmentKey") = renameObj("attachmentKey")
                    item("itemName") = renameObj("itemName")
                    item("newImageTag") = newTag
                    outputArray.Add(item)
                End If
            Next
            data("renamedAttachments") = outputArray
            Return setResponse()
        End If
        Return response
    End Function

    Public Function rename(request As ASObject) As ASObject
        If initRequest(request, True, True) Then
            If projectKey <> 0 Then
                If Not checkAccess(projectKey) Then Return setResponseAccessDenied()
            End If
            Dim sec As WebDAVSecurityItem
            If projectKey <> 0 Then
                sec = WebDAVUtils.getFolderSecurity(companyKey, userKey, projectKey, path)
            Else
                sec = New WebDAVSecurityItem(True)
            End If
            Dim itemID As String = u.OverrideBlank(parms("itemID"))
            Dim folderID As String = u.OverrideBlank(parms("folderID"))
            ' relativePath defaults to True. For attachments, it is replaced below by whether the
            ' server is DORLEMEX or Mac.
            Dim relativePath As Boolean = u.OverrideBlank(parms("relativePath"), True, "")
            Dim funcs As New Functions()
            Dim serverOpt As WebDAVServerOptions = loadServerOptions()
            Dim newName As String = ""

            If u.OverrideBlank(parms("attachmentKey"), 0, "") > 0 AndAlso wd.serverOptions IsNot Nothing Then
                relativePath = (wd.serverOptions.isDORLEMEX Or wd.serverOptions.isMac)
            End If

            If u.OverrideBlank(parms("itemType")) = "folder" Then
                ' Folders are renamed by folderID, with the name made server-safe. The log records
                ' the raw client-supplied names.
                If Not sec.renameMoveFolder Then Return setResponseAccessDenied()
                newName = WebDAV.safeFileName(u.OverrideBlank(parms("newName")), serverOpt)
                wd.renameFolder(wd.pathEndsWith(Me.path, False) & u.OverrideBlank(parms("itemName")), folderID, newName, relativePath, False)
                funcs.LogEvent(userKey, "WebDav", 0, "Folder Renamed", wd.projectKey, "Renamed from " & u.OverrideBlank(parms("itemName")) & " to " & u.OverrideBlank(parms("newName")), "", "", 0)
            Else
                If Not sec.renameMoveFile Then Return setResponseAccessDenied()
                Dim searchResultItemPath As String = u.OverrideBlank(parms("searchResultItemPath")), searchResultItemID As String = u.OverrideBlank(parms("searchResultItemID"))
                ' A search-result file needs the rename/move right both on the current folder and
                ' on the folder the item really lives in.
                If (searchResultItemPath.Length > 0 Or searchResultItemID.Length > 0) AndAlso Not searchResultSecurity(wd, companyKey, userKey, projectKey, searchResultItemPath, sec).renameMoveFile Then Return setResponseAccessDenied()
                newName = WebDAV.safeFileName(u.OverrideBlank(parms("newName")), serverOpt)
                If searchResultItemPath.Length > 0 Or searchResultItemID.Length > 0 Then
                    wd.renameFile(wd.pathEndsWith(wd.webDAVServerURL, False) & searchResultItemPath, searchResultItemID, newName, False)
                    funcs.LogEvent(userKey, "WebDav", 0, "File Renamed", wd.projectKey, "Renamed from " & u.OverrideBlank(parms("itemName")) & " to " & u.OverrideBlank(parms("newName")), "", "", 0)
                Else
                    wd.renameFile(wd.pathEndsWith(Me.path, False) & u.OverrideBlank(parms("itemName")), itemID, newName, True)
                    funcs.LogEvent(userKey, "WebDav", 0, "File Renamed", wd.projectKey, "Renamed from " & u.OverrideBlank(parms("itemName")) & " to " & u.OverrideBlank(parms("newName")), "", "", 0)
                End If
            End If
            ' For attachments, the linked entity is updated with the client's newName after the
            ' file rename. Any image tag it returns is passed back in data.
            If u.OverrideBlank(parms("attachmentKey"), 0, "") > 0 Then
                Dim newTag As String = funcs.UpdateAttachmentEntity(parms("attachmentKey"), parms("entityKey"), parms("newName"), wd)
                If newTag.Length > 0 Then data("newImageTag") = newTag
            End If

            data("newName") = newName
            Return setResponse()
        End If
        Return response
    End Function

    Public Shared Function verifyAttachmentFileName(companyKey As Long, userKey As Long, folderName As String, opt As WebDAVServerOptions) As String
        ' Builds a request carrying the options string and folder path, then runs getFolder on a
        ' separate FileBrowser instance.
        Dim newReq As New RemoteObjectRequest(companyKey, userKey)
        With newReq
            .clearParams()
            .addParam("webDAVServerOptions", opt.optionsString)
            .addParam("path", folderName)
        End With

        Dim browser As New FileBrowser
        Dim result As ASObject = browser.getFolder(newReq)

        Return ""
    End Function

    Public Function updateFileDescription(request As ASObject) As ASObject
        If initRequest(request) Then
            ' The values used here are local copies read straight from the request; the fields set
            ' by initRequest are not used.
            Dim description As String = u.OverrideBlank(parms("description")), projectKey As Long = u.OverrideBlank(parms("projectKey"), 0, ""), path As String = u.OverrideBlank(parms("path"))
            Dim fileName As String = u.OverrideBlank(parms("fileName")), fileKey As String = u.OverrideBlank(parms("fileKey"))
            Try
                d.RemoveParameters(False)
                d.AddParameter("@FileKey", u.DBValue(fileKey), 0, 0)
                d.AddParameter("@CompanyKey", companyKey, 0, 0)
                d.AddParameter("@ProjectKey", projectKey, 0, 0)
                d.AddParameter("@Path", path, 0, 0)
                d.AddParameter("@FileName", fileName, 0, 0)
                d.AddParameter("@Description", u.DBValue(description), 0, 0)
                d.ExecNonQuery("sptWebDavFileUpdateDescription")
            Catch ex As Exception
                appendError(ex.Message, "row", "", "")
            End Try

            Return setResponse()
        End If
        Return response
    End Function

    Private Function canModifySecurity(projectKey As Long, path As String) As Boolean
        ' Without a project, security may always be changed. Otherwise the user needs both project
        ' or campaign access and the modify-security right on the given path.
        If projectKey = 0 Then Return True
        If Not checkAccess(projectKey) Then Return False
        Return WebDAVUtils.getFolderSecurity(companyKey, userKey, projectKey, path).modifyFolderSecurity
    End Function

    Public Function updateSecurity(request As ASObject) As ASObject
        If initRequest(request, True, True) Then
            If Not canModifySecurity(projectKey, Me.path) Then Return setResponseAccessDenied()
            ' DataManager splits the client's changes into updated and deleted rows. A row whose
            ' Entity is "tUser" is handled as a user, and any other value as a security group.
            Dim updater As New DataManager(parms("securityGroups"))
            For Each item As ASObject In updater.updatedItems
                If item("Entity") = "tUser" Then
                    updateSecurityLine(item, "tUser", "EntityKey")
                Else
                    updateSecurityLine(item, "tSecurityGroup", "EntityKey")
                End If
            Next
            For Each item As ASObject In updater.deletedItems
                ' If deleting a user, explicitly delete all applicable records
                If item("Entity") = "tUser" Then
                    deleteSecurityLine(item, "tUser", "EntityKey")
                Else
                    deleteSecurityLine(item, "tSecurityGroup", "EntityKey")
                End If

            Next
            Return setResponse()
        End If
        Return response
    End Function

    Public Sub updateSecurityLine(item As ASObject, entity As String, entityKeyField As String)
        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", companyKey, 0, 0)
        ' The project and path come from the request, not from the row, so every row in one call
        ' applies to the same folder.
        d.AddParameter("@ProjectKey", u.OverrideBlank(parms("projectKey"), 0, ""), 0, 0)
        d.AddParameter("@Entity", entity, 0, 0)
        d.AddParameter("@EntityKey", u.OverrideBlank(item(entityKeyField)), 0, 0)
        d.AddParameter("@Path", u.OverrideBlank(parms("path")), 0, 0)
        ' Each of the nine right flags defaults to 0 when missing from the row.
        d.AddParameter("@AddFolder", u.OverrideBlank(item("AddFolder"), 0, ""), 0, 0)
        d.AddParameter("@DeleteFolder", u.OverrideBlank(item("DeleteFolder"), 0, ""), 0, 0)
        d.AddParameter("@RenameMoveFolder", u.OverrideBlank(item("RenameMoveFolder"), 0, ""), 0, 0)
        d.AddParameter("@ViewFolder", u.OverrideBlank(item("ViewFolder"), 0, ""), 0, 0)
        d.AddParameter("@ModifyFolderSecurity", u.OverrideBlank(item("ModifyFolderSecurity"), 0, ""), 0, 0)
        d.AddParameter("@AddFile", u.OverrideBlank(item("AddFile"), 0, ""), 0, 0)
        d.AddParameter("@UpdateFile", u.OverrideBlank(item("UpdateFile"), 0, ""), 0, 0)
        d.AddParameter("@DeleteFile", u.OverrideBlank(item("DeleteFile"), 0, ""), 0, 0)
        d.AddParameter("@RenameMoveFile", u.OverrideBlank(item("RenameMoveFile"), 0, ""), 0, 0)
        d.ExecNonQuery("sptWebDavSecurityUpdate")
    End Sub

    Public Sub deleteSecurityLine(item As ASObject, entity As String, entityKeyField As String)
        Dim entityKey As Long = u.OverrideBlank(item(entityKeyField), 0, "")
        Dim projectKey As Long = u.OverrideBlank(parms("projectKey"), 0, "")

        ' The delete is written to the debug log and the event log before it runs, so the record
        ' exists even if the procedure then fails.
        u.logDebug("deleteSecurityLine: companyKey=" & companyKey.ToString & ", projectKey = " & projectKey.ToString & ", entity = " & entity & ", entityKey = " & CStr(entityKey) & ", path = " & u.OverrideBlank(parms("path")) & ", deleteSubFolders = " & u.DBBoolValue(u.OverrideBlank(item("deleteSubFolders"), False, "")).ToString)

        Dim funcs As New Functions()
        funcs.LogEvent(companyKey, userKey, "WebDav", entityKey, entity & " Deleted", projectKey, "WebDAV Security Deleted: path = " & u.OverrideBlank(parms("path")) & ", deleteSubFolders = " & u.DBBoolValue(u.OverrideBlank(item("deleteSubFolders"), False, "")).ToString, "", "", 0)

        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", companyKey, 0, 0)
        d.AddParameter("@ProjectKey", projectKey, 0, 0)
        d.AddParameter("@Entity", entity, 0, 0)
        d.AddParameter("@EntityKey", entityKey, 0, 0)
        d.AddParameter("@Path", u.OverrideBlank(parms("path")), 0, 0)
        ' The row's deleteSubFolders flag, defaulting to False, is converted to a database boolean
        ' and passed as a Long.
        d.AddParameter("@DeleteSubFolders", CLng(u.DBBoolValue(u.OverrideBlank(item("deleteSubFolders"), False, ""))), 0, 0)
        d.ExecNonQuery("sptWebDavSecurityDelete")
    End Sub

    ''' <summary>
    ''' Removes all security rows stored for a path. delete calls it after a folder is removed so no
    ''' rights stay attached to the old path.
    ''' </summary>
    Private Sub deleteSecurityPath(projectKey As Int32, path As String)
        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", companyKey, 0, 0)
        d.AddParameter("@ProjectKey", CLng(projectKey), 0, 0)
        d.AddParameter("@Path", path, 0, 0)
        d.ExecNonQuery("sptWebDavSecurityDeletePath")
    End Sub

    Public Function clearSecurity(request As ASObject) As ASObject
        If initRequest(request, True, True) Then
            Dim projectKey As Long = u.OverrideBlank(parms("projectKey"), 0, "")
            If Not canModifySecurity(projectKey, u.OverrideBlank(parms("path"))) Then Return setResponseAccessDenied()
            ' The access check passes for key 0. The reset is then run with -1 as the project key.
            If projectKey = 0 Then projectKey = -1

            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", companyKey, 0, 0)
            d.AddParameter("@ProjectKey", projectKey, 0, 0)
            d.AddParameter("@Path", u.OverrideBlank(parms("path")), 0, 0)
            d.ExecNonQuery("sptWebDavSecurityResetToDefault")
            Return setResponse()
        End If
        Return response
    End Function

    Public Function archiveToggle(request As ASObject) As ASObject
        If initRequest(request) Then
            ' Archiving is checked through the checkAccess overload, so a negative key is checked
            ' as a campaign.
            If Not checkAccess(projectKey) Then Return setResponseAccessDenied()
            ' The database flag is toggled only after the store reports success, so the two stay
            ' in step.
            If wd.archiveToggle() Then
                If u.OverrideBlank(parms("projectKey"), 0, "") < 0 Then
                    ' FilesArchived flips between 0 and 1, with NULL counted as 0. A campaign key
                    ' such as -42 is negated to update CampaignKey 42.
                    d.ExecNonQuery(CommandType.Text, "UPDATE tCampaign SET FilesArchived = CASE WHEN ISNULL(FilesArchived, 0) = 0 THEN 1 ELSE 0 END WHERE CampaignKey = " & CStr(u.OverrideBlank(parms("projectKey"), 0, "") * -1), True)
                Else
                    d.ExecNonQuery(CommandType.Text, "UPDATE tProject SET FilesArchived = CASE WHEN ISNULL(FilesArchived, 0) = 0 THEN 1 ELSE 0 END WHERE ProjectKey = " & CStr(projectKey), True)
                End If
            Else
                appendError("Error changing project archive status", "row", "", "")
            End If
            Return setResponse()
        End If
        Return response
    End Function

End Class
