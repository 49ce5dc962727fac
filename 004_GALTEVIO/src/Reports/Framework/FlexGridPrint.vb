' Builds a printable or exportable report from a grid description held in parms: column
' definitions, optional header groups, optional totals and the row data. run chooses the path. CSV
' export types go to exportCSV, which uses addHeaders and addData to write quoted text to a
' per-request folder. Other types build an rptTemplate through createReport and hand it to the
' base report to run and export. With multipleSheets, data is an array of sheets: each is rendered
' separately and its pages are appended to one document, or, for CSV, all rows are joined under
' one header line.
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Export.Pdf
Imports com.TheSilentGroup.Fluorine
Imports WJFramework
Imports System.Text


Namespace Reports.Framework
Public Class FlexGridPrint
    Inherits StandardReportBase


    Public Sub New()
    End Sub

    Public Overrides Function run(ByVal request As ASObject) As ASObject
        ' When initReport reports failure, the response as it stands is returned and nothing is
        ' built.
        If Not initReport(request, False, False) Then Return response
        ' reportName defaults to GridPrint. A non-empty description replaces it, with spaces
        ' turned into underscores, so "Open Jobs" becomes "Open_Jobs".
        reportName = "GridPrint"
        If u.OverrideBlank(parms("description")).Length > 0 Then
            reportName = parms("description")
            reportName = reportName.Replace(" ", "_")
        End If

        ' Both CSV variants bypass the report engine entirely and write text directly.
        If parms("exportType") = ReportRunManager.exportType.CSV Or parms("exportType") = ReportRunManager.exportType.CSV_DATA_ONLY Then
            exportCSV()
        Else
            ' Multi-sheet mode: data holds one ASObject per sheet, each carrying its own label and
            ' data array.
            If u.OverrideBlank(parms("multipleSheets"), False, "") Then
                Dim label As String
                Dim data As Array
                ' The base label is captured once, so each sheet's subtitle is the base label plus
                ' that sheet's label. Without this, earlier sheet labels would pile up.
                label = parms("label")
                rpt = New ActiveReportBase
                data = parms("data")
                Dim x As ASObject
                Dim rt As rptTemplate
                For Each x In data
                    If x IsNot Nothing Then
                        ' This must be set before createReport, which reads parms("label") as the
                        ' subtitle.
                        parms("label") = label & " " & u.OverrideBlank(x("label"))
                        rt = createReport(x("data"))
                        ' Each sheet runs on its own template, then its rendered pages are moved
                        ' into the combined rpt document. Null sheet entries are skipped.
                        runOnly(rt)
                        rpt.Document.Pages.AddRange(rt.Document.Pages)
                    End If
                Next
                ' The combined document is exported only when no sheet recorded an error.
                ' exportOnly is used because each sheet has already been run.
                If Not errorsExist Then exportOnly()
            Else
                ' Single-sheet mode: data is the row array itself, and the template becomes rpt
                ' directly.
                rpt = createReport(parms("data"))
                If Not errorsExist Then runReport()
            End If
        End If

        Return setResponse()
    End Function

    '***************************************************************************
    '****************   Assign Values to Report   ******************************
    '***************************************************************************
    '
    Private Function createReport(ByVal gridData As Array) As rptTemplate
        ' Builds one report template from the column layout in parms and the given rows. Group
        ' captions, column headers and detail boxes are placed left to right at a running offset
        ' colStart. Optional totals go into the report footer, and each row goes into a fresh
        ' DataView that becomes the data source. With no columns, an empty template is returned.
        Dim t As New rptTemplate
        ' dv is replaced on every call, so in multi-sheet mode each sheet binds its own table.
        dv = New DataView
        dv.Table = New DataTable("RptData")
        Dim b As Boolean
        Dim reportSubTitle As String = u.OverrideBlank(parms("label"))
        Dim reportTitle As String = u.OverrideBlank(parms("description"))

        If parms("exportType") = ReportRunManager.exportType.EXCEL Then t.exportTypeExcel = True

        Dim A As Long, ctr As Long

        Dim columns As Array = parms("columns")
        Dim headerGroups As Array = parms("headerGroups")
        Dim col As Object
        Dim dataField As String
        Dim dataType As String
        Dim width As Double
        Dim headerText As String
        Dim alignment As String
        Dim num As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Dim txt As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Dim tot As Object
        ' Data types found in this comma list by substring search are treated as numbers. They get
        ' Decimal table columns, n or n0 formatting and numeric totals.
        Dim xtraFields As String = "numeric,money,integer,currency,percent,number"
        Dim tmpTable As ASObject
        Dim hcount As Integer
        Dim colStart As Double
        Dim headerTop As Double
        ' Header groups put a caption row above runs of adjacent columns.
        Dim headerExists As Boolean = (headerGroups.Length > 0)
        Dim headerRowCount As Integer
        ' The company logo is looked up only for a positive glCompanyKey. It stays unset when no
        ' row comes back or the ReportLogo column is null.
        If u.OverrideBlank(parms("glCompanyKey"), 0, "") > 0 Then
            Dim sql As String = "Select ReportLogo"
            sql &= " from tGLCompany (NOLOCK) "
            sql &= " where CompanyKey = " & companyKey
            Dim glCompanyKey As Long = u.OverrideBlank(parms("glCompanyKey"), 0, "")
            sql &= " and  GLCompanyKey = " & glCompanyKey.ToString(Globalization.CultureInfo.InvariantCulture)
            d.RemoveParameters(False)
            Dim dr As System.Data.DataRow = d.ExecuteDataRow(CommandType.Text, sql)
            If d.Populated AndAlso Not dr.IsNull("ReportLogo") Then
                t.glCompanyLogo = u.OverrideNull(dr("ReportLogo"), "")
            End If
        End If

        If columns.Length > 0 Then
            With t
                .title = reportTitle
                .title2 = reportSubTitle
                .levelField = u.OverrideBlank(parms("levelField"))
                .boldField = u.OverrideBlank(parms("boldField"), "")
                .boldValue = u.OverrideBlank(parms("boldValue"), "1")
                If parms("exportType") = ReportRunManager.exportType.EXCEL Then .indentAmount = 0.2
                Dim totData As Collections.Hashtable = Nothing
                ' Totals are a Hashtable keyed by dataField. If it is missing, empty or cannot be
                ' read as a Hashtable, b stays False and no footer totals are drawn. A non-empty
                ' table also grows the footer to 0.5 to fit the total boxes.
                Try
                    totData = parms("totals")
                    If totData.Count > 0 Then
                        b = True
                        .ReportFooter1.Height = 0.5
                    End If
                Catch ex As Exception

                End Try
                hcount = 0
                tmpTable = Nothing
                ' First pass: give each group its starting column index and a width equal to the
                ' sum of its columns' widths. For counts 2 and 3 over widths 1, 1.5, 0.75, 1, 1,
                ' the groups start at 0 and 2 with widths 2.5 and 2.75. A group that would run
                ' past the last column keeps width 0.
                If headerExists Then
                    ' Column headers move down 0.15 to leave room for the group caption row at top
                    ' 0.
                    headerTop = 0.15
                    For A = 0 To headerGroups.Length - 1
                        tmpTable = headerGroups(A)
                        If Not tmpTable Is Nothing Then
                            tmpTable("startColumn") = hcount
                            width = 0
                            Dim grLen As Integer = u.OverrideBlank(tmpTable("count"), 0, "")  'number of columns in this group
                            If hcount + grLen <= columns.Length Then
                                For colIdx As Integer = hcount To hcount + grLen - 1
                                    width += u.OverrideBlank(columns(colIdx)("width"), 0, "", 2)
                                Next
                            End If
                            tmpTable("width") = width  'width = total of all the column widths
                            hcount += grLen
                        End If
                    Next
                    ' Second pass: groups are consumed in order. tmpTable is always the group
                    ' whose startColumn is awaited next.
                    hcount = 0
                    tmpTable = headerGroups(hcount)

                End If

                For A = 0 To columns.Length - 1
                    col = columns(A)
                    If IsNothing(col) = False Then
                        dataField = u.OverrideBlank(col("dataField"))
                        dataType = u.OverrideBlank(col("dataType"), "string")
                        width = u.OverrideBlank(col("width"), 0, "", 2)
                        headerText = u.OverrideBlank(col("headerText"))

                        alignment = u.OverrideBlank(col("textAlign"), "left").ToLower
                        ' headerRowCount scales the header height at 0.15 per row, so 2 rows gives
                        ' 0.3.
                        headerRowCount = u.OverrideBlank(col("headerRowCount"), 1, "")
                        If dataField.Length > 0 Then ' assign data column
                            ' Recorded only when the very first column has a dataField.
                            If A = 0 Then t.firstColumnDataField = dataField
                            ' Numeric types get Decimal table columns so values can be formatted
                            ' as numbers. Every other type is stored as text.
                            If xtraFields.IndexOf(dataType) > -1 Then
                                dv.Table.Columns.Add(dataField, GetType(Decimal))
                            Else
                                dv.Table.Columns.Add(dataField, GetType(String))
                            End If

                            If headerExists Then
                                ' The group caption is placed when the column index reaches the
                                ' awaited group's start. It sits at the current colStart, spans
                                ' the precomputed group width, and is centred.
                                If A = u.OverrideBlank(tmpTable("startColumn"), 0, "") Then
                                    num = New GrapeCity.ActiveReports.SectionReportModel.TextBox With {
                                            .Top = 0,
                                            .Left = colStart,
                                            .Width = u.OverrideBlank(tmpTable("width"), 0, "", 2),
                                            .Text = u.OverrideBlank(tmpTable("headerText")),
                                            .Height = 0.15F,
                                            .MultiLine = True,
                                            .CanGrow = True,
                                            .ClassName = "Normal"}
                                    num.Tag = "heading"
                                    num.VerticalAlignment = GrapeCity.ActiveReports.Document.Section.VerticalTextAlignment.Bottom
                                    If parms("exportType") = ReportRunManager.exportType.EXCEL Then num.WrapMode = Document.Section.WrapMode.NoWrap
                                    num.Alignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Center
                                    num.Name = "group" & A.ToString
                                    .PageHeader1.Controls.Add(num)
                                    hcount = hcount + 1
                                    ' After the last group, a sentinel with startColumn -1
                                    ' guarantees that no later column matches.
                                    If hcount < headerGroups.Length Then
                                        tmpTable = headerGroups(hcount)
                                    Else
                                        tmpTable = New ASObject
                                        tmpTable("startColumn") = -1
                                    End If
                                End If
                            End If


                            ' Columns with width 0 still get a table column and row values, but no
                            ' header, no detail box and no horizontal space. colStart advances
                            ' only inside this block.
                            If width > 0 Then
                                num = New GrapeCity.ActiveReports.SectionReportModel.TextBox With {
                                        .Top = headerTop,
                                        .Left = colStart,
                                        .Width = width,
                                        .Text = headerText,
                                        .Height = 0.15 * headerRowCount,
                                        .MultiLine = True,
                                        .CanGrow = True,
                                        .ClassName = "Normal"}
                                num.Tag = "heading"
                                num.VerticalAlignment = GrapeCity.ActiveReports.Document.Section.VerticalTextAlignment.Bottom
                                If parms("exportType") = ReportRunManager.exportType.EXCEL Then num.WrapMode = Document.Section.WrapMode.NoWrap
                                num.Name = "hdr" & dataField


                                txt = New GrapeCity.ActiveReports.SectionReportModel.TextBox With {
                                        .Top = 0,
                                        .Left = colStart,
                                        .Width = width,
                                        .Height = 0.15F,
                                        .DataField = dataField,
                                        .CanGrow = True,
                                        .CanShrink = False,
                                        .MultiLine = True}
                                txt.Tag = "detail"
                                txt.VerticalAlignment = GrapeCity.ActiveReports.Document.Section.VerticalTextAlignment.Bottom
                                ' integer uses n0 (no decimals), other numeric types use n, and
                                ' date uses d (short date). Any other type is shown unformatted.
                                If xtraFields.IndexOf(dataType) > -1 Then
                                    If dataType = "integer" Then
                                        txt.OutputFormat = "n0"
                                    Else
                                        txt.OutputFormat = "n"
                                    End If
                                ElseIf u.OverrideBlank(dataType) = "date" Then
                                    txt.OutputFormat = "d"
                                End If
                                If parms("exportType") = ReportRunManager.exportType.EXCEL Then txt.WrapMode = Document.Section.WrapMode.NoWrap
                                txt.Name = "txt" & dataField
                                ' The alignment applies to both the header and the detail box. Any
                                ' value other than left, center or right keeps the TextBox
                                ' default.
                                Select Case alignment
                                    Case "left"
                                        num.Alignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Left
                                        txt.Alignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Left
                                    Case "center"
                                        num.Alignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Center
                                        txt.Alignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Center
                                    Case "right"
                                        num.Alignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Right
                                        txt.Alignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Right
                                End Select
                                .PageHeader1.Controls.Add(num)
                                .Detail1.Controls.Add(txt)
                                ' A total box is drawn under a column only when totData has an
                                ' entry for that dataField. Its value is converted to a number,
                                ' placed just below the top of the footer, and framed with a
                                ' single top border and a double bottom border.
                                If b Then ' add totals
                                    tot = totData(dataField)
                                    If Not IsNothing(tot) Then
                                        txt = New GrapeCity.ActiveReports.SectionReportModel.TextBox With {
                                                .Value = u.OverrideBlank(tot, 0, "", 2),
                                                .Top = 0.21,
                                                .Left = colStart,
                                                .Width = width,
                                                .Height = 0.2F,
                                                .CanGrow = True,
                                                .CanShrink = False,
                                                .MultiLine = True}
                                        If parms("exportType") = ReportRunManager.exportType.EXCEL Then txt.WrapMode = Document.Section.WrapMode.NoWrap
                                        txt.Border.TopStyle = BorderLineStyle.Solid
                                        txt.Border.BottomStyle = BorderLineStyle.Double
                                        txt.VerticalAlignment = GrapeCity.ActiveReports.Document.Section.VerticalTextAlignment.Middle
                                        If xtraFields.IndexOf(dataType) > -1 Then
                                            If dataType = "integer" Then
                                                txt.OutputFormat = "n0"
                                            Else
                                                txt.OutputFormat = "n"
                                            End If
                                        End If
                                        txt.Name = "txtTotal_" & dataField
                                        Select Case alignment
                                            Case "left"
                                                txt.Alignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Left
                                            Case "center"
                                                txt.Alignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Center
                                            Case "right"
                                                txt.Alignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Right
                                        End Select
                                        If parms("exportType") <> ReportRunManager.exportType.CSV_DATA_ONLY Then
                                            .ReportFooter1.Controls.Add(txt)
                                        End If
                                    End If
                                End If
                                colStart += width
                            End If

                        End If
                    End If
                Next
                ' The total width of the visible columns becomes the print width. Above 7.5 the
                ' page turns landscape, so widths 2, 3 and 3 give 8 and landscape.
                .PrintWidth = colStart
                If colStart > 7.5 Then
                    .PageSettings.Orientation = GrapeCity.ActiveReports.Document.Section.PageOrientation.Landscape
                Else
                    .PageSettings.Orientation = GrapeCity.ActiveReports.Document.Section.PageOrientation.Portrait
                End If
                colStart = 0

                ' One table row is filled per non-null grid item. Values are read from the item by
                ' the raw dataField name.
                If gridData.Length > 0 Then
                    Dim item As Object
                    For ctr = 0 To gridData.Length - 1
                        item = gridData(ctr)
                        If Not IsNothing(item) Then
                            Dim dr As DataRowView = dv.AddNew
                            For A = 0 To columns.Length - 1
                                col = columns(A)
                                If IsNothing(col) = False Then
                                    dataField = u.OverrideBlank(col("dataField"))
                                    If dataField.Length > 0 Then
                                        ' For checkbox columns, "1" becomes Yes; anything else,
                                        ' including a missing value, becomes No.
                                        If u.OverrideBlank(col("dataType")) = "checkbox" Then
                                            If u.OverrideBlank(item(dataField)) = "1" Then
                                                dr(dataField) = "Yes"
                                            Else
                                                dr(dataField) = "No"
                                            End If
                                        Else
                                            ' Numeric values are converted through OverrideBlank
                                            ' so the Decimal column receives a number.
                                            If xtraFields.IndexOf(u.OverrideBlank(col("dataType"), "string")) > -1 Then ' currency, etc
                                                dr(dataField) = u.OverrideBlank(item(dataField), 0, "", 2)
                                            ElseIf u.OverrideBlank(col("dataType")) = "date" Then
                                                '  take out localization

                                                Dim dataItem As Object = item(dataField)


                                                ' For a culture other than 1033 (en-US), the text is
                                                ' first parsed with the user's culture and rewritten
                                                ' with Date.ToString. Text that does not parse is
                                                ' passed on unchanged. FormatDate then produces the
                                                ' stored text.
                                                If culture <> 1033 Then ' convert User culture to US format first
                                                    Dim dt As Date
                                                    If Date.TryParse(dataItem, u.ci(culture), Globalization.DateTimeStyles.None, dt) Then
                                                        dataItem = dt.ToString()
                                                    End If
                                                End If
                                                dr(dataField) = (u.FormatDate(dataItem, culture, 0))
                                            Else
                                                ' Any other type is stored as text, with nulls
                                                ' passed through OverrideNull.
                                                dr(dataField) = u.OverrideNull(item(dataField))
                                            End If
                                        End If
                                        ' For data-only CSV, values containing a comma are wrapped
                                        ' in double quotes.
                                        If parms("exportType") = ReportRunManager.exportType.CSV_DATA_ONLY And InStr(dr(dataField), ",") > 0 Then
                                            dr(dataField) = """" & dr(dataField).ToString & """"
                                        End If
                                    End If
                                End If
                            Next
                        End If
                    Next
                End If

                ' Binding happens last, after every column and row exists, so detail boxes find
                ' their DataField in the table.
                .DataSource = dv
            End With

        End If
        Return t
    End Function


    ''' <summary>
    ''' Writes the grid as CSV under report_files in a per-user, timestamped folder, then returns
    ''' both a relative file path and a URL-style path in the response.
    ''' </summary>
    Private Sub exportCSV()
        'add header
        Dim buff As New StringBuilder
        addHeaders(buff)
        Dim data As Array
        ' Multiple sheets share one header line. Their rows are appended in sheet order, and sheet
        ' labels are not written.
        If u.OverrideBlank(parms("multipleSheets"), False, "") Then 'loop through array and group into 1 body
            Dim label As String
            label = parms("label")
            data = parms("data")
            Dim x As ASObject
            For Each x In data
                If x IsNot Nothing Then addData(buff, x("data"))
            Next
        Else
            addData(buff, parms("data"))
        End If

        ' The folder name is userKey, an underscore, then an MMddyyyyHHmmss stamp in invariant
        ' culture, so repeated exports land in separate folders unless they fall within the same
        ' second.
        Dim logFolder As String = userKey & "_" & Now.ToString("MMddyyyyHHmmss", CultureInfo.InvariantCulture)

        Dim basePath As String = ""
        Dim tmpPath As String = u.MapPath(".")
        ' The shared CommonFilePath is used only when it is set and SaveReportsLocal evaluates to
        ' 0. Otherwise files go under the application's own mapped folder.
        If u.GetAppSetting("CommonFilePath").Length > 0 Then
            If u.OverrideBlank(u.GetAppSetting("SaveReportsLocal"), 0, "") = 0 Then
                basePath = u.EndsWith(u.GetAppSetting("CommonFilePath"), "\") & "report_files"
            Else
                basePath = u.EndsWith(tmpPath, "\") & "report_files"
            End If
        Else
            basePath = u.EndsWith(tmpPath, "\") & "report_files"
        End If

        ' The file name comes from description, or GridPrint when blank, made file-system safe
        ' with underscores, plus .csv.
        Dim file_name As Object = u.FileSystemSafe(u.OverrideBlank(parms("description"), "GridPrint"), "_") & ".csv"
        Dim mf As String = u.EndsWith(basePath, "\") & logFolder & "\" & file_name
        ' The file is written only when FolderExists succeeds for the per-request folder.
        ' Otherwise an error is appended and no file name is returned.
        If u.FolderExists(u.EndsWith(basePath, "\") & logFolder, True) Then
            u.WriteToFile(mf, buff.ToString)
            ' fileName uses backslashes relative to basePath, while fileQS uses forward slashes
            ' for use in a URL.
            response("fileName") = logFolder & "\" & file_name
            response("fileQS") = "report_files/" & logFolder & "/" & file_name
        Else
            appendError("Can Not Write File", "row", "", "")
        End If
    End Sub

    ''' <summary>
    ''' Writes the header line. Every header text is quoted, inner quotes are doubled, and fields
    ''' are separated by ",". Headers A and Say "Hi" produce "A","Say ""Hi""". currCol tracks
    ''' position so the last field gets a closing quote instead of a separator.
    ''' </summary>
    Sub addHeaders(ByVal s As StringBuilder)
        Dim columns As Array = parms("columns")
        s.Append("""")
        Dim col As ASObject
        Dim totCols As Long = columns.Length, currCol As Long
        For Each col In columns
            currCol += 1
            s.Append(u.OverrideNull(col("headerText")).Replace("""", """"""))
            If currCol < totCols Then
                s.Append(""",""")
            Else
                s.Append("""")
            End If
        Next

        ' Debug.WriteLine runs only in builds where DEBUG is defined.
        Debug.WriteLine(s.ToString)
    End Sub

    ''' <summary>
    ''' Appends one line per row. Each line starts with CRLF, so the header line needs no trailing
    ''' newline and the file does not end with one.
    ''' </summary>
    Sub addData(ByVal s As StringBuilder, ByVal data As Array)
        Dim c As ASObject
        Dim columns As Array = parms("columns")
        Dim item As ASObject
        Dim totCols As Long = columns.Length, currCol As Long
        Dim data_value As String
        For Each c In data
            s.Append(vbCrLf)
            currCol = 1
            ' The opening quote is written only when there are columns. Field boundaries then
            ' follow the same "," pattern as the header.
            If totCols > 0 Then s.Append("""")
            For Each item In columns
                ' Row values are looked up by dataField with spaces and hyphens replaced by
                ' underscores, so field "Job-No 1" reads key "Job_No_1". Null values go through
                ' OverrideNull.
                data_value = u.OverrideNull(c(Replace(Replace(item("dataField"), " ", "_"), "-", "_")))
                ' Embedded quotes are doubled so a value like 5" box stays inside its quoted
                ' field.
                data_value = data_value.Replace("""", """""")
                s.Append(data_value)
                If currCol < totCols Then
                    s.Append(""",""")
                Else
                    s.Append("""")
                End If
                currCol += 1
            Next
        Next

    End Sub
End Class
End Namespace
