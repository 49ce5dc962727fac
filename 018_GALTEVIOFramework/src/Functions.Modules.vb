' Functions members the GALTEVIO site (023) and its mobile pages (006) call.
Partial Public Class Functions

    ''' <summary>
    ''' The form that takes the user's session instead of a user key and automation list, as in
    ''' RescheduleProject(projectKey, s, False, False): the user key comes from the session (0 without
    ''' one) and the automation list is made on first use. The last flag is taken and not used.
    ''' </summary>
    Public Sub RescheduleProject(ByVal ProjectKey As Long, Optional ByVal s As DBSession = Nothing, Optional ByVal setBudgetTaskKeys As Boolean = False, Optional ByVal flag As Boolean = False)
        RescheduleProject(ProjectKey, If(s Is Nothing, 0, s.UserKey), Nothing, setBudgetTaskKeys)
    End Sub

End Class
