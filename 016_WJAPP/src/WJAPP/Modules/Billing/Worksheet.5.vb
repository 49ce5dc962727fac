' Serves billing worksheet requests from a remote client: it loads billable transactions for a
' project, lists child worksheets, counts conversations, and saves worksheet and fixed-fee
' settings. Public request methods call initRequest and then checkAccess against tBilling before
' they fill the shared data or dt state and return setResponse. Saving fixed fees deletes the
' billing's fixed-fee rows, inserts one row per entity of the chosen display mode, writes the
' mode, estimate and comment to tBilling, recalculates totals, and may flag the billing. Database
' calls share the d object, whose parameter list carries over between calls, so most commands
' begin with RemoveParameters.
#Region " Imports "

Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Math
Imports System.Text
Imports System.Web.Mail
Imports com.TheSilentGroup.Fluorine
Imports System.Web
Imports WJAPP.Modules
Imports WJAPP.Modules.TM
Imports WJAPP.Modules.CM
Imports WJAPP.Modules.GL
Imports WJAPP.Modules.AR
Imports WJAPP.Modules.AP
Imports WJAPP.Modules.CB
Imports WJAPP.Modules.SM
Imports GALTEVIO.Framework
Imports WJAPP.Modules.Billing
Imports WJAPP.Modules.Operations

