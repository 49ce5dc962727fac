' Lays out the invoice body's footer when it formats by stacking totals, tax, payment and
' billing-summary rows from a running vertical position. InvoiceFooter_Format first calls
' GetOtherTaxes, which loads, filters and counts the other-tax rows into mdvOtherTaxes. It then
' calls GetTaxStatus, which turns that count and the two sales tax amounts into the miShow flags,
' so the two calls must stay in this order. Each row is named by a string that SetTop and
' SetVisibility map to its label and value controls. FormatBillingSummary then adds project
' billing figures below the footer comment.
Option Strict Off
Option Explicit On

Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document.Section
Imports GrapeCity.ActiveReports.SectionReportModel
Imports Wj.Common
Imports GALTEVIO.Framework

Namespace Reports.StandardReports
Partial Public Class rptInvoiceBody
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    ''' <summary>
    ''' Every conditional row is hidden first and only the rows picked below are shown again. dTop
    ''' starts at 0.1, and each shown row is placed at dTop and then advances it by its own height,
    ''' so hidden rows leave no gaps.
    ''' </summary>
    Private Sub InvoiceFooter_Format(sender As Object, e As EventArgs) Handles InvoiceFooter.Format
        mbChangeHeader = True

        Dim dTop As Double = 0.1

        GetOtherTaxes()
        GetTaxStatus()

        SetVisibility("BilledAmount", False)
        SetVisibility("SalesTaxAmount", False)
        SetVisibility("SalesTaxSubtotal", False)
        SetVisibility("SalesTaxAmount2", False)
        SetVisibility("SalesTaxSubtotal2", False)
        Me.srOtherTaxes.Visible = False
        SetVisibility("InvoiceTotal", False)

        'Get Invoice Total
        Dim dTotal As Double = OverrideNull(Me.txtBilledAmount.Value, 0, 2)

        ' With no tax flagged and zero taxes not requested, the subtotal row is skipped and the
        ' invoice total sits alone at the top.
        If miShowSalesTax1 = 0 And miShowSalesTax2 = 0 And miShowOtherTaxes = 0 And miShowZeroTaxes = 0 Then
            SetTop("InvoiceTotal", dTop)
            dTop = dTop + Me.txtInvoiceTotal.Height
            SetVisibility("InvoiceTotal", True)
        Else
            SetTop("BilledAmount", dTop)
            dTop = dTop + Me.txtBilledAmount.Height
            SetVisibility("BilledAmount", True)

            ' This case is reached when zero taxes are requested but nothing was flagged, for
            ' instance when no sales tax key is set and no other-tax rows remain. The first sales
            ' tax row and the total are shown.
            If miShowSalesTax1 = 0 And miShowSalesTax2 = 0 And miShowOtherTaxes = 0 And miShowZeroTaxes = 1 Then
                SetVisibility("SalesTaxAmount", True)
                SetTop("SalesTaxAmount", dTop)
                dTop = dTop + Me.txtSalesTaxAmount1.Height
                SetVisibility("InvoiceTotal", True)
                SetTop("InvoiceTotal", dTop)
                dTop = dTop + Me.txtInvoiceTotal.Height
            End If

            ' After each tax block, a running "Total with" subtotal row is added only when a later
            ' tax block follows it. Otherwise the invoice total is placed directly after it, so
            ' the total always ends up after the last tax shown.
            If miShowSalesTax1 = 1 Or miShowSalesTax2 = 1 Or miShowOtherTaxes = 1 Then

                If miShowSalesTax1 = 1 Then
                    SetVisibility("SalesTaxAmount", True)
                    SetTop("SalesTaxAmount", dTop)
                    dTop = dTop + Me.txtSalesTaxAmount1.Height
                    If miShowSalesTax2 = 1 Or miShowOtherTaxes = 1 Then
                        SetVisibility("SalesTaxSubtotal", True)
                        SetTop("SalesTaxSubtotal", dTop)
                        dTop = dTop + Me.txtSalesTaxSubtotal.Height
                        ' dTotal keeps accumulating across the blocks. For example, billed 100.00
                        ' with tax 1 of 5.00 and tax 2 shown gives a first subtotal of 105.00,
                        ' labelled with tax 1's description.
                        dTotal = dTotal + OverrideNull(Me.txtSalesTaxAmount1.Value, 0, 2)
                        Me.txtSalesTaxSubtotal.Value = dTotal
                        Me.lblSalesTaxSubtotal.Text = localize("|35955|Total with |") & OverrideNull(Me.txtSalesTaxDescription1.Value, "")
                    Else
                        SetVisibility("InvoiceTotal", True)
                        SetTop("InvoiceTotal", dTop)
                        dTop = dTop + Me.txtInvoiceTotal.Height
                    End If
                End If

                If miShowSalesTax2 = 1 Then
                    SetVisibility("SalesTaxAmount2", True)
                    SetTop("SalesTaxAmount2", dTop)
                    dTop = dTop + Me.txtSalesTaxAmount2.Height
                    If miShowOtherTaxes = 1 Then
                        SetVisibility("SalesTaxSubtotal2", True)
                        SetTop("SalesTaxSubtotal2", dTop)
                        dTop = dTop + Me.txtSalesTaxSubtotal2.Height
                        ' Continuing the example, a tax 2 of 3.00 followed by other taxes gives a
                        ' second subtotal of 108.00, which includes both sales taxes.
                        dTotal = dTotal + OverrideNull(Me.txtSalesTaxAmount2.Value, 0, 2)
                        Me.txtSalesTaxSubtotal2.Value = dTotal
                        Me.lblSalesTaxSubtotal2.Text = localize("|35955|Total with |") & OverrideNull(Me.txtSalesTaxDescription2.Value, "")
                    Else
                        SetVisibility("InvoiceTotal", True)
                        SetTop("InvoiceTotal", dTop)
                        dTop = dTop + Me.txtInvoiceTotal.Height
                    End If
                End If

                If miShowOtherTaxes = 1 Then
                    ' The other taxes print through a subreport bound to the view that
                    ' GetOtherTaxes filtered and sorted. The currency-format flag is passed along
                    ' so its amounts match this report's formatting.
                    Dim rptTax As New rptInvoiceTax
                    rptTax.DataSource = mdvOtherTaxes
                    rptTax.mbRemoveCurrencyFormats = mbRemoveCurrencyFormats
                    Me.srOtherTaxes.Report = rptTax
                    Me.srOtherTaxes.Visible = True
                    Me.srOtherTaxes.Top = dTop
                    ' The next row starts below the subreport control's bottom edge plus a 0.04
                    ' gap.
                    dTop = Me.srOtherTaxes.Top + Me.srOtherTaxes.Height + 0.04
                    SetVisibility("InvoiceTotal", True)
                    SetTop("InvoiceTotal", dTop)
                    dTop = dTop + Me.txtInvoiceTotal.Height
                End If
            End If
        End If

        ' Amount due is the invoice total minus payments, advance billing and advance billing
        ' taxes, with nulls read as 0. For example, 108 - 50 - 8 - 0 = 50. This is computed even
        ' when the total row is hidden.
        Me.txtAmountDue.Value = OverrideNull(Me.txtInvoiceTotal.Value, 0, 2) - OverrideNull(Me.txtPaymentAmount.Value, 0, 2) - OverrideNull(Me.txtDiscountAmount.Value, 0, 2) - OverrideNull(Me.txtDiscountAmountTaxes.Value, 0, 2)

        ' Handle hide zero receipts
        If Me.miHideZeroReceipts = 1 Then
            ' With hide-zero receipts on, the payment, advance billing and advance billing tax
            ' rows are each shown and stacked only when their amount is non-zero.
            If OverrideNull(Me.txtPaymentAmount.Value, 0, 2) = 0.0# Then
                SetVisibility("AppliedPayment", False)
            Else
                SetVisibility("AppliedPayment", True)
                SetTop("AppliedPayment", dTop)
                dTop = dTop + Me.txtPaymentAmount.Height
            End If
            If OverrideNull(Me.txtDiscountAmount.Value, 0, 2) = 0.0# Then
                SetVisibility("AdvBilling", False)
            Else
                SetVisibility("AdvBilling", True)
                SetTop("AdvBilling", dTop)
                dTop = dTop + Me.txtDiscountAmount.Height
            End If

            If OverrideNull(Me.txtDiscountAmountTaxes.Value, 0, 2) = 0.0# Then
                SetVisibility("AdvBillingTaxes", False)
            Else
                SetVisibility("AdvBillingTaxes", True)
                SetTop("AdvBillingTaxes", dTop)
                dTop = dTop + Me.txtDiscountAmountTaxes.Height
            End If

            ' Amount due is hidden only when it, the advance billing and the payment are all zero.
            ' The advance billing tax amount is not part of this test.
            If Me.txtAmountDue.Value = 0 And OverrideNull(Me.txtDiscountAmount.Value, 0, 2) = 0.0# And OverrideNull(Me.txtPaymentAmount.Value, 0, 2) = 0.0# Then
                SetVisibility("AmountDue", False)
            Else
                SetVisibility("AmountDue", True)
                SetTop("AmountDue", dTop)
                dTop = dTop + Me.txtAmountDue.Height
            End If
        Else
            ' Without hide-zero receipts, the payment and advance billing rows always show, even
            ' at zero. The advance billing tax row is still hidden when zero, and amount due
            ' always shows.
            SetVisibility("AppliedPayment", True)
            SetTop("AppliedPayment", dTop)
            dTop = dTop + Me.txtPaymentAmount.Height
            SetVisibility("AdvBilling", True)
            SetTop("AdvBilling", dTop)
            dTop = dTop + Me.txtDiscountAmount.Height

            If OverrideNull(Me.txtDiscountAmountTaxes.Value, 0, 2) = 0.0# Then
                SetVisibility("AdvBillingTaxes", False)
            Else
                SetVisibility("AdvBillingTaxes", True)
                SetTop("AdvBillingTaxes", dTop)
                dTop = dTop + Me.txtDiscountAmountTaxes.Height
            End If

            SetVisibility("AmountDue", True)
            SetTop("AmountDue", dTop)
            dTop = dTop + Me.txtAmountDue.Height
        End If

        ' The footer comment always follows the last row, and the position after it is where the
        ' billing summary begins.
        Me.txtFooterComment.Top = dTop
        Me.txtFooterComment.Text = msFooterMessage
        Me.txtFooterComment.Visible = True
        dTop = dTop + Me.txtFooterComment.Height

        FormatBillingSummary(dTop)

        ' The foreign currency code is appended only to labels that are currently visible, so it
        ' must run after all visibility decisions above.
        If msForeignCurrencyID.Length > 0 Then
            If Me.lblAmountDue.Visible Then
                lblAmountDue.Text += " (" & msForeignCurrencyID & ")"
            End If
            If Me.lblInvoiceTotal.Visible Then
                lblInvoiceTotal.Text += " (" & msForeignCurrencyID & ")"
            End If
        End If

    End Sub

    ''' <summary>
    ''' Shows prior-invoice and billed-to-date rows, plus estimate rows, only when the summary
    ''' option is on and the stored procedure returns a project key above 0. dTop is passed ByVal,
    ''' so its advances here are not seen by the caller.
    ''' </summary>
    Private Sub FormatBillingSummary(ByVal dTop As Double)
        Dim drRow As DataRow
        Dim lProjectKey As Long
        Dim dTotalEstimate As Double
        Dim dPriorInvoices As Double
        Dim dBilledToDate As Double
        Dim dToBill As Double
        Dim bBilling As Boolean

        bBilling = False

        If (miShowBillingSummary = 1) Then

            ' Parameters are cleared first because d is shared with GetOtherTaxes and may still
            ' hold that call's parameters.
            d.RemoveParameters(False)
            d.AddParameter("@InvoiceKey", mlInvoiceKey, 0, 0)
            drRow = d.ExecuteDataRow("sptInvoiceGetBillingSummary")

            ' When no row comes back, bBilling stays False and all eight summary controls are
            ' hidden. Null columns are read as 0, so a null project key also hides the summary.
            If d.Populated Then
                lProjectKey = OverrideNull(drRow.Item("ProjectKey"), 0)
                dTotalEstimate = OverrideNull(drRow.Item("TotalEstimate"), 0, 2)
                dPriorInvoices = OverrideNull(drRow.Item("PriorInvoices"), 0, 2)
                dBilledToDate = OverrideNull(drRow.Item("BilledToDate"), 0, 2)
                dToBill = OverrideNull(drRow.Item("ToBill"), 0, 2)

                If (lProjectKey > 0) Then
                    bBilling = True
                End If

            End If

        End If

        If bBilling Then
            Me.lblPriorInvoices.Visible = True
            Me.txtPriorInvoices.Visible = True
            Me.lblPriorInvoices.Top = dTop
            Me.txtPriorInvoices.Top = dTop
            dTop = dTop + Me.lblPriorInvoices.Height

            Me.lblBilledToDate.Visible = True
            Me.txtBilledToDate.Visible = True
            Me.lblBilledToDate.Top = dTop
            Me.txtBilledToDate.Top = dTop
            dTop = dTop + Me.lblBilledToDate.Height

            ' The estimate and to-bill rows appear only for a positive estimate. For example, an
            ' estimate of 0 shows just prior invoices and billed to date.
            If (dTotalEstimate > 0) Then
                Me.lblTotalEstimate.Visible = True
                Me.txtTotalEstimate.Visible = True
                Me.lblTotalEstimate.Top = dTop
                Me.txtTotalEstimate.Top = dTop
                dTop = dTop + Me.lblTotalEstimate.Height

                Me.lblToBill.Visible = True
                Me.txtToBill.Visible = True
                Me.lblToBill.Top = dTop
                Me.txtToBill.Top = dTop
                dTop = dTop + Me.lblToBill.Height

            Else
                Me.lblTotalEstimate.Visible = False
                Me.txtTotalEstimate.Visible = False
                Me.lblToBill.Visible = False
                Me.txtToBill.Visible = False

            End If

            ' All four values are assigned whether or not their rows are visible.
            Me.txtPriorInvoices.Value = dPriorInvoices
            Me.txtBilledToDate.Value = dBilledToDate
            Me.txtTotalEstimate.Value = dTotalEstimate
            Me.txtToBill.Value = dToBill

        Else
            Me.lblPriorInvoices.Visible = False
            Me.txtPriorInvoices.Visible = False
            Me.lblBilledToDate.Visible = False
            Me.txtBilledToDate.Visible = False
            Me.lblTotalEstimate.Visible = False
            Me.txtTotalEstimate.Visible = False
            Me.lblToBill.Visible = False
            Me.txtToBill.Visible = False

        End If

    End Sub

    ''' <summary>
    ''' The label is raised 0.02 above its value box for the subtotal and total rows. The other rows
    ''' align label and value at the same top. A name not listed here does nothing, so it must match
    ''' the strings used in SetVisibility.
    ''' </summary>
    Private Sub SetTop(ByVal sCtrl As String, ByVal dTop As Double)
        Select Case sCtrl
            Case "BilledAmount"
                Me.lblInvoiceSubtotal.Top = dTop - 0.02
                Me.txtBilledAmount.Top = dTop
            Case "SalesTaxAmount"
                Me.txtSalesTaxDescription1.Top = dTop
                Me.txtSalesTaxAmount1.Top = dTop
            Case "SalesTaxSubtotal"
                Me.lblSalesTaxSubtotal.Top = dTop - 0.02
                Me.txtSalesTaxSubtotal.Top = dTop
            Case "SalesTaxAmount2"
                Me.txtSalesTaxDescription2.Top = dTop
                Me.txtSalesTaxAmount2.Top = dTop
            Case "SalesTaxSubtotal2"
                Me.lblSalesTaxSubtotal2.Top = dTop - 0.02
                Me.txtSalesTaxSubtotal2.Top = dTop
            Case "InvoiceTotal"
                Me.lblInvoiceTotal.Top = dTop - 0.02
                Me.txtInvoiceTotal.Top = dTop
            Case "AppliedPayment"
                Me.lblAppliedPayments.Top = dTop
                Me.txtPaymentAmount.Top = dTop
            Case "AdvBilling"
                Me.lblAdvBilling.Top = dTop
                Me.txtDiscountAmount.Top = dTop
            Case "AdvBillingTaxes"
                Me.lblAdvBillingTaxes.Top = dTop
                Me.txtDiscountAmountTaxes.Top = dTop
            Case "AmountDue"
                Me.lblAmountDue.Top = dTop
                Me.txtAmountDue.Top = dTop
        End Select
    End Sub

    ''' <summary>
    ''' Uses the same row names as SetTop, and both must be extended together when a row is added.
    ''' An unknown name leaves every control unchanged.
    ''' </summary>
    Private Sub SetVisibility(ByVal sCtrl As String, ByVal bVisible As Boolean)
        Select Case sCtrl
            Case "BilledAmount"
                Me.lblInvoiceSubtotal.Visible = bVisible
                Me.txtBilledAmount.Visible = bVisible
            Case "SalesTaxAmount"
                Me.txtSalesTaxDescription1.Visible = bVisible
                Me.txtSalesTaxAmount1.Visible = bVisible
            Case "SalesTaxSubtotal"
                Me.lblSalesTaxSubtotal.Visible = bVisible
                Me.txtSalesTaxSubtotal.Visible = bVisible
            Case "SalesTaxAmount2"
                Me.txtSalesTaxDescription2.Visible = bVisible
                Me.txtSalesTaxAmount2.Visible = bVisible
            Case "SalesTaxSubtotal2"
                Me.lblSalesTaxSubtotal2.Visible = bVisible
                Me.txtSalesTaxSubtotal2.Visible = bVisible
            Case "InvoiceTotal"
                Me.lblInvoiceTotal.Visible = bVisible
                Me.txtInvoiceTotal.Visible = bVisible
            Case "AppliedPayment"
                Me.lblAppliedPayments.Visible = bVisible
                Me.txtPaymentAmount.Visible = bVisible
            Case "AdvBilling"
                Me.lblAdvBilling.Visible = bVisible
                Me.txtDiscountAmount.Visible = bVisible
            Case "AdvBillingTaxes"
                Me.lblAdvBillingTaxes.Visible = bVisible
                Me.txtDiscountAmountTaxes.Visible = bVisible
            Case "AmountDue"
                Me.lblAmountDue.Visible = bVisible
                Me.txtAmountDue.Visible = bVisible
        End Select
    End Sub

    ''' <summary>
    ''' With a line invoice key set, taxes are queried for that invoice scaled by mdPercentageSplit.
    ''' Otherwise the main invoice is queried at 100 percent.
    ''' </summary>
    Private Sub GetOtherTaxes()
        d.RemoveParameters(False)
        If mlLineInvoiceKey > 0 Then
            d.AddParameter("@InvoiceKey", mlLineInvoiceKey, 0, 0)
            d.AddParameterDec("@Percentage", mdPercentageSplit)
        Else
            d.AddParameter("@InvoiceKey", mlInvoiceKey, 0, 0)
            d.AddParameterDec("@Percentage", 100)
        End If
        mdvOtherTaxes = d.ExecuteDataView("sptInvoiceLineTaxGetInvoiceList")

        ' When nothing is returned, miNumberOtherTaxes is not updated and the view keeps no filter
        ' or sort.
        If d.Populated Then
            ' Zero-amount taxes are filtered out unless zero taxes are requested. The count is
            ' read after the filter, so only rows that will print are counted.
            If miShowZeroTaxes = 0 Then mdvOtherTaxes.RowFilter = ("SalesTaxAmount <> 0")
            miNumberOtherTaxes = mdvOtherTaxes.Count
            mdvOtherTaxes.Sort = "SalesTaxName"
        End If

    End Sub

    ''' <summary>
    ''' A sales tax is flagged as shown when its key is above 0 and its amount is non-zero, or is
    ''' zero while zero taxes are requested. For example, key 7 with amount 0 and miShowZeroTaxes 0
    ''' is not shown. Flags are only ever set to 1 here, never cleared.
    ''' </summary>
    Private Sub GetTaxStatus()

        Dim dSalesTax1Amt As Double
        Dim dSalesTax2Amt As Double

        dSalesTax1Amt = OverrideNull(Me.txtSalesTaxAmount1.Value, 0, 2)
        dSalesTax2Amt = OverrideNull(Me.txtSalesTaxAmount2.Value, 0, 2)

        ' Set if Sales Tax #1 is Showing
        If mlSalesTaxKey > 0 And (dSalesTax1Amt <> 0 Or (dSalesTax1Amt = 0 And miShowZeroTaxes = 1)) Then
            miShowSalesTax1 = 1
        End If

        ' Set if Sales Tax #2 is Showing
        If mlSalesTax2Key > 0 And (dSalesTax2Amt <> 0 Or (dSalesTax2Amt = 0 And miShowZeroTaxes = 1)) Then
            miShowSalesTax2 = 1
        End If

        ' Set if Other Taxes are Showing
        If miNumberOtherTaxes > 0 Then
            miShowOtherTaxes = 1
        End If

    End Sub
End Class
End Namespace
