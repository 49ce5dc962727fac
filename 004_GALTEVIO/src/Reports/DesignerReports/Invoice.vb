Imports System.Data
Imports GrapeCity.ActiveReports.SectionReportModel
Imports GALTEVIO.Reports.Components

Namespace Reports.DesignerReports
Partial Public Class Invoice
    Inherits DesignerReportBase
    Private invoiceKey As Long
    Private layoutKey As Long
    Private percentageSplit As Double

    'Primary Subreport bands
    Dim otherTaxes, allTaxes, expenses, broadcastOrders As SubReport
    'Subtotal group reports
    Private boGroupsLoaded As Boolean = False
    Dim insertionOrders As SubReport
    'Subtotal group reports
    Private ioGroupsLoaded As Boolean = False
    Dim time, serivceItemBalanceForward As SubReport
    'Primary details/headers-footers
    Private WithEvents serviceItemDetail As Section

    'Primary dataviews
    Private dvOtherTaxes, dvAllTaxes, dvServiceItems As DataView

    'subtotal group map
    Private htSubtotalGroupMap As Hashtable

    'Standard property values
    Private defaultColor As Drawing.Color
    Private defaultFont As Drawing.Font

    'Field names

    'Introduced to allow track, via email, which reports from the same data object are
    'not the same report due to an override report setting has been changed after the 
    'object report was generated.
    Public instanceKey As Long
    Public iteration As Long 'Iteration # for the report.

    'This flag is set by the calling parent to indicate the report is being created for an
    'email log.
    Public emailedInvoice As Boolean = False

    ''' <summary>
    ''' The field initializer runs once per report instance, so the setting is read at construction.
    ''' A later change to the app setting affects only reports created afterward.
    ''' </summary>
    Public performanceLoggingOn As Boolean = u.OverrideBlank(u.GetAppSetting("PerformanceLogging"), False, "")
    Private perfLogger As New GALTEVIO.Framework.Functions
    Private ReadOnly Property report As GALTEVIO.Reports.Framework.ReportDesigner.DesignerActiveReportBase
        Get
            Return de.report
        End Get
    End Property

#Region "Subtotal Headers/Footers"

    ''' <summary>
    ''' Three sets of five header/footer pairs, one pair per subtotal level from 1 to 5. Because
    ''' they are declared WithEvents, assigning a new section to one of these fields moves any
    ''' Handles-bound handlers to that section.
    ''' </summary>
    Private WithEvents subtotalHeader1 As GroupHeader
    Private WithEvents subtotalFooter1 As GroupFooter
    Private WithEvents subtotalHeader2 As GroupHeader
    Private WithEvents subtotalFooter2 As GroupFooter
    Private WithEvents subtotalHeader3 As GroupHeader
    Private WithEvents subtotalFooter3 As GroupFooter
    Private WithEvents subtotalHeader4 As GroupHeader
    Private WithEvents subtotalFooter4 As GroupFooter
    Private WithEvents subtotalHeader5 As GroupHeader
    Private WithEvents subtotalFooter5 As GroupFooter
    Private WithEvents ioSubtotalHeader1 As GroupHeader
    Private WithEvents ioSubtotalFooter1 As GroupFooter
    Private WithEvents ioSubtotalHeader2 As GroupHeader
    Private WithEvents ioSubtotalFooter2 As GroupFooter
    Private WithEvents ioSubtotalHeader3 As GroupHeader
    Private WithEvents ioSubtotalFooter3 As GroupFooter
    Private WithEvents ioSubtotalHeader4 As GroupHeader
    Private WithEvents ioSubtotalFooter4 As GroupFooter
    Private WithEvents ioSubtotalHeader5 As GroupHeader
    Private WithEvents ioSubtotalFooter5 As GroupFooter
    Private WithEvents boSubtotalHeader1 As GroupHeader
    Private WithEvents boSubtotalFooter1 As GroupFooter
    Private WithEvents boSubtotalHeader2 As GroupHeader
    Private WithEvents boSubtotalFooter2 As GroupFooter
    Private WithEvents boSubtotalHeader3 As GroupHeader
    Private WithEvents boSubtotalFooter3 As GroupFooter
    ''' <summary>
    ''' Matches the five pairs declared for each set above. A deeper level would have no section to
    ''' use unless another pair were declared in every set.
    ''' </summary>
    Private Const maxSubtotalGroupDepth As Integer = 5

#End Region

End Class
End Namespace
