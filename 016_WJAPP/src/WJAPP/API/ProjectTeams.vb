' Serves the project team assignment endpoint: GET returns assigned users with their services,
' DELETE removes assignments for a project, and POST and PUT are rejected. A GET may carry an
' encrypted projectKey, which lists every user assigned to the project, or an encrypted
' projectTeamKey, an assignment key that is first resolved to its user and project through
' tAssignment. Both paths write into one shared list that is published under "projectTeamData". In
' that list each user's fields object is followed by a separate object holding that user's
' services.
Imports GALTEVIO.Framework
Imports WJAPP.Modules.Projects
Imports WJAPP.API
Imports System.IO
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO
Imports WJAPP.API.v1


Namespace WJAPP.API
  Public Class ProjectTeams
    Inherits APIBase

    ''' <summary>
    ''' Creates the handler for the given request path
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Public Sub New(ByVal path As String)
      MyBase.New()
      Me.path = path
    End Sub

#Region "Get"
    ''' <summary>
    ''' Returns named project information in json format
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Public Overrides Sub getHandler()
      Dim data As New ASObject
      Dim projectTeams As New Setup
      Dim projectKey As Int64 = 0
      ' Request object scoped to the caller's company and user, passed to Setup.getTeamData with
      ' the decrypted project key.
      Dim RRO As New RemoteObjectRequest(companyKey, userKey)
      Dim projectTeamData As ASObject
      Dim assignedUsers As ASObject
      Dim docData As New ASObject

      Dim outData As New ArrayList()

      Dim projectTeamKey As Int64 = 0
      Dim sqlText As String = String.Empty
      Dim dt As DataTable
      Dim projectKeyDB As Int64 = 0
      Dim userKeyDB As Int64 = 0


      Try
        'checking it should have any values.
        If request.QueryString.HasKeys Then
          'If projectKey is passed
          If (u.OverrideBlank(request.QueryString("projectKey"))).Length > 0 Then
            ' A key that fails to decrypt or convert throws, and the catch below reports it as
            ' "Unknown error".
            projectKey = Convert.ToInt64(APIBase.Decrypt(request.QueryString("projectKey")))
            'Build base remote object request to pass to data then add in appropriate parameters
            RRO.clearParams()
            RRO.addParam("projectKey", projectKey)
            'response contains one object data
            projectTeamData = projectTeams.getTeamData(RRO)
            'data containing all the data of object
            assignedUsers = projectTeamData("data")
            'user providing key for which team do not have anything there
            If assignedUsers Is Nothing OrElse Not assignedUsers.ContainsKey("projectAssignedUsers") Then
              data.Clear()
              data.Add("error", responseErrors(Convert.ToInt32("-905"), "projectAssignedUsers"))
              Me.appendError(data)
              Return
            End If
            ' Each user row adds two list entries, the fields object and then the services object,
            ' so three assigned users give six entries.
            For Each dr In assignedUsers("projectAssignedUsers").Rows()
              ' Create an ASObject to hold the common fields
              Dim projectAssignedTeams As New com.TheSilentGroup.Fluorine.ASObject
              Dim projectAssignedServices As New ASObject()
              projectAssignedTeams.Add("userName", dr("UserName"))
              projectAssignedTeams.Add("email", dr("Email"))
              ' Project and assignment keys are re-encrypted so the client only sees the same
              ' opaque form it sends back as projectKey or projectTeamKey.
              projectAssignedTeams.Add("projectKey", Encrypt(dr("ProjectKey")))
              projectAssignedTeams.Add("assignmentKey", Encrypt(dr("AssignmentKey")))
              ' Clear and fetch non common services associated
              d.RemoveParameters()
              d.AddParameter("UserKey", dr("UserKey"))
              d.AddParameter("ProjectKey", dr("ProjectKey"))
              sqlText = "SELECT s.serviceKey,"
              sqlText &= " s.ServiceCode,"
              sqlText &= " s.Description"
              sqlText &= " FROM tProjectUserServices us(nolock)"
              sqlText &= " INNER Join tService s (nolock) ON us.ServiceKey = s.ServiceKey"
              sqlText &= " WHERE userKey = @UserKey"
              sqlText &= " AND ProjectKey = @ProjectKey"
              ' Services are those linked to this user on this project through
              ' tProjectUserServices, joined to tService for code and description; a user with
              ' none gets an empty list.
              projectAssignedServices.Add("services", getArrayListFromDataTable(d.ExecuteDataTable(CommandType.Text, sqlText)))
              outData.Add(projectAssignedTeams)
              outData.Add(projectAssignedServices)
            Next
            Me.data.Add("projectTeamData", outData)
          End If
          'If projectTeamKey is passed
          If (u.OverrideBlank(request.QueryString("projectTeamKey"))).Length > 0 Then
            ' The team key is the AssignmentKey of a single assignment, so this path returns at
            ' most one user.
            projectTeamKey = Convert.ToInt64(APIBase.Decrypt(request.QueryString("projectTeamKey")))

            d.RemoveParameters()
            d.AddParameter("@assignmentKey", projectTeamKey)

            sqlText = "SELECT userKey,projectKey"
            sqlText &= " FROM tAssignment (nolock)"
            sqlText &= " WHERE AssignmentKey = @assignmentKey"

            dt = d.ExecuteDataTable(CommandType.Text, sqlText)

            ' An assignment key with no matching row gets the same -905 error as an empty team.
            If dt Is Nothing OrElse dt.Rows.Count = 0 Then
              data.Clear()
              data.Add("error", responseErrors(Convert.ToInt32("-905"), "projectAssignedUsers"))
              Me.appendError(data)
              Return
            End If

            userKeyDB = CType(dt.Rows(0)("userKey"), Int64)
            projectKeyDB = CType(dt.Rows(0)("projectKey"), Int64)

            Dim assignedUserData As DataRow = ag.GetAssignedProjectUser(projectKeyDB, userKeyDB)
            If assignedUserData Is Nothing Then
              data.Clear()
              data.Add("error", responseErrors(Convert.ToInt32("-905"), "projectAssignedUsers"))
              Me.appendError(data)
              Return
            End If
            ' Create an ASObject to hold the original fields
            Dim projectAssignedTeams As New com.TheSilentGroup.Fluorine.ASObject
            ' Field names on this path are capitalized (UserName, Email, ProjectKey,
            ' AssignmentKey), unlike the camelCase names on the projectKey path, so clients must
            ' read them accordingly.
            projectAssignedTeams.Add("UserName", assignedUserData("UserName"))
            projectAssignedTeams.Add("Email", assignedUserData("Email"))
            projectAssignedTeams.Add("ProjectKey", Encrypt(assignedUserData("ProjectKey")))
            projectAssignedTeams.Add("AssignmentKey", Encrypt(assignedUserData("AssignmentKey")))

            outData.Add(projectAssignedTeams)

            Dim projectAssignedServices As New ASObject

            ' Clear and fetch non common services associated
            d.RemoveParameters()
            d.AddParameter("UserKey", userKeyDB)
            d.AddParameter("ProjectKey", projectKeyDB)
            sqlText = "SELECT s.serviceKey,"
            sqlText &= " s.ServiceCode,"
            sqlText &= " s.Description"
            sqlText &= " FROM tProjectUserServices us(nolock)"
            sqlText &= " INNER Join tService s (nolock) ON us.ServiceKey = s.ServiceKey"
            sqlText &= " WHERE userKey = @UserKey"
            sqlText &= " AND ProjectKey = @ProjectKey"

            projectAssignedServices.Add("services", getArrayListFromDataTable(d.ExecuteDataTable(CommandType.Text, sqlText)))

            outData.Add(projectAssignedServices)

            ' Indexer assignment instead of Add, since the projectKey block may already have
            ' stored the key; outData is the same list, so a request with both keys gets both
            ' results in one array.
            Me.data("projectTeamData") = outData
          End If
        End If

      Catch ex As Exception
        ' Any failure, including a bad key or a database error, becomes a single error message,
        ' and entries added before the failure stay in Me.data.
        Me.appendError("Unknown error: " & ex.Message)
      End Try
    End Sub
