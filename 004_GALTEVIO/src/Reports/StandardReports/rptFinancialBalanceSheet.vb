' Builds a balance sheet as an ActiveReports section report in one of three layouts, chosen by
' public flags the caller sets before the run: a portrait single-amount sheet, a landscape
' comparative sheet with three amount columns, or a landscape one-year monthly sheet with twelve
' amount columns. Nine of the twelve monthly columns are created at run time by copying designer
' text boxes. ReportStart reads the flags and the comma-separated header list once, then places
' and sizes controls, sets page width and orientation, and passes the title and any company logo
' to setLayout. Detail_Format then runs for each data row. It indents the account name by the
' Level field and applies the Bold and Border fields to every amount box, finding the generated
' monthly boxes by the names ReportStart gave them.
Imports GALTEVIO.Framework
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Export.Html


Namespace Reports.StandardReports
Public Class rptFinancialBalanceSheet
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase
    ''' <summary>
    ''' First line of the page title; setLayout receives it joined to the report display name by a
    ''' line break.
    ''' </summary>
    Public companyName As String = ""
    ''' <summary>
    ''' If this flag and isOneYrMthly are both set, the layout follows the comparative branch, but
    ''' the title ends up as the monthly one, because the monthly title is assigned after the
    ''' comparative one.
    ''' </summary>
    Public isComparative As Boolean = False
    Public isOneYrMthly As Boolean = False
    ''' <summary>
    ''' Comma-separated column titles with no trimming of spaces. The comparative layout uses the
    ''' first two when the list is not empty, and the monthly layout needs at least twelve. A
    ''' shorter list raises an index error at the first missing item.
    ''' </summary>
    Public columnHeaders As String = ""
    ''' <summary>
    ''' Height in report units (inches) given to every header and detail box in the monthly layout,
    ''' including the copies made in the loop.
    ''' </summary>
    Public sHeaderHeight As Single = 0.172
    Public arrColumnHeaders() As String
    ''' <summary>
    ''' Only a value above zero triggers the logo lookup; otherwise the logo stays empty.
    ''' </summary>
    Public glCompanyKey As Long = 0
    Dim glCompanyLogo As String = ""
    Dim rptDisplayName As String = localize("|35885|Balance Sheet|")
    ''' <summary>
    ''' Width of the account column. Detail_Format subtracts each row's indent from this fixed value
    ''' rather than from dWidth, because dWidth is repurposed as the month column width.
    ''' </summary>
    Dim dWidthStatic As Double = 5.43
    ''' <summary>
    ''' Starts as the account column width and becomes 0.875 once the monthly layout has placed the
    ''' account column.
    ''' </summary>
    Dim dWidth As Double = dWidthStatic
    ''' <summary>
    ''' Running left edge used while the monthly columns are laid out left to right.
    ''' </summary>
    Dim dLeft As Double = 0
    Public HeaderGroups(12) As String
    Public Sub New()
        MyBase.New()

        'This call is required by the ActiveReport Designer
        InitializeComponent()
        ' Registers the translations for the string keys that the localize calls in this class
        ' pass in their "|key|default|" strings.
        loadLanguage("{'S_35888':{'text':'Account','DE':'Konto','stringKey':35888,'ES':'Cuenta','FR':'Compte'},'S_35886':{'text':'Comparative Balance Sheet','DE':'Vergleichende Bilanz','stringKey':35886,'ES':'Balance comparativo','FR':'Bilan comparatif'},'S_35887':{'text':'One Year Monthly Balance Sheet','DE':'Ein Jahr monatliche Bilanz','stringKey':35887,'ES':'Balance mensual de un año','FR':'Bilan mensuel d’un an'},'S_35889':{'text':'Amount','DE':'Menge','stringKey':35889,'ES':'Cantidad','FR':'Montant'},'S_35885':{'text':'Balance Sheet','DE':'Bilanz','stringKey':35885,'ES':'Balance','FR':'Bilan'}}")
    End Sub

    Private Sub rptFinancialBalanceSheet_ReportStart(sender As Object, e As EventArgs) Handles Me.ReportStart
        ' Resets the title on every start so that a previous mode's title does not carry over. The
        ' branches below may then replace it.
        rptDisplayName = localize("|35885|Balance Sheet|")
        'this calls for a comparative FS for the columns with the given column headers
        If isComparative Then
            rptDisplayName = localize("|35886|Comparative Balance Sheet|")
        End If
        'this calls for a one year 12 month column tem forecast for the columns winth the given column headergs (the months)
        If isOneYrMthly Then
            ' The monthly layout indexes this array directly, so the split must happen before the
            ' layout branch reads items 0 to 11.
            arrColumnHeaders = columnHeaders.Split(",")
            rptDisplayName = localize("|35887|One Year Monthly Balance Sheet|")
        End If
        If isComparative Then
            ' Only the first two titles are applied, to the first two amount headers; a one-item
            ' list fails on index 1.
            If columnHeaders.Length > 0 Then 'there is a list of column calues to be used with the header titles
                'first split the items in the list
                arrColumnHeaders = columnHeaders.Split(",")
                txtAmount1Header.Text = arrColumnHeaders(0)
                txtAmount2Header.Text = arrColumnHeaders(1)
            End If
            'this calls for a comparative FS for the columns showing just the amount and the compare amount
            Me.PrintWidth = 11
            ' Comparative output is an 11-inch-wide landscape page.
            Me.PageSettings.Orientation = GrapeCity.ActiveReports.Document.Section.PageOrientation.Landscape
            '4/11/2016 - for now, we will keep with showing all three FS comparative report formats
            txtAmount2Header.Visible = True
            ' Both branches set the visibility of columns 2 and 3 explicitly, because the portrait
            ' branch hides them.
            txtAmount2.Visible = True
            txtAmount3Header.Visible = True
            txtAmount3.Visible = True
        ElseIf isOneYrMthly Then
            ' Provisional width only; it is replaced after the loop by the width actually used.
            Me.PrintWidth = 18.7
            Me.PageSettings.Orientation = GrapeCity.ActiveReports.Document.Section.PageOrientation.Landscape
            ' Account column header starts at the left margin with the full account width.
            txtAccountHeader.Text = localize("|35888|Account|")
            txtAccountHeader.Height = sHeaderHeight
            txtAccountHeader.Left = 0
            txtAccountHeader.Width = dWidth


            ' Top, Left and Width here are only starting values; Detail_Format moves and narrows
            ' this box for each row by the indent level.
            txtAccountName.Height = sHeaderHeight
            txtAccountName.Top = 0
            txtAccountName.Left = 0
            txtAccountName.Width = dWidth

            'the remaining columns will be fixed at 0.875 inch each - enough for 12 months
            dLeft = dWidth
            ' From here dWidth means one month column. dLeft starts at 5.43, the right edge of the
            ' account column.
            dWidth = 0.875
            ' Months 1 to 3 reuse the designer's boxes. For each month, a group title, an "Amount"
            ' header and the detail amount share the same Left and Width so they line up in one
            ' column.
            txtColGroup1.Text = arrColumnHeaders(0)
            txtColGroup1.Left = dLeft
            txtColGroup1.Width = dWidth
            txtColGroup1.Height = sHeaderHeight
            txtColGroup1.Alignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Center
            '6/17/2014 - added header row for each column of the detail group of columns
            txtAmount1Header.Text = localize("|35889|Amount|")
            txtAmount1Header.Left = dLeft
            txtAmount1Header.Width = dWidth
            txtAmount1Header.Height = sHeaderHeight
            txtAmount1Header.Alignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Center
            ' The data source must supply fields Amount1 to Amount12 for the monthly layout; the
            ' loop below binds the rest by the same pattern.
            txtAmount1.DataField = "Amount1"
            txtAmount1.Top = 0
            txtAmount1.Left = dLeft
            txtAmount1.Width = dWidth
            txtAmount1.Height = sHeaderHeight
            txtAmount1.Alignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Right
            ' Worked positions: month 1 sits at 5.43, month 2 at 6.305, month 3 at 7.18, and the
            ' loop starts month 4 at 8.055.
            dLeft += dWidth
            txtColGroup2.Text = arrColumnHeaders(1)
            txtColGroup2.Left = dLeft
            txtColGroup2.Width = dWidth
            txtColGroup2.Height = sHeaderHeight
            txtColGroup2.Alignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Center
            txtAmount2Header.Text = localize("|35889|Amount|")
            txtAmount2Header.Left = dLeft
            txtAmount2Header.Width = dWidth
            txtAmount2Header.Height = sHeaderHeight
            txtAmount2Header.Alignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Center
            txtAmount2.DataField = "Amount2"
            txtAmount2.Top = 0
            txtAmount2.Left = dLeft
            txtAmount2.Width = dWidth
            txtAmount2.Height = sHeaderHeight
            txtAmount2.Alignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Right
            dLeft += dWidth
            txtColGroup3.Text = arrColumnHeaders(2)
            txtColGroup3.Left = dLeft
            txtColGroup3.Width = dWidth
            txtColGroup3.Height = sHeaderHeight
            txtColGroup3.Alignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Center
            txtAmount3Header.Text = localize("|35889|Amount|")
            txtAmount3Header.Left = dLeft
            txtAmount3Header.Width = dWidth
            txtAmount3Header.Height = sHeaderHeight
            txtAmount3Header.Alignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Center
            txtAmount3.DataField = "Amount3"
            txtAmount3.Top = 0
            txtAmount3.Left = dLeft
            txtAmount3.Width = dWidth
            txtAmount3.Height = sHeaderHeight
            txtAmount3.Alignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Right
            dLeft += dWidth
            '///Add the sum file hreader to the Page Header collection
            '///Add the column headers
            'create the remaining columns (4 to 12) for the months of the 1 year forecast
            For iMonth As Int16 = 4 To 12

                ' CopyControl copies size, font, alignment and borders but not Left, Text, Name or
                ' Tag, so each copy sets those here before it is added to the section.
                Dim txtAdd As SectionReportModel.TextBox = CopyControl(txtColGroup1)

                With txtAdd
                    ' The group title for month N uses item N-1 of the header array, so month 12
                    ' reads index 11.
                    .Name = "txtColGroup" & iMonth.ToString
                    .Text = arrColumnHeaders(iMonth - 1)
                    .Left = dLeft
                    .Tag = "heading"
                    .Alignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Center
                End With
                ' Titles and amount headers go into the page header so they repeat on every page;
                ' the amount boxes go into the detail section.
                Me.PageHeader1.Controls.Add(txtAdd)


                'create new column header for the amount column
                txtAdd = CopyControl(txtAmount1Header)

                With txtAdd
                    ' This name follows the same "txtAmountN" pattern as the detail boxes with a
                    ' "Header" suffix, so it does not clash with them.
                    .Name = "txtAmount" & iMonth.ToString & "Header"
                    .Text = localize("|35889|Amount|")
                    .Left = dLeft
                    .Tag = "heading"
                    .Alignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Center
                End With
                Me.PageHeader1.Controls.Add(txtAdd)

                'create new amount column
                txtAdd = CopyControl(txtAmount1, True)

                ' The copy was made with Numeric set, so it gets the "n" number format, which is
                ' not copied from the source box.
                With txtAdd
                    .DataField = "Amount" & iMonth.ToString
                    ' Detail_Format finds these boxes by exactly this name to apply bold and
                    ' borders, so the pattern here and there must stay the same.
                    .Name = "txtAmount" & iMonth.ToString
                    .Top = 0
                    .Left = dLeft
                    .Tag = "detail"
                    .Alignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Right
                End With
                ' Added to the detail section, so each data row prints this month's amount from
                ' the field bound above.
                Me.Detail1.Controls.Add(txtAdd)


                ' Uses the literal column width, which equals dWidth here; changing one without
                ' the other would misalign the columns.
                dLeft += 0.875

            Next

            ' Worked width: 5.43 + 12 × 0.875 = 15.93, plus a 0.1 margin gives 16.03.
            Me.PrintWidth = dLeft + 0.1
        Else
            ' Default layout is an 8-inch portrait page that shows only the first amount column
            ' and hides the group title row.
            Me.PrintWidth = 8
            Me.PageSettings.Orientation = GrapeCity.ActiveReports.Document.Section.PageOrientation.Portrait
            txtColGroup1.Visible = False
            txtAmount2Header.Visible = False
            txtAmount2.Visible = False
            txtAmount3Header.Visible = False
            txtAmount3.Visible = False
        End If
        ' The logo comes from the company's GL row; OverrideBlank turns a missing value in the
        ' ReportLogo column into a usable string for setLayout.
        If glCompanyKey > 0 Then
            Dim oFunctions As New GALTEVIO.Framework.Functions()
            Dim dtGLCompany As DataRow = oFunctions.GetGLCompanyRow(glCompanyKey)
            glCompanyLogo = OverrideBlank(dtGLCompany("ReportLogo"))
        End If
        ' The title is two lines, the company name and then the display name chosen above; the
        ' logo passed is empty unless the lookup ran.
        setLayout(Me, companyName & vbCrLf & rptDisplayName, , , , , glCompanyLogo)

    End Sub

    ''' <summary>
    ''' Makes a new box that matches CopyFrom in Top, Height, Width, Font, Alignment and each border
    ''' side's style and color. When Numeric is True it also gets the "n" output format. Callers
    ''' must set position, name, text and data binding themselves.
    ''' </summary>
    Private Function CopyControl(ByVal CopyFrom As SectionReportModel.TextBox, Optional ByVal Numeric As Boolean = False) As SectionReportModel.TextBox
        Dim txtCopy As New SectionReportModel.TextBox
        With txtCopy
            .Top = CopyFrom.Top
            .Height = CopyFrom.Height
            .Width = CopyFrom.Width
            .Font = CopyFrom.Font
            .Alignment = CopyFrom.Alignment
            If Numeric Then .OutputFormat = "n"
            ' The border is read from a clone, and each side's style and color are written onto
            ' the new box's own border one by one.
            Dim txtBorder As GrapeCity.ActiveReports.Border = CopyFrom.Border.Clone()
            .Border.LeftStyle = txtBorder.LeftStyle
            .Border.LeftColor = txtBorder.LeftColor
            .Border.RightStyle = txtBorder.RightStyle
            .Border.RightColor = txtBorder.RightColor
            .Border.TopStyle = txtBorder.TopStyle
            .Border.TopColor = txtBorder.TopColor
            .Border.BottomStyle = txtBorder.BottomStyle
            .Border.BottomColor = txtBorder.BottomColor
        End With

        Return txtCopy

    End Function

    ''' <summary>
    ''' Runs once per detail row. Control settings made here stay in place for later rows, so every
    ''' branch sets bold or regular and a full border style explicitly. Otherwise one bold or ruled
    ''' row would carry its look into the rows after it.
    ''' </summary>
    Private Sub Detail_Format(ByVal sender As Object, ByVal e As EventArgs) Handles Detail1.Format
        ' Indent is 0.2 per Level, with a null Level treated as 0. For Level 2 the name moves to
        ' 0.4 and its width drops to 5.03, so its right edge stays at 5.43.
        Me.txtAccountName.Left = OverrideNull(Me.Fields("Level").Value, 0) * 0.2
        Me.txtAccountName.Width = dWidthStatic - OverrideNull(Me.Fields("Level").Value, 0) * 0.2
        'display bold fonst if instructed to do so by the source data (from the GL Financial FS insert)
        If OverrideNull(Me.Fields("Bold").Value, 0) <> 0 Then
            ' A nonzero Bold field makes the account name and every amount box in the row bold. A
            ' zero or null value restores regular in the Else branch.
            Me.txtAccountName.Font = New System.Drawing.Font(Me.txtAccountName.Font, Drawing.FontStyle.Bold)
            Me.txtAmount1.Font = New System.Drawing.Font(Me.txtAmount1.Font, Drawing.FontStyle.Bold)
            Me.txtAmount2.Font = New System.Drawing.Font(Me.txtAmount2.Font, Drawing.FontStyle.Bold)
            Me.txtAmount3.Font = New System.Drawing.Font(Me.txtAmount3.Font, Drawing.FontStyle.Bold)
            ' The monthly layout's generated boxes for months 4 to 12 are not designer fields, so
            ' they are found by name and styled one by one.
            If isOneYrMthly Then
                For iMonth As Int16 = 4 To 12
                    ' The lookup depends on the names set in ReportStart; the check for Nothing
                    ' guards the styling of a box that is not found.
                    Dim txtAdd As SectionReportModel.TextBox = DirectCast(Me.Detail1.Controls("txtAmount" & iMonth.ToString), SectionReportModel.TextBox)
                    If Not IsNothing(txtAdd) Then
                        txtAdd.Font = New System.Drawing.Font(txtAdd.Font, Drawing.FontStyle.Bold)
                    End If
                Next
            End If
        Else
            Me.txtAccountName.Font = New System.Drawing.Font(Me.txtAccountName.Font, Drawing.FontStyle.Regular)
            Me.txtAmount1.Font = New System.Drawing.Font(Me.txtAmount1.Font, Drawing.FontStyle.Regular)
            Me.txtAmount2.Font = New System.Drawing.Font(Me.txtAmount2.Font, Drawing.FontStyle.Regular)
            Me.txtAmount3.Font = New System.Drawing.Font(Me.txtAmount3.Font, Drawing.FontStyle.Regular)
            If isOneYrMthly Then
                For iMonth As Int16 = 4 To 12
                    Dim txtAdd As SectionReportModel.TextBox = DirectCast(Me.Detail1.Controls("txtAmount" & iMonth.ToString), SectionReportModel.TextBox)
                    If Not IsNothing(txtAdd) Then
                        txtAdd.Font = New System.Drawing.Font(txtAdd.Font, Drawing.FontStyle.Regular)
                    End If
                Next
            End If
        End If
        'show this detail section with no line on the top and a black line at the bottom (border field with a 1 value)
        If OverrideNull(Me.Fields("Border").Value, 0) = 1 Then
            ' A Border value of 1 draws a solid black line under each amount and no top line.
            Me.txtAmount1.Border.BottomColor = System.Drawing.Color.Black
            Me.txtAmount1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtAmount1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid

            Me.txtAmount2.Border.BottomColor = System.Drawing.Color.Black
            Me.txtAmount2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtAmount2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid

            Me.txtAmount3.Border.BottomColor = System.Drawing.Color.Black
            Me.txtAmount3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtAmount3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            If isOneYrMthly Then
                For iMonth As Int16 = 4 To 12
                    Dim txtAdd As SectionReportModel.TextBox = DirectCast(Me.Detail1.Controls("txtAmount" & iMonth.ToString), SectionReportModel.TextBox)
                    If Not IsNothing(txtAdd) Then
                        txtAdd.Border.BottomColor = System.Drawing.Color.Black
                        txtAdd.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
                        txtAdd.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                    End If
                Next
            End If
            'show this detail section with a solid line at the top and a double line at the bottom (border field with a 2 value)
        ElseIf OverrideNull(Me.Fields("Border").Value, 0) = 2 Then
            ' A Border value of 2 draws a solid black line above and a double black line below
            ' each amount.
            Me.txtAmount1.Border.BottomColor = System.Drawing.Color.Black
            Me.txtAmount1.Border.TopColor = System.Drawing.Color.Black
            Me.txtAmount1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtAmount1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double

            Me.txtAmount2.Border.BottomColor = System.Drawing.Color.Black
            Me.txtAmount2.Border.TopColor = System.Drawing.Color.Black
            Me.txtAmount2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtAmount2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double

            Me.txtAmount3.Border.BottomColor = System.Drawing.Color.Black
            Me.txtAmount3.Border.TopColor = System.Drawing.Color.Black
            Me.txtAmount3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtAmount3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
            If isOneYrMthly Then
                For iMonth As Int16 = 4 To 12
                    Dim txtAdd As SectionReportModel.TextBox = DirectCast(Me.Detail1.Controls("txtAmount" & iMonth.ToString), SectionReportModel.TextBox)
                    If Not IsNothing(txtAdd) Then
                        txtAdd.Border.BottomColor = System.Drawing.Color.Black
                        txtAdd.Border.TopColor = System.Drawing.Color.Black
                        txtAdd.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                        txtAdd.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
                    End If
                Next
            End If
            'show only a light gray line at the bottom
        Else
            ' Any other Border value, including null read as 0, leaves only a light gray solid
            ' line under each amount.
            Me.txtAmount1.Border.BottomColor = System.Drawing.Color.LightGray
            Me.txtAmount1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtAmount1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid

            Me.txtAmount2.Border.BottomColor = System.Drawing.Color.LightGray
            Me.txtAmount2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtAmount2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid

            Me.txtAmount3.Border.BottomColor = System.Drawing.Color.LightGray
            Me.txtAmount3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
            Me.txtAmount3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            If isOneYrMthly Then
                For iMonth As Int16 = 4 To 12
                    Dim txtAdd As SectionReportModel.TextBox = DirectCast(Me.Detail1.Controls("txtAmount" & iMonth.ToString), SectionReportModel.TextBox)
                    If Not IsNothing(txtAdd) Then
                        txtAdd.Border.BottomColor = System.Drawing.Color.LightGray
                        txtAdd.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
                        txtAdd.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                    End If
                Next
            End If
        End If


    End Sub

End Class
End Namespace
