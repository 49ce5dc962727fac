' Builds a deposit report for a single deposit and returns the base class's response object to the
' caller. The request is first validated by initReport. The DepositKey parameter then feeds the
' sptDepositGetReport stored procedure, and its rows become the data source of an rptDeposit
' section report. Column descriptors are attached through UserData for the client. The report is
' rendered only when no error has been recorded, and setEndTime runs on every path after
' initialisation.
Imports GALTEVIO.Reports.StandardReports
Imports GrapeCity.ActiveReports.Export.Html.Section
Imports System
Imports System.Drawing
Imports System.ComponentModel
Imports GrapeCity.ActiveReports
Imports System.IO.Path
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Namespace Reports.StandardReports
Public Class BillingDeposits
    Inherits GALTEVIO.Reports.Framework.StandardReportBase

#Region " Public Methods "

    Public Overrides Function run(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        ' A blank aspxCaller value is treated as False, and the resulting flag is passed to
        ' initReport.
        Dim printCaller = u.OverrideBlank(request("aspxCaller"), False)
        ' Initialize Report and Validate
        If Not initReport(request, printCaller) Then
            ' When initReport fails, the response it built is returned at once; no query is run
            ' and no end time is set.
            Return response
        End If

        'Report file name (not necessary to specify the path or extension)
        reportName = "BillingDeposits"

        ' Create the report
        rpt = New rptDeposit

        ' Add all query Params from Query Screen 
        d.AddParameter("@DepositKey", SqlDbType.Int, parms("DepositKey"))

        ' Execute stored procedure or query
        dv = d.ExecuteDataView("sptDepositGetReport")
        ' Without rows, the report gets no data source and an error is recorded instead.
        If d.Populated Then
            ' Assign your dataview to the report DataSource
            rpt.DataSource = dv

            ' UserData is used to pass information back to the client side.
            rpt.UserData = New Object() {
                 New ASObject() {New ASObject From {{"name", "DepositKey"}, {"dataField", "DepositKey"}, {"dataType", "long"}, {"formatString", ""}},
                  New ASObject From {{"name", "DepositKey"}, {"dataField", "DepositKey"}, {"dataType", "long"}, {"formatString", ""}},
                  New ASObject From {{"name", "DepositID"}, {"dataField", "DepositID"}, {"dataType", "string"}, {"formatString", ""}},
                  New ASObject From {{"name", "GLAccountKey"}, {"dataField", "GLAccountKey"}, {"dataType", "long"}, {"formatString", ""}},
                  New ASObject From {{"name", "DepositDate"}, {"dataField", "DepositDate"}, {"dataType", "date"}, {"formatString", "LocalTime"}},
                  New ASObject From {{"name", "Cleared"}, {"dataField", "Cleared"}, {"dataType", "string"}, {"formatString", ""}},
                  New ASObject From {{"name", "GLCompanyKey"}, {"dataField", "GLCompanyKey"}, {"dataType", "long"}, {"formatString", ""}},
                  New ASObject From {{"name", "AccountName"}, {"dataField", "AccountName"}, {"dataType", "string"}, {"formatString", ""}},
                  New ASObject From {{"name", "ClearedText"}, {"dataField", "ClearedText"}, {"dataType", "string"}, {"formatString", ""}},
                  New ASObject From {{"name", "CheckDate"}, {"dataField", "CheckDate"}, {"dataType", "date"}, {"formatString", "LocalTime"}},
                  New ASObject From {{"name", "CheckAmount"}, {"dataField", "CheckAmount"}, {"dataType", "string"}, {"formatString", ""}},
                  New ASObject From {{"name", "ReferenceNumber"}, {"dataField", "ReferenceNumber"}, {"dataType", "string"}, {"formatString", ""}},
                  New ASObject From {{"name", "CheckMethod"}, {"dataField", "CheckMethod"}, {"dataType", "string"}, {"formatString", ""}},
                  New ASObject From {{"name", "CompanyName"}, {"dataField", "CompanyName"}, {"dataType", "string"}, {"formatString", ""}},
                  New ASObject From {{"name", "CustomerID"}, {"dataField", "CustomerID"}, {"dataType", "string"}, {"formatString", ""}},
                  New ASObject From {{"name", "Description"}, {"dataField", "Description"}, {"dataType", "string"}, {"formatString", ""}}
                   }, Nothing}
        Else
            ' Recording this error makes errorsExist true, so runReport below is skipped but the
            ' response is still returned.
            appendError("No Data Found")
        End If

        ' Run and Render your report
        If Not errorsExist Then
            runReport()
        End If

        ' Set End Time
        setEndTime()

        Return response

    End Function

#End Region
End Class

End Namespace
