Namespace WJAPP
    ''' <summary>
    ''' Shared named constants. IntegerConstants names the plain integer codes a stored value is
    ''' compared with (e.g. a notification subscriber's scope: 1, 2 or 3).
    ''' </summary>
    Public Class CommonEnums
        Public Enum IntegerConstants
            One = 1
            Two = 2
            Three = 3
        End Enum
    End Class
End Namespace
