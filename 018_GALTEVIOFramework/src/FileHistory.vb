' Keeps a project's stored WebDAV file records in step with file operations by calling stored
' procedures through one shared DAL. getList reads the stored rows, and mergeFileInfo folds such
' rows into a directory listing by file name. File renames and moves end in one moveCopyFile call,
' while folder renames and moves expand into one moveCopyFile call per file row under the folder.
' projectKey, srcProjectKey, companyKey and userKey are read at call time, so they must be set
' first.
Imports com.TheSilentGroup.Fluorine

Public Class FileHistory

  ''' <summary>
  ''' Shared by every method; each procedure call first clears its parameters with
  ''' RemoveParameters(False), so the procedure gets only the parameters added after that.
  ''' </summary>
  Dim d As New DAL
  Dim u As New Utilities

  Public projectKey As Long
  ''' <summary>
  ''' Source project for moves and copies; 0 means the source is projectKey.
  ''' </summary>
  Public srcProjectKey As Long = 0

  Public companyKey As Long
  Public userKey As Long

  Function getList(Optional ByVal path As String = "") As Array

    d.RemoveParameters(False)
    d.AddParameter("@ProjectKey", projectKey, 0, 0)
    d.AddParameter("@Path", path, 0, 0)
    Return u.getArrayFromDataTable(d.ExecuteDataTable("sptWebDavFileGetList"))

  End Function

  ''' <summary>
  ''' Indexes infoList by lower-cased FileName, then matches each fileList entry whose typeField
  ''' equals fileTypeConstant by its lower-cased nameField, so "Report.PDF" in the listing matches a
  ''' stored "report.pdf".
  ''' </summary>
  Function mergeFileInfo(ByRef fileList As Array, ByRef infoList As Array, _
                         Optional ByVal nameField As String = "Name", _
                         Optional ByVal typeField As String = "Type", _
                         Optional ByVal fileTypeConstant As String = "resource") As Array

    Dim fileInfos As New Hashtable
    Dim infoHash As ASObject
    Dim key As String

    For Each infoHash In infoList
      key = u.OverrideBlank(infoHash("FileName")).ToLower
      ' If two infoList rows share a name apart from case, the first is kept.
      If Not fileInfos.Contains(key) Then fileInfos.Add(key, infoHash)
    Next

    Dim newList As New ArrayList
    For Each fileHash As ASObject In fileList
      If u.OverrideBlank(fileHash(typeField)) = fileTypeConstant Then
        key = u.OverrideBlank(fileHash(nameField)).ToLower
        If fileInfos.Contains(key) Then
          infoHash = fileInfos(key)
          fileHash("FileKey") = u.OverrideBlank(infoHash("FileKey"))
          ' Dates are copied only when they hold a date, otherwise the listing keeps its own
          ' value; a stored LastModified also marks the entry IsUTC.
          If IsDate(infoHash("LastModified")) Then
            fileHash("LastModified") = infoHash("LastModified")
            fileHash("IsUTC") = True
          End If
          fileHash("LastModifiedName") = u.OverrideBlank(infoHash("LastModifiedName"))

          fileHash("Description") = u.OverrideBlank(infoHash("Description"))
          If IsDate(infoHash("UploadDate")) Then fileHash("UploadDate") = infoHash("UploadDate")
          fileHash("UploadedBy") = u.OverrideBlank(infoHash("UploadedBy"))
        End If
      End If

      ' Every entry is returned in its original order, and folders and unmatched files pass
      ' through without the extra fields.
      newList.Add(fileHash)
    Next

    Return newList.ToArray

  End Function

  Sub deleteFile(ByVal path As String, Optional ByVal fileName As String = "")

    ' With no fileName, the path is split as a full file path: "docs/a/report.pdf" becomes path
    ' "docs/a" and file "report.pdf".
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

  Sub deleteFolder(ByVal path As String)

    d.RemoveParameters(False)
    d.AddParameter("@ProjectKey", projectKey, 0, 0)
    d.AddParameter("@Path", path, 0, 0)
    d.ExecNonQuery("sptWebDavFileDelete")

  End Sub

  ''' <summary>
  ''' Renames in place, with the same folder as source and destination; destProjectKey stays 0, so
  ''' the record keeps projectKey.
  ''' </summary>
  Sub renameFile(ByVal path As String, ByVal newName As String)

    Dim fileName As String = ""
    Dim folderPath As String = ""

    splitFileNameAndPath(path, folderPath, fileName)

    moveCopyFile(WebDAVBase.moveCopyMode.RENAME, folderPath, fileName, folderPath, newName)

  End Sub

  Sub renameFolder(ByVal path As String, ByVal newName As String)

    Dim fileName As String = ""
    Dim folderPath As String = ""

    splitFileNameAndPath(path, folderPath, fileName)
    ' Turns newName into a sibling path: renaming "docs/old" to "new" gives "docs/" and "new"
    ' joined by u.EndsWith, and a top-level folder keeps newName as given.
    If folderPath.Length > 0 Then newName = u.EndsWith(folderPath, "/") & newName

    moveCopy(WebDAVListItem.ListItemType.FOLDER, WebDAVBase.moveCopyMode.RENAME, path, newName)

  End Sub

  Sub moveCopy(ByVal type As WebDAVListItem.ListItemType, ByVal mode As WebDAVBase.moveCopyMode, _
                      ByVal srcPath As String, ByVal destPath As String, Optional ByVal destProjectKey As Integer = 0)

    Dim srcWebDAV As New WebDAV(userKey, companyKey, System.Web.HttpContext.Current.Server, Nothing, If(srcProjectKey = 0, projectKey, srcProjectKey), "", 0)
    Dim destWebDAV As New WebDAV(userKey, companyKey, System.Web.HttpContext.Current.Server, Nothing, projectKey, "", 0)

    ' Both paths lose their project's WebDAV full-path prefix, so callers may pass either full or
    ' relative paths.
    srcPath = srcPath.Replace(srcWebDAV.getFullPath("", True), "")
    destPath = destPath.Replace(destWebDAV.getFullPath("", True), "")

    If type = WebDAVListItem.ListItemType.FILE Then
      Dim srcFolderPath As String = ""
      Dim srcFileName As String = ""
      Dim destFolderPath As String = ""
      Dim destFileName As String = ""

      splitFileNameAndPath(srcPath, srcFolderPath, srcFileName)
      splitFileNameAndPath(destPath, destFolderPath, destFileName)

      moveCopyFile(mode, srcFolderPath, srcFileName, destFolderPath, destFileName, destProjectKey)
    Else
      Dim origSrcPath As String = srcPath

      ' A folder is expanded: the file rows under srcPath are listed recursively from the source
      ' project, and each row is moved or copied under its own file name.
      d.RemoveParameters(False)
      d.AddParameter("@ProjectKey", If(srcProjectKey = 0, projectKey, srcProjectKey), 0, 0)
      d.AddParameter("@Path", srcPath, 0, 0)
      d.AddParameter("@Recursive", 1L, 0, 0)
      Dim dt As DataView = d.ExecuteDataView("sptWebDavFileGetList")

      If d.Populated Then
        ' srcPath is cut back to its parent so that getSubPath keeps the folder's own name;
        ' rootDestPath is the destination's parent, or Nothing when the destination has no "/".
        Dim last As Integer = srcPath.LastIndexOf("/")
        If last >= 0 And last < srcPath.Length Then
          srcPath = srcPath.Substring(0, last)
        End If

        last = destPath.LastIndexOf("/")
        Dim rootDestPath As String = Nothing
        If last >= 0 And last < destPath.Length Then
          rootDestPath = destPath.Substring(0, last)
        End If

        For Each dr As DataRowView In dt
          Dim subPath As String = getSubPath(srcPath, u.OverrideNull(dr("Path")))
          Dim newDestPath As String

          ' Moving "a/b" into "c" gives srcPath "a" and subPath "b/x" for row "a/b/x", so the
          ' destination is "c" joined with "b/x". Renaming "docs/old" to "docs/new" makes
          ' rootDestPath equal srcPath ("docs"), so the next branch rewrites row "docs/old/sub" to
          ' "docs/new/sub".
          If destPath.Length > 0 Then
            If subPath.Length > 0 And destPath <> subPath And rootDestPath <> srcPath Then
              newDestPath = u.EndsWith(destPath, "/") & subPath
            ElseIf origSrcPath.Length > 0 And destPath.Length > 0 And origSrcPath <> destPath Then
              newDestPath = dr("Path").Replace(origSrcPath, destPath)
            Else
              newDestPath = destPath
            End If
          Else
            newDestPath = subPath
          End If

          Dim fileName As String = u.OverrideNull(dr("FileName"))
          moveCopyFile(mode, u.OverrideNull(dr("Path")), fileName, newDestPath.Replace(destWebDAV.getFullPath("", True), ""), fileName, destProjectKey)
        Next
      End If
    End If


  End Sub

  Private Sub moveCopyFile(ByVal mode As WebDAVBase.moveCopyMode, ByVal srcFolderPath As String, ByVal srcFileName As String, ByVal destFolderPath As String, _
                            ByVal destFileName As String, Optional ByVal destProjectKey As Integer = 0)

    d.RemoveParameters(False)
    d.AddParameter("@CompanyKey", companyKey, 0, 0)
    d.AddParameter("@Mode", CLng(mode), 0, 0)
    ' The destination project: destProjectKey when it is non-zero, otherwise projectKey.
    d.AddParameter("@ProjectKey", If(destProjectKey = 0, projectKey, destProjectKey), 0, 0)
    d.AddParameter("@SrcPath", srcFolderPath, 0, 0)
    d.AddParameter("@SrcFileName", srcFileName, 0, 0)
    d.AddParameter("@DestPath", destFolderPath, 0, 0)
    d.AddParameter("@DestFileName", destFileName, 0, 0)
    d.AddParameter("@UserKey", userKey, 0, 0)

    ' srcProjectKey is used if set. Otherwise, when a destination project is given, the current
    ' project is the source. With neither, @SourceProjectKey is not sent.
    If srcProjectKey > 0 Then
      d.AddParameter("@SourceProjectKey", srcProjectKey, 0, 0)
    ElseIf projectKey > 0 And destProjectKey > 0 Then
      d.AddParameter("@SourceProjectKey", projectKey, 0, 0)
    End If

    d.ExecNonQuery("sptWebDavMoveCopyFile")

  End Sub

  ''' <summary>
  ''' Splits at the last "/": "a/b/c.txt" gives "a/b" and "c.txt", and a trailing slash gives an
  ''' empty file name. With no "/", the whole string becomes the file name and folderPath keeps the
  ''' caller's value.
  ''' </summary>
  Private Sub splitFileNameAndPath(ByVal filePath As String, ByRef folderPath As String, ByRef fileName As String)

    Dim last As Integer = filePath.LastIndexOf("/")
    If last >= 0 And last < filePath.Length Then
      folderPath = filePath.Substring(0, last)
      fileName = filePath.Substring(last + 1)
    Else
      fileName = filePath
    End If

  End Sub

  ''' <summary>
  ''' Drops parentPath and the one separator after it: parent "a" with path "a/b/x" gives "b/x", an
  ''' equal path gives "", and a path that does not start with the parent comes back unchanged.
  ''' </summary>
  Private Function getSubPath(ByVal parentPath As String, ByVal path As String) As String

    parentPath = u.OverrideBlank(parentPath)
    path = u.OverrideBlank(path)

    If path.StartsWith(parentPath) Then
      If path.Length > parentPath.Length Then Return path.Substring(parentPath.Length + 1)
      Return ""
    End If

    Return path

  End Function

End Class
