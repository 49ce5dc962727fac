' Builds the project realization report's right-hand columns when the report starts, picking one
' of two column sets from customizationMode. Every column is made the same way: a bordered heading
' label goes into PageHeader, a detail cell into Detail, subtotal cells into GroupFooter2 and
' GroupFooter1 tied to GroupHeader2 and GroupHeader1, and a grand-total cell into ReportFooter.
' All five share one Left and Width, so they stack into a single vertical column. Mode 1 adds four
' columns starting at 5.657 inches, and any other mode adds ten starting at 5.48. After the
' branch, setLayout receives the report and a localized title.
Imports WJFramework
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document.Section

Namespace Reports.StandardReports
    Partial Public Class rptProjectRealization
        Inherits GALTEVIO.Reports.Framework.ActiveReportBase

        ''' <summary>
        ''' ReportStart event handler
        ''' </summary>
        Private Sub rptProjectRealization_ReportStart(sender As System.Object, e As System.EventArgs) Handles Me.ReportStart

            ' Chooses the whole column set. customizationMode equal to 1 builds the four-column
            ' layout, and any other value, including 0, falls to the Else branch and its
            ' ten-column layout. Only one branch runs per report start, so shared controls such as
            ' lblProfit, dProfit or dActualHours are positioned and added to their section once,
            ' with the geometry of the chosen branch.
            If customizationMode = 1 Then
                ' Markup column heading. Left 5.657 plus Width 1.23 ends at 6.887, where lblProfit
                ' begins, so the headings sit edge to edge. Widening this column means shifting
                ' every column to its right by the same amount, or they overlap.
                With lblMarkup
                    ' FromArgb with three zero components is opaque black. The nested CType to
                    ' Byte and then Integer leaves each value at 0, so every side of the heading
                    ' gets a thin solid black border.
                    .Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
                    .Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                    .Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
                    .Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                    .Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
                    .Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                    .Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
                    .Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                    ' Section report layout is measured in inches. 0.15625 is 5/32 inch, the same
                    ' row height given to the matching detail and total cells, so the heading and
                    ' its figures line up in one band.
                    .Height = 0.15625!
                    .Left = 5.657!
                    .Name = "lblMarkup"
                    ' Style is a CSS-like string read by the report engine. Headings are bold, 7
                    ' point and centred, while the value cells below are right-aligned so that
                    ' digits of equal place value line up.
                    .Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-align: middle; ddo-char-set: 1"
                    .Tag = "heading"
                    ' localize receives a pipe-delimited string holding a number and the English
                    ' caption, and the heading shows whatever text it returns.
                    .Text = localize("|36033|Markup on Purchases|")
                    .Top = 0.316!
                    .Width = 1.23!
                End With
                ' A configured control prints only once it is in a section's Controls collection.
                ' PageHeader repeats the heading at the top of every page.
                PageHeader.Controls.Add(lblMarkup)

                ' Detail cell for the Markup column, printed once per data record directly under
                ' its heading because it shares the heading's Left and Width.
                With dMarkup
                    .DataField = "Markup"
                    .Height = 0.15625!
                    .Left = 5.657!
                    .Name = "dMarkup"
                    ' OutputFormat "n" is the .NET standard number format. A value of 1234.5
                    ' prints as 1,234.50 under a culture that groups thousands with commas and
                    ' uses two decimals.
                    .OutputFormat = "n"
                    .Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
                    .Tag = "detail"
                    ' Text is set to Nothing so the cell holds no fixed text of its own and shows
                    ' only the value it is given.
                    .Text = Nothing
                    .Top = 0.01!
                    .Width = 1.23!
                End With
                ' Adding to Detail makes the cell repeat for every record rather than once per
                ' page or group.
                Detail.Controls.Add(dMarkup)

                ' Level-two subtotal of Markup. With SummaryType SubTotal and SummaryGroup
                ' GroupHeader2, the cell accumulates over the records of the current GroupHeader2
                ' group and starts again after each group break. For example, records with markup
                ' 10, 20 and 5 in one group print 35.00.
                With g2Markup
                    .DataField = "Markup"
                    .Height = 0.15625!
                    .Left = 5.657!
                    .Name = "g2Markup"
                    .OutputFormat = "n"
                    .Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
                    ' The string has to match the Name of a group header section in the report.
                    ' The summary then resets whenever that header starts a new group.
                    .SummaryGroup = "GroupHeader2"
                    .SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
                    .Text = Nothing
                    .Top = 0.024!
                    .Width = 1.23!
                End With
                ' Placing the subtotal in GroupFooter2 prints it after the last detail record of
                ' each GroupHeader2 group.
                GroupFooter2.Controls.Add(g2Markup)

                ' Level-one subtotal of Markup, reset at each GroupHeader1 break instead. It uses
                ' Top 0.042 while the level-two cell uses 0.024, so the two footer levels place
                ' their figures at slightly different depths.
                With g1Markup
                    .DataField = "Markup"
                    .Height = 0.15625!
                    .Left = 5.657!
                    .Name = "g1Markup"
                    .OutputFormat = "n"
                    .Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
                    ' Ties this subtotal to the outer grouping named GroupHeader1, so it spans
                    ' every GroupHeader2 group inside one GroupHeader1 group.
                    .SummaryGroup = "GroupHeader1"
                    .SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
                    .Text = Nothing
                    .Top = 0.042!
                    .Width = 1.23!
                End With
                ' GroupFooter1 closes each GroupHeader1 group, so this figure prints below the
                ' level-two subtotals of that group.
                GroupFooter1.Controls.Add(g1Markup)

                ' Grand total of Markup over every record. The solid top border and double bottom
                ' border draw a rule above and a double underline below the final figure, matching
                ' every other ReportFooter cell.
                With gtMarkup
                    .Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
                    .Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                    .DataField = "Markup"
                    .Height = 0.15625!
                    .Left = 5.657!
                    .Name = "gtMarkup"
                    .OutputFormat = "n"
                    .Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
                    ' GrandTotal accumulates across the whole run without regard to groups, which
                    ' is why no SummaryGroup is assigned.
                    .SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
                    .Text = Nothing
                    .Top = 0.035!
                    .Width = 1.23!
                End With
                ' ReportFooter prints once after the last record, so grand totals appear only at
                ' the end of the report.
                ReportFooter.Controls.Add(gtMarkup)

                ' Heading of the second mode-1 column, starting where Markup ends at 6.887. 6.887
                ' plus its 1.6 width ends at 8.487, the Left of Actual Hours.
                With lblProfit
                    .Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
                    .Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                    .Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
                    .Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                    .Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
                    .Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                    .Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
                    .Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                    .Height = 0.15625!
                    .Left = 6.887!
                    .Name = "lblRevenue"
                    .Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-align: middle; ddo-char-set: 1"
                    .Tag = "heading"
                    .Text = localize("|36034|In-house Service Revenue|")
                    .Top = 0.312!
                    .Width = 1.6!
                End With
                ' lblProfit is also configured and added in the Else branch, but with different
                ' geometry and caption. Because the branches exclude each other, it is added to
                ' PageHeader only once per run.
                PageHeader.Controls.Add(lblProfit)

                ' Detail cell for the 6.887 column. This block assigns no DataField, so it only
                ' sets position, size, number format and the "detail" tag.
                With dProfit
                    .Height = 0.15625!
                    .Left = 6.887!
                    .Name = "dProfit"
                    .Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
                    .OutputFormat = "n"
                    .Tag = "detail"
                    .Text = Nothing
                    .Top = 0.01!
                    .Width = 1.6!
                End With
                Detail.Controls.Add(dProfit)

                ' Level-one subtotal cell for the 6.887 column, reset at each GroupHeader1 group.
                ' Its style omits vertical alignment, unlike the Markup cells.
                With g1Profit
                    .Height = 0.15625!
                    .Left = 6.887!
                    .Name = "g1Profit"
                    .OutputFormat = "n"
                    .Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
                    .SummaryGroup = "GroupHeader1"
                    .SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
                    .Text = Nothing
                    .Top = 0.042!
                    .Width = 1.6!
                End With
                GroupFooter1.Controls.Add(g1Profit)


                ' Level-two subtotal cell for the same column. It sits at Top 0.021 in
                ' GroupFooter2, close to the 0.024 used by g2Markup.
                With g2Profit
                    .Height = 0.15625!
                    .Left = 6.887!
                    .Name = "g2Profit"
                    .OutputFormat = "n"
                    .Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
                    .SummaryGroup = "GroupHeader2"
                    .SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
                    .Text = Nothing
                    .Top = 0.021!
                    .Width = 1.6!
                End With
                GroupFooter2.Controls.Add(g2Profit)

                ' Grand total for the 6.887 column, using the same single-over, double-under rule
                ' as the other footer cells.
                With gtProfit
                    .Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
                    .Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                    .Height = 0.15625!
                    .Left = 6.887!
                    .Name = "gtProfit"
                    .OutputFormat = "n"
                    .Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
                    .SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
                    .Text = Nothing
                    .Top = 0.035!
                    .Width = 1.6!
                End With
                ReportFooter.Controls.Add(gtProfit)

                ' Actual Hours heading. 8.487 plus width 0.76 ends at 9.247, the start of the rate
                ' column, so the four mode-1 columns run without gaps from 5.657 to 10.107 inches.
                With lblActualHours
                    .Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
                    .Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                    .Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
                    .Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                    .Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
                    .Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                    .Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
                    .Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                    .Height = 0.15625!
                    .Left = 8.487!
                    .Name = "lblActualHours"
                    .Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-align: middle; ddo-char-set: 1"
                    .Tag = "heading"
                    ' The same localized caption is used for this heading in both branches, so
                    ' only its position differs between the modes.
                    .Text = localize("|36035|Actual Hours|")
                    .Top = 0.312!
                    .Width = 0.76!
                End With
                PageHeader.Controls.Add(lblActualHours)

                ' Detail cell bound to ActualHours. It has no OutputFormat, so hours print in the
                ' value's default form rather than with the grouping and two decimals of the "n"
                ' columns.
                With dActualHours
                    .DataField = "ActualHours"
                    .Height = 0.15625!
                    .Left = 8.487!
                    .Name = "dActualHours"
                    .Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
                    .Tag = "detail"
                    .Text = Nothing
                    .Top = 0.01!
                    .Width = 0.76!
                End With
                ' Added to Detail so each record's hours appear on its own row.
                Detail.Controls.Add(dActualHours)

                ' Sums ActualHours within each GroupHeader1 group. Like the detail cell, it has no
                ' OutputFormat.
                With g1ActualHours
                    .DataField = "ActualHours"
                    .Height = 0.15625!
                    .Left = 8.487!
                    .Name = "g1ActualHours"
                    .Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
                    .SummaryGroup = "GroupHeader1"
                    .SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
                    .Text = Nothing
                    .Top = 0.042!
                    .Width = 0.76!
                End With
                GroupFooter1.Controls.Add(g1ActualHours)

                ' Sums ActualHours within each GroupHeader2 group. For example, entries of 2, 3.5
                ' and 1 in one group give 6.5.
                With g2ActualHours
                    .DataField = "ActualHours"
                    .Height = 0.15625!
                    .Left = 8.487!
                    .Name = "g2ActualHours"
                    .Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
                    .SummaryGroup = "GroupHeader2"
                    .SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
                    .Text = Nothing
                    .Top = 0.021!
                    .Width = 0.76!
                End With
                GroupFooter2.Controls.Add(g2ActualHours)

                ' Total hours across every record, printed once in ReportFooter.
                With gtActualHours
                    .Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
                    .Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                    .DataField = "ActualHours"
                    .Height = 0.15625!
                    .Left = 8.487!
                    .Name = "gtActualHours"
                    .Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
                    .SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
                    .Text = Nothing
                    .Top = 0.035!
                    .Width = 0.76!
                End With
                ReportFooter.Controls.Add(gtActualHours)

                ' Realized Rate heading, the last mode-1 column. It spans 9.247 to 10.107 inches.
                With lblHourlyRate
                    .Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
                    .Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                    .Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
                    .Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                    .Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
                    .Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                    .Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
                    .Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                    .Height = 0.15625!
                    .Left = 9.247!
                    .Name = "lblHourlyRate"
                    .Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-align: middle; ddo-char-set: 1"
                    .Tag = "heading"
                    .Text = localize("|36036|Realized Rate|")
                    .Top = 0.312!
                    .Width = 0.86!
                End With
                PageHeader.Controls.Add(lblHourlyRate)

                ' Detail cell for the rate column. Only position, size, style and number format
                ' are set for it here.
                With dHourlyRate
                    .Height = 0.15625!
                    .Left = 9.247!
                    .Name = "dHourlyRate"
                    .OutputFormat = "n"
                    .Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
                    .Text = Nothing
                    .Top = 0.01!
                    .Width = 0.86!
                End With
                Detail.Controls.Add(dHourlyRate)

                ' Level-one subtotal cell for the rate column, formatted with "n" and reset at
                ' each GroupHeader1 group.
                With g1HourlyRate
                    .Height = 0.15625!
                    .Left = 9.247!
                    .Name = "g1HourlyRate"
                    .OutputFormat = "n"
                    .Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
                    .SummaryGroup = "GroupHeader1"
                    .SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
                    .Text = Nothing
                    .Top = 0.042!
                    .Width = 0.86!
                End With
                GroupFooter1.Controls.Add(g1HourlyRate)

                ' Level-two subtotal cell for the rate column, printed in GroupFooter2 at Top
                ' 0.021 like the other mode-1 level-two cells after Markup.
                With g2HourlyRate
                    .Height = 0.15625!
                    .Left = 9.247!
                    .Name = "g2HourlyRate"
                    .OutputFormat = "n"
                    .Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
                    .SummaryGroup = "GroupHeader2"
                    .SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
                    .Text = Nothing
                    .Top = 0.021!
                    .Width = 0.86!
                End With
                GroupFooter2.Controls.Add(g2HourlyRate)

                ' Grand-total cell for the rate column. It is bound to AmountBilled, so the
                ' ReportFooter figure is that field summed over all records.
                With gtHourlyRate
                    .Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
                    .Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                    .DataField = "AmountBilled"
                    .Height = 0.15625!
                    .Left = 9.247!
                    .Name = "gtHourlyRate"
                    .OutputFormat = "n"
                    .Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
                    .SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
                    .Text = Nothing
                    .Top = 0.035!
                    .Width = 0.86!
                End With
                ' The rate grand total is the last control added in mode 1. Execution then skips
                ' to setLayout.
                ReportFooter.Controls.Add(gtHourlyRate)

            Else
                ' Else branch, the ten-column layout starting at 5.48 inches. This first column is
                ' a narrow 0.45-inch percentage column that ends at 5.93, where Labor begins.
                With lblVALLELOR1Perc
                    .Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
                    .Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                    .Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
                    .Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                    .Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
                    .Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                    .Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
                    .Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                    .Height = 0.15625!
                    .Left = 5.48!
                    .Name = "lblVALLELOR1Perc"
                    .Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-align: middle; ddo-char-set: 1"
                    .Tag = "heading"
                    ' A literal percent sign is used instead of localize, so this heading reads
                    ' the same in every language.
                    .Text = "%"
                    .Top = 0.31!
                    .Width = 0.45!
                End With
                PageHeader.Controls.Add(lblVALLELOR1Perc)

                ' Percentage detail cell. No Height is set in this block, so the cell keeps
                ' whatever height the control already has.
                With dVALLELOR1Perc
                    .Left = 5.48!
                    .Name = "dVALLELOR1Perc"
                    ' The "0%" custom format multiplies the value by 100 and rounds to a whole
                    ' number before adding the sign. For example, 0.254 prints as 25% and 1.5 as
                    ' 150%.
                    .OutputFormat = "0%"
                    .Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
                    .Tag = "detail"
                    .Text = Nothing
                    .Top = 0.01!
                    .Width = 0.45!
                End With
                Detail.Controls.Add(dVALLELOR1Perc)

                ' Level-one cell for the first percentage column, formatted with the same 0%
                ' pattern and reset at each GroupHeader1 group.
                With g1VALLELOR1Perc
                    .Left = 5.48!
                    .Name = "g1VALLELOR1Perc"
                    .OutputFormat = "0%"
                    .Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
                    .SummaryGroup = "GroupHeader1"
                    .SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
                    .Text = Nothing
                    .Top = 0.01!
                    .Width = 0.45!
                End With
                GroupFooter1.Controls.Add(g1VALLELOR1Perc)


                ' Level-two cell for the first percentage column, placed in GroupFooter2 at the
                ' same Top of 0.01 used by every Else-branch footer cell.
                With g2VALLELOR1Perc
                    .Left = 5.48!
                    .Name = "g2VALLELOR1Perc"
                    .OutputFormat = "0%"
                    .Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
                    .SummaryGroup = "GroupHeader2"
                    .SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
                    .Text = Nothing
                    .Top = 0.01!
                    .Width = 0.45!
                End With
                GroupFooter2.Controls.Add(g2VALLELOR1Perc)

                ' Grand-total cell for the first percentage column, with the closing single rule
                ' above and double rule below.
                With gtVALLELOR1Perc
                    .Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
                    .Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                    .Left = 5.48!
                    .Name = "gtVALLELOR1Perc"
                    .OutputFormat = "0%"
                    .Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
                    .SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
                    .Text = Nothing
                    .Top = 0.01!
                    .Width = 0.45!
                End With
                ReportFooter.Controls.Add(gtVALLELOR1Perc)

                ' Labor heading. 5.93 plus 0.79 gives 6.72, the Left of the Profit column in this
                ' layout.
                With lblLabor
                    .Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
                    .Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                    .Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
                    .Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                    .Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
                    .Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                    .Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
                    .Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                    .Height = 0.15625!
                    .Left = 5.93!
                    .Name = "lblLabor"
                    .Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-align: middle; ddo-char-set: 1"
                    .Tag = "heading"
                    .Text = localize("|36037|Labor|")
                    .Top = 0.31!
                    .Width = 0.79!
                End With
                PageHeader.Controls.Add(lblLabor)

                ' Labor detail cell, printed per record in "n" format.
                With dLabor
                    ' Shows the LaborNet field of the current record, and the three summary cells
                    ' below use the same field so they add up the figures shown here.
                    .DataField = "LaborNet"
                    .Height = 0.15625!
                    .Left = 5.93!
                    .Name = "dLabor"
                    .OutputFormat = "n"
                    .Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
                    .Tag = "detail"
                    .Text = Nothing
                    .Top = 0.01!
                    .Width = 0.79!
                End With
                Detail.Controls.Add(dLabor)

                ' Sums LaborNet within each GroupHeader1 group. For example, records of 100 and
                ' 250 in one group print 350.00.
                With g1Labor
                    .DataField = "LaborNet"
                    .Height = 0.15625!
                    .Left = 5.93!
                    .Name = "g1Labor"
                    .OutputFormat = "n"
                    .Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
                    .SummaryGroup = "GroupHeader1"
                    .SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
                    .Text = Nothing
                    .Top = 0.01!
                    .Width = 0.79!
                End With
                GroupFooter1.Controls.Add(g1Labor)

                ' Sums LaborNet within each GroupHeader2 group, reset at every GroupHeader2 break.
                With g2Labor
                    .DataField = "LaborNet"
                    .Height = 0.15625!
                    .Left = 5.93!
                    .Name = "g2Labor"
                    .OutputFormat = "n"
                    .Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
                    .SummaryGroup = "GroupHeader2"
                    .SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
                    .Text = Nothing
                    .Top = 0.01!
                    .Width = 0.79!
                End With
                GroupFooter2.Controls.Add(g2Labor)

                ' Total LaborNet over the whole report, printed once at the end.
                With gtLabor
                    .Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
                    .Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                    .DataField = "LaborNet"
                    .Height = 0.15625!
                    .Left = 5.93!
                    .Name = "gtLabor"
                    .OutputFormat = "n"
                    .Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
                    .SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
                    .Text = Nothing
                    .Top = 0.01!
                    .Width = 0.79!
                End With
                ReportFooter.Controls.Add(gtLabor)

                ' lblProfit is the same control used in mode 1, here given a 0.69 width, Left 6.72
                ' and its Profit caption. 6.72 plus 0.69 gives 7.41, where the second percentage
                ' column starts.
                With lblProfit
                    .Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
                    .Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                    .Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
                    .Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                    .Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
                    .Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                    .Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
                    .Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                    .Height = 0.15625!
                    .Left = 6.72!
                    .Name = "lblProfit"
                    .Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-align: middle; ddo-char-set: 1"
                    .Tag = "heading"
                    .Text = localize("|36038|Profit|")
                    .Top = 0.31!
                    .Width = 0.69!
                End With
                PageHeader.Controls.Add(lblProfit)

                ' dProfit again gets no DataField, and in this branch no Height either. Only
                ' placement, format and tag change from mode 1.
                With dProfit
                    .Left = 6.72!
                    .Name = "dProfit"
                    .OutputFormat = "n"
                    .Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
                    .Tag = "detail"
                    .Text = Nothing
                    .Top = 0.01!
                    .Width = 0.69!
                End With
                Detail.Controls.Add(dProfit)

                ' Level-one subtotal cell for Profit, reset per GroupHeader1 group and formatted
                ' with "n".
                With g1Profit
                    .Left = 6.72!
                    .Name = "g1Profit"
                    .OutputFormat = "n"
                    .Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
                    .SummaryGroup = "GroupHeader1"
                    .SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
                    .Text = Nothing
                    .Top = 0.01!
                    .Width = 0.69!
                End With
                GroupFooter1.Controls.Add(g1Profit)

                ' Level-two subtotal cell for Profit, reset per GroupHeader2 group.
                With g2Profit
                    .Left = 6.72!
                    .Name = "g2Profit"
                    .OutputFormat = "n"
                    .Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
                    .SummaryGroup = "GroupHeader2"
                    .SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
                    .Text = Nothing
                    .Top = 0.01!
                    .Width = 0.69!
                End With
                GroupFooter2.Controls.Add(g2Profit)

                ' Grand-total cell for Profit, drawn with the same borders as the other
                ' ReportFooter cells.
                With gtProfit
                    .Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
                    .Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                    .Left = 6.72!
                    .Name = "gtProfit"
                    .OutputFormat = "n"
                    .Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
                    .SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
                    .Text = Nothing
                    .Top = 0.01!
                    .Width = 0.69!
                End With
                ReportFooter.Controls.Add(gtProfit)

                'v2
                With lblPerc
                    ' Second percentage column, between Profit and Actual Hours. At 0.425 wide it
                    ' spans 7.41 to 7.835.
                    .Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
                    .Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                    .Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
                    .Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                    .Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
                    .Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                    .Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
                    .Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                    .Height = 0.15625!
                    .Left = 7.41!
                    .Name = "lblPerc"
                    .Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-align: middle; ddo-char-set: 1"
                    .Tag = "heading"
                    .Text = "%"
                    .Top = 0.31!
                    .Width = 0.425!
                End With
                PageHeader.Controls.Add(lblPerc)

                ' Detail cell for the second percentage column. Like dVALLELOR1Perc, it sets no
                ' Height or DataField here.
                With dPerc
                    .Left = 7.41!
                    .Name = "dPerc"
                    ' The same 0% rounding applies: 0.1 prints as 10%, and 0.005 rounds to 1%.
                    .OutputFormat = "0%"
                    .Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
                    .Tag = "detail"
                    .Text = Nothing
                    .Top = 0.01!
                    .Width = 0.425!
                End With
                Detail.Controls.Add(dPerc)

                ' Level-one cell for the second percentage column, reset at each GroupHeader1
                ' group.
                With g1Perc
                    .Left = 7.41!
                    .Name = "g1Perc"
                    .OutputFormat = "0%"
                    .Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
                    .SummaryGroup = "GroupHeader1"
                    .SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
                    .Text = Nothing
                    .Top = 0.01!
                    .Width = 0.425!
                End With
                GroupFooter1.Controls.Add(g1Perc)


                ' Level-two cell for the second percentage column, reset at each GroupHeader2
                ' group.
                With g2Perc
                    .Left = 7.41!
                    .Name = "g2Perc"
                    .OutputFormat = "0%"
                    .Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
                    .SummaryGroup = "GroupHeader2"
                    .SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
                    .Text = Nothing
                    .Top = 0.01!
                    .Width = 0.425!
                End With
                GroupFooter2.Controls.Add(g2Perc)

                ' Grand-total cell for the second percentage column, added to ReportFooter with
                ' the closing rules.
                With gtPerc
                    .Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
                    .Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                    .Left = 7.41!
                    .Name = "gtPerc"
                    .OutputFormat = "0%"
                    .Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
                    .SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
                    .Text = Nothing
                    .Top = 0.01!
                    .Width = 0.425!
                End With
                ReportFooter.Controls.Add(gtPerc)

                'endv2
                With lblActualHours
                    ' Reuses the mode-1 Actual Hours controls, shifted left to 7.835 because the
                    ' columns before it are narrower here. 7.835 plus 0.76 gives 8.595, the start
                    ' of Labor Billed.
                    .Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
                    .Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                    .Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
                    .Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                    .Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
                    .Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                    .Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
                    .Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                    .Height = 0.15625!
                    .Left = 7.835!
                    .Name = "lblActualHours"
                    .Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-align: middle; ddo-char-set: 1"
                    .Tag = "heading"
                    .Text = localize("|36035|Actual Hours|")
                    .Top = 0.31!
                    .Width = 0.76!
                End With
                PageHeader.Controls.Add(lblActualHours)

                ' Same ActualHours binding as in mode 1, so only the horizontal position changes
                ' between the layouts.
                With dActualHours
                    .DataField = "ActualHours"
                    .Height = 0.15625!
                    .Left = 7.835!
                    .Name = "dActualHours"
                    .Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
                    .Tag = "detail"
                    .Text = Nothing
                    .Top = 0.01!
                    .Width = 0.76!
                End With
                Detail.Controls.Add(dActualHours)

                ' Level-one hours subtotal. In this branch it sits at Top 0.01, while mode 1 uses
                ' 0.042.
                With g1ActualHours
                    .DataField = "ActualHours"
                    .Height = 0.15625!
                    .Left = 7.835!
                    .Name = "g1ActualHours"
                    .Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
                    .SummaryGroup = "GroupHeader1"
                    .SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
                    .Text = Nothing
                    .Top = 0.01!
                    .Width = 0.76!
                End With
                GroupFooter1.Controls.Add(g1ActualHours)


                ' Level-two hours subtotal, reset at each GroupHeader2 group.
                With g2ActualHours
                    .DataField = "ActualHours"
                    .Height = 0.15625!
                    .Left = 7.835!
                    .Name = "g2ActualHours"
                    .Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
                    .SummaryGroup = "GroupHeader2"
                    .SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
                    .Text = Nothing
                    .Top = 0.01!
                    .Width = 0.76!
                End With
                GroupFooter2.Controls.Add(g2ActualHours)

                ' Total hours for the whole report in this layout.
                With gtActualHours
                    .Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
                    .Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                    .DataField = "ActualHours"
                    .Height = 0.15625!
                    .Left = 7.835!
                    .Name = "gtActualHours"
                    .Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
                    .SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
                    .Text = Nothing
                    .Top = 0.01!
                    .Width = 0.76!
                End With
                ReportFooter.Controls.Add(gtActualHours)

                ' Labor Billed heading, spanning 8.595 to 9.445 inches.
                With lblVALLELOR2
                    .Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
                    .Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                    .Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
                    .Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                    .Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
                    .Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                    .Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
                    .Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                    .Height = 0.15625!
                    .Left = 8.595!
                    .Name = "lblVALLELOR2"
                    .Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-align: middle; ddo-char-set: 1"
                    .Tag = "heading"
                    .Text = localize("|36039|Labor Billed|")
                    .Top = 0.31!
                    .Width = 0.85!
                End With
                PageHeader.Controls.Add(lblVALLELOR2)

                With dVALLELOR2
                    ' Bound to LaborBilled and formatted with "n", unlike the plain hours column
                    ' beside it.
                    .DataField = "LaborBilled"
                    .Height = 0.15625!
                    .Left = 8.595!
                    .Name = "dVALLELOR2"
                    .OutputFormat = "n"
                    .Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
                    .Tag = "detail"
                    .Text = Nothing
                    .Top = 0.01!
                    .Width = 0.85!
                End With
                Detail.Controls.Add(dVALLELOR2)

                ' Level-one LaborBilled subtotal. Unlike most footer cells here, its style keeps
                ' vertical centring, as do all the cells in this column and the next.
                With g1VALLELOR2
                    .DataField = "LaborBilled"
                    .Height = 0.15625!
                    .Left = 8.595!
                    .Name = "g1VALLELOR2"
                    .OutputFormat = "n"
                    .Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
                    .SummaryGroup = "GroupHeader1"
                    .SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
                    .Text = Nothing
                    .Top = 0.01!
                    .Width = 0.85!
                End With
                GroupFooter1.Controls.Add(g1VALLELOR2)


                ' Level-two LaborBilled subtotal, reset at each GroupHeader2 group.
                With g2VALLELOR2
                    .DataField = "LaborBilled"
                    .Height = 0.15625!
                    .Left = 8.595!
                    .Name = "g2VALLELOR2"
                    .OutputFormat = "n"
                    .Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
                    .SummaryGroup = "GroupHeader2"
                    .SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
                    .Text = Nothing
                    .Top = 0.01!
                    .Width = 0.85!
                End With
                GroupFooter2.Controls.Add(g2VALLELOR2)

                ' Grand total of LaborBilled across all records.
                With gtVALLELOR2
                    .Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
                    .Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                    .DataField = "LaborBilled"
                    .Height = 0.15625!
                    .Left = 8.595!
                    .Name = "gtVALLELOR2"
                    .OutputFormat = "n"
                    .Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
                    .SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
                    .Text = Nothing
                    .Top = 0.01!
                    .Width = 0.85!
                End With
                ReportFooter.Controls.Add(gtVALLELOR2)

                ' Labor on Income Accts heading. 9.445 plus 0.85 gives 10.295, the Left of
                ' Realized Rate.
                With lblLaborInc
                    .Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
                    .Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                    .Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
                    .Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                    .Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
                    .Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                    .Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
                    .Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                    .Height = 0.15625!
                    .Left = 9.445!
                    .Name = "lblLaborInc"
                    .Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-align: middle; ddo-char-set: 1"
                    .Tag = "heading"
                    .Text = localize("|36040|Labor on Income Accts|")
                    .Top = 0.31!
                    .Width = 0.85!
                End With
                PageHeader.Controls.Add(lblLaborInc)

                With dLaborInc
                    ' Shows LaborIncomeAccountTotal. The subtotals and grand total below are bound
                    ' to the same field, so they sum the per-record values printed here.
                    .DataField = "LaborIncomeAccountTotal"
                    .Height = 0.15625!
                    .Left = 9.445!
                    .Name = "dLaborInc"
                    .OutputFormat = "n"
                    .Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
                    .Tag = "detail"
                    .Text = Nothing
                    .Top = 0.01!
                    .Width = 0.85!
                End With
                Detail.Controls.Add(dLaborInc)

                ' Level-one subtotal of LaborIncomeAccountTotal per GroupHeader1 group.
                With g1LaborInc
                    .DataField = "LaborIncomeAccountTotal"
                    .Height = 0.15625!
                    .Left = 9.445!
                    .Name = "g1LaborInc"
                    .OutputFormat = "n"
                    .Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
                    .SummaryGroup = "GroupHeader1"
                    .SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
                    .Text = Nothing
                    .Top = 0.01!
                    .Width = 0.85!
                End With
                GroupFooter1.Controls.Add(g1LaborInc)


                ' Level-two subtotal of LaborIncomeAccountTotal per GroupHeader2 group.
                With g2LaborInc
                    .DataField = "LaborIncomeAccountTotal"
                    .Height = 0.15625!
                    .Left = 9.445!
                    .Name = "g2LaborInc"
                    .OutputFormat = "n"
                    .Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
                    .SummaryGroup = "GroupHeader2"
                    .SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
                    .Text = Nothing
                    .Top = 0.01!
                    .Width = 0.85!
                End With
                GroupFooter2.Controls.Add(g2LaborInc)

                ' Grand total of LaborIncomeAccountTotal, printed once after the last record.
                With gtLaborInc
                    .Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
                    .Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                    .DataField = "LaborIncomeAccountTotal"
                    .Height = 0.15625!
                    .Left = 9.445!
                    .Name = "gtLaborInc"
                    .OutputFormat = "n"
                    .Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
                    .SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
                    .Text = Nothing
                    .Top = 0.01!
                    .Width = 0.85!
                End With
                ReportFooter.Controls.Add(gtLaborInc)

                ' CanGrow lets the heading expand downward to fit its caption. The With block sets
                ' Height to only 0.01, so the label's printed height comes from its text, such as
                ' the lines "Realized Rate" needs within 0.86 inch.
                lblHourlyRate.CanGrow = True
                With lblHourlyRate
                    .Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
                    .Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                    .Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
                    .Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                    .Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
                    .Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                    .Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
                    .Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                    ' This near-zero height works only together with CanGrow set above. Without
                    ' it, the caption would have almost no room.
                    .Height = 0.01!
                    ' 10.295 follows Labor on Income Accts, which ends at 9.445 plus 0.85.
                    .Left = 10.295!
                    .Name = "lblHourlyRate"
                    .Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-align: middle; ddo-char-set: 1"
                    .Tag = "heading"
                    .Text = localize("|36036|Realized Rate|")
                    .Top = 0.31!
                    ' 0.8600004 is the width shared by this and the next two columns. 10.295 plus
                    ' 0.8600004 gives the 11.155001 Left of Realized Cost, so the last three
                    ' columns stay edge to edge.
                    .Width = 0.8600004!
                End With
                PageHeader.Controls.Add(lblHourlyRate)

                ' CanGrow lets the rate cell grow taller when its formatted value needs more room.
                ' No Height is set in this block.
                dHourlyRate.CanGrow = True
                With dHourlyRate
                    .Left = 10.295!
                    .Name = "dHourlyRate"
                    .OutputFormat = "n"
                    .Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
                    .Text = Nothing
                    .Top = 0.01!
                    .Width = 0.8600004!
                End With
                Detail.Controls.Add(dHourlyRate)

                ' Level-one rate subtotal, allowed to grow and reset per GroupHeader1 group.
                g1HourlyRate.CanGrow = True
                With g1HourlyRate
                    .Left = 10.295!
                    .Name = "g1HourlyRate"
                    .OutputFormat = "n"
                    .Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
                    .SummaryGroup = "GroupHeader1"
                    .SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
                    .Text = Nothing
                    .Top = 0.01!
                    .Width = 0.8600004!
                End With
                GroupFooter1.Controls.Add(g1HourlyRate)

                ' Level-two rate subtotal, allowed to grow and reset per GroupHeader2 group.
                g2HourlyRate.CanGrow = True
                With g2HourlyRate
                    .Left = 10.295!
                    .Name = "g2HourlyRate"
                    .OutputFormat = "n"
                    .Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
                    .SummaryGroup = "GroupHeader2"
                    .SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
                    .Text = Nothing
                    .Top = 0.01!
                    .Width = 0.8600004!
                End With
                GroupFooter2.Controls.Add(g2HourlyRate)

                ' Grand-total rate cell, allowed to grow, with the double-underline footer
                ' borders.
                gtHourlyRate.CanGrow = True
                With gtHourlyRate
                    .Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
                    .Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                    ' As in mode 1, the rate grand total is bound to AmountBilled and sums that
                    ' field over all records.
                    .DataField = "AmountBilled"
                    .Left = 10.295!
                    .Name = "gtHourlyRate"
                    .OutputFormat = "n"
                    .Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
                    .SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
                    .Text = Nothing
                    .Top = 0.01!
                    .Width = 0.8600004!
                End With
                ReportFooter.Controls.Add(gtHourlyRate)

                ' Realized Cost heading, which exists only in this layout. It uses the same
                ' grow-from-0.01 approach as Realized Rate, so its height follows its caption.
                lblHourlyCost.CanGrow = True
                With lblHourlyCost
                    .Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
                    .Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                    .Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
                    .Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                    .Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
                    .Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                    .Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
                    .Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                    .Height = 0.01!
                    .Left = 11.155001!
                    .Name = "lblHourlyCost"
                    .Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-align: middle; ddo-char-set: 1"
                    .Tag = "heading"
                    ' The caption goes through localize in the same pipe-delimited form as the
                    ' other headings.
                    .Text = localize("|0|Realized Cost|")
                    .Top = 0.31!
                    .Width = 0.8600004!
                End With
                PageHeader.Controls.Add(lblHourlyCost)

                ' Realized Cost detail cell. It keeps a fixed 0.15625 height but may grow beyond
                ' it.
                dHourlyCost.CanGrow = True
                With dHourlyCost
                    .Height = 0.15625!
                    .Left = 11.155001!
                    .Name = "dHourlyCost"
                    .OutputFormat = "n"
                    .Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
                    .Text = Nothing
                    .Top = 0.01!
                    .Width = 0.8600004!
                End With
                Detail.Controls.Add(dHourlyCost)

                ' Level-one Realized Cost subtotal, reset per GroupHeader1 group.
                g1HourlyCost.CanGrow = True
                With g1HourlyCost
                    .Height = 0.15625!
                    .Left = 11.155001!
                    .Name = "g1HourlyCost"
                    .OutputFormat = "n"
                    .Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
                    .SummaryGroup = "GroupHeader1"
                    .SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
                    .Text = Nothing
                    .Top = 0.01!
                    .Width = 0.8600004!
                End With
                GroupFooter1.Controls.Add(g1HourlyCost)


                ' Level-two Realized Cost subtotal, reset per GroupHeader2 group.
                g2HourlyCost.CanGrow = True
                With g2HourlyCost
                    .Height = 0.15625!
                    .Left = 11.155001!
                    .Name = "g2HourlyCost"
                    .OutputFormat = "n"
                    .Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
                    .SummaryGroup = "GroupHeader2"
                    .SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
                    .Text = Nothing
                    .Top = 0.01!
                    .Width = 0.8600004!
                End With
                GroupFooter2.Controls.Add(g2HourlyCost)

                ' Grand-total Realized Cost cell in ReportFooter.
                gtHourlyCost.CanGrow = True
                With gtHourlyCost
                    .Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
                    .Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                    .Height = 0.15625!
                    .Left = 11.155001!
                    .Name = "gtHourlyCost"
                    .OutputFormat = "n"
                    .Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
                    .SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
                    .Text = Nothing
                    .Top = 0.01!
                    .Width = 0.8600004!
                End With
                ReportFooter.Controls.Add(gtHourlyCost)

                ' Realized Margin heading, the last column. 12.015007 plus 0.8600004 puts its
                ' right edge near 12.875 inches, the widest point of either layout.
                lblHourlyMargin.CanGrow = True
                With lblHourlyMargin
                    .Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
                    .Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                    .Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
                    .Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                    .Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
                    .Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                    .Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
                    .Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                    .Height = 0.01!
                    .Left = 12.015007!
                    .Name = "lblHourlyMargin"
                    .Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-align: middle; ddo-char-set: 1"
                    .Tag = "heading"
                    .Text = localize("|0|Realized Margin|")
                    .Top = 0.31!
                    .Width = 0.8600004!
                End With
                PageHeader.Controls.Add(lblHourlyMargin)

                ' Realized Margin detail cell. It carries the "detail" tag like the bound cells,
                ' but no DataField is assigned in this block.
                dHourlyMargin.CanGrow = True
                With dHourlyMargin
                    .Left = 12.015007!
                    .Name = "dHourlyMargin"
                    .OutputFormat = "n"
                    .Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
                    .Tag = "detail"
                    .Text = Nothing
                    .Top = 0.01!
                    .Width = 0.8600004!
                End With
                Detail.Controls.Add(dHourlyMargin)

                ' Level-one Realized Margin subtotal, reset per GroupHeader1 group.
                g1HourlyMargin.CanGrow = True
                With g1HourlyMargin
                    .Height = 0.15625!
                    .Left = 12.015007!
                    .Name = "g1HourlyMargin"
                    .OutputFormat = "n"
                    .Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
                    .SummaryGroup = "GroupHeader1"
                    .SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
                    .Text = Nothing
                    .Top = 0.01!
                    .Width = 0.8600004!
                End With
                GroupFooter1.Controls.Add(g1HourlyMargin)

                ' Level-two Realized Margin subtotal. No Height is set here, unlike its level-one
                ' counterpart.
                g2HourlyMargin.CanGrow = True
                With g2HourlyMargin
                    .Left = 12.015007!
                    .Name = "g2HourlyMargin"
                    .OutputFormat = "n"
                    .Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
                    .SummaryGroup = "GroupHeader2"
                    .SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
                    .Text = Nothing
                    .Top = 0.01!
                    .Width = 0.8600004!
                End With
                GroupFooter2.Controls.Add(g2HourlyMargin)

                ' Grand-total Realized Margin cell. It is the last control added in the Else
                ' branch.
                gtHourlyMargin.CanGrow = True
                With gtHourlyMargin
                    .Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
                    .Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                    .Left = 12.015007!
                    .Name = "gtHourlyMargin"
                    .OutputFormat = "n"
                    .Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
                    .SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
                    .Text = Nothing
                    .Top = 0.01!
                    .Width = 0.8600004!
                End With
                ReportFooter.Controls.Add(gtHourlyMargin)
            End If

            ' Runs after either branch, so setLayout receives the report with whichever column set
            ' was just added, together with the localized report title.
            setLayout(Me, localize("|36041|Project Hourly Realization Rate|"))

        End Sub

    End Class
End Namespace
