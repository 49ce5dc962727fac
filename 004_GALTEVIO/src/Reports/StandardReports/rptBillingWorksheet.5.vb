' Builds the billing worksheet. At start it picks which columns show, their captions and their
' data fields from the option flags. For each project it then builds a filtered in-memory view of
' that project's transactions and hands it to a cost-detail subreport. Control runs from a project
' header (ProjectHeader or ProjectHeaderSummary, chosen by bShowTopBudgetSummary) to
' FormatProjectGroup and GetProjectDataView, which set rptView. Detail_Format then reads rptView
' to build the subreport, and Detail_AfterPrint adds that subreport's totals into three levels of
' accumulators. The two group headers label their bands by the chosen grouping field, with
' fallback text for empty values.
Imports GALTEVIO.Framework
Imports GrapeCity.ActiveReports
Imports GALTEVIO.Reports.Framework
Imports GrapeCity.ActiveReports.Extensibility.Rendering
Imports GALTEVIO.Extensions
Imports System.Drawing.Printing

Namespace Reports.StandardReports
Partial Public Class rptBillingWorksheet
    Inherits ActiveReportBase
    ''' <summary>
    ''' Detail_Format reuses this one connection for every project's budget query, resetting its
    ''' parameters before each call.
    ''' </summary>
    Private oDB As GALTEVIO.Framework.DAL = d

    Private Sub rptBillingWorksheet_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ReportStart
        ' An empty company logo leaves reportLogo as it was instead of replacing it with nothing.
        If glCompanyLogo.Length > 0 Then reportLogo = glCompanyLogo
        setLayout(Me, localize("|35834|Billing Worksheet|"), 1, "", 1, Nothing, "")

        ' Lets a grouping band split across pages rather than being pushed whole onto the next
        ' page.
        GroupHeader1.GroupKeepTogether = GrapeCity.ActiveReports.SectionReportModel.GroupKeepTogether.None

        ' The branches are exclusive and checked in order, so customizationSpark44 wins over
        ' customizationSideways, which wins over useBillingTitles. The first branch changes
        ' nothing and keeps the designed layout.
        If customizationSpark44 Then

        ElseIf customizationSideways Then
            ' The sideways layout hides the item column plus every cost, billed, status and total
            ' field in this section.
            TextBox40.Visible = False
            txtNetCost.Visible = False
            txtBilled.Visible = False
            txtStatus.Visible = False
            TextBox32.Visible = False
            TextBox33.Visible = False
            TextBox34.Visible = False
            TextBox35.Visible = False
            TextBox36.Visible = False
            TextBox37.Visible = False
            TextBox38.Visible = False
            TextBox39.Visible = False
            txtTotalCost.Visible = False
            txtTotalAmountBilled.Visible = False
        ElseIf useBillingTitles Then
            TextBox40.Text = localize("|35835|Item/Service|")
            ' With billing titles on, the column caption names billing titles only when rows are
            ' grouped by Item; other groupings keep the Item/Service caption.
            If sGroupBy = "Item" Then
                TextBox40.Text = localize("|35836|Billing Title|")
            End If
        Else
            TextBox40.Text = localize("|35835|Item/Service|")
        End If

        ' Exactly one header/footer pair stays in use. The summary pair replaces the plain project
        ' pair, and the other pair is hidden here for the whole run.
        If bShowTopBudgetSummary Then
            ProjectHeaderSummary.GroupKeepTogether = SectionReportModel.GroupKeepTogether.None
            ProjectHeader.Visible = False
            ProjectFooter.Visible = False

            ' The summary's billed and advance columns bind to tax-inclusive or tax-exclusive
            ' fields to match the sales-tax setting.
            If bIncludeSalesTaxOnInvoices Then
                TextBox37.DataField = "BilledAmount"
                TextBox38.DataField = "AdvanceBilled"
                TextBox39.DataField = "AdvanceBilledOpen"
            Else
                TextBox37.DataField = "BilledAmountNoTax"
                TextBox38.DataField = "AdvanceBilledNoTax"
                TextBox39.DataField = "AdvanceBilledOpenNoTax"
            End If

        Else
            ProjectHeader.GroupKeepTogether = SectionReportModel.GroupKeepTogether.None
            ProjectHeaderSummary.Visible = False
            ProjectFooterSummary.Visible = False
        End If

        ' Fills the customer caption once before the first record is formatted. Detail_Format
        ' refreshes it for each record.
        FormatClient()

        ' Binds each group header textbox to the field matching its grouping choice. An empty or
        ' unlisted choice leaves the binding untouched, and
        ' GroupHeader1_Format/GroupHeader2_Format overwrite the text anyway.
        Select Case sGroupHeaderBy
            Case ""
            Case "CustomerID"
                txtGroupHeader.DataField = "CustomerFullName"
            Case "AccountManagerName"
                txtGroupHeader.DataField = "AccountManagerName"
            Case "CampaignName"
                txtGroupHeader.DataField = "CampaignName"
            Case "SegmentName"
                txtGroupHeader.DataField = "SegmentName"
            Case "ProjectManagerName"
                txtGroupHeader.DataField = "ProjectManagerName"
        End Select
        Select Case sGroupHeaderBy2
            Case ""
            Case "CustomerID"
                txtGroupHeader2.DataField = "CustomerFullName"
            Case "AccountManagerName"
                txtGroupHeader2.DataField = "AccountManagerName"
            Case "CampaignName"
                txtGroupHeader2.DataField = "CampaignName"
            Case "SegmentName"
                txtGroupHeader2.DataField = "SegmentName"
            Case "ProjectManagerName"
                txtGroupHeader2.DataField = "ProjectManagerName"
        End Select


    End Sub


    ''' <summary>
    ''' Runs after each detail prints, once Detail_Format has set oRpt for that record. The same
    ''' subreport totals are added into three accumulator sets, one per level (suffix-less, suffix 2
    ''' and Grand), so each level sees every detail beneath it.
    ''' </summary>
    Private Sub Detail_AfterPrint(ByVal sender As Object, ByVal e As EventArgs) Handles Detail.AfterPrint

        mdTotalQuantity += oRpt.mdTotalQuantity
        mdTotalCost += oRpt.mdTotalCost
        mdTotalBillableCost += oRpt.mdTotalBillableCost
        mdTotalAmountBilled += oRpt.mdTotalAmountBilled
        mdTotalUnbilledAmount += oRpt.mdTotalUnbilledAmount
        mdTotalQuantity2 += oRpt.mdTotalQuantity
        mdTotalCost2 += oRpt.mdTotalCost
        mdTotalBillableCost2 += oRpt.mdTotalBillableCost
        mdTotalAmountBilled2 += oRpt.mdTotalAmountBilled
        mdTotalUnbilledAmount2 += oRpt.mdTotalUnbilledAmount
        mdGrandTotalQuantity += oRpt.mdTotalQuantity
        mdGrandTotalCost += oRpt.mdTotalCost
        mdGrandTotalBillableCost += oRpt.mdTotalBillableCost
        mdGrandTotalAmountBilled += oRpt.mdTotalAmountBilled
        mdGrandTotalUnbilledAmount += oRpt.mdTotalUnbilledAmount

    End Sub

    ''' <summary>
    ''' Rebuilds the cost-detail subreport for each record from rptView, which the project header
    ''' formatting has just filtered. When rptView is Nothing or filtered to zero rows, no new
    ''' subreport is assigned.
    ''' </summary>
    Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format
        FormatClient()

        Dim dv As DataView = Nothing
        If Me.rptView IsNot Nothing Then
            If rptView.Count > 0 Then
                ' Only the Item, TaskID and Title groupings fetch budget rows. For any other
                ' grouping, dv stays Nothing and the subreport gets no budget view.
                If sGroupBy = "Item" Or sGroupBy = "TaskID" Or sGroupBy = "Title" Then
                    oDB.RemoveParameters(False)
                    ' The stored procedure receives the current record's ProjectKey and the
                    ' grouping name as @BudgetType.
                    oDB.AddParameter("@ProjectKey", Me.Fields("ProjectKey").Value, 0, 0)
                    oDB.AddParameter("@BudgetType", sGroupBy, 0, 0)
                    dv = oDB.ExecuteDataView("spRptGroupBudget")
                End If

                ' A fresh subreport instance per record, so settings and totals from the previous
                ' project do not carry over.
                oRpt = New rptProjectCostDetail
                oRpt.reportExportType = reportExportType
                oRpt.setSubReportFonts(Me)
                oRpt.culture = culture
                ' The subreport reads the filtered per-project view as its data, and the
                ' unfiltered all-transactions view as a separate property.
                oRpt.DataSource = rptView
                oRpt.dvTransAll = rptViewAll
                oRpt.notToWrapDetail = notToWrap
                oRpt.sGroupBy = sGroupBy
                oRpt.dvBudget = dv
                oRpt.iViewCostRate = iViewCostRate
                oRpt.customizationSpark44 = customizationSpark44
                oRpt.customizationSideways = customizationSideways
                oRpt.useBillingTitles = useBillingTitles
                srCosts.Report = oRpt

            End If
        End If

    End Sub

    ''' <summary>
    ''' Builds the outer group caption from the current record. Every grouping has fallback text, so
    ''' an empty value never leaves a blank header.
    ''' </summary>
    Private Sub GroupHeader1_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles GroupHeader1.Format
        Dim s As String = ""
        Select Case sGroupHeaderBy
            Case ""
            Case "CustomerID"
                s = OverrideNull(Fields("CustomerFullName").Value, "")
                ' " - " is treated like an empty name: the customer name field can hold just the
                ' separator when both of its parts are blank.
                If s = "" Or s = " - " Then
                    s = localize("|35837|No|") & clientText
                End If
            Case "AccountManagerName"

                s = OverrideNull(Fields("AccountManagerName").Value, "")
                If s = "" Then
                    s = localize("|35838|No Account Manager|")
                End If
            Case "CampaignName"
                ' The caption shows "ID - Name" when a campaign ID exists, otherwise the name
                ' alone. For example, ID "C7" with an empty name gives "C7 - ". Only when both are
                ' empty is the no-campaign text used.
                If OverrideNull(Fields("CampaignID").Value, "") = "" Then
                    s = OverrideNull(Fields("CampaignName").Value, "")
                Else
                    s = OverrideNull(Fields("CampaignID").Value, "") & " - " & OverrideNull(Fields("CampaignName").Value, "")
                End If
                If s = "" Then
                    s = localize("|35839|No Campaign|")
                End If
            Case "SegmentName"
                s = OverrideNull(Fields("SegmentName").Value, "")
                If s = "" Then
                    s = localize("|35840|No Campaign Segment|")
                End If
            Case "ProjectManagerName"
                s = OverrideNull(Fields("ProjectManagerName").Value, "")
                If s = "" Then
                    s = localize("|0|No Project Manager|")
                End If
        End Select
        txtGroupHeader.Text = s

    End Sub
    ''' <summary>
    ''' Same captioning rules as GroupHeader1_Format, but driven by sGroupHeaderBy2 and written to
    ''' the second group header.
    ''' </summary>
    Private Sub GroupHeader2_Format(sender As Object, e As EventArgs) Handles GroupHeader2.Format
        Dim s As String = ""
        Select Case sGroupHeaderBy2
            Case ""
            Case "CustomerID"
                s = OverrideNull(Fields("CustomerFullName").Value, "")
                If s = "" Or s = " - " Then
                    s = localize("|35837|No|") & clientText
                End If
            Case "AccountManagerName"

                s = OverrideNull(Fields("AccountManagerName").Value, "")
                If s = "" Then
                    s = localize("|35838|No Account Manager|")
                End If
            Case "CampaignName"
                If OverrideNull(Fields("CampaignID").Value, "") = "" Then
                    s = OverrideNull(Fields("CampaignName").Value, "")
                Else
                    s = OverrideNull(Fields("CampaignID").Value, "") & " - " & OverrideNull(Fields("CampaignName").Value, "")
                End If
                If s = "" Then
                    s = localize("|35839|No Campaign|")
                End If
            Case "SegmentName"
                s = OverrideNull(Fields("SegmentName").Value, "")
                If s = "" Then
                    s = localize("|35840|No Campaign Segment|")
                End If
            Case "ProjectManagerName"
                s = OverrideNull(Fields("ProjectManagerName").Value, "")
                If s = "" Then
                    s = localize("|0|No Project Manager|")
                End If
        End Select
        txtGroupHeader2.Text = s
    End Sub
    ''' <summary>
    ''' Sets the customer textbox, using the text "None " when the name is empty or only the " - "
    ''' separator.
    ''' </summary>
    Private Sub FormatClient()
        Dim s As String = OverrideNull(Fields("CustomerFullName").Value, "")
        If s = "" Or s = " - " Then s = "None "
        txtCustomerName.Text = s
    End Sub

    Private Sub ProjectHeader_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles ProjectHeader.Format
        ' Only the header pair chosen in ReportStart loads the project data. This guard keeps
        ' FormatProjectGroup from running for the hidden plain header.
        If bShowTopBudgetSummary = False Then
            FormatProjectGroup()
        End If
        ' notToWrap keeps these header fields on a single line instead of growing the section.
        If notToWrap Then
            txtCustomerName.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            txtProjectName.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            txtAccountManagerName.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            txtProjectStatus.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
        End If
        If bMultiCurrency Then
            txtCurrency.Visible = True
        End If

    End Sub

    Private Sub ProjectHeaderSummary_Format(sender As Object, e As EventArgs) Handles ProjectHeaderSummary.Format
        ' Mirror of ProjectHeader_Format for the summary header, with its own textboxes and
        ' currency field.
        If bShowTopBudgetSummary Then
            FormatProjectGroup()
        End If
        If notToWrap Then
            TextBox12.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            TextBox6.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            TextBox9.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            TextBox7.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
        End If
        If bMultiCurrency Then
            txtCurrencySummary.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' First makes the project sections, Detail and GroupFooter1 visible again, because the
    ''' previous project may have hidden them. It then loads this project's transactions and filters
    ''' them. An empty result hides the detail and, with bHideProjectNoTrans, the whole project
    ''' group.
    ''' </summary>
    Private Sub FormatProjectGroup()
        If bShowTopBudgetSummary Then
            ProjectHeaderSummary.Visible = True
            ProjectFooterSummary.Visible = True
        Else
            ProjectHeader.Visible = True
            ProjectFooter.Visible = True
        End If
        Detail.Visible = True
        GroupFooter1.Visible = True

        Dim s As String = ""
        ' mlProjectKey must be set before GetProjectDataView, which filters dvTrans by it.
        Me.mlProjectKey = CLng(Me.Fields("ProjectKey").Value)

        GetProjectDataView()
        GetProjectDataViewAll()

        ' The filter is assembled piece by piece, joined with " AND ". For example, unbilled-only
        ' plus hide-labor gives "AmountBilled = 0 AND  Type <> 'LABOR'". An empty string clears
        ' any filter left from the previous project.
        If bUnbilledOnly Then
            s = "AmountBilled = 0"
        End If
        If sInvoiceNumber.Length > 0 Then
            If s.Length > 0 Then s &= " AND "
            ' Single quotes in the invoice number are doubled so the value stays one string
            ' literal inside the DataView filter expression.
            s &= " BillingInvoiceNumber = '" & sInvoiceNumber.Replace("'", "''") & "'"
        End If
        If bHideLabor Then
            If s.Length > 0 Then s &= " AND "
            s &= " Type <> 'LABOR'"
        End If
        If bHideExpenses Then
            If s.Length > 0 Then s &= " AND "
            ' Expense reports, miscellaneous costs and vouchers are all removed together as
            ' expenses.
            s &= " (Type <> 'EXPRPT' AND Type <> 'MISCCOST' AND Type <> 'VOUCHER')"
        End If

        If Not rptView Is Nothing Then
            rptView.RowFilter = s
            ' Count is read after RowFilter is applied, so it counts only the rows that pass the
            ' filters.
            If rptView.Count = 0 Then
                Detail.Visible = False
                If bHideProjectNoTrans Then
                    If bShowTopBudgetSummary Then
                        ProjectHeaderSummary.Visible = False
                        ProjectFooterSummary.Visible = False
                        GroupFooter1.Visible = False
                    Else
                        ProjectHeader.Visible = False
                        ProjectFooter.Visible = False
                        GroupFooter1.Visible = False
                    End If
                End If
            End If
        Else
            Detail.Visible = False
            If bHideProjectNoTrans Then
                If bShowTopBudgetSummary Then
                    ProjectHeaderSummary.Visible = False
                    ProjectFooterSummary.Visible = False
                    GroupFooter1.Visible = False
                Else
                    ProjectHeader.Visible = False
                    ProjectFooter.Visible = False
                    GroupFooter1.Visible = False
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Narrows dvTrans to the current project and copies its rows into a new table with a fixed set
    ''' of columns, then exposes that copy as rptView. The dvTrans filter stays set after this
    ''' method returns.
    ''' </summary>
    Private Sub GetProjectDataView()
        dvTrans.RowFilter = "ProjectKey = " & mlProjectKey
        Dim tmpTable As New DataTable
        Dim r As DataRow
        Dim rv As DataRowView

        With tmpTable.Columns
            .Add("ProjectKey", Type.GetType("System.Int64"))
            .Add("TransactionDate", Type.GetType("System.DateTime"))
            .Add("TransactionDate2", Type.GetType("System.DateTime"))
            .Add("TranKey", Type.GetType("System.String"))
            .Add("Type", Type.GetType("System.String"))
            .Add("TypeName", Type.GetType("System.String"))
            .Add("VoucherID", Type.GetType("System.Int64"))
            .Add("TaskID", Type.GetType("System.String"))
            .Add("TaskName", Type.GetType("System.String"))
            .Add("ItemID", Type.GetType("System.String"))
            .Add("ItemName", Type.GetType("System.String"))
            .Add("TitleID", Type.GetType("System.String"))
            .Add("TitleName", Type.GetType("System.String"))
            .Add("TaskKey", Type.GetType("System.Int64"))
            .Add("ItemKey", Type.GetType("System.Int64"))
            .Add("TitleKey", Type.GetType("System.Int64"))
            .Add("ItemIDType", Type.GetType("System.String"))
            .Add("SegmentName", Type.GetType("System.String"))
            .Add("Quantity", Type.GetType("System.Decimal"))
            .Add("TotalCost", Type.GetType("System.Decimal"))
            .Add("BillableCost", Type.GetType("System.Decimal"))
            .Add("AmountBilled", Type.GetType("System.Decimal"))
            ' The GroupBudget and GroupRemaining columns exist in the schema, but the loop below
            ' never assigns them, so every row holds DBNull there.
            .Add("GroupBudgetQ", Type.GetType("System.Decimal"))
            .Add("GroupBudgetN", Type.GetType("System.Decimal"))
            .Add("GroupBudgetG", Type.GetType("System.Decimal"))
            .Add("GroupRemainingQ", Type.GetType("System.Decimal"))
            .Add("GroupRemainingN", Type.GetType("System.Decimal"))
            .Add("GroupRemainingG", Type.GetType("System.Decimal"))
            .Add("Description", Type.GetType("System.String"))
            .Add("BillingInvoiceNumber", Type.GetType("System.String"))
            .Add("BillingStatus", Type.GetType("System.String"))
            .Add("Comments", Type.GetType("System.String"))

        End With

        ' Copies column by column, so the new table's typed columns must accept the source values.
        ' A DBNull from the source is stored as DBNull.
        For Each rv In dvTrans
            r = tmpTable.NewRow
            r("ProjectKey") = rv("ProjectKey")
            r("TransactionDate") = rv("TransactionDate")
            r("TransactionDate2") = rv("TransactionDate2")
            r("TranKey") = rv("TranKey")
            r("Type") = rv("Type")
            r("TypeName") = rv("TypeName")
            r("VoucherID") = rv("VoucherID")
            r("TaskID") = rv("TaskID")
            r("TaskName") = rv("TaskName")
            r("ItemID") = rv("ItemID")
            r("ItemName") = rv("ItemName")
            r("TitleID") = rv("TitleID")
            r("TitleName") = rv("TitleName")
            r("TaskKey") = rv("TaskKey")
            r("ItemKey") = rv("ItemKey")
            r("TitleKey") = rv("TitleKey")
            r("ItemIDType") = rv("ItemIDType")
            r("SegmentName") = rv("SegmentName")
            r("Quantity") = rv("Quantity")
            r("TotalCost") = rv("TotalCost")
            r("BillableCost") = rv("BillableCost")
            r("AmountBilled") = rv("AmountBilled")
            r("Description") = rv("Description")
            r("BillingInvoiceNumber") = rv("BillingInvoiceNumber")
            r("BillingStatus") = rv("BillingStatus")
            r("Comments") = rv("Comments")
            tmpTable.Rows.Add(r)
        Next
        ' Using a copy's default view means the RowFilter later applied to rptView in
        ' FormatProjectGroup does not touch dvTrans or its table.
        Me.rptView = tmpTable.Copy.DefaultView
    End Sub

End Class
End Namespace
