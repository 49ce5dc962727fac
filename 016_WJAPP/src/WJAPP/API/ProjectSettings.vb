' Serves a read-only project-settings endpoint. The GET handler turns an encrypted project key
' from the query string into an internal key, asks ProjectSettingsService to load that project,
' and maps the load status to a 404, a 403 or a JSON payload. The service checks that the project
' exists, then checks access, then runs one stored procedure that returns the project row plus
' team, billing-schedule and split-billing tables, and builds nested ASObject sections from them.
' Sections are then pruned by the project's kind and by field security before being wrapped as an
' entity detail.
Imports System.Collections
Imports System.Collections.Generic
Imports GALTEVIO.Framework

Namespace WJAPP.API
''' <summary>
''' Load outcome handed from the service to the handler; Load sets Detail only when Status is
''' Allowed.
''' </summary>
Public Class ProjectSettingsLoadResult
  Public Property Status As ProjectSettingsLoadStatus
  Public Property Detail As com.TheSilentGroup.Fluorine.ASObject
End Class

Public Class ProjectSettings
  Inherits APIBase

  Public Sub New(ByVal path As String)
    me.path = path
  End Sub

  ''' <summary>
  ''' The key is resolved before any service or database work, so a missing or unusable key ends
  ''' with a 400 and no lookup. The service's Load throws when the projection is incomplete; that
  ''' lands in the Catch below as a 500.
  ''' </summary>
  Public Overrides Sub getHandler()

    Dim lookupKey As String = If(request.QueryString("key"), String.Empty).Trim()
    Dim internalProjectKey As Long
    If Not tryResolveOpaqueProjectKey(lookupKey, internalProjectKey) Then
      addError("-2", "projects")
      setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")
      Exit Sub
    End If

    Try
      Dim product As New ProjectSettingsService(companyKey, userKey)
      Dim loadResult As ProjectSettingsLoadResult = product.Load(internalProjectKey)

      Select Case loadResult.Status
        Case ProjectSettingsLoadStatus.NotFound
          appendError("Project not found.", "", 0, StatusCodes.NOT_FOUND)
          setupResponse(context, StatusCodes.NOT_FOUND, 0, "application/json")
        Case ProjectSettingsLoadStatus.AccessDenied
          appendError("Access denied.", "", 0, StatusCodes.FORBIDDEN)
          setupResponse(context, StatusCodes.FORBIDDEN, 0, "application/json")
        Case ProjectSettingsLoadStatus.Allowed
          ' Only the Allowed case writes data, so a NotFound or AccessDenied response carries no
          ' project payload.
          data("project") = loadResult.Detail
      End Select
    Catch ex As Exception
      u.logError("Project Settings API failed for company " & companyKey & ": " & ex.ToString)
      appendError("Unable to load Project Settings.", "", 0, StatusCodes.INTERNAL_SERVER_ERROR)
      setupResponse(context, StatusCodes.INTERNAL_SERVER_ERROR, 0, "application/json")
    End Try
  End Sub

  ''' <summary>
  ''' Accepts only the encrypted form of a key. An empty value and any value that already parses as
  ''' a plain Long are refused, so raw numeric ids cannot be passed directly. The decrypted text
  ''' must parse to a positive Long: a decrypted "0" or "-3" gives False. Anything Decrypt throws is
  ''' also turned into False, and projectKey is left at 0 whenever the result is False.
  ''' </summary>
  Private Function tryResolveOpaqueProjectKey(ByVal value As String, ByRef projectKey As Long) As Boolean
    projectKey = 0
    If value.Length = 0 Then Return False

    Dim directKey As Long
    If Long.TryParse(value, directKey) Then Return False

    Try
      Return Long.TryParse(Decrypt(value), projectKey) AndAlso projectKey > 0
    Catch
      projectKey = 0
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Only GET is served; POST, PUT and DELETE all answer through responseInvalid.
  ''' </summary>
  Public Overrides Sub postHandler()
    responseInvalid()
  End Sub

  Public Overrides Sub putHandler()
    responseInvalid()
  End Sub

  Public Overrides Sub deleteHandler()
    responseInvalid()
  End Sub

