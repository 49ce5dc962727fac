''' <summary>The employee admin handler (Employee) asked about another user's record.</summary>
Public Class EmployeeTests

    ''' <summary>User 7 of company 3 without the employee admin right; the rights are given, so no database is asked.</summary>
    Private Shared Function Handler() As WJAPP.Modules.Admin.Employee
        Return New WJAPP.Modules.Admin.Employee With {.userKey = 7, .companyKey = 3, .isSynchronous = True, .permissions = Without("adminemployee")}
    End Function

    <Fact>
    Public Sub AnotherUsersTokensAndAddressesNeedTheEmployeeAdminRight()
        ' Each call names user 12; without the right it is refused before the user's row is read.
        Assert.True(CBool(Handler().checkGoogleAuth(Request(New ASObject From {{"UserKey", 12}}))("accessDenied")))
        Assert.True(CBool(Handler().generateUserToken(Request(New ASObject From {{"employeeKey", 12}}))("accessDenied")))
        Assert.True(CBool(Handler().getAddressList(Request(New ASObject From {{"UserKey", 12}}))("accessDenied")))
    End Sub

    <Fact>
    Public Sub AnotherUsersCostsProjectsAndSalesGoalsNeedTheEmployeeAdminRight()
        Assert.True(CBool(Handler().updateProjectCost(Request(New ASObject From {{"employeeKey", 12}, {"options", New ASObject From {{"HourlyCost", 99}}}}))("accessDenied")))
        Assert.True(CBool(Handler().assignToProjects(Request(New ASObject From {{"UserKey", 12}, {"AssignToProjects", New ASObject From {{"ReassignToKey", 7}}}}))("accessDenied")))
        Assert.True(CBool(Handler().deleteLine(Request(New ASObject From {{"GoalKey", 40}}))("accessDenied")))
    End Sub

End Class
