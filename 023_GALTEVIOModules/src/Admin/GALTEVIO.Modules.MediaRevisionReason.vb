' MediaRevisionReason lets an admin grid list, save and delete media revision reasons for the
' current company through stored procedures, and it reports failures as errors.
Imports com.TheSilentGroup.Fluorine

Namespace Admin
Public Class MediaRevisionReason
	Inherits GridEntryBase

	Public Sub New()
		MyBase.New()
		tableName = "tMediaRevisionReason"
		primaryKeyField = "MediaRevisionReasonKey"
		idField = "ReasonID"
		dataItemParm = "Description"
	End Sub
	Public Overrides Function deleteData(ByVal key As Long) As Boolean
		d.RemoveParameters(False)
		d.AddParameter("@CompanyKey", companyKey)
		d.AddParameter("@Active", DBNull.Value)
		If d.ExecuteDataTable("sptMediaRevisionReasonGetList").Select("MediaRevisionReasonKey = " & key.ToString).Length = 0 Then
			appendError("This Project Media Revision Reason could not be deleted.", "delete", key)
			Return False
		End If
		d.RemoveParameters(False)
		d.AddParameter("@MediaRevisionReasonKey", key)
		d.ExecNonQuery("sptMediaRevisionReasonDelete")
		If d.ReturnValue < 0 Then

			appendError("This Project Media Revision Reason could not be deleted.", "delete", key)
			Return False

		Else
			Return True
		End If
	End Function


	''' <summary>
	''' Key and ID are ignored, so the table for the whole company is returned.
	''' </summary>
	Public Overrides Function getDataTable(Optional ByVal key As Long = 0, Optional ByVal id As String = "") As DataTable
		d.RemoveParameters(False)
		d.AddParameter("@CompanyKey", companyKey)
		Return d.ExecuteDataTable("sptMediaRevisionReasonGet")
	End Function

	Public Overrides Function getDataSet(ByVal key As Long, ByRef tables As System.Array) As DataSet

	End Function

	''' <summary>
	''' A return value of -1 adds the duplicate message, and any negative value is still stored in
	''' data and returned for the caller to check.
	''' </summary>
	Public Overrides Function updateData(ByVal dataItem As ASObject) As Long
		Try
			d.RemoveParameters(False)
			d.AddParameter("@MediaRevisionReasonKey", OverrideBlank(dataItem("MediaRevisionReasonKey"), 0))
			d.AddParameter("@CompanyKey", companyKey)
			d.AddParameter("@ReasonID", DBValue(dataItem("ReasonID")))
			d.AddParameter("@Description", DBValue(dataItem("Description")))
			d.AddParameter("@Active", OverrideBlank(dataItem("Active"), 0))

			d.ExecNonQuery("sptMediaRevisionReasonUpdate")
			Dim keyNew As Long = d.ReturnValue
			If keyNew < 0 Then
				If keyNew = -1 Then
					appendError("A duplicate Media Revision Reason is preventing this record from being saved.")
				Else

				End If
			End If

			data(primaryKeyField) = keyNew
			Return keyNew

		Catch ex As Exception
			appendError(ex.Message)
			Return -1
		End Try
	End Function


End Class
End Namespace
