' Turns a report definition into runtime results: CSV text built from a result DataView, entries
' in the shared sorts collection, the report's security-group table in the shared data collection,
' row-limit messages, condition values, and extra column definitions for a temp-table CREATE
' statement. The CSV, sort-free and temp-table methods read the field, condition and group nodes
' in the 'children' lists of rptFields, rptConditions and rptGroups, and the CSV can also read the
' flat rptHideFields array. Condition lookups find a node by its dsField or control key and fall
' back to a caller-given default. Both database methods call d.removeParameters(False) before
' adding their own parameters or running their query.
Imports WJAPP.Framework
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Imports GoogleDfa = Google.Dfa
Imports System.Data.SqlClient
Imports System.Math
Imports WJAPP.Framework.Reporting
Imports System.Text

Namespace WJAPP.Framework.Reporting
Partial Public Class ReportingManager
    Inherits GALTEVIO.Framework.RemoteObjectHandler


    ''' <summary>
    ''' Writes a heading line, then one line per row, with quoted group header lines whenever a
    ''' row's group values differ from the previous row's. For displayed fields A and B holding x
    ''' and y"z, a row comes out as "x","y""z".
    ''' </summary>
    Private Function CSVRunReport(ByVal dv As DataView, ByVal culture As Integer) As StringBuilder
        Dim dr As DataRowView
        Dim csv As StringBuilder = New StringBuilder
        Dim field As ASObject
        Const fieldDelim As String = """"
        Dim dlmCount As Integer
        Dim maxDelim As Integer
        Dim maxCols As Integer
        Dim k As Integer
        Dim dataValue As String
        Dim dv2 As DataView
        Dim rec As ASObject
        Dim grpValue As String
        Dim lastGrp As String = "|"
        convertUTCTimes()

        ' The quote that opens the first heading is written here, because the heading loop below
        ' writes only the quotes that close each heading or sit between headings.
        If rptFields.item("children").length + rptConditions.item("children").length > 0 Then csv.Append(Chr(34))
        ' how many group levels are involved?
        maxCols = rptGroups.item("children").Length
        dlmCount = 1
        maxDelim = 0
        ' maxDelim counts the displayed columns; a column whose dlmCount has reached it gets a
        ' closing quote instead of the "," separator.
        For Each field In rptFields.item("children")
            If field.item("display") = 1 Then maxDelim += 1
        Next
        dlmCount = 1


        ' show the headings
        For Each field In rptFields.item("children")
            If field.item("display") = 1 Then
                csv.Append(field.item("displayHeading"))
                If dlmCount < maxDelim Then
                    csv.Append(fieldDelim & "," & fieldDelim)
                Else
                    csv.Append(fieldDelim)
                End If
                dlmCount += 1
            End If
        Next
        csv.Append(vbNewLine)

        ' Hidden fields are read in pairs from rptHideFields, and only even indexes are output, so
        ' a length of 6 adds 3 columns and a length of 5 adds 3. They are added after the
        ' headings, so hidden columns have values but no headings.
        If u.OverrideBlank(parms("includeHiddenFieldsInCSV"), False, "") Then
            maxDelim += (rptHideFields.Length + 1) \ 2
        End If

        For Each dr In dv
            dlmCount = 1

            grpValue = ""

            ' The group key joins each group value, upper-cased, with ';'. Two groups holding
            ' "East" and "Retail" give "EAST;RETAIL;". With no groups the key is "", which still
            ' differs from the starting "|", so the group header loop runs once but writes
            ' nothing.
            If maxCols > 0 Then
                For Each rec In rptGroups.item("children")
                    grpValue &= u.OverrideNull(dr.Item(Replace(rec.item("name"), " ", "_")), "").ToUpper & ";"
                Next rec

            End If

            ' if the group changes, update
            If grpValue <> lastGrp Then
                ' Each group becomes its own quoted line such as "REGION:  EAST", written before
                ' the row that starts the new group.
                For Each rec In rptGroups.item("children")
                    csv.Append(Chr(34))
                    csv.Append(rec.item("name").ToString.ToUpper & ":  " & u.OverrideNull(dr.Item(Replace(rec.item("name"), " ", "_")), "").ToUpper)
                    csv.Append(Chr(34))
                    csv.Append(vbNewLine)
                    dlmCount += 1
                Next
                lastGrp = grpValue
            End If
            ' The group lines are complete lines, so column counting starts again for the data
            ' row.
            dlmCount = 1
            '  check for normal fields
            If maxDelim > 0 Then csv.Append(fieldDelim)
            If u.OverrideBlank(parms("includeHiddenFieldsInCSV"), False, "") Then
                ' Step 2 skips the second entry of each pair in rptHideFields.
                For k = 0 To rptHideFields.Length - 1 Step 2
                    dataValue = u.OverrideNull(dr.Item(rptHideFields(k)))
                    ' Doubling embedded quotes keeps a value inside its CSV field.
                    dataValue = dataValue.Replace(Chr(34), Chr(34) & Chr(34))
                    csv.Append(dataValue)
                    If dlmCount < maxDelim Then
                        csv.Append(fieldDelim & "," & fieldDelim)
                    Else
                        csv.Append(fieldDelim)
                    End If
                    dlmCount += 1
                Next k
            End If
            For Each field In rptFields.item("children")
                If field.item("display") = 1 Then
                    ' Date values go through the culture-aware formatters and are not
                    ' quote-escaped. Any format string other than the four listed is formatted as
                    ' a date.
                    If field.item("dataType") = "date" Then
                        Select Case CStr(field.item("formatstring"))
                            Case "LocalTime" : csv.Append(u.FormatTime(dr.Item(Replace(field.item("name"), " ", "_")), culture))
                            Case "ShortTime" : csv.Append(u.FormatTime(dr.Item(Replace(field.item("name"), " ", "_")), culture))
                            Case "LocalDateTime" : csv.Append(u.FormatDateTime(dr.Item(Replace(field.item("name"), " ", "_")), culture))
                            Case "ShortDateTime" : csv.Append(u.FormatDateTime(dr.Item(Replace(field.item("name"), " ", "_")), culture))
                            Case Else : csv.Append(u.FormatDate(dr.Item(Replace(field.item("name"), " ", "_")), culture, 0))
                        End Select
                    Else
                        ' Column names in the view use underscores where the field name has spaces
                        ' or hyphens, so "Ship-To Name" is read from Ship_To_Name. The date branch
                        ' above replaces only spaces.
                        dataValue = u.OverrideNull(dr.Item(Replace(Replace(field.item("name"), " ", "_"), "-", "_")))
                        dataValue = dataValue.Replace(Chr(34), Chr(34) & Chr(34))
                        csv.Append(dataValue)
                    End If
                    If dlmCount < maxDelim Then
                        csv.Append(fieldDelim & "," & fieldDelim)
                    Else
                        csv.Append(fieldDelim)
                    End If
                    dlmCount += 1
                End If
            Next field
            csv.Append(vbNewLine)
        Next dr
        Return csv

    End Function

    ''' <summary>
    ''' A field with sortOrder "0" or blank is not sorted. sortDirection "1" or blank means
    ''' ascending, and any other value means descending. The key is the sort order as Int16, so
    ''' Convert.ToInt16 throws on a non-numeric value. Only the first field with a given order is
    ''' kept. The stored value is "name asc |name", with the field name repeated after the bar.
    ''' </summary>
    Private Sub addSort(ByVal field As ASObject, ByVal fieldName As String)
        Dim sortOrder, sortDir As String
        Dim fieldValue As String = ""
        sortOrder = u.OverrideBlank(field.item("sortOrder"), "0")
        If sortOrder <> "0" Then
            sortDir = u.OverrideBlank(field.item("sortDirection"), "1")
            If Not sorts.Contains(Convert.ToInt16(sortOrder)) Then
                If sortDir = "1" Then
                    sorts.Add(Convert.ToInt16(sortOrder), fieldName & " asc |" & fieldName)
                Else
                    sorts.Add(Convert.ToInt16(sortOrder), fieldName & " desc |" & fieldName)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Works like addSort, but stores only "name asc " or "name desc " with nothing after the
    ''' direction.
    ''' </summary>
    Private Sub addDynamicSort(ByVal field As ASObject, ByVal fieldName As String)
        Dim sortOrder, sortDir As String
        Dim fieldValue As String = ""
        sortOrder = u.OverrideBlank(field.item("sortOrder"), "0")
        If sortOrder <> "0" Then
            sortDir = u.OverrideBlank(field.item("sortDirection"), "1")

            If Not sorts.Contains(Convert.ToInt16(sortOrder)) Then
                If sortDir = "1" Then
                    sorts.Add(Convert.ToInt16(sortOrder), fieldName & " asc ")
                Else
                    sorts.Add(Convert.ToInt16(sortOrder), fieldName & " desc ")
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Loads the report's security groups for the current company through the
    ''' sptReportGetGroupByKey stored procedure.
    ''' </summary>
    Private Sub getRptSecurityGroups(ByRef reportKey As Long)
        d.removeParameters(False)
        d.addParameter("@CompanyKey", companyKey, 0, 0)
        d.addParameter("@ReportKey", reportKey, 0, 0)
        dt = d.executeDatatable("sptReportGetGroupByKey")
        If d.populated Then
            data.Add("tRptSecurityGroup", dt)
        Else
            ' An empty table is stored when the query returns nothing, so "tRptSecurityGroup" is
            ' present either way.
            data.Add("tRptSecurityGroup", New DataTable)
        End If
    End Sub

    ''' <summary>
    ''' Returns an empty string unless the temp table holds more rows than lRecMax. The table name
    ''' is used as given if it already contains "#" anywhere.
    ''' </summary>
    Public Function tooManyRecordsMsg(ByVal sFieldName As String, ByVal sTempTable As String, ByVal lRecMax As Long) As String
        Dim lCount As Long = 0
        Dim sMsg As String = ""

        'add the #
        If InStr(sTempTable, "#") = 0 Then
            sTempTable = "#" & sTempTable
        End If

        'get how many items in multipicklist
        Try
            d.removeParameters(False)
            ' The name is bracket-quoted with "]" doubled. If the query fails, the exception is
            ' swallowed and the count stays 0, so no message is produced.
            lCount = CLng(d.execScalar(CommandType.Text, "SELECT COUNT(*) FROM [" & sTempTable.Replace("]", "]]") & "]"))
        Catch ex As Exception
        End Try

        'if over max, return message
        If lCount > lRecMax Then
            ' For "Customer" with 1200 rows and a limit of 1000, this reads: The number of
            ' Customers involved in this report is 1200, but only 1000 can be processed. Use
            ' search criteria to limit the number of Customers.
            sMsg = "The number of " & sFieldName & "s involved in this report is " & lCount & ", "
            sMsg = sMsg & "but only " & lRecMax & " can be processed. "
            sMsg = sMsg & "Use search criteria to limit the number of " & sFieldName & "s."
        End If

        Return sMsg

    End Function

    ''' <summary>
    ''' True only if a field with exactly this name exists and its display flag is 1.
    ''' </summary>
    Private Function fieldDisplayed(ByVal FieldName As String) As Boolean
        For Each field As ASObject In rptFields.item("children")
            If field.item("name") = FieldName And field.item("display") = 1 Then
                Return True
            End If
        Next
        Return False
    End Function

    '-----------------------------------------------------------------
    'METHODS TO RETRIEVE A CONDITION VALUE
    '

    Public Function getConditionValueDS(ByVal field As String, Optional ByVal [override] As String = "") As String
        ' Looks up the condition by its dsField key and returns its Value, or the override when
        ' the condition is missing or its value is blank.
        Dim fieldCondition As ASObject = findNode(rptConditions.item("children"), "dsField", field)
        If Not IsNothing(fieldCondition) Then
            Return u.OverrideBlank(fieldCondition.item("Value"), [override])
        Else
            Return [override]
        End If
    End Function

    Public Function getConditionValueDS(ByVal field As String, ByVal [override] As Long) As Long
        ' Works like the string version, but passes an extra "" to OverrideBlank so the result
        ' comes back as a Long.
        Dim fieldCondition As ASObject = findNode(rptConditions.item("children"), "dsField", field)
        If Not IsNothing(fieldCondition) Then
            Return u.OverrideBlank(fieldCondition.item("Value"), [override], "")
        Else
            Return [override]
        End If
    End Function

    Public Function getConditionValueDS(ByVal field As String, ByVal [override] As Double) As Long
        ' The return type is Long, so the value or the Double override is converted to a whole
        ' number on return.
        Dim fieldCondition As ASObject = findNode(rptConditions.item("children"), "dsField", field)
        If Not IsNothing(fieldCondition) Then
            Return u.OverrideBlank(fieldCondition.item("Value"), [override], "", 2)
        Else
            Return [override]
        End If
    End Function

    Public Function getConditionValueString(ByVal ControlName As String, Optional ByVal [Override] As String = "") As String
        ' Looks up the condition by its control name rather than its dsField key, with the
        ' override returned when the condition is missing or blank.
        Dim controlCondition As ASObject = findNode(rptConditions.item("children"), "control", ControlName)
        If Not IsNothing(controlCondition) Then
            Return u.OverrideBlank(controlCondition.item("Value"), [Override])
        Else
            Return [Override]
        End If
    End Function

    Public Function getConditionValueLong(ByVal ControlName As String, Optional ByVal [Override] As Long = 0) As Long
        ' Works like getConditionValueString but returns a Long, with 0 as the default override.
        Dim controlCondition As ASObject = findNode(rptConditions.item("children"), "control", ControlName)
        If Not IsNothing(controlCondition) Then
            Return u.OverrideBlank(controlCondition.item("Value"), [Override], "")
        Else
            Return [Override]
        End If
    End Function
    Public Function getConditionValueDouble(ByVal ControlName As String, Optional ByVal [Override] As Double = 0) As Double
        ' Works like getConditionValueLong, passing the extra argument 2 to OverrideBlank and
        ' returning a Double.
        Dim controlCondition As ASObject = findNode(rptConditions.item("children"), "control", ControlName)
        If Not IsNothing(controlCondition) Then
            Return u.OverrideBlank(controlCondition.item("Value"), [Override], "", 2)
        Else
            Return [Override]
        End If
    End Function

    ''' <summary>
    ''' Each definition starts with a comma, so the caller's SQL must already hold at least one
    ''' column. A calculated numeric field "Net Total" adds ,[Net Total] decimal(24,4) null.
    ''' </summary>
    Public Sub addTempTableCalcFields(ByRef sql As StringBuilder)
        Dim field As ASObject
        Dim fieldType As String
        For Each field In rptFields.item("children")
            Select Case field.item("dataType")
                Case "date"
                    fieldType = "datetime"
                Case "number", "numeric"
                    fieldType = "decimal(24,4)"
                Case Else
                    fieldType = "varchar(max)"
            End Select

            If u.OverrideBlank(field.item("calculated"), "0") = "1" Then
                ' Only fields flagged calculated = "1" are added. The name is bracket-quoted with
                ' "]" doubled and is not underscore-mapped like the CSV lookups.
                sql.Append(",[" & Replace(CStr(field.item("name")), "]", "]]") & "] " & fieldType & " null")
            End If
        Next
    End Sub

    Public Sub addTempTableCustomFields(ByRef sql As StringBuilder)
        Dim field As ASObject
        Dim fieldType As String
        For Each field In rptFields.item("children")
            Select Case field.item("dataType")
                Case "date"
                    fieldType = "datetime"
                Case "number", "numeric"
                    fieldType = "decimal(24,4)"
                Case Else
                    fieldType = "varchar(max)"
            End Select

            ' Custom fields are recognised only by the "CF_" name prefix. The type mapping and
            ' comma-first format are the same as in addTempTableCalcFields.
            If Left(field.item("name"), 3) = "CF_" Then
                sql.Append(",[" & Replace(CStr(field.item("name")), "]", "]]") & "] " & fieldType & " null")
            End If
        Next
    End Sub

End Class
End Namespace
