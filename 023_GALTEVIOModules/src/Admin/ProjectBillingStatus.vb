' Maintains project billing statuses for the current company. The constructor names the table, key
' and ID fields for the inherited grid-entry base. The read, save and delete overrides each clear
' d's parameters, add values and call one stored procedure. prepImport checks field lengths, the
' display order number and the Active flag, while validateData checks that the ID, name and
' display order are present. Both return True only when the Validation object holds no row errors.
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Utilities
Imports com.TheSilentGroup.Fluorine

Namespace Admin

Public Class ProjectBillingStatus
	Inherits GridEntryBase
	Implements GALTEVIO.Framework.IValidation

	Public Sub New()
		tableName = "tProjectBillingStatus"
		primaryKeyField = "ProjectBillingStatusKey"
		idField = "ProjectBillingStatusID"
		dataItemParm = "ProjectBillingStatus"
	End Sub

	''' <summary>
	''' A negative return value means the status was not deleted: an error tagged with the key is
	''' recorded and False returned.
	''' </summary>
	Public Overrides Function deleteData(key As Long) As Boolean
		With d
			.RemoveParameters(False)
			.AddParameter("@ProjectBillingStatusKey", key, 0, 0)
			.ExecNonQuery("sptProjectBillingStatusDelete")
			If .ReturnValue < 0 Then
				appendError("This Project Billing Status could not be deleted.", "delete", CStr(key), "")
				Return False
			Else
				Return True
			End If
		End With
	End Function

	''' <summary>
	''' Key 0 and an empty ID are sent when not given, always with companyKey.
	''' </summary>
	Public Overrides Function getDataTable(Optional key As Long = 0, Optional id As String = "") As DataTable
		With d
			.RemoveParameters(False)
			.AddParameter("@ProjectBillingStatusKey", key, 0, 0)
			.AddParameter("@ProjectBillingStatusID", id, 0, 0)
			.AddParameter("@CompanyKey", companyKey, 0, 0)
			Return .ExecuteDataTable("sptProjectBillingStatusGetList")
		End With
	End Function

	Public Overrides Function getDataSet(key As Long, ByRef tables As Array) As DataSet

	End Function

	''' <summary>
	''' The ID and name go through u.DBValue, and the key, display order and Active flag through
	''' u.OverrideBlank with 0 as the fallback argument. The returned key is stored in data, and an
	''' exception gives -1.
	''' </summary>
	Public Overrides Function updateData(dataItem As ASObject) As Long
		Try
			With d
				.RemoveParameters(False)
				.AddParameter("@ProjectBillingStatusKey", u.OverrideBlank(dataItem("ProjectBillingStatusKey"), 0, ""), 0, 0)
				.AddParameter("@CompanyKey", companyKey, 0, 0)
				.AddParameter("@ProjectBillingStatusID", u.DBValue(dataItem("ProjectBillingStatusID")), 0, 0)
				.AddParameter("@ProjectBillingStatus", u.DBValue(dataItem("ProjectBillingStatus")), 0, 0)
				.AddParameter("@DisplayOrder", u.OverrideBlank(dataItem("DisplayOrder"), 0, ""), 0, 0)
				.AddParameter("@Active", u.OverrideBlank(dataItem("Active"), 0, ""), 0, 0)
				.ExecNonQuery("sptProjectBillingStatusUpdate")
				Dim key As Long = .ReturnValue
				data(primaryKeyField) = key
				Return key
			End With     'DB
		Catch ex As Exception
			appendError(ex.Message, "row", "", "")
			Return -1
		End Try
	End Function

	''' <summary>
	''' Lengths are capped at 30 for the ID and 200 for the name.
	''' </summary>
	Public Function prepImport(ByRef validation As Validation) As Boolean Implements IValidation.prepImport

		With validation
			.validLength("ProjectBillingStatusID", 30)
			.validLength("ProjectBillingStatus", 200)
			.validNumber("DisplayOrder", 0, False)
			.validBoolean("Active", True)

			Return Not .rowErrorsExist
		End With


	End Function

	Public Function validateData(ByRef validation As Validation) As Boolean Implements IValidation.validateData

		With validation
			.required("ProjectBillingStatusID")
			.required("ProjectBillingStatus")
			.required("DisplayOrder")
			Return Not .rowErrorsExist
		End With

	End Function


End Class

End Namespace
