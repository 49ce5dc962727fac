''' <summary>
''' Looks up a user's WebDAV folder permissions for a project through the sptWebDavSecurityGet
''' stored procedure. init, or the three-argument constructor, sets the user key, and projectKey
''' must be set before a query, since both are sent as parameters. getSecurityForPath turns the
''' first row for one folder into a WebDAVSecurityItem. getSecurityList wraps all rows in a
''' WebDAVSecurityList, which can derive the folders to hide below a starting path.
''' </summary>
Public Class WebDAVSecurity
    Private userKey As Long
    Private companyKey As Long
    Private d As New DAL
    Public Property projectKey As Long
    Public Sub New()
        'default constructor
    End Sub
    ''' <summary>
    ''' Initiates a project-level WebDAVSecurity object.
    ''' </summary>
    ''' <param name="userKey">User executing the WebDAV action</param>
    ''' <param name="companyKey">Company account for WebDAV action</param>
    ''' <param name="projectKey">Project holding the requested file structure</param>
    ''' <remarks></remarks>
    Public Sub New(userKey As Long, companyKey As Long, projectKey As Long)
        init(userKey, companyKey)
        Me.projectKey = projectKey
    End Sub

    Public Sub init(userKey As Long, companyKey As Long)
        Me.userKey = userKey
        Me.companyKey = companyKey
    End Sub
    ''' <summary>
    ''' Strips fileName off the end of path to get its folder: "/Docs/a.pdf" with "a.pdf" gives
    ''' "/Docs/". If fileName is longer than path, the Substring throws, the error is ignored and
    ''' path is used unchanged. Only the first returned row counts. With no rows the item is built
    ''' from Nothing, leaving every permission False.
    ''' </summary>
    Public Function getSecurityForPath(Optional fileName As String = "", Optional path As String = "") As WebDAVSecurityItem
        If fileName.Length > 0 Then
            Try
                path = path.Substring(0, path.Length - fileName.Length)
            Catch ex As Exception

            End Try

        End If
        Dim secResults As Array = getSecurity(path)
        Dim row As com.TheSilentGroup.Fluorine.ASObject = Nothing
        If secResults.Length > 0 Then
            row = secResults(0)
        End If
        Return New WebDAVSecurityItem(row)
    End Function
    Public Function getSecurityList() As WebDAVSecurityList
        Dim list As Array = getSecurity()
        Return New WebDAVSecurityList(list)
    End Function
    Private Function getSecurity(Optional path As String = Nothing) As Array
        Dim getAll As Boolean = (path Is Nothing)
        With d
            ' The DAL object is kept per instance, so earlier parameters are cleared before new
            ' ones are added.
            .RemoveParameters(False)
            .AddParameter("@UserKey", userKey, 0, 0)
            .AddParameter("@ProjectKey", projectKey, 0, 0)
            .AddParameter("@Path", IIf(getAll, DBNull.Value, path), 0, 0)
            Dim dt As DataTable = .ExecuteDataTable("sptWebDavSecurityGet")
            ' Rows come back as an array whose items callers treat as ASObject rows.
            Return RemoteObjectRequest.getArrayFromDataTable(dt, False)

        End With
    End Function
