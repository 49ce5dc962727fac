' Sets up the print-buy block report's captions and per-column controls, and adjusts line heights
' and the tax caption while sections print. SetLabels builds date-range text from the current
' field values and the report start and end dates, and picks cost captions by CostBase. For each
' ReportColumns entry it calls GetMonthControl to make that column's numbered controls visible in
' the header, detail, publication footer and report footer, using GetMonthAbv for month headings.
' The BeforePrint handlers then stretch the border lines to the detail height and choose a tax
' caption short enough for its label.
Namespace Reports.StandardReports

Partial Public Class rptMediaPrintBuyBlock
	Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    Private Sub SetLabels()
        Dim WorksheetDates, ProjectDates, ReportDates As String
        WorksheetDates = ""
        ProjectDates = ""
        ReportDates = ""

        WorksheetDates = m.FormatDate(m.OverrideBlank(Fields.Item("WorksheetStartDate").Value), culture, 0)
        ' The end date is appended only when its field is non-blank; otherwise the text is just
        ' the formatted start date with no " to " suffix.
        If m.OverrideBlank(Fields.Item("WorksheetEndDate").Value).Length > 0 Then
            WorksheetDates &= " to " & m.FormatDate(m.OverrideBlank(Fields.Item("WorksheetEndDate").Value), culture, 0)
        End If
        txtWorksheetDates.Value = WorksheetDates
        ProjectDates = m.FormatDate(m.OverrideBlank(Fields.Item("ProjectStartDate").Value), culture, 0)
        If m.OverrideBlank(Fields.Item("ProjectEndDate").Value).Length > 0 Then
            ProjectDates &= " to " & m.FormatDate(m.OverrideBlank(Fields.Item("ProjectEndDate").Value), culture, 0)
        End If
        txtProjectDates.Value = ProjectDates

        ReportDates = m.FormatDate(ReportStartDate, culture, 0) & " to " & m.FormatDate(ReportEndDate, culture, 0)
        txtReportDates.Value = ReportDates
        txtRptType.Text = ReportType
        ' CostBase 1 selects gross captions, 2 selects net, and any other value falls back to
        ' client cost.
        Select Case CostBase
            Case 1 : lblTotalCost.Text = localize("|35980|Total Gross Cost|") : lblCost.Text = localize("|35981|Gross Cost:|")
            Case 2 : lblTotalCost.Text = localize("|35982|Total Net Cost|") : lblCost.Text = localize("|35983|Net Cost:|")
            Case Else : lblTotalCost.Text = localize("|35984|Total Client Cost|") : lblCost.Text = localize("|35985|Client Cost:|")
        End Select
        ' When ShowInvoices is False, the invoice labels keep their design-time text.
        If ShowInvoices = True Then
            lblClientInvoices.Text = localize("|35986|Client Invoice #:|")
            lblVendorInvoices.Text = localize("|35987|Vendor Invoice #:|")
        End If
        Dim MonthIndex As Short
        Dim de As DictionaryEntry
        Dim lblNewMonth As GrapeCity.ActiveReports.SectionReportModel.Label
        ' Each entry's key picks a numbered set of controls. For example, key 3 makes lblMonth3,
        ' txtCost3, txtGrandTotal3 and so on visible. Controls whose number is not a key in
        ' ReportColumns are left as designed.
        For Each de In ReportColumns
            lblNewMonth = GetMonthControl(de.Key, "lblMonth", PublicationHeader)
            lblNewMonth.Visible = True
            ' With BlockSpan 1 the value must be a Date, and a March value shows as the localized
            ' "Mar" followed by "-" and the year. Other spans show the value as text, formatting
            ' it first if it is a date.
            If (BlockSpan = 1) Then
                MonthIndex = CType(de.Value, Date).Month
                lblNewMonth.Text = GetMonthAbv(MonthIndex) & "-" & CType(de.Value, Date).Year
            Else
                If (IsDate(de.Value)) Then
                    ' DictionaryEntry is a structure, so this assignment changes only the loop's
                    ' copy used for the label text.
                    de.Value = m.FormatDate(de.Value, culture, 0)
                End If
                lblNewMonth.Text = CType(de.Value, String)
            End If

            GetMonthControl(de.Key, "txtIssueDate", Detail).Visible = True
            GetMonthControl(de.Key, "txtSpace", Detail).Visible = True
            GetMonthControl(de.Key, "txtPosition", Detail).Visible = True
            GetMonthControl(de.Key, "txtPremiums", Detail).Visible = True
            GetMonthControl(de.Key, "txtAdCaption", Detail).Visible = True
            GetMonthControl(de.Key, "txtCost", Detail).Visible = True
            GetMonthControl(de.Key, "txtOrderClose", Detail).Visible = True
            GetMonthControl(de.Key, "txtMaterialClose", Detail).Visible = True
            If ShowInvoices = True Then
                GetMonthControl(de.Key, "txtClientInvoices", Detail).Visible = True
                GetMonthControl(de.Key, "txtVendorInvoices", Detail).Visible = True
            End If
            GetMonthControl(de.Key, "lineSep", Detail).Visible = True
            GetMonthControl(de.Key, "lineTotalSep", PublicationFooter).Visible = True
            GetMonthControl(de.Key, "txtInsMonthPubTotal", PublicationFooter).Visible = True
            GetMonthControl(de.Key, "txtCostMonthPubTotal", PublicationFooter).Visible = True
            GetMonthControl(de.Key, "txtTaxPubTotal", PublicationFooter).Visible = True
            GetMonthControl(de.Key, "txtPubSubTotal", PublicationFooter).Visible = True
            GetMonthControl(de.Key, "lineGrandTotalSep", ReportFooter).Visible = True
            GetMonthControl(de.Key, "txtInsMonthGrandTotal", ReportFooter).Visible = True
            GetMonthControl(de.Key, "txtCostMonthGrandTotal", ReportFooter).Visible = True
            GetMonthControl(de.Key, "txtTaxGrandTotal", ReportFooter).Visible = True
            GetMonthControl(de.Key, "txtGrandTotal", ReportFooter).Visible = True
        Next de

        ' The order-close and material-close captions come from MediaPrint1 and MediaPrint2 with a
        ' colon appended.
        lblOrderClose.Text = MediaPrint1 & ":"
        lblMaterialClose.Text = MediaPrint2 & ":"
    End Sub

    Private Function GetMonthAbv(ByVal MonthIndex As Short) As String
        Dim Month As String = ""
        Select Case MonthIndex
            Case 1 : Month = localize("|35988|Jan|")
            Case 2 : Month = localize("|35989|Feb|")
            Case 3 : Month = localize("|35990|Mar|")
            Case 4 : Month = localize("|35991|Apr|")
            Case 5 : Month = localize("|35992|May|")
            Case 6 : Month = localize("|35993|Jun|")
            Case 7 : Month = localize("|35994|Jul|")
            Case 8 : Month = localize("|35995|Aug|")
            Case 9 : Month = localize("|35996|Sep|")
            Case 10 : Month = localize("|35997|Oct|")
            Case 11 : Month = localize("|35998|Nov|")
            Case 12 : Month = localize("|35999|Dec|")
        End Select
        Return Month
    End Function

    ''' <summary>
    ''' Matches the exact name BaseName plus the key's digits, for example "txtCost" and 3 give
    ''' "txtCost3", and returns the first match. If nothing matches, it returns a new detached
    ''' control, so the callers' Visible assignments never hit Nothing.
    ''' </summary>
    Private Function GetMonthControl(ByVal MonthKey As Short, ByVal BaseName As String, ByVal Section As GrapeCity.ActiveReports.SectionReportModel.Section) As GrapeCity.ActiveReports.SectionReportModel.ARControl
        Dim c As New GrapeCity.ActiveReports.SectionReportModel.ARControl
        Dim i As GrapeCity.ActiveReports.SectionReportModel.ARControl
        For Each i In Section.Controls
            If i.Name = BaseName & MonthKey.ToString Then
                c = i
                Exit For
            End If
        Next i
        Return c
    End Function

    Private Sub Detail_BeforePrint(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.BeforePrint
        ' The detail section can grow with its content, so the borders and the fixed separators
        ' lineSep0 to lineSep7 are reset to its current height before each row prints, keeping
        ' them full-height.
        lineBorder1.Y2 = Detail.Height
        lineBorder2.Y2 = Detail.Height
        lineSep0.Y2 = Detail.Height
        lineSep1.Y2 = Detail.Height
        lineSep2.Y2 = Detail.Height
        lineSep3.Y2 = Detail.Height
        lineSep4.Y2 = Detail.Height
        lineSep5.Y2 = Detail.Height
        lineSep6.Y2 = Detail.Height
        lineSep7.Y2 = Detail.Height
    End Sub

    Private Sub PublicationHeader_BeforePrint(ByVal sender As Object, ByVal e As System.EventArgs) Handles PublicationHeader.BeforePrint
        Dim Taxes As String
        Taxes = m.OverrideBlank(Fields.Item("Taxes").Value, "")
        ' The combined caption must fit TaxSize characters. With the English "Taxes:" (6
        ' characters), a trimmed tax name of up to 13 characters is kept. For example, "GST" gives
        ' "Tax GST:", while "Sales and Use Tax" (17 characters) is cleared and the plain "Taxes:"
        ' caption is used.
        Const TaxSize As Integer = 19
        Dim Tax As String = localize("|36000|Taxes:|")

        Taxes = RTrim(Taxes)

        If Len(Taxes) > TaxSize - Len(Tax) Then
            Taxes = ""
        End If

        If Len(Taxes) > 0 Then
            lblTaxes.Text = localize("|36001|Tax |") & Taxes & ":"
        Else
            lblTaxes.Text = Tax
        End If
    End Sub

End Class

End Namespace
