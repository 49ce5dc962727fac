' Renders the selected purchase orders as one combined document. Company preferences and the
' currency-symbol setting are read first, then one query loads the detail lines of every selected
' order. For each key the view is filtered to that order and to one user's lines, the order's
' voucher list is checked, and a rptPurchaseOrder is configured and rendered, with its pages
' appended to the container report. Afterwards approved orders among the keys are marked printed,
' and the container is exported if no error was recorded.
Imports GALTEVIO.Framework
Imports com.TheSilentGroup

Namespace Reports.StandardReports

    Public Class PurchasingPurchaseOrder
        Inherits GALTEVIO.Reports.Framework.StandardReportBase
        ''' <summary>
        ''' Used only to read the company's preference row.
        ''' </summary>
        Private dbpref As New GALTEVIO.Framework.Functions
        Private cdo As GALTEVIO.Framework.DAL = d
         
        Public Overrides Function run(ByVal request As Fluorine.ASObject) As Fluorine.ASObject

            Dim bCalledFromASPX As Boolean = OverrideBlank(request("aspxCaller"), False, "")
            ' EmailV2 is passed on to initReport; when initReport returns False, run returns
            ' response without building anything.
            Dim bEmailV2 As Boolean = OverrideBlank(request("EmailV2"), False, "")
				
				
            If Not initReport(request, bCalledFromASPX, bEmailV2) Then Return response
				
				
            Me.reportName = "PurchaseOrder"
            Me.rpt = New GrapeCity.ActiveReports.SectionReport
            Dim i As Integer
            Dim iUnit As Integer = 2
            Dim iQty As Integer = 2
            Dim iClient As Integer = 0
            Dim iDivision As Integer = 0
            Dim iProjNum As Integer = 0
            Dim bAppliedVoucher As Boolean = False
            Dim foreignID As String = ""
            Dim logoName As String = ""
            Dim sSQL, psPurchaseOrderKeys As String
            Dim saRows() As String
            Dim restrictUserKey As String
            Dim rptDetails As rptPurchaseOrder
            Dim bIsUK As Boolean
            Dim dv As DataView
            Dim bBelowSig As Boolean
            Dim bHasAppliedVoucher As Boolean
            Dim bHideApprovedBy As Integer
            Dim bHideVendorPaymentDetails As Integer
            Dim bClientEmail As Boolean

            sSQL = "Select isnull(ShowCurrencySymbols, 1) as ShowCurrencySymbols from tPreference (nolock) where CompanyKey = " & companyKey
            cdo.RemoveParameters(False)
            ' isnull in the SQL covers a NULL column and If(..., 1) covers a missing preference
            ' row, so in both cases symbols count as shown.
            Dim iShowCurrencySymbols = CType(If(cdo.ExecScalar(CommandType.Text, sSQL), 1), Short)
            ' Currency formats are later removed when symbols are turned off or when culture
            ' equals 14337.
            If iShowCurrencySymbols = 0 Or Me.culture = 14337 Then
                bIsUK = True
            End If

            ' PrintOption 2 limits the query to open lines (LineClosed = 0); any other value,
            ' including a blank one that defaults to 1, prints every line.
            If OverrideBlank(parms("PrintOption"), 1, "") = 2 Then
                bAppliedVoucher = True
            Else
                bAppliedVoucher = False
            End If

            restrictUserKey = OverrideBlank(parms("NotificationUserKey"), "")

            ' With no preference row the defaults stand: 2 decimals for unit cost and quantity,
            ' and 0 for the print and hide flags.
            Dim dr As DataRow = Me.dbpref.GetPreferenceRow(Me.companyKey)
            If Not IsNothing(dr) Then
                iUnit = OverrideNull(dr("POUnitCostDecimalPlaces"), 2)
                iQty = OverrideNull(dr("POQtyDecimalPlaces"), 2)
                iClient = OverrideNull(dr("PrintClient"), 0)
                iDivision = OverrideNull(dr("PrintDivision"), 0)
                iProjNum = OverrideNull(dr("POPrintClientProjectNumber"), 0)
                bHideApprovedBy = OverrideNull(dr("POHideApprovedBy"), 0)
                bHideVendorPaymentDetails = OverrideNull(dr("POHideVendorPaymentDetails"), 0)
                bClientEmail = (OverrideNull(dr("POPrintClientEmail"), 0) <> 0)
            End If


            ' A blank value defaults to "0"; after sanitizing, the same list feeds the IN clause,
            ' the per-order loop and the final Printed update.
            psPurchaseOrderKeys = OverrideBlank(parms("PurchaseOrderKeys"), "0")
            psPurchaseOrderKeys = SanitizeKeyList(psPurchaseOrderKeys)
            ' With this customization the header shows the estimate number instead of the project
            ' number when an estimate exists, and no tUser join is made, so EmailOrderedBy is not
            ' selected.
            If hasCustomization("SELNOREXPONUMBER") Then
                sSQL = "select case when EstimateNumber is not null then EstimateNumber  + ' - ' + HeaderProjectName "
                sSQL = sSQL + " else HeaderProjectNumber + ' - ' + HeaderProjectName "
                sSQL = sSQL + " end as HeaderProject , * FROM vPurchaseOrderDetail v "
            Else
                sSQL = "SELECT HeaderProjectNumber + ' - ' + HeaderProjectName AS HeaderProject, u.Email AS EmailOrderedBy, * "
                sSQL = sSQL + " FROM vPurchaseOrderDetail v "
                sSQL = sSQL + " LEFT OUTER JOIN tUser u (nolock) on v.CreatedByKey = u.UserKey"
            End If
            If bAppliedVoucher = True Then
                sSQL = sSQL + " Where PurchaseOrderKey in ( " & psPurchaseOrderKeys & ") and LineClosed = 0 ORDER BY PurchaseOrderNumber, v.UserKey, LineNumber"
            Else
                sSQL = sSQL + " Where PurchaseOrderKey in ( " & psPurchaseOrderKeys & ") ORDER BY PurchaseOrderNumber, v.UserKey, LineNumber"
            End If
            cdo.RemoveParameters(False)

            dv = cdo.ExecuteDataView(CommandType.Text, sSQL)
            ' The loop walks the sanitized keys in request order, so output pages follow that
            ' order rather than the query's sort.
            saRows = psPurchaseOrderKeys.Split(","c)
            If cdo.Populated Then
                Dim psUserKey As String

                For i = 0 To saRows.Length - 1
                    ' Assigning RowFilter replaces the previous order's filter, including any
                    ' UserKey clause added for it.
                    dv.RowFilter = "PurchaseOrderKey = " & saRows(i)
                    If Not IsNothing(dv.Item(0)) Then
                        ' reportName is overwritten on each pass, so it ends as the last order's
                        ' number, with "+" turned into "_".
                        reportName = dv.Item(0)("PurchaseOrderNumber").Trim().Replace("+", "_")
                    End If

                    'if the report was run for a user from email v2, 
                    'only show that user's voucher(s)
                    If restrictUserKey.Length > 0 Then
                        ' Single quotes are doubled inside the filter literal, so O'Neil becomes
                        ' 'O''Neil'.
                        Me.AppendFilter(dv, "UserKey = '" & restrictUserKey.Replace("'", "''") & "'")
                    Else
                        ' Without a restricting user, the first row's UserKey is used, so each
                        ' order prints the lines of a single user.
                        psUserKey = OverrideNull(dv.Item(0)("UserKey"), "")
                        If psUserKey.Length > 0 Then
                            AppendFilter(dv, "UserKey = '" & psUserKey.Replace("'", "''") & "'")
                        End If
                    End If

                    ' Orders the filtered rows by user and then line number for the detail report.
                    dv.Sort = "UserKey, LineNumber"

                    cdo.RemoveParameters(False)
                    ' The procedure's rows are only counted; any row at all marks the order as
                    ' having an applied voucher.
                    cdo.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, OverrideBlank(saRows(i), 0, ""), 0, 0)
                    dt = cdo.ExecuteDataTable(CommandType.StoredProcedure, "sptPurchaseOrderGetVoucherList")
                    If dt.Rows.Count > 0 Then
                        bHasAppliedVoucher = True
                    End If

                    ' Currency, logo and footer placement are read from the first filtered row, so
                    ' they can differ from order to order.
                    foreignID = OverrideNull(dv.Item(0)("CurrencyID"), "")
                    logoName = OverrideNull(dv.Item(0)("ReportLogo"), "")
                    If OverrideNull(dv.Item(0)("BelowSignature"), 0) = 1 Then
                        bBelowSig = True
                    Else
                        bBelowSig = False
                    End If

                    ' Each order gets a fresh report bound to the filtered view; runOnly renders
                    ' it, and its pages are appended to rpt, which is exported once after the
                    ' loop.
                    rptDetails = New rptPurchaseOrder
                    rptDetails.DataSource = dv
                    rptDetails.culture = culture
                    rptDetails.UnitCostDecimalPlaces = iUnit
                    rptDetails.QtyDecimalPlaces = iQty
                    rptDetails.PrintClient = iClient
                    rptDetails.PrintDivision = iDivision
                    rptDetails.PrintClientProjectNumber = iProjNum
                    rptDetails.msForeignCurrencyID = foreignID
                    rptDetails.poFooterBelowSignature = bBelowSig
                    rptDetails.msGLCompanyLogo = logoName
                    rptDetails.showTask = hasCustomization("Phoenix")
                    rptDetails.mbHasAppliedVoucher = bHasAppliedVoucher
                    rptDetails.miPOHideVendorPaymentDetails = bHideVendorPaymentDetails
                    rptDetails.miPOHideApprovedBy = bHideApprovedBy
                    rptDetails.showOrderedByEmail = bClientEmail

                    rptDetails.restrictUserKey = restrictUserKey

                    ' Either a foreign currency ID or bIsUK is enough to strip currency formats.
                    If foreignID.Length > 0 Or bIsUK = True Then
                        rptDetails.mbRemoveCurrencyFormats = True
                    End If

                    rptDetails.isWJApp = OverrideBlank(parms("isWJApp"), False, "")
                    runOnly(rptDetails)
                    rpt.Document.Pages.AddRange(rptDetails.Document.Pages)
                Next i

                'update PO_Printed flag in case. If flag is set to zero then 
                'It will print unnecessary purchase order while totting Paging 
                sSQL = "Update tPurchaseOrder Set Printed = 1 Where Status = 4 and PurchaseOrderKey in ( " & psPurchaseOrderKeys & ")"
                ' Only orders among the selected keys that have Status 4 are flagged.
                cdo.ExecNonQuery(CommandType.Text, sSQL, True)
            Else
                appendError("No Data Found", "row", "", "")
            End If
            ' Any recorded error, such as no rows found, skips the export of the combined
            ' document.
            If Not errorsExist Then
                exportOnly()
            End If
            
            Me.setEndTime()
            Return response

        End Function

        ''' <summary>
        ''' PT: 16666 - Use the data view filter to limit the view
        ''' to print just one voucher at a time.  I couldn't get the restrict 
        ''' to one voucher to work through the query, maybe because the restrictions
        ''' need to happen on the other data sources.
        ''' </summary>
        Private Sub AppendFilter(ByRef dv As DataView, ByVal AndFilter As String)

            ' For example, an existing "PurchaseOrderKey = 5 AND UserKey = 'a'" with the new
            ' clause "UserKey = 'b'" becomes "PurchaseOrderKey = 5 AND UserKey = 'b'".
            Dim lalFilters As New ArrayList
            Dim lalResultFilters As New ArrayList
            Dim lsFilter, lsResultFilter As String
            Dim i As Integer

            lsFilter = dv.RowFilter
            ' Splitting stops when " AND " is absent or sits at index 0; the remainder is kept as
            ' the last clause.
            i = lsFilter.IndexOf(" AND ")

            'build an array list of the existing filter
            Do While i > 0
                lalFilters.Add(lsFilter.Substring(0, i))
                lsFilter = lsFilter.Substring(i + 5)
                i = lsFilter.IndexOf(" AND ")
            Loop
            'add the last one
            lalFilters.Add(lsFilter)

            'copy the existing filter to the results, dropping the 
            'one that matches the new and filter.  Move will make this not work.
            For Each lsFilter In lalFilters
                ' Clauses are matched on the text before the first "=", trimmed and lowercased, so
                ' a clause on the same column is replaced rather than added twice.
                If lsFilter.Split("=")(0).Trim.ToLower <> AndFilter.Split("=")(0).Trim.ToLower Then
                    lalResultFilters.Add(lsFilter)
                End If
            Next
            lalResultFilters.Add(AndFilter)

            ' An empty starting filter yields one empty clause, which adds no " AND ", so the
            ' result is just the new clause.
            lsFilter = ""
            For Each lsResultFilter In lalResultFilters
                If lsFilter.Length > 0 Then
                    lsFilter = lsFilter & " AND "
                End If
                lsFilter = lsFilter & lsResultFilter
            Next
            dv.RowFilter = lsFilter

        End Sub

        ''' <summary>
        ''' Keeps the trimmed items that parse as Long, joined by commas in invariant culture; "0"
        ''' stays "0", and Nothing or no valid items give "".
        ''' </summary>
        Private Shared Function SanitizeKeyList(ByVal keys As String) As String
            If keys Is Nothing Then Return ""
            Dim keyList As New List(Of String)
            Dim key As Long
            For Each item As String In keys.Split(","c)
                If Long.TryParse(item.Trim(), key) Then
                    keyList.Add(key.ToString(Globalization.CultureInfo.InvariantCulture))
                End If
            Next
            Return String.Join(",", keyList)
        End Function
    End Class
End Namespace
