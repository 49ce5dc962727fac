' Decides whether a MOVE request may run, setting either process or forbidden before the base
' handler takes over. When there is no source item the move goes ahead. Otherwise the destination
' header is resolved to a project path, and folders and files are checked separately. The
' rename/move right at the root is required first, and an add right on the destination folder is
' also needed when the move leaves the current folder.
Imports ITHit.WebDAV.Server

Public Class MoveHandler
    Inherits DORLEMEXMethodHandler

    Public Sub New()
    End Sub

    Public Overrides Sub ProcessRequest(ByVal request As ITHit.WebDAV.Server.Request,
                                        ByVal response As ITHit.WebDAV.Server.IResponse,
                                        ByVal item As ITHit.WebDAV.Server.IHierarchyItem)
        initRequest()
        If item Is Nothing Then
            process = True
        Else
            ' Validate destination security
            Dim destPath As String = u.OverrideBlank(request.Headers("destination"))
            Dim destProjectPath As ProjectPath = DORLEMEX.getProjectPath(destPath)
            If TypeOf item Is IFolder Then
                ' Root folder is not allowed to be renamed/moved
                Dim sourcePath As String = sec.getProjectPath("")
                ' Stripping the folder's own name from the current project path gives the folder
                ' that holds it, so it can be compared with the destination's containing folder.
                sourcePath = sec.removeFileName(sourcePath, item.Name)
                Dim destinationPath As String = destProjectPath.path
                destinationPath = sec.removeFileName(destProjectPath.path,
                                                     destProjectPath.fileName)
                If sec.getSecurityForPath("", "~").renameMoveFolder Then
                    ' The same containing folder means a rename in place, which needs only the
                    ' rename/move right.
                    If sourcePath = destinationPath Then
                        process = True
                    Else
                        ' Check if the user can add the folder to the destination folder
                        If sec.getSecurityForPath("", destinationPath).addFolder Then
                            process = True
                        Else
                            forbidden = True
                        End If
                    End If
                Else
                    forbidden = True
                End If
            Else
                ' Check for permission to change the file name
                Dim sourcePath As String = sec.getProjectPath(item.Name)
                Dim destFileName As String = destProjectPath.fileName
                Dim destinationPath As String = sec.removeFileName(destProjectPath.path,
                                                                   destFileName)
                ' The file rename right is read for the file's name at the root path "~", not at
                ' the destination folder.
                If sec.getSecurityForPath(item.Name, "~").renameMoveFile Then
                    If sourcePath = destinationPath Then
                        process = True
                    Else
                        ' Check if the user can add the file to the destination folder
                        If sec.getSecurityForPath("", destinationPath).addFile Then
                            process = True
                        Else
                            forbidden = True
                        End If
                    End If
                Else
                    forbidden = True
                End If
            End If
        End If
        MyBase.ProcessRequest(request, response, item)
    End Sub
End Class