End Class

''' <summary>
''' Flags read from the project row that decide which response sections
''' ProjectSettingsBusinessState.Apply removes.
''' </summary>
Public Class ProjectSettingsRecordState
  Public Property PlanningProject As Boolean
  Public Property Opportunity As Boolean
  Public Property Retainer As Boolean
  Public Property PlanningProjectBillOption As Integer

  Public ReadOnly Property IsOpportunityRetainer As Boolean
    Get
      Return Opportunity OrElse Retainer
    End Get
  End Property
End Class

Public NotInheritable Class ProjectSettingsBusinessState
  Private Sub New()
  End Sub

  ''' <summary>
  ''' Removes whole sections that do not apply to the project's kind. The schedule section goes for
  ''' planning projects. The accounting, billing and media sections go for opportunities and
  ''' retainers. The media section also goes for planning projects.
  ''' </summary>
  Public Shared Sub Apply(ByVal record As com.TheSilentGroup.Fluorine.ASObject, ByVal state As ProjectSettingsRecordState)
    If record Is Nothing OrElse state Is Nothing Then Return

    If state.PlanningProject Then record.Remove("schedule")
    If state.IsOpportunityRetainer Then
      record.Remove("accounting")
      record.Remove("billing")
      record.Remove("media")
    End If
    ' This reduces to: the project is an opportunity, a retainer or a planning project, or its
    ' bill option is 1. For example, an ordinary project with option 0 keeps billingSchedule,
    ' while the same project with option 1 loses it.
    If Not (Not state.IsOpportunityRetainer AndAlso Not state.PlanningProject) OrElse state.PlanningProjectBillOption = 1 Then
      record.Remove("billingSchedule")
    End If
    If state.PlanningProject Then record.Remove("media")
  End Sub
End Class

Public Class ProjectSettingsService
  Private ReadOnly companyKey As Long
  Private ReadOnly userKey As Long
  ''' <summary>
  ''' One DAL instance is shared by projectExists and Load, which is why each query resets its
  ''' parameters before adding its own.
  ''' </summary>
  Private ReadOnly d As New DAL
  Private ReadOnly rights As Rights

  Public Sub New(ByVal companyKey As Long, ByVal userKey As Long)
    Me.companyKey = companyKey
    Me.userKey = userKey
    rights = New Rights(userKey, companyKey, True)
  End Sub

  ''' <summary>
  ''' Existence is checked before access, so an unknown key gives NotFound without a rights lookup.
  ''' The full query must return at least four tables and exactly one project row, or Load throws.
  ''' Business-state pruning runs before field security, and both run on the finished record before
  ''' it is wrapped.
  ''' </summary>
  Public Function Load(ByVal projectKey As Long) As ProjectSettingsLoadResult
    If projectKey <= 0 OrElse Not projectExists(projectKey) Then
      Return New ProjectSettingsLoadResult() With {.Status = ProjectSettingsLoadStatus.NotFound}
    End If

    Dim projectAccess As Boolean = rights.checkAccess(companyKey, "tProject", projectKey, "", True, False, False)
    If Not projectAccess Then
      Return New ProjectSettingsLoadResult() With {.Status = ProjectSettingsLoadStatus.AccessDenied}
    End If

    d.RemoveParameters(False)
    d.AddParameter("@CompanyKey", companyKey)
    d.AddParameter("@ProjectKey", projectKey)
    ' The same procedure serves both calls; ExistenceOnly 0 asks for the full projection here,
    ' while projectExists passes 1.
    d.AddParameter("@ExistenceOnly", 0L)
    Dim data As DataSet = d.ExecuteDataset("spApiProjectSettingsGet")
    If data Is Nothing OrElse data.Tables.Count < 4 OrElse data.Tables(0).Rows.Count <> 1 Then
      Throw New InvalidOperationException("Project Settings projection returned an incomplete result.")
    End If

    Dim security As New APIFieldSecurityContext(companyKey, userKey)
    Dim project As DataRow = data.Tables(0).Rows(0)
    Dim recordState As New ProjectSettingsRecordState() With {
      .PlanningProject = booleanValue(project("planningProject")),
      .Opportunity = booleanValue(project("opportunity")),
      .Retainer = booleanValue(project("retainer")),
      .PlanningProjectBillOption = Convert.ToInt32(If(Convert.IsDBNull(project("planningProjectBillOption")), 0, project("planningProjectBillOption")))
    }
    Dim ret As com.TheSilentGroup.Fluorine.ASObject = buildRecord(project, data, security, recordState)
    ProjectSettingsBusinessState.Apply(ret, recordState)
    APIFieldSecurity.Apply(APIFieldSecuritySurface.ProjectSettings, Nothing, ret, security)
    Dim detail As APIEntityDetailResult = APIEntityDetailResult.AllowedResult("projects", projectKey, ret)

    Return New ProjectSettingsLoadResult() With {.Status = ProjectSettingsLoadStatus.Allowed, .Detail = APIEntityDetailService.BuildApprovalEntityDetail(detail)}
  End Function

  Private Function projectExists(ByVal projectKey As Long) As Boolean
    d.RemoveParameters(False)
    d.AddParameter("@CompanyKey", companyKey)
    d.AddParameter("@ProjectKey", projectKey)
    d.AddParameter("@ExistenceOnly", 1L)
    Dim row As DataRow = d.ExecuteDataRow("spApiProjectSettingsGet")
    Return row IsNot Nothing AndAlso booleanValue(row("projectExists"))
  End Function

  ''' <summary>
  ''' The tables are read by position: table 1 holds team members, table 2 the billing-schedule rows
  ''' and table 3 split-billing rows. Every section is always built here, and Apply later drops the
  ''' ones the project kind excludes.
  ''' </summary>
  Private Function buildRecord(ByVal project As DataRow, ByVal source As DataSet, ByVal security As APIFieldSecurityContext, ByVal state As ProjectSettingsRecordState) As com.TheSilentGroup.Fluorine.ASObject
    Dim ret As New com.TheSilentGroup.Fluorine.ASObject()
    ret("project") = buildProjectSection(project, source.Tables(1), security)
    ret("schedule") = buildScheduleSection(project)
    ret("accounting") = buildAccountingSection(project, security)
    ret("billing") = buildBillingSection(project, source.Tables(3), security)
    ret("billingSchedule") = buildBillingSchedule(source.Tables(2))
    ret("media") = fields(project, {"flightStartDate", "flightEndDate", "flightInterval", "insertionOrderCommission", "broadcastOrderCommission"})
    Return ret
  End Function

  Private Function buildProjectSection(ByVal project As DataRow, ByVal teamSource As DataTable, ByVal security As APIFieldSecurityContext) As com.TheSilentGroup.Fluorine.ASObject
    Dim ret As com.TheSilentGroup.Fluorine.ASObject = fields(project, {"projectName", "projectNumber", "description", "projectColor", "modelYear", "projectStatus", "projectStatusID", "projectType", "clientProjectNumber"})
    addRelated(ret, "client", project, "clientKey", "tCompany", {"clientID", "clientName"})
    addRelated(ret, "accountManager", project, "accountManagerKey", "tUser", {"accountManagerName"})
    addRelated(ret, "billingContact", project, "billingContactKey", "tUser", {"billingContactName"})
    addRelated(ret, "projectManager", project, "projectManagerKey", "tUser", {"projectManagerName"})
    ' The team block, including each member's hourly rate, is present only with the prjEditTeam
    ' right. Even then, members whose user record the caller cannot access are silently left out.
    If security.Allows(APIFieldSecurityConditionKind.Right, "prjEditTeam") Then
      Dim team As New com.TheSilentGroup.Fluorine.ASObject()
      team("name") = dbValue(project("teamName"))
      Dim members As New ArrayList()
      For Each r As DataRow In teamSource.Rows
        Dim memberKey As Long = longValue(r("userKey"))
        If memberKey > 0 AndAlso rights.checkAccess(companyKey, "tUser", memberKey, "", True, False, False) Then
          Dim m As com.TheSilentGroup.Fluorine.ASObject = fields(r, {"userName", "title", "active"})
          m("key") = APIBase.Encrypt(memberKey.ToString())
          ' hourlyRate goes through dbValue rather than normalizedValue, so it is returned as
          ' stored apart from NULL becoming Nothing.
          m("hourlyRate") = dbValue(r("hourlyRate"))
          members.Add(m)
        End If
      Next
      team("members") = members
      ret("team") = team
    End If
    Return ret
  End Function

  Private Function buildScheduleSection(ByVal project As DataRow) As com.TheSilentGroup.Fluorine.ASObject
    Return fields(project, {"startDate", "completeDate", "scheduleDirection", "autoIDTask", "simpleSchedule", "workMonday", "workTuesday", "workWednesday", "workThursday", "workFriday", "workSaturday", "workSunday", "excludeFromResourceManagement", "overrideResourceManagementExclusion", "bucketPerWeek", "overrideScheduleOptions", "statusNotes", "nextSteps", "clientNotes", "dateCreated", "dateUpdated"})
  End Function

  Private Function buildAccountingSection(ByVal project As DataRow, ByVal security As APIFieldSecurityContext) As com.TheSilentGroup.Fluorine.ASObject
    Dim ret As com.TheSilentGroup.Fluorine.ASObject = fields(project, {"closed", "closeDate", "nonBillable", "utilizationType", "doNotPostWIP"})
    If security.Allows(APIFieldSecurityConditionKind.Right, "prjViewRevenueSource") Then
      ' These names already begin in lower case, so adding them after fields has lower-camelled
      ' the base set needs no second key pass.
      copyFields(ret, project, {"glCompanyName", "officeID", "officeName", "classID", "className", "currencyID"})
    End If
    ' The same value is also returned in the billing section, so it survives if Apply drops either
    ' section.
    ret("anyoneChargeTime") = booleanOrNull(project("anyoneChargeTime"))
    Return ret
  End Function

  Private Function buildBillingSection(ByVal project As DataRow, ByVal splitSource As DataTable, ByVal security As APIFieldSecurityContext) As com.TheSilentGroup.Fluorine.ASObject
    Dim ret As com.TheSilentGroup.Fluorine.ASObject = fields(project, {"billingMethod", "expensesNotIncluded", "projectBillingStatus", "projectBillingStatusID", "billingGroupCode", "invoiceLayout", "showTransactionsOnInvoices", "getRateFrom", "hourlyRate", "overrideRateForNonBillableServices", "titleRateSheetName", "timeRateSheetName", "getMarkupFrom", "itemMarkup", "itemRateSheetName", "limitProjectServices", "planningProject", "planningBillOption", "planningProjectMultipleTasks", "planningProjectAutoRollover", "planningProjectRolloverDate", "planningProjectAllowPeople", "forecastAsFixedFee"})
    addRelated(ret, "billingManager", project, "billingManagerKey", "tUser", {"billingManagerName"})
    ret("anyoneChargeTime") = booleanOrNull(project("anyoneChargeTime"))
    If security.Allows(APIFieldSecurityConditionKind.Customization, "ObvilixRequireComments") AndAlso booleanValue(project("opportunity")) Then ret("requireCommentsOnTimeEntries") = booleanOrNull(project("requireCommentsOnTimeEntries"))
    ' Split rows are returned only under the SplitBilling preference, and only for clients the
    ' caller can access. Both the split row key and the client key are encrypted.
    If security.Allows(APIFieldSecurityConditionKind.BooleanPreference, "SplitBilling") Then
      Dim split As New ArrayList()
      For Each r As DataRow In splitSource.Rows
        Dim clientKey As Long = longValue(r("clientKey"))
        If clientKey > 0 AndAlso rights.checkAccess(companyKey, "tCompany", clientKey, "", True, False, False) Then
          Dim s As com.TheSilentGroup.Fluorine.ASObject = fields(r, {"clientID", "clientName", "percentage"})
          s("key") = APIBase.Encrypt(Convert.ToString(r("projectSplitBillingKey")))
          s("clientKey") = APIBase.Encrypt(clientKey.ToString())
          split.Add(s)
        End If
      Next
      ret("splitBilling") = split
    End If
    Return ret
  End Function

  ''' <summary>
  ''' Every schedule row is returned, even when its linked task, worksheet or invoice is not
  ''' visible. In that case only that link's fields are omitted. For example, a row with TaskKey 0
  ''' has no taskKey, taskID or taskName.
  ''' </summary>
  Private Function buildBillingSchedule(ByVal source As DataTable) As ArrayList
    Dim ret As New ArrayList()
    For Each r As DataRow In source.Rows
      Dim item As com.TheSilentGroup.Fluorine.ASObject = fields(r, {"NextBillDate", "Comments", "PercentBudget", "EstimatedDollarAmount", "DollarAmount", "AdvanceBill", "BilledComment", "BillingMethod"})
      item("key") = APIBase.Encrypt(Convert.ToString(r("BillingScheduleKey")))
      Dim taskKey As Long = longValue(r("TaskKey"))
      If taskKey > 0 AndAlso rights.checkAccess(companyKey, "tTask", taskKey, "", True, False, False) Then
        item("taskKey") = APIBase.Encrypt(taskKey.ToString())
        item("taskID") = dbValue(r("TaskID"))
        item("taskName") = dbValue(r("TaskName"))
      End If
      Dim billingWorksheetKey As Long = longValue(r("BillingKey"))
      If billingWorksheetKey > 0 AndAlso rights.checkAccess(companyKey, "tBilling", billingWorksheetKey, "", True, False, False) Then
        item("billingWorksheetKey") = APIBase.Encrypt(billingWorksheetKey.ToString())
        item("billingWorksheetID") = dbValue(r("BillingID"))
      End If
      Dim invoiceKey As Long = longValue(r("InvoiceKey"))
      If invoiceKey > 0 AndAlso rights.checkAccess(companyKey, "tInvoice", invoiceKey, "", True, False, False) Then
        item("invoiceKey") = APIBase.Encrypt(invoiceKey.ToString())
        item("invoiceNumber") = dbValue(r("InvoiceNumber"))
        item("invoiceDate") = dbValue(r("InvoiceDate"))
        item("invoicedAmount") = dbValue(r("InvoicedAmount"))
      End If
      ' The source columns are PascalCase; this pass, like the one inside fields, turns
      ' "NextBillDate" into "nextBillDate".
      ret.Add(lowerCamelKeys(item))
    Next
    Return ret
  End Function

  ''' <summary>
  ''' Adds nothing when the key is 0 or negative, or when the caller cannot access the entity. The
  ''' response then simply lacks that property rather than holding an empty object.
  ''' </summary>
  Private Sub addRelated(ByVal dest As com.TheSilentGroup.Fluorine.ASObject, ByVal name As String, ByVal source As DataRow, ByVal keyField As String, ByVal entity As String, ByVal valueFields As String())
    Dim relatedKey As Long = longValue(source(keyField))
    If relatedKey <= 0 OrElse Not rights.checkAccess(companyKey, entity, relatedKey, "", True, False, False) Then Return
    Dim item As com.TheSilentGroup.Fluorine.ASObject = fields(source, valueFields)
    item("key") = APIBase.Encrypt(relatedKey.ToString())
    dest(name) = item
  End Sub

  ''' <summary>
  ''' Columns missing from the row are skipped rather than raising, so the result omits those keys.
  ''' </summary>
  Private Function fields(ByVal source As DataRow, ByVal names As String()) As com.TheSilentGroup.Fluorine.ASObject
    Dim ret As New com.TheSilentGroup.Fluorine.ASObject()
    copyFields(ret, source, names)
    Return lowerCamelKeys(ret)
  End Function

  Private Sub copyFields(ByVal dest As com.TheSilentGroup.Fluorine.ASObject, ByVal source As DataRow, ByVal names As String())
    For Each fieldName As String In names
      If source.Table.Columns.Contains(fieldName) Then dest(fieldName) = normalizedValue(fieldName, source(fieldName))
    Next
  End Sub

  ''' <summary>
  ''' Only the first character is lowered: "BillingScheduleKey" becomes "billingScheduleKey". Two
  ''' source keys that differ only in that character's case end up under one response key, and the
  ''' one enumerated later wins.
  ''' </summary>
  Private Function lowerCamelKeys(ByVal source As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
    Dim ret As New com.TheSilentGroup.Fluorine.ASObject()
    For Each key As String In source.Keys
      Dim responseKey As String = If(key.Length = 0, key, Char.ToLowerInvariant(key(0)) & key.Substring(1))
      ret(responseKey) = source(key)
    Next
    Return ret
  End Function

  ''' <summary>
  ''' The name test is case-insensitive and runs before the date test, so a boolean-named column
  ''' never reaches date formatting. Dates become round-trip "o" strings in the invariant culture,
  ''' and other values pass through unchanged.
  ''' </summary>
  Private Function normalizedValue(ByVal name As String, ByVal value As Object) As Object
    If value Is Nothing OrElse Convert.IsDBNull(value) Then Return Nothing
    Dim key As String = name.ToLowerInvariant
    ' Prefix matches cover every column that starts with "work", "exclude" or "override", and every
    ' non-date column that starts with "planningproject". A column added later with one of these
    ' prefixes is also returned as a boolean.
    If key.StartsWith("work") OrElse key = "autoidtask" OrElse key = "simpleschedule" OrElse key = "closed" OrElse key = "nonbillable" OrElse key = "donotpostwip" OrElse key = "expensesnotincluded" OrElse key = "showtransactionsoninvoices" OrElse key = "overrideratefornonbillableservices" OrElse key = "limitprojectservices" OrElse (key.StartsWith("planningproject") AndAlso Not TypeOf value Is Date) OrElse key = "forecastasfixedfee" OrElse key = "active" OrElse key = "advancebill" OrElse key.StartsWith("exclude") OrElse key.StartsWith("override") Then Return booleanOrNull(value)
    If TypeOf value Is Date Then Return CType(value, Date).ToString("o", Globalization.CultureInfo.InvariantCulture)
    Return value
  End Function

  ''' <summary>
  ''' Any non-zero numeric value, such as 2, becomes True. A Boolean True converts to 1 and so stays
  ''' True. A value Convert.ToInt32 cannot handle throws.
  ''' </summary>
  Private Function booleanOrNull(ByVal value As Object) As Object
    If value Is Nothing OrElse Convert.IsDBNull(value) Then Return Nothing
    Return Convert.ToInt32(value) <> 0
  End Function

  ''' <summary>
  ''' NULL is read as False, so a missing flag behaves like an unset one in the record state.
  ''' </summary>
  Private Function booleanValue(ByVal value As Object) As Boolean
    Dim ret As Object = booleanOrNull(value)
    Return ret IsNot Nothing AndAlso DirectCast(ret, Boolean)
  End Function

  ''' <summary>
  ''' The value is parsed from its string form, so NULL or any text that is not an integer, such as
  ''' "12.5", gives 0. Callers treat 0 as no linked record.
  ''' </summary>
  Private Function longValue(ByVal value As Object) As Long
    If value Is Nothing OrElse Convert.IsDBNull(value) Then Return 0
    Dim ret As Long
    Long.TryParse(Convert.ToString(value), ret)
    Return ret
  End Function

  Private Function dbValue(ByVal value As Object) As Object
    Return If(value Is Nothing OrElse Convert.IsDBNull(value), Nothing, value)
  End Function

End Class

''' <summary>
''' Holder pairing a QuoteReplyLoadStatus with an optional ASObject record, shaped like
''' ProjectSettingsLoadResult.
''' </summary>
Public Class QuoteReplyLoadResult
  Public Property Status As QuoteReplyLoadStatus
  Public Property Record As com.TheSilentGroup.Fluorine.ASObject
End Class

End Namespace
