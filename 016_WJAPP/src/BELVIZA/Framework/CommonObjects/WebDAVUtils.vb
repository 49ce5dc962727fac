' Builds the file-storage settings a client needs to browse project or company files, and serves
' folder listings, folder security and thumbnail URLs from them. initWebdav is the core: it finds
' the project's office, loads that office's WebDAV server options, and packs paths, project and
' client labels, server type, an auth token and any Amazon details into an ASObject. getFolder
' calls initWebdav first and copies its project fields into the request passed to FileBrowser,
' then attaches the settings to the response. getImageThumbnailURL resolves server options the
' same way on its own.
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Imports System.Web
Namespace WJAPP.Framework.CommonObjects
Public Class WebDAVUtils
    ''' <summary>
    ''' Returns a new ASObject each call; if any step throws, an "error" key is added and the keys
    ''' already added are kept, so callers can get a partial object.
    ''' </summary>
    Public Shared Function initWebdav(ByVal companyKey As Long, ByVal userKey As Long, Optional ByVal projectKey As Long = 0) As ASObject
        Dim util As New GALTEVIO.Framework.Utilities
        Dim func As New GALTEVIO.Framework.Functions
        Dim responseData As New ASObject()
        ' Stays 0 when there is no project or no folder row, which selects the company-level
        ' server options.
        Dim officeKey As Long = 0
        Dim row As DataRow
        Try
            If projectKey <> 0 Then
                row = func.GetWebDavProjectFolderRow(projectKey)
                If Not row Is Nothing Then
                    officeKey = util.OverrideNull(row("OfficeKey"), 0)
                End If
            End If
            ''' Determine WebDAV parameters and set them on the object
            Dim webdavOptionString As String = func.GetWebDAVServerOptions(companyKey, officeKey).optionsString
            Dim webdavOptions As New GALTEVIO.Framework.WebDAVServerOptions(webdavOptionString)
            ''' These additional parameters are calculated here to make it easier to
            ''' support these functions for Dropbox, Amazon, etc at the point of call in Flash
            Dim clientNode As String
            Dim projectNode As String
            Dim displayClientNode As String
            If projectKey <> 0 Then
                Dim projects As DataRow = func.GetWebDavProjectFolderRow(projectKey)
                Dim filesArchived As Long
                If Not projects Is Nothing Then
                    clientNode = webdavOptions.getClientNode(util.OverrideNull(projects.Item("WebDavClientID"), "None"), util.OverrideNull(projects.Item("WebDavCompanyName"), "No Client"), True)
                    projectNode = webdavOptions.getProjectNode(projects.Item("WebDavProjectNumber"), projects.Item("WebDavProjectName"), True)
                    filesArchived = util.OverrideBlank(projects.Item("FilesArchived"), 0, "")
                    ' For example, FilesArchived of 1 gives "archive", and any other value gives
                    ' "active"; this is the first segment of projectPath.
                    Dim projectFolder As String = IIf(filesArchived = 1, "archive", "active")
                    ' The client segment is left out when the client node is empty, so the path is
                    ' just the folder segment followed by the project segment.
                    responseData.Add("projectPath", util.EndsWith(projectFolder, "/") & IIf(clientNode.Length > 0, util.EndsWith(clientNode, "/"), "") & util.EndsWith(projectNode, "/"))
                    responseData.Add("projectKey", projectKey)
                    responseData.Add("actualProjectNumber", util.OverrideNull(projects.Item("ProjectNumber")))
                    ' Each label prefers the WebDAV-specific column, then the general project
                    ' column, then a fixed default for the client fields.
                    responseData.Add("projectNumber", util.OverrideNull(projects.Item("WebDavProjectNumber"), util.OverrideNull(projects.Item("ProjectNumber"))))
                    responseData.Add("projectName", util.OverrideNull(projects.Item("WebDavProjectName"), util.OverrideNull(projects.Item("ProjectName"))))
                    responseData.Add("clientID", util.OverrideNull(projects.Item("WebDavClientID"), util.OverrideNull(projects.Item("CustomerID"), "None")))
                    responseData.Add("clientName", util.OverrideNull(projects.Item("WebDavCompanyName"), util.OverrideNull(projects.Item("CompanyName"), "No Client")))
                    responseData.Add("projectFilesArchived", util.OverrideNull(projects.Item("FilesArchived"), 0))
                    ' Already inside the nonzero check, so a negative project key still gets the
                    ' path and labels but no request or campaign keys.
                    If projectKey > 0 Then
                        responseData.Add("requestKey", util.OverrideNull(projects.Item("RequestKey"), 0))
                        responseData.Add("campaignKey", util.OverrideBlank(projects.Item("CampaignKey"), 0, ""))
                    End If
                End If
            Else
                ' With no project, the company-level options (office key 0) are used.
                webdavOptions = New GALTEVIO.Framework.WebDAVServerOptions(func.GetWebDAVServerOptions(companyKey, 0).optionsString)
            End If
            If webdavOptions.isDORLEMEX Or webdavOptions.isMac Then
                responseData.Add("preview", True)
            End If
            ' Types of 100 or more are reported to the client as WJFile; for example, type 105
            ' gives webdavType WJFile and actualWebdavType 105.
            responseData.Add("webdavType", IIf(webdavOptions.type >= 100, WebDAV.ServerType.WJFile, webdavOptions.type))
            responseData.Add("actualWebdavType", webdavOptions.type)
            responseData.Add("webDAVServerOptions", webdavOptions.optionsString)
            responseData.Add("serverURL", util.EndsWith(webdavOptions.serverURL, "/"))
            ' Auth token built from the user and company keys with the same fixed arguments used
            ' for thumbnail URLs.
            responseData.Add("a", util.getEncryptedAuthToken(userKey, companyKey, 5, ""))
            If webdavOptions.isAmazon Then
                Dim amz As New AmazonWebDAV(userKey, companyKey, HttpContext.Current.Server, webdavOptions, Nothing)
                responseData.Add("amazonBucket", webdavOptions.rootPath)
                responseData.Add("amazonURL", "https://" & amz.URL & "/" & amz.bucketName)
                responseData.Add("amazonAccessKey", amz.accessKey)
                ' The Lambda function name here comes from the company-level options, even when
                ' the bucket came from an office's options.
                responseData.Add("amazonLambdaFunction", func.GetWebDAVServerOptions(companyKey, 0).amazonLambdaFunction)
            End If

            ' This branch sets its own bucket, URL and access key, plus a path prefix that other
            ' types get as blank; the thumbnail endpoint falls back to a fixed default when the
            ' app setting is blank.
            If webdavOptions.isDORLEMEXAmazon Then
                Dim dorlemexAmz As New DORLEMEXAmazonWebDAV(userKey, companyKey, HttpContext.Current.Server, webdavOptions, Nothing)
                Dim dorlemexAmazonBucketName As String = GALTEVIO.Framework.DORLEMEXAmazonWebDAV.getDORLEMEXBucketName(webdavOptions.type)
                responseData.Add("amazonBucket", dorlemexAmazonBucketName)
                responseData.Add("amazonURL", "https://" & dorlemexAmazonBucketName & "." & dorlemexAmz.URL)
                responseData.Add("amazonAccessKey", dorlemexAmz.accessKey)
                responseData.Add("amazonPathPrefix", util.EndsWith(dorlemexAmz.pathPrefix, "/"))
                responseData.Add("amazonLambdaFunction", util.OverrideBlank(util.GetAppSetting("AWSLambdaThumbnailURL"), "https://thumbnails.example/production/"))

            Else
                ' Any type other than DORLEMEX Amazon still gets this key, so the client can
                ' always read it.
                responseData.Add("amazonPathPrefix", "") ' Set this to blank by default so Flex doesn't throw errors
            End If
        Catch ex As Exception
            responseData.Add("error", "Error initializing file storage")
        End Try

        Return responseData
    End Function
    ''' <summary>
    ''' Stores the settings under "webdavInit" in the caller's object, so each login or refresh
    ''' reloads the server options.
    ''' </summary>
    Public Shared Sub initWebdav(ByVal companyKey As Long, ByVal userKey As Long, ByRef data As ASObject, Optional ByVal projectKey As Long = 0)
        ''' force initialization of Webdav configuration by checking server options with each login/refresh call
        data("webdavInit") = initWebdav(companyKey, userKey, projectKey)
    End Sub
    ''' <summary>
    ''' The project fields come from initWebdav, so the folder request uses the same server options
    ''' and labels the client receives in "settings".
    ''' </summary>
    Public Shared Function getFolder(ByVal request As ASObject, ByVal companyKey As Long, ByVal userKey As Long, Optional ByVal projectKey As Long = 0, Optional ByVal path As String = "", Optional ByVal allFolders As Boolean = False) As ASObject
        Dim fb As New FileBrowser
        Dim rd As New GALTEVIO.Framework.RemoteObjectRequest(request)
        Dim util As New GALTEVIO.Framework.Utilities
        Dim settings As ASObject = initWebdav(companyKey, userKey, projectKey)

        rd.addParam("projectKey", projectKey)
        rd.addParam("projectNumber", settings("projectNumber"))
        rd.addParam("projectName", settings("projectName"))
        rd.addParam("clientID", settings("clientID"))
        rd.addParam("clientName", settings("clientName"))
        rd.addParam("projectFilesArchived", settings("projectFilesArchived"))
        rd.addParam("webDAVServerOptions", settings("webDAVServerOptions"))
        rd.addParam("path", path)

        Dim response As ASObject
        ' The full folder list is returned as is; only a single-folder listing gets the path
        ' echoed back and its item dates converted.
        If allFolders Then
            response = fb.getFolderList(rd)
        Else
            response = fb.getFolder(rd)
            response("path") = path
            ' Converts the LastModified and UploadDate fields of each listed item to the user's
            ' local time.
            util.ArrayToLocalTime(response("items"), "LastModified", 0, userKey)
            util.ArrayToLocalTime(response("items"), "UploadDate", 0, userKey)
        End If
        response("settings") = settings

        Return response
    End Function
    Public Shared Function getFolderSecurity(ByVal companyKey As Long, ByVal userKey As Long, Optional ByVal projectKey As Long = 0, Optional ByVal path As String = "") As WebDAVSecurityItem
        Dim sec As New WebDAVSecurity(userKey, companyKey, projectKey)
        ' The first argument is always passed as an empty string; only the path varies.
        Return sec.getSecurityForPath("", path)
    End Function
    ''' <summary>
    ''' Folders get a fixed icon path; other items get a URL only for the image extensions listed
    ''' below, else an empty string.
    ''' </summary>
    Public Shared Function getThumbnailURL(ByVal path As String, ByVal name As String, ByVal iconSize As String, ByVal userKey As Long, ByVal companyKey As Long, Optional ByVal projectKey As Long = 0, Optional ByVal itemType As String = "resource") As String
        Dim toSizePath As String = "../images/files/" & iconSize & "/"
        Dim util As New GALTEVIO.Framework.Utilities
        If util.OverrideBlank(itemType) = "folder" Then
            Return toSizePath + "folder.png"
        End If

        If name.Length > 0 Then
            ' LastIndexOf gives -1 when there is no dot, so "README" is taken whole as the
            ' extension and matches nothing; "file." has nothing after the dot and is skipped.
            Dim dotIndex As Integer = name.LastIndexOf(".")

            ' For example, "photo.jpg" has its dot at 5, so the extension is "jpg", which is
            ' upper-cased to match "JPG".
            If dotIndex + 1 < name.Length Then
                Dim extension As String = name.Substring(dotIndex + 1)
                Select Case extension.ToUpper
                    Case "JPG", "JPEG", "BMP", "EMF", "EXIF", "GIF", "ICO", "PNG", "TIFF", "WMF"
                        ' The icon size is used as the width with height 0, and falls back to 16
                        ' when blank.
                        Return getImageThumbnailURL(util.EndsWith(path, "/") & name, 0, util.OverrideBlank(iconSize, 16, ""), userKey, companyKey, projectKey)
                End Select
            End If
        End If
        Return ""
    End Function
    ''' <summary>
    ''' Server options are resolved as in initWebdav: the project's office when there is a project
    ''' row, otherwise company level.
    ''' </summary>
    Public Shared Function getImageThumbnailURL(ByVal path As String, ByVal height As Integer, ByVal width As Integer, ByVal userKey As Long, ByVal companyKey As Long, Optional ByVal projectKey As Long = 0) As String
        Dim func As New GALTEVIO.Framework.Functions
        Dim util As New GALTEVIO.Framework.Utilities
        Dim options As GALTEVIO.Framework.WebDAVServerOptions

        If projectKey > 0 Then
            Dim officeKey As Long = 0
            Dim row As DataRow = func.GetWebDavProjectFolderRow(projectKey)
            If Not row Is Nothing Then
                officeKey = util.OverrideNull(row("OfficeKey"), 0)
            End If
            options = New GALTEVIO.Framework.WebDAVServerOptions(func.GetWebDAVServerOptions(companyKey, officeKey).optionsString)
        Else
            options = New GALTEVIO.Framework.WebDAVServerOptions(func.GetWebDAVServerOptions(companyKey, 0).optionsString)
        End If
        Select Case options.type

            Case WebDAV.ServerType.XML, WebDAV.ServerType.FileStorageWebservice
                ' The path is URL-encoded and appended to the server URL, followed by the auth
                ' token and the requested height and width as query values.
                Return util.EndsWith(options.serverURL, "/") & HttpUtility.UrlEncode(path) & "?a=" & util.getEncryptedAuthToken(userKey, companyKey, 5, "") & "&height=" & height.ToString & "&width=" & width.ToString
            ' These storage types and any others yield an empty string, so no thumbnail URL is
            ' offered.
            Case WebDAV.ServerType.FileStorageDB, WebDAV.ServerType.Amazon
                Return ""
            Case Else
                Return ""
        End Select
    End Function
End Class
End Namespace
