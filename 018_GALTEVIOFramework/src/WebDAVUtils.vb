' Collects the file-storage settings a client needs for one company and, optionally, one project,
' and uses them to run folder, count and thumbnail requests. initWebdav is the center: it picks
' server options by company and the project's office, builds the project's folder path, issues a
' five-day auth ticket and adds bucket details for both Amazon variants. getFolder, getFileCount
' and getFolderCounts each call initWebdav first and copy its values into a RemoteObjectRequest
' for FileBrowser, so every request repeats the database lookups. The thumbnail helpers choose
' between an icon path, a signed thumbnail URL and an empty string from the item type and server
' type.
Imports com.TheSilentGroup.Fluorine
Imports System.Web

Public Class WebDAVUtils


    ''' <summary>
    ''' Returns a settings object rather than throwing: on any exception it holds "error" plus
    ''' whatever keys were set before the failure.
    ''' </summary>
    Public Shared Function initWebdav( _
            ByVal companyKey As Int64, _
            ByVal userKey As Int64, _
            Optional ByVal projectKey As Int64 = 0) As ASObject

        Dim u As New Utilities, f As New Functions
        Dim officeKey As Int64 = 0, projectRow As DataRow

        Dim webDAVServerOptions As WebDAVServerOptions

        Dim data As New ASObject

        Try
            If projectKey <> 0 Then
                ' The office key from the project row selects office-level server options; a
                ' missing row or null OfficeKey falls back to office 0.
                projectRow = f.GetWebDavProjectFolderRow(projectKey)
                If projectRow IsNot Nothing Then
                    officeKey = u.OverrideNull(projectRow.Item("OfficeKey"), 0)
                End If

                webDAVServerOptions = New WebDAVServerOptions(f.GetWebDAVServerOptions(companyKey, officeKey).optionsString)

                ' Without a project row none of the project keys are written, though the server
                ' settings below are still filled in.
                If projectRow IsNot Nothing Then
                Dim clientPath As String = webDAVServerOptions.getClientNode( _
                        u.OverrideNull(projectRow.Item("WebDavClientID"), "None"), _
                        u.OverrideNull(projectRow.Item("WebDavCompanyName"), "No Client"), _
                        True)
                Dim projectPath As String = webDAVServerOptions.getProjectNode( _
                        projectRow.Item("WebDavProjectNumber"), _
                        projectRow.Item("WebDavProjectName"), _
                        True)
                Dim projectType As String
                ' A FilesArchived value of 1 puts the project under "archive"; blank, null or any
                ' other value means "active".
                If u.OverrideBlank(projectRow.Item("FilesArchived"), 0, "") = 1 Then
                    projectType = "archive"
                Else
                    projectType = "active"
                End If
                ' The path is built from the archive or active segment, then the client node only
                ' when it is not empty, then the project node, each run through u.EndsWith with
                ' "/".
                data("projectPath") = u.EndsWith(projectType, "/") & IIf(clientPath.Length > 0, u.EndsWith(clientPath, "/"), "") & u.EndsWith(projectPath, "/")
                data("projectKey") = projectKey
                data("actualProjectNumber") = u.OverrideNull(projectRow.Item("ProjectNumber"))
                ' Each WebDav* column wins over its plain counterpart, and fixed defaults ("None",
                ' "No Client") apply when both are null.
                data("projectNumber") = u.OverrideNull(projectRow.Item("WebDavProjectNumber"), u.OverrideNull(projectRow.Item("ProjectNumber")))
                data("projectName") = u.OverrideNull(projectRow.Item("WebDavProjectName"), u.OverrideNull(projectRow.Item("ProjectName")))
                data("clientID") = u.OverrideNull(projectRow.Item("WebDavClientID"), u.OverrideNull(projectRow.Item("CustomerID"), "None"))
                data("clientName") = u.OverrideNull(projectRow.Item("WebDavCompanyName"), u.OverrideNull(projectRow.Item("CompanyName"), "No Client"))
                data("projectFilesArchived") = u.OverrideNull(projectRow.Item("FilesArchived"), 0)

                ' projectKey is already non-zero here, so this excludes only negative keys from
                ' requestKey and campaignKey.
                If projectKey > 0 Then
                    data("requestKey") = u.OverrideNull(projectRow.Item("RequestKey"), 0)
                    data("campaignKey") = u.OverrideBlank(projectRow.Item("CampaignKey"), 0, "")
                End If
                End If
            Else
                ' Without a project, office 0 is used for the company-level options.
                webDAVServerOptions = New WebDAVServerOptions(f.GetWebDAVServerOptions(companyKey, 0).optionsString)
            End If

            If webDAVServerOptions.isDORLEMEX Or webDAVServerOptions.isMac Then
                data("preview") = True
            End If

            ' Types 100 and above, the bucket types of DORLEMEXAmazonWebDAV, are reported to the
            ' client as ServerType.AMAZON, while actualWebdavType keeps the real value; e.g. 101
            ' gives AMAZON and 101.
            data("webdavType") = IIf(webDAVServerOptions.type >= 100, WebDAV.ServerType.AMAZON, webDAVServerOptions.type)
            data("actualWebdavType") = webDAVServerOptions.type
            data("webDAVServerOptions") = webDAVServerOptions.optionsString
            data("serverURL") = u.EndsWith(webDAVServerOptions.serverURL, "/")
            data("a") = u.getAuthTicket(userKey, companyKey, "webdav", TimeSpan.FromDays(5), , u.getLegacyAuthToken(userKey, companyKey, 5))
            ' Scheme, host and port of the current request plus the app-relative API path;
            ' HttpContext.Current must exist, and if it does not the failure lands in the Catch.
            data("serviceURL") = HttpContext.Current.Request.Url.GetLeftPart(UriPartial.Authority) & VirtualPathUtility.ToAbsolute("~/api/beta1/folderDownload")

            If webDAVServerOptions.isAmazon Then
                Dim awDAV = New AmazonWebDAV(userKey, companyKey, HttpContext.Current.Server, webDAVServerOptions)
                data("amazonBucket") = webDAVServerOptions.rootPath
                data("amazonURL") = "https://" & awDAV.URL & "/" & awDAV.bucketName
                data("amazonAccessKey") = awDAV.accessKey
                data("amazonLambdaFunction") = f.GetWebDAVServerOptions(companyKey).amazonLambdaFunction
            End If

            ' The DORLEMEX variant uses the bucket as a subdomain of the host and also sends the
            ' company path prefix, which the client needs to build object keys.
            If webDAVServerOptions.isDORLEMEXAmazon Then
                Dim awDAV = New DORLEMEXAmazonWebDAV(userKey, companyKey, HttpContext.Current.Server, webDAVServerOptions)
                Dim bucketName As String = DORLEMEXAmazonWebDAV.getDORLEMEXBucketName(webDAVServerOptions.type)
                data("amazonBucket") = bucketName
                data("amazonURL") = "https://" & bucketName & "." & awDAV.URL
                data("amazonAccessKey") = awDAV.accessKey
                data("amazonPathPrefix") = u.EndsWith(awDAV.pathPrefix, "/")
                ' The Lambda URL comes from the AWSLambdaThumbnailURL app setting, with a fixed
                ' fallback when that is blank.
                data("amazonLambdaFunction") = u.OverrideBlank(u.GetAppSetting("AWSLambdaThumbnailURL"), "https://thumbnails.example/production/")
            Else
                data("amazonPathPrefix") = ""
            End If
        Catch ex As Exception
            data("error") = "Error initializing file storage"
        End Try

        Return data
    End Function

    Public Shared Sub initWebdav( _
            ByVal companyKey As Int64, _
            ByVal userKey As Int64, _
            ByRef data As ASObject, _
            Optional ByVal projectKey As Int64 = 0)

        ' Same settings as the function, stored under "webdavInit" in the caller's object.
        data("webdavInit") = initWebdav(companyKey, userKey, projectKey)

    End Sub

    Public Shared Function getFolder( _
            ByVal request As ASObject, _
            ByVal companyKey As Int64, _
            ByVal userKey As Int64, _
            Optional ByVal projectKey As Int64 = 0, _
            Optional ByVal path As String = "", _
            Optional ByVal allFolders As Boolean = False) As ASObject

        Dim fileBrowser As New FileBrowser
        Dim data As RemoteObjectRequest = New RemoteObjectRequest(request)
        Dim u As New Utilities

        Dim folderList As ASObject
        ' Resolved before the request is built, because the project fields and server options must
        ' travel with it to FileBrowser.
        Dim webdavInit As ASObject = WebDAVUtils.initWebdav(companyKey, userKey, projectKey)

        data.addParam("projectKey", projectKey)
        data.addParam("projectNumber", webdavInit("projectNumber"))
        data.addParam("projectName", webdavInit("projectName"))
        data.addParam("clientID", webdavInit("clientID"))
        data.addParam("clientName", webdavInit("clientName"))
        data.addParam("projectFilesArchived", webdavInit("projectFilesArchived"))
        data.addParam("webDAVServerOptions", webdavInit("webDAVServerOptions"))
        data.addParam("path", path)

        If allFolders Then
            ' allFolders asks for the folder list; otherwise one folder's contents are fetched and
            ' post-processed.
            folderList = fileBrowser.getFolderList(data)
        Else
            folderList = fileBrowser.getFolder(data)
            folderList("path") = path
            ' LastModified and UploadDate in each item are converted to the user's local time
            ' before returning.
            u.ArrayToLocalTime(folderList("items"), "LastModified", 0, userKey)
            u.ArrayToLocalTime(folderList("items"), "UploadDate", 0, userKey)
        End If

        ' The full initWebdav result is attached so the client gets paths and storage details
        ' along with the listing.
        folderList("settings") = webdavInit

        Return folderList
    End Function

    Public Shared Function getFileCount( _
            ByVal request As ASObject, _
            ByVal companyKey As Int64, _
            ByVal userKey As Int64, _
            Optional ByVal projectKey As Int64 = 0, _
            Optional ByVal path As String = "") As Int64

        Dim fileBrowser As New FileBrowser, data As RemoteObjectRequest = New RemoteObjectRequest(request)
        Dim u As New Utilities

        Dim webdavInit As ASObject = WebDAVUtils.initWebdav(companyKey, userKey, projectKey)

        data.addParam("projectKey", projectKey)
        data.addParam("projectNumber", webdavInit("projectNumber"))
        data.addParam("projectName", webdavInit("projectName"))
        data.addParam("clientID", webdavInit("clientID"))
        data.addParam("clientName", webdavInit("clientName"))
        data.addParam("projectFilesArchived", webdavInit("projectFilesArchived"))
        data.addParam("webDAVServerOptions", webdavInit("webDAVServerOptions"))
        data.addParam("path", path)

        Dim response As ASObject = fileBrowser.getFileCount(data)
        ' A blank fileCount is reported as 0.
        Return u.OverrideBlank(response("fileCount"), 0)
    End Function

    Public Shared Function getFolderCounts( _
            ByVal request As ASObject, _
            ByVal companyKey As Int64, _
            ByVal userKey As Int64, _
            ByVal projectKey As Int64, _
            ByVal path As String, _
            ByVal folderNames As Array) As ASObject

        Dim fileBrowser As New FileBrowser, data As RemoteObjectRequest = New RemoteObjectRequest(request)

        Dim webdavInit As ASObject = WebDAVUtils.initWebdav(companyKey, userKey, projectKey)

        data.addParam("projectKey", projectKey)
        ' Only the project key, server options, path and folder names are sent, unlike getFolder
        ' and getFileCount, which also send project and client fields.
        data.addParam("webDAVServerOptions", webdavInit("webDAVServerOptions"))
        data.addParam("path", path)
        data.addParam("folderNames", folderNames)

        Dim response As ASObject = fileBrowser.getFolderCounts(data)
        Return response("counts")
    End Function

    Public Shared Function getFolderSecurity( _
            ByVal companyKey As Int64, _
            ByVal userKey As Int64, _
            Optional ByVal projectKey As Int64 = 0, _
            Optional ByVal path As String = "") As WebDAVSecurityItem

        Dim webDAVSecurity As New WebDAVSecurity(userKey, companyKey, projectKey)
        ' The security lookup takes an empty string as its first argument and the given path as
        ' its second.
        Return webDAVSecurity.getSecurityForPath("", path)

    End Function

    Public Shared Function getThumbnailURL( _
            ByVal path As String, _
            ByVal name As String, ByVal iconSize As String, _
            ByVal userKey As Int64, ByVal companyKey As Int64, _
            Optional ByVal projectKey As Int64 = 0, _
            Optional ByVal itemType As String = "resource") As String

        ' iconPath is relative to the page, e.g. size "32" gives "../images/files/32/".
        Dim u As New Utilities, iconPath As String = "../images/files/" & iconSize & "/"
        If u.OverrideBlank(itemType) = "folder" Then
            Return iconPath & "folder.png"
        Else
            If name.Length > 0 Then
                ' With no dot, LastIndexOf gives -1 and the whole name becomes the extension, so a
                ' file named "png" counts as an image; a name ending in "." yields "".
                Dim i As Integer = name.LastIndexOf(".")
                If i + 1 < name.Length Then
                    Dim extension As String = name.Substring(i + 1)
                    Select Case extension.ToUpper
                        Case "JPG", "JPEG", "BMP", "EMF", "EXIF", "GIF", "ICO", "PNG", "TIFF", "WMF"
                            ' Image files get a server thumbnail with height 0 and width set to
                            ' the icon size, defaulting to 16 when blank; every other extension
                            ' returns an empty string.
                            Return getImageThumbnailURL(u.EndsWith(path, "/") & name, 0, u.OverrideBlank(iconSize, 16), userKey, companyKey, projectKey)
                        Case Else
                    End Select
                End If
            End If
            Return ""
        End If
    End Function

    Public Shared Function getImageThumbnailURL( _
            ByVal path As String, ByVal height As Integer, ByVal width As Integer, _
            ByVal userKey As Int64, ByVal companyKey As Int64, _
            Optional ByVal projectKey As Int64 = 0) As String

        Dim f As New Functions, u As New Utilities
        Dim webDAVServerOptions As WebDAVServerOptions

        ' Same office-aware option lookup as initWebdav, repeated here so the function can be
        ' called on its own.
        If projectKey > 0 Then
            Dim officeKey As Int64 = 0
            Dim projectRow As DataRow = f.GetWebDavProjectFolderRow(projectKey)
            If projectRow IsNot Nothing Then
                officeKey = u.OverrideNull(projectRow.Item("OfficeKey"), 0)
            End If
            webDAVServerOptions = New WebDAVServerOptions(f.GetWebDAVServerOptions(companyKey, officeKey).optionsString)
        Else
            webDAVServerOptions = New WebDAVServerOptions(f.GetWebDAVServerOptions(companyKey).optionsString)
        End If

        Select Case webDAVServerOptions.type
            Case WebDAV.ServerType.DORLEMEX, WebDAV.ServerType.MAC
                ' HttpUtility.UrlEncode encodes the whole path, so "/" becomes %2F and spaces
                ' become "+", and a fresh five-day auth ticket is appended on every call.
                Return u.EndsWith(webDAVServerOptions.serverURL, "/") & HttpUtility.UrlEncode(path) _
                        & "?a=" & u.getAuthTicket(userKey, companyKey, "webdav", TimeSpan.FromDays(5), , u.getLegacyAuthToken(userKey, companyKey, 5)) _
                        & "&height=" & height.ToString & "&width=" & width.ToString
            ' Only DORLEMEX and MAC servers produce a URL; Dropbox, Box and every other type get
            ' an empty string.
            Case WebDAV.ServerType.DROPBOX, WebDAV.ServerType.BOX_NET
                Return ""
            Case Else
                Return ""
        End Select

    End Function

End Class
