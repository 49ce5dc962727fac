' Serves remote admin requests from a Flex client that change employee records: cost rates, paid
' time, default service and start page, calendar folder colours and access, sales goals, sync
' cleanup and project hourly rates. Each public request handler first calls initRequest, then
' reads the request values from parms and runs one or more stored procedures or SQL statements
' through the shared command object d. Because d is shared, every write clears its parameters with
' RemoveParameters before adding new ones. Exceptions are caught and passed to appendError, and
' most handlers finish with setResponse, so the client gets back errors and any values added to
' data.
Imports System.Web
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Utility

Namespace WJAPP.Modules.Admin
Partial Public Class Employee
  Inherits RemoteObjectHandler
  Implements IValidation

#Region " Flex Methods "

  ''' <summary>
  ''' Sets the employee's cost rate for a date range by calling sptUserUpdateCostRate. The write
  ''' runs only after checkAccess passes for this user under "adminemployee". Start date, end date
  ''' and overtime cost pass through DBValue, while HourlyCost is given 0.0 as its OverrideBlank
  ''' fallback.
  ''' </summary>
  Public Function updateProjectCost(ByVal request As ASObject) As ASObject
    If initRequest(request) = False Then Return response

    ' The dates and costs come from the nested "options" object, but the employee key is read from
    ' the top-level request values.
    Dim options As ASObject = parms("options")
    Dim userKey As Long

    userKey = OverrideBlank(parms("employeeKey"), 0)

    If checkAccess("tUser", userKey, "adminemployee") = False Then
      Return setResponseAccessDenied()
    End If

    Try
      d.RemoveParameters()
      d.AddParameter("@UserKey", userKey)
      d.AddParameter("@StartDate", DBValue(OverrideBlank(options("StartDate"))))
      d.AddParameter("@EndDate", DBValue(OverrideBlank(options("EndDate"))))
      d.AddParameter("@HourlyCost", OverrideBlank(options("HourlyCost"), 0.0))
      d.AddParameter("@OvertimeCost", DBValue(options("OvertimeCost")))
      d.ExecNonQuery("sptUserUpdateCostRate")
    Catch ex As Exception
      appendError(ex.Message)
    End Try

    Return setResponse()
  End Function

  ''' <summary>
  ''' Marks the employee's time in the StartDate–EndDate window as paid for the current company.
  ''' Paid uses 1 as its OverrideBlank fallback, so a call without a Paid value sends 1.
  ''' </summary>
  Public Function markTimeAsPaid(ByVal request As ASObject) As ASObject
    If initRequest(request) = False Then Return response

    Dim options As ASObject = parms("options")
    Dim userKey As Long

    userKey = OverrideBlank(parms("employeeKey"), 0)

    Try
      d.RemoveParameters()
      d.AddParameter("@CompanyKey", companyKey)
      d.AddParameter("@UserKey", userKey)
      d.AddParameter("@StartDate", options("StartDate"))
      d.AddParameter("@EndDate", options("EndDate"))
      d.AddParameter("@Paid", OverrideBlank(options("Paid"), 1))
      d.ExecNonQuery("sptTimeMarkAsPaid")


    Catch ex As Exception
      appendError(ex.Message)
    End Try

    Return setResponse()
  End Function

  ''' <summary>
  ''' Unlike the other handlers, the user key here comes from options("UserKey") and not from the
  ''' top-level parms.
  ''' </summary>
  Public Function updateDefaultService(ByVal request As ASObject) As ASObject
    If initRequest(request) = False Then Return response

    Dim options As ASObject = parms("options")
    Dim userKey As Long

    userKey = OverrideBlank(options("UserKey"), 0)

    Try
      d.RemoveParameters()
      d.AddParameter("@UserKey", userKey)
      d.AddParameter("@ServiceKey", OverrideBlank(options("DefaultServiceKey"), 0))
      ' OverwriteService, TaskIncompleteOnly and ProjectKey all use 0 as their OverrideBlank
      ' fallback before being passed to sptUserUpdateDefaultService.
      d.AddParameter("@OverwriteService", OverrideBlank(options("OverwriteService"), 0))
      d.AddParameter("@TaskIncompleteOnly", OverrideBlank(options("TaskIncompleteOnly"), 0))
      d.AddParameter("@ProjectKey", OverrideBlank(options("ProjectKey"), 0))
      d.ExecNonQuery("sptUserUpdateDefaultService")

    Catch ex As Exception
      appendError(ex.Message)
    End Try

    ' The handler builds the response itself and does not call setResponse. It returns the
    ' procedure's return value as updatedCount and echoes the key and description sent in, so the
    ' client can show the new default service.
    data.Add("updatedCount", d.ReturnValue)
    response("DefaultServiceKey") = OverrideBlank(options("DefaultServiceKey"), 0)
    response("ServiceDescription") = OverrideBlank(options("ServiceDescription"))
    response("data") = data

    Return response
  End Function

  Public Function updateDefaultPage(ByVal request As ASObject) As ASObject
    If initRequest(request) = False Then Return response

    Dim userKey As Long = OverrideBlank(parms("employeeKey"), 0)

    ' A key of 0 or less means no usable employee key was sent, so no update is run and only the
    ' response is returned.
    If userKey > 0 Then
      Dim sql As String

      sql = "Update tUser Set DefaultActionID = 'today.creative'" _
          & " Where UserKey = " & userKey

      d.RemoveParameters()
      d.ExecNonQuery(CommandType.Text, sql)
    End If

    Return setResponse()

  End Function

  ''' <summary>
  ''' Applies calendar settings from one item. Nothing is written unless the item has a CMFolderKey
  ''' and a non-empty DefaultCalendarColor; the Return statements inside Try leave the sub early.
  ''' Three writes then run in order: the user's default colour, the folder's colour entry, and the
  ''' folder name.
  ''' </summary>
  Public Sub updateCalendar(ByVal item As ASObject, ByVal key As Long)
    If Not item Is Nothing Then
      Try
        If item("CMFolderKey") Is Nothing Then Return
        If OverrideBlank(item("DefaultCalendarColor")).Length = 0 Then Return

        d.RemoveParameters()
        d.AddParameter("@UserKey", key)
        d.AddParameter("@DefaultCalendarColor", item("DefaultCalendarColor"))
        d.ExecNonQuery("spCalendarManagerSetUserDefaultColor")

        d.RemoveParameters()
        ' The item's own UserKey takes precedence over the key argument, which is only the
        ' OverrideBlank fallback.
        d.AddParameter("@UserKey", OverrideBlank(item("UserKey"), key))
        d.AddParameter("@Entity", "tCMFolder")
        d.AddParameter("@EntityKey", OverrideBlank(item("CMFolderKey"), 0))
        d.AddParameter("@CalendarColor", OverrideBlank(item("DefaultCalendarColor")))
        d.AddParameter("@WhiteText", OverrideBlank(item("WhiteText"), 0))
        d.ExecNonQuery("sptAppCalendarUpdateColor")

        Dim sql As String

        ' The CompanyKey condition limits the rename to folders of the current company.
        sql = "update tCMFolder set FolderName = @FolderName"
        sql += " Where CMFolderKey = @CMFolderKey AND CompanyKey = @CompanyKey"

        d.RemoveParameters()
        d.AddParameter("@FolderName", OverrideBlank(item("FolderName")))
        d.AddParameter("@CMFolderKey", CLng(item("CMFolderKey")))
        d.AddParameter("@CompanyKey", companyKey)
        d.ExecNonQuery(CommandType.Text, sql)

      Catch ex As Exception
        appendError(ex.Message)
      End Try
    End If

  End Sub

  ''' <summary>
  ''' Sends one sptCMFolderSecurityUpdate call per security group, all for the same folder. If one
  ''' call throws, the loop stops, and the groups already written stay written.
  ''' </summary>
  Private Sub updateCalSecurityGroups(list As Array, folderKey As Integer)
    If Not list Is Nothing Then
      Try
        Dim item As ASObject

        For i As Integer = 0 To list.Length - 1
          item = list(i)
          d.RemoveParameters()
          d.AddParameter("@CMFolderKey", folderKey)
          d.AddParameter("@Entity", "tSecurityGroup")
          d.AddParameter("@EntityKey", item("SecurityGroupKey"))
          d.AddParameter("@CanView", OverrideBlank(item("CanView"), 0))
          d.AddParameter("@CanAdd", OverrideBlank(item("CanAdd"), 0))
          d.ExecNonQuery("sptCMFolderSecurityUpdate")
        Next
      Catch ex As Exception
        appendError(ex.Message)
      End Try
    End If

  End Sub

  ''' <summary>
  ''' Works like updateCalSecurityGroups, but with Entity "tUser" and each item's UserKey as the
  ''' entity key.
  ''' </summary>
  Private Sub updateCalStaff(list As Array, folderKey As Integer)
    If Not list Is Nothing Then
      Try
        Dim item As ASObject

        For i As Integer = 0 To list.Length - 1
          item = list(i)
          d.RemoveParameters()
          d.AddParameter("@CMFolderKey", folderKey)
          d.AddParameter("@Entity", "tUser")
          d.AddParameter("@EntityKey", item("UserKey"))
          d.AddParameter("@CanView", OverrideBlank(item("CanView"), 0))
          d.AddParameter("@CanAdd", OverrideBlank(item("CanAdd"), 0))
          d.ExecNonQuery("sptCMFolderSecurityUpdate")
        Next
      Catch ex As Exception
        appendError(ex.Message)
      End Try
    End If

  End Sub

  ''' <summary>
  ''' Saves a yearly sales goal for the user, split by month, with 0.0 as the OverrideBlank fallback
  ''' for each amount. The return value of sptUserSalesGoalUpdate is treated as the goal key.
  ''' </summary>
  Public Function insertLine(ByVal request As ASObject) As ASObject
    If initRequest(request) = False Then Return response

    Dim line As ASObject = parms("line")
    Dim mapList As New ArrayList
    Dim key As Long

    d.RemoveParameters()
    d.AddParameter("@GoalKey", DBValue(line("GoalKey")))
    d.AddParameter("@EntityKey", parms("UserKey"))
    d.AddParameter("@Entity", "tUser")
    d.AddParameter("@Year", line("Year"))
    d.AddParameter("@Total", OverrideBlank(line("Total"), 0.0))
    d.AddParameter("@Month1", OverrideBlank(line("Month1"), 0.0))
    d.AddParameter("@Month2", OverrideBlank(line("Month2"), 0.0))
    d.AddParameter("@Month3", OverrideBlank(line("Month3"), 0.0))
    d.AddParameter("@Month4", OverrideBlank(line("Month4"), 0.0))
    d.AddParameter("@Month5", OverrideBlank(line("Month5"), 0.0))
    d.AddParameter("@Month6", OverrideBlank(line("Month6"), 0.0))
    d.AddParameter("@Month7", OverrideBlank(line("Month7"), 0.0))
    d.AddParameter("@Month8", OverrideBlank(line("Month8"), 0.0))
    d.AddParameter("@Month9", OverrideBlank(line("Month9"), 0.0))
    d.AddParameter("@Month10", OverrideBlank(line("Month10"), 0.0))
    d.AddParameter("@Month11", OverrideBlank(line("Month11"), 0.0))
    d.AddParameter("@Month12", OverrideBlank(line("Month12"), 0.0))

    Try
      d.ExecNonQuery("sptUserSalesGoalUpdate")
    Catch ex As Exception
      appendError(ex.Message)
    End Try

    ' Example: a return value of 57 stores GoalKey 57 and adds a map item pairing the client's
    ' GoalKey with 57. A negative return value leaves key at 0, so no map item is added.
    If d.ReturnValue < 0 Then
      appendError("There was an Error Creating Sales Goals")
    Else
      key = d.ReturnValue
      data.Add("GoalKey", key)
    End If

    If key > 0 Then mapList.Add(createMapItem(OverrideBlank(line("GoalKey")), key))

    response("keyMap") = mapList.ToArray

    Return setResponse()
  End Function

  ''' <summary>
  ''' Uses the same procedure and parameters as insertLine, but only reports a negative return value
  ''' as an error and returns no key map.
  ''' </summary>
  Public Function updateLine(ByVal request As ASObject) As ASObject
    If initRequest(request) = False Then Return response

    Dim line As ASObject = parms("line")
    Dim mapList As New ArrayList

    d.RemoveParameters()
    d.AddParameter("@GoalKey", DBValue(line("GoalKey")))
    d.AddParameter("@EntityKey", parms("UserKey"))
    d.AddParameter("@Entity", "tUser")
    d.AddParameter("@Year", line("Year"))
    d.AddParameter("@Total", OverrideBlank(line("Total"), 0.0))
    d.AddParameter("@Month1", OverrideBlank(line("Month1"), 0.0))
    d.AddParameter("@Month2", OverrideBlank(line("Month2"), 0.0))
    d.AddParameter("@Month3", OverrideBlank(line("Month3"), 0.0))
    d.AddParameter("@Month4", OverrideBlank(line("Month4"), 0.0))
    d.AddParameter("@Month5", OverrideBlank(line("Month5"), 0.0))
    d.AddParameter("@Month6", OverrideBlank(line("Month6"), 0.0))
    d.AddParameter("@Month7", OverrideBlank(line("Month7"), 0.0))
    d.AddParameter("@Month8", OverrideBlank(line("Month8"), 0.0))
    d.AddParameter("@Month9", OverrideBlank(line("Month9"), 0.0))
    d.AddParameter("@Month10", OverrideBlank(line("Month10"), 0.0))
    d.AddParameter("@Month11", OverrideBlank(line("Month11"), 0.0))
    d.AddParameter("@Month12", OverrideBlank(line("Month12"), 0.0))

    Try
      d.ExecNonQuery("sptUserSalesGoalUpdate")
    Catch ex As Exception
      appendError(ex.Message)
    End Try

    If d.ReturnValue < 0 Then
      appendError("There was an Error Updating Sales Goals")
    End If

    Return setResponse()

  End Function

  ''' <summary>
  ''' Builds one keyMap entry, tagged with table "lines", so the client can replace the key it sent
  ''' with the key assigned on the server.
  ''' </summary>
  Private Function createMapItem(oldKey As String, newKey As String) As ASObject
    Dim item As New ASObject

    item("table") = "lines"
    item("NewKey") = newKey
    item("OldKey") = oldKey

    Return item

  End Function

  Public Function cleanSync(ByVal request As ASObject) As ASObject
    If initRequest(request) = False Then Return response

    ' Both keys use OverrideNull with 0, not OverrideBlank as elsewhere. No try/catch surrounds
    ' this call, so a database exception is not routed to appendError.
    Dim cmFolderKey As Long = OverrideNull(parms("CMFolderKey"), 0)
    Dim userKey As Long = OverrideNull(parms("UserKey"), 0)

    d.RemoveParameters()
    d.AddParameter("@CMFolderKey", cmFolderKey)
    d.AddParameter("@UserKey", userKey)
    d.AddParameter("@CompanyKey", companyKey)
    d.ExecNonQuery("sptSyncItemClean")

    If d.ReturnValue < 0 Then
      appendError("There was an Error syncing")
    End If

    Return setResponse()

  End Function

  Public Function updateRates(ByVal request As ASObject) As ASObject
    If initRequest(request) = False Then Return response

    Dim userKey As Long = SQLKey(parms("UserKey"))

    ' Access is denied only when both checks fail: an "adminemployee" check on tUser, and a
    ' tUser_Contact check on the same key.
    If checkAccess("tUser", userKey, "adminemployee") = False AndAlso checkAccess("tUser_Contact", userKey) = False Then
      Return setResponseAccessDenied()
    End If

    Dim sql As String

    sql = "UPDATE a" _
        & " SET HourlyRate = " & SQLNumber(parms("Rate"))
    sql += " FROM tAssignment a"
    ' The joins limit the update to assignments on projects of the current company, for a user who
    ' belongs to it either through OwnerCompanyKey or, when that is null, through CompanyKey.
    sql += " INNER JOIN tProject p (nolock) ON p.ProjectKey = a.ProjectKey AND p.CompanyKey = @CompanyKey"
    sql += " INNER JOIN tUser us (nolock) ON us.UserKey = a.UserKey AND ISNULL(us.OwnerCompanyKey, us.CompanyKey) = @CompanyKey"

    ' KeyList turns the "Keys" value into the project list. For example, keys 10 and 12 change
    ' this user's HourlyRate on those two projects only.
    sql += " WHERE a.ProjectKey IN (" & KeyList(parms("Keys")) & ")"
    sql += " AND a.UserKey = @UserKey"

    d.RemoveParameters()
    d.AddParameter("@CompanyKey", companyKey)
    d.AddParameter("@UserKey", userKey)
    d.ExecNonQuery(CommandType.Text, sql)

    Return setResponse()

  End Function

#End Region

End Class
End Namespace
