' Fills in the header, address, approval and footer-total areas of an estimate report from the
' current record's fields, and attaches any linked spec sheets below the estimate. At report
' start, ReportStart copies the fields into the class's shared state (keys, amounts, tax labels,
' display mode and expense settings). It then uses SalesTaxAmountZero and GetTaxDisplayStatus to
' choose how many tax rows the footer needs, and stacks the footer rows in order by passing a
' growing level number to SetTop. SetSingleTax picks which tax row fills the one tax slot, and
' GetTopForLevel turns a level into a vertical offset. When the footer formats,
' EstimateFooter_Format queries and binds the spec sheet subreport, using the EstimateKey saved at
' start.
Imports GrapeCity.ActiveReports.Document.Section
Imports System.Drawing.Printing
Imports GALTEVIO.Constants.User
Namespace Reports.StandardReports
    Partial Public Class rptEstimate
        Inherits GALTEVIO.Reports.Framework.ActiveReportBase

        ''' <summary>
        ''' Most of the later steps read state set earlier in this method, so the order matters. The
        ''' expense count and display mode must be settled before tax status is computed, and the
        ''' tax row levels must be set before the amounts and footer height.
        ''' </summary>
        Private Sub rptEstimate_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ReportStart
            addNumericControlEventHandlers(Me)
            Dim sAddress As String = ""
            Dim oFunctions As New GALTEVIO.Framework.Functions
            ' The key is converted without a default, and EstimateFooter_Format later uses it as
            ' the entity key for the spec sheet query.
            EstimateKey = CLng(Fields("EstimateKey").Value)
            mlProjectKey = m.OverrideNull(Fields("ProjectKey").Value, 0)
            mlCampaignKey = m.OverrideNull(Fields("CampaignKey").Value, 0)
            mlLeadKey = m.OverrideNull(Fields("LeadKey").Value, 0)
            mlTemplateProjectKey = m.OverrideNull(Fields("TemplateProjectKey").Value, 0)
            msForeignCurrencyID = m.OverrideNull(Fields("CurrencyID").Value, "")
            miCompareToOriginal = m.OverrideNull(Fields("CompareToOriginal").Value, 0)
            miEstType = m.OverrideNull(Fields("EstType").Value, 1)

            miEstDisplayMode = m.OverrideNull(Fields("EstType").Value, 1)
            ' A foreign currency ID turns on the remove-formats flag, so that
            ' removeCurrencyFormats runs near the end of this method.
            If mbRemoveCurrencyFormats Or msForeignCurrencyID.Length > 0 Then
                mbRemoveCurrencyFormats = True
            End If
            Dim sInternalApproverName As String = m.OverrideNull(Fields("InternalApproverName").Value, "")
            Dim sExternalApproverName As String = m.OverrideNull(Fields("ExternalApproverName").Value, "")
            Dim sInternalSignatureFont As String = m.OverrideNull(Fields("InternalSignatureFont").Value, "")
            Dim sExternalSignatureFont As String = m.OverrideNull(Fields("ExternalSignatureFont").Value, "")
            iInternalStatus = CInt(m.OverrideNull(Fields("InternalStatus").Value, 0))
            iExternalStatus = CInt(m.OverrideNull(Fields("ExternalStatus").Value, 0))
            ' Only a stored value of exactly 1 excludes the external approver.
            mbExcludeExternalApprover = m.OverrideNull(Fields("ExcludeExternalApprover").Value, 0) = 1

            GetExpenseOptions()
            txtEstimateName.Text = m.OverrideNull(Fields("EstimateName").Value, "")

            txtProjectNumber.Text = m.OverrideNull(Fields("ProjectNumber").Value, "")
            txtProjectShortName.Text = m.OverrideNull(Fields("ProjectName").Value, "")

            ' The estimate number is trimmed before " Rev: " and the revision are added, giving
            ' text such as "E-100 Rev: 2".
            txtRevision.Text = m.OverrideNull(Fields("EstimateNumber").Value, "").Trim + " Rev: " + m.OverrideNull(Fields("Revision").Value, "")
            mlEstimateTemplateKey = m.OverrideNull(Fields("EstimateTemplateKey").Value, 0)
            mdContingencyAmount = m.OverrideNull(Fields("ContingencyAmount").Value, 0, 2)
            mdLaborGross = m.OverrideNull(Fields("LaborGross").Value, 0, 2)
            mdExpenseGross = m.OverrideNull(Fields("ExpenseGross").Value, 0, 2)

            mdSalesTaxAmount = m.OverrideNull(Fields("SalesTaxAmount").Value, 0, 2)
            mdSalesTax2Amount = m.OverrideNull(Fields("SalesTax2Amount").Value, 0, 2)
            msTaxableLabel = m.OverrideNull(Fields("SalesTaxName").Value)
            msTaxable2Label = m.OverrideNull(Fields("SalesTax2Name").Value)
            mlSalesTaxKey = m.OverrideNull(Fields("SalesTaxKey").Value, 0)
            mlSalesTax2Key = m.OverrideNull(Fields("SalesTax2Key").Value, 0)
            mdTaxRate = m.OverrideNull(Fields("TaxRate").Value, 0, 2)
            txtClientProjectNumber.Text = m.OverrideNull(Fields("ClientProjectNumber").Value, "")

            ' With a template, the ten custom label/value pairs are filled after
            ' GetTemplateSettings has loaded the labels. Without one, NoTemplate runs and the
            ' company address block and logo are built instead.
            If mlEstimateTemplateKey > 0 Then
                GetTemplateSettings()
                lblCustom1.Text = msLabelUserDefined1
                txtCustom1.Text = m.OverrideNull(Fields("UserDefined1").Value)
                lblCustom2.Text = msLabelUserDefined2
                txtCustom2.Text = m.OverrideNull(Fields("UserDefined2").Value)
                lblCustom3.Text = msLabelUserDefined3
                txtCustom3.Text = m.OverrideNull(Fields("UserDefined3").Value)
                lblCustom4.Text = msLabelUserDefined4
                txtCustom4.Text = m.OverrideNull(Fields("UserDefined4").Value)
                lblCustom5.Text = msLabelUserDefined5
                txtCustom5.Text = m.OverrideNull(Fields("UserDefined5").Value)
                lblCustom6.Text = msLabelUserDefined6
                txtCustom6.Text = m.OverrideNull(Fields("UserDefined6").Value)
                lblCustom7.Text = msLabelUserDefined7
                txtCustom7.Text = m.OverrideNull(Fields("UserDefined7").Value)
                lblCustom8.Text = msLabelUserDefined8
                txtCustom8.Text = m.OverrideNull(Fields("UserDefined8").Value)
                lblCustom9.Text = msLabelUserDefined9
                txtCustom9.Text = m.OverrideNull(Fields("UserDefined9").Value)
                lblCustom10.Text = msLabelUserDefined10
                txtCustom10.Text = m.OverrideNull(Fields("UserDefined10").Value)
            Else
                NoTemplate()
                sAddress = ""
                ' The company name line is added only when hiding is off. A GLCompanyKey above
                ' zero uses GLCCompanyName in place of CompanyName.
                If miHideCompanyName = 0 Then
                    If m.OverrideNull(Fields("GLCompanyKey").Value, 0) > 0 Then
                        sAddress = m.OverrideNull(Fields("GLCCompanyName").Value, "") + vbNewLine
                    Else
                        sAddress = m.OverrideNull(Fields("CompanyName").Value, "") + vbNewLine
                    End If
                End If

                sAddress &= formatAddress(Fields("Address1").Value, Fields("Address2").Value, Fields("Address3").Value, Fields("City").Value, Fields("State").Value, Fields("PostalCode").Value, Fields("Country").Value)
                txtAddress.Text = sAddress.ToString.Trim
                setLogo(Image1, "")
            End If
            ' These overrides come after the template branch and after the display mode was first
            ' read from EstType, so EstType 6 always yields mode 6 and EstType 5 always yields
            ' mode 7.
            If miEstType = 6 Then miEstDisplayMode = 6
            If miEstType = 5 Then miEstDisplayMode = 7
            sAddress = ""
            ' The client name goes in only when it is non-empty and not hidden, and the contact
            ' name only when non-empty. Trim drops the trailing newline when the address part
            ' comes back empty.
            If Len(m.OverrideNull(Fields("ClientName").Value)) > 0 And miHideClientName = 0 Then
                sAddress = Fields("ClientName").Value & vbNewLine
            End If
            If Len(m.OverrideNull(Fields("PrimaryContactName").Value)) > 0 Then
                sAddress &= Fields("PrimaryContactName").Value & vbNewLine
            End If
            sAddress &= formatAddress(Fields("ClientAddress1").Value, Fields("ClientAddress2").Value, Fields("ClientAddress3").Value, Fields("ClientCity").Value, Fields("ClientState").Value, Fields("ClientPostalCode").Value, Fields("ClientCountry").Value)
            txtBillingAddress.Text = sAddress.ToString.Trim
            ' The estimate total is task labor plus task expense, so 1000 labor and 250 expense
            ' give 1250. The labor-only figure is kept apart.
            mdEstimateTotal = m.OverrideNull(Fields("TaskLabor").Value, 0, 2) + m.OverrideNull(Fields("TaskExpense").Value, 0, 2)
            mdEstimateTotalLabor = m.OverrideNull(Fields("TaskLabor").Value, 0, 2)
            msEstimateDescription = m.OverrideNull(Fields("EstDescription").Value)

            ' The description label reads as a project when a project key exists, otherwise as a
            ' campaign. If neither key is set, the label keeps the text it already has.
            If mbShowProjectDescription Then
                txtProjectDescription.Value = Fields("Description").Value
                If mlProjectKey > 0 Then
                    lblProjectDesc.Text = localize("|34088|Project Description:|")
                ElseIf mlCampaignKey > 0 Then
                    lblProjectDesc.Text = localize("|35866|Campaign Description:|")
                End If
            Else
                lblProjectDesc.Text = ""
            End If

            ' A campaign estimate with no project renames the name and number labels.
            If mlProjectKey = 0 And mlCampaignKey > 0 Then
                lblProjectName.Text = localize("|35867|Campaign Name:|")
                lblProjectNumber.Text = localize("|35868|Campaign Number:|")
            End If

            mdEstimateTaskExpense1 = m.OverrideNull(Fields("TaskExpense1").Value, 0, 2)
            mdEstimateTaskExpense2 = m.OverrideNull(Fields("TaskExpense2").Value, 0, 2)
            mdEstimateTaskExpense3 = m.OverrideNull(Fields("TaskExpense3").Value, 0, 2)
            mdEstimateTaskExpense4 = m.OverrideNull(Fields("TaskExpense4").Value, 0, 2)
            mdEstimateTaskExpense5 = m.OverrideNull(Fields("TaskExpense5").Value, 0, 2)
            mdEstimateTaskExpense6 = m.OverrideNull(Fields("TaskExpense6").Value, 0, 2)
            mlExpenseCount = m.OverrideNull(Fields("ExpenseCount").Value, 0)

            'Make Original Estimate look neat and not show "Total Expenses" on right side twice:

            If miCompareToOriginal = 1 Or miEstDisplayMode = 8 Then
                mlExpenseCount = 0
            End If

            'If no expense
            If mlExpenseCount = 0 Then
                miNumExpenses = 1
                miEstBreakoutExpenses = 0
            Else
                ' Modes 2 and 3 force breakout on. Mode 5 turns it on only when more than one
                ' expense column is configured.
                If miEstDisplayMode = 2 Or miEstDisplayMode = 3 Then
                    miEstBreakoutExpenses = 1 'Breakout Expenses must be set based on mode selection
                End If
                If miEstDisplayMode = 5 Then    '5: "Labor -header and Labor details with Expenses breakouts"
                    If miEstBreakoutExpenses = 0 And miNumExpenses > 1 Then miEstBreakoutExpenses = 1  'Also force breakout expenses to be on if user allowed multiple expense details and forgot to set the breakoutsetting.
                End If
            End If
            txtEstimateDate.Value = m.FormatDate(Fields("EstimateDate").Value, culture, m.FormatDateTypes.Date)
            txtDeliveryDate.Value = m.FormatDate(Fields("DeliveryDate").Value, culture, m.FormatDateTypes.Date)

            ' With no delivery date, the estimate date and its label move up into the delivery
            ' date's slot, and the delivery controls are hidden so no blank gap shows.
            If txtDeliveryDate.Text = "" Then
                txtEstimateDate.Top = txtDeliveryDate.Top
                lblEstimateDate.Top = lblDeliveryDate.Top
                txtDeliveryDate.Visible = False
                lblDeliveryDate.Visible = False
            End If
            If miEstDisplayMode = 4 Then txtHeaderDescription.Visible = False
            ' Hide header description if user chose to breakout expenses with detail labor lines.
            If miEstDisplayMode = 1 Then
                'If miEstDisplayMode is 1 then we need to make sure we properly display based on potential settings changes
                If miEstBreakoutExpenses = 0 Then
                    miNumExpenses = 1
                End If
            End If

            Dim iLevel As Integer
            iLevel = 1
            ' The labor and expense subtotal rows cannot appear when there are several expense
            ' columns, so the flag is cleared before the layout below reads it.
            If miNumExpenses > 1 Then
                miShowLaborExpenseSubtotals = 0 ' cannot show Labor and Expense total rows if more than one Expense column.
            End If
            ' The two subtotal rows take levels 1 and 2, and iLevel leaves at 3 for the next row.
            ' Otherwise they are hidden and the estimate total starts at level 1.
            If miShowLaborExpenseSubtotals = 1 Then
                SetTop("LaborTotal", iLevel)
                iLevel = iLevel + 1
                SetTop("ExpensesTotal", iLevel)

                iLevel = iLevel + 1
                SetVisibility("LaborTotal", True)
                SetVisibility("ExpensesTotal", True)
                lblEstimateTotal.Text = localize("|35869|Labor and Expenses Total|")
            Else
                SetVisibility("LaborTotal", False)
                SetVisibility("ExpensesTotal", False)
            End If
            'Determine # of taxes to display, and on what row to begin displaying:
            miTaxDisplayStatus = GetTaxDisplayStatus()
            ' miTaxDisplayStatus holds 0, 1 or 2 tax rows. Each case stacks its rows in order by
            ' assigning the current level and then incrementing it.
            Select Case miTaxDisplayStatus
                Case 0
                    'No Taxes:
                    SetVisibility("SalesTaxAmount", False)
                    SetVisibility("SalesTaxSubtotal", False)
                    SetVisibility("SalesTax2Amount", False)
                    SetVisibility("GrandTotal", False)
                    SetTop("EstimateTotal", iLevel)
                    iLevel = iLevel + 1
                    ' With no taxes and no contingency, the single remaining row is simply labeled
                    ' Total. Otherwise the contingency rows follow it.
                    If mdContingencyAmount = 0 Then
                        lblEstimateTotal.Text = localize("|35870|Total|")
                    Else
                        SetTop("Contingency", iLevel)
                        iLevel = iLevel + 1
                        SetTop("ContGrandTotal", iLevel)
                        iLevel = iLevel + 1
                    End If
                ' With no subtotal rows, the levels come out as estimate total 1, the chosen tax
                ' 2, grand total 3, contingency 4 and contingency grand total 5.
                Case 1
                    ' Sales1 is only tax with nonzero value:

                    SetTop("EstimateTotal", iLevel)
                    iLevel = iLevel + 1
                    SetSingleTax(iLevel)
                    iLevel = iLevel + 1
                    SetTop("GrandTotal", iLevel)
                    iLevel = iLevel + 1
                    SetTop("Contingency", iLevel)
                    iLevel = iLevel + 1
                    SetTop("ContGrandTotal", iLevel)
                    iLevel = iLevel + 1
                ' Both taxes use seven levels: estimate total, tax 1, subtotal with tax 1, tax 2,
                ' grand total, contingency and contingency grand total.
                Case 2
                    'Both taxes are needed:
                    txtSalesDescription.Text = msTaxableLabel
                    lblSalesTaxSubtotal.Value = "Total with " & msTaxableLabel

                    txtSales2Description.Text = msTaxable2Label
                    SetTop("EstimateTotal", iLevel)
                    iLevel = iLevel + 1
                    SetTop("SalesTaxAmount", iLevel)
                    iLevel = iLevel + 1
                    SetTop("SalesTaxSubtotal", iLevel)
                    iLevel = iLevel + 1
                    SetTop("SalesTax2Amount", iLevel)
                    iLevel = iLevel + 1
                    SetTop("GrandTotal", iLevel)
                    iLevel = iLevel + 1
                    SetTop("Contingency", iLevel)
                    iLevel = iLevel + 1
                    SetTop("ContGrandTotal", iLevel)
                    iLevel = iLevel + 1
            End Select
            ' Contingency rows are hidden whenever the amount is zero, even though cases 1 and 2
            ' already gave them levels.
            If mdContingencyAmount = 0 Then
                SetVisibility("Contingency", False)
                SetVisibility("ContGrandTotal", False)
            Else
                lblContingency.Text = msContingencyText
            End If
            txtLaborTotal.Value = mdLaborGross
            txtExpensesTotal.Value = mdExpenseGross
            txtEstimateTotal.Value = mdEstimateTotal
            txtSales2Description.Text = msTaxable2Label
            txtSalesTaxAmount.Value = mdSalesTaxAmount
            txtSalesTax2Amount.Value = mdSalesTax2Amount
            ' The running totals build on each other. With a total of 1250, taxes of 100 and 25
            ' and a contingency of 50, the subtotal is 1350, the grand total 1375 and the
            ' contingency grand total 1425.
            txtSalesTaxSubtotal.Value = mdSalesTaxAmount + mdEstimateTotal
            txtGrandTotal.Value = mdEstimateTotal + mdSalesTaxAmount + mdSalesTax2Amount
            txtContingency.Value = mdContingencyAmount
            txtContGrandTotal.Value = mdEstimateTotal + mdSalesTaxAmount + mdSalesTax2Amount + mdContingencyAmount
            SetMultipleTotals()

            ' The footer text sits 0.05 below the height GetFooterTotalHeight returns for the
            ' total rows.
            txtFooterText.Top = GetFooterTotalHeight() + 0.05

            ' The signature font size defaults to 8 and is replaced by the row's HeaderSize when a
            ' row is present.
            Dim iFontSize As Single = 8
            If Not row Is Nothing Then
                iFontSize = m.OverrideNull(row("HeaderSize"), 8, 2)
            End If
            ' A status of 4 is the approved case. The signature line is hidden, the approver's
            ' name is shown in the signature font when one is set, and "Approved on" plus the
            ' approval date is written.
            If iInternalStatus <> 4 Then
                txtApprover.Text = sInternalApproverName
                txtApprover2.Text = sExternalApproverName
            Else
                txtApprover.Text = sInternalApproverName
                txtApprover2.Text = sExternalApproverName
                If iInternalStatus = 4 Then
                    lineApprovedBy1.Visible = False
                    If sInternalSignatureFont.Length > 0 Then
                        txtApproverSign.Text = sInternalApproverName
                        txtApproverSign.Font = New Drawing.Font(sInternalSignatureFont, iFontSize)
                    Else
                        txtApproverSign.Text = ""
                    End If
                    ' With the customization flag on, the date is written with time in a fixed
                    ' pattern and a literal " ET" suffix. Otherwise it goes through m.FormatDate
                    ' with the report culture.
                    If mbCustomizationSelnorex Then
                        txtApproverDate.Value = localize("|35871|Approved on |") & CDate(Fields("InternalApproval").Value).ToString("MMMM d, yyyy hh:mm tt") & " ET"
                    Else
                        txtApproverDate.Value = localize("|35871|Approved on |") & m.FormatDate(Fields("InternalApproval").Value, culture, m.FormatDateTypes.Date)
                    End If
                End If

                If iExternalStatus = 4 Then
                    lineApprovedBy2.Visible = False
                    If sExternalSignatureFont.Length > 0 Then
                        txtApprover2Sign.Text = sExternalApproverName
                        txtApprover2Sign.Font = New Drawing.Font(sExternalSignatureFont, iFontSize)
                    End If
                    If mbCustomizationSelnorex Then
                        txtApprover2Date.Value = localize("|35871|Approved on |") & CDate(Fields("ExternalApproval").Value).ToString("MMMM d, yyyy hh:mm tt") & " ET"
                    Else
                        txtApprover2Date.Value = localize("|35871|Approved on |") & m.FormatDate(Fields("ExternalApproval").Value, culture, m.FormatDateTypes.Date)
                    End If
                Else
                    ' An external approver who is not approved and has no name gets no signature
                    ' line.
                    If sExternalApproverName.Length = 0 Then
                        lineApprovedBy2.Visible = False
                    End If
                End If
            End If
            ' Exclusion applies after the status handling, so it blanks and hides all four
            ' external approver controls whatever the external status is.
            If mbExcludeExternalApprover Then
                txtApprover2.Text = ""
                txtApprover2.Visible = False

                txtApprover2Sign.Text = ""
                txtApprover2Sign.Visible = False

                txtApprover2Date.Text = ""
                txtApprover2Date.Visible = False

                lineApprovedBy2.Visible = False
            End If
            If mbRemoveCurrencyFormats Or msForeignCurrencyID.Length > 0 Then
                removeCurrencyFormats(Me)
            End If
            ' The currency ID is added to the three total labels, for example "Total (EUR)". These
            ' labels reuse any text set earlier in the layout.
            If msForeignCurrencyID.Length > 0 Then
                lblEstimateTotal.Text = lblEstimateTotal.Text & " (" & msForeignCurrencyID & ")"
                lblGrandTotal.Text = lblGrandTotal.Text & " (" & msForeignCurrencyID & ")"
                lblContGrandTotal.Text = lblContGrandTotal.Text & " (" & msForeignCurrencyID & ")"
            End If
            ' The original-estimate totals are written last, after all other footer values are
            ' set.
            If miCompareToOriginal = 1 Then
                SetFooterOriginalTotals()
            End If

        End Sub

        ' RUN SUBREPORT (if any) - Spec Sheets that are linked to this Estimate Line Item  ----------------------------------------

        Private Sub EstimateFooter_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles EstimateFooter.Format

            ' A new subreport instance is created on each footer format and is bound only when the
            ' spec sheet query returns rows.
            Dim rptSpecSheets As New rptSpecSheetSub
            Dim oData As New GALTEVIO.Framework.DAL
            Try
                ' The spec sheets are looked up by entity key and the entity name "tEstimate",
                ' using the EstimateKey saved in ReportStart.
                oData.RemoveParameters(False)
                oData.AddParameter("@EntityKey", m.OverrideNull(EstimateKey, 0), 0, 0)
                oData.AddParameter("@Entity", "tEstimate", 0, 0)
                Dim RS As DataView = oData.ExecuteDataView("spRptSpecSheetLinkList")
                If oData.Populated Then
                    ' The previous report is detached before the new one is attached and the
                    ' subreport is made visible.
                    srSpec.Report = Nothing
                    rptSpecSheets.DataSource = RS
                    srSpec.Report = rptSpecSheets
                    srSpec.Visible = True
                Else
                    ' With no linked spec sheets, the subreport is hidden. Any exception in the
                    ' query or binding is caught and ignored, so the footer still renders.
                    srSpec.Visible = False
                End If
            Catch ex As Exception

            End Try
        End Sub
        ''' <summary>
        ''' With a single expense column, the header tax amount for the requested tax is tested.
        ''' Otherwise the per-expense amounts at indexes 0 through 6 are summed and the sum is
        ''' compared to zero. Any tax number other than 1 is treated as tax 2.
        ''' </summary>
        Private Function SalesTaxAmountZero(ByVal iTaxNumber As Integer) As Boolean
            Dim dblTotalTax As Double
            Dim i As Integer
            If miNumExpenses = 1 Then
                If iTaxNumber = 1 Then
                    Return mdSalesTaxAmount = 0
                Else
                    Return mdSalesTax2Amount = 0
                End If
            Else
                If iTaxNumber = 1 Then
                    ' The loop reads index 6, so the per-expense tax arrays need at least seven
                    ' entries.
                    For i = 0 To 6
                        dblTotalTax += mdExpenseSalesTaxAmount(i)
                    Next
                Else
                    For i = 0 To 6
                        dblTotalTax += mdExpenseSalesTax2Amount(i)
                    Next
                End If
                Return dblTotalTax = 0
            End If
        End Function
        ''' <summary>
        ''' A tax counts when it has a key above zero and is either nonzero or zero taxes are shown.
        ''' VB's And binds tighter than Or, which groups each condition as Not zero Or (zero And
        ''' show). For example, key 1 with zero tax and show-zero off, plus key 2 with 12.5 tax,
        ''' gives a result of 1.
        ''' </summary>
        Private Function GetTaxDisplayStatus() As Integer
            Dim added1 As Boolean = SalesTaxAmountZero(1)
            Dim added2 As Boolean = SalesTaxAmountZero(2)
            Dim iTaxCount As Integer
            If mlSalesTaxKey > 0 And (Not added1 Or added1 And miEstShowZeroTaxes = 1) Then iTaxCount += 1
            If mlSalesTax2Key > 0 And (Not added2 Or added2 And miEstShowZeroTaxes = 1) Then iTaxCount += 1
            ' When no tax qualifies but zero taxes are shown, one tax row is still reserved, even
            ' if no tax key is set.
            If iTaxCount = 0 Then
                If miEstShowZeroTaxes = 1 Then iTaxCount = 1
            End If
            Return iTaxCount
        End Function
        ''' <summary>
        ''' The subtotal row is always hidden here. Tax 1 wins when it qualifies under the same test
        ''' GetTaxDisplayStatus uses, tax 2 comes next, and if neither qualifies (the forced single
        ''' row) the tax 1 row is placed.
        ''' </summary>
        Private Sub SetSingleTax(ByVal iLevel As Integer)
            SetVisibility("SalesTaxSubtotal", False) 'Turn off tax subtotal line IF
            If mlSalesTaxKey > 0 And (Not SalesTaxAmountZero(1) Or (SalesTaxAmountZero(1) And miEstShowZeroTaxes = 1)) Then
                txtSalesDescription.Text = msTaxableLabel
                SetTop("SalesTaxAmount", iLevel)
                SetVisibility("SalesTax2Amount", False)

            Else
                If mlSalesTax2Key > 0 And (Not SalesTaxAmountZero(2) Or (SalesTaxAmountZero(2) And miEstShowZeroTaxes = 1)) Then
                    txtSales2Description.Text = msTaxable2Label
                    SetTop("SalesTax2Amount", iLevel)
                    SetVisibility("SalesTaxAmount", False)
                Else
                    SetTop("SalesTaxAmount", iLevel)
                    SetVisibility("SalesTax2Amount", False)
                End If

            End If
        End Sub
        ''' <summary>
        ''' Levels are stacked at a fixed row height of 0.229, so level 1 gives 0 and level 3 gives
        ''' 0.458. A level of 0 or below would give zero or a negative offset.
        ''' </summary>
        Private Function GetTopForLevel(ByVal iLevel As Integer) As Double
            Dim dblTop As Double
            Dim dHeight As Double = 0.229
            If iLevel = 1 Then
                dblTop = 0
            Else
                dblTop = (iLevel - 1) * dHeight
            End If
            Return dblTop
        End Function
    End Class
End Namespace
