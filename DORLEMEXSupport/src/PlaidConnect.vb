''' <summary>The Task Manager's name for 018's Plaid client; testConnection answers in PlaidResponse.</summary>
Public Class PlaidConnect
    Inherits GALTEVIO.Framework.PlaidConnect

    Public Sub New(Optional ByVal connectionString As String = "")
        MyBase.New(connectionString)
    End Sub

    Public Shadows Function testConnection(ByVal accessToken As String) As PlaidResponse
        Return New PlaidResponse(MyBase.testConnection(accessToken).resp)
    End Function
End Class
