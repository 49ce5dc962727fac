' Maintains payment terms for the current company through stored procedures. The constructor names
' the table, key and description fields for the inherited grid-entry base. The read, save and
' delete overrides each clear d's parameters, add their values and run one procedure. Both
' validation methods check fields on a Validation object and succeed only when it holds no row
' errors. Reads and saves are scoped by companyKey, while deletes go by key alone.
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Utilities
Imports com.TheSilentGroup.Fluorine

Namespace Admin

Public Class PaymentTerms
	Inherits GridEntryBase
	Implements GALTEVIO.Framework.IValidation

	Public Sub New()
		tableName = "tPaymentTerms"
		primaryKeyField = "PaymentTermsKey"
		idField = "TermsDescription"
		dataItemParm = "TermsDescription"
	End Sub

	''' <summary>
	''' A negative return value from the procedure counts as a refusal: a delete error tagged with
	''' the key is recorded and False returned. Zero or positive counts as deleted.
	''' </summary>
	Public Overrides Function deleteData(key As Long) As Boolean
		With d
			.RemoveParameters(False)
			.AddParameter("@PaymentTermsKey", key, 0, 0)
			.ExecNonQuery("sptPaymentTermsDelete")
			If .ReturnValue < 0 Then
				appendError("This Payment Term could not be deleted.", "delete", CStr(key), "")
				Return False
			Else
				Return True
			End If
		End With
	End Function

	''' <summary>
	''' With no arguments, key 0 and an empty description are sent, together with companyKey.
	''' </summary>
	Public Overrides Function getDataTable(Optional key As Long = 0, Optional id As String = "") As DataTable
		With d
			.RemoveParameters(False)
			.AddParameter("@PaymentTermsKey", key, 0, 0)
			.AddParameter("@TermsDescription", id, 0, 0)
			.AddParameter("@CompanyKey", companyKey, 0, 0)
			Return .ExecuteDataTable("sptPaymentTermsGet")
		End With
	End Function

	Public Overrides Function getDataSet(key As Long, ByRef tables As Array) As DataSet

	End Function

	''' <summary>
	''' Saves one grid row and returns the procedure's return value as the key. The key is also
	''' stored in data under primaryKeyField so it travels back with the response. Any exception is
	''' recorded as a row error and yields -1.
	''' </summary>
	Public Overrides Function updateData(dataItem As ASObject) As Long
		Try
			With d
				.RemoveParameters(False)
				.AddParameter("@PaymentTermsKey", u.OverrideBlank(dataItem("PaymentTermsKey"), 0, ""), 0, 0)
				.AddParameter("@TermsDescription", u.DBValue(dataItem("TermsDescription")), 0, 0)
				.AddParameter("@CompanyKey", companyKey, 0, 0)
				.AddParameter("@DueDays", u.OverrideBlank(dataItem("DueDays"), 0, ""), 0, 0)
				.ExecNonQuery("sptPaymentTermsUpdate")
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
	''' Checks formats only (description at most 100 characters, DueDays numeric). Presence of the
	''' description is checked in validateData.
	''' </summary>
	Public Function prepImport(ByRef validation As Validation) As Boolean Implements IValidation.prepImport

		Dim f As New Functions
		Dim db As DBSession

		Try
			With validation
				.validLength("TermsDescription", 100)
				.validNumber("DueDays", 0, False)
				Return (Not .rowErrorsExist)
			End With

		Catch ex As Exception
			appendError("Validate Payment Terms " & ex.Message, "row", "", "")
			validation.addRowError(ex.Message)
			Return False
		End Try

	End Function

	Public Function validateData(ByRef validation As Validation) As Boolean Implements IValidation.validateData

		Dim f As New Functions
		Try
			With validation
				Dim s As DBSession = .s
				.required("TermsDescription")
				Return Not .rowErrorsExist
			End With

		Catch ex As Exception
			appendError("Validate Payment Terms " & ex.Message, "row", "", "")
			validation.addRowError(ex.Message)
			Return False
		End Try

	End Function


End Class

End Namespace
