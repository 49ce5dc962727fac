' Maintains a company's offices through the shared grid-entry base and supplies validation rules
' for imported rows. The constructor sets the table, key, id and data-item names that the base
' relies on. Reads go through sptOfficeGet for a single office and through sptOfficeGetAllDetails
' for all offices with their addresses. updateData saves one office, and deleteData turns a
' refusal code into a message naming what still refers to the office.
Imports GALTEVIO.Framework
Imports WJ.wjdb
Imports com.TheSilentGroup.Fluorine


Namespace Admin
Public Class Office
	Inherits GridEntryBase
	Implements IValidation

	Public Sub New()
		tableName = "tOffice"
		primaryKeyField = "OfficeKey"
		idField = "OfficeID"
		dataItemParm = "Office"
	End Sub

	''' <summary>
	''' Each code from -1 to -8 names a kind of record still using the office; any negative code
	''' returns False, including ones that have no message.
	''' </summary>
	Public Overrides Function deleteData(key As Long) As Boolean

		db.RemoveParameters()
		db.AddParameter("@OfficeKey", key)
		db.ExecNonQuery("sptOfficeDelete")
		If db.ReturnValue < 0 Then
			Select Case db.ReturnValue
				Case -8
					appendError("This Office is on one or more Transactions.", "delete", key)
				Case -7
					appendError("This Office is on one or more Vendor Invoices.", "delete", key)

				Case -6
					appendError("This Office is on one or more Client Invoices.", "delete", key)

				Case -5
					appendError("This Office is on one or more Billing Records.", "delete", key)

				Case -4
					appendError("This Office is on one or more Employees.", "delete", key)
				Case -3
					appendError("This Office is on one or more Classes.", "delete", key)
				Case -2
					appendError("This Office is on one or more Media Estimates.", "delete", key)

				Case -1
					appendError("This Office is on one or more Projects.", "delete", key)

			End Select

			Return False
		End If

		Return True

	End Function

	Public Overrides Function getDataTable(Optional ByVal key As Long = 0, Optional ByVal id As String = "") As DataTable

		db.RemoveParameters()
		db.AddParameter("@OfficeKey", key)
		db.AddParameter("@OfficeID", id)
		db.AddParameter("@CompanyKey", companyKey)
		Return db.ExecuteDataTable("sptOfficeGet")


	End Function

	''' <summary>
	''' The names are added in the order the result sets are expected, offices then addresses. On an
	''' exception the dataset is empty and tables is left unchanged.
	''' </summary>
	Public Overrides Function getDataSet(key As Long, ByRef tables As Array) As DataSet
		Dim ds As New DataSet
		Dim tableNames As New ArrayList
		Try
			db.RemoveParameters()
			db.AddParameter("@CompanyKey", companyKey)
			ds = db.ExecuteDataset("sptOfficeGetAllDetails")
			tableNames.Add("offices")
			tableNames.Add("addresses")

			tables = tableNames.ToArray()
		Catch ex As Exception
			appendError(ex.Message)
		End Try

		Return ds

	End Function
	''' <summary>
	''' An OfficeKey of 0 is sent for a new office. The procedure's return value is stored under the
	''' primary key field and returned, so -1 marks a duplicate name. An exception also returns -1.
	''' </summary>
	Public Overrides Function updateData(dataItem As ASObject) As Long
		Try

			db.RemoveParameters()
			db.AddParameter("@CompanyKey", companyKey)
			db.AddParameter("@OfficeKey", OverrideBlank(dataItem("OfficeKey"), 0))
			db.AddParameter("@OfficeID", DBValue(dataItem("OfficeID")))
			db.AddParameter("@OfficeName", DBValue(dataItem("OfficeName")))
			db.AddParameter("@ProjectNumPrefix", DBValue(dataItem("ProjectNumPrefix")))
			db.AddParameter("@NextProjectNum", OverrideBlank(dataItem("NextProjectNum"), 0))
			db.AddParameter("@Active", OverrideBlank(dataItem("Active"), 0))
			db.AddParameter("@AddressKey", DBValue(dataItem("AddressKey")))
			' A blank WebDavServerKey becomes 0 before it reaches DBValue.
			db.AddParameter("@WebDavServerKey", DBValue(OverrideBlank(dataItem("WebDavServerKey"), 0), 0))

			db.ExecNonQuery("sptOfficeUpdate")

			Dim rtn As Long = db.ReturnValue

			If rtn < 0 Then
				Select Case rtn
					Case -1
						appendError("A duplicate Office Name is preventing this record from being saved.")
				End Select

			End If

			data(primaryKeyField) = rtn
			Return rtn
		Catch ex As Exception
			appendError(ex.Message)
			Return -1
		End Try
	End Function

    ''' <summary>
    ''' The import check enforces field lengths, a NextProjectNum of at least 0 and a boolean Active
    ''' value. It passes only when the row has no errors.
    ''' </summary>
    Public Function prepImport(ByRef validation As Validation) As Boolean Implements IValidation.prepImport
        With validation

            .validLength("OfficeID", 50)
            .validLength("OfficeName", 200)
            .validNumber("NextProjectNum", 0, False)
            .validLength("ProjectNumPrefix", 20)
            .validBoolean("Active", True)


            Return Not .rowErrorsExist
        End With
    End Function
    ''' <summary>
    ''' Only OfficeID and OfficeName are required; the other fields may be left empty.
    ''' </summary>
    Public Function validateData(ByRef validation As Validation) As Boolean Implements IValidation.validateData
		With validation

			.required("OfficeID")
			.required("OfficeName")

			Return Not .rowErrorsExist
		End With
	End Function

End Class
End Namespace
