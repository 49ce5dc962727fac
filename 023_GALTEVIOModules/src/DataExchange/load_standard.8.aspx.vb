' Copies client preference rows from the loaded data set into the database for the company in
' mlCompanyKey. InsertPreferences walks the Preferences table of gDS. For each row it rebuilds the
' parameter list on the shared data helper d, substituting a fixed fallback for each column the
' row leaves empty, and runs spLoadStandardPreference. It then issues a text UPDATE that sets
' tPreference.PaymentTermsKey by matching the row's terms description against tPaymentTerms for
' the same company. Success or the error message is appended to msbStatus as an HTML line.
Namespace DataExchange
    Partial Public Class load_standard
        Inherits GALTEVIO.Framework.Page

        ''' <summary>
        ''' Takes no arguments and returns nothing; its inputs are the shared fields gDS,
        ''' mlCompanyKey and d, and its only report is text added to msbStatus. An exception on any
        ''' row ends the loop, so rows before it have already been sent and rows after it are not.
        ''' </summary>
        Protected Sub InsertPreferences()

            Dim vClientDefaultDR As DataRow
            Dim vClientDefaultDT As DataTable

            ' The table is looked up by name before the Try. If gDS holds no table named
            ' Preferences this yields Nothing, and the Rows access below then throws inside the
            ' Try. That failure is reported as a Preferences error rather than escaping the page.
            vClientDefaultDT = gDS.Tables("Preferences")

            Try

                ' Each row is one full set of preferences, and every pass writes to the same
                ' company key. With several rows, the procedure and the update run once per row.
                ' An empty table runs no passes and still reports Loaded.
                For Each vClientDefaultDR In vClientDefaultDT.Rows

                    ' load defaults   
                    With d
                        ' d is shared across loop passes. Parameters from the previous row
                        ' must be cleared before adding this row's set, or the procedure call
                        ' would get duplicate names.
                        .RemoveParameters(False)
                        ' The company key comes from mlCompanyKey, not from the row, so every pass
                        ' targets the same company.
                        .AddParameter("@CompanyKey", System.Data.SqlDbType.Int, 16, DBValue(mlCompanyKey), 0, 0)
                        ' In each OverrideNull call the second argument is the fallback used when
                        ' the row gives no value. For example, a row with an empty ProjectNumStyle
                        ' is sent as 4, and an empty NextProjectNum as 1000.
                        .AddParameter("@ProjectNumStyle", System.Data.SqlDbType.SmallInt, 16, DBValue(OverrideNull(vClientDefaultDR("ProjectNumStyle"), 4)), 0, 0)
                        .AddParameter("@ProjectNumPrefix", System.Data.SqlDbType.VarChar, 10, DBValue(OverrideNull(vClientDefaultDR("ProjectNumPrefix"), "04")), 0, 0)
                        .AddParameter("@NextProjectNum", System.Data.SqlDbType.Int, 16, DBValue(OverrideNull(vClientDefaultDR("NextProjectNum"), 1000)), 0, 0)
                        .AddParameter("@ProjectNumPlaces", System.Data.SqlDbType.Int, 16, DBValue(OverrideNull(vClientDefaultDR("ProjectNumPlaces"), 4)), 0, 0)
                        ' The separator parameter is declared one character wide, and its fallback
                        ' is a single hyphen.
                        .AddParameter("@ProjectNumSep", System.Data.SqlDbType.VarChar, 1, DBValue(OverrideNull(vClientDefaultDR("ProjectNumSep"), "-")), 0, 0)
                        .AddParameter("@ProjectNumPrefixUseYear", System.Data.SqlDbType.TinyInt, 16, OverrideNull(vClientDefaultDR("ProjectNumPrefixUseYear"), 1), 0, 0)
                        ' The PO, IO, BC, AR and expense series each get a prefix, a next number
                        ' and a place count. A row with none of the PO columns set goes in as
                        ' prefix PO, next number 1000 and 4 places. Only the project series also
                        ' carries a separator and a year flag.
                        .AddParameter("@PONumPrefix", System.Data.SqlDbType.VarChar, 10, DBValue(OverrideNull(vClientDefaultDR("PONumPrefix"), "PO")), 0, 0)
                        .AddParameter("@NextPONum", System.Data.SqlDbType.Int, 16, DBValue(OverrideNull(vClientDefaultDR("NextPONum"), 1000)), 0, 0)
                        .AddParameter("@PONumPlaces", System.Data.SqlDbType.Int, 16, DBValue(OverrideNull(vClientDefaultDR("PONumPlaces"), 4)), 0, 0)
                        .AddParameter("@IONumPrefix", System.Data.SqlDbType.VarChar, 10, DBValue(OverrideNull(vClientDefaultDR("IONumPrefix"), "IO")), 0, 0)
                        .AddParameter("@NextIONum", System.Data.SqlDbType.Int, 16, DBValue(OverrideNull(vClientDefaultDR("NextIONum"), 1000)), 0, 0)
                        .AddParameter("@IONumPlaces", System.Data.SqlDbType.Int, 16, DBValue(OverrideNull(vClientDefaultDR("IONumPlaces"), 4)), 0, 0)
                        .AddParameter("@BCNumPrefix", System.Data.SqlDbType.VarChar, 10, DBValue(OverrideNull(vClientDefaultDR("BCNumPrefix"), "BO")), 0, 0)
                        .AddParameter("@NextBCNum", System.Data.SqlDbType.Int, 16, DBValue(OverrideNull(vClientDefaultDR("NextBCNum"), 1000)), 0, 0)
                        .AddParameter("@BCNumPlaces", System.Data.SqlDbType.Int, 16, DBValue(OverrideNull(vClientDefaultDR("BCNumPlaces"), 4)), 0, 0)
                        .AddParameter("@ARNumPrefix", System.Data.SqlDbType.VarChar, 10, DBValue(OverrideNull(vClientDefaultDR("ARNumPrefix"), "AR")), 0, 0)
                        .AddParameter("@NextARNum", System.Data.SqlDbType.Int, 16, DBValue(OverrideNull(vClientDefaultDR("NextARNum"), 1000)), 0, 0)
                        .AddParameter("@ARNumPlaces", System.Data.SqlDbType.Int, 16, DBValue(OverrideNull(vClientDefaultDR("ARNumPlaces"), 4)), 0, 0)
                        .AddParameter("@DefaultARApprover", System.Data.SqlDbType.Int, 16, DBValue(OverrideNull(vClientDefaultDR("DefaultARApprover"), 1)), 0, 0)
                        ' Approver keys are not read from the row. The AR and AP approver keys are
                        ' always sent as DBNull.Value, as are the other key parameters below, so
                        ' only the numeric approver settings come from the source data.
                        .AddParameter("@DefaultARApproverKey", System.Data.SqlDbType.Int, 16, DBNull.Value, 0, 0)
                        ' This reads the DefaultAPApprover column, so the AP approver is set
                        ' apart from the AR approver.
                        .AddParameter("@DefaultAPApprover", System.Data.SqlDbType.Int, 16, DBValue(OverrideNull(vClientDefaultDR("DefaultAPApprover"), 1)), 0, 0)
                        .AddParameter("@DefaultAPApproverKey", System.Data.SqlDbType.Int, 16, DBNull.Value, 0, 0)
                        .AddParameter("@ExpenseNumPrefix", System.Data.SqlDbType.VarChar, 10, DBValue(OverrideNull(vClientDefaultDR("ExpenseNumPrefix"), "EXP")), 0, 0)
                        .AddParameter("@NextExpenseNum", System.Data.SqlDbType.Int, 16, DBValue(OverrideNull(vClientDefaultDR("NextExpenseNum"), 1000)), 0, 0)
                        .AddParameter("@ExpenseNumPlaces", System.Data.SqlDbType.Int, 16, DBValue(OverrideNull(vClientDefaultDR("ExpenseNumPlaces"), 4)), 0, 0)
                        .AddParameter("@RequireRequest", System.Data.SqlDbType.TinyInt, 16, DBValue(OverrideNull(vClientDefaultDR("RequireRequest"), 0)), 0, 0)
                        .AddParameter("@NotifyExpenseReport", System.Data.SqlDbType.Int, 16, DBValue(OverrideNull(vClientDefaultDR("NotifyExpenseReport"), 0)), 0, 0)
                        ' GetRateFrom falls back to 4 and GetMarkupFrom to 3 when the row leaves
                        ' them empty. The matching rate sheet keys are always sent as null.
                        .AddParameter("@GetRateFrom", System.Data.SqlDbType.Int, 16, DBValue(OverrideNull(vClientDefaultDR("GetRateFrom"), 4)), 0, 0)
                        .AddParameter("@TimeRateSheetKey", System.Data.SqlDbType.Int, 16, DBNull.Value, 0, 0)
                        ' HourlyRate is sent as Money with a fallback of 0, passed straight from
                        ' OverrideNull without DBValue.
                        .AddParameter("@HourlyRate", System.Data.SqlDbType.Money, 16, OverrideNull(vClientDefaultDR("HourlyRate"), 0), 0, 0)
                        .AddParameter("@GetMarkupFrom", System.Data.SqlDbType.Int, 16, DBValue(OverrideNull(vClientDefaultDR("GetMarkupFrom"), 3)), 0, 0)
                        .AddParameter("@ItemRateSheetKey", System.Data.SqlDbType.Int, 16, DBNull.Value, 0, 0)
                        ' The markup and commission values go through AddParameterDec, which is
                        ' given only a name and a value, with 0 as their fallback.
                        .AddParameterDec("@ItemMarkup", OverrideNull(vClientDefaultDR("ItemMarkup"), 0, 2))
                        .AddParameterDec("@IOCommission", OverrideNull(vClientDefaultDR("IOCommission"), 0, 2))
                        .AddParameterDec("@BCCommission", OverrideNull(vClientDefaultDR("BCCommission"), 0, 2))
                        ' GetItemRate falls back to 1 when the row has no value.
                        .AddParameter("@GetItemRate", System.Data.SqlDbType.TinyInt, 16, OverrideNull(vClientDefaultDR("GetItemRate"), 1), 0, 0)
                        .AddParameter("@DefaultPOType", System.Data.SqlDbType.Int, 16, DBValue(OverrideNull(vClientDefaultDR("DefaultPOType"), 0)), 0, 0)
                        .AddParameter("@DefaultPrintPOType", System.Data.SqlDbType.Int, 16, DBValue(OverrideNull(vClientDefaultDR("DefaultPrintPOType"), 0)), 0, 0)
                        .AddParameter("@DefaultBCPOType", System.Data.SqlDbType.Int, 16, DBValue(OverrideNull(vClientDefaultDR("DefaultBCPOType"), 0)), 0, 0)
                        ' Order display modes and client link settings fall back to 1.
                        .AddParameter("@IOOrderDisplayMode", System.Data.SqlDbType.SmallInt, 16, OverrideNull(vClientDefaultDR("IOOrderDisplayMode"), 1), 0, 0)
                        .AddParameter("@BCOrderDisplayMode", System.Data.SqlDbType.SmallInt, 16, OverrideNull(vClientDefaultDR("BCOrderDisplayMode"), 1), 0, 0)
                        ' IO and BC approvers are not read from the row and are always sent as
                        ' null.
                        .AddParameter("@IOApprover", System.Data.SqlDbType.Int, 16, DBNull.Value, 0, 0)
                        .AddParameter("@BCApprover", System.Data.SqlDbType.Int, 16, DBNull.Value, 0, 0)
                        .AddParameter("@IOClientLink", System.Data.SqlDbType.SmallInt, 16, OverrideNull(vClientDefaultDR("IOClientLink"), 1), 0, 0)
                        .AddParameter("@BCClientLink", System.Data.SqlDbType.SmallInt, 16, OverrideNull(vClientDefaultDR("BCClientLink"), 1), 0, 0)
                        ' PaymentTermsKey is always sent as null here. The key is filled in only
                        ' by the description match that runs after the procedure call.
                        .AddParameter("@PaymentTermsKey", System.Data.SqlDbType.Int, 16, DBNull.Value, 0, 0)
                        ' From here most settings are TinyInt or SmallInt flags with a fallback of
                        ' 0 or 1, passed straight from OverrideNull.
                        .AddParameter("@SendAssignmentEmail", System.Data.SqlDbType.TinyInt, 16, OverrideNull(vClientDefaultDR("SendAssignmentEmail"), 0), 0, 0)
                        .AddParameter("@AutoScheduleProjects", System.Data.SqlDbType.TinyInt, 16, OverrideNull(vClientDefaultDR("AutoScheduleProjects"), 1), 0, 0)
                        .AddParameter("@AutoScheduleTaskEndDate", System.Data.SqlDbType.TinyInt, 16, OverrideNull(vClientDefaultDR("AutoScheduleTaskEndDate"), 1), 0, 0)
                        .AddParameter("@RequireMasterTask", System.Data.SqlDbType.TinyInt, 16, OverrideNull(vClientDefaultDR("RequireMasterTask"), 0), 0, 0)
                        .AddParameter("@DefaultARLineFormat", System.Data.SqlDbType.SmallInt, 16, OverrideNull(vClientDefaultDR("DefaultARLineFormat"), 0), 0, 0)
                        .AddParameter("@ShowCustomRptConditions", System.Data.SqlDbType.SmallInt, 16, OverrideNull(vClientDefaultDR("ShowCustomRptConditions"), 0), 0, 0)
                        .AddParameter("@SetInvoiceNumberOnApproval", System.Data.SqlDbType.SmallInt, 16, OverrideNull(vClientDefaultDR("SetInvoiceNumberOnApproval"), 0), 0, 0)
                        .AddParameter("@SyncDeletesContacts", System.Data.SqlDbType.TinyInt, 16, OverrideNull(vClientDefaultDR("SyncDeletesContacts"), 0), 0, 0)
                        .AddParameter("@SyncDeleteEvents", System.Data.SqlDbType.TinyInt, 16, OverrideNull(vClientDefaultDR("SyncDeleteEvents"), 0), 0, 0)
                        .AddParameter("@AutoApproveExternalOrders", System.Data.SqlDbType.TinyInt, 16, OverrideNull(vClientDefaultDR("AutoApproveExternalOrders"), 0), 0, 0)
                        .AddParameter("@ActualDateUpdatesPlan", System.Data.SqlDbType.TinyInt, 16, OverrideNull(vClientDefaultDR("ActualDateUpdatesPlan"), 0), 0, 0)
                        .AddParameter("@RequireTimeDetails", System.Data.SqlDbType.TinyInt, 16, OverrideNull(vClientDefaultDR("RequireTimeDetails"), 0), 0, 0)
                        .AddParameter("@UseMilitaryTime", System.Data.SqlDbType.TinyInt, 16, OverrideNull(vClientDefaultDR("UseMilitaryTime"), 0), 0, 0)
                        .AddParameter("@IOPrintClientOnOrder", System.Data.SqlDbType.TinyInt, 16, OverrideNull(vClientDefaultDR("IOPrintClientOnOrder"), 0), 0, 0)
                        .AddParameter("@BCPrintClientOnOrder", System.Data.SqlDbType.TinyInt, 16, OverrideNull(vClientDefaultDR("BCPrintClientOnOrder"), 0), 0, 0)
                        ' Estimate numbering has the same shape as project numbering: style,
                        ' prefix, next number, places, separator and year flag. Its fallbacks are
                        ' 0 or an empty string rather than the project values.
                        .AddParameter("@EstimateNumStyle", System.Data.SqlDbType.SmallInt, 16, DBValue(OverrideNull(vClientDefaultDR("EstimateNumStyle"), 0)), 0, 0)
                        .AddParameter("@EstimateNumPrefix", System.Data.SqlDbType.VarChar, 10, DBValue(OverrideNull(vClientDefaultDR("EstimateNumPrefix"), "")), 0, 0)
                        .AddParameter("@NextEstimateNum", System.Data.SqlDbType.Int, 16, DBValue(OverrideNull(vClientDefaultDR("NextEstimateNum"), 0)), 0, 0)
                        .AddParameter("@EstimateNumPlaces", System.Data.SqlDbType.Int, 16, DBValue(OverrideNull(vClientDefaultDR("EstimateNumPlaces"), 0)), 0, 0)
                        .AddParameter("@EstimateNumSep", System.Data.SqlDbType.VarChar, 1, DBValue(OverrideNull(vClientDefaultDR("EstimateNumSep"), "")), 0, 0)
                        .AddParameter("@EstimateNumPrefixUseYear", System.Data.SqlDbType.TinyInt, 16, OverrideNull(vClientDefaultDR("EstimateNumPrefixUseYear"), 0), 0, 0)
                        ' Approval day counts are plain integers that fall back to 0 when the row
                        ' has none.
                        .AddParameter("@EstimateInternalApprovalDays", System.Data.SqlDbType.Int, 16, OverrideNull(vClientDefaultDR("EstimateInternalApprovalDays"), 0), 0, 0)
                        .AddParameter("@EstimateExternalApprovalDays", System.Data.SqlDbType.Int, 16, OverrideNull(vClientDefaultDR("EstimateExternalApprovalDays"), 0), 0, 0)
                        .AddParameter("@IOAllowChangesAfterClientInvoice", System.Data.SqlDbType.TinyInt, 16, OverrideNull(vClientDefaultDR("IOAllowChangesAfterClientInvoice"), 0), 0, 0)
                        .AddParameter("@BCAllowChangesAfterClientInvoice", System.Data.SqlDbType.TinyInt, 16, OverrideNull(vClientDefaultDR("BCAllowChangesAfterClientInvoice"), 0), 0, 0)
                        .AddParameter("@IOShowAdjustmentsAsSingleLine", System.Data.SqlDbType.TinyInt, 16, OverrideNull(vClientDefaultDR("IOShowAdjustmentsAsSingleLine"), 0), 0, 0)
                        .AddParameter("@BCShowAdjustmentsAsSingleLine", System.Data.SqlDbType.TinyInt, 16, OverrideNull(vClientDefaultDR("BCShowAdjustmentsAsSingleLine"), 0), 0, 0)
                        .AddParameter("@IOUseClientCosting", System.Data.SqlDbType.TinyInt, 16, OverrideNull(vClientDefaultDR("IOUseClientCosting"), 0), 0, 0)
                        .AddParameter("@BCUseClientCosting", System.Data.SqlDbType.TinyInt, 16, OverrideNull(vClientDefaultDR("BCUseClientCosting"), 0), 0, 0)
                        .AddParameter("@BCUseProductName", System.Data.SqlDbType.TinyInt, 16, OverrideNull(vClientDefaultDR("BCUseProductName"), 0), 0, 0)
                        .AddParameter("@EditVendorInvTax", System.Data.SqlDbType.TinyInt, 16, OverrideNull(vClientDefaultDR("EditVendorInvTax"), 0), 0, 0)
                        ' Decimal place counts for PO unit cost and quantity fall back to 0.
                        .AddParameter("@POUnitCostDecimalPlaces", System.Data.SqlDbType.Int, 16, OverrideNull(vClientDefaultDR("POUnitCostDecimalPlaces"), 0), 0, 0)
                        .AddParameter("@POQtyDecimalPlaces", System.Data.SqlDbType.Int, 16, OverrideNull(vClientDefaultDR("POQtyDecimalPlaces"), 0), 0, 0)
                        .AddParameter("@UseUnitRate", System.Data.SqlDbType.TinyInt, 16, OverrideNull(vClientDefaultDR("UseUnitRate"), 0), 0, 0)
                        .AddParameter("@AutoApproveExternalInvoices", System.Data.SqlDbType.TinyInt, 16, OverrideNull(vClientDefaultDR("AutoApproveExternalInvoices"), 0), 0, 0)
                        .AddParameter("@BCGeneratePrebilledRevisions", System.Data.SqlDbType.TinyInt, 16, OverrideNull(vClientDefaultDR("BCGeneratePrebilledRevisions"), 0), 0, 0)
                        .AddParameter("@IOGeneratePrebilledRevisions", System.Data.SqlDbType.TinyInt, 16, OverrideNull(vClientDefaultDR("IOGeneratePrebilledRevisions"), 0), 0, 0)
                        .AddParameter("@PrintTrafficOnBC", System.Data.SqlDbType.TinyInt, 16, OverrideNull(vClientDefaultDR("PrintTrafficOnBC"), 0), 0, 0)
                        .AddParameter("@UseExpenseTypeClassOnVoucher", System.Data.SqlDbType.TinyInt, 16, OverrideNull(vClientDefaultDR("UseExpenseTypeClassOnVoucher"), 0), 0, 0)
                        .AddParameter("@AutoGenVoucherFromER", System.Data.SqlDbType.TinyInt, 16, OverrideNull(vClientDefaultDR("AutoGenVoucherFromER"), 0), 0, 0)
                        .AddParameter("@SplitBilling", System.Data.SqlDbType.TinyInt, 16, OverrideNull(vClientDefaultDR("SplitBilling"), 0), 0, 0)
                        .AddParameter("@DuplicateVendorInvoiceNbr", System.Data.SqlDbType.TinyInt, 16, OverrideNull(vClientDefaultDR("DuplicateVendorInvoiceNbr"), 0), 0, 0)
                        .AddParameter("@UseCompanyFolders", System.Data.SqlDbType.TinyInt, 16, OverrideNull(vClientDefaultDR("UseCompanyFolders"), 0), 0, 0)
                        .AddParameter("@UseContactFolders", System.Data.SqlDbType.TinyInt, 16, OverrideNull(vClientDefaultDR("UseContactFolders"), 0), 0, 0)
                        .AddParameter("@UseLeadFolders", System.Data.SqlDbType.TinyInt, 16, OverrideNull(vClientDefaultDR("UseLeadFolders"), 0), 0, 0)
                        .AddParameter("@UseActivityFolders", System.Data.SqlDbType.TinyInt, 16, OverrideNull(vClientDefaultDR("UseActivityFolders"), 0), 0, 0)
                        .AddParameter("@UseOppFolders", System.Data.SqlDbType.TinyInt, 16, OverrideNull(vClientDefaultDR("UseOppFolders"), 0), 0, 0)
                        .AddParameter("@EmailsVisibleToClient", System.Data.SqlDbType.TinyInt, 16, OverrideNull(vClientDefaultDR("EmailsVisibleToClient"), 0), 0, 0)
                        ' Both activity type keys are declared as TinyInt and are always sent as
                        ' null, whatever the row holds.
                        .AddParameter("@EmailsDefaultActivityTypeKey", System.Data.SqlDbType.TinyInt, 16, DBNull.Value, 0, 0)
                        .AddParameter("@DefaultActivityTypeKey", System.Data.SqlDbType.TinyInt, 16, DBNull.Value, 0, 0)
                        .AddParameter("@AutoGenerateInvoiceOrderLines", System.Data.SqlDbType.TinyInt, 16, OverrideNull(vClientDefaultDR("AutoGenerateInvoiceOrderLines"), 0), 0, 0)
                        .AddParameter("@UseClearedDate", System.Data.SqlDbType.TinyInt, 16, OverrideNull(vClientDefaultDR("UseClearedDate"), 0), 0, 0)
                        .AddParameter("@RequireCommentsOnTime", System.Data.SqlDbType.TinyInt, 16, OverrideNull(vClientDefaultDR("RequireCommentsOnTime"), 0), 0, 0)
                        .AddParameter("@UseToDo", System.Data.SqlDbType.TinyInt, 16, OverrideNull(vClientDefaultDR("UseToDo"), 0), 0, 0)
                        .AddParameter("@EmailTimeSubmittal", System.Data.SqlDbType.TinyInt, 16, OverrideNull(vClientDefaultDR("EmailTimeSubmittal"), 0), 0, 0)
                        .AddParameter("@NoTimeBeforeGLCloseDate", System.Data.SqlDbType.TinyInt, 16, OverrideNull(vClientDefaultDR("NoTimeBeforeGLCloseDate"), 0), 0, 0)
                        ' Every parameter above must be added before this call, because the
                        ' procedure receives the whole set in one execution per row. The payment
                        ' terms update runs only after this call returns.
                        .ExecNonQuery("spLoadStandardPreference")
                    End With

                    ' apply payment terms key based on description
                    Dim tsSQL = "Update tPreference "
                    ' The UPDATE ... FROM form joins tPreference to tPaymentTerms through the
                    ' WHERE clause. If no terms row matches, the join is empty and PaymentTermsKey
                    ' keeps the value it already had.
                    tsSQL &= " set    PaymentTermsKey = b.PaymentTermsKey "
                    ' The nolock hint reads tPaymentTerms without taking shared locks.
                    tsSQL &= " from   tPaymentTerms b (nolock) "
                    ' Both tables are limited to the same company key, so terms belonging to
                    ' another company with the same description are never picked.
                    tsSQL &= " where tPreference.CompanyKey = " & mlCompanyKey
                    tsSQL &= " and    b.CompanyKey = " & mlCompanyKey
                    ' The description falls back to Net 30, and each single quote is doubled so it
                    ' stays inside the SQL string literal. For example, a description of 30 Days'
                    ' Net is written as '30 Days'' Net'.
                    tsSQL &= " and    b.TermsDescription = '" & Replace(OverrideNull(vClientDefaultDR("TermsDescription"), "Net 30"), "'", "''") & "' "
                    ' Runs as CommandType.Text through the same helper d, after the procedure call
                    ' for the same row.
                    d.ExecNonQuery(CommandType.Text, tsSQL, True)
                Next
                ' Appended once after the whole table, so it only tells that no row threw, not how
                ' many rows were loaded.
                msbStatus.Append("<br>" & "Loaded " & "Preferences")
            Catch ex As Exception
                ' Only the exception message is kept. The status does not say which row failed,
                ' and the loop does not resume after it.
                msbStatus.Append("<br>" & "Preferences" & " " & "Error: " & ex.Message)
            End Try

        End Sub

    End Class
End Namespace
