' For each detail row, fetches that row's custom field data through spCF_GetFieldData in print
' mode 1. It binds the data, with the row's Subject, into a new rptRalriLioJobJacketSpecs
' subreport. The subreport is hidden when the row has no key or the query returns nothing.
Imports GALTEVIO.Framework
Imports GALTEVIO.Reports.Framework
Imports GrapeCity.ActiveReports

Namespace Reports.StandardReports
Public Class rptRalriLioJobJacketDetailSpec
	Private u As New GALTEVIO.Framework.Utilities
	Private d As New GALTEVIO.Framework.DAL

#Region " Active Reports Designer generated code "

	Public Sub New()
		MyBase.New()
		InitializeComponent()
	End Sub

	Private Sub rptRalriLioJobJacketDetailSpec_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ReportStart

	End Sub

    Private Sub Detail_Format(sender As Object, e As EventArgs) Handles Detail.Format
		' A null key becomes 0, which fails the check below and hides the subreport.
		Dim oKey As Long = u.OverrideNull(Me.Fields("CustomFieldKey").Value, 0)
        Dim sSubject As String = u.OverrideNull(Me.Fields("Subject").Value)
		Dim dvDetail As DataView

		Dim oReport As New rptRalriLioJobJacketSpecs

		If oKey > 0 Then
			' Parameters from the previous row are cleared first, because this one DAL instance
			' serves every detail row.
			d.RemoveParameters()
			d.AddParameter("@ObjectFieldSetKey", oKey)
			d.AddParameter("@PrintMode", 1)
			dvDetail = d.ExecuteDataView("spCF_GetFieldData")

			If d.Populated Then
				oReport.sSubject = sSubject
				oReport.DataSource = dvDetail
                SpecDetailSub.Report = oReport
                SpecDetailSub.Visible = True
			Else
				SpecDetailSub.Visible = False
			End If
		Else
			SpecDetailSub.Visible = False
		End If

	End Sub

#End Region

End Class

End Namespace
