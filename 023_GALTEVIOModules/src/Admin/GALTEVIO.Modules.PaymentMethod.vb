' PaymentMethod lets an admin grid list, save and delete check methods through stored procedures.
' Saves are tied to the current company, and failures become errors.
Imports com.TheSilentGroup.Fluorine

Namespace Admin
Public Class PaymentMethod
	Inherits GridEntryBase

	Public Sub New()
		MyBase.New()
		tableName = "tCheckMethod"
		primaryKeyField = "CheckMethodKey"
		idField = "CheckMethod"
		dataItemParm = "CheckMethod"
	End Sub
	Public Overrides Function deleteData(ByVal key As Long) As Boolean
		d.RemoveParameters(False)
		d.AddParameter("@CheckMethodKey", key)
		d.ExecNonQuery("sptCheckMethodDelete")
		If d.ReturnValue < 0 Then

			appendError("This Source could not be deleted.", "delete", key)
			Return False

		Else
			Return True
		End If
	End Function


	''' <summary>
	''' Only the key is passed, so unlike the save, this lookup sends no company key.
	''' </summary>
	Public Overrides Function getDataTable(Optional ByVal key As Long = 0, Optional ByVal id As String = "") As DataTable
		d.RemoveParameters(False)
		d.AddParameter("@CheckMethodKey", key)
		Return d.ExecuteDataTable("sptCheckMethodGet")
	End Function

	Public Overrides Function getDataSet(ByVal key As Long, ByRef tables As System.Array) As DataSet

	End Function

	''' <summary>
	''' The return value is returned and stored in data under CheckMethodKey without a sign check.
	''' An exception returns -1 and adds its message.
	''' </summary>
	Public Overrides Function updateData(ByVal dataItem As ASObject) As Long
		Try
			d.RemoveParameters(False)
			d.AddParameter("@CheckMethodKey", OverrideBlank(dataItem("CheckMethodKey"), 0))
			d.AddParameter("@CompanyKey", companyKey)
			d.AddParameter("@CheckMethod", DBValue(dataItem("CheckMethod")))
			d.AddParameter("@Active", OverrideBlank(dataItem("Active"), 0))

			d.ExecNonQuery("sptCheckMethodUpdate")
			Dim keyNew As Long = d.ReturnValue
			data(primaryKeyField) = keyNew
			Return keyNew

		Catch ex As Exception
			appendError(ex.Message)
			Return -1
		End Try
	End Function


End Class
End Namespace
