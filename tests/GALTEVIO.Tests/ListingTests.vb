''' <summary>The Platinum listing: the SQL that limits a view to the user's GL companies, its date conditions and its graph rows.</summary>
Public Class ListingTests

    Private Class Listing
        Inherits ReportingManager
        ''' <summary>
        ''' Passing False to the base constructor and fixing userKey at 5 makes that number appear
        ''' in the generated SQL.
        ''' </summary>
        Public Sub New()
            MyBase.New(False)
            userKey = 5
        End Sub
        Public Function Restrict(hideFields As String, allowNull As String) As String
            ' The FROM and WHERE fragments are joined by "|", so one assertion checks both.
            Return getRestrictGLCompanyFromClause(hideFields, allowNull, "", "vListing") & "|" & getRestrictGLCompanyWhereClause(hideFields, allowNull, "", "vListing")
        End Function
        ' The condition and graph builders are private, so they are reached by name.
        Public Sub SetField(name As String, value As Object)
            ' GetField and GetMethod return Nothing for a name that matches no private instance
            ' member of ReportingManager, and the call then fails with a null reference.
            GetType(ReportingManager).GetField(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(Me, value)
        End Sub
        Public Function Run(name As String, ParamArray args As Object()) As Object
            ' Invoke copies ByRef results back into args, so a caller that keeps the array can
            ' read what the method assigned.
            Return GetType(ReportingManager).GetMethod(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Me, args)
        End Function
    End Class

    Private Shared Function NewListing() As Listing
        HttpContext.Current = New HttpContext(New HttpRequest("", "http://localhost/", ""), New HttpResponse(TextWriter.Null))
        Dim listing As New Listing
        HttpContext.Current = Nothing
        Return listing
    End Function

    <Fact>
    Public Sub HiddenGLCompanyJoinsTheUsersCompaniesKeepingNullsOnlyWhenAllowed()
        HttpContext.Current = New HttpContext(New HttpRequest("", "http://localhost/", ""), New HttpResponse(TextWriter.Null))
        Dim listing As New Listing
        HttpContext.Current = Nothing
        ' With GLCompanyKey among the hidden fields and nulls allowed, the join is a LEFT JOIN,
        ' and the WHERE part keeps rows whose GLCompanyKey is NULL.
        Assert.Equal(" LEFT JOIN (SELECT GLCompanyKey AS JoinGLCompanyKey FROM tUserGLCompanyAccess (nolock) WHERE UserKey = 5) glcAcc ON [vListing].GLCompanyKey = glcAcc.JoinGLCompanyKey " &
                     "|AND (glcAcc.JoinGLCompanyKey =  [vListing].GLCompanyKey OR  [vListing].GLCompanyKey IS NULL) ", listing.Restrict("ProjectKey,GLCompanyKey", "yes"))
        ' With any other allowNull value the join is INNER, which filters by itself, so the WHERE
        ' part is empty.
        Assert.Equal(" INNER JOIN (SELECT GLCompanyKey AS JoinGLCompanyKey FROM tUserGLCompanyAccess (nolock) WHERE UserKey = 5) glcAcc ON glcAcc.JoinGLCompanyKey = [vListing].GLCompanyKey |", listing.Restrict("GLCompanyKey", "0"))
        ' When GLCompanyKey is not hidden, neither fragment is produced.
        Assert.Equal("|", listing.Restrict("ProjectKey", "yes"))
    End Sub

    <Fact>
    Public Sub WeekConditionsOnASundayTakeTheMondayToSundayWeekEndingThatDay()
        Dim listing = NewListing()
        ' Users_Today is a Sunday, so this week runs from the Monday six days earlier to that
        ' Sunday. Last and next weeks shift by seven days, and last week crosses the end of a
        ' leap-year February.
        listing.SetField("Users_Today", #3/10/2024#)
        Assert.Equal(" BETWEEN '2024-03-04' AND '2024-03-10'", listing.Run("buildThisWeekCondition", Nothing, "string"))
        Assert.Equal(" BETWEEN '2024-02-26' AND '2024-03-03'", listing.Run("buildLastWeekCondition", Nothing, "string"))
        Assert.Equal(" BETWEEN '2024-03-11' AND '2024-03-17'", listing.Run("buildNextWeekCondition", Nothing, "string"))
    End Sub

    <Fact>
    Public Sub GraphRowWithoutAMonthSortsByItsOwnKeyNotThePreviousRows()
        Dim listing = NewListing()
        ' 1033 is the US English locale ID.
        listing.culture = 1033
        Dim first As New com.TheSilentGroup.Fluorine.ASObject From {{"sortOrder", 1}}
        listing.SetField("rptFields", New com.TheSilentGroup.Fluorine.ASObject From {{"children", New ArrayList From {first, New com.TheSilentGroup.Fluorine.ASObject}}})
        Dim t As New DataTable
        t.Columns.Add("Month", GetType(String))
        t.Columns.Add("Total", GetType(Decimal))
        t.Rows.Add("2024 March", 5D)
        ' This middle row has no month.
        t.Rows.Add("", 1D)
        t.Rows.Add("2024 January", 7D)
        Dim args As Object() = {t}
        listing.Run("reformatTableData", args)
        ' The table is read back from args(0). Month names become MM/yyyy and rows sort by that
        ' text; the row without a month sorts on its own empty key, which places it first.
        Assert.Equal({"", "01/2024", "03/2024"}, CType(args(0), DataTable).Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0))).ToArray())
    End Sub

    <Fact>
    Public Sub DynamicReportCalculatedFieldWhoseTextIsNoReportFormulaIsReportedNotRun()
        Dim svc As New Services
        svc.response = New com.TheSilentGroup.Fluorine.ASObject
        Dim doc As New Xml.XmlDocument
        doc.LoadXml("<fields><field name='Margin' calculated='1' displayHeading='Margin'><description>Revenue less Costs</description></field></fields>")
        ' The method is private, so it is invoked by name with the root element and the child tag
        ' to scan.
        GetType(Services).GetMethod("updateDynamicCalculatedFields", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(svc, New Object() {doc.DocumentElement, "field"})
        ' The description is not a report formula, so the field is not calculated. Instead, a
        ' warning naming its first term goes into calcWarnings on the response.
        Assert.Equal("There was an error calculating 'Margin'. The formula uses ""Revenue"", which a report formula cannot use.", CStr(CType(svc.response("calcWarnings"), Collections.ArrayList)(0)))
    End Sub

End Class
