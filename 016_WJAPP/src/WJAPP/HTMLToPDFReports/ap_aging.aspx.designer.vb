Option Strict On
Option Explicit On

Imports WJAPP.Framework
Imports GALTEVIO.Reports

Namespace WJAPP.HTMLToPDFReports
Partial Public Class ap_aging
    Inherits HTMLToPDFReportBase

    Protected i As Long
    Protected summaryView As Boolean = False
    Protected dvProjects As DataView
    Protected useOffice As Boolean
    Protected useGLCompany As Boolean
    Protected useClass As Boolean
    Protected days1 As Integer
    Protected days2 As Integer
    Protected days3 As Integer
    Protected notToWrap As Boolean = False
    Protected glCompanyKey As Long
    Protected agingDateOption As Integer
    Protected hideGroupByOffice As Boolean
    Protected multiCurrency As Integer
    Public AEView As Boolean = False
    Public AEViewPageBreak As Boolean = False
    Public groupByOffice As Boolean = True
    Public autoNbrVisible As Boolean

    Protected totalFields As String = "NetAmount,Period0,Period1,Period2,Period3"
    Protected grpOffice As Grouping
    Protected grpAE As Grouping
    Protected grpVendor As Grouping

End Class
End Namespace
