Namespace Global.GALTEVIO.Framework

    ''' <summary>
    ''' The names the mobile site's pages (006) reach this page's DAL (d; DB is Page's db), Utilities (u)
    ''' and session (s) under, and the Utilities helpers they call without naming u.
    ''' </summary>
    Partial Public Class MobilePage

        Protected dr As DataRow

        Protected ReadOnly Property de As DAL
            Get
                Return d
            End Get
        End Property
        Protected ReadOnly Property Utils As Utilities
            Get
                Return u
            End Get
        End Property
        Protected ReadOnly Property Sess As DBSession
            Get
                Return s
            End Get
        End Property
        Protected ReadOnly Property sec As DBSession
            Get
                Return s
            End Get
        End Property

        ' The review portal pages (GALTEVIO/_default, deliverables) name the DAL moDB, the Functions goLogin.
        Protected drCurrent As DataRow
        Protected ReadOnly Property moDB As DAL
            Get
                Return d
            End Get
        End Property
        Protected ReadOnly Property goLogin As Functions
            Get
                Return f
            End Get
        End Property

        Protected Function OverrideBlank(ByVal ParamArray args() As Object) As Object
            Return CallByName(u, "OverrideBlank", CallType.Method, args)
        End Function
        Protected Function OverrideNull(ByVal ParamArray args() As Object) As Object
            Return CallByName(u, "OverrideNull", CallType.Method, args)
        End Function
        Protected Function DBValue(ByVal ParamArray args() As Object) As Object
            Return CallByName(u, "DBValue", CallType.Method, args)
        End Function
        Protected Function SafeDiv(ByVal ParamArray args() As Object) As Object
            Return CallByName(u, "SafeDiv", CallType.Method, args)
        End Function

    End Class

End Namespace
