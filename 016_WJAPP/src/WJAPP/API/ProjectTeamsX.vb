' Serves project team assignments through the API: GET lists a project's assigned users or looks
' up a single assignment, DELETE passes a project key to deleteProjectAssigned, and POST and PUT
' are always rejected. Each user entry is followed by a separate entry listing that user's
' services on the project, read directly from tProjectUserServices joined to tService. Keys going
' in and out of the API are encrypted. Lookups that find nothing report -905 against
' projectAssignedUsers, and DELETE is gated on the AllowAPIDeletes app setting.
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Imports MELVOTRO.Framework.CommonObjects

Namespace WJAPP.API
Public Class ProjectTeamsX
    Inherits APIBase

    Public Sub New(path As String)
        Me.path = path
    End Sub

    Public Overrides Sub getHandler()
        Dim rpcData As New ASObject
        Dim projectSetup As New WJAPP.Modules.Projects.Setup

        Dim projectKey As Int64 = 0

        Dim roBuilder As New RemoteObjectRequest(companyKey, userKey)
        Dim roResponse As New ASObject
        Dim teamData As ASObject
        Dim roData As ASObject

        ' hashData is shared by both lookups below. A request with both projectKey and
        ' projectTeamKey returns the project's entries followed by the single-assignment entries
        ' in one array.
        Dim hashData As New ArrayList
        Dim assignmentKey As Long = 0
        Dim sql As String = String.Empty

        Dim pt As DataTable
        Dim projectKeySearch As Long = 0
        Dim assignedUserKey As Long = 0


        Try
            ' projectKey and projectTeamKey are checked independently. A request with neither key
            ' produces no data and no error.
            If request.QueryString.HasKeys Then
                If app.OverrideBlank(request.QueryString("projectKey")).Length > 0 Then
                    projectKey = Convert.ToInt64(Decrypt(request.QueryString("projectKey")))

                    roBuilder.clearParams()
                    roBuilder.addParam("projectKey", projectKey)
                    teamData = projectSetup.getTeamData(roBuilder)

                    roData = teamData("data")
                    ' A null data entry or a missing projectAssignedUsers table ends the request
                    ' with -905. Convert.ToInt32 turns the "-905" text into the integer code.
                    If roData Is Nothing OrElse Not roData.ContainsKey("projectAssignedUsers") Then
                        rpcData.Clear()
                        rpcData.Add("error", responseErrors(Convert.ToInt32("-905"), "projectAssignedUsers"))
                        appendError(rpcData)
                        Exit Sub
                    End If

                    ' Each row adds two consecutive array entries: a user object, then an object
                    ' holding only that user's services. For example, two users give [user1,
                    ' services1, user2, services2].
                    For Each dr In roData("projectAssignedUsers").Rows
                        Dim hdItem As New ASObject
                        Dim nhItem As New ASObject
                        hdItem.Add("userName", dr("UserName"))
                        hdItem.Add("email", dr("Email"))
                        hdItem.Add("projectKey", Encrypt(dr("ProjectKey")))
                        hdItem.Add("assignmentKey", Encrypt(dr("AssignmentKey")))

                        ' Parameters are cleared on every row so that each query binds only this
                        ' row's UserKey and ProjectKey.
                        db.RemoveParameters()
                        db.AddParameter("UserKey", dr("UserKey"))
                        db.AddParameter("ProjectKey", dr("ProjectKey"))
                        sql = "SELECT s.serviceKey,"
                        sql &= " s.ServiceCode,"
                        sql &= " s.Description"
                        sql &= " FROM tProjectUserServices us(nolock)"
                        sql &= " INNER Join tService s (nolock) ON us.ServiceKey = s.ServiceKey"
                        sql &= " WHERE userKey = @UserKey"
                        sql &= " AND ProjectKey = @ProjectKey"
                        nhItem.Add("services", getArrayListFromDataTable(db.ExecuteDataTable(CommandType.Text, sql), Nothing, Nothing))

                        hashData.Add(hdItem)
                        hashData.Add(nhItem)

                    Next

                    data.Add("projectTeamData", hashData)
                End If

                If app.OverrideBlank(request.QueryString("projectTeamKey")).Length > 0 Then
                    ' projectTeamKey is decrypted as an assignment key and resolved to its user
                    ' and project through tAssignment. If no row is found, the request ends with
                    ' -905.
                    assignmentKey = Convert.ToInt64(Decrypt(request.QueryString("projectTeamKey")))

                    db.RemoveParameters()
                    db.AddParameter("@assignmentKey", assignmentKey)
                    sql = "SELECT userKey,projectKey"
                    sql &= " FROM tAssignment (nolock)"
                    sql &= " WHERE AssignmentKey = @assignmentKey"

                    pt = db.ExecuteDataTable(CommandType.Text, sql)
                    If pt Is Nothing OrElse pt.Rows.Count = 0 Then
                        rpcData.Clear()
                        rpcData.Add("error", responseErrors(Convert.ToInt32("-905"), "projectAssignedUsers"))
                        appendError(rpcData)
                        Exit Sub

                    Else
                        assignedUserKey = pt.Rows(0)("userKey")
                        projectKeySearch = pt.Rows(0)("projectKey")
                    End If

                    ' A second -905 is returned when the assignment exists but
                    ' GetAssignedProjectUser finds no matching user row for that project.
                    Dim dr As DataRow = bizActivity.GetAssignedProjectUser(projectKeySearch, assignedUserKey)

                    If dr Is Nothing Then
                        rpcData.Clear()
                        rpcData.Add("error", responseErrors(Convert.ToInt32("-905"), "projectAssignedUsers"))
                        appendError(rpcData)
                        Exit Sub
                    End If

                    ' Keys here are PascalCase (UserName, Email, ProjectKey, AssignmentKey),
                    ' unlike the camelCase keys that the projectKey path emits.
                    Dim hdItem As New ASObject
                    hdItem.Add("UserName", dr("UserName"))
                    hdItem.Add("Email", dr("Email"))
                    hdItem.Add("ProjectKey", Encrypt(dr("ProjectKey")))
                    hdItem.Add("AssignmentKey", Encrypt(dr("AssignmentKey")))
                    hashData.Add(hdItem)

                    Dim nhItem As New ASObject
                    db.RemoveParameters()
                    db.AddParameter("UserKey", assignedUserKey)
                    db.AddParameter("ProjectKey", projectKeySearch)
                    sql = "SELECT s.serviceKey,"
                    sql &= " s.ServiceCode,"
                    sql &= " s.Description"
                    sql &= " FROM tProjectUserServices us(nolock)"
                    sql &= " INNER Join tService s (nolock) ON us.ServiceKey = s.ServiceKey"
                    sql &= " WHERE userKey = @UserKey"
                    sql &= " AND ProjectKey = @ProjectKey"
                    nhItem.Add("services", getArrayListFromDataTable(db.ExecuteDataTable(CommandType.Text, sql), Nothing, Nothing))
                    hashData.Add(nhItem)

                    ' The indexer is used because the projectKey path may already have added
                    ' projectTeamData. In both paths the value is the same hashData list.
                    data("projectTeamData") = hashData
                End If

            End If

        Catch ex As Exception
            ' Any exception, including a failed decrypt or Int64 conversion, is reported as a 500
            ' error with the exception message.
            appendError("Unknown error: " & ex.Message, "", 500)
        End Try
    End Sub

    Public Overrides Sub deleteHandler()
        Dim enableAPIDelete As Boolean = app.convertBoolean(app.GetAppSetting("AllowAPIDeletes"), False)

        If Not enableAPIDelete Then
            responseInvalid()
            Exit Sub
        End If

        Dim projectSetup As New WJAPP.Modules.Projects.Setup
        Dim roBuilder As New RemoteObjectRequest(companyKey, userKey)

        Dim rpcData As New ASObject
        Dim rpcResponse As New ASObject


        Try
            Try
                ' Only the decrypted project key is passed to deleteProjectAssigned, and no
                ' assignment or user key is read. A missing or blank projectKey records -504.
                If app.OverrideBlank(request.QueryString("projectKey")).Length > 0 Then
                    Dim projectKey As Int64 = Convert.ToInt64(Decrypt(request.QueryString("projectKey")))
                    Dim pr As New ASObject
                    pr("ProjectKey") = projectKey
                    projectSetup.deleteProjectAssigned(pr)
                    rpcData.Add("message", "Assigned User has been deleted.")
                    appendSuccess(rpcData)
                Else
                    errors.Add("-504")
                End If
            Catch ex As Exception
                appendError("Unknown error: " & ex.Message, "", 500)
            End Try
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Team assignments cannot be created or changed through this endpoint, so both POST and PUT
    ''' answer with responseInvalid.
    ''' </summary>
    Public Overrides Sub postHandler()
        responseInvalid()
    End Sub

    Public Overrides Sub putHandler()
        responseInvalid()
    End Sub
End Class



End Namespace
