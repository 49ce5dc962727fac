<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class rptGLAcctRecHeader
Inherits GALTEVIO.Reports.Framework.ActiveReportBase
	Public dvIncreases As DataView
	Public dvDecreases As DataView
End Class
