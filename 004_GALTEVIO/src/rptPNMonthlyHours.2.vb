' Sets up a twelve-month report layout when the report starts. Header cells get consecutive
' abbreviated month names beginning at miStartingMonth, and the detail, group footer 1 and group
' footer 3 cells are lined up under those headers. The caller sets miStartingMonth, miReportOption
' and notToWrap before the run, because ReportStart reads them once. Option 2 switches the title
' to cost, rebinds the monthly cells to the LGMonth fields, hides the total-hours columns and
' slides the other total columns left. Each group footer's Format event builds its subtotal
' caption from the matching group header label's text.
Imports GALTEVIO.Reports.Framework
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document.Section

Partial Public Class rptPNMonthlyHours
    Inherits ActiveReportBase
    ''' <summary>
    ''' First month shown in the header, expected to be 1 to 12. ReportStart advances it through
    ''' IncrementMonth twelve times, so a valid starting value ends back where it began.
    ''' </summary>
    Public miStartingMonth As Short
    ''' <summary>
    ''' Layout choice. Only the value 2 changes anything here, switching the report to cost figures;
    ''' any other value keeps the hours layout.
    ''' </summary>
    Public miReportOption As Short
    ''' <summary>
    ''' When True, ReportStart turns off wrapping on the label-style text boxes and, under option 2,
    ''' on every monthly detail and footer cell.
    ''' </summary>
    Public notToWrap As Boolean

    ''' <summary>
    ''' Title written to Label1. It is set to the hours title first and replaced under option 2
    ''' before it is written at the end of ReportStart.
    ''' </summary>
    Dim msReportTitle As String

    Private WithEvents txtTimeCost_d As GrapeCity.ActiveReports.SectionReportModel.TextBox

    Private WithEvents txtTimeCost_gf3 As GrapeCity.ActiveReports.SectionReportModel.TextBox

    Private WithEvents txtTimeCost_gf1 As GrapeCity.ActiveReports.SectionReportModel.TextBox

    Private WithEvents txtTotalEst_d As GrapeCity.ActiveReports.SectionReportModel.TextBox

    Private WithEvents txtTotalEst_gf1 As GrapeCity.ActiveReports.SectionReportModel.TextBox

    Private WithEvents txtTotalEst_gf3 As GrapeCity.ActiveReports.SectionReportModel.TextBox

    Private WithEvents TextBox36 As GrapeCity.ActiveReports.SectionReportModel.TextBox

    Private WithEvents txtClientDivisionName As GrapeCity.ActiveReports.SectionReportModel.TextBox

    Private WithEvents Label1 As GrapeCity.ActiveReports.SectionReportModel.Label

    Private WithEvents txtMonth1 As GrapeCity.ActiveReports.SectionReportModel.TextBox

    Private WithEvents txtMonth2 As GrapeCity.ActiveReports.SectionReportModel.TextBox

    Private WithEvents txtMonth4 As GrapeCity.ActiveReports.SectionReportModel.TextBox

    Private WithEvents txtMonth5 As GrapeCity.ActiveReports.SectionReportModel.TextBox

    Private WithEvents txtMonth6 As GrapeCity.ActiveReports.SectionReportModel.TextBox

    Private WithEvents txtMonth7 As GrapeCity.ActiveReports.SectionReportModel.TextBox

    ''' <summary>
    ''' Handles ReportStart, so the layout and binding changes made here apply to every section
    ''' rendered afterwards.
    ''' </summary>
    Private Sub rptPNMonthlyHours_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ReportStart

        msReportTitle = "Retainer Monthly Actual Hours"

        ' Each header reads the current month, then IncrementMonth advances it. For example, a
        ' start of 11 gives Nov, Dec, Jan and so on through Oct. MonthName raises an error for
        ' values outside 1 to 12, so the caller must set a valid month.
        txtMonth1.Value = MonthName(miStartingMonth, True)
        IncrementMonth()
        txtMonth2.Value = MonthName(miStartingMonth, True)
        IncrementMonth()
        txtMonth3.Value = MonthName(miStartingMonth, True)
        IncrementMonth()
        txtMonth4.Value = MonthName(miStartingMonth, True)
        IncrementMonth()
        txtMonth5.Value = MonthName(miStartingMonth, True)
        IncrementMonth()
        txtMonth6.Value = MonthName(miStartingMonth, True)
        IncrementMonth()
        txtMonth7.Value = MonthName(miStartingMonth, True)
        IncrementMonth()
        txtMonth8.Value = MonthName(miStartingMonth, True)
        IncrementMonth()
        txtMonth9.Value = MonthName(miStartingMonth, True)
        IncrementMonth()
        txtMonth10.Value = MonthName(miStartingMonth, True)
        IncrementMonth()
        txtMonth11.Value = MonthName(miStartingMonth, True)
        IncrementMonth()
        txtMonth12.Value = MonthName(miStartingMonth, True)
        IncrementMonth()

        If notToWrap Then
            TextBox7.WrapMode = WrapMode.NoWrap
            TextBox8.WrapMode = WrapMode.NoWrap
            TextBox10.WrapMode = WrapMode.NoWrap
            TextBox36.WrapMode = WrapMode.NoWrap
            txtClientDivisionName.WrapMode = WrapMode.NoWrap
        End If
        ''''''''''''''''''''''''' Detail Fields'''''''''''''''''''''
        'monthly fields
        txtMonth1_d.Left = txtMonth1.Left
        ' Each detail month cell copies the Left of its header cell, so the data columns follow
        ' wherever the headers sit at run time.
        txtMonth2_d.Left = txtMonth2.Left
        txtMonth3_d.Left = txtMonth3.Left
        txtMonth4_d.Left = txtMonth4.Left
        txtMonth5_d.Left = txtMonth5.Left
        txtMonth6_d.Left = txtMonth6.Left
        txtMonth7_d.Left = txtMonth7.Left
        txtMonth8_d.Left = txtMonth8.Left
        txtMonth9_d.Left = txtMonth9.Left
        txtMonth10_d.Left = txtMonth10.Left
        txtMonth11_d.Left = txtMonth11.Left
        txtMonth12_d.Left = txtMonth12.Left

        ''''''''''''''''''''''''' Subtotal'''''''''''''''''''''
        'monthly fields
        txtMonth1_gf1.Left = txtMonth1.Left
        ' Group footer 1 and group footer 3 month cells take the same header positions, so
        ' subtotal figures sit under the detail figures.
        txtMonth2_gf1.Left = txtMonth2.Left
        txtMonth3_gf1.Left = txtMonth3.Left
        txtMonth4_gf1.Left = txtMonth4.Left
        txtMonth5_gf1.Left = txtMonth5.Left
        txtMonth6_gf1.Left = txtMonth6.Left
        txtMonth7_gf1.Left = txtMonth7.Left
        txtMonth8_gf1.Left = txtMonth8.Left
        txtMonth9_gf1.Left = txtMonth9.Left
        txtMonth10_gf1.Left = txtMonth10.Left
        txtMonth11_gf1.Left = txtMonth11.Left
        txtMonth12_gf1.Left = txtMonth12.Left

        ''''''''''''''''''''''''' Totals'''''''''''''''''''''
        'monthly fields
        txtMonth1_gf3.Left = txtMonth1.Left
        txtMonth2_gf3.Left = txtMonth2.Left
        txtMonth3_gf3.Left = txtMonth3.Left
        txtMonth4_gf3.Left = txtMonth4.Left
        txtMonth5_gf3.Left = txtMonth5.Left
        txtMonth6_gf3.Left = txtMonth6.Left
        txtMonth7_gf3.Left = txtMonth7.Left
        txtMonth8_gf3.Left = txtMonth8.Left
        txtMonth9_gf3.Left = txtMonth9.Left
        txtMonth10_gf3.Left = txtMonth10.Left
        txtMonth11_gf3.Left = txtMonth11.Left
        txtMonth12_gf3.Left = txtMonth12.Left

        ' The total, time cost and out-of-pocket cells in the detail and both footers are aligned
        ' with their headers before the option 2 shift, so that shift starts from matching
        ' positions in every section.
        txtTotalEst_d.Left = txtTotalEst.Left
        txtTotalEst_gf1.Left = txtTotalEst.Left
        txtTotalEst_gf3.Left = txtTotalEst.Left

        txtTimeCost_d.Left = txtTimeCost.Left
        txtTimeCost_gf1.Left = txtTimeCost.Left
        txtTimeCost_gf3.Left = txtTimeCost.Left

        txtOOP_d.Left = txtOOP.Left
        txtOOP_gf1.Left = txtOOP.Left
        txtOOP_gf3.Left = txtOOP.Left

        ' Widths also follow the header, so the out-of-pocket figures get the same room in every
        ' section.
        txtOOP_d.Width = txtOOP.Width 'expand outofpocket width with w/te
        txtOOP_gf1.Width = txtOOP.Width 'expand outofpocket width with w/te
        txtOOP_gf3.Width = txtOOP.Width 'expand outofpocket width with w/te

        txtTotalEst_d.Left = txtTotalEst.Left
        txtTotalEst_gf1.Left = txtTotalEst.Left
        txtTotalEst_gf3.Left = txtTotalEst.Left

        ' Everything inside this block runs after the default alignment above and depends on the
        ' positions it set.
        If miReportOption = 2 Then
            msReportTitle = "Retainer Monthly Actual Cost"

            ' Monthly number cells lose wrapping only under option 2. In the hours layout they
            ' keep their design-time wrap setting.
            If notToWrap Then
                txtMonth1_d.WrapMode = WrapMode.NoWrap
                txtMonth2_d.WrapMode = WrapMode.NoWrap
                txtMonth3_d.WrapMode = WrapMode.NoWrap
                txtMonth4_d.WrapMode = WrapMode.NoWrap
                txtMonth5_d.WrapMode = WrapMode.NoWrap
                txtMonth6_d.WrapMode = WrapMode.NoWrap
                txtMonth7_d.WrapMode = WrapMode.NoWrap
                txtMonth8_d.WrapMode = WrapMode.NoWrap
                txtMonth9_d.WrapMode = WrapMode.NoWrap
                txtMonth10_d.WrapMode = WrapMode.NoWrap
                txtMonth11_d.WrapMode = WrapMode.NoWrap
                txtMonth12_d.WrapMode = WrapMode.NoWrap

                txtMonth1_gf3.WrapMode = WrapMode.NoWrap
                txtMonth1_gf1.WrapMode = WrapMode.NoWrap
                txtMonth2_gf3.WrapMode = WrapMode.NoWrap
                txtMonth2_gf1.WrapMode = WrapMode.NoWrap
                txtMonth3_gf3.WrapMode = WrapMode.NoWrap
                txtMonth3_gf1.WrapMode = WrapMode.NoWrap
                txtMonth4_gf3.WrapMode = WrapMode.NoWrap
                txtMonth4_gf1.WrapMode = WrapMode.NoWrap
                txtMonth5_gf3.WrapMode = WrapMode.NoWrap
                txtMonth5_gf1.WrapMode = WrapMode.NoWrap
                txtMonth6_gf3.WrapMode = WrapMode.NoWrap
                txtMonth6_gf1.WrapMode = WrapMode.NoWrap
                txtMonth7_gf3.WrapMode = WrapMode.NoWrap
                txtMonth7_gf1.WrapMode = WrapMode.NoWrap
                txtMonth8_gf3.WrapMode = WrapMode.NoWrap
                txtMonth8_gf1.WrapMode = WrapMode.NoWrap
                txtMonth9_gf3.WrapMode = WrapMode.NoWrap
                txtMonth9_gf1.WrapMode = WrapMode.NoWrap
                txtMonth10_gf3.WrapMode = WrapMode.NoWrap
                txtMonth10_gf1.WrapMode = WrapMode.NoWrap
                txtMonth11_gf3.WrapMode = WrapMode.NoWrap
                txtMonth11_gf1.WrapMode = WrapMode.NoWrap
                txtMonth12_gf3.WrapMode = WrapMode.NoWrap
                txtMonth12_gf1.WrapMode = WrapMode.NoWrap
            End If

            ''''''''''''''''''''''''' Detail Fields'''''''''''''''''''''
            'monthly fields
            txtMonth1_d.DataField = "LGMonth1"
            ' Monthly cells are rebound from their design-time fields to LGMonth1 through
            ' LGMonth12. The matching footer cells get the same field names, so footer figures
            ' come from the same columns as the detail rows.
            txtMonth2_d.DataField = "LGMonth2"
            txtMonth3_d.DataField = "LGMonth3"
            txtMonth4_d.DataField = "LGMonth4"
            txtMonth5_d.DataField = "LGMonth5"
            txtMonth6_d.DataField = "LGMonth6"
            txtMonth7_d.DataField = "LGMonth7"
            txtMonth8_d.DataField = "LGMonth8"
            txtMonth9_d.DataField = "LGMonth9"
            txtMonth10_d.DataField = "LGMonth10"
            txtMonth11_d.DataField = "LGMonth11"
            txtMonth12_d.DataField = "LGMonth12"


            ''''''''''''''''''''''''' Subtotal'''''''''''''''''''''
            'monthly fields
            txtMonth1_gf3.DataField = "LGMonth1"
            txtMonth1_gf1.DataField = "LGMonth1"
            txtMonth2_gf3.DataField = "LGMonth2"
            txtMonth2_gf1.DataField = "LGMonth2"
            txtMonth3_gf3.DataField = "LGMonth3"
            txtMonth3_gf1.DataField = "LGMonth3"
            txtMonth4_gf3.DataField = "LGMonth4"
            txtMonth4_gf1.DataField = "LGMonth4"
            txtMonth5_gf3.DataField = "LGMonth5"
            txtMonth5_gf1.DataField = "LGMonth5"
            txtMonth6_gf3.DataField = "LGMonth6"
            txtMonth6_gf1.DataField = "LGMonth6"
            txtMonth7_gf3.DataField = "LGMonth7"
            txtMonth7_gf1.DataField = "LGMonth7"
            txtMonth8_gf3.DataField = "LGMonth8"
            txtMonth8_gf1.DataField = "LGMonth8"
            txtMonth9_gf3.DataField = "LGMonth9"
            txtMonth9_gf1.DataField = "LGMonth9"
            txtMonth10_gf3.DataField = "LGMonth10"
            txtMonth10_gf1.DataField = "LGMonth10"
            txtMonth11_gf3.DataField = "LGMonth11"
            txtMonth11_gf1.DataField = "LGMonth11"
            txtMonth12_gf3.DataField = "LGMonth12"
            txtMonth12_gf1.DataField = "LGMonth12"


            ' The three total columns each move one slot left into the hidden hours column's
            ' place. The order matters: total estimate takes out-of-pocket's old Left before
            ' out-of-pocket takes time cost's, and time cost moves to the hours position last.
            ' With hours at 7, time cost at 8, out-of-pocket at 9 and estimate at 10, the result
            ' is cost 7, out-of-pocket 8 and estimate 9. Reversing the order would copy
            ' already-shifted positions and stack the columns.
            txtTotalHours.Visible = False
            txtTotalEst.Left = txtOOP.Left
            txtOOP.Left = txtTimeCost.Left
            txtTimeCost.Left = txtTotalHours.Left


            txtTotalHours_d.Visible = False
            txtTotalEst_d.Left = txtOOP_d.Left
            txtOOP_d.Left = txtTimeCost_d.Left
            txtTimeCost_d.Left = txtTotalHours_d.Left
            ' The time cost cell now shows LaborGrossMonthTotal instead of its design-time field.
            ' Both footers get the same rebinding below.
            txtTimeCost_d.DataField = "LaborGrossMonthTotal"


            ' Group footer 3 gets the same hide-and-shift, using its own cells' positions as
            ' aligned earlier.
            txtTotalHours_gf3.Visible = False
            txtTotalEst_gf3.Left = txtOOP_gf3.Left
            txtOOP_gf3.Left = txtTimeCost_gf3.Left
            txtTimeCost_gf3.Left = txtTotalHours_gf3.Left
            txtTimeCost_gf3.DataField = "LaborGrossMonthTotal"

            ' Group footer 1 repeats the same hide-and-shift and rebinding.
            txtTotalHours_gf1.Visible = False
            txtTotalEst_gf1.Left = txtOOP_gf1.Left
            txtOOP_gf1.Left = txtTimeCost_gf1.Left
            txtTimeCost_gf1.Left = txtTotalHours_gf1.Left
            txtTimeCost_gf1.DataField = "LaborGrossMonthTotal"

        End If
        ' This is written after the option check, so the cost title appears when option 2 is
        ' chosen.
        Label1.Text = msReportTitle
    End Sub
    ''' <summary>
    ''' Advances the month, wrapping from 12 to 1. Only an exact 13 is reset, so the value must
    ''' start within 1 to 12.
    ''' </summary>
    Private Sub IncrementMonth()
        miStartingMonth += 1
        If miStartingMonth = 13 Then
            miStartingMonth = 1
        End If
    End Sub

    ''' <summary>
    ''' Builds the group 3 footer caption from the header label's text at format time. An empty
    ''' result from m.OverrideNull gives plain "Subtotal"; otherwise a header of "East" gives
    ''' "Subtotal for East".
    ''' </summary>
    Private Sub GroupFooter3_Format(sender As Object, e As EventArgs) Handles GroupFooter3.Format

        If m.OverrideNull(txtGH3Label.Text).Length = 0 Then
            txtGF3Label.Text = "Subtotal"
        Else
            txtGF3Label.Text = "Subtotal for " & txtGH3Label.Text
        End If

    End Sub
    ''' <summary>
    ''' Applies the same caption rule for group 1, using the group 1 header label.
    ''' </summary>
    Private Sub GroupFooter1_Format(sender As Object, e As EventArgs) Handles GroupFooter1.Format

        If m.OverrideNull(txtGH1Label.Text).Length = 0 Then
            txtGF1Label.Text = "Subtotal"
        Else
            txtGF1Label.Text = "Subtotal for " & txtGH1Label.Text
        End If

    End Sub
End Class
