' Fills one estimate-with-actuals report from its current data row and arranges the footer totals
' block. The report-start handler copies Fields values into class-level fields, then builds the
' header, the addresses and the approval signatures. For the totals block, each visible row gets a
' level number, and levelCount goes up by one after each row is placed, so the rows stack without
' gaps. GetTaxDisplayStatus, using SalesTaxAmountZero, decides whether no tax, one tax or two tax
' rows are stacked. The footer's format handler loads the spec sheet links into a subreport.
Option Strict Off
Option Explicit On

Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document.Section
Imports System.Drawing.Printing

Namespace Reports.StandardReports
Partial Public Class rptEstimateActualized
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    ''' <summary>
    ''' Runs once at report start and reads the current Fields row. Most later steps depend on the
    ''' mode, tax and expense fields assigned near the top, so the reading order matters.
    ''' </summary>
    Private Sub rptEstimateActualized_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ReportStart

        addNumericControlEventHandlers(Me)

        Dim sParentCompanyName As String = ""
        Dim oFunctions As New GALTEVIO.Framework.Functions

        '   surrounding address and contact data.
        EstimateKey = CType(Fields.Item("EstimateKey").Value, Long)
        ' Keys that are null become 0, and the later "> 0" tests treat 0 as no key.
        mlProjectKey = m.OverrideNull(Fields("ProjectKey").Value, CType(0, Long))
        mlCampaignKey = m.OverrideNull(Fields("CampaignKey").Value, CType(0, Long))
        mlLeadKey = m.OverrideNull(Fields("LeadKey").Value, CType(0, Long))
        mlTemplateProjectKey = m.OverrideNull(Fields("TemplateProjectKey").Value, CType(0, Long))
        msForeignCurrencyID = m.OverrideNull(Fields("CurrencyID").Value, "")
        miCompareToOriginal = m.OverrideNull(Fields("CompareToOriginal").Value, CType(0, Long))
        ' A null estimate type defaults to 1.
        miEstType = m.OverrideNull(Fields("EstType").Value, CType(1, Long))
        ' The display mode starts out as the same EstType value. Further down, type 6 keeps mode 6
        ' and type 5 is remapped to mode 7.
        miEstDisplayMode = m.OverrideNull(Fields("EstType").Value, CType(1, Long))
        ' A foreign currency ID switches on format removal, so removeCurrencyFormats runs near the
        ' end of this handler.
        If mbRemoveCurrencyFormats Or msForeignCurrencyID.Length > 0 Then mbRemoveCurrencyFormats = True

        GetExpenseOptions()

        'revised to getting the data out of the Fields collection.

        txtEstimateName.Text = m.OverrideNull(Fields("EstimateName").Value, "")
        txtProjectNumber.Text = m.OverrideNull(Fields("ProjectNumber").Value, "")
        txtProjectShortName.Text = m.OverrideNull(Fields("ProjectName").Value, "")
        ' The estimate number is trimmed before " Rev: " is appended, so "E100 " with revision "2"
        ' shows "E100 Rev: 2".
        txtRevision.Text = m.OverrideNull(Fields("EstimateNumber").Value, "").Trim + " Rev: " + m.OverrideNull(Fields("Revision").Value, "")
        mlEstimateTemplateKey = m.OverrideNull(Fields("EstimateTemplateKey").Value, CType(0, Long))
        ' Amounts that are null become 0, so the totals arithmetic below never works on a null.
        mdContingencyAmount = m.OverrideNull(Fields("ContingencyAmount").Value, CType(0, Double), 2)
        mdLaborGross = m.OverrideNull(Fields("LaborGross").Value, CType(0, Double), 2)
        mdExpenseGross = m.OverrideNull(Fields("ExpenseGross").Value, CType(0, Double), 2)
        mdSalesTaxAmount = m.OverrideNull(Fields("SalesTaxAmount").Value, CType(0, Double), 2)
        mdSalesTax2Amount = m.OverrideNull(Fields("SalesTax2Amount").Value, CType(0, Double), 2)
        msTaxableLabel = m.OverrideNull(Fields("SalesTaxName").Value)
        msTaxable2Label = m.OverrideNull(Fields("SalesTax2Name").Value)
        '  keys to the saletaxes
        mlSalesTaxKey = m.OverrideNull(Fields("SalesTaxKey").Value, CType(0, Long))
        mlSalesTax2Key = m.OverrideNull(Fields("SalesTax2Key").Value, CType(0, Long))
        mdTaxRate = m.OverrideNull(Fields("TaxRate").Value, CType(0, Double), 2)
        ' bug 942 - now show client proj number correctly.
        txtClientProjectNumber.Text = m.OverrideNull(Fields("ClientProjectNumber").Value, "")

        ' A template key above 0 fills ten custom label/value pairs from the template settings.
        ' Any other value builds the company address block and logo instead.
        If mlEstimateTemplateKey > 0 Then
            'have a template used. get the template's settings and populate the footer.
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
            'note we will not display the generic footer.rpx - all "footer" fields are on the header.

        Else
            '   Not a template estimate report - set blank template settings.
            NoTemplate()
            sParentCompanyName = ""
            ' The company name shows only when miHideCompanyName is 0. The GL company's name takes
            ' precedence whenever GLCompanyKey is above 0.
            If miHideCompanyName = 0 Then
                If m.OverrideNull(Fields("GLCompanyKey").Value, CType(0, Long)) > 0 Then
                    sParentCompanyName = m.OverrideNull(Fields("GLCCompanyName").Value, "") & vbNewLine
                Else
                    sParentCompanyName = m.OverrideNull(Fields("CompanyName").Value, "") & vbNewLine
                End If
            End If

            sParentCompanyName = sParentCompanyName & formatAddress(Fields("Address1").Value, Fields("Address2").Value, Fields("Address3").Value, _
                                Fields("City").Value, Fields("State").Value, Fields("PostalCode").Value, Fields("Country").Value)
            ' Trim removes the trailing newline left when the name is present but the address part
            ' is empty.
            txtAddress.Text = sParentCompanyName.ToString.Trim
            setLogo(Image1, "")
        End If


        ' for actualized lacks the luxury of my standard estimate toggle on the same report. so I have to introduce new LINEITEMs at this level just to get unique display mode here.
        If miEstType = 6 Then miEstDisplayMode = 6
        ' The line above maps type 6 to mode 6, and this line maps type 5 to mode 7. That gives
        ' the actualized variants display modes that none of the other estimate types use.
        If miEstType = 5 Then miEstDisplayMode = 7

        ' The buffer is reused for the client billing block. The client name is added only when it
        ' is non-empty and miHideClientName is 0, and the contact name is added whenever it is
        ' present.
        sParentCompanyName = ""
        ' Nov. 28, 2003 Allow pass in "SHOW", "HIDE" or "" , so you can eventually just toggle the show on and off by checking the blank.
        '   to pass a "show", pass in != 0  (any number other than 0 will work - "hide" is 0.)
        If Len(m.OverrideNull(Fields("ClientName").Value)) > 0 And (miHideClientName = 0) Then
            sParentCompanyName = Fields("ClientName").Value & vbNewLine
        End If
        If Len(m.OverrideNull(Fields("PrimaryContactName").Value)) > 0 Then
            sParentCompanyName = sParentCompanyName & Fields("PrimaryContactName").Value & vbNewLine
        End If
        sParentCompanyName = sParentCompanyName & formatAddress(Fields("ClientAddress1").Value, Fields("ClientAddress2").Value, Fields("ClientAddress3").Value, _
                                Fields("ClientCity").Value, Fields("ClientState").Value, Fields("ClientPostalCode").Value, Fields("ClientCountry").Value)
        txtBillingAddress.Text = sParentCompanyName.ToString.Trim

        ' The estimate total is task labor plus task expense, so 1000 and 250 give 1250. Taxes and
        ' contingency are added only in the footer values below.
        mdEstimateTotal = m.OverrideNull(Fields("TaskLabor").Value, CType(0, Double), 2) + _
                            m.OverrideNull(Fields("TaskExpense").Value, CType(0, Double), 2)

        mdEstimateTotalLabor = m.OverrideNull(Fields("TaskLabor").Value, CType(0, Double), 2)

        msEstimateDescription = m.OverrideNull(Fields("EstDescription").Value)

        ' When the description is hidden, its label is blanked and the description control is not
        ' filled.
        If mbShowProjectDescription Then
            txtProjectDescription.Value = Fields("Description").Value
            lblProjectDesc.Text = localize("|34093|Project Description:|")
        Else
            lblProjectDesc.Text = ""
        End If
        '   LC_IGNORE.BEGIN   leave the "expense" in these, no need to localize.
        '   populate the expenses.
        mdEstimateTaskExpense1 = m.OverrideNull(Fields("TaskExpense1").Value, CType(0, Double), 2)
        mdEstimateTaskExpense2 = m.OverrideNull(Fields("TaskExpense2").Value, CType(0, Double), 2)
        mdEstimateTaskExpense3 = m.OverrideNull(Fields("TaskExpense3").Value, CType(0, Double), 2)
        mdEstimateTaskExpense4 = m.OverrideNull(Fields("TaskExpense4").Value, CType(0, Double), 2)
        mdEstimateTaskExpense5 = m.OverrideNull(Fields("TaskExpense5").Value, CType(0, Double), 2)
        mdEstimateTaskExpense6 = m.OverrideNull(Fields("TaskExpense6").Value, CType(0, Double), 2)
        '   LC_IGNORE.END
        mlExpenseCount = m.OverrideNull(Fields("ExpenseCount").Value, CType(0, Long))

        ' Comparing to the original, or display mode 8, forces the expense count to 0, which sends
        ' the code into the single-expense, no-breakout branch just below.
        If miCompareToOriginal = 1 Or miEstDisplayMode = 8 Then mlExpenseCount = 0

        '   sets vars if grouping by catagory not wanted. 
        If mlExpenseCount = 0 Then
            ' With no expenses, the report uses one expense column and no breakout.
            miNumExpenses = 1
            miEstBreakoutExpenses = 0
        Else
            '   BUG 2734.  Need to force always breakout in these two cases. 
            If miEstDisplayMode = 2 Or miEstDisplayMode = 3 Then miEstBreakoutExpenses = 1
            ' Modes 2 and 3 always break out expenses. Mode 5 breaks them out only when more than
            ' one expense column exists and breakout was not already on.
            If miEstDisplayMode = 5 Then
                If (miEstBreakoutExpenses = 0) And (miNumExpenses > 1) Then
                    miEstBreakoutExpenses = 1
                End If
            End If
        End If

        'formats the dates nicely. 
        txtEstimateDate.Value = m.FormatDate(Fields("EstimateDate").Value, culture, 0)

        txtDeliveryDate.Value = m.FormatDate(Fields("DeliveryDate").Value, culture, 0)


        ' patch if there is no delivery date.
        If txtDeliveryDate.Text = "" Then
            ' With no delivery date, the estimate date moves up into the delivery date's slot, and
            ' the delivery controls are hidden so no gap remains.
            txtEstimateDate.Top = txtDeliveryDate.Top
            lblEstimateDate.Top = lblDeliveryDate.Top
            txtDeliveryDate.Visible = False
            lblDeliveryDate.Visible = False
        End If

        'see if we have to supress the description of work pherases. 
        If miEstDisplayMode = 4 Then txtHeaderDescription.Visible = False

        ''   default the expense flag to 1 if no breakout.
        If miEstDisplayMode = 1 Then
            ' In mode 1 without breakout, the expenses collapse to a single column.
            If miEstBreakoutExpenses = 0 Then
                miNumExpenses = 1
            End If
        End If

        ''''''''''''''''''''' Begin Section moved from Footer_Format.
        ''''''''''''''''''''
        Dim levelCount As Integer = 1

        ' More than one expense column turns off the separate labor and expense subtotal rows.
        If miNumExpenses > 1 Then
            miShowLaborExpenseSubtotals = 0
        End If

        ' When the subtotals show, they take levels 1 and 2, so every later row starts at level 3
        ' and the total label is renamed.
        If miShowLaborExpenseSubtotals = 1 Then
            SetTop("LaborTotal", levelCount)
            levelCount = levelCount + 1
            SetTop("ExpensesTotal", levelCount)
            levelCount = levelCount + 1
            SetVisibility("LaborTotal", True)
            SetVisibility("ExpensesTotal", True)
            Me.lblEstimateTotal.Text = localize("|35874|Labor and Expenses Total|")
        Else
            SetVisibility("LaborTotal", False)
            SetVisibility("ExpensesTotal", False)
        End If

        '' Show taxes or not based on mdSalesTaxAmount and SalesTax2Amount.
        miTaxDisplayStatus = GetTaxDisplayStatus()
        ' The tax status is 0, 1 or 2. Example: no subtotals, no taxes and a nonzero contingency
        ' give EstimateTotal at level 1, Contingency at level 2 and ContGrandTotal at level 3.
        Select Case miTaxDisplayStatus
            Case 0
                ' No taxes.
                SetVisibility("SalesTaxAmount", False)
                SetVisibility("SalesTaxSubtotal", False)
                SetVisibility("SalesTax2Amount", False)
                SetVisibility("GrandTotal", False)
                SetTop("EstimateTotal", levelCount)
                levelCount = levelCount + 1
                '''' set the Estimate Total.
                If mdContingencyAmount = 0 Then
                    '''' put original "TOTAL" at the bottom level.
                    Me.lblEstimateTotal.Text = localize("|35875|Total|")
                Else
                    ''   put in footer Total line
                    SetTop("Contingency", levelCount)
                    levelCount = levelCount + 1

                    '''' put original "TOTAL" at the middle level.
                    SetTop("ContGrandTotal", levelCount)
                    levelCount = levelCount + 1
                End If
            ' The single-tax layout stacks EstimateTotal, one tax row, GrandTotal, Contingency and
            ' ContGrandTotal. The contingency rows are positioned even when the contingency is
            ' zero, and are hidden just after.
            Case 1
                ' Single tax.
                SetTop("EstimateTotal", levelCount)
                levelCount = levelCount + 1
                SetSingleTax(levelCount)
                levelCount = levelCount + 1
                SetTop("GrandTotal", levelCount)
                levelCount = levelCount + 1
                SetTop("Contingency", levelCount)
                levelCount = levelCount + 1
                SetTop("ContGrandTotal", levelCount)
                levelCount = levelCount + 1
            ' The dual-tax layout stacks seven rows. With subtotals shown, they run from level 3
            ' (EstimateTotal) to level 9 (ContGrandTotal).
            Case 2
                ' Dual taxes.
                txtSalesDescription.Text = msTaxableLabel
                lblSalesTaxSubtotal.Value = localize("|35876|Total with |") & msTaxableLabel
                txtSales2Description.Text = msTaxable2Label
                SetTop("EstimateTotal", levelCount)
                levelCount = levelCount + 1
                SetTop("SalesTaxAmount", levelCount)
                levelCount = levelCount + 1
                SetTop("SalesTaxSubtotal", levelCount)
                levelCount = levelCount + 1
                SetTop("SalesTax2Amount", levelCount)
                levelCount = levelCount + 1
                SetTop("GrandTotal", levelCount)
                levelCount = levelCount + 1
                SetTop("Contingency", levelCount)
                levelCount = levelCount + 1
                SetTop("ContGrandTotal", levelCount)
                levelCount = levelCount + 1
        End Select

        ' A zero contingency hides both contingency rows, whatever levels they were given above.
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
        ' The subtotal includes only the first tax. With an estimate of 1250, tax one of 100, tax
        ' two of 50 and contingency of 200, the subtotal is 1350, the grand total 1400 and the
        ' contingency grand total 1600.
        txtSalesTaxSubtotal.Value = mdSalesTaxAmount + mdEstimateTotal
        txtGrandTotal.Value = mdEstimateTotal + mdSalesTaxAmount + mdSalesTax2Amount
        txtContingency.Value = mdContingencyAmount
        txtContGrandTotal.Value = mdEstimateTotal + mdSalesTaxAmount + mdSalesTax2Amount + mdContingencyAmount

        ''''''''''''''''
        '''''  End Section moved from Footer_Format
        ''''''''''''''''''''''''''''''''''''''''''''''


        SetMultipleTotals()

        '   Put legal text and page numbers after tax level.
        'note move code to after the ROW's top is set.
        txtFooterText.Top = GetFooterTotalHeight() + 0.05


        '   Set Note.
        '   '   Get the data from the recordset
        Dim sInternalName As String = m.OverrideNull(Fields("InternalApproverName").Value, "")
        ' Nulls become empty names or fonts and status 0. Status 4 is the only value treated as
        ' approved when signatures are drawn.
        Dim sExternalName As String = m.OverrideNull(Fields("ExternalApproverName").Value, "")
        Dim sInternalSignatureFont As String = m.OverrideNull(Fields("InternalSignatureFont").Value, "")
        Dim sExternalSignatureFont As String = m.OverrideNull(Fields("ExternalSignatureFont").Value, "")
        Dim sInternalApprovalStatus As Integer = m.OverrideNull(Fields("InternalStatus").Value, CType(0, Long))
        Dim sExternalApprovalStatus As Integer = m.OverrideNull(Fields("ExternalStatus").Value, CType(0, Long))
        ' Only the value 1 excludes the external approver.
        mbExcludeExternalApprover = m.OverrideNull(Fields("ExcludeExternalApprover").Value, CType(0, Long)) = 1
        '''     "Approved By & Signature Text if have font
        Dim fontSize As Single = 8.0
        ' The signature font size is 8, unless row is set, in which case its HeaderSize is used
        ' and a null there also falls back to 8.
        If Not row Is Nothing Then
            fontSize = m.OverrideNull(row.Item("HeaderSize"), CType(8, Double), 2)
        End If

        ' Without an external name, only the internal approver is shown. The signature line is
        ' drawn only when the status is 4 and a signature font is given. The date uses the month
        ' name, day, year and 12-hour time, with " ET" appended.
        If sExternalName.Length = 0 Then
            txtApprover.Text = sInternalName
            '''     Approved By & Signature Text if have font
            If sInternalApprovalStatus = 4 And Not sInternalSignatureFont = "" Then
                txtApproverSign.Text = sInternalName
                txtApproverSign.Font = New Drawing.Font(sInternalSignatureFont, fontSize)
                txtApproverDate.Value = CDate(Fields("InternalApproval").Value).ToString("MMMM d, yyyy h:mm tt") & " ET"
            End If
        Else
            ' When the internal status is not 4, both names are shown but neither signature is
            ' drawn, even if the external status is 4.
            If sInternalApprovalStatus <> 4 Then
                txtApprover.Text = sInternalName
                txtApprover2.Text = sExternalName
            Else
                '' had to hardcode, otherwise, the sig would butt underneath the line.
                txtApprover.Text = sInternalName
                txtApprover2.Text = sExternalName

                '''     Approved By & Signature Text if have font
                If sInternalApprovalStatus = 4 And Not sInternalSignatureFont = "" Then
                    txtApproverSign.Text = sInternalName
                    txtApproverSign.Font = New Drawing.Font(sInternalSignatureFont, fontSize)
                    txtApproverDate.Value = CDate(Fields("InternalApproval").Value).ToString("MMMM d, yyyy h:mm tt") & " ET"
                End If
                ' The external signature follows the same status-4-plus-font rule, using its own
                ' approval date field.
                If sExternalApprovalStatus = 4 And Not sExternalSignatureFont = "" Then
                    txtApprover2Sign.Text = sExternalName
                    txtApprover2Sign.Font = New Drawing.Font(sExternalSignatureFont, fontSize)
                    txtApprover2Date.Value = CDate(Fields("ExternalApproval").Value).ToString("MMMM d, yyyy h:mm tt") & " ET"
                End If
            End If
        End If

        ' Excluding the external approver clears and hides every external control and its line,
        ' which overrides anything set above.
        If mbExcludeExternalApprover Then
            'hide external/vendor/client approver and date information
            txtApprover2.Text = ""
            txtApprover2.Visible = False

            txtApprover2Sign.Text = ""
            txtApprover2Sign.Visible = False

            txtApprover2Date.Text = ""
            txtApprover2Date.Visible = False

            lineApprovedBy2.Visible = False
        End If

        '   new if-then block thus won't do unless you have FOREIGN.
        If mbRemoveCurrencyFormats Or msForeignCurrencyID.Length > 0 Then removeCurrencyFormats(Me)

        ' The currency ID is appended to three total labels, so "Total" becomes "Total (EUR)".
        If msForeignCurrencyID.Length > 0 Then
            Me.lblEstimateTotal.Text = Me.lblEstimateTotal.Text & " (" & msForeignCurrencyID & ")"
            Me.lblGrandTotal.Text = Me.lblGrandTotal.Text & " (" & msForeignCurrencyID & ")"
            Me.lblContGrandTotal.Text = Me.lblContGrandTotal.Text & " (" & msForeignCurrencyID & ")"
        End If


        ' The original totals are applied last, after the footer values and labels have been set.
        If miCompareToOriginal = 1 Then SetFooterOriginalTotals()


    End Sub

    ''' <summary>
    ''' Each time the estimate footer formats, the spec sheet links for this estimate are queried
    ''' with the entity name "tEstimate". Results bind a new subreport; no rows, or any exception,
    ''' hide the subreport, and an exception is also written to the trace.
    ''' </summary>
    Private Sub EstimateFooter_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles EstimateFooter.Format
        'dashboard link subreport-spec sheet links.
        Dim o As New rptSpecSheetSub
        Dim WJDAL As New GALTEVIO.Framework.DAL
        Try
            WJDAL.RemoveParameters(False)
            WJDAL.AddParameter("@EntityKey", m.OverrideNull(EstimateKey, CType(0, Long)), 0, 0)
            WJDAL.AddParameter("@Entity", "tEstimate", 0, 0)
            Dim dvSpecs As DataView = WJDAL.ExecuteDataView("spRptSpecSheetLinkList")
            If WJDAL.Populated Then
                srSpec.Report = Nothing
                o.DataSource = dvSpecs
                srSpec.Report = o

                Me.srSpec.Visible = True
            Else
                Me.srSpec.Visible = False
            End If

        Catch ex As Exception
            Me.srSpec.Visible = False
            System.Diagnostics.Trace.TraceError(ex.ToString())
        End Try

    End Sub


    ''' <summary>
    ''' Returns True when the chosen tax (1 or 2) totals zero. With one expense column it checks the
    ''' overall tax amount; otherwise it sums entries 0 through 6 of the per-expense tax array,
    ''' starting from 0.
    ''' </summary>
    Private Function SalesTaxAmountZero(ByVal iTaxNumber As Integer) As Boolean
        Dim dblTemp As Double
        ' Show any tax or expense column that has a value.
        If miNumExpenses = 1 Then               ' Single Expense.
            If iTaxNumber = 1 Then              ' SalesTax 1
                If (mdSalesTaxAmount = 0) Then
                    Return True
                Else
                    Return False
                End If
            Else
                If (mdSalesTax2Amount = 0) Then
                    Return True
                Else
                    Return False
                End If
            End If
        Else                                    ' Multi Expense.
            If iTaxNumber = 1 Then
                For i As Integer = 0 To 6              ' SalesTax 1
                    dblTemp = dblTemp + mdExpenseSalesTaxAmount(i)
                Next
            Else
                For i As Integer = 0 To 6             ' SalesTax 2
                    dblTemp = dblTemp + mdExpenseSalesTax2Amount(i)
                Next
            End If
            If dblTemp = 0 Then
                Return True
            Else
                Return False
            End If
        End If
    End Function

    ''' <summary>
    ''' Counts the taxes that have a key above 0 and either a nonzero amount or miEstShowZeroTaxes
    ''' set to 1. Example: tax one keyed but 0 with the flag off, and tax two keyed at 30, gives 1.
    ''' When nothing counts and the flag is 1, the result is still 1.
    ''' </summary>
    Private Function GetTaxDisplayStatus() As Integer
        Dim bZero1 As Boolean, bZero2 As Boolean, iTemp As Integer
        bZero1 = SalesTaxAmountZero(1)
        bZero2 = SalesTaxAmountZero(2)
        If (mlSalesTaxKey > 0) And (Not bZero1 Or (bZero1 And miEstShowZeroTaxes = 1)) Then iTemp = iTemp + 1
        If (mlSalesTax2Key > 0) And (Not bZero2 Or (bZero2 And miEstShowZeroTaxes = 1)) Then iTemp = iTemp + 1
        If iTemp = 0 Then
            If miEstShowZeroTaxes = 1 Then iTemp = 1
        End If
        Return iTemp
    End Function

    ''' <summary>
    ''' Hides the subtotal row and places one tax row at iLevel, preferring tax one, then tax two.
    ''' If neither qualifies, which happens when a status of 1 was forced, the tax one row is placed
    ''' without its description being set.
    ''' </summary>
    Private Sub SetSingleTax(ByVal iLevel As Integer)
        SetVisibility("SalesTaxSubtotal", False)
        If (mlSalesTaxKey > 0) And (Not SalesTaxAmountZero(1) Or (SalesTaxAmountZero(1) And miEstShowZeroTaxes = 1)) Then
            txtSalesDescription.Text = msTaxableLabel
            SetTop("SalesTaxAmount", iLevel)
            SetVisibility("SalesTax2Amount", False)
        Else
            If (mlSalesTax2Key > 0) And (Not SalesTaxAmountZero(2) Or (SalesTaxAmountZero(2) And miEstShowZeroTaxes = 1)) Then
                txtSales2Description.Text = msTaxable2Label
                SetTop("SalesTax2Amount", iLevel)
                SetVisibility("SalesTaxAmount", False)
            Else
                '   set to missing the tax levels, as neither taxes match whatever.
                SetTop("SalesTaxAmount", iLevel)
                SetVisibility("SalesTax2Amount", False)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Converts a level to a vertical offset at 0.229 per row. Level 1 gives 0 and level 4 gives
    ''' 0.687, and a level below 1 gives a negative value.
    ''' </summary>
    Private Function GetTopForLevel(ByVal iLevel As Integer) As Double
        Dim dReturn As Double

        Dim dRowDistance As Double
        dRowDistance = 0.229
        If iLevel = 1 Then
            dReturn = 0
        Else
            dReturn = (iLevel - 1) * dRowDistance
        End If

        Return dReturn
    End Function

End Class
End Namespace
