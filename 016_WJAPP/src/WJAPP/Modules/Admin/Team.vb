' Serves remote requests that maintain teams and their user memberships for the caller's company,
' and checks imported team rows. Each public endpoint starts with initRequest. Most then check the
' adminsetup_globaloptionslists right and use isCompanyTeam to confirm that a requested team key
' belongs to companyKey, before calling a stored procedure through the shared d parameter list.
' Results go back through addTable and setResponse, and negative procedure return values are
' reported with appendError. updateEDI chains the endpoints by building a RemoteObjectRequest that
' it passes to updateTeam and then to insertTeamUser. prepImport and validateData implement the
' IValidation checks on a Validation row.
Imports GALTEVIO.Framework
Imports GALTEVIO.CS.Common
Imports MELVOTRO.Common
Imports ExcelWorksheet = GALTEVIO.Framework.Excel.ExcelWorksheet

Namespace WJAPP.Modules.Admin
Public Class Team
    Inherits GALTEVIO.Framework.RemoteObjectHandler
    Implements GALTEVIO.Framework.IValidation

    ''' <summary>
    ''' Returns membership rows chosen by Entity. An email, user ID or user key lookup goes through
    ''' sptTeamUserGetByEntity, scoped by companyKey. Any other value lists the members of TeamKey.
    ''' </summary>
    Public Function getTeamUserData(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

        Dim dt As System.Data.DataTable

        ' When initRequest fails, the response it prepared is returned as is and no query runs.
        If Not initRequest(request) Then Return response

        ' Entity is compared in upper case, so "Email" and "EMAIL" both take the first branch.
        Select Case parms("Entity").toUpper
            ' All three named cases build the same call, passing Entity and EntityKey through with
            ' blanks replaced by u.OverrideBlank.
            Case "EMAIL"
                d.RemoveParameters()
                d.AddParameter("@CompanyKey", companyKey)
                d.AddParameter("@Entity", u.OverrideBlank(parms("Entity")))
                d.AddParameter("@EntityKey", u.OverrideBlank(parms("EntityKey")))
                dt = d.ExecuteDataTable("sptTeamUserGetByEntity")
            Case "USERID"
                d.RemoveParameters()
                d.AddParameter("@CompanyKey", companyKey)
                d.AddParameter("@Entity", u.OverrideBlank(parms("Entity")))
                d.AddParameter("@EntityKey", u.OverrideBlank(parms("EntityKey")))
                dt = d.ExecuteDataTable("sptTeamUserGetByEntity")
            Case "USERKEY"
                d.RemoveParameters()
                d.AddParameter("@CompanyKey", companyKey)
                d.AddParameter("@Entity", u.OverrideBlank(parms("Entity")))
                d.AddParameter("@EntityKey", u.OverrideBlank(parms("EntityKey")))
                dt = d.ExecuteDataTable("sptTeamUserGetByEntity")

            Case Else
                ' sptTeamUserGetList receives only TeamKey and no company key, so the team's
                ' ownership is checked first. isCompanyTeam also rebuilds d's parameters, which is
                ' why it runs before they are cleared and set here.
                If Not isCompanyTeam(parms("TeamKey")) Then Return setResponseAccessDenied()
                d.RemoveParameters()
                d.AddParameter("@TeamKey", u.OverrideBlank(parms("TeamKey"), 0))
                dt = d.ExecuteDataTable("sptTeamUserGetList")

        End Select
        ' Every branch assigns dt, so addTable always gets the result of one query.
        Me.addTable(dt)


        Return Me.setResponse
    End Function

    ''' <summary>
    ''' Lists every team user of the caller's company and needs no right beyond a successful
    ''' initRequest.
    ''' </summary>
    Public Function getTeamUserList(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        Dim dt As System.Data.DataTable

        If Not initRequest(request) Then Return response

        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)

        dt = d.ExecuteDataTable("sptTeamUserGetAll")

        Me.addTable(dt)

        Return Me.setResponse
    End Function


    Public Function loadTeams(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

        If Not initRequest(request) Then Return response
        If Not checkAccess("", 0, "adminsetup_globaloptionslists") Then Return setResponseAccessDenied

        packageSetup(data, "", "", "ProjectNumStyle")

        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)

        ' sptTeamGetAllDetails returns two result sets in a fixed order: the first becomes "list"
        ' and the second becomes "users".
        Dim ds As System.Data.DataSet = d.ExecuteDataset("sptTeamGetAllDetails")
        Me.addTable(ds.Tables(0), "list")
        Me.addTable(ds.Tables(1), "users")

        Return Me.setResponse
    End Function

    ''' <summary>
    ''' Inserts or updates one team from the request parameters and maps a duplicate-name return to
    ''' a readable error.
    ''' </summary>
    Public Function updateTeam(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

        If Not initRequest(request) Then Return response

        If Not hasRight("adminsetup_globaloptionslists") Then Return setResponseAccessDenied

        Dim result As Long = -1
        Dim TeamKey As Long = u.OverrideBlank(parms("TeamKey"), 0)
        ' A blank or zero TeamKey skips the ownership check, so the procedure receives 0. Only a
        ' positive key has to belong to the company.
        If TeamKey > 0 AndAlso Not isCompanyTeam(TeamKey) Then Return setResponseAccessDenied

        Try
            d.RemoveParameters()
            d.AddParameter("@TeamKey", u.OverrideBlank(parms("TeamKey"), 0))
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@TeamName", u.DBValue(parms("TeamName")))
            d.AddParameter("@Active", u.OverrideBlank(parms("Active"), 0))

            d.ExecNonQuery("sptTeamUpdate")

            result = d.ReturnValue

            ' Only -1 gets a message. Other negative values end the call without an error being
            ' added.
            If result < 0 Then
                Select Case result
                    Case -1
                        Me.appendError("A duplicate Team Name is preventing this record from being saved.")

                End Select
            End If
        Catch ex As Exception
            ' Exceptions become response errors instead of propagating, so a caller such as
            ' updateEDI carries on afterwards.
            Me.appendError(ex.Message)
        End Try

        Return setResponse
    End Function

    ''' <summary>
    ''' Works like updateTeam, but it reads its values from one item object and reports a -1 return
    ''' as an error row keyed by the item's DepartmentKey.
    ''' </summary>
    Private Function updateTeamLine(ByVal item As com.TheSilentGroup.Fluorine.ASObject) As Long

        d.RemoveParameters()
        d.AddParameter("@TeamKey", u.OverrideBlank(item("TeamKey"), 0))
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@TeamName", u.DBValue(item("TeamName")))
        d.AddParameter("@Active", u.OverrideBlank(item("Active"), 0))

        d.ExecNonQuery("sptTeamUpdate")

        d.ExecNonQuery("sptTeamUpdate")
        If d.ReturnValue < 0 Then
            If d.ReturnValue = -1 Then
                ' The error text is the return value less one, so -1 is reported as "-2".
                Me.appendError((d.ReturnValue - 1).ToString, "row", item("DepartmentKey"), "adminDepartment")
            End If
        End If
    End Function

    ' A team key from the request must name a team of the caller's company.
    Private Function isCompanyTeam(ByVal teamKey As Object) As Boolean
        d.RemoveParameters()
        d.AddParameter("@TeamKey", u.OverrideBlank(teamKey, 0))
        d.AddParameter("@CompanyKey", companyKey)
        ' True only when a row matches both keys. It replaces d's parameter list, so callers must
        ' run it before adding their own parameters.
        Return d.ExecuteDataRow(CommandType.Text, "SELECT TeamKey FROM tTeam (nolock) WHERE TeamKey = @TeamKey AND CompanyKey = @CompanyKey") IsNot Nothing
    End Function

    ''' <summary>
    ''' Deletes a team after the right and ownership checks.
    ''' </summary>
    Public Function deleteTeam(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

        If Not initRequest(request) Then Return response

        If Not hasRight("adminsetup_globaloptionslists") Then Return setResponseAccessDenied
        If Not isCompanyTeam(parms("TeamKey")) Then Return setResponseAccessDenied

        d.removeParameters()
        d.addParameter("@TeamKey", parms("TeamKey"))
        d.addParameter("@SetActive", DBNull.Value)

        d.execNonQuery("sptTeamDelete")

        If d.ReturnValue < 0 Then
            ' The return value is reported less one, so -3 becomes "-4".
            Me.appendError((d.ReturnValue - 1).ToString, "row", parms("TeamKey"), "adminDepartment")
        End If

        Return setResponse
    End Function

    ''' <summary>
    ''' Removes one user from a team after the right and ownership checks.
    ''' </summary>
    Public Function deleteTeamUser(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

        If Not initRequest(request) Then Return response

        If Not hasRight("adminsetup_globaloptionslists") Then Return setResponseAccessDenied
        If Not isCompanyTeam(parms("TeamKey")) Then Return setResponseAccessDenied

        d.removeParameters()
        d.addParameter("@TeamKey", parms("TeamKey"))
        d.addParameter("@UserKey", parms("UserKey"))

        d.execNonQuery("sptTeamUserDelete")

        If d.ReturnValue < 0 Then
            Me.appendError((d.ReturnValue - 1).ToString, "row", parms("TeamKey"), "adminDepartment")
        End If

        Return setResponse
    End Function

    ''' <summary>
    ''' Adds each listed user to one team, then returns the team's refreshed membership on success.
    ''' </summary>
    Public Function insertTeamUser(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        Dim objArray As Array
        Dim count, userKey, teamKey As Long
        Dim result As Long = 0

        If Not initRequest(request) Then Return response

        If Not hasRight("adminsetup_globaloptionslists") Then Return setResponseAccessDenied

        objArray = parms("users")
        teamKey = u.OverrideBlank(parms("teamKey"))
        If Not isCompanyTeam(teamKey) Then Return setResponseAccessDenied

        If Not objArray Is Nothing Then
            For Each User As Object In objArray
                ' Entries with a null UserKey are skipped without an error.
                If Not User("UserKey").Equals(DBNull.Value) Then
                    userKey = User("UserKey")

                    d.removeParameters()
                    d.addParameter("@TeamKey", teamKey)
                    d.addParameter("@UserKey", userKey)

                    Call d.execNonQuery("sptTeamUserInsert")
                    ' result keeps only the first negative return value, and the loop goes on
                    ' inserting the remaining users. Returns of 0, -2 and -3 leave result at -2
                    ' and produce the error code "-3".
                    If d.ReturnValue < 0 AndAlso result >= 0 Then result = d.ReturnValue
                End If
            Next

        End If
        ' On any failure no "users" table is returned. updateEDI relies on that table to report
        ' the team key.
        If result < 0 Then
            Me.appendError((result - 1).ToString, "row", parms("TeamKey"), "adminTeam")
        Else
            Dim dt As System.Data.DataTable
            d.removeParameters()
            d.addParameter("@TeamKey", teamKey)

            dt = d.executeDataTable("sptTeamUserGetList")

            Me.addTable(dt, "users")

        End If

        Return setResponse
    End Function
    ''' <summary>
    ''' Saves a team and adds one user to it in a single request. The nested Team object supplies
    ''' the user key, team name and, when needed, the fields used to save the team.
    ''' </summary>
    Public Function updateEDI(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        If Not initRequest(request) Then Return response

        Dim RO As New RemoteObjectRequest(companyKey, Me.userKey)
        Dim TeamUserList As com.TheSilentGroup.Fluorine.ASObject = New com.TheSilentGroup.Fluorine.ASObject
        Dim users As com.TheSilentGroup.Fluorine.ASObject()
        Dim TeamKey As Long
        Dim TeamName As String
        Dim active As Integer

        Dim UserKey As Integer = parms("Team")("UserKey")

        TeamName = parms("Team")("TeamName")

        ' The team row is saved only when the top-level teamKey is zero or less. updateTeam's own
        ' response is discarded, and only the later insertTeamUser response is returned.
        If parms("teamKey") <= 0 Then
            TeamKey = parms("Team")("teamKey")
            active = parms("Team")("Active")
            RO.addParam("TeamKey", TeamKey)
            RO.addParam("TeamName", TeamName)
            RO.addParam("Active", active)

            updateTeam(RO)
        End If

        TeamUserList.Add("UserKey", UserKey)
        users = {TeamUserList}

        ' The key used for the membership insert comes from f.ValidTeamName, given the company key
        ' and the team name, and not from the request.
        TeamKey = f.ValidTeamName(companyKey, TeamName)
        ' Clearing the parameters drops the team fields, so insertTeamUser sees only users and
        ' teamKey.
        RO.clearParams()
        RO.addParam("users", users) ' doing the same addition task with users param in to new array sptTeamUserInsert take the param line to insert the team members in sptTeamUser
        RO.addParam("teamKey", TeamKey)

        response = insertTeamUser(RO)

        Dim userTable As System.Data.DataTable = Nothing
        ' The "users" table exists only when the insert succeeded. Its first row's TeamKey is
        ' copied to the top of the response for the caller.
        If response("data") IsNot Nothing Then userTable = response("data")("users")

        If userTable IsNot Nothing AndAlso userTable.Rows.Count > 0 Then
            response.Add("TeamKey", userTable.Rows(0)("TeamKey"))
        End If

        Return response
    End Function

    ''' <summary>
    ''' Runs the per-field checks for an imported team row and resolves UserKey. It returns True
    ''' when the row has no errors.
    ''' </summary>
    Public Function prepImport(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements GALTEVIO.Framework.IValidation.prepImport
        Dim KeyResult As Integer = 0
        ' Simple field length validations on all/any/some/none apply here
        With validation
            ' TeamName is limited to 200 characters.
            .validLength("TeamName", 200)
            .validBoolean("Active", True)

            ' MANY-TIME Non-Reference Values: VERIFY and check or get entity key. Non-Required field.
            .setEntityKey("UserKey", f.validUser(.companyKey, .getFieldValue("UserKey"), UserType.username), False)
        End With
        Return Not validation.rowErrorsExist
    End Function

    ''' <summary>
    ''' Applies the decision checks after prepImport; a row without a TeamName fails.
    ''' </summary>
    Public Function validateData(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements GALTEVIO.Framework.IValidation.validateData
        With validation
            ' Here, we are manually using "required", "unique", and other validation-decision methods
            .required("TeamName")
        End With

        Return Not validation.rowErrorsExist
    End Function
End Class
End Namespace