End Class
Public Class WebDAVSecurityItem
    Private u As New Utilities
    Public ReadOnly Property row As com.TheSilentGroup.Fluorine.ASObject
    Public allAccess As Boolean
    Public projectKey As Long
    Public path As String
    Public addFolder As Boolean
    Public deleteFolder As Boolean
    Public renameMoveFolder As Boolean
    Public viewFolder As Boolean
    Public modifyFolderSecurity As Boolean
    Public addFile As Boolean
    Public updateFile As Boolean
    Public deleteFile As Boolean
    Public renameMoveFile As Boolean

    ''' <summary>
    ''' Passing False leaves every flag False and path Nothing; passing True grants every flag with
    ''' an empty path.
    ''' </summary>
    Public Sub New(allAccess As Boolean) 'Construct all access
        Me.allAccess = allAccess
        If allAccess Then
            addFolder = True
            deleteFolder = True
            renameMoveFolder = True
            viewFolder = True
            modifyFolderSecurity = True

            addFile = True
            updateFile = True
            deleteFile = True
            renameMoveFile = True
            path = ""
        End If

    End Sub
    ''' <summary>
    ''' A row with AllAccess set grants every flag and ignores the other columns, so projectKey
    ''' stays 0. Otherwise each column is read, with blanks turning into 0 or False.
    ''' </summary>
    Public Sub New(row As com.TheSilentGroup.Fluorine.ASObject)
        If row IsNot Nothing Then
            _row = row
            allAccess = u.DBBool(u.OverrideBlank(row("AllAccess"), 0, ""))
            If allAccess Then
                addFolder = True
                deleteFolder = True
                renameMoveFolder = True
                viewFolder = True
                modifyFolderSecurity = True

                addFile = True
                updateFile = True
                deleteFile = True
                renameMoveFile = True
                path = ""
            Else
                projectKey = u.OverrideBlank(row("ProjectKey"), 0, "")
                path = u.OverrideBlank(row("Path"))
                addFolder = u.DBBool(u.OverrideBlank(row("AddFolder"), 0, ""))
                deleteFolder = u.DBBool(u.OverrideBlank(row("DeleteFolder"), 0, ""))
                renameMoveFolder = u.DBBool(u.OverrideBlank(row("RenameMoveFolder"), 0, ""))
                viewFolder = u.DBBool(u.OverrideBlank(row("ViewFolder"), 0, ""))
                modifyFolderSecurity = u.DBBool(u.OverrideBlank(row("ModifyFolderSecurity"), 0, ""))

                addFile = u.DBBool(u.OverrideBlank(row("AddFile"), 0, ""))
                updateFile = u.DBBool(u.OverrideBlank(row("UpdateFile"), 0, ""))
                deleteFile = u.DBBool(u.OverrideBlank(row("DeleteFile"), 0, ""))
                renameMoveFile = u.DBBool(u.OverrideBlank(row("RenameMoveFile"), 0, ""))
            End If

        End If
    End Sub
    ''' <summary>
    ''' True for a restricted row with no project key, that is, a company-wide default. All-access
    ''' items are never company defaults even though their projectKey is 0.
    ''' </summary>
    Public ReadOnly Property companyDefault As Boolean
        Get
            Return (Not allAccess And projectKey = 0)
        End Get
    End Property

End Class

Public Class WebDAVSecurityList
    Private pathList As New ArrayList
    Public ReadOnly Property rawList As Array
    ''' <summary>
    ''' Keeps the raw rows and wraps each in a WebDAVSecurityItem in the stored order, which
    ''' getFolderExcludedList walks.
    ''' </summary>
    Public Sub New(arr As Array)
        _rawList = arr
        For Each row As com.TheSilentGroup.Fluorine.ASObject In arr
            pathList.Add(New WebDAVSecurityItem(row))
        Next
    End Sub
    Public ReadOnly Property list As Array
        Get
            ' ToArray returns a new array each time, so changes to it leave pathList untouched.
            list = pathList.ToArray
        End Get
    End Property
    ''' <summary>
    ''' Returns an array of WebDAVSecurityItems that exclude the entire folder structure from view, used to obfuscate the entire WebDAV structure to force the user start at the highest allowed granular folder and cannot view higher company/project level files
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function getFolderExcludedList(Optional startingPath As String = "") As Array
        ' Walks items in stored order, comparing paths case-insensitively. An item whose path
        ' begins with startingPath opens a run. The run ends at the next item at least as long as
        ' startingPath that does not begin with it, and can open again later. Inside a run, items
        ' without viewFolder are returned. An item shorter than startingPath neither opens nor
        ' ends a run. An empty startingPath puts every item in the run, giving all non-viewable
        ' folders.
        Dim ret As New ArrayList
        Dim foundStarting As Boolean = startingPath = ""
        startingPath = startingPath.ToUpper
        For Each secItem As WebDAVSecurityItem In pathList
            If Not foundStarting Then
                If startingPath.Length <= secItem.path.Length Then
                    If secItem.path.ToUpper.Substring(0, startingPath.Length) = startingPath Then
                        foundStarting = True
                    End If
                End If
            End If
            If foundStarting Then
                If startingPath.Length <= secItem.path.Length Then
                    If secItem.path.ToUpper.Substring(0, startingPath.Length) <> startingPath Then
                        foundStarting = False
                    End If
                End If
                If foundStarting Then
                    If Not secItem.viewFolder Then
                        ret.Add(secItem)
                    End If
                End If
            End If
        Next
        Return ret.ToArray
    End Function
    ''' <summary>
    ''' Keys the excluded items by upper-case path. For duplicate paths the first item in list order
    ''' is kept.
    ''' </summary>
    Public Function getFolderExcludedHashTable(Optional startingPath As String = "") As Hashtable
        Dim ret As New Hashtable
        Dim arr As Array = getFolderExcludedList(startingPath)
        For Each item As WebDAVSecurityItem In arr
            If Not ret.ContainsKey(item.path.ToUpper) Then
                ret.Add(item.path.ToUpper, item)
            End If
        Next
        Return ret
    End Function
End Class
