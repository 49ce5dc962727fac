''' <summary>The Task Manager's name for 018's PlaidResponse.</summary>
Public Class PlaidResponse
    Inherits GALTEVIO.Framework.PlaidResponse

    Public Sub New(Optional ByVal resp As ASObject = Nothing)
        MyBase.New(resp)
    End Sub
End Class
