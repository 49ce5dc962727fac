' Keeps the database's WebDAV file records in step with what the server holds, and carries out
' file and folder deletes, renames, moves and copies through stored procedures. The two update
' methods first clear tWebDavFile_FromServer for a project or a company, then walk the server
' folder tree through insertFileRecord, then run the verify procedure. The other methods act on
' the public projectKey, companyKey and userKey fields, so callers set these before calling. All
' methods share one DAL object, and each clears its parameter list with RemoveParameters before
' adding its own.
Imports System.Data.SqlClient
Imports System.Web
Imports com.TheSilentGroup
Public Class WebDAVFileSync
    ''' <summary>
    ''' This single DAL instance is reused by every method, and its parameter list lives on between
    ''' calls, which is why each query first calls RemoveParameters.
    ''' </summary>
    Private d As New DAL
    Private u As New Utilities
    Private f As New Functions
    Public projectKey As Long
    ''' <summary>
    ''' When this is not 0, moveCopy reads the source folder's file list from this project instead
    ''' of from projectKey.
    ''' </summary>
    Public srcProjectKey As Long = 0
    Public companyKey As Long
    Public userKey As Long
    Public response As Fluorine.ASObject

    ''' <summary>
    ''' The first half lists projects of active companies that are neither deleted nor templates.
    ''' The second half matches campaigns, whose keys are stored negated: ProjectKey -42 matches
    ''' CampaignKey 42. Ordering by key puts the campaign rows with negative keys first.
    ''' </summary>
    Public Function getProjectKeyList() As DataTable
        Dim sql As String = "Select DISTINCT f.ProjectKey, f.CompanyKey FROM tWebDavFile f (NOLOCK) " & _
        "INNER JOIN tCompany c (NOLOCK) On f.CompanyKey = c.CompanyKey  " & _
        "INNER JOIN tProject p (NOLOCK) On f.ProjectKey = p.ProjectKey  " & _
        "WHERE ISNULL(c.Active, 0) = 1  " & _
        "And ISNULL(p.Deleted, 0) = 0 " & _
        "And ISNULL(p.Template, 0) = 0  " & _
        "UNION ALL  " & _
        "Select DISTINCT f.ProjectKey, f.CompanyKey  " & _
        "From tWebDavFile f (NOLOCK)  " & _
        "INNER Join tCompany c (NOLOCK) On f.CompanyKey = c.CompanyKey   " & _
        "INNER Join tCampaign p (NOLOCK) On f.ProjectKey * -1 = p.CampaignKey   " & _
        "WHERE ISNULL(c.Active, 0) = 1  ORDER BY f.ProjectKey "

        d.RemoveParameters(False)
        Return d.ExecuteDataTable(CommandType.Text, sql)
    End Function


    Public Function updateFoldersPerProject() As Long
        ' This starts as companyKey but is replaced below by the company that owns the project or
        ' campaign.
        Dim currentCompanyKey As Long = companyKey
        Dim sql As String = "DELETE FROM tWebDavFile_FromServer WHERE ProjectKey = " & projectKey
        d.ExecNonQuery(CommandType.Text, sql, True)
        ' A negative key marks a campaign, so the sign is flipped before the campaign row is
        ' looked up.
        If projectKey < 0 Then
            currentCompanyKey = u.getASObjectFromDataRow(f.GetCampaignRow(projectKey * -1), False)("CompanyKey")
        Else
            currentCompanyKey = u.getASObjectFromDataRow(f.GetProjectRow(projectKey), False)("CompanyKey")
        End If
        Dim serverOptions As WebDAVServerOptions = f.GetWebDAVServerOptions(currentCompanyKey, 0)
        ' Any failure while listing or inserting returns the company key instead of 0, so a
        ' nonzero result names the company that failed. The rows already deleted and inserted stay
        ' as they are, and updateFileInfo is not run.
        Try
            Dim wd As New WebDAV(userKey, currentCompanyKey, HttpContext.Current.Server, response, projectKey, serverOptions.optionsString, 0)
            Dim sver As String = wd.getServerVersion
            ' This lists the top level of the project folder. Each folder is passed on with its
            ' name as the path and recursed into, while top-level files are stored with an empty
            ' path.
            Dim children() As Fluorine.ASObject = wd.getFolderItems("", "", True, False)
            For Each item As Fluorine.ASObject In children
                If item("Type") = "folder" Then
                    insertFileRecord(item, item("Name"), projectKey, currentCompanyKey, wd)
                Else
                    insertFileRecord(item, "", projectKey, currentCompanyKey, wd)
                End If
            Next
            updateFileInfo(currentCompanyKey)
            Return 0
        Catch ex As Exception
            Return currentCompanyKey
        End Try
    End Function

    ''' <summary>
    ''' Works like updateFoldersPerProject, but for every project that has rows in tWebDavFile for
    ''' companyKey, using one set of server options for all of them. The first failure ends the loop
    ''' and returns companyKey.
    ''' </summary>
    Public Function updateFoldersPerCompany() As Long
        Dim sql As String = "DELETE FROM tWebDavFile_FromServer WHERE CompanyKey = " & companyKey
        d.ExecNonQuery(CommandType.Text, sql, True)
        Dim serverOptions As WebDAVServerOptions = f.GetWebDAVServerOptions(companyKey, 0)
        sql = "SELECT DISTINCT ProjectKey FROM tWebDavFile (NOLOCK) WHERE CompanyKey = " & companyKey
        d.RemoveParameters(False)
        Dim dt As DataTable = d.ExecuteDataTable(CommandType.Text, sql)
        Try
            For Each dr As DataRow In dt.Rows
                ' This local variable hides the projectKey field, so the field is left unchanged;
                ' a null ProjectKey becomes 0.
                Dim projectKey As Long = u.OverrideNull(dr("ProjectKey"), 0)
                Dim wd As New WebDAV(userKey, companyKey, HttpContext.Current.Server, response, projectKey, serverOptions.optionsString, 0)
                Dim sver As String = wd.getServerVersion
                Dim children() As Fluorine.ASObject = wd.getFolderItems("", "", True, False)
                For Each item As Fluorine.ASObject In children
                    If item("Type") = "folder" Then
                        insertFileRecord(item, item("Name"), projectKey, companyKey, wd)
                    Else
                        insertFileRecord(item, "", projectKey, companyKey, wd)
                    End If
                Next
            Next
            updateFileInfo(companyKey)
            Return 0
        Catch ex As Exception
            Return companyKey
        End Try
    End Function


    ''' <summary>
    ''' Walks folders recursively and inserts one row per file, with Verified set to 0. The path is
    ''' relative to the project root and joined with "/": a.pdf in folder Docs/Old is stored with
    ''' Path "Docs/Old" and FileName "a.pdf". Folders themselves get no row.
    ''' </summary>
    Public Sub insertFileRecord(ByVal item As Fluorine.ASObject, ByVal path As String, _
                                   ByVal projectKey As Long, ByVal currentCompanyKey As Long, ByVal wd As WebDAV)
        Dim sql As String = ""
        If item("Type") = "folder" Then
            Dim children() As Fluorine.ASObject = wd.getFolderItems(path, "", True, False)
            For Each subItem As Fluorine.ASObject In children
                If subItem("Type") = "folder" Then
                    insertFileRecord(subItem, path + "/" & subItem("Name"), projectKey, currentCompanyKey, wd)
                Else
                    insertFileRecord(subItem, path, projectKey, currentCompanyKey, wd)
                End If
            Next
        Else
            ' The company and project keys are numbers joined into the SQL text, while the values
            ' that come from the server go in as parameters.
            sql = "INSERT INTO tWebDavFile_FromServer (CompanyKey" + vbCrLf + _
                   "               ,ProjectKey" + vbCrLf + _
                   "               ,Path" + vbCrLf + _
                   "               ,FileName" + vbCrLf + _
                   "               ,LastModified" + vbCrLf + _
                   "               ,FileSize" + vbCrLf + _
                   "               ,Verified) VALUES" + vbCrLf + _
                   "               (" & currentCompanyKey & vbCrLf + _
                   "               ," & projectKey & vbCrLf + _
                   "               ,@Path" + vbCrLf + _
                   "               ,@FileName" + vbCrLf + _
                   "               ,@LastModified" + vbCrLf + _
                   "               ,@FileSize" + vbCrLf + _
                   "               , 0)"
            d.RemoveParameters(False)
            d.AddParameter("@Path", u.OverrideBlank(path), 0, 0)
            d.AddParameter("@FileName", u.OverrideBlank(item("Name")), 0, 0)
            d.AddParameter("@LastModified", u.OverrideBlank(item("LastModified")), 0, 0)
            d.AddParameter("@FileSize", u.OverrideBlank(item("Size"), 0, ""), 0, 0)
            d.ExecNonQuery(CommandType.Text, sql, True)
        End If
    End Sub


    ''' <summary>
    ''' Runs once for the whole company after all rows have been inserted; the comparison against
    ''' the stored file list happens inside the procedure.
    ''' </summary>
    Private Sub updateFileInfo(ByVal currentCompanyKey As Long)
        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", SqlDbType.Int, 16, currentCompanyKey, 0, 0)
        d.ExecNonQuery(CommandType.StoredProcedure, "sptWebDavFileUpdateVerified", True)
    End Sub

  
    ''' <summary>
    ''' Returns the database rows for one folder of projectKey, with an empty path by default,
    ''' converted from a table into an array.
    ''' </summary>
    Public Function getList(Optional ByVal path As String = "") As Array
        d.RemoveParameters(False)
        d.AddParameter("@ProjectKey", projectKey, 0, 0)
        d.AddParameter("@Path", path, 0, 0)
        Dim dt As DataTable = d.ExecuteDataTable("sptWebDavFileGetList")
        Return u.getArrayFromDataTable(dt)
    End Function

    ''' <summary>
    ''' Copies database details onto the server listing. infoList is keyed by lower-cased FileName,
    ''' and the first row wins when names repeat. Only fileList entries whose typeField equals
    ''' fileTypeConstant are looked up, by their lower-cased nameField. Matching uses the name
    ''' alone, not the folder. Every fileList entry is returned in its original order, whether
    ''' matched or not.
    ''' </summary>
    Public Function mergeFileInfo(ByRef fileList As Array, ByRef infoList As Array, _
                                    Optional ByVal nameField As String = "Name", _
                                    Optional ByVal typeField As String = "Type", _
                                    Optional ByVal fileTypeConstant As String = "resource") As Array

        Dim fileDict As New Hashtable
        Dim key As String
        For Each fileInfo As Fluorine.ASObject In infoList
            key = u.OverrideBlank(fileInfo("FileName")).ToLower
            If Not fileDict.Contains(key) Then
                fileDict.Add(key, fileInfo)
            End If
        Next

        Dim result As New ArrayList
        For Each fileItem As Fluorine.ASObject In fileList
            If u.OverrideBlank(fileItem(typeField)) = fileTypeConstant Then
                key = u.OverrideBlank(fileItem(nameField)).ToLower
                If fileDict.Contains(key) Then
                    Dim fileInfo As Fluorine.ASObject = fileDict(key)
                    fileItem("FileKey") = u.OverrideBlank(fileInfo("FileKey"))
                     ' The server date is replaced only when the database value is a date, and
                     ' IsUTC then marks the value as coming from the database.
                     If IsDate(fileInfo("LastModified")) Then
                        fileItem("LastModified") = fileInfo("LastModified")
                        fileItem("IsUTC") = True
                     End If
                   
                    fileItem("LastModifiedName") = u.OverrideBlank(fileInfo("LastModifiedName"))
                    fileItem("Description") = u.OverrideBlank(fileInfo("Description"))
                    If IsDate(fileInfo("UploadDate")) Then fileItem("UploadDate") = fileInfo("UploadDate")
                    fileItem("UploadedBy") = u.OverrideBlank(fileInfo("UploadedBy"))
                End If
            End If
            ' Entries are changed in place, so the objects inside fileList carry the new keys too.
            result.Add(fileItem)
        Next
        Return result.ToArray
    End Function

    ''' <summary>
    ''' When fileName is empty, path holds the full file path and is split at the last "/":
    ''' "Docs/a.pdf" gives folder "Docs" and name "a.pdf", while "a.pdf" gives an empty folder.
    ''' </summary>
    Public Sub deleteFile(ByVal path As String, Optional ByVal fileName As String = "")
        If fileName.Length = 0 Then
            Dim folderPath As String = ""
            splitFileNameAndPath(path, folderPath, fileName)
            path = folderPath
        End If
        d.RemoveParameters(False)
        d.AddParameter("@ProjectKey", projectKey, 0, 0)
        d.AddParameter("@Path", path, 0, 0)
        d.AddParameter("@FileName", fileName, 0, 0)
        d.ExecNonQuery("sptWebDavFileDelete")
    End Sub

    Public Sub deleteFolder(ByVal path As String)
        d.RemoveParameters(False)
        d.AddParameter("@ProjectKey", projectKey, 0, 0)
        d.AddParameter("@Path", path, 0, 0)
        d.ExecNonQuery("sptWebDavFileDelete")
    End Sub

    ''' <summary>
    ''' The file stays in its folder and only its name changes: "Docs/a.pdf" renamed to "b.pdf"
    ''' becomes "b.pdf" in "Docs".
    ''' </summary>
    Public Sub renameFile(ByVal path As String, ByVal newName As String)
        Dim fileName As String = ""
        Dim folderPath As String = ""
        splitFileNameAndPath(path, folderPath, fileName)
        moveCopyFile(WebDAVBase.moveCopyMode.RENAME, folderPath, fileName, folderPath, newName)
    End Sub

    Public Sub renameFolder(ByVal path As String, ByVal newName As String)
        Dim parentFolder As String = ""
        Dim name As String = ""
        splitFileNameAndPath(path, parentFolder, name)
        ' newName arrives as a bare name and is placed under the old parent folder, so "Docs/Old"
        ' renamed to "New" targets "Docs/New"; a top-level folder keeps the bare name.
        If parentFolder.Length > 0 Then newName = u.EndsWith(parentFolder, "/") + newName
        moveCopy(WebDAVListItem.ListItemType.FOLDER, WebDAVBase.moveCopyMode.RENAME, path, newName)
    End Sub

    ''' <summary>
    ''' A file is split into folder and name and handled in a single procedure call. A folder is
    ''' expanded into one call per file the database holds below it, so the server is not listed
    ''' here.
    ''' </summary>
    Public Sub moveCopy(ByVal type As WebDAVListItem.ListItemType, ByVal mode As WebDAVBase.moveCopyMode, _
                            ByVal srcPath As String, ByVal destPath As String, Optional ByVal destProjectKey As Integer = 0)
        If type = WebDAVListItem.ListItemType.FILE Then
            Dim srcFolderPath As String = ""
            Dim srcFileName As String = ""
            Dim destFolderPath As String = ""
            Dim destFileName As String = ""
            splitFileNameAndPath(srcPath, srcFolderPath, srcFileName)
            splitFileNameAndPath(destPath, destFolderPath, destFileName)
            moveCopyFile(mode, srcFolderPath, srcFileName, destFolderPath, destFileName, destProjectKey)
        Else
            ' The WebDAV object is used only to get the full path prefix, which is removed from
            ' srcPath so that it matches the relative Path values stored in the database.
            Dim wd As New WebDAV(userKey, companyKey, HttpContext.Current.Server, Nothing, If(srcProjectKey = 0, projectKey, srcProjectKey), "", 0)
            d.RemoveParameters(False)
            d.AddParameter("@ProjectKey", If(srcProjectKey = 0, projectKey, srcProjectKey), 0, 0)
            srcPath = srcPath.Replace(wd.getFullPath("", True), "")
            d.AddParameter("@Path", srcPath, 0, 0)
            ' Recursive asks the listing to include files in every subfolder below srcPath.
            d.AddParameter("@Recursive", 1, 0, 0)
            Dim dv As DataView = d.ExecuteDataView("sptWebDavFileGetList")
            If d.Populated Then
                'remove the group folder name
                Dim index As Integer = srcPath.LastIndexOf("/")
                ' For a move or copy, cutting srcPath back to its parent makes each sub path begin
                ' with the folder's own name. "Docs/Old" with a file in "Docs/Old/Sub" gives
                ' "Old/Sub", so the folder is rebuilt under destPath. A rename keeps srcPath, so
                ' destPath takes the folder's place.
                If mode = WebDAVBase.moveCopyMode.RENAME Then
                ElseIf index >= 0 And index < srcPath.Length Then
                    srcPath = srcPath.Substring(0, index)
                Else
                    srcPath = ""
                End If
                For Each dr As DataRowView In dv
                    Dim subfolder As String = getSubPath(srcPath, u.OverrideNull(dr("Path")))
                    Dim destinationPath As String = ""
                    ' With destPath "Archive" and subfolder "Old/Sub", the result is
                    ' "Archive/Old/Sub". An empty subfolder, or one equal to destPath, gives
                    ' "Archive". An empty destPath keeps the subfolder as it is.
                    If destPath.Length > 0 Then
                        If subfolder.Length > 0 And destPath <> subfolder Then
                            destinationPath = u.EndsWith(destPath, "/") & subfolder
                        Else
                            destinationPath = destPath
                        End If
                    Else
                        destinationPath = subfolder
                    End If
                    Dim fileName As String = u.OverrideNull(dr("FileName"))
                    ' The file keeps its name, and it lands in destProjectKey when that is set,
                    ' otherwise in projectKey.
                    moveCopyFile(mode, u.OverrideNull(dr("Path")), fileName, destinationPath, fileName, destProjectKey)
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Makes one procedure call per file. The target project is destProjectKey when it is not 0,
    ''' otherwise projectKey, and the company and user come from the fields.
    ''' </summary>
    Private Sub moveCopyFile(ByVal mode As WebDAVBase.moveCopyMode, ByVal srcFolderPath As String, ByVal srcFileName As String, _
                            ByVal destFolderPath As String, ByVal destFileName As String, Optional ByVal destProjectKey As Integer = 0)
        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", companyKey, 0, 0)
        d.AddParameter("@Mode", mode, 0, 0)
        d.AddParameter("@ProjectKey", If(destProjectKey = 0, projectKey, destProjectKey), 0, 0)
        d.AddParameter("@SrcPath", srcFolderPath, 0, 0)
        d.AddParameter("@SrcFileName", srcFileName, 0, 0)
        d.AddParameter("@DestPath", destFolderPath, 0, 0)
        d.AddParameter("@DestFileName", destFileName, 0, 0)
        d.AddParameter("@UserKey", userKey, 0, 0)
        d.ExecNonQuery("sptWebDavMoveCopyFile")
    End Sub

    'we separate file name and file path ahead of time for the move copy function.
    Private Sub splitFileNameAndPath(ByVal filePath As String, ByRef folderPath As String, ByRef fileName As String)
        ' When there is no "/", folderPath keeps the caller's value, which every caller here sets
        ' to "". A trailing slash, as in "Docs/", gives an empty file name.
        Dim index As Integer = filePath.LastIndexOf("/")
        If index >= 0 And index < filePath.Length Then
            folderPath = filePath.Substring(0, index)
            fileName = filePath.Substring(index + 1)
        Else
            fileName = filePath
        End If
        Return
    End Sub

    ''' <summary>
    ''' Removes parentPath and the "/" after it from path: parent "Docs" with path "Docs/Old/Sub"
    ''' gives "Old/Sub", an equal path gives "", and a path that does not start with parentPath
    ''' comes back unchanged.
    ''' </summary>
    Private Function getSubPath(ByVal parentPath As String, ByVal path As String) As String
        parentPath = u.OverrideBlank(parentPath)
        path = u.OverrideBlank(path)
        If parentPath.Length = 0 Then Return path
        If path.StartsWith(parentPath) Then
            If path.Length > parentPath.Length Then
                Return path.Substring(parentPath.Length + 1)
            Else
                Return ""
            End If
        Else
            Return path
        End If
    End Function

End Class
