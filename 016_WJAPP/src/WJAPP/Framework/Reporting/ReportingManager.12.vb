' Prepares the data and definition for a report run. getDBFields fills dbFields with the database
' columns a report needs. It adds plain fields first, then the fields named inside bracketed
' formulas, translated through rptCalcTrans. The update routines run SQL against the temporary
' #tRpt table to fill custom and calculated columns, and they collect failures in
' response("calcWarnings") instead of stopping. createRptDef builds the report sections in a fixed
' order and stops at the first step that sets errorsExist, then adds a record-count footer and
' binds dt as the data source.
#Region "Using directives"
Imports System.Data
Imports WJAPP.Framework.Reporting

#End Region

Namespace WJAPP.Framework.Reporting
Partial Public Class ReportingManager

    Inherits GALTEVIO.Framework.RemoteObjectHandler

    ' Report design object
    ' Report layout object


    Public Sub getDBFields()
        'Loop through the view object and compile the list of actual db fields
        'we need to retrieve based on the selected fields
        Dim curNode As com.TheSilentGroup.Fluorine.ASObject
        Dim strField As String = ""
        Dim curField As String = ""
        Dim strFields As String
        Dim continue_Renamed As Boolean
        Dim intStart As Integer
        Dim intEnd As Integer

        ' Non-calculated fields are added first. The ContainsValue check keeps each name once,
        ' because Add with a duplicate key would throw.
        For Each curNode In rptFields("children")
            ' Loop through the ones that are NOT calculated first
            If u.OverrideBlank(curNode("calculated"), "0") = "0" Then
                curField = curNode("name")
                If dbFields.ContainsValue(curField) = False Then
                    dbFields.Add(curField, curField)
                End If
            End If
        Next

        For Each curNode In rptFields("children")
            If u.OverrideBlank(curNode("calculated"), "0") = "1" Then
                ' Then handle anything that is
                ' Get the formula out of the field and break it down to its fields
                Try
                    ' A missing formula or a failed lookup lands in the empty Catch, so that field
                    ' simply adds nothing to dbFields.
                    strFields = u.OverrideBlank(curNode("innerText"))
                    ' Extract all elements enclosed between [ and ]
                    continue_Renamed = True
                    intEnd = 0
                    Do While continue_Renamed
                        ' Scan of "[A]+[B]": "[" is found at 0 and "]" at 2, giving "A". The next
                        ' search starts at 2 and finds "[" at 4 and "]" at 6, giving "B". No
                        ' further "[" ends the loop, and so does a "[" with no closing "]".
                        intStart = strFields.IndexOf("[", intEnd)
                        If intStart >= 0 Then
                            intEnd = strFields.IndexOf("]", intStart)
                            If intEnd >= 0 Then
                                strField = strFields.Substring(intStart + 1, intEnd - intStart - 1)
                                ' The bracketed name is mapped to its database field through
                                ' rptCalcTrans, and an empty result is skipped.
                                curField = rptCalcTrans(strField)
                                If Len(curField) > 0 Then
                                    If dbFields.ContainsValue(curField) = False Then
                                        dbFields.Add(curField, curField)
                                    End If
                                End If
                            Else
                                continue_Renamed = False
                            End If
                        Else
                            continue_Renamed = False
                        End If
                    Loop
                Catch
                End Try
            End If
        Next
    End Sub
    Private Function replaceCalcFields(ByVal formula As String, ByVal entity As String) As String
        ' Splitting "[Qty]*[Price]" on "[" gives "", "Qty]*" and "Price]". The empty first piece
        ' is skipped, and each other piece is cut before its "]".
        Dim innerFields() As String = formula.Split("["c)
        Dim curNode As com.TheSilentGroup.Fluorine.ASObject
        Dim strField As String
        ' Extract all elements enclosed between [ and ]
        Dim intStart As Integer
        For intStart = 0 To innerFields.Length - 1
            strField = innerFields(intStart)
            If strField.Length > 0 Then
                Dim intEnd As Integer = InStr(strField, "]")
                If intEnd > 0 Then
                    ' InStr is 1-based, so taking intEnd - 1 characters keeps exactly the text
                    ' before "]".
                    strField = Mid(strField, 1, intEnd - 1)
                    curNode = findNode(rptView, strField, "labelField")
                    If Not curNode Is Nothing Then
                        ' Replace changes every occurrence of the label. A label not found in
                        ' rptView stays unchanged in the formula and is only written to the debug
                        ' output.
                        formula = formula.Replace("[" & strField & "]", "[" & CStr(curNode("dataField")) & "]")
                    Else
                        System.Diagnostics.Debug.WriteLine("Can't find: " & strField)
                    End If
                End If
            End If
        Next
        Return formula
    End Function


    Private Sub updateReportStats(ByVal Reportkey As Long)
        Dim objSQL As New System.Text.StringBuilder
        Try
            ' ISNULL treats a report that has never run as 0, so its first run stores 1. A failure
            ' is only printed and does not interrupt the report.
            objSQL.Append("UPDATE tReport SET RunCnt = ISNULL(RunCnt, 0) + 1, DateLastRun = GETDATE() WHERE ReportKey = '" & Reportkey & "'")
            Call d.ExecNonQuery(CommandType.Text, objSQL.ToString, False)
        Catch ex As Exception
            Debug.Print(ex.Message)
        End Try

    End Sub

    Private Sub updateDynamicCustomFields()
        Dim curField As DictionaryEntry
        Dim objSQL As New System.Text.StringBuilder
        ' The warnings list is created only if absent, so both dynamic update routines append to
        ' the same list.
        If Not response.ContainsKey("calcWarnings") Then response("calcWarnings") = New ArrayList
        For Each curField In CF_Entities
            Try
                ' The builder is reused for each field, so it is emptied before each statement.
                objSQL.Length = 0
                ' Doubling "]" keeps the key valid inside a bracket-quoted column name.
                objSQL.Append("update #tRpt set #tRpt.[" & CStr(curField.Key).Replace("]", "]]") & "] = (")
                objSQL.Append("SELECT tFieldValue.FieldValue FROM tFieldValue RIGHT OUTER JOIN tFieldDef")
                objSQL.Append(" INNER JOIN tFieldSetField  ON tFieldDef.FieldDefKey = tFieldSetField.FieldDefKey")
                objSQL.Append(" RIGHT OUTER JOIN tFieldSet")
                objSQL.Append(" INNER JOIN tObjectFieldSet ON tFieldSet.FieldSetKey = tObjectFieldSet.FieldSetKey")
                objSQL.Append(" ON tFieldSetField.FieldSetKey = tFieldSet.FieldSetKey")
                objSQL.Append(" ON tFieldValue.ObjectFieldSetKey = tObjectFieldSet.ObjectFieldSetKey AND")
                objSQL.Append(" tFieldValue.FieldDefKey = tFieldDef.FieldDefKey")
                ' The correlated subquery runs per #tRpt row through CustomFieldKey, so rows with
                ' no stored value receive NULL.
                objSQL.Append(" WHERE tFieldValue.ObjectFieldSetKey = #tRpt.CustomFieldKey")
                ' Mid from position 4 drops the key's first three characters to get the FieldName,
                ' and single quotes are doubled for the string literal.
                objSQL.Append(" AND tFieldDef.FieldName = '" & Mid(CStr(curField.Key), 4).Replace("'", "''") & "')")
                Call d.ExecNonQuery(CommandType.Text, objSQL.ToString, False)
            Catch ex As Exception
                ' Newlines are flattened so each failed field gives one warning line, and the loop
                ' goes on to the next field.
                response("calcWarnings").Add("There was an error updating '" + curField.Key + "'. " + ex.Message.Replace(System.Environment.NewLine, " "))
            End Try
        Next

    End Sub

    Private Sub updateDynamicCalculatedFields(ByVal dynamicFields As com.TheSilentGroup.Fluorine.ASObject, ByVal nodeName As String)
        If Not response.ContainsKey("calcWarnings") Then response("calcWarnings") = New ArrayList
        Dim curNode As com.TheSilentGroup.Fluorine.ASObject
        Dim sql As String
        For Each curNode In CType(dynamicFields, Hashtable)("children")
            ' Then handle anything that is
            If u.OverrideBlank(curNode("calculated"), "0") = "1" Then
                Try
                    Dim formula As String = u.OverrideBlank(curNode("innerText"))
                    ' Each "[key]" in the formula becomes the quoted name from rptCalcTrans.
                    ' Brackets with no entry in the map stay as written.
                    Dim enumerator As IDictionaryEnumerator = rptCalcTrans.GetEnumerator()
                    While enumerator.MoveNext()
                        formula = formula.Replace("[" & Convert.ToString(enumerator.Key) & "]", quoteName(CStr(enumerator.Value)))
                    End While
                    Dim formulaError As String = u.ReportFormulaError(formula)
                    ' A non-empty result from ReportFormulaError turns into an exception, which
                    ' the Catch records as a warning for this field.
                    If formulaError.Length > 0 Then Throw New Exception("The formula uses """ & formulaError & """, which a report formula cannot use.")
                    sql = quoteName(u.OverrideBlank(curNode("name"))) & " = " & formula
                    ' The "#" to "'" swap covers the whole assignment, including the quoted column
                    ' name. The "update #tRpt" prefix is joined afterward, so its "#" is kept.
                    ' With no WHERE clause, every row of #tRpt is updated.
                    sql = "update #tRpt set " & sql.Replace("#", "'")
                    Call d.ExecNonQuery(CommandType.Text, sql, False)
                Catch ex As Exception
                    response("calcWarnings").Add("There was an error calculating '" + curNode("displayHeading") + "'. " + ex.Message.Replace(System.Environment.NewLine, " "))
                End Try
            End If
        Next
    End Sub


    Protected Overridable Sub createRptDef()
        setupRptGrouping()
        ' Each section step can set errorsExist. Checking after every call stops the build before
        ' later sections use incomplete state.
        If errorsExist Then Exit Sub
        setupRptPageHeader()
        If errorsExist Then Exit Sub
        setupRptDetailSection()
        If errorsExist Then Exit Sub
        setupRptFooter()
        If errorsExist Then Exit Sub
        ' The condition text is attached only when ShowConditions is 1, and a null value counts as
        ' 0.
        If (u.OverrideNull(rptDef("ShowConditions"), 0) = 1) Then
            rpt.conditions = condDisplay.ToString
        End If
        Try
            Dim exptype As Boolean

            ' Only exportType 4 sets exportTypeExcel, and any failure while setting it is ignored.
            If Me.exportType = 4 Then
                exptype = True
            Else
                exptype = False
            End If
            rpt.exportTypeExcel = exptype
        Catch ex As Exception
        End Try

        Dim label As New DataDynamics.ActiveReports.Label
        rpt.addControlStyle(label, "font-family", Me.reportFont)
        rpt.addControlStyle(label, "font-size", reportPageFooterFontSize.ToString + "pt")
        With label
            .Alignment = DataDynamics.ActiveReports.TextAlignment.Left
            ' reportCount is read when this label is built, so it must already be set before
            ' createRptDef runs.
            .Text = "Records: " & Me.reportCount.ToString
            .Left = 0
            .Width = 1.5
            .Top = 0.03
            .ForeColor = Drawing.Color.Black
        End With
        rpt.PageFooter1.Controls.Add(label)
        label = Nothing
        rpt.DataSource = dt
        rpt.Document.Printer.PrinterName = ""
    End Sub

End Class

End Namespace
