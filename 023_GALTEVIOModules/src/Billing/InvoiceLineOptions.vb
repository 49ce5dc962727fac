Namespace Billing
    ''' <summary>
    ''' Invoice line types (1 summary, 2 detail) and display options (1 no detail, 2 sub item
    ''' details, 3 transactions), as tInvoiceLine stores them and the invoice reports read them.
    ''' </summary>
    Friend Module InvoiceLineOptions
        Public Const LINE_TYPE_SUMMARY As Integer = 1
        Public Const LINE_TYPE_DETAIL As Integer = 2
        Public Const LINE_DISPLAY_OPTION_NO_DETAIL As Integer = 1
        Public Const LINE_DISPLAY_OPTION_SUBITEM_DETAIL As Integer = 2
        Public Const LINE_DISPLAY_OPTION_TRANSACTIONS As Integer = 3
    End Module
End Namespace
