' Fills one row of a flat-fee billing worksheet per task. For each detail row, estimated hours,
' labor and expenses are added to their approved change-order amounts, actual labor and three
' expense sources are totaled, and all eight figures are written as two-decimal text. The task
' label is built from its ID and name and indented by task level.
Imports GrapeCity.ActiveReports
Imports WJFramework

Namespace Reports.StandardReports
Partial Public Class rptBillingWorksheetFFTask

    ' rptBillingWorksheetFFTask 
    '***********************************
    ' This Report is related to Billing
    ' Worksheet Report 
    ' For Flat Fee Billing only
    ' which displays information 
    ' Task wise . i.e. it will list
    '  contract line Drill-Down Task wise
    '*****************************************
    Public Sub New()
        MyBase.New()

        'This call is required by the ActiveReports Designer
        InitializeComponent()

        ' The list names thirteen text controls, including txtBilled, txtPercentage, txtRemaining
        ' and txtAmount, which Detail_Format never sets.
        Me.loadLanguage("{'txtEstLabor':{},'txtEstHrs':{},'txtBilled':{},'txtPercentage':{},'txtActTotal':{},'txtActHrs':{},'txtEstExp':{},'txtRemaining':{},'txtEstTotal':{},'txtTaskName':{},'txtActExp':{},'txtAmount':{},'txtActLabor':{}}")
    End Sub

    ''' <summary>
    ''' Runs as each detail row is formatted, so every figure comes from that row's fields alone.
    ''' </summary>
    Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format

        Dim EstHoursTotal As Double = m.OverrideNull(Me.Fields("EstHours").Value, 0.0R, 2) + m.OverrideNull(Me.Fields("ApprovedCOHours").Value, 0.0R, 2)
        Dim EstLaborTotal As Double = m.OverrideNull(Me.Fields("EstLabor").Value, 0.0R, 2) + m.OverrideNull(Me.Fields("ApprovedCOLabor").Value, 0.0R, 2)
        Dim EstExpTotal As Double = m.OverrideNull(Me.Fields("EstExpenses").Value, 0.0R, 2) + m.OverrideNull(Me.Fields("ApprovedCOExpense").Value, 0.0R, 2)

        ' Totals leave hours out: labor 1000 plus expenses 250 gives 1250.
        Dim EstTotal As Double = EstLaborTotal + EstExpTotal

        Dim ActHoursTotal As Double = m.OverrideNull(Me.Fields("ActHours").Value, 0.0R, 2)
        Dim ActLaborTotal As Double = m.OverrideNull(Me.Fields("ActualLabor").Value, 0.0R, 2)
        ' Actual expenses add receipts, miscellaneous costs and vouchers.
        Dim ActExpTotal As Double = m.OverrideNull(Me.Fields("ExpReceiptAmt").Value, 0.0R, 2) + m.OverrideNull(Me.Fields("MiscCostAmt").Value, 0.0R, 2) + m.OverrideNull(Me.Fields("VoucherAmt").Value, 0.0R, 2)

        Dim ActTotal As Double = ActLaborTotal + ActExpTotal


        Me.txtEstHrs.Text = m.FormatNumber(EstHoursTotal, culture, 2)
        Me.txtEstLabor.Text = m.FormatNumber(EstLaborTotal, culture, 2)
        Me.txtEstExp.Text = m.FormatNumber(EstExpTotal, culture, 2)
        Me.txtEstTotal.Text = m.FormatNumber(EstTotal, culture, 2)
        Me.txtActHrs.Text = m.FormatNumber(ActHoursTotal, culture, 2)
        Me.txtActLabor.Text = m.FormatNumber(ActLaborTotal, culture, 2)
        Me.txtActExp.Text = m.FormatNumber(ActExpTotal, culture, 2)
        Me.txtActTotal.Text = m.FormatNumber(ActTotal, culture, 2)


        Dim taskText As String = Nothing

        ' An empty name gives the ID alone, an empty ID gives the name alone, and both present
        ' give "ID - Name", e.g. "T10 - Design"; if both are empty the label stays empty.
        If Len(m.OverrideNull(Me.Fields("TaskName").Value, "")) = 0 Then
            taskText = m.OverrideNull(Me.Fields("TaskID").Value, "")
        Else

            If Len(m.OverrideNull(Me.Fields("TaskID").Value, "")) = 0 Then
                taskText = m.OverrideNull(Me.Fields("TaskName").Value, "")
            Else
                taskText = m.OverrideNull(Me.Fields("TaskID").Value, "") & " - " & m.OverrideNull(Me.Fields("TaskName").Value, "")
            End If

        End If

        ' Each task level indents the label by 0.1, so level 3 starts at 0.3. The width then ends
        ' the label where txtEstHrs begins, so deeper tasks get narrower labels.
        Me.txtTaskName.Left = CSng(0.1 * m.OverrideNull(Me.Fields("TaskLevel").Value, 0L))
        Me.txtTaskName.Width = Me.txtEstHrs.Left - Me.txtTaskName.Left
        Me.txtTaskName.Text = taskText

    End Sub

End Class
End Namespace
