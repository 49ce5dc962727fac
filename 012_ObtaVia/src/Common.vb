Imports ITHit.WebDAV.Server
Imports System.Web
Imports System.Xml
Imports System.Configuration

Public Module Common

    Public Const ChilkatZip As String = "CHILKAT_ZIP_UNLOCK_CODE"
    Public Const ChilkatCrypt As String = "CHILKAT_CRYPT_UNLOCK_CODE"
    Public Const ChilkatMHT As String = "CHILKAT_MHT_UNLOCK_CODE"
    Public Const ChilkatSMIME As String = "CHILKAT_SMIME_UNLOCK_CODE"
    Public Const ChilkatCharset As String = "CHILKAT_CHARSET_UNLOCK_CODE"
    Public Const ChilkatMail As String = "CHILKAT_MAIL_UNLOCK_CODE"
    Public Const ChilkatWebMail As String = "CHILKAT_WEBMAIL_UNLOCK_CODE"
    Public Const ChilkatXML As String = "CHILKAT_XML_UNLOCK_CODE"

    Public Const ARCHIVE_FOLDER As String = "archive"
    Public Const ATTACHMENT_FOLDER As String = "attachments"
    Public Const REVIEW_FOLDER As String = "reviews"
    ''' <summary>
    ''' Unlike the other folder names this is a field, not a constant, so it can be changed at
    ''' runtime, and every active path built afterwards follows it.
    ''' </summary>
    Public ACTIVE_FOLDER As String = "active"

    '??00010001 - HACK
    Public embed As Boolean = False


    Function DAVFilePath(ByRef DORLEMEX As DORLEMEXInterface) As String
        'Need these for path carried with file
        'So also depends on a file property and a protected folder for all non company files
        'Fff or an empty root web folder
        '??00004974 - Protect WebDAV drive from access to sub-folders.
        Dim u As New Utilities
        Dim myDAVFilePath As String
        ' Attachment, review and archive roots are requested without a company key, so they come
        ' back without it. The key is appended once below when UseCompanyKey is set.
        If DORLEMEX.isAttachment Then
            myDAVFilePath = attachmentFilePath
        ElseIf DORLEMEX.isReview Then
            myDAVFilePath = reviewFilePath
        ElseIf DORLEMEX.isArchive Then
            myDAVFilePath = archiveFilePath
        Else
            myDAVFilePath = u.OverrideBlank(u.GetAppSetting("DAVFilePath"))
        End If
        If u.OverrideBlank(u.GetAppSetting("UseCompanyKey"), False) Then
            myDAVFilePath = u.EndsWith(myDAVFilePath, "\") & u.EndsWith(DORLEMEX.companyKey.ToString, "\")
        End If
        If Not System.IO.Directory.Exists(myDAVFilePath) Then
            System.IO.Directory.CreateDirectory(myDAVFilePath)
        End If
        Return myDAVFilePath
    End Function

    Function archiveFilePath(Optional companyKey As Long = 0) As String
        'when companyKey is zero we are only checking if this web folder uses FSR
        Dim u As New Utilities
        Dim myArchiveFilePath As String = ""
        If companyKey > 0 Then  ' asking for this companies path
            myArchiveFilePath = u.GetAppSetting("ArchiveFilePath")
            If myArchiveFilePath.Length = 0 Then
                myArchiveFilePath = u.EndsWith(u.OverrideBlank(u.GetAppSetting("DAVFilePath")), "\")
            End If
            If u.OverrideBlank(u.GetAppSetting("UseCompanyKey"), False) Then
                myArchiveFilePath = u.EndsWith(myArchiveFilePath, "\") & u.EndsWith(companyKey.ToString, "\")
            End If
            myArchiveFilePath = u.EndsWith(myArchiveFilePath, "\") & ARCHIVE_FOLDER
        Else    ' just checking if we are using FSR
            myArchiveFilePath = u.OverrideBlank(u.GetAppSetting("ArchiveFilePath"), u.EndsWith(u.OverrideBlank(u.GetAppSetting("DAVFilePath")), "\"))
        End If
        Return myArchiveFilePath
    End Function

    Function reviewFilePath(Optional companyKey As Long = 0) As String
        'when companyKey is zero we are only checking if this web folder uses FSR
        Dim u As New Utilities
        Dim myReviewFilePath As String = ""
        If companyKey > 0 Then  ' asking for this companies path
            myReviewFilePath = u.GetAppSetting("ReviewFilePath")
            If myReviewFilePath.Length = 0 Then
                myReviewFilePath = u.EndsWith(u.OverrideBlank(u.GetAppSetting("DAVFilePath")), "\")
            End If
            If u.OverrideBlank(u.GetAppSetting("UseCompanyKey"), False) Then
                myReviewFilePath = u.EndsWith(myReviewFilePath, "\") & u.EndsWith(companyKey.ToString, "\")
            End If
            myReviewFilePath = u.EndsWith(myReviewFilePath, "\") & REVIEW_FOLDER
        Else
            myReviewFilePath = u.OverrideBlank(u.GetAppSetting("ReviewFilePath"), u.EndsWith(u.OverrideBlank(u.GetAppSetting("DAVFilePath")), "\"))  ' just checking
        End If
        Return myReviewFilePath
    End Function

    Function attachmentFilePath(Optional companyKey As Long = 0) As String
        Dim u As New Utilities
        Dim myAttachmentFilePath As String = u.OverrideBlank(u.GetAppSetting("AttachmentFilePath"), u.EndsWith(u.OverrideBlank(u.GetAppSetting("DAVFilePath")), "\"))
        ' Unlike archive and review, no folder name is appended after the company key.
        If companyKey > 0 Then
            If u.OverrideBlank(u.GetAppSetting("UseCompanyKey"), False) Then
                myAttachmentFilePath = u.EndsWith(myAttachmentFilePath, "\") & u.EndsWith(companyKey.ToString, "\")
            End If
        End If
        Return myAttachmentFilePath
    End Function

    Function pathIsAllowed(ByVal fullPath As String, ByRef DORLEMEX As DORLEMEXInterface) As Boolean
        ' The open company skips every prefix check below.
        If isOpenCompany(DORLEMEX.companyKey) Then
            Return True
        End If
        Dim u As New Utilities
        ' DAVFilePath depends on the request's attachment, review and archive flags and creates
        ' its folder when missing, so this check can create a directory.
        Dim activeFilePath As String = u.OverrideBlank(u.EndsWith(DAVFilePath(DORLEMEX), "\") & ACTIVE_FOLDER).ToLower.Replace("\", "/")
        Dim archiveFilePath As String = u.OverrideBlank(u.EndsWith(DAVFilePath(DORLEMEX), "\") & ARCHIVE_FOLDER).ToLower.Replace("\", "/")
        Dim tempFilePath As String = u.GetAppSetting("DAVTempPath").ToLower.Replace("\", "/")
        '??00010301 -- missing to lower for file comparison... always false
        fullPath = fullPath.ToLower.Replace("\", "/")

        If fullPath.StartsWith(activeFilePath) Or fullPath.StartsWith(archiveFilePath) Or fullPath.StartsWith(attachmentFilePath(DORLEMEX.companyKey).ToLower.Replace("\", "/")) Or
            fullPath.StartsWith(reviewFilePath(DORLEMEX.companyKey).ToLower.Replace("\", "/")) Or fullPath.StartsWith(tempFilePath) Then

            Return True
        Else
            Return False
        End If
    End Function

    Function deleteIsAllowed(ByVal fullPath As String, ByRef DORLEMEX As DORLEMEXInterface) As Boolean
        Dim u As New Utilities
        Dim activeFilePath As String = u.OverrideBlank(u.EndsWith(DAVFilePath(DORLEMEX), "\") & ACTIVE_FOLDER).ToLower.Replace("\", "/")
        Dim archiveFilePath As String = u.OverrideBlank(u.EndsWith(DAVFilePath(DORLEMEX), "\") & ARCHIVE_FOLDER).ToLower.Replace("\", "/")
        ' The attachment and review checks below take the company's attachments and reviews folders,
        ' the folders the attachments/ and reviews/ URLs reach.
        fullPath = fullPath.ToLower.Replace("\", "/")
        'can choose to delete any attachments ever
        If fullPath.StartsWith((u.EndsWith(attachmentFilePath(DORLEMEX.companyKey), "\") & ATTACHMENT_FOLDER).ToLower.Replace("\", "/")) Or
            fullPath.StartsWith(reviewFilePath(DORLEMEX.companyKey).ToLower.Replace("\", "/")) Then

            Return True
            ' can delete if not at project root in active or archive
        ElseIf (fullPath.StartsWith(activeFilePath) Or fullPath.StartsWith(archiveFilePath)) _
                        AndAlso DORLEMEX.getProjectPath(fullPath.Replace("\", "/")).projectNumber <> "" Then
            ' Reached only when getProjectPath, given the path with forward slashes, yields a
            ' non-empty projectNumber.
            Return True
        Else
            Return False
        End If
    End Function

    Function isOpenCompany(ByVal companyKey As Long) As Boolean
        ' See if should allow repative path (not just attachments)
        Return (companyKey = openCompanyKey)
    End Function

    Public ReadOnly Property openCompanyKey As Long
        Get
            Dim u As New Utilities
            ' OverrideBlank gets 0 as the fallback, so without an OpenCompanyKey setting the open
            ' company is the one with key 0.
            Return u.OverrideBlank(u.GetAppSetting("OpenCompanyKey"), 0)
        End Get
    End Property


    Public ReadOnly Property logFilePath() As String
        Get
            Dim u As New Utilities
            Return u.OverrideBlank(u.GetAppSetting("LogFile"))
        End Get
    End Property

    Public ReadOnly Property isDebug() As Boolean
        Get
            Dim u As New Utilities
            Return u.OverrideBlank(u.GetAppSetting("Debug"), False)
        End Get
    End Property

    Public ReadOnly Property noTempFile() As Boolean
        'prevents creation of a temporary file on the server prior to upload
        Get
            Dim u As New Utilities
            Return u.OverrideBlank(u.GetAppSetting("NoTempFile"), False)
        End Get
    End Property

    Public ReadOnly Property connectionString() As String
        Get
            Dim u As New Utilities
            Return u.GetConnectionString
        End Get
    End Property

    '??00001002 - Adding a config file setting for the user token expire minutes.
    Public ReadOnly Property DORLEMEXUrl() As String
        Get
            Dim u As New Utilities
            Return u.OverrideBlank(u.GetAppSetting("DORLEMEXUrl"))
        End Get
    End Property
    Public ReadOnly Property userTokenExpireMinutes() As Integer
        Get
            Dim u As New Utilities
            ' Falls back to 30 minutes when the setting is blank.
            Return u.OverrideBlank(u.GetAppSetting("UserTokenExpireMinutes"), 30)
        End Get
    End Property

    '??00009103 - Web version check doesn't handle subfoldering.
    '??11000104 Suppressing version checks because of problems with third party apps.  Original fix was not adequate.
    '   skipVersionCheck is now auto true when using subfolering instead of just a config file choice
    Public ReadOnly Property skipVersionCheck() As Boolean
        Get
            ' Any SubFolderPath forces the version check off, whatever SkipVersionCheck says.
            If subFolderPath.Length > 0 Then
                Return True
            Else
                Dim u As New Utilities
                Return u.OverrideBlank(u.GetAppSetting("SkipVersionCheck"), False)
            End If
        End Get
    End Property


    '??00010401  Lower overriding affecting  data work.
    Public ReadOnly Property subFolderPath() As String
        Get
            Dim u As New Utilities
            Return u.OverrideBlank(u.GetAppSetting("SubFolderPath")).ToLower
        End Get
    End Property

    Public ReadOnly Property restrictedFileTypes() As String
        Get
            Dim u As New Utilities
            Return u.OverrideBlank(u.GetAppSetting("RestrictedFileType"))
        End Get
    End Property


    '??00009103 - Web version check doesn't handle subfoldering.
    '??00010401  Original fix did not handle a slash at the end of path.
    '    Cant tell if this is needed any more...
    '    if path is the DAV prefix or path contains something that is not a subfolder then path is unchanged
    'Otherwise it removes the subfolder from the path.
    Function removeSubFolderPath(ByRef DORLEMEX As DORLEMEXInterface, ByVal path As String, Optional ByVal delimiter As String = "/") As String
        If subFolderPath.Length > 0 Then
            Try
                Dim u As New Utilities
                Dim sPath As String  'String to be returned
                Dim isDAVpath As Boolean = False
                sPath = path
                ' delete the dav file path if is prefix
                Dim filePath As String = DAVFilePath(DORLEMEX).ToLower
                isDAVpath = sPath.ToLower.StartsWith(filePath)
                If isDAVpath Then
                    If sPath.Length > filePath.Length Then
                        sPath = sPath.Substring(filePath.Length)
                    Else
                        sPath = ""
                    End If
                End If
                ' Empty segments are dropped, so leading, trailing and doubled delimiters are
                ' lost. With SubFolderPath "sub", "/sub/proj/a.txt" outside the DAV path becomes
                ' "proj/a.txt".
                Dim sParts() As String = sPath.Split(delimiter)
                Dim newPath As New ArrayList
                For Each sPart As String In sParts
                    If sPart.Length > 0 Then
                        ' only add to new path if not a subfolder... should never have a subfolder unless everything correctly built
                        If sPart.ToLower <> subFolderPath.ToLower Then
                            newPath.Add(sPart)
                        End If
                    End If
                Next
                sPath = Join(CType(newPath.ToArray(GetType(System.String)), String()), delimiter)
                ' put back DAV file path if should have it
                If isDAVpath Then
                    ' The prefix restored here is the lowercased DAV path, so the original casing
                    ' of that part is not kept.
                    sPath = u.EndsWith(filePath, "\") & sPath
                End If
                Return u.OverrideBlank(sPath)
            Catch ex As Exception
                writeMessage("Error in removeSubFolderPath: " & ex.Message, DORLEMEX, ITHit.WebDAV.Logger.LogLevel.Error)
                ' Any failure yields an empty string rather than the input path.
                Return ""
            End Try
        Else
            ' With no SubFolderPath set, the path is returned untouched.
            Return path
        End If
    End Function

    Public ReadOnly Property serverVersion() As String
        Get
            Return System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString
        End Get
    End Property

    Function httpHeadersToString(ByVal request As System.Web.HttpRequest) As String
        Return convertHeadersToString(request.Headers)
    End Function

    Private Function convertHeadersToString(ByVal coll As _
            System.Collections.Specialized.NameValueCollection) As String
        Dim h As String = ""
        Dim i, j As Integer
        Dim aKeys(), aValues() As String
        'Get header names.
        aKeys = coll.AllKeys
        For i = 0 To aKeys.GetUpperBound(0)
            h += "Key: " & aKeys(i) & vbCrLf
            'Get all values under this header.
            aValues = coll.GetValues(i)
            For j = 0 To aValues.GetUpperBound(0)
                h += "    Value " & CStr(j) & ": " & aValues(j) & vbCrLf
            Next
        Next
        Return h
    End Function

    Sub writeMessage(ByVal message As String, ByVal DORLEMEX As DORLEMEXInterface, Optional ByVal level As ITHit.WebDAV.Logger.LogLevel = ITHit.WebDAV.Logger.LogLevel.Debug)
        ' Debug-level messages are written only when the Debug setting is on. All other levels are
        ' always written.
        If Not level = ITHit.WebDAV.Logger.LogLevel.Debug Or isDebug Then
            If Not DORLEMEX Is Nothing Then
                ' Messages tied to a request with a log key carry that key after the timestamp.
                If Not DORLEMEX.logKey = Guid.Empty Then
                    ITHit.WebDAV.Logger.FileLogger.WriteMessage(Now.ToString & " " & DORLEMEX.logKey.ToString & " --> " & message, level)
                    Exit Sub
                End If
            End If
            ITHit.WebDAV.Logger.FileLogger.WriteMessage(Now.ToString & " " & message, level)
        End If
    End Sub

    Public Class MimeTypeItem
        Public extension As String
        Public mimeType As String

        Public Sub New(ByVal extension As String, ByVal mimeType As String)
            Me.extension = extension
            Me.mimeType = mimeType
        End Sub
    End Class

    Function getMimeTypes() As MimeTypeItem()
        Dim myApp As HttpApplicationState = HttpContext.Current.Application
        ' The list is loaded once and kept in application state, so edits to MimeTypes.xml are not
        ' seen while a cached value is present.
        If myApp.Item("MimeTypes") Is Nothing Then
            Try
                Dim u As New Utilities
                Dim rootPath As String = HttpContext.Current.Server.MapPath("~")
                Dim myDoc As New XmlDocument
                myDoc.Load(u.EndsWith(rootPath, "\") & "MimeTypes.xml")
                Dim myMimeTypes As XmlNodeList = myDoc.SelectSingleNode("MimeTypes").ChildNodes
                ' VB array bounds are inclusive, so this holds exactly Count items.
                Dim result(myMimeTypes.Count - 1) As MimeTypeItem
                Dim i As Integer = 0
                For Each node As XmlNode In myMimeTypes
                    result(i) = New MimeTypeItem(u.XMLGetAttrValue(node, "ext"), u.XMLGetAttrValue(node, "mimeType"))
                    i += 1
                Next
                myApp.Item("MimeTypes") = result
                Return result
            Catch ex As Exception

                writeMessage("Error loading MIME types: " & ex.Message, Nothing)
                ' Two slots are allocated but only the first is filled, so callers receive a
                ' Nothing entry. This fallback is cached too, so the XML file is not read again
                ' while it stays in application state.
                Dim result(1) As MimeTypeItem
                result(0) = New MimeTypeItem("mp4", "video/mp4")
                myApp.Item("MimeTypes") = result
                Return result
            End Try
        Else
            Try
                writeMessage("MIME Types already in application variable.", Nothing)
                ' TryCast gives Nothing if the cached object is not a MimeTypeItem array.
                Return TryCast(myApp.Item("MimeTypes"), MimeTypeItem())
            Catch ex As Exception
                writeMessage("Error loading MIME types: " & ex.Message, Nothing)
                Return (New System.Collections.ArrayList).ToArray(GetType(MimeTypeItem))
            End Try
        End If
    End Function

    ' Replaces any invalid characters and remove leading dots
    ' That can be used to present any program to execute attack 
    Function safeFileName(ByVal fileName As String) As String
        ' Every character other than ASCII letters, digits, underscore, dot and hyphen becomes an
        ' underscore, so "my file/v1.doc" becomes "my_file_v1.doc" and no path separator survives.
        Return replaceMultipleDots(System.Text.RegularExpressions.Regex.Replace(fileName, "[^a-zA-Z0-9_.-]", "_"))
    End Function

    Private Function replaceMultipleDots(ByVal fileName As String) As String
        Dim firstDot As Integer = fileName.IndexOf("..")
        If firstDot < 0 Then Return fileName

        Dim lastDot As Integer = fileName.Length
        For i = firstDot To fileName.Length - 1
            If fileName.Substring(i, 1) <> "." Then
                lastDot = i
                Exit For
            End If
        Next

        ' numDots is the length of the first run of two or more dots, and every run of exactly
        ' that many dots becomes one dot, so "report...v2" gives "report.v2".
        Dim numDots As Integer = lastDot - firstDot

        Dim dots As String = New String(".", numDots)
        Return fileName.Replace(dots, ".")
    End Function

End Module
