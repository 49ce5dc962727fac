' Saves and deletes purchase order detail lines for a remote client. Each request is first set up
' by initRequest and checked with checkAccess, and the work is then done through stored procedures
' on the shared cmd object. updateDetail can run a project budget pre-check, writes the line, then
' saves its custom fields and taxes. deleteDetail removes a line and returns the order's remaining
' line numbers. After either one, the order's approver is reset by updateSelnorexApprover when the
' client sends POApproverLowerLimit. Because cmd's parameters are shared, every stored procedure
' call is preceded by RemoveParameters, and failures are reported through appendError into the
' response.
Imports System.Data.SqlClient
Imports System.Random
Imports System.Math
Imports GALTEVIO.Framework
Imports WJAPP.Framework
Imports WJAPP.Framework.Globals
Imports WJAPP.Modules.GLEntry
Imports WJAPP.Modules.Finance
Imports System.Web

Namespace WJAPP.Modules.Purchasing
Partial Public Class PurchaseOrder
    Inherits RemoteObjectHandler
    Implements GALTEVIO.Framework.IValidation

    ''' <summary>
    ''' Saves one detail line from parms("dataItem"). The company's POCheckBudget preference decides
    ''' how budget is handled: 1 means a blocking pre-check, 0 means warnings are returned after the
    ''' save. Custom fields and taxes are saved only when the detail procedure returns a
    ''' non-negative value.
    ''' </summary>
    Public Function updateDetail(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

        If initRequest(request, True, False) Then
            Dim purchaseOrderDetailData As com.TheSilentGroup.Fluorine.ASObject = parms("dataItem")
            Dim taxes As Array = parms("lineTaxes")
            ' LockDetail is passed straight to the procedure as @NoFinancialUpdate, and a blank
            ' value becomes 0.
            Dim noFinancialUpdate As Long = U.OverrideBlank(parms("LockDetail"), 0L, "")
            ' Starts at 0, so a company with no preference row gets no blocking check and receives
            ' budget warnings instead.
            Dim POCheckBudget As Long = 0

            'Security Check
            If Not checkAccess("tPurchaseOrder", U.OverrideBlank(purchaseOrderDetailData("PurchaseOrderKey"), 0L, ""), "purch_editpo,purch_editpo_approved", True, False, False, "") Then
                ' Returns before any database work, so a denied caller changes nothing.
                Return setResponseAccessDenied()
            End If

            Dim preference As DataRow = f.GetPreferenceRow(companyKey)

            If Not preference Is Nothing Then
                ' A null preference value also counts as 0.
                POCheckBudget = U.OverrideNull(preference("POCheckBudget"), 0L)
            End If

            'ignore over budget when POCheckBudget = 0, so we don't check 
            If POCheckBudget = 1 Then
                'Check if this detail saving will over budget the project.
                'This checking is here for reducing complexity of this method. If over budget, should not do any saving.
                cmd.RemoveParameters(False)
                ' Blank keys become 0 for the check. PurchaseOrderKey alone goes through DBValue,
                ' so it is passed without a 0 default.
                cmd.AddParameter("@ProjectKey", U.OverrideBlank(purchaseOrderDetailData("ProjectKey"), 0L, ""), 0, 0)
                cmd.AddParameter("@ItemKey", U.OverrideBlank(purchaseOrderDetailData("ItemKey"), 0L, ""), 0, 0)
                cmd.AddParameter("@PurchaseOrderDetailKey", U.OverrideBlank(purchaseOrderDetailData("PurchaseOrderDetailKey"), 0L, ""), 0, 0)
                cmd.AddParameter("@PurchaseOrderKey", U.DBValue(purchaseOrderDetailData("PurchaseOrderKey")), 0, 0)
                cmd.AddParameter("@TotalCost", U.OverrideBlank(purchaseOrderDetailData("TotalCost"), 0.0, "", 2), 0, 0)

                cmd.ExecNonQuery("spProjectOverBudgetBeforeSave")

                ' A negative result means the line would put the project over budget. The method
                ' returns before the update runs, with error -601 tagged by the detail key, which
                ' is 0 for a new line.
                If cmd.ReturnValue < 0 Then
                    Me.appendError(-601, "row", U.OverrideBlank(purchaseOrderDetailData("PurchaseOrderDetailKey"), 0L, ""), "purchaseorder")
                    Return response
                End If
            End If

            Try

                ' Clears the budget-check parameters so the update procedure does not receive them
                ' as well.
                cmd.RemoveParameters(False)

                ' The detail key is passed through DBValue without a default. A key returned by
                ' the procedure replaces it further down.
                cmd.AddParameter("@PurchaseOrderDetailKey", U.DBValue(purchaseOrderDetailData("PurchaseOrderDetailKey")), 0, 0)
                cmd.AddParameter("@PurchaseOrderKey", U.DBValue(purchaseOrderDetailData("PurchaseOrderKey")), 0, 0)
                cmd.AddParameter("@LineNumber", U.DBValue(purchaseOrderDetailData("LineNumber"), 0L), 0, 0)
                cmd.AddParameter("@AdjustmentNumber", U.OverrideBlank(purchaseOrderDetailData("AdjustmentNumber"), 0L, ""), 0, 0)
                cmd.AddParameter("@ProjectKey", U.DBValue(purchaseOrderDetailData("ProjectKey"), 0L), 0, 0)
                cmd.AddParameter("@TaskKey", U.DBValue(purchaseOrderDetailData("TaskKey"), 0L), 0, 0)
                cmd.AddParameter("@ItemKey", U.DBValue(purchaseOrderDetailData("ItemKey"), 0L), 0, 0)
                cmd.AddParameter("@ClassKey", U.DBValue(purchaseOrderDetailData("ClassKey"), 0L), 0, 0)
                cmd.AddParameter("@ShortDescription", U.DBValue(purchaseOrderDetailData("ShortDescription")), 0, 0)
                cmd.AddParameter("@Quantity", U.OverrideBlank(purchaseOrderDetailData("Quantity"), 0.0, "", 4), 0, 0)
                cmd.AddParameter("@UnitCost", U.OverrideBlank(purchaseOrderDetailData("UnitCost"), 0.0, "", 4), 0, 0)
                cmd.AddParameter("@UnitDescription", U.DBValue(purchaseOrderDetailData("UnitDescription")), 0, 0)
                cmd.AddParameter("@TotalCost", U.OverrideBlank(purchaseOrderDetailData("TotalCost"), 0.0, "", 2), 0, 0)

                cmd.AddParameter("@UnitRate", U.OverrideBlank(purchaseOrderDetailData("UnitRate"), 0.0, "", 4), 0, 0)
                cmd.AddParameter("@Billable", U.OverrideBlank(purchaseOrderDetailData("Billable"), 0L, ""), 0, 0)
                cmd.AddParameter("@Markup", U.DBValue(purchaseOrderDetailData("Markup")), 0, 0)
                cmd.AddParameter("@BillableCost", U.OverrideBlank(purchaseOrderDetailData("BillableCost"), 0.0, "", 4), 0, 0)

                cmd.AddParameter("@LongDescription", U.DBValue(purchaseOrderDetailData("LongDescription")), 0, 0)
                cmd.AddParameter("@CustomFieldKey", U.DBValue(purchaseOrderDetailData("CustomFieldKey")), 0, 0)
                cmd.AddParameter("@DetailOrderDate", U.DBValue(purchaseOrderDetailData("DetailOrderDate")), 0, 0)
                cmd.AddParameter("@DetailOrderEndDate", U.DBValue(purchaseOrderDetailData("DetailOrderEndDate")), 0, 0)
                cmd.AddParameter("@UserDate1", U.DBValue(purchaseOrderDetailData("UserDate1")), 0, 0)
                cmd.AddParameter("@UserDate2", U.DBValue(purchaseOrderDetailData("UserDate2")), 0, 0)
                cmd.AddParameter("@UserDate3", U.DBValue(purchaseOrderDetailData("UserDate3")), 0, 0)
                cmd.AddParameter("@UserDate4", U.DBValue(purchaseOrderDetailData("UserDate4")), 0, 0)
                cmd.AddParameter("@UserDate5", U.DBValue(purchaseOrderDetailData("UserDate5")), 0, 0)
                cmd.AddParameter("@UserDate6", U.DBValue(purchaseOrderDetailData("UserDate6")), 0, 0)
                cmd.AddParameter("@OrderDays", U.DBValue(purchaseOrderDetailData("OrderDays")), 0, 0)
                cmd.AddParameter("@OrderTime", U.DBValue(purchaseOrderDetailData("OrderTime")), 0, 0)
                cmd.AddParameter("@OrderLength", U.DBValue(purchaseOrderDetailData("OrderLength")), 0, 0)

                cmd.AddParameter("@Taxable", U.OverrideBlank(purchaseOrderDetailData("Taxable"), 0L, ""), 0, 0)
                cmd.AddParameter("@Taxable2", U.OverrideBlank(purchaseOrderDetailData("Taxable2"), 0L, ""), 0, 0)

                cmd.AddParameter("@OfficeKey", U.DBValue(purchaseOrderDetailData("OfficeKey"), 0L), 0, 0)
                cmd.AddParameter("@DepartmentKey", U.DBValue(purchaseOrderDetailData("DepartmentKey"), 0L), 0, 0)

                ' These values get a blank-to-0 default first and are then wrapped by DBValue.
                cmd.AddParameter("@Quantity1", U.DBValue(U.OverrideBlank(purchaseOrderDetailData("Quantity1"), 0.0, "", 2)), 0, 0)
                cmd.AddParameter("@Quantity2", U.DBValue(U.OverrideBlank(purchaseOrderDetailData("Quantity2"), 0.0, "", 2)), 0, 0)

                cmd.AddParameter("@LineType", U.DBValue(purchaseOrderDetailData("LineType")), 0, 0)
                cmd.AddParameter("@MediaPremiumKey", U.DBValue(purchaseOrderDetailData("MediaPremiumKey"), 0L), 0, 0)
                cmd.AddParameter("@PremiumAmountType", U.DBValue(purchaseOrderDetailData("PremiumAmountType")), 0, 0)
                cmd.AddParameter("@PremiumPct", U.DBValue(U.OverrideBlank(purchaseOrderDetailData("PremiumPct"), 0.0, "", 2)), 0, 0)
                cmd.AddParameter("@GrossAmount", U.OverrideBlank(purchaseOrderDetailData("GrossAmount"), 0.0, "", 2), 0, 0)
                cmd.AddParameter("@Commission", U.DBValue(U.OverrideBlank(purchaseOrderDetailData("Commission"), 0.0, "", 2)), 0, 0)

                cmd.AddParameter("@PCurrencyID", SqlDbType.VarChar, 10, U.DBValue(U.OverrideBlank(purchaseOrderDetailData("PCurrencyID"), "")), 0, 0)
                ' The exchange rate defaults to 1.0 when blank, so a line without one converts at
                ' par. Currency, rate and converted total are the only parameters given explicit
                ' SQL types and sizes.
                cmd.AddParameter("@PExchangeRate", SqlDbType.Decimal, 16, U.OverrideBlank(purchaseOrderDetailData("PExchangeRate"), 1.0, "", 6), 24, 7)
                cmd.AddParameter("@PTotalCost", SqlDbType.Money, 16, U.OverrideBlank(purchaseOrderDetailData("PTotalCost"), 0.0, "", 2), 0, 0)

                cmd.AddParameter("@DetailVendorKey", U.DBValue(U.OverrideBlank(purchaseOrderDetailData("DetailVendorKey"), 0L, ""), 0L), 0, 0)
                cmd.AddParameter("@Bucket", U.DBValue(U.OverrideBlank(purchaseOrderDetailData("Bucket"), 0L, ""), 0L), 0, 0)

                cmd.AddParameter("@SalesTaxAmount", U.OverrideBlank(purchaseOrderDetailData("SalesTaxAmount"), 0.0, "", 2), 0, 0)
                cmd.AddParameter("@SalesTax1Amount", U.OverrideBlank(purchaseOrderDetailData("SalesTax1Amount"), 0.0, "", 2), 0, 0)
                cmd.AddParameter("@SalesTax2Amount", U.OverrideBlank(purchaseOrderDetailData("SalesTax2Amount"), 0.0, "", 2), 0, 0)
                cmd.AddParameter("@NoFinancialUpdate", noFinancialUpdate, 0, 0)

                cmd.ExecNonQuery("sptPurchaseOrderDetailUpdate")

                ' Each procedure failure -n becomes error -(200+n), so -3 is reported as -203. A
                ' negative value outside -1 to -5 matches no Case and adds no error. In every
                ' failure case custom fields and taxes are skipped.
                If cmd.ReturnValue < 0 Then
                    Select Case cmd.ReturnValue
                        Case -5
                            Me.appendError(-205, "row", U.OverrideBlank(purchaseOrderDetailData("PurchaseOrderDetailKey"), 0L, ""), "purchaseorder")
                        Case -4
                            Me.appendError(-204, "row", U.OverrideBlank(purchaseOrderDetailData("PurchaseOrderDetailKey"), 0L, ""), "purchaseorder")
                        Case -3
                            Me.appendError(-203, "row", U.OverrideBlank(purchaseOrderDetailData("PurchaseOrderDetailKey"), 0L, ""), "purchaseorder")
                        Case -2
                            Me.appendError(-202, "row", U.OverrideBlank(purchaseOrderDetailData("PurchaseOrderDetailKey"), 0L, ""), "purchaseorder")
                        Case -1
                            Me.appendError(-201, "row", U.OverrideBlank(purchaseOrderDetailData("PurchaseOrderDetailKey"), 0L, ""), "purchaseorder")
                    End Select
                Else
                    If cmd.ReturnValue > 0 Then
                        ' A positive return is written back into the data item, so the
                        ' custom-field save, tax update and client all see the line's key. A
                        ' return of 0 leaves the key as sent.
                        purchaseOrderDetailData("PurchaseOrderDetailKey") = cmd.ReturnValue
                    End If
                    If Not purchaseOrderDetailData("CF") Is Nothing Then
                        Dim cf As New GALTEVIO.Framework.CFManager
                        ' If validation fails, no save is attempted and this method adds no error
                        ' of its own.
                        If cf.validate(purchaseOrderDetailData("CF"), False) Then
                            cf.save(purchaseOrderDetailData("CF"), "PO_Detail", U.DBValue(purchaseOrderDetailData("PurchaseOrderDetailKey")), userKey)
                            If cf.errors.Count > 0 Then
                                ' Only the first custom-field error is reported. The detail line
                                ' itself stays saved.
                                Me.appendError("Order saved successfully.  There is a problem saving custom fields. " & cf.errors(0)("message"), "row", U.OverrideBlank(purchaseOrderDetailData("PurchaseOrderDetailKey"), 0L, ""), "purchaseorder")
                            End If
                        End If
                    End If
                    ' Runs after the key write-back, so taxes for a new line are tied to its new
                    ' key.
                    Me.updateTaxes(purchaseOrderDetailData, taxes)

                End If

            Catch e As Exception
                ' The exception message is added without a row key. Budget warnings and the
                ' approver update below still run.
                Me.appendError(e.Message & " ", "row", "", "")
            End Try

            ' Only an exact preference value of 0 gives warnings, just as only 1 gives the
            ' pre-check. Any other value gets neither.
            If POCheckBudget = 0 Then
                'if purchase order detail is over the budget, return the project budget warnings
                Dim WarningTable As DataTable = getBudgetWarnings(purchaseOrderDetailData)
                data.Add("BudgetWarning", WarningTable)
            End If

            ' A blank flag is treated as False.
            Dim POApproverLowerLimit As Boolean = U.OverrideBlank(parms("POApproverLowerLimit"), False, "")

            If POApproverLowerLimit Then
                ' This runs even when the detail save reported an error. Only a denied access or a
                ' failed budget pre-check returns earlier.
                updateSelnorexApprover(U.OverrideBlank(purchaseOrderDetailData("PurchaseOrderKey"), 0L, ""))
            End If
            Return response
        Else
            Return response
        End If
    End Function
    ''' <summary>
    ''' Deletes one detail line and returns the order's remaining lines. The access check accepts
    ''' only purch_editpo, unlike updateDetail, which also accepts purch_editpo_approved.
    ''' </summary>
    Public Function deleteDetail(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

        If initRequest(request, True, False) Then

            'Security Check
            If Not checkAccess("tPurchaseOrder", U.OverrideBlank(parms("PurchaseOrderKey"), 0L, ""), "purch_editpo", True, False, False, "") Then
                Return setResponseAccessDenied()
            End If

            cmd.RemoveParameters(False)
            cmd.AddParameter("@PurchaseOrderDetailKey", U.OverrideBlank(parms("PurchaseOrderDetailKey"), 0L, ""), 0, 0)
            cmd.AddParameter("@UserKey", userKey, 0, 0)
            cmd.ExecNonQuery("sptPurchaseOrderDetailDelete")
            ' Procedure failure -n becomes error -(300+n), so -2 is reported as -302. Processing
            ' continues either way.
            If cmd.ReturnValue < 0 Then
                Select Case cmd.ReturnValue
                    Case -3
                        Me.appendError(-303, "row", U.OverrideBlank(parms("PurchaseOrderDetailKey"), 0L, ""), "purchaseorder")
                    Case -2
                        Me.appendError(-302, "row", U.OverrideBlank(parms("PurchaseOrderDetailKey"), 0L, ""), "purchaseorder")
                    Case -1
                        Me.appendError(-301, "row", U.OverrideBlank(parms("PurchaseOrderDetailKey"), 0L, ""), "purchaseorder")
                End Select
            End If

            ' The line list is read whatever the delete's outcome, so the client always receives
            ' the order's current line numbers.
            cmd.RemoveParameters(False)
            cmd.AddParameter("@purchaseOrderKey", U.OverrideBlank(parms("PurchaseOrderKey"), 0L, ""), 0, 0)
            Dim sql As String

            sql = "Select PurchaseOrderDetailKey, LineNumber from tPurchaseOrderDetail (nolock) "
            sql &= " where PurchaseOrderKey = @purchaseOrderKey"

            Dim lineDt As DataTable = cmd.ExecuteDataTable(CommandType.Text, sql)
            ' When the order has no lines left, no "lines" table is added to the response.
            If cmd.Populated Then
                Me.addTable(lineDt, "lines", "")
            End If

            Dim POApproverLowerLimit As Boolean = U.OverrideBlank(parms("POApproverLowerLimit"), False, "")

            If POApproverLowerLimit Then
                ' This runs even when the delete reported an error.
                updateSelnorexApprover(U.OverrideBlank(parms("PurchaseOrderKey"), 0L, ""))
            End If
            Return response
        Else
            Return response
        End If
    End Function

    ''' <summary>
    ''' Reassigns the approver for one order, using the current company and user. It clears
    ''' parameters first because it always runs after another command has used cmd.
    ''' </summary>
    Private Sub updateSelnorexApprover(purchaseOrderKey As Long)
        cmd.RemoveParameters(False)
        cmd.AddParameter("@CompanyKey", companyKey, 0, 0)
        cmd.AddParameter("@PurchaseOrderKey", purchaseOrderKey, 0, 0)
        cmd.AddParameter("@CurrUserKey", userKey, 0, 0)
        cmd.ExecNonQuery("sptPurchaseOrderSetSparkApprover")

    End Sub

End Class
End Namespace
