' Checks whether an MKCOL request may create a folder. It reads the addFolder right on the new
' folder's parent, or on the root "~" for attachment paths, and then leaves the outcome to the
' base handler through the process and forbidden flags.
Imports ITHit.WebDAV.Server

Public Class MkcolHandler
    Inherits DORLEMEXMethodHandler

    Public Sub New()
    End Sub

    Public Overrides Sub ProcessRequest(ByVal request As ITHit.WebDAV.Server.Request,
                                        ByVal response As ITHit.WebDAV.Server.IResponse,
                                        ByVal item As ITHit.WebDAV.Server.IHierarchyItem)
        initRequest()
        Dim srcPath As String = DORLEMEX.getRelativePath()
        Dim fx As SecurityItem
        If srcPath.ToLower.StartsWith("~/attachments") Then
            fx = sec.getSecurityForPath("", "~")
        Else
            srcPath = DORLEMEX.getProjectPath("").path
            ' A project path of a/b/c/ loses its trailing slash to become a/b/c, and its parent is
            ' then a/b; a path with no slash leaves the parent empty.
            Dim i As Integer = srcPath.LastIndexOf("/")
            If i >= 0 And i = srcPath.Length - 1 Then
                srcPath = srcPath.Substring(0, i)
            End If
            Dim parentPath As String = ""
            i = srcPath.LastIndexOf("/")
            If i >= 0 And i < srcPath.Length Then
                parentPath = srcPath.Substring(0, i)
            End If
            fx = sec.getSecurityForPath("", parentPath)
        End If
        If fx.addFolder = True Then
            process = True
        Else
            forbidden = True
        End If
        Call MyBase.ProcessRequest(request, response, item)
    End Sub
End Class
