''' <summary>The Platinum listing's SQL that limits a view to the user's GL companies.</summary>
Public Class ListingTests

    Private Class Listing
        Inherits ReportingManager
        Public Sub New()
            MyBase.New(False)
            userKey = 5
        End Sub
        Public Function Restrict(hideFields As String, allowNull As String) As String
            Return getRestrictGLCompanyFromClause(hideFields, allowNull, "", "vListing") & "|" & getRestrictGLCompanyWhereClause(hideFields, allowNull, "", "vListing")
        End Function
    End Class

    <Fact>
    Public Sub HiddenGLCompanyJoinsTheUsersCompaniesKeepingNullsOnlyWhenAllowed()
        HttpContext.Current = New HttpContext(New HttpRequest("", "http://localhost/", ""), New HttpResponse(TextWriter.Null))
        Dim listing As New Listing
        HttpContext.Current = Nothing
        Assert.Equal(" LEFT JOIN (SELECT GLCompanyKey AS JoinGLCompanyKey FROM tUserGLCompanyAccess (nolock) WHERE UserKey = 5) glcAcc ON [vListing].GLCompanyKey = glcAcc.JoinGLCompanyKey " &
                     "|AND (glcAcc.JoinGLCompanyKey =  [vListing].GLCompanyKey OR  [vListing].GLCompanyKey IS NULL) ", listing.Restrict("ProjectKey,GLCompanyKey", "yes"))
        Assert.Equal(" INNER JOIN (SELECT GLCompanyKey AS JoinGLCompanyKey FROM tUserGLCompanyAccess (nolock) WHERE UserKey = 5) glcAcc ON glcAcc.JoinGLCompanyKey = [vListing].GLCompanyKey |", listing.Restrict("GLCompanyKey", "0"))
        Assert.Equal("|", listing.Restrict("ProjectKey", "yes"))
    End Sub

End Class
