' RemoteObjectHandler members the GALTEVIO site (023) calls: its service classes reach the handler's
' Utilities (u), DAL (d) and Functions (f) under the names below, and call the Functions
' members listed last without naming f.
Partial Public Class RemoteObjectHandler

    Protected ReadOnly Property DBUtil As Utilities
        Get
            Return u
        End Get
    End Property
    Protected ReadOnly Property g_data As DAL
        Get
            Return d
        End Get
    End Property
    Protected ReadOnly Property gDBW As DAL
        Get
            Return d
        End Get
    End Property
    Protected ReadOnly Property connection As DAL
        Get
            Return d
        End Get
    End Property
    Protected ReadOnly Property sqlH As DAL
        Get
            Return d
        End Get
    End Property
    Protected ReadOnly Property EventLog As Functions
        Get
            Return f
        End Get
    End Property
    Protected ReadOnly Property oDBFramework As DAL
        Get
            Return d
        End Get
    End Property
    Protected ReadOnly Property oUtil As Utilities
        Get
            Return u
        End Get
    End Property
    Protected ReadOnly Property oUtils As Utilities
        Get
            Return u
        End Get
    End Property
    Protected ReadOnly Property oFunctions As Functions
        Get
            Return f
        End Get
    End Property
    Protected Function ValidTaskID(ParamArray args() As Object) As Object
        Return CallByName(f, "ValidTaskID", CallType.Method, args)
    End Function

End Class
