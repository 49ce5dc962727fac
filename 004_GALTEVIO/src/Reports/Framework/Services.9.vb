' Builds the layout of an ActiveReports section report from XML field and group definitions held
' in shared class state (rpt, rptFields, rptGroups, rptView, rptAdvancedOptions, exportType).
' setupRptGrouping inserts one group header/footer pair per "group" element, giving each header a
' label and a bound value box, and giving subtotal groups a footer row of summed boxes.
' setupRptPageHeader sets orientation, print width and titles, then lays out one heading box per
' displayed field. Both walk the displayed fields in the same document order and advance by each
' field's full printWidth, so footer subtotal cells sit directly under their page header columns.
Option Explicit On

Imports CRG = GrapeCity.ActiveReports
Imports System.Data.SqlClient
Imports System.Math
Imports System.Xml
Imports com.ms.com
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.SharedTypes
Imports GALTEVIO.Reports.Framework

Namespace Reports.Framework
Partial Public Class Services
    Inherits RemoteObjectHandler


''' <summary>
''' Each group nests inside the previous one: its header and footer are indented by its 1-based
''' position and summed per header break, and its value box runs to the print width chosen below,
''' not to rpt.PrintWidth.
''' </summary>
Private Sub setupRptGrouping()
    Dim strFieldName As String = ""
    Dim strFieldHeading As String = ""
    Dim strGroupName As String
    Dim rptFieldsNode As XmlNode = Nothing
    Dim rptgroupheader As CRG.SectionReportModel.GroupHeader
    Dim rptgroupFooter As CRG.SectionReportModel.GroupFooter
    Dim strGroupHeading As String = ""
    Dim strGroupFieldName As String = ""
    Dim strTotalText As String
    Dim strFormat As String
    Dim intDecimalPlaces As Integer
    Dim lblGroup As CRG.SectionReportModel.Label
    Dim txtGroup As CRG.SectionReportModel.TextBox
    Dim counter As Integer
    Dim counter2 As Int16 = 1
    Dim fieldCounter As Long
    Dim colorConverter As New System.Drawing.ColorConverter
    ' Right edge for the group value boxes, which stretch from after their label up to this width;
    ' it mirrors the orientation choice that setupRptPageHeader applies to rpt.PrintWidth.
    Dim maxPrintWidth As Double
    Dim intReportNamePrintWidth As Decimal
    Dim intLabelLeftPosition As Decimal

    Dim strColumnName As String
    Dim strColumnHeading As String
    Dim strDataType As String
    Dim intPrintWidth As Decimal
    Dim xmlFieldNode As XmlNode
    Dim xmlGroups As XmlNode

    '===================================================
    'determines max print width based on page orientation
    If Not rptAdvancedOptions Is Nothing Then
        ' Excel export always gets the wide 10 layout, whatever orientation is stored.
        If exportType = ReportRunManager.exportType.EXCEL Then
            maxPrintWidth = 10
        Else
            ' A missing orientation value is treated as 0, which means portrait.
            If OverrideNull(rptAdvancedOptions.Item("orientation"), 0) = 0 Then
                'Default to portrait orientation
                maxPrintWidth = 7.5
            Else
                maxPrintWidth = 10
            End If
        End If
    Else
        'Default to landscape orientation
        maxPrintWidth = 10
    End If

    ' Indent step per nesting level: group 1 starts at 0, group 2 at 0.2, group 3 at 0.4.
    intLabelLeftPosition = 0.2

    counter = 0
    ' counter is the 1-based group index; the section lookups below rely on the pair inserted on
    ' this pass being named GroupHeaderN and GroupFooterN with the same N.
    For Each xmlFieldNode In rptGroups.SelectNodes("group")
        counter = counter + 1
        strGroupName = XMLGetAttrValue(CType(xmlFieldNode, XmlElement), "name")
        strGroupHeading = XMLGetAttrValue(CType(xmlFieldNode, XmlElement), "columnHeading")


        'setup group header and footer
        rpt.Sections.InsertGroupHF()

        ' Spaces become underscores so the group name can be matched as an element name in the
        ' view document.
        strFieldName = strGroupName.Replace(" ", "_")

        If Not IsNothing(rptView) Then
            rptFieldsNode = rptView.DocumentElement.SelectSingleNode(strFieldName)
        End If

        ' When the view has no matching element, the format is empty and decimals are 0, so a
        ' numeric group falls through to NUMERIC_RATE_2 below.
        If Not IsNothing(rptFieldsNode) Then
            strFormat = XMLGetAttrValue(CType(rptFieldsNode, XmlElement), "formatString")
            intDecimalPlaces = OverrideBlank(XMLGetAttrValue(CType(rptFieldsNode, XmlElement), "decimalPlaces"), 0)
        Else
            strFormat = ""
            intDecimalPlaces = 0
        End If

        rptgroupheader = rpt.Sections("GroupHeader" & CStr(counter))
        rptgroupFooter = rpt.Sections("GroupFooter" & CStr(counter))

        With rptgroupheader
            .DataField = strGroupName
            ' Repeats the group header at the top of each page the group spans.
            .RepeatStyle = CRG.SectionReportModel.RepeatStyle.OnPageIncludeNoDetail
            .CanGrow = True
            .CanShrink = True
            ' A blank pageBreak counts as 0; only the value 1 forces a page break before the
            ' group.
            Dim intPageBreak As Integer = OverrideBlank(XMLGetAttrValue(CType(xmlFieldNode, XmlElement), "pageBreak"), 0)
            If intPageBreak = 1 Then
                .NewPage = CRG.SectionReportModel.NewPage.Before
            End If

            ' A blank color defaults to black, and a bare hex value gets a "#" prefix, so "FF0000"
            ' becomes "#FF0000" while "0x..." and "#..." values pass through unchanged.
            Dim strReportColor As String = OverrideBlank(XMLGetAttrValue(CType(xmlFieldNode, XmlElement), "color"), "0x000000")
            If (strReportColor.IndexOf("0x") < 0 And strReportColor.IndexOf("#") < 0) Then
                strReportColor = "#" & strReportColor
            End If
            .BackColor = CType(colorConverter.ConvertFromString(strReportColor), System.Drawing.Color)

        End With

        With rptgroupFooter
            ' The height depends on whether any displayed field in the whole report is a subtotal
            ' field, not on this group's own subTotal flag; non-subtotal groups are hidden further
            ' down anyway.
            Dim rptSubTotalFld As XmlNodeList = rptFields.SelectNodes("field[@subTotal='1' and @display='1']")
            If rptSubTotalFld.Count > 0 Then
                .Height = 0.2
            Else
                .Height = 0
            End If

            .CanGrow = True
            .CanShrink = True
        End With


        With rptgroupheader.Controls
            lblGroup = New CRG.SectionReportModel.Label()
            strTotalText = strGroupHeading & ":"
            lblGroup.Text = strTotalText
            lblGroup.VerticalAlignment = GrapeCity.ActiveReports.Document.Section.VerticalTextAlignment.Bottom
            lblGroup.Top = 0
            lblGroup.Left = intLabelLeftPosition * (counter - 1)
            lblGroup.MultiLine = False
            lblGroup.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            ' Width is estimated from character count and font size; for example, "Region:" (7
            ' characters) at font size 10 gives 7 × 0.09 = 0.63.
            lblGroup.Width = Len(strTotalText) * (reportGroupFontSize * 0.009)
            .Add(lblGroup)

            txtGroup = New CRG.SectionReportModel.TextBox
            txtGroup.Name = "Group" & counter
            txtGroup.DataField = strGroupName
            txtGroup.Top = 0
            ' The value box starts just right of the label with a 0.005 gap and takes the
            ' remaining width up to maxPrintWidth.
            txtGroup.Left = lblGroup.Left + lblGroup.Width + 0.005
            txtGroup.Width = maxPrintWidth - txtGroup.Left
            txtGroup.VerticalAlignment = GrapeCity.ActiveReports.Document.Section.VerticalTextAlignment.Bottom
            If exportType = ReportRunManager.exportType.EXCEL Then
                txtGroup.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            End If
            ' The data type comes from the group element; types not listed here keep the text
            ' box's default output format.
            Select Case XMLGetAttrValue(CType(xmlFieldNode, XmlElement), "dataType")
                Case "numeric", "money", "decimal", "number"
                    Select Case strFormat
                        Case "integer"
                            txtGroup.OutputFormat = NUMERIC_INTEGER
                        Case "rate"
                            ' Only 4 decimal places selects the four-place rate format; 0, 3 and
                            ' any other value all use the three-place one.
                            Select Case intDecimalPlaces
                                Case 0
                                    txtGroup.OutputFormat = NUMERIC_RATE_3
                                Case 3
                                    txtGroup.OutputFormat = NUMERIC_RATE_3
                                Case 4
                                    txtGroup.OutputFormat = NUMERIC_RATE_4
                                Case Else
                                    txtGroup.OutputFormat = NUMERIC_RATE_3
                            End Select
                        Case Else
                            txtGroup.OutputFormat = NUMERIC_RATE_2
                    End Select
                Case "date"
                    Select Case strFormat
                        Case "ShortTime", "LocalTime"
                            'now(), local time
                            txtGroup.OutputFormat = TIME_OUTPUT_FORMAT
                        Case "ShortDateTime", "LocalDateTime"
                            'now(), local time
                            txtGroup.OutputFormat = DATETIME_OUTPUT_FORMAT
                        Case Else
                            If exportType = ReportRunManager.exportType.EXCEL Then
                                ' Excel export gets a fixed M/d/yyyy pattern instead of the shared
                                ' date format.
                                txtGroup.OutputFormat = "M/d/yyyy"
                            Else
                                txtGroup.OutputFormat = DATE_OUTPUT_FORMAT
                            End If
                    End Select
            End Select
            .Add(txtGroup)
            counter2 = counter2 + 1
        End With

        ' The subtotal footer is filled only when this group asks for subtotals and at least one
        ' displayed field is a subtotal field; a subtotal group with no such field keeps a visible
        ' but empty zero-height footer.
        If XMLGetAttrValue(CType(xmlFieldNode, XmlElement), "subTotal") = "1" Then
            Dim rptSubTotalFld As XmlNodeList = rptFields.SelectNodes("field[@subTotal='1' and @display='1']")

            If rptSubTotalFld.Count > 0 Then

                With rptgroupFooter

                    lblGroup = New CRG.SectionReportModel.Label()
                    strTotalText = "Total for " & strGroupHeading & ":"
                    lblGroup.Text = strTotalText
                    lblGroup.VerticalAlignment = GrapeCity.ActiveReports.Document.Section.VerticalTextAlignment.Top
                    lblGroup.Top = 0
                    lblGroup.Left = intLabelLeftPosition * (counter - 1)
                    lblGroup.MultiLine = False
                    lblGroup.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
                    ' Uses a slightly smaller per-character factor (0.0085) than the header label,
                    ' sized from the subtotal font.
                    lblGroup.Width = Len(strTotalText) * (reportSubTotalFontSize * 0.0085)
                    .Controls.Add(lblGroup)

                    txtGroup = New CRG.SectionReportModel.TextBox
                    txtGroup.Name = "GroupValue" & counter
                    txtGroup.Top = 0
                    ' Unlike the header, no gap is added between this label and its value box.
                    txtGroup.Left = lblGroup.Left + lblGroup.Width
                    txtGroup.Width = maxPrintWidth - txtGroup.Left
                    txtGroup.CanGrow = True
                    txtGroup.CanShrink = True
                    txtGroup.MultiLine = True
                    txtGroup.DataField = strGroupName
                    txtGroup.Alignment = CRG.Document.Section.TextAlignment.Left
                    txtGroup.VerticalAlignment = GrapeCity.ActiveReports.Document.Section.VerticalTextAlignment.Top
                    If exportType = ReportRunManager.exportType.EXCEL Then txtGroup.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
                    ' Here the format comes from schemaObj rather than the group's dataType, and
                    ' "decimal" is not in the numeric list, so it gets no numeric format.
                    Select Case schemaObj(strGroupName)
                        Case "numeric", "money", "number"
                            txtGroup.OutputFormat = NUMERIC_RATE_2
                        Case "date"
                            If exportType = ReportRunManager.exportType.EXCEL Then
                                txtGroup.OutputFormat = "M/d/yyyy"
                            Else
                                txtGroup.OutputFormat = DATE_OUTPUT_FORMAT
                            End If
                    End Select
                    .Controls.Add(txtGroup)

                    ' Running left offset for the subtotal row, rebuilt for each group footer.
                    intReportNamePrintWidth = 0
                    fieldCounter = 0

                    ' All displayed fields are walked, not only subtotal ones, so every cell's
                    ' left edge matches its page header column.
                    For Each xmlSubTotalNode As XmlNode In rptFields.SelectNodes("field[@display='1']")
                        fieldCounter = fieldCounter + 1

                        If XMLGetAttrValue(CType(xmlSubTotalNode, XmlElement), "subTotal") = "1" Then
                            strFieldName = XMLGetAttrValue(CType(xmlSubTotalNode, XmlElement), "name")
                            strFieldHeading = XMLGetAttrValue(CType(xmlSubTotalNode, XmlElement), "displayHeading")

                            txtGroup = New CRG.SectionReportModel.TextBox
                            ' The name combines field position, group index and the sanitized
                            ' field name so boxes stay distinct across groups; for example, field
                            ' 3 "Net Amount" in group 2 becomes "GroupFooter3_2Net_Amount".
                            txtGroup.Name = "GroupFooter" & fieldCounter & "_" & counter & strFieldName.Replace("-", "_").Replace(" ", "_")
                            ' Placed at 0.18, below the 0.2-high group total line, so the summed
                            ' cells form a second row.
                            txtGroup.Top = 0.18
                            txtGroup.Left = intReportNamePrintWidth
                            ' CDbl throws if a displayed field's printWidth is blank or not
                            ' numeric; 0.01 is trimmed to leave a gap between cells.
                            txtGroup.Width = CDbl(XMLGetAttrValue(CType(xmlSubTotalNode, XmlElement), "printWidth")) - 0.01
                            txtGroup.Height = 0.15
                            txtGroup.Value = 0
                            txtGroup.CanGrow = True
                            txtGroup.CanShrink = False
                            txtGroup.MultiLine = True
                            txtGroup.Border.TopColor = Drawing.Color.Black
                            txtGroup.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                            txtGroup.Alignment = getColumnAlignment(XMLGetAttrValue(CType(xmlSubTotalNode, XmlElement), "dataType"))
                            txtGroup.OutputFormat = NUMERIC_RATE_2
                            txtGroup.DataField = strFieldName
                            ' The sum runs over the details of the matching group header and
                            ' resets each time that header breaks.
                            txtGroup.SummaryFunc = CRG.SectionReportModel.SummaryFunc.Sum
                            txtGroup.SummaryGroup = "GroupHeader" & counter
                            txtGroup.SummaryRunning = CRG.SectionReportModel.SummaryRunning.Group
                            txtGroup.SummaryType = CRG.SectionReportModel.SummaryType.SubTotal
                            If exportType = ReportRunManager.exportType.EXCEL Then txtGroup.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
                            .Controls.Add(txtGroup)
                        Else
                            ' Columns without subtotals get an empty label so the top border rule
                            ' runs across the full row and later cells keep their positions.
                            lblGroup = New CRG.SectionReportModel.Label()
                            lblGroup.Top = 0.18
                            lblGroup.Left = intReportNamePrintWidth
                            lblGroup.Width = CDbl(XMLGetAttrValue(CType(xmlSubTotalNode, XmlElement), "printWidth")) - 0.01
                            lblGroup.Height = 0.15
                            If exportType = ReportRunManager.exportType.EXCEL Then
                                lblGroup.Text = "PlaceHolder"
                                lblGroup.Visible = False
                            Else
                                lblGroup.Text = ""
                            End If
                            lblGroup.Border.TopColor = Drawing.Color.Black
                            lblGroup.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                            'this is needed for CSV export (csvExport component builds the column headers based on the first section's collection of fields).  
                            'this will hide the "PlaceHolder."
                            If exportType = ReportRunManager.exportType.EXCEL Then lblGroup.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
                            .Controls.Add(lblGroup)
                        End If
                        ' Advances by the full printWidth, the same step setupRptPageHeader uses,
                        ' so cells stay under their headings.
                        intReportNamePrintWidth = intReportNamePrintWidth + Convert.ToDecimal(XMLGetAttrValue(CType(xmlSubTotalNode, XmlElement), "printWidth"))
                    Next

                End With


            End If
        Else
            ' Groups without subtotals show no footer at all.
            rptgroupFooter.Visible = False
        End If

    Next xmlFieldNode
End Sub

''' <summary>
''' Sets page orientation and print width, chooses title text by source, and lays out one single-row
''' heading box per displayed field, left to right in document order.
''' </summary>
Private Sub setupRptPageHeader()

    Dim mySql As String
    Dim strFieldName As String = ""
    Dim strFieldHeading As String = ""
    Dim strReportName As String
    Dim rptFieldsNode As XmlNode
    Dim rptLabel As CRG.SectionReportModel.TextBox
    Dim row As Int16

    Dim intReportNameRight As Decimal = 0
    Dim intReportNameBottom As Decimal = 0

    'page header
    If Not rptAdvancedOptions Is Nothing Then
        ' Same orientation rule as in setupRptGrouping, but there is no Excel special case here.
        If OverrideNull(rptAdvancedOptions.Item("orientation"), 0) = 0 Then
            'Default to portrait orientation
            rpt.PageSettings.Orientation = CRG.Document.Section.PageOrientation.Portrait
            rpt.PrintWidth = 7.5
        Else
            rpt.PageSettings.Orientation = CRG.Document.Section.PageOrientation.Landscape
            rpt.PrintWidth = 10
        End If
    Else
        'Default to landscape orientation
        rpt.PageSettings.Orientation = CRG.Document.Section.PageOrientation.Landscape
        rpt.PrintWidth = 10
    End If

    ' A positive reportKey takes both titles and alignments from the advanced options; otherwise
    ' only the main title is set, from the definition's displayName and left-aligned.
    If Not rptDef Is Nothing Then
        If reportKey > 0 Then

            rpt.title = OverrideNull(rptAdvancedOptions.Item("title"))
            rpt.titleAlignment = OverrideNull(rptAdvancedOptions.Item("titleAlignment"), 0)
            rpt.title2 = OverrideNull(rptAdvancedOptions.Item("subTitle"))
            rpt.titleAlignment2 = OverrideNull(rptAdvancedOptions.Item("subTitleAlignment"), 0)
        Else

            rpt.title = XMLGetAttrValue(rptDef.DocumentElement, "displayName")
            rpt.titleAlignment = CRG.Document.Section.TextAlignment.Left

        End If
    Else
        rpt.title = OverrideNull(rptAdvancedOptions.Item("title"))
        rpt.titleAlignment = OverrideNull(rptAdvancedOptions.Item("titleAlignment"), 0)
        rpt.title2 = OverrideNull(rptAdvancedOptions.Item("subTitle"))
        rpt.titleAlignment2 = OverrideNull(rptAdvancedOptions.Item("subTitleAlignment"), 0)
    End If

    intReportNameRight = 0

    Dim xmlFieldNode As XmlNode
    For Each xmlFieldNode In rptFields.SelectNodes("field[@display='1']")
        row = row + 1

        rptLabel = New CRG.SectionReportModel.TextBox()
        rptLabel.Name = "lbl" & row.ToString
        ' intReportNameBottom is never advanced, so every heading sits on the same top row.
        rptLabel.Top = intReportNameBottom
        rptLabel.Left = intReportNameRight
        'remove 0.03 so text can be longer.  only removing 0.01 from .02 in case reportname is the same as a columnheading.  if field name is the same as the reportname see if this line is the problem
        rptLabel.Width = Convert.ToDecimal(XMLGetAttrValue(CType(xmlFieldNode, XmlElement), "printWidth")) - 0.01

        ' For Excel, this one placeholder-style heading is replaced with the literal "Client
        ' Name".
        If exportType = ReportRunManager.exportType.EXCEL And XMLGetAttrValue(CType(xmlFieldNode, XmlElement), "displayHeading") = "*[client] Name" Then
            rptLabel.Text = "Client Name"
        Else
            rptLabel.Text = XMLGetAttrValue(CType(xmlFieldNode, XmlElement), "displayHeading")
        End If

        rptLabel.Height = 0.15
        rptLabel.VerticalAlignment = GrapeCity.ActiveReports.Document.Section.VerticalTextAlignment.Middle
        rptLabel.Alignment = getColumnAlignment(XMLGetAttrValue(CType(xmlFieldNode, XmlElement), "dataType"))
        ' Width plus 0.01 equals the field's printWidth; for example, widths 1.5 and 2.0 place
        ' boxes 1.49 wide at 0 and 1.99 wide at 1.5, and the next one at 3.5.
        intReportNameRight = intReportNameRight + rptLabel.Width + 0.01
        rptLabel.Tag = "heading"
        If exportType = ReportRunManager.exportType.EXCEL Then rptLabel.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
        rpt.PageHeader1.Controls.Add(rptLabel)

    Next xmlFieldNode

    ' Widens the page to fit all columns; for example, portrait 7.5 with columns totalling 8.2
    ' becomes 8.2, while narrower layouts keep the orientation width.
    If intReportNameRight > rpt.PrintWidth Then
        rpt.PrintWidth = intReportNameRight
    End If

End Sub

End Class
End Namespace
