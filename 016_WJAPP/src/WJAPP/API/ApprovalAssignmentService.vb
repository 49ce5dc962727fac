' Finds one approval row for the current user by running an approval-list stored procedure and
' scanning its result tables for a matching EntityKey. The public methods choose the procedure and
' the entity name, LoadApprovalDataSet runs it on the shared DAL instance, and FindRow returns the
' first match.
Namespace WJAPP.API
	''' <summary>
	''' Looks up pending and rejected approval rows.
	''' </summary>
	Friend Class ApprovalAssignmentService
		Private Shared ReadOnly backupApprovalEntities As String() = {"tTimeSheet", "tExpenseEnvelope", "tVoucherCC", "submittedMeeting"}

		Private ReadOnly companyKey As Long
		Private ReadOnly userKey As Long
		Private ReadOnly d As New GALTEVIO.Framework.DAL
		Private ReadOnly u As New GALTEVIO.Framework.Utilities

		Public Sub New(companyKey As Long, userKey As Long)
			Me.companyKey = companyKey
			Me.userKey = userKey
		End Sub

		Public Function GetPendingRow(entity As String, approvalKey As Long) As DataRow
			' Backup-approval entities are queried as group 0 and then group 1, and the first hit
			' wins. Any other entity gets a one-element array holding 0, so it is queried once,
			' still with @BackupApprover = 0.
			Dim approverGroups As Integer() = If(Array.IndexOf(backupApprovalEntities, entity) >= 0, {0, 1}, New Integer(0) {})
			For Each approverGroup As Integer In approverGroups
				Dim approvals As DataSet = LoadApprovalDataSet("spAppApprovalGetList", entity, approverGroup)
				Dim row As DataRow = FindRow(approvals, approvalKey)
				If row IsNot Nothing Then Return row
			Next
			Return Nothing
		End Function

		Public Function GetRejectedRow(entity As String, approvalKey As Long) As DataRow
			' Rejected meetings are listed under their own entity name. @BackupApprover is left
			' out here because the default of -1 applies.
			Dim rejectedEntity As String = If(entity = "submittedMeeting", "rejectedMeeting", entity)
			Dim approvals As DataSet = LoadApprovalDataSet("spAppApprovalGetRejectedList", rejectedEntity)
			Return FindRow(approvals, approvalKey)
		End Function

		Private Function LoadApprovalDataSet(procedureName As String, entity As String, Optional backupApprover As Integer = -1) As DataSet
			' Keeping the connection open lets the session-scoped #tCustomFields1 table exist when
			' the procedure runs. Finally restores auto-close even if a call throws.
			d.AutoCloseConnection = False
			Try
				d.RemoveParameters(False)
				d.ExecNonQuery(CommandType.Text, "CREATE TABLE #tCustomFields1 (CustomFieldKey int null)", True)
				d.RemoveParameters(False)
				d.AddParameter("@UserKey", userKey, 0, 0)
				d.AddParameter("@Entity", u.DBValue(entity), 0, 0)
				If backupApprover >= 0 Then d.AddParameter("@BackupApprover", CLng(backupApprover), 0, 0)
				Return d.ExecuteDataset(procedureName)
			Finally
				d.AutoCloseConnection = True
			End Try
		End Function

		Private Shared Function FindRow(dataSet As DataSet, approvalKey As Long) As DataRow
			If dataSet Is Nothing Then Return Nothing
			For Each table As DataTable In dataSet.Tables
				If Not table.Columns.Contains("EntityKey") Then Continue For
				For Each row As DataRow In table.Rows
					' Null keys are skipped, and the first match across all tables, in table
					' order, is returned.
					If Not row.IsNull("EntityKey") AndAlso Convert.ToInt64(row("EntityKey")) = approvalKey Then Return row
				Next
			Next
			Return Nothing
		End Function
	End Class
End Namespace
