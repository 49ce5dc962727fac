' Builds the invoice report's subtotal groups and styles each detail record on an ActiveReports
' section report. createSubtotalGroup adds a hidden group header keyed on a SubtotalSubject field
' for one nesting level. It fills the matching footer with summing copies of subtotal-enabled
' textboxes and with subject captions, both styled from per-level layout config keys.
' detailSection_Format runs for each detail record: it reads LineLevel to indent subject
' textboxes, picks the Level(n+1) font, bold, italic, colour and suppress-value settings, then
' passes the line key list to the breakout routines. Both paths look up layout by control name and
' reuse the defaultFont and defaultColor class fields.
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.SectionReportModel
Imports GALTEVIO.Reports.Framework.ReportDesigner

Namespace Reports.DesignerReports
Partial Public Class Invoice
	Inherits DesignerReportBase

	''' <summary>
	''' Adds one subtotal nesting level named by LineLevel, so SubtotalGH2/SubtotalGF2 for level 2,
	''' and wires its header and footer controls.
	''' </summary>
	Private Sub createSubtotalGroup(ByVal LineLevel As Integer)

		Dim fieldTextbox As GrapeCity.ActiveReports.SectionReportModel.TextBox
		Dim hiddenLabel As GrapeCity.ActiveReports.SectionReportModel.Label

		' Source controls: textboxes whose ShowSubtotal config is True become summed footer
		' copies, and Detail textboxes bound to LineSubject become footer captions.
		Dim tbList As Array = getFieldsByConfigData("ShowSubtotal", True, Nothing)
		Dim sectionDetail As GrapeCity.ActiveReports.SectionReportModel.Section = getSection("Detail")
		Dim sectionFields As Array = getSectionFieldsByDataField(sectionDetail, "LineSubject")

		'Insert grouping
		report.Sections.InsertGroupHF("SubtotalGH" & LineLevel.ToString, "SubtotalGF" & LineLevel.ToString)

		Dim subtotalHeader As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
		Dim subtotalFooter As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
		' Keeps the inserted sections in per-level class fields; any level other than 1 to 4,
		' including 0 or 6, goes to the level-5 fields.
		Select Case LineLevel
			Case 1
				subtotalHeader1 = report.Sections("SubtotalGH" & LineLevel.ToString)
				subtotalFooter1 = report.Sections("SubtotalGF" & LineLevel.ToString)
				subtotalHeader = subtotalHeader1
				subtotalFooter = subtotalFooter1
			Case 2
				subtotalHeader2 = report.Sections("SubtotalGH" & LineLevel.ToString)
				subtotalFooter2 = report.Sections("SubtotalGF" & LineLevel.ToString)
				subtotalHeader = subtotalHeader2
				subtotalFooter = subtotalFooter2
			Case 3
				subtotalHeader3 = report.Sections("SubtotalGH" & LineLevel.ToString)
				subtotalFooter3 = report.Sections("SubtotalGF" & LineLevel.ToString)
				subtotalHeader = subtotalHeader3
				subtotalFooter = subtotalFooter3
			Case 4
				subtotalHeader4 = report.Sections("SubtotalGH" & LineLevel.ToString)
				subtotalFooter4 = report.Sections("SubtotalGF" & LineLevel.ToString)
				subtotalHeader = subtotalHeader4
				subtotalFooter = subtotalFooter4
			Case Else
				subtotalHeader5 = report.Sections("SubtotalGH" & LineLevel.ToString)
				subtotalFooter5 = report.Sections("SubtotalGF" & LineLevel.ToString)
				subtotalHeader = subtotalHeader5
				subtotalFooter = subtotalFooter5
		End Select

		Dim layout As LayoutItem

		Dim fieldToggleFont As Boolean
		Dim fieldToggleItalic As Boolean
		Dim fieldFont As String
		Dim fieldColor As System.Drawing.Color

		Dim showSummary As Boolean
		Dim boldSummary As Boolean

		' The header only defines the group break, which happens whenever SubtotalSubject(n)
		' changes; it takes no space and is never shown.
		With subtotalHeader
			.DataField = "SubtotalSubject" & LineLevel.ToString
			.Height = 0
			.Visible = False
		End With
		' The footer gets invisible labels bound to the indent, line level and group level fields
		' so those values are present in the footer; SubtotalGroupLevel also gets the level number
		' as a fixed value.
		With subtotalFooter
			.CanGrow = True
			.CanShrink = True
			.BackColor = sectionDetail.BackColor
			hiddenLabel = New GrapeCity.ActiveReports.SectionReportModel.Label
			With hiddenLabel
				.DataField = "SubtotalSubjectIndentWidth"
				.Visible = False
			End With
			.Controls.Add(hiddenLabel)

			hiddenLabel = New GrapeCity.ActiveReports.SectionReportModel.Label
			With hiddenLabel
				.DataField = "SubtotalAmountIndentWidth"
				.Visible = False
			End With
			.Controls.Add(hiddenLabel)

			hiddenLabel = New GrapeCity.ActiveReports.SectionReportModel.Label
			With hiddenLabel
				.DataField = "SubtotalLineLevel"
				.Visible = False
			End With
			.Controls.Add(hiddenLabel)

			hiddenLabel = New GrapeCity.ActiveReports.SectionReportModel.Label
			With hiddenLabel
				.DataField = "SubtotalGroupLevel"
				.Value = LineLevel.ToString
				.Visible = False
			End With
			.Controls.Add(hiddenLabel)

			' hidden tbDataFields for total of lines of previous grouping levels
			For i As Integer = 1 To 5
				' Binds every level's subject and line type field, 1 to 5, into this footer,
				' whatever LineLevel is.
				hiddenLabel = New GrapeCity.ActiveReports.SectionReportModel.Label
				With hiddenLabel
					.DataField = "SubtotalSubject" & i.ToString
					.Visible = False
				End With
				.Controls.Add(hiddenLabel)
				hiddenLabel = New GrapeCity.ActiveReports.SectionReportModel.Label
				With hiddenLabel
					.DataField = "SubtotalLineType" & i.ToString
					.Visible = False
				End With
				.Controls.Add(hiddenLabel)
			Next
		End With

		' Each copy keeps the source textbox's position, size, format and data field, so footer
		' totals line up under their detail columns.
		For Each tb As GrapeCity.ActiveReports.SectionReportModel.TextBox In tbList
			layout = getControlLayoutProperties(tb.Name)

			' A Level(n)TextColor above zero is converted with intToColor; a blank or zero value
			' falls back to the source colour. For example, a blank Level2TextColor leaves
			' tb.ForeColor.
			fieldColor = IIf(OverrideBlank(layout.configData("Level" & LineLevel.ToString & "TextColor"), 0, "") > 0, ReportDesignerUtils.intToColor(OverrideBlank(layout.configData("Level" & LineLevel.ToString & "TextColor"), 0, ""), -1, 255), tb.ForeColor)

			fieldTextbox = New GrapeCity.ActiveReports.SectionReportModel.TextBox
			With fieldTextbox
				.Name = tb.Name & "_subtotal" & LineLevel.ToString
				.Alignment = tb.Alignment
				.BackColor = tb.BackColor
				.Border.TopStyle = BorderLineStyle.Solid
				.Bounds = tb.Bounds
				.CanGrow = True
				.CanShrink = tb.CanShrink
				.DataField = tb.DataField
				.Font = tb.Font
				.ForeColor = fieldColor
				.Height = tb.Height
				.Left = tb.Left
				.Top = 0
				.OutputFormat = tb.OutputFormat
				' Sum with SubTotal on the SubtotalGH(n) group gives a running sum of DataField
				' that restarts at each break of that level's header.
				.SummaryFunc = SummaryFunc.Sum
				.SummaryGroup = "SubtotalGH" & LineLevel.ToString
				.SummaryType = SummaryType.SubTotal
				.Padding = tb.Padding
				.Tag = "subtotal"
			End With
			subtotalFooter.Controls.Add(fieldTextbox)
		Next

		' Subject captions show the group's SubtotalSubject(n) text in place of the line subject,
		' at the same position.
		For Each tb As GrapeCity.ActiveReports.SectionReportModel.TextBox In sectionFields
			fieldTextbox = New GrapeCity.ActiveReports.SectionReportModel.TextBox
			layout = getControlLayoutProperties(tb.Name)

			'summary
			showSummary = OverrideBlank(layout.configData("BoldSummary"), False, "")
			boldSummary = OverrideBlank(layout.configData("Level" & LineLevel.ToString & "Bold"), False, "")

			' Bold when either Level(n)Bold or the control's own layout bold is set; italic works
			' the same way with Level(n)Italic.
			fieldToggleFont = (boldSummary Or layout.fontBold)
			fieldToggleItalic = (layout.fontItalic Or OverrideBlank(layout.configData("Level" & LineLevel.ToString & "Italic"), False, ""))
			fieldFont = OverrideBlank(layout.configData("Level" & LineLevel.ToString & "Font"), tb.Font.Name)
			fieldColor = IIf(OverrideBlank(layout.configData("Level" & LineLevel.ToString & "TextColor"), 0, "") > 0, ReportDesignerUtils.intToColor(OverrideBlank(layout.configData("Level" & LineLevel.ToString & "TextColor"), 0, ""), -1, 255), tb.ForeColor)


			With fieldTextbox
				.Name = tb.Name & "_subtotal" & LineLevel.ToString
				.Alignment = tb.Alignment
				.BackColor = tb.BackColor
				.Bounds = tb.Bounds
				.CanGrow = True
				.CanShrink = tb.CanShrink
				' Bound to the same field the header groups on, so the caption shows the subject
				' whose lines were just totalled.
				.DataField = "SubtotalSubject" & LineLevel.ToString
				.Font = getFont(fieldFont, tb.Font.Size, fieldToggleFont, fieldToggleItalic, tb.Font.Underline)
				.ForeColor = fieldColor
				.Height = tb.Height
				.Left = tb.Left
				.Top = 0
				.OutputFormat = tb.OutputFormat
				.Padding = tb.Padding
				.Tag = "subtotalSubject"
			End With
			subtotalFooter.Controls.Add(fieldTextbox)
		Next
	End Sub

	''' <summary>
	''' Runs per detail record and restyles the live Detail controls, so every style value must be
	''' recomputed on every record.
	''' </summary>
	Protected Overrides Sub detailSection_Format(sender As Object, e As EventArgs)
		Dim invoiceDisplayOption As DesignerReportBase.DisplayOption = OverrideBlank(Fields("DisplayOption").Value, DesignerReportBase.DisplayOption.InvoicePo, "")
		' Uses InvoiceLineKeyArray when present, else the single InvoiceLineKey, else "0".
		Dim invoiceLineKeyList As String = OverrideBlank(Fields("InvoiceLineKeyArray").Value, OverrideBlank(Fields("InvoiceLineKey").Value, "0"))

		Dim sectionDetail As GrapeCity.ActiveReports.SectionReportModel.Section = getSection("Detail")

		Dim fieldTextbox As GrapeCity.ActiveReports.SectionReportModel.TextBox
		Dim sectionFields As Array = getSectionFieldsByDataField(sender, "LineSubject")
		Dim showSubtotalTbList As Array = getFieldsByConfigData("ShowSubtotal", True, Nothing)
		Dim suppressValueSubtotalTbList As Array
		Dim notShowSubtotalTbList As Array = getFieldsByConfigData("ShowSubtotal", False, Nothing)
		Dim SubtotalRelatedTextboxes As New ArrayList
		Dim layout As LayoutItem

		Dim fieldIndentWidth As Single
		'Formatting
		Dim showSummary As Boolean
		Dim boldSummary As Boolean

		Dim fieldToggleFont As Boolean
		Dim fieldToggleItalic As Boolean
		Dim fieldFont As String
		Dim fieldColor As System.Drawing.Color


		perfLog("Invoice FORMAT DETAIL START", invoiceKey, "detailSection_Format", 3, 0, 0, 0)
		' reset SubtotalXXXIndentWidth textbox values
		resetControlProperties(sectionDetail)

		' A blank LineLevel counts as 0. Style keys use lineLevel + 1, so a level-0 line reads
		' Level1Bold, Level1Font and the like.
		Dim lineLevel As Integer = OverrideBlank(Fields("LineLevel").Value, 0, "")

		For i As Integer = 0 To sectionFields.Length - 1
			fieldTextbox = sectionFields(i)
			defaultFont = fieldTextbox.Font
			' The colour is rebuilt from its ARGB parts and kept with the font in class fields as
			' the fallback for this control.
			defaultColor = System.Drawing.Color.FromArgb(fieldTextbox.ForeColor.A, fieldTextbox.ForeColor.R, fieldTextbox.ForeColor.G, fieldTextbox.ForeColor.B)
			layout = getControlLayoutProperties(fieldTextbox.Name)

			'Indent subtotal length
			If InStr(0.25, ",") > 0 Then
				' InStr(0.25, ",") converts 0.25 to text in the current culture; when that text
				' holds a comma, the config value's periods become commas before the conversion to
				' Single.
				fieldIndentWidth = OverrideBlank(layout.configData("IndentWidth"), 0.0, "", 2).ToString.Replace(".", ",")
			Else
				fieldIndentWidth = OverrideBlank(layout.configData("IndentWidth"), 0.0, "", 2)
			End If
			' Each pass overwrites this field, so it ends up holding the IndentWidth of the last
			' LineSubject textbox.
			Fields("SubtotalSubjectIndentWidth").Value = fieldIndentWidth

			'Bold summary
			showSummary = OverrideBlank(layout.configData("BoldSummary"), False, "")
			boldSummary = OverrideBlank(layout.configData("Level" & (lineLevel + 1).ToString & "Bold"), False, "")

			'Bold if the directive was given OR if the control is already set to bold
			fieldToggleFont = (OverrideBlank(Fields("LineType").Value, 0, "") = 1 And showSummary) Or boldSummary Or layout.fontBold
			' Bold also applies when LineType is 1 and BoldSummary is set, besides the level bold
			' key and the control's own bold.
			fieldToggleItalic = (layout.fontItalic Or OverrideBlank(layout.configData("Level" & (lineLevel + 1).ToString & "Italic"), False, ""))
			fieldFont = OverrideBlank(layout.configData("Level" & (lineLevel + 1).ToString & "Font"), defaultFont.Name)
			fieldColor = IIf(OverrideBlank(layout.configData("Level" & (lineLevel + 1).ToString & "TextColor"), 0, "") > 0, ReportDesignerUtils.intToColor(OverrideBlank(layout.configData("Level" & (lineLevel + 1).ToString & "TextColor"), 0, ""), -1, 255), defaultColor)

			'indent each sectionField a set amount based on LineSubjectLevel
			indentControl(fieldTextbox, lineLevel * fieldIndentWidth, layout, False)
			' Indent is lineLevel times IndentWidth; for example, level 2 with IndentWidth 0.25
			' indents by 0.5.
			fieldTextbox.Font = getFont(fieldFont, fieldTextbox.Font.Size, fieldToggleFont, fieldToggleItalic, fieldTextbox.Font.Underline)
			fieldTextbox.ForeColor = fieldColor
		Next

		'empty data values for tbs configured to SuppressValue
		suppressValueSubtotalTbList = getFieldsByConfigData("Level" & (lineLevel + 1).ToString & "SuppressValue", True, Nothing)
		' Textboxes whose Level(n+1)SuppressValue is True get a null value, so they print nothing
		' on this record.
		For i As Integer = 0 To suppressValueSubtotalTbList.Length - 1
			fieldTextbox = suppressValueSubtotalTbList(i)
			fieldTextbox.Value = DBNull.Value
		Next

		' Applies the same level styling to textboxes with ShowSubtotal either True or False; from
		' the False list only controls whose type name is exactly TextBox are added.
		For Each fieldTextbox In showSubtotalTbList
			SubtotalRelatedTextboxes.Add(fieldTextbox)
		Next

		For Each ctl In notShowSubtotalTbList
			If ctl.GetType.Name = "TextBox" Then
				SubtotalRelatedTextboxes.Add(ctl)
			End If
		Next

		For Each fieldTextbox In SubtotalRelatedTextboxes
			defaultFont = fieldTextbox.Font
			defaultColor = System.Drawing.Color.FromArgb(fieldTextbox.ForeColor.A, fieldTextbox.ForeColor.R, fieldTextbox.ForeColor.G, fieldTextbox.ForeColor.B)
			layout = getControlLayoutProperties(fieldTextbox.Name)

			'Indent subtotal length
			If InStr(0.25, ",") > 0 Then
				fieldIndentWidth = OverrideBlank(layout.configData("OffsetWidth"), 0.0, "", 2).ToString.Replace(".", ",")
			Else
				fieldIndentWidth = OverrideBlank(layout.configData("OffsetWidth"), 0.0, "", 2)
			End If
			' As with the subject indent, the last textbox processed decides the value of
			' SubtotalAmountIndentWidth.
			Fields("SubtotalAmountIndentWidth").Value = fieldIndentWidth

			'Bold summary
			showSummary = OverrideBlank(layout.configData("BoldSummary"), False, "")
			boldSummary = OverrideBlank(layout.configData("Level" & (lineLevel + 1).ToString & "Bold"), False, "")

			'Bold if the directive was given OR if the control is already set to bold
			fieldToggleFont = (OverrideBlank(Fields("LineType").Value, 0, "") = 1 And showSummary) Or boldSummary Or layout.fontBold
			fieldToggleItalic = (layout.fontItalic Or OverrideBlank(layout.configData("Level" & (lineLevel + 1).ToString & "Italic"), False, ""))
			fieldFont = OverrideBlank(layout.configData("Level" & (lineLevel + 1).ToString & "Font"), fieldTextbox.Font.Name)
			fieldColor = IIf(OverrideBlank(layout.configData("Level" & (lineLevel + 1).ToString & "TextColor"), 0, "") > 0, ReportDesignerUtils.intToColor(OverrideBlank(layout.configData("Level" & (lineLevel + 1).ToString & "TextColor"), 0, ""), -1, 255), defaultColor)

			fieldTextbox.Font = getFont(fieldFont, fieldTextbox.Font.Size, fieldToggleFont, fieldToggleItalic, fieldTextbox.Font.Underline)
			fieldTextbox.ForeColor = fieldColor
		Next

		' Each breakout routine receives the line key list, and all but the first also receive the
		' display option, after the core styling is done.
		otherTaxesBreakout_Detail(invoiceLineKeyList)
		allTaxesBreakout_Detail(invoiceDisplayOption, invoiceLineKeyList)
		expensesBreakout_Detail(invoiceDisplayOption, invoiceLineKeyList)
		timeBreakout_Detail(invoiceDisplayOption, invoiceLineKeyList)
		broadcastOrderBreakout_Detail(invoiceDisplayOption, invoiceLineKeyList)
		insertionOrderBreakout_Detail(invoiceDisplayOption, invoiceLineKeyList)

		' Header lines under the DetailByDate option hide their amount textboxes; other records
		' leave Visible unchanged.
		If Fields("LineType").Value = DesignerReportBase.LineType.Header And
		Fields("DisplayOption").Value = DesignerReportBase.DisplayOption.DetailByDate Then
			For Each ctl As GrapeCity.ActiveReports.SectionReportModel.ARControl In sender.Controls
				If TypeOf ctl Is GrapeCity.ActiveReports.SectionReportModel.TextBox Then
					fieldTextbox = ctl
					' Only textboxes bound to ExpenseAmount, LaborAmount, TotalAmount or
					' NetExpenseAmount are hidden.
					If fieldTextbox.DataField = "ExpenseAmount" Or fieldTextbox.DataField = "LaborAmount" Or fieldTextbox.DataField = "TotalAmount" Or fieldTextbox.DataField = "NetExpenseAmount" Then
						fieldTextbox.Visible = False
					End If
				End If
			Next
		End If

		perfLog("Invoice FORMAT DETAIL COMPLETE", invoiceKey, "detailSection_Format", 3, 9999, 0, 0)
	End Sub

	''' <summary>
	''' Maps a grouping alias to the data field the report groups on; Station and Publication share
	''' StationName.
	''' </summary>
	Private Function groupFieldTranslation(ByRef fieldAlias As String) As String
		Dim fieldTranslation As String = ""
		Select Case fieldAlias
			Case "Vendor"
				fieldTranslation = "VendorName"
			Case "Estimate"
				fieldTranslation = "EstimateName"
			Case "Item"
				fieldTranslation = "ItemName"
			Case "Division"
				fieldTranslation = "ClientDivision"
			Case "Product"
				fieldTranslation = "ClientProduct"
			Case "Market"
				fieldTranslation = "MarketName"
			Case "Station", "Publication"
				fieldTranslation = "StationName"
			Case "Month"
				fieldTranslation = "DetailOrderDateMonthName"
			Case "Month and Year"
				fieldTranslation = "DetailOrderDateMonthYear"
		End Select
		' Any alias not listed returns an empty string.
		Return fieldTranslation
	End Function

End Class
End Namespace
