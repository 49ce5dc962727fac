Namespace Reports.StandardReports

    ''' <summary>
    ''' Layout of the time, expense and order detail of an invoice line (rptInvoiceLine): prints the fields of its data source.
    ''' </summary>
    Public Class rptInvoiceDetailSR
        Inherits GALTEVIO.Reports.Framework.FieldListReport

        Public moFlds As Hashtable
        Public mbRemoveCurrencyFormats As Boolean
        Public mlUserKey As Long
        Public miShowTimeSR As Short
        Public miShowExpenseSR As Short
        Public miShowIO As Short
        Public miShowBC As Short
        Public miTimeSummaryLevel As Short
        Public vTimeDetail As DataView
        Public vExpenseDetail As DataView
        Public vIODetail As DataView
        Public vBCDetail As DataView
        Public mlInvoiceLineKey As Long
        Public d As GALTEVIO.Framework.DAL
        Public s As GALTEVIO.Framework.DBSession
        Public mdPercentageSplit As Double
        Public miDetailsHeaderBorder As Integer
        Public miShowTime As Short
        Public miShowExpenses As Short
        Public miShowComments As Short
        Public miShowLaborHrs As Integer
        Public miShowLaborRate As Integer
        Public miShowTitle As Integer
        Public miGroupLaborDetailBy As Integer
        Public miShowExpDate As Integer
        Public miShowExpDescription As Integer
        Public miShowExpComments As Integer
        Public miShowExpItemDesc As Integer
        Public miShowExpQty As Integer
        Public miShowExpRate As Integer
        Public miShowExpNet As Integer
        Public miShowExpMarkup As Integer
        Public miShowExpGross As Integer
        Public miSortExpBy As Integer
        Public miGroupExpByItem As Integer

    End Class

End Namespace
