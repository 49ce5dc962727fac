' Utilities members the WJAPI (014) endpoints call.
Partial Public Class Utilities

    ''' <summary>
    ''' True when the value has been set (is not Nothing); APIBase.addField copies only such fields.
    ''' </summary>
    Public Function IsAssigned(ByVal value As Object) As Boolean
        Return value IsNot Nothing
    End Function

End Class
