Imports System.Exception
Imports System.IO
Imports GALTEVIO.Framework
Imports System.Text
Imports com.TheSilentGroup.Fluorine
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Export.Pdf.Section
Imports GrapeCity.ActiveReports.Export.Excel.Section
Imports System.Math
Imports GALTEVIO.Framework.Drilldown

Namespace Reports.Framework.Platinum
Partial Public Class ReportingManager
    Inherits RemoteObjectHandler



#Region " Local Variables "
#End Region

#Region " Private Methods "
    ''' <summary>
    ''' Build after information on last fiscal year
    ''' </summary>
    ''' <param name="fldInfo">Object containinf field information</param>
    ''' <param name="dataType">Field data type</param>
    ''' <returns>Condition segment</returns>
    Private Function buildLastFiscalYearCondition(ByVal fldInfo As Object, ByVal dataType As Object) As String
        Dim firstMonth As Integer = u.OverrideBlank(f.GetPreferenceRow(Me.companyKey)("FirstMonth"), 1, "")
        Dim startDte As DateTime = New DateTime(Users_Today.Year - 1, firstMonth, 1)
        Dim endDte As DateTime = startDte.AddYears(1).AddDays(-1)
        Dim value As String
        If endDte > Today Then
            startDte = startDte.AddYears(-1)
            endDte = endDte.AddYears(-1)
        End If

        If chkDteEligible(dataType, startDte, endDte) Then
            value = setDteCondition(fldInfo, startDte, endDte, True, "")
        Else
            value = " BETWEEN '" & Format(startDte, "yyyy-MM-dd") _
                & "' AND '" & Format(endDte, "yyyy-MM-dd") & "'"
        End If
        Return value
    End Function
    ''' <summary>
    ''' Build last fiscal quarter condition
    ''' </summary>
    ''' <param name="fldInfo"></param>
    ''' <param name="dataType"></param>
    ''' <returns></returns>
    Private Function buildLastFiscalQuarterCondition(ByVal fldInfo As Object, ByVal dataType As Object) As String
        Dim curDate As DateTime = Me.Today
        Dim firstMonth As Integer = u.OverrideBlank(f.GetPreferenceRow(Me.companyKey)("FirstMonth"), 1, "")
        Dim startDte As DateTime = New DateTime(curDate.Year, firstMonth, 1)
        Dim endDte As Date
        Dim value As String
        If firstMonth > curDate.Month Then
            'Find first month of the fiscal quarter. Make sure that your first day of the quarter is not 
            'after today
            While startDte > curDate
                startDte = startDte.AddMonths(-3)
            End While
        Else
            'Find first month of the fiscal quarter. Make sure that your first day of the quarter is not 
            'late of this year or goes into the next year
            While startDte.Month + 3 <= curDate.Month
                startDte = startDte.AddMonths(3)
            End While
        End If
        endDte = startDte.AddDays(-1)

        startDte = startDte.AddMonths(-3)
        If chkDteEligible(dataType, startDte, endDte) Then
            value = setDteCondition(fldInfo, startDte, endDte, True, "")
        Else
            value = " BETWEEN '" & Format(startDte, "yyyy-MM-dd") _
                & "' AND '" & Format(endDte, "yyyy-MM-dd") & "'"
        End If
        Return value
    End Function

    'This function creates a sql statement for those fields not required to be in sql groupby
    Private Sub buildListingGroupBy()
        sqlGroupBy = New StringBuilder
        sqlOrderByGroups = New System.Text.StringBuilder
        Dim fld As ASObject
        Dim delimiter As String = ""
        Dim asName As String = ""
        For Each fld In rptGroups("children")
            asName = fld("name")
            'Add group fields to the list of the TL segments if they have not been added already
            If asName.StartsWith("TL ") Then
                If Not arrTLSegment.Contains(asName) Then
                    arrTLSegment.Add(asName)
                End If
            End If
            If u.OverrideNull(rptDef("GroupBy"), 0) = 1 Then
                If u.OverrideBlank(fld("calculated"), "0") = "1" Then
                    sqlGroupBy.Append(delimiter & Me.getCalculatedFieldName(fld))
                Else
                    sqlGroupBy.Append(delimiter & fieldNameWithBrackets(asName, False, False, True, False))
                End If
            End If
            'sqlOrderBy from group definition
            If u.OverrideBlank(fld("calculated"), 0, "") = 1 Then
                sqlOrderByGroups.Append(delimiter & "[" & Me.safeAsName(fld("name")) & "]")
            Else
                sqlOrderByGroups.Append(delimiter & "[" & Me.safeAsName(fld("name")) & "]")
            End If
            If delimiter.Length = 0 Then
                delimiter = ", "
            End If
        Next
        'Add Standard GroupByFields to sql
        If u.OverrideNull(rptDef("GroupBy"), 0) = 1 Then
            For Each fld In rptFields("children")
                If u.OverrideBlank(fld("calcAfter"), 0, "") = 0 Then
                    If u.OverrideBlank(fld("groupBy"), "3") = "3" Then
                        If u.OverrideBlank(fld("calculated"), "0") = "1" Then
                            sqlGroupBy.Append(delimiter & Me.getCalculatedFieldName(fld))
                        Else
                            asName = fld("name")
                            sqlGroupBy.Append(delimiter & fieldNameWithBrackets(asName, False, False, True, True))
                        End If
                    End If
                    If delimiter.Length = 0 And sqlGroupBy.Length > 0 Then
                        delimiter = ", "
                    End If
                End If
            Next
        End If
        'Complete sqlGroupBy
        If sqlGroupBy.Length > 0 Then
            If colorField.Length > 0 Then
                sqlGroupBy.Append(delimiter & colorField)
            End If
            sqlGroupBy.Insert(0, " group by ")
        End If
        If sqlOrderByGroups.Length > 0 Then
            sqlOrderByGroups.Insert(0, " order by ")
        End If
    End Sub
    ''' <summary>
    ''' Return formula of the calculated filed for group by or order by statement
    ''' </summary>
    ''' <param name="fld"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function getCalculatedFieldName(ByVal fld As ASObject) As String
        Dim formula As String = fld("innerText")

        Return u.scrubFreeSQLParameter(fixCalculatedCF(formula), True).Replace("#", "'")
    End Function
    'This function creates sql orderby statement
    Private Sub buildListingOrderBy()
        Dim cnt As Int16 = 0
        Dim arr() As String
        Dim strTmp As String
        Dim str As String = sqlOrderByGroups.ToString   'Add GroupBy fields first

        sqlOrderBy = New StringBuilder
        If str.Length > 0 Then
            sqlOrderBy.Append(str)
            cnt = cnt + 1
        Else
            If sorts.Count > 0 Then
                sqlOrderBy.Append(" order by ")
            End If
        End If
        'Add the rest fields
        If sorts.Count > 0 Then
            Dim de As IDictionaryEnumerator = sorts.GetEnumerator
            While de.MoveNext()
                arr = de.Value.ToString.Split("|")
                strTmp = safeAsName(arr(1))
                'When sorting, if you double click on the rowCount equation name, the report bombs out
                If strTmp = "[RowCount]" Then strTmp = "count(*)"

                'Don't want to sort by label field. Causes 2 columns on sql select statement to have the same
                ' name "Item.ItemNumber vs. Item.ItemNumber". causes a bottleneck when we try to access one
                ' of the columns
                If InStr(strTmp, "CF[") = 0 Then
                    If InStr(arr(0).ToLower, " asc") <> 0 Then     'find the word asc
                        strTmp += " ASC "
                    Else
                        strTmp += " DESC "
                    End If
                End If
                If InStr(safeAsName(sqlOrderBy.ToString), safeAsName(arr(1))) = 0 Then  'Dont' add duplicate columns.
                    If cnt = 0 Then
                        sqlOrderBy.Append(" " & strTmp)
                    Else
                        sqlOrderBy.Append(", " & strTmp)
                    End If
                    cnt = cnt + 1
                End If

            End While
        End If
    End Sub
    Private Function buildListingCalcAfter(ByVal sql As String) As String
        Dim fld As ASObject
        If Me.calcAfterFields.Count = 0 And Me.calcAfterWhere.Count = 0 Then
            Return sql
        End If
        Dim strSelect As String = "Select * "
        Dim fldName As String
        'First build select part
        For Each fld In calcAfterFields
            fldName = stripFieldSpaces(fld("innerText"))
            strSelect += ", " & reportSQL(fldName) & " as [" & Me.safeAsName(fld("name")) & "]"
        Next
        'Add Where Condition 
        Dim where As String = ""
        If calcAfterWhere.Count > 0 Then
            andOr = ""
            For Each fld In calcAfterWhere
                where &= stripFieldSpaces(buildListingWhereCond(fld, New Hashtable))
            Next
            If where.Length > 0 Then
                where = " Where " & where
            End If
        End If
        Return strSelect & " from (" & sql & ") as " & Me.rptViewName & " " & where
    End Function
    ''' <summary>
    ''' Removes spaces from field Name=
    ''' "Price each": Price_each
    ''' A space passed in a field name like "Age latest": CF[Age latest]:numeric causes an error in execution.
    ''' This sub will trim the spaces and replace with underscore
    ''' </summary>
    ''' <param name="formula"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function stripFieldSpaces(ByVal formula As String) As String
        Dim arr() As String = formula.Split("[")
        Dim fldName As String
        Dim cfTagName As String
        For ndx As Integer = 0 To arr.Length - 1
            fldName = arr(ndx)
            If fldName.IndexOf("]") > -1 Then
                cfTagName = fldName.Substring(0, fldName.IndexOf("]"))
                fldName = cfTagName.Replace(" ", "_")
                formula = formula.Replace("[" & cfTagName & "]", "[" & fldName & "]")
            End If
        Next
        Return formula
    End Function

#Region " CF Table Management "
    Private Shared Function newCFDirections() As ReportingManager.CFDirection()
        Dim x(MAX_CF) As ReportingManager.CFDirection
        Dim i As Integer
        For i = 0 To MAX_CF
            x(i) = New ReportingManager.CFDirection()
        Next
        Return x
    End Function
    Private Shared Function cfAttr(ByVal baseName As String, ByVal cfNumber As Integer) As String
        If cfNumber <= 1 Then
            Return baseName
        End If
        Return baseName & cfNumber.ToString
    End Function
    ''' <summary>
    ''' Trying to find a CF number of the given field.
    ''' </summary>
    ''' <param name="fieldName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function getCFNumber(ByVal fieldName As String) As Integer
        Dim cfNumber As Integer = 0
        Dim test As Integer = MAX_CF
        While test >= 2
            If cfDir(test).Entity.Length > 0 Then
                If InStr(fieldName, cfDir(test).Prefix) > 0 Then
                    cfNumber = test
                    Return cfNumber
                End If
            End If
            test -= 1
        End While
        If InStr(fieldName, cfDir(1).Prefix) > 0 Then
            cfNumber = 1
        End If
        Return cfNumber
    End Function
    ''' <summary>
    ''' This method does the same as getCFNumber but took away the key field check.
    ''' </summary>
    ''' <param name="text"></param>
    ''' <returns></returns>
    ''' <remarks>
    ''' Don't add code! If this method is the same as getCFNumber then just take it out!
    ''' </remarks>
    Private Function matchCFPrefix(ByVal text As String) As Integer
        Dim test As Integer = MAX_CF
        While test >= 2
            If cfDir(test).Entity.Length > 0 Then
                If InStr(text, cfDir(test).Prefix) > 0 Then
                    Return test
                End If
            End If
            test -= 1
        End While
        If InStr(text, cfDir(1).Prefix) > 0 Then
            Return 1
        Else
            Return 0
        End If

    End Function
    ''' <summary>
    ''' Returns the CF entity directory number for the field
    ''' </summary>
    ''' <param name="fieldName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function findCFDir(ByVal fieldName As String) As Integer
        Dim test As Integer
        For test = 1 To MAX_CF 'skip index 0
            If cfDir(test).Fields.Contains(fieldName) Then
                Return test
            End If
        Next
        Return 0 'Not found
    End Function
    ''' <summary>
    ''' Returns number of fields used for CustomFields
    ''' </summary>
    ''' <returns> </returns>
    ''' <remarks></remarks>
    Private Function cfFieldCount() As Integer
        Dim n As Integer = 0
        Dim index As Integer
        For index = 1 To MAX_CF
            n += cfDir(index).Fields.Count
        Next
        Return n        'Number of fields
    End Function
    ''' <summary>
    ''' Checks if given field name is a part of the custom field key field
    ''' </summary>
    ''' <param name="fieldName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function isCFKeyField(ByVal fieldName As String) As Boolean
        Dim test As Integer
        For test = 1 To MAX_CF 'skip index 0
            If fieldName = cfDir(test).KeyField Then
                Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' If cfNumber is zero strips CF[label]: from fieldName
    ''' If cfNumber  > 0 striips cf&cfNumber[label]:
    ''' </summary>
    ''' <param name="fieldName"></param>
    ''' <param name="cfNumber"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function getCFFieldDefName(ByVal fieldName As String, Optional ByVal cfNumber As Integer = -1) As String
        Dim newName As String = fieldName
        Dim labelLen As Integer
        'If cfNumber not provided, figure it out
        If cfNumber = -1 Then
            cfNumber = getCFNumber(fieldName)
        End If
        If cfNumber = 1 Then
            labelLen = Len(cfDir(1).Label)
            If labelLen = 0 Then
                newName = Mid(fieldName, 4)
            Else
                newName = Mid(fieldName, 4 + cfDir(1).Label.Length + 1)
            End If
        ElseIf cfNumber >= 2 AndAlso cfNumber <= MAX_CF Then
            newName = Mid(fieldName, 4 + cfDir(cfNumber).Label.Length + 1)
        End If
        Return newName
    End Function
    ''' <summary>
    ''' Returns sql correlation name for the CF given field with number formatted as: 
    '''     [cf#FieldName]
    ''' </summary>
    ''' <param name="fieldName"></param>
    ''' <param name="cfNumber"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function getCFTableAlias(ByVal fieldName As String, Optional ByVal cfNumber As Integer = -1) As String
        Dim joinAlias As String = ""
        Dim cfFieldName As String = ""
        If cfNumber = -1 Then
            cfNumber = getCFNumber(fieldName)
        End If
        cfFieldName = getCFFieldDefName(fieldName, cfNumber)
        joinAlias = "[cf" & cfNumber.ToString & cfFieldName & "]"

        Return joinAlias
    End Function

    ''' <summary>
    ''' Assumes that reportname exists for fieldname
    ''' returns correlation name only
    ''' </summary>
    ''' <param name="reportName"></param>
    ''' <param name="cfNumber"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function getCFJoin(ByVal reportName As String, ByVal fieldName As String, Optional ByVal cfNumber As Integer = -1) As String
        Dim joinStr As String = "", cfFieldName As String = "", joinAlias As String = ""
        Dim cfKeyField As String = "", cfEntity As String = ""
        Dim dataType As String = "string"
        If cfNumber = -1 Then
            cfNumber = getCFNumber(fieldName)
        End If
        If cfNumber >= 1 AndAlso cfNumber <= MAX_CF Then
            cfKeyField = cfDir(cfNumber).KeyField
            cfEntity = cfDir(cfNumber).Entity
            If cfDir(cfNumber).Fields.ContainsKey(fieldName) Then
                dataType = cfDir(cfNumber).Fields(fieldName)
            End If
        End If
        cfFieldName = getCFFieldDefName(fieldName, cfNumber)
        joinAlias = getCFTableAlias(fieldName, cfNumber)
        Dim cfCol As ASObject
        If Me.columnInfo.ContainsKey(fieldName) Then
            cfCol = Me.columnInfo(fieldName)
            If cfCol("fieldName") <> cfFieldName Then
                cfFieldName = cfCol("fieldName")
            End If
        End If
        Dim cfProp As ASObject = findNode(rptConditions("children"), fieldName, "name")
        If cfProp Is Nothing Then cfProp = New ASObject
        Dim sqlEntity As String = Replace(cfEntity, "'", "''")
        Dim sqlFieldName As String = Replace(cfFieldName, "'", "''")
        joinStr = "left outer join (select " _
                & "CustomFieldKey"
        Select Case dataType
            Case "numeric", "number"
                If u.OverrideBlank(cfProp("condition"), 0, "") = 26 Then
                    Dim cf As ASObject = getCFObject(fieldName)
                    If cf("multiCheckBox") = 1 Then
                        joinStr &= ",'|' + REPLACE(cast (FieldValue as decimal(24,6)),',','|') + '|' as FieldValue"
                    Else
                        joinStr &= ",'|' + cast (cast (FieldValue as decimal(24,6)) as varchar(40)) + '|' as FieldValue"
                    End If

                Else
                    joinStr &= ", try_cast(FieldValue As Decimal(24, 6)) As FieldValue"
                End If
                joinStr &= ", FieldValue2 from vCFValuesNull " _
                & "Where Entity ='" & sqlEntity & "' and EntityKey = " & companyKey & " and FieldName = '" & sqlFieldName & "'"
            Case "date"
                If u.OverrideBlank(cfProp("condition"), 0, "") = 26 Then
                    Dim cf As ASObject = getCFObject(fieldName)
                    If cf("multiCheckBox") = 1 Then
                        joinStr &= ",'|' + REPLACE(case LEN(FieldValue) when 0 then null else cast (FieldValue as datetime) end" & ",',','|') + '|' as FieldValue"
                    Else
                        joinStr &= ",'|' + cast (case LEN(FieldValue) when 0 then null else cast (FieldValue as datetime) end as varchar(30))" & " + '|' as FieldValue"
                    End If
                Else
                    joinStr &= ", Case ISNULL(Len(FieldValue), 0) " _
                    & "When 0 Then null Else Case When ISDATE(FieldValue) = 1 Then cast (FieldValue As datetime) Else '01-01-1900' END END as FieldValue"
                End If
                joinStr &= ", FieldValue2 from vCFValues " _
                    & "Where Entity ='" & sqlEntity & "' and EntityKey = " & companyKey & " and FieldName = '" & sqlFieldName & "'"
            Case Else   'string, boolean
                If u.OverrideBlank(cfProp("condition"), 0, "") = 26 Then
                    Dim cf As ASObject = getCFObject(fieldName)
                    If cf("multiCheckBox") = 1 Then
                        joinStr &= ",'|' + REPLACE(FieldValue,',','|') + '|' as FieldValue"
                    Else
                        joinStr &= ",'|' + FieldValue + '|' as FieldValue"
                    End If

                Else
                    joinStr &= ", FieldValue"
                End If
                joinStr &= ", FieldValue2 from vCFValues " _
                    & "Where Entity ='" & sqlEntity & "' and EntityKey = " & companyKey & " and FieldName = '" & sqlFieldName & "'"
        End Select

        joinStr &= ") as " & joinAlias & "  on " & reportName & "."
        joinStr &= cfKeyField
        joinStr &= " = " & joinAlias & ".CustomFieldKey"
        Return joinStr
    End Function
    ''' <summary>
    ''' Given a field name, loop through the customFieldArr and find the fields corresponding to the field name
    ''' </summary>
    ''' <param name="fieldName"></param>
    ''' <returns>The data type title as defined in the custom field screen</returns>
    ''' <remarks>
    ''' This date type is needed for date where clauses in the subquery.
    ''' Used in the getCFJoin subroutine</remarks>
    Private Function getCFDataType(ByVal fieldName As String, Optional ByVal defaultDataType As String = "numeric") As String
        Dim dataType As String = defaultDataType
        For i As Integer = 0 To customFieldArr.Count - 1
            Dim cf As Object = customFieldArr(i)
            Dim name As String = cf("name")
            If name = fieldName Then
                dataType = cf("type")
                Exit For
            End If
        Next
        Return dataType
    End Function
    ''' <summary>
    ''' Given a field name, loop through the customFieldArr and fidn the fields corresponding to the field name
    ''' </summary>
    ''' <param name="fieldName"></param>
    ''' <returns>The CF properties object  dataType(integer)/type(string), label(string), name(string), value(string)</returns>
    ''' <remarks>
    ''' purpose of this object was originally to hold values entered by the user on the web to fill in dates
    ''' when running the report. the __startdate and __endDate values are filled in at runtime
    ''' </remarks>
    Private Function getCFObject(ByVal fieldName As String) As ASObject
        For i As Integer = 0 To customFieldArr.Count - 1
            Dim cf As Object = customFieldArr(i)
            Dim name As String = cf("name")
            If name = fieldName Then
                Return customFieldArr(i)
            End If
        Next
        Return Nothing
    End Function
    ''' <summary>
    ''' Returns T/F is fieldName is in cfDir
    ''' </summary>
    ''' <param name="fieldName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function isCF(ByVal fieldName As String) As Boolean
        Return findCFDir(fieldName) > 0
    End Function
    ''' <summary>
    ''' Parse the formula and return true if there is any CF in it.
    ''' </summary>
    ''' <param name="fieldName"> formula string value to check for cf field</param>
    ''' <returns></returns>
    ''' <remarks>Return true if there are any cf fields in where clause for calculated fields otherwise return false</remarks>
    Private Function checkCalculatedForCF(ByVal fieldName As String) As Boolean
        Dim arrStr() As String
        Dim prefix As String
        Dim posi As Integer
        Dim hasCF As Boolean = False
        arrStr = fieldName.Split("[")
        For i As Integer = 0 To arrStr.Length - 1
            prefix = arrStr(i)

            If matchCFPrefix(prefix) > 0 Then ' find when "[CF" found
                'First occurance of "]" 
                posi = InStr(prefix, "]")
                ' if "]" found 
                If posi > 0 Then
                    hasCF = True
                    Exit For
                End If
            End If
        Next
        Return hasCF
    End Function
    ''' <summary>
    ''' Add a custom field, setting dataype if not already set
    ''' Adds to the CF directory, too
    ''' </summary>
    ''' <param name="fieldName"></param>
    ''' <param name="dataType"></param>
    ''' <remarks></remarks>
    Private Sub addCF(ByVal fieldName As String, ByVal dataType As String)
        Dim cfNumber As Integer = 0

        cfNumber = getCFNumber(fieldName)
        If cfNumber >= 1 AndAlso cfNumber <= MAX_CF Then
            cfDir(cfNumber).Use = True

            If Not cfDir(cfNumber).Fields.Contains(fieldName) Then
                cfDir(cfNumber).Fields.Add(fieldName, dataType)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Parse a formula and call addCF for each field contained in it, and add time and label into the arrTLSegment 
    ''' </summary>
    ''' <param name="formula"></param>
    ''' <remarks></remarks>
    Private Sub addCalculatedCF(ByVal formula As String, Optional ByVal dataType As String = "numeric")
        Dim arrStr() As String
        Dim prefix As String
        Dim posi As Integer
        arrStr = formula.Split("[")
        For i As Integer = 0 To arrStr.Length - 1
            prefix = arrStr(i)
            If matchCFPrefix(prefix) > 0 Then ' find when "[CF" found
                'First occurance of "]" 
                posi = InStr(prefix, "]")
                ' if "]" found 
                If posi > 0 Then
                    'remove "]" for file name
                    prefix = Mid(prefix, 1, posi - 1)
                    dataType = getCFDataType(prefix, dataType)
                    addCF(prefix, dataType)
                End If
            End If
            'Add TL Segment to the oder by
            If InStr(prefix, "TL ") > 0 Then
                posi = InStr(prefix, "]")
                If posi > 0 Then
                    prefix = Mid(prefix, 1, posi - 1)
                    'Make sure that the field is not added to the list of TL segments twice
                    If Not arrTLSegment.Contains(prefix) Then
                        arrTLSegment.Add(prefix)
                    End If
                End If
            End If
        Next

    End Sub
    ''' <summary>
    ''' Replaces CF[fieldName] with the correlation name of the join as fieldValue
    ''' </summary>
    ''' <param name="formula"></param>
    ''' <returns></returns> 
    ''' <remarks></remarks>
    Private Function fixCalculatedCF(ByVal formula As String) As String
        Dim retr As String = formula
        Dim fld As String, cfFldName As String = ""
        Dim arrStr() As String
        Dim prefix As String
        Dim posi As Integer
        Dim code As Integer
        Dim reportname As String
        Dim fixField As String

        arrStr = formula.Split("[")

        For i As Integer = 0 To arrStr.Length - 1
            prefix = arrStr(i)

            code = matchCFPrefix(prefix)
            If code > 0 Then 'Check for the first ocurance of "]"
                'First occurance of "]" 
                posi = InStr(prefix, "]")
                ' if "]" found 
                If posi > 0 Then
                    'Add back to where clause as a table qualified column name
                    fld = "[" & Mid(arrStr(i), 1, posi - 1) & "]"

                    cfFldName = Mid(arrStr(i), 1, posi - 1)
                    cfFldName = getCFFieldDefName(cfFldName, code)
                    reportname = "[cf" & code.ToString & cfFldName & "]"
                    fixField = reportname & ".FieldValue"
                    retr = retr.Replace(fld, fixField)
                End If
            End If
        Next
        Return retr
    End Function

    Private Function fixCalculatedWhereCF(ByVal formula As String) As String

        Dim reportname As String = rptView("Name")
        Dim retr As String = formula
        Dim fld As String, cfFldName As String = ""
        Dim arrStr() As String
        Dim prefix As String
        Dim posi As Integer
        Dim code As Integer
        Dim cfDir As String

        arrStr = formula.Split("[")
        For i As Integer = 0 To arrStr.Length - 1
            prefix = arrStr(i)

            code = matchCFPrefix(prefix)
            If code > 0 Then 'Check for the first ocurance of "]"
                'First occurance of "]" 
                posi = InStr(prefix, "]")
                ' if "]" found 
                If posi > 0 Then
                    'Add back to where clause as a table qualified column name
                    fld = "[" & Mid(arrStr(i), 1, posi - 1) & "]"

                    cfFldName = Mid(arrStr(i), 1, posi - 1)
                    cfFldName = getCFFieldDefName(cfFldName, code)
                    cfDir = "[cf" & code.ToString & cfFldName & "].FieldValue"
                    If Not retr.Contains(cfDir) Then
                        retr = retr.Replace(fld, cfDir)
                    End If
                End If
            Else
                'First occurance of "]" 
                posi = InStr(prefix, "]")
                ' if "]" found 
                If posi > 0 Then
                    'Add back to where clause as a table qualified column name
                    fld = "[" & Mid(arrStr(i), 1, posi - 1) & "]"

                    cfFldName = Mid(arrStr(i), 1, posi - 1)
                    cfDir = reportname & ".[" & cfFldName & "]"
                    If Not retr.Contains(cfDir) Then
                        retr = retr.Replace(fld, cfDir)
                    End If
                End If
            End If
        Next
        Return retr
    End Function
    Private Function fixCalculatedWhereNonCF(ByVal formula As String) As String

        Dim reportname As String = rptView("Name")
        Dim retr As String = formula
        Dim fld As String, cfFldName As String = ""
        Dim arrStr() As String
        Dim prefix As String
        Dim posi As Integer
        Dim cfDir As String

        arrStr = formula.Split("[")
        For i As Integer = 0 To arrStr.Length - 1
            prefix = arrStr(i)

            'First occurance of "]" 
            posi = InStr(prefix, "]")
            ' if "]" found 
            If posi > 0 Then
                'Add back to where clause as a table qualified column name
                fld = "[" & Mid(arrStr(i), 1, posi - 1) & "]"

                cfFldName = Mid(arrStr(i), 1, posi - 1)
                cfDir = reportname & ".[" & cfFldName & "]"
                If Not retr.Contains(cfDir) Then
                    retr = retr.Replace(fld, cfDir)
                End If
            End If
        Next
        Return retr
    End Function
#End Region
#End Region

End Class

End Namespace
