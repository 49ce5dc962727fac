' Holds one DAL created in the constructor; callers release it by calling Dispose, which passes
' the call on to that DAL.
Imports WJMobile.Phone
Imports Microsoft.VisualBasic
Imports GALTEVIO.Framework

Namespace Global.WJMobile.Framework
    Public Class Functions
        Public d As DAL

        Public Sub New()
            d = New DAL
        End Sub

        Public Sub Dispose()
            d.Dispose()
        End Sub
    End Class
End Namespace
