' Supplies the estimate report with its data and page settings. A set of query functions each send
' the current EstimateKey (and, for projects, the campaign key) through the shared mDataAccess
' object to a stored procedure or inline SQL, and return the result as a DataView.
' GetTemplateSettings fills the class's template fields either from the estimate template row or
' from a fixed set of defaults, and calls CustomizeEstimate only when a template row was found.
' CalcWidths uses miNumExpenses and miExpenseOption to lay out the footer total columns from right
' to left and then places the footer labels to their left.
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document.Section
Imports GrapeCity.ActiveReports.Export.Pdf
Imports GALTEVIO.Reports.Framework
Imports GALTEVIO.Repositories
Imports DTO
Imports AR = GrapeCity.ActiveReports
Imports System.ComponentModel
Imports GALTEVIO.CustomizationGlobals
Imports com.TheSilentGroup.Fluorine
Imports GrapeCity.ActiveReports.Export.Word.Section
Imports GrapeCity.ActiveReports.Export.Html.Section
Imports GALTEVIO.DTO

Namespace Reports.StandardReports
    Partial Public Class rptEstimate
        Inherits ActiveReportBase
        ''' <summary>
        ''' Every query in this class goes through this one accessor, which returns d. Because all
        ''' functions share it, each one builds its parameter list from scratch before executing.
        ''' </summary>
        Private ReadOnly Property mDataAccess As GALTEVIO.Framework.DAL
            Get
                Return d
            End Get
        End Property

#Region "Estimate Data"

