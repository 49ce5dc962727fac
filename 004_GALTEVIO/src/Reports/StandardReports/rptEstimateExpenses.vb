Namespace Reports.StandardReports

    ''' <summary>
    ''' Layout of the expense lines of an estimate (rptEstimate, rptEstimateActualized, rptEstimateTasks): prints the fields of its data source.
    ''' </summary>
    Public Class rptEstimateExpenses
        Inherits GALTEVIO.Reports.Framework.FieldListReport

        Public mbRemoveCurrencyFormats As Boolean
        Public mbShowExpQuantity As Boolean = False
        Public mbShowExpRate As Boolean = False
        Public miHeaderBorderStyle As Short = 3
        Public lblExpense As New SectionReportModel.Label
        Public lblHours As New SectionReportModel.Label
        Public lblRate As New SectionReportModel.Label
        Public lblTotal As New SectionReportModel.Label

        Public Sub New()
            MyBase.New()
            lblExpense.Name = "lblExpense"
            GroupHeader1.Controls.Add(lblExpense)
            lblHours.Name = "lblHours"
            GroupHeader1.Controls.Add(lblHours)
            lblRate.Name = "lblRate"
            GroupHeader1.Controls.Add(lblRate)
            lblTotal.Name = "lblTotal"
            GroupHeader1.Controls.Add(lblTotal)
        End Sub

    End Class

End Namespace
