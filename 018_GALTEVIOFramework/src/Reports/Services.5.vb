' Builds an ActiveReports layout from XML definitions kept in shared class state (rpt, rptFields,
' rptGroups, rptAdvancedOptions, exportType). setupRptPageHeader sets orientation, print width and
' titles, then places one heading box per displayed field from left to right. setupRptGrouping
' adds a header and footer pair for each group node. Each header gets a label and a value box, and
' each footer can get a row of summed boxes. Both methods step through the displayed fields in
' document order and advance by printWidth, so subtotal boxes line up under their column headings.
Imports System.Linq
Imports DataDynamics.ActiveReports.Document
Imports DataDynamics.ActiveReports
Imports DataDynamics.ActiveReports.Export.Xls
Imports DataDynamics.ActiveReports.Export.Pdf
Imports DataDynamics.ActiveReports.Export.Html
Imports System.Xml
Imports System.Drawing
Imports System.Collections
Imports System.Web
Imports System.Data.SqlClient

Namespace Reports
Partial Public Class Services
	Inherits RemoteObjectHandler

	''' <summary>
	''' Adds one group level per "group" node, in document order, and indents each level's label
	''' further to the right.
	''' </summary>
	Private Sub setupRptGrouping()
		Dim CurrentGroupField As XmlNode
		Dim nodeGroup As XmlNode
		Dim groupHeader As DataDynamics.ActiveReports.GroupHeader
		Dim groupFooter As DataDynamics.ActiveReports.GroupFooter
		Dim lbl As DataDynamics.ActiveReports.Label
		Dim txt As DataDynamics.ActiveReports.TextBox
		Dim i As Integer
		Dim groupLevel As Short
		Dim strSubTotalField As String = ""
		Dim strSubTotalDisplayHeading As String = ""
		Dim strGroupName As String
		Dim strFieldName As String = ""
		Dim strDisplayHeading As String = ""
		' Right edge, in report units, that the value boxes stretch to: 7.5 for portrait and 10
		' for landscape. It is also 10 when exportType is 4 or when no advanced options exist,
		' which matches the landscape default in setupRptPageHeader.
		Dim sweep As Double
		Dim leftPos As Decimal
		Dim groupWidth As Decimal
		Dim titleText As String
		Dim nodeField, nodeSub, oNode As XmlNode
		Dim iDecimals As Integer

		Dim converter As New ColorConverter

		If rptAdvancedOptions IsNot Nothing Then
			If exportType = 4 Then
				sweep = 10
			Else
				If Common.OverrideNull(rptAdvancedOptions("orientation"), 0) = 0 Then
					' Portrait
					sweep = 7.5
				Else
					' Landscape
					sweep = 10
				End If
			End If
		Else
			sweep = 10
		End If

		' Indent added per group level. For example, the third group's label starts at (3-1)*0.2 =
		' 0.4.
		groupWidth = 0.2D
		i = 0
		groupLevel = 1

		For Each nodeGroup In rptGroups.SelectNodes("group")
			i = i + 1

			strFieldName = Common.XMLGetAttrValue(nodeGroup, "name")
			strDisplayHeading = Common.XMLGetAttrValue(nodeGroup, "columnHeading")

			' The new sections are fetched by name as GroupHeader{i} and GroupFooter{i}, so i must
			' grow by exactly one per insertion, starting at 1.
			rpt.Sections.InsertGroupHF()

			' The field is looked up in rptView by an element name with spaces changed to
			' underscores, so "Due Date" becomes Due_Date.
			strGroupName = strFieldName.Replace(" ", "_")

			If Not IsNothing(rptView) Then
				CurrentGroupField = rptView.DocumentElement.SelectSingleNode(strGroupName)
			End If

			Dim formatString As String
			' When a matching view element exists, its formatString and decimalPlaces select the
			' numeric or date output format below; otherwise those values are blank and 0.
			If Not IsNothing(CurrentGroupField) Then
				formatString = Common.XMLGetAttrValue(CurrentGroupField, "formatString")
				iDecimals = Common.OverrideBlank(Common.XMLGetAttrValue(CurrentGroupField, "decimalPlaces"), 0)
			Else
				formatString = ""
				iDecimals = 0
			End If


			groupHeader = rpt.Sections("GroupHeader" & i)
			groupFooter = rpt.Sections("GroupFooter" & i)

			With groupHeader
				.DataField = strFieldName
				.RepeatStyle = 4

				.CanGrow = True
				.CanShrink = True

				Dim iPageBreak As Integer = Common.OverrideBlank(Common.XMLGetAttrValue(nodeGroup, "pageBreak"), 0)
				If iPageBreak = 1 Then
					.NewPage = 1
				End If

				' Black is used when no color is given. A bare hex value such as "FFCC00" gets a
				' "#" prefix so ColorConverter reads it as hex, while "0x…" and "#…" values pass
				' through unchanged.
				Dim sBackColor As String = Common.OverrideBlank(Common.XMLGetAttrValue(nodeGroup, "color"), "0x000000")
				If sBackColor.IndexOf("0x") < 0 And sBackColor.IndexOf("#") < 0 Then
					sBackColor = "#" & sBackColor
				End If

				.BackColor = converter.ConvertFromString(sBackColor)
			End With


			With groupFooter
				' The footer reserves 0.2 of height only when some displayed field is subtotalled;
				' otherwise it collapses to zero height.
				If rptFields.SelectNodes("field[@subTotal='1' and @display='1']").Count > 0 Then
					.Height = 0.2F
				Else
					.Height = 0
				End If
				.CanGrow = True
				.CanShrink = True
			End With

			With groupHeader.Controls
				lbl = New DataDynamics.ActiveReports.Label
				titleText = strDisplayHeading & ":"
				lbl.Text = titleText
				lbl.VerticalAlignment = VerticalTextAlignment.Bottom
				lbl.Top = 0
				lbl.Left = CType(i - 1, Decimal) * groupWidth
				lbl.MultiLine = False
				lbl.WordWrap = False
				' Label width is estimated from character count. A 10-character title at font size
				' 10 gives 10*10*0.009 = 0.9, and the value box then starts 0.005 to its right and
				' runs to sweep.
				lbl.Width = Len(titleText) * (reportGroupFontSize * 0.009)
				.Add(lbl)

				txt = New DataDynamics.ActiveReports.TextBox
				txt.Name = strFieldName
				txt.DataField = strFieldName
				txt.Top = 0
				txt.Left = lbl.Left + lbl.Width + 0.005
				txt.Width = sweep - txt.Left
				txt.VerticalAlignment = VerticalTextAlignment.Bottom
				If exportType = 4 Then
					txt.WordWrap = False
				End If
				' Other data types leave OutputFormat unset. For the "rate" format, 4 decimals
				' picks the 4-place format and every other count picks the 3-place one.
				Select Case Common.XMLGetAttrValue(nodeGroup, "dataType")
					Case "numeric", "money", "decimal", "number"
						Select Case formatString
							Case "integer"
								txt.OutputFormat = NUMERIC_INTEGER
							Case "rate"
								Select Case iDecimals
									Case 0
										txt.OutputFormat = NUMERIC_RATE_3
									Case 3
										txt.OutputFormat = NUMERIC_RATE_3
									Case 4
										txt.OutputFormat = NUMERIC_RATE_4
									Case Else
										txt.OutputFormat = NUMERIC_RATE_3
								End Select

							Case Else
								'numeric
								txt.OutputFormat = NUMERIC_RATE_2

						End Select

					Case "date"
						Select Case formatString
							Case "ShortTime"
								txt.OutputFormat = TIME_OUTPUT_FORMAT
							Case "LocalTime"
								txt.OutputFormat = TIME_OUTPUT_FORMAT
							Case "ShortDateTime"
								txt.OutputFormat = DATETIME_OUTPUT_FORMAT
							Case "LocalDateTime"
								txt.OutputFormat = DATETIME_OUTPUT_FORMAT
							Case Else
								If exportType = 4 Then
									txt.OutputFormat = "M/d/yyyy"
								Else
									txt.OutputFormat = DATE_OUTPUT_FORMAT
								End If
						End Select
				End Select

				.Add(txt)
			End With ' groupHeader.controls

			' Now do the sub-total field - - if present
			If Common.XMLGetAttrValue(nodeGroup, "subTotal") = "1" Then
				' The footer is filled only if this group asks for a subtotal and at least one
				' displayed field is subtotalled. A group without subTotal="1" gets a hidden
				' footer instead.
				If rptFields.SelectNodes("field[@subTotal='1' and @display='1']").Count > 0 Then
					lbl = New DataDynamics.ActiveReports.Label
					titleText = "Total for " & strDisplayHeading & ":"
					lbl.Text = titleText
					lbl.VerticalAlignment = VerticalTextAlignment.Top
					lbl.Top = 0
					lbl.Left = CType(i - 1, Decimal) * groupWidth
					lbl.MultiLine = False
					lbl.WordWrap = False
					lbl.Width = Len(titleText) * (reportSubTotalFontSize * 0.0085)
					groupFooter.Controls.Add(lbl)

					txt = New DataDynamics.ActiveReports.TextBox
					' The group index is included in the name to keep it distinct when several
					' levels share a field.
					txt.Name = "GroupValue" & i & strFieldName
					txt.Top = 0
					txt.Left = lbl.Left + lbl.Width
					txt.Width = sweep - txt.Left
					txt.CanGrow = True
					txt.CanShrink = True
					txt.MultiLine = True
					txt.DataField = strFieldName
					txt.Alignment = TextAlignment.Left
					txt.VerticalAlignment = VerticalTextAlignment.Top
					If exportType = 4 Then
						txt.WordWrap = False
					End If

					' The format here comes from schemaObj's type for the field, not from the
					' group node's dataType attribute.
					Select Case schemaObj(strFieldName)
						Case "numeric", "money", "number"
							txt.OutputFormat = NUMERIC_RATE_2
						Case "date"
							If exportType = 4 Then
								txt.OutputFormat = "M/d/yyyy"
							Else
								txt.OutputFormat = DATE_OUTPUT_FORMAT
							End If
					End Select
					groupFooter.Controls.Add(txt)

					leftPos = 0

					' Each displayed column gets one cell with a top border, so the footer rule
					' runs unbroken. The cells are placed with the same printWidth steps as the
					' page headings, so with widths 1.5 and 2 the second cell starts at 1.5 and is
					' 1.99 wide.
					For Each nodeSub In rptFields.SelectNodes("field[@display='1']")
						If Common.XMLGetAttrValue(nodeSub, "subTotal") = "1" Then
							strSubTotalField = Common.XMLGetAttrValue(nodeSub, "name")
							strSubTotalDisplayHeading = Common.XMLGetAttrValue(nodeSub, "displayHeading")
							txt = New DataDynamics.ActiveReports.TextBox
							txt.Name = "GroupFooter" & i & strSubTotalDisplayHeading
							txt.Top = 0.18
							txt.Left = leftPos
							txt.Width = Common.XMLGetAttrValue(nodeSub, "printWidth") - 0.01
							txt.Height = 0.15

							txt.Value = 0
							txt.CanGrow = True
							txt.CanShrink = False
							txt.MultiLine = True
							txt.Border.TopColor = System.Drawing.Color.Black
							txt.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.Solid
							txt.Alignment = getColumnAlignment(Common.XMLGetAttrValue(nodeSub, "dataType"))
							txt.OutputFormat = NUMERIC_RATE_2
							txt.DataField = strSubTotalField
							' Sums the field over the detail rows of group i. Because SummaryGroup
							' names that header section, the total restarts whenever the group
							' value changes.
							txt.SummaryFunc = SummaryFunc.Sum
							txt.SummaryGroup = "GroupHeader" & i
							txt.SummaryRunning = SummaryRunning.Group
							txt.SummaryType = SummaryType.SubTotal
							If exportType = 4 Then
								txt.WordWrap = False
							End If
							groupFooter.Controls.Add(txt)
						Else
							lbl = New DataDynamics.ActiveReports.Label
							lbl.Top = 0.18
							lbl.Left = leftPos
							lbl.Width = Common.XMLGetAttrValue(nodeSub, "printWidth") - 0.01
							lbl.Height = 0.15
							' For exportType 4, a hidden label with text is used in place of an
							' empty one to fill columns that are not subtotalled.
							If exportType = 4 Then
								lbl.Text = "PlaceHolder"
								lbl.Visible = False
							Else
								lbl.Text = ""
							End If
							lbl.Border.TopColor = System.Drawing.Color.Black
							lbl.Border.TopStyle = DataDynamics.ActiveReports.BorderLineStyle.Solid
							If exportType = 4 Then
								lbl.WordWrap = False
							End If
							groupFooter.Controls.Add(lbl)
						End If

						' printWidth must be numeric here. Convert.ToDecimal throws on non-numeric
						' text.
						leftPos += Convert.ToDecimal(Common.XMLGetAttrValue(nodeSub, "printWidth"))
					Next ' nodeSub
				End If
			Else
				groupFooter.Visible = False
			End If
		Next

	End Sub
	''' <summary>
	''' Sets page orientation and print width, picks the titles, then builds the column heading row
	''' in the page header.
	''' </summary>
	Private Sub setupRptPageHeader()
		Dim txt As DataDynamics.ActiveReports.TextBox
		Dim left As Decimal
		Dim top As Decimal = 0
		Dim nodeField As XmlNode
		Dim iFieldCtr As Short

		' Titles
		If rptAdvancedOptions IsNot Nothing Then
			' Page settings
			If Common.OverrideNull(rptAdvancedOptions("orientation"), 0) = 0 Then
				' Portrait
				rpt.PageSettings.Orientation = PageOrientation.Portrait
				rpt.PrintWidth = 7.5
			Else
				' Landscape
				rpt.PageSettings.Orientation = PageOrientation.Landscape
				rpt.PrintWidth = 10
			End If
		Else
			' Landscape
			rpt.PageSettings.Orientation = PageOrientation.Landscape
			rpt.PrintWidth = 10
		End If

		' There are three title sources. A saved report (reportKey > 0) uses its advanced options,
		' a template copy uses the definition's displayName aligned left, and an import (no
		' rptDef) uses the advanced options.
		If rptDef IsNot Nothing Then
			If reportKey > 0 Then
				rpt.title = Common.OverrideNull(rptAdvancedOptions("title"))
				rpt.titleAlignment = Common.OverrideNull(rptAdvancedOptions("titleAlignment"), 0)
				rpt.title2 = Common.OverrideNull(rptAdvancedOptions("subTitle"))
				rpt.titleAlignment2 = Common.OverrideNull(rptAdvancedOptions("subTitleAlignment"), 0)
			Else
				' Copy of template
				rpt.title = Common.XMLGetAttrValue(rptDef.DocumentElement, "displayName")
				rpt.titleAlignment = TextAlignment.Left
			End If
		Else
			' Import
			rpt.title = Common.OverrideNull(rptAdvancedOptions("title"))
			rpt.titleAlignment = Common.OverrideNull(rptAdvancedOptions("titleAlignment"), 0)
			rpt.title2 = Common.OverrideNull(rptAdvancedOptions("subTitle"))
			rpt.titleAlignment2 = Common.OverrideNull(rptAdvancedOptions("subTitleAlignment"), 0)
		End If


		left = 0

		For Each nodeField In rptFields.SelectNodes("field[@display='1']")
			iFieldCtr += 1

			txt = New DataDynamics.ActiveReports.TextBox

			' The running counter keeps control names unique when two fields share a heading.
			txt.Name = "lbl" & Common.XMLGetAttrValue(nodeField, "displayHeading") & iFieldCtr.ToString
			txt.Top = top
			txt.Left = left
			' Each box is 0.01 narrower than its printWidth, and left then advances by the full
			' width. For example, widths 1.5 and 2 place boxes at 0 and 1.5, and left ends at 3.5.
			txt.Width = Convert.ToDecimal(Common.XMLGetAttrValue(nodeField, "printWidth")) - 0.01
			' For exportType 4 only, this one literal heading is shown as plain "Client Name".
			If exportType = 4 And (Common.XMLGetAttrValue(nodeField, "displayHeading") = "*[client] Name") Then
				txt.Text = "Client Name"
			Else
				txt.Text = Common.XMLGetAttrValue(nodeField, "displayHeading")
			End If
			txt.Height = 0.15
			txt.VerticalAlignment = VerticalTextAlignment.Middle
			txt.Alignment = getColumnAlignment(Common.XMLGetAttrValue(nodeField, "dataType"))
			left = left + txt.Width + 0.01
			txt.Tag = "heading"
			If exportType = 4 Then
				txt.WordWrap = False
			End If

			rpt.PageHeader1.Controls.Add(txt)
		Next

		' If the headings run past the page width, the print width grows to fit them. For example,
		' columns totalling 11.2 on a landscape page raise it from 10 to 11.2.
		If left > rpt.PrintWidth Then
			rpt.PrintWidth = left
		End If

	End Sub

End Class
End Namespace
