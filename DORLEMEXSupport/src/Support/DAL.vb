' Passes each of its three constructors straight to the framework DAL: no argument, a connection
' string, or an open connection.
Namespace Support
    ''' <summary>The Task Manager's name for 018's DAL.</summary>
    Public Class DAL
        Inherits GALTEVIO.Framework.DAL

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal ConnectionString As String)
            MyBase.New(ConnectionString)
        End Sub

        Public Sub New(ByRef oConnection As SqlConnection)
            MyBase.New(oConnection)
        End Sub
    End Class
End Namespace
