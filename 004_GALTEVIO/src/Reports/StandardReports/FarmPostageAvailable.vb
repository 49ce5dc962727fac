' Runs the farm postage available report. After the base class initialises the request, it fills
' stored-procedure parameters from the request's options and loads a data view from
' spRptFarmPostageAvailable. It binds that view to a new rptFarmPostageAvailable and runs the
' report only when no error was appended.
Imports GrapeCity.ActiveReports
Namespace Reports.StandardReports
Public Class FarmPostageAvailable
  Inherits GALTEVIO.Reports.Framework.StandardReportBase
  Private db As GALTEVIO.Framework.DAL = d


  Public Overrides Function run(request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
    ' If initialisation fails, the response is returned at once, before any parameter is added.
    If initReport(request) = False Then Return response
    reportName = "FarmPostageAvailable"
    rpt = New rptFarmPostageAvailable

    'Add paramaters here
    db.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
    db.AddParameter("@ClientKey", SqlDbType.Int, u.DBValue(u.OverrideBlank(parms("options")("ClientKey"), 0L, ""), 0L))
    db.AddParameter("@ProjectKey", SqlDbType.Int, u.DBValue(u.OverrideBlank(parms("options")("ProjectKey"), 0L, ""), 0L))
    db.AddParameter("@InvoiceStartDate", SqlDbType.DateTime, u.DBDateValue(parms("options")("InvoiceStartDate")))
    db.AddParameter("@InvoiceEndDate", SqlDbType.DateTime, u.DBDateValue(parms("options")("InvoiceEndDate")))
    db.AddParameter("@InvoiceNumber", u.DBValue(parms("options")("InvoiceNumber")))
    db.AddParameter("@DueStartDate", SqlDbType.DateTime, u.DBDateValue(parms("options")("DueStartDate")))
    db.AddParameter("@DueEndDate", SqlDbType.DateTime, u.DBDateValue(parms("options")("DueEndDate")))

    dv = db.ExecuteDataView("spRptFarmPostageAvailable")
    ' An empty result does not throw; it appends No Data Found, which makes the errorsExist check
    ' skip runReport, while setEndTime still runs.
    If db.Populated Then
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