#End Region
#Region "Delete"
    ''' <summary>
    ''' Returns named projectassigned deletion in json format
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Public Overrides Sub deleteHandler()

      ' Deletes run only when the AllowAPIDeletes app setting converts to True; otherwise the
      ' request is answered by responseInvalid and nothing is read.
      Dim allowAPIDeletes As Boolean = u.convertBoolean(u.GetAppSetting("AllowAPIDeletes"), False)
      If Not allowAPIDeletes Then
        responseInvalid()
        Exit Sub
      End If
      Dim projectTeams As New Setup
      Dim RRO As New RemoteObjectRequest(companyKey, userKey)
      Dim data As New ASObject
      Dim valueList As New ASObject


      Try
        'projectKey gets from here
        If (u.OverrideBlank(request.QueryString("projectKey"))).Length > 0 Then
          Dim projectKey As Int64 = Convert.ToInt64(APIBase.Decrypt(request.QueryString("projectKey")))
          Dim assignedUserValue As New ASObject()
          ' The value object carries only the decrypted project key, so the deletion is driven by
          ' the project and not by a single assignment key.
          assignedUserValue("ProjectKey") = projectKey

          'response contains one message showing the result of action.
          projectTeams.deleteProjectAssigned(assignedUserValue)

          ' The success message is sent whenever deleteProjectAssigned returns without throwing,
          ' because its outcome is not checked.
          data.Add("message", "Assigned User has been deleted.")
          Me.appendSuccess(data)
        Else
          ' A missing projectKey adds error code -504 directly to the error list instead of
          ' calling appendError.
          Me.errors.Add("-504")
        End If
      Catch ex As Exception
        appendError("Unknown error: " & ex.Message)
      Finally

      End Try
    End Sub
#End Region

#Region "Post"
    ''' <summary>
    ''' Creating or updating team assignments is not offered through this endpoint, so POST and PUT
    ''' are both answered as invalid.
    ''' </summary>
    Public Overrides Sub postHandler()
      responseInvalid()
    End Sub
#End Region

#Region "Put"
    Public Overrides Sub putHandler()
      responseInvalid()
    End Sub
#End Region
  End Class
End Namespace