#Region "Detail"
        Private Function GetSegments() As DataView

            ' RemoveParameters is called on the shared accessor before each new parameter list is
            ' built. This way a call carries only the parameters added after it, so @CampaignKey
            ' from GetProjects does not ride along.
            mDataAccess.RemoveParameters(False)
            mDataAccess.AddParameter("@EstimateKey", EstimateKey, 0, 0)
            Return mDataAccess.ExecuteDataView("sptEstimateReportSegments")

        End Function

        ''' <summary>
        ''' The only query that needs more than the estimate key. mlCampaignKey must already hold
        ''' the right campaign when this runs.
        ''' </summary>
        Private Function GetProjects() As DataView

            mDataAccess.RemoveParameters(False)
            mDataAccess.AddParameter("@EstimateKey", EstimateKey, 0, 0)
            mDataAccess.AddParameter("@CampaignKey", mlCampaignKey, 0, 0)
            ' Both remove flags are passed as Long 1, so this call always asks
            ' sptEstimateGetCampaignProjects for that behaviour; no caller can switch it off here.
            mDataAccess.AddParameter("@RemoveUnusedSegments", 1L, 0, 0)
            mDataAccess.AddParameter("@RemoveUnusedProjects", 1L, 0, 0)
            Return mDataAccess.ExecuteDataView("sptEstimateGetCampaignProjects")
        End Function

        ''' <summary>
        ''' Task rows for the estimate. This uses the same single-parameter pattern as GetSegments,
        ''' with sptEstimateReportTasks.
        ''' </summary>
        Private Function GetTasks() As DataView

            mDataAccess.RemoveParameters(False)
            mDataAccess.AddParameter("@EstimateKey", EstimateKey, 0, 0)
            Return mDataAccess.ExecuteDataView("sptEstimateReportTasks")

        End Function

        ''' <summary>
        ''' Service rows from sptEstimateGetServiceDetail. GetDetailServices below differs only in
        ''' calling sptEstimateGetTaskServiceDetail.
        ''' </summary>
        Private Function GetServices() As DataView

            mDataAccess.RemoveParameters(False)
            mDataAccess.AddParameter("@EstimateKey", EstimateKey, 0, 0)
            Return mDataAccess.ExecuteDataView("sptEstimateGetServiceDetail")

        End Function

        ''' <summary>
        ''' Same parameter list as GetServices; only the procedure name differs.
        ''' </summary>
        Private Function GetDetailServices() As DataView

            mDataAccess.RemoveParameters(False)
            mDataAccess.AddParameter("@EstimateKey", EstimateKey, 0, 0)
            Return mDataAccess.ExecuteDataView("sptEstimateGetTaskServiceDetail")

        End Function

        ''' <summary>
        ''' People rows from sptEstimateUserGetList. GetDetailPeople below is the matching call to
        ''' sptEstimateGetTaskUserDetail.
        ''' </summary>
        Private Function GetPeople() As DataView

            mDataAccess.RemoveParameters(False)
            mDataAccess.AddParameter("@EstimateKey", EstimateKey, 0, 0)
            Return mDataAccess.ExecuteDataView("sptEstimateUserGetList")

        End Function

        ''' <summary>
        ''' Same parameter list as GetPeople, against sptEstimateGetTaskUserDetail.
        ''' </summary>
        Private Function GetDetailPeople() As DataView

            mDataAccess.RemoveParameters(False)
            mDataAccess.AddParameter("@EstimateKey", EstimateKey, 0, 0)
            Return mDataAccess.ExecuteDataView("sptEstimateGetTaskUserDetail")
        End Function

        ''' <summary>
        ''' Expense rows for the estimate from sptEstimateTaskExpenseGetReport.
        ''' </summary>
        Private Function GetExpenses() As DataView

            mDataAccess.RemoveParameters(False)
            mDataAccess.AddParameter("@EstimateKey", EstimateKey, 0, 0)
            Return mDataAccess.ExecuteDataView("sptEstimateTaskExpenseGetReport")

        End Function

        ''' <summary>
        ''' Billing item rows from sptEstimateGetBillingItemDetail. GetBillingItemItems below calls
        ''' sptEstimateGetBillingItemAndItem with the same key.
        ''' </summary>
        Private Function GetBillingItems() As DataView

            mDataAccess.RemoveParameters(False)
            mDataAccess.AddParameter("@EstimateKey", EstimateKey, 0, 0)
            Return mDataAccess.ExecuteDataView("sptEstimateGetBillingItemDetail")

        End Function

        Private Function GetBillingItemItems() As DataView

            mDataAccess.RemoveParameters(False)
            mDataAccess.AddParameter("@EstimateKey", EstimateKey, 0, 0)
            Return mDataAccess.ExecuteDataView("sptEstimateGetBillingItemAndItem")

        End Function

        ''' <summary>
        ''' Totals what was approved earlier for the same entities. vEstimateApproved is joined to
        ''' itself on Entity and EntityKey: rev picks the rows of the current estimate, and orig the
        ''' approved rows of any other estimate sharing those entity pairs. The query has aggregates
        ''' and no GROUP BY, so it yields exactly one row.
        ''' </summary>
        Private Function GetFooterOriginalTotals() As DataView

            Dim dv As DataView

            Dim sSql As String = ""

            ' Each SUM is wrapped in isnull because SUM over no rows gives NULL. For example, an
            ' estimate with no earlier approved estimate returns LaborGross 0 rather than NULL.
            ' The (nolock) hints read the view without taking shared locks.
            sSql = "select isnull(sum(orig.LaborGross), 0) as LaborGross" & vbcrlf _
                            & " , isnull(sum(orig.ExpenseGross), 0) as ExpenseGross " & vbcrlf _
                            & " , isnull(sum(orig.SalesTaxAmount), 0) as SalesTaxAmount " & vbcrlf _
                            & " , isnull(sum(orig.SalesTax2Amount), 0) as SalesTax2Amount " & vbcrlf _
                            & " , isnull(sum(orig.ContingencyTotal), 0) as ContingencyTotal " & vbcrlf _
                            & " from   vEstimateApproved orig (nolock)" & vbcrlf _
                            & " inner join vEstimateApproved rev (nolock) on orig.Entity = rev.Entity and orig.EntityKey = rev.EntityKey " & vbcrlf
            ' Worked case: the current estimate covers one entity that two other approved
            ' estimates also cover, with LaborGross 100 and 50, so the result's LaborGross is 150.
            ' An unapproved estimate adds nothing, and the current estimate is excluded from orig
            ' by the <> test.
            sSql = sSql _
                   & " where rev.EstimateKey = @EstimateKey" & vbcrlf _
                   & " and   orig.EstimateKey <> @EstimateKey" & vbcrlf _
                   & " and orig.Approved = 1 "
            ' The key is bound as a parameter rather than concatenated into sSql. The single
            ' @EstimateKey serves both the rev and the orig conditions.
            mDataAccess.RemoveParameters(False)
            mDataAccess.AddParameter("@EstimateKey", EstimateKey, 0, 0)
            ' This is the only function here that runs ad hoc text, so it uses the
            ' CommandType.Text overload instead of a procedure name.
            dv = mDataAccess.ExecuteDataView(CommandType.Text, sSql)

            Return dv

        End Function

        ''' <summary>
        ''' Loads the template settings into the class fields, with three outcomes. A positive key
        ''' with a row found copies the columns. A positive key with no row, or a key of zero or
        ''' less, falls back to fixed display defaults.
        ''' </summary>
        Private Sub GetTemplateSettings()

            ' A key of 0 or less means no template, and the database is not queried at all.
            If mlEstimateTemplateKey > 0 Then
                mDataAccess.RemoveParameters(False)
                mDataAccess.AddParameter("@EstimateTemplateKey", mlEstimateTemplateKey, 0, 0)
                ' The result goes into the row field. Populated is checked next to tell whether
                ' the procedure returned data; only then are the columns read.
                row = mDataAccess.ExecuteDataRow("sptEstimateTemplateGet")
                If mDataAccess.Populated Then
                    ' The key is read back from the row, so after this line mlEstimateTemplateKey
                    ' holds the value stored with the template.
                    mlEstimateTemplateKey = m.OverrideNull(row("EstimateTemplateKey"), 0)
                    mdLogoTop = m.OverrideNull(row("LogoTop"), 0.0, 2)
                    mdLogoLeft = m.OverrideNull(row("LogoLeft"), 0.0, 2)
                    mdLogoHeight = m.OverrideNull(row("LogoHeight"), 0.0, 2)
                    mdLogoWidth = m.OverrideNull(row("LogoWidth"), 0.0, 2)
                    ' The logo guards use <= 0, so a negative logo width or height also becomes
                    ' 1.0. The address and label width checks below test only = 0, so a negative
                    ' value read there is kept as is.
                    If mdLogoWidth <= 0 Then mdLogoWidth = 1.0
                    If mdLogoHeight <= 0 Then mdLogoHeight = 1.0
                    mdCompanyAddressTop = m.OverrideNull(row("CompanyAddressTop"), 0.0, 2)
                    mdCompanyAddressLeft = m.OverrideNull(row("CompanyAddressLeft"), 0.0, 2)
                    mdCompanyAddressWidth = m.OverrideNull(row("CompanyAddressWidth"), 0.0, 2)
                    ' Only widths get this guard; the top and left positions keep 0 when the
                    ' column gives 0.
                    If mdCompanyAddressWidth = 0 Then mdCompanyAddressWidth = 1.0
                    miAddPhoneFaxToAddress = m.OverrideNull(row("AddPhoneFaxToAddress"), 0)
                    mdClientAddressTop = m.OverrideNull(row("ClientAddressTop"), 0.0, 2)
                    mdClientAddressLeft = m.OverrideNull(row("ClientAddressLeft"), 0.0, 2)
                    mdClientAddressWidth = m.OverrideNull(row("ClientAddressWidth"), 0.0, 2)
                    If mdClientAddressWidth = 0 Then mdClientAddressWidth = 1.0
                    mlTemplateAddressKey = m.OverrideNull(row("AddressKey"), 0)
                    msAddress1 = m.OverrideNull(row("TAddress1"), "")
                    msAddress2 = m.OverrideNull(row("TAddress2"), "")
                    msAddress3 = m.OverrideNull(row("TAddress3"), "")
                    msCity = m.OverrideNull(row("TCity"), "")
                    msState = m.OverrideNull(row("TState"), "")
                    msPostalCode = m.OverrideNull(row("TPostalCode"), "")
                    msCountry = m.OverrideNull(row("TCountry"), "")
                    miCustomLogo = m.OverrideNull(row("CustomLogo"), 0)
                    mdLabelTop = m.OverrideNull(row("LabelTop"), 0.0, 2)
                    mdLabelLeft = m.OverrideNull(row("LabelLeft"), 0.0, 2)
                    mdLabelWidth = m.OverrideNull(row("LabelWidth"), 0.0, 2)
                    If mdLabelWidth = 0 Then mdLabelWidth = 1.0
                    msInvoiceLabel = m.OverrideNull(row("LabelText"), "")
                    ' Most flags pass 0 as the second OverrideNull argument. EstDisplayMode and
                    ' EstShowZeroTaxes pass 1, and ShowEstimateNumber passes 1 typed as Short.
                    miEstDisplayMode = m.OverrideNull(row("EstDisplayMode"), 1)
                    miEstShowQuantity = m.OverrideNull(row("EstShowQuantity"), 0)
                    miEstShowRate = m.OverrideNull(row("EstShowRate"), 0)
                    miEstShowExpQuantity = m.OverrideNull(row("EstShowExpQuantity"), 0)
                    miEstShowExpRate = m.OverrideNull(row("EstShowExpRate"), 0)
                    miEstShowSubTasks = m.OverrideNull(row("EstShowSubTasks"), 0)
                    miEstShowZeroAmounts = m.OverrideNull(row("EstShowZeroAmounts"), 0)
                    miEstShowZeroTaxes = m.OverrideNull(row("EstShowZeroTaxes"), 1)
                    miEstShowDetail = m.OverrideNull(row("EstShowDetail"), 0)
                    miEstShowQuantityText = m.OverrideNull(row("EstShowQuantityText"), 0)
                    miEstBreakoutExpenses = m.OverrideNull(row("EstBreakoutExpenses"), 0)
                    msFooterText = m.OverrideNull(row("FooterText"), "")
                    msContingencyText = m.OverrideNull(row("ContingencyText"), "")
                    ' ShowProjectDescription is the one switch converted with m.DBBool into a
                    ' Boolean field; the other switches stay numeric.
                    mbShowProjectDescription = m.DBBool(row("ShowProjectDescription"))
                    miSubtotalByBillingItem = m.OverrideNull(row("GroupByBillingItem"), 0)
                    miShowAmountOnSummary = m.OverrideNull(row("ShowAmountOnSummary"), 0)
                    miRepeatHeader = m.OverrideNull(row("RepeatHeader"), 0)
                    miShowApproverName = m.OverrideNull(row("ShowApproverName"), 0)
                    miHideApprover = m.OverrideNull(row("HideEstimateApprovalLine"), 0)
                    msLabelUserDefined1 = m.OverrideNull(row("LabelUserDefined1"), "")
                    msLabelUserDefined2 = m.OverrideNull(row("LabelUserDefined2"), "")
                    msLabelUserDefined3 = m.OverrideNull(row("LabelUserDefined3"), "")
                    msLabelUserDefined4 = m.OverrideNull(row("LabelUserDefined4"), "")
                    msLabelUserDefined5 = m.OverrideNull(row("LabelUserDefined5"), "")
                    msLabelUserDefined6 = m.OverrideNull(row("LabelUserDefined6"), "")
                    msLabelUserDefined7 = m.OverrideNull(row("LabelUserDefined7"), "")
                    msLabelUserDefined8 = m.OverrideNull(row("LabelUserDefined8"), "")
                    msLabelUserDefined9 = m.OverrideNull(row("LabelUserDefined9"), "")
                    msLabelUserDefined10 = m.OverrideNull(row("LabelUserDefined10"), "")

                    ' The Short typed argument here differs from the plain integer literals used
                    ' for the neighbouring flags.
                    miShowEstimateNumber = m.OverrideNull(row("ShowEstimateNumber"), CType(1, Short)) 'LMP-163

                    ' 5/19/2019 TE-149
                    miEstShowProduct = m.OverrideNull(row("EstShowProduct"), 0)
                    miEstShowDivision = m.OverrideNull(row("EstShowDivision"), 0)

                    miKeepFooterTogether = m.OverrideNull(row("KeepFooterTogether"), 0)
                    miShowLaborExpenseSubtotals = m.OverrideNull(row("ShowLaborExpenseSubtotals"), 0)
                    miHidePageNumbers = m.OverrideNull(row("HidePageNumbers"), 0) 'TE-40

                    miHideCompanyName = m.OverrideNull(row("HideCompanyName"), 0)
                    miHideClientName = m.OverrideNull(row("HideClientName"), 0)

                    miShowClientProjectNumber = m.OverrideNull(row("ShowClientProjectNumber"), 0)

                    ' CustomizeEstimate runs only in this branch, after every template column has
                    ' been copied. Neither default branch reaches it.
                    CustomizeEstimate()
                Else
                    ' Tasks shown with subtasks, Hide zero amounts, Hide zero taxes
                    miEstShowSubTasks = 2
                    ' This is the branch where the key was positive but sptEstimateTemplateGet
                    ' produced no row. Its defaults match the no-template branch below, except
                    ' that only this one also sets miShowAmountOnSummary. Logo, address and label
                    ' positions are left untouched in both default branches.
                    miEstShowZeroAmounts = 1
                    miEstShowZeroTaxes = 1
                    ' dropped options for a more customized report
                    miEstShowQuantity = 0
                    miEstShowDetail = 0 ' hide description
                    miEstShowQuantityText = 0
                    miEstBreakoutExpenses = 0
                    miShowAmountOnSummary = 1 'show phase summary
                    mbShowProjectDescription = True
                    miShowEstimateNumber = 1 'LMP-163
                    miEstShowProduct = 0
                    miEstShowDivision = 0
                    miShowClientProjectNumber = 0
                End If
            Else
                ' Tasks shown with subtasks
                miEstShowSubTasks = 2
                ' Hide zero amounts
                miEstShowZeroAmounts = 1
                ' Hide zero taxes
                miEstShowZeroTaxes = 1
                ' dropped options for a more customized report
                miEstShowQuantity = 0
                ' With no template key, the same display defaults apply, but miShowAmountOnSummary
                ' keeps whatever value it already had.
                miEstShowDetail = 0 ' hide description
                miEstShowQuantityText = 0
                miEstBreakoutExpenses = 0
                mbShowProjectDescription = True
                miShowEstimateNumber = 1 'LMP-163
                miEstShowProduct = 0
                miEstShowDivision = 0
                miShowClientProjectNumber = 0
            End If

        End Sub
