Namespace Global.GALTEVIO.Framework
    ''' <summary>
    ''' The error list and the checks that report into it, which the pages call by plain name: they keep the messages
    ''' in the page's own Utilities (u), which ctlErrorBox shows.
    ''' </summary>
    Partial Public Class Page

        Protected Sub ErrorAdd(ByVal sError As String)
            u.ErrorAdd(sError)
        End Sub

        Protected ReadOnly Property ErrorCount() As Long
            Get
                Return u.ErrorCount
            End Get
        End Property

        Protected Function Required(ByVal sValue As Object, ByVal sErrorText As String) As Boolean
            Return u.Required(sValue, sErrorText)
        End Function

        Protected Function ToSystemDate(ByVal sValue As String, Optional ByVal sErrMsg As String = "", Optional ByVal CultureIndex As Integer = -1) As String
            Return u.ToSystemDate(sValue, sErrMsg, CultureIndex)
        End Function

        Protected Function ValidateNumber(ByVal oNumber As Object, Optional ByVal sError As String = "") As Boolean
            Return u.ValidateNumber(oNumber, sError)
        End Function

        Protected Function ValidateMultipleEMail(ByVal Emails As String, Optional ByVal sError As String = "") As Boolean
            Return u.ValidateMultipleEMail(Emails, sError)
        End Function

    End Class
End Namespace
