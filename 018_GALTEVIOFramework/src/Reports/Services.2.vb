' Builds the SELECT column list for a listing report in the shared sqlSelect builder. It reads
' three sources in order: hidden fields, the "field" nodes of rptFields, then the "group" nodes of
' rptGroups. Each column becomes a bracketed view column, a custom field value, or a calculated
' formula, wrapped in an aggregate when the report totals. As side effects it registers custom and
' calculated fields, collects "TL " segment names in arrTLSegment and records a sort for each
' field, so that state is filled while the text is built. The finished text is prefixed with
' "select " only when at least one column was written.
Namespace Reports

    Partial Public Class Services
        Inherits RemoteObjectHandler

#Region "Listing Queries"

        ''' <summary>
        ''' One blnComma flag spans all three passes, so only the first column written has no
        ''' leading comma, whichever pass writes it; every later column starts with ", ".
        ''' </summary>
        Private Sub buildListingSelect()
            Dim blnComma As Boolean = False
            Dim i As Integer
            Dim xNode As System.Xml.XmlNode
            Dim hiddenField As String
            Dim fieldSQL As String = ""
            Dim fieldSQLClose As String = ""
            Dim selSQL As String
            Dim name As String
            Dim description As String
            Dim groupBy As String
            Dim strDataType As String
            Dim [alias] As String
            Dim totals As Boolean = False
            Dim cfNo As Integer
            Dim cfField As String
            Dim calculatedField As String

            ' Replaced on each call, so the builder holds only the columns from this run.
            sqlSelect = New System.Text.StringBuilder

            ' Hidden fields are listed only when the groupBy option is 0; when totals are on they
            ' are left out of the column list.
            If l.OverrideNull(rptAdvancedOptions.Item("groupBy"), 0) = 0 Then

                Dim countHideFields As Integer = rptHideFields.Length - 1

                For i = 0 To countHideFields

                    ' Hidden fields that match a custom field key column are qualified with the
                    ' view name and re-aliased to the bare name. For example, key ID on view V
                    ' gives "V.ID as [ID]"; any other hidden field is just "[ID]".
                    If rptHideFields(i) = cfKeyField1 Or rptHideFields(i) = cfKeyField2 Or rptHideFields(i) = cfKeyField3 Then
                        hiddenField = rptViewName & "." & rptHideFields(i) & " as [" & rptHideFields(i) & "]"
                    Else
                        hiddenField = "[" & rptHideFields(i) & "]"
                    End If

                    If Not blnComma Then
                        [alias] = ""
                        blnComma = True
                    Else
                        [alias] = ", "
                    End If

                    sqlSelect.Append([alias] & hiddenField & vbCrLf)
                Next
            End If

            ' Snapshot of the hidden-field text only. The field loop tests names against this
            ' copy, not against the growing builder.
            selSQL = sqlSelect.ToString

            ' determine if group by or totals
            If l.OverrideNull(rptAdvancedOptions.Item("groupBy"), 0) = 1 Then
                ' Only option value 1 turns totals on; any other value leaves every field
                ' unaggregated.
                totals = True
            End If

            ' create list of fields
            For Each xNode In rptFields.SelectNodes("field")
                name = l.XMLGetAttrValue(xNode, "name")
                description = l.XMLGetNodeValue(xNode, "description")
                ' The dataType attribute chooses the cast or null replacement applied to custom
                ' field values below.
                strDataType = l.XMLGetAttrValue(xNode, "dataType")

                'Check if fields is first level TL segment, if so add to TL Segment array
                If name.StartsWith("TL ") Then
                    ' Each "TL " name is added once, however many nodes carry it.
                    If Not arrTLSegment.Contains(name) Then
                        arrTLSegment.Add(name)
                    End If
                End If


                ' add to CF if necessary (needed for custom sorts)
                If l.XMLGetAttrValue(xNode, "calculated") = "1" Then
                    ' A calculated field's formula is held in its description. Any element that
                    ' ReportFormulaError reports is HTML-encoded into an error row, but the field
                    ' is still registered and selected.
                    Dim formulaError As String = l.ReportFormulaError(l.XMLGetNodeValue(xNode, "description"))
                    If formulaError.Length > 0 Then appendError(HttpUtility.HtmlEncode("The calculated field """ & name & """ uses """ & formulaError & """, which a report formula cannot use."), "row", "", "")
                    addCalculatedCF(l.XMLGetNodeValue(xNode, "description"))
                Else
                    ' Registration happens for every field, including fields skipped below as
                    ' already selected, so sorts on them can still use the custom field.
                    addCF(name, strDataType)
                End If


                ' Fixed duplicate field bug by simply checking if the field exists in the string
                If InStr(selSQL, "[" & name & "]") = 0 Then
                    If Not blnComma Then
                        [alias] = ""
                        blnComma = True
                    Else
                        [alias] = ", "
                    End If

                    ' With totals off, fieldSQL and fieldSQLClose keep their initial empty
                    ' strings, so no aggregate is applied.
                    If totals Then
                        ' if groupBy, determine totals operator (sum, count, avg, min, max)
                        groupBy = l.OverrideBlank(l.XMLGetAttrValue(xNode, "groupBy"), "3")
                        ' A missing groupBy attribute defaults to "3", which means no aggregate.
                        ' For example, groupBy "6" on field Amount yields "sum([Amount]) as
                        ' [Amount]".
                        Select Case groupBy
                            Case "1" ' avg
                                fieldSQL = "avg("
                                fieldSQLClose = ")"
                            Case "2" ' count
                                fieldSQL = "count("
                                fieldSQLClose = ")"
                            Case "3"
                                fieldSQL = ""
                                fieldSQLClose = ""
                            Case "4" ' max
                                fieldSQL = "max("
                                fieldSQLClose = ")"
                            Case "5" ' min
                                fieldSQL = "min("
                                fieldSQLClose = ")"
                            Case "6" ' sum
                                fieldSQL = "sum("
                                fieldSQLClose = ")"
                        End Select
                    End If

                    ' A calculated column selects the formula text itself, aliased to the field
                    ' name. With useNewCF, fixCalculatedCF rewrites the formula first.
                    If l.XMLGetAttrValue(xNode, "calculated") = "1" Then
                        calculatedField = l.XMLGetNodeValue(xNode, "description")
                        If useNewCF Then
                            calculatedField = fixCalculatedCF(calculatedField)
                        End If
                        ' When an aggregate applies, the whole wrapped expression, alias included,
                        ' passes through DBSafe. Otherwise the formula and the name are each
                        ' passed through DBSafe separately.
                        If fieldSQL.Length > 0 Then
                            sqlSelect.Append([alias] & l.DBSafe(fieldSQL & calculatedField & fieldSQLClose & " as [" & l.DBSafe(l.XMLGetAttrValue(xNode, "name")) & "]"))
                        Else
                            sqlSelect.Append([alias] & l.DBSafe(calculatedField) & " as [" & l.DBSafe(l.XMLGetAttrValue(xNode, "name")) & "]")
                        End If
                    Else
                        ' Check if field needs to be wrapped in select boject
                        If cfFields1.Contains(name) Or cfFields2.Contains(name) Or cfFields3.Contains(name) Then
                            ' getCFNumber gives the custom field set (1 to 3) that holds the name.
                            ' The old path reads column [name] from temp table #cf1, #cf2 or #cf3.
                            ' The new path reads FieldValue from the alias returned by
                            ' getCFTableAlias.
                            cfNo = getCFNumber(name)

                            ' switch between old and new custom field processing
                            If useNewCF Then
                                cfField = getCFTableAlias(name, cfNo) & ".FieldValue "
                            Else
                                Select Case cfNo
                                    Case 1
                                        cfField = "#cf1.[" & name & "]"
                                    Case 2
                                        cfField = "#cf2.[" & name & "]"
                                    Case 3
                                        cfField = "#cf3.[" & name & "]"
                                End Select
                            End If

                            ' Custom field values are normalised by dataType: dates are cast to
                            ' datetime, strings replace null with '' and numbers replace null with
                            ' 0. Any aggregate then wraps the normalised value, e.g.
                            ' "sum(isnull(x, 0)) as [Qty]".
                            Select Case strDataType
                                Case "date"
                                    cfField = "cast (" & cfField & " as datetime)"
                                    If fieldSQL.Length > 0 Then
                                        sqlSelect.Append([alias] & fieldSQL & cfField & fieldSQLClose & " as [" & name & "]")
                                    Else
                                        sqlSelect.Append([alias] & cfField & " as [" & name & "]")
                                    End If
                                Case "string"
                                    If fieldSQL.Length > 0 Then
                                        sqlSelect.Append([alias] & fieldSQL & "isnull(" & cfField & ", '')" & fieldSQLClose & " as [" & name & "]")
                                    Else
                                        sqlSelect.Append([alias] & "isnull(" & cfField & ", '') as [" & name & "]")
                                    End If
                                Case "numeric", "number"
                                    If fieldSQL.Length > 0 Then
                                        sqlSelect.Append([alias] & fieldSQL & "isnull(" & cfField & ", 0)" & fieldSQLClose & " as [" & name & "]")
                                    Else
                                        sqlSelect.Append([alias] & "isnull(" & cfField & ", 0) as [" & name & "]")
                                    End If
                            End Select
                        Else
                            If fieldSQL.Length > 0 Then
                                sqlSelect.Append([alias] & fieldSQL & "[" & name & "]" & fieldSQLClose & " as [" & name & "]")
                            Else
                                ' An unaggregated plain column keeps its own name, so no "as"
                                ' alias is added.
                                sqlSelect.Append([alias] & "[" & name & "]")
                            End If
                        End If
                    End If
                End If

                ' A line break is written after every field node, including nodes skipped as
                ' already present.
                sqlSelect.Append(vbCrLf)

                ' sorts
                addSort(xNode, "[" & name & "]")
            Next

            ' The refreshed snapshot now holds hidden fields and fields, so a group already listed
            ' as a field is not selected a second time.
            selSQL = sqlSelect.ToString
            ' Groups are selected as raw values: no aggregate, no sort registration and no line
            ' break between them.
            For Each xNode In rptGroups.SelectNodes("group")
                name = l.XMLGetAttrValue(xNode, "name")
                strDataType = l.XMLGetAttrValue(xNode, "dataType")

                ' add to CF if necessary (needed for custom sorts)
                If l.XMLGetAttrValue(xNode, "calculated") = "1" Then
                    Dim formulaError As String = l.ReportFormulaError(l.XMLGetNodeValue(xNode, "description"))
                    If formulaError.Length > 0 Then appendError(HttpUtility.HtmlEncode("The calculated field """ & name & """ uses """ & formulaError & """, which a report formula cannot use."), "row", "", "")
                    addCalculatedCF(l.XMLGetNodeValue(xNode, "description"))
                Else
                    ' Groups register their custom and calculated fields in the same way as
                    ' fields, before the duplicate check.
                    addCF(name, strDataType)
                End If

                ' Used InStr function to check if field is in SQL statement
                If InStr(selSQL, "[" & name & "]") = 0 Then
                    If Not blnComma Then
                        [alias] = ""
                        blnComma = True
                    Else
                        [alias] = ", "
                    End If

                    ' check if field needs to be wrapped in select boject
                    If cfFields1.Contains(name) Or cfFields2.Contains(name) Or cfFields3.Contains(name) Then
                        cfNo = getCFNumber(name)

                        ' switch between old and new custom field processing
                        If useNewCF Then
                            ' The alias and temp-table choice follow the same rules as in the
                            ' field loop.
                            cfField = getCFTableAlias(name, cfNo) & ".FieldValue "
                        Else
                            Select Case cfNo
                                Case 1
                                    cfField = "#cf1.[" & name & "]"
                                Case 2
                                    cfField = "#cf2.[" & name & "]"
                                Case 3
                                    cfField = "#cf3.[" & name & "]"
                            End Select
                        End If

                        ' Unlike the field loop, the type here comes from the cfFieldsN collection
                        ' that holds the name, overriding the node's dataType attribute.
                        If cfFields1.Contains(name) Then
                            strDataType = cfFields1.Item(name)
                        ElseIf cfFields2.Contains(name) Then
                            strDataType = cfFields2.Item(name)
                        ElseIf cfFields3.Contains(name) Then
                            strDataType = cfFields3.Item(name)
                        End If

                        Select Case strDataType
                            Case "string"
                                sqlSelect.Append([alias] & "isnull(" & cfField & ", '') as [" & name & "]")
                            Case "date"
                                ' Group dates are cast to smalldatetime, not the datetime used for
                                ' fields.
                                cfField = "cast (" & cfField & " as smalldatetime)"
                                sqlSelect.Append([alias] & cfField & " as [" & name & "]")
                            Case "numeric", "number"
                                sqlSelect.Append([alias] & "isnull(" & cfField & ", 0) as [" & name & "]")
                        End Select
                    Else
                        ' A calculated group selects its formula aliased to its name, rewritten by
                        ' fixCalculatedCF when useNewCF is set.
                        If l.XMLGetAttrValue(xNode, "calculated") = "1" Then
                            calculatedField = l.XMLGetNodeValue(xNode, "description")
                            If useNewCF Then
                                calculatedField = fixCalculatedCF(calculatedField)
                            End If
                            sqlSelect.Append([alias] & l.DBSafe(calculatedField) & " as [" & l.DBSafe(l.XMLGetAttrValue(xNode, "name")) & "]")
                        Else
                            ' A plain group column is selected by its bracketed name alone.
                            sqlSelect.Append([alias] & "[" & name & "]")
                        End If
                    End If

                End If

            Next
            ' The prefix is added only when some column text exists. With no hidden fields, no
            ' fields and no new groups, the builder stays empty and holds no "select " at all.
            If sqlSelect.Length > 0 Then sqlSelect.Insert(0, "select ")
        End Sub

#End Region


    End Class

End Namespace
