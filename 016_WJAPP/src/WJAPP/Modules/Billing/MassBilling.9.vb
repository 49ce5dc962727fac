' Generates invoices for a client's projects from a remote request, in up to two stages that share
' the `criteria` settings and the `dba` connection. When `otherSelected` has entries, it first
' bills advances: it loads their project and billing-schedule keys into a session temp table that
' `spMassBillingBillAdvance` reads. It then bills either each project in `projectsForClient`
' separately through `spMassBillingBill` (when `OneInvoicePer` is 0), or all `selected` projects
' in one call to `spMassBillingBillClient`. When a company preference is on, it first checks that
' company and client addresses exist and later returns the created invoice keys in `data`. Errors
' are gathered with `appendError`, and `setResponse` builds the reply.
Imports System.Math
Imports System.Data.SqlClient
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.Billing


  Partial Public Class MassBilling
    Inherits GALTEVIO.Framework.RemoteObjectHandler

#Region "Mass Billing functions"

    ''' <summary>
    ''' Reads the request's `criteria`, three project arrays and `ClientKey`, runs the billing
    ''' stored procedures, and returns the response built by `setResponse`. When the company
    ''' preference is set, the response includes the created invoice keys.
    ''' </summary>
    Public Function generateInvoicesByClient(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
      ' When `initRequest` returns anything but True, the existing `response` is returned and no
      ' billing runs.
      If initRequest(request, True) = True Then
        Dim criteria As ASObject = parms.item("criteria")
        Dim selected As Array = parms.item("selected")
        Dim otherSelected As Array = parms.item("otherSelected")
        Dim projectsForClient As Array = parms.item("projectsForClient")
        ' `ClientKey` is used by the batch path both to pick which selected projects to validate
        ' and to check that `OneInvoicePer` has a client.
        Dim clientKey As Long = OverrideBlank(parms.Item("ClientKey"), 0, "")
        Dim selectedProjects As New ArrayList
        Dim projectKey As Long
        ' Read from the company preferences and tested as a Boolean, so any nonzero value turns on
        ' the address checks and the return of invoice keys.
        Dim createUnbilledSupportingRecords As Long = OverrideBlank(wjAppFWO.GetPreference(companyKey, "AvalaraEnabled"), 0, "")

        Dim groupByProjectTypeProject As Long = OverrideBlank(criteria.Item("GroupByProjectTypeProject"), 0, "")
        Dim OneInvoicePer As Long = OverrideBlank(criteria.item("OneInvoicePer"), 0, "")
        Dim OneLineItemPer As Long = OverrideBlank(criteria.Item("OneLineItemPer"), 0, "")

        'overwrite OneLineItemPer if one invoice per group
        If OneInvoicePer > 0 Then
          ' Example: `OneInvoicePer` = 2 with `GroupByProjectTypeProject` = 1 forces
          ' `OneLineItemPer` to 7, whatever the request sent. With `OneInvoicePer` = 0 the
          ' requested value is kept.
          If groupByProjectTypeProject = 1 Then
            OneLineItemPer = 7
          End If
        End If

        ' Advance billing has its own Try, so a failure here is recorded and the regular billing
        ' below still runs.
        Try
          ' Only runs when advance rows were sent; an empty `otherSelected` skips straight to
          ' regular billing.
          If otherSelected.Length > 0 Then
            ' billing an ADVANCE
            dba.AutoCloseConnection = False

            Dim sql As String
            ' A local temp table exists only for its session, so auto-close is switched off above
            ' to keep one connection open until `spMassBillingBillAdvance` has read `#proj`.
            sql = "create table #proj (ProjectKey int null, BillingScheduleKey int null)"
            dba.RemoveParameters(False)
            dba.ExecNonQuery(CommandType.Text, sql, True)

            For Each thisProject As ASObject In otherSelected
              projectKey = OverrideBlank(thisProject.item("ProjectKey"), 0, "")
              ' Advance rows can carry negative project keys; the absolute value is stored. For
              ' example, -15 becomes 15.
              projectKey = Math.Abs(projectKey)
              sql = "insert #proj (ProjectKey, BillingScheduleKey) values (" &
                projectKey.ToString & ", " &
                SQLKey(thisProject.item("BillingScheduleKey")) & " )"
              dba.ExecNonQuery(CommandType.Text, sql, True)
            Next
            ' Clears parameters left from the inserts before building the procedure's parameter
            ' list.
            dba.RemoveParameters(False)

            dba.AddParameter("@CompanyKey", companyKey)
            dba.AddParameter("@UserKey", userKey)
            dba.AddParameter("@InvoiceBy", criteria.item("OneInvoicePer"))

            dba.AddParameter("@BillingStatusKey", DBValue(criteria.Item("NewProjectBillingStatusKey"), 0))
            dba.AddParameter("@InvoiceDate", OverrideBlank(criteria.item("InvoiceDate"), today))
            dba.AddParameter("@PostingDate", OverrideBlank(criteria.item("PostingDate"), today))
            dba.AddParameter("@DefaultUIClassKey", DBValue(criteria.item("DefaultClassKey"), 0))
            ' A negative `OfficeKey` is sent as 0. `IIf` evaluates both branches before choosing
            ' one.
            dba.AddParameter("@DefaultUIOfficeKey", DBValue(IIf(criteria.item("OfficeKey") < 0, 0, criteria.item("OfficeKey")), 0))
            dba.AddParameter("@CreateAsApproved", OverrideBlank(criteria.item("CreateAsApproved"), 0, ""))
            ' Bills each `#proj` row as an advance, using the invoice date, posting date, class,
            ' office and approval settings from `criteria`.
            dba.ExecNonQuery("spMassBillingBillAdvance")

            ' Restores auto-close once the temp table is no longer needed.
            dba.AutoCloseConnection = True

            ' A status-change event is logged per advance project only when a positive new billing
            ' status key was supplied.
            If OverrideBlank(criteria.Item("NewProjectBillingStatusKey"), 0, "") > 0 Then
              Dim billingStatusName As String = wjAppFWO.GetBillingStatusName(OverrideBlank(criteria.Item("NewProjectBillingStatusKey"), 0, ""))
              Dim logDescription As String
              logDescription = "Billing Status was changed To " & billingStatusName

              For Each thisproject As ASObject In otherSelected
                projectKey = OverrideBlank(thisProject.item("ProjectKey"), 0, "")
                projectKey = Math.Abs(projectKey)
                Dim projectRow As DataRow = wjAppFWO.GetProjectRow(projectKey)
                wjAppFWO.LogEvent(companyKey, userKey, "Project", projectKey, "Project Billing Status Changed", projectKey, logDescription, OverrideBlank(projectRow("ProjectNumber"), ""))
              Next
            End If
          End If

        Catch ex As Exception
          ' Records the message and restores auto-close so a failed advance does not leave the
          ' connection held open.
          appendError(ex.Message, "row")
          dba.AutoCloseConnection = True
        End Try

        Try
          ' `OneInvoicePer` = 0 means one `spMassBillingBill` call per project. Any other value
          ' sends all selected projects to `spMassBillingBillClient` together.
          If (OneInvoicePer = 0) Then
            ' Validation runs over every project before any invoice is created. The first project
            ' missing a company address (-701) or a client address (-702) returns at once, so no
            ' project in this path is billed.
            If createUnbilledSupportingRecords Then
              ' need to see if we can create an invoice for each client on the platform
              ' for project splitting to work, need client and company addresses.
              For Each selectedProject As ASObject In projectsForClient
                Dim projectInfo As ASObject = getASObjectFromDataRow(wjAppFWO.GetProjectRow(selectedProject.item("ProjectKey")))
                Dim glCompanyKey As Integer = OverrideBlank(projectInfo.item("GLCompanyKey"), 0, "")
                Dim companyAddress As ASObject = wjAppFWO.GetCompanyAddress(glCompanyKey, companyKey)
                If companyAddress Is Nothing OrElse companyAddress.Count = 0 Then
                  appendError("-701", "row", OverrideBlank(selectedProject.item("ProjectKey"), 0, ""), "projects")
                  Return setResponse()
                End If

                dba.RemoveParameters(False)
                dba.AddParameter("@ProjectKey", OverrideBlank(selectedProject.item("ProjectKey"), 0, ""))
                ' When the project has split-billing rows, each split client must have an address.
                ' Otherwise only the project's own client is checked.
                Dim dt As DataTable = dba.ExecuteDataTable("sptProjectSplitBillingGetByProject")
                If dba.Populated Then
                  For Each splitRow In dt.Rows
                    Dim clientAddress As ASObject = wjAppFWO.GetClientAddress(splitRow("ClientKey"))
                    If clientAddress Is Nothing OrElse clientAddress.Count = 0 Then
                      appendError("-702", "row", OverrideBlank(selectedProject.item("ProjectKey"), 0, ""), "projects")
                      Return setResponse()
                    End If
                  Next
                Else
                  Dim clientAddress As ASObject = wjAppFWO.GetClientAddress(projectInfo.item("ClientKey"))
                  If clientAddress Is Nothing OrElse clientAddress.Count = 0 Then
                    appendError("-702", "row", OverrideBlank(selectedProject.item("ProjectKey"), 0, ""), "projects")
                    Return setResponse()
                  End If
                End If
              Next
            End If


            ' Each project is billed on its own. A failure for one project is recorded against its
            ' key and the loop moves on to the next.
            For Each selectedProject As ASObject In projectsForClient
              dba.RemoveParameters(False)
              dba.AddParameter("@ProjectKey", selectedProject.item("ProjectKey"))
              dba.AddParameter("@Rollup", OneLineItemPer)
              dba.AddParameter("@UserKey", userKey)
              dba.AddParameter("@ThruDate", OverrideBlank(criteria.Item("EndDate"), today))
              dba.AddParameter("@BillingStatusKey", DBValue(criteria.Item("NewProjectBillingStatusKey"), 0))
              ' The percentage is passed as a fraction. For example, `BillPercent` 75 becomes
              ' 0.75.
              dba.AddParameter("@PercentOfActual", OverrideBlank(criteria.Item("BillPercent")) / 100.0)
              dba.AddParameter("@Time", OverrideBlank(criteria.Item("Time"), 0, ""))
              dba.AddParameter("@Expense", OverrideBlank(criteria.Item("Expense"), 0, ""))
              dba.AddParameter("@PO", OverrideBlank(criteria.Item("PO"), 0, ""))
              ' No PO start date is sent. The PO end date reuses the billing `EndDate`.
              dba.AddParameter("@POBeginDate", DBNull.Value)
              dba.AddParameter("@POEndDate", OverrideBlank(criteria.Item("EndDate"), today))
              dba.AddParameter("@IO", OverrideBlank(criteria.Item("IO"), 0, ""))
              dba.AddParameter("@IOBeginDate", DBValue(criteria.Item("IOBeginDate")))
              dba.AddParameter("@IOEndDate", OverrideBlank(criteria.Item("IOEndDate"), today))
              dba.AddParameter("@BC", OverrideBlank(criteria.Item("BC"), 0, ""))
              dba.AddParameter("@BCBeginDate", DBValue(criteria.Item("BCBeginDate")))
              dba.AddParameter("@BCEndDate", OverrideBlank(criteria.Item("BCEndDate"), today))
              dba.AddParameter("@InvoiceDate", OverrideBlank(criteria.Item("InvoiceDate"), today))
              dba.AddParameter("@PostingDate", OverrideBlank(criteria.Item("PostingDate"), today))
              dba.AddParameter("@DefaultClassKey", DBValue(criteria.Item("DefaultClassKey"), 0))
              dba.AddParameter("@CreateAsApproved", OverrideBlank(criteria.Item("CreateAsApproved"), 0, ""))
              dba.AddParameter("@OpenOrdersOnly", OverrideBlank(criteria.Item("OpenOrdersOnly"), 1, ""))
              dba.AddParameter("@UnbilledAmount", OverrideBlank(selectedProject.item("UnbilledAmount"), 0.0, "", 2))

              dba.AddParameter("@WJAPP", 1)


              dba.AddParameter("@LaborAtNet", OverrideBlank(criteria.Item("LaborAtNet"), 0, ""))
              dba.AddParameter("@AddTopProjectLine", OverrideBlank(criteria.Item("AddTopProjectLine"), 0, ""))
              dba.AddParameter("@PostedOnly", OverrideBlank(criteria.Item("PostedOnly"), 0, ""))


              ' Output parameter that receives the key of the invoice created for this project,
              ' read back after the call.
              dba.AddParameter("@InvoiceKey", SqlDbType.Int, ParameterDirection.Output)
              dba.ExecNonQuery("spMassBillingBill")
              ' A negative return value is passed to `appendError` as the error code, tagged with
              ' the project key.
              If dba.ReturnValue < 0 Then
                appendError(dba.ReturnValue, "row", OverrideBlank(selectedProject.item("ProjectKey"), 0, ""), "projects")
              Else
                If OverrideBlank(criteria.Item("NewProjectBillingStatusKey"), 0, "") > 0 Then
                  Dim billingStatusName As String = wjAppFWO.GetBillingStatusName(OverrideBlank(criteria.Item("NewProjectBillingStatusKey"), 0, ""))
                  Dim logDescription As String
                  logDescription = "Billing Status was changed To " & billingStatusName
                  ' Reuses the shared `projectKey` variable, taking the key as sent without the
                  ' absolute value applied to advance rows.
                  projectKey = selectedProject.item("ProjectKey")
                  Dim projectRow As DataRow = wjAppFWO.GetProjectRow(projectKey)
                  wjAppFWO.LogEvent(companyKey, userKey, "Project", projectKey, "Project Billing Status Changed", projectKey, logDescription, OverrideBlank(projectRow("ProjectNumber"), ""))
                End If

                ' Only projects that billed without a negative return contribute an invoice key.
                If createUnbilledSupportingRecords Then selectedProjects.Add(dba.GetParameterValue("@InvoiceKey"))

              End If
            Next

            If createUnbilledSupportingRecords Then
              ' Sent back as an array so the client can act on each created invoice.
              data.Item("invoiceKeys") = selectedProjects.ToArray
            End If

          Else
            'batch bill
            If createUnbilledSupportingRecords Then
              ' need to see if we can create an invoice for each client on the platform
              ' for project splitting to work, need client and company addresses.
              For Each thisProject As ASObject In selected

                ' Only selected projects of the requested client are address-checked, but every
                ' selected project goes into the key list below.
                If thisProject.Item("ClientKey") = clientKey Then
                  ' validate company address
                  Dim projectInfo As ASObject = getASObjectFromDataRow(wjAppFWO.GetProjectRow(thisProject.item("ProjectKey")))
                  Dim glCompanyKey As Integer = OverrideBlank(projectInfo.item("GLCompanyKey"), 0, "")
                  Dim companyAddress As ASObject = wjAppFWO.GetCompanyAddress(glCompanyKey, companyKey)
                  If companyAddress Is Nothing OrElse companyAddress.Count = 0 Then
                    appendError("-701", "row", OverrideBlank(thisProject.item("ProjectKey"), 0, ""), "projects")
                    Return setResponse()
                  End If

                  dba.RemoveParameters(False)
                  dba.AddParameter("@ProjectKey", OverrideBlank(thisProject.item("ProjectKey"), 0, ""))
                  Dim dt As DataTable = dba.ExecuteDataTable("sptProjectSplitBillingGetByProject")
                  If dba.Populated Then
                    For Each splitRow In dt.Rows
                      Dim clientAddress As ASObject = wjAppFWO.GetClientAddress(splitRow("ClientKey"))
                      If clientAddress Is Nothing OrElse clientAddress.Count = 0 Then
                        appendError("-702", "row", OverrideBlank(thisProject.item("ProjectKey"), 0, ""), "projects")
                        Return setResponse()
                      End If
                    Next
                  Else
                    ' validate client address
                    Dim clientAddress As ASObject = wjAppFWO.GetClientAddress(projectInfo.item("ClientKey"))
                    If clientAddress Is Nothing OrElse clientAddress.Count = 0 Then
                      appendError("-702", "row", OverrideBlank(thisProject.item("ProjectKey"), 0, ""), "projects")
                      Return setResponse()
                    End If

                  End If
                End If

              Next
            End If

            'get the comma separated project keys list
            Dim projectKeys As String = ""
            ' Builds the key list in request order. Keys 12 and 34 give "12,34", and the list is
            ' wrapped as "(12,34)" below.
            For Each thisProject As ASObject In selected
              If projectKeys.Length > 0 Then projectKeys = projectKeys & ","
              projectKeys = projectKeys & OverrideBlank(thisProject.item("ProjectKey"), 0, "").ToString
            Next

            ' This records the -1002 error but does not stop the call. Billing still runs when any
            ' project keys were collected.
            If OneInvoicePer > 0 And clientKey = 0 Then
              appendError("-1002", "row", "", "")
            End If

            ' Nothing is billed or logged in the batch path when `selected` is empty.
            If projectKeys.Length > 0 Then
              projectKeys = "(" & projectKeys & ")"

              ' A higher timeout is set because one call bills every selected project.
              dba.CommandTimeOut = 1200

              dba.RemoveParameters(False)
              dba.AddParameter("@CompanyKey", companyKey, 0, 0)
              dba.AddParameter("@ClientKey", clientKey, 0, 0)
              dba.AddParameter("@ProjectKeys", projectKeys, 0, 0)
              ' Unlike the per-project path, this call also passes company, client, office and
              ' layout keys.
              dba.AddParameter("@InvoiceBy", criteria.item("OneInvoicePer"), 0, 0)
              dba.AddParameter("@Rollup", OneLineItemPer)
              dba.AddParameter("@UserKey", userKey, 0, 0)
              dba.AddParameter("@ThruDate", OverrideBlank(criteria.Item("EndDate"), today))
              dba.AddParameter("@BillingStatusKey", DBValue(criteria.Item("NewProjectBillingStatusKey"), 0))
              dba.AddParameter("@PercentOfActual", OverrideBlank(criteria.Item("BillPercent")) / 100.0)
              dba.AddParameter("@Time", OverrideBlank(criteria.Item("Time"), 0, ""))
              dba.AddParameter("@Expense", OverrideBlank(criteria.Item("Expense"), 0, ""))
              dba.AddParameter("@PO", OverrideBlank(criteria.Item("PO"), 0, ""))
              dba.AddParameter("@POBeginDate", DBNull.Value)
              dba.AddParameter("@POEndDate", OverrideBlank(criteria.Item("EndDate"), today))
              dba.AddParameter("@IO", OverrideBlank(criteria.Item("IO"), 0, ""))
              dba.AddParameter("@IOBeginDate", DBValue(criteria.Item("IOBeginDate")))
              dba.AddParameter("@IOEndDate", OverrideBlank(criteria.Item("IOEndDate"), today))
              dba.AddParameter("@BC", OverrideBlank(criteria.Item("BC"), 0, ""))
              dba.AddParameter("@BCBeginDate", DBValue(criteria.Item("BCBeginDate")))
              dba.AddParameter("@BCEndDate", OverrideBlank(criteria.Item("BCEndDate"), today))
              dba.AddParameter("@InvoiceDate", OverrideBlank(criteria.Item("InvoiceDate"), today))
              dba.AddParameter("@PostingDate", OverrideBlank(criteria.Item("PostingDate"), today))
              dba.AddParameter("@DefaultClassKey", DBValue(criteria.Item("DefaultClassKey"), 0))
              dba.AddParameter("@DefaultOfficeKey", DBValue(IIf(criteria.item("OfficeKey") < 0, 0, criteria.item("OfficeKey")), 0))
              dba.AddParameter("@CreateAsApproved", OverrideBlank(criteria.Item("CreateAsApproved"), 0, ""))
              dba.AddParameter("@UILayoutKey", DBValue(criteria.Item("LayoutKey"), 0))
              dba.AddParameter("@OpenOrdersOnly", OverrideBlank(criteria.Item("OpenOrdersOnly"), 1, ""))

              dba.AddParameter("@WJAPP", 1)

              dba.AddParameter("@LaborAtNet", OverrideBlank(criteria.Item("LaborAtNet"), 0, ""))
              dba.AddParameter("@PostedOnly", OverrideBlank(criteria.Item("PostedOnly"), 0, ""))

              ' Output parameter of up to 8000 characters holding the created invoice keys as a
              ' comma-separated string.
              dba.AddParameter("@InvoiceKeys", SqlDbType.VarChar, ParameterDirection.Output, 8000)
              dba.ExecNonQuery("spMassBillingBillClient")
              ' A negative return is recorded without a project key because the call covers the
              ' whole batch.
              If dba.ReturnValue < 0 Then
                appendError(dba.ReturnValue, "row", "", "")
              End If

              If createUnbilledSupportingRecords Then
                'capture the invoice keys and send back to Client to initiate Billing Request
                Dim invoiceKeys As String = dba.GetParameterValue("@InvoiceKeys")
                ' Splits the string into one string key per invoice. For example, "101,102"
                ' becomes {"101","102"}.
                Dim invoiceKeysList As String() = invoiceKeys.Split(","c)
                data.item("invoiceKeys") = invoiceKeysList
              End If

              ' Status-change events are logged for every selected project, whatever value the
              ' procedure returned.
              If OverrideBlank(criteria.Item("NewProjectBillingStatusKey"), 0, "") > 0 Then
                Dim billingStatusName As String = wjAppFWO.GetBillingStatusName(OverrideBlank(criteria.Item("NewProjectBillingStatusKey"), 0, ""))
                Dim logDescription As String
                logDescription = "Billing Status was changed To " & billingStatusName

                For Each thisProject As ASObject In selected
                  Dim projectKey2 As Long = thisProject.item("ProjectKey")
                  Dim projectRow As DataRow = wjAppFWO.GetProjectRow(projectKey2)
                  wjAppFWO.LogEvent(companyKey, userKey, "Project", projectKey2, "Project Billing Status Changed", projectKey2, logDescription, OverrideBlank(projectRow("ProjectNumber"), ""))
                Next

              End If
            End If

          End If

        Catch ex As Exception
          ' The exception message is recorded and the response is still built from whatever data
          ' and errors have been gathered so far.
          appendError(ex.Message, "row")
        End Try

        Return setResponse()
      Else
        Return response
      End If
    End Function
#End Region


  End Class

End Namespace
