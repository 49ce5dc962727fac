''' <summary>
''' Uploads (PUT and POST). A new file needs addFile on the folder it goes into; overwriting an
''' existing file is checked by Resource.SaveFromStream (updateFile). A restricted file type, which
''' Resource.WriteContent refuses by setting engine.uploadError, is answered Forbidden.
''' </summary>
Public Class PostHandler
    Inherits DORLEMEXMethodHandler

    Public Sub New()
    End Sub

    Public Overrides Sub ProcessRequest(ByVal request As ITHit.WebDAV.Server.Request,
                                        ByVal response As ITHit.WebDAV.Server.IResponse,
                                        ByVal item As ITHit.WebDAV.Server.IHierarchyItem)
        initRequest()
        If item Is Nothing Then
            Dim fileName As String = DORLEMEX.getProjectPath("").fileName
            If sec.getSecurityForPath(fileName, "~").addFile Then
                process = True
            Else
                forbidden = True
            End If
        Else
            process = True
        End If
        MyBase.ProcessRequest(request, response, item)
        If engine.uploadError Then
            writeMessage("PostHandler: restricted file type refused", ITHit.WebDAV.Logger.LogLevel.Warning)
            HttpContext.Current.Response.StatusCode = 403
        End If
    End Sub
End Class
