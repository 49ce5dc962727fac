' Lays out a cash-flow statement as an ActiveReports section report, indenting account rows by
' their display level and keeping a running total for each major group (1 operating, 2 investing,
' 3 financing). ReportStart records the design-time positions of the detail controls and seeds the
' totals. Each detail row then adds its amount to the total of the current group. Each group
' footer prints that group's total, and the report footer adds the three totals to get net cash
' and derive the beginning cash balance. The header, detail and footer events share the lCurMajor
' index.
Imports System.Drawing
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document.Section
Imports GrapeCity.ActiveReports.SectionReportModel
Imports GALTEVIO.Reports.Framework

Namespace Reports.StandardReports
Public Class rptGLStatementCashflow

    ''' <summary>
    ''' Design-time geometry used as the base for indenting. ReportStart overwrites these defaults
    ''' with the controls' real values before any row is formatted.
    ''' </summary>
    Dim lWidth As Double = 4.5
    Dim lLeft As Double = 0.188
    Dim lAmtLeft As Double
    Dim lAmtWidth As Double
    ''' <summary>
    ''' Set by the caller before the report runs. When true, rollup rows show their rollup amount
    ''' and are narrowed so the amount column shifts with the indent.
    ''' </summary>
    Public SummarySubTotal As Boolean
    ''' <summary>
    ''' When true, the detail events leave row geometry and fonts at their base values, and rollup
    ''' amounts count toward the group totals.
    ''' </summary>
    Public HideSubaccounts As Boolean
    Dim lCurMajor As Int32
    ''' <summary>
    ''' Indexed by MajorGroup from 1 to 3. Slot 1 starts at net income, so the operating total
    ''' includes it.
    ''' </summary>
    Dim mcTotal(3) As Double
    Public companyName As String = ""
    Public msGLCompanyLogo As String = String.Empty
    ''' <summary>
    ''' When false, group 1's header hides the adjustments label.
    ''' </summary>
    Public hasMajorGroup1 As Boolean
    Private mBoldFont As Drawing.Font
    Private mRegularFont As Drawing.Font

    Public Sub New()
        InitializeComponent()
        ' Loads captions and translations for the report's controls, keyed by control name and
        ' string key.
        loadLanguage("{'txtPeriodAmount':{},'txtPageCount':{'FR':'M','stringKey':34197,'text':'m','ES':'M','DE':'M'},'S_35934':{'text':'Investing Activities','DE':'Investitionstätigkeit','stringKey':35934,'ES':'Actividades de inversión','FR':'Activités d’investissement'},'txtAccountName':{},'txtCompanyName':{},'txtCashEnd':{},'txtCashBegin':{},'Field38':{'FR':'Montant','stringKey':34201,'text':'Amount','ES':'Cantidad','DE':'Menge'},'TextBox1':{'FR':'TextBox1 (textBox1)','stringKey':34199,'text':'TextBox1','ES':'Cuadro de texto1','DE':'TextBox1'},'txtDatePrinted':{},'txtMajorPeriodAmount':{},'S_35935':{'text':'Financing Activities','DE':'Finanzierungstätigkeiten','stringKey':35935,'ES':'Actividades de financiación','FR':'Activités de financement'},'lblTopLabel':{'FR':'État des flux de trésorerie','stringKey':34200,'text':'Statement of Cash Flows','ES':'Estado de flujos de efectivo','DE':'Darstellung der Cashflows'},'txtPageNumber':{'FR':'#','stringKey':34198,'text':'#','ES':'#','DE':'#'},'txtNetCash':{},'S_35938':{'text':'Net cash provided by Financial Activities','DE':'Nettobarmittel aus Finanzaktivitäten','stringKey':35938,'ES':'Efectivo neto proporcionado por Actividades Financieras','FR':'Trésorerie nette fournie par les activités financières'},'Field62':{'FR':'Compte','stringKey':34202,'text':'Account','ES':'Cuenta','DE':'Konto'},'S_35937':{'text':'Net cash provided by Investing Activities','DE':'Nettobarmittel aus Investitionstätigkeit','stringKey':35937,'ES':'Efectivo neto proporcionado por actividades de inversión','FR':'Trésorerie nette fournie par les activités d’investissement'},'S_35936':{'text':'Net cash provided by Operating Activities','DE':'Nettobarmittel aus betrieblicher Tätigkeit','stringKey':35936,'ES':'Efectivo neto proporcionado por las actividades operativas','FR':'Trésorerie nette fournie par les activités d’exploitation'},'txtMajorHeaderLabel':{'FR':'Activités d’exploitation','stringKey':34203,'text':'Operating Activities','ES':'Actividades operativas','DE':'Operative Tätigkeiten'},'txtNetIncome':{},'S_34203':{'stringKey':34203,'text':'Operating Activities'},'txtConditions':{}}")
    End Sub

    Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format
        ' Placeholder rows are hidden and add nothing to any total.
        If Fields("AccountNumber").Value = "dummy" Then
            Detail.Visible = False
        Else
            ' Each display level indents 0.2; for example, level 2 moves the name 0.4 right of
            ' lLeft.
            txtAccountName.Left = lLeft + (Fields("DisplayLevel").Value * 0.2)
            If Not HideSubaccounts Then
                If SummarySubTotal Then
                    ' With subtotals the amount shifts left by the indent and the name loses twice
                    ' the indent. At level 2 the name is lWidth-0.8 wide at lLeft+0.4, so its
                    ' right edge lands 0.4 left, matching the shifted amount.
                    txtPeriodAmount.Left = lAmtLeft - (Fields("DisplayLevel").Value * 0.2)
                    txtAccountName.Width = lWidth - (Fields("DisplayLevel").Value * 0.4)
                Else
                    ' Shrinking the width by the same amount as the indent keeps the name's right
                    ' edge fixed.
                    txtAccountName.Width = lWidth - (Fields("DisplayLevel").Value * 0.2)
                End If
            End If
            txtAccountName.Text = CStr(Fields("AccountName").Value)
            ' The group footer reads this value, which the group header also sets. A
            ' MajorGroup above 3 overruns mcTotal.
            lCurMajor = CInt(Fields("MajorGroup").Value)
            Detail.Visible = True

            ' A rollup row shows its amount only when SummarySubTotal is set. It adds to the group
            ' total only when subaccounts are hidden, while non-rollup rows always add their
            ' PeriodAmount.
            If Fields("Rollup").Value = 1 Then
                If Not HideSubaccounts Then
                    ' Each font is built once from the control's current font and reused on later
                    ' rows, instead of allocating one per row.
                    If mBoldFont Is Nothing Then mBoldFont = New Drawing.Font(txtAccountName.Font, FontStyle.Bold)
                    txtAccountName.Font = mBoldFont
                    txtPeriodAmount.Font = mBoldFont
                End If
                If SummarySubTotal Then
                    txtPeriodAmount.Value = Fields("PeriodAmountRollup").Value
                    txtPeriodAmount.Visible = True
                Else
                    txtPeriodAmount.Visible = False
                End If
                If HideSubaccounts Then
                    mcTotal(lCurMajor) += Fields("PeriodAmountRollup").Value
                End If
            Else
                ' Controls are reused for every row, so without this reset a row after a bold
                ' rollup row would stay bold.
                If mRegularFont Is Nothing Then mRegularFont = New Drawing.Font(txtAccountName.Font, FontStyle.Regular)
                txtAccountName.Font = mRegularFont
                txtPeriodAmount.Font = mRegularFont

                txtPeriodAmount.Visible = True
                mcTotal(lCurMajor) += Fields("PeriodAmount").Value
            End If
        End If


    End Sub

    Private Sub MajorGroupHeader_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles MajorGroupHeader.Format
        ' The footer uses this index to choose its total and label.
        lCurMajor = CInt(Fields("MajorGroup").Value)
        Select Case (Fields("MajorGroup").Value)
            Case 1
                txtMajorHeaderLabel.Text = localize("|34203|Operating Activities|")
                lblAdjustments.Visible = True
                lblNetIncome.Visible = True
                txtNetIncome.Visible = True
                ' The net income line still shows for group 1, but the adjustments label is hidden
                ' when hasMajorGroup1 is false.
                If Not hasMajorGroup1 Then
                    lblAdjustments.Visible = False
                End If
            Case 2
                txtMajorHeaderLabel.Text = localize("|35934|Investing Activities|")
                lblAdjustments.Visible = False
                lblNetIncome.Visible = False
                txtNetIncome.Visible = False
            Case 3
                txtMajorHeaderLabel.Text = localize("|35935|Financing Activities|")
                lblAdjustments.Visible = False
                lblNetIncome.Visible = False
                txtNetIncome.Visible = False
            Case Else
                txtMajorHeaderLabel.Text = localize("|34203|Operating Activities|")
                lblAdjustments.Visible = True
                lblNetIncome.Visible = True
                txtNetIncome.Visible = True
        End Select
    End Sub

    Private Sub rptGLStatementCashflow_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ReportStart
        ' Capture the layout before formatting, because Detail_Format repositions these controls
        ' on every row.
        lWidth = txtAccountName.Width
        lLeft = txtAccountName.Left
        lAmtLeft = txtPeriodAmount.Left
        lAmtWidth = txtPeriodAmount.Width

        ' Net income is the starting point of operating cash flow. The other groups start at zero.
        mcTotal(1) = Convert.ToDouble(txtNetIncome.Value)
        mcTotal(2) = 0
        mcTotal(3) = 0

        If msGLCompanyLogo.Length > 0 Then
            reportLogo = msGLCompanyLogo
        End If
        ' The title combines the company name and the localized report name on two lines.
        setLayout(Me, companyName & vbCrLf & localize("|0|Statement of Cash Flows|"), 1, "", 1, Nothing, "")

    End Sub

    Private Sub MajorGroupFooter_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles MajorGroupFooter.Format
        'show the total for major group
        txtMajorPeriodAmount.Value = mcTotal(lCurMajor)
        ' Group values other than 1 to 3 keep the label from the previous footer.
        Select Case lCurMajor
            Case 1
                lblMajorGroupFooter.Text = localize("|35936|Net cash provided by Operating Activities|")
            Case 2
                lblMajorGroupFooter.Text = localize("|35937|Net cash provided by Investing Activities|")
            Case 3
                lblMajorGroupFooter.Text = localize("|35938|Net cash provided by Financial Activities|")
        End Select
    End Sub

    Private Sub ReportFooter_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles ReportFooter.Format
        ' Slot 1 already holds net income plus operating rows, so this sum is the full net change
        ' in cash.
        Dim cashFlow As Double = mcTotal(1) + mcTotal(2) + mcTotal(3)
        txtNetCash.Value = cashFlow

        ' Beginning cash is worked back from ending cash. For example, an ending balance of 1000
        ' and a flow of 250 give 750, which replaces the shown beginning value when they differ.
        Dim cashBegin As Double = txtCashEnd.Value - cashFlow
        If cashBegin <> txtCashBegin.Value Then
            txtCashBegin.Value = cashBegin
        End If
    End Sub


End Class
End Namespace
