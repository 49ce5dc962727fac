' Fills a payer summary report from two DataRows the caller assigns before it runs, plus values
' from the report's data source. ReportStart runs first: it copies the company and contact columns
' into string fields, then into text boxes. FetchData then runs for each record. It reads the form
' count, total and type, chooses which of two marker boxes is visible, and overwrites two boxes
' that were filled at start.
Option Strict Off
Option Explicit On
Imports GALTEVIO.Framework
Imports GrapeCity.ActiveReports.Export.Pdf
Imports GrapeCity.ActiveReports
Namespace Reports.StandardReports
Public Class rpt1096Misc
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase
    Private f As GALTEVIO.Framework.Functions = New GALTEVIO.Framework.Functions
    ''' <summary>
    ''' Must be set before the report runs, with CompanyName, address, DCity, DState, DPostalCode,
    ''' Fax and EINNumber columns, because ReportStart indexes it without a check.
    ''' </summary>
    Public rCompany As DataRow
    ''' <summary>
    ''' Must also be set before the report runs; ReportStart reads its FirstName, LastName, Phone1
    ''' and Email columns.
    ''' </summary>
    Public rContact As DataRow
    Public i As Long = 0
    Private iRepeatCount As Short = 5
	
	Private msPayerName As String
	Private msPayerAddress As String
	Private msPayerCity As String
	Private msPayerState As String
	Private msPayerZipCode As String
	Private msPayerFax As String
	Private msContactPhone As String
    Private msContactName As String
    Private msContactEmail As String
    Private msPayerEIN As String
    Private msPayerStateEIN As String

    Private msRecipientCount As String
    Private msRecipientTotal As String
    Private msFormType As String

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        loadLanguage("{'TextBox6':{},'TextBox7':{},'TextBox4':{'FR':'X','stringKey':33598,'text':'X','ES':'X','DE':'X'},'TextBox3':{'stringKey':33598,'text':'X'},'TextBox14':{},'TextBox10':{},'TextBox11':{},'TextBox12':{},'TextBox13':{},'TextBox5':{},'TextBox1':{},'TextBox8':{},'TextBox2':{},'TextBox9':{}}")
    End Sub

    Private Sub rpt1099Misc_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ReportStart

        msPayerName = OverrideNull(rCompany("CompanyName"))
        msPayerAddress = OverrideNull(rCompany("DAddress1"))
        If OverrideNull(rCompany("DAddress2")).Length > 0 Then
            msPayerAddress &= vbCrLf & OverrideNull(rCompany("DAddress2"))
        End If
        If OverrideNull(rCompany("DAddress3")).Length > 0 Then
            msPayerAddress &= vbCrLf & OverrideNull(rCompany("DAddress3"))
        End If
        ' This line is built even when its parts are empty; for example, Austin, TX and 78701 give
        ' "Austin, TX 78701".
        msPayerCity = OverrideNull(rCompany("DCity")) & ", " & OverrideNull(rCompany("DState")) & " " & OverrideNull(rCompany("DPostalCode"))

        msPayerFax = OverrideNull(rCompany("Fax"))
        msPayerEIN = OverrideNull(rCompany("EINNumber"))
        msPayerStateEIN = OverrideNull(rCompany("StateEINNumber"))


        msContactName = OverrideNull(rContact("FirstName")) & " " & OverrideNull(rContact("LastName"))
        msContactPhone = OverrideNull(rContact("Phone1"))
        msContactEmail = OverrideNull(rContact("Email"))


        TextBox1.Text = msPayerName
        TextBox2.Text = msPayerAddress
        TextBox5.Text = msPayerCity
        TextBox6.Text = msContactName
        TextBox7.Text = msContactPhone
        TextBox8.Text = msContactEmail
        TextBox9.Text = msPayerFax
        TextBox10.Text = msPayerEIN



        TextBox12.Text = msContactEmail
        TextBox14.Text = msContactEmail

    End Sub

    Private Sub rpt1099Misc_FetchData(ByVal sender As Object, ByVal eArgs As GrapeCity.ActiveReports.SectionReport.FetchEventArgs) Handles Me.FetchData


        msRecipientCount = OverrideNull(Me.Fields.Item("FormCount").Value)
        msRecipientTotal = OverrideNull(Me.Fields.Item("FormTotal").Value, 0.0, 2)
        msFormType = OverrideNull(Me.Fields.Item("FormType").Value)


        ' Only the exact string "1" shows TextBox3; any other value, including an empty one, shows
        ' TextBox4.
        If msFormType = "1" Then
            TextBox3.Visible = True
            TextBox4.Visible = False
        Else
            TextBox4.Visible = True
            TextBox3.Visible = False
        End If
        ' FetchData runs after ReportStart, so these lines replace the contact email that both
        ' boxes received at start.
        TextBox12.Text = msRecipientCount
        TextBox14.Value = msRecipientTotal

    End Sub

    Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format


    End Sub

End Class
End Namespace
