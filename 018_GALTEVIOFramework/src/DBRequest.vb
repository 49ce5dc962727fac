' Runs SQL requests from remote-object calls and returns the results in an ASObject response.
' execData runs either raw SQL text (request key "sql") or a named stored procedure. It returns
' one table, or with getDataSet every result table under names the caller chooses. execNoData runs
' the same way without rows and returns the return value, identity and output parameters.
' getSchema lists the columns of a named table or view. Each public method first calls
' initRequest, and the two execution methods build their parameters from the parms and parmProp
' collections.
Option Explicit On
Imports System.Data.SqlClient
Imports com.TheSilentGroup.Fluorine
Imports System.Xml


''' <summary>
''' Request handler whose public functions take the incoming ASObject and hand back the shared
''' response object, filling its data section and returnValue entry.
''' </summary>
Public Class DBRequest : Inherits RemoteObjectHandler


#Region " Public Methods"

    ''' <summary>
    ''' The result goes in response: returnValue is 1 when the DAL reports Populated and -1
    ''' otherwise. The rows go to data under "table", or, in dataset mode, through addTable under
    ''' one name per table.
    ''' </summary>
    Public Function execData(ByVal request As ASObject) As ASObject
        ' Executes a stored procedure which can return a record set

        If Not initRequest(request, True) Then Return response

        Dim d As New DAL
        Dim dt As DataTable
        Dim ds As DataSet
        Dim parmObject As ASObject
        ' When getDataSet is absent or blank it falls back to False, so a single DataTable is
        ' returned.
        Dim getdataSet As Boolean = OverrideBlank(request.Item("getDataSet"), False)

        Try

            ' A "sql" key takes priority: the procedureName, parms and getDataSet settings are
            ' then ignored and the text is run as it stands.
            If request.ContainsKey("sql") Then
                ' For generic queries through the generic sql method
                dt = d.ExecuteDataTable(CommandType.Text, CStr(request.Item("sql")))
                If d.Populated Then
                    data.Add("table", dt)
                    response.Add("returnValue", 1)
                Else
                    response.Add("returnValue", -1)
                End If
            Else
                Dim getOutputValue As Boolean
                ' Each parameter value is checked for the placeholder strings "[UserKey]" and
                ' "[CompanyKey]", which stand for the current user and company keys, so the client
                ' never has to send those values itself.
                For Each parm As DictionaryEntry In parms
                    If TypeOf parm.Value Is String Then
                        Select Case parm.Value
                            Case "[UserKey]"
                                parm.Value = userKey
                            Case "[CompanyKey]"
                                parm.Value = companyKey
                        End Select
                    ElseIf IsNothing(parm.Value) Then
                        ' A Nothing value on a SqlParameter counts as "not supplied", so
                        ' DBNull.Value is used to pass an explicit SQL NULL.
                        parm.Value = DBNull.Value
                    End If
                    ' parmProp, keyed like parms, holds an optional ASObject per parameter with
                    ' "type" and "output" entries. Parameters without an entry are added with
                    ' their type inferred from the value.
                    If parmProp.ContainsKey(parm.Key) Then
                        parmObject = CType(parmProp.Item(parm.Key), ASObject)
                        getOutputValue = OverrideBlank(parmObject.Item("output"), False)
                        Select Case parmObject.Item("type")
                            Case "date"
                                If getOutputValue Then
                                    ' Output date parameters are sized 16 and keep the incoming
                                    ' value as their starting value.
                                    d.AddParameter("@" & parm.Key, SqlDbType.SmallDateTime, _
                                        ParameterDirection.Output, 16, parm.Value)
                                Else
                                    d.AddParameter("@" & parm.Key, SqlDbType.SmallDateTime, parm.Value)
                                End If
                            Case "decimal"
                                If getOutputValue Then
                                    ' Output decimals also pass 24 and 4 after the value. Input
                                    ' decimals go through AddParameterDec instead.
                                    d.AddParameter("@" & parm.Key, SqlDbType.Decimal, _
                                        ParameterDirection.Output, 16, parm.Value, 24, 4)
                                Else
                                    d.AddParameterDec("@" & parm.Key, parm.Value)
                                End If
                            Case "money"
                                If getOutputValue Then
                                    d.AddParameter("@" & parm.Key, SqlDbType.Money, ParameterDirection.Output)
                                Else
                                    d.AddParameter("@" & parm.Key, SqlDbType.Money, 16, parm.Value)
                                End If
                            Case "guid"
                                If getOutputValue Then
                                    d.AddParameter("@" & parm.Key, SqlDbType.UniqueIdentifier, ParameterDirection.Output)
                                Else
                                    d.AddParameter("@" & parm.Key, cGUID(parm.Value))
                                End If
                            ' Any parameter typed "identity" adds the fixed name @oIdentity,
                            ' whatever the parameter's own key is.
                            Case "identity"
                                d.AddIdentity("@oIdentity")
                            Case Else
                                If getOutputValue Then
                                    d.AddParameter("@" & parm.Key, ParameterDirection.Output)
                                Else
                                    d.AddParameter("@" & parm.Key, parm.Value)
                                End If
                        End Select
                    Else
                        d.AddParameter("@" & parm.Key, parm.Value)
                    End If
                Next
                ' Dataset mode lets one procedure return several result sets, each stored as its
                ' own table.
                If getdataSet Then
                    ' To facilitate joins between database tables and to include return values
                    ds = d.ExecuteDataset(CStr(request.Item("procedureName")))
                    If d.Populated Then
                        ' This checks to see if any tables names were specified
                        Dim tableNames As Array = CType(request.Item("tableNames"), Array)
                        Dim tableName As String
                        ' Names are matched to tables by position, and missing or blank names fall
                        ' back to "Table" plus the index. For example, tableNames {"orders"} with
                        ' two result tables gives "orders" and "Table1".
                        For i As Integer = 0 To ds.Tables.Count - 1
                            tableName = ""
                            If tableNames IsNot Nothing Then
                                If tableNames.Length > i Then
                                    tableName = OverrideBlank(tableNames(i))
                                End If
                            End If
                            If tableName.Length = 0 Then tableName = "Table" & i.ToString
                            addTable(ds.Tables(i), tableName)
                        Next
                    End If
                Else
                    dt = d.ExecuteDataTable(CStr(request.Item("procedureName")))
                    If d.Populated Then
                        data.Add("table", dt)
                        response.Add("returnValue", 1)
                    Else
                        response.Add("returnValue", -1)
                    End If
                End If
            End If
        Catch ex As Exception
            ' Failures are recorded as error text rather than thrown, so the caller still gets a
            ' response with an end time.
            appendError(ex.Message)
        End Try

        setEndTime()
        Return response

    End Function

    ''' <summary>
    ''' Returns returnValue from the DAL, plus "identity" when an identity parameter was declared,
    ''' plus one entry per output parameter keyed by its name without the "@".
    ''' </summary>
    Public Function execNoData(ByVal request As ASObject) As ASObject
        ' Executes a stored procedure which does not return a record set
        ' Used for Inserts and Updates

        If Not initRequest(request, True) Then Return response

        Dim d As DAL = New DAL
        Dim getOutputValue As Boolean
        Dim parmObject As ASObject
        Dim identity As Boolean
        Dim outputParms As Hashtable = Nothing

        ' Raw SQL text skips all parameter handling and returns only the return value.
        If request.ContainsKey("sql") Then
            Try
                'For generic queries through the generic sql method
                d.ExecNonQuery(CommandType.Text, CStr(request.Item("sql")), True)
                response.Add("returnValue", d.ReturnValue)
            Catch ex As Exception
                appendError(ex.Message)
            End Try
        Else
            For Each parm As DictionaryEntry In parms
                parmObject = CType(parmProp.Item(parm.Key), ASObject)
                If TypeOf parm.Value Is String Then
                    Select Case parm.Value
                        Case "[UserKey]"
                            parm.Value = userKey
                        Case "[CompanyKey]"
                            parm.Value = companyKey
                    End Select
                ElseIf IsNothing(parm.Value) Then
                    parm.Value = DBNull.Value
                End If
                If parmProp.ContainsKey(parm.Key) Then
                    parmObject = CType(parmProp.Item(parm.Key), ASObject)
                    getOutputValue = OverrideBlank(parmObject.Item("output"), False)
                    If getOutputValue Then
                        ' Output parameter names are gathered once each, so a repeated key cannot
                        ' make the response Add of the same key fail after execution.
                        If outputParms Is Nothing Then outputParms = New Hashtable
                        If Not outputParms.Contains(parm.Key.ToString) Then outputParms.Add(parm.Key.ToString, parm.Key)
                    End If
                    Select Case parmObject.Item("type")
                        Case "date"
                            If getOutputValue Then
                                d.AddParameter("@" & parm.Key, SqlDbType.SmallDateTime, _
                                    ParameterDirection.Output, 16, parm.Value)
                            Else
                                d.AddParameter("@" & parm.Key, SqlDbType.SmallDateTime, parm.Value)
                            End If
                        Case "decimal"
                            If getOutputValue Then
                                d.AddParameter("@" & parm.Key, SqlDbType.Decimal, _
                                    ParameterDirection.Output, 16, parm.Value, 24, 4)
                            Else
                                d.AddParameterDec("@" & parm.Key, parm.Value)
                            End If
                        Case "money"
                            If getOutputValue Then
                                d.AddParameter("@" & parm.Key, SqlDbType.Money, ParameterDirection.Output)
                            Else
                                d.AddParameter("@" & parm.Key, SqlDbType.Money, 16, parm.Value)
                            End If
                        Case "guid"
                            If getOutputValue Then
                                d.AddParameter("@" & parm.Key, SqlDbType.UniqueIdentifier, ParameterDirection.Output)
                            Else
                                d.AddParameter("@" & parm.Key, cGUID(parm.Value))
                            End If
                        Case "identity"
                            ' Setting this flag is what makes the identity value get read back
                            ' after execution.
                            d.AddIdentity("@oIdentity")
                            identity = True
                        Case Else
                            If getOutputValue Then
                                d.AddParameter("@" & parm.Key, ParameterDirection.Output)
                            Else
                                d.AddParameter("@" & parm.Key, parm.Value)
                            End If
                    End Select
                Else
                    d.AddParameter("@" & parm.Key, parm.Value)
                End If
            Next
            Try
                ' Output values can only be read after the command has run, which is why the
                ' read-back follows ExecNonQuery inside the same Try.
                d.ExecNonQuery(CStr(request.Item("procedureName")))
                response.Add("returnValue", d.ReturnValue)
                If identity Then response.Add("identity", d.GetIdentity("@oIdentity"))
                If outputParms IsNot Nothing Then
                    For Each parm As DictionaryEntry In outputParms
                        ' Each output value is read back under its "@"-prefixed name and stored in
                        ' response under the bare key, e.g. key "total" is read from @total and
                        ' returned as "total".
                        response.Add(parm.Key, d.GetParameterValue("@" & parm.Key.ToString))
                    Next
                End If
            Catch ex As Exception
                appendError(ex.Message)
            End Try
        End If
        setEndTime()
        Return response
    End Function

    ''' <summary>
    ''' Puts two views of the columns in data: schemaObject maps each column name to its type, and
    ''' schemaArray keeps the column order as a list of name/type pairs.
    ''' </summary>
    Public Function getSchema(ByVal request As ASObject) As ASObject
        ' Returns a schema based on a view
        If Not initRequest(request, True) Then Return response

        Dim schemaObject As Hashtable = New Hashtable
        Dim schemaArray As New ArrayList(100)
        Dim temp As Hashtable
        Dim node As XmlNode
        Dim elem As XmlElement
        Dim doc As New XmlDocument
        Dim name As String, type As String
        Dim ds As DataSet
        d.RemoveParameters(False)
        Try
            ' The predicate 1 = 2 matches no rows, so only the column structure comes back. The
            ' object name is bracketed by QuoteObjectName rather than inserted raw.
            ds = d.ExecuteDataset(System.Data.CommandType.Text, "select * from " & QuoteObjectName(request.Item("dbObject")) & " where 1 = 2")
        Catch ex As Exception
            appendError("The data base object could not be found.  Error = '" & ex.Message & "'")
            Return response
        End Try
        If d.ReturnValue < 0 Then
            appendError("The data view could not be found.")
            Return response
        End If
        ' Removing the "xs:" prefix leaves plain element names, so the attributes can be read
        ' without a namespace manager.
        doc.LoadXml(Replace(ds.GetXmlSchema(), "xs:", ""))
        ' In DataSet.GetXmlSchema output the path schema > element > complexType > choice >
        ' element > complexType > sequence leads to the sequence node, whose child elements are
        ' the columns of the first table.
        For Each node In doc.DocumentElement.FirstChild.FirstChild.FirstChild.FirstChild.FirstChild.FirstChild
            elem = CType(node, XmlElement)
            ' The XML schema encodes spaces in column names as _x0020_, so they are turned back
            ' into spaces. For example, "Order_x0020_Date" becomes "Order Date".
            name = Replace(XMLGetAttrValue(elem, "name"), "_x0020_", " ")
            type = XMLGetAttrValue(elem, "type")
            ' If a name appears twice, only the first type is kept, and the array holds no
            ' repeats.
            If Not schemaObject.Contains(name) Then
                schemaObject.Add(name, type)
                temp = New Hashtable
                temp.Add("name", name)
                temp.Add("type", type)
                schemaArray.Add(temp)
            End If
        Next
        data.Add("schemaObject", schemaObject)
        data.Add("schemaArray", schemaArray)
        setEndTime()
        Return response

    End Function

#End Region

#Region " Private Methods"

    ''' <summary>
    ''' Each dot-separated part is trimmed and stripped of one leading and trailing bracket, and any
    ''' "]" inside it is doubled. So "dbo.MyView" becomes "[dbo].[MyView]" and "Order]X" becomes
    ''' "[Order]]X]".
    ''' </summary>
    Private Shared Function QuoteObjectName(ByVal objectName As Object) As String
        ' Brackets each part of a (schema-qualified) object name
        Dim parts() As String = Convert.ToString(objectName).Split("."c)
        For i As Integer = 0 To parts.Length - 1
            Dim part As String = parts(i).Trim().TrimStart("["c).TrimEnd("]"c)
            ' Parts left empty, as in "a..b", stay empty rather than becoming "[]". A Nothing name
            ' converts to an empty string and returns empty.
            If part.Length > 0 Then parts(i) = "[" & part.Replace("]", "]]") & "]"
        Next
        Return String.Join(".", parts)
    End Function

#End Region

End Class
