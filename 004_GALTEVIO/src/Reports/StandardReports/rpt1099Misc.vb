' Fills one 1099-MISC form per recipient record. ReportStart writes the payer block and tax year
' once, from rCompany and reportingYear. FetchData copies each record's fields into the private
' fields and text boxes. Detail_Format then moves the single amount box to the form position for
' that record's box code. rCompany and reportingYear must be set before the report runs, because
' ReportStart reads them.
Option Explicit On
Imports DDCssLib
Imports GrapeCity.ActiveReports
Namespace Reports.StandardReports
    Partial Public Class rpt1099Misc
        Inherits GALTEVIO.Reports.Framework.ActiveReportBase

#Region "Variable Declarations"

        Private f As New GALTEVIO.Framework.Functions
        ''' <summary>
        ''' ReportStart indexes this row by CompanyName, the D-prefixed address columns, Phone,
        ''' EINNumber and StateEINNumber, so all of these columns must exist.
        ''' </summary>
        Public rCompany As DataRow
        Public i As Long = 0
        Public reportingYear As String
        Private iRepeatCount As Int16 = 5
        Private msPayerAddress As String
        Private msPayerPhone As String
        Private msPayerEIN As String
        Private msPayerStateEIN As String
        Private msRecipientEIN As String
        Private msRecipientName As String
        Private msRecipientStreet As String
        Private msRecipientCityState As String
        Private msBox As String
        Private mdAmount As Double
        ''' <summary>
        ''' Amount position in inches, set in Detail_Format from the box code and kept between
        ''' records.
        ''' </summary>
        Private mdAmount1Top As Double
        Private mdAmount1Left As Double
        Private mdAmount2Top As Double
        Private mdAmount2Left As Double
        ''' <summary>
        ''' Set per record in FetchData and read in Detail_Format to show or hide lblFATCA.
        ''' </summary>
        Private mbFATCA As Boolean

#End Region

#Region " ActiveReports Designer generated code "

        Public Sub New()
            MyBase.New()
            'This call is required by the ActiveReports Designer.
            InitializeComponent()
            'Add any initialization after the InitializeComponent() call.
            loadLanguage("{'txtStateEINNumber':{},'txtPayerEIN1':{},'txtStreet1':{},'txtAmount1':{},'txtCityState1':{},'txtRecipName1':{},'txtPayer1':{},'txtRecipEIN1':{}}")

        End Sub

#End Region

#Region "Event Handlers"

        Private Sub rpt1099Misc_ReportStart(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.ReportStart
            ' Phone is joined to the postal code argument after a line break, so it prints on its
            ' own line below the address.
            msPayerAddress = m.OverrideNull(rCompany("CompanyName")) & vbNewLine & GALTEVIO.Modules.Reports.SourceFiles.Common.FormatAddress(rCompany("DAddress1"), rCompany("DAddress2"), rCompany("DAddress3"), rCompany("DCity"), rCompany("DState"), rCompany("DPostalCode") & vbNewLine & rCompany("Phone"), "")
            msPayerEIN = m.OverrideNull(rCompany("EINNumber"))
            msPayerStateEIN = m.OverrideNull(rCompany("StateEINNumber"))
            txtPayer1.Text = msPayerAddress
            txtPayerEIN1.Text = msPayerEIN
            txtStateEINNumber.Text = msPayerStateEIN
            lblTaxYear.Text = reportingYear

        End Sub
        Private Sub rpt1099Misc_FetchData(ByVal sender As Object, ByVal eArgs As GrapeCity.ActiveReports.SectionReport.FetchEventArgs) Handles Me.FetchData

            msRecipientEIN = m.OverrideNull(Fields("EINNumber").Value)
            msRecipientName = m.OverrideNull(Fields("CompanyName").Value)
            ' The DBA name is added on a second line only when it is non-empty.
            If m.OverrideNull(Fields("DBA").Value).Length > 0 Then
                msRecipientName &= vbNewLine & m.OverrideNull(Fields("DBA").Value)
            End If
            msRecipientStreet = m.OverrideNull(Fields("Address1").Value)
            If m.OverrideNull(Fields("Address2").Value).Length > 0 Then
                msRecipientStreet &= vbNewLine & m.OverrideNull(Fields("Address2").Value)
            End If
            ' Address3 continues the Address2 line after a space rather than starting a new line.
            If m.OverrideNull(Fields("Address3").Value).Length > 0 Then
                msRecipientStreet &= " " & m.OverrideNull(Fields("Address3").Value)
            End If

            ' City, state and postal code are joined into one line in the form "City, ST 12345".
            msRecipientCityState = m.OverrideNull(Fields("City").Value & ", " & Fields("State").Value & " " & Fields("PostalCode").Value)
            mdAmount = m.OverrideNull(Fields("PaymentAmount").Value, 0, 2)
            msBox = m.OverrideNull(Fields("Box1099").Value)
            mbFATCA = m.OverrideBlank(Fields("FATCAFilingRequirement").Value, False, "")

            txtRecipName1.Text = msRecipientName
            txtRecipEIN1.Text = msRecipientEIN
            txtStreet1.Text = msRecipientStreet
            txtCityState1.Text = msRecipientCityState
            txtAmount1.Value = mdAmount
        End Sub
        Private Sub Detail_Format(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Detail.Format
            lblFATCA.Visible = mbFATCA
            ' Box 07 can switch the alignment to centre, so it is reset to left for every record.
            ' Without this reset, later records would stay centred.
            txtAmount1.Alignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Left
            ' A blank box code is treated as "01". Codes with no case here, such as "04" or "11",
            ' leave the position from the previous record unchanged.
            Select Case m.OverrideBlank(msBox, "01")
                Case "01"
                    mdAmount1Left = 4.2
                    mdAmount1Top = 0.8
                Case "02"
                    mdAmount1Left = 4.2
                    mdAmount1Top = 1.3
                Case "03"
                    mdAmount1Left = 4.2
                    mdAmount1Top = 1.65
                Case "05"
                    mdAmount1Left = 4.2
                    mdAmount1Top = 2.3
                Case "06"
                    mdAmount1Left = 5.5
                    mdAmount1Top = 2.3
                Case "07"
                    mdAmount1Left = 4.0
                    mdAmount1Top = 2.8
                    ' Box 07 shows a mark instead of the amount. For example, 6200 prints a
                    ' centred "X", while 5000 or less prints blank.
                    If m.OverrideBlank(txtAmount1.Value, 0, "") > 5000 Then
                        txtAmount1.Value = "X"
                        txtAmount1.Alignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Center
                    Else
                        txtAmount1.Value = ""
                    End If
                Case "08"
                    mdAmount1Left = 5.5
                    mdAmount1Top = 2.8
                Case "09"
                    mdAmount1Left = 4.1
                    mdAmount1Top = 3.3
                Case "10"
                    mdAmount1Left = 5.5
                    mdAmount1Top = 3.3
                Case "14"
                    mdAmount1Left = 4.2
                    mdAmount1Top = 4.3
                Case "15"
                    mdAmount1Left = 5.5
                    mdAmount1Top = 4.3
            End Select
            ' The final position is applied after the Select, so every case takes effect in the
            ' same place.
            txtAmount1.Top = mdAmount1Top
            txtAmount1.Left = mdAmount1Left
        End Sub

#End Region

    End Class
End Namespace
