' Two remote calls that run initRequest and return setResponse's result, or the base response when
' initialization fails; test first adds one fixed "HiThere" entry to the response.
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.JaldeLio
Public Class StyleGuideX
Inherits GALTEVIO.Framework.RemoteObjectHandler
    
    Function load(ByVal request As ASObject) As ASObject
        If Me.initRequest(request, True, False) = False Then
            Return Me.response
        End If

        Return Me.setResponse()
    End Function

    Function test(ByVal request As ASObject) As ASObject
        If Me.initRequest(request, True, False) = False Then
            Return Me.response
        End If

        response.Add("HiThere", "Some Text")

        Return Me.setResponse()
    End Function

    

End Class
End Namespace
