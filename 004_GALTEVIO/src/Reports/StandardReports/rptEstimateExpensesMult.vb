Namespace Reports.StandardReports

    ''' <summary>
    ''' Layout of the expense lines of an estimate with several expense columns (rptEstimate, rptEstimateActualized): prints the fields of its data source.
    ''' </summary>
    Public Class rptEstimateExpensesMult
        Inherits GALTEVIO.Reports.Framework.FieldListReport

        Public mbRemoveCurrencyFormats As Boolean
        Public miHeaderBorderStyle As Short = 3
        Public miNumExpenses As Integer = 0
        Public miExpenseOption() As Integer
        Public msExpenseLabel() As String
        Public miShowExpenseLabelsOnly As Integer = 0

    End Class

End Namespace