#End Region
Namespace WJAPP.Modules.Billing
  Partial Public Class Worksheet
    Inherits RemoteObjectHandler

    ''' <summary>
    ''' Builds a query against vBillingItemSelect for one project, filtered by transaction type,
    ''' billing status and an inclusive end date, ordered by date. A zero or unlisted tranType or
    ''' status adds no filter. For example, tranType 2 and status 1 return only expense-report,
    ''' misc-cost and voucher rows with no invoice line that are neither on hold nor written off.
    ''' The result is stored in the shared dt field and also returned.
    ''' </summary>
    Private Function getAddTransactionsData(projectKey As Long, Optional tranType As Byte = 0, Optional status As Byte = 0, Optional endDate As String = "") As DataTable
      Dim customizations As String = ""
      ' If the company has no preference row, d.Populated is false and customizations stays empty,
      ' so the customization filter below is skipped.
      Dim dr As DataRow = d.ExecuteDataRow(CommandType.Text, "Select * from tPreference (nolock) where CompanyKey = " & companyKey)
      If d.Populated Then
        customizations = u.OverrideNull(dr("Customizations"), "")
        ' Lower-casing makes the Contains check below case-insensitive.
        customizations = customizations.ToLower()
      End If

      Dim selectSQL As New StringBuilder
      selectSQL.Append("Select * FROM vBillingItemSelect")
      selectSQL.Append(" WHERE ProjectKey = " & projectKey)
      Select Case tranType
        Case 1 ' Time
          selectSQL.Append(" And Type='LABOR'")
        Case 2 ' Expense
          selectSQL.Append(" AND Type IN ('EXPRPT','MISCCOST','VOUCHER')")
        Case 3 ' Purchases
          selectSQL.Append(" AND Type = 'ORDER'")
      End Select
      Select Case status
        Case 1 ' UnBilled
          selectSQL.Append(" AND (InvoiceLineKey IS NULL AND ISNULL(OnHold, 0) = 0 AND ISNULL(WriteOff, 0) = 0)")
        Case 2 ' Billed
          selectSQL.Append(" AND InvoiceLineKey = 0")
        Case 3 ' OnHold
          selectSQL.Append(" AND ISNULL(OnHold, 0) = 1")
        Case 4 ' WriteOff
          selectSQL.Append(" AND ISNULL(WriteOff, 0) = 1")
        Case 5
          selectSQL.Append(" AND (InvoiceLineKey = 0 OR ISNULL(WriteOff, 0) = 1)") ' Billed or WriteOff
      End Select
      ' For companies whose customizations contain this token, written-off rows are always
      ' excluded, even when status 4 or 5 asked for them.
      If customizations.Contains("rendarex") Then
        selectSQL.Append(" and isnull(WriteOff,0) = 0")
      End If
      ' An empty end date means today, so transactions dated in the future are left out. A
      ' non-empty value that CDate cannot parse throws.
      If endDate.Length = 0 Then
        endDate = Today
      End If
      endDate = u.getSQLDate(CDate(endDate), False)
      selectSQL.Append(" and TransactionDate <= '" + endDate + "'")
      selectSQL.Append(" ORDER BY TransactionDate")
      ' Clears any parameters left from earlier calls so that none are attached to this plain-text
      ' query.
      d.RemoveParameters()
      dt = d.ExecuteDataTable(CommandType.Text, selectSQL.ToString)
      Return dt
    End Function

    ''' <summary>
    ''' Returns the worksheets linked to a billing or client as the "addWorksheets" table. Blank
    ''' request values become 0 or an empty string.
    ''' </summary>
    Public Function getChildWorksheets(request As ASObject) As ASObject
      If Not initRequest(request) Then Return response

      Dim billingKey As Long = u.OverrideBlank(parms("BillingKey"), 0L)
      Dim clientKey As Long = u.OverrideBlank(parms("ClientKey"), 0L)
      Dim glCompanyKey As Long = u.OverrideBlank(parms("GLCompanyKey"), 0L)
      Dim currencyID As String = u.OverrideBlank(parms("CurrencyID"), "")

      If Not checkAccess("tBilling", billingKey) Then Return setResponseAccessDenied()

      setChildWorksheets(billingKey, clientKey, glCompanyKey, currencyID)

      Return setResponse()

    End Function

    ''' <summary>
    ''' Requires at least one of billingKey or clientKey. When both are 0, nothing is added to the
    ''' response and the caller still returns a normal response.
    ''' </summary>
    Private Sub setChildWorksheets(Optional billingKey As Long = 0, Optional clientKey As Long = 0, Optional glCompanyKey As Long = 0, Optional currencyID As String = "")
      If billingKey = 0 And clientKey = 0 Then Exit Sub

      d.RemoveParameters()
      d.AddParameter("@CompanyKey", companyKey)
      d.AddParameter("@BillingKey", u.DBValue(billingKey))
      d.AddParameter("@ClientKey", u.DBValue(clientKey))
      d.AddParameter("@GLCompanyKey", u.DBValue(glCompanyKey))
      d.AddParameter("@CurrencyID", u.DBValue(currencyID))
      addTable(d.ExecuteDataTable("spLookupBillingWorksheet"), "addWorksheets")
    End Sub

    Public Function getConversationCount(request As ASObject) As ASObject
      If Not initRequest(request) Then Return response

      Dim billingKey As Long = u.OverrideBlank(parms("billingKey"), 0L)

      If Not checkAccess("tBilling", billingKey) Then Return setResponseAccessDenied()

      Dim activityObj As New Activity
      dt = activityObj.getConversationsForEntity("tBilling", billingKey)
      Dim dv As New DataView(dt)
      dv.RowFilter = "ParentActivityKey = 0 and ActivityEntity <> 'ToDo'"
      data.Add("conversationCount", dv.Count)
      Return setResponse()

    End Function

    ''' <summary>
    ''' Access is checked against the BillingKey inside the worksheet object. Worksheet settings are
    ''' saved first. Fixed-fee rows are rewritten only when the request sets updateFixedFee to true.
    ''' </summary>
    Public Function updateData(request As ASObject) As ASObject
      If Not initRequest(request) Then Return response

      Dim wksht As ASObject = parms("billingWorksheet")
      If Not checkAccess("tBilling", u.OverrideBlank(wksht("BillingKey"), 0L)) Then Return setResponseAccessDenied()
      updateWorksheetSettings(wksht, True)
      Dim updateFixedFees As Boolean = u.OverrideBlank(parms("updateFixedFee"), False)
      If updateFixedFees Then updateFixedFeeDisplay(wksht)
      Return setResponse()
    End Function

    ''' <summary>
    ''' Dispatches on FixedFeeDisplay to rebuild the billing's fixed-fee rows: 1 for an estimate, 2
    ''' for tasks, 3 for services and items, 4 for work types, and 5 for projects. Any other value
    ''' leaves the fixed-fee rows untouched, but tBilling is still updated and recalculated.
    ''' </summary>
    Private Sub updateFixedFeeDisplay(ByRef billingWorksheet As ASObject)

      Dim sql As String
      Dim billingKey As Long = u.OverrideBlank(billingWorksheet("BillingKey"), 0L)
      Dim fixedFeeDisplay As Integer = u.OverrideBlank(billingWorksheet("FixedFeeDisplay"), 0L)

      Select Case fixedFeeDisplay
        Case 1
          Dim percentToBill As Double = u.OverrideBlank(billingWorksheet("PercentToBill"), 0.0, "The Percent to Bill is not a valid number", 4)
          Dim totalToBill As Double = u.OverrideBlank(billingWorksheet("TotalToBill"), 0.0, "Total To Bill is not a valid number", 2)

          ' Negative percentages are stored as 0. For example, -5 becomes 0 while 12.5 stays 12.5.
          If percentToBill <= 0 Then
            percentToBill = 0
          End If
          updateEstimate(billingKey, totalToBill, percentToBill, u.OverrideBlank(billingWorksheet("EstimateKey"), 0L), u.OverrideBlank(billingWorksheet("DepartmentKey"), 0L))

        Case 2
          ' The entity lists come from the top-level request parameters, not from the worksheet
          ' object.
          Dim tasks = parms("tasks")
          updateTasks(billingKey, u.OverrideBlank(billingWorksheet("DepartmentKey"), 0L), tasks)

        Case 3
          Dim services = parms("services")
          Dim items = parms("items")
          updateServices(billingKey, u.OverrideBlank(billingWorksheet("DepartmentKey"), 0L), services, items)

        Case 4
          Dim billingItems = parms("billingItems")
          updateBillingItems(billingKey, u.OverrideBlank(billingWorksheet("DepartmentKey"), 0L), billingItems)

        Case 5
          Dim projects = parms("projects")
          updateBillingProject(billingKey, u.OverrideBlank(billingWorksheet("DepartmentKey"), 0L), projects)

      End Select

      sql = "UPDATE tBilling SET FixedFeeDisplay = " & fixedFeeDisplay.ToString & ", FixedFeeCalcMethod = " & u.OverrideBlank(billingWorksheet("FixedFeeCalcMethod"), 0L).ToString

      Dim estimateKey As Long = u.OverrideBlank(billingWorksheet("EstimateKey"), 0L)
      ' An estimate key of 0 or blank is stored as NULL rather than 0.
      If estimateKey = 0 Then
        sql &= ", EstimateKey = NULL "
      Else
        sql &= ", EstimateKey = " & estimateKey.ToString
      End If
      Dim invoiceComment As String = u.OverrideBlank(billingWorksheet("InvoiceComment"), "")
      ' The comment is written only when the key is present, so an absent key keeps the stored
      ' comment, while a present but blank value sets it to an empty string.
      Dim hasInvoiceComment As Boolean = billingWorksheet.ContainsKey("InvoiceComment")
      If hasInvoiceComment Then
        sql = sql & ", InvoiceComment = @InvoiceComment"
      End If
      sql = sql & " WHERE BillingKey = " & billingKey.ToString

      d.RemoveParameters()
      If hasInvoiceComment Then
        d.AddParameter("@InvoiceComment", invoiceComment)
      End If
      ' Runs before the totals recalculation so the stored procedure sees the new display mode and
      ' estimate.
      d.ExecNonQuery(CommandType.Text, sql, True)

      d.RemoveParameters()
      d.AddParameter("@BillingKey", billingKey)
      d.ExecNonQuery("sptBillingRecalcTotals")

      '21738 If Avalara pref is on, mark the billing data for Avalara calculation
      Dim ffAvaPref As Long = u.OverrideBlank(f.GetPreference(companyKey, "AvalaraEnabled"), 0L, "")
      ' The billing is flagged dirty only when the integration preference is on and its
      ' auto-calculate-disable preference is also true. Otherwise nothing is flagged.
      Dim disableAvalaraAutoCalc As Boolean = False

      If ffAvaPref <> 0 Then
        disableAvalaraAutoCalc = u.OverrideBlank(f.GetPreference(companyKey, "AvalaraDisableAutoCalculate"), False, "")
      End If

      If disableAvalaraAutoCalc = True Then
        d.RemoveParameters()
        d.AddParameter("@BillingKey", billingKey)
        d.AddParameter("@AvalaraDirty", 1L)
        d.ExecNonQuery("sptBillingUpdateAvalaraDirty")
      End If

    End Sub

    ''' <summary>
    ''' Replaces all fixed-fee rows with a single tEstimate row. When totalToBill is negative, the
    ''' delete still runs and no row is inserted, so the billing ends up with no fixed-fee rows.
    ''' </summary>
    Private Sub updateEstimate(billingKey As Long, totalToBill As Double, percentToBill As Double, estimateKey As Long, departmentKey As Long)
      d.RemoveParameters()
      d.AddParameter("@BillingKey", billingKey)
      d.AddParameter("@Entity", DBNull.Value)
      d.ExecNonQuery("sptBillingFixedFeeDelete")

      If totalToBill < 0 Then Exit Sub

      d.RemoveParameters()
      d.AddParameter("@BillingKey", billingKey)
      d.AddParameter("@Entity", "tEstimate")
      d.AddParameter("@EntityKey", estimateKey)
      d.AddParameterDec("@Percentage", percentToBill)
      d.AddParameter("@Amount", totalToBill)
      d.AddParameter("@DepartmentKey", u.DBValue(departmentKey))
      d.ExecNonQuery("sptBillingFixedFeeInsert")
    End Sub

    ''' <summary>
    ''' Deletes all fixed-fee rows, then inserts one tTask row per task whose BudgetTaskType is 2.
    ''' Other tasks are skipped.
    ''' </summary>
    Private Sub updateTasks(billingKey As Long, departmentKey As Long, tasks As Object)
      Dim amountToBill As Double
      Dim percentToBill As Double
      Dim taskKey As Long

      d.RemoveParameters()
      d.AddParameter("@BillingKey", billingKey)
      d.AddParameter("@Entity", DBNull.Value)
      d.ExecNonQuery("sptBillingFixedFeeDelete")

      For Each task As Object In tasks
        If task("BudgetTaskType") = 2 Then
          taskKey = u.OverrideBlank(task("TaskKey"), 0L)
          ' A TaskKey of -1 is stored as entity key 0. The same mapping is applied to service,
          ' item and work-type keys below.
          If taskKey = -1 Then
            taskKey = 0
          End If
          amountToBill = u.OverrideBlank(task("AmountToBillTask"), 0.0, , 2)
          percentToBill = u.OverrideBlank(task("PercentToBillTask"), 0.0, , 2)

          d.RemoveParameters()
          d.AddParameter("@BillingKey", billingKey)
          d.AddParameter("@Entity", "tTask")
          d.AddParameter("@EntityKey", taskKey)
          d.AddParameterDec("@Percentage", percentToBill)
          d.AddParameter("@Amount", amountToBill)
          d.AddParameter("@DepartmentKey", departmentKey)
          d.ExecNonQuery("sptBillingFixedFeeInsert")
        End If
      Next
    End Sub

    ''' <summary>
    ''' Deletes all fixed-fee rows once, then inserts tService rows for every service and tItem rows
    ''' for every item. Both lists end up stored side by side under the same billing.
    ''' </summary>
    Private Sub updateServices(billingKey As Long, departmentKey As Long, services As Object, items As Object)
      Dim amountToBill As Double
      Dim percentToBill As Double
      Dim serviceKey As Long
      Dim itemKey As Long

      d.RemoveParameters()
      d.AddParameter("@BillingKey", billingKey)
      d.AddParameter("@Entity", DBNull.Value)
      d.ExecNonQuery("sptBillingFixedFeeDelete")

      For Each service As Object In services
        serviceKey = u.OverrideBlank(service("ServiceKey"), 0L)
        If serviceKey = -1 Then
          serviceKey = 0
        End If
        amountToBill = u.OverrideBlank(service("AmountToBillService"), 0.0, , 2)
        percentToBill = u.OverrideBlank(service("PercentToBillService"), 0.0, , 2)

        d.RemoveParameters()
        d.AddParameter("@BillingKey", billingKey)
        d.AddParameter("@Entity", "tService")
        d.AddParameter("@EntityKey", serviceKey)
        d.AddParameterDec("@Percentage", percentToBill)
        d.AddParameter("@Amount", amountToBill)
        d.AddParameter("@DepartmentKey", departmentKey)
        d.ExecNonQuery("sptBillingFixedFeeInsert")
      Next

      For Each item As Object In items
        itemKey = u.OverrideBlank(item("ItemKey"), 0L)
        If itemKey = -1 Then
          itemKey = 0
        End If
        amountToBill = u.OverrideBlank(item("AmountToBillItem"), 0.0, , 2)
        percentToBill = u.OverrideBlank(item("PercentToBillItem"), 0.0, , 2)

        d.RemoveParameters()
        d.AddParameter("@BillingKey", billingKey)
        d.AddParameter("@Entity", "tItem")
        d.AddParameter("@EntityKey", itemKey)
        d.AddParameterDec("@Percentage", percentToBill)
        d.AddParameter("@Amount", amountToBill)
        d.AddParameter("@DepartmentKey", departmentKey)
        d.ExecNonQuery("sptBillingFixedFeeInsert")
      Next

    End Sub


    ''' <summary>
    ''' Same delete-then-insert pattern, keyed by work type with the entity name tWorkType.
    ''' </summary>
    Private Sub updateBillingItems(billingKey As Long, departmentKey As Long, billingItems As Object)
      Dim amountToBill As Double
      Dim percentToBill As Double
      Dim workTypeKey As Long

      d.RemoveParameters()
      d.AddParameter("@BillingKey", billingKey)
      d.AddParameter("@Entity", DBNull.Value)
      d.ExecNonQuery("sptBillingFixedFeeDelete")

      For Each billingItem As Object In billingItems
        workTypeKey = u.OverrideBlank(billingItem("WorkTypeKey"), 0L)
        If workTypeKey = -1 Then
          workTypeKey = 0
        End If
        amountToBill = u.OverrideBlank(billingItem("AmountToBillBillingItem"), 0.0, , 2)
        percentToBill = u.OverrideBlank(billingItem("PercentToBillBillingItem"), 0.0, , 2)

        d.RemoveParameters()
        d.AddParameter("@BillingKey", billingKey)
        d.AddParameter("@Entity", "tWorkType")
        d.AddParameter("@EntityKey", workTypeKey)
        d.AddParameterDec("@Percentage", percentToBill)
        d.AddParameter("@Amount", amountToBill)
        d.AddParameter("@DepartmentKey", departmentKey)
        d.ExecNonQuery("sptBillingFixedFeeInsert")
      Next
    End Sub

    ''' <summary>
    ''' Deletes all fixed-fee rows, then inserts one tProject row per project.
    ''' </summary>
    Private Sub updateBillingProject(billingKey As Long, departmentKey As Long, projects As Object)
      Dim amountToBill As Double
      Dim percentToBill As Double
      Dim projectKey As Long

      d.RemoveParameters()
      d.AddParameter("@BillingKey", billingKey)
      d.AddParameter("@Entity", DBNull.Value)
      d.ExecNonQuery("sptBillingFixedFeeDelete")

      For Each project As Object In projects
        amountToBill = u.OverrideBlank(project("AmountToBillProject"), 0.0, , 2)
        percentToBill = u.OverrideBlank(project("PercentToBillProject"), 0.0, , 2)
        ' Unlike the other entity types, a blank ProjectKey defaults to -1, and -1 is passed
        ' through unchanged rather than being mapped to 0.
        projectKey = u.OverrideBlank(project("ProjectKey"), -1L)

        d.RemoveParameters()
        d.AddParameter("@BillingKey", billingKey)
        d.AddParameter("@Entity", "tProject")
        d.AddParameter("@EntityKey", projectKey)
        d.AddParameterDec("@Percentage", percentToBill)
        d.AddParameter("@Amount", amountToBill)
        d.AddParameter("@DepartmentKey", departmentKey)
        d.ExecNonQuery("sptBillingFixedFeeInsert")
      Next

    End Sub

  End Class

End Namespace
