' Collects WebDAV settings for a company, user and optional project into a Fluorine ASObject for
' the remote client, and uses them to list folders and build thumbnail links. initWebdav does the
' main work: it loads the project folder row, picks server options by that row's office, derives
' the folder path and project fields, then adds values for the specific server type. getFolder
' calls initWebdav, copies its project fields into a RemoteObjectRequest for FileBrowser and
' attaches the settings to the result. getThumbnailURL filters by extension and defers to
' getImageThumbnailURL, which repeats the office lookup itself.
Imports GALTEVIO.Modules
Imports System.Web
Imports GALTEVIO.Framework.Modules
Imports GALTEVIO.Framework

Namespace Global.GALTEVIO.Framework

    ''' <summary>
    ''' All members are Shared and keep no state between calls; each creates its own Utilities and
    ''' Functions helpers.
    ''' </summary>
    Public Class WebDAVUtils

        ''' <summary>
        ''' Without a project row only server-level keys are set, so projectPath and the project
        ''' fields are absent from the result.
        ''' </summary>
        Public Shared Function initWebdav(companyKey As Long, userKey As Long, Optional projectKey As Long = 0) As Global.com.TheSilentGroup.Fluorine.ASObject
            Dim u As New Utilities
            Dim f As New Functions

            Dim officeKey As Long = 0
            ' Server options can differ per office. The project's office key selects them, and
            ' without a project, or with no row for it, office 0 is used.
            ' The same project row also supplies the folder names and project fields below.
            Dim pRow As DataRow = Nothing
            If projectKey <> 0 Then
                pRow = f.GetWebDavProjectFolderRow(projectKey)

                If Not pRow Is Nothing Then
                    officeKey = u.OverrideNull(pRow("OfficeKey"), 0)
                End If
            End If

            Dim webdavOptions = f.GetWebDAVServerOptions(companyKey, officeKey)

            Dim serverOptions As GALTEVIO.Framework.WebDAVServerOptions
            serverOptions = New GALTEVIO.Framework.WebDAVServerOptions(webdavOptions.optionsString)

            Dim clientNode As String
            Dim projectNode As String
            Dim projectType As String

            ' clientNode, projectNode and projectType are assigned only when a row exists, and
            ' their later use sits behind the same check, so they are never read unassigned.
            If Not pRow Is Nothing Then
                clientNode = serverOptions.getClientNode(u.OverrideNull(pRow.Item("WebDavClientID"), "None"), u.OverrideNull(pRow.Item("WebDavCompanyName"), "No Client"), True)
                projectNode = serverOptions.getProjectNode(pRow.Item("WebDavProjectNumber"), pRow.Item("WebDavProjectName"), True)
                ' OverrideBlank turns a null or blank FilesArchived into 0, so only a stored 1
                ' gives archive and anything else gives active.
                If u.OverrideBlank(pRow.Item("FilesArchived"), 0, "") = 1 Then projectType = "archive" Else projectType = "active"
            End If

            Dim p As New Global.com.TheSilentGroup.Fluorine.ASObject()

            If Not pRow Is Nothing Then
                ' Each part goes through EndsWith with a slash, and an empty client node drops its
                ' segment, so active, an empty client and project P7 give just two parts.
                p("projectPath") = u.EndsWith(projectType, "/") & IIf(clientNode.Length > 0, u.EndsWith(clientNode, "/"), "") & u.EndsWith(projectNode, "/")
                p("projectKey") = projectKey
                p("actualProjectNumber") = u.OverrideNull(pRow.Item("ProjectNumber"))
                ' The WebDav columns take priority, and the plain project columns are used only
                ' when those are null; actualProjectNumber always holds the plain ProjectNumber.
                p("projectNumber") = u.OverrideNull(pRow.Item("WebDavProjectNumber"), u.OverrideNull(pRow.Item("ProjectNumber")))
                p("projectName") = u.OverrideNull(pRow.Item("WebDavProjectName"), u.OverrideNull(pRow.Item("ProjectName")))
                p("clientID") = u.OverrideNull(pRow.Item("WebDavClientID"), u.OverrideNull(pRow.Item("CustomerID"), "None"))
                p("clientName") = u.OverrideNull(pRow.Item("WebDavCompanyName"), u.OverrideNull(pRow.Item("CompanyName"), "No Client"))
                p("projectFilesArchived") = u.OverrideNull(pRow.Item("FilesArchived"), 0)

                ' A row exists only when projectKey is nonzero, so this test excludes only
                ' negative keys.
                If projectKey > 0 Then
                    p("requestKey") = u.OverrideNull(pRow.Item("RequestKey"), 0)
                    p("campaignKey") = u.OverrideBlank(pRow.Item("CampaignKey"), 0, "")
                End If
            End If

            ' For other types the preview key is left unset rather than set to False.
            If serverOptions.isDORLEMEX Or serverOptions.isMac Then
                p("preview") = True
            End If
            ' Every type of 100 or above is reported to the client as DORLEMEXAmazon. The exact
            ' value is kept in actualWebdavType.
            p("webdavType") = IIf(serverOptions.type >= 100, GALTEVIO.Framework.WebDAV.ServerType.DORLEMEXAmazon, serverOptions.type)
            p("actualWebdavType") = serverOptions.type

            p("webDAVServerOptions") = serverOptions.optionsString
            p("serverURL") = u.EndsWith(serverOptions.serverURL, "/")

            ' Built with the same arguments as the a query value in getImageThumbnailURL.
            p("a") = u.getEncryptedAuthToken(userKey, companyKey, 5, "")

            ' Both Amazon branches build a dav object only to read its URL, bucket and key, and
            ' they need a current HttpContext for its Server.
            If serverOptions.isAmazon Then
                Dim dav As New AmazonWebDAV(userKey, companyKey, HttpContext.Current.Server, serverOptions, Nothing)

                p("amazonBucket") = serverOptions.rootPath
                ' The bucket name is added as a path segment after dav.URL, while amazonBucket
                ' reports the rootPath option instead.
                p("amazonURL") = "https://" & dav.URL & "/" & dav.bucketName
                p("amazonAccessKey") = dav.accessKey
            End If

            If serverOptions.isDORLEMEXAmazon Then
                Dim dav As New DORLEMEXAmazonWebDAV(userKey, companyKey, HttpContext.Current.Server, serverOptions, Nothing)
                ' Here the bucket comes from the server type and is placed before dav.URL as a
                ' host prefix.
                Dim bucketName = GALTEVIO.Framework.DORLEMEXAmazonWebDAV.getDORLEMEXBucketName(serverOptions.type)
                p("amazonBucket") = bucketName
                p("amazonURL") = "https://" & bucketName & "." & dav.URL
                p("amazonAccessKey") = dav.accessKey
                p("amazonPathPrefix") = u.EndsWith(dav.pathPrefix, "/")
                ' A fixed default endpoint is used when the app setting is blank.
                p("amazonLambdaFunction") = u.OverrideBlank(u.GetAppSetting("AWSLambdaThumbnailURL"), "https://thumbnail-api.example/production/")
            Else
                p("amazonPathPrefix") = ""
            End If

            Return p
        End Function

        ''' <summary>
        ''' Stores the result of the function overload under webdavInit in the caller's object.
        ''' </summary>
        Public Shared Sub initWebdav(companyKey As Long, userKey As Long, ByRef data As Global.com.TheSilentGroup.Fluorine.ASObject, Optional projectKey As Long = 0)
            data("webdavInit") = initWebdav(companyKey, userKey, projectKey)
        End Sub

        ''' <summary>
        ''' With allFolders the FileBrowser folder list is returned unchanged; otherwise one folder
        ''' is returned with path echoed and each item's LastModified and UploadDate shifted to the
        ''' user's local time.
        ''' </summary>
        Public Shared Function getFolder(request As Global.com.TheSilentGroup.Fluorine.ASObject, companyKey As Long, userKey As Long, Optional projectKey As Long = 0, Optional path As String = "", Optional allFolders As Boolean = False) As Global.com.TheSilentGroup.Fluorine.ASObject
            Dim fb As New GALTEVIO.Modules.FileBrowser
            Dim r As RemoteObjectRequest = New RemoteObjectRequest(request)
            Dim u As New Utilities

            Dim settings = initWebdav(companyKey, userKey, projectKey)
            ' The project fields are taken from settings, so they carry the same WebDav-first
            ' values as initWebdav.
            r.addParam("projectKey", projectKey)
            r.addParam("projectNumber", settings("projectNumber"))
            r.addParam("projectName", settings("projectName"))
            r.addParam("clientID", settings("clientID"))
            r.addParam("clientName", settings("clientName"))
            r.addParam("projectFilesArchived", settings("projectFilesArchived"))
            r.addParam("webDAVServerOptions", settings("webDAVServerOptions"))
            r.addParam("path", path)

            Dim l As Global.com.TheSilentGroup.Fluorine.ASObject

            If allFolders Then
                l = fb.getFolderList(r)
            Else
                l = fb.getFolder(r)
                l("path") = path

                u.ArrayToLocalTime(l("items"), "LastModified", 0, userKey)
                u.ArrayToLocalTime(l("items"), "UploadDate", 0, userKey)
            End If

            l("settings") = settings

            Return l
        End Function

        ''' <summary>
        ''' The first argument to getSecurityForPath is always an empty string here; only the path
        ''' varies.
        ''' </summary>
        Public Shared Function getFolderSecurity(companyKey As Long, userKey As Long, Optional projectKey As Long = 0, Optional path As String = "") As WebDAVSecurityItem
            Dim da As New WebDAVSecurity(userKey, companyKey, projectKey)
            Return da.getSecurityForPath("", path)
        End Function

        ''' <summary>
        ''' Folders get a static icon under ../images/files/&lt;iconSize&gt;/. Other items get a
        ''' live thumbnail only for the listed image extensions, compared case-insensitively, and an
        ''' empty string otherwise.
        ''' </summary>
        Public Shared Function getThumbnailURL(path As String, name As String, iconSize As String, userKey As Long, companyKey As Long, Optional projectKey As Long = 0, Optional itemType As String = "resource") As String
            Dim p As String = "../images/files/" & iconSize & "/"
            Dim u As New Utilities

            If u.OverrideBlank(itemType) = "folder" Then
                Return p & "folder.png"
            Else
                If name.Length > 0 Then
                    ' For photo.JPG, extensionSep is 5 and 6 < 9, so JPG matches. A trailing dot
                    ' fails the check, and a name without a dot gives -1, so the whole name is
                    ' tested as the extension.
                    Dim extensionSep As Integer = name.LastIndexOf(".")
                    If extensionSep + 1 < name.Length Then
                        Dim extension As String = name.Substring(extensionSep + 1)
                        Select Case extension.ToUpper()
                            Case "JPG", "JPEG", "BMP", "EMF", "EXIF", "GIF", "ICO", "PNG", "TIFF", "WMF"
                                ' Height is 0 and the width comes from iconSize, or 16 when
                                ' iconSize is blank.
                                Return getImageThumbnailURL(u.EndsWith(path, "/") & name, 0, u.OverrideBlank(iconSize, 16, ""), userKey, companyKey, projectKey)
                        End Select
                    End If
                End If
                Return ""
            End If
        End Function
        ''' <summary>
        ''' Only DGDrive and TCDrive yield a URL, made from the server URL, the encoded path, the
        ''' token and the size; every other type returns an empty string.
        ''' </summary>
        Public Shared Function getImageThumbnailURL(path As String, height As Integer, width As Integer, userKey As Long, companyKey As Long, Optional projectKey As Long = 0) As String
            Dim f As New Functions
            Dim u As New Utilities

            Dim serverOptions As GALTEVIO.Framework.WebDAVServerOptions

            ' The office is chosen as in initWebdav, but a negative projectKey skips the row
            ' lookup here.
            If projectKey > 0 Then
                Dim officeKey As Long = 0
                Dim projectRow As DataRow = f.GetWebDavProjectFolderRow(projectKey)
                If Not projectRow Is Nothing Then
                    officeKey = u.OverrideNull(projectRow("OfficeKey"), 0)
                End If
                serverOptions = New GALTEVIO.Framework.WebDAVServerOptions(f.GetWebDAVServerOptions(companyKey, officeKey).optionsString)
            Else
                serverOptions = New GALTEVIO.Framework.WebDAVServerOptions(f.GetWebDAVServerOptions(companyKey, 0).optionsString)
            End If

            Select Case serverOptions.type
                Case GALTEVIO.Framework.WebDAV.ServerType.DGDrive, GALTEVIO.Framework.WebDAV.ServerType.TCDrive
                    ' UrlEncode encodes the whole path, so its slashes become %2F and it is sent
                    ' as a single segment.
                    Return u.EndsWith(serverOptions.serverURL, "/") & HttpUtility.UrlEncode(path) & "?a=" & u.getEncryptedAuthToken(userKey, companyKey, 5, "") & "&height=" & height.ToString() & "&width=" & width.ToString()
                Case GALTEVIO.Framework.WebDAV.ServerType.Amazon, GALTEVIO.Framework.WebDAV.ServerType.DORLEMEXAmazon
                    Return ""
                Case Else
                    Return ""
            End Select
        End Function
    End Class
End Namespace
