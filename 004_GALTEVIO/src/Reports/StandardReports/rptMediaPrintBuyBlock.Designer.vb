Namespace Reports.StandardReports
<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class rptMediaPrintBuyBlock
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

	Public ReportStartDate As Date
	Public ReportEndDate As Date
	Public ReportColumns As Hashtable
End Class
End Namespace
