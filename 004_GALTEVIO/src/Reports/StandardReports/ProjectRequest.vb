' Builds the project request report in two queries. The first query collects the file names of the
' attachments linked to the request into one newline-separated string. The second loads the
' request itself by RequestKey. The attachment list, the conditions and the request data are then
' bound to the report, which renders only when no error has been appended.
Option Explicit On
Imports com.TheSilentGroup.Fluorine
Imports System.Drawing.Printing
Imports GALTEVIO.Reports.Framework
Imports System.Data.SqlClient
Imports System.Web.HttpContext

Namespace Reports.StandardReports
Public Class ProjectRequest
	Inherits StandardReportBase

	Public Overrides Function run(ByVal request As ASObject) As ASObject

		Dim caller As Boolean = u.OverrideBlank(request("aspxCaller"), False)

		If initReport(request, caller) = False Then Return response

		reportName = "ProjectRequest"
		rpt = New rptProjectRequest

		' Parameters are cleared before each query, so the attachment query's parameters never
		' reach the request query.
		d.RemoveParameters()
		d.AddParameter("@AssociatedEntity", "ProjectRequest")
		d.AddParameter("@EntityKey", parms.Item("RequestKey"))

		Dim dt As DataTable = d.ExecuteDataTable("sptAttachmentGetEntityList")

		Dim strAttachments As String = ""

		If d.Populated Then
			For Each dr In dt.Rows
				' The first name is taken without a separator so the list has no leading newline;
				' "a.pdf" then "b.doc" gives "a.pdf" + NewLine + "b.doc".
				If strAttachments.Length = 0 Then
					strAttachments = u.OverrideBlank(dr("FileName"))
				Else
					strAttachments += ControlChars.NewLine & u.OverrideBlank(dr("FileName"))
				End If
			Next
		End If

		d.RemoveParameters()

		d.AddParameter("@RequestKey", SqlDbType.Int, u.DBValue(parms.Item("RequestKey")))

		dv = d.ExecuteDataView("sptRequestGet")

		If d.Populated Then
			' Set the values for the parent (ReportHeader) section
			rpt.listAttachments = strAttachments
			rpt.conditions = conditions
			rpt.DataSource = dv
		Else
			' With no request row, the error set here makes the check below skip rendering, but
			' the end time is still set and the response returned.
			appendError("No Data Found")
		End If

		If errorsExist = False Then runReport()

		setEndTime()
		Return response

	End Function

End Class
End Namespace
