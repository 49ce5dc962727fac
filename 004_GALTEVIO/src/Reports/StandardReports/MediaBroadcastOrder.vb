' Builds one broadcast-order report covering several purchase orders. It reads the comma-separated
' order keys and print options from the request, loads company preferences, and fetches the detail
' rows for all orders in a single query into one shared DataView. For each requested key, a row
' filter narrows that view to one order and one user; a separate rptBroadcastOrder is run over it,
' and its pages are appended to the section report in Me.rpt. Orders with status 4 are then marked
' printed, and the result is exported unless an error was recorded.
Imports GALTEVIO.Reports.Framework
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine

Namespace Reports.StandardReports
    Public Class MediaBroadcastOrder
        Inherits StandardReportBase


        Public Overrides Function run(request As ASObject) As ASObject
            Dim aspxCaller As Boolean = u.OverrideBlank(request("aspxCaller"), False, "")
            Dim isEmailV2 As Boolean = u.OverrideBlank(request("EmailV2"), False, "")
            Dim rpt As rptBroadcastOrder
            Dim sSQL As String

            Dim plPurchaseOrderKeys As String()
            Dim pdvData As DataView

            Dim showOnlyOpenPOs As Boolean

            Dim prData As DataRow
            Dim bBelowSign As Boolean = False
            Dim ForeignCurrencyID As String = "" 'WOOD:218 New variable for VendorCurrency
            Dim RemoveCurrencyFormats As Boolean = False
            Dim iBCHideApprovedBy As Integer = 0
            Dim iBCHideAcceptedBy As Integer = 0
            Dim iIOShowVendorInvoices As Integer = 0
            Dim HasAppliedVoucher As Boolean = False
            Dim notificationUserKey As Long
            Dim purchaseOrderKeys As String
            Dim notificationUserKeyList As String

            ' When initReport returns False the method returns response at once and nothing below
            ' runs.
            If initReport(request, aspxCaller, isEmailV2) = False Then
                Return response
            Else

                reportName = "BroadcastOrder"
                Me.rpt = New GrapeCity.ActiveReports.SectionReport


                ' Raw, unvalidated key texts. They drive the voucher lookups and the per-order
                ' loop; an empty parameter still yields one empty element.
                plPurchaseOrderKeys = u.OverrideBlank(parms("PurchaseOrderKeys"), "").Split(",")
                purchaseOrderKeys = u.OverrideBlank(parms("PurchaseOrderKeys"), "0") 'WOOD-1030 Declared new variable to hold PurchaseOrderKeys

                ' Only integer keys go into SQL text: "12, x,7" becomes "12,7". If no key parses,
                ' the list becomes "0", so the IN clause is still well formed.
                Dim safeKeys As New List(Of String)
                For Each keyText As String In purchaseOrderKeys.Split(","c)
                    Dim keyValue As Integer
                    If Integer.TryParse(keyText.Trim(), keyValue) Then safeKeys.Add(keyValue.ToString())
                Next
                purchaseOrderKeys = If(safeKeys.Count > 0, String.Join(",", safeKeys), "0")

                Dim PrintDecimals As Integer = 2
                Dim QtyDecimals As Integer = 2
                Dim bHideReceivedColumns As Boolean = False
                notificationUserKey = u.OverrideBlank(parms("NotificationUserKey"), 0L, "")
                notificationUserKeyList = ""
                'WOOD-508
                Dim DBSession As New DBSession
                'WOOD-509
                DBSession.Load("user", userKey, False)
                '601 - One or all Open PO
                If u.OverrideBlank(parms("PrintOption"), 1L, "") = 2 Then
                    showOnlyOpenPOs = True
                Else
                    showOnlyOpenPOs = False
                End If
                ' Only whether this raw text is empty is checked below. The text itself is handed
                ' to each report as restrictUserKey.
                notificationUserKeyList = u.OverrideBlank(parms("NotificationUserKey"), "")
                prData = f.GetPreferenceRow(DBSession.CompanyKey)
                If Not IsNothing(prData) Then
                    PrintDecimals = u.OverrideNull(prData("POUnitCostDecimalPlaces"), 2L)
                    QtyDecimals = u.OverrideNull(prData("POQtyDecimalPlaces"), 2L)
                    iBCHideApprovedBy = u.OverrideNull(prData("BCHideApprovedBy"), 0L)
                    iBCHideAcceptedBy = u.OverrideNull(prData("BCHideAcceptedBy"), 0L)
                    iIOShowVendorInvoices = u.OverrideNull(prData("BCShowVendorInvoices"), 0L)
                End If
                sSQL = "Select isnull(ShowCurrencySymbols, 1) as ShowCurrencySymbols from tPreference (nolock) where CompanyKey = " & companyKey
                d.RemoveParameters(False)
                Dim ShowCurrencySymbols As Short = If(d.ExecScalar(CommandType.Text, sSQL), 1)
                ' Either condition turns currency formatting off for every report built below.
                If ShowCurrencySymbols = 0 Or MyBase.culture = 14337 Then
                    RemoveCurrencyFormats = True
                End If

                'WOOD-1030
                For Each psPurchaseOrderKey As String In plPurchaseOrderKeys
                    d.RemoveParameters(False)
                    d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, psPurchaseOrderKey, 0, 0)
                    dt = d.ExecuteDataTable(CommandType.StoredProcedure, "sptPurchaseOrderGetVoucherList")
                    If dt.Rows.Count > 0 Then
                        HasAppliedVoucher = True
                    End If
                Next
                'WOOD-1030 END
                sSQL = "SELECT * FROM vPurchaseOrderDetail WHERE PurchaseOrderKey IN (" + purchaseOrderKeys + ")" &
                            IIf(showOnlyOpenPOs, " AND LineClosed = 0", "") &
                            IIf(notificationUserKey > 0, " AND UserKey = " + notificationUserKey.ToString(), "") &
                            " ORDER BY PurchaseOrderNumber, UserKey, DetailOrderDate, LineNumber, AdjustmentNumber"

                d.RemoveParameters(False)
                pdvData = d.ExecuteDataView(CommandType.Text, sSQL)

                'report suffix.
                If pdvData.Count > 0 AndAlso Not IsNothing(pdvData(0)) Then
                    ' The first sorted row names the output, with "+" replaced, so "PO+12 "
                    ' becomes "PO_12".
                    reportName = pdvData(0)("PurchaseOrderNumber").Trim.Replace("+", "_")
                End If

                ' Split always returns at least one element, so in practice this branch depends on
                ' d.Populated.
                If d.Populated And plPurchaseOrderKeys.Length > 0 Then
                    For i = 0 To plPurchaseOrderKeys.Length - 1

                        Dim filterPurchaseOrderKey As Integer = 0
                        ' A key that does not parse leaves 0 in the filter.
                        Integer.TryParse(plPurchaseOrderKeys(i).Trim(), filterPurchaseOrderKey)
                        pdvData.RowFilter = "PurchaseOrderKey = " & filterPurchaseOrderKey.ToString()

                        'only return by notificationKey
                        If notificationUserKeyList.Length > 0 Then
                            AppendFilter(pdvData, "UserKey = " & notificationUserKey.ToString())
                        Else
                            Dim notificationUserKeys As String = u.OverrideNull(pdvData(0)("UserKey"), "")
                            If notificationUserKeys.Length > 0 Then
                                AppendFilter(pdvData, "UserKey = '" & notificationUserKeys & "'")
                            End If
                        End If

                        ' Table.Rows(0) bypasses the RowFilter, so the logo and currency come from
                        ' the first row of the whole result, not from this order.
                        Dim ReportLogoPath As String = u.OverrideBlank(pdvData.Table.Rows(0)("ReportLogo"))

                        'WOOD:218 Currency Code New Variable to hold Currency from dataview
                        ForeignCurrencyID = pdvData.Table.Rows(0)("CurrencyID").ToString

                        ' Read through the filtered view, so the value comes from this order's
                        ' first row.
                        If u.OverrideNull(pdvData(0)("BelowSignature"), 0L) = 1 Then
                            bBelowSign = True
                        Else
                            bBelowSign = False
                        End If


                        ' A fresh report per order, so flags set in an earlier iteration do not
                        ' carry over.
                        rpt = New rptBroadcastOrder

                        rpt.msGLCompanyLogo = ReportLogoPath
                        If Len(DBSession.LangS("Client")) > 0 Then
                            rpt.lblClientName.Text = DBSession.LangS("Client")
                        End If

                        rpt.poFooterBelowSignature = bBelowSign

                        rpt.DataSource = pdvData

                        rpt.UnitCostDecimalPlaces = PrintDecimals

                        rpt.restrictUserKey = notificationUserKeyList

                        'WOOD:218 Pass Currency Code to report
                        rpt.msForeignCurrencyID = ForeignCurrencyID
                        rpt.miBCHideApprovedBy = iBCHideApprovedBy
                        rpt.miBCHideAcceptedBy = iBCHideAcceptedBy
                        rpt.mbHasAppliedVoucher = HasAppliedVoucher
                        'WOOD:253 'WOOD:218 Added check for ForeignCurrencyID variable
                        rpt.miIOShowVendorInvoices = iIOShowVendorInvoices
                        ' Any non-empty currency ID also disables currency formats for that order.
                        If (ForeignCurrencyID.Length > 0) Or RemoveCurrencyFormats Then
                            rpt.mbRemoveCurrencyFormats = True
                        End If
                        runOnly(rpt)

                        ' Pages accumulate in the order the keys were given.
                        Me.rpt.Document.Pages.AddRange(rpt.Document.Pages)

                    Next i

                    'WOOD-1657 TO FIX CRASH ON FRONT END ONLY FOR Deadlock
                    sSQL = "Update tPurchaseOrder Set Printed = 1 Where Status = 4 and PurchaseOrderKey in (" & purchaseOrderKeys & ")"
                    d.ExecNonQuery(CommandType.Text, sSQL, True)
                    'WOOD-1657 TO FIX CRASH END ONLY FOR Deadlock

                Else
                    appendError("No Data Found", "row", "", "")
                End If

                'Export Broadcasts if not in error
                If Not errorsExist Then
                    exportOnly()
                End If

                setEndTime()

                Return response
            End If

        End Function

        ''' <summary>
        ''' Rebuilds the view's RowFilter as AND-joined conditions. Any existing condition on the
        ''' same column as AndFilter is dropped, and AndFilter is added last.
        ''' </summary>
        Private Sub AppendFilter(ByRef dv As DataView, ByVal AndFilter As String)

            'this extracts all conditions of the existing filter
            'so duplicates can be checked.

            Dim existingAndFilters As New ArrayList
            Dim addedFilters As New ArrayList
            Dim remainingFilter As String = dv.RowFilter
            Dim andPosition As Integer = remainingFilter.IndexOf(" AND ")

            ' Because the test is > 0, an " AND " at position 0 is not split.
            While andPosition > 0
                existingAndFilters.Add(remainingFilter.Substring(0, andPosition))
                remainingFilter = remainingFilter.Substring(andPosition + 5)
                andPosition = remainingFilter.IndexOf(" AND ")
            End While
            existingAndFilters.Add(remainingFilter)

            'now loop through the filters and only add to added filters if
            'what comes before the = sign is not the same.
            For Each filter As String In existingAndFilters
                ' Columns are compared by the text before "=", trimmed and lowercased. Given
                ' "PurchaseOrderKey = 5 AND UserKey = 3" and "UserKey = 7", only the first
                ' condition is kept.
                If filter.Split("=")(0).Trim.ToLower <> AndFilter.Split("=")(0).Trim.ToLower Then
                    addedFilters.Add(filter)
                End If
            Next filter

            'put the new filter at the end
            addedFilters.Add(AndFilter)

            'now rebuild the filter.
            remainingFilter = ""
            ' An empty starting filter contributes an empty piece that adds no " AND ", so the
            ' result is just AndFilter, e.g. "UserKey = 7".
            For Each filter As String In addedFilters
                If remainingFilter.Length > 0 Then remainingFilter &= " AND "
                remainingFilter &= filter
            Next

            dv.RowFilter = remainingFilter

        End Sub

    End Class
End Namespace
