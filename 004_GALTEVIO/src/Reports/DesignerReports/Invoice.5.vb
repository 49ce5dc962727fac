' Fills the invoice's time subreport for a detail line and builds grouping sections for the
' broadcast-order subreport from its layout configuration. For time, each comma-separated invoice
' line key is fetched through the same stored procedure and appended into one table. That table is
' rolled up by a grouping type chosen from the layout's "OneRowPer" setting, bound to the
' subreport, or the control is hidden. For broadcast orders, up to five configured grouping fields
' each become a group level with its own font and subtotal settings, indented by depth. The
' boGroupsLoaded flag keeps this group setup from running twice.
Imports System.Drawing
Imports System.Drawing.Printing
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.SectionReportModel
Imports GrapeCity.ActiveReports.Export.Pdf.Section
Imports GrapeCity.ActiveReports.Extensibility.Printing
Imports GALTEVIO.Reports.Framework
Imports GALTEVIO.Reports.Framework.ReportDesigner

Namespace Reports.DesignerReports
Partial Public Class Invoice
	Inherits DesignerReportBase

	Private Sub timeBreakout_Detail(lineDisplayOption As DesignerReportBase.DisplayOption, invoiceLineKeys As String)
		Dim singleLineTimeDt As DataTable
		Dim detailLayoutItem As LayoutItem

		' Time is shown only when the control exists, sits in a Detail section and the line's
		' display option asks for detail; every other path ends in HideControl.
		If time IsNot Nothing AndAlso (time.Parent.Type = Document.Section.SectionType.Detail _
			And lineDisplayOption <> DisplayOption.NO_DETAIL) Then 'Showing time
			detailLayoutItem = getControlLayoutProperties(time.Name)
			Dim timeDt As DataTable = Nothing
			Dim groupingType As Integer = 0

			' "Person" maps to rollup type 4, "Service" to 3, and any other value to 1.
			Select Case detailLayoutItem.configData("OneRowPer")
				Case "Person"
					groupingType = 4
				Case "Service"
					groupingType = 3
				Case Else
					groupingType = 1
			End Select

			Dim invoiceLineKey As Long
			' Splitting on commas yields at least one piece, so an empty key string reaches
			' CLng("") and raises a conversion error instead of skipping the loop.
			For Each lk As String In invoiceLineKeys.Split({","c})
				invoiceLineKey = CLng(lk)
				perfLog("Invoice GET TIME START", invoiceKey, "detailSection_Format", 3, 3, invoiceLineKey, 0)
				' Parameters are cleared and re-added on every pass so each execution is built for
				' the current line key.
				d.RemoveParameters(False)
				d.AddParameter("@InvoiceLineKey", invoiceLineKey, 0, 0)
				d.AddParameter("@TimeSummaryType", 1, 0, 0)
				d.AddParameter("@GroupLaborDetailBy", 0, 0, 0)
				d.AddParameter("@Percentage", percentageSplit, 0, 0)
				' The first result table becomes the accumulator; later results are copied in
				' through ItemArray because a DataRow that already belongs to another table cannot
				' be added directly.
				If timeDt Is Nothing Then
					timeDt = d.ExecuteDataTable("sptInvoiceLineTimeGet")
				Else
					singleLineTimeDt = d.ExecuteDataTable("sptInvoiceLineTimeGet")
					For Each row As DataRow In singleLineTimeDt.Rows
						timeDt.Rows.Add(row.ItemArray)
					Next
				End If
				perfLog("Invoice GET TIME COMPLETE", invoiceKey, "detailSection_Format", 3, 4, invoiceLineKey, 0)
			Next

			' A missing or empty accumulated table hides the control, so no empty subreport is
			' rendered.
			If timeDt IsNot Nothing Then
				If timeDt.Rows.Count > 0 Then
					' The rollup runs over all lines' rows together, so rows from different
					' invoice lines can merge into one group.
					timeRollup(timeDt, groupingType, False)
					time.Visible = True
					Dim timeSubDetail As Section = getSection("TimeSubDetail")
					Dim timeSubHeader As Section = getSection("TimeSubHeader")
					' SUB_ITEM_DETAIL keeps the time control visible but hides its sub-detail and
					' sub-header sections; any other option shows both.
					If lineDisplayOption = DisplayOption.SUB_ITEM_DETAIL Then
						timeSubDetail.Visible = False
						timeSubHeader.Visible = False
					Else
						timeSubDetail.Visible = True
						timeSubHeader.Visible = True
					End If
					time.Report.DataSource = timeDt.DefaultView
				Else
					HideControl(time)
				End If
			Else
				HideControl(time)
			End If
		Else
			HideControl(time)
		End If
	End Sub

	''' <summary>
	''' Broadcast-order groups are set up before insertion-order groups, and each method returns
	''' early on its own.
	''' </summary>
	Private Sub setupOrderSubreportGroups()
		setupBroadcastOrderGroups()
		setupInsertionOrderGroups()
	End Sub


	Private Sub setupBroadcastOrderGroups()
		Dim iGroupCount As Integer = 0
		Dim nIndentWidth As Single
		Dim groupFont As Font
		Dim groupingField1 As String, groupingField2 As String, groupingField3 As String, groupingField4 As String, groupingField5 As String
		Dim groupField1 As String, groupField2 As String, groupField3 As String, groupField4 As String, groupField5 As String
		Dim sortField1 As String, sortField2 As String, sortField3 As String, sortField4 As String, sortField5 As String

		' The flag is set only at the end, so a return for a missing layout item leaves it False
		' and a later call tries again.
		If broadcastOrders Is Nothing OrElse boGroupsLoaded Then Return

		broadcastOrders.Tag = "BO"

		Dim layoutItem As LayoutItem = getControlLayoutProperties(broadcastOrders.Name)

		If layoutItem Is Nothing Then Return

		groupingField1 = u.OverrideBlank(layoutItem.configData("BOGroupingField1"))
		groupingField2 = u.OverrideBlank(layoutItem.configData("BOGroupingField2"))
		groupingField3 = u.OverrideBlank(layoutItem.configData("BOGroupingField3"))
		groupingField4 = u.OverrideBlank(layoutItem.configData("BOGroupingField4"))
		groupingField5 = u.OverrideBlank(layoutItem.configData("BOGroupingField5"))

		groupField1 = groupFieldTranslation(groupingField1)
		groupField2 = groupFieldTranslation(groupingField2)
		groupField3 = groupFieldTranslation(groupingField3)
		groupField4 = groupFieldTranslation(groupingField4)
		groupField5 = groupFieldTranslation(groupingField5)

		sortField1 = groupSortFieldTranslation(groupingField1)
		sortField2 = groupSortFieldTranslation(groupingField2)
		sortField3 = groupSortFieldTranslation(groupingField3)
		sortField4 = groupSortFieldTranslation(groupingField4)
		sortField5 = groupSortFieldTranslation(groupingField5)

		' The number 0.25 is converted to text in the current culture; a comma in that text means
		' a comma decimal separator, so periods in the configured width are swapped for commas
		' before CSng parses it.
		If InStr(0.25, ",") > 0 Then
			nIndentWidth = CSng(u.OverrideBlank(layoutItem.configData("IndentWidth"), 0, "", 2).ToString().Replace(".", ","))
		Else
			nIndentWidth = u.OverrideBlank(layoutItem.configData("IndentWidth"), 0, "", 2)
		End If

		' A level is added only when its translated field is non-empty. iGroupCount counts only
		' the levels actually added, so the indent reflects real depth. For example, with
		' IndentWidth 0.25, a blank field 1 and set fields 2 and 3, level 2 gets indent 0 and
		' level 3 gets 0.25.
		If groupField1.Length > 0 Then
			groupFont = getFont(u.OverrideBlank(layoutItem.configData("BOGroupingFont1")),
									u.OverrideBlank(layoutItem.configData("BOGroupingFontSize1"), 8, ""),
									u.OverrideBlank(layoutItem.configData("BOGroupingFontBold1"), False, ""),
									u.OverrideBlank(layoutItem.configData("BOGroupingFontItalic1"), False, ""),
									u.OverrideBlank(layoutItem.configData("BOGroupingFontUnderline1"), False, ""))

			' Each level is inserted with its own subtotal header and footer sections and then
			' formatted. Its number ("1", txtGroupHeader1) stays tied to its configuration slot
			' even when earlier slots are skipped.
			insertOrderSubreportGroup(broadcastOrders, groupField1, sortField1, "1", boSubtotalHeader1, boSubtotalFooter1)
			' HideDetail is read from one shared key, so every level receives the same value.
			formatSubreportGroups(broadcastOrders, groupField1, 1, "txtGroupHeader1", broadcastOrders.Width,
					u.OverrideBlank(layoutItem.configData("BOGroupSubtotal1"), False, ""),
					u.OverrideBlank(layoutItem.configData("HideDetail"), False, ""),
					nIndentWidth * iGroupCount, iGroupCount, groupFont)
			iGroupCount += 1
		End If


		If groupField2.Length > 0 Then
			groupFont = getFont(u.OverrideBlank(layoutItem.configData("BOGroupingFont2")),
									u.OverrideBlank(layoutItem.configData("BOGroupingFontSize2"), 8, ""),
									u.OverrideBlank(layoutItem.configData("BOGroupingFontBold2"), False, ""),
									u.OverrideBlank(layoutItem.configData("BOGroupingFontItalic2"), False, ""),
									u.OverrideBlank(layoutItem.configData("BOGroupingFontUnderline2"), False, ""))

			insertOrderSubreportGroup(broadcastOrders, groupField2, sortField2, "2", boSubtotalHeader2, boSubtotalFooter2)
			formatSubreportGroups(broadcastOrders, groupField2, 2, "txtGroupHeader2", broadcastOrders.Width,
					u.OverrideBlank(layoutItem.configData("BOGroupSubtotal2"), False, ""),
					u.OverrideBlank(layoutItem.configData("HideDetail"), False, ""),
					nIndentWidth * iGroupCount, iGroupCount, groupFont)
			iGroupCount += 1
		End If

		If groupField3.Length > 0 Then
			groupFont = getFont(u.OverrideBlank(layoutItem.configData("BOGroupingFont3")),
									u.OverrideBlank(layoutItem.configData("BOGroupingFontSize3"), 8, ""),
									u.OverrideBlank(layoutItem.configData("BOGroupingFontBold3"), False, ""),
									u.OverrideBlank(layoutItem.configData("BOGroupingFontItalic3"), False, ""),
									u.OverrideBlank(layoutItem.configData("BOGroupingFontUnderline3"), False, ""))

			insertOrderSubreportGroup(broadcastOrders, groupField3, sortField3, "3", boSubtotalHeader3, boSubtotalFooter3)
			formatSubreportGroups(broadcastOrders, groupField3, 3, "txtGroupHeader3", broadcastOrders.Width,
					u.OverrideBlank(layoutItem.configData("BOGroupSubtotal3"), False, ""),
					u.OverrideBlank(layoutItem.configData("HideDetail"), False, ""),
					nIndentWidth * iGroupCount, iGroupCount, groupFont)
			iGroupCount += 1
		End If

		If groupField4.Length > 0 Then
			groupFont = getFont(u.OverrideBlank(layoutItem.configData("BOGroupingFont4")),
									u.OverrideBlank(layoutItem.configData("BOGroupingFontSize4"), 8, ""),
									u.OverrideBlank(layoutItem.configData("BOGroupingFontBold4"), False, ""),
									u.OverrideBlank(layoutItem.configData("BOGroupingFontItalic4"), False, ""),
									u.OverrideBlank(layoutItem.configData("BOGroupingFontUnderline4"), False, ""))

			insertOrderSubreportGroup(broadcastOrders, groupField4, sortField4, "4", boSubtotalHeader4, boSubtotalFooter4)
			formatSubreportGroups(broadcastOrders, groupField4, 4, "txtGroupHeader4", broadcastOrders.Width,
					u.OverrideBlank(layoutItem.configData("BOGroupSubtotal4"), False, ""),
					u.OverrideBlank(layoutItem.configData("HideDetail"), False, ""),
					nIndentWidth * iGroupCount, iGroupCount, groupFont)
			iGroupCount += 1
		End If

		' Level 5 is the last one, so the counter is not incremented after it.
		If groupField5.Length > 0 Then
			groupFont = getFont(u.OverrideBlank(layoutItem.configData("BOGroupingFont5")),
									u.OverrideBlank(layoutItem.configData("BOGroupingFontSize5"), 8, ""),
									u.OverrideBlank(layoutItem.configData("BOGroupingFontBold5"), False, ""),
									u.OverrideBlank(layoutItem.configData("BOGroupingFontItalic5"), False, ""),
									u.OverrideBlank(layoutItem.configData("BOGroupingFontUnderline5"), False, ""))

			insertOrderSubreportGroup(broadcastOrders, groupField5, sortField5, "5", boSubtotalHeader5, boSubtotalFooter5)
			formatSubreportGroups(broadcastOrders, groupField5, 5, "txtGroupHeader5", broadcastOrders.Width,
					u.OverrideBlank(layoutItem.configData("BOGroupSubtotal5"), False, ""),
					u.OverrideBlank(layoutItem.configData("HideDetail"), False, ""),
					nIndentWidth * iGroupCount, iGroupCount, groupFont)
		End If

		' Marking the groups as loaded stops later calls from inserting duplicate group sections
		' into the subreport.
		boGroupsLoaded = True
	End Sub

End Class
End Namespace
