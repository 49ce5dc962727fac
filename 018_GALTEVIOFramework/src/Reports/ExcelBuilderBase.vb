' Base for reports exported as spreadsheets. run initialises the report and calls runExcelReport,
' which marks the export type, creates and initialises the builder, and lets the subclass fill it
' in buildSheet. The builder is passed to runReport only when no errors were recorded.
Namespace Reports
Public MustInherit Class ExcelBuilderBase
    Inherits StandardReportBase
    Protected xl As ExcelBuilder
    Protected datePrinted As String

    Protected Sub New()
    End Sub

    Protected MustOverride Sub buildSheet()

    Public Overrides Function run(request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        If Not MyBase.initReport(request, False) Then Return response
        runExcelReport()
        Return setResponse()
    End Function
    Protected Sub runExcelReport()
        parms("exportType") = ReportRunManager.exportType.EXCEL_BUILDER

        datePrinted = runMgr.datePrinted
        xl = New ExcelBuilder
        xl.init()
        buildSheet()
        If Not errorsExist Then
            rpt = xl
            runReport()
        End If
    End Sub
End Class
End Namespace
