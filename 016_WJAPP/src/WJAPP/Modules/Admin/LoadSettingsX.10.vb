' Loads company preference settings from the "Preferences" entry of the shared tables collection
' into the database for the current companyKey. Each row object is read field by field, and
' missing fields get the fallback value written beside them before going to the stored procedure
' spLoadStandardPreference. After each procedure call, a plain SQL update looks up the payment
' terms by their description and stores that key on the company's preference record. The method
' depends on class members set up before it runs: db for commands, tables for input, companyKey,
' util for value conversion, and msbStatus for an HTML status log. A failure in the loop is
' written to msbStatus and is not rethrown.
Imports WJAPP.Modules.Admin
Imports GALTEVIO.Framework
Imports WJAPI
Imports System.Web
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.Admin

    Partial Public Class LoadSettingsX
        Inherits RemoteObjectHandler
        Protected Sub InsertPreferences()
            ' The cast runs before the Try block, so an entry that cannot be converted to Array
            ' throws to the caller instead of being written to msbStatus.
            Dim mData As System.Array = CType(tables("Preferences"), Array)

            ' One Try surrounds the whole loop, so an error on any row skips the remaining rows
            ' and the "Loaded Preferences" line. Rows whose commands already ran are not undone
            ' here.
            Try
                ' Each element is cast to ASObject as the loop reaches it and is indexed by field
                ' name. An element of another type raises an exception that the Catch below
                ' reports.
                For Each o As ASObject In mData
                    ' Runs at the start of every row, before any parameter is added, so this row's
                    ' procedure call only gets the parameters built in this pass.
                    db.RemoveParameters(False)
                    ' Every row is written under the same companyKey, so several rows in the array
                    ' all target one company.
                    db.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey, 0, 0)
                    ' The field passes through OverrideNull with a fallback and then through
                    ' DBValue. A row with no ProjectNumStyle value is sent as 4 here.
                    db.AddParameter("@ProjectNumStyle", SqlDbType.SmallInt, 16, util.DBValue(util.OverrideNull(o("ProjectNumStyle"), 4)), 0, 0)
                    db.AddParameter("@ProjectNumPrefix", SqlDbType.VarChar, 10, util.DBValue(util.OverrideNull(o("ProjectNumPrefix"), "04")), 0, 0)
                    db.AddParameter("@NextProjectNum", SqlDbType.Int, 16, util.DBValue(util.OverrideNull(o("NextProjectNum"), 1000)), 0, 0)
                    db.AddParameter("@ProjectNumPlaces", SqlDbType.Int, 16, util.DBValue(util.OverrideNull(o("ProjectNumPlaces"), 4)), 0, 0)
                    db.AddParameter("@ProjectNumSep", SqlDbType.VarChar, 1, util.DBValue(util.OverrideNull(o("ProjectNumSep"), "-")), 0, 0)
                    ' This flag, like several TinyInt and SmallInt flags further down, is passed
                    ' straight from OverrideNull without the DBValue step the numbering fields
                    ' use.
                    db.AddParameter("@ProjectNumPrefixUseYear", SqlDbType.TinyInt, 16, util.OverrideNull(o("ProjectNumPrefixUseYear"), 1), 0, 0)

                    ' Purchase order, insertion order, BC and AR numbering follow the same pattern
                    ' of prefix, next number and places. When fields are missing, PO gets "PO",
                    ' 1000 and 4.
                    db.AddParameter("@PONumPrefix", SqlDbType.VarChar, 10, util.DBValue(util.OverrideNull(o("PONumPrefix"), "PO")), 0, 0)
                    db.AddParameter("@NextPONum", SqlDbType.Int, 16, util.DBValue(util.OverrideNull(o("NextPONum"), 1000)), 0, 0)
                    db.AddParameter("@PONumPlaces", SqlDbType.Int, 16, util.DBValue(util.OverrideNull(o("PONumPlaces"), 4)), 0, 0)

                    db.AddParameter("@IONumPrefix", SqlDbType.VarChar, 10, util.DBValue(util.OverrideNull(o("IONumPrefix"), "IO")), 0, 0)
                    db.AddParameter("@NextIONum", SqlDbType.Int, 16, util.DBValue(util.OverrideNull(o("NextIONum"), 1000)), 0, 0)
                    db.AddParameter("@IONumPlaces", SqlDbType.Int, 16, util.DBValue(util.OverrideNull(o("IONumPlaces"), 4)), 0, 0)

                    db.AddParameter("@BCNumPrefix", SqlDbType.VarChar, 10, util.DBValue(util.OverrideNull(o("BCNumPrefix"), "BO")), 0, 0)
                    db.AddParameter("@NextBCNum", SqlDbType.Int, 16, util.DBValue(util.OverrideNull(o("NextBCNum"), 1000)), 0, 0)
                    db.AddParameter("@BCNumPlaces", SqlDbType.Int, 16, util.DBValue(util.OverrideNull(o("BCNumPlaces"), 4)), 0, 0)

                    db.AddParameter("@ARNumPrefix", SqlDbType.VarChar, 10, util.DBValue(util.OverrideNull(o("ARNumPrefix"), "AR")), 0, 0)
                    db.AddParameter("@NextARNum", SqlDbType.Int, 16, util.DBValue(util.OverrideNull(o("NextARNum"), 1000)), 0, 0)
                    db.AddParameter("@ARNumPlaces", SqlDbType.Int, 16, util.DBValue(util.OverrideNull(o("ARNumPlaces"), 4)), 0, 0)
                    db.AddParameter("@DefaultARApprover", SqlDbType.Int, 16, util.DBValue(util.OverrideNull(o("DefaultARApprover"), 1)), 0, 0)
                    ' The approver key parameters are always sent as DBNull whatever the row
                    ' holds. Only the DefaultARApprover and DefaultAPApprover values come from the
                    ' input.
                    db.AddParameter("@DefaultARApproverKey", SqlDbType.Int, 16, DBNull.Value, 0, 0)
                    db.AddParameter("@DefaultAPApprover", SqlDbType.Int, 16, util.DBValue(util.OverrideNull(o("DefaultAPApprover"), 1)), 0, 0)
                    db.AddParameter("@DefaultAPApproverKey", SqlDbType.Int, 16, DBNull.Value, 0, 0)


                    db.AddParameter("@ExpenseNumPrefix", SqlDbType.VarChar, 10, util.DBValue(util.OverrideNull(o("ExpenseNumPrefix"), "EXP")), 0, 0)
                    db.AddParameter("@NextExpenseNum", SqlDbType.Int, 16, util.DBValue(util.OverrideNull(o("NextExpenseNum"), 1000)), 0, 0)
                    db.AddParameter("@ExpenseNumPlaces", SqlDbType.Int, 16, util.DBValue(util.OverrideNull(o("ExpenseNumPlaces"), 4)), 0, 0)

                    db.AddParameter("@RequireRequest", SqlDbType.TinyInt, 16, util.DBValue(util.OverrideNull(o("RequireRequest"), 0)), 0, 0)
                    db.AddParameter("@NotifyExpenseReport", SqlDbType.Int, 16, util.DBValue(util.OverrideNull(o("NotifyExpenseReport"), 0)), 0, 0)
                    db.AddParameter("@GetRateFrom", SqlDbType.Int, 16, util.DBValue(util.OverrideNull(o("GetRateFrom"), 4)), 0, 0)
                    ' TimeRateSheetKey and ItemRateSheetKey are always null. Only the rate and
                    ' markup source selectors and the HourlyRate amount come from the row.
                    db.AddParameter("@TimeRateSheetKey", SqlDbType.Int, 16, DBNull.Value, 0, 0)
                    ' HourlyRate defaults to the Double 0R and is sent as Money without going
                    ' through DBValue.
                    db.AddParameter("@HourlyRate", SqlDbType.Money, 16, util.OverrideNull(o("HourlyRate"), 0R), 0, 0)
                    db.AddParameter("@GetMarkupFrom", SqlDbType.Int, 16, util.DBValue(util.OverrideNull(o("GetMarkupFrom"), 3)), 0, 0)
                    db.AddParameter("@ItemRateSheetKey", SqlDbType.Int, 16, DBNull.Value, 0, 0)
                    ' The markup and commission values use AddParameterDec instead of
                    ' AddParameter. The 2 here is a third argument to OverrideNull, not to
                    ' AddParameterDec.
                    db.AddParameterDec("@ItemMarkup", util.OverrideNull(o("ItemMarkup"), 0R, 2))
                    db.AddParameterDec("@IOCommission", util.OverrideNull(o("IOCommission"), 0R, 2))
                    db.AddParameterDec("@BCCommission", util.OverrideNull(o("BCCommission"), 0R, 2))

                    db.AddParameter("@GetItemRate", SqlDbType.TinyInt, 16, util.OverrideNull(o("GetItemRate"), 1), 0, 0)
                    db.AddParameter("@DefaultPOType", SqlDbType.Int, 16, util.DBValue(util.OverrideNull(o("DefaultPOType"), 0)), 0, 0)
                    db.AddParameter("@DefaultPrintPOType", SqlDbType.Int, 16, util.DBValue(util.OverrideNull(o("DefaultPrintPOType"), 0)), 0, 0)
                    db.AddParameter("@DefaultBCPOType", SqlDbType.Int, 16, util.DBValue(util.OverrideNull(o("DefaultBCPOType"), 0)), 0, 0)
                    db.AddParameter("@IOOrderDisplayMode", SqlDbType.SmallInt, 16, util.OverrideNull(o("IOOrderDisplayMode"), 1), 0, 0)
                    db.AddParameter("@BCOrderDisplayMode", SqlDbType.SmallInt, 16, util.OverrideNull(o("BCOrderDisplayMode"), 1), 0, 0)
                    ' The IO and BC approver parameters are always null regardless of the row.
                    db.AddParameter("@IOApprover", SqlDbType.Int, 16, DBNull.Value, 0, 0)
                    db.AddParameter("@BCApprover", SqlDbType.Int, 16, DBNull.Value, 0, 0)
                    db.AddParameter("@IOClientLink", SqlDbType.SmallInt, 16, util.OverrideNull(o("IOClientLink"), 1), 0, 0)
                    db.AddParameter("@BCClientLink", SqlDbType.SmallInt, 16, util.OverrideNull(o("BCClientLink"), 1), 0, 0)
                    ' PaymentTermsKey is always sent as null to the procedure. The real key is
                    ' filled in afterwards by the text update that follows the procedure call.
                    db.AddParameter("@PaymentTermsKey", SqlDbType.Int, 16, DBNull.Value, 0, 0)
                    db.AddParameter("@SendAssignmentEmail", SqlDbType.TinyInt, 16, util.OverrideNull(o("SendAssignmentEmail"), 0), 0, 0)
                    db.AddParameter("@AutoScheduleProjects", SqlDbType.TinyInt, 16, util.OverrideNull(o("AutoScheduleProjects"), 1), 0, 0)
                    db.AddParameter("@AutoScheduleTaskEndDate", SqlDbType.TinyInt, 16, util.OverrideNull(o("AutoScheduleTaskEndDate"), 1), 0, 0)
                    db.AddParameter("@RequireMasterTask", SqlDbType.TinyInt, 16, util.OverrideNull(o("RequireMasterTask"), 0), 0, 0)
                    db.AddParameter("@DefaultARLineFormat", SqlDbType.SmallInt, 16, util.OverrideNull(o("DefaultARLineFormat"), 0), 0, 0)
                    db.AddParameter("@ShowCustomRptConditions", SqlDbType.SmallInt, 16, util.OverrideNull(o("ShowCustomRptConditions"), 0), 0, 0)
                    db.AddParameter("@SetInvoiceNumberOnApproval", SqlDbType.SmallInt, 16, util.OverrideNull(o("SetInvoiceNumberOnApproval"), 0), 0, 0)
                    db.AddParameter("@SyncDeletesContacts", SqlDbType.TinyInt, 16, util.OverrideNull(o("SyncDeletesContacts"), 0), 0, 0)
                    db.AddParameter("@SyncDeleteEvents", SqlDbType.TinyInt, 16, util.OverrideNull(o("SyncDeleteEvents"), 0), 0, 0)
                    db.AddParameter("@AutoApproveExternalOrders", SqlDbType.TinyInt, 16, util.OverrideNull(o("AutoApproveExternalOrders"), 0), 0, 0)
                    db.AddParameter("@ActualDateUpdatesPlan", SqlDbType.TinyInt, 16, util.OverrideNull(o("ActualDateUpdatesPlan"), 0), 0, 0)
                    db.AddParameter("@RequireTimeDetails", SqlDbType.TinyInt, 16, util.OverrideNull(o("RequireTimeDetails"), 0), 0, 0)
                    db.AddParameter("@UseMilitaryTime", SqlDbType.TinyInt, 16, util.OverrideNull(o("UseMilitaryTime"), 0), 0, 0)

                    db.AddParameter("@IOPrintClientOnOrder", SqlDbType.TinyInt, 16, util.OverrideNull(o("IOPrintClientOnOrder"), 0), 0, 0)
                    db.AddParameter("@BCPrintClientOnOrder", SqlDbType.TinyInt, 16, util.OverrideNull(o("BCPrintClientOnOrder"), 0), 0, 0)
                    ' Estimate numbering falls back to different values from project numbering. A
                    ' row missing these fields sends style 0, an empty prefix and separator, next
                    ' number 0 and 0 places, where project numbering would get 4, "04", 1000 and
                    ' 4.
                    db.AddParameter("@EstimateNumStyle", SqlDbType.SmallInt, 16, util.DBValue(util.OverrideNull(o("EstimateNumStyle"), 0)), 0, 0)
                    db.AddParameter("@EstimateNumPrefix", SqlDbType.VarChar, 10, util.DBValue(util.OverrideNull(o("EstimateNumPrefix"), "")), 0, 0)
                    db.AddParameter("@NextEstimateNum", SqlDbType.Int, 16, util.DBValue(util.OverrideNull(o("NextEstimateNum"), 0)), 0, 0)
                    db.AddParameter("@EstimateNumPlaces", SqlDbType.Int, 16, util.DBValue(util.OverrideNull(o("EstimateNumPlaces"), 0)), 0, 0)
                    db.AddParameter("@EstimateNumSep", SqlDbType.VarChar, 1, util.DBValue(util.OverrideNull(o("EstimateNumSep"), "")), 0, 0)
                    db.AddParameter("@EstimateNumPrefixUseYear", SqlDbType.TinyInt, 16, util.OverrideNull(o("EstimateNumPrefixUseYear"), 0), 0, 0)
                    db.AddParameter("@EstimateInternalApprovalDays", SqlDbType.Int, 16, util.OverrideNull(o("EstimateInternalApprovalDays"), 0), 0, 0)
                    db.AddParameter("@EstimateExternalApprovalDays", SqlDbType.Int, 16, util.OverrideNull(o("EstimateExternalApprovalDays"), 0), 0, 0)
                    db.AddParameter("@IOAllowChangesAfterClientInvoice", SqlDbType.TinyInt, 16, util.OverrideNull(o("IOAllowChangesAfterClientInvoice"), 0), 0, 0)
                    db.AddParameter("@BCAllowChangesAfterClientInvoice", SqlDbType.TinyInt, 16, util.OverrideNull(o("BCAllowChangesAfterClientInvoice"), 0), 0, 0)
                    db.AddParameter("@IOShowAdjustmentsAsSingleLine", SqlDbType.TinyInt, 16, util.OverrideNull(o("IOShowAdjustmentsAsSingleLine"), 0), 0, 0)
                    db.AddParameter("@BCShowAdjustmentsAsSingleLine", SqlDbType.TinyInt, 16, util.OverrideNull(o("BCShowAdjustmentsAsSingleLine"), 0), 0, 0)
                    db.AddParameter("@IOUseClientCosting", SqlDbType.TinyInt, 16, util.OverrideNull(o("IOUseClientCosting"), 0), 0, 0)
                    db.AddParameter("@BCUseClientCosting", SqlDbType.TinyInt, 16, util.OverrideNull(o("BCUseClientCosting"), 0), 0, 0)
                    db.AddParameter("@BCUseProductName", SqlDbType.TinyInt, 16, util.OverrideNull(o("BCUseProductName"), 0), 0, 0)
                    db.AddParameter("@EditVendorInvTax", SqlDbType.TinyInt, 16, util.OverrideNull(o("EditVendorInvTax"), 0), 0, 0)
                    ' The decimal place counts for PO unit cost and quantity default to 0 when the
                    ' row does not supply them.
                    db.AddParameter("@POUnitCostDecimalPlaces", SqlDbType.Int, 16, util.OverrideNull(o("POUnitCostDecimalPlaces"), 0), 0, 0)
                    db.AddParameter("@POQtyDecimalPlaces", SqlDbType.Int, 16, util.OverrideNull(o("POQtyDecimalPlaces"), 0), 0, 0)
                    db.AddParameter("@UseUnitRate", SqlDbType.TinyInt, 16, util.OverrideNull(o("UseUnitRate"), 0), 0, 0)
                    db.AddParameter("@AutoApproveExternalInvoices", SqlDbType.TinyInt, 16, util.OverrideNull(o("AutoApproveExternalInvoices"), 0), 0, 0)
                    db.AddParameter("@BCGeneratePrebilledRevisions", SqlDbType.TinyInt, 16, util.OverrideNull(o("BCGeneratePrebilledRevisions"), 0), 0, 0)
                    db.AddParameter("@IOGeneratePrebilledRevisions", SqlDbType.TinyInt, 16, util.OverrideNull(o("IOGeneratePrebilledRevisions"), 0), 0, 0)
                    db.AddParameter("@PrintTrafficOnBC", SqlDbType.TinyInt, 16, util.OverrideNull(o("PrintTrafficOnBC"), 0), 0, 0)
                    db.AddParameter("@UseExpenseTypeClassOnVoucher", SqlDbType.TinyInt, 16, util.OverrideNull(o("UseExpenseTypeClassOnVoucher"), 0), 0, 0)
                    db.AddParameter("@AutoGenVoucherFromER", SqlDbType.TinyInt, 16, util.OverrideNull(o("AutoGenVoucherFromER"), 0), 0, 0)
                    db.AddParameter("@SplitBilling", SqlDbType.TinyInt, 16, util.OverrideNull(o("SplitBilling"), 0), 0, 0)
                    db.AddParameter("@DuplicateVendorInvoiceNbr", SqlDbType.TinyInt, 16, util.OverrideNull(o("DuplicateVendorInvoiceNbr"), 0), 0, 0)
                    db.AddParameter("@UseCompanyFolders", SqlDbType.TinyInt, 16, util.OverrideNull(o("UseCompanyFolders"), 0), 0, 0)
                    db.AddParameter("@UseContactFolders", SqlDbType.TinyInt, 16, util.OverrideNull(o("UseContactFolders"), 0), 0, 0)
                    db.AddParameter("@UseLeadFolders", SqlDbType.TinyInt, 16, util.OverrideNull(o("UseLeadFolders"), 0), 0, 0)
                    db.AddParameter("@UseActivityFolders", SqlDbType.TinyInt, 16, util.OverrideNull(o("UseActivityFolders"), 0), 0, 0)
                    db.AddParameter("@UseOppFolders", SqlDbType.TinyInt, 16, util.OverrideNull(o("UseOppFolders"), 0), 0, 0)
                    db.AddParameter("@EmailsVisibleToClient", SqlDbType.TinyInt, 16, util.OverrideNull(o("EmailsVisibleToClient"), 0), 0, 0)
                    ' The two activity type keys are always null.
                    db.AddParameter("@EmailsDefaultActivityTypeKey", SqlDbType.TinyInt, 16, DBNull.Value, 0, 0)
                    db.AddParameter("@DefaultActivityTypeKey", SqlDbType.TinyInt, 16, DBNull.Value, 0, 0)
                    db.AddParameter("@AutoGenerateInvoiceOrderLines", SqlDbType.TinyInt, 16, util.OverrideNull(o("AutoGenerateInvoiceOrderLines"), 0), 0, 0)
                    db.AddParameter("@UseClearedDate", SqlDbType.TinyInt, 16, util.OverrideNull(o("UseClearedDate"), 0), 0, 0)
                    db.AddParameter("@RequireCommentsOnTime", SqlDbType.TinyInt, 16, util.OverrideNull(o("RequireCommentsOnTime"), 0), 0, 0)
                    db.AddParameter("@UseToDo", SqlDbType.TinyInt, 16, util.OverrideNull(o("UseToDo"), 0), 0, 0)
                    db.AddParameter("@EmailTimeSubmittal", SqlDbType.TinyInt, 16, util.OverrideNull(o("EmailTimeSubmittal"), 0), 0, 0)
                    db.AddParameter("@NoTimeBeforeGLCloseDate", SqlDbType.TinyInt, 16, util.OverrideNull(o("NoTimeBeforeGLCloseDate"), 0), 0, 0)

                    ' Sends every parameter added since RemoveParameters to the stored procedure.
                    ' It must run before the terms update so that update has the preference values
                    ' for this row to act on.
                    db.ExecNonQuery("spLoadStandardPreference")

                    'Set the terms key.. ugly
                    Dim strSQL As String = "Update tPreference "
                    ' The key is found by joining tPaymentTerms on its description instead of
                    ' taking a key from the input. If no terms row matches, the UPDATE changes
                    ' nothing and PaymentTermsKey stays null from the procedure call. If several
                    ' match, SQL Server's UPDATE ... FROM stores the value from one of them.
                    strSQL &= " set    PaymentTermsKey = b.PaymentTermsKey "
                    strSQL &= " from   tPaymentTerms b (nolock) "
                    ' companyKey is inserted into the SQL text directly. The filter covers every
                    ' tPreference row for the company, not only one tied to this input row.
                    strSQL &= " where tPreference.CompanyKey = " & companyKey
                    strSQL &= " and    b.CompanyKey = " & companyKey
                    ' A missing TermsDescription falls back to "Net 30". Single quotes are doubled
                    ' so the text stays one SQL string literal, so O'Neil Terms is written as
                    ' 'O''Neil Terms'.
                    strSQL &= " and    b.TermsDescription = '" & Replace(util.OverrideNull(o("TermsDescription"), "Net 30"), "'", "''") & "' "
                    db.ExecNonQuery(CommandType.Text, strSQL, True)
                Next
                ' This is reached only after the loop ends without an exception. An empty
                ' Preferences array still appends this line even though nothing was written.
                msbStatus.Append("<br>Loaded Preferences")
            Catch ex As Exception
                ' The error text goes into the same "<br>"-separated HTML status buffer as the
                ' success messages, so a caller sees it next to the other load results.
                msbStatus.Append("<br>Preferences Error: ")
                msbStatus.Append(ex.Message)
            End Try
        End Sub

    End Class
End Namespace
