Namespace Reports.StandardReports

    ''' <summary>
    ''' Layout of an estimate by billing item (rptEstimate, rptEstimateActualized): prints the fields of its data source.
    ''' </summary>
    Public Class rptEstimateBillingItems
        Inherits GALTEVIO.Reports.Framework.FieldListReport

        Public mbRemoveCurrencyFormats As Boolean
        Public mbShowQuantity As Boolean = False
        Public mbShowRate As Boolean = False
        Public mbShowDetail As Boolean = False
        Public mbBreakoutExpenses As Boolean = False
        Public miHeaderBorderStyle As Short = 3

    End Class

End Namespace
