' Handles remote requests that list, link, upload, rename, move, copy and delete files and folders
' on a configured file server, and that read or change per-folder security and archive state. Most
' public methods start with initRequest, which copies path, folderID, server options and
' projectKey from the request parameters into fields and then builds the shared wd object through
' getWebDAV and loadServerOptions. Later steps read those fields rather than the raw parameters. A
' few methods call the base initRequest directly, so they work without the shared object or reread
' projectKey themselves. Access is checked through checkAccess, where a negative projectKey stands
' for a campaign, and folder rights through WebDAVUtils.getFolderSecurity; each method fills
' response or data and returns setResponse, or returns early.
Imports com.TheSilentGroup.Fluorine
Imports System.Web
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Converters

Namespace WJAPP.Framework.CommonObjects
''' <summary>
''' A class designed to retrieve information from a WebDAV folder and return the information in a format that can be easily displayed in Flex.
''' </summary>
Public Class FileBrowser
    Inherits GALTEVIO.Framework.RemoteObjectHandler

    ''' <summary>
    ''' Working folder from the request, set by initRequest and read by the listing, delete, move,
    ''' rename and security methods; it stays empty when a method skips initRequest.
    ''' </summary>
    Private path As String = ""
    ''' <summary>
    ''' Folder ID from the request, used with path when listing a folder and when creating a new
    ''' folder.
    ''' </summary>
    Private folderID As String = ""
    ''' <summary>
    ''' Server object built by getWebDAV at the end of each successful initRequest; it is Nothing
    ''' until then, which is why getBoxAccessCode and uploadNotify build their own local objects
    ''' instead.
    ''' </summary>
    Private wd As GALTEVIO.Framework.WebDAV
    ''' <summary>
    ''' Raw options string from the request; when it is not empty it takes precedence over stored
    ''' company settings in loadServerOptions.
    ''' </summary>
    Private webDAVServerOptions As String = ""
    Private metaDAta As ASObject
    ''' <summary>
    ''' Sign carries meaning: negative is a campaign key negated, positive a project key, and zero
    ''' means no project; checkAccess, delete, uploadComplete and archiveToggle all branch on it.
    ''' </summary>
    Private projectKey As Long

    ''' <summary>
    ''' Base validation runs first and the fields are only filled when it succeeds, so a failed
    ''' ticket leaves the previous field values and wd untouched.
    ''' </summary>
    Public Overrides Function initRequest(ByVal request As ASObject, Optional ByVal validateTicket As Boolean = True, Optional ByVal validateClientLogin As Boolean = False) As Boolean
        Dim retVal As Boolean = MyBase.initRequest(request, validateTicket, validateClientLogin)
        If retVal = True Then
            path = u.OverrideBlank(parms("path"))
            folderID = u.OverrideBlank(parms("folderID"))
            webDAVServerOptions = u.OverrideBlank(parms("webDAVServerOptions"))
            projectKey = u.OverrideBlank(parms("projectKey"), 0)
            ' Built last on purpose: getWebDAV and loadServerOptions read projectKey and
            ' webDAVServerOptions, which must already hold this request's values.
            wd = getWebDAV()
        End If
        Return retVal
    End Function

    ''' <summary>
    ''' Chooses the table by sign: projectKey -42 checks tCampaign key 42, while 42 checks tProject
    ''' key 42, and zero is also sent to tProject; the two calls differ in one flag argument.
    ''' </summary>
    Protected Overloads Function checkAccess(ByVal projectKey As Long) As Boolean
        If projectKey < 0 Then
            Return MyBase.checkAccess("tCampaign", projectKey * -1, "", True, False, False, "")
        Else
            Return MyBase.checkAccess("tProject", projectKey, "", True, False, True, "")
        End If
    End Function

    ''' <summary>
    ''' Picks the server options: a request-supplied options string always wins; otherwise the
    ''' company's stored options are read, narrowed to the project's office only when a positive
    ''' projectKey resolves to a project row.
    ''' </summary>
    Private Function loadServerOptions(Optional ByVal projectKey As Long = 0) As WebDAVServerOptions
        If webDAVServerOptions.Length > 0 Then
            Return New WebDAVServerOptions(webDAVServerOptions)
        Else
            Dim funcs As New GALTEVIO.Framework.Functions()
            Dim officeKey As Long = 0
            ' Campaign keys, zero and a project with no row all fall through with officeKey 0, so
            ' the company-level options are used.
            If projectKey > 0 Then
                Dim dr As DataRow = funcs.GetProjectRow(projectKey)
                If dr IsNot Nothing Then
                    officeKey = u.OverrideNull(dr("OfficeKey"), 0)
                End If
            End If
            Return funcs.GetWebDAVServerOptions(companyKey, officeKey)
        End If
    End Function

    Private Function getWebDAV() As GALTEVIO.Framework.WebDAV
        'This two subs do the exact same purpose with two different versions, this constructor sets a particular project number for use with the webdav object.
        'the one without it, does not attach a project number to the object, it is used when browsing a generic webDav server.
        If projectKey <> 0 Then
            ' The non-zero branch also covers negative campaign keys; projectKey is passed on to
            ' loadServerOptions, which only uses it when positive.
            Return New WebDAV(userKey, companyKey, System.Web.HttpContext.Current.Server, response, projectKey, loadServerOptions(projectKey).optionsString)
        Else
            Return New WebDAV(userKey, companyKey, System.Web.HttpContext.Current.Server, response, loadServerOptions().optionsString)
        End If
    End Function

    ''' <summary>
    ''' In admin mode the shared wd object builds both values from the request's path and IDs;
    ''' otherwise a fresh object with no response and an empty options string is used, and the
    ''' stored company options pick the branch.
    ''' </summary>
    Public Function getAttachmentURL(ByVal request As ASObject) As ASObject
        If initRequest(request) = False Then Return response
        ' Options come from the company setting only, ignoring projectKey and the request's
        ' options string; they decide which provider branch runs below.
        Dim opt As WebDAVServerOptions = f.GetWebDAVServerOptions(companyKey)
        Dim dlBy As String = u.OverrideBlank(parms("type"), "standard")
        If dlBy = "admin" Then
            response("attachmentURL") = wd.getAttachmentURL(parms("Path"), parms("FileName"), parms("FileID"))
            response("downloadLink") = wd.getDownloadLink(parms("Path"))
        Else
            ' Shadows the string field of the same name: here the request value is read as a
            ' structured object whose amazonPathPrefix, amazonBucket and amazonKey entries are
            ' used for Amazon storage.
            Dim webDAVServerOptions As ASObject = CType(parms("webDAVServerOptions"), ASObject)
            Dim webDAVObj As WebDAV = New WebDAV(userKey, companyKey, System.Web.HttpContext.Current.Server, Nothing, "")
            If (opt.isDORLEMEXAmazon Or opt.isAmazon) Then
                ' The key is the prefix, then 'attachments/', then the path: prefix 'co/' with
                ' Path 'job1/' gives 'co/attachments/job1/'; the download link is amazonKey with
                ' its ${filename} placeholder replaced by the file name.
                response("attachmentURL") = webDAVObj.getAttachmentURL(webDAVServerOptions("amazonPathPrefix") & "attachments/" & parms("Path"), u.OverrideNull(parms("FileName")), webDAVServerOptions("amazonBucket"))
                response("downloadLink") = webDAVObj.getDownloadLink(webDAVServerOptions("amazonKey").Replace("${filename}", u.OverrideNull(parms("FileName"))))
            ElseIf opt.isBox Then
                response("attachmentURL") = webDAVObj.getAttachmentURL(parms("Path"), parms("FileName"), parms("FileID"))
                ' Box download links are built from the file ID rather than from the path used by
                ' the other branches.
                response("downloadLink") = webDAVObj.getDownloadLink(parms("FileID"))
            ElseIf webDAVServerOptions Is Nothing Then
                response("attachmentURL") = webDAVObj.getAttachmentURL(parms("Path"), parms("FileName"), parms("FileID"))
                response("downloadLink") = webDAVObj.getDownloadLink(parms("Path"))
            Else
                response("attachmentURL") = webDAVObj.getAttachmentURL(parms("Path"), parms("FileName"), parms("FileID"))
                response("downloadLink") = webDAVObj.getDownloadLink(parms("Path"))
            End If
        End If
        Return setResponse()
    End Function

    ''' <summary>
    ''' Uses the shared object, so the link follows the project and server options that initRequest
    ''' set up.
    ''' </summary>
    Public Function getDownloadLink(ByVal request As ASObject) As ASObject
        If initRequest(request) = False Then Return response
        response("link") = wd.getDownloadLink(u.OverrideBlank(parms("path")))
        Return setResponse()
    End Function

    ''' <summary>
    ''' Lists the folder given by path and folderID, then copies the project, client and archive
    ''' details the shared object exposes into the response.
    ''' </summary>
    Public Function getFolder(ByVal request As ASObject) As ASObject
        If initRequest(request) = False Then Return response
        response("items") = wd.getFolderItems(path, folderID, True, False)
        response("projectNumber") = wd.projectNumber
        response("projectName") = wd.projectName
        response("clientID") = wd.clientID
        response("clientName") = wd.clientName
        response("filesArchived") = wd.filesArchived
        ' The security list is only sent when the client asks for it with returnSecurity.
        If (u.OverrideBlank(parms("returnSecurity"), False)) Then
            response("securityList") = wd.secList.rawList
        End If
        Return setResponse()
    End Function

    Public Function getFolderList(ByVal request As ASObject) As ASObject
        If initRequest(request) = False Then Return response
        ' Returns the folder list for the working path as set by initRequest.
        response("folderList") = wd.getFolderList(path)
        Return setResponse()
    End Function

    Public Function generateReviewFile(ByVal request As ASObject) As ASObject
        If initRequest(request) = False Then Return response
        ' prevResp carries state from an earlier call and seeds the GenerateReviewResponse handed
        ' to the generator, so generation can move through its GENERATE_STEP stages across calls.
        Dim prevResp As ASObject = parms("prevResp")
        Dim resp As New GALTEVIO.Framework.GenerateReviewResponse(prevResp)
        ' Skipping image generation also changes the failure test below, which only treats an
        ' empty file string as a failure while images are being generated.
        If u.OverrideBlank(parms("skipGenerateImages"), False) Then wd.generateImages = False
        ' File-history processing is turned off for Box only around the generateReviewFile call
        ' and set back to True right after it.
        If wd.serverOptions.isBox Then wd.processFileHistory = False
        Dim generateReviewFileResponse As GALTEVIO.Framework.GenerateReviewResponse
        generateReviewFileResponse = wd.generateReviewFile(u.OverrideBlank(parms("reviewDeliverableKey"), 0), u.OverrideBlank(parms("reviewRoundKey"), 0), path, u.OverrideBlank(parms("isURL"), False), u.OverrideBlank(parms("reviewRoundFileKey"), 0), resp)
        If wd.serverOptions.isBox Then wd.processFileHistory = True
        Dim sRet As String = generateReviewFileResponse.fileString
        ' Fails when the generator returns an error string, or when it reached FINISHED with an
        ' empty file string while generating images; an error string takes precedence in the
        ' message.
        If (generateReviewFileResponse.nextStep = GALTEVIO.Framework.WebDAVReview.GENERATE_STEP.FINISHED And sRet.Length = 0 And wd.generateImages) Or generateReviewFileResponse.errorString.Length > 0 Then
            If generateReviewFileResponse.errorString.Length > 0 Then
                appendError("Error generating review file. " + vbCrLf + generateReviewFileResponse.errorString)
            Else
                ' No error text was returned, so the fixed code is sent instead.
                appendError("-1")
            End If
        Else
            ' These options come from the request string, not from the shared object, so the
            ' server-type test depends on what the client sent.
            Dim opt As New WebDAVServerOptions(CStr(parms("webDAVServerOptions")))
            ' Page count is stored when that server type matches, the request-side nextStep is
            ' GET_FILE, or the path is non-empty with no '.pdf' in it: 'a/b.docx' qualifies on its
            ' own, 'a/b.pdf' does not.
            If opt.isDORLEMEX Or resp.nextStep = WebDAVReview.GENERATE_STEP.GET_FILE Or (u.OverrideBlank(parms("path")).Contains(".pdf") = False And u.OverrideBlank(parms("path")).Length > 0) Then
                If generateReviewFileResponse.pageCount > 0 Then
                    Dim reviewRoundFileKey As Long
                    ' Either prevResp or the request can supply the review round file key; the
                    ' page count update only runs if one of them is positive.
                    If Not prevResp Is Nothing Then
                        reviewRoundFileKey = prevResp("reviewRoundFileKey")
                    End If
                    If (reviewRoundFileKey > 0 Or u.OverrideBlank(parms("reviewRoundFileKey"), 0) > 0) Then
                        d.RemoveParameters()
                        d.AddParameter("ReviewRoundFileKey", u.OverrideBlank(parms("reviewRoundFileKey"), reviewRoundFileKey))
                        d.AddParameter("PageCount", generateReviewFileResponse.pageCount)
                        d.ExecNonQuery("sptReviewRoundFileUpdatePageCount")
                    End If
                End If
            End If
            ' The file string and the full generation state are both returned, the state as an
            ' ASObject through toASObject.
            response("files") = sRet
            response("genResp") = generateReviewFileResponse.toASObject
        End If
        Return setResponse()
    End Function

    ''' <summary>
    ''' Only the base initRequest runs here, so the shared wd field is not built; a local Box object
    ''' is made from the request's serverOptions, with the stored options string as the fallback.
    ''' </summary>
    Public Function getBoxAccessCode(ByVal request As ASObject) As ASObject
        If MyBase.initRequest(request) = False Then Return response
        ' With the fields left unset, loadServerOptions finds no request options string and no
        ' project, so the fallback is the company's stored options with officeKey 0.
        Dim serverOptions As New WebDAVServerOptions(u.OverrideBlank(parms("serverOptions"), loadServerOptions().optionsString))

        Dim webDAVObj As BoxWebDav = New BoxWebDav(userKey, companyKey, System.Web.HttpContext.Current.Server, serverOptions, Nothing)

        response("accessCode") = webDAVObj.getCurrentAccessCode(u.OverrideBlank(parms("accessCode")))

        Dim fileName As String = u.OverrideBlank(parms("fileName"))
        Dim projectKey As Long = u.OverrideBlank(parms("projectKey"), 0)
        ' The deleted-file check only runs for a positive project key and a non-empty file name;
        ' otherwise just the access code is returned.
        If projectKey > 0 And fileName.Length > 0 Then
            Dim folderID As String = u.OverrideBlank(parms("folderID"))
            Dim projectPath As String = u.OverrideBlank(parms("projectPath")).ToLower()
            ' This local wd is a project settings object that shadows the field; its project
            ' number, name, client and archive entries feed the project-bound Box object, and its
            ' projectPath is the root to strip.
            Dim wd As ASObject = WebDAVUtils.initWebdav(companyKey, userKey, projectKey)
            Dim bw As BoxWebDav = New BoxWebDav(userKey, companyKey, System.Web.HttpContext.Current.Server, response, projectKey, serverOptions, u.OverrideBlank(wd("projectNumber")), u.OverrideBlank(wd("projectName")), u.OverrideBlank(wd("clientID")), u.OverrideBlank(wd("clientName")), CType(u.OverrideBlank(wd("projectFilesArchived")), Short))
            Dim wdProjectPath As String = u.OverrideBlank(wd("projectPath")).ToLower()
            ' Both paths are lower-cased before comparing; the relative path is what remains after
            ' the project root, so root '/proj/12' and '/proj/12/art' give '/art'.
            If projectPath.StartsWith(wdProjectPath) Then
                Dim relativePath As String
                If projectPath.Length < wdProjectPath.Length Then
                    relativePath = projectPath
                Else
                    relativePath = projectPath.Substring(wdProjectPath.Length)
                End If
                Dim security As WebDAVSecurityItem = WebDAVUtils.getFolderSecurity(companyKey, userKey, projectKey, relativePath)
                If security.updateFile = False Then 'Box blows up when you download a file that's been deleted (400 bad request), this is the only way to tell
                    ' Lists the folder by ID and denies access if it holds a resource whose name
                    ' matches the file name, compared without case.
                    Dim items As Array = bw.getFolderItems(bw.formatPath("", folderID), True, False)
                    For Each item As ASObject In items
                        If item("Type") = "resource" Then
                            If u.OverrideBlank(item("Name")).ToLower() = fileName.ToLower() Then
                                Return setResponseAccessDenied()
                            End If
                        End If
                    Next
                End If
            End If
        End If

        Return setResponse()
    End Function

    Public Function uploadComplete(ByVal request As ASObject) As ASObject
        If initRequest(request) = False Then Return response
        ' These locals shadow the fields; projectKey in particular is reread so it can be negated
        ' below without changing the field.
        Dim path As String = u.OverrideBlank(parms("path"))
        Dim comments As String = u.OverrideBlank(parms("comments"))
        Dim description As String = u.OverrideBlank(parms("description"))
        Dim projectKey As Long = u.OverrideBlank(parms("projectKey"), 0)
        ' Called without a project key, so unless the request carries an options string the
        ' company options are read with officeKey 0.
        Dim serverOptions As WebDAVServerOptions = loadServerOptions()
        ' A positive key flagged as a campaign is negated so the stored procedures and logging
        ' below see the campaign sign rule, e.g. 15 becomes -15.
        If u.OverrideBlank(parms("campaign"), False) And projectKey > 0 Then projectKey *= -1

        'put togase comma delimited list of email addresses
        Dim emailToStr As String = String.Empty
        If parms("emailToList") IsNot Nothing Then
            If parms("emailToList").Length > 0 Then
                For Each cUser As Object In CType(parms("emailToList"), Array)
                    If u.OverrideBlank(cUser("Email")).Length > 0 Then
                        ' Each user with an email adds 'email (name), '; two users give 'E1 (U1),
                        ' E2 (U2), ' and the trim below drops the final comma and space.
                        emailToStr += cUser("Email") + " (" + cUser("UserName") + "), "
                    End If
                Next
                'remove the last comma
                If emailToStr.Length >= 2 Then
                    emailToStr = emailToStr.Substring(0, emailToStr.Length - 2)
                End If
            End If
        End If


        ' Each uploaded file is renamed on the server if needed, looked up for an existing file
        ' key, recorded through sptWebDavFileUpdate and then logged.
        For Each p As ASObject In parms("uploadedFiles")
            Dim relativePath As String = ""
            Dim fileName As String = WebDAV.safeFileName(u.OverrideBlank(p("name")), serverOptions)
            ' When safe names are on and sanitising changed the name, the stored file is renamed
            ' first, so the database row written below matches the name on the server.
            If serverOptions.useSafeFileName And u.OverrideBlank(p("name")) <> fileName Then
                ' The original name is URL-encoded and appended to the folder path to address the
                ' file as uploaded.
                wd.renameFile(wd.pathEndsWith(path, False) + HttpUtility.UrlEncode(u.OverrideBlank(p("name"))), parms("itemID"), fileName, True)
            End If
            d.RemoveParameters()
            d.AddParameter("@ProjectKey", projectKey)
            d.AddParameter("@Path", path)
            d.AddParameter("@FileName", fileName)
            ' An existing row for this project, path and name supplies its FileKey; with no row
            ' the key stays empty and is passed as a database value.
            Dim dv As DataView = d.ExecuteDataView("sptWebDavFileGet")
            If dv.Count > 0 Then
                relativePath = u.OverrideNull(dv(0).Item("FileKey"))
            End If

            d.RemoveParameters()
            d.AddParameter("@FileKey", u.DBValue(relativePath))
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@ProjectKey", projectKey)
            d.AddParameter("@Path", path)
            d.AddParameter("@FileName", fileName)
            d.AddParameter("@ModifiedBy", userKey)
            d.AddParameter("@FileSize", u.OverrideBlank(p("FileSize"), 0))
            d.AddParameter("@Comments", comments)
            d.AddParameter("@Description", u.DBValue(description))
            d.AddParameter("@Action", u.OverrideBlank(parms("Action"), -1))
            d.AddParameter("@EmailedTo", u.DBValue(emailToStr))
            d.ExecNonQuery("sptWebDavFileUpdate")

            ' Positive projects with an Action below 99 log against the project; every other case
            ' logs with project 0 and the negated key last, so campaign -15 logs as 15.
            If projectKey > 0 And u.OverrideBlank(parms("Action"), -1) < 99 Then
                f.LogEvent(companyKey, userKey, "WebDav", 0, "File Uploaded", projectKey, fileName + " was added ", fileName)
            Else
                f.LogEvent(companyKey, userKey, "WebDav", 0, "File Uploaded", 0, fileName + " was added ", fileName, "", projectKey * -1)
            End If
        Next
        Return setResponse()
    End Function

    Public Function uploadNotify(ByVal request As ASObject) As ASObject
        Try
            ' Only the base initRequest runs; a local WebDAV object is built from the request's
            ' projectKey and serverOptions string, so the fields set by initRequest are not used
            ' here.
            If MyBase.initRequest(request) = False Then Return response
            Dim exceptionString As String = String.Empty
            Dim serialized As String = String.Empty
            Dim security As String = u.getEncryptedAuthToken(userKey, companyKey, 1)
            Dim url As String = String.Empty
            Dim path As String = u.OverrideBlank(parms("uploadPath"))
            Dim projectPath As String = u.OverrideBlank(parms("projectPath"))
            Dim description As String = u.OverrideBlank(parms("description"))
            Dim comments As String = u.OverrideBlank(parms("comments"))
            Dim wd As New WebDAV(userKey, companyKey, System.Web.HttpContext.Current.Server, response, u.OverrideBlank(parms("projectKey"), 0), u.OverrideBlank(parms("serverOptions")))
            Dim folderIDs As Hashtable = Nothing
            Dim emailOnly As Boolean = CType(u.OverrideNull(parms("emailOnly"), False), Boolean)
            If wd.serverOptions.isBox Then
                'since we are not using the webdav makeshift here we need to get the relative path
                Dim rPath As String = wd.getRelativePath(path)
                ' The folder is listed once and a lower-cased name-to-ID map is built from its
                ' resources, keeping the first ID for duplicate names; it is only consulted in the
                ' DORLEMEX case below.
                Dim uploadedItems As Array = wd.getFolderItems(rPath, "", False, True)
                folderIDs = New Hashtable()
                For Each uploadedItem As ASObject In uploadedItems
                    If u.OverrideBlank(uploadedItem("Type")) = "resource" Then
                        Dim fileName As String = u.OverrideBlank(uploadedItem("Name")).ToLower()
                        If Not folderIDs.Contains(fileName) Then
                            folderIDs.Add(fileName, u.OverrideBlank(uploadedItem("ID")))
                        End If
                    End If
                Next
            End If


            Dim newObject As New ASObject
            Dim fileWithPath As New ArrayList
            Dim json As New WJsonSerializer()
            For Each file As ASObject In CType(parms("uploadedFiles"), Array)
                ' Every name field is rewritten with the sanitised name so the links and the email
                ' show the names stored on the server.
                If wd.serverOptions.useSafeFileName Then
                    file("Src") = u.OverrideBlank(file("Src")).ToString().Replace(file("name"), WebDAV.safeFileName(file("name"), wd.serverOptions))
                    file("formattedName") = u.OverrideBlank(file("formattedName")).ToString().Replace(file("formattedName"), WebDAV.safeFileName(file("formattedName"), wd.serverOptions))
                    file("shortName") = u.OverrideBlank(file("shortName")).ToString().Replace(file("shortName"), WebDAV.safeFileName(file("shortName"), wd.serverOptions))
                    file("FileName") = u.OverrideBlank(file("FileName")).ToString().Replace(file("name"), WebDAV.safeFileName(file("name"), wd.serverOptions))
                    ' name is changed last because the Src and FileName replacements above search
                    ' for the original name.
                    file("name") = u.OverrideBlank(file("name")).ToString().Replace(file("name"), WebDAV.safeFileName(file("name"), wd.serverOptions))
                End If
                Select Case wd.serverOptions.type
                    Case WebDAV.ServerType.DORLEMEX
                        ' The map is only filled when the Box listing ran; files not found in it
                        ' get no url entry.
                        If folderIDs IsNot Nothing Then
                            If folderIDs.Contains(u.OverrideBlank(file("name")).ToLower()) Then
                                Dim ID As String = folderIDs(u.OverrideBlank(file("name")).ToLower())
                                url = wd.getDownloadLink(ID)
                                file("url") = url
                            End If
                        End If
                    ' Wasabi and any type valued at or above S3Compatible build an object key from
                    ' the project path, the upload folder and the file name, removing a leading
                    ' slash at each stage before requesting the link.
                    Case WebDAV.ServerType.Wasabi, Is >= WebDAV.ServerType.S3Compatible
                        Dim cPath As String = String.Empty
                        If path.StartsWith("/") And path.Length > 0 Then
                            path = path.Substring(1)
                        End If
                        If path = "" Then
                            cPath = u.OverrideBlank(file("name"))
                        Else
                            cPath = u.EndsWith(path, "/") + u.OverrideBlank(file("name"))
                        End If
                        If cPath.StartsWith("/") Then
                            cPath = cPath.Substring(1)
                        End If
                        cPath = u.EndsWith(projectPath, "/") + cPath
                        If cPath.StartsWith("/") Then
                            cPath = cPath.Substring(1)
                        End If
                        url = wd.getDownloadLink(cPath, True)
                        file("url") = url
                    Case WebDAV.ServerType.SharePoint
                        ' The client's Src becomes the file url, while the local url is the
                        ' relative path with '+' turned into '%20' and one leading slash removed.
                        file("url") = file("Src")
                        url = u.EndsWith(path, "/") + WebDAV.safeFileName(file("name"), wd.serverOptions).Replace("+", "%20")
                        If url.StartsWith("/") Then
                            url = url.Substring(1)
                        End If
                    Case Else
                        file("url") = file("Src")
                        url = u.EndsWith(path, "/") + WebDAV.safeFileName(file("name"), wd.serverOptions).Replace("+", "%20")
                        If url.StartsWith("/") Then
                            url = url.Substring(1)
                        End If
                End Select
                ' Box and Amazon types replace url with the request path or upload folder plus the
                ' file name, again with one leading slash removed.
                If wd.serverOptions.isBox Then
                    url = file("name")
                    file("name") = file("name")
                    file("shortName") = file("shortName")
                    file("FileName") = file("FileName")
                    file("formattedName") = file("formattedName")
                    url = u.EndsWith(parms("path"), "/") + url
                    If url.StartsWith("/") Then
                        url = url.Substring(1)
                    End If
                ElseIf wd.serverOptions.isAmazon Or wd.serverOptions.isDORLEMEXAmazon Then
                    url = u.EndsWith(parms("uploadPath"), "/") + file("name")
                    If url.StartsWith("/") Then
                        url = url.Substring(1)
                    End If
                End If
                Dim newObj As New ASObject
                Dim files As New ArrayList
                Dim fileAndPath As New ArrayList
                Dim subItem As New ASObject
                Dim subItem2 As New ASObject

                ' newObj describes one file, its relative url and folders; it is serialised into
                ' the io parameter of the second review link.
                subItem("Name") = file("name")
                subItem2("name") = url
                files.Add(subItem)
                fileAndPath.Add(subItem2)
                newObj("files") = files
                newObj("path") = parms("path")
                newObj("folder") = parms("uploadPath")
                newObj("fileWithPath") = fileAndPath

                ' Two review links are built per file: one through launch.aspx carrying the
                ' project key and url, and one through a separate route carrying newObj.
                Dim sendForReviewLink As String = u.BuildLink(u.EndsWith(u.GetAppSetting("PublicSiteAddress"), "/") + "launch.aspx", "actionid=arRoundEdit&actionkey=0&initobjectparms=ProjectKey~filePath&initobjectvals=" & parms("projectKey") & "~" & url, False)
                Dim sendForReviewLinkPlatinum As String
                ' A DEVELOPMENT install points the second link at the local host instead of the
                ' public site address.
                If u.GetAppSetting("InstallLocation").ToUpper() = "DEVELOPMENT" Then
                    sendForReviewLinkPlatinum = u.BuildLink("http://localhost/wjapp/", "aid=projects.deliverables.review&k=" & parms("projectKey") & "&io=" & json.SerializeASObject(newObj, "yyyy'-'MM'-'dd'T'HH':'mm':'ss"), False)
                Else
                    sendForReviewLinkPlatinum = u.BuildLink(u.EndsWith(u.GetAppSetting("PublicSiteAddress"), "/") + "platinum/", "aid=projects.deliverables.review&k=" & parms("projectKey") & "&io=" & json.SerializeASObject(newObj, "yyyy'-'MM'-'dd'T'HH':'mm':'ss"), False)
                End If
                ' The file object, now holding its path and both links, goes into the list mailed
                ' to every recipient.
                file.Add("filePath", url)
                file.Add("sendForReviewLink", sendForReviewLink)
                file.Add("sendForReviewLinkPlatinum", sendForReviewLinkPlatinum)
                fileWithPath.Add(file)

            Next

            Dim mail As New EmailV2(companyKey, userKey)
            ' One mail per recipient, so canAddReview follows each user's approveadd right; the
            ' mail is only addressed and sent when processEmailPage returns a positive value.
            For Each User As Object In CType(parms("emailToList"), Array)
                Dim canAddReview As Boolean = f.GetUserRight(User("UserKey"), "approveadd")
                Dim emailSendObj As New ASObject
                With mail
                    ' A failure for one recipient is recorded on the response and the loop goes on
                    ' to the next recipient.
                    Try
                        .clearAll()
                        emailSendObj("files") = fileWithPath
                        emailSendObj("description") = u.OverrideBlank(parms("description"), "")
                        emailSendObj("comments") = comments
                        emailSendObj("canAddReview") = canAddReview
                        emailSendObj("projectNumber") = u.OverrideBlank(parms("projectNumber"))
                        emailSendObj("emailToList") = parms("emailToList")
                        .subject = u.OverrideBlank(parms("emailSubject"), u.OverrideBlank(parms("description")))
                        .from = userEmail
                        If .processEmailPage(EmailV2.EmailType.FileUpload, u.OverrideNull(parms("projectKey"), 0), Nothing, False, emailSendObj) > 0 Then
                            .addTo(User("Email"))
                            .sendMail("", "", 0, "", 0, True)
                        End If
                    Catch ex As Exception
                        Dim err As String = "There was an error generating the body of this email. In order to clear up this error, please send this message and the URL below to support@evrebex.com<br><br>"
                        err += "<br><br>  Message:  " + u.Encrypt(ex.Message)
                        err += "<br><br>  Stack Trace:  " + u.Encrypt(ex.StackTrace)
                        err += "<br><br> Serialized Email: " + u.Encrypt(json.SerializeASObject(newObject, "yyyy'-'MM'-'dd'T'HH':'mm':'ss"))
                        serialized = err
                        appendError(err)
                    End Try
                End With
            Next
        Catch ex As Exception
            appendError(ex.Message + "( " + u.Encrypt(ex.StackTrace) + " )")
        End Try
        Return setResponse()
    End Function

    ''' <summary>
    ''' Deletes a file or folder from the WebDAV server.
    ''' </summary>
    ''' <param name="request">Required parameters: 
    '''   WebDAV string: WebDAV login string from the current browser 
    '''   companyKey integer: key from tCompany of the calling company 
    '''   userKey integer: key from tUser of the calling user 
    '''   ticket string: value of the authentication ticket 
    '''   itemID string: full ID of the item to be deleted 
    '''   itemType string: type (folder or object) of the item to be deleted 
    ''' </param>
    ''' <returns>ASObject; no values returned</returns>
    Public Function delete(ByVal request As ASObject) As ASObject
        ' Passes True for both flags, so client login is validated as well as the ticket.
        If initRequest(request, True, True) = False Then Return response

        Dim opt As WebDAVSecurityItem
        ' With a project or campaign, base access is checked and rights come from folder security
        ' at path; without one a WebDAVSecurityItem built with True is used.
        If projectKey <> 0 Then
            If checkAccess(projectKey) = False Then Return setResponseAccessDenied()
            opt = WebDAVUtils.getFolderSecurity(companyKey, userKey, projectKey, path)
        Else
            opt = New WebDAVSecurityItem(True)
        End If
        Dim itemID As String = u.OverrideBlank(parms("itemID"))
        Dim funcs As New GALTEVIO.Framework.Functions
        If u.OverrideBlank(parms("itemType")) = "folder" Then
            ' Folder deletes need a project or campaign; the fixed error code is returned without
            ' going through setResponse.
            If projectKey = 0 Then
                appendError("-2")
                Return response
            End If
            If opt.deleteFolder = False Then Return setResponseAccessDenied()
            'TFS 964
            If wd.deleteFolder(wd.pathEndsWith(path, False) + u.OverrideBlank(parms("itemName")), itemID) Then 'Moved up from below for Box support
                deleteSecurityPath(wd.projectKey, wd.pathEndsWith(path, False) + u.OverrideBlank(parms("itemName")))
                funcs.LogEvent(userKey, "WebDav", 0, "Folder Deleted", wd.projectKey, "On project: " + wd.projectNumber + ", folder " + wd.pathEndsWith(path, False) + u.OverrideBlank(parms("itemName")) + " was deleted")
            End If
        Else
            'TFS 1496
            Dim searchResultItemPath = u.OverrideBlank(parms("searchResultItemPath"))
            Dim searchResultItemID = u.OverrideBlank(parms("searchResultItemID"))
            ' Items found through search are checked at their own location, and the result
            ' replaces the rights read for the current folder.
            If searchResultItemPath.Length > 0 Or searchResultItemID.Length > 0 Then opt = GALTEVIO.Framework.FileBrowser.searchResultSecurity(wd, companyKey, userKey, projectKey, searchResultItemPath, opt)
            If opt.deleteFile = False Then Return setResponseAccessDenied()
            If searchResultItemPath.Length > 0 Or searchResultItemID.Length > 0 Then
                ' Search items are addressed from the server URL plus their path instead of the
                ' working folder plus itemName.
                If wd.deleteFile(wd.pathEndsWith(wd.webDAVServerURL, False) + searchResultItemPath, searchResultItemID, False) Then
                    ' Projects log against their key; campaigns log with project 0 and the negated
                    ' key, as in uploadComplete.
                    If projectKey > 0 Then
                        funcs.LogEvent(userKey, "WebDav", 0, "File Deleted", wd.projectKey, "On project " + wd.projectNumber + ", file " + wd.pathEndsWith(wd.webDAVServerURL, False) + searchResultItemPath + " was deleted")
                    Else
                        funcs.LogEvent(userKey, "WebDav", 0, "File Deleted", 0, "On campaign " + wd.projectNumber + ", file " + wd.pathEndsWith(wd.webDAVServerURL, False) + searchResultItemPath + " was deleted", "", "", projectKey * -1)
                    End If
                End If
            Else
                If wd.deleteFile(wd.pathEndsWith(path, False) + u.OverrideBlank(parms("itemName")), itemID) Then
                    If projectKey > 0 Then
                        funcs.LogEvent(userKey, "WebDav", 0, "File Deleted", wd.projectKey, "On project " + wd.projectNumber + ", file " + wd.pathEndsWith(path, False) + u.OverrideBlank(parms("itemName")) + " was deleted")
                    Else
                        funcs.LogEvent(userKey, "WebDav", 0, "File Deleted", 0, "On campaign " + wd.projectNumber + ", file " + wd.pathEndsWith(path, False) + u.OverrideBlank(parms("itemName")) + " was deleted", u.OverrideBlank(parms("itemName")), "", projectKey * -1)
                    End If
                End If
            End If
        End If
        Return setResponse()
    End Function

    ''' <summary>
    ''' Moves or copies a file or folder to a new location on the WebDAV server.
    ''' </summary>
    ''' <param name="request">Required parameters:
    '''   WebDAV string: WebDAV login string from the current browser
    '''   companyKey integer: key from tCompany of the calling company
    '''   userKey integer: key from tUser of the calling user
    '''   ticket string: value of the authentication ticket
    '''   itemName string: name of the item to be moved or copied
    '''   itemID string: full WebDAV id of the item to be moved or copied
    '''   newPath string: WebDAV path of the destination folder
    '''   newFolderID stirng: full WebDAV id of the destination folder
    '''   moveOrCopy string: specified "move" or "copy"
    '''   overwrite integer: how to handle existing items in destination folder 
    ''' </param>
    ''' <returns>ASObject; no values returned</returns>
    Public Function move(ByVal request As ASObject) As ASObject
        If initRequest(request) = False Then Return response
        Dim itemName As String = u.OverrideBlank(parms("itemName"))
        Dim itemID As String = u.OverrideBlank(parms("itemID"))
        Dim newPath As String = u.OverrideBlank(parms("newPath"))
        Dim newFolderID As String = u.OverrideBlank(parms("newFolderID"))
        ' Defaults to move, and any value other than 'copy' is handled as a move.
        Dim moveOrCopy As String = u.OverrideBlank(parms("moveOrCopy"), "move")
        ' overwrite arrives as an integer, 0 when absent, and is cast straight to OverwriteOption.
        Dim overwrite As WebDAV.OverwriteOption = CType(CInt(u.OverrideBlank(parms("overwrite"), 0)), WebDAV.OverwriteOption)
        Dim opt As WebDAVSecurityItem
        Dim srcOpt As WebDAVSecurityItem
        If projectKey <> 0 Then
            If checkAccess(projectKey) = False Then Return setResponseAccessDenied()
            ' Destination rights come from newPath and source rights from path; adding at the
            ' destination is required for both copy and move, while renaming or moving at the
            ' source is only checked for moves.
            opt = WebDAVUtils.getFolderSecurity(companyKey, userKey, projectKey, newPath)
            srcOpt = WebDAVUtils.getFolderSecurity(companyKey, userKey, projectKey, path)
        Else
            opt = New WebDAVSecurityItem(True)
            srcOpt = New WebDAVSecurityItem(True)
        End If
        Try
            If u.OverrideBlank(parms("itemType")) = "folder" Then
                If opt.addFolder = False Then Return setResponseAccessDenied()
                If moveOrCopy <> "copy" And srcOpt.renameMoveFolder = False Then Return setResponseAccessDenied()
                If moveOrCopy = "copy" Then
                    wd.copyFolder(wd.pathEndsWith(path, False) + itemName, itemID, itemName, newPath, newFolderID, overwrite, False, True)
                Else
                    wd.moveFolder(wd.pathEndsWith(path, False) + itemName, itemID, itemName, newPath, newFolderID, overwrite, True) 'TFS 869
                End If
            Else
                ' Search results recheck source rights at the item's own path before the checks
                ' below use srcOpt.
                If u.OverrideBlank(parms("searchResultItemPath")).Length > 0 Or u.OverrideBlank(parms("searchResultItemID")).Length > 0 Then srcOpt = GALTEVIO.Framework.FileBrowser.searchResultSecurity(wd, companyKey, userKey, projectKey, u.OverrideBlank(parms("searchResultItemPath")), srcOpt)
                If opt.addFile = False Then Return setResponseAccessDenied()
                If moveOrCopy <> "copy" And srcOpt.renameMoveFile = False Then Return setResponseAccessDenied()
                'TFS 1496
                Dim searchResultItemPath = u.OverrideBlank(parms("searchResultItemPath"))
                Dim searchResultItemID = u.OverrideBlank(parms("searchResultItemID"))
                If searchResultItemPath.Length > 0 Or searchResultItemID.Length > 0 Then
                    If moveOrCopy = "copy" Then
                        ' Search items are addressed from the server URL and their destination
                        ' goes through setPath; ordinary items pass the folder path and ID with
                        ' newPath unchanged.
                        wd.copyFile(wd.pathEndsWith(wd.webDAVServerURL, False) + searchResultItemPath, searchResultItemID, itemName, wd.setPath(newPath), newFolderID, overwrite, False)
                    Else
                        wd.moveFile(wd.pathEndsWith(wd.webDAVServerURL, False) + searchResultItemPath, searchResultItemID, itemName, wd.setPath(newPath), newFolderID, overwrite, False)
                    End If
                Else
                    If moveOrCopy = "copy" Then
                        wd.copyFile(wd.pathEndsWith(path, False), itemID, itemName, newPath, newFolderID, overwrite, True)
                    Else
                        wd.moveFile(wd.pathEndsWith(path, False), itemID, itemName, newPath, newFolderID, overwrite, True)
                    End If
                End If
            End If
        Catch ex As Exception
            ' A clash reported as 'Item already exists' is returned as a message rather than an
            ' error; every other failure becomes a fixed error code.
            If ex.Message = "Item already exists" Then
                response("message") = ex.Message
            Else
                appendError("-3")
            End If
        End Try
        Return setResponse()
    End Function
    Public Function getFullSecurityList(ByVal request As ASObject) As ASObject
        ' Only the base initRequest runs, so projectKey is read here and the path field keeps
        ' whatever value it already had on this instance.
        If MyBase.initRequest(request) = False Then Return response
        projectKey = u.OverrideBlank(parms("projectKey"), 0)
        If checkAccess(projectKey) = False Then Return setResponseAccessDenied()
        Dim opt As WebDAVSecurityItem = WebDAVUtils.getFolderSecurity(companyKey, userKey, projectKey, path)
        ' Only users allowed to change folder security may read the full list for the project.
        If (opt.modifyFolderSecurity = False) Then Return setResponseAccessDenied()
        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@ProjectKey", projectKey)
        addTable(d.ExecuteDataTable("sptWebDavSecurityGetList"))
        Return setResponse()
    End Function
    ''' <summary>
    ''' Creates a new folder on the WebDAV server.
    ''' </summary>
    ''' <param name="request">Required parameters:
    '''   WebDAV string: WebDAV login string from the current browser
    '''   companyKey integer: key from tCompany of the calling company
    '''   userKey integer: key from tUser of the calling user
    '''   ticket string: value of the authentication ticket
    '''   path string: path to the active folder (local)
    '''   folderName string: desired name of the new folder
    '''   folderID string: full WebDAV ID of the active folder 
    ''' </param>
    ''' <returns>ASObject; no values returned</returns>
    Public Function newFolder(ByVal request As ASObject) As ASObject
        If initRequest(request, True, True) = False Then Return response
        ' Same sign rule as checkAccess, but calls the base overload with only the table and key.
        If projectKey < 0 Then
            If Not MyBase.checkAccess("tCampaign", projectKey * -1) Then Return setResponseAccessDenied()
        Else
            If Not MyBase.checkAccess("tProject", projectKey) Then Return setResponseAccessDenied() 'TFS 2278
        End If
        Dim opt As WebDAVSecurityItem = WebDAVUtils.getFolderSecurity(companyKey, userKey, projectKey, path)
        If opt.addFolder = False Then Return setResponseAccessDenied()
        ' The name is made safe for the server options in effect and trimmed before the folder is
        ' created; the log records the name as the client sent it.
        wd.newFolder(path, WebDAV.safeFileName(u.OverrideBlank(parms("folderName")), loadServerOptions).Trim(), folderID)
        Dim funcs As New GALTEVIO.Framework.Functions
        funcs.LogEvent(userKey, "WebDav", 0, "Folder Created", wd.projectKey, "Folder name: " + u.OverrideBlank(parms("folderName")))
        Return setResponse()
    End Function
    ''' <summary>
    ''' Each entry is replayed through rename with its own request built from the entry's fields, so
    ''' each gets its own initRequest and security checks.
    ''' </summary>
    Public Function renameAttachments(ByVal request As ASObject) As ASObject
        If initRequest(request, True, True) = False Then Return response
        Dim toPass As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
        Dim files As Array = CType(parms("files"), Array)
        For Each item As ASObject In files
            With toPass
                .clearParams()
                .addParam("itemType", item.Item("itemType"))
                .addParam("path", item.Item("path"))
                .addParam("itemName", item.Item("itemName"))
                .addParam("newName", item.Item("newName"))
                .addParam("relativePath", item.Item("relativePath"))
                .addParam("attachmentKey", item.Item("attachmentKey"))
                .addParam("entityKey", item.Item("entityKey"))
            End With
            ' A fresh instance keeps this instance's fields intact, since rename's initRequest
            ' overwrites path, projectKey and wd.
            Dim fb As New FileBrowser
            Dim resp As ASObject = fb.rename(toPass)
        Next
        Return setResponse()
    End Function
    Public Function rename(ByVal request As ASObject) As ASObject
        If initRequest(request, True, True) = False Then Return response
        Dim opt As WebDAVSecurityItem
        If projectKey <> 0 Then
            If checkAccess(projectKey) = False Then Return setResponseAccessDenied()
            opt = WebDAVUtils.getFolderSecurity(companyKey, userKey, projectKey, path)
        Else
            opt = New WebDAVSecurityItem(True)
        End If
        Dim ItemId As String = u.OverrideBlank(parms("itemID"))
        Dim FolderId As String = u.OverrideBlank(parms("folderID"))
        ' relativePath defaults to True; when it is false the rename is treated as an attachment
        ' and the attachment entity is updated afterwards.
        Dim pRelativePath As Boolean = u.OverrideBlank(parms("relativePath"), True)
        Dim funcs As New GALTEVIO.Framework.Functions
        Dim serverOptions As WebDAVServerOptions = loadServerOptions()
        Dim newName As String = ""
        If u.OverrideBlank(parms("itemType")) = "folder" Then
            If opt.renameMoveFolder = False Then Return setResponseAccessDenied()
            newName = WebDAV.safeFileName(u.OverrideBlank(parms("newName")), serverOptions)
            wd.renameFolder(wd.pathEndsWith(path, False) + u.OverrideBlank(parms("itemName")), FolderId, newName, pRelativePath, False)
            funcs.LogEvent(userKey, "WebDav", 0, "Folder Renamed", wd.projectKey, "Renamed from " + u.OverrideBlank(parms("itemName")) + " to " + u.OverrideBlank(parms("newName")))
        Else
            If opt.renameMoveFile = False Then Return setResponseAccessDenied()
            Dim searchResultItemPath = u.OverrideBlank(parms("searchResultItemPath"))
            Dim searchResultItemID = u.OverrideBlank(parms("searchResultItemID"))
            ' Search results must also allow renaming or moving at their own path, on top of the
            ' folder check above.
            If (searchResultItemPath.Length > 0 Or searchResultItemID.Length > 0) AndAlso Not GALTEVIO.Framework.FileBrowser.searchResultSecurity(wd, companyKey, userKey, projectKey, searchResultItemPath, opt).renameMoveFile Then Return setResponseAccessDenied()
            newName = WebDAV.safeFileName(u.OverrideBlank(parms("newName")), serverOptions)
            If searchResultItemPath.Length > 0 Or searchResultItemID.Length > 0 Then
                wd.renameFile(wd.pathEndsWith(wd.webDAVServerURL, False) + searchResultItemPath, searchResultItemID, newName, False)
                funcs.LogEvent(userKey, "WebDav", 0, "File Renamed", wd.projectKey, "Renamed from " + u.OverrideBlank(parms("itemName")) + " to " + u.OverrideBlank(parms("newName")))
            Else
                wd.renameFile(wd.pathEndsWith(path, False) + u.OverrideBlank(parms("itemName")), ItemId, newName, True)
                funcs.LogEvent(userKey, "WebDav", 0, "File Renamed", wd.projectKey, "Renamed from " + u.OverrideBlank(parms("itemName")) + " to " + u.OverrideBlank(parms("newName")))
            End If
        End If
        ' The attachment entity is given the requested name, while data returns the sanitised
        ' name.
        If Not pRelativePath Then funcs.UpdateAttachmentEntity(parms("attachmentKey"), parms("entityKey"), parms("newName"))
        data("newName") = newName
        Return setResponse()
    End Function

    ''' <summary>
    ''' Builds a request with the given server options and folder name and runs getFolder on a fresh
    ''' instance.
    ''' </summary>
    Public Shared Function verifyAttachmentFileName(ByVal companyKey As Long, ByVal userKey As Long, ByVal folderName As String, ByVal opt As WebDAVServerOptions) As String
        Dim req As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
        With req
            .clearParams()
            .addParam("webDAVServerOptions", opt.optionsString)
            .addParam("path", folderName)
        End With
        Dim fb As New FileBrowser
        Dim resp As ASObject = fb.getFolder(req)
        Return ""
    End Function

    Public Function updateFileDescription(ByVal request As ASObject) As ASObject
        ' Updates the description of one stored file record; database errors are added to the
        ' response instead of escaping.
        If initRequest(request) = False Then Return response
        Dim description As String = u.OverrideBlank(parms("description"))
        Dim projectKey As Long = u.OverrideBlank(parms("projectKey"), 0)
        Dim path As String = u.OverrideBlank(parms("path"))
        Dim fileName As String = u.OverrideBlank(parms("fileName"))
        Dim fileKey As String = u.OverrideBlank(parms("fileKey"))
        Try
            d.RemoveParameters()
            d.AddParameter("@FileKey", u.DBValue(fileKey))
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@ProjectKey", projectKey)
            d.AddParameter("@Path", path)
            d.AddParameter("@FileName", fileName)
            d.AddParameter("@Description", u.DBValue(description))
            d.ExecNonQuery("sptWebDavFileUpdateDescription")
        Catch ex As Exception
            appendError(ex.Message)
        End Try
        Return setResponse()
    End Function

    ''' <summary>
    ''' Without a project every caller may change security; otherwise base access and the
    ''' modifyFolderSecurity right at path are both required.
    ''' </summary>
    Private Function canModifySecurity(ByVal projectKey As Long, ByVal path As String) As Boolean
        If projectKey = 0 Then Return True
        If checkAccess(projectKey) = False Then Return False
        Return WebDAVUtils.getFolderSecurity(companyKey, userKey, projectKey, path).modifyFolderSecurity
    End Function

    Public Function updateSecurity(ByVal request As ASObject) As ASObject
        If initRequest(request, True, True) = False Then Return response
        If canModifySecurity(projectKey, path) = False Then Return setResponseAccessDenied()
        ' The securityGroups change set is split into updated and deleted items; rows whose Entity
        ' is tUser are saved as users and every other row as a security group.
        Dim dm As New DataManager(parms("securityGroups"))
        Dim items As Array = dm.updatedItems
        For Each item As ASObject In items
            If item("Entity") = "tUser" Then
                updateSecurityLine(item, "tUser", "EntityKey")
            Else
                updateSecurityLine(item, "tSecurityGroup", "EntityKey")
            End If
        Next
        items = dm.deletedItems
        For Each item As ASObject In items
            If item("Entity") = "tUser" Then
                deleteSecurityLine(item, "tUser", "EntityKey")
            Else
                deleteSecurityLine(item, "tSecurityGroup", "EntityKey")
            End If
        Next
        Return setResponse()
    End Function

    ''' <summary>
    ''' Writes one entity's nine folder and file rights; the project key and path are read from the
    ''' request parameters, not from the fields.
    ''' </summary>
    Public Sub updateSecurityLine(ByVal item As ASObject, ByVal entity As String, ByVal entityKeyField As String)
        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@ProjectKey", u.OverrideBlank(parms("projectKey"), 0))
        d.AddParameter("@Entity", entity)
        d.AddParameter("@EntityKey", u.OverrideBlank(item(entityKeyField)))
        d.AddParameter("@Path", u.OverrideBlank(parms("path")))
        d.AddParameter("@AddFolder", u.OverrideBlank(item("AddFolder"), 0))
        d.AddParameter("@DeleteFolder", u.OverrideBlank(item("DeleteFolder"), 0))
        d.AddParameter("@RenameMoveFolder", u.OverrideBlank(item("RenameMoveFolder"), 0))
        d.AddParameter("@ViewFolder", u.OverrideBlank(item("ViewFolder"), 0))
        d.AddParameter("@ModifyFolderSecurity", u.OverrideBlank(item("ModifyFolderSecurity"), 0))
        d.AddParameter("@AddFile", u.OverrideBlank(item("AddFile"), 0))
        d.AddParameter("@UpdateFile", u.OverrideBlank(item("UpdateFile"), 0))
        d.AddParameter("@DeleteFile", u.OverrideBlank(item("DeleteFile"), 0))
        d.AddParameter("@RenameMoveFile", u.OverrideBlank(item("RenameMoveFile"), 0))
        d.ExecNonQuery("sptWebDavSecurityUpdate")
    End Sub

    ''' <summary>
    ''' Writes the debug entry and the event log before running the delete, so the attempt is
    ''' recorded whatever the procedure does.
    ''' </summary>
    Public Sub deleteSecurityLine(ByVal item As ASObject, ByVal entity As String, ByVal entityKeyField As String)
        Dim entityKey As Long = u.OverrideBlank(item(entityKeyField), 0)
        Dim projectKey As Long = u.OverrideBlank(parms("projectKey"), 0)

        u.logDebug("deleteSecurityLine: companyKey=" & companyKey.ToString & ", projectKey = " & projectKey.ToString & ", entity = " & entity & _
            ", entityKey = " & entityKey & ", path = " & u.OverrideBlank(parms("path")) & ", deleteSubFolders = " & _
            u.DBBoolValue(u.OverrideBlank(item("deleteSubFolders"), False)).ToString)

        Dim funcs As New GALTEVIO.Framework.Functions()
        funcs.LogEvent(companyKey, userKey, "WebDav", entityKey, entity + " Deleted", projectKey, "WebDAV Security Deleted: path = " & _
            u.OverrideBlank(parms("path")) & ", deleteSubFolders = " & _
            u.DBBoolValue(u.OverrideBlank(item("deleteSubFolders"), False)).ToString)

        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@ProjectKey", projectKey)
        d.AddParameter("@Entity", entity)
        d.AddParameter("@EntityKey", entityKey)
        d.AddParameter("@Path", u.OverrideBlank(parms("path")))
        ' deleteSubFolders is sent as a database boolean, False when the item does not give one.
        d.AddParameter("@DeleteSubFolders", u.DBBoolValue(u.OverrideBlank(item("deleteSubFolders"), False)))
        d.ExecNonQuery("sptWebDavSecurityDelete")
    End Sub

    ''' <summary>
    ''' Removes security rows stored for the path of a folder that delete has just removed on the
    ''' server.
    ''' </summary>
    Private Sub deleteSecurityPath(ByVal projectKey As Integer, ByVal path As String)
        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@ProjectKey", projectKey)
        d.AddParameter("@Path", path)
        d.ExecNonQuery("sptWebDavSecurityDeletePath")
    End Sub

    Public Function clearSecurity(ByVal request As ASObject) As ASObject
        If initRequest(request, True, True) = False Then Return response
        Dim projectKey As Long = u.OverrideBlank(parms("projectKey"), 0)
        If canModifySecurity(projectKey, u.OverrideBlank(parms("path"))) = False Then Return setResponseAccessDenied()
        ' Zero is replaced with -1 only after the access check, so the check still sees 0 and
        ' grants access while the reset procedure never receives 0.
        If projectKey = 0 Then projectKey = -1
        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@ProjectKey", projectKey)
        d.AddParameter("@Path", u.OverrideBlank(parms("path")))
        d.ExecNonQuery("sptWebDavSecurityResetToDefault")
        Return setResponse()
    End Function

    Public Function archiveToggle(ByVal request As ASObject) As ASObject
        If initRequest(request) = False Then Return response
        ' Archive state is toggled on the server first and the FilesArchived column is only
        ' flipped when that succeeds.
        If checkAccess(projectKey) = False Then Return setResponseAccessDenied()
        If wd.archiveToggle() = True Then
            ' Campaign keys arrive negated, so -7 updates CampaignKey 7; the CASE turns null or 0
            ' into 1 and any other value into 0.
            If u.OverrideBlank(parms("projectKey"), 0) < 0 Then
                d.ExecNonQuery(CommandType.Text, "UPDATE tCampaign SET FilesArchived = CASE WHEN ISNULL(FilesArchived, 0) = 0 THEN 1 ELSE 0 END WHERE CampaignKey = " & (u.OverrideBlank(parms("projectKey"), 0) * -1), True)
            Else
                d.ExecNonQuery(CommandType.Text, "UPDATE tProject SET FilesArchived = CASE WHEN ISNULL(FilesArchived, 0) = 0 THEN 1 ELSE 0 END WHERE ProjectKey = " & projectKey, True)
            End If
        Else
            appendError("Error changing project archive status")
        End If
        Return setResponse()
    End Function

End Class
End Namespace
