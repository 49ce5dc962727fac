' Produces the form detail report for the FormKey in the request by loading it through sptFormGet.
' Before binding the data, it passes the report's Image1 and the company key to SetImage, and it
' runs the report unless an error was appended.
Imports GrapeCity.ActiveReports
Imports GALTEVIO.Framework
Namespace Reports.StandardReports
Public Class Form
  Inherits GALTEVIO.Reports.Framework.StandardReportBase
  Private db As GALTEVIO.Framework.DAL = d


  Public Overrides Function run(request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
    If initReport(request) = False Then Return response
    reportName = "Form"
    rpt = New rptFormDetail

    Dim usr As New GALTEVIO.Framework.DBSession
    usr.Load("user", userKey)

    db.AddParameter("@FormKey", SqlDbType.Int, parms("FormKey"))
    dv = db.ExecuteDataView("sptFormGet")
    ' With no rows, neither the image nor the data source is set and only the error is returned.
    If db.Populated Then
      GALTEVIO.Modules.Reports.SourceFiles.Common.SetImage(rpt.Image1, companyKey)
      rpt.DataSource = dv
    Else
      appendError("No Data Found")
    End If

    ' runs report and exports to requested format
    If Not errorsExist Then runReport()
    setEndTime()

    Return response
  End Function
End Class
End Namespace
