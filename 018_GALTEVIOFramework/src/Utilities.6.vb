Imports System.Data.SqlClient
Imports com.TheSilentGroup.Fluorine
Imports Google.GData.Calendar
Imports Google.GData.Client
Imports Google.GData.Extensions
Imports nsoftware.IPWorks
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Xml
Imports System.Xml.XPath
Imports System.Xml.Schema
Imports System.Math
Imports PreMailer.Net
Imports GALTEVIO.WebsitesScreenshot
Imports ITHit.WebDAV.Client

Partial Public Class Utilities

#Region "Variables"

#End Region

#Region "Methods"

#Region "Parse Data"

    ''' <summary>
    ''' DBNull gives the override; anything else goes through the Long OverrideBlank checks.
    ''' </summary>
    Public Overloads Function OverrideNull(ByVal oValue As Object, ByVal oOverride As Long) As Long
        If IsDBNull(oValue) Then Return oOverride
        Return OverrideBlank(oValue, oOverride)
    End Function

    Public Overloads Function OverrideNull(ByVal oValue As Object, ByVal oOverride As Date) As Date
        If IsDBNull(oValue) Then Return oOverride
        Return OverrideBlank(oValue, oOverride)
    End Function

    ''' <summary>
    ''' Handles everything that the Long and Date overloads do not take. Anything that is not DBNull
    ''' falls to the string OverrideBlank, so the value comes back as a string with script tags
    ''' stripped.
    ''' </summary>
    Public Overloads Function OverrideNull(ByVal oValue As Object, ByVal oOverride As Object) As Object
        If IsDBNull(oValue) Then Return oOverride
        Return OverrideBlank(oValue, oOverride)
    End Function

    ''' <summary>
    ''' Returns default value if Object value IsDBNull or is zero length -- Strings only.
    ''' </summary>
    ''' <param name="sValue">The value to be validated.</param>
    ''' <param name="sOverride">The value that will replace Nothing values.</param>
    ''' <returns>String Value</returns>
    Public Overloads Function OverrideBlank(ByVal sValue As Object, ByVal sOverride As String) As String

        'Check for null object
        If IsNothing(sValue) Then Return sOverride

        'Check for null string
        Dim outValue As String = sValue.ToString()
        ' An empty string counts the same as Nothing and gets the default.
        If outValue.Length = 0 Then Return sOverride

        'Strip out Script tags
        If outValue.ToLower().Contains("script") Then
            ' Rewrites any opening tag with spaces or attributes, such as "< script src=x>", to a
            ' bare "<script>", so the last pass can match it.
            outValue = Regex.Replace(outValue, "<( )*script([^>])*>", "<script>", RegexOptions.IgnoreCase)
            ' Rewrites closing tags with inner spaces, such as "< / script >", to "</script>".
            outValue = Regex.Replace(outValue, "(<( )*(/)( )*script( )*>)", "</script>", RegexOptions.IgnoreCase)
            ' The match is greedy and, without Singleline, cannot cross a newline. On one line
            ' "a<script>x</script>b<script>y</script>c" becomes "ac", because everything from the
            ' first opening tag to the last closing tag is removed.
            outValue = Regex.Replace(outValue, "(<script>).*(</script>)", String.Empty, RegexOptions.IgnoreCase)
        End If

        Return outValue
    End Function

    ''' <summary>
    ''' Returns default value if Object value IsDBNull or is null -- Long Values only.
    ''' </summary>
    ''' <param name="sValue">The value to be validated.</param>
    ''' <param name="sOverride">The value that will replace Nothing values.</param>
    ''' <returns>Long Value</returns>
    Public Overloads Function OverrideBlank(ByVal sValue As Object, ByVal sOverride As Long, Optional ByVal sErrMsg As String = "") As Long

        'Check for null object
        If IsNothing(sValue) Then Return sOverride

        'Check for null string
        If sValue.ToString.Length = 0 Then Return sOverride

        'err if not a number
        'string that contains numeric digits will convert to number
        If Not IsNumeric(sValue) Or CStr(sValue).ToUpper = "NAN" Or CStr(sValue).ToUpper = "INFINITY" Or CStr(sValue).ToUpper = "-INFINITY" Then
            ' An error is only recorded when a message is passed; the default is returned either
            ' way.
            If sErrMsg.Length > 0 Then ErrorAdd(sErrMsg)
            Return sOverride
        End If

        'error if number out of range
        If CDbl(sValue) > 999999999999999999 Then
            If sErrMsg.Length > 0 Then ErrorAdd(sErrMsg)
            Return sOverride
        End If

        ' CLng rounds halves to even, so "2.5" gives 2 and "3.5" gives 4.
        Return CLng(sValue)

    End Function

    ''' <summary>
    ''' Same checks as the Long overload, but capped at 10^18 and rounded to RoundTo places (default
    ''' 2) with the Round below.
    ''' </summary>
    Public Overloads Function OverrideBlank(ByVal sValue As Object, ByVal sOverride As Double, Optional ByVal sErrMsg As String = "", Optional ByVal RoundTo As Short = 2) As Double

        'Check for null object
        If IsNothing(sValue) Then Return sOverride

        'Check for null string
        If sValue.ToString.Length = 0 Then Return sOverride

        If Not IsNumeric(sValue) Or CStr(sValue).ToUpper = "NAN" Or CStr(sValue).ToUpper = "INFINITY" Or CStr(sValue).ToUpper = "-INFINITY" Then
            If sErrMsg.Length > 0 Then ErrorAdd(sErrMsg)
            Return sOverride
        End If

        'error if number out of range
        If CDbl(sValue) > 1 * 10 ^ 18 Then
            If sErrMsg.Length > 0 Then ErrorAdd(sErrMsg)
            Return sOverride
        End If

        Return Round(CDbl(sValue), RoundTo)

    End Function

    ''' <summary>
    ''' Rounds half away from zero. Math.Round alone rounds halves to even.
    ''' </summary>
    Public Function Round(ByVal num As Double, ByVal roundTo As Short) As Double

        Dim tnl As Double = 0.000000001 'typical tolerance value

        ' The nudge is always away from zero, so negative values round symmetrically.
        If num < 0 Then tnl = -1 * tnl 'allow for negative num values

        'round num the way you normally do
        Dim tmpVal As Double = (num + tnl) * (10 ^ roundTo)
        tmpVal = Math.Round(tmpVal)

        Return tmpVal / (10 ^ roundTo)

    End Function
    ''' <summary>
    ''' Returns default value if Object value IsDBNull or is null -- Date values only.
    ''' </summary>
    ''' <param name="sValue">The value to be validated.</param>
    ''' <param name="sOverride">The value that will replace Nothing values.</param>
    ''' <returns>Date Value</returns>
    ''' <remarks>Any non-native errors will be added to the Errors array.</remarks>
    Public Overloads Function OverrideBlank(ByVal sValue As Object, ByVal sOverride As Date, Optional ByVal sErrMsg As String = "") As Date

        'Check for null object
        If IsNothing(sValue) Then Return sOverride

        'Check for null string
        If sValue.ToString.Length = 0 Then Return sOverride

        'errors if bad date time value or if it contains no date time characters
        If Not IsDate(sValue) Then
            If sErrMsg.Length > 0 Then ErrorAdd(sErrMsg)
            Return sOverride
        End If

        ' Implicit conversion of the validated object to Date.
        Return sValue

    End Function

    ''' <summary>
    ''' Returns default value if Object value IsDBNull or is null -- Boolean values only.
    ''' </summary>
    ''' <param name="sValue">The value to be validated.</param>
    ''' <param name="sOverride">The value that will replace Nothing values.</param>
    ''' <returns>Boolean Value</returns>
    Public Overloads Function OverrideBlank(ByVal sValue As Object, ByVal sOverride As Boolean, Optional ByVal sErrMsg As String = "") As Boolean

        'Check for null object
        If IsNothing(sValue) Then Return sOverride

        'Check for null string
        If sValue.ToString.Length = 0 Then Return sOverride

        'check for boolean value
        If UCase(sValue.ToString) = "TRUE" Or UCase(sValue.ToString) = "FALSE" Or sValue.ToString = "1" Or sValue.ToString = "0" Then
            Return sValue
        Else
            If sErrMsg.Length > 0 Then ErrorAdd(sErrMsg)
            Return sOverride
        End If

    End Function

    Public Overloads Function OverrideBlank(ByVal sValue As Object) As String
        ' Blank and Nothing become "".
        Return OverrideBlank(sValue, "")
    End Function

#End Region

#Region "Remote Objects"

    ''' <summary>
    ''' These wrappers pass straight to RemoteObjectRequest. tableName defaults to "table".
    ''' </summary>
    Public Function getRows(ByVal response As ASObject, Optional ByVal tableName As String = "table") As Array
        Return RemoteObjectRequest.getRows(response, tableName)
    End Function

    Public Function getDataTable(ByVal response As ASObject, Optional ByVal tableName As String = "table") As System.Data.DataTable
        Return RemoteObjectRequest.getDataTable(response, tableName)
    End Function

    Public Function getDataRow(ByVal response As ASObject, Optional ByVal tableName As String = "table") As System.Data.DataRow
        Return RemoteObjectRequest.getDataRow(response, tableName)
    End Function

    Public Function getASObjectFromFirstRow(ByVal response As ASObject, Optional ByVal tableName As String = "table") As ASObject
        Return RemoteObjectRequest.getASObjectFromFirstRow(response, tableName, False)
    End Function

    Public Function getArrayFromDataTable(ByVal dt As DataTable) As Array
        Return RemoteObjectRequest.getArrayFromDataTable(dt, False)
    End Function

    Public Function getArrayFromDataTable(ByVal response As ASObject, Optional ByVal tableName As String = "table") As Array
        Return RemoteObjectRequest.getArrayFromDataTable(response, tableName, False)
    End Function

    Public Shared Function getListOfASObjectFromDataTable(ByVal dt As DataTable, Optional ByVal includeNullColumnValue As Boolean = False) As List(Of ASObject)
        Return RemoteObjectRequest.getListOfASObjectFromDataTable(dt, includeNullColumnValue)
    End Function

    Public Function responseErrorsExist(ByVal response As ASObject) As Boolean
        Return RemoteObjectRequest.responseErrorsExist(response)
    End Function

    Public Function getResponseErrorMessage(ByVal response As ASObject) As String
        Return RemoteObjectRequest.getResponseErrorMessage(response)
    End Function

    Public Function getASObjectFromDataRow(ByVal row As DataRow, Optional ByVal includeNullColumnValue As Boolean = False) As ASObject
        Return RemoteObjectRequest.getASObjectFromDataRow(row, includeNullColumnValue)
    End Function

    Public Function getASObjectFromDataRow(ByVal row As DataRowView) As ASObject
        Return RemoteObjectRequest.getASObjectFromDataRow(row, False)
    End Function

    Public Function getASObjectFromDataRow(ByVal tbl As DataTable) As ASObject
        Return RemoteObjectRequest.getASObjectFromDataRow(tbl, False)
    End Function

    Public Function getASObjectFromDataRows(ByVal listOfRows As ArrayList) As ASObject
        Return RemoteObjectRequest.getASObjectFromDataRows(listOfRows)
    End Function

    Public Sub mergeASObjects(ByVal mergeThis As ASObject, ByRef mergeInto As ASObject)
        RemoteObjectRequest.mergeASObjects(mergeThis, mergeInto)
    End Sub

    ''' <summary>
    ''' Keeps only the listed columns and drops all others.
    ''' </summary>
    Public Sub filterTableColumns(ByRef table As DataTable, ByVal fields As String)
        'converts the fields string (with | or , delimiters) into an arraylist of column names to keep on the table
        Dim delim As String = "|"
        ' A comma is the delimiter only if one appears after the first character; otherwise "|" is
        ' used. Names are not trimmed, so "a, b" looks for " b".
        If fields.IndexOf(",") > 0 Then delim = ","
        Dim fieldsList As New ArrayList
        ' Split always yields at least one element. An empty fields string yields one empty name,
        ' so every column is removed.
        fieldsList.AddRange(fields.Split(delim))
        If fieldsList.Count = 0 Then Exit Sub
        ' Walks backwards so RemoveAt does not shift columns that have not been visited yet. Name
        ' matching is case-sensitive.
        For x As Integer = (table.Columns.Count - 1) To 0 Step -1
            If Not fieldsList.Contains(table.Columns(x).ColumnName) Then table.Columns.RemoveAt(x)
        Next
    End Sub

    ''' <summary>
    ''' Inverse of filterTableColumns: the listed columns are dropped and the rest are kept.
    ''' </summary>
    Public Sub removeTableColumns(ByRef table As DataTable, ByVal fields As String)
        'converts the fields string (with | or , delimiters) into an arraylist of column names to remove from the table
        Dim delim As String = "|"
        If fields.IndexOf(",") > 0 Then delim = ","
        Dim fieldsList As New ArrayList
        fieldsList.AddRange(fields.Split(delim))
        If fieldsList.Count = 0 Then Exit Sub
        For x As Integer = (table.Columns.Count - 1) To 0 Step -1
            If fieldsList.Contains(table.Columns(x).ColumnName) Then table.Columns.RemoveAt(x)
        Next
    End Sub

    ''' <summary>
    ''' Builds an old-to-new key pair for one table. The table defaults to "lines".
    ''' </summary>
    Public Function getKeyMapItem(ByVal oldKey As String, ByVal newKey As String, Optional ByVal tableName As String = "lines") As ASObject
        Dim item As New ASObject
        item("table") = tableName
        item("NewKey") = newKey
        item("OldKey") = oldKey
        Return item
    End Function

    Public Function getKeyMapItem(ByVal oldKey As Long, ByVal newKey As Long, Optional ByVal tableName As String = "lines") As ASObject
        Dim item As New ASObject
        item("table") = tableName
        item("NewKey") = newKey
        item("OldKey") = oldKey
        Return item
    End Function
#End Region

#Region "Rollup Methods"

    ''' <summary>
    ''' moDataView points at the caller's live view while recursion runs on table copies, so one
    ''' instance should run one rollup at a time.
    ''' </summary>
    Public Sub RollupDates(ByRef oDataView As DataView, ByVal sKeyField As String, ByVal sParentKeyField As String, ByVal sRollupFieldName As String, ByVal Direction As DateDirection)

        'Exit if null
        If oDataView Is Nothing Then Exit Sub

        'Save current sort - We'll reset later
        Dim sSort As String = oDataView.Sort
        Dim sHoldFilter As String = oDataView.RowFilter

        '**sort by Key Field
        moDataView = oDataView
        moDataView.Sort = sKeyField

        'Call recursive function
        RollupDate(0, oDataView.Table.Copy().DefaultView, sKeyField, sParentKeyField, sRollupFieldName, sRollupFieldName, Direction)

        'Reset Sort
        oDataView.Sort = sSort
        oDataView.RowFilter = sHoldFilter

    End Sub

    ''' <summary>
    ''' Returns the chosen date below lCurrentParentKey as a string, or "" when no descendant has a
    ''' date. Every parent row gets its subtree's date written into the live view. With
    ''' DateDirection.Newest the earliest date is kept; otherwise the latest. Keys are embedded
    ''' unquoted in filters, so they must be numeric. A loop in the parent chain recurses without
    ''' end.
    ''' </summary>
    Private Function RollupDate(ByVal lCurrentParentKey As Long, ByVal oDataView As DataView, ByVal sKeyField As String, ByVal sParentKeyField As String, ByVal sRollupFieldName As String, ByVal sParentRollupFieldName As String, ByVal Direction As DateDirection) As String

        Dim oRow As DataRowView
        ' Separate copy used only to test whether a row has children, so the filter of the view
        ' being enumerated is not changed.
        Dim oDetailCheck As DataView = oDataView.Table.Copy.DefaultView
        Dim sDateHold As String = ""
        Dim sSubDate As String = ""
        Dim lRow As Long

        oDataView.RowFilter = sParentKeyField & " = " & lCurrentParentKey

        For Each oRow In oDataView
            oDetailCheck.RowFilter = sParentKeyField & " = " & oRow.Item(sKeyField)
            If oDetailCheck.Count > 0 Then
                ' Each level gets a fresh copy, because setting RowFilter on the view being
                ' enumerated would disturb the For Each.
                sSubDate = RollupDate(CLng(oRow.Item(sKeyField)), oDataView.Table.Copy.DefaultView, sKeyField, sParentKeyField, sRollupFieldName, sParentRollupFieldName, Direction)
                'Set values back to GridDataView
                moDataView.Sort = sKeyField
                ' Clears the filter so Find can reach any row. RollupDates puts the caller's
                ' RowFilter back afterwards.
                moDataView.RowFilter = ""
                ' Find returns -1 when the key is missing.
                lRow = OverrideNull(moDataView.Find(oRow.Item(sKeyField)), -1)

                If lRow > -1 Then
                    moDataView.Item(lRow).Item(sParentRollupFieldName) = DBValue(sSubDate)
                End If
                If Direction = DateDirection.Newest Then
                    If Len(sSubDate) > 0 Then
                        If Len(sDateHold) > 0 Then
                            If CDate(sDateHold) > CDate(sSubDate) Then
                                sDateHold = sSubDate
                            End If
                        Else
                            sDateHold = sSubDate
                        End If
                    End If
                Else
                    If Len(sSubDate) > 0 Then
                        If Len(sDateHold) > 0 Then
                            If CDate(sDateHold) < CDate(sSubDate) Then
                                sDateHold = sSubDate
                            End If
                        Else
                            sDateHold = sSubDate
                        End If
                    End If
                End If
            Else
                If Direction = DateDirection.Newest Then
                    If Len(OverrideNull(oRow.Item(sRollupFieldName))) > 0 Then
                        If Len(sDateHold) > 0 Then
                            If CDate(sDateHold) > CDate(OverrideNull(oRow.Item(sRollupFieldName))) Then
                                sDateHold = OverrideNull(oRow.Item(sRollupFieldName))
                            End If
                        Else
                            sDateHold = OverrideNull(oRow.Item(sRollupFieldName))
                        End If
                    End If
                Else
                    If Len(OverrideNull(oRow.Item(sRollupFieldName))) > 0 Then
                        If Len(sDateHold) > 0 Then
                            If CDate(sDateHold) < CDate(OverrideNull(oRow.Item(sRollupFieldName))) Then
                                sDateHold = OverrideNull(oRow.Item(sRollupFieldName))
                            End If
                        Else
                            sDateHold = OverrideNull(oRow.Item(sRollupFieldName))
                        End If
                    End If
                End If
            End If
        Next

        Return sDateHold

    End Function

    Public Sub RollupValues(ByRef oDataView As DataView, ByVal sKeyField As String, ByVal sParentKeyField As String, ByVal sRollupFieldName As String)

        'Exit if null
        If oDataView Is Nothing Then Exit Sub

        'Save current sort - We'll reset later
        Dim sSort As String = oDataView.Sort
        Dim sHoldFilter As String = oDataView.RowFilter

        '**sort by Key Field
        moDataView = oDataView
        moDataView.Sort = sKeyField

        'Call recursive function
        Rollup(0, oDataView.Table.Copy.DefaultView, sKeyField, sParentKeyField, sRollupFieldName, sRollupFieldName, "")

        'Reset Sort
        oDataView.Sort = sSort
        oDataView.RowFilter = sHoldFilter

    End Sub

    Public Sub RollupValues(ByRef oDataView As DataView, ByVal sKeyField As String, ByVal sParentKeyField As String, ByVal sRollupFieldName As String, ByVal sParentRollupFieldName As String)

        'Exit if null
        If oDataView Is Nothing Then Exit Sub

        'Save current sort - We'll reset later
        Dim sSort As String = oDataView.Sort
        Dim sHoldFilter As String = oDataView.RowFilter

        '**sort by Key Field
        moDataView = oDataView
        moDataView.Sort = sKeyField
        moDataView.RowFilter = ""

        'Call recursive function
        Rollup(0, oDataView.Table.Copy.DefaultView, sKeyField, sParentKeyField, sRollupFieldName, sParentRollupFieldName, "")

        'Reset Sort
        oDataView.Sort = sSort
        oDataView.RowFilter = sHoldFilter

    End Sub
    Public Sub RollupValues(ByRef oDataView As DataView, ByVal sKeyField As String, ByVal sParentKeyField As String, ByVal sRollupFieldName As String, ByVal sParentRollupFieldName As String, ByVal sFilter As String)

        'Exit if null
        If oDataView Is Nothing Then Exit Sub

        'Save current sort - We'll reset later
        Dim sSort As String = oDataView.Sort
        Dim sHoldFilter As String

        '**sort by Key Field
        moDataView = oDataView
        ' The caller's filter is saved because the recursion overwrites it.
        sHoldFilter = moDataView.RowFilter
        moDataView.Sort = sKeyField

        'Call recursive function
        Rollup(0, oDataView.Table.Copy.DefaultView, sKeyField, sParentKeyField, sRollupFieldName, sParentRollupFieldName, sFilter)
        moDataView.RowFilter = sHoldFilter

        'Reset Sort
        oDataView.Sort = sSort

    End Sub

    ''' <summary>
    ''' Returns the sum of leaf values under lCurrentParentKey. Each parent row's subtotal is
    ''' written into sParentRollupFieldName on the live view. Example: parent 1 with leaves 2 (5.0)
    ''' and 3 (7.5) gets 12.5, and 12.5 is added to its own parent's total. Parent rows add only
    ''' their children's subtotal, never their own value.
    ''' </summary>
    Private Function Rollup(ByVal lCurrentParentKey As Long, ByVal oDataView As DataView, ByVal sKeyField As String, ByVal sParentKeyField As String, ByVal sRollupFieldName As String, ByVal sParentRollupFieldName As String, ByVal sFilter As String) As Double

        Dim oRow As DataRowView
        Dim oDetailCheck As DataView = oDataView.Table.Copy.DefaultView
        Dim dTotal As Double
        Dim dSubTotal As Double
        Dim lRow As Long
        Dim sTempFilter As String = ""

        If Len(sFilter) > 0 Then
            ' sFilter must be a valid RowFilter expression. It is ANDed with the parent test at
            ' every level, so filtered-out rows and their whole subtrees are skipped.
            sTempFilter = sFilter & " AND "
        End If

        oDataView.RowFilter = sTempFilter & sParentKeyField & " = " & lCurrentParentKey

        dTotal = 0

        For Each oRow In oDataView
            oDetailCheck.RowFilter = sTempFilter & sParentKeyField & " = " & oRow.Item(sKeyField)
            If oDetailCheck.Count > 0 Then
                dSubTotal = Rollup(CLng(oRow.Item(sKeyField)), oDataView.Table.Copy.DefaultView, sKeyField, sParentKeyField, sRollupFieldName, sParentRollupFieldName, sFilter)
                'Set values back to Original GridDataView
                moDataView.Sort = sKeyField
                ' The live view gets the same filter so Find sees the same rows as the recursion.
                moDataView.RowFilter = sFilter
                lRow = OverrideNull(moDataView.Find(oRow.Item(sKeyField)), -1)
                If lRow > -1 Then moDataView.Item(lRow).Item(sParentRollupFieldName) = dSubTotal
                dTotal = dTotal + dSubTotal
            Else
                dTotal = dTotal + OverrideNull(oRow.Item(sRollupFieldName), 0.0, 2)
            End If
        Next

        Return dTotal

    End Function

    ''' <summary>
    ''' sRollupFieldNames is "|"-separated. Every field is both read from leaves and written to
    ''' parents under the same name.
    ''' </summary>
    Public Sub RollupValuesMulti(ByRef oDataView As DataView, ByVal sKeyField As String, ByVal sParentKeyField As String, ByVal sRollupFieldNames As String)
        'verify that view is not nothing and save current view sort
        If oDataView Is Nothing Then Exit Sub
        Dim sSort As String = oDataView.Sort
        Dim sHoldFilter As String = oDataView.RowFilter

        'change sort to keyfield
        moDataView = oDataView
        moDataView.Sort = sKeyField

        'build up collection of rollup fields
        Dim aRollupFields() As String = sRollupFieldNames.Split("|")
        Dim aRollupValues As New ASObject
        For idx As Long = 0 To aRollupFields.Length - 1
            Dim fld As String = aRollupFields(idx)
            ' Seeds only; RollupMulti overwrites these with the top-level totals.
            aRollupValues(fld) = 0.0
        Next
        'call recursive rollup function
        RollupMulti(0, oDataView.Table.Copy.DefaultView, sKeyField, sParentKeyField, aRollupFields, aRollupValues, "")

        'restore original view sort
        oDataView.Sort = sSort
        oDataView.RowFilter = sHoldFilter
    End Sub

    ''' <summary>
    ''' oRollupTotal is shared ByRef. After each recursive call it holds that child's subtotals, and
    ''' before returning this level overwrites it with its own.
    ''' </summary>
    Private Sub RollupMulti(ByVal lCurrentParentKey As Long, ByVal oDataView As DataView, ByVal sKeyField As String, ByVal sParentKeyField As String, ByVal aRollupFields() As String, ByRef oRollupTotal As ASObject, ByVal sFilter As String)

        Dim oRow As DataRowView
        Dim oDetailCheck As DataView = oDataView.Table.Copy.DefaultView
        Dim lRow As Long
        Dim sTempFilter As String = ""
        Dim idx As Long
        Dim fld As String
        Dim aSubTotal As New ASObject

        For idx = 0 To aRollupFields.Length - 1
            fld = aRollupFields(idx)
            aSubTotal(fld) = 0.0
        Next

        If Len(sFilter) > 0 Then
            sTempFilter = sFilter & " AND "
        End If

        oDataView.RowFilter = sTempFilter & sParentKeyField & " = " & lCurrentParentKey

        For Each oRow In oDataView
            oDetailCheck.RowFilter = sTempFilter & sParentKeyField & " = " & oRow.Item(sKeyField)
            If oDetailCheck.Count > 0 Then
                RollupMulti(CLng(oRow.Item(sKeyField)), oDataView.Table.Copy.DefaultView, sKeyField, sParentKeyField, aRollupFields, oRollupTotal, sFilter)
                'Set values back to Original GridDataView
                moDataView.Sort = sKeyField
                moDataView.RowFilter = sFilter
                lRow = OverrideNull(moDataView.Find(oRow.Item(sKeyField)), -1)
                If lRow > -1 Then
                    For idx = 0 To aRollupFields.Length - 1
                        fld = aRollupFields(idx)
                        ' Parent rows are overwritten in the same field that leaves supply.
                        moDataView.Item(lRow).Item(fld) = oRollupTotal(fld)
                    Next
                End If
                For idx = 0 To aRollupFields.Length - 1
                    fld = aRollupFields(idx)
                    aSubTotal(fld) += oRollupTotal(fld)
                Next
            Else
                For idx = 0 To aRollupFields.Length - 1
                    fld = aRollupFields(idx)
                    aSubTotal(fld) += OverrideNull(oRow.Item(fld), 0.0, 2)
                Next
            End If
        Next
        For idx = 0 To aRollupFields.Length - 1
            fld = aRollupFields(idx)
            oRollupTotal(fld) = aSubTotal(fld)
        Next
    End Sub

#End Region

#Region "Save Data View"

    'Saves a DataView to an XML File
    Public Sub SaveObject(ByVal oObject As DataView, ByVal sFileName As String)

        Dim oDataSet As New DataSet

        ' A copy is added because a table can belong to only one DataSet. The copy holds every row
        ' of the table, so the view's sort and RowFilter are not applied to the file.
        oDataSet.Tables.Add(oObject.Table.Copy)

        ' WriteXml overwrites an existing file.
        oDataSet.WriteXml(sFileName)

    End Sub

#End Region

#Region "Calculators"

    ''' <summary>
    ''' Example: 1 and 3 give 0.333..., then 33.33, then "33.33 %". A zero or non-numeric divisor
    ''' gives "0 %". Negative results are shown in parentheses, for example -1 and 4 give "(25)  %".
    ''' </summary>
    Public Function PercentageString(ByVal Value1 As Double, ByVal Value2 As Double, Optional ByVal DecimalPlaces As Short = 2, Optional ByVal EndString As String = " %")

        'Calculates the percentage and returns the percent with an optional string on the end

        Dim dPercent As Decimal

        dPercent = SafeDiv(Value1, Value2, 0.0)

        dPercent = Math.Round(dPercent * 100, DecimalPlaces)

        If Value1 < 0 And Value2 < 0 Then
            dPercent = dPercent * -1
        End If

        If dPercent < 0 Then
            Return "(" & Math.Abs(dPercent).ToString & ") " & EndString
        Else
            Return dPercent.ToString & EndString
        End If

    End Function

    ''' <summary>
    ''' Values are late-bound, so numeric strings also work. SafeDiv("1", 4) returns 0.25 as a
    ''' Double.
    ''' </summary>
    Public Function SafeDiv(ByVal Val1 As Object, ByVal Val2 As Object, Optional ByVal FailReturn As Object = 0.0) As Object

        'Returns FailReturn if either value is missing or non-numeric or the divisor is 0, otherwise returns the quotient of the two values

        'check to see if either value is null
        If Val1 Is Nothing Or Val2 Is Nothing Then Return FailReturn

        'check to see if either value is DBNull
        If IsDBNull(Val1) Or IsDBNull(Val2) Then Return FailReturn
        'trap non-numeric condition
        If Not IsNumeric(Val1) Or Not IsNumeric(Val2) Then Return FailReturn

        'trap divide by zero
        If Val2 = 0 Then Return FailReturn

        ' "/" is floating-point division, so 1 / 4 gives 0.25 rather than 0.
        Return Val1 / Val2

    End Function

#End Region

#Region "Convert Data Types"
    ''' <summary>
    ''' Returns 0 or 1 when returnAsInteger is set, otherwise False or True. Nothing and
    ''' unrecognised types give the false value.
    ''' </summary>
    Public Function convertBoolean(val As Object, Optional ByVal returnAsInteger As Boolean = False) As Object
        '*Purpose* A simple method of converting many values to boolean
        'trues: text: true, 1, yes, y / longs, integers, double, decimals, floats, etc: any value that is not zero ie (1, -1, 2, 200.567) / boolean: true
        'falses: text: anything else / longs, integers, double, decimals, floats, etc: zero / boolean: false
        'nulls return false as well
        Dim returnVal As Object
        Dim isTrueVal As Boolean = False
        If returnAsInteger Then returnVal = 0 Else returnVal = False
        If TypeOf val Is String Then
            Select Case (CStr(val)).ToLower
                Case "true" : isTrueVal = True
                Case "1" : isTrueVal = True
                Case "yes" : isTrueVal = True
                Case "y" : isTrueVal = True
                Case Else
            End Select
        End If
        ' Numeric strings such as "2" also pass here. CInt rounds halves to even, so any number
        ' from -0.5 to 0.5 counts as false.
        If IsNumeric(val) Then
            If CInt(val) <> 0 Then isTrueVal = True
        End If
        If TypeOf val Is Boolean Then
            If CBool(val) Then isTrueVal = True
        End If
        If isTrueVal Then
            If returnAsInteger Then returnVal = 1 Else returnVal = True
        End If
        Return returnVal
    End Function

#End Region

#End Region

End Class
