' Lays out one detail row per task in an estimate report. FetchData copies the current record's
' fields into private members, and Detail_Format then uses them to choose totals, styles and
' indentation. It also builds a quantity sentence and attaches labor and expense subreports
' filtered to the task. ReportStart runs first: it copies fonts from the parent report's
' stylesheet, captures the base column positions that Detail_Format offsets from, and shows or
' hides the column labels. The public flags, the views and miEstType must be set by the caller
' before the report runs, because each row reads them.
Namespace Reports.StandardReports
Public Class rptEstimateTasks

    ''' <summary>
    ''' Display switches read on every row, so they must be assigned before the report starts;
    ''' several are also passed down to the subreports.
    ''' </summary>
    Public mbShowQuantity As Boolean = False
    Public mbShowRate As Boolean = False
    Public mbShowExpQuantity As Boolean = False
    Public mbShowExpRate As Boolean = False
    Public mbShowSubtasks As Boolean = True
    Public mbShowQuantityText As Boolean = False
    Public mbShowDetail As Boolean = False
    Public mbBreakoutExpenses As Boolean = False

    ''' <summary>
    ''' Chooses the labor subreport: 2 builds rptEstimateService and 3 builds rptEstimatePeople.
    ''' With mbShowDetail, any value above 1 also turns off task indentation in ReportStart.
    ''' </summary>
    Public miEstType As Short = 1

    ''' <summary>
    ''' Shared views whose RowFilter is rewritten for each task row, so they only ever show the
    ''' current task's rows; both subreports read them directly.
    ''' </summary>
    Public dvLabor As DataView
    Public dvExpense As DataView

    ''' <summary>
    ''' Styling mode for summary rows (task type 1): 0 styles everything as tracking, 1 styles only
    ''' top-level summaries as summary, and 2 styles all of them as summary.
    ''' </summary>
    Public miEstShowSubTasks As Short

    Private iTaskType As Integer
    ''' <summary>
    ''' Task depth from the TaskLevel field; it is multiplied by lPush to indent text and to pull
    ''' the amount column left.
    ''' </summary>
    Private lBump As Decimal    ' level of tasks
    ''' <summary>
    ''' Base text and amount geometry, captured in ReportStart before any row is formatted;
    ''' Detail_Format always offsets from these and never from the controls' current positions.
    ''' </summary>
    Private lTextLeft As Decimal
    Private lTextWidth As Decimal
    Private lAmtLeft As Decimal
    Private lAmtWidth As Decimal
    ''' <summary>
    ''' Indent per task level in report units. A level-2 task shifts its text by 0.4.
    ''' </summary>
    Private lPush As Decimal = CDec(0.2)
    ''' <summary>
    ''' Passed unchanged to each labor and expense subreport this row creates.
    ''' </summary>
    Public miHeaderBorderStyle As Short = 3
    Private rptLaborService As rptEstimateService
    Private rptLaborPeople As rptEstimatePeople
    Private rptExpense As rptEstimateExpenses

    Private msTaskTitle As String
    Private mdSummaryLabor As Double
    Private mdSummaryExpense As Double
    Private mdEstLabor As Double
    Private mdEstExpense As Double
    Private miShowDescOnEst As Short
    Private msDescription As String
    Private mdEstHours As Double
    Private mdSummaryHours As Double
    Private mlTaskKey As Long
    Private mlSummaryTaskKey As Long

    Public mbShowAmountOnSummary As Boolean = True
    ''' <summary>
    ''' When 0, hours and rate cells whose value is zero are hidden at the end of Detail_Format.
    ''' </summary>
    Public miEstShowZeroAmounts As Short = 1
    Public mbRemoveCurrencyFormats As Boolean

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' Registers localized texts for the label keyed 35883 and for the listed text boxes;
        ' localize("|35883|Qty|") in ReportStart relies on this key.
        loadLanguage("{'S_35883':{'text':'Qty','DE':'Qty','stringKey':35883,'ES':'Qty','FR':'Qté'},'txtAmount':{},'txtHours':{},'txtTaskTitle':{},'txtQuantityText':{},'txtRate':{}}")
    End Sub

    ''' <summary>
    ''' Runs once per record before Detail_Format and copies the record's fields into members, so
    ''' the format code never reads Fields directly. A null task type becomes 2 (estimate), a null
    ''' level becomes 0, and a null name becomes "No Task Name".
    ''' </summary>
    Private Sub rptEstimateTasks_FetchData(ByVal sender As System.Object, ByVal eArgs As GrapeCity.ActiveReports.SectionReport.FetchEventArgs) Handles Me.FetchData

        iTaskType = CInt(OverrideNull(Fields("BudgetTaskType").Value, 2))
        lBump = OverrideNull(Fields("TaskLevel").Value, 0)

        msTaskTitle = OverrideNull(Fields("TaskName").Value, "No Task Name").Trim
        mdSummaryLabor = OverrideNull(Fields("SummaryLabor").Value, 0, 2)
        mdSummaryExpense = OverrideNull(Fields("SummaryExpense").Value, 0, 2)
        mdEstLabor = OverrideNull(Fields("EstLabor").Value, 0, 2)
        mdEstExpense = OverrideNull(Fields("EstExpenses").Value, 0, 2)
        mdEstHours = OverrideNull(Fields("EstHours").Value, 0, 2)
        miShowDescOnEst = OverrideNull(Fields("ShowDescOnEst").Value, 0)
        msDescription = OverrideNull(Fields("Description").Value)
        mdSummaryHours = OverrideNull(Fields("SummaryHours").Value, 0, 2)
        mlTaskKey = OverrideNull(Fields("TaskKey").Value, 0)
        mlSummaryTaskKey = OverrideNull(Fields("SummaryTaskKey").Value, 0)

        If miEstShowZeroAmounts = 0 Then
        End If

    End Sub

    ''' <summary>
    ''' Formats one task row. It picks the summary or estimate figures, applies styles and
    ''' indentation, lays out the rate and hours columns right to left from the amount, builds the
    ''' quantity sentence, and then stacks the description, the subreports and the amount
    ''' vertically.
    ''' </summary>
    Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format

        Dim sStyle As String = ""
        ' Indents by level. With lTextLeft 1.0 and level 2, the title starts at 1.4 and is 0.4
        ' narrower, so its right edge stays fixed.
        txtTaskTitle.Left = CSng(lTextLeft + (lBump * lPush))
        txtTaskTitle.Width = CSng(lTextWidth - (lBump * lPush))
        txtTaskDesc.Left = CSng(lTextLeft + (lBump * lPush))
        txtTaskDesc.Width = CSng(lTextWidth - (lBump * lPush))
        txtTaskTitle.Text = msTaskTitle
        txtRate.Visible = mbShowRate
        txtHours.Visible = mbShowQuantity
        ' Type 1 rows are roll-ups and use the Summary* totals; every other type uses the Est*
        ' figures.
        If iTaskType = 1 Then
            ' When expenses are broken out they are reported elsewhere, so the amount shows labor
            ' only.
            If mbBreakoutExpenses Then
                txtAmount.Value = mdSummaryLabor
            Else
                txtAmount.Value = mdSummaryLabor + mdSummaryExpense
            End If

            txtHours.Value = mdSummaryHours
            txtRate.Value = SafeDiv(mdSummaryLabor, mdSummaryHours, 0.0)

            Select Case miEstShowSubTasks
                ' Flat mode: every summary row looks like a tracking row, and the description is
                ' reset to the unindented base position.
                Case 0
                    txtTaskTitle.ClassName = "TrackingSubject"
                    txtAmount.ClassName = "TrackingSubject"
                    txtHours.ClassName = "TrackingSubject"
                    txtRate.ClassName = "TrackingSubject"
                    txtQuantityText.ClassName = "TrackingDescription"
                    sStyle = "TrackingDescription"
                    txtAmount.Visible = Not mbShowDetail
                    txtTaskDesc.Left = CSng(lTextLeft)
                    txtTaskDesc.Width = CSng(lTextWidth)

                Case 1
                    ' A zero SummaryTaskKey marks a top-level summary; rows with a parent are
                    ' drawn in tracking style.
                    If mlSummaryTaskKey = 0 Then
                        txtTaskTitle.ClassName = "SummarySubject"
                        sStyle = "SummaryDescription"
                        txtAmount.ClassName = "SummarySubject"
                        txtHours.ClassName = "SummarySubject"
                        txtRate.ClassName = "SummarySubject"
                        txtQuantityText.ClassName = "SummaryDescription"
                    Else
                        'this is a child display as tracking
                        txtTaskTitle.ClassName = "TrackingSubject"
                        txtAmount.ClassName = "TrackingSubject"
                        txtHours.ClassName = "TrackingSubject"
                        txtRate.ClassName = "TrackingSubject"
                        txtQuantityText.ClassName = "TrackingDescription"
                        sStyle = "TrackingDescription"
                    End If
                    txtAmount.Visible = Not mbShowDetail
                    txtTaskDesc.Left = CSng(lTextLeft + (lBump * lPush))
                    ' The description loses twice the indent (once for its own shift and once
                    ' because the amount column moves left). The amount moves left by one indent,
                    ' so level 2 pulls it in by 0.4.
                    txtTaskDesc.Width = CSng(lTextWidth - ((lBump * lPush) * 2))
                    txtAmount.Left = CSng(lAmtLeft - (lBump * lPush))

                Case 2
                    txtTaskTitle.ClassName = "SummarySubject"
                    sStyle = "SummaryDescription"
                    txtAmount.ClassName = "SummarySubject"
                    txtHours.ClassName = "SummarySubject"
                    txtRate.ClassName = "SummarySubject"
                    txtQuantityText.ClassName = "SummaryDescription"
                    ' In this mode mbShowAmountOnSummary controls whether summary rows show any
                    ' numbers; when it is false, amount, rate and hours are all hidden.
                    If mbShowAmountOnSummary Then
                        txtAmount.Visible = True
                        txtRate.Visible = mbShowRate
                        txtHours.Visible = mbShowQuantity
                    Else
                        txtAmount.Visible = False
                        txtRate.Visible = False
                        txtHours.Visible = False
                    End If
                    txtTaskDesc.Left = CSng(lTextLeft + (lBump * lPush))
                    txtTaskDesc.Width = CSng(lTextWidth - ((lBump * lPush) * 2))
                    txtAmount.Left = CSng(lAmtLeft - (lBump * lPush))
            End Select
        Else 'estimate
            If mbBreakoutExpenses Then
                txtAmount.Value = mdEstLabor
            Else
                txtAmount.Value = mdEstLabor + mdEstExpense
            End If

            txtHours.Value = mdEstHours
            txtRate.Value = SafeDiv(mdEstLabor, mdEstHours, 0.0)
            txtTaskTitle.ClassName = "TrackingSubject"
            sStyle = "TrackingDescription"
            txtAmount.ClassName = "TrackingSubject"
            txtHours.ClassName = "TrackingSubject"
            txtRate.ClassName = "TrackingSubject"
            txtQuantityText.ClassName = "TrackingDescription"
            txtAmount.Visible = True
            ' Estimate rows pull the amount column in by the indent only when summaries show
            ' amounts, keeping estimate and summary amounts aligned at each level.
            If mbShowAmountOnSummary Then
                txtTaskDesc.Left = CSng(lTextLeft + (lBump * lPush))
                txtTaskDesc.Width = CSng(lTextWidth - ((lBump * lPush) * 2))
                txtAmount.Left = CSng(lAmtLeft - (lBump * lPush))
            Else
                txtTaskDesc.Left = CSng(lTextLeft + (lBump * lPush))
                txtTaskDesc.Width = CSng(lTextWidth - (lBump * lPush))
                txtAmount.Left = CSng(lAmtLeft)
            End If

        End If

        ' Columns are placed right to left with 0.04 gaps. With the amount at 6.0 and a rate width
        ' of 0.8, the rate starts at 5.16; hours of width 0.7 then start at 4.42.
        txtRate.Left = CSng(txtAmount.Left - txtRate.Width - 0.04)
        If mbShowRate Then
            txtHours.Left = CSng(txtRate.Left - txtHours.Width - 0.04)
        ElseIf mbShowQuantity Then
            txtHours.Left = CSng(txtAmount.Left - txtHours.Width - 0.04)
        Else
            'if neithther hours or rate are on...simply keep railing the left
            txtHours.Left = CSng(txtAmount.Left - 0.04)
        End If

        'now adjust the text width
        If txtRate.Visible Then
            If txtHours.Visible Then
                txtTaskDesc.Width = CSng(txtAmount.Left - txtRate.Width - txtHours.Width - 0.06)
            Else
                txtTaskDesc.Width = CSng(txtAmount.Left - txtRate.Width - 0.02)
            End If
        Else
            If txtHours.Visible Then
                txtTaskDesc.Width = CSng(txtAmount.Left - txtHours.Width - 0.02)
            Else
                txtTaskDesc.Width = CSng(txtAmount.Left - 0.02)
            End If
        End If


        Dim sCur As String
        Dim lfs As FontStyle
        Dim defaultFontSize As Single = 7

        ' The description appears only when the task asks for it and has text; otherwise it is
        ' cleared and hidden so it takes no space.
        If miShowDescOnEst = 1 And msDescription.Length > 0 Then
            Dim style = CType(Me.StyleSheet.Item(sStyle), GrapeCity.ActiveReports.SectionReportModel.Style)
            ' Bold and italic flags are OR-ed onto the default style value to rebuild the
            ' stylesheet's font face.
            If CBool(style.FontItalic) Then lfs = lfs Or FontStyle.Italic
            If CBool(style.FontBold) Then lfs = lfs Or FontStyle.Bold
            ' When the style yields no font size, the shared style is given 7, and that change
            ' stays in the stylesheet for later rows.
            If OverrideBlank(style.FontSize, 0, "") = 0 Then style.FontSize = defaultFontSize

            ' The whole description is selected so that SelectionFont restyles all of it with the
            ' font built from the chosen style.
            txtTaskDesc.SelectionStart = 0
            txtTaskDesc.SelectionLength = msDescription.Length

            txtTaskDesc.SelectionFont = New Font(style.FontName.ToString(), CSng(style.FontSize.ToString()), lfs)

            txtTaskDesc.Visible = True
        Else
            txtTaskDesc.Text = ""
            txtTaskDesc.Visible = False
        End If

        sCur = ""
        If mbShowQuantityText Then
            ' The quantity sentence is built only for estimate rows, or for summary rows when
            ' subtasks are hidden.
            If Not mbShowSubtasks Or iTaskType = 2 Then
                If iTaskType = 2 Then
                    ' With 10 hours, for example, the text starts "10.00 Hours at ", followed by
                    ' the hourly rate and the total labor. It uses currency formatting unless
                    ' currency formats are removed, in which case plain numbers with two decimals
                    ' are shown.
                    If mdEstHours > 0 Then
                        sCur = FormatNumber(mdEstHours, 2) & " Hours at "
                        If Not mbRemoveCurrencyFormats Then
                            sCur &= FormatCurrency(SafeDiv(mdEstLabor, mdEstHours, 0.0), culture, 2) & " per hour. Total Labor: "
                            sCur &= FormatCurrency(mdEstLabor, culture, 2)
                        Else
                            sCur &= FormatNumber(SafeDiv(mdEstLabor, mdEstHours, 0.0), 2) & " per hour. Total Labor: "
                            sCur &= FormatNumber(mdEstLabor, 2)
                        End If

                    End If
                    ' Expenses are appended only when positive and not broken out. With zero hours
                    ' the sentence begins with "  Total Expenses:".
                    If mdEstExpense > 0 And Not mbBreakoutExpenses Then

                        If Not mbRemoveCurrencyFormats Then
                            sCur &= "  Total Expenses: " & FormatCurrency(mdEstExpense, culture, 2)
                        Else
                            sCur &= "  Total Expenses: " & FormatNumber(mdEstExpense, 2)
                        End If

                    End If
                Else
                    'summary parent
                    If mdSummaryHours > 0 Then
                        sCur = FormatNumber(mdSummaryHours, 2) & " Hours at "
                        If Not mbRemoveCurrencyFormats Then
                            sCur &= FormatCurrency(SafeDiv(mdSummaryLabor, mdSummaryHours, 0.0), culture, 2) & " per hour. Total Labor: "
                            sCur &= FormatCurrency(mdSummaryLabor, culture, 2)
                        Else
                            sCur &= FormatNumber(SafeDiv(mdSummaryLabor, mdSummaryHours, 0.0), 2) & " per hour. Total Labor: "
                            sCur &= FormatNumber(mdSummaryLabor, 2)
                        End If

                    End If
                    If mdSummaryExpense > 0 And Not mbBreakoutExpenses Then

                        If Not mbRemoveCurrencyFormats Then
                            sCur &= "  Total Expenses: " & FormatCurrency(mdSummaryExpense, culture, 2)
                        Else
                            sCur &= "  Total Expenses: " & FormatNumber(mdSummaryExpense, 2)
                        End If

                    End If
                End If

                ' A non-empty sentence is aligned under the title, with the same indent and width.
                If sCur.Length > 0 Then
                    txtQuantityText.Left = txtTaskTitle.Left
                    txtQuantityText.Width = txtTaskTitle.Width
                End If
            End If
        End If
        txtQuantityText.Value = sCur
        ' Visibility follows the flag even when the sentence is empty; the vertical placement
        ' below uses the text length instead.
        txtQuantityText.Visible = mbShowQuantityText
        ' Stacks vertically: title, then the quantity sentence when it has text, then the
        ' description.
        If Len(sCur) > 0 Then
            txtQuantityText.Top = txtTaskTitle.Top + txtTaskTitle.Height
            txtTaskDesc.Top = txtQuantityText.Top + txtQuantityText.Height
        Else
            txtTaskDesc.Top = txtTaskTitle.Top + txtTaskTitle.Height
        End If
        SubReport1.Visible = False
        SubReport2.Visible = False

        ' Fresh, empty subreport instances are assigned on every row so that no previous task's
        ' data carries over; the detail branch below may replace them.
        SubReport1.Report = New rptEstimateService
        SubReport2.Report = New rptEstimateExpenses

        ' Labor and expense detail is attached only to estimate rows, and only when detail is
        ' requested.
        If mbShowDetail And iTaskType = 2 Then
            If dvLabor Is Nothing Then
                SubReport1.Visible = False
            Else
                ' The filter must be set before Count is read, because Count reflects only this
                ' task's rows. The subreport then reads the same filtered view.
                dvLabor.RowFilter = "TaskKey = " & mlTaskKey
                If dvLabor.Count > 0 Then
                    SubReport1.Visible = True
                    ' For any miEstType other than 2 or 3, SubReport1 stays visible and holds the
                    ' empty rptEstimateService assigned above.
                    If miEstType = 2 Then
                        'service
                        rptLaborService = New rptEstimateService
                        rptLaborService.mbRemoveCurrencyFormats = mbRemoveCurrencyFormats
                        rptLaborService.GroupHeader1.Visible = False
                        rptLaborService.mbShowQuantity = mbShowQuantity
                        rptLaborService.mbShowRate = mbShowRate
                        rptLaborService.miHeaderBorderStyle = miHeaderBorderStyle

                        rptLaborService.DataSource = dvLabor
                        SubReport1.Report = rptLaborService
                    ElseIf miEstType = 3 Then
                        'people
                        rptLaborPeople = New rptEstimatePeople
                        rptLaborPeople.mbRemoveCurrencyFormats = mbRemoveCurrencyFormats
                        rptLaborPeople.GroupHeader1.Visible = False
                        rptLaborPeople.mbShowQuantity = mbShowQuantity
                        rptLaborPeople.mbShowRate = mbShowRate
                        rptLaborPeople.miHeaderBorderStyle = miHeaderBorderStyle

                        rptLaborPeople.DataSource = dvLabor
                        SubReport1.Report = rptLaborPeople
                    End If


                Else
                    SubReport1.Visible = False
                End If
            End If
            ' Broken-out expenses are never shown per task here.
            If mbBreakoutExpenses Then
                SubReport2.Visible = False
            Else
                If dvExpense Is Nothing Then
                    SubReport2.Visible = False
                Else
                    dvExpense.RowFilter = "TaskKey = " & mlTaskKey
                    If dvExpense.Count > 0 Then
                        SubReport2.Visible = True
                        rptExpense = New rptEstimateExpenses
                        rptExpense.mbRemoveCurrencyFormats = mbRemoveCurrencyFormats
                        rptExpense.DataSource = dvExpense
                        rptExpense.GroupHeader1.Visible = False
                        rptExpense.mbShowExpQuantity = mbShowExpQuantity
                        rptExpense.mbShowExpRate = mbShowExpRate
                        rptExpense.miHeaderBorderStyle = miHeaderBorderStyle
                        SubReport2.Report = rptExpense

                    Else
                        SubReport2.Visible = False
                    End If
                End If
            End If
        Else
            SubReport1.Visible = False
            SubReport2.Visible = False
        End If

        ' SubReport1 goes below the lowest text element that is visible; the title is the fallback
        ' when neither the quantity text nor the description shows.
        If txtQuantityText.Visible Then
            If txtTaskDesc.Visible Then
                SubReport1.Top = txtTaskDesc.Top + txtTaskDesc.Height
            Else
                SubReport1.Top = txtQuantityText.Top + txtQuantityText.Height
            End If
        Else
            If txtTaskDesc.Visible Then
                SubReport1.Top = txtTaskDesc.Top + txtTaskDesc.Height
            Else
                SubReport1.Top = txtTaskTitle.Top + txtTaskTitle.Height
            End If

        End If
        ' SubReport2 is stacked under SubReport1's position and height, whether or not SubReport1
        ' is visible.
        SubReport2.Top = SubReport1.Top + SubReport1.Height
        ' In detail mode the amount placement depends on the subreports. With both shown, it
        ' becomes a total below them with a solid top rule. With neither shown, it sits beside the
        ' title. With exactly one shown, amount, hours and rate are all hidden.
        If mbShowDetail And iTaskType = 2 Then
            If SubReport1.Visible And SubReport2.Visible Then
                txtAmount.Top = SubReport2.Top + SubReport2.Height + 0.02
                txtAmount.Border.TopColor = Color.Black
                txtAmount.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
                txtAmount.Visible = True
            ElseIf Not SubReport1.Visible And Not SubReport2.Visible Then
                txtAmount.Visible = True
                txtAmount.Top = txtTaskTitle.Top
            Else
                txtAmount.Visible = False
                txtHours.Visible = False
                txtRate.Visible = False
            End If
        End If

        ' Hides zero hours and zero rate after every other visibility decision, so this check has
        ' the final say.
        If miEstShowZeroAmounts = 0 Then
            If OverrideBlank(txtHours.Value) = 0 Then txtHours.Visible = False
            If OverrideBlank(txtRate.Value) = 0 Then txtRate.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Runs before any row. The ParentReport must define the same six style names, because each one
    ''' is read from it and copied.
    ''' </summary>
    Private Sub rptEstimateTasks_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ReportStart
        ' copy in the styles from the main report
        Dim rpt As GrapeCity.ActiveReports.SectionReportModel.Style
        Dim rpt2 As GrapeCity.ActiveReports.SectionReportModel.Style
        rpt = Me.StyleSheet.Item("SummarySubject")
        rpt2 = Me.ParentReport.StyleSheet.Item("SummarySubject")
        rpt.FontSize = rpt2.FontSize
        rpt.FontName = rpt2.FontName
        rpt.FontSize = rpt2.FontSize
        rpt.FontBold = rpt2.FontBold
        rpt.FontItalic = rpt2.FontItalic

        rpt = Me.StyleSheet.Item("SummaryDescription")
        rpt2 = Me.ParentReport.StyleSheet.Item("SummaryDescription")
        rpt.FontSize = rpt2.FontSize
        rpt.FontName = rpt2.FontName
        rpt.FontSize = rpt2.FontSize
        rpt.FontBold = rpt2.FontBold
        rpt.FontItalic = rpt2.FontItalic

        rpt = Me.StyleSheet.Item("TrackingSubject")
        rpt2 = Me.ParentReport.StyleSheet.Item("TrackingSubject")
        rpt.FontSize = rpt2.FontSize
        rpt.FontName = rpt2.FontName
        rpt.FontSize = rpt2.FontSize
        rpt.FontBold = rpt2.FontBold
        rpt.FontItalic = rpt2.FontItalic

        rpt = Me.StyleSheet.Item("TrackingDescription")
        rpt2 = Me.ParentReport.StyleSheet.Item("TrackingDescription")
        rpt.FontSize = rpt2.FontSize
        rpt.FontName = rpt2.FontName
        rpt.FontSize = rpt2.FontSize
        rpt.FontBold = rpt2.FontBold
        rpt.FontItalic = rpt2.FontItalic

        rpt = Me.StyleSheet.Item("DetailHeader")
        rpt2 = Me.ParentReport.StyleSheet.Item("DetailHeader")
        rpt.FontSize = rpt2.FontSize
        rpt.FontName = rpt2.FontName
        rpt.FontSize = rpt2.FontSize
        rpt.FontBold = rpt2.FontBold
        rpt.FontItalic = rpt2.FontItalic

        rpt = Me.StyleSheet.Item("DetailBody")
        rpt2 = Me.ParentReport.StyleSheet.Item("DetailBody")
        rpt.FontSize = rpt2.FontSize
        rpt.FontName = rpt2.FontName
        rpt.FontSize = rpt2.FontSize
        rpt.FontBold = rpt2.FontBold
        rpt.FontItalic = rpt2.FontItalic
        '--------- Apperance Settings ...
        If mbShowDetail And miEstType > 1 Then
            lPush = CDec(0)
        End If

        lTextLeft = CDec(Me.txtTaskTitle.Left)
        ' The text column ends 0.04 left of the hours label. With the title at 0.5 and lblHours at
        ' 5.0, the width is 4.46.
        lTextWidth = CDec(Me.lblHours.Left - 0.04 - lTextLeft)
        lAmtLeft = CDec(Me.txtAmount.Left)
        lAmtWidth = CDec(Me.txtAmount.Width)

        Me.lblRate.Visible = mbShowRate
        Me.lblHours.Visible = mbShowQuantity

        If mbShowDetail Then
            ' In detail mode the hours label reads the localized "Qty" text registered in the
            ' constructor.
            Me.lblHours.Text = localize("|35883|Qty|")
        End If
        ' With quantity shown but not rate, the hours label moves to sit beside the amount column,
        ' and the text width is recomputed from its new position.
        If mbShowQuantity And Not mbShowRate Then
            Me.lblHours.Left = CSng(lAmtLeft) - Me.lblHours.Width - 0.04
            lTextWidth = CDec(Me.lblHours.Left - 0.04 - lTextLeft)
        End If
        ' With neither rate nor quantity, the total label is hidden and the text column extends up
        ' to the amount column.
        If Not mbShowQuantity And Not mbShowRate Then
            Me.lblTotal.Visible = False
            lTextWidth = CDec(Me.txtAmount.Left - 0.04 - lTextLeft)
        End If
        ' Applied last, after all the labels and positions have been set up.
        If mbRemoveCurrencyFormats Then
            removeCurrencyFormats(Me)
        End If
    End Sub

End Class
End Namespace
