' Converts between JSON text, ASObject dictionaries, DataTable/DataRow data and XML, using
' Newtonsoft.Json's streaming reader and writer. On the reading side, the code walks
' JsonTextReader tokens one at a time, and DeserializeJSON and dArr call each other to rebuild
' nested objects and arrays. On the writing side, rows are written column by column and the
' formatOutput field picks indented or compact output for the writer-based methods. XML input and
' output go through Newtonsoft's XML node conversion, so XMLToASObject first serializes the XML to
' JSON and then feeds that text to DeserializeObject.
Imports System.Data
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports Newtonsoft.Json.Converters
Imports com.TheSilentGroup.Fluorine
Imports System.Data.DataTable
Imports System.Xml

Namespace Converters
Public Class WJsonSerializer

    ''' <summary>
    ''' Read by SerializeDataTable, SerializeDataRow and SerializeArray when they configure their
    ''' writer; SerializeASObject ignores it and always writes compact JSON.
    ''' </summary>
    Public formatOutput As Boolean = False
    ''' <summary>
    ''' Used only by SerializeField, to escape non-numeric text values.
    ''' </summary>
    Private u As Utilities = New Utilities

    ''' <summary>
    ''' Parses through DeserializeArray2, so only objects directly inside the outer array become
    ''' entries, and top-level scalars such as the 1 in [1,{"a":2}] are dropped.
    ''' </summary>
    Public Function DeserializeArrayOfASObjects(value As String) As List(Of ASObject)
        ' this is for deserializing arrays of objects, not just an array alone
        Dim ao As New List(Of ASObject)
        Dim ar As Array = DeserializeArray2(value)
        For Each o As ASObject In ar
            ao.Add(o)
        Next
        Return ao
    End Function

    ''' <summary>
    ''' Each element is added through an implicit conversion to ASObject; an element that fails the
    ''' conversion throws inside the Try and is skipped, so the result can be shorter than the
    ''' input.
    ''' </summary>
    Public Function DeserializeArrayOfASObjects(value As List(Of Object)) As List(Of ASObject)
        ' this is for deserializing arrays of objects, not just an array alone
        Dim ao As New List(Of ASObject)
        For Each d As Object In value
            Try
                ao.Add(d)
            Catch ex As Exception

            End Try
        Next
        Return ao
    End Function

    ''' <summary>
    ''' Same conversion and skipping as the List overload, for a plain object array.
    ''' </summary>
    Public Function DeserializeArrayOfASObjects(value() As Object) As List(Of ASObject)
        ' this is for deserializing arrays of objects, not just an array alone
        Dim ao As New List(Of ASObject)
        For Each d As Object In value
            Try
                ao.Add(d)
            Catch ex As Exception

            End Try
        Next
        Return ao
    End Function

    ''' <summary>
    ''' Flat token scan with no recursion: it tracks one current object and one pending property
    ''' name. For example, [1,"a",{"x":2}] gives 1, "a" and an ASObject with x=2. Nested objects and
    ''' arrays are not rebuilt under their property names; DeserializeArray2 handles that case.
    ''' </summary>
    Public Function DeserializeArray(value As String) As Array
        ' this is only for a JSONArray, like object[]
        Dim sr As New System.IO.StringReader(value)
        Dim reader As New JsonTextReader(sr)
        Dim ar As New ArrayList
        ' Objects are collected only after a StartArray token has been seen, so a lone {"x":1}
        ' returns an empty array.
        Dim bArr As Boolean = False
        Dim [dO] As ASObject = Nothing
        Dim prop As String = ""
        While reader.Read
            Select Case reader.TokenType
                Case JsonToken.StartArray
                    bArr = True
                Case JsonToken.StartObject
                    [dO] = New ASObject
                Case JsonToken.PropertyName
                    prop = reader.Value
                Case JsonToken.EndObject
                    If bArr = True Then
                        ar.Add([dO])
                    End If
                Case JsonToken.EndArray
                Case JsonToken.Integer, JsonToken.Float, JsonToken.String, JsonToken.Boolean, JsonToken.Null, JsonToken.Date
                    ' A scalar that follows a property name belongs to the current object; any
                    ' other scalar is an element of the array itself, and nulls are left out.
                    If prop.Length > 0 Then
                        [dO](prop) = reader.Value
                        prop = ""
                    Else
                        ' this should be a separate value in the array
                        If reader.TokenType <> JsonToken.Null Then
                            ar.Add(reader.Value)
                        End If
                    End If
            End Select
        End While
        Return ar.ToArray
    End Function

    ''' <summary>
    ''' Nested values go through dArr and dObj, which consume tokens up to their matching end token,
    ''' so this loop resumes after the whole nested value. Top-level scalars have no branch here and
    ''' are ignored.
    ''' </summary>
    Public Function DeserializeArray2(value As String) As Array
        ' this is only for a JSONArray, like object[], the difference is an object inside brackets
        ' goes into an ASObject which is a well defined member of the Array
        Dim sr As New System.IO.StringReader(value)
        Dim reader As New JsonTextReader(sr)
        Dim ar As New ArrayList
        Dim bArr As Boolean = False
        Dim [dO] As ASObject
        Dim prop As String = ""
        While reader.Read
            Select Case reader.TokenType
                Case JsonToken.StartArray
                    ' A pending property name with an open object means this array is a property
                    ' value; otherwise it is taken to be the outer array.
                    If prop.Length > 0 AndAlso [dO] IsNot Nothing Then
                        [dO](prop) = dArr(reader)
                        prop = ""
                    Else
                        bArr = True
                    End If
                Case JsonToken.StartObject
                    ' The same test decides whether this brace starts a property value or a new
                    ' element object.
                    If prop.Length > 0 AndAlso [dO] IsNot Nothing Then
                        [dO](prop) = dObj(reader)
                        prop = ""
                    Else
                        [dO] = New ASObject
                    End If
                Case JsonToken.PropertyName
                    prop = reader.Value
                Case JsonToken.EndObject
                    If bArr = True Then
                        ar.Add([dO])
                    End If
                Case JsonToken.EndArray
                Case JsonToken.Integer, JsonToken.Float, JsonToken.String, JsonToken.Boolean, JsonToken.Null, JsonToken.Date
                    If prop.Length > 0 Then
                        [dO](prop) = reader.Value
                        prop = ""
                    End If
            End Select
        End While
        Return ar.ToArray
    End Function

    ''' <summary>
    ''' Reads only the first token to choose the shape. Nothing gives an empty ASObject, and a
    ''' top-level array is wrapped under the key "array". Any other first token, such as a bare
    ''' scalar, returns Nothing.
    ''' </summary>
    Public Function DeserializeObject(value As String) As ASObject
        If IsNothing(value) Then
            Return New ASObject
        End If
        Dim sr As New System.IO.StringReader(value)
        Dim reader As New JsonTextReader(sr)
        reader.Read()
        If reader.TokenType = JsonToken.StartObject Then
            Return DeserializeJSON(reader)
        Else
            If reader.TokenType = JsonToken.StartArray Then
                Dim dObj As New ASObject
                dObj("array") = dArr(reader)
                Return dObj
            Else
                Return Nothing
            End If
        End If
    End Function

    ''' <summary>
    ''' Expects the reader to have just consumed a StartObject token. It reads until the matching
    ''' EndObject and returns there, so a caller's loop continues with the token after the object.
    ''' For example, {"a":[1,{"b":2}],"c":true} gives a = array(1, ASObject with b=2) and c = True.
    ''' </summary>
    Public Function DeserializeJSON(reader As JsonReader) As ASObject
        Dim bArray As Boolean = False
        Dim dObj As New ASObject
        Dim prop As String = ""
        Dim lOut As Long = 0
        While reader.Read
            Select Case reader.TokenType
                Case JsonToken.StartArray
                    If prop.Length > 0 Then
                        dObj(prop) = dArr(reader)
                        prop = ""
                    End If
                Case JsonToken.StartObject
                    If prop.Length > 0 Then
                        dObj(prop) = DeserializeJSON(reader)
                        prop = ""
                    End If
                Case JsonToken.EndObject
                    Return dObj
                Case JsonToken.PropertyName
                    prop = reader.Value
                Case JsonToken.Date
                    If prop.Length > 0 Then
                        ' Date tokens are turned back into second-precision text with no fraction
                        ' or offset, so those parts of the original value do not survive.
                        dObj(prop) = CDate(reader.Value).ToString("yyyy'-'MM'-'dd'T'HH':'mm':'ss")
                        prop = ""
                    End If
                ' A property with a JSON null value is still stored, with Nothing as its value;
                ' dArr drops nulls instead.
                Case JsonToken.Integer, JsonToken.Float, JsonToken.String, JsonToken.Boolean, JsonToken.Null
                    If prop.Length > 0 Then
                        dObj(prop) = reader.Value
                        prop = ""
                    End If
            End Select
        End While
        Return dObj
    End Function

    ''' <summary>
    ''' Called right after a StartArray token has been consumed. It returns on the matching
    ''' EndArray, recursing through DeserializeJSON for object elements.
    ''' </summary>
    Private Function dArr(reader As JsonReader) As Array
        Dim ar As New ArrayList
        ' Only objects, strings, dates, booleans and numbers are kept. Null and undefined entries are
        ' skipped, so the result can be shorter than the JSON array.
        While reader.Read
            Select Case reader.TokenType
                Case JsonToken.StartObject
                    ar.Add(DeserializeJSON(reader))
                Case JsonToken.String
                    ar.Add(reader.Value)
                Case JsonToken.Date
                    ar.Add(CDate(reader.Value).ToString("yyyy'-'MM'-'dd'T'HH':'mm':'ss"))
                Case JsonToken.Boolean
                    ar.Add(reader.Value)
                Case JsonToken.Integer
                    ar.Add(reader.Value)
                Case JsonToken.Float
                    ar.Add(reader.Value)
                Case JsonToken.EndArray
                    Return ar.ToArray
                Case JsonToken.Null
                Case JsonToken.Undefined
                Case JsonToken.EndObject
            End Select
        End While
        Return ar.ToArray
    End Function

    ''' <summary>
    ''' Thin wrapper that lets the array-parsing code name object recursion separately.
    ''' </summary>
    Private Function dObj(reader As JsonReader) As ASObject
        Return DeserializeJSON(reader)
    End Function

    ''' <summary>
    ''' The IsoDateTimeConverter makes DateTime values anywhere in the ASObject use timeFormat. The
    ''' default format has no fractional seconds and no offset.
    ''' </summary>
    Public Function SerializeASObject(val As ASObject, Optional timeFormat As String = "yyyy'-'MM'-'dd'T'HH':'mm':'ss") As String
        Dim result As String
        Dim timeConverter As New IsoDateTimeConverter()
        timeConverter.DateTimeFormat = timeFormat
        result = JsonConvert.SerializeObject(val, Newtonsoft.Json.Formatting.None, timeConverter)
        Return result
    End Function

    ''' <summary>
    ''' Writes one JSON object per row inside an array, so an empty table gives []. DBNull columns
    ''' are left out entirely rather than written as null.
    ''' </summary>
    Public Function SerializeDataTable(val As DataTable, Optional timeFormat As String = "yyyy'-'MM'-'dd'T'HH':'mm':'ss") As String
        Dim strWriter As New StringWriterWithEncoding(New System.Text.StringBuilder(), System.Text.Encoding.UTF8)
        Dim jsonWriter As New JsonTextWriter(strWriter)
        If formatOutput Then
            jsonWriter.Formatting = Newtonsoft.Json.Formatting.Indented
        Else
            jsonWriter.Formatting = Newtonsoft.Json.Formatting.None
        End If
        jsonWriter.WriteStartArray()
        For Each dr As DataRow In val.Rows
            jsonWriter.WriteStartObject()
            For Each d As DataColumn In val.Columns
                If Not IsDBNull(dr(d.ColumnName)) Then
                    jsonWriter.WritePropertyName(d.ColumnName)
                    ' Branches on the runtime value type, not the column type: a Guid becomes its
                    ' string form, and a DateTime is formatted with timeFormat.
                    Select Case dr(d.ColumnName).GetType.FullName
                        Case "System.Guid"
                            jsonWriter.WriteValue(dr(d.ColumnName).ToString)
                        Case "System.DateTime"
                            Dim oDate As DateTime = dr(d.ColumnName)
                            jsonWriter.WriteValue(oDate.ToString(timeFormat))
                        Case Else
                            jsonWriter.WriteValue(dr(d.ColumnName))
                    End Select
                End If
            Next
            jsonWriter.WriteEndObject()
        Next
        jsonWriter.WriteEndArray()
        ' Flush moves any buffered writer output into the StringBuilder before it is read.
        jsonWriter.Flush()
        Return strWriter.GetStringBuilder().ToString()
    End Function

    ''' <summary>
    ''' Follows the same per-column rules as SerializeDataTable, for a single row written as one
    ''' object.
    ''' </summary>
    Public Function SerializeDataRow(row As DataRow, Optional timeFormat As String = "yyyy'-'MM'-'dd'T'HH':'mm':'ss") As String
        Dim strWriter As New StringWriterWithEncoding(New System.Text.StringBuilder(), System.Text.Encoding.UTF8)
        Dim jsonWriter As New JsonTextWriter(strWriter)
        If formatOutput Then
            jsonWriter.Formatting = Newtonsoft.Json.Formatting.Indented
        Else
            jsonWriter.Formatting = Newtonsoft.Json.Formatting.None
        End If
        jsonWriter.WriteStartObject()
        For Each d As DataColumn In row.Table.Columns
            If Not IsDBNull(row(d.ColumnName)) Then
                jsonWriter.WritePropertyName(d.ColumnName)
                Select Case row(d.ColumnName).GetType.FullName
                    Case "System.Guid"
                        jsonWriter.WriteValue(row(d.ColumnName).ToString)
                    Case "System.DateTime"
                        Dim oDate As DateTime = row(d.ColumnName)
                        jsonWriter.WriteValue(oDate.ToString(timeFormat))
                    Case Else
                        jsonWriter.WriteValue(row(d.ColumnName))
                End Select
            End If
        Next
        jsonWriter.WriteEndObject()
        jsonWriter.Flush()
        Return strWriter.GetStringBuilder().ToString()
    End Function

    ''' <summary>
    ''' A Nothing row gives an empty ASObject. An empty fields string copies every column, DBNull
    ''' values included. Names that are not columns are skipped without error.
    ''' </summary>
    Public Function getASObjectFromDataRow(row As DataRow, Optional fields As String = "") As ASObject
        Dim asO As New ASObject
        If row IsNot Nothing Then
            Dim sep As String = ","
            ' Separators are checked in order and the last match wins, so ";" beats "|" and "|"
            ' beats ","; for example, "a|b;c" splits into "a|b" and "c".
            If fields.Contains("|") Then sep = "|"
            If fields.Contains(";") Then sep = ";"
            If fields.Length > 0 Then
                Dim fArr() As String = fields.Split(sep)
                For Each fld As String In fArr
                    If row.Table.Columns.Contains(fld) Then asO(fld) = row(fld)
                Next
            Else
                For Each c As DataColumn In row.Table.Columns
                    asO(c.ColumnName) = row(c.ColumnName)
                Next
            End If
        End If
        Return asO
    End Function

    ''' <summary>
    ''' Each element is cast to ASObject and serialized by SerializeASObject. The results are
    ''' injected with WriteRaw and manual commas, because raw writes bypass the writer's own
    ''' separator handling. Inner objects stay compact even when formatOutput is set.
    ''' </summary>
    Public Function SerializeArray(val As Array) As String
        Dim strWriter As New StringWriterWithEncoding(New Text.StringBuilder(), Text.Encoding.UTF8)
        Dim jsonWriter As New JsonTextWriter(strWriter)
        Dim [dO] As ASObject
        Dim bFirst As Boolean = True
        If formatOutput Then
            jsonWriter.Formatting = Newtonsoft.Json.Formatting.Indented
        Else
            jsonWriter.Formatting = Newtonsoft.Json.Formatting.None
        End If
        jsonWriter.WriteStartArray()
        ' For an empty array oCount is -1, so the loop never runs and the output is [].
        Dim oCount As Long = val.Length - 1
        For jCount As Long = 0 To oCount
            If bFirst = False Then
                jsonWriter.WriteRaw(",")
            Else
                bFirst = False
            End If
            [dO] = val(jCount)
            jsonWriter.WriteRaw(SerializeASObject([dO]))
        Next
        jsonWriter.WriteEndArray()
        jsonWriter.Flush()
        Return strWriter.GetStringBuilder().ToString()
    End Function

    ''' <summary>
    ''' Builds a "name=value" fragment in script-literal style: Guids and text are single-quoted,
    ''' DBNull becomes null, and numbers use the invariant culture, so 3.5 stays "3.5" under a
    ''' comma-decimal culture. fld must name an existing column.
    ''' </summary>
    Public Function SerializeField(row As DataRow, fld As String, Optional separator As String = "=") As String
        Dim oCol As DataColumn = row.Table.Columns(fld)
        Dim val As String = ""
        val = oCol.ColumnName & separator
        Dim vType As String
        If Not IsDBNull(row(oCol.ColumnName)) Then
            vType = row(oCol.ColumnName).GetType.FullName
            Select Case vType
                Case "System.Guid"
                    val &= "'" & row(oCol.ColumnName).ToString & "'"
                Case "System.DateTime"
                    Dim oDate As DateTime = row(oCol.ColumnName)
                    ' The uppercase Z is not a format specifier, so it is appended literally
                    ' whatever the DateTime's kind.
                    val &= "'" & oDate.ToString("yyyy'-'MM'-'dd'T'HH':'mm':'ssZ") & "'"
                Case Else
                    ' IsNumeric is also true for numeric text, so a string column holding "42" is
                    ' written unquoted.
                    If IsNumeric(row(oCol.ColumnName)) Then
                        val &= Convert.ToString(row(oCol.ColumnName), System.Globalization.CultureInfo.InvariantCulture)
                    Else
                        val &= "'" & u.JSSafe(row(oCol.ColumnName), False) & "'"
                    End If
            End Select
        Else
            val &= "null"
        End If
        Return val
    End Function

    ''' <summary>
    ''' Maps a column to a type hint only when its DataType.Name matches one of the listed names;
    ''' other columns are absent from the result. For example, an Int32 column Qty gives Qty="int".
    ''' </summary>
    Public Function SerializeColumns(dt As System.Data.DataTable) As ASObject
        Dim cols As New ArrayList
        Dim aObj As ASObject
        Dim firstR As Boolean = True
        Dim dc As DataColumn

        aObj = New ASObject
        For Each dc In dt.Columns
            Select Case dc.DataType.Name
                Case "Decimal", "Money"
                    aObj(dc.ColumnName) = "number"
                Case "Int32", "Int64", "Long", "Int"
                    aObj(dc.ColumnName) = "int"
                Case "DateTime", "Date"
                    aObj(dc.ColumnName) = "date"
            End Select
        Next

        Return aObj
    End Function

    Public Function SerializeXML(val As XmlNode) As String
        Return JsonConvert.SerializeXmlNode(val)
    End Function

    ''' <summary>
    ''' Parses the markup and converts only the document element, so the XML declaration is not
    ''' carried into the JSON.
    ''' </summary>
    Public Function SerializeXML(val As String) As String
        Dim _xmlDoc As New XmlDocument
        _xmlDoc.LoadXml(val)
        Return JsonConvert.SerializeXmlNode(_xmlDoc.DocumentElement)
    End Function

    ''' <summary>
    ''' The JSON needs a single root property to become the document element; Newtonsoft raises an
    ''' error otherwise.
    ''' </summary>
    Public Function DeserializeXML(val As String) As XmlNode
        Return JsonConvert.DeserializeXmlNode(val)
    End Function

#Region "XML to ASObject"

    Public Function XMLToASObject(val As XmlNode) As ASObject

        Return DeserializeObject(SerializeXML(val))

    End Function

    ''' <summary>
    ''' With stringIsPath left at its default of True, val is loaded as a file path or URI; pass
    ''' False to parse val as XML markup.
    ''' </summary>
    Public Function XMLToASObject(val As String, Optional stringIsPath As Boolean = True) As ASObject
        Dim _xmlDoc As New XmlDocument
        If stringIsPath Then
            _xmlDoc.Load(val)
        Else
            _xmlDoc.LoadXml(val)
        End If
        Return XMLToASObject(_xmlDoc.DocumentElement)

    End Function

#End Region

End Class
End Namespace
