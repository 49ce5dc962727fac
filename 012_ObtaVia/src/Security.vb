Imports System.Web
Imports com.TheSilentGroup.Fluorine

''' <summary>
''' Resolves the current user's rights for a project path through DORLEMEX, and keeps stored rights
''' in step when paths move or are deleted.
''' </summary>
Public Class Security
    Private u As New Utilities
    Private userKey As Long
    Private companyKey As Long
    Private DORLEMEX As DORLEMEXInterface
    Private fromDORLEMEX As Boolean = False
    Private _pp As ProjectPath
    Public Sub New(ByVal DORLEMEX As DORLEMEXInterface)
        Me.DORLEMEX = DORLEMEX
    End Sub
    Public ReadOnly Property pp() As ProjectPath
        Get
            Return Me._pp
        End Get
    End Property

    Private Overloads Sub writeMessage(ByVal message As String, Optional ByVal level As ITHit.WebDAV.Logger.LogLevel = ITHit.WebDAV.Logger.LogLevel.Debug)
        Common.writeMessage(message, DORLEMEX, level)
    End Sub
    ''' <summary>
    ''' Must run before getSecurityForPath, since pp is Nothing until then.
    ''' </summary>
    Public Sub init(ByVal userKey As Long, ByVal companyKey As Long, Optional ByVal projPath As ProjectPath = Nothing, Optional ByVal fromDORLEMEX As Boolean = False)
        Me.userKey = userKey
        Me.companyKey = companyKey
        Me.fromDORLEMEX = fromDORLEMEX
        If Not projPath Is Nothing Then
            Me._pp = projPath
        Else
            Me._pp = New ProjectPath
        End If
    End Sub
    Public Function getSecurityForPath(Optional ByVal fileName As String = "", Optional ByVal path As String = "~") As SecurityItem
        If fromDORLEMEX Then 'anything that has access to the URL will have all access to the doc; WebDAV server will use these rights just to determine how to respond to the client.  All security rights are already enforced by the DORLEMEX app.
            Return New SecurityItem(True)
        End If


        ' With no project number, rights depend only on where the request URL sits under the
        ' WebDAV root.
        If path = "~" And pp.projectNumber = "" Then
            writeMessage("Security: NOT a project folder")
            'return root access only
            Dim appPath As String = HttpContext.Current.Request.ApplicationPath.ToLower
            Dim localPath As String = HttpContext.Current.Request.Url.LocalPath.ToLower
            ' Both paths lose the subfolder prefix. The two checks below make "/" and "" match in
            ' either direction.
            appPath = Common.removeSubFolderPath(DORLEMEX, appPath, "/")
            localPath = Common.removeSubFolderPath(DORLEMEX, localPath, "/")
            If appPath = "/" And localPath = "" Then
                localPath = "/"
            End If
            If localPath = "/" And appPath = "" Then
                appPath = "/"
            End If
            writeMessage("Security: appPath = " + appPath)
            writeMessage("Security: localPath = " + localPath)
            Dim si As SecurityItem = Nothing
            ' For appPath "/dav" and localPath "/dav/archive/x", relativePath becomes "archive/x",
            ' which falls under the special-folder rights.
            If localPath.IndexOf(appPath) >= 0 AndAlso localPath.Length >= appPath.Length Then
                Dim relativePath As String = localPath.Substring(appPath.Length)
                writeMessage("Security: relativePath = " + relativePath)
                If relativePath.Length > 0 AndAlso relativePath.Substring(0, 1) = "/" Then
                    If relativePath.Length = 1 Then
                        relativePath = ""
                    Else
                        relativePath = relativePath.Substring(1)
                    End If
                End If
                If relativePath = "" Then 'root of site
                    writeMessage("Security: It is the root of the WebDAV server, viewFolder is the only right.")
                    si = New SecurityItem(DirectCast(Nothing, ASObject))
                    si.viewFolder = True
                ElseIf relativePath.StartsWith("attachments") Or relativePath.StartsWith("reviews") Or relativePath.StartsWith(Common.ACTIVE_FOLDER) Or relativePath.StartsWith("archive") Then
                    writeMessage("Security: It is one of the special folders, all rights except deleteFile and deleteFolder")
                    si = New SecurityItem(True)
                    si.deleteFile = False
                    si.deleteFolder = False
                End If
            End If
            ' Any other non-project path gets a SecurityItem built from Nothing.
            Return IIf(si Is Nothing, New SecurityItem(DirectCast(Nothing, ASObject)), si)
        End If

        Dim ap As ASObject = Nothing


        'Retrieve Access Rights per Project Path
        If path = "~" Then 'means no relative path was specified; default to root path
            path = pp.path
        End If
        path = removeFileName(path, fileName)
        Dim items As Array = DORLEMEX.getSecurity(pp.projectNumber, path)
        ' Only the first returned row is used. With no rows the SecurityItem is built from
        ' Nothing.
        If items.Length > 0 Then
            'we want to know what level in the directory structure we are currently at; folders could be setup at parent levels without their permission correctly set so take the most relaxed security there is.
            writeMessage("In getSecurityForPath. viewFolder = " + u.DBBool(u.OverrideBlank(items(0)("ViewFolder"), 0, "")).ToString)
            ap = items(0)
        End If

        Return New SecurityItem(ap)
    End Function
    Public Function getProjectPath(Optional ByVal fileName As String = "") As String
        Return removeFileName(pp.path, fileName)
    End Function
    Public Function getSecurityList() As SecurityList
        Return New SecurityList(DORLEMEX.getSecurity(pp.projectNumber, Nothing))
    End Function
    ''' <summary>
    ''' Cuts as many characters as fileName has from the end without checking they match.
    ''' "docs/a.txt" with "a.txt" gives "docs/". A fileName longer than the path leaves the path
    ''' unchanged.
    ''' </summary>
    Public Function removeFileName(ByVal path As String, Optional ByVal fileName As String = "") As String
        If fileName.Length > 0 Then
            Try
                path = path.Substring(0, path.Length - fileName.Length)
            Catch ex As Exception
            End Try
        End If
        Return path
    End Function
    Public Sub updatePath(ByVal projectNumber As String, ByVal originalPath As String, ByVal newPath As String, ByVal isCopy As Boolean)
        originalPath = u.OverrideBlank(originalPath).Replace("\", "/")
        newPath = u.OverrideBlank(newPath).Replace("\", "/")
        If newPath.Length > 0 Then newPath = u.EndsWith(newPath, "/")
        Dim fileName As String
        ' Only the last segment of originalPath is appended to newPath, and a path without "/" is
        ' used whole. Backslashes were turned into "/" first, so "plans\a.dwg" contributes
        ' "a.dwg".
        Dim p As Integer = originalPath.LastIndexOf("/")
        If p >= 0 And p <= originalPath.Length Then
            fileName = originalPath.Substring(p + 1)
        Else
            fileName = originalPath
        End If
        newPath += fileName
        DORLEMEX.updateSecurityPath(projectNumber, originalPath, newPath, isCopy)
    End Sub
    Public Sub deletePath(ByVal projectNumber As String, ByVal path As String)
        ' Backslashes become "/" so the path matches the form updatePath stores.
        path = u.OverrideBlank(path).Replace("\", "/")
        DORLEMEX.deleteSecurityPath(projectNumber, path)
    End Sub

End Class