#End Region

#Region "Footer"
        ''' <summary>
        ''' Calculates the column widths of the fee and expense amount fields based on the number of columns of data.
        ''' </summary>
        Protected Sub CalcWidths()

            ' 7.396 is the right edge from which the columns are laid out leftward. Each text box
            ' is made dPadding narrower than the slot it takes, leaving a 0.05 gap between
            ' adjacent columns.
            Dim dWholeWidth As Double = 7.396
            Dim dColWidth As Double
            Dim dPadding As Double = 0.05

            ' Column width depends only on the count: 1 or 2 columns get 1.25, 3 get 1.1, 4 get
            ' 1.0, and 5 or 6 get 0.75. So six columns use 4.5 of the 7.396. With miNumExpenses of
            ' 0 the loop below does not run, and nothing is moved.
            Select Case miNumExpenses
                Case 1
                    dColWidth = 1.25
                Case 2
                    dColWidth = 1.25
                Case 3
                    dColWidth = 1.1
                Case 4
                    dColWidth = 1.0
                Case 5
                    dColWidth = 0.75
                Case 6
                    dColWidth = 0.75
            End Select

            ' Walking from the last entry down to index 0 puts the last option at the far right
            ' and each earlier one to its left, because dWholeWidth shrinks by dColWidth for each
            ' placed column. For example, with three entries the slot lefts are 6.296, 5.196 and
            ' 4.096, each 1.05 wide.
            For i As Integer = miNumExpenses - 1 To 0 Step -1
                ' The option value, not the loop index, selects which set of seven footer boxes is
                ' moved. A value outside 1 to 6 matches no case and takes no space. If two entries
                ' hold the same value, that set is moved twice and ends in the more leftward slot.
                Select Case miExpenseOption(i)
                    Case 1
                        ' Every box in a set gets the same Left and Width, so the estimate total,
                        ' taxes, grand total and contingency figures line up vertically in one
                        ' column.
                        txtEstimateTotal1.Left = CSng(dWholeWidth - dColWidth)
                        txtEstimateTotal1.Width = CSng(dColWidth - dPadding)
                        txtSalesTaxAmount1.Left = CSng(dWholeWidth - dColWidth)
                        txtSalesTaxAmount1.Width = CSng(dColWidth - dPadding)
                        txtSalesTaxSubtotal1.Left = CSng(dWholeWidth - dColWidth)
                        txtSalesTaxSubtotal1.Width = CSng(dColWidth - dPadding)
                        txtSalesTax2Amount1.Left = CSng(dWholeWidth - dColWidth)
                        txtSalesTax2Amount1.Width = CSng(dColWidth - dPadding)
                        txtGrandTotal1.Left = CSng(dWholeWidth - dColWidth)
                        txtGrandTotal1.Width = CSng(dColWidth - dPadding)
                        txtContingency1.Left = CSng(dWholeWidth - dColWidth)
                        txtContingency1.Width = CSng(dColWidth - dPadding)
                        txtContGrandTotal1.Left = CSng(dWholeWidth - dColWidth)
                        txtContGrandTotal1.Width = CSng(dColWidth - dPadding)
                        ' Shrinking the right edge here is what makes the next, earlier option
                        ' land left of this one.
                        dWholeWidth = dWholeWidth - dColWidth
                    Case 2
                        txtEstimateTotal2.Left = CSng(dWholeWidth - dColWidth)
                        txtEstimateTotal2.Width = CSng(dColWidth - dPadding)
                        txtSalesTaxAmount2.Left = CSng(dWholeWidth - dColWidth)
                        txtSalesTaxAmount2.Width = CSng(dColWidth - dPadding)
                        txtSalesTaxSubtotal2.Left = CSng(dWholeWidth - dColWidth)
                        txtSalesTaxSubtotal2.Width = CSng(dColWidth - dPadding)
                        txtSalesTax2Amount2.Left = CSng(dWholeWidth - dColWidth)
                        txtSalesTax2Amount2.Width = CSng(dColWidth - dPadding)
                        txtGrandTotal2.Left = CSng(dWholeWidth - dColWidth)
                        txtGrandTotal2.Width = CSng(dColWidth - dPadding)
                        txtContingency2.Left = CSng(dWholeWidth - dColWidth)
                        txtContingency2.Width = CSng(dColWidth - dPadding)
                        txtContGrandTotal2.Left = CSng(dWholeWidth - dColWidth)
                        txtContGrandTotal2.Width = CSng(dColWidth - dPadding)
                        dWholeWidth = dWholeWidth - dColWidth
                    Case 3
                        txtEstimateTotal3.Left = CSng(dWholeWidth - dColWidth)
                        txtEstimateTotal3.Width = CSng(dColWidth - dPadding)
                        txtSalesTaxAmount3.Left = CSng(dWholeWidth - dColWidth)
                        txtSalesTaxAmount3.Width = CSng(dColWidth - dPadding)
                        txtSalesTaxSubtotal3.Left = CSng(dWholeWidth - dColWidth)
                        txtSalesTaxSubtotal3.Width = CSng(dColWidth - dPadding)
                        txtSalesTax2Amount3.Left = CSng(dWholeWidth - dColWidth)
                        txtSalesTax2Amount3.Width = CSng(dColWidth - dPadding)
                        txtGrandTotal3.Left = CSng(dWholeWidth - dColWidth)
                        txtGrandTotal3.Width = CSng(dColWidth - dPadding)
                        txtContingency3.Left = CSng(dWholeWidth - dColWidth)
                        txtContingency3.Width = CSng(dColWidth - dPadding)
                        txtContGrandTotal3.Left = CSng(dWholeWidth - dColWidth)
                        txtContGrandTotal3.Width = CSng(dColWidth - dPadding)
                        dWholeWidth = dWholeWidth - dColWidth
                    Case 4
                        txtEstimateTotal4.Left = CSng(dWholeWidth - dColWidth)
                        txtEstimateTotal4.Width = CSng(dColWidth - dPadding)
                        txtSalesTaxAmount4.Left = CSng(dWholeWidth - dColWidth)
                        txtSalesTaxAmount4.Width = CSng(dColWidth - dPadding)
                        txtSalesTaxSubtotal4.Left = CSng(dWholeWidth - dColWidth)
                        txtSalesTaxSubtotal4.Width = CSng(dColWidth - dPadding)
                        txtSalesTax2Amount4.Left = CSng(dWholeWidth - dColWidth)
                        txtSalesTax2Amount4.Width = CSng(dColWidth - dPadding)
                        txtGrandTotal4.Left = CSng(dWholeWidth - dColWidth)
                        txtGrandTotal4.Width = CSng(dColWidth - dPadding)
                        txtContingency4.Left = CSng(dWholeWidth - dColWidth)
                        txtContingency4.Width = CSng(dColWidth - dPadding)
                        txtContGrandTotal4.Left = CSng(dWholeWidth - dColWidth)
                        txtContGrandTotal4.Width = CSng(dColWidth - dPadding)
                        dWholeWidth = dWholeWidth - dColWidth
                    Case 5
                        txtEstimateTotal5.Left = CSng(dWholeWidth - dColWidth)
                        txtEstimateTotal5.Width = CSng(dColWidth - dPadding)
                        txtSalesTaxAmount5.Left = CSng(dWholeWidth - dColWidth)
                        txtSalesTaxAmount5.Width = CSng(dColWidth - dPadding)
                        txtSalesTaxSubtotal5.Left = CSng(dWholeWidth - dColWidth)
                        txtSalesTaxSubtotal5.Width = CSng(dColWidth - dPadding)
                        txtSalesTax2Amount5.Left = CSng(dWholeWidth - dColWidth)
                        txtSalesTax2Amount5.Width = CSng(dColWidth - dPadding)
                        txtGrandTotal5.Left = CSng(dWholeWidth - dColWidth)
                        txtGrandTotal5.Width = CSng(dColWidth - dPadding)
                        txtContingency5.Left = CSng(dWholeWidth - dColWidth)
                        txtContingency5.Width = CSng(dColWidth - dPadding)
                        txtContGrandTotal5.Left = CSng(dWholeWidth - dColWidth)
                        txtContGrandTotal5.Width = CSng(dColWidth - dPadding)
                        dWholeWidth = dWholeWidth - dColWidth
                    Case 6
                        txtEstimateTotal6.Left = CSng(dWholeWidth - dColWidth)
                        txtEstimateTotal6.Width = CSng(dColWidth - dPadding)
                        txtSalesTaxAmount6.Left = CSng(dWholeWidth - dColWidth)
                        txtSalesTaxAmount6.Width = CSng(dColWidth - dPadding)
                        txtSalesTaxSubtotal6.Left = CSng(dWholeWidth - dColWidth)
                        txtSalesTaxSubtotal6.Width = CSng(dColWidth - dPadding)
                        txtSalesTax2Amount6.Left = CSng(dWholeWidth - dColWidth)
                        txtSalesTax2Amount6.Width = CSng(dColWidth - dPadding)
                        txtGrandTotal6.Left = CSng(dWholeWidth - dColWidth)
                        txtGrandTotal6.Width = CSng(dColWidth - dPadding)
                        txtContingency6.Left = CSng(dWholeWidth - dColWidth)
                        txtContingency6.Width = CSng(dColWidth - dPadding)
                        txtContGrandTotal6.Left = CSng(dWholeWidth - dColWidth)
                        txtContGrandTotal6.Width = CSng(dColWidth - dPadding)
                        dWholeWidth = dWholeWidth - dColWidth
                End Select

                ' The labels are re-placed on every pass, right-aligned 0.05 left of the current
                ' edge, so after the final pass they sit just left of the leftmost column. In the
                ' three-column example, a label 1.5 wide gets Left 4.096 - 0.05 - 1.5 = 2.546.
                lblEstimateTotal.Left = CSng(dWholeWidth - 0.05 - lblEstimateTotal.Width)
                txtSalesDescription.Left = CSng(dWholeWidth - 0.05 - txtSalesDescription.Width)
                lblSalesTaxSubtotal.Left = CSng(dWholeWidth - 0.05 - lblSalesTaxSubtotal.Width)
                txtSales2Description.Left = CSng(dWholeWidth - 0.05 - txtSales2Description.Width)
                lblGrandTotal.Left = CSng(dWholeWidth - 0.05 - lblGrandTotal.Width)
                lblContingency.Left = CSng(dWholeWidth - 0.05 - lblContingency.Width)
                lblContGrandTotal.Left = CSng(dWholeWidth - 0.05 - lblContGrandTotal.Width)

            Next

        End Sub


#End Region
#End Region

    End Class

End Namespace
