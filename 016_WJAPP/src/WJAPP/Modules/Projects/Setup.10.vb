' Server-side request handlers for project billing: linking invoices to and removing them from
' billing schedules, listing the invoices a schedule can take, and saving split-billing lines,
' client budget columns and work-type text. Each public handler calls initRequest first, reads its
' keys from parms and returns the shared response. The schedule handlers check billing-edit access
' on the project, then confirm through billingScheduleBelongsToProject that the schedule is the
' project's; that check also yields the schedule's AdvanceBill value, which filters which invoices
' count as linkable. All calls share the dbh helper's parameter list, so each stored procedure
' call clears it first.
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.Projects
  Partial Public Class Setup
    Inherits RemoteObjectHandler
    Implements IValidation


#Region "Billing Schedule Operations"

    ''' <summary>
    ''' If no schedule key is passed, the ownership check and the removal are both skipped and only
    ''' the refreshed schedule list comes back.
    ''' </summary>
    Public Function removeInvoiceFromSchedule(ByVal request As ASObject) As ASObject

      If Not initRequest(request) Then Return response

      Dim billingScheduleKey As Long = u.OverrideBlank(parms("billingScheduleKey"), 0L)
      Dim projectKey As Long = u.OverrideBlank(parms("projectKey"), 0L)
      Dim advanceBill As Long = 0

      If Not checkAccess("tProject", projectKey, "billingeditinvoice") Then Return setResponseAccessDenied()

      'make sure the schedule belongs to the project that was passed in
      If billingScheduleKey > 0 Then
        If billingScheduleBelongsToProject(billingScheduleKey, projectKey, advanceBill) = False Then
          Return setResponseAccessDenied()
        End If
      End If

      ' The project number is read before the database change so that the event log entry can
      ' carry it.
      Dim projectRow As DataRow = f.GetProjectRow(projectKey)
      Dim projectNumber As String = projectRow("ProjectNumber")

      'remove the invoice from the schedule if there is a schedule
      If billingScheduleKey > 0 Then
        dbh.RemoveParameters()
        dbh.AddParameter("@BillingScheduleKey", billingScheduleKey)
        dbh.ExecNonQuery("sptBillingScheduleRemoveInvoice")
        ' A negative return value from the procedure counts as failure: error -102 is appended
        ' against the schedule key and no event is logged.
        If dbh.ReturnValue < 0 Then
          appendError("-102", "row", billingScheduleKey, "editproject")
        Else
          f.LogEvent(companyKey, userKey, "Project", projectKey,
                   "Removed Invoice from Billing Schedule", projectKey,
                   "Invoice removed from Billing Schedule", projectNumber)
        End If
      End If

      ' Once access is granted, every path reaches this refresh, so the client gets the current
      ' schedule list even after a failed removal.
      dbh.RemoveParameters()
      dbh.AddParameter("@ProjectKey", projectKey)
      addTable(dbh.ExecuteDataTable("sptBillingScheduleGetList"), "billingScheduleList")

      Return response

    End Function

    ''' <summary>
    ''' Uses the same procedure and the same AdvanceBill filter as invoiceLinkableToSchedule, so the
    ''' invoices offered here are the ones linkToSchedule will accept.
    ''' </summary>
    Public Function getExistingInvoicesForSchedule(ByVal request As ASObject) As ASObject

      If Not initRequest(request) Then Return response

      Dim billingScheduleKey As Long = u.OverrideBlank(parms("billingScheduleKey"), 0L)
      Dim projectKey As Long = u.OverrideBlank(parms("projectKey"), 0L)
      ' Stays 0 unless a schedule key is given and passes the ownership check, so without a
      ' schedule the query runs with @AdvanceBill = 0.
      Dim advanceBill As Long = 0

      If Not checkAccess("tProject", projectKey, "billingeditinvoice") Then Return setResponseAccessDenied()

      'make sure the schedule belongs to the project that was passed in
      If billingScheduleKey > 0 Then
        If billingScheduleBelongsToProject(billingScheduleKey, projectKey, advanceBill) = False Then
          Return setResponseAccessDenied()
        End If
      End If

      dbh.RemoveParameters()
      dbh.AddParameter("@ProjectKey", projectKey)
      dbh.AddParameter("@AdvanceBill", advanceBill)
      addTable(dbh.ExecuteDataTable("sptBillingScheduleGetExistingInvoices"), "existingInvoices")

      Return response

    End Function


    ''' <summary>
    ''' Links only when both keys are positive, the schedule is the project's, and the invoice is in
    ''' the project's linkable list for that schedule's AdvanceBill value.
    ''' </summary>
    Public Function linkInvoiceToSchedule(ByVal request As ASObject) As ASObject

      If Not initRequest(request) Then Return response

      Dim billingScheduleKey As Long = u.OverrideBlank(parms("billingScheduleKey"), 0L)
      Dim invoiceKey As Long = u.OverrideBlank(parms("invoiceKey"), 0L)
      Dim projectKey As Long = u.OverrideBlank(parms("projectKey"), 0L)
      Dim advanceBill As Long = 0

      If Not checkAccess("tProject", projectKey, "billingeditinvoice") Then Return setResponseAccessDenied()

      'make sure the schedule belongs to the project that was passed in
      If billingScheduleKey > 0 Then
        If billingScheduleBelongsToProject(billingScheduleKey, projectKey, advanceBill) = False Then
          Return setResponseAccessDenied()
        End If
      End If

      'make sure the invoice passed in can be linked to this schedule...
      If invoiceKey > 0 Then
        ' A rejected invoice returns at once with error -102, without the refreshed schedule list
        ' the other paths return.
        If Not invoiceLinkableToSchedule(invoiceKey, projectKey, advanceBill) Then
          appendError("-102", "row", billingScheduleKey, "editproject")
          Return response
        End If
      End If


      Dim projectRow As DataRow = f.GetProjectRow(projectKey)
      Dim projectNumber As String = projectRow("ProjectNumber")


      'link the invoice to the schedule
      If billingScheduleKey > 0 And invoiceKey > 0 Then
        dbh.RemoveParameters()
        dbh.AddParameter("@BillingScheduleKey", billingScheduleKey)
        dbh.AddParameter("@InvoiceKey", invoiceKey)
        dbh.ExecNonQuery("sptBillingScheduleLinkInvoice")
        If dbh.ReturnValue < 0 Then
          appendError("-102", "row", billingScheduleKey, "editproject")
        Else
          f.LogEvent(companyKey, userKey, "Project", projectKey,
                     "Linked Invoice to Billing Schedule", projectKey,
                     "Invoice linked to Billing Schedule", projectNumber)
        End If
      End If

      dbh.RemoveParameters()
      dbh.AddParameter("@ProjectKey", projectKey)
      addTable(dbh.ExecuteDataTable("sptBillingScheduleGetList"), "billingScheduleList")

      Return response

    End Function

    ''' <summary>
    ''' Returns False if the schedule is not found or its ProjectKey (blank read as 0) differs from
    ''' projectKey. advanceBill is written only on success. For example, with schedule 15 stored
    ''' under project 7, a call with project 7 returns True and fills advanceBill, while a call with
    ''' project 8 returns False and leaves advanceBill unchanged.
    ''' </summary>
    Private Function billingScheduleBelongsToProject(ByVal billingScheduleKey As Long, ByVal projectKey As Long, ByRef advanceBill As Long) As Boolean

      Dim row As DataRow

      dbh.RemoveParameters()
      dbh.AddParameter("@BillingScheduleKey", billingScheduleKey)
      row = dbh.ExecuteDataRow("sptBillingScheduleGet")

      If row Is Nothing Then Return False
      If Not u.OverrideBlank(row("ProjectKey"), 0L) = projectKey Then Return False
      advanceBill = u.OverrideBlank(row("AdvanceBill"), 0L)

      Return True

    End Function

    ''' <summary>
    ''' Does a linear scan of the project's linkable invoices and returns False if the table is
    ''' Nothing. For example, if the list holds invoice keys 101 and 102, invoiceKey 102 returns
    ''' True and 103 returns False.
    ''' </summary>
    Private Function invoiceLinkableToSchedule(ByVal invoiceKey As Long, ByVal projectKey As Long, ByVal advanceBill As Long) As Boolean

      Dim existingInvoices As DataTable

      dbh.RemoveParameters()
      dbh.AddParameter("@ProjectKey", projectKey)
      dbh.AddParameter("@AdvanceBill", advanceBill)
      existingInvoices = dbh.ExecuteDataTable("sptBillingScheduleGetExistingInvoices")

      If existingInvoices Is Nothing Then Return False

      For Each row As DataRow In existingInvoices.Rows
        If u.OverrideBlank(row("InvoiceKey"), 0L) = invoiceKey Then
          Return True
        End If
      Next

      Return False

    End Function

#End Region

    ''' <summary>
    ''' updateDM receives the insert, update and delete callbacks below, keyed on
    ''' ProjectSplitBillingKey. Its result is stored as keyMap, which updateSplitBilling reads.
    ''' </summary>
    Public Function updateSplitBillingItems(ByVal request As ASObject) As ASObject

      If Not initRequest(request) Then Return response

      response("keyMap") = updateDM(parms("lines"), "lines", "ProjectSplitBillingKey", AddressOf insertSplitBillingLine, AddressOf updateSplitBillingLine, AddressOf deleteSplitBillingLine)

      Return setResponse()

    End Function

    Private Function insertSplitBillingLine(ByVal item As ASObject) As Long

      Dim rv As Long
      Dim cmdText As String = ""

      Try
        dbh.RemoveParameters()
        dbh.AddParameter("@ProjectKey", u.OverrideBlank(item("ProjectKey"), 0L))
        dbh.AddParameter("@PercentageSplit", u.OverrideBlank(item("PercentageSplit"), 0R, , 2))
        dbh.AddParameter("@ClientKey", u.OverrideBlank(item("ClientKey"), 0L))
        ' This output parameter carries the identity of the inserted row, which is read back after
        ' execution and returned as the new key.
        dbh.AddParameter("@oIdentity", SqlDbType.Int, ParameterDirection.Output)

        cmdText = "sptProjectSplitBillingInsert"

        dbh.ExecNonQuery(CommandType.StoredProcedure, cmdText)

        rv = dbh.GetParameterValue("@oIdentity")
        insertSplitBillingLine = rv
      Catch ex As Exception
        ' Any exception is recorded as a row error, and -1 is returned in place of a key.
        appendError(ex.Message, "row")
        Return -1
      End Try

    End Function

    Private Function updateSplitBillingLine(ByVal item As ASObject) As Long

      Dim rv As Long
      Dim cmdText As String = ""

      Try
        dbh.RemoveParameters()
        dbh.AddParameter("@ProjectSplitBillingKey", u.OverrideBlank(item("ProjectSplitBillingKey"), 0L))
        dbh.AddParameter("@PercentageSplit", u.OverrideBlank(item("PercentageSplit"), 0R, , 2))
        dbh.AddParameter("@ClientKey", u.OverrideBlank(item("ClientKey"), 0L))

        cmdText = "sptProjectSplitBillingUpdate"

        dbh.ExecNonQuery(CommandType.StoredProcedure, cmdText)

        ' The update returns the key it was given, not anything read back from the database.
        rv = u.OverrideBlank(item("ProjectSplitBillingKey"), 0L)
        updateSplitBillingLine = rv
      Catch ex As Exception
        appendError(ex.Message, "row")
        Return -1
      End Try

    End Function

    Private Function deleteSplitBillingLine(ByVal item As ASObject) As Long

      Dim rv As Long
      Dim cmdText As String = ""

      Try
        dbh.RemoveParameters()
        dbh.AddParameter("@ProjectSplitBillingKey", u.OverrideBlank(item("ProjectSplitBillingKey"), 0L))

        cmdText = "sptProjectSplitBillingDelete"
        dbh.ExecNonQuery(CommandType.StoredProcedure, cmdText)

        ' The delete reports the procedure's return value instead of a key.
        rv = dbh.ReturnValue
        deleteSplitBillingLine = rv
      Catch ex As Exception
        appendError(ex.Message, "row")
        Return -1
      End Try

    End Function

    ''' <summary>
    ''' Fetches every split-billing line of the project and deletes them one at a time, resetting
    ''' the shared parameters on each pass. Returns 1 when the loop finishes and -1 on any
    ''' exception. Lines deleted before the exception are not restored here.
    ''' </summary>
    Private Function deleteSplitBillingForProject(ByVal projectKey As Long) As Long


      Dim cmdText As String = ""
      Dim projectSplitBillingLines As DataTable


      Try
        dbh.RemoveParameters()
        dbh.AddParameter("@ProjectKey", projectKey)

        projectSplitBillingLines = dbh.ExecuteDataTable("sptProjectSplitBillingGetByProject")

        For Each row In projectSplitBillingLines.Rows
          dbh.RemoveParameters()
          dbh.AddParameter("@ProjectSplitBillingKey", row("ProjectSplitBillingKey"))

          cmdText = "sptProjectSplitBillingDelete"
          dbh.ExecNonQuery(CommandType.StoredProcedure, cmdText)
        Next

        deleteSplitBillingForProject = 1
      Catch ex As Exception
        appendError(ex.Message, "row")
        Return -1
      End Try

    End Function

    Public Function updateSplitBilling(ByVal request As ASObject) As ASObject
      If Not initRequest(request) Then Return response

      Dim m As New DataManager

      Dim splitInfo As New List(Of ASObject)
      ' Runs the line save with the same request, which fills response("keyMap") through
      ' updateSplitBillingItems.
      Dim lineResponse = updateSplitBillingItems(request)

      Dim tKey = response.Item("key")

      ' When the key map has entries, the NewKey of entry "0" is exposed as projectSplitBillingKey
      ' so the client can pick up the key of the first saved line.
      If response.Item("keyMap").Length > 0 Then
        response.Add("projectSplitBillingKey", response.Item("keyMap")("0").NewKey)
      Else
        If splitInfo.Count > 0 Then
          response.Add("projectSplitBillingKey", splitInfo(0).Item("ProjectSplitBillingKey"))
        End If
      End If

      Return response
    End Function

    ''' <summary>
    ''' Every budget column is sent as a Long, with a blank value sent as 0.
    ''' </summary>
    Public Function updateClientBudgetColumns(ByVal request As ASObject) As ASObject
      If Not initRequest(request) Then Return response

      dbh.RemoveParameters()
      dbh.AddParameter("@ProjectKey", u.OverrideBlank(parms("ProjectKey"), 0L))
      dbh.AddParameter("@ClientBHours", u.OverrideBlank(parms("ClientBHours"), 0L))
      dbh.AddParameter("@ClientBLabor", u.OverrideBlank(parms("ClientBLabor"), 0L))
      dbh.AddParameter("@ClientBExpenses", u.OverrideBlank(parms("ClientBExpenses"), 0L))
      dbh.AddParameter("@ClientBCO", u.OverrideBlank(parms("ClientBCO"), 0L))
      dbh.AddParameter("@ClientAHours", u.OverrideBlank(parms("ClientAHours"), 0L))
      dbh.AddParameter("@ClientALabor", u.OverrideBlank(parms("ClientALabor"), 0L))
      dbh.AddParameter("@ClientAExpenses", u.OverrideBlank(parms("ClientAExpenses"), 0L))
      dbh.AddParameter("@ClientAPO", u.OverrideBlank(parms("ClientAPO"), 0L))

      dbh.ExecNonQuery(CommandType.StoredProcedure, "sptProjectUpdateClientBudgetColumns")

      Return response


    End Function

    ''' <summary>
    ''' Writes the work type's subject and description as a custom entry for this project, passing
    ''' the entity name tProject and the project key as the entity key.
    ''' </summary>
    Public Function updateBillingItems(ByVal request As ASObject) As ASObject

      If Not initRequest(request) Then Return response

      dbh.RemoveParameters()
      dbh.AddParameter("@Entity", "tProject")
      dbh.AddParameter("@EntityKey", u.OverrideBlank(parms("ProjectKey"), 0L))
      dbh.AddParameter("@WorkTypeKey", u.OverrideBlank(parms("WorkTypeKey"), 0L))
      dbh.AddParameter("@Subject", u.OverrideBlank(parms("Subject")))
      dbh.AddParameter("@Description", u.OverrideBlank(parms("Description")))

      dbh.ExecNonQuery("sptWorkTypeCustomUpdate")

      Return response

    End Function


  End Class
End Namespace
