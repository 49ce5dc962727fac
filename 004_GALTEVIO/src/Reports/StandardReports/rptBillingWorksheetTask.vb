' Lists budget tasks with their estimated figures (base plus approved change orders), actual costs
' and billing amounts, and for each task row whose BudgetTaskType is 2 it shows that task's
' billing transactions in a subreport. ReportStart lays out the column labels under three header
' labels and lines up the detail and total text boxes with them. Detail_Format fills each row,
' adds type-2 rows to running totals kept in fields, and loads the subreport from a query built by
' BuildSQL. GroupFooter2_Format writes those totals out. Callers set mlBillingKey, iBill and
' iChangesOnly before the report runs, because BuildSQL reads them for every type-2 row.
Namespace Reports.StandardReports
Public Class rptBillingWorksheetTask
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    ''' <summary>
    ''' When this is 1, BuildSQL keeps only transactions that have an EditorKey; any other value
    ''' drops that filter.
    ''' </summary>
    Public iChangesOnly As Integer = 0
    ''' <summary>
    ''' Running totals. Detail_Format adds to them only for rows whose BudgetTaskType is 2, and
    ''' GroupFooter2_Format copies them into the total text boxes.
    ''' </summary>
    Private mdTotEstHours As Double
    Private mdTotEstLabor As Double
    Private mdTotEstExpenses As Double
    Private mdTotActHours As Double
    Private mdTotActLabor As Double
    Private mdTotActExpenses As Double
    Private mdTotActOpenPO As Double
    Private mdTotBilled As Double
    Private mdTotToBill As Double
    Private mdTotVariance As Double
    ''' <summary>
    ''' When this is 1, billing action 1 joins -1 in the query's IN list; any other value selects
    ''' only -1.
    ''' </summary>
    Public iBill As Integer = 0
    ''' <summary>
    ''' One data-access object serves every detail row's transaction query, and its parameters are
    ''' cleared before each use.
    ''' </summary>
    Private d As New GALTEVIO.Framework.DAL
    ''' <summary>
    ''' Goes straight into the BillingKey filter of every transaction query.
    ''' </summary>
    Public mlBillingKey As Long

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        loadLanguage("{'txtActHours':{},'txtTotEstLabor':{},'txtOpenPO':{},'txtTotOpenPO':{},'txtVariance':{},'txtTotActLabor':{},'txtBilled':{},'txtTotVariance':{},'txtTotEstExpenses':{},'txtToBill':{},'txtActExpenses':{},'txtTotEstHours':{},'txtEstExpenses':{},'txtPercComp':{},'txtEstHours':{},'txtTotBilled':{},'txtTaskName':{},'txtEstLabor':{},'txtTotActExpenses':{},'txtTotActHours':{},'txtActLabor':{},'txtTotToBill':{}}")
    End Sub

    ''' <summary>
    ''' All column positions come from the Left, Top and Width of the three header labels, so moving
    ''' or resizing a header in the designer moves its whole group. Only four of the running totals
    ''' are zeroed here.
    ''' </summary>
    Private Sub rptBillingWorksheetTask_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ReportStart
        mdTotEstHours = 0
        mdTotEstLabor = 0
        mdTotEstExpenses = 0
        mdTotActExpenses = 0

        ' The three group headers share one row, and the column labels sit directly below them.
        Me.lblTopActual.Top = Me.lblTopBudget.Top
        Me.lblTopBilling.Top = Me.lblTopBudget.Top

        Me.lblTaskName.Top = Me.lblTopBudget.Top + Me.lblTopBudget.Height
        Me.lblEstHours.Top = Me.lblTaskName.Top
        Me.lblEstLabor.Top = Me.lblTaskName.Top
        Me.lblEstExpenses.Top = Me.lblTaskName.Top
        Me.lblPercComp.Top = Me.lblTaskName.Top
        Me.lblActHours.Top = Me.lblTaskName.Top
        Me.lblActLabor.Top = Me.lblTaskName.Top
        Me.lblOpenPO.Top = Me.lblTaskName.Top
        Me.lblActExpenses.Top = Me.lblTaskName.Top
        Me.lblToBill.Top = Me.lblTaskName.Top
        Me.lblBilled.Top = Me.lblTaskName.Top
        Me.lblVariance.Top = Me.lblTaskName.Top


        '--Set the label widths and left values
        Me.lblTaskName.Width = Me.lblTopBudget.Left - Me.lblTaskName.Left
        Me.lblEstHours.Left = Me.lblTopBudget.Left
        Me.lblEstLabor.Left = Me.lblEstHours.Left + Me.lblEstHours.Width
        Me.lblEstExpenses.Left = Me.lblEstLabor.Left + Me.lblEstLabor.Width
        Me.lblEstExpenses.Width = Me.lblTopBudget.Width - (Me.lblEstHours.Width + Me.lblEstLabor.Width)

        Me.lblPercComp.Left = Me.lblTopActual.Left
        Me.lblActHours.Left = Me.lblPercComp.Left + Me.lblPercComp.Width
        Me.lblActLabor.Left = Me.lblActHours.Left + Me.lblActHours.Width
        Me.lblOpenPO.Left = Me.lblActLabor.Left + Me.lblActLabor.Width
        Me.lblActExpenses.Left = Me.lblOpenPO.Left + Me.lblOpenPO.Width
        Me.lblActExpenses.Width = Me.lblTopActual.Width - (Me.lblPercComp.Width + Me.lblActHours.Width + Me.lblActLabor.Width + Me.lblOpenPO.Width)

        Me.lblBilled.Left = Me.lblTopBilling.Left
        Me.lblToBill.Left = Me.lblBilled.Left + Me.lblBilled.Width
        Me.lblVariance.Left = Me.lblToBill.Left + Me.lblToBill.Width
        Me.lblVariance.Width = Me.lblTopBilling.Width - (Me.lblBilled.Width + Me.lblToBill.Width)


        '--Group, Detail and Totals
        Me.txtTaskName.Left = Me.lblTaskName.Left
        Me.txtTaskName.Width = Me.lblTaskName.Width
        Me.txtEstHours.Left = Me.lblEstHours.Left
        Me.txtEstHours.Width = Me.lblEstHours.Width
        Me.txtTotEstHours.Left = Me.lblEstHours.Left
        Me.txtTotEstHours.Width = Me.lblEstHours.Width
        Me.txtEstLabor.Left = Me.lblEstLabor.Left
        Me.txtEstLabor.Width = Me.lblEstLabor.Width
        Me.txtTotEstLabor.Left = Me.lblEstLabor.Left
        Me.txtTotEstLabor.Width = Me.lblEstLabor.Width
        Me.txtEstExpenses.Left = Me.lblEstExpenses.Left
        Me.txtEstExpenses.Width = Me.lblEstExpenses.Width
        Me.txtTotEstExpenses.Left = Me.lblEstExpenses.Left
        Me.txtTotEstExpenses.Width = Me.lblEstExpenses.Width
        Me.txtPercComp.Left = Me.lblPercComp.Left
        Me.txtPercComp.Width = Me.lblPercComp.Width
        Me.txtActHours.Left = Me.lblActHours.Left
        Me.txtActHours.Width = Me.lblActHours.Width
        Me.txtTotActHours.Left = Me.lblActHours.Left
        Me.txtTotActHours.Width = Me.lblActHours.Width
        Me.txtActLabor.Left = Me.lblActLabor.Left
        Me.txtActLabor.Width = Me.lblActLabor.Width
        Me.txtTotActLabor.Left = Me.lblActLabor.Left
        Me.txtTotActLabor.Width = Me.lblActLabor.Width
        Me.txtActExpenses.Left = Me.lblActExpenses.Left
        Me.txtActExpenses.Width = Me.lblActExpenses.Width
        Me.txtTotActExpenses.Left = Me.lblActExpenses.Left
        Me.txtTotActExpenses.Width = Me.lblActExpenses.Width
        Me.txtOpenPO.Left = Me.lblOpenPO.Left
        Me.txtOpenPO.Width = Me.lblOpenPO.Width
        Me.txtTotOpenPO.Left = Me.lblOpenPO.Left
        Me.txtTotOpenPO.Width = Me.lblOpenPO.Width
        Me.txtBilled.Left = Me.lblBilled.Left
        Me.txtBilled.Width = Me.lblBilled.Width
        Me.txtTotBilled.Left = Me.lblBilled.Left
        Me.txtTotBilled.Width = Me.lblBilled.Width
        Me.txtToBill.Left = Me.lblToBill.Left
        Me.txtToBill.Width = Me.lblToBill.Width
        Me.txtTotToBill.Left = Me.lblToBill.Left
        Me.txtTotToBill.Width = Me.lblToBill.Width
        Me.txtVariance.Left = Me.lblVariance.Left
        Me.txtVariance.Width = Me.lblVariance.Width
        Me.txtTotVariance.Left = Me.lblVariance.Left
        Me.txtTotVariance.Width = Me.lblVariance.Width

    End Sub

    ''' <summary>
    ''' Fills one task row, adds type-2 rows to the totals, and decides whether the transaction
    ''' subreport is shown for this row.
    ''' </summary>
    Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format
        Dim sHours As Double
        Dim sAmt As Double
        Dim strTask As String
        Dim bToBillOnly As Boolean
        Dim iTaskKey As Long
        ' Rows of any other type are displayed but are neither added to the totals nor given a
        ' subreport.
        If m.OverrideNull(Me.Fields("BudgetTaskType").Value, 0) = 2 Then
            mdTotActHours += m.OverrideNull(Me.Fields("ActHours").Value, 0, 2)
            mdTotActLabor += m.OverrideNull(Me.Fields("ActualLabor").Value, 0, 2)
            mdTotActOpenPO += m.OverrideNull(Me.Fields("OpenPOAmt").Value, 0, 2)
            mdTotBilled += m.OverrideNull(Me.Fields("AmountBilled").Value, 0, 2)
            mdTotToBill += m.OverrideNull(Me.Fields("AmountToBeBilled").Value, 0, 2)
            mdTotVariance += m.OverrideNull(Me.Fields("AmountVariance").Value, 0, 2)
        End If
        ' Estimated hours are base hours plus approved change-order hours. The sum is converted
        ' through m.FormatNumber with 2 and back to Double, so the value that is displayed is the
        ' same value that is added to the total.
        sHours = m.OverrideNull(Me.Fields("EstHours").Value, 0, 2) + m.OverrideNull(Me.Fields("ApprovedCOHours").Value, 0, 2)
        sHours = CDbl(m.FormatNumber(sHours, Me.culture, 2))
        If m.OverrideNull(Me.Fields("BudgetTaskType").Value, 0) = 2 Then
            mdTotEstHours += sHours
        End If
        Me.txtEstHours.Value = sHours

        ' Estimated labor works the same way: base plus approved change-order labor.
        sAmt = m.OverrideNull(Me.Fields("EstLabor").Value, 0, 2) + m.OverrideNull(Me.Fields("ApprovedCOLabor").Value, 0, 2)
        sAmt = CDbl(m.FormatNumber(sAmt, Me.culture, 2))
        If m.OverrideNull(Me.Fields("BudgetTaskType").Value, 0) = 2 Then
            mdTotEstLabor += sAmt
        End If
        Me.txtEstLabor.Value = sAmt

        ' Estimated expenses work the same way: base plus approved change-order expense.
        sAmt = m.OverrideNull(Me.Fields("EstExpenses").Value, 0, 2) + m.OverrideNull(Me.Fields("ApprovedCOExpense").Value, 0, 2)
        sAmt = CDbl(m.FormatNumber(sAmt, Me.culture, 2))
        If m.OverrideNull(Me.Fields("BudgetTaskType").Value, 0) = 2 Then
            mdTotEstExpenses += sAmt
        End If
        Me.txtEstExpenses.Value = sAmt

        ' Actual expenses are the sum of misc costs, expense receipts and vouchers.
        sAmt = m.OverrideNull(Me.Fields("MiscCostAmt").Value, 0, 2) + m.OverrideNull(Me.Fields("ExpReceiptAmt").Value, 0, 2) + m.OverrideNull(Me.Fields("VoucherAmt").Value, 0, 2)
        sAmt = CDbl(m.FormatNumber(sAmt, Me.culture, 2))
        If m.OverrideNull(Me.Fields("BudgetTaskType").Value, 0) = 2 Then
            mdTotActExpenses += sAmt
        End If
        Me.txtActExpenses.Value = sAmt

        ' The task label is TaskID alone when the name is empty, the name alone when the ID is
        ' empty, and otherwise "ID - Name". Example: ID "100" and name "Design" give "100 -
        ' Design".
        If Len(m.OverrideNull(Me.Fields("TaskName").Value, "")) = 0 Then
            strTask = m.OverrideNull(Me.Fields("TaskID").Value, "")
        Else
            If Len(m.OverrideNull(Me.Fields("TaskID").Value, "")) = 0 Then
                strTask = m.OverrideNull(Me.Fields("TaskName").Value, "")
            Else
                strTask = m.OverrideNull(Me.Fields("TaskID").Value, "") & " - " & m.OverrideNull(Me.Fields("TaskName").Value, "")
            End If
        End If
        ' Each TaskLevel indents the label by 0.1, and the width shrinks by the same amount so the
        ' box still ends at the EstHours column. Example: level 3 gives left 0.3.
        txtTaskName.Left = 0.1 * m.OverrideNull(Me.Fields("TaskLevel").Value, 0)
        txtTaskName.Width = txtEstHours.Left - txtTaskName.Left
        Me.txtTaskName.Text = strTask

        ' This is set to True on every row, so the subreport always gets mbToBillOnly = True.
        bToBillOnly = True
        iTaskKey = m.OverrideNull(Me.Fields("TaskKey").Value, 0)
        ' A negative key becomes 0, which matches the query's ISNULL(TaskKey, 0) and so selects
        ' transactions that have no task.
        If iTaskKey < 0 Then iTaskKey = 0

        ' The subreport control is reused on every row. It is hidden whenever there is no data for
        ' the row, so it never shows a subreport left over from an earlier row.
        If m.OverrideNull(Me.Fields("BudgetTaskType").Value, 0) = 2 Then
            d.RemoveParameters(False)

            Dim strSQL As String = Me.BuildSQL(iTaskKey)
            Dim dv As DataView = d.ExecuteDataView(CommandType.Text, strSQL)
            If d.Populated = True Then
                Dim rpt As New rptBillingWorksheetDetail
                rpt.culture = Me.culture
                rpt.mbToBillOnly = bToBillOnly

                ' The detail subreport receives the transactions sorted by date.
                dv.Sort = "TransactionDate"
                rpt.DataSource = dv
                Me.srToBill.Visible = True
                Me.srToBill.Report = rpt
            Else
                Me.srToBill.Visible = False
            End If
        Else
            Me.srToBill.Visible = False
        End If

    End Sub
    ''' <summary>
    ''' Builds the transaction query for one task by concatenating mlBillingKey, the task key and
    ''' the action and editor filters into the SQL text.
    ''' </summary>
    Private Function BuildSQL(ByVal lTaskKey As Long) As String
        Dim strSQL As System.Text.StringBuilder = New System.Text.StringBuilder
        Dim strTypes As String
        'Add Time to the query

        strSQL.Append("select * from vBillingGetTransactions")
        strSQL.Append(" where BillingKey = " & Me.mlBillingKey)
        strSQL.Append(" and ISNULL(TaskKey, 0) = " & lTaskKey)

        'iBill
        '0=change
        '1=Bill
        '2=no action
        strTypes = "-1" '--Not TimeKey
        If iBill = 1 Then strTypes &= ",1"
        strSQL.Append(" AND BillingAction IN (" & strTypes & ") ")

        If iChangesOnly = 1 Then
            strSQL.Append(" AND EditorKey IS NOT NULL ")
        End If
        Return strSQL.ToString
    End Function
    ''' <summary>
    ''' Writes the running totals as text. Because Detail_Format adds to them row by row, the footer
    ''' shows the sums for all type-2 rows formatted before it.
    ''' </summary>
    Private Sub GroupFooter2_Format(sender As Object, e As EventArgs) Handles GroupFooter2.Format
        Me.txtTotActExpenses.Text = mdTotActExpenses
        Me.txtTotEstHours.Text = mdTotEstHours
        Me.txtTotEstExpenses.Text = mdTotEstExpenses
        Me.txtTotEstLabor.Text = mdTotEstLabor
        Me.txtTotActHours.Text = mdTotActHours
        Me.txtTotActLabor.Text = mdTotActLabor
        Me.txtTotOpenPO.Text = mdTotActOpenPO
        Me.txtTotBilled.Text = mdTotBilled
        Me.txtTotToBill.Text = mdTotToBill
        Me.txtTotVariance.Text = mdTotVariance

    End Sub
End Class
End Namespace
