' Fills a summary form's payer and contact boxes once, at report start, from the rCompany and
' rContact rows. It then handles each fetched data row by showing its form count and total and
' marking one of three form-type check boxes. Callers must set rCompany, rContact and
' reportingYear before the report runs, because ReportStart reads all three. For reporting years
' below 23, the three check boxes are moved to different positions on the page.
Namespace Reports.StandardReports
Public Class rpt1096
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase
#Region " Local Variables "
    Dim f As New GALTEVIO.Framework.Functions
    ''' <summary>
    ''' This row must be assigned before the report runs, since ReportStart reads its name, delivery
    ''' address, city, state, postal code, fax and EIN columns.
    ''' </summary>
    Public rCompany As DataRow
    Public rContact As DataRow
    Public i As Long = 0

    ''' <summary>
    ''' ReportStart converts this with CDbl, so it must hold a numeric string, and a value below 23
    ''' moves the check boxes.
    ''' </summary>
    Public reportingYear As String
    Private msPayerName, msPayerAddress, msPayerCity, msPayerFax, msContactPhone, msContactName, msContactEmail, msPayerEIN, msPayerStateEIN As String
    Private msRecipientCount, msRecipientTotal, msFormType As String
#End Region

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' The JSON is keyed by control name, and the check-box entries carry the text X under one
        ' shared string key.
        loadLanguage("{'TextBox6':{},'txtRecipientCount':{},'txt1099IntCheck':{'stringKey':36490,'DE':'X','ES':'X','text':'X','FR':'X'},'TextBox7':{},'txt1099MiscCheck':{'text':'X','stringKey':36490},'txtContactName':{},'TextBox4':{'FR':'X','stringKey':36490,'text':'X','ES':'X','DE':'X'},'TextBox3':{'text':'X','stringKey':36490},'TextBox14':{},'txtPayerName':{},'txtPayerAddress':{},'TextBox10':{},'TextBox11':{},'TextBox12':{},'TextBox13':{},'txtPayerCity':{},'TextBox5':{},'TextBox9':{},'txtRecipientTotal':{},'TextBox2':{},'TextBox1':{},'TextBox8':{}}")
    End Sub

    Private Sub rpt1099Misc_ReportStart(sender As Object, e As EventArgs) Handles Me.ReportStart

        'populate 1099MISC vars
        msPayerName = m.OverrideNull(rCompany.Item("CompanyName"))
        msPayerAddress = m.OverrideNull(rCompany.Item("DAddress1"))
        ' The second and third address lines are added on new lines only when they are non-empty,
        ' so blank lines never appear in the address box.
        If m.OverrideNull(rCompany.Item("DAddress2")).Length > 0 Then
            msPayerAddress += vbNewLine & m.OverrideNull(rCompany.Item("DAddress2"))
        End If
        If m.OverrideNull(rCompany.Item("DAddress3")).Length > 0 Then
            msPayerAddress += vbNewLine & m.OverrideNull(rCompany.Item("DAddress3"))
        End If

        msPayerCity = m.OverrideNull(rCompany.Item("DCity")) & ", " & m.OverrideNull(rCompany.Item("DState")) & " " & m.OverrideNull(rCompany.Item("DPostalCode"))
        msPayerFax = m.OverrideNull(rCompany.Item("Fax"))
        msPayerEIN = m.OverrideNull(rCompany.Item("EINNumber"))
        msPayerStateEIN = m.OverrideNull(rCompany.Item("StateEINNumber"))

        msContactName = m.OverrideNull(rContact.Item("FirstName")) & " " & m.OverrideNull(rContact.Item("LastName"))
        msContactPhone = m.OverrideNull(rContact.Item("Phone1"))
        msContactEmail = m.OverrideNull(rContact.Item("Email"))

        'print vals
        Me.txtPayerName.Text = msPayerName
        Me.txtPayerAddress.Text = msPayerAddress
        Me.txtPayerCity.Text = msPayerCity
        Me.txtContactName.Text = msContactName
        Me.TextBox7.Text = msContactPhone
        Me.TextBox8.Text = msContactEmail
        Me.TextBox9.Text = msPayerFax
        Me.TextBox10.Text = msPayerEIN
        Me.txtRecipientCount.Text = msContactEmail
        Me.txtRecipientTotal.Text = msContactEmail
        ' Select Case True runs the one Case whose condition is true, and with no Case Else, years
        ' from 23 up keep their designer positions.
        Select Case True
            Case CDbl(Me.reportingYear) < 23
                Me.txt1099MiscCheck.Left = 0.47
                Me.txt1099MiscCheck.Top = 4.72
                Me.txt1099IntCheck.Left = 6.054
                Me.txt1099IntCheck.Top = 4.06
                Me.txt1099NECCheck.Left = 0.91
                Me.txt1099NECCheck.Top = 4.72
        End Select
    End Sub
    ''' <summary>
    ''' This runs for each data row, while the payer and contact text set in ReportStart stays in
    ''' place.
    ''' </summary>
    Private Sub rpt1099Misc_FetchData(sender As Object, eArgs As GrapeCity.ActiveReports.SectionReport.FetchEventArgs) Handles Me.FetchData
        msRecipientCount = m.OverrideNull(Me.Fields("FormCount").Value)
        msRecipientTotal = m.OverrideNull(Me.Fields("FormTotal").Value, 0, 2)
        msFormType = m.OverrideNull(Me.Fields("FormType").Value)
        ' Hiding all three boxes first means only the current row's type is marked, and a type
        ' other than 1, 2 or 3 leaves every box hidden.
        Me.txt1099MiscCheck.Visible = False
        Me.txt1099IntCheck.Visible = False
        Me.txt1099NECCheck.Visible = False
        Select Case msFormType
            Case "1"    'Mis Income
                Me.txt1099MiscCheck.Visible = True
            Case "2"    'Interest
                Me.txt1099IntCheck.Visible = True
            Case "3"    'Non-Employee Compensation
                Me.txt1099NECCheck.Visible = True
            Case Else
                'do nothing
        End Select
        Me.txtRecipientCount.Text = msRecipientCount
        Me.txtRecipientTotal.Value = msRecipientTotal
    End Sub
    Private Sub Detail_Format(sender As Object, e As EventArgs) Handles Detail.Format
    End Sub

End Class
End Namespace
