' Helper routines for the Services report class. They write report rows to quoted CSV, register
' sort expressions, read saved search conditions for the current report key, and add calculated
' and custom columns to a temp-table definition. They also collect the database fields a report
' needs, store a user's conditions and assemble the report object. The routines share class state:
' the field, group and condition XML nodes, the sorts and dbFields collections, the Db helper, the
' dt table and rpt. createRptDef runs its setup steps in a fixed order and stops at the first one
' that sets errorsExist.
Imports System.Collections.Generic
Imports DataDynamics.ActiveReports
Imports System.Text
Imports System.Xml

Namespace Reports
    Partial Public Class Services
        Inherits RemoteObjectHandler

#Region " Public variables"

#End Region

#Region " Private variables"

#End Region

#Region " Constants "

#End Region

#Region " SearchPage Helper Functions "

        'Report Helper Functions
        Private Function CSVRunReport(ByVal dv As DataView, ByVal culture As Integer) As StringBuilder

            ' Every value is wrapped in double quotes (Chr 34). Values are joined by
            ' quote-comma-quote and each line ends with CR LF. Comparing cnt with fieldCnt decides
            ' whether a separator or a lone closing quote follows a value. For example, two groups
            ' and one displayed field give fieldCnt 3, and the header comes out as "G1","G2","F1".
            Dim resultString As New StringBuilder
            Dim row As DataRowView
            Dim cnt As Integer
            Dim fieldCnt As Integer
            Dim fieldValue As String

            convertUTCTimes()

            'get column headings
            If rptFields.SelectNodes("field[@display='1']").Count + rptGroups.SelectNodes("group").Count > 0 Then
                resultString.Append(Chr(34))
            End If
            cnt = 1
            fieldCnt = rptFields.SelectNodes("field[@display='1']").Count + rptGroups.SelectNodes("group").Count
            Dim dataType, formatstring As String
            Dim groupNode As XmlNode
            ' Group columns always come before displayed field columns, in both the header and the
            ' data rows. Group headings come from columnHeading and field headings from
            ' displayHeading.
            For Each groupNode In rptGroups.SelectNodes("group")
                resultString.Append(XMLGetAttrValue(groupNode, "columnHeading"))
                If cnt < fieldCnt Then
                    resultString.Append(Chr(34) + Chr(44) + Chr(34))
                Else
                    resultString.Append(Chr(34))
                End If
                cnt += 1
            Next

            Dim fieldNode As XmlNode
            For Each fieldNode In rptFields.SelectNodes("field[@display='1']")
                resultString.Append(XMLGetAttrValue(fieldNode, "displayHeading"))
                If cnt < fieldCnt Then
                    resultString.Append(Chr(34) + Chr(44) + Chr(34))
                Else
                    resultString.Append(Chr(34))
                End If
                cnt += 1
            Next


            ' Ends the header row. The data rows start below it.
            resultString.Append(Chr(13) + Chr(10))


            'get the records
            If OverrideBlank(CType(parms, Hashtable)("includeHiddenFieldsInCSV"), False, "") Then
                fieldCnt = fieldCnt + rptHideFields.Length
            End If
            For Each row In dv
                ' Restarting at 1 for each row lets the last value of the row be detected again.
                cnt = 1 'must reset the counter for only one line per record
                If fieldCnt > 0 Then resultString.Append(Chr(34))

                If OverrideBlank(CType(parms, Hashtable)("includeHiddenFieldsInCSV"), False, "") Then
                    Dim j As Integer
                    ' Hidden columns lead each row and are read by column name from rptHideFields.
                    ' Embedded quotes are doubled, so a value 5" is written as 5"".
                    For j = 0 To rptHideFields.Length - 1
                        fieldValue = OverrideNull(row(rptHideFields(j)))
                        fieldValue = fieldValue.Replace("""", """""")
                        resultString.Append(fieldValue)
                        If cnt < fieldCnt Then
                            resultString.Append(Chr(34) + Chr(44) + Chr(34))
                        Else
                            resultString.Append(Chr(34))
                        End If
                        cnt += 1
                    Next
                End If
                For Each groupNode In rptGroups.SelectNodes("group")
                    ' Group values go through Convert.ToString, which turns DBNull into an empty
                    ' string before the quotes are doubled.
                    resultString.Append(Convert.ToString(row(XMLGetAttrValue(groupNode, "name"))).Replace("""", """"""))
                    If cnt < fieldCnt Then
                        resultString.Append(Chr(34) + Chr(44) + Chr(34))
                    Else
                        resultString.Append(Chr(34))
                    End If
                    cnt += 1
                Next
                For Each fieldNode In rptFields.SelectNodes("field[@display='1']")
                    dataType = XMLGetAttrValue(fieldNode, "dataType")
                    ' LocalTime and ShortTime both use FormatTime, and LocalDateTime and
                    ' ShortDateTime both use FormatDateTime. Any other formatstring, including a
                    ' missing one, falls back to FormatDate with a third argument of 0. Formatted
                    ' dates are appended without quote doubling.
                    If dataType = "date" Then
                        formatstring = XMLGetAttrValue(fieldNode, "formatstring")
                        Select Case formatstring
                            Case "LocalTime"
                                resultString.Append(FormatTime(row(XMLGetAttrValue(fieldNode, "name")), culture))
                            Case "ShortTime"
                                resultString.Append(FormatTime(row(XMLGetAttrValue(fieldNode, "name")), culture))
                            Case "LocalDateTime"
                                resultString.Append(FormatDateTime(row(XMLGetAttrValue(fieldNode, "name")), culture))
                            Case "ShortDateTime"
                                resultString.Append(FormatDateTime(row(XMLGetAttrValue(fieldNode, "name")), culture))
                            Case Else
                                resultString.Append(FormatDate(row(XMLGetAttrValue(fieldNode, "name")), culture, 0))
                        End Select
                    Else
                        ' Non-date values go through OverrideNull and then have their embedded
                        ' quotes doubled, the same as hidden columns.
                        fieldValue = OverrideNull(row(XMLGetAttrValue(fieldNode, "name")))
                        fieldValue = fieldValue.Replace("""", """""")
                        resultString.Append(fieldValue)
                    End If
                    If cnt < fieldCnt Then
                        resultString.Append(Chr(34) + Chr(44) + Chr(34))
                    Else
                        resultString.Append(Chr(34))
                    End If
                    cnt += 1
                Next

                resultString.Append(Chr(13) + Chr(10))
            Next

            ' Returns the builder itself, so the caller decides how to emit the text.
            Return (resultString)

        End Function

        ''' <summary>
        ''' Only fields with a non-zero sortOrder are registered, keyed by sortOrder as Int16. The
        ''' first field that claims an order keeps it, and later fields with the same order are
        ''' ignored. A direction of "1", or none, gives asc, and anything else gives desc. Example:
        ''' Amount with sortOrder 2 and direction 0 stores key 2 as "Amount desc |Amount". A
        ''' non-numeric sortOrder makes Convert.ToInt16 throw.
        ''' </summary>
        Private Sub addSort(ByVal field As XmlNode, ByVal fieldName As String)
            Dim s As String = ""

            Dim sortOrder As String = OverrideBlank(XMLGetAttrValue(field, "sortOrder"), "0")
            If sortOrder <> "0" Then
                Dim sortDirection As String = OverrideBlank(XMLGetAttrValue(field, "sortDirection"), "1")

                If Not sorts.Contains(Convert.ToInt16(sortOrder)) Then
                    If sortDirection = "1" Then
                        sorts.Add(Convert.ToInt16(sortOrder), fieldName & " asc |" & fieldName)
                    Else
                        sorts.Add(Convert.ToInt16(sortOrder), fieldName & " desc |" & fieldName)
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Same rules as addSort, but the stored value has no pipe suffix. Example: sortOrder 1 on
        ''' Name stores "Name asc ".
        ''' </summary>
        Private Sub addDynamicSort(ByVal field As XmlNode, ByVal fieldName As String)
            Dim s As String = ""

            Dim sortOrder As String = OverrideBlank(XMLGetAttrValue(field, "sortOrder"), "0")
            If sortOrder <> "0" Then
                Dim sortDirection As String = OverrideBlank(XMLGetAttrValue(field, "sortDirection"), "1")

                If Not sorts.Contains(Convert.ToInt16(sortOrder)) Then
                    If sortDirection = "1" Then
                        sorts.Add(Convert.ToInt16(sortOrder), fieldName & " asc ")
                    Else
                        sorts.Add(Convert.ToInt16(sortOrder), fieldName & " desc ")
                    End If
                End If
            End If
        End Sub


        ''' <summary>
        ''' Clears earlier parameters so only the company and report keys are passed to
        ''' sptReportGetGroupByKey. The result lands in the shared dt field, which createRptDef
        ''' later binds as the report data source. The data hashtable always receives a table, empty
        ''' when nothing was returned. Hashtable.Add throws if tRptSecurityGroup is already present,
        ''' so this runs once per data hashtable.
        ''' </summary>
        Private Sub getRptSecurityGroups(ByRef reportKey As Long)
            Db.RemoveParameters(False)
            Db.AddParameter("@CompanyKey", companyKey, 0, 0)

            Db.AddParameter("@ReportKey", reportKey, 0, 0)
            dt = Db.ExecuteDataTable("sptReportGetGroupByKey")
            If Db.Populated Then
                CType(data, Hashtable).Add("tRptSecurityGroup", dt)
            Else
                CType(data, Hashtable).Add("tRptSecurityGroup", New DataTable)
            End If
        End Sub

        Public Function tooManyRecordsMsg(ByVal sFieldName As String, ByVal sTempTable As String, ByVal lRecMax As Long) As String
            'Test database for number of records in temp table.
            'Return empty string if <= lRecMax.
            'Return error message if > lRecMax.

            Dim lCount As Long = 0
            Dim sMessage As String = ""

            ' The # prefix is added only when the name contains none, so "Items" becomes "#Items"
            ' and "#Items" is left as is.
            If InStr(sTempTable, "#") = 0 Then
                sTempTable = "#" & sTempTable
            End If

            Try
                Db.RemoveParameters(False)
                ' The name is bracket-quoted with any ] doubled. If the query fails, lCount stays
                ' 0 and no message is returned.
                lCount = CType(Db.ExecScalar(CommandType.Text, "SELECT COUNT(*) FROM [" & sTempTable.Replace("]", "]]") & "]"), Long)
            Catch ex As System.Exception
                'don't do anything
                ' ignore any error, which may occur if the temp table 
                ' is automatically put in tempdb.
            End Try

            ' Example: sFieldName "Item", a count of 1200 and lRecMax 1000 produce "The number of
            ' Items involved in this report is 1200, but only 1000 can be processed. Use search
            ' criteria to limit the number of Items."
            If lCount > lRecMax Then
                sMessage = "The number of " & sFieldName & "s involved in this report is " & lCount & ", "
                sMessage = sMessage & "but only " & lRecMax & " can be processed. "
                sMessage = sMessage & "Use search criteria to limit the number of " & sFieldName & "s."
            End If

            Return sMessage
        End Function

        Private Function fieldDisplayed(ByVal FieldName As String) As Boolean

            ' True only when a field with exactly this name is also marked display='1'. A hidden
            ' field with that name still gives False.
            Dim node As XmlNode = rptFields.SelectSingleNode("field[@name='" & FieldName & "' and @display='1']")
            Return Not IsNothing(node)

        End Function

        Public Function getConditionValueDS(ByVal field As String, Optional ByVal [override] As String = "") As String
            Dim cv As String
            ' The path is relative to rptConditions. It selects the value attribute of the
            ' condition whose dsField matches, under the element for the current report. Example:
            ' reportKey 12 and field Status give r12/condition[@dsField='Status']/@value. A
            ' missing node or a blank value returns override.
            cv = "r" & reportKey & "/condition[@dsField='" & field & "']/@value"
            If Not IsNothing(rptConditions.SelectSingleNode(cv)) Then
                Return OverrideBlank(rptConditions.SelectSingleNode(cv).Value, [override])
            Else
                Return [override]
            End If
        End Function

        ''' <summary>
        ''' Long overload of the same lookup. The extra "" argument is passed to OverrideBlank when
        ''' it converts the text value.
        ''' </summary>
        Public Function getConditionValueDS(ByVal field As String, ByVal [override] As Long) As Long
            Dim cv As String
            cv = "r" & reportKey & "/condition[@dsField='" & field & "']/@value"
            If Not IsNothing(rptConditions.SelectSingleNode(cv)) Then
                Return OverrideBlank(rptConditions.SelectSingleNode(cv).Value, [override], "")
            Else
                Return [override]
            End If
        End Function

        ''' <summary>
        ''' Same dsField lookup with a Double default. It passes 2 as an additional OverrideBlank
        ''' argument, as getConditionValueDouble does, and returns the result as Long.
        ''' </summary>
        Public Function getConditionValueDS(ByVal field As String, ByVal [override] As Double) As Long
            Dim cv As String
            cv = "r" & reportKey & "/condition[@dsField='" & field & "']/@value"
            If Not IsNothing(rptConditions.SelectSingleNode(cv)) Then
                Return OverrideBlank(rptConditions.SelectSingleNode(cv).Value, [override], "", 2)
            Else
                Return [override]
            End If
        End Function


        Public Function getConditionValueString(ByVal ControlName As String, Optional ByVal [Override] As String = "") As String
            Dim cv As String
            ' Matches a condition by its control attribute instead of dsField, under the same r
            ' plus reportKey element. Missing or blank values return Override.
            cv = "r" & reportKey & "/condition[@control='" & ControlName & "']/@value"
            If Not IsNothing(rptConditions.SelectSingleNode(cv)) Then
                Return OverrideBlank(rptConditions.SelectSingleNode(cv).Value, [Override])
            Else
                Return [Override]
            End If
        End Function
        ''' <summary>
        ''' Numeric form of getConditionValueString. It defaults to 0 when the control has no saved
        ''' value.
        ''' </summary>
        Public Function getConditionValueLong(ByVal ControlName As String, Optional ByVal [Override] As Long = 0) As Long
            Dim cv As String
            cv = "r" & reportKey & "/condition[@control='" & ControlName & "']/@value"
            If Not IsNothing(rptConditions.SelectSingleNode(cv)) Then
                Return OverrideBlank(rptConditions.SelectSingleNode(cv).Value, [Override], "")
            Else
                Return [Override]
            End If
        End Function
        ''' <summary>
        ''' Double form of the control lookup, defaulting to 0. The extra 2 is passed through to
        ''' OverrideBlank.
        ''' </summary>
        Public Function getConditionValueDouble(ByVal ControlName As String, Optional ByVal [Override] As Double = 0) As Double
            Dim cv As String

            cv = "r" & reportKey & "/condition[@control='" & ControlName & "']/@value"
            If Not IsNothing(rptConditions.SelectSingleNode(cv)) Then
                Return OverrideBlank(rptConditions.SelectSingleNode(cv).Value, [Override], "", 2)
            Else
                Return [Override]
            End If
        End Function

        ''' <summary>
        ''' Appends one column definition per calculated field and then per calculated group, each
        ''' with a leading comma. The sql must therefore already hold at least one column. The type
        ''' map is: date becomes datetime, number or numeric becomes decimal(24,4), and anything
        ''' else becomes varchar(max). Example: a calculated numeric field Margin appends ",[Margin]
        ''' decimal(24,4) null". Columns are nullable because they are filled in later.
        ''' </summary>
        Public Sub addTempTableCalcFields(ByRef sql As Text.StringBuilder)

            Dim dataType As String
            Dim node As XmlNode
            For Each node In rptFields.SelectNodes("field")
                Dim dt As String = XMLGetAttrValue(node, "dataType")
                Select Case dt
                    Case "date"
                        dataType = "datetime"
                    Case "number", "numeric"
                        dataType = "decimal(24,4)"
                    Case Else
                        dataType = "varchar(max)"
                End Select
                ' The type is worked out for every field, but only fields marked calculated="1"
                ' produce a column.
                If OverrideBlank(XMLGetAttrValue(node, "calculated"), "0") = "1" Then
                    sql.Append(",[" & XMLGetAttrValue(node, "name") & "] " & dataType & " null")
                End If
            Next

            For Each node In rptGroups.SelectNodes("group")
                If OverrideBlank(XMLGetAttrValue(node, "calculated"), "0") = "1" Then
                    Select Case XMLGetAttrValue(node, "dataType")
                        Case "date"
                            dataType = "datetime"
                        Case "number", "numeric"
                            dataType = "decimal(24,4)"
                        Case Else
                            dataType = "varchar(max)"
                    End Select
                    sql.Append(",[" & XMLGetAttrValue(node, "name") & "] " & dataType & " null")
                End If
            Next
        End Sub

        ''' <summary>
        ''' Only names present in CF_Entities get a column. Fields are added when their entry is 0
        ''' and groups when their entry is 1, with the same type map as addTempTableCalcFields.
        ''' Example: a date field Start with entry 0 appends ",[Start] datetime null".
        ''' </summary>
        Public Sub addTempTableCustomFields(ByRef sql As Text.StringBuilder)

            'CF_Entities Tells us wether a field is Dynamix or Custom (built-in)
            ' key is the field name, value 0 = Dynamix 1 = built-in, 
            ' adds custom fields to support this fact.

            Dim dataType, fieldKey As String
            Dim node As XmlNode
            For Each node In rptFields.SelectNodes("field")
                fieldKey = XMLGetAttrValue(node, "name")
                If Me.CF_Entities.ContainsKey(fieldKey) Then
                    If Me.CF_Entities(fieldKey) = 0 Then
                        Select Case XMLGetAttrValue(node, "dataType")
                            Case "date"
                                dataType = "datetime"
                            Case "number", "numeric"
                                dataType = "decimal(24,4)"
                            Case Else
                                dataType = "varchar(max)"
                        End Select
                        sql.Append(",[" & fieldKey & "] " & dataType & " null")
                    End If
                End If
            Next

            For Each node In rptGroups.SelectNodes("group")
                fieldKey = XMLGetAttrValue(node, "name")
                If Me.CF_Entities.ContainsKey(fieldKey) Then
                    If Me.CF_Entities(fieldKey) = 1 Then
                        Select Case XMLGetAttrValue(node, "dataType")
                            Case "date"
                                dataType = "datetime"
                            Case "number", "numeric"
                                dataType = "decimal(24,4)"
                            Case Else
                                dataType = "varchar(max)"
                        End Select
                        sql.Append(",[" & fieldKey & "] " & dataType & " null")
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' dbFields stores each name as both key and value, so the ContainsValue check also
        ''' prevents duplicate keys. Non-calculated fields are registered first, in field order.
        ''' </summary>
        Public Sub getDBFields()
            'Retrieves the database fields and puts them into a hash so that we can create a union
            'of them for the report
            Dim dbField As String = ""
            Dim alias1 As String = ""
            'Compute all the calced fields, 
            'if any one calced field depends on the other calced field, it is OK
            Dim moreCalcFields As Boolean
            Dim str As String
            Dim xIndex As Integer, yIndex As Integer
            For Each child As XmlNode In rptFields.SelectNodes("field")
                If OverrideBlank(XMLGetAttrValue(child, "calculated"), "0") = "0" Then
                    dbField = XMLGetAttrValue(child, "name")
                    If dbFields.ContainsValue(dbField) = False Then dbFields.Add(dbField, dbField)
                End If
            Next

            For Each child As XmlNode In rptFields.SelectNodes("field")
                ' Each calculated field's description holds an expression with bracketed aliases.
                ' These are scanned left to right, and each alias is mapped through rptCalcTrans
                ' to a database name. When no mapping exists, the alias itself is registered.
                ' Example: "[Qty]*[Price]" with Qty mapped to ItemQty and Price unmapped registers
                ' ItemQty and Price.
                If OverrideBlank(XMLGetAttrValue(child, "calculated"), "0") = "1" Then
                    'computing a calcedfield
                    Try
                        'str is the calced string for the field in the report
                        str = OverrideBlank(XMLGetNodeValue(child, "description", Nothing))
                        moreCalcFields = True
                        yIndex = 0
                        'search for any tsField
                        While moreCalcFields
                            'first retrieve the alias name for the ts field
                            xIndex = str.IndexOf("[", yIndex)
                            ' The next search for [ starts at the previous ], so each bracket pair
                            ' is read once. The loop ends when no [ is left or a [ has no closing
                            ' ].
                            If xIndex >= 0 Then
                                yIndex = str.IndexOf("]", xIndex)
                                If yIndex >= 0 Then
                                    alias1 = str.Substring(xIndex + 1, yIndex - xIndex - 1)
                                    'now retrieve the db Name of this field
                                    dbField = CType(rptCalcTrans(alias1), String)
                                    If Len(dbField) > 0 Then
                                        'sometimes we have calced fields that do not need to map to db field
                                        If dbFields.ContainsValue(dbField) = False Then dbFields.Add(dbField, dbField)
                                    Else
                                        If dbFields.ContainsValue(alias1) = False Then dbFields.Add(alias1, alias1)
                                    End If
                                Else
                                    moreCalcFields = False
                                End If
                            Else
                                moreCalcFields = False
                            End If
                        End While
                    Catch ex As System.Exception
                        'ignore any error, so the next calced field can be computed
                    End Try
                End If
            Next
        End Sub
        ''' <summary>
        ''' Loads the user's stored conditions for this entity, updates the node for reportID, and
        ''' saves the whole document back. The reportID node is appended when missing. rptConditions
        ''' must already hold the section for this key, because its InnerXml is read without a
        ''' check. reportKey defaults to 0, which gives sections S0 or r0. Entity values not listed
        ''' below save the document unchanged.
        ''' </summary>
        Private Sub saveConditions(ByVal entity As String, ByVal reportID As String, Optional ByVal reportKey As Long = 0)
            Dim xmlConditionDoc As XmlDocument = s.LoadEntity(entity, userKey)
            Dim n, ln, sn As XmlNode
            Select Case entity
                Case kListings, kCustomReports
                    ' Listings and custom reports record the key in LastRun and keep one S plus
                    ' key section per key. Example: reportKey 7 stores section S7 beside any other
                    ' saved keys.
                    n = xmlConditionDoc.DocumentElement.SelectSingleNode(reportID)
                    If IsNothing(n) Then n = XMLAppendChild(xmlConditionDoc, xmlConditionDoc.DocumentElement(), reportID, "", False)
                    XMLSetAttrValue(xmlConditionDoc, n, "LastRun", reportKey.ToString)

                    ln = n.SelectSingleNode("S" & reportKey.ToString)
                    sn = rptConditions.SelectSingleNode("S" & reportKey.ToString)
                    If IsNothing(ln) Then
                        ln = XMLAppendChildXML(xmlConditionDoc, n, "S" & reportKey.ToString, sn.InnerXml, True)
                    Else
                        XMLSetNodeXML(xmlConditionDoc, n, "S" & reportKey.ToString, sn.InnerXml)
                    End If
                Case kDynamicReports
                    ' Dynamic reports follow the same pattern but use r plus key sections, the
                    ' same prefix the getConditionValue lookups read from.
                    n = xmlConditionDoc.DocumentElement.SelectSingleNode(reportID)
                    If IsNothing(n) Then n = XMLAppendChild(xmlConditionDoc, xmlConditionDoc.DocumentElement(), reportID, "", False)
                    XMLSetAttrValue(xmlConditionDoc, n, "LastRun", reportKey.ToString)

                    ln = n.SelectSingleNode("r" & reportKey.ToString)
                    sn = rptConditions.SelectSingleNode("r" & reportKey.ToString)

                    If IsNothing(ln) Then
                        ln = XMLAppendChildXML(xmlConditionDoc, n, "r" & reportKey.ToString, sn.InnerXml, True)
                    Else
                        XMLSetNodeXML(xmlConditionDoc, n, "r" & reportKey.ToString, sn.InnerXml)
                    End If
                Case kStandardReports
                    ' Standard reports keep no per-key sections or LastRun. The whole contents of
                    ' rptConditions replace the report node's contents.
                    n = xmlConditionDoc.DocumentElement.SelectSingleNode(reportID)
                    If IsNothing(n) Then n = XMLAppendChild(xmlConditionDoc, xmlConditionDoc.DocumentElement(), reportID, "", False)
                    xmlConditionDoc.DocumentElement.SelectSingleNode(reportID).InnerXml = rptConditions.InnerXml
            End Select
            s.SaveEntity(entity, userKey, xmlConditionDoc)
        End Sub

        ''' <summary>
        ''' Builds the <see cref="DDActiveReports">rpt</see> object with the nessesary options.
        ''' </summary>
        Protected Overridable Sub createRptDef()

            ' The sections are set up in order: grouping, page header, detail, then footer. After
            ' each step, errorsExist ends the build early. A grouping failure skips everything
            ' through the Else, and later failures jump to the exit label.
            convertUTCTimes()

            Call setupRptGrouping()
            If errorsExist Then
                'error already logged and alerted, so move on
            Else

                Call setupRptPageHeader()
                If errorsExist Then
                    'error already logged and alerted, so move on
                    GoTo Exit_CreateRptDef
                End If

                Call setupRptDetailSection()
                If errorsExist Then
                    'error already logged and alerted, so move on
                    GoTo Exit_CreateRptDef
                End If

                Call setupRptFooter()
                If errorsExist Then
                    'error already logged and alerted, so move on
                    GoTo Exit_CreateRptDef
                End If

                ' An exportType of 4 is treated as Excel output in both places below.
                If exportType = 4 Then
                    'add current date format in exec info section at the end of the report (look for Date label with no value field)
                    Call setupExcelDatePrinted()
                End If

                'show search conditions
                If OverrideNull(rptAdvancedOptions("showConditions"), 0L) = 1 Then
                    rpt.conditions = condDisplay.ToString()
                End If

                Dim isExcel As Boolean
                ' Any exception from setting exportTypeExcel is swallowed so the build still
                ' finishes.
                Try
                    If exportType = 4 Then isExcel = True Else isExcel = False
                    rpt.exportTypeExcel = isExcel
                Catch ex As Exception

                End Try
                ' A record-count label is added to the page footer, using the report font and the
                ' footer font size. It sits at the left edge, 1.5 wide, slightly below the footer
                ' top.
                Dim lbl As DataDynamics.ActiveReports.Label
                lbl = New DataDynamics.ActiveReports.Label()
                rpt.addControlStyle(lbl, "font-family", reportFont)

                rpt.addControlStyle(lbl, "font-size", reportPageFooterFontSize.ToString & "pt")

                With lbl
                    .Alignment = DataDynamics.ActiveReports.TextAlignment.Left
                    .Text = "Records: " & reportCount.ToString
                    .Left = 0
                    .Width = 1.5
                    .Top = 0.03
                    .ForeColor = Drawing.Color.Black

                End With
                rpt.PageFooter1.Controls.Add(lbl)

                ' Binds the shared dt table, so whatever last filled dt becomes the report data
                ' source.
                rpt.DataSource = dt
                'make sure the printer is set to printing
                rpt.Document.Printer.PrinterName = ""

            End If
' Target of the early exits, which skip the footer label and data binding.
Exit_CreateRptDef:

        End Sub


#End Region

    End Class
End Namespace
