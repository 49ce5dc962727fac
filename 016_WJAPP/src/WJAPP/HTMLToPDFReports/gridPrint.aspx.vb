' Renders a saved client grid to PDF. Page_Load loads the print job by the k query key and refuses
' it unless it belongs to the current company and user. It deserializes the job's JSON ReportParms
' into row data, column definitions, header groups and styling field names. For grouped headers it
' writes each group's start column and total width back into the group objects, so a header row
' can span the columns below it.
Imports MELVOTRO.u
Imports MELVOTRO.f
Imports GALTEVIO.Framework.Converters
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices

Namespace WJAPP.HTMLToPDFReports
	Public Class gridPrint
		Inherits WJAPP.Framework.HTMLToPDFReportBase
		Protected Const indentAmount As Double = 20.0

		Protected rptData As Array
		Protected parms As com.TheSilentGroup.Fluorine.ASObject
		Protected columns As Array
		Protected headerGroups As Array
		Protected groupedColumns As Boolean
		Protected levelField As String = ""
		Protected boldField As String = ""
		Protected boldValue As String = ""
		Protected totals As com.TheSilentGroup.Fluorine.ASObject
		Protected showTotals As Boolean
		Protected left As Double

		Protected groupCounter As Integer = 0
		Protected groupObj As com.TheSilentGroup.Fluorine.ASObject
		Protected firstColumnDataField As String = ""

        Protected i As Long
		Protected column As com.TheSilentGroup.Fluorine.ASObject
		Protected dataField, dataType As String
		Protected totalColumn As String
		Protected width As Double
		Protected headerText As String
		Protected textAlign As String
		Protected cellStyle As String


		Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

			If Not initRequest(True) Then setResponseAccessDenied()

			d.RemoveParameters(False)
			d.AddParameter("@GridPrintKey", u.OverrideBlank(QS("k", False), 0, ""), 0, 0)
			Dim printJob As DataRow = d.ExecuteDataRow("sptGridPrintGet")
			If printJob Is Nothing Then responseEnd()

			' Both keys must match the current session; a job saved under another user or company
			' is refused.
			If u.OverrideNull(printJob("CompanyKey"), 0) <> companyKey Or _
			 u.OverrideNull(printJob("UserKey"), 0) <> userKey Then setResponseAccessDenied()

			Dim parmsData As String = u.OverrideNull(printJob("ReportParms"))
			If parmsData.Length > 0 Then
				Dim serializer As WJsonSerializer = New WJsonSerializer()
				parms = serializer.DeserializeObject(parmsData)
				If parms Is Nothing Then Return
				rptData = parms("data")
				columns = parms("columns")
				headerGroups = parms("headerGroups")
				groupedColumns = headerGroups.Length > 0
				levelField = u.OverrideBlank(parms("levelField"))
				boldField = u.OverrideBlank(parms("boldField"))
				' When no boldValue is supplied it defaults to "1".
				boldValue = u.OverrideBlank(parms("boldValue"), "1")

				' totals is optional: if it is missing or not an object, the cast or Count throws,
				' the error is swallowed and showTotals stays False.
				Try
					totals = CType(parms("totals"), com.TheSilentGroup.Fluorine.ASObject)
					If (totals.Count > 0) Then showTotals = True
				Catch ex As Exception

				End Try

				If groupedColumns Then
					For i = 0 To headerGroups.Length - 1
						groupObj = headerGroups(i)
						If groupObj Is Nothing Then Continue For

						groupObj("startColumn") = groupCounter

						'build group width
						Dim groupWidth As Double = 0.0
                        ' Each group covers the next count columns, so groups follow one another
                        ' left to right with no gaps. Example: counts 2 and 3 over widths 100, 50,
                        ' 80, 80, 40 give start 0 and width 150, then start 2 and width 200. A
                        ' group whose span would pass the last column keeps width 0, but the
                        ' counter still advances.
                        Dim span As Integer = u.OverrideBlank(groupObj("count"), 0, "")
						If Not (groupCounter + span > columns.Length) Then
                            For j As Integer = groupCounter To groupCounter + span - 1
                                groupWidth += u.OverrideBlank(columns(j)("width"), 0.0, "", 2)
                            Next
                        End If
                        groupObj("width") = groupWidth

                        groupCounter += span
                    Next
                    ' Reset so the groups can be walked again from the first one, with groupObj
                    ' already pointing at it.
                    groupCounter = 0
                    groupObj = headerGroups(groupCounter)
                End If

			End If

		End Sub
	End Class
End Namespace
