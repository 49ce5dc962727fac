' Produces the chargeback report. After initReport accepts the request, spCBRpt runs for the
' company and the requested date range, and its result becomes the data source of
' rptCBChargebacks. The report is rendered only if no error was appended, and setEndTime runs on
' every path past initialization before response is returned.
Imports GALTEVIO.Framework
Imports GALTEVIO.Common
Imports com.TheSilentGroup.Fluorine

Namespace Reports.StandardReports
  Public Class CBChargebacks : Inherits Framework.StandardReportBase

#Region " Public Methods "

    Public Sub New()
      MyBase.New()
    End Sub

    Public Overrides Function run(ByVal request As ASObject) As ASObject
      If Not initReport(request) Then Return response

      reportName = "CBChargebacks"

      rpt = New rptCBChargebacks

      'Run the query
      d.RemoveParameters()
      d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
      d.AddParameter("@StartDate", SqlDbType.DateTime, u.DBValue(parms("StartDate")))
      ' The request's ThruDate value feeds the @EndDate parameter, so the key names differ between
      ' the request and the procedure.
      d.AddParameter("@EndDate", SqlDbType.DateTime, u.DBValue(parms("ThruDate")))
      dv = d.ExecuteDataView("spCBRpt")

      If d.Populated Then
        rpt.DataSource = dv
      Else
        appendError("No Data Found")
      End If

      If Not errorsExist Then runReport()

      setEndTime()

      Return response
    End Function

#End Region

  End Class
End Namespace
