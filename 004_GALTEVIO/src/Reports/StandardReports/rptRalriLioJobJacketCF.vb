' Formats each detail row of a custom-field report from the row's DisplayType, FieldValue and
' DecimalPlaces fields. A row with DisplayType 8 becomes a full-width gray line with the value
' hidden. Other rows get a narrow label and a value formatted by formatCF.
Imports GALTEVIO.Framework
Imports GALTEVIO.Reports.Framework
Imports GrapeCity.ActiveReports

Namespace Reports.StandardReports
Public Class rptRalriLioJobJacketCF
	Private u As New GALTEVIO.Framework.Utilities
	Private arb As New GALTEVIO.Reports.Framework.ActiveReportBase

#Region " Active Reports Designer generated code "

	Public Sub New()
		MyBase.New()
		InitializeComponent()
	End Sub

    Private Sub Detail_Format(sender As Object, e As EventArgs) Handles Detail.Format
		' Visibility is reset on every row because a type-8 row hides Field2, and that setting
		' would otherwise carry into later rows.
		rtfFieldValue.Visible = False
		Field2.Visible = True
		If Me.Fields("DisplayType").Value = 8 Then
			Detail.BackColor = System.Drawing.Color.LightGray
			Field1.Width = 7.0
			Field2.Visible = False
		Else
			Detail.BackColor = System.Drawing.Color.White
			Field1.Width = 1.5
			If u.OverrideNull(Me.Fields("FieldValue").Value).Length > 0 Then
				Field2.Text = arb.formatCF(Me.Fields("DisplayType").Value, Me.Fields("FieldValue").Value, Me.Fields("DecimalPlaces").Value)
			Else
				Field2.Text = ""
			End If
		End If

	End Sub

#End Region

End Class

End Namespace
