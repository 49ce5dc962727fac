' Builds the GL account reconciliation report. It loads the header for GLAccountRecKey, attaches
' increase and decrease lists and an optional GL company logo to rptGLAcctRecHeader, then renders
' and exports through the base class's runReport.
Imports GALTEVIO.Framework
Imports GALTEVIO.Reports.Framework
Imports com.TheSilentGroup.Fluorine

Namespace Reports.StandardReports
Public Class AccountReconciliation
	Inherits GALTEVIO.Reports.Framework.StandardReportBase

    Public Sub New()
    End Sub
    Public Overrides Function run(ByVal request As ASObject) As ASObject
        Dim aspxCaller As Boolean = OverrideBlank(request("aspxCaller"), False, "")

        If Not initReport(request, aspxCaller, False) Then Return response

        Dim lGLAccountRecKey As Long = OverrideBlank(parms("GLAccountRecKey"), 0, "")
        reportName = "AccountReconciliation"
        rpt = New rptGLAcctRecHeader()
        d.RemoveParameters(False)
        d.AddParameter("@GLAccountRecKey", SqlDbType.Int, lGLAccountRecKey)
        dv = d.ExecuteDataView("sptGLAccountRecReportHeader")
        If d.Populated Then
            ' PrintFormat defaults to "summary"; only "detail" also changes the printed title.
            rpt.PrintFormat = OverrideBlank(parms("PrintFormat"), "summary")
            If OverrideBlank(parms("PrintFormat"), "summary") = "detail" Then
                rpt.printName = "Reconciliation Detail"
            End If
            rpt.DataSource = dv
            ' These flags are added after @GLAccountRecKey without clearing parameters, so both
            ' list procedures receive all three.
            d.AddParameter("@ShowUnclearedOnCompleted", 1, 0, 0)
            d.AddParameter("@ShowUnclearedForReport", 1, 0, 0)
            rpt.dvIncreases = d.ExecuteDataView("sptGLAccountRecIncreaseList")
            rpt.dvDecreases = d.ExecuteDataView("sptGLAccountRecDecreaseList")
            Dim dtTemp As DataTable = dv.ToTable()
            ' Only the first header row is used to find the GL company.
            Dim drTemp As DataRow = dtTemp.Rows(0)

            ' Get the GL Company logo if applicable
            Dim lGLCompanyKey As Long = OverrideNull(drTemp("GLCompanyKey"), 0)

            ' A key of 0, which a null value in the data also gives, means no logo is looked up.
            If lGLCompanyKey > 0 Then
                Dim drGLCompany As DataRow = f.GetGLCompanyRow(lGLCompanyKey)
                If Not drGLCompany Is Nothing Then
                    rpt.glCompanyLogo = OverrideNull(drGLCompany("ReportLogo"), "")
                End If
            End If
        Else
            appendError("No Data Found", "row", "", "")
        End If
        ' Skipped after "No Data Found" or any earlier error; setEndTime still runs and response
        ' is returned either way.
        If Not errorsExist Then
            runReport()
        End If
        setEndTime()
        Return response
    End Function

End Class
End Namespace
