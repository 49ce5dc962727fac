' Declares public start and end dates, a column table and a private PrevReportFields field for
' this report class.
Imports GrapeCity.ActiveReports.Document.Section
Imports GALTEVIO.Reports.Framework
Imports WJFramework
Namespace Reports.StandardReports
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class rptMediaPrintBuyCalendar
	Inherits ActiveReportBase

#Region "	Report Scope and Binding Variables	"
	Public ReportStartDate As Date
	Public ReportEndDate As Date
	''' <summary>
	''' Hashtable keys and values are untyped Object, so readers must cast each entry.
	''' </summary>
	Public ReportColumns As Hashtable
	Private prevFields As PrevReportFields
#End Region
End Class
End Namespace
