' Builds a printable grid report from a column list, optional header groups, optional totals and
' row arrays held in the request parameters. run calls initReport first, then either builds one
' template from parms("data"), or treats each element of parms("data") as a section, builds a
' template per section and appends each rendered page set to one shared document before exporting
' it. createReport lays out heading, detail and total text boxes left to right on a running
' position, then fills a string-typed DataView with the rows and binds it. run rewrites
' parms("label") before each createReport call, so each section's title comes from that shared
' entry.
Namespace Reports
Public Class FlexGridPrint
    Inherits StandardReportBase

    Public Overrides Function run(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

        ' A failed initReport returns at once, so reportName and the end time are never set on
        ' that path.
        If Not initReport(request, False) Then Return response

        reportName = "GridPrint"

        'see if we have to print multiple sheets, 1 for each section
        If u.OverrideBlank(parms("multipleSheets"), False, "") Then
            ' Kept aside because parms("label") is overwritten per section; without it labels
            ' would pile up, e.g. "Sales East West" for the second section.
            Dim baseLabel As String = parms("label")

            ' Acts only as a container: its Document collects the pages of every section template.
            rpt = New ActiveReportBase

            Dim sections As Array = parms("data")
            For Each section As com.TheSilentGroup.Fluorine.ASObject In sections
                ' Null sections are skipped and add no pages.
                If Not section Is Nothing Then
                    ' Base "Sales" and section label "East" give "Sales East", which createReport
                    ' then reads as title2.
                    parms("label") = baseLabel & " " & u.OverrideBlank(section("label"))

                    Dim tpl As rptTemplate = createReport(section("data"))
                    ' The section template is rendered here so that its Document.Pages exist
                    ' before they are copied into rpt.
                    runOnly(tpl)
                    'add this report sheet to the document
                    rpt.Document.Pages.AddRange(tpl.Document.Pages)

                End If
            Next

            ' The combined pages are exported as they stand rather than run again, and nothing is
            ' exported when errors were recorded.
            If Not errorsExist Then exportOnly()

        Else
            ' Single-sheet mode: parms("data") is the row array itself.
            rpt = createReport(parms("data"))

            If Not errorsExist Then runReport()
        End If

        ' Runs on both paths, whether or not errors were recorded.
        setEndTime()

        Return response
    End Function


    ''' <summary>
    ''' Each call replaces the shared dv field, so in multi-sheet mode every template is bound to
    ''' the DataView created in its own call.
    ''' </summary>
    Private Function createReport(ByVal gridData As Array) As rptTemplate

        ' This local shadows the rpt field that run assigns; run decides what the returned
        ' template becomes.
        Dim rpt As rptTemplate = New rptTemplate()

        dv = New DataView
        dv.Table = New DataTable("RptData")

        Dim label As String = u.OverrideBlank(parms("label"))
        Dim description As String = u.OverrideBlank(parms("description"))

        If parms("exportType") = ReportRunManager.exportType.EXCEL Then rpt.exportTypeExcel = True

        Dim field As Long
        Dim x As Long

        Dim theCols As Array = parms("columns")
        Dim theGroups As Array = parms("headerGroups")

        ' Grouping depends only on headerGroups having elements, so headerGroups must be present
        ' as an array.
        Dim isGrouped As Boolean = (theGroups.Length > 0)

        ' With no columns the template comes back with no titles, controls or data source.
        If theCols.Length > 0 Then
            With rpt
                .title = description
                .title2 = label
                .levelField = u.OverrideBlank(parms("levelField"))
                .boldField = u.OverrideBlank(parms("boldField"), "")
                .boldValue = u.OverrideBlank(parms("boldValue"), "1")
                If parms("exportType") = ReportRunManager.exportType.EXCEL Then .indentAmount = 0.2

                Dim hasTotals As Boolean
                Dim totals As Hashtable
                ' A missing or wrongly typed totals entry throws here and is swallowed, leaving
                ' hasTotals False and the footer at its default height.
                Try
                    totals = parms("totals")
                    If totals.Count > 0 Then
                        'tag the report so we don't create the total footer if there are no totals
                        hasTotals = True
                        ' 0.5 leaves room for total boxes placed at top 0.21 with height 0.2.
                        .ReportFooter1.Height = 0.5
                    End If
                Catch ex As Exception

                End Try

                ' curCol indexes columns in the first pass below and groups in the second pass.
                Dim curCol As Integer = 0
                Dim spos As Double
                Dim spos2 As Double
                Dim group As com.TheSilentGroup.Fluorine.ASObject

                'if we have grouped columns, need to build an array of what the group amount is
                'need this in order to set proper widths
                If isGrouped Then

                    ' Column headings drop to 0.15 so they sit under the group heading row, which
                    ' starts at 0 with height 0.15; ungrouped reports keep spos at 0.
                    spos = 0.15
                    For field = 0 To theGroups.Length - 1
                        group = theGroups(field)
                        If Not group Is Nothing Then
                            ' startColumn is the index of the first column a group covers; the
                            ' second pass matches it against the column loop index.
                            group("startColumn") = curCol
                            Dim totalWidth As Double = 0.0
                            Dim span As Integer = u.OverrideBlank(group("count"), 0L, "")

                            ' A span running past the last column leaves the group width at 0 but
                            ' still advances curCol. Example: counts 2 and 3 over widths 1.0, 1.5,
                            ' 0.8, 0.8, 0.9 give startColumn 0 with width 2.5 and startColumn 2
                            ' with width 2.5.
                            If (curCol + span <= theCols.Length) Then
                                For y As Integer = curCol To (curCol + span - 1)
                                    totalWidth = totalWidth + u.OverrideBlank(theCols(y)("width"), 0.0, "", 2)
                                Next
                            End If

                            group("width") = totalWidth
                            curCol = curCol + span
                        End If
                    Next

                    ' The second pass walks the groups in order starting from the first one.
                    curCol = 0
                    group = theGroups(curCol)
                End If

                Dim theCol As Object
                Dim columnField As String
                Dim dataType As String
                Dim width As Double
                Dim columnText As String
                Dim textAlign As String

                For field = 0 To theCols.Length - 1
                    theCol = theCols(field)

                    If Not IsNothing(theCol) Then
                        ' Columns with an empty dataField are skipped entirely: no table column,
                        ' no heading, no position change.
                        columnField = u.OverrideBlank(theCol("dataField"))
                        dataType = u.OverrideBlank(theCol("dataType"))
                        width = u.OverrideBlank(theCol("width"), 0.0, "", 2)
                        columnText = u.OverrideBlank(theCol("headerText"))
                        textAlign = u.OverrideBlank(theCol("textAlign"), "left").ToLower

                        If columnField.Length > 0 Then

                            'if first column, set the first column data field (so we don't display the level)
                            If field = 0 Then .firstColumnDataField = columnField

                            ' Every table column is a String, so values and totals are stored as
                            ' text; a repeated dataField makes this Add throw for a duplicate
                            ' column name.
                            dv.Table.Columns.Add(columnField, GetType(System.String))

                            'if this is the first column in a group, add this group
                            If isGrouped Then
                                ' The group heading's left edge is the current running position,
                                ' so it lines up with the first column of its group.
                                If field = u.OverrideBlank(group("startColumn"), 0L, "") Then
                                    Dim tbox As New DataDynamics.ActiveReports.TextBox()
                                    tbox.Top = 0.0
                                    tbox.Left = spos2
                                    tbox.Width = u.OverrideBlank(group("width"), 0.0, "", 2)
                                    tbox.Text = u.OverrideBlank(group("headerText"))
                                    tbox.Height = 0.15
                                    tbox.MultiLine = True
                                    tbox.CanGrow = True
                                    tbox.ClassName = "Normal"
                                    tbox.Tag = "heading"
                                    tbox.VerticalAlignment = DataDynamics.ActiveReports.VerticalTextAlignment.Bottom
                                    If parms("exportType") = ReportRunManager.exportType.EXCEL Then tbox.WordWrap = False
                                    tbox.Alignment = DataDynamics.ActiveReports.TextAlignment.Center
                                    tbox.Name = "group" & field.ToString()

                                    .PageHeader1.Controls.Add(tbox)

                                    curCol = curCol + 1
                                    ' After the last group a placeholder with startColumn -1 is
                                    ' used, which no column index matches, so no further group
                                    ' headings appear.
                                    If curCol < theGroups.Length Then
                                        group = theGroups(curCol)
                                    Else
                                        group = New com.TheSilentGroup.Fluorine.ASObject
                                        group("startColumn") = -1
                                    End If
                                End If
                            End If

                            'no width - skip column
                            If width > 0 Then

                                'create heading
                                Dim tb As New DataDynamics.ActiveReports.TextBox()
                                ' Sits under the group heading row when grouped, otherwise at the
                                ' top of the page header.
                                tb.Top = spos
                                tb.Left = spos2
                                tb.Width = width
                                tb.Text = columnText
                                tb.Height = 0.15
                                tb.MultiLine = True
                                tb.CanGrow = True
                                tb.ClassName = "Normal"
                                tb.Tag = "heading"
                                tb.VerticalAlignment = DataDynamics.ActiveReports.VerticalTextAlignment.Bottom
                                If parms("exportType") = ReportRunManager.exportType.EXCEL Then tb.WordWrap = False

                                tb.Name = "hdr" & columnField

                                'create detail
                                Dim tb2 As New DataDynamics.ActiveReports.TextBox()
                                tb2.Top = 0.0
                                tb2.Left = spos2
                                tb2.Width = width
                                tb2.Height = 0.15
                                tb2.DataField = columnField
                                tb2.CanGrow = True
                                tb2.CanShrink = False
                                tb2.MultiLine = True
                                tb2.Tag = "detail"
                                tb2.VerticalAlignment = DataDynamics.ActiveReports.VerticalTextAlignment.Bottom
                                If (parms("exportType") = ReportRunManager.exportType.EXCEL) Then
                                    tb2.WordWrap = False
                                    If dataType = "numeric" Then
                                        ' The pattern shows negatives in parentheses, e.g. -1234.5
                                        ' as (1,234.50), and is set only for numeric columns in
                                        ' Excel export.
                                        tb2.OutputFormat = "#,##0.00;(#,##0.00)"
                                    End If
                                End If
                                tb2.Name = "txt" & columnField

                                ' Any other alignment value leaves both boxes at their default
                                ' alignment.
                                Select Case textAlign
                                    Case "left"
                                        tb.Alignment = DataDynamics.ActiveReports.TextAlignment.Left
                                        tb2.Alignment = DataDynamics.ActiveReports.TextAlignment.Left
                                    Case "center"
                                        tb.Alignment = DataDynamics.ActiveReports.TextAlignment.Center
                                        tb2.Alignment = DataDynamics.ActiveReports.TextAlignment.Center
                                    Case "right"
                                        tb.Alignment = DataDynamics.ActiveReports.TextAlignment.Right
                                        tb2.Alignment = DataDynamics.ActiveReports.TextAlignment.Right
                                End Select


                                'heading to page header
                                .PageHeader1.Controls.Add(tb)
                                'detail to detail section
                                .Detail1.Controls.Add(tb2)

                                'total
                                If hasTotals Then
                                    ' Totals are keyed by dataField; a column with no entry gets
                                    ' no footer box.
                                    Dim total As Object = totals(columnField)
                                    If Not IsNothing(total) Then

                                        tb2 = New DataDynamics.ActiveReports.TextBox()
                                        tb2.Text = u.OverrideBlank(total)
                                        tb2.Top = 0.21
                                        tb2.Left = spos2
                                        tb2.Width = width
                                        tb2.Height = 0.2
                                        tb2.CanGrow = True
                                        tb2.CanShrink = False
                                        tb2.MultiLine = True
                                        If parms("exportType") = ReportRunManager.exportType.EXCEL Then
                                            tb2.WordWrap = False
                                        End If
                                        tb2.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.Solid
                                        tb2.Border.BottomStyle = DataDynamics.ActiveReports.BorderLineStyle.Double
                                        tb2.VerticalAlignment = DataDynamics.ActiveReports.VerticalTextAlignment.Middle
                                        tb2.Name = "txtTotal_" & columnField

                                        Select Case textAlign
                                            Case "left"
                                                tb2.Alignment = DataDynamics.ActiveReports.TextAlignment.Left
                                            Case "center"
                                                tb2.Alignment = DataDynamics.ActiveReports.TextAlignment.Center
                                            Case "right"
                                                tb2.Alignment = DataDynamics.ActiveReports.TextAlignment.Right
                                        End Select

                                        'total to footer section
                                        If (parms("exportType") <> ReportRunManager.exportType.CSV_DATA_ONLY) Then
                                            ' CSV data-only export leaves totals out of the footer
                                            ' so only row data is written.
                                            .ReportFooter1.Controls.Add(tb2)
                                        End If
                                    End If
                                End If

                                ' Widths 1.0 then 1.5 put the second column at left 1.0 and end
                                ' with spos2 at 2.5, the print width.
                                spos2 = spos2 + width

                            End If
                        End If
                    End If
                Next

                .PrintWidth = spos2
                ' Layouts wider than 7.5 switch to landscape; narrower ones stay portrait.
                If spos2 > 7.5 Then
                    .PageSettings.Orientation = DataDynamics.ActiveReports.Document.PageOrientation.Landscape
                Else
                    .PageSettings.Orientation = DataDynamics.ActiveReports.Document.PageOrientation.Portrait
                End If

                spos2 = 0.0

                'LOAD DATA
                If gridData.Length > 0 Then
                    ' Null rows are skipped; each remaining row is read by the dataField key of
                    ' every named column.
                    For x = 0 To gridData.Length - 1
                        Dim rowdata As Object = gridData(x)
                        If Not rowdata Is Nothing Then
                            Dim dr As DataRowView = dv.AddNew()
                            For field = 0 To theCols.Length - 1
                                theCol = theCols(field)
                                If Not IsNothing(theCol) Then
                                    columnField = u.OverrideBlank(theCol("dataField"))
                                    If columnField.Length > 0 Then
                                        If u.OverrideBlank(theCol("dataType")) = "checkbox" Then
                                            ' Checkbox columns print "Yes" only for the value "1"
                                            ' and "No" for anything else, including blank.
                                            If u.OverrideBlank(rowdata(columnField)) = "1" Then
                                                dr.Item(columnField) = "Yes"
                                            Else
                                                dr.Item(columnField) = "No"
                                            End If
                                        Else
                                            dr.Item(columnField) = u.OverrideBlank(rowdata(columnField))
                                        End If

                                        'need to put quotes around value if exporting CSV (since a user could enter a comma in the value)
                                        If parms("exportType") = ReportRunManager.exportType.CSV_DATA_ONLY And InStr(CStr(dr.Item(columnField)), ",") > 0 Then
                                            ' A CSV value such as a,b becomes "a,b" so its comma
                                            ' is not read as a separator.
                                            dr.Item(columnField) = """" & dr.Item(columnField).ToString & """"
                                        End If

                                    End If
                                End If
                            Next
                        End If
                    Next
                End If

                ' The view is bound only after all rows are added, and is the data source for the
                ' returned template.
                .DataSource = dv
                'END LOAD DATA

            End With

        End If

        Return rpt
    End Function

End Class
End Namespace
