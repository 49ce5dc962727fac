' OpportunityOutcome lets an admin grid list, save and delete lead outcomes for the current
' company through stored procedures.
Imports com.TheSilentGroup.Fluorine

Namespace Admin
Public Class OpportunityOutcome
	Inherits GridEntryBase

	Public Sub New()
		MyBase.New()
		tableName = "tLeadOutcome"
		primaryKeyField = "LeadOutcomeKey"
		idField = "Outcome"
		dataItemParm = "LeadOutcome"
	End Sub
	Public Overrides Function deleteData(ByVal key As Long) As Boolean
		d.RemoveParameters(False)
		d.AddParameter("@LeadOutcomeKey", key)
		d.ExecNonQuery("sptLeadOutcomeDelete")
		If d.ReturnValue < 0 Then

			appendError("This Outcome could not be deleted.", "delete", key)
			Return False

		Else
			Return True
		End If
	End Function


	Public Overrides Function getDataTable(Optional ByVal key As Long = 0, Optional ByVal id As String = "") As DataTable
		d.RemoveParameters(False)
		d.AddParameter("@CompanyKey", companyKey)
		Return d.ExecuteDataTable("sptLeadOutcomeGetList")
	End Function

	Public Overrides Function getDataSet(ByVal key As Long, ByRef tables As System.Array) As DataSet

	End Function

	''' <summary>
	''' The return value is not checked here: it goes straight into data under LeadOutcomeKey and is
	''' returned, so a negative result gives no message. An exception returns -1 with its message.
	''' </summary>
	Public Overrides Function updateData(ByVal dataItem As ASObject) As Long
		Try
			d.RemoveParameters(False)
			d.AddParameter("@LeadOutcomeKey", OverrideBlank(dataItem("LeadOutcomeKey"), 0))
			d.AddParameter("@CompanyKey", companyKey)
			d.AddParameter("@Outcome", DBValue(dataItem("Outcome")))
			d.AddParameter("@PositiveOutcome", OverrideBlank(dataItem("PositiveOutcome"), 0))

			d.ExecNonQuery("sptLeadOutcomeUpdate")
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
