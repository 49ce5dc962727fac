' Returns a page of the current company's and user's notifications for a GET request. getHandler
' checks the optional afterNotificationKey and limit query values and answers 400 on bad input. It
' then runs a stored procedure with the company, user, cursor and limit, builds each row through
' buildNotification, and puts the page and paging fields in data.
Imports System.Web
Imports WJFramework
Imports System.Collections
Imports WJAPP.API.APIBase
Imports System.Collections.Generic

Namespace WJAPP.API
Public Class UserNotifications
    Inherits Notifications

    ''' <summary>
    ''' Both values are 100, so a request without limit already gets the largest page allowed.
    ''' </summary>
    Const DEFAULT_LIMIT As Integer = 100
    Const MAX_LIMIT As Integer = 100

    Public Sub New(ByVal path As String)
        MyBase.New(path)
    End Sub

    Public Overrides Sub getHandler()
        ' GET: cursor-paged list of user-scoped APINotification rows. Clients
        ' re-send nextAfterNotificationKey (an opaque encrypted PK) to continue.

        ' --- Validate query string -----------------------------------------
        Dim after As Long = 0

        Dim afterRaw As String = request.QueryString("afterNotificationKey")
        If afterRaw IsNot Nothing Then
            Try
                ' An empty key is rejected; only a missing key starts from the beginning with
                ' after = 0.
                If afterRaw.Length = 0 Then Throw New System.FormatException
                after = Convert.ToInt64(APIBase.Decrypt(afterRaw))
                ' A Decrypt or conversion failure, or this range check, ends in the Catch below.
                If after < 0 OrElse after > Int32.MaxValue Then Throw New System.FormatException
            Catch
                appendError("afterNotificationKey is invalid.", "", 0, StatusCodes.BAD_REQUEST)
                APIBase.setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")
                Return
            End Try
        End If

        Dim limit As Integer = DEFAULT_LIMIT
        Dim limitRaw As String = request.QueryString("limit")
        If limitRaw IsNot Nothing Then
            ' For example, limit=0, limit=101 or limit=abc each get a 400 response.
            If Not Int32.TryParse(limitRaw, limit) OrElse limit < 1 OrElse limit > MAX_LIMIT Then
                appendError("limit must be an integer between 1 and " & MAX_LIMIT.ToString() & ".", "", 0, StatusCodes.BAD_REQUEST)
                APIBase.setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")
                Return
            End If
        End If

        ' --- Run query ----------------------------------------------------
        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", companyKey, 0, 0)
        d.AddParameter("@UserKey", userKey, 0, 0)
        d.AddParameter("@AfterAPINotificationKey", after, 0, 0)
        ' One extra row proves another page exists without a second query.
        d.AddParameter("@Limit", CLng(limit + 1), 0, 0)

        Dim t As DataTable = d.ExecuteDataTable("sptAPINotificationGetListByUser")
        ' With limit 100 the query asks for 101 rows; if 101 come back, hasMore is True and only
        ' the first 100 are returned.
        Dim hasMore As Boolean = t.Rows.Count > limit
        Dim returnedCount As Integer = Math.Min(t.Rows.Count, limit)

        Dim a As New ArrayList()
        Dim nextKey As Object = Nothing  ' encrypted PK of last row we returned
        For count As Integer = 0 To returnedCount - 1
            Dim row As DataRow = t.Rows(count)
            a.Add(buildNotification(row))
            ' This is overwritten on each pass, so it ends as the key of the last returned row,
            ' never the extra probe row.
            nextKey = APIBase.Encrypt(row("APINotificationKey").ToString())
        Next

        data("notifications") = a.ToArray()
        data("limit") = limit
        data("returnedCount") = returnedCount
        data("hasMore") = hasMore
        ' nextAfterNotificationKey is null when there are no rows.
        data("nextAfterNotificationKey") = nextKey
    End Sub

End Class
End Namespace
