' Turns an XML report definition and its data into report output and supporting settings. It
' writes DataView rows as quoted CSV text and turns field and group attributes into sort entries,
' temp-table column definitions and the list of database fields to fetch. It also reads saved
' condition values, stores the last-run conditions per user, and lays out the section report. The
' methods share class state set up elsewhere: rptFields, rptGroups, rptConditions, reportKey,
' sorts, dbFields, data, d and dt must be filled before these methods read them. Both output paths
' call convertUTCTimes before reading any values.
Imports System.IO
Imports GALTEVIO.Framework

Namespace Reports.Framework
Partial Public Class Services
    Inherits RemoteObjectHandler

#Region "Class Level Variables"

#End Region
#Region "Create StringBuilder For CSV File Export"
    ''' <summary>
    ''' Writes a header row of group headings followed by displayed field headings, then one line
    ''' per DataView row holding optional hidden columns, then group values, then displayed field
    ''' values. Each cell is wrapped in double quotes: a leading quote, "," between cells, and a
    ''' closing quote after the last cell. For example, two groups and three displayed fields give
    ''' tlength 5, so the header reads "G1","G2","F1","F2","F3" followed by CRLF. The culture
    ''' argument is used only for date cells.
    ''' </summary>
    Private Function CSVRunReport(ByVal dv As DataView, ByVal culture As Integer) As Text.StringBuilder
        Dim sb As New Text.StringBuilder
        convertUTCTimes()
        ' This counts the header columns, and only decides whether the header opens a quote.
        Dim fieldCount As Integer = rptFields.SelectNodes("field[@display='1']").Count + rptGroups.SelectNodes("group").Count
        If fieldCount > 0 Then sb.Append("""")
        Dim counter As Integer = 1
        Dim tlength As Integer = rptFields.SelectNodes("field[@display='1']").Count + rptGroups.SelectNodes("group").Count
        For Each f As Xml.XmlNode In rptGroups.SelectNodes("group")
            sb.Append(XMLGetAttrValue(f, "columnHeading"))
            ' counter carries on from the group loop into the field loop, so only the heading
            ' whose position equals tlength gets the closing quote instead of a separator.
            If counter < tlength Then
                sb.Append(""",""")
            Else
                sb.Append("""")
            End If
            counter += 1
        Next f
        For Each fld As Xml.XmlNode In rptFields.SelectNodes("field[@display='1']")
            sb.Append(XMLGetAttrValue(fld, "displayHeading"))
            If counter < tlength Then
                sb.Append(""",""")
            Else
                sb.Append("""")
            End If
            counter += 1
        Next fld
        sb.Append(vbCrLf)
        ' From here on, tlength also counts the hidden columns that each row writes before its
        ' groups, so the last-cell test for data rows uses the longer row; the header row keeps
        ' its shorter count.
        If OverrideBlank(parms("includeHiddenFieldsInCSV"), False, "") Then tlength = tlength + rptHideFields.Length
        Dim fieldFormatString As String
        For Each r As DataRowView In dv
            ' counter restarts for each row, so the separator test counts only that row's cells;
            ' when tlength is zero, a row is just CRLF.
            counter = 1
            If tlength > 0 Then sb.Append("""")
            Dim tcell As String
            If OverrideBlank(parms("includeHiddenFieldsInCSV"), False, "") Then
                ' Hidden columns are read by column name from rptHideFields, and null becomes text
                ' through OverrideNull; embedded quotes are doubled so the value stays one CSV
                ' cell, e.g. 12"pipe is written as 12""pipe.
                For i = 0 To rptHideFields.Length - 1
                    tcell = OverrideNull(r.Item(rptHideFields(i)))
                    tcell = tcell.Replace("""", """""")
                    sb.Append(tcell)
                    If counter < tlength Then
                        sb.Append(""",""")
                    Else
                        sb.Append("""")
                    End If
                    counter += 1
                Next i
            End If
            For Each f As Xml.XmlNode In rptGroups.SelectNodes("group")
                ' Group values have any quote doubled, like the other cells.
                sb.Append(Convert.ToString(r.Item(XMLGetAttrValue(f, "name"))).Replace("""", """"""))
                If counter < tlength Then
                    sb.Append(""",""")
                Else
                    sb.Append("""")
                End If
                counter += 1
            Next f

            For Each fld As Xml.XmlNode In rptFields.SelectNodes("field[@display='1']")
                ' Date cells are formatted for the culture from the field's formatstring:
                ' LocalTime or ShortTime give a time, LocalDateTime or ShortDateTime give a date
                ' and time, and any other string gives a date only. These cells go through the
                ' formatters rather than through the quote doubling.
                If XMLGetAttrValue(fld, "dataType") = "date" Then    'anything of type Date should be converted to what is expected on the report(for Reports2 decends from Xls1)
                    fieldFormatString = XMLGetAttrValue(fld, "formatstring")
                    Select Case fieldFormatString
                        Case "LocalTime", "ShortTime" : sb.Append(FormatTime(r.Item(XMLGetAttrValue(fld, "name")), culture))
                        Case "LocalDateTime", "ShortDateTime" : sb.Append(FormatDateTime(r.Item(XMLGetAttrValue(fld, "name")), culture))
                        Case Else : sb.Append(FormatDate(r.Item(XMLGetAttrValue(fld, "name")), culture, DateFormatEnum.DateOnly))
                    End Select
                Else
                    tcell = OverrideNull(r.Item(XMLGetAttrValue(fld, "name")))
                    tcell = tcell.Replace("""", """""")
                    sb.Append(tcell)
                End If
                ' The same separator rule as the header: "," after every cell except the one at
                ' position tlength, which gets only the closing quote.
                If counter < tlength Then
                    sb.Append(""",""")
                Else
                    sb.Append("""")
                End If
                counter += 1
            Next fld
            sb.Append(vbCrLf)
        Next r
        Return sb
    End Function
#End Region
#Region "Add Sort To Sort SortedList From XML Node"
    ''' <summary>
    ''' Add Sort To Sort SortedList From XML Node
    ''' </summary>
    Private Sub addSort(ByVal [field] As Xml.XmlNode, ByVal fieldName As String)
        Dim sortOrderAdvanced As String = "" 'for advanced sort orders(i.e. per state)
        ' A missing or blank sortOrder counts as "0", and the field is then left unsorted.
        ' sortOrder becomes the Int16 key in sorts, so entries are ordered by that number, and a
        ' later field with the same number is ignored. A missing direction means ascending, and
        ' any value other than "1" means descending. For example, sortOrder 2 on Amount stores key
        ' 2 with the text "Amount asc |Amount". Convert.ToInt16 raises an exception for text that
        ' is not a whole number within the Int16 range.
        Dim sortOrder As String = OverrideBlank(XMLGetAttrValue([field], "sortOrder"), "0")
        If sortOrder = "0" Then Exit Sub
        Dim sortDirection As String = OverrideBlank(XMLGetAttrValue([field], "sortDirection"), "1")
        If Not sorts.Contains(Convert.ToInt16(sortOrder)) Then
            If sortDirection = "1" Then
                sorts.Add(Convert.ToInt16(sortOrder), fieldName & " asc |" & fieldName)
            Else
                sorts.Add(Convert.ToInt16(sortOrder), fieldName & " desc |" & fieldName)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Uses the same key, default and duplicate rules as addSort, but stores only the clause, e.g.
    ''' "Amount desc ", with no pipe and no trailing field name.
    ''' </summary>
    Private Sub addDynamicSort(ByVal [field] As Xml.XmlNode, ByVal fieldName As String)
        Dim sortOrderAdvanced As String = "" 'for advanced sort orders(i.e. per state)
        Dim sortOrder As String = OverrideBlank(XMLGetAttrValue([field], "sortOrder"), "0")
        If sortOrder = "0" Then Exit Sub
        Dim sortDirection As String = OverrideBlank(XMLGetAttrValue([field], "sortDirection"), "1")
        If Not sorts.Contains(Convert.ToInt16(sortOrder)) Then
            If sortDirection = "1" Then
                sorts.Add(Convert.ToInt16(sortOrder), fieldName & " asc ")
            Else
                sorts.Add(Convert.ToInt16(sortOrder), fieldName & " desc ")
            End If
        End If
    End Sub
#End Region
#Region "Get Report Security Filter"
    ''' <summary>
    ''' Parameters are cleared first so none are left from an earlier call on d. The result is
    ''' stored under "tRptSecurityGroup" in data. When the procedure returns no rows, an empty
    ''' DataTable is stored instead, so later lookups of that key still find a table.
    ''' </summary>
    Private Sub getRptSecurityGroups(ByRef reportKey As Long)
        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", companyKey, 0, 0)
        d.AddParameter("@ReportKey", reportKey, 0, 0)
        dt = d.ExecuteDataTable("sptReportGetGroupByKey")
        If d.Populated Then
            data.Add("tRptSecurityGroup", dt)
        Else
            data.Add("tRptSecurityGroup", New DataTable)
        End If
    End Sub
#End Region

    Public Function tooManyRecordsMsg(ByVal sFieldName As String, ByVal sTempTable As String, ByVal lRecMax As Long) As String

        Dim lRecCount As Long = 0
        Dim sMsg As String = ""

        ' InStr looks for # at any position, so a name that already contains # is left unchanged;
        ' otherwise Orders becomes #Orders, a SQL Server local temp table name.
        If InStr(sTempTable, "#") = 0 Then sTempTable = "#" & sTempTable

        Try
            d.RemoveParameters(False)
            ' Any ] in the name is doubled so the bracketed identifier stays closed. If the count
            ' fails, lRecCount stays at 0 and no message is produced.
            lRecCount = d.ExecScalar(CommandType.Text, "SELECT COUNT(*) FROM [" & sTempTable.Replace("]", "]]") & "]")
        Catch ex As Exception
            'just get out.
        End Try

        ' An empty string means the count is within the limit. For example, sFieldName Client with
        ' 1200 rows and lRecMax 1000 gives "The number of Clients involved in this report is 1200,
        ' but only 1000 can be processed. Use search criteria to limit the number of Clients."
        If lRecCount > lRecMax Then
            sMsg = "The number of " & sFieldName & "s involved in this report is " & lRecCount & ", "
            sMsg = sMsg & "but only " & lRecMax & " can be processed. "
            sMsg = sMsg & "Use search criteria to limit the number of " & sFieldName & "s."
        End If

        Return sMsg

    End Function


    ''' <summary>
    ''' True only when a field node has both this name and display='1'; a field that exists but is
    ''' not displayed gives False.
    ''' </summary>
    Private Function fieldDisplayed(ByVal FieldName As String) As Boolean
        Dim Field As Xml.XmlNode = rptFields.SelectSingleNode("field[@name='" & FieldName & "'][@display='1']")
        Return Not IsNothing(Field)
    End Function

#Region "Get Conditions"
    ''' <summary>
    ''' Gets the condition value for the passed Field and report.
    ''' </summary>
    ''' <returns>String</returns>
    Function getConditionValueDS(ByVal field As String, Optional ByVal override As String = "") As String
        ' The value is read from the current report's node, e.g. reportKey 42 and field State give
        ' r42/condition[@dsField='State']/@value. When there is no such attribute, override is
        ' returned without calling OverrideBlank.
        Dim xpath As String = "r" & reportKey & "/condition[@dsField='" & field & "']/@value"
        If Not IsNothing(rptConditions.SelectSingleNode(xpath)) Then
            Return OverrideBlank(rptConditions.SelectSingleNode(xpath).Value, override)
        Else
            Return override
        End If
    End Function
    ''' <summary>
    ''' Gets the condition values for the passed Field and report.
    ''' </summary>
    ''' <returns>Long</returns>
    Function getConditionValueDS(ByVal field As String, ByVal override As Long) As Long
        Dim xpath As String = "r" & reportKey & "/condition[@dsField='" & field & "']/@value"
        If Not IsNothing(rptConditions.SelectSingleNode(xpath)) Then
            ' Same lookup as the string overload, but the value and fallback are passed to the
            ' Long form of OverrideBlank.
            Return OverrideBlank(rptConditions.SelectSingleNode(xpath).Value, override, "")
        Else
            Return override
        End If
    End Function
    ''' <summary>
    ''' Gets the condition values for the passed Field and report.
    ''' </summary>
    ''' <returns>Long</returns>
    Function getConditionValueDS(ByVal field As String, ByVal override As Double) As Long
        ' Passes 2 to OverrideBlank for the Double fallback, but the declared return type is Long,
        ' so VB converts the result to a whole number on return.
        Dim xpath As String = "r" & reportKey & "/condition[@dsField='" & field & "']/@value"
        If Not IsNothing(rptConditions.SelectSingleNode(xpath)) Then
            Return OverrideBlank(rptConditions.SelectSingleNode(xpath).Value, override, "", 2)
        Else
            Return override
        End If
    End Function
    Function getConditionValueString(ByVal ControlName As String, Optional ByVal Override As String = "") As String
        ' The three getConditionValue overloads below match conditions on the control attribute
        ' rather than dsField, under the same rNNN report node.
        Dim sXPath As String = "r" & reportKey & "/condition[@control='" & ControlName & "']/@value"
        If Not IsNothing(rptConditions.SelectSingleNode(sXPath)) Then
            Return OverrideBlank(rptConditions.SelectSingleNode(sXPath).Value, Override)
        Else
            Return Override
        End If
    End Function
    Function getConditionValueLong(ByVal ControlName As String, Optional ByVal Override As Long = Nothing) As Long
        Dim sXPath As String = "r" & reportKey & "/condition[@control='" & ControlName & "']/@value"
        If Not IsNothing(rptConditions.SelectSingleNode(sXPath)) Then
            Return OverrideBlank(rptConditions.SelectSingleNode(sXPath).Value, Override, "")
        Else
            Return Override
        End If
    End Function
    Function getConditionValueDouble(ByVal ControlName As String, Optional ByVal Override As Double = Nothing) As Double
        Dim sXPath As String = "r" & reportKey & "/condition[@control='" & ControlName & "']/@value"
        If Not IsNothing(rptConditions.SelectSingleNode(sXPath)) Then
            Return OverrideBlank(rptConditions.SelectSingleNode(sXPath).Value, Override, "", 2)
        Else
            Return Override
        End If
    End Function
#End Region
#Region "Calculated Fields Changes"
    'fields with calculated = 1 need to be inserted into the temp table
    Public Sub addTempTableCalcFields(ByRef sql As Text.StringBuilder)
        ' Each column is appended with a leading comma, so the caller's SQL must already end in a
        ' column definition. dataType maps date to datetime, number or numeric to decimal(24,4),
        ' and anything else to varchar(max); e.g. a calculated numeric field Total adds ,[Total]
        ' decimal(24,4) null.
        Dim dbtype As String
        'look in the fields
        For Each fld As Xml.XmlNode In rptFields.SelectNodes("field")
            Select Case XMLGetAttrValue(fld, "dataType")
                Case "date" : dbtype = "datetime"
                Case "number", "numeric" : dbtype = "decimal(24,4)"
                Case Else : dbtype = "varchar(max)"
            End Select
            If OverrideBlank(XMLGetAttrValue(fld, "calculated"), "0") = "1" Then sql.Append(",[" & XMLGetAttrValue(fld, "name") & "] " & dbtype & " null")
        Next fld
        'look in the groups
        For Each fld As Xml.XmlNode In rptGroups.SelectNodes("group")
            ' For groups, the calculated flag is checked before the type is mapped; the field loop
            ' above maps the type for every field and appends only the calculated ones.
            If OverrideBlank(XMLGetAttrValue(fld, "calculated"), "0") = "1" Then
                Select Case XMLGetAttrValue(fld, "dataType")
                    Case "date" : dbtype = "datetime"
                    Case "number", "numeric" : dbtype = "decimal(24,4)"
                    Case Else : dbtype = "varchar(max)"
                End Select
                sql.Append(",[" & XMLGetAttrValue(fld, "name") & "] " & dbtype & " null")
            End If
        Next fld
    End Sub
    'fields in CF_Entities are added to temp table
    Public Sub addTempTableCustomFields(ByRef sql As Text.StringBuilder)
        Dim dbtype As String
        Dim xmlFieldname As String

        For Each fld As Xml.XmlNode In rptFields.SelectNodes("field")
            xmlFieldname = XMLGetAttrValue(fld, "name")
            ' Only names found in CF_Entities are added. A value of 0 admits a name from the field
            ' list and 1 admits a name from the group list, so each name is added from at most one
            ' of the two lists.
            If CF_Entities.ContainsKey(xmlFieldname) Then
                If CF_Entities(xmlFieldname) = 0 Then
                    Select Case XMLGetAttrValue(fld, "dataType")
                        Case "date" : dbtype = "datetime"
                        Case "number", "numeric" : dbtype = "decimal(24,4)"
                        Case Else : dbtype = "varchar(max)"
                    End Select
                    sql.Append(",[" & xmlFieldname & "] " & dbtype & " null")
                End If
            End If
        Next fld
        'look in the groups
        For Each fld As Xml.XmlNode In rptGroups.SelectNodes("group")
            xmlFieldname = XMLGetAttrValue(fld, "name")
            If CF_Entities.ContainsKey(xmlFieldname) Then
                If CF_Entities(xmlFieldname) = 1 Then
                    Select Case XMLGetAttrValue(fld, "dataType")
                        Case "date" : dbtype = "datetime"
                        Case "number", "numeric" : dbtype = "decimal(24,4)"
                        Case Else : dbtype = "varchar(max)"
                    End Select
                    sql.Append(",[" & xmlFieldname & "] " & dbtype & " null")
                End If
            End If
        Next fld
    End Sub

    Public Sub getDBFields()
        Dim start As Integer
        Dim ends As Integer
        Dim tfield As String
        Dim dbfield As String = ""
        Dim description As String
        Dim haveMoreFields As Boolean

        ' The first pass adds every non-calculated field name, using the name as both key and
        ' value. The ContainsValue check stops a name from being added twice.
        For Each fld As Xml.XmlNode In rptFields.SelectNodes("field")            'add all the non-calculated fields to the DB fields returned
            If OverrideBlank(XMLGetAttrValue(fld, "calculated"), "0") = "0" Then
                dbfield = XMLGetAttrValue(fld, "name")
                If Not dbFields.ContainsValue(dbfield) Then dbFields.Add(dbfield, dbfield)
            End If
        Next fld

        ' The second pass reads a calculated field's description and collects each [token] in it,
        ' e.g. "[Qty] * [Price]" yields Qty and Price. Any exception stops only that field's
        ' remaining tokens, and the loop moves on to the next field.
        For Each fld As Xml.XmlNode In rptFields.SelectNodes("field")    'process the calculated fields
            If OverrideBlank(XMLGetAttrValue(fld, "calculated"), "0") = "1" Then
                Try
                    description = OverrideBlank(XMLGetNodeValue(fld, "description", Nothing))
                    haveMoreFields = True
                    ends = 0
                    Do While haveMoreFields
                        ' The next search for "[" starts at the previous "]", so tokens are read
                        ' left to right. The scan ends when no "[" remains or when a "[" has no
                        ' closing "]".
                        start = description.IndexOf("[", ends)
                        If start >= 0 Then
                            ends = description.IndexOf("]", start)
                            If ends >= 0 Then
                                tfield = description.Substring(start + 1, ends - start - 1)
                                ' A token is translated through rptCalcTrans. When the translation
                                ' is empty, the raw token text is added as the field name instead.
                                dbfield = CStr(rptCalcTrans(tfield))
                                If Len(dbfield) > 0 Then
                                    'grab the field
                                    If Not dbFields.ContainsValue(dbfield) Then dbFields.Add(dbfield, dbfield)
                                Else
                                    'may be a html escape
                                    If Not dbFields.ContainsValue(tfield) Then dbFields.Add(tfield, tfield)
                                End If
                            Else
                                haveMoreFields = False
                            End If
                        Else
                            haveMoreFields = False
                        End If
                    Loop
                Catch ex As Exception
                    'swallow the exception.. something screwy with the description
                End Try
            End If
        Next fld

    End Sub
#End Region
#Region "Save Conditions"
    Private Sub saveConditions(ByVal entity As String, ByVal reportID As String, Optional ByVal reportKey As Long = Nothing)
        ' Loads the user's saved XML for the entity and finds or creates the child node named
        ' reportID. Listings and custom reports copy the inner XML of the S<reportKey> condition
        ' node, dynamic reports copy the r<reportKey> node, and both record LastRun. Standard
        ' reports replace the report node's content with all of rptConditions and set no LastRun.
        ' rptConditions must already hold the matching S or r node, because its inner XML is read.
        ' The document is then saved back with SaveEntity.
        Dim trxml As Xml.XmlDocument = s.LoadEntity(entity, userKey)
        Dim repNode, lastrunNode, condNode As Xml.XmlNode

        Select Case entity
            Case Services.kListings, Services.kCustomReports
                repNode = trxml.DocumentElement.SelectSingleNode(reportID)
                If IsNothing(repNode) Then
                    repNode = XMLAppendChild(trxml, trxml.DocumentElement, reportID, "", False)
                End If
                XMLSetAttrValue(trxml, repNode, "LastRun", reportKey.ToString)
                lastrunNode = repNode.SelectSingleNode("S" & reportKey.ToString)
                condNode = rptConditions.SelectSingleNode("S" & reportKey.ToString)
                If IsNothing(lastrunNode) Then
                    ' The S node is created on the first save for this report key and overwritten
                    ' on later saves, so only the latest conditions are kept per key.
                    lastrunNode = XMLAppendChildXML(trxml, repNode, "S" & reportKey.ToString, condNode.InnerXml, True)
                Else
                    XMLSetNodeXML(trxml, repNode, "S" & reportKey.ToString, condNode.InnerXml)
                End If
            Case Services.kDynamicReports
                repNode = trxml.DocumentElement.SelectSingleNode(reportID)
                If IsNothing(repNode) Then
                    repNode = XMLAppendChild(trxml, trxml.DocumentElement, reportID, "", False)
                End If
                XMLSetAttrValue(trxml, repNode, "LastRun", reportKey.ToString)
                lastrunNode = repNode.SelectSingleNode("r" & reportKey.ToString)
                condNode = rptConditions.SelectSingleNode("r" & reportKey.ToString)
                If IsNothing(lastrunNode) Then
                    lastrunNode = XMLAppendChildXML(trxml, repNode, "r" & reportKey.ToString, condNode.InnerXml, True)
                Else
                    XMLSetNodeXML(trxml, repNode, "r" & reportKey.ToString, condNode.InnerXml)
                End If
            Case Services.kStandardReports
                repNode = trxml.DocumentElement.SelectSingleNode(reportID)
                If IsNothing(repNode) Then
                    repNode = XMLAppendChild(trxml, trxml.DocumentElement, reportID, "", False)
                End If
                trxml.DocumentElement.SelectSingleNode(reportID).InnerXml = rptConditions.InnerXml
        End Select
        s.SaveEntity(entity, userKey, trxml)
    End Sub
#End Region
#Region "Create Report Definition"
    ''' <summary>
    ''' Builds the layout in order: grouping, page header, detail, footer. After each step it checks
    ''' errorsExist and stops, leaving the definition unfinished, so later steps can rely on the
    ''' earlier ones having succeeded. Excel exports also get a printed-date setup.
    ''' </summary>
    Protected Overridable Sub createRptDef()
        convertUTCTimes()
        setupRptGrouping()
        Dim isExcel As Boolean
        Dim lbl As GrapeCity.ActiveReports.SectionReportModel.Label
        If MyBase.errorsExist Then Exit Sub
        setupRptPageHeader()
        If MyBase.errorsExist Then Exit Sub
        setupRptDetailSection()
        If MyBase.errorsExist Then Exit Sub
        setupRptFooter()
        If MyBase.errorsExist Then Exit Sub
        If exportType = ReportRunManager.exportType.EXCEL Then
            setupExcelDatePrinted()
        End If
        ' Condition text is shown only when the showConditions advanced option is exactly 1; a
        ' missing value counts as 0.
        If OverrideNull(rptAdvancedOptions("showConditions"), 0L) = 1 Then
            rpt.conditions = condDisplay.ToString
        End If
        ' Any error while setting the Excel flag on rpt is ignored, and the method goes on to
        ' build the footer.
        Try
            If exportType = ReportRunManager.exportType.EXCEL Then
                isExcel = True
            Else
                isExcel = False
            End If
            rpt.exportTypeExcel = isExcel
        Catch ex As Exception
        End Try
        ' The record count label uses the report font at the page footer size and sits at the left
        ' of the page footer.
        lbl = New GrapeCity.ActiveReports.SectionReportModel.Label
        rpt.addControlStyle(lbl, "font-family", reportFont)
        rpt.addControlStyle(lbl, "font-size", reportPageFooterFontSize.ToString & "pt")
        With lbl
            .Alignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Left
            .Text = "Records: " & reportCount.ToString
            .Left = 0
            .Width = 1.5
            .Top = 0.03
            .ForeColor = System.Drawing.Color.Black
        End With
        rpt.PageFooter1.Controls.Add(lbl)
        ' The data source is set last, after all sections and controls have been added.
        rpt.DataSource = dt
        rpt.Document.Printer.PrinterName = ""
    End Sub
#End Region

End Class '<--ReportData Services Class

End Namespace
