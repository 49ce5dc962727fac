' DAL members the GALTEVIO site (023) calls.
Partial Public Class DAL

    ''' <summary>
    ''' A parameter with its value and direction, as in AddParameter("@RightLevel", level,
    ''' ParameterDirection.Input); the type is taken from the value.
    ''' </summary>
    Public Sub AddParameter(ByVal Name As String, ByVal Value As Object, ByVal Direction As ParameterDirection)
        AddReturnValue()
        Dim oParam As New SqlClient.SqlParameter(Name, Value)
        oParam.Direction = Direction
        moCommand.Parameters.Add(oParam)
    End Sub

    ''' <summary>The same for a whole-number value, which the (Name, Value, Precision, Scale) form would also take.</summary>
    Public Sub AddParameter(ByVal Name As String, ByVal Value As Long, ByVal Direction As ParameterDirection)
        AddParameter(Name, CObj(Value), Direction)
    End Sub

End Class
