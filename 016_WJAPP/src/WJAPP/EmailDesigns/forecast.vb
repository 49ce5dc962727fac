' Fills a forecast email from emailData: the forecast name as the heading, an edit link for the
' forecast key, its types table and a starting text of month name and year, where a missing month
' gives the name of month 1 and a missing year gives the current year.
Namespace WJAPP.EmailDesigns
Public Class forecast
    Inherits EmailBase

    Protected editLink As String
    Protected forecastName As String
    Protected types As HashTable
    Protected starting As String = ""

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Not Me.initRequest Then setResponseAccessDenied()

        Dim nForecastKey As Long = Me.key
        forecastName = emailData("forecastName")

        emailHeading = forecastName & " Detail"
        editLink = MyBase.appLink("gl.forecast.edit", nForecastKey, "", -1, 0, "", "")
        types = emailData("types")

        starting = MonthName(u.OverrideBlank(emailData("startMonth"), 1, "")) & " " & u.OverrideBlank(emailData("startYear"), DatePart(DateInterval.Year, Now()).ToString())
    End Sub
End Class
End Namespace
