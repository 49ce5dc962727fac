' Saves a company's general-ledger settings sent by a client and records what changed. The single
' function passes two guards, then reads the stored GL options and writes every option from the
' incoming "preferences" object through one stored procedure. It then reads the options back and
' compares the before and after snapshots field by field. Readable change messages are logged as
' one event, and a change of the GL closed date is logged as a separate event. Finally the
' refreshed preference row and the user's full name are placed in Me.data for the response; the
' shared command object d is reused for every call, so its parameters are cleared before each new
' command.
Imports Aspose.Pdf.Operators
Imports System.Data.SqlClient
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Imports System.Data

Namespace WJAPP.Modules.Admin
Partial Public Class GL
    Inherits GALTEVIO.Framework.RemoteObjectHandler
    Implements GALTEVIO.Framework.IValidation

#Region "GL TAB Updates"

    ''' <summary>
    ''' Handles a save of the GL tab in admin setup. The request must carry a "preferences" object
    ''' whose keys mostly match the parameter names below. The shared response object is returned
    ''' both on an early exit and after a full save. When either guard fails, nothing is read from
    ''' or written to the preference tables.
    ''' </summary>
    Function updateGLTrackingOptions(ByVal request As ASObject) As ASObject

        ' parms, companyKey, userKey and d are used afterwards without further checks, so this
        ' call has to come first. On False the response as prepared so far is returned and no
        ' database work is done.
        If Not initRequest(request, True, False) Then Return response

        ' The right is checked before any read or write. A caller without "adminsetup_GLSettings"
        ' gets the access-denied response and the stored preferences stay untouched.
        If Not hasRight("adminsetup_GLSettings", True) Then Return setResponseAccessDenied()

        ' The setup package is requested only when Me.loaded("loaded") is false, so a handler that
        ' has already loaded it does not load it again on this save.
        If Not Me.loaded("loaded") Then
            ' Loads the "adminsetup_templates" package with "UseBillingTitles" into Me.data. It
            ' does not feed the update below, and it rides along in the same data that is
            ' returned.
            Me.packageSetup(Me.data, "", "adminsetup_templates", "UseBillingTitles", "", "")
        End If

        ' Ends up holding the comma-joined change messages that are logged as one event; it stays
        ' empty when no compared setting differs.
        Dim oldComment As String = ""
        ' Collects one message per changed setting, in the same order as the comparison blocks
        ' below. That order is the order in which the messages appear in the logged comment.
        Dim changesetList As New ArrayList()
        ' Snapshot of the options as stored before the update. The comparisons read it against
        ' newPref.
        Dim oldPref As ASObject

        ' Every value sent to the update procedure is read from this object, either raw or through
        ' OverrideBlank or DBValue.
        Dim preferences = CType(parms.Item("preferences"), ASObject)

        ' The snapshot must be read before sptPreferenceUpdateGLOptionApp runs. Otherwise both
        ' snapshots would hold the new values and no change would ever be detected or logged.
        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", Me.companyKey, 0, 0)
        ' Returns the options as one ASObject keyed by column name; the comparison blocks index it
        ' with the same names they use on newPref.
        oldPref = d.ExecuteASObject("sptPreferenceGetGLOptionsApp")

        ' Clears the parameters left from the read, so the update's list starts with only
        ' @CompanyKey and the fields added below.
        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", Me.companyKey, 0, 0)
        ' GLClosedDate, NextJournalNumber, JEApprovalEnabled, DefaultJEApproverKey,
        ' PostSalesUsingDetail, TrackOverUnder, RequireGLAccounts and CurrencyID go through
        ' DBValue. Every other field goes through OverrideBlank with "" as the third argument.
        ' Which helper a field uses decides the value the procedure receives for it, so the split
        ' should be kept when fields are added.
        d.AddParameter("GLClosedDate", DBValue(preferences("GLClosedDate")), 0, 0)
        d.AddParameter("FirstMonth", OverrideBlank(preferences("FirstMonth"), 0, ""), 0, 0)
        d.AddParameter("NextJournalNumber", DBValue(preferences("NextJournalNumber")), 0, 0)
        d.AddParameter("DefaultAPAccountKey", OverrideBlank(preferences("DefaultAPAccountKey"), 0, ""), 0, 0)
        d.AddParameter("DefaultExpenseAccountKey", OverrideBlank(preferences("DefaultExpenseAccountKey"), 0, ""), 0, 0)
        d.AddParameter("DefaultARAccountKey", OverrideBlank(preferences("DefaultARAccountKey"), 0, ""), 0, 0)
        d.AddParameter("DefaultSalesAccountKey", OverrideBlank(preferences("DefaultSalesAccountKey"), 0, ""), 0, 0)
        d.AddParameter("DefaultCashAccountKey", OverrideBlank(preferences("DefaultCashAccountKey"), 0, ""), 0, 0)
        ' JEApprovalEnabled is the only DBValue call here that passes a second argument, 0.
        d.AddParameter("JEApprovalEnabled", DBValue(preferences("JEApprovalEnabled"), 0), 0, 0)
        d.AddParameter("DefaultJEApproverKey", DBValue(preferences("DefaultJEApproverKey")), 0, 0)
        d.AddParameter("WriteOffAccountKey", OverrideBlank(preferences("WriteOffAccountKey"), 0, ""), 0, 0)
        d.AddParameter("AdvBillAccountKey", OverrideBlank(preferences("AdvBillAccountKey"), 0, ""), 0, 0)
        d.AddParameter("UnappliedCashAccountKey", OverrideBlank(preferences("UnappliedCashAccountKey"), 0, ""), 0, 0)
        d.AddParameter("UnappliedPaymentAccountKey", OverrideBlank(preferences("UnappliedPaymentAccountKey"), 0, ""), 0, 0)
        d.AddParameter("DiscountAccountKey", OverrideBlank(preferences("DiscountAccountKey"), 0, ""), 0, 0)
        d.AddParameter("WIPLaborAssetAccountKey", OverrideBlank(preferences("WIPLaborAssetAccountKey"), 0, ""), 0, 0)
        d.AddParameter("AccrueCostToItemExpenseAccount", OverrideBlank(preferences("AccrueCostToItemExpenseAccount"), 0, ""), 0, 0)
        d.AddParameter("WIPLaborIncomeAccountKey", OverrideBlank(preferences("WIPLaborIncomeAccountKey"), 0, ""), 0, 0)
        d.AddParameter("WIPLaborWOAccountKey", OverrideBlank(preferences("WIPLaborWOAccountKey"), 0, ""), 0, 0)
        d.AddParameter("WIPExpenseAssetAccountKey", OverrideBlank(preferences("WIPExpenseAssetAccountKey"), 0, ""), 0, 0)
        d.AddParameter("WIPExpenseIncomeAccountKey", OverrideBlank(preferences("WIPExpenseIncomeAccountKey"), 0, ""), 0, 0)
        d.AddParameter("WIPExpenseWOAccountKey", OverrideBlank(preferences("WIPExpenseWOAccountKey"), 0, ""), 0, 0)
        d.AddParameter("WIPMediaAssetAccountKey", OverrideBlank(preferences("WIPMediaAssetAccountKey"), 0, ""), 0, 0)
        d.AddParameter("WIPMediaWOAccountKey", OverrideBlank(preferences("WIPMediaWOAccountKey"), 0, ""), 0, 0)
        d.AddParameter("WIPVoucherAssetAccountKey", OverrideBlank(preferences("WIPVoucherAssetAccountKey"), 0, ""), 0, 0)
        d.AddParameter("WIPVoucherIncomeAccountKey", OverrideBlank(preferences("WIPVoucherIncomeAccountKey"), 0, ""), 0, 0)
        d.AddParameter("WIPVoucherWOAccountKey", OverrideBlank(preferences("WIPVoucherWOAccountKey"), 0, ""), 0, 0)
        d.AddParameter("WIPRecognizeCostRev", OverrideBlank(preferences("WIPRecognizeCostRev"), 0, ""), 0, 0)
        d.AddParameter("AdvBillItemKey", OverrideBlank(preferences("AdvBillItemKey"), 0, ""), 0, 0)
        d.AddParameter("PostSalesUsingDetail", DBValue(preferences("PostSalesUsingDetail")), 0, 0)
        d.AddParameter("TrackOverUnder", DBValue(preferences("TrackOverUnder")), 0, 0)
        d.AddParameter("LaborOverUnderAccountKey", OverrideBlank(preferences("LaborOverUnderAccountKey"), 0, ""), 0, 0)
        d.AddParameter("ExpenseOverUnderAccountKey", OverrideBlank(preferences("ExpenseOverUnderAccountKey"), 0, ""), 0, 0)
        d.AddParameter("POAccruedExpenseAccountKey", OverrideBlank(preferences("POAccruedExpenseAccountKey"), 0, ""), 0, 0)
        d.AddParameter("POPrebillAccrualAccountKey", OverrideBlank(preferences("POPrebillAccrualAccountKey"), 0, ""), 0, 0)
        d.AddParameter("MediaPrebillAccrualAccountKey", OverrideBlank(preferences("MediaPrebillAccrualAccountKey"), 0, ""), 0, 0)
        d.AddParameter("RequireGLAccounts", DBValue(preferences("RequireGLAccounts")), 0, 0)
        ' PostToGL is not read from the request; it is fixed at 1 on every save, so any client
        ' value for it has no effect.
        d.AddParameter("PostToGL", 1, 0, 0) '-- always track in GL
        d.AddParameter("TrackWIP", OverrideBlank(preferences("TrackWIP"), 0, ""), 0, 0)
        d.AddParameter("TrackQuantityOnHand", OverrideBlank(preferences("TrackQuantityOnHand"), 0, ""), 0, 0)
        d.AddParameter("WIPClassFromDetail", OverrideBlank(preferences("WIPClassFromDetail"), 0, ""), 0, 0)
        d.AddParameter("DefaultClassKey", OverrideBlank(preferences("DefaultClassKey"), 0, ""), 0, 0)
        d.AddParameter("DefaultExpenseAccountFromItem", OverrideBlank(preferences("DefaultExpenseAccountFromItem"), 0, ""), 0, 0)
        d.AddParameter("UseGLCompany", OverrideBlank(preferences("UseGLCompany"), 0, ""), 0, 0)
        d.AddParameter("RequireGLCompany", OverrideBlank(preferences("RequireGLCompany"), 0, ""), 0, 0)
        d.AddParameter("DefaultGLCompanyKey", OverrideBlank(preferences("DefaultGLCompanyKey"), 0, ""), 0, 0)
        d.AddParameter("DefaultGLCompanySource", OverrideBlank(preferences("DefaultGLCompanySource"), 0, ""), 0, 0)
        d.AddParameter("UseOffice", OverrideBlank(preferences("UseOffice"), 0, ""), 0, 0)
        d.AddParameter("RequireOffice", OverrideBlank(preferences("RequireOffice"), 0, ""), 0, 0)
        d.AddParameter("UseDepartment", OverrideBlank(preferences("UseDepartment"), 0, ""), 0, 0)
        d.AddParameter("RequireDepartment", OverrideBlank(preferences("RequireDepartment"), 0, ""), 0, 0)
        d.AddParameter("UseClass", OverrideBlank(preferences("UseClass"), 0, ""), 0, 0)
        d.AddParameter("RequireClasses", OverrideBlank(preferences("RequireClasses"), 0, ""), 0, 0)
        d.AddParameter("UseTasks", OverrideBlank(preferences("UseTasks"), 0, ""), 0, 0)
        d.AddParameter("RequireTasks", OverrideBlank(preferences("RequireTasks"), 0, ""), 0, 0)
        d.AddParameter("UseItems", OverrideBlank(preferences("UseItems"), 0, ""), 0, 0)
        d.AddParameter("RequireItems", OverrideBlank(preferences("RequireItems"), 0, ""), 0, 0)
        d.AddParameter("WIPBookVoucherToRevenue", OverrideBlank(preferences("WIPBookVoucherToRevenue"), 0, ""), 0, 0)
        d.AddParameter("WIPMediaIncomeAccountKey", OverrideBlank(preferences("WIPMediaIncomeAccountKey"), 0, ""), 0, 0)
        d.AddParameter("WIPExpensesAtGross", OverrideBlank(preferences("WIPExpensesAtGross"), 0, ""), 0, 0)
        d.AddParameter("AdvBillAccountOnly", OverrideBlank(preferences("AdvBillAccountOnly"), 0, ""), 0, 0)
        d.AddParameter("MultiCompanyClosingDate", OverrideBlank(preferences("MultiCompanyClosingDate"), 0, ""), 0, 0)
        d.AddParameter("RequireOfficeOnHeaders", OverrideBlank(preferences("RequireOfficeOnHeaders"), 0, ""), 0, 0)
        d.AddParameter("ForecastLaborAccountKey", OverrideBlank(preferences("ForecastLaborAccountKey"), 0, ""), 0, 0)
        d.AddParameter("ForecastProductionAccountKey", OverrideBlank(preferences("ForecastProductionAccountKey"), 0, ""), 0, 0)
        d.AddParameter("ForecastMediaAccountKey", OverrideBlank(preferences("ForecastMediaAccountKey"), 0, ""), 0, 0)
        d.AddParameter("ForecastCostAccountKey", OverrideBlank(preferences("ForecastCostAccountKey"), 0, ""), 0, 0)
        d.AddParameter("MultiCurrency", OverrideBlank(preferences("MultiCurrency"), 0, ""), 0, 0)
        ' CurrencyID is passed through DBValue rather than OverrideBlank, like the date and
        ' journal number fields, and it is later compared as text under the "My Home Currency"
        ' label.
        d.AddParameter("CurrencyID", DBValue(preferences("CurrencyID")), 0, 0)
        d.AddParameter("RealizedGainAccountKey", OverrideBlank(preferences("RealizedGainAccountKey"), 0, ""), 0, 0)
        d.AddParameter("RoundingDiffAccountKey", OverrideBlank(preferences("RoundingDiffAccountKey"), 0, ""), 0, 0)
        d.AddParameter("WIPMiscCostAtGross", OverrideBlank(preferences("WIPMiscCostAtGross"), 0, ""), 0, 0)
        d.AddParameter("CreditCardPayment", OverrideBlank(preferences("CreditCardPayment"), 0, ""), 0, 0)
        d.AddParameter("WIPHoldTransactionNotPosted", OverrideBlank(preferences("WIPHoldTransactionNotPosted"), 0, ""), 0, 0)
        d.AddParameter("UndoWOAfterWIP", OverrideBlank(preferences("UndoWOAfterWIP"), 0, ""), 0, 0)
        ' ShowCurrencySymbols is the only field passed to OverrideBlank with 1 as the second
        ' argument instead of 0.
        d.AddParameter("ShowCurrencySymbols", OverrideBlank(preferences("ShowCurrencySymbols"), 1, ""), 0, 0)
        d.AddParameter("BlockCurrencyDailyRates", OverrideBlank(preferences("BlockCurrencyDailyRates"), 0, ""), 0, 0)
        d.AddParameter("AllowTransferDate", OverrideBlank(preferences("AllowTransferDate"), 0, ""), 0, 0)
        d.AddParameter("FeeAccountKey", OverrideBlank(preferences("FeeAccountKey"), 0, ""), 0, 0)
        d.AddParameter("PayableGLAccountKey", OverrideBlank(preferences("PayableGLAccountKey"), 0, ""), 0, 0)
        d.AddParameter("APPayableGLAccountKey", OverrideBlank(preferences("APPayableGLAccountKey"), 0, ""), 0, 0)
        ' The bank-fee office and department parameters take their values from the request keys
        ' "OfficeKey" and "DepartmentKey", not from keys named after the parameters. A client must
        ' therefore send them under those shorter names.
        d.AddParameter("BankFeeDefaultOfficeKey", OverrideBlank(preferences("OfficeKey"), 0, ""), 0, 0)
        d.AddParameter("BankFeeDefaultDeptKey", OverrideBlank(preferences("DepartmentKey"), 0, ""), 0, 0)

        ' The whole option set is written in one call, and every field is sent on each save
        ' whether or not the client changed it.
        d.ExecNonQuery("sptPreferenceUpdateGLOptionApp")

        ' Reads the options again with the same procedure, so the comparison sees what was
        ' actually stored. This includes the names and numbers read back for accounts, such as
        ' DefaultAPAccountNumber, rather than the keys that were sent.
        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", Me.companyKey, 0, 0)
        ' Its columns must match oldPref's, because each block below indexes both snapshots with
        ' the same field name.
        Dim newPref As ASObject = d.ExecuteASObject("sptPreferenceGetGLOptionsApp")

        ' Holds the column name for the current block; each block assigns it first and then reads
        ' that column from both snapshots.
        Dim field As String = ""

        ' Every block below follows this pattern. Old and new values are normalized with
        ' OverrideBlank(..., 0, ""), and a message is added only when they differ. For example, a
        ' next journal number moving from 1001 to 1500 yields "Next Journal Number was changed
        ' from '1001' to '1500'".
        field = "FirstMonthName"
        ' The message itself quotes the one-argument OverrideBlank of each value, not the
        ' three-argument form used in the comparison.
        If OverrideBlank(oldPref(field), 0, "") <> OverrideBlank(newPref(field), 0, "") Then _
        changesetList.Add("First Month of Fiscal Year was changed from '" & OverrideBlank(oldPref(field)) & "' to '" & OverrideBlank(newPref(field)) & "'")

        field = "NextJournalNumber"
        If OverrideBlank(oldPref(field), 0, "") <> OverrideBlank(newPref(field), 0, "") Then _
        changesetList.Add("Next Journal Number was changed from '" & OverrideBlank(oldPref(field)) & "' to '" & OverrideBlank(newPref(field)) & "'")

        field = "DefaultAPAccountNumber"
        If OverrideBlank(oldPref(field), 0, "") <> OverrideBlank(newPref(field), 0, "") Then _
        changesetList.Add("Vendor Invoice Account (AP) was changed from '" & OverrideBlank(oldPref(field)) & "' to '" & OverrideBlank(newPref(field)) & "'")

        field = "DefaultExpenseAccountNumber"
        If OverrideBlank(oldPref(field), 0, "") <> OverrideBlank(newPref(field), 0, "") Then _
        changesetList.Add("Default Expense Account was changed from '" & OverrideBlank(oldPref(field)) & "' to '" & OverrideBlank(newPref(field)) & "'")

        field = "DefaultARAccountNumber"
        If OverrideBlank(oldPref(field), 0, "") <> OverrideBlank(newPref(field), 0, "") Then _
        changesetList.Add("Billing Account (AR) was changed from '" & OverrideBlank(oldPref(field)) & "' to '" & OverrideBlank(newPref(field)) & "'")

        field = "DefaultSalesAccountNumber"
        If OverrideBlank(oldPref(field), 0, "") <> OverrideBlank(newPref(field), 0, "") Then _
        changesetList.Add("Default Sales Account was changed from '" & OverrideBlank(oldPref(field)) & "' to '" & OverrideBlank(newPref(field)) & "'")

        field = "DefaultCashAccountNumber"
        If OverrideBlank(oldPref(field), 0, "") <> OverrideBlank(newPref(field), 0, "") Then _
        changesetList.Add("Cash Account was changed from '" & OverrideBlank(oldPref(field)) & "' to '" & OverrideBlank(newPref(field)) & "'")

        field = "WriteOffAccountNumber"
        If OverrideBlank(oldPref(field), 0, "") <> OverrideBlank(newPref(field), 0, "") Then _
        changesetList.Add("Write Off Accounts was changed from '" & OverrideBlank(oldPref(field)) & "' to '" & OverrideBlank(newPref(field)) & "'")

        ' Some accounts are compared on a …Name column and others on a …Number column, so a
        ' message shows whichever of the two its block reads.
        field = "AdvBillAccountName"
        If OverrideBlank(oldPref(field), 0, "") <> OverrideBlank(newPref(field), 0, "") Then _
        changesetList.Add("Advance Billing Account was changed from '" & OverrideBlank(oldPref(field)) & "' to '" & OverrideBlank(newPref(field)) & "'")

        ' The message text here is built from the label string as written, independently of the
        ' field being compared.
        field = "UnappliedCashAccountName"
        If OverrideBlank(oldPref(field), 0, "") <> OverrideBlank(newPref(field), 0, "") Then _
        changesetList.Add("Advance Billing Account was changed from '" & OverrideBlank(oldPref(field)) & "' to '" & OverrideBlank(newPref(field)) & "'")

        field = "UnappliedPaymentAccountNumber"
        If OverrideBlank(oldPref(field), 0, "") <> OverrideBlank(newPref(field), 0, "") Then _
        changesetList.Add("Unapplied Payments Account was changed from '" & OverrideBlank(oldPref(field)) & "' to '" & OverrideBlank(newPref(field)) & "'")

        field = "DiscountAccountName"
        If OverrideBlank(oldPref(field), 0, "") <> OverrideBlank(newPref(field), 0, "") Then _
        changesetList.Add("Purchase Discounts Account was changed from '" & OverrideBlank(oldPref(field)) & "' to '" & OverrideBlank(newPref(field)) & "'")

        ' WIPLaborAssetAccountName is compared here and WIPLaborAssetAccountNumber further down,
        ' so one account change can add two messages when both columns differ.
        field = "WIPLaborAssetAccountName"
        If OverrideBlank(oldPref(field), 0, "") <> OverrideBlank(newPref(field), 0, "") Then _
        changesetList.Add("Agency Time (Asset) Account was changed from '" & OverrideBlank(oldPref(field)) & "' to '" & OverrideBlank(newPref(field)) & "'")

        field = "AccrueCostToItemExpenseAccount"
        ' Check-box settings build the message as label plus " was " plus
        ' formatCheckBoxMessage(old, new) instead of quoting the two values. The decision to add
        ' the message still uses the normalized comparison.
        If OverrideBlank(oldPref(field), 0, "") <> OverrideBlank(newPref(field), 0, "") Then _
        changesetList.Add("Accrue Cost to item Expense Account was " & Me.formatCheckBoxMessage(oldPref(field), newPref(field)))

        field = "WIPLaborIncomeAccountName"
        If OverrideBlank(oldPref(field), 0, "") <> OverrideBlank(newPref(field), 0, "") Then _
        changesetList.Add("Agency Time Adjustment (Income) Account was changed from '" & OverrideBlank(oldPref(field)) & "' to '" & OverrideBlank(newPref(field)) & "'")

        field = "WIPLaborWOAccountNumber"
        If OverrideBlank(oldPref(field), 0, "") <> OverrideBlank(newPref(field), 0, "") Then _
        changesetList.Add("Agency Writeoff (Contra Income) was changed from '" & OverrideBlank(oldPref(field)) & "' to '" & OverrideBlank(newPref(field)) & "'")

        field = "WIPExpenseAssetAccountNumber"
        If OverrideBlank(oldPref(field), 0, "") <> OverrideBlank(newPref(field), 0, "") Then _
        changesetList.Add("Other Expense (Asset) was changed from '" & OverrideBlank(oldPref(field)) & "' to '" & OverrideBlank(newPref(field)) & "'")

        field = "WIPLaborAssetAccountNumber"
        If OverrideBlank(oldPref(field), 0, "") <> OverrideBlank(newPref(field), 0, "") Then _
        changesetList.Add("Agency Time (Asset) was changed from '" & OverrideBlank(oldPref(field)) & "' to '" & OverrideBlank(newPref(field)) & "'")

        field = "WIPVoucherAssetAccountNumber"
        If OverrideBlank(oldPref(field), 0, "") <> OverrideBlank(newPref(field), 0, "") Then _
        changesetList.Add("Production Invoice Accrual (Asset) was changed from '" & OverrideBlank(oldPref(field)) & "' to '" & OverrideBlank(newPref(field)) & "'")

        field = "WIPExpenseWOAccountNumber"
        If OverrideBlank(oldPref(field), 0, "") <> OverrideBlank(newPref(field), 0, "") Then _
        changesetList.Add("Expense Writeoff Account (Contra Account) was changed from '" & OverrideBlank(oldPref(field)) & "' to '" & OverrideBlank(newPref(field)) & "'")

        field = "WIPMediaAssetAccountNumber"
        If OverrideBlank(oldPref(field), 0, "") <> OverrideBlank(newPref(field), 0, "") Then _
        changesetList.Add("Media Invoice Accrual (Asset) was changed from '" & OverrideBlank(oldPref(field)) & "' to '" & OverrideBlank(newPref(field)) & "'")

        field = "WIPMediaWOAccountNumber"
        If OverrideBlank(oldPref(field), 0, "") <> OverrideBlank(newPref(field), 0, "") Then _
        changesetList.Add("Media Invoice Writeoff Account (COS) was changed from '" & OverrideBlank(oldPref(field)) & "' to '" & OverrideBlank(newPref(field)) & "'")

        field = "WIPVoucherWOAccountNumber"
        If OverrideBlank(oldPref(field), 0, "") <> OverrideBlank(newPref(field), 0, "") Then _
        changesetList.Add("Production Invoice Writeoff (COS) was changed from '" & OverrideBlank(oldPref(field)) & "' to '" & OverrideBlank(newPref(field)) & "'")

        field = "WIPVoucherIncomeAccountNumber"
        If OverrideBlank(oldPref(field), 0, "") <> OverrideBlank(newPref(field), 0, "") Then _
        changesetList.Add("Production Invoice (Income) was changed from '" & OverrideBlank(oldPref(field)) & "' to '" & OverrideBlank(newPref(field)) & "'")

        ' The voucher write-off account is compared both by number and by name under the same
        ' label, so a change to it can add that label twice.
        field = "WIPVoucherWOAccountName"
        If OverrideBlank(oldPref(field), 0, "") <> OverrideBlank(newPref(field), 0, "") Then _
        changesetList.Add("Production Invoice Writeoff (COS) was changed from '" & OverrideBlank(oldPref(field)) & "' to '" & OverrideBlank(newPref(field)) & "'")

        field = "AdvBillItemName"
        If OverrideBlank(oldPref(field), 0, "") <> OverrideBlank(newPref(field), 0, "") Then _
        changesetList.Add("Default Billing Item (Exporting) was changed from '" & OverrideBlank(oldPref(field)) & "' to '" & OverrideBlank(newPref(field)) & "'")

        ' PostSalesUsingDetail, TrackOverUnder and RequireGLAccounts are compared on the values
        ' read back, even though the update sent them through DBValue rather than OverrideBlank.
        field = "PostSalesUsingDetail"
        If OverrideBlank(oldPref(field), 0, "") <> OverrideBlank(newPref(field), 0, "") Then _
        changesetList.Add("Post Sales Using Detail (Default) was " & Me.formatCheckBoxMessage(oldPref(field), newPref(field)))

        field = "TrackOverUnder"
        If OverrideBlank(oldPref(field), 0, "") <> OverrideBlank(newPref(field), 0, "") Then _
        changesetList.Add("Track Sales Over/Under was " & Me.formatCheckBoxMessage(oldPref(field), newPref(field)))

        field = "LaborOverUnderAccountNumber"
        If OverrideBlank(oldPref(field), 0, "") <> OverrideBlank(newPref(field), 0, "") Then _
        changesetList.Add("Labor Over/Under Income Account was changed from '" & OverrideBlank(oldPref(field)) & "' to '" & OverrideBlank(newPref(field)) & "'")

        field = "ExpenseOverUnderAccountNumber"
        If OverrideBlank(oldPref(field), 0, "") <> OverrideBlank(newPref(field), 0, "") Then _
        changesetList.Add("Expense Over/Under Income Account was changed from '" & OverrideBlank(oldPref(field)) & "' to '" & OverrideBlank(newPref(field)) & "'")

        field = "POAccruedExpenseAccountNumber"
        If OverrideBlank(oldPref(field), 0, "") <> OverrideBlank(newPref(field), 0, "") Then _
        changesetList.Add("Accrued Cost Account (Expense) was changed from '" & OverrideBlank(oldPref(field)) & "' to '" & OverrideBlank(newPref(field)) & "'")

        field = "POPrebillAccrualAccountName"
        If OverrideBlank(oldPref(field), 0, "") <> OverrideBlank(newPref(field), 0, "") Then _
        changesetList.Add("Prebilled Accrual Account was changed from '" & OverrideBlank(oldPref(field)) & "' to '" & OverrideBlank(newPref(field)) & "'")

        field = "MediaPrebillAccrualAccountNumber"
        If OverrideBlank(oldPref(field), 0, "") <> OverrideBlank(newPref(field), 0, "") Then _
        changesetList.Add("Media Prebilled Accrual Account was changed from '" & OverrideBlank(oldPref(field)) & "' to '" & OverrideBlank(newPref(field)) & "'")

        field = "RequireGLAccounts"
        If OverrideBlank(oldPref(field), 0, "") <> OverrideBlank(newPref(field), 0, "") Then _
        changesetList.Add("Require GL Accounts was " & Me.formatCheckBoxMessage(oldPref(field), newPref(field)))

        field = "TrackWIP"
        If OverrideBlank(oldPref(field), 0, "") <> OverrideBlank(newPref(field), 0, "") Then _
        changesetList.Add("Track WIP in GL was " & Me.formatCheckBoxMessage(oldPref(field), newPref(field)))

        field = "TrackQuantityOnHand"
        If OverrideBlank(oldPref(field), 0, "") <> OverrideBlank(newPref(field), 0, "") Then _
        changesetList.Add("Track Quantity on Hand was " & Me.formatCheckBoxMessage(oldPref(field), newPref(field)))

        field = "WIPClassFromDetail"
        If OverrideBlank(oldPref(field), 0, "") <> OverrideBlank(newPref(field), 0, "") Then _
        changesetList.Add("Use Class from Detail for WIP was " & Me.formatCheckBoxMessage(oldPref(field), newPref(field)))

        field = "DefaultClassName"
        If OverrideBlank(oldPref(field), 0, "") <> OverrideBlank(newPref(field), 0, "") Then _
        changesetList.Add("Default Class was changed from '" & OverrideBlank(oldPref(field)) & "' to '" & OverrideBlank(newPref(field)) & "'")

        field = "DefaultExpenseAccountFromItem"
        If OverrideBlank(oldPref(field), 0, "") <> OverrideBlank(newPref(field), 0, "") Then _
        changesetList.Add("Default Expense Account From Item was " & Me.formatCheckBoxMessage(oldPref(field), newPref(field)))

        field = "RequireGLAccounts"
        If OverrideBlank(oldPref(field), 0, "") <> OverrideBlank(newPref(field), 0, "") Then _
        changesetList.Add("Require GL Accounts was " & Me.formatCheckBoxMessage(oldPref(field), newPref(field)))

        ' The GL company default is compared on its name column, while the update sent
        ' DefaultGLCompanyKey; the message therefore shows names.
        field = "DefaultGLCompanyName"
        If OverrideBlank(oldPref(field), 0, "") <> OverrideBlank(newPref(field), 0, "") Then _
        changesetList.Add("Default Company was changed from '" & OverrideBlank(oldPref(field)) & "' to '" & OverrideBlank(newPref(field)) & "'")

        field = "DefaultGLCompanySourceName"
        If OverrideBlank(oldPref(field), 0, "") <> OverrideBlank(newPref(field), 0, "") Then _
        changesetList.Add("Default GLCompany Source Name was changed from '" & OverrideBlank(oldPref(field)) & "' to '" & OverrideBlank(newPref(field)) & "'")

        field = "UseOffice"
        ' UseOffice is the only check-box block that passes the old value to formatCheckBoxMessage
        ' already normalized with OverrideBlank. The other check-box blocks pass both values raw.
        If OverrideBlank(oldPref(field), 0, "") <> OverrideBlank(newPref(field), 0, "") Then _
        changesetList.Add("Show Offices was " & Me.formatCheckBoxMessage(OverrideBlank(oldPref(field), 0, ""), newPref(field)))

        field = "RequireOffice"
        If OverrideBlank(oldPref(field), 0, "") <> OverrideBlank(newPref(field), 0, "") Then _
        changesetList.Add("Require Offices was " & Me.formatCheckBoxMessage(oldPref(field), newPref(field)))

        field = "UseDepartment"
        If OverrideBlank(oldPref(field), 0, "") <> OverrideBlank(newPref(field), 0, "") Then _
        changesetList.Add("Show Departments was " & Me.formatCheckBoxMessage(oldPref(field), newPref(field)))

        field = "RequireDepartment"
        If OverrideBlank(oldPref(field), 0, "") <> OverrideBlank(newPref(field), 0, "") Then _
        changesetList.Add("Require Departments was " & Me.formatCheckBoxMessage(oldPref(field), newPref(field)))

        field = "UseClass"
        If OverrideBlank(oldPref(field), 0, "") <> OverrideBlank(newPref(field), 0, "") Then _
        changesetList.Add("Show Class was " & Me.formatCheckBoxMessage(oldPref(field), newPref(field)))

        field = "RequireClasses"
        If OverrideBlank(oldPref(field), 0, "") <> OverrideBlank(newPref(field), 0, "") Then _
        changesetList.Add("Require Class was " & Me.formatCheckBoxMessage(oldPref(field), newPref(field)))

        field = "UseTasks"
        If OverrideBlank(oldPref(field), 0, "") <> OverrideBlank(newPref(field), 0, "") Then _
        changesetList.Add("Require Tasks on Expenses was " & Me.formatCheckBoxMessage(oldPref(field), newPref(field)))

        field = "RequireTasks"
        If OverrideBlank(oldPref(field), 0, "") <> OverrideBlank(newPref(field), 0, "") Then _
        changesetList.Add("Require Tasks on Expenses was " & Me.formatCheckBoxMessage(oldPref(field), newPref(field)))

        field = "WIPBookVoucherToRevenue"
        If OverrideBlank(oldPref(field), 0, "") <> OverrideBlank(newPref(field), 0, "") Then _
        changesetList.Add("WIP Vendor Invoices as Revenue was " & Me.formatCheckBoxMessage(oldPref(field), newPref(field)))

        field = "WIPMediaIncomeAccountNumber"
        If OverrideBlank(oldPref(field), 0, "") <> OverrideBlank(newPref(field), 0, "") Then _
        changesetList.Add("Media Invoice (Income) was changed from '" & OverrideBlank(oldPref(field)) & "' to '" & OverrideBlank(newPref(field)) & "'")

        field = "WIPExpensesAtGross"
        If OverrideBlank(oldPref(field), 0, "") <> OverrideBlank(newPref(field), 0, "") Then _
        changesetList.Add("WIPWIP Vendor Invoices At Gross was " & Me.formatCheckBoxMessage(oldPref(field), newPref(field)))

        field = "AdvBillAccountOnly"
        If OverrideBlank(oldPref(field), 0, "") <> OverrideBlank(newPref(field), 0, "") Then _
        changesetList.Add("The above account MUST be used on Advance Billing invoice lines was " & Me.formatCheckBoxMessage(oldPref(field), newPref(field)))

        field = "MultiCompanyClosingDate"
        If OverrideBlank(oldPref(field), 0, "") <> OverrideBlank(newPref(field), 0, "") Then _
        changesetList.Add("The Multi Company Closing Date was " & Me.formatCheckBoxMessage(oldPref(field), newPref(field)))

        field = "RequireOfficeOnHeaders"
        If OverrideBlank(oldPref(field), 0, "") <> OverrideBlank(newPref(field), 0, "") Then _
        changesetList.Add("Require Offices On Headers was " & Me.formatCheckBoxMessage(oldPref(field), newPref(field)))

        ' The four forecast accounts are compared by name, so the messages show account names
        ' rather than numbers.
        field = "ForecastLaborAccountName"
        If OverrideBlank(oldPref(field), 0, "") <> OverrideBlank(newPref(field), 0, "") Then _
        changesetList.Add("Opportunity Labor Account was changed from '" & OverrideBlank(oldPref(field)) & "' to '" & OverrideBlank(newPref(field)) & "'")

        field = "ForecastProductionAccountName"
        If OverrideBlank(oldPref(field), 0, "") <> OverrideBlank(newPref(field), 0, "") Then _
        changesetList.Add("Opportunity Production Account was changed from '" & OverrideBlank(oldPref(field)) & "' to '" & OverrideBlank(newPref(field)) & "'")

        field = "ForecastMediaAccountName"
        If OverrideBlank(oldPref(field), 0, "") <> OverrideBlank(newPref(field), 0, "") Then _
        changesetList.Add("Opportunity Media Account was changed from '" & OverrideBlank(oldPref(field)) & "' to '" & OverrideBlank(newPref(field)) & "'")

        field = "ForecastCostAccountName"
        If OverrideBlank(oldPref(field), 0, "") <> OverrideBlank(newPref(field), 0, "") Then _
        changesetList.Add("Cost Account Account was changed from '" & OverrideBlank(oldPref(field)) & "' to '" & OverrideBlank(newPref(field)) & "'")

        field = "MultiCurrency"
        If OverrideBlank(oldPref(field), 0, "") <> OverrideBlank(newPref(field), 0, "") Then _
        changesetList.Add("Use multiple currencies was " & Me.formatCheckBoxMessage(oldPref(field), newPref(field)))

        ' The home currency is compared as text on the CurrencyID column itself, so the message
        ' shows the two IDs.
        field = "CurrencyID"
        If OverrideBlank(oldPref(field), 0, "") <> OverrideBlank(newPref(field), 0, "") Then _
        changesetList.Add("My Home Currency was changed from '" & OverrideBlank(oldPref(field)) & "' to '" & OverrideBlank(newPref(field)) & "'")

        field = "RealizedGainAccountName"
        If OverrideBlank(oldPref(field), 0, "") <> OverrideBlank(newPref(field), 0, "") Then _
        changesetList.Add("Realized Gains and Losses Account was changed from '" & OverrideBlank(oldPref(field)) & "' to '" & OverrideBlank(newPref(field)) & "'")

        field = "RoundingDiffAccountName"
        If OverrideBlank(oldPref(field), 0, "") <> OverrideBlank(newPref(field), 0, "") Then _
        changesetList.Add("Rounding Adjustment Account was changed from '" & OverrideBlank(oldPref(field)) & "' to '" & OverrideBlank(newPref(field)) & "'")

        field = "FeeAccountName"
        If OverrideBlank(oldPref(field), 0, "") <> OverrideBlank(newPref(field), 0, "") Then _
        changesetList.Add("Bank Fees Account was changed from '" & OverrideBlank(oldPref(field)) & "' to '" & OverrideBlank(newPref(field)) & "'")

        field = "WIPMiscCostAtGross"
        If OverrideBlank(oldPref(field), 0, "") <> OverrideBlank(newPref(field), 0, "") Then _
        changesetList.Add("WIP Misc Cost At Gross was " & Me.formatCheckBoxMessage(oldPref(field), newPref(field)))

        ' CreditCardPayment, WIPHoldTransactionNotPosted, UndoWOAfterWIP and
        ' BlockCurrencyDailyRates are check-box settings, so their messages come from
        ' formatCheckBoxMessage.
        field = "CreditCardPayment"
        If OverrideBlank(oldPref(field), 0, "") <> OverrideBlank(newPref(field), 0, "") Then _
        changesetList.Add("Recognize Credit Card Charges as Payments was " & Me.formatCheckBoxMessage(oldPref(field), newPref(field)))

        field = "WIPHoldTransactionNotPosted"
        If OverrideBlank(oldPref(field), 0, "") <> OverrideBlank(newPref(field), 0, "") Then _
        changesetList.Add("Transactions On Hold Not Posted To WIP was " & Me.formatCheckBoxMessage(oldPref(field), newPref(field)))

        field = "UndoWOAfterWIP"
        If OverrideBlank(oldPref(field), 0, "") <> OverrideBlank(newPref(field), 0, "") Then _
        changesetList.Add("Undo Writeoff After Posting To WIP was " & Me.formatCheckBoxMessage(oldPref(field), newPref(field)))

        field = "BlockCurrencyDailyRates"
        If OverrideBlank(oldPref(field), 0, "") <> OverrideBlank(newPref(field), 0, "") Then _
        changesetList.Add("Block Download of Daily Exchange Rates was " & Me.formatCheckBoxMessage(oldPref(field), newPref(field)))

        ' The two tax payable names use the one-argument OverrideBlank in the comparison as well
        ' as in the message, unlike the three-argument form used in all the blocks above.
        field = "PayableGLAccountName"
        If OverrideBlank(oldPref(field)) <> OverrideBlank(newPref(field)) Then _
        changesetList.Add("Tax Payable GL Account was changed from '" & OverrideBlank(oldPref(field)) & "' to '" & OverrideBlank(newPref(field)) & "'")

        field = "APPayableGLAccountName"
        If OverrideBlank(oldPref(field)) <> OverrideBlank(newPref(field)) Then _
        changesetList.Add("Tax AP Payable GL Account was changed from '" & OverrideBlank(oldPref(field)) & "' to '" & OverrideBlank(newPref(field)) & "'")

        ' An event is written only when at least one setting changed. The messages are joined with
        ' ", " into a single comment logged under "System Setup" / "Change" for this company and
        ' user. For example, two changes give "Cash Account was changed from '1000' to '1010',
        ' Track WIP in GL was …". The closed date is not in this list; it is handled below.
        If changesetList.Count > 0 Then
            oldComment = String.Join(", ", changesetList.ToArray).ToString
            f.LogEvent(companyKey, userKey, "System Setup", 0, "Change", 0, oldComment, "", "", 0)
        End If


        ' The closed date is compared on raw values rather than normalized ones: the old value as
        ' read against DBValue of the new one. Equals is used so that a DBNull on either side
        ' falls into its own case below.
        field = "GLClosedDate"
        If Not oldPref(field).Equals(DBValue(newPref("GLClosedDate"))) Then
            Dim comment As String = String.Empty
            ' A DBNull old value means the date was previously unset, so the message reads "from
            ' Blank to" the new date, shown through ToLocalDate with -1.
            If oldPref(field).Equals(System.DBNull.Value) Then
                comment = "GL Close Date was Changed from Blank to " & ToLocalDate(newPref("GLClosedDate"), -1)
            Else
                ' An old date with a new DBNull means the date was cleared; otherwise both dates
                ' are shown, each through ToLocalDate with -1.
                If DBValue(newPref("GLClosedDate")).Equals(System.DBNull.Value) Then
                    comment = "GL Close Date was Changed from " & ToLocalDate(oldPref(field), -1) & " to Blank"
                Else
                    comment = "GL Close Date was Changed from " & ToLocalDate(oldPref(field), -1) & " to " & ToLocalDate(newPref("GLClosedDate"), -1)
                End If
            End If
            ' Uses a different LogEvent argument list from the summary event above. It is filed
            ' under "GL Company" with the fixed text "GL Close Date Changed", so close-date
            ' changes are recorded apart from the general settings log.
            f.LogEvent(userKey, "GL Company", companyKey, "GL Close Date Changed", 0, comment, "", "", 0)
        End If

        ' Clears the parameters from the re-read before the ad hoc query binds its own
        ' @companyKey.
        d.RemoveParameters(False)
        d.AddParameter("@companyKey", companyKey, 0, 0)
        ' Returns the full tPreference row for the company, not only the GL options, so the client
        ' receives every preference column after the save. The (nolock) hint lets the read proceed
        ' without waiting on locks held by other sessions.
        Dim sql As String = "select LastModified, * from tPreference (nolock) where CompanyKey = @companyKey"
        ' The LastModified column is converted to the caller's time zone through timeZoneIndex
        ' before the table is stored as Me.data("row").
        Me.data("row") = TableToLocalTime(d.ExecuteDataTable(CommandType.Text, sql), "LastModified", timeZoneIndex, 0, Nothing)

        ' Looks up the current user's row only to return UserFullName alongside the saved
        ' preferences.
        Dim dr As DataRow = f.GetUserRow(Me.userKey)
        Me.data("UserFullName") = dr("UserFullName")

        ' Returns the shared response; Me.data now holds "row" and "UserFullName", plus the setup
        ' package when it was loaded at the start.
        Return response

    End Function

#End Region


End Class
End Namespace
