Imports Newtonsoft.Json
Imports com.TheSilentGroup.Fluorine
Imports System.Text
Imports System.IO
Imports System.Data

''' <summary>
''' Converts JSON text to ASObject values and arrays, and writes DataTable, DataRow and ASObject
''' contents as JSON text.
''' </summary>
Public Class WJsonSerializer
    ''' <summary>
    ''' Only the writer-based methods read this. SerializeASObject always writes unindented output,
    ''' and SerializeArray embeds that output as it is.
    ''' </summary>
    Public formatOutput As Boolean = False
    ''' <summary>
    ''' Deserializes json into ArrayList
    ''' </summary>
    ''' <param name="value">json string containing array</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function DeserializeArray(ByVal value As String) As Array
        ' This is a flat token scan; an object inside an array is read whole by dObj. A value is stored only when a
        ' property name comes before it, so bare elements such as [1,2] are dropped. An object is
        ' added only after a '[' has been seen.
        Dim reader As JsonReader = New JsonTextReader(New StringReader(value))

        Dim list As New ArrayList
        Dim isArray As Boolean = False
        Dim obj As ASObject
        Dim key As String = ""

        Do While reader.Read
            Select Case reader.TokenType
                Case JsonToken.StartArray
                    isArray = True
                Case JsonToken.StartObject
                    If isArray Then
                        list.Add(dObj(reader))
                    Else
                        obj = New ASObject
                    End If
                Case JsonToken.PropertyName
                    key = reader.Value
                Case JsonToken.EndObject
                    If isArray Then
                        list.Add(obj)
                    End If

                Case JsonToken.Float,
                     JsonToken.Boolean,
                     JsonToken.Integer,
                     JsonToken.String,
                     JsonToken.Null,
                     JsonToken.Date

                    ' The key is cleared after each value, so every value needs its own property
                    ' name.
                    If key.Length > 0 Then
                        obj(key) = reader.Value
                        key = ""
                    End If

            End Select
        Loop

        Return list.ToArray
    End Function

    ''' <summary>
    ''' Deserializes json into ASObject(Hashtable)
    ''' </summary>
    ''' <param name="value">json string containin object</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function DeserializeObject(ByVal value As String) As ASObject
        Dim o As ASObject
        ' Nothing gives an empty object rather than an exception.
        If IsNothing(value) Then
            o = New ASObject
        Else
            Dim reader As JsonReader = New JsonTextReader(New StringReader(value))
            ' Position reader at first token
            reader.Read()
            ' Check for a record type, it will be the first item
            If reader.TokenType = JsonToken.StartObject Then
                ' Fill object and return it
                Return dObj(reader)
            ElseIf reader.TokenType = JsonToken.StartArray Then
                ' A top-level array is wrapped under the key "array" because the return type is
                ' ASObject.
                o = New ASObject
                ' This is an Array
                o("array") = dArr(reader)
            End If
        End If
        ' Reached with o still Nothing when the first token is neither '{' nor '['. Empty text
        ' yields no token, so it also returns Nothing.
        Return o

    End Function
    ''' <summary>
    ''' deserializes json from reader into ASObject(Hashtable)
    ''' </summary>
    ''' <param name="reader">JsonReader</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function dObj(ByVal reader As JsonReader) As ASObject
        ' The caller must leave the reader on '{'. Nested containers are read by recursive calls
        ' that consume their own closing tokens, so the first EndObject seen here closes this
        ' object.
        Dim o As New ASObject
        Dim key As String = ""
        Do While reader.Read
            Select Case reader.TokenType
                Case JsonToken.StartArray
                    If key.Length > 0 Then o(key) = dArr(reader)
                    key = ""
                Case JsonToken.StartObject
                    If key.Length > 0 Then o(key) = dObj(reader)
                    key = ""
                Case JsonToken.EndObject
                    Return o
                Case JsonToken.PropertyName
                    key = reader.Value
                Case JsonToken.Float,
                     JsonToken.Boolean,
                     JsonToken.Integer,
                     JsonToken.String,
                     JsonToken.Date,
                     JsonToken.Null
                    ' A JSON null is stored as Nothing, so the key is present with a null value.
                    If key.Length > 0 Then
                        o(key) = reader.Value
                        key = ""
                    End If
            End Select
        Loop
        Return o
    End Function
    ''' <summary>
    ''' Deserializes json from reader into array
    ''' </summary>
    ''' <param name="reader">JsonReader</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function dArr(ByVal reader As JsonReader) As Array
        ' The caller must leave the reader on '['. The method returns at the matching ']'.
        Dim list As New ArrayList
        Do While reader.Read
            Select Case reader.TokenType
                Case JsonToken.StartObject
                    list.Add(dObj(reader))
                Case JsonToken.StartArray
                    list.Add(dArr(reader))
                Case JsonToken.Integer
                    list.Add(reader.Value)
                Case JsonToken.Float
                    list.Add(reader.Value)
                Case JsonToken.Boolean
                    list.Add(reader.Value)
                Case JsonToken.String, JsonToken.Date
                    list.Add(reader.Value)
                Case JsonToken.EndArray
                    Return list.ToArray
                ' Null and undefined elements are skipped, so [1,null,2] yields two elements.
                Case JsonToken.Null
                Case JsonToken.Undefined
                Case JsonToken.EndObject
            End Select
        Loop
        Return list.ToArray
    End Function

    ''' <summary>
    ''' Serializes ASObject(Hashtable) into json
    ''' </summary>
    ''' <param name="val">ASObject(Hashtable) to be serialized</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SerializeASObject(ByVal val As ASObject) As String
        ' Dates are written in ISO 8601 form.
        Dim convert As New Newtonsoft.Json.Converters.IsoDateTimeConverter
        Return JsonConvert.SerializeObject(val, New JsonConverter() {convert})
    End Function

    ''' <summary>
    ''' Serializes datatable into json
    ''' </summary>
    ''' <param name="val">DataTable</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SerializeDataTable(ByVal val As DataTable) As String
        Dim ms As New StringWriterWithEncoding(New StringBuilder, System.Text.Encoding.UTF8)
        Dim jsonWriter As New JsonTextWriter(ms)
        If formatOutput Then jsonWriter.Formatting = Formatting.Indented Else jsonWriter.Formatting = Formatting.None
        jsonWriter.WriteStartArray()
        For Each dr As DataRow In val.Rows
            jsonWriter.WriteStartObject()

            For Each col As DataColumn In val.Columns
                ' DBNull columns are left out entirely rather than written as null, so a reader
                ' must treat a missing property as null.
                If Not IsDBNull(dr(col.ColumnName)) Then
                    jsonWriter.WritePropertyName(col.ColumnName)
                    Select Case dr(col.ColumnName).GetType.FullName
                        Case "System.Guid"
                            ' System.Guid should be treated differently than primitive data types
                            ' hence special case
                            jsonWriter.WriteValue(dr(col.ColumnName).ToString)
                        Case "System.DateTime"
                            ' fix date from mysql
                            Dim dt As DateTime = dr(col.ColumnName)
                            ' A value at exactly 00:00:00 is written as yyyy-MM-dd only. Any
                            ' nonzero hour, minute or second gives the full form, with no offset.
                            ' Milliseconds are neither written nor counted, so 00:00:00.500 is
                            ' written date-only.
                            If dt.Hour + dt.Minute + dt.Second > 0 Then
                                jsonWriter.WriteValue(dt.ToString("yyyy'-'MM'-'dd'T'HH':'mm':'ss"))
                            Else
                                jsonWriter.WriteValue(dt.ToString("yyyy'-'MM'-'dd"))
                            End If
                        Case Else
                            ' all other types can be passed unchanged
                            jsonWriter.WriteValue(dr(col.ColumnName))
                    End Select
                End If
            Next
            jsonWriter.WriteEndObject()
        Next
        jsonWriter.WriteEndArray()
        ' Flush pushes the writer's output into ms before the builder is read.
        jsonWriter.Flush()
        Return ms.GetStringBuilder.ToString
    End Function

    ''' <summary>
    ''' Serializes datarow into json
    ''' </summary>
    ''' <param name="row">DataRow</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SerializeDataRow(ByVal row As DataRow) As String
        ' Uses the same null, Guid and DateTime rules as SerializeDataTable, for a single object.
        Dim ms As New StringWriterWithEncoding(New StringBuilder, System.Text.Encoding.UTF8)
        Dim jsonWriter As New JsonTextWriter(ms)
        If formatOutput Then jsonWriter.Formatting = Formatting.Indented Else jsonWriter.Formatting = Formatting.None
        jsonWriter.WriteStartObject()

        For Each col As DataColumn In row.Table.Columns
            If Not IsDBNull(row(col.ColumnName)) Then
                jsonWriter.WritePropertyName(col.ColumnName)
                Select Case row(col.ColumnName).GetType.FullName
                    Case "System.Guid"
                        ' System.Guid should be treated differently than primitive data types
                        ' hence special case
                        jsonWriter.WriteValue(row(col.ColumnName).ToString)
                    Case "System.DateTime"
                        ' fix date from mysql
                        Dim dt As DateTime = row(col.ColumnName)
                        If dt.Hour + dt.Minute + dt.Second > 0 Then
                            jsonWriter.WriteValue(dt.ToString("yyyy'-'MM'-'dd'T'HH':'mm':'ss"))
                        Else
                            jsonWriter.WriteValue(dt.ToString("yyyy'-'MM'-'dd"))
                        End If
                    Case Else
                        ' all other types can be passed unchanged
                        jsonWriter.WriteValue(row(col.ColumnName))
                End Select
            End If
        Next
        jsonWriter.WriteEndObject()
        jsonWriter.Flush()
        Return ms.GetStringBuilder.ToString

    End Function

    ''' <summary>
    ''' Serializes array of objects to json array
    ''' </summary>
    ''' <param name="val">Array of ASObjects</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SerializeArray(ByVal val As Array) As String
        Dim ms As New StringWriterWithEncoding(New StringBuilder, System.Text.Encoding.UTF8)
        Dim jsonWriter As New JsonTextWriter(ms)
        Dim obj As ASObject
        Dim first As Boolean = True

        If formatOutput Then jsonWriter.Formatting = Formatting.Indented Else jsonWriter.Formatting = Formatting.None
        jsonWriter.WriteStartArray()
        ' Every element must convert to ASObject, or the assignment below fails. An empty array
        ' gives "[]".
        For idx As Int64 = 0 To val.Length - 1
            ' WriteRaw bypasses the writer's separator tracking, so commas are added here by hand.
            ' Two elements give [{...},{...}].
            If Not first Then
                jsonWriter.WriteRaw(",")
            Else
                first = False
            End If
            obj = val(idx)
            jsonWriter.WriteRaw(SerializeASObject(obj))

        Next
        jsonWriter.WriteEndArray()
        jsonWriter.Flush()
        Return ms.GetStringBuilder.ToString
    End Function

    ''' <summary>
    ''' Creates .net style of object initializer from DataRow field
    ''' </summary>
    ''' <param name="row">Datarow</param>
    ''' <param name="fld">Name of the field</param>
    ''' <param name="separator">initializing separator (default is =)</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SerializeField(ByVal row As DataRow, ByVal fld As String, Optional ByVal separator As String = "=") As String
        ' The output looks like Age=42, Name='x' or Id=null. fld must name a column of the table,
        ' because col is used without a check.
        Dim col As DataColumn = row.Table.Columns(fld)
        Dim ret As String = ""
        Dim ut As New Utilities
        ret = col.ColumnName & separator
        If Not IsDBNull(row(col.ColumnName)) Then
            Select Case row(col.ColumnName).GetType.FullName
                Case "System.Guid"
                    ' System.Guid should be treated differently than primitive data types
                    ' hence special case
                    ret &= "'" & row(col.ColumnName).ToString & "'"
                Case "System.DateTime"
                    ' fix date from mysql
                    Dim dt As DateTime = row(col.ColumnName)
                    If dt.Hour + dt.Minute + dt.Second > 0 Then
                        ret &= "'" & dt.ToString("yyyy'-'MM'-'dd'T'HH':'mm':'ss") & "'"
                    Else
                        ret &= "'" & dt.ToString("yyyy'-'MM'-'dd") & "'"
                    End If
                Case Else
                    ' all other types can be passed unchanged
                    If IsNumeric(row(col.ColumnName)) Then
                        ret &= Convert.ToString(row(col.ColumnName), System.Globalization.CultureInfo.InvariantCulture)
                    Else
                        ret &= "'" & ut.JSSafe(row(col.ColumnName), False) & "'"
                    End If
            End Select
        Else
            ret &= "null"
        End If
        Return ret
    End Function

    ''' <summary>
    ''' Create extjs like column definitions for datatable
    ''' </summary>
    ''' <param name="dt">Datatable</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SerializeColumns(ByVal dt As DataTable) As ASObject
        Dim list As New ArrayList
        Dim ret As New ASObject

        For Each col As DataColumn In dt.Columns
            ' Matches on the CLR type name. Only Decimal, Int32, Int64 and DateTime columns get an
            ' entry; every other column is absent from the result.
            Select Case col.DataType.Name
                Case "Decimal", "Money"
                    ret(col.ColumnName) = "number"
                Case "Int32", "Int64", "Long", "Int"
                    ret(col.ColumnName) = "int"
                Case "DateTime", "Date"
                    ret(col.ColumnName) = "date"
            End Select
        Next
        Return ret
    End Function
End Class
