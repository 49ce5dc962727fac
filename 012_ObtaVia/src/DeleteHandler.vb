''' <summary>
''' A folder needs deleteFolder on the current project path; a file needs deleteFile on its folder.
''' A missing item is passed on so the engine answers Not Found.
''' </summary>
Public Class DeleteHandler
    Inherits DORLEMEXMethodHandler

    Public Sub New()
    End Sub

    Public Overrides Sub ProcessRequest(ByVal request As ITHit.WebDAV.Server.Request,
                                        ByVal response As ITHit.WebDAV.Server.IResponse,
                                        ByVal item As ITHit.WebDAV.Server.IHierarchyItem)
        initRequest()
        If item Is Nothing Then
            process = True
        ElseIf TypeOf item Is IFolder Then
            If sec.getSecurityForPath("", "~").deleteFolder Then
                process = True
            Else
                forbidden = True
            End If
        Else
            If sec.getSecurityForPath(item.Name, "~").deleteFile Then
                process = True
            Else
                forbidden = True
            End If
        End If
        MyBase.ProcessRequest(request, response, item)
    End Sub
End Class
