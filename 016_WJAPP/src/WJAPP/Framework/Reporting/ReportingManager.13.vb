' Builds the group header and footer sections of an ActiveReports report from the grouping
' definitions in rptGroups, one nested level per grouping field. It reads shared class state set
' up before it runs: rpt, rptDef, rptView, rptFields, schemaObj, exportType and the group and
' subtotal font sizes. Each header shows the grouping heading and the current group value,
' formatted from the matching rptView node. When a group asks for subtotals, its footer gets a
' "Total for" line and a row of per-group sums aligned under the displayed columns. Otherwise the
' footer is hidden.
Imports System.Web
Imports System.Web.HttpContext
Imports DataDynamics.ActiveReports.Export.Pdf
Imports DataDynamics.ActiveReports
Imports Google.Ads.Common.Lib
Imports WJAPP.Framework.Reporting
Imports GALTEVIO.Security
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Data
Imports GALTEVIO.Framework
Imports System.Xml
Imports GALTEVIO.RpWorker
Imports WJAPP.DM
Imports System.Drawing
Imports WJAPP.Framework
Imports WJRPT
Imports System.Web.UI.HtmlControls

Namespace WJAPP.Framework.Reporting

    Partial Public Class ReportingManager
        Inherits RemoteObjectHandler

        ''' <summary>
        ''' Nesting follows the order of rptGroups("children"): the first entry becomes
        ''' GroupHeader1, the outermost group, and each later entry is indented one step further
        ''' right. Sections are found by name from the running groupRow counter, so rptGroups must
        ''' be walked in order and rpt must not already hold group sections with those names.
        ''' </summary>
        Private Sub setupRptGrouping()
            Dim fieldFormat, fieldRow, footerField As ASObject
            Dim grpHeader As DataDynamics.ActiveReports.GroupHeader
            Dim grpFooter As DataDynamics.ActiveReports.GroupFooter
            Dim sf As DataDynamics.ActiveReports.Label
            Dim tb As DataDynamics.ActiveReports.TextBox
            Dim groupRow As Integer
            Dim reportPartFieldName As String = ""
            Dim reportPartHeading As String = ""
            Dim reportGrouping As String
            Dim reportGroupingFieldName As String = ""
            Dim reportGroupingHeading As String = ""
            Dim reportPartWidth As Double
            Dim fieldLocation, halfPage As Decimal
            Dim reportGroupingFieldFormatString As String
            Dim reportGroupingFieldDecimalPlaces As Integer
            Dim objConverter As New System.Drawing.ColorConverter

            ' Usable line width in inches: 10 for Excel export, for a missing report definition,
            ' or for a non-zero Orientation; 7.5 only for a non-Excel report whose Orientation is
            ' 0 or null.
            If (rptDef IsNot Nothing) Then
                If exportType = ReportingManager_Export_Type.Excel Then
                    reportPartWidth = 10
                Else
                    If u.OverrideNull(rptDef("Orientation"), 0) = 0 Then
                        reportPartWidth = 7.5
                    Else
                        reportPartWidth = 10
                    End If
                End If
            Else
                reportPartWidth = 10
            End If

            ' Indent step per grouping level, so level 3 starts at (3 - 1) * 0.2 = 0.4.
            halfPage = 0.2D

            groupRow = 0

            For Each fieldRow In rptGroups("children")
                groupRow += 1
                reportGroupingFieldName = fieldRow("name")
                reportGroupingHeading = fieldRow("columnHeading")

                rpt.Sections.InsertGroupHF()
                'set the new groupheader properties... 
                'if there's an rptView, get the formatting information for the grouping field from the view
                reportGrouping = reportGroupingFieldName.Replace(" ", "_")
                reportGroupingFieldName = reportGroupingFieldName.Replace(" ", "_")
                If (Not IsNothing(rptView)) Then
                    fieldFormat = findNode(rptView("children"), reportGrouping)
                End If
                ' Without a view node the field falls back to an empty format string and 0 decimal
                ' places, which leads to the default numeric or date format below.
                If (Not IsNothing(fieldFormat)) Then
                    reportGroupingFieldFormatString = fieldFormat("formatString")
                    reportGroupingFieldDecimalPlaces = u.OverrideBlank(fieldFormat("decimalPlaces"), 0, "")
                Else
                    reportGroupingFieldFormatString = ""
                    reportGroupingFieldDecimalPlaces = 0
                End If

                grpHeader = rpt.Sections("GroupHeader" & groupRow)
                grpFooter = rpt.Sections("GroupFooter" & groupRow)

                With grpHeader
                    .DataField = reportGroupingFieldName
                    ' The header repeats at the top of each page, even on pages that carry no
                    ' detail rows.
                    .RepeatStyle = DataDynamics.ActiveReports.RepeatStyle.OnPageIncludeNoDetail
                    .CanGrow = True
                    .CanShrink = True
                    If CInt(u.OverrideBlank(fieldRow("pageBreak"), 0, "")) = 1 Then
                        .NewPage = DataDynamics.ActiveReports.NewPage.Before
                    End If
                    Dim outF As String = u.OverrideBlank(fieldRow("color"), "0x000000")
                    ' A bare hex value such as "FF0000" is given a "#" prefix. Values already
                    ' holding "0x" or "#" go to the converter unchanged, and a missing colour
                    ' defaults to "0x000000".
                    If (outF.IndexOf("0x") < 0 And outF.IndexOf("#") < 0) Then
                        outF = "#" & outF
                    End If

                    .BackColor = objConverter.ConvertFromString(outF)
                End With

                With grpFooter
                    ' The footer stays at zero height unless at least one displayed field is
                    ' marked for subtotals, in which case it gets 0.2 to make room for the total
                    ' line.
                    .Height = 0
                    For Each outFR As ASObject In rptFields("children")
                        If (outFR("subTotal") = 1 And outFR("display") = 1) Then
                            .Height = 0.2F
                            Exit For
                        End If
                    Next
                    .CanGrow = True
                    .CanShrink = True
                End With

                With grpHeader.Controls
                    'Groupheader whose contents will be the GroupHeading/Name
                    sf = New DataDynamics.ActiveReports.Label
                    reportPartFieldName = reportGroupingHeading & ":"
                    sf.Text = reportPartFieldName
                    sf.VerticalAlignment = DataDynamics.ActiveReports.VerticalTextAlignment.Bottom
                    sf.Top = 0
                    ' The label's width is estimated from its character count and the group font
                    ' size. For example, "Region:" is 7 characters, so at size 10 it gets 7 * 10 *
                    ' 0.009 = 0.63.
                    sf.Left = (groupRow - 1) * halfPage
                    sf.MultiLine = False
                    sf.WordWrap = False
                    sf.Width = Len(reportPartFieldName) * (reportGroupFontSize * 0.009)
                    .Add(sf)

                    'Textbox whose contents will be controlsource of the grouping....just the field value should be shown
                    tb = New DataDynamics.ActiveReports.TextBox
                    tb.Name = reportGroupingFieldName
                    tb.DataField = reportGroupingFieldName
                    tb.Top = 0
                    ' The value box starts just right of the label and fills the rest of the line.
                    ' With a 0.63 label at level 1 on a 7.5 page, it starts at 0.635 and is 6.865
                    ' wide.
                    tb.Left = sf.Left + sf.Width + 0.005
                    tb.Width = reportPartWidth - tb.Left
                    tb.VerticalAlignment = DataDynamics.ActiveReports.VerticalTextAlignment.Bottom
                    If exportType = ReportingManager_Export_Type.Excel Then
                        tb.WordWrap = False
                    End If
                    Select Case fieldRow("dataType")
                        Case "numeric", "money", "decimal", "number"
                            If reportGroupingFieldFormatString = "integer" Then
                                tb.OutputFormat = NUMERIC_INTEGER
                            ElseIf reportGroupingFieldFormatString = "rate" Then
                                ' The "rate" format uses four places only when the view asks for
                                ' 4. Every other value, 0 included, uses the three-place format.
                                Select Case reportGroupingFieldDecimalPlaces
                                    Case 0
                                        tb.OutputFormat = NUMERIC_RATE_3
                                    Case 3
                                        tb.OutputFormat = NUMERIC_RATE_3
                                    Case 4
                                        tb.OutputFormat = NUMERIC_RATE_4
                                    Case Else
                                        tb.OutputFormat = NUMERIC_RATE_3
                                End Select
                            Else
                                ' Numeric fields with no recognised format string fall back to two
                                ' decimal places.
                                tb.OutputFormat = NUMERIC_RATE_2
                            End If
                        Case "date"
                            If reportGroupingFieldFormatString = "ShortTime" OrElse reportGroupingFieldFormatString = "LocalTime" Then
                                tb.OutputFormat = TIME_OUTPUT_FORMAT
                            ElseIf reportGroupingFieldFormatString = "ShortDateTime" OrElse reportGroupingFieldFormatString = "LocalDateTime" Then
                                tb.OutputFormat = DATETIME_OUTPUT_FORMAT
                            Else
                                ' A fixed month/day/year pattern is used for Excel export in place
                                ' of the shared DATE_OUTPUT_FORMAT.
                                If (exportType = ReportingManager_Export_Type.Excel) Then
                                    tb.OutputFormat = "M/d/yyyy"
                                Else
                                    tb.OutputFormat = DATE_OUTPUT_FORMAT
                                End If
                            End If
                    End Select
                    .Add(tb)
                End With

                ' The subtotal flag here is compared as the string "1", while the field-level
                ' flags below are compared with the number 1.
                If fieldRow("subTotal") = "1" Then

                    Dim subTotalCount As Integer = 0
                    For Each fldrtmp In rptFields("children")
                        If (fldrtmp("subTotal") = 1 And fldrtmp("display") = 1) Then
                            subTotalCount = subTotalCount + 1
                            ' The count stops the loop after the first displayed subtotal field.
                            ' The footer label, value box and sum row are built once per group,
                            ' however many fields carry subtotals.
                            If subTotalCount > 1 Then
                                Exit For
                            End If

                            'Add subtotal info here...
                            sf = New DataDynamics.ActiveReports.Label
                            reportPartFieldName = "Total for" & " " & reportGroupingHeading & ":"
                            sf.Text = reportPartFieldName
                            sf.VerticalAlignment = DataDynamics.ActiveReports.VerticalTextAlignment.Top
                            sf.Top = 0
                            sf.Left = (groupRow - 1) * halfPage
                            sf.MultiLine = False
                            sf.WordWrap = False
                            ' This uses the subtotal font size with a slightly smaller factor than
                            ' the header. "Total for Region:" (17 characters) at size 10 is 17 *
                            ' 10 * 0.0085 = 1.445 wide.
                            sf.Width = Len(reportPartFieldName) * (reportSubTotalFontSize * 0.0085)

                            grpFooter.Controls.Add(sf)

                            'Textbox whose contents will be controlsource of the grouping....just the field value should be shown
                            tb = New DataDynamics.ActiveReports.TextBox
                            ' The group number in the name keeps these controls unique when
                            ' several levels group on different fields in the same report.
                            tb.Name = "GroupValue" & groupRow & reportGroupingFieldName
                            tb.Top = 0
                            tb.Left = sf.Left + sf.Width
                            tb.Width = reportPartWidth - tb.Left
                            tb.CanGrow = True
                            tb.CanShrink = True
                            tb.MultiLine = True
                            tb.DataField = reportGroupingFieldName
                            tb.Alignment = DataDynamics.ActiveReports.TextAlignment.Left
                            tb.VerticalAlignment = DataDynamics.ActiveReports.VerticalTextAlignment.Top
                            If exportType = ReportingManager_Export_Type.Excel Then
                                tb.WordWrap = False
                            End If
                            ' The footer value is formatted from the schema type of the grouping
                            ' field, not from the view settings used in the header.
                            Select Case schemaObj(reportGroupingFieldName)
                                Case "numeric", "money", "number"
                                    tb.OutputFormat = NUMERIC_RATE_2
                                Case "date"
                                    If exportType = ReportingManager_Export_Type.Excel Then
                                        tb.OutputFormat = "M/d/yyyy"
                                    Else
                                        tb.OutputFormat = DATE_OUTPUT_FORMAT
                                    End If
                            End Select
                            grpFooter.Controls.Add(tb)

                            'Do the footer fields
                            fieldLocation = 0
                            ' Every displayed field takes one column slot, in the same order and
                            ' width as the printed columns, so that each sum lines up under its
                            ' column.
                            For Each footerField In rptFields("children")
                                If footerField("display") = 1 Then
                                    If footerField("subTotal") = "1" Then
                                        reportPartFieldName = footerField("name")
                                        reportPartHeading = footerField("displayHeading")
                                        reportPartFieldName = reportPartFieldName.Replace("-", "_")
                                        reportPartFieldName = reportPartFieldName.Replace(" ", "_")
                                        tb = New DataDynamics.ActiveReports.TextBox
                                        tb.Name = "GroupFooter" & groupRow & reportPartHeading
                                        ' The boxes sit at 0.18, below the "Total for" line that
                                        ' starts at 0, and have a solid black top border that acts
                                        ' as the underline above the totals.
                                        tb.Top = 0.18
                                        tb.Left = CSng(fieldLocation)
                                        ' The 0.01 trimmed from each printed width leaves a small
                                        ' gap between neighbouring total boxes.
                                        tb.Width = footerField("printWidth") - 0.01
                                        tb.Height = 0.15
                                        tb.Value = 0
                                        tb.CanGrow = True
                                        tb.CanShrink = False
                                        tb.MultiLine = True
                                        tb.Border.TopColor = Color.Black
                                        tb.Border.TopStyle = BorderLineStyle.Solid
                                        tb.Alignment = getColumnAlignment(footerField("dataType"))

                                        'Do Formatting...
                                        tb.OutputFormat = NUMERIC_RATE_2
                                        tb.DataField = reportPartFieldName
                                        ' The box sums its field over the records of this level's
                                        ' group and resets at each new group, because SummaryGroup
                                        ' names this group's header.
                                        tb.SummaryFunc = DataDynamics.ActiveReports.SummaryFunc.Sum
                                        tb.SummaryGroup = "GroupHeader" & groupRow
                                        tb.SummaryRunning = DataDynamics.ActiveReports.SummaryRunning.Group
                                        tb.SummaryType = DataDynamics.ActiveReports.SummaryType.SubTotal
                                        If exportType = ReportingManager_Export_Type.Excel Then
                                            tb.WordWrap = False
                                        End If
                                        grpFooter.Controls.Add(tb)
                                    Else
                                        'Add an empty label to make sure the increment is correct
                                        sf = New DataDynamics.ActiveReports.Label
                                        sf.Top = 0.18
                                        sf.Left = CSng(fieldLocation)
                                        sf.Width = footerField("printWidth") - 0.01
                                        sf.Height = 0.15
                                        If exportType = ReportingManager_Export_Type.Excel Then
                                            sf.Text = "PlaceHolder"
                                            sf.Visible = False
                                        Else
                                            sf.Text = ""
                                        End If
                                        sf.Border.TopColor = Color.Black
                                        sf.Border.TopStyle = BorderLineStyle.Solid
                                        If exportType = ReportingManager_Export_Type.Excel Then
                                            sf.WordWrap = False
                                        End If
                                        grpFooter.Controls.Add(sf)
                                    End If
                                    ' The next column starts where this one ends. With printWidths
                                    ' 1.5 and 2, the second box sits at 1.5 and is 1.99 wide.
                                    fieldLocation += Convert.ToDecimal(footerField("printWidth"))
                                End If
                            Next
                        End If
                    Next

                Else
                    ' Groups that do not ask for subtotals get no footer content, and their footer
                    ' is hidden entirely.
                    grpFooter.Visible = False
                End If
            Next

        End Sub

    End Class
End Namespace
