' Serves report groups for the current company: a full list, a single group by key, a batch save
' of edited lines, and a drag reorder that sets display order. The batch is wrapped in a
' DataManager and passed to updateDM, which calls updateReportGroupLine for inserts and updates
' and deleteReportGroupLine for deletes. Errors are reported through appendError with row context
' rather than raised to the caller. Only the two write entry points check the
' adminsetup_globaloptionslists right. prepImport and validateData hold the import rules for
' IValidation.
#Region " Imports "

Imports System.ServiceProcess
Imports System.Data.SqlClient
Imports GALTEVIO.Framework

Imports com.TheSilentGroup.Fluorine

#End Region

Namespace WJAPP.Modules.Admin

#Region " ReportGroupX "

	'' Core GridRow Management
	Public Class ReportGroupX
		Inherits RemoteObjectHandler
		Implements IValidation

		''	*********************************************
		''	Function:		ReportGroupX loadReportGroups
		''	*********************************************
		Function loadReportGroups(ByVal request As ASObject) As ASObject
			If Not initRequest(request) Then Return response

			d.RemoveParameters()
			d.AddParameter("@CompanyKey", companyKey)
			Dim table = d.ExecuteDataTable("sptReportGroupGetList")
			addTable(table, "list")

			Return setResponse
		End Function

		''	*********************************************
		''	Function:		ReportGroupX updateReportGroup
		''	*********************************************
		Function updateReportGroup(ByVal request As ASObject) As ASObject
			If Not initRequest(request) Then Return response
			If Not hasRight("adminsetup_globaloptionslists") Then Return setResponseAccessDenied()

			' Unlike OfficeX, the lines are wrapped in a DataManager before updateDM, which also
			' gets an extra True argument.
			Dim dm As New DataManager(CType(parms("lines"), ASObject))

			response("keyMap") = updateDM(dm, "lines", "ReportGroupKey", AddressOf updateReportGroupLine, AddressOf updateReportGroupLine, AddressOf deleteReportGroupLine, True)

			Return setResponse
		End Function

		Private Function updateReportGroupLine(ByVal item As ASObject) As Long
			Try
				' keyValue starts as the incoming key and changes only on a non-negative return. A
				' failed update of key 12 returns 12, and a failed new line returns 0.
				Dim keyValue As Long = u.OverrideBlank(item("ReportGroupKey"), 0)

				d.RemoveParameters()
				d.AddParameter("@ReportGroupKey", keyValue)
				d.AddParameter("@CompanyKey", companyKey)
				d.AddParameter("@GroupName", u.DBValue(item("GroupName")))
				d.AddParameter("@GroupType", u.OverrideBlank(item("GroupType"), 0))
				d.AddParameter("@DisplayOrder", u.OverrideBlank(item("DisplayOrder"), 0))
				d.ExecNonQuery("sptReportGroupUpdate")
				If d.ReturnValue < 0 Then
					' The error code is always the fixed string "-1", whatever negative value came
					' back.
					appendError("-1", "row", u.OverrideBlank(item("ReportGroupKey"), 0))
				Else
					keyValue = d.ReturnValue
				End If
				response("ReportGroupKey") = keyValue
				Return keyValue
			Catch ex As Exception
				' Any exception is reported by its message, and -1 is returned as the key.
				appendError(ex.Message, "row")
				Return -1
			End Try
		End Function

		Public Sub deleteReportGroupLine(ByVal item As ASObject)
			d.RemoveParameters()
			d.AddParameter("@ReportGroupKey", item("ReportGroupKey"))
			d.ExecNonQuery("sptReportGroupDelete")
			If d.ReturnValue < 0 Then
				' "-2" tells a failed delete apart from a failed save, which uses "-1".
				appendError("-2", "row", u.OverrideBlank(item("ReportGroupKey"), 0))
			End If
		End Sub

		''	*********************************************
		''	Function:		ReportGroupX getData
		''	*********************************************
		Public Function getData(ByVal request As ASObject) As ASObject
			If Not initRequest(request) Then Return response

			d.RemoveParameters()
			d.AddParameter("@ReportGroupKey", u.OverrideBlank(parms("ReportGroupKey"), 0, ""))
			Dim table = d.ExecuteDataTable("sptReportGroupGet")
			addTable(table)

			Return setResponse()
		End Function

		Public Function updateReportGroupDisplayOrder(ByVal request As ASObject) As ASObject
			If Not initRequest(request) Then Return response
			If Not hasRight("adminsetup_globaloptionslists") Then Return setResponseAccessDenied()

			d.RemoveParameters()
			d.AddParameter("@CompanyKey", companyKey)
			' dragKey and displayOrder are passed without conversion. The rows returned replace
			' the "list" table so the client gets the new order.
			d.AddParameter("@InsertedKey", parms("dragKey"))
			d.AddParameter("@InsertedDisplayOrder", parms("displayOrder"))
			Dim table = d.ExecuteDataTable("sptReportGroupUpdateDisplayOrder")
			addTable(table, "list")

			Return setResponse()
		End Function

		''' <summary>
		''' GroupName may be at most 300 characters, and DisplayOrder must be a number.
		''' </summary>
		Public Function prepImport(ByRef validation As Validation) As Boolean Implements IValidation.prepImport
			With validation
				.validLength("GroupName", 300)
				.validNumber("DisplayOrder", 0, False)
			End With
			Return Not validation.rowErrorsExist
		End Function

		Public Function validateData(ByRef validation As Validation) As Boolean Implements IValidation.validateData
			With validation
				' GroupName is the only required field.
				.required("GroupName")
			End With

			Return Not validation.rowErrorsExist
		End Function
	End Class

#End Region

End Namespace
