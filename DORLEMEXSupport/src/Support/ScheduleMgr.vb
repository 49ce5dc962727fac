Namespace Support
    ''' <summary>The Task Manager's name for 018's ScheduleMgr, made for one configured site.</summary>
    Public Class ScheduleMgr
        Inherits GALTEVIO.Framework.ScheduleMgr

        Public ReadOnly Property Site As Config

        Public Sub New(ByVal sConn As String, ByVal oSite As Config)
            MyBase.New(sConn)
            Site = oSite
        End Sub
    End Class
End Namespace
