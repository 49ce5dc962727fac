' Decides whether a copy request may go ahead, based on the rights at its destination, then hands
' it to the base handler. The destination header is mapped to a project path and its file name is
' stripped, leaving the parent. The permissions for that parent set either the process or the
' forbidden flag.
Imports ITHit.WebDAV.Server
Public Class CopyHandler
    Inherits DORLEMEXMethodHandler


#Region " Methods "

    Public Overrides Sub ProcessRequest(ByVal request As ITHit.WebDAV.Server.Request, ByVal response As ITHit.WebDAV.Server.IResponse, ByVal item As IHierarchyItem)
        initRequest()
        ' With no source item, process is set without any permission check.
        If item Is Nothing Then
            process = True

        Else
            Dim d As String = u.OverrideBlank(request.Headers("destination"))
            Dim path As ProjectPath
            Dim target As String
            path = DORLEMEX.getProjectPath(d)

            If TypeOf item Is ITHit.WebDAV.Server.IFolder Then
                target = path.path
                target = sec.removeFileName(path.path, path.fileName)
                Dim pmCopy As SecurityItem = sec.getSecurityForPath("", target)
                ' Copying a folder needs addFolder rights on the destination's parent.
                If pmCopy.addFolder Then
                    process = True
                Else
                    forbidden = True
                End If
            Else
                target = path.fileName
                Dim tpath As String = sec.removeFileName(path.path, target)
                Dim pmCopy As SecurityItem = sec.getSecurityForPath("", tpath)
                ' Copying a file needs addFile rights on the destination's parent.
                If pmCopy.addFile Then
                    process = True
                Else
                    forbidden = True
                End If

            End If

        End If
        ' This runs in every branch, so the base class always sees whichever flag was set.
        MyBase.ProcessRequest(request, response, item)
    End Sub


#End Region

End Class
