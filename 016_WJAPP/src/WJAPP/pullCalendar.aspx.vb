' Returns one calendar folder's feed to a signed-in user, as either calendar-feed text or JSON.
' The "a" cookie is parsed into user and company keys. A stored procedure then checks the user's
' rights on folder "k", and the stored text is read only when view rights are granted. Every
' failed check ends with an empty response.
Namespace WJAPP

    Partial Public Class pullCalendar
        Inherits System.Web.UI.Page

        Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

            Dim u As New GALTEVIO.Framework.Utilities
            Dim d As New GALTEVIO.Framework.DAL()

            Dim AuthCookie As String = If(Request.Cookies("a") Is Nothing, "", Request.Cookies("a").Value)
            If AuthCookie.Length > 0 Then
                Dim UserKey As Long = 0
                Dim CompanyKey As Long = 0
                If u.parseAuth(AuthCookie, UserKey, CompanyKey) Then
                    ' Both keys must be positive, so a cookie that parses to zero keys is treated
                    ' as not signed in.
                    If (UserKey > 0 And CompanyKey > 0) Then
                        ' A missing "k" falls back to -1, which the rights procedure receives as
                        ' the folder key.
                        Dim CriteriaKey As Long = u.OverrideBlank(Request("k"), -1)

                        d.RemoveParameters()
                        d.AddParameter("@CMFolderKey", CriteriaKey)
                        d.AddParameter("@UserKey", UserKey)
                        d.AddParameter("@CanView", SqlDbType.TinyInt, ParameterDirection.Output)
                        d.AddParameter("@CanEdit", SqlDbType.TinyInt, ParameterDirection.Output)
                        d.AddParameter("@DefaultCalendarColor", SqlDbType.VarChar, ParameterDirection.Output, 50)
                        d.AddParameter("@FolderIsPublic", SqlDbType.TinyInt, ParameterDirection.Output)
                        d.ExecNonQuery("spCalendarManagerGetCalendarRights")

                        ' A NULL CanView becomes 0 here, so only an explicit 1 allows the feed to
                        ' be read; the other three output values are not used.
                        If u.OverrideNull(d.GetParameterValue("@CanView"), 0) = 1 Then

                            d.RemoveParameters()
                            d.AddParameter("@CMFolderKey", CriteriaKey)
                            Dim dR As DataRow = d.ExecuteDataRow("sptPullCalendarFeedGetTextFields")

                            If Not dR Is Nothing Then

                                ' With ics=1, both the two-character sequence backslash-n and real
                                ' CR/LF pairs become <br>, so the feed text shows as HTML lines.
                                If u.OverrideBlank(Request("ics"), 0) = 1 Then
                                    Response.Write(u.OverrideNull(dR("CalendarFeed")).Replace("\n", "<br>").Replace(vbCrLf, "<br>"))
                                Else
                                    Response.Write(u.OverrideNull(dR("JSON")))
                                End If

                            End If

                        End If

                    End If
                End If  'u.parseAuth
            End If  'authCookie.length


        End Sub

    End Class

End Namespace
