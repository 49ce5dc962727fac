' Maintains project statuses for the current company through stored procedures. The constructor
' names the table, key and ID fields for the inherited grid-entry base. The save passes the status
' flags from the row, reports a duplicate when the procedure returns -1 and stores the returned
' key in data. prepImport checks lengths, the display order and any flag columns present in the
' import, and validateData requires the ID, name and display order. Both turn an exception into a
' row error and False.
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Utilities
Imports com.TheSilentGroup.Fluorine

Namespace Admin

Public Class ProjectStatus
	Inherits GridEntryBase
	Implements GALTEVIO.Framework.IValidation

	Public Sub New()
		tableName = "tProjectStatus"
		primaryKeyField = "ProjectStatusKey"
		idField = "ProjectStatusID"
		dataItemParm = "ProjectStatus"
	End Sub

	''' <summary>
	''' Deletes by key alone; a negative return value records an error and returns False.
	''' </summary>
	Public Overrides Function deleteData(key As Long) As Boolean
		With d
			.RemoveParameters(False)
			.AddParameter("@ProjectStatusKey", key, 0, 0)
			.ExecNonQuery("sptProjectStatusDelete")
			If .ReturnValue < 0 Then
				appendError("This Project Status could not be deleted.", "delete", CStr(key), "")
				Return False
			Else
				Return True
			End If
		End With
	End Function

	Public Overrides Function getDataTable(Optional key As Long = 0, Optional id As String = "") As DataTable
		With d
			.RemoveParameters(False)
			.AddParameter("@ProjectStatusKey", key, 0, 0)
			.AddParameter("@ProjectStatusID", id, 0, 0)
			.AddParameter("@CompanyKey", companyKey, 0, 0)
			Return .ExecuteDataTable("sptProjectStatusGet")
		End With
	End Function

	Public Overrides Function getDataSet(key As Long, ByRef tables As Array) As DataSet

	End Function

	Public Overrides Function updateData(dataItem As ASObject) As Long
		Try
			With d
				.RemoveParameters(False)
				.AddParameter("@ProjectStatusKey", u.OverrideBlank(dataItem("ProjectStatusKey"), 0, ""), 0, 0)
				.AddParameter("@CompanyKey", companyKey, 0, 0)
				' Unlike the other fields, ID and name are passed straight from the row without
				' u.DBValue or u.OverrideBlank.
				.AddParameter("@ProjectStatusID", dataItem("ProjectStatusID"), 0, 0)
				.AddParameter("@ProjectStatus", dataItem("ProjectStatus"), 0, 0)
				.AddParameter("@DisplayOrder", u.OverrideBlank(dataItem("DisplayOrder"), 0, ""), 0, 0)
				.AddParameter("@StatusCategory", u.OverrideBlank(dataItem("StatusCategory"), 0, ""), 0, 0)
				.AddParameter("@IsActive", u.OverrideBlank(dataItem("IsActive"), 0, ""), 0, 0)
				' Active is always sent as 1 whatever the row holds; the row's own active flag
				' travels as IsActive.
				.AddParameter("@Active", 1, 0, 0)
				.AddParameter("@TimeActive", u.OverrideBlank(dataItem("TimeActive"), 0, ""), 0, 0)
				.AddParameter("@ExpenseActive", u.OverrideBlank(dataItem("ExpenseActive"), 0, ""), 0, 0)
				.AddParameter("@Locked", u.OverrideBlank(dataItem("Locked"), 0, ""), 0, 0)
				.AddParameter("@OnHold", u.OverrideBlank(dataItem("OnHold"), 0, ""), 0, 0)
				.AddParameter("@IncludeInForecast", u.OverrideBlank(dataItem("IncludeInForecast"), 0, ""), 0, 0)

				.ExecNonQuery("sptProjectStatusUpdate")
				Dim key As Long = .ReturnValue
				' Only -1 gets a message. A return of -2, for example, is still stored and
				' returned but adds no error. An exception also returns -1, through the catch,
				' with the exception text instead.
				If key < 0 Then
					If key = -1 Then
						appendError("A duplicate Project Status is preventing this record from being saved.", "row", "", "")
					End If

				End If

				data(primaryKeyField) = key
				Return key
			End With     'DB
		Catch ex As Exception
			appendError(ex.Message, "row", "", "")
			Return -1
		End Try
	End Function

	Public Function prepImport(ByRef validation As Validation) As Boolean Implements IValidation.prepImport

		Dim f As New Functions
		Dim db As DBSession

		Try
			With validation
				.validLength("ProjectStatusID", 30)
				.validLength("ProjectStatus", 200)
				.validNumber("DisplayOrder", 0, False)
				' Flag columns are optional in an import: each is checked as a boolean only when
				' the column exists, so a file without TimeActive passes that check.
				If .columnExists("TimeActive") Then
					.validBoolean("TimeActive", False)
				End If
				If .columnExists("ExpenseActive") Then
					.validBoolean("ExpenseActive", False)
				End If
				If .columnExists("IsActive") Then
					.validBoolean("IsActive", False)
				End If
				If .columnExists("Locked") Then
					.validBoolean("Locked", False)
				End If
				If .columnExists("OnHold") Then
					.validBoolean("OnHold", False)
				End If
				Return (Not .rowErrorsExist)
			End With

		Catch ex As Exception
			appendError("Validate Project Status: " & ex.Message, "row", "", "")
			validation.addRowError(ex.Message)
			Return False
		End Try

	End Function

	Public Function validateData(ByRef validation As Validation) As Boolean Implements IValidation.validateData
		Dim f As New Functions
		Try
			With validation
				Dim s As DBSession = .s
				.required("ProjectStatusID")
				.required("ProjectStatus")
				.required("DisplayOrder")

				Return Not .rowErrorsExist
			End With

		Catch ex As Exception
			appendError("Validate Project Status: " & ex.Message, "row", "", "")
			validation.addRowError(ex.Message)
			Return False
		End Try

	End Function

End Class

End Namespace
