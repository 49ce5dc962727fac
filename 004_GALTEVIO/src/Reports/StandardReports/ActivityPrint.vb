' Prints a single activity: runs spRptActivityPrint for parms("ActivityKey") into rptActivity and
' exports it through runReport, always initialized as a non-aspx caller.
Imports GALTEVIO.Framework
Imports GALTEVIO.Reports.Framework
Imports com.TheSilentGroup.Fluorine

Namespace Reports.StandardReports
Public Class ActivityPrint
	Inherits GALTEVIO.Reports.Framework.StandardReportBase

    Public Sub New()
    End Sub
    Public Overrides Function run(ByVal request As ASObject) As ASObject
        If Not initReport(request, False, False) Then Return response

        reportName = "Activity"
        rpt = New rptActivity()

        ' A missing key becomes 0 and is passed to the procedure as is.
        Dim lActivityKey As Long = OverrideBlank(parms("ActivityKey"), 0, "")

        d.AddParameter("@ActivityKey", SqlDbType.Int, lActivityKey)
        dv = d.ExecuteDataView("spRptActivityPrint")

        If d.Populated Then
            rpt.DataSource = dv
        Else
            appendError("No Data Found", "row", "", "")
        End If
        If Not errorsExist Then
            runReport()
        End If
        setEndTime()
        Return response
    End Function
End Class
End Namespace
