' Builds the SQL pieces a listing report needs: the group-by and order-by clauses from the
' report's group and field XML, plus custom-field joins and #cf temp tables. Custom fields fall
' into sets 1, 2 or 3 by which prefix their name contains. addCF and addCalculatedCF register them
' in cfFields1-3 with a data type. fixCalculatedCF, getCFTableAlias and getCFJoin all derive the
' same [cfN<name>] alias, so a rewritten formula refers to the derived table the join creates.
' buildListingGroupBy must run before buildListingOrderBy, which starts from the sqlOrderByGroups
' text it leaves, and the temp-table builders log SQL failures on the report rather than throwing.
Imports System.Text
Imports GALTEVIO.Framework
Imports System.Web
Imports System.Xml
Imports GALTEVIO.Framework.dataAccess

Namespace Reports.Framework
Partial Public Class Services
    Inherits RemoteObjectHandler

    ''' <summary>
    ''' Resets and fills sqlGroupBy and sqlOrderByGroups. Group nodes always feed the order-by list,
    ''' but feed the group-by list only when the advanced option groupBy is 1. With that option on,
    ''' fields whose groupBy attribute is blank or "3" are appended to the group-by list too.
    ''' alreadyGrouped decides whether a comma precedes the next item and is shared by both lists,
    ''' so the first item of each has none. Example: groups Client and Project with the option off
    ''' give an empty sqlGroupBy and " order by [Client], [Project]".
    ''' </summary>
    Private Sub buildListingGroupBy()

        sqlGroupBy = New StringBuilder
        sqlOrderByGroups = New StringBuilder
        Dim n As XmlNode
        Dim alreadyGrouped As Boolean = False
        Dim groupByName As String = ""
        Dim calcFieldSelectName As String = ""

        ' Groups are read in document order, which sets the column order of both clauses.
        For Each n In rptGroups.SelectNodes("group")
            groupByName = u.XMLGetAttrValue(n, "name")

            ' check if group by is TL
            If groupByName.StartsWith("TL ") Then
                ' Each group name starting with "TL " is recorded once in arrTLSegment; the list
                ' is not cleared here, so repeated calls keep earlier entries.
                If arrTLSegment.Contains(groupByName) = False Then
                    arrTLSegment.Add(groupByName)
                End If
            End If

            If alreadyGrouped = False Then
                ' A missing option is read as 0, so grouping stays off unless it is exactly 1.
                If u.OverrideNull(rptAdvancedOptions("groupBy"), 0L) = 1 Then

                    ' get the group by row, for calculated fields, group by the formula, not the alias
                    If u.OverrideBlank(u.XMLGetAttrValue(n, "calculated"), "0") = "1" Then
                        calcFieldSelectName = getCalculatedFieldName(n)
                        sqlGroupBy.Append(calcFieldSelectName)
                    Else
                        sqlGroupBy.Append(fieldNameWithBrackets(groupByName, False, True)) ' group null are saved as spaces
                    End If

                End If

                ' The order-by entry is the bracketed group name, which ORDER BY can resolve as a
                ' column alias; it is added whether or not grouping is on.
                sqlOrderByGroups.Append(bracketName(u.XMLGetAttrValue(n, "name")))
                alreadyGrouped = True
            Else
                ' Same as the first-group branch, but with a leading comma because an earlier
                ' group already started both lists.
                If u.OverrideNull(rptAdvancedOptions("groupBy"), 0L) = 1 Then

                    ' get the group by row, for calculated fields, group by the formula, not the alias
                    If u.OverrideBlank(u.XMLGetAttrValue(n, "calculated"), "0") = "1" Then
                        calcFieldSelectName = getCalculatedFieldName(n)
                        sqlGroupBy.Append(", " & calcFieldSelectName)
                    Else
                        sqlGroupBy.Append(", " & fieldNameWithBrackets(groupByName, False, True)) ' group null are saved as spaces
                    End If

                End If

                sqlOrderByGroups.Append(", " & bracketName(u.XMLGetAttrValue(n, "name")))
            End If

        Next

        ' Second pass over the report fields, appended after the group columns; a field with any
        ' groupBy value other than blank or "3" stays out of GROUP BY.
        If u.OverrideNull(rptAdvancedOptions("groupBy"), 0L) = 1 Then
            For Each n In rptFields.SelectNodes("field")

                If u.OverrideBlank(u.XMLGetAttrValue(n, "groupBy"), "3") = "3" Then

                    If u.OverrideBlank(u.XMLGetAttrValue(n, "calculated"), "0") = "1" Then
                        ' Calculated fields are grouped by their formula text: the description,
                        ' rewritten to cf aliases when useNewCF is set, then passed through DBSafe
                        ' rather than the scrubFreeSQLParameter call used for groups.
                        groupByName = u.XMLGetNodeValue(n, "description", Nothing)
                        If useNewCF Then groupByName = fixCalculatedCF(groupByName)
                        If alreadyGrouped = False Then
                            sqlGroupBy.Append(u.DBSafe(groupByName))
                            alreadyGrouped = True
                        Else
                            sqlGroupBy.Append(", " & u.DBSafe(groupByName))
                        End If
                    Else
                        groupByName = u.XMLGetAttrValue(n, "name")
                        If alreadyGrouped = False Then
                            sqlGroupBy.Append(fieldNameWithBrackets(groupByName, False, True))
                            alreadyGrouped = True
                        Else
                            sqlGroupBy.Append(", " & fieldNameWithBrackets(groupByName, False, True))
                        End If
                    End If

                End If
            Next
        End If

        ' Keywords are prefixed only when something was appended, so with no groups both fragments
        ' stay empty.
        If sqlGroupBy.Length > 0 Then sqlGroupBy.Insert(0, " group by ")
        If sqlOrderByGroups.Length > 0 Then sqlOrderByGroups.Insert(0, " order by ")

    End Sub

    ''' <summary>
    ''' Returns the SQL expression for a calculated field. It takes the description formula and,
    ''' when useNewCF is set, rewrites its custom-field names to joined aliases, then passes the
    ''' result through scrubFreeSQLParameter.
    ''' </summary>
    Private Function getCalculatedFieldName(ByVal field As XmlNode) As String

        Dim selectStatement As String
        selectStatement = u.XMLGetNodeValue(field, "description", Nothing)
        If useNewCF Then selectStatement = fixCalculatedCF(selectStatement)
        Return u.scrubFreeSQLParameter(selectStatement, False)

    End Function

    ''' <summary>
    ''' Builds sqlOrderBy from the group ordering followed by the user sorts, so buildListingGroupBy
    ''' must already have run. n counts the entries written and picks the separator: a space
    ''' straight after " order by ", then commas. With neither groups nor sorts, sqlOrderBy stays
    ''' empty.
    ''' </summary>
    Private Sub buildListingOrderBy()

        Dim arr() As String
        Dim n As Short = 0
        Dim orderbyClause As String = sqlOrderByGroups.ToString() ' get the groups name, i.e. [gname] etc.

        sqlOrderBy = New StringBuilder
        If orderbyClause.Length = 0 Then
            If sorts.Count > 0 Then
                sqlOrderBy.Append(" order by ")
            End If
        Else
            sqlOrderBy.Append(orderbyClause)
            n = n + 1
        End If

        If sorts.Count > 0 Then
            Dim entry As IDictionaryEnumerator = sorts.GetEnumerator
            While entry.MoveNext()
                ' Each sort value is "<order text>|<key text>" and must contain a "|", or arr(1)
                ' is out of range. A sort is skipped when its key text already appears anywhere in
                ' the clause, so a group [Client] also suppresses a sort keyed "Client". Example:
                ' " order by [Client]" plus "[Amount] desc|[Amount]" becomes " order by [Client],
                ' [Amount] desc".
                arr = entry.Value.ToString.Split("|"c)
                If InStr(sqlOrderBy.ToString, arr(1)) = 0 Then
                    If n = 0 Then
                        sqlOrderBy.Append(" " & arr(0))
                    Else
                        sqlOrderBy.Append(", " & arr(0))
                    End If
                    n = n + 1
                End If
            End While
        End If

    End Sub

    ''' <summary>
    ''' Maps a field name to custom-field set 3, 2 or 1 by the prefix it contains anywhere in the
    ''' name, or 0 for an ordinary field. Sets 3 and 2 count only when their entity is configured,
    ''' and they are tested before set 1. A name holding several prefixes therefore goes to the
    ''' highest configured set.
    ''' </summary>
    Private Function getCFNumber(ByVal fieldName As String) As Int32
        Dim i As Int32 = 0
        If cfEntity3.Length > 0 Then
            If InStr(fieldName, cfPrefix3) > 0 Then
                i = 3
                Return i
            End If
        End If
        If cfEntity2.Length > 0 Then
            If InStr(fieldName, cfPrefix2) > 0 Then
                i = 2
                Return i
            End If
        End If
        If InStr(fieldName, cfPrefix1) > 0 Then
            i = 1
        End If
        Return i
    End Function

    ''' <summary>
    ''' Strips the set prefix and label to get the name stored in the custom-field definitions; -1
    ''' means look the set up. Mid is 1-based, so Mid(s, 4) drops three characters, and a label also
    ''' drops itself plus one separator: a set-1 label of length 6 starts the result at character
    ''' 11. Only set 1 allows an empty label, while sets 2 and 3 always drop at least four
    ''' characters. Set 0 returns the name unchanged.
    ''' </summary>
    Private Function getCFFieldDefName(ByVal fieldName As String, Optional ByVal cfNumber As Int32 = -1) As String

        Dim cfDefName As String
        cfDefName = fieldName
        If cfNumber = -1 Then
            cfNumber = getCFNumber(fieldName)
        End If

        Select Case cfNumber

            Case 1
                If Len(cfLabel1) = 0 Then
                    cfDefName = Mid(fieldName, 4)
                Else
                    cfDefName = Mid(fieldName, 4 + cfLabel1.Length + 1)
                End If
            Case 2
                cfDefName = Mid(fieldName, 4 + cfLabel2.Length + 1)
            Case 3
                cfDefName = Mid(fieldName, 4 + cfLabel3.Length + 1)
        End Select

        Return cfDefName

    End Function

    ''' <summary>
    ''' Quotes a SQL Server identifier by wrapping it in brackets and doubling each closing bracket,
    ''' so "a]b" becomes "[a]]b]"; Nothing gives "[]".
    ''' </summary>
    Private Function bracketName(ByVal name As String) As String
        Return "[" & If(name, "").Replace("]", "]]") & "]"
    End Function

    ''' <summary>
    ''' Builds a custom field's derived-table alias from "cf", the set number and the stripped name,
    ''' so set 2 and stripped name Region give "[cf2Region]". fixCalculatedCF builds the same text,
    ''' so the two must stay in step.
    ''' </summary>
    Private Function getCFTableAlias(ByVal fieldName As String, Optional ByVal cfNumber As Int32 = -1) As String
        Dim cfAlias As String = ""
        Dim cfDefName As String = ""
        If cfNumber = -1 Then
            cfNumber = getCFNumber(fieldName)
        End If

        cfDefName = getCFFieldDefName(fieldName, cfNumber)
        cfAlias = bracketName("cf" & cfNumber.ToString & cfDefName)
        Return cfAlias
    End Function

    ''' <summary>
    ''' Returns a LEFT OUTER JOIN to a one-field slice of this company's custom-field values, on
    ''' reportName.&lt;set key field&gt; = alias.CustomFieldKey, so report rows without a value keep
    ''' a null instead of being dropped. The set supplies the key field, the entity and the data
    ''' type recorded by addCF. An unregistered field defaults to string, and set 0 leaves key field
    ''' and entity empty.
    ''' </summary>
    Private Function getCFJoin(ByVal reportName As String, ByVal fieldName As String, Optional ByVal cfNumber As Int32 = -1) As String
        Dim cfJoin As String = ""
        Dim cfDefName As String = ""
        Dim cfTableAlias As String = ""
        Dim cfKeyField As String = ""
        Dim cfEntity As String = ""
        Dim cfDataType As String = "string"

        If cfNumber = -1 Then
            cfNumber = getCFNumber(fieldName)
        End If

        Select Case cfNumber

            Case 1
                cfKeyField = cfKeyField1
                cfEntity = cfEntity1
                If cfFields1.ContainsKey(fieldName) Then
                    cfDataType = CStr(cfFields1(fieldName))
                End If
            Case 2

                cfKeyField = cfKeyField2
                cfEntity = cfEntity2
                If cfFields2.ContainsKey(fieldName) Then
                    cfDataType = CStr(cfFields2(fieldName))
                End If

            Case 3

                cfKeyField = cfKeyField3
                cfEntity = cfEntity3
                If cfFields3.ContainsKey(fieldName) Then
                    cfDataType = CStr(cfFields3(fieldName))
                End If

        End Select

        cfDefName = getCFFieldDefName(fieldName, cfNumber)
        cfTableAlias = getCFTableAlias(fieldName, cfNumber)

        cfJoin = "left outer join (select  CustomFieldKey"

        Select Case cfDataType
            ' Numeric values are cast to decimal(24,4) and read from vCFValuesNull, dates are cast
            ' to datetime, and anything else passes through as text. Entity and field name are
            ' escaped, while companyKey is concatenated as it stands.
            Case "numeric", "number"
                cfJoin = cfJoin & ", cast (FieldValue as decimal(24,4)) as FieldValue"
                cfJoin = cfJoin & ", FieldValue2 from vCFValuesNull Where Entity =" & "'" & u.SQLEscape(cfEntity) & "'" & " and EntityKey = " & companyKey & " and FieldName = '" & u.SQLEscape(cfDefName) & "'"
            Case "date"
                cfJoin = cfJoin & ", cast (FieldValue as datetime) as FieldValue"
                cfJoin = cfJoin & ", FieldValue2 from vCFValues Where Entity =" & "'" & u.SQLEscape(cfEntity) & "'" & " and EntityKey = " & companyKey & " and FieldName = '" & u.SQLEscape(cfDefName) & "'"
            Case Else
                cfJoin = cfJoin & ", FieldValue"
                cfJoin = cfJoin & ", FieldValue2 from vCFValues Where Entity =" & "'" & u.SQLEscape(cfEntity) & "'" & " and EntityKey = " & companyKey & " and FieldName = '" & u.SQLEscape(cfDefName) & "'"
        End Select


        cfJoin = cfJoin & ") as " & cfTableAlias & "  on " & reportName & "." & cfKeyField
        cfJoin = cfJoin & " = " & cfTableAlias & ".CustomFieldKey"
        Return cfJoin
    End Function

    ''' <summary>
    ''' Scans customFieldArr for the first element whose "name" equals fieldName exactly and returns
    ''' its "type". Elements are read late-bound, and defaultDataType ("numeric" unless given) is
    ''' returned when nothing matches.
    ''' </summary>
    Private Function getCFDataType(ByVal fieldName As String, Optional ByVal defaultDataType As String = "numeric") As String

        Dim cfDT As String = defaultDataType
        Dim i As Integer

        Dim customField As Object
        Dim cfName As String
        For i = 0 To customFieldArr.Count - 1
            customField = customFieldArr(i)
            cfName = customField("name")
            If cfName = fieldName Then
                cfDT = customField("type")
                Exit For
            End If
        Next i

        Return cfDT

    End Function

    ''' <summary>
    ''' True when the name is registered in any of the three sets; Or does not short-circuit, so all
    ''' three collections are checked.
    ''' </summary>
    Private Function isCF(ByVal fieldName As String) As Boolean
        Dim cfYN As Boolean = False
        If cfFields1.Contains(fieldName) Or cfFields2.Contains(fieldName) Or cfFields3.Contains(fieldName) Then
            cfYN = True
        End If
        Return cfYN
    End Function

    ' Custom Field stuff
    Private Sub addCF(ByVal fieldName As String, ByVal dataType As String)

        ' addCF records the field in the set chosen by getCFNumber and turns on that set's useCF
        ' flag. A name already present keeps its first data type, and a name with no custom-field
        ' prefix (set 0) is ignored.
        Dim cfNumber As Int32 = 0

        cfNumber = getCFNumber(fieldName)

        Select Case cfNumber

            Case 1
                useCF1 = True
                If Not cfFields1.Contains(fieldName) Then cfFields1.Add(fieldName, dataType)
            Case 2
                useCF2 = True
                If Not cfFields2.Contains(fieldName) Then cfFields2.Add(fieldName, dataType)
            Case 3
                useCF3 = True
                If Not cfFields3.Contains(fieldName) Then cfFields3.Add(fieldName, dataType)

        End Select

    End Sub

    ''' <summary>
    ''' Registers each custom field referenced in a calculated formula. Splitting on "[" leaves each
    ''' bracketed name at the start of a piece, up to its "]": "[X] * [Y]" gives pieces "", "X] * "
    ''' and "Y]", hence names X and Y. A piece counts only if it contains a set prefix and a "]".
    ''' Its type comes from getCFDataType, so names not in customFieldArr default to numeric.
    ''' </summary>
    Private Sub addCalculatedCF(ByVal formula As String)
        Dim arr() As String
        arr = formula.Split("["c)
        Dim n As String
        Dim i As Integer
        Dim x As Integer
        Dim dataType As String
        For x = 0 To arr.Length - 1
            n = arr(x)
            If InStr(n, cfPrefix3) > 0 Then
                i = InStr(n, "]")
                If i > 0 Then
                    n = Mid(n, 1, i - 1)
                    dataType = getCFDataType(n)
                    addCF(n, dataType)
                End If
            ElseIf InStr(n, cfPrefix2) > 0 Then
                i = InStr(n, "]")
                If i > 0 Then
                    n = Mid(n, 1, i - 1)
                    dataType = getCFDataType(n)
                    addCF(n, dataType)
                End If
            ElseIf InStr(n, cfPrefix1) > 0 Then
                i = InStr(n, "]")
                If i > 0 Then
                    n = Mid(n, 1, i - 1)
                    dataType = getCFDataType(n)
                    addCF(n, dataType)
                End If
            End If
        Next x
    End Sub

    ''' <summary>
    ''' Rewrites each custom-field reference in a formula to the value column of its joined derived
    ''' table. For example, "[name]" in set 1 becomes "[cf1&lt;stripped name&gt;].FieldValue",
    ''' matching getCFTableAlias. The set comes from the prefix test in order 3, 2, 1, without
    ''' getCFNumber's entity checks. Replace changes every occurrence, so a field used twice is
    ''' fully rewritten, and names without a prefix are left as written.
    ''' </summary>
    Private Function fixCalculatedCF(ByVal formula As String) As String
        Dim fixedFormula As String = formula
        Dim arr() As String
        arr = formula.Split("["c)
        Dim n As String
        Dim i As Integer
        Dim x As Integer
        Dim searchString As String
        Dim calcFieldName As String
        Dim cfDefName As String
        For x = 0 To arr.Length - 1
            n = arr(x)
            If InStr(n, cfPrefix3) > 0 Then
                i = InStr(n, "]")
                If i > 0 Then
                    searchString = "[" & Mid(arr(x), 1, i - 1) & "]"
                    cfDefName = Mid(arr(x), 1, i - 1)
                    cfDefName = getCFFieldDefName(cfDefName, 3)
                    calcFieldName = bracketName("cf3" & cfDefName) & ".FieldValue"
                    fixedFormula = fixedFormula.Replace(searchString, calcFieldName)
                End If
            ElseIf InStr(n, cfPrefix2) > 0 Then
                i = InStr(n, "]")
                If i > 0 Then
                    searchString = "[" & Mid(arr(x), 1, i - 1) & "]"
                    cfDefName = Mid(arr(x), 1, i - 1)
                    cfDefName = getCFFieldDefName(cfDefName, 2)
                    calcFieldName = bracketName("cf2" & cfDefName) & ".FieldValue"
                    fixedFormula = fixedFormula.Replace(searchString, calcFieldName)
                End If
            ElseIf InStr(n, cfPrefix1) > 0 Then
                i = InStr(n, "]")
                If i > 0 Then
                    searchString = "[" & Mid(arr(x), 1, i - 1) & "]"
                    cfDefName = Mid(arr(x), 1, i - 1)
                    cfDefName = getCFFieldDefName(cfDefName, 1)
                    calcFieldName = bracketName("cf1" & cfDefName) & ".FieldValue"
                    fixedFormula = fixedFormula.Replace(searchString, calcFieldName)
                End If
            End If
        Next x
        Return fixedFormula
    End Function

    ''' <summary>
    ''' Creates and fills the temp table #cf1 with one row per key of this company's set-1 root
    ''' records. Each registered field gets two columns, [k] for FieldValue and [k_k] for
    ''' FieldValue2, typed by its data type, and a type other than string, numeric, number or date
    ''' adds no columns. Nothing is created when cfFields1 is empty. As a local temp table, #cf1 is
    ''' visible only on the database session that created it.
    ''' </summary>
    Private Sub createListingCFTable1()

        Dim sql As String
        sql = "create table #cf1 (CustomFieldKey int null"
        If cfFields1.Count > 0 Then

            Dim iFieldName As String
            Dim fieldName As String
            Dim k As String
            Dim v As String
            Dim en As System.Collections.IEnumerator = cfFields1.GetEnumerator

            ' first build the temp table

            Do While en.MoveNext
                k = en.Current.Key
                v = en.Current.Value
                Select Case v
                    Case "string"

                        sql = sql & ", " & bracketName(k) & " varchar(8000) null"
                        sql = sql & ", " & bracketName(k & "_" & k) & " varchar(8000) null"

                    Case "numeric", "number" ' intentionally check both 'numeric' and 'number'

                        sql = sql & ", " & bracketName(k) & " decimal(24,4) null"
                        sql = sql & ", " & bracketName(k & "_" & k) & " decimal(24,4) null"

                    Case "date"

                        sql = sql & ", " & bracketName(k) & " datetime null"
                        sql = sql & ", " & bracketName(k & "_" & k) & " datetime null"

                End Select
            Loop
            sql = sql & ")"
            ' The index covers CustomFieldKey, the column every per-field update matches on.
            Dim indx As String = "create index tempcfidx1 on #cf1(CustomFieldKey)"
            Dim insrt As String

            ' The key source depends on the root table. tCompany and tUser filter by
            ' OwnerCompanyKey, tStaff reads its keys from tUser by CompanyKey, purchase order
            ' lines take the company from their header order, and other tables filter by their own
            ' CompanyKey. Only keys above 0 are inserted.
            Select Case cfRootTable1
                Case "tCompany", "tUser"
                    insrt = "Insert Into #cf1 (CustomFieldKey)" _
                        & " Select " & cfRootKeyField1 & " from " & cfRootTable1 & " (nolock)" _
                        & " Where " & cfRootKeyField1 & " > 0" _
                        & " and OwnerCompanyKey = " & companyKey
                Case "tStaff"
                    insrt = "Insert Into #cf1 (CustomFieldKey)" _
                    & " Select " & cfRootKeyField1 & " from tUser (nolock)" _
                    & " Where " & cfRootKeyField1 & " > 0" _
                    & " and CompanyKey = " & companyKey
                Case "tPurchaseOrderDetail"
                    insrt = "Insert Into #cf1 (CustomFieldKey)" _
                        & " Select pod." & cfRootKeyField1 & " from tPurchaseOrderDetail pod (nolock)" _
                        & " inner join tPurchaseOrder po (nolock) on pod.PurchaseOrderKey = po.PurchaseOrderKey" _
                        & " Where pod." & cfRootKeyField1 & " > 0" _
                        & " and po.CompanyKey = " & companyKey
                Case Else
                    insrt = "Insert Into #cf1 (CustomFieldKey)" _
                        & " Select " & cfRootKeyField1 & " from " & cfRootTable1 & " (nolock)" _
                        & " Where " & cfRootKeyField1 & " > 0" _
                        & " and CompanyKey = " & companyKey
            End Select

            ' run the temp table creation sql
            d.RemoveParameters(False)
            ' Each statement has its own handler, so a failure becomes two HTML-encoded error
            ' rows, the message and the failed SQL, and the next statement is still tried. The
            ' check after the insert then stops before any value updates once the data layer
            ' reports errors.
            Try
                d.ExecNonQuery(CommandType.Text, sql, True)
            Catch ex As Exception
                Me.appendError(HttpUtility.HtmlEncode(ex.Message), "row", "", "")
                Me.appendError(HttpUtility.HtmlEncode("Temp Table:" & sql), "row", "", "")
            End Try
            Try
                d.ExecNonQuery(CommandType.Text, indx, True)
            Catch ex As Exception
                Me.appendError(HttpUtility.HtmlEncode(ex.Message), "row", "", "")
                Me.appendError(HttpUtility.HtmlEncode("Temp Table Index:" & indx), "row", "", "")
            End Try
            Try
                d.ExecNonQuery(CommandType.Text, insrt, True)
            Catch ex As Exception
                Me.appendError(HttpUtility.HtmlEncode(ex.Message), "row", "", "")
                Me.appendError(HttpUtility.HtmlEncode("Main Insert:" & insrt), "row", "", "")
            End Try
            If d.ErrorCount > 0 Then Exit Sub

            ' Copies each field's values into its two columns. The definition name is derived as
            ' getCFFieldDefName does for set 1. Rows whose FieldValue is null or empty are not
            ' matched, so their columns stay null. A failing update adds only a warning, but the
            ' loop stops as soon as the data layer reports an error.
            en = cfFields1.GetEnumerator
            Do While en.MoveNext
                k = en.Current.Key
                v = en.Current.Value
                If Len(cfLabel1) = 0 Then
                    fieldName = Mid(k, 4)
                Else
                    fieldName = Mid(k, 4 + cfLabel1.Length + 1)
                End If
                iFieldName = "update #cf1" _
                    & " set " & bracketName(k) & " = FieldValue, " & bracketName(k & "_" & k) & " = FieldValue2" _
                    & " From vCFValues" _
                    & " Where vCFValues.FieldName = '" & u.SQLEscape(fieldName) & "'" _
                    & " and EntityKey = " & companyKey _
                    & " and Entity = '" & u.SQLEscape(cfEntity1) & "'" _
                    & " and #cf1.CustomFieldKey" & " = vCFValues.CustomFieldKey AND LEN(ISNULL(FieldValue, '')) > 0"
                Try
                    d.ExecNonQuery(CommandType.Text, iFieldName, True)
                Catch ex As Exception
                    Me.appendWarning(HttpUtility.HtmlEncode(ex.Message))
                End Try
                If d.ErrorCount > 0 Then Exit Sub
            Loop
        End If
    End Sub

    ''' <summary>
    ''' Same steps as createListingCFTable1 for set 2 and #cf2, using cfFields2, cfRootTable2,
    ''' cfRootKeyField2 and cfEntity2; nothing is created when cfFields2 is empty.
    ''' </summary>
    Private Sub createListingCFTable2()

        Dim sql As String
        sql = "create table #cf2 (CustomFieldKey int null"
        If cfFields2.Count > 0 Then

            Dim iFieldName As String
            Dim fieldName As String
            Dim k As String
            Dim v As String
            Dim en As System.Collections.IEnumerator = cfFields2.GetEnumerator

            ' first build the temp table

            Do While en.MoveNext
                k = en.Current.Key
                v = en.Current.Value
                Select Case v
                    Case "string"

                        sql = sql & ", " & bracketName(k) & " varchar(8000) null"
                        sql = sql & ", " & bracketName(k & "_" & k) & " varchar(8000) null"

                    Case "numeric", "number" ' intentionally check both 'numeric' and 'number'

                        sql = sql & ", " & bracketName(k) & " decimal(24,4) null"
                        sql = sql & ", " & bracketName(k & "_" & k) & " decimal(24,4) null"

                    Case "date"

                        sql = sql & ", " & bracketName(k) & " datetime null"
                        sql = sql & ", " & bracketName(k & "_" & k) & " datetime null"

                End Select
            Loop
            sql = sql & ")"
            Dim indx As String = "create index tempcfidx2 on #cf2(CustomFieldKey)"
            Dim insrt As String

            Select Case cfRootTable2
                Case "tCompany", "tUser"
                    insrt = "Insert Into #cf2 (CustomFieldKey)" _
                        & " Select " & cfRootKeyField2 & " from " & cfRootTable2 & " (nolock)" _
                        & " Where " & cfRootKeyField2 & " > 0" _
                        & " and OwnerCompanyKey = " & companyKey
                Case "tStaff"
                    insrt = "Insert Into #cf2 (CustomFieldKey)" _
                    & " Select " & cfRootKeyField2 & " from tUser (nolock)" _
                    & " Where " & cfRootKeyField2 & " > 0" _
                    & " and CompanyKey = " & companyKey
                Case "tPurchaseOrderDetail"
                    insrt = "Insert Into #cf2 (CustomFieldKey)" _
                        & " Select pod." & cfRootKeyField2 & " from tPurchaseOrderDetail pod (nolock)" _
                        & " inner join tPurchaseOrder po (nolock) on pod.PurchaseOrderKey = po.PurchaseOrderKey" _
                        & " Where pod." & cfRootKeyField2 & " > 0" _
                        & " and po.CompanyKey = " & companyKey
                Case Else
                    insrt = "Insert Into #cf2 (CustomFieldKey)" _
                        & " Select " & cfRootKeyField2 & " from " & cfRootTable2 & " (nolock)" _
                        & " Where " & cfRootKeyField2 & " > 0" _
                        & " and CompanyKey = " & companyKey
            End Select

            ' run the temp table creation sql
            d.RemoveParameters(False)
            Try
                d.ExecNonQuery(CommandType.Text, sql, True)
            Catch ex As Exception
                Me.appendError(HttpUtility.HtmlEncode(ex.Message), "row", "", "")
                Me.appendError(HttpUtility.HtmlEncode("Temp Table:" & sql), "row", "", "")
            End Try
            Try
                d.ExecNonQuery(CommandType.Text, indx, True)
            Catch ex As Exception
                Me.appendError(HttpUtility.HtmlEncode(ex.Message), "row", "", "")
                Me.appendError(HttpUtility.HtmlEncode("Temp Table Index:" & indx), "row", "", "")
            End Try
            Try
                d.ExecNonQuery(CommandType.Text, insrt, True)
            Catch ex As Exception
                Me.appendError(HttpUtility.HtmlEncode(ex.Message), "row", "", "")
                Me.appendError(HttpUtility.HtmlEncode("Main Insert:" & insrt), "row", "", "")
            End Try
            If d.ErrorCount > 0 Then Exit Sub

            en = cfFields2.GetEnumerator
            Do While en.MoveNext
                k = en.Current.Key
                v = en.Current.Value
                ' There is no empty-label case here: the name always loses its first 4 + label
                ' length characters, matching getCFFieldDefName for set 2.
                fieldName = Mid(k, 4 + cfLabel2.Length + 1)
                iFieldName = "update #cf2" _
                    & " set " & bracketName(k) & " = FieldValue, " & bracketName(k & "_" & k) & " = FieldValue2" _
                    & " From vCFValues" _
                    & " Where vCFValues.FieldName = '" & u.SQLEscape(fieldName) & "'" _
                    & " and EntityKey = " & companyKey _
                    & " and Entity = '" & u.SQLEscape(cfEntity2) & "'" _
                    & " and #cf2.CustomFieldKey = vCFValues.CustomFieldKey AND LEN(ISNULL(FieldValue, '')) > 0"
                Try
                    d.ExecNonQuery(CommandType.Text, iFieldName, True)
                Catch ex As Exception
                    Me.appendWarning(HttpUtility.HtmlEncode(ex.Message))
                End Try
                If d.ErrorCount > 0 Then Exit Sub
            Loop
        End If
    End Sub

End Class

End Namespace
