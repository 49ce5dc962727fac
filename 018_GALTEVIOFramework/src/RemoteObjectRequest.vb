' Builds Fluorine ASObject request messages for remote calls and reads response messages, turning
' ADO.NET tables and rows into ASObject maps. A request keeps two top-level keys:
' "authentication", which holds a token, and "parameters", which holds an ASObject of named
' arguments that addParam and addParamDM fill. The shared helpers read a response's "data" entry,
' which maps table names to DataTables, and its "errors" entry. getDataTable is the single entry
' point that the row and array helpers build on. Because "parameters" must already hold an
' ASObject, create the request with the key-taking constructor, or call clearParams or setParms,
' before adding parameters.
Imports com.TheSilentGroup.Fluorine

Public Class RemoteObjectRequest

    Inherits ASObject
    ''' <summary>
    ''' This field is shared by every instance and by the shared error helper.
    ''' </summary>
    Private Shared u As New Utilities

    Sub New(ByVal companyKey As Long, ByVal userKey As Long)

        MyBase.New()
        ' The token and a fresh empty "parameters" ASObject are both set here, so addParam works
        ' straight after construction.
        Me.item("authentication") = u.getEncryptedAuthToken(userKey, companyKey, 5L)
        Me.item("parameters") = New ASObject

    End Sub

    Sub New(ByVal request As ASObject)

        MyBase.New()
        ' Entries are assigned as they stand, so a nested ASObject such as "parameters" is shared
        ' with the source object rather than cloned.
        Dim objectEnumerator As IDictionaryEnumerator = CType(request, Hashtable).GetEnumerator()
        While objectEnumerator.MoveNext
            Dim current As DictionaryEntry = objectEnumerator.Current
            Me.item(current.Key) = current.Value
        End While

    End Sub

    ''' <summary>
    ''' Neither key is set here, so call setParms or clearParams before addParam.
    ''' </summary>
    Sub New()

        MyBase.New()

    End Sub

    Sub addParam(paramName As String, Optional value As Object = Nothing)
        ' The lookup is late-bound into the "parameters" ASObject, and a name that already exists
        ' is overwritten.
        Me.item("parameters")(paramName) = value
    End Sub
    Sub addParamDM(paramName As String, Optional ByRef insertedItems As Array = Nothing, Optional ByRef updatedItems As Array = Nothing, Optional ByRef deletedItems As Array = Nothing)
        ' A missing array becomes an empty Object array, and because the argument is ByRef the
        ' caller's variable receives that empty array too.
        If insertedItems Is Nothing Then insertedItems = New ArrayList().ToArray
        If updatedItems Is Nothing Then updatedItems = New ArrayList().ToArray
        If deletedItems Is Nothing Then deletedItems = New ArrayList().ToArray

        ' For example, addParamDM("rows", ins) sets parameters("rows") to a map of insertedItems =
        ' ins and two empty arrays.
        Dim dm As New ASObject
        dm("insertedItems") = insertedItems
        dm("updatedItems") = updatedItems
        dm("deletedItems") = deletedItems
        addParam(paramName, dm)
    End Sub
    Sub clearParams()
        ' Only the token survives the reset, so any other top-level key is dropped.
        Dim token As String = Me.item("authentication")
        Me.Clear()
        Me.item("authentication") = token
        Me.item("parameters") = New ASObject
    End Sub
    Sub setParms(ByVal parms As ASObject)
        ' This replaces the whole parameters object, and later addParam calls write into the
        ' object passed here.
        Me.item("parameters") = parms
    End Sub

    Shared Function getDataTable(response As ASObject, Optional tableName As String = "table") As DataTable
        If response IsNot Nothing AndAlso response.item("data") IsNot Nothing Then
            Try
                ' A failed lookup or cast gives Nothing instead of throwing, so callers only need
                ' to test for Nothing.
                Return CType(response.item("data")(tableName), DataTable)
            Catch ex As Exception
                Return Nothing
            End Try
        Else
            Return Nothing
        End If
    End Function
    Shared Function getDataRow(response As ASObject, Optional tableName As String = "table") As DataRow
        Dim tbl As DataTable = getDataTable(response, tableName)
        ' Only the first row is used, and an empty table counts the same as a missing one.
        If tbl IsNot Nothing AndAlso tbl.Rows.Count > 0 Then Return tbl.Rows(0)

        Return Nothing
    End Function
    Shared Function getASObjectFromFirstRow(response As ASObject, Optional tableName As String = "table", Optional includeNullColumnValue As Boolean = True) As ASObject
        Dim row As DataRow = getDataRow(response, tableName)
        Dim obj As ASObject
        ' obj stays Nothing when there is no row, so the caller always gets a non-null ASObject,
        ' which may be empty.
        If row IsNot Nothing Then obj = getASObjectFromDataRow(row, includeNullColumnValue)
        If obj Is Nothing Then
            Return New ASObject
        Else
            Return obj
        End If
    End Function
    ''' <summary>
    ''' Null columns are included by default here, unlike in getListOfASObjectFromDataTable.
    ''' </summary>
    Shared Function getArrayFromDataTable(dt As DataTable, Optional includeNullColumnValue As Boolean = True) As Array
        Dim arr As New ArrayList
        If dt IsNot Nothing Then
            For Each row As DataRow In dt.Rows
                arr.Add(getASObjectFromDataRow(row, includeNullColumnValue))
            Next
        End If
        Return arr.ToArray
    End Function
    Shared Function getArrayFromDataTable(response As ASObject, Optional tableName As String = "table", Optional includeNullColumnValue As Boolean = True) As Array
        ' A missing table gives an empty array.
        Return getArrayFromDataTable(getDataTable(response, tableName), includeNullColumnValue)
    End Function
    Shared Function getListOfASObjectFromDataTable(dt As DataTable, Optional includeNullColumnValue As Boolean = False) As List(Of ASObject)
        Dim list As New List(Of ASObject)
        If dt IsNot Nothing Then
            For Each row As DataRow In dt.Rows
                list.Add(getASObjectFromDataRow(row, includeNullColumnValue))
            Next
        End If
        Return list
    End Function
    ''' <summary>
    ''' The rows of the named table; none when the table is missing.
    ''' </summary>
    Shared Function getRows(response As ASObject, Optional tableName As String = "table") As Array
        Dim tbl As DataTable = getDataTable(response, tableName)
        ' A missing table gives an empty DataRow array, and Select() with no filter returns every
        ' row.
        If tbl Is Nothing Then Return New DataRow() {}
        Return tbl.Select()
    End Function
    Shared Function responseErrorsExist(response As ASObject) As Boolean
        If response IsNot Nothing AndAlso response.item("errors") IsNot Nothing Then
            Dim errors As Array
            ' The errors value may be an Array or an ArrayList, and any other type counts as no
            ' errors.
            If TypeOf response.item("errors") Is Array Then
                errors = CType(response.item("errors"), Array)
            ElseIf TypeOf response.item("errors") Is ArrayList Then
                errors = CType(response.item("errors").ToArray(), Array)
            Else
                Return False
            End If
            ' An empty errors collection is not an error.
            If errors IsNot Nothing AndAlso errors.Length > 0 Then Return True
        End If
        Return False
    End Function
    Shared Function getResponseErrorMessage(response As ASObject) As String
        Dim message As String = ""
        If response IsNot Nothing AndAlso response.item("errors") IsNot Nothing Then
            Dim errors As Array
            If TypeOf response.item("errors") Is Array Then
                errors = CType(response.item("errors"), Array)
            ElseIf TypeOf response.item("errors") Is ArrayList Then
                errors = CType(response.item("errors").ToArray(), Array)
            Else
                Return ""
            End If
            If errors IsNot Nothing Then
                ' Each error's "message" is appended with no separator, so errors "A" and "B" give
                ' "AB".
                For i As Integer = 0 To errors.Length - 1
                    message = message & u.OverrideBlank(errors(i)("message"))
                Next
            End If
        End If

        Return message
    End Function

    ''' <summary>
    ''' One entry per column; a DBNull column is left out unless includeNullColumnValue is set.
    ''' </summary>
    Shared Function getASObjectFromDataRow(row As DataRow, Optional includeNullColumnValue As Boolean = False) As ASObject
        Dim obj As New ASObject
        If row IsNot Nothing Then
            For Each dataColumn As DataColumn In row.Table.Columns
                ' Columns are read by name, so a row with columns id = 3 and note = DBNull gives
                ' {id: 3} unless includeNullColumnValue is set.
                If includeNullColumnValue OrElse Not IsDBNull(row(dataColumn.ColumnName)) Then obj(dataColumn.ColumnName) = row(dataColumn.ColumnName)
            Next
        End If
        Return obj
    End Function
    Shared Function getASObjectFromDataRow(row As DataRowView, Optional includeNullColumnValue As Boolean = False) As ASObject
        If row Is Nothing Then Return New ASObject
        ' A Nothing view gives an empty ASObject.
        Return getASObjectFromDataRow(row.Row, includeNullColumnValue)
    End Function
    Shared Function getASObjectFromDataRow(tbl As DataTable, Optional includeNullColumnValue As Boolean = False) As ASObject
        ' Only the first row is converted.
        If tbl Is Nothing OrElse tbl.Rows.Count = 0 Then Return New ASObject
        Return getASObjectFromDataRow(tbl.Rows(0), includeNullColumnValue)
    End Function
    Shared Function getASObjectFromDataRows(listOfRows As ArrayList) As ASObject
        Return buildASObjectFromDataRows(listOfRows)
    End Function
    ''' <summary>
    ''' Copies every entry of mergeThis into mergeInto; an entry of the same key is overwritten.
    ''' </summary>
    Shared Sub mergeASObjects(mergeThis As ASObject, ByRef mergeInto As ASObject)
        If mergeThis Is Nothing Then Return
        ' ByRef lets a Nothing target be replaced by a new ASObject that is visible to the caller.
        If mergeInto Is Nothing Then mergeInto = New ASObject
        For Each key As Object In mergeThis.Keys
            mergeInto(key) = mergeThis(key)
        Next
    End Sub

    ''' <summary>
    ''' Unlike getASObjectFromDataRow, every column is copied, DBNull values included.
    ''' </summary>
    Shared Function buildASObjectFromDataRow(row As DataRow) As ASObject
        Dim obj As New ASObject

        If row IsNot Nothing Then
            For Each dataColumn As DataColumn In row.Table.Columns
                obj(dataColumn.ColumnName) = row(dataColumn.ColumnName)
            Next
        End If

        Return obj
    End Function
    Shared Function buildASObjectFromDataRow(tbl As DataTable) As ASObject
        Dim obj As New ASObject
        Dim row As DataRow

        ' Only the first row is read, and a missing or empty table gives an empty ASObject.
        If tbl IsNot Nothing AndAlso tbl.Rows.Count > 0 Then
            row = tbl.Rows(0)
            For Each dataColumn As DataColumn In row.Table.Columns
                obj(dataColumn.ColumnName) = row(dataColumn.ColumnName)
            Next
        End If

        Return obj
    End Function
    Shared Function buildASObjectFromDataRows(listOfRows As ArrayList) As ASObject
        Dim obj As New ASObject

        If listOfRows IsNot Nothing Then
            For Each gRow In listOfRows
                ' Each element is either a DataRow or a collection of DataRows.
                If TypeOf gRow Is DataRow Then
                    For Each dataColumn As DataColumn In gRow.Table.Columns
                        ' Values from all rows land in one ASObject, so a later row overwrites a
                        ' same-named column; rows with id 1 then id 2 leave id = 2.
                        obj(dataColumn.ColumnName) = gRow(dataColumn.ColumnName)
                    Next
                Else
                    For Each GRow2 In gRow
                        For Each dataColumn As DataColumn In GRow2.Table.Columns
                            obj(dataColumn.ColumnName) = GRow2(dataColumn.ColumnName)
                        Next
                    Next
                End If
            Next
        End If

        Return obj
    End Function

End Class
