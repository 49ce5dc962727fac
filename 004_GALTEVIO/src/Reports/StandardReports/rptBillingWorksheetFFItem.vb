' Report detail band that, for each row, shows an estimated expense from the budget and
' change-order fields and an actual expense from the open purchase-order and actual-amount fields.
Imports GALTEVIO.Reports.Framework
Namespace Reports.StandardReports
Partial Public Class rptBillingWorksheetFFItem : Inherits ActiveReportBase	

    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        loadLanguage("{'txtRemaining':{},'txtItem':{},'txtPercentage':{},'txtActExp':{},'txtAmount':{},'txtEstExp':{},'txtBilled':{}}")
    End Sub

    ''' <summary>
    ''' Runs as each detail row is formatted, so both text boxes reflect that row's fields.
    ''' </summary>
    Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format
        Dim dBudget As Double
        Dim dSpent As Double

        dBudget = m.OverrideNull(Me.Fields("BudgetAmt").Value, 0, 2) + m.OverrideNull(Me.Fields("COAmt").Value, 0, 2)

        ' Open purchase orders count as spent together with actual amounts.
        dSpent = m.OverrideNull(Me.Fields("OpenPOAmt").Value, 0, 2) + m.OverrideNull(Me.Fields("ActAmt").Value, 0, 2)

        Me.txtEstExp.Text = m.FormatNumber(dBudget, culture, 2)
        Me.txtActExp.Text = m.FormatNumber(dSpent, culture, 2)

    End Sub

End Class
End Namespace
