''' <summary>The reporting manager's dynamic-report helpers.</summary>
Public Class ReportingTests

    Private Shared Sub SetField(target As Object, name As String, value As Object)
        target.GetType().GetField(name, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.DeclaredOnly).SetValue(target, value)
    End Sub

    <Fact>
    Public Sub DynamicReportLocalDateColumnIsFoundByItsNormalizedName()
        ' A dynamic report names its field "Date Paid (Net)"; the data column is "Date_Paid__Net_".
        Dim stamp As New DateTime(2024, 3, 5, 14, 30, 0)
        Dim table As New DataTable
        table.Columns.Add("Date_Paid__Net_", GetType(Object))
        table.Rows.Add(stamp)
        Dim field As New ASObject From {{"display", 1}, {"name", "Date Paid (Net)"}, {"dataType", "date"}, {"formatString", "LocalDate"}}
        ' The manager is made inside a request; with searches and views already in the application state it reads no XML.
        Dim context As New HttpContext(New HttpRequest("Data.ashx", "http://127.0.0.1/Data.ashx", ""), New HttpResponse(New StringWriter()))
        HttpContext.Current = context
        Dim manager As WJAPP.Framework.Reporting.ReportingManager
        Try
            context.Application("defaultSearches") = New ASObject
            context.Application("views") = New ASObject
            manager = New WJAPP.Framework.Reporting.ReportingManager
        Finally
            context.Application.Remove("defaultSearches")
            context.Application.Remove("views")
            HttpContext.Current = Nothing
        End Try
        SetField(manager, "rptFields", New ASObject From {{"children", New Object() {field}}})
        SetField(manager, "isDynamicReport", True)
        SetField(manager, "dt", table)
        ' Without a session the value keeps its time and is written back as text.
        GetType(WJAPP.Framework.Reporting.ReportingManager).GetMethod("convertUTCTimes", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(manager, Nothing)
        Assert.Equal(stamp.ToString(), table.Rows(0)(0))
    End Sub

End Class
