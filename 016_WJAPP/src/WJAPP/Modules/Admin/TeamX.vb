' Serves team requests for the caller's company: looking up team users by entity or by team,
' listing teams and users, saving and deleting teams, and adding or removing team members. Methods
' that take a team key from the request pass it through isCompanyTeam first, so a key whose tTeam
' row does not match the caller's CompanyKey is refused. Every procedure call is preceded by
' RemoveParameters, so parameters left by isCompanyTeam or an earlier call are not sent again.
' updateEDI chains updateTeam and insertTeamUser through a request it builds itself, then copies
' the team key from the member list that insertTeamUser returns.
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Namespace WJAPP.Modules.Admin
Public Class TeamX : Inherits RemoteObjectHandler : Implements IValidation

  Function getTeamUserData(ByVal request As ASObject) As ASObject
    If Not initRequest(request) Then Return response

    Dim dt As DataTable
    ' EMAIL, USERID and USERKEY all run sptTeamUserGetByEntity with the raw Entity and EntityKey,
    ' scoped by CompanyKey. Any other Entity value falls to the team branch, which first confirms
    ' that the team belongs to the company.
    Select Case parms("Entity").toUpper
      Case "EMAIL"
        dm.RemoveParameters()
        dm.AddParameter("@CompanyKey", companyKey)
        dm.AddParameter("@Entity", OverrideBlank(parms("Entity")))
        dm.AddParameter("@EntityKey", OverrideBlank(parms("EntityKey")))
        dt = dm.ExecuteDataTable("sptTeamUserGetByEntity")
      Case "USERID"
        dm.RemoveParameters()
        dm.AddParameter("@CompanyKey", companyKey)
        dm.AddParameter("@Entity", OverrideBlank(parms("Entity")))
        dm.AddParameter("@EntityKey", OverrideBlank(parms("EntityKey")))
        dt = dm.ExecuteDataTable("sptTeamUserGetByEntity")
      Case "USERKEY"
        dm.RemoveParameters()
        dm.AddParameter("@CompanyKey", companyKey)
        dm.AddParameter("@Entity", OverrideBlank(parms("Entity")))
        dm.AddParameter("@EntityKey", OverrideBlank(parms("EntityKey")))
        dt = dm.ExecuteDataTable("sptTeamUserGetByEntity")
      Case Else
        If Not isCompanyTeam(parms("TeamKey")) Then Return setResponseAccessDenied()
        dm.RemoveParameters()
        dm.AddParameter("@TeamKey", OverrideBlank(parms("TeamKey"), 0L))
        dt = dm.ExecuteDataTable("sptTeamUserGetList")
    End Select

    addTable(dt)
    Return setResponse()
  End Function

  Function getTeamUserList(ByVal request As ASObject) As ASObject
    If Not initRequest(request) Then Return response
    dm.RemoveParameters()
    dm.AddParameter("@CompanyKey", companyKey)
    Dim dt = dm.ExecuteDataTable("sptTeamUserGetAll")
    addTable(dt)
    Return setResponse()
  End Function

  Function loadTeams(ByVal request As ASObject) As ASObject
    If Not initRequest(request) Then Return response
    If Not checkAccess("", 0, "adminsetup_globaloptionslists") Then Return setResponseAccessDenied()
      packageSetup(data, "", "", "ProjectNumStyle", "", "")
      dm.RemoveParameters()
      dm.AddParameter("@CompanyKey", companyKey)
      Dim ds As DataSet = dm.ExecuteDataset("sptTeamGetAllDetails")
      ' The dataset is read as two tables: the first is returned as "list" and the second as
      ' "users".
      addTable(ds.Tables(0), "list")
      addTable(ds.Tables(1), "users")
      Return setResponse()
  End Function

  Function updateTeam(ByVal request As ASObject) As ASObject
    If Not initRequest(request) Then Return response
    If Not hasRight("adminsetup_globaloptionslists") Then Return setResponseAccessDenied()
      Dim result As Long = -1
      Dim teamkey As Long = OverrideBlank(parms("TeamKey"), 0L)
      ' A key of 0 or less is saved as a new team, so the ownership check is skipped; a positive
      ' key must belong to the company.
      If teamkey > 0 AndAlso Not isCompanyTeam(teamkey) Then Return setResponseAccessDenied()
      Try
        dm.RemoveParameters()
        dm.AddParameter("@TeamKey", OverrideBlank(parms("TeamKey"), 0L))
        dm.AddParameter("@CompanyKey", companyKey)
        dm.AddParameter("@TeamName", DBValue(parms("TeamName")))
        dm.AddParameter("@Active", OverrideBlank(parms("Active"), 0L))
        dm.ExecNonQuery("sptTeamUpdate")
        result = dm.ReturnValue
        ' A return of 0 or more counts as success and -1 as a duplicate name. Other negative
        ' values add no error. A thrown exception becomes a row error, so a response is still
        ' returned.
        If result >= 0 Then
        ElseIf result = -1 Then
          appendError("A duplicate Team Name is preventing this record from being saved.", "row")
        End If
      Catch e As Exception
        appendError(e.Message, "row")
      End Try
      Return setResponse()
  End Function

  Private Function updateTeamLine(ByVal item As ASObject) As Long
    dm.RemoveParameters()
    dm.AddParameter("@TeamKey", OverrideBlank(item("TeamKey"), 0L))
    dm.AddParameter("@CompanyKey", companyKey)
    dm.AddParameter("@TeamName", DBValue(item("TeamName")))
    dm.AddParameter("@Active", OverrideBlank(item("Active"), 0L))
    dm.ExecNonQuery("sptTeamUpdate")

    dm.ExecNonQuery("sptTeamUpdate")
    If dm.ReturnValue < 0 Then
      If dm.ReturnValue = -1 Then
        appendError(CStr(dm.ReturnValue - 1), "row", item("DepartmentKey"), "adminDepartment")
      End If
    End If

  End Function


  ' A team key from the request must name a team of the caller's company.
  Private Function isCompanyTeam(ByVal teamKey As Object) As Boolean
    ' Both keys must match the same tTeam row; the result is true only when a row comes back.
    dm.RemoveParameters()
    dm.AddParameter("@TeamKey", OverrideBlank(teamKey, 0L))
    dm.AddParameter("@CompanyKey", companyKey)
    Return dm.ExecuteDataRow(CommandType.Text, "SELECT TeamKey FROM tTeam (nolock) WHERE TeamKey = @TeamKey AND CompanyKey = @CompanyKey") IsNot Nothing
  End Function

  Function deleteTeam(ByVal request As ASObject) As ASObject
    If Not initRequest(request) Then Return response
    If Not hasRight("adminsetup_globaloptionslists") Then Return setResponseAccessDenied()
    If Not isCompanyTeam(parms("TeamKey")) Then Return setResponseAccessDenied()

      dm.RemoveParameters()
      dm.AddParameter("@TeamKey", parms("TeamKey"))
      dm.AddParameter("@SetActive", DBNull.Value)
      dm.ExecNonQuery("sptTeamDelete")
      ' The reported code is one less than the return value, so a return of -1 is reported as
      ' "-2".
      If dm.ReturnValue < 0 Then appendError(CStr(dm.ReturnValue - 1), "row", parms("TeamKey"), "adminDepartment")
      Return setResponse()
  End Function

  Function deleteTeamUser(ByVal request As ASObject) As ASObject
    If Not initRequest(request) Then Return response
    If Not hasRight("adminsetup_globaloptionslists") Then Return setResponseAccessDenied()
    If Not isCompanyTeam(parms("TeamKey")) Then Return setResponseAccessDenied()

    dm.RemoveParameters()
    dm.AddParameter("@TeamKey", parms("TeamKey"))
    dm.AddParameter("@UserKey", parms("UserKey"))

    dm.ExecNonQuery("sptTeamUserDelete")
    If dm.ReturnValue < 0 Then appendError(CStr(dm.ReturnValue - 1), "row", parms("TeamKey"), "adminDepartment")
    Return setResponse()
  End Function

  Function insertTeamUser(ByVal request As ASObject) As ASObject
    If Not initRequest(request) Then Return response
    If Not hasRight("adminsetup_globaloptionslists") Then Return setResponseAccessDenied()

    Dim TeamKey As Long
    Dim UserKey As Long
    Dim result As Long
    Dim users As Array
    users = parms("users")
    TeamKey = OverrideBlank(parms("teamKey"))
    If Not isCompanyTeam(TeamKey) Then Return setResponseAccessDenied()
    If Not users Is Nothing Then
      For Each item As Object In users
        ' Entries whose UserKey is DBNull are skipped rather than inserted.
        If Not item.Item("UserKey").Equals(DBNull.Value) Then
          UserKey = item.Item("UserKey")
          dm.RemoveParameters()
          dm.AddParameter("@TeamKey", TeamKey)
          dm.AddParameter("@UserKey", UserKey)
          dm.ExecNonQuery("sptTeamUserInsert")
          ' result starts at 0, so only the first negative return is kept and the loop still
          ' inserts the remaining users; returns of 0, -3 and -1 leave result at -3.
          If dm.ReturnValue < 0 AndAlso result >= 0 Then result = dm.ReturnValue
        End If
      Next
    End If


    ' On failure the error code is result minus one. On success the refreshed member list goes out
    ' as "users", which updateEDI reads.
    If result < 0 Then
      appendError(CStr(result - 1), "row", parms("TeamKey"), "adminTeam")
    Else
      dm.RemoveParameters()
      dm.AddParameter("@TeamKey", TeamKey)
      Dim dt As DataTable = dm.ExecuteDataTable("sptTeamUserGetList")
      addTable(dt, "users")
    End If

    result = dm.ReturnValue

    Return setResponse()
  End Function

  Function updateEDI(ByVal request As ASObject) As ASObject
    If Not initRequest(request) Then Return response

    Dim so As New RemoteObjectRequest(companyKey, userKey)
    Dim usersHash As New ASObject
    Dim result As Long
    Dim teamUsers As ASObject()
    ' The request must carry a "Team" object with UserKey and TeamName; teamKey and Active are
    ' read from it only when a team is saved first.
    Dim teamUserKey As Integer = parms("Team")("UserKey")
    Dim teamName As String = parms("Team")("TeamName")

    ' When the top-level teamKey is 0 or less, the team is saved through updateTeam with a request
    ' built from the Team fields.
    If parms("teamKey") <= 0 Then
      Dim teamKey As Long = parms("Team")("teamKey")
      Dim active As Integer = parms("Team")("Active")
      so.addParam("TeamKey", teamKey)
      so.addParam("TeamName", teamName)
      so.addParam("Active", active)
      updateTeam(so)
    End If

    usersHash.Add("UserKey", teamUserKey)
    teamUsers = {usersHash}

    ' The key given to insertTeamUser comes from f.ValidTeamName for the company and team name,
    ' not from the request. The parameters are cleared first so the team fields are not sent
    ' again.
    result = f.ValidTeamName(companyKey, teamName)
    so.clearParams()

    so.addParam("users", teamUsers)
    so.addParam("teamKey", result)

    response = insertTeamUser(so)
    ' TeamKey is added to the response from the first row of the returned users table, and is left
    ' out when that table is missing or empty.
    Dim resData As ASObject = TryCast(response("data"), ASObject)
    Dim dt As DataTable = If(resData Is Nothing, Nothing, TryCast(resData("users"), DataTable))
    If dt IsNot Nothing AndAlso dt.Rows.Count > 0 Then response.Add("TeamKey", dt.Rows(0)("TeamKey"))
    Return response

  End Function

  Public Function prepImport(ByRef validation As Validation) As Boolean Implements IValidation.prepImport
    Dim formatCounter As Integer = 0
    With validation
      .validLength("TeamName", 200)
      .validBoolean("Active")
      ' The UserKey value from the import row is resolved with the validation's company and stored
      ' as the entity key.
      .setEntityKey("UserKey", f.validUser(.companyKey, .getFieldValue("UserKey")))
    End With
    Return Not validation.rowErrorsExist
  End Function

  Public Function validateData(ByRef validation As Validation) As Boolean Implements IValidation.validateData
    With validation
      .required("TeamName")
    End With
    Return Not validation.rowErrorsExist
  End Function


End Class
End Namespace
