''' <summary>
''' Folder rights handed to the Mac WebDAV server. Its row is built from the fields when read, in
''' the column names the rights rows have, so rights set after construction go along.
''' </summary>
Public Class SecurityItem
    Inherits WebDAVSecurityItem

    Public Sub New(Optional ByVal row As ASObject = Nothing)
        MyBase.New(row)
    End Sub

    Public Shadows ReadOnly Property row As ASObject
        Get
            Dim o As New ASObject
            o("AllAccess") = allAccess
            o("ProjectKey") = projectKey
            o("Path") = If(path, "")
            o("AddFolder") = addFolder
            o("DeleteFolder") = deleteFolder
            o("RenameMoveFolder") = renameMoveFolder
            o("ViewFolder") = viewFolder
            o("ModifyFolderSecurity") = modifyFolderSecurity
            o("AddFile") = addFile
            o("UpdateFile") = updateFile
            o("DeleteFile") = deleteFile
            o("RenameMoveFile") = renameMoveFile
            Return o
        End Get
    End Property
End Class
