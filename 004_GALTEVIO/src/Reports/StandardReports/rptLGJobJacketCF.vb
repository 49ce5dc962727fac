' Formats each detail record as one custom-field row. Display type 8 rows become full-width gray
' bands; other rows show a narrow label beside a value formatted by formatCF in a plain-text
' field.
Imports GrapeCity.ActiveReports
Imports GALTEVIO.Framework
Imports GALTEVIO.Reports.Framework
Imports System.Xml.XPath

Namespace Reports.StandardReports
    Partial Public Class rptLGJobJacketCF
        Inherits SectionReport

        ''' <summary>
        ''' These helpers live as long as the report and are reused on every detail row.
        ''' </summary>
        Dim u As New Utilities
        Dim arb As New ActiveReportBase

        '******************************************************************************
        '*** Added Sections to use the same form for merge form of custom fields.
        '******************************************************************************

        Public Sub New()
            InitializeComponent()
        End Sub

        Private Sub Detail_Format(sender As Object, e As EventArgs) Handles Detail.Format
            ' A type 8 row gets a gray label 7 wide and no value; any other type gets a white
            ' label 1.5 wide beside its value.
            If Fields("DisplayType").Value = 8 Then
                Detail.BackColor = Color.LightGray
                Field1.Width = 7
            Else
                Detail.BackColor = Color.White
                Field1.Width = 1.5
                ' An empty value is not formatted, so the value text is cleared instead.
                If u.OverrideNull(Fields("FieldValue").Value).Length > 0 Then
                    rtfFieldValue.Text = CStr(arb.formatCF(CInt(Fields("DisplayType").Value), Fields("FieldValue").Value, Fields("DecimalPlaces").Value))
                Else
                    rtfFieldValue.Text = ""
                End If
            End If

            Dim nr() As String = {"<div>", "<span>", "<center>", "<p>", "<br>", "<font>", "<big>", "<small>", "<b>", " <i>", "<strike>", "<u>", "<sup>", "<sub>", "<h1>", "<h2>", "<h3>", "<h4>", "<h5>", "<h6>", "<em>", "<strong>", "<mark>", "<del>", "<ins>", "<blockquote>"}
            Dim shiftSections = False

            If shiftSections = True Then
                rtfFieldValue.Visible = True
                Field2.Visible = False
                rtfFieldValue.Html = rtfFieldValue.Text
            Else
                rtfFieldValue.Visible = False
                ' The value shows in this field, hidden on type 8 rows whose label spans the row.
                Field2.Visible = Fields("DisplayType").Value <> 8
                Field2.Text = rtfFieldValue.Text
            End If
        End Sub


    End Class
End Namespace
