' An ActiveReports section report that lays out twelve consecutive months of retainer figures
' against budget, with subtotals per client and per product. ReportStart fills the twelve month
' headers from the caller-set starting month and can switch off text wrapping. When the report
' option is 2, it also switches to the cost title, rebinds the month and total cells to the LG
' columns, and hides one column in each summary band. Detail_Format stores the latest product and
' client names, and the group footer handlers read them to build their captions, so footers rely
' on their details being formatted first.
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.SectionReportModel

Imports m = GALTEVIO.Utility

Public Class rptPNMonthlyHoursBudget

    ''' <summary>
    ''' Must be set to 1–12 before the report runs, because MonthName rejects other values.
    ''' ReportStart changes it twelve times, and since it wraps, it ends on the value it started
    ''' with.
    ''' </summary>
    Public miStartingMonth As Int16
    Public miStartingYear As Int16
    ''' <summary>
    ''' A value of 2 selects the cost layout; any other value keeps the hours layout built in the
    ''' designer.
    ''' </summary>
    Public miReportOption As Int16
    ''' <summary>
    ''' When true, the listed controls are set to NoWrap instead of their designer setting. With
    ''' option 2, the month cells are also set to NoWrap.
    ''' </summary>
    Public notToWrap As Boolean

    Private msReportTitle As String

    ''' <summary>
    ''' Holds the product name from the most recent detail row, cleaned by m.OverrideBlank. While it
    ''' is empty, the product footer prints plain "Subtotal".
    ''' </summary>
    Private currentProduct As String = ""
    Private currentClient As String = ""

    Private Sub rptPNMonthlyHoursBudget_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ReportStart

        ' Hours title by default; option 2 overwrites it, and Label1 receives whichever title is
        ' current at the end.
        msReportTitle = "Retainer Monthly Actual Hours with Budget"

        ' Each header takes the abbreviated name and then advances one month. For example, a start
        ' of 11 gives Nov, Dec, Jan, … Oct.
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
        ' This twelfth increment returns miStartingMonth to its original value, so reading it
        ' later still gives the caller's month.
        IncrementMonth()

        If notToWrap Then
            TextBox8.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            TextBox10.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            TextBox35.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
        End If

        ' Cost layout: the month cells point at LG columns, and the extra total column is removed
        ' from each summary band.
        If miReportOption = 2 Then
            msReportTitle = "Retainer Monthly Actual Cost with Budget"

            If notToWrap Then
                TextBox3.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
                TextBox13.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
                TextBox14.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
                TextBox15.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
                TextBox16.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
                TextBox17.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
                TextBox18.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
                TextBox21.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
                TextBox20.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
                TextBox22.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
                TextBox19.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
                TextBox12.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
                Month11.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
                Month122.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
                Month21.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
                Month22.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
                Month31.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
                Month32.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
                Month41.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
                Month42.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
                Month51.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
                Month52.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
                Month61.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
                Month62.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
                Month71.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
                Month72.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
                Month81.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
                Month82.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
                Month91.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
                Month92.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
                Month101.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
                Month102.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
                Month111.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
                Month112.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
                Month121.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
                Month123.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            End If

            ' The control numbers do not follow month order. TextBox21 shows month 8, TextBox20
            ' month 9, TextBox19 month 11 and TextBox12 month 12.
            TextBox3.DataField = "LGMonth1"
            TextBox13.DataField = "LGMonth2"
            TextBox14.DataField = "LGMonth3"
            TextBox15.DataField = "LGMonth4"
            TextBox16.DataField = "LGMonth5"
            TextBox17.DataField = "LGMonth6"
            TextBox18.DataField = "LGMonth7"
            TextBox21.DataField = "LGMonth8"
            TextBox20.DataField = "LGMonth9"
            TextBox22.DataField = "LGMonth10"
            TextBox19.DataField = "LGMonth11"
            TextBox12.DataField = "LGMonth12"

            ' Each month has two controls bound to the same LG column. Month11 pairs with Month122
            ' for month 1, and Month121 pairs with Month123 for month 12, so both controls in a
            ' pair must be changed together.
            Month11.DataField = "LGMonth1"
            Month122.DataField = "LGMonth1"
            Month21.DataField = "LGMonth2"
            Month22.DataField = "LGMonth2"
            Month31.DataField = "LGMonth3"
            Month32.DataField = "LGMonth3"
            Month41.DataField = "LGMonth4"
            Month42.DataField = "LGMonth4"
            Month51.DataField = "LGMonth5"
            Month52.DataField = "LGMonth5"
            Month61.DataField = "LGMonth6"
            Month62.DataField = "LGMonth6"
            Month71.DataField = "LGMonth7"
            Month72.DataField = "LGMonth7"
            Month81.DataField = "LGMonth8"
            Month82.DataField = "LGMonth8"
            Month91.DataField = "LGMonth9"
            Month92.DataField = "LGMonth9"
            Month101.DataField = "LGMonth10"
            Month102.DataField = "LGMonth10"
            Month111.DataField = "LGMonth11"
            Month112.DataField = "LGMonth11"
            Month121.DataField = "LGMonth12"
            Month123.DataField = "LGMonth12"


            'Primary Summary
            TextBox60.Visible = False
            ' Each control that follows is moved left by the width of the hidden TextBox60 so the
            ' band has no gap. Setting Visible to False leaves Width unchanged, so the width is
            ' still correct to subtract.
            TextBox44.Left = TextBox44.Left - TextBox60.Width
            TextBox63.Left = TextBox63.Left - TextBox60.Width
            TextBox62.Left = TextBox62.Left - TextBox60.Width
            TextBox61.Left = TextBox61.Left - TextBox60.Width
            TextBox41.Left = TextBox41.Left - TextBox60.Width

            TextBox11.Visible = False
            ' The remaining total cell in this band now shows LaborGrossMonthTotal and moves left
            ' into the space freed by TextBox11.
            TextBox28.DataField = "LaborGrossMonthTotal"
            TextBox28.Left = TextBox28.Left - TextBox11.Width
            TextBox2.Left = TextBox2.Left - TextBox11.Width
            TextBox29.Left = TextBox29.Left - TextBox11.Width
            TextBox9.Left = TextBox9.Left - TextBox11.Width
            TextBox30.Left = TextBox30.Left - TextBox11.Width

            'Secondary Subtotal
            ProjectTotal1.Visible = False
            ' In the secondary subtotal band, ProjectTotal1 is hidden and Pieces1 takes over its
            ' total role, bound to LaborGrossMonthTotal. The controls after it move left by its
            ' width.
            Pieces1.DataField = "LaborGrossMonthTotal"
            Pieces1.Left = Pieces1.Left - ProjectTotal1.Width
            TextBox7.Left = TextBox7.Left - ProjectTotal1.Width
            TextBox6.Left = TextBox6.Left - ProjectTotal1.Width
            OOP1.Left = OOP1.Left - ProjectTotal1.Width
            TextBox31.Left = TextBox31.Left - ProjectTotal1.Width

            'Total Subtotal
            ProjectTotal2.Visible = False
            ' The overall subtotal band gets the same treatment, with ProjectTotal2 hidden and
            ' Pieces2 rebound.
            Pieces2.DataField = "LaborGrossMonthTotal"
            Pieces2.Left = Pieces2.Left - ProjectTotal2.Width
            TextBox32.Left = TextBox32.Left - ProjectTotal2.Width
            TextBox33.Left = TextBox33.Left - ProjectTotal2.Width
            OOP2.Left = OOP2.Left - ProjectTotal2.Width
            TextBox34.Left = TextBox34.Left - ProjectTotal2.Width

        End If

        ' The title is set once, after the option branch, so it reflects the final choice.
        Label1.Text = msReportTitle
    End Sub

    ''' <summary>
    ''' Moves to the next month and wraps 12 to 1. Only 13 is checked, so the wrap works only when
    ''' the value starts in 1–12.
    ''' </summary>
    Private Sub IncrementMonth()
        miStartingMonth += 1
        If miStartingMonth = 13 Then miStartingMonth = 1
    End Sub

    Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format
        ' Runs for every detail row, so when a group footer formats, these fields hold the values
        ' from the group's last detail row.
        currentProduct = m.OverrideBlank(Me.Fields("ProductName").Value)
        currentClient = m.OverrideBlank(Me.Fields("ClientName").Value)
    End Sub

    Private Sub GroupFooter3_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles GroupFooter3.Format
        ' An empty product name gives "Subtotal". A product such as Widgets gives "Subtotal for
        ' Widgets".
        If currentProduct.Length = 0 Then
            txtGF3Label.Text = "Subtotal"
        Else
            txtGF3Label.Text = "Subtotal for " & currentProduct
        End If
    End Sub
    ''' <summary>
    ''' Client-level footer; it works the same way as the product footer but reads currentClient.
    ''' </summary>
    Private Sub GroupFooter1_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles GroupFooter1.Format
        If currentClient.Length = 0 Then
            txtGF1Label.Text = "Subtotal"
        Else
            txtGF1Label.Text = "Subtotal for " & currentClient
        End If
    End Sub

End Class
