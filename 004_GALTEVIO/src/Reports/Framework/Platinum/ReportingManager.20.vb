' Keeps report SQL in the user's session under a random key, so clients refer to a run by that key
' instead of resending the SQL. The SQL is then run again to return either every row or one page
' of rows. storeRunSQL adds the text to a per-session list capped at RUN_SQL_KEEP entries, and
' takeRunSQL looks it up by key. Both return an empty string when there is no session, and the
' callers treat an empty lookup as an expired run.
Imports WJFramework
Imports GALTEVIO.Framework.DataObjects
Imports GALTEVIO.Reports.Framework.Platinum.DataObjects
Imports System.Web.HttpContext

Namespace Reports.Framework.Platinum

Partial Public Class ReportingManager
    Inherits GALTEVIO.Framework.RemoteObjectHandler

    ' Session key for storing SQL text during run (to avoid URL size issues)

    ' Store SQL text in session and return GUID
    Private Function storeRunSQL(sql As String) As String
        ' Current comes from the imported HttpContext and is Nothing outside a web request, so the
        ' session is read only when a context exists.
        Dim sessions As System.Web.SessionState.HttpSessionState = If(Current Is Nothing, Nothing, Current.Session)
        If sessions Is Nothing Then Return ""
        Dim list As List(Of KeyValuePair(Of String, String)) = TryCast(sessions(RUN_SQL_SESSION), List(Of KeyValuePair(Of String, String)))
        If list Is Nothing Then
            list = New List(Of KeyValuePair(Of String, String))
            sessions(RUN_SQL_SESSION) = list
        End If
        ' The "N" format gives 32 hex digits without hyphens, which keeps the key short in request
        ' parameters.
        Dim id As String = Guid.NewGuid().ToString("N")
        ' The lock covers both the add and the trim, so requests in the same session cannot
        ' interleave them.
        SyncLock list
            list.Add(New KeyValuePair(Of String, String)(id, sql))
            ' Removing index 0 drops the oldest run, so only the newest RUN_SQL_KEEP keys still
            ' resolve; older keys read as expired.
            If list.Count > RUN_SQL_KEEP Then list.RemoveAt(0)
        End SyncLock
        Return id
    End Function

    ' Retrieve SQL text from session
    Private Function takeRunSQL(id As String) As String
        If String.IsNullOrEmpty(id) Then Return ""
        Dim sessions As System.Web.SessionState.HttpSessionState = If(Current Is Nothing, Nothing, Current.Session)
        If sessions Is Nothing Then Return ""
        Dim list As List(Of KeyValuePair(Of String, String)) = TryCast(sessions(RUN_SQL_SESSION), List(Of KeyValuePair(Of String, String)))
        If list Is Nothing Then Return ""
        SyncLock list
            ' The scan leaves the entry in the list, so the same key can be read again until it is
            ' evicted.
            For Each kv In list
                If kv.Key = id Then Return kv.Value
            Next
        End SyncLock
        Return ""
    End Function

    Function downloadAllRows(request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        If Not Me.initRequest(request, True, False) Then Return response

        Dim run As String = u.OverrideBlank(parms("run"))
        Dim res As String = Me.takeRunSQL(run)
        If res.Length = 0 Then
            Me.appendError("This report has expired. Please run it again.", "row", "", "")
            Return Me.setResponse
        End If

        d.RemoveParameters(False)
        dt = d.ExecuteDataTable(CommandType.Text, res)

        data("rows") = dt

        Return setResponse()

    End Function

    Function getTablePage(request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        If Not Me.initRequest(request, True, False) Then Return response

        Dim tableID As String = u.OverrideBlank(parms("tableID"))
        Dim run As String = u.OverrideBlank(parms("run"))
        Dim page As Int64 = u.OverrideBlank(parms("page"), 0L, "")
        Dim pageCount As Int64 = u.OverrideBlank(parms("pageCount"), 0L, "")
        Dim pageSize As Int64 = u.OverrideBlank(u.GetAppSetting("PagingSize"), 100L, "")
        Dim res As String = Me.takeRunSQL(run)

        ' These checks add errors without returning, so one response can report several problems
        ' before errorsExist stops the request.
        If tableID.Length = 0 And res.Length = 0 Then appendError("No SQL Sent", "row", "", "")
        If page = 0 Then appendError("No Page Index Specified", "row", "", "")
        If pageSize = 0 Then appendError("Page Size Not Set", "row", "", "")
        If pageCount < page Then appendError("Page Index out of bounds", "row", "", "")

        If Me.errorsExist Then Return setResponse()

        Dim dt As New System.Data.DataTable

        If tableID.Length > 0 Then
            ' The cached table is used only when a non-empty table ID finds it in the session;
            ' otherwise dt stays empty and the stored SQL runs again.
            If Current.Session(tableID) IsNot Nothing Then _
            dt = CType(Current.Session(tableID), Global.System.Data.DataTable)
        End If

        If (dt.Rows.Count = 0) Then
            If res.Length = 0 Then
                Me.appendError("This report has expired. Please run it again.", "row", "", "")
                Return Me.setResponse
            End If
            d.RemoveParameters(False)
            dt = d.ExecuteDataTable(CommandType.Text, res)

            If tableID.Length = 0 Then tableID = CStr(userKey) & Now.ToLongTimeString
        End If

        data("pageIndex") = page
        data("pageCount") = pageCount
        data("tableID") = tableID
        data("run") = run

        ' For example, page 2 with a page size of 100 over 250 rows gives startRow 200, endRow 299
        ' clipped to 249, and pageSize 49.
        Dim startRow As Int64 = page * pageSize
        Dim endRow As Int64

        If startRow >= dt.Rows.Count Then
            ' reached bottom before we got to the page we were looking for
            Current.Session(tableID) = Nothing
            Return setResponse()
        End If

        endRow = startRow + pageSize - 1
        If endRow >= dt.Rows.Count Then endRow = dt.Rows.Count - 1
        pageSize = (endRow - startRow)
        data("pageSize") = pageSize

        ' VB array bounds are inclusive, so asrows(49) holds 50 rows, one more than the reported
        ' pageSize.
        Dim asrows(pageSize) As com.TheSilentGroup.Fluorine.ASObject
        Dim idx As Int64 = 0

        For r As Int64 = startRow To endRow
            Dim asrow As New com.TheSilentGroup.Fluorine.ASObject
            For c As Integer = 0 To dt.Columns.Count - 1
                asrow(dt.Columns(c).ColumnName) = dt.Rows(r).Item(c)
            Next
            asrows(idx) = asrow
            idx = idx + 1
        Next

        data("rows") = asrows

        ' Reaching the page the client gives as pageCount clears the session entry for this table
        ' ID.
        If page = pageCount Then
            ' last page, lets clean up
            Current.Session(tableID) = Nothing
        End If

        setEndTime()

        Return response

    End Function

End Class

End Namespace
