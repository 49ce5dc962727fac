' Serves admin requests for security groups and the rights assigned to them, and each public
' method builds its reply from the inherited data dictionary. Every public method first runs
' initRequest and then requires the sys_admin right. If either check fails, it returns early with
' the prepared response or the access-denied response. Database work goes through the shared d
' object, whose parameter list is cleared before each call so that values from an earlier
' procedure do not carry over. loadDashboard combines the two private loaders into one response,
' while each of the other methods runs a single procedure or statement keyed by SecurityGroupKey.
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.JaldeLio
    Public Class SecurityX
        Inherits GALTEVIO.Framework.RemoteObjectHandler

        'Load Dashboard
        Public Function loadDashboard(request As ASObject) As ASObject
            If Not initRequest(request) Then Return response
            'Check For User Right 
            If Not hasRight("sys_admin") Then Return setResponseAccessDenied()
            ' Setup data is packaged before the tables are added, so the dashboard response
            ' carries both.
            packageSetup(data)
            'Get all the security groups 
            getSecurityGroup()
            'getUsers
            getUsers()
            Return setResponse()
        End Function
        Private Sub getSecurityGroup()
            d.RemoveParameters()
            ' The key is sent as an explicit database null rather than being left out of the
            ' parameter list.
            d.AddParameter("@SecurityGroupKey", DBNull.Value)
            addTable(d.ExecuteDataTable("sptSecurityGroupGet"), "securityGroupList")
        End Sub
        Private Sub getUsers()
            d.RemoveParameters()
            addTable(d.ExecuteDataTable("sptUserGetList"), "userGetList")
        End Sub
        Public Function copySecurityGroup(request As ASObject) As ASObject
            If Not initRequest(request) Then Return response
            If Not hasRight("sys_admin") Then Return setResponseAccessDenied()
            Dim newSecurityGroupKey As Long = -1
            d.RemoveParameters()
            d.AddParameter("@SecurityGroupKey", SqlDbType.Int, 16, parms("SecurityGroupKey"))
            d.ExecNonQuery("sptCopySecurityGroup")
            ' The copy procedure's return value is taken as the key of the new group and sent back
            ' to the caller as newSecurityGroupKey.
            newSecurityGroupKey = d.ReturnValue
            data("newSecurityGroupKey") = newSecurityGroupKey
            Return setResponse()
        End Function
        Public Function updateRights(request As ASObject) As ASObject
            If Not initRequest(request) Then Return response
            If Not hasRight("sys_admin") Then Return setResponseAccessDenied()
            Dim RightKey As Long = parms("RightKey")
            Dim Selected As Long = parms("Selected")
            Dim SecurityGroupKey As Long = parms("SecurityGroupKey")
            Dim query As String
            ' Selected picks the action: 1 inserts the pair and 0 deletes it. Any other value
            ' changes nothing but still returns a normal response. For example, RightKey 5,
            ' SecurityGroupKey 3 and Selected 1 add the row (5, 3).
            If Selected = 1 Then
                query = "Insert Into tRightAssigned (RightKey, SecurityGroupKey) values(" & RightKey & "," & SecurityGroupKey & ")"
                Try
                    d.ExecNonQuery(CommandType.Text, query)
                Catch ex As Exception
                    ' A failed statement is caught and reported through appendError, so the
                    ' response is still built and the exception does not escape.
                    appendError("There was an Error adding the right " & RightKey & "For Security Group" & SecurityGroupKey)
                End Try

            End If
            If Selected = 0 Then
                query = "Delete from tRightAssigned where RightKey = " & RightKey & " And SecurityGroupKey = " & SecurityGroupKey
                Try
                    d.ExecNonQuery(CommandType.Text, query)
                Catch ex As Exception
                    appendError("There was an Error deleteing the right " & RightKey & "For Security Group" & SecurityGroupKey)
                End Try

            End If
            Return setResponse()
        End Function
        Public Function updateSecurity(request As ASObject) As ASObject
            If Not initRequest(request) Then Return response
            If Not hasRight("sys_admin") Then Return setResponseAccessDenied()
            Dim line As ASObject = parms("group")
            Dim SecurityGroupKey As Long = OverrideBlank(line("SecurityGroupKey"), 0)
            d.RemoveParameters()
            d.AddParameter("@SecurityGroupKey", OverrideBlank(line("SecurityGroupKey"), 0))
            d.AddParameter("@GroupName", DBValue(line("GroupName")))
            d.ExecNonQuery("sptSecurityGroupUpdate")
            ' A return value of -1 from the procedure signals a duplicate group name, and the
            ' error is appended before the response is built.
            If d.ReturnValue = -1 Then
                appendError("There is already a Security Group with the same Group Name")
                Return setResponse()
            End If
            Return setResponse()
        End Function
        Public Function getSecurityGroupRights(request As ASObject) As ASObject
            If Not initRequest(request) Then Return response
            If Not hasRight("sys_admin") Then Return setResponseAccessDenied()
            d.RemoveParameters()
            d.AddParameter("@SecurityGroupKey", SqlDbType.Int, 16, parms("SecurityGroupKey"))
            ' The table is stored directly under assignedList instead of going through addTable.
            data("assignedList") = d.ExecuteDataTable("sptRightAssignedGetGroupList")
            Return setResponse()
        End Function
    End Class
End Namespace
