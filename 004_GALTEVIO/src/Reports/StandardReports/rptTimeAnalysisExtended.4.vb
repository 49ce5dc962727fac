' Fills a time productivity report that shows actual, billable and non-billable hours and amounts
' in three parallel column sets, told apart by the suffixes none, 2 and 3. ReportStart sets the
' header dates and currency labels once. Detail_Format then computes each row's billable and
' non-billable shares as fractions in Value, and applies no-wrap and number formats when notToWrap
' is set. The two group footers and the report footer compute the same shares from their totals,
' but write them as whole-number percent strings into Text. Each share is guarded, so a zero total
' gives 0 rather than a division.
Namespace Reports.StandardReports
Partial Public Class rptTimeAnalysisExtended
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    ''' <summary>
    ''' Runs once before any section is formatted, so the header values set here are fixed for the
    ''' whole run.
    ''' </summary>
    Private Sub rptTimeAnalysisExtended_ReportStart(sender As Object, e As System.EventArgs) Handles Me.ReportStart

        setLayout(Me, "Time Productivity Analysis Extended", 1, "", 1, Nothing, "")


        ' The three header dates are copied from the sDate fields only at this point; a later
        ' change to those fields does not reach the printed header.
        txtDate1.Value = sDate1
        txtDate2.Value = sDate2
        txtDate3.Value = sDate3
        ' InStr returns the position of "Home" in currencyType, or 0 when it is absent. If treats
        ' any nonzero position as True, so "Home" anywhere in the string selects the short home
        ' label.
        If InStr(currencyType, "Home") Then
            currencyTypeShort = "Home Cur"
        Else
            ' Mid from position 12 keeps everything after the first 11 characters. A 14-character
            ' value yields "Cur: " plus its last three characters. A value of 11 characters or
            ' fewer leaves only "Cur: ", because Mid past the end returns an empty string.
            currencyTypeShort = "Cur: " & Mid(currencyType, 12)
        End If
        ' The full currency text goes to one field, and the shortened label goes to two column
        ' captions.
        Field15.Text = currencyType
        TextBox11.Text = currencyTypeShort
        TextBox14.Text = currencyTypeShort
    End Sub

    ''' <summary>
    ''' Fires once per detail record, before that row is rendered, so the shares below always use
    ''' the row's current bound hours.
    ''' </summary>
    Private Sub Detail_Format(sender As Object, e As System.EventArgs) Handles Detail.Format
        ' calculate ratios
        If notToWrap Then
            txtDetail.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            txtActualHours.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            txtBillableHours.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            txtPercBillable.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            txtNonBillableHours.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            txtPercNonBillable.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            txtGrossAmount.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            txtCostAmount.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            txtBillableHours2.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            txtPercBillable2.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            txtNonBillableHours2.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            txtPercNonBillable2.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            txtGrossAmount2.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            txtBillableHours3.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            txtPercBillable3.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            txtNonBillableHours3.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            txtPercNonBillable3.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            txtGrossAmount3.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            txtGF2TotalHours.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            txtGF2BillableHours.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            txtGF2PercBillable.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            txtGF2NonBillableHours.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            txtGF2PercNonBillable.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            txtGF2GrossAmount.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            txtGF2CostAmount.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            txtGF2BillableHours2.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            txtGF2PercBillable2.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            txtGF2NonBillableHours2.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            txtGF2PercNonBillable2.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            txtGF2GrossAmount2.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            txtGF2BillableHours3.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            txtGF2PercBillable3.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            txtGF2NonBillableHours3.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            txtGF2PercNonBillable3.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            txtGF2GrossAmount3.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            txtGF1TotalHours.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            txtGF1BillableHours.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            txtGF1PercBillable.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            txtGF1NonBillableHours.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            txtGF1PercNonBillable.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            txtGF1GrossAmount.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            txtGF1CostAmount.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            txtGF1BillableHours2.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            txtGF1PercBillable2.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            txtGF1NonBillableHours2.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            txtGF1PercNonBillable2.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            txtGF1GrossAmount2.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            txtGF1BillableHours3.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            txtGF1PercBillable3.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            txtGF1NonBillableHours3.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            txtGF1PercNonBillable3.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            txtGF1GrossAmount3.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            txtGrandTotalHours.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            txtGrandTotalBillableHours.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            txtGrandTotalPercBillable.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            txtGrandTotalNonBillableHours.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            txtGrandTotalPercNonBillable.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            txtGrandTotalGrossAmount.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            txtGrandTotalCostAmount.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            txtGrandTotalBillableHours2.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            txtGrandTotalPercBillable2.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            txtGrandTotalNonBillableHours2.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            txtGrandTotalPercNonBillable2.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            txtGrandTotalGrossAmount2.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            txtGrandTotalBillableHours3.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            txtGrandTotalPercBillable3.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            txtGrandTotalNonBillableHours3.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            txtGrandTotalPercNonBillable3.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            txtGrandTotalGrossAmount3.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            ' In this two-part format, positives show thousands separators and two decimals, and
            ' negatives show in parentheses. For example, 1234.5 prints as 1,234.50 and -1234.5
            ' prints as (1,234.50).
            txtActualHours.OutputFormat = "#,##0.00;(#,##0.00)"
            txtActualHours2.OutputFormat = "#,##0.00;(#,##0.00)"
            txtActualHours3.OutputFormat = "#,##0.00;(#,##0.00)"

            txtBillableHours.OutputFormat = "#,##0.00;(#,##0.00)"
            txtBillableHours2.OutputFormat = "#,##0.00;(#,##0.00)"
            txtBillableHours3.OutputFormat = "#,##0.00;(#,##0.00)"

            txtNonBillableHours.OutputFormat = "#,##0.00;(#,##0.00)"
            txtNonBillableHours2.OutputFormat = "#,##0.00;(#,##0.00)"
            txtNonBillableHours3.OutputFormat = "#,##0.00;(#,##0.00)"

            txtGrossAmount.OutputFormat = "#,##0.00;(#,##0.00)"
            txtGrossAmount2.OutputFormat = "#,##0.00;(#,##0.00)"
            txtGrossAmount3.OutputFormat = "#,##0.00;(#,##0.00)"

            txtCostAmount.OutputFormat = "#,##0.00;(#,##0.00)"
        End If

        ' A row with zero actual hours sets both shares to 0 instead of dividing. So neither share
        ' is left blank and the division by zero is never reached.
        If txtActualHours.Value = 0 Then
            txtPercBillable.Value = 0
            txtPercNonBillable.Value = 0
        Else
            ' The shares are stored as fractions, not percentages. With 6 billable, 2 non-billable
            ' and 8 actual hours, the row holds 0.75 and 0.25. Each share is divided separately,
            ' so the two add up to 1 only when billable plus non-billable equals actual.
            txtPercBillable.Value = txtBillableHours.Value / txtActualHours.Value
            txtPercNonBillable.Value = txtNonBillableHours.Value / txtActualHours.Value
        End If

        ' The second column set is divided by its own actual-hours field, never by the first
        ' set's. A set with hours here but none in the first set still gets real shares.
        If txtActualHours2.Value = 0 Then
            txtPercBillable2.Value = 0
            txtPercNonBillable2.Value = 0
        Else
            txtPercBillable2.Value = txtBillableHours2.Value / txtActualHours2.Value
            txtPercNonBillable2.Value = txtNonBillableHours2.Value / txtActualHours2.Value
        End If

        ' The third set follows the same rule with txtActualHours3 as its divisor.
        If txtActualHours3.Value = 0 Then
            txtPercBillable3.Value = 0
            txtPercNonBillable3.Value = 0
        Else
            txtPercBillable3.Value = txtBillableHours3.Value / txtActualHours3.Value
            txtPercNonBillable3.Value = txtNonBillableHours3.Value / txtActualHours3.Value
        End If

    End Sub

    ''' <summary>
    ''' Fires when the outer group closes, after its summary fields hold the group totals. Unlike
    ''' the detail row, it writes finished percent strings into Text.
    ''' </summary>
    Private Sub GroupFooter1_Format(sender As Object, e As System.EventArgs) Handles GroupFooter1.Format
        If notToWrap Then
            txtHeader1.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
        End If
        ' Text is compared with the number 0, so VB converts the displayed string to a Double
        ' before comparing. The test therefore depends on the summary text being parseable in the
        ' current culture.
        If txtGF1TotalHours.Text = 0 Then
            txtGF1PercBillable.Text = "0%"
            txtGF1PercNonBillable.Text = "0%"
        Else
            ' The division also runs on Text strings, converted implicitly to Double.
            ' FormatPercent(x, 0) multiplies by 100 and rounds to no decimals, so 6 / 8 gives
            ' "75%" and 1 / 3 gives "33%".
            txtGF1PercBillable.Text = FormatPercent(txtGF1BillableHours.Text / txtGF1TotalHours.Text, 0)
            txtGF1PercNonBillable.Text = FormatPercent(txtGF1NonBillableHours.Text / txtGF1TotalHours.Text, 0)
        End If
        ' The second and third sets are checked against their own totals. A zero in one set blanks
        ' out only that set's shares to "0%".
        If txtGF1TotalHours2.Text = 0 Then
            txtGF1PercBillable2.Text = "0%"
            txtGF1PercNonBillable2.Text = "0%"
        Else

            txtGF1PercBillable2.Text = FormatPercent(txtGF1BillableHours2.Text / txtGF1TotalHours2.Text, 0)
            txtGF1PercNonBillable2.Text = FormatPercent(txtGF1NonBillableHours2.Text / txtGF1TotalHours2.Text, 0)
        End If
        If txtGF1TotalHours3.Text = 0 Then
            txtGF1PercBillable3.Text = "0%"
            txtGF1PercNonBillable3.Text = "0%"
        Else
            txtGF1PercBillable3.Text = FormatPercent(txtGF1BillableHours3.Text / txtGF1TotalHours3.Text, 0)
            txtGF1PercNonBillable3.Text = FormatPercent(txtGF1NonBillableHours3.Text / txtGF1TotalHours3.Text, 0)
        End If


    End Sub
    ''' <summary>
    ''' Fires when the inner group closes. It mirrors GroupFooter1 for the txtGF2 summary fields.
    ''' </summary>
    Private Sub GroupFooter2_Format(sender As Object, e As System.EventArgs) Handles GroupFooter2.Format
        If notToWrap Then
            txtHeader2.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
        End If
        ' The zero test still reads Text, but the division below reads Value. Both the displayed
        ' total and the underlying total must be nonzero for the division branch to be safe from a
        ' zero divisor.
        If txtGF2TotalHours.Text = 0 Then
            txtGF2PercBillable.Text = "0%"
            txtGF2PercNonBillable.Text = "0%"
        Else
            ' CDbl on Value converts the raw summary number instead of reparsing formatted text.
            ' For example, 12 billable of 16 total hours gives 0.75, which prints as "75%".
            txtGF2PercBillable.Text = FormatPercent(CDbl(txtGF2BillableHours.Value) / CDbl(txtGF2TotalHours.Value), 0)
            txtGF2PercNonBillable.Text = FormatPercent(CDbl(txtGF2NonBillableHours.Value) / CDbl(txtGF2TotalHours.Value), 0)
        End If
        ' Second set: both of its shares become "0%" only when its own total is zero, whatever the
        ' other sets hold.
        If txtGF2TotalHours2.Text = 0 Then
            txtGF2PercBillable2.Text = "0%"
            txtGF2PercNonBillable2.Text = "0%"
        Else
            txtGF2PercBillable2.Text = FormatPercent(CDbl(txtGF2BillableHours2.Value) / CDbl(txtGF2TotalHours2.Value), 0)
            txtGF2PercNonBillable2.Text = FormatPercent(CDbl(txtGF2NonBillableHours2.Value) / CDbl(txtGF2TotalHours2.Value), 0)
        End If
        ' Third set: the same guard and formatting, applied to the txtGF2 fields with suffix 3.
        If txtGF2TotalHours3.Text = 0 Then
            txtGF2PercBillable3.Text = "0%"
            txtGF2PercNonBillable3.Text = "0%"
        Else
            txtGF2PercBillable3.Text = FormatPercent(CDbl(txtGF2BillableHours3.Value) / CDbl(txtGF2TotalHours3.Value), 0)
            txtGF2PercNonBillable3.Text = FormatPercent(CDbl(txtGF2NonBillableHours3.Value) / CDbl(txtGF2TotalHours3.Value), 0)
        End If
    End Sub
    ''' <summary>
    ''' Fires once after all groups, when the grand-total fields hold whole-report sums. It sets no
    ''' wrap mode, because Detail_Format has already handled these controls.
    ''' </summary>
    Private Sub ReportFooter_Format(sender As Object, e As System.EventArgs) Handles ReportFooter.Format
        ' Here the zero test converts Value with CDbl, the same source the division uses, so test
        ' and divisor always agree.
        If CDbl(txtGrandTotalHours.Value) = 0 Then
            txtGrandTotalPercBillable.Text = "0%"
            txtGrandTotalPercNonBillable.Text = "0%"
        Else
            txtGrandTotalPercBillable.Text = FormatPercent(CDbl(txtGrandTotalBillableHours.Value) / CDbl(txtGrandTotalHours.Value), 0)
            txtGrandTotalPercNonBillable.Text = FormatPercent(CDbl(txtGrandTotalNonBillableHours.Value) / CDbl(txtGrandTotalHours.Value), 0)
        End If


        ' Second set: a zero grand total gives "0%" for both shares, with no division.
        If CDbl(txtGrandTotalHours2.Value) = 0 Then
            txtGrandTotalPercBillable2.Text = "0%"
            txtGrandTotalPercNonBillable2.Text = "0%"
        Else
            txtGrandTotalPercBillable2.Text = FormatPercent(CDbl(txtGrandTotalBillableHours2.Value) / CDbl(txtGrandTotalHours2.Value), 0)
            txtGrandTotalPercNonBillable2.Text = FormatPercent(CDbl(txtGrandTotalNonBillableHours2.Value) / CDbl(txtGrandTotalHours2.Value), 0)
        End If
        ' Third set: when its grand total is nonzero, 3 billable out of 4 hours prints as "75%"
        ' and 1 non-billable as "25%".
        If CDbl(txtGrandTotalHours3.Value) = 0 Then
            txtGrandTotalPercBillable3.Text = "0%"
            txtGrandTotalPercNonBillable3.Text = "0%"
        Else
            txtGrandTotalPercBillable3.Text = FormatPercent(CDbl(txtGrandTotalBillableHours3.Value) / CDbl(txtGrandTotalHours3.Value), 0)
            txtGrandTotalPercNonBillable3.Text = FormatPercent(CDbl(txtGrandTotalNonBillableHours3.Value) / CDbl(txtGrandTotalHours3.Value), 0)
        End If
    End Sub
End Class
End Namespace
