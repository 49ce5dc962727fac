' Builds the data and footer totals for a billing worksheet report built on ActiveReports.
' GetProjectDataViewAll narrows the shared transaction view to one project and stores a detached
' copy of those rows in rptViewAll. The two group footers and the report footer each move running
' totals from class fields into their text boxes and then zero those fields. The grouping field
' names in sGroupHeaderBy and sGroupHeaderBy2 decide whether the total and grand-total controls
' are shown. The customizationSideways flag decides whether the cost and amount-billed columns are
' shown.
Imports GrapeCity.ActiveReports.Document.Section
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Export.Pdf
Imports System.Web
Imports System.Data.SqlClient
Imports GALTEVIO.Data

Namespace Reports.StandardReports
Partial Public Class rptBillingWorksheet
	Inherits Framework.ActiveReportBase

#Region " Workpaper Settings "
    'Standard Workpaper Section

#End Region

#Region " Variable declaration "

    'FoxBase - Sub Total Variables

    'FoxBase - Grand Total Variables
#End Region

#Region "property"

#End Region

#Region "Properties for footers"

#End Region

    ''' <summary>
    ''' Copies the rows of dvTransAll for the current project, mlProjectKey, into a new table with a
    ''' fixed set of 25 typed columns, and exposes that table through rptViewAll.
    ''' </summary>
    Private Sub GetProjectDataViewAll()
        ' The filter is built by string concatenation, so a key of 42 gives "ProjectKey = 42". The
        ' filter stays set on dvTransAll after this method returns, so any later reader of
        ' dvTransAll sees only this project's rows.
        dvTransAll.RowFilter = "ProjectKey = " & mlProjectKey

        ' Column names must match the source view's column names, because the loop below copies
        ' each value by name. A name missing from dvTransAll makes the row indexer throw.
        Dim tmptbl = New DataTable
        Dim newRow As DataRow
        Dim viewRow As DataRowView
        With tmptbl.Columns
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
            .Add("Quantity", Type.GetType("System.Decimal"))
            .Add("TotalCost", Type.GetType("System.Decimal"))
            .Add("BillableCost", Type.GetType("System.Decimal"))
            .Add("AmountBilled", Type.GetType("System.Decimal"))
            .Add("Description", Type.GetType("System.String"))
            .Add("BillingInvoiceNumber", Type.GetType("System.String"))
            .Add("BillingStatus", Type.GetType("System.String"))
            .Add("Comments", Type.GetType("System.String"))
        End With

        ' Walks only the rows that pass the filter above. If no row matches, the loop does nothing
        ' and rptViewAll becomes a view over an empty table that still has all the columns.
        For Each viewRow In dvTransAll
            newRow = tmptbl.NewRow
            newRow.Item("ProjectKey") = viewRow("ProjectKey")
            newRow.Item("TransactionDate") = viewRow("TransactionDate")
            newRow.Item("TransactionDate2") = viewRow("TransactionDate2")
            newRow.Item("TranKey") = viewRow("TranKey")
            newRow.Item("Type") = viewRow("Type")
            newRow.Item("TypeName") = viewRow("TypeName")
            newRow.Item("VoucherID") = viewRow("VoucherID")
            newRow.Item("TaskID") = viewRow("TaskID")
            newRow.Item("TaskName") = viewRow("TaskName")
            newRow.Item("ItemID") = viewRow("ItemID")
            newRow.Item("ItemName") = viewRow("ItemName")
            newRow.Item("TitleID") = viewRow("TitleID")
            newRow.Item("TitleName") = viewRow("TitleName")
            newRow.Item("TaskKey") = viewRow("TaskKey")
            newRow.Item("ItemKey") = viewRow("ItemKey")
            newRow.Item("TitleKey") = viewRow("TitleKey")
            newRow.Item("ItemIDType") = viewRow("ItemIDType")
            newRow.Item("Quantity") = viewRow("Quantity")
            newRow.Item("TotalCost") = viewRow("TotalCost")
            newRow.Item("BillableCost") = viewRow("BillableCost")
            newRow.Item("AmountBilled") = viewRow("AmountBilled")
            newRow.Item("Description") = viewRow("Description")
            newRow.Item("BillingInvoiceNumber") = viewRow("BillingInvoiceNumber")
            newRow.Item("BillingStatus") = viewRow("BillingStatus")
            newRow.Item("Comments") = viewRow("Comments")
            tmptbl.Rows.Add(newRow)
        Next viewRow

        ' The view is taken over a copy of the table, so it does not depend on the local table
        ' built here.
        rptViewAll = tmptbl.Copy.DefaultView
    End Sub

    ''' <summary>
    ''' Shows or hides the first-level subtotal and grand-total controls, writes the first-level
    ''' running totals, and then zeroes them for the next group.
    ''' </summary>
    Private Sub GroupFooter1_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles GroupFooter1.Format
        ' Totals are shown only when the first grouping is one of these five field names. For any
        ' other grouping, every control listed in the Else branch is hidden.
        If sGroupHeaderBy = "CustomerID" _
            Or sGroupHeaderBy = "AccountManagerName" _
            Or sGroupHeaderBy = "CampaignName" _
            Or sGroupHeaderBy = "SegmentName" _
            Or sGroupHeaderBy = "ProjectManagerName" Then
            Me.txtTotalLabel.Visible = True
            Me.txtGrandTotalLabel.Visible = True
            Me.txtTotalQuanitity.Visible = True
            Me.txtGrandTotalQuantity.Visible = True
            Me.txtTotalBillableCost.Visible = True
            Me.txtGrandTotalBillableCost.Visible = True
            Me.txtTotalUnbilledAmount.Visible = True
            Me.txtTotalUnbilledLabel.Visible = True
            Me.txtGrandTotalUnbilledLabel.Visible = True
            ' When customizationSideways is True, the cost and amount-billed controls are not
            ' touched here. They keep whatever visibility they already had.
            If (Not customizationSideways) Then
                Me.txtTotalCost.Visible = True
                Me.txtGrandTotalCost.Visible = True
                Me.txtTotalAmountBilled.Visible = True
                Me.txtGrandTotalAmountBilled.Visible = True
            End If
        Else
            ' The grand-total controls are hidden here too, so they depend on this footer's
            ' grouping as well as on the report footer.
            Me.txtTotalLabel.Visible = False
            Me.txtGrandTotalLabel.Visible = False
            Me.txtTotalQuanitity.Visible = False
            Me.txtGrandTotalQuantity.Visible = False
            Me.txtTotalCost.Visible = False
            Me.txtGrandTotalCost.Visible = False
            Me.txtTotalBillableCost.Visible = False
            Me.txtGrandTotalBillableCost.Visible = False
            Me.txtTotalAmountBilled.Visible = False
            Me.txtGrandTotalAmountBilled.Visible = False
            Me.txtTotalUnbilledAmount.Visible = False
            Me.txtTotalUnbilledLabel.Visible = False
            Me.txtGrandTotalUnbilledLabel.Visible = False
        End If

        ' The label is a localized prefix followed by the text currently in the group header. A
        ' header reading "North" yields the localized prefix followed by "North".
        Me.txtTotalLabel.Value = localize("|35841|Totals for |") & txtGroupHeader.Text
        ' Values are written even when the controls are hidden, so the running fields are always
        ' consumed and reset.
        Me.txtTotalQuanitity.Value = mdTotalQuantity
        Me.txtTotalCost.Value = mdTotalCost
        Me.txtTotalBillableCost.Value = mdTotalBillableCost
        Me.txtTotalAmountBilled.Value = mdTotalAmountBilled
        Me.txtTotalUnbilledAmount.Value = mdTotalUnbilledAmount

        ' Zeroing after display means anything that adds to these fields next starts the following
        ' group from 0.
        mdTotalQuantity = 0
        mdTotalCost = 0
        mdTotalBillableCost = 0
        mdTotalAmountBilled = 0
        mdTotalUnbilledAmount = 0
    End Sub

    ''' <summary>
    ''' Mirrors GroupFooter1 for the second grouping level. It uses sGroupHeaderBy2, the controls
    ''' suffixed 2, and the mdTotal…2 running fields.
    ''' </summary>
    Private Sub GroupFooter2_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles GroupFooter2.Format
        If sGroupHeaderBy2 = "CustomerID" _
            Or sGroupHeaderBy2 = "AccountManagerName" _
            Or sGroupHeaderBy2 = "CampaignName" _
            Or sGroupHeaderBy2 = "SegmentName" _
            Or sGroupHeaderBy2 = "ProjectManagerName" Then
            Me.txtTotalLabel2.Visible = True
            ' The grand-total controls are shared with GroupFooter1. Each footer's Format event
            ' overwrites their visibility, so the footer formatted last decides whether they show.
            Me.txtGrandTotalLabel.Visible = True
            Me.txtTotalQuanitity2.Visible = True
            Me.txtGrandTotalQuantity.Visible = True
            Me.txtTotalBillableCost2.Visible = True
            Me.txtGrandTotalBillableCost.Visible = True
            Me.txtTotalUnbilledAmount2.Visible = True
            Me.txtTotalUnbilledLabel2.Visible = True
            Me.txtGrandTotalUnbilledLabel.Visible = True
            If (Not customizationSideways) Then
                Me.txtTotalCost2.Visible = True
                Me.txtGrandTotalCost.Visible = True
                Me.txtTotalAmountBilled2.Visible = True
                Me.txtGrandTotalAmountBilled.Visible = True
            End If
        Else
            Me.txtTotalLabel2.Visible = False
            Me.txtGrandTotalLabel.Visible = False
            Me.txtTotalQuanitity2.Visible = False
            Me.txtGrandTotalQuantity.Visible = False
            Me.txtTotalCost2.Visible = False
            Me.txtGrandTotalCost.Visible = False
            Me.txtTotalBillableCost2.Visible = False
            Me.txtGrandTotalBillableCost.Visible = False
            Me.txtTotalAmountBilled2.Visible = False
            Me.txtGrandTotalAmountBilled.Visible = False
            Me.txtTotalUnbilledAmount2.Visible = False
            Me.txtTotalUnbilledLabel2.Visible = False
            Me.txtGrandTotalUnbilledLabel.Visible = False
        End If

        ' Builds the same localized prefix, joined to the second-level group header text.
        Me.txtTotalLabel2.Value = localize("|35841|Totals for |") & txtGroupHeader2.Text
        Me.txtTotalQuanitity2.Value = mdTotalQuantity2
        Me.txtTotalCost2.Value = mdTotalCost2
        Me.txtTotalBillableCost2.Value = mdTotalBillableCost2
        Me.txtTotalAmountBilled2.Value = mdTotalAmountBilled2
        Me.txtTotalUnbilledAmount2.Value = mdTotalUnbilledAmount2


        ' Resets only the second-level running fields. The first-level and grand-total fields are
        ' left untouched here.
        mdTotalQuantity2 = 0
        mdTotalCost2 = 0
        mdTotalBillableCost2 = 0
        mdTotalAmountBilled2 = 0
        mdTotalUnbilledAmount2 = 0

    End Sub


    ''' <summary>
    ''' Writes the report-wide grand totals into their text boxes. Visibility is not set here; it
    ''' comes from the group footers above.
    ''' </summary>
    Private Sub ReportFooter_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles ReportFooter.Format
        ' The txtGrandTotalUnbilledAmount value is set here, although neither group footer changes
        ' that control's visibility.
        Me.txtGrandTotalQuantity.Value = mdGrandTotalQuantity
        Me.txtGrandTotalCost.Value = mdGrandTotalCost
        Me.txtGrandTotalBillableCost.Value = mdGrandTotalBillableCost
        Me.txtGrandTotalAmountBilled.Value = mdGrandTotalAmountBilled
        Me.txtGrandTotalUnbilledAmount.Value = mdGrandTotalUnbilledAmount

        ' Zeroing the grand totals after output means a second run of the same report instance
        ' begins from 0 instead of adding to the previous run's figures.
        mdGrandTotalQuantity = 0
        mdGrandTotalCost = 0
        mdGrandTotalBillableCost = 0
        mdGrandTotalAmountBilled = 0
        mdGrandTotalUnbilledAmount = 0
    End Sub

End Class
End Namespace
