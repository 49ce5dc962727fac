' Builds the grouping sections of the section report at run time from the rptGroups definition.
' For each group it inserts a header/footer pair and binds the header to the grouping field with a
' heading label and a formatted value box. When the group asks for subtotals, it fills the footer
' with a "Total for" line and a row of summary cells, one per displayed field, laid out left to
' right by print width. The page width from rptDef and exportType limits how far the value boxes
' stretch. The method reads shared state set elsewhere: rpt, rptDef, rptGroups, rptFields,
' rptView, columnInfo, schemaObj, exportType and the group and subtotal font sizes.
Imports System.Text.RegularExpressions
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.ASObjBuilder
Imports GALTEVIO.Framework.Utilities
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Export.Pdf.Page
Imports GrapeCity.ActiveReports.Export.Xls.Section
Imports GrapeCity.ActiveReports.Export.Xlsx.Section

Imports GALTEVIO.Framework.ASObjTools
Imports com.TheSilentGroup.Fluorine
Imports GrapeCity.ActiveReports.SectionReportModel
Imports GrapeCity.ActiveReports.Document.Section

Imports System.Web

Namespace Reports.Framework.Platinum
Partial Public Class ReportingManager
    Inherits GALTEVIO.Framework.RemoteObjectHandler

#Region "SetupPivotDetailsReport"
    ''' <summary>
    ''' Must run once per report build, after rpt and the definition objects are loaded, because
    ''' each pass inserts new group sections.
    ''' </summary>
    Private Sub setupRptGrouping()
        Dim obj As ASObject

        'Grouping variables
        Dim fieldName As String = ""
        Dim fieldHeader As String = ""

        Dim cleanFieldName As String
        Dim fieldObj As ASObject = Nothing

        Dim groupingName As String = ""
        Dim groupingHeading As String = ""

        Dim pageWidth As Double
        Dim NO_GROUP_SPACING As Decimal

        Dim groupCnt As Integer

        Dim lbl As GrapeCity.ActiveReports.SectionReportModel.Label
        Dim txtBox As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Dim fr As String

        Dim cc As New System.Drawing.ColorConverter()

        Dim nextGrouping As Short

        ' Usable width in inches: XLS export is always 10. Otherwise an Orientation of 0 (or null,
        ' which is read as 0) gives 7.5 and any other value gives 10. With no rptDef the width is
        ' 10.
        If rptDef IsNot Nothing Then
            If exportType = Enumerations.ExportType.xlsExport Then
                pageWidth = 10
            Else
                If u.OverrideNull(rptDef.Item("Orientation"), 0) = 0 Then 'Portrait
                    pageWidth = 7.5
                Else 'Landscape
                    pageWidth = 10
                End If

            End If

        Else
            pageWidth = 10
        End If

        ' Each grouping level indents its labels by this step, so the third group's label starts
        ' at Left = 0.4.
        NO_GROUP_SPACING = 0.2

        'Set up the report grouping, header. etc.
        groupCnt = 0
        nextGrouping = 1

        ' Groups are handled in definition order, and groupCnt (1-based) numbers the inserted
        ' header/footer pairs in that same order.
        For Each obj In rptGroups.children

            groupCnt = groupCnt + 1

            groupingName = obj("name")

            ' Uses displayHeading as the heading, with columnHeading passed to u.OverrideBlank as
            ' the alternative value.
            groupingHeading = u.OverrideBlank(obj("displayHeading"), obj("columnHeading"))

            'Add grouping to the report.

            rpt.Sections.InsertGroupHF()

            ' After the next replace, groupingName and cleanFieldName hold the same text, so the
            ' column lookup and the data binding use one key.
            cleanFieldName = groupingName.Replace(" ", "_")


            'Replace spaces in ASOBject fields names due to name changes made for Jasper
            'Note: Should change the SP or view
            groupingName = groupingName.Replace(" ", "_")

            ' fieldObj is declared outside the loop, so when rptView is Nothing it keeps whatever
            ' the previous group set, or Nothing on the first pass.
            If Not IsNothing(rptView) Then
                fieldObj = columnInfo(cleanFieldName)
            End If

            Dim formatString As String
            Dim decPlaces As Integer

            If Not IsNothing(fieldObj) Then
                formatString = u.OverrideBlank(fieldObj("formatString"))
                decPlaces = u.OverrideBlank(fieldObj("decimalPlaces"), 0)
            Else
                formatString = ""
                decPlaces = 0
            End If

            ' Finds the pair just inserted by the names "GroupHeader"/"GroupFooter" plus the
            ' running count, so this lookup depends on one InsertGroupHF call per loop pass.
            Dim group As GroupHeader = rpt.Sections("GroupHeader" & groupCnt)

            Dim rptFooter As GroupFooter = rpt.Sections("GroupFooter" & groupCnt)

            With group
                .DataField = groupingName

                ' Reprints the group header at the top of each page the group spans, even when
                ' that page holds no detail rows.
                .RepeatStyle = RepeatStyle.OnPageIncludeNoDetail

                .CanGrow = True
                .CanShrink = True

                Dim pageBreak As Integer = u.OverrideBlank(obj.Item("pageBreak"), 0)
                ' Starts each new group value on a fresh page when the group's pageBreak setting
                ' matches this enumeration value.
                If pageBreak = Enumerations.PageBreak.Breok Then
                    .NewPage = SectionReportModel.NewPage.Before

                End If

                Dim bgColor As String = u.OverrideBlank(obj.Item("color"), "0x000000")


                ' Adds "#" only to bare hex values, so "FF0000" becomes "#FF0000", while "0x…" and
                ' "#…" strings reach ColorConverter unchanged.
                If bgColor.IndexOf("0x") < 0 And bgColor.IndexOf("#") < 0 Then
                    bgColor = "#" & bgColor
                End If

                .BackColor = CType(cc.ConvertFromString(bgColor), System.Drawing.Color)


            End With

            With rptFooter
                ' Footer height depends only on whether any field is both displayed and
                ' subtotalled, checked across all fields and not against this group's own subTotal
                ' flag. It is 0.2 on a match and 0 otherwise.
                .Height = 0

                'Loop thru the fields seeing which, if any, fields need to have subtotals
                For Each fieldCheck As ASObject In rptFields.children

                    'If a field has a subtotal flag of 1 and it is displayed, then show the subtotal.
                    If fieldCheck.Item("subTotal") = 1 And fieldCheck.Item("display") = 1 Then
                        .Height = 0.2
                        Exit For
                    End If

                Next

                .CanGrow = True
                .CanShrink = True

                .KeepTogether = True

            End With

            With group.Controls

                lbl = New GrapeCity.ActiveReports.SectionReportModel.Label

                fr = groupingHeading & ":"
                lbl.Text = fr
                lbl.VerticalAlignment = VerticalTextAlignment.Bottom
                lbl.Top = 0
                ' The group label and its value box both shift right by the indent of this nesting
                ' level.
                lbl.Left = (groupCnt - 1) * NO_GROUP_SPACING
                lbl.MultiLine = False
                lbl.WrapMode = 0
                ' Estimates the label width from its character count and the font size. For
                ' example, "Region:" (7 characters) at size 10 is 7 × 0.09 = 0.63 inches.
                lbl.Width = Len(fr) * (reportGroupFontSize * 0.009)

                .Add(lbl)

                txtBox = New GrapeCity.ActiveReports.SectionReportModel.TextBox()

                txtBox.Name = "Group" & groupCnt
                txtBox.DataField = groupingName

                With txtBox

                    .Top = 0
                    ' The doubled plus is a unary plus, so the box starts 0.005 after the label
                    ' ends. It then stretches to the page edge: a label ending at 0.63 on a 7.5
                    ' page leaves 7.5 − 0.635 = 6.865.
                    .Left = lbl.Left + lbl.Width + +0.005

                    .Width = pageWidth - .Left

                    .VerticalAlignment = VerticalTextAlignment.Bottom

                    If (exportType = Enumerations.ExportType.xlsExport) Then
                        .WrapMode = 0
                    End If

                    ' The display format comes from the group's dataType combined with the
                    ' column's formatString. A "rate" column with decimalPlaces 4 gets "n4"; with
                    ' 0 or no column info it gets "n3". Other data types keep the default format.
                    Select Case obj("dataType")
                        Case "numeric", "money", "decimal", "number"
                            Select Case formatString
                                Case "integer"
                                    .OutputFormat = NUMERIC_INTEGER
                                Case "rate", "cfnumeric"
                                    If decPlaces = 0 Then
                                        .OutputFormat = "n3"
                                    Else
                                        .OutputFormat = "n" & decPlaces
                                    End If
                                Case Else
                                    .OutputFormat = NUMERIC_RATE_2
                            End Select
                        Case "date"
                            Select Case formatString
                                Case "ShortTime", "LocalTime"
                                    .OutputFormat = TIME_OUTPUT_FORMAT
                                Case "ShortDateTime", "LocalDateTime"
                                    .OutputFormat = DATETIME_OUTPUT_FORMAT
                                Case Else
                                    .OutputFormat = DATE_OUTPUT_FORMAT
                            End Select
                    End Select
                End With

                .Add(txtBox)
            End With

            ' The group flag is compared as the string "1". When it is off, the footer is hidden
            ' below.
            If obj("subTotal") = "1" Then
                'Add fields

                Dim colCnt As Integer = 0
                For Each colObj In rptFields.children

                    If colObj.item("subTotal") = 1 And colObj.item("display") = 1 Then
                        colCnt = colCnt + 1
                        ' The outer loop only acts as a guard. The first displayed subtotal field
                        ' builds the whole footer, and a second match exits, so the footer
                        ' controls are never added twice.
                        If colCnt > 1 Then
                            Exit For
                        End If

                        lbl = New GrapeCity.ActiveReports.SectionReportModel.Label

                        fr = "Total for " & groupingHeading & ":"
                        lbl.Text = fr
                        lbl.VerticalAlignment = VerticalTextAlignment.Top
                        lbl.Top = 0
                        lbl.Left = (groupCnt - 1) * NO_GROUP_SPACING
                        lbl.MultiLine = False
                        lbl.WrapMode = 0
                        ' Same width estimate as the header label, with a smaller factor that is
                        ' scaled by the subtotal font size.
                        lbl.Width = Len(fr) * (reportSubTotalFontSize * 0.0085)

                        rptFooter.Controls.Add(lbl)

                        txtBox = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
                        ' Adding the group number and the cleaned grouping name keeps this
                        ' control's name distinct across groups.
                        txtBox.Name = "GroupValue" & groupCnt & groupingName.Replace("-", "_").Replace(" ", "_")

                        With txtBox
                            .Top = 0

                            .Left = lbl.Left + lbl.Width
                            .Width = pageWidth - txtBox.Left

                            .CanGrow = True
                            .CanShrink = True

                            .MultiLine = True

                            .DataField = groupingName

                            .Alignment = TextAlignment.Left
                            .VerticalAlignment = VerticalTextAlignment.Top

                            If exportType = Enumerations.ExportType.xlsExport Then
                                .WrapMode = 0
                            End If


                            ' This format is chosen from the schema type of the grouping field,
                            ' not from the group's dataType, while decPlaces still comes from the
                            ' column info read above.
                            Select Case schemaObj(groupingName)
                                Case "numeric", "money", "number"
                                    .OutputFormat = NUMERIC_RATE_2
                                Case "rate", "cfnumeric"
                                    If decPlaces = 0 Then
                                        .OutputFormat = "n3"
                                    Else
                                        .OutputFormat = "n" & decPlaces
                                    End If
                                Case "date"
                                    .OutputFormat = DATE_OUTPUT_FORMAT
                            End Select

                        End With

                        rptFooter.Controls.Add(txtBox)

                        ' totOffset is the running left edge of the next footer cell.
                        Dim totOffset As Decimal = 0

                        ' xCount counts every field, hidden ones included, so the position part of
                        ' a control name stays stable.
                        Dim xCount As Long = 1

                        For Each fieldItem In rptFields.children

                            ' Only displayed fields occupy space in the footer row. Each one takes
                            ' its print width, so the cells follow the field order.
                            If fieldItem("display") = 1 Then
                                If fieldItem("subTotal") = "1" Then

                                    fieldName = CType(fieldItem("name"), String)
                                    fieldHeader = CType(fieldItem("displayHeading"), String)


                                    'Replace spaces in ASOBject fields names due to name changes made for jasper
                                    fieldName = fieldName.Replace("-", "_")
                                    ' Cleans the name to the bound column form, so "Net Amt (USD)"
                                    ' becomes "Net_Amt_USD".
                                    fieldName = fieldName.Replace(" ", "_")
                                    'Do we need this?
                                    fieldName = fieldName.Replace("(", "")
                                    fieldName = fieldName.Replace(")", "")
                                    'Temp
                                    fieldName = fieldName.Replace("&", "")
                                    fieldName = fieldName.Replace(".", "_")

                                    txtBox = New GrapeCity.ActiveReports.SectionReportModel.TextBox

                                    ' For example, group 2, fifth field, "Amount" gives the name
                                    ' "GroupFooter25Amount".
                                    txtBox.Name = "GroupFooter" & groupCnt.ToString & xCount.ToString & fieldName

                                    With txtBox

                                        ' Sits below the "Total for" line at top 0, inside the
                                        ' footer's 0.2 height.
                                        .Top = 0.18
                                        .Left = totOffset

                                        ' Default print width is 1.0. The 0.01 reduction leaves a
                                        ' small gap before the next cell.
                                        .Width = u.OverrideBlank(fieldItem("printWidth"), 1.0, "", 2) - 0.01
                                        .Height = 0.15

                                        .Value = 0

                                        .CanGrow = True
                                        .CanShrink = False
                                        .MultiLine = True

                                        .Border.TopColor = System.Drawing.Color.Black
                                        .Border.TopStyle = BorderLineStyle.Solid

                                        .Alignment = getColumnAlignment(fieldItem("dataType"))
                                        .OutputFormat = NUMERIC_RATE_2
                                        .DataField = fieldName

                                        'Cell footer totals

                                        If u.OverrideBlank(fieldItem("subTotalBy"), "6") = "6" Then
                                            .SummaryFunc = SummaryFunc.Sum
                                        ElseIf u.OverrideBlank(fieldItem("subTotalBy"), "6") = "1" Then
                                            .SummaryFunc = SummaryFunc.Avg
                                        ElseIf u.OverrideBlank(fieldItem("subTotalBy"), "6") = "4" Then
                                            .SummaryFunc = SummaryFunc.Max
                                        ElseIf u.OverrideBlank(fieldItem("subTotalBy"), "6") = "5" Then
                                            .SummaryFunc = SummaryFunc.Min
                                        End If


                                        ' Binding the summary to this group's header makes the
                                        ' total reset at each new group value instead of running
                                        ' across the report.
                                        .SummaryGroup = "GroupHeader" & groupCnt
                                        .SummaryRunning = SummaryRunning.Group
                                        .SummaryType = SummaryType.SubTotal

                                        If exportType = Enumerations.ExportType.xlsExport Then
                                            .WrapMode = 0
                                        End If

                                    End With

                                    rptFooter.Controls.Add(txtBox)
                                Else

                                    ' Displayed fields without subtotals still get a cell with a
                                    ' top border, so the rule line runs unbroken across the row.
                                    lbl = New GrapeCity.ActiveReports.SectionReportModel.Label

                                    With lbl

                                        .Top = 0.18
                                        .Left = totOffset


                                        .Width = u.OverrideBlank(fieldItem("printWidth"), 1.0, "", 2) - 0.01
                                        .Height = 0.15

                                        If exportType = Enumerations.ExportType.xlsExport Then
                                            ' In XLS export the spacer holds text but is hidden.
                                            .Text = "PlaceHolder"
                                            .Visible = False
                                        Else
                                            .Text = ""
                                        End If

                                        .Border.TopColor = System.Drawing.Color.Black
                                        .Border.TopStyle = BorderLineStyle.Solid

                                        If exportType = Enumerations.ExportType.xlsExport Then
                                            .WrapMode = 0
                                        End If

                                    End With

                                    rptFooter.Controls.Add(lbl)
                                End If

                                ' The offset advances by the full print width, not the width minus
                                ' 0.01, so the next cell starts exactly one column further right.
                                totOffset = totOffset + CDec(u.OverrideBlank(fieldItem("printWidth"), 1.0, "", 2))
                            End If

                            ' xCount advances for every field, whether or not it is displayed.
                            xCount = xCount + 1

                        Next

                    End If

                Next
            Else
                ' Groups without subtotals keep their inserted footer but hide it.
                rptFooter.Visible = False
            End If

            'Create the group footer for the group and add subtotals with appropriate fields
        Next

    End Sub
#End Region

End Class
End Namespace
