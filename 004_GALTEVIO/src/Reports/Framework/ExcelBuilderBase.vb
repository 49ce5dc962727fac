' Base for reports built with ExcelBuilder. run initialises the report; runExcelReport then
' creates and initialises the builder and lets the subclass fill it in buildSheet. The builder
' goes to runReport as rpt only when buildSheet recorded no errors.
Option Explicit On

Namespace Reports.Framework

    Public MustInherit Class ExcelBuilderBase
        Inherits StandardReportBase

        Protected xl As ExcelBuilder
        Protected datePrinted As String

        'this class is similar to ActiveReportBase, but is used for reports using the ExcelBuilder object

        Public Overrides Function run(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            If Not initReport(request, False) Then
                Return response
            End If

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

        Protected MustOverride Sub buildSheet()

    End Class

End Namespace
