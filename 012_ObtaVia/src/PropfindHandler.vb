''' <summary>
''' Listing and properties need the viewFolder right: on the current project path for a folder, on
''' the file's folder for a file. A missing item is passed on so the engine answers Not Found.
''' </summary>
Public Class PropfindHandler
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
            If sec.getSecurityForPath("", "~").viewFolder Then
                process = True
            Else
                forbidden = True
            End If
        Else
            If sec.getSecurityForPath(item.Name, "~").viewFolder Then
                process = True
            Else
                forbidden = True
            End If
        End If
        MyBase.ProcessRequest(request, response, item)
    End Sub
End Class
