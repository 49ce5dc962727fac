' Builds the SQL group-by and order-by clauses for listing reports, and turns custom-field
' references into joins against custom-field value views. buildListingGroupBy fills sqlGroupBy and
' sqlOrderByGroups from the report's group and field definitions. buildListingOrderBy then starts
' from sqlOrderByGroups, so it must run after buildListingGroupBy. Custom-field names are sorted
' into one of three sets by prefix and recorded with a data type; each becomes a table alias and a
' left outer join, and fixCalculatedCF writes the same alias into formulas so they point at the
' joined value. getDynamicData renames calculated fields and records CF_ entries, runs
' report-specific selection, and then refreshes calculated and custom fields before selecting the
' data.
Imports GALTEVIO.Framework.ReportingManager
Imports com.TheSilentGroup.Fluorine
Imports System.Data.SqlClient
Imports System.Text
Imports wjf = WJAPP.Framework
Imports UEL = GALTEVIO.Framework.UserErrorLogger
Imports XTE = WJAPP.Framework.XTypeExt
Imports OT = WJAPP.Framework.OptionTranslator
Imports WJRpt.WJR
Imports System.Web
Imports System.Text.RegularExpressions
Imports nsoftware.InEBank

Namespace WJAPP.Framework.Reporting
    Partial Public Class ReportingManager
        Inherits GALTEVIO.Framework.RemoteObjectHandler
        ' Collection to list the CFTableAliases used for this report
        ' Has to follow the setup and is set very soon upon class new and reused extensively 

        Private Sub buildListingGroupBy()
            ' Both builders are created anew on each call, so any clause text from an earlier
            ' build is dropped.
            sqlGroupBy = New StringBuilder
            sqlOrderByGroups = New StringBuilder
            Dim fields As ASObject
            ' firstOne decides whether a leading comma is needed and is shared with the
            ' custom-field loop below, so that loop's first entry gets a comma when a group was
            ' already written.
            Dim firstOne As Boolean = False
            Dim fieldName As String = ""
            For Each fields In rptGroups("children")
                fieldName = fields("name")
                ' Group names starting with "TL " are added to arrTLSegment once each, however
                ' often they appear.
                If fieldName.StartsWith("TL ") Then
                    If Not arrTLSegment.Contains(fieldName) Then arrTLSegment.Add(fieldName)
                End If
                If firstOne = False Then
                    ' Groups enter the group-by clause only when the report definition's GroupBy
                    ' is 1, but they always enter the order-by groups.
                    If OverrideNull(rptDef("GroupBy"), 0) = 1 Then
                        If OverrideBlank(fields("calculated"), "0") = "1" Then
                            sqlGroupBy.Append(getCalculatedFieldName(fields))
                        Else
                            sqlGroupBy.Append(fieldNameWithBrackets(fieldName, False))
                        End If
                    End If
                    ' A calculated group is ordered by its name with spaces turned into
                    ' underscores, so "Net Margin" becomes [Net_Margin]; any other group is
                    ' ordered by its bracketed name as it stands.
                    If OverrideBlank(fields("calculated"), 0, "") = 1 Then
                        ' need to wrap field name in [] If contains spaces
                        sqlOrderByGroups.Append(bracketName(Replace(fields("name"), " ", "_")))
                    Else
                        sqlOrderByGroups.Append(bracketName(fields("name")))
                    End If
                    firstOne = True
                Else
                    If OverrideNull(rptDef("GroupBy"), 0) = 1 Then
                        If OverrideBlank(fields("calculated"), "0") = "1" Then
                            sqlGroupBy.Append(", " & getCalculatedFieldName(fields))
                        Else
                            sqlGroupBy.Append(", " & fieldNameWithBrackets(fieldName, False))
                        End If
                    End If
                    If OverrideBlank(fields("calculated"), 0, "") = 1 Then
                        ' need to wrap field name in [] If contains spaces
                        sqlOrderByGroups.Append(", " & bracketName(Replace(fields("name"), " ", "_")))
                    Else
                        sqlOrderByGroups.Append(", " & bracketName(fields("name")))
                    End If
                End If
            Next

            ' fold in custom fields selected as part of this detailed listing report
            If OverrideNull(rptDef("GroupBy"), 0) = 1 Then
                ' When grouping is on, any field whose groupBy is "3" or blank is grouped too. A
                ' calculated field uses its formula with custom-field references rewritten and
                ' passed through DBSafe; any other field uses its bracketed name.
                For Each fields In rptFields("children")
                    If OverrideBlank(fields("groupBy"), "3") = "3" Then
                        If OverrideBlank(fields("calculated"), "0") = "1" Then
                            ' we need to replace the field names in the innerText with the internal field names
                            fieldName = fields("innerText")
                            fieldName = fixCalculatedCF(fieldName)
                            If firstOne = False Then
                                sqlGroupBy.Append(DBSafe(fieldName))
                                firstOne = True
                            Else
                                sqlGroupBy.Append(", " & DBSafe(fieldName))
                            End If
                        Else
                            fieldName = fields("name")
                            If firstOne = False Then
                                sqlGroupBy.Append(fieldNameWithBrackets(fieldName, False))
                                firstOne = True
                            Else
                                sqlGroupBy.Append(", " & fieldNameWithBrackets(fieldName, False))
                            End If
                        End If
                    End If
                Next
            End If

            ' The keywords are added only when something was appended, so a report with nothing to
            ' group or order yields empty clauses.
            If sqlGroupBy.Length > 0 Then sqlGroupBy.Insert(0, " group by ")
            If sqlOrderByGroups.Length > 0 Then sqlOrderByGroups.Insert(0, " order by ")
        End Sub

        ''' <summary>
        ''' Closing brackets are doubled so the name stays one bracketed identifier; for example a]b
        ''' becomes [a]]b].
        ''' </summary>
        Private Function bracketName(ByVal name As String) As String
            Return "[" & Replace(name, "]", "]]") & "]"
        End Function

        ''' <summary>
        ''' The group-by expression for a calculated field is its formula with custom-field
        ''' references rewritten to alias.FieldValue by fixCalculatedCF, then passed through
        ''' scrubFreeSQLParameter.
        ''' </summary>
        Private Function getCalculatedFieldName(field As ASObject) As String
            Dim ret As String = field("innerText")

            Return scrubFreeSQLParameter(fixCalculatedCF(ret))
        End Function

        '       sqlOrderBy = orderByGroups + sorts with no "repeat" names
        Private Sub buildListingOrderBy()
            ' i counts the items already written to the clause; while it is 0, the next sort is
            ' written without a leading comma.
            Dim i As Int16 = 0
            Dim arr() As String
            Dim dict As IDictionaryEnumerator
            Dim ordBys As String = sqlOrderByGroups.ToString

            sqlOrderBy = New StringBuilder
            ' With no group orderings, the keyword is written only if there are sorts. Otherwise
            ' the group orderings open the clause and i becomes 1, so every sort after them gets a
            ' comma.
            If ordBys.Length = 0 Then
                If sorts.Count > 0 Then sqlOrderBy.Append(" order by ")
            Else
                sqlOrderBy.Append(ordBys)
                i += 1
            End If

            If sorts.Count > 0 Then
                dict = sorts.GetEnumerator
                Do While dict.MoveNext
                    ' Each sort value is split on "|": part 0 holds the direction text and part 1
                    ' the column label. For example, "x asc|Client Name" gives safeAsName("Client
                    ' Name") followed by " ASC ".
                    arr = dict.Value.ToString.Split("|")
                    Dim sortName As String = safeAsName(arr(1))
                    'If sortName is a custom field that is entirely handled
                    If (InStr(sortName, "CF[")) = 0 Then
                        ' The test is case-insensitive, and any first part without " asc" sorts
                        ' descending.
                        If InStr(arr(0).ToLower, " asc") <> 0 Then
                            sortName &= " ASC "
                        Else
                            sortName &= " DESC "
                        End If
                    End If
                    ' making sure Not to repeat sorting by same names used for group by
                    ' arr(1) should contain the long label of the column used for sorting
                    If InStr(sqlOrderBy.ToString, bracketName(arr(1))) = 0 AndAlso InStr(sqlOrderBy.ToString, bracketName(Replace(arr(1), " ", "_"))) = 0 Then
                        If i = 0 Then
                            sqlOrderBy.Append(" " & sortName)
                        Else
                            sqlOrderBy.Append(", " & sortName)
                        End If
                        i += 1
                    End If
                Loop
            End If
        End Sub

        ''' <summary>
        ''' Finds the set a name belongs to by substring match on the prefixes, testing set 3, then
        ''' 2, then 1. Sets 3 and 2 are tested only when their entity is non-empty, and 0 means no
        ''' set matched.
        ''' </summary>
        Private Function getCFNumber(ByVal fieldName As String) As Integer
            Dim cfNumber As Integer = 0
            ' to work with more than 1 set of Custom Fields (assume 3 for now).
            ' Do we have a 3rd custom field name group?
            If cfEntity3.Length > 0 Then
                If InStr(fieldName, cfPrefix3) > 0 Then
                    cfNumber = 3
                    Return cfNumber
                End If
            End If
            ' Do we have a 2n custom field name group?
            If cfEntity2.Length > 0 Then
                If InStr(fieldName, cfPrefix2) > 0 Then
                    cfNumber = 2
                    Return cfNumber
                End If
            End If

            If InStr(fieldName, cfPrefix1) > 0 Then
                cfNumber = 1
            End If
            Return cfNumber
        End Function
        ''' <summary>
        ''' Strips the first three characters, the set's label and one separator. With cfLabel1
        ''' "Client" (6 characters), Mid starts at 4+6+1=11, so "CF_Client_Region" gives "Region".
        ''' Set 1 with an empty label drops only three characters, and set 0 returns the name
        ''' unchanged.
        ''' </summary>
        Private Function getCFFieldDefName(ByVal fieldName As String, Optional ByVal cfNumber As Integer = -1) As String
            ' strip off leading CF label plus underscore
            Dim def As String = fieldName
            If cfNumber = -1 Then cfNumber = getCFNumber(fieldName)
            Select Case cfNumber
                Case 1
                    If Len(cfLabel1) = 0 Then
                        def = Mid(fieldName, 4)
                    Else
                        def = Mid(fieldName, 4 + cfLabel1.Length + 1)
                    End If
                Case 2
                    def = Mid(fieldName, 4 + cfLabel2.Length + 1)
                Case 3
                    def = Mid(fieldName, 4 + cfLabel3.Length + 1)
            End Select
            Return def
        End Function
        ''' <summary>
        ''' The alias has the form [cf&lt;set&gt;&lt;def&gt;], for example [cf1Region].
        ''' fixCalculatedCF builds the same text, so rewritten formulas refer to the join that
        ''' getCFJoin creates.
        ''' </summary>
        Private Function getCFTableAlias(ByVal fieldName As String, Optional ByVal cfNumber As Integer = -1) As String
            Dim tableAlias As String = ""
            Dim fieldDef As String = ""
            If cfNumber = -1 Then cfNumber = getCFNumber(fieldName)
            fieldDef = getCFFieldDefName(fieldName, cfNumber)
            tableAlias = "[cf" & cfNumber.ToString & fieldDef & "]"
            Return tableAlias
        End Function

        ''' <summary>
        ''' Returns a left outer join to a filtered subquery holding one custom field's values,
        ''' linking reportName's key field for that set to CustomFieldKey.
        ''' </summary>
        Private Function getCFJoin(ByVal reportName As String, ByVal fieldName As String, Optional ByVal cfNumber As Integer = -1) As String
            Dim myJoin As String = ""
            Dim fieldDef As String = ""
            Dim tableAlias As String = ""
            Dim sourceFieldName As String = ""
            Dim cfEntity As String = ""
            ' The type stays "string" when the name is not recorded in its set's dictionary, and
            ' also for set 0, where no case matches.
            Dim dataType As String = "string"

            If cfNumber = -1 Then cfNumber = getCFNumber(fieldName)

            Select Case cfNumber
                Case 1
                    sourceFieldName = cfKeyField1
                    cfEntity = cfEntity1
                    If cfFields1.ContainsKey(fieldName) Then dataType = cfFields1(fieldName)
                Case 2
                    sourceFieldName = cfKeyField2
                    cfEntity = cfEntity2
                    If cfFields2.ContainsKey(fieldName) Then dataType = cfFields2(fieldName)
                Case 3
                    sourceFieldName = cfKeyField3
                    cfEntity = cfEntity3
                    If cfFields3.ContainsKey(fieldName) Then dataType = cfFields3(fieldName)
            End Select
            fieldDef = getCFFieldDefName(fieldName, cfNumber)
            tableAlias = getCFTableAlias(fieldName, cfNumber)
            myJoin = "left outer join (select CustomFieldKey"
            ' Numeric values are cast to decimal(24,4) and read from vCFValuesNull. Date values
            ' are cast to datetime, and other values are taken as stored; both of these read
            ' vCFValues.
            Select Case dataType
                Case "numeric", "number"
                    myJoin &= ", cast (FieldValue as decimal(24,4)) as FieldValue"
                    myJoin &= ", FieldValue2 from vCFValuesNull "
                Case "date"
                    myJoin &= ", cast (FieldValue as datetime) as FieldValue"
                    myJoin &= ", FieldValue2 from vCFValues "
                Case Else ' string
                    myJoin &= ", FieldValue"
                    myJoin &= ", FieldValue2 from vCFValues "
            End Select
            ' The subquery keeps only rows for this set's entity, companyKey and the stripped
            ' field name, with single quotes doubled in both text values.
            myJoin &= "Where Entity ='" & Replace(cfEntity, "'", "''") & "'" & " and EntityKey = " & companyKey _
                    & " and FieldName = '" & Replace(fieldDef, "'", "''") & "') as " & tableAlias & "  on " & reportName & "." & sourceFieldName
            myJoin &= " = " & tableAlias & ".CustomFieldKey"
            Return myJoin
        End Function

        ''' <summary>
        ''' Returns the type of the first customFieldArr entry whose name matches exactly, or
        ''' defaultDataType ("numeric") when none does.
        ''' </summary>
        Private Function getCFDataType(ByVal fieldName As String, Optional ByVal defaultDataType As String = "numeric") As String
            Dim newType As String = defaultDataType
            Dim i As Integer
            Dim obj As Object
            Dim name As String
            For i = 0 To customFieldArr.Count - 1
                obj = customFieldArr(i)
                name = obj("name")
                If name = fieldName Then
                    newType = obj("type")
                    Exit For
                End If
            Next
            Return newType
        End Function


        ''' <summary>
        ''' True when any of the three set dictionaries holds the name.
        ''' </summary>
        Private Function isCF(ByVal fieldName As String) As Boolean
            Dim myBoolean As Boolean = False
            If cfFields1.Contains(fieldName) Or cfFields2.Contains(fieldName) Or cfFields3.Contains(fieldName) Then myBoolean = True
            Return myBoolean
        End Function

        ''' <summary>
        ''' Marks the name's set as used and records its data type. A repeated name keeps its first
        ''' type, and a name matching no set is ignored.
        ''' </summary>
        Private Sub addCF(ByVal fieldName As String, ByVal dataType As String)
            Dim cfNumber As Integer = 0
            cfNumber = getCFNumber(fieldName)
            Select Case cfNumber
                Case 1
                    useCF1 = True
                    If Not cfFields1.Contains(fieldName) Then
                        cfFields1.Add(fieldName, dataType)
                    End If
                Case 2
                    useCF2 = True
                    If Not cfFields2.Contains(fieldName) Then
                        cfFields2.Add(fieldName, dataType)
                    End If
                Case 3
                    useCF3 = True
                    If Not cfFields3.Contains(fieldName) Then
                        cfFields3.Add(fieldName, dataType)
                    End If
            End Select
        End Sub

        ''' <summary>
        ''' Splitting on "[" gives pieces that each begin just after an opening bracket, and the
        ''' text before the next "]" is the bracketed name. For "[A] + [B]" the pieces are "", "A] +
        ''' " and "B]", giving names A and B, and each one containing a prefix is registered through
        ''' addCF.
        ''' </summary>
        Private Sub addCalculatedCF(ByVal formula As String)
            Dim arr() As String = formula.Split("[")
            Dim rec As String
            Dim pos, i As Integer
            Dim dataType As String
            For i = 0 To arr.Length - 1
                rec = arr(i)
                'is it a lookup custom field value?  in the format CFx
                If InStr(rec, cfPrefix3) > 0 Then
                    pos = InStr(rec, "]")
                    If pos > 0 Then
                        rec = Mid(rec, 1, pos - 1)
                        dataType = getCFDataType(rec)
                        addCF(rec, dataType)
                    End If
                ElseIf InStr(rec, cfPrefix2) > 0 Then
                    pos = InStr(rec, "]")
                    If pos > 0 Then
                        rec = Mid(rec, 1, pos - 1)
                        dataType = getCFDataType(rec)
                        addCF(rec, dataType)
                    End If
                ElseIf InStr(rec, cfPrefix1) > 0 Then
                    pos = InStr(rec, "]")
                    If pos > 0 Then
                        rec = Mid(rec, 1, pos - 1)
                        dataType = getCFDataType(rec)
                        addCF(rec, dataType)
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Each bracketed reference containing a prefix becomes
        ''' [cf&lt;set&gt;&lt;def&gt;].FieldValue, for example [&lt;name&gt;] becomes
        ''' [cf1&lt;def&gt;].FieldValue. Replace acts on the whole string, so every repeat of a
        ''' reference changes at its first match, and bracketed names without a prefix stay as they
        ''' are.
        ''' </summary>
        Private Function fixCalculatedCF(ByVal formula As String) As String
            ' is it a calculated custom field?
            Dim ret As String = formula
            Dim arr() As String = formula.Split("[")
            Dim rec As String
            Dim pos, i As Integer
            Dim replaceStr As String
            Dim replaceWithStr As String
            For i = 0 To arr.Length - 1
                rec = arr(i)
                'is it a lookup custom field value?  in the format CFx
                If InStr(rec, cfPrefix3) > 0 Then
                    pos = InStr(rec, "]")
                    If pos > 0 Then
                        replaceStr = "[" & Mid(arr(i), 1, pos - 1) & "]"
                        replaceWithStr = Mid(arr(i), 1, pos - 1)
                        ' The set number is passed explicitly, so the stripped name follows the
                        ' prefix matched here rather than getCFNumber's entity checks.
                        replaceWithStr = getCFFieldDefName(replaceWithStr, 3)
                        replaceWithStr = "[cf3" + replaceWithStr + "].FieldValue"
                        ret = ret.Replace(replaceStr, replaceWithStr)
                    End If
                ElseIf InStr(rec, cfPrefix2) > 0 Then
                    pos = InStr(rec, "]")
                    If pos > 0 Then
                        replaceStr = "[" & Mid(arr(i), 1, pos - 1) & "]"
                        replaceWithStr = Mid(arr(i), 1, pos - 1)
                        replaceWithStr = getCFFieldDefName(replaceWithStr, 2)
                        replaceWithStr = "[cf2" + replaceWithStr + "].FieldValue"
                        ret = ret.Replace(replaceStr, replaceWithStr)
                    End If
                ElseIf InStr(rec, cfPrefix1) > 0 Then
                    pos = InStr(rec, "]")
                    If pos > 0 Then
                        replaceStr = "[" & Mid(arr(i), 1, pos - 1) & "]"
                        replaceWithStr = Mid(arr(i), 1, pos - 1)
                        replaceWithStr = getCFFieldDefName(replaceWithStr, 1)
                        replaceWithStr = "[cf1" + replaceWithStr + "].FieldValue"
                        ret = ret.Replace(replaceStr, replaceWithStr)
                    End If
                End If
            Next
            Return ret
        End Function

        Private Sub getDynamicData()
            Dim myFields As ASObject
            ' rptOptions is replaced with the request's dynamicOptions on every call.
            rptOptions = parms("dynamicOptions")
            Dim reportID As String = OverrideBlank(rptDef("ReportID"))
            Dim newString As String

            ' all right, before we do anything let's identify the CF_attributes expancion
            ' that are on the listing if any and update the Dic to remember the ones that
            '  are present
            For Each myFields In rptFields("children")
                ' Fields whose name starts with "CF_" are recorded in CF_Entities with 0, meaning
                ' they were seen among the listed fields.
                If Left(myFields("name"), 3) = "CF_" Then
                    CF_Entities.Add(myFields("name"), 0)
                Else

                    ' For a calculated field, hyphens in its name become underscores and
                    ' replaceCalcFields rewrites its formula. Its column heading is then mapped to
                    ' the new name in rptCalcTrans.
                    If myFields("calculated") = "1" Then
                        myFields("name") = Replace(myFields("name"), "-", "_")

                        newString = replaceCalcFields(myFields("innerText"), "rptFields")

                        myFields("innerText") = newString


                        rptCalcTrans.Add(myFields("columnHeading"), myFields("name"))
                    End If
                End If
            Next

            If rptGroups("children") IsNot Nothing Then
                For Each myGroup As ASObject In rptGroups("children")
                    ' A CF_ group is set to 1 whether or not it was already listed as a field, so
                    ' 1 marks a custom field that is also used for grouping.
                    If Left(myGroup("name"), 3) = "CF_" Then
                        If CF_Entities.ContainsKey(myGroup("name")) Then
                            CF_Entities(myGroup("name")) = 1
                        Else
                            CF_Entities.Add(myGroup("name"), 1)
                        End If
                    Else
                        If myGroup("calculated") = "1" Then
                            newString = replaceCalcFields(myGroup("innerText"), "rptGroups")

                            myGroup("name") = Replace(myGroup("name"), "-", "_")
                            myGroup("innerText") = newString
                            ' This assignment by key overwrites any mapping a field with the same
                            ' heading added above, so the group's name wins.
                            rptCalcTrans(myGroup("columnHeading")) = myGroup("name")
                        End If

                    End If
                Next
            End If

            ' Only these four report IDs run an extra selection step, and CampaignPLMulti reuses
            ' the project routine with True.
            If reportID = "ClientPLMulti" Then
                selectClientPLMultiData()
            ElseIf reportID = "ProjectBudgetAnalysis" Then
                selectProjectBudgetAnalysisData()
            ElseIf reportID = "ProjectPLMulti" Then
                selectProjectPLMultiData(False)
            ElseIf reportID = "CampaignPLMulti" Then
                selectProjectPLMultiData(True)
            End If

            ' These calls run only after the names and formulas above are rewritten: calculated
            ' fields, then groups, then custom fields, then the data selection.
            updateDynamicCalculatedFields(rptFields, "field")
            updateDynamicCalculatedFields(rptGroups, "group")
            updateDynamicCustomFields()
            selectDynamicData()

        End Sub

    End Class
End Namespace
