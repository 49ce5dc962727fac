' Handles remote client requests for billing worksheets: editing billed transaction lines,
' applying advance bills to invoices, reordering worksheets and creating new ones. Each public
' function first calls initRequest and returns the early response if it fails. All database work
' goes through the shared command object d, which is cleared with RemoveParameters before every
' stored-procedure call so each call starts from an empty parameter list. Errors and access
' denials accumulate on the response and are returned by setResponse.
Imports System
Imports System.Web
Imports Microsoft.VisualBasic
Imports WJFramework
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Imports WJAPP.App.WJJet
Imports GALTEVIO.AppServices
Imports GALTEVIO.Billing

Namespace WJAPP.Modules.Billing
  Partial Public Class Worksheet
    Inherits RemoteObjectHandler

#Region "Access Functions"

    ''' <summary>
    ''' Applies the edits in the transaction's updatedItems list with one stored-procedure call per
    ''' item, then refreshes worksheet totals. Items the user cannot access are reported and
    ''' skipped, and the loop moves on to the next item.
    ''' </summary>
    Public Function updateTransaction(ByVal request As ASObject) As ASObject
      If Not Me.initRequest(request, True, False) Then
        Return Me.response
      Else
        Dim transaction As ASObject = Me.parms("transaction")
        Dim updateItems As Object = transaction("updatedItems")

        Dim billingKey As Long
        Dim itemType As String
        Dim billingAction As Integer
        Dim billableAmount As Double
        Dim editComments As String
        Dim transactionKey As String
        Dim entityType As String = ""
        Dim quantity As Double
        Dim rate As Double
        Dim rateLevel As Long
        Dim itemKey As Long
        Dim billingComment As String

        ' AvalaraDisableAutoCalculate is read only when AvalaraEnabled is nonzero, so when
        ' AvalaraEnabled is zero disableAutoCalc stays False whatever the second preference holds.
        Dim avalaraEnabled As Long = u.OverrideBlank(f.GetPreference(Me.companyKey, "AvalaraEnabled"), 0L, "")
        Dim disableAutoCalc As Boolean = False
        If avalaraEnabled <> 0 Then
          disableAutoCalc = u.OverrideBlank(f.GetPreference(Me.companyKey, "AvalaraDisableAutoCalculate"), False, "")
        End If

        For Each updateItem As ASObject In updateItems
          ' check that they can update this billing
          If Not Me.checkAccess("tBilling", u.OverrideBlank(updateItem("BillingKey"), 0L, ""), "", True, False, False, "") Then
            Me.appendAccessDenied("")
            Continue For
          End If
          billingKey = u.OverrideBlank(updateItem("BillingKey"), 0L, "")
          itemType = u.OverrideBlank(updateItem("Type"), "")
          billingAction = CInt(u.OverrideBlank(updateItem("BillingAction"), 0L, ""))
          billableAmount = u.OverrideBlank(updateItem("BillableCost"), 0R, "", 2)
          editComments = u.OverrideBlank(updateItem("EditComments"), "")
          transactionKey = u.OverrideBlank(updateItem("TranKey"), "")
          ' Reset for each item so that a type outside the four mapped codes is sent with an empty
          ' entity type rather than the previous item's type.
          entityType = ""
          quantity = u.OverrideBlank(updateItem("Quantity"), 0R, "", 3)
          rate = u.OverrideBlank(updateItem("UnitCost"), 0R, "", 3)
          rateLevel = u.OverrideBlank(updateItem("RateLevel"), 1L, "")
          itemKey = u.OverrideBlank(updateItem("ItemKey"), 0L, "")
          billingComment = u.OverrideBlank(updateItem("BillingComments"), "")

          ' Any item whose action is not 1 returns at once. Later items are not processed and
          ' worksheet totals are not added, but edits already made for earlier items stay.
          If billingAction <> 1 Then
            Return Me.setResponse()
          End If
          Select Case itemType
            Case "EXPRPT"
              entityType = "tExpenseReceipt"
            Case "MISCCOST"
              entityType = "tMiscCost"
            Case "ORDER"
              entityType = "tPurchaseOrderDetail"
            Case "VOUCHER"
              entityType = "tVoucherDetail"
          End Select
          ' LABOR rows go to the time procedure, which takes quantity, rate, service and rate
          ' level. Every other type goes to the generic edit procedure, keyed by entity type and
          ' entity key.
          If itemType <> "LABOR" Then
            Me.d.RemoveParameters(False)
            Me.d.AddParameter("@BillingKey", billingKey, 0, 0)
            Me.d.AddParameter("@EntityType", entityType, 0, 0)
            Me.d.AddParameter("@EntityKey", transactionKey, 0, 0)
            Me.d.AddParameter("@BillableCost", billableAmount, 0, 0)
            Me.d.AddParameter("@UserKey", Me.userKey, 0, 0)
            ' Comments longer than 2000 characters are cut to their first 2000.
            Me.d.AddParameter("@EditComments", Left(editComments, 2000), 0, 0)
            Me.d.AddParameter("@Comments", Left(billingComment, 2000), 0, 0)
            Me.d.ExecNonQuery("spBillingEditUpdate")
            ' A negative return value marks the row as failed. The error is appended and the loop
            ' continues with the next item.
            If Me.d.ReturnValue < 0 Then
              Me.appendError("-3", "row", "", "")
            End If
          Else
            Me.d.RemoveParameters(False)
            Me.d.AddParameter("@BillingKey", billingKey, 0, 0)
            Me.d.AddParameter("@EntityGuid", transactionKey, 0, 0)
            Me.d.AddParameter("@Quantity", quantity, 0, 0)
            Me.d.AddParameter("@Rate", SqlDbType.Money, rate)
            Me.d.AddParameter("@Total", SqlDbType.Money, billableAmount)
            Me.d.AddParameter("@Comments", billingComment, 0, 0)
            Me.d.AddParameter("@ServiceKey", itemKey, 0, 0)
            Me.d.AddParameter("@RateLevel", u.DBValue(CObj(rateLevel)), 0, 0)
            Me.d.AddParameter("@UserKey", u.DBValue(CObj(Me.userKey)), 0, 0)
            Me.d.AddParameter("@EditComments", Left(editComments, 2000), 0, 0)
            Me.d.ExecNonQuery("spBillingEditTimeUpdate")
            If Me.d.ReturnValue < 0 Then
              Me.appendError("-3", "row", "", "")
            End If
          End If
          ' When automatic tax calculation is disabled, each edited worksheet is flagged dirty.
          ' updateAppliedAdvanceBilling later checks this flag and refuses to proceed while it is
          ' set.
          If disableAutoCalc Then
            Me.d.RemoveParameters(False)
            Me.d.AddParameter("@BillingKey", billingKey, 0, 0)
            Me.d.AddParameter("@AvalaraDirty", 1L, 0, 0)
            Me.d.ExecNonQuery("sptBillingUpdateAvalaraDirty")
          End If
        Next

        ' billingKey holds the key of the last item that passed the access check, so totals are
        ' added for that worksheet only. For example, items on worksheets 10 and then 11 add
        ' totals for 11 alone. An empty list leaves billingKey at 0, so no totals are added.
        If billingKey > 0 Then
          Me.addWorksheetTotals(billingKey)
        End If

        Return Me.setResponse()
      End If
    End Function

    ''' <summary>
    ''' Saves the list of advance bills applied to a worksheet's invoices and returns the key map
    ''' produced by updateDM.
    ''' </summary>
    Public Function updateAppliedAdvanceBilling(ByVal request As ASObject) As ASObject
      If Not Me.initRequest(request, True, False) Then
        Return Me.response
      Else
        Dim billingKey As Long = u.OverrideBlank(parms("billingKey"), 0L, "")
        Dim billingId As String = u.OverrideBlank(parms("billingID"))
        Dim advanceBills As DataManager = New DataManager(parms("advanceBills"))

        Dim avalaraEnabled As Long = u.OverrideBlank(f.GetPreference(Me.companyKey, "AvalaraEnabled"), 0L, "")
        Dim disableAutoCalc As Boolean = False
        If avalaraEnabled <> 0 Then
          disableAutoCalc = u.OverrideBlank(f.GetPreference(Me.companyKey, "AvalaraDisableAutoCalculate"), False, "")
        End If

        If Not Me.checkAccess("tBilling", billingKey, "", True, False, False, "") Then
          Return Me.setResponseAccessDenied
        Else
          ' When taxes are not auto-calculated, a worksheet still flagged AvalaraDirty is refused
          ' with an error before any advance-bill line is touched.
          If disableAutoCalc Then
            Me.d.RemoveParameters(False)
            Me.d.AddParameter("@BillingKey", billingKey, 0, 0)
            Dim billingRow As DataRow = Me.d.ExecuteDataRow("sptBillingGet")
            If u.OverrideBlank(billingRow("AvalaraDirty"), False, "") Then
              Me.appendError("You must recalculate taxes before applying advance billing to this worksheet.", "row", "", "")
              Return Me.setResponse
            End If
          End If

          ' The same line routine is passed in both of the first two handler positions, so those
          ' rows share sptBillingPaymentUpdate. The delete routine is passed in the third
          ' position.
          Me.response("keyMap") = Me.updateDM(advanceBills, "advanceBills", "InvoiceAdvanceBillKey", AddressOf Me.updateAppliedAdvanceBillingLine, AddressOf Me.updateAppliedAdvanceBillingLine, AddressOf Me.deleteAppliedAdvanceBillingLine, True)
          Return Me.setResponse
        End If
      End If
    End Function

    ''' <summary>
    ''' A blank InvoiceAdvanceBillKey is sent as 0. The procedure's return value is handed back to
    ''' updateDM as a Long.
    ''' </summary>
    Private Function updateAppliedAdvanceBillingLine(ByVal item As ASObject) As Long
      Me.d.RemoveParameters(False)
      Me.d.AddParameter("@BillingPaymentKey", u.OverrideBlank(item("InvoiceAdvanceBillKey"), 0L, ""), 0, 0)
      Me.d.AddParameter("@BillingKey", u.OverrideBlank(item("BillingKey"), 0L, ""), 0, 0)
      Me.d.AddParameter("@Entity", "INVOICE", 0, 0)
      Me.d.AddParameter("@EntityKey", item("InvoiceKey"), 0, 0)
      Me.d.AddParameter("@Amount", u.OverrideBlank(item("Amount"), 0R, "", 2), 0, 0)
      Me.d.ExecNonQuery("sptBillingPaymentUpdate")

      Return Me.d.ReturnValue
    End Function

    ''' <summary>
    ''' Rows are matched by billing key, the INVOICE entity and invoice key, not by
    ''' InvoiceAdvanceBillKey.
    ''' </summary>
    Private Sub deleteAppliedAdvanceBillingLine(ByVal item As ASObject)
      Me.d.RemoveParameters(False)
      Me.d.AddParameter("@BillingKey", item("BillingKey"), 0, 0)
      Me.d.AddParameter("@Entity", "INVOICE", 0, 0)
      Me.d.AddParameter("@EntityKey", item("InvoiceKey"), 0, 0)
      Me.d.ExecNonQuery("sptBillingPaymentDelete")
    End Sub

#End Region

    ''' <summary>
    ''' Access is checked on the worksheet named by billingKey and again for each sheet in the
    ''' private overload. Afterwards setInvoice runs for billingKey.
    ''' </summary>
    Public Function updateWorksheetOrder(ByVal request As ASObject) As ASObject
      If Not Me.initRequest(request, True, False) Then
        Return Me.response
      Else
        Dim billingKey As Long = u.OverrideBlank(parms("billingKey"), 0L, "")
        Dim Worksheets As Array = parms("worksheets")

        If Not Me.checkAccess("tBilling", billingKey, "", True, False, False, "") Then
          Return Me.setResponseAccessDenied
        Else
          Me.updateWorksheetOrder(Worksheets)

          Me.setInvoice(billingKey)
          Return Me.setResponse
        End If
      End If
    End Function

    ''' <summary>
    ''' This overload is chosen because its argument is an Array. A sheet that fails the access
    ''' check is reported and skipped, while the remaining sheets are still reordered.
    ''' </summary>
    Private Sub updateWorksheetOrder(ByVal Worksheets As Array)
      For Each sheet As ASObject In Worksheets
        If Not Me.checkAccess("tBilling", u.OverrideBlank(sheet("BillingKey"), 0L, ""), "", True, False, False, "") Then
          Me.appendAccessDenied("")
          Continue For
        End If
        Me.d.RemoveParameters(False)
        Me.d.AddParameter("BillingKey", sheet("BillingKey"), 0, 0)
        Me.d.AddParameter("@DisplayOrder", sheet("DisplayOrder"), 0, 0)
        Me.d.ExecNonQuery("sptBillingUpdateDisplayOrder")
      Next
    End Sub

    ''' <summary>
    ''' Creates a worksheet row and returns its new key in data("BillingKey"). For a parent
    ''' worksheet it also attaches the child worksheets.
    ''' </summary>
    Public Function insertWorksheet(ByVal request As ASObject) As ASObject
      If Not Me.initRequest(request, True, False) Then
        Return Me.response
      Else
        Dim newBillingKey As Long
        Dim Entity As String = ""
        Dim EntityKey As Long
        Dim GroupEntity As String = ""
        Dim GroupEntityKey As Long
        Dim BillingMethod As Byte = parms("BillingMethod")
        Dim ParentWorksheet As Byte = parms("ParentWorksheet")

        ' BillingMethod selects the owning entity: 0 is client, 1 or 2 is project, and 3 is
        ' retainer. Any other value leaves Entity empty and EntityKey at 0.
        Select Case BillingMethod
          Case 0
            Entity = "Client"
            EntityKey = parms("ClientKey")
          Case 1, 2
            Entity = "Project"
            EntityKey = parms("ProjectKey")
          Case 3
            Entity = "Retainer"
            EntityKey = parms("RetainerKey")
        End Select

        ' When a billing group code is present, a parent worksheet (ParentWorksheet = 1) is owned
        ' by the billing group itself. Otherwise the group is stored separately as the group
        ' entity, and the client, project or retainer remains the owner.
        If u.OverrideBlank(parms("BillingGroupCode")).Length > 0 Then
          If ParentWorksheet = 1 Then
            Entity = "BillingGroup"
            EntityKey = parms("BillingGroupKey")
          Else
            GroupEntity = "BillingGroup"
            GroupEntityKey = parms("BillingGroupKey")
          End If
        End If

        Me.d.RemoveParameters(False)
        Me.d.AddParameter("@CompanyKey", companyKey, 0, 0)
        Me.d.AddParameter("@ClientKey", u.DBValue(u.OverrideBlank(parms("ClientKey"), 0L, ""), 0L), 0, 0)
        Me.d.AddParameter("@ProjectKey", u.DBValue(u.OverrideBlank(parms("ProjectKey"), 0L, ""), 0L), 0, 0)
        Me.d.AddParameter("@ClassKey", u.DBValue(u.OverrideBlank(parms("ClassKey"), 0L, ""), 0L), 0, 0)
        Me.d.AddParameter("@BillingMethod", parms("BillingMethod"), 0, 0)
        Me.d.AddParameter("@WorkSheetComment", u.DBValue(u.OverrideBlank(parms("WorksheetComment"))), 0, 0)
        Me.d.AddParameter("@InvoiceComment", u.DBValue(u.OverrideBlank(parms("InvoiceComment"))), 0, 0)
        Me.d.AddParameter("@ParentWorksheet", ParentWorksheet, 0, 0)
        Me.d.AddParameter("@ParentWorksheetKey", u.DBValue(u.OverrideBlank(parms("ParentWorksheetKey"), 0L, ""), 0L), 0, 0)
        Me.d.AddParameter("@Entity", Entity, 0, 0)
        Me.d.AddParameter("@EntityKey", EntityKey, 0, 0)
        ' A parent worksheet always gets null group fields, because the billing group is already
        ' its Entity when a group code is given.
        Me.d.AddParameter("@GroupEntity", IIf(ParentWorksheet = 1, DBNull.Value, u.DBValue(GroupEntity)), 0, 0)
        Me.d.AddParameter("@GroupEntityKey", IIf(ParentWorksheet = 1, DBNull.Value, u.DBValue(GroupEntityKey, 0L)), 0, 0)
        Me.d.AddParameter("@RetainerAmount", u.OverrideBlank(parms("RetainerAmount"), 0L, ""), 0, 0)
        Me.d.AddParameter("@RetainerDescription", u.DBValue(u.OverrideBlank(parms("RetainerDescription"))), 0, 0)
        Me.d.AddParameter("@Approver", parms("Approver"), 0, 0)
        Me.d.AddParameter("@AdvanceBill", u.OverrideBlank(parms("AdvanceBill"), 0L, ""), 0, 0)
        ' The thru date and the default as-of date are always null on insert.
        Me.d.AddParameter("@ThruDate", DBNull.Value, 0, 0)
        Me.d.AddParameter("@DueDate", parms("DueDate"), 0, 0)
        Me.d.AddParameter("@DefaultAsOfDate", DBNull.Value, 0, 0)
        Me.d.AddParameter("@PrimaryContactKey", u.DBValue(u.OverrideBlank(parms("PrimaryContactKey"), 0L, ""), 0L), 0, 0)
        Me.d.AddParameter("@AddressKey", u.DBValue(u.OverrideBlank(parms("AddressKey"), 0L, ""), 0L), 0, 0)
        Me.d.AddParameter("@GLCompanyKey", u.DBValue(u.OverrideBlank(parms("GLCompanyKey"), 0L, ""), 0L), 0, 0)
        Me.d.AddParameter("@OfficeKey", u.DBValue(u.OverrideBlank(parms("OfficeKey"), 0L, ""), 0L), 0, 0)

        Me.d.AddParameter("@LayoutKey", u.DBValue(u.OverrideBlank(parms("LayoutKey"), 0L, ""), 0L), 0, 0)

        Me.d.AddParameter("@UserKey", userKey, 0, 0)
        Me.d.AddParameter("@CurrencyID", u.OverrideBlank(parms("CurrencyID")), 0, 0)

        Me.d.AddIdentity("@oIdentity")
        Me.d.ExecNonQuery("sptBillingInsert")

        ' Failure codes are shifted by 500 before being reported; for example, a return value of
        ' -1 is reported as "-501". In that case newBillingKey stays 0.
        If Me.d.ReturnValue < 0 Then
          Me.appendError(CStr(Me.d.ReturnValue - 500), "row", "", "")
        Else
          newBillingKey = Me.d.GetIdentity("@oIdentity")
        End If

        ' The identity output is added to data whether or not the insert succeeded.
        Me.data.Add("BillingKey", d.GetIdentity("@oIdentity"))

        If ParentWorksheet = 1 Then
          ' Child worksheets are attached under the key just stored in data.
          Me.addWorksheets(CLng(data("BillingKey")), CType(parms("ChildWorksheets"), Array))
        End If

        ' Only worksheets with billing method 2 whose insert succeeded are linked to a schedule.
        If newBillingKey > 0 And BillingMethod = 2 Then
          Me.d.RemoveParameters(False)
          Me.d.AddParameter("@BillingKey", newBillingKey, 0, 0)
          Me.d.ExecNonQuery(CommandType.StoredProcedure, "spBillingLinkToSchedule", True)
        End If

        Return Me.setResponse
      End If
    End Function

  End Class

End Namespace
