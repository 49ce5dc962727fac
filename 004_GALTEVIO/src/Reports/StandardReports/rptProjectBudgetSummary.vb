' Adds two fields to a report class derived from ActiveReportBase.
Option Strict Off
Option Explicit On

Imports GALTEVIO.Reports.Framework

Namespace Reports.StandardReports
    Partial Public Class rptProjectBudgetSummary
        Inherits ActiveReportBase

        ''' <summary>
        ''' Public, so code outside the class can assign it.
        ''' </summary>
        Public miIncludeAdvBill As Short

#Region "ActiveReports Designer generated code"
#End Region

        Private msInvoiceField As String

    End Class

End Namespace
