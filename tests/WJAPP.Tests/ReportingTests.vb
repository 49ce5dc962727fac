''' <summary>The reporting manager's dynamic-report helpers and CSV export, and the HTML-to-PDF reports' groups and totals.</summary>
Public Class ReportingTests

    Private Shared Sub SetField(target As Object, name As String, value As Object)
        ' DeclaredOnly looks only at fields declared on the target's own type; a name not found
        ' there gives Nothing, and the SetValue call then fails.
        target.GetType().GetField(name, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.DeclaredOnly).SetValue(target, value)
    End Sub

    ''' <summary>The manager is made inside a request; with searches and views already in the application state it reads no XML.</summary>
    Private Shared Function NewManager() As WJAPP.Framework.Reporting.ReportingManager
        ' A bare request and response are enough to give the constructor a current HttpContext
        ' with application state.
        Dim context As New HttpContext(New HttpRequest("Data.ashx", "http://127.0.0.1/Data.ashx", ""), New HttpResponse(New StringWriter()))
        HttpContext.Current = context
        Try
            ' With these two entries present, the constructor reads no XML for searches and views.
            context.Application("defaultSearches") = New ASObject
            context.Application("views") = New ASObject
            Return New WJAPP.Framework.Reporting.ReportingManager
        Finally
            ' The entries are removed and Current is cleared in Finally so that no other test sees
            ' them.
            context.Application.Remove("defaultSearches")
            context.Application.Remove("views")
            HttpContext.Current = Nothing
        End Try
    End Function

    <Fact>
    Public Sub DynamicReportLocalDateColumnIsFoundByItsNormalizedName()
        ' A dynamic report names its field "Date Paid (Net)"; the data column is "Date_Paid__Net_".
        Dim stamp As New DateTime(2024, 3, 5, 14, 30, 0)
        Dim table As New DataTable
        ' The field's name with its space and each parenthesis turned into an underscore gives the
        ' column name, as "Date Paid (Net)" gives "Date_Paid__Net_".
        table.Columns.Add("Date_Paid__Net_", GetType(Object))
        table.Rows.Add(stamp)
        ' formatString LocalDate marks the field for time conversion, and display 1 marks it as
        ' shown.
        Dim field As New ASObject From {{"display", 1}, {"name", "Date Paid (Net)"}, {"dataType", "date"}, {"formatString", "LocalDate"}}
        Dim manager = NewManager()
        ' rptFields, isDynamicReport and dt are private, so they are set by reflection to the
        ' state the conversion reads.
        SetField(manager, "rptFields", New ASObject From {{"children", New Object() {field}}})
        SetField(manager, "isDynamicReport", True)
        SetField(manager, "dt", table)
        ' Without a session the value keeps its time and is written back as text.
        GetType(WJAPP.Framework.Reporting.ReportingManager).GetMethod("convertUTCTimes", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(manager, Nothing)
        ' The cell now holds the stamp's text in the current culture, not a DateTime.
        Assert.Equal(stamp.ToString(), table.Rows(0)(0))
    End Sub

    ''' <summary>An HTML-to-PDF report page as the reports are: it groups and totals its rows with the base's helpers.</summary>
    Private Class PdfReport
        Inherits WJAPP.Framework.HTMLToPDFReportBase
        Public Function Headers(field As String, rows As ASObject()) As Integer
            ' addGrouping groups by the given field and sums Amount; groupHeader is True for each
            ' row that starts a new group.
            Dim grouping = addGrouping(field, "Amount")
            Dim count As Integer = 0
            For Each item As ASObject In rows
                If grouping.groupHeader(item) Then count += 1
            Next
            Return count
        End Function
        Public Function Total(field As String) As Double
            ' This exposes the protected grandTotal to the test.
            Return grandTotal(field)
        End Function
    End Class

    <Fact>
    Public Sub PdfReportOpensAGroupForABlankFirstValueAndTotalsNoRowsAsZero()
        ' Clients "", "" then "B": two groups, the first one opened by the first row.
        Dim rows = {New ASObject From {{"Client", ""}, {"Amount", 1}}, New ASObject From {{"Client", ""}, {"Amount", 2}}, New ASObject From {{"Client", "B"}, {"Amount", 3}}}
        ' The first blank row opens a group even though its value is blank, the second blank row
        ' continues it, and B opens the second group.
        Assert.Equal(2, New PdfReport().Headers("Client", rows))
        ' A report with no rows never added grand totals.
        Assert.Equal(0.0, New PdfReport().Total("Amount"))
    End Sub


    <Fact>
    Public Sub DynamicReportCalculatedFieldWhoseTextIsNoReportFormulaIsReportedNotRun()
        ' calculated "1" marks a formula field, but its text is plain words and not a formula the
        ' report can run.
        Dim field As New ASObject From {{"calculated", "1"}, {"name", "Margin"}, {"displayHeading", "Margin"}, {"innerText", "Revenue less Costs"}}
        Dim manager = NewManager()
        ' response must exist before the call, because the warning is added to its calcWarnings
        ' list.
        manager.response = New ASObject
        ' In the dynamic path the bad formula does not throw; a warning is collected instead.
        GetType(WJAPP.Framework.Reporting.ReportingManager).GetMethod("updateDynamicCalculatedFields", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(manager, New Object() {New ASObject From {{"children", New Object() {field}}}, "field"})
        ' The warning names the field by its displayHeading and quotes Revenue, the first word the
        ' formula cannot use.
        Assert.Equal("There was an error calculating 'Margin'. The formula uses ""Revenue"", which a report formula cannot use.", CStr(CType(manager.response("calcWarnings"), ArrayList)(0)))
    End Sub

    <Fact>
    Public Sub ListingCalculatedFieldWhoseTextIsNoReportFormulaIsRefusedNotSelected()
        Dim field As New ASObject From {{"calculated", "1"}, {"name", "Margin"}, {"innerText", "Revenue less Costs"}}
        Dim manager = NewManager()
        ' Only the members buildListingSelect reads are set: an empty definition, no hidden
        ' fields, one field and no groups.
        SetField(manager, "rptDef", New ASObject)
        SetField(manager, "rptHideFields", New String() {})
        SetField(manager, "rptFields", New ASObject From {{"children", New Object() {field}}})
        SetField(manager, "rptGroups", New ASObject From {{"children", New Object() {}}})
        Dim buildSelect = GetType(WJAPP.Framework.Reporting.ReportingManager).GetMethod("buildListingSelect", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
        ' Invoke wraps the thrown exception in TargetInvocationException, so the message is read
        ' from InnerException. Unlike the dynamic path, it has no "error calculating" prefix.
        Dim ex = Assert.Throws(Of Reflection.TargetInvocationException)(Function() buildSelect.Invoke(manager, Nothing))
        Assert.Equal("The formula uses ""Revenue"", which a report formula cannot use.", ex.InnerException.Message)
    End Sub

    <Fact>
    Public Sub CsvOfAReportWithAFieldNotShownEndsEachLineWithTheLastShownColumn()
        ' The listing shows Client and keeps Code out of the display.
        Dim table As New DataTable
        table.Columns.Add("Client", GetType(String))
        table.Columns.Add("Code", GetType(String))
        table.Rows.Add("Acme", "X1")
        Dim shown As New ASObject From {{"display", 1}, {"name", "Client"}, {"displayHeading", "Client"}, {"dataType", "string"}}
        Dim notShown As New ASObject From {{"display", 0}, {"name", "Code"}, {"displayHeading", "Code"}, {"dataType", "string"}}
        Dim manager = NewManager()
        ' An empty parameter set is given.
        manager.parms = New ASObject
        SetField(manager, "rptFields", New ASObject From {{"children", New Object() {shown, notShown}}})
        SetField(manager, "rptGroups", New ASObject From {{"children", New Object() {}}})
        SetField(manager, "rptConditions", New ASObject From {{"children", New Object() {}}})
        SetField(manager, "isDynamicReport", True)
        SetField(manager, "dt", table)
        ' The view handed over is the DefaultView of the same table that was set as dt.
        Dim csv = GetType(WJAPP.Framework.Reporting.ReportingManager).GetMethod("CSVRunReport", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(manager, New Object() {table.DefaultView, 1033})
        ' Only the shown column is written, with its heading and value each quoted. Each line ends
        ' right after it, with no separator or empty value left for the hidden Code.
        Assert.Equal("""Client""" & vbNewLine & """Acme""" & vbNewLine, csv.ToString())
    End Sub

End Class
