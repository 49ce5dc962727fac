' Serves an art-review deliverable to a Fluorine client through methods that each begin with
' initRequest, run stored procedures through the inherited data object d, add result tables to the
' inherited response and end with setResponse. getData returns the deliverable and its review
' rounds, and updateData saves it inside a transaction. deleteData removes it, logs the removal
' and clears its review folder. sendForReview checks submitted files against a project, and
' openDeliverable clears approval. Because d's parameter list is shared between calls, every query
' first calls RemoveParameters.
Imports System
Imports System.Data.SqlClient
Imports System.Net.Configuration
Imports GALTEVIO.Framework
Imports System.Web
Imports com.TheSilentGroup.Fluorine


Namespace ArtReview
	Public Class Deliverable
		Inherits TransactionEntryBase

		Public Overrides Function getData(ByVal request As ASObject) As ASObject
			' When initRequest fails, the response it already prepared is returned unchanged, so
			' nothing below runs without parms being set up.
			If Not initRequest(request, True) Then Return response

			' A missing or blank key becomes 0 rather than failing.
			Dim key As Long = OverrideBlank(parms("ReviewDeliverableKey"), 0)

			getDeliverable(key)

			' getDeliverable leaves its own parameter on d, so it must be cleared before the
			' rounds query adds the same name again.
			d.RemoveParameters()
			d.AddParameter("@ReviewDeliverableKey", key)
			Dim rounds As DataTable = d.ExecuteDataTable("sptReviewRoundGetList")
			addTable(rounds, "rounds")

			Return setResponse()
		End Function

		Private Sub getDeliverable(ByVal key As Long)
			d.RemoveParameters()
			d.AddParameter("@ReviewDeliverableKey", key)
			Dim ds As DataSet = d.ExecuteDataset("sptReviewDeliverableGet")

			addTable(ds.Tables(0), "deliverable")
		End Sub

		Public Overrides Function updateData(ByVal request As ASObject) As ASObject
			If Not initRequest(request, True) Then Return response

			Dim oFunc As New Framework.Functions
			Dim dbs As New DBSession
			dbs.Load("user", userKey)
			Dim deliverable As ASObject
			Dim projectRow As DataRow
			Dim projectKey As Long

			Try
				deliverable = parms("deliverable")
				' The project row is fetched only for a positive key, so projectRow stays Nothing
				' for a deliverable without a project and the log text below falls back to an
				' empty project number.
				projectKey = OverrideBlank(deliverable("ProjectKey"), 0)
				If projectKey > 0 Then
					projectRow = oFunc.GetProjectRow(projectKey)
				End If
				' Keeping the connection open lets the transaction span the update and any reload;
				' the connection is closed explicitly after the Try block.
				d.AutoCloseConnection = False
				d.BeginTransaction()
				d.RemoveParameters()
				d.AddParameter("@ReviewDeliverableKey", SqlDbType.Int, , OverrideBlank(deliverable("ReviewDeliverableKey"), CLng(0)))
				d.AddParameter("@CompanyKey", SqlDbType.Int, , companyKey)
				d.AddParameter("@ProjectKey", SqlDbType.Int, , DBValue(deliverable("ProjectKey"), 0))
				d.AddParameter("@OwnerUserKey", SqlDbType.Int, , DBValue(deliverable("OwnerUserKey"), 0))
				d.AddParameter("@DeliverableName", SqlDbType.Text, Integer.MaxValue, DBValue(deliverable("DeliverableName")))
				d.AddParameter("@Description", SqlDbType.Text, Integer.MaxValue, DBValue(deliverable("Description")))
				d.AddParameter("@DueDate", SqlDbType.SmallDateTime, , DBValue(deliverable("DueDate")))


				d.AddParameter("@Approved", SqlDbType.TinyInt, , OverrideBlank(deliverable("Approved"), CLng(0)))
				d.AddParameter("@ApprovedDate", SqlDbType.SmallDateTime, , DBValue(deliverable("ApprovedDate")))


				d.ExecNonQuery("sptReviewDeliverableUpdate")

				' A negative return value is an error code, and anything else is the saved
				' deliverable's key.
				If d.ReturnValue < 0 Then
					Select Case d.ReturnValue
						Case -1
							appendError("This is a bogus error message", "row")
						Case -2
							appendError("and so is this.  We need to figure out what the errors will be", "row")
						Case Else
							appendError("Error " & d.ReturnValue & " occurred when saving the deliverable", "row")
					End Select
				Else

					response("key") = d.ReturnValue

					' A blank incoming key means a new record, for example key 0 saved and
					' returned as 57: response key becomes 57, an "added" event is logged and
					' deliverable 57 is reloaded into the response.
					If OverrideBlank(deliverable("ReviewDeliverableKey"), CLng(0)) = 0 Then
						'update the activity log
						oFunc.LogEvent(companyKey, userKey, "Deliverable", CLng(d.ReturnValue), "Project Deliverable Added", projectKey, "Deliverable " & deliverable("DeliverableName") & " was added to the project", If(projectRow Is Nothing, "", OverrideBlank(projectRow("ProjectNumber"), "")))
						getDeliverable(d.ReturnValue)
					End If

				End If

				' Commit or rollback depends only on whether any error was appended to the
				' response, so an error added anywhere above undoes the save.
				If response.ContainsKey("errors") Then
					d.RollbackTransaction()
				Else
					d.CommitTransaction()
				End If

			Catch ex As Exception
				' Any exception is reported as a row error and the transaction is undone.
				appendError(ex.Message, "row")
				d.RollbackTransaction()
			End Try
			d.CloseConnection()

			Return setResponse()

		End Function

		''' <summary>
		''' Saves one journal entry detail line from the item's fields and returns the procedure's
		''' return value.
		''' </summary>
		Private Function updateLine(ByVal item As ASObject) As Long
			d.RemoveParameters()
			d.AddParameter("@JournalEntryDetailKey", SqlDbType.Int, , DBValue(item("JournalEntryDetailKey")))
			d.AddParameter("@JournalEntryKey", SqlDbType.Int, , DBValue(item("JournalEntryKey")))
			d.AddParameter("@GLAccountKey", SqlDbType.Int, , DBValue(item("GLAccountKey"), 0))

			d.AddParameter("@ClassKey", SqlDbType.Int, , DBValue(item("ClassKey"), 0))

			d.AddParameter("@ClientKey", SqlDbType.Int, , DBValue(item("ClientKey"), 0))
			d.AddParameter("@ProjectKey", SqlDbType.Int, , DBValue(item("ProjectKey"), 0))
			d.AddParameter("@Memo", SqlDbType.VarChar, 500, DBValue(item("Memo")))
			d.AddParameter("@DebitAmount", SqlDbType.Money, , OverrideBlank(item("DebitAmount"), CDbl(0), , 2))
			d.AddParameter("@CreditAmount", SqlDbType.Money, , OverrideBlank(item("CreditAmount"), CDbl(0), , 2))

			d.AddParameter("@OfficeKey", DBValue(item("OfficeKey"), 0))
			d.AddParameter("@DepartmentKey", DBValue(item("DepartmentKey"), 0))

			d.ExecNonQuery("sptJournalEntryDetailUpdate")
			Return d.ReturnValue
		End Function

		Public Overrides Function deleteData(ByVal request As ASObject) As ASObject
			If Not initRequest(request, True) Then Return response

			Dim oFunc As New Framework.Functions
			Dim dbs As New DBSession
			dbs.Load("user", userKey)

			' Unlike projectKey, this key is read without a blank default.
			Dim key As Long = parms("ReviewDeliverableKey")
			Dim projectKey As Long = OverrideBlank(parms("ProjectKey"), 0)
			Dim DeliverableName As String = OverrideBlank(parms("DeliverableName"))
			Dim projectRow As DataRow
			If projectKey > 0 Then
				projectRow = oFunc.GetProjectRow(projectKey)
			End If

			d.RemoveParameters()
			d.AddParameter("@ReviewDeliverableKey", SqlDbType.Int, , key)
			d.ExecNonQuery("sptReviewDeliverableDelete")

			' Return value -1 means the deliverable has a sent round; other negative codes add no
			' message.
			If d.ReturnValue < 0 Then
				Select Case d.ReturnValue
					Case -1
						appendError("You can not delete a deliverable with a sent round. If you cancel the round you may delete it", "row")
					Case Else
				End Select
			Else
				' The log entry and folder clearing happen only when the delete succeeded.
				oFunc.LogEvent(companyKey, userKey, "Deliverable", key, "Project Deliverable Deleted", projectKey, "Deliverable " & DeliverableName & " was removed from the project", If(projectRow Is Nothing, "", OverrideBlank(projectRow("ProjectNumber"), "")))
				Dim webDAV As New Framework.WebDAV(userKey, companyKey, HttpContext.Current.Server)
				webDAV.clearReviewFolder(key, 0)
			End If
			Return setResponse()
		End Function


		Public Sub deleteLine(ByVal item As ASObject)

			d.RemoveParameters()
			' A blank detail key is passed as 0.
			d.AddParameter("@JournalEntryDetailKey", OverrideBlank(item("JournalEntryDetailKey"), 0))
			d.ExecNonQuery("sptJournalEntryDetailDelete")
			Select Case d.ReturnValue
				Case -1
					' Only return value -1 reports an error; every other result is silently
					' accepted.
					appendError("This value can not be deleted", "row")
			End Select

		End Sub

		Public Function sendForReview(ByVal request As ASObject) As ASObject
			If Not initRequest(request, True) Then Return response

			' Only the first file's path is checked, so Files must hold at least one entry.
			Dim filePath As String = parms("Files")(0)("FilePath")

			d.RemoveParameters()
			d.AddParameter("@FilePath", OverrideBlank(filePath))
			d.AddParameter("@ProjectKey", OverrideBlank(parms("ProjectKey"), 0))


			Dim ds As DataSet = d.ExecuteDataset("sptReviewRoundCheckForFiles")
			' The existing-deliverables table is added only when the dataset is populated without
			' errors, but the second result table is added unconditionally.
			If d.Populated Then
				If d.ErrorCount = 0 Then
					addTable(ds.Tables(0), "existingDeliverables")
				End If
			End If

			addTable(ds.Tables(1), "deliverable")

			' The submitted file list is echoed back unchanged so the client can continue with it.
			response("files") = parms("Files")

			Return setResponse()
		End Function

		Public Function openDeliverable(ByVal request As ASObject) As ASObject
			If Not initRequest(request, True) Then Return response
			Dim key As Long = OverrideBlank(parms("ReviewDeliverableKey"), 0)
			Dim query As String = ""

			' Reopening clears Approved and ApprovedDate, and because key is a Long its text is
			' only digits.
			query = "Update tReviewDeliverable " _
			& "set Approved = 0, " _
			& "ApprovedDate = null " _
			& " where ReviewDeliverableKey = " & key.ToString

			d.RemoveParameters()
			d.ExecNonQuery(CommandType.Text, query)

			Return setResponse()

		End Function


	End Class

End Namespace
